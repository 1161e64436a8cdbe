Imports System.Drawing
Imports System.Reflection
Imports Phoenix

''' <summary>
''' The display jobs of a spectrum window in DEMO mode: Y scale, markers, zoom, flatness, colours
''' and style, marker calibration, the window menu and the online data, each through its menu
''' item, toolbar button, key or mouse action.
''' </summary>
<Collection("UI")>
Public Class DisplayTests

    ''' <summary>Starts Phoenix without a board, with no display mode on, and activates window idx.</summary>
    Private Shared Function Open(ByVal idx As Byte) As MdiMain
        Dim main = PhoenixApp.Start(board:=False)
        ' The display-mode owners are module-level and shared by every test in the UI collection,
        ' so each test resets them: MAX_WIN_IDX means no window owns markers, flatness or fit. A
        ' mouse_action of 0 means no drag is pending. Without this reset, leftovers from an
        ' earlier test would leak into the next one.
        mrk_windx = MAX_WIN_IDX : hom_windx = MAX_WIN_IDX : fit_windx = MAX_WIN_IDX : mouse_action = 0
        ' Marker labels start in channel units with marker 1 selected, which is what the label
        ' assertions in the marker tests expect.
        mark_mode = Marker_Text.channel : mark_idx = 1
        graphs(idx).Activate()
        ' Pumps messages so the activation is processed before ActiveMdiChild is checked.
        Ui.Pump(100)
        Assert.Same(graphs(idx), main.ActiveMdiChild)
        Return main
    End Function

    ''' <summary>Raises a control's event as Windows Forms does, through its protected On... method.</summary>
    Private Shared Sub Raise(ByVal ctl As Control, ByVal name As String, ByVal e As EventArgs)
        ' GetMethod is called on Control, but Invoke on the instance dispatches virtually, so a
        ' form's override runs and the handlers attached to the event fire. The name must match a
        ' single non-public instance method, such as OnKeyDown or OnMouseMove.
        GetType(Control).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ctl, New Object() {e})
    End Sub

    Private Shared Function Mouse(ByVal x As Integer) As MouseEventArgs
        ' A single left click at x with a fixed y of 10; only x matters to the plot handlers in
        ' these tests.
        Return New MouseEventArgs(MouseButtons.Left, 1, x, 10, 0)
    End Function

    ''' <summary>The open window zoomed from window src, or 0.</summary>
    Private Shared Function Zoomed(ByVal src As Byte) As Byte
        ' The search starts at index 3, so windows 1 and 2 are never returned, and 0 stays free to
        ' mean none found. The first open window whose Zoom_Idx equals src wins.
        For w As Byte = 3 To CByte(UBound(child_property))
            If child_property(w).data_typ > 0 AndAlso child_property(w).Zoom_Idx = src Then Return w
        Next
        Return 0
    End Function

    ''' <summary>Runs steps in the modal dialog that the next call opens, then makes sure it closes.</summary>
    Private Shared Sub InDialog(ByVal main As MdiMain, ByVal dlg As Form, ByVal steps As Action)
        ' BeginInvoke only posts the steps, so InDialog must be called before the click that opens
        ' the dialog. ShowDialog then runs its own message loop, which picks up the posted steps
        ' while the dialog is on screen.
        main.BeginInvoke(New MethodInvoker(Sub()
                                               Try
                                                   steps()
                                               Finally
                                                   ' Closes a dialog that the steps left open, for
                                                   ' example after a failed assertion, so the opening
                                                   ' PerformClick returns and the test cannot hang.
                                                   If dlg.Visible Then dlg.Close()
                                               End Try
                                           End Sub))
    End Sub

    <Fact>
    Public Sub Y_scale_buttons_and_menu_change_the_scale_label()
        Ui.Run(Sub()
                   Dim main = Open(1)
                   Try
                       ' Forces linear mode so the first label starts with LIN whatever an earlier
                       ' test left.
                       child_property(1).Log_Flg = False
                       main.TSB_Auto.PerformClick()
                       Dim auto As Integer = child_property(1).auto_Y
                       ' Full scale is 2 ^ auto_Y with thousands separators; for example, auto_Y =
                       ' 10 gives "Max = 1,024".
                       Assert.Contains("LIN - AUTO, Max = " & Format(2 ^ auto, "#,###,###,##0"), graphs(1).lbl_info1.Text)
                       main.TSB_Inc.PerformClick()
                       ' Increasing doubles the full scale from the auto value and switches the
                       ' mode to manual.
                       Assert.Contains("LIN - MANU, Max = " & Format(2 ^ (auto + 1), "#,###,###,##0"), graphs(1).lbl_info1.Text)
                       main.TSB_LOG.PerformClick()
                       Assert.Contains("LOG - MANU", graphs(1).lbl_info1.Text)
                       ' The menu item toggles the same log/linear flag as the LOG button, so two
                       ' toggles return to linear.
                       main.TSM_Disp_LinLog.PerformClick()
                       Assert.Contains("LIN - MANU", graphs(1).lbl_info1.Text)
                       ' Decrementing stops at full scale 2.
                       For n = 1 To 40
                           ' Forty halvings are more than enough to reach the lower limit from any
                           ' auto value.
                           main.TSB_Dec.PerformClick()
                       Next
                       ' The trailing space tells a scale of 2 apart from values such as 256 or
                       ' 2,048 that also start with 2.
                       Assert.Contains("LIN - MANU, Max = 2 ", graphs(1).lbl_info1.Text)
                       main.TSB_Auto.PerformClick()
                       Assert.Contains("LIN - AUTO", graphs(1).lbl_info1.Text)
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Marker_moved_by_keys_and_mouse_lands_on_its_channel_and_label()
        Ui.Run(Sub()
                   Dim main = Open(1)
                   Try
                       ' With no marker array, switching markers on builds the default positions.
                       child_property(1).marker = Nothing
                       ' Unchecked first so the click below turns markers on rather than off.
                       main.TSM_Disp_Markers.Checked = False
                       ' A known count at channel 396 lets the label of the moved marker be
                       ' checked exactly.
                       raw_data(1)(396) = 4321
                       main.TSM_Disp_Markers.PerformClick()
                       Assert.Equal(1, mrk_windx)
                       ' Element 0 is unused. Markers 1 to 4 sit 256 channels apart, starting at
                       ' channel 129.
                       Assert.Equal(New Integer() {0, 129, 385, 641, 897}, child_property(1).marker)
                       Assert.StartsWith("Move marker", main.TSS_lbl_info.Text)

                       ' Ctrl+2 selects marker 2. The two arrow keys then move it 11 channels in
                       ' all, from 385 to 396.
                       Raise(graphs(1), "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.D2))
                       Raise(graphs(1), "OnKeyDown", New KeyEventArgs(Keys.Right))
                       Raise(graphs(1), "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Right))
                       Assert.Equal(2, mark_idx)
                       Assert.Equal(396, child_property(1).marker(2))
                       ' The label shows the marker's channel followed by the count at that
                       ' channel in raw_data.
                       Assert.Equal(" &2: 396# / 4321", graphs(1).lbl_mark2.Text)

                       ' The left button picks the marker nearest to the pointer (4 at 897) and drags it.
                       Dim pb = graphs(1).PB_Plot
                       ' Channel 879 is scaled to a pixel over the 1023-channel width. It lies 18
                       ' channels from marker 4 at 897 and 238 from marker 3 at 641, so marker 4
                       ' is picked.
                       Raise(pb, "OnMouseDown", Mouse(CInt(879 * pb.Width / 1023)))
                       Assert.Equal(4, mark_idx)
                       Assert.Equal(SET_MARK, mouse_action)
                       Raise(pb, "OnMouseMove", Mouse(CInt(899 * pb.Width / 1023)))
                       Raise(pb, "OnMouseUp", Mouse(CInt(899 * pb.Width / 1023)))
                       Assert.Equal(0, mouse_action)
                       ' The range 899 to 901 allows for rounding when converting channel to pixel
                       ' and back.
                       Assert.InRange(child_property(1).marker(4), 899, 901)
                       Assert.StartsWith(" &4: " & child_property(1).marker(4) & "# / ", graphs(1).lbl_mark4.Text)
                       ' A marker drag moves only the marker and must not open a zoom window.
                       Assert.Equal(0, Zoomed(1))
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Zoom_dialog_zooms_a_range_and_refuses_a_narrower_one()
        Ui.Run(Sub()
                   Dim main = Open(1)
                   Try
                       Dim dlg = Phoenix.My.MyProject.Forms.Zoom
                       Dim first As Decimal
                       InDialog(main, dlg, Sub()
                                               ' Captures the start channel the dialog shows before
                                               ' any edit; the test expects 1.
                                               first = dlg.NUD_From.Value
                                               dlg.NUD_From.Value = 600
                                               ' A span one channel short of MIN_ZOOM_SPAN is
                                               ' refused with a message box, and the dialog stays
                                               ' open for the next try.
                                               dlg.NUD_To.Value = 600 + MIN_ZOOM_SPAN - 1
                                               dlg.Button_Ok.PerformClick()
                                               ' Widening the range to 600 to 700 makes the second
                                               ' Ok succeed.
                                               dlg.NUD_To.Value = 700
                                               dlg.Button_Ok.PerformClick()
                                           End Sub)
                       main.TSB_Zoom.PerformClick()
                       Assert.Equal(1D, first)
                       ' Ui.Boxes holds the texts of the message boxes shown during the test.
                       Assert.Contains(" Invalid Range: The zoom range must span at least 8 channels!", Ui.Boxes)
                       Dim w = Zoomed(1)
                       Assert.NotEqual(0, w)
                       Assert.Equal(600, child_property(w).min_chan)
                       Assert.Equal(700, child_property(w).max_chan)
                       Assert.Equal("Acquired Data: Energy zoomed (600 to 700)", graphs(w).Text)
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Dragging_a_region_zooms_it_and_a_click_zooms_nothing()
        Ui.Run(Sub()
                   Dim main = Open(2)
                   Try
                       Dim pb = graphs(2).PB_Plot
                       ' A two-pixel drag is treated as a click and must not open a zoom window.
                       Raise(pb, "OnMouseDown", Mouse(100))
                       Raise(pb, "OnMouseUp", Mouse(102))
                       Assert.Equal(0, Zoomed(2))

                       ' Pixel positions of channels 255 and 511, scaled over the 1023-channel
                       ' plot width.
                       Dim x1 = CInt(255 * pb.Width / 1023), x2 = CInt(511 * pb.Width / 1023)
                       ' Dragging from right to left still yields min 255 and max 511, so the two
                       ' ends are put in order.
                       Raise(pb, "OnMouseDown", Mouse(x2))
                       Raise(pb, "OnMouseMove", Mouse(x1))
                       ' While the drag is in progress, the status bar shows the channel range
                       ' being selected.
                       Assert.StartsWith(" Zoom: channel ", main.TSS_lbl_info.Text)
                       Raise(pb, "OnMouseUp", Mouse(x1))
                       Dim w = Zoomed(2)
                       Assert.NotEqual(0, w)
                       Assert.InRange(child_property(w).min_chan, 255, 257)
                       Assert.InRange(child_property(w).max_chan, 511, 513)
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Flatness_of_a_known_spectrum_and_its_refusal_on_the_whole_spectrum()
        Ui.Run(Sub()
                   Dim main = Open(1)
                   Try
                       For ch = 0 To UBound(raw_data(1))
                           ' Alternating 90 and 110 gives a mean of 100 and a deviation of 10 from
                           ' it in every channel.
                           raw_data(1)(ch) = If(ch Mod 2 = 0, 90, 110)
                       Next
                       main.TSM_Disp_Flatness.Checked = False
                       ' Flatness is refused on the unzoomed window, so the item stays unchecked
                       ' and hom_windx keeps MAX_WIN_IDX.
                       main.TSM_Disp_Flatness.PerformClick()
                       Assert.Contains(Ui.Boxes, Function(b) b.StartsWith(" Invalid Range: The entire spectrum cannot be processed!"))
                       Assert.False(main.TSM_Disp_Flatness.Checked)
                       Assert.Equal(MAX_WIN_IDX, hom_windx)

                       ' Opens a zoom window of window 1 over channels 101 to 200, the range that
                       ' flatness accepts.
                       Zoom_Initialize(101, 200)
                       Dim w = Zoomed(1)
                       graphs(w).Activate()
                       Ui.Pump(100)
                       main.TSM_Disp_Flatness.PerformClick()
                       Assert.Equal(w, hom_windx)
                       ' With 100 channels the expected text follows the n − 1 formula: squared
                       ' deviations sum to 100 × 100 = 10000, 10000 / 99 ≈ 101.01, and its square
                       ' root is ≈ 10.05. That appears as 10.1 and as a delta of 10.05 %.
                       Assert.Equal(" Mean Value: 100.0 / Standard Deviation: 10.1 / Delta (Std.Dev./Mean): 10.05% ", graphs(w).lbl_info3.Text)
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Closing_the_marker_or_flatness_window_switches_them_off()
        Ui.Run(Sub()
                   Dim main = Open(1)
                   Try
                       main.TSM_Disp_Markers.Checked = False
                       main.TSM_Disp_Flatness.Checked = False
                       Zoom_Initialize(101, 200)
                       Dim w = Zoomed(1)
                       graphs(w).Activate()
                       Ui.Pump(100)
                       main.TSM_Disp_Flatness.PerformClick()
                       main.TSM_Disp_Markers.PerformClick()
                       Assert.Equal(w, hom_windx)
                       Assert.Equal(w, mrk_windx)
                       ' Closing the one window that owns both modes must clear both menu checks.
                       graphs(w).Close()
                       Ui.Pump(100)
                       Assert.False(main.TSM_Disp_Markers.Checked)
                       Assert.False(main.TSM_Disp_Flatness.Checked)

                       graphs(1).Activate()
                       Ui.Pump(100)
                       ' After the owner window is closed, markers can be turned on again on
                       ' window 1, while flatness is still refused on its whole spectrum.
                       main.TSM_Disp_Markers.PerformClick()
                       Assert.Equal(1, mrk_windx)
                       main.TSM_Disp_Flatness.PerformClick()
                       Assert.Contains(Ui.Boxes, Function(b) b.StartsWith(" Invalid Range: The entire spectrum"))
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Colour_and_style_choice_is_kept_in_Phoenix_ini()
        Ui.Run(Sub()
                   Dim main = Open(1)
                   Dim ini = ini_path & INI_NAME
                   ' The ini text is saved and written back in Finally, so the colour choice does
                   ' not outlast the test.
                   Dim saved = File.ReadAllText(ini)
                   Try
                       Dim dlg = Phoenix.My.MyProject.Forms.DLGColor
                       Dim shown_style As Boolean
                       InDialog(main, dlg, Sub()
                                               ' Records the style the dialog shows on opening; the
                                               ' test expects lines.
                                               shown_style = dlg.RB_Lines.Checked
                                               dlg.Panel_Back.BackColor = Color.FromArgb(10, 20, 30)
                                               dlg.Panel_Draw.BackColor = Color.FromArgb(200, 100, 0)
                                               dlg.RB_Columns.Checked = True
                                               dlg.CB_FitLine.SelectedIndex = 2
                                               dlg.Button_Ok.PerformClick()
                                           End Sub)
                       main.TSM_Disp_ColStyle.PerformClick()
                       Assert.True(shown_style)
                       ' Colours are kept as red, green, blue byte triples.
                       Assert.Equal(New Byte() {10, 20, 30}, back)
                       Assert.Equal(New Byte() {200, 100, 0}, fore)
                       ' Choosing columns gives a draw_style of 3.
                       Assert.Equal(3, draw_style)
                       Assert.Equal(2, fitline_col)
                       ' The new background reaches the plot box at once, not only the ini file.
                       Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), graphs(1).PB_Plot.BackColor.ToArgb())
                       ' Reads the third value of the COLORS back entry, the blue component 30.
                       Assert.Equal(30, Get_ini_Para(ini, 3, "COLORS", "back", 256, -1))
                       ' Reads the second value of the COLORS draw entry, the green component 100.
                       Assert.Equal(100, Get_ini_Para(ini, 2, "COLORS", "draw", 256, -1))
                       Assert.Equal(3, Get_ini_Para(ini, 1, "COLORS", "drawstyle", 3, 0))
                       Assert.Equal(2, Get_ini_Para(ini, 1, "FIT", "LineCol", 7, 0))
                   Finally
                       File.WriteAllText(ini, saved)
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    ''' <summary>
    ''' Turns the markers of window idx on, calibrates them in unit (0.01 mm, PSD tilt, offset 500,
    ''' 154060 fm) through the Calibrate Marker dialog, then runs check.
    ''' </summary>
    Private Shared Sub WithCalibratedMarkers(ByVal idx As Byte, ByVal unit As Marker_Text, ByVal check As Action)
        Ui.Run(Sub()
                   Dim main = Open(idx)
                   Try
                       child_property(idx).marker = Nothing
                       main.TSM_Disp_Markers.Checked = False
                       main.TSM_Disp_Markers.PerformClick()
                       Dim dlg = Phoenix.My.MyProject.Forms.Marker_Cal
                       InDialog(main, dlg, Sub()
                                               ' The combo index is taken straight from the
                                               ' Marker_Text value, so the enum order must match
                                               ' the list order in the dialog.
                                               dlg.CB_Unit.SelectedIndex = unit
                                               dlg.NUD_Fact0.Value = 0.01D
                                               ' Alignment entry 1 ends up as a PSD_AlignMode of 2,
                                               ' as the calibration test checks.
                                               dlg.CB_Align.SelectedIndex = 1
                                               dlg.NUD_Offset1.Value = 500
                                               dlg.NUD_Lambda.Value = 154060
                                               dlg.Button_Ok.PerformClick()
                                           End Sub)
                       main.TSM_Set_CalibMarker.PerformClick()
                       check()
                   Finally
                       ' The calibration globals are shared, so they are reset here to keep other
                       ' tests in channel units.
                       mark_mode = Marker_Text.channel : x_fact(0) = 0 : PSD_AlignMode = 0 : det1_offset = 0 : lambda = 0
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Calibrated_markers_show_the_chosen_unit()
        WithCalibratedMarkers(1, Marker_Text.energy,
                              Sub()
                                  Assert.Equal(CInt(Marker_Text.energy), mark_mode)
                                  Assert.Equal(0.01, x_fact(0))
                                  Assert.Equal(2, PSD_AlignMode)
                                  Assert.Equal(500, det1_offset)
                                  Assert.Equal(154060UI, lambda)
                                  Assert.StartsWith(" &1: 1.290keV /", graphs(1).lbl_mark1.Text)
                              End Sub)
    End Sub

    <Fact>
    Public Sub Chord_distance_marker_is_two_pi_over_q()
        WithCalibratedMarkers(2, Marker_Text.chord_dist,
                              Sub()
                                  Dim chans = child_property(2).max_chan, q As Double
                                  ' Computes q with the same ScatteringVector_Length routine and
                                  ' inputs that marker 1 uses. The length is returned through q.
                                  ScatteringVector_Length(chans, det1_offset, CInt(x_fact(4)), child_property(2).marker(1), x_fact(0) / chans, x_fact(2) * chans / 1024, q)
                                  ' The chord distance is 2π / q, printed in scientific notation
                                  ' with two decimals and shown in nm.
                                  Assert.StartsWith(" &1:" & Format(2 * Math.PI / q, " ##0.00e-0 ") & "nm /", graphs(2).lbl_mark1.Text)
                              End Sub)
    End Sub

    <Fact>
    Public Sub Window_menu_arranges_shows_and_hides()
        Ui.Run(Sub()
                   Dim main = Open(1)
                   Try
                       main.TSM_WinHorizontal.PerformClick()
                       ' Tiling horizontally also checks the toolbar button and clears the cascade
                       ' item; tiled windows share a left edge.
                       Assert.True(main.TSB_TileHor.Checked)
                       Assert.False(main.TSM_WinCascade.Checked)
                       Assert.Equal(graphs(1).Left, graphs(2).Left)
                       main.TSM_WinVertical.PerformClick()
                       Assert.True(main.TSM_WinVertical.Checked)
                       Assert.False(main.TSM_WinHorizontal.Checked)
                       ' Vertical tiling places the windows side by side, so they share a top
                       ' edge.
                       Assert.Equal(graphs(1).Top, graphs(2).Top)

                       main.TSM_Disp_StatusBar.PerformClick()
                       Assert.False(main.StatusStrip.Visible)
                       main.TSM_Disp_StatusBar.PerformClick()
                       Assert.True(main.StatusStrip.Visible)

                       graphs(1).Close()
                       Ui.Pump(100)
                       ' Closing the energy window enables the menu item that can show it again.
                       Assert.True(main.TSM_ShowEnergy.Enabled)
                       main.TSM_ShowEnergy.PerformClick()
                       Assert.True(graphs(1).Visible)
                       ' Showing it again restores data type 1 and disables the item until the
                       ' next close.
                       Assert.Equal(1, child_property(1).data_typ)
                       Assert.False(main.TSM_ShowEnergy.Enabled)
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Online_data_shows_the_measurement_values()
        Ui.Run(Sub()
                   Dim main = Open(1)
                   Try
                       Dim dlg = Phoenix.My.MyProject.Forms.OnlineData
                       Dim rows As New Dictionary(Of String, String)
                       ' The dialog shows 12340 as 123.4 seconds, so RealTime counts in hundredths
                       ' of a second.
                       RealTime(0) = 12340
                       child_property(1).sum_cts = 4242
                       ' The rows are read while the dialog is open, because the test can only see
                       ' them from inside its message loop.
                       InDialog(main, dlg, Sub()
                                               For Each it As ListViewItem In dlg.LV_Data.Items
                                                   rows(it.Text) = it.SubItems(1).Text
                                               Next
                                               dlg.Button_Close.PerformClick()
                                           End Sub)
                       main.TSM_Disp_OnLineData.PerformClick()
                       Assert.Equal("123.4", rows("Real-Time [s]"))
                       Assert.Equal("4,242", rows("Energy counts"))
                       ' Started without a board, the high-voltage row reads "n.a.".
                       Assert.Equal("n.a.", rows("High-Voltage"))
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

End Class
