' Handles the classification, rock, strain-softening and estimate controls of the soil editing
' form, writing each edit into MySoils at the selected list position plus one. Text boxes work in
' pairs: Validating parses and range-checks the text, cancelling with an error marker on failure,
' and Validated clears the marker and stores the value. Estimate buttons drop context menus whose
' items compute a value from a preset, from the selected soil's stored values or from an estimator
' form, and every result goes through SetEstimate, which refuses missing or negative values and
' stores the rest as typing would. The Ka, Kp and bond target tags are set when a button opens its
' menu and read when an item of that menu is clicked.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Math
Imports MODsoils
Imports MODsoils.Soil
Imports MODmoorings
Imports MODFoundations
Imports HelixPile.MOD_3D_Project

Partial Public Class SoilData
    Inherits System.Windows.Forms.Form

  '-------------------------------------------------------------------

  Private Sub TXT_fclaySuSVE_Validated(sender As Object, e As EventArgs) Handles TXT_fClaysSuSVE.Validated
    ' Clears any marker left by an earlier failed check. This handler runs only after Validating
    ' passed, so the text parses as a number and the implicit conversion on assignment succeeds.
    ErrorProvider1.SetError(sender, "")
    Dim S As String = sender.text
    ' List positions start at 0 while MySoils is addressed from 1, so the first list entry is
    ' MySoils(1); every handler here uses the same offset.
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).fClaySVEslope = sender.Text
  End Sub

  ''' <summary>
  ''' Any failure from ValidateNumber or CDbl becomes a cancelled validation: focus stays in the
  ''' box, the message shows beside it, and Validated does not run, so nothing is stored.
  ''' </summary>
  Private Sub TXT_fclaySuSVE_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_fClaysSuSVE.Validating
    Try
      ValidateNumber(sender)
      Dim D = CDbl(sender.text)
    Catch ex As Exception
      e.Cancel = True
      ErrorProvider1.SetError(sender, ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' Sets nOCR to the sine of the friction angle in degrees, rounded to 3 decimals: FR 30 gives 0.5
  ''' and FR 35 gives 0.574. It writes the soil and the box directly, without the checks in
  ''' SetEstimate.
  ''' </summary>
  Private Sub SinfrForUncementedSandsSiltsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SinfrForUncementedSandsSiltsToolStripMenuItem.Click
    Dim IDX As Integer = (SoilsList.SelectedIndex + 1)
    Dim val As Double = Sin(MySoils(IDX).FR * Math.PI / 180)
    MySoils(IDX).nOCR = Math.Round(val, 3)
    TXT_nOCR.Text = MySoils(IDX).nOCR
  End Sub

  Private Sub CHK_UseStrainSoftening_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_UseStrainSoftening.CheckedChanged
    GRB_Softening.Visible = CHK_UseStrainSoftening.Checked
  End Sub

  ''' <summary>
  ''' Stores on Click rather than on CheckedChanged: setting Checked from code raises CheckedChanged
  ''' but not Click, so it updates visibility without writing to the soil.
  ''' </summary>
  Private Sub CHK_UseStrainSoftening_Click(sender As Object, e As EventArgs) Handles CHK_UseStrainSoftening.Click
    Dim S As String = sender.text
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).UseStrainSoftening = CHK_UseStrainSoftening.Checked
  End Sub

  Private Sub TXT_ePeak_Validated(sender As Object, e As EventArgs) Handles TXT_ePeak.Validated
    ErrorProvider1.SetError(sender, "")
    Dim S As String = sender.text
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).ePeak = sender.Text
  End Sub

  Private Sub TXT_eResidual_Validated(sender As Object, e As EventArgs) Handles TXT_Eresidual.Validated
    ErrorProvider1.SetError(sender, "")
    Dim S As String = sender.text
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).eResidual = sender.Text
  End Sub

  Private Sub TXT_ResidualStrengthReduce_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_ResidualStrengthReduce.Validated
    ErrorProvider1.SetError(sender, "")
    Dim S As String = sender.text
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).RatioResidualReduce = sender.Text
  End Sub

  ''' <summary>
  ''' One check serves all three strain-softening boxes: any number passes, with no range limit,
  ''' unlike the gravel and joint boxes.
  ''' </summary>
  Private Sub TXT_epeak_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_ePeak.Validating, TXT_Eresidual.Validating, TXT_ResidualStrengthReduce.Validating
    Try
      ValidateNumber(sender)
      Dim D = CDbl(sender.text)
    Catch ex As Exception
      e.Cancel = True
      ErrorProvider1.SetError(sender, ex.Message)
    End Try
  End Sub

  Private Sub TXT_PercentGravel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_PercentGravel.Validated
    ErrorProvider1.SetError(sender, "")
    Dim S As String = sender.text
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).PercentGravel = sender.Text
  End Sub

  Private Sub TXT_PercentGravel_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_PercentGravel.Validating
    Try
      ValidateNumber(sender)
      Dim D As Double = CDbl(sender.text)
      ' Both bounds are inclusive: 0 and 100 pass, while -1 or 100.5 cancel with the range
      ' message.
      If D < 0 Or D > 100 Then Throw New Exception("From 0 to 100%")
    Catch ex As Exception
      e.Cancel = True
      ErrorProvider1.SetError(sender, ex.Message)
    End Try
  End Sub

  ''' <summary>
  ''' The rock combos store on SelectedIndexChanged, which also fires when code sets the index; an
  ''' empty selection stores -1.
  ''' </summary>
  Private Sub CBX_ExactRockType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_ExactRockType.SelectedIndexChanged
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).RockExactType = CBX_ExactRockType.SelectedIndex
  End Sub

  Private Sub CBX_RockType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_RockType.SelectedIndexChanged
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).RockType = CBX_RockType.SelectedIndex
  End Sub

  Private Sub CBX_RockQuality_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_RockQuality.SelectedIndexChanged
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).RockQuality = CBX_RockQuality.SelectedIndex
  End Sub

  Private Sub TXT_Joint_Sv_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_Joint_Sv.Validated
    ErrorProvider1.SetError(sender, "")
    Dim S As String = sender.text
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).RockJoint_Spacing = sender.Text
  End Sub

  Private Sub TXT_Joint_Tv_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_Joint_Tv.Validated
    ErrorProvider1.SetError(sender, "")
    Dim S As String = sender.text
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).RockJoint_Thickness = sender.Text
  End Sub

  ''' <summary>
  ''' Shared by joint spacing and thickness: negatives are refused and 0 is accepted.
  ''' </summary>
  Private Sub TXT_Joint_Tv_Sv_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_Joint_Tv.Validating, TXT_Joint_Sv.Validating
    Try
      ValidateNumber(sender)
      Dim D As Double = CDbl(sender.text)
      If D < 0 Then Throw New Exception("0 or greater")
    Catch ex As Exception
      e.Cancel = True
      ErrorProvider1.SetError(sender, ex.Message)
    End Try
  End Sub

  Private Sub CBX_SoilType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_SoilType.SelectedIndexChanged
    Dim IsClay As Boolean
    Dim CbxCharacterVis As Boolean

    ' Only index 0 shows the character box; indices 3 and 4 take the same sand path but hide it.
    If CBX_SoilType.SelectedIndex = 0 Then CbxCharacterVis = True     'CHARACTER box visibility

    ' Each case calls the matching radio-button routines with True. An index outside 0 to 5, such
    ' as -1 on an empty selection, matches no case, and only the common steps below run.
    Select Case CBX_SoilType.SelectedIndex
      Case 0, 3, 4  'Cohensionless
        RB_Sand_CheckedChanged(True)
        RB_Sand_Clicked(True)
      Case 1  'CS_COHESIVE CLAY
        IsClay = True
        RB_Clay_Clicked(True)
      Case 2  'CS_COHENSIONLESS FINE-GRAINED ASSIMILATED TO ROCK FLOUR (ROCK DUST) WITH UNIFORM DISTRIBUTION OF PARTICLE SIZES
        RB_Silt_CheckedChanged(True)
        RB_Silt_Clicked(True)
      Case 5  'CS_ROCK
        RB_Rock_CheckedChanged(True)
        RB_Rock_Clicked(True)
    End Select

    CBX_CHARACTER.Visible = CbxCharacterVis    'CHARACTER box visibility 
    ' Runs for every index, with False unless case 1 ran, so this routine is also told when the
    ' type is no longer clay.
    RB_Clay_CheckedChanged(IsClay)

    Dim Nsoil As Integer = (SoilsList.SelectedIndex + 1)
    ' The lateral model update receives the soil while SoilType still holds its earlier value; the
    ' new index is stored only on the next line.
    UpdateLateralPYpileModelData(MySoils(Nsoil))
    MySoils(Nsoil).SoilType = CBX_SoilType.SelectedIndex
    Dim idxSt = MySoils(Nsoil).SoilType
  End Sub

  Private Sub BTN_PASS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_PASS.Click
    ' Entry 0 of the known-soil list does nothing. Any later entry needs a confirmation here and
    ' may need the description check before parameters are overwritten.
    If CBX_KnownSoil.SelectedIndex > 0 Then
      Dim R As MsgBoxResult = MsgBox("These soils are approximate estimates and should only be used as such. A thorough geotechnical investigation is always required." _
                                     & " Proceed replacing soil properties?", MsgBoxStyle.YesNo, MyProgName & ": Warning")
      If R = MsgBoxResult.No Then Exit Sub

      Dim nS As Integer
      nS = SoilsList.SelectedIndex + 1
      If CheckDingoDBdescription(CBX_KnownSoil.SelectedIndex) < 0 Then Exit Sub
      ' Parameters are replaced only after both prompts are accepted; the panel refresh that
      ' follows makes the boxes show the new values.
      MySoils(nS).SetParametersFromKnownSoil(Project3D.GeneralInfo, CBX_KnownSoil.SelectedIndex)
      TransferSoiltoPanel(nS)   'Updates all soil properties displayed on sub-panel
    End If
  End Sub

  ''' <summary>
  ''' For known-soil entries 19 through 53, shows the current description for confirmation;
  ''' declining returns -1 and moves focus to the description box so it can be edited. Any other
  ''' entry returns 0 without a prompt.
  ''' </summary>
  Private Function CheckDingoDBdescription(ByVal i As Integer) As Integer   'for those soil types from Dingo database check that soil description has been filled properly
    If i >= 19 And i <= 53 Then
      Dim Description As String = ""
      Dim nS As Integer
      nS = SoilsList.SelectedIndex + 1
      Description = MySoils(nS).Description
      Dim R As MsgBoxResult = MsgBox("The estimation of UK soils is from the Dingo database and requires a proper description. Your current soil description is: " & Description & vbNewLine & _
                                    "Would you like to proceed based on this description?", MsgBoxStyle.YesNo, MyProgName & ": Warning")
      If R = MsgBoxResult.No Then
        TXT_Describe.Focus()
        Return -1
      End If
    End If
    Return 0
  End Function

  ''' <summary>
  ''' Entries are appended, not replaced, so the lists hold one set only if this runs once. Each
  ''' entry's position equals the code index passed to its lookup, and the handlers below store that
  ''' position as the code. The lists get 67 ASTM, 33 USCS, 6, 3, 30 and 7 entries.
  ''' </summary>
  Private Sub UpdateClassificationOptions()
    Dim I As Integer
    For I = 0 To 66
      CBX_ASTM.Items.Add(Soil.GetASTMcode(I))
    Next
    For I = 0 To 32
      CBX_USCS.Items.Add(USCSCodeUtility.GetUSCSCodeString((I)))
    Next
    For I = 0 To 5
      CBX_FHWADLF2_Describe.Items.Add(Soil.GetGeneralSoilTypeCodeFHWADFLT2(I))
    Next
    For I = 0 To 2
      CBX_PlasticityDescribe.Items.Add(Soil.GetSoilPlasticityDescription(I))
    Next
    ' Each entry joins two lookups on the same index as "code: description".
    For I = 0 To 29
      CBX_FHWA2_Code.Items.Add(Soil.GetSoilDescriptionPrimaryCode(I) & ": " & _
              Soil.GetSoilDescriptionPrimaryDescription(I))
    Next
    For I = 0 To 6
      CBX_SecondaryDes.Items.Add(Soil.GetSecondarySoilShortCodeFromCode(I) & ": " & _
                    Soil.GetSecondarySoilDescriptionFromCode(I))
    Next
  End Sub

  ''' <summary>
  ''' SelectionChangeCommitted fires only when the user picks an entry, not when code sets
  ''' SelectedIndex, so showing a soil does not rewrite its codes.
  ''' </summary>
  Private Sub CBX_USCS_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_USCS.SelectionChangeCommitted
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).USCS_Code = CBX_USCS.SelectedIndex
  End Sub

  Private Sub CBX_ASTM_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_ASTM.SelectionChangeCommitted
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).ASTMcode = CBX_ASTM.SelectedIndex
  End Sub

  Private Sub CBX_FHWADLF2_Describe_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_FHWADLF2_Describe.SelectionChangeCommitted
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).SoilDescriptionFHWADFLT2 = CBX_FHWADLF2_Describe.SelectedIndex
  End Sub

  Private Sub CBX_PlasticityDescribe_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_PlasticityDescribe.SelectionChangeCommitted
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).SoilPlasticityDescribe = CBX_PlasticityDescribe.SelectedIndex
  End Sub

  Private Sub CBX_FHWACODE_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_FHWA2_Code.SelectionChangeCommitted
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).SoilDescriptionFHWADFLT2_FULL = CBX_FHWA2_Code.SelectedIndex
  End Sub

  Private Sub CBX_SecondaryDes_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_SecondaryDes.SelectionChangeCommitted
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).SoilDescriptionFHWADFLT2_Secondary = CBX_SecondaryDes.SelectedIndex
  End Sub

  ''' <summary>
  ''' Puts an estimate into box T and stores it on the selected soil, as typing it would. An estimate
  ''' that is missing (NaN: an input not given) or negative changes nothing and says so.
  ''' </summary>
  Private Sub SetEstimate(ByVal T As TextBox, ByVal v As Double)
    ' Zero passes. Callers pass NaN when an input is missing, so this one test covers missing
    ' inputs, infinite results and negative ones.
    If Double.IsNaN(v) OrElse Double.IsInfinity(v) OrElse v < 0 Then
      MsgBox("No estimate: check the soil's input values.", MsgBoxStyle.Exclamation, MyProgName & ": Estimate")
      Exit Sub
    End If
    ' G6 keeps 6 significant digits, so 0.33333333 becomes 0.333333. CDbl turns that back into a
    ' number, and the assignment makes it text again.
    T.Text = CDbl(v.ToString("G6"))
    ErrorProvider1.SetError(T, "")
    ' Looks up the setter registered for this box and applies it to the selected soil with the box
    ' text, so the soil and the box hold the same value.
    SoilBoxSetters()(T)(MySoils(SoilsList.SelectedIndex + 1), T.Text)
  End Sub

  ''' <summary>
  ''' Factor from metric units (kPa, kN/m3, m) to the project's units of the unit field F.
  ''' </summary>
  Private Function FromMetric(ByVal F As Func(Of UnitConversion, Double)) As Double
    ' Divides the field's factor in set 1 by its factor in the project's set (UnitSystem - 1);
    ' when UnitSystem is 2, both sides are the same entry and the factor is 1.
    Return F(UnitConvert(1)) / F(UnitConvert(Project3D.GeneralInfo.UnitSystem - 1))
  End Function

  ''' <summary>
  ''' Each ">" button drops the estimate menu of the box beside it; clays have their own Poisson and
  ''' friction angle menus. The Ka, Kp and bond menus serve two boxes: the button says which.
  ''' </summary>
  Private Sub BTN_Estimate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button3.Click, Button8.Click, BTN_Su_Estimate.Click, BTN_EST_C.Click, BTN_FRestimaten.Click, BTN_FRcv_EstimateN.Click, BTN_FRpeak_EstimateN.Click, Button1N.Click, Button2N.Click, BTN_DR_Estimate.Click, BTN_n60Calculate.Click, BTN_Est_KoNC.Click, BTN_EST_nOCR.Click, BTN_Est_KpP.Click, BTTN_Est_KpCV.Click, BTN_KaP_Est.Click, BTN_KaCV_Est.Click, BTN_EST_EU.Click, BTN_EST_exp.Click, BTN_EST_EloadMenu.Click, BTN_ATM.Click, BTN_EUR.Click, BTN_EST_AlphaV.Click, BTN_EST_AlphaHN.Click, Button9N.Click, Button9N2.Click, BTN_EstPlFromSPT.Click, BTN_EST_e50.Click, BTN_EST_Kreese.Click
    ' SoilType 1 is clay, matching index 1 of CBX_SoilType; it decides which Poisson, FRcv and
    ' FRpeak menus open.
    Dim IsClay As Boolean = (MySoils(SoilsList.SelectedIndex + 1).SoilType = 1)
    ' These tags record which box a shared menu serves. They are set before the menu shows and
    ' read later by MN_KaKp_Click, MN_Estimate_Click and MN_EstimatorForm_Click; 1 means the CV
    ' box and 0 the peak box.
    If sender Is BTN_KaP_Est Or sender Is BTN_KaCV_Est Then kA_EstimateTag = If(sender Is BTN_KaCV_Est, 1, 0)
    If sender Is BTN_Est_KpP Or sender Is BTTN_Est_KpCV Then kP_EstimateTag = If(sender Is BTTN_Est_KpCV, 1, 0)
    If sender Is Button9N Or sender Is Button9N2 Then CNTM_Bond.Tag = If(sender Is Button9N2, TXT_BondNails, TXT_Bond)
    ' Rebuilt on every click so the clay choice follows the current soil type. Every button in the
    ' Handles list is a key here, so the lookup below finds a menu.
    Dim Menus As New Dictionary(Of Object, ContextMenuStrip) From {
      {Button3, CNTM_Gsat}, {Button8, If(IsClay, CNTM_PoissonClay, CNTM_Poisson)}, {BTN_Su_Estimate, CNTM_Su_Est}, {BTN_EST_C, CNTM_Cohesion},
      {BTN_FRestimaten, CNTM_FR_Calc}, {BTN_FRcv_EstimateN, If(IsClay, CNTM_FrCV_Clay, CNTM_FRcv_Estimate)},
      {BTN_FRpeak_EstimateN, If(IsClay, CNTM_FRpeak_EstClay, CNTM_FRpeak_Estimate)}, {Button1N, CNTM_EST_Kx}, {Button2N, CNTM_EST_Kz},
      {BTN_DR_Estimate, CNTM_DR_Estimate}, {BTN_n60Calculate, CNTM_n60}, {BTN_Est_KoNC, CNTM_Est_Ko}, {BTN_EST_nOCR, CNTM_EST_nOCR},
      {BTN_Est_KpP, CNTM_EstKp}, {BTTN_Est_KpCV, CNTM_EstKp}, {BTN_KaP_Est, CNTM_EstKa}, {BTN_KaCV_Est, CNTM_EstKa}, {BTN_EST_EU, CNTM_Eu},
      {BTN_EST_exp, CNTM_EST_EXP}, {BTN_EST_EloadMenu, CNTM_EST_Evc}, {BTN_ATM, CNTM_ATM}, {BTN_EUR, CNTM_EST_EUR}, {BTN_EST_AlphaV, CNTM_EST_AlphaV},
      {BTN_EST_AlphaHN, CNTM_EST_AlphaH}, {Button9N, CNTM_Bond}, {Button9N2, CNTM_Bond}, {BTN_EstPlFromSPT, CNTM_PlFromSPT},
      {BTN_EST_e50, CNTM_e50_Clays}, {BTN_EST_Kreese, CNTM_Kreese}}
    ' Point (0, Height) in the button's own coordinates opens the menu just under its bottom-left
    ' corner.
    Menus(sender).Show(CType(sender, Control), New Point(0, sender.Height))
  End Sub

  ''' <summary>
  ''' Preset menus: each item's Tag holds the value its text gives, set into the box of its menu (unit
  ''' weights in multiples of water's, permeabilities in cm/sec, subgrade moduli in pci, Kx in
  ''' multiples of Kz).
  ''' </summary>
  Private Sub MN_Preset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LooseSand05ToolStripMenuItem.Click, MediumSand045ToolStripMenuItem.Click, DenseSand040ToolStripMenuItem.Click, LooseSandAndGravel045ToolStripMenuItem.Click, MediumDenseSandAndGravel040ToolStripMenuItem.Click, DenseSandAndGravel035ToolStripMenuItem.Click, NCClay10ToolStripMenuItem.Click, SandAndGravel0ToolStripMenuItem.Click, Clays1ToolStripMenuItem.Click, ToolStripMenuItem1.Click, ToolStripMenuItem2.Click, MN_FRcv1.Click, MN_FRcv2.Click, MN_FRcv3.Click, MN_FRcv4.Click, SandLooseV04ToolStripMenuItem.Click, SandMEDV035ToolStripMenuItem.Click, SandDenseV030ToolStripMenuItem.Click, SiltV0325ToolStripMenuItem.Click, ClaySoftV04ToolStripMenuItem.Click, ClayMediumV035ToolStripMenuItem.Click, ClayMediumV030ToolStripMenuItem.Click, ClayHardV025ToolStripMenuItem.Click, ClaystiffToolStripMenuItem.Click, ClaySaturatedV05ToolStripMenuItem.Click, Gravel001CmsecToolStripMenuItem.Click, SanToolStripMenuItem.Click, FineSand0001CmsecToolStripMenuItem.Click, SiltKz105CmsecToolStripMenuItem.Click, SiltyClayKz107CmsecToolStripMenuItem.Click, ClayKz108CmsecToolStripMenuItem.Click, KxKzToolStripMenuItem.Click, Kx3KzToolStripMenuItem.Click, SandStandardOttawaX20GwToolStripMenuItem.Click, SandCleanUniformX20GwToolStripMenuItem.Click, SiltUniformIX20GwToolStripMenuItem.Click, SiltySandWellGradedX21GwToolStripMenuItem.Click, SandCleanFineToCoarseToolStripMenuItem.Click, SandMicaceousX20GwToolStripMenuItem.Click, SiltySandAndGravelX22GwToolStripMenuItem.Click, SiltySandyClayX22GwToolStripMenuItem.Click, ClayX205GwToolStripMenuItem.Click, OrganicSiltX20GwToolStripMenuItem.Click, OrganicClay19GwToolStripMenuItem.Click, PeatX15GwToolStripMenuItem.Click, MNU_SetC_0.Click, SubmergedSandloose20PciToolStripMenuItem.Click, SubmergedSandmedium60PciToolStripMenuItem.Click, SubmergedSanddense125PciToolStripMenuItem.Click, SandAboveWaterloose25PciToolStripMenuItem.Click, SandAboveWatermedium90PciToolStripMenuItem.Click, SandAboveWaterdense225PciToolStripMenuItem.Click, SoftClays002ToolStripMenuItem.Click, MediumClaysToolStripMenuItem.Click, StiffClays50100KPa1ToolStripMenuItem.Click, StiffClays100200KPa21To42Ksf0005ToolStripMenuItem.Click, StiffClays300400KPa63To84Ksf0004ToolStripMenuItem.Click, NCEurSandsToolStripMenuItem.Click, Eur3XEloadToolStripMenuItem.Click
    ' A clicked item's Owner is the menu that holds it, and that menu decides both the target box
    ' and the unit factor.
    Dim M As ContextMenuStrip = sender.Owner
    Dim Box As TextBox = New Dictionary(Of ContextMenuStrip, TextBox) From {
      {CNTM_EST_EXP, TXT_m}, {CNTM_EST_AlphaV, TXT_AlphaV}, {CNTM_EST_AlphaH, TXT_AlphaH}, {CNTM_FRcv_Estimate, TXT_FRcv}, {CNTM_Poisson, TXT_v},
      {CNTM_PoissonClay, TXT_v}, {CNTM_EST_Kz, TXT_Ky}, {CNTM_EST_Kx, TXT_kx}, {CNTM_Gsat, TXTgt}, {CNTM_Cohesion, TXTc}, {CNTM_Kreese, TXT_Kreese},
      {CNTM_e50_Clays, TXT_e50}, {CNTM_EST_EUR, TXT_rEur}}(M)
    ' A factor of 1 uses the Tag as it stands, for presets without units such as Poisson ratios.
    Dim Factor As Double = 1
    ' A Tag of 2.0 times water's 9.81 kN/m3 gives 19.62 kN/m3, which is then converted to the
    ' project's units.
    If M Is CNTM_Gsat Then Factor = 9.81 * FromMetric(Function(u) u.g)
    ' A Tag of 0.001 cm/sec gives 0.864 m/day before the length conversion.
    If M Is CNTM_EST_Kz Then Factor = 864 * FromMetric(Function(u) u.L) ' 1 cm/sec is 864 m/day
    ' Kx presets are multiples of the soil's current Kz: a Tag of 3 with Kz 2 gives 6.
    If M Is CNTM_EST_Kx Then Factor = MySoils(SoilsList.SelectedIndex + 1).Kz
    ' Pci presets are scaled by the ratio of Fsub in set 0 to Fsub in the project's set.
    If M Is CNTM_Kreese Then Factor = UnitConvert(0).Fsub / UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).Fsub
    SetEstimate(Box, Val(sender.Tag) * Factor)
  End Sub

  ''' <summary>
  ''' The estimates from the soil's own values (NaN where an input is not given) and from the
  ''' estimator forms (ESTform_*), which show the soil's values as their inputs.
  ''' </summary>
  Private Sub MN_Estimate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OCR_EurSQRT.Click, AtmToolStripMenuItem.Click, EST_KoJacky.Click, MN_FRpeak_EstClay.Click, FRFRcvToolStripMenuItem.Click, FRFRcvFRpeakFRcv15ToolStripMenuItem.Click, FRFRcvFRpeakFRcv13ToolStripMenuItem.Click, FR2528NsptlamdaXSigmav05ToolStripMenuItem.Click, MN_Su_Est_Cone15.Click, MN_DR_EstN60.Click, E25NsptMPaToolStripMenuItem.Click, PL_NSPT1.Click, PL_NSPT2.Click, PL_NSPT3.Click, FHWA2003PressuremeterToolStripMenuItem.Click, Q1FASCICULE62FrancePressuremeterToolStripMenuItem.Click, Q2FASCICULE62FrancePressuremeterToolStripMenuItem.Click, Q3FASCICULE62FrancePressuremeterToolStripMenuItem.Click, Q4FASCICULE62FrancePressuremeterToolStripMenuItem.Click, Button1.Click, Button2.Click
    ' Each item has its own If, and only the clicked item's branch runs. Inputs that are not given
    ' (not positive, or negative where 0 is allowed) yield NaN, so SetEstimate reports them
    ' instead of storing them.
    Dim S As MODsoils.Soil = MySoils(SoilsList.SelectedIndex + 1)
    Dim U As Integer = Project3D.GeneralInfo.UnitSystem
    Dim NaN As Double = Double.NaN
    ' Uses TXT_Bond if no bond button has set the Tag yet.
    Dim Bond As TextBox = If(CNTM_Bond.Tag, TXT_Bond)
    ' OCR 4 gives rEur 2.
    If sender Is OCR_EurSQRT Then SetEstimate(TXT_rEur, If(S.OCR > 0, Sqrt(S.OCR), NaN))
    ' One atmosphere, 101.325 kPa, converted by the stress factor.
    If sender Is AtmToolStripMenuItem Then SetEstimate(TXT_Pref, 101.325 * FromMetric(Function(u1) u1.S))
    ' FR 30 gives 1 - 0.5 = 0.5.
    If sender Is EST_KoJacky Then SetEstimate(TXT_KoNC, 1 - Sin(S.FR * PI / 180))
    ' FRcv 30: tan 30 = 0.577, divided by 1.5 is 0.385, whose arctangent is 21.1 degrees.
    If sender Is MN_FRpeak_EstClay Then SetEstimate(TXT_FRpeak, Atan(Tan(S.FRcv * PI / 180) / 1.5) * 180 / PI)
    ' The Tag is the divisor: FRcv 30, FRpeak 36 and Tag 2 give 30 - 3 = 27.
    If sender Is FRFRcvToolStripMenuItem Or sender Is FRFRcvFRpeakFRcv15ToolStripMenuItem Or sender Is FRFRcvFRpeakFRcv13ToolStripMenuItem Then
      SetEstimate(TXTfr, S.FRcv - (S.FRpeak - S.FRcv) / Val(sender.Tag))
    End If
    If sender Is FR2528NsptlamdaXSigmav05ToolStripMenuItem Then
      ' Needs N60 of at least 0 and a positive effective vertical stress.
      SetEstimate(TXTfr, If(S.N60 >= 0 And S.SVeff > 0, EstimateFrictionFromSPT(S.N60, S.SVeff, Project3D.GeneralInfo, False), NaN))
    End If
    ' Su from qc in stress units (UnitS) into the Su box (UnitC).
    If sender Is MN_Su_Est_Cone15 Then
      ' SVtot is clamped at 0. Multiplying by the c factor and dividing by the S factor moves the
      ' result from stress units into the Su box's units.
      SetEstimate(TXT_Su, If(S.qC > 0, Soil_EST_Su_qCNK(Math.Max(S.SVtot, 0), 15, S.qC) * FromMetric(Function(u1) u1.c) / FromMetric(Function(u1) u1.S), NaN))
    End If
    ' N60 of 0 is accepted here, unlike nSPT below, which must be positive.
    If sender Is MN_DR_EstN60 Then SetEstimate(TXT_DR, If(S.N60 >= 0, Soil_EST_DR_Sand_Nspt(S.N60), NaN))
    If sender Is E25NsptMPaToolStripMenuItem Then SetEstimate(TXT_Eload, If(S.nSPT > 0, Soil_EST_E_25NSPT(S.nSPT, U), NaN))
    If sender Is PL_NSPT1 Or sender Is PL_NSPT2 Or sender Is PL_NSPT3 Then
      ' The item's Tag selects the correlation variant passed to EstimatePLfromSPT.
      SetEstimate(TXT_PL, If(S.nSPT > 0, EstimatePLfromSPT(S.nSPT, U, CInt(sender.Tag)), NaN))
    End If
    If sender Is FHWA2003PressuremeterToolStripMenuItem Then SetEstimate(Bond, If(S.PL > 0, Soil_EST_BondPL_FHWA2003(S.PL, U), NaN))
    If sender Is Q1FASCICULE62FrancePressuremeterToolStripMenuItem Or sender Is Q2FASCICULE62FrancePressuremeterToolStripMenuItem Or
       sender Is Q3FASCICULE62FrancePressuremeterToolStripMenuItem Or sender Is Q4FASCICULE62FrancePressuremeterToolStripMenuItem Then
      ' The Tag of each of the four items is passed as the variant number.
      SetEstimate(Bond, If(S.PL > 0, Soil_EST_BondPL_FranceProject62(S.PL, U, CInt(sender.Tag)), NaN))
    End If
    ' Uniformity Cu = D60 / D10 and curvature Cc = D30^2 / (D10 D60), as the labels beside show.
    If sender Is Button1 Then SetEstimate(TXT_Cu, If(S.D10 > 0 And S.D60 > 0, S.D60 / S.D10, NaN))
    ' With D30 0.3 in addition: 0.09 / 0.06 gives Cc 1.5.
    If sender Is Button2 Then SetEstimate(TXT_Ccc, If(S.D10 > 0 And S.D30 > 0 And S.D60 > 0, S.D30 ^ 2 / (S.D10 * S.D60), NaN))
  End Sub

  ''' <summary>
  ''' Rankine and Caquot (wall friction 0) Ka and Kp of the box whose button dropped the menu: KaP
  ''' and KpP from FR (from FRpeak for clays), KaCV and KpCV from FRcv, rounded to 3 decimals.
  ''' </summary>
  Private Sub MN_KaKp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MN_Kp_Est_Rankine.Click, MN_Kp_Est_Caquot.Click, MN_EstKa_Rankine.Click
    Dim S As MODsoils.Soil = MySoils(SoilsList.SelectedIndex + 1)
    ' The Ka item reads kA_EstimateTag and both Kp items read kP_EstimateTag; a value of 1 was set
    ' by the CV button.
    Dim IsCV As Boolean = If(sender Is MN_EstKa_Rankine, kA_EstimateTag, kP_EstimateTag) = 1
    ' The CV box always uses FRcv; the peak box uses FRpeak for clays and FR for every other type.
    Dim F As Double = If(IsCV, S.FRcv, If(S.SoilType = 1, S.FRpeak, S.FR))
    ' With the Rankine relation, an angle of 30 gives Kp 3.0 and Ka 0.333.
    If sender Is MN_Kp_Est_Rankine Then SetEstimate(If(IsCV, TXT_KpCV, TXT_KpP), Round(Rankine_Kp(F), 3))
    If sender Is MN_Kp_Est_Caquot Then SetEstimate(If(IsCV, TXT_KpCV, TXT_KpP), Round(Caquot_Kp(F, 0, 0, False, False), 3))
    If sender Is MN_EstKa_Rankine Then SetEstimate(If(IsCV, TXT_KaCV, TXT_KaP), Round(Rankine_Ka(F), 3))
  End Sub

  Private Sub BTN_ResetToRankine_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_ResetToRankine.Click
    ' Overwrites all four coefficients of every soil, not only the selected one, without asking.
    For i As Integer = 1 To MyNsoils
      Dim S As MODsoils.Soil = MySoils(i)
      Dim F As Double = If(S.SoilType = 1, S.FRpeak, S.FR)
      S.KaP = Round(Rankine_Ka(F), 3) : S.KpP = Round(Rankine_Kp(F), 3)
      S.KaCV = Round(Rankine_Ka(S.FRcv), 3) : S.KpCV = Round(Rankine_Kp(S.FRcv), 3)
    Next
    ' Only the selected soil is redisplayed, since the panel shows one soil at a time.
    TransferSoiltoPanel(SoilsList.SelectedIndex + 1)
  End Sub

  ''' <summary>
  ''' The estimator forms open on the soil's values; an accepted estimate goes into the box (and the
  ''' inputs the form returns into theirs). Su comes back in stress units (UnitS), the Su box is in UnitC.
  ''' </summary>
  Private Sub MN_EstimatorForm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MN_FRpeak_Bolton.Click, MN_FRpeak_Schmertmann.Click, CNTM_FrCV_Clay1.Click, MN_Su_Est_ConeVar.Click, MN_Su_Est_OCR_PI.Click, MN_DR_EstOCQc.Click, MN_DR_EstNCqc.Click, Tool_n60Calc.Click, EFromNsptToolStripMenuItem.Click, EFromQcToolStripMenuItem.Click, EFromDRToolStripMenuItem.Click, EuSuWithPIOCRToolStripMenuItem.Click, FromBustamante.Click, FromGraphsToolStripMenuItem.Click
    Dim S As MODsoils.Soil = MySoils(SoilsList.SelectedIndex + 1)
    ' Multiplying by this moves a value from stress units to Su units; dividing moves it back, as
    ' for the Eu form below.
    Dim StoC As Double = FromMetric(Function(u) u.c) / FromMetric(Function(u) u.S)
    Dim T As TextBox = Nothing
    Dim F As ESTform_Base = Nothing
    ' The first three branches store two results each themselves and leave F Nothing, so the two
    ' closing lines skip them.
    If sender Is MN_FRpeak_Bolton Then
      ' Passes the current gap between peak and cv; the peak angle is rebuilt as FRcv plus the
      ' returned gap, so FRcv 32 and DFR 5 store 37.
      Dim B As New ESTform_FpeakFromDR_Bolton(S.DR, S.FRpeak - S.FRcv)
      If B.Result Then SetEstimate(TXT_DR, B.DR) : SetEstimate(TXT_FRpeak, S.FRcv + B.DFR)
    ElseIf sender Is CNTM_FrCV_Clay1 Then
      Dim P As New ESTform_FRcv_from_PI(S.PIindex, S.FRcv)
      If P.Result Then SetEstimate(TXT_PIindex, P.PIindex) : SetEstimate(TXT_FRcv, P.FRcv)
    ElseIf sender Is MN_DR_EstOCQc Then
      ' A negative qC is passed as 0.
      Dim Q As New ESTForm_DR_qC_Baldi(Math.Max(S.qC, 0), S.DR, S.SVeff)
      If Q.Result Then SetEstimate(TXT_ConeQtip, Q.Qc) : SetEstimate(TXT_DR, Q.DR)
    ElseIf sender Is MN_FRpeak_Schmertmann Then
      T = TXT_FRpeak : F = New ESTform_FrPeakSchmertmann(S.DR, S.SandCharacter + 1)
    ElseIf sender Is MN_Su_Est_ConeVar Then
      T = TXT_Su : F = New ESTform_SuNkPI(S.qC, S.SVtot, S.PIindex)
      ' Result and Value are read right after construction, so the form has finished by then. The
      ' value is converted to Su units here, whether or not it was accepted.
      F.Value *= StoC
    ElseIf sender Is MN_Su_Est_OCR_PI Then
      T = TXT_Su : F = New ESTform_Su_PI_OCR(S.SVeff, S.PIindex, S.OCR)
      F.Value *= StoC
    ElseIf sender Is MN_DR_EstNCqc Then
      T = TXT_DR : F = New ESTform_DR_qC(S.qC, S.SVeff)
    ElseIf sender Is Tool_n60Calc Then
      T = TXT_N60 : F = New ESTform_N60(S.nSPT, S.SVeff, S.nHammer)
    ElseIf sender Is EFromNsptToolStripMenuItem Then
      T = TXT_Eload : F = New ESTform_EvcNspt(S.nSPT)
    ElseIf sender Is EFromQcToolStripMenuItem Then
      ' Stress units to kPa, then divided by 1000: 5000 kPa becomes 5 MPa.
      T = TXT_Eload : F = New ESTform_EsoilfromQc(Math.Max(S.qC, 0) / FromMetric(Function(u) u.S) / 1000) ' qc in MPa
    ElseIf sender Is EFromDRToolStripMenuItem Then
      T = TXT_Eload : F = New ESTform_EloadomDR(S.DR)
    ElseIf sender Is EuSuWithPIOCRToolStripMenuItem Then
      ' Su is converted back to stress units before it goes to the form.
      T = TXT_Eu : F = New ESTform_EU_OCR_PI(S.Su / StoC, S.OCR, S.PIindex)
    Else
      ' Serves both remaining items, FromBustamante and FromGraphs, which open the same form with
      ' the same inputs and the bond box chosen by the button.
      T = If(CNTM_Bond.Tag, TXT_Bond) : F = New ESTform_TiebackBond(S.PL, 1)
    End If
    ' Only an accepted result is stored, and it goes through the same checks as any estimate.
    If F IsNot Nothing AndAlso F.Result Then SetEstimate(T, F.Value)
    If F IsNot Nothing Then F.Dispose()
  End Sub

End Class
