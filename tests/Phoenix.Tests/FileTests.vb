Imports System.Reflection
Imports Phoenix

''' <summary>
''' The file jobs of Phoenix as its menu and toolbar run them: Save as, Open Raw-Data, Open
''' Calc-Data and Print, on files the program wrote and on hand-made ones. The modal dialogs
''' (File_Select, Mono's file dialogs, ExtDataDef, Printing) are driven from timers on the UI thread.
''' </summary>
<Collection("UI")>
Public Class FileTests

    Private Const BF As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>Runs action once, on the UI thread, as soon as ready() holds.</summary>
    Private Shared Sub WhenReady(ByVal ready As Func(Of Boolean), ByVal action As Action)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               If Not ready() Then Exit Sub
                               t.Stop()
                               t.Dispose()
                               ' Run from a posted message, as a click is, not inside the tick.
                               Phoenix.My.MyProject.Forms.MdiMain.BeginInvoke(action)
                           End Sub
        t.Start()
    End Sub

    ''' <summary>The shown form of type T, when no other modal form (a message box) is over it.</summary>
    Private Shared Function Shown(Of T As Form)() As T
        Dim forms = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
        Dim found = forms.OfType(Of T)().FirstOrDefault()
        If forms.Any(Function(f) f.Modal AndAlso f IsNot found AndAlso Not TypeOf f Is File_Select) Then Return Nothing
        Return found
    End Function

    ''' <summary>
    ''' Lets a File_Select that closed finish disposing itself, as it does once its ShowDialog has
    ''' returned, so that the next job gets a new one.
    ''' </summary>
    Private Shared Sub Settle()
        Ui.Pump(300, Function() Application.OpenForms.OfType(Of File_Select)().All(Function(f) f.IsDisposed))
    End Sub

    ''' <summary>Answers the next showing of Mono's open or save dialog dlg with path.</summary>
    Private Shared Sub PickFile(ByVal dlg As FileDialog, ByVal path As String)
        Dim form = CType(GetType(CommonDialog).GetField("form", BF).GetValue(dlg), Form)
        WhenReady(Function() form.Visible,
                  Sub()
                      CType(GetType(FileDialog).GetField("fileNameComboBox", BF).GetValue(dlg), ComboBox).Text = path
                      CType(GetType(FileDialog).GetField("openSaveButton", BF).GetValue(dlg), Button).PerformClick()
                  End Sub)
    End Sub

    ''' <summary>Saves the active window through TSB_Save to path, with comment.</summary>
    Private Shared Sub SaveAs(ByVal main As MdiMain, ByVal path As String, ByVal comment As String)
        Settle()
        WhenReady(Function() Shown(Of File_Select)() IsNot Nothing,
                  Sub()
                      Dim dlg = Shown(Of File_Select)()
                      dlg.txt_Comment.Text = comment
                      PickFile(main.SaveFileDialog, path)
                      dlg.Button_Ok.PerformClick()
                  End Sub)
        main.TSB_Save.PerformClick()
        Ui.Pump(300, Function() Shown(Of File_Select)() Is Nothing)
    End Sub

    ''' <summary>
    ''' Opens through menu item (Open Raw-Data or Open Calc-Data): the Explorer dialog picks
    ''' picked, the list selection becomes listed (picked when Nothing), then Ok. A load error
    ''' keeps the dialog open; it is then cancelled and the result is True.
    ''' </summary>
    Private Shared Function Open(ByVal main As MdiMain, ByVal item As ToolStripItem, ByVal picked As String,
                                 Optional ByVal listed As String = Nothing, Optional ByVal before_ok As Action = Nothing) As Boolean
        Dim failed = False
        Settle()
        PickFile(main.OpenFileDialog, picked)
        WhenReady(Function()
                      Dim dlg = Shown(Of File_Select)()
                      Return dlg IsNot Nothing AndAlso dlg.FileListBox.SelectedItem IsNot Nothing
                  End Function,
                  Sub()
                      Dim dlg = Shown(Of File_Select)()
                      If listed IsNot Nothing Then dlg.FileListBox.SelectedItem = listed
                      If before_ok IsNot Nothing Then before_ok()
                      Dim boxes = Ui.Boxes.Count
                      dlg.Button_Ok.PerformClick()
                      failed = Ui.Boxes.Skip(boxes).Any(Function(b) b.Contains(" Load "))
                      If failed Then dlg.Button_ESC.PerformClick()
                  End Sub)
        item.PerformClick()
        Return failed
    End Function

    ''' <summary>
    ''' A new folder, which the open and save dialogs start in: Mono's file dialog can hang when
    ''' answered while it still lists a large folder such as /tmp.
    ''' </summary>
    Private Shared Function NewFolder() As String
        ' A dot in the folder name, as in "C:\Data.2024\", must not cut the file names.
        Dim dir = Path.Combine(Path.GetTempPath(), "phx.i5." & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(dir)
        For Each key In {"Daq_Save", "Daq_Open", "Calc_Save", "Calc_Open"}
            WritePrivateProfileString("APPLICATION", key, dir, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Phoenix.ini"))
        Next
        Return dir
    End Function

    Private Shared Function WindowTitled(ByVal title As String) As Integer
        For i = 0 To UBound(child_property)
            If child_property(i).data_typ > 0 AndAlso child_property(i).title = title Then Return i
        Next
        Return -1
    End Function

    Private Shared Function Channels(ByVal idx As Integer) As Integer()
        Return raw_data(idx).Skip(1).Take(child_property(idx).max_chan).ToArray()
    End Function

    <Fact>
    Public Sub Save_twice_then_open_gives_the_same_counts_title_and_limits()
        Dim dir = NewFolder()
        Dim file = Path.Combine(dir, "run.egy")
        Dim saved() As Integer = Nothing
        Dim main As MdiMain = Nothing
        Ui.Run(Sub()
                   main = PhoenixApp.Start(board:=False)
                   child_property(1).lo_limit = 120
                   child_property(1).up_limit = 870
                   graphs(1).Activate()
                   saved = Channels(1)
                   SaveAs(main, file, "first")
               End Sub)
        Ui.Run(Sub()
                   ' The second save answers Yes to each "Overwrite?" and must replace the files.
                   Ui.Answer = DialogResult.Yes
                   graphs(1).Activate()
                   SaveAs(main, file, "second")
                   Ui.Answer = DialogResult.OK
               End Sub)
        Ui.Run(Sub()
                   Try
                       Assert.Contains(Ui.Boxes, Function(b) b.Contains("'run.egy' already exists!"))
                       Assert.Equal(saved.Length + 1, IO.File.ReadAllLines(file).Length)
                       Assert.EndsWith("second", IO.File.ReadAllText(Path.Combine(dir, "run.inf")))

                       Open(main, main.TSM_FileOpenDAQ, file)
                       Dim idx = WindowTitled("Loaded DAQ-Data from PSD1: " & file)
                       Assert.True(idx > 0, String.Join("|", Ui.Boxes))
                       Assert.Equal(EGY_1, child_property(idx).data_typ)
                       Assert.Equal(saved, Channels(idx))
                       Assert.Equal(CDbl(saved.Sum()), child_property(idx).sum_cts)
                       Assert.Equal(120, child_property(idx).lo_limit)
                       Assert.Equal(870, child_property(idx).up_limit)
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Cancel_in_the_open_dialogs_keeps_Phoenix_running_and_the_next_open_loads()
        Dim file = Path.Combine(NewFolder(), "next.egy")
        IO.File.WriteAllLines(file, {"-1", "4", "5"})
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=False)
                   Try
                       Dim form = CType(GetType(CommonDialog).GetField("form", BF).GetValue(main.OpenFileDialog), Form)
                       For Each item In {main.TSM_FileOpenDAQ, main.TSM_FileCalc}
                           Settle()
                           WhenReady(Function() form.Visible,
                                     Sub() CType(GetType(FileDialog).GetField("cancelButton", BF).GetValue(main.OpenFileDialog), Button).PerformClick())
                           item.PerformClick()
                       Next
                       Open(main, main.TSM_FileOpenDAQ, file)
                       Assert.True(WindowTitled("Loaded DAQ-Data from PSD1: " & file) > 0, String.Join("|", Ui.Boxes))
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub A_two_detector_file_opens_both_blocks_with_the_limits_of_the_listed_file()
        Dim dir = NewFolder()
        Dim one = Path.Combine(dir, "one.egy"), two = Path.Combine(dir, "two.egy")
        IO.File.WriteAllLines(one, {"-1", "4", "4"})
        IO.File.WriteAllText(Path.Combine(dir, "one.inf"), "PSD1 Lower Limit: 1" & vbCrLf & "PSD1 Upper Limit: 2" & vbCrLf & "Stop Condition (Pre-Set): Real-Time")
        IO.File.WriteAllLines(two, {"-1", "5", "7", "9", "-2", "1", "2", "3"})
        ' No .inf beside it: the limits default to the first and last channel of each block.
        Dim bare = Path.Combine(dir, "bare.egy")
        IO.File.WriteAllLines(bare, {"-1", "5", "7", "9", "-2", "1", "2"})
        IO.File.WriteAllLines(Path.Combine(dir, "two.inf"), {"Energy-Discriminator Limits",
            "     PSD1 Lower Limit: 2", "     PSD1 Upper Limit: 3", "     PSD2 Lower Limit: 1", "     PSD2 Upper Limit: 2", "",
            "Multiplexer", "     PSD1: 10msec.", "", "Stop Condition (Pre-Set): Real-Time"})
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=False)
                   Try
                       ' The Explorer picks one.egy; the user then selects two.egy in the list.
                       Open(main, main.TSM_FileOpenDAQ, one, two)
                       Dim psd1 = WindowTitled("Loaded DAQ-Data from PSD1: " & two)
                       Dim psd2 = WindowTitled("Loaded DAQ-Data from PSD2: " & two)
                       Assert.True(psd1 > 0 And psd2 > 0, String.Join("|", Ui.Boxes))
                       Assert.Equal({5, 7, 9}, Channels(psd1))
                       Assert.Equal({1, 2, 3}, Channels(psd2))
                       Assert.Equal(EGY_2, child_property(psd2).data_typ)
                       Assert.Equal({2, 3, 1, 2}, {child_property(psd1).lo_limit, child_property(psd1).up_limit,
                                                   child_property(psd2).lo_limit, child_property(psd2).up_limit})

                       Open(main, main.TSM_FileOpenDAQ, bare)
                       psd1 = WindowTitled("Loaded DAQ-Data from PSD1: " & bare)
                       psd2 = WindowTitled("Loaded DAQ-Data from PSD2: " & bare)
                       Assert.True(psd1 > 0 And psd2 > 0, String.Join("|", Ui.Boxes))
                       Assert.Equal({1, 3, 1, 2}, {child_property(psd1).lo_limit, child_property(psd1).up_limit,
                                                   child_property(psd2).lo_limit, child_property(psd2).up_limit})
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub A_file_without_marker_or_type_asks_for_them_and_keeps_every_value()
        Dim file = Path.Combine(NewFolder(), "plain.dat")
        IO.File.WriteAllLines(file, {"4", "5", "6"})
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=False)
                   Try
                       Dim asked = False
                       Open(main, main.TSM_FileOpenDAQ, file, before_ok:=
                            Sub() WhenReady(Function() Shown(Of ExtDataDef)() IsNot Nothing,
                                            Sub()
                                                Dim dlg = Shown(Of ExtDataDef)()
                                                asked = dlg.GroupBox2.Enabled
                                                dlg.RB_Typ_POS.Checked = True
                                                dlg.RB_Src_PSD2.Checked = True
                                                dlg.OK_Button.PerformClick()
                                            End Sub))
                       Assert.True(asked)
                       Assert.Contains(Ui.Boxes, Function(b) b.Contains("Unknown Data Type!"))
                       Dim idx = WindowTitled("Loaded DAQ-Data from PSD1: " & file)
                       Assert.True(idx > 0, String.Join("|", Ui.Boxes))
                       Assert.Equal(POS_2, child_property(idx).data_typ)
                       Assert.Equal({4, 5, 6}, Channels(idx))
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub A_long_file_loads_all_8192_channels_and_a_bad_file_reports_and_keeps_the_dialog()
        Dim dir = NewFolder()
        Dim long_file = Path.Combine(dir, "long.egy"), bad = Path.Combine(dir, "bad.egy")
        IO.File.WriteAllLines(long_file, {"-1"}.Concat(Enumerable.Range(1, 8192).Select(Function(i) CStr(i Mod 50))))
        IO.File.WriteAllLines(bad, {"counts", "1"})
        Dim main As MdiMain = Nothing
        Ui.Run(Sub()
                   main = PhoenixApp.Start(board:=False)
                   Open(main, main.TSM_FileOpenDAQ, long_file)
               End Sub)
        Ui.Run(Sub()
                   Try
                       Dim idx = WindowTitled("Loaded DAQ-Data from PSD1: " & long_file)
                       Assert.True(idx > 0, String.Join("|", Ui.Boxes))
                       Assert.Equal(8192, child_property(idx).max_chan)
                       Assert.Equal(8192 Mod 50, raw_data(idx)(8192))

                       ' A first line that is no number: the error is shown and the dialog stays
                       ' open for another choice.
                       Assert.True(Open(main, main.TSM_FileOpenDAQ, bad), String.Join("|", Ui.Boxes))
                       Assert.Contains(Ui.Boxes, Function(b) b.StartsWith(" Load DAQ-File: "))
                       Assert.Equal(-1, WindowTitled("Loaded DAQ-Data from PSD1: " & bad))
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    <Fact>
    Public Sub Calculated_data_saved_and_opened_again_keep_channels_type_and_header()
        Dim file = Path.Combine(NewFolder(), "calc.acd")
        Dim main As MdiMain = Nothing
        Ui.Run(Sub()
                   main = PhoenixApp.Start(board:=False)
                   ' Window 0 holds calculated data, as the calculations leave them.
                   raw_data(0) = {0, 3, 8, 5, 1}
                   With child_property(0)
                       .min_chan = 1 : .max_chan = 4 : .min_y = 1 : .max_y = 7 : .sum_cts = 17
                       .title = "Calculated Data: test" : .Dyn_Flg = False : .calc_mode = 2
                   End With
                   Array.Clear(Calc_Table, 0, Calc_Table.Length)
                   Calc_Table(1) = 2
                   Child_Init(0)
                   child_property(0).data_typ = EGY_1
                   graphs(0).Activate()
                   ' Calculated data are saved through a modeless File_Select.
                   main.TSB_Save.PerformClick()
                   Dim dlg = Shown(Of File_Select)()
                   PickFile(main.SaveFileDialog, file)
                   dlg.Button_Ok.PerformClick()
               End Sub)
        Ui.Run(Sub()
                   Try
                       Assert.Contains("Data are of Type: Energy", IO.File.ReadAllText(Path.ChangeExtension(file, "hdr")))
                       Open(main, main.TSM_FileCalc, file)
                       Dim idx = WindowTitled("Calculated Data: " & file & " from PSD1")
                       Assert.True(idx > 0, String.Join("|", Ui.Boxes))
                       Assert.Equal(EGY_1, child_property(idx).data_typ)
                       Assert.Equal({3, 8, 5, 1}, Channels(idx))
                       Assert.Equal({1.0, 17.0}, {child_property(idx).min_y, child_property(idx).sum_cts})
                       Assert.Equal({1, 4}, {child_property(idx).lo_limit, child_property(idx).up_limit})
                       ' Windows open up to index 16; the next one is refused and Phoenix runs on.
                       ' Bounded, so that a refusal below index 16 fails the asserts below instead of looping.
                       For n = 1 To 16
                           If UBound(graphs) = 16 Then Exit For
                           Open(main, main.TSM_FileCalc, file)
                       Next
                       Open(main, main.TSM_FileCalc, file)
                       Assert.Contains(Ui.Boxes, Function(b) b.Contains("To open a new window first close other windows."))
                       Assert.Equal(16, UBound(graphs))
                       Assert.Equal({3, 8, 5, 1}, Channels(16))
                       Assert.Equal("Calculated Data: test", child_property(0).title)
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

    ''' <summary>The page that Print shows for the active window; the dialog is then closed.</summary>
    Private Shared Function PrintedPage(ByVal main As MdiMain) As System.Drawing.Bitmap
        Dim page As System.Drawing.Bitmap = Nothing
        WhenReady(Function() Shown(Of Printing)() IsNot Nothing,
                  Sub()
                      Dim dlg = Shown(Of Printing)()
                      page = CType(dlg.PB_Page.Image.Clone(), System.Drawing.Bitmap)
                      dlg.Button_Close.PerformClick()
                  End Sub)
        main.TSB_Print.PerformClick()
        Return page
    End Function

    <Fact>
    Public Sub Print_shows_the_page_of_the_active_window_and_closes()
        Ui.Run(Sub()
                   Dim main = PhoenixApp.Start(board:=False)
                   Try
                       graphs(2).Activate()
                       Dim page = PrintedPage(main)
                       Dim inked = 0
                       ' The spectrum's area: below the title and info lines.
                       For x = 150 To page.Width - 100 Step 2
                           For y = 200 To 600 Step 2
                               If page.GetPixel(x, y).GetBrightness() < 0.5 Then inked += 1
                           Next
                       Next
                       Assert.True(inked > 100, inked.ToString)
                       Assert.Null(Shown(Of Printing)())

                       ' Data stored above a negative minimum: the y axis labels, left of the plot,
                       ' read from min_y up.
                       child_property(2).min_y = -33
                       Dim shifted = PrintedPage(main)
                       child_property(2).min_y = 0
                       Assert.True(Enumerable.Range(160, 400).Any(Function(y) Enumerable.Range(80, 50).Any(
                                       Function(x) page.GetPixel(x, y) <> shifted.GetPixel(x, y))))
                   Finally
                       PhoenixApp.Close(main)
                   End Try
               End Sub)
    End Sub

End Class
