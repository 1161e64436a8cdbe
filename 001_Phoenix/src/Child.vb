''' <summary>
''' A spectrum window. Child_Init creates it with its index in graphs() and child_property() as
''' Tag; the modules draw on PB_Plot and PB_x_scale and write the info and marker labels.
''' </summary>
Public Class Child

    ''' <summary>
    ''' Frees the window's slot, so that GetNewWinIdx may hand it out again, and lets the user
    ''' show the energy and position windows again.
    ''' </summary>
    Private Sub Child_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Dim idx As Byte = CByte(Tag)

        child_property(idx).data_typ = 0
        If mrk_windx = idx Then
            mrk_windx = MAX_WIN_IDX
            MdiMain.TSM_Disp_Markers.Checked = False
            MdiMain.TSB_Marker.Checked = False
        End If
        If fit_windx = idx Then fit_windx = MAX_WIN_IDX
        If hom_windx = idx Then
            hom_windx = MAX_WIN_IDX
            MdiMain.TSM_Disp_Flatness.Checked = False
        End If
        MdiMain.TSM_ShowEnergy.Enabled = True
        MdiMain.TSM_ShowPosition.Enabled = True
    End Sub

End Class
