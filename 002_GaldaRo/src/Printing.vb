''' <summary>
''' File > Print: the configuration as Save_Config writes it (date, serial number, firmware and
''' every parameter). The dialog shows the first page, drawn by the same routine that prints it,
''' since a machine may have no printer.
''' </summary>
Public Class Printing

    Private print_line As Integer

    ''' <summary>The lines of the configuration, as Save_Config writes them.</summary>
    Friend cfg_lines() As String
    Private ReadOnly cfg_font As New Font("Courier New", 9.0!)

    Private Sub Printing_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cfg_file As String = System.IO.Path.GetTempFileName()
        Main_Cfg.Save_Config(cfg_file)
        cfg_lines = System.IO.File.ReadAllLines(cfg_file)
        System.IO.File.Delete(cfg_file)
        ' A4 at 100 dots per inch, the unit PrintDocument draws in, with a margin of 0.8 inch.
        Dim page As New Bitmap(827, 1169)
        page.SetResolution(100, 100)
        Using g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            print_line = 0
            DrawPage(g, New Rectangle(80, 80, 827 - 160, 1169 - 160))
        End Using
        PB_Page.Image = page
    End Sub

    Private Sub cmd_print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_print.Click
        PrintDoc.DocumentName = "GaldaRo Configuration"
        Try
            PrintDoc.Print()
        Catch ex As Exception
            ' Without a printer PrintDocument throws, and the dialog stays open.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, " Print")
        End Try
    End Sub

    Private Sub cmd_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_close.Click
        Me.Close()
    End Sub

    Private Sub PrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint
        print_line = 0
    End Sub

    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        e.HasMorePages = DrawPage(e.Graphics, e.MarginBounds)
    End Sub

    ' One text line per row from the top of area, starting at print_line; what does not fit goes to
    ' the next page. True when lines are left.
    Private Function DrawPage(ByVal g As Graphics, ByVal area As Rectangle) As Boolean
        Dim y As Single = area.Top
        Dim h As Single = cfg_font.GetHeight(g)
        g.DrawString(Text.Trim(), cfg_font, Brushes.Black, area.Left, y)
        y += 2 * h
        While print_line < cfg_lines.Length And y + h <= area.Bottom
            g.DrawString(cfg_lines(print_line), cfg_font, Brushes.Black, area.Left, y)
            print_line += 1
            y += h
        End While
        Return print_line < cfg_lines.Length
    End Function

End Class
