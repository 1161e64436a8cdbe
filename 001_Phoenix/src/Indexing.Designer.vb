<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Indexing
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
        Me.lbl_chan = New System.Windows.Forms.Label()
        Me.lbl_q = New System.Windows.Forms.Label()
        Me.lbl_d = New System.Windows.Forms.Label()
        Me.Button_Ok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lbl_chan
        '
        Me.lbl_chan.AutoSize = True
        Me.lbl_chan.Location = New System.Drawing.Point(12, 12)
        Me.lbl_chan.Size = New System.Drawing.Size(200, 13)
        Me.lbl_chan.Text = "Marker"
        Me.lbl_chan.Name = "lbl_chan"
        Me.lbl_chan.TabIndex = 0
        '
        'lbl_q
        '
        Me.lbl_q.AutoSize = True
        Me.lbl_q.Location = New System.Drawing.Point(12, 36)
        Me.lbl_q.Size = New System.Drawing.Size(200, 13)
        Me.lbl_q.Text = "Scattering vector"
        Me.lbl_q.Name = "lbl_q"
        Me.lbl_q.TabIndex = 1
        '
        'lbl_d
        '
        Me.lbl_d.AutoSize = True
        Me.lbl_d.Location = New System.Drawing.Point(12, 60)
        Me.lbl_d.Size = New System.Drawing.Size(200, 13)
        Me.lbl_d.Text = "Lattice spacing"
        Me.lbl_d.Name = "lbl_d"
        Me.lbl_d.TabIndex = 2
        '
        'Button_Ok
        '
        Me.Button_Ok.Location = New System.Drawing.Point(181, 85)
        Me.Button_Ok.Size = New System.Drawing.Size(67, 23)
        Me.Button_Ok.Text = "Close"
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.TabIndex = 3
        '
        'Indexing
        '
        Me.AcceptButton = Me.Button_Ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 120)
        Me.Controls.Add(Me.Button_Ok)
        Me.Controls.Add(Me.lbl_d)
        Me.Controls.Add(Me.lbl_q)
        Me.Controls.Add(Me.lbl_chan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Indexing"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Lattice Spacing"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_chan As System.Windows.Forms.Label
    Friend WithEvents lbl_q As System.Windows.Forms.Label
    Friend WithEvents lbl_d As System.Windows.Forms.Label
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
End Class
