''' <summary>
''' Bare dialog: only its menu item opens it. Its own issue gives it its controls and its work.
''' </summary>
Public Class DLGColor
    Inherits System.Windows.Forms.Form
End Class
