' Holds the shared state and fixed code tables for Soil: two program-wide counters and groups of
' integer constants. Each group numbers the options of one property: strength criterion, undrained
' type, anisotropy, distribution, FEM model, ASTM group, soil type, sand character, p-y model,
' rock type, rock class, FHWA category, plasticity, and primary and secondary description. The
' groups are independent and reuse the same small integers, so a stored value means nothing
' without knowing which group it belongs to. Plasticity and primary description each come as
' parallel integer, code and description constants tied only by name suffix. Secondary description
' pairs its code and text in a lookup table keyed by the integer.
Partial Module MODsoils

    Partial Public Class Soil
        ''' <summary>
        ''' Shared, so one counter serves every Soil in the program rather than one per instance;
        ''' nothing in this file changes it, so it reads -1 until other code updates it.
        ''' </summary>
        Public Shared NextItemTagCounter As Integer = -1 'used to automatically generation of TAGs to geometry polygons
        ''' <summary>
        ''' Kept apart from the tag counter, so soil names and polygon tags advance independently;
        ''' like it, this is one program-wide value starting at -1.
        ''' </summary>
        Public Shared NextSoilCounter As Integer = -1   'used to automatically generation of  names to soils
        'used for foundations - used to define the spring constant value for a soil

        'for IGM soil explicit input
        'for IGM soil (same for z and x direction dimension !!!). Later is kN/m
        'used for reese - rock                  (for now N/A - only used for COMPETENT ROCK)

        '(MUST BE EVALUATED in geoplaner and maybe HELIXPile but not here in a "soil" !!!)

        '(can change only in time)
        '(can change only in time)

        'BBN

        'used for controlled blasting pile installation
        ''' <summary>
        ''' These are fixed integer codes: the numbers, not the names, carry the meaning, so
        ''' renumbering changes what every value already held denotes. C_PHI is 0, the value an
        ''' unassigned Integer field holds.
        ''' </summary>
        Public Const RockStrength_C_PHI = 0
        ''' <summary>
        ''' The Hoek-Brown variants follow C_PHI as 1 to 4, with the three GSI forms holding 2, 3
        ''' and 4.
        ''' </summary>
        Public Const RockStrength_HoekBrown = 1
        Public Const RockStrength_HoekBrownGSI_1997 = 2
        Public Const RockStrength_HoekBrownGSI_2002 = 3
        Public Const RockStrength_HoekBrownGSI_2018 = 4

        ''' <summary>
        ''' Only two undrained types exist; type A is 0, so an unassigned Integer reads as type A.
        ''' </summary>
        Public Const undrainedType_A = 0
        Public Const undrainedType_B = 1

        ''' <summary>
        ''' Ignore is 0, so an Integer left at its default selects no anisotropy; Ellipse and
        ''' Discrete are 1 and 2.
        ''' </summary>
        Public Const Anisotropy_Ignore = 0
        Public Const Anisotropy_Ellipse = 1
        Public Const Anisotropy_Discrete = 2

        'FHWA NHI-16-072 DETAILS
        'FHWA NHI-16-072 DETAILS

        Public Const DIST_NORMAL = 0
        ''' <summary>
        ''' Distribution codes run 0 to 2 with the normal distribution at 0, the default for an
        ''' unassigned Integer.
        ''' </summary>
        Public Const DIST_LOGNORMAL = 1
        Public Const DIST_BETA = 2

        ''' <summary>
        ''' FEM model codes run without gaps from 0 to 10, so the number of models is
        ''' FEMmodel_Combined_BS_NS + 1; MC at 0 is what an unset Integer selects.
        ''' </summary>
        Public Const FEMmodel_MC = 0
        Public Const FEMmodel_MCmodified = 1
        Public Const FEMmodel_HS = 2
        Public Const FEMmodel_HSsmall = 3
        Public Const FEMmodel_HoekBrown = 4
        Public Const FEMmodel_DruckerPrager = 5
        Public Const FEMmodel_MatsuokaNakai = 6
        Public Const FEMmodel_HardeningOpt = 7
        Public Const FEMmodel_BoundingSurface = 8
        Public Const FEMmodel_NorSand = 9
        Public Const FEMmodel_Combined_BS_NS = 10
        ''' <summary>
        ''' ASTM group codes follow the alphabetical order of the group symbol, with each symbol's
        ''' modifiers (with gravel, with sand, gravelly, sandy) right after it; NotDefined takes 0,
        ''' so an unset value means no group.
        ''' </summary>
        Public Const ASTMcode_NotDefined = 0
        Public Const ASTMcode_CH = 1
        Public Const ASTMcode_CH_w_gravel = 2
        Public Const ASTMcode_CH_w_sand = 3
        Public Const ASTMcode_CH_gravelly = 4
        Public Const ASTMcode_CH_gravelly_w_sand = 5
        Public Const ASTMcode_CH_sandy = 6
        Public Const ASTMcode_CH_sandy_w_gravel = 7
        Public Const ASTMcode_CL = 8
        Public Const ASTMcode_CL_w_gravel = 9
        Public Const ASTMcode_CL_w_sand = 10
        Public Const ASTMcode_CL_gravelly = 11
        Public Const ASTMcode_CL_gravelly_w_sand = 12
        Public Const ASTMcode_CL_sandy = 13
        Public Const ASTMcode_CL_sandy_w_gravel = 14
        Public Const ASTMcode_GC = 15
        Public Const ASTMcode_GC_w_sand = 16
        Public Const ASTMcode_GM = 17
        Public Const ASTMcode_GM_w_sand = 18
        Public Const ASTMcode_GP = 19
        Public Const ASTMcode_GP_w_sand = 20
        Public Const ASTMcode_GP_GC = 21
        Public Const ASTMcode_GP_GC_w_sand = 22
        Public Const ASTMcode_GP_GM = 23
        Public Const ASTMcode_GP_GM_w_sand = 24
        Public Const ASTMcode_GW = 25
        Public Const ASTMcode_GW_w_sand = 26
        Public Const ASTMcode_GW_GC = 27
        Public Const ASTMcode_GW_GC_w_sand = 28
        Public Const ASTMcode_GW_GM_w_silt = 29
        Public Const ASTMcode_GW_GM_w_silt_and_sand = 30
        Public Const ASTMcode_MH = 31
        Public Const ASTMcode_MH_w_gravel = 32
        Public Const ASTMcode_MH_w_sand = 33
        Public Const ASTMcode_MH_gravelly = 34
        Public Const ASTMcode_MH_gravelly_w_sand = 35
        Public Const ASTMcode_MH_sandy = 36
        Public Const ASTMcode_MH_sandy_w_gravel = 37
        Public Const ASTMcode_ML = 38
        Public Const ASTMcode_ML_w_gravel = 39
        Public Const ASTMcode_ML_w_sand = 40
        Public Const ASTMcode_ML_gravelly = 41
        Public Const ASTMcode_ML_gravelly_w_sand = 42
        Public Const ASTMcode_ML_sandy = 43
        Public Const ASTMcode_ML_sandy_w_gravel = 44
        Public Const ASTMcode_OL_OH = 45
        Public Const ASTMcode_OL_OH_w_gravel = 46
        Public Const ASTMcode_OL_OH_gravelly = 47
        Public Const ASTMcode_OL_OH_gravelly_w_sand = 48
        Public Const ASTMcode_OL_OH_sandy = 49
        Public Const ASTMcode_OL_OH_sandy_w_gravel = 50
        Public Const ASTMcode_SC = 51
        Public Const ASTMcode_SC_w_gravel = 52
        Public Const ASTMcode_SM_w_gravel = 54
        Public Const ASTMcode_SP = 55
        Public Const ASTMcode_SP_w_gravel = 56
        Public Const ASTMcode_SP_SC = 57
        Public Const ASTMcode_SP_SC_w_gravel = 58
        Public Const ASTMcode_SP_SM = 59
        Public Const ASTMcode_SP_SM_w_gravel = 60
        Public Const ASTMcode_SW = 61
        Public Const ASTMcode_SW_w_gravel = 62
        Public Const ASTMcode_SW_SC = 63
        Public Const ASTMcode_SW_SC_w_gravel = 64
        Public Const ASTMcode_SW_SM = 65
        Public Const ASTMcode_SW_SM_w_gravel = 66

        ''' <summary>
        ''' Broad soil family, 0 to 5; unlike the FHWA scheme further down, 0 here is a real type
        ''' (sand), so an unassigned value cannot be told apart from sand.
        ''' </summary>
        Public Const SOIL_TYPE_SAND = 0
        Public Const SOIL_TYPE_CLAY = 1
        Public Const SOIL_TYPE_SILT = 2
        Public Const SOIL_TYPE_GRAVEL = 3
        Public Const SOIL_TYPE_IGM = 4
        Public Const SOIL_TYPE_ROCK = 5

        ''' <summary>
        ''' Sand grading, fine to coarse as 0 to 2, with fine sand as the default value.
        ''' </summary>
        Public Const SOIL_CHARACTER_FINE_SANDS = 0
        Public Const SOIL_CHARACTER_MEDIUM_SANDS = 1
        Public Const SOIL_CHARACTER_COARSE_SAND = 2

        ''' <summary>
        ''' p-y model codes 0 to 6; the value picks a curve family, and the API sand model at 0 is
        ''' what an unset Integer gives.
        ''' </summary>
        Public Const PYmodel_Sand_API = 0
        Public Const PYmodel_Sand_Reese = 1
        Public Const PYmodel_Silt_Reese = 2
        Public Const PYmodel_StiffClayNW = 3
        Public Const PYmodel_StiffClayW = 4
        Public Const PYmodel_WeakRockReese = 5
        Public Const PYmodel_SoftClay = 6

        Public Const ROCK_TYPE_NOTDEFINED = 0
        Public Const ROCK_TYPE_Limestone = 1
        Public Const ROCK_TYPE_Marble = 2
        Public Const ROCK_TYPE_Mudstone = 3
        Public Const ROCK_TYPE_Siltstone = 4
        Public Const ROCK_TYPE_Shale = 5
        Public Const ROCK_TYPE_Slate = 6
        Public Const ROCK_TYPE_Sandstone = 7
        Public Const ROCK_TYPE_Quartzite = 8
        Public Const ROCK_TYPE_Andesite = 9
        Public Const ROCK_TYPE_Dolerite = 10
        Public Const ROCK_TYPE_Diabase = 11
        Public Const ROCK_TYPE_Rhyolite = 12
        Public Const ROCK_TYPE_amphibole = 13
        Public Const ROCK_TYPE_gabbro = 14
        Public Const ROCK_TYPE_gneiss = 15
        Public Const ROCK_TYPE_granite = 16
        Public Const ROCK_TYPE_Rorite = 17
        Public Const ROCK_TYPE_QuartzDiorite = 18
        Public Const ROCK_TYPE_WoodbineShale = 19
        Public Const ROCK_TYPE_Conglomerate = 20
        Public Const ROCK_TYPE_Breccia = 21
        Public Const ROCK_TYPE_Dolomite = 22
        Public Const ROCK_TYPE_Chalk = 23
        Public Const ROCK_TYPE_Schist = 24
        Public Const ROCK_TYPE_Phyllite = 25
        Public Const ROCK_TYPE_Migmatite = 26
        Public Const ROCK_TYPE_Basalt = 27
        Public Const ROCK_TYPE_Dacite = 28
        Public Const ROCK_TYPE_Tuff = 29
        Public Const ROCK_TYPE_Obsidian = 30
        Public Const ROCK_TYPE_Pumice = 31
        Public Const ROCK_TYPE_Peridotite = 32
        Public Const ROCK_TYPE_Syenite = 33
        Public Const ROCK_TYPE_Diorite = 34
        Public Const ROCK_TYPE_Amphibolite = 35

        ''' <summary>
        ''' Gypsum continues the rock-type sequence at 36; Visual Basic names ignore case, so the
        ''' ROCK_Type spelling makes no difference to code that uses it.
        ''' </summary>
        Public Const ROCK_Type_Gypsum = 36

        ''' <summary>
        ''' Rock strength classes rise from very weak (0) to extremely strong (5) in steps of one,
        ''' so the integer order matches the named strength order.
        ''' </summary>
        Public Const Item_Rock_VeryWeak = 0
        Public Const Item_Rock_Weak = 1
        Public Const Item_Rock_MediumStrong = 2
        Public Const Item_Rock_Strong = 3
        Public Const Item_Rock_VeryStrong = 4
        Public Const Item_Rock_ExtremelyStrong = 5

        ''' <summary>
        ''' FHWA category codes 0 to 5; here 0 is NotDefined, so unlike SOIL_TYPE_* an unset value
        ''' is distinguishable from every real category.
        ''' </summary>
        Public Const SoilTypeFHWADFLT2_NotDefined = 0
        Public Const SoilTypeFHWADFLT2_Cohesive = 1
        Public Const SoilTypeFHWADFLT2_IntermediateGeomaterials = 2
        Public Const SoilTypeFHWADFLT2_NonCohesive = 3
        Public Const SoilTypeFHWADFLT2_Rock = 4
        Public Const SoilTypeFHWADFLT2_Variable = 5

        ''' <summary>
        ''' Plasticity comes as three parallel sets sharing the suffixes NA, LP and HP: integer
        ''' values, short codes and display descriptions. Only the name ties them together, so a new
        ''' class needs an entry in all three.
        ''' </summary>
        Public Const SoilPlasticity_NA = 0
        Public Const SoilPlasticity_LP = 1
        Public Const SoilPlasticity_HP = 2
        Public Const SoilPlasticityCode_NA = "NA"
        Public Const SoilPlasticityCode_LP = "LP"
        Public Const SoilPlasticityCode_HP = "HP"
        Public Const SoilPlasticityDesc_NA = "Not Applicable"
        ''' <summary>
        ''' The descriptions carry their LL bounds as plain text only; nothing in this file compares
        ''' a value against 50.
        ''' </summary>
        Public Const SoilPlasticityDesc_LP = "Low Plasticity (LL < 50)"
        Public Const SoilPlasticityDesc_HP = "High Plasticity (LL > 50)"

        ''' <summary>
        ''' Primary description integers run 0 to 29, with UNK first and the rest in alphabetical
        ''' order of their suffix; the Code and Desc constants below reuse those suffixes.
        ''' </summary>
        Public Const SoilDescriptionPrimary_UNK = 0
        Public Const SoilDescriptionPrimary_ASPH = 1
        Public Const SoilDescriptionPrimary_BAS = 2
        Public Const SoilDescriptionPrimary_CL = 3
        Public Const SoilDescriptionPrimary_CLGR = 4
        Public Const SoilDescriptionPrimary_CLSA = 5
        Public Const SoilDescriptionPrimary_CLSI = 6
        Public Const SoilDescriptionPrimary_CONC = 7
        Public Const SoilDescriptionPrimary_GR = 8
        Public Const SoilDescriptionPrimary_GRCL = 9
        Public Const SoilDescriptionPrimary_GRSA = 10
        Public Const SoilDescriptionPrimary_GRSI = 11
        Public Const SoilDescriptionPrimary_LMSTN = 12
        Public Const SoilDescriptionPrimary_NOSMP = 13
        Public Const SoilDescriptionPrimary_ORCL = 14
        Public Const SoilDescriptionPrimary_ORSI = 15
        Public Const SoilDescriptionPrimary_PT = 16
        Public Const SoilDescriptionPrimary_ROCK = 17
        Public Const SoilDescriptionPrimary_SA = 18
        Public Const SoilDescriptionPrimary_SACL = 19
        Public Const SoilDescriptionPrimary_SAGR = 20
        Public Const SoilDescriptionPrimary_SASI = 21
        Public Const SoilDescriptionPrimary_SASTN = 22
        Public Const SoilDescriptionPrimary_SI = 23
        Public Const SoilDescriptionPrimary_SICL = 24
        Public Const SoilDescriptionPrimary_SIGR = 25
        Public Const SoilDescriptionPrimary_SISA = 26
        Public Const SoilDescriptionPrimary_SISTN = 27
        Public Const SoilDescriptionPrimary_TRASH = 28
        Public Const SoilDescriptionPrimary_WROCK = 29

        ''' <summary>
        ''' Each code string equals its constant's name suffix, so a code read as text maps to the
        ''' integer constant with the same suffix; unlike the secondary descriptions, no table ties
        ''' the three sets together.
        ''' </summary>
        Public Const SoilDescriptionPrimaryCode_UNK = "UNK"
        Public Const SoilDescriptionPrimaryCode_ASPH = "ASPH"
        Public Const SoilDescriptionPrimaryCode_BAS = "BAS"
        Public Const SoilDescriptionPrimaryCode_CLGR = "CLGR"
        Public Const SoilDescriptionPrimaryCode_CLSA = "CLSA"
        Public Const SoilDescriptionPrimaryCode_CLSI = "CLSI"
        Public Const SoilDescriptionPrimaryCode_CONC = "CONC"
        Public Const SoilDescriptionPrimaryCode_GR = "GR"
        Public Const SoilDescriptionPrimaryCode_GRCL = "GRCL"
        Public Const SoilDescriptionPrimaryCode_GRSA = "GRSA"
        Public Const SoilDescriptionPrimaryCode_GRSI = "GRSI"
        Public Const SoilDescriptionPrimaryCode_LMSTN = "LMSTN"
        Public Const SoilDescriptionPrimaryCode_NOSMP = "NOSMP"
        Public Const SoilDescriptionPrimaryCode_ORCL = "ORCL"
        Public Const SoilDescriptionPrimaryCode_ORSI = "ORSI"
        Public Const SoilDescriptionPrimaryCode_PT = "PT"
        Public Const SoilDescriptionPrimaryCode_ROCK = "ROCK"
        Public Const SoilDescriptionPrimaryCode_SA = "SA"
        Public Const SoilDescriptionPrimaryCode_SACL = "SACL"
        Public Const SoilDescriptionPrimaryCode_SAGR = "SAGR"
        Public Const SoilDescriptionPrimaryCode_SASI = "SASI"
        Public Const SoilDescriptionPrimaryCode_SASTN = "SASTN"
        Public Const SoilDescriptionPrimaryCode_SI = "SI"
        Public Const SoilDescriptionPrimaryCode_SICL = "SICL"
        Public Const SoilDescriptionPrimaryCode_SIGR = "SIGR"
        Public Const SoilDescriptionPrimaryCode_SISA = "SISA"
        Public Const SoilDescriptionPrimaryCode_SISTN = "SISTN"
        Public Const SoilDescriptionPrimaryCode_TRASH = "TRASH"
        Public Const SoilDescriptionPrimaryCode_WROCK = "WROCK"

        ''' <summary>
        ''' Display labels, paired with the code strings above by shared suffix.
        ''' </summary>
        Public Const SoilDescriptionPrimaryDesc_ASPH = "Asphalt"
        Public Const SoilDescriptionPrimaryDesc_BAS = "Basalt"
        Public Const SoilDescriptionPrimaryDesc_CL = "Clay"
        Public Const SoilDescriptionPrimaryDesc_CLGR = "Clayey Gravel"
        Public Const SoilDescriptionPrimaryDesc_CLSA = "Clayey Sand"
        Public Const SoilDescriptionPrimaryDesc_CLSI = "Clayey Silt"
        Public Const SoilDescriptionPrimaryDesc_CONC = "Concrete"
        Public Const SoilDescriptionPrimaryDesc_GR = "Gravel"
        Public Const SoilDescriptionPrimaryDesc_GRCL = "Gravelly Clay"
        Public Const SoilDescriptionPrimaryDesc_GRSA = "Gravelly Sand"
        Public Const SoilDescriptionPrimaryDesc_GRSI = "Gravelly Silt"
        Public Const SoilDescriptionPrimaryDesc_LMSTN = "Limestone"
        Public Const SoilDescriptionPrimaryDesc_NOSMP = "No Sample"
        Public Const SoilDescriptionPrimaryDesc_ORCL = "Organic Clay"
        Public Const SoilDescriptionPrimaryDesc_ORSI = "Organic Silt"
        Public Const SoilDescriptionPrimaryDesc_PT = "Peat"
        Public Const SoilDescriptionPrimaryDesc_ROCK = "Rock"
        Public Const SoilDescriptionPrimaryDesc_SA = "Sand"
        Public Const SoilDescriptionPrimaryDesc_SACL = "Sandy Clay"
        Public Const SoilDescriptionPrimaryDesc_SAGR = "Sandy Gravel"
        Public Const SoilDescriptionPrimaryDesc_SASI = "Sandy Silt"
        Public Const SoilDescriptionPrimaryDesc_SASTN = "Sandstone"
        Public Const SoilDescriptionPrimaryDesc_SI = "Silt"
        Public Const SoilDescriptionPrimaryDesc_SICL = "Silty Clay"
        Public Const SoilDescriptionPrimaryDesc_SIGR = "Silty Gravel"
        Public Const SoilDescriptionPrimaryDesc_SISA = "Silty Sand"
        Public Const SoilDescriptionPrimaryDesc_SISTN = "Siltstone"
        Public Const SoilDescriptionPrimaryDesc_TRASH = "Debris/Trash"
        Public Const SoilDescriptionPrimaryDesc_WROCK = "Weathered Rock"

        ''' <summary>
        ''' Secondary descriptions run 0 to 6, with NA at 0 so an unset value means none; their code
        ''' and text live in the table below rather than in separate constants.
        ''' </summary>
        Public Const SoilDescriptionSecondaryCode_NA = 0
        Public Const SoilDescriptionSecondaryCode_CEM = 1
        Public Const SoilDescriptionSecondaryCode_WCL = 2
        Public Const SoilDescriptionSecondaryCode_WGR = 3
        Public Const SoilDescriptionSecondaryCode_WOR = 4
        Public Const SoilDescriptionSecondaryCode_WSA = 5
        Public Const SoilDescriptionSecondaryCode_WSI = 6

        ''' <summary>
        ''' Built once when Soil's shared fields are initialised and shared by all instances. Each
        ''' key is a secondary code constant, and the tuple gives its short Code and display Desc,
        ''' so SoilDescriptionSecondaryTable(SoilDescriptionSecondaryCode_WSA).Desc yields "with
        ''' Sand". The order of entries in the initializer does not affect lookup. Reading a key
        ''' outside 0 to 6 with the indexer throws KeyNotFoundException, and a repeated key in the
        ''' initializer would throw from Add during type initialization.
        ''' </summary>
        Public Shared SoilDescriptionSecondaryTable As New Dictionary(Of Integer, (Code As String, Desc As String)) From {
            {SoilDescriptionSecondaryCode_CEM, ("CEM", "Cemented")},
            {SoilDescriptionSecondaryCode_NA, ("NA", "Not Applicable")},
            {SoilDescriptionSecondaryCode_WCL, ("WCL", "with Clay")},
            {SoilDescriptionSecondaryCode_WGR, ("WGR", "with Gravel")},
            {SoilDescriptionSecondaryCode_WOR, ("WOR", "with Organics")},
            {SoilDescriptionSecondaryCode_WSA, ("WSA", "with Sand")},
            {SoilDescriptionSecondaryCode_WSI, ("WSI", "with Silt")}
        }


    End Class
End Module
