''' <summary>
''' Bare dialog: only its menu item opens it. Its own issue gives it its controls and its work.
''' </summary>
Public Class Calc_FFTs
    Inherits System.Windows.Forms.Form
End Class
