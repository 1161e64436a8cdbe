<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HV_Adjust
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
        Me.lbl_Det1 = New System.Windows.Forms.Label()
        Me.lbl_Det2 = New System.Windows.Forms.Label()
        Me.lbl_Act1 = New System.Windows.Forms.Label()
        Me.lbl_Act2 = New System.Windows.Forms.Label()
        Me.NUD_HV1 = New System.Windows.Forms.NumericUpDown()
        Me.NUD_HV2 = New System.Windows.Forms.NumericUpDown()
        Me.lbl_Max = New System.Windows.Forms.Label()
        Me.Button_Set = New System.Windows.Forms.Button()
        Me.Button_Close = New System.Windows.Forms.Button()
        CType(Me.NUD_HV1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_HV2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbl_Det1
        '
        Me.lbl_Det1.AutoSize = True
        Me.lbl_Det1.Location = New System.Drawing.Point(12, 16)
        Me.lbl_Det1.Name = "lbl_Det1"
        Me.lbl_Det1.Text = "Detector 1 [V]:"
        '
        'NUD_HV1
        '
        Me.NUD_HV1.Location = New System.Drawing.Point(110, 12)
        Me.NUD_HV1.Name = "NUD_HV1"
        Me.NUD_HV1.Size = New System.Drawing.Size(80, 20)
        '
        'lbl_Act1
        '
        Me.lbl_Act1.AutoSize = True
        Me.lbl_Act1.Location = New System.Drawing.Point(200, 16)
        Me.lbl_Act1.Name = "lbl_Act1"
        Me.lbl_Act1.Text = "Actual: 0 V"
        '
        'lbl_Det2
        '
        Me.lbl_Det2.AutoSize = True
        Me.lbl_Det2.Location = New System.Drawing.Point(12, 46)
        Me.lbl_Det2.Name = "lbl_Det2"
        Me.lbl_Det2.Text = "Detector 2 [V]:"
        '
        'NUD_HV2
        '
        Me.NUD_HV2.Location = New System.Drawing.Point(110, 42)
        Me.NUD_HV2.Name = "NUD_HV2"
        Me.NUD_HV2.Size = New System.Drawing.Size(80, 20)
        '
        'lbl_Act2
        '
        Me.lbl_Act2.AutoSize = True
        Me.lbl_Act2.Location = New System.Drawing.Point(200, 46)
        Me.lbl_Act2.Name = "lbl_Act2"
        Me.lbl_Act2.Text = "Actual: 0 V"
        '
        'lbl_Max
        '
        Me.lbl_Max.AutoSize = True
        Me.lbl_Max.Location = New System.Drawing.Point(12, 76)
        Me.lbl_Max.Name = "lbl_Max"
        Me.lbl_Max.Text = "Maximum: 0 V"
        '
        'Button_Set
        '
        Me.Button_Set.Location = New System.Drawing.Point(110, 100)
        Me.Button_Set.Name = "Button_Set"
        Me.Button_Set.Size = New System.Drawing.Size(80, 24)
        Me.Button_Set.Text = "&Set"
        '
        'Button_Close
        '
        Me.Button_Close.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Close.Location = New System.Drawing.Point(200, 100)
        Me.Button_Close.Name = "Button_Close"
        Me.Button_Close.Size = New System.Drawing.Size(80, 24)
        Me.Button_Close.Text = "&Close"
        '
        'HV_Adjust
        '
        Me.AcceptButton = Me.Button_Set
        Me.CancelButton = Me.Button_Close
        Me.ClientSize = New System.Drawing.Size(300, 136)
        Me.Controls.Add(Me.lbl_Det1)
        Me.Controls.Add(Me.NUD_HV1)
        Me.Controls.Add(Me.lbl_Act1)
        Me.Controls.Add(Me.lbl_Det2)
        Me.Controls.Add(Me.NUD_HV2)
        Me.Controls.Add(Me.lbl_Act2)
        Me.Controls.Add(Me.lbl_Max)
        Me.Controls.Add(Me.Button_Set)
        Me.Controls.Add(Me.Button_Close)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HV_Adjust"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Set High-Voltage"
        CType(Me.NUD_HV1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_HV2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_Det1 As System.Windows.Forms.Label
    Friend WithEvents lbl_Det2 As System.Windows.Forms.Label
    Friend WithEvents lbl_Act1 As System.Windows.Forms.Label
    Friend WithEvents lbl_Act2 As System.Windows.Forms.Label
    Friend WithEvents NUD_HV1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUD_HV2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_Max As System.Windows.Forms.Label
    Friend WithEvents Button_Set As System.Windows.Forms.Button
    Friend WithEvents Button_Close As System.Windows.Forms.Button
End Class
