<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Calc_PeakF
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nud_height = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.nud_width = New System.Windows.Forms.NumericUpDown()
        Me.lst_peaks = New System.Windows.Forms.ListBox()
        Me.Button_Ok = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Size = New System.Drawing.Size(150, 13)
        Me.Label1.Text = "Minimum height [% of maximum]"
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        '
        'nud_height
        '
        Me.nud_height.Location = New System.Drawing.Point(175, 12)
        Me.nud_height.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nud_height.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.nud_height.Size = New System.Drawing.Size(60, 20)
        Me.nud_height.Value = New Decimal(New Integer() {25, 0, 0, 0})
        Me.nud_height.Name = "nud_height"
        Me.nud_height.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 41)
        Me.Label2.Size = New System.Drawing.Size(150, 13)
        Me.Label2.Text = "Smoothing points (each side)"
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 2
        '
        'nud_width
        '
        Me.nud_width.Location = New System.Drawing.Point(175, 38)
        Me.nud_width.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nud_width.Maximum = New Decimal(New Integer() {64, 0, 0, 0})
        Me.nud_width.Size = New System.Drawing.Size(60, 20)
        Me.nud_width.Value = New Decimal(New Integer() {16, 0, 0, 0})
        Me.nud_width.Name = "nud_width"
        Me.nud_width.TabIndex = 3
        '
        'lst_peaks
        '
        Me.lst_peaks.FormattingEnabled = True
        Me.lst_peaks.Location = New System.Drawing.Point(12, 66)
        Me.lst_peaks.Size = New System.Drawing.Size(221, 147)
        Me.lst_peaks.Name = "lst_peaks"
        Me.lst_peaks.TabIndex = 4
        '
        'Button_Ok
        '
        Me.Button_Ok.Location = New System.Drawing.Point(90, 226)
        Me.Button_Ok.Size = New System.Drawing.Size(67, 23)
        Me.Button_Ok.Text = "Find"
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.TabIndex = 5
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Location = New System.Drawing.Point(166, 226)
        Me.Button_Cancel.Size = New System.Drawing.Size(67, 23)
        Me.Button_Cancel.Text = "Close"
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.TabIndex = 6
        '
        'Calc_PeakF
        '
        Me.AcceptButton = Me.Button_Ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(245, 260)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_Ok)
        Me.Controls.Add(Me.lst_peaks)
        Me.Controls.Add(Me.nud_width)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.nud_height)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Calc_PeakF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Peak Finder"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nud_height As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nud_width As System.Windows.Forms.NumericUpDown
    Friend WithEvents lst_peaks As System.Windows.Forms.ListBox
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
End Class
