Imports System.Numerics
Imports MathNet.Numerics.IntegralTransforms

''' <summary>
''' Auto-correlation of the active window, or its cross-correlation with another open spectrum
''' over the same channels, into window 0 (CALC_COR). For N channels the lags -(N-1)..N-1 go to
''' channels 1..2N-1, lag 0 to channel N; the values are scaled so that a full match gives 10000.
''' </summary>
Public Class CalcCorr

    Private others As New List(Of Byte)

    Private Sub CalcCorr_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim views As Byte = MdiMain.ActiveMdiChild.Tag

        others.Clear()
        cmb_spectra.Items.Clear()
        For idx As Byte = 0 To CByte(UBound(graphs))
            If idx <> views And child_property(idx).data_typ > 0 Then
                others.Add(idx)
                cmb_spectra.Items.Add(child_property(idx).title)
            End If
        Next
        If others.Count > 0 Then
            cmb_spectra.SelectedIndex = 0
        Else
            rb_ccf.Enabled = False
        End If
        rb_acf.Checked = True
    End Sub

    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click
        Dim views As Byte = MdiMain.ActiveMdiChild.Tag
        Dim Minch As Integer = child_property(views).min_chan
        Dim Maxch As Integer = child_property(views).max_chan
        Dim n As Integer = Maxch - Minch + 1
        Dim y() As Double = Calc_Source(views)
        Dim z() As Double = y
        Dim a(2 * n - 1) As Complex, b(2 * n - 1) As Complex
        Dim sum_a, sum_b As Double

        If rb_ccf.Checked Then
            ' Channels outside the other window's range count as 0.
            z = Calc_Source(others(cmb_spectra.SelectedIndex))
        End If
        For i As Integer = 0 To n - 1
            a(i) = y(Minch + i)
            If Minch + i <= UBound(z) Then b(i) = z(Minch + i)
            sum_a += a(i).Real ^ 2
            sum_b += b(i).Real ^ 2
        Next
        If sum_b = 0 Then
            MsgBox("Invalid content or zero-values!" & vbCrLf, MsgBoxStyle.Exclamation, " Invalid Data")
            Exit Sub
        End If

        Fourier.Forward(a, FourierOptions.Matlab)
        Fourier.Forward(b, FourierOptions.Matlab)
        For k As Integer = 0 To 2 * n - 1
            a(k) = Complex.Conjugate(a(k)) * b(k)
        Next
        Fourier.Inverse(a, FourierOptions.Matlab)

        Dim res(2 * n - 1) As Double
        For ch As Integer = 1 To 2 * n - 1
            res(ch) = 10000 * a((ch - n + 2 * n) Mod (2 * n)).Real / Math.Sqrt(sum_a * sum_b)
        Next
        Calc_Store(res, 1, 2 * n - 1)
        Calc_Show(views, CALC_COR)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        Me.Dispose()
    End Sub

End Class
