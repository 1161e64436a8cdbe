''' <summary>
''' Zooms the active spectrum window to a channel range: the range may lie anywhere in the
''' spectrum the window shows (for a zoomed window, its source), and starts as the window's range.
''' OK calls Zoom_Initialize(X1, X2); a range of fewer than MIN_ZOOM_SPAN channels is refused.
''' </summary>
Public Class Zoom

    Private Sub Zoom_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        Dim idx As Byte = CByte(MdiMain.ActiveMdiChild.Tag)
        Dim src As Byte = idx

        If child_property(idx).Zoom_Idx < MAX_WIN_IDX Then src = child_property(idx).Zoom_Idx
        For Each nud As NumericUpDown In New NumericUpDown() {NUD_From, NUD_To}
            nud.Minimum = child_property(src).min_chan
            nud.Maximum = child_property(src).max_chan
        Next
        NUD_From.Value = child_property(idx).min_chan
        NUD_To.Value = child_property(idx).max_chan
    End Sub

    Private Sub Button_Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Ok.Click
        Dim x1 As Integer = CInt(NUD_From.Value)
        Dim x2 As Integer = CInt(NUD_To.Value)

        If x2 - x1 < MIN_ZOOM_SPAN Then
            MsgBox("The zoom range must span at least " & MIN_ZOOM_SPAN & " channels!", MsgBoxStyle.Exclamation, " Invalid Range")
            Exit Sub
        End If
        Zoom_Initialize(x1, x2)
        PLOT_FLG = True
        DialogResult = DialogResult.OK
    End Sub

End Class
