<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Calc_FFTs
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
        Me.rb_fft = New System.Windows.Forms.RadioButton()
        Me.rb_ifft = New System.Windows.Forms.RadioButton()
        Me.Button_Ok = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'rb_fft
        '
        Me.rb_fft.AutoSize = True
        Me.rb_fft.Checked = True
        Me.rb_fft.Location = New System.Drawing.Point(12, 12)
        Me.rb_fft.Size = New System.Drawing.Size(150, 17)
        Me.rb_fft.Text = "Fourier transform (FFT)"
        Me.rb_fft.Name = "rb_fft"
        Me.rb_fft.TabIndex = 0
        '
        'rb_ifft
        '
        Me.rb_ifft.AutoSize = True
        Me.rb_ifft.Location = New System.Drawing.Point(12, 38)
        Me.rb_ifft.Size = New System.Drawing.Size(150, 17)
        Me.rb_ifft.Text = "Inverse transform (IFFT)"
        Me.rb_ifft.Name = "rb_ifft"
        Me.rb_ifft.TabIndex = 1
        '
        'Button_Ok
        '
        Me.Button_Ok.Location = New System.Drawing.Point(90, 75)
        Me.Button_Ok.Size = New System.Drawing.Size(67, 23)
        Me.Button_Ok.Text = "OK"
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.TabIndex = 2
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Location = New System.Drawing.Point(166, 75)
        Me.Button_Cancel.Size = New System.Drawing.Size(67, 23)
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.TabIndex = 3
        '
        'Calc_FFTs
        '
        Me.AcceptButton = Me.Button_Ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(245, 110)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_Ok)
        Me.Controls.Add(Me.rb_ifft)
        Me.Controls.Add(Me.rb_fft)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Calc_FFTs"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Fourier Transform"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rb_fft As System.Windows.Forms.RadioButton
    Friend WithEvents rb_ifft As System.Windows.Forms.RadioButton
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
End Class
