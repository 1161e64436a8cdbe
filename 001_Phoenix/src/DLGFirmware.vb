''' <summary>
''' Progress of a firmware download (ProgressBar1, 0 to 100). Shown and closed by the download
''' routines of both programs.
''' </summary>
Public Class DLGFirmware
End Class
