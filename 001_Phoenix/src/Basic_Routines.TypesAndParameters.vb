' Declares the types and constants shared by the spectra and DAQ code, plus two routines that read
' device registers and store the decoded values in module-level state. Each query sends a hex
' command string to USB_Ctrl_Trans. The expected reply length is the command's last byte
' (characters 13–14) times two, since each byte comes back as two hex characters. A reply is
' decoded only when its length matches; otherwise a message box reports it and the previous value
' is kept. Get_HW_Parameter sets MUX_FLG, which Get_DAQ_Settings reads, so the hardware query must
' run first.
Option Strict Off
Option Explicit On


Partial Module Basic_Routines

    ''' <summary>
    ''' Per-window display state. As a structure it is copied on assignment, but its array fields
    ''' clr_data and marker start as Nothing and are shared between copies by reference.
    ''' </summary>
    Public Structure ChildStatus
        Dim clr_data As Integer()
        Dim lo_limit As Integer
        Dim up_limit As Integer
        Dim calc_mode As Integer
        Dim Log_Flg As Boolean
        Dim Dyn_Flg As Boolean
        Dim min_chan As Integer
        Dim max_chan As Integer
        Dim max_y As Double
        Dim min_y As Double
        Dim sum_cts As Double
        Dim auto_Y As Byte
        Dim manu_Y As Byte
        ''' <summary>
        ''' Starts as Nothing like clr_data; it must be allocated before any element is written.
        ''' </summary>
        Dim marker As Integer()
        Dim title As String
        '>>>> pulse height detector-status variables <<<<'
        Dim Zoom_Idx As Byte
        Dim data_typ As Byte
    End Structure

    ''' <summary>
    ''' The numeric values pair energy and position for two channels (1/2 and 3/4), with 0 meaning
    ''' no DAQ mode.
    ''' </summary>
    Public Enum daq_num_enum As Byte
        no_daq_mode = 0
        cha1_egy = 1
        cha1_pos = 2
        cha3_egy = 3
        cha3_pos = 4
    End Enum

    ''' <summary>
    ''' Units of the marker labels (mark_mode), as Marker_Show converts them.
    ''' </summary>
    Public Enum Marker_Text
        channel = 0
        Q_value = 1
        chord_dist = 2
        x_dist = 3
        angle = 4
        energy = 5
        energy_nm = 6
        angle_mR = 7
    End Enum

    Public Enum Det_Typ As Byte
        Plot_Window = 0
    End Enum

    ''' <summary>
    ''' Multiple-DAQ states in which the spectra are fetched with the 400121DE request.
    ''' </summary>
    Public Enum Daq_State As Byte
        a_DAQ = 18
        b_DAQ = 20
        Inject = 24
    End Enum

    Public Enum Detector As Byte
        Energy_CH1 = 1
        POS_CH1 = 2
        Energy_CH2 = 3
    End Enum

    Public Enum PenStyle
        PS_SOLID = 0
    End Enum

    ''' <summary>
    ''' Channel codes 1 to 4, stored as Byte like the register values they are compared with.
    ''' </summary>
    Public Const CHN_PHA As Byte = 1
    Public Const CHN_POS As Byte = 2
    Public Const CHN_DT1 As Byte = 3
    Public Const CHN_DT2 As Byte = 4
    ''' <summary>
    ''' The largest index a single byte can hold, matching first_frame and last_frame, which are
    ''' each decoded from one byte of the multi-frame register.
    ''' </summary>
    Public Const MAX_FRAMES As Integer = 255

    ''' <summary>
    ''' Reads six hardware registers in a fixed order and sets the LT_FREQ_FLG, deadtime, max_hv,
    ''' max_pwm, RAM_SIZE, MUX_FLG, HVM_FLG, rate_intgr, HVC_FLG and Ext_RM_Select globals. A
    ''' non-hex reply raises inside Convert, which skips all remaining queries and clears DEV_FLG.
    ''' </summary>
    Public Sub Get_HW_Parameter()

        '>>> get hardware version and features
        Dim temp_str As String = String.Empty
        Dim temp_byte As Byte
        Dim temp_int As Integer

        Try
            Const GET_CLOCK_CONFIG = "C00332CD02FD01"                       'CC= Read Clock_Conf_Reg:
            temp_str = USB_Ctrl_Trans(GET_CLOCK_CONFIG, Nothing)          'A: [3],[4] = "RD"-cmd    |    B: [5],[6] = out_reg_03,out_reg_04    |    C: [7],[8] = ep_in    |    D: [9],[10]=n_of_bytes to request

            'calculate number of signs of data response [A]    
            temp_byte = Convert.ToByte(Mid$(GET_CLOCK_CONFIG, 13, 2), 16) * 2      'return value      |       number of bytes requested    |    number of chars per byte requestd

            ' GET_CLOCK_CONFIG ends in 01, so a 2-character reply is expected. The flag is the
            ' lowest bit of its second character (the low nibble).
            If temp_str.Length = temp_byte Then
                '           [ frequency of local data transfer clock  |  RESERVED ]
                LT_FREQ_FLG = (Convert.ToByte(Mid$(temp_str, 2, 1), 16) And 1)
            Else
                MsgBox("Invalid Hardware Parameter" & vbCrLf & _
                               "Clock Configuration Byte." & vbCrLf & _
                               "Received echo " & temp_str, MsgBoxStyle.Exclamation, " Parameter Error")
            End If

            Const GET_SYS_DEADTIME = "C00333CC01FE01"
            temp_str = USB_Ctrl_Trans(GET_SYS_DEADTIME, String.Empty)
            temp_byte = Convert.ToByte(Mid$(GET_SYS_DEADTIME, 13, 2), 16) * 2
            If temp_str.Length = temp_byte Then
                temp_byte = Convert.ToByte(temp_str, 16)
            End If
            ' A reply of another length keeps the expected length 2 in temp_byte.
            If temp_str.Length = 2 And temp_byte > 0 Then
                ' Zero is rejected as a dead-time, so deadtime keeps its previous value and a
                ' message is shown instead.
                deadtime = temp_byte
            Else
                MsgBox("Invalid Hardware Parameter" & vbCrLf & _
                                 "System Dead-Time." & vbCrLf & _
                                 "Received echo " & temp_str, MsgBoxStyle.Exclamation, " Parameter Error")
            End If

            Const GET_PWM_STEPS = "C00332CD01FE05"
            temp_str = USB_Ctrl_Trans(GET_PWM_STEPS, String.Empty)
            temp_byte = Convert.ToByte(Mid$(GET_PWM_STEPS, 13, 2), 16) * 2
            ' GET_PWM_STEPS ends in 05, so a 10-character reply is expected. Characters 1–4 hold
            ' the step word, 5–6 the HV byte, 7–8 the feature nibble and 9–10 the rate integrator.
            If temp_str.Length = temp_byte Then
                '       [ 0xFFFF - pwm-steps [4]  |  maximal high-voltage  |  RAM_SIZE flag [1]  |  PSD MUX extension flag  |  High voltage modul [1] ]
                'calculate max. possible PWM value
                temp_int = &HFFFF - Convert.ToInt32(Mid$(temp_str, 1, 4), 16)
                ' Example: a step word of F000 gives FFFF − F000 = 0FFF, which is 4095 steps. A
                ' word of FFFF gives zero, which is reported, and later blocks the division for
                ' max_pwm.
                If temp_int = 0 Then
                    MsgBox("Invalid Hardware Parameter" & vbCrLf & _
                                     "PWM-Steps" & vbCrLf & _
                                     "Received echo " & temp_str, MsgBoxStyle.Exclamation, " Parameter Error")
                End If

                'calculate max HV-value
                temp_byte = Convert.ToByte(Mid$(temp_str, 5, 2), 16)    '(1h(0Dh)/1h(0Dh)-FFh(FFh))*100 = n*100 [V]
                ' Only HV bytes 31 to 60 decimal are accepted. For example, 28 hex (40) gives
                ' max_hv = 4000.
                If temp_byte > 30 And temp_byte < 61 Then               'example:  4096 Pulses * 30h(30d) = 30*100 = 3000 Volts
                    max_hv = temp_byte * 100
                    ' max_hv divided by the step count. For example, 4000 / 4095 with the numbers
                    ' above. It is skipped when the step count is zero, so max_pwm then keeps its
                    ' old value.
                    If temp_int <> 0 Then max_pwm = max_hv / temp_int
                Else
                    MsgBox("Invalid Hardware Parameter" & vbCrLf & _
                                     "HV-Module max. value" & vbCrLf & _
                                     "Received echo " & temp_str, MsgBoxStyle.Exclamation, " Parameter Error")
                End If

                'calculate RAM_SIZE flag - [ 000:RAM_SIZE flg1 | 00:RAM_SIZE flg0 | 0:MUX_PSD-flag | 0:HVM-flag ]
                temp_byte = Convert.ToByte(Mid$(temp_str, 7, 2), 16)
                ' Only the low nibble carries flags. The upper nibble is discarded before
                ' checking.
                temp_byte = temp_byte And &HF
                'check if essential features are available
                If temp_byte < &HF Then
                    ' A nibble of F (all four bits set) is rejected. Example: B hex = 1011 gives
                    ' RAM_SIZE = 8/4 = 2, MUX_FLG = True and HVM_FLG = 1.
                    RAM_SIZE = ((temp_byte And 12) / 4)
                    ' Bit 1 becomes a Boolean by comparing the shifted value with zero.
                    MUX_FLG = Not ((temp_byte And 2) / 2) = 0
                    HVM_FLG = temp_byte And 1
                    MdiMain.TSM_Set_HV.Visible = HVM_FLG
                Else
                    MsgBox("Invalid Hardware Parameter" & vbCrLf & _
                                     "RAM-Size|MUX-Flag|HV-Module Flag." & vbCrLf & _
                                     "Received echo " & temp_str, MsgBoxStyle.Exclamation, " Parameter Error")
                End If

                'calculate RATE-integrator
                temp_byte = Convert.ToByte(Mid$(temp_str, 9, 2), 16)
                ' A Byte can never exceed 255, so in effect only zero is refused here.
                If temp_byte > 0 And temp_byte < 256 Then
                    rate_intgr = temp_byte
                Else
                    MsgBox("Invalid Hardware Parameter" & vbCrLf & _
                                     "RATE-Integrator cannot be zero!" & vbCrLf & _
                                     "Received echo " & temp_str, MsgBoxStyle.Exclamation, " Parameter Error")
                End If
            End If

            Const GET_HVC_FLG = "C003708F01FE01"                        'CC= Read High-Voltage-Control Reg:
            temp_str = USB_Ctrl_Trans(GET_HVC_FLG, String.Empty)
            temp_byte = Convert.ToByte(Mid$(GET_HVC_FLG, 13, 2), 16) * 2
            ' If the length does not match, temp_byte still holds the expected count 2, so the
            ' Else branch below reports the echo.
            If temp_str.Length = temp_byte Then
                temp_byte = Convert.ToByte(temp_str, 16)
            End If
            ' Only 0 and 1 are valid. On any other value HVC_FLG is left unchanged, and the menu
            ' check below still mirrors it.
            If temp_byte = 0 Then
                HVC_FLG = False
            ElseIf temp_byte = 1 Then
                HVC_FLG = True
            Else
                MsgBox("Invalid Hardware Parameter" & vbCrLf & _
                             "High-Voltage-Control Flag." & vbCrLf & _
                             "Received echo " & temp_str, MsgBoxStyle.Exclamation, " Parameter Error")

            End If
            MdiMain.TSM_Set_HighVoltCtrl.Checked = HVC_FLG

            Const GET_EXT_RM_SELECT = "C00342BD01FE01"                        'CC= Read External RD Module Select Reg:
            temp_str = USB_Ctrl_Trans(GET_EXT_RM_SELECT, Nothing)
            temp_byte = Convert.ToByte(Mid$(GET_EXT_RM_SELECT, 13, 2), 16) * 2
            ' Only the second reply character (the low nibble) holds the module-select bits. On a
            ' bad reply the selection is reset to 0 rather than kept.
            If temp_str.Length = temp_byte Then
                '           [ 00;0:ext_rd_module3 | 0:ext_rd_module2 | 0:ext_rd_module1 | 0:ext_rd_module0  ]
                Ext_RM_Select = Convert.ToByte(Mid$(temp_str, 2, 1), 16)

            Else
                Ext_RM_Select = 0
                MsgBox("Invalid Hardware Parameter" & vbCrLf & _
                             "Invalid external Rate-Meter settings." & vbCrLf & _
                             "Received echo " & temp_str, MsgBoxStyle.Exclamation, " Parameter Error")

            End If

        Catch ex As Exception
            MsgBox("Invalid Hardware Parameter" & vbCrLf & _
                             ex.Message & vbCrLf, MsgBoxStyle.Exclamation, " Exceptional Error")
            ' Clearing DEV_FLG marks the device as unusable after any conversion or transfer
            ' exception, including one partway through the sequence.
            DEV_FLG = False
        End Try


    End Sub

    ''' <summary>
    ''' Reads the acquisition configuration into globals. Each register that replies with the wrong
    ''' length keeps its previous global value. MUX_FLG must already be set by Get_HW_Parameter.
    ''' </summary>
    Public Sub Get_DAQ_Settings()

        Dim temp_str As String
        Dim temp_byte As Byte
        Dim temp_int As Integer
        ' daq_type starts at 0. It stays 0 when the mode register is unreadable or equals 10 hex,
        ' and save_typ is then left untouched.
        Dim daq_type As Byte

        Try
            Const GET_DAQ_NO = "C00351AE01FE01"                               'CC= Read number of DAQ repetitions:
            temp_str = USB_Ctrl_Trans(GET_DAQ_NO, String.Empty)             'A: [3],[4] = "RD"-cmd     |    ep_in    |    n_of_bytes to request
            temp_byte = Convert.ToByte(Mid$(GET_DAQ_NO, 13, 2), 16) * 2
            If temp_str.Length = temp_byte Then
                repeat_no = Convert.ToByte(temp_str, 16)
            End If

            Const GET_MCA_RES = "C00340BF01FE01"                              'CC= Read MCA_RES-Register:       
            temp_str = USB_Ctrl_Trans(GET_MCA_RES, String.Empty)            'A: [3],[4] = "RD"-cmd    |   ep_in    |    n_of_bytes to request
            temp_byte = Convert.ToByte(Mid$(GET_MCA_RES, 13, 2), 16) * 2
            If temp_str.Length = temp_byte Then
                temp_byte = Convert.ToByte(Mid$(temp_str, 2, 1), 16)
                ' The low nibble n from 2 to 5 gives 2^(14−n) energy bins: 2 → 4096, 5 → 512. Any
                ' other value falls back to 2.
                If temp_byte > 1 And temp_byte < 6 Then
                    EgyBins = Math.Pow(2, 14 - temp_byte)
                Else
                    EgyBins = 2
                End If
                temp_byte = Convert.ToByte(Mid$(temp_str, 1, 1), 16)
                ' The high nibble n from 4 to 7 gives 2^(16−n) position bins: 4 → 4096, 7 → 512.
                ' Any other value falls back to 4.
                If temp_byte > 3 And temp_byte < 8 Then
                    PosBins = Math.Pow(2, 16 - temp_byte)
                Else
                    PosBins = 4
                End If
            End If
            If MUX_FLG Then
                Const GET_MUX_ACTIVE = "C00350AF01FE02"                           'CC= Read active PSD signals :
                temp_str = USB_Ctrl_Trans(GET_MUX_ACTIVE, String.Empty)         'A: [3],[4] = "RD"-cmd    |   ep_in_H    |    ep_in_L   |    n_of_bytes to request
                temp_byte = Convert.ToByte(Mid$(GET_MUX_ACTIVE, 13, 2), 16) * 2
                If temp_str.Length = temp_byte Then
                    ' Four hex characters are parsed as Int16, so words of 8000 hex and up become
                    ' negative. The masks still extract the high and low bytes correctly. Example:
                    ' 0301 gives psd1 = 3 and psd2 = 1.
                    temp_int = Convert.ToInt16(temp_str, 16)
                    mux_psd1_active = ((temp_int And &HFF00) / 256)
                    mux_psd2_active = temp_int And &HFF
                End If
            Else
                ' Without the multiplexer extension, only the first PSD is treated as active.
                mux_psd1_active = 1
                mux_psd2_active = 0
            End If


            Const GET_TRIG_MODE = "C00352AD01FE01"                            'CC= Read MCA Trig_Mode-register settings:
            temp_str = USB_Ctrl_Trans(GET_TRIG_MODE, String.Empty)             'A: [3],[4] = "RD"-cmd;  |    ep_in    |    n_of_bytes to request
            temp_byte = Convert.ToByte(Mid$(GET_TRIG_MODE, 13, 2), 16) * 2
            If temp_str.Length = temp_byte Then
                TrigMode = Convert.ToByte(temp_str, 16)
            End If

            Const DAQ_MOD_SET = "C003639C01FE01"                             'CC= Read short range measurment configuration reg.:
            temp_str = USB_Ctrl_Trans(DAQ_MOD_SET, String.Empty)           'A: [3],[4] = "RD"-cmd    |    ep_in    |    n_of_bytes to request
            temp_byte = Convert.ToByte(Mid$(DAQ_MOD_SET, 13, 2), 16) * 2
            If temp_str.Length = temp_byte Then
                temp_byte = Convert.ToByte(temp_str, 16)
                ' Bits 7–5 give daq_type, bit 4 gives daq_saved and bits 2–0 give StopMode, while
                ' bit 3 is ignored. Example: 55 hex gives type 2, saved True and StopMode 5.
                If temp_byte <> &H10 Then '0001 XXXX - MEASURMENT_SETTINGS_REG
                    daq_type = CByte((temp_byte And &HE0) / 32)         'Getting HIGH_3-Bit value: &B 111 0 0000
                    daq_saved = Not ((temp_byte And &H10) / 16) = 0     'Getting state of bit4: &B 000 1 0000
                    StopMode = temp_byte And &H7                        'Getting state of bit2- bit0 : &B 00000 111
                End If
            End If
            ' save_typ is only replaced by a nonzero type read from the device.
            If save_typ <> daq_type Then
                If daq_type > 0 Then save_typ = daq_type
            End If

            Const GET_DAQ_TIME = "C003609F01FE03"                             'CC= Read MCA measurement time register:
            temp_str = USB_Ctrl_Trans(GET_DAQ_TIME, String.Empty)           'A: [3],[4] = "RD"-cmd    |    ep_in    |    n_of_bytes to request
            temp_byte = Convert.ToByte(Mid$(GET_DAQ_TIME, 13, 2), 16) * 2
            If temp_str.Length = temp_byte Then
                ' Six hex characters (3 bytes) are parsed, so the value stays below 2^24.
                StopTime = Convert.ToUInt32(temp_str, 16)
            End If

            Const GET_DAQ_EPS = "C003619E01FE04"                              'CC= Read MCA Event Stop Value
            temp_str = USB_Ctrl_Trans(GET_DAQ_EPS, String.Empty)            'A: [3],[4] = "RD"-cmd    |   ep_in     |    n_of_bytes to request
            temp_byte = Convert.ToByte(Mid$(GET_DAQ_EPS, 13, 2), 16) * 2
            If temp_str.Length = temp_byte Then
                ' Eight hex characters (4 bytes) are parsed. The same width is used for PosStopCts
                ' below.
                EgyStopCts = Convert.ToInt64(temp_str, 16)
            End If

            Const GET_DAQ_PPS = "C003629D01FE04"                              'CC= Read MCA Position Stop Value
            temp_str = USB_Ctrl_Trans(GET_DAQ_PPS, String.Empty)            'A: [3],[4] = "RD"-cmd    |   ep_in     |    n_of_bytes to request
            temp_byte = Convert.ToByte(Mid$(GET_DAQ_PPS, 13, 2), 16) * 2
            If temp_str.Length = temp_byte Then
                PosStopCts = Convert.ToInt64(temp_str, 16)
            End If

            temp_str = USB_Ctrl_Trans(GET_DAQ_STAT, String.Empty)           'A: [3],[4] = "RD"-cmd    |    ep_in    |    n_of_bytes to request
            temp_byte = Convert.ToByte(Mid$(GET_DAQ_STAT, 13, 2), 16) * 2
            ' On a wrong-length reply, temp_byte still holds the expected character count, and
            ' that count is what the Select below tests.
            If temp_str.Length = temp_byte Then
                temp_byte = Convert.ToByte(temp_str, 16)
            End If
            ' Odd status codes 5 to 13 mean a multi-frame acquisition. Only then is the frame
            ' range read, and on a bad reply first_frame and last_frame keep their previous
            ' values.
            Select Case temp_byte
                Case 5, 7, 9, 11, 13
                    MULTI_DAQ = True
                    Const GET_MULTI_STAT = "C00353AC01FE02"                       'CC= Read multi-frame register:
                    temp_str = USB_Ctrl_Trans(GET_MULTI_STAT, String.Empty)     'A: [3],[4] = "RD"-cmd    |    ep_in_H    |    ep_in_L   |    n_of_bytes to request
                    temp_byte = Convert.ToByte(Mid$(GET_MULTI_STAT, 13, 2), 16) * 2
                    If temp_str.Length = temp_byte Then
                        ' The high byte is the first frame and the low byte the last. Example:
                        ' 0210 gives frames 2 to 16.
                        temp_int = Convert.ToInt16(temp_str, 16)
                        first_frame = ((temp_int And &HFF00) / 256)
                        last_frame = temp_int And &HFF
                    End If
                Case Else
                    MULTI_DAQ = False
            End Select

        Catch ex As Exception
            MsgBox("Invalid DAQ Parameter" & vbCrLf & _
                             ex.Message & vbCrLf, MsgBoxStyle.Exclamation, " Exceptional Error")
            DEV_FLG = False
        End Try

    End Sub

End Module
