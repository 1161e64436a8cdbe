''' <summary>
''' Edits the shape constants and the line colour of the fits in Phoenix.ini's [FIT]. OK writes
''' them; the caller reads them back into the menu texts, and the fits read them when they run.
''' </summary>
Public Class FitParameter

    Private Shared ReadOnly Keys() As String = {"GL_MIX", "R_FACT", "E_FACT", "M_FACT", "S_FACT"}

    Private Function Boxes() As NumericUpDown()
        Return {NUD_GL_MIX, NUD_R_FACT, NUD_E_FACT, NUD_M_FACT, NUD_S_FACT}
    End Function

    Private Sub FitParameter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ini As String = ini_path & INI_NAME
        Dim nud() As NumericUpDown = Boxes()

        ' Get_ini_Para gives 0 for an entry out of bounds, after its message; the box then shows its
        ' lowest value.
        For i As Integer = 0 To Keys.Length - 1
            nud(i).Value = Math.Max(nud(i).Minimum, Get_ini_Para(ini, 1, "FIT", Keys(i), CLng(nud(i).Maximum), CInt(nud(i).Minimum)))
        Next
        cmb_LineCol.SelectedIndex = Get_ini_Para(ini, 1, "FIT", "LineCol", 7, 0)
    End Sub

    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click
        Dim ini As String = ini_path & INI_NAME
        Dim nud() As NumericUpDown = Boxes()

        For i As Integer = 0 To Keys.Length - 1
            WritePrivateProfileString("FIT", Keys(i), CInt(nud(i).Value).ToString, ini)
        Next
        WritePrivateProfileString("FIT", "LineCol", cmb_LineCol.SelectedIndex.ToString, ini)
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
