''' <summary>
''' Asks for the type (energy or position) and the source (PSD1 or PSD2) of a file whose name
''' does not tell them. File_Select reads the radio buttons after ShowDialog; where it already
''' knows the source, it disables GroupBox2 before the call.
''' </summary>
Public Class ExtDataDef

    Private Sub ExtDataDef_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' The default instance is kept, so the next question starts with the source choice open.
        GroupBox2.Enabled = True
    End Sub

End Class
