Imports GaldaRo

''' <summary>
''' GaldaRo's firmware download, print and Tests menu from Main_Cfg with the simulated board.
''' </summary>
<Collection("UI")>
Public Class GaldaRoToolsTests

    ''' <summary>
    ''' Sends a raw command to the simulated board through USB_Ctrl_Trans and returns its reply, so
    ''' a test can read the board's state without going through the program's windows.
    ''' </summary>
    Private Shared Function Board(ByVal cmd As String) As String
        Return USB_Ctrl_Trans(cmd, Nothing)
    End Function

    ''' <summary>
    ''' An Intel-HEX firmware file of n data bytes whose last two bytes, last one first, are the
    ''' firmware string fw (type digit and three version digits).
    ''' </summary>
    Private Shared Function FirmwareFile(ByVal n As Integer, ByVal fw As String) As String
        ' Bytes 0 to n-3 get a repeating pattern of i Mod 251, so byte 251 starts again at 0; the
        ' last two bytes hold the firmware string.
        Dim data(n - 1) As Byte
        For i = 0 To n - 3
            data(i) = CByte(i Mod 251)
        Next
        ' For fw "5123", data(n-1) is 0x51 and data(n-2) is 0x23; fw must hold at least four hex
        ' digits.
        data(n - 1) = Convert.ToByte(fw.Substring(0, 2), 16)
        data(n - 2) = Convert.ToByte(fw.Substring(2, 2), 16)
        Dim lines As New List(Of String)
        ' Each data record carries up to 16 bytes at its start address; for n = 1000 that gives 62
        ' full records and a last one of 8 bytes at 03E0.
        For a = 0 To n - 1 Step 16
            Dim cnt = Math.Min(16, n - a)
            Dim line = ":" & Hex(cnt).PadLeft(2, "0"c) & Hex(a).PadLeft(4, "0"c) & "00"
            For k = 0 To cnt - 1
                line &= Hex(data(a + k)).PadLeft(2, "0"c)
            Next
            lines.Add(line & "00")
        Next
        ' The end-of-file record closes the file after the data records.
        lines.Add(":00000001FF")
        ' A fresh GUID in the name gives each call its own temp file; each test deletes its file
        ' before closing the app.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "galdaro_" & Guid.NewGuid().ToString("N") & ".h86")
        IO.File.WriteAllLines(path, lines)
        Return path
    End Function

    <Fact>
    Public Sub Firmware_download_gives_the_board_the_new_version()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   ' Keeps the type digit and adds one to the three hex version digits, so "5123"
                   ' becomes "5124" and "50FF" becomes "5100".
                   Dim newer = Mid(FW_String, 1, 1) & Hex(CInt("&H" & Mid(FW_String, 2, 3)) + 1).PadLeft(3, "0"c)
                   Dim path = FirmwareFile(1000, newer)
                   GaldaRoApp.AnswerFile(main.OpenFileDlg, path)
                   GaldaRoApp.AnswerLogin()
                   main.TSM_Tools_FWUpdate.PerformClick()
                   ' Right after the click the status reads finished while the menu is still
                   ' disabled; the wait below covers the re-enable and the new FW_String.
                   Assert.Equal("Firmware-Update successfully finished", main.TSS_lbl_info.Text)
                   Assert.False(main.MenuStrip1.Enabled)
                   ' Waits up to 6000 ms for the menu to come back and FW_String to equal the new
                   ' version; on failure the message shows both current values.
                   Assert.True(Ui.Pump(6000, Function() main.MenuStrip1.Enabled AndAlso FW_String = newer), FW_String & " " & main.TSS_lbl_info.Text)
                   ' Reads the version straight from the board, so the check does not rest only on
                   ' the program's own variable.
                   Assert.Equal(newer, Board("C00331CE01FE02"))
                   Assert.Empty(Ui.Boxes)
                   IO.File.Delete(path)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub A_firmware_file_of_another_type_is_refused_when_declined()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   Dim fw = FW_String
                   ' Swaps the type digit, "5" to "4" and anything else to "5", and keeps the
                   ' version, so the type always differs from the board's.
                   Dim path = FirmwareFile(200, If(Mid(fw, 1, 1) = "5", "4", "5") & Mid(fw, 2, 3))
                   GaldaRoApp.AnswerFile(main.OpenFileDlg, path)
                   ' No declines the type warning; Finally puts OK back even if the click throws,
                   ' so later boxes are not declined.
                   Ui.Answer = DialogResult.No
                   Try
                       main.TSM_Tools_FWUpdate.PerformClick()
                   Finally
                       Ui.Answer = DialogResult.OK
                   End Try
                   Assert.Single(Ui.Boxes)
                   Assert.Contains("Different type of Firmware!", Ui.Boxes(0))
                   ' After the decline the board still reports the firmware it had before.
                   Assert.Equal(fw, Board("C00331CE01FE02"))
                   Assert.True(main.MenuStrip1.Enabled)
                   IO.File.Delete(path)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Print_shows_the_configuration_page_and_reports_a_missing_printer()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   main.TSM_FilePrint.PerformClick()
                   Dim prn = Application.OpenForms.OfType(Of GaldaRo.Printing)().Single()
                   Dim text = String.Join(vbLf, prn.cfg_lines)
                   Assert.Contains("SER_NO=" & Serial_No, text)
                   Assert.Contains("FW_REV=" & FW_String, text)
                   Assert.Contains("LIFE_CORRECTION=" & main.HSC_deadtime.Value, text)
                   Assert.Contains("HVM_MAXVAL=" & main.HSc_HVM_Max.Value, text)
                   ' The page shows the start counts times 100, so a value of 3 appears as
                   ' HVC_PARA=300.
                   Assert.Contains("HVC_PARA=" & main.HSC_StartCounts.Value * 100, text)
                   ' The page shown: its lines of text are inked.
                   Dim page = CType(prn.PB_Page.Image, System.Drawing.Bitmap)
                   ' Samples every second pixel inside an 80-pixel margin and down to row 600;
                   ' more than 200 dark pixels means text was drawn, and the page must be over 600
                   ' pixels tall.
                   Dim inked = 0
                   For x = 80 To page.Width - 80 Step 2
                       For y = 80 To 600 Step 2
                           If page.GetPixel(x, y).GetBrightness() < 0.5 Then inked += 1
                       Next
                   Next
                   Assert.True(inked > 200, inked.ToString)
                   ' Print prints directly; here, with no printer, it says so and the dialog stays open.
                   prn.cmd_print.PerformClick()
                   ' The single box is the missing-printer report, and the dialog stays visible
                   ' after it.
                   Assert.Single(Ui.Boxes)
                   Assert.True(prn.Visible)
                   prn.cmd_close.PerformClick()
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Memory_test_shows_the_serial_memory_and_its_serial_number()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   main.TSM_Test_MEM.PerformClick()
                   Dim mem = Application.OpenForms.OfType(Of GaldaRo.Memory)().Single()
                   Assert.Equal("Serial Memory: OK (0x11)", mem.lbl_state.Text)
                   Assert.Equal("Password: stored", mem.lbl_pwd.Text)
                   ' The label must end with characters 17 to 32 of the 32-character serial number
                   ' in four dash-separated groups of four.
                   Assert.EndsWith(Mid(Serial_No, 17, 4) & "-" & Mid(Serial_No, 21, 4) & "-" & Mid(Serial_No, 25, 4) & "-" & Mid(Serial_No, 29, 4), mem.lbl_serno.Text)
                   mem.cmd_close.PerformClick()
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub PWM_test_sets_a_value_and_reads_it_back()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   main.TSM_Test_PWM.PerformClick()
                   Dim pwm = Application.OpenForms.OfType(Of GaldaRo.PWM_Test)().Single()
                   pwm.rb_det2.Checked = True
                   pwm.nud_steps.Value = 1000
                   pwm.cmd_set.PerformClick()
                   ' 1000 steps show as 0xFC17, which is 0xFFFF minus 1000.
                   Assert.StartsWith("Present value: 0xFC17 = 1000 steps", pwm.lbl_actual.Text)
                   Assert.Equal("FC17", Board("C003718E02FD02"))
                   ' The other read still returns FFFF, the value for 0 steps.
                   Assert.Equal("FFFF", Board("C003718E01FE02"))
                   ' Setting 0 again leaves the simulated board, which keeps its state between
                   ' starts, as it was.
                   pwm.nud_steps.Value = 0
                   pwm.cmd_set.PerformClick()
                   pwm.cmd_close.PerformClick()
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub ADC_test_shows_the_rates_of_a_running_measurement()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   Board("400110EF01FE00")   ' start a measurement
                   ' Finally stops the measurement even when an assertion fails, because the board
                   ' keeps it for the next test.
                   Try
                       main.TSM_Test_ADC.PerformClick()
                       Dim adc = Application.OpenForms.OfType(Of GaldaRo.ADC_Test)().Single()
                       ' The window reads the rates each second.
                       Assert.True(Ui.Pump(2500, Function() CInt(adc.lbl_adc1.Text) > 0), adc.lbl_adc1.Text)
                       Assert.True(CInt(adc.lbl_egy1.Text) > 0, adc.lbl_egy1.Text)
                       adc.cmd_close.PerformClick()
                   Finally
                       Board("400110EF03FC00")   ' stop and clear it
                   End Try
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

End Class
