' Handles the main MDI window's startup, toolbar and menu clicks, resizing and two periodic timers
' for a data-acquisition display. On Shown, the INI file is read, the device state is checked and
' the app is reconfigured, and only then are both timers started. The handlers share global flags:
' WIN_FLG, DAT_FLG, DAQ_FLG and daq_status describe the application and acquisition state.
' Handlers that change data or layout set PLOT_FLG. The next Timer_Refresh tick then redraws the
' child graphs and clears the flag. Dialog and calculation handlers usually stop Timer_Refresh
' while they run and restart it afterwards, so no redraw happens in between.
Imports System.IO
Imports System.Threading
Imports Jungo.usb_lib
Partial Public Class MdiMain
    Inherits System.Windows.Forms.Form

#Region "               INITIALIZATION ROUTINES "
    ' Global Parameters to be read out of INI_File
    Private Sub Get_INI_Parameter(ByVal my_path_name As String)

        ' Every parameter is read inside one Try. If a read or a CByte/CUInt conversion throws,
        ' the Catch shows the message and all assignments after that point are skipped, so those
        ' globals keep their earlier values.
        Try
            ' Any nonzero INI value switches the multiplexer on. The same comparison is used for
            ' the HV module on the next line.
            MUX_FLG = (Get_ini_Para(my_path_name, 1, "APPLICATION", "Multiplexer", 0, -1) <> 0)
            HVM_FLG = (Get_ini_Para(my_path_name, 1, "APPLICATION", "HV-Module", 0, -1) <> 0)
            save_typ = CByte(Get_ini_Para(my_path_name, 1, "APPLICATION", "savemode", 16, 0))
            StopMode = CByte(Get_ini_Para(my_path_name, 1, "APPLICATION", "StopMode", 16, 0))
            StopTime = CUInt(Get_ini_Para(my_path_name, 1, "APPLICATION", "StopTime", 9999999, 1))
            EgyStopCts = CUInt(Get_ini_Para(my_path_name, 1, "APPLICATION", "stopcounts", MAX_COUNTS, 0))
            ' The same key read with index 1 and 2 fills the energy and the position stop counts.
            ' MAX_COUNTS is UInt32.MaxValue, so CUInt never overflows at that bound.
            PosStopCts = CUInt(Get_ini_Para(my_path_name, 2, "APPLICATION", "stopcounts", MAX_COUNTS, 0))

            ' These three values are reset here rather than read from the file, so each new
            ' parameter load starts with an unsaved-data state.
            daq_saved = False                                       ' just make sure...
            deadtime = 28                                           ' default
            rate_intgr = 10

            ' The bin counts are used below and in MeasurementSettings as powers of two: the bin
            ' command code is computed from their base-2 logarithm.
            EgyBins = Get_ini_Para(my_path_name, 1, "APPLICATION", "EGY_Bins", 8192, 16)
            PosBins = Get_ini_Para(my_path_name, 1, "APPLICATION", "POS_Bins", 8192, 16)

            ' egy_discr(0) = dummy
            egy_discr(1) = Get_ini_Para(my_path_name, 1, "APPLICATION", "Disc_Lims1", 8192, 1)
            egy_discr(2) = Get_ini_Para(my_path_name, 2, "APPLICATION", "Disc_Lims1", 8192, 1)


            ' Without the multiplexer only the first input is used. Its second discriminator pair
            ' is not read, and mux_psd2_active is forced to 0, so every later check on it is
            ' skipped.
            If MUX_FLG Then
                ' 1 = MUX input1 active, 2 = MUX input2 active, 3 = both active
                mux_psd1_active = Get_ini_Para(my_path_name, 1, "APPLICATION", "MUX_Time", &HFF&, 0)
                mux_psd2_active = Get_ini_Para(my_path_name, 2, "APPLICATION", "MUX_Time", &HFF&, 0)
                ' if MUX, there are 4-discriminators and the other 2 have to be read...
                egy_discr(3) = Get_ini_Para(my_path_name, 1, "APPLICATION", "Disc_Lims2", 8192, 1)
                egy_discr(4) = Get_ini_Para(my_path_name, 2, "APPLICATION", "Disc_Lims2", 8192, 1)
            Else
                ' psd_active = &HFF we have only PSD1 
                mux_psd1_active = Get_ini_Para(my_path_name, 1, "APPLICATION", "MUX_Time", &HFF&, 0)
                mux_psd2_active = 0
            End If

        Catch ex As Exception
            If ex.InnerException IsNot Nothing Then
                MsgBox(ex.InnerException.Message.ToString, MsgBoxStyle.Exclamation, " Get INI-Parameter")
            Else
                MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, " Get INI-Parameter")
            End If
        End Try

    End Sub


#End Region

#Region "               PERIODIC TIMER EVENT "
    '
    Private Sub Timer_Refresh_Tick( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles Timer_Refresh.Tick

        '  Update only if AppFlag: WIN_FLG is set -the application is ready for that- 
        If WIN_FLG Then
            ' RefreshAndPlotData runs on every tick while the windows exist. The redraw below runs
            ' only when some other code has set PLOT_FLG since the last tick.
            Call RefreshAndPlotData()
            ' we have to refresh if necessary, i.e. if data or new calc have been computed
            If PLOT_FLG Then
                '  Update windows if DAT=Repeat mode or if Done in one-single-shot-mode.
                If DAT_FLG Or Not DAQ_FLG Then
                    ' Whole-window redraw is used when acquisition is stopped or in repeat mode.
                    ' During a running single-shot acquisition only the plots and X scales are
                    ' updated, which costs less.
                    ReDrawAll()
                Else
                    ' The loop counter is a Byte, so this loop relies on the graphs array having
                    ' no more than 256 entries.
                    Dim n, dtyp As Byte
                    ' it's a running measurement
                    For n = 0 To CByte(UBound(graphs))
                        dtyp = child_property(n).data_typ
                        ' don't waste procesor time with refresh of windows minimized...
                        If graphs(n).WindowState <> FormWindowState.Minimized And dtyp > 0 Then
                            Call Plot_Child_Only(n)
                            Call Draw_X_Scale(n)
                        End If
                    Next
                End If
                ' PLOT_FLG is cleared only after drawing, so a request raised during the draw is
                ' taken on a later tick.
                PLOT_FLG = False
            End If
        Else
            ' seach for device every "Timer_Refresh.Interval" seconds
            ReadDAQPara()
        End If

        ' Times, rate and HV values are refreshed on every tick, whether or not the windows are
        ' ready.
        Call RefreshTimesRateHVC()

    End Sub

#End Region

#Region "               POP_UP WINDOWS "
    ' Sub Routine to Check Discriminator and DAQ-Settings
    Private Sub MeasurementSettings()
        ' Applies the measurement dialog's settings. When the energy or position bin count
        ' changed, it sends the new bin code to the detector(s), rescales the marker limits and
        ' rebuilds the affected child windows. The acquisition is then restarted.
        Dim child_no As Byte
        Dim old_egybins, old_posbins As Integer
        Dim reply As Boolean
        Dim cmd_lsb As String

        ' Both counts are saved before the dialog because DAQ_Settings may change EgyBins and
        ' PosBins directly. The comparisons below detect a change against these copies.
        old_egybins = EgyBins
        old_posbins = PosBins

        DAQ_Settings.ShowDialog()

        ' if not saved, then ask for saving...
        If Not daq_saved Then
            ' reply starts as False. Only a True from Check4Save takes the apply path. In every
            ' other case the Else branch reloads the settings through Get_DAQ_Settings.
            reply = Check4Save("Start New Measurement")
        End If

        If reply = True Then                                                        ' YES
            If psd_changed Then
                Child_ON_OFF()   ' close active child windows after saving...
            End If
            If EgyBins <> old_egybins Then
                ' change Number of Channels by user = Energy Bins for Discriminator

                ' PSD-1 Changes of marker limits: We have to change Lower and Upper Limit,  
                ' preset in case app has been started with Number Of Channels = 8192
                child_property(1).lo_limit = CInt(child_property(1).lo_limit / CDbl(old_egybins) * MAX_BINS)
                ' The limits are first scaled from the old bin count to MAX_BINS, then (below)
                ' from MAX_BINS to the new count. The net factor is EgyBins/old_egybins, for
                ' example lo_limit 100 with 1024 → 2048 bins becomes 200, apart from CInt rounding
                ' at each step.
                child_property(1).up_limit = CInt(child_property(1).up_limit / CDbl(old_egybins) * MAX_BINS)

                ' now we can change the bins 
                cmd_lsb = SEL_DET1                             ' get LO-Discr-Limit
                ' A detector is selected first, then the bin command is sent with its code. The
                ' same two-step order is repeated for the second detector in MUX mode.
                Call USB_Ctrl_Trans(cmd_lsb, "")
                ' The code is 14 minus log2(EgyBins) as a two-digit hex string. For example, 4096
                ' bins gives 14−12 = 2, sent as "02".
                Dim bin_typ As String = Hex(CByte(14 - (Math.Log(EgyBins) / Math.Log(2)))).PadLeft(2, "0")
                cmd_lsb = "400430CF01FE01"
                Call USB_Ctrl_Trans(cmd_lsb, bin_typ)

                ' calculate lower and upper limit corresponding to EgyBins ....
                child_property(1).lo_limit = CInt(child_property(1).lo_limit / MAX_BINS * EgyBins)
                ' Limits are kept in a valid range after the rescale. For example, lo_limit 0 is
                ' raised to 1; lo 3 with up 3 makes up 13.
                If child_property(1).lo_limit < 1 Then child_property(1).lo_limit = 1
                child_property(1).up_limit = CInt(child_property(1).up_limit / MAX_BINS * EgyBins)
                If child_property(1).up_limit <= child_property(1).lo_limit Then child_property(1).up_limit = child_property(1).lo_limit + 10

                If MUX_FLG Then
                    ' PSD-1 Changes of marker limits: We have to change Lower and Upper Limit,  
                    ' preset in case app has been started with Number Of Channels = 8192
                    child_property(3).lo_limit = CInt(child_property(3).lo_limit / CDbl(old_egybins) * MAX_BINS)
                    child_property(3).up_limit = CInt(child_property(3).up_limit / CDbl(old_egybins) * MAX_BINS)
                    ' we have to take care in case of MUX-Operation...
                    cmd_lsb = SEL_DET2                             ' get LO-Discr-Limit
                    Call USB_Ctrl_Trans(cmd_lsb, "")
                    bin_typ = Hex(CByte(14 - (Math.Log(EgyBins) / Math.Log(2)))).PadLeft(2, "0")
                    cmd_lsb = "400430CF01FE01"
                    Call USB_Ctrl_Trans(cmd_lsb, bin_typ)
                    ' calculate lower and upper limit corresponding to EgyBins ....
                    child_property(3).lo_limit = CInt(child_property(3).lo_limit / MAX_BINS * EgyBins)
                    If child_property(3).lo_limit < 1 Then child_property(3).lo_limit = 1
                    child_property(3).up_limit = CInt(child_property(3).up_limit / MAX_BINS * EgyBins)
                    If child_property(3).up_limit <= child_property(3).lo_limit Then child_property(3).up_limit = child_property(3).lo_limit + 10
                End If

                ' The raw-data windows are reinitialised before the children are reopened, so the
                ' new windows are built with the new bin count.
                Call InitRawDataWin()

                ' Any open child showing energy data from input 1 (data_typ 1), with Zoom_Idx
                ' below MAX_WIN_IDX, is closed. A fresh one is opened through Child_Change(1).
                ' Input 2 (data_typ 3) is handled the same way below.
                If mux_psd1_active > 0 Then
                    For child_no = 1 To CByte(UBound(child_property))
                        If child_property(child_no).Zoom_Idx < MAX_WIN_IDX Then
                            If child_property(child_no).data_typ = 1 Then
                                ' remove doc-child in such a case
                                graphs(child_no).Close()
                            End If
                        End If
                    Next
                    ' open doc-child
                    Call Child_Change(1)
                End If
                If mux_psd2_active > 0 Then
                    For child_no = 1 To CByte(UBound(child_property))
                        If child_property(child_no).Zoom_Idx < MAX_WIN_IDX Then
                            If child_property(child_no).data_typ = 3 Then
                                ' remove doc-child in such a case
                                graphs(child_no).Close()
                            End If
                        End If
                    Next
                    ' 3 = data-display via doc-child
                    Call Child_Change(3)
                End If

            End If

            If PosBins <> old_posbins Then
                ' change Number of Channels by user = Energy Bins for PulseShape Discriminator
                ' now we can change the bins 
                cmd_lsb = SEL_DET1                             ' get LO-Discr-Limit
                Call USB_Ctrl_Trans(cmd_lsb, "")
                ' Position bins use 16 minus log2(PosBins). For example, 1024 bins gives 16−10 =
                ' 6, sent as "06". Marker limits are not rescaled for this case.
                Dim bin_typ As String = Hex(CByte(16 - (Math.Log(PosBins) / Math.Log(2)))).PadLeft(2, "0")
                cmd_lsb = "400430CF02FD01"
                Call USB_Ctrl_Trans(cmd_lsb, bin_typ)
                If MUX_FLG Then
                    cmd_lsb = SEL_DET2                             ' get LO-Discr-Limit
                    Call USB_Ctrl_Trans(cmd_lsb, "")
                    bin_typ = Hex(CByte(16 - (Math.Log(PosBins) / Math.Log(2)))).PadLeft(2, "0")
                    cmd_lsb = "400430CF02FD01"
                    Call USB_Ctrl_Trans(cmd_lsb, bin_typ)
                End If

                Call InitRawDataWin()

                ' The same close-and-reopen pattern as for energy, for position data_typ 2 (input
                ' 1) and 4 (input 2).
                If mux_psd1_active > 0 Then
                    For child_no = 1 To CByte(UBound(child_property))
                        If child_property(child_no).Zoom_Idx < MAX_WIN_IDX Then
                            If child_property(child_no).data_typ = 2 Then
                                ' remove doc-child in such a case
                                graphs(child_no).Close()
                            End If
                        End If
                    Next
                    ' open doc-child
                    Call Child_Change(2)
                End If
                If mux_psd2_active > 0 Then
                    For child_no = 1 To CByte(UBound(child_property))
                        If child_property(child_no).Zoom_Idx < MAX_WIN_IDX Then
                            If child_property(child_no).data_typ = 4 Then
                                ' remove doc-child in such a case
                                graphs(child_no).Close()
                            End If
                        End If
                    Next
                    ' 4 = data-display via doc-child
                    Call Child_Change(4)
                End If

            End If

            ' it's a new measuement-start
            Call DAQ_Restart()

            ' The redraw only happens once the child windows exist, so a settings change before
            ' windows are ready only restarts acquisition.
            If WIN_FLG Then
                Call ReDrawAll()
            End If


        Else    ' No... do not change anything

            ' 1. restore old discr-limit-values - values left just in case in EventCtrl - if not saved
            Call Get_DAQ_Settings()
            ' 2. avoid double-change if just save filename or so has been changed ...
            psd_changed = False

        End If

    End Sub

#End Region

#Region "               DATA COLLECTION AND FILE HANDLING SUB-ROUTINES "
    ' Sub Routine to Control MDIChild Screen
    Private Sub Timer_Clock_Tick( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles Timer_Clock.Tick
        ' Runs the status-bar clock and the acquisition time counters. It also replots the marker
        ' window while acquisition is idle.
        Dim temp_wind As Byte = &HFF

        Try
            ' With no child active, temp_wind stays &HFF, which is no marker window.
            If ActiveMdiChild IsNot Nothing Then temp_wind = ActiveMdiChild.Tag
            ' Date and time are shown in the current culture's short-date and long-time formats.
            TSS_lbl_date.Text = Now.ToShortDateString()
            TSS_lbl_time.Text = Now.ToLongTimeString()
            If Not DEV_FLG Then
                ' Bit 0 of daq_status marks a running acquisition. Each active input's RealTime
                ' gains 100 per tick while no device is flagged.
                If daq_status And &H1 Then
                    If mux_psd1_active > 0 Then RealTime(0) += 100
                    If mux_psd2_active > 0 Then RealTime(1) += 100
                End If
            End If
            ' The marker window is replotted only when it is the active child and acquisition bit
            ' 0 is clear. With no active child, temp_wind stays &HFF and does not match.
            If mrk_windx = temp_wind And (daq_status And &H1) = 0 Then
                Call Plot_Child_Data(temp_wind)
            End If
        Catch ex As Exception
        End Try

    End Sub
    '

    ' Sub Routine to Open Raw-Data File(s)
    Private Sub OpenRawData()

        ' The mode is set before the dialog opens so that File_Select knows it is an open
        ' operation. The toolbar button stays checked while the modal dialog is up.
        fsel_mode = OPEN_DAQ
        TSB_Open.Checked = True

        File_Select.ShowDialog()

        TSB_Open.CheckState = CheckState.Unchecked
        ' After the dialog, focus goes to the graph with the highest index.
        graphs(UBound(graphs)).Focus()

    End Sub

    Private Sub TSB_DAQStart_Click( _
     ByVal sender As System.Object, _
     ByVal e As System.EventArgs _
      ) Handles TSB_DAQStart.Click



        ' A daq_status of 2 resumes an interrupted acquisition. Otherwise a fresh start or a
        ' restart is chosen by DAQ_FLG. Only the restart path turns the refresh timer back on
        ' here.
        If daq_status = 2 Then
            Call DAQ_Continue()
        Else
            If DAQ_FLG = False Then
                ' reset all status-flags for defined daq-start
                Call DAQ_Start()
            Else
                Call DAQ_Restart()
                Timer_Refresh.Enabled = True
            End If
        End If

    End Sub

    Private Sub TSB_DAQPause_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSB_DAQPause.Click

        ' enable start/stop
        TSB_DAQPause.Enabled = False
        ' Pause and Start are toggled so that only one of them can be clicked at a time. Repeat
        ' enables Pause the same way.
        TSB_DAQStart.Enabled = True
        Call DAQ_Break()

    End Sub
    '
    Private Sub TSB_DAQRepeat_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
     ) Handles TSB_DAQRepeat.Click

        TSB_DAQPause.Enabled = True
        TSB_DAQRepeat.Enabled = False
        Call DAQ_Repeat()

    End Sub


    ''' <summary>
    ''' The three Y-scale buttons (this one and the two below) do nothing until WIN_FLG shows the
    ''' windows are ready.
    ''' </summary>
    Private Sub TSB_Inc_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles TSB_Inc.Click
        ' LIN/LOG mode modifies Ydata
        If WIN_FLG Then
            Call Y_ScaleIncrement()
        End If


    End Sub

    Private Sub TSB_Dec_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles TSB_Dec.Click

        ' LIN/LOG mode modifies Ydata
        If WIN_FLG Then
            Call Y_ScaleDecrement()
        End If

    End Sub

    Private Sub TSB_Auto_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles TSB_Auto.Click

        ' LIN/LOG mode modifies Ydata
        If WIN_FLG Then
            Call Y_ScaleAutomatic()
        End If

    End Sub

    ''' <summary>
    ''' Picks the save mode from the active child. Windows with dynamic data get the
    ''' acquisition-save dialog. Window 0 gets the calculation-sheet save. Any other window only
    ''' gets a message.
    ''' </summary>
    Private Sub SaveFile()

        Dim temp_wind As Byte

        ' The active child's Tag is its index into child_property and graphs.
        temp_wind = ActiveMdiChild.Tag
        If child_property(temp_wind).Dyn_Flg Then
            ' if raw-data or calculated data exists => select file and save =mode 2
            fsel_mode = SAVE_DAQ
            TSB_Save.Checked = True
            File_Select.ShowDialog()
        Else
            If temp_wind = 0 Then
                ' save of operation sheet
                fsel_mode = SAVE_CLC
                TSB_Save.Checked = True
                File_Select.Show()             'otherwise no file_box_is shown !
            Else
                MsgBox("Do not save same data type again!" + vbNewLine + _
                "Click on the corresponding Data-Window for activation.", _
                MsgBoxStyle.Information, " Warning Save")
            End If
        End If
        ' The button is unchecked at once. For the modeless window-0 dialog this happens while the
        ' dialog is still open.
        TSB_Save.Checked = False

        ' A redraw is requested and the refresh timer restarted, so the next tick repaints the
        ' windows.
        PLOT_FLG = True
        Timer_Refresh.Enabled = True

    End Sub


#End Region

#Region "               WINDOW SIZING HANDLERS "

    Private Sub MdiMain_Resize(ByVal sender As System.Object, _
ByVal e As System.EventArgs) Handles Me.Resize

        ' Children are arranged when the main window is maximized. MDIMaximized remembers this so
        ' that only the first return to Normal re-arranges them again.
        If Me.WindowState = FormWindowState.Maximized Then
            ArrangeAll()
            MDIMaximized = True
        End If

        If MDIMaximized And Me.WindowState = FormWindowState.Normal Then
            MDIMaximized = False
            ArrangeAll()
        End If

    End Sub

    Private Sub MdiMain_ResizeBegin(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles Me.ResizeBegin

        ' Refresh ticks are suspended during a drag-resize to avoid redrawing on each intermediate
        ' size. ResizeEnd turns them back on.
        Timer_Refresh.Enabled = False

    End Sub
    ' at the end we have to resize and reorganize coordinates
    Private Sub MdiMain_ResizeEnd(ByVal sender As System.Object, _
ByVal e As System.EventArgs) Handles Me.ResizeEnd

        ' With auto-arrange on, the children are laid out again. Otherwise they are only redrawn
        ' when the data is static (repeat mode with windows, or acquisition stopped).
        If TSM_WinAutoArrange.Checked Then
            ArrangeAll()
        Else
            If (WIN_FLG = True And DAT_FLG = True) Or (DAQ_FLG = False) Then
                Call ReDrawAll()
            End If
        End If

        Timer_Refresh.Enabled = True

    End Sub

    Private Sub MdiMain_RightToLeftLayoutChanged(ByVal sender As System.Object, _
ByVal e As System.EventArgs) Handles Me.RightToLeftLayoutChanged

    End Sub

#End Region

#Region "               CONTROL ROUTINES "

    ' DEFAULT CONTROL ROUTINE 
    Private Sub MdiMain_Shown( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles Me.Shown
        ' Startup order matters. The INI file must exist, then startup values are read, the device
        ' or file parameters are loaded, the app is reconfigured, and only then are the timers
        ' enabled.
        Dim ini_file_name As String = Nothing

        ' needed for working with Usb-Callback-Functions CommandCallback and PipeCallback
        Control.CheckForIllegalCrossThreadCalls = False

        ' define INI-filename ...
        ini_file_name = ini_path + "Phoenix.ini"

        ' Without the INI file, the message is shown and End terminates the process at once.
        If Not File.Exists(ini_file_name) Then
            Beep()
            MsgBox("Phoenix.ini not found!" + vbNewLine + _
            "Expected file in directory:" + vbNewLine + _
            UCase(ini_path) + vbNewLine + _
            "Program will terminate here !", _
            MsgBoxStyle.Critical, _
            " Initialization Error")
            End
        End If
        ' read INI-File...
        Call Get_INI_StartUp(ini_file_name)

        ' DEV_FLG here reflects the state after Get_INI_StartUp. With a device, the firmware
        ' string is read and the device-dependent menu entries are enabled. Without one, the
        ' measurement parameters come from the INI file through Get_INI_Parameter.
        If DEV_FLG Then
            Call Get_FW_String()
            TSS_lbl_USB.Text = " USB Attached"
            ' now definitly Usb Attached ...
            TSM_Set_HV.Enabled = True
            TSM_Set_Measurement.Enabled = True
            TSB_Set_Measurement.Enabled = True
            TSM_Set_FWUpdate.Enabled = True
            TSM_Set_HWReset.Enabled = True
        Else
            Get_INI_Parameter(ini_file_name)
        End If

        ' In normal operation, this is the single place where we re-configure the application !
        ReConfig_App()

        ' Both timers start only after configuration, so their ticks never see a half-initialised
        ' state.
        Timer_Clock.Enabled = True
        Timer_Refresh.Enabled = True

        AppRunning_FLG = True

    End Sub


#End Region

#Region "               CHILD WINDOW ACTIVATION"

    Private Sub TSB_LIN_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSB_LIN.Click

        ' LIN/LOG mode modifies Ydata
        If WIN_FLG Then
            Call Y_ScaleLinear()
        End If

    End Sub

    Private Sub TSB_LOG_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSB_LOG.Click

        ' LIN/LOG mode modifies Ydata
        If WIN_FLG Then
            Call Y_ScaleLOG()
        End If

    End Sub
    ''' <summary>
    ''' Toggles marker display on the active child. flg is the new state and is mirrored to both the
    ''' menu item and the toolbar button.
    ''' </summary>
    Private Sub Set_Marker()
        Dim flg As Boolean
        Dim temp_wind As Byte

        flg = Not TSM_Disp_Markers.Checked
        temp_wind = ActiveMdiChild.Tag
        TSM_Disp_Markers.Checked = flg
        TSB_Marker.Checked = flg

        ' reset the position only, if we add the marks..
        If flg Then
            ' Marker_Select runs before Marker_Init, and only when markers are being switched on.
            Call Marker_Select(mark_idx, temp_wind)

        End If

        Call Marker_Init(flg, temp_wind)

        If flg Then
            ' mrk_windx records the marker window and is checked by Timer_Clock_Tick. MAX_WIN_IDX
            ' is used as "no marker window" when markers are turned off.
            mrk_windx = temp_wind
            ' The marker is shown at once only while hom_windx holds MAX_WIN_IDX.
            If hom_windx = MAX_WIN_IDX Then
                Call Marker_Show(temp_wind)
            End If
        Else
            mrk_windx = MAX_WIN_IDX
        End If
        Call ShowStatus()

        ' Dynamic-data windows are refreshed through RefreshDynamic, and only when their data is
        ' static. Other windows are simply replotted.
        If child_property(temp_wind).Dyn_Flg Then
            ' if we have stored data, the plot-image will be changed upon deletion of marker...
            If Not DAQ_FLG Or DAT_FLG Then
                Call RefreshDynamic()
            End If
        Else
            Call Plot_Child_Only(temp_wind)
        End If

    End Sub

#End Region

#Region "               DAQ MULTI-STOP"

    Private Sub TSB_MultiStop_Click( _
       ByVal sender As Object, _
       ByVal e As System.EventArgs _
    ) Handles TSB_MultiStop.Click

        Call Multi_DAQ_Stop()

    End Sub


    Private Sub TSB_Restart_Click( _
       ByVal sender As Object, _
       ByVal e As System.EventArgs _
    ) Handles TSB_Restart.Click

        Call DAQ_Restart()
        Call ShowStatus()
        ' The redraw condition matches the one in MdiMain_ResizeEnd: repeat mode with windows
        ' ready, or acquisition stopped.
        If (WIN_FLG = True And DAT_FLG = True) Or (DAQ_FLG = False) Then
            Call ReDrawAll()
        End If

        Timer_Refresh.Enabled = True

    End Sub

#End Region

#Region "               DISCRIMINATOR LIMITS"
    Private Sub TSB_SetDisc_Click( _
       ByVal sender As Object, _
       ByVal e As System.EventArgs _
    ) Handles TSB_SetDisc.Click

        ' The discriminator limits are applied, then the acquisition is restarted so that it
        ' counts with the new limits.
        Call Discr_Limits(10)

        Call DAQ_Restart()
        Call ShowStatus()
        ' The data is replotted immediately only when it is not being acquired continuously in
        ' single-shot mode. Otherwise the refresh timer handles it.
        If DAT_FLG Or Not DAQ_FLG Then
            Call RefreshAndPlotData()
        End If

        Timer_Refresh.Enabled = True

    End Sub

    Private Sub TSB_EscDisc_Click( _
     ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles TSB_EscDisc.Click

        ' Discr_Limits(ESC) runs only while mouse_action is SET_LIM.
        If mouse_action = SET_LIM Then
            Call Discr_Limits(ESC)
        End If

        Call ShowStatus()
        Timer_Refresh.Enabled = True

    End Sub

#End Region

#Region "               FILE HANDLING SUB-ROUTINES "

    ' Event Routine to Save File
    Private Sub TSM_FileSaveAs_Click( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_FileSaveAs.Click, TSB_Save.Click

        Call SaveFile()

    End Sub
    '
    ' Event Routine to Print Graph
    Private Sub TSM_FilePrint_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_FilePrint.Click, TSB_Print.Click
        Me.Cursor = Cursors.WaitCursor
        Printing.ShowDialog(Me)
        Me.Cursor = Cursors.Default

    End Sub

    ' Event Routine to Exit
    Private Sub TSM_FileExit_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_FileExit.Click, TSB_Exit.Click

        ' With unsaved data, No keeps the program open so that they can be saved.
        If Not Check4Save("Exit Phoenix") Then Exit Sub
        ' The refresh timer is stopped before Close so that no tick runs against windows that are
        ' being torn down.
        Timer_Refresh.Enabled = False

        Me.Close()

    End Sub


#End Region

#Region "               MENU CALL ITEMS FOR CALCULATIONS"

    ''' <summary>
    ''' Calculation menu entries follow one pattern. They do nothing without windows, stop
    ''' refreshing, open their dialog only if Contents_Check returns True, then resume refreshing.
    ''' </summary>
    Private Sub TSM_SimpleMath_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_SimpleMath.Click

        If Not WIN_FLG Then Exit Sub
        Timer_Refresh.Enabled = False

        If Contents_Check() Then GenCalc.ShowDialog()
        Timer_Refresh.Enabled = True

    End Sub

    Private Sub TSM_Smoothing_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_Smoothing.Click

        If Not WIN_FLG Then Exit Sub
        Timer_Refresh.Enabled = False
        If Contents_Check() Then Smooth.ShowDialog()
        Timer_Refresh.Enabled = True

    End Sub

    Private Sub TSM_DifferentiateSmooth_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_DifferentiateSmooth.Click

        If Not WIN_FLG Then Exit Sub
        Timer_Refresh.Enabled = False

        If Contents_Check() Then CalcDiff.ShowDialog()
        Timer_Refresh.Enabled = True

    End Sub

    Private Sub TSM_Differentiate_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_Differentiate.Click

        If Not WIN_FLG Then Exit Sub
        Timer_Refresh.Enabled = False
        ' Unlike the other entries, this one runs Diff_Calc directly instead of opening a dialog.
        If Contents_Check() Then Diff_Calc()
        Timer_Refresh.Enabled = True

    End Sub

    Private Sub TSM_Indexing_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_Indexing.Click

        Dim temp_wind As Byte

        If Not WIN_FLG Then Exit Sub

        ' so far this works only for SAXS-Date from PSD-1
        temp_wind = ActiveMdiChild.Tag
        Timer_Refresh.Enabled = False
        ' Only data_typ 2 windows are accepted, and a marker must be on. For window 0, Check4Save
        ' is offered but its answer does not stop the calculation.
        If child_property(temp_wind).data_typ = 2 Then

            If temp_wind = 0 Then
                Call Check4Save("Start Calculation")
            End If
            If TSM_Disp_Markers.Checked = True Then
                Indexing.ShowDialog(Me)
            Else
                MsgBox("Assign a marker on a certain peak prior to this calculation!", _
                MsgBoxStyle.Exclamation, " Invalid Parameter")
            End If

        Else
            MsgBox("This calculation is only possible for Small-Angle X-ray Scatttering (SAXS) data!", _
            MsgBoxStyle.Exclamation, " Invalid Data Type")
        End If
        Timer_Refresh.Enabled = True


    End Sub

    Private Sub TSM_PeakFinder_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_PeakFinder.Click

        If Not WIN_FLG Then Exit Sub
        Timer_Refresh.Enabled = False
        If Contents_Check() Then Calc_PeakF.ShowDialog()
        Timer_Refresh.Enabled = True

    End Sub

    Private Sub TSM_ConvoluteACFCCF_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_ConvoluteACFCCF.Click

        If Not WIN_FLG Then Exit Sub
        Timer_Refresh.Enabled = False
        If Contents_Check() Then CalcCorr.ShowDialog()
        Timer_Refresh.Enabled = True

    End Sub

    Private Sub TSM_FourierFFTIFFT_Click( _
     ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_FourierFFTIFFT.Click

        If Not WIN_FLG Then Exit Sub
        Timer_Refresh.Enabled = False
        If Contents_Check() Then Calc_FFTs.ShowDialog()
        Timer_Refresh.Enabled = True

    End Sub

#End Region

#Region "               MENU ITEMS FOR LAYOUT "

    Private Sub TSM_WinCascade_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_WinCascade.Click, TSB_Cascade.Click

        ' The menu items and toolbar buttons are kept in step, with exactly one layout checked in
        ' each group. PLOT_FLG then makes the next tick repaint the rearranged children.
        TSM_WinHorizontal.CheckState = CheckState.Unchecked
        TSM_WinVertical.CheckState = CheckState.Unchecked
        TSM_WinCascade.CheckState = CheckState.Checked

        TSB_TileVert.CheckState = CheckState.Unchecked
        TSB_TileHor.CheckState = CheckState.Unchecked
        TSB_Cascade.CheckState = CheckState.Checked

        LayoutMdi(MdiLayout.Cascade)
        PLOT_FLG = True

    End Sub

    Private Sub TSM_WinHorizontal_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    )   Handles TSM_WinHorizontal.Click, TSB_TileHor.Click

        TSM_WinCascade.CheckState = CheckState.Unchecked
        TSM_WinVertical.CheckState = CheckState.Unchecked
        TSM_WinHorizontal.CheckState = CheckState.Checked

        TSB_Cascade.CheckState = CheckState.Unchecked
        TSB_TileVert.CheckState = CheckState.Unchecked
        TSB_TileHor.CheckState = CheckState.Checked

        LayoutMdi(MdiLayout.TileHorizontal)
        PLOT_FLG = True

    End Sub

    Private Sub TSM_WinVertical_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_WinVertical.Click, TSB_TileVert.Click

        TSM_WinHorizontal.CheckState = CheckState.Unchecked
        TSM_WinCascade.CheckState = CheckState.Unchecked
        TSM_WinVertical.CheckState = CheckState.Checked

        TSB_Cascade.CheckState = CheckState.Unchecked
        TSB_TileHor.CheckState = CheckState.Unchecked
        TSB_TileVert.CheckState = CheckState.Checked

        LayoutMdi(MdiLayout.TileVertical)
        PLOT_FLG = True
    End Sub

    Private Sub TSM_WinAutoArrange_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_WinAutoArrange.Click

        ' The check state is toggled in code. Switching auto-arrange on arranges the children at
        ' once; MdiMain_ResizeEnd reads this state later.
        If TSM_WinAutoArrange.Checked Then
            TSM_WinAutoArrange.CheckState = CheckState.Unchecked
        Else
            TSM_WinAutoArrange.CheckState = CheckState.Checked
            ArrangeAll()
        End If
    End Sub

#End Region

#Region "                   MENU ITEMS FOR DISPLAY "

#Region "               MENU ITEMS FOR DISPLAY "

    Private Sub TSM_ShowEnergy_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_ShowEnergy.Click

        ' A child is initialised only if it has no data type yet and its input is active. Setting
        ' data_typ afterwards keeps a second click from initialising it again. Children 3 and 4
        ' exist only with the multiplexer.
        If child_property(1).data_typ = 0 And mux_psd1_active > 0 Then
            Call Child_Init(1)
            Call Show_ChildInfo(1)
            child_property(1).data_typ = 1
        End If
        If MUX_FLG Then
            If child_property(3).data_typ = 0 And mux_psd2_active > 0 Then
                Call Child_Init(3)
                Call Show_ChildInfo(3)
                child_property(3).data_typ = 3
            End If
        End If
        ' The menu entry is disabled after one use. PLOT_FLG is set only in repeat mode, so the
        ' new windows are painted on the next tick.
        TSM_ShowEnergy.Enabled = False
        If DAT_FLG Then PLOT_FLG = True
        Timer_Refresh.Enabled = True

    End Sub

    Private Sub TSM_ShowPosition_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_ShowPosition.Click

        If child_property(2).data_typ = 0 And mux_psd1_active > 0 Then
            Call Child_Init(2)
            Call Show_ChildInfo(2)
            child_property(2).data_typ = 2
        End If
        If MUX_FLG Then
            If child_property(4).data_typ = 0 And mux_psd2_active > 0 Then
                Call Child_Init(4)
                Call Show_ChildInfo(4)
                child_property(4).data_typ = 4
            End If
        End If
        TSM_ShowPosition.Enabled = False
        If DAT_FLG Then PLOT_FLG = True
        Timer_Refresh.Enabled = True

    End Sub
#End Region

#End Region

#Region "               MENU ITEMS FOR HELP "

    Private Sub TSM_HelpAbout_Click(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles TSM_HelpAbout.Click, TSB_Help.Click

        ' The windows are repainted after the modal About box closes, if they exist.
        About.ShowDialog(Me)
        If WIN_FLG Then Call ReDrawAll()

    End Sub

    Private Sub TSM_EMailToSupport_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles TSM_EMailToSupport.Click

        ' A mailto URI is passed to the shell, which opens the default mail client with the
        ' subject filled in.
        System.Diagnostics.Process.Start("mailto: support@vendor.example?subject=Support on Phoenix-Application software needed!")

    End Sub
#End Region

#Region "                   FIT LINE "
    Private Sub TSM_FitLinearLine_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
    ) Handles TSM_FitLinearLine.Click

        ' Checked selects a linear fit and resets the other operations. Unchecked clears the fit,
        ' repaints the fit window and restores its saved Dyn_Flg.
        If TSM_FitLinearLine.Checked Then
            type_of_fit = 1     ' 1 = linear function; 2 = Gaussian
            Call Uncheck_Items() ' perform a reset of all other operations ....
        Else
            type_of_fit = 0
            If fit_windx < MAX_WIN_IDX Then
                graphs(fit_windx).PB_Plot.Refresh()
                child_property(fit_windx).Dyn_Flg = Fit_Dyn_FLG
            End If
            ' MAX_WIN_IDX marks that no window holds a fit. This is why the refresh above is
            ' guarded by fit_windx < MAX_WIN_IDX.
            fit_windx = MAX_WIN_IDX   '  set again to invlaid child_window ....
            PLOT_FLG = True
        End If

    End Sub

#End Region
End Class
