''' <summary>
''' Starts Phoenix's main window as the program does, with or without the simulated board.
''' </summary>
Public Module PhoenixApp

    Public Function Start(ByVal board As Boolean) As Phoenix.MdiMain
        Environment.SetEnvironmentVariable("USB_STUB_BOARD", If(board, Nothing, "none"))
        ini_path = AppDomain.CurrentDomain.BaseDirectory & "\"
        ' A new process starts with the module's flags cleared.
        DEV_FLG = False
        daq_status = 0
        Serial_No = ""
        Ui.Boxes.Clear()
        Dim main = Phoenix.My.MyProject.Forms.MdiMain
        main.Show()
        Dim ready = If(board, " Device initialized and ready to start! ", "Running in DEMO-Mode ")
        ' The simulated board keeps its state between two starts, as a board does: a measurement
        ' that an earlier test left behind is reset, as DAQ_Restart does.
        If board AndAlso Ui.Pump(3000, Function() DEV_FLG AndAlso daq_status <> 0) Then USB_Ctrl_Trans("400110EF03FC00")
        Assert.True(Ui.Pump(8000, Function() main.TSS_lbl_info.Text = ready), main.TSS_lbl_info.Text & " " & String.Join("|", Ui.Boxes))
        Return main
    End Function

    Public Sub Close(ByVal main As Phoenix.MdiMain)
        main.Close()
        Ui.Pump(200)
    End Sub

End Module
