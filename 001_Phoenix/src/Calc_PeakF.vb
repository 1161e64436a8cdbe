''' <summary>
''' Finds the peaks of the active window: the maxima of its Savitzky-Golay smoothed data that stand
''' out by the minimum height above the lowest data between them and any higher peak. Their
''' channels go to peak_pos(1..n) with n in peak_pos(0), the list shows them, and window 0 shows
''' their counts at their channels (CALC_PKF).
''' </summary>
Public Class Calc_PeakF

    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click
        Dim views As Byte = MdiMain.ActiveMdiChild.Tag
        Dim Minch As Integer = child_property(views).min_chan
        Dim Maxch As Integer = child_property(views).max_chan
        Dim pts As Integer = nud_width.Value
        Dim y() As Double = Calc_Source(views)
        Dim s() As Double
        Dim res(Maxch) As Double
        Dim n As Integer = 0

        If Maxch - Minch < 2 * pts Then
            MsgBox("More data points (left + right) than channels!", MsgBoxStyle.Exclamation, " Invalid Parameter")
            Exit Sub
        End If
        s = SG_Filter(y, Minch, Maxch, pts, pts, 2, 0)
        Dim limit As Double = s.Skip(Minch).Max() * nud_height.Value / 100

        lst_peaks.Items.Clear()
        For i As Integer = Minch + 1 To Maxch - 1
            If s(i) > s(i - 1) And s(i) >= s(i + 1) Then
                ' The lowest data on each side, up to a higher point or the end.
                Dim lo_left As Double = s(i), lo_right As Double = s(i)
                Dim j As Integer = i - 1
                Do While j >= Minch AndAlso s(j) <= s(i)
                    lo_left = Math.Min(lo_left, s(j)) : j -= 1
                Loop
                j = i + 1
                Do While j <= Maxch AndAlso s(j) <= s(i)
                    lo_right = Math.Min(lo_right, s(j)) : j += 1
                Loop
                If s(i) - Math.Max(lo_left, lo_right) >= limit And n < UBound(peak_pos) Then
                    n += 1
                    peak_pos(n) = i
                    res(i) = y(i)
                    lst_peaks.Items.Add("Channel " & i & ": " & y(i))
                End If
            End If
        Next
        peak_pos(0) = n
        If n = 0 Then lst_peaks.Items.Add("No peak found")

        Calc_Store(res, Minch, Maxch)
        Calc_Show(views, CALC_PKF)
    End Sub

    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        Me.Dispose()
    End Sub

End Class
