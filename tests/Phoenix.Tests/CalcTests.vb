Imports Phoenix

''' <summary>
''' The calculations of the Tools menu on spectra with a known answer: each runs from its menu item
''' on the active window and lands in window 0. Contents_Check guards them all.
''' </summary>
<Collection("UI")>
Public Class CalcTests

    ''' <summary>
    ''' The main window of the running test: Start sets it, and Menu, the assertions and
    ''' PhoenixApp.Close all act on it.
    ''' </summary>
    Private main As MdiMain

    ''' <summary>Starts in DEMO mode and puts f(channel) into window idx, which becomes active.</summary>
    Private Sub Start(ByVal idx As Byte, ByVal f As Func(Of Integer, Double))
        ' board:=False starts the program without the simulated board, which the class summary
        ' calls DEMO mode.
        main = PhoenixApp.Start(board:=False)
        ' Yes lets any question asked before a calculation's dialog go ahead; the last test shows
        ' that No stops the calculation at that point.
        Ui.Answer = DialogResult.Yes
        ' Both are reset so the calculation starts with no earlier result in window 0. A non-zero
        ' calc_mode makes the program ask "Save Data" first, and a counter above 32 makes it
        ' refuse the calculation.
        Calc_Counter = 0
        child_property(0).calc_mode = 0
        Fill(idx, f)
        ' Menu items work on the active MDI child, so the test waits up to 1 s for window idx to
        ' become active before any menu item is clicked.
        graphs(idx).Activate()
        Assert.True(Ui.Pump(1000, Function() main.ActiveMdiChild Is graphs(idx)))
    End Sub

    Private Sub Fill(ByVal idx As Byte, ByVal f As Func(Of Integer, Double))
        ' Fill recomputes the window's max_y and sum_cts over the channels it writes, min_chan to
        ' max_chan. It does this because the calculations read these values rather than scanning
        ' raw_data.
        With child_property(idx)
            ' min_y is left at 0, so each spectrum written here is taken to start from zero
            ' counts.
            .max_y = 0 : .min_y = 0 : .sum_cts = 0
            For ch As Integer = .min_chan To .max_chan
                ' CInt rounds to the nearest integer. For example, (1 − 500)² gives 249001 at
                ' channel 1, and 50 + 1000·e⁰ + ~0 gives 1050 at channel 300.
                raw_data(idx)(ch) = CInt(f(ch))
                .max_y = Math.Max(.max_y, raw_data(idx)(ch))
                .sum_cts += raw_data(idx)(ch)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Clicks the menu item and, once dlg() shows (within 3 s), lets act work on it; a timer polls,
    ''' so that the message boxes before it are answered.
    ''' </summary>
    Private Sub Menu(Of T As Form)(ByVal item As ToolStripMenuItem, ByVal dlg As Func(Of T), ByVal act As Action(Of T))
        ' Clicking the menu item runs the whole calculation, including any message boxes and the
        ' modal dialog, before PerformClick returns. Only a timer can act on the dialog inside
        ' that loop, and it gives up after 3 s.
        Dim until As Date = Now.AddSeconds(3)
        Dim err As Exception = Nothing
        Dim tm As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                ' dlg() is read again at each tick. This way, whichever message
                                ' boxes are answered first, act runs only once the dialog itself
                                ' is visible.
                                If dlg().Visible Then
                                    tm.Stop()
                                    Try
                                        act(dlg())
                                    Catch ex As Exception
                                        ' The exception is kept and the dialog closed, so the
                                        ' modal loop ends and PerformClick returns. The exception
                                        ' is then rethrown on the test's own path.
                                        err = ex
                                        dlg().Close()
                                    End Try
                                ElseIf Now > until Then
                                    tm.Stop()
                                End If
                            End Sub
        tm.Start()
        item.PerformClick()
        ' The timer is disposed once the click returns, so no stray tick can reach a later dialog.
        tm.Dispose()
        If err IsNot Nothing Then Throw err
    End Sub

    Private Function Result(ByVal ch As Integer) As Double
        ' Calculations store results shifted so that raw_data holds no negative values, and record
        ' the shift in min_y. For example, the derivative test below stores 0 at channel 1, and
        ' with min_y = −998 this gives back 2·(1 − 500).
        Return raw_data(0)(ch) + child_property(0).min_y
    End Function

    <Fact>
    Public Sub Smoothing_keeps_a_quadratic_and_stores_its_settings()
        Ui.Run(Sub()
                   Start(POS_1, Function(ch) (ch - 500) ^ 2)
                   Menu(main.TSM_Smoothing, Function() Phoenix.My.MyProject.Forms.Smooth,
                        Sub(f)
                            ' Order index 1 is order 2, since the refusal test below picks index
                            ' order − 1. A least-squares polynomial of degree 2 over 3 + 5 points
                            ' reproduces a quadratic exactly, so every channel, edges included,
                            ' must match to 0 decimals.
                            f.HSc_SavGolL.Value = 3 : f.HSc_SavGolR.Value = 5 : f.cmb_order.SelectedIndex = 1
                            f.Button_Ok.PerformClick()
                        End Sub)
                   Assert.True(graphs(0).Visible)
                   Assert.Equal("Calculated Data: Position", child_property(0).title)
                   For ch As Integer = 1 To child_property(POS_1).max_chan
                       Assert.Equal((ch - 500) ^ 2, Result(ch), 0)
                   Next
                   Assert.Equal(CInt(CALC_SSG), child_property(0).calc_mode)
                   ' Calc_Table records each calculation under the counter's value after it ran.
                   ' Start set the counter to 0, so this is entry 1, which the derivative test
                   ' checks directly.
                   Assert.Equal(CALC_SSG, Calc_Table(Calc_Counter))
                   ' The right-hand point count is written to Phoenix.ini under SMOOTH/Pts_Rgt.
                   ' The 128 is only the fallback when the key is absent.
                   Assert.Equal(5, Get_ini_Para(ini_path & "Phoenix.ini", 1, "SMOOTH", "Pts_Rgt", 128, 0))
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Derivative_and_smoothing_of_a_quadratic_is_its_slope()
        Ui.Run(Sub()
                   Start(POS_1, Function(ch) (ch - 500) ^ 2)
                   Menu(main.TSM_DifferentiateSmooth, Function() Phoenix.My.MyProject.Forms.CalcDiff,
                        Sub(f)
                            f.HSc_SavGolL.Value = 2 : f.HSc_SavGolR.Value = 2 : f.cmb_order.SelectedIndex = 1
                            f.Button_Ok.PerformClick()
                        End Sub)
                   For ch As Integer = 1 To child_property(POS_1).max_chan
                       ' The first derivative of (ch − 500)² is 2·(ch − 500). Smoothing with 2 + 2
                       ' points at order 2 keeps it exact, from −998 at channel 1 upwards.
                       Assert.Equal(2 * (ch - 500), Result(ch), 0)
                   Next
                   ' The smallest derivative value, at channel 1, becomes the stored offset min_y.
                   Assert.Equal(2 * (1 - 500), child_property(0).min_y)
                   Assert.Equal(CALC_DSG, Calc_Table(1))
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Derivative_refuses_an_order_above_its_points_or_below_the_derivative()
        Ui.Run(Sub()
                   Start(POS_1, Function(ch) ch)
                   ' Order 3 with 1 + 1 points, then order 1 for the second derivative.
                   For Each p In {(3, 0), (1, 1)}
                       Menu(main.TSM_DifferentiateSmooth, Function() Phoenix.My.MyProject.Forms.CalcDiff,
                            Sub(f)
                                f.HSc_SavGolL.Value = 1 : f.HSc_SavGolR.Value = 1
                                ' Order 3 on 1 + 1 points, then first-derivative index 1 (the
                                ' second derivative) with order 1. Both must be refused by the
                                ' dialog.
                                f.cmb_order.SelectedIndex = p.Item1 - 1 : f.cmb_diff.SelectedIndex = p.Item2
                                f.Button_Ok.PerformClick()
                            End Sub)
                   Next
                   ' Ui.Boxes collects the text of every message box shown, so each refused
                   ' attempt adds exactly one " Invalid Parameter" entry.
                   Assert.Equal(2, Ui.Boxes.Where(Function(b) b.StartsWith(" Invalid Parameter")).Count())
                   ' A refused calculation neither counts nor writes window 0, which keeps
                   ' data_typ 0.
                   Assert.Equal(0, Calc_Counter)
                   Assert.Equal(0, child_property(0).data_typ)
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Peak_finder_keeps_the_channels_of_two_peaks()
        Ui.Run(Sub()
                   Dim found As Integer
                   Start(POS_1, Function(ch) 50 + 1000 * Math.Exp(-((ch - 300) / 10) ^ 2) + 500 * Math.Exp(-((ch - 700) / 15) ^ 2))
                   Menu(main.TSM_PeakFinder, Function() Phoenix.My.MyProject.Forms.Calc_PeakF,
                        Sub(f)
                            f.Button_Ok.PerformClick()
                            ' The list is read inside the dialog, before Close, while its items
                            ' still exist.
                            found = f.lst_peaks.Items.Count
                            f.Close()
                        End Sub)
                   Assert.Equal(2, found)
                   ' peak_pos holds the count first and then the peak channels: 2 peaks, at the
                   ' Gaussian centres 300 and 700.
                   Assert.Equal({2, 300, 700}, peak_pos.Take(3).ToArray())
                   ' At channel 300 the spectrum is 50 + 1000 + 500·e^−(400/15)² ≈ 1050. The
                   ' result keeps this count at a peak channel and zero at its neighbours.
                   Assert.Equal(1050, Result(300))
                   Assert.Equal(0, Result(301))
                   Assert.Equal(CInt(CALC_PKF), child_property(0).calc_mode)
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Correlations_peak_at_lag_zero_and_at_the_shift()
        Ui.Run(Sub()
                   Start(POS_1, Function(ch) 1000 * Math.Exp(-((ch - 400) / 20) ^ 2))
                   ' The second spectrum, in the energy window, is the same Gaussian shifted 40
                   ' channels to the right.
                   Fill(EGY_1, Function(ch) 1000 * Math.Exp(-((ch - 440) / 20) ^ 2))
                   Dim n As Integer = child_property(POS_1).max_chan
                   Menu(main.TSM_ConvoluteACFCCF, Function() Phoenix.My.MyProject.Forms.CalcCorr,
                        Sub(f) f.Button_Ok.PerformClick())
                   ' A correlation of two n-channel spectra has 2n − 1 lags, with lag zero at
                   ' channel n.
                   Assert.Equal(2 * n - 1, child_property(0).max_chan)
                   ' The autocorrelation is largest at lag zero. It is scaled so that value is
                   ' 10000, which is also the window's max_y.
                   Assert.Equal(10000, Result(n))
                   Assert.Equal(10000, child_property(0).max_y)

                   ' The autocorrelation landed in window 0 and made it active, so the position
                   ' window has to be activated again for the cross-correlation.
                   graphs(POS_1).Activate()
                   Ui.Pump(500, Function() main.ActiveMdiChild Is graphs(POS_1))
                   Menu(main.TSM_ConvoluteACFCCF, Function() Phoenix.My.MyProject.Forms.CalcCorr,
                        Sub(f)
                            f.rb_ccf.Checked = True
                            ' The partner spectrum is chosen by its window title in the combo box.
                            f.cmb_spectra.SelectedItem = "Acquired Data: Energy"
                            f.Button_Ok.PerformClick()
                        End Sub)
                   ' This is the channel with the largest value over all 2n − 1 lags; on a tie,
                   ' the lowest channel wins. A 40-channel shift puts the peak at lag +40, channel
                   ' n + 40.
                   Dim top As Integer = Enumerable.Range(1, 2 * n - 1).OrderByDescending(Function(ch) Result(ch)).First()
                   Assert.Equal(n + 40, top)
                   Assert.Equal(CInt(CALC_COR), child_property(0).calc_mode)
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Fourier_transform_of_a_sine_and_back()
        Ui.Run(Sub()
                   Dim n As Integer
                   ' Start needs some data to activate the window. The channel count n is only
                   ' known once the window exists, so the real signal is written afterwards.
                   Start(POS_1, Function(ch) 1000)
                   n = child_property(POS_1).max_chan
                   ' The sine makes exactly 16 periods over n channels, so all its power falls in
                   ' one frequency bin and the bin next to it gets nothing.
                   Fill(POS_1, Function(ch) 1000 + 500 * Math.Sin(2 * Math.PI * 16 * (ch - 1) / n))
                   Menu(main.TSM_FourierFFTIFFT, Function() Phoenix.My.MyProject.Forms.Calc_FFTs,
                        Sub(f) f.Button_Ok.PerformClick())
                   ' The amplitude spectrum keeps n/2 channels. Channel 16 holds the sine's
                   ' amplitude of 500, and channel 15 holds 0.
                   Assert.Equal(n \ 2, child_property(0).max_chan)
                   Assert.Equal(500, Result(16), 0)
                   Assert.Equal(0, Result(15), 0)
                   ' The frequency axis factor is 1/n, so channel 16 reads as 16/n periods per
                   ' channel.
                   Assert.Equal(1.0 / n, fft_x_fact)
                   Assert.Equal(CInt(CALC_FFT), child_property(0).calc_mode)

                   graphs(0).Activate()
                   Ui.Pump(500, Function() main.ActiveMdiChild Is graphs(0))
                   Menu(main.TSM_FourierFFTIFFT, Function() Phoenix.My.MyProject.Forms.Calc_FFTs,
                        Sub(f)
                            ' The inverse transform of the result in window 0 must give back all n
                            ' channels of the position data, within rounding.
                            f.rb_ifft.Checked = True
                            f.Button_Ok.PerformClick()
                        End Sub)
                   Assert.Equal(n, child_property(0).max_chan)
                   For ch As Integer = 1 To n
                       Assert.Equal(raw_data(POS_1)(ch), Result(ch), 0)
                   Next
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Lattice_spacing_of_the_marked_peak()
        Ui.Run(Sub()
                   Start(POS_1, Function(ch) 100)
                   ' These are module-wide settings shared with later tests, so the test sets them
                   ' here and undoes the alignment mode and marker display at the end.
                   PSD_AlignMode = 1 : mark_mode = Marker_Text.Q_value : lambda = 154000
                   x_fact(0) = 1.024 : x_fact(2) = 0 : x_fact(4) = 0
                   ' Turns marker display on; the click at the end turns it off again.
                   main.TSM_Disp_Markers.PerformClick()
                   ' With the beam centre at 512, marker 1 at channel 612 is 100 channels off it.
                   child_property(POS_1).marker(1) = 612 : mark_idx = 1
                   Dim text As String = ""
                   Menu(main.TSM_Indexing, Function() Phoenix.My.MyProject.Forms.Indexing,
                        Sub(f)
                            text = f.lbl_d.Text
                            f.Button_Ok.PerformClick()
                        End Sub)
                   ' 100 channels of 1 mrad off the beam centre at 512: 2 theta = atan(0.1).
                   Dim d As Double = lambda / (2000000.0 * Math.Sin(Math.Atan(0.1) / 2))
                   ' For example, atan(0.1) ≈ 0.09967 gives sin(0.04983) ≈ 0.04981. Then d =
                   ' 154000 / (2·10⁶ · 0.04981) ≈ 1.546, shown as "Lattice spacing: 1.546 nm" in
                   ' the decimal style of Format.
                   Assert.Equal("Lattice spacing: " & Format(d, "#0.000") & " nm", text)
                   main.TSM_Disp_Markers.PerformClick()
                   PSD_AlignMode = 0
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Calculations_are_refused_on_empty_data_after_32_and_to_keep_results()
        Ui.Run(Sub()
                   Start(POS_1, Function(ch) 1)
                   ' A spectrum of 1 count in every channel is refused as " Invalid Data" before
                   ' any dialog shows, so a plain click is enough here.
                   main.TSM_PeakFinder.PerformClick()
                   Assert.StartsWith(" Invalid Data", Ui.Boxes.Last())

                   Fill(POS_1, Function(ch) ch)
                   ' 33 is past the limit of 32 in the test name, so the click is refused before
                   ' any dialog.
                   Calc_Counter = 33
                   main.TSM_PeakFinder.PerformClick()
                   Assert.StartsWith(" Repetitive Calculations", Ui.Boxes.Last())

                   ' An earlier result in window 0: "No" keeps it, "Yes" starts the count again.
                   Calc_Counter = 5
                   child_property(0).calc_mode = CALC_FFT
                   Ui.Answer = DialogResult.No
                   main.TSM_PeakFinder.PerformClick()
                   ' With calc_mode set, window 0 holds an earlier result. Answering No to the
                   ' save question stops here without opening the dialog and leaves the counter at
                   ' 5.
                   Assert.StartsWith(" Save Data", Ui.Boxes.Last())
                   Assert.Equal(5, Calc_Counter)
                   Ui.Answer = DialogResult.Yes
                   Menu(main.TSM_PeakFinder, Function() Phoenix.My.MyProject.Forms.Calc_PeakF,
                        Sub(f) f.Button_Cancel.PerformClick())
                   ' Yes discards the earlier result and resets the counter to 0, even though
                   ' Cancel then closes the dialog with no calculation.
                   Assert.Equal(0, Calc_Counter)
                   ' Cleared so the FFT mode set above does not remain in the shared state for the
                   ' next test.
                   child_property(0).calc_mode = 0
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

End Class
