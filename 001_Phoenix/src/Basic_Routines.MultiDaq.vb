' Sets up and controls a multi-frame acquisition on a USB-attached detector system, and builds the
' text that describes measurements and saved files. Init_Multi_DAQ packs the frame table in
' multi_par into a hex string and sends it through USB_Ctrl_Trans in 64-byte pieces. Multi_Info,
' MyFile_Info and Myfile_comment combine device readings with shared globals such as StopMode,
' TrigMode, mux_psd1_active, mux_psd2_active and child_property into report text. The DAQ routines
' take one of two paths: when DEV_FLG is set they send USB commands, otherwise they simulate
' through daq_status and DAQ_FLG. Each DAQ routine turns Timer_Refresh off while it changes state
' and turns it back on afterwards.
Imports System.IO

Partial Module Basic_Routines

    'globale Variable:
    ' Multiplexer-Utility
    ' Acquisition Mode:

#Region "Multi-DAQ"
    ''' <summary>
    ''' Builds the frame protocol as one hex string and sends it with USB_Ctrl_Trans. The string is
    ''' an 8-digit header followed by one record per frame from first_frame to last_frame. The
    ''' record layout depends on the low two bits of TrigMode, and length counts the bytes of header
    ''' plus records, so comment_str always holds 2 × length hex digits.
    ''' </summary>
    Sub Init_Multi_DAQ()
        Dim i, j, length, fsecs As Integer
        Dim comment_str As String = Nothing
        Dim part_str As String
        Dim cmd_str As String
        ' Scale factor for each frame's stop value. Stop modes 1 and 2 multiply column 1 of
        ' multi_par by 100, and modes 3 and 4 send it unscaled. Any other StopMode leaves fsecs at
        ' 0, so every stop value is sent as zero.
        Select Case StopMode
            Case 1, 2
                fsecs = 100
            Case 3, 4
                fsecs = 1
        End Select
        ' Setzt Length
        Select Case (TrigMode And &H3)
            ' Trigger mode 1 sends only the stop value of each frame, as 8 hex digits or 4 bytes.
            ' Length is therefore 4 header bytes plus 4 per frame; frames 1 to 3 give 16.
            Case 1
                'length = Info_header, 4 byte for each PSD_MultiMask and 4 byte for each distributed start time
                length = 4 + (last_frame - first_frame + 1) * 4
                'Info_header
                For i = first_frame To last_frame
                    ' Frame numbers start at 1 while multi_par rows start at 0, hence the i - 1.
                    comment_str = comment_str & Hex(multi_par(i - 1, 1) * fsecs).PadLeft(8, "0"c)
                Next
            ' Trigger mode 3 sends the 4-byte header alone with no frame records, so comment_str
            ' stays Nothing until the header is put in front of it.
            Case 3
                length = 4
            ' Trigger modes 0 and 2 write, for each frame, the scaled stop value as 8 hex digits
            ' followed by column 0 as 4 hex digits, which is 6 bytes per frame.
            Case Else
                'length = Info_header, 4 byte for each PSD_MultiMask and 2 Byte for each OffsetTime and 2 byte for each duration
                length = 4 + (last_frame - first_frame + 1) * 6
                'Info_header
                For i = 0 To (last_frame - first_frame)
                    comment_str = comment_str & Hex(multi_par(first_frame - 1 + i, 1) * fsecs).PadLeft(8, "0"c) & Hex(multi_par(first_frame - 1 + i, 0)).PadLeft(4, "0"c)
                Next
        End Select
        ' Number of transfers is the whole multiples of 64 in length plus one; 16 bytes give 1
        ' transfer and 100 bytes give 2.
        i = Int(length / 64) + 1
        'If more than one Frame is needed, first_frame ist placed in the first one.
        comment_str = Hex((i * 256 ^ 3 + first_frame * 256 ^ 2 + last_frame * 256 + (StopMode - 1) * 16 + save_typ).ToString).PadLeft(8, "0"c) & comment_str
        ' From here on fsecs is reused as the 1-based character position where the next 128-digit
        ' slice starts.
        fsecs = 1
        If i > 1 Then
            For j = 1 To i
                ' Each slice holds up to 128 hex digits, that is 64 bytes. The final slice may be
                ' shorter, so the byte count put in the request is taken from the slice actually
                ' sent.
                part_str = Mid(comment_str, fsecs, 128)
                length = Len(part_str) / 2
                fsecs = fsecs + 128
                ' The byte count of the data that follows is appended to the request as two hex
                ' digits.
                cmd_str = "4004609F01FE" & Hex(length).PadLeft(2, "0"c)
                USB_Ctrl_Trans(cmd_str, part_str)
            Next
        Else
            cmd_str = "4004609F01FE" & Hex(length).PadLeft(2, "0"c)
            USB_Ctrl_Trans(cmd_str, comment_str)
        End If
    End Sub
#End Region
#Region "display- and file-information"
    ''' <summary>
    ''' Shows or enables the rate bars, rate labels and HV labels for each detector. With the
    ''' multiplexer, a channel is enabled only when its mux_psd active value is above zero, and a
    ''' disabled channel gets its bar set to 0 and its rate text cleared. If neither value is
    ''' positive, nothing is changed. Without the multiplexer only the first channel is shown.
    ''' </summary>
    Public Sub Init_RateHVDisp()
        'called from MdiChild_Terminals_load
        If MUX_FLG Then
            ' Only the branch where both channels are active sets Visible. The single-channel
            ' branches change Enabled only, so visibility stays as it was set before.
            If (mux_psd1_active > 0 And mux_psd2_active > 0) Then
                MdiMain.ProgressBar_RM1.Visible = True
                MdiMain.ProgressBar_RM2.Visible = True
                MdiMain.lbl_RM_Int1.Visible = True
                MdiMain.lbl_RM_Int2.Visible = True
                MdiMain.lbl_HVC_Det1.Enabled = True
                MdiMain.lbl_HVC_Det2.Visible = True
                MdiMain.lbl_RateVal1.Visible = True
                MdiMain.lbl_RateVal2.Visible = True
                MdiMain.ProgressBar_RM1.Enabled = True
                MdiMain.ProgressBar_RM2.Enabled = True
                MdiMain.lbl_RM_Int1.Enabled = True
                MdiMain.lbl_RM_Int2.Enabled = True
                MdiMain.lbl_RateVal1.Enabled = True
                MdiMain.lbl_RateVal2.Enabled = True
                MdiMain.lbl_HVC_Det1.Enabled = True
                MdiMain.lbl_HVC_Det2.Enabled = True
            ElseIf (mux_psd1_active > 0 And mux_psd2_active = 0) Then
                MdiMain.ProgressBar_RM2.Value = 0
                MdiMain.lbl_RateVal2.Text = ""
                MdiMain.ProgressBar_RM2.Enabled = False
                MdiMain.lbl_RM_Int2.Enabled = False
                MdiMain.lbl_RateVal2.Enabled = False
                MdiMain.lbl_HVC_Det2.Enabled = False
                MdiMain.ProgressBar_RM1.Enabled = True
                MdiMain.lbl_RateVal1.Enabled = True
                MdiMain.lbl_RM_Int1.Enabled = True
                MdiMain.lbl_HVC_Det1.Enabled = True
            ElseIf (mux_psd2_active > 0 And mux_psd1_active = 0) Then
                MdiMain.ProgressBar_RM1.Enabled = False
                MdiMain.ProgressBar_RM1.Value = 0
                MdiMain.lbl_RateVal1.Text = ""
                MdiMain.ProgressBar_RM2.Enabled = True
                MdiMain.lbl_RM_Int1.Enabled = False
                MdiMain.lbl_RM_Int2.Enabled = True
                MdiMain.lbl_RateVal1.Enabled = False
                MdiMain.lbl_RateVal2.Enabled = True
                MdiMain.lbl_HVC_Det1.Enabled = False
                MdiMain.lbl_HVC_Det2.Enabled = True
            End If
        Else
            MdiMain.ProgressBar_RM1.Visible = True
            MdiMain.ProgressBar_RM2.Visible = False
            MdiMain.lbl_RM_Int1.Visible = True
            MdiMain.lbl_RM_Int2.Visible = False
            MdiMain.lbl_RateVal1.Visible = True
            MdiMain.lbl_RateVal2.Visible = False
            MdiMain.lbl_HVC_Det1.Enabled = True
            MdiMain.lbl_HVC_Det2.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the multi-DAQ report text. It covers the bin counts, the high voltage, HV-control
    ''' mode and protocol file name read from the device, the discriminator limits, the multiplexer
    ''' dwell times, the stop condition and one line per frame from multi_par. A device reading
    ''' whose reply is USBMsg_NoHW or has an unexpected length falls back to a default value.
    ''' </summary>
    Function Multi_Info() As String
        Dim i, low As Byte
        Dim hvstr As String
        Dim hwstr As String
        Dim fstr As String
        ' Names looked up by StopMode values 1 to 4; element 0 is never filled.
        Static multi_count(4) As String
        Dim hv1, hv_op As String
        Dim tr_fac As Long
        multi_count(1) = "Real Time"
        multi_count(2) = "Live Time"
        multi_count(3) = "Energy Counts"
        multi_count(4) = "Position Counts"

        hv1 = "0"
        hwstr = "C003807F01FE40"
        hv_op = USB_Ctrl_Trans(hwstr, String.Empty)
        ' The expected reply length in hex digits is twice the byte count held in the last two hex
        ' digits of the request. Only a reply of exactly that length is turned into text as the
        ' protocol file name; otherwise the name stays empty.
        low = Convert.ToByte(Mid("C003807F01FE40", 13, 2), 16) * 2
        If hv_op.Length = low Then
            fstr = Conv_hex2char(Mid(hv_op, 1, 128))
        Else
            fstr = String.Empty
        End If

        Multi_Info = "Creation Date: " & Now & ControlChars.NewLine
        Multi_Info = Multi_Info & ControlChars.NewLine
        Multi_Info = Multi_Info & "Number of Bins [channels]:" & ControlChars.NewLine
        Multi_Info = Multi_Info & Space(5) & "Energy:" & Str(EgyBins) & ControlChars.NewLine
        Multi_Info = Multi_Info & Space(5) & "Position:" & Str(PosBins) & ControlChars.NewLine
        Multi_Info = Multi_Info & ControlChars.NewLine

        'hvm
        If HVM_FLG Then
            hwstr = "C003728D01FE02"
            hvstr = USB_Ctrl_Trans(hwstr, String.Empty)
            If hvstr <> USBMsg_NoHW And hvstr.Length = 4 Then
                ' The voltage is max_pwm times the distance of the 16-bit reading from 65535, so a
                ' reading of FF00 gives 255 × max_pwm. hv1 is replaced only when the reply has
                ' four digits; otherwise it keeps its earlier value.
                hv1 = Format(max_pwm * (65535 - CLng("&H" & hvstr)), "0")
            End If
            Multi_Info = Multi_Info & "High-VoltagePSD1: " & hv1 & "V" & ControlChars.NewLine
            If MUX_FLG Then
                hwstr = "C003728D02FD02"
                hvstr = USB_Ctrl_Trans(hwstr, String.Empty)
                If hvstr <> USBMsg_NoHW And hvstr.Length = 4 Then
                    hv1 = Format(max_pwm * (65535 - CLng("&H" & hvstr)), "0")
                End If
                Multi_Info = Multi_Info & "High-VoltagePSD2: " & hv1 & "V" & ControlChars.NewLine
            End If
            Multi_Info = Multi_Info & ControlChars.NewLine
        End If

        'hvc
        hvstr = String.Empty
        hwstr = "C00334CB01FE04"
        hvstr = USB_Ctrl_Trans(hwstr, String.Empty)
        If hvstr <> USBMsg_NoHW And hvstr.Length = 8 Then
            ' Only the last four hex digits of the 8-digit reply are kept. If the read fails,
            ' tr_fac stays 0.
            tr_fac = CLng("&H" & Right(hvstr, 4))
        End If

        ' The low byte selects the prefix: 0 gives CG and 1 gives MAX, so a failed read is printed
        ' as CG.
        Select Case (tr_fac And &HFF)
            Case 0
                hv1 = "CG "
            Case 1
                hv1 = "MAX "
            Case Else
                hv1 = "unknown "
        End Select

        If HVC_FLG Then
            Multi_Info = Multi_Info & hv1 & "HV-Ctrl: ON" & ControlChars.NewLine
        Else
            Multi_Info = Multi_Info & hv1 & "HV-Ctrl: OFF" & ControlChars.NewLine
        End If

        Multi_Info = Multi_Info & ControlChars.NewLine
        Multi_Info = Multi_Info & "Energy-Discriminator Limits" & ControlChars.NewLine

        If mux_psd1_active > 0 Then
            ' The limits come from child_property 1 for PSD1 and from child_property 3 for PSD2.
            Multi_Info += String.Format("{0,5}PSD1 Lower Limit: {1}" + ControlChars.NewLine, " ", child_property(1).lo_limit.ToString)
            Multi_Info += String.Format("{0,5}PSD1 Upper Limit: {1}" + ControlChars.NewLine, " ", child_property(1).up_limit.ToString)
        End If
        If mux_psd2_active > 0 Then
            Multi_Info += String.Format("{0,5}PSD2 Lower Limit: {1}" + ControlChars.NewLine, " ", child_property(3).lo_limit.ToString)
            Multi_Info += String.Format("{0,5}PSD2 Upper Limit: {1}" + ControlChars.NewLine, " ", child_property(3).up_limit.ToString)
        End If
        Multi_Info = Multi_Info & ControlChars.NewLine

        If MUX_FLG Then
            Multi_Info = Multi_Info & "Multiplexer" & ControlChars.NewLine
            ' Dwell time is mux value × 10 × rate_intgr and is always printed in milliseconds
            ' here. Example: a value of 50 with rate_intgr 2 prints 1000msec.
            Multi_Info += String.Format("{0,5}PSD1: {1}msec." + ControlChars.NewLine, " ", (mux_psd1_active * 10 * rate_intgr).ToString)
            Multi_Info += String.Format("{0,5}PSD2: {1}msec." + ControlChars.NewLine, " ", (mux_psd2_active * 10 * rate_intgr).ToString)
            Multi_Info = Multi_Info & ControlChars.NewLine
        End If

        ' The stop condition is listed only when bit 0 of TrigMode is set, which is the case for
        ' trigger modes 1 and 3.
        If ((TrigMode And &H1) = 1) Then
            Multi_Info += String.Format("Stop Condition: {0}" + ControlChars.NewLine, multi_count(StopMode))
            Multi_Info = Multi_Info & ControlChars.NewLine
        End If

        ' Trigger mode 3 gets a fixed notice and a table header without a protocol file line. The
        ' other modes print the protocol file name and use the StopMode name as the last column
        ' header.
        If (TrigMode And &H3) = 3 Then
            Multi_Info = Multi_Info & "Fully under input-trigger control" & ControlChars.NewLine
            Multi_Info = Multi_Info & "No         Idle-Time[s]         Active[s]"
        Else
            Multi_Info = Multi_Info & "Protocol File: " & fstr & ControlChars.NewLine
            Multi_Info = Multi_Info & ControlChars.NewLine
            Multi_Info = Multi_Info & "No         Idle-Time[s]          " & multi_count(StopMode)
        End If

        Multi_Info = Multi_Info & ControlChars.NewLine
        low = 1
        tr_fac = 1
        ' Divisors for the frame table. Column 0 is divided by 100 whenever any trigger mode bit
        ' is set. Column 1 is divided by 100 for stop modes 1 and 2, and by 1 otherwise. Example:
        ' row (250, 6000) with TrigMode 1 and StopMode 1 prints 2.50 and 60.00.
        If (TrigMode And &H3) > 0 Then
            low = 100 : tr_fac = 100
        End If
        If StopMode < 3 Then
            tr_fac = 100
        Else
            tr_fac = 1
        End If
        ' Each table row shows the frame number padded to three digits, then both columns with
        ' group separators and two decimals.
        For i = first_frame To last_frame
            Multi_Info = Multi_Info & Format(i, "000") & Space(8)
            Multi_Info = Multi_Info & Format(multi_par(i - 1, 0) / low, "0,000,000.00") & Space(8)
            Multi_Info = Multi_Info & Format(multi_par(i - 1, 1) / tr_fac, "00,000,000.00") & ControlChars.NewLine
        Next
    End Function

    ''' <summary>
    ''' Returns a description of the active child window's calculated data when fsel_mode equals
    ''' SAVE_CLC; in every other case it returns an empty string. The active child's Tag is used as
    ''' the index into child_property.
    ''' </summary>
    Function Myfile_comment() As String
        'the function creates the file-comment if data-storage is committed
        Dim lb__str As String = ""
        Dim er_str As String = "0"
        Dim vp As Byte
        Dim i, sub_num, data_index As Byte
        Dim hist_tab(32) As String
        ' Einlesen der ID des angew. Spektrums
        data_index = Phoenix.MdiMain.ActiveMdiChild.Tag
        ' data_typ sets the detector and the kind of data. Values 1 and 2 mean detector 1, and 3
        ' and 4 mean detector 2. Odd values are energy and even values are position. Any other
        ' value leaves the type text as "0".
        vp = child_property(data_index).data_typ
        If fsel_mode = SAVE_CLC Then
            ' Names of calculation steps, looked up by the codes in Math_Defs.Calc_Table and in
            ' calc_mode. Slots 0 and 22 to 32 stay Nothing, so those codes add an empty name.
            hist_tab(1) = "Savitzky-Golay Smoothing"
            hist_tab(2) = "Derivated Savitzky-Golay Smoothing"
            hist_tab(3) = "Binominal Smoothing"
            hist_tab(4) = "Adjacent Averaging"
            hist_tab(5) = "FFT-Filter"
            hist_tab(6) = "Convolution"
            hist_tab(7) = "Differentiation"
            hist_tab(8) = "Integration"
            hist_tab(9) = "Basic Calculation"
            hist_tab(10) = "FFT/IFFT"
            hist_tab(11) = "File Compare"
            hist_tab(12) = "Background Rejection"
            hist_tab(13) = "Desmear"
            hist_tab(14) = "Polarization"
            hist_tab(15) = "Gunier Approximation"
            hist_tab(16) = "Porod Constant"
            hist_tab(17) = "Invariant"
            hist_tab(18) = "Exponential Decay"
            hist_tab(19) = "ITP-Output"
            hist_tab(20) = "Interpolation"
            hist_tab(21) = "Linear Fit"
            'Bestimmung des Detektor-Typs
            If vp < 3 Then
                sub_num = 1
            End If
            If vp > 2 Then
                sub_num = 2
            End If
            If vp = 1 Or vp = 3 Then
                er_str = "Energy"
            End If
            If vp = 2 Or vp = 4 Then
                er_str = "Position"
            End If
            lb__str = "Information on Calculated Data:" & ControlChars.NewLine
            lb__str = lb__str & "Data are from Detector-No.: " & Str(sub_num) & ControlChars.NewLine
            lb__str = lb__str & "Data are of Type: " & er_str & ControlChars.NewLine
            lb__str = lb__str & "Window Title = " & child_property(data_index).title & ControlChars.NewLine
            lb__str = lb__str & ControlChars.NewLine
            'Bestimmung der Datenpunkte
            lb__str = lb__str & "Minimum of Data: " & Str(child_property(data_index).min_y) & ControlChars.NewLine
            lb__str = lb__str & "Maximum of Data: " & Str(child_property(data_index).max_y + child_property(data_index).min_y) & ControlChars.NewLine
            lb__str = lb__str & "Sum over all Data: " & Format(child_property(data_index).sum_cts, "###,###,###,##0 ") & ControlChars.NewLine
            lb__str = lb__str & ControlChars.NewLine
            'Berechnungshistorie
            lb__str = lb__str & "Calculation History: " & ControlChars.NewLine
            sub_num = child_property(data_index).calc_mode
            ' Every nonzero entry of Math_Defs.Calc_Table, slots 1 to 32, adds one history line in
            ' table order. Zero entries are skipped.
            For i = 1 To 32
                If Math_Defs.Calc_Table(i) > 0 Then
                    lb__str = lb__str & hist_tab(Math_Defs.Calc_Table(i)) & ControlChars.NewLine
                End If
            Next
            ' At this point sub_num holds calc_mode; it was reused after serving as the detector
            ' number.
            lb__str = lb__str & "Last Calculation: " & hist_tab(sub_num) & ControlChars.NewLine
            lb__str = lb__str & ControlChars.NewLine
        End If
        Myfile_comment = lb__str
    End Function

    ''' <summary>
    ''' Returns the file comment for the active measurement. It covers the bin counts, the HV and
    ''' HV-control readings from the device, the discriminator limits, the multiplexer times, the
    ''' stop condition, the pause and repeat state, the two time labels of the main window and the
    ''' integral counts of each active detector.
    ''' </summary>
    Function MyFile_Info() As String
        'content of file-comment when the file is imported 
        Dim tr_fac As Long
        Dim i As Integer
        Dim hw_info As String
        Dim er_str As String = "0"
        Dim hv_op As String
        Dim data_index As Byte
        ' Einlesen der ID des akt. Spektrums
        data_index = Phoenix.MdiMain.ActiveMdiChild.Tag
        MyFile_Info = "Creation Date: " & Now & ControlChars.NewLine
        Static stcdn(4) As String
        stcdn(1) = "Real-Time"
        stcdn(2) = "Live-Time"
        stcdn(3) = "Energy Pulses"
        stcdn(4) = "Position Pulses"

        MyFile_Info += ControlChars.NewLine
        MyFile_Info += "Number of Bins [channels]" + ControlChars.NewLine
        MyFile_Info += Space(6) & "Energy: " & EgyBins.ToString & ControlChars.NewLine
        MyFile_Info += Space(6) & "Position: " & PosBins.ToString & ControlChars.NewLine
        MyFile_Info += ControlChars.NewLine
        'HVM Information
        If HVM_FLG Then
            hw_info = "C003728D01FE02"
            hv_op = USB_Ctrl_Trans(hw_info, String.Empty)
            If hv_op <> USBMsg_NoHW And hv_op.Length = 4 Then
                ' Uses the same HV formula as Multi_Info. er_str starts as "0", so a failed first
                ' reading prints 0V for PSD1.
                er_str = Format(max_pwm * (65535 - Convert.ToUInt32(hv_op, 16)), "0")
            End If
            MyFile_Info += "High-VoltagePSD1: " & er_str & "V" & ControlChars.NewLine
            If MUX_FLG Then
                hw_info = "C003728D02FD02"
                hv_op = USB_Ctrl_Trans(hw_info, String.Empty)
                If hv_op <> USBMsg_NoHW And hv_op.Length = 4 Then
                    er_str = Format(max_pwm * (65535 - Convert.ToUInt32(hv_op, 16)), "0")
                End If
                MyFile_Info += "High-VoltagePSD2: " & er_str & "V" & ControlChars.NewLine
            End If
            MyFile_Info += ControlChars.NewLine
        End If
        hv_op = String.Empty
        hw_info = "C00334CB01FE04"
        hv_op = USB_Ctrl_Trans(hw_info, String.Empty)
        If hv_op <> USBMsg_NoHW And hv_op.Length = 8 Then
            ' Hex digits 5 to 8 of the reply are used. Below, 1 gives MAX and 2 gives CG; a failed
            ' read leaves tr_fac at 0, which prints unknown.
            tr_fac = Convert.ToUInt16(Mid(hv_op, 5, 4), 16)
        End If
        Select Case (tr_fac And &HFF)
            Case 1
                er_str = "MAX "
            Case 2
                er_str = "CG "
            Case Else
                er_str = "unknown "
        End Select

        If HVC_FLG Then
            MyFile_Info = MyFile_Info & er_str & "HV-Ctrl: ON" & ControlChars.NewLine
        Else
            MyFile_Info = MyFile_Info & er_str & "HV-Ctrl : OFF" & ControlChars.NewLine
        End If
        MyFile_Info += ControlChars.NewLine
        MyFile_Info += "Energy-Discriminator Limits" + ControlChars.NewLine

        If mux_psd1_active > 0 Then
            MyFile_Info += String.Format("{0,5}PSD1 Lower Limit: {1}" + ControlChars.NewLine, " ", child_property(1).lo_limit.ToString)
            MyFile_Info += String.Format("{0,5}PSD1 Upper Limit: {1}" + ControlChars.NewLine, " ", child_property(1).up_limit.ToString)
        End If
        If mux_psd2_active > 0 Then
            MyFile_Info += String.Format("{0,5}PSD2 Lower Limit: {1}" + ControlChars.NewLine, " ", child_property(3).lo_limit.ToString)
            MyFile_Info += String.Format("{0,5}PSD2 Upper Limit: {1}" + ControlChars.NewLine, " ", child_property(3).up_limit.ToString)
        End If

        MyFile_Info += ControlChars.NewLine

        If MUX_FLG Then
            MyFile_Info += "Multiplexer" + ControlChars.NewLine
            ' Below 1000 the time is shown in msec, otherwise in seconds. Example: 50 * 10 *
            ' 2 = 1000 prints "1 sec".
            i = mux_psd1_active * 10 * rate_intgr
            If i < 1000 Then
                MyFile_Info += String.Format("{0,5}PSD1: {1}msec." + ControlChars.NewLine, " ", i.ToString)
            Else
                MyFile_Info += String.Format("{0,5}PSD1: {1} sec" + ControlChars.NewLine, " ", (i / 1000).ToString)
            End If
            i = mux_psd2_active * 10 * rate_intgr
            If i < 1000 Then
                MyFile_Info += String.Format("{0,5}PSD2: {1}msec." + ControlChars.NewLine, " ", i.ToString)
            Else
                MyFile_Info += String.Format("{0,5}PSD2: {1} sec" + ControlChars.NewLine, " ", (i / 1000).ToString)
            End If
            MyFile_Info += ControlChars.NewLine
        End If
        'Mode-Info

        Select Case StopMode
            ' Text of the preset value for the current StopMode. It is kept only when the trigger
            ' branch below assigns nothing, which happens for trigger mode 2. A StopMode outside 1
            ' to 4 leaves er_str holding the HV-control prefix.
            Case 1, 2
                er_str = StopTime.ToString & "s"
            Case 3
                er_str = EgyStopCts.ToString
            Case 4
                er_str = PosStopCts.ToString
        End Select

        ' Trigger modes 0 and 1 print the StopMode name, and mode 3 prints a fixed text; both
        ' replace the preset value set just above.
        If (TrigMode And &H3) = 0 Then
            er_str = stcdn(StopMode)
        ElseIf (TrigMode And &H3) = 1 Then
            er_str = stcdn(StopMode) & " (Start with input-trigger)"
        ElseIf (TrigMode And &H3) = 3 Then
            er_str = "Fully under input-trigger control"
        End If

        MyFile_Info += "Stop Condition (Pre-Set): " & er_str & ControlChars.NewLine

        ' daq_status 2 is the paused state, the value DAQ_Break sets in simulation.
        If daq_status = 2 Then
            MyFile_Info += "MEASUREMENT PAUSED !" & ControlChars.NewLine
        End If

        If repeat_no > 0 Then
            MyFile_Info += String.Format("{0,5}Repetitions : {1}" + ControlChars.NewLine, " ", repeat_no.ToString)
        End If
        ' Both time labels are copied from the main window exactly as they are displayed.
        If mux_psd1_active > 0 And mux_psd2_active > 0 Then
            MyFile_Info += Space(5) & MdiMain.lbl_Time1.Text & ControlChars.NewLine
            MyFile_Info += Space(5) & MdiMain.lbl_Time2.Text & ControlChars.NewLine
        Else
            MyFile_Info += Space(5) & MdiMain.lbl_Time1.Text & ControlChars.NewLine
            MyFile_Info += Space(5) & MdiMain.lbl_Time2.Text & ControlChars.NewLine
        End If

        MyFile_Info += ControlChars.NewLine
        MyFile_Info += "Integral Counts" + ControlChars.NewLine
        If mux_psd1_active > 0 Then
            ' Counts come from child_property 1 and 2 for PSD1 and from 3 and 4 for PSD2, energy
            ' first and then position, formatted with thousands grouping.
            MyFile_Info += String.Format("{0,5}PSD1 {1}: {2} cts" + ControlChars.NewLine, " ", stcdn(3), Format(child_property(1).sum_cts, "###,##0"))
            MyFile_Info += String.Format("{0,5}PSD1 {1}: {2} cts" + ControlChars.NewLine, " ", stcdn(4), Format(child_property(2).sum_cts, "###,##0"))
        End If
        If mux_psd2_active > 0 Then
            MyFile_Info += String.Format("{0,5}PSD2 {1}: {2} cts" + ControlChars.NewLine, " ", stcdn(3), Format(child_property(3).sum_cts, "###,##0"))
            MyFile_Info += String.Format("{0,5}PSD2 {1}: {2} cts" + ControlChars.NewLine, " ", stcdn(4), Format(child_property(4).sum_cts, "###,##0"))
        End If
    End Function
#End Region
#Region "DAQ-Data"
    ''' <summary>
    ''' Clears the simulated data of each active detector. Data_Sel 1 clears the energy buffers
    ''' raw_data 1 and 3, and Data_Sel 2 clears the position buffers raw_data 2 and 4; each cleared
    ''' buffer also gets max_y set to 1 and sum_cts set to 0. Any other Data_Sel clears only
    ''' RealTime. Buffers are cleared from index 1, so element 0 is not touched.
    ''' </summary>
    Public Sub DummyData_Erase(Data_Sel As Byte)
        'only used in DEV_FLG = FALSE
        'called when DAQ is started
        'erase raw-data-buffer, no 0 used
        Dim i As Integer
        'no realtime for simulated data, but necessary to erase the variable
        If mux_psd1_active > 0 Then
            ' RealTime of an active detector is reset whatever Data_Sel is.
            RealTime(0) = 0
            If Data_Sel = 1 Then
                For i = 1 To UBound(raw_data(1))
                    raw_data(1)(i) = 0
                Next
                child_property(1).max_y = 1
                child_property(1).sum_cts = 0
            End If
            If Data_Sel = 2 Then
                'position
                For i = 1 To UBound(raw_data(2))
                    raw_data(2)(i) = 0
                Next
                child_property(2).max_y = 1
                child_property(2).sum_cts = 0
            End If
        End If
        If mux_psd2_active > 0 Then
            RealTime(1) = 0
            If Data_Sel = 1 Then
                'Energy
                For i = 1 To UBound(raw_data(3))
                    raw_data(3)(i) = 0
                Next
                child_property(3).max_y = 1
                child_property(3).sum_cts = 0
            End If
            If Data_Sel = 2 Then
                'position
                For i = 1 To UBound(raw_data(4))
                    raw_data(4)(i) = 0
                Next
                child_property(4).max_y = 1
                child_property(4).sum_cts = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Resumes acquisition. With hardware, DAQ_CONT is sent only when daq_status is not 0, and all
    ''' child windows are cleared unless the reply is USBMsg_NoHW. In simulation it sets daq_status
    ''' to 1 and DAQ_FLG to True, then updates the menu. Timer_Refresh is turned back on at the end
    ''' of every path.
    ''' </summary>
    Sub DAQ_Continue()
        'try to continue Multi-DAQ or simulated DAQ
        Dim op_str As String = String.Empty
        'necessary if PC is connected to Labview
        MdiMain.Timer_Refresh.Enabled = False

        If DEV_FLG = True Then
            'only if the DAQ is broken active, it can be resumed otherwise the msg is skipped and DAQ-Buttons are not enabled
            If daq_status <> 0 Then
                op_str = USB_Ctrl_Trans(DAQ_CONT, String.Empty)
            End If
            'check for USB_ERROR_IO: Fehler! Das Gerät meldet sich nicht
            If op_str <> USBMsg_NoHW Then
                ClearAllChilds()
            End If
        Else
            daq_status = 1
            DAQ_FLG = True
            MenueItems_DaqStatus()
        End If
        MdiMain.Timer_Refresh.Enabled = True
    End Sub
    ''' <summary>
    ''' Pauses acquisition. With hardware, the stop request is sent only when bit 0 of daq_status is
    ''' set. In simulation, daq_status becomes 2, the value MyFile_Info reports as paused, and the
    ''' menu is updated.
    ''' </summary>
    Sub DAQ_Break()
        'breaks the active MultiDaq or simulating DAQ 
        MdiMain.Timer_Refresh.Enabled = False

        If DEV_FLG = True Then
            'Routine when DAQ is under Hardware-Control
            If (daq_status And &H1) <> 0 Then
                'ok daq is active (doesn´t work in USBMsg_NoHW
                'da in diesem Fall kein HW vorhanden ist
                USB_Ctrl_Trans("400110EF05FA00", Nothing)
            End If
        Else
            'Software simulation
            daq_status = 2
            MenueItems_DaqStatus()
        End If
        MdiMain.Timer_Refresh.Enabled = True
    End Sub
    Sub DAQ_Repeat()
        ' Refuses another repetition if the total preset after it would pass its limit: StopTime ×
        ' (repeat_no + 1) above 17280000, or either count preset times (repeat_no + 1) above
        ' UInt32.MaxValue. Example: StopTime 3600 with repeat_no 4 gives 18000, which passes.
        If StopTime * (repeat_no + 1) > 17280000 Or EgyStopCts * (repeat_no + 1) > UInt32.MaxValue Or PosStopCts * (repeat_no + 1) > UInt32.MaxValue Then
            ' The button the user presses is not checked. On refusal, pause is disabled, repeat
            ' stays enabled and repeat_no is left unchanged.
            MsgBox("Cannot Repeat due to Overflow of Stop-Limit!", MsgBoxStyle.OkCancel, " Repeat DAQ-Error")
            MdiMain.TSB_DAQPause.Enabled = False
            MdiMain.TSB_DAQRepeat.Enabled = True
            Exit Sub
        End If
        MdiMain.Timer_Refresh.Enabled = False
        ' repeat_no counts repetitions; MyFile_Info prints it when it is above zero.
        repeat_no += 1
        ' acriviate daq of actual file in simulating mode
        If DEV_FLG = True Then
            ' With hardware, the measurement parameters are sent first and the continue request
            ' after them.
            Set_DAQ_Para()
            USB_Ctrl_Trans(DAQ_CONT, String.Empty)
        Else
            ' In simulation no parameters are sent; setting daq_status and DAQ_FLG is what starts
            ' the acquisition again.
            daq_status = 1 'setzen damit in Measurement repeat_no nicht auf 0 geht
            DAQ_FLG = True
        End If
        MdiMain.Timer_Refresh.Enabled = True
    End Sub
#End Region
#Region "menue-items"
    ''' <summary>
    ''' Sets menu and toolbar items from DEV_FLG and MULTI_DAQ. Hardware settings and the erase
    ''' items need a device and no running multi-DAQ, measurement settings need only a device, and
    ''' restart needs no multi-DAQ. During multi-DAQ the break item is relabelled and the multi-stop
    ''' button replaces pause. TSM_Acqu_Cont is disabled in that case, but nothing here enables it
    ''' again.
    ''' </summary>
    Sub MenueItems_MultiDaq()
        Dim state As Boolean = (DEV_FLG And Not MULTI_DAQ)
        MdiMain.TSM_Set_HV.Enabled = state
        MdiMain.TSM_Set_HighVoltCtrl.Visible = (HVC_FLG And Not MULTI_DAQ)
        MdiMain.TSM_Set_Measurement.Enabled = DEV_FLG
        MdiMain.TSB_Set_Measurement.Enabled = DEV_FLG
        MdiMain.TSM_Set_Discr.Enabled = state
        MdiMain.TSM_Set_FWUpdate.Enabled = state
        MdiMain.TSM_Set_HWReset.Enabled = state
        MdiMain.TSM_Acqu_EraseEgy.Enabled = state
        MdiMain.TSM_Acqu_ErasePos.Enabled = state
        MdiMain.TSM_Acqu_RestartButton.Enabled = (Not MULTI_DAQ)
        MdiMain.TSB_Set_Measurement.Enabled = DEV_FLG
        If MULTI_DAQ Then
            MdiMain.TSM_Acqu_Break.Text = "Stop &Multi-DAQ"
            MdiMain.TSM_Acqu_Cont.Enabled = False
            MdiMain.TSB_MultiStop.Visible = True
            MdiMain.TSB_DAQPause.Visible = False
        Else
            MdiMain.TSM_Acqu_Break.Text = "&Break"
            MdiMain.TSB_MultiStop.Visible = False
            MdiMain.TSB_DAQPause.Visible = True
        End If
    End Sub

#End Region
End Module
