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
        Me.components = New System.ComponentModel.Container()
        Me.PrintDoc = New System.Drawing.Printing.PrintDocument()
        Me.PrintPreviewDlg = New System.Windows.Forms.PrintPreviewDialog()
        Me.txt_cfg = New System.Windows.Forms.TextBox()
        Me.cmd_print = New System.Windows.Forms.Button()
        Me.cmd_close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txt_cfg
        '
        Me.txt_cfg.Location = New System.Drawing.Point(12, 12)
        Me.txt_cfg.Name = "txt_cfg"
        Me.txt_cfg.Size = New System.Drawing.Size(396, 340)
        Me.txt_cfg.TabIndex = 0
        Me.txt_cfg.Multiline = True
        Me.txt_cfg.ReadOnly = True
        Me.txt_cfg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txt_cfg.Font = New System.Drawing.Font("Courier New", 9.0!)
        '
        'cmd_print
        '
        Me.cmd_print.Location = New System.Drawing.Point(252, 365)
        Me.cmd_print.Name = "cmd_print"
        Me.cmd_print.Size = New System.Drawing.Size(75, 23)
        Me.cmd_print.TabIndex = 1
        Me.cmd_print.Text = "&Print..."
        '
        'cmd_close
        '
        Me.cmd_close.Location = New System.Drawing.Point(333, 365)
        Me.cmd_close.Name = "cmd_close"
        Me.cmd_close.Size = New System.Drawing.Size(75, 23)
        Me.cmd_close.TabIndex = 2
        Me.cmd_close.Text = "&Close"
        '
        'PrintPreviewDlg
        '
        Me.PrintPreviewDlg.Document = Me.PrintDoc
        '
        'Printing
        '
        Me.ClientSize = New System.Drawing.Size(420, 400)
        Me.Controls.Add(Me.cmd_close)
        Me.Controls.Add(Me.cmd_print)
        Me.Controls.Add(Me.txt_cfg)
        Me.CancelButton = Me.cmd_close
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Printing"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Print Configuration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PrintDoc As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintPreviewDlg As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents txt_cfg As System.Windows.Forms.TextBox
    Friend WithEvents cmd_print As System.Windows.Forms.Button
    Friend WithEvents cmd_close As System.Windows.Forms.Button
End Class
