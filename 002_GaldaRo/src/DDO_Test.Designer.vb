<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DDO_Test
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
        Me.cmd_close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmd_close
        '
        Me.cmd_close.Location = New System.Drawing.Point(163, 25)
        Me.cmd_close.Name = "cmd_close"
        Me.cmd_close.Size = New System.Drawing.Size(75, 23)
        Me.cmd_close.TabIndex = 0
        Me.cmd_close.Text = "&Close"
        '
        'DDO_Test
        '
        Me.ClientSize = New System.Drawing.Size(250, 60)
        Me.Controls.Add(Me.cmd_close)
        Me.CancelButton = Me.cmd_close
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DDO_Test"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " DDO-Test"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmd_close As System.Windows.Forms.Button
End Class
