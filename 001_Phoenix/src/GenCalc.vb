''' <summary>
''' Simple Math. Its menu item is disabled and nothing enables it.
''' </summary>
Public Class GenCalc

End Class
