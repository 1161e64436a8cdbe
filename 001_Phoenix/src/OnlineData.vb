''' <summary>
''' The running measurement's values as the program reads them, for both detectors: real time,
''' the rates of the rate meter (per second, as Display_Rate scales them), energy and position
''' counts, the high-voltage control's set and actual points and, with a board, the high voltage.
''' While the dialog is open (the main refresh timer is off) it reads the parameters and, with the
''' spectra of the active detectors, their counts once a second.
''' </summary>
Public Class OnlineData

    Private Sub OnlineData_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        Timer_Update.Enabled = Visible
        If Visible Then Show_Values()
    End Sub

    Private Sub Timer_Update_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer_Update.Tick
        If DEV_FLG Then
            ReadDAQPara()
            If mux_psd1_active > 0 Then Transfer_EGY1(raw_data(1)) : Transfer_POS1(raw_data(2))
            If mux_psd2_active > 0 Then Transfer_EGY2(raw_data(3)) : Transfer_POS2(raw_data(4))
        End If
        Show_Values()
    End Sub

    ''' <summary>The high voltage in volts, as Check_HV_ON reads it, or "n.a." without a board.</summary>
    Private Function HV_Text(ByVal cmd As String) As String
        Dim ret_val As String

        If Not DEV_FLG Then Return "n.a."
        ret_val = USB_Ctrl_Trans(cmd, String.Empty)
        If ret_val.Length <> 4 Then Return "n.a."
        Return Format((65535 - Convert.ToInt32(ret_val, 16)) * max_pwm, "#,##0") & " V"
    End Function

    Friend Sub Show_Values()
        Dim lt_fact As Integer = 1

        If Not LT_FREQ_FLG Then lt_fact = 100 / rate_intgr
        LV_Data.BeginUpdate()
        LV_Data.Items.Clear()
        Add_Row("Real-Time [s]", Format(RealTime(0) / 100, "#,##0.0"), Format(RealTime(1) / 100, "#,##0.0"))
        Add_Row("ADC-Rate [1/s]", Format(ADC_Rate(0) * lt_fact, "#,##0"), Format(ADC_Rate(1) * lt_fact, "#,##0"))
        Add_Row("Energy-Rate [1/s]", Format(EGY_Rate(0) * lt_fact, "#,##0"), Format(EGY_Rate(1) * lt_fact, "#,##0"))
        Add_Row("Position-Rate [1/s]", Format(POS_Rate(0) * lt_fact, "#,##0"), Format(POS_Rate(1) * lt_fact, "#,##0"))
        Add_Row("Trigger-Rate [1/s]", Format(DET_Rate(0) * lt_fact, "#,##0"), Format(DET_Rate(1) * lt_fact, "#,##0"))
        Add_Row("Energy counts", Format(child_property(EGY_1).sum_cts, "#,##0"), If(MUX_FLG, Format(child_property(EGY_2).sum_cts, "#,##0"), "n.a."))
        Add_Row("Position counts", Format(child_property(POS_1).sum_cts, "#,##0"), If(MUX_FLG, Format(child_property(POS_2).sum_cts, "#,##0"), "n.a."))
        Add_Row("HVC set point", HVC_TargetVal(0).ToString, HVC_TargetVal(1).ToString)
        Add_Row("HVC actual point", HVC_ActualVal(0).ToString, HVC_ActualVal(1).ToString)
        Add_Row("High-Voltage", HV_Text(GET_HV_ACT1), If(MUX_FLG, HV_Text(GET_HV_ACT2), "n.a."))
        Add_Row("Frame", ActFrameNo & " of " & TotalNoFrames, "")
        LV_Data.EndUpdate()
    End Sub

    Private Sub Add_Row(ByVal name As String, ByVal det1 As String, ByVal det2 As String)
        LV_Data.Items.Add(New ListViewItem(New String() {name, det1, det2}))
    End Sub

End Class
