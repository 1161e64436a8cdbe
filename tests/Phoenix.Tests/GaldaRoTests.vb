Imports GaldaRo

''' <summary>
''' GaldaRo's jobs from its window Main_Cfg with the simulated board (and without it): start,
''' passwords, receive and transfer, config files, serial number, resets, About, the controls'
''' labels and Exit.
''' </summary>
<Collection("UI")>
Public Class GaldaRoTests

    ''' <summary>Reads a register of the board as hex text.</summary>
    Private Shared Function Board(ByVal cmd As String) As String
        ' Sends a command string through USB_Ctrl_Trans with no data and returns the board's reply
        ' as hex text. The tests compare these replies with what the window shows.
        Return USB_Ctrl_Trans(cmd, Nothing)
    End Function

    <Fact>
    Public Sub Starts_with_the_board_reads_it_and_unlocks_the_settings()
        Ui.Run(Sub()
                   ' Start answers the login with the board's own password and waits for the ready
                   ' text.
                   Dim main = GaldaRoApp.Start(board:=True)
                   Assert.True(DEV_FLG)
                   Assert.True(PWD_FLG)
                   Assert.Equal("Phoenix connected", main.TSS_lbl_USB.Text)
                   ' The firmware string held by the program must equal the board's reply, so it
                   ' comes from the board and not from a default.
                   Assert.Equal(Board("C00331CE01FE02"), FW_String)
                   Assert.StartsWith("FW-Type: ", main.TSS_lbl_Firmware.Text)
                   ' Start clears Serial_No to "", so a length of 32 shows it was read from the
                   ' board.
                   Assert.Equal(32, Serial_No.Length)
                   ' The reply is parsed as base-16 hex and must match the dead-time scroll bar's
                   ' value.
                   Assert.Equal(Convert.ToInt32(Board("C00333CC01FE01"), 16), main.HSC_deadtime.Value)
                   Assert.True(main.GBox_Settings.Enabled)
                   Assert.True(main.cmd_recv_par.Enabled)
                   Assert.True(main.TSM_File_SaveConfig.Enabled)
                   ' Ui.Boxes, cleared by Start, stays empty: no message appeared during the
                   ' start.
                   Assert.Empty(Ui.Boxes)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Starts_without_a_board_and_About_shows_demo_operation()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=False)
                   Assert.False(DEV_FLG)
                   Assert.False(main.cmd_recv_par.Enabled)
                   Dim purpose As String = Nothing
                   ' The handler is armed before the click. The About dialog opens inside the
                   ' click, and the timer reads its label while it is shown.
                   GaldaRoApp.OnDialog(Of GaldaRo.About)(Sub(f)
                                                     purpose = f.lbl_purpose.Text
                                                     f.Ok_Button.PerformClick()
                                                 End Sub)
                   main.TSM_Help_About.PerformClick()
                   ' purpose is set by the time PerformClick returns, because the callback pressed
                   ' OK before the click's handler finished.
                   Assert.Equal("Demo Operation", purpose)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub About_shows_the_boards_firmware_and_serial_number()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   Dim purpose As String = Nothing, serno As String = Nothing
                   GaldaRoApp.OnDialog(Of GaldaRo.About)(Sub(f)
                                                     purpose = f.lbl_purpose.Text
                                                     serno = f.lbl_serno.Text
                                                     f.Ok_Button.PerformClick()
                                                 End Sub)
                   main.TSM_Help_About.PerformClick()
                   Assert.Equal("For Position Sensitive Detectors", purpose)
                   ' The text is built from characters 17 to 32 of the 32-character Serial_No,
                   ' split into four groups of four joined by dashes.
                   Assert.Equal("Serial-No.: " & Mid(Serial_No, 17, 4) & "-" & Mid(Serial_No, 21, 4) & "-" & Mid(Serial_No, 25, 4) & "-" & Mid(Serial_No, 29, 4), serno)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub A_board_without_password_asks_for_a_new_one_and_keeps_it()
        Ui.Run(Sub()
                   ' The first start leaves the board with a password, which the command strings
                   ' below then remove.
                   GaldaRoApp.Close(GaldaRoApp.Start(board:=True))
                   ' Reset and set the serial memory: the board holds no password.
                   Board("400130CF01FE00") : Board("400131CE01FE00")
                   ' This start finds the NewLogin dialog instead of Login, and AnswerLogin types
                   ' NewPwd into it.
                   Dim main = GaldaRoApp.Start(board:=True)
                   Assert.True(PWD_FLG)
                   Assert.Equal(GaldaRoApp.NewPwd, HW_Pwd)
                   ' Conv_hex2char turns the reply's hex into characters, so the password stored
                   ' on the board can be compared as text.
                   Assert.Equal(GaldaRoApp.NewPwd, Conv_hex2char(Board("C00343BC01FE10")))
                   Assert.Equal("11", Board("C00330CF01FE01"))
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub A_wrong_password_keeps_the_settings_locked()
        Ui.Run(Sub()
                   ' After the first start the board holds a password (HW_Pwd).
                   GaldaRoApp.Close(GaldaRoApp.Start(board:=True))
                   ' "wrong" is typed into Login in place of HW_Pwd.
                   Dim main = GaldaRoApp.Start(board:=True, pwd:="wrong")
                   Assert.False(PWD_FLG)
                   Assert.False(main.GBox_Settings.Enabled)
                   Assert.False(main.GBox_DeadTime.Enabled)
                   Assert.False(main.TSM_Tools_ChgPWD.Enabled)
                   Assert.Contains(Ui.Boxes, Function(b) b.Contains("Wrong password"))
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Change_password_needs_the_old_one_and_writes_the_new_one()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   ' Kept before the dialogs run, because a successful change overwrites HW_Pwd.
                   Dim old As String = HW_Pwd
                   GaldaRoApp.OnDialog(Of ChgLogin)(Sub(f)
                                                        ' The first attempt gives a wrong old password. The
                                                        ' board's stored password must stay unchanged, and a
                                                        ' message must say so.
                                                        f.txt_old.Text = old & "x"
                                                        f.txt_new.Text = "never"
                                                        f.OK_Button.PerformClick()
                                                    End Sub)
                   main.TSM_Tools_ChgPWD.PerformClick()
                   Assert.Equal(old, Conv_hex2char(Board("C00343BC01FE10")))
                   Assert.Contains(Ui.Boxes, Function(b) b.Contains("Wrong password"))
                   ' The second attempt gives the right old password, so both the program's copy
                   ' and the board's copy change.
                   GaldaRoApp.OnDialog(Of ChgLogin)(Sub(f)
                                                        f.txt_old.Text = old
                                                        f.txt_new.Text = "changed"
                                                        f.OK_Button.PerformClick()
                                                    End Sub)
                   main.TSM_Tools_ChgPWD.PerformClick()
                   Assert.Equal("changed", HW_Pwd)
                   Assert.Equal("changed", Conv_hex2char(Board("C00343BC01FE10")))
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub A_transferred_value_is_received_back()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   ' The new value always differs from the current one (41 when it is 40, 40
                   ' otherwise), so the read-back cannot pass with an unchanged control.
                   Dim dt As Integer = If(main.HSC_deadtime.Value = 40, 41, 40)
                   Dim rtc As Boolean = Not main.ChkBox_Clock.Checked
                   main.HSC_deadtime.Value = dt
                   main.ChkBox_Clock.Checked = rtc
                   main.cmd_xfer_par.PerformClick()
                   ' Both controls are moved off the transferred values, so only the received
                   ' configuration can restore them.
                   main.HSC_deadtime.Value = 10
                   main.ChkBox_Clock.Checked = Not rtc
                   main.TSM_Tools_ReadConfig.PerformClick()
                   Assert.Equal(dt, main.HSC_deadtime.Value)
                   ' The label shows the value divided by 10, for example 41 as "4.1 µs", with the
                   ' culture's decimal separator.
                   Assert.Equal(Format(dt / 10, "0.0") & " µs", main.lbl_deadtime.Text)
                   Assert.Equal(rtc, main.ChkBox_Clock.Checked)
                   Assert.Empty(Ui.Boxes)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Receive_without_a_board_says_so()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=False)
                   main.TSM_Tools_ReadConfig.PerformClick()
                   ' The exact array means a single message, with this text, and no other.
                   Assert.Equal({" Phoenix not present: Wrong or No USB device attached!"}, Ui.Boxes)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub A_saved_config_file_loads_back_into_the_controls()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   ' A GUID in the file name keeps repeated runs from sharing a file.
                   Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "galdaro_" & Guid.NewGuid().ToString("N") & ".cfg")
                   ' 5,500 V: within the scroll bar's 1,000 to 6,000 V.
                   GaldaRoApp.Scroll(main.HSc_HVM_Max, 55)
                   Dim dt = main.HSC_deadtime.Value, hv = main.HSc_HVM_Max.Value, mem2 = main.RBut_Mem2.Checked
                   ' The file dialog opens inside the menu handler, so the answer is armed before
                   ' the click.
                   GaldaRoApp.AnswerFile(main.SaveFileDlg, path)
                   main.TSM_File_SaveConfig.PerformClick()
                   Assert.True(IO.File.Exists(path))
                   ' The saved file itself must hold the dead time under these names, not just the
                   ' controls.
                   Assert.Equal(CStr(dt), main.ReadCfgFile(path, "DEADTIME", "LIFE_CORRECTION"))
                   ' All three controls are changed, so the load has to restore each of them.
                   main.HSC_deadtime.Value = dt + 5
                   main.HSc_HVM_Max.Value = 50
                   main.RBut_Mem2.Checked = Not mem2
                   GaldaRoApp.AnswerFile(main.OpenFileDlg, path)
                   main.TSM_File_LoadConfig.PerformClick()
                   Assert.Equal(dt, main.HSC_deadtime.Value)
                   Assert.Equal(hv, main.HSc_HVM_Max.Value)
                   Assert.Equal(mem2, main.RBut_Mem2.Checked)
                   ' Loading sets Cfg_SerNo from the file, and it must match the board's serial
                   ' number saved with it.
                   Assert.Equal(Serial_No, Cfg_SerNo)
                   Assert.Empty(Ui.Boxes)
                   IO.File.Delete(path)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub A_config_file_with_a_missing_key_says_so_and_loads_the_rest()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "galdaro_" & Guid.NewGuid().ToString("N") & ".cfg")
                   Dim dt = main.HSC_deadtime.Value, hv = main.HSc_HVM_Max.Value, avg = main.HSc_RateAvg.Value
                   GaldaRoApp.AnswerFile(main.SaveFileDlg, path)
                   main.TSM_File_SaveConfig.PerformClick()
                   ' A live-time average beyond its scroll bar (1 to 255) is refused like a missing key.
                   IO.File.WriteAllLines(path, IO.File.ReadAllLines(path).Where(Function(l) Not l.StartsWith("LIFE_CORRECTION")) _
                                                 .Select(Function(l) If(l.StartsWith("Live-Time Calculation"), "Live-Time Calculation=300", l)))
                   main.HSc_HVM_Max.Value = 50
                   GaldaRoApp.AnswerFile(main.OpenFileDlg, path)
                   main.TSM_File_LoadConfig.PerformClick()
                   ' One message per refused line, in file order: the removed key first, then the
                   ' out-of-range value.
                   Assert.Equal(2, Ui.Boxes.Count)
                   Assert.Contains("Key: LIFE_CORRECTION", Ui.Boxes(0))
                   Assert.Contains("Key: Live-Time Calculation=300", Ui.Boxes(1))
                   ' The refused value 300 leaves the average scroll bar where it was.
                   Assert.Equal(avg, main.HSc_RateAvg.Value)
                   Assert.Equal(dt, main.HSC_deadtime.Value)
                   Assert.Equal(hv, main.HSc_HVM_Max.Value)
                   IO.File.Delete(path)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub A_created_serial_number_is_written_and_read_back()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   Dim article As String = Nothing, inc As String = Nothing
                   ' The whole dialog session runs inside the callback while TSM_Tools_SerNo's
                   ' handler shows it. The click returns only after cmd_cancel.
                   GaldaRoApp.OnDialog(Of SerialNo)(Sub(f)
                                                        f.cmd_receive.PerformClick()
                                                        ' The selection switches between indices 1 and 2, so
                                                        ' the created number differs from the one received.
                                                        f.cmb_dev_type.SelectedIndex = If(f.cmb_dev_type.SelectedIndex = 2, 1, 2)
                                                        f.cmd_create.PerformClick()
                                                        f.cmd_transfer.PerformClick()
                                                        ' The article field is cleared, so the next receive
                                                        ' must fill it from the board.
                                                        f.txt_SN_article.Text = ""
                                                        f.cmd_receive.PerformClick()
                                                        article = f.txt_SN_article.Text
                                                        inc = f.txt_SN_inc.Text
                                                        f.cmd_cancel.PerformClick()
                                                    End Sub)
                   main.TSM_Tools_SerNo.PerformClick()
                   ' The message shows the article found, in case of failure.
                   Assert.True(article = "0101" Or article = "0102", article)
                   ' The board's reply must carry the article followed by "0", and the increment
                   ' at the reply positions checked here.
                   Assert.Equal(article & "0", Mid(Board("C00343BC02FD10"), 21, 5))
                   Assert.Equal(inc, Mid(Board("C00343BC02FD10"), 29, 4))
                   Assert.Empty(Ui.Boxes)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub A_serial_number_with_an_option_outside_the_lists_is_read_without_error()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   Dim mem As Integer = -2
                   GaldaRoApp.OnDialog(Of SerialNo)(Sub(f)
                                                        f.cmd_receive.PerformClick()
                                                        ' Memory option 3: the list holds two.
                                                        f.txt_SN_type.Text = "0300"
                                                        ' Option 3 is written to the board, then read back
                                                        ' into the dialog's lists.
                                                        f.cmd_transfer.PerformClick()
                                                        f.cmd_receive.PerformClick()
                                                        mem = f.cmb_MEM_cfg.SelectedIndex
                                                        f.cmd_cancel.PerformClick()
                                                    End Sub)
                   main.TSM_Tools_SerNo.PerformClick()
                   ' -1 means no selection. The test only needs the read to keep an index the
                   ' two-entry list allows, without raising an error.
                   Assert.InRange(mem, -1, 1)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub HW_reset_detaches_the_board_and_its_attach_enables_the_menu_again()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   ' Armed before the reset for the login that the board's reattach asks for.
                   GaldaRoApp.AnswerLogin()
                   main.cmd_Reset.PerformClick()
                   ' The menu is disabled as soon as the click returns, before the board detaches.
                   Assert.False(main.MenuStrip1.Enabled)
                   ' Ui.Pump waits up to 3,000 ms for the condition. The failure message shows the
                   ' label as it stands.
                   Assert.True(Ui.Pump(3000, Function() main.TSS_lbl_USB.Text = " USB detached"), main.TSS_lbl_USB.Text)
                   Assert.Equal("Running without Hardware! ", main.TSS_lbl_info.Text)
                   Assert.False(DEV_FLG)
                   ' The reattach is given up to 5,000 ms and must re-enable the menu and the
                   ' connection label together.
                   Assert.True(Ui.Pump(5000, Function() main.MenuStrip1.Enabled AndAlso main.TSS_lbl_USB.Text = "Phoenix connected"), main.TSS_lbl_USB.Text)
                   Assert.True(DEV_FLG)
                   Assert.True(PWD_FLG)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub USB_reconnect_checks_the_board_again()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   Dim fw = main.TSS_lbl_Firmware.Text
                   main.TSS_lbl_Firmware.Text = ""
                   ' Each attach asks for the login again: a wrong one locks the settings, the
                   ' right one unlocks them.
                   GaldaRoApp.AnswerLogin("wrong")
                   main.cmd_USB.PerformClick()
                   Assert.Equal(fw, main.TSS_lbl_Firmware.Text)
                   ' Or is false only when both are false: the flag is cleared and the settings
                   ' stay locked.
                   Assert.False(PWD_FLG Or main.GBox_Settings.Enabled)
                   ' Assert.Single also requires that exactly one message appeared.
                   Assert.Contains("Wrong password!", Assert.Single(Ui.Boxes))
                   GaldaRoApp.AnswerLogin()
                   main.cmd_USB.PerformClick()
                   Assert.True(PWD_FLG And main.GBox_Settings.Enabled)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Reset_serial_memory_ends_the_program_and_clears_the_password()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   ' A known password is stored first, so the next start shows it was cleared.
                   Write_Pwd("before")
                   main.TSM_Tools_ResetMem.PerformClick()
                   ' The reset menu ends the program, so the window is disposed when the click
                   ' returns.
                   Assert.True(main.IsDisposed)
                   Assert.Equal({" Application End: Application will terminate!"}, Ui.Boxes)
                   ' Gives the closing window and its board thread time to end before the restart.
                   Ui.Pump(500)
                   ' The next start finds no password and defines a new one.
                   main = GaldaRoApp.Start(board:=True)
                   Assert.Equal(GaldaRoApp.NewPwd, HW_Pwd)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Set_serial_memory_marks_the_memory_initialized()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   ' A command string is sent before the menu click, so the register compared
                   ' below has a known starting reply.
                   Board("400130CF01FE00")
                   Assert.Equal("FF", Board("C00330CF01FE01"))
                   main.TSM_Tools_SetMem.PerformClick()
                   Assert.Equal("1F", Board("C00330CF01FE01"))
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Scroll_bars_and_check_boxes_update_their_labels_and_flags()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   ' 35 steps give 3,500 V, formatted with "#,###" in the current culture.
                   GaldaRoApp.Scroll(main.HSc_HVM_Max, 35)
                   Assert.Equal(Format(3500, "#,###") & " V", main.lbl_hvm_max.Text)
                   ' 33 steps give 3.3 µs.
                   GaldaRoApp.Scroll(main.HSC_deadtime, 33)
                   Assert.Equal(Format(3.3, "0.0") & " µs", main.lbl_deadtime.Text)
                   ' Unchecked first, so the sensitivity scroll updates the label with its number.
                   main.ChkBox_CtrlOff.Checked = False
                   GaldaRoApp.Scroll(main.HSC_Sensitive, 7)
                   Assert.Equal("7", main.lbl_Sensitive.Text)
                   ' Checking it turns the label to "Off" and sets the scroll bar back to 0.
                   main.ChkBox_CtrlOff.Checked = True
                   Assert.Equal("Off", main.lbl_Sensitive.Text)
                   Assert.Equal(0, main.HSC_Sensitive.Value)
                   main.ChkBox_Mux.Checked = True
                   ' With the mux on, the value -1 selects detector 2. Turning the mux off hides
                   ' the bar and returns to detector 1.
                   GaldaRoApp.Scroll(main.VSc_SelDet, -1)
                   Assert.Equal("Settings Detector 2", main.GBox_Settings.Text)
                   main.ChkBox_Mux.Checked = False
                   Assert.False(MUX_FLG)
                   Assert.False(main.VSc_SelDet.Visible)
                   Assert.Equal("Settings Detector 1", main.GBox_Settings.Text)
                   ' Checked, then unchecked, so the unchecked handler runs from a checked state.
                   main.ChkBox_HVM.Checked = True
                   main.ChkBox_HVM.Checked = False
                   Assert.False(HVM_FLG)
                   Assert.False(main.GBox_HVM.Enabled)
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Exit_saves_the_window_position()
        Ui.Run(Sub()
                   Dim main = GaldaRoApp.Start(board:=True)
                   ' Moved to known coordinates, which cmd_exit is expected to store.
                   main.Left = 123
                   main.Top = 45
                   main.cmd_exit.PerformClick()
                   Assert.True(main.IsDisposed)
                   ' GetSetting reads the value saved under application "GaldaRo" and section
                   ' "Settings" in the Visual Basic program settings.
                   Assert.Equal("123", GetSetting("GaldaRo", "Settings", "MainLeft"))
                   Assert.Equal("45", GetSetting("GaldaRo", "Settings", "MainTop"))
                   ' Close only closes a window that is not yet disposed. Here it just pumps
                   ' messages so the exit can finish.
                   GaldaRoApp.Close(main)
               End Sub)
    End Sub

End Class
