<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Zoom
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
        Me.lbl_From = New System.Windows.Forms.Label()
        Me.NUD_From = New System.Windows.Forms.NumericUpDown()
        Me.lbl_To = New System.Windows.Forms.Label()
        Me.NUD_To = New System.Windows.Forms.NumericUpDown()
        Me.Button_Ok = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        CType(Me.NUD_From, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_To, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lbl_From
        '
        Me.lbl_From.AutoSize = True
        Me.lbl_From.Location = New System.Drawing.Point(12, 16)
        Me.lbl_From.Name = "lbl_From"
        Me.lbl_From.Text = "From channel:"
        '
        'NUD_From
        '
        Me.NUD_From.Location = New System.Drawing.Point(110, 12)
        Me.NUD_From.Name = "NUD_From"
        Me.NUD_From.Size = New System.Drawing.Size(90, 20)
        '
        'lbl_To
        '
        Me.lbl_To.AutoSize = True
        Me.lbl_To.Location = New System.Drawing.Point(12, 46)
        Me.lbl_To.Name = "lbl_To"
        Me.lbl_To.Text = "To channel:"
        '
        'NUD_To
        '
        Me.NUD_To.Location = New System.Drawing.Point(110, 42)
        Me.NUD_To.Name = "NUD_To"
        Me.NUD_To.Size = New System.Drawing.Size(90, 20)
        '
        'Button_Ok
        '
        Me.Button_Ok.Location = New System.Drawing.Point(12, 78)
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.Size = New System.Drawing.Size(88, 26)
        Me.Button_Ok.Text = "OK"
        '
        'Button_Cancel
        '
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button_Cancel.Location = New System.Drawing.Point(112, 78)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(88, 26)
        Me.Button_Cancel.Text = "Cancel"
        '
        'Zoom
        '
        Me.AcceptButton = Me.Button_Ok
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(214, 116)
        Me.Controls.Add(Me.lbl_From)
        Me.Controls.Add(Me.NUD_From)
        Me.Controls.Add(Me.lbl_To)
        Me.Controls.Add(Me.NUD_To)
        Me.Controls.Add(Me.Button_Ok)
        Me.Controls.Add(Me.Button_Cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Zoom"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Zoom"
        CType(Me.NUD_From, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_To, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_From As System.Windows.Forms.Label
    Friend WithEvents NUD_From As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbl_To As System.Windows.Forms.Label
    Friend WithEvents NUD_To As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
End Class
