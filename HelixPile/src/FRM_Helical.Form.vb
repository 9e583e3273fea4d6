' Shows a helical section in the form's boxes (the Validated handlers write them back).
Partial Public Class FRM_Helical
    ''' <summary>All boxes of the form from H, plate iPlate in the single-plate boxes.</summary>
    Private Sub UpdateHelicalForm(ByRef H As MOD_Helical.Helical_Anchor, ByVal iPlate As Integer)
        If H Is Nothing Then Return
        TXT_Name.Text = H.Name : TXT_MAN.Text = H.MAN : TXT_TEL.Text = H.TEL : TXT_WEB.Text = H.WEB
        Try : CBX_SectionType.SelectedIndex = H.SectionType : Catch ex As Exception : End Try
        Try : CBX_PlateShape.SelectedIndex = H.PlateShape : Catch ex As Exception : End Try
        CBX_fy.Text = H.Fy : CBX_Fu.Text = H.Fu : TXT_Efree.Text = H.E
        CBX_Fc.Text = H.Fc : TXT_Ec.Text = H.Ec
        ShowHelicalSectionProperties(H)
        TXT_InitialOffset.Text = H.InitialOffset
        TXT_Kt.Text = H.kT : TXT_TorqueRating.Text = H.TorqueRating
        CHK_UseDifferentPlates.Checked = H.UseDifferentPlates
        CHK_HasMechanicalConnection.Checked = H.HasMechanicalConnection : TXT_QyMechanical.Text = H.QyMechanical
        CHK_HasExternalPipe.Checked = H.HasExternalPipe
        CHK_UseRC.Checked = H.HasExternalRC
        CHK_UseFins.Checked = H.HasFins
        If H.MyFin IsNot Nothing Then TXT_FIN_START.Text = H.MyFin.LSTART : TXT_FIN_START_ROT.Text = H.MyFin.THETA_DEG
        If H.MyPlates IsNot Nothing AndAlso H.MyPlates.Length > 0 Then
            nPlate = Math.Max(0, Math.Min(iPlate, H.MyPlates.GetUpperBound(0)))
            With H.MyPlates(nPlate)
                TXT_Dhelix.Text = .Dh : TXT_Aeffect.Text = .AhelixEffective : TXT_Pitch.Text = .Pitch
                TXT_Th.Text = .Th : TXT_Qs.Text = .Qs : TXT_S.Text = .S
            End With
        End If
        UpdateDGV(H)
        TXT_Nhelix.Text = If(H.UseDifferentPlates, H.GetNumberOfPlates(), H.Nhelix)
        UpdatePlateConfigList(H)
        With H.ExternalPipe
            TXT_PIPE_D.Text = .Dp : TXT_PIPE_Tp.Text = .Tp : TXT_PIPE_Ap.Text = .A : TXT_PIPE_Ixx.Text = .I
            TXT_PIPE_Sxx.Text = .Sxx : TXT_PIPE_Zxx.Text = .Zxx : TXT_PIPE_J.Text = .J : TXT_PIPE_rx.Text = .r
        End With
    End Sub

    ''' <summary>Shaft properties, torques and capacities of H in their boxes.</summary>
    Private Sub ShowHelicalSectionProperties(ByRef H As MOD_Helical.Helical_Anchor)
        TXT_Dp.Text = H.Dp : TXT_Tp.Text = H.Tp : TXT_Apipe.Text = H.A : TXT_Ixx.Text = H.I
        TXT_Sxx.Text = H.Sxx : TXT_Zxx.Text = H.Zxx : TXT_J.Text = H.J : TXT_rX.Text = H.r : TXT_Sxy.Text = H.Sxy
        TXT_Telastic.Text = H.Ty : TXT_Tplastic.Text = H.Tplastic
        TXT_Qshaft.Text = H.Qshaft : TXT_Qut.Text = H.QuT : TXT_PERuser.Text = H.PerimeterUser
    End Sub

    ''' <summary>Recomputes H's shaft properties from its shape, Dp and Tp (plate areas too) and shows
    ''' them; RefreshAll shows the whole section again, else the shaft boxes and the plate grid.</summary>
    Private Sub RecalcAndUpdateBasicProperties(ByRef H As MOD_Helical.Helical_Anchor, ByVal RefreshAll As Boolean)
        H.RecalculateBasicProperties()
        If RefreshAll Then
            UpdateHelicalForm(H, nPlate)
        Else
            ShowHelicalSectionProperties(H)
            UpdateDGV(H)
            If H.MyPlates IsNot Nothing AndAlso nPlate <= H.MyPlates.GetUpperBound(0) Then TXT_Aeffect.Text = H.MyPlates(nPlate).AhelixEffective
        End If
    End Sub
End Class
