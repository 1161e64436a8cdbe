Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.Optimization

''' <summary>
''' Curve fits of the fit window (fit_windx) over the region dragged there with the right mouse
''' button (Child.Fit.vb). Type_of_Fit chooses the function; Phoenix.ini's [FIT] holds the shape
''' constants (GL_MIX, R_FACT, E_FACT, M_FACT, S_FACT) and the line colour (LineCol).
''' </summary>
Module Fitting

    ''' <summary>First and last channel of the fit region, in either order.</summary>
    Public fit_lo_chan As Integer
    Public fit_hi_chan As Integer

    ''' <summary>
    ''' Fits the chosen function to the counts of the fit region by least squares, fills fitcurve()
    ''' with its values for the region's channels, draws it in fitline_col and shows the fitted
    ''' parameters in lbl_info3.
    ''' </summary>
    Public Sub PlotFitCurve()
        Dim src As Byte
        Dim lo, hi, n, i, imax As Integer
        Dim x(), y() As Double
        Dim shape As Double
        Dim info As String

        If fit_windx >= MAX_WIN_IDX Or Type_of_Fit = 0 Then Exit Sub
        With child_property(fit_windx)
            ' Same data as Plot_Child_Only draws: a zoomed window shows its source's counts.
            src = If(.Zoom_Idx < MAX_WIN_IDX, .Zoom_Idx, fit_windx)
            lo = Math.Max(Math.Min(fit_lo_chan, fit_hi_chan), .min_chan)
            hi = Math.Min(Math.Max(fit_lo_chan, fit_hi_chan), .max_chan)
        End With
        With graphs(fit_windx)
            .lbl_info1.Visible = False
            .lbl_info2.Visible = False
            .lbl_info3.Visible = (mrk_windx <> fit_windx)
        End With

        fitcurve = Nothing
        n = hi - lo + 1
        ' At least one channel more than the function has parameters: 2 for a line, 3 for a peak.
        If n < If(Type_of_Fit = 1, 3, 4) Then
            graphs(fit_windx).lbl_info3.Text = " Fit region too small: " & Math.Max(n, 0) & " channel(s), at least " & _
                                               If(Type_of_Fit = 1, 3, 4) & " needed."
            Exit Sub
        End If

        ReDim x(n - 1), y(n - 1), fitcurve(n - 1)
        For i = 0 To n - 1
            x(i) = lo + i
            y(i) = raw_data(src)(lo + i)
            If y(i) > y(imax) Then imax = i
        Next

        Try
            If Type_of_Fit = 1 Then
                ' Item1 is the offset, Item2 the slope.
                Dim line = Fit.Line(x, y)
                For i = 0 To n - 1
                    fitcurve(i) = line.Item1 + line.Item2 * x(i)
                Next
                info = " Linear Fit: Slope = " & Format(line.Item2, "#,##0.0000") & _
                       ", Offset = " & Format(line.Item1, "#,##0.00")
            Else
                shape = ShapeConstant(Type_of_Fit)
                Dim t As Integer = Type_of_Fit
                Dim peak As Func(Of Vector(Of Double), Double, Double) = _
                    Function(q, ch) PeakValue(t, shape, q(0), q(1), q(2), ch)

                ' Start at the highest channel with a width that gives the function as many
                ' channels above half height as the counts have.
                Dim half_cnt As Integer = 0
                For i = 0 To n - 1
                    If y(i) >= y(imax) / 2 Then half_cnt += 1
                Next
                Dim guess = Vector(Of Double).Build.DenseOfArray( _
                    {x(imax), half_cnt / Fwhm(t, shape, 0, 1, 1), Math.Max(y(imax), 1)})
                Dim model = ObjectiveFunction.NonlinearModel(peak, _
                    Vector(Of Double).Build.DenseOfArray(x), Vector(Of Double).Build.DenseOfArray(y))
                Dim p = New LevenbergMarquardtMinimizer().FindMinimum(model, guess).MinimizingPoint
                If Double.IsNaN(p(0)) Or Double.IsNaN(p(1)) Or Double.IsNaN(p(2)) Then
                    Throw New ArithmeticException("no convergence")
                End If
                Dim area As Double = 0
                For i = 0 To n - 1
                    fitcurve(i) = peak(p, x(i))
                    area += fitcurve(i)
                Next
                info = " " & FitName(t) & ": Position = " & Format(p(0), "#,##0.00") & _
                       ", FWHM = " & Format(Fwhm(t, shape, p(0), Math.Abs(p(1)), p(2)), "#,##0.00") & _
                       ", Height = " & Format(p(2), "#,##0.0") & _
                       ", Area = " & Format(area, "#,##0")
            End If
            graphs(fit_windx).lbl_info3.Text = info & " (Ch. " & lo & " to " & hi & ")"
            DrawFitCurve(lo)
        Catch ex As Exception
            fitcurve = Nothing
            graphs(fit_windx).lbl_info3.Text = " Fit failed: " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' The [FIT] constant of a fit type as the menu texts show it: Gauss/Lorentz takes GL_MIX / 100
    ''' as its Lorentz share, log-normal rho = 100 / R_FACT (left) or R_FACT / 100 (right).
    ''' </summary>
    Private Function ShapeConstant(ByVal fit_type As Integer) As Double
        Dim ini As String = ini_path & INI_NAME
        Select Case fit_type
            Case 3 : Return Get_ini_Para(ini, 1, "FIT", "E_FACT", 200, 50) / 100
            Case 6 : Return Get_ini_Para(ini, 1, "FIT", "GL_MIX", 99, 1) / 100
            Case 12 : Return Get_ini_Para(ini, 1, "FIT", "M_FACT", 1000, 10) / 100
            Case 13 : Return Get_ini_Para(ini, 1, "FIT", "S_FACT", 1000, 1)
            Case 17 : Return 100 / Get_ini_Para(ini, 1, "FIT", "R_FACT", 99, 10)
            Case 18 : Return Get_ini_Para(ini, 1, "FIT", "R_FACT", 99, 10) / 100
        End Select
        Return 0
    End Function

    Private Function FitName(ByVal fit_type As Integer) As String
        Select Case fit_type
            Case 3 : Return "Error Peak"
            Case 5 : Return "Gaussian Peak"
            Case 6 : Return "Gauss/Lorentz Peak"
            Case 8 : Return "Laplace Peak"
            Case 9 : Return "Logistic Peak"
            Case 10 : Return "Lorentzian Peak"
            Case 12 : Return "Pearson VII Peak"
            Case 13 : Return "Student Peak"
            Case 15 : Return "Extreme Value Left"
            Case 16 : Return "Extreme Value Right"
            Case 17 : Return "Log-Normal Left"
            Case 18 : Return "Log-Normal Right"
        End Select
        Return "Fit " & fit_type
    End Function

    ''' <summary>
    ''' Value at channel ch of a peak with its maximum h at x0 and the width w; c is the shape
    ''' constant. Gauss: w is sigma; log-normal: w is the FWHM; the others: w is the half width of
    ''' their core.
    ''' </summary>
    Private Function PeakValue(ByVal fit_type As Integer, ByVal c As Double, ByVal x0 As Double, _
                               ByVal w As Double, ByVal h As Double, ByVal ch As Double) As Double
        Dim z As Double = (ch - x0) / Math.Abs(w)
        Select Case fit_type
            Case 3      ' error peak: c = 1 is Gauss, c = 2 Laplace
                Return h * Math.Exp(-0.5 * Math.Abs(z) ^ (2 / c))
            Case 5
                Return h * Math.Exp(-0.5 * z * z)
            Case 6      ' c is the Lorentz share, both parts with half width w
                Return h * ((1 - c) * Math.Exp(-LOG2 * z * z) + c / (1 + z * z))
            Case 8
                Return h * Math.Exp(-Math.Abs(z))
            Case 9
                Return h / Math.Cosh(z / 2) ^ 2
            Case 10
                Return h / (1 + z * z)
            Case 12     ' c = 1 is Lorentz, a large c Gauss
                Return h * (1 + z * z * (2 ^ (1 / c) - 1)) ^ (-c)
            Case 13     ' Student's t with c degrees of freedom
                Return h * (1 + z * z / c) ^ (-(c + 1) / 2)
            Case 15     ' steep left flank, tail to the right
                Return h * Math.Exp(1 - z - Math.Exp(-z))
            Case 16     ' tail to the left
                Return h * Math.Exp(1 + z - Math.Exp(z))
            Case 17, 18 ' rho = c: above 1 the tail is on the right, below 1 on the left
                Dim arg As Double = 1 + z * (c * c - 1) / c
                If arg <= 0 Then Return 0
                Return h * Math.Exp(-LOG2 * (Math.Log(arg) / Math.Log(c)) ^ 2)
        End Select
        Return 0
    End Function

    ''' <summary>Full width at half maximum of a peak, found on both flanks by halving steps.</summary>
    Private Function Fwhm(ByVal fit_type As Integer, ByVal c As Double, ByVal x0 As Double, _
                          ByVal w As Double, ByVal h As Double) As Double
        Dim side, k As Integer
        Dim a, b, m As Double
        For side = -1 To 1 Step 2
            a = 0 : b = w
            Do While PeakValue(fit_type, c, x0, w, h, x0 + side * b) > h / 2 And b < 1000 * w
                a = b : b *= 2
            Loop
            For k = 1 To 60
                m = (a + b) / 2
                If PeakValue(fit_type, c, x0, w, h, x0 + side * m) > h / 2 Then a = m Else b = m
            Next
            Fwhm += (a + b) / 2
        Next
    End Function

    ''' <summary>
    ''' Draws fitcurve() over the spectrum of the fit window, channel lo first, on the y scale that
    ''' Plot_Child_Only uses.
    ''' </summary>
    Private Sub DrawFitCurve(ByVal lo As Integer)
        Dim g As Graphics = graphs(fit_windx).PB_Plot.CreateGraphics
        Dim hdc As Integer = g.GetHdc.ToInt32
        Dim exp_scale, i, pen, old_pen, yv As Integer
        Dim y_fact As Double
        Dim log_flg As Boolean

        With child_property(fit_windx)
            exp_scale = If(.manu_Y = 0, .auto_Y, .manu_Y)
            log_flg = .Log_Flg
            If log_flg Then
                y_fact = 1000 / Math.Log(2 ^ exp_scale)
            Else
                y_fact = 1000 / (2 ^ exp_scale)
            End If
            WinRescale(hdc, fit_windx, .min_chan, .max_chan)
        End With
        pen = CreatePen(PenStyle.PS_SOLID, 0, QBColor(fitline_col))
        old_pen = SelectObject(hdc, pen)
        For i = 0 To UBound(fitcurve)
            If log_flg Then
                yv = If(fitcurve(i) > 0, Math.Log(fitcurve(i)) * y_fact, 0)
            Else
                yv = fitcurve(i) * y_fact
            End If
            If i = 0 Then
                MoveToEx(hdc, lo, yv, IntPtr.Zero)
            Else
                LineTo(hdc, lo + i, yv)
            End If
        Next
        SelectObject(hdc, old_pen)
        DeleteObject(pen)
        RestoreDC(hdc, -1)
        g.ReleaseHdc()
        g.Dispose()
    End Sub

End Module
