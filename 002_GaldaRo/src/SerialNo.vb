' Shows, builds and sends a 32-character device serial number whose characters 17 to 32 hold four
' 4-character fields: a week code, an article, the option digits and a masked increment. On load
' the form fills its option lists, then decodes Cfg_SerNo into text boxes, list selections and the
' increment scroll bar. Receive_SerNo decodes a serial read through USB_Ctrl_Trans in the same
' way. cmd_create_Click rebuilds the four fields from the current date and the selections, and
' cmd_transfer_Click adds 16 zeros in front and sends the result. The lists must be filled before
' decoding, since each index is checked against its list's count.
Imports Microsoft.VisualBasic.DateAndTime

Public Class SerialNo

    ''' <summary>
    ''' Scratch value shared by the decoding code; each step overwrites it before reading it.
    ''' </summary>
    Private myInt As Integer
    Private myStrg As String

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Receive_SerNo()
        Dim myStr As String
        Dim tmp As String

        myStr = "C00343BC02FD10"
        tmp = USB_Ctrl_Trans(myStr, Nothing)
        ' A reply of any length other than 32 is ignored and the form stays unchanged.
        If tmp.Length = 32 Then
            txt_SN_date.Text = Mid(tmp, 17, 4)
            txt_SN_article.Text = Mid(tmp, 21, 4)
            ' The article code minus 100 gives the product-line index, and results of 10 or more
            ' fold back by 10: 0103 gives 3, and 0112 gives 12 and then 2.
            myInt = CInt(Mid(tmp, 21, 4)) - 100
            If myInt >= 10 Then myInt -= 10
            If myInt < cmb_dev_type.Items.Count Then cmb_dev_type.SelectedIndex = myInt  ' Product-line
            txt_SN_type.Text = Mid(tmp, 25, 4)
            ' Each of the four type digits is one option index, in the order gas, memory, flow and
            ' high voltage; an index past the end of its list leaves that selection as it was.
            myInt = Mid(tmp, 25, 1)
            If myInt < cmb_gas_cfg.Items.Count Then cmb_gas_cfg.SelectedIndex = myInt
            myInt = Mid(tmp, 26, 1)
            If myInt < cmb_MEM_cfg.Items.Count Then cmb_MEM_cfg.SelectedIndex = myInt
            myInt = Mid(tmp, 27, 1)
            If myInt < cmb_flow_cfg.Items.Count Then cmb_flow_cfg.SelectedIndex = myInt
            myInt = Mid(tmp, 28, 1)
            If myInt < cmb_HV_cfg.Items.Count Then cmb_HV_cfg.SelectedIndex = myInt
            txt_SN_inc.Text = Mid(tmp, 29, 4)
            ' The same XOR that cmd_create_Click applies, so it removes the mask; the result
            ' reaches the scroll bar only if it does not exceed its Maximum.
            myInt = CInt(Mid(tmp, 29, 4)) Xor 8465
            If myInt <= HSc_Inc_no.Maximum Then HSc_Inc_no.Value = myInt
            lbl_inc_no.Text = HSc_Inc_no.Value
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub SerialNo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmb_dev_type.Items.Add("Phoenix PSD")
        cmb_dev_type.Items.Add("Phoenix XRD")
        cmb_dev_type.Items.Add("Phoenix TDC")
        cmb_dev_type.Items.Add("Phoenix DUAL")
        cmb_dev_type.Items.Add("Phoenix NIM")
        cmb_gas_cfg.Items.Add("Without")
        cmb_gas_cfg.Items.Add("HDT 240-10-12")
        cmb_gas_cfg.Items.Add("Vulkan F10")
        cmb_gas_cfg.Items.Add("Stockerer")
        cmb_flow_cfg.Items.Add("Without")
        cmb_flow_cfg.Items.Add("Sho-Rate integr.")
        cmb_flow_cfg.Items.Add("Sho-Rate Standfuss")
        cmb_HV_cfg.Items.Add("Without")
        cmb_HV_cfg.Items.Add("HV-Control")
        cmb_HV_cfg.Items.Add("HV-Module int.")
        cmb_HV_cfg.Items.Add("HV-Module ext.")
        cmb_MEM_cfg.Items.Add("One SRAM installed")
        cmb_MEM_cfg.Items.Add("Two SRAMs installed")
        ' Transfer is allowed only when PWD_FLG is set.
        cmd_transfer.Enabled = PWD_FLG

        ' Same decoding as Receive_SerNo, applied to the stored Cfg_SerNo.
        If Cfg_SerNo.Length = 32 Then
            txt_SN_date.Text = Mid(Cfg_SerNo, 17, 4)
            txt_SN_article.Text = Mid(Cfg_SerNo, 21, 4)
            myInt = CInt(Mid(Cfg_SerNo, 21, 4)) - 100
            If myInt >= 10 Then myInt -= 10
            If myInt < cmb_dev_type.Items.Count Then cmb_dev_type.SelectedIndex = myInt  ' Product-line
            txt_SN_type.Text = Mid(Cfg_SerNo, 25, 4)
            myInt = Mid(Cfg_SerNo, 25, 1)
            If myInt < cmb_gas_cfg.Items.Count Then cmb_gas_cfg.SelectedIndex = myInt
            myInt = Mid(Cfg_SerNo, 26, 1)
            If myInt < cmb_MEM_cfg.Items.Count Then cmb_MEM_cfg.SelectedIndex = myInt
            ' Here the flow digit is read as hexadecimal, so A to F give 10 to 15 before the range
            ' check.
            myInt = Convert.ToByte((Mid(Cfg_SerNo, 27, 1)), 16)
            If myInt < cmb_flow_cfg.Items.Count Then cmb_flow_cfg.SelectedIndex = myInt
            myInt = Mid(Cfg_SerNo, 28, 1)
            If myInt < cmb_HV_cfg.Items.Count Then cmb_HV_cfg.SelectedIndex = myInt
            txt_SN_inc.Text = Mid(Cfg_SerNo, 29, 4)
            myInt = CInt(Mid(Cfg_SerNo, 29, 4)) Xor 8465
            If myInt <= HSc_Inc_no.Maximum Then HSc_Inc_no.Value = myInt
            lbl_inc_no.Text = HSc_Inc_no.Value
        End If
    End Sub

    Private Sub cmd_receive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_receive.Click
        Receive_SerNo()
    End Sub

    ' Creates a serial number
    Private Sub cmd_create_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_create.Click
        Dim NotNow As DateTime
        NotNow = Now
        Dim iYear As Integer ' Year as Integer from 0001 to 9999
        Dim LastYear As Date ' Define variable LastYear as date.
        Dim iWeek As Integer

        iYear = Year(NotNow) ' assign number for current year
        LastYear = CDate("1/1/" & iYear) ' Set LastYear to the first day of the current year.
        ' DateDiff counts the Sundays crossed since the first day of the year, so the days before
        ' the first Sunday are week 1 and a day just after it gives 1 + 1 = 2.
        iWeek = DateDiff(DateInterval.WeekOfYear, LastYear, NotNow, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
        ' The third and fourth digits of the year plus the zero-padded week form the 4-character
        ' date field.
        txt_SN_date.Text = Mid(iYear, 3, 2).PadLeft(2, "0"c) + iWeek.ToString.PadLeft(2, "0"c)

        txt_SN_article.Text = Format(100 + cmb_dev_type.SelectedIndex, "0000")
        ' Packs the four selections as decimal digits: gas 2, memory 1, flow 0 and HV 3 give 2103;
        ' each index must stay below 10 to keep its place.
        txt_SN_type.Text = Format(cmb_gas_cfg.SelectedIndex * 1000 + cmb_MEM_cfg.SelectedIndex * 100 + cmb_flow_cfg.SelectedIndex * 10 + cmb_HV_cfg.SelectedIndex * 1, "0000")

        ' Masks the increment with XOR; decoding applies the same XOR to restore it.
        txt_SN_inc.Text = Format(CInt(lbl_inc_no.Text) Xor 8465, "0000")

    End Sub

    Private Sub cmd_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_cancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Dispose()
    End Sub

    Private Sub HSc_Inc_no_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HSc_Inc_no.Scroll
        ' Keeps the label in step with the scroll bar, because cmd_create_Click reads the
        ' increment from the label.
        lbl_inc_no.Text = HSc_Inc_no.Value
    End Sub


    Private Sub cmd_transfer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_transfer.Click
        Dim myStr As String = "0000000000000000"
        Dim mySer As String
        ' Sixteen zeros plus four 4-character fields give the 32-character layout the decoders
        ' expect; the text boxes are sent as they stand, without checks.
        mySer = myStr + txt_SN_date.Text + txt_SN_article.Text + txt_SN_type.Text + txt_SN_inc.Text
        myStr = "4004966902FD10"
        USB_Ctrl_Trans(myStr, mySer)

    End Sub
End Class
