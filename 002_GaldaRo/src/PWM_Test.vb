''' <summary>
''' Filled by the issue "GaldaRo: firmware download, print and the Tests menu".
''' </summary>
Public Class PWM_Test
    Inherits System.Windows.Forms.Form
End Class
