''' <summary>
''' Zoom by mouse: with no other mouse action (mouse_action SET_ZOOM) and no markers in this
''' window, a region dragged with the left button is zoomed by Zoom_Initialize, as the Zoom dialog
''' does. A region narrower than MIN_ZOOM_SPAN channels (e.g. a mere click) zooms nothing.
''' </summary>
Partial Public Class Child

    Private zoom_from As Integer = -1

    Private Sub Zoom_PB_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseDown
        If e.Button = MouseButtons.Left AndAlso mouse_action = SET_ZOOM AndAlso mrk_windx <> CByte(Tag) Then
            zoom_from = Marker_ChanAt(e.X)
        End If
    End Sub

    Private Sub Zoom_PB_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseMove
        If zoom_from >= 0 AndAlso e.Button = MouseButtons.Left Then
            MdiMain.TSS_lbl_info.Text = " Zoom: channel " & Math.Min(zoom_from, Marker_ChanAt(e.X)) & " to " & Math.Max(zoom_from, Marker_ChanAt(e.X))
        End If
    End Sub

    Friend Sub Zoom_PB_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseUp
        Dim x1, x2 As Integer

        If zoom_from < 0 Then Exit Sub
        x1 = Math.Min(zoom_from, Marker_ChanAt(e.X))
        x2 = Math.Max(zoom_from, Marker_ChanAt(e.X))
        zoom_from = -1
        ShowStatus()
        If x2 - x1 < MIN_ZOOM_SPAN Then Exit Sub
        ' Zoom_Initialize zooms the active window.
        If MdiMain.ActiveMdiChild IsNot Me Then Activate()
        Zoom_Initialize(x1, x2)
        PLOT_FLG = True
    End Sub

End Class
