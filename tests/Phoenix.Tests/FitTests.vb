Imports System.Globalization
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Phoenix

''' <summary>
''' Curve fits: a fit chosen in the Fit menu, a region dragged with the right mouse button in a
''' spectrum window, and the fitted parameters in lbl_info3, on spectra with a known answer.
''' </summary>
<Collection("UI")>
Public Class FitTests

    ''' <summary>Counts of window w: f(channel) for the channels 1..max_chan.</summary>
    Private Shared Sub SetSpectrum(ByVal f As Func(Of Double, Double), Optional ByVal w As Integer = 1)
        ' Fills channels 1 through max_chan of window w. Each count is f(ch) rounded to an
        ' integer, so Gauss gives exactly 1000 at channel 400. max_y is never reset here. It can
        ' only rise to the largest count written or stay at whatever the window already held.
        For ch As Integer = 1 To child_property(w).max_chan
            raw_data(w)(ch) = CInt(Math.Round(f(ch)))
            child_property(w).max_y = Math.Max(child_property(w).max_y, raw_data(w)(ch))
        Next
    End Sub

    ''' <summary>
    ''' Presses the right button over channel ch1 of window w, drags to ch2 and releases it there.
    ''' </summary>
    Private Shared Sub RightDrag(ByVal ch1 As Integer, ByVal ch2 As Integer, Optional ByVal w As Integer = 1)
        ' The mouse events are raised on PB_Plot. Its width spans the channels from min_chan to
        ' max_chan.
        Dim pb = graphs(w).PB_Plot
        ' The channel range shown across the plot width, used to turn a channel into an x pixel.
        Dim span = child_property(w).max_chan - child_property(w).min_chan
        Dim ev = Sub(name As String, ch As Integer)
                     ' Maps a channel linearly onto the plot. With min_chan 0, max_chan 1000 and a
                     ' width of 800, channel 400 lands at x = 320. y is fixed at 10, so only x
                     ' carries the channel.
                     Dim x = CInt((ch - child_property(w).min_chan) * pb.Width / span)
                     ' OnMouseDown, OnMouseMove and OnMouseUp are protected members of Control, so
                     ' they are reached by reflection with NonPublic and Instance. Invoking them
                     ' runs the plot's own mouse handlers as a real right-button press would.
                     GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pb, _
                         {New MouseEventArgs(MouseButtons.Right, 1, x, 10, 0)})
                 End Sub
        ' Press, move, release, in that order, gives the handlers a drag from ch1 to ch2. ch2 may
        ' lie left of ch1, as the linear test shows.
        ev("OnMouseDown", ch1)
        ev("OnMouseMove", ch2)
        ev("OnMouseUp", ch2)
    End Sub

    ''' <summary>Runs steps in Phoenix's DEMO mode and leaves no fit window behind.</summary>
    Private Shared Sub WithPhoenix(ByVal steps As Action(Of Phoenix.MdiMain))
        Ui.Run(Sub()
                   ' Starts Phoenix without the board for each test, so every test begins from a
                   ' fresh main window.
                   Dim main = PhoenixApp.Start(board:=False)
                   Try
                       steps(main)
                   Finally
                       ' Runs even when an assertion in steps throws. This keeps Type_of_Fit,
                       ' fit_windx and mouse_action from leaking into the next test of the UI
                       ' collection.
                       Type_of_Fit = 0 : fit_windx = MAX_WIN_IDX : mouse_action = 0
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    ''' <summary>The number after "name = " in lbl_info3 of window w.</summary>
    Private Shared Function Value(ByVal name As String, Optional ByVal w As Integer = 1) As Double
        ' The fitted values are read as text from the window's third info label.
        Dim text = graphs(w).lbl_info3.Text
        ' Matches the name, " = ", an optional minus, then digits, dots and commas ending in a
        ' digit. For example, "FWHM = 28.26" captures "28.26".
        Dim m = Regex.Match(text, name & " = (-?[\d.,]*\d)")
        Dim v As Double
        ' Parsed with NumberStyles.Any in the current culture, so the label's separators must
        ' follow that culture. On a failed match the label text becomes the assertion message.
        Assert.True(m.Success AndAlso Double.TryParse(m.Groups(1).Value, NumberStyles.Any, CultureInfo.CurrentCulture, v), text)
        Return v
    End Function

    ''' <summary>
    ''' Peak of 1000 at channel 400 with sigma 12. It falls to half height at 400 ± 14.13.
    ''' </summary>
    Private Shared Function Gauss(ByVal x As Double) As Double
        Return 1000 * Math.Exp(-0.5 * ((x - 400) / 12) ^ 2)
    End Function

    ''' <summary>
    ''' Peak of 1000 at channel 400 that is 500 at 390 and at 410, so its FWHM is 20.
    ''' </summary>
    Private Shared Function Lorentz(ByVal x As Double) As Double
        Return 1000 / (1 + ((x - 400) / 10) ^ 2)
    End Function

    <Fact>
    Public Sub Gaussian_fit_from_the_window_and_unchecked_again()
        WithPhoenix(Sub(main)
                        SetSpectrum(AddressOf Gauss)
                        ' The first click selects the Gaussian fit. The drag then defines the
                        ' region, 70 channels on each side of the peak.
                        main.TSM_FitGaussianPeak.PerformClick()
                        RightDrag(330, 470)
                        Assert.Equal(1, CInt(fit_windx))
                        Assert.False(child_property(1).Dyn_Flg)
                        Assert.True(Fit_Dyn_FLG)
                        Assert.StartsWith("Define fit-region", main.TSS_lbl_info.Text)
                        Assert.True(graphs(1).lbl_info3.Visible)
                        ' sigma 12 gives a FWHM of 2.3548 * 12.
                        Assert.Equal(400, Value("Position"), 1)
                        Assert.Equal(28.26, Value("FWHM"), 1)
                        Assert.Equal(1000, Value("Height"), 0)
                        ' The bounds bracket 140, the upper index of a curve with one point per
                        ' channel from 330 to 470 (141 points).
                        Assert.InRange(UBound(fitcurve), 138, 142)
                        ' Clicking the same checked item a second time is expected to undo the
                        ' state the drag set up.
                        main.TSM_FitGaussianPeak.PerformClick()
                        Assert.Equal(MAX_WIN_IDX, fit_windx)
                        Assert.True(child_property(1).Dyn_Flg)
                    End Sub)
    End Sub

    ''' <summary>
    ''' Expected widths, each with scale 10 where a constant applies. Laplace: 2·10·ln 2 = 13.86.
    ''' Logistic: 2·10·ln(3+2√2) = 35.25. Gumbel: about 2.446·10 = 24.46. Log-normal: 420 − 390 =
    ''' 30.
    ''' </summary>
    <Theory>
    <InlineData("TSM_FitLorentzianPeak", "lorentz", 20.0)>
    <InlineData("TSM_FitErrorPeak", "gauss", 28.26)>
    <InlineData("TSM_FitLaplacePeak", "laplace", 13.86)>
    <InlineData("TSM_FitLogisticPeak", "logistic", 35.25)>
    <InlineData("TSM_FitExtremeLeft", "gumbel", 24.46)>
    <InlineData("TSM_FitLogNormalLeft", "lognormal", 30.0)>
    Public Sub Peak_fit_finds_position_and_width(ByVal item As String, ByVal shape As String, ByVal fwhm As Double)
        ' Each peak has its maximum 1000 at channel 400. Phoenix.ini's constants: E_FACT 100 makes
        ' the error peak a Gaussian; R_FACT 50 gives rho 2, the asymmetry of the log-normal below
        ' (a Gaussian in ln(x - 380) with its half heights at 390 and 420).
        Dim s As Double = Math.Sqrt(LOG2 / 2)
        ' Every function peaks at 1000 on channel 400. For the logistic, 4000·e⁰/(1+e⁰)² = 1000.
        ' For the Gumbel, 1000·e·e^-(0+1) = 1000. For the log-normal, ln(20/20) = 0.
        Dim peaks As New Dictionary(Of String, Func(Of Double, Double)) From {
            {"lorentz", AddressOf Lorentz},
            {"gauss", AddressOf Gauss},
            {"laplace", Function(x) 1000 * Math.Exp(-Math.Abs(x - 400) / 10)},
            {"logistic", Function(x) 4000 * Math.Exp(-(x - 400) / 10) / (1 + Math.Exp(-(x - 400) / 10)) ^ 2},
            {"gumbel", Function(x) 1000 * Math.E * Math.Exp(-((x - 400) / 10 + Math.Exp(-(x - 400) / 10)))},
            {"lognormal", Function(x) If(x > 380, 1000 * Math.Exp(-Math.Log((x - 380) / 20) ^ 2 / (2 * s * s)), 0)}}
        WithPhoenix(Sub(main)
                        SetSpectrum(peaks(shape))
                        ' Controls of a form declared WithEvents are properties in Visual Basic,
                        ' so the menu item is found by its name. DirectCast throws if the name is
                        ' not a ToolStripMenuItem.
                        Dim menu = DirectCast(main.GetType().GetProperty(item, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(main), ToolStripMenuItem)
                        menu.PerformClick()
                        ' The region runs 60 channels below the peak and 80 above it, where the
                        ' Gumbel and log-normal shapes fall off more slowly.
                        RightDrag(340, 480)
                        Assert.Equal(400, Value("Position"), 1)
                        Assert.Equal(fwhm, Value("FWHM"), 1)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Linear_fit_finds_slope_and_offset()
        WithPhoenix(Sub(main)
                        ' SetSpectrum rounds each value. Channel 200 gives exactly 505; channel
                        ' 201 gives 507.5, which Math.Round takes to the even 508.
                        SetSpectrum(Function(x) 5 + 2.5 * x)
                        main.TSM_FitLinearLine.PerformClick()
                        ' Dragged from right to left.
                        RightDrag(600, 200)
                        Assert.Equal(2.5, Value("Slope"), 3)
                        Assert.Equal(5, Value("Offset"), 1)
                        ' The curve's first point sits at channel 200, the left end, although the
                        ' press was at 600. Its expected value is 5 + 500 = 505.
                        Assert.Equal(5 + 2.5 * 200, fitcurve(0), 1)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Region_too_small_is_not_fitted()
        WithPhoenix(Sub(main)
                        SetSpectrum(AddressOf Gauss)
                        main.TSM_FitGaussianPeak.PerformClick()
                        ' Pressing and releasing on the same channel gives a region with no width.
                        RightDrag(400, 400)
                        Assert.StartsWith(" Fit region too small", graphs(1).lbl_info3.Text)
                        Assert.Null(fitcurve)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Fit_moves_to_the_window_dragged_next()
        WithPhoenix(Sub(main)
                        SetSpectrum(AddressOf Gauss)
                        ' Both windows hold the same peak, so only the dragged window decides
                        ' where the fit goes.
                        SetSpectrum(AddressOf Gauss, 2)
                        main.TSM_FitGaussianPeak.PerformClick()
                        RightDrag(330, 470)
                        ' The second drag, in window 2, takes the fit over from window 1.
                        RightDrag(330, 470, 2)
                        Assert.Equal(2, CInt(fit_windx))
                        Assert.True(child_property(1).Dyn_Flg)
                        Assert.False(child_property(2).Dyn_Flg)
                        Assert.True(Fit_Dyn_FLG)
                        Assert.Equal(400, Value("Position", 2), 1)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Fit_parameter_dialog_values_reach_menu_and_fit()
        WithPhoenix(Sub(main)
                        ' Pearson VII with the constant 1 is a Lorentzian: the fit finds its width.
                        SetSpectrum(AddressOf Lorentz)
                        ' The default My.Forms instance of the dialog; the test sets its controls
                        ' through it.
                        Dim dlg = Phoenix.My.MyProject.Forms.FitParameter
                        Dim setM = Sub(m As Integer)
                                       ' The answer is queued before the click, so it runs from
                                       ' the UI message loop while the click's handler has the
                                       ' dialog open. It sets the constant and presses OK.
                                       main.BeginInvoke(New MethodInvoker(Sub()
                                                                              ' The menu text shows the value divided by 100: 100
                                                                              ' gives "Const=1" and 150 gives "Const=1.5".
                                                                              dlg.NUD_M_FACT.Value = m
                                                                              dlg.Button_Ok.PerformClick()
                                                                          End Sub))
                                       main.TSM_Set_FitPara.PerformClick()
                                   End Sub
                        Try
                            setM(100)
                            Assert.Equal("Pearson VII (Const=1)", main.TSM_FitPearsonVIIPeak.Text)
                            main.TSM_FitPearsonVIIPeak.PerformClick()
                            ' A region symmetric around the Lorentzian peak, 60 channels on each
                            ' side.
                            RightDrag(340, 460)
                            Assert.Equal(20, Value("FWHM"), 1)
                        Finally
                            setM(150)
                        End Try
                        Assert.Equal("Pearson VII (Const=1.5)", main.TSM_FitPearsonVIIPeak.Text)
                    End Sub)
    End Sub

End Class
