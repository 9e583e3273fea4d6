' Enumerations, and the modules and classes that hold them.
Namespace CalnotoCad
    ''' <summary>
    ''' Declared in namespace CalnotoCad rather than in a module, so code outside that namespace
    ''' must qualify it. cm is 0, which is the value a new field of this type starts with.
    ''' </summary>
    Public Enum unitSets
        cm = 0
        inch = 1
    End Enum
End Namespace
Partial Class LiningSection
    ''' <summary>
    ''' Declared in the LiningSection class itself, so other code writes LiningSection.LiningType.
    ''' Its only member, steelplate, is 0, which is also the default.
    ''' </summary>
    Public Enum LiningType
        steelplate = 0
    End Enum
End Class
Partial Module MOD_3D_Project
    ''' <summary>
    ''' Numbered 0 to 5 with no gaps. Converting a stored Integer to an enum in VB does not check
    ''' membership, so a value such as 6 converts without error and matches no member.
    ''' </summary>
    Public Enum enumSHAPEtype
        RECTANGLE = 0
        CIRCLE = 1
        TRIANGULAR = 2
        HEXAGONAL = 3
        OCTAGONAL = 4
        USERDEF = 5
    End Enum
    ''' <summary>
    ''' HelicalPlate is 0, so a Section3DTypes field that is never assigned reads as HelicalPlate.
    ''' </summary>
    Public Enum Section3DTypes
        HelicalPlate = 0
        ConcreteSection = 1
    End Enum
End Module
Partial Module MOD_BoreholeSample
    Partial Class BoreHoleSample
        ''' <summary>
        ''' Values run from 0 to 9 in declaration order, so [Enum].GetValues, which sorts by value,
        ''' lists the members in the same order they are written.
        ''' </summary>
        Public Enum SamplerType
            SPT = 0
            SpragueHenwood = 1
            ThinWall = 2
            Piston = 3
            Vacuum = 4
            BlockSample = 5
            CoreSample = 6
            ButtonSample = 7
            HandAuger = 8
            DriveBarrel = 9
        End Enum
    End Class
End Module
Partial Module MOD_ConcreteElements
    Partial Class ConcreteElement
        ''' <summary>
        ''' Beam is 0, so a new ConcreteElement.ElementType field reads as Beam until it is set.
        ''' </summary>
        Public Enum ElementType
            Beam = 0
            Column = 1
        End Enum
    End Class
End Module
Partial Module MOD_ConcreteSections
    Partial Class ConcreteSection
        Public Enum Concrete_pile_type
            GT = 0
        End Enum
        ''' <summary>
        ''' Nested in ConcreteSection, so inside that class the bare name ConcreteSectionType means
        ''' this enum. There 0 is CIRCULAR, whereas in the module-level ConcreteSectionType below, 0
        ''' is _RuptureBarrier.
        ''' </summary>
        Public Enum ConcreteSectionType
            CIRCULAR = 0
            CIRCULAR_tube = 1
            STAR = 2
            rectangle = 3
            TEE = 4
            RECTANGULAR_tube = 5
            INVERTED_TEE = 6
            None_Concrete = 7
            Tbeam = 8
            Lbeam = 9
            DoubleT = 10
            DoubleL = 11
        End Enum
        Public Enum EN_Section_Type
            ReCUSTOM = 0
            ReCIRCULAR = 1
        End Enum
        Public Enum enSectionType
            HPile = 0
            LGSdrilled = 1
        End Enum
        Public Enum enSteelBeam
            W = 0
        End Enum
        ''' <summary>
        ''' NONE is 0, so a field of this type that is never set reads as no prestress.
        ''' </summary>
        Public Enum enumPrestress
            [NONE] = 0
            post_tensioned = 1
            pre_tensioned = 2
        End Enum
        Public Enum enumPrestressMat
            Strand = 0
            armonico = 1
            barra = 2
        End Enum
        ''' <summary>
        ''' VB names ignore case, so inside ConcreteSection both enumSectionType and EnumSectionType
        ''' mean this enum, where 0 is T1_COLUMN. The module's enum, where 0 is Circular, must be
        ''' written MOD_ConcreteSections.EnumSectionType.
        ''' </summary>
        Public Enum enumSectionType
            T1_COLUMN = 0
        End Enum
        Public Enum rbPosition
            All = 0
        End Enum
        ''' <summary>
        ''' 2 is CAISSON here, but Tbeam in ModMain.SectionType. A number therefore does not carry
        ''' the same meaning between the two enums.
        ''' </summary>
        Public Enum SectionType
            Rectangular = 0
            TimberCircular = 1
            CAISSON = 2
        End Enum
    End Class
    ''' <summary>
    ''' MOD_ConcreteSections and ModMain each declare a module-level ConcreteSectionType, and module
    ''' members are reached without qualification. Code outside ConcreteSection that uses the bare
    ''' name is therefore ambiguous and must prefix the module name.
    ''' </summary>
    Public Enum ConcreteSectionType
        _RuptureBarrier = 0
    End Enum
    Public Enum eConcreteSection
        SQUARESTEELCASING = 0
    End Enum
    Public Enum EnumSectionType
        Circular = 0
    End Enum
    ' The ConcreteSection.Type codes; 9 is the steel section (Section_Type_Steel).
    Public Enum SecType
        ''' <summary>
        ''' Every member except VariableThicknessCircularPipe takes its value from a ConcreteSection
        ''' constant, which must be a Const to serve as an enum value. Renumbering one of those
        ''' constants renumbers the member too. MOD_SteelBeams also declares a module-level SecType,
        ''' so this enum must be written MOD_ConcreteSections.SecType.
        ''' </summary>
        CircularConcrete = ConcreteSection.Section_Type_Circular
        RectangularConcrete = ConcreteSection.Section_Type_Rectangular
        CircularhollowConcrete = ConcreteSection.Section_Type_CircularHollow
        OctagonalConcrete = ConcreteSection.Section_Type_Octagon
        VariableThicknessCircularPipe = 9
        Timber = ConcreteSection.Section_Type_Timber
    End Enum
End Module
Partial Module MOD_DesignSectionTagManager
    Partial Class DesignSectionTagManager
        ''' <summary>
        ''' Support is 0, so an unset ItemTypes field reads as Support.
        ''' </summary>
        Public Enum ItemTypes
            Support = 0
            SupportElement = 1
            SoilRegion = 2
        End Enum
    End Class
End Module
Partial Module MOD_ExtrudedStructure
    Partial Class MeshTriangle
        ''' <summary>
        ''' Base is 0, the default for a new MeshTriangle.eMeshTriangleType field.
        ''' </summary>
        Public Enum eMeshTriangleType
            Base = 0
            Wall = 1
        End Enum
        Public Enum TriangleTypeENUM
            Planar = 0
        End Enum
    End Class
End Module
Partial Module MOD_Footings
    ''' <summary>
    ''' singleLoad is 0, so eElementLoadingMode starts as singleLoad.
    ''' </summary>
    Public Enum eElementLoadingMode
        singleLoad = 0
        multipleLoads = 1
    End Enum
    ' Values are those of Footing.Shape_*, which Footing.Shape holds.
    Public Enum FootingShape
        Circular = Footing.Shape_CIRC
        Hexagonal = Footing.Shape_HEX
        Octagonal = Footing.Shape_OCT
        Rectangular = Footing.Shape_Rect
        Triangular = Footing.Shape_TRIANGLE
        User = Footing.Shape_USER
        ''' <summary>
        ''' Rectangle shares Footing.Shape_Rect with Rectangular, and Triangle shares Shape_TRIANGLE
        ''' with Triangular. Either name compares equal to the same Footing.Shape value. ToString on
        ''' such a value may return either name, so text written from it should not be matched by
        ''' name.
        ''' </summary>
        Rectangle = Footing.Shape_Rect
        Triangle = Footing.Shape_TRIANGLE
    End Enum
    Public Enum FoundationLoadMode
        PIER_LOADS = 0
    End Enum
End Module
Partial Module MOD_GeotechTest
    Partial Class GeotechTest
        ''' <summary>
        ''' Members run from 0 to 9 with no gaps: the gradation members first, then PI at 8 and LL
        ''' at 9.
        ''' </summary>
        Public Enum IndexDictionary
            Silt = 0
            Clay = 1
            CoarseGravel = 2
            FineGravel = 3
            CoarseSand = 4
            MediumSand = 5
            FineSand = 6
            Fines = 7
            PI = 8
            LL = 9
        End Enum
        ''' <summary>
        ''' PlasticityIndex_7 is 0, so it is the default member.
        ''' </summary>
        Public Enum TestValueType
            PlasticityIndex_7 = 0
            OCR_14 = 1
        End Enum
    End Class
End Module
Partial Module MOD_Helical
    ''' <summary>
    ''' DrivenPileSingleInstallation is 0, so an unset install method reads as it rather than as
    ''' Driven, which is 2.
    ''' </summary>
    Public Enum PileInstallMethod
        DrivenPileSingleInstallation = 0
        Drilled = 1
        Driven = 2
        DrilledInDisp = 3
    End Enum
    ''' <summary>
    ''' Circular is 0 here, but 0 is RECTANGLE in enumSHAPEtype. Shape numbers do not mean the same
    ''' shape across these enums.
    ''' </summary>
    Public Enum ShapeOfPlate
        Circular = 0
        Boot = 1
        Trapezoidal = 2
        Rectangular = 3
    End Enum
End Module
Partial Module MOD_HelicalPileAnalysisSettings
    ''' <summary>
    ''' The only member is -1, so a field of this type left at its default holds 0. That value has
    ''' no name here and is not NO_PROFILE.
    ''' </summary>
    Public Enum TorqueFactorProfileType
        NO_PROFILE = -1 ' no torque profile: TorqueFactorProfile >= 0 selects one
    End Enum
End Module
Partial Module MOD_ImportCPT
    Partial Class CPTlog
        ''' <summary>
        ''' Values are not in declaration order. [Enum].GetValues sorts by value and yields
        ''' SI_N_m_MPa_C_kN (0), FPS_Lbf_ft_ksf_F_kip (1), SI_N_m_kPa_C_kN (2), SI_N_mm_MPa_C (3)
        ''' and FPS_Lbf_ft_psf_F_lb (4). The default is SI_N_m_MPa_C_kN, not the first declared
        ''' member.
        ''' </summary>
        Public Enum SI
            SI_N_m_kPa_C_kN = 2
            SI_N_m_MPa_C_kN = 0
            SI_N_mm_MPa_C = 3
            FPS_Lbf_ft_ksf_F_kip = 1
            FPS_Lbf_ft_psf_F_lb = 4
        End Enum
    End Class
End Module
Partial Module MOD_ImportDingo
    Partial Class SoilProperties
        Public Enum enumRockType
            Limestone = 0
            SHALE = 1
            sandstone = 2
            CoastalPlainChalk = 3
        End Enum
        ''' <summary>
        ''' Clay is 0 here, while in Soil.enumSoilType the only member is ROCK at 5. The two enums
        ''' share a name but not their numbering.
        ''' </summary>
        Public Enum enumSoilType
            Clay = 0
            sand = 1
            Silt = 2
        End Enum
    End Class
End Module
Partial Module MOD_LoadGroup
    Partial Class BasicLoad
        Public Enum EnumLoadType
            force = 0
        End Enum
    End Class
End Module
Partial Module MOD_LoadTest
    Partial Class LoadTest
        ''' <summary>
        ''' LoadType_FLAG and LoadTypeFlag are separate enums in LoadTest: 0 is STANDARD in the
        ''' first and AxialCompression in the second.
        ''' </summary>
        Public Enum LoadType_FLAG
            STANDARD = 0
            CAPWAP = 1
            STATNAMIC = 2
        End Enum
        Public Enum LoadTypeFlag
            AxialCompression = 0
            AxialTension = 1
        End Enum
    End Class
End Module
Partial Module MOD_NodeClass
    Partial Class NODE
        Public Enum vDir
            Down = 0
        End Enum
    End Class
End Module
Partial Module MOD_Norlund_Method
    Partial Class NorlundMethod
        ''' <summary>
        ''' VB ignores case, so inside NorlundMethod the bare name PileType means this nested enum.
        ''' Elsewhere the module-level pileType of MOD_Walls is found, where 0 is TWIN_PILESX.
        ''' </summary>
        Public Enum PileType
            Concrete = 0
            Steel_600mm = 1
            Steel_PipeOpenEnd = 2
            Steel_HP_H_Caisson = 3
        End Enum
    End Class
End Module
Partial Module MOD_PileClass
    Partial Class Pile
        ''' <summary>
        ''' Each of Pile's four enums has a single member valued 0, which is therefore also its
        ''' default.
        ''' </summary>
        Public Enum PileGeneralType
            Vertical = 0
        End Enum
        Public Enum PileGeneralTypeEnum
            Concrete = 0
        End Enum
        Public Enum PileType
            BearingOnly = 0
        End Enum
        Public Enum PileTypeEnum
            Pile = 0
        End Enum
    End Class
End Module
Partial Module MOD_RCsolver_Calculations
    Partial Class RCsolver
        ''' <summary>
        ''' ACI318_08 is 0, so an unset RCsolver.Codes field selects it.
        ''' </summary>
        Public Enum Codes
            ACI318_08 = 0
            EC2 = 1
        End Enum
    End Class
End Module
Partial Module MOD_RT_WALL
    Public Enum RT_WallType
        Insitu_H_Bt_Pile = 0
        Cantilever_Pile = 1
        Insitu_H = 2
    End Enum
End Module
Partial Module MOD_SlopeStabl
    Partial Structure SlopeSearch
        Public Enum SlopeType
            BishopCircular = 0
        End Enum
    End Structure
    ''' <summary>
    ''' Fromkeyelevationabovebasewall is 0 and is the default of this enum.
    ''' </summary>
    Public Enum SlopeStart_ABrad
        Fromkeyelevationabovebasewall = 0
        FromKeyElevationAboveExcavationWall = 1
    End Enum
End Module
Partial Module MOD_SoilCodes
    Partial Class SoilCodeCase
        ''' <summary>
        ''' DoNotCombine is 0, so a new case does not combine unless this is set.
        ''' </summary>
        Public Enum PileRcombinationCodes
            DoNotCombine = 0
            UseSumAndAvgForCase = 1
        End Enum
    End Class
    Public Enum SoilCodeTypes
        Undrained = 0
        Rock = 1
    End Enum
End Module
Partial Module MOD_SoilStatPoint
    Partial Structure SoilInputVal
        ''' <summary>
        ''' Members run from 0 to 7 in order. SPT is 0 and is the default input type.
        ''' </summary>
        Public Enum InputType
            SPT = 0
            DR_Percent = 1
            VES = 2
            N60 = 3
            PI_7 = 4
            OCR = 5
            Phi_Efvve = 6
            Qc = 7
        End Enum
    End Structure
End Module
Partial Module MOD_StageClass
    Public Enum USoilCurveOptions
        Given_Su_with_depth = 0
    End Enum
End Module
Partial Module MOD_SteelBeams
    Partial Structure SteelBeam
        Public Enum BeamClassification
            HorizontalBeam = 0
        End Enum
        ''' <summary>
        ''' Fixed numbers from 0 to 4 that do not refer to the SteelBeam_Type_* constants used by
        ''' the enums below.
        ''' </summary>
        Public Enum enumType
            W = 0
            I = 1
            WPL = 2
            PL = 3
            C = 4
        End Enum
        ' BS 5950's combined checks compare these with SteelBeam.Type, so they carry its codes.
        Public Enum SectionType
            Channel = SteelBeam_Type_Channel
            IorHorI_Section = SteelBeam_Type_Beam
            PlateSection = SteelBeam_Type_SolidRect ' a plate; the combined check gives it RectHS's 5/3
            RectHS = SteelBeam_Type_HS
            Circ_Hollow_Sect = SteelBeam_Type_Pipe
        End Enum
        ' The p-y pile sections and the waler design compare SteelBeam.Type with these.
        Public Enum Types
            ''' <summary>
            ''' INPS and Beam both hold SteelBeam_Type_Beam. A SteelBeam.Type compared with either
            ''' gives the same result, and ToString may print either name.
            ''' </summary>
            INPS = SteelBeam_Type_Beam
            Tube = SteelBeam_Type_Pipe
            HS = SteelBeam_Type_HS
            Beam = SteelBeam_Type_Beam
        End Enum
    End Structure
    ' IS 800's reduced moments compare these with SteelBeam.Type, so they carry its codes.
    Public Enum CrossSectionType
        ''' <summary>
        ''' Massiva_Plocha and Deska share SteelBeam_Type_SolidRect, so either one matches the same
        ''' SteelBeam.Type.
        ''' </summary>
        Massiva_Plocha = SteelBeam_Type_SolidRect ' IS 800 9.3.1.2(a), plates
        Deska = SteelBeam_Type_SolidRect ' plate
        IPE = SteelBeam_Type_Beam
        Rura = SteelBeam_Type_Pipe
        Tenkostenny_Caisson = SteelBeam_Type_HS ' the box sections of 9.3.1.2(d)
        U = SteelBeam_Type_Channel
    End Enum
    ' IS 800's weak-axis moment compares these with SteelBeam.Type.
    Public Enum MySteelBeamType
        ''' <summary>
        ''' Solid and Rectangular are the literals 0 and 3, not SteelBeam_Type_* codes. They match a
        ''' SteelBeam.Type only when it holds exactly that number.
        ''' </summary>
        Solid = 0
        UniformThickness = SteelBeam_Type_HS ' IS 800 counts two webs for it (box)
        I_symmetric = SteelBeam_Type_Beam
        Rectangular = 3
    End Enum
    ' The steel perimeter and the pipe builder compare or set SteelBeam.Type with these.
    Public Enum SecType
        ''' <summary>
        ''' Also named SecType in MOD_ConcreteSections, so outside this module write
        ''' MOD_SteelBeams.SecType. IWelded and IRolled share a value here.
        ''' </summary>
        Pipe = SteelBeam_Type_Pipe
        IWelded = SteelBeam_Type_Beam ' welding is SteelBeam.IsWelded
        IRolled = SteelBeam_Type_Beam
        UPEst = SteelBeam_Type_Channel
        ''' <summary>
        ''' UPE is a literal 4, unlike UPEst, which follows SteelBeam_Type_Channel. UPE keeps 4 if
        ''' those constants change.
        ''' </summary>
        UPE = 4
    End Enum
    Public Enum SteelShape
        UC_HE_IPE_IPN_UB_UBP = 0
        UC_CircularHollowSection = 1
    End Enum
End Module
Partial Module MOD_SteelConnectionData
    Partial Class Weld
        Public Enum WeldType
            FILLET = 0
        End Enum
    End Class
    ''' <summary>
    ''' USER_WELDS is 0 and is the default design mode.
    ''' </summary>
    Public Enum DesignModeWelds
        USER_WELDS = 0
    End Enum
End Module
Partial Module MOD_Struts
    ''' <summary>
    ''' Steel sits at 0 here and in StrutSectionTypeEnum, but 2 is Concrete here and Timber there. A
    ''' number copied across these enums changes its meaning.
    ''' </summary>
    Public Enum StrutSectionType
        SteelBM = 0
        TimberStrut = 1
        Concrete = 2
    End Enum
End Module
Partial Module MOD_Struts3D
    Partial Class Strut3DD
        Public Enum GeneralTypes
            PLAN_BRACING = 0
        End Enum
        Public Enum SectionType
            GenericSteel = 0
            HydraulicStrut = 1
        End Enum
    End Class
End Module
Partial Module MOD_SupportElement
    Partial Class SupportElement
        Public Enum enumType
            HELICALPILE = 0
        End Enum
        Public Enum Support_TYPE_NEW
            PILE_TYPE = 0
        End Enum
        ''' <summary>
        ''' Pile is 0, so SupportElement.Types defaults to Pile.
        ''' </summary>
        Public Enum Types
            Pile = 0
            Slab = 1
        End Enum
    End Class
    Public Enum SupportElementType
        TiebackType = 0
        StrutType = 1
        pileType = 2
    End Enum
End Module
Partial Module MOD_Supports
    Partial Class Support
        ''' <summary>
        ''' Tieback and TIEBACK_GROUTED share 0. Inside Support, the bare name SupportType means
        ''' this enum, not MOD_Supports.SupportType, where 7 is Pile and HELICAL_PILE is 38.
        ''' Converting HELICAL_PILE (7) by number therefore lands on Pile.
        ''' </summary>
        Public Enum SupportType
            Tieback = 0
            Strut = 1
            Waler = 6
            Raker = 2
            TIEBACK_GROUTED = 0
            HELICAL_PILE = 7
        End Enum
        ''' <summary>
        ''' Pile is 0 here but 1 in the module-level SupportTypes. Inside Support, the bare name
        ''' refers to this enum.
        ''' </summary>
        Public Enum SupportTypes
            Pile = 0
            Sheetpile = 1
            ConcreteSlab = 2
            Reinf_Concrete = 3
        End Enum
        ''' <summary>
        ''' Anchor and Tieback are both 0, so a stored value cannot tell them apart.
        ''' </summary>
        Public Enum SupType
            Anchor = 0
            Tieback = 0
            HorizontalStrut = 1
        End Enum
        Public Enum Types
            Pile_Head = 0
            Soil_Bearing_Pile_Head = 1
        End Enum
    End Class
    Public Enum StrutSectionTypeEnum
        Steel = 0
        Mechanical = 1
        Timber = 2
    End Enum
    ''' <summary>
    ''' Several values carry two names: 0 Anchor/Tieback, 1 Strut/Type1_SingleForce, 3
    ''' Slab/Type3_Negative_SingleForce, 4 Fixed/FixedEarth, 5 Spring/SpringSUpport, 6
    ''' WaleSupport/Waler, 8 SteelGrid/Type8_SlabSupportInverted and 10
    ''' Geotextile/Type10_LateralSingle. In a Select Case, a later Case on an alias never runs, and
    ''' a Dictionary keyed by both aliases throws on the second Add.
    ''' </summary>
    Public Enum SupportType
        Strut = 1
        Anchor = 0
        Tieback = 0
        Raker = 2
        Slab = 3
        Fixed = 4
        Spring = 5
        WaleSupport = 6
        Pile = 7
        SteelGrid = 8
        Geogrid = 9
        Geotextile = 10
        Type1_SingleForce = 1
        Type3_Negative_SingleForce = 3
        Type8_SlabSupportInverted = 8
        Type10_LateralSingle = 10
        StandardTieback = 11
        ParatieSheetPileVertical2 = 12
        ParatieSheetPileLateral = 13
        ParatieSheetPileVertical = 14
        ConcreteStrut = 15
        WaleHelix = 16
        UserDefinedStiffness = 17
        RakerHinged = 18
        BearingPile = 19
        GroundNailWall = 20
        GroundNailWallEC = 21
        FixedEarth = 4
        SpringSUpport = 5
        AnchorWithLoadCell = 22
        FreeAnchor = 23
        FreeStrut = 24
        LateralRestraint = 25
        NonProp = 26
        Ground_anchor_perm = 27
        Soil_nail = 28
        Soil_nailhead = 29
        InternalBrace = 30
        GroundAnchor = 31
        PrestressedPile = 32
        HorizontalBearingPile = 33
        HelicalTieBackAnchor = 34
        InternalTensionStrut = 35
        Berm = 36
        ''' <summary>
        ''' Equal to WaleSupport and to Support.SupportType.Waler, so a Waler converts between the
        ''' two enums by number unchanged.
        ''' </summary>
        Waler = 6
        SoilNail = 37
        HELICAL_PILE = 38
        TIEBACK_GROUTED = 39
        SLAB_at_BOTTOM = 40
        TIEBAKS = 41
        ''' <summary>
        ''' RAKERS at 42 is the highest value. A new distinct member needs 43 or more, because a
        ''' reused number only adds an alias.
        ''' </summary>
        RAKERS = 42
    End Enum
    Public Enum SupportTypes
        Wale = 0
        Pile = 1
    End Enum
    Public Enum TypesOfSupport
        typeRagTop = 0
    End Enum
End Module
Partial Module MOD_Surfaces3D
    Partial Class Surface3D
        Public Enum enumSurface3Dtype
            TProfileFinel = 0
        End Enum
        Public Enum SurfaceType
            Excavation = 0
        End Enum
    End Class
End Module
Partial Module MOD_Tunnels
    Partial Class SectionForExtraction
        Public Enum SectionEnum
            SDR = 0
            TBM_main = 1
            Downhole = 2
        End Enum
    End Class
    Partial Class TunnelModelRegion
        ''' <summary>
        ''' LINING is 1 in both RegionDescriptionType and RegionType, but 2 is SEALED_RING here and
        ''' FILL there. Converting by number turns SEALED_RING into FILL.
        ''' </summary>
        Public Enum RegionDescriptionType
            UNEXCAVATED = 0
            LINING = 1
            SEALED_RING = 2
            FILLER = 3
        End Enum
        Public Enum RegionType
            EMPTY = 0
            LINING = 1
            FILL = 2
        End Enum
    End Class
End Module
Partial Module MOD_UtilitySection
    Partial Class UtilitySection
        Public Enum SECTION_TYPE
            STEEL = 0
            OTHER = 1
            HDPE = 2
        End Enum
    End Class
End Module
Partial Module MOD_Wales3D
    Partial Class WaleSegment
        Public Enum WalerTypeSection
            StructuralSteelBeam = 0
        End Enum
    End Class
    Public Enum WalerSectionTypes
        USER_DEFINED = 0
    End Enum
End Module
Partial Module MOD_WallResults
    Partial Class WallResults
        ''' <summary>
        ''' Values run without gaps from 0 to 3 in declaration order.
        ''' </summary>
        Public Enum ColumnIndex
            CPI_left_side_force = 0
            CPI_right_side_force = 1
            CPI_water_pressure = 2
            CPI_support = 3
        End Enum
    End Class
    Public Enum ElementStrainDistributionApproaches
        Standard_Piecewise_linear = 0
        SimpleEquivalence_toLoads_AtNodes = 1
    End Enum
End Module
Partial Module MOD_Walls
    Partial Class Wall
        Public Enum enumWallType
            WT_WATER = 0
            WT_CORRUGATED_PIPE = 1
        End Enum
        ''' <summary>
        ''' Inside Wall, the bare name WallTypes means this enum, where 1 is BoredPileWall. The
        ''' module-level WallTypes below gives 1 as PilePLAINconc.
        ''' </summary>
        Public Enum WallTypes
            PileWall = 0
            BoredPileWall = 1
            CorrugatedSheet = 2
            SoldierPile = 3
            Diaphragm = 4
            RetainingWall = 5
        End Enum
    End Class
    ''' <summary>
    ''' NOT_SET is 0, so a new field reads as unset. concreteSLAB (1) and Concrete (4) are different
    ''' members, as are steelTUBEs (3) and Steel (5).
    ''' </summary>
    Public Enum laggingType
        NOT_SET = 0
        concreteSLAB = 1
        TIMBER = 2
        steelTUBEs = 3
        Concrete = 4
        Steel = 5
    End Enum
    Public Enum pileType
        TWIN_PILESX = 0
        PILE_DX = 1
        PILE_SX = 2
        TWIN_PILEDX = 3
    End Enum
    ''' <summary>
    ''' wallType here and WallType in ModMain are the same identifier to VB, and both are
    ''' module-level, so a bare reference is ambiguous and needs the module name. 0 is
    ''' soldierPileLagging here and AlignedPile there.
    ''' </summary>
    Public Enum wallType
        soldierPileLagging = 0
        SHEETPILES = 1
        SECANTPILES = 2
        TANGENTPILES = 3
        DIAPHRAGMWALL = 4
        TREMIDWALL = 5
        stIntrigue = 6
    End Enum
    Public Enum WallTypes
        Lagging = 0
        PilePLAINconc = 1
        Hoop_Towers = 2
    End Enum
End Module
Partial Module MODgraphs
    Public Enum CustomDataSeriesType
        NoCustomFormat = 0
    End Enum
    Public Enum DSCustomType
        LineBelowGround = 0
        Points = 1
    End Enum
    Public Enum LegendLocateEnum
        Top = 0
    End Enum
    Public Enum LineMarkerStyleEnum
        [None] = 0
        Diamond = 1
    End Enum
End Module
Partial Module ModMain
    Public Enum ConcreteSectionType
        CircularHelix = 0
    End Enum
    Public Enum General_SoilType
        COHESIVE_1 = 0
    End Enum
    ''' <summary>
    ''' Members run from 0 to 7. Rectangle is the default.
    ''' </summary>
    Public Enum SectionType
        Rectangle = 0
        RightExTbeam = 1
        Tbeam = 2
        DoubleTbeam = 3
        LeftExTbeam = 4
        RoundPileTap = 5
        RoundColumn = 6
        RoundPile = 7
    End Enum
    ''' <summary>
    ''' Pipe is 1 here, independent of SteelBeam_Type_Pipe, so this enum cannot be compared directly
    ''' with SteelBeam.Type.
    ''' </summary>
    Public Enum SteelSectionType
        IBeam_WideFlange_H_AISC = 0
        Pipe = 1
        HSS = 2
    End Enum
    Public Enum UndrainedAnalysisSelected
        USER_CINI_IGNORE_PHI_RED_CU = 0
        PHI_ZERO = 1
        KEEP_CL_SR_MENTION_UNDRAINED = 2
        USER_CINI_IGNORE_PHI_RED_FIU = 3
    End Enum
    ''' <summary>
    ''' Metric is 2 and is the only member, so a field left at its default holds an unnamed 0.
    ''' </summary>
    Public Enum UnitsTypes
        Metric = 2
    End Enum
    Public Enum WallType
        AlignedPile = 0
    End Enum
End Module
Partial Module MODprojectInfo
    Partial Structure ProjectInformation
        Public Enum enumUnits
            EN = 0
        End Enum
        ''' <summary>
        ''' Sorted by value, as [Enum].GetValues returns them, the members are
        ''' CentimetersKiloNewtons (0), IMPERIAL (1), MillimetersNewtons (2) and CGS (3). The
        ''' default is CentimetersKiloNewtons.
        ''' </summary>
        Public Enum UnitSystems
            MillimetersNewtons = 2
            CentimetersKiloNewtons = 0
            CGS = 3
            IMPERIAL = 1
        End Enum
    End Structure
    ''' <summary>
    ''' US_SI is 1 and is the only member, so the default 0 has no name.
    ''' </summary>
    Public Enum UnitSystemType
        US_SI = 1
    End Enum
End Module
Partial Module MODsoils
    Partial Class Soil
        Public Enum AnisotropyModels
            DiscreteStrengthProfiles = 0
        End Enum
        Public Enum Enum_WallBeamAnalysisType
            Semi_Cont_Bazant_Percent_X_M_Moments = 0
        End Enum
        Public Enum enumPressureBelowDexcavation
            Ignore = 0
        End Enum
        ''' <summary>
        ''' The only member is 1, so the default 0 names no model here.
        ''' </summary>
        Public Enum enumRockStrengthModel
            HoekBrownMOD = 1 ' models above 0 are the rock strength models (RockStrengthModel > 0)
        End Enum
        Public Enum enumSoilType
            ROCK = 5 ' Soil.SoilType number of rock (PointIsInRock tests SoilType = 5)
        End Enum
    End Class
    Public Enum eSoilType
        MASS_ROCK = 0
    End Enum
    Public Enum SoilAndRockType
        Soil = 0
    End Enum
    ''' <summary>
    ''' Undrained is 0, matching the value of SoilCodeTypes.Undrained, although the two enums are
    ''' separate types.
    ''' </summary>
    Public Enum SoilBehaviorType
        Undrained = 0
    End Enum
    Public Enum SoilTypes
        Clay = 0
    End Enum
End Module
