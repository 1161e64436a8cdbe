''' <summary>
''' Tests > Memory: the serial memory's state, as Get_SMEM_Status reads it (first digit the memory,
''' second the password), and the serial number block that the memory holds.
''' </summary>
Public Class Memory

    ''' <summary>
    ''' Reads the serial memory's state and its serial number block from the board, both when the
    ''' form opens and when the read button is pressed. Each reply comes back from USB_Ctrl_Trans as
    ''' hex text. A reply of the wrong length shows as unavailable instead of being decoded.
    ''' </summary>
    Private Sub Memory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Read_Memory()
    End Sub

    Private Sub cmd_read_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_read.Click
        Read_Memory()
    End Sub

    Private Sub cmd_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_close.Click
        Me.Close()
    End Sub

    Private Sub Read_Memory()
        Dim retval As String
        Dim state As String

        retval = USB_Ctrl_Trans("C00330CF01FE01", Nothing)
        ' Any reply that is not exactly two hex digits, including an empty one, sets both labels
        ' to their fallback text.
        If retval.Length <> 2 Then
            lbl_state.Text = "Serial Memory: no answer"
            lbl_pwd.Text = "Password: -"
        Else
            ' The first hex digit gives the memory state: a reply of "1F" shows OK here, and its F
            ' (15) then shows Password: none.
            Select Case Convert.ToByte(Mid(retval, 1, 1), 16)
                Case 0 : state = "I2C-Master-Write Error"
                Case 1 : state = "OK"
                Case 2 : state = "CRC mismatch"
                Case 3 : state = "First-Time calculation of CRC"
                ' These cases match the hex digits A and F.
                Case 10 : state = "not accessable"
                Case 15 : state = "not initialized"
                Case Else : state = "unknown"
            End Select
            lbl_state.Text = "Serial Memory: " & state & " (0x" & retval & ")"
            Select Case Convert.ToByte(Mid(retval, 2, 1), 16)
                Case 1 : lbl_pwd.Text = "Password: stored"
                Case 15 : lbl_pwd.Text = "Password: none"
                Case Else : lbl_pwd.Text = "Password: state " & Mid(retval, 2, 1)
            End Select
        End If

        retval = USB_Ctrl_Trans("C00343BC02FD10", Nothing)
        ' The 32 hex digits show as two groups of 8 and then four groups of 4, joined by dashes.
        If retval.Length = 32 Then
            lbl_serno.Text = "Serial Number: " & Mid(retval, 1, 8) & " " & Mid(retval, 9, 8) & " " &
                             Mid(retval, 17, 4) & "-" & Mid(retval, 21, 4) & "-" & Mid(retval, 25, 4) & "-" & Mid(retval, 29, 4)
        Else
            lbl_serno.Text = "Serial Number: not available"
        End If
    End Sub

End Class
