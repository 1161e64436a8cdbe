' Reads, shows, sends and saves the parameters of a USB-attached detector device, and keeps the
' form's controls in step with them. Read_Para sends a fixed series of query commands through
' USB_Ctrl_Trans and parses each hex reply into controls and shared fields such as MUX_FLG,
' HVM_FLG, discr_lims, pwm_pfact, pwm_ifact, pwr_egy_bins and DAQ_Status. Write_Para packs the
' controls and those fields back into hex strings and sends them to the device, and Save_Config
' writes them to an INI file that ReadCfgFile can read. Write_Para and Save_Config use
' pwr_egy_bins, pwr_pos_bins, discr_lims and the pwm factors as they stand, and these are the
' values Read_Para fills from the device. The multiplexer checkbox and the detector scroll bar
' switch the discriminator labels between detector 1 (discr_lims 0 and 1) and detector 2
' (discr_lims 2 and 3). Show_Status turns DAQ_Status into status-bar text, and Set_Form_Items
' enables menus and groups from DEV_FLG, DEV_ERR, PWD_FLG and SMEM_OK.
Partial Public Class Main_Cfg
    Inherits System.Windows.Forms.Form
#Region "Events control"
    ''' <summary>
    ''' Fires only when the checked state actually changes, including when Read_Para sets
    ''' ChkBox_Mux.Checked from the device flags. Checking it forces the 10 ms GPT2 divider, which
    ''' overrides any RTC 1 s choice Read_Para made earlier from the reply.
    ''' </summary>
    Private Sub ChkBox_Mux_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBox_Mux.CheckedChanged
        VSc_SelDet.Visible = ChkBox_Mux.Checked
        MUX_FLG = ChkBox_Mux.Checked
        If ChkBox_Mux.Checked = False Then
            ' Setting Value in code does not raise the Scroll event, so the detector 1 caption and
            ' labels are set here directly instead of through VSc_SelDet_Scroll.
            VSc_SelDet.Value = 0
            GBox_Settings.Text = "Settings Detector 1"
            lbl_lo.Text = "Lo-Level: 0x" & Hex(discr_lims(0))
            lbl_hi.Text = "Hi-Level: 0x" & Hex(discr_lims(1))
            RB_RTC_1s.Enabled = True
        Else
            RB_GPT2_10ms.Checked = True
            RB_RTC_1s.Enabled = False
        End If
    End Sub
    Private Sub VSc_SelDet_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VSc_SelDet.Scroll
        ' Any value other than 0 selects detector 2. Its limits live in discr_lims(2) and (3), and
        ' detector 1's limits live in (0) and (1).
        If VSc_SelDet.Value = 0 Then
            GBox_Settings.Text = "Settings Detector 1"
            lbl_lo.Text = "Lo-Level: 0x" & Hex(discr_lims(0))
            lbl_hi.Text = "Hi-Level: 0x" & Hex(discr_lims(1))
        Else
            GBox_Settings.Text = "Settings Detector 2"
            lbl_lo.Text = "Lo-Level: 0x" & Hex(discr_lims(2))
            lbl_hi.Text = "Hi-Level: 0x" & Hex(discr_lims(3))
        End If
    End Sub
#End Region
#Region "General Functions"
    Private Sub Show_Status()
        'displays the actual device DAQ_Status in ProgramStatus
        Dim ProgStatus As String

        ' Only the low five bits are decoded, so DAQ_Status 37 (&H25) masks to 5 and shows the
        ' preset-and-idle-times text. A masked value with no matching case leaves ProgStatus unset
        ' when it is put on the label.
        Select Case DAQ_Status And 31
            Case 0
                ' Status 0 is split by DEV_FLG, so an idle device and an absent device share the
                ' same code.
                If DEV_FLG = True Then
                    ProgStatus = " Device initialized and ready to start! "
                Else
                    ProgStatus = " Device not found! "
                End If
            Case 2 : ProgStatus = " Measurement paused by User. "
            Case 4 : ProgStatus = " Single measurement finished "
            Case 6 : ProgStatus = " ... waiting for Input-Trigger to start measurement "
            Case 8 : ProgStatus = " Measurement finished by input-trigger "
            Case 12 : ProgStatus = " Overflow in Energy-Spectrum of PSD1 "
            Case 14 : ProgStatus = " Overflow in Position-Spectrum PSD1 "
            Case 18 : ProgStatus = " Multiple measurements stopped by User "
            Case 20 : ProgStatus = " Multiple measurements finished "
            Case 24 : ProgStatus = " Multiple measurements finished by input-trigger "
            Case 28 : ProgStatus = " Overflow in Energy-Spectrum of PSD2 "
            Case 30 : ProgStatus = " Overflow in Position-Spectrum of PSD2 "
            Case 1 : ProgStatus = " Single measurement running "
            Case 3 : ProgStatus = " Single measurement controlled by input-trigger "
            Case 5 : ProgStatus = " Multiple measurements controlled by preset values and idle times "
            Case 7 : ProgStatus = " Multiple measurements ... waiting for Input-Trigger to stop"
            Case 9 : ProgStatus = " Multiple measurements running "
            Case 11 : ProgStatus = " Multiple measurements idle "
            Case 13 : ProgStatus = " Multiple measurements ... waiting for input-trigger to start"
        End Select
        TSS_lbl_info.Text = ProgStatus

    End Sub
    Function ReadCfgFile(ByVal strIniFile As String, ByVal strSECTION As String, ByVal strKey As String) As String
        Dim strBuf As String
        Dim iChars As Integer = 255
        Dim iBytes As Integer

        ' The buffer is pre-filled with 255 spaces to give the Win32 call room to write. A longer
        ' value is cut to fit the buffer, and the call returns the count of characters copied.
        strBuf = Space(iChars)
        ' The default is an empty string, so a missing section or key gives a count of 0.
        iBytes = GetPrivateProfileString(strSECTION, strKey, "", strBuf, iChars, strIniFile)

        ' The result is the buffer cut at iBytes; when no characters are read it returns Nothing.
        If iBytes > 0 Then
            ReadCfgFile = Strings.Left(strBuf, iBytes)
        Else
            ReadCfgFile = Nothing
        End If
    End Function
    Private Sub Read_Para()

        Dim RecLength As Byte
        Dim echoback As String
        Dim err_msg As String
        Dim Para_Error As Boolean
        Dim dead_time As Byte
        Dim HVM_maxval As Byte
        Dim RateAvg As Byte
        Dim StartCounts As Integer
        Dim Sensitiv As Byte
        Dim HVC_Typ As Byte
        Dim echokey As Integer
        Dim ext_rm As Byte
        Dim mux_tmp As Short

        ' Each block sends one query, works out the expected reply length and parses fixed hex
        ' fields with 1-based Mid. Para_Error collects failed length checks. An exception, for
        ' example a non-hex reply or a value outside a scrollbar's Minimum/Maximum, jumps to the
        ' Catch and skips every later query.
        Try
            echoback = USB_Ctrl_Trans("C00333CC01FE01", Nothing)
            ' The expected length is the last two hex digits of the command times two hex
            ' characters per byte. For "C00333CC01FE01", Mid gives "01", so the reply must be 2
            ' characters long.
            RecLength = CByte(Convert.ToByte(Mid("C00333CC01FE01", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then

                dead_time = Convert.ToByte(Mid(echoback, 1, 2), 16)

                If dead_time > 0 Then
                    HSC_deadtime.Value = dead_time
                    ' The device value is in tenths of a microsecond, so 25 is shown as "2.5 µs".
                    lbl_deadtime.Text = Format(dead_time / 10, "0.0") & " µs"
                Else
                    err_msg = "Invalid system dead-time."
                    MsgBox(err_msg, MsgBoxStyle.Exclamation, " HW-Parameter Error")
                End If
            Else
                Para_Error = True
            End If

            echoback = USB_Ctrl_Trans("C00332CD02FD01", Nothing)
            RecLength = CByte(Convert.ToByte(Mid("C00332CD02FD01", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then

                ' Only bit 0 of each of the first two hex characters is used. The first selects
                ' the RTC clock input, and the second selects the 1 s RTC divider (1) or the 10 ms
                ' GPT2 divider (0).
                RTC_Clock = CByte((Convert.ToByte(Mid(echoback, 1, 1), 16) And &H1))
                ChkBox_Clock.Checked = CBool(RTC_Clock)

                RB_RTC_1s.Checked = CBool(Convert.ToByte(Mid(echoback, 2, 1), 16) And &H1)
                RB_GPT2_10ms.Checked = Not CBool(Convert.ToByte(Mid(echoback, 2, 1), 16) And &H1)
            Else
                Para_Error = True
            End If

            echoback = USB_Ctrl_Trans("C00332CD01FE05", Nothing)
            RecLength = CByte(Convert.ToByte(Mid("C00332CD01FE05", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then
                ' The first 16-bit word counts down from 65535, so a word of &HFF9B (65435) gives
                ' 100 PWM steps. A zero count only raises a message, and parsing goes on.
                echokey = 65535 - Convert.ToInt32(Mid(echoback, 1, 4), 16) ' HVM-Range
                If echokey = 0 Then
                    err_msg = "PWM steps"
                    MsgBox("Invalid Hardware Parameter" & vbCrLf & err_msg _
                    & vbCrLf & "Received echo " & echoback, MsgBoxStyle.Exclamation, " Parameter Error")
                End If
                HVM_maxval = Convert.ToByte(Mid(echoback, 5, 2), 16)   ' Maximum value HV
                If HVM_maxval < 10 Or HVM_maxval > 60 Then
                    err_msg = "HV-Module max. value"
                    MsgBox(err_msg, MsgBoxStyle.Exclamation, " HW-Parameter Error")
                Else
                    HSc_HVM_Max.Value = HVM_maxval
                    lbl_hvm_max.Text = Format(HVM_maxval * 100, "#,###") & " V"
                    ' HVM_maxval is in hundreds of volts. With 30 and 100 steps, the label reads
                    ' "3,000 V" and max_pwm becomes 3000 / 100 = 30 volts per step.
                    max_pwm = CDbl(HVM_maxval * 100) / echokey
                End If
                HVM_Range = Convert.ToInt32(Mid(echoback, 1, 4), 16)
                If HVM_Range < 100 Then
                    err_msg = "PWM steps"
                    MsgBox(err_msg, MsgBoxStyle.Exclamation, " HW-Parameter Error")
                Else
                    ' This is the same step size in millivolts: 30 / 100 * 100000 = "30000.0 mV".
                    lbl_hv_step.Text = Format(HVM_maxval / (65535 - HVM_Range) * 100000, "0.0") & " mV"
                End If
                ' dead_time is reused for the mode byte. Bit &H10 picks which HVC group box is
                ' shown, and the low nibble holds the memory size (bits 2-3), the MUX flag (bit 1)
                ' and the HV-module flag (bit 0).
                dead_time = Convert.ToByte(Mid(echoback, 7, 2), 16)   ' PWM Range
                If (dead_time And &H10) = &H10 Then
                    GBox_HVC_Const.Visible = True
                    GBox_HVC_Para.Visible = False
                End If
                If (dead_time And &H10) = &H0 Then
                    GBox_HVC_Para.Visible = True
                    GBox_HVC_Const.Visible = False
                End If

                dead_time = CByte(dead_time And &HF)

                ' Example: &H16 shows GBox_HVC_Const, and its low nibble 6 gives (6 And &HC)/4 =
                ' 1, so Mem2 is checked, MUX is on and the HV module is off. A nibble of &HF is
                ' rejected as invalid, and a memory code of 2 checks neither button.
                If dead_time < &HF Then
                    Select Case (dead_time And &HC) / 4
                        Case 0 : RBut_Mem1.Checked = True
                        Case 1 : RBut_Mem2.Checked = True
                        Case 2

                    End Select
                    MUX_FLG = CBool((dead_time And &H2) / 2)
                    HVM_FLG = CBool((dead_time And &H1))
                    ' This can raise ChkBox_Mux_CheckedChanged, which refreshes the detector
                    ' labels and radio buttons before the discriminator limits below are read.
                    ChkBox_Mux.Checked = MUX_FLG
                    ChkBox_HVM.Checked = HVM_FLG
                Else
                    Para_Error = True
                    err_msg = "RAM-Size|MUX-Flag|HV-Module Flag."
                    MsgBox(err_msg, MsgBoxStyle.Exclamation, " Parameter Error")
                End If

                RateAvg = Convert.ToByte(Mid(echoback, 9, 2), 16)
                ' The rate average is in 10 ms units. Zero leaves the scrollbar as it was but
                ' still rewrites the label.
                If RateAvg > 0 Then
                    HSc_RateAvg.Value = RateAvg
                End If
                lbl_RateAvg.Text = Format(RateAvg * 10, "###") & " msec"
            End If

            echoback = USB_Ctrl_Trans("C00334CB01FE04", Nothing)
            RecLength = CByte(Convert.ToByte(Mid("C00334CB01FE04", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then
                StartCounts = Convert.ToInt32(Mid(echoback, 1, 4), 16)
                Sensitiv = Convert.ToByte(Mid(echoback, 5, 2), 16)
                HVC_Typ = Convert.ToByte(Mid(echoback, 7, 2), 16)

                If StartCounts > 0 Then
                    ' The scrollbar holds hundreds of counts, so 5000 counts sets it to 50.
                    ' Write_Para and Save_Config multiply by 100 again.
                    HSC_StartCounts.Value = CInt(StartCounts / 100)
                    lbl_StartCounts.Text = Format(StartCounts, "#,###") & " cts"
                End If
                ' A sensitivity of 0 means control is off, and the scrollbar then keeps its
                ' previous value.
                If Sensitiv = 0 Then
                    ChkBox_CtrlOff.CheckState = CheckState.Checked
                Else
                    ChkBox_CtrlOff.CheckState = CheckState.Unchecked
                    HSC_Sensitive.Value = Sensitiv
                    lbl_Sensitive.Text = CStr(Sensitiv)
                End If

                ' The device codes are 1 for Max and 2 for COG, and Write_Para sends the same
                ' codes. Save_Config stores them as 0 and 1 instead.
                Select Case HVC_Typ
                    Case 1 : RBut_Max.Checked = True
                    Case 2 : RBut_COG.Checked = True
                End Select
            Else
                Para_Error = True
                err_msg = "Invalid HVC parameter."
                MsgBox(err_msg, MsgBoxStyle.Exclamation, " Parameter Error")
            End If

            echoback = USB_Ctrl_Trans("C00334CB02FD04", Nothing)
            RecLength = CByte(Convert.ToByte(Mid("C00334CB02FD04", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then
                ' The integral factor comes first in the reply, and Write_Para sends both factors
                ' back in this order.
                pwm_ifact = Convert.ToInt32(Mid(echoback, 1, 4), 16)
                pwm_pfact = Convert.ToInt32(Mid(echoback, 5, 4), 16)
                HSclBar_Prop.Value = pwm_pfact
                HSclBar_Int.Value = pwm_ifact
            Else
                Para_Error = True
                err_msg = "Invalid HVC constants."
                MsgBox(err_msg, MsgBoxStyle.Exclamation, " Parameter Error")
            End If

            echoback = USB_Ctrl_Trans("C00342BD01FE01", Nothing)
            RecLength = CByte(Convert.ToByte(Mid("C00342BD01FE01", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then
                ' Only the second hex character is used. Values other than 0 or 1 leave both
                ' rate-meter buttons as they were.
                dead_time = Convert.ToByte(Mid(echoback, 2, 1), 16)
                ext_rm = dead_time
            Else
                Para_Error = True
                ext_rm = 0
                err_msg = "Invalid external Rate-Meter settings."
                MsgBox(err_msg, MsgBoxStyle.Exclamation, " Parameter Error")
            End If
            Select Case ext_rm
                Case 0 : RBut_ExtRM1.Checked = True
                Case 1 : RBut_ExtRM2.Checked = True
            End Select
            ' MUX_FLG was just set from the mode byte above. Without the multiplexer, the defaults
            ' put all switching time, 100, on the first detector.
            If MUX_FLG Then
                echoback = USB_Ctrl_Trans("C00350AF01FE02", Nothing)
                RecLength = CByte(Convert.ToByte(Mid("C00350AF01FE02", 13, 2), 16) * 2)

                If echoback.Length = RecLength Then
                    muxtime(1) = Convert.ToByte(Mid(echoback, 1, 2), 16)
                    muxtime(2) = Convert.ToByte(Mid(echoback, 3, 2), 16)
                End If
            Else
                muxtime(1) = 100
                muxtime(2) = 0
            End If

            echoback = USB_Ctrl_Trans("C003708F01FE01", String.Empty)
            RecLength = CByte(Convert.ToByte(Mid("C003708F01FE01", 13, 2), 16) * 2)
            If echoback.Length = RecLength Then
                ' dead_time is reused here; a reply of the wrong length gives the message below.
                dead_time = Convert.ToByte(echoback, 16)
            End If
            ' The length check is repeated because dead_time still holds an earlier value when the
            ' reply was short. In that case, or for values other than 0 and 1, HVC_FLG keeps its
            ' previous value.
            If echoback.Length = RecLength And dead_time = 0 Then
                HVC_FLG = False
            ElseIf echoback.Length = RecLength And dead_time = 1 Then
                HVC_FLG = True
            Else
                MsgBox("Invalid Hardware Parameter" & vbCrLf _
                        & "High-Voltage-Control Flag." & vbCrLf _
                        & "Received echo " & echoback, MsgBoxStyle.Exclamation, " Parameter Error")
            End If

            echoback = USB_Ctrl_Trans("C00340BF01FE01", Nothing)
            RecLength = CByte(Convert.ToByte(Mid("C00340BF01FE01", 13, 2), 16) * 2)
            If echoback <> USBMsg_NoHW And echoback.Length = RecLength Then
                dead_time = Convert.ToByte(Mid(echoback, 1, 2), 16)
                ' The byte packs two exponents, with the high nibble for position and the low
                ' nibble for energy. &H42 gives pwr_pos_bins 4 and pwr_egy_bins 2, so the labels
                ' show 2^12 = 4096 bins each, and those are also the fallback values.
                If dead_time < &H42 Or dead_time > &H75 Then
                    pwr_egy_bins = 2
                    pwr_pos_bins = 4
                Else
                    pwr_egy_bins = Convert.ToByte(Mid(echoback, 2, 1), 16)
                    pwr_pos_bins = Convert.ToByte(Mid(echoback, 1, 1), 16)
                End If
                lbl_Pos_Bins.Text = "Position-Bins: " & 2 ^ (16 - pwr_pos_bins)
                lbl_Egy_Bins.Text = "Energy-Bins: " & 2 ^ (14 - pwr_egy_bins)

            Else
                Para_Error = True
                pwr_egy_bins = 2
                pwr_pos_bins = 4
                err_msg = "Invalid number of Channels (POS/EGY)."
                MsgBox(err_msg, MsgBoxStyle.Exclamation, " Parameter Error")
            End If

            echoback = USB_Ctrl_Trans("C00341BE03FC02", String.Empty)
            RecLength = CByte(Convert.ToByte(Mid("C00341BE03FC02", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then
                ' Detector 2 limits are read and shown first. The detector 1 labels written later
                ' replace them, matching the scroll bar's default position 0.
                discr_lims(2) = Convert.ToInt32(Mid(echoback, 1, 4), 16)
            Else
                Para_Error = True
            End If
            echoback = USB_Ctrl_Trans("C00341BE04FB02", String.Empty)
            RecLength = CByte(Convert.ToByte(Mid("C00341BE04FB02", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then
                discr_lims(3) = Convert.ToInt32(Mid(echoback, 1, 4), 16)
            Else
                Para_Error = True
            End If

            lbl_lo.Text = "Lo-Level: 0x" & Hex(discr_lims(2))
            lbl_hi.Text = "Hi-Level: 0x" & Hex(discr_lims(3))

            echoback = USB_Ctrl_Trans("C00341BE01FE02", String.Empty)
            RecLength = CByte(Convert.ToByte(Mid("C00341BE01FE02", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then
                discr_lims(0) = Convert.ToInt32(Mid(echoback, 1, 4), 16)
            Else
                Para_Error = True
            End If
            echoback = USB_Ctrl_Trans("C00341BE02FD02", String.Empty)
            RecLength = CByte(Convert.ToByte(Mid("C00341BE02FD02", 13, 2), 16) * 2)

            If echoback.Length = RecLength Then
                discr_lims(1) = Convert.ToInt32(Mid(echoback, 1, 4), 16)
            Else
                Para_Error = True
            End If
            lbl_lo.Text = "Lo-Level: 0x" & Hex(discr_lims(0))
            lbl_hi.Text = "Hi-Level: 0x" & Hex(discr_lims(1))

            If MUX_FLG Then
                echoback = USB_Ctrl_Trans("C00350AF01FE02", String.Empty)
                RecLength = CByte(Convert.ToByte(Mid("C00350AF01FE02", 13, 2), 16) * 2)
                If echoback.Length = RecLength Then

                    ' The 16-bit reply holds detector 1's active value in the high byte and
                    ' detector 2's in the low byte. "0100" gives 1 and 0, the same as the non-MUX
                    ' defaults.
                    mux_tmp = Convert.ToInt16(echoback, 16)
                    mux_psd1_active = CInt((mux_tmp And &HFF00) / 256)
                    mux_psd2_active = CInt(mux_tmp And CShort(&HFF))
                End If
            Else
                mux_psd1_active = 1
                mux_psd2_active = 0
            End If

            echoback = USB_Ctrl_Trans(GET_DAQ_STAT, Nothing)
            RecLength = CByte(Convert.ToByte(Mid(GET_DAQ_STAT, 13, 2), 16) * 2)

            If echoback.Length = RecLength Then
                ' DAQ_Status is read last, so Show_Status reflects the state after all parameters
                ' were fetched.
                DAQ_Status = Convert.ToByte(Mid(echoback, 1, 2), 16)
            Else
                Para_Error = True
            End If

            ' Save is only enabled when every length check passed and is never disabled here. A
            ' later Set_Form_Items call resets it from SMEM_OK.
            If Para_Error = False Then TSM_File_SaveConfig.Enabled = True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, " Parameter Error")
        End Try

    End Sub
    Private Sub Write_Para()

        Dim echoback As String
        Dim dead_time As Byte
        Dim HVM_maxval As Byte
        Dim StartCounts As Integer
        Dim HVC_Typ As Byte
        Dim Sensitiv As Byte

        Dim RBuf As Byte

        HVM_maxval = CByte(HSc_HVM_Max.Value)
        ' The scrollbar is in hundreds of counts, so 50 is sent as 5000 (&H1388).
        StartCounts = HSC_StartCounts.Value * 100

        Sensitiv = CByte(HSC_Sensitive.Value)

        Try

            USB_Ctrl_Trans(SEL_DET1, Nothing)    ' Stop Data Acquisition
            ' The same command strings follow each detector-select call, so which detector they
            ' reach depends on the select sent just before them. Bin exponents go as a single
            ' decimal digit, and limits go as four hex digits, so &H3A is sent as "003A".
            USB_Ctrl_Trans("400430CF01FE01", CStr(pwr_egy_bins)) ' Number of Energy-Channels PSD1
            USB_Ctrl_Trans("400430CF02FD01", CStr(pwr_pos_bins)) ' Number of Position-Channels PSD1
            USB_Ctrl_Trans("400440BF02FD02", Hex(discr_lims(0)).PadLeft(4, "0"c))  ' PSD1-A, Low-Limit
            USB_Ctrl_Trans("400440BF01FE02", Hex(discr_lims(1)).PadLeft(4, "0"c))  ' PSD1-A, Hi-Limit
            If MUX_FLG = True Then
                USB_Ctrl_Trans(SEL_DET2, Nothing)    ' Stop Data Acquisition
                USB_Ctrl_Trans("400430CF01FE01", CStr(pwr_egy_bins)) ' Number of Energy-Channels PSD2
                USB_Ctrl_Trans("400430CF02FD01", CStr(pwr_pos_bins)) ' Number of Position-Channels PSD2
                USB_Ctrl_Trans("400440BF02FD02", Hex(discr_lims(2)).PadLeft(4, "0"c))   ' PSD1-B, Low-Limit
                USB_Ctrl_Trans("400440BF01FE02", Hex(discr_lims(3)).PadLeft(4, "0"c))   ' PSD1-B, Hi-Limit
            End If

            dead_time = CByte(HSC_deadtime.Value)
            ' save deadtime
            echoback = Hex(dead_time).PadLeft(2, "0"c)
            USB_Ctrl_Trans("4004936C01FE01", echoback)   'dead time

            ' The clock bit and the divider bit form two characters. A checked clock with the RTC
            ' divider gives "11". If neither divider button is checked, only one character is
            ' sent.
            If ChkBox_Clock.Checked = True Then
                echoback = "1"
            Else
                echoback = "0"
            End If

            If RB_GPT2_10ms.Checked = True Then
                echoback = echoback & "0"
            End If
            If RB_RTC_1s.Checked = True Then
                echoback = echoback & "1"
            End If
            USB_Ctrl_Trans("4004926D02FD01", echoback)   'clock and divider

            If RBut_Mem1.Checked Then RBuf = 0
            If RBut_Mem2.Checked Then RBuf = 4
            Dim help_val As Byte
            ' CInt(True) is -1 in Visual Basic, so the subtractions add the flags: Mem2 with MUX
            ' on and HVM off gives 4 + 2 + 0 = 6. This matches the bit layout Read_Para decodes,
            ' though bit &H10 is not set here.
            help_val = CByte(RBuf - CInt(MUX_FLG) * 2 - CInt(HVM_FLG))

            ' Three bytes are sent, matching the trailing "03" of the command: HV maximum, mode
            ' flags and rate average, each as two hex digits.
            echoback = Hex(HVM_maxval).PadLeft(2, "0"c) _
                     & Hex(help_val).PadLeft(2, "0"c) _
                     & Hex(HSc_RateAvg.Value).PadLeft(2, "0"c)
            USB_Ctrl_Trans("4004926D01FE03", echoback)   ' Special Parameters

            ' HVC_Typ stays 0 when neither type button is checked.
            If RBut_Max.Checked = True Then
                HVC_Typ = 1
            End If
            If RBut_COG.Checked = True Then
                HVC_Typ = 2
            End If

            echoback = Hex(StartCounts).PadLeft(4, "0"c) _
                     & Hex(Sensitiv).PadLeft(2, "0"c) _
                     & Hex(HVC_Typ).PadLeft(2, "0"c)
            USB_Ctrl_Trans("4004946B01FE04", echoback) ' write HVC parameter

            pwm_pfact = HSclBar_Prop.Value
            pwm_ifact = HSclBar_Int.Value
            echoback = Hex(pwm_ifact).PadLeft(4, "0"c) & Hex(pwm_pfact).PadLeft(4, "0"c)
            USB_Ctrl_Trans("4004946B02FD04", echoback) 'write HVC_Constants

            ' Each rate-meter choice is its own command carrying no data bytes. With neither
            ' button checked, nothing is sent.
            If RBut_ExtRM1.Checked = True Then
                USB_Ctrl_Trans("4002708F01FE00", Nothing)
            Else
                If RBut_ExtRM2.Checked = True Then
                    USB_Ctrl_Trans("4002708F02FD00", Nothing)
                End If
            End If

            TSM_Tools_ReadConfig.Enabled = True
            cmd_recv_par.Enabled = True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, " Set Parameter Error")
        End Try

    End Sub
    Private Sub Set_Form_Items()

        ' Device commands need a found device without an error. Tools that change hardware
        ' settings also need the password flag PWD_FLG.
        cmd_recv_par.Enabled = DEV_FLG And Not DEV_ERR
        cmd_xfer_par.Enabled = DEV_FLG And Not DEV_ERR
        TSM_Tools_ReadConfig.Enabled = DEV_FLG And Not DEV_ERR
        TSM_Tools_WriteConfig.Enabled = DEV_FLG And Not DEV_ERR
        TSM_Tools_HWReset.Enabled = DEV_FLG And Not DEV_ERR
        TSM_Tools_ResetMem.Enabled = DEV_FLG And Not DEV_ERR
        TestsToolStripMenuItem.Enabled = DEV_FLG And Not DEV_ERR
        TSM_Tools_SerNo.Enabled = DEV_FLG And Not DEV_ERR
        TSM_Show_Para.Enabled = DEV_FLG And Not DEV_ERR

        TSM_Tools_ChgPWD.Enabled = PWD_FLG
        ' Memory reset also needs the password.
        TSM_Tools_ResetMem.Enabled = (DEV_FLG And Not DEV_ERR) And PWD_FLG
        TSM_Test_ADC.Enabled = PWD_FLG
        TSM_Test_MEM.Enabled = PWD_FLG
        TSM_Test_PWM.Enabled = PWD_FLG

        GBox_Clock.Enabled = PWD_FLG
        GBox_DeadTime.Enabled = PWD_FLG
        GBox_ExtRM.Enabled = PWD_FLG
        GBox_HVC_Para.Enabled = PWD_FLG
        GBox_HVC_Const.Enabled = PWD_FLG
        GBox_HVC_Typ.Enabled = PWD_FLG
        ' The HV-module group also depends on the module checkbox, which Read_Para sets from the
        ' mode byte.
        GBox_HVM.Enabled = PWD_FLG And ChkBox_HVM.Checked
        GBox_HW.Enabled = PWD_FLG
        GBox_Memory.Enabled = PWD_FLG
        GBox_Settings.Enabled = PWD_FLG
        GBox_GPT2.Enabled = PWD_FLG

        ' SMEM_OK alone decides save and print here, and this overrides the enabling done at the
        ' end of Read_Para.
        TSM_File_SaveConfig.Enabled = SMEM_OK
        TSM_FilePrint.Enabled = SMEM_OK

    End Sub
    Friend Sub Save_Config(ByVal cfg_file As String)

        Dim ext_rm As Integer
        Dim ram As Integer
        Dim rtc As Integer

        Dim HVM_maxval As Byte
        Dim tmp_a, tmp_a1 As Integer
        Dim tmp_s As String

        Dim HVC_Typ As Integer
        Dim strBuf As String = Nothing
        Dim echoback As String


        ' WritePrivateProfileString creates the file, section or key when missing and overwrites
        ' existing values. The date uses the current culture's format.
        WritePrivateProfileString("GENERAL", "Date", CStr(Now), cfg_file)
        ' Serial number and firmware revision are queried from the device on every save rather
        ' than taken from the form.
        echoback = USB_Ctrl_Trans("C00343BC02FD10", Nothing)
        WritePrivateProfileString("GENERAL", "SER_NO", echoback, cfg_file)
        echoback = USB_Ctrl_Trans(GET_FW_VERS, Nothing)
        WritePrivateProfileString("GENERAL", "FW_REV", echoback, cfg_file)

        If MUX_FLG Then strBuf = "1"
        If Not MUX_FLG Then strBuf = "0"
        WritePrivateProfileString("HW_MODES", "MUX_FLG", strBuf, cfg_file)

        If HVM_FLG Then strBuf = "1"
        If Not HVM_FLG Then strBuf = "0"
        WritePrivateProfileString("HW_MODES", "HVM_FLG", strBuf, cfg_file)

        WritePrivateProfileString("DEADTIME", "LIFE_CORRECTION", CStr(HSC_deadtime.Value), cfg_file)
        WritePrivateProfileString("DEADTIME", "Live-Time Calculation", CStr(HSc_RateAvg.Value), cfg_file)

        ' The rate-meter and RAM values default to 0 when neither button is checked.
        If RBut_ExtRM1.Checked Then ext_rm = 0
        If RBut_ExtRM2.Checked Then ext_rm = 1
        WritePrivateProfileString("EXT_RM", "EXT_RM_SET", CStr(ext_rm), cfg_file)

        If RBut_Mem1.Checked Then ram = 0
        If RBut_Mem2.Checked Then ram = 1
        WritePrivateProfileString("RAM_SIZE", "RAM_SIZE", CStr(ram), cfg_file)

        If ChkBox_Clock.Checked = True Then
            rtc = 1
        Else
            rtc = 0
        End If
        WritePrivateProfileString("RTC_INP", "RTC_CLOCK", CStr(rtc), cfg_file)

        HVM_maxval = CByte(HSc_HVM_Max.Value)
        WritePrivateProfileString("HVM_MAX", "HVM_MAXVAL", CStr(HVM_maxval), cfg_file)

        ' Counts are stored in full, not in the scrollbar's hundreds. The type is stored as 0 for
        ' Max and 1 for COG, unlike the device's 1 and 2.
        tmp_a = HSC_StartCounts.Value * 100
        tmp_a1 = HSC_Sensitive.Value
        If RBut_Max.Checked = True Then HVC_Typ = 0
        If RBut_COG.Checked = True Then HVC_Typ = 1
        tmp_s = CStr(tmp_a) & "," & CStr(tmp_a1) & "," & CStr(HVC_Typ)
        WritePrivateProfileString("HVC_PAR", "HVC_PARA", tmp_s, cfg_file)
        ' Proportional comes before integral here, with a comma and space between them, which is
        ' the reverse of the order Write_Para sends to the device.
        tmp_s = CStr(pwm_pfact) & ", " & CStr(pwm_ifact)
        WritePrivateProfileString("HVC_PAR", "HVC_CONST (Kp|Ki)", tmp_s, cfg_file)


    End Sub

#End Region
End Class
