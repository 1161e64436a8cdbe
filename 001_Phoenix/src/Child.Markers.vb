''' <summary>
''' Markers of the spectrum window: while this window is the marker window (mrk_windx = Tag), a
''' click on a marker label or Ctrl+1..4 selects a marker; a press of the left button picks the
''' marker nearest to the pointer and drags it (mouse_action SET_MARK), the cursor keys move the
''' selected marker by one channel, with Ctrl by MARK_STEP channels.
''' </summary>
Partial Public Class Child

    ''' <summary>Channels per cursor key press with Ctrl.</summary>
    Private Const MARK_STEP As Integer = 10

    Private Function Marker_Mode() As Boolean
        Return mrk_windx = CByte(Tag) AndAlso mouse_action <> SET_LIM
    End Function

    ''' <summary>
    ''' The channel under pixel column x of PB_Plot: column 0 is min_chan and the right edge
    ''' max_chan, as WinRescale maps them.
    ''' </summary>
    Friend Function Marker_ChanAt(ByVal x As Integer) As Integer
        Dim idx As Byte = CByte(Tag)
        Dim chan As Integer

        chan = child_property(idx).min_chan + CInt(x * (child_property(idx).max_chan - child_property(idx).min_chan) / Math.Max(PB_Plot.Width, 1))
        Return Math.Min(Math.Max(chan, child_property(idx).min_chan), child_property(idx).max_chan)
    End Function

    ''' <summary>Puts the selected marker (mark_idx) on channel chan and redraws the window.</summary>
    Friend Sub Marker_MoveTo(ByVal chan As Integer)
        Dim idx As Byte = CByte(Tag)

        If mark_idx < 1 Or mark_idx > 4 Then Exit Sub
        chan = Math.Min(Math.Max(chan, child_property(idx).min_chan), child_property(idx).max_chan)
        child_property(idx).marker(mark_idx) = chan
        PB_Plot.Refresh()
        Plot_Child_Only(idx)
    End Sub

    Private Sub Marker_PB_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseDown
        Dim chan, n, nearest As Integer
        Dim idx As Byte

        If e.Button <> MouseButtons.Left OrElse Not Marker_Mode() Then Exit Sub
        idx = CByte(Tag)
        chan = Marker_ChanAt(e.X)
        nearest = 1
        For n = 2 To 4
            If Math.Abs(child_property(idx).marker(n) - chan) < Math.Abs(child_property(idx).marker(nearest) - chan) Then nearest = n
        Next
        mouse_action = SET_MARK
        Marker_Select(CByte(nearest), idx)
        Marker_MoveTo(chan)
    End Sub

    Private Sub Marker_PB_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseMove
        If mouse_action = SET_MARK AndAlso e.Button = MouseButtons.Left AndAlso Marker_Mode() Then
            If Marker_ChanAt(e.X) <> child_property(CByte(Tag)).marker(mark_idx) Then Marker_MoveTo(Marker_ChanAt(e.X))
        End If
    End Sub

    Private Sub Marker_PB_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseUp
        If mouse_action = SET_MARK Then mouse_action = SET_ZOOM
    End Sub

    Private Sub Marker_Label_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles lbl_mark1.Click, lbl_mark2.Click, lbl_mark3.Click, lbl_mark4.Click
        If Not Marker_Mode() Then Exit Sub
        Marker_Select(CByte(Array.IndexOf(New Control() {lbl_mark1, lbl_mark2, lbl_mark3, lbl_mark4}, sender) + 1), CByte(Tag))
    End Sub

    Friend Sub Marker_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Dim stp As Integer = 1

        If Not Marker_Mode() Then Exit Sub
        If e.Control Then stp = MARK_STEP
        Select Case e.KeyCode
            Case Keys.D1 To Keys.D4
                If Not e.Control Then Exit Sub
                Marker_Select(CByte(e.KeyCode - Keys.D0), CByte(Tag))
            Case Keys.Left
                Marker_MoveTo(child_property(CByte(Tag)).marker(mark_idx) - stp)
            Case Keys.Right
                Marker_MoveTo(child_property(CByte(Tag)).marker(mark_idx) + stp)
            Case Else
                Exit Sub
        End Select
        e.Handled = True
    End Sub

End Class
