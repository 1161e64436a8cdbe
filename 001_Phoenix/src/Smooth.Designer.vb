<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Smooth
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
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Button_Ok = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.HSc_SavGolL = New System.Windows.Forms.HScrollBar()
        Me.HSc_SavGolR = New System.Windows.Forms.HScrollBar()
        Me.cmb_order = New System.Windows.Forms.ComboBox()
        Me.lbl_savgolL = New System.Windows.Forms.Label()
        Me.lbl_savgolR = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Button_Ok, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Button_Cancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(87, 120)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Button_Ok
        '
        Me.Button_Ok.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button_Ok.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button_Ok.Location = New System.Drawing.Point(3, 3)
        Me.Button_Ok.Name = "Button_Ok"
        Me.Button_Ok.Size = New System.Drawing.Size(67, 23)
        Me.Button_Ok.TabIndex = 0
        Me.Button_Ok.Text = "OK"
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button_Cancel.Location = New System.Drawing.Point(76, 3)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(67, 23)
        Me.Button_Cancel.TabIndex = 1
        Me.Button_Cancel.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Data points left"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 55)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Data points right"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(11, 87)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(97, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Order of polynomial"
        '
        '
        'HSc_SavGolL
        '
        Me.HSc_SavGolL.Location = New System.Drawing.Point(92, 22)
        Me.HSc_SavGolL.Maximum = 64
        Me.HSc_SavGolL.Name = "HSc_SavGolL"
        Me.HSc_SavGolL.Size = New System.Drawing.Size(108, 15)
        Me.HSc_SavGolL.TabIndex = 5
        '
        'HSc_SavGolR
        '
        Me.HSc_SavGolR.Location = New System.Drawing.Point(99, 52)
        Me.HSc_SavGolR.Maximum = 64
        Me.HSc_SavGolR.Name = "HSc_SavGolR"
        Me.HSc_SavGolR.Size = New System.Drawing.Size(101, 16)
        Me.HSc_SavGolR.TabIndex = 6
        '
        'cmb_order
        '
        Me.cmb_order.FormattingEnabled = True
        Me.cmb_order.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.cmb_order.Location = New System.Drawing.Point(118, 84)
        Me.cmb_order.Name = "cmb_order"
        Me.cmb_order.Size = New System.Drawing.Size(114, 21)
        Me.cmb_order.TabIndex = 7
        '
        '
        'lbl_savgolL
        '
        Me.lbl_savgolL.AutoSize = True
        Me.lbl_savgolL.Location = New System.Drawing.Point(208, 24)
        Me.lbl_savgolL.Name = "lbl_savgolL"
        Me.lbl_savgolL.Size = New System.Drawing.Size(19, 13)
        Me.lbl_savgolL.TabIndex = 9
        Me.lbl_savgolL.Text = "12"
        '
        'lbl_savgolR
        '
        Me.lbl_savgolR.AutoSize = True
        Me.lbl_savgolR.Location = New System.Drawing.Point(208, 55)
        Me.lbl_savgolR.Name = "lbl_savgolR"
        Me.lbl_savgolR.Size = New System.Drawing.Size(19, 13)
        Me.lbl_savgolR.TabIndex = 10
        Me.lbl_savgolR.Text = "12"
        '
        'Smooth
        '
        Me.AcceptButton = Me.Button_Ok
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button_Cancel
        Me.ClientSize = New System.Drawing.Size(245, 161)
        Me.Controls.Add(Me.lbl_savgolR)
        Me.Controls.Add(Me.lbl_savgolL)
        Me.Controls.Add(Me.cmb_order)
        Me.Controls.Add(Me.HSc_SavGolR)
        Me.Controls.Add(Me.HSc_SavGolL)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Smooth"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " Smoothing Data"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button_Ok As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents HSc_SavGolL As System.Windows.Forms.HScrollBar
    Friend WithEvents HSc_SavGolR As System.Windows.Forms.HScrollBar
    Friend WithEvents cmb_order As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_savgolL As System.Windows.Forms.Label
    Friend WithEvents lbl_savgolR As System.Windows.Forms.Label
End Class
