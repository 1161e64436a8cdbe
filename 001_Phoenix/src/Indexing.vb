Imports System.Math

''' <summary>
''' Lattice spacing of the peak under the selected marker (mark_idx) of the active SAXS position
''' window: ScatteringVector_Length gives 2 sin(theta) / lambda with the marker calibration, as
''' the marker labels use it, and Bragg's law makes the spacing its inverse.
''' </summary>
Public Class Indexing

    Private Sub Indexing_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim idx As Byte = MdiMain.ActiveMdiChild.Tag
        Dim chan_limit, chan As Integer
        Dim q, d As Double

        ' The calibration as Marker_Show applies it to a single detector (data type 2).
        If child_property(idx).Zoom_Idx < MAX_WIN_IDX Then
            chan_limit = child_property(child_property(idx).Zoom_Idx).max_chan
        Else
            chan_limit = child_property(idx).max_chan
        End If
        chan = child_property(idx).marker(mark_idx)
        ScatteringVector_Length(chan_limit, det1_offset, CInt(x_fact(4)), chan, x_fact(0) / chan_limit, _
                                x_fact(2) * chan_limit / 1024, q)
        ' In angle mode it returns the angle itself.
        If mark_mode = Marker_Text.angle Then q = CSng(2 * (1000000.0 * Sin(q / 2)) / lambda)
        d = 1 / q

        lbl_chan.Text = "Marker " & mark_idx & " at channel " & chan
        ' Without a calibration (PSD_AlignMode or lambda 0) there is no spacing.
        If Double.IsInfinity(d) Or Double.IsNaN(d) Or d = 0 Then
            lbl_q.Text = "Scattering vector: n.a."
            lbl_d.Text = "Lattice spacing: n.a."
        Else
            lbl_q.Text = "Scattering vector: " & Format(q, "#0.000e-0") & " nm-1"
            lbl_d.Text = "Lattice spacing: " & Format(d, "#0.000") & " nm"
        End If
    End Sub

    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click
        Me.Close()
    End Sub

End Class
