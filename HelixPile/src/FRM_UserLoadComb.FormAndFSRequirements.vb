' Copies a SoilCodeCase's factor and safety settings between the object and the form's controls,
' in both directions. UpdateFRM fills text boxes, check boxes and the FEM mode combo from the
' case. It then passes the nested FS_Requirements to UpdateFSrequirements, and the load-type grids
' and AS1170 values to their own routines. GetFRM walks the same controls back into the case and
' ends with GetFSrequirements and GetAS1170_Parameters. The two methods must stay paired control
' for control, because several controls have names that differ from the property they hold. Two
' CheckedChanged handlers show or hide the panel tied to their check box.
Partial Public Class FRM_UserLoadComb
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each property is written to its control's Text or Checked, so the box shows whatever the
    ''' property's value converts to. Nothing is validated or range-checked on the way in.
    ''' </summary>
    Private Sub UpdateFRM(ByRef s As SoilCodeCase)
        TXT_NAME.Text = s.Name
        TXT_F_Fr.Text = s.F_Fr
        TXT_F_C.Text = s.F_C
        TXT_F_Su.Text = s.F_Su
        TXT_F_LV.Text = s.F_LV
        TXT_F_LP.Text = s.F_LP
        TXT_F_LVfavor.Text = s.F_LVfavor
        TXT_F_LPfavor.Text = s.F_LPfavor
        TXT_F_EQ.Text = s.F_EQ
        TXT_FanchT.Text = s.F_ANCH_T
        TXT_FanchP.Text = s.F_ANCH_P
        TXT_F_Wall.Text = s.F_Wall
        TXT_F_gStab.Text = s.F_gSTAB
        TXT_F_gDstab.Text = s.F_gDSTAB
        TXT_F_RES.Text = s.F_RES
        TXT_F_WaterDR.Text = s.F_WaterDR
        TXT_F_WaterRES.Text = s.F_WaterRES
        TXT_F_HYDgSTAB.Text = s.F_HYDgSTAB
        ' The text box is named ...HYDgDSTAB, while the property is F_HYDgDST; GetFRM pairs them
        ' the same way.
        TXT_F_HYDgDSTAB.Text = s.F_HYDgDST
        TXT_F_DriveEarth.Text = s.F_DriveEarth
        CHK_UseWallFS.Checked = s.UseWallFS
        CHK_UseGlobalMultNL.Checked = s.UseGlobalMultiplierInParatie
        ' SelectedIndex throws ArgumentOutOfRangeException if the stored mode is below -1 or not
        ' less than the item count, so the combo's items must cover every stored mode. A value of
        ' -1 leaves nothing selected.
        CBX_FEMmode.SelectedIndex = s.FEM_GlobalMultiplierMode


        ' This box is filled whatever the state of CHK_UseGlobalMultLEM, whose handler only
        ' changes the visibility of the panel around it.
        TXT_FS_EffectActionsLEM.Text = s.FS_EffectActionsLEM
        CHK_AllowFSgeoUSER.Checked = s.AllowFSgeoUSER
        CHK_IsService.Checked = s.IsService

        TXT_F_Qskin.Text = s.F_Qskin
        TXT_F_QskinNails.Text = s.F_QskinNails
        TXT_F_QskinNailsTests.Text = s.F_QskinNailsTests

        ' TXT_FRNailM holds F_FrNailM and TXT_FSuNailM holds F_SuNailM; GetFRM uses the same
        ' pairs, so a rename must change both methods.
        TXT_FRNailM.Text = s.F_FrNailM
        TXT_F_CnailM.Text = s.F_CnailM
        TXT_FSuNailM.Text = s.F_SuNailM
        TXT_F_PL.Text = s.F_PL
        TXT_F_EksB.Text = s.F_EksB


        CHK_UseCustomGravityWallFactors.Checked = s.UseCustomGravityWallFactors
        ' TXT_FS_Slope holds F_Slope. The FS_SlopeMinRequired_* values further down are separate
        ' minimums, one text box per case, numbered 0 to 5 in their names.
        TXT_FS_Slope.Text = s.F_Slope
        TXT_F_Bearing.Text = s.F_Bearing
        TXT_F_BearingMSE.Text = s.F_BearingMSE
        TXT_F_Sliding.Text = s.F_Sliding

        TXT_F_gWall_Bearing.Text = s.F_gWall_Bearing
        TXT_F_gWall_Sliding.Text = s.F_gWall_Sliding
        TXT_F_gBackFill_Bearing.Text = s.F_gBackFill_Bearing
        TXT_F_gBackFill_Sliding.Text = s.F_gBackFill_Sliding

        ' UseOnlyInSlope and UseInSlope are stored as two independent flags; nothing in this form
        ' ties one to the other.
        CHK_UseOnlyInSlope.Checked = s.UseOnlyInSlope
        CHK_UseInSlope.Checked = s.UseInSlope

        CHK_UseFS_STR_Nails.Checked = s.UseFS_STR_Nails
        TXT_FS_STR_NAILS.Text = s.FS_STR_NAILS

        CHK_UseCustomFS_DriveActive.Checked = s.UseCustomFS_DriveActive
        ' The box is spelled TXT_FS_DriveActiv (no final "e"), but it holds FS_DriveActive.
        TXT_FS_DriveActiv.Text = s.FS_DriveActive

        ' The check box name lacks "UseCustom", yet it carries UseCustomFS_DriveAtRest, and GetFRM
        ' reads it back into the same property.
        CHK_FS_DriveAtRest.Checked = s.UseCustomFS_DriveAtRest
        TXT_FS_DriveAtRest.Text = s.FS_DriveAtRest


        CHK_HasFSslopeRequirements.Checked = s.HasFSslopeRequirements
        TXT_FS_SlopeMinRequired_0General.Text = s.FS_SlopeMinRequired_0General
        TXT_FS_SlopeMinRequired_1Excavate.Text = s.FS_SlopeMinRequired_1Excavate
        TXT_FS_SlopeMinRequired_2Temporary.Text = s.FS_SlopeMinRequired_2Temporary
        TXT_FS_SlopeMinRequired_3Permanent.Text = s.FS_SlopeMinRequired_3Permanent
        TXT_FS_SlopeMinRequired_4ExtremeEQK.Text = s.FS_SlopeMinRequired_4ExtremeEQK
        TXT_FS_SlopeMinRequired_5ExtremeWater.Text = s.FS_SlopeMinRequired_5ExtremeWater

        CHK_UseSoilReinf_FS.Checked = s.UseSoilReinf_FS
        TXT_FS_SteelStrip_Static.Text = s.FS_SteelStrip_Static
        TXT_FS_SteelStrip_Eq.Text = s.FS_SteelStrip_Eq

        TXT_FS_SteelGrid_Static.Text = s.FS_SteelGrid_Static
        TXT_FS_SteelGrid_EQ.Text = s.FS_SteelGrid_Eq

        TXT_FS_Geosynthetics_Static.Text = s.FS_Geosynthetics_Static
        TXT_FS_Geosynthetics_EQ.Text = s.FS_Geosynthetics_Eq

        TXT_FS_SoilReinforcementGeo.Text = s.FS_SoilReinforcementGeo
        TXT_FS_SoilReinforcementGeo_EQ.Text = s.FS_SoilReinforcementGeo_EQ
        CHK_DivideRatEnd.Checked = s.DivideRatEnd

        CHK_UseFS_STR_SoinNailFacing.Checked = s.UseFS_STR_SoinNailFacing
        TXT_FS_STR_SoilNailFacing.Text = s.FS_STR_SoilNailFacing
        TXT_FS_STR_SoilNailFacingPermanent.Text = s.FS_STR_SoilNailFacingPermanent


        CHK_DoNotUseNetWaterMethod.Checked = s.DoNotUseNetWaterMethod


        CHK_UseSlopeFactorForTiebackShear.Checked = s.UseSlopeFactorForTiebackShear
        CHK_IgnoreNormalTiebackAtWall.Checked = s.IgnoreNormalTiebackAtWall
        TXT_SlopeFactorForTiebackShear.Text = s.SlopeFactorForTiebackShear
        CHK_HasFSrecommendations.Checked = s.HasFSrecommendations

        ' The nested requirements are loaded by their own routine, which pairs each check with one
        ' check box and one text box.
        UpdateFSrequirements(s.FSrecommend)

        ' One routine fills all three grids, each from its own list, and receives the whole case
        ' as well.
        UpdateDGVAASHTOTYPE(AASHTOlist, DGV_AASHTO, s)
        UpdateDGVAASHTOTYPE(BS6349, DGV_BS6349, s)
        UpdateDGVAASHTOTYPE(OtherLoads1, DGV_OTHER, s)
        CHK_UseExtendedAASHTOdefinitions.Checked = s.UseExtendedAASHTOdefinitions
        CHK_HasExtendedBS_6349_definitions.Checked = s.HasExtendedBS_6349_definitions
        CHK_UseActiveFactorBelowExcavation.Checked = s.UseActiveFactorBelowExcavation

        ' Setting Checked raises CheckedChanged only when the value differs from the box's current
        ' state. So the handler below shows or hides PAN_PHI_NON_REDUNDANT_PILES only when this
        ' assignment actually changes the box.
        CHK_HasAdditionalPHIforNonRedundantPiles.Checked = s.HasAdditionalPHIforNonRedundantPiles
        TXT_PHI_NON_REDUNDANT_PILES.Text = s.PHI_NON_REDUNDANT_PILES
        CHK_HasAccidentalEC7.Checked = s.HasAccidentalEC7
        ' Each of these members carries a ValMax and a ValMin. For the accidental case, the
        ' "_Favor" box holds ValMin; for the flood cases, the MAX and MIN boxes hold ValMax and
        ' ValMin.
        TXT_FSACCIDENTAL_EC7.Text = s.FS_AccidentalEC7.ValMax
        TXT_FSACCIDENTAL_EC7_Favor.Text = s.FS_AccidentalEC7.ValMin
        TXT_Flood_Coastal_MAX.Text = s.FS_FLOOD_COASTAL.ValMax
        TXT_Flood_Coastal_MIN.Text = s.FS_FLOOD_COASTAL.ValMin
        TXT_Flood_NonCoastal_MAX.Text = s.FS_FLOOD_NONCOASTAL.ValMax
        TXT_Flood_NonCoastal_MIN.Text = s.FS_FLOOD_NONCOASTAL.ValMin

        CHK_FloodFactors.Checked = s.HasFloodFactor
        UpdateAS1170_Parameters(s)
        CHK_HasAS1170.Checked = s.HasAS1170Factors
    End Sub

    ''' <summary>
    ''' Mirror of UpdateFRM: reads the controls back into s (text converted with the current culture;
    ''' text that does not convert throws). The load-type grids are only shown.
    ''' </summary>
    Private Sub GetFRM(ByRef s As SoilCodeCase)
        ' Properties are assigned one at a time. If a conversion throws partway through, every
        ' property assigned above the failing line has already been overwritten in s.
        s.Name = TXT_NAME.Text
        s.F_Fr = TXT_F_Fr.Text
        s.F_C = TXT_F_C.Text
        s.F_Su = TXT_F_Su.Text
        s.F_LV = TXT_F_LV.Text
        s.F_LP = TXT_F_LP.Text
        s.F_LVfavor = TXT_F_LVfavor.Text
        s.F_LPfavor = TXT_F_LPfavor.Text
        s.F_EQ = TXT_F_EQ.Text
        s.F_ANCH_T = TXT_FanchT.Text
        s.F_ANCH_P = TXT_FanchP.Text
        s.F_Wall = TXT_F_Wall.Text
        s.F_gSTAB = TXT_F_gStab.Text
        s.F_gDSTAB = TXT_F_gDstab.Text
        s.F_RES = TXT_F_RES.Text
        s.F_WaterDR = TXT_F_WaterDR.Text
        s.F_WaterRES = TXT_F_WaterRES.Text
        s.F_HYDgSTAB = TXT_F_HYDgSTAB.Text
        s.F_HYDgDST = TXT_F_HYDgDSTAB.Text
        s.F_DriveEarth = TXT_F_DriveEarth.Text
        s.UseWallFS = CHK_UseWallFS.Checked
        s.UseGlobalMultiplierInParatie = CHK_UseGlobalMultNL.Checked
        ' With nothing selected, SelectedIndex is -1, and -1 is stored as the mode. UpdateFRM
        ' accepts -1 when it sets the combo again.
        s.FEM_GlobalMultiplierMode = CBX_FEMmode.SelectedIndex
        s.FS_EffectActionsLEM = TXT_FS_EffectActionsLEM.Text
        s.AllowFSgeoUSER = CHK_AllowFSgeoUSER.Checked
        s.IsService = CHK_IsService.Checked
        s.F_Qskin = TXT_F_Qskin.Text
        s.F_QskinNails = TXT_F_QskinNails.Text
        s.F_QskinNailsTests = TXT_F_QskinNailsTests.Text
        s.F_FrNailM = TXT_FRNailM.Text
        s.F_CnailM = TXT_F_CnailM.Text
        s.F_SuNailM = TXT_FSuNailM.Text
        s.F_PL = TXT_F_PL.Text
        s.F_EksB = TXT_F_EksB.Text
        s.UseCustomGravityWallFactors = CHK_UseCustomGravityWallFactors.Checked
        s.F_Slope = TXT_FS_Slope.Text
        s.F_Bearing = TXT_F_Bearing.Text
        s.F_BearingMSE = TXT_F_BearingMSE.Text
        s.F_Sliding = TXT_F_Sliding.Text
        s.F_gWall_Bearing = TXT_F_gWall_Bearing.Text
        s.F_gWall_Sliding = TXT_F_gWall_Sliding.Text
        s.F_gBackFill_Bearing = TXT_F_gBackFill_Bearing.Text
        s.F_gBackFill_Sliding = TXT_F_gBackFill_Sliding.Text
        s.UseOnlyInSlope = CHK_UseOnlyInSlope.Checked
        s.UseInSlope = CHK_UseInSlope.Checked
        s.UseFS_STR_Nails = CHK_UseFS_STR_Nails.Checked
        s.FS_STR_NAILS = TXT_FS_STR_NAILS.Text
        s.UseCustomFS_DriveActive = CHK_UseCustomFS_DriveActive.Checked
        s.FS_DriveActive = TXT_FS_DriveActiv.Text
        ' Same pairing as UpdateFRM: CHK_FS_DriveAtRest feeds UseCustomFS_DriveAtRest.
        s.UseCustomFS_DriveAtRest = CHK_FS_DriveAtRest.Checked
        s.FS_DriveAtRest = TXT_FS_DriveAtRest.Text
        s.HasFSslopeRequirements = CHK_HasFSslopeRequirements.Checked
        s.FS_SlopeMinRequired_0General = TXT_FS_SlopeMinRequired_0General.Text
        s.FS_SlopeMinRequired_1Excavate = TXT_FS_SlopeMinRequired_1Excavate.Text
        s.FS_SlopeMinRequired_2Temporary = TXT_FS_SlopeMinRequired_2Temporary.Text
        s.FS_SlopeMinRequired_3Permanent = TXT_FS_SlopeMinRequired_3Permanent.Text
        s.FS_SlopeMinRequired_4ExtremeEQK = TXT_FS_SlopeMinRequired_4ExtremeEQK.Text
        s.FS_SlopeMinRequired_5ExtremeWater = TXT_FS_SlopeMinRequired_5ExtremeWater.Text
        s.UseSoilReinf_FS = CHK_UseSoilReinf_FS.Checked
        s.FS_SteelStrip_Static = TXT_FS_SteelStrip_Static.Text
        s.FS_SteelStrip_Eq = TXT_FS_SteelStrip_Eq.Text
        s.FS_SteelGrid_Static = TXT_FS_SteelGrid_Static.Text
        s.FS_SteelGrid_Eq = TXT_FS_SteelGrid_EQ.Text
        s.FS_Geosynthetics_Static = TXT_FS_Geosynthetics_Static.Text
        s.FS_Geosynthetics_Eq = TXT_FS_Geosynthetics_EQ.Text
        s.FS_SoilReinforcementGeo = TXT_FS_SoilReinforcementGeo.Text
        s.FS_SoilReinforcementGeo_EQ = TXT_FS_SoilReinforcementGeo_EQ.Text
        s.DivideRatEnd = CHK_DivideRatEnd.Checked
        s.UseFS_STR_SoinNailFacing = CHK_UseFS_STR_SoinNailFacing.Checked
        s.FS_STR_SoilNailFacing = TXT_FS_STR_SoilNailFacing.Text
        s.FS_STR_SoilNailFacingPermanent = TXT_FS_STR_SoilNailFacingPermanent.Text
        s.DoNotUseNetWaterMethod = CHK_DoNotUseNetWaterMethod.Checked
        s.UseSlopeFactorForTiebackShear = CHK_UseSlopeFactorForTiebackShear.Checked
        s.IgnoreNormalTiebackAtWall = CHK_IgnoreNormalTiebackAtWall.Checked
        ' The tieback shear factor is read even when CHK_UseSlopeFactorForTiebackShear is cleared,
        ' so the typed value is kept alongside the flag.
        s.SlopeFactorForTiebackShear = TXT_SlopeFactorForTiebackShear.Text
        s.HasFSrecommendations = CHK_HasFSrecommendations.Checked
        s.UseExtendedAASHTOdefinitions = CHK_UseExtendedAASHTOdefinitions.Checked
        s.HasExtendedBS_6349_definitions = CHK_HasExtendedBS_6349_definitions.Checked
        s.UseActiveFactorBelowExcavation = CHK_UseActiveFactorBelowExcavation.Checked
        s.HasAdditionalPHIforNonRedundantPiles = CHK_HasAdditionalPHIforNonRedundantPiles.Checked
        s.PHI_NON_REDUNDANT_PILES = TXT_PHI_NON_REDUNDANT_PILES.Text
        s.HasAccidentalEC7 = CHK_HasAccidentalEC7.Checked
        ' The accidental and flood values are written into the members reached through s, with the
        ' same MAX/MIN pairing that UpdateFRM uses.
        s.FS_AccidentalEC7.ValMax = TXT_FSACCIDENTAL_EC7.Text
        s.FS_AccidentalEC7.ValMin = TXT_FSACCIDENTAL_EC7_Favor.Text
        s.FS_FLOOD_COASTAL.ValMax = TXT_Flood_Coastal_MAX.Text
        s.FS_FLOOD_COASTAL.ValMin = TXT_Flood_Coastal_MIN.Text
        s.FS_FLOOD_NONCOASTAL.ValMax = TXT_Flood_NonCoastal_MAX.Text
        s.FS_FLOOD_NONCOASTAL.ValMin = TXT_Flood_NonCoastal_MIN.Text
        s.HasFloodFactor = CHK_FloodFactors.Checked
        ' The nested requirements and the AS1170 values are read last, after all the flat fields
        ' on s.
        GetFSrequirements(s.FSrecommend)
        GetAS1170_Parameters(s)
    End Sub
    ''' <summary>
    ''' Only the panel's visibility follows the box. The text box inside it keeps its contents, and
    ''' GetFRM still reads it while the panel is hidden.
    ''' </summary>
    Private Sub CHK_UseGlobalMultLEM_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseGlobalMultLEM.CheckedChanged
        Me.PAN_FS_EffectActionsLEM.Visible = CHK_UseGlobalMultLEM.Checked
    End Sub

    ''' <summary>
    ''' Hiding the panel does not clear TXT_PHI_NON_REDUNDANT_PILES. GetFRM saves its text
    ''' regardless, and the check box separately records whether the extra factor applies.
    ''' </summary>
    Private Sub CHK_HasAdditionalPHIforNonRedundantPiles_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_HasAdditionalPHIforNonRedundantPiles.CheckedChanged
        Me.PAN_PHI_NON_REDUNDANT_PILES.Visible = CHK_HasAdditionalPHIforNonRedundantPiles.Checked
    End Sub
    ''' <summary>
    ''' Each requirement is an IsAvailable flag with an FSval, shown as a check box beside a text
    ''' box. Nothing here disables or blanks the text box when the flag is off.
    ''' </summary>
    Private Sub UpdateFSrequirements(ByRef s As FS_Requirements)
        CHK_FS_Toe.Checked = s.FS_toe.IsAvailable
        TXT_FS_TOE.Text = s.FS_toe.FSval
        CHK_FS_Toe_Length.Checked = s.FS_toe_Length.IsAvailable
        TXT_FS_toe_Length.Text = s.FS_toe_Length.FSval
        CHK_FS_Toe_Rotation.Checked = s.FS_toe_Rotation.IsAvailable
        TXT_FS_toe_Rotation.Text = s.FS_toe_Rotation.FSval

        CHK_FS_toe_Passive.Checked = s.FS_toe_Passive.IsAvailable
        TXT_FS_toe_Passive.Text = s.FS_toe_Passive.FSval


        CHK_FS_toe_Cantilever.Checked = s.FS_toe_Cantilever.IsAvailable
        TXT_FS_toe_Cantilever.Text = s.FS_toe_Cantilever.FSval

        CHK_FS_toe_Cantilever_L.Checked = s.FS_toe_Cantilever_L.IsAvailable
        TXT_FS_toe_Cantilever_L.Text = s.FS_toe_Cantilever_L.FSval
        CHK_FS_toe_Circular.Checked = s.FS_toe_Circular.IsAvailable
        TXT_FS_toe_Circular.Text = s.FS_toe_Circular.FSval
        CHK_FS_Basal.Checked = s.FS_Basal.IsAvailable
        TXT_FS_Basal.Text = s.FS_Basal.FSval
        CHK_FS_Basal_Prandtl.Checked = s.FS_Basal_Prandtl.IsAvailable
        TXT_FS_Basal_Prandtl.Text = s.FS_Basal_Prandtl.FSval
        CHK_FS_Basal_PrandtlCN.Checked = s.FS_Basal_PrandtlCN.IsAvailable
        TXT_FS_Basal_PrandtlCN.Text = s.FS_Basal_PrandtlCN.FSval
        CHK_FS_Basal_Circular.Checked = s.FS_Basal_Circular.IsAvailable
        TXT_FS_Basal_Circular.Text = s.FS_Basal_Circular.FSval
        CHK_FS_HYD.Checked = s.FS_HYD.IsAvailable
        TXT_FS_HYD.Text = s.FS_HYD.FSval
    End Sub
    ''' <summary>
    ''' Reverses UpdateFSrequirements pair for pair. FSval is read from the text even when the
    ''' matching box is unchecked, so an unused requirement keeps whatever value was last typed.
    ''' </summary>
    Private Sub GetFSrequirements(ByRef s As FS_Requirements)
        s.FS_toe.IsAvailable = CHK_FS_Toe.Checked
        s.FS_toe.FSval = TXT_FS_TOE.Text
        s.FS_toe_Length.IsAvailable = CHK_FS_Toe_Length.Checked
        s.FS_toe_Length.FSval = TXT_FS_toe_Length.Text
        s.FS_toe_Rotation.IsAvailable = CHK_FS_Toe_Rotation.Checked
        s.FS_toe_Rotation.FSval = TXT_FS_toe_Rotation.Text


        s.FS_toe_Passive.IsAvailable = CHK_FS_toe_Passive.Checked
        s.FS_toe_Passive.FSval = TXT_FS_toe_Passive.Text


        s.FS_toe_Cantilever.IsAvailable = CHK_FS_toe_Cantilever.Checked
        s.FS_toe_Cantilever.FSval = TXT_FS_toe_Cantilever.Text

        s.FS_toe_Cantilever_L.IsAvailable = CHK_FS_toe_Cantilever_L.Checked
        s.FS_toe_Cantilever_L.FSval = TXT_FS_toe_Cantilever_L.Text

        s.FS_toe_Circular.IsAvailable = CHK_FS_toe_Circular.Checked
        s.FS_toe_Circular.FSval = TXT_FS_toe_Circular.Text
        s.FS_Basal.IsAvailable = CHK_FS_Basal.Checked
        s.FS_Basal.FSval = TXT_FS_Basal.Text
        s.FS_Basal_Prandtl.IsAvailable = CHK_FS_Basal_Prandtl.Checked
        s.FS_Basal_Prandtl.FSval = TXT_FS_Basal_Prandtl.Text
        s.FS_Basal_PrandtlCN.IsAvailable = CHK_FS_Basal_PrandtlCN.Checked
        s.FS_Basal_PrandtlCN.FSval = TXT_FS_Basal_PrandtlCN.Text
        s.FS_Basal_Circular.IsAvailable = CHK_FS_Basal_Circular.Checked
        s.FS_Basal_Circular.FSval = TXT_FS_Basal_Circular.Text
        s.FS_HYD.IsAvailable = CHK_FS_HYD.Checked
        s.FS_HYD.FSval = TXT_FS_HYD.Text
    End Sub

End Class
