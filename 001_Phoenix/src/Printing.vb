Option Strict Off
Option Explicit On
Imports System.Drawing.Printing

''' <summary>
''' Prints the active spectrum window: its title, its info text and its spectrum drawn from the
''' data. The dialog shows the page first, drawn by the same routine that prints it, so the page
''' can be seen where no printer is installed.
''' </summary>
Public Class Printing

    ''' <summary>Index of the printed window in graphs() and child_property().</summary>
    Dim win_idx As Byte

    ''' <summary>A4 at 100 dots per inch, the unit PrintDocument draws in.</summary>
    Const PAGE_W As Integer = 827, PAGE_H As Integer = 1169, PAGE_MARGIN As Integer = 80

    Private Sub Printing_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        win_idx = CByte(MdiMain.ActiveMdiChild.Tag)
        Dim page As New Bitmap(PAGE_W, PAGE_H)
        Using g As Graphics = Graphics.FromImage(page)
            g.Clear(Color.White)
            DrawPage(g, New Rectangle(PAGE_MARGIN, PAGE_MARGIN, PAGE_W - 2 * PAGE_MARGIN, PAGE_H - 2 * PAGE_MARGIN))
        End Using
        If PB_Page.Image IsNot Nothing Then PB_Page.Image.Dispose()
        PB_Page.Image = page
    End Sub

    Private Sub Button_Print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Print.Click
        Try
            PrintDoc.Print()
            Me.Close()
        Catch ex As Exception
            ' Without a printer PrintDocument throws, and the dialog stays open.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, " Print")
        End Try
    End Sub

    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles PrintDoc.PrintPage
        DrawPage(e.Graphics, e.MarginBounds)
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Draws the title and info text of window win_idx at the top of area and its spectrum below
    ''' as a line through the channels min_chan to max_chan, scaled to the largest value shown and
    ''' logarithmic when the window is.
    ''' </summary>
    Private Sub DrawPage(ByVal g As Graphics, ByVal area As Rectangle)
        Dim cp As ChildStatus = child_property(win_idx)
        ' A zoomed window draws the data of the window that Zoom_Idx names, as Plot_Child_Data does.
        Dim src As Byte = If(cp.Zoom_Idx >= MAX_WIN_IDX, win_idx, cp.Zoom_Idx)
        Dim data() As Integer = raw_data(src)
        Dim y As Single = area.Top

        Using title_font As New Font("Arial", 14, FontStyle.Bold), text_font As New Font("Arial", 9)
            g.DrawString(graphs(win_idx).Text, title_font, Brushes.Black, New RectangleF(area.Left, y, area.Width, 50))
            y += 50
            g.DrawString(graphs(win_idx).lbl_info1.Text & "  " & graphs(win_idx).lbl_info2.Text, text_font, Brushes.Black, area.Left, y)
            y += 30

            Dim plot As New Rectangle(area.Left + 50, CInt(y), area.Width - 50, CInt(area.Width * 0.6))
            g.DrawRectangle(Pens.Black, plot)
            If data Is Nothing Or cp.max_chan <= cp.min_chan Then Exit Sub

            Dim last As Integer = Math.Min(cp.max_chan, UBound(data))
            Dim y_max As Double = 0
            For ch As Integer = cp.min_chan To last
                y_max = Math.Max(y_max, Scaled(data(ch), cp.Log_Flg))
            Next
            If y_max <= 0 Then y_max = 1
            Dim pts(last - cp.min_chan) As PointF
            For ch As Integer = cp.min_chan To last
                pts(ch - cp.min_chan) = New PointF(plot.Left + plot.Width * (ch - cp.min_chan) / Math.Max(1, last - cp.min_chan), _
                                                   plot.Bottom - plot.Height * Scaled(data(ch), cp.Log_Flg) / y_max)
            Next
            If pts.Length > 1 Then g.DrawLines(Pens.Black, pts)

            ' Channel range under the x axis, the largest and the smallest value (data are stored
            ' above min_y) left of the y axis.
            g.DrawString(cp.min_chan.ToString, text_font, Brushes.Black, plot.Left, plot.Bottom + 4)
            Dim max_str As String = last.ToString
            g.DrawString(max_str, text_font, Brushes.Black, plot.Right - g.MeasureString(max_str, text_font).Width, plot.Bottom + 4)
            g.DrawString(Format(If(cp.Log_Flg, Math.Exp(y_max) - 1, y_max) + cp.min_y, "#,##0"), text_font, Brushes.Black, area.Left, plot.Top)
            g.DrawString(Format(cp.min_y, "#,##0"), text_font, Brushes.Black, area.Left, plot.Bottom - 14)
        End Using
    End Sub

    Private Shared Function Scaled(ByVal value As Integer, ByVal log_flg As Boolean) As Double
        If log_flg Then Return Math.Log(1 + Math.Max(0, value))
        Return Math.Max(0, value)
    End Function

End Class
