<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class File_Select
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The dialog disposes itself while ShowDialog runs. Mono never ends a modal loop whose
        ' form has lost its handle, so the dialog is closed here (unless it already was), which
        ' ends ShowDialog, and is disposed once ShowDialog has returned.
        If disposing AndAlso Modal Then
            dispose_pending = True
            If Visible Then Close()
            Exit Sub
        End If
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private dispose_pending As Boolean

    Protected Overrides Sub OnHandleDestroyed(ByVal e As System.EventArgs)
        MyBase.OnHandleDestroyed(e)
        If dispose_pending Then
            dispose_pending = False
            MdiMain.BeginInvoke(New MethodInvoker(AddressOf Dispose))
        End If
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txt_Info = New System.Windows.Forms.TextBox
        Me.pic_graph = New System.Windows.Forms.PictureBox
        Me.GBox_DaTyp = New System.Windows.Forms.GroupBox
        Me.ChkBox_Pos = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.ChkBox_Egy = New System.Windows.Forms.CheckBox
        Me.GBox_Prev = New System.Windows.Forms.GroupBox
        Me.RB_Graph = New System.Windows.Forms.RadioButton
        Me.RB_Data = New System.Windows.Forms.RadioButton
        Me.RB_Text = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.FileListBox = New System.Windows.Forms.ListBox
        Me.lbl_Files = New System.Windows.Forms.Label
        Me.txt_Comment = New System.Windows.Forms.TextBox
        Me.Button_Ok = New System.Windows.Forms.Button
        Me.Button_Explorer = New System.Windows.Forms.Button
        Me.Button_ESC = New System.Windows.Forms.Button
        CType(Me.pic_graph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBox_DaTyp.SuspendLayout()
        Me.GBox_Prev.SuspendLayout()
        Me.SuspendLayout()
        '
        'txt_Info
        '
        Me.txt_Info.Location = New System.Drawing.Point(6, 260)
        Me.txt_Info.Multiline = True
        Me.txt_Info.Name = "txt_Info"
        Me.txt_Info.ReadOnly = True
        Me.txt_Info.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txt_Info.Size = New System.Drawing.Size(465, 155)
        Me.txt_Info.TabIndex = 10
        Me.txt_Info.TabStop = False
        '
        'pic_graph
        '
        Me.pic_graph.BackColor = System.Drawing.Color.White
        Me.pic_graph.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_graph.Location = New System.Drawing.Point(6, 260)
        Me.pic_graph.Name = "pic_graph"
        Me.pic_graph.Size = New System.Drawing.Size(465, 155)
        Me.pic_graph.TabIndex = 11
        Me.pic_graph.TabStop = False
        Me.pic_graph.WaitOnLoad = True
        '
        'GBox_DaTyp
        '
        Me.GBox_DaTyp.Controls.Add(Me.ChkBox_Pos)
        Me.GBox_DaTyp.Controls.Add(Me.Label4)
        Me.GBox_DaTyp.Controls.Add(Me.ChkBox_Egy)
        Me.GBox_DaTyp.Location = New System.Drawing.Point(6, 216)
        Me.GBox_DaTyp.Name = "GBox_DaTyp"
        Me.GBox_DaTyp.Size = New System.Drawing.Size(240, 38)
        Me.GBox_DaTyp.TabIndex = 20
        Me.GBox_DaTyp.TabStop = False
        '
        'ChkBox_Pos
        '
        Me.ChkBox_Pos.AutoSize = True
        Me.ChkBox_Pos.Location = New System.Drawing.Point(89, 12)
        Me.ChkBox_Pos.Name = "ChkBox_Pos"
        Me.ChkBox_Pos.Size = New System.Drawing.Size(63, 17)
        Me.ChkBox_Pos.TabIndex = 3
        Me.ChkBox_Pos.Text = "Position"
        Me.ChkBox_Pos.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Data-Type:"
        '
        'ChkBox_Egy
        '
        Me.ChkBox_Egy.AutoSize = True
        Me.ChkBox_Egy.Location = New System.Drawing.Point(175, 12)
        Me.ChkBox_Egy.Name = "ChkBox_Egy"
        Me.ChkBox_Egy.Size = New System.Drawing.Size(59, 17)
        Me.ChkBox_Egy.TabIndex = 1
        Me.ChkBox_Egy.Text = "Energy"
        Me.ChkBox_Egy.UseVisualStyleBackColor = True
        '
        'GBox_Prev
        '
        Me.GBox_Prev.Controls.Add(Me.RB_Graph)
        Me.GBox_Prev.Controls.Add(Me.RB_Data)
        Me.GBox_Prev.Controls.Add(Me.RB_Text)
        Me.GBox_Prev.Controls.Add(Me.Label1)
        Me.GBox_Prev.Location = New System.Drawing.Point(6, 216)
        Me.GBox_Prev.Name = "GBox_Prev"
        Me.GBox_Prev.Size = New System.Drawing.Size(464, 38)
        Me.GBox_Prev.TabIndex = 21
        Me.GBox_Prev.TabStop = False
        '
        'RB_Graph
        '
        Me.RB_Graph.AutoSize = True
        Me.RB_Graph.Location = New System.Drawing.Point(372, 14)
        Me.RB_Graph.Name = "RB_Graph"
        Me.RB_Graph.Size = New System.Drawing.Size(69, 17)
        Me.RB_Graph.TabIndex = 23
        Me.RB_Graph.Text = "Data Plot"
        Me.RB_Graph.UseVisualStyleBackColor = True
        '
        'RB_Data
        '
        Me.RB_Data.AutoSize = True
        Me.RB_Data.Location = New System.Drawing.Point(246, 14)
        Me.RB_Data.Name = "RB_Data"
        Me.RB_Data.Size = New System.Drawing.Size(73, 17)
        Me.RB_Data.TabIndex = 22
        Me.RB_Data.Text = "Raw Data"
        Me.RB_Data.UseVisualStyleBackColor = True
        '
        'RB_Text
        '
        Me.RB_Text.AutoSize = True
        Me.RB_Text.Location = New System.Drawing.Point(124, 14)
        Me.RB_Text.Name = "RB_Text"
        Me.RB_Text.Size = New System.Drawing.Size(67, 17)
        Me.RB_Text.TabIndex = 21
        Me.RB_Text.Text = "Text-Info"
        Me.RB_Text.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "File-Preview:"
        '
        'FileListBox
        '
        Me.FileListBox.FormattingEnabled = True
        Me.FileListBox.Location = New System.Drawing.Point(6, 25)
        Me.FileListBox.Name = "FileListBox"
        Me.FileListBox.ScrollAlwaysVisible = True
        Me.FileListBox.Size = New System.Drawing.Size(464, 186)
        Me.FileListBox.TabIndex = 23
        '
        'lbl_Files
        '
        Me.lbl_Files.AutoSize = True
        Me.lbl_Files.Location = New System.Drawing.Point(6, 7)
        Me.lbl_Files.Name = "lbl_Files"
        Me.lbl_Files.Size = New System.Drawing.Size(84, 13)
        Me.lbl_Files.TabIndex = 26
        Me.lbl_Files.Text = "Files in Directory"
        '
        'txt_Comment
        '
        Me.txt_Comment.AcceptsReturn = True
        Me.txt_Comment.AcceptsTab = True
        Me.txt_Comment.Location = New System.Drawing.Point(6, 260)
        Me.txt_Comment.Multiline = True
        Me.txt_Comment.Name = "txt_Comment"
        Me.txt_Comment.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txt_Comment.Size = New System.Drawing.Size(465, 151)
        Me.txt_Comment.TabIndex = 27
        '
        'Button_Ok
        '
        Me.Button_Ok.Location = New System.Drawing.Point(275, 422)
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.Size = New System.Drawing.Size(61, 23)
        Me.Button_Ok.TabIndex = 29
        Me.Button_Ok.Text = "&Ok"
        Me.Button_Ok.UseVisualStyleBackColor = True
        '
        'Button_Explorer
        '
        Me.Button_Explorer.Location = New System.Drawing.Point(342, 422)
        Me.Button_Explorer.Name = "Button_Explorer"
        Me.Button_Explorer.Size = New System.Drawing.Size(61, 23)
        Me.Button_Explorer.TabIndex = 30
        Me.Button_Explorer.Text = "&Explorer"
        Me.Button_Explorer.UseVisualStyleBackColor = True
        '
        'Button_ESC
        '
        Me.Button_ESC.Location = New System.Drawing.Point(409, 422)
        Me.Button_ESC.Name = "Button_ESC"
        Me.Button_ESC.Size = New System.Drawing.Size(61, 23)
        Me.Button_ESC.TabIndex = 31
        Me.Button_ESC.Text = "&Cancel"
        Me.Button_ESC.UseVisualStyleBackColor = True
        '
        'File_Select
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(477, 450)
        Me.Controls.Add(Me.Button_ESC)
        Me.Controls.Add(Me.Button_Explorer)
        Me.Controls.Add(Me.Button_Ok)
        Me.Controls.Add(Me.GBox_Prev)
        Me.Controls.Add(Me.GBox_DaTyp)
        Me.Controls.Add(Me.lbl_Files)
        Me.Controls.Add(Me.FileListBox)
        Me.Controls.Add(Me.txt_Comment)
        Me.Controls.Add(Me.txt_Info)
        Me.Controls.Add(Me.pic_graph)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "File_Select"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "File Open/Save"
        Me.TopMost = True
        CType(Me.pic_graph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBox_DaTyp.ResumeLayout(False)
        Me.GBox_DaTyp.PerformLayout()
        Me.GBox_Prev.ResumeLayout(False)
        Me.GBox_Prev.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pic_graph As System.Windows.Forms.PictureBox
    Friend WithEvents GBox_DaTyp As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ChkBox_Egy As System.Windows.Forms.CheckBox
    Friend WithEvents GBox_Prev As System.Windows.Forms.GroupBox
    Friend WithEvents RB_Graph As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Data As System.Windows.Forms.RadioButton
    Friend WithEvents RB_Text As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents FileListBox As System.Windows.Forms.ListBox
    Friend WithEvents lbl_Files As System.Windows.Forms.Label
    Friend WithEvents txt_Comment As System.Windows.Forms.TextBox
    Friend WithEvents txt_Info As System.Windows.Forms.TextBox
    Friend WithEvents ChkBox_Pos As System.Windows.Forms.CheckBox
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
    Friend WithEvents Button_Explorer As System.Windows.Forms.Button
    Friend WithEvents Button_ESC As System.Windows.Forms.Button
End Class
