Imports System.Numerics
Imports MathNet.Numerics.IntegralTransforms

''' <summary>
''' Fourier transform of the active window into window 0 (calc_mode CALC_FFT): the amplitude of
''' frequency k / N at channel k, 1 to N/2 (frequency 0, the mean, is left out), so that a sine of
''' amplitude A shows A at its frequency; fft_x_fact = 1 / N turns channels into cycles per
''' channel. The inverse turns that transform back into the data it came from.
''' </summary>
Public Class Calc_FFTs

    ' The last transform and the first channel of its data, kept for the inverse.
    Private Shared spectrum() As Complex
    Private Shared first_chan As Integer

    Private Sub Calc_FFTs_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim views As Byte = MdiMain.ActiveMdiChild.Tag
        rb_ifft.Enabled = views = 0 And child_property(0).calc_mode = CALC_FFT And spectrum IsNot Nothing
        rb_fft.Checked = True
    End Sub

    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click
        Dim views As Byte = MdiMain.ActiveMdiChild.Tag
        Dim Minch As Integer = child_property(views).min_chan
        Dim Maxch As Integer = child_property(views).max_chan
        Dim n As Integer

        If rb_fft.Checked Then
            Dim y() As Double = Calc_Source(views)
            n = Maxch - Minch + 1
            ReDim spectrum(n - 1)
            For i As Integer = 0 To n - 1
                spectrum(i) = y(Minch + i)
            Next
            first_chan = Minch
            Fourier.Forward(spectrum, FourierOptions.Matlab)
            Dim res(n \ 2) As Double
            For k As Integer = 1 To n \ 2
                res(k) = 2 * spectrum(k).Magnitude / n
            Next
            Calc_Store(res, 1, n \ 2)
            fft_x_fact = 1 / n
        Else
            n = spectrum.Length
            Dim x() As Complex = CType(spectrum.Clone(), Complex())
            Fourier.Inverse(x, FourierOptions.Matlab)
            Dim res(first_chan + n - 1) As Double
            For i As Integer = 0 To n - 1
                res(first_chan + i) = x(i).Real
            Next
            Calc_Store(res, first_chan, first_chan + n - 1)
            fft_x_fact = 1
            spectrum = Nothing
        End If
        Calc_Show(views, CALC_FFT)
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        Me.Dispose()
    End Sub

End Class
