' Enumerations, and the modules and classes that hold them.
Public Enum AASHTO_LoadCases_Enum
    ''' <summary>
    ''' A newly declared variable or field of an enum type starts at 0, so a fresh
    ''' AASHTO_LoadCases_Enum already holds Service; the same holds for any enum in this file that
    ''' names a zero member.
    ''' </summary>
    Service = 0
End Enum
Public Enum AdaptiveApparentMethod
    Wall = 0
End Enum
Public Enum AnalysisMode
    ''' <summary>
    ''' The brackets only escape the identifier, and code writes AnalysisMode.None. Being 0, it is
    ''' what an unassigned AnalysisMode holds; DeepFoundation has to be set explicitly.
    ''' </summary>
    [None] = 0
    DeepFoundation = 1
End Enum
Public Enum analysistype
    ''' <summary>
    ''' VB resolves names without regard to case, so analysistype, its member BracedCUt and a
    ''' spelling such as Analysistype.BRACEDCUT all refer to the same items; the capitalization has
    ''' no effect on lookup.
    ''' </summary>
    BracedCUt = 0
    vert = 1
    pushover = 2
End Enum
Public Enum AnalysisTypeEnum
    Dynamic = 0
End Enum
Public Enum APPLIED_LOAD_FORCE
    ''' <summary>
    ''' The six load kinds run 0 to 5 with no gaps, so a loop from 0 to 5 cast to APPLIED_LOAD_FORCE
    ''' visits each kind once. Every value is written out, so reordering these lines changes none of
    ''' them.
    ''' </summary>
    Normal_q1 = 0
    Normal_q2 = 1
    Tangent_p1 = 2
    Tangent_p2 = 3
    Tangent_Torsion_Mz1 = 4
    Normal_Torsion_Mx1 = 5
End Enum
Public Enum baseConcreteCodeMode
    ACI_1602 = 0
    ACI_318_05_2014 = 1
End Enum
Public Enum Basis
    local_y = 0
End Enum
' EC3's weak-axis neutral axis and the 3D wall model compare SteelBeam.Type with these.
Public Enum BEAM_TYPE
    ''' <summary>
    ''' STEEL_IPE and W_SHAPE carry the same SteelBeam_Type_Beam code, so a Type equal to that code
    ''' matches both. In a Select Case that lists them as separate cases, only the first such case
    ''' runs, and ToString on that value may return either name.
    ''' </summary>
    STEEL_IPE = SteelBeam_Type_Beam
    W_SHAPE = SteelBeam_Type_Beam
    TS_SHAPE = SteelBeam_Type_HS ' tube
    channel = SteelBeam_Type_Channel
    ''' <summary>
    ''' The bracketed name is escaped and is written BEAM_TYPE.custom in code. Enum member values
    ''' must be compile-time constants, so SteelBeam_Type_Custom and every other SteelBeam_Type_*
    ''' name used in this file is a constant.
    ''' </summary>
    [custom] = SteelBeam_Type_Custom
End Enum
Public Enum BeamClassification
    HorizontalBeam = 0
End Enum
' AASHTO (all), the PILOT import and the wale checks compare or set SteelBeam.Type with these.
Public Enum BeamType
    ''' <summary>
    ''' BeamType mixes SteelBeam_Type_* codes with the literals 5 to 18. The compiler permits two
    ''' members with one value, so if a SteelBeam_Type_* constant falls in that range, the literal
    ''' member at that number compares equal to it.
    ''' </summary>
    Pipe = SteelBeam_Type_Pipe
    W = SteelBeam_Type_Beam
    Channel = SteelBeam_Type_Channel
    HP = SteelBeam_Type_Beam ' rolled H pile, with W and channels in AASHTO
    Hollow = SteelBeam_Type_HS
    ''' <summary>
    ''' Tapered starts the literal run at 5, and each later member is one higher, up to Square_Tube
    ''' = 18. Because each value is explicit, moving a line changes no value.
    ''' </summary>
    Tapered = 5
    ChannelSection = 6
    WT_Section = 7
    Round_Pipe = 8
    Round_Solid = 9
    Massive_Section = 10
    Square_Section = 11
    Universal_Beam = 12
    WF_Section = 13
    Built_Up = 14
    Welded_Plate_Girder = 15
    Joist = 16
    User_Section = 17
    Square_Tube = 18
End Enum
' The wall stiffness compares its beam's SteelBeam.Type with these, so they carry its codes.
Public Enum BeamTypeEnum
    ''' <summary>
    ''' L_Channel, H and CircularPipe each take a different SteelBeam_Type_* constant, so they stay
    ''' distinct only as long as those three constants differ.
    ''' </summary>
    L_Channel = SteelBeam_Type_Channel ' the wall's two channels
    H = SteelBeam_Type_Beam ' two H beams when doubled
    CircularPipe = SteelBeam_Type_Pipe
End Enum
Public Enum BeamTypes
    Steel_WideFlange = 0
End Enum
Public Enum BearingCapacityMethod
    Meyerhof = 0
End Enum
Public Enum BearingFormulation
    UserSpecifiedValue = 0
End Enum
Public Enum BH_KnownSoils
    ''' <summary>
    ''' The soils are numbered 0 to 35 in declaration order, with Unknown at 14 rather than at an
    ''' end, so a test for an unidentified soil compares against 14. A soil appended after
    ''' Headon_hill_Cliff_end_member would get 36 even without an initializer, because VB numbers
    ''' such a member one above the previous one.
    ''' </summary>
    Top_soil = 0
    Head = 1
    Tidal_river_or_creek_deposits = 2
    River_terrace_deposits = 3
    Alluvium = 4
    Boulder_clay = 5
    Lodgement_till = 6
    Glacial_till = 7
    Gault_formation = 8
    White_chalk_subgroup = 9
    Crag_group = 10
    Hodder_mudstone_formation = 11
    London_clay = 12
    Mercia_mudstone_group = 13
    Unknown = 14
    Thanet_formation = 15
    Lambeth = 16
    Wolwich_reading_beds = 17
    Upnor_formation = 18
    Lambeth_clay = 19
    Upper_limestone_formation = 20
    Colluvium = 21
    Headon_hill_formation = 22
    Oxford_clay = 23
    Lower_greensand_group = 24
    Ampthill_clay = 25
    Coombe_deposits = 26
    Taplow_gravel_member = 27
    Kimmeridge_clay = 28
    Tidal_flat_deposits = 29
    Barton_group = 30
    Enville_member = 31
    Headon_hill_Osbourne_beds = 32
    Headon_hill_Fishbourne_beds = 33
    Headon_hill_Nettlestone_member = 34
    Headon_hill_Cliff_end_member = 35
End Enum
Public Enum CalculationMethodCapacity
    UserFormula = 0
End Enum
Public Enum CalculationType
    Free_Support = 0
End Enum
Public Enum CaseEqLoadGroup
    Wave = 0
End Enum
Public Enum CBBeamTypes
    BEAM3_COVERPLATE = 0
End Enum
Public Enum CDS_UndrainedAnalysis
    ''' <summary>
    ''' Drained is 0, so a new CDS_UndrainedAnalysis value holds the drained case until it is set to
    ''' CDS_LocaUndrained (1) or CDS_GlobalUndrained (2).
    ''' </summary>
    CDS_Drained = 0
    CDS_LocaUndrained = 1
    CDS_GlobalUndrained = 2
End Enum
Public Enum Ch35RockModel
    VuggYes = 0
End Enum
Public Enum CLayerType
    ShearStrength = 0
    SuPlusEffective = 1
    UndrainedOnly = 2
End Enum
Public Enum CodeSelection
    ACI_318_14 = 0
    EC2 = 1
End Enum
Public Enum CodeType
    ''' <summary>
    ''' EC2 and EC8 both equal 0, so CodeType.EC2 = CodeType.EC8 is True and a stored 0 cannot say
    ''' which was meant. ToString on 0 returns one of the two names with no fixed choice. ACI is 1
    ''' and AS3600_2018 is 3.
    ''' </summary>
    ACI = 1
    EC2 = 0
    AS3600_2018 = 3
    EC8 = 0
End Enum
Public Enum CommandEndReasonAction
    ChangeAt = 0
End Enum
Public Enum CommandIntends
    ChangeWallBottomReinforcement = 0
    ChangeWallTOPreinforcement = 1
    ChangeRebarSize = 2
    ChangeNumberOfBars = 3
End Enum
Public Enum CommandReasonAction
    ChangeSupportsClosestToGroundSurface = 0
    ChangeSupportsClosestToBottomExcavation = 1
    ChangeSupportsClosestToTopExcavation = 2
End Enum
Public Enum ConcAppSections
    XBeamIsect = 0
End Enum
Public Enum ConcCode
    ''' <summary>
    ''' Neither ConcCode member is 0, so an unassigned ConcCode holds 0 and matches no name:
    ''' Enum.IsDefined reports False for it and ToString gives "0". As integers, 29 and 30 are also
    ''' the values of IndexCodeACI.CSA_23_19 and IndexCodeACI.AREMA_Nov2021_2022.
    ''' </summary>
    CANZA23 = 29
    AREMA_ASD_2021 = 30
End Enum
Public Enum Concrete_Codes_General_Type
    AS_3600_2009 = 2
End Enum
Public Enum Concrete_Element_Type
    BEAM = 0
    COLUMN = 1
End Enum
Public Enum ConcreteCode_Indexes
    ' The Romanian codes have no slot among the Code_* constants (0-31) of MOD_RCsolver_Calculations.
    RO_CR22 = 32
    RO_CR6 = 33
    ''' <summary>
    ''' The members are declared out of numeric order, but each value is explicit, so line order
    ''' does not matter. EC_2 is 1 and FR_NF_EN_1992_1_1 is 4, and no member takes 0, so an
    ''' unassigned ConcreteCode_Indexes names no code.
    ''' </summary>
    EC_2 = 1
    FR_NF_EN_1992_1_1 = 4
    SINGAPUR = 31
End Enum
Public Enum ConcreteCodesSections
    circularSingleReinforcedSection_code = 0
End Enum
Public Enum ConcreteSection_Type
    SteelSection = 0
    Rectangular = 1
End Enum
Public Enum ConcreteSectionType
    circularSection = 0
    ''' <summary>
    ''' SteelBeam (1) and SteelSection (5), Rectangle (8) and Rectangular (9), and Circular (13) and
    ''' CircularSect are separate members. A check for one member of such a pair does not catch the
    ''' other unless both are tested.
    ''' </summary>
    SteelBeam = 1
    CFFP_pile = 2
    SheetPile = 3
    HollowBar = 4
    SteelSection = 5
    Timber = 6
    Pipe_HSS = 7
    Rectangle = 8
    Rectangular = 9
    Iso_Triangle_Section = 10
    Rectangular_with_2_triangle_wings = 11
    Triangular_with_2_Triangle_Wings = 12
    Circular = 13
    RectConc = 14
    PILE = 15
    Sheet = 16
    anchorSlab = 17
    ''' <summary>
    ''' CircularSect takes ConcreteSection.Section_Type_Circular rather than a literal, so whether
    ''' it equals Circular (13) or any other member here depends on that constant.
    ''' Shape_type.Circular uses the same constant, so those two members share one integer.
    ''' </summary>
    CircularSect = ConcreteSection.Section_Type_Circular
End Enum
Public Enum ConcreteSectionTypology
    Rectangular = 0
    Circular = 1
    DiaphragmWall = 2
    Stripwall = 3
    UserDefined = 4
    HollowPile = 5
    BoredPile = 6
End Enum
Public Enum ConcreteType
    PILESTEELPIPE = 0
    PILEREINF = 1
    PILETIMBER = 2
End Enum
Public Enum CONNECTION_TYPE
    THROUGH_TIE_OR_STRUT = 0
    RIGID_JOINT = 1
End Enum
Public Enum ConnectionBeamTypeEnum
    FromStrut = 0
End Enum
Public Enum ConnectionTypeDeepEX
    Connection_to_SLAB = 0
End Enum
Public Enum CONSTS_SECTIONSHAPE
    CIRCULAR_SHAPE = 0
End Enum
Public Enum ContaminatorType
    ''' <summary>
    ''' [NONE] is 0, so a new ContaminatorType holds it until V1_100 (1) or Percentage (2) is
    ''' assigned.
    ''' </summary>
    [NONE] = 0
    V1_100 = 1
    Percentage = 2
End Enum
Public Enum ConventionalDriveType
    Active_KA_pressures = 0
    Zero_pressures = 1
    User_defined_discrete_slope = 2
    NYC_DEP = 3
End Enum
Public Enum ConventionalSupportBeamAnalysis
    Blum_consistent_derivative = 0
    Wight_negative_M_Method = 1
    FHWA_simple_span_method = 2
    Cal_Ca_shoring_method = 3
    NORVODEX_method = 4
End Enum
Public Enum CorrugatedSheetingBase
    DoubleTrapezoidal = 0
    Trapezoidal = 1
End Enum
Public Enum CorrugatedSheetingDesignModel
    NoModel = 0
End Enum
Public Enum CRSunitSystem
    ''' <summary>
    ''' CRSunitSystem names only the value 2. Many unit enums in this file give 2 to SI or Metric,
    ''' and 2 is the code for which ESTform_EloadomDR's Calc leaves its result unconverted.
    ''' </summary>
    SI = 2
End Enum
Public Enum cShapes
    cRectangular = 0
End Enum
Public Enum CSType
    Circular = 0
    Cross = 1
    L = 2
    Poly = 3
    Tprime = 4
    TsecondaryT2 = 5
    TPrestress = 6
    Rectangle = 7
    EU_Design = 8
End Enum
Public Enum CurveFitDataType
    No_A_Graph = 0
End Enum
Public Enum CvalueType
    Value_of_Cclear_from_C = 0
    Value_of_Cvalue = 1
End Enum
Public Enum DaldaDexmode
    Piles = 0
    Footings = 1
End Enum
Public Enum DataSystem
    Metric = 0
End Enum
Public Enum Deep_Foundation_analysis_mode
    singlePile = 0
    pileCap = 1
    bridge = 2
End Enum
Public Enum DEEPanalysisMode
    GrndSetOptions = 0
End Enum
Public Enum deepCommands
    CreatseCommand = 0
    RemoveCommand = 1
    BackfillCommand = 2
    AddCommand = 3
    SetSlope = 4
    SetWaterLevel = 5
    EditItem = 6
    CalculateItem = 7
    PerformCommand = 8
    OptimizeCommand = 9
    ChangeCommand = 10
End Enum
Public Enum DeepFoundationAnalysisMode
    YieldFromPYcurves = 0
    DeepFoundation_FoundationBeam = 1
End Enum
Public Enum DeepPile
    SecantPile = 0
    SoilanoNailedTremie = 1
End Enum
Public Enum DIRECTION
    X_Dir = 0
    Y_Dir = 1
    ZZ_Dir = 2
End Enum
Public Enum DrawType
    Shear = 0
    Axials = 1
    Moments = 2
    LineLoad = 3
    Displacements = 4
    Reaction = 5
End Enum
Public Enum DrivePressureMethods
    ElasticBeam = 0
End Enum
Public Enum Driving_Methods
    NoInstall = 0
    DrivenPile = 1
End Enum
Public Enum DrvFluidPressureModes
    ConstantGamma = 0
    JMSqurz = 1
End Enum
Public Enum DsPosition
    RightSide = 0
    BeforeCL = 1
    AtCL = 2
    AfterCL = 3
    LeftSide = 4
End Enum
' HK 2021 compares these with SteelBeam.Type, so they carry its codes.
Public Enum E_BeamType
    HE_HL = SteelBeam_Type_Beam
    IPE_L = SteelBeam_Type_Beam ' IPE, with HE as the main standard beams
    HS = SteelBeam_Type_HS
    UNP_UNP = SteelBeam_Type_Channel
    Pipe = SteelBeam_Type_Pipe
End Enum
Public Enum E_UnitSystem
    ''' <summary>
    ''' Only US = 1 is named, so an E_UnitSystem holding 0 or 2 has no name. The 1 matches English
    ''' or Imperial in enumUnitsystem, UnitSystemEnum and several other unit enums here.
    ''' </summary>
    US = 1
End Enum
Public Enum EarthPressure_Method
    Spring_DOUBLE = 0
    Spring_Ka_Ko = 1
End Enum
Public Enum eBeamType
    Beam = 0
End Enum
Public Enum EcBeamsShapes
    Laminated = 0
    Pipe = 1
    HollowRectangular = 2
    Chanel = 3
End Enum
Public Enum eConcreteDesignType
    [None] = 0
End Enum
Public Enum eConcreteSectionType
    CircularPolygon = 0
    StructuralRectangular = 1
End Enum
Public Enum eConsequenceFactorType
    ResistanceFactor = 0
    LoadFactor = 1
    ActionFactor = 2
End Enum
Public Enum eDaldaDexanalysisMode
    helixType = 0
End Enum
Public Enum eGeneralCodes
    CALTRANS_2019_SEPARATE_WIND = 0
End Enum
Public Enum eGeneralPileType
    HelicalPile = 0
End Enum
Public Enum eGeneralTypePile
    Pile = 0
    Helical = 1
    StoneColumn = 2
End Enum
Public Enum EH_Method
    ''' <summary>
    ''' Each method has its own number from 0 to 10, with no aliases, so an integer read back into
    ''' EH_Method names exactly one method. Rankine, at 0, is what a new variable holds.
    ''' </summary>
    Rankine = 0
    Coulomb = 1
    LogSpiral = 2
    PassiveWedge = 3
    Rational_Gam = 4
    Rational_Lam = 5
    Rational = 6
    DBLParabolic = 7
    CustomPressure = 8
    AutoPressure = 9
    LinearTransitionalRigid = 10
End Enum
Public Enum eHSPilePlugCondition
    Plugged = 0
    NotPlugged = 1
End Enum
Public Enum eItemType
    Manhole = 0
    ''' <summary>
    ''' Null is an ordinary member with value 1. It is not Nothing and not the default; an
    ''' unassigned eItemType holds Manhole (0).
    ''' </summary>
    Null = 1
    SupportElement = 2
    Tunnel = 3
    PileNode = 4
End Enum
Public Enum eLanguage
    IT = 0
End Enum
Public Enum ElasticModel
    LinearElastic = 0
    HyperSimple = 1
    Hyperbolic = 2
    SoftSoilCreep = 3
End Enum
Public Enum eLateralPileAnalysisType
    SIMPLIFIED = 0
    PUSHOVER = 1
    DYNAMIC = 2
End Enum
Public Enum ELE_TYPE
    PileCIDH_GFRP = 0
End Enum
Public Enum elementType
    SupportLine = 0
    SupportElement = 1
    HeelBlock = 2
    TunnelItem = 3
End Enum
Public Enum EmbedmentType
    APile = 0
End Enum
Public Enum enmConnectedItem
    ANCHOR3D = 0
    STRUT3D = 1
End Enum
Public Enum enmGoldenBar
    RetainingWallAlongPath = 0
End Enum
Public Enum eNonHelicalType
    CFA = 0
End Enum
Public Enum enPileType
    Eulero = 0
    StoneColumn = 1
End Enum
Public Enum ENUM_MAP_TYPE
    BITMAPMAP = 0
End Enum
Public Enum ENUM_Materialtype
    Steel = 0
End Enum
Public Enum enum_Max_Envelope
    MinMax = 0
    Param = 1
    Global_Env = 2
End Enum
' AS 4100 compares these with SteelBeam.Type, so they carry its codes (SteelBeam_Type_*).
Public Enum ENUM_SteelSectionType
    TS_UniV_Shape = SteelBeam_Type_HS ' TS, tube steel
    W_Shape = SteelBeam_Type_Beam
    L_Shape = SteelBeam_Type_LBeam
    T_Shape = SteelBeam_Type_LBeam ' the tee and angle code
    Pipe = SteelBeam_Type_Pipe
End Enum
Public Enum ENUM_UNIT_SYSTEM
    ENGLISH = 1
End Enum
Public Enum ENUM_UnitSystem
    ''' <summary>
    ''' English and Imperial are both 1, so they compare equal and ToString on 1 may give either
    ''' name. UNITS_MicroSec_Newton is 0 and is therefore the default, and UNITS_CM_Kg is 3.
    ''' </summary>
    English = 1
    UNITS_Nm_KN = 2
    UNITS_MicroSec_Newton = 0
    UNITS_CM_Kg = 3
    Imperial = 1
End Enum
Public Enum EnumCPT_AnalysisMode
    [none] = 0
End Enum
Public Enum enumCSType
    ROUND = 0
    rectangle = 1
    RC_rect = 2
    composite = 3
End Enum
Public Enum enumDesignTypeUndrained
    Drained = 0
    PartiallyUndrained = 1
    Undrained = 2
End Enum
Public Enum enumGeneralWallType
    Abutment = 0
    RetainingWall = 1
End Enum
Public Enum enumHelicalPileType
    Drilled_Displacement = 0
End Enum
Public Enum enumLateral_Results
    AxialCompressionReaction = 0
End Enum
Public Enum EnumPilegoupLateralResistanceMethod
    linearElastic = 0
End Enum
Public Enum enumPostProcesstype
    FEM = 0
End Enum
Public Enum EnumRebarPosition
    A_ALL_Sides = 0
End Enum
' LRFD 13th's strong-axis moment compares the steel members with SteelBeam.Type; the others are concrete kinds.
Public Enum enumSectionType
    ST_CIRCULAR = 0
    RCircle = 1
    RPipeOutside = 2
    RHS = 3
    Rectangular = 4
    RectanglarTube = SteelBeam_Type_DoubleH ' the fourth of LRFD 13th's I-shaped group, as MuY_LRFD_13's (0, 3, custom, 10)
    IShape = SteelBeam_Type_Beam
    CShape = SteelBeam_Type_Channel
    CirclularTube = SteelBeam_Type_Pipe
    TrangularHSS = SteelBeam_Type_HS ' F7, rectangular HSS
End Enum
Public Enum enumShapeType
    CShape = 0
End Enum
Public Enum enumSoilModel
    Elasticity = 0
    Mindlin = 1
    Terzaghi = 2
    SoilConstants = 3
End Enum
Public Enum enumSoilType
    NOT_ASSIGNED = 0
    Cohesive = 1
End Enum
Public Enum enumSupportLineStru
    Tunnel3D = 0
End Enum
Public Enum enumUnitsystem
    ''' <summary>
    ''' Each value has two names here, English and US for 1 and Metric and SI for 2, so comparing
    ''' aliases gives True. An unassigned enumUnitsystem holds 0, which no member names.
    ''' </summary>
    English = 1
    Metric = 2
    US = 1
    SI = 2
End Enum
Public Enum enumUnitSystemGeo
    mmt = 2
End Enum
Public Enum enumWallType
    CantileverWall = 0
    Pier = 1
End Enum
Public Enum enuPileType
    Simple = 0
End Enum
Public Enum enuUnitSystem
    US = 1
    Metric = 2
End Enum
Public Enum eProblemType
    Earth_Pressures = 0
End Enum
Public Enum EQ_TwoWallMode
    All_Passive = 0
    LeftActive = 1
    RightActive = 2
End Enum
Public Enum eReasonType
    ''' <summary>
    ''' The three members take ReasonChoices.Item_* constants, so eReasonType.right equals
    ''' ReasonChoices.Item_Right as an integer, and likewise for depth and elevation. Whether the
    ''' three members are distinct depends on those constants.
    ''' </summary>
    right = ReasonChoices.Item_Right
    depth = ReasonChoices.Item_Depth
    elevation = ReasonChoices.Item_Elevation
End Enum
Public Enum eRT_PileProperty
    W1GravityWall = 0
End Enum
Public Enum eRTWALL_GenSectionType
    eGravity = 0
End Enum
Public Enum eSectionType
    ''' <summary>
    ''' AXI_HOLLOW is the literal 0, while the other three take Helical_Anchor.SectionType_*
    ''' constants. Any of those constants that is 0 would alias AXI_HOLLOW.
    ''' </summary>
    AXI_HOLLOW = 0
    pipe = Helical_Anchor.SectionType_PIPE
    tube = Helical_Anchor.SectionType_HollowSquare
    solid = Helical_Anchor.SectionType_SS ' square solid
End Enum
Public Enum eSlopeSearchType
    Embankment_Side = 0
End Enum
Public Enum eSoilReinforcements
    SteelStrips = 0
    GeoGrids = 1
    GeoTextiles = 2
End Enum
Public Enum eSoilType
    Soft_Clay = 0
End Enum
' A support's flat W and channel angle compares its SteelBeam.Type with these.
Public Enum eSteelBeamType
    CM = 0
    W = SteelBeam_Type_Beam
    CH = SteelBeam_Type_Channel
End Enum
' Plugging compares a circular section's steel member (SteelBeam.Type) with these.
Public Enum eSteelBoreTypes
    ''' <summary>
    ''' ClosedEndPipe and openEndPipe share SteelBeam_Type_Pipe, so a comparison with a section's
    ''' Type cannot separate a closed pipe from an open one. UserDefinedCircular is the literal 1
    ''' and equals the pipe members only if that constant is 1.
    ''' </summary>
    ClosedEndPipe = SteelBeam_Type_Pipe
    UserDefinedCircular = 1
    openEndPipe = SteelBeam_Type_Pipe
End Enum
' HK 2021's shear areas and high-shear moments compare these with SteelBeam.Type; the shear area each case
' works out shows its code (as BS 5950's, SteelSection).
Public Enum eSteelSectionType
    I_Symm = SteelBeam_Type_HS ' HK 2021 gives it the HS shear area, A D/(D + b), and two webs
    Pipe = SteelBeam_Type_Pipe
    IB = SteelBeam_Type_Beam ' the rolled I/H shear area
    I_asymm = SteelBeam_Type_Channel ' the channel shear area, (tw + r) tf
    ''' <summary>
    ''' Box (4) and Tubo (5) are plain literals rather than SteelBeam_Type_* codes, so they coincide
    ''' with any such code that happens to be 4 or 5.
    ''' </summary>
    Box = 4
    Tubo = 5
End Enum
Public Enum eSupportPosition
    CenterPosition = 0
End Enum
Public Enum eSupportType
    drivenslabpile = 0
    GeoTieBackActiveLength = 1
    Geo_TieBack = 2
    GeoTieBackBeam = 3
    Geo_Strut = 4
    GeoTieBackRow = 5
    GroundAnchor = 6
    Pile = 7
    Manhole = 8
    FaceElement = 9
    ssWall = 10
    ssSlabInclined = 11
    ssSlabBaseVar = 12
    ssTieBack = 13
    ssSlabBase = 14
    Wall = 15
    Inclusion = 16
    Tieback = 17
End Enum
Public Enum eTiebackType
    Bolt = 0
End Enum
Public Enum eTriType
    floor = 0
End Enum
Public Enum eTsectionType
    [None] = 0
End Enum
Public Enum eUnits
    kPa = 0
End Enum
Public Enum eUnitSystem
    ''' <summary>
    ''' Several eUnitSystem values carry two names: SI_CmKn and uSI (1), SInewton and SI300 (3), SI
    ''' and USCS400 (4), and English_StandardFeet and FR500 (5). ToString on those values may return
    ''' either name. US_FtIn, at 0, is the default.
    ''' </summary>
    US_FtIn = 0
    SI_CmKn = 1
    US_in_kips_Deg_F = 2
    SInewton = 3
    SI = 4
    English_StandardFeet = 5
    SI300 = 3
    USCS400 = 4
    FR500 = 5
    UK600 = 6
    BR700 = 7
    usBritish = 8
    US_Imperial = 9
    uSI = 1
    ''' <summary>
    ''' Values 11 and 12 are each held by a single member, so an eUnitSystem read back as 11 or 12
    ''' prints one fixed name.
    ''' </summary>
    I = 11
    Metric2 = 12
End Enum
Public Enum eWallType
    ''' <summary>
    ''' POLY is 0, so an unassigned eWallType is POLY, not [None]; [None] is the explicit 7 and must
    ''' be assigned to be held.
    ''' </summary>
    POLY = 0
    ContiguousBoredPileWall = 1
    SteelSheetPile = 2
    GenericSheetPile = 3
    CIPCrossSectionWall = 4
    PrecastCrossSectionWall = 5
    TangentBoredPileWall = 6
    [None] = 7
End Enum
Public Enum ExcavModelType
    Constant = 0
    Delta = 1
    Cubic = 2
    Lambda = 3
    Ramp = 4
    hwFROMFN = 5
    MULTI_POINTS = 6
End Enum
Public Enum eZshape
    Axisymmetric = 0
End Enum
Public Enum FactorsMode
    ServiceLimitStateAnalysis = 0
End Enum
Public Enum FEwaterAnalysisType
    NotActive = 0
    SteadyState_confined = 1
End Enum
Public Enum FineCoarseSandType
    CLEAN_FINE_SAND_TO_MEDIUM_SANDS = 0
    SLIGHTLY_SILTY_SANDS = 1
    SANDS_WITH_LITTLE_SILT = 2
    FINE_SANDS_WITH_LITTLE_GRAVEL = 3
    COARSE_SANDS = 4
End Enum
Public Enum FloodAnalysisType
    [NONE] = 0
End Enum
Public Enum FloorSupportTypeEnum
    BuildingColumn = 0
End Enum
Public Enum FooingMainSectionType
    rect = 0
End Enum
Public Enum FooPileRaftResMethod
    NoResist = 0
    IgnoreRadialFriction = 1
End Enum
Public Enum FootingLoadingMode
    Optimization_Mode = 0
End Enum
Public Enum FootingMaterialType
    Steel = 0
End Enum
Public Enum FoundationDesignMode
    pileGroup = 0
End Enum
Public Enum FoundationMaterial
    Soil = 0
End Enum
Public Enum FoundationSectionType
    FDS_PIPE = 0
    FDS_RECT = 1
    FDS_OCTAGONAL = 2
    FDS_CYLN_HOLLOW = 3
End Enum
Public Enum FoundationShape
    Axisymmetric = 0
End Enum
Public Enum FrictionType
    INPUT_USER = 0
End Enum
Public Enum General_Types
    Ordinary_Pile_Foundation = 0
    Helicoidal_Foundation = 1
    Connection_to_Existing_Elements = 2
End Enum
Public Enum GeneralSoilCodeModes
    USA_CODE_ASSE_7_22 = 0
End Enum
Public Enum GeneralSoilModel
    Silt = 0
    Sand = 1
    Clay = 2
End Enum
Public Enum GeneralSoilType
    Clay = 0
End Enum
Public Enum GeologicEngineeringSoils
    ''' <summary>
    ''' The lines are out of order, but the values 0 to 10 are each used exactly once, so each
    ''' number in that range names one soil group. cClays is 1 and cGravels is 3, whatever their
    ''' position in the list.
    ''' </summary>
    cSandGravel = 0
    cGravels = 3
    IGMs = 4
    cSandSiltilty = 2
    cClays = 1
    cOrganics = 6
    SP_CH = 5
    SP_CL = 7
    SP_MH = 8
    SP_ML = 9
    PTK_PTKS = 10
End Enum
Public Enum GlobalDirections
    ax_X = 0
    ax_Y = 1
    ax_Z = 2
End Enum
Public Enum GlobalUnitSystem
    US = 1
End Enum
Public Module GlobalVariables
    ''' <summary>
    ''' These are Integer constants, not enum members, so any Integer is accepted where they are
    ''' used. The element codes 0 to 2 and the section codes 1 to 2 overlap, so ENUM_SECTION_MIDDLE
    ''' equals ENUM_COLUMN_ELEMENT and only the context in which they are used tells them apart.
    ''' </summary>
    Public Const ENUM_BEAM_ELEMENT As Integer = 0
    Public Const ENUM_COLUMN_ELEMENT As Integer = 1
    Public Const ENUM_SLAB_ELEMENT As Integer = 2
    Public Const ENUM_SECTION_MIDDLE As Integer = 1
    Public Const ENUM_SECTION_RIGHT As Integer = 2
End Module
Public Enum graph
    LateralSoilPressure = 0
    Moment = 1
    Shear = 2
    Displacement = 3
    SkinFriction = 4
End Enum
' A pipe strut's angle compares its SteelBeam.Type with these.
Public Enum GT
    I_Beam = SteelBeam_Type_Beam
    Circhular_Pipe = SteelBeam_Type_Pipe
    Circhular_Rod = SteelBeam_Type_SolidPipe
End Enum
Public Enum HC
    WT_RetainingTieBackAnchorDeadMan = 0
End Enum
Public Enum HEADER_TYPE
    BOX_SHAPE = 0
End Enum
Public Enum HeliacalSectionType
    CircularTube = 0
End Enum
Public Enum Helical_lateral_analysis_type
    Linear_Uniform_k_with_Depth = 0
    NonLinear_Pile_p_y_analysis = 1
End Enum
Public Enum Helical_Soil_Friction_Method
    Terzaghi_Peck = 0
    Default_method = 1
End Enum
Public Enum HelicalAnalysisType
    ''' <summary>
    ''' Static is a VB keyword, hence the brackets; code writes HelicalAnalysisType.Static. Pushover
    ''' is 1 and Dynamic is 2 here, as in eLateralPileAnalysisType, but analysistype.pushover is 2
    ''' and AnalysisTypeEnum.Dynamic is 0, so casting between these enums by value changes the
    ''' meaning.
    ''' </summary>
    [Static] = 0
    Pushover = 1
    Dynamic = 2
End Enum
Public Enum HelicalSectionType
    RoundBar = 0
    L2x2Steel = 1
End Enum
Public Enum HoekBrownMethod
    UseCoulomb = 0
    UseS3 = 1
End Enum
Public Enum iENUM_FS_ROT_SOIL_PASSIVE_ABOVE_SUP_OPTION
    CalculateSoil = 0
    Ignore = 1
End Enum
Public Enum IndexCodeACI
    ''' <summary>
    ''' No IndexCodeACI member is 0; the named values are 25, 27, 29 and 30. An unassigned variable
    ''' therefore names no code, and Enum.IsDefined reports False for the numbers in between.
    ''' </summary>
    ACI318_19 = 25
    AREMA_2015 = 27
    AREMA_Nov2021_2022 = 30
    CSA_23_19 = 29
End Enum
Public Enum iSupportElements
    tieback = 0
    Pile = 1
End Enum
Public Enum iSupports
    ActiveTieBackWall = 0
End Enum
Public Enum ItemContext
    EditItem = 0
End Enum
Public Enum LateralAnalysisSelect
    PushOverAnalysis = 0
End Enum
Public Enum LateralAnalysisType
    ULT_NON_HELICAL = 0
    ULT_General = 1
    ULS_General = 2
    MULTIPY_PY = 3
End Enum
Public Enum LateralPressureMethods
    ToeFixity_AASHTO_2020 = 0
End Enum
Public Enum LateralResistanceModel
    PYcurves = 0
End Enum
Public Enum LateralSoilType
    ''' <summary>
    ''' Each curve type has its own number from 0 to 6, so an integer read back into LateralSoilType
    ''' names exactly one curve. Sand_API, at 0, is what a new variable holds.
    ''' </summary>
    Sand_API = 0
    Sand_Reese = 1
    Silt_Reese = 2
    SoftClay_Matlock = 3
    StiffClayNoWater_API = 4
    StiffClayWithFreeWater_API = 5
    WeakRock_Liang = 6
End Enum
Public Enum LegendLocation
    TopRight = 0
End Enum
Public Enum LengthPointFixityModes
    BraceHV = 0
    BraceHorizontal = 1
    BraceVertical = 2
End Enum
Public Enum liningSectionType
    reinforcedConcreteLining = 0
End Enum
Public Enum LoadBearingTypeEnum
    LoadBearingWall = 0
    NonLoadBearingWall = 1
End Enum
Public Enum loadDirectionType
    Ax_varZcomp = 0
    Ax_varXneg = 1
    Ax_varX = 2
    Ax_varY = 3
    Ax_varYneg = 4
    Ax_varZneg = 5
End Enum
Public Enum LoadTestType
    [Static] = 0
    Dynamic = 1
End Enum
Public Enum LoadTypesSelection
    AxialLoadTest = 0
    StaticLoadTest = 1
    CapacityStaticLoadTest = 2
End Enum
Public Enum MarkStyle
    Triangle = 0
End Enum
Public Enum MarkStyleType
    no_mark = 0
End Enum
Public Enum MaterialType
    Steel = 0
    Concrete = 1
    Rebar = 2
    Userdef = 3
End Enum
Public Enum MaterialTypeEnum
    i_Concrete = 0
    i_Timber = 1
    i_Steel = 2
End Enum
Public Enum MatIndex
    Concrete = 0
    Steel = 1
End Enum
Public Enum MatType
    Steel = 0
    Wood = 1
    Concrete = 2
    Cast_In_Concrete = 3
    FRP_Composite = 4
End Enum
Public Enum MatTypeSpecial
    Steel = 0
    Timber = 1
    GFRP = 2
End Enum
Public Enum MethodOfAnalysis
    CONVENTIONAL = 0
    BEAMoONsPRINGS = 1
    FEM_DEEPEXCAVATION = 2
End Enum
Public Enum MOD_BracingputType
    Plumb = 0
End Enum
Public Enum MOD_LoadingType
    Deep_Perimeters = 0
End Enum
Public Module MOD_Pile
    ''' <summary>
    ''' These are plain Integer constants numbered 0 to 3, so a pile shape is carried as an Integer
    ''' and nothing restricts it to these four values.
    ''' </summary>
    Public Const PILESHAPETYPE_H_PILE As Integer = 0
    Public Const PILESHAPETYPE_Pipe_Pile As Integer = 1
    Public Const PILESHAPETYPE_HSS As Integer = 2
    Public Const PILESHAPETYPE_HEXAGON As Integer = 3
End Module
Module MOD_SoilStatPlanMap
    ''' <summary>
    ''' Declared without an access modifier, the module is Friend, so SoilStatPlanView is visible
    ''' only within this assembly. As a module field it is shared: it is created once before its
    ''' first use and is then the same SoilStatPlanMap for every caller. It is not ReadOnly, so
    ''' assigning a new instance replaces it for all of them.
    ''' </summary>
    Public SoilStatPlanView As New SoilStatPlanMap
End Module
Public Module MOD_StrutType
    ''' <summary>
    ''' These are Integer constants rather than an enum. Deep1 is 1, Raker2 is 2 and Raker3 is 3, so
    ''' code that stores a strut kind as an Integer compares it against these numbers directly.
    ''' </summary>
    Public Const Deep1 As Integer = 1
    Public Const Raker2 As Integer = 2
    Public Const Raker3 As Integer = 3
End Module
Public Enum ModelItem
    WaleSegment = 0
End Enum
Public Enum MODELS
    Gibbs = 0
    Janbu = 1
    Burland = 2
End Enum
Public Enum ModelType
    Pushover = 0
    ''' <summary>
    ''' ModelType.FEM is 1, while enumPostProcesstype.FEM and PorePressureMode.FEM are 0, so the
    ''' qualifying enum, not the member name, decides the value.
    ''' </summary>
    FEM = 1
End Enum
Public Enum ModelTypeENUM
    SingleFoundation = 0
End Enum
Public Enum MODsteelCodeDefinitionIndex
    ''' <summary>
    ''' The nine definitions run 0 to 8 with no gaps or aliases, so the value can index a nine-entry
    ''' array directly.
    ''' </summary>
    AISC360_10_LRFD_Vn = 0
    AISC360_16_ASD = 1
    AISC360_05_LRFD = 2
    AISC360_89_ASD = 3
    CSA_S16_LSD = 4
    AISC360_10_LSD = 5
    AISC360_16_LSD = 6
    EC2_ENV_1992_1_2005_S355 = 7
    EC2_ENV_1992_1_2005_Sbar_SY = 8
End Enum
Public Enum MODstructureTypeClass
    T_Walls = 0
    Inverted_T_Walls = 1
End Enum
Public Enum mPiles
    ''' <summary>
    ''' The only member takes the pipe code, so an mPiles value equals SteelBeam_Type_Pipe and every
    ''' other enum member built on that constant.
    ''' </summary>
    Section_Type_Round = SteelBeam_Type_Pipe ' a steel pipe
End Enum
' AREMA 2021's bending stress compares these with SteelBeam.Type, so they carry its codes.
Public Enum mySectionType
    Symmetrical_Doubly_Flexural = SteelBeam_Type_Beam ' symmetrical I
    Channel = SteelBeam_Type_Channel
    Symmetrical_Box_Flexural = SteelBeam_Type_HS ' box
End Enum
Public Enum NH_Materials
    steel__1 = 0
    concrete__2 = 1
    timber__3 = 2
End Enum
Public Enum nItem
    LineLoad = 0
End Enum
Public Enum NonHelicalPileType
    Steel = 0
    Timber = 1
    Circular = 2
End Enum
Public Enum of_conditions
    Edge1_x_Edge2_x = 0
    Edge1_x_Edge2_y = 1
    Edge1_y_Edge2_y = 2
    Not_specified = 3
End Enum
Public Enum OptActiveSoilWtApprox
    PoulosStrip = 0
    USS6_3 = 1
    VDOE = 2
End Enum
Public Enum OptDfriction
    USER_TABLES = 0
End Enum
Public Enum OptDrivePressureMethods
    PASSIVE_Log_Spiral = 0
    PASSIVE_UserTable = 1
    PASSIVE_REINFORCED_ZONE = 2
    USER_TABLES_KA_KP = 3
End Enum
Public Enum Pile_Install_Method
    Driven = 0
    Drilled = 1
    AugerCast = 2
End Enum
Public Enum Pile_Type
    ''' <summary>
    ''' Helikal and Driven share 0, which is also the default. In a Select Case that lists Helikal
    ''' before Driven, a 0 never reaches the Driven case. Helical is 1 and StoneColumn is 2.
    ''' </summary>
    Helikal = 0
    Helical = 1
    Driven = 0
    StoneColumn = 2
End Enum
Public Enum PileBearingCapMeth
    RILCode = 0
End Enum
Public Enum PileCapacityCombination
    SmallerOfAll = 0
End Enum
Public Enum PileCapStripCalcType
    PilePlusCap = 0
    pILESIZEonly = 1
    UseCapSize = 2
    UsercustomValue = 3
End Enum
Public Enum PileGeneralTypes
    ''' <summary>
    ''' All to Auger are the literals 0 to 4, while Helical and NonHelical take
    ''' Helical_Pile.GeneralType_* constants, so each of those two aliases whichever literal member
    ''' has the same number.
    ''' </summary>
    All = 0
    Bored = 1
    Driven = 2
    Continuous = 3
    Auger = 4
    ' Helical_Pile.GeneralType's codes, which GetLength and the diameters select on (2 stone column).
    Helical = Helical_Pile.GeneralType_HELICAL
    NonHelical = Helical_Pile.GeneralType_PILE
End Enum
Public Enum PileGroupBehaviorMode
    FREE_HEAD_INDEPENDENT = 0
End Enum
Public Enum PileInstallMethods
    BORED = 0
    NOT_ASSIGNED_INSTALL = 1
End Enum
Public Enum PilePourMethod
    cast_in_place_under_casing = 0
End Enum
Public Enum PileRaftPileMethod
    [Auto] = 0
End Enum
Public Enum PileResultsSelect
    Hreact = 0
    UWave = 1
    UFlow = 2
    Water = 3
    Moment = 4
    Shear = 5
    Dx = 6
    Dz = 7
    Rotation = 8
    Axial = 9
    DesignCoeff = 10
    Side = 11
    SuOrC = 12
End Enum
Public Enum PileSection
    Square_Precast = 0
    WPile = 1
End Enum
Public Enum PileSubTypes
    DisplacementScrewPile = 0
    DisplacementCFA = 1
End Enum
Public Enum pileTipPlugDepthMode
    SpecifyPlugDepth = 0
End Enum
Public Enum PileType
    ''' <summary>
    ''' The nine pile kinds run 0 to 8, one value each, so an integer read back into PileType names
    ''' exactly one kind.
    ''' </summary>
    DISPLACEMENT_CONC_SQUARE = 0
    DISPLACEMENT_CONC_CIRCULAR = 1
    DISPLACEMENT_STEEL_PLATE = 2
    DRIVEN_CAST_IN_PLACE = 3
    DRILLED_SHAFT = 4
    Helical_Pile = 5
    Auger_cast_pile = 6
    StoneColumn = 7
    SSP_Push_pier = 8
End Enum
Public Enum PileTypes
    SlabAnchor = 0
    HP310_PILE_BEARING = 1
    HP310_PILE_BEARING_INTERLOCKED = 2
    CIDH_PILE_BEARING = 3
    MICROPILE_PILE_BEARING_2 = 4
    PILE_IN_LIQ3 = 5
    DEEP_SOIL_MIX_PILES = 6
    TUBFIX_PILE_BEARING = 7
    HELICAL_PILE_BEARING = 8
End Enum
Public Enum PileWallType
    Pile = 0
End Enum
Public Enum pilewallTypeCode
    NotInterlacedPileWall = 0
End Enum
Public Enum pj
    ''' <summary>
    ''' The 33 members run 0 to 32 with no gaps or aliases, so each integer in that range maps to
    ''' exactly one member. A member added at the end without an initializer would become 33.
    ''' </summary>
    DesignSection = 0
    WallSection = 1
    Diaphragm = 2
    StrutComponent = 3
    Strut = 4
    TiebackSection = 5
    Tieback = 6
    Boring = 7
    CROSSECTIONPLAN = 8
    Soil = 9
    TimberWalerStrut = 10
    HydraulicStrut = 11
    HydraulicWaler = 12
    Node = 13
    Node_Var = 14
    Perimeter_3D = 15
    Surface_3D = 16
    WallPerimeter = 17
    Bracing_3D = 18
    Object_Water = 19
    Anchor_3D = 20
    Tieback_3D = 21
    Building = 22
    UtilityNetwork = 23
    Footing = 24
    Strut_3D = 25
    Wale_3D = 26
    WallConnection = 27
    DeepBeam = 28
    SupportElementGroup = 29
    SoilZones3D = 30
    BASEMENTWALL = 31
    Slab_3D = 32
End Enum
Public Enum PlateShape
    circle_hole = 0
    PolygonShape = 1
    Square = 2
End Enum
Public Enum PorePressureMode
    FEM = 0
End Enum
Public Enum postprocesstype
    nofils = 0
    mesh = 1
    meshandpost = 2
End Enum
Public Enum PR_type
    rectangular = 0
    substructure = 1
End Enum
Public Enum PressureEarthMethod
    MethodOfKo = 0
    MethodOfKaKo = 1
End Enum
Public Enum PressureMethod
    ConstantFromFile = 0
    MyStrataFromFile = 1
    ClassicSimple = 2
    AdaptiveElastoplasticWallPhasing = 3
End Enum
Public Enum Prestress_or_Prestress
    No_Prestressing = 0
End Enum
Public Enum PrestressedTypesSpecial
    PlainUserRebars = 0
    SteelBeam_PreStressed = 1
End Enum
Public Enum PrestressingTypes
    Nezatrjena_armatura = 0
End Enum
Public Enum PrestressType
    NOT_PRESTRESSED = 0
    PRETENSIONED = 1
    POSTTENSIONED = 2
End Enum
Public Enum ProblemTypes
    Breakwater_Rock = 0
End Enum
Public Enum ProjectIS
    SI_kN_m = 0
    SI_kN_cm = 1
    SI_kg_cm = 2
End Enum
Public Enum ProjectUnits
    Imperial = 1
    International = 2
End Enum
Public Enum projExportUnitSystem
    English = 1
    Metric = 2
End Enum
Public Enum ReinforcementPlacementType
    ''' <summary>
    ''' Always is 0, so a new ReinforcementPlacementType holds it until OnlyAtMiddleSections (1) or
    ''' OnlyAtEndSections (2) is assigned.
    ''' </summary>
    Always = 0
    OnlyAtMiddleSections = 1
    OnlyAtEndSections = 2
End Enum
Public Enum Rendering_Style
    Cylindrical = 0
End Enum
Public Enum RenderingStyle
    facets = 0
End Enum
Public Enum RenderStyle
    Plane = 0
End Enum
Public Enum RenderType
    flat = 0
End Enum
Public Enum RESULTS_TYPE
    STRESSFORCE_SHEAR = 0
    STRESSFORCE_AXIAL = 1
End Enum
Public Enum ResultsType
    TB_DEFLECTION = 0
    TB_LOADS = 1
    GEO_DEFORM = 2
End Enum
Public Enum ResultType
    rHREAX = 0
    rUWAVE = 1
    rMOMENT = 2
    rVERTicalSP = 3
    rDX = 4
    rDY = 5
    rGEOALL = 6
    rGEOULT = 7
    rTORQUE = 8
    RTfshaft = 9
End Enum
Public Enum RetainingWallType
    Gravity_Retaining_Wall = 0
End Enum
Public Enum RT_GeneralType
    GreenRetainingWall = 0
End Enum
Public Enum RT_WAll_Type
    RC_WALL_for_BE = 0
End Enum
Public Enum RT_WallType
    Tieback = 0
End Enum
Public Enum RTwallType
    Segmental = 0
End Enum
Public Enum sAccessoryType
    sCommandTypeLine = 0
    sCommandTypeTopoPoint = 1
    sCommandTypeRectangle = 2
    sCommandTypeCircle = 3
    sCommandTypePolyline = 4
    sCommandTypePolygon = 5
    sCommandType_SetSurface = 6
    sCommandType_SetPointer = 7
End Enum
Public Enum SafetyCheckMethod
    Not_Calculated = 0
    Plane_Ground_Reinforcement = 1
End Enum
' The strut connections compare a strut's SteelBeam.Type with these, so they carry its codes.
Public Enum sbSECTION_TYPE
    TS_ROUND_HSS = SteelBeam_Type_Pipe
    BOX_HSS = SteelBeam_Type_HS
    WIDE_FLANGE = SteelBeam_Type_Beam
End Enum
Public Enum SECTION_TYPE
    ROLLED_I = 0
    TEE = 1
    ANGLE = 2
End Enum
Public Enum SectionShapeTYPE
    ArbitraryPlanes = 0
End Enum
' The steel members are compared with SteelBeam.Type (the steel checks, the ductile iron pile); those whose
' code the checks show carry it. The others are concrete, tunnel or lining kinds, or steel kinds whose code no check shows.
Public Enum SectionType
    ''' <summary>
    ''' Pipe, CircularHollow and RndSolid share the pipe code; I_Section, BSection and
    ''' Rolled_I_H_Shape share the beam code; and Square, RectSolid and Welded_Box_Fabricated share
    ''' the HS code. Names within a group are interchangeable in any Type comparison, and a Select
    ''' Case reaches only the first case of a group.
    ''' </summary>
    Pipe = SteelBeam_Type_Pipe ' the ductile iron pile's pipe
    Circular_Beam = 1
    I_Section = SteelBeam_Type_Beam
    Rectangular = 3
    Square = SteelBeam_Type_HS ' BS 5950 gives it the RHS modulus (3.5.6.3 for RHS)
    CircularHollow = SteelBeam_Type_Pipe ' BS 5950 gives it the CHS modulus (D/tP)
    RightAngle = 6
    Circular = 7
    BSection = SteelBeam_Type_Beam ' HK 2021 gives it the I-section modulus
    RectBox = 9
    RectSolid = SteelBeam_Type_HS ' HK 2021 gives it the RHS modulus (Eq. 7.10 for RHS)
    RndSolid = SteelBeam_Type_Pipe ' HK 2021 gives it the CHS modulus (Eq. 7.12, D/tP)
    Rolled_I_H_Shape = SteelBeam_Type_Beam
    UNP_Channel_Section = SteelBeam_Type_Channel
    Welded_consatnt_thinkness_Girder = 14
    Welded_Box_Fabricated = SteelBeam_Type_HS ' IS 800 counts two webs for it
    HORSESHOE = 16
    OVAL = 17
    solidCustom = 18
    RibLining_timberRib = 19
End Enum
Public Enum SectionTypeCONC
    Generic_Manual_Steel_Section = 0
    Circular = 1
    Circular_ByReinfUser = 2
    Rect = 3
    Circular_PH_IN = 4
    Octagonal = 5
    T_section = 6
    T_T = 7
    Steel_I_Section = 8
    I_Wide_flange = 9
End Enum
Public Enum SectionTypes
    cDrilledShaft = 0
    SteelSection = 1
    HydraulicSection = 2
    TimberSection = 3
    ConcreteSection = 4
    T_SECTION = 5
    RECTANGULAR = 6
End Enum
Public Enum SectionTypeWood
    RECTANGULAR = 0
End Enum
Public Enum SeismicResultTypeTwoWalls
    NEITHER = 0
    LEFT = 1
    RIGHT = 2
End Enum
Public Enum SeriesMarkerType
    Cross = 0
End Enum
Public Enum SettlementAnalysisCurveMethod
    DRILLED_P_Y_Curves = 0
End Enum
Public Enum Shape
    Rectangular = 0
End Enum
Public Enum Shape_type
    Rectangular = 0
    Rectangular_Hollow = 1
    Octagonal = 2
    ''' <summary>
    ''' Circular shares ConcreteSection.Section_Type_Circular with ConcreteSectionType.CircularSect.
    ''' If that constant is 0, 1 or 2, it also aliases Rectangular, Rectangular_Hollow or Octagonal
    ''' here.
    ''' </summary>
    Circular = ConcreteSection.Section_Type_Circular
End Enum
Public Enum ShapeEnum
    Rectangular = 0
End Enum
' EC3's reduced plastic moments compare these with SteelBeam.Type, so they carry its codes.
Public Enum ShapeType
    Channel_ = SteelBeam_Type_Channel
    I = SteelBeam_Type_Beam
    W = SteelBeam_Type_Beam
    WLD = SteelBeam_Type_HS ' Eq. 6.39/6.40 with the wall thickness tP, as BS 5950's RectHS
    SHS = SteelBeam_Type_HS
    CHS = SteelBeam_Type_Pipe
End Enum
Public Enum ShapeTypeEnum
    CircularPile = 0
End Enum
Public Enum ShapeWall
    RT_Abutment = 0
End Enum
Public Enum SI_UNIT_SYSTEM
    SI_UNITS = 2
End Enum
Public Enum sidePosition
    onOtherSide = 0
End Enum
Public Enum SimpleWaterType
    UserSpecifiedValues = 0
    NotModeled = 1
    DrainedEverywhere = 2
    DrainedToBase = 3
    CompletelyDrained = 4
    AdvancedModeling = 5
    GeneralModel1 = 6
    PiezometricGrid = 7
End Enum
Public Enum SInt
    English = 0
    SI = 1
End Enum
Public Enum SlabType
    NotDefined = 0
    ConcreteSoil = 1
End Enum
Public Enum SlopeRotMethod
    Bishop = 0
    MP_Janbu = 1
    MP = 2
    Ordinary = 3
End Enum
Public Enum SlopeSearchType
    SoilMobilization = 0
    Combination = 1
    HelixWall = 2
    TipWedgeAnalysis = 3
End Enum
Public Enum Slopestop_Abrad
    fromBottomofdomain = 0
    FromFirstRadius = 1
    Fromexactelevationbelowwall = 2
End Enum
Public Enum SlopeTypes
    EmbankmentTemplate = 0
    linearGEO = 1
End Enum
Public Enum soil_support_type
    TirantLow = 0
    TirantOpotion_1 = 1
    TirantMid = 2
End Enum
Public Enum soil_type_call
    soil_type_SAND_CS = 0
    soil_type_SILT_CS = 1
    soil_type_gravel_CS = 2
    soil_type_SAND_SILT_CS = 3
    soil_type_IGM = 4
End Enum
Public Enum SoilClass
    Soil_Clay_Alluvium = 0
    Soil_Sand = 1
    Soil_Silt = 2
    SoilClay = 3
End Enum
Public Enum SoilCode
    SP = 0
End Enum
Public Enum SoilCodeCombinationMode
    Highest_factor = 0
    VROKOV_bottom_down = 1
End Enum
Public Enum SoilCodeMode
    BS_6349 = 0
End Enum
Public Enum SoilCodeModeEnum
    GSBTW2_14 = 0
End Enum
Public Enum SoilHorizontalResistencePressureEquation
    Caquot_Lancellotta = 0
    BUTTEE = 1
    Caquot_Kerisel_1948 = 2
    EC7_COULOMB_WALLFRICTION = 3
    EC7_Orr = 4
End Enum
Public Enum SoilLayers
    Clay = 0
End Enum
Public Enum SoilModels
    LINEAR = 0
    EXP = 1
    [SUB] = 2
    SIMC = 3
End Enum
Public Enum SoilSoilType
    Rock = 0
    Cohesive = 1
    NonCohesive = 2
End Enum
Public Enum SoilSubTypes
    St2_CL = 0
    St1_SM = 1
    St1_SP = 2
    St1_GP = 3
    St2_CH = 4
End Enum
Public Enum SoilType
    ''' <summary>
    ''' Aliased pairs here are Cohesive and Clay (1), SiltLoose and Silt (2), Rock and
    ''' Saturated_Rock (5), and SaprolitStiff and
    ''' _Rock_weathered_sedimentary_mudstone_siltstone_shale_IGM (4). ToString on those values may
    ''' return either name. Sand, at 0, is the default.
    ''' </summary>
    Cohesive = 1
    Clay = 1
    Rock = 5
    Sand = 0
    SiltLoose = 2
    Gravel = 3
    SaprolitStiff = 4
    Silt = 2
    GnC = 6
    Organic = 7
    Saturated_Rock = 5
    _Rock_weathered_sedimentary_mudstone_siltstone_shale_IGM = 4
End Enum
Public Enum SoilTypeClass
    cohesionless = 0
End Enum
Public Enum SoilTypeEN
    soft_rock = 0
    clay = 1
    SAND = 2
    SILT = 3
    GRAVEL = 4
    weak_rock = 5
End Enum
Public Enum SoilTypes
    Rock = 5 ' Soil.SoilType number of rock
    MCLAY = 1
    ''' <summary>
    ''' SoilTypes.Clay is 2, while SoilType.Clay is 1, and SoilTypes.COH is 3, the value of
    ''' SoilType.Gravel. A value cast from one of these enums to the other therefore changes
    ''' meaning; only Rock (5) matches in both.
    ''' </summary>
    Clay = 2
    COH = 3
End Enum
Public Enum SoilTypeSelect
    CLAY = 0
End Enum
Public Enum SolverMode
    BasicPositive = 0
    GeneralLinear = 1
End Enum
Public Enum SpecialCommand
    MakeThis = 0
    DoNotMakeThis = 1
    EditThis = 2
    ALL1toMyN = 3
    ALL0toMyN = 4
    All1UpToEnd = 5
    All0UpToEnd = 6
    All1 = 7
    All0 = 8
End Enum
Public Enum spiralConfinement
    Kyklikos = 0
End Enum
Public Enum sPointLocationCodes
    ON_the_line = 0
    ON_the_LEFT_side = 1
    ON_the_RIGHT_side = 2
End Enum
Public Enum StageParameterConnectionTYPE
    TIEBACKS_RAKERS = 0
    slab = 1
    [None] = 2
    strut3D = 3
    Slab3D = 4
    Slab3DTop = 5
    wale3D = 6
End Enum
Public Enum StandardMaterialCode
    cAASHTO_Concrete_Bridge_Design = 0
    cSteel_AISC = 1
End Enum
' The circular concrete section compares its steel members' SteelBeam.Type with these.
Public Enum Steel_Section_List
    Generic_SLS = 0
    Round_Bar_Solid_SLS = SteelBeam_Type_SolidPipe
    Round_Bar_Hollow_SLS = SteelBeam_Type_Pipe
End Enum
' The slab strips' pile outline compares the steel member's SteelBeam.Type with these.
Public Enum STEEL_SHAPE
    PIPE = SteelBeam_Type_Pipe
    R = SteelBeam_Type_SolidPipe ' round
End Enum
Public Enum SteelBeamSectionType
    Rectangular_Rod = SteelBeam_Type_SolidPipe ' AASHTO 9th's bar moment (types 5 and 6) names this branch solid round
End Enum
' The EC3 and LRFD 13th checks, the soldier pile shear, the strut welds and the section drawing compare
' SteelBeam.Type with these; members whose code those checks show carry it.
Public Enum SteelBeamType
    ''' <summary>
    ''' DoubleC (0), DoubleAngle (1) and C_Top (3) are literals. Five names share the beam code
    ''' (W_Standard, I_Section, IROLLED, WShape and HPShape), three share the pipe code and three
    ''' share the channel code, so a Select Case over this enum reaches only the first case listed
    ''' for each code.
    ''' </summary>
    DoubleC = 0
    DoubleAngle = 1
    SingleAngle = SteelBeam_Type_LBeam
    C_Top = 3
    W_Standard = SteelBeam_Type_Beam
    W_Plate = SteelBeam_Type_Channel ' the full bf/tf, as type 3 in AISC 360-10
    Pipe = SteelBeam_Type_Pipe
    HollowStructural = SteelBeam_Type_HS
    I_Section = SteelBeam_Type_Beam
    H_Section = SteelBeam_Type_DoubleH ' EC3 takes two webs off its shear area (A - 2 T tw)
    HS_Section = SteelBeam_Type_HS
    Pipe_Section = SteelBeam_Type_Pipe
    SheetPile = SteelBeam_Type_SheetPile
    U_Section_RvalueUsed = SteelBeam_Type_Channel
    IWELDED_SQUARE = 14
    IWELDED_IRREGULAR = 15
    IROLLED = SteelBeam_Type_Beam
    UBeams = SteelBeam_Type_Channel
    AnyRolled = 18
    WT_Section = 19
    RolledBeams = 20
    T_Section = 21
    W_Section = 22
    WShape = SteelBeam_Type_Beam
    HPShape = SteelBeam_Type_Beam
    twoWShape = SteelBeam_Type_DoubleH
    PipeShape = SteelBeam_Type_Pipe
End Enum
' An old file's flags become SteelBeam.Type through these; SteelBeamToString writes them from types 0, 3 and 1.
Public Enum SteelBeamTypeEnum
    WBeam = SteelBeam_Type_Beam
    WForm = SteelBeam_Type_Channel
    Pipe = SteelBeam_Type_Pipe
End Enum
' The steel plate lining sets its SteelBeam.Type with this.
Public Enum steelbeamTypes
    ''' <summary>
    ''' VB names ignore case, so steelbeamTypes is kept apart from SteelBeamType only by its
    ''' trailing s.
    ''' </summary>
    steelplate = SteelBeam_Type_SolidRect ' the lining plate, a tp by strip-width rectangle
End Enum
' The plug capacity compares the section's steel member (SteelBeam.Type) with these.
Public Enum steeljoistChordType
    HSS_sections = SteelBeam_Type_HS
    Unequal_legs_Angle = SteelBeam_Type_DoubleH ' an inner box bf x D, the other box shape (2, 10) of the plug factors
    Circular_HSS = SteelBeam_Type_Pipe
End Enum
Public Enum SteelMemberSection
    Compact = 0
    NonCompact = 1
    Slender = 2
End Enum
Public Enum steelProfileType
    plateI = 0
    Beam_Rectangular = 1
    ANCHOR_BAR = 2
    RolledI = 3
    PipeLarsen = 4
    LarsenPILE = 5
    RectangularTube = 6
End Enum
' AISC 360-10 (SteelSection.Sections.X) and BS 5950's shear areas compare these with SteelBeam.Type, so they
' carry its codes; Sections only qualifies the others.
Public Enum SteelSection
    Sections = 0
    RHS = SteelBeam_Type_Beam ' BS 5950 gives it the rolled I/H shear area, A - 2 bf tf + (tw + 2 r) tf
    SHS = SteelBeam_Type_DoubleH ' BS 5950 takes four flanges and two webs off (4 bf tf, 2 T tw)
    WELDED_BOX = SteelBeam_Type_Channel ' BS 5950 gives it the channel shear area, (tw + r) tf
    ''' <summary>
    ''' HS and HSS, CHS and Pipe, Channel and WELDED_BOX, and ISection and RHS each share one code,
    ''' so the names in each pair are interchangeable in any comparison with a Type.
    ''' </summary>
    HS = SteelBeam_Type_HS
    CHS = SteelBeam_Type_Pipe
    Channel = SteelBeam_Type_Channel
    Pipe = SteelBeam_Type_Pipe
    HSS = SteelBeam_Type_HS
    WT = SteelBeam_Type_LBeam ' the tee code
    ISection = SteelBeam_Type_Beam
End Enum
' AISC 360-16, HK 2021, the general shear capacities and the FHWA import compare or set SteelBeam.Type
' with these, so they carry its codes.
Public Enum SteelSectionType
    BS_CHS = SteelBeam_Type_Pipe ' circular hollow section
    W_2U_S_C = SteelBeam_Type_Beam
    W_1U_T = SteelBeam_Type_Channel ' the full bf/tf, as type 3 in AISC 360-10
    Pipe = SteelBeam_Type_Pipe
    HSS = SteelBeam_Type_HS
    HSection = SteelBeam_Type_Beam
    CSection = SteelBeam_Type_Channel
    LSection = SteelBeam_Type_LBeam
    WorBeamSection = SteelBeam_Type_Beam
    TubeRectSection = SteelBeam_Type_HS
    ChannelSection = SteelBeam_Type_Channel
    TubeRoundSection = SteelBeam_Type_Pipe
End Enum
' IS 800's combined check compares these with SteelBeam.Type; its cases name the codes (=0, =2, = 1 and 5, =3, =6).
Public Enum SteelSectionTypes
    DoubleT = SteelBeam_Type_Beam
    CompoundHSsection = SteelBeam_Type_HS
    Circle = SteelBeam_Type_Pipe
    RHS = SteelBeam_Type_SolidPipe
    Channel = SteelBeam_Type_Channel
    Angle = SteelBeam_Type_SolidRect
End Enum
' IS 800's flange class and the FHWA pipe import compare or set SteelBeam.Type with these.
Public Enum SteelType
    PIPE = SteelBeam_Type_Pipe
    Channel = SteelBeam_Type_Channel
End Enum
Public Enum StoneDistributionType
    ConstantDiameter = 0
End Enum
Public Enum STR_UnitsSystem
    ''' <summary>
    ''' International_SI_KN_M is 0, so it is what a new STR_UnitsSystem holds; International_SI_T_M
    ''' is 2.
    ''' </summary>
    International_SI_T_M = 2
    International_SI_KN_M = 0
End Enum
Public Enum Structural_Sections_Type
    Circle_Reinforced = 0
End Enum
Public Enum StrutAlignments
    A = 0
    B = 1
End Enum
Public Enum StrutType
    Pipe = 0
    RC = 1
    Spring = 2
End Enum
Public Enum StrutTypes
    STRUT = 0
    WALER = 1
End Enum
Public Enum StrutWaleConnection
    JointedWeld = 0
    matchwalers = 1
    FullWeld = 2
End Enum
Public Enum SuppElementType
    BracingLine3D = 0
End Enum
Public Enum Support_Type
    DeepFoundation = 0
End Enum
Public Enum Support_TYPE_NEW
    TIEBACK_TYPE = 0
    PILE_TYPE = 1
    STRUT_TYPE = 2
End Enum
Public Enum SupportConnectionType
    InsertionPoint_byCoordinates_GroupNumberIsConnection = 0
    InsertionPoint_NotSpecified = 1
End Enum
Public Enum SupportElementType
    Pile = 0
End Enum
Public Enum SupportingStructureType
    UserDefined = 0
End Enum
Public Enum SupportLocationCodeEnum
    TopOfWall = 0
    BottomOfWall = 1
End Enum
Public Enum SupportProperties_TYPE
    BRACED_CUT_BOX = 0
    RAKERS = 1
End Enum
Public Enum supportTypeEnum
    Strut = 0
    Cantilever = 1
End Enum
Public Enum SupportTypes
    Nailed_Wall = 0
    External_Reinforced_Soil = 1
    Reinforced_Fill_Mass = 2
    Pile = 3
    BottomAnchor = 4
    TopStrut = 5
    TieBack = 6
    KneeBrace = 7
    BottomAnchorDole = 8
    BottomAnchorDole_Prestressed = 9
End Enum
Public Enum SurchargeLoadDistributionApproach
    Vertical_Trapz_Dist_12H_Over2 = 0
    Vertical_Trapz_Dist_12H_Over1 = 1
    Vertical_Rectang_Dist_H_Over2 = 2
End Enum
Public Enum SurfaceType
    GroundSurface = 0
End Enum
Public Enum System_Type
    Helical = 0
    Nonhelical = 1
    StoneColumn = 2
End Enum
Public Enum SystemUnitType
    English = 1
End Enum
Public Enum TeklaSuperToWaleType
    UCSteelH = 0
End Enum
Public Enum ToUpdateTask
    SoilStratigraphy = 0
End Enum
Public Enum tSupport
    TIEBACK = 0
    STRUT = 1
    RAKERS = 2
    SLAB = 3
    SLAB_DS = 4
    PilecapSupport = 5
    WALES = 6
    PILE_INCLINED = 7
    TIEBACK_GEWI_DESIGN = 8
    STRUT_GEWI_DESIGN = 9
    RAKER_GEWI_DESIGN = 10
End Enum
Public Enum TunnelModelRegionTypes
    rings = 0
    arch = 1
End Enum
Public Enum TXdotPointBearing
    DotMehtod2_Tex606J = 0
    SalmanMethod2020_Tex132E = 1
    SalmanMethod2024_2 = 2
End Enum
Public Enum Type_Displacement
    Driven = 0
End Enum
Public Enum Type_HelicalPile_New
    DrivenPile = 0
    DisplacementAugerScrew = 1
    MicroPile = 2
End Enum
Public Enum UndrainedAnalyses
    [none] = 0
    Method1_InitialK = 1
    Method2_Su = 2
End Enum
Public Enum UndrainedAnalysisType
    Duncan = 0
    ODOT = 1
    TXDOT = 2
    c_Undrained = 3
    c_Su_DSS = 4
    c_Su_UU = 5
    ''' <summary>
    ''' This enum holds two numberings over 0 to 3: Duncan and DrainedOnly are 0, ODOT and
    ''' UndrainedOnly are 1, TXDOT and UndrainedByLayer are 2, and c_Undrained and DrainedUndrained
    ''' are 3. Only c_Su_DSS (4) and c_Su_UU (5) have a value of their own.
    ''' </summary>
    DrainedOnly = 0
    UndrainedOnly = 1
    UndrainedByLayer = 2
    DrainedUndrained = 3
End Enum
Public Enum UndrainedModel
    UseFR0andCU = 0
    UseFRisZeroAndCisSu = 1
    UseFRandCuWhereDrained = 2
End Enum
Public Enum UndrainedTypes
    cohesionAndFrictionAngle = 0
    onlyCohesion = 1
    allUndrained = 2
    cohesionIfUndrained = 3
    usingSuFRu = 4
End Enum
Public Enum UNIT_SYSTEM
    US_Imperial = 1
    SI_N_m = 2
    ''' <summary>
    ''' BritishGravitational is 0 and so is the default. With US_Imperial (1), SI_N_m (2) and the
    ''' member valued 3, each integer from 0 to 3 names exactly one member.
    ''' </summary>
    BritishGravitational = 0
    英制_F = 3
End Enum
Public Enum Unit_System_List
    Imperial_K = 1
End Enum
Public Enum UNITagnostic
    ENGLISH_UNITS = 1
End Enum
Public Enum UnitForceMoment
    kN_m = 2
End Enum
Public Enum UnitInd
    GC = 0
    GTS = 1
End Enum
Public Enum UnitPropertyEnum
    STRIP = 0
End Enum
Public Enum units
    ''' <summary>
    ''' metric is 2 and imperial is 1, as in the other unit enums, while MetricNmm (0), MetricKNm
    ''' (3) and MetricTonM (4) have values of their own; an unassigned units variable holds
    ''' MetricNmm.
    ''' </summary>
    metric = 2
    imperial = 1
    MetricNmm = 0
    MetricKNm = 3
    MetricTonM = 4
End Enum
Public Enum unitSistemas
    English = 1
End Enum
Public Enum UnitsSystem
    MetricIS = 2
    SI = 2
End Enum
Public Enum UnitsSystemTypes
    imperial = 1
    SI = 2
End Enum
Public Enum UnitsType
    uSI = 1
End Enum
Public Enum UnitsTypeEnum
    MetricUnits = 2
    EnglishUnits = 1
End Enum
Public Enum UnitsTypes
    Imperial = 1
End Enum
Public Enum UNITsys
    ''' <summary>
    ''' Here unitsSI is 0 and unitFPS_ksf is 1, and SInt likewise gives English 0 and SI 1. Enums
    ''' such as UnitSystemEnum use 1 for English and 2 for SI, so converting between these enums by
    ''' integer swaps or loses the system.
    ''' </summary>
    unitsSI = 0
    unitFPS_ksf = 1
End Enum
Public Enum UnitSystem
    ''' <summary>
    ''' Code 2 is the one for which ESTform_EloadomDR's Calc returns R = (10 + 0.7 DR) × 1000
    ''' unscaled; any other code rescales it. For DR 50, that gives (10 + 35) × 1000 = 45000. DR 150
    ''' is first clamped to 100, giving 80000.
    ''' </summary>
    MetricUnits = 2
    SI = 2
    ImperialUS = 1
    metric = 2
    MKS_Newton = 0
End Enum
Public Enum unitSystem__1
    Metric_tons_meters_ = 2
    tf_m_ = 0
    English_ksi = 1
End Enum
Public Enum UnitSystemEnum
    ''' <summary>
    ''' IMPERIAL, FPS and English are all 1, and METRIC and SI are both 2. BritishFPS is 0 and is
    ''' therefore the default, and Imperial_FeetPounds is the separate value 3.
    ''' </summary>
    IMPERIAL = 1
    METRIC = 2
    SI = 2
    FPS = 1
    English = 1
    BritishFPS = 0
    Imperial_FeetPounds = 3
End Enum
Public Enum UnitSystemEnumerator
    SI_N_m_C = 2
End Enum
Public Enum UnitSystemGlobal
    SI_MKS = 2
End Enum
Public Enum UnitSystemINTL
    SI = 2
End Enum
Public Enum UnitSystems
    ''' <summary>
    ''' SistemaInternacional is 0, not the 2 held by Metric, mKS and International, so it compares
    ''' unequal to those three and is what an unassigned UnitSystems holds.
    ''' </summary>
    English = 1
    Metric = 2
    mKS = 2
    International = 2
    SistemaInternacional = 0
End Enum
Public Enum UnitSystemType
    ''' <summary>
    ''' Standard is 0; English, Imperial, FPS and US are 1; SI and MKS are 2. The member UnitSystem
    ''' (3) must be written UnitSystemType.UnitSystem to keep it apart from the separate enum of
    ''' that name.
    ''' </summary>
    English = 1
    Standard = 0
    SI = 2
    UnitSystem = 3
    Imperial = 1
    FPS = 1
    Cm = 4
    MKS = 2
    US = 1
    EU = 5
End Enum
Public Enum UnitSystemTypes
    ''' <summary>
    ''' uSI is 1, the value most unit enums here give to English or Imperial, while inch_lbs_pounds
    ''' is 0. UnitsType.uSI and eUnitSystem.uSI are also 1.
    ''' </summary>
    uSI = 1
    inch_lbs_pounds = 0
End Enum
Public Enum UnitType
    ''' <summary>
    ''' N_MM is a third name for 2, alongside SI and Metric, so it compares equal to both.
    ''' </summary>
    English = 1
    SI = 2
    Metric = 2
    Imperial = 1
    N_MM = 2
End Enum
Public Enum UNITtypes
    METRIC = 2
End Enum
Public Enum UTILITY_TYPE
    HDPE = 0
    STEEL = 1
End Enum
Public Enum vb6enum_NonHelicalSectionType
    SBCircularTimber = 0
End Enum
Public Enum VB6enumCrossSectionType
    SBRectangularTimber = 0
End Enum
Public Enum VerticalGroupInteractionMode__1
    LiteratureFormula = 0
    CustomPY = 1
    POULOS = 2
End Enum
Public Enum WalerExtension
    Extend_no_limits = 0
End Enum
Public Enum WalerResultTypes
    Combined_Ratio = 0
    Ratio_Moment = 1
    Ratio_Shear = 2
End Enum
Public Enum WaleSectionType
    WaleProfile = 0
    UNIFORM = 1
    RC = 2
End Enum
Public Enum WaleSteelSectionType
    DOUBLEH = 0
End Enum
Public Enum WALL_Sec
    CIRCULAR = 0
    T = 1
    L = 2
    C = 3
    T2 = 4
    RectWall = 5
    CIRC_CONC_INSIDE_STEEL = 6
    POLY_OCTOGON = 7
    STEELSection = 8
    CIRC_RING = 9
End Enum
Public Enum WALL_TYPE
    Strip_Footing = 0
    CIPP_DIAPHRAGM_WALL = 1
    RECTANGULAR_SECTION = 2
    ROUND_SECTION = 3
    STEEL_SHEET_PILE_WALL = 4
    SOIL_MIX_WALL = 5
    contiguousBoredPile = 6
    secantPile = 7
    diaphragmWall = 8
    soldierPileLaggingWall = 9
    gravityWall = 10
    externalFEMel = 11
    externalFEMplate = 12
End Enum
Public Enum WallAnalysisMode
    UniformlyLoadedBeams = 0
    ContinuousBeamOnElasticSupports = 1
    ContinuousBeamOnInelasticSupports = 2
    CustomBeamAnalysis = 3
    PlaneSolution = 4
End Enum
Public Enum WallBAseAnalysis
    Tieback = 0
    TwoSpan = 1
    ThreeSpanCantileverBeam = 2
    CantileverWall = 3
    PileBearing = 4
End Enum
Public Enum WallCat
    DiaphragmWallSection = 0
End Enum
Public Enum WallFootingTypes
    CAP_Block = 0
End Enum
Public Enum WallGeneralType
    Grillage = 0
End Enum
Public Enum WallGroupType
    Section_beam = 0
    Supported_Slab = 1
End Enum
Public Enum WallSectionTypes
    Steel_beam = 0
    RC_section = 1
End Enum
Public Enum WallSID
    DriveSide = 0
    BothSides = 1
    ResistSide = 2
End Enum
Public Enum WALLtype
    Rtwall = 0
End Enum
Public Enum WallTypeClassEnum
    WellPointSoldierPile = 0
    SquareTimberSoldierPile = 1
    CombinedSheet_Pipe = 2
End Enum
Public Enum WallTypeEnum
    ''' <summary>
    ''' SheetPileWall (1) and SheetPile (13), DiaphragmWall (4) and Diaphragm (19), and
    ''' SoldierPileWall (0) and Soldier_Piles (15) are distinct members, so a check for one member
    ''' of a pair misses the other.
    ''' </summary>
    SoldierPileWall = 0
    SheetPileWall = 1
    SecantPileWall = 2
    TangentPileWall = 3
    DiaphragmWall = 4
    SPTC_Wall = 5
    CombinedStell_Wall = 6
    SteelBoxSheetPileWall = 7
    SteelCellularSheetPileWall = 8
    VinylSheetPileWall = 9
    CorrugatedSheetPileWall = 10
    Pile_H_and_Lagging = 11
    Pile_C_and_Lagging = 12
    SheetPile = 13
    Pile_WequivSheet = 14
    Soldier_Piles = 15
    Pipe_Piles = 16
    CombinedPileWall = 17
    Hybrid = 18
    Diaphragm = 19
End Enum
Public Enum WallTypeList
    CipBoredPile_Secant_Cased = 0
    CipBoredPile_Secant_Plain = 1
    CipBoredPile_Tangent = 2
    SoldierPileAnLagging = 3
    SPTC = 4
End Enum
Public Enum WallTypes
    ''' <summary>
    ''' VB names ignore case, so DiaphragmWall (6) and DIAPHRAGM_WALL (11) can coexist only because
    ''' of the underscore; they remain two values, and testing one does not catch the other.
    ''' </summary>
    Slab = 0
    SoldierPile = 1
    SecantPiles = 2
    SheetPile = 3
    SecantPileWall = 4
    TangentPileWall = 5
    DiaphragmWall = 6
    SoldierPileTremieConcrete = 7
    [Custom] = 8
    Corrugated = 9
    Compound = 10
    DIAPHRAGM_WALL = 11
    Hoop_Towers = 12
End Enum
Public Enum Water_Mode
    Horizontal = 0
End Enum
Public Enum WaterMode
    NoWater = 0
    PerWallInterpolate = 1
    PerWallAdjust2 = 2
End Enum
Public Enum WaterModes
    Hydrostatic = 0
    SimpleFlow = 1
    FlowNet = 2
    WaterUser = 3
End Enum
Public Enum WaterType
    ExcavationLining = 0
End Enum
Public Enum WaveDesignMethod
    [NONE] = 0
    PrantlTable = 1
End Enum
Public Enum WaveDesignMethods
    ''' <summary>
    ''' Unlike WaveDesignMethod, which names 0 as [NONE], WaveDesignMethods has no zero member, so
    ''' an unassigned variable holds 0. Enum.IsDefined reports False for it and ToString returns
    ''' "0". The named values are 1 and 6 to 12, declared out of order.
    ''' </summary>
    PROVERBS_METHOD = 9
    SainFlou = 1
    GODA_METHOD = 6
    GODA_METHOD_MODIFIED = 7
    ALLSOP = 8
    CUOMO_IMPACT = 10
    ASCE7 = 11
    ASCE7_22_Addendum = 12
End Enum
Public Enum WeldTypes
    e70xx = 0
    eQ = 1
End Enum
Public Enum WSECtype
    DIAPHRAGM = 0
End Enum
Public Enum WSType
    Beam = 0
    Slab = 1
End Enum
Public Enum wType
    ''' <summary>
    ''' The five wall kinds run 0 to 4 with no aliases, so CantiveleredSoldierPile, at 0, is the
    ''' default of a new wType.
    ''' </summary>
    CantiveleredSoldierPile = 0
    SoldierPileAndLagging = 1
    SecantWall = 2
    DiaphramWallRC = 3
    PTS = 4
End Enum
