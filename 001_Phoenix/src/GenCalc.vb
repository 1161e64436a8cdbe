''' <summary>
''' Simple Math. Its menu item is disabled and nothing enables it; the form exists for the build.
''' </summary>
Public Class GenCalc

End Class
