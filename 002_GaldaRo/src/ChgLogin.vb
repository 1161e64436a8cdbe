''' <summary>
''' Changes the board's password: the old one must match HW_Pwd, then the new one is written to
''' the serial memory as NewLogin writes it.
''' </summary>
Public Class ChgLogin

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If txt_old.Text <> HW_Pwd Then
            MsgBox("Wrong password!" & vbCrLf & "The password is not changed.", MsgBoxStyle.Exclamation, " Change Password")
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        ElseIf Write_Pwd(txt_new.Text) = USBMsg_Ok Then
            HW_Pwd = txt_new.Text
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            MsgBox("Could not write the password to the Serial Memory!", MsgBoxStyle.Exclamation, " Change Password")
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        txt_old.Clear()
        txt_new.Clear()
        Me.Close()
    End Sub

End Class
