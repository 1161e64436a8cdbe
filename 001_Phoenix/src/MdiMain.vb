Imports Jungo.usb_lib
Imports System.Threading
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MdiMain
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The status-strip controls below come in pairs whose names end in 1 and 2, so changing one
    ''' readout usually means changing its twin too.
    ''' </summary>
    Friend WithEvents TSB_Zoom As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusStrip_Time1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lbl_Time1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip_Time2 As System.Windows.Forms.StatusStrip
    Friend WithEvents lbl_Losses1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbl_Time2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbl_Losses2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbl_RM_Int1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripProgressBar2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbl_RM_Int2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbl_RateVal1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbl_myTest As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbl_HVC_Det1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lbl_HVC_Det2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ProgressBar_RM2 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lbl_RateVal2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ProgressBar_RM1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents TSM_IntTrueRate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_Losses As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_IntLosses As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TSM_ActLosses As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

    ''' <summary>
    ''' Win32 call that shows or hides a window's scroll bars: wBar picks which bars, and a nonzero
    ''' bShow shows them while zero hides them. All three are marshaled as 32-bit integers.
    ''' </summary>
    Private Declare Function ShowScrollBar Lib "user32" Alias _
        "ShowScrollBar" (ByVal hwnd As IntPtr, ByVal wBar As _
    Int32, ByVal bShow As Int32) As Int32
    ''' <summary>
    ''' Passed as wBar so that the horizontal and vertical scroll bars are both affected in one
    ''' call.
    ''' </summary>
    Const SB_BOTH As Integer = 3
    Const WM_NCCALCSIZE As Integer = 0

#Region "Defintions"


    ''' <summary>
    ''' Holds the MDI client area control. It stays Nothing until code assigns it, so check it
    ''' before use.
    ''' </summary>
    Dim MdiClient As System.Windows.Forms.MdiClient
    ''' <summary>
    ''' Boolean fields start as False in Visual Basic, so the form counts as not maximized until
    ''' code sets this.
    ''' </summary>
    Dim MDIMaximized As Boolean

    ''' <summary>
    ''' Starts False like the flag below, and stays False until code sets it.
    ''' </summary>
    Dim AppRunning_FLG As Boolean
    Private SMEM_OK As Boolean
    '--------------------------------------------------------------------------------------------------------------- for USB
    ' Declare a UsbDevice object.
    Dim myUsbDev As UsbDevice
    ' Number of devices in the system
    Dim NoDevices As UInt32
    ' Manufacture ID
    Const VENDOR_ID As UInt16 = 1204
    ' Demonstration board ID
    Const PRODUCT_ID As UInt16 = 4098
    ''' <summary>
    ''' Driver name kept next to the vendor and product IDs above, so all the USB identifiers sit in
    ''' one place.
    ''' </summary>
    Const DEFAULT_DRIVER_NAME As String = "windrvr6"
    ''' <summary>
    ''' Stays Nothing until an instance is created, so any device enumeration must come after that.
    ''' </summary>
    Dim uDevManager As UsbDeviceManager
    ''' <summary>
    ''' Starts at zero until a pipe number is stored.
    ''' </summary>
    Dim dwPipeNum As UInt32
    '--------------------------------------------------------------------------------------------------------------- for USB

#End Region


End Class
