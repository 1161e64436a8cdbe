' Stand-in for the USB driver kit's .NET library (Jungo.usb_lib): only the members that the two
' programs call. It drives one simulated board (SimBoard.vb) instead of real hardware: no driver,
' no license check. Set the environment variable USB_STUB_BOARD=none to run with no board plugged in.
Option Strict Off
Option Explicit On

Imports System.Threading

Namespace Jungo.usb_lib

    Public Delegate Sub D_USER_ATTACH_CALLBACK(ByVal pDev As UsbDevice)
    Public Delegate Sub D_USER_DETACH_CALLBACK(ByVal pDev As UsbDevice)

    Public Class UsbDevice
        Private ReadOnly pipes As New ArrayList()
        Friend ReadOnly Generation As Integer

        Friend Sub New(ByVal gen As Integer)
            Generation = gen
            pipes.Add(New UsbPipe(Me, 0))        ' control pipe
            pipes.Add(New UsbPipe(Me, &H82))     ' bulk IN data pipe
        End Sub

        Public Function GetVid() As UShort
            Return &H4B4US
        End Function
        Public Function GetPid() As UShort
            Return &H1002US
        End Function
        Public Function ChangeAlternateSetting(ByVal a As UInteger, ByVal b As UInteger) As UInteger
            Return 0UI
        End Function
        Public ReadOnly Property DeviceDescription As String
            Get
                Return "Simulated data-acquisition board (USB stand-in, VID 0x04B4, PID 0x1002)"
            End Get
        End Property
        Public Function GetpPipesList() As ArrayList
            Return pipes
        End Function
    End Class

    Public Class UsbPipe
        ' Returned by UsbPipeTransfer when the device has gone (reset, firmware download).
        Private Const ERR_NO_DEVICE As UInteger = &HC0000005UI
        Private ReadOnly dev As UsbDevice
        Private ReadOnly num As UInteger
        Private busy As Integer

        Friend Sub New(ByVal owner As UsbDevice, ByVal pipeNum As UInteger)
            dev = owner : num = pipeNum
        End Sub

        Public Function GetPipeNum() As UInteger
            Return num
        End Function
        Public Function IsInUse() As Boolean
            Return busy <> 0
        End Function
        Public Function HaltTransferOnPipe() As UInteger
            Return 0UI
        End Function

        ' Control pipe: setupPacket carries the request (see SimBoard.vb). Data pipe: reads
        ' dwBufferSize bytes of the spectrum chosen by the last 400120DF0n / 400121DE0n request.
        Public Function UsbPipeTransfer(ByVal fRead As Boolean, ByVal dwOptions As UInteger, ByVal buffer As Byte(), ByVal dwBufferSize As UInteger, ByRef dwBytesTransferred As UInteger, ByVal setupPacket As Byte(), ByVal dwTimeout As UInteger) As UInteger
            dwBytesTransferred = 0
            Dim board As SimBoard = SimBoard.Instance
            If Not board.IsCurrent(dev.Generation) Then Return ERR_NO_DEVICE
            Interlocked.Exchange(busy, 1)
            Try
                If num = 0 Then
                    dwBytesTransferred = CUInt(board.Control(fRead, setupPacket, buffer, CInt(dwBufferSize)))
                ElseIf fRead Then
                    dwBytesTransferred = CUInt(board.ReadData(buffer, CInt(dwBufferSize)))
                End If
            Finally
                Interlocked.Exchange(busy, 0)
            End Try
            Return 0UI
        End Function
    End Class

    ' Like the driver, it reports a board that is plugged in while the program's window loads, and
    ' again (after a detach) whenever the board resets itself. Under Mono a window raises Shown
    ' before anything posted during its Load, and takes no Invoke from other threads while Load
    ' runs, so the first report is made at once on the creating thread; the later ones come from
    ' the manager's own thread, handed to the creating thread as the program's Invoke would do.
    Public Class UsbDeviceManager
        Implements IDisposable

        Private ReadOnly attachCb As D_USER_ATTACH_CALLBACK
        Private ReadOnly detachCb As D_USER_DETACH_CALLBACK
        Private disposed As Boolean
        Private ReadOnly ui As SynchronizationContext = SynchronizationContext.Current

        Public Sub New(ByVal attach As D_USER_ATTACH_CALLBACK, ByVal detach As D_USER_DETACH_CALLBACK, ByVal vendorId As UShort, ByVal productId As UShort, ByVal driverName As String, ByVal licenseString As String)
            attachCb = attach : detachCb = detach
            If String.Equals(Environment.GetEnvironmentVariable("USB_STUB_BOARD"), "none", StringComparison.OrdinalIgnoreCase) Then Return
            If vendorId <> &H4B4 OrElse productId <> &H1002 Then Return
            Dim dev As New UsbDevice(SimBoard.Instance.Plug())
            Notify(attachCb, dev)
            Dim worker As New Thread(Sub() Run(dev))
            worker.IsBackground = True
            worker.Name = "usb_lib stand-in"
            worker.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Volatile.Write(disposed, True)
        End Sub

        Private Function Stopped() As Boolean
            Return Volatile.Read(disposed)
        End Function

        Private Sub Run(ByVal dev As UsbDevice)
            Dim board As SimBoard = SimBoard.Instance
            Do
                Do Until board.Reconnect.WaitOne(100)
                    If Stopped() Then Return
                Loop
                Thread.Sleep(200)
                board.Unplug()
                If Stopped() Then Return
                Notify(detachCb, dev)
                Thread.Sleep(1500)
                dev = New UsbDevice(board.Plug())
                If Stopped() Then Return
                Notify(attachCb, dev)
            Loop
        End Sub

        Private Sub Notify(ByVal cb As [Delegate], ByVal dev As UsbDevice)
            Try
                If ui Is Nothing OrElse SynchronizationContext.Current Is ui Then
                    cb.DynamicInvoke(dev)
                Else
                    ui.Send(Sub(o) cb.DynamicInvoke(dev), Nothing)
                End If
            Catch ex As Exception
                ' The program's window may be closing; a driver would drop the event as well.
                Console.Error.WriteLine("usb_lib stand-in: callback failed: " & ex.ToString())
            End Try
        End Sub
    End Class

End Namespace
