' Menu and toolbar click handlers for the main MDI form. The fit items put a numeric code in the
' shared Type_of_Fit. The rate-meter items set IRM_SET and the label texts. Other items send fixed
' command strings to the board through USB_Ctrl_Trans and only update menu state when the reply
' equals USBMsg_Ok. Most handlers that talk to the board or open a modal dialog first disable
' Timer_Refresh, so periodic refreshes cannot interleave with them. Check_HV_ON ramps each
' detector's high voltage down before the hardware reset command is sent.
Imports Jungo.usb_lib 'Namespace for USB-Functions
Imports System.IO 'Namespace for the file access
Imports System.Threading 'Namespace for threading

Partial Public Class MdiMain
    Inherits System.Windows.Forms.Form

#Region "Event: Fit Student Peak click"
    ''' <summary>
    ''' The item's Checked state, read after the click, decides the branch: checked selects fit code
    ''' 13, unchecked ends fitting and restores the window that was being fitted. Each fit handler
    ''' below follows this same pattern and differs only in its code.
    ''' </summary>
    Private Sub TSM_FitStudentPeak_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_FitStudentPeak.Click
        If TSM_FitStudentPeak.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 13
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                ' MAX_WIN_IDX acts as the "no fit window" value, so the repaint and the flag
                ' restore run only when a window index was recorded.
                graphs(fit_windx).PB_Plot.Refresh()
                ' The child's dynamic flag is set back from Fit_Dyn_FLG, so a window that updated
                ' live before fitting does so again.
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            ' Resetting to the sentinel keeps a later switch-off from touching a window that is no
            ' longer being fitted.
            fit_windx = MAX_WIN_IDX
            ' PLOT_FLG asks for a full replot after the fit mode has ended.
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit PearsonVII Peak click"
    ''' <summary>
    ''' Same toggle as the Student item, with fit code 12.
    ''' </summary>
    Private Sub TSM_FitPearsonVIIPeak_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_FitPearsonVIIPeak.Click
        If TSM_FitPearsonVIIPeak.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 12
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                ' Restores the dynamic flag exactly as in the other fit handlers.
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Lorentzian Peak click"
    ''' <summary>
    ''' Same toggle with fit code 10.
    ''' </summary>
    Private Sub TSM_FitLorentzianPeak_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_FitLorentzianPeak.Click
        If TSM_FitLorentzianPeak.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 10
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Logistic Peak click"
    ''' <summary>
    ''' Same toggle with fit code 9.
    ''' </summary>
    Private Sub TSM_FitLogisticPeak_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_FitLogisticPeak.Click
        If TSM_FitLogisticPeak.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 9
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Laplace Peak click"
    ''' <summary>
    ''' Same toggle with fit code 8.
    ''' </summary>
    Private Sub TSM_FitLaplacePeak_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles TSM_FitLaplacePeak.Click
        If TSM_FitLaplacePeak.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 8
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Gauss-Lorentz-Hypothesis Peak click"
    ''' <summary>
    ''' Same toggle with fit code 6.
    ''' </summary>
    Private Sub TSM_FitGaussLorentz_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_FitGaussLorentz.Click
        If TSM_FitGaussLorentz.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 6
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Gaussian Peak click"
    ''' <summary>
    ''' Same toggle with fit code 5.
    ''' </summary>
    Private Sub TSM_FitGaussianPeak_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles TSM_FitGaussianPeak.Click
        If TSM_FitGaussianPeak.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 5
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Error Peak click"
    ''' <summary>
    ''' Same toggle with fit code 3.
    ''' </summary>
    Private Sub TSM_FitErrorPeak_Click(ByVal sender As Object, _
                    ByVal e As System.EventArgs) Handles TSM_FitErrorPeak.Click
        If TSM_FitErrorPeak.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 3
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Extreme Left Peak click"
    ''' <summary>
    ''' Same toggle with fit code 15. The left and right variants below use neighbouring codes 15 to
    ''' 18.
    ''' </summary>
    Private Sub TSM_FitExtremeLeft_Click(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles TSM_FitExtremeLeft.Click
        If TSM_FitExtremeLeft.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 15
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Extreme Right Peak click"
    ''' <summary>
    ''' Same toggle with fit code 16.
    ''' </summary>
    Private Sub TSM_FitExtremeRight_Click(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles TSM_FitExtremeRight.Click
        If TSM_FitExtremeRight.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 16
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Log-Normal Peak left-wing click"
    ''' <summary>
    ''' Same toggle with fit code 17.
    ''' </summary>
    Private Sub TSM_FitLogNormalLeft_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles TSM_FitLogNormalLeft.Click
        If TSM_FitLogNormalLeft.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 17
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: Fit Log-Normal Peak right-wing click"
    ''' <summary>
    ''' Same toggle with fit code 18, the highest code set in these handlers.
    ''' </summary>
    Private Sub TSM_FitLogNormRight_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles TSM_FitLogNormRight.Click
        If TSM_FitLogNormRight.Checked Then
            ' ----- set function for fitting -----
            Type_of_Fit = 18
            Uncheck_Items()
        Else
            ' ----- already active, switch it off -----
            Type_of_Fit = 0
            ' ----- check to reset new parameters ------
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            fit_windx = MAX_WIN_IDX
            PLOT_FLG = True
        End If
    End Sub
#End Region

#Region "Event: ADC-Rate Int. Rate Meter click"
    ''' <summary>
    ''' The five internal rate-meter items act as a radio group: each handler clears the other four,
    ''' checks itself, relabels both detector labels and stores a code in IRM_SET. The codes are 1
    ''' for ADC, 2 for EGY, 3 for POS, 4 for DET and 5 for True.
    ''' </summary>
    Private Sub TSM_IntADCRate_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_IntADCRate.Click
        TSM_IntPOSRate.Checked = False
        TSM_IntEGYRate.Checked = False
        TSM_IntADCRate.Checked = True
        TSM_IntDETRate.Checked = False
        TSM_IntTrueRate.Checked = False
        lbl_RM_Int1.Text = "ADC-Rate of Det.1:"
        lbl_RM_Int1.ToolTipText = "Displaying actual ADC-Rate of Detector 1"
        lbl_RM_Int2.Text = "ADC-Rate of Det.2:"
        lbl_RM_Int2.ToolTipText = "Displaying actual ADC-Rate of Detector 2"
        ' IRM_SET is the only value these handlers leave for other code; the labels and checks are
        ' display only.
        IRM_SET = 1
    End Sub
#End Region

#Region "Event: EGY-Rate Int. Rate Meter click"
    ''' <summary>
    ''' Radio-group handler storing IRM_SET = 2.
    ''' </summary>
    Private Sub TSM_IntEGYRate_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_IntEGYRate.Click
        TSM_IntPOSRate.Checked = False
        TSM_IntEGYRate.Checked = True
        TSM_IntADCRate.Checked = False
        TSM_IntDETRate.Checked = False
        TSM_IntTrueRate.Checked = False
        lbl_RM_Int1.Text = "EGY-Rate of Det.1:"
        lbl_RM_Int1.ToolTipText = "Displaying actual Energy-Rate of Detector 1"
        lbl_RM_Int2.Text = "EGY-Rate of Det.2:"
        lbl_RM_Int2.ToolTipText = "Displaying actual Energy-Rate of Detector 2"
        IRM_SET = 2
    End Sub
#End Region

#Region "Event: POS-Rate Int. Rate Meter click"
    ''' <summary>
    ''' Radio-group handler storing IRM_SET = 3.
    ''' </summary>
    Private Sub TSM_IntPOSRate_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_IntPOSRate.Click
        TSM_IntPOSRate.Checked = True
        TSM_IntEGYRate.Checked = False
        TSM_IntADCRate.Checked = False
        TSM_IntDETRate.Checked = False
        TSM_IntTrueRate.Checked = False
        lbl_RM_Int1.Text = "POS-Rate of Det.1:"
        lbl_RM_Int1.ToolTipText = "Displaying actual Position-Rate of Detector 1"
        lbl_RM_Int2.Text = "POS-Rate of Det.2:"
        lbl_RM_Int2.ToolTipText = "Displaying actual Position-Rate of Detector 2"
        IRM_SET = 3
    End Sub
#End Region

#Region "Event: TRG-Rate Int. Rate Meter click"
    ''' <summary>
    ''' Radio-group handler storing IRM_SET = 4. The labels read TRG-Rate for this item.
    ''' </summary>
    Private Sub TSM_IntDETRate_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_IntDETRate.Click
        TSM_IntPOSRate.Checked = False
        TSM_IntEGYRate.Checked = False
        TSM_IntADCRate.Checked = False
        TSM_IntDETRate.Checked = True
        TSM_IntTrueRate.Checked = False
        lbl_RM_Int1.Text = "TRG-Rate of Det.1:"
        lbl_RM_Int1.ToolTipText = "Displaying actual True-Rate of Detector 1"
        lbl_RM_Int2.Text = "TRG-Rate of Det.2:"
        lbl_RM_Int2.ToolTipText = "Displaying actual True-Rate of Detector 2"
        IRM_SET = 4
    End Sub
#End Region

#Region "Event: POS-Rate Ext. Rate Meter click"
    ''' <summary>
    ''' Switching the external meter needs a Yes in the warning box and then an OK reply from the
    ''' board. If either fails, the menu checks and status text stay as they were.
    ''' </summary>
    Private Sub TSM_ExtPOSRate_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_ExtPOSRate.Click
        Dim Str_Send As String                  'Send string to USB

        If MsgBox("Changing the ext. Rate-Meter to Position-Rate is dangerous!!!" & vbCrLf & _
                  "Depending on the Energy-Discriminator Levels it is possible " & vbCrLf & _
                  "that no rate is displayed, even if there is radiation on the detector." & vbCrLf & _
                  "Click 'Yes' if you want to risk that!", _
                  MsgBoxStyle.YesNo, " Warning Radiation") = MsgBoxResult.Yes Then
            ' Fixed command string passed unchanged to USB_Ctrl_Trans with no data part; the
            ' Total-Rate handler sends a string that differs only in its last bytes.
            Str_Send = "4002708F02FD00"
            If USB_Ctrl_Trans(Str_Send, String.Empty) = USBMsg_Ok Then
                TSM_ExtPOSRate.Checked = True
                TSM_ExtTotalRate.Checked = False
                TSS_lbl_Ext.Text = "Ext. RM is displaying Position-Rate"
            End If
        End If
    End Sub
#End Region

#Region "Event: Total-Rate Ext. Rate Meter click"
    ''' <summary>
    ''' Unlike the Position-Rate item, this switch needs no confirmation. The menu checks still
    ''' change only when the board replies USBMsg_Ok.
    ''' </summary>
    Private Sub TSM_ExtTotalRate_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_ExtTotalRate.Click
        Dim Str_Send As String                  'Send string to USB

        Str_Send = "4002708F01FE00"
        If USB_Ctrl_Trans(Str_Send, String.Empty) = USBMsg_Ok Then
            TSM_ExtPOSRate.Checked = False
            TSM_ExtTotalRate.Checked = True
            TSS_lbl_Ext.Text = "Ext. RM is displaying Total-Rate"
        End If
    End Sub
#End Region

#Region "Event: Homepage click"
    Private Sub TSM_HelpHomepage_Click(ByVal _
        sender As System.Object, ByVal e As System.EventArgs) Handles TSM_HelpHomepage.Click
        ' Process.Start with a bare address hands it to the shell, which opens it in the default
        ' handler.
        System.Diagnostics.Process.Start("www.vendor-homepage.example")
    End Sub
#End Region

#Region "Toolstrip-Button: Refresh click"
    Private Sub TSB_Refresh_Click(ByVal sender As System.Object, _
         ByVal e As System.EventArgs) Handles TSB_Refresh.Click
        ' The toolbar button only forces RefreshDynamic; there are no guards here.
        RefreshDynamic()
    End Sub
#End Region

#Region "Event: Restart Button click"
    ''' <summary>
    ''' The item's CheckState is toggled in code, and it decides whether the TSB_Restart toolbar
    ''' button is visible. The refresh timer is held off while the modal message box may be open.
    ''' </summary>
    Private Sub TSM_Acqu_RestartButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_Acqu_RestartButton.Click
        Timer_Refresh.Enabled = False

        If TSM_Acqu_RestartButton.CheckState = CheckState.Unchecked Then
            ' ----- display this warning only once -----
            MsgBox("Use button for immediate re-start of acquisitions." & vbCrLf & _
                "DATA WILL NOT BE SAVED!", _
                MsgBoxStyle.Information, " Restart Button Information")
            ' Marking the item checked both shows the restart button and keeps the message from
            ' appearing on the next click that hides it.
            TSM_Acqu_RestartButton.CheckState = CheckState.Checked
            TSB_Restart.Visible = True
        Else
            TSM_Acqu_RestartButton.CheckState = CheckState.Unchecked
            TSB_Restart.Visible = False
        End If

        Timer_Refresh.Enabled = True
    End Sub
#End Region

#Region "Event: Erase Energy click"
    ''' <summary>
    ''' Erases the energy data through Clear_Egy_Data without asking first.
    ''' </summary>
    Private Sub TSM_Acqu_EraseEgy_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_Acqu_EraseEgy.Click
        Clear_Egy_Data()
    End Sub
#End Region

#Region "Event: Erase Position click"
    Private Sub TSM_Acqu_ErasePos_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_Acqu_ErasePos.Click
        ' Erases the position data through Clear_Pos_Data without asking first.
        Clear_Pos_Data()
    End Sub
#End Region

#Region "Event: Break Acqu click"
    Private Sub TSM_Acqu_Break_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles TSM_Acqu_Break.Click
        ' MULTI_DAQ selects the stop path: a multi-acquisition run is stopped as a whole, while a
        ' single acquisition is only broken.
        If MULTI_DAQ Then
            Multi_DAQ_Stop()
        Else
            DAQ_Break()
        End If
    End Sub
#End Region

#Region "Event: Continue Acqu click"
    Private Sub TSM_Acqu_Cont_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles TSM_Acqu_Cont.Click
        ' Continue, Repeat and Start each forward straight to the matching DAQ routine with no
        ' checks in the handler.
        DAQ_Continue()
    End Sub
#End Region

#Region "Event: Repeat Acqu click"
    Private Sub TSM_Acqu_Repeat_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles TSM_Acqu_Repeat.Click
        DAQ_Repeat()
    End Sub
#End Region

#Region "Event: Start Acqu click"
    Private Sub TSM_Acqu_Start_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles TSM_Acqu_Start.Click
        DAQ_Start()
    End Sub
#End Region

#Region "Event: Set Markers click"
    ''' <summary>
    ''' Shared by the menu item and the toolbar marker button. Nothing happens unless WIN_FLG is
    ''' set.
    ''' </summary>
    Private Sub TSM_Disp_Markers_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_Disp_Markers.Click, TSB_Marker.Click
        If WIN_FLG Then
            Set_Marker()
        End If
    End Sub
#End Region

#Region "Event: Calibration marker click"
    Private Sub TSM_Set_CalibMarker_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles TSM_Set_CalibMarker.Click
        If WIN_FLG Then
            ' The calibration-marker dialog is modal and owned by the main form; every window is
            ' redrawn after it closes so new calibration markers show.
            Marker_Cal.ShowDialog(Me)
            ReDrawAll()
        End If
    End Sub
#End Region

#Region "Event: Fit Parameter click"
    Private Sub TSM_Set_FitPara_Click(ByVal sender As System.Object, _
                ByVal e As System.EventArgs) Handles TSM_Set_FitPara.Click
        ' The dialog opens even with no windows; only the redraw needs WIN_FLG.
        ' OK has written the [FIT] constants: the menu texts and the line colour follow them.
        If FitParameter.ShowDialog(Me) = DialogResult.OK Then Get_INI_StartUp(ini_path & INI_NAME)
        ' The redraw is skipped when WIN_FLG is clear, but the INI reload above still takes place.
        If WIN_FLG Then
            ReDrawAll()
        End If
    End Sub
#End Region

#Region "Event: Set HighVoltCtrl click"
    ''' <summary>
    ''' Toggles high-voltage control for detector 1 and, when MUX_FLG is set, for detector 2. was_on
    ''' captures the menu state before any change, so both blocks move to the same target state.
    ''' Each block acts only when its detector reply is four characters long and shows a non-zero
    ''' voltage.
    ''' </summary>
    Private Sub TSM_Set_HighVoltCtrl_Click(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles TSM_Set_HighVoltCtrl.Click
        Dim Ret_Val As String                   'Returned value from function
        Dim Str_Send As String                  'Send string to USB
        Dim was_on As Boolean = TSM_Set_HighVoltCtrl.Checked

        ' ----- temporarily set timer to off -----
        Timer_Refresh.Enabled = False

        Str_Send = GET_HV_ACT1
        Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
        ' A reply of any other length skips this detector silently, without the message box.
        If Ret_Val.Length = 4 Then
            ' The four hex digits are subtracted from 65535 and scaled by max_pwm, so a raw FFFF
            ' gives 0 and counts as high voltage off. For example, FF00 gives 255 before scaling.
            If CInt((65535 - Convert.ToInt32(Ret_Val, 16)) * max_pwm) > 0 Then
                If Not was_on Then
                    ' ----- activate high-voltage control -----
                    TSM_Set_HighVoltCtrl.Checked = True  'TRUE means currently active
                    ' The activation string is sent without checking its reply, and the manual HV
                    ' item is disabled while control is active.
                    Str_Send = "400230CF01FE00"
                    Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
                    TSM_Set_HV.Enabled = False
                    HVC_FLG = True
                    lbl_HVC_Det1.Text = "HVC of Det.1 active"
                    lbl_HVC_Det2.Text = "HVC of Det.2 active"
                Else
                    ' ----- deactivate high-voltage control -----
                    TSM_Set_HighVoltCtrl.Checked = False     'FALSE means currently in-active
                    Str_Send = "400230CF02FD00"
                    Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
                    ' On deactivation the manual HV item becomes available again only when HVM_FLG
                    ' is set.
                    TSM_Set_HV.Enabled = HVM_FLG
                    HVC_FLG = False
                    lbl_HVC_Det1.Text = "HVC of Det.1 inactive"
                    lbl_HVC_Det2.Text = "HVC of Det.2 inactive"
                End If
            Else
                ' Reached when the detector's high voltage reads as zero; control is not toggled
                ' for this detector.
                MsgBox("High-Voltage-Control could not be enabled!", MsgBoxStyle.Exclamation, " High-Voltage is Off ")
            End If
        End If

        If MUX_FLG Then
            Str_Send = GET_HV_ACT2
            Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
            If Ret_Val.Length = 4 Then
                ' Same zero check for detector 2. The command strings below are the same ones sent
                ' for detector 1.
                If CInt((65535 - Convert.ToInt32(Ret_Val, 16)) * max_pwm) > 0 Then
                    ' Both blocks switch to the same state, the opposite of the one at the click.
                    If Not was_on Then
                        ' ----- activate high-voltage control -----
                        TSM_Set_HighVoltCtrl.Checked = True  'TRUE means currently active
                        Str_Send = "400230CF01FE00"
                        Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
                        TSM_Set_HV.Enabled = False
                        HVC_FLG = True
                        lbl_HVC_Det1.Text = "HVC of Det.1 active"
                        lbl_HVC_Det2.Text = "HVC of Det.2 active"
                    Else
                        ' ----- deactivate high-voltage control -----
                        TSM_Set_HighVoltCtrl.Checked = False     'FALSE means currently in-active
                        Str_Send = "400230CF02FD00"
                        Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
                        TSM_Set_HV.Enabled = HVM_FLG
                        HVC_FLG = False
                        lbl_HVC_Det1.Text = "HVC of Det.1 inactive"
                        lbl_HVC_Det2.Text = "HVC of Det.2 inactive"
                    End If
                Else
                    MsgBox("High-Voltage-Control could not be enabled!", MsgBoxStyle.Exclamation, " High-Voltage is Off ")
                End If
            End If
        End If

        ' Init_HVCDisp runs after both detectors, whatever the outcome, and only then is the timer
        ' restarted.
        Init_HVCDisp()

        Timer_Refresh.Enabled = True
    End Sub
#End Region

#Region "Event: Measurement Settings checked/clicked"
    Private Sub TSM_Set_Measurement_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_Set_Measurement.Click, TSB_Set_Measurement.Click

        ' The settings dialog is only offered when DEV_FLG is set, and the timer is paused for as
        ' long as it is open.
        If DEV_FLG Then
            ' ----- temporarily set timer to off -----
            Timer_Refresh.Enabled = False
            ' ----- open settings dialog -----
            MeasurementSettings()

            ' ----- restart timer -----
            Timer_Refresh.Enabled = True
        End If
    End Sub
#End Region

#Region "Event: Set High-Voltage click"
    Private Sub TSM_Set_HV_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Set_HV.Click
        ' The timer is enabled after the dialog closes even though this handler never disabled it.
        HV_Adjust.ShowDialog()
        Timer_Refresh.Enabled = True
    End Sub
#End Region

#Region "Event: Discr. Levels checked/clicked"
    ''' <summary>
    ''' Discriminator editing first clears any active marker mode, both the menu item and the
    ''' toolbar button, so the mouse and cursor keys only move the discriminator bars.
    ''' </summary>
    Private Sub TSM_Set_Discr_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_Set_Discr.Click
        ' ----- temporarily set timer to off -----
        Timer_Refresh.Enabled = False

        'make sure markers have been reset
        TSM_Disp_Markers.Checked = False
        TSB_Marker.Checked = False

        ' mrk_windx holds the window that carries markers, with MAX_WIN_IDX meaning none.
        ' Marker_Init(False, ...) is called on that window before the index is reset.
        If mrk_windx < MAX_WIN_IDX Then
            Marker_Init(False, mrk_windx)
            mrk_windx = MAX_WIN_IDX
        End If

        Dim long_str As String = "Move bars with mouse (left button) or cursor keys (+ 'Ctrl' for large steps). "
        long_str &= "Select upper/lower level with up/down cursors. "
        ' The instruction text goes to the status strip, because keyboard and mouse handling for
        ' the bars is done elsewhere.
        TSS_lbl_info.Text = long_str

        ' ----- Set the Energy Discriminator-limits  -----
        Discr_Limits(DISCR)
    End Sub
#End Region

#Region "Event: FW-Update checked/clicked"
    Private Sub TSM_Set_FWUpdate_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Set_FWUpdate.Click
        ' FW_Update runs whatever the window state; only the redraw afterwards is guarded by
        ' WIN_FLG.
        FW_Update()
        If WIN_FLG Then
            ReDrawAll()
        End If
    End Sub
#End Region

#Region "Event: HW-Reset checked/clicked"
    Private Sub TSM_Set_HWReset_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Set_HWReset.Click
        Dim Ret_Val As String = String.Empty    'Returned value from function
        Dim Str_Send As String                  'Send string to USB

        ' Resets the board. Acquisition state is cleared and the menus are locked first; if
        ' HVM_FLG is set, the high voltage is ramped down through Check_HV_ON before the reset
        ' command goes out.
        If DEV_FLG Then
            ' ----- temporarily set timer to off -----
            Timer_Refresh.Enabled = False

            ' If Check4Save returns False, only the timer is switched on again.
            If Check4Save("Reset Phoenix Board") Then
                Cursor = Cursors.WaitCursor
                ' daq_status is forced to 0 before the reset, so other code does not treat an
                ' acquisition as still running.
                daq_status = 0                          'UpDate the daq-status to global status

                ' ----- disable menu and tool strip --------
                MenuStrip.Enabled = False
                ' Menu and toolbar stay disabled for the rest of this handler, so no second
                ' command can be started during the reset.
                ToolStrip.Enabled = False

                If HVM_FLG Then
                    ' The ramp-down must finish before the reset string is sent, which is why it
                    ' is called here and not after.
                    Check_HV_ON()
                End If
                TSS_lbl_info.Text = " Resetting Hardware ..."
                Str_Send = "4002906F01FE00"
                Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
                If Ret_Val = USBMsg_Ok Then
                    ' After an OK reply the UI thread sleeps one second, giving the board time to
                    ' come back before anything else runs.
                    Threading.Thread.Sleep(1000)
                End If
                Cursor = Cursors.Default
            Else
                ' Reached when Check4Save refuses; the timer comes back on only while DEV_FLG is
                ' still set.
                Timer_Refresh.Enabled = DEV_FLG
            End If
        End If
    End Sub
#End Region

#Region "Event: Display Color Style checked/clicked"
    Private Sub TSM_Disp_ColStyle_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Disp_ColStyle.Click
        ' The colour dialog is shown without an owner, and its result is ignored; the redraw
        ' happens after any close.
        DLGColor.ShowDialog()
        If WIN_FLG Then
            ReDrawAll()
        End If
    End Sub
#End Region

#Region "Event: Display Automatic Scaling checked/clicked"
    ''' <summary>
    ''' Forwards to Y_ScaleAutomatic when WIN_FLG is set.
    ''' </summary>
    Private Sub TSM_Disp_AutoScale_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs)
        If WIN_FLG Then
            Y_ScaleAutomatic()
        End If
    End Sub


    ''' <summary>
    ''' Switches off high-voltage control if it is active, then lowers each detector's high voltage
    ''' and polls until it reads zero. The status label is coloured orange-red for the whole ramp.
    ''' </summary>
    Private Sub Check_HV_ON()
        Dim HV_Range As Int32                    'Actual set value
        Dim Counter As Int32                    'Counter of USB-read access
        Dim New_Value As Int32                  'New term to set hv
        Dim Ret_Val As String = String.Empty    'Returned value from function
        Dim Str_Send As String                  'Send string to USB

        If HVC_FLG Then
            ' Same deactivation string as the HV-control menu item. Flags and labels change only
            ' if the board replies OK, so a failed reply leaves HVC_FLG set.
            Str_Send = "400230CF02FD00"
            Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
            If Ret_Val = USBMsg_Ok Then
                TSM_Set_HV.Enabled = HVM_FLG
                TSM_Set_HighVoltCtrl.Checked = False
                HVC_FLG = False
                lbl_HVC_Det1.Text = "HVC of Det.1 inactive"
                lbl_HVC_Det2.Text = "HVC of Det.2 inactive"
            End If
        End If

        TSS_lbl_info.BackColor = Color.OrangeRed
        TSS_lbl_info.ForeColor = Color.White

        Str_Send = GET_HV_ACT1
        Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
        If Ret_Val.Length = 4 Then
            ' HV_Range is zero exactly when the raw reading is FFFF, so a detector that is already
            ' off skips the ramp.
            HV_Range = (65535 - Convert.ToInt32(Ret_Val, 16)) * max_pwm
            If HV_Range > 0 Then
                ' ----- calculate new high voltage -----
                New_Value = 65535 - HV_Range / max_pwm
                Str_Send = SET_HV_PREV1
                ' Hex gives no leading zeros, so PadLeft restores four digits; for example 255
                ' becomes "FF" and then "00FF".
                Ret_Val = USB_Ctrl_Trans(Str_Send, Hex(New_Value).PadLeft(4, "0"c))
                If Ret_Val = USBMsg_Ok Then
                    TSS_lbl_info.Text = " Decreasing High-Voltage of Detector 1"
                    Str_Send = SET_HVM_OFF1
                    Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
                    If Ret_Val = USBMsg_Ok Then
                        ' The loop polls until the reading is zero, with Delay(100) after each
                        ' read. Counter stops it after the 101st read even if the voltage never
                        ' reaches zero.
                        Do While HV_Range > 0
                            Str_Send = GET_HV_ACT1
                            Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
                            Delay(100)
                            ' A malformed reply keeps the previous HV_Range, so the loop goes on
                            ' polling instead of ending early.
                            If Ret_Val.Length = 4 Then
                                HV_Range = (65535 - Convert.ToInt32(Ret_Val, 16)) * max_pwm
                            End If
                            Counter += 1
                            If Counter > 100 Then
                                Exit Do
                            End If
                        Loop
                    End If
                End If
            End If
        End If

        If MUX_FLG Then
            ' Counter is reset so detector 2 gets its own 101-read limit and does not inherit what
            ' detector 1 used.
            Counter = 0

            Str_Send = GET_HV_ACT2
            Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
            If Ret_Val.Length = 4 Then
                HV_Range = (65535 - Convert.ToInt32(Ret_Val, 16)) * max_pwm
                If HV_Range > 0 Then
                    ' ----- calculate new high voltage -----
                    New_Value = 65535 - HV_Range / max_pwm
                    Str_Send = SET_HV_PREV2
                    Ret_Val = USB_Ctrl_Trans(Str_Send, Hex(New_Value).PadLeft(4, "0"c))

                    If Ret_Val = USBMsg_Ok Then
                        TSS_lbl_info.Text = " Decreasing High-Voltage of Detector 2"
                        Str_Send = SET_HVM_OFF2
                        Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
                        If Ret_Val = USBMsg_Ok Then
                            Do While HV_Range > 0
                                Str_Send = GET_HV_ACT2
                                Ret_Val = USB_Ctrl_Trans(Str_Send, String.Empty)
                                Delay(100)
                                If Ret_Val.Length = 4 Then
                                    HV_Range = (65535 - Convert.ToInt32(Ret_Val, 16)) * max_pwm
                                End If
                                Counter += 1
                                If Counter > 100 Then
                                    Exit Do
                                End If
                            Loop
                        End If
                    End If

                End If
            End If
        End If

        ' The label colours are restored on every path, whether or not a ramp took place.
        TSS_lbl_info.BackColor = SystemColors.Control
        TSS_lbl_info.ForeColor = SystemColors.ControlText
    End Sub
#End Region

#Region "Event: Log-Lin Y-Scale Display click"
    Private Sub TSM_Disp_LinLog_Click(ByVal _
            sender As System.Object, ByVal e As System.EventArgs) Handles TSM_Disp_LinLog.Click
        Dim win_index As Byte                   'Index of the window

        If WIN_FLG Then
            ' The active child's Tag holds its window index as a Byte, and the index is used to
            ' read that window's Log_Flg.
            win_index = CByte(ActiveMdiChild.Tag)
            ' Log_Flg decides the direction: a logarithmic window switches to linear, any other
            ' window to logarithmic.
            If child_property(win_index).Log_Flg Then
                Y_ScaleLinear()
            Else
                Y_ScaleLOG()
            End If
        End If
    End Sub
#End Region

#Region "Event: Flatness click"
    Private Sub TSM_Disp_Flatness_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_Disp_Flatness.Click
        Dim Win_Index As Byte

        ' Flatness display is toggled by hand for the active window. Switching it on is refused
        ' when min_chan is below 2, which the message ties to a view covering the whole spectrum.
        If WIN_FLG Then
            Timer_Refresh.Enabled = False                     'Temporarily timer is turned off

            ' ----- set pointer to active child -----
            Win_Index = CByte(ActiveMdiChild.Tag)
            If Not TSM_Disp_Flatness.Checked Then
                ' ----- check the selected range -----
                If child_property(Win_Index).min_chan < 2 Then
                    MsgBox("The entire spectrum cannot be processed!" & vbCrLf & _
                        "Zoom in and select a region of interest.", MsgBoxStyle.Exclamation, " Invalid Range")
                    Timer_Refresh.Enabled = True
                    ' The timer is re-enabled before this early exit because it was turned off
                    ' above.
                    Exit Sub
                Else
                    TSM_Disp_Flatness.Checked = True                  'set flatness indicator on
                    ' hom_windx records the window showing flatness, so switching off repaints
                    ' that window even if another one is now active.
                    hom_windx = Win_Index                             'flag for which window to refresh on global flag
                End If
            Else
                TSM_Disp_Flatness.Checked = False                 'set flatness indicator off
                graphs(hom_windx).PB_Plot.Refresh() 'clear old plot
                ' MAX_WIN_IDX marks that no window shows flatness.
                hom_windx = MAX_WIN_IDX
            End If
            If child_property(Win_Index).Dyn_Flg Then
                ' Parsed as (Not DAQ_FLG) Or DAT_FLG, so a dynamic window is refreshed here unless
                ' DAQ_FLG is set while DAT_FLG is clear.
                If Not DAQ_FLG Or DAT_FLG Then
                    RefreshDynamic()
                End If
            Else
                ' A static window is redrawn on its own with Plot_Child_Only.
                Plot_Child_Only(Win_Index)
            End If
            Timer_Refresh.Enabled = True            'Restart timer
        End If
    End Sub
#End Region

#Region "Event: Online-Data click"
    Private Sub TSM_Disp_OnLineData_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_Disp_OnLineData.Click
        Timer_Refresh.Enabled = False                     'Temporarily timer is turned off
        ' The timer stays off while the modal online-data dialog is open.
        OnlineData.ShowDialog()
        Timer_Refresh.Enabled = True
    End Sub
#End Region

#Region "Event: Display StatusBar click"
    Private Sub TSM_Disp_StatusBar_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_Disp_StatusBar.Click
        ' Status strip visibility follows the item's Checked state after the click.
        If TSM_Disp_StatusBar.Checked Then
            StatusStrip.Visible = True
        Else
            StatusStrip.Visible = False
        End If
    End Sub
#End Region

#Region "Event: Open Raw click: Calls function (more detailed in mdimain-code module"
    Private Sub TSM_FileOpenDAQ_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles TSM_FileOpenDAQ.Click, TSB_Open.Click
        ' Shared by the menu item and the toolbar Open button.
        OpenRawData()
    End Sub
#End Region

#Region "Event: File Calculate click: Determines index in common calibration array"
    Private Sub TSM_FileCalc_Click(ByVal sender As System.Object, _
                    ByVal e As System.EventArgs) Handles TSM_FileCalc.Click
        ' fsel_mode must be set before File_Select opens, so the shared dialog runs in its
        ' calculation mode. TSB_Open appears checked only while the modal dialog is open.
        fsel_mode = OPEN_CLC
        TSB_Open.Checked = True
        File_Select.ShowDialog()
        TSB_Open.CheckState = CheckState.Unchecked
    End Sub
#End Region

#Region "Event: Menue Deactivate"
    Private Sub MenuStrip_MenuDeactivate(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MenuStrip.MenuDeactivate
        ' Closing any menu raises PLOT_FLG, so the plots are drawn again afterwards.
        PLOT_FLG = True
    End Sub
#End Region

#Region "Event: True-Rate Int. Rate Meter click"
    ''' <summary>
    ''' Radio-group handler storing IRM_SET = 5.
    ''' </summary>
    Private Sub TSM_IntTrueRate_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles TSM_IntTrueRate.Click
        TSM_IntADCRate.Checked = False
        TSM_IntEGYRate.Checked = False
        TSM_IntDETRate.Checked = False
        TSM_IntPOSRate.Checked = False
        TSM_IntTrueRate.Checked = True
        lbl_RM_Int1.Text = "True-Rate of Det.1:"
        lbl_RM_Int1.ToolTipText = "Displaying actual True-Rate of Detector 1"
        lbl_RM_Int2.Text = "True-Rate of Det.2:"
        lbl_RM_Int2.ToolTipText = "Displaying actual True-Rate of Detector 2"
        IRM_SET = 5
    End Sub
#End Region

#Region "Event: Actual/Integrated Deadtime-Display Incoming Losses selected"
    Private Sub TSM_IntLosses_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles TSM_IntLosses.Click
        ' The two losses items exclude each other. Each handler only clears the other item and
        ' leaves its own Checked state to the click.
        TSM_ActLosses.Checked = False
    End Sub
#End Region

#Region "Event: Actual/Integrated Deadtime-Display Outgoing Losses selected"
    Private Sub TSM_ActLosses_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles TSM_ActLosses.Click
        TSM_IntLosses.Checked = False
    End Sub
#End Region

#Region "Event: Zoom-Level is selected"
    Private Sub TSM_Disp_Zoom_Click(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles TSM_Disp_Zoom.Click, TSB_Zoom.Click
        ' Zoom dialog is shown owned by the main form, and only when WIN_FLG is set.
        If WIN_FLG Then
            Zoom.ShowDialog(Me)
        End If
    End Sub
#End Region

    Private Delegate Sub D_ATTACH_GUI_CALLBACK(ByVal pDev As UsbDevice)
    Private Delegate Sub D_DETACH_GUI_CALLBACK(ByVal pDev As UsbDevice)

End Class
