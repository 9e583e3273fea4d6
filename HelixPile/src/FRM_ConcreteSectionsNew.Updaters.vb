' The concrete section editor's fillers: UpdateMyForm shows a section in the controls its input handlers read
' back; UpdateSectionImageOptions shows the picture and dimension panels of the section's shape.
Partial Public Class FRM_ConcreteSectionsNew
    ''' <summary>Fills every input of the editor from section C (the reverse of the controls' Validated handlers).</summary>
    Private Sub UpdateMyForm(ByRef C As ConcreteSection)
        TXT_Name.Text = C.Name
        TXT_D.Text = C.H : TXT_R.Text = C.H
        TXT_Din.Text = C.Dinside
        TXT_Bw.Text = C.Tw : TXT_Bf.Text = C.Bf : TXT_tf.Text = C.Tf
        TXT_Theta.Text = C.Theta : TXT_Alpha.Text = C.Alpha
        TXT_RV_sH.Text = C.Sh : TXT_RV_sV.Text = C.Sv
        If C.Rv.Name IsNot Nothing Then SetIdx(CBX_Rv, CBX_Rv.Items.IndexOf(C.Rv.Name))
        ' Counts first: the bar boxes' handlers read them when the bar changes.
        If C.RStop IsNot Nothing AndAlso C.RStop.Length > 0 Then
            TXT_NRtop.Text = C.RStop(0).N
            If C.RStop(0).R.Name IsNot Nothing Then SetIdx(CBX_Rtop, CBX_Rtop.Items.IndexOf(C.RStop(0).R.Name))
        End If
        If C.RSbot IsNot Nothing AndAlso C.RSbot.Length > 0 Then
            TXT_NRbot.Text = C.RSbot(0).N
            If CBX_Rbot.Items.Count = 0 Then CBX_Rbot.Items.AddRange(CBX_Rtop.Items.Cast(Of Object).ToArray)
            If C.RSbot(0).R.Name IsNot Nothing Then SetIdx(CBX_Rbot, CBX_Rbot.Items.IndexOf(C.RSbot(0).R.Name))
        End If
        SetIdx(CBX_N_of_stirrup_legs, CBX_N_of_stirrup_legs.Items.IndexOf(C.N_stirrup_legs.ToString))
        SetIdx(CBX_CLEAR, C.ClearanceType)
        If C.RStop IsNot Nothing AndAlso C.RStop.Length > 0 Then
            TXT_C.Text = If(C.ClearanceType = CvalueType.Value_of_Cvalue, C.RStop(0).Cclear, C.RStop(0).C) : TXT_Ctop.Text = C.RStop(0).C
        End If
        If C.RSbot IsNot Nothing AndAlso C.RSbot.Length > 0 Then TXT_Cbot.Text = C.RSbot(0).C
        SetIdx(CBX_ConcMat, C.ConcMatIndex) : SetIdx(CBX_RebarMat, C.RebarMatIndex)
        SetIdx(CBX_GFRP, C.GFRPmatIndex) : SetIdx(CBX_TimberMat, C.TimberMatIndex)
        CHK_UseGFRP.Checked = C.UseGFRP
        CHK_UseCustomReinforcement.Checked = C.UseUserRebars
        CHK_HasSteelSections.Checked = C.HasSteelBeams
        CHK_SteelSecHasConc.Checked = C.SteelSecHasConc
        GroupBox7.Visible = C.SteelSecHasConc
        If C.SteelBMS.Count > 0 Then
            TXT_Rotation.Text = C.SteelBMS(0).BM.Rotation
            TXT_SteelSectionName.Text = C.SteelBMS(0).BM.DES
        End If
        TXT_GroutDiameter.Text = C.H : TXT_Dtimber.Text = C.H
        'Prestress
        SetIdx(CBX_ConcSectionSubType, C.PRS.PrestressType)
        ' Showing the bar type must not run its handler, which rebuilds the section's strands.
        RemoveHandler CBX_MAT_TYPE_PRESTRESS.SelectedIndexChanged, AddressOf CBX_MAT_TYPE_PRESTRESS_SelectedIndexChanged
        SetIdx(CBX_MAT_TYPE_PRESTRESS, C.PRS.PrestressBarIndex)
        AddHandler CBX_MAT_TYPE_PRESTRESS.SelectedIndexChanged, AddressOf CBX_MAT_TYPE_PRESTRESS_SelectedIndexChanged
        SetIdx(CBX_PrestressLayout, C.PRS.PrestressBarLayout)
        TXT_Prestress_Dx.Text = C.PRS.PrestressBar_D : TXT_PrestressB.Text = C.PRS.PrestressBar_B
        TXT_Prestress_Nx.Text = C.PRS.PrestressSet_NbarsX : TXT_Prestress_Ny.Text = C.PRS.PrestressSet_NbarsY
        CHK_PRS_JackLimit.Checked = C.PRS.jackAtStressLimit
        TXT_PRS_JACK_MAX_P.Text = C.PRS.jackPercentage
        TXT_PRS_ti.Text = C.PRS.ti : TXT_PRS_td.Text = C.PRS.td : TXT_PRS_tf.Text = C.PRS.tf
        TXT_PRS_CE.Text = C.PRS.CE : TXT_PRS_H.Text = C.PRS.H
        'Grids, tabs and panels
        UpdateUserGrid(C, DGV_User)
        UpdateSteelSectionGrid(C, DGR_SteelBeams)
        UpdatePrestressUserGrid(C, DGV_PrestressedBars)
        ChangeTabs(C)
        ShowOrHideShearBarNumbers(C)
        UpdateSectionImageOptions(C)
    End Sub

    ''' <summary>
    ''' Shows the picture of C's shape (ImageList1: 0-4 the rectangular, T, reversed T, G and circular sections, 5 steel,
    ''' 6 timber; hollow circular and octagonal sections use the circular picture) and the dimension panels it needs.
    ''' Circular shapes have one bar layer, so the bottom layer panel is hidden for them.
    ''' </summary>
    Private Sub UpdateSectionImageOptions(ByRef C As ConcreteSection)
        Dim T As Integer = C.Type, iImg As Integer
        Dim IsCirc As Boolean = (T = ConcreteSection.Section_Type_Circular Or T = ConcreteSection.Section_Type_CircularHollow Or T = ConcreteSection.Section_Type_Octagon)
        Select Case T
            Case 0 To 4 : iImg = T
            Case ConcreteSection.Section_Type_Steel : iImg = 5
            Case ConcreteSection.Section_Type_Timber : iImg = 6
            Case Else : iImg = If(IsCirc, 4, 0)
        End Select
        If iImg < ImageList1.Images.Count Then PBX_Sections.Image = ImageList1.Images(iImg)
        Panel_Rect.Visible = (T >= 0 And T <= 3)
        Panel_T.Visible = (T >= 1 And T <= 3)
        Panel_Circ.Visible = IsCirc
        PAN_Dinner.Visible = (T = ConcreteSection.Section_Type_CircularHollow)
        Panel_Rebars_Bot.Visible = Not IsCirc
    End Sub

    Private Shared Sub SetIdx(ByRef CBX As ComboBox, ByVal i As Integer)
        If i >= 0 And i < CBX.Items.Count Then CBX.SelectedIndex = i
    End Sub
End Class
