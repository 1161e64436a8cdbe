<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Child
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
        Me.Panel_Info = New System.Windows.Forms.Panel()
        Me.lbl_info1 = New System.Windows.Forms.Label()
        Me.lbl_info2 = New System.Windows.Forms.Label()
        Me.lbl_info3 = New System.Windows.Forms.Label()
        Me.lbl_mark1 = New System.Windows.Forms.Label()
        Me.lbl_mark2 = New System.Windows.Forms.Label()
        Me.lbl_mark3 = New System.Windows.Forms.Label()
        Me.lbl_mark4 = New System.Windows.Forms.Label()
        Me.PB_Plot = New System.Windows.Forms.PictureBox()
        Me.PB_x_scale = New System.Windows.Forms.PictureBox()
        Me.Panel_Info.SuspendLayout()
        CType(Me.PB_Plot, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB_x_scale, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel_Info
        '
        Me.Panel_Info.Controls.Add(Me.lbl_info1)
        Me.Panel_Info.Controls.Add(Me.lbl_info2)
        Me.Panel_Info.Controls.Add(Me.lbl_info3)
        Me.Panel_Info.Controls.Add(Me.lbl_mark1)
        Me.Panel_Info.Controls.Add(Me.lbl_mark2)
        Me.Panel_Info.Controls.Add(Me.lbl_mark3)
        Me.Panel_Info.Controls.Add(Me.lbl_mark4)
        Me.Panel_Info.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_Info.Height = 36
        Me.Panel_Info.Name = "Panel_Info"
        '
        'lbl_info1, lbl_info2: scale and data of the spectrum
        '
        Me.lbl_info1.AutoSize = True
        Me.lbl_info1.Location = New System.Drawing.Point(0, 2)
        Me.lbl_info1.Name = "lbl_info1"
        Me.lbl_info2.AutoSize = True
        Me.lbl_info2.Location = New System.Drawing.Point(200, 2)
        Me.lbl_info2.Name = "lbl_info2"
        '
        'lbl_info3: results of a fit or of the flatness calculation
        '
        Me.lbl_info3.AutoSize = True
        Me.lbl_info3.Location = New System.Drawing.Point(0, 19)
        Me.lbl_info3.Name = "lbl_info3"
        Me.lbl_info3.Visible = False
        '
        'lbl_mark1 .. lbl_mark4: marker positions, placed side by side by Marker_Show
        '
        Me.lbl_mark1.AutoSize = True
        Me.lbl_mark1.Location = New System.Drawing.Point(0, 19)
        Me.lbl_mark1.Name = "lbl_mark1"
        Me.lbl_mark1.Visible = False
        Me.lbl_mark2.AutoSize = True
        Me.lbl_mark2.Location = New System.Drawing.Point(100, 19)
        Me.lbl_mark2.Name = "lbl_mark2"
        Me.lbl_mark2.Visible = False
        Me.lbl_mark3.AutoSize = True
        Me.lbl_mark3.Location = New System.Drawing.Point(200, 19)
        Me.lbl_mark3.Name = "lbl_mark3"
        Me.lbl_mark3.Visible = False
        Me.lbl_mark4.AutoSize = True
        Me.lbl_mark4.Location = New System.Drawing.Point(300, 19)
        Me.lbl_mark4.Name = "lbl_mark4"
        Me.lbl_mark4.Visible = False
        '
        'PB_Plot: the plot area
        '
        Me.PB_Plot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PB_Plot.Name = "PB_Plot"
        Me.PB_Plot.TabStop = False
        '
        'PB_x_scale: the x axis
        '
        Me.PB_x_scale.BackColor = System.Drawing.SystemColors.Control
        Me.PB_x_scale.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PB_x_scale.Height = 20
        Me.PB_x_scale.Name = "PB_x_scale"
        Me.PB_x_scale.TabStop = False
        '
        'Child
        '
        Me.ClientSize = New System.Drawing.Size(500, 300)
        Me.Controls.Add(Me.PB_Plot)
        Me.Controls.Add(Me.PB_x_scale)
        Me.Controls.Add(Me.Panel_Info)
        Me.KeyPreview = True
        Me.Name = "Child"
        Me.ShowIcon = False
        Me.Panel_Info.ResumeLayout(False)
        Me.Panel_Info.PerformLayout()
        CType(Me.PB_Plot, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB_x_scale, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel_Info As System.Windows.Forms.Panel
    Friend WithEvents lbl_info1 As System.Windows.Forms.Label
    Friend WithEvents lbl_info2 As System.Windows.Forms.Label
    Friend WithEvents lbl_info3 As System.Windows.Forms.Label
    Friend WithEvents lbl_mark1 As System.Windows.Forms.Label
    Friend WithEvents lbl_mark2 As System.Windows.Forms.Label
    Friend WithEvents lbl_mark3 As System.Windows.Forms.Label
    Friend WithEvents lbl_mark4 As System.Windows.Forms.Label
    Friend WithEvents PB_Plot As System.Windows.Forms.PictureBox
    Friend WithEvents PB_x_scale As System.Windows.Forms.PictureBox
End Class
