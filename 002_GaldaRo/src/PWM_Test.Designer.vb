<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PWM_Test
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
        Me.rb_det1 = New System.Windows.Forms.RadioButton()
        Me.rb_det2 = New System.Windows.Forms.RadioButton()
        Me.lbl_steps = New System.Windows.Forms.Label()
        Me.nud_steps = New System.Windows.Forms.NumericUpDown()
        Me.lbl_actual = New System.Windows.Forms.Label()
        Me.cmd_set = New System.Windows.Forms.Button()
        Me.cmd_read = New System.Windows.Forms.Button()
        Me.cmd_close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rb_det1
        '
        Me.rb_det1.Location = New System.Drawing.Point(12, 12)
        Me.rb_det1.Name = "rb_det1"
        Me.rb_det1.Size = New System.Drawing.Size(90, 17)
        Me.rb_det1.TabIndex = 0
        Me.rb_det1.Checked = True
        Me.rb_det1.Text = "Detector 1"
        '
        'rb_det2
        '
        Me.rb_det2.Location = New System.Drawing.Point(120, 12)
        Me.rb_det2.Name = "rb_det2"
        Me.rb_det2.Size = New System.Drawing.Size(90, 17)
        Me.rb_det2.TabIndex = 1
        Me.rb_det2.Text = "Detector 2"
        '
        'lbl_steps
        '
        Me.lbl_steps.AutoSize = True
        Me.lbl_steps.Location = New System.Drawing.Point(12, 45)
        Me.lbl_steps.Name = "lbl_steps"
        Me.lbl_steps.Text = "PWM steps:"
        '
        'nud_steps
        '
        Me.nud_steps.Location = New System.Drawing.Point(120, 42)
        Me.nud_steps.Name = "nud_steps"
        Me.nud_steps.Size = New System.Drawing.Size(90, 20)
        Me.nud_steps.TabIndex = 2
        Me.nud_steps.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'lbl_actual
        '
        Me.lbl_actual.AutoSize = True
        Me.lbl_actual.Location = New System.Drawing.Point(12, 78)
        Me.lbl_actual.Name = "lbl_actual"
        Me.lbl_actual.Text = "Present value:"
        '
        'cmd_set
        '
        Me.cmd_set.Location = New System.Drawing.Point(51, 125)
        Me.cmd_set.Name = "cmd_set"
        Me.cmd_set.Size = New System.Drawing.Size(75, 23)
        Me.cmd_set.TabIndex = 3
        Me.cmd_set.Text = "&Set"
        '
        'cmd_read
        '
        Me.cmd_read.Location = New System.Drawing.Point(132, 125)
        Me.cmd_read.Name = "cmd_read"
        Me.cmd_read.Size = New System.Drawing.Size(75, 23)
        Me.cmd_read.TabIndex = 4
        Me.cmd_read.Text = "&Read"
        '
        'cmd_close
        '
        Me.cmd_close.Location = New System.Drawing.Point(213, 125)
        Me.cmd_close.Name = "cmd_close"
        Me.cmd_close.Size = New System.Drawing.Size(75, 23)
        Me.cmd_close.TabIndex = 5
        Me.cmd_close.Text = "&Close"
        '
        'PWM_Test
        '
        Me.ClientSize = New System.Drawing.Size(300, 160)
        Me.Controls.Add(Me.cmd_close)
        Me.Controls.Add(Me.cmd_read)
        Me.Controls.Add(Me.cmd_set)
        Me.Controls.Add(Me.lbl_actual)
        Me.Controls.Add(Me.nud_steps)
        Me.Controls.Add(Me.lbl_steps)
        Me.Controls.Add(Me.rb_det2)
        Me.Controls.Add(Me.rb_det1)
        Me.CancelButton = Me.cmd_close
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PWM_Test"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " PWM-Test"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rb_det1 As System.Windows.Forms.RadioButton
    Friend WithEvents rb_det2 As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_steps As System.Windows.Forms.Label
    Friend WithEvents nud_steps As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_actual As System.Windows.Forms.Label
    Friend WithEvents cmd_set As System.Windows.Forms.Button
    Friend WithEvents cmd_read As System.Windows.Forms.Button
    Friend WithEvents cmd_close As System.Windows.Forms.Button
End Class
