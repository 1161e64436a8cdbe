' Drives the child graph windows of the MDI main form from per-window state in child_property and
' sample arrays in raw_data, together with USB exchanges with the acquisition hardware.
' ReadDAQPara and SaveMulti_DAQ read parameter blocks over USB_Ctrl_Trans into shared globals,
' while Child_ON_OFF and Child_Change assign data types and titles to windows 1 to 4. The plotting
' routines take the data source from Zoom_Idx, derive a power-of-two Y scale from max_y or manu_Y,
' write the annotation labels for the window's role and draw with the routine chosen by
' draw_style. The Y-scale handlers change manu_Y or Log_Flg on the active child and then repaint
' it through Plot_Child_Only.
Option Strict Off
Option Explicit On
Imports System.Math

Partial Module Basic_Routines

    'data structure for DAQ parameter table  ReadBack


    Private Sub SaveMulti_DAQ()

        ' Reads the start and end frame of a multiframe series, then two 32-bit values per frame
        ' from the device into multi_par, and finally opens File_Select in save mode. The refresh
        ' timer is off for the whole sequence.
        Dim i As Byte, ActFrame As Byte
        Dim SendStr As String, Rec_Str As String
        Dim reply_len As Byte
        Dim str1 As String, str2 As String

        ' Disabled before any USB exchange and re-enabled only after the modal save dialog closes,
        ' so no timer tick runs in between.
        MdiMain.Timer_Refresh.Enabled = False

        'Initialize the Multi PSD sampling parameters
        SendStr = "C00353AC01FE02"
        Rec_Str = USB_Ctrl_Trans(SendStr, String.Empty)
        ' Characters 13-14 of a command hold the expected reply size in bytes as hex. Doubling it
        ' gives the number of hex characters, since each byte arrives as two.
        reply_len = Convert.ToByte(Mid(SendStr, 13, 2), 16) * 2
        If Rec_Str.Length = reply_len Then
            ' Only a reply of exactly that length updates first_frame and last_frame. Otherwise
            ' the values from an earlier call stay in place and drive the row indexing below.
            first_frame = Convert.ToByte(Mid(Rec_Str, 1, 2), 16)
            last_frame = Convert.ToByte(Mid(Rec_Str, 3, 4), 16)
        End If

        ActFrame = ActFrameNo 'ActFrame indicates the PSD Multiframe Number
        ' When MULTI_BRK is set, the frame count is reduced by one, so the loop stops one frame
        ' short of ActFrameNo.
        If MULTI_BRK Then ActFrame -= 1

        ' The series' frame i is measurement first_frame + i - 1, row first_frame + i - 2 of
        ' multi_par. The first command's value goes to column 0 and the second's to column 1. A
        ' reply of the wrong length leaves that cell as it was.
        For i = 1 To ActFrame
            'READ THE PSD -1 MULTIFRAME DATA
            str1 = "C00354AB01" & Hex(i).PadLeft(2, "0"c) & "04"
            ' The frame number goes into both commands as two hex digits, so frame 10 becomes 0A.
            ' Both commands end in 04, so each expects 8 hex characters, which are read whole as
            ' one 32-bit value.
            str2 = "C00355AA01" & Hex(i).PadLeft(2, "0"c) & "04"
            Rec_Str = USB_Ctrl_Trans(str1, String.Empty)
            reply_len = Convert.ToByte(Mid(str1, 13, 2), 16) * 2
            If Rec_Str.Length = reply_len Then
                multi_par(first_frame - 2 + i, 0) = Convert.ToInt64(Mid(Rec_Str, 1, 8), 16)
            End If
            Rec_Str = USB_Ctrl_Trans(str2, String.Empty)
            reply_len = Convert.ToByte(Mid(str2, 13, 2), 16) * 2
            If Rec_Str.Length = reply_len Then
                multi_par(first_frame - 2 + i, 1) = Convert.ToInt64(Mid(Rec_Str, 1, 8), 16)
            End If
        Next i

        ' Sets the shared file-selection mode before opening the dialog modally. Execution
        ' continues below only after the dialog closes.
        fsel_mode = SAVE_MMP
        File_Select.ShowDialog()

        MdiMain.Timer_Refresh.Enabled = True

    End Sub

    '******************************************************************************
    '       Print Child Window Annotation in X-window
    '******************************************************************************
    Sub Show_ChildInfo(ByVal idx As Byte)

        ' Fills the two annotation labels of window idx with the scale mode and ceiling, and with
        ' the data minimum, maximum and sum. It hides lbl_info3, which Mean_Calc uses instead.
        Dim max_scale As Double
        Dim max_data As Double
        Dim min_data As Double
        Dim scale_str As String

        ' A nonzero manu_Y means manual scaling and overrides auto_Y. The ceiling is 2 raised to
        ' that exponent, so auto_Y 10 gives Max = 1,024.
        If child_property(idx).manu_Y = 0 Then
            max_scale = (2 ^ child_property(idx).auto_Y)
        Else
            max_scale = (2 ^ child_property(idx).manu_Y)
        End If
        ' The displayed data maximum is max_y plus min_y, and a sum of exactly 1 is shown as 0.
        max_data = child_property(idx).max_y + child_property(idx).min_y
        If max_data = 1.0 Then max_data = 0.0
        min_data = child_property(idx).min_y
        If child_property(idx).Log_Flg Then
            scale_str = " LOG -"
        Else
            scale_str = " LIN -"
        End If
        If child_property(idx).manu_Y = 0 Then
            scale_str = scale_str & " AUTO"
        Else
            scale_str = scale_str & " MANU"
        End If

        graphs(idx).lbl_info1.Visible = True
        graphs(idx).lbl_info2.Visible = True
        graphs(idx).lbl_info3.Visible = False

        graphs(idx).lbl_info1.Text = " Scale: " & scale_str & ", Max = " & Format(max_scale, "#,###,###,##0 ")
        ' lbl_info2 is placed 10 pixels right of lbl_info1 after lbl_info1's text has been set, so
        ' it takes lbl_info1's width at that moment.
        graphs(idx).lbl_info2.Left = graphs(idx).lbl_info1.Width + 10
        graphs(idx).lbl_info2.Text = " Data:  " & "Min = " & Format(min_data, "#,###,###,##0") & _
                        ", Max = " & Format(max_data, "#,###,###,##0") & _
                        ", Sum = " & Format(child_property(idx).sum_cts, "###,###,###,##0 ")

    End Sub

    '********************************************************************
    '   Initialization of a zoomed window
    '********************************************************************
    Sub Zoom_Initialize(ByVal X1 As Int32, ByVal X2 As Int32)

        ' Shows channels X1 to X2 of the active child in a zoom window. This is either the active
        ' window itself, or a new window whose Zoom_Idx points back at the active one so that its
        ' drawing reads the source's raw_data.
        Dim Zoom_source As Byte
        Dim w_new As Byte
        Dim win_name As String

        Zoom_source = MdiMain.ActiveMdiChild.Tag 'Grep the Active Child Number
        ' A Zoom_Idx below MAX_WIN_IDX means the active window already takes its data from another
        ' window. It is therefore re-ranged in place and keeps its title, and no further window is
        ' opened.
        If child_property(Zoom_source).Zoom_Idx < MAX_WIN_IDX Then 'Parent window is a real graph,
            'not a zoomed window
            w_new = Zoom_source 'child Idx for syncho Y-Val between Parent & Child
            win_name = child_property(Zoom_source).title 'Real Window Title
        Else
            ' A fresh window inherits min_y and Dyn_Flg from the source, and setting Zoom_Idx to
            ' Zoom_source makes the plot routines read raw_data(Zoom_source).
            w_new = GetNewWinIdx()
            win_name = child_property(Zoom_source).title & " zoomed" 'Zoomed Window Title
            child_property(w_new).min_y = child_property(Zoom_source).min_y
            child_property(w_new).Dyn_Flg = child_property(Zoom_source).Dyn_Flg
            child_property(w_new).Zoom_Idx = Zoom_source
        End If

        child_property(w_new).title = win_name
        child_property(w_new).max_chan = X2
        child_property(w_new).min_chan = X1
        child_property(w_new).calc_mode = 0

        ' Child_Init runs after the title and channel range are set, and data_typ is copied from
        ' the source only afterwards.
        Child_Init(w_new)
        child_property(w_new).data_typ = child_property(Zoom_source).data_typ
        ' clr_data gets X2 - X1 + 3 elements, indices 0 to X2 - X1 + 2. For X1 = 100 and X2 = 199
        ' that is 102 elements.
        ReDim child_property(w_new).clr_data(0 To X2 - X1 + 2)
        ' Only odd data types copy lo_limit and up_limit from the source. Even types keep the
        ' values the target window already had.
        If Not (child_property(w_new).data_typ Mod 2 = 0) Then 'Get UP_Limit/LO_limit from Zoom_Source
            child_property(w_new).lo_limit = child_property(Zoom_source).lo_limit
            child_property(w_new).up_limit = child_property(Zoom_source).up_limit
        End If
        ' Zoom_Data runs last, once range, data type, limits and clr_data are all in place.
        Zoom_Data(w_new)
    End Sub

    '***************************************************************************
    'Convert SpeMonitor Child to New Data Type
    '***************************************************************************
    Sub Child_Change(ByVal windx As Byte)

        ' Windows 1 to 4 get fixed titles. Any other index keeps its current title but still has
        ' data_typ set to its own index.
        Select Case windx
            Case 1 : child_property(1).title = "Acquired Data: Energy"
            Case 2 : child_property(2).title = "Acquired Data: Position"
            Case 3 : child_property(3).title = "Acquired Data: PSD2 Energy"
            Case 4 : child_property(4).title = "Acquired Data: PSD2 Position"

        End Select
        ' data_typ is set before Child_Init, so the initialization sees the new type. The window
        ' index itself serves as the data source type.
        child_property(windx).data_typ = windx 'Convert the ParentChannel No. to DataSource Type

        Child_Init(windx) 'Initialize New Child Window with parameters new data type

    End Sub

    '******************************************************************************************
    ' Conversion of Detector / Sample Surface plane in reciprocal reciprocal length
    ' Input VALUES
    '  det_range     det_range = DMAX - DMIN
    '  psd_pb_offset   Position of straight beam [milli minutes]
    '  SampDet_dist  PSD - Sample Distance
    '  pos_marker    Channel of marker
    '  x_fact1, x_fact2  = single precision constants
    ' Output VALUES (all UNITs of returned value are in Angstroms)
    '  x_value       calculated scatt. vector length of marker position
    '******************************************************************************************
    Public Sub ScatteringVector_Length(ByVal det_range As Int32, ByVal psd_pb_offset As Int32, _
                             ByVal SampDet_dist As Int32, ByVal pos_marker As Int32, _
                             ByVal x_fact1 As Double, ByVal x_fact2 As Double, ByRef x_value As Double)

        ' Turns a marker channel into a scattering angle according to PSD_AlignMode and returns it
        ' through x_value. The result is either the angle in radians (mark_mode 4) or a value
        ' derived from that angle and lambda. Intermediate results are rounded to single precision
        ' with CSng.
        Dim pos_Chan As Double
        Dim pos_TanTheta As Double
        Dim pos_Theta As Double

        Select Case PSD_AlignMode 'Calculate scattering angle accorrding to PSDAlignMode
            Case 1 'translational mode
                ' The reference channel is half the detector range shifted by x_fact2. The angle
                ' is the arctangent of the marker's distance from it times x_fact1, so marker 600,
                ' reference 512 and x_fact1 0.001 give Atan(0.088).
                pos_Chan = CSng(det_range / 2 - x_fact2)
                pos_Theta = CSng(Atan((pos_marker - pos_Chan) * x_fact1))
            Case 2 'psd tilt mode
                ' psd_pb_offset * PI / 180000 converts thousandths of a degree to radians, so
                ' 45000 adds PI/4. The arctangent term here is measured from the plain half-range
                ' channel, without x_fact2.
                pos_Theta = CSng(psd_pb_offset * PI / 180000 + Atan((pos_marker - det_range / 2) * x_fact1))
            Case 3 'fix detector tilt mode
                pos_Chan = CSng(det_range / 2 - x_fact2)
                ' Applies Asin to the scaled channel distance and multiplies by SampDet_dist / 5,
                ' then takes 2 * Asin of that result divided back by SampDet_dist / 5. An Asin
                ' argument outside -1 to 1 yields NaN.
                pos_TanTheta = CSng(SampDet_dist / 5 * Asin((pos_marker - pos_Chan) * x_fact1 / 2))
                pos_Theta = CSng(2 * Asin(pos_TanTheta / (SampDet_dist / 5)))
        End Select

        ' Any PSD_AlignMode other than 1 to 3 leaves pos_Theta at 0, so x_value becomes 0 in both
        ' branches. Otherwise x_value = 2e6 * sin(theta / 2) / lambda, so theta = PI/3 gives 1e6 /
        ' lambda.
        If mark_mode = 4 Then
            x_value = pos_Theta
        Else
            x_value = CSng(2 * (1E+6 * Sin(pos_Theta / 2)) / lambda)
        End If

    End Sub

    Private Sub Mean_Calc()

        ' Shows the mean, standard deviation and relative deviation of the hom_windx window's
        ' channel range in lbl_info3 and hides the other two labels. The mean is also stored in
        ' AverageVal.
        Dim cur_child As ChildStatus
        Dim max_chan As Int32
        Dim min_chan As Int32
        Dim zoom_idx As Byte
        Dim num_chan As Int32
        Dim chan As Int32
        Dim mean_val As Double
        Dim sqr_sum As Double 'need higher resolution for summing squares
        Dim mean_string As String
        Dim std_dev As Double

        cur_child = child_property(hom_windx)

        max_chan = cur_child.max_chan
        min_chan = cur_child.min_chan
        ' A window with Zoom_Idx 17 or above holds its own data.
        zoom_idx = If(cur_child.Zoom_Idx >= MAX_WIN_IDX, hom_windx, cur_child.Zoom_Idx)

        ' num_chan is one less than the channel count. For min 10 and max 19 it is 9, so the mean
        ' divides sum_cts by 10 channels and the deviation divides by 9.
        num_chan = max_chan - min_chan

        graphs(hom_windx).lbl_info3.Visible = True
        graphs(hom_windx).lbl_info1.Visible = False
        graphs(hom_windx).lbl_info2.Visible = False


        mean_val = cur_child.sum_cts / (num_chan + 1)
        AverageVal = mean_val

        For chan = min_chan To max_chan
            ' Squared deviations come from raw_data of the data source window, indexed by absolute
            ' channel number.
            sqr_sum = sqr_sum + (raw_data(zoom_idx)(chan) - mean_val) ^ 2
        Next

        std_dev = Math.Sqrt(sqr_sum / num_chan)


        mean_string = " Mean Value: "
        mean_string = mean_string & Format(mean_val, "#,###,##0.0")
        ' A zero mean forms no ratio. A ratio above 1 is shown as n.a., otherwise as a percentage,
        ' so mean 200 with deviation 30 gives 15.00%.
        If mean_val <> 0 Then
            mean_string = mean_string & " / Standard Deviation: " & Format(std_dev, "#,###,##0.0")
            If (std_dev / mean_val) > 1 Then
                mean_string = mean_string & " / Delta (Std.Dev./Mean): " & "n.a. "
            Else
                mean_string = mean_string & " / Delta (Std.Dev./Mean): " & Format(std_dev / mean_val, "#0.00% ")
            End If
        Else
            mean_string = mean_string & " / Standard Deviation: " & "none "
            mean_string = mean_string & " / Delta (Std.Dev./Mean): " & "n.a. "
        End If
        graphs(hom_windx).lbl_info3.Text = mean_string

    End Sub

    Sub Plot_Child_Only(ByVal windx As Byte)

        ' Redraws one child window. It picks the data source through Zoom_Idx, derives the Y
        ' exponent and scale factor, updates the annotation for the window's role, then draws
        ' according to draw_style. Minimized windows and windows with data_typ 0 are skipped.
        Dim zoom_idx As Byte
        Dim exp_scale As Int32
        Dim y_fact As Double
        Dim max_data_value As Double
        Dim log_flg As Boolean
        Dim data_type As Byte


        log_flg = child_property(windx).Log_Flg
        data_type = child_property(windx).data_typ
        zoom_idx = child_property(windx).Zoom_Idx

        If graphs(windx).WindowState <> FormWindowState.Minimized And data_type > 0 Then

            If zoom_idx >= MAX_WIN_IDX Then
                zoom_idx = windx
            Else
                ' For a zoomed window, the source data is reloaded with Zoom_Data only while the
                ' toolbar refresh button is visible. max_y is then read from the source window,
                ' not from windx.
                If MdiMain.TSB_Refresh.Visible Then Zoom_Data(windx)
            End If

            max_data_value = child_property(zoom_idx).max_y

            If child_property(windx).manu_Y = 0 Then
                If max_data_value <> 0 Then
                    ' In automatic mode, the log of max_y divided by LOG2, plus 0.5, is rounded to
                    ' an integer on assignment. If max_y is exactly 2^exp_scale - 1, such as 1023
                    ' with exponent 10, the exponent rises to 11 so the peak stays below the top.
                    ' A zero maximum uses exponent 1.
                    exp_scale = Math.Log(max_data_value) / LOG2 + 0.5
                    If max_data_value = (2 ^ exp_scale - 1) Then exp_scale += 1
                Else
                    exp_scale = 1
                End If
                ' Only automatic mode writes auto_Y, which Show_ChildInfo and the manual step
                ' handlers read later.
                If child_property(windx).auto_Y <> exp_scale Then
                    child_property(windx).auto_Y = exp_scale
                End If
            Else
                exp_scale = child_property(windx).manu_Y
            End If
            ' y_fact maps the scale ceiling to 1000 units. A linear exponent of 10 gives 1000 /
            ' 1024, about 0.977, and a logarithmic exponent of 10 gives 1000 / ln 1024, about
            ' 144.3.
            If log_flg Then
                y_fact = 1000 / Math.Log(2 ^ exp_scale)
            Else
                y_fact = 1000 / (2 ^ exp_scale)
            End If

            'calculate SPINFO data and print it on top of childwindows
            Select Case windx
                ' fit_windx, hom_windx and mrk_windx are compared in that order. A window matching
                ' none of them gets the standard scale and data labels.
                Case fit_windx
                    Fitting.PlotFitCurve()
                Case hom_windx
                    Mean_Calc()
                Case mrk_windx
                    Marker_Show(windx)
                Case Else
                    Show_ChildInfo(windx)
            End Select


            'if not (data in dynamic mode and not single step)
            Select Case draw_style
                ' draw_style 1, 2 and 3 draw points, lines and columns. Any other value draws
                ' nothing after the labels have been updated.
                Case 1
                    WinDrawDynPoints(raw_data(zoom_idx), windx, y_fact)
                Case 2
                    WinDrawDynLines(raw_data(zoom_idx), windx, y_fact)
                Case 3
                    WinDrawDynCols(raw_data(zoom_idx), windx, y_fact)
            End Select

        End If
    End Sub
    '---------------------------------------------------------------------
    'Used from daq module.  Info already assigned so not needed
    '--------------------------------------------------------------------
    Sub Plot_Child_Data(ByVal windx As Byte)

        ' Same scaling and drawing as Plot_Child_Only, but without label updates or Zoom_Data.
        ' max_y is always taken from windx itself, even when the samples come from the source
        ' window.
        Dim zoom_idx As Byte
        Dim exp_scale As Int32
        Dim y_fact As Double
        Dim max_data_value As Double
        Dim log_flg As Boolean
        Dim data_type As Byte


        max_data_value = child_property(windx).max_y
        log_flg = child_property(windx).Log_Flg
        data_type = child_property(windx).data_typ
        zoom_idx = child_property(windx).Zoom_Idx

        If graphs(windx).WindowState <> FormWindowState.Minimized And data_type > 0 Then

            If zoom_idx >= MAX_WIN_IDX Then
                zoom_idx = windx
            End If

            If child_property(windx).manu_Y = 0 Then
                If max_data_value <> 0 Then
                    exp_scale = Math.Log(max_data_value) / LOG2 + 0.5
                    If max_data_value = (2 ^ exp_scale - 1) Then exp_scale += 1
                Else
                    exp_scale = 1
                End If
                If child_property(windx).auto_Y <> exp_scale Then
                    child_property(windx).auto_Y = exp_scale
                End If
            Else
                exp_scale = child_property(windx).manu_Y
            End If
            If log_flg Then
                y_fact = 1000 / Math.Log(2 ^ exp_scale)
            Else
                y_fact = 1000 / (2 ^ exp_scale)
            End If

            'if not (data in dynamic mode and not single step)
            Select Case draw_style
                Case 1
                    WinDrawDynPoints(raw_data(zoom_idx), windx, y_fact)
                Case 2
                    WinDrawDynLines(raw_data(zoom_idx), windx, y_fact)
                Case 3
                    WinDrawDynCols(raw_data(zoom_idx), windx, y_fact)
            End Select


        End If
    End Sub

    Public Sub ReadDAQPara()

        ' param_buffer slots 7 to 16 receive the ten 32-bit fields of a 40-byte reply. bufstr
        ' slots 1 to 40 hold the reply's bytes as decimal text.
        Dim param_buffer(16) As UInt32
        Dim temp_data_1 As UInt32
        Dim len1 As Byte
        Dim idx1 As Byte
        Dim idx2 As Byte
        Dim bufstr(64) As String
        Dim dat_fld_idx As Int32
        Dim byte_val As Byte
        Dim send_Str As String
        Dim Rec_Str As String = String.Empty

        ' Nothing is read, and DAQStatusMonitor is not called, unless DEV_FLG is set.
        If DEV_FLG Then

            If mux_psd1_active > 0 Then
                send_Str = "C00320DF01FE28"

                Rec_Str = USB_Ctrl_Trans(send_Str, String.Empty)
                len1 = Rec_Str.Length
                'Modifies wrong for not SampTime=1 msec. The SampleRate_reg is not readable
                dat_fld_idx = 0
                ' Only a reply of exactly 80 hex characters (40 bytes) is decoded. Any other
                ' length leaves every value from the previous read in place.
                If len1 = 80 Then
                    idx2 = 0
                    For idx1 = 1 To len1 Step 2
                        idx2 = idx2 + 1
                        bufstr(idx2) = CByte("&h" & Mid(Rec_Str, idx1, 2)).ToString
                    Next
                    ' idx1 runs 1, 5, ..., 37 over the 40 bytes. Each group of four is
                    ' little-endian, with the first byte weighted 1 and the fourth 2^24.
                    For idx1 = 1 To len1 / 2 Step 4
                        dat_fld_idx = dat_fld_idx + 1
                        For byte_val = 0 To 3
                            temp_data_1 = temp_data_1 + CUInt(CInt(bufstr(idx1 + byte_val)) * (2 ^ (8 * byte_val)))
                        Next
                        param_buffer(7 + dat_fld_idx - 1) = temp_data_1
                        temp_data_1 = 0
                    Next
                    ' The first field packs three values: the top byte is TotalNoFrames, the next
                    ' byte is ActFrameNo minus 1, and the low 16 bits are IdleTime. &H03020010
                    ' gives 3 frames, ActFrameNo 3 and IdleTime 16.
                    TotalNoFrames = param_buffer(7) \ 2 ^ 24
                    ActFrameNo = CInt((param_buffer(7) - TotalNoFrames * 2 ^ 24) \ 2 ^ 16) + 1
                    IdleTime = (param_buffer(7) - TotalNoFrames * 2 ^ 24 - (ActFrameNo - 1) * 2 ^ 16)
                    PresetActFrame = param_buffer(8)

                    ADC_Rate(0) = param_buffer(9)
                    EGY_Rate(0) = param_buffer(10)
                    POS_Rate(0) = param_buffer(11)
                    DET_Rate(0) = param_buffer(12)

                    RealTime(0) = param_buffer(13)
                    ' The high 16 bits of field 14 are the HV target and the low 16 bits the
                    ' actual value. daq_status keeps the low six bits of field 16.
                    HVC_TargetVal(0) = param_buffer(14) \ (2 ^ 16)
                    HVC_ActualVal(0) = param_buffer(14) - HVC_TargetVal(0) * 2 ^ 16
                    LiveEndTime(0) = param_buffer(15)
                    daq_status = (param_buffer(16) And &H3FUL) '= 6(15) Up_DAQ_ctrl_reg3
                End If

            End If

            ' The second detector uses the same layout but stores into index 1 of the per-detector
            ' arrays. The shared frame, idle-time, preset and status globals are overwritten, so
            ' with both detectors active they hold the second detector's values.
            If mux_psd2_active > 0 Then
                send_Str = "C00320DF02FD28"
                Rec_Str = USB_Ctrl_Trans(send_Str, String.Empty)
                len1 = Rec_Str.Length
                'Modifies wrong for nSampTime=1 msec. The SampleRate_reg is not readable
                dat_fld_idx = 0
                If len1 = 80 Then
                    idx2 = 0
                    For idx1 = 1 To len1 Step 2
                        idx2 = idx2 + 1
                        bufstr(idx2) = CByte("&h" & Mid(Rec_Str, idx1, 2)).ToString
                    Next
                    For idx1 = 1 To len1 / 2 Step 4
                        dat_fld_idx = dat_fld_idx + 1
                        For byte_val = 0 To 3
                            temp_data_1 = temp_data_1 + CUInt(CInt(bufstr(idx1 + byte_val)) * (2 ^ (8 * byte_val)))
                        Next
                        param_buffer(7 + dat_fld_idx - 1) = temp_data_1
                        temp_data_1 = 0
                    Next
                    TotalNoFrames = param_buffer(7) \ 2 ^ 24
                    ActFrameNo = CInt((param_buffer(7) - TotalNoFrames * 2 ^ 24) \ 2 ^ 16) + 1
                    IdleTime = (param_buffer(7) - TotalNoFrames * 2 ^ 24 - (ActFrameNo - 1) * 2 ^ 16)
                    PresetActFrame = param_buffer(8)

                    ADC_Rate(1) = param_buffer(9)
                    EGY_Rate(1) = param_buffer(10)
                    POS_Rate(1) = param_buffer(11)
                    DET_Rate(1) = param_buffer(12)

                    RealTime(1) = param_buffer(13)
                    HVC_TargetVal(1) = param_buffer(14) \ (2 ^ 16)
                    HVC_ActualVal(1) = param_buffer(14) - HVC_TargetVal(1) * 2 ^ 16
                    LiveEndTime(1) = param_buffer(15)
                    daq_status = (param_buffer(16) And &H3FUL) '= 6(15) Up_DAQ_ctrl_reg3
                End If

            End If

            ' Runs whenever DEV_FLG is set, even if neither reply was accepted.
            DAQStatusMonitor()

        End If

    End Sub

    '---------------------------------------------------------------------------
    'Redraw Child Windows
    'Not called from DAQ.  DAQ has own routine
    '---------------------------------------------------------------------------
    Public Sub ReDrawAll()
        ' Walks over the child windows starting from the active one, redrawing each visible window
        ' that has a data type, with labels, data and X scale. The loop runs UBound(graphs) + 1
        ' times, and active_child advances at the end of each pass.
        Dim child_idx As Byte
        Dim max_idx As Byte
        Dim idx As Byte
        Dim zoom_idx As Byte
        Dim data_type As Byte
        Dim Exp_scale As Int32
        Dim Y_fact As Double
        Dim Log_Flg As Boolean
        Dim Max_data_val As Double

        Dim active_child As Byte


        active_child = MdiMain.ActiveMdiChild.Tag

        max_idx = UBound(graphs)
        For child_idx = 0 To max_idx
            Max_data_val = child_property(active_child).max_y
            Log_Flg = child_property(active_child).Log_Flg
            zoom_idx = child_property(active_child).Zoom_Idx
            data_type = child_property(active_child).data_typ

            If graphs(active_child).WindowState <> FormWindowState.Minimized And data_type > 0 Then
                'Zoom the new Y-Size on child window only if in_manual mode
                If child_property(active_child).manu_Y = 0 Then  'check if y_scale in automatic mode
                    If Max_data_val <> 0 Then
                        Exp_scale = Math.Log(Max_data_val) / LOG2 + 0.5
                        If Max_data_val = (2 ^ Exp_scale - 1) Then Exp_scale += 1
                    Else
                        Exp_scale = 1
                    End If
                    If child_property(active_child).auto_Y <> Exp_scale Then
                        child_property(active_child).auto_Y = Exp_scale
                    End If

                Else
                    Exp_scale = child_property(active_child).manu_Y
                End If
                If Log_Flg Then
                    Y_fact = 1000 / Math.Log(2 ^ Exp_scale)
                Else
                    Y_fact = 1000 / (2 ^ Exp_scale)
                End If

                ' This is the inverse of the test in Plot_Child_Only, with the same outcome. A
                ' Zoom_Idx below MAX_WIN_IDX draws the source window's raw_data, otherwise the
                ' window's own.
                If zoom_idx < MAX_WIN_IDX Then 'child is not a zoomed graph
                    idx = zoom_idx
                Else 'draw zoomed data
                    idx = active_child
                End If

                'calculate SPINFO data and print it on top of childwindows
                Select Case active_child
                    Case fit_windx
                        Fitting.PlotFitCurve()
                    Case hom_windx
                        Mean_Calc()
                    Case mrk_windx
                        Marker_Show(active_child)
                    Case Else
                        Show_ChildInfo(active_child)
                End Select

                'if not (data in dynamic mode and not single step)
                Select Case draw_style ' if sequential mode
                    Case 1
                        WinDrawDynPoints(raw_data(idx), active_child, Y_fact)
                    Case 2
                        WinDrawDynLines(raw_data(idx), active_child, Y_fact)
                    Case 3
                        WinDrawDynCols(raw_data(idx), active_child, Y_fact)
                End Select
                Draw_X_Scale(active_child)
            End If

            ' The exit is checked even when this window was not drawn because its data_typ is 0.
            If graphs(active_child).WindowState = FormWindowState.Maximized Then Exit For  'only maximized window displayed

            active_child += 1 'point to next child window
            ' Past the last window the index wraps to 0 if window 0 is visible, otherwise to 1, so
            ' a hidden window 0 is not revisited.
            If active_child > UBound(graphs) Then
                If graphs(0).Visible = True Then
                    active_child = 0 'start from beginning
                Else
                    active_child = 1
                End If
            End If
        Next

    End Sub

    Sub Child_ON_OFF()

        'Re_Arrange the Position of the Parent Windows
        Dim ChildnNo As Byte
        Dim maxChildNo As Byte
        Dim SelectedChild As Byte

        ' Matches the windows to the active detectors. Dynamic windows of the inactive detector
        ' are closed, and windows 1 to 4 without a data type get their detector's energy or
        ' position type. Zoomed windows are then closed and the rest repainted. With neither
        ' detector active, only the common steps after the branches run.
        Try
            'Display Windows due to the PSD config
            If mux_psd1_active = 0 And mux_psd2_active > 0 Then
                maxChildNo = UBound(child_property) 'Normal Mode
                For ChildnNo = 1 To maxChildNo
                    SelectedChild = child_property(ChildnNo).data_typ
                    ' Only windows with Dyn_Flg set and data type 1 or 2 are closed. Static
                    ' windows of those types stay open.
                    If child_property(ChildnNo).Dyn_Flg = True Then
                        If SelectedChild = 1 Or SelectedChild = 2 Then graphs(ChildnNo).Close()
                    End If
                Next ChildnNo
                If child_property(3).data_typ = daq_num_enum.no_daq_mode Then
                    child_property(3).title = "Acquired Data: PSD2 Energy"
                    ' Here Child_Init runs before data_typ is assigned, the reverse of
                    ' Child_Change. A window that already has a data type keeps it and is not
                    ' reinitialized.
                    Child_Init(3)
                    child_property(3).data_typ = daq_num_enum.cha3_egy
                End If
                If child_property(4).data_typ = daq_num_enum.no_daq_mode Then
                    child_property(4).title = "Acquired Data: PSD2 Position"
                    Child_Init(4)
                    child_property(4).data_typ = daq_num_enum.cha3_pos
                End If


            ElseIf mux_psd1_active > 0 And mux_psd2_active = 0 Then
                maxChildNo = UBound(child_property) 'Normal Mode
                For ChildnNo = 1 To maxChildNo
                    SelectedChild = child_property(ChildnNo).data_typ
                    If child_property(ChildnNo).Dyn_Flg = True Then
                        If SelectedChild = 3 Or SelectedChild = 4 Then graphs(ChildnNo).Close()
                    End If
                Next ChildnNo
                If child_property(1).data_typ = daq_num_enum.no_daq_mode Then
                    child_property(1).title = "Acquired Data: PSD1 Energy"
                    Child_Init(1)
                    child_property(1).data_typ = daq_num_enum.cha1_egy
                End If
                If child_property(2).data_typ = daq_num_enum.no_daq_mode Then
                    child_property(2).title = "Acquired Data: PSD1 Position"
                    Child_Init(2)
                    child_property(2).data_typ = daq_num_enum.cha1_pos
                End If
            ElseIf mux_psd1_active > 0 And mux_psd2_active > 0 Then
                If child_property(1).data_typ = daq_num_enum.no_daq_mode Then
                    child_property(1).title = "Acquired Data: PSD1 Energy"
                    Child_Init(1)
                    child_property(1).data_typ = daq_num_enum.cha1_egy
                End If
                If child_property(2).data_typ = daq_num_enum.no_daq_mode Then
                    child_property(2).title = "Acquired Data: PSD1 Position"
                    Child_Init(2)
                    child_property(2).data_typ = daq_num_enum.cha1_pos
                End If
                If child_property(3).data_typ = daq_num_enum.no_daq_mode Then
                    child_property(3).title = "Acquired Data: PSD2 Energy"
                    Child_Init(3)
                    child_property(3).data_typ = daq_num_enum.cha3_egy
                End If
                If child_property(4).data_typ = daq_num_enum.no_daq_mode Then
                    child_property(4).title = "Acquired Data: PSD2 Position"
                    Child_Init(4)
                    child_property(4).data_typ = daq_num_enum.cha3_pos
                End If
            End If                                     'mux_psd1_active = 0 And mux_psd2_active > 0

            MdiMain.TSM_ShowPosition.Enabled = False
            MdiMain.TSM_ShowPosition.Enabled = False
            Init_HVCDisp()
            Init_RateHVDisp()

            ' Windows whose Zoom_Idx is below MAX_WIN_IDX, which draw from another window's data,
            ' are closed. The others are only repainted.
            maxChildNo = UBound(child_property)
            For ChildnNo = 1 To maxChildNo
                If child_property(ChildnNo).Zoom_Idx < MAX_WIN_IDX Then
                    graphs(ChildnNo).Close()
                Else
                    graphs(ChildnNo).PB_Plot.Refresh()
                End If
            Next

            ' psd_changed is cleared only when every earlier step succeeded. An exception jumps to
            ' the message box and leaves it as it was.
            psd_changed = False
            ' Re-arranges the windows by clicking the toolbar button for each checked layout item.
            ' If several are checked, each runs in the order vertical, horizontal, cascade.
            If MdiMain.TSM_WinAutoArrange.Checked Then
                If MdiMain.TSM_WinVertical.Checked Then MdiMain.TSB_TileVert.PerformClick()
                If MdiMain.TSM_WinHorizontal.Checked Then MdiMain.TSB_TileHor.PerformClick()
                If MdiMain.TSM_WinCascade.Checked Then MdiMain.TSB_Cascade.PerformClick()
            End If

        Catch ex As Exception
            MsgBox(ex.Message, vbExclamation, " Child On/Off")
        End Try                                                 'Try block

    End Sub 'Child_ON_OFF


    '***************************************************************************
    'Y Scale Linear of ActiveChild DAQ
    '***************************************************************************
    Sub Y_ScaleLinear()

        ' Switches the active child to linear scale and repaints it. The menu text and toolbar
        ' change only when the window was logarithmic.
        Dim windx As Byte

        windx = MdiMain.ActiveMdiChild.Tag
        If child_property(windx).Log_Flg Then
            MdiMain.TSM_Disp_LinLog.Text = "&Log. Scale"
            MdiMain.TSB_LIN.Checked = True
            MdiMain.TSB_LOG.Checked = False
            child_property(windx).Log_Flg = False
        End If

        ' Labels are refreshed here unless acquisition is running and the window is dynamic.
        ' Plot_Child_Only repaints after PB_Plot.Refresh has cleared the plot.
        If DAQ_FLG = 0 Or (child_property(windx).Dyn_Flg = False) Then
            Select Case windx
                Case fit_windx
                    Fitting.PlotFitCurve()
                Case mrk_windx
                    Marker_Show(windx)
                Case hom_windx
                    Mean_Calc()
                Case Else
                    Show_ChildInfo(windx)
            End Select
        End If
        graphs(windx).PB_Plot.Refresh()
        Plot_Child_Only(windx)

    End Sub 'End of Y_ScaleLinear routine

    '***************************************************************************
    'Y Scale Decrement of ActiveChild
    '***************************************************************************
    Sub Y_ScaleDecrement()

        ' Lowers the active child's manual Y exponent by one, which halves the ceiling.
        Dim windx As Byte

        windx = MdiMain.ActiveMdiChild.Tag
        ' Leaving automatic mode starts from the current auto_Y, so auto_Y 10 becomes manu_Y 9, a
        ' ceiling of 512.
        If child_property(windx).manu_Y = 0 Then
            child_property(windx).manu_Y = child_property(windx).auto_Y
        End If
        child_property(windx).manu_Y -= 1 'decrease Y_scale by one

        ' The floor is 1 because manu_Y 0 would switch back to automatic scaling.
        If child_property(windx).manu_Y < 1 Then
            child_property(windx).manu_Y = 1
        End If

        MdiMain.TSB_Auto.Checked = False
        MdiMain.TSB_Inc.Checked = False
        MdiMain.TSB_Dec.Checked = True
        If DAQ_FLG = 0 Or (child_property(windx).Dyn_Flg = False) Then
            Select Case windx
                Case fit_windx
                    Fitting.PlotFitCurve()
                Case mrk_windx
                    Marker_Show(windx)
                Case hom_windx
                    Mean_Calc()
                Case Else
                    Show_ChildInfo(windx)
            End Select
        End If
        graphs(windx).PB_Plot.Refresh()
        Plot_Child_Only(windx)

    End Sub 'End of Y_Scale Decrement routine

    Sub ClearAllChilds()
        ' Repaints the plot area of windows 1 to UBound(child_property), using child_property's
        ' bound for graphs as well. Window 0 is not touched.
        Dim windx As Byte

        For windx = 1 To UBound(child_property)
            graphs(windx).PB_Plot.Refresh()
        Next


    End Sub

    '***************************************************************************
    'Y Scale Automatic of ActiveChild 
    '***************************************************************************
    Sub Y_ScaleAutomatic()

        Dim windx As Byte

        windx = MdiMain.ActiveMdiChild.Tag
        ' manu_Y 0 marks automatic mode, and the following Plot_Child_Only recomputes auto_Y from
        ' max_y.
        child_property(windx).manu_Y = 0
        MdiMain.TSB_Inc.Checked = False
        MdiMain.TSB_Dec.Checked = False
        MdiMain.TSB_Auto.Checked = True
        If DAQ_FLG = 0 Or (child_property(windx).Dyn_Flg = False) Then
            Select Case windx
                Case fit_windx
                    Fitting.PlotFitCurve()
                Case mrk_windx
                    Marker_Show(windx)
                Case hom_windx
                    Mean_Calc()
                Case Else
                    Show_ChildInfo(windx)
            End Select
        End If
        graphs(windx).PB_Plot.Refresh()
        Plot_Child_Only(windx)

    End Sub 'End of Y_ScaleAutomatic routine

    '***************************************************************************
    'Y Scale Increment of ActiveChild 
    '***************************************************************************

    Sub Y_ScaleIncrement()

        Dim windx As Byte

        windx = MdiMain.ActiveMdiChild.Tag
        ' As in Y_ScaleDecrement, automatic mode hands over its current auto_Y before the step.
        If child_property(windx).manu_Y = 0 Then
            child_property(windx).manu_Y = child_property(windx).auto_Y
        End If
        child_property(windx).manu_Y += 1 'increase Y_scale by one

        ' Capped at exponent 32, which is a ceiling of 2^32.
        If child_property(windx).manu_Y > 32 Then
            child_property(windx).manu_Y = 32
        End If

        MdiMain.TSB_Auto.Checked = False
        MdiMain.TSB_Dec.Checked = False
        MdiMain.TSB_Inc.Checked = True
        If DAQ_FLG = 0 Or (child_property(windx).Dyn_Flg = False) Then
            Select Case windx
                Case fit_windx
                    Fitting.PlotFitCurve()
                Case mrk_windx
                    Marker_Show(windx)
                Case hom_windx
                    Mean_Calc()
                Case Else
                    Show_ChildInfo(windx)
            End Select
        End If
        graphs(windx).PB_Plot.Refresh()
        Plot_Child_Only(windx)

    End Sub 'End of Y_ScaleIncrement routine

    '***************************************************************************
    'Y Scale LOG of ActiveChild 
    '***************************************************************************
    Sub Y_ScaleLOG()

        ' Switches the active child to logarithmic scale. The menu text and toolbar change only on
        ' an actual switch, and the window is repainted in either case.
        Dim windx As Byte

        windx = MdiMain.ActiveMdiChild.Tag
        If child_property(windx).Log_Flg = False Then
            MdiMain.TSM_Disp_LinLog.Text = "&Lin. Scale"
            MdiMain.TSB_LIN.Checked = False
            MdiMain.TSB_LOG.Checked = True
            child_property(windx).Log_Flg = True
        End If

        If DAQ_FLG = 0 Or (child_property(windx).Dyn_Flg = False) Then
            Select Case windx
                Case fit_windx
                    Fitting.PlotFitCurve()
                Case mrk_windx
                    Marker_Show(windx)
                Case hom_windx
                    Mean_Calc()
                Case Else
                    Show_ChildInfo(windx)
            End Select
        End If
        graphs(windx).PB_Plot.Refresh()
        Plot_Child_Only(windx)

    End Sub 'End of Y_ScaleLOG

End Module
