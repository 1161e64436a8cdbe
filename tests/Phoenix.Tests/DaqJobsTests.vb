Imports System.Reflection
Imports Phoenix

''' <summary>
''' Phoenix's acquisition, settings, high-voltage, discriminator, firmware and hardware jobs,
''' run through MdiMain's own menu items and toolbar buttons, with the simulated board or in
''' DEMO mode.
''' </summary>
<Collection("UI")>
Public Class DaqJobsTests

    ''' <summary>Leaves the board idle (its restart command) for the next test, and closes.</summary>
    Private Shared Sub CloseIdle(ByVal main As MdiMain)
        ' This goes out while the window and its board connection are still open, so the shared
        ' simulated board is left idle for the next test.
        USB_Ctrl_Trans("400110EF03FC00")
        PhoenixApp.Close(main)
    End Sub

    Private Shared Function Egy1Sum() As Long
        ' Element 0 is skipped because spectra start at channel 1. The sum is taken as Long so
        ' that large spectra cannot overflow an Integer.
        Return raw_data(1).Skip(1).Sum(Function(v) CLng(v))
    End Function

    <Fact>
    Public Sub Acquisition_starts_pauses_continues_and_ends_at_its_preset()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       ' StopMode 1 with StopTime 2 means a 2 s real-time preset. daq_saved = True
                       ' keeps the "unsaved data" question from stopping the start.
                       StopMode = 1 : StopTime = 2 : TrigMode = 0 : daq_saved = True
                       main.TSB_DAQStart.PerformClick()
                       ' daq_status 1 means running, and the test also waits for the first counts.
                       ' The status bar text is the failure message.
                       Assert.True(Ui.Pump(1500, Function() daq_status = 1 AndAlso Egy1Sum() > 0), main.TSS_lbl_info.Text)
                       main.TSB_DAQPause.PerformClick()
                       ' daq_status 2 is paused. The extra 300 ms lets the last transfer settle
                       ' before the paused count is taken.
                       Assert.True(Ui.Pump(1000, Function() daq_status = 2), CStr(daq_status))
                       Ui.Pump(300)
                       Dim paused = child_property(1).sum_cts
                       main.TSM_Acqu_Cont.PerformClick()
                       ' Continue must carry the run to its 2 s preset, ending with daq_status 4
                       ' and more counts than at the pause.
                       Assert.True(Ui.Pump(4000, Function() main.TSS_lbl_info.Text.Contains("Measurement finished by: Real-Time")), main.TSS_lbl_info.Text)
                       Assert.True(child_property(1).sum_cts > paused)
                       Assert.Equal(4, CInt(daq_status))
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Online_data_counts_grow_while_the_dialog_is_open()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       ' A 60 s preset keeps the acquisition running while the dialog is polled
                       ' twice, 1.5 s apart.
                       StopMode = 1 : StopTime = 60 : TrigMode = 0 : daq_saved = True
                       main.TSB_DAQStart.PerformClick()
                       Dim counts As New List(Of String)
                       ' OnDialog registers this action before the click, because the click
                       ' returns only after the dialog has closed.
                       OnDialog(Of OnlineData)(Sub(d)
                                                   For n = 1 To 2
                                                       Ui.Pump(1500)
                                                       ' The "Energy counts" row is read as text. Two
                                                       ' different readings show that the dialog refreshes
                                                       ' while it is open.
                                                       counts.Add(d.LV_Data.Items.Cast(Of ListViewItem)().First(Function(it) it.Text = "Energy counts").SubItems(1).Text)
                                                   Next
                                                   d.Close()
                                               End Sub)
                       main.TSM_Disp_OnLineData.PerformClick()
                       Assert.NotEqual(counts(0), counts(1))
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Demo_mode_acquisition_grows_the_dummy_spectra()
        Ui.Run(Sub()
                   ' Cleared before Start, so the status left by an earlier test cannot change
                   ' what the start button does.
                   daq_status = 0
                   Dim main = PhoenixApp.Start(board:=False)
                   daq_saved = True
                   main.TSB_DAQStart.PerformClick()
                   ' In DEMO mode the start takes effect at once, with no board round trip, so no
                   ' pumping is needed.
                   Assert.Equal(1, CInt(daq_status))
                   Dim first = Egy1Sum()
                   Assert.True(Ui.Pump(2000, Function() Egy1Sum() > first))
                   ' Each Break pauses, also the one after a Continue.
                   For n = 1 To 2
                       Assert.True(main.TSM_Acqu_Break.Enabled, "Break " & n)
                       main.TSM_Acqu_Break.PerformClick()
                       ' 300 ms lets the pause settle. The 500 ms after it must then add no
                       ' counts.
                       Ui.Pump(300)
                       Dim paused = Egy1Sum()
                       Ui.Pump(500)
                       Assert.Equal(paused, Egy1Sum())
                       main.TSM_Acqu_Cont.PerformClick()
                       Assert.True(Ui.Pump(2000, Function() Egy1Sum() > paused))
                   Next
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Measurement_settings_ok_sends_the_preset_and_cancel_keeps_it()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       Ui.Answer = DialogResult.Yes
                       OnDialog(Of DAQ_Settings)(Sub(d)
                                                     ' Stop condition 0 with preset 7 gives a StopTime of
                                                     ' 7. Zeroing StopTime and reading the settings back
                                                     ' from the board shows that OK sent the preset.
                                                     d.cmb_stop_cond.SelectedIndex = 0
                                                     d.txt_preset.Text = "7"
                                                     d.Button_Ok.PerformClick()
                                                 End Sub)
                       main.TSB_Set_Measurement.PerformClick()
                       StopTime = 0
                       Get_DAQ_Settings()
                       Assert.Equal(7UI, StopTime)
                       ' An empty preset is refused with a message and the dialog stays open: Cancel
                       ' then keeps the preset, and OK after a correction takes it.
                       For Each button As DialogResult In {DialogResult.Cancel, DialogResult.OK}
                           Dim stayed = False
                           OnDialog(Of DAQ_Settings)(Sub(d)
                                                         d.txt_preset.Text = ""
                                                         d.Button_Ok.PerformClick()
                                                         d.txt_preset.Text = "9"
                                                         ' The refused OK shows a message box and returns
                                                         ' with the dialog still open. This timer acts 200 ms
                                                         ' later, from inside the dialog's modal loop.
                                                         Dim later As New Timer With {.Interval = 200, .Enabled = True}
                                                         AddHandler later.Tick, Sub()
                                                                                    ' It is disposed at its first tick, so it fires only
                                                                                    ' once.
                                                                                    later.Dispose()
                                                                                    ' Records that the empty preset did not close the
                                                                                    ' dialog.
                                                                                    stayed = d.Visible
                                                                                    If button = DialogResult.OK Then d.Button_Ok.PerformClick() Else d.Button_Cancel.PerformClick()
                                                                                End Sub
                                                     End Sub)
                           main.TSB_Set_Measurement.PerformClick()
                           Assert.True(stayed)
                           Get_DAQ_Settings()
                           ' Cancel leaves the board's preset at 7, while OK after the correction
                           ' sends 9.
                           Assert.Equal(If(button = DialogResult.OK, 9UI, 7UI), StopTime)
                       Next
                       Assert.Contains(Ui.Boxes, Function(b) b.Contains("Pre-Set Value not defined!"))
                       ' Restores the default answer that other tests expect.
                       Ui.Answer = DialogResult.OK
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub High_voltage_is_set_per_detector_and_control_follows_it()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       Dim shown As String = Nothing
                       OnDialog(Of HV_Adjust)(Sub(d)
                                                  d.NUD_HV1.Value = 1500
                                                  d.NUD_HV2.Value = 1200
                                                  d.Button_Set.PerformClick()
                                                  ' The label is read before Close while the dialog
                                                  ' still exists.
                                                  shown = d.lbl_Act1.Text
                                                  d.Button_Close.PerformClick()
                                              End Sub)
                       main.TSM_Set_HV.PerformClick()
                       Assert.Equal("Actual: 1500 V", shown)
                       ' Detector 2's actual value comes back as counts, inverted from 65535 and
                       ' scaled by max_pwm; the multi-measurement test writes a voltage the same
                       ' way. Rounding to whole counts allows the ±1 V range.
                       Dim hv2 = (65535 - Convert.ToInt32(USB_Ctrl_Trans(GET_HV_ACT2, ""), 16)) * max_pwm
                       Assert.InRange(hv2, 1199.0, 1201.0)
                       ' Switching high-voltage control on is shown by the flag and by detector
                       ' 1's status label.
                       main.TSM_Set_HighVoltCtrl.PerformClick()
                       Assert.True(HVC_FLG)
                       Assert.Equal("HVC of Det.1 active", main.lbl_HVC_Det1.Text)
                   Finally
                       ' Sends the restore request and SET_HVM_OFF1 and SET_HVM_OFF2, leaving both
                       ' detectors' high voltage off for later tests.
                       USB_Ctrl_Trans("400230CF02FD00") : USB_Ctrl_Trans(SET_HVM_OFF1) : USB_Ctrl_Trans(SET_HVM_OFF2)
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub HVC_set_point_and_actual_value_above_32767_are_read_whole()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       ' HVC start counts 40000, which the board reports as set point and actual value.
                       USB_Ctrl_Trans("4004946B01FE04", "9C400501")
                       USB_Ctrl_Trans("400230CF01FE00")
                       StopMode = 1 : StopTime = 60 : TrigMode = 0 : daq_saved = True
                       main.TSB_DAQStart.PerformClick()
                       Assert.True(Ui.Pump(1500, Function() daq_status = 1))
                       ' Reading the energy spectrum also reads the control's set point and actual
                       ' value.
                       Transfer_EGY1(raw_data(1))
                       ' 40000 is above 32767, so reading it as a signed 16-bit value would give
                       ' 40000 − 65536 = −25536. Equal values here show it is read as unsigned.
                       Assert.Equal({40000, 40000}, {HVC_TargetVal(0), HVC_ActualVal(0)})
                   Finally
                       ' Puts the control settings written above back for the next test.
                       USB_Ctrl_Trans("4004946B01FE04", "05DC0501") : USB_Ctrl_Trans("400230CF02FD00")
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Discriminator_bars_move_by_keys_and_set_sends_them_to_the_board()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       daq_saved = True
                       main.TSM_Set_Discr.PerformClick()
                       ' The menu item puts the energy window into limit-setting mode, SET_LIM.
                       Assert.Equal(CInt(SET_LIM), mouse_action)
                       Dim lo = child_property(1).lo_limit, up = child_property(1).up_limit
                       ' OnKeyDown is Protected on Control, so it is called through reflection on
                       ' the energy window.
                       Dim key = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
                       key.Invoke(graphs(1), {New KeyEventArgs(Keys.Right Or Keys.Control)})   ' lower bar, large step
                       key.Invoke(graphs(1), {New KeyEventArgs(Keys.Up)})
                       key.Invoke(graphs(1), {New KeyEventArgs(Keys.Left)})                   ' upper bar, one channel
                       ' Ctrl+Right moved the lower bar by 10 channels. After Up, Left moved the
                       ' upper bar down by 1.
                       Assert.Equal(lo + 10, EgyDiscrLims(1))
                       Assert.Equal(up - 1, EgyDiscrLims(2))
                       main.TSB_SetDisc.PerformClick()
                       Assert.Equal(0, mouse_action)
                       ' The board holds the limits in a 16384-step scale, so each bin is 16384 \
                       ' EgyBins steps. With 1024 bins that is 16, and lower limit lo + 10 is sent
                       ' as (lo + 10)·16.
                       Dim fac = 16384 \ EgyBins
                       ' The limits sent by Set are read back from the board.
                       Assert.Equal((lo + 10) * fac, Convert.ToInt32(USB_Ctrl_Trans("C00341BE01FE02", ""), 16))
                       Assert.Equal((up - 1) * fac, Convert.ToInt32(USB_Ctrl_Trans("C00341BE02FD02", ""), 16))
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Discriminator_mouse_moves_the_nearer_bar_and_esc_restores_the_limits()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       main.TSM_Set_Discr.PerformClick()
                       Dim lo = child_property(1).lo_limit, up = child_property(1).up_limit
                       Dim pb = graphs(1).PB_Plot
                       Dim chan = up + 5
                       ' Maps channel up + 5 linearly from min_chan..max_chan onto the plot's
                       ' width. This pixel is nearer the upper bar, which should therefore move
                       ' there.
                       Dim x = CInt((chan - child_property(1).min_chan) * pb.Width / (child_property(1).max_chan - child_property(1).min_chan))
                       GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).
                           Invoke(pb, {New MouseEventArgs(MouseButtons.Left, 1, x, 10, 0)})
                       Assert.Equal(lo, EgyDiscrLims(1))
                       ' Rounding to a whole pixel can shift the channel, hence the tolerance of
                       ' ±2.
                       Assert.InRange(EgyDiscrLims(2), chan - 2, chan + 2)
                       ' Esc leaves limit-setting mode and restores both the bar and the window's
                       ' up_limit to their values before the click.
                       main.TSB_EscDisc.PerformClick()
                       Assert.Equal(0, mouse_action)
                       Assert.Equal(up, EgyDiscrLims(2))
                       Assert.Equal(up, child_property(1).up_limit)
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Rate_meter_choices_show_in_the_status_bar_and_reach_the_board()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       main.TSM_IntADCRate.PerformClick()
                       Assert.Equal("ADC-Rate of Det.1:", main.lbl_RM_Int1.Text)
                       ' The internal rate choices are exclusive, so choosing ADC rate unchecks
                       ' detector rate.
                       Assert.False(main.TSM_IntDETRate.Checked)
                       Ui.Answer = DialogResult.Yes
                       ' The external rate choice asks a question first, answered Yes here. The
                       ' answer goes back to OK afterwards.
                       main.TSM_ExtPOSRate.PerformClick()
                       Ui.Answer = DialogResult.OK
                       Assert.Equal("Ext. RM is displaying Position-Rate", main.TSS_lbl_Ext.Text)
                       ' The board's reply to the external-rate request shows the choice was sent:
                       ' 01 for position rate, 00 for total rate.
                       Assert.Equal("01", USB_Ctrl_Trans("C00342BD01FE01", ""))
                       main.TSM_ExtTotalRate.PerformClick()
                       Assert.Equal("00", USB_Ctrl_Trans("C00342BD01FE01", ""))
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Hardware_reset_detaches_the_board_and_it_attaches_again()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       ' No to the save question: no reset, and the refresh timer runs again.
                       daq_saved = False
                       ' With unsaved data and No, the reset is dropped and the refresh timer is
                       ' enabled again.
                       Ui.Answer = DialogResult.No
                       main.TSM_Set_HWReset.PerformClick()
                       Ui.Answer = DialogResult.OK
                       Assert.True(main.Timer_Refresh.Enabled)
                       daq_saved = True
                       main.TSM_Set_HWReset.PerformClick()
                       ' The simulated board detaches about 200 ms after the reset and attaches
                       ' again about 1.5 s later. The 3 s and 5 s waits cover both.
                       Assert.True(Ui.Pump(3000, Function() main.TSS_lbl_USB.Text = " USB detached"), main.TSS_lbl_USB.Text)
                       ' The reset item stays disabled while the board is detached.
                       Assert.False(main.TSM_Set_HWReset.Enabled)
                       Assert.True(Ui.Pump(5000, Function() DEV_FLG AndAlso main.TSS_lbl_USB.Text = " USB attached"), main.TSS_lbl_USB.Text)
                       Assert.True(main.TSM_Set_HWReset.Enabled)
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    ''' <summary>An Intel-HEX file of n data bytes whose last two bytes make the firmware string fw.</summary>
    Private Shared Function HexFile(ByVal n As Integer, ByVal fw As String) As String
        ' Bytes 0..n−1 hold i And &H7F. The last two are then overwritten from the 4-digit string
        ' fw, with its first two digits at n − 1 and the next two at n − 2.
        Dim data = Enumerable.Range(0, n).Select(Function(i) CByte(i And &H7F)).ToArray()
        data(n - 1) = Convert.ToByte(fw.Substring(0, 2), 16) : data(n - 2) = Convert.ToByte(fw.Substring(2, 2), 16)
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "i4_fw_" & fw & ".h86")
        Using w As New StreamWriter(path)
            For a = 0 To n - 1 Step 16
                ' Each record holds 16 bytes, except the last one. For example, 1000 bytes give 62
                ' full records and one of 8 at address &H3E0.
                Dim k = Math.Min(16, n - a)
                ' A type 00 data record: byte count, 4-digit address, data, and a check field
                ' written as 00.
                w.WriteLine(":" & k.ToString("X2") & a.ToString("X4") & "00" & String.Concat(data.Skip(a).Take(k).Select(Function(b) b.ToString("X2"))) & "00")
            Next
            ' The end-of-file record closes the image.
            w.WriteLine(":00000001FF")
        End Using
        Return path
    End Function

    Private Shared Sub FirmwareUpdate(ByVal main As MdiMain, ByVal file As String)
        ' Setting FileName and calling the Private Do_FW_Update directly skips the menu's file
        ' dialog and save question.
        main.OpenFileDialog.FileName = file
        GetType(MdiMain).GetMethod("Do_FW_Update", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(main, Nothing)
    End Sub

    <Fact>
    Public Sub Firmware_update_downloads_the_file_and_the_board_comes_back_with_it()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       Dim old = USB_Ctrl_Trans("C00331CE01FE02")
                       ' Adds 1 to the last three hex digits and keeps the first. For example,
                       ' "A0FF" gives "A" & "100", that is "A100".
                       Dim newer = old.Substring(0, 1) & Hex(CInt("&H" & old.Substring(1)) + 1).PadLeft(3, "0"c)
                       ' 1000 bytes: 16 packets of 64, where rounding 1007 / 64 + 1 would say 17.
                       FirmwareUpdate(main, HexFile(1000, newer))
                       Assert.Equal("Firmware-Update successfully finished", main.TSS_lbl_info.Text)
                       ' The download resets the board, which detaches and attaches again with the
                       ' new firmware string.
                       Assert.True(Ui.Pump(5000, Function() DEV_FLG AndAlso main.TSS_lbl_USB.Text = " USB attached"), main.TSS_lbl_USB.Text)
                       Assert.Equal(newer, USB_Ctrl_Trans("C00331CE01FE02"))
                       ' 100 bytes: the header packet and the tail, with no packet between them.
                       Dim newest = newer.Substring(0, 1) & Hex(CInt("&H" & newer.Substring(1)) + 1).PadLeft(3, "0"c)
                       FirmwareUpdate(main, HexFile(100, newest))
                       Assert.Equal("Firmware-Update successfully finished", main.TSS_lbl_info.Text)
                       ' The read-back inside the wait shows the second firmware once the board is
                       ' back.
                       Assert.True(Ui.Pump(5000, Function() DEV_FLG AndAlso USB_Ctrl_Trans("C00331CE01FE02") = newest))
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Firmware_of_another_type_is_refused_before_anything_is_sent()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       Dim old = USB_Ctrl_Trans("C00331CE01FE02")
                       daq_saved = True
                       ' Replacing the first digit with 2 gives a file whose firmware string
                       ' differs from the board's in that digit. AnswerFile supplies it to the
                       ' dialog the menu opens.
                       GaldaRoApp.AnswerFile(main.OpenFileDialog, HexFile(100, "2" & old.Substring(1)))
                       main.TSM_Set_FWUpdate.PerformClick()
                       Assert.Contains(Ui.Boxes, Function(b) b.Contains("Different Firmware types!"))
                       Assert.True(main.Timer_Refresh.Enabled)
                       ' After the refusal the board must not detach. DEV_FLG stays set and the
                       ' firmware string is unchanged.
                       Ui.Pump(500)
                       Assert.True(DEV_FLG)
                       Assert.Equal(old, USB_Ctrl_Trans("C00331CE01FE02"))
                       ' A malformed data line: the error is shown, the file is closed and the timer runs.
                       Dim bad = IO.Path.Combine(IO.Path.GetTempPath(), "i4_fw_bad.h86")
                       ' Not a valid hex line, so the update reports an error and returns the
                       ' refresh timer to running.
                       IO.File.WriteAllText(bad, ":10000000ZZ" & vbCrLf)
                       GaldaRoApp.AnswerFile(main.OpenFileDialog, bad)
                       main.TSM_Set_FWUpdate.PerformClick()
                       Assert.Contains(Ui.Boxes, Function(b) b.StartsWith(" FW-Update Error"))
                       Assert.True(main.Timer_Refresh.Enabled)
                       ' Empties the file, which stays in the temp directory.
                       IO.File.WriteAllText(bad, "")
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Exit_asks_about_unsaved_data_and_stays_on_no()
        Ui.Run(Sub()
                   daq_status = 0
                   Dim main = PhoenixApp.Start(board:=False)
                   daq_saved = False
                   Ui.Answer = DialogResult.No
                   ' With unsaved data the exit asks first. No keeps the window open.
                   main.TSB_Exit.PerformClick()
                   Ui.Answer = DialogResult.OK
                   Assert.Contains(Ui.Boxes, Function(b) b.Contains("Exit Phoenix without saving data?"))
                   Assert.True(main.Visible)
                   Ui.Answer = DialogResult.Yes
                   main.TSB_Exit.PerformClick()
                   Ui.Answer = DialogResult.OK
                   ' Yes closes the window. The pump lets the close finish before checking, and
                   ' Close runs only if the window is still there.
                   Ui.Pump(200)
                   If Not main.IsDisposed Then PhoenixApp.Close(main)
                   Assert.True(main.IsDisposed)
               End Sub)
    End Sub

    <Fact>
    Public Sub Protocol_file_gives_its_stop_mode_and_one_row_per_frame()
        Ui.Run(Sub()
                   Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "i4_protocol.mmp")
                   ' A header line, the stop mode, a column header, then one row per measurement.
                   ' The three rows use ",", ";" and ":", and each is read as idle and preset.
                   IO.File.WriteAllLines(file, {"Protocol", "StopMode,2", "idle,preset", "5,10", "3;20", "7:30"})
                   StopMode = 1 : last_frame = 0
                   Ui.Boxes.Clear()
                   Using fs As New File_Select()
                       ' LoadProtocol is Private, so it is invoked through reflection on a dialog
                       ' that is never shown.
                       GetType(File_Select).GetMethod("LoadProtocol", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(fs, {file})
                   End Using
                   Assert.Empty(Ui.Boxes)
                   Assert.Equal(2, CInt(StopMode))
                   ' Three data rows give last_frame 3, with row r in multi_par(r, 0) for idle and
                   ' multi_par(r, 1) for preset.
                   Assert.Equal(3, CInt(last_frame))
                   Assert.Equal({5L, 10L, 3L, 20L, 7L, 30L}, {multi_par(0, 0), multi_par(0, 1), multi_par(1, 0), multi_par(1, 1), multi_par(2, 0), multi_par(2, 1)})
                   ' The settings dialog opens again after a protocol was loaded (and not started).
                   MULTI_DAQ = False
                   Using d As New DAQ_Settings()
                       ' Showing the settings dialog with MULTI_DAQ False clears the loaded rows,
                       ' as multi_par(2, 0) back at 0 shows.
                       d.Show()
                   End Using
                   Assert.Equal(0L, multi_par(2, 0))
               End Sub)
    End Sub

    <Fact>
    Public Sub Multi_measurement_info_shows_the_boards_voltage_and_control_mode()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       ' The previous voltage is written in the form the board holds: 65535 − 1500
                       ' / max_pwm counts. The info text must give it back as 1500V.
                       USB_Ctrl_Trans(SET_HV_PREV1, Hex(65535 - CInt(1500 / max_pwm)))
                       first_frame = 1 : last_frame = 0
                       Dim info = Multi_Info()
                       Assert.Contains("High-VoltagePSD1: 1500V", info)
                       Assert.Contains("MAX HV-Ctrl", info)
                   Finally
                       USB_Ctrl_Trans(SET_HVM_OFF1)
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Multiple_measurements_run_their_frames_and_save_them_when_finished()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       ' Measurements 2 and 3 of the protocol, of 1 s idle and 1 s real time, energy saved.
                       StopMode = 1 : TrigMode = 0 : save_typ = 1 : daq_saved = False
                       ' Rows 1 and 2 serve measurements 2 and 3, from first_frame − 1 to
                       ' last_frame − 1. Row 0's 9 s would show in the timings if it were read.
                       ReDim multi_par(2, 1)
                       multi_par(0, 0) = 9 : multi_par(0, 1) = 9 : multi_par(1, 0) = 1 : multi_par(1, 1) = 1 : multi_par(2, 0) = 1 : multi_par(2, 1) = 1
                       first_frame = 2 : last_frame = 3 : MULTI_DAQ = True
                       Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "i4_multi")
                       IO.Directory.CreateDirectory(dir)
                       Dim info As String = Nothing
                       ' The save dialog would ask for a base name: give it one and save.
                       OnDialog(Of File_Select)(Sub(fs)
                                                    info = fs.txt_Info.Text
                                                    Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
                                                    GetType(File_Select).GetField("SelectedPath", flags).SetValue(fs, dir)
                                                    GetType(File_Select).GetField("SelectedFile", flags).SetValue(fs, "run")
                                                    GetType(File_Select).GetMethod("SaveMultiDaq", flags).Invoke(fs, Nothing)
                                                    fs.Close()
                                                End Sub)
                       DAQ_Restart()
                       ' The refresh timer drives the series from frame to frame, so it is started
                       ' after DAQ_Restart.
                       main.Timer_Refresh.Enabled = True
                       Assert.True(Ui.Pump(1500, Function() main.TSS_lbl_info.Text.Contains("Multiple DAQs: no. 1 of 2")), main.TSS_lbl_info.Text)
                       ' info is only set when the save dialog opens, after both 1 s measurements
                       ' and their 1 s idle times.
                       Assert.True(Ui.Pump(6000, Function() info IsNot Nothing), main.TSS_lbl_info.Text)
                       Assert.Contains("High-VoltagePSD1", info)
                       ' The table lists the measurements run, with the board's read-back converted to s.
                       Assert.Contains("002        0,000,001.00        00,000,001.00" & vbCrLf & "003        0,000,001.00        00,000,001.00", info)
                       ' Each measurement is saved as run_001.egy, run_002.egy and so on, numbered
                       ' from 1 whatever first_frame is.
                       Dim e1 = IO.File.ReadAllLines(IO.Path.Combine(dir, "run_001.egy"))
                       Dim e2 = IO.File.ReadAllLines(IO.Path.Combine(dir, "run_002.egy"))
                       Assert.True(IO.File.Exists(IO.Path.Combine(dir, "run.inf")))
                       Assert.Equal("-1", e1(0))
                       Assert.NotEqual(e1, e2)
                       ' The first file starts with −1 and then holds EgyBins counts. About 1 s of
                       ' the simulated board gives 3000 to 4100 counts.
                       Assert.InRange(e1.Skip(1).Take(EgyBins).Sum(Function(v) CLng(v)), 3000L, 4100L)
                       Assert.False(MULTI_DAQ)
                       ' The end of the series puts the menus, the Break text and the stop button
                       ' back as for a single measurement.
                       Assert.Equal("&Break", main.TSM_Acqu_Break.Text)
                       Assert.False(main.TSB_MultiStop.Visible)
                       Assert.True(main.TSM_Set_HV.Enabled And main.TSM_Acqu_RestartButton.Enabled)
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub A_series_from_measurement_2_checks_and_sends_the_rows_of_its_measurements()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Dim flags = BindingFlags.NonPublic Or BindingFlags.Instance
                   ' Check_Multi is Private, so it is called through reflection and returns
                   ' whether the series settings are accepted.
                   Dim check = GetType(DAQ_Settings).GetMethod("Check_Multi", flags)
                   Try
                       StopMode = 1 : TrigMode = 0 : save_typ = 0 : RAM_SIZE = 1
                       Ui.Boxes.Clear()
                       Using d As New DAQ_Settings()
                           ' Rows 1 and 2 hold measurements 2 and 3 (idle s, preset s); row 0 is not used.
                           ReDim multi_par(2, 1)
                           multi_par(1, 0) = 5 : multi_par(1, 1) = 2 : multi_par(2, 0) = 7 : multi_par(2, 1) = 3
                           ' A protocol name tells Check_Multi to check the rows already in
                           ' multi_par.
                           GetType(DAQ_Settings).GetField("multi_protocol", flags).SetValue(d, "p.mmp")
                           d.txt_Multi1.Text = "2" : d.txt_Multi2.Text = "3"
                           Assert.True(CBool(check.Invoke(d, Nothing)), String.Join("|", Ui.Boxes))
                           ' A preset of 0 in measurement 3 is refused with a message naming that
                           ' measurement.
                           multi_par(2, 1) = 0
                           Assert.False(CBool(check.Invoke(d, Nothing)))
                           Assert.Contains(Ui.Boxes, Function(b) b.Contains("Preset-Value of measurement no. 3 out of range"))
                           multi_par(2, 1) = 3
                           ' One detector, start and stop by trigger, 512 energy bins: at most 255 measurements.
                           EgyBins = 512 : MULTI_DAQ = False
                           d.HSc_Det2.Value = 0
                           d.ChkBox_InpTrg1.Checked = True
                           d.ChkBox_MultiEgy.Checked = True
                           ' With one detector, trigger start and stop, and 512 energy bins, the
                           ' dialog caps the measurement count at 255.
                           Assert.Equal("255", d.txt_Multi2.Text)
                       End Using
                       EgyBins = 1024 : TrigMode = 0
                       Init_Multi_DAQ()
                       ' The board's frame 1 is measurement 2: preset 2 s in 10 ms, idle 5 s.
                       Assert.Equal("000000C8", USB_Ctrl_Trans("C00355AA010104"))
                       Assert.Equal("00000005", USB_Ctrl_Trans("C00354AB010104"))
                       ' Frames started by the input trigger send presets alone, from measurement 2 on.
                       USB_Ctrl_Trans("4004807F01FE01", "01") : TrigMode = 1
                       Init_Multi_DAQ()
                       Assert.Equal("000000C8", USB_Ctrl_Trans("C00355AA010104"))
                       ' With trigger start, frame 2 gets measurement 3's 3 s preset as 300 ticks.
                       Assert.Equal("0000012C", USB_Ctrl_Trans("C00355AA010204"))
                   Finally
                       ' Returns the board's trigger setting and the shared globals to their
                       ' defaults for later tests.
                       USB_Ctrl_Trans("4004807F01FE01", "00") : TrigMode = 0 : MULTI_DAQ = False : RAM_SIZE = 0 : EgyBins = 1024
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub A_long_idle_time_shows_with_its_own_frame_number()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       ' 40000 s idle: the low 16 bits of the frame word are 32768 or more.
                       StopMode = 1 : TrigMode = 0 : save_typ = 1 : daq_saved = True
                       ReDim multi_par(1, 1)
                       multi_par(0, 0) = 40000 : multi_par(0, 1) = 1 : multi_par(1, 0) = 1 : multi_par(1, 1) = 1
                       first_frame = 1 : last_frame = 2 : MULTI_DAQ = True
                       DAQ_Restart()
                       main.Timer_Refresh.Enabled = True
                       Assert.True(Ui.Pump(2000, Function() main.TSS_lbl_info.Text.Contains("no. 1 of 2 idle for ")), main.TSS_lbl_info.Text)
                       ' 40000 is above 32767, so a signed 16-bit read would give −25536. The
                       ' range allows for time already counted down.
                       Assert.InRange(IdleTime, 39990, 40000)
                   Finally
                       MULTI_DAQ = False
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Multi_stop_button_ends_the_series_and_offers_to_save_it()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       StopMode = 1 : TrigMode = 0 : save_typ = 1 : daq_saved = False
                       ReDim multi_par(1, 1)
                       ' 60 s presets keep the series running long enough to stop it by hand.
                       multi_par(0, 0) = 1 : multi_par(0, 1) = 60 : multi_par(1, 0) = 1 : multi_par(1, 1) = 60
                       first_frame = 1 : last_frame = 2 : MULTI_DAQ = True
                       Dim offered As Boolean
                       OnDialog(Of File_Select)(Sub(fs)
                                                    offered = True
                                                    fs.Close()
                                                End Sub)
                       DAQ_Restart()
                       main.Timer_Refresh.Enabled = True
                       Assert.True(main.TSB_MultiStop.Visible)
                       ' daq_status 5 is reached while the series runs.
                       Assert.True(Ui.Pump(2500, Function() daq_status = 5), CStr(daq_status))
                       Ui.Answer = DialogResult.Yes
                       ' The stop asks first and is answered Yes. Then the save dialog must be
                       ' offered, and daq_status ends at 18.
                       main.TSB_MultiStop.PerformClick()
                       Ui.Answer = DialogResult.OK
                       Assert.False(MULTI_DAQ)
                       Assert.True(Ui.Pump(1500, Function() offered), main.TSS_lbl_info.Text)
                       Assert.Equal(18, CInt(daq_status))
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Erase_energy_clears_only_energy_and_repeat_continues_to_the_doubled_preset()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       StopMode = 1 : StopTime = 1 : TrigMode = 0 : daq_saved = True : save_typ = 1
                       main.TSB_DAQStart.PerformClick()
                       ' A 1 s preset ends with daq_status 4 within 2.5 s.
                       Assert.True(Ui.Pump(2500, Function() daq_status = 4))
                       Ui.Answer = DialogResult.Yes
                       main.TSM_Acqu_EraseEgy.PerformClick()
                       Ui.Answer = DialogResult.OK
                       Assert.Contains(Ui.Boxes, Function(b) b.Contains("Erase Energy Spectrum without saving data?"))
                       ' Erasing asks about unsaved data and clears only the energy window. The
                       ' position spectrum read afterwards still has counts.
                       Assert.Equal(0.0, CDbl(child_property(1).sum_cts))
                       Assert.Equal(0L, Egy1Sum())
                       Transfer_POS1(raw_data(2))
                       Assert.True(child_property(2).sum_cts > 0)
                       ' Repeat continues the run, raising repeat_no to 1.
                       main.TSB_DAQRepeat.PerformClick()
                       Assert.Equal(1, CInt(repeat_no))
                       Assert.True(Ui.Pump(2500, Function() daq_status = 4 AndAlso child_property(1).sum_cts > 0), CStr(daq_status))
                       Assert.Equal(200L, CLng(PresetActFrame))     ' the board's preset: 2 s in 10 ms
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Restart_button_shown_by_its_menu_item_restarts_without_asking()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Try
                       ' daq_saved = False: the restart button must still start without the save
                       ' question.
                       StopMode = 1 : StopTime = 60 : TrigMode = 0 : daq_saved = False
                       main.TSM_Acqu_RestartButton.PerformClick()
                       Assert.True(main.TSB_Restart.Visible)
                       ' Showing the button warns once that data will not be saved.
                       Assert.Contains(Ui.Boxes, Function(b) b.Contains("DATA WILL NOT BE SAVED!"))
                       Ui.Boxes.Clear()
                       main.TSB_Restart.PerformClick()
                       Assert.Empty(Ui.Boxes)
                       Assert.Equal(1, CInt(daq_status))
                       ' The menu item toggles, so a second click hides the button again.
                       main.TSM_Acqu_RestartButton.PerformClick()
                       Assert.False(main.TSB_Restart.Visible)
                   Finally
                       CloseIdle(main)
                   End Try
               End Sub)
    End Sub

End Class
