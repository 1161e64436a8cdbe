''' <summary>
''' Calibration of the marker readout: the unit of the marker labels (mark_mode, a Marker_Text),
''' the factors x_fact(0..5) (pixel sizes in mm, known distances, base lengths; for the energy and
''' wavelength units x_fact(0) is the value per channel), the PSD alignment (PSD_AlignMode 1..3),
''' the offsets det1_offset/det2_offset in thousandths of a degree and the wavelength lambda, all
''' as Marker_Show and ScatteringVector_Length convert with them. OK takes them into use.
''' </summary>
Public Class Marker_Cal

    Private Function Fact_Boxes() As NumericUpDown()
        Return New NumericUpDown() {NUD_Fact0, NUD_Fact1, NUD_Fact2, NUD_Fact3, NUD_Fact4, NUD_Fact5}
    End Function

    Private Sub Marker_Cal_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        Dim n As Integer

        CB_Unit.SelectedIndex = mark_mode
        For n = 0 To 5
            Fact_Boxes()(n).Value = CDec(x_fact(n))
        Next
        ' PSD_AlignMode starts at 0 before any calibration; the list then shows mode 1.
        CB_Align.SelectedIndex = Math.Max(CInt(PSD_AlignMode), 1) - 1
        NUD_Offset1.Value = det1_offset
        NUD_Offset2.Value = det2_offset
        NUD_Lambda.Value = lambda
    End Sub

    Private Sub Button_Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Ok.Click
        Dim n As Integer

        mark_mode = CB_Unit.SelectedIndex
        For n = 0 To 5
            x_fact(n) = CDbl(Fact_Boxes()(n).Value)
        Next
        PSD_AlignMode = CByte(CB_Align.SelectedIndex + 1)
        det1_offset = CInt(NUD_Offset1.Value)
        det2_offset = CInt(NUD_Offset2.Value)
        lambda = CUInt(NUD_Lambda.Value)
        DialogResult = DialogResult.OK
    End Sub

End Class
