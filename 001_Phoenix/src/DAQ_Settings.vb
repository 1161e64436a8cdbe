' Runs the acquisition settings dialog. It loads the shared acquisition state from Basic_Routines
' into its controls and lets the user choose the stop condition and preset, the split of active
' time between two multiplexed detectors, the energy and position bin counts, the trigger logic,
' and a series of measurements driven by a protocol file. The constructor and the Load handler
' fill the controls; when MULTI_DAQ is set they read the frame range and protocol name back from
' the device, and they remove tabs that the hardware or MUX_FLG rule out. The slider and bin
' handlers write shared values as soon as they change, while the stop condition, trigger bits and
' save type are written only by Accept_Param. Button_Ok checks the preset and calls Accept_Param,
' then for a measurement series calls Check_Multi, which validates the protocol rows and the
' memory need and sends the protocol name to the device before MULTI_DAQ is set.
Option Explicit On
Imports System.Convert
Imports System.Math
Imports System.IO
Imports System.Object
Imports System.ComponentModel


''' <summary>
''' The dialog keeps little state of its own; the values it edits live in variables outside the
''' class, so closing the form does not discard changes its handlers have already written.
''' </summary>
Public Class DAQ_Settings

    ''' <summary>
    ''' Set by the constructor when the two low TrigMode bits are both set, which is level-sensitive
    ''' input triggering.
    ''' </summary>
    Dim trg_on As Boolean
    ''' <summary>
    ''' Bitmask of the detectors active when the form loaded: bit 1 for detector 1, bit 2 for
    ''' detector 2. Load sets it, and Button_Ok compares a fresh mask against it to set psd_changed.
    ''' The initial 1 stands when MUX_FLG is off.
    ''' </summary>
    Dim det_selector As Byte = 1
    ''' <summary>
    ''' Protocol file name for a measurement series; Check_Multi treats both empty and "not
    ''' specified" as missing. The constructor fills it from the device or sets "not specified", and
    ''' Load_Click fills it from MultiFileName.
    ''' </summary>
    Dim multi_protocol As String

    ''' <summary>
    ''' Splits the preset between the two detectors in proportion to their slider values and shows
    ''' each share. With preset 100 and sliders 3 and 1, detector 1 gets 100 * 3 / 4 = 75.00 and
    ''' detector 2 gets 25.00. Combo indexes 0 and 1 are the time conditions and show seconds; 2 and
    ''' 3 are the count conditions and show whole events.
    ''' </summary>
    Private Sub Change_Psd_Time_Cts()

        If cmb_stop_cond.SelectedIndex < 2 Then
            lbl_mux_act1.Text = "Detector 1: Integral Time = " & Format(CLng(txt_preset.Text) * (CDbl(HSc_Det1.Value) / (HSc_Det1.Value + HSc_Det2.Value)), "#,###,##0.00") & " sec"
            lbl_mux_act2.Text = "Detector 2: Integral Time = " & Format(CLng(txt_preset.Text) * (CDbl(HSc_Det2.Value) / (HSc_Det1.Value + HSc_Det2.Value)), "#,###,##0.00") & " sec"
        ElseIf cmb_stop_cond.SelectedIndex < 4 Then
            lbl_mux_act1.Text = "Detector 1: Integral Counts = " & Format(CLng(txt_preset.Text) * (CDbl(HSc_Det1.Value) / (HSc_Det1.Value + HSc_Det2.Value)), "###,###,##0") & " Events"
            lbl_mux_act2.Text = "Detector 2: Integral Counts = " & Format(CLng(txt_preset.Text) * (CDbl(HSc_Det2.Value) / (HSc_Det1.Value + HSc_Det2.Value)), "###,###,##0") & " Events"
        ElseIf cmb_stop_cond.SelectedIndex < 5 Then

        End If
    End Sub

    ''' <summary>
    ''' Turns a name of up to 64 characters into 128 hex digits, two per character, padded on the
    ''' left with "00" pairs so the text sits at the end. For "AB", 62 "00" pairs come first, then
    ''' "41" and "42". Check_Multi rejects longer names before calling this.
    ''' </summary>
    Private Function Conv_char2hex(in_strg As String) As String

        Dim cntr As Byte
        Dim ascii_char As String
        Dim ascii_nbr As Byte
        Dim result_strg As String = String.Empty

        For cntr = 1 To 64

            ' Positions 1 to 64 minus the length are padding; with a 64-character name the test is
            ' never true, so every position takes a character.
            If cntr < (64 + 1 - in_strg.Length) Then
                result_strg = result_strg & "00"
            Else
                ' ascii_nbr starts at 0 and counts the characters already copied, so Mid$ reads
                ' them in order from the first.
                ascii_nbr += 1
                ascii_char = Mid$(in_strg, ascii_nbr, 1)
                result_strg = result_strg & Hex(Asc(ascii_char))
            End If

        Next

        Return result_strg
    End Function

    ''' <summary>
    ''' Validates the series settings after Accept_Param has written StopMode, TrigMode and
    ''' save_typ. It shows a message and returns False on the first failure, and sets MULTI_DAQ only
    ''' when every check passes.
    ''' </summary>
    Private Function Check_Multi() As Boolean
        Dim i, multi_mem As Integer
        Dim eff_bin As Integer
        Dim maxcnt As Long
        Dim maxtime As Long = 65535

        ' A protocol is needed unless level-sensitive input triggering (ChkBox_InpTrg1) defines
        ' the active and idle times.
        If (Me.multi_protocol = String.Empty Or Me.multi_protocol = "not specified") And Me.ChkBox_InpTrg1.CheckState = CheckState.Unchecked Then
            MsgBox("Protocol, resp. input trigger missing!", 0 + MsgBoxStyle.Exclamation, " Invalid Parameter")

            Return False
        End If

        ' The limit matches the 64 positions Conv_char2hex fills; a longer name would be cut to
        ' its first 64 characters there.
        If (multi_protocol).Length > 64 Then
            MsgBox("Length of Protocol File-Name too long!" & vbNewLine & _
                   "A maximum of 64 characters are allowed.", 0 + MsgBoxStyle.Exclamation, " File Error")
            Return False
        End If

        Dim ascii_str As String = Me.Conv_char2hex(Me.multi_protocol)
        Dim daq_setup As String = "4004A45B01FE40"

        ' The name is sent here, before the frame and memory checks below, so it reaches the
        ' device even when one of those checks then returns False.
        Basic_Routines.USB_Ctrl_Trans(daq_setup, ascii_str)

        first_frame = CByte(txt_Multi1.Text)
        last_frame = CByte(txt_Multi2.Text)

        ' At least two measurements are required, starting at number 1 or later; a first and last
        ' of 1 and 1 is refused.
        If CInt(last_frame) - CInt(first_frame) < 1 Or first_frame < 1 Then
            MsgBox("Input parameter wrong." & vbNewLine & _
                   "First / Last Measurement number wrong!", 0 + MsgBoxStyle.Exclamation, " Invalid Parameter")
            Return False
        End If

        ' The preset ceiling depends on the stop condition: time presets use MAX_TIME and count
        ' presets use MAX_COUNTS.
        Select Case StopMode
            Case REAL, LIVE
                ' This is the same time ceiling as txt_preset_Validating.
                maxcnt = MAX_TIME
            Case E_CTS, P_CTS
                maxcnt = MAX_COUNTS
        End Select

        ' The two low TrigMode bits, set by Accept_Param, choose which protocol columns matter. 0
        ' means no input trigger, so the preset and the idle time both come from the protocol. 1
        ' means start trigger, where idle times are ignored and only presets are checked. 3, level
        ' triggering, needs no row checks.
        If (TrigMode And 3) = 0 Then

            ' Measurement i + 1 is row i of multi_par. Column 1 of multi_par is the preset and
            ' column 0 is the idle time.
            For i = first_frame - 1 To last_frame - 1

                ' Presets must lie between 1 and the ceiling chosen above, and idle times between
                ' 1 and 65535; only rows first_frame to last_frame are examined.
                If multi_par(i, 1) < 1 Or multi_par(i, 1) > maxcnt Then
                    MsgBox("Protocol values wrong." & vbNewLine & _
                         "Preset-Value of measurement no. " & CStr(i + 1) & " out of range!", 0 + MsgBoxStyle.Exclamation, " Invalid Parameter")
                    Return False
                End If

                If multi_par(i, 0) < 1 Or multi_par(i, 0) > maxtime Then
                    MsgBox("Protocol values wrong." & vbNewLine & _
                         "Idle-Time of measurement no. " & CStr(i + 1) & " out of range!", 0 + MsgBoxStyle.Exclamation, " Invalid Parameter")
                    Return False
                End If

            Next

        ElseIf (TrigMode And 3) = 1 Then

            For i = first_frame - 1 To last_frame - 1

                If multi_par(i, 1) < 1 Or multi_par(i, 1) > maxcnt Then
                    MsgBox("Protocol values wrong." & vbNewLine & _
                         "Preset-Value of measurement no. " & CStr(i + 1) & " out of range!", 0 + MsgBoxStyle.Exclamation, " Invalid Parameter")
                    Return False
                End If

            Next
        End If

        ' Memory available for a series, in KB: 320 by default and 832 when RAM_SIZE is nonzero.
        multi_mem = 320
        If RAM_SIZE <> 0 Then
            multi_mem = 832
        End If

        ' save_typ bit 1 saves the energy spectrum and bit 2 the position spectrum, so the bins
        ' per measurement are the sum over the spectra saved.
        Select Case save_typ And 3
            Case 1
                eff_bin = EgyBins

            Case 2
                eff_bin = PosBins

            Case 3
                eff_bin = EgyBins + PosBins
        End Select

        ' With both detectors active, each measurement stores one set of spectra per detector.
        If mux_psd1_active > 0 And mux_psd2_active > 0 Then
            eff_bin *= 2
        End If

        ' Each bin takes 4 bytes, so the need in KB is measurements * bins * 4 / 1024. For 80
        ' measurements of 1024 energy bins that is 80 / 1024 * 1024 * 4 = 320, which just fits the
        ' default memory; CInt rounds the result.
        Dim req_mem As Integer = CInt((last_frame - first_frame + 1) / 1024 * eff_bin * 4)
        If req_mem > multi_mem Then
            MsgBox("Not enough memory! " & vbNewLine & _
                   "   Needed: " & req_mem.ToString & "KB " & vbNewLine & _
                   "   Available: " & CStr(multi_mem) & "KB" & vbNewLine, 0 + MsgBoxStyle.Exclamation, " RAM-Size Error")
            Return False
        End If

        ' Set only after all checks pass; the constructor and Load read it to show the series as
        ' active.
        MULTI_DAQ = True
        Return True
    End Function

    ''' <summary>
    ''' Fills the frame range with the largest series that fits in memory, using the same memory
    ''' sizes and save_typ bins as Check_Multi. The save-type check boxes call it when level
    ''' triggering is on and no series is active.
    ''' </summary>
    Private Sub Calc_Mem_Space()
        Dim multi_mem As Integer = 320
        Dim eff_bin As Integer

        If RAM_SIZE <> 0 Then multi_mem = 832
        Select Case save_typ And 3
            Case 1
                eff_bin = EgyBins
            Case 2
                eff_bin = PosBins
            Case 3
                eff_bin = EgyBins
                eff_bin += PosBins
        End Select

        ' Here the slider values decide whether both detectors are active; Check_Multi uses
        ' mux_psd1_active and mux_psd2_active instead, which the slider handlers copy from these
        ' values.
        If HSc_Det1.Value > 0 And HSc_Det2.Value > 0 Then
            eff_bin *= 2
        End If

        txt_Multi1.Text = CInt(1).ToString
        ' Number of measurements that fit: KB * 1024 / (bins * 4) = KB * 256 / bins. For example,
        ' 320 KB with 1024 energy bins gives 80. Int truncates, so the last partial measurement is
        ' dropped, and at most MAX_FRAMES measurements are offered.
        txt_Multi2.Text = Math.Min(Int(multi_mem / eff_bin * 256), MAX_FRAMES).ToString
    End Sub

    ''' <summary>
    ''' Shown when Live Time is chosen while both detectors are active.
    ''' </summary>
    Private Sub Daq_Set_Msg1()
        MsgBox("Live-Time works only with one detector!" & vbNewLine & _
               "Deactivate a detector in the 'Mux'-Tab.", 0 + MsgBoxStyle.Exclamation, " Invalid Settings")


    End Sub
    ''' <summary>
    ''' Shown when a slider turns on a second detector while Live Time is selected.
    ''' </summary>
    Private Sub Daq_Set_Msg2()
        MsgBox("Two Detectors cannot be operated with Live-Time!" & vbNewLine & _
               "Select another Stop-Condition in the 'Daq'-Tab.", 0 + MsgBoxStyle.Exclamation, " Invalid Settings")

    End Sub
    ''' <summary>
    ''' Shown when both sliders would reach zero.
    ''' </summary>
    Private Sub Daq_Set_Msg3()
        MsgBox("Both Detectors cannot be switched OFF!" & vbNewLine, 0 + MsgBoxStyle.Exclamation, " Invalid Settings")
    End Sub

    Private Sub Accept_Param()

        ' StopMode is the combo index plus one, the inverse of the constructor's SelectedIndex =
        ' StopMode - 1.
        Basic_Routines.StopMode = CByte(cmb_stop_cond.SelectedIndex + 1)

        Select Case Basic_Routines.StopMode
            Case REAL, LIVE
                Basic_Routines.StopTime = CUInt(txt_preset.Text)
                ' Erasing a spectrum is turned off while that spectrum's count sum is the stop
                ' condition; time presets allow erasing both spectra.
                MdiMain.TSM_Acqu_EraseEgy.Enabled = True
                MdiMain.TSM_Acqu_ErasePos.Enabled = True
            Case E_CTS
                Basic_Routines.EgyStopCts = Convert.ToDouble(txt_preset.Text)
                MdiMain.TSM_Acqu_EraseEgy.Enabled = False
                MdiMain.TSM_Acqu_ErasePos.Enabled = True
            Case P_CTS
                Basic_Routines.PosStopCts = Convert.ToDouble(txt_preset.Text)
                MdiMain.TSM_Acqu_ErasePos.Enabled = False
                MdiMain.TSM_Acqu_EraseEgy.Enabled = True
        End Select

        ' save_typ is rebuilt from the check boxes: 2 for position plus 1 for energy, so 3 means
        ' both.
        save_typ = 0
        If ChkBox_MultiPos.Checked = True Then
            save_typ = 2
        End If
        If ChkBox_MultiEgy.Checked = True Then
            save_typ = save_typ Or 1
        End If
        Dim tmp_out_bit As Integer

        If ChkBox_OutTrg.Checked = True Then
            ' CInt(True) is -1 in VB, so each checked box adds its positive weight: 16 for an
            ' output trigger, plus 128 for RB_OutLog2. An output trigger with RB_OutLog2 gives
            ' 144.
            tmp_out_bit = -16 * CInt(ChkBox_OutTrg.Checked) - 128 * CInt(RB_OutLog2.Checked)
        Else
            tmp_out_bit = 0
        End If

        If ChkBox_InpTrg1.Checked = True Then
            ' Level triggering takes low bits 3, plus 4 for RB_InpLog4 and 8 for RB_InpLog2. With
            ' RB_InpLog2 checked, RB_InpLog4 unchecked and no output trigger, TrigMode is 3 + 8 =
            ' 11. The constructor decodes these same bits.
            TrigMode = CByte(3 - 4 * CInt(RB_InpLog4.Checked) - 8 * CInt(RB_InpLog2.Checked) + tmp_out_bit)
        ElseIf ChkBox_InpTrg2.Checked = True Then
            ' Start-trigger mode sets low bit 1 and the rising-edge bit 8; bit 4 is left clear.
            TrigMode = CByte(1 - 8 * CInt(RB_InpLog2.Checked) + tmp_out_bit)
        Else
            ' Without an input trigger only the output bits remain and the low two bits are 0,
            ' which Check_Multi reads as timing taken from the protocol.
            TrigMode = CByte(tmp_out_bit)
        End If

        ' Without the multiplexer, the detector shares keep their earlier values.
        If MUX_FLG = True Then
            mux_psd1_active = HSc_Det1.Value
            mux_psd2_active = HSc_Det2.Value
        End If

        ' The main window's tooltips name the detector that each time and loss label reports. With
        ' one detector, the second pair of labels shows live time and ADC use instead.
        If mux_psd1_active > 0 And mux_psd2_active > 0 Then
            MdiMain.lbl_Time1.ToolTipText = "Shows Real-Time of Detector 1 in seconds"
            MdiMain.lbl_Time2.ToolTipText = "Shows Real-Time of Detector 2 in seconds"
            MdiMain.lbl_Losses1.ToolTipText = "Shows Count-Losses of Detector 1 assuming Poisson-Statistics"
            MdiMain.lbl_Losses2.ToolTipText = "Shows Count-Losses of Detector 2 assuming Poisson-Statistics"
        ElseIf mux_psd1_active > 0 And mux_psd2_active = 0 Then
            MdiMain.lbl_Time1.ToolTipText = "Shows Real-Time of Detector 1 in seconds"
            MdiMain.lbl_Time2.ToolTipText = "Shows Live-Time of Detector 1 in seconds"
            MdiMain.lbl_Losses1.ToolTipText = "Shows Count-Losses of Detector 1 assuming Poisson-Statistics"
            MdiMain.lbl_Losses2.ToolTipText = "Shows degree of capacity utilization of ADC with Detector 1"
        ElseIf mux_psd2_active > 0 And mux_psd1_active = 0 Then
            MdiMain.lbl_Time1.ToolTipText = "Shows Real-Time of Detector 2 in seconds"
            MdiMain.lbl_Time2.ToolTipText = "Shows Live-Time of Detector 2 in seconds"
            MdiMain.lbl_Losses1.ToolTipText = "Shows Count-Losses of Detector 2 assuming Poisson-Statistics"
            MdiMain.lbl_Losses2.ToolTipText = "Shows degree of capacity utilization of ADC with Detector 2"
        End If
    End Sub

    ''' <summary>
    ''' Sets the controls from the shared state. Several assignments here fire the controls' change
    ''' handlers, which write back to shared variables. The stop-condition combo is selected first,
    ''' so the slider handlers that run later see a valid stop condition.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.cmb_stop_cond.Items.Add("Real Time [sec]")
        Me.cmb_stop_cond.Items.Add("Live Time [sec]")
        Me.cmb_stop_cond.Items.Add("Energy Sum-Counts")
        Me.cmb_stop_cond.Items.Add("Position Sum-Counts")
        ' Items are added in stop-mode order, so StopMode - 1 is the matching index. Selecting it
        ' runs cmb_stop_cond_SelectedIndexChanged, which fills in the preset text.
        Me.cmb_stop_cond.SelectedIndex = StopMode - 1

        Me.lbl_MultiFile.Enabled = MULTI_DAQ

        If multi_protocol <> "" Then
            Me.txt_Multi1.Text = first_frame.ToString
            Me.txt_Multi2.Text = last_frame.ToString
        End If

        ' Setting the sliders runs their ValueChanged handlers, which update the labels and copy
        ' the values back to mux_psd1_active and mux_psd2_active.
        If MUX_FLG = True Then
            Me.HSc_Det1.Value = mux_psd1_active
            Me.HSc_Det2.Value = mux_psd2_active

            If Me.HSc_Det1.Value = 0 Then
                Me.lbl_muxtime1.Text = "OFF"
            End If

            If Me.HSc_Det2.Value = 0 Then
                Me.lbl_muxtime2.Text = "OFF"
            End If

            ' With LT_FREQ_FLG the stored shares are shown directly in seconds; otherwise each
            ' slider step is 10 ms times rate_intgr.
            If LT_FREQ_FLG = True Then
                Me.lbl_muxtime1.Text = Basic_Routines.mux_psd1_active.ToString & " sec"
                Me.lbl_muxtime2.Text = Basic_Routines.mux_psd2_active.ToString & " sec"
            Else
                ' For example, slider 5 with rate_intgr 2 gives 100 msec; slider 60 gives 1200,
                ' shown as 1.2 sec.
                Dim Mux_Tmp As Integer = Me.HSc_Det1.Value * 10 * Basic_Routines.rate_intgr
                If Mux_Tmp < 1000 Then
                    Me.lbl_muxtime1.Text = Mux_Tmp.ToString & " msec"
                Else
                    Me.lbl_muxtime1.Text = (Mux_Tmp / 1000).ToString & " sec"
                End If

                Mux_Tmp = Me.HSc_Det2.Value * 10 * Basic_Routines.rate_intgr
                If Mux_Tmp < 1000 Then
                    Me.lbl_muxtime2.Text = Mux_Tmp.ToString & " msec"
                Else
                    Me.lbl_muxtime2.Text = (Mux_Tmp / 1000).ToString & " sec"
                End If
            End If
        End If

        ' Only the four supported bin counts select a button; checking one runs its handler, which
        ' writes the same count back.
        Select Case Basic_Routines.EgyBins
            Case 512
                Me.RB_Egy512.Checked = True
            Case 1024
                Me.RB_Egy1k.Checked = True
            Case 2048
                Me.RB_Egy2k.Checked = True
            Case 4096
                Me.RB_Egy4k.Checked = True
        End Select

        Select Case Basic_Routines.PosBins
            Case 512
                Me.RB_Pos512.Checked = True
            Case 1024
                Me.RB_Pos1k.Checked = True
            Case 2048
                Me.RB_Pos2k.Checked = True
            Case 4096
                Me.RB_Pos4k.Checked = True
        End Select

        ' The TrigMode bits are decoded as Accept_Param builds them: low bits 3 for level
        ' triggering and 1 for start trigger, 16 for the output trigger, and 8, 4 and 128 for the
        ' edge choices. Level triggering disables the stop-condition controls.
        If (Basic_Routines.TrigMode And 3) = 3 Then
            Me.cmb_stop_cond.Enabled = False
            Me.txt_preset.Visible = False
            Me.GpBox_StopCond.Text = "Define Input Trigger Logic!"
            Me.ToolTip1.SetToolTip(Me.GpBox_StopCond, "Define polarity, resp. logic in the Trigger-Tab!")
            trg_on = True
            Me.ChkBox_InpTrg1.Checked = True
        ElseIf (Basic_Routines.TrigMode And 1) = 1 Then
            Me.ChkBox_InpTrg2.Checked = True
        End If

        If (Basic_Routines.TrigMode And 16) = 16 Then
            Me.ChkBox_OutTrg.Checked = True
        End If

        ' Each pair of radio buttons is set from one bit, so every TrigMode value checks exactly
        ' one button of each pair.
        If (Basic_Routines.TrigMode And 8) = 0 Then
            Me.RB_InpLog1.Checked = True
        End If
        If (Basic_Routines.TrigMode And 8) = 8 Then
            Me.RB_InpLog2.Checked = True
        End If
        If (Basic_Routines.TrigMode And 4) = 0 Then
            Me.RB_InpLog3.Checked = True
        End If
        If (Basic_Routines.TrigMode And 4) = 4 Then
            Me.RB_InpLog4.Checked = True
        End If

        If (Basic_Routines.TrigMode And 128) = 0 Then
            Me.RB_OutLog1.Checked = True
        End If
        If (Basic_Routines.TrigMode And 128) = 128 Then
            Me.RB_OutLog2.Checked = True
        End If

        ' With a series already active, the frame range and protocol name are read back from the
        ' device.
        If Basic_Routines.MULTI_DAQ = True Then
            Dim ascii_str As String
            Dim cmd_str As String = "C00353AC01FE02"
            Dim read_str As String = Basic_Routines.USB_Ctrl_Trans(cmd_str, String.Empty)
            Dim dec_val As Integer

            ' The reply holds four hex digits, with the first frame in the high byte and the last
            ' frame in the low byte. "030A" gives 778, so first_frame is 3 and last_frame is 10.
            ' Any other length leaves the shared frames unchanged.
            If read_str.Length = 4 Then
                dec_val = CInt("&H" & Mid$(read_str, 1, 4))
                Basic_Routines.first_frame = CByte((dec_val And &HFF00) / 256)
                Basic_Routines.last_frame = CByte(dec_val And &HFF)
            End If

            cmd_str = "C003807F01FE40"
            read_str = Basic_Routines.USB_Ctrl_Trans(cmd_str, String.Empty)
            ' The name comes back as 128 hex digits, the same length Conv_char2hex produces.
            If read_str.Length = 128 Then
                ascii_str = Mid$(read_str, 1, 128)
                Me.multi_protocol = Basic_Routines.Conv_hex2char(ascii_str)
            End If

            Select Case save_typ
                Case 1
                    Me.ChkBox_MultiEgy.Checked = True
                Case 2
                    Me.ChkBox_MultiPos.Checked = True
                Case 3
                    Me.ChkBox_MultiEgy.Checked = True
                    Me.ChkBox_MultiPos.Checked = True
                    ' Checking the boxes runs their CheckedChanged handlers, which add 1 and 2 to
                    ' save_typ, so the value is set back to 3.
                    save_typ = 3
            End Select

            ' The toolbar button stays disabled while a series is active; the other branch enables
            ' it again.
            MdiMain.TSB_SetDisc.Enabled = False
        Else
            ' Without a series, the protocol name is cleared, presets and idle times are zeroed,
            ' and the range is reset to a single measurement.
            Me.multi_protocol = "not specified"
            ' A loaded protocol leaves multi_par with one row per frame.
            For i As Integer = 1 To UBound(multi_par)
                multi_par(i, 0) = 0
                multi_par(i, 1) = 0
            Next
            Basic_Routines.first_frame = 1
            Basic_Routines.last_frame = 1
            MdiMain.TSB_SetDisc.Enabled = True
        End If


    End Sub

    ''' <summary>
    ''' Shows the stored preset for the chosen stop condition and sets the group title and tooltip.
    ''' The combo index maps to stop modes 1 to 4 as in Accept_Param.
    ''' </summary>
    Private Sub cmb_stop_cond_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmb_stop_cond.SelectedIndexChanged
        Dim index As Integer
        Dim tmp_str As String = ""
        index = cmb_stop_cond.SelectedIndex + 1

        Select Case index

            Case 1
                Me.txt_preset.Visible = True
                Me.GpBox_StopCond.Text = "Pre-Set: Real-Time [sec]"
                If MUX_FLG = True Then
                    tmp_str = "Preset of acquisition time (indpendent of multiplexer-settings), independent of count-losses "
                Else
                    tmp_str = "Preset of acquisition time, independent of count-losses "
                End If
                Me.txt_preset.Text = Convert.ToString(StopTime)
                Me.lbl_preset.Text = "Pre-Set Value: " + Format(Basic_Routines.StopTime, "###,###,##0")

            Case 2
                Me.txt_preset.Visible = True
                Me.GpBox_StopCond.Text = "Pre-Set: Live-Time [sec]"
                Me.txt_preset.Text = Convert.ToString(StopTime)
                Me.lbl_preset.Text = "Pre-Set Value: " + Format(Basic_Routines.StopTime, "###,###,##0")
                tmp_str = "Preset of acquisition time considering count-losses "
                ' Live Time allows only one detector. With the multiplexer on and both sliders
                ' nonzero, the user is told, and the combo goes back to Real Time, which runs this
                ' handler again for index 0 before this call returns.
                If Basic_Routines.MUX_FLG = True And (HSc_Det1.Value * HSc_Det2.Value) <> 0 Then
                    If HSc_Det1.Value * HSc_Det2.Value <> 0 Then
                        Me.Daq_Set_Msg1()
                        Me.cmb_stop_cond.SelectedIndex = 0
                        Exit Sub
                    Else
                        Me.HSc_Det1.Enabled = False
                        Me.HSc_Det2.Enabled = False

                    End If
                End If

            Case 3
                Me.txt_preset.Visible = True
                Me.GpBox_StopCond.Text = "Pre-Set: Integral Counts "
                Me.txt_preset.Text = Convert.ToString(EgyStopCts)
                Me.lbl_preset.Text = "Pre-Set Value: " + Format(Basic_Routines.EgyStopCts, "###,###,##0")
            Case 4
                Me.txt_preset.Visible = True
                Me.GpBox_StopCond.Text = "Pre-Set: Integral Counts "
                Me.txt_preset.Text = Convert.ToString(PosStopCts)
                Me.lbl_preset.Text = "Pre-Set Value: " + Format(Basic_Routines.PosStopCts, "###,###,##0")
        End Select

        ' For the count conditions tmp_str stays empty, which clears the group's tooltip.
        ToolTip1.SetToolTip(Me.GpBox_StopCond, tmp_str)

        ' Refreshes each detector's share of the new preset.
        If MUX_FLG = True Then Change_Psd_Time_Cts()


    End Sub

    ''' <summary>
    ''' Each bin button writes its count straight into the shared EgyBins or PosBins, which
    ''' Calc_Mem_Space and Check_Multi read for the memory estimate.
    ''' </summary>
    Private Sub RB_Egy512_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Egy512.CheckedChanged
        Basic_Routines.EgyBins = 512
    End Sub

    Private Sub RB_Egy1k_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Egy1k.CheckedChanged
        Basic_Routines.EgyBins = 1024
    End Sub

    Private Sub RB_Egy2k_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Egy2k.CheckedChanged
        Basic_Routines.EgyBins = 2048
    End Sub

    Private Sub RB_Egy4k_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Egy4k.CheckedChanged
        Basic_Routines.EgyBins = 4096
    End Sub

    Private Sub RB_Pos512_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Pos512.CheckedChanged
        Basic_Routines.PosBins = 512
    End Sub

    Private Sub RB_Pos1k_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Pos1k.CheckedChanged
        Basic_Routines.PosBins = 1024
    End Sub

    Private Sub RB_Pos2k_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Pos2k.CheckedChanged
        Basic_Routines.PosBins = 2048
    End Sub

    Private Sub RB_Pos4k_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Pos4k.CheckedChanged
        Basic_Routines.PosBins = 4096
    End Sub

    ''' <summary>
    ''' Keeps the sliders consistent: under Live Time (index 1) only one detector may be on, and at
    ''' least one must always be on. Setting HSc_Det1.Value inside this handler raises ValueChanged
    ''' again, so the nested call relabels the slider before this call continues.
    ''' </summary>
    Private Sub HSc_Det1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HSc_Det1.ValueChanged

        If Me.cmb_stop_cond.SelectedIndex = 1 And Me.HSc_Det1.Value > 0 And Me.HSc_Det2.Value > 0 Then
            Beep()
            Me.Daq_Set_Msg2()
            ' Turning detector 1 on under Live Time is undone by setting it back to 0.
            Me.HSc_Det1.Value = 0
        End If

        If HSc_Det1.Value = 0 Then
            If HSc_Det2.Value = 0 Then
                Beep()
                Me.Daq_Set_Msg3()
                ' Switching both detectors off is refused by putting detector 1 back to 5 steps; 5
                ' * 10 * rate_intgr is the 50 * rate_intgr msec shown.
                Me.HSc_Det1.Value = 5
                Me.lbl_muxtime1.Text = CStr(50 * Basic_Routines.rate_intgr) & "msec."
            Else
                Me.lbl_muxtime1.Text = "OFF"
            End If
        Else
            Dim Mux_Tmp_Time As Integer = HSc_Det1.Value * 10 * Basic_Routines.rate_intgr
            If Mux_Tmp_Time < 1000 Then
                Me.lbl_muxtime1.Text = Mux_Tmp_Time.ToString & " msec"
            Else
                Me.lbl_muxtime1.Text = (Mux_Tmp_Time / 1000).ToString & " sec"
            End If
        End If
        Change_Psd_Time_Cts()
        ' The share is written to shared state at once, before OK is pressed, and Cancel does not
        ' restore it.
        mux_psd1_active = Me.HSc_Det1.Value
    End Sub

    ''' <summary>
    ''' Mirrors HSc_Det1_ValueChanged for detector 2, with the same Live Time and both-off rules.
    ''' </summary>
    Private Sub HSc_Det2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HSc_Det2.ValueChanged

        If Me.cmb_stop_cond.SelectedIndex = 1 And Me.HSc_Det1.Value > 0 And Me.HSc_Det2.Value > 0 Then
            Beep()
            Me.Daq_Set_Msg2()
            Me.HSc_Det2.Value = 0
        End If

        If HSc_Det2.Value = 0 Then
            If HSc_Det1.Value = 0 Then
                Beep()
                Me.Daq_Set_Msg3()
                Me.HSc_Det2.Value = 5
                Me.lbl_muxtime2.Text = CStr(50 * Basic_Routines.rate_intgr) & "msec."
            Else
                Me.lbl_muxtime2.Text = "OFF"
            End If
        Else
            Dim Mux_Tmp_Time As Integer = HSc_Det2.Value * 10 * Basic_Routines.rate_intgr
            If Mux_Tmp_Time < 1000 Then
                Me.lbl_muxtime2.Text = Mux_Tmp_Time.ToString & " msec"
            Else
                Me.lbl_muxtime2.Text = (Mux_Tmp_Time / 1000).ToString & " sec"
            End If
        End If
        Change_Psd_Time_Cts()
        mux_psd2_active = Me.HSc_Det2.Value

    End Sub

    ''' <summary>
    ''' Level triggering and start triggering exclude each other. The Static old_title keeps the
    ''' group title from when the box was checked, so unchecking the box can restore it.
    ''' </summary>
    Private Sub ChkBox_InpTrg1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBox_InpTrg1.CheckedChanged
        Static old_title As String

        If Me.ChkBox_InpTrg1.Checked Then
            Me.ChkBox_InpTrg2.Checked = False
            Me.txt_preset.Visible = False
            Me.cmb_stop_cond.Enabled = False
            old_title = Me.GpBox_StopCond.Text
            Me.GpBox_StopCond.Text = "Define Input Trigger Logic!"
        Else
            Me.txt_preset.Visible = True
            Me.cmb_stop_cond.Enabled = True
            Me.GpBox_StopCond.Text = old_title
        End If
    End Sub

    ''' <summary>
    ''' Checking start trigger clears level trigger; that handler then shows the preset again and
    ''' re-enables the stop condition.
    ''' </summary>
    Private Sub ChkBox_InpTrg2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBox_InpTrg2.CheckedChanged

        If Me.ChkBox_InpTrg2.Checked = True Then
            Me.ChkBox_InpTrg1.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the per-detector shares each time the multiplexer tab is entered, so they reflect
    ''' a preset or stop condition changed on another tab.
    ''' </summary>
    Private Sub TabMux_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabMux.Enter
        Me.Change_Psd_Time_Cts()

    End Sub

    ''' <summary>
    ''' Adapts the tabs to the hardware and records the detector mask that Button_Ok compares
    ''' against.
    ''' </summary>
    Private Sub DAQ_Settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim result As String
        Dim psd_num As Byte
        Dim rd_buffer As Byte


        ' Only the first hex digit of a four-digit firmware reply is kept. With no hardware, or a
        ' reply of another length, rd_buffer stays 0 and the tab is kept.
        result = Basic_Routines.USB_Ctrl_Trans(GET_FW_VERS, String.Empty)
        If result <> Basic_Routines.USBMsg_NoHW And Len(result) = 4 Then
            rd_buffer = CByte("&H" & Mid(result, 1, 1))
        End If

        ' When the first firmware digit is 5, the Multi tab is removed.
        If rd_buffer = 5 Then
            Me.TabCtrlDAQ.Controls.Remove(TabMulti)
        End If

        ' Without the multiplexer the Mux tab is removed and det_selector keeps its initial value
        ' of 1.
        If MUX_FLG = False Then
            Me.TabCtrlDAQ.Controls.Remove(TabMux)
        Else

            ' Mask bit 1 is detector 1 and bit 2 is detector 2; Button_Ok rebuilds the mask the
            ' same way.
            If mux_psd1_active > 0 Then psd_num = CByte(psd_num Or 1)
            If mux_psd2_active > 0 Then psd_num = CByte(psd_num Or 2)
            Me.det_selector = psd_num
        End If

        ' During an active series the form shows the series settings, and the OK button stays
        ' disabled.
        If MULTI_DAQ = True Then

            Me.ChkBox_MultiEgy.Checked = CBool(save_typ And 1)
            Me.ChkBox_MultiPos.Checked = CBool(save_typ And 2)
            Me.txt_Multi1.Text = first_frame.ToString
            Me.txt_Multi2.Text = last_frame.ToString
            Me.lbl_MultiFile.Text = Me.multi_protocol
            Me.Button_Ok.Enabled = False

        Else
            Me.ChkBox_MultiEgy.Checked = False
            Me.ChkBox_MultiPos.Checked = False
            Me.Button_Ok.Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Loads a protocol file. The current dialog values are first written to shared state with
    ''' Accept_Param, then the file dialog is shown with fsel_mode set to OPEN_MMP. Afterward the
    ''' controls are refreshed from the shared frame range and StopMode.
    ''' </summary>
    Private Sub Load_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MultiLoad.Click
        Accept_Param()
        fsel_mode = OPEN_MMP
        File_Select.ShowDialog()

        ' The file label is read back after the dialog closes; an empty label means no protocol
        ' was chosen.
        Dim tmp_str As String = Me.lbl_MultiFile.Text
        If tmp_str = String.Empty Then
            multi_protocol = "not specified"
            Me.lbl_MultiFile.Text = "not specified"
        Else
            ' Long names are shown as "..." plus the tail: Mid$ from length minus 42 takes the
            ' last 43 characters, so a 50-character name shows characters 8 to 50.
            If tmp_str.Length > 42 Then
                Me.lbl_MultiFile.Text = "..." & Mid$(tmp_str, tmp_str.Length - 42, tmp_str.Length)
            Else
                Me.lbl_MultiFile.Text = tmp_str
            End If
            ' The full name comes from MultiFileName, not from the shortened label.
            multi_protocol = MultiFileName

        End If

        Me.txt_Multi1.Text = first_frame.ToString
        Me.txt_Multi2.Text = last_frame.ToString
        Me.cmb_stop_cond.SelectedIndex = StopMode - 1
    End Sub

    ''' <summary>
    ''' save_typ bit 2 follows the position box, by adding or removing 2. The load button and frame
    ''' fields are enabled only while some spectrum is saved (save_typ nonzero). With level
    ''' triggering the load button stays off and the frame range is sized to memory instead.
    ''' </summary>
    Private Sub ChkBox_MultiPos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBox_MultiPos.CheckedChanged
        Dim tmp_str As String

        If ChkBox_MultiPos.Checked = True Then
            save_typ += 2
        Else
            save_typ -= 2
        End If

        If Me.ChkBox_InpTrg1.Checked Then
            MultiLoad.Enabled = False
            tmp_str = "Active- and idle times are defined by input-trigger only!"
            Me.ToolTip1.SetToolTip(lbl_MultiFile, tmp_str)
            ' The range is computed only when no series is active, so an active series keeps its
            ' frame range.
            If MULTI_DAQ = False Then

                Calc_Mem_Space()
            End If

        ElseIf Me.ChkBox_InpTrg2.Checked Then
            MultiLoad.Enabled = CBool(save_typ)
            tmp_str = "Idle-times of protocol-file are ignored!"
            Me.ToolTip1.SetToolTip(lbl_MultiFile, tmp_str)

        Else
            MultiLoad.Enabled = CBool(save_typ)
            tmp_str = "Active- and idle times are defined by protocol-file only!"
            Me.ToolTip1.SetToolTip(lbl_MultiFile, tmp_str)
        End If
        txt_Multi1.Enabled = CBool(save_typ)
        txt_Multi2.Enabled = CBool(save_typ)
        lbl_MultiFile.Enabled = CBool(save_typ)
    End Sub

    ''' <summary>
    ''' Same as the position box handler, but for bit 1, the energy spectrum.
    ''' </summary>
    Private Sub ChkBox_MultiEgy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBox_MultiEgy.CheckedChanged
        Dim tmp_str As String

        If ChkBox_MultiEgy.Checked = True Then
            save_typ += 1
        Else
            save_typ -= 1
        End If

        If Me.ChkBox_InpTrg1.Checked = True Then            ' input trigger
            MultiLoad.Enabled = False
            tmp_str = "Active- and idle times are defined by input-trigger only!"
            If MULTI_DAQ = False Then
                Calc_Mem_Space()
            End If
        ElseIf Me.ChkBox_InpTrg2.Checked = True Then
            MultiLoad.Enabled = CBool(save_typ)
            tmp_str = "Idle-times of protocol-file are ignored!"
        Else
            MultiLoad.Enabled = CBool(save_typ)
            tmp_str = "Active- and idle times are defined by protocol-file only!"
        End If
        ToolTip1.SetToolTip(Me.lbl_MultiFile, tmp_str)

        txt_Multi1.Enabled = CBool(save_typ)
        txt_Multi2.Enabled = CBool(save_typ)
        lbl_MultiFile.Enabled = CBool(save_typ)
    End Sub

    ''' <summary>
    ''' Tooltips are set again on every paint of the tab; each call replaces the same text.
    ''' </summary>
    Private Sub TabMux_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabMux.Paint
        ToolTip1.SetToolTip(Label3, "Active time periode for 1st detector")
        ToolTip1.SetToolTip(Label4, "Active time periode for 2nd detector")
        ToolTip1.SetToolTip(lbl_muxtime1, "Active time periode for 1st detector")
        ToolTip1.SetToolTip(lbl_muxtime2, "Active time periode for 2nd detector")
        ToolTip1.SetToolTip(HSc_Det1, "Active time periode for 1st detector")
        ToolTip1.SetToolTip(HSc_Det2, "Active time periode for 2nd detector")
        ToolTip1.SetToolTip(lbl_mux_act1, "Integral active time for 1st detector")
        ToolTip1.SetToolTip(lbl_mux_act2, "Integral active time for 2nd detector")
    End Sub

    Private Sub TabDAQ_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabDAQ.Paint
        ToolTip1.SetToolTip(cmb_stop_cond, "Select the corresponding Stop-Condition")
        ToolTip1.SetToolTip(txt_preset, "Input value for Stop-Condition (use Tab for validation!)")
        ToolTip1.SetToolTip(ChkBox_InpTrg1, "DAQ active as long as the trigger signal is high (level sensitive)")
        ToolTip1.SetToolTip(ChkBox_InpTrg2, "DAQ is only started with input-trigger; ends with a defined pre-set, resp. Stop-Condition")
        ToolTip1.SetToolTip(ChkBox_OutTrg, "Generates an output-trigger signal at the end of an acquisition")
    End Sub

    Private Sub TabBins_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabBins.Paint
        ToolTip1.SetToolTip(GBox_DetEgyBin, "Digitizing of Energy Spectrum")
        ToolTip1.SetToolTip(GBox_DetPosBin, "Digitizing of Position Spectrum")
        ToolTip1.SetToolTip(RB_Egy512, "Binning energy into 512 digital channels")
        ToolTip1.SetToolTip(RB_Egy1k, "Binning energy into 1024 digital channels")
        ToolTip1.SetToolTip(RB_Egy2k, "Binning energy into 2048 digital channels")
        ToolTip1.SetToolTip(RB_Egy4k, "Binning energy into 4096 digital channels")
        ToolTip1.SetToolTip(RB_Pos512, "Binning position into 512 digital channels")
        ToolTip1.SetToolTip(RB_Pos1k, "Binning position into 1024 digital channels")
        ToolTip1.SetToolTip(RB_Pos2k, "Binning position into 2048 digital channels")
        ToolTip1.SetToolTip(RB_Pos4k, "Binning position into 4096 digital channels")
    End Sub

    Private Sub TabTrigger_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabTrigger.Paint
        ToolTip1.SetToolTip(RB_InpLog1, "DAQ is started on the falling edge of trigger-input signal")
        ToolTip1.SetToolTip(RB_InpLog2, "DAQ is started on the rising edge of trigger-input signal")
        ToolTip1.SetToolTip(RB_InpLog3, "DAQ is stopped on the falling edge of trigger-input signal")
        ToolTip1.SetToolTip(RB_InpLog4, "DAQ is stopped on the rising edge of trigger-input signal")
        ToolTip1.SetToolTip(RB_OutLog1, "Output-trigger produces a rising edge with the end of a DAQ")
        ToolTip1.SetToolTip(RB_OutLog2, "Output-trigger produces a falling edge with the end of a DAQ")
    End Sub

    Private Sub TabMulti_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabMulti.Paint
        ToolTip1.SetToolTip(GroupBox5, "Automated series of pre-programmed DAQs")
        ToolTip1.SetToolTip(Label1, "To enable automated series of DAQs click on one of the check boxes below")
        ToolTip1.SetToolTip(ChkBox_MultiPos, "Only data from Position-Spectrum will be saved!")
        ToolTip1.SetToolTip(ChkBox_MultiEgy, "Only data from Energy-Spectrum will be saved!")
        ToolTip1.SetToolTip(Label2, "Protocol-File contains information for each single measurement")
        ToolTip1.SetToolTip(lbl_MultiFile, "File-Name of protocol for pre-programmed DAQs")
        ToolTip1.SetToolTip(MultiLoad, "Import Protocol-File for pre-programmed DAQs")
        ToolTip1.SetToolTip(lbl_Multi1, "Number of first acquisition within the protocol")
        ToolTip1.SetToolTip(lbl_Multi2, "Number of last acquisition within the protocol")
        ToolTip1.SetToolTip(txt_Multi1, "First acquisition within the protocol (minimum=1)")
        ToolTip1.SetToolTip(txt_Multi2, "Last acquisition within the protocol (maximum=100)")
    End Sub

    ''' <summary>
    ''' Closes the dialog with OK once the preset is numeric and, for a series, Check_Multi passes.
    ''' Accept_Param runs before Check_Multi, so the shared settings are already written even when
    ''' Check_Multi returns False and the dialog stays open.
    ''' </summary>
    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click

        ' A preset that is not a number is refused, and no setting is taken from the dialog.
        If Not IsNumeric(txt_preset.Text) Then
            MsgBox("Pre-Set Value not defined!", 0 + MsgBoxStyle.Exclamation, " Invalid Parameter")
            Exit Sub
        End If
        Accept_Param()
        If ChkBox_MultiPos.Checked = True Or ChkBox_MultiEgy.Checked = True Then
            If Not Me.Check_Multi Then Exit Sub
        End If

        Dim m_tmp As Byte
        ' psd_changed is set when the active detectors differ from the mask recorded in Load.
        psd_changed = False
        If mux_psd1_active > 0 Then m_tmp = m_tmp Or 1
        If mux_psd2_active > 0 Then m_tmp = m_tmp Or 2
        If m_tmp <> det_selector Then psd_changed = True
        ' OK clears daq_saved; Cancel sets it True instead.
        daq_saved = False

        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        ' Cancel does not undo values that the slider and bin handlers have already written to
        ' shared state.
        daq_saved = True
        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' Selecting the whole text on focus lets the next digits typed replace the preset.
    ''' </summary>
    Private Sub txt_preset_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_preset.GotFocus
        txt_preset.SelectionStart = 0
        txt_preset.SelectionLength = txt_preset.Text.Length
    End Sub

    '*************************************************************************
    '* numeric input only, [TAB] keypress => focus button next
    '*************************************************************************
    Private Sub txt_preset_KeyPress(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                   Handles txt_preset.KeyPress

        Dim tablength As Integer
        ' Backspace (8) always passes, so digits can be deleted even at full length.
        If Asc(e.KeyChar) <> 8 Then
            ' Tab (9) and Enter (13) move focus to OK. The digit test below then suppresses them,
            ' and leaving the box runs txt_preset_Validating.
            If Asc(e.KeyChar) = 9 Or Asc(e.KeyChar) = 13 Then
                Me.Button_Ok.Focus()

            End If

            If Asc(e.KeyChar) < 48 Or Asc(e.KeyChar) > 57 Then
                e.Handled = True
            End If

            ' Once ten characters are present, further digits are refused, so at most ten digits
            ' can be typed.
            tablength = Me.txt_preset.Text.Length
            If tablength > 9 Then e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Updates the formatted preview after each key; non-numeric text, such as pasted text, shows
    ''' "not defined".
    ''' </summary>
    Private Sub txt_preset_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_preset.KeyUp
        If IsNumeric(Me.txt_preset.Text) Then
            Me.lbl_preset.Text = "Pre-Set Value: " & Format(CDbl(Me.txt_preset.Text), " ##,###,###,##0")
        Else
            Me.lbl_preset.Text = "Pre-Set Value: not defined"
        End If

    End Sub

    ''' <summary>
    ''' Corrects the preset when focus leaves the box, using the rules of the selected stop
    ''' condition. e.Cancel is never set, so focus always moves on, and out-of-range values are
    ''' replaced rather than held.
    ''' </summary>
    Private Sub txt_preset_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txt_preset.Validating
        Dim textstr As String
        Dim tex_length As Integer
        Dim cnt_tmp As Double
        If IsNumeric(Me.txt_preset.Text) Then
            textstr = Me.txt_preset.Text
            ' cnt_tmp is read only once, so every later check tests the typed number, and the last
            ' check that matches decides the final text.
            cnt_tmp = CDbl(Me.txt_preset.Text)
            If Me.cmb_stop_cond.SelectedIndex < 2 Then
                tex_length = Me.txt_preset.Text.Length
                ' A time preset below 1 falls back to the stored StopTime.
                If textstr = " " Or cnt_tmp < 1 Or tex_length < 1 Then
                    Me.txt_preset.Text = Convert.ToString(StopTime)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(Basic_Routines.StopTime, " ##,###,###,##0")
                End If
                ' Time presets above MAX_TIME are cut to MAX_TIME.
                If cnt_tmp > MAX_TIME Then
                    Me.txt_preset.Text = Convert.ToString(MAX_TIME)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(MAX_TIME, " ##,###,###,##0")
                End If
                If (cnt_tmp - MAX_TIME) > 0 Then
                    Me.txt_preset.Text = Convert.ToString(MAX_TIME)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(MAX_TIME, " ##,###,###,##0")

                End If
                If cnt_tmp < 1 Then
                    Me.txt_preset.Text = Convert.ToString(StopTime)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(StopTime, " ##,###,###,##0")
                End If
                ' The preset times (repeat_no + 1) must stay within the ceiling. For example,
                ' repeat_no 1 with 9,000,000 gives 18,000,000, so the value is reset to
                ' 8,640,000.
                If cnt_tmp * (repeat_no + 1) > MAX_TIME Then
                    Beep()
                    Me.txt_preset.Text = Convert.ToString(CUInt(MAX_TIME \ (repeat_no + 1)))
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(CUInt(MAX_TIME \ (repeat_no + 1)), " ##,###,###,##0")
                End If

            ElseIf cmb_stop_cond.SelectedIndex = 2 Then
                ' Energy-count presets follow the same rules with MAX_COUNTS and fall back to
                ' EgyStopCts.
                tex_length = Me.txt_preset.Text.Length
                If textstr = " " Or cnt_tmp < 1 Or tex_length < 1 Then
                    Me.txt_preset.Text = Convert.ToString(EgyStopCts)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(Basic_Routines.EgyStopCts, " ##,###,###,##0")
                End If
                If cnt_tmp > MAX_COUNTS Then
                    Me.txt_preset.Text = Convert.ToString(MAX_COUNTS)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(MAX_COUNTS, " ##,###,###,##0")
                End If
                If (cnt_tmp - MAX_COUNTS) > 0 Then
                    Me.txt_preset.Text = Convert.ToString(MAX_COUNTS)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(MAX_COUNTS, " ##,###,###,##0")
                End If
                ' As for times, the preset times repeat_no + 1 must stay within MAX_COUNTS;
                ' integer division gives the largest value allowed.
                If cnt_tmp * (repeat_no + 1) > MAX_COUNTS Then
                    Beep()
                    Me.txt_preset.Text = Convert.ToString(CUInt(MAX_COUNTS \ (repeat_no + 1)))
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(CUInt(MAX_COUNTS \ (repeat_no + 1)), " ##,###,###,##0")
                End If
            ElseIf cmb_stop_cond.SelectedIndex = 3 Then
                ' Position-count presets use MAX_COUNTS and fall back to PosStopCts.
                tex_length = Me.txt_preset.Text.Length
                If textstr = " " Or cnt_tmp < 1 Or tex_length < 1 Then
                    Me.txt_preset.Text = Convert.ToString(PosStopCts)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(Basic_Routines.PosStopCts, " ##,###,###,##0")
                End If
                If cnt_tmp > MAX_COUNTS Then
                    Me.txt_preset.Text = Convert.ToString(MAX_COUNTS)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(MAX_COUNTS, " ##,###,###,##0")
                End If
                If (cnt_tmp - MAX_COUNTS) > 0 Then
                    Me.txt_preset.Text = Convert.ToString(MAX_COUNTS)
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(MAX_COUNTS, " ##,###,###,##0")
                End If
                If (cnt_tmp * (repeat_no + 1)) > MAX_COUNTS Then
                    Beep()
                    Me.txt_preset.Text = Convert.ToString(CUInt(MAX_COUNTS \ (repeat_no + 1)))
                    Me.lbl_preset.Text = "Pre-Set Value: " + Format(CUInt(MAX_COUNTS \ (repeat_no + 1)), " ##,###,###,##0")
                End If

            End If
        End If

    End Sub
End Class
