' Drives a USB configuration board from a Windows form: it finds the board, checks its firmware
' and serial memory, reads settings from INI-style files and writes new firmware to it.
' Main_Cfg_Load creates the UsbDeviceManager with attach and detach callbacks. An attach is passed
' to the UI thread through Invoke into DeviceAttachGuiCb, which stores the device and its pipes,
' sets DEV_FLG and runs Check_Hardware. Check_Hardware calls Get_FW_String, then Get_SMEM_Status,
' then reads the serial number, and these steps share DEV_FLG, DEV_ERR, SMEM_OK, FW_String,
' Serial_No and HW_Pwd. FW_Update picks a hex file and Do_FW_Update sends it page by page, and
' every device exchange goes through USB_Ctrl_Trans with hex command strings.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices
Imports Jungo.usb_lib

Partial Public Class Main_Cfg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Passed as the license argument when Main_Cfg_Load builds the UsbDeviceManager.
    ''' </summary>
    Const LICENSE_STRING = "YOUR_WINDRIVER_LICENSE_STRING"

    ''' <summary>
    ''' Only builds the designer controls; device detection starts later, in Main_Cfg_Load.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub


#Region " Subroutines "

    ''' <summary>
    ''' Ramps the high voltage down before risky work. It first stops the HV calculation if HVC_FLG
    ''' is set. Then, for each active detector, it reads the actual voltage and sends the off
    ''' command if that voltage is nonzero. It then polls roughly every 100 ms until the reading
    ''' reaches zero or the poll cap is hit.
    ''' </summary>
    Private Sub Check_HV_ON()
        ' Check and stop HV

        Dim i_voltage As Integer
        Dim retval As String = String.Empty
        Dim cmd As String
        Dim cnt As Integer

        ' HVC_FLG is cleared only on a USBMsg_Ok reply, so if the stop command fails, the next
        ' call tries it again.
        If HVC_FLG Then
            ' Stop HV-Calculation
            cmd = "400230CF02FD00"
            retval = USB_Ctrl_Trans(cmd, String.Empty)
            If retval = USBMsg_Ok Then
                HVC_FLG = False
            End If
        End If

        ' The label stays highlighted for the whole ramp-down and is restored at the end, whatever
        ' the outcome.
        TSS_lbl_info.BackColor = Color.OrangeRed
        TSS_lbl_info.ForeColor = Color.White
        If mux_psd1_active > 0 Then
            ' Get present Voltage
            cmd = GET_HV_ACT1
            retval = USB_Ctrl_Trans(cmd, String.Empty)
            ' Only a 4-hex-digit reply is decoded; a reply of any other length skips this detector
            ' entirely.
            If retval.Length = 4 Then
                ' The raw reading is inverted before scaling, so a reply of "FFFF" gives 0
                ' whatever max_pwm is, and only a lower raw value starts the ramp-down.
                i_voltage = (65535 - Convert.ToInt32(retval, 16)) * max_pwm
                If i_voltage > 0 Then
                    TSS_lbl_info.Text = " Decreasing High-Voltage of Detector 1"
                    cmd = SET_HVM_OFF1
                    retval = USB_Ctrl_Trans(cmd, String.Empty)
                    If retval = USBMsg_Ok Then
                        ' A reply of the wrong length keeps the previous voltage, so the loop then
                        ' runs on until the counter cap ends it.
                        While i_voltage > 0
                            ' Wait for high-voltage down
                            cmd = GET_HV_ACT1
                            retval = USB_Ctrl_Trans(cmd, String.Empty)
                            Delay(100)
                            If retval.Length = 4 Then
                                i_voltage = (65535 - Convert.ToInt32(retval, 16)) * max_pwm
                            End If
                            ' cnt starts at 0 from its declaration, so this detector gets at most
                            ' 101 polls, each with a 100 ms delay plus transfer time.
                            cnt += 1
                            If cnt > 100 Then
                                Exit While
                            End If
                        End While
                    End If
                End If
            End If
        End If

        If mux_psd2_active > 0 Then
            ' Get present Voltage
            cnt = 0
            cmd = GET_HV_ACT2
            retval = USB_Ctrl_Trans(cmd, String.Empty)
            If retval.Length = 4 Then
                i_voltage = (65535 - Convert.ToInt32(retval, 16)) * max_pwm
                If i_voltage > 0 Then
                    TSS_lbl_info.Text = " Decreasing High-Voltage of Detector 2"
                    cmd = SET_HVM_OFF2
                    retval = USB_Ctrl_Trans(cmd, String.Empty)
                    If retval = USBMsg_Ok Then
                        While i_voltage > 0
                            ' Wait for high-voltage down
                            cmd = GET_HV_ACT2
                            retval = USB_Ctrl_Trans(cmd, String.Empty)
                            Delay(100)
                            If retval.Length = 4 Then
                                i_voltage = (65535 - Convert.ToInt32(retval, 16)) * max_pwm
                            End If
                            cnt += 1
                            If cnt > 100 Then
                                Exit While
                            End If
                        End While
                    End If
                End If
            End If
        End If

        TSS_lbl_info.BackColor = SystemColors.Control
        TSS_lbl_info.ForeColor = SystemColors.ControlText

    End Sub

    ''' <summary>
    ''' Collects the data bytes of HEX_FileName into FW_data from index 1 and adds them into
    ''' checksum. It compares the type and version held in the last two bytes with FW_String and
    ''' asks the user on any mismatch, then lowers the high voltage if HVM_FLG is set. It sends a
    ''' first 64-byte block (header plus 56 data bytes), then full 64-byte pages, then a final short
    ''' block whose length is written into the command.
    ''' </summary>
    Private Sub Do_FW_Update()
        Dim sr As StreamReader = New StreamReader(HEX_FileName)
        Dim line As String
        Dim txt_line As String
        Dim fw_checksum As String
        Dim pt_head As String
        Dim pt_length As String
        Dim pt_checksum As String
        ' Index 0 is never filled, because byt_cnt is incremented before each store.
        Dim FW_data(8 * 16384) As String
        Dim retval As String = String.Empty
        Dim chn_cnt As Integer
        Dim page_cnt As Integer
        Dim pg_idx As Integer
        Dim byt_cnt As Integer
        Dim dt_cnt As Integer
        Dim cmd As String
        Dim frage As String
        Dim checksum As Long
        Dim data_length As Integer

        Try
            line = sr.ReadLine()
            While line IsNot Nothing
                ' pg_idx counts lines read here; further down it is reused as the index of the
                ' last byte already sent.
                pg_idx += 1
                ' Limit read-loop to max number of lines
                If pg_idx > 8192 Then
                    Exit While
                End If
                ' Only data-lines
                If Mid(line, 8, 2) = "00" Then
                    ' Get number of data-bytes
                    chn_cnt = Convert.ToByte(Mid(line, 2, 2), 16)
                    ' Characters 2-3 hold the record's byte count, and records whose characters
                    ' 8-9 are "00" are data records, as in Intel HEX. Other record types are
                    ' skipped, and the address field is never read, so bytes are stored one after
                    ' another in file order.
                    If chn_cnt > 0 Then
                        For f_cnt = 0 To chn_cnt - 1
                            byt_cnt += 1
                            FW_data(byt_cnt) = Mid(line, 10 + f_cnt * 2, 2)
                            ' A plain sum of all data-byte values; only its lowest 16 bits reach
                            ' the header.
                            checksum += Convert.ToByte(FW_data(byt_cnt), 16)
                        Next f_cnt
                    End If
                End If
                line = sr.ReadLine
            End While
            ' The reader is closed before any question is asked, so the early Exit Sub paths below
            ' leave no file open.
            sr.Close()

            ' The last two bytes are joined in reverse order: a file ending in "34","12" gives
            ' "1234", where the first digit is the type and the next three are the version. A file
            ' with no data bytes leaves byt_cnt at 0, so FW_data(-1) throws and the Catch shows
            ' the message.
            txt_line = FW_data(byt_cnt) & FW_data(byt_cnt - 1)
            ' Check firmware-type and -version

            If FW_String <> Nothing Then
                ' With no firmware string read from the device, every check is skipped. A type
                ' mismatch always asks. A version is asked about only when it is older: "&H" &
                ' "234" converts to 564, and that version is shown as 2.52.
                Dim fw_t As Byte = Convert.ToByte(Mid(FW_String, 1, 1), 16)
                Dim fw_t_rel As Byte = Convert.ToByte(Mid(txt_line, 1, 1), 16)
                If fw_t = fw_t_rel Then
                    Dim fw_v As Integer = "&H" & Mid(FW_String, 2, 3)
                    Dim fw_v_rel As Integer = "&H" & Mid(txt_line, 2, 3)
                    If fw_v_rel < fw_v Then
                        frage = "Loaded Firmware Out-of-Date!" & vbCrLf
                        frage = frage & "Loaded FW-Revision: " & Convert.ToByte(Mid(txt_line, 2, 1), 16) & "." & Convert.ToByte(Mid(txt_line, 3, 2), 16) & vbCrLf
                        frage = frage & "FW-Revision in use: " & Convert.ToByte(Mid(FW_String, 2, 1), 16) & "." & Convert.ToByte(Mid(FW_String, 3, 2), 16) & vbCrLf
                        frage = frage & "Continue anyway?"
                        If MsgBox(frage, MsgBoxStyle.YesNo, " Firmware Mismatch") = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                Else
                    frage = "Different type of Firmware!" & vbCrLf
                    frage = frage & "Continue anyway?"
                    If MsgBox(frage, MsgBoxStyle.YesNo, " Firmware Mismatch") = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
            End If

            ' The high voltage is brought down before the board is reprogrammed.
            If HVM_FLG Then Check_HV_ON()

            TSS_lbl_info.Text = "Processing Firmware-Update..."
            DLGFirmware.Show()
            Delay(100)

            ' The 8-byte header and the data bytes fill 64-byte pages. For example, 1000 bytes
            ' give 1007 \ 64 + 1 = 16 pages.
            page_cnt = (byt_cnt + 7) \ 64 + 1
            pt_length = Hex(page_cnt).PadLeft(4, "0"c)
            pt_checksum = Hex(checksum).PadLeft(4, "0"c)
            ' The header carries byt_cnt - 1, the last byte index counted from zero.
            pt_head = Hex(byt_cnt - 1).PadLeft(8, "0"c)
            ' The 16-hex-digit header holds 4 digits of page count, the lowest 4 digits of the
            ' data-byte sum, and 8 digits of the last byte index. For example, 16 pages, a sum of
            ' &H1A2B3 and 1000 bytes give "0010A2B3000003E7".
            fw_checksum = Mid(pt_length, pt_length.Length - 3, 4) & Mid(pt_checksum, pt_checksum.Length - 3, 4) & Mid(pt_head, pt_head.Length - 7, 8)

            ' Set Firmware-Info
            retval = String.Empty
            For data_length = 1 To 56
                retval = retval & FW_data(data_length)
            Next
            retval = fw_checksum & retval
            cmd = "4004B04F01FE40"
            If USB_Ctrl_Trans(cmd, retval) = USBMsg_Ok Then
                ' The first page is already planned for, so page_cnt - 1 full pages follow and the
                ' rest goes in the final block. For 1000 bytes: 16 pages become 15, 14 pages carry
                ' 896 bytes after byte 56 (pg_idx ends at 952), and the last 48 bytes go out with
                ' length "30".
                page_cnt -= 1
                ' After the For loop data_length is 57, so pg_idx is 56, the last byte already
                ' sent.
                pg_idx = data_length - 1
                If page_cnt > 1 Then
                    For lg_cnt = 1 To page_cnt - 1
                        retval = String.Empty
                        For dt_cnt = 1 To 64
                            retval = retval & FW_data(pg_idx + dt_cnt)
                        Next dt_cnt
                        ' Replies to the middle pages are not checked; only the first and the
                        ' final transfers decide success.
                        USB_Ctrl_Trans(cmd, retval)
                        pg_idx += 64
                        DLGFirmware.ProgressBar1.Value = lg_cnt / 1023 * 100
                    Next lg_cnt
                End If

                retval = String.Empty
                ' This range starts at pg_idx + 1, the first byte not yet sent.
                For dt_cnt = pg_idx + 1 To byt_cnt
                    retval = retval & FW_data(dt_cnt)
                Next dt_cnt
                ' The length byte is half the hex-digit count. When nothing remains, for example
                ' with exactly 56 data bytes, an empty block with length "00" is still sent and
                ' its reply decides success.
                cmd = "4004B04F01FE" & Hex(retval.Length / 2).PadLeft(2, "0"c)
                txt_line = USB_Ctrl_Trans(cmd, retval)
                Delay(500)
                DLGFirmware.Close()
                If txt_line = USBMsg_Ok Then
                    TSS_lbl_info.Text = "Firmware-Update successfully finished"
                    Delay(200)
                    ' Clearing Serial_No makes Check_Hardware see a new serial number on the next
                    ' attach and run Read_Para. The menu stays off until DeviceAttachGuiCb enables
                    ' it again.
                    MenuStrip1.Enabled = False
                    Serial_No = String.Empty
                Else
                    TSS_lbl_info.Text = "Could not finish Firmware-Update!"
                End If
            Else
                DLGFirmware.Close()
                TSS_lbl_info.Text = "Could not finish Firmware-Update!"
            End If


        Catch ex As Exception
            ' Closing an already closed StreamReader does nothing, so this is harmless after the
            ' normal close above.
            sr.Close()
            DLGFirmware.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, " FW-Update Error")

        End Try

    End Sub

#End Region

#Region " Callback-Procedures "

    '
    ' USER CALL-BACKS
    '-------------------------------------------------------------------------------
    Private Sub DeviceAttachGuiCb(ByVal pDev As UsbDevice)

        ' Runs on the UI thread through Invoke from UserDeviceAttach. The alternate setting is
        ' changed before the vendor and product check, so it is applied to any device the manager
        ' reports.
        Dim PdtID As UInt16 = pDev.GetPid()
        Dim VenID As UInt16 = pDev.GetVid()
        Dim ulAltSetting As UInt32 = 0
        Dim ulInterfaceNum As UInt32 = 1

        ' Change the alternate setting to the desired one.
        Dim dwStatus As UInt32 = pDev.ChangeAlternateSetting(ulAltSetting, ulInterfaceNum)

        ' A device with other IDs is ignored without changing any state.
        If (VenID = VENDOR_ID And PdtID = PRODUCT_ID) Then ' USB-Cfg
            If (dwStatus <> 0) Then
                MsgBox(String.Format("Failed to change the device's setting to the one chosen: {0}", CStr(dwStatus)))
                DEV_FLG = False
                Return
            End If

            ' Get the Control Pipe - should always be pipe 0.
            myUsbDev = pDev
            ' Needs at least two entries in the pipe list; entry 1 supplies only its pipe number,
            ' kept in dwPipeNum.
            CtrlPipe = CType(pDev.GetpPipesList().Item(0), UsbPipe)
            dwPipeNum = CType(pDev.GetpPipesList().Item(1), UsbPipe).GetPipeNum()
            ' While DEV_FLG stays True, UserDeviceAttach ignores further attach events.
            DEV_FLG = True
            TSS_lbl_USB.Text = " USB attached"
            TSS_lbl_info.BackColor = SystemColors.Control
            TSS_lbl_info.ForeColor = SystemColors.ControlText

            TSS_lbl_info.Text = "Correct Device with Vendor-ID: 0x" & Hex(VenID).PadLeft(4, "0"c) & "; Product-ID: 0x" & Hex(PdtID).PadLeft(4, "0"c)
            MenuStrip1.Enabled = True
            cmd_exit.Enabled = True
            ' Runs synchronously inside the Invoke, including its 500 ms sleep, so the UI is
            ' blocked until the hardware checks end.
            Check_Hardware()
        End If
    End Sub

    ''' <summary>
    ''' Called from the device manager's thread. Only the detach of the stored device, compared by
    ''' reference, is passed on, and Invoke waits until the UI handler has finished.
    ''' </summary>
    Private Sub UserDeviceDetach(ByVal pDev As UsbDevice)
        If myUsbDev Is pDev Then
            Dim detachGuiCb As D_DETACH_GUI_CALLBACK = AddressOf DeviceDetachGuiCb
            Invoke(detachGuiCb, New Object() {pDev})
        End If
    End Sub

    ''' <summary>
    ''' An attach is passed on only while no device is active.
    ''' </summary>
    Private Sub UserDeviceAttach(ByVal pDev As UsbDevice)

        If DEV_FLG = False Then
            Dim attachGuiCb As D_ATTACH_GUI_CALLBACK = AddressOf DeviceAttachGuiCb
            Invoke(attachGuiCb, New Object() {pDev})
        End If
    End Sub

#End Region

    ''' <summary>
    ''' A minimized form reports off-screen coordinates, so its position is saved only otherwise;
    ''' the device manager is disposed last.
    ''' </summary>
    Private Sub Main_Cfg_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Me.WindowState <> FormWindowState.Minimized Then
            SaveSetting(My.Application.Info.Title, _
                        "Settings", _
                        "MainLeft", _
                        Me.Left.ToString())
            SaveSetting(My.Application.Info.Title, _
                        "Settings", _
                        "MainTop", _
                        Me.Top.ToString())
        End If
        uDevManager.Dispose()
    End Sub

    ''' <summary>
    ''' A value of 0 means control is off, and the checkbox and label follow that. Whenever the
    ''' check state actually changes here, ChkBox_CtrlOff_CheckedChanged also runs and sets Value
    ''' itself.
    ''' </summary>
    Private Sub HSC_Sensitive_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HSC_Sensitive.Scroll
        If HSC_Sensitive.Value = 0 Then
            ChkBox_CtrlOff.CheckState = CheckState.Checked
            lbl_Sensitive.Text = "Off"
        Else
            ChkBox_CtrlOff.CheckState = CheckState.Unchecked
            lbl_Sensitive.Text = Format(HSC_Sensitive.Value, "##")
        End If

    End Sub

    ''' <summary>
    ''' Shows the maximum as value × 100 V and the step as value / (65535 - HVM_Range) × 100000 mV.
    ''' For example, value 20 with HVM_Range 45535 gives "2,000 V" and "100.0 mV".
    ''' </summary>
    Private Sub HSc_HVM_Max_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HSc_HVM_Max.Scroll
        lbl_hvm_max.Text = Format(HSc_HVM_Max.Value * 100, "#,###") & " V"
        lbl_hv_step.Text = Format((HSc_HVM_Max.Value / (65535 - HVM_Range)) * 100000, "0.0") & " mV"
    End Sub

    ''' <summary>
    ''' Unchecking sets 1, the lowest nonzero sensitivity.
    ''' </summary>
    Private Sub ChkBox_CtrlOff_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkBox_CtrlOff.CheckedChanged
        If ChkBox_CtrlOff.Checked Then
            HSC_Sensitive.Value = 0
            lbl_Sensitive.Text = "Off"
        Else
            HSC_Sensitive.Value = 1
            lbl_Sensitive.Text = Format(HSC_Sensitive.Value, "##")
        End If

    End Sub

    ''' <summary>
    ''' The manager reports only devices matching the given vendor and product IDs.
    ''' DeviceAttachGuiCb then checks them again against VENDOR_ID and PRODUCT_ID.
    ''' </summary>
    Private Sub Main_Cfg_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Register the two callback functions.

        Dim callback_attach As D_USER_ATTACH_CALLBACK = AddressOf UserDeviceAttach
        Dim callback_detach As D_USER_DETACH_CALLBACK = AddressOf UserDeviceDetach
        ' The literals are Short values (S suffix) converted to UInt16.
        Dim ven_id As UInt16 = Convert.ToUInt16(&H4B4S) ' default Vendor  ID
        Dim prd_id As UInt16 = Convert.ToUInt16(&H1002S) ' default Product ID (USB-Cfg/Phoenix Board)

        uDevManager = New UsbDeviceManager(callback_attach, callback_detach, ven_id, prd_id, DEFAULT_DRIVER_NAME, LICENSE_STRING)
        Text = My.Application.Info.Title

    End Sub

    ''' <summary>
    ''' Reads the firmware string and checks its length. The first digit is taken as the type and
    ''' digits 2-4 as the version. FW_String is stored only after both rejection checks pass, and
    ''' every failure path clears DEV_FLG.
    ''' </summary>
    Private Sub Get_FW_String()
        ' Acquire Firmware String
        Dim cmd As String
        Dim ret_val As String
        Dim fw_lng As Byte
        Dim FWrel As String = Nothing

        Try
            cmd = GET_FW_VERS
            ret_val = USB_Ctrl_Trans(cmd, Nothing)
            ' Digits 13-14 of the command give the reply length in bytes, and doubling gives hex
            ' digits; for example, "02" would mean a 4-digit reply.
            fw_lng = Convert.ToByte(Mid(GET_FW_VERS, 13, 2), 16) * 2
            If ret_val.Length <> fw_lng Then
                DEV_FLG = False
                MsgBox("Corresponding device could not be detected!" & vbCrLf &
                       "Error in retrieving Firmware-String.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, " Hardware Error")
                TSS_lbl_info.Text = "Running without hardware"
                TSS_lbl_Firmware.Text = "Version not available"
                Exit Sub
            End If

            ' An all-zero reply is rejected even though its length is right.
            If ret_val = "0000" Then
                DEV_FLG = False
                TSS_lbl_info.Text = "Running without hardware"
                TSS_lbl_USB.Text = "Invalid Firmware String: " & ret_val
                TSS_lbl_Firmware.Text = "Version not available"
                Exit Sub
            End If

            ' SMEM_OK is reset here, so it stays False until Get_SMEM_Status sets it.
            SMEM_OK = False
            Dim ext_lev As Byte = Convert.ToByte(Mid(ret_val, 1, 1), 16)
            FWrel = Convert.ToByte(Mid(ret_val, 2, 1), 16) & "." & Convert.ToByte(Mid(ret_val, 3, 2), 16)
            TSS_lbl_Firmware.Text = "FW-Type: " & ext_lev & "  FW-Version: " & FWrel
            FW_String = ret_val
            ' Types 6 to 15 set DEV_ERR, which makes Check_Hardware skip Get_SMEM_Status. Types 0
            ' to 5 clear it, and only type 5 enables TSM_Test_DDO.
            If ext_lev > 5 Then
                DEV_ERR = True
                Select Case ext_lev
                    Case 6
                        TSS_lbl_USB.Text = "16k SCA connected"
                    Case 7
                        TSS_lbl_USB.Text = "64k SCA connected"
                    Case 8 To 10
                        TSS_lbl_USB.Text = "Dallas connected"
                    Case 11 To 13
                        TSS_lbl_USB.Text = "Unknown connected"
                    Case 14
                        TSS_lbl_USB.Text = "WSCS connected"
                    Case 15
                        TSS_lbl_USB.Text = "Osiris connected"
                End Select
                MsgBox(Text & " cannot be used for this Hardware!" & vbCrLf &
                       "Firmware-Type: " & ext_lev & "; " &
                       "Firmware-Version: " & FWrel & vbCrLf &
                       "Most menue items will be disabled!", MsgBoxStyle.Critical, "Incompatible Firmware")
            Else
                TSS_lbl_USB.Text = "Phoenix connected"
                DEV_ERR = False
                Select Case ext_lev
                    Case 0
                        TSM_Test_DDO.Enabled = False
                    Case 1
                        TSM_Test_DDO.Enabled = False
                    Case 2
                        TSM_Test_DDO.Enabled = False
                    Case 3
                        TSM_Test_DDO.Enabled = False
                    Case 4
                        TSM_Test_DDO.Enabled = False
                    Case 5
                        TSM_Test_DDO.Enabled = True
                        TSM_Test_DDO.Enabled = True
                    Case Else
                End Select
            End If

        Catch ex As Exception
            DEV_FLG = False
            ' Shows the inner exception's message when there is one, otherwise the exception's
            ' own.
            MsgBox(If(ex.InnerException, ex).Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Get Frimware String Error")
            TSS_lbl_info.Text = "Running without hardware"
            TSS_lbl_Firmware.Text = "Version not available"

        End Try

    End Sub

    ''' <summary>
    ''' Reads the serial memory status and, if it is usable, takes the user through login.
    ''' </summary>
    Private Sub Get_SMEM_Status()
        Dim retval As String
        Dim Err_Valpw As Byte
        Dim Msg_Len As Byte
        Dim ox As String
        Dim cmd As String
        Dim QC_Data As Byte

        Try
            cmd = "C00330CF01FE01"
            retval = USB_Ctrl_Trans(cmd, Nothing)
            ' "01" means a 1-byte reply, so 2 hex digits are expected.
            Msg_Len = Convert.ToByte(Mid("C00330CF01FE01", 13, 2), 16) * 2
            If retval.Length <> Msg_Len Then
                DEV_FLG = False
                SMEM_OK = False
                Beep()
                MsgBox("Unknow Serial Memory Error", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, " Hardware Error")
                TSS_lbl_info.Text = "Unknow Serial Memory Error"
            Else
                ' With a 2-digit reply, Mid(retval, 2, 2) yields just the second digit, so a reply
                ' of "1F" gives status 1 and QC_Data 15.
                Err_Valpw = Convert.ToByte(Mid(retval, 1, 1), 16)
                ' QC_Data = Wert 2(Byte), 3(Bit0-3)
                QC_Data = Convert.ToByte(Mid(retval, 2, 2), 16)
                ' Read/Write-Errors
                Select Case Err_Valpw
                    ' Only codes 1 and 3 set SMEM_OK to True. Any code not listed leaves it False,
                    ' as Get_FW_String left it, and shows no message.
                    Case 0
                        ' I2C-Master-Write Error
                        SMEM_OK = False
                        ox = "Could not read from Serial Memory!" & vbCrLf
                        ox = ox & "I2C-Master-Write Error: " & Err_Valpw & "|" & QC_Data
                        MsgBox(ox, MsgBoxStyle.Critical, " Memory-Error")
                        TSS_lbl_info.Text = "Could not read from Serial Memory!"
                    Case 1
                        ' Serial Memory OK
                        SMEM_OK = True
                    Case 2
                        ' CRC-Error
                        SMEM_OK = False
                        ox = "Cyclic-Redundancy-Check (CRC) mismatch!" & vbCrLf
                        ox = ox & "Serial Memory Error|State: " & Err_Valpw & "|" & QC_Data & vbCrLf
                        ox = ox & "Proceeding with default settings."
                        MsgBox(ox, MsgBoxStyle.Critical, " CRC-Error")
                        TSS_lbl_info.Text = "Cyclic-Redundancy-Check (CRC) mismatch!"
                    Case 3
                        ' First-Time enter Parameter
                        ' Active wie OK
                        SMEM_OK = True
                        PWD_FLG = True
                        ox = "First-Time calculation of Cyclic-Redundancy-Check (CRC)." & vbCrLf
                        ox = ox & "Serial Memory Error|State: " & Err_Valpw & "|" & QC_Data & vbCrLf
                        ox = ox & "Reset Phoenix-Board for new CRC-calculation."
                        MsgBox(ox, MsgBoxStyle.Information, " CRC-Warning")
                        TSS_lbl_info.Text = "First-Time calculation of CRC"
                    Case 10
                        SMEM_OK = False
                        PWD_FLG = True
                        ' Code 10 shows its message only when QC_Data is also 10; otherwise it
                        ' just marks the memory unusable.
                        If QC_Data = 10 Then
                            ' Serial Memory not accessable
                            ox = "Serial Memory not accessable!" & vbCrLf
                            ox = ox & "Error = " & Err_Valpw & " | State = " & QC_Data & vbCrLf
                            ox = ox & "Contact Mibebex-X!"
                            MsgBox(ox, MsgBoxStyle.Critical, " Memory-Error")
                            TSS_lbl_info.Text = "Defective Serial Memory!"
                        End If
                    Case 15
                        ' Serial Memory not initialized
                        SMEM_OK = False
                        PWD_FLG = True
                        ox = "Serial Memory not initialized!" & vbCrLf
                        ox = ox & "Error = " & Err_Valpw & " | State = " & QC_Data & vbCrLf
                        ox = ox & "Transfer parameter and Reset Hardware!"
                        MsgBox(ox, MsgBoxStyle.Critical, " Memory-Error")
                        TSS_lbl_info.Text = "Serial Memory not initialized!"
                        ' Do auto calibration of sensitivity

                        cmd = "4004956A01FE01"
                        ' The reply to this follow-up command is not checked.
                        retval = USB_Ctrl_Trans(cmd, "01")

                    Case Else
                End Select
            End If

            ' The password step runs only with usable serial memory. QC_Data 1 reads 16 bytes
            ' ("10" gives 32 hex digits) into HW_Pwd for Login, or falls back to NewLogin. QC_Data
            ' 15 opens NewLogin without touching HW_Pwd, and any other value clears HW_Pwd.
            If SMEM_OK Then
                ' Check given Password
                Select Case QC_Data
                    Case 1
                        Dim retstr As String
                        cmd = "C00343BC01FE10"
                        retstr = USB_Ctrl_Trans(cmd, Nothing)
                        Msg_Len = Convert.ToByte(Mid("C00343BC01FE10", 13, 2), 16) * 2
                        If retstr.Length = Msg_Len Then
                            HW_Pwd = Conv_hex2char(retstr)
                            Login.ShowDialog()
                        Else
                            HW_Pwd = ""
                            NewLogin.ShowDialog()
                        End If
                    Case 15
                        NewLogin.ShowDialog()
                    Case Else
                        HW_Pwd = ""
                End Select
            End If

        Catch ex As Exception
            MsgBox(If(ex.InnerException, ex).Message, MsgBoxStyle.Exclamation, " Get Serial Memory Status")
        End Try

    End Sub

    ''' <summary>
    ''' Runs the firmware check, then the serial memory check, then reads the serial number. The 500
    ''' ms sleep blocks the UI thread.
    ''' </summary>
    Private Sub Check_Hardware()

        Threading.Thread.Sleep(500)
        Get_FW_String()
        If DEV_ERR = False Then Get_SMEM_Status()
        ' With compatible firmware the serial number is read even when the serial memory is
        ' unusable.
        If SMEM_OK Or DEV_ERR = False Then
            ' Get Hardware-Number
            Dim Ser_No As String
            Dim cmd As String = "C00343BC02FD10"
            Ser_No = USB_Ctrl_Trans(cmd, String.Empty)

            ' A valid serial number is 32 hex digits, that is 16 bytes.
            If Ser_No <> USBMsg_NoHW And Ser_No.Length = 32 Then
                ' Read_Para runs only when the serial number differs from the last one read, so
                ' reattaching the same board skips it.
                If Serial_No <> Ser_No Then
                    Read_Para()
                End If
                ' Form items follow the login of each attach, once AppRunning_FLG is set.
                If AppRunning_FLG Then
                    Set_Form_Items()
                    Show_Status()
                End If
                Serial_No = Ser_No
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads an INI key through the Win32 GetPrivateProfileString call into a 255-character buffer
    ''' and returns the cnt-th comma-separated field. For "A1,B2,C3" with cnt 2 it returns "B2,":
    ''' each field except the last keeps its trailing comma, while the last ends at the returned
    ''' length.
    ''' </summary>
    Private Function Get_SerNo(ByVal ini_path_name As String, ByVal cnt As Integer, ByVal applic As String, ByVal KeyName As String) As String

        Dim reValue As String = Space(255)
        Dim Ser_val As String = String.Empty
        Dim p_cnt As Integer = 0
        Dim header_val As Integer
        Dim val_idx As Integer = 1
        Dim val_len As Integer
        Dim Defaulting As String

        Defaulting = "notFound"
        p_cnt = GetPrivateProfileString(applic, KeyName, Defaulting, reValue, reValue.Length, ini_path_name)

        For header_val = 1 To cnt
            If p_cnt > 255 Then Exit For
            val_len = InStr(val_idx, reValue, ",", CompareMethod.Binary)
            If val_len = 0 Then val_len = p_cnt
            Ser_val = Mid(reValue, val_idx, val_len - val_idx + 1)
            val_idx = val_len + 1
        Next

        ' After a full loop header_val is cnt + 1; an early Exit For leaves it lower, and the
        ' result is then empty.
        If header_val < cnt + 1 Then Ser_val = String.Empty

        Return Ser_val

    End Function

    ''' <summary>
    ''' Returns the cnt-th comma-separated field of an INI key as an Integer checked against min_val
    ''' and max_val, or the whole value when cnt is 0. A missing, empty or out-of-range entry shows
    ''' a message and returns 0. When min_val equals max_val, it returns 0 without reading anything.
    ''' </summary>
    Private Function Get_Cfg_Data(ByVal cfg_name As String, ByVal cnt As Integer, ByVal applic As String, ByVal KeyName As String, ByVal max_val As Long, ByVal min_val As Long) As Integer

        Dim reVal As String = String.Empty
        Dim p_cnt As Integer = 0
        Dim header_val As Integer
        Dim val_idx As Integer = 1
        Dim val_len As Integer
        Dim valu As Integer
        Dim reValue As String = Space(255)
        Dim Defaulting As String

        Try
            If min_val = max_val Then
                ' KeyName is a ByVal copy, so this assignment has no effect for the caller.
                KeyName = Mid(reValue, 1, p_cnt)
                Get_Cfg_Data = 0
                Exit Function
            End If

            Defaulting = "notFound"
            p_cnt = GetPrivateProfileString(applic, KeyName, Defaulting, reValue, reValue.Length, cfg_name)

            ' "notFound" is the default text returned for a missing key, so a real value starting
            ' with it is treated as missing too.
            If Mid(reValue, 1, 8) = "notFound" Then
                GoTo Init_Err
            End If

            ' An empty value gives p_cnt 0 and falls through to Init_Err.
            If p_cnt > 0 Then
                If cnt > 0 Then
                    For header_val = 1 To cnt
                        If val_idx > 255 Then
                            Exit For
                        End If
                        val_len = InStr(val_idx, reValue, ",", CompareMethod.Binary)
                        If val_len = 0 Then
                            val_len = reValue.Length
                        End If
                        ' For "10,20,30" with cnt 2, the second pass reads Mid(reValue, 4, 2) =
                        ' "20". For the last field Val reads only the leading number, so the
                        ' padding that follows is ignored.
                        valu = CInt(Val(Mid(reValue, val_idx, val_len - val_idx)))
                        val_idx = val_len + 1
                    Next
                    ' header_val stays below cnt + 1 only after an Exit For.
                    If header_val < cnt + 1 Then valu = 0
                    If (valu < min_val) Or (valu > max_val) Then
                        GoTo Init_Err
                    End If
                    Get_Cfg_Data = valu
                    Exit Function
                Else
                    Get_Cfg_Data = CInt(reValue)
                    Exit Function
                End If
            End If

        Catch ex As Exception
            ' End stops the whole application after the message.
            MsgBox(ex.Message, MsgBoxStyle.Critical, " Exceptional Error in 'Get_Ini'")
            End
        End Try

' Falls through to End Function without setting a value, so callers get 0.
Init_Err:
        Beep()
        reVal = "Invalid or missing entry in " & cfg_name & vbCrLf
        reVal = reVal & "Topic: [" & applic & "] " & vbCrLf
        reVal = reVal & "Key: " & KeyName & "=" & valu.ToString & vbCrLf
        MsgBox(reVal, MsgBoxStyle.Critical, " Initialization Error")

    End Function

    ''' <summary>
    ''' Lets the user pick a hex file and runs Do_FW_Update on it with a wait cursor.
    ''' </summary>
    Private Sub FW_Update()

        OpenFileDlg.Title = "Open HEX-File"
        OpenFileDlg.FileName = ""
        OpenFileDlg.Filter = "(*.h86)|*.h86|All files (*.*)|*.*"
        OpenFileDlg.FilterIndex = 1
        OpenFileDlg.RestoreDirectory = True

        OpenFileDlg.ShowDialog()

        ' FileName is cleared first, and in VB an empty string equals Nothing, so cancelling the
        ' dialog does nothing.
        If OpenFileDlg.FileName <> Nothing Then
            Me.Cursor = Cursors.WaitCursor
            HEX_FileName = OpenFileDlg.FileName

            Do_FW_Update()

            Me.Cursor = Cursors.Default
        End If
    End Sub

End Class
