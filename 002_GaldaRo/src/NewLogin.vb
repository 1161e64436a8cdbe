''' <summary>
''' The board holds no password yet: defines one and writes it to the board's serial memory.
''' </summary>
Public Class NewLogin

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Write_Pwd(txt_new.Text) = USBMsg_Ok Then
            HW_Pwd = txt_new.Text
            PWD_FLG = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            MsgBox("Could not write the password to the Serial Memory!", MsgBoxStyle.Exclamation, " New Password")
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        txt_new.Clear()
        Me.Close()
    End Sub

End Class
