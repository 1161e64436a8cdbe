' Holds the program-wide state that the acquisition, display and file code share: device and mode
' flags, per-detector rate and high-voltage arrays, window indices, status codes, and Win32
' declarations for INI files and GDI drawing. The refresh path starts at RefreshAndPlotData, which
' either reads acquisition parameters or calls RefreshDynamic and DAQStatusMonitor. RefreshDynamic
' pulls spectra from the device, or generates them, into raw_data and replots the MDI child
' windows. DAQStatusMonitor reacts only to changes of daq_status: it updates menus, auto-saves,
' warns about overflows and calls ShowStatus, which turns daq_status and the current mouse mode
' into status-bar text. In the display routines, index 1 stands for detector 1 and index 3 for
' detector 2.
Imports System.IO.FileStream
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Jungo.usb_lib

Partial Module Basic_Routines
    ''' <summary>
    ''' In RefreshDynamic, True reads spectra from the device and False generates dummy data
    ''' instead; at status 0, ShowStatus reports demo mode when this is False.
    ''' </summary>
    Public DEV_FLG As Boolean
    Public MUX_FLG As Boolean
    Public HVM_FLG As Boolean
    Public HVC_FLG As Boolean
    Public LT_FREQ_FLG As Boolean
    Public DAT_FLG As Boolean
    Public DAQ_FLG As Boolean
    ''' <summary>
    ''' DAQStatusMonitor sets this after an overflow message, and while it is True that routine
    ''' shows no overflow or gas-pressure messages at all.
    ''' </summary>
    Public DAQ_OFL As Boolean
    Public PLOT_FLG As Boolean
    Public Fit_Dyn_FLG As Boolean
    Public CAL_FLG As Boolean
    Public WIN_FLG As Boolean
    ''' <summary>
    ''' Arms the one-time refresh in RefreshAndPlotData for very short presets; that routine clears
    ''' it after refreshing once.
    ''' </summary>
    Public Start_FLG As Boolean
    Public USB_RECON As Boolean

    ''' <summary>
    ''' Updates the rate, time and HVC labels for each detector whose multiplexer count is above
    ''' zero, showing both detectors when both are active.
    ''' </summary>
    Public Sub RefreshTimesRateHVC()
        ' In calibration mode the labels are left untouched.
        If CAL_FLG Then Exit Sub

        'display times,rates and HVC values
        If mux_psd1_active > 0 And mux_psd2_active > 0 Then
            Display_Rate(1)
            Display_Times(1)
            Display_HVC(1)
            Display_Rate(3)
            Display_Times(3)
            Display_HVC(3)
        ElseIf mux_psd1_active > 0 Then
            Display_Rate(1)
            Display_Times(1)
            Display_HVC(1)
        ElseIf mux_psd2_active > 0 Then
            Display_Rate(3)
            Display_Times(3)
            Display_HVC(3)
        End If
    End Sub

    Private Const DataWidth As Byte = 4  'Bytes / word

    Public DataStart As Byte = 64
    ''' <summary>
    ''' The array is sized from DataStart's initial value, so it has 65 elements (0..64); changing
    ''' DataStart later does not resize it.
    ''' </summary>
    Public ParByte(DataStart) As Byte
    Private Const USB_FULL_TRANSFER As Integer = 4
    Private Const TIME_OUT As Integer = 1500
    Public ADC_Counts(1) As Single
    Public EgyDiscrLims(4) As Integer 'lower and higher limit for electronics min/max
    Public ADC_Rate(1) As Integer 'detected evenets of ADC2
    Public EGY_Rate(1) As Integer 'no. of pulses of ADC1
    Public POS_Rate(1) As Integer 'no. of pulses of ADC2
    Public DET_Rate(1) As Integer 'no. of pulses of ADC2
    Public RealTime(1) As Integer 'real-time
    ''' <summary>
    ''' Index 0 holds Det.1 and index 1 holds Det.2, as Display_HVC reads these two arrays.
    ''' </summary>
    Public HVC_TargetVal(1) As Integer 'HVC targeted value
    Public HVC_ActualVal(1) As Integer 'HVC actual value
    Public LiveEndTime(1) As Double 'time when DAQ is going to finish
    Public Serial_No As String = ""
    Public CtrlPipe As UsbPipe
    Public DataPipe As UsbPipe

    Public IRM_SET As Byte = 4

    Public USBMsg_Ok As String = "Ok"
    Public USBMsg_NoHW As String = "No_HW"
    Public USBMsg_NoRet As String = "No_Response"
    Public USBMsg_CtrlErr As String = "Ctrl_Error"
    Public USBMsg_BufSize As String = "Invalid_Buffer_Size"
    Public USBMsg_inUse As String = "Pipe_In_Use"

    Public Pwr_Mode As Byte
    Private err_cnt As Integer

    Private Const MARK_LEN As Integer = 150
    Public Const GRAPH_MAX As Integer = 1000
    ''' <summary>
    ''' The natural logarithm of 2 (ln 2), not the base-10 logarithm.
    ''' </summary>
    Public Const LOG2 As Double = 0.6931471805599453
    Public Const MAX_BINS As Integer = 8192
    Public Const MIN_ZOOM_SPAN As Byte = 8
    Public Const CALC As Byte = 0
    Public Const EGY As Byte = 1
    Public Const POS As Byte = 2
    ''' <summary>
    ''' Window indices 1..4 match the raw_data rows and the Case labels in RefreshDynamic: 1/2 are
    ''' detector 1 energy/position and 3/4 are detector 2 energy/position.
    ''' </summary>
    Public Const EGY_1 As Byte = 1
    Public Const POS_1 As Byte = 2
    Public Const EGY_2 As Byte = 3
    Public Const POS_2 As Byte = 4
    ''' <summary>
    ''' Values stored in StopMode; Case 9 of ShowStatus relies on REAL and LIVE being below E_CTS,
    ''' so that only the time modes divide by 100.
    ''' </summary>
    Public Const REAL As Byte = 1
    Public Const LIVE As Byte = 2
    Public Const E_CTS As Byte = 3
    Public Const P_CTS As Byte = 4
    ''' <summary>
    ''' The largest value a UInteger can hold.
    ''' </summary>
    Public Const MAX_COUNTS As UInteger = 4294967295UI
    Public Const MAX_TIME As UInteger = 17280000UI
    ''' <summary>
    ''' Serves as the "no window" value for fit_windx, hom_windx, mrk_windx, lin_windx and Zoom_Idx,
    ''' so any smaller value means a window is in that mode; it also equals the upper bound of
    ''' graphs and child_property.
    ''' </summary>
    Public Const MAX_WIN_IDX As Byte = 17
    ''' <summary>
    ''' mouse_action values, spaced 10 apart; ShowStatus writes the DAQ status text only while
    ''' mouse_action equals SET_ZOOM.
    ''' </summary>
    Public Const SET_ZOOM As Byte = 0
    Public Const SET_LIM As Byte = 10
    Public Const SET_MARK As Byte = 20
    Public Const SET_FIT As Byte = 30
    Public Const ESC As Byte = 0
    Public Const DISCR As Byte = 1
    Public Const OPEN_DAQ As Byte = 1
    Public Const SAVE_DAQ As Byte = 2
    Public Const OPEN_MMP As Byte = 3
    Public Const SAVE_MMP As Byte = 4
    Public Const OPEN_CLC As Byte = 5
    Public Const SAVE_CLC As Byte = 6
    Public Const OPEN_REF As Byte = 7
    Public Const SEL_DET1 As String = "400210EF01FE00"
    Public Const SEL_DET2 As String = "400210EF02FD00"
    Public Const GET_DAQ_STAT As String = "C00310EF01FE01"
    Public Const GET_FW_VERS As String = "C00331CE01FE02"
    Public Const DAQ_CONT As String = "400110EF04FB00"
    Public Const GET_HV_ACT1 As String = "C003718E01FE02"
    Public Const GET_HV_ACT2 As String = "C003718E02FD02"
    Public Const SET_HVM_OFF1 As String = "400221DE01FE00"
    Public Const SET_HVM_OFF2 As String = "400221DE02FD00"
    Public Const SET_HV_PREV1 As String = "4004718E01FE02"
    Public Const SET_HV_PREV2 As String = "4004718E02FD02"
    Public Const SET_MODES As String = "4004A35C01FE01"
    Public Const INI_NAME As String = "Phoenix.ini"

#Region "Windows API Definitions + Routines"
    ''' <summary>
    ''' VBByRefStr passes the VB string by reference so the Win32 function can read and write it in
    ''' place; for GetPrivateProfileString the caller must pre-size lpReturnedString to at least
    ''' nSize characters, and the return value is the number of characters copied.
    ''' </summary>
    Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias _
    "WritePrivateProfileStringW" (ByVal lpApplicationName As String, _
                                  ByVal lpKeyName As String, _
            <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Integer

    Declare Unicode Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringW" _
    (ByVal lpApplicationName As String, _
     ByVal lpKeyName As String, _
     <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String, _
     <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, _
     ByVal nSize As Integer, _
     <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Integer


    ''' <summary>
    ''' These GDI calls take device-context and object handles as 32-bit Integer values.
    ''' </summary>
    Private Declare Function SetMapMode Lib "GDI32" (ByVal hDC As Integer, ByVal nMapMode As Integer) As Boolean
    Private Declare Function SetPixelV Lib "GDI32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal crColor As Integer) As Boolean
    Private Declare Function SetViewportExtEx Lib "GDI32" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByVal lpSize As IntPtr) As Boolean
    Private Declare Function SetViewportOrgEx Lib "GDI32" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByVal lpPoint As IntPtr) As Boolean
    Private Declare Function SetWindowExtEx Lib "GDI32" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByVal lpSize As IntPtr) As Boolean
    Private Declare Function SetWindowOrgEx Lib "GDI32" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByVal lpPoint As IntPtr) As Boolean
    Private Declare Function SaveDC Lib "GDI32" (ByVal hDC As Integer) As Boolean
    Public Declare Function RestoreDC Lib "GDI32" (ByVal hDC As Integer, ByVal nSavedDC As Integer) As Boolean
    Public Declare Function LineTo Lib "gdi32.dll" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer) As Boolean
    Public Declare Function MoveToEx Lib "gdi32.dll" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal lpPoint As IntPtr) As Boolean
    ''' <summary>
    ''' A pen from CreatePen is put into a device context with SelectObject and released with
    ''' DeleteObject once it is no longer selected.
    ''' </summary>
    Public Declare Function CreatePen Lib "gdi32.dll" (ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As Integer
    Public Declare Function SelectObject Lib "gdi32.dll" (ByVal hDC As Integer, ByVal hObject As Integer) As Integer

    Public Declare Function DeleteObject Lib "gdi32.dll" (ByVal hObject As Integer) As Integer

#End Region

#Region "Structures Definitions"
    Public x_fact(5) As Double
    Public idx_positions(8) As Integer
    Public multi_par(MAX_FRAMES, 1) As Long
    ''' <summary>
    ''' Evaluated once, at module initialization; the trailing backslash lets a file name such as
    ''' INI_NAME be appended directly.
    ''' </summary>
    Public ini_path As String = Application.StartupPath + "\"
    ''' <summary>
    ''' A jagged array of 17 rows; RefreshDynamic fills rows 1..4 through Transfer_* or
    ''' DummyData_Create, using the window index as the row.
    ''' </summary>
    Public raw_data(16)() As Integer
    Public mark_col(4) As Color
    Public mark_idx As Byte = 1
    ''' <summary>
    ''' Each of these starts at MAX_WIN_IDX, meaning the mode is inactive; ShowStatus treats any
    ''' smaller value as an active fit, linearity or marker window.
    ''' </summary>
    Public fit_windx As Byte = MAX_WIN_IDX
    Public hom_windx As Byte = MAX_WIN_IDX
    Public mrk_windx As Byte = MAX_WIN_IDX
    Public lin_windx As Byte = MAX_WIN_IDX
    Public back(2) As Byte
    Public fore(2) As Byte
    Public draw_style As Byte = 1
    ''' <summary>
    ''' Both arrays are indexed by window index 0..17, the same value RefreshDynamic reads from an
    ''' MDI child's Tag.
    ''' </summary>
    Public graphs(17) As Child
    Public child_property(17) As ChildStatus

#End Region

    ''' <summary>
    ''' Acts only when daq_status differs from the last value seen: it refreshes the menus,
    ''' auto-saves finished acquisitions, shows at most one overflow or gas warning, and updates the
    ''' status bar.
    ''' </summary>
    Sub DAQStatusMonitor()
        ' Static, so the last status survives between calls; it starts at 0, so the first nonzero
        ' status triggers an update.
        Static last_status As Byte

        If last_status <> daq_status Then
            MenueItems_DaqStatus()
            last_status = daq_status

            'AUTO SAVE
            If (daq_status = Daq_State.a_DAQ Or daq_status = Daq_State.b_DAQ Or daq_status = Daq_State.Inject) And Not (daq_saved = True Or DAT_FLG = True) Then
                Call SaveMulti_DAQ()
            End If

            If DAQ_OFL = False Then
                ' Only the low five bits are tested, and bit &H10 marks detector 2; for example,
                ' 28 (&H1C) is an energy overflow on Detector 2, while 12 is the same overflow on
                ' Detector 1.
                Select Case daq_status And &H1F
                    Case 13, 15
                        'do nothing since measurements are still going
                    Case 12, 28
                        Dim det_str As String
                        ' And yields a nonzero Integer when the bit is set, and VB converts that
                        ' to True.
                        If daq_status And &H10 Then
                            det_str = " Detector 2!"
                        Else
                            det_str = " Detector 1!"
                        End If
                        MsgBox("Overflow in Energy Spectrum of" + det_str + vbNewLine + "Measurement stopped.", _
                               MsgBoxStyle.Exclamation, " Acquisition Data Overflow")
                        DAQ_OFL = True
                        ' Returns before ShowStatus. last_status has already been updated, so the
                        ' same status does not bring the message back on the next call.
                        Exit Sub
                    Case 14, 30
                        Dim det_str As String
                        If daq_status And &H10 Then
                            det_str = " Detector 2!"
                        Else
                            det_str = " Detector 1!"
                        End If
                        MsgBox("Overflow in Position Spectrum of" + det_str + vbNewLine + "Measurement stopped.", _
                               MsgBoxStyle.Exclamation, " Acquisition Data Overflow")
                        DAQ_OFL = True
                        Exit Sub
                    ' Unlike the overflow cases, this does not set DAQ_OFL and continues on to
                    ' ShowStatus. Status 16 contains bit &H10 but is matched by its own Case.
                    Case 16
                        MsgBox("Gas pressure dropped below 5 bar!" + vbNewLine + _
                               "High-Voltage switched off and DAQ stopped." + vbNewLine + _
                               "Check Gas Supply and reset Hardware to re-start!", _
                               MsgBoxStyle.Critical, " Gas Supply Problem")
                End Select
            End If

            ShowStatus()
        End If
    End Sub

    ''' <summary>
    ''' Visits the windows in round-robin order starting at the active MDI child: it loads or
    ''' simulates data, applies zoom and replots dynamic windows. It stops early at a maximized
    ''' window, which is then the only one refreshed.
    ''' </summary>
    Public Sub RefreshDynamic()
        ' Needs an active MDI child whose Tag converts to a Byte; otherwise this line throws.
        Dim win_idx As Byte = CByte(My.Forms.MdiMain.ActiveMdiChild.Tag)
        Dim cnt As Integer

        ' Makes 18 passes, one per element of graphs. Starting at window 3 with nothing maximized,
        ' it visits 3..17, then 1 and 2, and on the 18th pass window 3 again.
        For cnt = 0 To CByte(UBound(graphs, 1))
            If DEV_FLG Then
                ' Device data are transferred only at power mode 0 and only for a window flagged
                ' dynamic; window indices other than 1..4 match no Case and load nothing.
                If Pwr_Mode = 0 And child_property(win_idx).Dyn_Flg Then
                    Select Case win_idx
                        Case EGY_1
                            If mux_psd1_active > 0 Then Transfer_EGY1(raw_data(1))
                        Case EGY_2
                            If mux_psd2_active > 0 Then Transfer_EGY2(raw_data(3))
                        Case POS_1
                            If mux_psd1_active > 0 Then Transfer_POS1(raw_data(2))
                        Case POS_2
                            If mux_psd2_active > 0 Then Transfer_POS2(raw_data(4))
                    End Select
                End If
            Else
                ' Bit 0 of daq_status marks a running measurement. In demo mode, dummy data for
                ' all windows of each active detector are regenerated on every pass of the loop.
                If daq_status And 1 Then
                    If mux_psd1_active > 0 Then
                        DummyData_Create(1)
                        DummyData_Create(2)
                    End If
                    If mux_psd2_active > 0 Then
                        DummyData_Create(3)
                        DummyData_Create(4)
                    End If
                End If
            End If

            ' Re-applies the window's zoom range to the new data before plotting.
            If child_property(win_idx).Zoom_Idx < MAX_WIN_IDX Then Zoom_Data(win_idx)

            If Not graphs(win_idx).WindowState = FormWindowState.Minimized And child_property(win_idx).Dyn_Flg Then
                Plot_Child_Only(win_idx)
            End If

            If graphs(win_idx).WindowState = FormWindowState.Maximized Then Exit For

            ' win_idx is a Byte, so after 17 it becomes 18, which is above the upper bound, and
            ' wraps to 1; index 0 is only reached if the active window's Tag is 0.
            win_idx += 1
            If win_idx > UBound(child_property, 1) Then win_idx = 1
        Next
    End Sub

    ''' <summary>
    ''' When acquisition is idle or DAT_FLG is set, it reads parameters and refreshes only once for
    ''' short presets; otherwise it refreshes the plots and checks the DAQ status. With a device
    ''' present, the status bar is updated on every call.
    ''' </summary>
    Public Sub RefreshAndPlotData()
        If Not DAQ_FLG Or DAT_FLG Then
            ReadDAQPara()
            ' StopTime is in seconds and the timer interval in milliseconds. With StopTime = 1 and
            ' Interval = 1000, 1000 < 2000, so a measurement that may finish within two ticks
            ' still gets one refresh.
            If StopTime * 1000 < 2 * My.Forms.MdiMain.Timer_Refresh.Interval And Start_FLG Then
                RefreshDynamic()
                Start_FLG = False
            End If
        Else
            RefreshDynamic()
            DAQStatusMonitor()
        End If

        If DEV_FLG Then ShowStatus()
    End Sub

    ''' <summary>
    ''' Writes the HVC label of the detector chosen by idx: 1..2 select Det.1 and 3..4 select Det.2,
    ''' with det as the 0/1 array index.
    ''' </summary>
    Public Sub Display_HVC(ByVal idx As Byte)
        Dim det As Byte = 0
        If idx > 2 Then det = 1

        ' When HVC is inactive, both labels are overwritten whatever idx is; an actual value of 0
        ' or below counts as not started.
        If HVC_FLG Then
            If HVC_ActualVal(det) > 0 Then
                If idx < 3 Then
                    My.Forms.MdiMain.lbl_HVC_Det1.Text = "Det.1 HVC-Set-Point=" & HVC_TargetVal(det) & " / HVC-Actual point=" & HVC_ActualVal(det)
                End If
                If idx > 2 Then
                    My.Forms.MdiMain.lbl_HVC_Det2.Text = "Det.2 HVC-Set-Point=" & HVC_TargetVal(det) & " / HVC-Actual point=" & HVC_ActualVal(det)
                End If
            Else
                If idx < 3 Then My.Forms.MdiMain.lbl_HVC_Det1.Text = "HVC of Det.1 not started, yet"
                If idx > 2 Then My.Forms.MdiMain.lbl_HVC_Det2.Text = "HVC of Det.2 not started, yet"
            End If
        Else
            My.Forms.MdiMain.lbl_HVC_Det1.Text = "HVC of Det.1 inactive"
            My.Forms.MdiMain.lbl_HVC_Det2.Text = "HVC of Det.2 inactive"
        End If
    End Sub

    ''' <summary>
    ''' Builds the status-bar text. Hints for the marker, linearity and fit modes take precedence
    ''' over the DAQ status, and the DAQ text is written only while the mouse is in zoom mode.
    ''' </summary>
    Public Sub ShowStatus()
        Static time_reset As Boolean
        Dim info As String
        Dim status_str As String = ""

        ' Set before any early exit, so do_refresh follows bit 0 of daq_status even when a hint is
        ' shown instead.
        do_refresh = CBool(daq_status And 1)

        ' Checked in this order: marker together with linearity, then marker alone, then fit; the
        ' first match returns.
        If mrk_windx < MAX_WIN_IDX And hom_windx < MAX_WIN_IDX Then
            info = "Switch off marker to display results of linearity calculation!"
            My.Forms.MdiMain.TSS_lbl_info.Text = info
            Exit Sub
        End If

        If mrk_windx < MAX_WIN_IDX Then
            info = "Move marker with mouse or cursor keys (+ 'Ctrl' for large steps). "
            info += "Select marker with 'Ctrl'+ '1..4' or mouse."
            My.Forms.MdiMain.TSS_lbl_info.Text = info
            Exit Sub
        End If

        If fit_windx < MAX_WIN_IDX Then
            info = "Define fit-region with mouse (right button). "
            info += "Release button to start calculation!"
            My.Forms.MdiMain.TSS_lbl_info.Text = info
            Exit Sub
        End If

        If CAL_FLG Then
            status_str = " Calibration Mode: Energy=ADC1 | Position=ADC2 "
        Else
            ' Odd codes have bit 0 set, which this module treats as a running measurement; even
            ' codes are idle, finished, paused or error states.
            Select Case daq_status
                Case 0
                    If DEV_FLG Then
                        ' Colors are set only for status 0, so every other status keeps whatever
                        ' colors were set last.
                        My.Forms.MdiMain.TSS_lbl_info.BackColor = SystemColors.Control
                        My.Forms.MdiMain.TSS_lbl_info.ForeColor = SystemColors.ControlText
                        status_str = " Device initialized and ready to start! "
                    Else
                        My.Forms.MdiMain.TSS_lbl_info.BackColor = Color.Red
                        My.Forms.MdiMain.TSS_lbl_info.ForeColor = Color.White
                        status_str = "Running in DEMO-Mode "
                    End If
                Case 2
                    status_str = " Measurement paused by User. "
                Case 4
                    status_str = " Measurement finished by: "
                    Select Case StopMode
                        Case REAL
                            status_str += "Real-Time Pre-set "
                        Case LIVE
                            status_str += "Live-Time Pre-set "
                        Case E_CTS
                            status_str += "Pre-set of Energy-Pulses "
                        Case P_CTS
                            status_str += "Pre-set of Position-Pulses "
                    End Select
                Case 6
                    status_str = " ... waiting for Input-Trigger to start measurement "
                Case 8
                    status_str = " Measurement finished by Input-Trigger "
                Case 12
                    status_str = " Overflow in Energy-Spectrum of PSD1 "
                Case 14
                    status_str = " Overflow in Position-Spectrum PSD1 "
                Case 16
                    status_str = " Gas Supply Problem ! "
                Case 18
                    status_str = " Multiple DAQs: stopped by User"
                Case 20
                    status_str = " Multiple DAQs: finished: " & ActFrameNo & " of " & TotalNoFrames & " measurements acquired"
                Case 24
                    status_str = " Multiple DAQs: finished by Input-Trigger "
                Case 28
                    status_str = " Overflow in Energy-Spectrum of PSD2 "
                Case 30
                    status_str = " Overflow in Position-Spectrum of PSD2 "
                Case 1
                    status_str = " Measurement started for "
                    Select Case StopMode
                        Case REAL
                            ' The preset is multiplied by the number of repeats plus one; for
                            ' example, StopTime 60 with repeat_no 2 shows 180 s.
                            status_str = status_str + Format(StopTime * (repeat_no + 1), "#,###,##0") + "s Real-Time"
                        Case LIVE
                            status_str = status_str + Format(StopTime * (repeat_no + 1), "#,###,##0") + "s Live-Time"
                        Case E_CTS
                            status_str = status_str + Format(EgyStopCts * (repeat_no + 1), "###,###,##0") + " Energy Sum-Counts"
                        Case P_CTS
                            status_str = status_str + Format(PosStopCts * (repeat_no + 1), "###,###,##0") + " Position Sum-Counts"
                    End Select
                Case 3
                    ' Only the low two bits of TrigMode are compared. The value 1 means the
                    ' trigger started the measurement; any other value means it waits for a
                    ' trigger to stop.
                    If (TrigMode And 3) = 1 Then
                        status_str = "Measurement started by input-trigger for "
                        Select Case StopMode
                            Case REAL
                                status_str = status_str + Format(StopTime * (repeat_no + 1), "#,###,##0") + "s Real-Time"
                            Case LIVE
                                status_str = status_str + Format(StopTime * (repeat_no + 1), "#,###,##0") + "s Live-Time"
                            Case E_CTS
                                status_str = status_str + Format(EgyStopCts * (repeat_no + 1), "###,###,##0") + " Energy Sum-Counts"
                            Case P_CTS
                                status_str = status_str + Format(PosStopCts * (repeat_no + 1), "###,###,##0") + " Position Sum-Counts"
                        End Select
                    Else
                        status_str = " ... waiting for Input-Trigger to stop measurement"
                    End If
                Case 5
                    Select Case StopMode
                        Case REAL
                            ' For the time modes, PresetActFrame is shown divided by 100, while
                            ' the count modes show it unscaled.
                            status_str = " Multiple DAQs: no. " & ActFrameNo & " of " & TotalNoFrames & " active for " & Format(PresetActFrame / 100, "#,###,##0")
                            status_str += "s Real-Time"
                        Case LIVE
                            status_str = " Multiple DAQs: no. " & ActFrameNo & " of " & TotalNoFrames & " active for " & Format(PresetActFrame / 100, "#,###,##0")
                            status_str += "s Live-Time"
                        Case E_CTS
                            status_str = " Multiple DAQs: no. " & ActFrameNo & " of " & TotalNoFrames & " active for " & Format(PresetActFrame, "#,###,##0")
                            status_str += " Energy Sum-Counts"
                        Case P_CTS
                            status_str = " Multiple DAQs: no. " & ActFrameNo & " of " & TotalNoFrames & " active for " & Format(PresetActFrame, "#,###,##0")
                            status_str += " Position Sum-Counts"
                    End Select
                Case 7
                    ' time_reset is Static, so the Time2 label is zeroed only on the first
                    ' status-7 pass; afterwards the flag stays True.
                    If Not time_reset Then
                        My.Forms.MdiMain.lbl_Time2.Text = Format(0, "#,###,##0.0") + " s"
                        time_reset = True
                    End If
                    status_str = " Multiple DAQs: no. " & ActFrameNo & " of " & TotalNoFrames & " ... waiting for Input-Trigger to stop"
                Case 9
                    ' As in status 5, only the time modes divide PresetActFrame by 100.
                    status_str = " Multiple DAQs: no. " & ActFrameNo & " of " & TotalNoFrames & " active for " & Format(PresetActFrame / If(StopMode < E_CTS, 100, 1), "#,###,##0")
                    Select Case StopMode
                        Case REAL
                            status_str += "s Real-Time"
                        Case LIVE
                            status_str += "s Live-Time"
                        Case E_CTS
                            status_str += " Energy Sum-Counts"
                        Case P_CTS
                            status_str += " Position Sum-Counts"
                    End Select
                Case 11
                    status_str = " Multiple DAQs: no. " & ActFrameNo & " of " & TotalNoFrames & " idle for " & IdleTime & " sec."
                Case 13
                    status_str = " Multiple DAQs: no. " & ActFrameNo & " of " & TotalNoFrames & " ... waiting for Input-Trigger to start"
            End Select
        End If

        ' In any other mouse mode the label keeps its hint text. A status matching no Case writes
        ' an empty string here.
        If mouse_action = SET_ZOOM Then
            My.Forms.MdiMain.TSS_lbl_info.Text = status_str
        End If
    End Sub


#Region "Variables"
    ''' <summary>
    ''' Bit 0 marks a running measurement. In the overflow codes (12, 14, 28, 30), bit &amp;H10
    ''' selects detector 2.
    ''' </summary>
    Public daq_status As Byte
    Public total_rtime As Integer
    Public repeat_no As Byte
    Public mux_psd1_active As Integer
    Public mux_psd2_active As Integer
    Public psd_changed As Boolean
    Public do_refresh As Boolean
    Public StopMode As Byte
    ''' <summary>
    ''' Preset time in seconds; RefreshAndPlotData multiplies it by 1000 to compare it with the
    ''' refresh timer interval.
    ''' </summary>
    Public StopTime As UInteger
    Public EgyStopCts As Double
    Public PosStopCts As Double
    Public TrigMode As Byte
    Public EgyBins As Integer
    Public PosBins As Integer
    Public Ext_RM_Select As Byte
    Public PSD_AlignMode As Byte
    Public mark_mode As Integer
    Public fft_x_fact As Double
    Public det1_offset As Integer
    Public det2_offset As Integer
    Public lambda As UInteger
    Public fitline_col As Byte
    Public FlatLine_AVG As Integer
    Public AverageVal As Double
    Public MultiFileName As String
    Public first_frame As Byte
    Public last_frame As Byte
    Public act_frame As Byte
    Public MULTI_DAQ As Boolean
    Public MULTI_BRK As Boolean
    Public RAM_SIZE As Byte
    Public TotalNoFrames As Integer
    Public ActFrameNo As Byte
    Public IdleTime As Integer
    ''' <summary>
    ''' ShowStatus divides this by 100 in the real-time and live-time modes and shows it unscaled in
    ''' the count modes.
    ''' </summary>
    Public PresetActFrame As UInteger
    Public deadtime As Byte
    Public rate_intgr As Byte
    Public max_hv As Integer
    Public max_pwm As Double
    Public info_text As String
    Public fsel_mode As Byte
    Public daq_saved As Boolean
    Public save_typ As Byte
    Public open_typ As Integer
    Public dat_path As String
    Public dat_name As String
    Public file_ext As String

#End Region

    Public ref_data() As Integer
    Public RefData_xmax As Integer
    Public RefData_ymax As Integer
    Public RefData_sum As Double

    Public mouse_action As Integer

    Private lbl_mark1 As Control
    Private lbl_mark2 As Control
    Private lbl_mark3 As Control
    Private lbl_mark4 As Control

End Module
