<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Printing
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
        Me.PrintDoc = New System.Drawing.Printing.PrintDocument()
        Me.PB_Page = New System.Windows.Forms.PictureBox()
        Me.cmd_print = New System.Windows.Forms.Button()
        Me.cmd_close = New System.Windows.Forms.Button()
        CType(Me.PB_Page, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PB_Page: the first page, drawn as PrintDoc prints it
        '
        Me.PB_Page.BackColor = System.Drawing.Color.White
        Me.PB_Page.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PB_Page.Location = New System.Drawing.Point(12, 12)
        Me.PB_Page.Name = "PB_Page"
        Me.PB_Page.Size = New System.Drawing.Size(396, 560)
        Me.PB_Page.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PB_Page.TabStop = False
        '
        'cmd_print
        '
        Me.cmd_print.Location = New System.Drawing.Point(252, 585)
        Me.cmd_print.Name = "cmd_print"
        Me.cmd_print.Size = New System.Drawing.Size(75, 23)
        Me.cmd_print.TabIndex = 1
        Me.cmd_print.Text = "&Print..."
        '
        'cmd_close
        '
        Me.cmd_close.Location = New System.Drawing.Point(333, 585)
        Me.cmd_close.Name = "cmd_close"
        Me.cmd_close.Size = New System.Drawing.Size(75, 23)
        Me.cmd_close.TabIndex = 2
        Me.cmd_close.Text = "&Close"
        '
        'Printing
        '
        Me.ClientSize = New System.Drawing.Size(420, 620)
        Me.Controls.Add(Me.cmd_close)
        Me.Controls.Add(Me.cmd_print)
        Me.Controls.Add(Me.PB_Page)
        Me.CancelButton = Me.cmd_close
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Printing"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = " Print Configuration"
        CType(Me.PB_Page, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PrintDoc As System.Drawing.Printing.PrintDocument
    Friend WithEvents PB_Page As System.Windows.Forms.PictureBox
    Friend WithEvents cmd_print As System.Windows.Forms.Button
    Friend WithEvents cmd_close As System.Windows.Forms.Button
End Class
