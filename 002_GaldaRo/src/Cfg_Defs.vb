''' <summary>
''' GaldaRo's own state beside Phoenix's shared module (Phoenix.Basic_Routines): the board's
''' password and firmware, and the parameters that Read_Para, Write_Para and the config files share.
''' </summary>
Module Cfg_Defs

    Public DEV_ERR As Boolean           ' firmware type not for this program (above 5)
    Public PWD_FLG As Boolean           ' logged in: the settings may be changed
    Public Cfg_SerNo As String = ""     ' serial number of the last loaded config file
    Public HW_Pwd As String             ' password held in the board's serial memory
    Public FW_String As String          ' firmware type and version, 4 hex digits
    Public HEX_FileName As String       ' firmware file to download
    Public discr_lims(3) As Integer     ' discriminator lo/hi of detector 1, then of detector 2
    Public pwr_egy_bins As Byte         ' energy bins = 2^(14 - pwr_egy_bins)
    Public pwr_pos_bins As Byte         ' position bins = 2^(16 - pwr_pos_bins)
    Public pwm_pfact As Integer         ' HVC proportional factor, thousandths
    Public pwm_ifact As Integer         ' HVC integral factor, thousandths
    Public HVM_Range As Integer         ' 65535 - number of PWM steps
    Public muxtime(2) As Integer        ' multiplexer times of detector 1 and 2
    Public RTC_Clock As Byte            ' RTC card present

    ''' <summary>
    ''' Writes a password (up to 16 characters) to the board's serial memory, one hex pair per
    ''' character padded with "00", as Get_SMEM_Status reads it back with Conv_hex2char.
    ''' </summary>
    Public Function Write_Pwd(ByVal pwd As String) As String
        Dim hex_pwd As String = String.Empty
        For Each c As Char In pwd
            hex_pwd &= Hex(Asc(c)).PadLeft(2, "0"c)
        Next
        Return USB_Ctrl_Trans("4004966901FE10", hex_pwd.PadRight(32, "0"c))
    End Function

End Module
