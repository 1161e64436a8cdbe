Partial Public Class Main_Cfg
    Inherits System.Windows.Forms.Form

#Region " Codes by Designer "
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main_Cfg))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.TSM_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_File_LoadConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_File_SaveConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_FilePrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_FileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Test_ADC = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_Test_ADO = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Test_DDO = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Test_ETH = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Test_PWM = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_Test_MEM = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Tools = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Tools_ChgPWD = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_Tools_SerNo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_Tools_FWUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Tools_HWReset = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_Tools_ResetMem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Tools_SetMem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_Tools_ReadConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Tools_WriteConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_Tools_USBReCon = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Show = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Show_Para = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Help = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Help_Contents = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Help_Homepage = New System.Windows.Forms.ToolStripMenuItem()
        Me.TSM_Help_Search = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_Help_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSM_Help_Support = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintSetupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.TestingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ADCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DDOToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DDOToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ETHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.FWDownlaodToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetMemoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetHardwareToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.StatusBarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DAQStatusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.USBStatusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchForHelpOnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GBox_HW = New System.Windows.Forms.GroupBox()
        Me.ChkBox_HVM = New System.Windows.Forms.CheckBox()
        Me.ChkBox_Mux = New System.Windows.Forms.CheckBox()
        Me.GBox_DeadTime = New System.Windows.Forms.GroupBox()
        Me.lbl_deadtime = New System.Windows.Forms.Label()
        Me.HSC_deadtime = New System.Windows.Forms.HScrollBar()
        Me.GBox_Memory = New System.Windows.Forms.GroupBox()
        Me.RBut_Mem2 = New System.Windows.Forms.RadioButton()
        Me.RBut_Mem1 = New System.Windows.Forms.RadioButton()
        Me.GBox_ExtRM = New System.Windows.Forms.GroupBox()
        Me.RBut_ExtRM2 = New System.Windows.Forms.RadioButton()
        Me.RBut_ExtRM1 = New System.Windows.Forms.RadioButton()
        Me.GBox_Clock = New System.Windows.Forms.GroupBox()
        Me.ChkBox_Clock = New System.Windows.Forms.CheckBox()
        Me.GBox_HVC_Para = New System.Windows.Forms.GroupBox()
        Me.lbl_Sensitive = New System.Windows.Forms.Label()
        Me.ChkBox_CtrlOff = New System.Windows.Forms.CheckBox()
        Me.lbl_title1 = New System.Windows.Forms.Label()
        Me.HSC_Sensitive = New System.Windows.Forms.HScrollBar()
        Me.GBox_HVM = New System.Windows.Forms.GroupBox()
        Me.lbl_hv_step = New System.Windows.Forms.Label()
        Me.lbl_step_size = New System.Windows.Forms.Label()
        Me.lbl_hvm_max = New System.Windows.Forms.Label()
        Me.HSc_HVM_Max = New System.Windows.Forms.HScrollBar()
        Me.lbl_hv_max = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TSS_lbl_info = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TSS_lbl_USB = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TSS_lbl_Firmware = New System.Windows.Forms.ToolStripStatusLabel()
        Me.GBox_Settings = New System.Windows.Forms.GroupBox()
        Me.lbl_Egy_Bins = New System.Windows.Forms.Label()
        Me.lbl_Pos_Bins = New System.Windows.Forms.Label()
        Me.VSc_SelDet = New System.Windows.Forms.VScrollBar()
        Me.lbl_hi = New System.Windows.Forms.Label()
        Me.lbl_lo = New System.Windows.Forms.Label()
        Me.GBox_HVC_Const = New System.Windows.Forms.GroupBox()
        Me.Lbl_ifact = New System.Windows.Forms.Label()
        Me.LbL_pfact = New System.Windows.Forms.Label()
        Me.Lbl_HVC_Int = New System.Windows.Forms.Label()
        Me.Lbl_HVC_Prop = New System.Windows.Forms.Label()
        Me.HSclBar_Int = New System.Windows.Forms.HScrollBar()
        Me.HSclBar_Prop = New System.Windows.Forms.HScrollBar()
        Me.OpenFileDlg = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDlg = New System.Windows.Forms.SaveFileDialog()
        Me.GBox_GPT2 = New System.Windows.Forms.GroupBox()
        Me.lbl_RateAvg = New System.Windows.Forms.Label()
        Me.HSc_RateAvg = New System.Windows.Forms.HScrollBar()
        Me.RB_RTC_1s = New System.Windows.Forms.RadioButton()
        Me.RB_GPT2_10ms = New System.Windows.Forms.RadioButton()
        Me.cmd_recv_par = New System.Windows.Forms.Button()
        Me.cmd_USB = New System.Windows.Forms.Button()
        Me.cmd_Reset = New System.Windows.Forms.Button()
        Me.GBox_HVC_Typ = New System.Windows.Forms.GroupBox()
        Me.lbl_StartCounts = New System.Windows.Forms.Label()
        Me.HSC_StartCounts = New System.Windows.Forms.HScrollBar()
        Me.lbl_title2 = New System.Windows.Forms.Label()
        Me.RBut_COG = New System.Windows.Forms.RadioButton()
        Me.RBut_Max = New System.Windows.Forms.RadioButton()
        Me.cmd_exit = New System.Windows.Forms.Button()
        Me.cmd_xfer_par = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.MenuStrip1.SuspendLayout()
        Me.GBox_HW.SuspendLayout()
        Me.GBox_DeadTime.SuspendLayout()
        Me.GBox_Memory.SuspendLayout()
        Me.GBox_ExtRM.SuspendLayout()
        Me.GBox_Clock.SuspendLayout()
        Me.GBox_HVC_Para.SuspendLayout()
        Me.GBox_HVM.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.GBox_Settings.SuspendLayout()
        Me.GBox_HVC_Const.SuspendLayout()
        Me.GBox_GPT2.SuspendLayout()
        Me.GBox_HVC_Typ.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSM_File, Me.TestsToolStripMenuItem, Me.TSM_Tools, Me.TSM_Show, Me.TSM_Help})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Padding = New System.Windows.Forms.Padding(9, 3, 0, 3)
        Me.MenuStrip1.Size = New System.Drawing.Size(773, 35)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'TSM_File
        '
        Me.TSM_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSM_File_LoadConfig, Me.TSM_File_SaveConfig, Me.ToolStripMenuItem1, Me.TSM_FilePrint, Me.ToolStripMenuItem2, Me.TSM_FileExit})
        Me.TSM_File.Name = "TSM_File"
        Me.TSM_File.Size = New System.Drawing.Size(50, 29)
        Me.TSM_File.Text = "&File"
        '
        'TSM_File_LoadConfig
        '
        Me.TSM_File_LoadConfig.Name = "TSM_File_LoadConfig"
        Me.TSM_File_LoadConfig.Size = New System.Drawing.Size(205, 30)
        Me.TSM_File_LoadConfig.Text = "&Load Config..."
        '
        'TSM_File_SaveConfig
        '
        Me.TSM_File_SaveConfig.Enabled = False
        Me.TSM_File_SaveConfig.Name = "TSM_File_SaveConfig"
        Me.TSM_File_SaveConfig.Size = New System.Drawing.Size(205, 30)
        Me.TSM_File_SaveConfig.Text = "&Save Config..."
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(202, 6)
        '
        'TSM_FilePrint
        '
        Me.TSM_FilePrint.Enabled = False
        Me.TSM_FilePrint.Name = "TSM_FilePrint"
        Me.TSM_FilePrint.Size = New System.Drawing.Size(205, 30)
        Me.TSM_FilePrint.Text = "&Print..."
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(202, 6)
        '
        'TSM_FileExit
        '
        Me.TSM_FileExit.Name = "TSM_FileExit"
        Me.TSM_FileExit.Size = New System.Drawing.Size(205, 30)
        Me.TSM_FileExit.Text = "E&xit"
        '
        'TestsToolStripMenuItem
        '
        Me.TestsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSM_Test_ADC, Me.ToolStripSeparator8, Me.TSM_Test_ADO, Me.TSM_Test_DDO, Me.TSM_Test_ETH, Me.TSM_Test_PWM, Me.ToolStripSeparator9, Me.TSM_Test_MEM})
        Me.TestsToolStripMenuItem.Name = "TestsToolStripMenuItem"
        Me.TestsToolStripMenuItem.Size = New System.Drawing.Size(64, 29)
        Me.TestsToolStripMenuItem.Text = "&Tests"
        '
        'TSM_Test_ADC
        '
        Me.TSM_Test_ADC.Enabled = False
        Me.TSM_Test_ADC.Name = "TSM_Test_ADC"
        Me.TSM_Test_ADC.Size = New System.Drawing.Size(190, 30)
        Me.TSM_Test_ADC.Text = "&ADC Test..."
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(187, 6)
        '
        'TSM_Test_ADO
        '
        Me.TSM_Test_ADO.Enabled = False
        Me.TSM_Test_ADO.Name = "TSM_Test_ADO"
        Me.TSM_Test_ADO.Size = New System.Drawing.Size(190, 30)
        Me.TSM_Test_ADO.Text = "AD&O Test..."
        '
        'TSM_Test_DDO
        '
        Me.TSM_Test_DDO.Enabled = False
        Me.TSM_Test_DDO.Name = "TSM_Test_DDO"
        Me.TSM_Test_DDO.Size = New System.Drawing.Size(190, 30)
        Me.TSM_Test_DDO.Text = "&DDO Test..."
        '
        'TSM_Test_ETH
        '
        Me.TSM_Test_ETH.Enabled = False
        Me.TSM_Test_ETH.Name = "TSM_Test_ETH"
        Me.TSM_Test_ETH.Size = New System.Drawing.Size(190, 30)
        Me.TSM_Test_ETH.Text = "&ETH Test..."
        Me.TSM_Test_ETH.Visible = False
        '
        'TSM_Test_PWM
        '
        Me.TSM_Test_PWM.Enabled = False
        Me.TSM_Test_PWM.Name = "TSM_Test_PWM"
        Me.TSM_Test_PWM.Size = New System.Drawing.Size(190, 30)
        Me.TSM_Test_PWM.Text = "&PWM-Test..."
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(187, 6)
        '
        'TSM_Test_MEM
        '
        Me.TSM_Test_MEM.Enabled = False
        Me.TSM_Test_MEM.Name = "TSM_Test_MEM"
        Me.TSM_Test_MEM.Size = New System.Drawing.Size(190, 30)
        Me.TSM_Test_MEM.Text = "&Memory..."
        '
        'TSM_Tools
        '
        Me.TSM_Tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSM_Tools_ChgPWD, Me.ToolStripSeparator6, Me.TSM_Tools_SerNo, Me.ToolStripMenuItem4, Me.TSM_Tools_FWUpdate, Me.TSM_Tools_HWReset, Me.ToolStripSeparator10, Me.TSM_Tools_ResetMem, Me.TSM_Tools_SetMem, Me.ToolStripMenuItem5, Me.TSM_Tools_ReadConfig, Me.TSM_Tools_WriteConfig, Me.ToolStripSeparator7, Me.TSM_Tools_USBReCon})
        Me.TSM_Tools.Name = "TSM_Tools"
        Me.TSM_Tools.Size = New System.Drawing.Size(67, 29)
        Me.TSM_Tools.Text = "T&ools"
        '
        'TSM_Tools_ChgPWD
        '
        Me.TSM_Tools_ChgPWD.Name = "TSM_Tools_ChgPWD"
        Me.TSM_Tools_ChgPWD.Size = New System.Drawing.Size(267, 30)
        Me.TSM_Tools_ChgPWD.Text = "&Change Pwd..."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(264, 6)
        '
        'TSM_Tools_SerNo
        '
        Me.TSM_Tools_SerNo.Name = "TSM_Tools_SerNo"
        Me.TSM_Tools_SerNo.Size = New System.Drawing.Size(267, 30)
        Me.TSM_Tools_SerNo.Text = "Serial &No..."
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(264, 6)
        '
        'TSM_Tools_FWUpdate
        '
        Me.TSM_Tools_FWUpdate.Name = "TSM_Tools_FWUpdate"
        Me.TSM_Tools_FWUpdate.Size = New System.Drawing.Size(267, 30)
        Me.TSM_Tools_FWUpdate.Text = "&Firmware Download..."
        '
        'TSM_Tools_HWReset
        '
        Me.TSM_Tools_HWReset.Name = "TSM_Tools_HWReset"
        Me.TSM_Tools_HWReset.Size = New System.Drawing.Size(267, 30)
        Me.TSM_Tools_HWReset.Text = "&Hardware Reset"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(264, 6)
        '
        'TSM_Tools_ResetMem
        '
        Me.TSM_Tools_ResetMem.Name = "TSM_Tools_ResetMem"
        Me.TSM_Tools_ResetMem.Size = New System.Drawing.Size(267, 30)
        Me.TSM_Tools_ResetMem.Text = "&Reset Serial &Memory"
        '
        'TSM_Tools_SetMem
        '
        Me.TSM_Tools_SetMem.Name = "TSM_Tools_SetMem"
        Me.TSM_Tools_SetMem.Size = New System.Drawing.Size(267, 30)
        Me.TSM_Tools_SetMem.Text = "&Set Serial Memory"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(264, 6)
        '
        'TSM_Tools_ReadConfig
        '
        Me.TSM_Tools_ReadConfig.Name = "TSM_Tools_ReadConfig"
        Me.TSM_Tools_ReadConfig.Size = New System.Drawing.Size(267, 30)
        Me.TSM_Tools_ReadConfig.Text = "&Receive Config"
        '
        'TSM_Tools_WriteConfig
        '
        Me.TSM_Tools_WriteConfig.Enabled = False
        Me.TSM_Tools_WriteConfig.Name = "TSM_Tools_WriteConfig"
        Me.TSM_Tools_WriteConfig.Size = New System.Drawing.Size(267, 30)
        Me.TSM_Tools_WriteConfig.Text = "&Transfer Config"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(264, 6)
        '
        'TSM_Tools_USBReCon
        '
        Me.TSM_Tools_USBReCon.Name = "TSM_Tools_USBReCon"
        Me.TSM_Tools_USBReCon.Size = New System.Drawing.Size(267, 30)
        Me.TSM_Tools_USBReCon.Text = "US&B Re-Connect"
        '
        'TSM_Show
        '
        Me.TSM_Show.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSM_Show_Para})
        Me.TSM_Show.Name = "TSM_Show"
        Me.TSM_Show.Size = New System.Drawing.Size(68, 29)
        Me.TSM_Show.Text = "&Show"
        '
        'TSM_Show_Para
        '
        Me.TSM_Show_Para.Name = "TSM_Show_Para"
        Me.TSM_Show_Para.Size = New System.Drawing.Size(235, 30)
        Me.TSM_Show_Para.Text = "&More Parameter..."
        '
        'TSM_Help
        '
        Me.TSM_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSM_Help_Contents, Me.TSM_Help_Homepage, Me.TSM_Help_Search, Me.ToolStripMenuItem6, Me.TSM_Help_About, Me.ToolStripMenuItem7, Me.TSM_Help_Support})
        Me.TSM_Help.Name = "TSM_Help"
        Me.TSM_Help.Size = New System.Drawing.Size(61, 29)
        Me.TSM_Help.Text = "&Help"
        '
        'TSM_Help_Contents
        '
        Me.TSM_Help_Contents.Enabled = False
        Me.TSM_Help_Contents.Name = "TSM_Help_Contents"
        Me.TSM_Help_Contents.Size = New System.Drawing.Size(215, 30)
        Me.TSM_Help_Contents.Text = "&Contents"
        Me.TSM_Help_Contents.Visible = False
        '
        'TSM_Help_Homepage
        '
        Me.TSM_Help_Homepage.Name = "TSM_Help_Homepage"
        Me.TSM_Help_Homepage.Size = New System.Drawing.Size(215, 30)
        Me.TSM_Help_Homepage.Text = "&Homepage..."
        '
        'TSM_Help_Search
        '
        Me.TSM_Help_Search.Enabled = False
        Me.TSM_Help_Search.Name = "TSM_Help_Search"
        Me.TSM_Help_Search.Size = New System.Drawing.Size(215, 30)
        Me.TSM_Help_Search.Text = "&Search"
        Me.TSM_Help_Search.Visible = False
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(212, 6)
        '
        'TSM_Help_About
        '
        Me.TSM_Help_About.Name = "TSM_Help_About"
        Me.TSM_Help_About.Size = New System.Drawing.Size(215, 30)
        Me.TSM_Help_About.Text = "&About Me"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(212, 6)
        '
        'TSM_Help_Support
        '
        Me.TSM_Help_Support.Name = "TSM_Help_Support"
        Me.TSM_Help_Support.Size = New System.Drawing.Size(215, 30)
        Me.TSM_Help_Support.Text = "&E-Mail Support"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(152, 6)
        '
        'PrintSetupToolStripMenuItem
        '
        Me.PrintSetupToolStripMenuItem.Name = "PrintSetupToolStripMenuItem"
        Me.PrintSetupToolStripMenuItem.Size = New System.Drawing.Size(155, 22)
        Me.PrintSetupToolStripMenuItem.Text = "Print S&etup"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(152, 6)
        '
        'TestingToolStripMenuItem
        '
        Me.TestingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ADCToolStripMenuItem, Me.DDOToolStripMenuItem, Me.DDOToolStripMenuItem1, Me.ETHToolStripMenuItem})
        Me.TestingToolStripMenuItem.Name = "TestingToolStripMenuItem"
        Me.TestingToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
        Me.TestingToolStripMenuItem.Text = "T&esting"
        '
        'ADCToolStripMenuItem
        '
        Me.ADCToolStripMenuItem.Name = "ADCToolStripMenuItem"
        Me.ADCToolStripMenuItem.Size = New System.Drawing.Size(149, 30)
        Me.ADCToolStripMenuItem.Text = "AD&C ..."
        '
        'DDOToolStripMenuItem
        '
        Me.DDOToolStripMenuItem.Enabled = False
        Me.DDOToolStripMenuItem.Name = "DDOToolStripMenuItem"
        Me.DDOToolStripMenuItem.Size = New System.Drawing.Size(149, 30)
        Me.DDOToolStripMenuItem.Text = "&ADO..."
        '
        'DDOToolStripMenuItem1
        '
        Me.DDOToolStripMenuItem1.Enabled = False
        Me.DDOToolStripMenuItem1.Name = "DDOToolStripMenuItem1"
        Me.DDOToolStripMenuItem1.Size = New System.Drawing.Size(149, 30)
        Me.DDOToolStripMenuItem1.Text = "&DDO..."
        '
        'ETHToolStripMenuItem
        '
        Me.ETHToolStripMenuItem.Enabled = False
        Me.ETHToolStripMenuItem.Name = "ETHToolStripMenuItem"
        Me.ETHToolStripMenuItem.Size = New System.Drawing.Size(149, 30)
        Me.ETHToolStripMenuItem.Text = "&ETH..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(161, 6)
        '
        'FWDownlaodToolStripMenuItem
        '
        Me.FWDownlaodToolStripMenuItem.Name = "FWDownlaodToolStripMenuItem"
        Me.FWDownlaodToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.FWDownlaodToolStripMenuItem.Text = "&FW-Downlaod..."
        '
        'ResetMemoryToolStripMenuItem
        '
        Me.ResetMemoryToolStripMenuItem.Name = "ResetMemoryToolStripMenuItem"
        Me.ResetMemoryToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.ResetMemoryToolStripMenuItem.Text = "Reset Memory"
        '
        'ResetHardwareToolStripMenuItem
        '
        Me.ResetHardwareToolStripMenuItem.Name = "ResetHardwareToolStripMenuItem"
        Me.ResetHardwareToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.ResetHardwareToolStripMenuItem.Text = "Reset Hardware"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(161, 6)
        '
        'StatusBarToolStripMenuItem
        '
        Me.StatusBarToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DAQStatusToolStripMenuItem, Me.USBStatusToolStripMenuItem})
        Me.StatusBarToolStripMenuItem.Name = "StatusBarToolStripMenuItem"
        Me.StatusBarToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.StatusBarToolStripMenuItem.Text = "&Status Bar"
        '
        'DAQStatusToolStripMenuItem
        '
        Me.DAQStatusToolStripMenuItem.Name = "DAQStatusToolStripMenuItem"
        Me.DAQStatusToolStripMenuItem.Size = New System.Drawing.Size(191, 30)
        Me.DAQStatusToolStripMenuItem.Text = "&DAQ-Status"
        '
        'USBStatusToolStripMenuItem
        '
        Me.USBStatusToolStripMenuItem.Name = "USBStatusToolStripMenuItem"
        Me.USBStatusToolStripMenuItem.Size = New System.Drawing.Size(191, 30)
        Me.USBStatusToolStripMenuItem.Text = "&USB-Status"
        '
        'SearchForHelpOnToolStripMenuItem
        '
        Me.SearchForHelpOnToolStripMenuItem.Name = "SearchForHelpOnToolStripMenuItem"
        Me.SearchForHelpOnToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.SearchForHelpOnToolStripMenuItem.Text = "&Search..."
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(138, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(141, 22)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'GBox_HW
        '
        Me.GBox_HW.Controls.Add(Me.ChkBox_HVM)
        Me.GBox_HW.Controls.Add(Me.ChkBox_Mux)
        Me.GBox_HW.Enabled = False
        Me.GBox_HW.Location = New System.Drawing.Point(10, 40)
        Me.GBox_HW.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_HW.Name = "GBox_HW"
        Me.GBox_HW.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_HW.Size = New System.Drawing.Size(369, 97)
        Me.GBox_HW.TabIndex = 1
        Me.GBox_HW.TabStop = False
        Me.GBox_HW.Text = "Hardware"
        '
        'ChkBox_HVM
        '
        Me.ChkBox_HVM.AutoSize = True
        Me.ChkBox_HVM.Location = New System.Drawing.Point(16, 62)
        Me.ChkBox_HVM.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ChkBox_HVM.Name = "ChkBox_HVM"
        Me.ChkBox_HVM.Size = New System.Drawing.Size(335, 24)
        Me.ChkBox_HVM.TabIndex = 15
        Me.ChkBox_HVM.Text = "Phoenix with integrated HV-Supply Module"
        Me.ChkBox_HVM.UseVisualStyleBackColor = True
        '
        'ChkBox_Mux
        '
        Me.ChkBox_Mux.AutoSize = True
        Me.ChkBox_Mux.Location = New System.Drawing.Point(16, 29)
        Me.ChkBox_Mux.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ChkBox_Mux.Name = "ChkBox_Mux"
        Me.ChkBox_Mux.Size = New System.Drawing.Size(339, 24)
        Me.ChkBox_Mux.TabIndex = 0
        Me.ChkBox_Mux.Text = "Multiplexer for operation with two Detectors"
        Me.ChkBox_Mux.UseVisualStyleBackColor = True
        '
        'GBox_DeadTime
        '
        Me.GBox_DeadTime.Controls.Add(Me.lbl_deadtime)
        Me.GBox_DeadTime.Controls.Add(Me.HSC_deadtime)
        Me.GBox_DeadTime.Enabled = False
        Me.GBox_DeadTime.Location = New System.Drawing.Point(10, 232)
        Me.GBox_DeadTime.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_DeadTime.Name = "GBox_DeadTime"
        Me.GBox_DeadTime.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_DeadTime.Size = New System.Drawing.Size(369, 96)
        Me.GBox_DeadTime.TabIndex = 2
        Me.GBox_DeadTime.TabStop = False
        Me.GBox_DeadTime.Text = "System Dead-Time"
        '
        'lbl_deadtime
        '
        Me.lbl_deadtime.AutoSize = True
        Me.lbl_deadtime.Location = New System.Drawing.Point(300, 40)
        Me.lbl_deadtime.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_deadtime.Name = "lbl_deadtime"
        Me.lbl_deadtime.Size = New System.Drawing.Size(51, 20)
        Me.lbl_deadtime.TabIndex = 1
        Me.lbl_deadtime.Text = "2,8 µs"
        '
        'HSC_deadtime
        '
        Me.HSC_deadtime.Location = New System.Drawing.Point(15, 40)
        Me.HSC_deadtime.Maximum = 259
        Me.HSC_deadtime.Minimum = 1
        Me.HSC_deadtime.Name = "HSC_deadtime"
        Me.HSC_deadtime.Size = New System.Drawing.Size(255, 20)
        Me.HSC_deadtime.TabIndex = 0
        Me.HSC_deadtime.Value = 1
        '
        'GBox_Memory
        '
        Me.GBox_Memory.Controls.Add(Me.RBut_Mem2)
        Me.GBox_Memory.Controls.Add(Me.RBut_Mem1)
        Me.GBox_Memory.Enabled = False
        Me.GBox_Memory.Location = New System.Drawing.Point(10, 335)
        Me.GBox_Memory.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_Memory.Name = "GBox_Memory"
        Me.GBox_Memory.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_Memory.Size = New System.Drawing.Size(369, 83)
        Me.GBox_Memory.TabIndex = 2
        Me.GBox_Memory.TabStop = False
        Me.GBox_Memory.Text = "Size of Data Memory"
        '
        'RBut_Mem2
        '
        Me.RBut_Mem2.AutoSize = True
        Me.RBut_Mem2.Location = New System.Drawing.Point(226, 40)
        Me.RBut_Mem2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RBut_Mem2.Name = "RBut_Mem2"
        Me.RBut_Mem2.Size = New System.Drawing.Size(93, 24)
        Me.RBut_Mem2.TabIndex = 1
        Me.RBut_Mem2.Text = "1024 kB"
        Me.RBut_Mem2.UseVisualStyleBackColor = True
        '
        'RBut_Mem1
        '
        Me.RBut_Mem1.AutoSize = True
        Me.RBut_Mem1.Location = New System.Drawing.Point(20, 40)
        Me.RBut_Mem1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RBut_Mem1.Name = "RBut_Mem1"
        Me.RBut_Mem1.Size = New System.Drawing.Size(84, 24)
        Me.RBut_Mem1.TabIndex = 0
        Me.RBut_Mem1.Text = "512 kB"
        Me.RBut_Mem1.UseVisualStyleBackColor = True
        '
        'GBox_ExtRM
        '
        Me.GBox_ExtRM.Controls.Add(Me.RBut_ExtRM2)
        Me.GBox_ExtRM.Controls.Add(Me.RBut_ExtRM1)
        Me.GBox_ExtRM.Enabled = False
        Me.GBox_ExtRM.Location = New System.Drawing.Point(10, 425)
        Me.GBox_ExtRM.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_ExtRM.Name = "GBox_ExtRM"
        Me.GBox_ExtRM.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_ExtRM.Size = New System.Drawing.Size(369, 85)
        Me.GBox_ExtRM.TabIndex = 3
        Me.GBox_ExtRM.TabStop = False
        Me.GBox_ExtRM.Text = "Ext. Rate-Meter"
        '
        'RBut_ExtRM2
        '
        Me.RBut_ExtRM2.AutoSize = True
        Me.RBut_ExtRM2.Location = New System.Drawing.Point(220, 40)
        Me.RBut_ExtRM2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RBut_ExtRM2.Name = "RBut_ExtRM2"
        Me.RBut_ExtRM2.Size = New System.Drawing.Size(130, 24)
        Me.RBut_ExtRM2.TabIndex = 1
        Me.RBut_ExtRM2.Text = "Position-Rate"
        Me.RBut_ExtRM2.UseVisualStyleBackColor = True
        '
        'RBut_ExtRM1
        '
        Me.RBut_ExtRM1.AutoSize = True
        Me.RBut_ExtRM1.Location = New System.Drawing.Point(14, 40)
        Me.RBut_ExtRM1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RBut_ExtRM1.Name = "RBut_ExtRM1"
        Me.RBut_ExtRM1.Size = New System.Drawing.Size(109, 24)
        Me.RBut_ExtRM1.TabIndex = 0
        Me.RBut_ExtRM1.Text = "Total-Rate"
        Me.RBut_ExtRM1.UseVisualStyleBackColor = True
        '
        'GBox_Clock
        '
        Me.GBox_Clock.Controls.Add(Me.ChkBox_Clock)
        Me.GBox_Clock.Enabled = False
        Me.GBox_Clock.Location = New System.Drawing.Point(10, 145)
        Me.GBox_Clock.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_Clock.Name = "GBox_Clock"
        Me.GBox_Clock.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_Clock.Size = New System.Drawing.Size(369, 80)
        Me.GBox_Clock.TabIndex = 4
        Me.GBox_Clock.TabStop = False
        Me.GBox_Clock.Text = "RTC Input Selection"
        '
        'ChkBox_Clock
        '
        Me.ChkBox_Clock.AutoSize = True
        Me.ChkBox_Clock.Location = New System.Drawing.Point(10, 35)
        Me.ChkBox_Clock.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ChkBox_Clock.Name = "ChkBox_Clock"
        Me.ChkBox_Clock.Size = New System.Drawing.Size(299, 24)
        Me.ChkBox_Clock.TabIndex = 0
        Me.ChkBox_Clock.Text = "Use ext. 32.768kHz oscillator for RTC"
        Me.ChkBox_Clock.UseVisualStyleBackColor = True
        '
        'GBox_HVC_Para
        '
        Me.GBox_HVC_Para.Controls.Add(Me.lbl_Sensitive)
        Me.GBox_HVC_Para.Controls.Add(Me.ChkBox_CtrlOff)
        Me.GBox_HVC_Para.Controls.Add(Me.lbl_title1)
        Me.GBox_HVC_Para.Controls.Add(Me.HSC_Sensitive)
        Me.GBox_HVC_Para.Enabled = False
        Me.GBox_HVC_Para.Location = New System.Drawing.Point(390, 302)
        Me.GBox_HVC_Para.Name = "GBox_HVC_Para"
        Me.GBox_HVC_Para.Size = New System.Drawing.Size(371, 101)
        Me.GBox_HVC_Para.TabIndex = 24
        Me.GBox_HVC_Para.TabStop = False
        Me.GBox_HVC_Para.Text = "HVC-Parameter"
        '
        'lbl_Sensitive
        '
        Me.lbl_Sensitive.AutoSize = True
        Me.lbl_Sensitive.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_Sensitive.Location = New System.Drawing.Point(183, 29)
        Me.lbl_Sensitive.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_Sensitive.Name = "lbl_Sensitive"
        Me.lbl_Sensitive.Size = New System.Drawing.Size(18, 20)
        Me.lbl_Sensitive.TabIndex = 8
        Me.lbl_Sensitive.Text = "6"
        Me.lbl_Sensitive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkBox_CtrlOff
        '
        Me.ChkBox_CtrlOff.AutoSize = True
        Me.ChkBox_CtrlOff.Location = New System.Drawing.Point(23, 55)
        Me.ChkBox_CtrlOff.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ChkBox_CtrlOff.Name = "ChkBox_CtrlOff"
        Me.ChkBox_CtrlOff.Size = New System.Drawing.Size(97, 24)
        Me.ChkBox_CtrlOff.TabIndex = 6
        Me.ChkBox_CtrlOff.Text = "Disabled"
        Me.ChkBox_CtrlOff.UseVisualStyleBackColor = True
        '
        'lbl_title1
        '
        Me.lbl_title1.AutoSize = True
        Me.lbl_title1.Location = New System.Drawing.Point(19, 29)
        Me.lbl_title1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_title1.Name = "lbl_title1"
        Me.lbl_title1.Size = New System.Drawing.Size(156, 20)
        Me.lbl_title1.TabIndex = 2
        Me.lbl_title1.Text = "Sensitivity of Control:"
        '
        'HSC_Sensitive
        '
        Me.HSC_Sensitive.Location = New System.Drawing.Point(124, 55)
        Me.HSC_Sensitive.Maximum = 59
        Me.HSC_Sensitive.Name = "HSC_Sensitive"
        Me.HSC_Sensitive.Size = New System.Drawing.Size(230, 20)
        Me.HSC_Sensitive.TabIndex = 3
        Me.HSC_Sensitive.Value = 1
        '
        'GBox_HVM
        '
        Me.GBox_HVM.Controls.Add(Me.lbl_hv_step)
        Me.GBox_HVM.Controls.Add(Me.lbl_step_size)
        Me.GBox_HVM.Controls.Add(Me.lbl_hvm_max)
        Me.GBox_HVM.Controls.Add(Me.HSc_HVM_Max)
        Me.GBox_HVM.Controls.Add(Me.lbl_hv_max)
        Me.GBox_HVM.Enabled = False
        Me.GBox_HVM.Location = New System.Drawing.Point(390, 40)
        Me.GBox_HVM.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_HVM.Name = "GBox_HVM"
        Me.GBox_HVM.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_HVM.Size = New System.Drawing.Size(371, 116)
        Me.GBox_HVM.TabIndex = 9
        Me.GBox_HVM.TabStop = False
        Me.GBox_HVM.Text = "High-Voltage Module (HVM)"
        '
        'lbl_hv_step
        '
        Me.lbl_hv_step.AutoSize = True
        Me.lbl_hv_step.Location = New System.Drawing.Point(195, 90)
        Me.lbl_hv_step.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_hv_step.Name = "lbl_hv_step"
        Me.lbl_hv_step.Size = New System.Drawing.Size(55, 20)
        Me.lbl_hv_step.TabIndex = 4
        Me.lbl_hv_step.Text = "22 mV"
        '
        'lbl_step_size
        '
        Me.lbl_step_size.AutoSize = True
        Me.lbl_step_size.Location = New System.Drawing.Point(24, 90)
        Me.lbl_step_size.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_step_size.Name = "lbl_step_size"
        Me.lbl_step_size.Size = New System.Drawing.Size(171, 20)
        Me.lbl_step_size.TabIndex = 3
        Me.lbl_step_size.Text = "Smallest Voltage Step:"
        '
        'lbl_hvm_max
        '
        Me.lbl_hvm_max.AutoSize = True
        Me.lbl_hvm_max.Location = New System.Drawing.Point(126, 31)
        Me.lbl_hvm_max.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_hvm_max.Name = "lbl_hvm_max"
        Me.lbl_hvm_max.Size = New System.Drawing.Size(64, 20)
        Me.lbl_hvm_max.TabIndex = 2
        Me.lbl_hvm_max.Text = "4.300 V"
        '
        'HSc_HVM_Max
        '
        Me.HSc_HVM_Max.LargeChange = 5
        Me.HSc_HVM_Max.Location = New System.Drawing.Point(24, 57)
        Me.HSc_HVM_Max.Maximum = 64
        Me.HSc_HVM_Max.Minimum = 10
        Me.HSc_HVM_Max.Name = "HSc_HVM_Max"
        Me.HSc_HVM_Max.Size = New System.Drawing.Size(328, 20)
        Me.HSc_HVM_Max.TabIndex = 1
        Me.HSc_HVM_Max.Value = 43
        '
        'lbl_hv_max
        '
        Me.lbl_hv_max.AutoSize = True
        Me.lbl_hv_max.Location = New System.Drawing.Point(20, 31)
        Me.lbl_hv_max.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_hv_max.Name = "lbl_hv_max"
        Me.lbl_hv_max.Size = New System.Drawing.Size(108, 20)
        Me.lbl_hv_max.TabIndex = 0
        Me.lbl_hv_max.Text = "HV-Maximum:"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSS_lbl_info, Me.TSS_lbl_USB, Me.TSS_lbl_Firmware})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 678)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Padding = New System.Windows.Forms.Padding(2, 0, 21, 0)
        Me.StatusStrip1.Size = New System.Drawing.Size(773, 34)
        Me.StatusStrip1.TabIndex = 10
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TSS_lbl_info
        '
        Me.TSS_lbl_info.AutoToolTip = True
        Me.TSS_lbl_info.BorderSides = CType(((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.None), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.TSS_lbl_info.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.TSS_lbl_info.Name = "TSS_lbl_info"
        Me.TSS_lbl_info.Size = New System.Drawing.Size(174, 29)
        Me.TSS_lbl_info.Text = "Click Receive Button"
        Me.TSS_lbl_info.ToolTipText = "Supporting information and helpful messages "
        '
        'TSS_lbl_USB
        '
        Me.TSS_lbl_USB.AutoToolTip = True
        Me.TSS_lbl_USB.BorderSides = CType(((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.None), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.TSS_lbl_USB.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.TSS_lbl_USB.Name = "TSS_lbl_USB"
        Me.TSS_lbl_USB.Size = New System.Drawing.Size(183, 29)
        Me.TSS_lbl_USB.Text = "Phoenix not attached"
        Me.TSS_lbl_USB.ToolTipText = "Status of USB connection "
        '
        'TSS_lbl_Firmware
        '
        Me.TSS_lbl_Firmware.AutoToolTip = True
        Me.TSS_lbl_Firmware.BorderSides = CType(((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.None), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.TSS_lbl_Firmware.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.TSS_lbl_Firmware.Name = "TSS_lbl_Firmware"
        Me.TSS_lbl_Firmware.Size = New System.Drawing.Size(142, 29)
        Me.TSS_lbl_Firmware.Text = "Firmware-String"
        Me.TSS_lbl_Firmware.ToolTipText = "Current date"
        '
        'GBox_Settings
        '
        Me.GBox_Settings.Controls.Add(Me.lbl_Egy_Bins)
        Me.GBox_Settings.Controls.Add(Me.lbl_Pos_Bins)
        Me.GBox_Settings.Controls.Add(Me.VSc_SelDet)
        Me.GBox_Settings.Controls.Add(Me.lbl_hi)
        Me.GBox_Settings.Controls.Add(Me.lbl_lo)
        Me.GBox_Settings.Enabled = False
        Me.GBox_Settings.Location = New System.Drawing.Point(390, 411)
        Me.GBox_Settings.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_Settings.Name = "GBox_Settings"
        Me.GBox_Settings.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_Settings.Size = New System.Drawing.Size(371, 99)
        Me.GBox_Settings.TabIndex = 12
        Me.GBox_Settings.TabStop = False
        Me.GBox_Settings.Text = "Settings Detector 1"
        '
        'lbl_Egy_Bins
        '
        Me.lbl_Egy_Bins.AutoSize = True
        Me.lbl_Egy_Bins.Location = New System.Drawing.Point(172, 34)
        Me.lbl_Egy_Bins.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_Egy_Bins.Name = "lbl_Egy_Bins"
        Me.lbl_Egy_Bins.Size = New System.Drawing.Size(139, 20)
        Me.lbl_Egy_Bins.TabIndex = 4
        Me.lbl_Egy_Bins.Text = "Energy-Bins: 1024"
        '
        'lbl_Pos_Bins
        '
        Me.lbl_Pos_Bins.AutoSize = True
        Me.lbl_Pos_Bins.Location = New System.Drawing.Point(15, 34)
        Me.lbl_Pos_Bins.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_Pos_Bins.Name = "lbl_Pos_Bins"
        Me.lbl_Pos_Bins.Size = New System.Drawing.Size(145, 20)
        Me.lbl_Pos_Bins.TabIndex = 3
        Me.lbl_Pos_Bins.Text = "Position-Bins: 2048"
        '
        'VSc_SelDet
        '
        Me.VSc_SelDet.LargeChange = 1
        Me.VSc_SelDet.Location = New System.Drawing.Point(332, 37)
        Me.VSc_SelDet.Maximum = 0
        Me.VSc_SelDet.Minimum = -1
        Me.VSc_SelDet.Name = "VSc_SelDet"
        Me.VSc_SelDet.Size = New System.Drawing.Size(14, 43)
        Me.VSc_SelDet.TabIndex = 2
        Me.VSc_SelDet.Visible = False
        '
        'lbl_hi
        '
        Me.lbl_hi.AutoSize = True
        Me.lbl_hi.Location = New System.Drawing.Point(172, 66)
        Me.lbl_hi.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_hi.Name = "lbl_hi"
        Me.lbl_hi.Size = New System.Drawing.Size(135, 20)
        Me.lbl_hi.TabIndex = 1
        Me.lbl_hi.Text = "Hi-Level: 0xABCD"
        '
        'lbl_lo
        '
        Me.lbl_lo.AutoSize = True
        Me.lbl_lo.Location = New System.Drawing.Point(15, 66)
        Me.lbl_lo.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_lo.Name = "lbl_lo"
        Me.lbl_lo.Size = New System.Drawing.Size(129, 20)
        Me.lbl_lo.TabIndex = 0
        Me.lbl_lo.Text = "Lo-Level: 0x1234"
        '
        'GBox_HVC_Const
        '
        Me.GBox_HVC_Const.Controls.Add(Me.Lbl_ifact)
        Me.GBox_HVC_Const.Controls.Add(Me.LbL_pfact)
        Me.GBox_HVC_Const.Controls.Add(Me.Lbl_HVC_Int)
        Me.GBox_HVC_Const.Controls.Add(Me.Lbl_HVC_Prop)
        Me.GBox_HVC_Const.Controls.Add(Me.HSclBar_Int)
        Me.GBox_HVC_Const.Controls.Add(Me.HSclBar_Prop)
        Me.GBox_HVC_Const.Enabled = False
        Me.GBox_HVC_Const.Location = New System.Drawing.Point(390, 302)
        Me.GBox_HVC_Const.Name = "GBox_HVC_Const"
        Me.GBox_HVC_Const.Size = New System.Drawing.Size(371, 101)
        Me.GBox_HVC_Const.TabIndex = 23
        Me.GBox_HVC_Const.TabStop = False
        Me.GBox_HVC_Const.Text = "HVC-Constants"
        Me.GBox_HVC_Const.Visible = False
        '
        'Lbl_ifact
        '
        Me.Lbl_ifact.AutoSize = True
        Me.Lbl_ifact.Location = New System.Drawing.Point(305, 59)
        Me.Lbl_ifact.Name = "Lbl_ifact"
        Me.Lbl_ifact.Size = New System.Drawing.Size(54, 20)
        Me.Lbl_ifact.TabIndex = 5
        Me.Lbl_ifact.Text = "43981"
        '
        'LbL_pfact
        '
        Me.LbL_pfact.AutoSize = True
        Me.LbL_pfact.Location = New System.Drawing.Point(305, 29)
        Me.LbL_pfact.Name = "LbL_pfact"
        Me.LbL_pfact.Size = New System.Drawing.Size(54, 20)
        Me.LbL_pfact.TabIndex = 4
        Me.LbL_pfact.Text = "17185"
        '
        'Lbl_HVC_Int
        '
        Me.Lbl_HVC_Int.AutoSize = True
        Me.Lbl_HVC_Int.Location = New System.Drawing.Point(12, 59)
        Me.Lbl_HVC_Int.Name = "Lbl_HVC_Int"
        Me.Lbl_HVC_Int.Size = New System.Drawing.Size(78, 20)
        Me.Lbl_HVC_Int.TabIndex = 3
        Me.Lbl_HVC_Int.Text = "Intg.-Fact"
        '
        'Lbl_HVC_Prop
        '
        Me.Lbl_HVC_Prop.AutoSize = True
        Me.Lbl_HVC_Prop.Location = New System.Drawing.Point(12, 29)
        Me.Lbl_HVC_Prop.Name = "Lbl_HVC_Prop"
        Me.Lbl_HVC_Prop.Size = New System.Drawing.Size(83, 20)
        Me.Lbl_HVC_Prop.TabIndex = 2
        Me.Lbl_HVC_Prop.Text = "Prop.-Fact"
        '
        'HSclBar_Int
        '
        Me.HSclBar_Int.Location = New System.Drawing.Point(100, 59)
        Me.HSclBar_Int.Maximum = 32009
        Me.HSclBar_Int.Name = "HSclBar_Int"
        Me.HSclBar_Int.Size = New System.Drawing.Size(200, 20)
        Me.HSclBar_Int.TabIndex = 1
        Me.HSclBar_Int.Value = 2000
        '
        'HSclBar_Prop
        '
        Me.HSclBar_Prop.Location = New System.Drawing.Point(100, 29)
        Me.HSclBar_Prop.Maximum = 32009
        Me.HSclBar_Prop.Name = "HSclBar_Prop"
        Me.HSclBar_Prop.Size = New System.Drawing.Size(200, 20)
        Me.HSclBar_Prop.TabIndex = 0
        Me.HSclBar_Prop.Value = 17185
        '
        'GBox_GPT2
        '
        Me.GBox_GPT2.Controls.Add(Me.lbl_RateAvg)
        Me.GBox_GPT2.Controls.Add(Me.HSc_RateAvg)
        Me.GBox_GPT2.Controls.Add(Me.RB_RTC_1s)
        Me.GBox_GPT2.Controls.Add(Me.RB_GPT2_10ms)
        Me.GBox_GPT2.Enabled = False
        Me.GBox_GPT2.Location = New System.Drawing.Point(11, 515)
        Me.GBox_GPT2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_GPT2.Name = "GBox_GPT2"
        Me.GBox_GPT2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.GBox_GPT2.Size = New System.Drawing.Size(750, 84)
        Me.GBox_GPT2.TabIndex = 14
        Me.GBox_GPT2.TabStop = False
        Me.GBox_GPT2.Text = "Rate and Live-Time Calculation"
        '
        'lbl_RateAvg
        '
        Me.lbl_RateAvg.AutoSize = True
        Me.lbl_RateAvg.Location = New System.Drawing.Point(649, 42)
        Me.lbl_RateAvg.Name = "lbl_RateAvg"
        Me.lbl_RateAvg.Size = New System.Drawing.Size(57, 20)
        Me.lbl_RateAvg.TabIndex = 5
        Me.lbl_RateAvg.Text = "100ms"
        '
        'HSc_RateAvg
        '
        Me.HSc_RateAvg.Location = New System.Drawing.Point(402, 42)
        Me.HSc_RateAvg.Maximum = 264
        Me.HSc_RateAvg.Minimum = 1
        Me.HSc_RateAvg.Name = "HSc_RateAvg"
        Me.HSc_RateAvg.Size = New System.Drawing.Size(230, 20)
        Me.HSc_RateAvg.TabIndex = 4
        Me.HSc_RateAvg.Value = 1
        '
        'RB_RTC_1s
        '
        Me.RB_RTC_1s.AutoSize = True
        Me.RB_RTC_1s.Location = New System.Drawing.Point(16, 40)
        Me.RB_RTC_1s.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RB_RTC_1s.Name = "RB_RTC_1s"
        Me.RB_RTC_1s.Size = New System.Drawing.Size(126, 24)
        Me.RB_RTC_1s.TabIndex = 1
        Me.RB_RTC_1s.TabStop = True
        Me.RB_RTC_1s.Text = "1s-Fix. (RTC)"
        Me.RB_RTC_1s.UseVisualStyleBackColor = True
        '
        'RB_GPT2_10ms
        '
        Me.RB_GPT2_10ms.AutoSize = True
        Me.RB_GPT2_10ms.Location = New System.Drawing.Point(221, 40)
        Me.RB_GPT2_10ms.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RB_GPT2_10ms.Name = "RB_GPT2_10ms"
        Me.RB_GPT2_10ms.Size = New System.Drawing.Size(170, 24)
        Me.RB_GPT2_10ms.TabIndex = 0
        Me.RB_GPT2_10ms.TabStop = True
        Me.RB_GPT2_10ms.Text = "10ms-Base (GPT2)"
        Me.RB_GPT2_10ms.UseVisualStyleBackColor = True
        '
        'cmd_recv_par
        '
        Me.cmd_recv_par.Enabled = False
        Me.cmd_recv_par.Location = New System.Drawing.Point(482, 18)
        Me.cmd_recv_par.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmd_recv_par.Name = "cmd_recv_par"
        Me.cmd_recv_par.Size = New System.Drawing.Size(84, 35)
        Me.cmd_recv_par.TabIndex = 16
        Me.cmd_recv_par.Text = "&Receive"
        Me.cmd_recv_par.UseVisualStyleBackColor = True
        '
        'cmd_USB
        '
        Me.cmd_USB.Location = New System.Drawing.Point(288, 18)
        Me.cmd_USB.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmd_USB.Name = "cmd_USB"
        Me.cmd_USB.Size = New System.Drawing.Size(77, 35)
        Me.cmd_USB.TabIndex = 17
        Me.cmd_USB.Text = "&USB"
        Me.cmd_USB.UseVisualStyleBackColor = True
        '
        'cmd_Reset
        '
        Me.cmd_Reset.Location = New System.Drawing.Point(373, 18)
        Me.cmd_Reset.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmd_Reset.Name = "cmd_Reset"
        Me.cmd_Reset.Size = New System.Drawing.Size(101, 35)
        Me.cmd_Reset.TabIndex = 19
        Me.cmd_Reset.Text = "&HW-Reset"
        Me.cmd_Reset.UseVisualStyleBackColor = True
        '
        'GBox_HVC_Typ
        '
        Me.GBox_HVC_Typ.Controls.Add(Me.lbl_StartCounts)
        Me.GBox_HVC_Typ.Controls.Add(Me.HSC_StartCounts)
        Me.GBox_HVC_Typ.Controls.Add(Me.lbl_title2)
        Me.GBox_HVC_Typ.Controls.Add(Me.RBut_COG)
        Me.GBox_HVC_Typ.Controls.Add(Me.RBut_Max)
        Me.GBox_HVC_Typ.Enabled = False
        Me.GBox_HVC_Typ.Location = New System.Drawing.Point(390, 164)
        Me.GBox_HVC_Typ.Name = "GBox_HVC_Typ"
        Me.GBox_HVC_Typ.Size = New System.Drawing.Size(371, 132)
        Me.GBox_HVC_Typ.TabIndex = 20
        Me.GBox_HVC_Typ.TabStop = False
        Me.GBox_HVC_Typ.Text = "High-Voltage Control (HVC)"
        '
        'lbl_StartCounts
        '
        Me.lbl_StartCounts.AutoSize = True
        Me.lbl_StartCounts.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_StartCounts.Location = New System.Drawing.Point(232, 59)
        Me.lbl_StartCounts.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_StartCounts.Name = "lbl_StartCounts"
        Me.lbl_StartCounts.Size = New System.Drawing.Size(58, 20)
        Me.lbl_StartCounts.TabIndex = 8
        Me.lbl_StartCounts.Text = "10.000"
        Me.lbl_StartCounts.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'HSC_StartCounts
        '
        Me.HSC_StartCounts.Location = New System.Drawing.Point(18, 84)
        Me.HSC_StartCounts.Maximum = 609
        Me.HSC_StartCounts.Minimum = 10
        Me.HSC_StartCounts.Name = "HSC_StartCounts"
        Me.HSC_StartCounts.Size = New System.Drawing.Size(336, 20)
        Me.HSC_StartCounts.TabIndex = 7
        Me.HSC_StartCounts.Value = 10
        '
        'lbl_title2
        '
        Me.lbl_title2.AutoSize = True
        Me.lbl_title2.Location = New System.Drawing.Point(24, 59)
        Me.lbl_title2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_title2.Name = "lbl_title2"
        Me.lbl_title2.Size = New System.Drawing.Size(200, 20)
        Me.lbl_title2.TabIndex = 6
        Me.lbl_title2.Text = "Min. Events to invoke HVC:"
        '
        'RBut_COG
        '
        Me.RBut_COG.AutoSize = True
        Me.RBut_COG.Location = New System.Drawing.Point(188, 27)
        Me.RBut_COG.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RBut_COG.Name = "RBut_COG"
        Me.RBut_COG.Size = New System.Drawing.Size(155, 24)
        Me.RBut_COG.TabIndex = 2
        Me.RBut_COG.Text = "Center-of-Gravity"
        Me.RBut_COG.UseVisualStyleBackColor = True
        '
        'RBut_Max
        '
        Me.RBut_Max.AutoSize = True
        Me.RBut_Max.Location = New System.Drawing.Point(15, 27)
        Me.RBut_Max.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RBut_Max.Name = "RBut_Max"
        Me.RBut_Max.Size = New System.Drawing.Size(142, 24)
        Me.RBut_Max.TabIndex = 1
        Me.RBut_Max.Text = "Peak-Maximum"
        Me.RBut_Max.UseVisualStyleBackColor = True
        '
        'cmd_exit
        '
        Me.cmd_exit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmd_exit.Location = New System.Drawing.Point(666, 18)
        Me.cmd_exit.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmd_exit.Name = "cmd_exit"
        Me.cmd_exit.Size = New System.Drawing.Size(78, 35)
        Me.cmd_exit.TabIndex = 19
        Me.cmd_exit.Text = "E&xit"
        Me.cmd_exit.UseVisualStyleBackColor = True
        '
        'cmd_xfer_par
        '
        Me.cmd_xfer_par.Enabled = False
        Me.cmd_xfer_par.Location = New System.Drawing.Point(574, 18)
        Me.cmd_xfer_par.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmd_xfer_par.Name = "cmd_xfer_par"
        Me.cmd_xfer_par.Size = New System.Drawing.Size(84, 35)
        Me.cmd_xfer_par.TabIndex = 20
        Me.cmd_xfer_par.Text = "Tr&ansfer"
        Me.cmd_xfer_par.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmd_USB)
        Me.GroupBox3.Controls.Add(Me.cmd_xfer_par)
        Me.GroupBox3.Controls.Add(Me.cmd_Reset)
        Me.GroupBox3.Controls.Add(Me.cmd_exit)
        Me.GroupBox3.Controls.Add(Me.cmd_recv_par)
        Me.GroupBox3.Location = New System.Drawing.Point(10, 605)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(751, 61)
        Me.GroupBox3.TabIndex = 22
        Me.GroupBox3.TabStop = False
        '
        'Main_Cfg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(144.0!, 144.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(773, 712)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GBox_HVC_Typ)
        Me.Controls.Add(Me.GBox_GPT2)
        Me.Controls.Add(Me.GBox_Settings)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.GBox_HVM)
        Me.Controls.Add(Me.GBox_Clock)
        Me.Controls.Add(Me.GBox_ExtRM)
        Me.Controls.Add(Me.GBox_Memory)
        Me.Controls.Add(Me.GBox_DeadTime)
        Me.Controls.Add(Me.GBox_HW)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.GBox_HVC_Const)
        Me.Controls.Add(Me.GBox_HVC_Para)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.Name = "Main_Cfg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuration Tool"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GBox_HW.ResumeLayout(False)
        Me.GBox_HW.PerformLayout()
        Me.GBox_DeadTime.ResumeLayout(False)
        Me.GBox_DeadTime.PerformLayout()
        Me.GBox_Memory.ResumeLayout(False)
        Me.GBox_Memory.PerformLayout()
        Me.GBox_ExtRM.ResumeLayout(False)
        Me.GBox_ExtRM.PerformLayout()
        Me.GBox_Clock.ResumeLayout(False)
        Me.GBox_Clock.PerformLayout()
        Me.GBox_HVC_Para.ResumeLayout(False)
        Me.GBox_HVC_Para.PerformLayout()
        Me.GBox_HVM.ResumeLayout(False)
        Me.GBox_HVM.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GBox_Settings.ResumeLayout(False)
        Me.GBox_Settings.PerformLayout()
        Me.GBox_HVC_Const.ResumeLayout(False)
        Me.GBox_HVC_Const.PerformLayout()
        Me.GBox_GPT2.ResumeLayout(False)
        Me.GBox_GPT2.PerformLayout()
        Me.GBox_HVC_Typ.ResumeLayout(False)
        Me.GBox_HVC_Typ.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
