Imports System.Math
Imports System.Xml
Imports HelixPile.ModMain
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_Stages
Imports HelixPile.MODwater
Imports HelixPile.MOD_StageHolders
Module MOD_StageClass
    Public Const WallConditions_General = 0
    Public Const WallConditions_Temporary = 1
    Public Const WallConditions_Permanent = 2
    Public Const WallConditions_Extreme = 3

    Public Sub UpdateStageListComboBox(ByRef ST As List(Of Stage), ByRef CBX As ComboBox)
        CBX.Items.Clear()
        If ST Is Nothing Then Exit Sub
        Dim I As Integer
        Dim mystr As String
        For I = 0 To ST.Count - 1
            mystr = ST(I).Name
            If mystr = "" Then mystr = I & ": Stage" 'DEFAULT
            CBX.Items.Add(mystr)
        Next
    End Sub
    Public Sub UpdateStageListComboBox(ByRef ST As MOD_StageHolders.StageHolder, ByRef CBX As ComboBox)
        CBX.Items.Clear()
        If ST Is Nothing Then Exit Sub
        Dim I As Integer
        Dim mystr As String
        For I = 0 To ST.S.Count - 1
            mystr = ST.S(I).Name
            If mystr = "" Then mystr = I & ": Stage" 'DEFAULT
            CBX.Items.Add(mystr)
        Next
    End Sub
    Public Sub UpdateStageListComboBox(ByRef ST() As HelixPile.MOD_StageClass.Stage, ByRef CBX As System.Windows.Forms.ComboBox)
        CBX.Items.Clear()
        If ST Is Nothing Then Exit Sub
        Dim I As Integer
        Dim mystr As String
        For I = 0 To ST.GetUpperBound(0)
            mystr = ST(I).Name
            If mystr = "" Then mystr = I & ": Stage" 'DEFAULT
            CBX.Items.Add(mystr)
        Next
    End Sub
    Public Class Stage


        Public Name As String
        Public Converge As Double 'distance to right excavation
        Public SurfaceL() As Dpoint 'points of surface left
        Public SurfaceR() As Dpoint 'points of surface right
        Public Water As GroundWaterStageData = New GroundWaterStageData()
        Public Drive_PressureMethod As Integer 'key to what pressure method is used for the drive side
        Public DR_Side As Integer 'variable for which side is currently being change

        Public HelicalSettings As Helical_Analysis_Settings = New Helical_Analysis_Settings
        Public UseConventional As Boolean
        Public UseSprings As Boolean
        Public UseFE As Boolean
        Public SpringIsCalculated As Boolean
        Public FEM_IsCalculated As Boolean
        Public FEM_ResultsAvailable As Boolean 'This holds true even if the next step attempted in a stage failed due to convergence. 

        Public AnalyzeSlopeStability As Boolean 'added in v1859 to add general slope stability analysis. 
        Public Drive_Ka As Boolean
        Public Drive_Ko As Boolean
        Public Drive_Peck As Boolean
        Public Drive_KaTrapezoid As Boolean
        Public Drive_Ka_Mult As Double 'multiplier on ka for first rectangle
        Public Drive_Ka_Htri As Double ' Percent height of wall for first rectangle
        Public Drive_Ka_HtriBot As Double ' Percent height of wall for first rectangle measured from the bottom
        Public Drive_Zero_BelowSubgrade As Boolean
        Public Drive_Custom As Boolean
        Public Drive_TwoStep_Rect As Boolean
        Public FHWA_UseRotationalFS_ForBasal As Boolean = True
        Public Drive_ForceKaBelowSubgrade As Boolean
        Public Drive_FHWA As Boolean
        Public Drive_KaKoRat As Double = 0.5
        Public Drive_TwoStep_RM1 As Double 'Height of rectangle 1, relative to total wall height
        Public Drive_TwoStep_RM2 As Double 'Height of rectangle 2, relative to total wall height
        Public Drive_TwoStep_PERCENT As Double = 50 'Percentage of load on top rectangle. 
        Public DriveType_PressuresBelowGrade As Integer 'key to what pressures to use below the subgrade
        Public Const DriveType_Normal_BelowSubgrade = 0
        Public Const DriveType_Zero_BelowSubgrade = 1
        Public Const DriveType_ForceKaBelowSubgrade = 2
        Public Const DriveType_ActiveSlopeBelowSubgrade = 3 're-written on v1862 to support user defined deflection range
        Public Const DriveType_NYCDEP_BelowSubgrade = 4
        Public DR_PRESS As CustomPressureEnvelope = New CustomPressureEnvelope
        Public Drive_KaTrap_UseHdefinition As Boolean
        Public Drive_AdaptiveApparent_HtriangType As Integer
        Public Drive_AdaptiveApparent_HsupTop As Double
        Public Drive_AdaptiveApparent_HsupBot As Double
        Public Const Drive_AdaptiveApparent_HtriangType_User = 0
        Public Const Drive_AdaptiveApparent_HtriangType_PercentSupport = 1
        Public Drive_AdaptiveApparent_PressureMethod As Integer
        Public Drive_AdaptiveApparent_mKa As Double = 1.3
        Public Drive_AdaptiveApparent_UsePeckForSu As Boolean
        Public Drive_AdaptiveApparent_mHthrust As Double
        Public Const Drive_AdaptiveApparent_FromActive As Integer = 0
        Public Const Drive_AdaptiveApparent_FromHsoils As Integer = 1
        Public Const Drive_AdaptiveApparent_FromHsoilThrust As Integer = 2
        Public Const Drive_AdaptiveApparent_FromBetweenKaKo As Integer = 3 'added v15.4.2
        Public Drive_FluidPressureMode As Integer = 0
        Public mDriveFluid_GWT As Double = 0
        Public mDriveFluid_AboveGWT As Double = 0
        Public Drive_ActiveSlopeSettingsBelowGrade As ActivePressureSlopeSettingsBelowSubgrade
        Public Drive_Use3D As Boolean
        Public Drive_3DUseSimpleWedge As Boolean
        Public Drive_UseHfromBrokenSlope As Boolean = True
        Public RESIST_KP_EQUATION_DFR As Integer 'NOW IS THE MAIN KEY TO WHAT kp term that is used because we switched the naming convention so that 1 is caquot officially
        Public Resist_PressureMethod As Integer 'key to what pressure method is used for the resist side, if applicable
        Public Resist_Ko As Boolean
        Public Resist_Kp As Boolean
        Public Resist_Ko_Custom As Boolean
        Public Resist_Ko_M As Double
        Public Resist_KpDIV As Double
        Public Resist_KpMult As Boolean
        Public Resist_UseCaquot As Boolean 'CHANGED that this is now OBSOLETE
        Public Resist_CaquotEquation As Boolean
        Public Resist_UseLancellotta As Boolean 'CHANGED that this is now OBSOLETE
        Public Resist_IgnorePassiveForEmbedmentDepth As Boolean 'next two added Oct 26, 2006
        Public Resist_IgnorePasssiveDepth As Double
        Public RES_PRESS As CustomPressureEnvelope = New CustomPressureEnvelope
        Public RES_PassiveSlopeSettings As PassivePressureSlopeSettings =
            New PassivePressureSlopeSettings 'in development (2022) 
        Public RES_Use3D As Boolean
        Public RES_UsePassiveSofteningCohesion As Boolean
        Public RES_PassiveSofteningDepth As Double 'depth for which to apply lateral loading.
        Public FreeEarth As Boolean
        Public FixedEarth As Boolean 'CHANGED to OBSOLETE 
        Public UseRowesMomentReduction As Boolean 'OBSOLETE Now handled in LEM direcyly. 
        Public Multi_Auto As Boolean 'CHANGED TO OBSOLETE (loops don't exist anymore)
        Public Multi_Fixed As Boolean 'CHANGED TO OBSOLETE (loops don't exist anymore)
        Public Mutli_PreviousDx As Boolean 'CHANGED TO OBSOLETE (loops don't exist anymore)
        Public Multi_DistributeF As Boolean 'CHANGED TO OBSOLETE (loops don't exist anymore)
        Public Use_FS_ROT As Boolean
        Public Use_FS_ROT_NETMETHOD As Boolean
        Public Use_FS_PAS As Boolean
        Public Use_FS_Embed As Boolean
        Public Use_FS_Circular As Boolean
        Public Use_FS_TipWedge As Boolean
        Public FS_ROT_WALL_CAPACITY_OPTION As Integer = 0 'OLD (WAS USED BEFORE WAS SPLIT INTO TWO) 
        Public Const FS_ROT_WALL_NO_WALL_CAP = 0 'NOT USED ANYWHERE
        Public Const FS_ROT_WALL_DESIGN_CAP = 1 'NOT USED ANYWHERE
        Public Const FS_ROT_WALL_USER_WALL_M_CAP = 2 'USED
        Public FS_ROT_SOIL_PASSIVE_ABOVE_SUP_OPTION As Integer = 0
        Public Const FS_ROT_SOIL_PASSIVE_ABOVE_SUP_DEF = 0
        Public Const FS_ROT_SOIL_PASSIVE_ABOVE_SUP_Kp = 1
        Public UserWallMCAP As Double = 0
        'following was added April 2004 for Continuum10 release
        Public CircularFS_SlopeMethod As Integer 'can be BISHOP or JANBU1 (NO MACRO YET) 
        Public CircSurface As SlidingSurface
        'Following Added 09 April 2024
        Public HasFailed As Boolean
        'Current Worst Case ToeFS values
        Public ReqToe As Double 'based on FS values
        Public ToeFS As Double ' Fp + Fa / (DFr + DFf)
        Public ToeFSrot As Double ' rotational toe (1.5 min)
        Public ToeFSrot_Mdr As Double ' driving force for rotation
        Public ToeFSrot_Mres As Double ' resisting force for rotation
        Public ToeFSpas As Double ' passive spreading toe(2 minimum!)
        Public ToeFSpas_Fdr As Double ' driving force for passive spreading
        Public ToeFSpas_Fres As Double ' resisting force for passive spreading
        Public ToeFSembed As Double ' Fp/Fa value
        Public ToeFS_Mob As Double 'Normally equals the FSpas 4/7/09 
        Public ToeFSmob_Fdr As Double ' Normally equals the FSpas_fdr 4/7/09 
        Public ToeFSmob_Fres As Double ' Normally equals the FSpas_fres 4/7/09
        Public ToeFS_Circular As Double ' Calculated Circular Factors of Safety
        Public Toe_TipResist As Double ' static passive resistance at toe
        Public FS_Active As Double     ' Active Side Factor of safety using Real == 2* crit element
        Public FS_Active_TRUE As Double     ' Active Side Factor of safety using Real == 2* crit element
        Public FS_Active_Theory As Double     ' Active Side Factor of safety using Real == 2* crit element
        Public FS_FEM_C_PHI As Double 'New 2017 
        '''''''''''''''''''''''''''''''
        Public Use_FS_AxialGeotech_ForOpt As Boolean = False
        Public USE_FS_HYD_ForOpt As Boolean = False
        Public ToeFS_CALC_TYPE As Integer = 0 'LOTS OF OPTIONS TO ADD AS NEEDED 
        Public Drive_3D_RatioResults As Ratios2D3Darching
        Public UseBaseResistanceInToeFS As Boolean = False 'NO LONGER RELEVANT
        'follow three recently added (6/23/04) to hold results
        Public IsCalculated As Boolean
        Public ToeFS_required As FS_RequirementsToe = New FS_RequirementsToe
        Public UseNetWaterForceMethod As Boolean
        'Following added to encompass net pore water pressures in the backfill.
        Public Pwp(,) As GroundWaterPoint
        'following 8/2/4: added so that only 1 flowNet calculation is done per stage
        Public FlowNetIsCalculated As Boolean
        Public FShyd As Double
        Public FSupl As Double
        Public FShydIsCalculated As Boolean
        Public UseWallFRA As Boolean
        Public UseWallFRP As Boolean
        Public UseWallKaC As Boolean
        Public UseWallKpC As Boolean
        Public UseWallAxial As Boolean
        Public UseWallFS As Boolean
        Public FS_STR_Wall As Double
        'Next things added v14.1.0 for Slope stability analysis
        Public SlopeStabIsCalculated As Boolean
        Public SLP(,) As SlopePoint
        Public SlopeS As SlopeSurface
        Public SlopeSur As SlidingSurface
        Public SLPcrit As SlopePoint
        Public SlopeSurfaceIntermediate() As SurfaceLine 'this is built on the fly and re-set with every stage (OBSOLETE AS OF MANY YEARS AGO) 
        Public CustomSlopeSurface As List(Of SurfaceLine) = New List(Of SurfaceLine) 'added on v15.4.0 to keep track of custom surfaces for stagina analysis
        Public UseSlopeAutoSearchStartSurface As Boolean 'if TRUE starts from this 
        Public SlopeAutoSearchStart As SurfaceLine = New SurfaceLine
        Public OptionStoreIntermediateSlopes As Boolean
        'below added to support use of multiple codes
        Public Stage_StartDate As Date
        Public Stage_EndDate As Date
        Public Stage_Overlap As Double 'The number of days that this stage overlaps with the previous stage
        Public Stage_Duration As Double
        Public Calculate_BasalFS As Boolean
        Public FS_BasalStability As Double
        Public FS_BasalIsCalculated As Boolean
        Public BasalFS_Methods As List(Of BasalFSmethod) = New List(Of BasalFSmethod) '4/27/09 added to hold all results for basal methods
        Public EI_Stiff As Double
        Public DX_Clough As Double
        Public DX_CloughP As Double
        Public FS_Clouph As Double
        Public FS_Bearing As Double
        Public Clough_Calculate As Boolean
        Public Clough_Factors As Boolean
        Public Clough_IsCalculated As Boolean 'November 28, 2008 (Paratie 7.1.5)
        Public UndrainedAnalysis As Integer 'Undrained analysis flag
        Public SoilCode_Use As Boolean
        Public SoilCode_Index As Integer 'key to the index of which soil code is used
        Public SoilCode_Case As Integer 'Case index for Soil code
        'Settlement related calcs added v10.6.1
        Public SETTL_Calc As Boolean 'dont calculate if false. 
        Public SETTL_Spring_Clough As Boolean 'IF false, it will use FEM predictions.
        Public SETTL_SupportsArePermanent As Boolean
        Public SETTL_nD As Integer 'number of points to evaluate settlement results
        Public SETTL_xy() As Dpoint 'location of points for settlement calcualtions
        Public SETTL_dv() As Double 'wall displacement points
        Public SETTL_dH() As Double
        Public SETTL_Dvsmax As Double 'Maximum Surficial settlement magnitude
        Public SETTL_Avs As Double 'inflection poitn of curve
        Public SETTL_Ahs As Double 'inflection point of curve
        Public SETTL_Dvcmax As Double 'Maximum Surficial settlement magnitude
        Public SETTL_Avc As Double 'inflection poitn of curve
        Public SETTL_Ahc As Double 'inflection point of curve
        Public SETTL_DcminF As Double 'Clay thickness factor 
        Public SETTL_DsF As Double ' surficial reduction factor based onx excavation width
        Public SETTL_Dc As Double 'Clay thickness 
        Public SETTL_iFP As Double 'location for Ground surface settlement
        Public SETTL_Calculated As Boolean 'Added v10.6.1 on sept 20th, 2012
        Public SETTL_Max As Double 'Maximum settlement
        Public SETTL_Min As Double 'minimum settlement within a vertical settlement profile
        'following added Nov 19, 2013 for Paratie 9.2.1 and GEO5 1750 Apr 20 2013 release.
        Public SETTL_RAT_CANT As Double 'ratio when dealing with cantilever stages
        Public SETTL_RAT_SUP_INPLACE As Double 'ratio when a support was there
        Public SETTL_RAT_SUP_REMOVED As Double 'ratio over the distance of where a support was removed. (same number => not carried over)
        Public SETTL_AVX As Double 'Horizontal average strain
        Public SETTL_AVY As Double 'Vertical average strain

        ' The following should transfer directly to the settlement graphics.
        '"Cross-section area on active wedge (Am)" --> Pare{ye area Am to the Ground surface
        '"Cross-section area on Ground surface settlement (AS)" --> Pare{ye area As to the Ground surface at iFP
        '"Inner section area (Apl)" --> SETTL_Apl as above
        '"Area outside Ground surface settlement (Ad)" --> pare{ye area At to the Ground surface at iFP
        '"Cross-section area below wall (Ab)" --> pare{ye area Ab to the Ground surface below wall
        Public SETTL_Am As Double 'Area between active wedge (the maximum deformation area)
        Public SETTL_As As Double 'Area under surface settlement profile (Ground surface settlement region)
        Public SETTL_Apl As Double 'Area within the active wedge inward of settlement region.
        Public SETTL_Ad As Double 'Area between Settlement profile and Ground surface (outside of the active wedge)
        Public SETTL_Ab As Double 'Area between Ground surface and base elevation (below wall)
        Public SETTL_Acs As Double 'Area under surface settlement profile (Ground surface settlement region)
        'below added V16.0.0 to get surface settlement at wall midpoint. 
        Public SETTL_DxSurface As Double 'Horizontal surface movement at Grond surface. 
        'Active Pressure Envelope settings
        Public UPRESSL As CustomPressureEnvelope = New CustomPressureEnvelope 'default active pressure envelope (left engineered)
        Public UPRESSR As CustomPressureEnvelope = New CustomPressureEnvelope
        Public STRIP_UseParatie As Boolean 'for backwards compatibility. In Paratie v4-7 a set beta angle was used for strip footings. *now to be replaced with horizontal pressure balance based on ITA.
        Public STRIP_BETA As Double
        Public STAT() As DEEP_Statistic 'would return an array of 2x2 array, each position holds a type of stabilityfactor added v7.0.9
        Public STAT_ConfidenceParameters As DEEP_Statistic 'used to keep track of sples methodology.
        Public UseMultipleCodes As Boolean
        Public MultCode As List(Of MultCodeUse) = New List(Of MultCodeUse)
        Public mClay As Double 'clay coefficient used by some drive/resist pressure methods
        Public mElasticLoads As Double
        Public Use50PerCentLimitStiffProfiles As Boolean
        Public Zcut As Double
        Public Use_Zcut As Boolean
        '%%%%%%%%%%%%%%%
        '%%  EQ ADDED %%
        '%%%%%%%%%%%%%%%
        Public EQ_Use As Boolean 'allows use of ax and Az factors above if true
        Public EQ_IsCalculated As Boolean
        'equivalent static force method
        Public EQ_Method As Integer
        Public EQ_UseCodeAx As Boolean
        Public EQ_CodeIndex As Integer 'code index for EQ to be used
        Public EQ_ax As Double ' in g's (i.e. Acc/g)
        Public EQ_ay As Double ' in g's (i.e. Acc/g)
        Public EQ_az As Double ' in g's (i.e. Acc/g)
        Public EQ_B As Double 'used to determine method of analysis
        Public EQ_Hexc As Boolean 'real time earthquake analysis with excavation side specified. 
        Public EQ_Utop As Double
        Public EQ_Ubot As Double
        Public EQ_Ztop As Double
        Public EQ_Zbot As Double
        Public EQ_Ru As Double
        Public EQ_kFlag As Integer
        Public EQ_St As Double
        Public EQ_AutoDisplacement As Boolean 'if true => proceeds to first 3 % of displacement and back.
        Public EQ_aHbase As Double
        Public EQ_S As Double
        Public EQ_R As Double 'old R factor (probably should eliminate)
        Public EQ_Gamma As Double
        Public EQ_kH As Double
        Public EQ_Kv_UH As Double 'vertical force as for layers above subgrade
        Public EQ_Kv_DH As Double 'Vertical force ratio (only for sub subgrade layers)
        Public EQ_ZS As Double
        Public EQ_DXallowDes As Double
        Public EQ_VmaxByAmax As Double
        Public EQ_aMax As Double
        Public EQ_Tc As Double
        Public EQ_vMax As Double
        Public EQ_Fo As Double
        Public EQ_SoilType As String
        Public EQ_WallIsRigid As Boolean
        Public EQ_UseCustomHwall As Boolean
        Public EQ_UseWallInertia As Boolean
        Public EQ_Hwall As Double 'Height of wall for dynamic force application (used for MO when computing Dynamic earth force and INPUT unknown.
        'Variables below added on V13.4.0 for ITA method
        Public EQ_ITA_alpha As Double 'adjusts velocity of S-wave. 
        Public EQ_ITA_beta As Double
        Public EQ_ITA_Us As Double 'effective strain
        Public EQ_Rmethod As Integer 'key to the EC-8 method to apply
        Public EQ_HydroDynamic_UsePressures As Boolean
        Public EQ_FEQsoil As Double
        Public EQ_FEQwater As Double 'total water load
        Public EQ_UseCustomTrapezoid As Boolean
        Public EQ_TrapTopPercent As Double
        Public EQ_IgnoreFreeWaterHydrodynamic As Boolean
        Public EQ_UseAutoActiveSearchFX_EQ As Boolean
        Public EQ_MO_TO_ROCK As Boolean 'forces MO method to push soil shear stresses down to the rock. #
        Public MononobeFormulation As Integer = MO_EC8 'Added since version 19.0.0 (June 2021)###
        Public Const MO_EC8 = 0
        Public Const MO_Kraemer_Navfac_ITL_92_11 = 1
        Public EQ_Press As CustomPressureEnvelope = New CustomPressureEnvelope
        Public IncludeWallWeight As Boolean = False 'option to INCLUDE wall weight for EQ_MO_TO_ROCK method
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%
        '%%  EQ ENDS HERE (mostly) %%
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%
        Public STRmax As Double 'Maximum strength of tieback for a support
        Public IncludeInReport As Boolean
        Public Use_UserTiebackGEOFS As Boolean 'if true then int refers to the minimum (left side) FS for the user tieback 
        Public FS_TiebackGEO As Double 'ADDED FOR VER 2 
        Public Use_UserTiebackSTRFS As Boolean
        Public TiebackSTRmode As Integer 'IF 0 IT is ALS/LFRD MULT (ORIGINAL (DEFAULT)) ELSE 1 => fixed value, else 2 => code-based ASD-based as fraction of gamma y
        Public FS_TiebackSTR As Double 'ADDED FOR VER 2 => either a CONSTANT FS or a fixed factor (defaults to 0.6).
        Public PHI_MSE_REINF_STR As Double = 0.5
        Public UseMaxPassivePressure As Boolean 'added for NYCDEP - limits passive to this pressure (default at 3 tsf). BLWTN method
        Public PassiveMaxPressure As Double 'tsf for NYCDEP/BWLTN
        'variables for Paratie
        Public UseElasticityRigidityEquations As Boolean
        Public PARATIE_UseConventionalFS As Boolean
        Public UseLongTermConditions As Boolean
        'following added 2 Sept 2004
        Public UseWedgeOptimization As Boolean
        Public BaseWallIsActive As Boolean = False
        Public AnyWallIsActive As Boolean = False
        Public WallBottomActive As Double
        Public WallTopActive As Double
        'Wedge Optimization variables
        Public WedgeSettings As WedgeAnalysisSettings 'consolidated in cosmopolitan 9
        Public Wedge_ForcePAS As Boolean
        Public Wedge_ForceACT As Boolean
        Public Wedge_ACTmin As Double
        Public Wedge_ACTmax As Double
        Public Wedge_PASmin As Double
        Public Wedge_PASmax As Double
        Public Wedge_PAS_DX As Double
        Public Wedge_ACT_DX As Double
        'Added v10.5.1 to respond to NAVFAC DM-7.2 changes 
        Public UseDifferentCenterWaterEL As Boolean
        Public QwaterFlow As Double 'the total flow quantity for this stage. 
        Public WaterIsPluggedLeft As Boolean
        Public WaterIsPluggedRight As Boolean
        Public IncludeWallFrictionForClays As Boolean
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        '        NEW STAGE VARIABLES 
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        Public SlopeCharacterize As Integer
        Public FSslopeMinSuggested As Double
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        '   NEW Flag added Oct 5th, 2007 for supports that are to be designed with an axial force
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        Public Calculate_AxialGEO As Boolean
        Public AxialGeoIsCalculated As Boolean
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        Public WallBeamAnalysisType As Integer ' 0 => without negative moment concrete; else 1 is with negative moment at bottom of P for supports.
        Public WallBeam_NegativeMomentPercent As Double
        Public UseSimpleSpanMoments As Boolean
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        '   NEW BUCKLING VARIABLES LISTED HERE (CSM V7)
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        Public HasFS_Buckling_Hoop As Boolean 'added for version 7.0.8 to return the FS for any top wale/ring/hoop (looks to first spacing distance)
        Public FS_BucklingHoop As Double
        Public CALTRANS_Settings As CALTRANS_CT_Settings = New CALTRANS_CT_Settings 'added on 2019
        Public ActiveCFS As ActivePassivePressureCalculator
        Public PassiveCFS As ActivePassivePressureCalculator
        Public TipWedgeFS As ToeBaseStabilityCalc = New ToeBaseStabilityCalc
        Public ArchingSettingsNL As ArchingEquationsLEM = New ArchingEquationsLEM
        Public SheetPileCorrosionSettings As SheetPileCorrosion = New SheetPileCorrosion
        Public LoadTestIndex As Integer = -1
        Public LateralLoadIndex As Integer = -1
        '
        ''%%%%%%%%%%%%%%
        'Following added to CSM9.2 (June 26, 2020 update) 
        Public UseCustomTolerance As Boolean
        Public CustomTolerancePercent As Double
        '*****************************************
        Public Analysistype As Integer 'Flag as to what type of structure (wall, pile, or tunnel) 
        Public Const Analysistype_Static As Integer = 0
        Public Const Analysistype_pushover As Integer = 1
        Public Const Analysistype_Dynamic As Integer = 2
        Public Const Analysistype_Consolidation As Integer = 3 'Started on CSM9.3 (Nov 2022) 
        Public Const Analysistype_strenghtReduction As Integer = 4 'New for CSM9.3 (June 2023) 
        Public PushoverDOF As Integer
        Public DX() As Double 'lateral displacement on step n
        Public NstepsDyn As Integer 'number of time steps to perform for dynamic analysis MO-EQ-Ritz Vector
        'following inputs define time history
        Public dtDyn As Double ' size of time step 
        Public WaveSettings As WaveAnalysisSettings = New WaveAnalysisSettings()

        Public FloodSettings As FloodAnalysisSettings = New FloodAnalysisSettings

        Public Bearing_Capacity_Equation As Integer = 0 'default to added shaft cap.
        Public UseCustomFSpiles As Boolean
        Public FS_PILE_SHAFT, FS_PILE_BEARING As Double
        Public PileSTRcode As Integer
        Public TunnelOpts As TunnelSettlementOptions = New TunnelSettlementOptions()
        Public FHWA_PECK_SOFT_CLAY_METHOD As Integer = 0
        Public IncludeRTsoilRESM As Boolean = False
        Public WallModelAsLaggingBetweenWalers As Boolean = False
        Public MyXML As MyXML_Result = New MyXML_Result()
        Public UsePassiveInteractionFactor As Boolean
        Public DeadManInteractionFactor As Double = 1.0
        Public MinPressureOpts As MinDrivingPressures = New MinDrivingPressures 'added 2022
        Public RollerCompact As List(Of RollerLoad) = New List(Of RollerLoad) 'ADDED 7/21/2023
        Public GeoTextileFS As GeotextileDesignFactors = New GeotextileDesignFactors 'ADDED 7/21/2023

        Public SoilReinforcementOpts As SoilReinforcementStageParameters = New SoilReinforcementStageParameters
        Public MSEenvelope_Generic As MSEcoherentMethodPressureEnvelope = New MSEcoherentMethodPressureEnvelope With {
            .TopFactorOnKo = 1.5, .FactorOnKa = 1.0} ' y²=5.8


        Public MSEenvelope_Strips As MSEcoherentMethodPressureEnvelope =
            New MSEcoherentMethodPressureEnvelope With {.TopFactorOnKo = 1.7, .FactorOnKa = 1.2} ' y²=2.8
        Public MSEenvelope_WireGrids As MSEcoherentMethodPressureEnvelope =
            New MSEcoherentMethodPressureEnvelope With {.TopFactorOnKo = 2.5, .FactorOnKa = 1.2} ' y²=0.8
        Public GravityWallSupportMoments As Integer = 0 'new option as of 16.4.4
        Public Const GravityWallSupports_ServiceReaction = 0
        Public Const GravityWallSupports_AllowableCapacity = 1
        Public Const GravityWallSupports_UltimateCapacity = 2
        'These were default settings for gravity walls up to version 16.4.3
        Public MSE_Sliding_METHOD As Integer = 0 'used for gravity walls. 
        Public Const MSE_Sliding_NotExamined = 0 'no longer implemented as of ver 15.4.0
        Public Const MSE_Sliding_US_Method = 1
        Public HasMSE_FSsliding As Boolean = False
        Public FS_Sliding_MSE As Double
        Public MSE_Bearing_METHOD As Integer = 0 'used for gravity walls. 
        Public Const MSE_Bearing_NotExamined = 0
        Public Const MSE_Bearing_US_Method = 1
        Public HasMSE_FSbearing As Boolean = False
        Public FS_Bearing_MSE As Double
        Public FS_ROT_MSE As Double
        Public GRAV_BEARING_AVERAGE_MULT_SUPPORTS As Boolean = True
        Public GRAV_BEARING_NREACT_AT_CENTER_LARGE_FS_ROT As Boolean = False 'Default is to put it at the toe (variable only applicable when FS_ROT > 10)
        '**
        'MSE coherent pressures for wall elements. 
        '  ********************************************
        Public MSE_REINF_METHOD As Integer = 0 'essentially the type of MSE method to use
        Public Const MSE_REINF_METHOD_AUTOMATIC = 0 ' Selected based on the reinforcement thickness 
        Public Const MSE_REINF_METHOD_COHERENT = 1 ' Coherent method pressures 
        Public Const MSE_REINF_METHOD_STIFFNESS_AASHTO = 2 ' Strips or mesh reinforcement based on AASHTO guidance
        Public Const MSE_REINF_METHOD_STIFFNESS_ALLEN_2018 = 3 '
        Public MSE_ExamineLEMmobilization As Boolean = False
        Public MSE_LEMmob_FS As Double = 1.5
        Public MSE_LEMmob_UseMidPoint As Boolean = True 'mobilized strength is integrated at midpoint of geosynthetic. 
        Public MSE_LEMmob_ForceMETHOD As Integer = 0
        Public Const MSE_LEMmob_ForceMETHOD_EQUAL_DISTR = 0
        Public Const MSE_LEMmob_ForceMethod_StiffnessBased = 1
        Public MSE_CoherentPressureDiagram As Integer = 0
        'default key for renforcement thickness type for this stage. 
        Public TUNNEL_LOAD_COMB_TAG As String = CStr(0)

        '%%%%%%%%%%%%%%%%%%
        'Patch for CSM9.4.6 (October 2023) 
        Public LimitCantileverShear As Boolean
        'only used if limiting the cantilever shear
        Public ShearLimitCantileveFactor As Double = 4
        'patch 9.4.10 (Jan 2024)
        Public FHWA_UseWaterThrustInTrapezoid As Boolean = False
        Public FHWA_MultiplyWaterByKaMult As Boolean = False
        Public UseArcLengthControl As Boolean = True
        Public UseCustomFEtolerance As Boolean = False
        Public FE_ConvergeTolerance As Double = 0.03
        Public FE_InitialSubStepIncrement As Double = 0.2
        Public FE_SubStepRelativeTolerance As Double = 0.03
        Public FE_resetdisps As Boolean = False

        Public WallConditions As Integer = WallConditions_General
        'New for CSM9.5.6 (Nov 2023) 
        Public PerformConsolidation As Boolean
        'starting in CSM9.3 (Nov 2022) 
        Public PerformStrengthReductionAnalysis As Boolean ' only for strenghtReduction
        Public AnalysisType_FEM As Integer 'should follow key at DesignSection level (determined WHEN setting up stage based on what settings are defined at the section level:
        'if no dynamic settings or NO wave load or flood load then static 
        Public Const AnalysistypeFEM_plastic As Integer = 0
        Public Const AnalysistypeFEM_Consolidation As Integer = 1
        Public Const AnalysistypeFEM_strenghtReduction As Integer = 2
        Public Const AnalysistypeFEM_Dynamic As Integer = 3
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        '   ITERATION settings TAB
        '   Added on version 19.0.0 (June 9, 2021) 
        '%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%
        Public Algorithm As Integer = 2 'this is Newton as of v15.10.0 and was found to be the most 
        '    'robust for dynamic, push-over and consolidation modeling.
        Public algorithm_linesearch As Integer = 0
        Public algorithm_modified As Integer = 1
        Public algorithm_krylov As Integer = 2
        Public combineAlgos As Boolean = False
        Public substepMethod As Integer = 0 'substeps in phase -rectangular
        Public substepMethod_onlyDecrease As Integer = 0
        Public substepMethod_AdaptiveNonIt As Integer = 1
        Public substepMethod_AdaptiveIt As Integer = 2
        Public desired_max_it As Integer = 30
        Public desired_min_it As Integer = 5
        Public max_iterations As Integer = 60
        Public over_relaxation As Double = 1.0#
        Public dynaDt As Double = 0.01
        Public dynaN As Integer = 100
        Public currentDtIndex As Integer = -1 'will re-initialize this to zero for START of each stage
        'Following are parameters used for "reading" earthquake time history data into a triangle surface for Structural system coupling
        Public DynImport As Boolean = False
        'Time history loadings are in the X-Y plane
        Public EQanalysisType As Integer = EQ_analysis_Pseuodostatic
        Public Const EQ_analysis_Pseuodostatic As Integer = 0
        Public Const EQ_analysis_TimeHistory As Integer = 1
        Public UseEQx As Boolean = False 'following only used for EQ_analysis_TimeHistory setting
        Public UseEQz As Boolean = False 'following only used for EQ_analysis_TimeHistory setting
        Public multiplyEQx As Boolean = False 'ONLY Used for CATEGORIES combos (not time histories)
        Public multiplyEQz As Boolean = False
        Public EQzTimeHistoryId As Integer = 0 'defaults to first time history in the list ID 0
        Public EQxTimeHistoryId As Integer = 0 'defaults to first time historin  the list ID 0
        Public FS_RES_HeelBlocks As Double = 2
        '*****************************'
        Public UnsatSettings As UnsaturatedAnalysisSettings =
            New UnsaturatedAnalysisSettings(2)
        Public Cost_S As MOD_COST.StageCost = New MOD_COST.StageCost
        Public UseCost As Boolean 'Flags whether or not to use the schedule & cost
        'tab on this stage
        Public UseAutoSchedule As Boolean 'if TRUE will pull totalkditchCOST value from MOS2D modeler
        Public CostIsCalculated As Boolean 'holds true when Cost calcs have been retrieved from DEXcava mesh object. 
        Public Sub SetDefaultStageMethods(ByRef DS As DesignSection, ByRef n As Integer, Optional iWall As Integer = 0)
            'Procedure added 1-19-05


            'RE-SIZE MULTIPLE CODES
            MultCode.Clear()
            MultCode.Add(New MultCodeUse())

            CustomSlopeSurface.Clear()
            Drive_KaKoRat = 0.5 '(NOT ON FORM)
            Drive_PressureMethod = 0 'default to Ka * gamma * H
            Drive_Ka_Mult = 1.3#
            Drive_Ka_Htri = 25
            Drive_AdaptiveApparent_UsePeckForSu = True

            'code below uses WORD varibale converted using ITERATION (some rounding)
            If DS.ProjectInfo.UnitSystem = 1 Then
                Drive_TwoStep_RM1 = 0.024 'meters
                Drive_TwoStep_RM2 = 0.012 'meters
            Else

                Dim wFac As Double = UnitConvert(1).S / UnitConvert(DS.ProjectInfo.UnitSystem - 1).S

                Drive_TwoStep_RM1 = Math.Round(3.771653543307086 * wFac, 2) 'feet [converted from meters]

                Drive_TwoStep_RM2 = Math.Round(1.885826771653543 * wFac, 2) ' (NOT ON FORM)
            End If
            DriveType_PressuresBelowGrade = 0 'default to zero
            CALTRANS_Settings.AssumeNegativeDisplacementAtBase = False
            CALTRANS_Settings.mTopStrut = 1.15
            CALTRANS_Settings.MultiplyTopStrutForce = False
            CALTRANS_Settings.NegPercentDX = 15


            DR_PRESS.Resize(1)
            DR_PRESS.SetPoint(0, DS.Staging(iWall).MyWall.Top, 0)
            DR_PRESS.SetPoint(1, DS.Staging(iWall).MyWall.Top - DS.Staging(iWall).MyWall.L, 0)
            RES_PRESS.Resize(1)
            RES_PRESS.SetPoint(0, DS.Staging(iWall).MyWall.Top, 0)
            RES_PRESS.SetPoint(1, DS.Staging(iWall).MyWall.Top - DS.Staging(iWall).MyWall.L, 0)


            'sets full pressure arrows for active pressure envelope (both left and right side) 
            UPRESSL.Resize(1)
            UPRESSL.SetPoint(0, DS.Staging(iWall).MyWall.Top, 0)
            UPRESSL.SetPoint(1, DS.Staging(iWall).MyWall.Top - DS.Staging(iWall).MyWall.L, 0)
            UPRESSR.Resize(1)
            UPRESSR.SetPoint(0, DS.Staging(iWall).MyWall.Top, 0)
            UPRESSR.SetPoint(1, DS.Staging(iWall).MyWall.Top - DS.Staging(iWall).MyWall.L, 0)

            '*****************************************
            '***************************************** 
            'NOTE => Resist_Ko_M calculations are actually applied in the code
            'at the time of optimization of each stage. The reason this value
            'is important is that although through iteration of FT used for each
            'support at each stage, the program must ensure net force can be
            'achieved, and remain stable (hence FT for a step = FT for step + Mko * Ko
            '******************************************

            Resist_PressureMethod = 1

            Resist_Ko_M = 1.5

            '*************************************************

            Resist_KpDIV = 1.5
            '
            '
            RESIST_KP_EQUATION_DFR = 1
            Resist_IgnorePassiveForEmbedmentDepth = False 'return to 1.5 overburden (Oct 8, 2006)
            Resist_IgnorePasssiveDepth = 0.5
            If DS.ProjectInfo.UnitSystem = 1 Then Resist_IgnorePasssiveDepth = 2
            '
            '***********************************************
            '***********************************************
            FreeEarth = True 'this default to TRUE for structures 
            FixedEarth = False
            'default to false for rowe's moment reduction
            UseRowesMomentReduction = False
            Multi_Auto = False
            Multi_Fixed = True
            Mutli_PreviousDx = False

            '***********************************************
            '***********************************************

            Use_FS_PAS = True
            Use_FS_ROT = True
            Use_FS_Embed = True


            UseWallFRA = False
            UseWallFRP = False
            UseWallKaC = False
            UseWallKpC = False
            UseWallAxial = False
            UseWallFS = True
            FS_STR_Wall = 1.5 'this is for reinforced concrete walls, if used. 

            AnalyzeSlopeStability = False 'boolean that determines if this section generally analyzes using code. 
            SlopeStabIsCalculated = False

            EQ_Use = False
            EQ_ax = 0
            EQ_ay = 0
            EQ_Method = 0 '0 = > Mono okabe method
            EQ_CodeIndex = 0 'the user defined code used to calculate EQ factors
            EQ_B = 3 / 4 'default to 0.75 for B.
            EQ_St = 1 '(default to 1 block)
            Clough_Calculate = True
            Calculate_BasalFS = True

            'Added v10.6.1 
            'Default values correspond to CPT_WALLS values in PMtools.
            mElasticLoads = 1
            SETTL_Calc = True 'it will use FE results
            SETTL_nD = 20
            SETTL_iFP = 4.5
            SETTL_Spring_Clough = False 'if true => uses the displacement from the clough spring calculations.
            SETTL_DcminF = 0.35
            SETTL_DsF = 1.4
            'following added Nov 19, 2013 for Paratie 9.2.1 and GEO5 1750 Apr 20 2013 release.
            SETTL_RAT_CANT = 1
            SETTL_RAT_SUP_INPLACE = 0.85
            SETTL_RAT_SUP_REMOVED = 1.1

            mClay = 0.3 'update to match Pmtools Composite selection index. (CPT_WALLS)
            '(NOT ON FORM, used to be 0.35)

            Stage_StartDate = Today.Date.AddDays(30 * n) 'default value for stage date that will be overwritten upon import.
            Stage_Duration = 30
            Stage_EndDate = Stage_StartDate.AddDays(30)
            Stage_Overlap = 0

            'Earth quake factors
            EQ_Fo = 0 'e.h. 4/1.5*EQ_ax * EQ_St/ (3 *EQ_R)
            EQ_R = 1
            EQ_Gamma = 1
            EQ_S = 1
            EQ_DXallowDes = 0
            EQ_aHbase = 0
            EQ_aMax = 0
            EQ_vMax = 0
            EQ_VmaxByAmax = 0
            EQ_Tc = 0
            EQ_kFlag = 0
            EQ_Kv_DH = 0
            EQ_Kv_UH = 0
            EQ_ZS = 0
            EQ_Ubot = 0
            EQ_Utop = 0
            EQ_Zbot = 0
            EQ_Ztop = 0
            EQ_UseCodeAx = False
            EQ_SoilType = "None" 'flag that provides a notice that this is not set by default. 
            EQ_WallIsRigid = False 'default to false (no axial wall inertia forces)

            EQ_ITA_alpha = 0 'nust be decimal non -zero value. At ITA a = 0
            EQ_ITA_Us = 0 'for non-cohesionless soils this is user defined. 
            EQ_ITA_beta = 0 'unbonded length

            EQ_UseCustomHwall = False
            EQ_UseWallInertia = False

            IncludeInReport = True
            UseNetWaterForceMethod = True
            UndrainedAnalysis = 2 'this default to neutral network analysis for respective stage.
            UseMaxPassivePressure = False 'defaults to false for NYCDEP using BWLTN chart method
            PassiveMaxPressure = 3 'tsf (default for BWLTN method for NYCDEP
            PARATIE_UseConventionalFS = False
            'defaults to false, if True => back analysis to agree with WALLAP
            STRIP_UseParatie = True
            STRIP_BETA = 45
            WedgeSettings.UseWedgeOptimization = True
            WedgeSettings.Wedge_ForceACT = False
            WedgeSettings.Wedge_ForcePAS = False
            WedgeSettings.SmoothPassivePressures = False
            WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = True
            WedgeSettings.Wedge_ACT_DX = 0.25
            WedgeSettings.Wedge_PAS_DX = 0.25
            WedgeSettings.Wedge_ACTmax = 1.25
            WedgeSettings.Wedge_ACTmin = 0.75
            WedgeSettings.Wedge_PASmax = 1.25
            WedgeSettings.Wedge_PASmin = 0.75
            WedgeSettings.WedgeAnalysisType = 1
            WedgeSettings.UseDistributionAngleActive = False
            WedgeSettings.THETA = 45
            TiebackSTRmode = 0 'default to ALS multiplier
            FS_TiebackSTR = 0.6
            'new terms added v7.0.3
            UseDifferentCenterWaterEL = False

            IncludeWallFrictionForClays = False

            IncludeInReport = True 'keep stages as default to display in output results documents


            SlopeCharacterize = 0 'general case nothing
            FSslopeMinSuggested = -1 'set to negative number to immediately override if used.

            Try
                SlopeSur = New SlidingSurface
            Catch ex As Exception
            End Try
            EQ_UseCustomTrapezoid = False
            EQ_TrapTopPercent = 2 / 3 * 100

            'following added 5/30/11
            ActiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo, False)
            PassiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo, True)

            ArchingSettingsNL = New ArchingEquationsLEM

            SheetPileCorrosionSettings = New SheetPileCorrosion(DS.ProjectInfo.UnitSystem)

            UsePassiveInteractionFactor = False
            DeadManInteractionFactor = 1.0


            TunnelOpts.SetDefault(DS.ProjectInfo.UnitSystem)

            LimitCantileverShear = False
            ShearLimitCantileveFactor = 4
            FS_RES_HeelBlocks = 2.0#
        End Sub
        Sub CopyStage_Surface(ByRef ST2 As Stage)
            Dim S As Integer
            Dim upperIndex As Integer

            'Resize the Left Surface
            If Not SurfaceL Is Nothing Then
                upperIndex = SurfaceL.GetUpperBound(0)
                ReDim Preserve ST2.SurfaceL(upperIndex)
                For S = 0 To upperIndex
                    ST2.SurfaceL(S) = SurfaceL(S)
                Next S
            Else
                ST2.SurfaceL = Nothing
            End If

            'Resize the Right Surface
            If SurfaceR IsNot Nothing Then
                upperIndex = SurfaceR.GetUpperBound(0)
                ReDim Preserve ST2.SurfaceR(upperIndex)
                For S = 0 To upperIndex
                    ST2.SurfaceR(S) = SurfaceR(S)
                Next S
            Else
                ST2.SurfaceR = Nothing
            End If
        End Sub
        Sub CopyStage_SurfaceLeft(ByRef ST2 As Stage)
            If Not SurfaceL Is Nothing Then
                Dim S As Integer
                Dim UU As Integer
                UU = SurfaceL.GetUpperBound(0)
                ReDim Preserve ST2.SurfaceL(UU)
                For S = 0 To UU
                    ST2.SurfaceL(S) = SurfaceL(S)
                Next S
            Else
                ST2.SurfaceL = Nothing
            End If
        End Sub
        Sub CopyStage_SurfaceRight(ByRef ST2 As Stage)
            If Not SurfaceR Is Nothing Then
                Dim S As Integer
                Dim UU As Integer
                UU = SurfaceR.GetUpperBound(0)
                ReDim Preserve ST2.SurfaceR(UU)
                For S = 0 To UU
                    ST2.SurfaceR(S) = SurfaceR(S)
                Next S
            Else
                ST2.SurfaceR = Nothing
            End If
        End Sub
        Public Sub CopyStage_WaterData(ByRef W1 As GroundWaterStageData, ByRef W2 As GroundWaterStageData)
            If W2 Is Nothing Then W2 = New GroundWaterStageData
            W2.ConstantHead = W1.ConstantHead
            W2.CustomSurface = New SurfaceLine
            If W1.CustomSurface Is Nothing Then W1.CustomSurface = New SurfaceLine
            W1.CustomSurface.Copy(W1.CustomSurface, W2.CustomSurface)
            W2.Dexc = W1.Dexc
            W2.Mode = W1.Mode
            W2.Type = W1.Type
            W2.UpdatePressures = W1.UpdatePressures
            W2.UseCustomSurface = W1.UseCustomSurface
            W2.UseLining = W1.UseLining
            W2.UsePorePressureLines = W1.UsePorePressureLines
            W2.Z = W1.Z
            W2.Zexc = W1.Zexc
        End Sub
        Public Function SoilCodesUseRisk(ByRef DS As DesignSection) As Boolean
            If Me.UseMultipleCodes Then
                Dim I As Integer = DS.Return_CurrentUserSoilCode()
                If UserSoilCodes(I).S(0).RiskBasedMethodForPileCapacity > 0 Then Return True
            ElseIf Me.SoilCode_Use Then
                If SoilCodes(SoilCode_Index).S(SoilCode_Case).RiskBasedMethodForPileCapacity > 0 Then Return True
            End If
        End Function
        Public Function SoilCodesReturnRiskMethod(ByRef DS As DesignSection) As Integer
            Dim TheDefault As Integer = 0
            If Me.UseMultipleCodes Then
                Dim I As Integer = DS.Return_CurrentUserSoilCode()
                Return UserSoilCodes(I).S(0).RiskBasedMethodForPileCapacity
            ElseIf Me.SoilCode_Use Then
                Return SoilCodes(SoilCode_Index).S(SoilCode_Case).RiskBasedMethodForPileCapacity
            Else
                Return TheDefault
            End If
        End Function
        Public Function Mult_Codes(ByVal iCODE As Integer) As Boolean
            For Each MC In MultCode
                If MC.UserCodeIndex = iCODE Then
                    If MC.UseCode = True Then Return True

                End If
            Next
            Return False
        End Function
        Public Function Mult_CodesIsIncluded(ByVal iCODE As Integer) As Boolean
            For Each MC In MultCode
                If MC.UserCodeIndex = iCODE Then
                    If MC.UseCode = True Then Return MC.CodesIsIncluded
                End If
            Next
            Return False
        End Function
        Public Sub Mult_CodesIsIncludedSet(ByVal iCODE As Integer, ByVal val As Double)
            For Each MC In MultCode
                If MC.UserCodeIndex = iCODE Then
                    MC.CodesIsIncluded = val
                End If
            Next
        End Sub
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of Stage))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim j = -1
            For Each S In L
                j += 1
                StageToXML(w, S, j)
            Next
            w.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of Stage))
            L.Clear()
            For Each x As XmlNode In wn
                Select Case x.LocalName
                    Case "Stage"
                        Dim S = New Stage
                        StageFromXML(x, S)
                        L.Add(S)
                End Select
            Next
        End Sub
        Function ReturnFScohesion(ByRef UserSoilCode1 As General_SoilCode) As Double
            Dim I As Double = 1
            If SoilCode_Use = True And UseMultipleCodes = False Then
                I = SoilCodes(SoilCode_Index).S(SoilCode_Case).F_C
            ElseIf UseMultipleCodes Then
                If UserSoilCode1 Is Nothing Then Return 1.0#
                I = UserSoilCode1.S(0).F_C
            End If
            Return I
        End Function
        Public Function CheckSurfaceIntegrity() As Integer
            'this procedure ensures the integrity of the surface. Points that are too close are combined
            'points that are out of sequence are sequenced.
            Dim U As Integer
            Dim I As Integer
            CheckSurfaceIntegrity = 0 'this is returned if no problems exist.
            'Begin by Removing immediatly sequential points that are identical.
            'New following developed 11.0.4 June 2016 to finding repeating points

            'First Start at the left surface
            Try
                Do
                    U = SurfaceL.GetUpperBound(0)
                    If U > 1 Then 'can have second order >2 nodes
                        'look for immediately overlapping X,Y values NOTE sequential only, inserted points can not be added here
                        For I = 0 To U - 1

                            If SurfaceL(I).X = SurfaceL(I + 1).X And SurfaceL(I).Y = SurfaceL(I + 1).Y Then
                                CheckSurfaceIntegrity += 1
                                Erase_SurfacePoint(Me, I + 1, True)
                                GoTo LAB01
                            End If
                        Next
                    End If
                    Exit Do
LAB01:
                Loop
            Catch ex As Exception

            End Try
            'Following Looks to see if ANY OF THE PTS are reversed out and also any random insertions (ODD scheme fixed)
            Try
LAB11:          U = SurfaceL.GetUpperBound(0)
                If U > 1 Then 'can have second order >2 nodes
                    Dim XLbound As Double = SurfaceL(0).X
                    Dim XRbound As Double = SurfaceL(U).X
                    'FOLLOWING loop will look for nodes that are outside of the bounds of the L and R x bounds
                    For I = 1 To U - 1
                        If SurfaceL(I).X < XLbound Or SurfaceL(I).X > XRbound Then
                            CheckSurfaceIntegrity += 1
                            Erase_SurfacePoint(Me, I, True)
                            GoTo LAB11
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try

            Try
LAB12:
                U = SurfaceR.GetUpperBound(0)
                For I = 0 To U - 1

                    If SurfaceR(I).X = SurfaceR(I + 1).X And SurfaceR(I).Y = SurfaceR(I + 1).Y Then
                        CheckSurfaceIntegrity += 1
                        Erase_SurfacePoint(Me, I + 1, False)
                        GoTo LAB12
                    End If
                Next
            Catch ex As Exception

            End Try
            'check to make sure the left to right surface is in sequence 
            Try
LAB13:
                U = SurfaceR.GetUpperBound(0)
                If U > 1 Then 'can have second order >2 nodes
                    Dim XLbound As Double = SurfaceR(0).X
                    Dim XRbound As Double = SurfaceR(U).X
                    'FOLLOWING loop will look for nodes that are outside of the bounds of the L and R x bounds
                    For I = 1 To U - 1
                        If SurfaceR(I).X < XLbound Or SurfaceR(I).X > XRbound Then
                            CheckSurfaceIntegrity += 1
                            Erase_SurfacePoint(Me, I, False)
                            GoTo LAB13
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
            CheckSurfaceIntegrity += CleanSurfaceProgression(SurfaceL)
            CheckSurfaceIntegrity += CleanSurfaceProgression(SurfaceR)
        End Function
        Public Shared Function CleanSurfaceProgression(ByRef S As Dpoint()) As Integer
            CleanSurfaceProgression = 0
            Dim U As Integer
            Dim I As Integer
            Dim l0, lu As Double
            Try

                U = S.GetUpperBound(0)
                If U < 2 Then Exit Function
                l0 = S(0).X
                lu = S(U).X

                For I = 1 To U - 2
                    If S(I).X >= lu Then 'we found the first overhang value
                        ReDim Preserve S(I)
                        Exit For
                    End If
                Next
LAB01:
                U = S.GetUpperBound(0)
                If U < 2 Then Exit Function
                l0 = S(0).X
                For I = U - 1 To 1 Step -1
                    If S(I).X = l0 Then 'we found the first overhang value
                        RemovePointFromArray(S, I)
                        CleanSurfaceProgression += 1
                        GoTo LAB01
                    End If
                Next

            Catch ex As Exception

            End Try
        End Function

        Public Shared Sub RemovePointFromArray(ByRef arr As Dpoint(), ByVal index As Integer)

            Dim u As Integer = arr.GetUpperBound(0)
            If index < u Then
                For I = index To u - 1
                    arr(I).X = arr(I + 1).X
                    arr(I).Y = arr(I + 1).Y
                Next
            End If
            ReDim Preserve arr(u - 1)

        End Sub
        '*********************************************************************************
        '* SetLevel => sets the elevation of the surface at all points to the value EL
        '*********************************************************************************
        Sub SetLevel(ByRef EL As Double)
            If SurfaceL IsNot Nothing Then
                Dim i As Integer
                For i = 0 To SurfaceL.GetUpperBound(0)
                    SurfaceL(i).Y = EL
                Next
            End If
            If SurfaceR IsNot Nothing Then
                Dim i As Integer
                For i = 0 To SurfaceR.GetUpperBound(0)
                    SurfaceR(i).Y = EL
                Next
            End If
        End Sub
        Public Sub RoundCoordinates(ByRef iR As Integer)
            'implemented v12.1.5 to round up to 2 digits
            RoundCoordinatesDpoint(SurfaceL, iR)
            RoundCoordinatesDpoint(SurfaceR, iR)
        End Sub
        Public Sub InsertPointIfUnique(ByRef PT As Dpoint)

            Dim i As Integer
            If SurfaceL IsNot Nothing Then
                If SurfaceL.GetUpperBound(0) > 0 Then
                    If PT.X > SurfaceL(0).X And PT.X < SurfaceL(SurfaceL.GetUpperBound(0)).X Then
                        For i = 0 To SurfaceL.GetUpperBound(0) - 1
                            If PointsMatch(SurfaceL(i), PT, 3) Then 'note: digit precision is 3
                                SurfaceL(i) = New Dpoint With {.X = PT.X, .Y = PT.Y} 'we replace wiht a new value
                                Exit Sub
                            End If
                        Next
                        For i = SurfaceL.GetUpperBound(0) - 1 To 0 Step -1
                            If PT.X > SurfaceL(i).X Then
                                InsertDpointInArray(PT, SurfaceL, i + 1)
                                Exit Sub
                            End If
                        Next
                        Exit Sub
                    End If
                End If
            End If
            If SurfaceR IsNot Nothing Then
                If SurfaceR.GetUpperBound(0) > 0 Then
                    If PT.X > SurfaceR(0).X And PT.X < SurfaceR(SurfaceR.GetUpperBound(0)).X Then
                        For i = 0 To SurfaceR.GetUpperBound(0) - 1
                            If PointsMatch(SurfaceR(i), PT, 3) Then 'note: digit precision is 3
                                SurfaceR(i) = New Dpoint With {.X = PT.X, .Y = PT.Y} 'we replace wiht a new value
                                Exit Sub
                            End If
                        Next
                        For i = SurfaceR.GetUpperBound(0) - 1 To 0 Step -1
                            If PT.X > SurfaceR(i).X Then
                                InsertDpointInArray(PT, SurfaceR, i + 1)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End Sub
        Public Function ToeFSreqString(ByRef FS As FS_option) As String
            If FS.IsAvailable Then Return " (req. " & Math.Round(FS.FSval, 3) & ")"

        End Function
        Public Function ToeFSvalWarning(ByRef FS As FS_option, VALinit As Double) As Double
            If FS.IsAvailable Then Return FS.FSval
            Return VALinit
        End Function
        Function PointClosestToELFound(ByRef x As Double, ByRef EL As Double, ByRef MySIde As Integer,
            ByRef PTint As Dpoint, ByRef iNext As Integer) As Boolean
            'returns the point closest to the elevation that is to the positive direction
            'from location (x, EL) towards the excavation.
            'for the Left side, vector defined by outward - inward -Elev -*towards* excavation.

            '    key variable is iNext => returns the number of index positions to go to on the next set.
            iNext = -1
            If MySIde <= 0 Then
                Return PointClosestToELFound(x, EL, MySIde, PTint, SurfaceL, -1, iNext)
            Else
                Return PointClosestToELFound(x, EL, MySIde, PTint, SurfaceR, 1, iNext)
            End If
        End Function
        Function PointClosestToELFound(ByRef x As Double,
                                       ByRef EL As Double,
                                       ByRef MySIde As Integer,
                                       ByRef PTint As Dpoint,
                                       ByRef S As Dpoint(),
                                       ByRef DIR As Integer,
                                       ByRef iNext As Integer) As Boolean
            'returns the point closest to the elevation that is to the positive direction
            'from location (x, EL) towards the excavation.
            'for the Left side, vector defined by outward - inward -Elev -*towards* excavation.

            '    key variable is iNext => returns the number of index positions to go to on the next set.
            Dim u As Integer = S.GetUpperBound(0)
            Dim I As Integer
            If DIR >= 0 Then
                For I = 0 To u - 1
                    'found an interval
                    If S(I).X >= x And S(I + 1).X > x Then 'distance from right side to dredge side??
                        If PointELisWithin(EL, S(I), S(I + 1)) Then
                            PTint.X = Find_xVALinBetweenY(EL, S(I), S(I + 1))
                            PTint.Y = EL
                            iNext = 2
                            Return True
                        End If
                    End If
                Next
            Else  'Direction positive is to the RIGHT, left side elevation lines intersecting the first interval to the left
                For I = u To 1 Step -1
                    'found an interval
                    If S(I).X <= x And S(I - 1).X < x Then 'distance from right side to dredge side??
                        If PointELisWithin(EL, S(I - 1), S(I)) Then
                            PTint.X = Find_xVALinBetweenY(EL, S(I - 1), S(I))
                            PTint.Y = EL
                            iNext = I - 1
                            Return True
                        End If
                    End If
                Next
            End If

        End Function
        Function PointELisWithin(ByRef EL As Double, ByRef S1 As Dpoint, ByRef S2 As Dpoint) As Boolean
            'subroutine added for analysis of walls with support elevations placed 
            'underneath the soil surface. Returns true if the elevation lies between the two points.
            If EL >= Math.Min(S1.Y, S2.Y) And EL <= Math.Max(S1.Y, S2.Y) Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function ReturnSideElev(ByRef MySide As Integer) As Double

            If MySide < 0 Then
                Return SurfaceL(SurfaceL.GetUpperBound(0)).Y
            Else
                Return SurfaceR(0).Y
            End If
        End Function
        Public Function ReturnTiebackSTRfactor(ByRef IsPermanent As Boolean, ByVal c As Steel_Code,
                                                ByRef TYPE_STEEL_PROFILE As Integer, ByRef Fy As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Select Case TiebackSTRmode
                Case 0 ' D3 => ALS (V8)
                    If IsPermanent = True Then
                        Return 0.5
                    Else
                        Return 0.6
                    End If
                Case 1 'Constant FS
                    Return FS_TiebackSTR
                Case 2
                    'Following is the value defined by the anchor code (restressable or not)
                    'If an LRFD code is defined then convert the LRFD steel strength based on A572 to .
                    '   FSRi = Alpha / Gamma => sets it below
                    Dim MyFS As Double = FS_TiebackSTR
                    If c.HasAllowableTiebackProfile = True Then
                        ' FSRi = Alpha / Gamma => sets it below
                        If c.TiebackAllTensionProfile IsNot Nothing Then
                            MyFS = c.TiebackAllTensionProfile.ReturnAlpha(TYPE_STEEL_PROFILE, Fy, MyI)
                        End If
                    End If
                    Return MyFS
            End Select
        End Function

        Function GetRightXLimit() As Double
            'doesnt support non-test walls. If looking for the bottom dredge, then use the Cect function
            Dim NN As Integer = SurfaceL.GetUpperBound(0)
            Return SurfaceL(NN).X
        End Function
        Public Function GetRightLimitEL() As Double
            'doesnt support non-test walls. If looking for the bottom dredge, then use the Cect function
            Dim NN As Integer = SurfaceR.GetUpperBound(0)
            Return SurfaceR(NN).Y
        End Function
        Public Function Return_ActiveWallFrictionDeltaRAD(ByVal FRrad As Double) As Double
            'expects as input the RADIAN friction angle and returnst the active wall friction angle (RAD)
            Return 0
        End Function

        Public Sub GetLeftRightWaterElev(ByRef ELWL As Double, ByRef ELWR As Double, ByRef MyW As MOD_WallResults.WallResults)
            '
            'Earth pressures are determined by assuming the minimum horizontal difference between the
            'pore pressures (at EL given) ==> because water is typically higher on the right side of wall
            'than the left (below water - always exactly SAME).

            ELWL = Y_water(Water, MyW.RES.X)
            ELWR = Y_water(Water, MyW.RES.X + MyW.RES.W)
        End Sub
        Public Sub GetLeftRightWaterElev(ByRef ELWL As Double, ByRef ELWR As Double, ByRef myX As Double)
            ELWL = Water.Z
            ELWR = Water.Zexc
            If Water.UseCustomSurface = True Then
                ELWL = Water.CustomSurface.Y_Surface(myX)
                ELWR = ELWL
            End If
        End Sub

        Function GetExcavationHeight() As Double
            If Me.SurfaceR Is Nothing Then Return 0
            Return Math.Abs(Me.SurfaceL(Me.SurfaceL.GetUpperBound(0)).Y - Me.SurfaceR(0).Y)
        End Function

        Function GetSurfaceELleft() As Double
            Return SurfaceL(SurfaceL.GetUpperBound(0)).Y
        End Function
        Function GetSurfaceELleftX() As Double
            Return SurfaceL(SurfaceL.GetUpperBound(0)).X
        End Function
        Function GetSurfaceELright() As Double
            If Me.SurfaceR Is Nothing Then Return SurfaceL(SurfaceL.GetUpperBound(0)).Y
            Return SurfaceR(0).Y
        End Function
        Function GetExcavationLevel() As Double
            Return Math.Min(GetSurfaceELleft, GetSurfaceELright)
        End Function
        Function GetMaxSurfaceELleft() As Double
            Dim M As Double = SurfaceL(0).Y
            For I = 0 To SurfaceL.GetUpperBound(0)
                M = Math.Max(M, SurfaceL(I).Y)
            Next
            Return M
        End Function
        Function GetMaxSurfaceELright() As Double
            If Me.SurfaceR Is Nothing Then Return GetMaxSurfaceELleft()
            Dim M As Double = SurfaceR(0).Y
            For I = 0 To SurfaceR.GetUpperBound(0)
                M = Math.Max(M, SurfaceR(I).Y)
            Next
            Return M
        End Function
        Sub GetRightSurfaceToArray(ByRef x() As Double, ByRef y() As Double)
            If SurfaceR Is Nothing Then
                x = Nothing
                y = Nothing
                Exit Sub
            End If
            Dim u As Integer = SurfaceR.GetUpperBound(0)
            ReDim x(u), y(u)
            For i = 0 To u
                x(i) = SurfaceR(i).X
                y(i) = SurfaceR(i).Y
            Next
        End Sub
        Sub GetLeftSurfaceToArray(ByRef x() As Double, ByRef y() As Double)
            Dim u As Integer = SurfaceL.GetUpperBound(0)
            ReDim x(u), y(u)
            For i = 0 To u
                x(i) = SurfaceL(i).X
                y(i) = SurfaceL(i).Y
            Next
        End Sub

        'added 11.1.8
        Sub MoveDX(ByRef DX As Double)
            'shifts the left surface  Surface Points and the right setback point
            Dim I As Integer
            For I = 0 To Me.SurfaceL.GetUpperBound(0)
                Me.SurfaceL(I).X += DX
            Next
            If Me.SurfaceR IsNot Nothing Then
                For I = 0 To Me.SurfaceR.GetUpperBound(0)
                    Me.SurfaceR(I).X += DX
                Next
            End If


            For Each SL In Me.CustomSlopeSurface
                SL.Move(DX, 0) 'move each of the slope surfaces.
            Next
            If Water.CustomSurface IsNot Nothing Then Water.CustomSurface.Move(DX, 0)
        End Sub
        Function GET_ClassicalAssumptions(ByRef DIVS As String) As String
            Dim mySTR As String
            Dim RESIST As String
            Dim v1 As Integer = SoilCode_Index
            Dim v2 As Integer = SoilCode_Case


            mySTR = "Classical: "
            Select Case UndrainedAnalysis
                Case 0
                    mySTR += "-Drained "
                Case 1
                    mySTR += "-Undrained "
                Case 2
                    mySTR += "-Undr par. "
            End Select
            mySTR += vbCrLf
            Dim DRIVE As String
            Select Case Drive_PressureMethod
                Case 0
                    DRIVE = "Ka"
                Case 8
                    DRIVE = "Ka + " & Math.Round(Drive_KaKoRat, 3) & "(Ko-Ka)"
                Case 9
                    DRIVE = "Ka x " & Math.Round(Drive_Ka_Mult, 3)
                Case 3
                    DRIVE = "Ka-Trap"
                    DRIVE = DRIVE + "Km= " & Math.Round(Drive_Ka_Mult, 3)
                    DRIVE = DRIVE + "Htr(%)= " & Math.Round(Drive_Ka_Htri, 0) & "/" & Math.Round(Drive_Ka_HtriBot, 0)
                Case 15
                    DRIVE = "CTA-17 (Fact)"
                Case 6
                    DRIVE = "FHWA"
                    DRIVE = DRIVE + ", Km= " & Math.Round(Drive_Ka_Mult, 3)
                    DRIVE = DRIVE + ", m= " & Math.Round(mClay, 3)
                Case 14
                    DRIVE = "AASHTO-17, Temp Works"
                    DRIVE = DRIVE + ", Km= " & Math.Round(1.3333, 3)
                    DRIVE = DRIVE + ", m= " & Math.Round(mClay, 3)
                Case 1
                    DRIVE = "Ko"
                Case 2
                    DRIVE = "Peck 1969"
                    DRIVE = DRIVE + ", m= " & Math.Round(mClay, 3)
                Case 5
                    DRIVE = "2 Step Rect"
                    DRIVE = DRIVE + ", RM1= " & Math.Round(Drive_TwoStep_RM1, 3) & "x H"
                    DRIVE = DRIVE + ", RM2= " & Math.Round(Drive_TwoStep_RM2, 3) & "x H"
                Case 4
                    DRIVE = "User Def."
            End Select
            If UseWallFRA = True Then DRIVE += ", + " & GREEK_DELTA

            mySTR = mySTR + "Drive: " + DRIVE
            mySTR += DIVS
            If Resist_PressureMethod = 0 Then RESIST = "Ko"
            If Resist_PressureMethod = 2 Then RESIST = "Ko x " & Math.Round(Resist_Ko_M, 3)
            If Resist_PressureMethod = 1 Then RESIST = "Kp"
            If Resist_PressureMethod = 3 Then RESIST = "Kp/" & Math.Round(Resist_KpDIV, 3)
            If UseWallFRP = True Then RESIST += ",+ " & GREEK_DELTA & "-" & Me.ReturnKpShortString
            mySTR = mySTR + " Resist: " + RESIST
            mySTR += DIVS
            If EQ_Use Then
                mySTR += " EQ: Ax= " & Math.Round(EQ_ax, 2) & "g, Az= " & Math.Round(EQ_ay, 2) & "g "
            End If
            Return mySTR
        End Function

        Public Function ReturnKpShortString() As String
            Select Case RESIST_KP_EQUATION_DFR
                Case 3
                    Return "Lancellotta"
                Case 2
                    Return "DM7.2"
                Case 1
                    Return "Caquot"
                Case 4
                    Return "EC7-Analytical"
                Case 5
                    Return "EC7-Orr" 'added Oct 2023
                Case Else
                    Return "Coulomb"
            End Select
        End Function
        Public Function ReturnKpLongString() As String
            Select Case RESIST_KP_EQUATION_DFR
                Case 3
                    Return "Lancellotta equation considering a log-spiral response."
                Case 2
                    Return "NAVFAC DM7.2 published charts, considering log-spiral response."
                Case 1
                    Return "Caquot-Kerisel tabulated values, considering log-spiral response."
                Case 4
                    Return "EC7-Analytical, Eq. C.6" 'also EC7-EQ
                Case 5
                    Return "EC7- Modified by Orr & Babatunde, 2017"
                Case Else
                    Return "Coulomb wedge method (Note: May overpredict at large interface/wall friction values)."
            End Select
        End Function

        Public Function GetMSEpreferredMethod(ByRef SupportType As Integer) As Integer
            'Added 2-18-2015
            Dim val As Integer = 0 'default to automatic
            Select Case Me.MSE_REINF_METHOD
                Case MSE_REINF_METHOD_AUTOMATIC
                    Select Case SupportType
                        Case 8
                            val = MSE_REINF_METHOD_COHERENT
                        Case Else
                            val = MSE_REINF_METHOD_STIFFNESS_AASHTO
                    End Select
                Case MSE_REINF_METHOD_COHERENT
                    val = MSE_REINF_METHOD_COHERENT
                Case MSE_REINF_METHOD_STIFFNESS_AASHTO
                    val = MSE_REINF_METHOD_STIFFNESS_AASHTO
                Case MSE_REINF_METHOD_STIFFNESS_ALLEN_2018
                    val = MSE_REINF_METHOD_STIFFNESS_ALLEN_2018
            End Select
            Return val
        End Function
        '***************************************************************
        'Procedure to copy Key information concatenated in Paratie 7.1.3
        'and used to post process data for design purposes
        '***************************************************************
        Public Sub Copy(ByRef ST2 As Stage, ByVal CopyWallActive As Boolean, ByVal CopySurface As Boolean, ByVal OptCopyWater As Boolean, ByVal OptCopyName As Boolean)
            'this copies all the necessary basics, but NOT the pressures stages (but does copy surface)
            'Wall friction parameters are NOT copied using this approach.
            If ST2 Is Nothing Then ST2 = New Stage
            If OptCopyName = True Then ST2.Name = Me.Name
            Copy_Methods(ST2, True, True, True)
            If CopySurface = True Then CopyStage_Surface(ST2)
            If CopyWallActive = True Then ST2.BaseWallIsActive = Me.BaseWallIsActive
            If OptCopyWater = True Then CopyStage_WaterData(Me.Water, ST2.Water)
        End Sub
        Public Sub Copy_Methods(ByRef ST2 As Stage, ByRef CopySoilCodeOptionsB As Boolean,
                                Optional ByRef CopyCustomPressuresB As Boolean = True,
                                Optional ByRef CopyCustomSlopeSurfaces As Boolean = True,
                                Optional ByRef OptDoNotCopyAnalysisMethods As Boolean = False,
                                Optional ByRef CopyWallFriction As Boolean = False)
            If ST2.HelicalSettings Is Nothing Then
                ST2.HelicalSettings = New Helical_Analysis_Settings(MOD_3D_Project.GeneralInfo)
            End If
            Me.HelicalSettings.CopyTo(ST2.HelicalSettings, MOD_3D_Project.GeneralInfo)


            If ST2.WaveSettings Is Nothing Then
                ST2.WaveSettings = New WaveAnalysisSettings
            End If
            If WaveSettings Is Nothing Then WaveSettings = New WaveAnalysisSettings
            If FloodSettings Is Nothing Then FloodSettings = New FloodAnalysisSettings

            ST2.FloodSettings = FloodSettings.Clone()
            ST2.WaveSettings = WaveSettings.Clone()
            ST2.LoadTestIndex = Me.LoadTestIndex
            ST2.IncludeInReport = IncludeInReport
            ST2.Calculate_BasalFS = Calculate_BasalFS
            ST2.Clough_Calculate = Clough_Calculate
            ST2.Converge = Converge
            ST2.Drive_Custom = Drive_Custom
            ST2.Drive_ForceKaBelowSubgrade = Drive_ForceKaBelowSubgrade
            ST2.Drive_Ka = Drive_Ka
            ST2.Drive_Ka_Htri = Drive_Ka_Htri
            ST2.Drive_Ka_HtriBot = Drive_Ka_HtriBot
            ST2.Drive_Ka_Mult = Drive_Ka_Mult
            ST2.Drive_KaTrapezoid = Drive_KaTrapezoid
            ST2.Drive_Ko = Drive_Ko
            ST2.Drive_Peck = Drive_Peck
            ST2.Drive_TwoStep_Rect = Drive_TwoStep_Rect
            ST2.Drive_TwoStep_RM1 = Drive_TwoStep_RM1
            ST2.Drive_TwoStep_RM2 = Drive_TwoStep_RM2
            ST2.Drive_Zero_BelowSubgrade = Drive_Zero_BelowSubgrade
            ST2.mClay = mClay
            ST2.Drive_FHWA = Drive_FHWA
            ST2.FixedEarth = FixedEarth
            ST2.FreeEarth = FreeEarth
            ST2.FS_STR_Wall = FS_STR_Wall
            ST2.Multi_Auto = Multi_Auto
            ST2.Multi_DistributeF = Multi_DistributeF
            ST2.Multi_Fixed = Multi_Fixed
            ST2.Mutli_PreviousDx = Mutli_PreviousDx
            ST2.Resist_Ko = Resist_Ko
            ST2.Resist_Ko_Custom = Resist_Ko_Custom
            ST2.Resist_Ko_M = Resist_Ko_M
            ST2.Resist_Kp = Resist_Kp
            ST2.Resist_KpDIV = Resist_KpDIV
            ST2.Resist_KpMult = Resist_KpMult
            ST2.Stage_Duration = Stage_Duration
            ST2.Stage_EndDate = Stage_EndDate
            ST2.Stage_Overlap = Stage_Overlap
            ST2.Stage_StartDate = Stage_StartDate
            ST2.UndrainedAnalysis = UndrainedAnalysis
            ST2.Use_FS_Embed = Use_FS_Embed
            ST2.Use_FS_PAS = Use_FS_PAS
            ST2.Use_FS_ROT = Use_FS_ROT
            ST2.UseConventional = UseConventional
            ST2.UseFE = UseFE
            ST2.UseSprings = UseSprings
            ST2.UseWallAxial = UseWallAxial
            ST2.UseWallFRA = UseWallFRA
            ST2.UseWallFRP = UseWallFRP
            ST2.UseWallFS = UseWallFS
            ST2.UseWallKaC = UseWallKaC
            ST2.UseWallKpC = UseWallKpC
            ST2.Resist_UseCaquot = Resist_UseCaquot
            ST2.Resist_CaquotEquation = Resist_CaquotEquation
            ST2.Clough_Factors = Clough_Factors
            ST2.STRIP_BETA = STRIP_BETA
            ST2.Use_Zcut = Use_Zcut
            ST2.Zcut = Zcut
            ST2.UseSimpleSpanMoments = UseSimpleSpanMoments
            If CopySoilCodeOptionsB = True Then
                ST2.SoilCode_Case = SoilCode_Case
                ST2.SoilCode_Index = SoilCode_Index
                ST2.SoilCode_Use = SoilCode_Use
                ST2.UseMultipleCodes = UseMultipleCodes
                ST2.MultCode.Clear()
                Try
                    Dim ERROR_LINE As Integer = MultCode.Count - 1
                    For Each MC In MultCode
                        ST2.MultCode.Add(MC.Clone)
                    Next
                Catch ex As Exception
                    Dim ERROR_LINE As Integer = UserSoilCodes.Count - 1
                    If ST2.MultCode.Count = 0 Then ST2.MultCode.Add(New MultCodeUse With {
                        .UseCode = True})

                End Try
            Else
                Try
                    Dim ERROR_LINE As Integer = UserSoilCodes.Count - 1
                    If ST2.MultCode.Count = 0 Then ST2.MultCode.Add(New MultCodeUse With {
                        .UseCode = False})

                Catch ex As Exception

                End Try
            End If
            'this added 1 November 2010 version V7.2.3

            ST2.mElasticLoads = mElasticLoads
            'equivalent factors
            ST2.Resist_UseLancellotta = Resist_UseLancellotta
            'earthquake items to copy here
            ST2.EQ_ax = EQ_ax
            ST2.EQ_az = EQ_az
            ST2.EQ_UseCodeAx = EQ_UseCodeAx
            ST2.EQ_CodeIndex = EQ_CodeIndex
            ST2.EQ_Hexc = EQ_Hexc
            ST2.EQ_Method = EQ_Method
            ST2.EQ_Use = EQ_Use
            ST2.EQ_B = EQ_B
            ST2.EQ_kFlag = EQ_kFlag
            ST2.EQ_Ru = EQ_Ru
            ST2.EQ_Ubot = EQ_Ubot
            ST2.EQ_Utop = EQ_Utop
            ST2.EQ_Zbot = EQ_Zbot
            ST2.EQ_Ztop = EQ_Ztop
            ST2.EQ_aHbase = EQ_aHbase
            ST2.EQ_aMax = EQ_aMax
            ST2.EQ_DXallowDes = EQ_DXallowDes
            ST2.EQ_Gamma = EQ_Gamma
            ST2.EQ_R = EQ_R
            ST2.EQ_kH = EQ_kH
            ST2.EQ_Kv_DH = EQ_Kv_DH
            ST2.EQ_S = EQ_S
            ST2.EQ_St = EQ_St
            ST2.EQ_Tc = EQ_Tc
            ST2.EQ_vMax = EQ_vMax
            ST2.EQ_VmaxByAmax = EQ_VmaxByAmax
            ST2.EQ_ZS = EQ_ZS
            ST2.EQ_Fo = EQ_Fo
            ST2.EQ_UseCodeAx = EQ_UseCodeAx
            ST2.EQ_SoilType = EQ_SoilType
            ST2.EQ_WallIsRigid = EQ_WallIsRigid
            ST2.EQ_Rmethod = EQ_Rmethod
            ST2.EQ_ITA_alpha = EQ_ITA_alpha
            ST2.EQ_ITA_beta = EQ_ITA_beta
            ST2.EQ_ITA_Us = EQ_ITA_Us
            ST2.EQ_UseWallInertia = EQ_UseWallInertia
            ST2.EQ_UseCustomHwall = EQ_UseCustomHwall
            ST2.EQ_Hwall = EQ_Hwall
            ST2.UseNetWaterForceMethod = UseNetWaterForceMethod
            ST2.Use50PerCentLimitStiffProfiles = Use50PerCentLimitStiffProfiles
            ST2.EQ_HydroDynamic_UsePressures = EQ_HydroDynamic_UsePressures
            ST2.EQ_UseCustomTrapezoid = EQ_UseCustomTrapezoid
            ST2.EQ_TrapTopPercent = EQ_TrapTopPercent
            ST2.EQ_IgnoreFreeWaterHydrodynamic = EQ_IgnoreFreeWaterHydrodynamic
            ST2.EQ_UseAutoActiveSearchFX_EQ = EQ_UseAutoActiveSearchFX_EQ
            ST2.EQ_MO_TO_ROCK = EQ_MO_TO_ROCK
            ST2.UseNetWaterForceMethod = UseNetWaterForceMethod
            ST2.Use50PerCentLimitStiffProfiles = Use50PerCentLimitStiffProfiles

            ST2.MononobeFormulation = Me.MononobeFormulation
            ST2.Use_UserTiebackGEOFS = Use_UserTiebackGEOFS
            ST2.FS_TiebackGEO = FS_TiebackGEO 'added ver 2 units
            ST2.Use_UserTiebackSTRFS = Use_UserTiebackSTRFS
            ST2.FS_TiebackSTR = FS_TiebackSTR 'added ver 2 units

            ST2.PassiveMaxPressure = PassiveMaxPressure
            ST2.UseMaxPassivePressure = UseMaxPassivePressure
            ST2.UseElasticityRigidityEquations = UseElasticityRigidityEquations
            ST2.PARATIE_UseConventionalFS = PARATIE_UseConventionalFS
            ST2.UseLongTermConditions = UseLongTermConditions
            'following added 2 Sept 2004
            ST2.UseWedgeOptimization = UseWedgeOptimization
            ST2.Wedge_PAS_DX = Wedge_PAS_DX
            'following added  Oct 15, 2004)
            ST2.Wedge_ACT_DX = Wedge_ACT_DX
            ST2.Wedge_ForceACT = Wedge_ForceACT
            ST2.Wedge_ForcePAS = Wedge_ForcePAS
            ST2.Wedge_ACTmax = Wedge_ACTmax
            ST2.Wedge_ACTmin = Wedge_ACTmin
            ST2.Wedge_PASmax = Wedge_PASmax
            ST2.Wedge_PASmin = Wedge_PASmin
            '    Following added v10.5.1 5-13-09
            ST2.UseDifferentCenterWaterEL = UseDifferentCenterWaterEL
            ST2.OptionStoreIntermediateSlopes = OptionStoreIntermediateSlopes
            ST2.IncludeWallFrictionForClays = IncludeWallFrictionForClays
            '    Following added on May 13, 2010 
            ST2.SlopeCharacterize = SlopeCharacterize
            ST2.FSslopeMinSuggested = FSslopeMinSuggested
            '    'Modified and Added to Version 12.1.3
            ST2.Calculate_AxialGEO = Calculate_AxialGEO
            If CopyCustomPressuresB = True Then ST2.UPRESSL = UPRESSL.Clone
        End Sub

        '*******************************************************************
        'This routine adds to the other one above with option to include
        'Changes in surface profile.
        '*******************************************************************

        Public Sub CopyStage_Surfaces(ByRef ST2 As Stage, ByRef CopyMethodsB As Boolean, Optional ByVal OptDoNotCopyAnalysisType As Boolean = False)
            CopyStage_Surface(ST2)
            If CopyMethodsB = True Then Copy_Methods(ST2, False, True, False)
        End Sub
    End Class
    Public Structure WedgeAnalysisSettings
        Public WedgeAnalysisType As Integer
        Public Wedge_ForcePAS As Boolean
        Public Wedge_ForceACT As Boolean
        Public Wedge_ACTmin As Double
        Public Wedge_ACTmax As Double
        Public Wedge_PASmin As Double
        Public Wedge_PASmax As Double
        Public Wedge_PAS_DX As Double
        Public Wedge_ACT_DX As Double
        Public WEDGE_ADJUST_FOR_LIMITS As Boolean
        Public UseWedgeOptimization As Boolean

        Public UsePressureRatingMethod As Boolean
        Public THETA As Double
        Public UseDistributionAngleActive As Boolean
        Public UseActivePressureSmoothing As Boolean
        Public SmoothingErrorValue As Boolean
        Public SmoothingError As Double
        Public CulmansApproach As Integer
        Public SmoothPassivePressures As Boolean
    End Structure
    Public Class MultCodeUse
        Public UseCode As Boolean 'if True then used when analyzing multiple codes. 
        Public UserCodeIndex As Integer
        Public CodesIsIncluded As Boolean
        Public Shared Function CloneList(ByRef L As List(Of MultCodeUse)) As List(Of MultCodeUse)
            If L Is Nothing Then Return Nothing
            Dim NN As New List(Of MultCodeUse)
            For Each Mc In L
                NN.Add(Mc.Clone)
            Next
            Return NN
        End Function
        Public Function Clone() As MultCodeUse
            Dim MC2 As New MultCodeUse
            MC2.UseCode = UseCode
            MC2.UserCodeIndex = UserCodeIndex
            MC2.CodesIsIncluded = Me.CodesIsIncluded
            Return MC2
        End Function
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of MultCodeUse))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim j = -1
            For Each S In L
                j += 1
                S.WriteToXML(w, j)
            Next
            w.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of MultCodeUse))
            L.Clear()
            For Each x As XmlNode In wn
                Select Case x.LocalName
                    Case "MultCodeUse"
                        Dim S = New MultCodeUse
                        S.ReadXML(x.ChildNodes)
                        L.Add(S)
                End Select
            Next
        End Sub
        Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("MultCodeUse")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("UseCode", UseCode)
            w.WriteElementString("UserCodeIndex", UserCodeIndex)
            w.WriteElementString("CodeIsIncluded", CodesIsIncluded)
            w.WriteEndElement()
        End Sub
        Sub ReadXML(ByRef wn As XmlNodeList)
            For Each x As XmlNode In wn
                Select Case x.LocalName
                    Case "UseCode"
                        UseCode = x.InnerText
                    Case "UserCodeIndex"
                        UserCodeIndex = x.InnerText
                    Case "CodeIsIncluded"
                        CodesIsIncluded = x.InnerText
                End Select
            Next
        End Sub
        Public Shared Function ReturnFromCodeIndex(ByRef L As List(Of MultCodeUse), ByRef iCODE As Integer) As MultCodeUse
            For Each T In L
                If T.UserCodeIndex = iCODE Then Return T
            Next
            Return Nothing
        End Function
    End Class
End Module
