' Manages the main window's link to the USB acquisition hardware and the child windows that show
' its data. Attach and detach notifications arrive in UserDeviceAttach and UserDeviceDetach and
' are passed with Invoke to DeviceAttachGuiCb and DeviceDetachGuiCb, which enable or disable the
' hardware menu items and set DEV_FLG. A changed serial number leads to ReConfig_App. ReConfig_App
' closes the dynamic children and rebuilds them through Create_Children in a fixed order: size
' child_property, fill each window's limits and arrays, create the windows, then read
' discriminator limits from the device. Shared state lives in module-level flags and arrays such
' as DEV_FLG, MUX_FLG, child_property, graphs and raw_data.
Imports System.Threading
Imports Phoenix.Basic_Routines
Imports Phoenix.Math_Defs
Imports Jungo.usb_lib

Partial Public Class MdiMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Enabled together with MenuStrip once a matching device has been attached and its alternate
    ''' setting applied.
    ''' </summary>
    Private WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Private WithEvents MenuStrip As System.Windows.Forms.MenuStrip

#Region "Routines to manage the MDI environment / Controls in the parent Window"

    ''' <summary>
    ''' Decides whether a new calculation may start on the active child, whose index comes from its
    ''' Tag; True means the caller may go on.
    ''' </summary>
    Private Function Contents_Check() As Boolean
        Dim ndx As Byte = CByte(ActiveMdiChild.Tag)
        '---------------------------------------------------------------------------------
        If ndx > 0 And child_property(0).calc_mode > 0 Then
            ' Only asked when the active child is a data window (index above 0) and child 0
            ' already holds a calculation; answering Yes clears the counter and Calc_Table and
            ' returns at once, so the later checks are skipped.
            Select Case MsgBox("Actual Calculations will be lost!" & vbCrLf & _
                "Start new Calculation without saving Date?" & vbCrLf, MsgBoxStyle.YesNo _
                Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, " Save Data")
                Case MsgBoxResult.Yes : Calc_Counter = 0 : ReDim Calc_Table(32) : Return True
                Case MsgBoxResult.No : Return False
                Case MsgBoxResult.Cancel : Return False
            End Select
        End If
        '---------------------------------------------------------------------------------
        If child_property(ndx).max_y < 2 Then _
            MsgBox("Invalid content or zero-values!" & vbCrLf, MsgBoxStyle.Exclamation, " Invalid Data") : Return False
        '---------------------------------------------------------------------------------
        If Calc_Counter > MaxNoCalcs Then
            ' The test is strictly greater, so a counter equal to MaxNoCalcs still passes.
            MsgBox("No more than " & MaxNoCalcs.ToString & " calculations are allowed on the same data?!", MsgBoxStyle.Information, " Repetitive Calculations")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs on the form's thread through UserDeviceDetach and undoes DeviceAttachGuiCb: the refresh
    ''' timer stops, DEV_FLG and every bit of daq_status are cleared, and each hardware menu item is
    ''' disabled.
    ''' </summary>
    Private Sub DeviceDetachGuiCb(ByVal pDev As UsbDevice)
        Dim Pid As UShort = pDev.GetPid()
        Dim Vid As UShort = pDev.GetVid()
        If (Vid = VENDOR_ID And Pid = PRODUCT_ID) Then
            Timer_Refresh.Enabled = False
            DEV_FLG = False
            daq_status = 0  ' reset all status flags
            TSS_lbl_info.BackColor = Color.Red
            TSS_lbl_info.ForeColor = Color.White
            TSS_lbl_USB.Text = " USB detached"
            TSS_lbl_info.Text = "Running without Hardware! "
            TSM_Set_HV.Enabled = False
            TSM_Set_Measurement.Enabled = False
            TSB_Set_Measurement.Enabled = False
            TSM_Set_FWUpdate.Enabled = False
            TSM_Set_HWReset.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Sets channel range, zoom and data arrays for the acquisition windows: index 1 and 3 get
    ''' energy bins, 2 and 4 get position bins, and 3 and 4 only when MUX_FLG is set. child_property
    ''' must already be sized, which Create_Children does first.
    ''' </summary>
    Private Sub InitRawDataWin()
        '---------------------------------------------------------------------------
        '   Initialize the properties of the Data Acquisition Windows ...
        child_property(1).min_chan = 1 : child_property(1).max_chan = EgyBins
        child_property(1).Dyn_Flg = True : child_property(1).Zoom_Idx = MAX_WIN_IDX
        ' The arrays get an upper bound of EgyBins, so they hold EgyBins + 1 elements while
        ' channels run from 1 to EgyBins.
        ReDim raw_data(1)(EgyBins) : ReDim child_property(1).clr_data(EgyBins)
        child_property(2).min_chan = 1 : child_property(2).max_chan = PosBins
        child_property(2).Dyn_Flg = True : child_property(2).Zoom_Idx = MAX_WIN_IDX
        ReDim raw_data(2)(PosBins) : ReDim child_property(2).clr_data(PosBins)
        '   Initialize the properties of the Data Acquisition Windows ...
        If MUX_FLG Then
            child_property(3).min_chan = 1 : child_property(3).max_chan = EgyBins
            child_property(3).Dyn_Flg = True : child_property(3).Zoom_Idx = MAX_WIN_IDX
            ReDim raw_data(3)(EgyBins) : ReDim child_property(3).clr_data(EgyBins)
            child_property(4).min_chan = 1 : child_property(4).max_chan = PosBins
            child_property(4).Dyn_Flg = True : child_property(4).Zoom_Idx = MAX_WIN_IDX
            ReDim raw_data(4)(PosBins) : ReDim child_property(4).clr_data(PosBins)
        End If
    End Sub

    ''' <summary>
    ''' Reads the lower and upper energy discriminators from the device and scales them to bin
    ''' numbers for window 1, and for window 3 when MUX_FLG is set. Any failed read falls back to
    ''' the matching egy_discr entry.
    ''' </summary>
    Private Sub Get_Discr_Limits()
        Dim dev_resp As String
        ' Divisor from the 2^14 device scale to the window's bins: with EgyBins = 1024 it is 16,
        ' so a device value of 800 becomes bin 50.
        Dim eb As Byte = CByte(2 ^ 14 / EgyBins)
        Dim discr As Integer

        Try
            Dim ctrl_cmd As String = "C00341BE01FE02"
            dev_resp = USB_Ctrl_Trans(ctrl_cmd, String.Empty)
            ' Expected reply length in hex characters is twice the value of the two hex digits at
            ' position 13 of the command; here that gives 4, the same width Convert.ToInt16 reads
            ' as 16 bits.
            Dim reply_length As Byte = Convert.ToByte(Mid("C00341BE01FE02", 13, 2), 16) * 2
            If dev_resp.Length = reply_length Then
                discr = Convert.ToInt16(dev_resp, 16)
                child_property(1).lo_limit = CInt(discr / eb)
                ' A lower limit that scales to 0 is raised to 1, the first channel of the window.
                If (child_property(1).lo_limit = 0) Then child_property(1).lo_limit = 1
            Else
                child_property(1).lo_limit = egy_discr(1) ' DefEnergyDsLo det_1
            End If
            ctrl_cmd = "C00341BE02FD02"
            dev_resp = USB_Ctrl_Trans(ctrl_cmd, String.Empty)
            reply_length = Convert.ToByte(Mid("C00341BE02FD02", 13, 2), 16) * 2
            If dev_resp.Length = reply_length Then
                discr = Convert.ToInt16(dev_resp, 16)
                child_property(1).up_limit = CInt(discr / eb)
            Else
                child_property(1).up_limit = egy_discr(2) ' DefEnergyDsUp det_1
            End If
            If MUX_FLG Then
                ctrl_cmd = "C00341BE03FC02"
                dev_resp = USB_Ctrl_Trans(ctrl_cmd, String.Empty)
                reply_length = Convert.ToByte(Mid("C00341BE03FC02", 13, 2), 16) * 2
                If dev_resp.Length = reply_length Then
                    discr = Convert.ToInt16(dev_resp, 16)
                    child_property(3).lo_limit = CInt(discr / eb)
                    If (child_property(3).lo_limit = 0) Then child_property(3).lo_limit = 1
                Else
                    child_property(3).lo_limit = egy_discr(3) ' DefEnergyDsLo det_2
                End If
                ctrl_cmd = "C00341BE04FB02"
                dev_resp = USB_Ctrl_Trans(ctrl_cmd, String.Empty)
                reply_length = Convert.ToByte(Mid("C00341BE04FB02", 13, 2), 16) * 2
                If dev_resp.Length = reply_length Then
                    discr = Convert.ToInt16(dev_resp, 16)
                    child_property(3).up_limit = CInt(discr / eb)
                Else
                    child_property(3).up_limit = egy_discr(4) ' DefEnergyDsUp det_2
                End If
            End If
        Catch ex As Exception
            ' Any exception from a transfer ends the rest of the reads; limits already set stay,
            ' and the others keep what InitRawDataWin left.
            If ex.InnerException IsNot Nothing Then
                MsgBox(ex.InnerException.Message.ToString, MsgBoxStyle.Exclamation, "Get Discrimminators")
            Else
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Get Discrimminators")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the acquisition windows: a hidden child 0 stays open behind the others, then four
    ''' windows in multiplexer mode or two otherwise, each titled before Child_Init is called and
    ''' typed after it.
    ''' </summary>
    Private Sub CreateRawDataWin()
        '// Create the very first child to prevent the flicker effect;
        '// the invisible window remains in the background forever ...
        Child_Init(0) : graphs(0).Visible = False
        If MUX_FLG Then               ' Create 4 Data Acquisition Windows ...
            ' Preserve keeps graphs(0), the hidden child created just above.
            ReDim Preserve graphs(4)
            child_property(1).title = "Acquired Data: PSD1 Energy"
            Child_Init(1) : child_property(1).data_typ = 1
            child_property(2).title = "Acquired Data: PSD1 Position"
            Child_Init(2) : child_property(2).data_typ = 2
            child_property(3).title = "Acquired Data: PSD2 Energy"
            Child_Init(3) : child_property(3).data_typ = 3
            child_property(4).title = "Acquired Data: PSD2 Position"
            Child_Init(4) : child_property(4).data_typ = 4
        Else                          ' Create 2 Data Acquisition Windows ...
            ReDim Preserve graphs(2)
            child_property(1).title = "Acquired Data: Energy"
            Child_Init(1) : child_property(1).data_typ = 1
            child_property(2).title = "Acquired Data: Position"
            Child_Init(2) : child_property(2).data_typ = 2
        End If
        TSM_ShowEnergy.Enabled = False : TSM_ShowPosition.Enabled = False
    End Sub

    ''' <summary>
    ''' Rebuilds all data windows in the order their state depends on. ReDim without Preserve resets
    ''' every child_property entry, child 0 included. The discriminator read must follow
    ''' InitRawDataWin, or its limits would be cleared.
    ''' </summary>
    Private Sub Create_Children()
        If MUX_FLG Then ReDim child_property(4) Else ReDim child_property(2)
        InitRawDataWin()
        CreateRawDataWin()
        Get_Discr_Limits()
        If MUX_FLG Then Child_ON_OFF()
        ' Data is only refreshed when hardware is present and no acquisition is running.
        If DEV_FLG And Not DAQ_FLG Then RefreshAndPlotData()
    End Sub

    ''' <summary>
    ''' Invoke runs the attach callback on the form's thread and blocks until it returns;
    ''' notifications arriving while a device is already active are ignored.
    ''' </summary>
    Private Sub UserDeviceAttach(ByVal pDev As UsbDevice)
        If Not DEV_FLG Then
            Dim invoker As D_ATTACH_GUI_CALLBACK
            invoker = New D_ATTACH_GUI_CALLBACK(AddressOf DeviceAttachGuiCb)
            Me.Invoke(invoker, pDev)
        End If
    End Sub

    Private Sub DeviceAttachGuiCb(ByVal pDev As UsbDevice)
        Dim Pid As UShort = pDev.GetPid()
        Dim Vid As UShort = pDev.GetVid()
        Const Intf_No As UInteger = 0, Alt_Setting As UInteger = 1
        ' The alternate setting is changed before the vendor and product IDs are checked, so it is
        ' applied to any device that reports here.
        Dim iRet As UInteger = pDev.ChangeAlternateSetting(Intf_No, Alt_Setting)
        If (Vid = VENDOR_ID And Pid = PRODUCT_ID) Then  'This is our UsbDevice
            TSS_lbl_info.Text = pDev.DeviceDescription
            '-------------------------------------------------------------
            If iRet Then
                MsgBox(String.Format("Failed to change the device's setting to the one chosen: {0}", iRet.ToString), MsgBoxStyle.OkOnly)
                DEV_FLG = False
            Else
                DEV_FLG = True
                myUsbDev = pDev
                ' Pipe 0 of the device's list is used for control transfers and pipe 1 for bulk
                ' data.
                CtrlPipe = CType(CType(pDev.GetpPipesList(), ArrayList)(0), UsbPipe)
                DataPipe = CType(CType(pDev.GetpPipesList(), ArrayList)(1), UsbPipe)
                dwPipeNum = CType(CType(pDev.GetpPipesList(), ArrayList)(1), UsbPipe).GetPipeNum()
                MenuStrip.Enabled = True : ToolStrip.Enabled = True
                TSM_Set_HV.Enabled = True
                TSM_Set_Measurement.Enabled = True
                TSB_Set_Measurement.Enabled = True
                TSM_Set_FWUpdate.Enabled = True
                TSM_Set_HWReset.Enabled = True
                TSS_lbl_USB.Text = " USB attached"
                TSS_lbl_info.BackColor = SystemColors.Control
                TSS_lbl_info.ForeColor = SystemColors.ControlText
                TSS_lbl_info.Text = "Correct Device with Vendor-ID: " & "0x" & Hex(Vid).PadLeft(4, "0"c) & "; " & _
                                    "Product-ID: " & "0x" & Hex(Pid).PadLeft(4, "0"c)
                ' Pauses the form's thread half a second before the first status queries are sent.
                Thread.Sleep(500)
                '---------------------------------------------------------------------
                '   Check for empty file-system or different serial-numbers ...
                Get_SMEM_Status()
                '------------------------------------------------------------------
                Dim usb_resp As String : Dim ctrl_cmd As String = "C00343BC02FD10"
                usb_resp = USB_Ctrl_Trans(ctrl_cmd, String.Empty)
                ' Only a 32-character reply that is not the no-hardware message counts as a serial
                ' number; a new one reloads hardware parameters, reconfigures the running
                ' application and is then stored, so the same device does not trigger this again.
                If usb_resp <> USBMsg_NoHW And usb_resp.Length = 32 Then
                    If Serial_No <> usb_resp Then
                        Get_HW_Parameter()
                        If AppRunning_FLG Then
                            ReConfig_App()
                        End If
                        Serial_No = usb_resp
                    End If
                End If
                '------------------------------------------------------------------
            End If
            ' The refresh timer follows SMEM_OK, as left by Get_SMEM_Status, and only while the
            ' device is valid and the application is running.
            If DEV_FLG And AppRunning_FLG Then Timer_Refresh.Enabled = SMEM_OK
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Reapplies device settings to the whole interface: updates the external rate-meter selection,
    ''' reads DAQ settings, closes and recreates the data windows, and pulls the latest spectra when
    ''' acquisition is idle.
    ''' </summary>
    Private Sub ReConfig_App()
        Dim chld_nbr As Byte
        Dim graph_nbr As Integer
        Me.Cursor = Cursors.WaitCursor
        '------------------------------------------------------------------
        Select Case Ext_RM_Select
            ' Values other than 0 and 1 leave the menu checks and label as they were.
            Case 0                ' Selected Total-Rate RM
                TSM_ExtTotalRate.Checked = True : TSM_ExtPOSRate.Checked = False
                TSS_lbl_Ext.Text = "Ext. RM Is displaying Total-Rate"
            Case 1                ' Selected Position-Rate RM
                TSM_ExtPOSRate.Checked = True : TSM_ExtTotalRate.Checked = False
                TSS_lbl_Ext.Text = "Ext. RM Is displaying Position-Rate"
        End Select
        '-----------------------------------------------------------------------
        Get_DAQ_Settings()
        '------------------------------------------------------------------------
        '   Close all dynamicaly created child windows...
        For chld_nbr = 0 To UBound(child_property, 1)
            ' Windows must be closed here while the old Dyn_Flg values still exist, because
            ' Create_Children resets child_property.
            If child_property(chld_nbr).Dyn_Flg Then
                graphs(chld_nbr).Close()
            End If
        Next chld_nbr
        '-----------------------------------------------------------------------
        Init_RateHVDisp()
        Init_HVCDisp()
        Create_Children()
        TSB_TileHor.PerformClick()
        graphs(UBound(graphs, 1)).Focus()
        '-----------------------------------------------------------------------
        '   read the device's endpoint and show the latest data ...
        If (daq_status And 1) = 0 Then
            ' Runs only when bit 0 of daq_status is clear and Pwr_Mode is 0; each active
            ' detector's energy and position spectra are read into raw_data, detector 1 into 1 and
            ' 2, detector 2 into 3 and 4.
            For graph_nbr = 1 To CByte(UBound(graphs, 1))
                If Pwr_Mode = 0 Then
                    If mux_psd1_active > 0 Then Transfer_EGY1(raw_data(1))
                    If mux_psd2_active > 0 Then Transfer_EGY2(raw_data(3))
                    If mux_psd1_active > 0 Then Transfer_POS1(raw_data(2))
                    If mux_psd2_active > 0 Then Transfer_POS2(raw_data(4))
                End If
            Next graph_nbr
        End If
        '-----------------------------------------------------------------------
        ShowStatus()
        If TSM_Set_HighVoltCtrl.Checked Then
            lbl_HVC_Det1.Text = "HVC of Det.1 active" : lbl_HVC_Det2.Text = "HVC of Det.2 active"
        Else
            lbl_HVC_Det1.Text = "HVC of Det.1 inactive" : lbl_HVC_Det2.Text = "HVC of Det.2 inactive"
        End If
        ' With one detector active, the second time and loss labels are reused for that detector's
        ' live time and ADC usage; with neither active, the tooltips are left unchanged.
        If mux_psd1_active > 0 And mux_psd2_active > 0 Then
            lbl_Time1.ToolTipText = "Shows Real-Time of Detector 1 in seconds"
            lbl_Time2.ToolTipText = "Shows Real-Time of Detector 2 in seconds"
            lbl_Losses1.ToolTipText = "Shows Count-Losses of Detector 1 assuming Poisson-Statistics"
            lbl_Losses2.ToolTipText = "Shows Count-Losses of Detector 2 assuming Poisson-Statistics"
        ElseIf mux_psd1_active > 0 And mux_psd2_active = 0 Then
            lbl_Time1.ToolTipText = "Shows Real-Time of Detector 1 in seconds"
            lbl_Time2.ToolTipText = "Shows Live-Time of Detector 1 in seconds"
            lbl_Losses1.ToolTipText = "Shows Count-Losses of Detector 1 assuming Poisson-Statistics"
            lbl_Losses2.ToolTipText = "Shows degree of capacity utilization of ADC with Detector 1"
        ElseIf mux_psd2_active > 0 And mux_psd1_active = 0 Then
            lbl_Time1.ToolTipText = "Shows Real-Time of Detector 2 in seconds"
            lbl_Time2.ToolTipText = "Shows Live-Time of Detector 2 in seconds"
            lbl_Losses1.ToolTipText = "Shows Count-Losses of Detector 2 assuming Poisson-Statistics"
            lbl_Losses2.ToolTipText = "Shows degree of capacity utilization of ADC with Detector 2"
        End If
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub UserDeviceDetach(ByVal pDev As UsbDevice)
        ' Is compares object references, so only the device stored at attach time triggers the
        ' detach callback.
        If myUsbDev Is pDev Then
            Dim invoker As D_DETACH_GUI_CALLBACK
            invoker = New D_DETACH_GUI_CALLBACK(AddressOf DeviceDetachGuiCb)
            Me.Invoke(invoker, pDev)
        End If
    End Sub

#End Region

End Class
