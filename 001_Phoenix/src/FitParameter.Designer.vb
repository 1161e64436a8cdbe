<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FitParameter
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.NUD_GL_MIX = New System.Windows.Forms.NumericUpDown()
        Me.NUD_R_FACT = New System.Windows.Forms.NumericUpDown()
        Me.NUD_E_FACT = New System.Windows.Forms.NumericUpDown()
        Me.NUD_M_FACT = New System.Windows.Forms.NumericUpDown()
        Me.NUD_S_FACT = New System.Windows.Forms.NumericUpDown()
        Me.cmb_LineCol = New System.Windows.Forms.ComboBox()
        Me.Button_Ok = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        CType(Me.NUD_GL_MIX, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_R_FACT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_E_FACT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_M_FACT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_S_FACT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Labels
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Gauss/Lorentz: Lorentz share (%)"
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Log-Normal: rho x 100"
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Error Peak: Const x 100"
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 106)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Pearson VII: Const x 100"
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 136)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Student's Approx.: Const"
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 166)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Fit line colour"
        '
        'NUD_GL_MIX .. NUD_S_FACT: the [FIT] constants within the bounds Get_INI_StartUp reads them with
        '
        Me.NUD_GL_MIX.Location = New System.Drawing.Point(220, 14)
        Me.NUD_GL_MIX.Minimum = New Decimal(1)
        Me.NUD_GL_MIX.Maximum = New Decimal(99)
        Me.NUD_GL_MIX.Name = "NUD_GL_MIX"
        Me.NUD_GL_MIX.Size = New System.Drawing.Size(80, 20)
        Me.NUD_GL_MIX.TabIndex = 0
        Me.NUD_R_FACT.Location = New System.Drawing.Point(220, 44)
        Me.NUD_R_FACT.Minimum = New Decimal(10)
        Me.NUD_R_FACT.Maximum = New Decimal(99)
        Me.NUD_R_FACT.Name = "NUD_R_FACT"
        Me.NUD_R_FACT.Size = New System.Drawing.Size(80, 20)
        Me.NUD_R_FACT.TabIndex = 1
        Me.NUD_E_FACT.Location = New System.Drawing.Point(220, 74)
        Me.NUD_E_FACT.Minimum = New Decimal(50)
        Me.NUD_E_FACT.Maximum = New Decimal(200)
        Me.NUD_E_FACT.Name = "NUD_E_FACT"
        Me.NUD_E_FACT.Size = New System.Drawing.Size(80, 20)
        Me.NUD_E_FACT.TabIndex = 2
        Me.NUD_M_FACT.Location = New System.Drawing.Point(220, 104)
        Me.NUD_M_FACT.Minimum = New Decimal(10)
        Me.NUD_M_FACT.Maximum = New Decimal(1000)
        Me.NUD_M_FACT.Name = "NUD_M_FACT"
        Me.NUD_M_FACT.Size = New System.Drawing.Size(80, 20)
        Me.NUD_M_FACT.TabIndex = 3
        Me.NUD_S_FACT.Location = New System.Drawing.Point(220, 134)
        Me.NUD_S_FACT.Minimum = New Decimal(1)
        Me.NUD_S_FACT.Maximum = New Decimal(1000)
        Me.NUD_S_FACT.Name = "NUD_S_FACT"
        Me.NUD_S_FACT.Size = New System.Drawing.Size(80, 20)
        Me.NUD_S_FACT.TabIndex = 4
        '
        'cmb_LineCol: LineCol 0..7 in the order of QBColor
        '
        Me.cmb_LineCol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_LineCol.Items.AddRange(New Object() {"Black", "Blue", "Green", "Cyan", "Red", "Magenta", "Yellow", "White"})
        Me.cmb_LineCol.Location = New System.Drawing.Point(220, 163)
        Me.cmb_LineCol.Name = "cmb_LineCol"
        Me.cmb_LineCol.Size = New System.Drawing.Size(80, 21)
        Me.cmb_LineCol.TabIndex = 5
        '
        'Button_Ok
        '
        Me.Button_Ok.Location = New System.Drawing.Point(140, 200)
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.Size = New System.Drawing.Size(75, 23)
        Me.Button_Ok.TabIndex = 6
        Me.Button_Ok.Text = "OK"
        '
        'Button_Cancel
        '
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.Location = New System.Drawing.Point(225, 200)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.Button_Cancel.TabIndex = 7
        Me.Button_Cancel.Text = "Cancel"
        '
        'FitParameter
        '
        Me.AcceptButton = Me.Button_Ok
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(314, 236)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.NUD_GL_MIX)
        Me.Controls.Add(Me.NUD_R_FACT)
        Me.Controls.Add(Me.NUD_E_FACT)
        Me.Controls.Add(Me.NUD_M_FACT)
        Me.Controls.Add(Me.NUD_S_FACT)
        Me.Controls.Add(Me.cmb_LineCol)
        Me.Controls.Add(Me.Button_Ok)
        Me.Controls.Add(Me.Button_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FitParameter"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Fit Parameter"
        CType(Me.NUD_GL_MIX, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_R_FACT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_E_FACT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_M_FACT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_S_FACT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents NUD_GL_MIX As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUD_R_FACT As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUD_E_FACT As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUD_M_FACT As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUD_S_FACT As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmb_LineCol As System.Windows.Forms.ComboBox
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
End Class
