''' <summary>
''' The fit region: with a fit chosen (Type_of_Fit), pressing the right mouse button on the plot
''' makes this window the fit window, dragging sets the region and releasing the button starts
''' the fit (Fitting.PlotFitCurve).
''' </summary>
Partial Public Class Child

    Private Sub Fit_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseDown
        Dim idx As Byte = CByte(Tag)

        If e.Button <> MouseButtons.Right Or Type_of_Fit = 0 Or mouse_action = SET_LIM Then Exit Sub
        If fit_windx <> idx Then
            ' The former fit window gives up the fit as unchecking the fit does.
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
                PLOT_FLG = True
            End If
            ' The fit window keeps its counts while it is fitted; its Dyn_Flg waits in Fit_Dyn_FLG.
            fit_windx = idx
            Fit_Dyn_FLG = child_property(idx).Dyn_Flg
            child_property(idx).Dyn_Flg = False
        End If
        mouse_action = SET_FIT
        fit_lo_chan = Fit_Channel(e.X)
        fit_hi_chan = fit_lo_chan
        lbl_info1.Visible = False : lbl_info2.Visible = False : lbl_info3.Visible = True
        ShowStatus()
    End Sub

    Private Sub Fit_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseMove
        If mouse_action <> SET_FIT Or fit_windx <> CByte(Tag) Or e.Button <> MouseButtons.Right Then Exit Sub
        fit_hi_chan = Fit_Channel(e.X)
        lbl_info3.Text = " Fit region: Ch. " & Math.Min(fit_lo_chan, fit_hi_chan) & " to " & Math.Max(fit_lo_chan, fit_hi_chan)
    End Sub

    Private Sub Fit_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseUp
        If mouse_action <> SET_FIT Or fit_windx <> CByte(Tag) Or e.Button <> MouseButtons.Right Then Exit Sub
        fit_hi_chan = Fit_Channel(e.X)
        mouse_action = SET_ZOOM
        PB_Plot.Refresh()
        Plot_Child_Only(fit_windx)
    End Sub

    ''' <summary>
    ''' The channel under x on the plot, as WinRescale maps min_chan..max_chan onto its width.
    ''' </summary>
    Private Function Fit_Channel(ByVal x As Integer) As Integer
        Dim idx As Byte = CByte(Tag)
        Dim ch As Integer

        With child_property(idx)
            ch = .min_chan + CInt(x * (.max_chan - .min_chan) / Math.Max(PB_Plot.Width, 1))
            Return Math.Min(Math.Max(ch, .min_chan), .max_chan)
        End With
    End Function

End Class
