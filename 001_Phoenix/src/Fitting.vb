''' <summary>
''' Curve fits of the fit window (fit_windx). Bare until its own issue fills it.
''' </summary>
Module Fitting

    Public Sub PlotFitCurve()
    End Sub

End Module
