''' <summary>
''' Colours and style of the spectrum windows: background (back), drawing colour (fore), draw
''' style (draw_style 1 points, 2 lines, 3 columns) and fit line colour (fitline_col). OK takes
''' them into use and keeps them in Phoenix.ini ([COLORS] back/draw/drawstyle, [FIT] LineCol),
''' where Get_INI_StartUp reads them at the next start.
''' </summary>
Public Class DLGColor

    Private Sub DLGColor_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        Panel_Back.BackColor = Color.FromArgb(back(0), back(1), back(2))
        Panel_Draw.BackColor = Color.FromArgb(fore(0), fore(1), fore(2))
        RB_Points.Checked = (draw_style = 1)
        RB_Lines.Checked = (draw_style = 2)
        RB_Columns.Checked = (draw_style = 3)
        CB_FitLine.SelectedIndex = fitline_col
    End Sub

    Private Sub Button_Color_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Back.Click, Button_Draw.Click
        Dim pnl As Panel = If(sender Is Button_Back, Panel_Back, Panel_Draw)

        ColorDialog1.Color = pnl.BackColor
        If ColorDialog1.ShowDialog(Me) = DialogResult.OK Then pnl.BackColor = ColorDialog1.Color
    End Sub

    Private Sub Button_Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Ok.Click
        Dim ini_file As String = ini_path & INI_NAME

        back(0) = Panel_Back.BackColor.R : back(1) = Panel_Back.BackColor.G : back(2) = Panel_Back.BackColor.B
        fore(0) = Panel_Draw.BackColor.R : fore(1) = Panel_Draw.BackColor.G : fore(2) = Panel_Draw.BackColor.B
        If RB_Points.Checked Then draw_style = 1
        If RB_Lines.Checked Then draw_style = 2
        If RB_Columns.Checked Then draw_style = 3
        fitline_col = CByte(CB_FitLine.SelectedIndex)

        WritePrivateProfileString("COLORS", "back", back(0) & "," & back(1) & "," & back(2), ini_file)
        WritePrivateProfileString("COLORS", "draw", fore(0) & "," & fore(1) & "," & fore(2), ini_file)
        WritePrivateProfileString("COLORS", "drawstyle", draw_style.ToString, ini_file)
        WritePrivateProfileString("FIT", "LineCol", fitline_col.ToString, ini_file)

        ' Child_Init gives a window its background colour; the open ones get the new one here.
        For Each g As Child In graphs
            If g IsNot Nothing AndAlso Not g.IsDisposed Then g.PB_Plot.BackColor = Panel_Back.BackColor
        Next
        DialogResult = DialogResult.OK
    End Sub

End Class
