' Draws acquired channel data into plot windows with raw GDI calls, and moves data and control
' messages over USB pipes. Both plotting routines repaint in place rather than clearing the
' window. For each x position they redraw the previous trace in the background color, using y
' values kept in the window's clr_data array, then draw the new value and store its y for the next
' pass. When data_typ is odd, data is split at lower and upper limits: red outside them, the
' foreground color between them. USB_Data_Xfer unpacks little-endian bins from one bulk read, and
' USB_Ctrl_Trans turns a hex command string into a control transfer.
Option Strict Off
Option Explicit On

Imports Jungo.usb_lib

Partial Module Basic_Routines

#Region "GDI support with API functions"
    ''' <summary>
    ''' Repaints one window's trace as connected line segments, one per x position from min_chan+1
    ''' to max_chan, where x is the channel number. Each segment first erases the old segment stored
    ''' in clr_data, then draws the new one. scalefact turns a count, or its natural log when
    ''' Log_Flg is set, into a y pixel; for example 40 counts at scalefact 0.5 give y = 20. dwg_data
    ''' is indexed by absolute channel, so it must cover min_chan through max_chan.
    ''' </summary>
    Public Sub WinDrawDynLines(ByVal dwg_data() As Integer, ByVal windx As Byte, ByVal scalefact As Double)
        'Routine draws lines on the internal window - first checking if the upper and/or lower
        'limits exist. WindSetup must be initialized before external call to this routine
        'This routine does not 'scroll' bitmap. It draws data in new color, then refreshes
        '  the old data with the background color

        Dim i, y1, y2, scrnmin, scrnmax As Integer
        Dim scrnY() As Integer
        Dim afterY As Integer
        Dim graph_hdc As Integer
        Dim gr As Graphics
        Dim pout As Integer
        Dim greater_rng As Integer
        Dim lesser_rng As Integer
        Dim Logflg As Boolean
        Dim windxtyp As Byte
        Dim col_cnt As Integer
        Dim BackPen As Integer
        Dim AfterPen As Integer
        Dim my_mark1, my_mark2, my_mark3, my_mark4 As Integer

        ' scrnY holds, at offset i - min_chan, the y pixel drawn last time at x = i, so it needs
        ' at least max_chan - min_chan + 1 elements; the loops overwrite it with the new y values
        ' so the next call can erase them.
        scrnY = child_property(windx).clr_data
        scrnmin = child_property(windx).min_chan
        scrnmax = child_property(windx).max_chan
        Logflg = child_property(windx).Log_Flg
        windxtyp = child_property(windx).data_typ
        ' The device context comes from a Graphics on the plot box; RestoreDC, ReleaseHdc and
        ' Dispose sit after the Try so they run even when drawing throws.
        gr = graphs(windx).PB_Plot.CreateGraphics
        graph_hdc = gr.GetHdc.ToInt32

        Try
            ' Marker positions are read only for the window that owns the markers; for any other
            ' window they stay 0, and the marker Select blocks are skipped by the same mrk_windx
            ' test.
            If mrk_windx = windx Then
                my_mark1 = child_property(windx).marker(1)
                my_mark2 = child_property(windx).marker(2)
                my_mark3 = child_property(windx).marker(3)
                my_mark4 = child_property(windx).marker(4)
            End If

            Call WinRescale(graph_hdc, windx, scrnmin, scrnmax)

            ' The flat line is erased at its previous height before the trace changes;
            ' WinDrawFlatLine repaints it at the end, but only in the branch without limits.
            If hom_windx = windx Then Call WinClearFlatLine(graph_hdc)

            ' An odd data_typ selects limit-split drawing; an even one draws the whole range in
            ' the foreground color as a single slice.
            If windxtyp Mod 2 = 1 Then

                'In the block below limit lines are drawn. 1st case is trivial, 2nd has two 'slices'
                ' 1st with the edge of old line over upper limit, 2nd from lower limit down

                If Not child_property(windx).Dyn_Flg Then
                    ' Without Dyn_Flg the window uses its own limits; in the Else branch Dyn_Flg
                    ' makes it take them from the child_property entry whose index is data_typ.
                    lesser_rng = child_property(windx).lo_limit
                    greater_rng = child_property(windx).up_limit
                Else
                    lesser_rng = child_property(windxtyp).lo_limit
                    greater_rng = child_property(windxtyp).up_limit
                End If

                ' The first slice ends at the lower limit or the right edge, whichever is smaller.
                ' Example: min_chan 0, max_chan 100, lo_limit 20 and up_limit 80 draw segments 1
                ' to 20 in red, 21 to 80 in the foreground color and 81 to 100 in red.
                If scrnmax < lesser_rng Then
                    pout = scrnmax
                Else
                    pout = lesser_rng
                End If
                For i = scrnmin + 1 To pout

                    ' Both slots still hold the previous pass's y values: each iteration
                    ' overwrites only its left slot, and only after the erase, so the right slot
                    ' is still old when the next iteration reads it as its left end. Storing
                    ' before erasing would erase at the new y and leave the old line on screen.
                    y1 = scrnY(i - scrnmin - 1)
                    y2 = scrnY(i - scrnmin)

                    ' A pen is created, selected and deleted for every segment. SelectObject
                    ' returns the pen it replaced, which is put back before DeleteObject so the
                    ' new pen is no longer selected when deleted. Here the replaced pen is kept in
                    ' AfterPen; the draw step below keeps it in afterY.
                    BackPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
                    AfterPen = SelectObject(graph_hdc, BackPen)
                    MoveToEx(graph_hdc, i - 1, y1, Nothing)
                    LineTo(graph_hdc, i, y2)
                    SelectObject(graph_hdc, AfterPen)
                    DeleteObject(BackPen)

                    ' Markers at this x are erased at the old y before the new segment is drawn.
                    ' Select Case runs only the first matching case, so if two markers share one
                    ' position only the lower-numbered one is handled.
                    If mrk_windx = windx Then
                        Select Case i
                            Case my_mark1
                                Call WinClearMarkers(graph_hdc, 1, my_mark1, y2)
                            Case my_mark2
                                Call WinClearMarkers(graph_hdc, 2, my_mark2, y2)
                            Case my_mark3
                                Call WinClearMarkers(graph_hdc, 3, my_mark3, y2)
                            Case my_mark4
                                Call WinClearMarkers(graph_hdc, 4, my_mark4, y2)
                        End Select
                    End If

                    ' Log scale uses the natural log: 100 counts at scalefact 10 give ln 100 * 10,
                    ' about 46.05, stored as 46 in the Integer. If either end of the segment is 0
                    ' or negative, both ends go to y = 0, so Math.Log only ever sees positive
                    ' counts.
                    If Logflg Then
                        If (dwg_data(i - 1) > 0) And (dwg_data(i) > 0) Then
                            y1 = Math.Log(dwg_data(i - 1)) * scalefact
                            y2 = Math.Log(dwg_data(i)) * scalefact
                        Else
                            y1 = 0
                            y2 = 0
                        End If
                    Else
                        y1 = dwg_data(i - 1) * scalefact
                        y2 = dwg_data(i) * scalefact
                    End If

                    ' Only the left end is stored; the right end becomes the left end of the next
                    ' iteration, and the last slot is written after all the loops.
                    scrnY(i - scrnmin - 1) = y1

                    ' Segments below the lower limit use a fixed red pen, not a color from fore.
                    AfterPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(255, 0, 0))
                    afterY = SelectObject(graph_hdc, AfterPen)
                    MoveToEx(graph_hdc, i - 1, y1, Nothing)
                    LineTo(graph_hdc, i, y2)
                    SelectObject(graph_hdc, afterY)
                    DeleteObject(AfterPen)

                    ' Markers are redrawn after the new segment so they sit on top of it.
                    If mrk_windx = windx Then
                        Select Case i
                            Case my_mark1
                                Call WinDrawMarkers(graph_hdc, 1, my_mark1, y2)
                            Case my_mark2
                                Call WinDrawMarkers(graph_hdc, 2, my_mark2, y2)
                            Case my_mark3
                                Call WinDrawMarkers(graph_hdc, 3, my_mark3, y2)
                            Case my_mark4
                                Call WinDrawMarkers(graph_hdc, 4, my_mark4, y2)
                        End Select
                    End If
                Next

                ' The second slice ends at the upper limit or the right edge, whichever is
                ' smaller.
                If scrnmax < greater_rng Then
                    pout = scrnmax
                Else
                    pout = greater_rng
                End If

                'The determination of second slice - below done in 3 possible cases for beginning 
                '  of slice - at begining of channel, at lower limit or where original end of line is coming in
                If scrnmin > lesser_rng Then
                    ' Example: with min_chan 50 and lo_limit 20 the first loop ran from 51 to 20
                    ' and drew nothing, so the middle slice starts at x = 51; with min_chan 0 it
                    ' starts at 21, just after the first slice.
                    col_cnt = scrnmin
                Else
                    col_cnt = lesser_rng
                End If

                ' If the lower limit is at or above the upper limit, or beyond max_chan, this loop
                ' runs zero times.
                For i = col_cnt + 1 To pout

                    ' Same erase-then-store order as the first slice, using the old y values still
                    ' in scrnY.
                    y1 = scrnY(i - scrnmin - 1)
                    y2 = scrnY(i - scrnmin)

                    BackPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
                    AfterPen = SelectObject(graph_hdc, BackPen)
                    MoveToEx(graph_hdc, i - 1, y1, Nothing)
                    LineTo(graph_hdc, i, y2)
                    SelectObject(graph_hdc, AfterPen)
                    DeleteObject(BackPen)

                    If mrk_windx = windx Then
                        Select Case i
                            Case my_mark1
                                Call WinClearMarkers(graph_hdc, 1, my_mark1, y2)
                            Case my_mark2
                                Call WinClearMarkers(graph_hdc, 2, my_mark2, y2)
                            Case my_mark3
                                Call WinClearMarkers(graph_hdc, 3, my_mark3, y2)
                            Case my_mark4
                                Call WinClearMarkers(graph_hdc, 4, my_mark4, y2)
                        End Select
                    End If

                    If Logflg Then
                        If (dwg_data(i - 1) > 0) And (dwg_data(i) > 0) Then
                            y1 = Math.Log(dwg_data(i - 1)) * scalefact
                            y2 = Math.Log(dwg_data(i)) * scalefact
                        Else
                            y1 = 0
                            y2 = 0
                        End If
                    Else
                        y1 = dwg_data(i - 1) * scalefact
                        y2 = dwg_data(i) * scalefact
                    End If

                    scrnY(i - scrnmin - 1) = y1

                    ' Segments between the limits use the window foreground color.
                    AfterPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(fore(0), fore(1), fore(2)))
                    afterY = SelectObject(graph_hdc, AfterPen)
                    MoveToEx(graph_hdc, i - 1, y1, Nothing)
                    LineTo(graph_hdc, i, y2)
                    SelectObject(graph_hdc, afterY)
                    DeleteObject(AfterPen)

                    If mrk_windx = windx Then
                        Select Case i
                            Case my_mark1
                                Call WinDrawMarkers(graph_hdc, 1, my_mark1, y2)
                            Case my_mark2
                                Call WinDrawMarkers(graph_hdc, 2, my_mark2, y2)
                            Case my_mark3
                                Call WinDrawMarkers(graph_hdc, 3, my_mark3, y2)
                            Case my_mark4
                                Call WinDrawMarkers(graph_hdc, 4, my_mark4, y2)
                        End Select
                    End If

                Next

                ' The clamp keeps the third slice from starting left of the window. For example,
                ' with up_limit 10 and min_chan 50 it would otherwise start at x = 11 and index
                ' scrnY with a negative offset.
                If pout < scrnmin Then pout = scrnmin

                ' The third slice covers everything right of the upper limit and is drawn in red
                ' like the first.
                For i = pout + 1 To scrnmax   ' scrn x-pos

                    y1 = scrnY(i - scrnmin - 1)
                    y2 = scrnY(i - scrnmin)

                    BackPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
                    AfterPen = SelectObject(graph_hdc, BackPen)
                    MoveToEx(graph_hdc, i - 1, y1, Nothing)
                    LineTo(graph_hdc, i, y2)
                    SelectObject(graph_hdc, AfterPen)
                    DeleteObject(BackPen)

                    If mrk_windx = windx Then

                        Select Case i
                            Case my_mark1
                                Call WinClearMarkers(graph_hdc, 1, my_mark1, y2)
                            Case my_mark2
                                Call WinClearMarkers(graph_hdc, 2, my_mark2, y2)
                            Case my_mark3
                                Call WinClearMarkers(graph_hdc, 3, my_mark3, y2)
                            Case my_mark4
                                Call WinClearMarkers(graph_hdc, 4, my_mark4, y2)
                        End Select
                    End If

                    If Logflg Then
                        If (dwg_data(i - 1) > 0) And (dwg_data(i) > 0) Then
                            y1 = Math.Log(dwg_data(i - 1)) * scalefact
                            y2 = Math.Log(dwg_data(i)) * scalefact
                        Else
                            y1 = 0
                            y2 = 0
                        End If
                    Else
                        y1 = dwg_data(i - 1) * scalefact
                        y2 = dwg_data(i) * scalefact
                    End If

                    scrnY(i - scrnmin - 1) = y1

                    AfterPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(255, 0, 0))
                    afterY = SelectObject(graph_hdc, AfterPen)
                    MoveToEx(graph_hdc, i - 1, y1, Nothing)
                    LineTo(graph_hdc, i, y2)
                    SelectObject(graph_hdc, afterY)
                    DeleteObject(AfterPen)

                    If mrk_windx = windx Then

                        Select Case i
                            Case my_mark1
                                Call WinDrawMarkers(graph_hdc, 1, my_mark1, y2)
                            Case my_mark2
                                Call WinDrawMarkers(graph_hdc, 2, my_mark2, y2)
                            Case my_mark3
                                Call WinDrawMarkers(graph_hdc, 3, my_mark3, y2)
                            Case my_mark4
                                Call WinDrawMarkers(graph_hdc, 4, my_mark4, y2)
                        End Select
                    End If
                Next

                'Continue function only if MUX flag is active!
                If mouse_action = SET_LIM AndAlso (windx = 1 Or (MUX_FLG And windx = 3)) Then

                    ' In limit-setting mode, window 1, or window 3 when MUX_FLG is set, gets two
                    ' full-height vertical lines at EgyDiscrLims(data_typ) and
                    ' EgyDiscrLims(data_typ + 1), in the bitwise complement of each background
                    ' component. VB And does not short-circuit, but comparison binds tighter, so
                    ' the test reads MUX_FLG And (windx = 3).
                    BackPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(Not back(0), Not back(1), Not back(2)))
                    AfterPen = SelectObject(graph_hdc, BackPen)
                    MoveToEx(graph_hdc, EgyDiscrLims(windxtyp), 0, Nothing)
                    LineTo(graph_hdc, EgyDiscrLims(windxtyp), GRAPH_MAX)
                    MoveToEx(graph_hdc, EgyDiscrLims(windxtyp + 1), 0, Nothing)
                    LineTo(graph_hdc, EgyDiscrLims(windxtyp + 1), GRAPH_MAX)
                    SelectObject(graph_hdc, AfterPen)
                    DeleteObject(BackPen)

                End If

                'Save last data for plotting below lower limit when data moves up during acquisition
                scrnY(scrnmax - scrnmin) = y2


            Else
                ' Without limits the whole range from min_chan+1 to max_chan is one slice in the
                ' foreground color, with the same erase, marker and store steps as above.
                For i = scrnmin + 1 To scrnmax   ' scrn x-pos

                    y1 = scrnY(i - scrnmin - 1)
                    y2 = scrnY(i - scrnmin)

                    BackPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
                    AfterPen = SelectObject(graph_hdc, BackPen)
                    MoveToEx(graph_hdc, i - 1, y1, Nothing)
                    LineTo(graph_hdc, i, y2)
                    SelectObject(graph_hdc, AfterPen)
                    DeleteObject(BackPen)

                    If mrk_windx = windx Then

                        Select Case i
                            Case my_mark1
                                Call WinClearMarkers(graph_hdc, 1, my_mark1, y2)
                            Case my_mark2
                                Call WinClearMarkers(graph_hdc, 2, my_mark2, y2)
                            Case my_mark3
                                Call WinClearMarkers(graph_hdc, 3, my_mark3, y2)
                            Case my_mark4
                                Call WinClearMarkers(graph_hdc, 4, my_mark4, y2)
                        End Select
                    End If

                    If Logflg Then
                        If (dwg_data(i - 1) > 0) And (dwg_data(i) > 0) Then
                            y1 = Math.Log(dwg_data(i - 1)) * scalefact
                            y2 = Math.Log(dwg_data(i)) * scalefact
                        Else
                            y1 = 0
                            y2 = 0
                        End If
                    Else
                        y1 = dwg_data(i - 1) * scalefact
                        y2 = dwg_data(i) * scalefact
                    End If

                    scrnY(i - scrnmin - 1) = y1

                    AfterPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(fore(0), fore(1), fore(2)))
                    afterY = SelectObject(graph_hdc, AfterPen)
                    MoveToEx(graph_hdc, i - 1, y1, Nothing)
                    LineTo(graph_hdc, i, y2)
                    SelectObject(graph_hdc, afterY)
                    DeleteObject(AfterPen)

                    If mrk_windx = windx Then

                        Select Case i
                            Case my_mark1
                                Call WinDrawMarkers(graph_hdc, 1, my_mark1, y2)
                            Case my_mark2
                                Call WinDrawMarkers(graph_hdc, 2, my_mark2, y2)
                            Case my_mark3
                                Call WinDrawMarkers(graph_hdc, 3, my_mark3, y2)
                            Case my_mark4
                                Call WinDrawMarkers(graph_hdc, 4, my_mark4, y2)
                        End Select
                    End If
                Next

                'Save last data for plotting below lower limit when data moves up during acquisition
                scrnY(scrnmax - scrnmin) = y2

                ' The flat line is drawn after the trace, so it lies on top of it.
                If hom_windx = windx Then Call WinDrawFlatLine(graph_hdc, scalefact)
            End If
        Catch ex As Exception
        End Try
        ' RestoreDC with -1 restores the most recently saved state of the device context. It runs
        ' whether or not drawing threw; because the Catch is empty, a failed pass leaves the
        ' window partly updated with no report.
        Call RestoreDC(graph_hdc, -1)
        ' ReleaseHdc must come before Dispose, since the Graphics cannot be used while its HDC is
        ' held.
        gr.ReleaseHdc()
        gr.Dispose()

    End Sub

    ''' <summary>
    ''' Reads SizeBytes bytes from the data pipe in one transfer. It copies the first StartByte
    ''' header bytes into parbyte unchanged and packs each following group of BytesPerBin bytes into
    ''' one UInt32 in mydata. DataMax and DataSum are only raised or added to, never reset, so the
    ''' caller must set their starting values. It returns USBMsg_inUse if the pipe was busy,
    ''' USBMsg_BufSize on a short read, and USBMsg_Ok otherwise.
    ''' </summary>
    Private Function USB_Data_Xfer(ByRef USBXferType As Byte, ByRef StartByte As Byte, ByRef BytesPerBin As Byte, ByRef SizeBytes As Integer, ByRef parbyte() As Byte, ByRef mydata() As UInt32, ByRef DataMax As Double, ByRef DataSum As Double) As String

        'USB_Data_Xfer transfers SizeBytes bytes from USB after loading the information 
        '  for the command byte and Size in Bytes into buffer
        '  Based on the type of configuration, the parallel type (parbyte indexed from 
        '  the StartByte, every BytesPerBin bytes) and serial data type (data in all bytes)
        '  are handled differently. The generated data buffer, mydata returns the data to 
        '  the calling program, while parbyte is used for both bytes of data and other
        '  configuration types capable of returning more than just data

        Dim k As UInt32 = 0
        Dim bytes_read As UInt32
        Dim byte_no As Integer       'byte index inside one bin
        Dim ByteCnt As Integer
        Dim TestCnt As Integer
        Dim MessVal As UInt32

        Dim SizeUsb As UInt32 = SizeBytes      'type conversion when calling USB
        Dim datbuf() As Byte = Nothing
        Dim my_report As Byte() = New Byte(7) {}
        Dim timeout As UInt32 = 1500

        ' ReDim with upper bound SizeBytes gives SizeBytes + 1 elements, one more than the
        ' transfer requests.
        ReDim datbuf(SizeBytes)
        ' A busy pipe is halted and the call returns without reading, leaving mydata, parbyte,
        ' DataMax and DataSum unchanged.
        If DataPipe.IsInUse Then
            DataPipe.HaltTransferOnPipe()
            Return USBMsg_inUse
        Else
            DataPipe.UsbPipeTransfer(True, k, datbuf, SizeUsb, bytes_read, my_report, timeout)
            ' A read shorter than requested is rejected before unpacking, so no partial data
            ' reaches mydata.
            If bytes_read <> SizeBytes Then
                Return USBMsg_BufSize
            End If
        End If

        'Transfer parallel configurations workspc (acquired from analog input 0).
        'Parallel outputs from port 0 are in first (StartByte) channel of workspace.
        '  Results get packed after StartByte - one byte of every BytesPerBin

        For ByteCnt = 1 To StartByte
            ' Header bytes before StartByte are copied as they are; with StartByte 0 this loop
            ' does nothing.
            parbyte(ByteCnt - 1) = datbuf(ByteCnt - 1)
        Next ByteCnt

        ' TestCnt starts at the number of bins the header covers; assigning the quotient to an
        ' Integer rounds it. Example: StartByte 8 and BytesPerBin 4 give 2, and since TestCnt is
        ' incremented before use, the first data bin lands in mydata(3), as if the header were
        ' bins 1 and 2.
        TestCnt = StartByte / BytesPerBin
        ' ByteCnt steps to the first byte of each bin; bytes_read equals SizeBytes here, because
        ' short reads have already returned.
        For ByteCnt = StartByte To bytes_read - 1 Step BytesPerBin
            TestCnt += 1
            'Next lines accomplish conversion to the 32b word
            For byte_no = 0 To BytesPerBin - 1
                ' Bytes within a bin are little-endian: byte number byte_no is weighted by
                ' 256^byte_no. For example, with BytesPerBin = 3, the bytes 10h, 02h, 00h give 16 +
                ' 2*256 = 528.
                MessVal = MessVal + datbuf(ByteCnt + byte_no) * 2 ^ (8 * byte_no)
            Next byte_no
            ' MessVal is stored and summed, then reset to 0 so the next bin starts clean; it
            ' starts at 0 for the first bin by default initialization.
            mydata(TestCnt) = MessVal
            DataSum += MessVal
            MessVal = 0
            ' Comparing against the value just stored leaves DataMax as the largest bin of this
            ' transfer, or the caller's starting value if that was larger.
            If DataMax < mydata(TestCnt) Then DataMax = mydata(TestCnt)
        Next ByteCnt
        Return USBMsg_Ok

    End Function

    ''' <summary>
    ''' Sends one control transfer described by CmdStrg, a string of hex digit pairs. The first 14
    ''' characters give seven setup bytes, and the seventh of these is the data length. For a write,
    ''' in_data supplies that many bytes as hex pairs; for a read, the bytes returned come back as
    ''' an uppercase hex string. A write returns USBMsg_Ok, and any exception inside the Try returns
    ''' USBMsg_CtrlErr.
    ''' </summary>
    Public Function USB_Ctrl_Trans(ByRef CmdStrg As String, Optional ByVal in_data As String = "") As String
        'This function transfers the control message CmdStrg through the CtrlPipe. Second argument 
        '  is the optional message in case of CTRL-OUT transfer. Return value is the return message 
        '   from the last CTRL-IN transfer

        Dim i As Integer
        Dim k, j As Byte
        Dim is_read As Boolean
        Dim options As UInt32 = 0
        Dim msg_size As UInt32 = 0
        Dim data_buf() As Byte = Nothing
        Dim my_report As Byte() = New Byte(7) {}
        Dim timeout As UInt32 = 1500
        Dim bytes_done As UInt32

        i = 1
        USB_Ctrl_Trans = ""

        Try
            ' Without a device the call returns USBMsg_NoHW before CmdStrg is parsed.
            If Not DEV_FLG Then
                Return USBMsg_NoHW
            End If
            ' Each pass reads two hex characters from 1-based position i, so my_report(7) is never
            ' set by this loop. Example: CmdStrg beginning with 0A1B puts 0Ah in my_report(0) and
            ' 1Bh in my_report(1). A character that is not a hex digit makes Convert.ToByte throw,
            ' which ends in USBMsg_CtrlErr.
            For j = 0 To 6
                my_report(j) = Convert.ToByte(Mid(CmdStrg, i, 2), 16)
                i = i + 2
            Next j
            ' The length comes from a single byte, so at most 255 data bytes, and data_buf is
            ' sized to exactly that count.
            msg_size = my_report(6)
            If msg_size > 0 Then ReDim data_buf(msg_size - 1)

            ' Bit 3 of the first hex digit is bit 7 of my_report(0). When it is set, the transfer
            ' reads from the device (is_read = True). Otherwise in_data is sent.
            Select Case (Convert.ToByte(Mid(CmdStrg, 1, 1), 16) And 8)
                ' Example: a leading digit C (binary 1100) gives 8 and a read; a leading 4 (binary
                ' 0100) gives 0 and a write.
                Case 0
                    is_read = False
                Case 8
                    is_read = True
            End Select

            ' in_data is consumed as consecutive hex pairs, one per data byte; for example
            ' msg_size 2 with in_data 01FF sends 01h and then FFh.
            If (is_read = False) And (msg_size > 0) Then
                i = 0
                For k = 0 To CByte(msg_size - 1)
                    data_buf(k) = Convert.ToByte(Mid(in_data, i + 1, 2), 16)
                    i = i + 2
                Next k
            End If

            bytes_done = 0
            ' The same buffer serves both directions: it is filled from in_data for a write and
            ' filled by the device for a read.
            CtrlPipe.UsbPipeTransfer(is_read, options, data_buf, msg_size, bytes_done, my_report, timeout)

            'Sample returns message back into output string
            If is_read Then              ' optional return strg interested only in CTRL-IN transfer
                ' Each byte becomes two hex characters, padded with a leading zero; for example
                ' 0Ah and FFh give 0AFF.
                For k = 0 To CByte(msg_size - 1)
                    If IsNumeric(data_buf(k)) Then
                        USB_Ctrl_Trans = USB_Ctrl_Trans & Hex(data_buf(k)).PadLeft(2, "0"c)
                    Else
                        If err_cnt < 255 Then err_cnt = err_cnt + 1
                        Return USBMsg_NoRet
                    End If
                Next k
            Else
                ' A write returns USBMsg_Ok without building a return string.
                Return USBMsg_Ok
            End If
        Catch ex As Exception
            Return USBMsg_CtrlErr
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Point-plot counterpart of WinDrawDynLines, with the same limit split, marker handling and
    ''' flat line. Each x position from min_chan to max_chan, min_chan included, gets one pixel
    ''' instead of a segment, so scrnY(i - min_chan) maps directly to x = i. Colors are fixed up
    ''' front: background for erasing, red outside the limits, and the foreground color inside them
    ''' or when no limits apply. A failed pass beeps.
    ''' </summary>
    Public Sub WinDrawDynPoints(ByVal dwg_data() As Integer, ByVal windx As Byte, ByVal scalefact As Double)
        'This routine draws data points in the window windx. Most of variables are same as the
        'WinDrawDynLines procedure

        Dim i, y1, scrnmin, scrnmax As Integer
        Dim scrnY() As Integer
        Dim graph_hdc As Integer
        Dim gr As Graphics
        Dim pout As Integer
        Dim greater_rng As Integer
        Dim lesser_rng As Integer
        Dim Logflg As Boolean
        Dim windxtyp As Byte
        Dim col_cnt As Integer
        Dim BackPen As Integer
        Dim AfterPen As Integer
        Dim bg_color As Integer
        Dim plt_color As Integer
        Dim fr_color As Integer
        Dim my_mark1, my_mark2, my_mark3, my_mark4 As Integer

        scrnY = child_property(windx).clr_data
        scrnmin = child_property(windx).min_chan
        scrnmax = child_property(windx).max_chan
        Logflg = child_property(windx).Log_Flg
        windxtyp = child_property(windx).data_typ
        gr = graphs(windx).PB_Plot.CreateGraphics
        graph_hdc = gr.GetHdc.ToInt32

        bg_color = RGB(back(0), back(1), back(2))
        fr_color = RGB(255, 0, 0)
        plt_color = RGB(fore(0), fore(1), fore(2))

        Try
            If mrk_windx = windx Then
                my_mark1 = child_property(windx).marker(1)
                my_mark2 = child_property(windx).marker(2)
                my_mark3 = child_property(windx).marker(3)
                my_mark4 = child_property(windx).marker(4)
            End If

            Call WinRescale(graph_hdc, windx, scrnmin, scrnmax)

            If hom_windx = windx Then Call WinClearFlatLine(graph_hdc)

            If windxtyp Mod 2 = 1 Then

                If Not child_property(windx).Dyn_Flg Then
                    lesser_rng = child_property(windx).lo_limit
                    greater_rng = child_property(windx).up_limit
                Else
                    lesser_rng = child_property(windxtyp).lo_limit
                    greater_rng = child_property(windxtyp).up_limit
                End If

                If scrnmax < lesser_rng Then
                    pout = scrnmax
                Else
                    pout = lesser_rng
                End If
                ' Unlike the line version, the first slice starts at min_chan itself, and the
                ' pixel at the lower limit is drawn red.
                For i = scrnmin To pout

                    ' The old y is read before the new value is computed: the pixel is erased at
                    ' the last pass's position, then scrnY is overwritten at the same index.
                    y1 = scrnY(i - scrnmin)

                    SetPixelV(graph_hdc, i, y1, bg_color)

                    If mrk_windx = windx Then
                        Select Case i
                            Case my_mark1
                                Call WinClearMarkers(graph_hdc, 1, my_mark1, y1)
                            Case my_mark2
                                Call WinClearMarkers(graph_hdc, 2, my_mark2, y1)
                            Case my_mark3
                                Call WinClearMarkers(graph_hdc, 3, my_mark3, y1)
                            Case my_mark4
                                Call WinClearMarkers(graph_hdc, 4, my_mark4, y1)
                        End Select
                    End If

                    If Logflg Then
                        If (dwg_data(i) > 0) Then
                            y1 = Math.Log(dwg_data(i)) * scalefact
                        Else
                            y1 = 0
                        End If
                    Else
                        y1 = dwg_data(i) * scalefact
                    End If

                    scrnY(i - scrnmin) = y1

                    SetPixelV(graph_hdc, i, y1, fr_color)

                    If mrk_windx = windx Then
                        Select Case i
                            Case my_mark1
                                Call WinDrawMarkers(graph_hdc, 1, my_mark1, y1)
                            Case my_mark2
                                Call WinDrawMarkers(graph_hdc, 2, my_mark2, y1)
                            Case my_mark3
                                Call WinDrawMarkers(graph_hdc, 3, my_mark3, y1)
                            Case my_mark4
                                Call WinDrawMarkers(graph_hdc, 4, my_mark4, y1)
                        End Select
                    End If
                Next

                If scrnmax < greater_rng Then
                    pout = scrnmax
                Else
                    pout = greater_rng
                End If

                If scrnmin > lesser_rng Then
                    ' col_cnt is one less than the first x of the middle slice. min_chan - 1 makes
                    ' the slice start at min_chan when the whole window lies above the lower limit
                    ' and the first loop drew nothing; otherwise it starts one past lo_limit,
                    ' which the first loop already drew. Example: min_chan 50 and lo_limit 20 give
                    ' a first loop from 50 to 20 that draws nothing, and the middle slice starts
                    ' at 50.
                    col_cnt = scrnmin - 1
                Else
                    col_cnt = lesser_rng
                End If

                For i = col_cnt + 1 To pout   ' scrn x-pos

                    y1 = scrnY(i - scrnmin)

                    SetPixelV(graph_hdc, i, y1, bg_color)

                    If mrk_windx = windx Then
                        Select Case i
                            Case my_mark1
                                Call WinClearMarkers(graph_hdc, 1, my_mark1, y1)
                            Case my_mark2
                                Call WinClearMarkers(graph_hdc, 2, my_mark2, y1)
                            Case my_mark3
                                Call WinClearMarkers(graph_hdc, 3, my_mark3, y1)
                            Case my_mark4
                                Call WinClearMarkers(graph_hdc, 4, my_mark4, y1)
                        End Select
                    End If

                    If Logflg Then
                        If (dwg_data(i) > 0) Then
                            y1 = Math.Log(dwg_data(i)) * scalefact
                        Else
                            y1 = 0
                        End If
                    Else
                        y1 = dwg_data(i) * scalefact
                    End If

                    scrnY(i - scrnmin) = y1

                    SetPixelV(graph_hdc, i, y1, plt_color)

                    If mrk_windx = windx Then

                        Select Case i
                            Case my_mark1
                                Call WinDrawMarkers(graph_hdc, 1, my_mark1, y1)
                            Case my_mark2
                                Call WinDrawMarkers(graph_hdc, 2, my_mark2, y1)
                            Case my_mark3
                                Call WinDrawMarkers(graph_hdc, 3, my_mark3, y1)
                            Case my_mark4
                                Call WinDrawMarkers(graph_hdc, 4, my_mark4, y1)
                        End Select
                    End If
                Next

                ' Clamped as in the line version so the third slice never starts left of the
                ' window.
                If pout < scrnmin Then pout = scrnmin

                For i = pout + 1 To scrnmax

                    y1 = scrnY(i - scrnmin)

                    SetPixelV(graph_hdc, i, y1, bg_color)

                    If mrk_windx = windx Then

                        Select Case i
                            Case my_mark1
                                Call WinClearMarkers(graph_hdc, 1, my_mark1, y1)
                            Case my_mark2
                                Call WinClearMarkers(graph_hdc, 2, my_mark2, y1)
                            Case my_mark3
                                Call WinClearMarkers(graph_hdc, 3, my_mark3, y1)
                            Case my_mark4
                                Call WinClearMarkers(graph_hdc, 4, my_mark4, y1)
                        End Select
                    End If

                    If Logflg Then
                        If (dwg_data(i) > 0) Then
                            y1 = CUInt(Math.Log(dwg_data(i)) * scalefact)
                        Else
                            y1 = 0
                        End If
                    Else
                        y1 = CUInt(dwg_data(i) * scalefact)
                    End If

                    scrnY(i - scrnmin) = y1

                    SetPixelV(graph_hdc, i, y1, fr_color)

                    If mrk_windx = windx Then

                        Select Case i
                            Case my_mark1
                                Call WinDrawMarkers(graph_hdc, 1, my_mark1, y1)
                            Case my_mark2
                                Call WinDrawMarkers(graph_hdc, 2, my_mark2, y1)
                            Case my_mark3
                                Call WinDrawMarkers(graph_hdc, 3, my_mark3, y1)
                            Case my_mark4
                                Call WinDrawMarkers(graph_hdc, 4, my_mark4, y1)
                        End Select
                    End If
                Next

                'Continue function only if MUX flag is active!
                If mouse_action = SET_LIM AndAlso (windx = 1 Or (MUX_FLG And windx = 3)) Then
                    ' Same limit-setting lines as in WinDrawDynLines, drawn after the points.
                    BackPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(Not back(0), Not back(1), Not back(2)))
                    AfterPen = SelectObject(graph_hdc, BackPen)
                    MoveToEx(graph_hdc, EgyDiscrLims(windxtyp), 0, Nothing)
                    LineTo(graph_hdc, EgyDiscrLims(windxtyp), GRAPH_MAX)
                    MoveToEx(graph_hdc, EgyDiscrLims(windxtyp + 1), 0, Nothing)
                    LineTo(graph_hdc, EgyDiscrLims(windxtyp + 1), GRAPH_MAX)
                    SelectObject(graph_hdc, AfterPen)
                    DeleteObject(BackPen)
                End If

            Else
                ' Without limits every x from min_chan to max_chan gets one pixel in the
                ' foreground color.
                For i = scrnmin To scrnmax   ' scrn x-pos

                    y1 = scrnY(i - scrnmin)

                    SetPixelV(graph_hdc, i, y1, bg_color)

                    If mrk_windx = windx Then

                        Select Case i
                            Case my_mark1
                                Call WinClearMarkers(graph_hdc, 1, my_mark1, y1)
                            Case my_mark2
                                Call WinClearMarkers(graph_hdc, 2, my_mark2, y1)
                            Case my_mark3
                                Call WinClearMarkers(graph_hdc, 3, my_mark3, y1)
                            Case my_mark4
                                Call WinClearMarkers(graph_hdc, 4, my_mark4, y1)
                        End Select
                    End If

                    If Logflg Then
                        If (dwg_data(i) > 0) Then
                            y1 = CUInt(Math.Log(dwg_data(i)) * scalefact)
                        Else
                            y1 = 0
                        End If
                    Else
                        y1 = CUInt(dwg_data(i) * scalefact)
                    End If

                    scrnY(i - scrnmin) = y1

                    SetPixelV(graph_hdc, i, y1, plt_color)

                    If mrk_windx = windx Then

                        Select Case i
                            Case my_mark1
                                Call WinDrawMarkers(graph_hdc, 1, my_mark1, y1)
                            Case my_mark2
                                Call WinDrawMarkers(graph_hdc, 2, my_mark2, y1)
                            Case my_mark3
                                Call WinDrawMarkers(graph_hdc, 3, my_mark3, y1)
                            Case my_mark4
                                Call WinDrawMarkers(graph_hdc, 4, my_mark4, y1)
                        End Select
                    End If
                Next
                If hom_windx = windx Then Call WinDrawFlatLine(graph_hdc, scalefact)
            End If
        Catch ex As Exception
            Beep()
        End Try
        Call RestoreDC(graph_hdc, -1)
        gr.ReleaseHdc()
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Erases a marker by painting over its vertical stroke from y_val to y_val + MARK_LEN at x =
    ''' m_pos, so it must get the same m_pos and y_val used to draw it; the plot routines pass the
    ''' old y before drawing the new trace. mark_no is not used: every marker is erased in the
    ''' background color.
    ''' </summary>
    Public Sub WinClearMarkers(ByVal hdc As Integer, ByVal mark_no As Byte, ByVal m_pos As Integer, _
            ByVal y_val As Integer)
        'Routine erases markers in the window before moving (assumes toolbar is off)

        Dim BackPen As Integer
        Dim AfterPen As Integer

        BackPen = CreatePen(PenStyle.PS_SOLID, 0, RGB(back(0), back(1), back(2)))
        AfterPen = SelectObject(hdc, BackPen)
        MoveToEx(hdc, m_pos, y_val, Nothing)
        LineTo(hdc, m_pos, y_val + MARK_LEN)
        SelectObject(hdc, AfterPen)
        DeleteObject(BackPen)
    End Sub

    ''' <summary>
    ''' Draws marker mark_no as a vertical stroke from y_val to y_val + MARK_LEN at x = m_pos, with
    ''' one fixed color per marker number. A mark_no outside 1 to 4 leaves mrk_clr at 0, which gives
    ''' a black stroke.
    ''' </summary>
    Public Sub WinDrawMarkers(ByVal hdc As Integer, ByVal mark_no As Byte, ByVal m_pos As Integer, _
            ByVal y_val As Integer)
        'Routine draws markers in the window 

        Dim PlotPen As Integer
        Dim AfterPen As Integer
        Dim mrk_clr As Integer

        Select Case mark_no
            Case 1
                mrk_clr = RGB(255, 0, 255) 'Violet
            Case 2
                mrk_clr = RGB(0, 255, 0) 'Green
            Case 3
                mrk_clr = RGB(0, 255, 255)  ' Light blue
            Case 4
                mrk_clr = RGB(255, 255, 0) 'Yellow
        End Select
        PlotPen = CreatePen(PenStyle.PS_SOLID, 0, mrk_clr)
        AfterPen = SelectObject(hdc, PlotPen)
        MoveToEx(hdc, m_pos, y_val, Nothing)
        LineTo(hdc, m_pos, y_val + MARK_LEN)
        SelectObject(hdc, AfterPen)
        DeleteObject(PlotPen)
    End Sub

    ''' <summary>
    ''' Draws the flood-mode flat line across the home window's channel range with a 7-pixel red
    ''' pen, at the height of AverageVal scaled by scf. The height is kept in FlatLine_AVG so
    ''' WinClearFlatLine can erase the line at the same place before the next redraw. Example:
    ''' AverageVal 201 at scf 0.25 gives 50.25 + 0.5 = 50.75 before it is stored. The range comes
    ''' from hom_windx; the plot routines call this only when drawing that window.
    ''' </summary>
    Public Sub WinDrawFlatLine(ByVal hdc As Integer, ByVal scf As Double)
        'Routine draws the flat line in flood mode

        Dim max As Integer
        Dim min As Integer
        Dim PlotPen As Integer
        Dim AfterPen As Integer
        Dim mark_clr As Integer

        max = child_property(hom_windx).max_chan
        min = child_property(hom_windx).min_chan

        mark_clr = RGB(255, 0, 0) 'red

        FlatLine_AVG = AverageVal * scf + 0.5

        'Draw line in Flood mode
        PlotPen = CreatePen(PenStyle.PS_SOLID, 7, mark_clr)
        AfterPen = SelectObject(hdc, PlotPen)

        MoveToEx(hdc, min, FlatLine_AVG, Nothing)
        LineTo(hdc, max, FlatLine_AVG)

        SelectObject(hdc, AfterPen)
        DeleteObject(PlotPen)

    End Sub

    ''' <summary>
    ''' Paints over the last flat line with the background color, using the same 7-pixel width and
    ''' the FlatLine_AVG height that WinDrawFlatLine stored, so the whole stroke is covered. It must
    ''' run before the next WinDrawFlatLine changes FlatLine_AVG, which is the order both plot
    ''' routines keep.
    ''' </summary>
    Public Sub WinClearFlatLine(ByVal hdc As Integer)
        'This routine clear flat line

        Dim max As Integer
        Dim min As Integer
        Dim BackPen As Integer
        Dim AfterPen As Integer
        Dim bg_color As Integer

        max = child_property(hom_windx).max_chan
        min = child_property(hom_windx).min_chan

        bg_color = RGB(back(0), back(1), back(2))

        BackPen = CreatePen(PenStyle.PS_SOLID, 7, bg_color)
        AfterPen = SelectObject(hdc, BackPen)

        MoveToEx(hdc, min, FlatLine_AVG, Nothing)
        LineTo(hdc, max, FlatLine_AVG)

        SelectObject(hdc, AfterPen)
        DeleteObject(BackPen)

    End Sub

    ''' <summary>
    ''' With MUX_FLG set, enables the PSD1 and PSD2 labels according to which mux_psd counts are
    ''' above zero; if neither is, the labels are left as they were. Without MUX_FLG it shows PSD1
    ''' and hides PSD2 through Visible and leaves Enabled alone, while the MUX branch never touches
    ''' Visible.
    ''' </summary>
    Public Sub Init_HVCDisp()

        'Purpose: Determine number of active PSD inputs. and enable active ones only.
        If MUX_FLG Then
            'If PSD1 and PSD2 are active:
            If mux_psd1_active > 0 And mux_psd2_active > 0 Then
                MdiMain.lbl_HVC_Det1.Enabled = True                                                  'PSD1 label
                MdiMain.lbl_HVC_Det2.Enabled = True                                                  'PSD2 label
                'If only PSD1 is active
            ElseIf mux_psd1_active > 0 And mux_psd2_active = 0 Then
                MdiMain.lbl_HVC_Det1.Enabled = True                                                  'PSD1 label
                MdiMain.lbl_HVC_Det2.Enabled = False                                                 'PSD2 label
                'If only PSD2 is active
            ElseIf mux_psd2_active > 0 And mux_psd1_active = 0 Then
                MdiMain.lbl_HVC_Det1.Enabled = False                                                 'PSD1 label
                MdiMain.lbl_HVC_Det2.Enabled = True                                                  'PSD2 label
            End If
        Else
            MdiMain.lbl_HVC_Det1.Visible = True                                                      'PSD1 label
            MdiMain.lbl_HVC_Det2.Visible = False                                                     'PSD2 label
        End If

    End Sub

End Module
