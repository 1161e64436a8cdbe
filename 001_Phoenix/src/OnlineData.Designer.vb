<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OnlineData
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.LV_Data = New System.Windows.Forms.ListView()
        Me.CH_Value = New System.Windows.Forms.ColumnHeader()
        Me.CH_Det1 = New System.Windows.Forms.ColumnHeader()
        Me.CH_Det2 = New System.Windows.Forms.ColumnHeader()
        Me.Button_Close = New System.Windows.Forms.Button()
        Me.Timer_Update = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'LV_Data: one row per value, one column per detector
        '
        Me.LV_Data.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CH_Value, Me.CH_Det1, Me.CH_Det2})
        Me.LV_Data.FullRowSelect = True
        Me.LV_Data.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LV_Data.Location = New System.Drawing.Point(12, 12)
        Me.LV_Data.Name = "LV_Data"
        Me.LV_Data.Size = New System.Drawing.Size(420, 260)
        Me.LV_Data.View = System.Windows.Forms.View.Details
        '
        'CH_Value
        '
        Me.CH_Value.Text = "Value"
        Me.CH_Value.Width = 180
        '
        'CH_Det1
        '
        Me.CH_Det1.Text = "Detector 1"
        Me.CH_Det1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CH_Det1.Width = 115
        '
        'CH_Det2
        '
        Me.CH_Det2.Text = "Detector 2"
        Me.CH_Det2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CH_Det2.Width = 115
        '
        'Button_Close
        '
        Me.Button_Close.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Close.Location = New System.Drawing.Point(346, 282)
        Me.Button_Close.Name = "Button_Close"
        Me.Button_Close.Size = New System.Drawing.Size(86, 26)
        Me.Button_Close.Text = "Close"
        '
        'Timer_Update
        '
        Me.Timer_Update.Interval = 1000
        '
        'OnlineData
        '
        Me.AcceptButton = Me.Button_Close
        Me.CancelButton = Me.Button_Close
        Me.ClientSize = New System.Drawing.Size(444, 320)
        Me.Controls.Add(Me.LV_Data)
        Me.Controls.Add(Me.Button_Close)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OnlineData"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Online-Data"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LV_Data As System.Windows.Forms.ListView
    Friend WithEvents CH_Value As System.Windows.Forms.ColumnHeader
    Friend WithEvents CH_Det1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents CH_Det2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button_Close As System.Windows.Forms.Button
    Friend WithEvents Timer_Update As System.Windows.Forms.Timer
End Class
