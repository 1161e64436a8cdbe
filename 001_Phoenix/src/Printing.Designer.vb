<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Printing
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
        Me.PB_Page = New System.Windows.Forms.PictureBox()
        Me.Button_Print = New System.Windows.Forms.Button()
        Me.Button_Close = New System.Windows.Forms.Button()
        Me.PrintDoc = New System.Drawing.Printing.PrintDocument()
        CType(Me.PB_Page, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PB_Page: the preview of the page, drawn as PrintDoc prints it
        '
        Me.PB_Page.BackColor = System.Drawing.Color.White
        Me.PB_Page.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PB_Page.Location = New System.Drawing.Point(12, 12)
        Me.PB_Page.Name = "PB_Page"
        Me.PB_Page.Size = New System.Drawing.Size(414, 536)
        Me.PB_Page.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PB_Page.TabStop = False
        '
        'Button_Print
        '
        Me.Button_Print.Location = New System.Drawing.Point(270, 558)
        Me.Button_Print.Name = "Button_Print"
        Me.Button_Print.Size = New System.Drawing.Size(75, 25)
        Me.Button_Print.Text = "&Print"
        '
        'Button_Close
        '
        Me.Button_Close.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Close.Location = New System.Drawing.Point(351, 558)
        Me.Button_Close.Name = "Button_Close"
        Me.Button_Close.Size = New System.Drawing.Size(75, 25)
        Me.Button_Close.Text = "&Close"
        '
        'PrintDoc
        '
        Me.PrintDoc.DocumentName = "Phoenix Spectrum"
        '
        'Printing
        '
        Me.AcceptButton = Me.Button_Print
        Me.CancelButton = Me.Button_Close
        Me.ClientSize = New System.Drawing.Size(438, 594)
        Me.Controls.Add(Me.PB_Page)
        Me.Controls.Add(Me.Button_Print)
        Me.Controls.Add(Me.Button_Close)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Printing"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Print Spectrum"
        CType(Me.PB_Page, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PB_Page As System.Windows.Forms.PictureBox
    Friend WithEvents Button_Print As System.Windows.Forms.Button
    Friend WithEvents Button_Close As System.Windows.Forms.Button
    Friend WithEvents PrintDoc As System.Drawing.Printing.PrintDocument
End Class
