' Loads a .cfg file into the main configuration window and handles its menus, buttons and scroll
' bars, passing the device work to helpers such as Read_Para, Write_Para, Check_Hardware and
' USB_Ctrl_Trans. Load_Config reads each setting through Get_Cfg_Data and sets the controls and
' the shared MUX_FLG and HVM_FLG. It then calls Set_Form_Items. Reading from the board and USB
' reconnection run only while DEV_FLG is set, and the label handlers scale scroll-bar values into
' units for display.
Partial Public Class Main_Cfg
    Inherits System.Windows.Forms.Form

    Private Sub Load_Config(ByVal cfg_file As String)
        Dim sval As Integer
        Dim sval1, sval2, sval3 As Byte

        ' The serial number from the file is kept in Cfg_SerNo and is not shown on any control
        ' here.
        Cfg_SerNo = Get_SerNo(cfg_file, 1, "GENERAL", "SER_NO")

        ' A stored value of 0 clears a flag and any other value sets it; the check boxes below
        ' mirror the flags.
        MUX_FLG = (Get_Cfg_Data(cfg_file, 1, "HW_MODES", "MUX_FLG", 1, -1) <> 0)
        HVM_FLG = (Get_Cfg_Data(cfg_file, 1, "HW_MODES", "HVM_FLG", 1, -1) <> 0)

        ChkBox_Mux.Checked = MUX_FLG
        ChkBox_HVM.Checked = HVM_FLG

        '-- Deadtime -------------------

        sval = Get_Cfg_Data(cfg_file, 1, "DEADTIME", "LIFE_CORRECTION", 255, 1) : If sval > 0 Then HSC_deadtime.Value = sval
        ' The label shows tenths of a microsecond, so 25 is shown as "2.5 µs". It is written from
        ' the value read even when the scroll bar is left unchanged.
        lbl_deadtime.Text = Format(sval / 10, "0.0") & " µs"

        sval = Get_Cfg_Data(cfg_file, 1, "DEADTIME", "Live-Time Calculation", 255, 1) : If sval > 0 Then HSc_RateAvg.Value = sval
        ' Each step is 10 ms, so 50 is shown as "500 ms". Format "###" gives an empty number for
        ' 0.
        lbl_RateAvg.Text = Format(sval * 10, "###") & " ms"

        ' With the multiplexer flag set, the 10 ms timer choice is forced and the 1 s RTC choice
        ' cannot be selected. This comes after the rate-average values so that it overrides them.
        If MUX_FLG Then RB_GPT2_10ms.Checked = True : RB_RTC_1s.Enabled = False

        '-- EXT_RM ---------------------

        sval = Get_Cfg_Data(cfg_file, 1, "EXT_RM", "EXT_RM_SET", 1, 0)
        ' Values other than 0 or 1 leave both radio buttons as they were.
        Select Case sval
            Case 0 : RBut_ExtRM1.Checked = True
            Case 1 : RBut_ExtRM2.Checked = True
        End Select

        sval = Get_Cfg_Data(cfg_file, 1, "RAM_SIZE", "RAM_SIZE", 1, 0)
        ' Values 2 and 3 are accepted but change no control, and neither does any other value.
        Select Case sval
            Case 0 : RBut_Mem1.Checked = True
            Case 1 : RBut_Mem2.Checked = True
            Case 2
            Case 3
        End Select

        '-- TIME Card --

        sval3 = Get_Cfg_Data(cfg_file, 1, "RTC_INP", "RTC_CLOCK", 1, 0)
        ' sval3 is a Byte, so a stored value outside 0 to 255 raises an overflow on assignment.
        ' Any value other than 0 or 1 leaves the check box as it was.
        If sval3 = 1 Then : ChkBox_Clock.Checked = True
        ElseIf sval3 = 0 Then : ChkBox_Clock.Checked = False
        End If

        '-- HVM -------------------------

        sval = Get_Cfg_Data(cfg_file, 1, "HVM_MAX", "HVM_MAXVAL", 60, 10)
        If sval > 0 Then HSc_HVM_Max.Value = sval
        ' The scroll bar holds hundreds of volts, so 30 is shown as "3,000 V".
        lbl_hvm_max.Text = Format(sval * 100, "#,###") & " V"
        ' The maximum in volts is sval*100, spread over 65535 - HVM_Range steps and shown in mV,
        ' which gives sval*100000/(65535 - HVM_Range). With HVM_Range at 0 and sval 30, a step is
        ' about 45.8 mV.
        lbl_hv_step.Text = Format(sval / (65535 - HVM_Range) * 100000, "0.0") & " mV"

        '-- HVC-Parameter --

        sval = Get_Cfg_Data(cfg_file, 1, "HVC_PAR", "HVC_PARA", 60000, 1000)
        ' The file holds counts but the scroll bar holds hundreds, so 5000 becomes 50. The
        ' division gives a Double that is rounded on assignment.
        If sval > 0 Then HSC_StartCounts.Value = sval / 100
        ' The label shows the counts as read, without the scroll bar's rounding.
        lbl_StartCounts.Text = Format(sval, "#,###") & " cts"

        ' Indexes 2 and 3 of the same HVC_PARA key carry the sensitivity and the evaluation mode.
        sval = Get_Cfg_Data(cfg_file, 2, "HVC_PAR", "HVC_PARA", 50, 0)
        ' CByte raises an overflow if the value is outside 0 to 255.
        sval1 = CByte(sval)

        sval = Get_Cfg_Data(cfg_file, 3, "HVC_PAR", "HVC_PARA", 255, 0)
        sval2 = CByte(sval)
        ' 0 selects the maximum, 1 selects COG, and any other value leaves both buttons as they
        ' were.
        Select Case sval2
            Case 0 : RBut_Max.Checked = True
            Case 1 : RBut_COG.Checked = True
        End Select

        HSC_Sensitive.Value = CInt(sval1)
        ' A sensitivity of 0 means the control is off. It checks the off box and shows "Off"
        ' instead of a number.
        If sval1 = 0 Then
            ChkBox_CtrlOff.CheckState = CheckState.Checked
            lbl_Sensitive.Text = "Off"
        Else
            ChkBox_CtrlOff.CheckState = CheckState.Unchecked
            lbl_Sensitive.Text = sval1
        End If

        ' This runs last, after all controls and flags hold the file's values.
        Set_Form_Items()
    End Sub

    Private Sub ChkBox_HVM_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkBox_HVM.CheckedChanged
        ' This keeps the shared HVM_FLG in step with the check box. HW_Reset reads HVM_FLG before
        ' it sends the reset.
        GBox_HVM.Enabled = ChkBox_HVM.Checked : HVM_FLG = ChkBox_HVM.Checked
    End Sub

    Private Sub TSM_Test_Mem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Test_MEM.Click
        Memory.Show(Me)
    End Sub

    Private Sub TSM_Test_PWM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Test_PWM.Click
        PWM_Test.Show(Me)
    End Sub

#Region "MENU-FILE"

    Private Sub TSM_File_LoadConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_File_LoadConfig.Click
        OpenFileDlg.Title = "Load Configuration-File"
        ' Clearing FileName first leaves it empty if the dialog is cancelled. VB compares a String
        ' with Nothing as with the empty string, so the check below then skips loading.
        OpenFileDlg.FileName = Nothing
        OpenFileDlg.Filter = "(*.cfg)|*.cfg"
        OpenFileDlg.FilterIndex = 1
        OpenFileDlg.RestoreDirectory = True

        OpenFileDlg.ShowDialog()

        If OpenFileDlg.FileName <> Nothing Then
            Load_Config(OpenFileDlg.FileName)
            ' Printing becomes available only after a configuration file has been loaded.
            TSM_FilePrint.Enabled = True
        End If
    End Sub

    Private Sub TSM_File_SaveConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_File_SaveConfig.Click
        SaveFileDlg.Title = "Save Configuration-File"
        SaveFileDlg.FileName = Nothing
        SaveFileDlg.Filter = "(*.cfg)|*.cfg"
        SaveFileDlg.FilterIndex = 1
        SaveFileDlg.RestoreDirectory = True

        SaveFileDlg.ShowDialog()

        ' Cancelling leaves FileName empty, so nothing is saved.
        If SaveFileDlg.FileName <> Nothing Then
            Save_Config(SaveFileDlg.FileName)
        End If
    End Sub

    Private Sub TSM_FilePrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_FilePrint.Click
        Printing.Show(Me)
    End Sub

    Private Sub TSM_FileExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_FileExit.Click
        Me.Close()
    End Sub

#End Region

#Region "MENU-TEST"

    Private Sub TSM_Test_ADC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Test_ADC.Click
        ADC_Test.Show(Me)
    End Sub

    Private Sub TSM_Test_ADO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Test_ADO.Click

    End Sub

    Private Sub TSM_Test_DDO_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Test_DDO.Click
        DDO_Test.Show(Me)
    End Sub

    Private Sub TSM_Test_ETH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Test_ETH.Click

    End Sub

#End Region

#Region "MENU-TOOLS"

    Private Sub TSM_Tools_ChgPWD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Tools_ChgPWD.Click
        ChgLogin.ShowDialog(Me)
    End Sub

    Private Sub TSM_Tools_SerNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Tools_SerNo.Click
        SerialNo.ShowDialog(Me)
    End Sub

    Private Sub TSM_Tools_FWUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Tools_FWUpdate.Click
        FW_Update()
    End Sub

    Private Sub TSM_Tools_HWReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Tools_HWReset.Click
        HW_Reset()
    End Sub

    Private Sub HW_Reset()
        Dim sval As String

        Me.MenuStrip1.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        ' When high voltage is in use, Check_HV_ON runs before the reset command is sent.
        If HVM_FLG Then Check_HV_ON()

        TSS_lbl_info.Text = " Resetting Hardware ..."
        sval = "4002906F01FE00"
        ' The 500 ms pause, which gives the board time to restart, happens only when the transfer
        ' reports USBMsg_Ok.
        If USB_Ctrl_Trans(sval, Nothing) = USBMsg_Ok Then
            Threading.Thread.Sleep(500)
        End If

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub TSM_Tools_ReadConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Tools_ReadConfig.Click

        ' Parameters are read before Show_Status runs, so the status reflects what was just read.
        If DEV_FLG Then

            Read_Para()
            Show_Status()
        Else
            MsgBox("Wrong or No USB device attached!", MsgBoxStyle.Exclamation, " Phoenix not present")
        End If

    End Sub

    Private Sub TSM_Tools_WriteConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Tools_WriteConfig.Click
        Write_Para()
    End Sub

    Private Sub TSM_Tools_USBReCon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Tools_USBReCon.Click
        ' Check_Hardware runs only if a device was already detected; otherwise the click does
        ' nothing.
        If DEV_FLG Then Check_Hardware()
    End Sub

#End Region

#Region "MENU-HELP"

    Private Sub TSM_Help_Homepage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Help_Homepage.Click
        Process.Start("www.devicemaker.example")
    End Sub

    Private Sub TSM_Help_About_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Help_About.Click
        About.ShowDialog(Me)
    End Sub

    Private Sub TSM_Help_Support_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TSM_Help_Support.Click
        Process.Start("mailto: support@devicemaker.example?subject=Support on Phoenix-Configuration software needed!")
    End Sub

#End Region

    Private Sub TSM_Tools_SetMem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Tools_SetMem.Click
        Dim sval As String

        sval = "400131CE01FE00"
        USB_Ctrl_Trans(sval, "")
    End Sub

    Private Sub TSM_Tools_ResetMem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Tools_ResetMem.Click
        Dim sval As String

        ' The message comes before any transfer, and the window closes whether or not the
        ' transfers succeed.
        MsgBox("Application will terminate!", 0 + MsgBoxStyle.Information, " Application End")
        sval = "400130CF01FE00"

        ' The second command, the same one HW_Reset sends, goes out only if the first one was
        ' accepted.
        If USB_Ctrl_Trans(sval, "") = USBMsg_Ok Then
            sval = "4002906F01FE00"
            USB_Ctrl_Trans(sval, "")
        End If
        Me.Close()
    End Sub

    Private Sub Cmd_Reset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Reset.Click
        HW_Reset()
    End Sub

    Private Sub Cmd_recv_par_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_recv_par.Click
        If DEV_FLG Then
            Read_Para()
            Show_Status()
        Else
            MsgBox("Wrong or No USB device attached!", MsgBoxStyle.Exclamation, " Phoenix not present")
        End If
    End Sub

    Private Sub Cmd_USB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_USB.Click
        If DEV_FLG Then Check_Hardware()
    End Sub

    Private Sub RB_RTC_1s_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_RTC_1s.CheckedChanged
        ' The rate-average scroll bar and label are disabled while the 1 s RTC choice is selected.
        HSc_RateAvg.Enabled = Not RB_RTC_1s.Checked
        lbl_RateAvg.Enabled = Not RB_RTC_1s.Checked
    End Sub

    Private Sub HSc_RateAvg_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HSc_RateAvg.ValueChanged
        ' This uses the same scaling as the Scroll handler, showing 10 ms per step with " msec".
        ' Load_Config writes " ms" instead.
        lbl_RateAvg.Text = Format(HSc_RateAvg.Value * 10, "###") & " msec"
    End Sub

    Private Sub Cmd_Xfer_Par_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_xfer_par.Click
        Write_Para()
    End Sub

    Private Sub Cmd_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_exit.Click
        Me.Close()
    End Sub

    Private Sub HSclBar_Prop_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HSclBar_Prop.ValueChanged
        ' The scroll bar holds thousandths, so 1250 is shown as "1.250".
        LbL_pfact.Text = Format(HSclBar_Prop.Value / 1000, "0.000")
    End Sub

    Private Sub HSclBar_Int_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HSclBar_Int.ValueChanged
        Lbl_ifact.Text = Format(HSclBar_Int.Value / 1000, "0.000")
    End Sub

    Private Sub Main_Cfg_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' AppRunning_FLG is set only once the window is shown, not while it is loading.
        AppRunning_FLG = True
        ' A board plugged in at start attaches while the window loads, before the flag is set:
        ' its form items and status are shown now.
        If DEV_FLG Then
            Set_Form_Items()
            Show_Status()
        Else
            TSS_lbl_info.Text = "Running without hardware"
        End If
    End Sub

    Private Sub HSC_StartCounts_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HSC_StartCounts.Scroll
        ' This converts back from hundreds, so 50 is shown as "5,000 cts".
        lbl_StartCounts.Text = Format((HSC_StartCounts.Value * 100), "#,###") & " cts"
    End Sub

    Private Sub HSc_RateAvg_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HSc_RateAvg.Scroll
        lbl_RateAvg.Text = Format(HSc_RateAvg.Value * 10, "###") & " msec"
    End Sub

    Private Sub HSclBar_Prop_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HSclBar_Prop.Scroll
    End Sub

    Private Sub HSclBar_Int_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HSclBar_Int.Scroll
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer components are released only on an explicit Dispose, not during
        ' finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
