' Reads spectrum counts and packed status words from the device over USB and turns them into
' shared globals, rate and time labels, and bar plots in the MdiMain child windows. Transfer_POS2
' fills the caller's array and the rate, time, frame and daq_status globals. Display_Rate and
' Display_Times later read slot 0 or 1 of those arrays to format label text and a log-scaled
' progress bar. Without a device, DummyData_Create and random rates supply synthetic values in
' place of hardware readings. GetNewWinIdx hands out slots in the parallel graphs and
' child_property arrays, and WinDrawDynCols repaints one slot's plot, calling WinRescale first and
' restoring the DC it saved at the end.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Friend Module Basic_Routines

#Region "POS"
  ''' <summary>
  ''' With DEV_FLG set, sends one of two control strings, chosen by acquisition state, then reads
  ''' MaxChans 32-bit channels plus a parameter block. On success it copies the counts into
  ''' data(1..MaxChans) and unpacks the parameter words into the shared rate, time, frame and status
  ''' globals. Without a device and with DAT_FLG clear, it generates synthetic counts for window 4
  ''' instead. Any exception ends the sub quietly, and whatever was already written is kept.
  ''' </summary>
  Public Sub Transfer_POS2(data() As Int32)

    Dim ii, ui, ip As Int32
    Dim bIdx As Byte
    Dim sMsg As String = String.Empty
    Dim maxy, data_sum As Double
    ' The channel count comes from window 4. data must allow index MaxChans, and LngData(0) is
    ' never copied.
    Dim MaxChans As Int32 = child_property(4).max_chan
    Dim LngData(MaxChans) As UInt32
    Dim Cmd_Str As String
    ' DAT_FLG is saved on entry and written back after a good transfer, so the value it had before
    ' the USB calls holds afterwards.
    Dim DAT_FLG_BAK As Boolean = DAT_FLG
    Dim ParWord(16) As UInt32

    Try
      If DEV_FLG Then

        If daq_status = Daq_State.a_DAQ _
          Or daq_status = Daq_State.b_DAQ _
          Or daq_status = Daq_State.Inject Then
          Cmd_Str = "400121DE04FB00"
        Else
          Cmd_Str = "400120DF04FB00"
        End If

        ' The data transfer is only attempted when the control command returns USBMsg_Ok;
        ' otherwise no shared value is changed.
        sMsg = USB_Ctrl_Trans(Cmd_Str, String.Empty)

        If sMsg = USBMsg_Ok Then

          ' Four bytes per channel, so 1024 channels request 4096 bytes.
          ip = (MaxChans) * 4
          sMsg = USB_Data_Xfer(USB_FULL_TRANSFER, DataStart, DataWidth, ip, ParByte, LngData, maxy, data_sum)

          If sMsg = USBMsg_Ok Then 'Data transfer is ok
            DAT_FLG = DAT_FLG_BAK
            ' Each 4-byte group of ParByte is read little-endian into one 32-bit word. bIdx is
            ' raised before use, so the first word goes to ParWord(1) and ParWord(0) stays unused.
            ' DataStart must not exceed 64 bytes, or the index runs past ParWord(16).
            For ii = 0 To DataStart - 1 Step 4
              bIdx = bIdx + 1
              For ui = 0 To 3
                ParWord(bIdx) = ParWord(bIdx) + ParByte(ii + ui) * (2 ^ (8 * ui))
              Next ui
            Next ii

            For ii = 1 To MaxChans
              data(ii) = LngData(ii)
            Next ii
            child_property(4).max_y = CInt(maxy)
            ' ParWord(7) packs three fields: the top byte is total frames, the next byte is the
            ' current frame minus one, and the low 16 bits are idle time. For &H03020010 this
            ' gives 3 frames, frame 3, idle 16.
            TotalNoFrames = ParWord(7) \ (2 ^ 24)
            ActFrameNo = CInt((ParWord(7) - TotalNoFrames * (2 ^ 24)) \ (2 ^ 16)) + 1

            IdleTime = ParWord(7) - TotalNoFrames * (2 ^ 24) - (ActFrameNo - 1) * (2 ^ 16)

            ' ParWord(8) to ParWord(15) go into slot 1 of each array. Display_Rate and
            ' Display_Times read slot 1 as the second detector (ptr = 1).
            PresetActFrame = ParWord(8)

            ADC_Rate(1) = ParWord(9)
            EGY_Rate(1) = ParWord(10)
            POS_Rate(1) = ParWord(11)
            DET_Rate(1) = ParWord(12)
            RealTime(1) = ParWord(13)
            ' The upper 16 bits of ParWord(14) hold the target value and the lower 16 bits hold the
            ' actual value.
            HVC_TargetVal(1) = ParWord(14) \ (2 ^ 16)
            HVC_ActualVal(1) = ParWord(14) - HVC_TargetVal(1) * (2 ^ 16)
            LiveEndTime(1) = ParWord(15)
            ' Only the low six bits of ParWord(16) become the acquisition state, so &H41 gives 1.
            daq_status = ParWord(16) And &H3F

            ' ParWord(5) is the low half and ParWord(6) the high half of a 64-bit count. The sum is
            ' formed in Double, so it is exact only up to 2^53.
            child_property(4).sum_cts = ParWord(5) + (ParWord(6) * 2 ^ 32)
          ElseIf sMsg = USBMsg_BufSize Then
            ' A buffer-size reply only sounds a beep; data and globals keep their earlier values.
            Beep()
          End If
        End If
      ElseIf Not DEV_FLG And Not DAT_FLG Then
        ' Synthetic counts are made only when neither a device nor loaded data is present; with
        ' DAT_FLG set, nothing changes.
        DummyData_Create(4)
      End If

    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Writes real time, live time and loss or ADC-busy figures for one detector to the MdiMain
  ''' labels. idx above 2 selects the second slot (ptr = 1) of the rate and time arrays. With both
  ''' MUX detectors active, each detector gets its own D1 or D2 labels. Otherwise the Time1/Time2
  ''' and Losses1/Losses2 labels carry real time, live time, losses and ADC-busy.
  ''' </summary>
  Private Sub Display_Times(ByVal idx As Byte)
    Dim lt_max As Double ' Live-Time Max in sub-frames
    Dim ac_max As Double
    Dim rt(1) As Double
    Dim tmp_sngl As Double
    Dim tmp_dbl As Double
    Dim LT As Double
    Dim lt_fact As Int32
    Dim mux_psd(1) As Int32
    Dim ptr As Byte = 0

    If idx > 2 Then
      ptr = 1
    End If

    ' Both weights are scaled by the same 10 * rate_intgr, so only their ratio matters. With
    ' mux_psd1_active = 1 and mux_psd2_active = 3, D1 is shown a quarter of RealTime and D2 three
    ' quarters.
    mux_psd(0) = mux_psd1_active * 10 * rate_intgr
    mux_psd(1) = mux_psd2_active * 10 * rate_intgr

    If Not LT_FREQ_FLG Then
      ' Assigned to Int32, so the quotient is rounded: rate_intgr = 10 gives 10, and rate_intgr =
      ' 30 gives 3.
      lt_fact = 100 / rate_intgr ' Conversion factor for 0.1 sec Integration time
    Else
      lt_fact = 1
    End If

    ' LiveEndTime and RealTime are divided by 100 to get the seconds shown in the labels.
    rt(ptr) = LiveEndTime(ptr) / 100

    ' LT_FREQ_FLG is True when the Live Time value is counted in frames
    Select Case StopMode
      ' lt_max is the live-time limit. Under MULTI_DAQ, b_DAQ or Inject it is the preset frame
      ' value from the device. Otherwise it is StopTime for every repeat, so StopTime 60 with
      ' repeat_no 2 gives 180. Count-stop modes and trigger mode 2 use MAX_TIME.
      Case REAL, LIVE
        If MULTI_DAQ = True Or daq_status = Daq_State.b_DAQ _
            Or daq_status = Daq_State.Inject Then
          lt_max = PresetActFrame / 100
        Else
          lt_max = StopTime * (repeat_no + 1)
        End If
      Case E_CTS, P_CTS
        lt_max = MAX_TIME
    End Select

    If (TrigMode And 3) = 2 Then
      lt_max = MAX_TIME
    End If

    If DET_Rate(ptr) > 0 Then
      ' Dead-time correction of the detector rate: DET_Rate 1000, deadtime 10 and lt_fact 10 give
      ' 1000 / (1 - 0.01) = 1010.1. ac_max stays 0 when DET_Rate is 0, which keeps the actual-loss
      ' label from being written.
      ac_max = DET_Rate(ptr) / (1 - DET_Rate(ptr) * deadtime * 0.0000001 * lt_fact)
      If ac_max > 0 Then
        ' tmp_dbl set here is recomputed inside each label branch before it is shown.
        tmp_dbl = 1 - ADC_Rate(ptr) / ac_max
      End If
      If rt(ptr) > 0 Then
        tmp_dbl = 1 - lt_max / rt(ptr)
      End If
    Else
      tmp_dbl = 0
    End If

    If mux_psd1_active > 0 And mux_psd2_active > 0 Then
      tmp_sngl = (RealTime(ptr) / 100) * (mux_psd(ptr) / (mux_psd(0) + mux_psd(1)))
      If ptr = 0 Then
        MdiMain.lbl_Time1.Text = "Real-Time D1: " & Format(tmp_sngl, "#,###,##0.0") & "s"
        ' Only one loss label is written, and actual losses from ac_max take precedence over
        ' average losses from lt_max / rt. With ADC_Rate 900 and ac_max 1010.1, the label shows
        ' 10.9%. If neither condition holds, the label keeps its old text.
        If MdiMain.TSM_ActLosses.Checked And ac_max > 0 Then
          tmp_dbl = 1 - ADC_Rate(ptr) / ac_max
          MdiMain.lbl_Losses1.Text = "Act. Losses D1: " & _
              Format(tmp_dbl * 100, "##0.0") & "%"
        ElseIf MdiMain.TSM_IntLosses.Checked And rt(ptr) > 0 Then
          tmp_dbl = 1 - lt_max / rt(ptr)
          MdiMain.lbl_Losses1.Text = "Avg. Losses D1: " & _
              Format(tmp_dbl * 100, "##0.0") & "%"
        End If
      End If
      If ptr = 1 Then
        MdiMain.lbl_Time2.Text = "Real-Time D2: " & Format(tmp_sngl, "#,###,##0.0") & "s"
        If MdiMain.TSM_ActLosses.Checked And ac_max > 0 Then
          tmp_dbl = 1 - ADC_Rate(ptr) / ac_max
          MdiMain.lbl_Losses2.Text = "Act. Losses D2: " & _
              Format(tmp_dbl * 100, "##0.0") & "%"
        ElseIf MdiMain.TSM_IntLosses.Checked And rt(ptr) > 0 Then
          tmp_dbl = 1 - lt_max / rt(ptr)
          MdiMain.lbl_Losses2.Text = "Avg. Losses D2: " & _
              Format(tmp_dbl * 100, "##0.0") & "%"
        End If
      End If
    Else
      ' Without both MUX detectors, idx only picks the array slot; the results always go to the
      ' Time1/Time2 and Losses1/Losses2 labels.
      MdiMain.lbl_Time1.Text = "Real-Time: " & Format((RealTime(ptr) / 100), "#,###,##0.0") & "s"
      If MdiMain.TSM_ActLosses.Checked And ac_max > 0 Then
        tmp_dbl = 1 - ADC_Rate(ptr) / ac_max
        MdiMain.lbl_Losses1.Text = "Act. Losses: " & _
        Format(tmp_dbl * 100, "##0.0") & "%"
      ElseIf MdiMain.TSM_IntLosses.Checked And rt(ptr) > 0 Then
        tmp_dbl = 1 - lt_max / rt(ptr)
        MdiMain.lbl_Losses1.Text = "Avg. Losses: " & _
        Format(tmp_dbl * 100, "##0.0") & "%"
      End If
      ' ADC_Rate 200 with lt_fact 10 shows 0.5%.
      MdiMain.lbl_Losses2.Text = "ADC-Busy: " & Format(ADC_Rate(ptr) / 4000 * lt_fact, "##0.0") & "%"
      If rt(ptr) > 0 Then
        ' Live time scales real time by lt_max / rt: RealTime 1000 (10 s) with lt_max 9 and rt 10
        ' gives 9 s. LT stays 0 when rt is 0.
        LT = (RealTime(ptr) / 100) * (lt_max / rt(ptr))
        MdiMain.lbl_myTest.Text = rt(ptr).ToString
      End If
      MdiMain.lbl_Time2.Text = "Live-Time: " & Format(LT, "#,###,##0.0") & "s"

    End If


  End Sub
#End Region

#Region "Windows"
  ''' <summary>
  ''' Sets the rate label and log-scaled progress bar of one detector from the rate kind chosen by
  ''' IRM_SET; idx above 2 selects the second detector. An IRM_SET outside 1 to 5 leaves the rate at
  ''' 0.
  ''' </summary>
  Public Sub Display_Rate(ByVal idx As Byte)
    Dim tmp1 As Int32
    Dim rate_val As Int32
    Dim lt_fact As Int32
    Dim ptr As Byte

    If idx > 2 Then
      ptr = 1
    Else
      ptr = 0
    End If

    If Not LT_FREQ_FLG Then
      lt_fact = 100 / rate_intgr ' Conversion factor for 0.1 sec Integration time
    Else
      lt_fact = 1
    End If

    Select Case IRM_SET
      Case 1
        rate_val = ADC_Rate(ptr) * lt_fact
      Case 2
        rate_val = EGY_Rate(ptr) * lt_fact
      Case 3
        rate_val = POS_Rate(ptr) * lt_fact
      Case 4
        rate_val = DET_Rate(ptr) * lt_fact
      Case 5
        rate_val = DET_Rate(ptr) * lt_fact
        If rate_val > 0 Then
          ' Same dead-time correction as in Display_Times, but without lt_fact, applied after
          ' scaling. The result is rounded back to Int32.
          rate_val = rate_val / (1 - rate_val * deadtime * 0.0000001)
        End If
    End Select

    If Not DEV_FLG Then
      ' Without a device, a random rate between 47000 and 54000 is shown whatever IRM_SET holds.
      rate_val = 47000 + 7000 * Rnd(1)
    End If

    ' The bar is logarithmic with 200000 at its Maximum. For 20000 and Maximum 100, ln 20000 / ln
    ' 200000 = 0.811, and 81.1 plus 0.5 gives 81.6, stored as 82. Rates of 110 or less give an
    ' empty bar, and rates above 200000 a full one.
    If rate_val > 200000 Then
      tmp1 = MdiMain.ProgressBar_RM1.Maximum
      MdiMain.ProgressBar_RM1.ForeColor = Color.Red
      MdiMain.ProgressBar_RM2.ForeColor = Color.Red
    ElseIf rate_val > 110 Then
      tmp1 = (Log(rate_val) / Log(200000) _
              * MdiMain.ProgressBar_RM1.Maximum + 0.5)
      ' The colour is set on both bars, although only the selected detector's bar value changes.
      If rate_val < 50000 Then
        MdiMain.ProgressBar_RM1.ForeColor = Color.Green
        MdiMain.ProgressBar_RM2.ForeColor = Color.Green
      Else
        MdiMain.ProgressBar_RM1.ForeColor = Color.Red
        MdiMain.ProgressBar_RM2.ForeColor = Color.Red
      End If
    Else
      tmp1 = 0
    End If
    If ptr = 0 Then
      MdiMain.ProgressBar_RM1.Value = tmp1
      MdiMain.lbl_RateVal1.Text = Format((rate_val / 1000), "#0.00") & "k"
    End If
    If ptr = 1 Then
      MdiMain.ProgressBar_RM2.Value = tmp1
      MdiMain.lbl_RateVal2.Text = Format((rate_val / 1000), "#0.00") & "k"
    End If

  End Sub


  ''' <summary>
  ''' Adds synthetic counts to raw_data for window windx and recomputes its max_y and sum_cts over
  ''' the filled channels only. Counts build up over repeated calls, since each channel adds to its
  ''' existing value. A windx matching none of the four CHN_ constants only gets max_y reset to 1.
  ''' </summary>
  Public Sub DummyData_Create(ByVal windx As Int32)

    Dim ii As Int32
    Dim pha As Double
    Dim sum_data As Decimal

    child_property(windx).max_y = 1

    Select Case windx
      Case CHN_PHA
        ' pha makes the sine complete 8 periods over 0..max_chan (4 for POS), but only the upper
        ' half from max_chan / 2 is filled. Sin(x - PI/2) + 1 keeps the factor between 0 and 2, so
        ' each channel gains less than 1000 per call.
        pha = CSng((2 * PI / child_property(windx).max_chan) * 8)
        For ii = child_property(windx).max_chan / 2 To child_property(windx).max_chan
          raw_data(CHN_PHA)(ii) = raw_data(CHN_PHA)(ii) + Rnd() * 500 * (Sin(ii * pha - PI / 2) + 1)
          If raw_data(CHN_PHA)(ii) < 0 Then
            raw_data(CHN_PHA)(ii) = 0
          End If
          If raw_data(CHN_PHA)(ii) > child_property(windx).max_y Then
            child_property(windx).max_y = raw_data(CHN_PHA)(ii)
          End If
          sum_data = sum_data + raw_data(CHN_PHA)(ii)
        Next ii
        child_property(windx).sum_cts = sum_data
      Case CHN_POS
        pha = CSng((2 * PI / child_property(windx).max_chan) * 4)
        For ii = child_property(windx).max_chan / 2 To child_property(windx).max_chan
          raw_data(CHN_POS)(ii) = raw_data(CHN_POS)(ii) + Rnd() * 500 * (Sin(ii * pha - PI / 2) + 1)
          If raw_data(CHN_POS)(ii) < 0 Then
            raw_data(CHN_POS)(ii) = 0
          End If
          If raw_data(CHN_POS)(ii) > child_property(windx).max_y Then
            child_property(windx).max_y = raw_data(CHN_POS)(ii)
          End If
          sum_data = sum_data + raw_data(CHN_POS)(ii)
        Next ii
        child_property(windx).sum_cts = sum_data
      Case CHN_DT1
        ' The two CHN_DT windows fill min_chan + 50 to max_chan - 50 with flat noise of up to 500
        ' per call. CHN_DT2 also adds a ramp of ii / 5, for example 200 extra at channel 1000.
        For ii = child_property(windx).min_chan + 50 To child_property(windx).max_chan - 50
          raw_data(CHN_DT1)(ii) = raw_data(CHN_DT1)(ii) + Rnd() * 500
          If raw_data(CHN_DT1)(ii) < 0 Then
            raw_data(CHN_DT1)(ii) = 0
          End If
          If raw_data(CHN_DT1)(ii) > child_property(windx).max_y Then
            child_property(windx).max_y = raw_data(CHN_DT1)(ii)
          End If
          sum_data = sum_data + raw_data(CHN_DT1)(ii)
        Next ii
        child_property(windx).sum_cts = sum_data
      Case CHN_DT2
        For ii = child_property(windx).min_chan + 50 To child_property(windx).max_chan - 50
          raw_data(CHN_DT2)(ii) = raw_data(CHN_DT2)(ii) + Rnd() * 500 + ii / 5
          If raw_data(CHN_DT2)(ii) < 0 Then
            raw_data(CHN_DT2)(ii) = 0
          End If
          If raw_data(CHN_DT2)(ii) > child_property(windx).max_y Then
            child_property(windx).max_y = raw_data(CHN_DT2)(ii)
          End If
          sum_data = sum_data + raw_data(CHN_DT2)(ii)
        Next ii
        child_property(windx).sum_cts = sum_data
    End Select

  End Sub


  ''' <summary>
  ''' Returns the first free slot from 5 (with MUX) or 3 upward; a slot is free while its data_typ
  ''' is 0. With no free slot, both arrays grow by one, up to index 16.
  ''' </summary>
  Public Function GetNewWinIdx() As Byte
    Dim tsti, maxidx As Byte

    If MUX_FLG Then
      tsti = 5
    Else
      tsti = 3
    End If
    maxidx = UBound(graphs)

    ' The scan returns the first slot with data_typ 0 without marking it. The caller must set
    ' data_typ nonzero, or the next call returns the same index.
    For ii As Byte = tsti To maxidx
      If child_property(ii).data_typ = 0 Then
        GetNewWinIdx = ii
        Exit Function
      End If
    Next ii
    ' When no slot is free and the arrays already reach past tsti, they grow by one until index
    ' MAX_WIN_IDX - 1. If the top index equals tsti, they grow to tsti + 1; if they end below
    ' tsti, they are extended to tsti. For example, no MUX and UBound(graphs) = 2 extends the
    ' arrays to index 3 and returns 3.
    If tsti < maxidx Then     ' Are there already dynamic Windows open
      If maxidx < MAX_WIN_IDX - 1 Then       ' Save max return value for ubyte = 16
        ReDim Preserve graphs(maxidx + 1)
        ReDim Preserve child_property(maxidx + 1)
        GetNewWinIdx = maxidx + 1
      Else
        MsgBox("To open a new window first close other windows.", MsgBoxStyle.Critical, " Window Error")
        ' False converts to 0 under Option Strict Off, so callers get 0 when no window can be
        ' opened.
        GetNewWinIdx = False
      End If
    ElseIf tsti = maxidx Then
      ReDim Preserve graphs(tsti + 1)
      ReDim Preserve child_property(tsti + 1)
      GetNewWinIdx = tsti + 1
    Else
      ReDim Preserve graphs(tsti)
      ReDim Preserve child_property(tsti)
      GetNewWinIdx = tsti
    End If

  End Function

  ''' <summary>
  ''' Saves the DC state and maps logical x over channels min_x..max_x across the control's width,
  ''' and logical y over 0..GRAPH_MAX up its height. The window origin at GRAPH_MAX with a negative
  ''' viewport height puts GRAPH_MAX at the top edge and 0 at the bottom. The caller must later call
  ''' RestoreDC to drop the saved state, as WinDrawDynCols does.
  ''' </summary>
  Public Sub WinRescale(ByVal DevHdn As Int32, ByVal windx As Byte, ByVal min_x As Int32, ByVal max_x As Int32)
    Dim ctl As Control = graphs(windx).PB_Plot
    Dim p_org, p_ext As IntPtr
    Dim ext_x As Int32 = max_x - min_x

    SaveDC(DevHdn)

    SetMapMode(DevHdn, 8)

    SetViewportExtEx(DevHdn, ctl.Width, (-ctl.Height), p_ext)

    SetViewportOrgEx(DevHdn, 0, 0, p_org)

    SetWindowExtEx(DevHdn, ext_x, GRAPH_MAX, p_ext)

    SetWindowOrgEx(DevHdn, min_x, GRAPH_MAX, p_org)

  End Sub

  ''' <summary>
  ''' Redraws window windx column by column. Each channel's previous bar height, kept in clr_data,
  ''' is erased in the background colour; then the new height is computed, stored back in clr_data
  ''' and drawn. clr_data is indexed from 0 at min_x and needs max_x - min_x + 1 entries. dwg_data
  ''' must allow index max_x, and in log mode index min_x - 1 as well.
  ''' </summary>
  Public Sub WinDrawDynCols(ByVal dwg_data() As Int32, ByVal windx As Byte, ByVal scalefact As Double)
    Dim brush, OBrush As Int32
    Dim ii, up_lim, lo_lim, max_upto, min_from As Int32
    Dim ptr As Int32
    Dim backup As Int32
    Dim lpPoint As IntPtr
    Dim min_x As Int32
    Dim max_x As Int32
    Dim log_bool As Boolean
    Dim dat_typ As Byte
    Dim gr As Graphics = graphs(windx).PB_Plot.CreateGraphics
    Dim hDC As Int32 = gr.GetHdc.ToInt32
    Dim clr_data As Int32()
    Dim mrk_pos_1 As Int32 = 0
    Dim mrk_pos_2 As Int32 = 0
    Dim mrk_pos_3 As Int32 = 0
    Dim mrk_pos_4 As Int32 = 0

    clr_data = child_property(windx).clr_data
    min_x = child_property(windx).min_chan
    max_x = child_property(windx).max_chan
    log_bool = child_property(windx).Log_Flg
    dat_typ = child_property(windx).data_typ

    Try

      ' Marker positions stay 0 for windows other than mrk_windx; each later marker step is
      ' guarded by the same test.
      If mrk_windx = windx Then
        mrk_pos_1 = child_property(windx).marker(1)
        mrk_pos_2 = child_property(windx).marker(2)
        mrk_pos_3 = child_property(windx).marker(3)
        mrk_pos_4 = child_property(windx).marker(4)
      End If

      ' Sets up channel and GRAPH_MAX coordinates and saves the DC, which RestoreDC restores at
      ' the end.
      WinRescale(hDC, windx, min_x, max_x)

      If hom_windx = windx Then
        'Clear the Flat line
        WinClearFlatLine(hDC)
      End If

      ' Odd data types draw in three bands: red up to lo_lim, the foreground colour from lo_lim +
      ' 1 to up_lim, and red above up_lim. For min_x 0, max_x 1023, lo_lim 100 and up_lim 500, the
      ' loops cover 0-100, 101-500 and 501-1023. With Dyn_Flg set, the limits come from the window
      ' numbered by dat_typ.
      If dat_typ Mod 2 = 1 Then ' Check if integral type is POS
        If Not child_property(windx).Dyn_Flg Then
          lo_lim = child_property(windx).lo_limit ' lower limit
          up_lim = child_property(windx).up_limit ' upper limit
        Else
          lo_lim = child_property(dat_typ).lo_limit ' lower limit
          up_lim = child_property(dat_typ).up_limit ' upper limit
        End If
        ' If lo_lim lies beyond max_x, the first loop covers the whole range and the other two
        ' loops run empty.
        If max_x < lo_lim Then  ' max value smaller than in region
          max_upto = max_x
        Else
          max_upto = lo_lim
        End If
        For ii = min_x To max_upto
          backup = clr_data(ii - min_x)
          brush = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
          OBrush = SelectObject(hDC, brush)
          MoveToEx(hDC, ii, 0, lpPoint)
          LineTo(hDC, ii, backup)
          ' The previous pen is selected back before DeleteObject, since a pen still selected into
          ' the DC should not be deleted.
          SelectObject(hDC, OBrush)
          DeleteObject(brush)
          'Clear any Marker left over from last drawing
          If mrk_windx = windx Then
            ' Select Case takes only the first matching case, so two markers on the same channel
            ' clear and redraw only the lower-numbered one.
            Select Case ii
              Case mrk_pos_1
                WinClearMarkers(hDC, 1, mrk_pos_1, backup)
              Case mrk_pos_2
                WinClearMarkers(hDC, 2, mrk_pos_2, backup)
              Case mrk_pos_3
                WinClearMarkers(hDC, 3, mrk_pos_3, backup)
              Case mrk_pos_4
                WinClearMarkers(hDC, 4, mrk_pos_4, backup)
            End Select
          End If
          If log_bool Then
            If dwg_data(ii - 1) > 0 And dwg_data(ii) > 0 Then
              ' Log mode draws a channel only when it and the channel before are both positive.
              ' For example, 1000 counts with scalefact 10 give ln 1000 × 10 = 69. Linear mode
              ' gives counts × scalefact, rounded to Int32.
              ptr = Log(dwg_data(ii)) * scalefact
            Else
              ptr = 0
            End If
          Else
            ptr = dwg_data(ii) * scalefact
          End If
          clr_data(ii - min_x) = ptr
          brush = CreatePen(PenStyle.PS_SOLID, 0, RGB(255, 0, 0))
          OBrush = SelectObject(hDC, brush)
          MoveToEx(hDC, ii, 0, lpPoint)
          LineTo(hDC, ii, ptr)
          SelectObject(hDC, OBrush)
          DeleteObject(brush)
          If mrk_windx = windx Then
            'Now Redraw the Marker
            Select Case ii
              Case mrk_pos_1
                WinDrawMarkers(hDC, 1, mrk_pos_1, ptr)
              Case mrk_pos_2
                WinDrawMarkers(hDC, 2, mrk_pos_2, ptr)
              Case mrk_pos_3
                WinDrawMarkers(hDC, 3, mrk_pos_3, ptr)
              Case mrk_pos_4
                WinDrawMarkers(hDC, 4, mrk_pos_4, ptr)
            End Select
          End If
        Next ii
        If max_x < up_lim Then
          max_upto = max_x
        Else
          max_upto = up_lim
        End If
        If min_x > lo_lim Then
          min_from = min_x
        Else
          min_from = lo_lim
        End If
        For ii = min_from + 1 To max_upto
          backup = clr_data(ii - min_x)
          brush = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
          OBrush = SelectObject(hDC, brush)
          MoveToEx(hDC, ii, 0, lpPoint)
          LineTo(hDC, ii, backup)
          SelectObject(hDC, OBrush)
          DeleteObject(brush)
          'Clear any Marker left over from last drawing
          If mrk_windx = windx Then
            Select Case ii
              Case mrk_pos_1
                WinClearMarkers(hDC, 1, mrk_pos_1, backup)
              Case mrk_pos_2
                WinClearMarkers(hDC, 2, mrk_pos_2, backup)
              Case mrk_pos_3
                WinClearMarkers(hDC, 3, mrk_pos_3, backup)
              Case mrk_pos_4
                WinClearMarkers(hDC, 4, mrk_pos_4, backup)
            End Select
          End If
          If log_bool Then
            If dwg_data(ii - 1) > 0 And dwg_data(ii) > 0 Then
              ptr = Log(dwg_data(ii)) * scalefact
            Else
              ptr = 0
            End If
          Else
            ptr = dwg_data(ii) * scalefact
          End If
          clr_data(ii - min_x) = ptr
          brush = CreatePen(PenStyle.PS_SOLID, 0, RGB(fore(0), fore(1), fore(2)))
          OBrush = SelectObject(hDC, brush)
          MoveToEx(hDC, ii, 0, lpPoint)
          LineTo(hDC, ii, ptr)
          SelectObject(hDC, OBrush)
          DeleteObject(brush)
          If mrk_windx = windx Then
            'Now Redraw the Marker
            Select Case ii
              Case mrk_pos_1
                WinDrawMarkers(hDC, 1, mrk_pos_1, ptr)
              Case mrk_pos_2
                WinDrawMarkers(hDC, 2, mrk_pos_2, ptr)
              Case mrk_pos_3
                WinDrawMarkers(hDC, 3, mrk_pos_3, ptr)
              Case mrk_pos_4
                WinDrawMarkers(hDC, 4, mrk_pos_4, ptr)
            End Select
          End If
        Next ii
        If max_upto < min_x Then
          max_upto = min_x
        End If
        For ii = max_upto + 1 To max_x
          backup = clr_data(ii - min_x)
          brush = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
          OBrush = SelectObject(hDC, brush)
          MoveToEx(hDC, ii, 0, lpPoint)
          LineTo(hDC, ii, backup)
          SelectObject(hDC, OBrush)
          DeleteObject(brush)
          If mrk_windx = windx Then
            Select Case ii
              Case mrk_pos_1
                WinClearMarkers(hDC, 1, mrk_pos_1, backup)
              Case mrk_pos_2
                WinClearMarkers(hDC, 2, mrk_pos_2, backup)
              Case mrk_pos_3
                WinClearMarkers(hDC, 3, mrk_pos_3, backup)
              Case mrk_pos_4
                WinClearMarkers(hDC, 4, mrk_pos_4, backup)
            End Select
          End If
          If log_bool Then
            If dwg_data(ii - 1) > 0 And dwg_data(ii) > 0 Then
              ptr = Log(dwg_data(ii)) * scalefact
            Else
              ptr = 0
            End If
          Else
            ptr = dwg_data(ii) * scalefact
          End If
          clr_data(ii - min_x) = ptr
          brush = CreatePen(PenStyle.PS_SOLID, 0, RGB(255, 0, 0))
          OBrush = SelectObject(hDC, brush)
          MoveToEx(hDC, ii, 0, lpPoint)
          LineTo(hDC, ii, ptr)
          SelectObject(hDC, OBrush)
          DeleteObject(brush)
          If mrk_windx = windx Then
            'Now Redraw the Marker
            Select Case ii
              Case mrk_pos_1
                WinDrawMarkers(hDC, 1, mrk_pos_1, ptr)
              Case mrk_pos_2
                WinDrawMarkers(hDC, 2, mrk_pos_2, ptr)
              Case mrk_pos_3
                WinDrawMarkers(hDC, 3, mrk_pos_3, ptr)
              Case mrk_pos_4
                WinDrawMarkers(hDC, 4, mrk_pos_4, ptr)
            End Select
          End If
        Next ii

        If (mouse_action = SET_LIM AndAlso _
            ((windx = CHN_PHA) Or (MUX_FLG And windx = CHN_POS))) Then
          ' The limit lines use the inverse of the background colour and run full height at
          ' EgyDiscrLims(dat_typ) and EgyDiscrLims(dat_typ + 1). They are drawn only while limits
          ' are being set on the PHA window or, with MUX, the POS window.
          brush = CreatePen(PenStyle.PS_SOLID, 0, RGB(255 Xor back(0), 255 Xor back(1), 255 Xor back(2)))
          OBrush = SelectObject(hDC, brush)
          MoveToEx(hDC, EgyDiscrLims(dat_typ), 0, lpPoint)
          LineTo(hDC, EgyDiscrLims(dat_typ), GRAPH_MAX)
          MoveToEx(hDC, EgyDiscrLims(dat_typ + 1), 0, lpPoint)
          LineTo(hDC, EgyDiscrLims(dat_typ + 1), GRAPH_MAX)
          SelectObject(hDC, OBrush)
          DeleteObject(brush)
        End If

      Else
        ' Even data types draw every channel from min_x to max_x in the foreground colour. The
        ' flat line is then drawn on top for the hom_windx window.
        For ii = min_x To max_x
          backup = clr_data(ii - min_x)
          brush = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
          OBrush = SelectObject(hDC, brush)
          MoveToEx(hDC, ii, 0, lpPoint)
          LineTo(hDC, ii, backup)
          SelectObject(hDC, OBrush)
          DeleteObject(brush)
          'Clear any Marker left over from last drawing
          If mrk_windx = windx Then
            Select Case ii
              Case mrk_pos_1
                WinClearMarkers(hDC, 1, mrk_pos_1, backup)
              Case mrk_pos_2
                WinClearMarkers(hDC, 2, mrk_pos_2, backup)
              Case mrk_pos_3
                WinClearMarkers(hDC, 3, mrk_pos_3, backup)
              Case mrk_pos_4
                WinClearMarkers(hDC, 4, mrk_pos_4, backup)
            End Select
          End If
          If log_bool Then
            If dwg_data(ii - 1) > 0 And dwg_data(ii) > 0 Then
              ptr = Log(dwg_data(ii)) * scalefact
            Else
              ptr = 0
            End If
          Else
            ptr = dwg_data(ii) * scalefact
          End If
          clr_data(ii - min_x) = ptr
          brush = CreatePen(PenStyle.PS_SOLID, 0, RGB(fore(0), fore(1), fore(2)))
          OBrush = SelectObject(hDC, brush)
          MoveToEx(hDC, ii, 0, lpPoint)
          LineTo(hDC, ii, ptr)
          SelectObject(hDC, OBrush)
          DeleteObject(brush)
          ' Here we need to redraw the marker after redrawing of data, as the marker lies
          ' in data plot area.
          If mrk_windx = windx Then
            'Now Redraw the Marker
            Select Case ii
              Case mrk_pos_1
                WinDrawMarkers(hDC, 1, mrk_pos_1, ptr)
              Case mrk_pos_2
                WinDrawMarkers(hDC, 2, mrk_pos_2, ptr)
              Case mrk_pos_3
                WinDrawMarkers(hDC, 3, mrk_pos_3, ptr)
              Case mrk_pos_4
                WinDrawMarkers(hDC, 4, mrk_pos_4, ptr)
            End Select
          End If
        Next ii

        clr_data(max_x - min_x) = ptr 'To cater for infofiles only 390+

        If hom_windx = windx Then
          WinDrawFlatLine(hDC, scalefact)
        End If

      End If
    Catch ex As Exception
    End Try

    ' Runs after the Try even when drawing threw. It drops the state WinRescale saved before the
    ' device context is released and the Graphics disposed.
    RestoreDC(hDC, -1)
    gr.ReleaseHdc()
    gr.Dispose()

  End Sub

#End Region

End Module
