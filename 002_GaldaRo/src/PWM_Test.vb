''' <summary>
''' Tests > PWM-Test: sets the high-voltage PWM value of one detector (4004718E0x..02, the value
''' 65535 - steps as the programs send it) and reads the present value back (C003718E0x..02).
''' </summary>
Public Class PWM_Test

    Private Function Det_Idx() As String
        Return If(rb_det1.Checked, "01FE", "02FD")
    End Function

    Private Sub PWM_Test_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Read_PWM()
    End Sub

    Private Sub cmd_set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_set.Click
        USB_Ctrl_Trans("4004718E" & Det_Idx() & "02", Hex(65535 - CInt(nud_steps.Value)).PadLeft(4, "0"c))
        Read_PWM()
    End Sub

    Private Sub cmd_read_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_read.Click
        Read_PWM()
    End Sub

    Private Sub rb_det1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rb_det1.CheckedChanged
        Read_PWM()
    End Sub

    Private Sub cmd_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_close.Click
        Me.Close()
    End Sub

    ' The board reports 65535 - steps: FFFF is 0 V. Each step is max_pwm volts.
    Private Sub Read_PWM()
        Dim retval As String = USB_Ctrl_Trans("C003718E" & Det_Idx() & "02", Nothing)
        If retval.Length = 4 Then
            Dim steps As Integer = 65535 - Convert.ToInt32(retval, 16)
            lbl_actual.Text = "Present value: 0x" & retval & " = " & steps & " steps = " & Format(steps * max_pwm, "0") & " V"
        Else
            lbl_actual.Text = "Present value: not available"
        End If
    End Sub

End Class
