' Plate grid, plate configuration list and casing text boxes of the helical section form.
Partial Public Class FRM_Helical
    ''' <summary>Refills DGV_Plates (Dh, B, Bext, S, Th, effective area, Qs) with the plates of H and shows their count; grid edits are not written back meanwhile.</summary>
    Private Sub UpdateDGV(ByRef H As MOD_Helical.Helical_Anchor)
        DGV_PlatesIsUpdating = True
        Try
            DGV_Plates.Rows.Clear()
            If H.MyPlates IsNot Nothing Then
                For Each P As MOD_Helical.Helical_Plate In H.MyPlates
                    Dim r As Integer = DGV_Plates.Rows.Add()
                    DGV_Plates(COL_Dh.Index, r).Value = P.Dh
                    DGV_Plates(COL_B.Index, r).Value = P.B
                    DGV_Plates(COL_Bext.Index, r).Value = P.Bext
                    DGV_Plates(COL_S.Index, r).Value = P.S
                    DGV_Plates(COL_TH.Index, r).Value = P.Th
                    DGV_Plates(COL_AEFF.Index, r).Value = P.AhelixEffective
                    DGV_Plates(COL_Qs.Index, r).Value = P.Qs
                Next
                TXT_Nhelix.Text = H.MyPlates.Length
            End If
        Catch ex As Exception
        Finally
            DGV_PlatesIsUpdating = False
        End Try
    End Sub

    ''' <summary>Refills CBX_Configs: "None" at index 0, then the plate configurations of H by name (configuration k at index k + 1).</summary>
    Private Sub UpdatePlateConfigList(ByRef H As MOD_Helical.Helical_Anchor)
        CBX_Configs.Items.Clear()
        CBX_Configs.Items.Add("None")
        If H.HelicalPlateConfigs IsNot Nothing Then
            For Each C As MOD_Helical.HelicalPlateConfiguration In H.HelicalPlateConfigs
                CBX_Configs.Items.Add(C.Name)
            Next
        End If
        CBX_Configs.SelectedIndex = 0
    End Sub

    ''' <summary>Recomputes the casing's area, I, r, Sxx, Zxx and J from its Dp and Tp and shows them.</summary>
    Private Sub RecalcAndUpdateExternalCasingProperties(ByRef H As MOD_Helical.Helical_Anchor)
        H.RecalculateExternalPipeBasicProperties()
        With H.ExternalPipe
            TXT_PIPE_D.Text = .Dp : TXT_PIPE_Tp.Text = .Tp : TXT_PIPE_Ap.Text = .A : TXT_PIPE_Ixx.Text = .I
            TXT_PIPE_Sxx.Text = .Sxx : TXT_PIPE_Zxx.Text = .Zxx : TXT_PIPE_J.Text = .J : TXT_PIPE_rx.Text = .r
        End With
    End Sub
End Class
