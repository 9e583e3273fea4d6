' Holds the pile analysis options for one design stage in Helical_Analysis_Settings, and the
' lateral-analysis options in LateralPileAnalysisAssumptions, which it owns through LateralAssume.
' Integer option fields are compared against the Public Const codes declared beside them. Defaults
' come from the constructor that takes project information, or, when loading, from the preset
' block at the top of ReadFromXML. The same fields pass through CopyTo, ModifyUnits, WriteToXML
' and ReadFromXML, so a new field has to be handled in each of them to survive copying, unit
' changes and saving. Generate_AssumptionsQuickTable counts rows, sizes a two-column string table,
' then fills it.
Option Explicit On
Imports System.Xml
Module MOD_HelicalPileAnalysisSettings
    ''' <summary>
    ''' All fields are public and mutable. MyTB, RiskSettings and DownDragSettings are created by
    ''' their declaration initializers whichever constructor runs. LateralAssume stays Nothing after
    ''' the parameterless constructor until the other constructor, ReadFromXML or a CopyTo from this
    ''' object sets it.
    ''' </summary>
    Public Class Helical_Analysis_Settings
        'Design minimum FS:
        Public FS_HelicalBearing As Double 'Factor of safety on bearing
        Public FS_HelicalShaft As Double 'Factor of safety on shaft
        ''''Troque factor
        Public DFRP As Double
        Public DFRC As Double
        ''''Other:
        Public UseLimitingEffectiveStress As Boolean
        ''' <summary>
        ''' Applied only when UseLimitingEffectiveStress is True. It is a stress, so ModifyUnits
        ''' scales it by U.S, and the quick table shows it with the project stress unit.
        ''' </summary>
        Public LimitSVE As Double
        Public UseSoilBonds As Boolean
        'if UseSoilbonds = True, Use Soil bonds Regardless of projects settings. Note will show warning in analysis section.  Continue to use soil bonds.  Note: user using soil bonds for carbonite.
        Public IncludeShaftFriction As Boolean 'Include shaft friction in design
        ''' <summary>
        ''' Scaled by the moment factor U.M in ModifyUnits.
        ''' </summary>
        Public TorqueRating As Double 'Torque Rating for pile
        Public UseTorqueRatingMethod As Boolean


        Public ElasticModification As Double 'disturbed elastic modification used to final settlements by
        ''' <summary>
        ''' The Tieback object here carries the shaft adhesion mode and its limits, the DFR
        ''' multiplier switch, pressure, FSgeo, AllSTR and drawing colours. It is built from the
        ''' global GeneralInfo() and Project3D, so those globals must exist whenever this class is
        ''' instantiated. ReadFromXML replaces it only when a TiebackSection element is present.
        ''' </summary>
        Public MyTB As New Tieback(GeneralInfo(), Project3D) 'tieback settings
        Public UseShaftDisturbanceFactor As Boolean
        ''' <summary>
        ''' Used only when UseShaftDisturbanceFactor is True; the constructor sets it to 1.0, which
        ''' leaves the value unchanged, and the quick table prints it as "Add. shaft disturb on c".
        ''' </summary>
        Public ShaftDistrurbanceFactor As Double 'dimensionless value for 
        'adjusting shaft disturbance by.
        Public ExamineDesignLife As Boolean 'user wants to account for a design life
        ''' <summary>
        ''' Read only when ExamineDesignLife is True and the pile is helical; the quick table prints
        ''' it followed by " years".
        ''' </summary>
        Public TimeDesign As Double 'desired time of service before replacement
        Public CorrosionApproach As Integer 'method to determine service methods
        ''' <summary>
        ''' Holds one of the Exposure_ codes below. ReturnExposureClassDescribe turns it into text,
        ''' and the quick table shows that text only when CorrosionApproach is 2.
        ''' </summary>
        Public ExposureClassification As Integer = 0 ' enumeration determined by above "EXPOSURE_CLASS"
        'ex: if EXPOSURE_CLASS = 2 The EXPOSURE_CLASSis "moderate 25 to 50 years"
        Public Const Exposure_NonAgressive = 0
        Public Const Exposure_Mild = 1
        Public Const Exposure_Moderated = 2
        Public Const Exposure_Severe = 3
        ''' <summary>
        ''' Holds one of the Friction_Method_ codes. Return_Friction_Factor, RecommendedNHmethods
        ''' and the quick-table shaft row all branch on it.
        ''' </summary>
        Public Shaft_Friction_Method As Integer 'Shaft Friction Method (Fellenius, Meyerhof  Reese & Wright L.N.Sands, Reese & Wright L.Clays, Carbonite SPT method)
        Public IncludeTipResistance As Boolean
        Public Const Friction_Method_Ko = 0 'estimates shaft friction from Ko method
        'Does not use "DFR" but uses from "OtherUserDefinedKvalue" thru call "K_FrictionAngle"
        Public Const Friction_Method_MitchClement = 1
        Public Const Friction_Method_FHWA8_CFA_N60 = 2
        Public Const Friction_Method_FHWA_GEC10 = 3
        Public Const Friction_Method_AASHTO_Norlund = 4
        Public Const Friction_Method_FHWA8_CFA_Alternative = 5
        Public Const Friction_Method_FHWA8_DrilledInDisplacement = 6
        Public Const Friction_Method_FHWA_1999_OneilReese = 7
        Public Const Friction_Method_CALTRANS_2019 = 8
        Public Const Friction_Method_RIL = 9
        Public UseTexasDOTcone As Boolean
        ''' <summary>
        ''' Holds one of the TexasConeMethod_ codes. It is printed only when the stage's SPT record
        ''' is flagged IsTexasCone.
        ''' </summary>
        Public TXdotMethod As Integer = 0 '(TXDOT 2016,;Salman 2021 (mod TXDOT); Salman 2024)
        Public Const TexasConeMethod_TXDOT = 0
        Public Const TexasConeMethod_Salman_2021 = 1
        Public Const TexasConeMethod_Salman_2024 = 2
        Public ForceHardShale As Boolean = False
        ''' <summary>
        ''' Holds one of the DCP_METHOD_ codes; 0 means no DCP rows are added to the quick table.
        ''' </summary>
        Public DCP_Method As Integer = 0
        Public Const DCP_METHOD_DontUse As Integer = 0 'Do not consider DCP (DHP) in Friction or Tip evaluation
        Public Const DCP_METHOD_TRM_DuctilePiles As Integer = 1 'Use TRM DHP friction for driven DHP.
        'DHP displacement piles use assumed friction
        'DHP REAM piles use friction determined from DCP NC(0.01m) (1 blow per 1 cm)
        '
        Public OptionLimitBearingDgamma As Boolean
        ''' <summary>
        ''' Used when OptionLimitBearingDgamma is True. ReadFromXML presets it to 2.0 before reading
        ''' the file.
        ''' </summary>
        Public LimitFactorBearingDgamma As Double 'limits allowable DGamma in the analysis
        Public ConsiderUnbracedLength As Boolean 'if True, then deltaGamma accounts for soil failure over the unbraced length, otherwise along the entire length

        ''' <summary>
        ''' Chooses where bearing factors come from (BearingEq_ codes). BearingCapacityFormulation,
        ''' further down, chooses the expression they are used in (BearingCAPFORM_ codes). The quick
        ''' table prints the expression row only when this is neither BearingEq_SPT nor
        ''' BearingEQ_TexasCone.
        ''' </summary>
        Public BearingCapEquation As Integer
        Public Const BearingEq_Vesic = 0 'optimize the width ratio n for each phi, so only
        Public Const BearingEq_MeyerhoffHansen = 1 'define bearing factors from Meyerhoff
        Public Const BearingEq_SPT = 2 'define bearing factors from SPT record
        Public Const BearingEq_CPT = 3 'define bearing factors from CPT record
        Public Const BearingEq_EC7 = 4
        Public Const BearingEq_SpanglerHandy = 5
        Public Const BearingEQ_BrinchHansen = 6
        Public Const BearingEQ_TexasCone = 7
        Public Const BearingEQ_Salman2024 = 8
        Public Const BearingEQ_DCP = 9 'uses DCP values and equations from salman-DOT research
        Public Const BearingEQ_IS2911 = 10
        Public Const BearingEQ_RIL = 11 'Keller, Mangala & Maynard, (2016); Bharti, Maheswari, Khabbaz, & Al-Deeky, (2021)

        Public UseBearingEQ_Ngamma As Boolean
        ''' <summary>
        ''' Holds one of the BearingCAPFORM_ codes. ApplyRecommendedNHmethods overwrites it from the
        ''' pile install method, and RecommendedNHmethodsAreSame compares against it.
        ''' </summary>
        Public BearingCapacityFormulation As Integer
        'programed variable, do not change.
        Public Const BearingCAPFORM_General = 0
        Public Const BearingCAPFORM_Helicap = 1
        Public Const BearingCAPFORM_Helicap_CUSTOM = 2
        Public Const BearingCAPFORM_FHWA_GEC8_CFA = 3
        Public Const BearingCAPFORM_FHWA_GEC10_DRILLED = 4
        Public Const BearingCAPFORM_AAHSTO_DRIVEN_Norlund = 5
        Public Const BearingCAPFORM_USERDEFINED = 6
        Public Const BearingCAPFORM_FHWA_1999_DRILLED = 7
        Public Const BearingCAPFORM_GENERAL_WITH_FACTORS = 8
        Public Const BearingCAPFORM_CALTRANS_2019_DRILLED = 9
        Public Const BearingCAPFORM_IS2911_2010 = 10
        Public Const BearingCAPFORM_RIL = 11
        Public Const BearingCAPFORM_PERKO = 12
        ''' <summary>
        ''' Only changes the label of the helical shaft row ("Cylinder ignored"). It is saved under
        ''' the element name IgnoreCylinderMode.
        ''' </summary>
        Public IgnoreCylinderFailure As Boolean = False

        Public PerformDepthAnalysis As Boolean
        ''' <summary>
        ''' PerformDepthAnalysis, DeltaDepth and MaxDepth are read from stage 0 only in the quick
        ''' table. ReadFromXML presets 1 and 20 for unit system 1 or lower, and 0.5 and 7 otherwise.
        ''' </summary>
        Public DeltaDepth As Double = 1.0
        Public MaxDepth As Double
        ''settlement calculations
        Public PerformSettlementAnalysis As Boolean 'include settlement analysis
        Public DefineCapFromSettlement As Boolean ' variable used to note that the pile capacity was calculated from settlement
        'used to create soil strength model factors
        Public Settlement_Shaft_RM As Double ' this is the "m" term in equation  Rm*[(D/diam]^Rp to scale the m term for moment of inertia consideration
        'default from Decourt says 2
        Public Settlement_Shaft_EXP As Double ' moment of inertia term = I  (I=pi/64*diam^4)
        'default from Decourt says 1/2
        Public Settlement_Ymax As Double ' in inch or mm (default value option in +/- in.,mm)
        ''' <summary>
        ''' A percentage with default 100. The quick table appends it as "Aeff= 100%" whenever it is
        ''' not 1.0, which includes the default.
        ''' </summary>
        Public Settlement_Aeffect As Double 'percent of area effective (used for bulbs)
        Public Settlement_IncludeCorrosion As Boolean
        '   1. Include Corrosion in settlement calculations? (True/False)
        Public Settlement_EXP_Rf As Double = 0.9 ' exponential term
        Public Settlement_UseForOptimization As Boolean 'flag if settlement will be performed in optimization analysis function
        ''' <summary>
        ''' Holds one of the SettlementAnalysis_ codes. Any value above 0 adds the "Pile settlements
        ''' FHWA-99" row; only value 1 has a text for it.
        ''' </summary>
        Public SettlementAnalysisCurves As Integer
        Public Const SettlementAnalysis_Default_Fleming_DK = 0
        Public Const SettlementAnalysis_UseOneilReeseWhenApplicable = 1

        Public ConsiderDisturbanceEffects As Boolean 'include a disturbance rating elastic response of soil-pile because of installation method.
        Public ConsiderCustomTipResponse As Boolean
        ''' <summary>
        ''' The two tip multipliers are printed only when ConsiderCustomTipResponse is True; the
        ''' stiffness one is printed only when settlement analysis is also on.
        ''' </summary>
        Public mTipBaseResistance As Double = 1.0 'tip response factor to modifiy the tip resistance derived effect
        Public mTipElasticResponse As Double = 1.0 'tip response factor to modify the tip elastic response moduli.

        ''''Parameters not attached to material or project , dependent by analysis time
        Public SoilFrictionFromSPT As Integer
        Public Const SoilFrictionSPT_DoNotUse = 0
        Public Const SoilFrictionSPT_Perko = 1
        Public Const SoilFrictionSPT_Ftc = 2 'implementation of Kulhawy & Chen 2007, modified for pile capacity
        Public Const SoilFrictionSPT_Kullhawy_Chen2007 = 3
        Public Const SoilFrictionSPT_Peck = 4 'this based on Peck's Foundation Eng.. (typical SPT correlation)
        Public Const SoilFrictionSPT_PILOT = 5 'uses the spt-pile correlations from Santiago,et al (2024).
        Public Const SoilFrictionSPT_IGM_Cohesionless = 6
        Public Soil_EstimateE_FromSPT As Boolean
        Public Soil_EstimateSu_FromSPT As Boolean
        Public Soil_EstimateOCR_FromSPT As Boolean 'use SPT in correlation with OCR for Koo;
        ''' <summary>
        ''' Holds one of the Soil_Estimate_RQD_ codes. UsesSPTestimations tests it as a Boolean, so
        ''' codes 1 and 2 count as SPT use and code 0 does not.
        ''' </summary>
        Public Soil_EstimateRQD_FromRecord As Integer
        Public Const Soil_Estimate_RQD_FromSoilData = 0
        Public Const Soil_Estimate_RQD_FromSPT_LowValue = 1
        Public Const Soil_Estimate_RQD_FromSPT_ExactValue = 2
        '''''CPT stuff
        Public CPT_fsSideMethod As Integer
        Public Const CPT_fsSideMethod_Default = 0
        Public Const CPT_fsSideMethod_LPC = 1
        Public Const CPT_fsSideMethod_GEC8 = 2
        Public Const CPT_fsSideMethod_EC7 = 3
        Public Const CPT_fsSideMethod_LCPC = 4
        Public Const CPT_fsSideMethod_EslamiFellenius = 5
        Public Const CPT_fsSideMethod_TRM_DuctilePiles = 6
        Public Const CPT_fsSideMethod_GermanPfahle_2012 = 7
        Public CPT_TipMethod As Integer
        ''' <summary>
        ''' A percentage; the constructor and ReadFromXML both set 25.
        ''' </summary>
        Public CPT_fs_PercentToUpper As Double
        Public CPT_EstTipProperties As Boolean
        Public CPT_TipSearchMethod As Integer
        ''' <summary>
        ''' Distances above and below the tip used in the CPT tip search. ReadFromXML resets both to
        ''' 4 before reading.
        ''' </summary>
        Public CPT_SearchD_aboveTip As Double = 4
        Public CPT_SearchD_belowTip As Double = 4
        Public CPT_TipUseGeometricAverage As Boolean 'when several CPT layers within Tip search zone, use geometric average, otherwise uses worest case
        Public Const CPT_TipSearch_Default = 0
        Public Const CPT_TipSearch_UserDefined = 1
        Public Const CPT_TipSearch_EslamiFellenius = 2
        '''Skin Friction multipliers
        Public Use_AdditionalMultipliersOnShaft As Boolean ' the shaft friction from the user selected method is multiplied by python element multipliers that vary with depth
        Public MULT_Shaft_Friction As Double '' added multiplier from friction (force a lower friction than calculated by a single selected )
        Public MULT_Shaft_Cohesion As Double '' added multiplier from cohension/adhesion (force a lower friction than calculated by a single selected )
        ''''''Drill shaft and tip specific
        Public DrilledPile_SteelADH As Double ' max shaft friction yield with respect to atmospheric pressure (generally 0.4atm=40kPa)
        Public DrilledPile_NcrRock As Double 'value is generally input from the grades "normal" 2.5, "good" 1.5, "best" = 1
        ' AASHTO/Caltrans method for obtaining q', I suggest using N60 over this method but this uses N60
        Public DrilledPile_QRockMethod As Integer '0=standard, 1=FHWAoneilReese
        Public Const DrilledPile_QrockMethod_Standard As Integer = 0
        Public Const DrilledPile_QrockMethod_FHWA_NCr As Integer = 1
        '''O'Neil-Reese only
        Public DrilledPile_Cfactor_Rock As Double = 0.65 'credit from drilling
        ''' <summary>
        ''' The constructor and ReadFromXML both set 1, which is DrilledPile_MethodSideRock_Qs.
        ''' </summary>
        Public DrilledPile_MethodSideRock As Integer 'default, 0=4atm O'Neil-Reese
        ''''''''''Empirical Table additions
        Public Const DrilledPile_MethodSideRock_Standard As Integer = 0 ' FGHWA shaft yield defined from table
        Public Const DrilledPile_MethodSideRock_Qs As Integer = 1  'qs defined from table
        Public Const DrilledPile_MethodSideRock_FHWA_Qu As Integer = 2 'FHWA_GEC10
        Public Const DrilledPile_MethodSideRock_FHWA_1999_HorvathKenney1979 As Integer = 3 'FHWA-1999 Horvath-Kenny-Caltrans
        Public Const DrilledPile_MethodSideRock_Salman2024 As Integer = 4
        Public Const DrilledPile_MethodSideFDOT As Integer = 5 'FDOT 2025 Shanty Limestone, similar to Portland/Coral

        '''''''' Lateral defaults
        Public LateralAssume As LateralPileAnalysisAssumptions
        ''' <summary>
        ''' An index into PileSTRCodes; a negative value means none. The constructor leaves it at 0,
        ''' while ReadFromXML presets -1. Any value of 0 or more adds the "Pile STR code" row.
        ''' </summary>
        Public PileSTRcode As Integer

        Public UseMobAxialForSTRcheckAxial As Boolean
        ''' <summary>
        ''' An integer mode. The quick table prints "Comp. &amp; Tension" for 1 and "Tension only"
        ''' for 2. ReadFromXML also accepts older Boolean text and maps True to 2.
        ''' </summary>
        Public IncludePileWeight As Integer
        Public TorqueFactorProfile As Integer 'see TorqueOmegaProfile() Enumeration variable

        Public PerformTorqueAnalysis As Boolean 'if True assess torque in installation.
        ''' <summary>
        ''' -1 switches the plate disturbance row off; any value of 0 or more adds it to the quick
        ''' table.
        ''' </summary>
        Public DistrubanceMethodHelical_Clays As Integer = -1
        ''' <summary>
        ''' Holds one of the PileTesting_ codes. Values above 1 are actual test types: they add the
        ''' "Pile testing" row, enable the percentage text and change the factor from
        ''' ReturnAS2159_PHI_tf. PileTesting_NumberOfTestTypes equals the highest code, 6.
        ''' </summary>
        Public PileTestingMethod As Integer = PileTesting_NotDefined
        Public Const PileTesting_NotDefined As Integer = 0
        Public Const PileTesting_NoTesting As Integer = 1
        Public Const PileTesting_Static As Integer = 2
        Public Const PileTesting_Rapid As Integer = 3
        Public Const PileTesting_DynamicPreformedPiles As Integer = 4
        Public Const PileTesting_DynamicNonPreformedPiles As Integer = 5
        Public Const PileTesting_BiDirectional As Integer = 6 'might be overkill
        Public Const PileTesting_NumberOfTestTypes As Integer = 6
        ''' <summary>
        ''' Tested piles as a percentage; it is printed with % and fed to Return_KtestingAS2159.
        ''' </summary>
        Public PercentTestedPiles As Double = 1
        ''' <summary>
        ''' Return_PHI_g_AS2159_ULT reads its average risk rating. ReadFromXML reads into this same
        ''' instance without recreating it first.
        ''' </summary>
        Public RiskSettings As New PileRiskRating()
        Public UseMaximumUpliftQultAsPercentageOfSVE As Boolean 'when pile moved, assume maximum uplift load is x% of the effective vertical stress
        Public PercentMaxUpliftSVE As Double = 75 'maximum uplift capacity as percentage of uplift stress
        Public LimitShaftResistanceMode As Integer 'mode that sets max limit to pile's shaft resistance (modified to control rapid loading setteemnt for piles).
        Public Const LimitShaftResistanceMode_Default As Integer = 0
        Public Const LimitShaftResistanceMode_AASHTO_2010 As Integer = 1 'rapid loading settlement using the 4 ksf limit limit.
        Public TorqueMethod As Integer 'Mode to define torque calculations
        Public Const TorqueMethod_Kt As Integer = 0
        Public Const TorqueMethod_Advanced As Integer = 1	'torque estimations calculated using similar method as shaft resistance
        'Such metohd is only used when the pile-torque analysis is used (on non-uniform grounds)
        Public Const TorqueMethod_Perko2024 As Integer = 2  'uses the torque defined from Sande Ultimate methods.
        Public TorqueMethodKt_CapacityMode As Integer = 0 'mode to find the governing torque capacity of the helicoid: 0=minimum, 1=maximum
        Public Const TorqueMethodKt_CapacityMode_MIN As Integer = 0
        Public Const TorqueMethodKt_CapacityMode_MAX As Integer = 1
        ''' <summary>
        ''' CopyTo replaces this with a clone. ModifyUnits converts it only when it is not Nothing.
        ''' </summary>
        Public DownDragSettings As DownDragAnalysisSettings = New DownDragAnalysisSettings()
        'upLift cone used for Individual pile analysis
        Public UpliftConeMethod As Integer = 0
        'Depth/diameter ratio for uplift capacity analysis // all points greater than "DRATIO_upliftCone" graphically assumed constant
        Public UpliftDiameterMethod As Integer = 0 'Method for limiting shaft diameter for D/B = 6; FHWA_2017 or CFEMANUAL
        Public UpliftDiameterLimit As Double = 6 'no purpose as of right now...
        Public SalmanUseRockQU As Boolean = False
        Public SalmanDontLimitTCPto2INCH As Boolean = False 'if TRUE, ignore the 
        Public TimberPilesUseCMI As Boolean = False 'true of false to include CMI into the timber pile reductions 
        Public PHI_SIDE_LOADTESTFIT As Double = 1 'depreciated field
        ''''pp--improved pile integration
        Public PlugAnalysisMethod As Integer = 0
        Public Const PlugAnalysis_GermanCode As Integer = 0
        Public Const PlugAnalysis_MostCritical As Integer = 1
        Public Const PlugAnalysis_German_Lueking2012 As Integer = 2
        Public PlugDepthMode As Integer = 0
        Public Const PlugDepthMode_Auto As Integer = 0
        Public Const PlugDepthMode_User As Integer = 1
        Public PlugDepthUser As Double = 0.0
        Public PlugKfactor As Double = 1.0
        Public IgnoreCPTsoilStrengths As Boolean = False

        ''''''NORMASS ADJUSTMENTS???
        Public NorlandAdjustmentMethod As Integer = 2
        Public Const Norlund_Standard As Integer = 0
        Public Const Norlund_LimitDelta As Integer = 1
        Public Const Norlund_DK_Adjusted As Integer = 2
        ''' <summary>
        ''' Both the constructor and ReadFromXML reset this integer mode to 0 before any file value
        ''' is applied.
        ''' </summary>
        Public FDOT_LimeStoneMethod As Integer = 0
        Public Const FDOT_LimeStone_McVay1992 As Integer = 1
        ''' <summary>
        ''' Sets project defaults for a new object. Values are written for unit system 1 and
        ''' rescaled further down when MyI.UnitSystem is higher. Fields not assigned here keep their
        ''' declaration initializers or type defaults; for example, FS_HelicalBearing stays 0 and
        ''' PileSTRcode stays 0.
        ''' </summary>
        Public Sub New(ByRef MyI As MODprojectInfo.ProjectInformation)
            'TORQUE rating
            UseTorqueRatingMethod = False
            UseSoilBonds = False
            UseTorqueRatingMethod = False
            UseSoilBonds = False
            UseLimitingEffectiveStress = False


            IncludeShaftFriction = False
            UseShaftDisturbanceFactor = False
            ShaftDistrurbanceFactor = 1.0


            CPT_fsSideMethod = CPT_fsSideMethod_Default
            CPT_fs_PercentToUpper = 25 '25%

            DFRC = 66.0
            DFRP = 50.0
            ' Adhesion mode 0 means the quick table shows aC1 up to Clim1 and aC2 up to Clim2.
            ' Clim1 and Clim2 are stresses, which is why they are rescaled below.
            MyTB.Adhesion_Mode = 0 'Don't mess with adhesion modifiers
            DistrubanceMethodHelical_Clays = -1
            MyTB.Cmult = 1.0
            MyTB.Clim1 = 1.0
            MyTB.Clim2 = 2.0
            MyTB.aC1 = 0.8
            MyTB.aC2 = 0.5


            ' These tieback defaults are the ones CopyTo copies one by one into the target's MyTB.
            MyTB.UseDFR_mult = True
            MyTB.IsPressured = False
            MyTB.Pressure = 20.0
            MyTB.FSgeo = 2.0
            MyTB.AllSTR = 0.5
            MyTB.UseWire = True
            MyTB.StrandColor = System.Drawing.Color.Black
            MyTB.FixColor = System.Drawing.Color.LightGray

            ElasticModification = 5.0
            BearingCapEquation = 0
            'only from FHWA GEC 8
            ConsiderDisturbanceEffects = False
            Settlement_Ymax = 2.0

            Settlement_Aeffect = 100.0
            Settlement_IncludeCorrosion = False
            DrilledPile_SteelADH = 0.4
            DrilledPile_NcrRock = 2.5
            DrilledPile_QRockMethod = 1

            DrilledPile_MethodSideRock = 1
            ' The defaults above are in unit system 1. For higher systems, each stress or
            ' displacement is multiplied by UnitConvert(1)'s factor divided by the factor at index
            ' UnitSystem - 1. For UnitSystem 2 that ratio is 1, so Settlement_Ymax becomes 5.0 and
            ' Clim1 and Clim2 stay 1 and 2.
            If MyI.UnitSystem > 1 Then
                Settlement_Ymax = 5.0 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                MyTB.Clim1 *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                MyTB.Clim2 *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
                MyTB.Clim1 = Math.Round(MyTB.Clim1, 3)
                MyTB.Clim2 = Math.Round(MyTB.Clim2, 3)
                ' Pressure gets an extra 1/1000 factor on top of the stress ratio, so the default
                ' 20 becomes 0.02 in unit system 2.
                MyTB.Pressure *= 1 / 1000 * UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
            End If
            'SPT compiler flags
            SoilFrictionFromSPT = SoilFrictionSPT_DoNotUse
            Soil_EstimateE_FromSPT = False
            Soil_EstimateSu_FromSPT = False
            Settlement_EXP_Rf = 0.9

            ''''
            Use_AdditionalMultipliersOnShaft = False   ' the shaft friction from the user selected method is multiplied by python element multipliers that vary with depth
            MULT_Shaft_Cohesion = 1.0  '' added multiplier from cohension/adhesion (force a lower friction than calculated by a single selected )
            MULT_Shaft_Friction = 1.0
            ' The parameterless lateral constructor takes its units from the global GeneralInfo,
            ' not from MyI.
            LateralAssume = New LateralPileAnalysisAssumptions()
            UseMobAxialForSTRcheckAxial = False
            IncludePileWeight = 0 ' 0=Ignore, 1=include in compression, 2=Include In both tension/compression (usually used for timber and concrete sections, steel should be embedded)

            'settlement related
            Settlement_Shaft_EXP = 1.0
            Settlement_Shaft_RM = 4.0
            Settlement_EXP_Rf = 0.9

            'Plug options
            PlugAnalysisMethod = PlugAnalysis_GermanCode
            PlugDepthMode = PlugDepthMode_Auto
            PlugDepthUser = 0.0
            PlugKfactor = 1.0

            'LimeStone Methods
            FDOT_LimeStoneMethod = 0
        End Sub

        ''' <summary>
        ''' Leaves every field at its declaration initializer or type default. LateralAssume is
        ''' Nothing and the flags are False.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies this object's settings into C2 field by field. Nested objects are handled
        ''' differently: MyTB fields go into C2's existing MyTB, RiskSettings and DownDragSettings
        ''' are replaced by the result of Clone(), and LateralAssume goes through its Copy method. A
        ''' field added to the class must be copied here, or C2 keeps its own value.
        ''' </summary>
        Public Sub CopyTo(ByRef C2 As Helical_Analysis_Settings, ByRef MyI As MODprojectInfo.ProjectInformation)
            C2.FS_HelicalBearing = FS_HelicalBearing
            C2.FS_HelicalShaft = FS_HelicalShaft
            C2.UseTorqueRatingMethod = UseTorqueRatingMethod
            C2.UseSoilBonds = UseSoilBonds
            C2.UseSoilBonds = UseSoilBonds
            C2.UseLimitingEffectiveStress = UseLimitingEffectiveStress
            C2.LimitSVE = LimitSVE
            C2.PerformTorqueAnalysis = PerformTorqueAnalysis
            C2.TorqueFactorProfile = TorqueFactorProfile
            C2.TorqueRating = TorqueRating
            '
            C2.IncludeShaftFriction = IncludeShaftFriction
            C2.DFRC = DFRC
            C2.DFRP = DFRP
            C2.MyTB.Adhesion_Mode = MyTB.Adhesion_Mode
            C2.MyTB.Cmult = MyTB.Cmult
            C2.MyTB.Clim1 = MyTB.Clim1
            C2.MyTB.Clim2 = MyTB.Clim2
            C2.MyTB.aC1 = MyTB.aC1
            C2.MyTB.aC2 = MyTB.aC2


            C2.MyTB.UseDFR_mult = MyTB.UseDFR_mult
            C2.MyTB.IsPressured = MyTB.IsPressured
            C2.MyTB.Pressure = MyTB.Pressure
            C2.MyTB.FSgeo = MyTB.FSgeo
            C2.MyTB.AllSTR = MyTB.AllSTR
            C2.MyTB.UseWire = MyTB.UseWire
            C2.MyTB.StrandColor = MyTB.StrandColor
            C2.MyTB.FixColor = MyTB.FixColor


            C2.UseShaftDisturbanceFactor = UseShaftDisturbanceFactor
            C2.ShaftDistrurbanceFactor = ShaftDistrurbanceFactor
            C2.DrilledPile_SteelADH = DrilledPile_SteelADH 'max shaft friction in kN/m2 or tsf.
            C2.DrilledPile_NcrRock = DrilledPile_NcrRock 'average NC in qs rock formula (refer to FHWA drilled piles)
            C2.DrilledPile_QRockMethod = DrilledPile_QRockMethod
            C2.DrilledPile_Cfactor_Rock = DrilledPile_Cfactor_Rock 'additional multiplier when drill piles assumes pile-construction improves yield strenght of shaft bond.
            C2.DrilledPile_MethodSideRock = DrilledPile_MethodSideRock 'default, 0=4atm O'Neil-Reese

            C2.ElasticModification = ElasticModification
            C2.DistrubanceMethodHelical_Clays = DistrubanceMethodHelical_Clays
            C2.ExamineDesignLife = ExamineDesignLife 'user wants to account for a design life
            C2.TimeDesign = TimeDesign 'desired time of service before replacement
            C2.CorrosionApproach = CorrosionApproach 'method to determine service methods
            C2.ExposureClassification = ExposureClassification 'SERVICE CLASSS
            C2.Shaft_Friction_Method = Shaft_Friction_Method
            C2.IncludeTipResistance = IncludeTipResistance
            C2.OptionLimitBearingDgamma = OptionLimitBearingDgamma
            C2.LimitFactorBearingDgamma = LimitFactorBearingDgamma
            C2.BearingCapEquation = BearingCapEquation
            C2.BearingCapacityFormulation = BearingCapacityFormulation
            C2.IgnoreCylinderFailure = IgnoreCylinderFailure
            C2.PerformDepthAnalysis = PerformDepthAnalysis
            C2.DeltaDepth = DeltaDepth
            C2.MaxDepth = MaxDepth
            C2.PerformSettlementAnalysis = PerformSettlementAnalysis 'include settlement analysis
            C2.DefineCapFromSettlement = DefineCapFromSettlement
            C2.Settlement_Shaft_RM = Settlement_Shaft_RM
            C2.Settlement_Shaft_EXP = Settlement_Shaft_EXP
            C2.Settlement_Ymax = Settlement_Ymax
            C2.Settlement_Aeffect = Settlement_Aeffect
            C2.Settlement_IncludeCorrosion = Settlement_IncludeCorrosion
            C2.Settlement_EXP_Rf = Settlement_EXP_Rf
            C2.Settlement_UseForOptimization = Settlement_UseForOptimization

            C2.ConsiderDisturbanceEffects = ConsiderDisturbanceEffects
            C2.ConsiderCustomTipResponse = ConsiderCustomTipResponse
            C2.mTipBaseResistance = mTipBaseResistance
            C2.mTipElasticResponse = mTipElasticResponse

            C2.SoilFrictionFromSPT = SoilFrictionFromSPT
            C2.Soil_EstimateE_FromSPT = Soil_EstimateE_FromSPT
            C2.Soil_EstimateSu_FromSPT = Soil_EstimateSu_FromSPT
            C2.Soil_EstimateOCR_FromSPT = Soil_EstimateOCR_FromSPT
            C2.Soil_EstimateRQD_FromRecord = Soil_EstimateRQD_FromRecord


            C2.Use_AdditionalMultipliersOnShaft = Use_AdditionalMultipliersOnShaft
            C2.MULT_Shaft_Cohesion = MULT_Shaft_Cohesion
            C2.MULT_Shaft_Friction = MULT_Shaft_Friction
            ' If this object's LateralAssume is Nothing, a default one built from MyI is first
            ' created on the source, so CopyTo can change the source. Copy takes its target ByRef,
            ' so passing C2.LateralAssume lets Copy store a new instance into C2 when C2 has none.
            If LateralAssume Is Nothing Then LateralAssume = New LateralPileAnalysisAssumptions(MyI)
            LateralAssume.Copy(C2.LateralAssume)
            C2.PileSTRcode = PileSTRcode

            C2.UseMobAxialForSTRcheckAxial = UseMobAxialForSTRcheckAxial
            C2.IncludePileWeight = IncludePileWeight
            C2.CPT_fsSideMethod = CPT_fsSideMethod
            C2.CPT_fs_PercentToUpper = CPT_fs_PercentToUpper
            C2.CPT_TipMethod = CPT_TipMethod
            C2.CPT_TipSearchMethod = CPT_TipSearchMethod
            C2.CPT_TipUseGeometricAverage = CPT_TipUseGeometricAverage
            C2.CPT_SearchD_aboveTip = CPT_SearchD_aboveTip
            C2.CPT_SearchD_belowTip = CPT_SearchD_belowTip


            C2.PileTestingMethod = PileTestingMethod
            C2.PercentTestedPiles = PercentTestedPiles
            C2.UseMaximumUpliftQultAsPercentageOfSVE = UseMaximumUpliftQultAsPercentageOfSVE
            C2.PercentMaxUpliftSVE = PercentMaxUpliftSVE
            C2.RiskSettings = RiskSettings.Clone()

            C2.SettlementAnalysisCurves = SettlementAnalysisCurves
            C2.LimitShaftResistanceMode = LimitShaftResistanceMode
            C2.TorqueMethod = TorqueMethod
            C2.DownDragSettings = DownDragSettings.Clone()
            C2.UpliftConeMethod = UpliftConeMethod
            C2.UpliftDiameterMethod = UpliftDiameterMethod
            C2.UpliftDiameterLimit = UpliftDiameterLimit

            C2.UseTexasDOTcone = UseTexasDOTcone
            C2.TXdotMethod = TXdotMethod
            C2.ForceHardShale = ForceHardShale
            C2.SalmanUseRockQU = SalmanUseRockQU
            C2.SalmanDontLimitTCPto2INCH = SalmanDontLimitTCPto2INCH
            C2.TimberPilesUseCMI = TimberPilesUseCMI
            C2.TorqueMethodKt_CapacityMode = TorqueMethodKt_CapacityMode
            C2.DCP_Method = DCP_Method

            C2.PlugAnalysisMethod = PlugAnalysisMethod
            C2.PlugDepthMode = PlugDepthMode
            C2.PlugDepthUser = PlugDepthUser
            C2.PlugKfactor = PlugKfactor
            C2.IgnoreCPTsoilStrengths = IgnoreCPTsoilStrengths

            C2.NorlandAdjustmentMethod = NorlandAdjustmentMethod

            C2.FDOT_LimeStoneMethod = FDOT_LimeStoneMethod
        End Sub

        ''' <summary>
        ''' Only the Ko method (code 0) can return something other than 1.0. With MyTB.UseDFR_mult
        ''' True it returns MyTB.DFRmult; otherwise it returns 1.0. Codes 1 and 9 set 1.0
        ''' explicitly, and every other code keeps the initial 1.0.
        ''' </summary>
        Public Function Return_Friction_Factor() As Double  'returns AGGREGATE correlation factor between gamma-ultimte(no DFR) and gamma-allowable
            Dim MyAns As Double = 1.0
            Select Case Shaft_Friction_Method
                Case 0 ' for Ko method
                    If MyTB.UseDFR_mult Then
                        MyAns = MyTB.DFRmult
                    End If
                Case 1 ' MC method, uses AR database
                    MyAns = 1.0
                Case 9
                    MyAns = 1.0
            End Select
            Return MyAns
        End Function


        ''' <summary>
        ''' Multiplies each length, stress, moment and displacement field by the matching factor in
        ''' U. It rounds them to U's digit counts only when DoRound is True. Because it multiplies
        ''' in place, calling it twice applies the factors twice. aC1 and aC2 are reset to 0.8 and
        ''' 0.5 instead of being scaled. LateralAssume and DownDragSettings are converted when
        ''' present.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            TorqueRating *= U.M 'Torque Rating for pile
            MyTB.aC1 = 0.8
            MyTB.aC2 = 0.5
            MyTB.Clim1 *= U.S
            MyTB.Clim2 *= U.S

            LimitSVE *= U.S
            DeltaDepth *= U.L
            MaxDepth *= U.L
            Settlement_Ymax *= U.Dx
            PlugDepthUser *= U.L
            ' Clim1, Clim2 and LimitSVE are scaled above but not rounded here.
            If DoRound = True Then
                TorqueRating = Math.Round(TorqueRating, U.rF) 'Torque Rating for pile
                DeltaDepth = Math.Round(DeltaDepth, U.rL)
                MaxDepth = Math.Round(MaxDepth, U.rL)
                Settlement_Ymax = Math.Round(Settlement_Ymax, U.rDx)
                PlugDepthUser = Math.Round(PlugDepthUser, U.rL)
            End If
            If LateralAssume IsNot Nothing Then
                LateralAssume.ModifyUnits(U, DoRound)
            End If

            If DownDragSettings IsNot Nothing Then DownDragSettings.ModifyUnits(U, DoRound)
        End Sub

        ''' <summary>
        ''' Writes one HelicalAnalysisSettings element with attribute ID and one child per field.
        ''' Numbers and Booleans become text through VB's implicit conversion, and ReadFromXML turns
        ''' them back with CDbl, CInt and CBool under the same current culture. Each element name
        ''' here must match a Case there. Some names deliberately differ from their fields:
        ''' IgnoreCylinderMode, ShaftDisturbanceFactor and DisturbanceMethodHelical_Clays.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)

            x.WriteStartElement("HelicalAnalysisSettings")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("DFRP", DFRP)
            x.WriteElementString("DFRC", DFRC)
            x.WriteElementString("FS_HelicalBearing", FS_HelicalBearing)
            x.WriteElementString("FS_HelicalShaft", FS_HelicalShaft)
            x.WriteElementString("UseLimitingEffectiveStress", UseLimitingEffectiveStress)
            x.WriteElementString("LimitSVE", LimitSVE)
            x.WriteElementString("UseSoilBonds", UseSoilBonds)
            x.WriteElementString("IncludeShaftFriction", IncludeShaftFriction)
            x.WriteElementString("TorqueRating", TorqueRating)
            x.WriteElementString("TorqueFactorProfile", TorqueFactorProfile)
            x.WriteElementString("UseTorqueRatingMethod", UseTorqueRatingMethod)
            x.WriteElementString("ElasticModification", ElasticModification)
            x.WriteElementString("ExamineDesignLife", ExamineDesignLife)
            x.WriteElementString("TimeDesign", TimeDesign)
            x.WriteElementString("CorrosionApproach", CorrosionApproach)
            x.WriteElementString("ExposureClassification", ExposureClassification)
            x.WriteElementString("Shaft_Friction_Method", Shaft_Friction_Method)
            x.WriteElementString("IncludeTipResistance", IncludeTipResistance)
            x.WriteElementString("OptionLimitBearingDgamma", OptionLimitBearingDgamma)
            x.WriteElementString("LimitFactorBearingDgamma", LimitFactorBearingDgamma)
            x.WriteElementString("BearingCapEquation", BearingCapEquation)
            x.WriteElementString("BearingCapacityFormulation", BearingCapacityFormulation)
            x.WriteElementString("IgnoreCylinderMode", IgnoreCylinderFailure)

            x.WriteElementString("PerformDepthAnalysis", PerformDepthAnalysis)
            x.WriteElementString("DeltaDepth", DeltaDepth)
            x.WriteElementString("MaxDepth", MaxDepth)

            x.WriteElementString("PerformSettlementAnalysis", PerformSettlementAnalysis)
            x.WriteElementString("DefineCapFromSettlement", DefineCapFromSettlement)
            x.WriteElementString("ConsiderDisturbanceEffects", ConsiderDisturbanceEffects)
            x.WriteElementString("ConsiderCustomTipResponse", ConsiderCustomTipResponse)
            x.WriteElementString("mTipBaseResistance", mTipBaseResistance)
            x.WriteElementString("mTipElasticResponse", mTipElasticResponse)
            x.WriteElementString("Settlement_Shaft_RM", Settlement_Shaft_RM)
            x.WriteElementString("Settlement_Shaft_EXP", Settlement_Shaft_EXP)
            x.WriteElementString("Settlement_Ymax", Settlement_Ymax)
            x.WriteElementString("Settlement_Aeffect", Settlement_Aeffect)
            x.WriteElementString("Settlement_IncludeCorrosion", Settlement_IncludeCorrosion)
            x.WriteElementString("Settlement_EXP_Rf", Settlement_EXP_Rf)
            x.WriteElementString("Settlement_UseForOptimization", Settlement_UseForOptimization)
            x.WriteElementString("UseShaftDisturbanceFactor", UseShaftDisturbanceFactor)
            x.WriteElementString("ShaftDisturbanceFactor", ShaftDistrurbanceFactor)

            x.WriteElementString("SoilFrictionFromSPT", SoilFrictionFromSPT)
            x.WriteElementString("Soil_EstimateE_FromSPT", Soil_EstimateE_FromSPT)
            x.WriteElementString("Soil_EstimateSu_FromSPT", Soil_EstimateSu_FromSPT)
            x.WriteElementString("Soil_EstimateOCR_FromSPT", Soil_EstimateOCR_FromSPT)
            x.WriteElementString("Soil_EstimateRQD_FromRecord", Soil_EstimateRQD_FromRecord)
            MyTB.WriteToXML(x, "TiebackSettings")
            x.WriteElementString("Use_AdditionalMultipliersOnShaft", Use_AdditionalMultipliersOnShaft)
            x.WriteElementString("MULT_Shaft_Friction", MULT_Shaft_Friction)
            x.WriteElementString("MULT_Shaft_Cohesion", MULT_Shaft_Cohesion)

            x.WriteElementString("PileSTRcode", PileSTRcode)
            x.WriteElementString("DrilledPile_SteelADH", DrilledPile_SteelADH)
            x.WriteElementString("DrilledPile_NcrRock", DrilledPile_NcrRock)

            x.WriteElementString("DrilledPile_QRockMethod", DrilledPile_QRockMethod)
            x.WriteElementString("DrilledPile_Cfactor_Rock", DrilledPile_Cfactor_Rock)
            x.WriteElementString("DrilledPile_MethodSideRock", DrilledPile_MethodSideRock)

            x.WriteElementString("UseMobAxialForSTRcheckAxial", UseMobAxialForSTRcheckAxial)
            x.WriteElementString("IncludePileWeight", IncludePileWeight)
            x.WriteElementString("CPT_fsSideMethod", CPT_fsSideMethod)
            x.WriteElementString("CPT_fs_PercentToUpper", CPT_fs_PercentToUpper)
            x.WriteElementString("CPT_EstTipProperties", CPT_EstTipProperties)
            x.WriteElementString("CPT_TipMethod", CPT_TipMethod)
            x.WriteElementString("CPT_TipSearchMethod", CPT_TipSearchMethod)
            x.WriteElementString("CPT_SearchD_aboveTip", CPT_SearchD_aboveTip)
            x.WriteElementString("CPT_SearchD_belowTip", CPT_SearchD_belowTip)
            x.WriteElementString("CPT_TipUseGeometricAverage", CPT_TipUseGeometricAverage)
            x.WriteElementString("DisturbanceMethodHelical_Clays", DistrubanceMethodHelical_Clays)
            x.WriteElementString("PileTestingMethod", PileTestingMethod)
            x.WriteElementString("PercentTestedPiles", PercentTestedPiles)
            x.WriteElementString("UseMaximumUpliftQultAsPercentageOfSVE", UseMaximumUpliftQultAsPercentageOfSVE)
            x.WriteElementString("PercentMaxUpliftSVE", PercentMaxUpliftSVE)


            x.WriteElementString("SettlementAnalysisCurves", SettlementAnalysisCurves)
            x.WriteElementString("LimitShaftResistanceMode", LimitShaftResistanceMode)

            x.WriteElementString("UpliftConeMethod", UpliftConeMethod)
            x.WriteElementString("UpliftDiameterMethod", UpliftDiameterMethod)
            x.WriteElementString("UpliftDiameterLimit", UpliftDiameterLimit)

            x.WriteElementString("UseTexasDOTcone", UseTexasDOTcone)
            x.WriteElementString("TXdotMethod", TXdotMethod)
            x.WriteElementString("ForceHardShale", ForceHardShale)
            x.WriteElementString("SalmanUseRockQU", SalmanUseRockQU)
            x.WriteElementString("SalmanDontLimitTCPto2INCH", SalmanDontLimitTCPto2INCH)
            x.WriteElementString("TimberPilesUseCMI", TimberPilesUseCMI)
            x.WriteElementString("TorqueMethod", TorqueMethod)
            x.WriteElementString("TorqueMethodKt_CapacityMode", TorqueMethodKt_CapacityMode)
            x.WriteElementString("DCP_Method", DCP_Method)
            ' The nested objects write their own elements inside this one. LateralAssume is used
            ' without a Nothing check here, so it must be set before saving.
            LateralAssume.WriteToXML(x, ID)
            RiskSettings.WriteToXML(x, ID)
            DownDragSettings.WriteToXML(x, ID)

            x.WriteElementString("PlugAnalysisMethod", PlugAnalysisMethod)
            x.WriteElementString("PlugDepthMode", PlugDepthMode)
            x.WriteElementString("PlugDepthUser", PlugDepthUser)
            x.WriteElementString("PlugKfactor", PlugKfactor)
            x.WriteElementString("IgnoreCPTsoilStrengths", IgnoreCPTsoilStrengths)

            x.WriteElementString("NorlandAdjustmentMethod", NorlandAdjustmentMethod)

            x.WriteElementString("FDOT_LimeStoneMethod", FDOT_LimeStoneMethod)

            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Resets a block of fields to load-time defaults first, then overwrites each field whose
        ''' element appears among xL's children. Absent elements keep those defaults; fields outside
        ''' the block keep whatever this object held before. Unknown names are skipped. Text that
        ''' CDbl, CInt or CBool cannot convert throws out of the method, and the fields read before
        ''' the failure stay changed.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xL As XmlNode)
            IncludeTipResistance = True
            OptionLimitBearingDgamma = False
            LimitFactorBearingDgamma = 2.0
            PerformDepthAnalysis = False
            DefineCapFromSettlement = False
            DeltaDepth = 1.0
            MaxDepth = 20.0
            ' Uses the global GeneralInfo rather than a parameter. Unit system 1 gets 1 and 20;
            ' higher systems get 0.5 and 7.
            If GeneralInfo.UnitSystem > 1 Then
                DeltaDepth = 0.5
                MaxDepth = 7.0
            End If

            PerformSettlementAnalysis = False
            ConsiderDisturbanceEffects = True
            Settlement_Shaft_RM = 4.0
            Settlement_Shaft_EXP = 1.0
            Settlement_IncludeCorrosion = False
            'Settlement_UseForOptimization default as false since it adds calculations to optimize algorythm
            SoilFrictionFromSPT = SoilFrictionSPT_DoNotUse
            Soil_EstimateE_FromSPT = False
            Soil_EstimateSu_FromSPT = False
            BearingCapacityFormulation = BearingCAPFORM_General
            IgnoreCylinderFailure = False
            Settlement_EXP_Rf = 0.9 'default at decourt
            CPT_fs_PercentToUpper = 25.0
            Use_AdditionalMultipliersOnShaft = False   ' the shaft friction from the user selected method is multiplied by python element multipliers that vary with depth
            MULT_Shaft_Cohesion = 1.0  '' added multiplier from cohension/adhesion (force a lower friction than calculated by a single selected )
            MULT_Shaft_Friction = 1.0
            ' A fresh default instance prevents lateral values from a previous load from remaining
            ' when the file has no LateralPileAnalysisSettings element.
            LateralAssume = New LateralPileAnalysisAssumptions()
            PileSTRcode = -1
            '''Drill and Rock pile specific
            DrilledPile_SteelADH = 0.6 'max shaft friction in kN/m2 or tsf.
            DrilledPile_NcrRock = 2.5 'average NC in qs rock formula (refer to FHWA drilled piles)
            DrilledPile_QRockMethod = 1
            DrilledPile_MethodSideRock = 1  '"FHWA vs OneilReese,FellenumDepth, Caltrans vs HorvathKenny"
            DrilledPile_Cfactor_Rock = 0.65 'Cflaming factor used in O'Neil-Reese Qrock method !only when 4ATM option is disabled
            '''''
            UseMobAxialForSTRcheckAxial = False


            'set fatal defaults
            CPT_TipSearchMethod = CPT_TipSearch_Default 'set the default method for tip search to traditional methods.
            CPT_SearchD_belowTip = 4 'ft. default search below tip for CPT record.
            CPT_SearchD_aboveTip = 4 'ft default search above tip for CPT record.
            FDOT_LimeStoneMethod = 0 ' set as traditional McVay
            ' Elements can appear in any order, because each Case only assigns its own field.
            For Each xMain As XmlNode In xL.ChildNodes
                Select Case xMain.LocalName
                    Case Is = "DFRP"
                        DFRP = CDbl(xMain.InnerText)
                    Case Is = "DFRC"
                        DFRC = CDbl(xMain.InnerText)
                    Case Is = "FS_HelicalBearing"
                        FS_HelicalBearing = CDbl(xMain.InnerText)
                    Case Is = "FS_HelicalShaft"
                        FS_HelicalShaft = CDbl(xMain.InnerText)
                    Case Is = "UseLimitingEffectiveStress"
                        UseLimitingEffectiveStress = CBool(xMain.InnerText)
                    Case Is = "LimitSVE"
                        LimitSVE = CDbl(xMain.InnerText)
                    Case Is = "UseSoilBonds"
                        UseSoilBonds = CBool(xMain.InnerText)
                    Case Is = "IncludeShaftFriction"
                        IncludeShaftFriction = CBool(xMain.InnerText)
                    Case Is = "TorqueRating"
                        TorqueRating = CDbl(xMain.InnerText)
                    Case Is = "TorqueFactorProfile"
                        TorqueFactorProfile = CInt(xMain.InnerText)
                    Case Is = "UseTorqueRatingMethod"
                        UseTorqueRatingMethod = CBool(xMain.InnerText)
                    Case Is = "ElasticModification"
                        ElasticModification = CDbl(xMain.InnerText)
                    Case Is = "ExamineDesignLife"
                        ExamineDesignLife = CBool(xMain.InnerText)
                    Case Is = "TimeDesign"
                        TimeDesign = CDbl(xMain.InnerText)
                    Case Is = "CorrosionApproach"
                        CorrosionApproach = CInt(xMain.InnerText)
                    Case Is = "ExposureClassification"
                        ExposureClassification = CInt(xMain.InnerText)
                    Case Is = "IncludeTipResistance"
                        IncludeTipResistance = CBool(xMain.InnerText)
                    Case Is = "OptionLimitBearingDgamma"
                        OptionLimitBearingDgamma = CBool(xMain.InnerText)
                    Case Is = "LimitFactorBearingDgamma"
                        LimitFactorBearingDgamma = CDbl(xMain.InnerText)
                    Case Is = "BearingCapEquation"
                        BearingCapEquation = CInt(xMain.InnerText)
                    Case Is = "BearingCapacityFormulation"
                        BearingCapacityFormulation = CInt(xMain.InnerText)
                    Case Is = "IgnoreCylinderMode"
                        IgnoreCylinderFailure = CBool(xMain.InnerText)
                    Case Is = "PerformDepthAnalysis"
                        PerformDepthAnalysis = CBool(xMain.InnerText)
                    Case Is = "DeltaDepth"
                        DeltaDepth = CDbl(xMain.InnerText)
                    Case Is = "MaxDepth"
                        MaxDepth = CDbl(xMain.InnerText)
                    ' MyTB is rebuilt from the global project objects before it is read, so
                    ' tieback values held before the load are discarded.
                    Case Is = "TiebackSection"
                        MyTB = New Tieback(GeneralInfo(), Project3D)
                        MyTB.ReadFromXML(xMain)
                    Case Is = "Shaft_Friction_Method"
                        Shaft_Friction_Method = CInt(xMain.InnerText)
                    Case Is = "PerformSettlementAnalysis"
                        PerformSettlementAnalysis = CBool(xMain.InnerText)
                    Case Is = "DefineCapFromSettlement"
                        DefineCapFromSettlement = CBool(xMain.InnerText)
                    Case Is = "ConsiderDisturbanceEffects"
                        ConsiderDisturbanceEffects = CBool(xMain.InnerText)
                    Case Is = "ConsiderCustomTipResponse"
                        ConsiderCustomTipResponse = CBool(xMain.InnerText)
                    Case Is = "mTipBaseResistance"
                        mTipBaseResistance = CDbl(xMain.InnerText)
                    Case Is = "mTipElasticResponse"
                        mTipElasticResponse = CDbl(xMain.InnerText)
                    Case Is = "Settlement_Shaft_RM"
                        Settlement_Shaft_RM = CDbl(xMain.InnerText)
                    Case Is = "Settlement_Shaft_EXP"
                        Settlement_Shaft_EXP = CDbl(xMain.InnerText)
                    Case Is = "Settlement_Ymax"
                        Settlement_Ymax = CDbl(xMain.InnerText)
                    Case Is = "Settlement_Aeffect"
                        Settlement_Aeffect = CDbl(xMain.InnerText)
                    Case Is = "Settlement_IncludeCorrosion"
                        Settlement_IncludeCorrosion = CBool(xMain.InnerText)
                    Case Is = "Settlement_EXP_Rf"
                        Settlement_EXP_Rf = CDbl(xMain.InnerText)
                    Case Is = "Settlement_UseForOptimization"
                        Settlement_UseForOptimization = CBool(xMain.InnerText)
                    Case Is = "UseShaftDisturbanceFactor"
                        UseShaftDisturbanceFactor = CBool(xMain.InnerText)
                    Case Is = "ShaftDisturbanceFactor"
                        ShaftDistrurbanceFactor = CDbl(xMain.InnerText)
                    Case Is = "SoilFrictionFromSPT"
                        SoilFrictionFromSPT = CInt(xMain.InnerText)
                    Case Is = "Soil_EstimateE_FromSPT"
                        Soil_EstimateE_FromSPT = CBool(xMain.InnerText)
                    Case Is = "Soil_EstimateSu_FromSPT"
                        Soil_EstimateSu_FromSPT = CBool(xMain.InnerText)
                    Case Is = "Soil_EstimateOCR_FromSPT"
                        Soil_EstimateOCR_FromSPT = CBool(xMain.InnerText)
                    Case Is = "Soil_EstimateRQD_FromRecord"
                        Soil_EstimateRQD_FromRecord = CInt(xMain.InnerText)
                    Case Is = "Use_AdditionalMultipliersOnShaft"
                        Use_AdditionalMultipliersOnShaft = CBool(xMain.InnerText)
                    Case Is = "MULT_Shaft_Friction"
                        MULT_Shaft_Friction = CDbl(xMain.InnerText)
                    Case Is = "MULT_Shaft_Cohesion"
                        MULT_Shaft_Cohesion = CDbl(xMain.InnerText)
                    Case Is = "PileSTRcode"
                        PileSTRcode = CInt(xMain.InnerText)
                    ' Fills the default instance created above, so any lateral element missing
                    ' from the file keeps its constructor value.
                    Case Is = "LateralPileAnalysisSettings"
                        LateralAssume.ReadFromXML(xMain)
                    Case Is = "DrilledPile_SteelADH"
                        DrilledPile_SteelADH = CDbl(xMain.InnerText)
                    Case Is = "DrilledPile_NcrRock"
                        DrilledPile_NcrRock = CDbl(xMain.InnerText)
                    Case Is = "DrilledPile_QRockMethod"
                        DrilledPile_QRockMethod = CInt(xMain.InnerText)
                    Case Is = "DrilledPile_Cfactor_Rock"
                        DrilledPile_Cfactor_Rock = CDbl(xMain.InnerText)
                    Case Is = "DrilledPile_MethodSideRock"
                        DrilledPile_MethodSideRock = CInt(xMain.InnerText)

                    Case Is = "UseMobAxialForSTRcheckAxial"
                        UseMobAxialForSTRcheckAxial = CBool(xMain.InnerText)
                    Case Is = "IncludePileWeight"
                        ' Current files store an integer mode. When CInt fails, for example on the
                        ' text "True", the text is read as a Boolean: True maps to 2 and False
                        ' leaves the field unchanged.
                        Try
                            IncludePileWeight = CInt(xMain.InnerText)
                        Catch ex As Exception
                            If CBool(xMain.InnerText) Then
                                IncludePileWeight = 2
                            End If
                        End Try

                    Case Is = "CPT_fsSideMethod"
                        CPT_fsSideMethod = CInt(xMain.InnerText)
                    Case Is = "CPT_fs_PercentToUpper"
                        CPT_fs_PercentToUpper = CDbl(xMain.InnerText)
                    Case Is = "CPT_EstTipProperties"
                        CPT_EstTipProperties = CBool(xMain.InnerText)
                    Case Is = "CPT_TipMethod"
                        CPT_TipMethod = CInt(xMain.InnerText)
                    Case Is = "CPT_TipSearchMethod"
                        CPT_TipSearchMethod = CInt(xMain.InnerText)
                    Case Is = "CPT_SearchD_aboveTip"
                        CPT_SearchD_aboveTip = CDbl(xMain.InnerText)
                    Case Is = "CPT_SearchD_belowTip"
                        CPT_SearchD_belowTip = CDbl(xMain.InnerText)
                    Case Is = "CPT_TipUseGeometricAverage"
                        CPT_TipUseGeometricAverage = CBool(xMain.InnerText)
                    Case Is = "DisturbanceMethodHelical_Clays"
                        DistrubanceMethodHelical_Clays = CInt(xMain.InnerText)
                    Case Is = "PileTestingMethod"
                        PileTestingMethod = CInt(xMain.InnerText)
                    Case Is = "PercentTestedPiles"
                        PercentTestedPiles = CDbl(xMain.InnerText)
                    Case Is = "UseMaximumUpliftQultAsPercentageOfSVE"
                        UseMaximumUpliftQultAsPercentageOfSVE = CBool(xMain.InnerText)
                    Case Is = "PercentMaxUpliftSVE"
                        PercentMaxUpliftSVE = CDbl(xMain.InnerText)
                    ' RiskSettings and DownDragSettings are read into their existing instances,
                    ' which are not reset before reading.
                    Case Is = "PileRiskRating"
                        RiskSettings.ReadFromXML(xMain.ChildNodes)
                    Case Is = "SettlementAnalysisCurves"
                        SettlementAnalysisCurves = CInt(xMain.InnerText)
                    Case Is = "LimitShaftResistanceMode"
                        LimitShaftResistanceMode = CInt(xMain.InnerText)
                    Case Is = "DownDragAnalysisSettings"
                        DownDragSettings.ReadFromXML(xMain.ChildNodes)
                    Case Is = "UpliftConeMethod"
                        UpliftConeMethod = CInt(xMain.InnerText)
                    Case Is = "UpliftDiameterMethod"
                        UpliftDiameterMethod = CInt(xMain.InnerText)
                    Case Is = "UpliftDiameterLimit"
                        UpliftDiameterLimit = CDbl(xMain.InnerText)
                    Case Is = "UseTexasDOTcone"
                        UseTexasDOTcone = CBool(xMain.InnerText)
                    Case Is = "TXdotMethod"
                        TXdotMethod = CInt(xMain.InnerText)
                    Case Is = "ForceHardShale"
                        ForceHardShale = CBool(xMain.InnerText)
                    Case Is = "SalmanUseRockQU"
                        SalmanUseRockQU = CBool(xMain.InnerText)
                    Case Is = "SalmanDontLimitTCPto2INCH"
                        SalmanDontLimitTCPto2INCH = CBool(xMain.InnerText)
                    Case Is = "TimberPilesUseCMI"
                        TimberPilesUseCMI = CBool(xMain.InnerText)
                    Case Is = "TorqueMethod"
                        TorqueMethod = CInt(xMain.InnerText)
                    Case Is = "TorqueMethodKt_CapacityMode"
                        TorqueMethodKt_CapacityMode = CInt(xMain.InnerText)
                    Case Is = "DCP_Method"
                        DCP_Method = CInt(xMain.InnerText)

                    Case Is = "PlugAnalysisMethod"
                        PlugAnalysisMethod = CInt(xMain.InnerText)
                    Case Is = "PlugDepthMode"
                        PlugDepthMode = CInt(xMain.InnerText)
                    Case Is = "PlugDepthUser"
                        PlugDepthUser = CDbl(xMain.InnerText)
                    Case Is = "PlugKfactor"
                        PlugKfactor = CDbl(xMain.InnerText)

                    Case Is = "IgnoreCPTsoilStrengths"
                        IgnoreCPTsoilStrengths = CBool(xMain.InnerText)
                    Case Is = "NorlandAdjustmentMethod"
                        NorlandAdjustmentMethod = CInt(xMain.InnerText)
                    Case Is = "FDOT_LimeStoneMethod"
                        FDOT_LimeStoneMethod = CInt(xMain.InnerText)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Adds two rows per shaft segment in H.Li, starting at i + 1 and leaving i on the last row
        ''' written. The caller must therefore have reserved 2 × H.Li.Count rows. The first row
        ''' shows the segment range Li to Lf, rounded to two decimals, for example "0-12.35" plus
        ''' the length unit and summary item 0, with the section name. The second row shows summary
        ''' items 2 and 3. An empty H.Li adds nothing.
        ''' </summary>
        Public Sub UpateSectionInfoNonHelical(ByRef MyN As Integer, ByRef S(,) As String, ByRef i As Integer, ByRef H As Helical_Pile)
            For k0 As Integer = 1 To H.Li.Count

                i += 1
                Dim tmpLi As Single = Math.Round(H.Li(k0 - 1).Li, 2)
                Dim tmpLf As Single = Math.Round(H.Li(k0 - 1).Lf, 2)
                S(0, i) = tmpLi & "-" & tmpLf & GeneralInfo.UnitL & " " & NonHelicalSections(H.Li(k0 - 1).NonHelicalIndex).quickSummary(0)
                S(1, i) = NonHelicalSections(H.Li(k0 - 1).NonHelicalIndex).Name
                i += 1
                S(0, i) = NonHelicalSections(H.Li(k0 - 1).NonHelicalIndex).quickSummary(2)
                S(1, i) = NonHelicalSections(H.Li(k0 - 1).NonHelicalIndex).quickSummary(3)
            Next
        End Sub
        ''' <summary>
        ''' Runs only when settlement analysis is on. It looks for a non-rock soil (SoilType other
        ''' than 5) whose Model is not 1, the exponential model. If it finds one and the user
        ''' agrees, every non-rock soil is switched to Model 1. The shared flags AskElasticityNL and
        ''' AskElasticityAsked control whether the prompt appears again.
        ''' </summary>
        Public Sub IntegrityTestSoilForPY(ByRef SL As List(Of Soil))
            If PerformSettlementAnalysis = True Then
                Dim mReturnCohesive As Boolean
                'check if all non-rock soils use the non-linear elasticity model.
                For j As Integer = 1 To SL.Count - 1
                    If SL(j).SoilType <> 5 Then 'not rock
                        If SL(j).Model <> 1 Then ' not using the exponential soil model
                            mReturnCohesive = True
                            Exit For
                        End If
                    End If
                Next
                If mReturnCohesive = True Then
                    ' The prompt appears only while AskElasticityNL is True. Answering No to the
                    ' second question sets it False, which suppresses the prompt in every later
                    ' call.
                    If AskElasticityNL = True Then
                        If AskElasticityAsked = False Or (AskElasticityAsked = True And AskElasticityNL = True) Then
                            If MsgBox("Certain soil types that are not rock use a linear elasticicity soil model. With the exception of soft clays, such a model typically does not produce realistic P-Y response. Would you like to change all such soils to the exponential soil model?", MsgBoxStyle.YesNo, "DeepEX: Warning") = MsgBoxResult.Yes Then
                                For j As Integer = 1 To SL.Count - 1
                                    If SL(j).SoilType <> 5 Then 'not rock
                                        SL(j).Model = 1
                                    End If
                                Next
                            End If
                            AskElasticityAsked = True
                            If MsgBox("Would you like to show this warning again?", MsgBoxStyle.YesNo, "DeepEX: Warning") = MsgBoxResult.Yes Then
                                AskElasticityNL = True
                            Else
                                AskElasticityNL = False
                            End If
                        End If
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' Returns True when H already holds what RecommendedNHmethods suggests for this pile. The
        ''' bearing formulation, shaft method and adhesion mode are always compared. OCR estimation,
        ''' the SPT friction code and DFRC are compared only when the recommendation sets them, for
        ''' example DFRC against 66 for a driven pile. Since RecommendedNHmethods writes DFRP on
        ''' this object, even this check can change DFRP.
        ''' </summary>
        Public Function RecommendedNHmethodsAreSame(ByRef H As Helical_Analysis_Settings, ByRef IsHelicalB As Boolean, ByRef MyPileInstallMethod As Integer) As Boolean


            Dim MyAns As Boolean = True
            Dim BCform As Integer
            Dim Cmethod As Integer
            Dim SHmethod As Integer
            Dim SPT_EQ As Integer
            Dim OptEstimateOCRKoSPT As Boolean
            Dim DFRconc As Double
            RecommendedNHmethods(BCform, Cmethod, SHmethod, SPT_EQ, OptEstimateOCRKoSPT, DFRconc, IsHelicalB, MyPileInstallMethod)

            If BCform <> H.BearingCapacityFormulation Then MyAns = False
            If SHmethod <> H.Shaft_Friction_Method Then MyAns = False
            If Cmethod <> H.MyTB.Adhesion_Mode Then MyAns = False
            If OptEstimateOCRKoSPT = True Then
                If H.Soil_EstimateOCR_FromSPT = False Then MyAns = False
            End If
            If SPT_EQ >= 0 Then
                If H.SoilFrictionFromSPT <> SPT_EQ Then MyAns = False
            End If
            If DFRconc > 0 Then
                If H.DFRC <> DFRconc Then MyAns = False
            End If
            Return MyAns
        End Function

        ''' <summary>
        ''' Writes the recommendation into H. The optional parts are applied only when set: the SPT
        ''' code when it is 0 or more, OCR estimation only to turn it on, and DFRC when it is above
        ''' 0. For an install method the Select does not list, the zeroed locals give H
        ''' BearingCAPFORM_General, adhesion mode 0 and Friction_Method_Ko.
        ''' </summary>
        Public Sub ApplyRecommendedNHmethods(ByRef H As Helical_Analysis_Settings, ByRef IsHelicalB As Boolean, ByRef MyPileInstallMethod As Integer)
            Dim BCform As Integer
            Dim Cmethod As Integer
            Dim SHmethod As Integer
            Dim OptEstimateOCRKoSPT As Boolean
            Dim SPT_EQ As Integer
            Dim DFRconc As Double
            RecommendedNHmethods(BCform, Cmethod, SHmethod, SPT_EQ, OptEstimateOCRKoSPT, DFRconc, IsHelicalB, MyPileInstallMethod)
            H.BearingCapacityFormulation = BCform
            H.Shaft_Friction_Method = SHmethod
            H.MyTB.Adhesion_Mode = Cmethod
            If SPT_EQ >= 0 Then H.SoilFrictionFromSPT = SPT_EQ
            If OptEstimateOCRKoSPT = True Then H.Soil_EstimateOCR_FromSPT = True
            If DFRconc > 0 Then H.DFRC = DFRconc
        End Sub

        ''' <summary>
        ''' Fills the ByRef outputs from the pile kind. SPT_EQ and DFRconc start at -1 to mean
        ''' "leave unchanged". OptEstimateOCRKoSPT is set only for drilled piles, so the callers'
        ''' False locals mean "leave unchanged" everywhere else. Each recognised non-helical method
        ''' also writes DFRP = 66 on this object, not on the caller's settings.
        ''' </summary>
        Public Sub RecommendedNHmethods(ByRef BCform As Integer, ByRef Cmethod As Integer, ByRef SHmethod As Integer, ByRef SPT_EQ As Integer, ByRef OptEstimateOCRKoSPT As Boolean, ByRef DFRconc As Double, ByRef IsHelicalB As Boolean, ByRef MyPileInstallMethod As Integer)
            SPT_EQ = -1 'does not set anything
            DFRconc = -1.0 'does not set anything
            If IsHelicalB = False Then
                Select Case MyPileInstallMethod
                    Case 2 'driven
                        BCform = BearingCAPFORM_AAHSTO_DRIVEN_Norlund
                        Cmethod = 5
                        SHmethod = Friction_Method_AASHTO_Norlund
                        DFRconc = 66.0
                        DFRP = 66.0
                    ' Drilled piles are the only case that also recommends an SPT friction
                    ' correlation and OCR estimation from SPT.
                    Case 1 'drilled
                        BCform = BearingCAPFORM_FHWA_GEC10_DRILLED
                        Cmethod = 4 'categorical FHWA drilled piles
                        SHmethod = Friction_Method_FHWA_GEC10
                        SPT_EQ = SoilFrictionSPT_Kullhawy_Chen2007 'categorical FHWA drilled piles
                        OptEstimateOCRKoSPT = True
                        DFRconc = 100.0
                        DFRP = 66.0
                    Case 5 'CFA
                        BCform = BearingCAPFORM_FHWA_GEC8_CFA
                        Cmethod = 3
                        SHmethod = Friction_Method_FHWA8_CFA_N60
                        DFRconc = 100.0
                        DFRP = 66.0
                    Case 6 'drilled-in displacement
                        BCform = BearingCAPFORM_FHWA_GEC8_CFA
                        Cmethod = 3
                        SHmethod = Friction_Method_FHWA8_DrilledInDisplacement
                        DFRconc = 100.0
                        DFRP = 66.0
                    Case 3 'caisson
                        BCform = BearingCAPFORM_FHWA_GEC10_DRILLED
                        Cmethod = 4
                        SHmethod = Friction_Method_FHWA_GEC10
                        DFRconc = 100.0
                        DFRP = 66.0
                    Case 4 'micropile
                        BCform = BearingCAPFORM_FHWA_GEC10_DRILLED
                        Cmethod = 4
                        SHmethod = Friction_Method_FHWA_GEC10
                        DFRconc = 100.0
                        DFRP = 66.0
                End Select
            Else
                BCform = BearingCAPFORM_General
                Cmethod = 0
                SHmethod = Friction_Method_MitchClement
            End If
        End Sub

        ''' <summary>
        ''' Forwards to LateralAssume, which must already exist, and replaces its multiplier profile
        ''' with a uniform one.
        ''' </summary>
        Public Sub SetPYMult(ByRef Puser As Double, ByRef Yuser As Double, ByRef MyDepth As Double)
            LateralAssume.SetPYMult(Puser, Yuser, MyDepth)
        End Sub

        ''' <summary>
        ''' Builds the stage's assumption summary as S(column, row): column 0 holds labels and
        ''' column 1 holds values. It first counts the rows in LineNumbers, sizes S with ReDim, then
        ''' fills it row by row, with i starting at -1. Every branch that writes a row below needs a
        ''' matching increment here; an uncounted row would index past S's upper bound.
        ''' </summary>
        Public Sub Generate_AssumptionsQuickTable(ByRef S(,) As String, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyFont As System.Drawing.Font, ByRef MyPil As MOD_PileClass.Pile)
            Dim tmpS As String
            Dim tmpDrain As String
            Dim i As Integer
            Dim ASbr As New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            i = -1
            Dim LineNumbers As Integer = -1
            ' Eight rows are always written: the two code rows, unbraced length, drain state, tip
            ' resistance, bearing factors, the shaft/cylinder row and the shaft-friction row.
            LineNumbers = 8
            If DS.Stages(MyN).EQ_Use = True Then LineNumbers += 3

            ' Matches the friction block below: with soil bonds it writes one "Shaft method" row,
            ' otherwise two delta rows.
            If IncludeShaftFriction = True Then
                If UseSoilBonds = False Then
                    LineNumbers += 2
                Else
                    LineNumbers += 1
                End If
            End If
            If UseLimitingEffectiveStress = True Then
                LineNumbers += 1
            End If
            If SoilFrictionFromSPT > 0 Then
                LineNumbers += 1
            End If
            If Soil_EstimateSu_FromSPT Then LineNumbers += 1
            If Soil_EstimateE_FromSPT And PerformSettlementAnalysis Then LineNumbers += 1
            If PileTestingMethod > 1 Then LineNumbers += 1

            If DS.CPTindex >= 0 Then
                If Project3D.CPTlogs IsNot Nothing Then LineNumbers += 1
            End If


            ' GEOTECwithS means a risk method drives the geotechnical factors. GEOTECredundancy
            ' suppresses the plain FS rows. Either the stage's own risk method without a soil
            ' code, or EC7 resistance factors, sets GEOTECredundancy.
            Dim GEOTECredundancy As Boolean = 0
            Dim GEOTECwithS As Boolean = 0
            If DS.Stages(MyN).SoilCode_Use = False Then
                If DS.Stages(MyN).HelicalSettings.RiskSettings.RiskMethod > 0 Then
                    GEOTECredundancy = 1
                End If
            End If
            If DS.Stages(MyN).HelicalSettings.RiskSettings.RiskMethod > 0 Then GEOTECwithS = 1
            If DS.Stages(MyN).SoilCodesUseRisk(DS) = True Then GEOTECwithS = 1 'this overrides the above
            Dim UsesEC7 As Boolean = UsesEC7pileRfactors(MyN, DS, MyPil.MyPile.PileInstallMethod, Me)
            ' A risk-based stage never shows EC7 factor rows, even when UsesEC7pileRfactors
            ' returned True.
            If GEOTECwithS Then UsesEC7 = False
            If UsesEC7 Then
                GEOTECredundancy = 1
                LineNumbers += 4
            End If
            ' Two rows for "FS bearing" and "FS shaft".
            If GEOTECredundancy = 0 Then
                LineNumbers += 2
            End If
            ' Three rows cover the risk method, average risk rating and geotechnical factor
            ' written near the end. Another ten are reserved for the same risk-based case.
            If GEOTECwithS Then
                LineNumbers += 3
            End If
            If GEOTECwithS Then
                LineNumbers += 10
            End If
            If DS.Stages(MyN).Water.Mode = 4 Then LineNumbers += 1
            If DS.Stages(MyN).HelicalSettings.PileSTRcode >= 0 Then LineNumbers += 1
            ' Four rows come from the section summary that always prints. The extra increments
            ' match the optional casing, RC, mechanical connection, grout and protection rows in
            ' UpdateSectionInfoHelical.
            If MyPil.MyPile.IsHelical = True Then
                LineNumbers += 4
                If ExamineDesignLife = True Then
                    LineNumbers += 1
                    If CorrosionApproach = 2 Then LineNumbers += 1
                End If

                If MyPil.MyPile.ShaftIsGrouted Then LineNumbers += 1
                If MyPil.MyPile.UseProtection = True Then LineNumbers += 1
                If HelicalAnchors(MyPil.MyPile.Index).HasExternalPipe = True Then LineNumbers += 1
                If HelicalAnchors(MyPil.MyPile.Index).HasExternalRC = True Then LineNumbers += 1
                If HelicalAnchors(MyPil.MyPile.Index).HasMechanicalConnection = True Then LineNumbers += 1
                LineNumbers += 1
                ' Mirrors the torque rows written later, which appear only for TorqueMethod above
                ' 0, or for the Kt method with capacity mode 1.
                If DS.PerformTorqueAnalysis = True Then
                    If TorqueMethod > 0 Then
                        LineNumbers += 1
                    ElseIf TorqueMethod = TorqueMethod_Kt And TorqueMethodKt_CapacityMode = 1 Then
                        LineNumbers += 1
                    End If
                ElseIf TorqueMethodKt_CapacityMode = 1 Then
                    LineNumbers += 1
                End If
            Else
                ' Non-helical piles write no helical rows; instead UpateSectionInfoNonHelical adds
                ' two rows per shaft segment.
                LineNumbers += -1
                LineNumbers += 2 * MyPil.MyPile.Li.Count
            End If
            If UseMaximumUpliftQultAsPercentageOfSVE Then LineNumbers += 1

            LineNumbers += 1
            LineNumbers += 1

            If DS.Stages(0).HelicalSettings.PerformDepthAnalysis Then LineNumbers += 1

            If DS.Stages(MyN).HelicalSettings.PerformSettlementAnalysis Then
                LineNumbers += 1
                If MyPil.MyPile.IsHelical = True AndAlso MyPil.MyPile.ShaftIsGrouted = True AndAlso HelicalAnchors(MyPil.MyPile.Index).SectionType <> 1 Then LineNumbers += 1

                If DS.Stages(MyN).HelicalSettings.SettlementAnalysisCurves > 0 Then
                    LineNumbers += 1
                End If
            End If

            If DS.Stages(MyN).HelicalSettings.DownDragSettings.ANALYSIS_TYPE > 0 Then LineNumbers += 1

            If DS.Stages(MyN).HelicalSettings.ConsiderDisturbanceEffects Then
                If PlateInstallationDisturb IsNot Nothing Then
                    LineNumbers += 1
                    If DS.Stages(MyN).HelicalSettings.PerformSettlementAnalysis Then LineNumbers += 1
                End If
            End If

            If DS.Stages(MyN).HelicalSettings.ConsiderCustomTipResponse Then
                LineNumbers += 1
                If DS.Stages(MyN).HelicalSettings.PerformSettlementAnalysis Then LineNumbers += 1
            End If

            ' Only for GeneralType 0 driven piles (install method 2) whose plug condition is 2,
            ' the calculated case that gets a "Plug analysis" row.
            If MyPil.MyPile.GeneralType = 0 And MyPil.MyPile.PileInstallMethod = 2 Then If MyPil.MyPile.PileTipPlugCondition = 2 Then LineNumbers += 1
            LineNumbers += 1
            If UseShaftDisturbanceFactor = True Then LineNumbers += 1
            If Not BearingCapEquation = BearingEq_SPT And Not BearingCapEquation = BearingEQ_TexasCone Then LineNumbers += 1

            If IncludePileWeight > 0 Then LineNumbers += 1
            If Use_AdditionalMultipliersOnShaft And IncludeShaftFriction = True Then LineNumbers += 2 'adds two line for additional multipliers
            If LimitShaftResistanceMode > 0 Then LineNumbers += 1
            If DistrubanceMethodHelical_Clays >= 0 Then LineNumbers += 1
            ' The Try keeps a bad SPT index from stopping the table: the row is simply not
            ' counted. The fill code below uses the same guard.
            If UseTexasDOTcone Then
                If DS.SPTindex >= 0 Then
                    Try
                        If Project3D.SPT_Records(DS.SPTindex).IsTexasCone Then LineNumbers += 1
                    Catch ex As Exception

                    End Try
                End If
            End If
            If DCP_Method > 0 Then
                If DS.DCP_Index >= 0 Then
                    Try
                        If Project3D.DCP_Records.Count >= DS.DCP_Index Then LineNumbers += 1
                    Catch ex As Exception

                    End Try
                End If
            End If

            Dim FoundLateral As Boolean = False
            ' Lateral rows are counted when the section runs any lateral analysis and either this
            ' stage runs one or its analysis type is pushover.
            If DS.LateralAnalysisToBePerformed() AndAlso (DS.LateralAnalysisToBePerformed(MyN) Or DS.Stages(MyN).HelicalSettings.LateralAssume.AnalysisType = LateralPileAnalysisAssumptions.AnalysisType_PushOver) Then
                LineNumbers += 4

                FoundLateral = True
                If DS.Stages(MyN).HelicalSettings.LateralAssume.UsePYmultipliers Then LineNumbers += 1 'adds one line
                If MyPil.MyLoads.TotalLoadXmax(MyN) <> 0 Or MyPil.MyLoads.TotalLoadXmin(MyN) <> 0 Then LineNumbers += 1
            End If

            ' ReDim gives upper bounds 1 and LineNumbers, so rows 0 to LineNumbers exist.
            ReDim S(1, LineNumbers)

            If MyPil.MyPile.IsHelical = False Then
                i += 1
                S(0, i) = "Pile type"
                tmpS = "General pile"
                ' Any install method not listed keeps "General pile". Drilled-in displacement
                ' piles with PileTypeDD above 0 use the text from
                ' Helical_Pile.GetDrilledInDescription.
                Select Case MyPil.MyPile.PileInstallMethod
                    Case 3
                        tmpS = "Caisson"
                    Case 5
                        tmpS = "CFA"
                    Case 1
                        tmpS = "Drilled"
                    Case 2
                        tmpS = "Driven"
                    Case 4
                        tmpS = "Micropile"
                    Case 6
                        tmpS = "Drill-In-Disp."
                        If MyPil.MyPile.PileTypeDD > 0 Then
                            tmpS = Helical_Pile.GetDrilledInDescription(MyPil.MyPile.PileTypeDD)
                        End If
                End Select
                S(1, i) = tmpS
            End If
            If DS.Stages(MyN).Water.Mode = 4 Then
                i += 1
                S(0, i) = "Water pressures"
                S(1, i) = "User defined"
            End If
            If DS.Stages(MyN).HelicalSettings.PileSTRcode >= 0 Then
                i += 1
                S(0, i) = "Pile STR code"
                S(1, i) = PileSTRCodes(DS.Stages(MyN).HelicalSettings.PileSTRcode).Decribe
            End If

            ' Depth settings always come from stage 0. For example, MaxDepth 20 and DeltaDepth 1
            ' print as "Max 20" plus the unit, "/1" plus the unit.
            If DS.Stages(0).HelicalSettings.PerformDepthAnalysis Then

                i += 1
                S(0, i) = "Depth investigation"
                S(1, i) = "Max " & Math.Round(DS.Stages(0).HelicalSettings.MaxDepth, 3) & GeneralInfo.UnitL & "/" & Math.Round(DS.Stages(0).HelicalSettings.DeltaDepth, 3) & GeneralInfo.UnitL
            End If
            ' With the defaults RM 4, EXP 1 and Aeffect 100, the value reads "Soil E, rM= 4, Aeff=
            ' 100%". The mS part appears only when EXP differs from 1.
            If DS.Stages(MyN).HelicalSettings.PerformSettlementAnalysis Then
                i += 1
                S(0, i) = "Pile settlements P-y"
                S(1, i) = "Soil E, rM= " & Math.Round(DS.Stages(MyN).HelicalSettings.Settlement_Shaft_RM, 3)
                If DS.Stages(MyN).HelicalSettings.Settlement_Shaft_EXP <> 1.0 Then S(1, i) = S(1, i) & ", mS= " & Math.Round(DS.Stages(MyN).HelicalSettings.Settlement_Shaft_EXP, 3)
                If DS.Stages(MyN).HelicalSettings.Settlement_Aeffect <> 1.0 Then S(1, i) = S(1, i) & ", Aeff= " & Math.Round(DS.Stages(MyN).HelicalSettings.Settlement_Aeffect, 1) & "%"
                If DS.Stages(MyN).HelicalSettings.ConsiderDisturbanceEffects Then
                    If PlateInstallationDisturb IsNot Nothing Then
                        i += 1
                        S(0, i) = "PL install E factors"
                        S(1, i) = PlateInstallationDisturb.Return_String_Elastic
                    End If
                End If
                If DS.Stages(MyN).HelicalSettings.SettlementAnalysisCurves > 0 Then
                    i += 1
                    S(0, i) = "Pile settlements FHWA-99"

                    Select Case DS.Stages(MyN).HelicalSettings.SettlementAnalysisCurves
                        Case 1
                            S(1, i) = "O'Neil-Reese, Rollins, ADOT"
                    End Select
                End If
            End If


            If DS.Stages(MyN).HelicalSettings.ConsiderCustomTipResponse Then 'uses curve to predict settlement response
                i += 1


                S(0, i) = "Base resist x"
                S(1, i) = Math.Round(DS.Stages(MyN).HelicalSettings.mTipBaseResistance, 3)
                If DS.Stages(MyN).HelicalSettings.PerformSettlementAnalysis Then
                    i += 1
                    S(0, i) = "Base stiffness x"
                    S(1, i) = Math.Round(DS.Stages(MyN).HelicalSettings.mTipElasticResponse, 3)
                End If

            End If
            If DS.Stages(MyN).HelicalSettings.DownDragSettings.ANALYSIS_TYPE > 0 Then
                i += 1
                S(0, i) = "Downdrag Neutral Zone"
                Select Case DS.Stages(MyN).HelicalSettings.DownDragSettings.ANALYSIS_TYPE
                    Case 1
                        Select Case DS.Stages(MyN).HelicalSettings.DownDragSettings.NeutralZoneDefinition
                            Case 1
                                S(1, i) = "@Depth= " & Math.Round(DS.Stages(MyN).HelicalSettings.DownDragSettings.Depth, 3) & DS.ProjectInfo.UnitL
                            Case 0
                                S(1, i) = "@EL= " & Math.Round(DS.Stages(MyN).HelicalSettings.DownDragSettings.EL, 3) & DS.ProjectInfo.UnitL
                            Case 2
                                S(1, i) = "Unified method"
                        End Select
                    Case 2
                        S(1, i) = "Unified (Fellenius)"

                End Select


            End If

            ' The label carries the allowable ratio "a=": the stage's FS_TiebackSTR when its user
            ' override is on, otherwise MyTB.AllSTR (0.5 by default). When LangNumber is 1, the
            ' localised label replaces the whole label, including that ratio.
            i += 1
            S(0, i) = "Steel Code:"
            If DS.Stages(MyN).Use_UserTiebackSTRFS Then
                S(0, i) &= " a= " & Math.Round(DS.Stages(MyN).FS_TiebackSTR, 3)
            Else
                S(0, i) &= " a= " & Math.Round(DS.Stages(MyN).HelicalSettings.MyTB.AllSTR, 3)
            End If
            If LangNumber = 1 Then S(0, i) = "Codice Acciaio:"

            ' A missing steel code does not stop the table; the value becomes "Not found", or
            ' "N/A" when LangNumber is 1.
            Try
                S(1, i) = SteelCodes(DS.MySteelCode).Name
                If DS.DoNotPerformStructuralDesign Then
                    S(1, i) &= " (NO structural Design)"
                End If
            Catch ex As Exception
                S(1, i) = "Not found"
                If LangNumber = 1 Then S(1, i) = "N/A"
            End Try

            If (SteelCodes(DS.SteelCodeIndex).IsLRFD Or SteelCodes(DS.SteelCodeIndex).IsEC3code) AndAlso (DS.Stages(MyN).FS_STR_Wall > 1.0 And DS.Stages(MyN).UseWallFS = True) Then S(1, i) = S(1, i) & "/ FS= " & Math.Round(DS.Stages(MyN).FS_STR_Wall, 3)
            i += 1
            S(0, i) = "Concrete Code:"
            If LangNumber = 1 Then S(0, i) = "Codice CA:"
            Try
                S(1, i) = ConcreteCodes(DS.ConcCodeIndex).Name
                Dim mRF As Double = 1.0
                Dim UsesBar As Boolean = False
                ' WallSafetyFactorUsed returns the factor and sets UsesBar through its ByRef
                ' argument. The factor is appended only when it exceeds 1 and UsesBar is True.
                mRF = DS.WallSafetyFactorUsed(MyN, UsesBar)
                If mRF > 1.0 And UsesBar = True Then S(1, i) = S(1, i) & "/" & Math.Round(mRF, 3)
                If DS.DoNotPerformStructuralDesign Then
                    S(1, i) = S(1, i) & " (NO Wall Design)"
                End If
            Catch ex As Exception
                S(1, i) = "Not found"
            End Try

            ' Non-helical piles get a timber code row with the same "a=" rule as the steel row.
            ' The wall FS is appended only for non-service timber codes.
            If MyPil.MyPile.IsHelical = False Then
                i += 1
                S(0, i) = "Timber Code:"
                If DS.Stages(MyN).Use_UserTiebackSTRFS Then
                    S(0, i) &= " a= " & Math.Round(DS.Stages(MyN).FS_TiebackSTR, 3)
                Else
                    S(0, i) &= " a= " & Math.Round(DS.Stages(MyN).HelicalSettings.MyTB.AllSTR, 3)
                End If
                S(1, i) = TimberCodes(DS.TimberCodeIndex).Name
                If TimberCodes(DS.TimberCodeIndex).IsService = False Then
                    If DS.Stages(MyN).FS_STR_Wall > 1.0 And DS.Stages(MyN).UseWallFS = True Then
                        S(1, i) = S(1, i) & "/ FS= " & Math.Round(DS.Stages(MyN).FS_STR_Wall, 3)
                    End If
                End If


            End If

            If PileTestingMethod > 1 Then
                i += 1
                S(0, i) = "Pile testing"
                S(1, i) = ReturnTestingDescribe() & " " & ReturnTestingPercentDescribe()
            End If
            i += 1
            S(0, i) = "Ubraced length"
            ' Custom unbraced lengths print LuV and the unit; otherwise "N/A". A "+" and the
            ' factor kUnbraced follow in either case.
            If MyPil.MyPile.UseCustomUnbraced = True Then
                S(1, i) = Math.Round(MyPil.MyPile.LuV, 3) & " " & DS.ProjectInfo.UnitL & "+"
            Else
                S(1, i) = "N/A" & " +"
            End If
            S(1, i) &= ", k= " & Math.Round(MyPil.MyPile.kUnbraced, 3)
            i += 1
            ' UndrainedAnalysis 0 is drained, 1 undrained and 2 default. Any other value leaves
            ' tmpDrain unassigned, which prints as an empty string.
            Select Case DS.Stages(MyN).UndrainedAnalysis
                Case 0
                    tmpDrain = "Drained"
                    If LangNumber = 1 Then tmpDrain = "Drenato"
                Case 1
                    tmpDrain = "Undrained"
                    If LangNumber = 1 Then tmpDrain = "Non drenato"
                Case 2
                    tmpDrain = "Default"
            End Select
            S(0, i) = "Drain State Clays"
            If LangNumber = 1 Then S(0, i) = "Cond. Argille"
            S(1, i) = tmpDrain
            If DS.Stages(MyN).EQ_Use Then
                i += 1
                S(0, i) = "EQ. Ax (g)="
                If LangNumber = 1 Then S(0, i) = "Sisma Ax(g)="
                S(1, i) = Math.Round(DS.Stages(MyN).EQ_ax, 3)
                i += 1
                S(0, i) = "EQ. Ay (g)="
                If LangNumber = 1 Then S(0, i) = "Sisma Ax(y)="
                S(1, i) = Math.Round(DS.Stages(MyN).EQ_ay, 3)
                i += 1
                S(0, i) = "EQ. Az (g) +Up = "
                If LangNumber = 1 Then S(0, i) = "Sisma Az(g) +Su="
                S(1, i) = Math.Round(DS.Stages(MyN).EQ_az, 3)
            End If
            i += 1
            S(0, i) = "Pile tip resistance"
            ' The plug wording depends on the pile. GeneralType 0 driven piles show the plug
            ' condition: 0 unplugged, 1 plugged, 2 "plug calc". Every other pile shows
            ' "(plugged)".
            If IncludeTipResistance = True Then
                S(1, i) = "Included"
                Select Case MyPil.MyPile.GeneralType
                    Case 0
                        If MyPil.MyPile.PileInstallMethod = 2 Then
                            Select Case MyPil.MyPile.PileTipPlugCondition
                                Case 0
                                    S(1, i) &= " (unplugged)"
                                Case 1
                                    S(1, i) &= " (plugged)"
                                Case 2
                                    S(1, i) &= " (plug calc)"
                            End Select
                        Else
                            S(1, i) &= " (plugged)"
                        End If
                    Case Else
                        S(1, i) &= " (plugged)"
                End Select
            Else
                S(1, i) = "Ignored"
            End If
            If MyPil.MyPile.GeneralType = 0 And MyPil.MyPile.PileInstallMethod = 2 Then
                If MyPil.MyPile.PileTipPlugCondition = 2 Then
                    i += 1
                    S(0, i) = "Plug analysis"
                    Select Case PlugAnalysisMethod
                        Case PlugAnalysis_GermanCode
                            S(1, i) = "German practice 2019"
                        Case PlugAnalysis_MostCritical
                            S(1, i) = "min(plug,qU.plug)"
                        Case PlugAnalysis_German_Lueking2012
                            S(1, i) = "German 2012 (large diam)"
                    End Select
                End If
            End If

            i += 1
            S(0, i) = "Bearing factors"
            ' Most cases replace the value text. EC7 appends to an unset cell, which behaves as an
            ' empty string in concatenation. Missing SPT, Texas cone, DCP or CPT records show "NO
            ' RECORD" instead of throwing.
            Select Case BearingCapEquation
                Case BearingEq_Vesic
                    S(1, i) = "Vesic-1974"
                Case BearingEq_MeyerhoffHansen
                    S(1, i) = "Meyerhof/Hansen"
                Case BearingEq_SPT
                    S(1, i) = "SPT: "
                    Try
                        S(1, i) &= Project3D.SPT_Records(DS.SPTindex).Name
                    Catch ex As Exception
                        S(1, i) &= " NO RECORD"
                    End Try

                Case BearingEq_EC7
                    S(1, i) &= "EC7"
                Case BearingEQ_TexasCone
                    S(1, i) = "Texas Cone "
                    Try
                        If Project3D.SPT_Records(DS.SPTindex).IsTexasCone Then
                            S(1, i) &= Project3D.SPT_Records(DS.SPTindex).Name
                            Select Case TXdotMethod
                                Case TexasConeMethod_TXDOT
                                    S(1, i) &= " (TXDOT)"
                                Case TexasConeMethod_Salman_2021
                                    S(1, i) = S(1, i) & " (Salman 21)"
                                Case TexasConeMethod_Salman_2024
                                    S(1, i) = S(1, i) & " (Salman 24)"
                            End Select
                        Else
                            S(1, i) &= " NO RECORD"
                        End If
                    Catch ex As Exception
                        S(1, i) &= " NO RECORD"
                    End Try

                Case BearingEQ_DCP
                    S(1, i) = "DCP "
                    Try
                        S(1, i) &= Project3D.DCP_Records(DS.DCP_Index).Name
                    Catch ex As Exception
                        S(1, i) &= " NO RECORD"
                    End Try
                    Select Case DCP_Method
                        Case DCP_METHOD_TRM_DuctilePiles
                            S(1, i) &= " (TRM)"
                    End Select


                Case BearingEq_CPT
                    ' For CPT the label itself gains " CPT", and the value becomes the log name, a
                    ' colon, then the tip method text for codes 0 to 7.
                    S(0, i) &= " CPT"
                    Try
                        S(1, i) &= Project3D.CPTlogs(DS.CPTindex).Name
                    Catch ex As Exception
                        S(1, i) &= " NO RECORD"
                    End Try
                    tmpS = " "
                    Select Case CPT_TipMethod
                        Case 0

                            tmpS = "Est. soil"
                        Case 1
                            tmpS = "LPC (driven)"
                        Case 2
                            tmpS = "FHWA GEC8"
                        Case 3
                            tmpS = "EC7-2, App. D"
                        Case 4
                            tmpS = "LCPC 1982"
                        Case 5
                            tmpS = "Elsami-Felenius"
                        Case 6
                            tmpS = "TRM Ductile piles"
                        Case 7
                            tmpS = "GER Phale 2012"
                    End Select
                    S(1, i) &= ": " & tmpS

                Case BearingEQ_BrinchHansen
                    S(1, i) = "Brinch-Hansen"
                Case BearingEQ_Salman2024
                    S(1, i) = "Salman 24 (Qu, RQD, REC, MC)"
                Case BearingEQ_IS2911
                    S(1, i) = "IS 2911 (2010)"
                Case BearingEQ_RIL
                    S(1, i) = "RIL 230/07, 254/16"
            End Select

            ' Same condition as the counted row above. SPT and Texas cone factors carry no
            ' separate equation row.
            If Not BearingCapEquation = BearingEq_SPT And Not BearingCapEquation = BearingEQ_TexasCone Then
                i += 1
                S(0, i) = "Bearing equation"
                Select Case BearingCapacityFormulation
                    Case BearingCAPFORM_General
                        S(1, i) = "General: Nc c' + (Nq-1) s'v + Ng g D"
                    Case BearingCAPFORM_Helicap
                        S(1, i) = "Helicap: Nc c' + Nq s'v"
                    Case BearingCAPFORM_Helicap_CUSTOM
                        S(1, i) = "Helicap: Nc c' + Nq s'v (when " & GREEK_PHI & ">0)"
                    Case BearingCAPFORM_FHWA_GEC8_CFA
                        S(1, i) = "FHWA-GEC8, CFA: Nc c' + Nq s'v (for " & GREEK_PHI & ">0)"
                    Case BearingCAPFORM_FHWA_GEC10_DRILLED
                        S(1, i) = "FHWA-GEC10, Drilled: Nc c' + Nq s'v (for " & GREEK_PHI & ">0)"
                    Case BearingCAPFORM_AAHSTO_DRIVEN_Norlund
                        S(1, i) = "AASHTO Driven: Norlund Method Sands"
                    Case BearingCAPFORM_USERDEFINED
                        S(1, i) = "User defined from soil types (adv. tab)"
                    Case BearingCAPFORM_FHWA_1999_DRILLED
                        S(1, i) = "FHWA-99, Drilled: Nc c'+ Nq " & GREEK_SIGMA & "'v (" & GREEK_PHI & ">0)"
                    Case BearingCAPFORM_GENERAL_WITH_FACTORS
                        S(1, i) = "zCD zCS Nc c' + zQD zQS(Nq-1) s'v + 0.5 Ng g D"
                    Case BearingCAPFORM_IS2911_2010
                        S(1, i) = "IS 2911: Nc c' (or Su) + Nq s'v (when " & GREEK_PHI & ">0)"
                    Case BearingCAPFORM_RIL
                        S(1, i) = "RIL: Nc c' (or Su) + Nq s'v"
                    Case BearingCAPFORM_PERKO
                        S(1, i) = "Perko: Dc Sc Nc c' (or Su) + Dq Sq Nq s'v + 0.5 Dg Sg Ng g D"
                End Select
            End If
            ' Uses the same adhesion-mode texts as the shaft reduction row further down. In mode 2
            ' the constant shown depends on the unit system: one value for system 1, another for
            ' system 2, and the system-2 value scaled by the unit ratio for higher systems.
            If DistrubanceMethodHelical_Clays >= 0 Then
                i += 1
                S(0, i) = "Plate disturbance Su, " & GREEK_ALPHA
                S(1, i) = "1"
                Select Case MyTB.Adhesion_Mode
                    Case 0
                        S(1, i) = Math.Round(MyTB.aC1, 3) & ", c1<= " & Math.Round(MyTB.Clim1, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitS & ", " & Math.Round(MyTB.aC2, 3) & ", c2<= " & Math.Round(MyTB.Clim2, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitS
                    Case 1
                        S(1, i) = Math.Round(MyTB.aC1, 3) & ", c1<= " & Math.Round(MyTB.Cmult, 3)
                    Case 2
                        Dim tmpVal As Double = 1.12
                        If GeneralInfo.UnitSystem = 2 Then
                            tmpVal = 56.2
                        End If
                        If GeneralInfo.UnitSystem > 2 Then tmpVal = Math.Round(56.2 * UnitConvert(1).S / UnitConvert(GeneralInfo.UnitSystem - 1).S, Project3D.GeneralInfo.RoundF + 1)

                        S(1, i) = tmpVal & GeneralInfo.UnitS & "/(Su or c')"
                    Case 3
                        S(1, i) = "FHWA GEC8-CFA Piles"
                    Case 4
                        S(1, i) = "FHWA GEC10-Drilled Piles"
                    Case 12
                        S(1, i) = "FHWA 99-O'Neil-Reese Drilled piles"
                    Case 5
                        S(1, i) = "AASHTO 2012: Driven piles"
                    Case 8
                        S(1, i) = "Bowles 1997"
                    Case 10
                        S(1, i) = "Oneil-Reise 1987: Drilled piles"
                    Case 6
                        S(1, i) = "Randolph-Murphy 1985: Driven piles"
                    Case 7
                        S(1, i) = "Semple 1984: Driven offshore"
                    Case 9
                        S(1, i) = "Sladen 1992"
                    Case 11
                        S(1, i) = "USACE 1991"
                    Case 13
                        S(1, i) = "IS 2911 (2010)"
                End Select

            End If
            If UseMaximumUpliftQultAsPercentageOfSVE Then
                i += 1
                S(0, i) = "Max uplift pressure lim"
                ' PercentMaxUpliftSVE is a percentage; the default 75 prints as "75% " followed by
                ' the sigma symbol and ".veff".
                S(1, i) = Math.Round(PercentMaxUpliftSVE, 2) & "% " & GREEK_SIGMA & ".veff"
            End If

            If IncludePileWeight > 0 Then
                i += 1
                S(0, i) = "Pile weight"
                Select Case IncludePileWeight
                    Case 1
                        S(1, i) = "Comp. & Tension"
                    Case 2
                        S(1, i) = "Tension only"
                End Select
            End If
            If DS.Stages(MyN).HelicalSettings.ConsiderDisturbanceEffects Then
                If PlateInstallationDisturb IsNot Nothing Then
                    i += 1
                    S(0, i) = "Bearing disturb reduce"
                    S(1, i) = PlateInstallationDisturb.Return_String_Bearing
                End If
            End If
            ' The label depends on the pile: "Shaft resistance" for non-helical piles, "Cylinder
            ' method" for helical ones, or "Cylinder ignored" when IgnoreCylinderFailure is set.
            ' The value names the shaft friction method.
            i += 1
            S(0, i) = "Cylinder method"
            If MyPil.MyPile.IsHelical = False Then
                S(0, i) = "Shaft resistance"
            Else
                If IgnoreCylinderFailure Then S(0, i) = "Cylinder ignored"
            End If

            Select Case Shaft_Friction_Method
                Case Friction_Method_Ko
                    S(1, i) = "Ko"
                Case Friction_Method_MitchClement
                    S(1, i) = "Mitsch-Clemence"
                Case Friction_Method_FHWA8_CFA_N60
                    S(1, i) = "FHWA GEC8-CFA pile (N60)"
                Case Friction_Method_FHWA_GEC10
                    S(1, i) = "FHWA GEC10-Drilled pile"
                Case Friction_Method_AASHTO_Norlund
                    ' Only the AASHTO-Norlund method has variants. NorlandAdjustmentMethod picks
                    ' the text, and values outside 0 to 2 leave the value unset.
                    Select Case NorlandAdjustmentMethod
                        Case Norlund_Standard
                            S(1, i) = "AASHTO-Norlund Driven"
                        Case Norlund_LimitDelta
                            S(1, i) = "AASHTO-Norlund limit " & GREEK_DELTA
                        Case Norlund_DK_Adjusted
                            S(1, i) = "Modified Norlund (Exp. 26)"
                    End Select
                Case Friction_Method_FHWA8_CFA_Alternative
                    S(1, i) = "FHWA GEC8-CFA Alternate"
                Case Friction_Method_FHWA8_DrilledInDisplacement
                    S(1, i) = "GEC8- DD piles (sands)"
                Case Friction_Method_FHWA_1999_OneilReese
                    S(1, i) = "FHWA 99-O'Neil-Reese Drilled"
                Case Friction_Method_CALTRANS_2019
                    S(1, i) = "CALTRANS 8th drilled piles"
                Case Friction_Method_RIL
                    S(1, i) = "RIL 230/07, 254/16"
            End Select
            If UseTexasDOTcone Then
                If DS.SPTindex >= 0 Then
                    Try
                        If Project3D.SPT_Records(DS.SPTindex).IsTexasCone Then
                            i += 1
                            S(0, i) = "Texas Cone skin friction"
                            Select Case TXdotMethod
                                Case 0 '(TXDOT 2016
                                    S(1, i) = "TXDOT Manual"
                                Case 1 '(Salman 2021 (mod TXDOT); 
                                    S(1, i) = "Salman 2021 (Mod. TXDOT)"
                                Case 2 'Salman2024TCP
                                    S(1, i) = "Salman 2024 TCP"
                            End Select
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If
            If DCP_Method > 0 Then
                If DS.DCP_Index >= 0 Then
                    Try
                        If Project3D.DCP_Records.Count >= DS.DCP_Index Then
                            i += 1
                            S(0, i) = "DCP (DHP) Method"
                            Select Case DCP_Method
                                Case 0 'Do not consider DCP (DHP) in Friction or Tip evaluation
                                    S(1, i) = "Ignore"
                                Case 1 'Use TRM DHP friction for driven DHP.
                                    S(1, i) = "TRM Ductile driven 22"
                            End Select
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If


            i += 1
            S(0, i) = "Shaft friction"
            If IncludeShaftFriction Then
                S(1, i) = "Included"
            Else
                S(1, i) = "Ignored"
            End If
            ' Soil bonds replace the two delta percentages with a single "From soil bonds" row;
            ' the two multiplier rows follow in either case when enabled.
            If IncludeShaftFriction Then
                If UseSoilBonds Then
                    i += 1
                    S(0, i) = "Shaft method"
                    S(1, i) = "From soil bonds"
                Else
                    i += 1
                    S(0, i) = "delta on steel"
                    S(1, i) = Math.Round(DFRP, 2) & "%"
                    i += 1
                    S(0, i) = "delta on grout"
                    S(1, i) = Math.Round(DFRC, 2) & "%"
                End If

                If Use_AdditionalMultipliersOnShaft Then
                    i += 1
                    S(0, i) = "Mult. on K" & GREEK_PHI
                    S(1, i) = Math.Round(MULT_Shaft_Friction, 3)
                    i += 1
                    S(0, i) = "Mult. on c' or Su"
                    S(1, i) = Math.Round(MULT_Shaft_Cohesion, 3)
                End If
            End If
            ' Always written, matching the fixed count. Helical piles use the "Shaft/Cyl. " prefix
            ' and non-helical piles "Shaft ". Mode 0 adds "c" to the label because it shows two
            ' alpha and limit pairs.
            i += 1
            tmpS = "Shaft/Cyl. "

            If MyPil.MyPile.IsHelical = False Then
                tmpS = "Shaft "
            End If
            S(0, i) = tmpS & "Reduce c, " & GREEK_ALPHA
            S(1, i) = "1"
            Select Case MyTB.Adhesion_Mode
                Case 0
                    S(0, i) = tmpS & "Reduce c, " & GREEK_ALPHA & "c"
                    S(1, i) = Math.Round(MyTB.aC1, 3) & ", c1<= " & Math.Round(MyTB.Clim1, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitS & ", " & Math.Round(MyTB.aC2, 3) & ", c2<= " & Math.Round(MyTB.Clim2, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitS
                Case 1
                    S(0, i) = tmpS & "Reduce c, " & GREEK_ALPHA
                    S(1, i) = Math.Round(MyTB.aC1, 3) & ", c1<= " & Math.Round(MyTB.Cmult, 3)
                Case 2
                    S(0, i) = tmpS & "Reduce c, " & GREEK_ALPHA
                    Dim tmpVal As Double = 1.12
                    If GeneralInfo.UnitSystem = 2 Then
                        tmpVal = 56.2
                    End If
                    If GeneralInfo.UnitSystem > 2 Then tmpVal = Math.Round(56.2 * UnitConvert(1).S / UnitConvert(GeneralInfo.UnitSystem - 1).S, Project3D.GeneralInfo.RoundF + 1)
                    S(1, i) = tmpVal & GeneralInfo.UnitS & "/(Su or c')"
                Case 3
                    S(1, i) = "FHWA GEC8-CFA Piles"
                Case 4
                    S(1, i) = "FHWA GEC10-Drilled Piles"
                Case 12
                    S(1, i) = "FHWA 99-O'Neil-Reese Drilled piles"
                Case 5
                    S(1, i) = "AASHTO 2012: Driven piles"
                Case 8
                    S(1, i) = "Bowles 1997"
                Case 10
                    S(1, i) = "Oneil-Reise 1987: Drilled piles"
                Case 6
                    S(1, i) = "Randolph-Murphy 1985: Driven piles"
                Case 7
                    S(1, i) = "Semple 1984: Driven offshore"
                Case 9
                    S(1, i) = "Sladen 1992"
                Case 11
                    S(1, i) = "USACE 1991"
                Case 13
                    S(1, i) = "IS 2911 (2010)"
            End Select

            If UseShaftDisturbanceFactor Then
                i += 1
                S(0, i) = "Add. shaft disturb on c"
                S(1, i) = Math.Round(ShaftDistrurbanceFactor, 3)
            End If

            If UseLimitingEffectiveStress Then
                i += 1
                S(0, i) = "Limit vert. stress"
                S(1, i) = Math.Round(LimitSVE, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitS
            End If
            If LimitShaftResistanceMode > 0 Then
                i += 1
                S(0, i) = "Limit shaft res."
                S(1, i) = "N/A"
                Select Case LimitShaftResistanceMode
                    Case 1
                        S(1, i) = "FHWA 1999 (4 ksf soils)"
                End Select
            End If

            'Estimated Parameters
            If SoilFrictionFromSPT > 0 Then
                i += 1
                S(0, i) = "Soil friction " & GREEK_PHI & "SPT"
                S(1, i) = "N/A"
                Select Case SoilFrictionFromSPT
                    Case 1
                        S(1, i) = "Perko"
                    Case 2
                        S(1, i) = "triaxial compr. Eq."
                    Case 3
                        S(1, i) = "Kullhawy 07 (GEC10)"
                    Case 4
                        S(1, i) = "Peck rec."
                    Case 5
                        S(1, i) = "PILOT database benchmark"
                End Select
            End If

            If Soil_EstimateSu_FromSPT Then
                i += 1
                S(0, i) = "Clays Su"
                S(1, i) = "Estimated from SPT"
            End If

            If Soil_EstimateE_FromSPT And PerformSettlementAnalysis Then
                i += 1
                S(0, i) = "Soil elasticity"
                S(1, i) = "Estimated from SPT"
            End If

            If DS.CPTindex >= 0 Then
                If Project3D.CPTlogs IsNot Nothing Then
                    i += 1
                    S(0, i) = "CPT side: " & Project3D.CPTlogs(DS.CPTindex).Name
                    tmpS = " "
                    Select Case CPT_fsSideMethod
                        Case 0
                            tmpS = "Est. soil properties"
                        Case 1
                            tmpS = "fs: LPC (driven)"
                        Case 2
                            tmpS = "fs: FHWA GEC8"
                        Case 3
                            tmpS = "fs: EC7-2, App. D"
                        Case 4
                            tmpS = "fs: LCPC 1982"
                        Case 5
                            tmpS = "fs: Elsami-Felenius"
                        Case 6
                            tmpS = "TRM Ductile piles"
                        Case 7
                            tmpS = "GER Phale 2012"
                    End Select
                    S(1, i) = tmpS
                End If
            End If
            ' Only helical piles print the design life. Corrosion approach 2 also adds the
            ' exposure-class row counted earlier.
            If ExamineDesignLife = True Then
                If MyPil.MyPile.IsHelical = True Then
                    i += 1
                    S(0, i) = "Design life"
                    S(1, i) = TimeDesign & " years"

                    Select Case CorrosionApproach
                        Case 0
                            S(1, i) = S(1, i) & ", ICC A358"
                        Case 1
                            S(1, i) = S(1, i) & ", AASHTO-04"
                        Case 2
                            S(1, i) = S(1, i) & ", AS 2159-09"
                            i += 1
                            S(0, i) = "Exposure class"
                            S(1, i) = ReturnExposureClassDescribe(ExposureClassification)
                    End Select
                End If
            End If
            ' The user factors of safety are shown only when neither EC7 factors nor a stage-only
            ' risk method take their place.
            If GEOTECredundancy = False Then
                i += 1
                S(0, i) = "FS bearing"
                S(1, i) = FS_HelicalBearing
                i += 1
                S(0, i) = "FS shaft"
                S(1, i) = FS_HelicalShaft
            End If
            ' Set_FS_Shaft writes the EC7 resistance factor rows from the stage's soil code.
            If UsesEC7 Then
                Set_FS_Shaft(MyN, DS, MyPil.MyPile.PileInstallMethod, Me, S, i)
            End If
            If GEOTECwithS = True Then
                i += 1
                S(0, i) = "Risk method "
                Dim mRisk As Integer
                ' A returned risk method of 0 becomes -1, so Return_PHI_g_ULT applies no override
                ' and uses RiskSettings.RiskMethod.
                mRisk = DS.Stages(MyN).SoilCodesReturnRiskMethod(DS)
                If mRisk = 0 Then
                    mRisk = -1

                End If
                S(1, i) = RiskSettings.ReturnDescription(mRisk)

                i += 1
                S(0, i) = "Ave. Risk Rating ARR"
                Dim myARR As Double = RiskSettings.Return_AverageRiskRating(mRisk)
                S(1, i) = Math.Round(myARR, 3) & ": " & PileRiskRating.Return_RiskDescription(myARR)

                i += 1
                S(0, i) = "Geotech " & GREEK_PHI & ".g"
                S(1, i) = Return_PHI_g_ULT(RiskSettings, mRisk)


            End If
            ' The torque rows here follow the conditions counted earlier. The section summary then
            ' continues from row i.
            If MyPil.MyPile.IsHelical = True Then
                If DS.PerformTorqueAnalysis = True Then
                    If TorqueMethod > 0 Then
                        i += 1
                        S(0, i) = "Torque method"
                        S(1, i) = "Advanced"
                    ElseIf TorqueMethod = TorqueMethod_Kt And TorqueMethodKt_CapacityMode = 1 Then
                        i += 1
                        S(0, i) = "Torque method"
                        S(1, i) = "Max. Plate-Cylinder"
                    End If

                End If

                UpdateSectionInfoHelical(MyN, S, i, MyPil.MyPile)
            Else
                UpateSectionInfoNonHelical(MyN, S, i, MyPil.MyPile)
            End If
            If FoundLateral Then
                i += 1
                S(0, i) = "Lateral analysis"
                tmpS = "Single load"
                If DS.Stages(MyN).HelicalSettings.LateralAssume.AnalysisType = LateralPileAnalysisAssumptions.AnalysisType_PushOver Then
                    tmpS = "Pushover"
                End If
                S(1, i) = tmpS

                i += 1
                tmpS = "Free head"
                S(0, i) = "Pile head (rotation)"
                If DS.Stages(MyN).HelicalSettings.LateralAssume.HeadIsFixedForRotation Then
                    tmpS = "Fixed head"
                End If
                S(1, i) = tmpS
                i += 1
                tmpS = "No"
                S(0, i) = "Cyclic loading"
                If DS.Stages(MyN).HelicalSettings.LateralAssume.IsCyclicLoading Then
                    tmpS = DS.Stages(MyN).HelicalSettings.LateralAssume.NoCycles & " cycles"
                End If
                S(1, i) = tmpS

                If DS.Stages(MyN).HelicalSettings.LateralAssume.UsePYmultipliers Then
                    i += 1
                    S(0, i) = "Lateral PY"
                    S(1, i) = "Multipliers assumed"
                End If
                i += 1
                tmpS = "Elastic"
                S(0, i) = "Pile section"
                If DS.Stages(MyN).HelicalSettings.LateralAssume.NonLinearPile Then
                    tmpS = "Nonlinear"
                End If
                S(1, i) = tmpS
                ' Shows whichever of the maximum and minimum total lateral load is larger in
                ' magnitude, keeping its sign. For example, max 10 and min -15 gives 10 < 15, so
                ' -15 is shown.
                If MyPil.MyLoads.TotalLoadXmax(MyN) <> 0 Or MyPil.MyLoads.TotalLoadXmin(MyN) <> 0 Then
                    i += 1
                    tmpS = Math.Round(MyPil.MyLoads.TotalLoadXmax(MyN), Project3D.GeneralInfo.RoundF)
                    If MyPil.MyLoads.TotalLoadXmax(MyN) < Math.Abs(MyPil.MyLoads.TotalLoadXmin(MyN)) Then
                        tmpS = Math.Round(MyPil.MyLoads.TotalLoadXmin(MyN), Project3D.GeneralInfo.RoundF)
                    End If
                    S(0, i) = "Lateral load"
                    S(1, i) = tmpS & " " & GeneralInfo.UnitF
                End If
            End If

            ' The risk table is appended last, after all other rows.
            If GEOTECwithS = True Then
                RiskSettings.EmbedTable(S, i)
            End If
        End Sub

        ''' <summary>
        ''' Returns True when the stage uses a soil code without AASHTO definitions whose active
        ''' case is not a service case. The same test is applied to a temporary user code built from
        ''' multiple codes, where case 0 is checked. PILE_TYPE and HA are not read.
        ''' </summary>
        Public Function UsesEC7pileRfactors(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef PILE_TYPE As Integer, ByRef HA As Helical_Analysis_Settings) As Boolean

            Dim UseMyCode As General_SoilCode
            If DS.Stages(MyN).SoilCode_Use = True Then
                If SoilCodes(DS.Stages(MyN).SoilCode_Index).HasAASHTOdefs = False AndAlso SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).IsService = False Then Return True
            End If

            If DS.Stages(MyN).UseMultipleCodes = True Then

                Dim uSC As Integer = DS.Return_UserCodeIndex()
                UseMyCode = New General_SoilCode()
                UseMyCode.ResetCases(0)
                DS.Return_TempUserCode(MyN, uSC, UseMyCode)
                If UseMyCode.HasAASHTOdefs = False AndAlso UseMyCode.S(0).IsService = False Then Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Appends four EC7 rows: shaft, shaft in tension, bond and bearing. It does this for the
        ''' stage's soil code when that code lacks AASHTO definitions, and again for a multiple-code
        ''' user code. The empty Catch means any indexing failure stops silently, keeping rows
        ''' already written.
        ''' </summary>
        Public Sub Set_FS_Shaft(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef PILE_TYPE As Integer, ByRef HA As Helical_Analysis_Settings, ByRef S(,) As String, ByRef i As Integer)
            Dim FSshaft_User As Double = Math.Max(1, HA.FS_HelicalShaft)
            Dim PI_IND As Integer = 2
            Try
                If DS.Stages(MyN).SoilCode_Use = True Then
                    If SoilCodes(DS.Stages(MyN).SoilCode_Index).HasAASHTOdefs = False Then

                        ' Selects the pile resistance table: 2 for install methods 5 and 6, 1 for
                        ' -1, 1, 3 and 4, and 0 for driven (2). Other values keep the initial 2.
                        Select Case PILE_TYPE
                            Case 5, 6 'cfa
                                PI_IND = 2
                            Case -1, 1, 3, 4 ' drilled shaft
                                PI_IND = 1
                            Case 2 'driven
                                PI_IND = 0

                        End Select

                        ' The resistance-combination index comes from the active soil-code case
                        ' and selects the GammaS, GammaST and GammaB entries.
                        Dim mRcomb As Integer = SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).RcombPiles
                        i += 1
                        S(0, i) = "EC7 R.shaft"
                        S(1, i) = Math.Round(SoilCodes(DS.Stages(MyN).SoilCode_Index).PileR(PI_IND).GammaS(mRcomb), 3)
                        i += 1
                        S(0, i) = "EC7 R.shaft.Tens"
                        S(1, i) = Math.Round(SoilCodes(DS.Stages(MyN).SoilCode_Index).PileR(PI_IND).GammaST(mRcomb), 3)

                        i += 1
                        S(0, i) = "EC7 R.bond"
                        S(1, i) = Math.Round(SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_Qskin, 3)
                        i += 1
                        S(0, i) = "EC7 R.bearing"
                        S(1, i) = Math.Round(SoilCodes(DS.Stages(MyN).SoilCode_Index).PileR(PI_IND).GammaB(mRcomb), 3)

                    End If
                End If
                ' The temporary user code is filled by Return_TempUserCode, and its combination 0
                ' and case 0 are read.
                If DS.Stages(MyN).UseMultipleCodes = True Then
                    Dim uSC As Integer = DS.Return_UserCodeIndex()
                    Dim UseMyCode As New General_SoilCode()
                    UseMyCode.ResetCases(0)
                    DS.Return_TempUserCode(MyN, uSC, UseMyCode)
                    If UseMyCode.HasAASHTOdefs = False Then
                        Select Case PILE_TYPE
                            Case 5, 6 'cfa
                                PI_IND = 2
                            Case -1, 1, 3, 4 ' drilled shaft
                                PI_IND = 1
                            Case 2 'driven
                                PI_IND = 0

                        End Select
                        i += 1
                        S(0, i) = "EC7 R.shaft"
                        S(1, i) = Math.Round(UseMyCode.PileR(PI_IND).GammaS(0), 3)
                        i += 1
                        S(0, i) = "EC7 R.shaft.Tens"
                        S(1, i) = Math.Round(UseMyCode.PileR(PI_IND).GammaST(0), 3)

                        i += 1
                        S(0, i) = "EC7 R.bond"
                        S(1, i) = Math.Round(UseMyCode.S(0).F_Qskin, 3)
                        i += 1
                        S(0, i) = "EC7 R.bearing"
                        S(1, i) = Math.Round(UseMyCode.PileR(PI_IND).GammaB(0), 3)
                    End If
                End If
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Appends the helical section rows, starting at i + 1. The manufacturer, name, diameter,
        ''' plates, steel area, yield, ultimate strength and torque rows are always written. Casing,
        ''' RC, mechanical connection, grout and protection rows are conditional. Each Try replaces
        ''' a failed lookup with a blank, "Innapropriate section" or "N/A".
        ''' </summary>
        Public Sub UpdateSectionInfoHelical(ByRef MyN As Integer, ByRef S(,) As String, ByRef i As Integer, ByRef MyPile As Helical_Pile)
            'Manuf.
            'HEX, Do=?, H1=?, H2=?, H3=?
            'AS=?
            'KT=?
            'Lbeam, section
            'UseExpandedLth='On'/'off', L=?, LF=?
            i += 1
            S(0, i) = "Manufacturer"
            Try
                S(1, i) = HelicalAnchors(MyPile.Index).MAN
            Catch ex As Exception
                S(1, i) = " "
            End Try
            i += 1
            S(0, i) = "Helical pile"
            Try
                S(1, i) = HelicalAnchors(MyPile.Index).Name
            Catch ex As Exception
                S(1, i) = "Innapropriate section"
            End Try
            i += 1
            S(0, i) = "Pile diameter O.D."
            ' SectionType 0 is labelled by outer diameter; any other section type by square size.
            If HelicalAnchors(MyPile.Index).SectionType <> 0 Then
                S(0, i) = "Square size D"
            End If
            Try
                S(1, i) = Math.Round(HelicalAnchors(MyPile.Index).Dp, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD
            Catch ex As Exception
                S(1, i) = "Innapropriate section"
            End Try
            i += 1
            S(0, i) = "Helical plates"
            Try
                S(1, i) = HelicalAnchors(MyPile.Index).Return_HelixStringSummary()
            Catch ex As Exception
                S(1, i) = " "
            End Try

            i += 1
            S(0, i) = "Pile steel Area As"
            Try
                S(1, i) = Math.Round(HelicalAnchors(MyPile.Index).A, Project3D.GeneralInfo.RoundA) & " " & GeneralInfo.UnitA
            Catch ex As Exception
                S(1, i) = "Innapropriate section"
            End Try

            If HelicalAnchors(MyPile.Index).HasExternalPipe = True Then
                i += 1
                S(0, i) = "External casing"
                S(1, i) = Math.Round(HelicalAnchors(MyPile.Index).ExternalPipe.Dp, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD
                S(1, i) = S(1, i) & " x " & Math.Round(HelicalAnchors(MyPile.Index).ExternalPipe.Tp, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD
                ' Lexternal is used for the length of both the external casing and the external
                ' RC.
                S(1, i) = S(1, i) & ", L= " & Math.Round(MyPile.Lexternal, 3) & GeneralInfo.UnitL
            End If

            If HelicalAnchors(MyPile.Index).HasExternalRC Then
                i += 1
                S(0, i) = "External RC"
                S(1, i) = HelicalAnchors(MyPile.Index).RC.ReturnQuickDescribeShape()
                S(1, i) = S(1, i) & ", L= " & Math.Round(MyPile.Lexternal, 3) & GeneralInfo.UnitL
                If MyPile.LrcONLY > 0 Then
                    S(1, i) = S(1, i) & ", Loff= " & Math.Round(MyPile.LrcONLY, 3) & GeneralInfo.UnitL
                End If

            End If

            i += 1
            S(0, i) = "Yield strength shaft"
            Try
                S(1, i) = Math.Round(HelicalAnchors(MyPile.Index).Qshaft, Project3D.GeneralInfo.RoundF) & " " & GeneralInfo.UnitF
            Catch ex As Exception
                S(1, i) = "N/A"
            End Try

            If HelicalAnchors(MyPile.Index).HasMechanicalConnection Then
                i += 1
                S(0, i) = "Mech. connection strength"
                Try
                    S(1, i) = Math.Round(HelicalAnchors(MyPile.Index).QyMechanical, Project3D.GeneralInfo.RoundF) & " " & GeneralInfo.UnitF
                Catch ex As Exception
                    S(1, i) = "N/A"
                End Try
            End If
            i += 1
            S(0, i) = "Ultimate strength shaft"
            Try
                S(1, i) = Math.Round(HelicalAnchors(MyPile.Index).QuT, Project3D.GeneralInfo.RoundF) & " " & GeneralInfo.UnitF
            Catch ex As Exception
                S(1, i) = "N/A"
            End Try

            If MyPile.ShaftIsGrouted Then
                i += 1
                S(0, i) = "Grout diameter"
                S(1, i) = Math.Round(MyPile.ShaftGroutDiameter, Project3D.GeneralInfo.RoundDX) & " " & GeneralInfo.UnitD

                ' Grout Ec is shown only for settlement analysis and sections whose SectionType is
                ' not 1, matching the increment in the row count.
                If PerformSettlementAnalysis = True AndAlso HelicalAnchors(MyPile.Index).SectionType <> 1 Then
                    i += 1
                    S(0, i) = "Grout fill Ec"
                    S(1, i) = Math.Round(HelicalAnchors(MyPile.Index).Ec, Project3D.GeneralInfo.RoundF) & " " & GeneralInfo.UnitE
                End If
            End If
            Dim strS As String
            If MyPile.UseProtection Then
                i += 1
                strS = "N/A"
                Dim myDescribe As String
                ' Zinc coating thickness prints in mils for unit system 1 and in mm otherwise.
                ' Powder-coated and bare steel keep "N/A" as the value.
                Select Case MyPile.ProtectionType
                    Case 0
                        myDescribe = "Zinc coated"
                        If GeneralInfo.UnitSystem = 1 Then
                            strS = Math.Round(MyPile.Tgalvanize, Project3D.GeneralInfo.RoundDX) & " mils"
                        Else
                            strS = Math.Round(MyPile.Tgalvanize, Project3D.GeneralInfo.RoundDX) & " mm"
                        End If
                    Case 2
                        myDescribe = "Powder coated"
                    Case 1
                        myDescribe = "Bare steel"
                End Select
                S(0, i) = myDescribe
                S(1, i) = strS
            End If
            i += 1
            strS = "N/A"
            S(0, i) = "Torque cap. (yield)"
            S(1, i) = Math.Round(HelicalAnchors(MyPile.Index).Ty, Project3D.GeneralInfo.RoundM) & " " & GeneralInfo.UnitM

        End Sub

        ''' <summary>
        ''' Describes this object's PileTestingMethod through the shared mapping below.
        ''' </summary>
        Public Function ReturnTestingDescribe() As String
            Return ReturnTestDescribe(PileTestingMethod)
        End Function
        ''' <summary>
        ''' Maps PileTesting_ codes to text; 0 and any unknown value give "Not defined".
        ''' </summary>
        Public Shared Function ReturnTestDescribe(ByRef PileTestMethod As Integer) As String
            Dim mAns As String
            Select Case PileTestMethod
                Case Is = 0
                    mAns = "Not defined"
                Case Is = 6
                    mAns = "Bi-directional"
                Case Is = 5
                    mAns = "Dynamic of non preformed piles"
                Case Is = 4
                    mAns = "Dynamic of preformed piles"
                Case Is = 3
                    mAns = "Rapid"
                Case Is = 1
                    mAns = "No testing"
                Case Is = 2
                    mAns = "Static"
                Case Else
                    mAns = "Not defined"
            End Select
            Return mAns
        End Function

        Public Function ReturnTestingPercentDescribe() As String

            Dim mAns As String
            If PileTestingMethod > 1 Then
                mAns = "@" & Math.Round(PercentTestedPiles, 3) & "%"
            Else
                mAns = ""
            End If

            Return mAns
        End Function
        ''' <summary>
        ''' Maps the Exposure_ codes 0 to 3 to text with their rates; any other value gives an empty
        ''' string.
        ''' </summary>
        Public Shared Function ReturnExposureClassDescribe(ByRef EXPOSURE_CLASS As Integer) As String
            Dim mAns As String
            Select Case EXPOSURE_CLASS
                Case Is = 0
                    mAns = "Non-agressive 0.01mm/yr"
                Case Is = 1
                    mAns = "Mild 0.02mm/yr"
                Case Is = 2
                    mAns = "Moderate 0.04mm/yr"
                Case Is = 3
                    mAns = "Sever 0.1mm/yr"
                Case Else
                    mAns = ""
            End Select
            Return mAns
        End Function
        ''' <summary>
        ''' Returns the factor for the pile testing method: 0.9 static, 0.7 rapid, 0.8 and 0.75 for
        ''' the two dynamic kinds, 0.85 bi-directional. Codes 0, 1 and unknown values return PHI_gb
        ''' unchanged, so no testing adds nothing in Return_PHI_g_AS2159_ULT.
        ''' </summary>
        Public Function ReturnAS2159_PHI_tf(ByRef PHI_gb As Double) As Double
            Dim PHI_tf As Double = PHI_gb
            Select Case PileTestingMethod
                Case 0
                    PHI_tf = PHI_tf
                Case 6
                    PHI_tf = 0.85 'bi-directional
                Case 5
                    PHI_tf = 0.75 'Dynamic
                Case 4
                    PHI_tf = 0.8 'dynamic (preformed)
                Case 3
                    PHI_tf = 0.7 'rapid
                Case 2
                    PHI_tf = 0.9 'static
            End Select
            Return PHI_tf
        End Function
        ''' <summary>
        ''' Returns factor × p / (p + 3.3), capped at 1, with factor 1.33, or 1.13 for the two
        ''' dynamic methods. For 10 percent static: 1.33 × 10 / 13.3 = 1.0. For 1 percent: 1.33 /
        ''' 4.3 ≈ 0.309. For 10 percent dynamic: ≈ 0.850.
        ''' </summary>
        Public Function Return_KtestingAS2159(ByRef percent As Double) As Double
            Dim ktt As Double = percent
            Dim factor_D As Double = 1.33
            If PileTestingMethod = 5 Or PileTestingMethod = 4 Then factor_D = 1.13
            Return Math.Min(factor_D * ktt / (ktt + 3.3), 1.0)
        End Function
        ''' <summary>
        ''' OverrideRiskMethod replaces r.RiskMethod when it is 0 or more. Only method 1 gives a
        ''' factor, through Return_PHI_g_AS2159_ULT using r.IsHighRedundancy; every other method
        ''' returns 0.0.
        ''' </summary>
        Public Function Return_PHI_g_ULT(ByRef r As PileRiskRating, Optional ByVal OverrideRiskMethod As Integer = -1) As Double
            Dim mAns As Double
            Dim mRiskMethod = r.RiskMethod
            If OverrideRiskMethod >= 0 Then
                mRiskMethod = OverrideRiskMethod
            End If
            Select Case mRiskMethod
                Case 0
                    mAns = 0.0
                Case 1
                    mAns = Return_PHI_g_AS2159_ULT(r.IsHighRedundancy)
                Case Else
                    mAns = 0.0
            End Select
            Return mAns
        End Function
        ''' <summary>
        ''' Moves PHI_gb towards the testing factor by the testing weight KT, never below PHI_gb.
        ''' For PHI_gb 0.5, static testing and 1 percent tested: 0.5 + 0.4 × 0.309 ≈ 0.624. With
        ''' PHI_gb 0.8 and rapid testing (0.7), Max keeps 0.8. The risk rating comes from this
        ''' object's RiskSettings, whatever r the caller passed.
        ''' </summary>
        Public Function Return_PHI_g_AS2159_ULT(ByRef OptIsHighRedundancy As Boolean) As Double
            Dim mAS2159_ARR As Double = RiskSettings.Return_AverageRiskRating_AS2159_Code()

            Dim PHI_gb As Double = PileRiskRating.PHI_gb_AS2159(mAS2159_ARR, OptIsHighRedundancy)
            Dim PHI_g_t As Double = ReturnAS2159_PHI_tf(PHI_gb)
            Dim KT As Double = Return_KtestingAS2159(PercentTestedPiles)
            Return Math.Max(PHI_gb + (PHI_g_t - PHI_gb) * KT, PHI_gb)
        End Function
        ''' <summary>
        ''' Returns True as soon as any SPT-based estimation is enabled. The RQD integer counts when
        ''' it is non-zero, that is, for the two SPT codes.
        ''' </summary>
        Public Function UsesSPTestimations() As Boolean
            If SoilFrictionFromSPT > 0 Then
                Return True
            End If
            If Soil_EstimateE_FromSPT Then
                Return True
            End If
            If Soil_EstimateOCR_FromSPT Then
                Return True
            End If
            If Soil_EstimateRQD_FromRecord Then
                Return True
            End If
            If Soil_EstimateSu_FromSPT Then
                Return True
            End If
            Return False
        End Function
    End Class
    ''' <summary>
    ''' Lateral-analysis options: analysis type, head fixity, cycles, displacement levels DX and a
    ''' depth profile of p-y multipliers. Helical_Analysis_Settings owns one through LateralAssume
    ''' and calls its ModifyUnits, WriteToXML, ReadFromXML and Copy.
    ''' </summary>
    Public Class LateralPileAnalysisAssumptions
        Public Const AnalysisType_Ignore = -1
        Public Const AnalysisType_SingleLoad = 0
        Public Const AnalysisType_PushOver = 1
        Public Const AnalysisType_Dynamic = 2
        Public Const AnalysisType_Consolidation = 3
        Public Const AnalysisType_PushOverAtDepth = 4
        Public IncludePdeltaEffects As Boolean
        Public HeadIsFixedForRotation As Boolean 'if false, then use free head, considers the moement along the pile to be zero.
        ''' <summary>
        ''' Compared against the AnalysisType_ constants. The quick table prints "Pushover" for
        ''' AnalysisType_PushOver and "Single load" for every other value.
        ''' </summary>
        Public AnalysisType As Integer 'single pile single lateral load = 0, push over =1, Pushover = 2, dynamic = 3, consolidation = 4
        Public IgnoreWaveLoads As Boolean = False
        Public IgnoreLateralAnalysisSinglepiles As Boolean = False
        Public NonLinearPile As Boolean 'flag if pile is used as nonlinear because of elasto-plastic or cracking mechanism.
        Public IsCyclicLoading As Boolean
        Public NoCycles As Integer  'number of cycles the laterila load is applied for to develop a loss of stiffness
        Public UsePYmultipliers As Boolean 'flag if p-y multipliers will be used
        ''' <summary>
        ''' Displacement levels, in displacement units, written under the name "PUSHOVER".
        ''' SetDefaultPY and SetDefaultDX fill them, and ModifyUnits scales them by U.Dx.
        ''' </summary>
        Public DX() As Double
        'users soil multipliers for PY to model behavior x% of soil system
        Public PYmult() As LateralPYmult
        Public EstimatePropertiesFromSPTOrCPT As Boolean

        Public ReportAtDXlevel As Boolean ' report defelction and forces only at selected depths
        ''' <summary>
        ''' Set to DX(3) by SetDefaultPY: 0.375 in unit system 1, 1.0 in unit system 2.
        ''' </summary>
        Public DXreport As Double ' DX level to report forces and deflections in the final report
        Public IgnoreGeorgiadisCorrect As Boolean
        '''''NEW ITEMS for 3d project
        Public PushoverDOF As Integer = 0
        Public UseCustomTolerance As Boolean
        Public CustomTolerancePercent As Double = 0.1
        Public DYN_dt As Double = 0.01
        Public DYN_N As Integer = 100
        Public RunEigenAnalysis As Boolean = True
        Public NumModes As Integer = 10
        Public Periods As New List(Of Double)
        Public MomentDirectionXX As Integer = 1
        Public MomentDirectionYY As Integer = 1

        ''' <summary>
        ''' Uses the global GeneralInfo for units. The overload below takes the project information
        ''' explicitly and otherwise sets the same defaults.
        ''' </summary>
        Public Sub New()
            AnalysisType = AnalysisType_SingleLoad
            UsePYmultipliers = False
            NoCycles = 5000
            NonLinearPile = False '
            IgnoreGeorgiadisCorrect = False 'ignore Lymon C. Reese procedure to average modulus of subgrade reaction effects with depth
            EstimatePropertiesFromSPTOrCPT = False
            IncludePdeltaEffects = False
            SetDefaultPY(GeneralInfo)
            SetDefaultPYmult()
        End Sub
        Public Sub New(ByRef MyI As MODprojectInfo.ProjectInformation)
            AnalysisType = AnalysisType_SingleLoad
            UsePYmultipliers = False
            NoCycles = 5000
            NonLinearPile = False
            IgnoreGeorgiadisCorrect = False
            EstimatePropertiesFromSPTOrCPT = False
            IncludePdeltaEffects = False
            SetDefaultPY(MyI)
            SetDefaultPYmult()
        End Sub
        ''' <summary>
        ''' Copies settings into P2. Because P2 is ByRef, a new instance created here when P2 is
        ''' Nothing is stored back into the caller's variable. PYmult is rebuilt element by element
        ''' into a new array of the same size, so later edits to either object's points do not
        ''' affect the other.
        ''' </summary>
        Public Sub Copy(ByRef P2 As LateralPileAnalysisAssumptions)
            If P2 Is Nothing Then
                P2 = New LateralPileAnalysisAssumptions()
            End If
            P2.HeadIsFixedForRotation = HeadIsFixedForRotation
            P2.AnalysisType = AnalysisType
            P2.IsCyclicLoading = IsCyclicLoading
            P2.NoCycles = NoCycles
            P2.NonLinearPile = NonLinearPile
            P2.UsePYmultipliers = UsePYmultipliers
            P2.EstimatePropertiesFromSPTOrCPT = EstimatePropertiesFromSPTOrCPT
            P2.IgnoreGeorgiadisCorrect = IgnoreGeorgiadisCorrect
            P2.IncludePdeltaEffects = IncludePdeltaEffects
            P2.UseCustomTolerance = UseCustomTolerance
            P2.CustomTolerancePercent = CustomTolerancePercent
            ''''
            Array_Copy(DX, P2.DX, -1)
            P2.MomentDirectionXX = MomentDirectionXX
            P2.MomentDirectionYY = MomentDirectionYY
            If PYmult Is Nothing Then
                P2.PYmult = Nothing
            Else
                Dim MyU As Integer = PYmult.GetUpperBound(0)
                ReDim P2.PYmult(MyU)
                For i As Integer = 0 To MyU
                    P2.PYmult(i).D = PYmult(i).D
                    P2.PYmult(i).P = PYmult(i).P
                    P2.PYmult(i).y = PYmult(i).y
                Next
            End If

        End Sub

        ''' <summary>
        ''' Fills nine displacement levels starting at 0. Unit system 1 uses its own list; other
        ''' systems use a second list, which systems above 2 scale by the ratio of UnitConvert(1)'s
        ''' Dx to the target system's Dx. It then resets the report level to DX(3) and turns
        ''' reporting off.
        ''' </summary>
        Public Sub SetDefaultPY(ByRef MyI As MODprojectInfo.ProjectInformation)
            'set default values for DX SUM process
            ReDim DX(8)
            If MyI.UnitSystem = 1 Then
                'feet
                DX(0) = 0
                DX(1) = 0.125
                DX(2) = 0.25
                DX(3) = 0.375
                DX(4) = 0.5
                DX(5) = 0.75
                DX(6) = 1
                DX(7) = 1.5
                DX(8) = 2
            Else
                DX(0) = 0
                DX(1) = 0.25
                DX(2) = 0.5
                DX(3) = 1.0
                DX(4) = 1.5
                DX(5) = 2.0
                DX(6) = 2.5
                DX(7) = 3.5
                DX(8) = 5.0
                If MyI.UnitSystem > 2 Then
                    Dim mF As Double = UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                    For i As Integer = 0 To DX.GetUpperBound(0)
                        DX(i) *= mF
                    Next
                End If
            End If
            DXreport = DX(3)
            ReportAtDXlevel = False
        End Sub
        ''' <summary>
        ''' DX values are displacements and scale by U.Dx. Multiplier depths are lengths and scale
        ''' by U.L. The P and y multipliers have no units and stay unchanged. Each Nothing array is
        ''' skipped.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            If DX IsNot Nothing Then
                For i As Integer = 0 To DX.GetUpperBound(0)
                    DX(i) *= U.Dx
                Next
                If DoRound = True Then
                    For i As Integer = 0 To DX.GetUpperBound(0)
                        DX(i) = Math.Round(DX(i), U.rDx)
                    Next
                End If
            End If
            If PYmult IsNot Nothing Then
                For i As Integer = 0 To PYmult.GetUpperBound(0)
                    PYmult(i).D *= U.L
                Next
                If DoRound = True Then
                    For i As Integer = 0 To PYmult.GetUpperBound(0)
                        PYmult(i).D = Math.Round(PYmult(i).D, U.rL)
                    Next
                End If
            End If

        End Sub
        ''' <summary>
        ''' Writes a LateralPileAnalysisSettings element whose children match the Case names in
        ''' ReadFromXML, then nests the PYmult element that ReadPYmultFromXML reads.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ID As String)

            x.WriteStartElement("LateralPileAnalysisSettings")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("AnalysisType", AnalysisType)
            x.WriteElementString("HeadIsFixedForRotation", HeadIsFixedForRotation)
            x.WriteElementString("IsCyclicLoading", IsCyclicLoading)
            x.WriteElementString("NoCycles", NoCycles)
            x.WriteElementString("NonLinearPile", NonLinearPile)
            x.WriteElementString("EstimatePropertiesFromSPTorCPT", EstimatePropertiesFromSPTOrCPT)
            WriteDoubleArrayToXM(x, "DX", DX, "PUSHOVER")
            x.WriteElementString("UsePYmultipliers", UsePYmultipliers)
            x.WriteElementString("ReportAtDXlevel", ReportAtDXlevel)
            x.WriteElementString("DXreport", DXreport)

            x.WriteElementString("IgnoreGeorgiadisCorrect", IgnoreGeorgiadisCorrect)
            x.WriteElementString("IncludePdeltaEffects", IncludePdeltaEffects)
            x.WriteElementString("UseCustomTolerance", UseCustomTolerance)
            x.WriteElementString("CustomTolerancePercent", CustomTolerancePercent)
            x.WriteElementString("DYN_dt", DYN_dt)
            x.WriteElementString("DYN_N", DYN_N)
            x.WriteElementString("MomentDirectionXX", MomentDirectionXX)
            x.WriteElementString("MomentDirectionYY", MomentDirectionYY)
            WritePYmultToXM(x, "ID")
            x.WriteEndElement()


        End Sub
        ''' <summary>
        ''' Assigns only the elements present; every other field keeps its current value.
        ''' Helical_Analysis_Settings.ReadFromXML passes in a freshly constructed instance, so
        ''' missing values fall back to constructor defaults.
        ''' </summary>
        Public Sub ReadFromXML(ByRef w As XmlNode)
            For Each xL0 As XmlNode In w.ChildNodes
                Select Case xL0.LocalName
                    Case Is = "AnalysisType"
                        AnalysisType = CInt(xL0.InnerText)
                    Case Is = "HeadIsFixedForRotation"
                        HeadIsFixedForRotation = CBool(xL0.InnerText)
                    Case Is = "IsCyclicLoading"
                        IsCyclicLoading = CBool(xL0.InnerText)
                    Case Is = "NoCycles"
                        NoCycles = CInt(xL0.InnerText)
                    Case Is = "NonLinearPile"
                        NonLinearPile = CBool(xL0.InnerText)
                    Case Is = "EstimatePropertiesFromSPTorCPT"
                        EstimatePropertiesFromSPTOrCPT = CBool(xL0.InnerText)
                    Case Is = "DX"
                        ReadDoubleArrayFromXML(xL0, DX)
                    Case Is = "UsePYmultipliers"
                        UsePYmultipliers = CBool(xL0.InnerText)
                    Case Is = "PYmult"
                        ReadPYmultFromXML(xL0)
                    Case Is = "ReportAtDXlevel"
                        ReportAtDXlevel = CBool(xL0.InnerText)
                    Case Is = "DXreport"
                        DXreport = CDbl(xL0.InnerText)
                    Case Is = "IgnoreGeorgiadisCorrect"
                        IgnoreGeorgiadisCorrect = CBool(xL0.InnerText)
                    Case Is = "IncludePdeltaEffects"
                        IncludePdeltaEffects = CBool(xL0.InnerText)
                    Case Is = "UseCustomTolerance"
                        UseCustomTolerance = CBool(xL0.InnerText)
                    Case Is = "CustomTolerancePercent"
                        CustomTolerancePercent = CDbl(xL0.InnerText)
                    Case Is = "DYN_dt"
                        DYN_dt = CDbl(xL0.InnerText)
                    Case Is = "DYN_N"
                        DYN_N = CInt(xL0.InnerText)
                    Case Is = "MomentDirectionXX"
                        MomentDirectionXX = CInt(xL0.InnerText)
                    Case Is = "MomentDirectionYY"
                        MomentDirectionYY = CInt(xL0.InnerText)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Two points at depths 0 and 1, both with P and y equal to 1, so the default profile
        ''' leaves p-y curves unchanged at every depth.
        ''' </summary>
        Public Sub SetDefaultPYmult()
            ReDim PYmult(1)
            PYmult(0).D = 0.0
            PYmult(0).P = 1.0
            PYmult(0).y = 1.0
            PYmult(1).D = 1.0
            PYmult(1).P = 1.0
            PYmult(1).y = 1.0
        End Sub 'sets default p-y multipliers interplating from the ground surface
        ''' <summary>
        ''' Points holds the upper bound, not the count; for example, two points write 1, and no
        ''' array writes -1. It is written before the Point elements, each tagged with its index as
        ''' ID, because the reader sizes the array when it reaches Points.
        ''' </summary>
        Public Sub WritePYmultToXM(ByRef x As XmlWriter, ByRef ID As String)
            x.WriteStartElement("PYmult")
            x.WriteAttributeString("ID", ID)
            Dim MyUB = -1
            If PYmult IsNot Nothing Then MyUB = PYmult.GetUpperBound(0)
            x.WriteElementString("Points", MyUB)
            If MyUB >= 0 Then
                For i As Integer = 0 To MyUB
                    x.WriteStartElement("Point")
                    x.WriteAttributeString("ID", i)
                    x.WriteElementString("D", PYmult(i).D)
                    x.WriteElementString("P", PYmult(i).P)
                    x.WriteElementString("Y", PYmult(i).y)
                    x.WriteEndElement()
                Next
            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears PYmult, then sizes it from Points and fills each Point by its ID attribute.
        ''' Points must precede every Point, and each ID must lie within the upper bound. A Points
        ''' value of -1 leaves PYmult as Nothing.
        ''' </summary>
        Public Sub ReadPYmultFromXML(ByRef xL As XmlNode) 'uses this in conjunction with helicalpileanalysissettings object
            Dim MyUB As Integer = -1
            PYmult = Nothing
            For Each xL0 As XmlNode In xL.ChildNodes
                Dim tmpInt As Integer
                Select Case xL0.LocalName
                    Case Is = "Points"
                        MyUB = CInt(xL0.InnerText)
                        If MyUB >= 0 Then ReDim PYmult(MyUB)
                    Case Is = "Point"
                        tmpInt = CInt(xL0.Attributes("ID").InnerText)
                        For Each xSL As XmlNode In xL0.ChildNodes
                            Select Case xSL.LocalName
                                Case Is = "D"
                                    PYmult(tmpInt).D = CDbl(xSL.InnerText)
                                Case Is = "P"
                                    PYmult(tmpInt).P = CDbl(xSL.InnerText)
                                Case Is = "Y"
                                    PYmult(tmpInt).y = CDbl(xSL.InnerText)
                            End Select
                        Next
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Orders the points by depth. Each pair out of order has D, P and y swapped together so
        ''' rows stay intact. For example, depths 5, 0, 2 become 0, 5, 2 after the first pass and 0,
        ''' 2, 5 after the second. Nothing or a single point returns at once.
        ''' </summary>
        Public Sub SortPYmult() 'Bubble sort algorythmn
            If PYmult Is Nothing Then Exit Sub
            Dim MyUB0 As Integer = PYmult.GetUpperBound(0)
            If MyUB0 = 0 Then Exit Sub
            For i As Integer = 0 To MyUB0 - 1
                For j As Integer = i + 1 To MyUB0
                    If PYmult(i).D > PYmult(j).D Then
                        SwapValues(PYmult(i).D, PYmult(j).D)
                        SwapValues(PYmult(i).P, PYmult(j).P)
                        SwapValues(PYmult(i).y, PYmult(j).y)
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Returns multiplier 1, 1 unless multipliers are enabled and present. It starts from the
        ''' first point, takes the last point when the depth reaches its D, and interpolates with
        ''' Find_VALinBetweenX inside any bracket containing the depth. A depth shallower than the
        ''' first point keeps the first point's values. The returned D is the requested depth.
        ''' </summary>
        Public Function ReturnPYmultsAtDepth(ByRef MyDepth As Double) As LateralPYmult
            Dim mAns As LateralPYmult
            mAns.D = 0
            mAns.P = 1.0
            mAns.y = 1.0

            If UsePYmultipliers = True Then
                If PYmult IsNot Nothing Then
                    Dim MyUB As Integer = PYmult.GetUpperBound(0)
                    mAns.P = PYmult(0).P
                    mAns.y = PYmult(0).y
                    If MyUB <> 0 Then
                        If MyDepth >= PYmult(MyUB).D Then
                            mAns.P = PYmult(MyUB).P
                            mAns.y = PYmult(MyUB).y
                        End If
                        ' A depth exactly on a shared boundary matches two brackets; the later one
                        ' is evaluated last, and its result is kept.
                        For j As Integer = 0 To MyUB - 1
                            If MyDepth >= PYmult(j).D And MyDepth <= PYmult(j + 1).D Then
                                mAns.P = Find_VALinBetweenX(MyDepth, PYmult(j).D, PYmult(j).P, PYmult(j + 1).D, PYmult(j + 1).P)
                                mAns.y = Find_VALinBetweenX(MyDepth, PYmult(j).D, PYmult(j).y, PYmult(j + 1).D, PYmult(j + 1).y)
                            End If
                        Next
                    End If
                End If
            End If
            mAns.D = MyDepth
            Return mAns
        End Function


        ''' <summary>
        ''' Builds a two-point profile with equal values at depth 0 and at MyDepth. Since deeper
        ''' points take the last point's values, the same P and y apply at every depth.
        ''' </summary>
        Public Overloads Sub SetPYMult(ByRef Puser As Double, ByRef Yuser As Double, ByRef MyDepth As Double)
            ReDim PYmult(1)
            PYmult(0).D = 0
            PYmult(0).y = Yuser
            PYmult(0).P = Puser
            PYmult(1).D = MyDepth
            PYmult(1).y = Yuser
            PYmult(1).P = Puser
        End Sub
        ''' <summary>
        ''' Replaces DX with eleven levels. Unit system 1 uses its own list; every other system uses
        ''' a second list multiplied by MyI.ConvLD. The array literal replaces the array sized by
        ''' the ReDim.
        ''' </summary>
        Public Sub SetDefaultDX(ByRef MyI As MODprojectInfo.ProjectInformation)
            ReDim DX(10)
            Select Case MyI.UnitSystem
                Case 1 'FEET
                    DX = {0, 0.1, 0.25, 0.375, 0.5, 0.75, 1, 1.5, 2, 4, 10}
                Case Else
                    DX = {0, 0.002, 0.005, 0.01, 0.015, 0.02, 0.03, 0.05, 0.07, 0.1, 0.3}
                    For i As Integer = 0 To DX.GetUpperBound(0)
                        DX(i) *= MyI.ConvLD
                    Next
            End Select
        End Sub
    End Class
End Module
