' Handles start-up, shutdown and firmware maintenance for the main MDI window of a USB-attached
' measuring device. At load it creates the USB device manager with attach and detach callbacks,
' hooks power-mode events and restores the window size from saved settings. On dispose it undoes
' these steps and sends commands that switch HV and DAQ off. Get_FW_String and Get_SMEM_Status
' query the device through USB_Ctrl_Trans and set shared flags such as DEV_FLG, CAL_FLG and
' SMEM_OK, which later operations check; Get_INI_StartUp reads timeouts, colours, fit constants
' and the refresh rate from an INI file. FW_Update picks a hex file and Do_FW_Update parses it,
' compares it with the device's firmware and streams it in 64-byte packets, while the clear
' routines erase spectra on one or both detectors. Timer_Refresh is switched off around these
' operations and switched back on afterwards.
Imports System.IO
Imports System.Threading

Imports Jungo.usb_lib

Imports Microsoft.Win32

Partial Public Class MdiMain
    Inherits System.Windows.Forms.Form

#Region "Global Variables"
    Private egy_discr(4) As Integer
    ''' <summary>
    ''' Passed unchanged to the UsbDeviceManager constructor in MdiMain_Load.
    ''' </summary>
    Const LICENSE_STRING As String = _
    "YOUR_WINDRIVER_LICENSE_STRING"
    ''' <summary>
    ''' Default USB timeout; Get_INI_StartUp replaces it with the INI value from section USB, key
    ''' TIMEOUT.
    ''' </summary>
    Private TIME_OUT As UInt32 = 1000
    Private my_AltSetting As UInt32 = 1
#End Region


#Region "Menue-Administration"
    ''' <summary>
    ''' Must be called after OpenFileDialog.FileName has been set, as FW_Update does, because the
    ''' file name is read from the dialog here. It does three things in order: collects data bytes
    ''' from the hex file, refuses a file whose type or version does not suit the connected device,
    ''' then sends header plus data in 64-byte control transfers. Every exit path either leaves the
    ''' refresh timer off after success or re-enables it according to DEV_FLG.
    ''' </summary>
    Private Sub Do_FW_Update()
        'retrieves firmware strings from .hex-file
        'sends to USB-Interface for sotrage in SEEPROM and tests if successful
        Dim my_line As String = ""
        Dim my_fwstring As String = ""

        Dim FW_Data As New StreamReader(OpenFileDialog.FileName)       'open firmware-file
        Dim filecontent As String
        Dim res As String
        Dim test As String
        ' Data bytes are stored as two-character hex strings starting at index 1, and my_index
        ' ends as the count of bytes collected; index 0 is never filled.
        Dim my_data(131072) As String
        Dim percent As Integer
        Dim mm As Integer
        Dim o As Integer
        Dim my_check As Long
        Dim my_index As Integer

        Try
            my_line = FW_Data.ReadLine
            While my_line IsNot Nothing
                percent += 1
                ' percent counts lines here, so at most 8192 lines of the file are read; it is
                ' reused later as a send position.
                If percent > 8192 Then
                    Exit While
                End If
                ' Each record line carries its byte count at characters 2-3, its record type at
                ' 8-9 and its data from character 10 on; only type 00 (data) records are collected
                ' and all others are skipped.
                If Mid(my_line, 8, 2) = "00" Then
                    Dim mystart As Byte = Convert.ToByte(Mid(my_line, 2, 2), 16)
                    If mystart > 0 Then
                        For mm = 0 To (mystart - 1)
                            my_index += 1
                            ' For mm = 0, 1, 2 this takes characters 10-11, 12-13, 14-15, so each
                            ' step takes the next data byte. my_check is the plain sum of all data
                            ' bytes and is sent as the checksum in the header.
                            my_data(my_index) = Mid(my_line, 11 + mm * 2 - 1, 2)
                            my_check += Convert.ToByte(my_data(my_index), 16)
                        Next
                    End If
                End If
                my_line = FW_Data.ReadLine
            End While
            FW_Data.Close()

            ' The last two data bytes, last one first, form a four-hex-digit identifier of the
            ' file: the first digit is the hardware type and the next three are the version, laid
            ' out like the device's GET_FW_VERS reply.
            my_fwstring = my_data(my_index) & my_data(my_index - 1)

            'check for compatibility
            test = USB_Ctrl_Trans(GET_FW_VERS, "")

            ' Type and version are only compared when the device answers with exactly four
            ' characters; with no reply or no hardware, the update goes ahead without these
            ' checks.
            If (test <> "") And (test <> USBMsg_NoHW) And (test.Length = 4) Then
                Dim u1 As Byte = Convert.ToByte(Mid(test, 1, 1), 16)
                Dim u2 As Byte = Convert.ToByte(Mid(my_fwstring, 1, 1), 16)
                If (u1 <> u2) Then
                    res = "Different Firmware types!" & vbNewLine
                    res = res & "Download only possible with" & vbNewLine
                    res = res & "Hardware Configuration Program." & vbNewLine
                    MsgBox(res, MsgBoxStyle.Exclamation, " Firmware Update Mismatch")
                    Timer_Refresh.Enabled = DEV_FLG
                    Exit Sub
                End If

                ' Versions are compared as three-digit hex numbers, so for a reply of "1106"
                ' old_fw is &H106 = 262, and any file with a lower value is refused. Equal
                ' versions are allowed through.
                Dim old_fw As Integer = CInt("&H" & Mid(test, 2, 3))
                Dim new_fw As Integer = CInt("&H" & Mid(my_fwstring, 2, 3))
                If new_fw < old_fw Then
                    res = "Loaded Firmware Out-of-Date!" & vbNewLine
                    ' The revision is shown as the second digit, a dot, then the third and fourth
                    ' digits converted to decimal, so "1106" prints as 1.6.
                    res = res & "Loaded FW-Revision:   " & Convert.ToByte(Mid(my_fwstring, 2, 1), 16) & "." & Convert.ToByte(Mid(my_fwstring, 3, 2), 16) & vbNewLine
                    res = res & "FW-Revision in use: " & Convert.ToByte(Mid(test, 2, 1), 16) & "." & Convert.ToByte(Mid(test, 3, 2), 16) & vbNewLine
                    MsgBox(res, MsgBoxStyle.Exclamation, " Firmware Update Mismatch")
                    Timer_Refresh.Enabled = DEV_FLG
                    Exit Sub
                End If
            End If

            If HVM_FLG Then Check_HV_ON()
            Thread.Sleep(200)
            TSS_lbl_info.Text = "Processing Firmware-Update..."

            DLGFirmware.Show()
            Delay(200)

            ' The 8-byte header and the data bytes fill 64-byte packets. Example: 1000 bytes give
            ' 1007 \ 64 + 1 = 16 packets.
            Dim no_of_fw_packets As Integer = (my_index + 7) \ 64 + 1
            ' Mid with Length-3 keeps only the last four (or eight) hex digits, so a checksum of
            ' &H12345 is sent as "2345". The byte field holds the count minus one, so 1000 bytes
            ' give "000003E7".
            Dim no_of_fw As String = Hex(no_of_fw_packets).PadLeft(4, "0")
            Dim sum_of_fw As String = Hex(my_check).PadLeft(4, "0")
            Dim byteno_of_fw As String = Hex(my_index - 1).PadLeft(8, "0")
            filecontent = Mid(no_of_fw, no_of_fw.Length - 3, 4) & Mid(sum_of_fw, sum_of_fw.Length - 3, 4) & Mid(byteno_of_fw, byteno_of_fw.Length - 7, 8)

            test = ""
            ' The first packet is the 16-character (8-byte) header followed by the first 56 data
            ' bytes, which fills 64 bytes. After this loop mm is 57, so percent becomes 56, the
            ' number of data bytes already sent.
            For mm = 1 To 56
                test = test & my_data(mm)
            Next
            test = filecontent & test

            ' This command is reused for every full 64-byte packet; only the last two characters
            ' change, to the byte count, for the tail packet.
            Dim send_msg As String = "4004B04F01FE40"
            res = USB_Ctrl_Trans(send_msg, test)
            If res = USBMsg_Ok Then
                ' The first packet is now counted as sent. The loop sends all remaining packets
                ' except the tail. With 1000 bytes that means 14 full packets, and percent rises
                ' from 56 to 952, so 48 bytes are left for the tail.
                no_of_fw_packets -= 1
                percent = mm - 1
                If no_of_fw_packets > 1 Then
                    For a = 1 To no_of_fw_packets - 1
                        filecontent = ""
                        For o = 1 To 64
                            filecontent = filecontent & my_data(percent + o)
                        Next
                        res = USB_Ctrl_Trans(send_msg, filecontent)
                        If res <> USBMsg_Ok Then Exit For
                        percent += 64
                        ' The progress bar is scaled by the packet index divided by 1023 and does
                        ' not use the actual packet count.
                        DLGFirmware.ProgressBar1.Value = (a / 1023) * 100
                    Next
                End If
                filecontent = ""
                ' The tail starts at percent + 1, the first byte not yet sent, and runs through
                ' my_index, so the last byte is included.
                For mm = percent + 1 To my_index
                    filecontent = filecontent & my_data(mm)
                Next
                ' The length field is the tail byte count in hex: 48 bytes give "30". When all
                ' data fits in the first packet, the tail is empty and the field is "00". The tail
                ' is only sent if every earlier packet succeeded.
                send_msg = "4004B04F01FE" & Hex(filecontent.Length / 2).PadLeft(2, "0")
                If res = USBMsg_Ok Then res = USB_Ctrl_Trans(send_msg, filecontent)

                Delay(500)
                DLGFirmware.Close()

                If res = USBMsg_Ok Then
                    TSS_lbl_info.Text = "Firmware-Update successfully finished"
                    Delay(200)
                    ' After a successful update the menu and tool strips are disabled and the
                    ' refresh timer stays off.
                    MenuStrip.Enabled = False
                    ToolStrip.Enabled = False
                Else
                    TSS_lbl_info.Text = "Could not finish Firmware-Update!"
                    Timer_Refresh.Enabled = DEV_FLG
                End If
            Else
                DLGFirmware.Close()
                TSS_lbl_info.Text = "Could not finish Firmware-Update!"
                Timer_Refresh.Enabled = DEV_FLG
            End If
        Catch ex As Exception
            ' Closing the reader here also covers exceptions thrown while parsing, before the
            ' normal Close call is reached.
            FW_Data.Close()
            DLGFirmware.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, " FW-Update Error")
            Timer_Refresh.Enabled = DEV_FLG
        End Try
    End Sub
    ''' <summary>
    ''' Pwr_Mode is 0 while the system is running and 1 after suspend; the clear routines only read
    ''' spectra back when it is 0. Other power-mode changes leave it unchanged.
    ''' </summary>
    Private Sub PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        Select Case e.Mode
            Case PowerModes.Resume
                Pwr_Mode = 0
            Case PowerModes.Suspend
                Pwr_Mode = 1
        End Select
    End Sub
    ''' <summary>
    ''' Does nothing unless auto-arrange is checked. Each checked layout button is clicked in the
    ''' order vertical, horizontal, cascade, so when several are checked the last one clicked
    ''' decides the layout.
    ''' </summary>
    Private Sub ArrangeAll()
        If TSM_WinAutoArrange.Checked = True Then
            If TSM_WinVertical.Checked Then
                TSB_TileVert.PerformClick()
            End If
            If TSM_WinHorizontal.Checked Then
                TSB_TileHor.PerformClick()
            End If
            If TSM_WinCascade.Checked Then
                TSB_Cascade.PerformClick()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unchecks every fit menu item whose fit code differs from Type_of_Fit. The item for the
    ''' current code keeps whatever check state it had; this routine never sets a check.
    ''' </summary>
    Private Sub Uncheck_Items()
        If Type_of_Fit <> 1 Then TSM_FitLinearLine.Checked = False
        If Type_of_Fit <> 3 Then TSM_FitErrorPeak.Checked = False
        If Type_of_Fit <> 6 Then TSM_FitGaussLorentz.Checked = False
        If Type_of_Fit <> 5 Then TSM_FitGaussianPeak.Checked = False
        If Type_of_Fit <> 8 Then TSM_FitLaplacePeak.Checked = False
        If Type_of_Fit <> 9 Then TSM_FitLogisticPeak.Checked = False
        If Type_of_Fit <> 10 Then TSM_FitLorentzianPeak.Checked = False
        If Type_of_Fit <> 12 Then TSM_FitPearsonVIIPeak.Checked = False
        If Type_of_Fit <> 13 Then TSM_FitStudentPeak.Checked = False
        If Type_of_Fit <> 15 Then TSM_FitExtremeLeft.Checked = False
        If Type_of_Fit <> 16 Then TSM_FitExtremeRight.Checked = False
        If Type_of_Fit <> 17 Then TSM_FitLogNormalLeft.Checked = False
        If Type_of_Fit <> 18 Then TSM_FitLogNormRight.Checked = False
    End Sub
#End Region


#Region "Initialization"


    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Its outcome decides the operating mode: a "0000" reply or an unsupported hardware type
    ''' clears DEV_FLG, type 0 enables calibration and DAQ, and type 5 hides some menus. A reply of
    ''' the wrong length only reports an error and leaves DEV_FLG as it is.
    ''' </summary>
    Private Sub Get_FW_String()
        'At startup: retrieves firmware strings from USB-Interface and tests for identity
        'e.g. C00331CE01FE02, possible replies: 8<major>.<minor><checksum> ("811062"), 0000

        Dim my_bufs As String
        Dim USB_BufSize As Byte : Dim SMEM_state As String
        Try
            my_bufs = USB_Ctrl_Trans(GET_FW_VERS, "")
            ' The expected reply length is read from characters 13-14 of the command itself (its
            ' byte count) and doubled, because each byte comes back as two hex characters.
            USB_BufSize = Convert.ToByte(Mid(GET_FW_VERS, 13, 2), 16) * 2
            If my_bufs.Length = USB_BufSize Then
                If my_bufs = "0000" Then
                    'no hardware (demo mode)
                    TSS_lbl_info.Text = "Running without Hardware! "
                    TSS_lbl_USB.Text = "Invalid Firmware String: " & my_bufs
                    DEV_FLG = False
                Else
                    'hardware present
                    Dim HWType As Byte = Convert.ToByte(Mid(my_bufs, 1, 1), 16)
                    Dim firmw_version As String = CByte("&H" & Mid(my_bufs, 2, 1)).ToString & "." & CByte("&H" & Mid(my_bufs, 3, 2)).ToString
                    TSS_lbl_USB.Text = "USB-Device detected"
                    ' The hardware type is the first hex digit of the reply; any type above 5 is
                    ' refused.
                    If HWType > 5 Then
                        'new software required!!!
                        SMEM_state = Text & " cannot be used for this Hardware!" & vbNewLine
                        SMEM_state = SMEM_state & "Hardware-Type: " & HWType & "; "
                        SMEM_state = SMEM_state & "Firmware-Version: " & firmw_version & vbNewLine
                        SMEM_state = SMEM_state & "Some menue items will be disabled."
                        MsgBox(SMEM_state, MsgBoxStyle.Critical, " Incompatible Firmware")
                        DEV_FLG = False
                    Else
                        If (HWType = 0) Then
                            'enable all cal symbols
                            CAL_FLG = True : DataStart = 0
                            ' With DataStart set to 0, ParByte is resized to a single element.
                            ReDim ParByte(DataStart)
                            DAQ_FLG = True
                        ElseIf (HWType = 5) Then
                            'cut-down version
                            Me.TSMI_Tools.Visible = False : Me.TSM_Set_FitPara.Visible = False
                        End If
                        TSS_lbl_info.Text = " Hardware Initialized"
                    End If
                End If
            Else
                'obviously an error occured while fetching the string from the device
                SMEM_state = "Corresponding device could not be detected!" & vbNewLine
                SMEM_state = SMEM_state & "Error retrieving Firmware-String."
                MsgBox(SMEM_state, MsgBoxStyle.Exclamation, " Hardware Error")
                TSS_lbl_info.Text = "Hardware could not be detected! "
                TSS_lbl_USB.Text = "USB-Device detached"
            End If
        Catch ex As Exception
            MsgBox(If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message), MsgBoxStyle.Exclamation, "Get Firmware String Error")
            TSS_lbl_info.Text = "No response from Hardware! "
        End Try
    End Sub
    ''' <summary>
    ''' The request asks for one byte, so the reply must be two hex characters. The first character
    ''' gives the status that sets SMEM_OK. Status 15 shows an error yet sets SMEM_OK to True, and
    ''' an unlisted status leaves SMEM_OK unchanged. Only a reply of the wrong length clears
    ''' DEV_FLG.
    ''' </summary>
    Private Sub Get_SMEM_Status()
        'firmware reply on init string = 500330CF01 + FE + Status + Info + CrC-H + CrC-L
        'status = 00 (ERROR:COMM)
        'status = 01 (OK)
        'status = 02 (ERROR:CRC)
        'status = 03 (CRC-MISS)
        'status = 0F (NO INIT)

        Dim Act_Status As Byte : Dim act_info As Byte : Dim USB_BufSize As Byte
        Dim my_bufs As String : Dim SMEM_state As String
        Try
            my_bufs = USB_Ctrl_Trans("C00330CF01FE01", "")
            USB_BufSize = Convert.ToByte(Mid("C00330CF01FE01", 13, 2), 16) * 2
            If my_bufs.Length = USB_BufSize Then
                Act_Status = Convert.ToByte(Mid(my_bufs, 1, 1), 16)
                act_info = Convert.ToByte(Mid(my_bufs, 2, 2), 16)
                Select Case Act_Status
                    Case 0
                        SMEM_state = "Could not read from Serial Memory!" & vbNewLine
                        SMEM_state = SMEM_state & "I2C-Master-Write Error." & Act_Status.ToString & "|" & act_info.ToString()
                        MsgBox(SMEM_state, MsgBoxStyle.Critical, " Memory-Error")
                        TSS_lbl_info.Text = "Could not read from Serial Memory!"
                        SMEM_OK = False
                    Case 1
                        'all settings in SEEPROM are useful
                        SMEM_OK = True
                    Case 2
                        SMEM_state = "Cyclic-Redundancy-Check (CRC) mismatch!" & vbNewLine
                        SMEM_state = SMEM_state & "Serial Memory Error|State: " & Act_Status.ToString & "|" & act_info.ToString & vbNewLine
                        SMEM_state = SMEM_state & "Proceeding with default settings."
                        MsgBox(SMEM_state, MsgBoxStyle.Critical, " CRC-Error")
                        TSS_lbl_info.Text = "Cyclic-Redundancy-Check (CRC) mismatch!"
                        SMEM_OK = False
                    Case 3
                        SMEM_state = "First-Time calculation of Cyclic-Redundancy-Check (CRC)." & vbNewLine
                        SMEM_state = SMEM_state & "Serial Memory Error|State: " & Act_Status.ToString & "|" & act_info.ToString & vbNewLine
                        SMEM_state = SMEM_state & "Proceeding with new settings."
                        MsgBox(SMEM_state, MsgBoxStyle.Information, " CRC-Warning")
                        TSS_lbl_info.Text = "First-Time calculation of CRC"
                        SMEM_OK = False
                    ' Status 15 reports an uninitialised memory but still sets SMEM_OK to True.
                    Case 15
                        SMEM_state = "Serial Memory not initialized!" & vbNewLine
                        SMEM_state = SMEM_state & "Error | State: " & Act_Status.ToString & " | " & act_info.ToString & vbNewLine
                        SMEM_state = SMEM_state & "Transfer parameter and Reset Hardware!"
                        MsgBox(SMEM_state, MsgBoxStyle.Critical, " Memory-Error")
                        TSS_lbl_info.Text = "Serial Memory not initialized!"
                        SMEM_OK = True
                    Case Else
                End Select
            Else
                ' Reached when the reply length does not match the requested byte count; this is
                ' the only branch here that clears DEV_FLG.
                Beep()
                MsgBox("Unknow Serial Memory Error", MsgBoxStyle.Critical, " Hardware Error")
                TSS_lbl_info.Text = "Unknow Serial Memory Error"
                DEV_FLG = False
            End If
        Catch ex As Exception
            MsgBox(If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message), MsgBoxStyle.Exclamation, " Get Serial-Memory Status")
        End Try
    End Sub
#End Region


#Region "Routine administration"
    ''' <summary>
    ''' Erases the position spectrum on detector 1, and on detector 2 when MUX_FLG is set. It asks
    ''' to save first unless the data has already been saved with save-type bit 2 set. save_typ is
    ''' set to 2 only for the Check4Save call and then restored, so the caller's value is kept.
    ''' </summary>
    Private Sub Clear_Pos_Data()
        Timer_Refresh.Enabled = False
        Dim sty As Byte = save_typ : Dim res As Boolean = False
        If Not (daq_saved And ((save_typ And 2) <> 0)) Then
            save_typ = 2 : res = Check4Save("Erase Position Spectrum")
        Else
            res = True
        End If
        save_typ = sty
        If res Then
            'Clear First Channel Position Data
            USB_Ctrl_Trans(SEL_DET1, "")
            USB_Ctrl_Trans("400140BF02FD00", "")
            ' The cleared spectrum is only read back while the system is not suspended;
            ' raw_data(2) holds detector 1 and raw_data(4) detector 2.
            If Pwr_Mode = 0 Then Transfer_POS1(raw_data(2))
            If MUX_FLG Then
                USB_Ctrl_Trans(SEL_DET2, "")
                USB_Ctrl_Trans("400140BF02FD00", "")
                If Pwr_Mode = 0 Then Transfer_POS2(raw_data(4))
            End If
            ' Resets the repeat counter only when the stop mode is tied to the position spectrum
            ' (4); Clear_Egy_Data uses mode 3 for energy.
            If StopMode = 4 Then repeat_no = 0
            If Not DEV_FLG Then DummyData_Erase(2)
        End If
        ' daq_saved is cleared even when the user cancelled at the save prompt.
        daq_saved = False
        ' In manual-refresh mode (DAT_FLG) a single replot is requested; otherwise the refresh
        ' timer is restarted, even when no device is present.
        If DAT_FLG Then
            PLOT_FLG = True
        Else
            Timer_Refresh.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Mirrors Clear_Pos_Data for the energy spectrum: save-type bit 1, stop mode 3, raw_data(1)
    ''' and raw_data(3), and a clear command ending 01FE00 instead of 02FD00.
    ''' </summary>
    Private Sub Clear_Egy_Data()
        Timer_Refresh.Enabled = False
        Dim sty As Byte = save_typ : Dim res As Boolean = False
        If Not (daq_saved And ((save_typ And 1) <> 0)) Then
            save_typ = 1 : res = Check4Save("Erase Energy Spectrum")
        Else
            res = True
        End If
        save_typ = sty
        If res Then
            'Clear First Channel
            USB_Ctrl_Trans(SEL_DET1, "")
            USB_Ctrl_Trans("400140BF01FE00", "")
            If Pwr_Mode = 0 Then Transfer_EGY1(raw_data(1))
            If MUX_FLG Then
                USB_Ctrl_Trans(SEL_DET2, "")
                USB_Ctrl_Trans("400140BF01FE00", "")
                If Pwr_Mode = 0 Then Transfer_EGY2(raw_data(3))
            End If
            If StopMode = 3 Then repeat_no = 0
            If Not DEV_FLG Then DummyData_Erase(1)
        End If
        daq_saved = False
        If DAT_FLG Then
            PLOT_FLG = True
        Else
            Timer_Refresh.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Reactivating the window forces a replot.
    ''' </summary>
    Private Sub MdiMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        PLOT_FLG = True
    End Sub
    ''' <summary>
    ''' Stops the refresh timer first, so no poll runs while the device is being shut down and the
    ''' manager disposed.
    ''' </summary>
    Private Sub MdiMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Timer_Refresh.Stop()

        USB_Ctrl_Trans("4004609F01FE01", "00")   'Deactivate HV
        USB_Ctrl_Trans("4001807F01FE00", "")     'Disable DAQ

        RemoveHandler SystemEvents.PowerModeChanged, AddressOf PowerModeChanged

        ' The geometry is saved only when the window is not minimized, so the minimized size never
        ' overwrites the stored one.
        If WindowState <> FormWindowState.Minimized Then
            SaveSetting(My.Application.Info.Title, "Settings", "MainLeft", Me.Left.ToString)
            SaveSetting(My.Application.Info.Title, "Settings", "MainTop", Me.Top.ToString)
            SaveSetting(My.Application.Info.Title, "Settings", "MainWidth", Me.Width.ToString)
            SaveSetting(My.Application.Info.Title, "Settings", "MainHeight", Me.Height.ToString)
        End If

        ' USB_RECON is set before the device manager is disposed.
        USB_RECON = True
        uDevManager.Dispose()
    End Sub
    ''' <summary>
    ''' The device manager must exist before other code calls USB_Ctrl_Trans, and the power handler
    ''' added here is removed in MdiMain_Disposed.
    ''' </summary>
    Private Sub MdiMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Get's run at startup
        Dim myUserAttachCallback As D_USER_ATTACH_CALLBACK = _
    AddressOf UserDeviceAttach
        Dim myUserDetachCallback As D_USER_DETACH_CALLBACK = _
            AddressOf UserDeviceDetach
        ' The attach and detach callbacks are passed together with the device's vendor and product
        ' IDs, the driver name and the license string.
        uDevManager = New UsbDeviceManager(myUserAttachCallback, myUserDetachCallback, 1204, &H1002, DEFAULT_DRIVER_NAME, LICENSE_STRING)

        AddHandler SystemEvents.PowerModeChanged, AddressOf PowerModeChanged

        ' Keeps a reference to the form's MdiClient control, the area that holds the child
        ' windows.
        For Each ctrl As Control In Me.Controls
            If TypeOf (ctrl) Is System.Windows.Forms.MdiClient Then
                MdiClient = TryCast(ctrl, System.Windows.Forms.MdiClient)
            End If
        Next

        Me.StartPosition = FormStartPosition.CenterScreen
        ' Width and height default to 1000 when nothing has been saved yet; the saved left and top
        ' values are not read back here.
        Me.Width = GetSetting(My.Application.Info.Title, "Settings", "MainWidth", 1000.ToString)
        Me.Height = GetSetting(My.Application.Info.Title, "Settings", "MainHeight", 1000.ToString)
        Me.Text = My.Application.Info.Title
    End Sub
    ''' <summary>
    ''' Stops the refresh timer, then lets the user cancel through the save prompt or the file
    ''' dialog; either way the timer is re-enabled according to DEV_FLG. Do_FW_Update takes over the
    ''' timer from there.
    ''' </summary>
    Private Sub FW_Update()
        'stores the hexfile into serial-memory of the microcontroller

        Dim res As String = String.Empty
        Timer_Refresh.Enabled = False
        If Not Check4Save("Firmware Update") Then
            Timer_Refresh.Enabled = DEV_FLG
            Exit Sub
        End If
        'get firmware file first
        OpenFileDialog.Title = "Open HEX-File"
        OpenFileDialog.FileName = ""                                   'OpenFileDialog filename
        OpenFileDialog.Filter = "(*.h86)|*.h86|All files (*.*)|*.*"    'Filter all files
        OpenFileDialog.FilterIndex = 1                                 'Set all files as default
        OpenFileDialog.RestoreDirectory = True                         'Set restore directory to true
        OpenFileDialog.ShowDialog()                                    'Show dialogue
        ' A cancelled dialog leaves FileName empty because it was cleared just before the dialog
        ' was shown.
        If OpenFileDialog.FileName = String.Empty Then
            Timer_Refresh.Enabled = DEV_FLG
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor
        ' The wait cursor is shown for the whole of Do_FW_Update, which catches its own
        ' exceptions, so the cursor is reset afterwards.
        Do_FW_Update()
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Reads values from the INI file at my_path_name. Each Get_ini_Para call names the section,
    ''' the key and a position within the key, plus two numbers that vary per key. Any exception
    ''' stops the remaining reads and is shown in a message box.
    ''' </summary>
    Private Sub Get_INI_StartUp(ByVal my_path_name As String)
        Try
            Dim winkel_value As Integer
            ' These overwrite the field defaults, 1000 for the timeout and 1 for the alternate
            ' setting.
            TIME_OUT = Get_ini_Para(my_path_name, 1, "USB", "TIMEOUT", 50000, 10)
            my_AltSetting = Get_ini_Para(my_path_name, 1, "USB", "ALT_SETTING", 2, 0)

            'read back ground color
            back(0) = Get_ini_Para(my_path_name, 1, "COLORS", "back", 256, -1)
            back(1) = Get_ini_Para(my_path_name, 2, "COLORS", "back", 256, -1)
            back(2) = Get_ini_Para(my_path_name, 3, "COLORS", "back", 256, -1)

            'read fore ground color
            fore(0) = Get_ini_Para(my_path_name, 1, "COLORS", "draw", 256, -1)
            fore(1) = Get_ini_Para(my_path_name, 2, "COLORS", "draw", 256, -1)
            fore(2) = Get_ini_Para(my_path_name, 3, "COLORS", "draw", 256, -1)

            'read draw style
            draw_style = Get_ini_Para(my_path_name, 1, "COLORS", "drawstyle", 3, 0)


            'read fit line color
            fitline_col = Get_ini_Para(my_path_name, 1, "FIT", "LineCol", 7, 0)

            'read Gauss/Lorentz
            winkel_value = Get_ini_Para(my_path_name, 1, "FIT", "GL_MIX", 99, 1)
            ' The label shows the Gauss share as 100 minus the value, so GL_MIX = 30 gives
            ' "Gauss/Lorentz=70/30".
            TSM_FitGaussLorentz.Text = "Gauss/Lorentz=" & LTrim((100 - winkel_value).ToString) & "/" & LTrim(winkel_value.ToString)

            'read R_FACT
            winkel_value = Get_ini_Para(my_path_name, 1, "FIT", "R_FACT", 99, 10)
            ' One value drives both labels: R_FACT = 50 gives rho=2.00 on the left variant and
            ' rho=0.50 on the right.
            TSM_FitLogNormalLeft.Text = "LOG-Normal _|\_ (rho=" & LTrim(Format(100 / winkel_value, "#0.00")) & ")"
            TSM_FitLogNormRight.Text = "LOG-Normal _/|_ (rho=" & LTrim(Format(winkel_value / 100, "#0.00")) & ")"

            'read E_FACT
            winkel_value = Get_ini_Para(my_path_name, 1, "FIT", "E_FACT", 200, 50)
            ' E_FACT and M_FACT are shown divided by 100, so 75 appears as "Const=0.75"; S_FACT is
            ' shown unscaled.
            TSM_FitErrorPeak.Text = "Error Peak (Const=" & (winkel_value / 100).ToString & ")"

            'read M_FACT
            winkel_value = Get_ini_Para(my_path_name, 1, "FIT", "M_FACT", 1000, 10)
            TSM_FitPearsonVIIPeak.Text = "Pearson VII (Const=" & (winkel_value / 100).ToString & ")"

            'read S_FACT
            winkel_value = Get_ini_Para(my_path_name, 1, "FIT", "S_FACT", 1000, 1)
            TSM_FitStudentPeak.Text = "Student's Approx. (Const=" & winkel_value.ToString & ")"

            ' The INI refresh rate is multiplied by 10 to give the timer interval in milliseconds,
            ' so refrate = 20 refreshes every 200 ms.
            winkel_value = CInt(10 * Get_ini_Para(my_path_name, 1, "APPLICATION", "refrate", 1000, 0))
            ' A positive rate means timed refresh. Zero switches to manual refresh: the refresh
            ' button is shown and DAT_FLG makes the clear routines request a replot instead of
            ' restarting the timer.
            If winkel_value > 0 Then
                Timer_Refresh.Interval = winkel_value
                DAT_FLG = False
            Else
                TSB_Refresh.Visible = True : DAT_FLG = True
            End If

        Catch ex As Exception
            MsgBox(If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message), MsgBoxStyle.Exclamation, " Get INI-Start-Up")
        End Try
    End Sub
#End Region

#Region "Control Items"
#End Region


End Class
