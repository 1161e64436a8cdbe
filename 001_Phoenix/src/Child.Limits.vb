''' <summary>
''' The discriminator's part of the spectrum window: while mouse_action is SET_LIM, the lower and
''' upper limit bars (EgyDiscrLims) of an energy window move with the left mouse button or the
''' cursor keys (Ctrl for large steps); Up picks the upper bar, Down the lower one. The toolbar's
''' Set and Esc (Discr_Limits) send or drop them.
''' </summary>
Partial Public Class Child

    Private Const LIM_BIG_STEP As Integer = 10
    ' The bar that the keys and the mouse move: False the lower, True the upper one.
    Private lim_upper As Boolean

    ''' <summary>EgyDiscrLims index of this window's lower bar, or 0 when it has no bars.</summary>
    Private Function Lim_Base() As Integer
        Dim idx As Byte = CByte(Tag)
        If mouse_action <> SET_LIM Then Return 0
        If idx = 1 Or (MUX_FLG And idx = 3) Then Return idx
        Return 0
    End Function

    ''' <summary>Puts the chosen bar on chan, between the other bar and the spectrum's ends.</summary>
    Private Sub Lim_Move(ByVal base As Integer, ByVal chan As Integer)
        If lim_upper Then
            EgyDiscrLims(base + 1) = Math.Max(EgyDiscrLims(base) + 1, Math.Min(chan, EgyBins))
        Else
            EgyDiscrLims(base) = Math.Max(1, Math.Min(chan, EgyDiscrLims(base + 1) - 1))
        End If
        PB_Plot.Refresh()
        Plot_Child_Only(CByte(Tag))
    End Sub

    Private Function Lim_Channel(ByVal x As Integer) As Integer
        Dim idx As Byte = CByte(Tag)
        Dim span As Integer = child_property(idx).max_chan - child_property(idx).min_chan
        Return child_property(idx).min_chan + CInt(x * span / Math.Max(1, PB_Plot.Width))
    End Function

    Private Sub Lim_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseDown
        Dim base As Integer = Lim_Base()
        If base = 0 Or e.Button <> MouseButtons.Left Then Exit Sub
        Dim chan As Integer = Lim_Channel(e.X)
        ' The nearer bar follows the mouse.
        lim_upper = Math.Abs(chan - EgyDiscrLims(base + 1)) < Math.Abs(chan - EgyDiscrLims(base))
        Lim_Move(base, chan)
    End Sub

    Private Sub Lim_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PB_Plot.MouseMove
        Dim base As Integer = Lim_Base()
        If base = 0 Or e.Button <> MouseButtons.Left Then Exit Sub
        Lim_Move(base, Lim_Channel(e.X))
    End Sub

    Private Sub Lim_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Dim base As Integer = Lim_Base()
        If base = 0 Then Exit Sub
        Dim stp As Integer = If(e.Control, LIM_BIG_STEP, 1)
        Dim pos As Integer = EgyDiscrLims(base + If(lim_upper, 1, 0))
        Select Case e.KeyCode
            Case Keys.Up : lim_upper = True
            Case Keys.Down : lim_upper = False
            Case Keys.Left : Lim_Move(base, pos - stp)
            Case Keys.Right : Lim_Move(base, pos + stp)
            Case Else : Exit Sub
        End Select
        e.Handled = True
    End Sub

End Class
