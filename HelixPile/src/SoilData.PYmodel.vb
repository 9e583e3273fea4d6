' Lateral (p-y) tab of the soil form: which p-y models are offered for the soil type, the model of the soil, and its input panels.
Partial Public Class SoilData
    ''' <summary>
    ''' Shows the p-y model options of the soil type (0 sand, 1 clay, 2 silt, 3 gravel, 4 IGM, 5 rock), checks the radio
    ''' button whose Tag is the soil's PYmodel (0 Sand API, 1 Sand Reese, 2 Silt, 3/4 stiff clay without/with free water,
    ''' 5 weak rock, 6 soft clay), giving the soil the type's default model when its model is not offered,
    ''' and shows the subgrade modulus (models 0, 1, 2, 4), e50 (2, 3, 4, 6) and rock qu (5) panels.
    ''' </summary>
    Private Sub UpdateLateralPYpileModelData(ByRef S As Soil)
        If S Is Nothing Then Exit Sub
        Dim T As Integer = S.SoilType
        Dim IsSand As Boolean = (T = 0 OrElse T = 3 OrElse T = 4), IsClay As Boolean = (T = 1), IsSilt As Boolean = (T = 2), IsRock As Boolean = (T = 5)
        GRB_PY_SandOptions.Visible = IsSand
        GRB_PY_ClayOptions.Visible = IsClay
        GRB_PY_SiltOptions.Visible = IsSilt
        GRB_PY_RockOptions.Visible = IsRock
        Dim Allowed() As Integer = If(IsClay, {3, 4, 6}, If(IsSilt, {2}, If(IsRock, {5}, {0, 1})))
        If Array.IndexOf(Allowed, S.PYmodel) < 0 Then S.PYmodel = If(IsClay, 6, If(IsSilt, 2, If(IsRock, 5, 1)))
        Dim M As Integer = S.PYmodel
        For Each R As System.Windows.Forms.RadioButton In {RB_PYpile_Model_Sand_API, RB_PYpile_Model_Sand_Reese, RB_PYpile_Model_SILT, RB_PYpile_Model_ClayNW,
                                                  RB_PYpile_Model_ClayW, RB_PYpile_Model_RockWeak, RB_PYpile_Model_ClaySoft}
            R.Checked = (CStr(R.Tag) = CStr(M))
        Next
        PAN_LAT_Subgrade.Visible = (M = 0 OrElse M = 1 OrElse M = 2 OrElse M = 4)
        PAN_LAT_e50.Visible = (M = 2 OrElse M = 3 OrElse M = 4 OrElse M = 6)
        PAN_LAT_RockQu.Visible = (M = 5)
    End Sub
End Class
