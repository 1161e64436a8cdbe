Partial Class MdiMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents Timer_Refresh As System.Windows.Forms.Timer
    Friend WithEvents TSS_lbl_info As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TSS_lbl_USB As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TSS_lbl_date As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TSS_lbl_time As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TSM_WinCascade As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_WinHorizontal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSB_Exit As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSM_HelpContents As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_HelpSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_HelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSM_EMailToSupport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_HelpHomepage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SearchToolStripMenuItem As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSM_ExtRateMeter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_ExtPOSRate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_ExtTotalRate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_IntDETRate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_Disp_Flatness As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSM_WinAutoArrange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents USBConnect_ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_FitLorentzianPeak As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_Set_CalibMarker As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_Set_FitPara As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_SetSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSM_Set_HighVoltCtrl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_Set_HV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_SetSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSM_Set_Measurement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_Set_Discr As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_Set_FWUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_SetSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSM_Set_HWReset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_PeakFinder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSB_MultiStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSS_lbl_Ext As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TSB_Separator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents TSB_Refresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSB_Restart As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSB_SetDisc As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSB_EscDisc As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSM_FileCalc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
