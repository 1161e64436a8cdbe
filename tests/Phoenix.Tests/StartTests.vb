Imports Phoenix

''' <summary>
''' Phoenix starts to its main window with its spectrum windows: without a board in DEMO mode,
''' with the simulated board after reading its firmware, serial memory, serial number and
''' parameters.
''' </summary>
<Collection("UI")>
Public Class StartTests

    <Fact>
    Public Sub Starts_in_demo_mode_with_energy_and_position_windows()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=False)
                   Assert.False(DEV_FLG)
                   Assert.Equal("Acquired Data: Energy", child_property(1).title)
                   Assert.True(graphs(1).Visible)
                   Assert.True(graphs(2).Visible)
                   Assert.Empty(Ui.Boxes)
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

    <Fact>
    Public Sub Starts_with_the_board_and_reads_it()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=True)
                   Assert.True(DEV_FLG)
                   Assert.Equal(32, Serial_No.Length)
                   Assert.Equal("USB Attached", main.TSS_lbl_USB.Text.Trim())
                   Assert.True(max_pwm > 0)
                   Assert.Empty(Ui.Boxes)
                   PhoenixApp.Close(main)
               End Sub)
    End Sub

End Class
