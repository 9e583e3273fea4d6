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
    ' The error is cleared before storing so a message left by an earlier failed attempt does not
    ' remain once the value is accepted.
    ErrorProvider1.SetError(sender, "")
    Dim S As String = sender.text
    ' SoilsList row 0 maps to MySoils(1), so the list is offset by one; with no row selected,
    ' SelectedIndex is -1 and MySoils(0) is written.
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    MySoils(IDX).fClaySVEslope = sender.Text
  End Sub

  ''' <summary>
  ''' Validating runs first; setting e.Cancel keeps focus in the box and shows the message, so
  ''' Validated below runs only for text that passed.
  ''' </summary>
  Private Sub TXT_fclaySuSVE_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_fClaysSuSVE.Validating
    Try
      ValidateNumber(sender)
      ' CDbl throws on text that is not a number, and the Catch turns that into the error shown
      ' beside the box.
      Dim D = CDbl(sender.text)
    Catch ex As Exception
      e.Cancel = True
      ErrorProvider1.SetError(sender, ex.Message)
    End Try
  End Sub

  Private Sub SinfrForUncementedSandsSiltsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SinfrForUncementedSandsSiltsToolStripMenuItem.Click
    Dim IDX As Integer = (SoilsList.SelectedIndex + 1)
    ' FR is in degrees and Sin expects radians. For example, FR = 30 gives Sin(0.5236) = 0.5, and
    ' FR = 32 gives 0.5299, which rounds to 0.530.
    Dim val As Double = Sin(MySoils(IDX).FR * Math.PI / 180)
    MySoils(IDX).nOCR = Math.Round(val, 3)
    TXT_nOCR.Text = MySoils(IDX).nOCR
  End Sub

  Private Sub CHK_UseStrainSoftening_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_UseStrainSoftening.CheckedChanged
    ' CheckedChanged also fires when code sets Checked, so the group's visibility always follows
    ' the box. The stored flag is set only in the Click handler below, which fires on user clicks.
    GRB_Softening.Visible = CHK_UseStrainSoftening.Checked
  End Sub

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
      ' Both ends are allowed, so 0 and 100 pass.
      If D < 0 Or D > 100 Then Throw New Exception("From 0 to 100%")
    Catch ex As Exception
      e.Cancel = True
      ErrorProvider1.SetError(sender, ex.Message)
    End Try
  End Sub

  Private Sub CBX_ExactRockType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_ExactRockType.SelectedIndexChanged
    Dim IDX As Integer = SoilsList.SelectedIndex + 1
    ' SelectedIndexChanged also fires when code sets the index, so the rock choices are written to
    ' the soil whenever the combo changes, including while the panel is being filled.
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

  Private Sub TXT_Joint_Tv_Sv_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_Joint_Tv.Validating, TXT_Joint_Sv.Validating
    Try
      ValidateNumber(sender)
      Dim D As Double = CDbl(sender.text)
      ' Zero is accepted and only negatives are refused.
      If D < 0 Then Throw New Exception("0 or greater")
    Catch ex As Exception
      e.Cancel = True
      ErrorProvider1.SetError(sender, ex.Message)
    End Try
  End Sub

  Private Sub CBX_SoilType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_SoilType.SelectedIndexChanged
    Dim IsClay As Boolean
    Dim CbxCharacterVis As Boolean

    ' The CHARACTER box is shown only for type 0 and hidden for every other type.
    If CBX_SoilType.SelectedIndex = 0 Then CbxCharacterVis = True     'CHARACTER box visibility

    Select Case CBX_SoilType.SelectedIndex
      ' Types 0, 3 and 4 all take the sand setup.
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
    ' This runs after the Select, so every type other than 1 passes False and clears the clay
    ' state.
    RB_Clay_CheckedChanged(IsClay)

    Dim Nsoil As Integer = (SoilsList.SelectedIndex + 1)
    ' This runs before the new SoilType is stored on the soil.
    UpdateLateralPYpileModelData(MySoils(Nsoil))
    MySoils(Nsoil).SoilType = CBX_SoilType.SelectedIndex
    Dim idxSt = MySoils(Nsoil).SoilType
  End Sub

  Private Sub BTN_PASS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_PASS.Click
    ' Index 0 means no known soil is chosen, and then nothing is changed.
    If CBX_KnownSoil.SelectedIndex > 0 Then
      Dim R As MsgBoxResult = MsgBox("These soils are approximate estimates and should only be used as such. A thorough geotechnical investigation is always required." _
                                     & " Proceed replacing soil properties?", MsgBoxStyle.YesNo, MyProgName & ": Warning")
      If R = MsgBoxResult.No Then Exit Sub

      Dim nS As Integer
      nS = SoilsList.SelectedIndex + 1
      ' A decline here leaves the soil untouched even though the first warning was accepted.
      If CheckDingoDBdescription(CBX_KnownSoil.SelectedIndex) < 0 Then Exit Sub
      MySoils(nS).SetParametersFromKnownSoil(Project3D.GeneralInfo, CBX_KnownSoil.SelectedIndex)
      ' The panel is refreshed after the soil changes so the displayed values match the replaced
      ' properties.
      TransferSoiltoPanel(nS)   'Updates all soil properties displayed on sub-panel
    End If
  End Sub

  ''' <summary>
  ''' Returns -1 when the user declines and 0 otherwise. Only entries 19 to 53 inclusive are
  ''' checked, and the description is shown as is, even if it is empty.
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
        ' Focus is moved to the description box so it can be corrected before trying again.
        TXT_Describe.Focus()
        Return -1
      End If
    End If
    Return 0
  End Function

  Private Sub UpdateClassificationOptions()
    Dim I As Integer
    ' Each list index is the code passed to the lookup, so a combo's SelectedIndex can be stored
    ' directly as that code. Items are appended, so each call adds another full set.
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
  ''' SelectionChangeCommitted fires only on a user choice, so setting SelectedIndex from code does
  ''' not write back to the soil.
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

End Class
