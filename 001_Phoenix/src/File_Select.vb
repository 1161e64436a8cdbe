' Runs one dialog form that, depending on the global fsel_mode, either opens DAQ, calculation,
' reference or protocol files with a preview, or saves acquired, calculated or multi-frame data
' together with an info text and user comments. In open modes the system open dialog runs as soon
' as the form is shown, and it fills the list with files of the same extension. The radio buttons
' and the list selection then drive the text, value and graph previews. Button_Ok_Click hands the
' chosen file to a loader, or runs the save dialog and then a saver, and stores the folder in the
' ini file. State passes through SelectedFile, SelectedPath and globals such as raw_data and
' child_property.
Option Strict Off
Option Explicit On
''' <summary>
''' One form instance serves one fsel_mode from Shown to Dispose. The fields below carry state
''' between the dialog helpers, previews, loaders and savers, so what a method does often depends on
''' which of them ran before it.
''' </summary>
Public Class File_Select
    ''' <summary>
    ''' Indices 1 and 2 hold the PSD1 lower and upper discriminator limits, and 3 and 4 the PSD2
    ''' pair, as GetDiscrLimits fills them. Index 0 is not used.
    ''' </summary>
    Dim tmp_discr_lims(4) As Integer
    ''' <summary>
    ''' Set by LoadFileData and LoadCalcData when loading throws. Button_Ok_Click then keeps the
    ''' form open once and clears the flag.
    ''' </summary>
    Dim FILE_ERR_FLG As Boolean

    ''' <summary>
    ''' Bit 1 asks for energy files (.egy) and bit 2 for position files (.pos). The two check boxes
    ''' keep at least one bit set, and Button_Ok_Click copies the value back to save_typ after a
    ''' save.
    ''' </summary>
    Dim save_dat_typ As Byte
    ''' <summary>
    ''' SelectedFile changes meaning along the way. Before a save it holds the mode's key constant,
    ''' after ExplorerSave a bare file name, after ExplorerOpen or in the loaders a full path, and
    ''' after the header readers a .hdr or .inf path. SelectedPath is the folder the dialogs start
    ''' in and the one written back to the ini file.
    ''' </summary>
    Dim CaptionTitle As String, _
        SelectedPath As String, _
        FilePattern As String, _
        SelectedFile As String

    ''' <summary>
    ''' Section and key names in the ini file that remember the last folder for each mode. The save
    ''' keys also serve as placeholder values of SelectedFile, so Button_Ok_Click can tell whether
    ''' the save dialog returned a file.
    ''' </summary>
    Const INI_SECT1 As String = "APPLICATION"
    Const DAQ_SAVE As String = "Daq_Save"
    Const CALC_SAVE As String = "Calc_Save"
    Const MMP_SAVE As String = "MMP_Save"
    Const DAQ_OPEN As String = "Daq_Open"
    Const MMP_OPEN As String = "MMP_Open"
    Const CALC_OPEN As String = "Calc_Open"
    Const ADD_OPEN As String = "Add_Open"

    ''' <summary>
    ''' Shows the shared save dialog in SelectedPath, filtered by FilePattern. On OK the folder and
    ''' the bare name are stored separately, and the savers join them again as SelectedPath &amp;
    ''' "\" &amp; SelectedFile. On Cancel both fields keep their values.
    ''' </summary>
    Private Sub ExplorerSave()
        MdiMain.SaveFileDialog.RestoreDirectory = True
        MdiMain.SaveFileDialog.ShowHelp = False
        MdiMain.SaveFileDialog.ValidateNames = True

        MdiMain.SaveFileDialog.Title = CaptionTitle
        MdiMain.SaveFileDialog.InitialDirectory = SelectedPath
        MdiMain.SaveFileDialog.Filter = FilePattern

        If MdiMain.SaveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim SelectedPathAndFile As String = MdiMain.SaveFileDialog.FileName
            SelectedPath = System.IO.Path.GetDirectoryName(SelectedPathAndFile)
            ' The name after the last separator of the system: "C:\d\run.egy" gives "run.egy".
            SelectedFile = System.IO.Path.GetFileName(SelectedPathAndFile)
        End If
    End Sub

    ''' <summary>
    ''' Shows the shared open dialog. For a file with an extension it fills the list with every file
    ''' of that folder that shares the extension: picking "C:\d\run.egy" lists each "*.egy" in
    ''' "C:\d" and selects "C:\d\run.egy". SelectedFile becomes the full path here. Cancel clears
    ''' SelectedFile, which File_Select_Shown uses to close the form.
    ''' </summary>
    Private Sub ExplorerOpen()
        Dim tmp_ext As String = String.Empty

        MdiMain.OpenFileDialog.CheckFileExists = True
        MdiMain.OpenFileDialog.CheckPathExists = True
        MdiMain.OpenFileDialog.DereferenceLinks = True
        MdiMain.OpenFileDialog.Multiselect = False
        MdiMain.OpenFileDialog.RestoreDirectory = True
        MdiMain.OpenFileDialog.ShowHelp = False
        MdiMain.OpenFileDialog.ShowReadOnly = False
        MdiMain.OpenFileDialog.ReadOnlyChecked = False
        MdiMain.OpenFileDialog.ValidateNames = True

        MdiMain.OpenFileDialog.Title = CaptionTitle
        MdiMain.OpenFileDialog.InitialDirectory = SelectedPath
        MdiMain.OpenFileDialog.Filter = FilePattern

        If MdiMain.OpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim SelectedPathAndFile As String = MdiMain.OpenFileDialog.FileName
            ' A file that vanished between the dialog and this check is ignored, and the fields
            ' stay as they were.
            If System.IO.File.Exists(SelectedPathAndFile) Then
                Dim Path As String = System.IO.Path.GetDirectoryName(SelectedPathAndFile)

                ' GetExtension returns an empty string for a name without an extension, and in
                ' Visual Basic an empty string compares equal to Nothing. Such a file therefore
                ' changes neither the fields nor the list.
                If System.IO.Path.GetExtension(SelectedPathAndFile) <> Nothing Then
                    tmp_ext = "*" + System.IO.Path.GetExtension(SelectedPathAndFile)

                    SelectedFile = SelectedPathAndFile
                    SelectedPath = Path
                    ' GetFiles returns full paths, so the list items and SelectedItem are full
                    ' paths that the previews and loaders open directly.
                    FileListBox.DataSource = My.Computer.FileSystem.GetFiles(Path, FileIO.SearchOption.SearchTopLevelOnly, tmp_ext)
                    FileListBox.SelectedItem = SelectedPathAndFile
                    Me.Text = CaptionTitle
                    Me.Button_Ok.Text = "&Open"
                    ' MultiFileName gets only the name part, without the folder.
                    MultiFileName = MdiMain.OpenFileDialog.SafeFileName
                    Exit Sub
                End If
            End If
        Else
            SelectedFile = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Draws the selected file in pic_graph as a bar graph, one vertical line per value, scaled so
    ''' that the largest value fills the box height. Binary files give one value per byte and text
    ''' files one number per line, both limited to the 0..8192 range of Plot_Data.
    ''' </summary>
    Private Sub Preview_Plot()
        Dim my_ctr As Integer, y_max As Integer, bin_width As Double, relative_y As Integer, offs As Integer
        Dim x_ctr As Integer, y_ctr As Integer
        Dim ymax_value As Long = 0
        Dim FileName As String
        Dim Plot_Data(8192) As Double

        txt_Info.Visible = False
        pic_graph.Visible = True

        Try
            If FileListBox.SelectedItem.ToString <> String.Empty Then
                FileName = FileListBox.SelectedItem.ToString
                Dim rd_byte() As Byte
                ' The type test looks at the first character after the first dot of the full path.
                ' For "C:\d\run.bcd" that character is "b", so the file is read as raw bytes.
                If UCase(Mid(FileName, InStr(FileName, ".") + 1, 1)) = "B" Then
                    rd_byte = ReadBinaryData(FileName)
                    Do Until rd_byte Is Nothing
                        If y_ctr >= rd_byte.Length Then Exit Do
                        Plot_Data(y_ctr) = rd_byte(y_ctr)
                        y_ctr += 1
                        If y_ctr > 8192 Then Exit Do
                    Loop
                Else

                    Dim my_file As New System.IO.StreamReader(FileName)
                    ' Calculation files start with 32 lines of table entries, the layout
                    ' SaveCalcData writes. These lines are skipped so that only the channel values
                    ' are plotted.
                    If fsel_mode = OPEN_CLC Then
                        For x_ctr = 1 To 32
                            my_file.ReadLine()
                        Next
                    End If

                    Dim rd_data As String = my_file.ReadLine
                    Do Until rd_data Is Nothing
                        y_ctr += 1
                        If y_ctr > 8192 Then Exit Do
                        Plot_Data(y_ctr) = CDbl(rd_data)
                        rd_data = my_file.ReadLine()
                    Loop
                    my_file.Close()
                End If
                y_max = y_ctr - 1
                For x_ctr = 1 To y_max
                    If Plot_Data(x_ctr) > ymax_value Then
                        ymax_value = CLng(Plot_Data(x_ctr))
                    End If
                Next

                ' A maximum of 0 would make the scaling divide by zero, so an all-zero file only
                ' shows a message.
                If ymax_value > 0 Then
                    With pic_graph
                        Dim myGraphics As Graphics = .CreateGraphics()
                        .Refresh()

                        offs = .Height
                        ' bin_width spreads y_max values across the box width: a 400-pixel box
                        ' with 200 values gives 2 pixels per value. The Integer my_ctr drops any
                        ' fraction of the x position.
                        bin_width = .Width / y_max

                        For x_ctr = 1 To y_max
                            my_ctr = (x_ctr * bin_width)
                            ' Each bar's height is the value's share of the maximum times the box
                            ' height. With a maximum of 100 and a 120-pixel box, a value of 50
                            ' reaches 60 pixels up from the bottom edge at offs.
                            relative_y = (Plot_Data(x_ctr) / ymax_value) * .Height
                            myGraphics.DrawLine(Pens.Black, my_ctr, offs, my_ctr, offs - relative_y)
                        Next
                        myGraphics.Dispose()
                    End With
                Else
                    MsgBox("File only contains zero data!", 48, " Preview Plot")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, 48, " Preview Plot")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the selected file's values as text in txt_Info, one per line. Binary files give their
    ''' bytes and text files their raw lines, and a counter bound of 512 ends the read. Content
    ''' shorter than 5 characters is replaced by a notice.
    ''' </summary>
    Private Sub Preview_Val()
        Dim my_ctr As Integer
        Dim FileString As String = String.Empty
        Dim FileName As String

        pic_graph.Visible = False
        txt_Info.Visible = True

        Try
            If FileListBox.SelectedItem.ToString <> String.Empty Then
                FileName = FileListBox.SelectedItem.ToString
                ' Same type test as Preview_Plot: the first character after the first dot of the
                ' full path.
                If UCase(Mid(FileName, InStr(FileName, ".") + 1, 1)) = "B" Then
                    Dim rd_byte() As Byte
                    rd_byte = ReadBinaryData(FileName)
                    Do Until rd_byte Is Nothing
                        If my_ctr >= rd_byte.Length Then Exit Do
                        FileString = FileString + rd_byte(my_ctr).ToString + vbCrLf
                        my_ctr = my_ctr + 1
                        If my_ctr > 512 Then Exit Do
                    Loop
                Else

                    Dim rd_data As String = String.Empty
                    Dim my_file As New System.IO.StreamReader(FileName)

                    txt_Info.Text = String.Empty

                    If fsel_mode = OPEN_CLC Then
                        For my_ctr = 1 To 32
                            txt_Info.Text = txt_Info.Text + rd_data + vbCrLf
                        Next
                    End If

                    rd_data = my_file.ReadLine
                    Do Until rd_data Is Nothing
                        my_ctr = my_ctr + 1
                        FileString = FileString + rd_data + vbCrLf
                        rd_data = my_file.ReadLine
                        If my_ctr > 512 Then Exit Do
                    Loop
                    my_file.Close()
                End If
                txt_Info.ReadOnly = True
                ' Fewer than 5 characters hold at most one or two very short lines, such as "0" &
                ' vbCrLf, which the preview treats as no content.
                If FileString.Length < 5 Then
                    FileString = "No reasonable Content ! "
                End If
                txt_Info.Text = FileString
            End If

        Catch ex As Exception
            MsgBox(ex.Message, 48, " Preview Values")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole file into a byte array whose length comes from FileInfo. The stream is
    ''' opened with FileMode.Open, so a missing file throws, and the calling previews catch that and
    ''' show it.
    ''' </summary>
    Private Function ReadBinaryData(ByVal path As String) As Byte()
        Dim fls As New IO.FileStream(path, IO.FileMode.Open)
        Dim br As New IO.BinaryReader(fls)
        Dim fi As New IO.FileInfo(path)
        Dim intLen As Int32
        intLen = fi.Length
        ReadBinaryData = br.ReadBytes(intLen)
        fls.Close()
        br.Close()
    End Function

    ''' <summary>
    ''' Shows the text companion of the selected file: the same name ending in "inf" for DAQ and
    ''' reference files and in "hdr" for calculation files. Up to 256 lines go to txt_Info and also
    ''' to info_text.
    ''' </summary>
    Private Sub Preview_Inf()
        Dim FileString As String = String.Empty
        Dim FileName As String
        Dim FileExt As String = String.Empty
        Dim rd_line As String
        Dim tmp_str As String
        Dim ctr As Integer = 0

        pic_graph.Visible = False
        txt_Info.Visible = True

        Try
            If FileListBox.SelectedItem.ToString <> String.Empty Then
                FileName = FileListBox.SelectedItem.ToString

                Select Case fsel_mode
                    Case OPEN_DAQ, OPEN_REF
                        FileExt = "inf"
                    Case OPEN_CLC
                        FileExt = "hdr"

                    Case OPEN_MMP
                        ' For OPEN_MMP the name's own last three characters are reused, so the
                        ' name rebuilt below is the selected protocol file itself.
                        FileExt = Mid(FileName, FileName.Length - 2, 3)

                End Select
                Dim dot_pos As Integer = InStrRev(FileName, ".")
                If dot_pos = 0 Then
                    FileName = FileName + "." + FileExt
                Else
                    ' Three digits before the dot mark a frame file written by SaveMultiDaq, such
                    ' as "C:\d\run_001.egy". Cutting the last 8 characters ("_001.egy") gives
                    ' "C:\d\run.inf", the single info file of the whole series. If that file is
                    ' missing, the frame's own "C:\d\run_001.inf" is used.
                    If IsNumeric(Mid(FileName, dot_pos - 3, 3)) Then
                        tmp_str = Mid(FileName, 1, FileName.Length - 8) + "." + FileExt
                        If Not My.Computer.FileSystem.FileExists(tmp_str) Then
                            FileName = Mid(FileName, 1, FileName.Length - 3) + FileExt
                        Else
                            FileName = tmp_str
                        End If
                    Else
                        ' Replacing the last three characters assumes a three-character extension,
                        ' so "run.egy" becomes "run.inf".
                        FileName = Mid(FileName, 1, FileName.Length - 3) + FileExt
                    End If
                End If

                Dim my_file As New System.IO.StreamReader(FileName)

                rd_line = my_file.ReadLine
                Do Until rd_line Is Nothing
                    ctr = ctr + 1
                    FileString = FileString + rd_line + vbCrLf
                    rd_line = my_file.ReadLine
                    ' The bound is checked after appending, so at most 256 lines are shown.
                    If ctr > 255 Then Exit Do
                Loop
                my_file.Close()
                txt_Info.ReadOnly = True
                If FileString.Length < 5 Then
                    FileString = "No reasonable Content ! "
                End If

                txt_Info.Text = FileString
                info_text = FileString
            End If

        Catch ex As Exception
            MsgBox(ex.Message, 48, " Preview Info")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the .hdr text and pulls three values out of it by label. The detector number and the
    ''' data kind give data_typ, "Minimum of Data:" gives y_minval and "Sum over all Data:" gives
    ''' my_sum. A parse error shows a message and leaves the ByRef outputs as far as they had been
    ''' set.
    ''' </summary>
    Private Sub GetHeaderInfo(ByRef data_typ As Byte, _
                              ByRef y_minval As Integer, _
                              ByRef my_sum As Long)
        Dim rd_data As String, rd_line As String, tmp_string As String, _
            tmp_byte As Byte
        Dim pos_ref As Integer, pos_end As Integer, _
            ctr As Integer

        ' Everything after the last dot becomes "hdr", so "C:\d\a.acd" gives "C:\d\a.hdr".
        ' SelectedFile keeps this changed name afterwards. LoadCalcData sets it to the file it
        ' loads, the list selection.
        pos_end = InStrRev(SelectedFile, ".")
        SelectedFile = Mid(SelectedFile, 1, pos_end) + "hdr"

        Try
            Dim my_file As New System.IO.StreamReader(SelectedFile)
            rd_data = my_file.ReadLine
            ' Appending the ReadLine result, even Nothing at the end of the file, keeps rd_data a
            ' string. This loop therefore ends through the ctr bound, after 256 reads.
            Do Until rd_data Is Nothing
                ctr = ctr + 1
                rd_data = rd_data + vbCr + my_file.ReadLine
                If ctr > 255 Then Exit Do
            Loop
            my_file.Close()

            ' All line breaks are removed, so each value can be read as the text between its label
            ' and the next label.
            rd_line = rd_data.Replace(vbCr, "").Replace(vbLf, "")
            ' "Detector-No.:" has 13 characters, so pos_ref points just past the colon. Mid starts
            ' one character later, skipping the space, and reads two hex digits: "Detector-No.:
            ' 02" gives 2.
            pos_ref = InStr(rd_line, "Detector-No.:") + 13
            tmp_string = Trim(Mid(rd_line, pos_ref + 1, 2))
            tmp_byte = Convert.ToByte(tmp_string, 16)

            pos_ref = InStr(rd_line, "Data are of Type:") + 17
            ' The six characters after "Data are of Type: " are "Energy" or "Positi", the start of
            ' "Position". Detector 1 or 2 together with that kind selects one of the four type
            ' codes, and any other combination leaves data_typ unchanged.
            tmp_string = Trim(Mid(rd_line, pos_ref + 1, 6))
            If tmp_byte = 1 Then
                If tmp_string = "Energy" Then
                    data_typ = EGY_1
                End If
                If tmp_string = "Positi" Then
                    data_typ = POS_1
                End If
            ElseIf tmp_byte = 2 Then
                If tmp_string = "Energy" Then
                    data_typ = EGY_2
                End If
                If tmp_string = "Positi" Then
                    data_typ = POS_2
                End If
            End If

            ' The label has 16 characters, so +17 also skips the space. The value runs up to the
            ' next label: "Minimum of Data: 3Maximum of Data:" yields "3" after Trim.
            pos_ref = InStr(rd_line, "Minimum of Data:") + 17
            pos_end = InStr(rd_line, "Maximum of Data:")
            tmp_string = Trim(Mid(rd_line, pos_ref, pos_end - pos_ref))
            y_minval = CInt(tmp_string)

            ' Same scheme for the sum: 18 label characters plus the space, then the text up to
            ' "Calculation History:".
            pos_ref = InStr(rd_line, "Sum over all Data:") + 19
            pos_end = InStr(rd_line, "Calculation History:")
            tmp_string = Trim(Mid(rd_line, pos_ref, pos_end - pos_ref))
            my_sum = CLng(tmp_string)

        Catch ex As Exception
            MsgBox(ex.Message, 48, " Load Calc-File")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the discriminator limits of window idx from the .inf file into tmp_discr_lims. The
    ''' first "Lower Limit:"/"Upper Limit:" pair fills indices 1 and 2, and a second pair after
    ''' "Stop Condition" fills 3 and 4. If anything throws, the limits fall back to the window's
    ''' full channel range.
    ''' </summary>
    Private Sub GetDiscrLimits(ByVal idx As Byte)
        Dim pos_end As Integer, ctr As Integer
        Dim rd_data As String, rd_line As String, tmp_string As String
        Dim tmp_pos As Integer, InTmpPos As Integer

        Try
            ' The name is cut at its last dot, so "C:\d.1\run.egy" reads "C:\d.1\run.inf".
            ' LoadFileData sets SelectedFile to the file it loads, the list selection.
            pos_end = InStrRev(SelectedFile, ".")
            SelectedFile = Mid(SelectedFile, 1, pos_end) + "inf"
            Dim my_file As New System.IO.StreamReader(SelectedFile)

            rd_data = my_file.ReadLine
            ' As in GetHeaderInfo, appending a Nothing read still leaves a string, so the ctr
            ' bound ends this loop.
            Do Until rd_data Is Nothing
                ctr = ctr + 1
                rd_data = rd_data + vbCr + my_file.ReadLine
                If ctr > 255 Then Exit Do
            Loop
            my_file.Close()

            rd_line = rd_data.Replace(vbCr, "").Replace(vbLf, "")
            ' "Lower Limit:" has 12 characters, so +13 skips the following space. Four characters
            ' are then read as a decimal number: "Lower Limit: 12  " gives 12 after Trim.
            pos_end = InStr(rd_line, "Lower Limit:") + 13
            tmp_string = Trim(Mid(rd_line, pos_end, 4))
            tmp_discr_lims(1) = Convert.ToInt32(tmp_string, 10)

            pos_end = InStr(rd_line, "Upper Limit:") + 13
            InTmpPos = InStr(rd_line, "Stop Condition")
            ' The upper limit normally runs up to the "Stop Condition" label. If that label lies
            ' more than 20 characters past the value start, only four characters are taken
            ' instead.
            If InTmpPos > (pos_end + 20) Then
                InTmpPos = pos_end + 4
            End If
            tmp_string = Trim(Mid(rd_line, pos_end, InTmpPos - pos_end))
            tmp_discr_lims(2) = Convert.ToInt32(tmp_string, 10)

            ' The search for the second pair starts at the "Stop Condition" position, so the PSD1
            ' labels before it are not found again.
            rd_line = Mid(rd_line, InTmpPos, Len(rd_data) - InTmpPos)
            tmp_pos = InStr(rd_line, "Lower Limit:")
            If tmp_pos > 0 Then
                tmp_string = Trim(Mid(rd_line, tmp_pos + 13, 4))
                tmp_discr_lims(3) = Convert.ToInt32(tmp_string, 10)
                pos_end = InStr(rd_line, "Upper Limit:") + 13
                ' The PSD2 upper limit ends at the "Multiplexer" label.
                InTmpPos = InStr(rd_line, "Multiplexer")
                tmp_string = Trim(Mid(rd_line, pos_end, InTmpPos - pos_end))
                tmp_discr_lims(4) = Convert.ToInt32(tmp_string, 10)
            End If

        Catch ex As Exception
            ' The fallback reads max_chan and data_typ of child_property(idx), so callers set both
            ' before calling, as LoadFileData does after Child_Init. The second pair is filled
            ' only for EGY_2 windows.
            tmp_discr_lims(1) = 1
            tmp_discr_lims(2) = child_property(idx).max_chan
            If (child_property(idx).data_typ = EGY_2) Then
                tmp_discr_lims(3) = 1
                tmp_discr_lims(4) = child_property(idx).max_chan
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads a calculation file of 32 Calc_Table lines followed by up to 8192 channel values, the
    ''' layout SaveCalcData writes to .acd. Type, minimum and sum come from the matching header
    ''' through GetHeaderInfo, and the values go to a new child window.
    ''' </summary>
    Private Sub LoadCalcData(ByVal FileName As String)
        Dim new_win As Byte, data_type As Byte, _
            msg_string As String = "", tmp_string As String = ""
        Dim ctr_row As Integer, ctr_col As Integer = 1
        Dim max_y As Integer = 0, min_y As Integer
        Dim tmp_long As Long = 0
        Dim dat_data(8192) As Integer

        SelectedFile = FileName
        ' FileName is still the data file opened below. GetHeaderInfo handles its own errors, so
        ' the load goes on with whatever type it managed to set.
        GetHeaderInfo(data_type, min_y, tmp_long)
        ' These tests follow the numeric order of the type constants: codes below EGY_2 count as
        ' PSD1 and codes above POS_1 as PSD2.
        If data_type < EGY_2 Then msg_string = " from PSD1"
        If data_type > POS_1 Then msg_string = " from PSD2"

        Try
            Dim mFile As New System.IO.StreamReader(FileName)
            ' tmp_string starts as "" and only ReadLine can make it Nothing, so the loop runs
            ' until the file ends or 8192 values are stored.
            Do Until tmp_string Is Nothing
                If ctr_row < 32 Then
                    tmp_string = mFile.ReadLine
                    Calc_Table(ctr_row + 1) = CByte(tmp_string)
                    If CByte(tmp_string) > 0 Then
                        ' Calc_Counter only grows here, by one for each nonzero table entry, and
                        ' this method does not reset it.
                        Calc_Counter += 1
                    End If
                Else
                    If ctr_col > 8192 Then Exit Do
                    tmp_string = mFile.ReadLine
                    dat_data(ctr_col) = CInt(tmp_string)
                    If dat_data(ctr_col) > max_y Then
                        max_y = dat_data(ctr_col)
                    End If
                    ctr_col = ctr_col + 1
                End If
                ctr_row += 1
            Loop
            mFile.Close()

            ' A return of 0 from GetNewWinIdx means no window was given, and the loaded values are
            ' dropped.
            new_win = GetNewWinIdx()
            If new_win = 0 Then Exit Sub
            child_property(new_win).min_chan = 1
            ' Channels are stored from 1, as SaveCalcData writes them from min_chan; the read of
            ' the end of the file stored one more, a 0.
            child_property(new_win).max_chan = ctr_col - 2
            child_property(new_win).max_y = max_y
            child_property(new_win).sum_cts = tmp_long
            child_property(new_win).min_y = min_y
            child_property(new_win).title = "Calculated Data: " + FileName + msg_string

            ' Child_Init runs before data_typ, the flags and clr_data are set. raw_data then
            ' receives the whole 8193-slot array, not one cut to max_chan.
            Child_Init(new_win)
            child_property(new_win).data_typ = data_type
            child_property(new_win).Dyn_Flg = False
            child_property(new_win).Zoom_Idx = MAX_WIN_IDX
            ReDim child_property(new_win).clr_data(child_property(new_win).max_chan)
            raw_data(new_win) = dat_data

            ' For energy data the limits start out as the full channel range.
            If ((data_type = EGY_1) Or _
                (data_type = EGY_2)) Then
                child_property(new_win).lo_limit = child_property(new_win).min_chan
                child_property(new_win).up_limit = child_property(new_win).max_chan
            End If

        Catch ex As Exception
            MsgBox(ex.Message, 48, " Load Calc-File")
            FILE_ERR_FLG = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes a multi-frame acquisition: one .inf with txt_Info, then for each frame an energy
    ''' and/or position file named with a three-digit frame number, such as "run_001.egy" for frame
    ''' 0. Each file holds a -1 block for PSD1 and a -2 block for PSD2, the layout LoadFileData
    ''' reads.
    ''' </summary>
    Private Sub SaveMultiDaq()
        Dim tmp_str As String
        Dim answer As Integer
        Dim ctr_row As Integer
        Dim pos As Integer

        ' With no file name, multi-frame mode ends and nothing is written.
        If SelectedFile = "" Then
            MULTI_DAQ = False
            MenueItems_DaqStatus()
            Exit Sub
        End If
        ' The extension is stripped because the frame suffix and extension are added for each file
        ' below, so "run.egy" becomes "run".
        pos = InStrRev(SelectedFile, ".")
        If pos Then
            SelectedFile = Mid(SelectedFile, 1, pos - 1)
        End If

        tmp_str = SelectedPath & "\" & SelectedFile & ".inf"
        If System.IO.File.Exists(tmp_str) Then
            ' answer stays 0 when no file exists. That differs from vbNo (7), so the write
            ' proceeds.
            answer = MsgBox("File '" + SelectedFile + ".inf" + "' already exists!" + vbCrLf + _
                                 "Overwrite?", vbYesNo, Nothing)
        End If

        ' Only the .inf is checked for an existing file. The frame files are opened with
        ' StreamWriter's default mode, which replaces any existing contents.
        If Not (answer = vbNo) Then
            System.IO.File.WriteAllText(tmp_str, txt_Info.Text)
            Me.Cursor = Cursors.WaitCursor
            ' LoadProtocol sets first_frame to 1 and last_frame to the number of entries, so this
            ' loop writes one set of files per protocol entry. Three entries give frames 0 to 2
            ' and names _001 to _003.
            For frame As Byte = 0 To (last_frame - first_frame)
                If save_dat_typ And 1 Then
                    ' The format "0##" pads to three digits, so frame+1 = 7 gives "007".
                    tmp_str = SelectedPath & "\" & SelectedFile & "_" + Format(frame + 1, "0##") + ".egy"
                    Dim my_file As New System.IO.StreamWriter(tmp_str)
                    If mux_psd1_active > 0 Then
                        ' Transfer_EGY1 is called before each frame's PSD1 block, and its target
                        ' raw_data(1) is what gets written, using window 1's channel count.
                        ' Windows 1 and 3 hold energy data and windows 2 and 4 position data, for
                        ' PSD1 and PSD2 respectively.
                        Call Transfer_EGY1(raw_data(1))
                        my_file.WriteLine(-1)
                        For ctr_row = 1 To child_property(1).max_chan
                            my_file.WriteLine(raw_data(1)(ctr_row))
                        Next
                    End If
                    If mux_psd2_active > 0 Then
                        Call Transfer_EGY2(raw_data(3))
                        my_file.WriteLine(-2)
                        For ctr_row = 1 To child_property(3).max_chan
                            my_file.WriteLine(raw_data(3)(ctr_row))
                        Next
                    End If
                    my_file.Close()
                End If

                If save_dat_typ And 2 Then
                    tmp_str = SelectedPath & "\" & SelectedFile & "_" + Format(frame + 1, "0##") + ".pos"
                    Dim my_file As New System.IO.StreamWriter(tmp_str)
                    If mux_psd1_active > 0 Then
                        Call Transfer_POS1(raw_data(2))
                        my_file.WriteLine(-1)
                        For ctr_row = 1 To child_property(2).max_chan
                            my_file.WriteLine(raw_data(2)(ctr_row))
                        Next
                    End If
                    If mux_psd2_active > 0 Then
                        Call Transfer_POS2(raw_data(4))
                        my_file.WriteLine(-2)
                        For ctr_row = 1 To child_property(4).max_chan
                            my_file.WriteLine(raw_data(4)(ctr_row))
                        Next
                    End If
                    my_file.Close()
                End If
            Next
            ' Only after all frames are written does multi-frame mode end and the menu update. A
            ' No answer skips both.
            MULTI_DAQ = False
            MenueItems_MultiDaq()
            Me.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Reads a protocol file into multi_par as one pair of values per frame and sets last_frame to
    ''' the number of pairs. A ".mtc" file is comma-separated with a header line and uses its
    ''' columns 2 and 3. Other files carry the stop mode on their second line and "a,b" pairs from
    ''' the fourth line on.
    ''' </summary>
    Private Sub LoadProtocol(ByVal FileName As String)
        Dim file_typ As String
        Dim ctr_row As Integer, ctr_col As Integer, pos As Integer, num_struct As String()
        Dim tmp_data(MAX_FRAMES - 1, 3) As Long
        Dim rd_data As String

        ' first_frame is fixed at 1 and last_frame reset to 0, so an early return below leaves
        ' last_frame at 0.
        first_frame = 1
        last_frame = 0
        ' The format is chosen by the last three characters of the name, compared in lower case.
        file_typ = LCase(Mid(FileName, FileName.Length - 2, 3))

        Try
            Dim my_file As System.IO.StreamReader = System.IO.File.OpenText(FileName)
            If file_typ = "mtc" Then
                num_struct = Split(my_file.ReadLine(), ",")
                Do While my_file.Peek() <> -1
                    num_struct = Split(my_file.ReadLine(), ",")
                    ' Only rows with exactly four fields and a numeric first field count. Other
                    ' rows, such as blank or text lines, are skipped.
                    If num_struct.Length = 4 And IsNumeric(num_struct(0)) Then
                        For ctr_col = 0 To 3
                            tmp_data(ctr_row, ctr_col) = CLng(num_struct(ctr_col))
                        Next
                        ctr_row = ctr_row + 1
                    End If
                    ' ctr_row indexes the rows of tmp_data, whose first index runs from 0 to
                    ' MAX_FRAMES-1.
                    If ctr_row > (MAX_FRAMES - 1) Then
                        MsgBox("Protocol-File has more than 255 entries!" & vbCrLf & _
                               "File has been truncated." & vbCrLf, MsgBoxStyle.Information, " Warning Protocol")
                        Exit Do
                    End If
                Loop
                ReDim multi_par(ctr_row - 1, 1)
                For ctr_col = 0 To (ctr_row - 1)
                    multi_par(ctr_col, 0) = tmp_data(ctr_col, 2)
                    multi_par(ctr_col, 1) = tmp_data(ctr_col, 3)
                Next
            Else
                ReDim tmp_data(MAX_FRAMES - 1, 1)
                rd_data = my_file.ReadLine
                Do Until rd_data Is Nothing
                    If ctr_row > (MAX_FRAMES - 1 + 3) Then
                        MsgBox("Protocol-File has more than 255 entries!" & vbCrLf & _
                               "File has been truncated." & vbCrLf, MsgBoxStyle.Information, " Warning Protocol")
                        Exit Do
                    End If
                    If ctr_row < 3 Then
                        If ctr_row = 1 Then
                            ' The separator positions are combined with Or. When only one kind of
                            ' separator is present, the others are 0 and pos is its position, so
                            ' "100,5" gives 4.
                            pos = InStr(rd_data, ",") Or InStr(rd_data, ";") Or InStr(rd_data, ":")
                            If pos = 0 Then
                                ' Without a separator, the last character of the second line is
                                ' the stop mode. Otherwise it is the character right after the
                                ' separator.
                                StopMode = Mid(rd_data, rd_data.Length, 1)
                            Else
                                StopMode = Mid(rd_data, pos + 1, 1)
                            End If
                        End If
                    Else
                        pos = InStr(rd_data, ",") Or InStr(rd_data, ";") Or InStr(rd_data, ":")
                        ' For "100,5" with pos 4, Left takes "100" and Right takes the one
                        ' character "5".
                        tmp_data(ctr_row - 3, 0) = CLng(Strings.Left(rd_data, pos - 1))
                        ' A 0 in either column ends the list. The file is closed and the method
                        ' returns before multi_par is resized, so last_frame stays 0.
                        If tmp_data(ctr_row - 3, 0) = 0 Then
                            my_file.Close()
                            Exit Sub
                        Else
                            tmp_data(ctr_row - 3, 1) = CLng(Strings.Right(rd_data, rd_data.Length - pos))
                        End If

                        If tmp_data(ctr_row - 3, 1) = 0 Then
                            my_file.Close()
                            Exit Sub
                        End If
                    End If
                    rd_data = my_file.ReadLine
                    ctr_row = ctr_row + 1
                Loop
                ' Rows 3 to ctr_row-1 were data, so the last index is ctr_row - 4. Three header
                ' lines and five pairs leave ctr_row at 8 and indexes 0 to 4.
                ReDim multi_par(ctr_row - 4, 1)
                For ctr_col = 0 To (ctr_row - 4)
                    multi_par(ctr_col, 0) = tmp_data(ctr_col, 0)
                    multi_par(ctr_col, 1) = tmp_data(ctr_col, 1)
                Next
            End If
            ' After the copy loop ctr_col equals the number of pairs, here 5, and that becomes
            ' last_frame.
            last_frame = CByte(ctr_col)
            my_file.Close()

        Catch ex As Exception
            MsgBox(ex.Message, 48, " Load File")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the active child window's calculation: a .hdr with the info text and user comment,
    ''' then the data file. The window index comes from the active MDI child's Tag, and that
    ''' window's channel range bounds the values written.
    ''' </summary>
    Private Sub SaveCalcData()
        Dim answer As Integer
        Dim tmp_byte As Byte = CByte(MdiMain.ActiveMdiChild.Tag)
        Dim data_typ As Byte = child_property(tmp_byte).data_typ
        Dim ctr As Integer
        Dim data_min As Integer = child_property(tmp_byte).min_chan
        Dim data_max As Integer = child_property(tmp_byte).max_chan
        Dim pos As Integer
        Dim tmp_str As String

        ' The extension is stripped so that ".hdr" and the data extension can be added, so
        ' "calc.acd" becomes "calc".
        pos = InStrRev(SelectedFile, ".")
        If pos Then
            SelectedFile = Mid(SelectedFile, 1, pos - 1)
        End If

        tmp_str = SelectedPath + "\" + SelectedFile + ".hdr"
        If System.IO.File.Exists(tmp_str) Then
            answer = MsgBox("File '" + SelectedFile + ".hdr" + "' already exists!" + vbCrLf + _
                                 "Overwrite?", vbYesNo, Nothing)
        End If

        ' Later checks reuse answer. When a data file does not exist yet, answer keeps the earlier
        ' reply, which cannot be vbNo once this point is reached.
        If Not (answer = vbNo) Then
            System.IO.File.WriteAllText(tmp_str, txt_Info.Text + vbCrLf + txt_Comment.Text)
            Me.Dispose()

            ' Bit &H80 of fsel_mode selects the .bcd name; otherwise the .acd file is written.
            If (fsel_mode And &H80) = &H80 Then
                tmp_str = SelectedPath + "\" + SelectedFile + ".bcd"
                If System.IO.File.Exists(tmp_str) Then
                    answer = MsgBox("File '" + SelectedFile + ".bcd" + "' already exists!" + vbCrLf + _
                                         "Overwrite?", vbYesNo, Nothing)
                End If
                If Not (answer = vbNo) Then

                    Dim fs As System.IO.FileStream
                    fs = New System.IO.FileStream(tmp_str, IO.FileMode.Create, IO.FileAccess.Write)

                    For ctr = 1 To 32
                    Next

                    For ctr = data_min To data_max
                    Next
                    fs.Close()
                End If
            Else
                tmp_str = SelectedPath + "\" + SelectedFile + ".acd"
                If System.IO.File.Exists(tmp_str) Then
                    answer = MsgBox("File '" + SelectedFile + ".acd" + "' already exists!" + vbCrLf + _
                                         "Overwrite?", vbYesNo, Nothing)
                End If
                If Not (answer = vbNo) Then

                    Dim my_file As New System.IO.StreamWriter(tmp_str)

                    ' The 32 Calc_Table entries come first, as LoadCalcData and the previews
                    ' expect. The values from min_chan to max_chan, taken from raw_data(0),
                    ' follow.
                    For ctr = 1 To 32
                        my_file.WriteLine(CInt(Math_Defs.Calc_Table(ctr)))
                    Next

                    For ctr = data_min To data_max
                        my_file.WriteLine(raw_data(0)(ctr))
                    Next

                    my_file.Close()
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Saves acquired data: the .inf with info text and comment, then a .egy and/or a .pos file in
    ''' ASCII, as the save_dat_typ bits ask. Each file holds a "-1" block when PSD1 is active and a
    ''' "-2" block when PSD2 is active.
    ''' </summary>
    Private Sub SaveAcquData()
        Dim tmp_str1 As String
        Dim tmp_str2 As String
        Dim answer As Integer
        Dim tmp_byte As Byte = CByte(MdiMain.ActiveMdiChild.Tag)
        Dim pos As Integer

        Dim data_typ As Byte = child_property(tmp_byte).data_typ
        Dim xmin As Integer = child_property(tmp_byte).min_chan
        Dim xmax As Integer = child_property(tmp_byte).max_chan
        Dim ctr As Integer

        pos = InStrRev(SelectedFile, ".")
        If pos Then
            SelectedFile = Mid(SelectedFile, 1, pos - 1)
        End If

        tmp_str1 = SelectedPath + "\" + SelectedFile + ".inf"
        If System.IO.File.Exists(tmp_str1) Then
            answer = MsgBox("File '" + SelectedFile + ".inf" + "' already exists!" + vbCrLf + _
                                 "Overwrite?", vbYesNo, Nothing)
        End If

        If Not (answer = vbNo) Then
            System.IO.File.WriteAllText(tmp_str1, txt_Info.Text + vbCrLf + txt_Comment.Text)
            Me.Dispose()

            ' Bit 1 writes the energy windows: 1 for PSD1 and 3 for PSD2.
            If (save_dat_typ And 1) > 0 Then
                tmp_str2 = ".egy"
                tmp_str1 = SelectedPath + "\" + SelectedFile + tmp_str2
                If System.IO.File.Exists(tmp_str1) Then
                    answer = MsgBox("File '" + SelectedFile + tmp_str2 + "' already exists!" + vbCrLf + _
                                         "Overwrite?", vbYesNo, Nothing)
                End If

                If Not (answer = vbNo) Then

                    Dim my_file As New System.IO.StreamWriter(tmp_str1, False, System.Text.Encoding.ASCII)

                    If mux_psd1_active > 0 Then
                        my_file.WriteLine("-1")
                        For ctr = 1 To child_property(1).max_chan
                            my_file.WriteLine(CStr(raw_data(1)(ctr)))
                        Next
                    End If
                    If mux_psd2_active > 0 Then
                        my_file.WriteLine("-2")
                        For ctr = 1 To child_property(3).max_chan
                            my_file.WriteLine(CStr(raw_data(3)(ctr)))

                        Next
                    End If
                    my_file.Close()
                End If
            End If

            ' Bit 2 writes the position windows: 2 for PSD1 and 4 for PSD2.
            If (save_dat_typ And 2) > 0 Then
                tmp_str2 = ".pos"
                tmp_str1 = SelectedPath + "\" + SelectedFile + tmp_str2
                If System.IO.File.Exists(tmp_str1) Then
                    answer = MsgBox("File '" + SelectedFile + tmp_str2 + "' already exists!" + vbCrLf + _
                                         "Overwrite?", vbYesNo, Nothing)
                End If

                If Not (answer = vbNo) Then

                    Dim my_file As New System.IO.StreamWriter(tmp_str1, False, System.Text.Encoding.ASCII)

                    If mux_psd1_active > 0 Then
                        my_file.WriteLine("-1")
                        For ctr = 1 To child_property(2).max_chan
                            my_file.WriteLine(CStr(raw_data(2)(ctr)))

                        Next
                    End If
                    If mux_psd2_active > 0 Then
                        my_file.WriteLine("-2")
                        For ctr = 1 To child_property(4).max_chan
                            my_file.WriteLine(CStr(raw_data(4)(ctr)))
                        Next
                    End If
                    my_file.Close()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads a DAQ text file. A first line of -1 starts a PSD1 block that a -2 line ends, and -2
    ''' starts a PSD2 block. Any other first line means plain values without markers, for which the
    ''' user picks type and source. In OPEN_REF mode the data become the reference data instead of
    ''' a new window.
    ''' </summary>
    Private Sub LoadFileData(ByVal FileName As String)
        ' channel_ctr counts PSD1 or plain values and abschluss counts PSD2 values. Both arrays
        ' have 8193 slots, with channels stored from index 1.
        Dim abschluss As Integer, msg_str As String
        Dim channel_ctr As Integer = 0, max_cts As Integer = 0, tmp_count As Long = 0
        Dim dat_data(8192) As Integer, tmp_data(8192) As Integer
        Dim data_typ As Byte, new_win As Byte
        Dim my_file As System.IO.StreamReader = Nothing

        SelectedFile = FileName
        Try
            my_file = New System.IO.StreamReader(FileName)
            msg_str = my_file.ReadLine()
            If CInt(msg_str) = -1 Then
                ' The data kind comes from the first character of the three-character extension:
                ' "run.egy" gives "E" and "run.pos" gives "P". Anything else asks the user, with
                ' the source fixed to PSD1 and its group disabled.
                If UCase(Mid(FileName, FileName.Length - 2, 1)) = "P" Then
                    data_typ = POS_1
                ElseIf UCase(Mid(FileName, FileName.Length - 2, 1)) = "E" Then
                    data_typ = EGY_1
                Else
                    MsgBox("Unknown Data Type!" & vbCrLf + "Define 'Data-Typ' and 'Data-Source'" & vbCrLf + "in the next dialog box to proceed!", MsgBoxStyle.Information, " Unknown File Format")
                    ExtDataDef.RB_Src_PSD1.Checked = True
                    ExtDataDef.GroupBox2.Enabled = False
                    ExtDataDef.ShowDialog()
                    If ExtDataDef.RB_Typ_EGY.Checked Then
                        data_typ = EGY_1
                    End If
                    If ExtDataDef.RB_Typ_POS.Checked Then
                        data_typ = POS_1
                    End If
                End If

                ' The loop stores values from index 1 until a -2 line or the end of the file. At
                ' the end ReadLine returns Nothing, CInt turns it into 0, and that 0 is stored as
                ' well, which is why the count is reduced below.
                Do Until msg_str Is Nothing
                    channel_ctr += 1
                    If (channel_ctr > 8192) Then Exit Do
                    msg_str = my_file.ReadLine
                    If CInt(msg_str) = -2 Then Exit Do
                    dat_data(channel_ctr) = CInt(msg_str)
                    If (dat_data(channel_ctr) > max_cts) Then
                        max_cts = dat_data(channel_ctr)
                    End If
                    tmp_count = tmp_count + dat_data(channel_ctr)
                Loop
                ' After "-1", 10, 20, 30 and the end of the file, channel_ctr is 4 and becomes 3.
                ' After "-1", 10, 20, "-2" it is 3 and becomes 2. ReDim Preserve then trims the
                ' array to channels 1..count.
                channel_ctr -= 1
                ReDim Preserve dat_data(channel_ctr)

                ' In reference mode the values and their statistics go to the reference globals,
                ' and no window is opened.
                If fsel_mode = OPEN_REF Then
                    ReDim ref_data(channel_ctr)
                    dat_name = FileName
                    ref_data = dat_data
                    RefData_xmax = channel_ctr
                    RefData_ymax = max_cts
                    RefData_sum = tmp_count
                Else
                    new_win = GetNewWinIdx()
                    If new_win > 0 Then
                        raw_data(new_win) = dat_data
                        child_property(new_win).min_chan = 1
                        child_property(new_win).max_chan = channel_ctr
                        child_property(new_win).max_y = max_cts
                        child_property(new_win).sum_cts = tmp_count
                        child_property(new_win).title = "Loaded DAQ-Data from PSD1: " & FileName
                        Child_Init(new_win)              ' Daten eintragen
                        child_property(new_win).data_typ = data_typ
                        child_property(new_win).Dyn_Flg = False
                        child_property(new_win).Zoom_Idx = MAX_WIN_IDX
                        ReDim child_property(new_win).clr_data(channel_ctr)
                        ' Odd type codes read their discriminator limits from the .inf file.
                        ' GetDiscrLimits runs after Child_Init and after data_typ is set, because
                        ' its fallback reads both from the window.
                        If (data_typ Mod 2) = 1 Then
                            Call GetDiscrLimits(new_win)
                            child_property(new_win).lo_limit = tmp_discr_lims(1)
                            child_property(new_win).up_limit = tmp_discr_lims(2)
                        End If
                    End If
                End If

                ' msg_str holds the -2 line that ended the PSD1 block, or Nothing at the end.
                If CInt(msg_str) = -2 Then
                    If UCase(Mid(FileName, FileName.Length - 2, 1)) = "P" Then
                        data_typ = POS_2
                    ElseIf UCase(Mid(FileName, FileName.Length - 2, 1)) = "E" Then
                        data_typ = EGY_2
                    Else
                        MsgBox("Unknown Data Type!" & vbCrLf + "Define 'Data-Typ' and 'Data-Source'" & vbCrLf + "in the next dialog box to proceed!", MsgBoxStyle.Information, " Unknown File Format")
                        ExtDataDef.RB_Src_PSD2.Checked = True
                        ExtDataDef.GroupBox2.Enabled = False
                        ExtDataDef.ShowDialog()
                        If ExtDataDef.RB_Typ_EGY.Checked Then
                            data_typ = EGY_2
                        End If
                        If ExtDataDef.RB_Typ_POS.Checked Then
                            data_typ = POS_2
                        End If
                    End If

                    max_cts = 0
                    tmp_count = 0
                    ' In OPEN_REF mode no window was created, so new_win is 0 and this block is
                    ' skipped.
                    If new_win Then
                        ' The PSD2 block uses the PSD1 channel count as its bound. Once abschluss
                        ' passes channel_ctr the loop ends, and the decrement below leaves exactly
                        ' that count, for example 2 after two values.
                        Do Until msg_str Is Nothing
                            abschluss += 1
                            If abschluss > channel_ctr Then Exit Do
                            msg_str = my_file.ReadLine
                            tmp_data(abschluss) = CInt(msg_str)
                            If tmp_data(abschluss) > max_cts Then
                                max_cts = tmp_data(abschluss)
                            End If
                            tmp_count = tmp_count + tmp_data(abschluss)
                        Loop
                        my_file.Close()
                        abschluss -= 1
                        ReDim Preserve tmp_data(abschluss)

                        If fsel_mode = OPEN_REF Then
                            ReDim ref_data(abschluss)
                            dat_name = FileName
                            ref_data = tmp_data
                            RefData_xmax = abschluss
                            RefData_ymax = max_cts
                            RefData_sum = tmp_count
                        Else
                            new_win = GetNewWinIdx()
                            If new_win > 0 Then
                                raw_data(new_win) = tmp_data
                                child_property(new_win).min_chan = 1
                                child_property(new_win).max_chan = abschluss
                                child_property(new_win).max_y = max_cts
                                child_property(new_win).sum_cts = tmp_count
                                child_property(new_win).title = "Loaded DAQ-Data from PSD2: " & FileName
                                Child_Init(new_win)              ' Daten eintragen
                                child_property(new_win).data_typ = data_typ
                                child_property(new_win).Dyn_Flg = False
                                child_property(new_win).Zoom_Idx = MAX_WIN_IDX
                                ReDim child_property(new_win).clr_data(abschluss)
                                If (data_typ Mod 2) = 1 Then
                                    Call GetDiscrLimits(new_win)
                                    ' The PSD2 limits are indices 3 and 4 of tmp_discr_lims.
                                    child_property(new_win).lo_limit = tmp_discr_lims(3)
                                    child_property(new_win).up_limit = tmp_discr_lims(4)
                                End If
                            End If
                        End If
                    End If
                End If
                my_file.Close()
            ElseIf CInt(msg_str) = -2 Then     ' PSD2 (begin byte)
                If UCase(Mid(FileName, FileName.Length - 2, 1)) = "P" Then
                    data_typ = POS_2
                ElseIf UCase(Mid(FileName, FileName.Length - 2, 1)) = "E" Then
                    data_typ = EGY_2
                Else
                    MsgBox("Unknown Data Type!" & vbCrLf + "Define 'Data-Typ' and 'Data-Source'" & vbCrLf + "in the next dialog box to proceed!", MsgBoxStyle.Information, " Unknown File Format")
                    ExtDataDef.RB_Src_PSD2.Checked = True
                    ExtDataDef.GroupBox2.Enabled = False
                    ExtDataDef.ShowDialog()
                    If ExtDataDef.RB_Typ_EGY.Checked Then
                        data_typ = EGY_2
                    End If
                    If ExtDataDef.RB_Typ_POS.Checked Then
                        data_typ = POS_2
                    End If
                End If

                max_cts = 0
                tmp_count = 0
                ' A file that starts with -2 holds only PSD2 data. Up to 8192 values are read,
                ' with the same end-of-file handling as the PSD1 loop.
                Do Until msg_str Is Nothing
                    abschluss += 1
                    If abschluss > 8192 Then Exit Do
                    msg_str = my_file.ReadLine
                    tmp_data(abschluss) = CInt(msg_str)
                    If tmp_data(abschluss) > max_cts Then
                        max_cts = tmp_data(abschluss)
                    End If
                    tmp_count = tmp_count + tmp_data(abschluss)
                Loop
                my_file.Close()
                abschluss -= 1
                ReDim Preserve tmp_data(abschluss)
                If fsel_mode = OPEN_REF Then
                    ReDim ref_data(abschluss)
                    dat_name = FileName
                    ref_data = tmp_data
                    RefData_xmax = abschluss
                    RefData_ymax = max_cts
                    RefData_sum = tmp_count
                Else
                    new_win = GetNewWinIdx()
                    If new_win > 0 Then
                        raw_data(new_win) = tmp_data
                        child_property(new_win).min_chan = 1
                        child_property(new_win).max_chan = abschluss
                        child_property(new_win).max_y = max_cts
                        child_property(new_win).sum_cts = tmp_count
                        child_property(new_win).title = "Loaded DAQ-Data from PSD1: " & FileName
                        Child_Init(new_win)              ' Daten eintragen
                        child_property(new_win).data_typ = data_typ
                        child_property(new_win).Dyn_Flg = False
                        child_property(new_win).Zoom_Idx = MAX_WIN_IDX
                        ReDim child_property(new_win).clr_data(abschluss)
                        If (data_typ Mod 2) = 1 Then
                            Call GetDiscrLimits(new_win)
                            child_property(new_win).lo_limit = tmp_discr_lims(3)
                            child_property(new_win).up_limit = tmp_discr_lims(4)
                        End If
                    End If
                End If
            Else
                MsgBox("Unknown Data Type!" & vbCrLf + "Define 'Data-Typ' and 'Data-Source'" & vbCrLf + "in the next dialog box to proceed!", MsgBoxStyle.Information, " Unknown File Format")
                ' Here both source and type come from the dialog. If no source is checked,
                ' data_typ stays 0.
                ExtDataDef.ShowDialog()
                If ExtDataDef.RB_Src_PSD1.Checked Then
                    If ExtDataDef.RB_Typ_EGY.Checked Then
                        data_typ = EGY_1
                    End If
                    If ExtDataDef.RB_Typ_POS.Checked Then
                        data_typ = POS_1
                    End If
                ElseIf ExtDataDef.RB_Src_PSD2.Checked Then
                    If ExtDataDef.RB_Typ_EGY.Checked Then
                        data_typ = EGY_2
                    End If
                    If ExtDataDef.RB_Typ_POS.Checked Then
                        data_typ = POS_2
                    End If
                End If

                ' The first line, read to look for a marker, is the first value: read it again.
                my_file.BaseStream.Position = 0 : my_file.DiscardBufferedData()
                ' Without markers every line is a value. The lines are read into dat_data from
                ' index 1 with the same 8192 bound and trailing-0 handling.
                Do Until msg_str Is Nothing
                    channel_ctr += 1
                    If (channel_ctr > 8192) Then Exit Do
                    msg_str = my_file.ReadLine
                    dat_data(channel_ctr) = CInt(msg_str)
                    If (dat_data(channel_ctr) > max_cts) Then
                        max_cts = dat_data(channel_ctr)
                    End If
                    tmp_count = tmp_count + dat_data(channel_ctr)
                Loop
                my_file.Close()
                channel_ctr -= 1
                ReDim Preserve dat_data(channel_ctr)

                If max_cts > 2147483648.0 Then
                    MdiMain.TSMI_Tools.Enabled = False
                End If

                If fsel_mode = OPEN_REF Then
                    ReDim ref_data(channel_ctr)
                    dat_name = FileName
                    ref_data = dat_data
                    RefData_xmax = channel_ctr
                    RefData_ymax = max_cts
                    RefData_sum = tmp_count
                Else
                    new_win = GetNewWinIdx()
                    If new_win > 0 Then
                        child_property(new_win).min_chan = 1
                        child_property(new_win).max_chan = channel_ctr
                        child_property(new_win).max_y = max_cts
                        child_property(new_win).sum_cts = tmp_count
                        child_property(new_win).title = "Loaded DAQ-Data from PSD1: " & FileName
                        Child_Init(new_win)              ' Daten eintragen
                        child_property(new_win).data_typ = data_typ
                        child_property(new_win).Dyn_Flg = False
                        child_property(new_win).Zoom_Idx = MAX_WIN_IDX
                        ReDim child_property(new_win).clr_data(channel_ctr)
                        raw_data(new_win) = dat_data
                        If (data_typ Mod 2) = 1 Then
                            ' Plain files have no discriminator info, so the limits span the whole
                            ' channel range.
                            child_property(new_win).lo_limit = 1
                            child_property(new_win).up_limit = channel_ctr
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' my_file is declared outside the Try block so that it can be closed here. The error
            ' also sets FILE_ERR_FLG, so Button_Ok_Click keeps the form open.
            If my_file IsNot Nothing Then my_file.Close()
            MsgBox(ex.Message, 48, " Load DAQ-File")
            FILE_ERR_FLG = True
        End Try
    End Sub

    ''' <summary>
    ''' The three radio buttons choose the preview kind: RB_Text shows the companion text, RB_Data
    ''' the values and RB_Graph the bar graph. Focus goes back to the list after each switch.
    ''' </summary>
    Private Sub RB_Text_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Text.CheckedChanged
        If RB_Text.Checked Then
            pic_graph.Visible = False
            txt_Info.Visible = True
            Call Preview_Inf()
            FileListBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Switches to the value listing of the selected file.
    ''' </summary>
    Private Sub RB_Data_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Data.CheckedChanged
        If RB_Data.Checked Then
            pic_graph.Visible = False
            txt_Info.Visible = True
            Call Preview_Val()
            FileListBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Switches to the bar graph of the selected file.
    ''' </summary>
    Private Sub RB_Graph_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_Graph.CheckedChanged
        If RB_Graph.Checked Then
            txt_Info.Visible = False
            pic_graph.Visible = True
            Call Preview_Plot()
            FileListBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Checking sets bit 1, and unchecking turns it off with Xor. If no bit is left, the box is
    ''' checked again, which re-enters this handler and sets bit 1, so at least one file type always
    ''' stays selected.
    ''' </summary>
    Private Sub ChkBox_Egy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBox_Egy.CheckedChanged
        If ChkBox_Egy.Checked Then
            save_dat_typ = save_dat_typ Or &H1
        Else
            save_dat_typ = save_dat_typ Xor &H1
        End If
        If save_dat_typ = 0 Then
            ChkBox_Egy.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Lists every file of SelectedPath, without the extension filter that ExplorerOpen applies.
    ''' </summary>
    Private Sub DirListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FileListBox.DataSource = My.Computer.FileSystem.GetFiles(SelectedPath)
    End Sub

    ''' <summary>
    ''' Same dispatch as FileListBox_SelectedIndexChanged1, the handler bound to the list's event
    ''' through Handles.
    ''' </summary>
    Private Sub FileListBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case fsel_mode
            Case OPEN_DAQ, OPEN_MMP, OPEN_CLC, OPEN_REF
                If Me.RB_Text.Checked = True Then
                    Call Preview_Inf()
                End If
                If Me.RB_Data.Checked = True Then
                    Call Preview_Val()
                End If
                If Me.RB_Graph.Checked = True Then
                    Call Preview_Plot()
                End If
        End Select
    End Sub
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Sets the form up for fsel_mode when it is first shown. Save modes hide the list and preview
    ''' and stack the text boxes. Open modes read the last folder from the ini file and run the open
    ''' dialog at once, closing the form if it is cancelled.
    ''' </summary>
    Private Sub File_Select_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim ini_file As String = Basic_Routines.ini_path & INI_NAME

        ' save_dat_typ starts from the shared save_typ, so the check boxes show the last choice.
        save_dat_typ = Basic_Routines.save_typ
        Select Case fsel_mode
            Case SAVE_DAQ
                txt_Comment.Visible = True
                lbl_Files.Visible = False
                GBox_Prev.Visible = False
                FileListBox.Visible = False
                pic_graph.Visible = False
                GBox_DaTyp.Location = New System.Drawing.Point(6, 6)
                GBox_DaTyp.Visible = True
                txt_Comment.ReadOnly = False
                txt_Info.ReadOnly = True
                GBox_DaTyp.Top = 6
                GBox_DaTyp.Height = 38
                ' The boxes are stacked 6 pixels apart: txt_Info at 6+38+6 = 50, txt_Comment at
                ' 50+300+6 = 356 and the buttons at 356+100+6 = 462. The form height is 462 plus
                ' the button height plus 46.
                txt_Info.Top = (GBox_DaTyp.Top + GBox_DaTyp.Height + 6)
                txt_Info.Height = 300
                txt_Comment.Top = (txt_Info.Top + txt_Info.Height + 6)
                txt_Comment.Height = 100
                Button_Ok.Top = (txt_Comment.Top + txt_Comment.Height + 6)
                Button_Explorer.Top = Button_Ok.Top
                Button_ESC.Top = Button_Ok.Top
                Me.Height = (Button_Ok.Top + Button_Ok.Height + 46)
                Button_Explorer.Enabled = False
                ' Option Strict Off lets the numeric results convert to Boolean: bit 1 drives the
                ' energy box, and (save_dat_typ And 2)/2, which is 1 or 0, drives the position
                ' box.
                ChkBox_Egy.Checked = save_dat_typ And 1
                ChkBox_Pos.Checked = ((save_dat_typ And 2) / 2)

                SelectedPath = Basic_Routines.Get_File_Path(ini_file, 1, INI_SECT1, DAQ_SAVE)
                FilePattern = "Phoenix|*.e??;*.p??|" & _
                              "Position|*.p??|" & _
                              "Energy|*.e??"
                CaptionTitle = " Save Acquired Data"
                Me.Text = CaptionTitle
                txt_Info.Text = Basic_Routines.MyFile_Info
                txt_Comment.Text = "User Comments:" & vbCrLf
                ' After ExplorerSave, Button_Ok_Click compares SelectedFile with this key name. If
                ' it is unchanged, the save dialog returned no file and nothing is written.
                SelectedFile = DAQ_SAVE

            Case SAVE_CLC
                txt_Comment.Visible = True
                lbl_Files.Visible = False
                GBox_Prev.Visible = False
                FileListBox.Visible = False
                pic_graph.Visible = False
                GBox_DaTyp.Visible = False
                txt_Comment.ReadOnly = False
                txt_Info.ReadOnly = True
                txt_Info.Top = 6
                txt_Info.Height = 200
                txt_Comment.Top = (txt_Info.Top + txt_Info.Height + 6)
                txt_Comment.Height = 100
                Button_Ok.Top = (txt_Comment.Top + txt_Comment.Height + 6)
                Button_Explorer.Top = Button_Ok.Top
                Button_ESC.Top = Button_Ok.Top
                Me.Height = (Button_Ok.Top + Button_Ok.Height + 46)
                Button_Explorer.Enabled = False

                SelectedPath = Basic_Routines.Get_File_Path(ini_file, 1, INI_SECT1, CALC_SAVE)
                FilePattern = "Calculation|*.acd;*.bcd;*.pcd;*.ecd"
                CaptionTitle = " Save Calculated Data"
                Me.Text = CaptionTitle
                txt_Info.Text = Basic_Routines.Myfile_comment
                txt_Comment.Text = "User Comments" & vbCrLf
                SelectedFile = CALC_SAVE

            Case SAVE_MMP
                lbl_Files.Visible = False
                GBox_Prev.Visible = False
                FileListBox.Visible = False
                pic_graph.Visible = False
                GBox_DaTyp.Visible = False
                txt_Comment.Visible = True
                txt_Info.ReadOnly = True
                txt_Comment.ReadOnly = False
                txt_Info.Top = 6
                txt_Info.Height = 300
                txt_Comment.Top = (txt_Info.Top + txt_Info.Height + 6)
                txt_Comment.Height = 100
                Button_Ok.Top = (txt_Comment.Top + txt_Comment.Height + 6)
                Button_Explorer.Top = Button_Ok.Top
                Button_ESC.Top = Button_Ok.Top
                Me.Height = (Button_Ok.Top + Button_Ok.Height + 46)
                Button_Explorer.Enabled = False

                SelectedPath = Basic_Routines.Get_File_Path(ini_file, 1, INI_SECT1, DAQ_SAVE)
                Me.Text = " Save Multiple Data"
                txt_Info.Text = Basic_Routines.Multi_Info
                txt_Comment.Text = "User Comments" & vbCrLf
                SelectedFile = MMP_SAVE

            Case OPEN_DAQ
                SelectedPath = Basic_Routines.Get_File_Path(ini_file, 1, INI_SECT1, DAQ_OPEN)
                CaptionTitle = " Open DAQ File"
                FilePattern = "Phoenix|*.e??;*.p??|" & _
                              "Position|*.p??|" & _
                              "Energy|*.e??|" & _
                              "All Files (*.*)|*.*"
                ' ExplorerOpen either fills SelectedFile and the list or clears SelectedFile on
                ' Cancel. The branch below then shows the text preview or closes the form.
                ExplorerOpen()

                If SelectedFile <> String.Empty Then
                    ' Checking RB_Text fires its handler, which runs Preview_Inf for the selected
                    ' file.
                    RB_Text.Checked = True
                    GBox_DaTyp.Visible = False
                    GBox_Prev.Visible = True
                    txt_Comment.Visible = False
                Else
                    Me.Close()
                End If

            Case OPEN_CLC
                SelectedPath = Basic_Routines.Get_File_Path(ini_file, 1, INI_SECT1, CALC_OPEN)
                CaptionTitle = " Open Calculation File"
                FilePattern = "Calculation|*.acd;*.bcd|" & _
                              "All Files (*.*)|*.*"
                ExplorerOpen()

                If SelectedFile <> String.Empty Then
                    RB_Text.Checked = True
                    GBox_DaTyp.Visible = False
                    GBox_Prev.Visible = True
                    txt_Comment.Visible = False
                Else
                    Me.Close()
                End If

            Case OPEN_REF
                SelectedPath = Basic_Routines.Get_File_Path(ini_file, 1, INI_SECT1, "ADD_Open")
                CaptionTitle = " Open Reference File"
                FilePattern = "Phoenix|*.e??;*.p??|" & _
                              "Position|*.p??|" & _
                              "Energy|*.e??|" & _
                              "Calculation|*.acd;*.bcd|" & _
                              "Ext. Data (*.asc;*.dat)|*.asc;*.dat;*.d0?;*.d1?;*.d2?;*.d3?|" & _
                              "All Files (*.*)|*.*"
                ExplorerOpen()

                If SelectedFile <> String.Empty Then
                    RB_Text.Checked = True
                    GBox_DaTyp.Visible = False
                    GBox_Prev.Visible = True
                    txt_Comment.Visible = False
                Else
                    Me.Close()
                End If

            Case OPEN_MMP
                SelectedPath = Basic_Routines.Get_File_Path(ini_file, 1, INI_SECT1, MMP_OPEN)
                FilePattern = "Protocol-File|*.mmp|" & _
                               "MTC-File|*.mtc|" & _
                               "Text-File|*.txt|" & _
                               "CSV-File|*.csv|" & _
                               "All Files (*.*)|*.*"
                CaptionTitle = " Load Protocol"
                Button_Explorer.Enabled = False
                txt_Info.Text = Nothing
                ExplorerOpen()

                If SelectedFile <> String.Empty Then
                    RB_Text.Checked = True
                    ' Protocol files have neither a value nor a graph preview, only their text.
                    RB_Data.Enabled = False
                    RB_Graph.Enabled = False
                    GBox_DaTyp.Visible = False
                    GBox_Prev.Visible = True
                    txt_Comment.Visible = False
                Else
                    Me.Close()
                End If
        End Select

        Select Case fsel_mode
            Case OPEN_DAQ, _
                 OPEN_CLC, _
                 OPEN_REF, _
                 OPEN_MMP
                If SelectedFile = String.Empty Then
                    Me.Dispose()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Each new list selection refreshes whichever preview is chosen. In save modes the list is
    ''' hidden and nothing happens here.
    ''' </summary>
    Private Sub FileListBox_SelectedIndexChanged1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileListBox.SelectedIndexChanged
        Select Case fsel_mode
            Case OPEN_DAQ, OPEN_MMP, OPEN_CLC, OPEN_REF
                If Me.RB_Text.Checked = True Then
                    Call Preview_Inf()
                End If
                If Me.RB_Data.Checked = True Then
                    Call Preview_Val()
                End If
                If Me.RB_Graph.Checked = True Then
                    Call Preview_Plot()
                End If
        End Select
    End Sub

    Private Sub Button_ESC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_ESC.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' In save modes this only reruns the save dialog; the save itself happens in Button_Ok_Click.
    ''' In open modes it reopens the open dialog, which refills the list, and then refreshes the
    ''' preview.
    ''' </summary>
    Private Sub Button_Explore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Explorer.Click
        If SelectedFile <> "" Then
            Select Case fsel_mode
                Case SAVE_DAQ, SAVE_CLC, SAVE_MMP
                    Call ExplorerSave()
                Case OPEN_DAQ, OPEN_CLC, OPEN_REF
                    Call ExplorerOpen()
                    If Me.RB_Text.Checked = True Then
                        Call Preview_Inf()
                    End If
                    If Me.RB_Data.Checked = True Then
                        Call Preview_Val()
                    End If
                    If Me.RB_Graph.Checked = True Then
                        Call Preview_Plot()
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Runs the action of the current mode. Open modes load the list selection, which is a full
    ''' path. Save modes first show the save dialog and save only if it returned a file. Each
    ''' successful action stores SelectedPath in the ini file under the mode's key.
    ''' </summary>
    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click
        Dim file_name As String, tmp_string As String

        If SelectedFile <> String.Empty Then
            Select Case fsel_mode
                Case OPEN_DAQ
                    file_name = FileListBox.SelectedItem.ToString
                    LoadFileData(file_name)
                    ' WritePrivateProfileString writes the folder to Phoenix.ini in the
                    ' APPLICATION section, so the next dialog in this mode starts there.
                    Call WritePrivateProfileString(INI_SECT1, DAQ_OPEN, SelectedPath, ini_path & "Phoenix.ini")

                Case OPEN_CLC
                    file_name = FileListBox.SelectedItem.ToString
                    LoadCalcData(file_name)
                    Call WritePrivateProfileString(INI_SECT1, CALC_OPEN, SelectedPath, ini_path & "Phoenix.ini")

                Case OPEN_REF
                    file_name = FileListBox.SelectedItem.ToString
                    LoadFileData(file_name)
                    Call WritePrivateProfileString(INI_SECT1, ADD_OPEN, SelectedPath, ini_path & "Phoenix.ini")

                Case OPEN_MMP
                    file_name = FileListBox.SelectedItem.ToString
                    LoadProtocol(file_name)
                    Call WritePrivateProfileString(INI_SECT1, MMP_OPEN, SelectedPath, ini_path & "Phoenix.ini")
                    ' SelectedFile still holds the full path chosen in ExplorerOpen, and that path
                    ' is shown on the DAQ settings form.
                    DAQ_Settings.lbl_MultiFile.Text = SelectedFile

                Case SAVE_DAQ
                    Call ExplorerSave()
                    ' If SelectedFile still equals DAQ_SAVE, ExplorerSave returned without a file,
                    ' so nothing is written.
                    If SelectedFile <> DAQ_SAVE Then
                        Call SaveAcquData()
                        Call WritePrivateProfileString(INI_SECT1, DAQ_SAVE, SelectedPath, ini_path & "Phoenix.ini")
                        save_typ = save_dat_typ
                        daq_saved = True
                        ' With daq_saved True, which counts as -1 in arithmetic, the value is
                        ' save_typ*2+1. Energy only (1) gives 3, position only (2) gives 5, and
                        ' both give 7. StopMode in hex follows, and USB_Ctrl_Trans sends the
                        ' string with SET_MODES.
                        tmp_string = Hex((save_typ * 2) - daq_saved) + Hex(StopMode)
                        Call USB_Ctrl_Trans(SET_MODES, tmp_string)
                    End If

                Case SAVE_CLC
                    Call ExplorerSave()
                    If SelectedFile <> CALC_SAVE Then
                        Call SaveCalcData()
                        Call WritePrivateProfileString(INI_SECT1, CALC_SAVE, SelectedPath, ini_path & "Phoenix.ini")
                    End If

                Case SAVE_MMP
                    Call ExplorerSave()
                    If SelectedFile <> MMP_SAVE Then
                        Call SaveMultiDaq()
                        Call WritePrivateProfileString(INI_SECT1, MMP_SAVE, SelectedPath, ini_path & "Phoenix.ini")
                        save_typ = save_dat_typ
                        daq_saved = True
                        tmp_string = Hex((save_typ * 2) - daq_saved) + Hex(StopMode)
                        Call USB_Ctrl_Trans(SET_MODES, tmp_string)
                    End If
            End Select
        End If
        ' After a failed load the form stays open so that another file can be chosen, and the flag
        ' is cleared for the next attempt.
        If FILE_ERR_FLG = True Then
            FILE_ERR_FLG = False
        Else
            Me.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Same scheme as ChkBox_Egy, for bit 2. If no bit would be left set, the position box is
    ''' checked again.
    ''' </summary>
    Private Sub ChkBox_Pos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBox_Pos.CheckedChanged
        If ChkBox_Pos.Checked Then
            save_dat_typ = save_dat_typ Or &H2
        Else
            save_dat_typ = save_dat_typ Xor &H2
        End If

        If save_dat_typ = 0 Then
            ChkBox_Pos.Checked = True
        End If
    End Sub

End Class
