''' <summary>
''' About dialog that fills its labels from the application's assembly info, then asks the attached
''' USB hardware for its firmware version and shows the decoded purpose and release, or demo text
''' when no valid reply comes back. It also formats a stored serial number, and the OK button
''' disposes the form.
''' </summary>
Public Class About
    '-------------------------------------------------------------------------------
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        lbl_title.Text = My.Application.Info.Title
        lbl_SW_revision.Text = "SW-Release: " + My.Application.Info.Version.ToString

        lbl_copyright.Text = "Copyright ©: " + My.Application.Info.Copyright

        Dim Result As String
        Dim RevStatus As String
        Dim RevMajor, RevMinor As Byte
        Dim Purpose As Byte

        ' The reply must be exactly four hex characters: digit 1 is the purpose, digit 2 the major
        ' release and digits 3–4 the minor release. For example, "1203" decodes to purpose 1 and
        ' shows "FW-Release: 2.3 (FRAM)". A non-hex character makes Convert.ToByte throw.
        Result = USB_Ctrl_Trans(GET_FW_VERS, "")
        If Result <> USBMsg_NoHW And Len(Result) = 4 Then
            Purpose = Convert.ToByte(Mid(Result, 1, 1), 16)
            RevMajor = Convert.ToByte(Mid(Result, 2, 1), 16)
            RevMinor = Convert.ToByte(Mid(Result, 3, 2), 16)

            ' A purpose outside 0–5 leaves lbl_purpose with its designer text.
            Select Case Purpose
                Case 0
                    lbl_purpose.Text = "For DAQ-Calibration only"
                Case 1
                    lbl_purpose.Text = "For Position Sensitive Detectors"
                Case 2
                    lbl_purpose.Text = "For Digitizing Units (e.g TDCs)"
                Case 3
                    lbl_purpose.Text = "For Mixed Mode with TDCs or ADCs"
                Case 4
                    lbl_purpose.Text = "For Delay-Line Detectors"
                Case 5
                    lbl_purpose.Text = "For Diffractometer Operation"
            End Select

            ' Major releases 0 and 1 are labelled EEPROM, and 2 or higher FRAM.
            If RevMajor < 2 Then
                RevStatus = "(EEPROM)"
            Else
                RevStatus = "(FRAM)"
            End If
            lbl_FW_revision.Text = "FW-Release: " & RevMajor.ToString & "." & RevMinor.ToString & " " & RevStatus
        Else
            lbl_purpose.Text = "Demo Operation"
            lbl_FW_revision.Text = "FW-Release: None"
        End If

        ' Only characters 17–32 are shown, as four dash-separated groups of four. Any other length
        ' shows "not available".
        If Len(Serial_No) = 32 Then
            lbl_serno.Text = "Serial-No.: " + Mid(Serial_No, 17, 4)
            lbl_serno.Text &= "-" + Mid(Serial_No, 21, 4)
            lbl_serno.Text &= "-" + Mid(Serial_No, 25, 4)
            lbl_serno.Text &= "-" + Mid(Serial_No, 29, 4)
        Else
            lbl_serno.Text = "Serial-No.: not available"
        End If
        '--------------------------------------------------------------------------------
    End Sub
    Private Sub Ok_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ok_Button.Click
        Me.Dispose()
    End Sub
End Class
