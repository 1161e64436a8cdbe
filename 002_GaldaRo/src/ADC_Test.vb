''' <summary>
''' Tests > ADC Test: the rates that the board reports for the ADCs of each active detector, read
''' each second from the status block that Phoenix reads (C00320DF0x..28: the ADC, energy, position
''' and trigger rate words).
''' </summary>
Public Class ADC_Test

    Private Sub ADC_Test_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Show_Rates()
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Show_Rates()
    End Sub

    Private Sub cmd_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_close.Click
        Timer1.Enabled = False
        Me.Close()
    End Sub

    Private Sub Show_Rates()
        Read_Rates("01FE", mux_psd1_active > 0, {lbl_adc1, lbl_egy1, lbl_pos1, lbl_det1})
        Read_Rates("02FD", mux_psd2_active > 0, {lbl_adc2, lbl_egy2, lbl_pos2, lbl_det2})
    End Sub

    ' The status block holds ten 32-bit little-endian words; words 2 to 5 are the ADC, energy,
    ' position and trigger rates. An inactive detector or a short reply shows "-".
    Private Sub Read_Rates(ByVal idx As String, ByVal active As Boolean, ByVal lbls() As Label)
        Dim retval As String = String.Empty
        Dim word As String

        If active Then retval = USB_Ctrl_Trans("C00320DF" & idx & "28", Nothing)
        For w As Integer = 0 To 3
            If retval.Length = 80 Then
                word = Mid(retval, 17 + 8 * w, 8)
                lbls(w).Text = Convert.ToUInt32(Mid(word, 7, 2) & Mid(word, 5, 2) & Mid(word, 3, 2) & Mid(word, 1, 2), 16).ToString()
            Else
                lbls(w).Text = "-"
            End If
        Next
    End Sub

End Class
