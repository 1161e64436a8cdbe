<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Marker_Cal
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
        Me.lbl_Unit = New System.Windows.Forms.Label()
        Me.CB_Unit = New System.Windows.Forms.ComboBox()
        Me.lbl_Fact0 = New System.Windows.Forms.Label()
        Me.NUD_Fact0 = New System.Windows.Forms.NumericUpDown()
        Me.lbl_Fact1 = New System.Windows.Forms.Label()
        Me.NUD_Fact1 = New System.Windows.Forms.NumericUpDown()
        Me.lbl_Fact2 = New System.Windows.Forms.Label()
        Me.NUD_Fact2 = New System.Windows.Forms.NumericUpDown()
        Me.lbl_Fact3 = New System.Windows.Forms.Label()
        Me.NUD_Fact3 = New System.Windows.Forms.NumericUpDown()
        Me.lbl_Fact4 = New System.Windows.Forms.Label()
        Me.NUD_Fact4 = New System.Windows.Forms.NumericUpDown()
        Me.lbl_Fact5 = New System.Windows.Forms.Label()
        Me.NUD_Fact5 = New System.Windows.Forms.NumericUpDown()
        Me.lbl_Align = New System.Windows.Forms.Label()
        Me.CB_Align = New System.Windows.Forms.ComboBox()
        Me.lbl_Offset1 = New System.Windows.Forms.Label()
        Me.NUD_Offset1 = New System.Windows.Forms.NumericUpDown()
        Me.lbl_Offset2 = New System.Windows.Forms.Label()
        Me.NUD_Offset2 = New System.Windows.Forms.NumericUpDown()
        Me.lbl_Lambda = New System.Windows.Forms.Label()
        Me.NUD_Lambda = New System.Windows.Forms.NumericUpDown()
        Me.Button_Ok = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        CType(Me.NUD_Fact0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_Fact1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_Fact2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_Fact3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_Fact4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_Fact5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_Offset1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_Offset2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_Lambda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbl_Unit, CB_Unit
        '
        Me.lbl_Unit.AutoSize = True
        Me.lbl_Unit.Location = New System.Drawing.Point(12, 16)
        Me.lbl_Unit.Name = "lbl_Unit"
        Me.lbl_Unit.Text = "Marker unit:"
        Me.CB_Unit.Location = New System.Drawing.Point(250, 12)
        Me.CB_Unit.Name = "CB_Unit"
        Me.CB_Unit.Size = New System.Drawing.Size(180, 21)
        Me.CB_Unit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Unit.Items.AddRange(New Object() {"Channel", "Scattering vector q", "Chord distance", "Distance x = 1/q", "Bragg angle", "Energy [keV]", "Wavelength [nm]", "Angle [mrad]"})
        '
        'lbl_Fact0, NUD_Fact0
        '
        Me.lbl_Fact0.AutoSize = True
        Me.lbl_Fact0.Location = New System.Drawing.Point(12, 44)
        Me.lbl_Fact0.Name = "lbl_Fact0"
        Me.lbl_Fact0.Text = "Horiz. width [mm] or value per channel:"
        Me.NUD_Fact0.Location = New System.Drawing.Point(250, 40)
        Me.NUD_Fact0.Name = "NUD_Fact0"
        Me.NUD_Fact0.Size = New System.Drawing.Size(180, 21)
        Me.NUD_Fact0.DecimalPlaces = 5
        Me.NUD_Fact0.Minimum = New Decimal(-1000000)
        Me.NUD_Fact0.Maximum = New Decimal(1000000)
        '
        'lbl_Fact1, NUD_Fact1
        '
        Me.lbl_Fact1.AutoSize = True
        Me.lbl_Fact1.Location = New System.Drawing.Point(12, 72)
        Me.lbl_Fact1.Name = "lbl_Fact1"
        Me.lbl_Fact1.Text = "Vert. width [mm]:"
        Me.NUD_Fact1.Location = New System.Drawing.Point(250, 68)
        Me.NUD_Fact1.Name = "NUD_Fact1"
        Me.NUD_Fact1.Size = New System.Drawing.Size(180, 21)
        Me.NUD_Fact1.DecimalPlaces = 5
        Me.NUD_Fact1.Minimum = New Decimal(-1000000)
        Me.NUD_Fact1.Maximum = New Decimal(1000000)
        '
        'lbl_Fact2, NUD_Fact2
        '
        Me.lbl_Fact2.AutoSize = True
        Me.lbl_Fact2.Location = New System.Drawing.Point(12, 100)
        Me.lbl_Fact2.Name = "lbl_Fact2"
        Me.lbl_Fact2.Text = "Known distance horiz. [ch]:"
        Me.NUD_Fact2.Location = New System.Drawing.Point(250, 96)
        Me.NUD_Fact2.Name = "NUD_Fact2"
        Me.NUD_Fact2.Size = New System.Drawing.Size(180, 21)
        Me.NUD_Fact2.DecimalPlaces = 5
        Me.NUD_Fact2.Minimum = New Decimal(-1000000)
        Me.NUD_Fact2.Maximum = New Decimal(1000000)
        '
        'lbl_Fact3, NUD_Fact3
        '
        Me.lbl_Fact3.AutoSize = True
        Me.lbl_Fact3.Location = New System.Drawing.Point(12, 128)
        Me.lbl_Fact3.Name = "lbl_Fact3"
        Me.lbl_Fact3.Text = "Known distance vert. [ch]:"
        Me.NUD_Fact3.Location = New System.Drawing.Point(250, 124)
        Me.NUD_Fact3.Name = "NUD_Fact3"
        Me.NUD_Fact3.Size = New System.Drawing.Size(180, 21)
        Me.NUD_Fact3.DecimalPlaces = 5
        Me.NUD_Fact3.Minimum = New Decimal(-1000000)
        Me.NUD_Fact3.Maximum = New Decimal(1000000)
        '
        'lbl_Fact4, NUD_Fact4
        '
        Me.lbl_Fact4.AutoSize = True
        Me.lbl_Fact4.Location = New System.Drawing.Point(12, 156)
        Me.lbl_Fact4.Name = "lbl_Fact4"
        Me.lbl_Fact4.Text = "Base length PSD1:"
        Me.NUD_Fact4.Location = New System.Drawing.Point(250, 152)
        Me.NUD_Fact4.Name = "NUD_Fact4"
        Me.NUD_Fact4.Size = New System.Drawing.Size(180, 21)
        Me.NUD_Fact4.DecimalPlaces = 5
        Me.NUD_Fact4.Minimum = New Decimal(-1000000)
        Me.NUD_Fact4.Maximum = New Decimal(1000000)
        '
        'lbl_Fact5, NUD_Fact5
        '
        Me.lbl_Fact5.AutoSize = True
        Me.lbl_Fact5.Location = New System.Drawing.Point(12, 184)
        Me.lbl_Fact5.Name = "lbl_Fact5"
        Me.lbl_Fact5.Text = "Base length PSD2:"
        Me.NUD_Fact5.Location = New System.Drawing.Point(250, 180)
        Me.NUD_Fact5.Name = "NUD_Fact5"
        Me.NUD_Fact5.Size = New System.Drawing.Size(180, 21)
        Me.NUD_Fact5.DecimalPlaces = 5
        Me.NUD_Fact5.Minimum = New Decimal(-1000000)
        Me.NUD_Fact5.Maximum = New Decimal(1000000)
        '
        'lbl_Align, CB_Align
        '
        Me.lbl_Align.AutoSize = True
        Me.lbl_Align.Location = New System.Drawing.Point(12, 212)
        Me.lbl_Align.Name = "lbl_Align"
        Me.lbl_Align.Text = "PSD alignment:"
        Me.CB_Align.Location = New System.Drawing.Point(250, 208)
        Me.CB_Align.Name = "CB_Align"
        Me.CB_Align.Size = New System.Drawing.Size(180, 21)
        Me.CB_Align.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Align.Items.AddRange(New Object() {"1: Translation", "2: PSD tilt", "3: Fixed detector tilt"})
        '
        'lbl_Offset1, NUD_Offset1
        '
        Me.lbl_Offset1.AutoSize = True
        Me.lbl_Offset1.Location = New System.Drawing.Point(12, 240)
        Me.lbl_Offset1.Name = "lbl_Offset1"
        Me.lbl_Offset1.Text = "Offset PSD1 [1/1000 deg]:"
        Me.NUD_Offset1.Location = New System.Drawing.Point(250, 236)
        Me.NUD_Offset1.Name = "NUD_Offset1"
        Me.NUD_Offset1.Size = New System.Drawing.Size(180, 21)
        Me.NUD_Offset1.Minimum = New Decimal(-360000)
        Me.NUD_Offset1.Maximum = New Decimal(360000)
        '
        'lbl_Offset2, NUD_Offset2
        '
        Me.lbl_Offset2.AutoSize = True
        Me.lbl_Offset2.Location = New System.Drawing.Point(12, 268)
        Me.lbl_Offset2.Name = "lbl_Offset2"
        Me.lbl_Offset2.Text = "Offset PSD2 [1/1000 deg]:"
        Me.NUD_Offset2.Location = New System.Drawing.Point(250, 264)
        Me.NUD_Offset2.Name = "NUD_Offset2"
        Me.NUD_Offset2.Size = New System.Drawing.Size(180, 21)
        Me.NUD_Offset2.Minimum = New Decimal(-360000)
        Me.NUD_Offset2.Maximum = New Decimal(360000)
        '
        'lbl_Lambda, NUD_Lambda
        '
        Me.lbl_Lambda.AutoSize = True
        Me.lbl_Lambda.Location = New System.Drawing.Point(12, 296)
        Me.lbl_Lambda.Name = "lbl_Lambda"
        Me.lbl_Lambda.Text = "Wavelength [fm]:"
        Me.NUD_Lambda.Location = New System.Drawing.Point(250, 292)
        Me.NUD_Lambda.Name = "NUD_Lambda"
        Me.NUD_Lambda.Size = New System.Drawing.Size(180, 21)
        Me.NUD_Lambda.Maximum = New Decimal(4294967295L)
        '
        'Button_Ok
        '
        Me.Button_Ok.Location = New System.Drawing.Point(250, 326)
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.Size = New System.Drawing.Size(86, 26)
        Me.Button_Ok.Text = "OK"
        '
        'Button_Cancel
        '
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.Location = New System.Drawing.Point(344, 326)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(86, 26)
        Me.Button_Cancel.Text = "Cancel"
        '
        'Marker_Cal
        '
        Me.AcceptButton = Me.Button_Ok
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(442, 364)
        Me.Controls.Add(Me.lbl_Unit)
        Me.Controls.Add(Me.CB_Unit)
        Me.Controls.Add(Me.lbl_Fact0)
        Me.Controls.Add(Me.NUD_Fact0)
        Me.Controls.Add(Me.lbl_Fact1)
        Me.Controls.Add(Me.NUD_Fact1)
        Me.Controls.Add(Me.lbl_Fact2)
        Me.Controls.Add(Me.NUD_Fact2)
        Me.Controls.Add(Me.lbl_Fact3)
        Me.Controls.Add(Me.NUD_Fact3)
        Me.Controls.Add(Me.lbl_Fact4)
        Me.Controls.Add(Me.NUD_Fact4)
        Me.Controls.Add(Me.lbl_Fact5)
        Me.Controls.Add(Me.NUD_Fact5)
        Me.Controls.Add(Me.lbl_Align)
        Me.Controls.Add(Me.CB_Align)
        Me.Controls.Add(Me.lbl_Offset1)
        Me.Controls.Add(Me.NUD_Offset1)
        Me.Controls.Add(Me.lbl_Offset2)
        Me.Controls.Add(Me.NUD_Offset2)
        Me.Controls.Add(Me.lbl_Lambda)
        Me.Controls.Add(Me.NUD_Lambda)
        Me.Controls.Add(Me.Button_Ok)
        Me.Controls.Add(Me.Button_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Marker_Cal"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Calibrate Marker"
        CType(Me.NUD_Fact0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_Fact1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_Fact2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_Fact3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_Fact4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_Fact5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_Offset1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_Offset2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_Lambda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_Unit As System.Windows.Forms.Label
    Friend WithEvents CB_Unit As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_Fact0 As System.Windows.Forms.Label
    Friend WithEvents NUD_Fact0 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_Fact1 As System.Windows.Forms.Label
    Friend WithEvents NUD_Fact1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_Fact2 As System.Windows.Forms.Label
    Friend WithEvents NUD_Fact2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_Fact3 As System.Windows.Forms.Label
    Friend WithEvents NUD_Fact3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_Fact4 As System.Windows.Forms.Label
    Friend WithEvents NUD_Fact4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_Fact5 As System.Windows.Forms.Label
    Friend WithEvents NUD_Fact5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_Align As System.Windows.Forms.Label
    Friend WithEvents CB_Align As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_Offset1 As System.Windows.Forms.Label
    Friend WithEvents NUD_Offset1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_Offset2 As System.Windows.Forms.Label
    Friend WithEvents NUD_Offset2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_Lambda As System.Windows.Forms.Label
    Friend WithEvents NUD_Lambda As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
End Class
