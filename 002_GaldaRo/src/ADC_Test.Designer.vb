<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ADC_Test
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
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lbl_psd1 = New System.Windows.Forms.Label()
        Me.lbl_psd2 = New System.Windows.Forms.Label()
        Me.lbl_adc = New System.Windows.Forms.Label()
        Me.lbl_adc1 = New System.Windows.Forms.Label()
        Me.lbl_adc2 = New System.Windows.Forms.Label()
        Me.lbl_egy = New System.Windows.Forms.Label()
        Me.lbl_egy1 = New System.Windows.Forms.Label()
        Me.lbl_egy2 = New System.Windows.Forms.Label()
        Me.lbl_pos = New System.Windows.Forms.Label()
        Me.lbl_pos1 = New System.Windows.Forms.Label()
        Me.lbl_pos2 = New System.Windows.Forms.Label()
        Me.lbl_det = New System.Windows.Forms.Label()
        Me.lbl_det1 = New System.Windows.Forms.Label()
        Me.lbl_det2 = New System.Windows.Forms.Label()
        Me.cmd_close = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lbl_psd1
        '
        Me.lbl_psd1.AutoSize = True
        Me.lbl_psd1.Location = New System.Drawing.Point(140, 12)
        Me.lbl_psd1.Name = "lbl_psd1"
        Me.lbl_psd1.Text = "PSD1"
        '
        'lbl_psd2
        '
        Me.lbl_psd2.AutoSize = True
        Me.lbl_psd2.Location = New System.Drawing.Point(230, 12)
        Me.lbl_psd2.Name = "lbl_psd2"
        Me.lbl_psd2.Text = "PSD2"
        '
        'lbl_adc
        '
        Me.lbl_adc.AutoSize = True
        Me.lbl_adc.Location = New System.Drawing.Point(12, 35)
        Me.lbl_adc.Name = "lbl_adc"
        Me.lbl_adc.Text = "ADC-Rate:"
        '
        'lbl_adc1
        '
        Me.lbl_adc1.AutoSize = True
        Me.lbl_adc1.Location = New System.Drawing.Point(140, 35)
        Me.lbl_adc1.Name = "lbl_adc1"
        Me.lbl_adc1.Text = "0"
        '
        'lbl_adc2
        '
        Me.lbl_adc2.AutoSize = True
        Me.lbl_adc2.Location = New System.Drawing.Point(230, 35)
        Me.lbl_adc2.Name = "lbl_adc2"
        Me.lbl_adc2.Text = "0"
        '
        'lbl_egy
        '
        Me.lbl_egy.AutoSize = True
        Me.lbl_egy.Location = New System.Drawing.Point(12, 57)
        Me.lbl_egy.Name = "lbl_egy"
        Me.lbl_egy.Text = "Energy-Rate:"
        '
        'lbl_egy1
        '
        Me.lbl_egy1.AutoSize = True
        Me.lbl_egy1.Location = New System.Drawing.Point(140, 57)
        Me.lbl_egy1.Name = "lbl_egy1"
        Me.lbl_egy1.Text = "0"
        '
        'lbl_egy2
        '
        Me.lbl_egy2.AutoSize = True
        Me.lbl_egy2.Location = New System.Drawing.Point(230, 57)
        Me.lbl_egy2.Name = "lbl_egy2"
        Me.lbl_egy2.Text = "0"
        '
        'lbl_pos
        '
        Me.lbl_pos.AutoSize = True
        Me.lbl_pos.Location = New System.Drawing.Point(12, 79)
        Me.lbl_pos.Name = "lbl_pos"
        Me.lbl_pos.Text = "Position-Rate:"
        '
        'lbl_pos1
        '
        Me.lbl_pos1.AutoSize = True
        Me.lbl_pos1.Location = New System.Drawing.Point(140, 79)
        Me.lbl_pos1.Name = "lbl_pos1"
        Me.lbl_pos1.Text = "0"
        '
        'lbl_pos2
        '
        Me.lbl_pos2.AutoSize = True
        Me.lbl_pos2.Location = New System.Drawing.Point(230, 79)
        Me.lbl_pos2.Name = "lbl_pos2"
        Me.lbl_pos2.Text = "0"
        '
        'lbl_det
        '
        Me.lbl_det.AutoSize = True
        Me.lbl_det.Location = New System.Drawing.Point(12, 101)
        Me.lbl_det.Name = "lbl_det"
        Me.lbl_det.Text = "Trigger-Rate:"
        '
        'lbl_det1
        '
        Me.lbl_det1.AutoSize = True
        Me.lbl_det1.Location = New System.Drawing.Point(140, 101)
        Me.lbl_det1.Name = "lbl_det1"
        Me.lbl_det1.Text = "0"
        '
        'lbl_det2
        '
        Me.lbl_det2.AutoSize = True
        Me.lbl_det2.Location = New System.Drawing.Point(230, 101)
        Me.lbl_det2.Name = "lbl_det2"
        Me.lbl_det2.Text = "0"
        '
        'cmd_close
        '
        Me.cmd_close.Location = New System.Drawing.Point(233, 130)
        Me.cmd_close.Name = "cmd_close"
        Me.cmd_close.Size = New System.Drawing.Size(75, 23)
        Me.cmd_close.TabIndex = 0
        Me.cmd_close.Text = "&Close"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'ADC_Test
        '
        Me.ClientSize = New System.Drawing.Size(320, 165)
        Me.Controls.Add(Me.cmd_close)
        Me.Controls.Add(Me.lbl_det2)
        Me.Controls.Add(Me.lbl_det1)
        Me.Controls.Add(Me.lbl_det)
        Me.Controls.Add(Me.lbl_pos2)
        Me.Controls.Add(Me.lbl_pos1)
        Me.Controls.Add(Me.lbl_pos)
        Me.Controls.Add(Me.lbl_egy2)
        Me.Controls.Add(Me.lbl_egy1)
        Me.Controls.Add(Me.lbl_egy)
        Me.Controls.Add(Me.lbl_adc2)
        Me.Controls.Add(Me.lbl_adc1)
        Me.Controls.Add(Me.lbl_adc)
        Me.Controls.Add(Me.lbl_psd2)
        Me.Controls.Add(Me.lbl_psd1)
        Me.CancelButton = Me.cmd_close
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ADC_Test"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " ADC-Test"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lbl_psd1 As System.Windows.Forms.Label
    Friend WithEvents lbl_psd2 As System.Windows.Forms.Label
    Friend WithEvents lbl_adc As System.Windows.Forms.Label
    Friend WithEvents lbl_adc1 As System.Windows.Forms.Label
    Friend WithEvents lbl_adc2 As System.Windows.Forms.Label
    Friend WithEvents lbl_egy As System.Windows.Forms.Label
    Friend WithEvents lbl_egy1 As System.Windows.Forms.Label
    Friend WithEvents lbl_egy2 As System.Windows.Forms.Label
    Friend WithEvents lbl_pos As System.Windows.Forms.Label
    Friend WithEvents lbl_pos1 As System.Windows.Forms.Label
    Friend WithEvents lbl_pos2 As System.Windows.Forms.Label
    Friend WithEvents lbl_det As System.Windows.Forms.Label
    Friend WithEvents lbl_det1 As System.Windows.Forms.Label
    Friend WithEvents lbl_det2 As System.Windows.Forms.Label
    Friend WithEvents cmd_close As System.Windows.Forms.Button
End Class
