''' <summary>
''' Asks for the password held in the board's serial memory (HW_Pwd). A match sets PWD_FLG, which
''' unlocks the settings; a wrong password leaves them locked.
''' </summary>
Public Class Login

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        PWD_FLG = (txt_pwd.Text = HW_Pwd)
        txt_pwd.Clear()
        If PWD_FLG Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            MsgBox("Wrong password!" & vbCrLf & "The settings stay locked.", MsgBoxStyle.Exclamation, " Login")
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()
    End Sub

End Class
