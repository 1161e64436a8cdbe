''' <summary>
''' File > Print: the configuration as Save_Config writes it (date, serial number, firmware and
''' every parameter), shown here and printed through a preview, since a machine may have no printer.
''' </summary>
Public Class Printing

    Private print_line As Integer

    Private Sub Printing_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cfg_file As String = System.IO.Path.GetTempFileName()
        Main_Cfg.Save_Config(cfg_file)
        txt_cfg.Lines = System.IO.File.ReadAllLines(cfg_file)
        System.IO.File.Delete(cfg_file)
    End Sub

    Private Sub cmd_print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_print.Click
        PrintDoc.DocumentName = "GaldaRo Configuration"
        PrintPreviewDlg.ShowDialog(Me)
    End Sub

    Private Sub cmd_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_close.Click
        Me.Close()
    End Sub

    Private Sub PrintDoc_BeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.BeginPrint
        print_line = 0
    End Sub

    ' One text line per row from the top margin; what does not fit goes to the next page.
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        Dim y As Single = e.MarginBounds.Top
        Dim h As Single = txt_cfg.Font.GetHeight(e.Graphics)
        e.Graphics.DrawString(Text.Trim(), txt_cfg.Font, Brushes.Black, e.MarginBounds.Left, y)
        y += 2 * h
        While print_line < txt_cfg.Lines.Length And y + h <= e.MarginBounds.Bottom
            e.Graphics.DrawString(txt_cfg.Lines(print_line), txt_cfg.Font, Brushes.Black, e.MarginBounds.Left, y)
            print_line += 1
            y += h
        End While
        e.HasMorePages = print_line < txt_cfg.Lines.Length
    End Sub

End Class
