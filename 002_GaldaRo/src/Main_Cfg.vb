Imports Jungo.usb_lib

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Main_Cfg
    Inherits System.Windows.Forms.Form

    Private AppRunning_FLG As Boolean
    Private SMEM_OK As Boolean
    ''' <summary>
    ''' Vendor and product IDs that DeviceDetachGuiCb checks, so only the matching device changes
    ''' the status bar.
    ''' </summary>
    Private Const VENDOR_ID As Short = &H4B4
    Private Const PRODUCT_ID As Short = &H1002
    Private Const DEFAULT_DRIVER_NAME As String = "windrvr6"
    Private Const TIME_OUT As Integer = 1000
    Private uDevManager As UsbDeviceManager
    Private myUsbDev As UsbDevice
    Private dwPipeNum As UInteger

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Lbl_HVC_Int As System.Windows.Forms.Label
    Friend WithEvents Lbl_HVC_Prop As System.Windows.Forms.Label
    Friend WithEvents HSclBar_Int As System.Windows.Forms.HScrollBar
    Friend WithEvents HSclBar_Prop As System.Windows.Forms.HScrollBar
    Friend WithEvents Lbl_ifact As System.Windows.Forms.Label
    Friend WithEvents LbL_pfact As System.Windows.Forms.Label
    Friend WithEvents lbl_StartCounts As System.Windows.Forms.Label
    Friend WithEvents HSC_StartCounts As System.Windows.Forms.HScrollBar
    Friend WithEvents lbl_title2 As System.Windows.Forms.Label

    Private Sub HSC_deadtime_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HSC_deadtime.Scroll
        ' The scroll value counts tenths of a microsecond; for example, 25 becomes 25 / 10 = 2.5
        ' and is shown as "2.5 µs" with one decimal.
        lbl_deadtime.Text = Format((HSC_deadtime.Value / 10), "0.0") & " µs"
    End Sub

    ''' <summary>
    ''' Receives the removed device and reacts only when it matches the configured IDs.
    ''' </summary>
    Private Sub DeviceDetachGuiCb(ByVal pDev As UsbDevice)
        Dim Product = pDev.GetPid()

        ' VB's And evaluates both comparisons, and both must match for the block to run.
        If (pDev.GetVid() = VENDOR_ID) And (Product = PRODUCT_ID) Then
            ' Clears the device-present flag, then turns the info label red with white text to
            ' show the hardware is gone.
            DEV_FLG = False

            TSS_lbl_info.BackColor = Color.Red
            TSS_lbl_info.ForeColor = Color.White

            TSS_lbl_USB.Text = " USB detached"
            TSS_lbl_info.Text = "Running without Hardware! "
        End If

    End Sub

End Class
