<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Memory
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
        Me.lbl_state = New System.Windows.Forms.Label()
        Me.lbl_pwd = New System.Windows.Forms.Label()
        Me.lbl_serno = New System.Windows.Forms.Label()
        Me.cmd_read = New System.Windows.Forms.Button()
        Me.cmd_close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lbl_state
        '
        Me.lbl_state.AutoSize = True
        Me.lbl_state.Location = New System.Drawing.Point(12, 15)
        Me.lbl_state.Name = "lbl_state"
        Me.lbl_state.Text = "Serial Memory:"
        '
        'lbl_pwd
        '
        Me.lbl_pwd.AutoSize = True
        Me.lbl_pwd.Location = New System.Drawing.Point(12, 40)
        Me.lbl_pwd.Name = "lbl_pwd"
        Me.lbl_pwd.Text = "Password:"
        '
        'lbl_serno
        '
        Me.lbl_serno.AutoSize = True
        Me.lbl_serno.Location = New System.Drawing.Point(12, 65)
        Me.lbl_serno.Name = "lbl_serno"
        Me.lbl_serno.Text = "Serial Number:"
        '
        'cmd_read
        '
        Me.cmd_read.Location = New System.Drawing.Point(192, 95)
        Me.cmd_read.Name = "cmd_read"
        Me.cmd_read.Size = New System.Drawing.Size(75, 23)
        Me.cmd_read.TabIndex = 0
        Me.cmd_read.Text = "&Read"
        '
        'cmd_close
        '
        Me.cmd_close.Location = New System.Drawing.Point(273, 95)
        Me.cmd_close.Name = "cmd_close"
        Me.cmd_close.Size = New System.Drawing.Size(75, 23)
        Me.cmd_close.TabIndex = 1
        Me.cmd_close.Text = "&Close"
        '
        'Memory
        '
        Me.ClientSize = New System.Drawing.Size(360, 130)
        Me.Controls.Add(Me.cmd_close)
        Me.Controls.Add(Me.cmd_read)
        Me.Controls.Add(Me.lbl_serno)
        Me.Controls.Add(Me.lbl_pwd)
        Me.Controls.Add(Me.lbl_state)
        Me.CancelButton = Me.cmd_close
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Memory"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Serial Memory"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_state As System.Windows.Forms.Label
    Friend WithEvents lbl_pwd As System.Windows.Forms.Label
    Friend WithEvents lbl_serno As System.Windows.Forms.Label
    Friend WithEvents cmd_read As System.Windows.Forms.Button
    Friend WithEvents cmd_close As System.Windows.Forms.Button
End Class
