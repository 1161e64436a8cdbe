' Manages the four channel markers shown over the MDI plot windows, and pulls spectra from a USB
' acquisition device into shared module state. Marker_Init shows or hides the marker labels and
' places default markers. Marker_Select highlights one label and stores its number in mark_idx.
' Marker_Show turns each marker channel into label text in the unit chosen by mark_mode.
' Child_Init creates or refreshes a plot window and re-tiles the windows. Each Transfer routine
' sends a control string, then reads a full transfer and decodes the header words into shared
' globals such as daq_status, the rates and the high-voltage values.
Imports System.Math
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Module Basic_Routines


#Region "Set/ Delete Markers"

    ''' <summary>
    ''' Turns markers on or off for window idx. Turning them on never moves markers that are already
    ''' placed, except for the default placement described below. Turning them off works on the
    ''' window held in mrk_windx, not on the idx passed in.
    ''' </summary>
    Public Sub Marker_Init(ByVal mark_on As Boolean, ByVal idx As Byte)

        Dim Chan_max As Int32
        Dim Chan_min As Int32
        Dim Chan_range As Int32

        Dim mark_distance As Int32
        Dim n As Byte

        Chan_max = child_property(idx).max_chan
        Chan_min = child_property(idx).min_chan
        ' Chan_range is the visible channel span. It is used only to space the default marker
        ' positions.
        Chan_range = Chan_max - Chan_min

        If mark_on Then
            ' Gives the marker array indices 0 to 4, and only 1 to 4 are used. Preserve keeps
            ' positions from an earlier session, so turning markers off and on again leaves them
            ' where they were.
            ReDim Preserve child_property(idx).marker(4)

            graphs(idx).lbl_info1.Visible = False
            graphs(idx).lbl_info2.Visible = False


            If fit_windx = idx Then graphs(fit_windx).lbl_info3.Visible = False

            ' Defaults are set only while mrk_windx still equals MAX_WIN_IDX and marker 1 is still
            ' 0. With min_chan 0 and max_chan 1024, the spacing is 256 and the markers land at
            ' 128, 384, 640 and 896, which is the centre of each quarter.
            If (mrk_windx = MAX_WIN_IDX And child_property(idx).marker(1) = 0) Then
                mark_distance = Chan_range / 4
                For n = 1 To 4
                    child_property(idx).marker(n) = Chan_min + (n - 1) * mark_distance + mark_distance / 2
                Next
            End If

        Else    'markers off
            'determine info label position
            idx = mrk_windx
            ' Restores the info text that the markers replaced. The fit window gets lbl_info3
            ' back, the hom window is recalculated through Mean_Calc, and any other window is
            ' redrawn through Show_ChildInfo.
            If (fit_windx = idx) Then
                graphs(fit_windx).lbl_info3.Visible = True
            Else
                If (hom_windx = idx) Then
                    Mean_Calc()
                Else

                    Show_ChildInfo(idx)
                End If

            End If

            ' Redraws the plot so that the marker lines disappear.
            graphs(idx).PB_Plot.Refresh()

        End If

        ' Marker labels are switched only for windows whose data_typ is above 0. In the off case,
        ' idx has already been replaced by mrk_windx.
        If child_property(idx).data_typ > 0 Then
            If mark_on Then 'markers on
                graphs(idx).lbl_mark1.Visible = True
                graphs(idx).lbl_mark2.Visible = True
                graphs(idx).lbl_mark3.Visible = True
                graphs(idx).lbl_mark4.Visible = True

            Else
                'markers off
                graphs(idx).lbl_mark1.Visible = False
                graphs(idx).lbl_mark2.Visible = False
                graphs(idx).lbl_mark3.Visible = False
                graphs(idx).lbl_mark4.Visible = False
            End If


        End If

    End Sub
#End Region

#Region "Marker Window"
    ''' <summary>
    ''' Builds the four marker labels for window cnt. Each label is "name value / count", where
    ''' value is the marker channel converted by mark_mode and count is the raw value at that
    ''' channel. The labels are made visible for any cnt, but text is written only when cnt is the
    ''' marker window.
    ''' </summary>
    Public Sub Marker_Show(ByVal cnt As Byte)

        Dim elem As Int32
        Dim angle As Double
        Dim Chan_num As Int32
        Dim data_windx As Byte
        Dim samp_det_dist2 As Int32

        Dim vec_length As Double
        Dim samp_det_dist1 As Int32

        Dim pixelSizeDouble As Double
        Dim pixelSizeQuadr As Double
        Dim z_known_dist As Double
        Dim y_known_dist As Double

        Dim tb As String = String.Empty
        Dim ch As String = String.Empty
        Dim mark_txt(4) As String

        Dim detector_type As Byte
        Dim Zoomer_No As Byte
        Dim chan_limit As Int32
        Dim Chan_min As Int32
        Dim Chan_max As Int32

        ' data_typ picks the conversion in each case below. Type 2 and type 4 use geometric
        ' conversions, with type 4 also needing PSD_AlignMode 2 in most cases. Types 1 and 3 use
        ' the linear energy scale.
        detector_type = child_property(cnt).data_typ
        Zoomer_No = child_property(cnt).Zoom_Idx
        Chan_min = child_property(cnt).min_chan
        Chan_max = child_property(cnt).max_chan

        graphs(cnt).lbl_info1.Visible = False
        graphs(cnt).lbl_info2.Visible = False
        graphs(cnt).lbl_info3.Visible = False
        graphs(cnt).lbl_mark1.Visible = True
        graphs(cnt).lbl_mark2.Visible = True
        graphs(cnt).lbl_mark3.Visible = True
        graphs(cnt).lbl_mark4.Visible = True


        ' In a WinForms label with mnemonics enabled, the ampersand underlines the following digit
        ' instead of being shown.
        Static mark_names(4) As String
        mark_names(1) = " &1:"
        mark_names(2) = " &2:"
        mark_names(3) = " &3:"
        mark_names(4) = " &4:"

        If mrk_windx = cnt Then
            ' When this window is zoomed from another window, the counts are read from that source
            ' window's raw_data. chan_limit also comes from the source window's max_chan, so the
            ' scale does not follow the zoomed range.
            If Zoomer_No < MAX_WIN_IDX Then
                data_windx = Zoomer_No
                chan_limit = child_property(Zoomer_No).max_chan
            Else
                data_windx = cnt
                chan_limit = child_property(cnt).max_chan
            End If

            ' x_fact(0) and x_fact(1) are divided by chan_limit to give a size per channel.
            ' x_fact(2) and x_fact(3) are scaled by chan_limit/1024, so they are given for 1024
            ' channels: a value of 100 becomes 200 when chan_limit is 2048.
            pixelSizeDouble = (x_fact(0) / chan_limit)       'mm/channel, horizontal

            pixelSizeQuadr = x_fact(1) / chan_limit          'mm/channel, vertical
            y_known_dist = x_fact(2) * chan_limit / 1024     'pos marker 1 x
            z_known_dist = x_fact(3) * chan_limit / 1024     'pos marker 1 y

            ' The sample-detector distances are stored in Int32, so fractional x_fact values are
            ' rounded here.
            samp_det_dist1 = x_fact(4)
            samp_det_dist2 = x_fact(5)

            With child_property(cnt)

                ' Every case follows the same pattern. A marker outside min_chan..max_chan shows
                ' its channel number and "out of range". Otherwise the count text is built and the
                ' unit text depends on the detector type. Any detector type not handled by a case
                ' falls back to the plain channel number with "#".
                Select Case mark_mode

                    Case Marker_Text.channel    'channel number CHANNEL 0

                        For elem = 1 To 4
                            Chan_num = .marker(elem)
                            If Chan_num >= Chan_min And Chan_num <= Chan_max Then
                                ' CLng rounds the raw value plus the window's min_y offset to a
                                ' whole number. The "0.#" pattern therefore never shows a decimal
                                ' here.
                                ch = Format(CLng(raw_data(data_windx)(Chan_num) + child_property(cnt).min_y), "0.#")
                                If child_property(cnt).calc_mode = CALC_FFT Then      'fft mode
                                    ' In FFT mode, the channel is scaled by fft_x_fact and shown
                                    ' in scientific notation instead of as a channel number.
                                    tb = Format(Chan_num * fft_x_fact, " #0.000e-0")
                                    mark_txt(elem) = mark_names(elem) & tb & "# / " & ch
                                Else
                                    tb = Format(Chan_num, " ####")
                                    mark_txt(elem) = mark_names(elem) & tb & "# / " & ch
                                End If
                            Else
                                mark_txt(elem) = mark_names(elem) & Chan_num.ToString & " out of range "
                            End If
                        Next


                    Case Marker_Text.Q_value    'scattering vector q

                        For elem = 1 To 4
                            Chan_num = .marker(elem)

                            If Chan_num >= Chan_min And Chan_num <= Chan_max Then
                                ch = Format(CLng(raw_data(data_windx)(Chan_num) + child_property(cnt).min_y), "0.#")
                                If detector_type = 2 Then             'single detector
                                    ' vec_length is read after the call as the converted value.
                                    ' The type-2 path uses det1_offset, samp_det_dist1, the
                                    ' horizontal size and x_fact(2). The type-4 path uses the
                                    ' matching second set.
                                    ScatteringVector_Length(chan_limit, det1_offset, samp_det_dist1, Chan_num, pixelSizeDouble, y_known_dist, vec_length)
                                    tb = Format(vec_length, " #0.00e-0 ")
                                    mark_txt(elem) = mark_names(elem) & tb & "nm-1 /" & ch

                                ElseIf detector_type = 4 And PSD_AlignMode = 2 Then
                                    ScatteringVector_Length(chan_limit, det2_offset, samp_det_dist2, Chan_num, pixelSizeQuadr, z_known_dist, vec_length)
                                    tb = Format(vec_length, " ##0.000 ")
                                    mark_txt(elem) = mark_names(elem) & tb & "nm-1 /" & ch

                                Else
                                    ' vec_length is set here, but only the channel number is
                                    ' displayed.
                                    vec_length = Chan_num
                                    tb = Format(Chan_num, " ####")
                                    mark_txt(elem) = mark_names(elem) & tb & "# /" & ch
                                End If
                            Else
                                mark_txt(elem) = mark_names(elem) & Chan_num.ToString & " out of range "
                            End If

                        Next

                    Case Marker_Text.chord_dist '2PI/q

                        For elem = 1 To 4
                            Chan_num = .marker(elem)

                            If Chan_num >= Chan_min And Chan_num <= Chan_max Then
                                ch = Format(CLng(raw_data(data_windx)(Chan_num) + child_property(cnt).min_y), "0.#")
                                If detector_type = 2 Then             'single detector
                                    ScatteringVector_Length(chan_limit, det1_offset, samp_det_dist1, Chan_num, pixelSizeDouble, y_known_dist, vec_length)
                                    ' A zero vector length would make 2*PI/q divide by zero, so
                                    ' "n.a." is shown instead.
                                    tb = If(vec_length <> 0.0, Format(2 * PI / vec_length, " ##0.00e-0 ") & "nm", "n.a.")
                                    mark_txt(elem) = mark_names(elem) & tb & " /" & ch

                                ElseIf detector_type = 4 And PSD_AlignMode = 2 Then
                                    ScatteringVector_Length(chan_limit, det2_offset, samp_det_dist2, Chan_num, pixelSizeQuadr, z_known_dist, vec_length)
                                    tb = If(vec_length <> 0.0, Format(2 * PI / vec_length, " ##0.000 ") & "nm", "n.a.")
                                    mark_txt(elem) = mark_names(elem) & tb & " /" & ch

                                Else
                                    tb = Format(Chan_num, " ####")
                                    mark_txt(elem) = mark_names(elem) & tb & "# /" & ch
                                End If
                            Else
                                mark_txt(elem) = mark_names(elem) & Chan_num.ToString & " out of range "
                            End If

                        Next

                    Case Marker_Text.x_dist  'x_distance

                        For elem = 1 To 4
                            Chan_num = .marker(elem)

                            If Chan_num >= Chan_min And Chan_num <= Chan_max Then
                                ch = Format(CLng(raw_data(data_windx)(Chan_num) + child_property(cnt).min_y), "0.#")
                                If detector_type = 2 Then
                                    ' The conversion is skipped when x_fact(0) is 0, because the
                                    ' size per channel would then be 0. The test on the next line
                                    ' checks x_fact(0) again, because vec_length may still hold a
                                    ' value from the previous marker.
                                    If x_fact(0) <> 0 Then ScatteringVector_Length(chan_limit, det1_offset, samp_det_dist1, Chan_num, pixelSizeDouble, y_known_dist, vec_length)
                                    If x_fact(0) <> 0 And vec_length <> 0.0 Then    'avoid division by zero
                                        vec_length = 1 / vec_length     'x=1/q
                                        ' Precision grows as the value shrinks. A value of 150
                                        ' shows " 150.0", 42.1 shows " 42.10", and 0.25 shows "
                                        ' 0.250".
                                        tb = Format(vec_length, " #0.0")
                                        If Abs(vec_length) < 100.0 Then
                                            tb = Format(vec_length, " #0.00")
                                        End If
                                        If Abs(vec_length) < 10.0 Then
                                            tb = Format(vec_length, " #0.000")
                                        End If
                                        mark_txt(elem) = mark_names(elem) & tb & "nm /" & ch
                                    Else
                                        mark_txt(elem) = mark_names(elem) & "n.a. /" & ch
                                    End If

                                ElseIf detector_type = 4 And PSD_AlignMode = 2 Then
                                    ScatteringVector_Length(chan_limit, det2_offset, samp_det_dist2, Chan_num, pixelSizeQuadr, z_known_dist, vec_length)
                                    If vec_length <> 0.0 Then
                                        vec_length = 1 / vec_length     'x=1/q
                                        tb = Format(vec_length, " 0.0000 ")
                                        mark_txt(elem) = mark_names(elem) & tb & "nm /" & ch
                                    Else
                                        mark_txt(elem) = mark_names(elem) & "n.a. /" & ch
                                    End If

                                Else
                                    tb = Format(Chan_num, " ####")
                                    mark_txt(elem) = mark_names(elem) & tb & "# /" & ch
                                End If
                            Else
                                mark_txt(elem) = mark_names(elem) & Chan_num.ToString & " out of range "
                            End If

                        Next

                    ' The same conversion routine supplies the value here, and the result is shown
                    ' with a degree sign.
                    Case Marker_Text.angle    'Bragg angle

                        For elem = 1 To 4
                            Chan_num = .marker(elem)

                            If Chan_num >= Chan_min And Chan_num <= Chan_max Then
                                ch = Format(CLng(raw_data(data_windx)(Chan_num) + child_property(cnt).min_y), "0.#")

                                If detector_type = 2 Then
                                    ScatteringVector_Length(chan_limit, det1_offset, samp_det_dist1, Chan_num, pixelSizeDouble, y_known_dist, vec_length)
                                    tb = Format(vec_length, " #0.000")
                                    mark_txt(elem) = mark_names(elem) & tb & "° /" & ch


                                ElseIf detector_type = 4 And PSD_AlignMode = 2 Then
                                    ScatteringVector_Length(chan_limit, det2_offset, samp_det_dist2, Chan_num, pixelSizeQuadr, z_known_dist, vec_length)
                                    tb = Format(vec_length, " #0.00 ")
                                    mark_txt(elem) = mark_names(elem) & tb & "° /" & ch
                                Else
                                    tb = Format(Chan_num, " ####")
                                    mark_txt(elem) = mark_names(elem) & tb & "# /" & ch
                                End If
                            Else
                                mark_txt(elem) = mark_names(elem) & Chan_num.ToString & " out of range "
                            End If

                        Next

                    Case Marker_Text.energy    'kinetic energy

                        For elem = 1 To 4
                            Chan_num = .marker(elem)

                            If Chan_num >= Chan_min And Chan_num <= Chan_max Then
                                ch = Format(CLng(raw_data(data_windx)(Chan_num) + child_property(cnt).min_y), "0.#")

                                ' Energy is linear in the channel. Channel 500 with x_fact(0) =
                                ' 0.01 shows " 5.000keV".
                                If detector_type = 1 Or detector_type = 3 Then
                                    tb = Format(Chan_num * x_fact(0), " ##0.000") & "keV"
                                    mark_txt(elem) = mark_names(elem) & tb & " /" & ch

                                Else
                                    tb = Format(Chan_num, " ####")
                                    mark_txt(elem) = mark_names(elem) & tb & "# /" & ch
                                End If
                            Else
                                mark_txt(elem) = mark_names(elem) & Chan_num.ToString & " out of range "
                            End If

                        Next

                    Case Marker_Text.energy_nm    'wavelength nm

                        For elem = 1 To 4
                            Chan_num = .marker(elem)

                            If Chan_num >= Chan_min And Chan_num <= Chan_max Then
                                ch = Format(CLng(raw_data(data_windx)(Chan_num) + child_property(cnt).min_y), "0.#")

                                If detector_type = 1 Or detector_type = 3 Then
                                    ' Uses the same linear scale as the energy case, but formats
                                    ' the result to four decimals with an nm unit.
                                    tb = Format(Chan_num * x_fact(0), " 0.0000")
                                    mark_txt(elem) = mark_names(elem) & tb & "nm /" & ch

                                Else
                                    tb = Format(Chan_num, " ####")
                                    mark_txt(elem) = mark_names(elem) & tb & "# /" & ch
                                End If
                            Else
                                mark_txt(elem) = mark_names(elem) & Chan_num.ToString & " out of range "
                            End If

                        Next

                    Case Marker_Text.angle_mR    'angle in rad

                        For elem = 1 To 4
                            Chan_num = .marker(elem)

                            If Chan_num >= Chan_min And Chan_num <= Chan_max Then
                                ch = Format(CLng(raw_data(data_windx)(Chan_num) + child_property(cnt).min_y), "0.#")
                                If detector_type = 2 Then
                                    ' PI/180000 turns det1_offset from thousandths of a degree
                                    ' into radians. The arctangent term uses the channel's
                                    ' distance from the centre. With chan_limit 1024, channel 768,
                                    ' x_fact(0) 0.1 and offset 0, it gives atan(0.025) ≈ 0.025
                                    ' rad, shown as " 25.0mr".
                                    angle = CSng(det1_offset * PI / 180000 + Atan((Chan_num - (chan_limit / 2)) * x_fact(0) / chan_limit))
                                    tb = Format(angle * 1000, " #0.0")
                                    mark_txt(elem) = mark_names(elem) & tb & "mr /" & ch

                                ElseIf detector_type = 4 Then
                                    ' Unlike the other cases, this type-4 branch does not test
                                    ' PSD_AlignMode. It uses x_fact(1) and det2_offset.
                                    angle = CSng(det2_offset * PI / 180000 + Atan((Chan_num - (chan_limit / 2)) * x_fact(1) / chan_limit))
                                    tb = Format(angle * 1000, " #0.00 ")
                                    mark_txt(elem) = mark_names(elem) & tb & "mr /" & ch

                                Else
                                    tb = Format(Chan_num, " ####")
                                    mark_txt(elem) = mark_names(elem) & tb & "# /" & ch

                                End If

                            Else
                                mark_txt(elem) = mark_names(elem) & Chan_num.ToString & " out of range "
                            End If

                        Next

                End Select
                graphs(cnt).lbl_mark1.Text = mark_txt(1)
                graphs(cnt).lbl_mark2.Text = mark_txt(2)
                graphs(cnt).lbl_mark3.Text = mark_txt(3)
                graphs(cnt).lbl_mark4.Text = mark_txt(4)
                ' Each label's Left is set to the right edge of the label before it, using its
                ' current Width. The labels therefore form one row that starts wherever lbl_mark1
                ' sits.
                graphs(cnt).lbl_mark2.Left = graphs(cnt).lbl_mark1.Left + graphs(cnt).lbl_mark1.Width
                graphs(cnt).lbl_mark3.Left = graphs(cnt).lbl_mark2.Left + graphs(cnt).lbl_mark2.Width
                graphs(cnt).lbl_mark4.Left = graphs(cnt).lbl_mark3.Left + graphs(cnt).lbl_mark3.Width


            End With
        End If
    End Sub
#End Region


#Region "Marker Window"

    ''' <summary>
    ''' Marks act_mark as the active marker. All four labels are first reset to a black background
    ''' with their own text colour, then the chosen label is drawn with its colours swapped.
    ''' </summary>
    Public Sub Marker_Select(ByVal act_mark As Byte, ByVal idx As Byte)


        graphs(idx).lbl_mark1.BackColor = Color.Black
        graphs(idx).lbl_mark1.ForeColor = Color.Orchid
        graphs(idx).lbl_mark2.BackColor = Color.Black
        graphs(idx).lbl_mark2.ForeColor = Color.LawnGreen
        graphs(idx).lbl_mark3.BackColor = Color.Black
        graphs(idx).lbl_mark3.ForeColor = Color.LightSkyBlue
        graphs(idx).lbl_mark4.BackColor = Color.Black
        graphs(idx).lbl_mark4.ForeColor = Color.Yellow


        Select Case act_mark
            Case 1
                graphs(idx).lbl_mark1.BackColor = Color.Orchid
                graphs(idx).lbl_mark1.ForeColor = Color.Black
            Case 2
                graphs(idx).lbl_mark2.BackColor = Color.LawnGreen
                graphs(idx).lbl_mark2.ForeColor = Color.Black
            Case 3
                graphs(idx).lbl_mark3.BackColor = Color.LightSkyBlue
                graphs(idx).lbl_mark3.ForeColor = Color.Black
            Case 4
                graphs(idx).lbl_mark4.BackColor = Color.Yellow
                graphs(idx).lbl_mark4.ForeColor = Color.Black
        End Select

        ' Any act_mark outside 1 to 4 leaves no label highlighted, but it is still stored in
        ' mark_idx.
        mark_idx = act_mark
    End Sub

#End Region

    ''' <summary>
    ''' Prepares window idx for display. A new Child form is created, and WIN_FLG set, only when
    ''' data_typ is Plot_Window. Other types reuse the form already held in graphs(idx), which must
    ''' therefore exist.
    ''' </summary>
    Public Sub Child_Init(ByVal idx As Byte)


        Dim Chan_max_str As String
        Dim Chan_min_str As String


        ' The title shows the channel range, for example "Title (1 to 1024)". With the "####"
        ' pattern, a value of 0 formats as an empty string.
        Chan_min_str = Format(child_property(idx).min_chan, "####")
        Chan_max_str = Format(child_property(idx).max_chan, "####")
        Dim dl_backcol As Color = Color.FromArgb(back(0), back(1), back(2))    'Background color

        If child_property(idx).data_typ = Det_Typ.Plot_Window Then
            graphs(idx) = New Child With {.MdiParent = MdiMain, .Tag = idx}
            WIN_FLG = True
        End If

        graphs(idx).Text = child_property(idx).title & " (" & Chan_min_str & " to " & Chan_max_str & ")"

        ' A minimized window is restored to normal before its colours and contents are refreshed.
        If graphs(idx).WindowState = FormWindowState.Minimized Then
            graphs(idx).WindowState = FormWindowState.Normal
        End If

        With graphs(idx)
            ' Background colour comes from the three entries of the shared back array, used as
            ' red, green and blue.
            .PB_Plot.BackColor = dl_backcol

            ' Newly created plot windows are shown. Existing detector windows only repaint with
            ' the new background.
            If child_property(idx).data_typ <> Det_Typ.Plot_Window Then
                .PB_Plot.Refresh()
            Else
                .Show()
            End If
        End With

        'uncheck flatness option
        If graphs(idx).WindowState = FormWindowState.Minimized Then
            ' Clears the flatness menu check only if the window is still minimized at this point.
            If MdiMain.TSM_Disp_Flatness.Checked = True Then MdiMain.TSM_Disp_Flatness.Checked = False
        End If


        'rearrangement of child windows (display)
        If (MdiMain.TSM_WinAutoArrange.Checked = True) Then
            ' Re-tiles by clicking the toolbar buttons. If more than one layout item is checked,
            ' each checked layout runs in turn.
            If (MdiMain.TSM_WinVertical.Checked = True) Then MdiMain.TSB_TileVert.PerformClick()
            If (MdiMain.TSM_WinHorizontal.Checked = True) Then MdiMain.TSB_TileHor.PerformClick()
            If (MdiMain.TSM_WinCascade.Checked = True) Then MdiMain.TSB_Cascade.PerformClick()
        End If

    End Sub

    ''' <summary>
    ''' Reads in_hex two digits at a time and appends the character with that code, skipping "00"
    ''' pairs. For example, "4100" yields the single character with code 65. An odd length makes the
    ''' last piece a single digit, and a non-hex pair makes CInt throw.
    ''' </summary>
    Public Function Conv_hex2char(ByVal in_hex As String) As String
        Dim text As String = String.Empty
        Dim szTmp As String
        Dim x As Int32
        For x = 1 To in_hex.Length Step 2
            szTmp = Mid(in_hex, x, 2)
            If szTmp <> "00" Then
                text &= Chr(CInt("&h" & szTmp))
            End If
        Next x
        Conv_hex2char = text
    End Function

    ''' <summary>
    ''' Reads the first energy spectrum into data at indices 1 to max_chan of child_property(1), so
    ''' the caller's array must reach at least that index. Any exception inside the Try is caught
    ''' and ignored, and globals already assigned keep their new values.
    ''' </summary>
    Public Sub Transfer_EGY1(ByVal data() As Int32)

        Dim ChanNo As Int32
        Dim bytepos As Int32
        Dim word_idx As Byte
        Dim daten_status As String = String.Empty
        Dim data_sum As Double
        Dim maxy As Double
        Dim Chan_lim As Int32 = child_property(1).max_chan       'maximum energy value
        Dim data_single(Chan_lim) As UInt32
        Dim t_str As String
        Dim t_dat As Boolean = DAT_FLG
        Dim ParWord(16) As UInt32

        Try
            If DEV_FLG Then     'USB is initialized
                ' The control string depends on whether daq_status shows an acquisition or
                ' injection state. daq_status is itself rewritten from the header further down.
                If daq_status = Daq_State.a_DAQ Or daq_status = Daq_State.b_DAQ Or daq_status = Daq_State.Inject Then
                    t_str = "400121DE01FE00"
                Else

                    t_str = "400120DF01FE00"
                End If
                ' The data read runs only after the control transfer returns USBMsg_Ok.
                daten_status = USB_Ctrl_Trans(t_str, String.Empty)
                If daten_status = USBMsg_Ok Then        'check first and then read

                    ' Requests four bytes per channel, so 1024 channels ask for 4096 bytes.
                    ChanNo = (Chan_lim * 4)   '4 data per channel (each 8 bits)

                    ' USB_Data_Xfer fills the ParByte header, data_single, maxy and data_sum,
                    ' which are all read after the call.
                    daten_status = USB_Data_Xfer(USB_FULL_TRANSFER, DataStart, DataWidth, ChanNo, ParByte, data_single, maxy, data_sum)

                    If daten_status = USBMsg_Ok Then

                        ' Puts DAT_FLG back to the value captured on entry, so a change made
                        ' during the transfer calls does not persist.
                        DAT_FLG = t_dat

                        ' The header bytes form little-endian 32-bit words. Bytes 0 to 3 build
                        ' ParWord(1), because word_idx starts at 0 and is raised first. ParWord
                        ' holds words 1 to 16, which is a DataStart of up to 64 bytes.
                        For ChanNo = 0 To DataStart - 1 Step 4
                            word_idx += 1
                            For bytepos = 0 To 3
                                ' ParWord is freshly zeroed on each call, so += assembles the word
                                ' byte by byte. A byte of &H12 at position 1 adds &H1200.
                                ParWord(word_idx) += ParByte(ChanNo + bytepos) * Pow(2, 8 * bytepos)
                            Next bytepos
                        Next ChanNo

                        ' Copies counts one to one from index 1 upward. Index 0 of data is left
                        ' unchanged.
                        For ChanNo = 1 To Chan_lim
                            data(ChanNo) = data_single(ChanNo)
                        Next ChanNo
                        child_property(1).max_y = maxy
                        ' Splits ParWord(7) into three fields: the top 8 bits hold the total
                        ' frames, the next 8 bits hold the zero-based frame, and the low 16 bits
                        ' hold the idle time. &H03010050 gives 3 frames, ActFrameNo 2 and IdleTime
                        ' 80.
                        TotalNoFrames = ParWord(7) \ 2 ^ 24
                        ActFrameNo = CInt((ParWord(7) - TotalNoFrames * 2 ^ 24) \ 2 ^ 16) + 1  'added 1 to get range of 1 to ntf
                        IdleTime = ParWord(7) - (TotalNoFrames * 2 ^ 24) - ((ActFrameNo - 1) * 2 ^ 16)
                        '*********** 2. Parameter words from ActFrame *************
                        PresetActFrame = ParWord(8)
                        ADC_Rate(0) = ParWord(9)
                        EGY_Rate(0) = ParWord(10)
                        POS_Rate(0) = ParWord(11)
                        DET_Rate(0) = ParWord(12)
                        RealTime(0) = ParWord(13)
                        ' The high 16 bits of ParWord(14) give the target value and the low 16
                        ' bits give the actual value. &H00C80064 gives a target of 200 and an
                        ' actual of 100.
                        HVC_TargetVal(0) = ParWord(14) \ &H10000
                        HVC_ActualVal(0) = ParWord(14) - (HVC_TargetVal(0) * 2 ^ 16)
                        LiveEndTime(0) = ParWord(15)
                        ' Only the low six bits are kept. The new daq_status decides which control
                        ' string the next transfer sends.
                        daq_status = (ParWord(16) And &H3F)

                        ' Builds a 64-bit total count from ParWord(3) as the low word and
                        ' ParWord(4) as the high word. With 5 and 1, the total is 4294967301.
                        child_property(1).sum_cts = ParWord(3) + ParWord(4) * 2 ^ 32
                        ' Only this energy channel writes the high-voltage values to the main
                        ' window labels.
                        MdiMain.Label1.Text = "Target: " & CStr(HVC_TargetVal(0))
                        MdiMain.Label2.Text = "Actual: " & CStr(HVC_ActualVal(0))

                    ElseIf daten_status = USBMsg_BufSize Then
                        ' A buffer-size status beeps. Any other non-OK status returns without a
                        ' signal.
                        Beep()
                    End If
                End If
            ElseIf Not DEV_FLG And Not DAT_FLG Then
                ' Without a device and without loaded data, generated data is used for this
                ' detector. When DAT_FLG is set and there is no device, nothing changes.
                DummyData_Create(Detector.Energy_CH1)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reads the position spectrum in the same way as Transfer_EGY1, but uses child_property(2) and
    ''' the POS_CH1 control string. Its rates go to slot 0, which is shared with energy channel 1.
    ''' </summary>
    Public Sub Transfer_POS1(ByVal data() As Int32)


        Dim ChanNo As Int32
        Dim bytepos As Int32
        Dim word_idx As Byte
        Dim daten_status As String = String.Empty
        Dim data_sum As Double
        Dim maxy As Double
        Dim Chan_lim As Int32 = child_property(2).max_chan       'maximum energy value
        Dim data_single(Chan_lim) As UInt32
        Dim t_str As String
        Dim t_dat As Boolean = DAT_FLG
        Dim ParWord(16) As UInt32

        Try
            If DEV_FLG Then     'USB is initialized
                If daq_status = Daq_State.a_DAQ Or daq_status = Daq_State.b_DAQ Or daq_status = Daq_State.Inject Then
                    t_str = "400121DE02FD00"
                Else

                    t_str = "400120DF02FD00"
                End If
                daten_status = USB_Ctrl_Trans(t_str, String.Empty)
                If daten_status = USBMsg_Ok Then        'check first and then read

                    ChanNo = (Chan_lim * 4)   '4 data per channel (each 8 bits)

                    daten_status = USB_Data_Xfer(USB_FULL_TRANSFER, DataStart, DataWidth, ChanNo, ParByte, data_single, maxy, data_sum)

                    If daten_status = USBMsg_Ok Then

                        DAT_FLG = t_dat

                        ' Same little-endian header decoding as in Transfer_EGY1, building words 1
                        ' to DataStart/4.
                        For ChanNo = 0 To DataStart - 1 Step 4
                            word_idx += 1
                            For bytepos = 0 To 3
                                ParWord(word_idx) += ParByte(ChanNo + bytepos) * Pow(2, 8 * bytepos)
                            Next bytepos
                        Next ChanNo

                        For ChanNo = 1 To Chan_lim
                            data(ChanNo) = data_single(ChanNo)
                        Next ChanNo
                        child_property(2).max_y = maxy
                        ' Frame counters and idle time are shared globals, so whichever transfer
                        ' runs last sets their values.
                        TotalNoFrames = ParWord(7) \ 2 ^ 24
                        ActFrameNo = CInt((ParWord(7) - TotalNoFrames * 2 ^ 24) \ 2 ^ 16) + 1  'added 1 to get range of 1 to ntf
                        IdleTime = ParWord(7) - (TotalNoFrames * 2 ^ 24) - ((ActFrameNo - 1) * 2 ^ 16)
                        '*********** 2. Parameter words from ActFrame *************
                        PresetActFrame = ParWord(8)
                        ADC_Rate(0) = ParWord(9)
                        EGY_Rate(0) = ParWord(10)
                        POS_Rate(0) = ParWord(11)
                        DET_Rate(0) = ParWord(12)
                        RealTime(0) = ParWord(13)
                        HVC_TargetVal(0) = ParWord(14) \ &H10000
                        HVC_ActualVal(0) = ParWord(14) - (HVC_TargetVal(0) * 2 ^ 16)
                        LiveEndTime(0) = ParWord(15)
                        daq_status = (ParWord(16) And &H3F)

                        ' The position total uses header words 5 and 6, where the energy transfers
                        ' use words 3 and 4.
                        child_property(2).sum_cts = ParWord(5) + ParWord(6) * 2 ^ 32

                    ElseIf daten_status = USBMsg_BufSize Then
                        Beep()
                    End If
                End If
            ElseIf Not DEV_FLG And Not DAT_FLG Then
                ' Without a device or loaded data, generated position data is created instead.
                DummyData_Create(Detector.POS_CH1)
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reads the second energy spectrum in the same way as Transfer_EGY1, into
    ''' child_property(Detector.Energy_CH2). Its rates, real time, high-voltage values and live end
    ''' time go to slot 1.
    ''' </summary>
    Public Sub Transfer_EGY2(ByVal data() As Int32)


        Dim ChanNo As Int32
        Dim bytepos As Int32
        Dim word_idx As Byte
        Dim daten_status As String = String.Empty
        Dim data_sum As Double
        Dim maxy As Double
        Dim Chan_lim As Int32 = child_property(Detector.Energy_CH2).max_chan       'maximum energy value
        Dim data_single(Chan_lim) As UInt32
        Dim t_str As String
        Dim t_dat As Boolean = DAT_FLG
        Dim ParWord(16) As UInt32

        Try
            If DEV_FLG Then     'USB is initialized
                If daq_status = Daq_State.a_DAQ Or daq_status = Daq_State.b_DAQ Or daq_status = Daq_State.Inject Then
                    t_str = "400121DE03FC00"
                Else

                    t_str = "400120DF03FC00"
                End If
                daten_status = USB_Ctrl_Trans(t_str, String.Empty)
                If daten_status = USBMsg_Ok Then        'check first and then read

                    ChanNo = (Chan_lim * 4)   '4 data per channel (each 8 bits)

                    daten_status = USB_Data_Xfer(USB_FULL_TRANSFER, DataStart, DataWidth, ChanNo, ParByte, data_single, maxy, data_sum)

                    If daten_status = USBMsg_Ok Then

                        DAT_FLG = t_dat

                        ' The header is decoded as in the other transfers. ParWord is local, so no
                        ' words carry over between calls.
                        For ChanNo = 0 To DataStart - 1 Step 4
                            word_idx += 1
                            For bytepos = 0 To 3
                                ParWord(word_idx) += ParByte(ChanNo + bytepos) * Pow(2, 8 * bytepos)
                            Next bytepos
                        Next ChanNo

                        For ChanNo = 1 To Chan_lim
                            data(ChanNo) = data_single(ChanNo)
                        Next ChanNo
                        ' maxy from the transfer becomes the vertical limit for this channel's
                        ' window.
                        child_property(Detector.Energy_CH2).max_y = maxy
                        TotalNoFrames = ParWord(7) \ 2 ^ 24
                        ActFrameNo = CInt((ParWord(7) - TotalNoFrames * 2 ^ 24) \ 2 ^ 16) + 1  'added 1 to get range of 1 to ntf
                        IdleTime = ParWord(7) - (TotalNoFrames * 2 ^ 24) - ((ActFrameNo - 1) * 2 ^ 16)
                        '*********** 2. Parameter words from ActFrame *************
                        PresetActFrame = ParWord(8)
                        ' Slot 1 keeps these values apart from channel 1's slot 0. The frame
                        ' counters and daq_status are still shared between channels.
                        ADC_Rate(1) = ParWord(9)
                        EGY_Rate(1) = ParWord(10)
                        POS_Rate(1) = ParWord(11)
                        DET_Rate(1) = ParWord(12)
                        RealTime(1) = ParWord(13)
                        HVC_TargetVal(1) = ParWord(14) \ &H10000
                        HVC_ActualVal(1) = ParWord(14) - (HVC_TargetVal(1) * 2 ^ 16)
                        LiveEndTime(1) = ParWord(15)
                        daq_status = (ParWord(16) And &H3F)

                        ' Uses header words 3 and 4, the same pair as channel 1, for the 64-bit
                        ' total.
                        child_property(Detector.Energy_CH2).sum_cts = ParWord(3) + ParWord(4) * 2 ^ 32

                    ElseIf daten_status = USBMsg_BufSize Then
                        Beep()
                    End If
                End If
            ElseIf Not DEV_FLG And Not DAT_FLG Then
                ' Without a device or loaded data, generated data is created for energy channel 2.
                DummyData_Create(Detector.Energy_CH2)
            End If

        Catch ex As Exception
        End Try

    End Sub

End Module
