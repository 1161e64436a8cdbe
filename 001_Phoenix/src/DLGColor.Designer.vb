<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DLGColor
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
        Me.GroupBox_Colors = New System.Windows.Forms.GroupBox()
        Me.Button_Back = New System.Windows.Forms.Button()
        Me.Panel_Back = New System.Windows.Forms.Panel()
        Me.Button_Draw = New System.Windows.Forms.Button()
        Me.Panel_Draw = New System.Windows.Forms.Panel()
        Me.lbl_FitLine = New System.Windows.Forms.Label()
        Me.CB_FitLine = New System.Windows.Forms.ComboBox()
        Me.GroupBox_Style = New System.Windows.Forms.GroupBox()
        Me.RB_Points = New System.Windows.Forms.RadioButton()
        Me.RB_Lines = New System.Windows.Forms.RadioButton()
        Me.RB_Columns = New System.Windows.Forms.RadioButton()
        Me.Button_Ok = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.GroupBox_Colors.SuspendLayout()
        Me.GroupBox_Style.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox_Colors
        '
        Me.GroupBox_Colors.Controls.Add(Me.Button_Back)
        Me.GroupBox_Colors.Controls.Add(Me.Panel_Back)
        Me.GroupBox_Colors.Controls.Add(Me.Button_Draw)
        Me.GroupBox_Colors.Controls.Add(Me.Panel_Draw)
        Me.GroupBox_Colors.Controls.Add(Me.lbl_FitLine)
        Me.GroupBox_Colors.Controls.Add(Me.CB_FitLine)
        Me.GroupBox_Colors.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox_Colors.Name = "GroupBox_Colors"
        Me.GroupBox_Colors.Size = New System.Drawing.Size(220, 120)
        Me.GroupBox_Colors.Text = "Colors"
        '
        'Button_Back
        '
        Me.Button_Back.Location = New System.Drawing.Point(12, 20)
        Me.Button_Back.Name = "Button_Back"
        Me.Button_Back.Size = New System.Drawing.Size(110, 26)
        Me.Button_Back.Text = "&Background..."
        '
        'Panel_Back
        '
        Me.Panel_Back.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Back.Location = New System.Drawing.Point(134, 22)
        Me.Panel_Back.Name = "Panel_Back"
        Me.Panel_Back.Size = New System.Drawing.Size(70, 22)
        '
        'Button_Draw
        '
        Me.Button_Draw.Location = New System.Drawing.Point(12, 52)
        Me.Button_Draw.Name = "Button_Draw"
        Me.Button_Draw.Size = New System.Drawing.Size(110, 26)
        Me.Button_Draw.Text = "&Drawing..."
        '
        'Panel_Draw
        '
        Me.Panel_Draw.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Draw.Location = New System.Drawing.Point(134, 54)
        Me.Panel_Draw.Name = "Panel_Draw"
        Me.Panel_Draw.Size = New System.Drawing.Size(70, 22)
        '
        'lbl_FitLine
        '
        Me.lbl_FitLine.AutoSize = True
        Me.lbl_FitLine.Location = New System.Drawing.Point(12, 90)
        Me.lbl_FitLine.Name = "lbl_FitLine"
        Me.lbl_FitLine.Text = "Fit line:"
        '
        'CB_FitLine: the fit line colour fitline_col, 0 to 7 in the order of QBColor
        '
        Me.CB_FitLine.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_FitLine.Items.AddRange(New Object() {"Black", "Blue", "Green", "Cyan", "Red", "Magenta", "Yellow", "White"})
        Me.CB_FitLine.Location = New System.Drawing.Point(84, 86)
        Me.CB_FitLine.Name = "CB_FitLine"
        Me.CB_FitLine.Size = New System.Drawing.Size(120, 21)
        '
        'GroupBox_Style
        '
        Me.GroupBox_Style.Controls.Add(Me.RB_Points)
        Me.GroupBox_Style.Controls.Add(Me.RB_Lines)
        Me.GroupBox_Style.Controls.Add(Me.RB_Columns)
        Me.GroupBox_Style.Location = New System.Drawing.Point(244, 12)
        Me.GroupBox_Style.Name = "GroupBox_Style"
        Me.GroupBox_Style.Size = New System.Drawing.Size(120, 120)
        Me.GroupBox_Style.Text = "Draw Style"
        '
        'RB_Points
        '
        Me.RB_Points.AutoSize = True
        Me.RB_Points.Location = New System.Drawing.Point(12, 24)
        Me.RB_Points.Name = "RB_Points"
        Me.RB_Points.Text = "&Points"
        '
        'RB_Lines
        '
        Me.RB_Lines.AutoSize = True
        Me.RB_Lines.Location = New System.Drawing.Point(12, 54)
        Me.RB_Lines.Name = "RB_Lines"
        Me.RB_Lines.Text = "&Lines"
        '
        'RB_Columns
        '
        Me.RB_Columns.AutoSize = True
        Me.RB_Columns.Location = New System.Drawing.Point(12, 84)
        Me.RB_Columns.Name = "RB_Columns"
        Me.RB_Columns.Text = "C&olumns"
        '
        'Button_Ok
        '
        Me.Button_Ok.Location = New System.Drawing.Point(184, 144)
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.Size = New System.Drawing.Size(86, 26)
        Me.Button_Ok.Text = "OK"
        '
        'Button_Cancel
        '
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.Location = New System.Drawing.Point(278, 144)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.Button_Cancel.Text = "Cancel"
        '
        'DLGColor
        '
        Me.AcceptButton = Me.Button_Ok
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(376, 182)
        Me.Controls.Add(Me.GroupBox_Colors)
        Me.Controls.Add(Me.GroupBox_Style)
        Me.Controls.Add(Me.Button_Ok)
        Me.Controls.Add(Me.Button_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DLGColor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Colors & Style"
        Me.GroupBox_Colors.ResumeLayout(False)
        Me.GroupBox_Colors.PerformLayout()
        Me.GroupBox_Style.ResumeLayout(False)
        Me.GroupBox_Style.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox_Colors As System.Windows.Forms.GroupBox
    Friend WithEvents Button_Back As System.Windows.Forms.Button
    Friend WithEvents Panel_Back As System.Windows.Forms.Panel
    Friend WithEvents Button_Draw As System.Windows.Forms.Button
    Friend WithEvents Panel_Draw As System.Windows.Forms.Panel
    Friend WithEvents lbl_FitLine As System.Windows.Forms.Label
    Friend WithEvents CB_FitLine As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox_Style As System.Windows.Forms.GroupBox
    Friend WithEvents RB_Points As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Lines As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Columns As System.Windows.Forms.RadioButton
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
End Class
