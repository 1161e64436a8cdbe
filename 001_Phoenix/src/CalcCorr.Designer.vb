<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CalcCorr
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rb_acf = New System.Windows.Forms.RadioButton()
        Me.rb_ccf = New System.Windows.Forms.RadioButton()
        Me.cmb_spectra = New System.Windows.Forms.ComboBox()
        Me.Button_Ok = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rb_acf
        '
        Me.rb_acf.AutoSize = True
        Me.rb_acf.Checked = True
        Me.rb_acf.Location = New System.Drawing.Point(12, 12)
        Me.rb_acf.Size = New System.Drawing.Size(150, 17)
        Me.rb_acf.Text = "Auto-correlation (ACF)"
        Me.rb_acf.Name = "rb_acf"
        Me.rb_acf.TabIndex = 0
        '
        'rb_ccf
        '
        Me.rb_ccf.AutoSize = True
        Me.rb_ccf.Location = New System.Drawing.Point(12, 38)
        Me.rb_ccf.Size = New System.Drawing.Size(150, 17)
        Me.rb_ccf.Text = "Cross-correlation (CCF) with:"
        Me.rb_ccf.Name = "rb_ccf"
        Me.rb_ccf.TabIndex = 1
        '
        'cmb_spectra
        '
        Me.cmb_spectra.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmb_spectra.FormattingEnabled = True
        Me.cmb_spectra.Location = New System.Drawing.Point(12, 62)
        Me.cmb_spectra.Size = New System.Drawing.Size(221, 21)
        Me.cmb_spectra.Name = "cmb_spectra"
        Me.cmb_spectra.TabIndex = 2
        '
        'Button_Ok
        '
        Me.Button_Ok.Location = New System.Drawing.Point(90, 105)
        Me.Button_Ok.Size = New System.Drawing.Size(67, 23)
        Me.Button_Ok.Text = "OK"
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.TabIndex = 3
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Location = New System.Drawing.Point(166, 105)
        Me.Button_Cancel.Size = New System.Drawing.Size(67, 23)
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.TabIndex = 4
        '
        'CalcCorr
        '
        Me.AcceptButton = Me.Button_Ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(245, 140)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_Ok)
        Me.Controls.Add(Me.cmb_spectra)
        Me.Controls.Add(Me.rb_ccf)
        Me.Controls.Add(Me.rb_acf)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CalcCorr"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Correlation"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rb_acf As System.Windows.Forms.RadioButton
    Friend WithEvents rb_ccf As System.Windows.Forms.RadioButton
    Friend WithEvents cmb_spectra As System.Windows.Forms.ComboBox
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
End Class
