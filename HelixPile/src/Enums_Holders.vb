' Enumerations, and the modules and classes that hold them.
Public Module [Enum]
    Public Enum VibDrivMethod
        ACP = 0
        Bored = 1
        Jack = 2
        Micropiles_and_Mini = 3
        Driven_and_Vib_Hammer = 4
        Vibrated = 5
    End Enum
End Module
''' <summary>
''' enumWallSection is also declared in module Enums. Visual Basic lets module members be used
''' without the module name, so an unqualified enumWallSection is ambiguous. Code must write
''' BaseConcreteWall.enumWallSection or Enums.enumWallSection.
''' </summary>
Public Module BaseConcreteWall
    Public Enum enumWallSection
        GabionWall = 0
    End Enum
End Module
Public Module BeamColumnCalc
    Public Enum ConcreteBeamSectionType
        ''' <summary>
        ''' No member has the value 0. A field of this type that is never assigned holds 0, which
        ''' matches no name here, since TSection is 1.
        ''' </summary>
        TSection = 1 ' ConcSection_Type_T_beam
    End Enum
End Module
Public Module ConcretePrestress
    ''' <summary>
    ''' NonPrestress is 0, so a value that was never set reads as no prestress;
    ''' SectionLib.ConcretePrestressType likewise gives 0 to None.
    ''' </summary>
    Public Enum enumPrestressType
        NonPrestress = 0
        PreTension = 1
        PostTension = 2
    End Enum
End Module
Public Module ConsoleEnums
    Public Enum BoringObjectType
        test_sample = 0
        sample = 1
    End Enum
    ''' <summary>
    ''' Right is 0, so an alignment that was never set reads as Right, not Left. Centre sits between
    ''' them at 1.
    ''' </summary>
    Public Enum HorizontalAligment
        Right = 0
        Centre = 1
        Left = 2
    End Enum
    Public Enum ItemObjType
        LabReport = 0
        DensityUnit = 1
        BoringObject = 2
        BoringName = 3
        SampleDepth = 4
        DepthUnit = 5
        FdnDesignInpForceStab = 6
        KpaUnit = 7
    End Enum
    Public Enum LabReport
        Cons_SaturationRatio_Final = 0
        Cons_ComprresionRatio = 1
        CONS_InitialDryDensity = 2
        CONS_FinalDryDensity = 3
        Cons_ReComprresionRatio = 4
        SpecificGravity = 5
        SampleDiameter = 6
    End Enum
    Public Enum SampleColumn
        LL = 0
        PL = 1
        PI = 2
        Description = 3
    End Enum
    Public Enum SubIDFdnDesignInpForceStab
        WaterLevel = 0
        GroundUnitWeight = 1
        PhiDegree = 2
        BackBreakAngle = 3
        BackfillUnitWeight = 4
        VoidRatio = 5
    End Enum
End Module
Public Module constructs
    Public Class BoreholeLogGraphicGlobalSettings
        Public Class Enums
            Public Enum BLTgraphMarkerStleTriaxialEps
                Circle = 0
                UpperTriangle = 1
                Star5 = 2
                HorizontalLine = 3
            End Enum
            ' Values follow MOD_BoreholeLog.DrawGraphColumn: type 2 plots sample readings (subtypes 3 NSPT,
            ' 7 TCR, 9 RQD), type 4 with subtype 18 overlays the Atterberg (PL/MC/LL) tests.
            Public Enum BLTgraphSubTypeIndexProperty
                ''' <summary>
                ''' PercentFines (1) is declared after PLMCLL (18), but Enum.GetValues sorts by
                ''' value, so a loop over the members meets PercentFines first.
                ''' </summary>
                PLMCLL = 18
                PercentFines = 1
            End Enum
            Public Enum BLTgraphSubTypeRockCore
                ''' <summary>
                ''' Here too, listing the members by value puts TCR (7) before RQD (9), the reverse
                ''' of the declaration order.
                ''' </summary>
                RQD = 9
                TCR = 7
            End Enum
            Public Enum BLTgraphSubTypeSampleData
                NSPT = 3
            End Enum
            ''' <summary>
            ''' No member is 0, so an unassigned field of this type names no graph type.
            ''' </summary>
            Public Enum BLTgraphType
                SampleData = 2
                IndexProperty = 4
                ''' <summary>
                ''' RockCore takes SampleData's value 2, so the two are equal at run time.
                ''' Comparisons cannot separate them, and ToString or Enum.GetName on 2 gives only
                ''' one of the names. The subtype, NSPT 3 against TCR 7 or RQD 9, is what tells them
                ''' apart.
                ''' </summary>
                RockCore = SampleData
            End Enum
            Public Enum ColumnType
                ParentContainer = 0
            End Enum
            Public Enum VerticalAlignment
                Center = 0
            End Enum
        End Class
    End Class
    ''' <summary>
    ''' The unit codes agree across the enums here. 2 is SI in ProjectUnitSystem, eUnitSystem and
    ''' UnitsType, and 1 is English/US in ENUM_UnitSystem, eUnitSystem and UnitType, so one stored
    ''' integer casts consistently to any of them. None of these enums has a 0 member.
    ''' </summary>
    Public Enum ProjectUnitSystem
        SI = 2
    End Enum
End Module
Public Module DeepEx
    Public Enum eHelicalPileType1
        ''' <summary>
        ''' Helical is 0 here but 1 in Pile_1.FoundationType, so a stored value cannot be cast from
        ''' one enum to the other.
        ''' </summary>
        Helical = 0
    End Enum
    Public Enum UndrainedAnalysisMethod
        Alpha = 0
        Phi_Equals_Zero = 1
        Undrained_Vars = 2
        Drained_PLUS_Undrained_Vars = 3
    End Enum
End Module
Public Module DeepException
    Public Enum ENUM_UnitSystem
        English = 1
    End Enum
End Module
Public Module DeepSoilBase
    ' The helical wizard sets its pipe's SteelBeam.Type with this.
    Public Enum SectionType
        ''' <summary>
        ''' The member takes the value of the constant SteelBeam_Type_Pipe, so casting
        ''' SteelBeam.Type to this enum compares against the same code as
        ''' Enums.enumSteelProfileType.Pipe. SectionType is also declared in MOD_GLOBALCONSTANTS,
        ''' MOD_SectionProperties and, because Visual Basic ignores case, MOD_StructuralSections, so
        ''' every reference needs its module prefix.
        ''' </summary>
        PipeSection = SteelBeam_Type_Pipe
    End Enum
End Module
Public Module Definitions
    Public Enum PILETYPE_GEOTECH
        COM = 0
    End Enum
End Module
Public Module Enumerations
    Public Enum CLV_TunnelShapeType
        Circular = 0
    End Enum
    Public Enum CLV_UtilityLineReferencePoint
        ByBottomMiddlePoint = 0
        ByBottomLeft = 1
    End Enum
End Module
Public Module Enums
    ' The walls and the composite pile widths compare SteelBeam.Type with these; Pipe and Round carry its codes.
    Public Enum enumSteelProfileType
        UKB_Kilcote_pos = 0
        UKB_Lokalt_kilopos = 1
        Square_cut_pos = 2
        ''' <summary>
        ''' Pipe and Round do not carry on from 0 to 2 but take their values from the SteelBeam_Type
        ''' constants. Those constants must be compile-time integral constants for this declaration
        ''' to build.
        ''' </summary>
        Pipe = SteelBeam_Type_Pipe
        Round = SteelBeam_Type_SolidPipe
    End Enum
    Public Enum enumWallSection
        LiningWall = 0
    End Enum
    ''' <summary>
    ''' Values run 0 to 12 without gaps. MOD_IO declares another enumWallType in which 1 means
    ''' CIP_Pier rather than Sheet_Pile, so the module qualifier decides what a stored 1 means.
    ''' </summary>
    Public Enum enumWallType
        Soldier_Pile = 0
        Sheet_Pile = 1
        Secant = 2
        Tangent = 3
        Diaphragm = 4
        SPTC = 5
        CustomEI = 6
        Combined_Sheet_Pile = 7
        BoxSheet_Pile = 8
        TimberSheetPile = 9
        VinylSheetPile = 10
        CorrugatedSheetPile = 11
        RTWall = 12
    End Enum
    ''' <summary>
    ''' Slab through SoilReinforcement run 0 to 11 without gaps.
    ''' MOD_StructureTypes.General_Support_Type gives Raker 0 and Tieback 1, while Raker is 3 here,
    ''' so converting between the two must go by name, not by casting the integer.
    ''' </summary>
    Public Enum eSupport
        Slab = 0
        Tieback = 1
        Strut = 2
        Raker = 3
        FloorSlab = 4
        Fixed = 5
        Spring = 6
        Waler = 7
        AnchoredHeadPile = 8
        SoilNail = 9
        GroundAnchor = 10
        SoilReinforcement = 11
    End Enum
End Module
Public Module ExcavationSection
    Public Enum CrossSectionRegular
        Irregular = 0
    End Enum
End Module
Public Module FloodSettingStruct
    Public Enum RiverWaterLevelMode
        UseSTAGE_WATER_ELEVATIONS = 0
        UseLOAD_CALCULATOR_TO_CALCULATE_WSEL = 1
        ASCE7_LEVEL_ON_LANDWARD_SIDE_OF_MODELED_WALL = 2
        ASCE7_LEVEL_ON_STREAM_SIDE_OF_MODELED_WALL = 3
    End Enum
    Public Enum TypeOfLoadCalculation
        ASCE24_LoadCalculator = 0
    End Enum
End Module
Public Module Global_ENVIRON
    Public Enum enumInputCommands
        BEARING_CAPACITY_SOIL_RES_MULT_OPT = 0
    End Enum
End Module
Public Module MathTypes
    Public Enum FRcalc
        FR_KPBOTH = 0
        FR_SUNDE = 1
        FR_ZSOIL = 2
        FR_USERDEFINED = 3
        FR_BRINCHHANSEN = 4
        FR_RANKINE = 5
        FR_GENERAL1 = 6
    End Enum
    Public Enum NE_Flag_Type
        NE_FLAG_NO_NO = 0
        NE_FLAG_uu = 1
        NE_FLAG_dr = 2
        NE_FLAG_dr2rho = 3
        NE_FLAG_U1_U2 = 4
    End Enum
End Module
Public Module mnu
    ''' <summary>
    ''' Members run 0 to 65 without gaps, 66 in all, so any value passes a range check of 0 to 65
    ''' and can index a 66-slot array.
    ''' </summary>
    Public Enum MnuEngChoice
        CBI = 0
        Rowe = 1
        KranzT1T2 = 2
        CustomLEM = 3
        PlaneBeamSTROUT = 4
        UseKaC = 5
        UseKpC = 6
        DBL = 7
        ''' <summary>
        ''' The brackets escape the name so it is read as an identifier, as with [Auto] below and
        ''' the [None] members elsewhere. Code still refers to it as MnuEngChoice.CUSTOM.
        ''' </summary>
        [CUSTOM] = 8
        RANKINE_EPD = 9
        RATIONAL_EPD = 10
        COULOMB_EPD = 11
        LOG_SPIRAL_EPD = 12
        PASSIVE_WEDGE_EPD = 13
        Rational_Gam = 14
        Rational_Lambda = 15
        [Auto] = 16
        RESIST_ESP_FRICTION_ANGLE_OPTION = 17
        COULOMB_EPP = 18
        PASSIVE_WEDGE = 19
        RANKINE_EPP = 20
        LOG_SPIRAL_EPP = 21
        Rational_Lambda_RES = 22
        Rational_Gam_RES = 23
        RESIST_AS_CONSIDER_ARCHING = 24
        RESIST_AS_ROWE = 25
        Drive_3D = 26
        Passive_3D = 27
        RESIST_ESP_UNDRAIND_STRENGTH_OPTION = 28
        Ramp_to_DekaBON = 29
        WATER_hw_FromFN = 30
        WATER_hw_MULTI_POINTS_MN = 31
        WATER_hw_CONSTANT = 32
        WATER_hw_LAMBDA = 33
        WATER_hw_DELTA = 34
        WATER_hw_CUBIC = 35
        UseNetWaterForceMethod = 36
        Ustar_From_fx = 37
        Mononobe_Okabe_To_Rock = 38
        CALTRANS = 39
        DRIVE_EPP_TRANSITIONAL_EPD_RIGID = 40
        UseRTsoilRESM = 41
        ModelLaggingBetweenWaler = 42
        EarthquakeCalculate = 43
        AnalyzeSlopeStability = 44
        UseAutoRedesign = 45
        TOE_LEVEL = 46
        TOE_PARTIAL_COND = 47
        RELAX_RESIST_Kp_FULL_MOVEMENT = 48
        RELAX_RESIST_Kp_PARTIAL_MOVEMENT = 49
        USE_PREDEFINED_SOIL_TBS = 50
        UserStrutTieBackEquation = 51
        WallBeam_CBI = 52
        WallBeam_Rowe = 53
        WallBeam_KranzT1T2 = 54
        WallBeam_Custom = 55
        UseToeFSinCalculations = 56
        COST = 57
        USE_AUTOSCHEDULE = 58
        Duncan_ANALYSIS = 59
        TXDOT_ANALYSIS = 60
        ODOT_ANALYSIS = 61
        UseWedgeOptimization = 62
        SetZexc_to_Z = 63
        UseSkinFriction = 64
        AnalyzeForSlope = 65
    End Enum
End Module
Public Module MOD_Analysis
    Public Enum SectionModelTypeEnum
        Plane = 0
    End Enum
End Module
' A class, not a module: the code always names these as MOD_ENUMS.*, and as module members
' WallTypeClasses would clash with the MOD_WallTypeClass.WallTypeClasses array.
Public NotInheritable Class MOD_ENUMS
    Public Enum ResultsToDraw
        WL_CONN_RESULTS = 0
    End Enum
    Public Enum SupportConnection
        supportToSlabBottom = 0
        supportToStrutTop = 1
    End Enum
    Public Enum WaleExtensionType
        REtreat = 0
    End Enum
    Public Enum WallTypeClasses
        ''' <summary>
        ''' TimberWall takes its value from WallTypeClass.Type_SheetTimber, so a value from that
        ''' source compares equal to it once cast to this enum.
        ''' </summary>
        TimberWall = WallTypeClass.Type_SheetTimber
    End Enum
End Class
Public Module MOD_General_Tab
    Public Enum eUnitSystem
        ''' <summary>
        ''' No member is 0. SI_UNITS is declared first, but US_UNITS has the lower value, so
        ''' Enum.GetValues yields US_UNITS first.
        ''' </summary>
        SI_UNITS = 2
        US_UNITS = 1
    End Enum
End Module
Public Module MOD_GLOBALCONSTANTS
    Public Enum SectionType
        Circular = 0
    End Enum
End Module
Public Module MOD_GLOBALS
    Public Enum SIDE_ENUM
        Zero = 0
    End Enum
End Module
Public Module MOD_HydraulicComponents
    Public Enum sHydraulicComponentTypes
        Dead = 0
        out = 1
        inn = 2
    End Enum
End Module
Public Module MOD_IO
    ''' <summary>
    ''' CIP_Pier shares the value 1 with Enums.enumWallType.Sheet_Pile. A value read as one enum and
    ''' cast to the other silently changes meaning.
    ''' </summary>
    Public Enum enumWallType
        WallTypes = 0
        CIP_Pier = 1
    End Enum
End Module
Public Module MOD_NON_HELICAL_ELEMENT
    Public Enum NON_HELICAL_TYPE
        STEEL_USER = 0
        STEEL_AISC = 1
    End Enum
End Module
Public Module MOD_ReadDeepEx
    ''' <summary>
    ''' Values run 0 to 17 without gaps. STANDARD is 0, so it is what an unassigned field holds.
    ''' </summary>
    Public Enum enumStdStressMethod
        STANDARD = 0
        CLA = 1
        ENGLISH = 2
        SCHMITZ = 3
        CASagrande_LATERAL_STRESS = 4
        OBERHOLTZER_ET_AL = 5
        SCHMITZ_ET_AL = 6
        CCCC_SIG_I = 7
        Elastic_m_0 = 8
        Elastic_m_05 = 9
        Elastic_m_1 = 10
        Elastic_m_2 = 11
        Elastic_m_3 = 12
        BalancedEarthSoftRock_m_1 = 13
        BalancedEarthSoftRock_m_0 = 14
        BalancedEarthSoftRock_m_halfway = 15
        STRATEGIC_HIGHWAY_RESEARCH_PROGRAM = 16
        ACECONWall_Delta = 17
    End Enum
End Module
Public Module MOD_SectionProperties
    Public Enum SectionType
        uniform = 0
    End Enum
End Module
Public Module MOD_StructuralSections
    Public Enum sectionType
        simpleRectangular = 0
    End Enum
End Module
Public Module MOD_StructureTypes
    Public Enum General_Support_Type
        Raker = 0
        Tieback = 1
    End Enum
End Module
Public Module MOD_SupportsQuickAccess
    Public Enum iENUM_ToeFS_CALC_TYPE
        Simple = 0
    End Enum
End Module
Public Module MOD_TunnelSegment
    Public Enum Type_of_Lining
        conc = 0
        RFgfrp = 1
        steel_beams = 2
        steelribs = 3
        SPRAYEDconc = 4
    End Enum
End Module
Public Module MOD_VELRETRA
    ' IS 800's flange class compares SteelBeam.Type with this (the channel C/T).
    Public Enum MyProfileType
        ''' <summary>
        ''' UNP takes the constant SteelBeam_Type_Channel, so it compares directly with a cast
        ''' SteelBeam.Type.
        ''' </summary>
        UNP = SteelBeam_Type_Channel
    End Enum
End Module
Public Module MOD_Wall3D
    Public Enum Wall3DTYPES
        DIAPH = 0
        PILE = 1
    End Enum
End Module
Public Module MODcalc
    Public Enum eUnDrainType
        ''' <summary>
        ''' Both lies between Drained and Undrained numerically. A range test such as value &gt;
        ''' Drained therefore takes in Both, Undrained and Long_TermCU together.
        ''' </summary>
        Drained = 0
        Both = 1
        Undrained = 2
        Long_TermCU = 3
    End Enum
End Module
Public Module MODGlobal
    Public Enum UnitsType
        Metric = 2
    End Enum
End Module
Public Module MODsettings
    Public Enum UnitType
        USCS = 1
    End Enum
End Module
Public Module MODsupportsQuickAccess
    ''' <summary>
    ''' AtTopBrace, not None, is 0, so an unassigned option means AtTopBrace. None has to be set
    ''' explicitly, as 1.
    ''' </summary>
    Public Enum iENUM_Wall_FS_ROT_WALL_CAPACITY_OPTION
        AtTopBrace = 0
        [None] = 1
        UserDefined = 2
    End Enum
End Module
Public Module OptionsBMcrossSection
    ' The retaining wall pier compares a strut's SteelBeam.Type with this.
    Public Enum TypeSection
        ''' <summary>
        ''' RectTubular takes the constant SteelBeam_Type_HS, so a strut's type code compares with
        ''' it after a cast.
        ''' </summary>
        RectTubular = SteelBeam_Type_HS
    End Enum
End Module
Public Module Pile_1
    Public Enum FoundationType
        Generic = 0
        Helical = 1
    End Enum
End Module
Public Module RestrainedFamily
    ''' <summary>
    ''' The numbering differs from VibDrivMethod, where Micropiles_and_Mini is 3 while Micropile is
    ''' 4 here. Mapping between the two has to go by name.
    ''' </summary>
    Public Enum InstallationMethod
        DrilledShaft = 0
        DrilledShaftPipeLined = 1
        DrivenPile = 2
        AugerCastPile = 3
        Micropile = 4
        CFA_Grout_Intruded_FullDisp_Auger_Pile = 5
        Drilled_and_Grouted_replacement = 6
        CIDH_Cast_In_Drilled_hole = 7
    End Enum
End Module
Public Module SectionLib
    Public Enum ConcretePrestressType
        [None] = 0
    End Enum
End Module
Public Module settings_support
    Public Enum eREFERENCETYPE
        Tieback = 0
        Strut = 1
    End Enum
End Module
Public Module SlopeStabilityParameters
    Public Enum SoilAndSlopeCodeCase
        General = 0
    End Enum
End Module
Public Module SoilProp
    ''' <summary>
    ''' clay is 0, so a soil class that was never assigned reads as clay.
    ''' </summary>
    Public Enum SoilClassChoices
        clay = 0
        rock = 1
        otherCohesive = 2
    End Enum
End Module
Public Module Soils
    Public Enum BearingCapacityFormulation
        VoidBase = 0
    End Enum
    ''' <summary>
    ''' Clay is 0 and is what an unassigned soil type holds. General comes last at 4, and the values
    ''' have no gaps.
    ''' </summary>
    Public Enum soiltype
        Clay = 0
        Fill = 1
        Sand = 2
        Silt = 3
        General = 4
    End Enum
End Module
Public Module Stability
    ''' <summary>
    ''' Auto is 0, so the mode stays automatic until UserDefined (1) is set.
    ''' </summary>
    Public Enum AutobooleanMode
        [Auto] = 0
        UserDefined = 1
    End Enum
End Module
Public Module SteelSections
    Public Enum HeadType
        WBEAM = 0
    End Enum
End Module
