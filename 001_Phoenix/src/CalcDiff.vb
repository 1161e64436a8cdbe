''' <summary>
''' Dialog for choosing the points left and right of each sample, the polynomial order and the
''' derivative order for SVG_Smooth. The scrollbars and combo boxes write straight into the Byte
''' fields, which Load first fills from the SMOOTH section of Phoenix.ini. OK checks the values and
''' smooths the active MDI child's channel range. If that succeeds, it prepares result slot 0 of
''' child_property, records CALC_DSG and saves the parameters back to the ini file.
''' </summary>
Public Class CalcDiff

    Dim SvG_LeftPts, SvG_RightPts, SvG_order, derivative As Byte
    Const INI_SECT As String = "SMOOTH"

    Private Sub CalcDiff_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        SvG_order = Get_ini_Para(ini_path & "Phoenix.ini", 1, INI_SECT, "SvG_Deg", 10, 1)
        SvG_LeftPts = Get_ini_Para(ini_path & "Phoenix.ini", 1, INI_SECT, "Pts_Lft", 128, 0)
        SvG_RightPts = Get_ini_Para(ini_path & "Phoenix.ini", 1, INI_SECT, "Pts_Rgt", 128, 0)

        HSc_SavGolL.Value = SvG_LeftPts
        HSc_SavGolR.Value = SvG_RightPts

        ' The list index is the order minus one, so order 1 is the first entry;
        ' Cmb_Order_SelectedIndexChanged adds the one back.
        cmb_order.SelectedIndex = SvG_order - 1
        cmb_diff.SelectedIndex = 0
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

    Private Sub Cmb_Diff_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmb_diff.SelectedIndexChanged
        derivative = CByte(cmb_diff.SelectedIndex + 1)
    End Sub


    Private Sub Button_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Ok.Click
        Dim views, typ As Byte
        Dim Minch, Maxch As Integer
        Dim smooth_ok As Boolean

        ' The active child's Tag is its index into child_property, so an MDI child must be active.
        views = MdiMain.ActiveMdiChild.Tag
        typ = child_property(views).data_typ
        Minch = child_property(views).min_chan
        Maxch = child_property(views).max_chan

        ' Order must lie between the derivative and left+right-1; with 2 left and 2 right points,
        ' order 4 is rejected.
        If SvG_order <= (SvG_LeftPts + SvG_RightPts - 1) And SvG_order >= derivative Then
            SVG_Smooth(views, Minch, Maxch, SvG_LeftPts, SvG_RightPts, SvG_order, derivative, smooth_ok)
        Else
            MsgBox("Polynomal Order too low!" & vbCrLf _
                & "No. of points (left + right) must be greater than order of polynomal and" _
                & "order of polynom must be greater then derivative order", MsgBoxStyle.Exclamation, " Invalid Parameter")
            smooth_ok = False
        End If

        If smooth_ok Then
            Dim poz As Integer
            Dim sufix As String
            ' InStr gives 0 when the title has no colon, so poz is 1 and the whole title is kept;
            ' "Raw:Test" gives "Calculated Data:Test".
            poz = InStr(1, child_property(views).title, ":", CompareMethod.Binary) + 1
            sufix = Mid$(child_property(views).title, poz, Len(child_property(views).title))
            child_property(0).title = "Calculated Data:" & sufix

            child_property(0).Dyn_Flg = False
            ReDim child_property(0).clr_data(Maxch - Minch + 1)

            child_property(0).calc_mode = CALC_DSG  ' set calculation mode for smoothing
            Calc_Counter += CByte(1)
            ' Past 31 the increment is undone, so Calc_Table is written only at indices 1 to 31.
            If Calc_Counter < 32 Then
                Calc_Table(Calc_Counter) = CALC_DSG
            Else : Calc_Counter -= CByte(1)
            End If
            Child_Init(0)
            child_property(0).data_typ = typ
            ' Only odd data types copy the source's lower and upper limits.
            If (typ Mod 2) = 1 Then
                child_property(0).lo_limit = child_property(views).lo_limit
                child_property(0).up_limit = child_property(views).up_limit
            End If
            ' The parameters are saved only after a successful smooth, and Load restores them next
            ' time.
            WritePrivateProfileString(INI_SECT, "SvG_Deg", CStr(SvG_order), ini_path & "Phoenix.ini")
            WritePrivateProfileString(INI_SECT, "Pts_Lft", CStr(SvG_LeftPts), ini_path & "Phoenix.ini")
            WritePrivateProfileString(INI_SECT, "Pts_Rgt", CStr(SvG_RightPts), ini_path & "Phoenix.ini")
        End If
        ' OK is returned even when the parameters were rejected.
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        Me.Dispose()
    End Sub

End Class
