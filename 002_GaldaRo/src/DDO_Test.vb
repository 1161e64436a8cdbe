''' <summary>
''' Tests > DDO Test, offered only for firmware type 5. It opens and closes.
''' </summary>
Public Class DDO_Test

    Private Sub cmd_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_close.Click
        Me.Close()
    End Sub

End Class
