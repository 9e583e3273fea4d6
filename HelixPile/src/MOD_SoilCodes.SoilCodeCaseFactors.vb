' Holds the partial load factors of one soil code case and works out from them the factors used
' for water, wave, flood, backfill and gravity-wall loads. Each AASHTO_LoadFactor carries a ValMax
' and a ValMin, and the Return functions choose one of them by a fixed order of flags: the case's
' base value, then extended AASHTO, then BS 6349, then flood or custom gravity-wall values. Clone
' builds a copy in which every AASHTO_LoadFactor declared here is cloned as well. The AS 1170
' setter fills ten combination factors for an occupancy type and then scales them through
' MultiplyAS1170_TimesFactor.
Option Strict Off
Option Explicit On

Imports System.Math
Imports HelixPile.MOD_Tendon.cTendon
Imports HelixPile.MOD_Tendon
Imports HelixPile.Calculation_Module_Helix
Imports HelixPile.FileIO


Partial Module MOD_SoilCodes


    Partial Public Class SoilCodeCase


        ''' <summary>
        ''' Cloned through FS_Requirements.Clone in Clone rather than assigned, so a cloned case
        ''' gets its own requirements object.
        ''' </summary>
        Public FSrecommend As New FS_Requirements



        '**AASHTO ONLY
        Public FS_DeadLoad As New AASHTO_LoadFactor ''' 1.25     
        ''' <summary>
        ''' Each load factor below is its own New instance, so two cases never share one by default.
        ''' A factor added here must also be cloned in Clone, or a copied case would keep a fresh
        ''' default instance instead of the source's values.
        ''' </summary>
        Public FS_LiveLoad As New AASHTO_LoadFactor '''' 1.75
        Public FS_EQ As New AASHTO_LoadFactor
        Public FS_CR As New AASHTO_LoadFactor
        Public FS_DW As New AASHTO_LoadFactor
        Public FS_DDRAG As New AASHTO_LoadFactor
        Public FS_EH As New AASHTO_LoadFactor
        Public FS_EL As New AASHTO_LoadFactor ''EL - Locked-in construction stresses
        Public FS_ES As New AASHTO_LoadFactor ''ES - Earth surcharge load  
        Public FS_EV As New AASHTO_LoadFactor
        Public FS_PS As New AASHTO_LoadFactor
        Public FS_SH As New AASHTO_LoadFactor
        Public FS_BR As New AASHTO_LoadFactor
        Public FS_CE As New AASHTO_LoadFactor
        Public FS_CT As New AASHTO_LoadFactor
        Public FS_CV As New AASHTO_LoadFactor
        Public FS_FR As New AASHTO_LoadFactor
        Public FS_IC As New AASHTO_LoadFactor
        Public FS_IM As New AASHTO_LoadFactor
        Public FS_LS As New AASHTO_LoadFactor
        Public FS_PL As New AASHTO_LoadFactor
        Public FS_SE As New AASHTO_LoadFactor
        Public FS_TG As New AASHTO_LoadFactor
        Public FS_TU As New AASHTO_LoadFactor

        ''' <summary>
        ''' FS_WA is read by the flood and wave Return functions whenever
        ''' UseExtendedAASHTOdefinitions is set.
        ''' </summary>
        Public FS_WA As New AASHTO_LoadFactor
        Public FS_WL As New AASHTO_LoadFactor
        Public FS_WS As New AASHTO_LoadFactor

        ''' <summary>
        ''' FS_WV is read by the flood and wave Return functions whenever
        ''' HasExtendedBS_6349_definitions is set.
        ''' </summary>
        Public FS_WT As New AASHTO_LoadFactor
        Public FS_WV As New AASHTO_LoadFactor

        Public FS_FA_T As New AASHTO_LoadFactor
        Public FS_FA_C As New AASHTO_LoadFactor
        Public FS_FA_L As New AASHTO_LoadFactor
        Public FS_FA_B As New AASHTO_LoadFactor

        'CANADA
        Public FS_BT_D As New AASHTO_LoadFactor 'BUOYANT SOIL UNIT WEIGHT
        Public FS_MR As New AASHTO_LoadFactor 'MULTIPLE PRESENCE REDUCTION FOR LIVE LOADS
        Public FS_MR_E As New AASHTO_LoadFactor 'MULTIPLE PRESENCE REDUCTION FOR LIVE LOADS
        Public FS_TH As New AASHTO_LoadFactor 'Thermal load on bridge superstructure
        Public FS_SNOW As New AASHTO_LoadFactor 'SNOW LOAD
        'CANADA
        Public FS_CRANE_LL As New AASHTO_LoadFactor
        Public FS_CRANE_DL As New AASHTO_LoadFactor

        '---INSTABILITY--- 

        Public FS_ICA As New AASHTO_LoadFactor
        Public FS_BL As New AASHTO_LoadFactor

        Public FS_AccidentalEC7 As New AASHTO_LoadFactor

        ''' <summary>
        ''' Read only when HasFloodFactor is set, where they override every other water or wave
        ''' factor; the IsCoastal argument chooses between the two.
        ''' </summary>
        Public FS_FLOOD_COASTAL As New AASHTO_LoadFactor
        Public FS_FLOOD_NONCOASTAL As New AASHTO_LoadFactor


        ''' <summary>
        ''' Copied by Clone along with Overstress and RiskBasedMethodForPileCapacity; nothing in
        ''' this file reads them.
        ''' </summary>
        Public HasOverstress As Boolean = False


        Public Overstress As Double = 1.0
        Public RiskBasedMethodForPileCapacity As Integer = 0


        ''' <summary>
        ''' Set to True by Set_AS_1170_DistributedAndConcentratedFactors for occupancy types 0 to 3
        ''' and reset to False for any other type.
        ''' </summary>
        Public HasAS1170Factors As Boolean = False

        ''' <summary>
        ''' The ten factors through LONG_TERM_MACHINE_TARE_WEIGHT are the ones filled by occupancy
        ''' type and scaled by MultiplyAS1170_TimesFactor. The five after them are only cloned in
        ''' this file.
        ''' </summary>
        Public FS_AS1170_FLOORS_DISTRIBUTED As New AASHTO_LoadFactor
        Public FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER As New AASHTO_LoadFactor
        Public FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT As New AASHTO_LoadFactor
        Public FS_AS1170_ROOFS_DISTRIBUTED_OTHER As New AASHTO_LoadFactor
        Public FS_AS1170_FLOORS_CONCENTRATED As New AASHTO_LoadFactor
        Public FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC As New AASHTO_LoadFactor
        Public FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT As New AASHTO_LoadFactor
        Public FS_AS1170_ROOFS_CONCENTRATED_OTHER As New AASHTO_LoadFactor
        Public FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES As New AASHTO_LoadFactor
        Public FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT As New AASHTO_LoadFactor

        Public FS_AS1170_Flp_WellDefined As New AASHTO_LoadFactor
        Public FS_AS1170_Flp_NotWellDefined As New AASHTO_LoadFactor
        Public FS_AS1170_FPND As New AASHTO_LoadFactor
        Public FS_AS1170_FeU As New AASHTO_LoadFactor
        Public FS_AS1170_Fe As New AASHTO_LoadFactor

        ''' <summary>
        ''' Builds a new case and copies every setting into it. Factor objects and FSrecommend are
        ''' duplicated through their own Clone, so changing a factor on the copy leaves the source
        ''' alone. Members assigned directly are shared by the copy whenever they are reference
        ''' types.
        ''' </summary>
        Public Function Clone() As SoilCodeCase
            Dim T As New SoilCodeCase
            With T
                .Name = Name
                .Description = Description


                .F_Fr = F_Fr
                .F_C = F_C
                .F_Su = F_Su
                .F_LV = F_LV
                .F_LP = F_LP
                .F_LVfavor = F_LVfavor
                .F_LPfavor = F_LPfavor
                .F_EQ = F_EQ

                .F_ANCH_T = F_ANCH_T
                .F_ANCH_P = F_ANCH_P
                .F_Wall = F_Wall
                .F_gSTAB = F_gSTAB
                .F_gDSTAB = F_gDSTAB
                .F_RES = F_RES
                .F_WaterDR = F_WaterDR
                .F_WaterRES = F_WaterRES
                .F_HYDgSTAB = F_HYDgSTAB
                .F_HYDgDST = F_HYDgDST


                .F_DriveEarth = F_DriveEarth
                .UseWallFS = UseWallFS
                .UseGlobalMultiplierInParatie = UseGlobalMultiplierInParatie
                .UseGlobalMultiplierInLEM = UseGlobalMultiplierInLEM
                .FEM_GlobalMultiplierMode = FEM_GlobalMultiplierMode
                .FS_EffectActionsLEM = FS_EffectActionsLEM
                .AllowFSgeoUSER = AllowFSgeoUSER
                .IsService = IsService

                .F_Qskin = F_Qskin
                .F_QskinNails = F_QskinNails
                .F_QskinNailsTests = F_QskinNailsTests
                .F_FrNailM = F_FrNailM
                .F_CnailM = F_CnailM
                .F_SuNailM = F_SuNailM
                .F_PL = F_PL
                .F_EksB = F_EksB
                .RcombPiles = RcombPiles
                .RcombHelical = RcombHelical
                .F_Slope = F_Slope
                .F_Bearing = F_Bearing
                .F_BearingMSE = F_BearingMSE

                .F_Sliding = F_Sliding

                .UseCustomGravityWallFactors = UseCustomGravityWallFactors
                .F_gWall_Bearing = F_gWall_Bearing
                .F_gWall_Sliding = F_gWall_Sliding
                .F_gBackFill_Bearing = F_gBackFill_Bearing
                .F_gBackFill_Sliding = F_gBackFill_Sliding

                .UseOnlyInSlope = UseOnlyInSlope
                .UseInSlope = UseInSlope
                .LinkCaseToSpecificSlopeCase = LinkCaseToSpecificSlopeCase
                .SlopeLinkCase = SlopeLinkCase


                .UseFS_STR_Nails = UseFS_STR_Nails
                .FS_STR_NAILS = FS_STR_NAILS

                .UseCustomFS_DriveActive = UseCustomFS_DriveActive
                .FS_DriveActive = FS_DriveActive
                .UseCustomFS_DriveAtRest = UseCustomFS_DriveAtRest
                .FS_DriveAtRest = FS_DriveAtRest

                .HasFSslopeRequirements = HasFSslopeRequirements
                .FS_SlopeMinRequired_0General = FS_SlopeMinRequired_0General
                .FS_SlopeMinRequired_1Excavate = FS_SlopeMinRequired_1Excavate
                .FS_SlopeMinRequired_2Temporary = FS_SlopeMinRequired_2Temporary
                .FS_SlopeMinRequired_3Permanent = FS_SlopeMinRequired_3Permanent
                .FS_SlopeMinRequired_4ExtremeEQK = FS_SlopeMinRequired_4ExtremeEQK
                .FS_SlopeMinRequired_5ExtremeWater = FS_SlopeMinRequired_5ExtremeWater

                .UseSoilReinf_FS = UseSoilReinf_FS
                .FS_SteelStrip_Static = FS_SteelStrip_Static
                .FS_SteelStrip_Eq = FS_SteelStrip_Eq
                .FS_SteelGrid_Static = FS_SteelGrid_Static
                .FS_SteelGrid_Eq = FS_SteelGrid_Eq
                .FS_Geosynthetics_Static = FS_Geosynthetics_Static
                .FS_Geosynthetics_Eq = FS_Geosynthetics_Eq

                .UseSoilReinf_FS_GEO = UseSoilReinf_FS_GEO
                .FS_SoilReinforcementGeo = FS_SoilReinforcementGeo
                .FS_SoilReinforcementGeo_EQ = FS_SoilReinforcementGeo_EQ
                .DivideRatEnd = DivideRatEnd

                .UseFS_STR_SoinNailFacing = UseFS_STR_SoinNailFacing
                .FS_STR_SoilNailFacing = FS_STR_SoilNailFacing
                .FS_STR_SoilNailFacingPermanent = FS_STR_SoilNailFacingPermanent
                .DoNotUseNetWaterMethod = DoNotUseNetWaterMethod
                .UseSlopeFactorForTiebackShear = UseSlopeFactorForTiebackShear
                .SlopeFactorForTiebackShear = SlopeFactorForTiebackShear
                .IgnoreNormalTiebackAtWall = IgnoreNormalTiebackAtWall

                .HasFSrecommendations = HasFSrecommendations
                ' A deep copy, not a shared reference, so requirement edits on a derived case stay
                ' local.
                .FSrecommend = FSrecommend.Clone

                .UseExtendedAASHTOdefinitions = UseExtendedAASHTOdefinitions

                '**AASHTO ONLY
                .FS_DeadLoad = FS_DeadLoad.Clone ''' 1.25     
                .FS_LiveLoad = FS_LiveLoad.Clone '''' 1.75
                .FS_EQ = FS_EQ.Clone
                .FS_CR = FS_CR.Clone
                .FS_DW = FS_DW.Clone
                .FS_DDRAG = FS_DDRAG.Clone
                .FS_EH = FS_EH.Clone
                .FS_EL = FS_EL.Clone
                .FS_ES = FS_ES.Clone
                .FS_EV = FS_EV.Clone
                .FS_PS = FS_PS.Clone
                .FS_SH = FS_SH.Clone
                .FS_BR = FS_BR.Clone
                .FS_CE = FS_CE.Clone
                .FS_CT = FS_CT.Clone
                .FS_CV = FS_CV.Clone
                .FS_FR = FS_FR.Clone
                .FS_IC = FS_IC.Clone
                .FS_IM = FS_IM.Clone
                .FS_LS = FS_LS.Clone
                .FS_PL = FS_PL.Clone
                .FS_SE = FS_SE.Clone
                .FS_TG = FS_TG.Clone
                .FS_TU = FS_TU.Clone

                .FS_WA = FS_WA.Clone
                .FS_WL = FS_WL.Clone
                .FS_WS = FS_WS.Clone

                ' A plain flag copied directly; the factor objects around it are cloned.
                .HasExtendedBS_6349_definitions = HasExtendedBS_6349_definitions
                'SINGAPORE
                .FS_WT = FS_WT.Clone
                'SINGAPORE
                .FS_WV = FS_WV.Clone

                .FS_FA_T = FS_FA_T.Clone
                .FS_FA_C = FS_FA_C.Clone
                .FS_FA_L = FS_FA_L.Clone
                .FS_FA_B = FS_FA_B.Clone
                .FS_BT_D = FS_BT_D.Clone
                'CANADA
                .FS_MR = FS_MR.Clone
                .FS_MR_E = FS_MR_E.Clone
                .FS_TH = FS_TH.Clone
                .FS_SNOW = FS_SNOW.Clone
                .FS_CRANE_LL = FS_CRANE_LL.Clone
                .FS_CRANE_DL = FS_CRANE_DL.Clone
                'CANADA
                '---INSTABILITY--- 
                .UseActiveFactorBelowExcavation = UseActiveFactorBelowExcavation
                .HasAdditionalPHIforNonRedundantPiles = HasAdditionalPHIforNonRedundantPiles
                .PHI_NON_REDUNDANT_PILES = PHI_NON_REDUNDANT_PILES
                .FS_ICA = FS_ICA.Clone
                .FS_BL = FS_BL.Clone
                .HasAccidentalEC7 = HasAccidentalEC7
                .FS_AccidentalEC7 = FS_AccidentalEC7.Clone


                .HasOverstress = HasOverstress


                .Overstress = Overstress
                .RiskBasedMethodForPileCapacity = RiskBasedMethodForPileCapacity


                .HasAS1170Factors = HasAS1170Factors

                ' The AS 1170 factors are cloned along with HasAS1170Factors, so a copy keeps the
                ' scaled values as they were, without calling the setter again.
                .FS_AS1170_FLOORS_DISTRIBUTED = FS_AS1170_FLOORS_DISTRIBUTED.Clone
                .FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER = FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.Clone
                .FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT = FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.Clone
                .FS_AS1170_ROOFS_DISTRIBUTED_OTHER = FS_AS1170_ROOFS_DISTRIBUTED_OTHER.Clone
                .FS_AS1170_FLOORS_CONCENTRATED = FS_AS1170_FLOORS_CONCENTRATED.Clone
                .FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC = FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.Clone
                .FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT = FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.Clone
                .FS_AS1170_ROOFS_CONCENTRATED_OTHER = FS_AS1170_ROOFS_CONCENTRATED_OTHER.Clone
                .FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES = FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.Clone
                .FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT = FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.Clone
                .FS_AS1170_Flp_WellDefined = FS_AS1170_Flp_WellDefined.Clone
                .FS_AS1170_Flp_NotWellDefined = FS_AS1170_Flp_NotWellDefined.Clone
                .FS_AS1170_FPND = FS_AS1170_FPND.Clone
                .FS_AS1170_FeU = FS_AS1170_FeU.Clone
                .FS_AS1170_Fe = FS_AS1170_Fe.Clone

                .HasFloodFactor = HasFloodFactor
                .FS_FLOOD_COASTAL = FS_FLOOD_COASTAL.Clone
                .FS_FLOOD_NONCOASTAL = FS_FLOOD_NONCOASTAL.Clone

            End With
            Return T
        End Function

        ''' <summary>
        ''' Returns the driving (ValMax) water factor. It starts from F_WaterDR; extended AASHTO
        ''' replaces it with FS_WA.ValMax. BS 6349 then either replaces it with FS_WV.ValMax, or
        ''' takes the larger of the two when both flag sets are on. For example, FS_WA.ValMax 1.3
        ''' and FS_WV.ValMax 1.5 give 1.5. A flood factor overrides all of this when HasFloodFactor
        ''' and TreatAsFloodLoad are both True. IsCoastal is passed ByRef but is never assigned
        ''' here.
        ''' </summary>
        Public Function ReturnFloodWallFactor(ByRef IsCoastal As Boolean, Optional TreatAsFloodLoad As Boolean = True) As Double

            Dim RES = F_WaterDR


            If UseExtendedAASHTOdefinitions Then RES = FS_WA.ValMax

            ' With BS 6349 alone, FS_WV overwrites F_WaterDR. Combined with extended AASHTO, the
            ' larger value wins.
            If HasExtendedBS_6349_definitions Then

                If UseExtendedAASHTOdefinitions = False Then
                    RES = FS_WV.ValMax
                Else
                    RES = Max(RES, FS_WV.ValMax)
                End If

            End If

            ' The And evaluates both sides. Either side False leaves the result from the steps
            ' above, and when both are True the coastal or non-coastal ValMax is returned whatever
            ' came before.
            If HasFloodFactor And TreatAsFloodLoad Then
                If IsCoastal Then
                    RES = FS_FLOOD_COASTAL.ValMax
                Else
                    RES = FS_FLOOD_NONCOASTAL.ValMax
                End If
            End If

            Return RES
        End Function
        ''' <summary>
        ''' Mirrors ReturnFloodWallFactor for the resisting side, reading ValMin and starting from
        ''' F_WaterRES. When both extended AASHTO and BS 6349 are on, it also keeps the larger of
        ''' FS_WA.ValMin and FS_WV.ValMin. For example, 0.9 and 1.0 give 1.0.
        ''' </summary>
        Public Function ReturnFloodWallFactorResisting(ByRef IsCoastal As Boolean, Optional TreatAsFloodLoad As Boolean = True) As Double

            Dim RES = F_WaterRES


            If UseExtendedAASHTOdefinitions Then RES = FS_WA.ValMin


            If HasExtendedBS_6349_definitions Then


                If UseExtendedAASHTOdefinitions = False Then
                    RES = FS_WV.ValMin
                Else
                    RES = Max(RES, FS_WV.ValMin)
                End If

            End If

            ' As on the driving side, a flood factor replaces every earlier choice, here with the
            ' ValMin of the coastal or non-coastal flood factor.
            If HasFloodFactor And TreatAsFloodLoad Then
                If IsCoastal Then
                    RES = FS_FLOOD_COASTAL.ValMin
                Else
                    RES = FS_FLOOD_NONCOASTAL.ValMin
                End If
            End If


            Return RES
        End Function
        ''' <summary>
        ''' Without flood treatment, this gives the same value as ReturnFloodWallFactor with
        ''' TreatAsFloodLoad False: F_WaterDR, replaced by FS_WA.ValMax, then FS_WV.ValMax or the
        ''' larger of the two. Unlike that function, TreatAsFloodLoad defaults to False here, so
        ''' callers get flood factors only by asking for them.
        ''' </summary>
        Public Function ReturnWaveFactorUnfavorable(Optional ByVal TreatAsFloodLoad As Boolean = False, Optional ByVal IsCoastal As Boolean = True) As Double
            '---fix for standard AASHTO, where FS_WA is replaced by HA> 2025.03
            Dim ret As Double = F_WaterDR


            If UseExtendedAASHTOdefinitions Then

                ret = FS_WA.ValMax

                ' Both definition sets active: the larger ValMax wins, e.g. FS_WA 1.3 and FS_WV
                ' 1.5 give 1.5.
                If HasExtendedBS_6349_definitions = True Then
                    ret = Max(ret, FS_WV.ValMax)
                End If
            Else

                If HasExtendedBS_6349_definitions = True Then
                    ret = FS_WV.ValMax
                End If


            End If


            ' Delegates to ReturnFloodWallFactor, whose own TreatAsFloodLoad stays at its default
            ' True. The result is therefore exactly the coastal or non-coastal flood ValMax, and
            ' the wave value worked out above is dropped.
            If TreatAsFloodLoad = True AndAlso HasFloodFactor = True Then
                ret = ReturnFloodWallFactor(IsCoastal)
            End If


            Return ret
        End Function
        ''' <summary>
        ''' The favorable counterpart reads ValMin and starts from F_WaterRES. When flood treatment
        ''' is off it returns that base, FS_WA.ValMin, or FS_WV.ValMin, depending on the flags.
        ''' </summary>
        Public Function ReturnWaveFactorFavorable(Optional ByVal TreatAsFloodLoad As Boolean = False, Optional ByVal IsCoastal As Boolean = True) As Double
            '---fix for standard AASHTO, where FS_WA is replaced by HA> 2025.03
            Dim ret As Double = F_WaterRES


            If UseExtendedAASHTOdefinitions Then


                ret = FS_WA.ValMin


                ' Here FS_WV.ValMin replaces the FS_WA value outright, whereas
                ' ReturnFloodWallFactorResisting keeps the larger of the two. With FS_WA.ValMin
                ' 1.0 and FS_WV.ValMin 0.9, this returns 0.9 and the resisting function returns
                ' 1.0.
                If HasExtendedBS_6349_definitions = True Then
                    ret = FS_WV.ValMin
                End If


            Else


                If HasExtendedBS_6349_definitions = True Then
                    ret = FS_WV.ValMin
                End If

            End If


            ' Delegates to ReturnFloodWallFactorResisting with its default TreatAsFloodLoad True,
            ' so the flood ValMin chosen by IsCoastal becomes the result.
            If TreatAsFloodLoad = True AndAlso HasFloodFactor = True Then
                ret = ReturnFloodWallFactorResisting(IsCoastal)
            End If


            Return ret
        End Function


        ''' <summary>
        ''' Each later step overrides the earlier one: F_LP, then FS_EV.ValMax under extended
        ''' AASHTO, then F_gBackFill_Bearing when custom gravity-wall factors are on. With both
        ''' flags set, only F_gBackFill_Bearing matters.
        ''' </summary>
        Public Function ReturnBackFillFactor() As Double

            Dim RES = F_LP

            If UseExtendedAASHTOdefinitions Then RES = FS_EV.ValMax '1.35

            If UseCustomGravityWallFactors Then RES = F_gBackFill_Bearing 'Should be used for LEM

            Return RES
        End Function
        ''' <summary>
        ''' Same order as ReturnBackFillFactor, but it uses FS_DeadLoad.ValMax and F_gWall_Bearing.
        ''' For example, F_LP 1.5 with only extended AASHTO on returns FS_DeadLoad.ValMax; turning
        ''' on UseCustomGravityWallFactors makes it F_gWall_Bearing instead.
        ''' </summary>
        Public Function ReturnGravityWallFactor() As Double

            Dim RES = F_LP

            If UseExtendedAASHTOdefinitions Then RES = FS_DeadLoad.ValMax '1.35

            If UseCustomGravityWallFactors Then RES = F_gWall_Bearing 'Should be used for LEM

            Return RES
        End Function

        ''' <summary>
        ''' FACTOR_TYPE selects an occupancy row, 0 to 3, and is only read even though it is ByRef.
        ''' Each numbered case writes all ten distributed and concentrated factors with a 0 second
        ''' argument and then scales ValMax by F_LV. Calling it again resets the factors before
        ''' scaling, so repeated calls do not compound F_LV.
        ''' </summary>
        Public Sub Set_AS_1170_DistributedAndConcentratedFactors(ByRef FACTOR_TYPE As Integer)

            ' Set before the Select; the Case Else branch turns it back off.
            HasAS1170Factors = True

            'SOURCE _ AS 1170 - 1_2002 _ TABLE 3.2

            Select Case FACTOR_TYPE
                Case 0 'Domestic or residential (indicative of category A or B type of occupancy) 

                    ' Psi1 is shared by the floor-distributed and roof-used-as-floor entries of
                    ' this row. If SetValues stores its first argument as ValMax, then F_LV 1.5
                    ' gives those two factors 0.7 × 1.5 = 1.05.
                    Dim Psi1 = 0.7


                    FS_AS1170_FLOORS_DISTRIBUTED.SetValues(Psi1, 0)
                    FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.SetValues(1, 0)
                    FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.SetValues(Psi1, 0)
                    FS_AS1170_ROOFS_DISTRIBUTED_OTHER.SetValues(Psi1, 0)

                    FS_AS1170_FLOORS_CONCENTRATED.SetValues(1, 0)
                    FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.SetValues(1, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.SetValues(1, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_OTHER.SetValues(1, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.SetValues(1, 0)
                    FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.SetValues(1, 0)

                    ' Each numbered case scales by F_LV only after all ten SetValues calls. Scaling
                    ' first would be wiped out by SetValues.
                    MultiplyAS1170_TimesFactor(F_LV)


                Case 1 'Retail areas (indicative of category E type occupancy) 



                    ' In this row some roof entries are set to 0, and scaling keeps them at 0 for
                    ' any F_LV.
                    Dim Psi1 = 0.4

                    FS_AS1170_FLOORS_DISTRIBUTED.SetValues(Psi1, 0)
                    FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.SetValues(0.6, 0)

                    FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.SetValues(Psi1, 0)
                    FS_AS1170_ROOFS_DISTRIBUTED_OTHER.SetValues(0, 0)

                    FS_AS1170_FLOORS_CONCENTRATED.SetValues(0.6, 0)
                    FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.SetValues(0.4, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.SetValues(0.6, 0)

                    FS_AS1170_ROOFS_CONCENTRATED_OTHER.SetValues(0, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.SetValues(0, 0)
                    FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.SetValues(1, 0)

                    MultiplyAS1170_TimesFactor(F_LV)


                Case 2 'Workshops without overhead crane 

                    ' Same pattern as the retail row except the concentrated-floor and machine
                    ' tare entries. For example, machine tare 1.2 with F_LV 1.5 gives 1.8.
                    Dim Psi1 = 0.4

                    FS_AS1170_FLOORS_DISTRIBUTED.SetValues(Psi1, 0)
                    FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.SetValues(0.6, 0)

                    FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.SetValues(Psi1, 0)
                    FS_AS1170_ROOFS_DISTRIBUTED_OTHER.SetValues(0, 0)

                    FS_AS1170_FLOORS_CONCENTRATED.SetValues(0.4, 0)
                    FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.SetValues(0.4, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.SetValues(0.6, 0)

                    FS_AS1170_ROOFS_CONCENTRATED_OTHER.SetValues(0, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.SetValues(0, 0)
                    FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.SetValues(1.2, 0)

                    MultiplyAS1170_TimesFactor(F_LV)

                Case 3 'Storage areas 

                    ' Storage sets every floor and roof-as-floor concentrated entry to 0.3.
                    Dim Psi1 = 0.3

                    FS_AS1170_FLOORS_DISTRIBUTED.SetValues(Psi1, 0)
                    FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.SetValues(0.6, 0)


                    FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.SetValues(Psi1, 0)
                    FS_AS1170_ROOFS_DISTRIBUTED_OTHER.SetValues(0, 0)

                    FS_AS1170_FLOORS_CONCENTRATED.SetValues(0.3, 0)
                    FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.SetValues(0.3, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.SetValues(0.3, 0)

                    FS_AS1170_ROOFS_CONCENTRATED_OTHER.SetValues(0, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.SetValues(0, 0)
                    FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.SetValues(1, 0)

                    MultiplyAS1170_TimesFactor(F_LV)
                ' For any other type the AS 1170 flag is cleared. Each factor takes F_LV directly,
                ' and the machine tare weight takes F_LP. There is no MultiplyAS1170_TimesFactor
                ' call here, so F_LV is applied once and not squared.
                Case Else
                    HasAS1170Factors = False

                    Dim FP = F_LV
                    Dim W = F_LP

                    FS_AS1170_FLOORS_DISTRIBUTED.SetValues(FP, 0)
                    FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.SetValues(FP, 0)
                    FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.SetValues(FP, 0)
                    FS_AS1170_ROOFS_DISTRIBUTED_OTHER.SetValues(FP, 0)

                    FS_AS1170_FLOORS_CONCENTRATED.SetValues(FP, 0)
                    FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.SetValues(FP, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.SetValues(FP, 0)

                    FS_AS1170_ROOFS_CONCENTRATED_OTHER.SetValues(FP, 0)
                    FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.SetValues(FP, 0)
                    FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.SetValues(W, 0)

            End Select


        End Sub

        ''' <summary>
        ''' Multiplies ValMax of the ten occupancy factors in place; ValMin is left as it is. The
        ''' result compounds, so a second call with 1.5 scales by 2.25 in total, and m = 0 zeroes
        ''' all ten. The m argument is ByRef but is never assigned.
        ''' </summary>
        Public Sub MultiplyAS1170_TimesFactor(ByRef m As Double)


            FS_AS1170_FLOORS_DISTRIBUTED.ValMax *= m
            FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER.ValMax *= m
            FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT.ValMax *= m
            FS_AS1170_ROOFS_DISTRIBUTED_OTHER.ValMax *= m

            FS_AS1170_FLOORS_CONCENTRATED.ValMax *= m
            FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC.ValMax *= m
            FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT.ValMax *= m

            FS_AS1170_ROOFS_CONCENTRATED_OTHER.ValMax *= m
            FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES.ValMax *= m
            FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT.ValMax *= m
        End Sub

    End Class


End Module
