' Stand-in for the USB driver library: the simulated data-acquisition board (vendor 0x04B4,
' product 0x1002) behind the stand-in classes of usb_lib.vb. No hardware is touched.
'
' Control requests, as the programs' USB_Ctrl_Trans builds them: bmRequestType (C0 read, 40 write),
' bRequest (03 read, 01 and 02 commands without data, 04 write with data), wValue and its
' complement (the register), wIndex and its complement (the sub-address), wLength.
' Multi-byte register values are kept in the byte order the programs send them (big-endian hex
' text). The spectra on the data pipe are 32-bit little-endian words.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Threading

Namespace Jungo.usb_lib

    Friend Class SimBoard

        Friend Shared ReadOnly Instance As New SimBoard()
        ' Set after a hardware reset or a firmware download: the manager detaches and re-attaches.
        Friend ReadOnly Reconnect As New AutoResetEvent(False)

        Private Const NO_STOP As Long = &H7FFFFFFFFFFFL
        Private ReadOnly rates() As Double = {4000, 2500}       ' events per second, detector 1/2
        Private ReadOnly regs As New Dictionary(Of Integer, Byte())
        Private ReadOnly rnd As New Random(1002)
        Private ReadOnly clock As Stopwatch = Stopwatch.StartNew()

        Private generation As Integer, attached As Boolean
        Private fw() As Byte = {&H11, &H10}     ' type 1 (position sensitive detectors), version 1.16
        Private smem As Byte = &H1F              ' high nibble 1 = memory OK, low nibble F = no password
        Private status, resumeStatus As Integer  ' 0 idle, 1 running, 2 paused, 3 triggered, 4 preset, 6 wait
        Private selDet, selData As Integer       ' detector 0/1; spectrum 0..3 = EGY1, POS1, EGY2, POS2
        Private liveMode As Boolean
        Private stopTime As Long = 60
        Private lastT, trigAt, realTime As Double
        Private evFrac(1) As Double
        Private cntStop() As Long = {NO_STOP, NO_STOP, NO_STOP, NO_STOP}   ' EGY1, POS1, EGY2, POS2
        Private spec(3)() As UInteger
        Private sums(3) As Long
        Private fwData As List(Of Byte), fwTotal, fwSum As Integer
        ' Multiple measurements: the protocol (4004609F01FE..), its frames (idle s, preset), the
        ' frame running (status 11 idle, 5 active; 20 finished, 18 stopped) and the spectra kept
        ' of each finished frame, which later selects of a spectrum hand out one after another.
        Private protoData As List(Of Byte), protocolLeft As Integer
        Private ReadOnly frames As New List(Of Long())
        Private ReadOnly kept As New List(Of UInteger()())
        Private mFirst, mLast, mMode, mAct As Integer
        Private idleEnd As Double
        Private ReadOnly cursor() As Integer = {-1, -1, -1, -1}
        Private setupHi As Integer

        Private Sub New()
            Put(&H32, 1, {&HF0, &H0, 40, &H3, 10})   ' FFFF - 4095 PWM steps, 4000 V, MUX + HV module, 100 ms
            Put(&H32, 2, {&H0})                       ' no RTC card, 10 ms time base
            Put(&H33, 1, {25})                        ' dead time 2.5 µs
            Put(&H34, 1, {&H5, &HDC, 5, 1})           ' HVC: 1500 start counts, sensitivity 5, peak maximum
            Put(&H34, 2, {0, 100, 0, 200})            ' HVC constants: integral, proportional
            Put(&H40, 1, {&H64})                      ' 2^(16-6) position bins, 2^(14-4) energy bins
            Put(&H41, 1, {&H2, &H0}) : Put(&H41, 2, {&H3E, &H0})
            Put(&H41, 3, {&H2, &H0}) : Put(&H41, 4, {&H3E, &H0})
            Put(&H42, 1, {0})                         ' external rate meter shows total rate
            Put(&H43, 2, {0, 0, 0, 0, 0, 0, 0, 0, &H24, &H12, &H1, &H3, &H0, &H2, &H84, &H64})
            Put(&H50, 1, {1, 1})                      ' both detectors active
            Put(&H52, 1, {0})                         ' no trigger
            Put(&H60, 1, {0, 0, 60})                  ' stop time 60 s
            Put(&H61, 1, {0, 1, &H86, &HA0}) : Put(&H62, 1, {0, 1, &H86, &HA0})   ' 100000 counts
            Put(&H63, 1, {&H31})                      ' save type 1, saved, stop by real time
            Put(&H70, 1, {0})                         ' HV control off
            HVOff(1) : HVOff(2) : Resize()
        End Sub

#Region "Attachment"
        Friend Function Plug() As Integer
            SyncLock Me
                generation += 1 : attached = True : Return generation
            End SyncLock
        End Function

        Friend Sub Unplug()
            SyncLock Me
                attached = False
            End SyncLock
        End Sub

        Friend Function IsCurrent(ByVal gen As Integer) As Boolean
            SyncLock Me
                Return attached AndAlso gen = generation
            End SyncLock
        End Function
#End Region

#Region "Transfers"
        ' Returns the number of bytes transferred.
        Friend Function Control(ByVal isRead As Boolean, ByVal setup() As Byte, ByVal buffer() As Byte, ByVal size As Integer) As Integer
            SyncLock Me
                Advance()
                Dim req As Integer = setup(1), reg As Integer = setup(2), idx As Integer = setup(4)
                setupHi = setup(5)
                Dim n As Integer = If(buffer Is Nothing, 0, Math.Min(size, buffer.Length))
                If isRead Then
                    Dim data() As Byte = ReadReg(reg, idx)
                    n = Math.Min(n, setup(6) Or (CInt(setup(7)) << 8))
                    For i As Integer = 0 To n - 1
                        buffer(i) = If(i < data.Length, data(i), CByte(0))
                    Next
                    Return n
                End If
                Dim d(n - 1) As Byte
                If n > 0 Then Array.Copy(buffer, d, n)
                Select Case req
                    Case 1 : Command(reg, idx)
                    Case 2 : Switch(reg, idx)
                    Case 4 : WriteReg(reg, idx, d)
                End Select
                Return n
            End SyncLock
        End Function

        ' Data pipe: the 64-byte header of the selected spectrum's detector, then word i holds bin i
        ' (the programs put word i into channel i + 1, so bins 0..15 lie under the header).
        Friend Function ReadData(ByVal buffer() As Byte, ByVal size As Integer) As Integer
            SyncLock Me
                Advance()
                Dim n As Integer = Math.Min(size, If(buffer Is Nothing, 0, buffer.Length))
                Dim head() As UInteger = Header(selData \ 2), s() As UInteger = spec(selData)
                If cursor(selData) >= 0 AndAlso cursor(selData) < kept.Count Then s = kept(cursor(selData))(selData)
                For i As Integer = 0 To n \ 4 - 1
                    PutWord(buffer, 4 * i, If(i < 16, head(i), If(i < s.Length, s(i), 0UI)))
                Next
                Return n
            End SyncLock
        End Function
#End Region

#Region "Registers"
        Private Function ReadReg(ByVal reg As Integer, ByVal idx As Integer) As Byte()
            Select Case (reg << 8) Or idx
                Case &H1001 : Return {CByte(status)}
                Case &H2001, &H2002                      ' header words 6..15 of detector idx
                    Dim b(39) As Byte, head() As UInteger = Header(idx - 1)
                    For i As Integer = 0 To 9
                        PutWord(b, 4 * i, head(6 + i))
                    Next
                    Return b
                Case &H3001 : Return {smem}
                Case &H3101 : Return fw
                Case &H5301                              ' multiple measurements: first, last
                    For i As Integer = 0 To 3 : cursor(i) = -1 : Next
                    Return {CByte(mFirst), CByte(mLast)}
                Case &H5401, &H5501                      ' frame setupHi: idle, preset
                    Dim f As Long = If(setupHi >= 1 AndAlso setupHi <= frames.Count, frames(setupHi - 1)(If(reg = &H54, 0, 1)), 0)
                    Return {CByte((f >> 24) And &HFF), CByte((f >> 16) And &HFF), CByte((f >> 8) And &HFF), CByte(f And &HFF)}
            End Select
            Dim v() As Byte = Nothing
            Return If(regs.TryGetValue((reg << 8) Or idx, v), v, New Byte() {})
        End Function

        Private Sub WriteReg(ByVal reg As Integer, ByVal idx As Integer, ByVal d() As Byte)
            Select Case (reg << 8) Or idx
                Case &H1001 : stopTime = Value(d)                 ' time preset in s
                Case &H1002 : Put(&H50, 1, d)                     ' active detectors
                Case &H2001, &H2002 : cntStop(2 * selDet + 2 - idx) = Value(d)  ' 02 energy, 01 position
                Case &H3001, &H3002                               ' bin exponent: 01 energy, 02 position
                    Dim m As Integer = RegByte(&H4001, 0), v As Integer = If(d.Length > 0, d(0) And &HF, 0)
                    m = If(idx = 1, (m And &HF0) Or v, (m And &HF) Or (v << 4))
                    Put(&H40, 1, {CByte(m)}) : Resize()
                Case &H4001, &H4002 : Put(&H41, 2 * selDet + 3 - idx, d)    ' 02 low, 01 high limit
                Case &H7101, &H7102 : Put(&H71, idx, d) : Put(&H72, idx, d) ' HV set point
                Case &H8001 : Put(&H52, 1, d)                     ' trigger mode
                Case &H9201 : Put(&H32, 1, d, 2)                  ' max HV, flags, rate average
                Case &H9202 : Put(&H32, 2, d)                     ' clock and divider
                Case &H9301 : Put(&H33, 1, d)                     ' dead time
                Case &H9401, &H9402 : Put(&H34, idx, d)           ' HVC parameters, constants
                Case &H9601 : Put(&H43, 1, d) : smem = CByte((smem And &HF0) Or 1)  ' password
                Case &H9602 : Put(&H43, 2, d)                     ' serial number
                Case &HA001, &HA101, &HA201, &HA301 : Put(reg - &H40, 1, d)  ' presets, modes
                Case &HA401 : Put(&H80, 1, d)                     ' protocol file name
                Case &HB001 : Firmware(d)
                Case &H6001 : Protocol(d)
            End Select
        End Sub

        ' bRequest 01
        Private Sub Command(ByVal reg As Integer, ByVal idx As Integer)
            Select Case reg
                Case &H10 : Daq(idx)
                Case &H20, &H21
                    selData = Math.Max(0, Math.Min(3, idx - 1))
                    If kept.Count > 0 AndAlso (status = 18 OrElse status = 20) Then cursor(selData) = (cursor(selData) + 1) Mod kept.Count
                Case &H30 : smem = &HFF : regs.Remove(&H4301)     ' reset serial memory
                Case &H31 : If (smem >> 4) = &HF Then smem = &H1F ' set serial memory
                Case &H40 : Clear(2 * selDet + idx - 1)           ' 01 energy, 02 position spectrum
            End Select
        End Sub

        ' bRequest 02
        Private Sub Switch(ByVal reg As Integer, ByVal idx As Integer)
            Select Case reg
                Case &H10 : selDet = If(idx = 2, 1, 0)
                Case &H21 : HVOff(idx)
                Case &H30 : Put(&H70, 1, {CByte(If(idx = 1, 1, 0))})
                Case &H70 : Put(&H42, 1, {CByte(If(idx = 2, 1, 0))})
                Case &H80 : liveMode = (idx = 2)
                Case &H90 : Reset()
            End Select
        End Sub

        Private Sub Put(ByVal reg As Integer, ByVal idx As Integer, ByVal d() As Byte, Optional ByVal offset As Integer = 0)
            Dim key As Integer = (reg << 8) Or idx, v() As Byte = Nothing
            If Not regs.TryGetValue(key, v) OrElse v.Length < offset + d.Length Then
                Dim nv(offset + d.Length - 1) As Byte
                If v IsNot Nothing Then Array.Copy(v, nv, Math.Min(v.Length, nv.Length))
                v = nv
            End If
            Array.Copy(d, 0, v, offset, d.Length)
            regs(key) = v
        End Sub

        Private Function RegByte(ByVal key As Integer, ByVal i As Integer) As Integer
            Dim v() As Byte = Nothing
            Return If(regs.TryGetValue(key, v) AndAlso i < v.Length, CInt(v(i)), 0)
        End Function

        Private Function Word16(ByVal key As Integer) As Integer
            Return (RegByte(key, 0) << 8) Or RegByte(key, 1)
        End Function

        Private Shared Function Value(ByVal d() As Byte) As Long
            Dim v As Long
            For Each b As Byte In d
                v = (v << 8) Or b
            Next
            Return v
        End Function

        Private Shared Sub PutWord(ByVal b() As Byte, ByVal pos As Integer, ByVal w As UInteger)
            For k As Integer = 0 To 3
                If pos + k < b.Length Then b(pos + k) = CByte((w >> (8 * k)) And &HFFUI)
            Next
        End Sub

        Private Sub HVOff(ByVal idx As Integer)
            Put(&H71, idx, {&HFF, &HFF}) : Put(&H72, idx, {&HFF, &HFF})   ' FFFF = 0 V
        End Sub

        Private Sub Reset()
            status = 0 : realTime = 0 : selDet = 0 : selData = 0 : fwData = Nothing
            Resize() : HVOff(1) : HVOff(2) : Put(&H70, 1, {0})
            If (smem >> 4) = &HF Then smem = &H1F
            Reconnect.Set()
        End Sub

        ' Pages of 4004B04F01FE..: the first starts with an 8-byte header (page count, low 16 bits
        ' of the byte sum, index of the last byte); the last two bytes are the new firmware string.
        Private Sub Firmware(ByVal d() As Byte)
            If fwData Is Nothing Then
                If d.Length < 8 Then Return
                fwSum = (CInt(d(2)) << 8) Or d(3)
                fwTotal = CInt(Value({d(4), d(5), d(6), d(7)})) + 1
                fwData = New List(Of Byte)(d)
                fwData.RemoveRange(0, 8)
            Else
                fwData.AddRange(d)
            End If
            If fwData.Count < fwTotal AndAlso d.Length = 64 Then Return
            Dim sum As Integer
            For Each b As Byte In fwData
                sum = (sum + b) And &HFFFF
            Next
            If fwData.Count = fwTotal AndAlso fwTotal >= 2 AndAlso sum = fwSum Then
                fw = {fwData(fwTotal - 1), fwData(fwTotal - 2)}
            End If
            Reset()
        End Sub

        ' Chunks of 4004609F01FE..: a 4-byte header (chunk count, first and last frame, stop mode
        ' - 1 in the high nibble), then per frame the preset (4 bytes, 10 ms in time modes) and,
        ' unless the input trigger starts the frames, the idle time in s (2 bytes).
        Private Sub Protocol(ByVal d() As Byte)
            If protoData Is Nothing OrElse protocolLeft <= 0 Then
                protoData = New List(Of Byte)(d) : protocolLeft = If(d.Length > 0, CInt(d(0)), 0)
            Else
                protoData.AddRange(d)
            End If
            protocolLeft -= 1
            If protocolLeft > 0 Then Return
            frames.Clear()
            If protoData.Count < 4 Then Return
            mFirst = protoData(1) : mLast = protoData(2) : mMode = (protoData(3) >> 4) + 1
            Dim stride As Integer = If((RegByte(&H5201, 0) And 3) = 1, 4, 6)
            For p As Integer = 4 To protoData.Count - stride Step stride
                Dim idle As Long = If(stride = 6, (CLng(protoData(p + 4)) << 8) Or protoData(p + 5), 0)
                frames.Add({idle, Value({protoData(p), protoData(p + 1), protoData(p + 2), protoData(p + 3)})})
            Next
        End Sub

        ' The next frame's idle time begins, or the series is finished.
        Private Sub NextFrame(ByVal t As Double)
            If mAct >= frames.Count Then status = 20 : Return
            status = 11 : idleEnd = t + frames(mAct)(0)
        End Sub
#End Region

#Region "Acquisition"
        Private Sub Daq(ByVal cmd As Integer)
            Select Case cmd
                Case 1                                                        ' start
                    status = 1
                    If frames.Count > 0 Then mAct = 0 : kept.Clear() : NextFrame(clock.Elapsed.TotalSeconds)
                Case 3 : status = 0 : realTime = 0 : Resize() : frames.Clear() : kept.Clear()   ' restart: clear all
                Case 4 : If status = 2 OrElse status = 4 Then status = If(status = 2, resumeStatus, 1)
                Case 5                                                        ' stop (pause)
                    If status = 1 OrElse status = 3 OrElse status = 6 Then resumeStatus = status : status = 2
                    If status = 5 OrElse status = 11 Then status = 18         ' multiple measurements stopped
                Case 6 : status = 6 : trigAt = clock.Elapsed.TotalSeconds + 1 ' input trigger after 1 s
            End Select
        End Sub

        Private Sub Resize()
            Dim m As Integer = RegByte(&H4001, 0)
            Dim nE As Integer = 1 << (14 - Math.Min(m And &HF, 13)), nP As Integer = 1 << (16 - Math.Min(m >> 4, 15))
            For i As Integer = 0 To 3
                spec(i) = New UInteger(If(i Mod 2 = 0, nE, nP) - 1) {}
                sums(i) = 0
            Next
        End Sub

        Private Sub Clear(ByVal i As Integer)
            If i < 0 OrElse i > 3 Then Return
            Array.Clear(spec(i), 0, spec(i).Length) : sums(i) = 0
        End Sub

        Private Function LiveFraction(ByVal d As Integer) As Double
            Return Math.Max(0.1, 1 - rates(d) * RegByte(&H3301, 0) * 0.0000001)
        End Function

        ' Brings the simulated measurement up to the present moment.
        Private Sub Advance()
            Dim t As Double = clock.Elapsed.TotalSeconds, dt As Double = t - lastT
            lastT = t
            If status = 6 AndAlso t >= trigAt Then status = 3 : dt = Math.Min(dt, t - trigAt)
            If status = 11 AndAlso t >= idleEnd Then status = 5 : dt = t - idleEnd : realTime = 0 : Resize()
            If status <> 1 AndAlso status <> 3 AndAlso status <> 5 Then Return
            Dim done As Boolean, limit As Double = stopTime / If(liveMode, LiveFraction(0), 1)
            If status = 5 Then limit = If(mMode < 3, frames(mAct)(1) / 100.0, Double.MaxValue)
            If realTime + dt >= limit Then dt = Math.Max(0, limit - realTime) : done = True
            realTime += dt
            For d As Integer = 0 To 1
                If RegByte(&H5001, d) = 0 Then Continue For
                evFrac(d) += rates(d) * dt
                Dim n As Long = CLng(Math.Floor(evFrac(d)))
                evFrac(d) -= n
                For k As Long = 1 To n
                    If AddEvent(d) Then done = True : Exit For
                Next
            Next
            If status = 5 AndAlso mMode >= 3 Then done = sums(mMode - 3) >= frames(mAct)(1)
            If done AndAlso status = 5 Then
                kept.Add(CType(spec.Clone(), UInteger()())) : mAct += 1 : NextFrame(t)
            ElseIf done Then
                status = 4
            End If
        End Sub

        ' One event of detector d: a Gaussian line on a falling background in energy; inside the
        ' discriminator window it also counts in position. True when a count preset is reached.
        Private Function AddEvent(ByVal d As Integer) As Boolean
            Dim e As Double = If(rnd.NextDouble() < 0.8, Gauss(0.55 - 0.1 * d, 0.03), rnd.NextDouble() * rnd.NextDouble())
            If Not Bump(2 * d, e) Then Return False
            Dim v As Integer = CInt(e * 16384)
            If v >= Word16(&H4101 + 2 * d) AndAlso v <= Word16(&H4102 + 2 * d) Then
                Bump(2 * d + 1, If(rnd.NextDouble() < 0.7, Gauss(0.5 + 0.1 * d, 0.1), rnd.NextDouble()))
            End If
            Return sums(2 * d) >= cntStop(2 * d) OrElse sums(2 * d + 1) >= cntStop(2 * d + 1)
        End Function

        Private Function Bump(ByVal i As Integer, ByVal x As Double) As Boolean
            If x < 0 OrElse x >= 1 Then Return False
            spec(i)(CInt(Math.Floor(x * spec(i).Length))) += 1UI
            sums(i) += 1
            Return True
        End Function

        Private Function Gauss(ByVal mu As Double, ByVal sigma As Double) As Double
            Return mu + sigma * Math.Sqrt(-2 * Math.Log(1 - rnd.NextDouble())) * Math.Cos(2 * Math.PI * rnd.NextDouble())
        End Function

        ' Words 0..15 of detector d's header (0-based; the programs call them ParWord 1..16).
        Private Function Header(ByVal d As Integer) As UInteger()
            Dim w(15) As UInteger, running As Boolean = (status = 1 OrElse status = 3 OrElse status = 5)
            Dim live As Double = LiveFraction(d)
            ' Rates count per integration period (rate average x 10 ms) unless the clock flag says per second.
            Dim perPeriod As Double = If((RegByte(&H3202, 0) And 1) = 1, 1, RegByte(&H3201, 4) / 100.0)
            Dim r As UInteger = If(running AndAlso RegByte(&H5001, d) > 0, Clip(rates(d) * perPeriod), 0UI)
            w(2) = CUInt(sums(2 * d) And &HFFFFFFFFL) : w(3) = CUInt(sums(2 * d) >> 32)
            w(4) = CUInt(sums(2 * d + 1) And &HFFFFFFFFL) : w(5) = CUInt(sums(2 * d + 1) >> 32)
            w(7) = Clip(stopTime * 100.0)                                 ' preset of the frame, 10 ms
            If frames.Count > 0 Then                                      ' frames | frame - 1 | idle s
                Dim f As Integer = Math.Min(mAct, frames.Count - 1)
                w(6) = (CUInt(frames.Count) << 24) Or (CUInt(f) << 16) Or CUInt(Math.Max(0, Math.Min(&HFFFF, Math.Ceiling(idleEnd - clock.Elapsed.TotalSeconds))))
                w(7) = CUInt(frames(f)(1))
            End If
            w(8) = r : w(9) = r                                           ' ADC rate, energy rate
            w(10) = Clip(r * If(sums(2 * d) > 0, sums(2 * d + 1) / CDbl(sums(2 * d)), 1))   ' position rate
            w(11) = r                                                     ' detector rate
            w(12) = Clip(realTime * 100)                                  ' real time, 10 ms
            If running AndAlso RegByte(&H7001, 0) = 1 Then                    ' HVC target | actual
                w(13) = (CUInt(Word16(&H3401)) << 16) Or CUInt(Word16(&H3401))
            End If
            w(14) = Clip(stopTime * 100.0 / live)                         ' real time at live-time end, 10 ms
            w(15) = CUInt(status)
            Return w
        End Function

        Private Shared Function Clip(ByVal v As Double) As UInteger
            Return CUInt(Math.Max(0, Math.Min(UInteger.MaxValue, Math.Round(v))))
        End Function
#End Region

    End Class

End Namespace
