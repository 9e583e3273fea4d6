' Soil form: the soils list, the panel filled from a soil (the reverse of the controls' Validated
' handlers, which store each box on MySoils(SoilsList.SelectedIndex + 1)) and the unit labels.
Partial Public Class SoilData

    ''' <summary>
    ''' Lists soils 1 to MyNsoils by name (row r is MySoils(r + 1)), selects soil nS and shows it in
    ''' the panel. A number outside the list is left for the caller's SelectedIndex to report.
    ''' </summary>
    Private Sub UpdateSoilsForm(ByVal nS As Integer)
        SoilsList.Items.Clear()
        For I As Integer = 1 To MyNsoils
            SoilsList.Items.Add(MySoils(I).Name)
        Next
        If nS < 1 OrElse nS > MyNsoils Then Exit Sub
        SoilsList.SelectedIndex = nS - 1
        TransferSoiltoPanel(nS)
    End Sub

    ''' <summary>
    ''' Fills every box, check and combo of the panel from MySoils(nS), values as stored (project
    ''' units), then lays the panel out for the soil type as CBX_SoilType does when it changes.
    ''' SoilsList must already point at row nS - 1, since the combo handlers write back there.
    ''' </summary>
    Private Sub TransferSoiltoPanel(ByVal nS As Integer)
        If nS < 0 OrElse nS >= MySoils.Count OrElse MySoils(nS) Is Nothing Then Exit Sub
        Dim S As MODsoils.Soil = MySoils(nS)
        ErrorProvider1.Clear()
        TXTname.Text = S.Name : TXT_Describe.Text = S.Description : BTNColor.BackColor = S.Color
        For Each P As KeyValuePair(Of TextBox, Double) In New Dictionary(Of TextBox, Double) From {
            {TXTgt, S.gt}, {TXTgd, S.gd}, {TXTfr, S.FR}, {TXTc, S.c}, {TXT_Su, S.Su}, {TXT_v, S.v}, {TXT_FRcv, S.FRcv}, {TXT_FRpeak, S.FRpeak},
            {TXT_Eload, S.E}, {TXT_m, S.m}, {TXT_Pref, S.Pref}, {TXT_AlphaV, S.Coefv}, {TXT_AlphaH, S.Coefh}, {TXT_Eu, S.Eu}, {TXT_Kwu, S.Kwu},
            {TXT_rEur, S.rEur}, {TXT_vur, S.vur}, {TXT_f, S.f}, {TXT_Kur, S.rkur}, {TXT_KsNails, S.Ks_Nails}, {TXT_BondNails, S.BondNails},
            {TXT_Bond, S.Bond}, {TXT_REC, S.REC}, {TXT_KoNC, S.KoNC}, {TXT_nOCR, S.nOCR}, {TXT_KaP, S.KaP}, {TXT_KpP, S.KpP}, {TXT_KaCV, S.KaCV},
            {TXT_KpCV, S.KpCV}, {TXT_MinSh, S.MinSh}, {TXT_minKa, S.MinK}, {TXT_kx, S.Kx}, {TXT_Ky, S.Kz}, {TXT_Eoed, S.Eoed}, {TXT_Cc, S.Cc},
            {TXT_Cr, S.Cr}, {TXT_Cv, S.Cv}, {TXT_Ch, S.Ch}, {TXT_SPTave, S.nSPT}, {TXT_Nmin, S.nSPTmin}, {TXT_Nmax, S.nSPTmax}, {TXT_N60, S.N60},
            {TXT_nHammer, S.nHammer}, {TXT_DR, S.DR}, {TXT_D50, S.D50}, {TXT_SVeff, S.SVeff}, {TXT_SVtot, S.SVtot}, {TXT_OCR, S.OCR},
            {TXT_PIindex, S.PIindex}, {TXT_ConeQtip, S.qC}, {TXT_ConeQshaft, S.qS}, {TXT_ConeN, S.qNK}, {TXT_PL, S.PL}, {TXT_D10, S.D10},
            {TXT_D30, S.D30}, {TXT_D60, S.D60}, {TXT_Cu, S.Cu}, {TXT_Ccc, S.Ccc}, {TXT_eVoid, S.eVoid}, {TXT_gSolids, S.gSolids},
            {TXT_LLimit, S.LLlimit}, {TXT_PLlimit, S.PLlimit}, {TXT_MC, S.MC}, {TXT_PercentFines, S.PercentFines}, {TXT_PercentGravel, S.PercentGravel},
            {TXT_WellGradedPercent, S.WellGradedPercent}, {TXT_rF, S.rF}, {TXT_erF, S.eRF}, {TXT_Kreese, S.kReese}, {TXT_e50, S.e50},
            {TXT_RockQu, S.RockQu}, {TXT_RockQt, S.RockQt}, {TXT_RQD, S.RQD}, {TXT_Krm, S.Krm}, {TXT_RatioErock_Side, S.RatioErock_Side},
            {TXT_Joint_Sv, S.RockJoint_Spacing}, {TXT_Joint_Tv, S.RockJoint_Thickness}, {TXT_qBearingULT, S.qBearingULT}, {TXT_SuStart, S.SuStart},
            {TXT_fClaysSuSVE, S.fClaySVEslope}, {TXT_ePeak, S.ePeak}, {TXT_Eresidual, S.eResidual}, {TXT_ResidualStrengthReduce, S.RatioResidualReduce}}
            P.Key.Text = CStr(P.Value)
        Next
        CHK_Undrained.Checked = S.IsUndrained : CHK_IsDrained.Checked = Not S.IsUndrained
        CHKvary.Checked = S.UseInVariation : CHK_UseParatieResistance.Checked = S.UseParatieResistance
        CHK_UseSuSVE.Checked = S.UseClaySVEslope : PAN_SuSVE.Enabled = S.UseClaySVEslope
        CHK_UseStrainSoftening.Checked = S.UseStrainSoftening
        CHK_JointsOpen.Checked = S.Rock_JointsOpen : CHK_RockUse_c_Friction.Checked = S.RockDoNotUseQu
        RB_Clay_EU.Checked = (S.SimpleClayType = 0) : RB_Clay_Kwu.Checked = (S.SimpleClayType = 1)
        Dim SetIdx = Sub(C As Object, i As Integer) C.SelectedIndex = If(i >= 0 AndAlso i < C.Items.Count, i, -1)
        SetIdx(LST_Model, S.Model) : SetIdx(CBX_CHARACTER, S.SandCharacter)
        SetIdx(CBX_RockType, S.RockType) : SetIdx(CBX_RockQuality, S.RockQuality) : SetIdx(CBX_ExactRockType, S.RockExactType)
        SetIdx(CBX_USCS, S.USCS_Code) : SetIdx(CBX_ASTM, S.ASTMcode) : SetIdx(CBX_FHWADLF2_Describe, S.SoilDescriptionFHWADFLT2)
        SetIdx(CBX_PlasticityDescribe, S.SoilPlasticityDescribe) : SetIdx(CBX_FHWA2_Code, S.SoilDescriptionFHWADFLT2_FULL)
        SetIdx(CBX_SecondaryDes, S.SoilDescriptionFHWADFLT2_Secondary)
        ' The soil-type handler lays out the panel; it runs by itself only when the index changes.
        RB_Rock_CheckedChanged(S.SoilType = SOIL_TYPE_ROCK)
        If S.SoilType < 0 OrElse S.SoilType >= CBX_SoilType.Items.Count Then Exit Sub
        If CBX_SoilType.SelectedIndex = S.SoilType Then
            CBX_SoilType_SelectedIndexChanged(CBX_SoilType, EventArgs.Empty)
        Else
            CBX_SoilType.SelectedIndex = S.SoilType
        End If
    End Sub

    ''' <summary>
    ''' Sets the unit labels from the labels of unit system UnitSystem (1 US, 2 metric, 3 SI, ... as
    ''' in MODprojectInfo.ResetProjectInfo).
    ''' </summary>
    Private Sub UpdateSoilUnits(ByVal UnitSystem As Integer)
        Dim MyI As New MODprojectInfo.ProjectInformation
        MODprojectInfo.ResetProjectInfo(MyI, UnitSystem)
        For Each L As Control In New Control() {LAB_S1, LAB_S3, LAB_S5, LAB_S6, LAB_S7, LAB_S10, LAB_S11, Label19} : L.Text = MyI.UnitS : Next
        For Each L As Control In New Control() {LAB_C, LAB_c2, LAB_C4} : L.Text = MyI.UnitC : Next
        For Each L As Control In New Control() {LAB_g1, LAB_g2} : L.Text = MyI.UnitDS : Next
        For Each L As Control In New Control() {LAB_KC1, LAB_Kc2, LAB_kc3, LAB_Kc4} : L.Text = MyI.UnitgMat : Next
        For Each L As Control In New Control() {LAB_S12, LAB_S61, LAB_S62, LAB_Bond, LAB_BOND2} : L.Text = MyI.UnitQ : Next
        For Each L As Control In New Control() {LAB_DX10, LAB_DX11} : L.Text = MyI.UnitD : Next
        For Each L As Control In New Control() {LAB_K1, LAB_K2} : L.Text = MyI.UnitL & "/day" : Next
        LAB_f1.Text = MyI.UnitFSUB
        LAB_FC1.Text = MyI.UnitE
    End Sub
End Class
