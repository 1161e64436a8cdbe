''' <summary>
''' Savitzky-Golay smoothing of the active window into window 0, with the [SMOOTH] settings that
''' CalcDiff uses as well.
''' </summary>
Public Class Smooth

    ''' <summary>
    ''' The three settings start from the [SMOOTH] entries when the form loads and follow the
    ''' controls after that; they are written back only after a successful smoothing.
    ''' </summary>
    Dim SvG_LeftPts, SvG_RightPts, SvG_order As Byte
    Const INI_SECT As String = "SMOOTH"

    Private Sub Smooth_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        SvG_order = Get_ini_Para(ini_path & "Phoenix.ini", 1, INI_SECT, "SvG_Deg", 10, 1)
        SvG_LeftPts = Get_ini_Para(ini_path & "Phoenix.ini", 1, INI_SECT, "Pts_Lft", 128, 0)
        SvG_RightPts = Get_ini_Para(ini_path & "Phoenix.ini", 1, INI_SECT, "Pts_Rgt", 128, 0)

        HSc_SavGolL.Value = SvG_LeftPts
        HSc_SavGolR.Value = SvG_RightPts
        ' The combo index is the order minus one, so order 1 selects the first entry; the change
        ' handler then sets SvG_order back to the same value.
        cmb_order.SelectedIndex = SvG_order - 1
    End Sub

    Private Sub HSc_SavGolL_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HSc_SavGolL.ValueChanged
        SvG_LeftPts = CByte(HSc_SavGolL.Value)
        lbl_savgolL.Text = CStr(SvG_LeftPts)
    End Sub

    Private Sub HSc_SavGolR_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HSc_SavGolR.ValueChanged
        SvG_RightPts = CByte(HSc_SavGolR.Value)
        lbl_savgolR.Text = CStr(SvG_RightPts)
    End Sub

    Private Sub Cmb_Order_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_order.SelectedIndexChanged
        SvG_order = CByte(cmb_order.SelectedIndex + 1)
    End Sub

    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click
        Dim views As Byte = MdiMain.ActiveMdiChild.Tag
        Dim smooth_ok As Boolean

        ' The same rule as CalcDiff's with derivative 0.
        If SvG_order <= (SvG_LeftPts + SvG_RightPts - 1) Then
            ' For example, 2 left and 2 right points allow an order of at most 3; an order of 4 is
            ' refused.
            SVG_Smooth(views, child_property(views).min_chan, child_property(views).max_chan, SvG_LeftPts, SvG_RightPts, SvG_order, 0, smooth_ok)
        Else
            MsgBox("Polynomal Order too high!" & vbCrLf _
                & "No. of points (left + right) must be greater than order of polynomal", MsgBoxStyle.Exclamation, " Invalid Parameter")
        End If

        ' smooth_ok starts False, so a refused order skips this block and nothing is shown or
        ' saved.
        If smooth_ok Then
            Calc_Show(views, CALC_SSG)
            WritePrivateProfileString(INI_SECT, "SvG_Deg", CStr(SvG_order), ini_path & "Phoenix.ini")
            WritePrivateProfileString(INI_SECT, "Pts_Lft", CStr(SvG_LeftPts), ini_path & "Phoenix.ini")
            WritePrivateProfileString(INI_SECT, "Pts_Rgt", CStr(SvG_RightPts), ini_path & "Phoenix.ini")
        End If
        ' OK is set even when the order was refused or the smoothing failed.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        ' Cancel keeps the stored settings unchanged.
        Me.Dispose()
    End Sub

End Class
