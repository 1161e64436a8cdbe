' Adds to the form two private delegate types with identical signatures, each taking one Jungo
' UsbDevice.
Partial Class Main_Cfg
    Inherits System.Windows.Forms.Form


    Private Delegate Sub D_ATTACH_GUI_CALLBACK(ByVal pDev As Jungo.usb_lib.UsbDevice)
    Private Delegate Sub D_DETACH_GUI_CALLBACK(ByVal pDev As Jungo.usb_lib.UsbDevice)
End Class
