' Drives a USB-connected acquisition device from the main MDI window: it starts, restarts and
' aborts acquisitions, pushes trigger, stop and detector settings, and runs the interactive
' editing of the discriminator limits. A start goes DAQ_Start, then Check4Save, then DAQ_Restart,
' which calls Set_DAQ_Para; that in turn calls Save_Stop_Para and Set_Detector once per selected
' detector. Shared module state such as daq_status, DAQ_FLG, repeat_no, StopMode, TrigMode,
' EgyDiscrLims and child_property links these calls, and MenueItems_DaqStatus turns daq_status
' into menu and toolbar states. When DEV_FLG is False, the start and abort paths skip USB traffic
' and set daq_status directly. The file also draws the x-axis scale and parses comma-separated
' entries from the ini file.
Imports System.Runtime.InteropServices

Partial Module Basic_Routines

    ''' <summary>
    ''' Stops the refresh timer while the modal question is open and restarts it at the end whatever
    ''' the answer. With DEV_FLG, MULTI_DAQ is cleared only if the device reply is not USBMsg_NoHW.
    ''' </summary>
    Public Sub Multi_DAQ_Stop()
        Dim Stop_STR As String

        MdiMain.Timer_Refresh.Enabled = False

        Stop_STR = "Abort Multi-DAQ measurement?" & vbCrLf
        Stop_STR = Stop_STR & "Continue will not be possible!"
        ' vbDefaultButton2 makes No the default, so pressing Enter does not abort.
        If vbYes = MsgBox(Stop_STR, vbDefaultButton2 + vbQuestion + vbYesNo, " Stop Multiple Measurements") Then
            If DEV_FLG Then
                If Not USB_Ctrl_Trans("400110EF05FA00") = USBMsg_NoHW Then
                    If MULTI_DAQ Then
                        MULTI_DAQ = False
                        MenueItems_MultiDaq()
                    End If
                End If
            Else
                ' Status 2 has bit 0 clear and hits the "Case 2, 18" branch in
                ' MenueItems_DaqStatus, so DAQ_FLG becomes False and Continue is offered.
                daq_status = 2
            End If
        End If

        MenueItems_DaqStatus()
        MdiMain.Timer_Refresh.Enabled = True

    End Sub

    ''' <summary>
    ''' Waits until the wall clock passes DLY milliseconds from now, calling DoEvents on each pass,
    ''' so UI events and timer handlers can run re-entrantly during the wait. The stopwatch and the
    ''' time counter only count distinct millisecond readings and have no effect on when the loop
    ''' ends. Because the test is at the bottom, the body runs at least once even for DLY of 0 or
    ''' less.
    ''' </summary>
    Public Sub Delay(ByVal DLY As Integer)
        Dim DL As Long
        Dim watch As System.Diagnostics.Stopwatch
        Dim time As Long
        Dim dayline As DateTime
        Dim last_time As Long

        watch = New System.Diagnostics.Stopwatch
        ' The deadline is based on Now, so changing the system clock during the wait lengthens or
        ' shortens it.
        dayline = Now.AddMilliseconds(DLY)
        watch.Start()

        last_time = 0
        time = 0
        Do
            Application.DoEvents()
            If watch.ElapsedMilliseconds <> last_time Then
                time = time + 1
                last_time = watch.ElapsedMilliseconds
            End If
            DL = DateTime.Compare(Now, dayline)
        Loop While DL <= 0
        watch.Stop()
        watch = Nothing

    End Sub

    ''' <summary>
    ''' Sends the stop time as 6 hex digits and both stop counts as 8 hex digits each. For example,
    ''' StopTime 300 becomes "12C", padded to "00012C". PadLeft never truncates, so larger values
    ''' send more digits.
    ''' </summary>
    Private Sub Save_Stop_Para()
        Dim hex_str As String
        Dim ini_file As String

        ini_file = ini_path & INI_NAME
        hex_str = Hex(StopTime).PadLeft(6, "0")
        USB_Ctrl_Trans("4004A05F01FE03", hex_str)
        hex_str = Hex(EgyStopCts).PadLeft(8, "0")
        USB_Ctrl_Trans("4004A15E01FE04", hex_str)
        hex_str = Hex(PosStopCts).PadLeft(8, "0")
        USB_Ctrl_Trans("4004A25D01FE04", hex_str)
        If DEV_FLG Then
            WritePrivateProfileString("APPLICATION", "StopTime", StopTime.ToString, ini_file)
            ' Both counts share one key as "energy,position", the layout that the ini readers
            ' split on commas.
            WritePrivateProfileString("APPLICATION", "stopcounts", EgyStopCts.ToString & "," & PosStopCts.ToString, ini_file)
            ' StopMode is written only when positive, so 0 leaves the earlier ini value in place.
            If StopMode > 0 Then
                WritePrivateProfileString("APPLICATION", "StopMode", StopMode.ToString, ini_file)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts as a small state machine driven by mode: DISCR enters limit editing with EgyDiscrLims
    ''' as the working copy, ESC discards the edits, and 10 commits changed limits to the device.
    ''' fac converts energy bins into device units. For example, EgyBins 1024 gives fac 16, so a
    ''' limit at bin 100 is sent as Hex(1600), padded to "0640".
    ''' </summary>
    Public Sub Discr_Limits(ByVal mode As Byte)
        Dim hex_str As String
        Dim fac As Integer
        Dim divider As Double

        divider = 16384

        ' If EgyBins is 0, the division yields Infinity and CInt throws OverflowException.
        fac = CInt(divider / EgyBins)
        Select Case mode
            ' The bars are erased before the limits are restored, because EgyBars_Clear draws at
            ' the positions still held in EgyDiscrLims, which are the edited ones.
            Case ESC
                MdiMain.Cursor = Cursors.Default
                If mux_psd1_active > 0 Then
                    EgyBars_Clear(1)
                End If
                If mux_psd2_active > 0 Then
                    EgyBars_Clear(3)
                End If
                mouse_action = SET_ZOOM
                ' EgyDiscrLims(1..2) belong to child 1 and EgyDiscrLims(3..4) to child 3.
                ' EgyBars_Clear(idx) reads elements idx and idx+1, which is why the child indexes
                ' are 1 and 3.
                EgyDiscrLims(1) = child_property(1).lo_limit
                EgyDiscrLims(2) = child_property(1).up_limit
                If MUX_FLG Then
                    EgyDiscrLims(3) = child_property(3).lo_limit
                    EgyDiscrLims(4) = child_property(3).up_limit
                End If
                If MdiMain.TSM_Acqu_RestartButton.Checked Then
                    MdiMain.TSB_Restart.Visible = True
                End If

            Case DISCR  ' start setting limits
                If MdiMain.TSM_Acqu_RestartButton.Checked Then
                    MdiMain.TSB_Restart.Visible = False
                End If
                MdiMain.TSB_SetDisc.Visible = True
                MdiMain.TSB_EscDisc.Visible = True

                ' fade options temporarily
                MdiMain.TSMI_Acquire.Enabled = False
                MdiMain.TSB_DAQStart.Enabled = False
                MdiMain.TSB_DAQRepeat.Enabled = False
                MdiMain.TSB_DAQPause.Enabled = False
                MdiMain.TSB_Marker.Enabled = False
                MdiMain.TSMI_Settings.Enabled = False
                MdiMain.TSB_Set_Measurement.Enabled = False
                MdiMain.TSMI_Tools.Enabled = False
                MdiMain.TSM_Acqu_RestartButton.Enabled = False
                MdiMain.TSM_Disp_Markers.Enabled = False

                EgyDiscrLims(1) = child_property(1).lo_limit
                EgyDiscrLims(2) = child_property(1).up_limit
                If MUX_FLG Then
                    EgyDiscrLims(3) = child_property(3).lo_limit
                    EgyDiscrLims(4) = child_property(3).up_limit
                End If
                If MUX_FLG And mux_psd2_active > 0 Then
                    ' A detector's plot window is created on demand if it does not exist yet, and
                    ' its energy-display toggle is disabled.
                    If Not graphs(3).PB_Plot.Created Then
                        Child_Init(3)
                        Show_ChildInfo(3)
                        child_property(3).data_typ = 3
                        MdiMain.TSM_ShowEnergy.Enabled = False
                    End If
                    graphs(3).Focus()
                End If

                ' graphs(1) gets focus after graphs(3), so detector 1's window is the active one
                ' when both are shown.
                If mux_psd1_active > 0 Then
                    If Not graphs(1).PB_Plot.Created Then
                        Child_Init(1)
                        Show_ChildInfo(1)
                        child_property(1).data_typ = 1
                        MdiMain.TSM_ShowEnergy.Enabled = False
                    End If
                    graphs(1).Focus()
                End If
                mouse_action = SET_LIM
                If mux_psd1_active > 0 Then Plot_Child_Only(1)
                If mux_psd2_active > 0 Then Plot_Child_Only(3)
                ' Only mode DISCR leaves here. Every other mode falls through to the code below that
                ' restores the toolbar and menus.
                Exit Sub

            ' Each limit is sent only if it differs from the stored value. The detector is
            ' selected with SEL_DET1 or SEL_DET2 first because the same limit commands serve both
            ' detectors.
            Case 10 ' limits setting finished
                MdiMain.Cursor = Cursors.Default

                ' if changed send to device
                If child_property(1).lo_limit <> EgyDiscrLims(1) Then
                    child_property(1).lo_limit = EgyDiscrLims(1)
                    USB_Ctrl_Trans(SEL_DET1)
                    hex_str = Hex(fac * child_property(1).lo_limit).PadLeft(4, "0")
                    USB_Ctrl_Trans("400440BF02FD02", hex_str)
                End If
                If child_property(1).up_limit <> EgyDiscrLims(2) Then
                    child_property(1).up_limit = EgyDiscrLims(2)
                    USB_Ctrl_Trans(SEL_DET1)
                    hex_str = Hex(fac * child_property(1).up_limit).PadLeft(4, "0")
                    USB_Ctrl_Trans("400440BF01FE02", hex_str)
                End If

                If MUX_FLG Then
                    If child_property(3).lo_limit <> EgyDiscrLims(3) Then
                        child_property(3).lo_limit = EgyDiscrLims(3)
                        USB_Ctrl_Trans(SEL_DET2)
                        hex_str = Hex(fac * child_property(3).lo_limit).PadLeft(4, "0")
                        USB_Ctrl_Trans("400440BF02FD02", hex_str)
                    End If
                    If child_property(3).up_limit <> EgyDiscrLims(4) Then
                        child_property(3).up_limit = EgyDiscrLims(4)
                        USB_Ctrl_Trans(SEL_DET2)
                        hex_str = Hex(fac * child_property(3).up_limit).PadLeft(4, "0")
                        USB_Ctrl_Trans("400440BF01FE02", hex_str)
                    End If
                End If
                ' The bars are cleared using the committed values, which now equal EgyDiscrLims.
                If mux_psd1_active > 0 Then EgyBars_Clear(1)
                If mux_psd2_active > 0 Then EgyBars_Clear(3)

                If MdiMain.TSM_Acqu_RestartButton.Checked Then
                    MdiMain.TSB_Restart.Visible = True
                End If

        End Select
        ' Shared tail for ESC, 10 and any other mode value: it restores zoom mouse handling and
        ' re-enables everything that DISCR disabled.
        mouse_action = SET_ZOOM ' in acquisition
        MdiMain.TSB_SetDisc.Visible = False
        MdiMain.TSB_EscDisc.Visible = False
        MdiMain.TSMI_Acquire.Enabled = True
        MdiMain.TSB_DAQStart.Enabled = True
        MdiMain.TSB_DAQRepeat.Enabled = True
        MdiMain.TSB_DAQPause.Enabled = True
        MdiMain.TSB_Marker.Enabled = True
        MdiMain.TSMI_Settings.Enabled = True
        MdiMain.TSB_Set_Measurement.Enabled = True
        MdiMain.TSMI_Tools.Enabled = True
        MdiMain.TSM_Acqu_RestartButton.Enabled = True
        MdiMain.TSM_Disp_Markers.Enabled = True
    End Sub

    ''' <summary>
    ''' Draws tick marks and channel labels into the x-scale picture box, aiming for roughly one
    ''' tick per 50 pixels. For example, 1024 channels across 512 px give Scale 100, so i =
    ''' 100*CInt(1.5) = 200 (banker's rounding), and ticks fall at j = 199, 399, 599 and 799 up to
    ''' CInt(983.04). Each label is j plus min_chan.
    ''' </summary>
    Public Sub Draw_X_Scale(ByVal windx As Byte)
        Dim i, j, k As Integer
        Dim Scale As Integer
        Dim x_pos As Integer
        Dim y_pos As Integer
        Dim draw_one As String
        Dim x_txt_font As New Font("Arial", 8, FontStyle.Regular)
        Dim draw_pen As New Pen(Color.Black, 1)
        Dim x_graph As Control
        Dim Graph As Graphics
        Dim chan_min As Integer
        Dim chan_no As Integer


        If graphs(windx).WindowState = FormWindowState.Minimized Then Exit Sub
        chan_min = child_property(windx).min_chan
        chan_no = child_property(windx).max_chan - chan_min
        x_graph = graphs(windx).PB_x_scale
        Graph = x_graph.CreateGraphics()
        ' Refresh wipes the old ticks first. Drawing through CreateGraphics does not persist, so
        ' the next repaint of the box erases the scale until this sub runs again.
        x_graph.Refresh()

        Scale = CInt(chan_no / x_graph.Width * 50)
        Select Case Scale
            Case Is < 1
                i = 1
            Case Is < 10
                i = CInt(Scale + 0.5)
            Case Is < 100
                i = 10 * CInt(Scale / 10 + 0.5)
            Case Is < 1000
                i = 100 * CInt(Scale / 100 + 0.5)
            Case Is < 10000
                i = 1000 * CInt(Scale / 1000 + 0.5)
            ' A Scale of 10000 or more falls back to a step of 1.
            Case Else
                i = 1
        End Select

        k = i - 1
        y_pos = CInt(x_graph.Height / 2)
        ' Ticks start at i-1 and stop at 96% of the channel range, so the rightmost part of the
        ' axis has no label.
        For j = k To CInt(chan_no * 0.96) Step i
            x_pos = CInt(x_graph.Width / chan_no * j)
            draw_one = (j + chan_min).ToString
            Graph.DrawLine(draw_pen, x_pos, 0, x_pos, y_pos)
            Graph.DrawString(draw_one, x_txt_font, Brushes.Black, x_pos, CInt(y_pos / 4))
        Next j

        Graph.Dispose()
        x_txt_font.Dispose()
        draw_pen.Dispose()
    End Sub

    ''' <summary>
    ''' Erases the two limit bars of one detector by redrawing them in the background colour with a
    ''' GDI pen on the plot's HDC, after WinRescale sets up the channel coordinates. The old pen
    ''' must be selected back before DeleteObject, because a pen still selected into a DC cannot be
    ''' deleted. RestoreDC(-1) pops the most recently saved DC state and must run before ReleaseHdc.
    ''' </summary>
    Private Sub EgyBars_Clear(ByVal idx As Byte)
        Dim pnOld As Integer
        Dim pn As Integer
        Dim start_chan As Integer
        Dim end_chan As Integer
        Dim gh As Integer
        Dim gr As Graphics

        start_chan = child_property(idx).min_chan
        end_chan = child_property(idx).max_chan
        gr = graphs(idx).PB_Plot.CreateGraphics
        gh = gr.GetHdc.ToInt32()
        WinRescale(gh, idx, start_chan, end_chan)
        pn = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
        pnOld = SelectObject(gh, pn)
        MoveToEx(gh, EgyDiscrLims(idx), 0, Nothing)
        LineTo(gh, EgyDiscrLims(idx), GRAPH_MAX)
        MoveToEx(gh, EgyDiscrLims(idx + 1), 0, Nothing)
        LineTo(gh, EgyDiscrLims(idx + 1), GRAPH_MAX)
        SelectObject(gh, pnOld) ' massgeb. !
        DeleteObject(pn)
        RestoreDC(gh, -1)  ' !!
        gr.ReleaseHdc()
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Pushes the acquisition settings. The trigger mode, the detector-enable pair and (outside
    ''' multi-DAQ) the stop parameters are sent only on the first run, when repeat_no &lt; 1. The
    ''' time limit, the per-detector counts and the mode byte are sent on every call.
    ''' </summary>
    Public Sub Set_DAQ_Para()
        Dim PSD_STR As String
        Dim hex_str As String
        Dim ini_file As String
        Dim binary_str As String

        ini_file = ini_path & INI_NAME
        If repeat_no < 1 Then
            hex_str = Hex(TrigMode).PadLeft(2, "0")
            USB_Ctrl_Trans("4004807F01FE01", hex_str)
            If DEV_FLG Then
                WritePrivateProfileString("APPLICATION", "trigger", TrigMode.ToString, ini_file)
            End If
            hex_str = Hex(mux_psd1_active).PadLeft(2, "0")
            ' Without MUX, mux_psd2_active is forced to 0 globally, which also zeroes detector 2's
            ' share in Set_Detector.
            If Not MUX_FLG Then
                mux_psd2_active = 0
            End If
            hex_str = hex_str & Hex(mux_psd2_active).PadLeft(2, "0")
            USB_Ctrl_Trans("400410EF02FD02", hex_str)
            If Not MULTI_DAQ Then Save_Stop_Para()
        End If

        ' When trigger bits 0 and 1 are both set, MAX_TIME is sent and StopMode is ignored for the
        ' time limit.
        If ((TrigMode And 3) = 3) Then
            hex_str = Hex(MAX_TIME).PadLeft(8, "0")
            USB_Ctrl_Trans("400410EF01FE04", hex_str)
        Else
            If StopMode = 1 Then
                USB_Ctrl_Trans("4002807F01FE00")
                ' The limit grows with repeat_no, so each repeat gets a cumulative total. For
                ' example, StopTime 60 with repeat_no 2 gives 180, sent as "000000B4".
                hex_str = Hex(StopTime * (repeat_no + 1)).PadLeft(8, "0")
            ElseIf StopMode = 2 Then
                USB_Ctrl_Trans("4002807F02FD00")
                hex_str = Hex(StopTime * (repeat_no + 1)).PadLeft(8, "0")
            Else
                hex_str = Hex(MAX_TIME).PadLeft(8, "0")
            End If
            USB_Ctrl_Trans("400410EF01FE04", hex_str)
        End If

        PSD_STR = SEL_DET1

        If USB_Ctrl_Trans(PSD_STR) = USBMsg_Ok Then
            Set_Detector(0)
        End If
        If MUX_FLG Then
            PSD_STR = SEL_DET2
            If USB_Ctrl_Trans(PSD_STR) = USBMsg_Ok Then
                Set_Detector(1)
            End If
        End If

        If Not DEV_FLG Then
            ' CInt(False) is 0, so save_flag is stored as "0".
            WritePrivateProfileString("APPLICATION", "save_flag", CInt(False).ToString, ini_file)
        End If

        ' VB's True is -1, so a saved run adds 1. For example, save_typ 1 gives "3" when saved and
        ' "2" when not, followed by the StopMode digit.
        binary_str = Hex(save_typ * 2 - daq_saved) & Hex(StopMode)
        USB_Ctrl_Trans(SET_MODES, binary_str)
    End Sub

    ''' <summary>
    ''' Splits the energy or position stop count between detectors in proportion to fac, which is
    ''' the active flag times 10 times rate_intgr, and scales it by repeat_no+1. For example, with
    ''' both detectors active, EgyStopCts 1000 and repeat_no 0, each detector gets 500, sent as 12
    ''' hex digits "0000000001F4". A count is sent only for StopMode 3 (energy) or 4 (position) with
    ''' trigger bits 0 and 1 clear. Otherwise the fixed value "7FFFFFFFFFFF" is sent.
    ''' </summary>
    Private Sub Set_Detector(ByVal psd_idx As Byte)
        Dim hex_str As String
        Dim idx As Integer
        Dim divider As Double
        Dim new_stop As Long
        Dim fac(1) As Integer

        fac(0) = mux_psd1_active * 10 * rate_intgr
        fac(1) = mux_psd2_active * 10 * rate_intgr

        ' These two commands are sent only on the first run, not on repeats.
        If repeat_no < 1 Then
            USB_Ctrl_Trans("400140BF01FE00") ' energy reject on
            USB_Ctrl_Trans("400140BF02FD00") ' position reject on
        End If
        idx = psd_idx
        divider = fac(0) + fac(1)
        If StopMode = 3 And ((TrigMode And 3) = 0) Then ' energy
            new_stop = CLng(EgyStopCts * (fac(idx) / divider)) * (repeat_no + 1)
            hex_str = Hex(new_stop).PadLeft(12, "0")
        Else
            hex_str = "7FFFFFFFFFFF"
        End If
        USB_Ctrl_Trans("400420DF02FD06", hex_str)
        If StopMode = 4 And ((TrigMode And 3) = 0) Then ' position
            new_stop = CLng(PosStopCts * (fac(idx) / divider)) * (repeat_no + 1)
            hex_str = Hex(new_stop).PadLeft(12, "0")
        Else
            hex_str = "7FFFFFFFFFFF"
        End If
        USB_Ctrl_Trans("400420DF01FE06", hex_str)
    End Sub

    ''' <summary>
    ''' The refresh timer is paused while the save prompt is open, and the acquisition restarts only
    ''' if the data is saved or the user confirms.
    ''' </summary>
    Public Sub DAQ_Start()

        MdiMain.Timer_Refresh.Enabled = False
        If Check4Save("Start New DAQ") Then
            DAQ_Restart()
        End If
        MdiMain.Timer_Refresh.Enabled = True
    End Sub

    ''' <summary>
    ''' With DEV_FLG, the order is: send the first command, and on USBMsg_Ok reset repeat_no and
    ''' daq_saved and push all parameters; handle multi-DAQ; clear DAQ_OFL; send the start command
    ''' chosen by trigger bit 0; finally read the status back. The refresh timer is left disabled
    ''' here; DAQ_Start re-enables it afterwards.
    ''' </summary>
    Public Sub DAQ_Restart()
        Dim ret_val As String

        If DEV_FLG Then
            MdiMain.Timer_Refresh.Enabled = False
            ret_val = USB_Ctrl_Trans("400110EF03FC00")
            If ret_val = USBMsg_Ok Then
                repeat_no = 0
                daq_saved = False
                Call Set_DAQ_Para()
            End If

            If MULTI_DAQ Then
                ret_val = USB_Ctrl_Trans("400110EF05FA00")
                Call Init_Multi_DAQ()
                Call MenueItems_MultiDaq()
            End If

            DAQ_OFL = False

            If (TrigMode And 1) Then
                ret_val = USB_Ctrl_Trans("400110EF06F900")
            Else
                ret_val = USB_Ctrl_Trans("400110EF01FE00")
            End If

            ret_val = USB_Ctrl_Trans(GET_DAQ_STAT)
            If ret_val <> USBMsg_NoHW Then
                ' The reply is parsed as a base-16 byte, and a non-hex reply throws
                ' FormatException.
                daq_status = Convert.ToByte(ret_val, 16)
                Call ClearAllChilds()
            End If
        Else
            ' Status 1 has bit 0 set, which MenueItems_DaqStatus treats as running.
            daq_status = 1
            DAQ_FLG = True
            Call DummyData_Erase(1)
            Call DummyData_Erase(2)
            MenueItems_DaqStatus()
        End If
        MdiMain.TSB_DAQPause.Enabled = True
        MdiMain.TSB_DAQStart.Enabled = False
        Start_FLG = True
    End Sub

    ''' <summary>
    ''' Returns the cnt-th comma-separated field of an ini value. Fields before the last keep their
    ''' trailing comma: for "a,b,c" with cnt 2, the result is "b,". A missing key returns the
    ''' default text "notFound" for cnt 1.
    ''' </summary>
    Public Function Get_File_Path(ByVal ini_path_name As String, ByVal cnt As Integer, ByVal applic As String, ByVal KeyName As String) As String
        Dim tmp_str As String
        Dim ret_val As Integer
        Dim ch_pos As Integer
        Dim start_pos As Integer = 1
        Dim k As Integer

        tmp_str = Space(255)
        Get_File_Path = String.Empty
        ret_val = GetPrivateProfileString(applic, KeyName, "notFound", tmp_str, tmp_str.Length, ini_path_name)
        For k = 1 To cnt
            If ret_val > 255 Then Exit For
            ch_pos = InStr(start_pos, tmp_str, ",")
            ' With no comma left, ch_pos becomes the value length, so Mid takes the rest of the
            ' value.
            If ch_pos = 0 Then ch_pos = ret_val
            Get_File_Path = Mid(tmp_str, start_pos, ch_pos - start_pos + 1)
            start_pos = ch_pos + 1
        Next k

        ' k stays below cnt+1 only after the early Exit For, and then an empty string is returned.
        If (k < cnt + 1) Then Get_File_Path = String.Empty

    End Function

    ''' <summary>
    ''' Maps daq_status to menu and toolbar states. 0 means idle, with only Start enabled. Bit 0 set
    ''' means running. Of the other values, 2 and 18 allow Continue and 4, 8, 20 and 24 allow
    ''' Repeat; any other value enables Start only when DAQ_OFL is set.
    ''' </summary>
    Public Sub MenueItems_DaqStatus()
        Dim Repeat_Status As Boolean
        Dim Continue_Status As Boolean
        Dim idx As Byte

        If daq_status = 0 Then
            MdiMain.TSM_Acqu_Break.Enabled = False
            MdiMain.TSM_Acqu_Repeat.Enabled = False
            MdiMain.TSM_Acqu_Cont.Enabled = False
            MdiMain.TSM_Acqu_Start.Enabled = True
            MdiMain.TSB_DAQPause.Enabled = False
            MdiMain.TSB_DAQRepeat.Enabled = False

            MdiMain.TSB_DAQStart.ToolTipText = "Start new acquisition"
            MdiMain.TSB_DAQStart.Enabled = True
            ' This early exit also skips the Save and Print update below.
            Exit Sub
        Else
            If ((daq_status And 1) = 1) Then
                DAQ_FLG = True
            Else
                DAQ_FLG = False
                Select Case daq_status
                    Case 2, 18
                        Continue_Status = True
                    Case 4, 8, 20, 24
                        Repeat_Status = True
                End Select
            End If
            If Continue_Status Then
                MdiMain.TSB_DAQStart.ToolTipText = "Continue current acquisition"

            End If
            If Repeat_Status Then
                MdiMain.TSB_DAQStart.ToolTipText = "Start new acquisition"

            End If

            MdiMain.TSM_Acqu_Break.Enabled = DAQ_FLG
            MdiMain.TSM_Acqu_Start.Enabled = Repeat_Status Or Continue_Status Or DAQ_OFL
            MdiMain.TSM_Acqu_Repeat.Enabled = Repeat_Status
            MdiMain.TSM_Acqu_Cont.Enabled = Continue_Status
            MdiMain.TSB_DAQStart.Enabled = Continue_Status Or Repeat_Status Or DAQ_OFL
            MdiMain.TSB_DAQPause.Enabled = DAQ_FLG
            ' The Start button's Checked state is the inverse of its Enabled state, and Pause's
            ' Checked is the inverse of DAQ_FLG.
            MdiMain.TSB_DAQStart.Checked = (Not (Continue_Status Or Repeat_Status Or DAQ_OFL))
            MdiMain.TSB_DAQPause.Checked = Not DAQ_FLG
            MdiMain.TSB_DAQRepeat.Enabled = Repeat_Status
        End If
        If WIN_FLG Then
            ' Requires an active MDI child whose Tag converts to a Byte index into child_property.
            idx = CByte(MdiMain.ActiveMdiChild.Tag)
            ' Dynamic children cannot be saved or printed while running. Among static children,
            ' only index 0 gets Save enabled.
            If child_property(idx).Dyn_Flg Then
                MdiMain.TSB_Save.Enabled = Not DAQ_FLG
                MdiMain.TSM_FileSaveAs.Enabled = Not DAQ_FLG
                MdiMain.TSB_Print.Enabled = Not DAQ_FLG
                MdiMain.TSM_FilePrint.Enabled = Not DAQ_FLG
            Else
                If idx = 0 Then
                    MdiMain.TSB_Save.Enabled = True
                    MdiMain.TSM_FileSaveAs.Enabled = True
                End If
                MdiMain.TSB_Print.Enabled = True
                MdiMain.TSM_FilePrint.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads an integer from an ini entry. With cnt &gt; 0 it takes the cnt-th comma-separated
    ''' field and checks it against min_val..max_val; with cnt 0 it converts the whole value with
    ''' CInt and skips the range check. A missing key, an empty value or an out-of-range field shows
    ''' an error box and returns 0. For example, "12,34" with cnt 2 returns 34.
    ''' </summary>
    Public Function Get_ini_Para(ByVal ini_path_name As String, ByVal cnt As Integer, ByVal applic As String, ByVal KeyName As String, ByVal max_val As Long, ByVal min_val As Integer) As Integer
        Dim ret_val As Integer
        Dim tmp As Integer
        Dim tmp_str As String
        Dim ch_pos As Integer
        Dim start_pos As Integer = 1
        Dim k As Integer
        Dim err_msg As String


        Get_ini_Para = 0
        tmp_str = String.Empty
        tmp_str = Space(255)
        Try
            ' Equal limits return 0 without reading the file.
            If min_val = max_val Then
                KeyName = Mid(tmp_str, 1, ret_val)
                Get_ini_Para = 0
                Exit Function
            End If
            ret_val = GetPrivateProfileString(applic, KeyName, "notFound", tmp_str, tmp_str.Length, ini_path_name)
            If Mid(tmp_str, 1, 8) = "notFound" Then
                GoTo mismatch
            End If
            If ret_val > 0 Then
                If cnt > 0 Then
                    For k = 1 To cnt
                        If start_pos > 255 Then Exit For
                        ch_pos = InStr(start_pos, tmp_str, ",")
                        If ch_pos = 0 Then ch_pos = tmp_str.Length
                        ' Val reads only the leading number, so the padding left in the
                        ' 255-character buffer after the last field is ignored.
                        tmp = CInt(Val(Mid(tmp_str, start_pos, ch_pos - start_pos)))
                        start_pos = ch_pos + 1
                    Next k

                    ' k stays below cnt+1 only after the early Exit For, and the field is then
                    ' treated as 0.
                    If k < cnt + 1 Then tmp = 0
                    If tmp < min_val Or tmp > max_val Then
                        GoTo mismatch
                    Else
                        Get_ini_Para = tmp

                        Exit Function
                    End If
                Else
                    Get_ini_Para = CInt(tmp_str)
                    Exit Function
                End If
            Else
                GoTo mismatch
            End If

        Catch ex As Exception
            ' Any exception, such as a non-numeric value with cnt 0, shows its message and then
            ' End terminates the whole application.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, " Exceptional Error in 'Get_Ini'")
            End
        End Try

' The message shows the last parsed value, or 0 if none was parsed, and the function still returns
' 0.
mismatch:
        Beep()
        err_msg = "Invalid or missing entry in Phoenix.ini" & vbCrLf
        err_msg = err_msg & "Topic: [" & applic & "] " & vbCrLf
        err_msg = err_msg & "Key: " & KeyName & "=" & tmp.ToString & vbCrLf
        MsgBox(err_msg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, " Initialization Error")
    End Function

    ''' <summary>
    ''' Returns True without asking when the data is already saved. Otherwise No is the default
    ''' button.
    ''' </summary>
    Public Function Check4Save(ByVal txt As String) As Boolean

        If daq_saved Then
            Check4Save = True
        Else
            txt = txt & " without saving data?" & vbCrLf
            Select Case MsgBox(txt, vbDefaultButton2 + vbQuestion + vbYesNo, " Save Data")
                Case vbYes
                    Check4Save = True
                Case vbNo
                    Check4Save = False
            End Select
        End If
    End Function

    ''' <summary>
    ''' Scans channels min_chan..max_chan of the data set chosen by Zoom_Idx. max_y ends as the peak
    ''' count, or 0 when no channel is positive. sum adds min_y once per channel: counts 5, 7 and 2
    ''' with min_y 1 give a sum of 17 and a max_y of 7.
    ''' </summary>
    Public Sub Zoom_Data(ByVal new_idx As Byte)
        Dim idx As Byte
        Dim chan_max As Integer
        Dim chan_min As Integer
        Dim i As Integer
        Dim temp As Double
        Dim sum As Double

        chan_max = child_property(new_idx).max_chan
        chan_min = child_property(new_idx).min_chan
        idx = child_property(new_idx).Zoom_Idx
        child_property(new_idx).max_y = 1
        For i = chan_min To chan_max
            If raw_data(idx)(i) > temp Then
                temp = raw_data(idx)(i)
            End If
            sum = sum + (raw_data(idx)(i) + child_property(new_idx).min_y)
        Next i
        child_property(new_idx).max_y = CInt(temp)
        child_property(new_idx).sum_cts = CSng(sum)
    End Sub

End Module
