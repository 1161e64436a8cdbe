''' <summary>
''' Sets the high voltage of each active detector. The board holds the inverted value: the
''' register is 65535 minus the voltage in PWM steps of max_pwm volts, as Check_HV_ON reads it.
''' </summary>
Public Class HV_Adjust

    Private Sub HV_Adjust_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim det2 As Boolean = MUX_FLG And mux_psd2_active > 0

        NUD_HV1.Maximum = max_hv : NUD_HV2.Maximum = max_hv
        lbl_Max.Text = "Maximum: " & max_hv & " V"
        NUD_HV1.Enabled = mux_psd1_active > 0
        lbl_Det2.Visible = MUX_FLG : NUD_HV2.Visible = MUX_FLG : lbl_Act2.Visible = MUX_FLG
        NUD_HV2.Enabled = det2
        NUD_HV1.Value = Math.Min(Read_HV(GET_HV_ACT1, lbl_Act1), max_hv)
        If MUX_FLG Then NUD_HV2.Value = Math.Min(Read_HV(GET_HV_ACT2, lbl_Act2), max_hv)
    End Sub

    ''' <summary>Reads a detector's present voltage, shows it in lbl and returns it.</summary>
    Private Function Read_HV(ByVal cmd As String, ByVal lbl As Label) As Integer
        Dim ret_val As String = USB_Ctrl_Trans(cmd, String.Empty)
        Dim volt As Integer

        If ret_val.Length = 4 Then
            volt = CInt((65535 - Convert.ToInt32(ret_val, 16)) * max_pwm)
            lbl.Text = "Actual: " & volt & " V"
        Else
            lbl.Text = "Actual: ---"
        End If
        Return volt
    End Function

    Private Sub Set_HV(ByVal cmd As String, ByVal volt As Decimal)
        Dim new_value As Integer = 65535 - CInt(volt / max_pwm)
        USB_Ctrl_Trans(cmd, Hex(new_value).PadLeft(4, "0"c))
    End Sub

    Private Sub Button_Set_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Set.Click
        If NUD_HV1.Enabled Then
            Set_HV(SET_HV_PREV1, NUD_HV1.Value)
            Read_HV(GET_HV_ACT1, lbl_Act1)
        End If
        If NUD_HV2.Visible And NUD_HV2.Enabled Then
            Set_HV(SET_HV_PREV2, NUD_HV2.Value)
            Read_HV(GET_HV_ACT2, lbl_Act2)
        End If
    End Sub

End Class
