<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExtDataDef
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RB_Typ_EGY = New System.Windows.Forms.RadioButton()
        Me.RB_Typ_POS = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RB_Src_PSD1 = New System.Windows.Forms.RadioButton()
        Me.RB_Src_PSD2 = New System.Windows.Forms.RadioButton()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RB_Typ_EGY)
        Me.GroupBox1.Controls.Add(Me.RB_Typ_POS)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(130, 75)
        Me.GroupBox1.Text = "Data-Type"
        '
        'RB_Typ_EGY
        '
        Me.RB_Typ_EGY.AutoSize = True
        Me.RB_Typ_EGY.Location = New System.Drawing.Point(12, 22)
        Me.RB_Typ_EGY.Name = "RB_Typ_EGY"
        Me.RB_Typ_EGY.Text = "Energy"
        '
        'RB_Typ_POS
        '
        Me.RB_Typ_POS.AutoSize = True
        Me.RB_Typ_POS.Location = New System.Drawing.Point(12, 46)
        Me.RB_Typ_POS.Name = "RB_Typ_POS"
        Me.RB_Typ_POS.Text = "Position"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RB_Src_PSD1)
        Me.GroupBox2.Controls.Add(Me.RB_Src_PSD2)
        Me.GroupBox2.Location = New System.Drawing.Point(152, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(130, 75)
        Me.GroupBox2.Text = "Data-Source"
        '
        'RB_Src_PSD1
        '
        Me.RB_Src_PSD1.AutoSize = True
        Me.RB_Src_PSD1.Checked = True
        Me.RB_Src_PSD1.Location = New System.Drawing.Point(12, 22)
        Me.RB_Src_PSD1.Name = "RB_Src_PSD1"
        Me.RB_Src_PSD1.Text = "PSD1"
        '
        'RB_Src_PSD2
        '
        Me.RB_Src_PSD2.AutoSize = True
        Me.RB_Src_PSD2.Location = New System.Drawing.Point(12, 46)
        Me.RB_Src_PSD2.Name = "RB_Src_PSD2"
        Me.RB_Src_PSD2.Text = "PSD2"
        '
        'OK_Button
        '
        Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OK_Button.Location = New System.Drawing.Point(207, 97)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 25)
        Me.OK_Button.Text = "OK"
        '
        'ExtDataDef
        '
        Me.AcceptButton = Me.OK_Button
        Me.ClientSize = New System.Drawing.Size(294, 134)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.OK_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExtDataDef"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Data-Type and Data-Source"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RB_Typ_EGY As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Typ_POS As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents RB_Src_PSD1 As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Src_PSD2 As System.Windows.Forms.RadioButton
    Friend WithEvents OK_Button As System.Windows.Forms.Button
End Class
