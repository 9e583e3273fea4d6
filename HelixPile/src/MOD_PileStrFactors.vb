' Holds the structural resistance factor tables for pile materials under several design codes, and
' picks the governing design stress for a pile. A PileResistanceSTR object stands for one code:
' its Set_* routine clears PILESTR and calls private routines that append PileSTR_FactorCase rows,
' and SetStandard fills a caller's list with six such objects. At design time
' ReturnDesignFy_Material and ReturnDesignAlpha walk PILESTR, let IsApplicable filter each row
' against load type, casing, pile type, material and diameter, then pass the survivors to
' Return_Fy and keep the smallest result. Return_Fy also writes report steps to MyXML, so a lookup
' changes the report as well as returning a number.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports DeepEx.Combos
Imports HelixPile.MOD_Pile
Module MOD_PileStrFactors
    ''' <summary>
    ''' PILETYPE_ALL (0) in a case's PileType matches every pile. Helical uses -1, which keeps it
    ''' apart from ALL and from the install methods 1 to 7 compared against H.PileInstallMethod.
    ''' </summary>
    Public Const PILETYPE_HELICAL As Integer = -1
    Public Const PILETYPE_ALL As Integer = 0
    ''' <summary>
    ''' Values 1 to 7 are compared directly with H.PileInstallMethod in IsApplicable.
    ''' PILETYPE_DRIVEN has a second role there: when a driven pile meets a row whose PileType lists
    ''' it, the row's PileDrivingConditions must also equal H.PileDriveConditions, so rows that list
    ''' the driven code filter more tightly than rows that list the other codes.
    ''' </summary>
    Public Const PILETYPE_DRILLED As Integer = 1
    Public Const PILETYPE_DRIVEN As Integer = 2
    Public Const PILETYPE_CAISSON As Integer = 3
    Public Const PILETYPE_MICROPILE As Integer = 4
    Public Const PILETYPE_CFA As Integer = 5
    Public Const PILETYPE_DRILLED_IN_DISPLACEMENT As Integer = 6
    ''' <summary>
    ''' No row built in this module lists PILETYPE_STONECOLUMN. A pile with this install method can
    ''' therefore reach only rows whose PileType list is empty or holds PILETYPE_ALL, and for other
    ''' materials it finds no row.
    ''' </summary>
    Public Const PILETYPE_STONECOLUMN As Integer = 7

    ''' <summary>
    ''' Each case matches these material codes by exact integer against its MaterialType list.
    ''' </summary>
    Public Const PILETYPE_MAT_CONC As Integer = 0
    ''' <summary>
    ''' Steel inside the pile (code 1) and steel forming the outer shell (code 2) are separate
    ''' codes, so the tables give them separate rows. In the IBC compression tables, internal steel
    ''' of a caisson, micropile or drilled pile is further split by whether an external casing is
    ''' present.
    ''' </summary>
    Public Const PILETYPE_MAT_STEEL_INT As Integer = 1
    Public Const PILETYPE_MAT_STEEL_EXT As Integer = 2
    Public Const PILETYPE_MAT_REBAR As Integer = 3
    Public Const PILETYPE_MAT_CONC_PRECAST As Integer = 4
    Public Const PILETYPE_MAT_CONC_PRESTRESSED As Integer = 5
    Public Const PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING As Integer = 6
    Public Const PILETYPE_MAT_CONC_CAST_IN_PLACE_OTHER_PERMANENT_CASING_OR_ROCK As Integer = 7
    ''' <summary>
    ''' Uncased cast-in-place concrete. The NYC tables list plain PILETYPE_MAT_CONC in the same 0.3
    ''' row as this code, so under NYC both codes get the same factor.
    ''' </summary>
    Public Const PILETYPE_MAT_CONC_CAST_IN_PLACE_WITHOUT_PERMANENT_CASING As Integer = 8
    ''' <summary>
    ''' Code 9 is the material that the diameter-split permanent-casing rows match on. In the IBC
    ''' and NYC tables, code 6 is instead grouped with code 7 in the 0.33 pipe, tube or rock rows,
    ''' so choosing 6 or 9 for a cased pile selects a different set of rows.
    ''' </summary>
    Public Const PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING As Integer = 9
    ''' <summary>
    ''' Every timber row built here uses alpha_MAT 0.36, LoadType_ALL and PileType PILETYPE_DRIVEN,
    ''' and none sets a driving condition. A timber pile therefore matches only when it is driven
    ''' and its H.PileDriveConditions is 0.
    ''' </summary>
    Public Const PILETYPE_MAT_TIMBER As Integer = 10

    ''' <summary>
    ''' A only carries the SetStandard call. The list that gets filled is P; A's own PILESTR stays
    ''' empty and A is dropped.
    ''' </summary>
    Public Sub SetUpPILEstrCodes(ByRef P As List(Of PileResistanceSTR))
        Dim A As New PileResistanceSTR
        A.SetStandard(P)
    End Sub
    ''' <summary>
    ''' Starts empty. The shown code fills a list only through SetStandard, so this list holds codes
    ''' only after it has been passed to SetUpPILEstrCodes or SetStandard.
    ''' </summary>
    Public PileSTRCodes As New List(Of PileResistanceSTR)
    ''' <summary>
    ''' The index is the pile type plus one because PILETYPE_HELICAL is -1; for example,
    ''' PileTypeStrings(PILETYPE_DRILLED + 1) is "Drilled".
    ''' </summary>
    Public PileTypeStrings() As String = New String() {"Helical", "All", "Drilled", "Driven", "Caisson", "Micropile", "CFA (Continuous flight auger)", "Drilled-in-Displacement"}
    ''' <summary>
    ''' One design code: its description, its ID and its list of factor cases. The cases come only
    ''' from the Set_* routines, which clear PILESTR first, except Set_Caltrans.
    ''' </summary>
    Public Class PileResistanceSTR
        ''' <summary>
        ''' Display name of the code. The five clearing Set_* routines and Set_Caltrans each
        ''' overwrite it, so it shows the name from the last routine called on the object.
        ''' </summary>
        Public Decribe As String
        Public UnitSystem As Integer
        ''' <summary>
        ''' Set to one of the ID_ constants below by the clearing Set_* routines. As an Integer
        ''' field it starts at 0, the value of ID_IBC_2015, before any routine runs.
        ''' </summary>
        Public MyID As Integer
        ''' <summary>
        ''' The private Set_* routines append rows here, and ReturnDesignFy_Material and
        ''' ReturnDesignAlpha read them in list order. A shared routine creates new row objects on
        ''' each call, and each code has its own object and list, so two codes never hold the same
        ''' row instance.
        ''' </summary>
        Public PILESTR As New List(Of PileSTR_FactorCase)
        Public EQ_REQ As New List(Of SeismicMinPercentages_RC)
        Public Const ID_IBC_2015 As Integer = 0
        Public Const ID_AASHTO_LRFD_6 As Integer = 1


        Public Const ID_NYC_2014 As Integer = 2
        Public Const ID_IBC_2021 As Integer = 3
        Public Const ID_NYC_2022 As Integer = 4
        Public Const ID_AASHTO_LRFD_9 As Integer = 5

        ''' <summary>
        ''' P is cleared first, so repeated calls rebuild the list instead of duplicating it. Codes
        ''' are added in the order of the ID_ constants 0 to 5, so each code's position in P equals
        ''' the ID_ constant named for it.
        ''' </summary>
        Public Sub SetStandard(ByRef P As List(Of PileResistanceSTR))
            P.Clear()

            ' Each code is built on its own new object, so its Set_* routine clears and fills only
            ' that object's PILESTR and leaves the codes already in P alone. The object
            ' SetStandard runs on is not itself added to P.
            Dim I2015 As New PileResistanceSTR
            I2015.Set_IBC_2015_Building_Code()
            P.Add(I2015)

            Dim A6 As New PileResistanceSTR
            A6.Set_AASHTO_LRFD6()
            P.Add(A6)

            Dim NYC2014 As New PileResistanceSTR
            NYC2014.Set_NYC_20014_Building_Code()
            P.Add(NYC2014)

            Dim I2021 As New PileResistanceSTR
            I2021.Set_IBC_2021_Building_Code()
            P.Add(I2021)


            Dim NYC2022 As New PileResistanceSTR
            NYC2022.Set_NYC_2022_Building_Code()
            P.Add(NYC2022)

            Dim A9 As New PileResistanceSTR
            A9.Set_AASHTO_LRFD9()
            P.Add(A9)
        End Sub

        ''' <summary>
        ''' The PILESTR list is cleared before filling, so calling this again replaces the cases.
        ''' The reinforcement and tension routines are shared with NYC 2022, so a change there
        ''' changes both codes.
        ''' </summary>
        Public Sub Set_NYC_20014_Building_Code()

            Decribe = "NYC Building Code 2014"
            PILESTR.Clear()
            MyID = ID_NYC_2014
            ' Rows go in as compression concrete, then compression rebar, then compression steel
            ' with timber and helical rows, then tension rebar and finally tension steel.
            Set_NYC_2014_CastInPlace()
            Set_NYC_2014_NonPrestressedReinf()
            Set_NYC_2014_StructuralSteel()
            Set_NYC_2014_NonPrestressedReinf_Tension()
            Set_NYC_2014_StructuralSteel_Tension()

        End Sub
        ''' <summary>
        ''' The first two cases split at a diameter of 16, the 16-inch limit in DetailRequirements.
        ''' Up to 16 the factor is 0.4; above 16 it is 0.33. Both cases need an external casing.
        ''' </summary>
        Private Sub Set_NYC_2014_CastInPlace()
            Dim A As PileSTR_FactorCase


            ' PileType is left empty, so this row applies to every install method, helical
            ' included. The driving-condition test is also skipped, because PILETYPE_DRIVEN is not
            ' listed. The remaining filters are compression, material code 9, the casing rule and
            ' the diameter limit.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place with a permanent casing in accordance with Section 1810.5.2"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            A.alpha_fpc = 0
            ' Casing_Required makes IsApplicable reject this row when HasExtCasingB is False, so
            ' an uncased code-9 pile matches neither this row nor the next one.
            A.MustHaveExtCasing.Add(A.Casing_Required)
            A.AppliesToMinCasingSize = True
            A.MinCasignSize = 0.068
            A.AppliesMinRatioFyToFc = True
            A.MinRatioExtFyToFc = 6
            A.DetailRequirements = "1. The design shall no use the casing to resist any portion of the axial load imposed." & vbNewLine &
        "2. The casign shall have a sealed tip and be mandrel driven." & vbNewLine &
        "3. The thickness of the casing shall not be less than manufacturer's standard gage No. 14 (0.0068 inch) (1.75mm)" & vbNewLine &
        "4. The casign shall be seamless or provided with seams of strength equal to the basic material and be of a configuration that will provide confinement to the cast-in-place concrete." & vbNewLine &
        "5. The ratio of steel yield strength (Fy) to specified compressive strenght (fc) shall not be less than six." & vbNewLine &
        "6. The nominal diameter of the element shall not be greater than 16 inches (406mm)."
            ' Diameters above 16 skip this case and are taken by the next one, whose
            ' AppliesToMinSize starts above 16.
            A.AppliesToMaxSize = True
            A.MaxPileSize = 16
            PILESTR.Add(A)

            ' Material, load type and casing rule are the same as in the row above, so the
            ' diameter filters alone choose between the two. Example: a cased code-9 pile of 20
            ' fails the max test above and passes the min test here, giving 0.33 × fc.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place with a permanent casing but casing is included in capacity"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            A.alpha_fpc = 0
            A.MustHaveExtCasing.Add(A.Casing_Required)
            A.AppliesToMinCasingSize = True
            A.MinCasignSize = 0.068
            ' Takes only diameters strictly above 16, so a diameter of exactly 16 stays with the
            ' 0.4 case.
            A.AppliesToMinSize = True
            A.MinPileSize = 16
            A.DetailRequirements = "1. The design shall no use the casing to resist any portion of the axial load imposed." & vbNewLine &
        "2. The casign shall have a sealed tip and be mandrel driven." & vbNewLine &
        "3. The thickness of the casing shall not be less than manufacturer's standard gage No. 14 (0.0068 inch) (1.75mm)" & vbNewLine &
        "4. The casign shall be seamless or provided with seams of strength equal to the basic material and be of a configuration that will provide confinement to the cast-in-place concrete." & vbNewLine &
        "5. The ratio of steel yield strength (Fy) to specified compressive strenght (fc) shall not be less than six." & vbNewLine &
        "6. The nominal diameter of the element is greater than 16 inches (406mm)."
            PILESTR.Add(A)


            ' No casing list is set, so this row applies to codes 6 and 7 for every install
            ' method, whether HasExtCasingB is True or False. Example: fc 5 gives 0.33 × 5 = 1.65.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place in a pipe, tube, other permanent casing or rock"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_OTHER_PERMANENT_CASING_OR_ROCK)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            PILESTR.Add(A)

            ' Listing PILETYPE_MAT_CONC here gives plain concrete the uncased factor 0.3 under NYC
            ' 2014, so fc 4 becomes 1.2.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place concrete without a permanent casing"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_WITHOUT_PERMANENT_CASING)
            A.MaterialType.Add(PILETYPE_MAT_CONC)
            A.HasMaxFy = False
            A.alpha_MAT = 0.3
            A.HasMinFy = False
            PILESTR.Add(A)


            ' Only load type and material code 4 filter this row; pile type, casing and diameter
            ' are all open.
            A = New PileSTR_FactorCase
            A.Describe = "Precast non-prestressed"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRECAST)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            PILESTR.Add(A)


            ' Return_Fy multiplies by alpha_MAT alone, so the design stress for prestressed
            ' concrete here is 0.33 times the strength passed in; fc 6 gives 1.98.
            A = New PileSTR_FactorCase
            A.Describe = "Precast prestressed"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRESTRESSED)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            A.alpha_fpc = 0.27
            PILESTR.Add(A)

        End Sub
        Private Sub Set_NYC_2014_NonPrestressedReinf()
            Dim A As PileSTR_FactorCase

            A = New PileSTR_FactorCase
            A.Describe = "Non prestressed reinforcement in compression"
            ' PILETYPE_ALL skips the pile-type test. Because the list does not contain
            ' PILETYPE_DRIVEN, the driving-condition test is skipped too, so driven piles at any
            ' driving condition match. Example: Fy 60 gives 0.4 × 60 = 24, under the cap.
            A.PileType.Add(PILETYPE_ALL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            ' The cap of 30 on 0.4 × Fy is reached at Fy 75; above that this case gives a flat 30.
            A.HasMaxFyALL = -1
            A.MaxFyALL = 30
            PILESTR.Add(A)
        End Sub
        Private Sub Set_NYC_2014_StructuralSteel()
            Dim A As PileSTR_FactorCase

            ' Internal steel of a cased caisson, micropile or drilled pile. Such a pile also
            ' matches the PILETYPE_ALL row below, which has the same 0.5 factor and cap 32. For Fy
            ' 50 both rows give 25, so the result is 25 either way.
            A = New PileSTR_FactorCase
            A.Describe = "Cores within concrete-filled pipes or tubes"
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileType.Add(PILETYPE_DRILLED)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            ' The cap of 32 on 0.5 × Fy is reached at Fy 64.
            A.MaxFyALL = 32
            A.MustHaveExtCasing.Add(A.Casing_Required)
            PILESTR.Add(A)

            ' PILETYPE_ALL and no casing list mean every internal-steel compression member under
            ' NYC 2014 matches this row, including driven piles at any driving condition and
            ' helical piles. Internal steel in compression therefore always finds at least this
            ' row here.
            A = New PileSTR_FactorCase
            A.Describe = "Pipes, tubes or H piles, where justified in accordance with Section 1808.2.10"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_ALL)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            PILESTR.Add(A)


            ' External steel of a micropile at 0.4, with the cap of 32 reached at Fy 80. Fy 70
            ' gives 28; Fy 90 gives 36, which is capped to 32. Micropiles are not listed in the
            ' next row, so this is the only NYC 2014 compression row for their external steel.
            A = New PileSTR_FactorCase
            A.Describe = "Pipes or tubes for micropiles"
            A.PileType.Add(PILETYPE_MICROPILE)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            PILESTR.Add(A)

            ' External steel for the listed non-micropile types, at 0.35 capped at 16. Because
            ' PILETYPE_DRIVEN is listed, a driven pile must be at driving condition 0 to match.
            A = New PileSTR_FactorCase
            A.Describe = "Other pipes, tubes"
            A.PileType.Clear()
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.35
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            ' The cap of 16 on 0.35 × Fy is reached at about Fy 45.7; above that this case gives a
            ' flat 16.
            A.MaxFyALL = 16
            PILESTR.Add(A)

            ' LoadType_ALL lets this one row serve both compression and tension; the tension
            ' routines add no timber row of their own. Example: a timber strength of 1.5 gives
            ' 0.54.
            A = New PileSTR_FactorCase
            A.Describe = "Timber piles"
            A.PileType.Add(PILETYPE_DRIVEN)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_TIMBER)
            A.HasMaxFy = False
            A.alpha_MAT = Math.Round(0.36, 3)
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)

            ' This row is reached only through H.IsHelical, because IsApplicable checks a helical
            ' pile against PILETYPE_HELICAL rather than its install method. No cap is set, so the
            ' factor stays a plain 0.6.
            A = New PileSTR_FactorCase
            A.Describe = "Helical piles"
            A.PileType.Add(PILETYPE_HELICAL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)
        End Sub
        Private Sub Set_NYC_2014_NonPrestressedReinf_Tension()
            Dim A As PileSTR_FactorCase

            ' With Fy 60, a micropile or caisson of diameter 14 or less gets 0.6 × 60 = 36 from
            ' this row, and no cap reduces it.
            A = New PileSTR_FactorCase
            A.Describe = "Non prestressed reinforcement in tension within micropiles or caissons less than 14 inches in diameter"
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileType.Add(PILETYPE_CAISSON)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            ' The split at 14 gives diameters up to and including 14 alpha_MAT 0.6 with no cap.
            ' Larger diameters go to the next case, at 0.5 capped to 24, which is reached at Fy
            ' 48.
            A.AppliesToMaxSize = True
            A.MaxPileSize = 14
            PILESTR.Add(A)

            ' At diameter 16 with Fy 60, this row gives 0.5 × 60 = 30, capped to 24. At exactly 14
            ' the min test fails, so the 0.6 row above applies instead and the result is 36.
            A = New PileSTR_FactorCase
            A.Describe = "Other conditions (micropile-caissons)"
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileType.Add(PILETYPE_CAISSON)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMaxFyALL = -1
            A.MaxFyALL = 24
            A.AppliesToMinSize = True
            A.MinPileSize = 14
            PILESTR.Add(A)

            ' Drilled, CFA, drilled-in-displacement and driven piles get 0.5 capped at 24 at any
            ' diameter. A driven pile must be at driving condition 0, because PILETYPE_DRIVEN is
            ' listed.
            A = New PileSTR_FactorCase
            A.Describe = "Other conditions (drilled piles, CFA, driven)"
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.PileType.Add(PILETYPE_DRIVEN)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMaxFyALL = -1
            A.MaxFyALL = 24
            PILESTR.Add(A)
        End Sub
        Private Sub Set_NYC_2014_StructuralSteel_Tension()
            Dim A As PileSTR_FactorCase

            ' Unlike the compression core row, this tension row lists caissons only and sets no
            ' casing rule, so both cased and uncased caisson cores match.
            A = New PileSTR_FactorCase
            A.Describe = "Cores within concrete-filled pipes or tubes"
            A.PileType.Add(PILETYPE_CAISSON)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            PILESTR.Add(A)

            ' PILETYPE_ALL and no casing list mean every internal-steel member in tension matches,
            ' at 0.5 capped at 32. For a caisson this gives the same value as the row above, so
            ' the minimum does not change.
            A = New PileSTR_FactorCase
            A.Describe = "Pipes, tubes or H piles, where justified in accordance with Section 1808.2.10"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_ALL)
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            PILESTR.Add(A)


            ' Micropiles are included here, so their external steel gets 0.35 capped at 16 in
            ' tension, against 0.4 capped at 32 in compression. Example with Fy 50: tension gives
            ' 16, compression gives 20.
            A = New PileSTR_FactorCase
            A.Describe = "Other pipes, tubes, or micropiles"
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_MICROPILE)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.35
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 16
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Helical piles"
            A.PileType.Add(PILETYPE_HELICAL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)
        End Sub


        Public Sub Set_AASHTO_LRFD6()
            Decribe = "AASHTO LRFD 6th"
            ' After clearing, the routines append driven steel with timber, then cast-in-place
            ' concrete and rebar, then micropile rows, then non-driven steel.
            PILESTR.Clear()
            MyID = ID_AASHTO_LRFD_6
            Set_AASHTO_LRFD6_DRIVEN_STEEL()
            Set_AASHTO_LRFD6_CastInPlace()
            Set_AASHTO_LRFD6_MICROPILE()
            Set_AASHTO_LRFD6_Steel_NonDriven()

        End Sub

        Private Sub Set_AASHTO_LRFD6_DRIVEN_STEEL()
            Dim A As PileSTR_FactorCase

            ' Six rows follow: one H-pile row and one pipe/HSS row for each of driving conditions
            ' 2, 1 and 0. Each is limited to PILETYPE_DRIVEN and external steel, so the
            ' driving-condition test in IsApplicable chooses among them.
            A = New PileSTR_FactorCase
            A = New PileSTR_FactorCase
            A.Describe = "H-piles severe driving, piles subject to damage"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_H_PILE)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            ' Only driven piles with H.PileDriveConditions equal to 2 match this row.
            A.PileDrivingConditions = 2

            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Pipe-piles and HSS severe driving, piles subject to damage"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_Pipe_Pile)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_HSS)
            A.PileShape.Add(PILESHAPETYPE_HEXAGON)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            A.PileDrivingConditions = 2

            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "H-piles good driving"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_H_PILE)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            ' Condition 1 rows. For Fy 50 this H-pile row gives 0.6 × 50 = 30, and the pipe/HSS
            ' row below gives 0.7 × 50 = 35.
            A.PileDrivingConditions = 1

            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Pipe-piles and HSS severe driving"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_Pipe_Pile)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_HSS)
            A.PileShape.Add(PILESHAPETYPE_HEXAGON)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.7
            A.HasMinFy = False
            A.PileDrivingConditions = 1

            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "H-piles undamaged"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_H_PILE)
            ' Marked LoadType_ALL, so this row also applies in tension, whereas the pipe/HSS row
            ' for condition 0 is compression only.
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.7
            A.HasMinFy = False
            A.PileDrivingConditions = 0
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Pipe-piles and HSS undamaged"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_Pipe_Pile)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_HSS)
            A.PileShape.Add(PILESHAPETYPE_HEXAGON)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.8
            A.HasMinFy = False
            A.PileDrivingConditions = 0
            PILESTR.Add(A)

            A = New PileSTR_FactorCase

            ' PileDrivingConditions stays 0, so only driven piles at driving condition 0 match
            ' this row.
            A.Describe = "Steel 6.5.4.2, Driven Internal"
            A.UnitSystem = 1 'doesn t matter
            A.LoadingType = MOD_Loading.LoadType_ALL 'doesn t matter
            A.PileType.Add(PILETYPE_DRIVEN)
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            ' With no MaxFy, MinFy or cap, Return_Fy returns 0.9 × Fy here, so Fy 50 gives 45.
            A.alpha_MAT = 0.9
            A.HasMinFy = False
            A.alpha_fpc = 0
            PILESTR.Add(A)

            ' The AASHTO timber row is appended by this driven-steel routine, so any code that
            ' calls this routine also gets the timber row.
            A = New PileSTR_FactorCase
            A.Describe = "Timber piles"
            A.PileType.Add(PILETYPE_DRIVEN)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_TIMBER)
            A.HasMaxFy = False
            A.alpha_MAT = Math.Round(0.36, 3)
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)
        End Sub

        Private Sub Set_AASHTO_LRFD6_MICROPILE()
            Dim A As PileSTR_FactorCase

            A = New PileSTR_FactorCase
            A = New PileSTR_FactorCase
            ' Micropile external steel at 0.75 for both load types, with no cap: Fy 80 gives 60.
            ' The driving-condition test does not apply, since the row does not list
            ' PILETYPE_DRIVEN.
            A.Describe = "Pile cased length-Steel"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_H_PILE)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_Pipe_Pile)
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.75
            A.HasMinFy = False
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            ' Internal steel of a micropile takes the same 0.75 in tension and compression, so Fy
            ' 50 gives 37.5.
            A.Describe = "Pile uncased length-Steel internal"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_H_PILE)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_Pipe_Pile)
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.75
            A.HasMinFy = False
            PILESTR.Add(A)

            ' Micropile concrete or grout in compression. Plain concrete and the four
            ' cast-in-place codes take 0.75, so fc 4 gives 3.
            A = New PileSTR_FactorCase  'going to use cased/uncased length on piemember for design strength assessme
            A.Describe = "Concrete/grout"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_MICROPILE)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_OTHER_PERMANENT_CASING_OR_ROCK)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_WITHOUT_PERMANENT_CASING)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.75
            A.HasMinFy = False
            PILESTR.Add(A)


            ' Rebar in micropiles takes 0.75 for both load types, so Fy 60 gives 45.
            A = New PileSTR_FactorCase
            A.Describe = "Pile rebar"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_MICROPILE)
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.75
            A.HasMinFy = False
            PILESTR.Add(A)

        End Sub
        Private Sub Set_AASHTO_LRFD6_CastInPlace()
            Dim A As PileSTR_FactorCase

            ' Lists PILETYPE_DRIVEN and leaves PileDrivingConditions at 0, so for driven piles
            ' this row applies only at condition 0.
            A = New PileSTR_FactorCase
            A.Describe = "Concrete resistance factors according to 5.5.4.1.1"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_DRIVEN)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.MaterialType.Add(PILETYPE_MAT_CONC)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_OTHER_PERMANENT_CASING_OR_ROCK)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_WITHOUT_PERMANENT_CASING)
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRECAST)
            A.HasMaxFy = False
            ' Micropiles are not listed in this row, so micropile concrete takes 0.75 from the
            ' micropile routine instead of 0.7. For the listed types, fc 5 gives 3.5.
            A.alpha_MAT = 0.7
            A.HasMinFy = False
            A.alpha_fpc = 0
            PILESTR.Add(A)

            ' No PileType is given, so this row applies to prestressed concrete in any pile type.
            A = New PileSTR_FactorCase
            A.Describe = "Concrete resistance factors according to 5.5.4.1.1"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRESTRESSED)
            A.HasMaxFy = False
            A.alpha_MAT = 0.7
            A.HasMinFy = False
            A.alpha_fpc = 0.27
            PILESTR.Add(A)

            ' Rebar for the listed non-micropile types at 0.7 in both load types: Fy 60 gives 42.
            ' Because PILETYPE_DRIVEN is listed, a driven pile matches only at driving condition
            ' 0.
            A = New PileSTR_FactorCase
            A.Describe = "Pile rebar"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.PileType.Add(PILETYPE_DRIVEN)
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.7
            A.HasMinFy = False
            PILESTR.Add(A)

        End Sub
        Private Sub Set_AASHTO_LRFD6_Steel_NonDriven()
            Dim A As PileSTR_FactorCase

            ' Listing both external and internal steel lets one row cover casing and core for the
            ' non-driven pile types listed.
            A = New PileSTR_FactorCase
            A.Describe = "Steel 6.5.4.2"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_ALL 'doesn t matter
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.PileType.Add(PILETYPE_DRILLED)
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            ' 0.9 with no caps, so Fy 50 gives 45. Steel of driven piles and micropiles comes from
            ' their own routines.
            A.alpha_MAT = 0.9
            A.HasMinFy = False
            A.alpha_fpc = 0
            PILESTR.Add(A)

        End Sub

        ''' <summary>
        ''' The reinforcement and both tension routines are shared with IBC 2021, so a change there
        ''' changes both codes.
        ''' </summary>
        Public Sub Set_IBC_2015_Building_Code()
            Decribe = "International Building Code 2015"
            PILESTR.Clear()
            MyID = ID_IBC_2015
            ' As with NYC 2014, rows are appended as compression concrete, compression rebar,
            ' compression steel with timber and helical rows, then tension rebar and tension
            ' steel.
            Set_IBC_2015_CastInPlace()
            Set_IBC_2015_NonPrestressedReinf()
            Set_IBC_2015_StructuralSteel()
            Set_IBC_2015_NonPrestressedReinf_Tension()
            Set_IBC_2015_StructuralSteel_Tension()

        End Sub

        Private Sub Set_IBC_2015_CastInPlace()
            Dim A As PileSTR_FactorCase
            ' Only cased code-9 piles reach this pair of rows. An uncased code-9 pile matches no
            ' IBC 2015 row, so ReturnDesignFy_Material gives 0 for it.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place with a permanent casing in accordance with table 1810.3.2.6"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            A.alpha_fpc = 0
            ' Paired with the next case, which takes the diameters above 16 at alpha_MAT 0.33.
            A.MaxPileSize = 16  '406
            A.AppliesToMaxSize = True
            A.MustHaveExtCasing.Add(A.Casing_Required)
            A.AppliesToMinCasingSize = True
            A.MinCasignSize = 0.068
            A.AppliesMinRatioFyToFc = True
            A.MinRatioExtFyToFc = 6
            A.DetailRequirements = "1. The design shall no use the casing to resist any portion of the axial load imposed." & vbNewLine &
        "2. The casign shall have a sealed tip and be mandrel driven." & vbNewLine &
        "3. The thickness of the casing shall not be less than manufacturer's standard gage No. 14 (0.0068 inch) (1.75mm)" & vbNewLine &
        "4. The casign shall be seamless or provided with seams of strength equal to the basic material and be of a configuration that will provide confinement to the cast-in-place concrete." & vbNewLine &
        "5. The ratio of steel yield strength (Fy) to specified compressive strenght (fc) shall not be less than six." & vbNewLine &
        "6. The nominal diameter of the element shall not be greater than 16 inches (406mm)."
            PILESTR.Add(A)


            ' The filters match the row above except for the diameter test. A cased code-9 pile of
            ' 18 fails the max test there and passes the min test here, giving 0.33 × fc.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place with a permanent casing in accordance with table 1810.3.2.6, but does not meet max size"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            A.alpha_fpc = 0
            A.MinPileSize = 16  '406
            A.AppliesToMinSize = True
            A.MustHaveExtCasing.Add(A.Casing_Required)
            A.AppliesToMinCasingSize = True
            A.MinCasignSize = 0.068
            A.AppliesMinRatioFyToFc = True
            A.MinRatioExtFyToFc = 6
            A.DetailRequirements = "1. The design shall no use the casing to resist any portion of the axial load imposed." & vbNewLine &
                "2. The casign shall have a sealed tip and be mandrel driven." & vbNewLine &
                "3. The thickness of the casing shall not be less than manufacturer's standard gage No. 14 (0.0068 inch) (1.75mm)" & vbNewLine &
                "4. The casign shall be seamless or provided with seams of strength equal to the basic material and be of a configuration that will provide confinement to the cast-in-place concrete." & vbNewLine &
                "5. The ratio of steel yield strength (Fy) to specified compressive strenght (fc) shall not be less than six." & vbNewLine &
                "6. The nominal diameter of the element shall not be greater than 16 inches (406mm)."
            PILESTR.Add(A)


            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place in a pipe, tube, other permanent casing or rock in accordance with section 1810.3.2.7"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_OTHER_PERMANENT_CASING_OR_ROCK)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            PILESTR.Add(A)

            ' Uncased cast-in-place concrete takes 0.3 with no limits, so fc 4 gives 1.2.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place without a permanent casing"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_WITHOUT_PERMANENT_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.3
            A.HasMinFy = False
            PILESTR.Add(A)

            ' Precast non-prestressed concrete takes 0.33 for every install method and casing
            ' state.
            A = New PileSTR_FactorCase
            A.Describe = "Precast non-prestressed"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRECAST)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            PILESTR.Add(A)


            ' Prestressed concrete (code 5) takes 0.33. Return_Fy applies alpha_MAT only, so fc 6
            ' gives 1.98.
            A = New PileSTR_FactorCase
            A.Describe = "Precast non-prestressed"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRESTRESSED)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            A.alpha_fpc = 0.27
            PILESTR.Add(A)
        End Sub
        Private Sub Set_IBC_2015_NonPrestressedReinf()
            Dim A As PileSTR_FactorCase

            ' Rebar in compression for every pile type at 0.4, capped at 30: Fy 60 gives 24, and
            ' Fy 80 gives 32, which is capped to 30. IBC 2021 also calls this routine.
            A = New PileSTR_FactorCase
            A.Describe = "Non prestressed reinforcement in compression"
            A.PileType.Add(PILETYPE_ALL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 30
            PILESTR.Add(A)
        End Sub
        Private Sub Set_IBC_2015_StructuralSteel()
            Dim A As PileSTR_FactorCase

            ' Cased internal steel in caissons, micropiles and drilled piles. It has the same 0.5
            ' factor and cap as the PILETYPE_ALL row below, so it adds a report entry but does not
            ' lower the result.
            A = New PileSTR_FactorCase
            A.Describe = "Cores within concrete-filled pipes or tubes"
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileType.Add(PILETYPE_DRILLED)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            A.MustHaveExtCasing.Add(A.Casing_Required)
            PILESTR.Add(A)

            ' PILETYPE_ALL and no casing list make this 0.5 row apply to every internal-steel
            ' compression member, driven and helical ones included.
            A = New PileSTR_FactorCase
            A.Describe = "Pipes, tubes or H piles, where justified in accordance with Section 1810.3.2.8"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_ALL)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            A.LoadTestToBePerformed = True
            A.DetailRequirements = "1. Geotechnical investigation in accordance with Section 1803." & vbNewLine &
            "2. Load tests in accordance with Section 1810.3.3.1.2, regardless of the load supported by the element." & vbNewLine &
            "The design and installation of the deep foundations shall be under the direct supervision of a registered design professional knowledgeable in the field of soil mechanics and deep foundations who shall submit a report to the building official statting that the elements as installed satisfy the design criteria."
            PILESTR.Add(A)


            ' Micropile external steel at 0.4 capped at 32, so Fy 70 gives 28.
            A = New PileSTR_FactorCase
            A.Describe = "Pipes or tubes for micropiles"
            A.PileType.Add(PILETYPE_MICROPILE)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            PILESTR.Add(A)

            ' External steel for driven, caisson and drilled piles: Fy 36 gives 0.35 × 36 = 12.6,
            ' under the cap of 16. A driven pile needs driving condition 0.
            A = New PileSTR_FactorCase
            A.Describe = "Other pipes, tubes, or H piles driven"
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_DRILLED)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.35
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 16
            PILESTR.Add(A)

            ' Casing_MustNotBePresent limits this row to piles whose HasExtCasingB is False. That
            ' is how uncased cores of these types are held to the cap of 16.
            A = New PileSTR_FactorCase
            A.Describe = "Other pipes, tubes, or H piles"
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_MICROPILE)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.35
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 16
            A.MustHaveExtCasing.Add(A.Casing_MustNotBePresent)
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Timber piles"
            A.PileType.Add(PILETYPE_DRIVEN)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_TIMBER)
            A.HasMaxFy = False
            A.alpha_MAT = Math.Round(0.36, 3)
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)


            A = New PileSTR_FactorCase
            A.Describe = "Helical piles"
            A.PileType.Add(PILETYPE_HELICAL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)
        End Sub
        Private Sub Set_IBC_2015_NonPrestressedReinf_Tension()
            Dim A As PileSTR_FactorCase

            ' These are the same two diameter-split rows as in NYC 2014. At Fy 60, diameter 12
            ' gives 36, and diameter 18 gives 30, capped to 24.
            A = New PileSTR_FactorCase
            A.Describe = "Non prestressed reinforcement in tension within micropiles or caissons less than 14 inches in diameter"
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileType.Add(PILETYPE_CAISSON)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            ' The split at 14 gives diameters up to and including 14 alpha_MAT 0.6 with no cap.
            ' Larger diameters go to the next case, at 0.5 capped to 24.
            A.AppliesToMaxSize = True
            A.MaxPileSize = 14
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Other conditions (micropile-caissons)"
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileType.Add(PILETYPE_CAISSON)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMaxFyALL = -1
            A.MaxFyALL = 24
            A.AppliesToMinSize = True
            A.MinPileSize = 14
            PILESTR.Add(A)

            ' Same filters and values as the NYC 2014 row for drilled, CFA,
            ' drilled-in-displacement and driven piles: 0.5 capped at 24, and driven piles only at
            ' condition 0.
            A = New PileSTR_FactorCase
            A.Describe = "Other conditions (micropile-caissons)"
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.PileType.Add(PILETYPE_DRIVEN)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMaxFyALL = -1
            A.MaxFyALL = 24
            PILESTR.Add(A)


        End Sub
        Private Sub Set_IBC_2015_StructuralSteel_Tension()
            Dim A As PileSTR_FactorCase
            ' Three rows follow: internal steel for every pile type, external steel for the listed
            ' types including micropiles, and helical steel. There is no caisson-only core row
            ' like the one in the NYC tension tables.
            A = New PileSTR_FactorCase
            A = New PileSTR_FactorCase
            A.Describe = "Pipes, tubes or H piles, where justified in accordance with Section 1810.3.2.8"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_ALL)
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            A.LoadTestToBePerformed = True
            A.DetailRequirements = "1. Geotechnical investigation in accordance with Section 1803." & vbNewLine &
            "2. Load tests in accordance with Section 1810.3.3.1.2, regardless of the load supported by the element." & vbNewLine &
            "The design and installation of the deep foundations shall be under the direct supervision of a registered design professional knowledgeable in the field of soil mechanics and deep foundations who shall submit a report to the building official statting that the elements as installed satisfy the design criteria."
            PILESTR.Add(A)
            ' External steel in tension at 0.35 capped at 16, so Fy 50 gives 16. A driven pile
            ' must be at condition 0.
            A = New PileSTR_FactorCase
            A.Describe = "Other pipes, tubes, or micropiles"
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_MICROPILE)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.35
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 16
            PILESTR.Add(A)
            A = New PileSTR_FactorCase
            A.Describe = "Helical piles"
            A.PileType.Add(PILETYPE_HELICAL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)
        End Sub


        ''' <summary>
        ''' Unlike the other codes, this neither clears PILESTR nor sets MyID, so it adds its cases
        ''' to whatever the object already holds. SetStandard does not call it.
        ''' </summary>
        Public Sub Set_Caltrans()
            Decribe = "CALTRANS BRIDGE DESIGN 2003"
            Set_Caltrans_Conc()
            Set_Caltrans_Steel()
            Set_Caltrans_Timber()
        End Sub
        Public Sub Set_Caltrans_Steel()
            Dim A As PileSTR_FactorCase

            ' IsApplicable compares MustHaveExtCasing by value. Concrete_MustNotBePresent is 2,
            ' the same value as Casing_MustNotBePresent, so this row matches only piles whose
            ' HasExtCasingB is False.
            A = New PileSTR_FactorCase
            A.Describe = "External steel pipe not filled with concrete"
            A.PileType.Add(PILETYPE_ALL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_H_PILE)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_HSS)
            A.PileShape.Add(MOD_Pile.PILESHAPETYPE_Pipe_Pile)
            A.PileShape.Add(PILESHAPETYPE_HEXAGON)
            A.HasMaxFy = False
            ' 0.28 with no cap: Fy 36 gives 10.08. HasMaxFyALL is left at 0, so Return_Fy skips
            ' the cap step.
            A.alpha_MAT = 0.28
            A.MustHaveExtCasing.Add(A.Concrete_MustNotBePresent)
            A.ConsiderNetSteel = True
            ' In VB the / operator is floating-point division, so 1 / 16 is 0.0625, not an integer
            ' 0.
            A.SteelReduction = 1 / 16
            PILESTR.Add(A)


            ' No casing rule, PILETYPE_ALL and LoadType_ALL, so internal steel and rebar under
            ' Caltrans take 0.28 for every pile type and load type. Example: Fy 60 gives 16.8.
            A = New PileSTR_FactorCase
            A.Describe = "Internal steel member and reinforcement"
            A.PileType.Add(PILETYPE_ALL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.MaterialType.Add(PILETYPE_MAT_REBAR)
            A.alpha_MAT = 0.28
            PILESTR.Add(A)

        End Sub
        Public Sub Set_Caltrans_Conc()
            Dim A As PileSTR_FactorCase
            ' PILETYPE_ALL makes this row apply to every pile type, helical included.
            A = New PileSTR_FactorCase
            A.Describe = "Concrete in tubes or rock"
            A.PileType.Add(PILETYPE_ALL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_OTHER_PERMANENT_CASING_OR_ROCK)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING)
            A.HasMaxFy = False
            ' For the listed concrete codes in compression, fc 4 gives 0.4 × 4 = 1.6.
            A.alpha_MAT = 0.4
            PILESTR.Add(A)

            ' Uncased cast-in-place and precast concrete take 0.33, so fc 5 gives 1.65.
            A = New PileSTR_FactorCase
            A.Describe = "Concrete regular, or precast"
            A.PileType.Add(PILETYPE_ALL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_WITHOUT_PERMANENT_CASING)
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRECAST)
            A.alpha_MAT = 0.33
            PILESTR.Add(A)


            ' Listing PILETYPE_DRIVEN limits this row to driven piles. Because
            ' PileDrivingConditions stays 0, it also limits the row to driving condition 0.
            A = New PileSTR_FactorCase
            A.Describe = "Prestressed concrete"
            A.PileType.Add(PILETYPE_DRIVEN)

            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRESTRESSED)
            A.alpha_MAT = 0.33
            A.alpha_fpc = 0.27
            PILESTR.Add(A)
        End Sub
        Public Sub Set_Caltrans_Timber()
            Dim A As PileSTR_FactorCase

            A = New PileSTR_FactorCase
            A = New PileSTR_FactorCase
            A.Describe = "Timber piles"
            A.PileType.Add(PILETYPE_DRIVEN)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_TIMBER)
            A.HasMaxFy = False
            A.alpha_MAT = Math.Round(0.36, 3)
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)

        End Sub

        ''' <summary>
        ''' Only the cast-in-place and compression steel cases are separate; the reinforcement and
        ''' tension cases come from the IBC 2015 routines.
        ''' </summary>
        Public Sub Set_IBC_2021_Building_Code()
            Decribe = "International Building Code 2021"
            PILESTR.Clear()
            MyID = ID_IBC_2021
            ' The shared IBC 2015 routines create new row objects on this instance, so the IBC
            ' 2021 list holds its own copies of those rows.
            Set_IBC_2021_CastInPlace()
            Set_IBC_2015_NonPrestressedReinf()
            Set_IBC_2021_StructuralSteel()
            Set_IBC_2015_NonPrestressedReinf_Tension()
            Set_IBC_2015_StructuralSteel_Tension()

        End Sub

        Private Sub Set_IBC_2021_CastInPlace()
            Dim A As PileSTR_FactorCase
            ' These rows match Set_IBC_2015_CastInPlace value for value, but they are a separate
            ' copy, so editing one routine leaves the other code unchanged.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place with a permanent casing in accordance with table 1810.3.2.6"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            A.alpha_fpc = 0
            ' Paired with the next case, which takes the diameters above 16 at alpha_MAT 0.33.
            A.MaxPileSize = 16  '406
            A.AppliesToMaxSize = True
            A.MustHaveExtCasing.Add(A.Casing_Required)
            A.AppliesToMinCasingSize = True
            A.MinCasignSize = 0.068
            A.AppliesMinRatioFyToFc = True
            A.MinRatioExtFyToFc = 6
            A.DetailRequirements = "1. The design shall no use the casing to resist any portion of the axial load imposed." & vbNewLine &
        "2. The casign shall have a sealed tip and be mandrel driven." & vbNewLine &
        "3. The thickness of the casing shall not be less than manufacturer's standard gage No. 14 (0.0068 inch) (1.75mm)" & vbNewLine &
        "4. The casign shall be seamless or provided with seams of strength equal to the basic material and be of a configuration that will provide confinement to the cast-in-place concrete." & vbNewLine &
        "5. The ratio of steel yield strength (Fy) to specified compressive strenght (fc) shall not be less than six." & vbNewLine &
        "6. The nominal diameter of the element shall not be greater than 16 inches (406mm)."
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place with a permanent casing in accordance with table 1810.3.2.6, but does not meet max size"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            A.alpha_fpc = 0
            A.MinPileSize = 16  '406
            A.AppliesToMinSize = True
            A.MustHaveExtCasing.Add(A.Casing_Required)
            A.AppliesToMinCasingSize = True
            A.MinCasignSize = 0.068
            A.AppliesMinRatioFyToFc = True
            A.MinRatioExtFyToFc = 6
            A.DetailRequirements = "1. The design shall no use the casing to resist any portion of the axial load imposed." & vbNewLine &
        "2. The casign shall have a sealed tip and be mandrel driven." & vbNewLine &
        "3. The thickness of the casing shall not be less than manufacturer's standard gage No. 14 (0.0068 inch) (1.75mm)" & vbNewLine &
        "4. The casign shall be seamless or provided with seams of strength equal to the basic material and be of a configuration that will provide confinement to the cast-in-place concrete." & vbNewLine &
        "5. The ratio of steel yield strength (Fy) to specified compressive strenght (fc) shall not be less than six." & vbNewLine &
        "6. The nominal diameter of the element shall not be greater than 16 inches (406mm)."
            PILESTR.Add(A)


            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place in a pipe, tube, other permanent casing or rock in accordance with section 1810.3.2.7"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_OTHER_PERMANENT_CASING_OR_ROCK)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place without a permanent casing"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_WITHOUT_PERMANENT_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.3
            A.HasMinFy = False
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Precast non-prestressed"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRECAST)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            PILESTR.Add(A)


            A = New PileSTR_FactorCase
            A.Describe = "Precast non-prestressed"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRESTRESSED)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            A.alpha_fpc = 0.27
            PILESTR.Add(A)
        End Sub
        Private Sub Set_IBC_2021_StructuralSteel()
            Dim A As PileSTR_FactorCase

            ' Same rows and values as Set_IBC_2015_StructuralSteel, including the uncased-core row
            ' with Casing_MustNotBePresent, kept as a separate copy.
            A = New PileSTR_FactorCase
            A.Describe = "Cores within concrete-filled pipes or tubes"
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileType.Add(PILETYPE_DRILLED)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            A.MustHaveExtCasing.Add(A.Casing_Required)
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Pipes, tubes or H piles, where justified in accordance with Section 1810.3.2.8"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_ALL)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            A.LoadTestToBePerformed = True
            A.DetailRequirements = "1. Geotechnical investigation in accordance with Section 1803." & vbNewLine &
            "2. Load tests in accordance with Section 1810.3.3.1.2, regardless of the load supported by the element." & vbNewLine &
            "The design and installation of the deep foundations shall be under the direct supervision of a registered design professional knowledgeable in the field of soil mechanics and deep foundations who shall submit a report to the building official statting that the elements as installed satisfy the design criteria."
            PILESTR.Add(A)


            ' Micropile external steel at 0.4 capped at 32 with no diameter limit, so Fy 90 gives
            ' 36, capped to 32.
            A = New PileSTR_FactorCase
            A.Describe = "Pipes or tubes for micropiles"
            A.PileType.Add(PILETYPE_MICROPILE)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            PILESTR.Add(A)

            ' External steel for driven, caisson and drilled piles. Fy 46 gives 16.1, just over
            ' the cap, so 16 is returned.
            A = New PileSTR_FactorCase
            A.Describe = "Other pipes, tubes, or H piles driven"
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_DRILLED)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.35
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 16
            PILESTR.Add(A)

            ' Uncased internal steel of caissons, drilled piles and micropiles is capped at 16 by
            ' this row, while the PILETYPE_ALL row allows up to 32. The smaller value wins.
            A = New PileSTR_FactorCase
            A.Describe = "Other pipes, tubes, or H piles"
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_MICROPILE)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.35
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 16
            A.MustHaveExtCasing.Add(A.Casing_MustNotBePresent)
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Timber piles"
            A.PileType.Add(PILETYPE_DRIVEN)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_TIMBER)
            A.HasMaxFy = False
            A.alpha_MAT = Math.Round(0.36, 3)
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Helical piles"
            A.PileType.Add(PILETYPE_HELICAL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)

        End Sub

        ''' <summary>
        ''' Only the cast-in-place, compression steel and steel tension cases are separate; the
        ''' reinforcement and rebar tension cases come from the NYC 2014 routines.
        ''' </summary>
        Public Sub Set_NYC_2022_Building_Code()

            Decribe = "NYC Building Code 2022"
            PILESTR.Clear()
            MyID = ID_NYC_2022
            ' NYC 2022 reuses the NYC 2014 rebar routines, so its rebar rows have the same values
            ' as NYC 2014.
            Set_NYC_2022_CastInPlace()
            Set_NYC_2014_NonPrestressedReinf()
            Set_NYC_2022_StructuralSteel()
            Set_NYC_2014_NonPrestressedReinf_Tension()
            Set_NYC_2022_StructuralSteel_Tension()

        End Sub
        Private Sub Set_NYC_2022_CastInPlace()
            Dim A As PileSTR_FactorCase


            ' Same values as the NYC 2014 cast-in-place rows; only the section cited in this
            ' description differs. The pair splits at diameter 16, with 0.4 below and 0.33 above.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place with a permanent casing in accordance with Section 1812.5.2"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            A.alpha_fpc = 0
            A.MustHaveExtCasing.Add(A.Casing_Required)
            A.AppliesToMinCasingSize = True
            A.MinCasignSize = 0.068
            A.AppliesMinRatioFyToFc = True
            A.MinRatioExtFyToFc = 6
            A.DetailRequirements = "1. The design shall no use the casing to resist any portion of the axial load imposed." & vbNewLine &
        "2. The casign shall have a sealed tip and be mandrel driven." & vbNewLine &
        "3. The thickness of the casing shall not be less than manufacturer's standard gage No. 14 (0.0068 inch) (1.75mm)" & vbNewLine &
        "4. The casign shall be seamless or provided with seams of strength equal to the basic material and be of a configuration that will provide confinement to the cast-in-place concrete." & vbNewLine &
        "5. The ratio of steel yield strength (Fy) to specified compressive strenght (fc) shall not be less than six." & vbNewLine &
        "6. The nominal diameter of the element shall not be greater than 16 inches (406mm)."
            ' Paired with the next case, which takes the diameters above 16 at alpha_MAT 0.33.
            A.AppliesToMaxSize = True
            A.MaxPileSize = 16
            PILESTR.Add(A)

            ' Example: a cased code-9 pile of 24 takes 0.33 × fc here, so fc 5 gives 1.65.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place with a permanent casing but casing is included in capacity"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING_IGNORE_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            A.alpha_fpc = 0
            A.MustHaveExtCasing.Add(A.Casing_Required)
            A.AppliesToMinCasingSize = True
            A.MinCasignSize = 0.068
            A.AppliesToMinSize = True
            A.MinPileSize = 16
            A.DetailRequirements = "1. The design shall no use the casing to resist any portion of the axial load imposed." & vbNewLine &
        "2. The casign shall have a sealed tip and be mandrel driven." & vbNewLine &
        "3. The thickness of the casing shall not be less than manufacturer's standard gage No. 14 (0.0068 inch) (1.75mm)" & vbNewLine &
        "4. The casign shall be seamless or provided with seams of strength equal to the basic material and be of a configuration that will provide confinement to the cast-in-place concrete." & vbNewLine &
        "5. The ratio of steel yield strength (Fy) to specified compressive strenght (fc) shall not be less than six." & vbNewLine &
        "6. The nominal diameter of the element is greater than 16 inches (406mm)."
            PILESTR.Add(A)


            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place in a pipe, tube, other permanent casing or rock"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_OTHER_PERMANENT_CASING_OR_ROCK)
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_PERMANENT_CASING)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            PILESTR.Add(A)

            ' As in NYC 2014, plain concrete code 0 shares the uncased 0.3 row, so fc 5 gives 1.5.
            A = New PileSTR_FactorCase
            A.Describe = "Cast-in-place concrete without a permanent casing"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_CAST_IN_PLACE_WITHOUT_PERMANENT_CASING)
            A.MaterialType.Add(PILETYPE_MAT_CONC)
            A.HasMaxFy = False
            A.alpha_MAT = 0.3
            A.HasMinFy = False
            PILESTR.Add(A)


            A = New PileSTR_FactorCase
            A.Describe = "Precast non-prestressed"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRECAST)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            PILESTR.Add(A)
            A = New PileSTR_FactorCase
            A.Describe = "Precast prestressed"
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_CONC_PRESTRESSED)
            A.HasMaxFy = False
            A.alpha_MAT = 0.33
            A.HasMinFy = False
            A.alpha_fpc = 0.27
            PILESTR.Add(A)
        End Sub


        Private Sub Set_NYC_2022_StructuralSteel()
            Dim A As PileSTR_FactorCase

            ' Cased internal steel of caissons, micropiles and drilled piles at 0.5 capped at 32,
            ' the same as in NYC 2014.
            A = New PileSTR_FactorCase
            A.Describe = "Cores within concrete-filled pipes or tubes"
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_MICROPILE)
            A.PileType.Add(PILETYPE_DRILLED)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            A.MustHaveExtCasing.Add(A.Casing_Required)
            PILESTR.Add(A)

            ' PILETYPE_ALL and no casing list mean every internal-steel compression member matches
            ' this 0.5 row, capped at 32.
            A = New PileSTR_FactorCase
            A.Describe = "Pipes, tubes or H piles, where justified in accordance with Section 1810.4.1.5.1"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_ALL)
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            PILESTR.Add(A)


            A = New PileSTR_FactorCase
            A.Describe = "Pipes or tubes for micropiles"
            A.PileType.Add(PILETYPE_MICROPILE)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.4
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            ' With AppliesToMaxSize and a limit of 14, a micropile above 14 skips this case. No
            ' other NYC 2022 compression case lists external steel for a micropile ("Other pipes,
            ' tubes" omits PILETYPE_MICROPILE), so ReturnDesignFy_Material returns 0 for it.
            A.AppliesToMaxSize = True
            A.MaxPileSize = 14
            A.MaxFyALL = 32
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Other pipes, tubes"
            A.PileType.Clear()
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.35
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 16
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Timber piles"
            A.PileType.Add(PILETYPE_DRIVEN)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_ALL
            A.MaterialType.Add(PILETYPE_MAT_TIMBER)
            A.HasMaxFy = False
            A.alpha_MAT = Math.Round(0.36, 3)
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Helical piles"
            A.PileType.Add(PILETYPE_HELICAL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Compression
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)
        End Sub
        Private Sub Set_NYC_2022_StructuralSteel_Tension()
            Dim A As PileSTR_FactorCase

            ' These four tension steel rows have the same filters and values as
            ' Set_NYC_2014_StructuralSteel_Tension, built as separate copies.
            A = New PileSTR_FactorCase
            A.Describe = "Cores within concrete-filled pipes or tubes"
            A.PileType.Add(PILETYPE_CAISSON)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            PILESTR.Add(A)

            A = New PileSTR_FactorCase
            A.Describe = "Pipes, tubes or H piles, where justified in accordance with Section 1810.4.1.5.1"
            A.UnitSystem = 1
            A.PileType.Add(PILETYPE_ALL)
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_INT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.5
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 32
            PILESTR.Add(A)


            A = New PileSTR_FactorCase
            A.Describe = "Other pipes, tubes, or micropiles"
            A.PileType.Add(PILETYPE_CAISSON)
            A.PileType.Add(PILETYPE_DRIVEN)
            A.PileType.Add(PILETYPE_CFA)
            A.PileType.Add(PILETYPE_DRILLED_IN_DISPLACEMENT)
            A.PileType.Add(PILETYPE_DRILLED)
            A.PileType.Add(PILETYPE_MICROPILE)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.35
            A.HasMinFy = False
            A.HasMaxFyALL = -1
            A.MaxFyALL = 16
            PILESTR.Add(A)
            A = New PileSTR_FactorCase
            A.Describe = "Helical piles"
            A.PileType.Add(PILETYPE_HELICAL)
            A.UnitSystem = 1
            A.LoadingType = MOD_Loading.LoadType_Tension
            A.MaterialType.Add(PILETYPE_MAT_STEEL_EXT)
            A.HasMaxFy = False
            A.alpha_MAT = 0.6
            A.HasMinFy = False
            A.HasMaxFyALL = False
            PILESTR.Add(A)
        End Sub

        ''' <summary>
        ''' Built entirely from the LRFD 6th routines, so its factor cases are identical to AASHTO
        ''' LRFD 6th.
        ''' </summary>
        Public Sub Set_AASHTO_LRFD9()
            Decribe = "AASHTO LRFD 9th"
            PILESTR.Clear()
            MyID = ID_AASHTO_LRFD_6
            Set_AASHTO_LRFD6_DRIVEN_STEEL()
            Set_AASHTO_LRFD6_CastInPlace()
            Set_AASHTO_LRFD6_MICROPILE()
            Set_AASHTO_LRFD6_Steel_NonDriven()

        End Sub
        ''' <summary>
        ''' Returns the governing design stress for one material of one pile under this code.
        ''' Example, IBC 2015, internal steel in a drilled pile under compression, Fy 50. With an
        ''' external casing, "Cores within..." and "Pipes, tubes or H piles..." both apply and give
        ''' 0.5 × 50 = 25. Without a casing, "Cores within..." drops out and "Other pipes, tubes, or
        ''' H piles" adds 0.35 × 50 = 17.5, capped to 16, so 16 governs.
        ''' </summary>
        Public Function ReturnDesignFy_Material(ByRef LoadType As Integer, ByRef MyI As ProjectInformation, ByRef Fy As Double, ByRef H As Helical_Pile, ByRef MyDIAM As Double, ByRef MyPileMat As Integer, ByRef HasExtCasingB As Boolean, ByRef MainFyParam As String, ByRef SubScriptS As String, ByRef MyXML As MyXML_Result) As Double
            'the idea is to return the most conservative Fy based on all codes h-pile-driven, pile not driven, number of blows, ect
            Dim MinFy As Double = Fy
            ' Starts False and is set whenever a row applies. It alone decides whether the result
            ' falls back to 0.
            Dim FoundCase As Boolean
            ' Every applicable case is evaluated and the smallest design stress wins. The order of
            ' PILESTR therefore changes only the order of report steps, not the result. Because
            ' MinFy starts at Fy, the result never exceeds Fy when a case applies. Return_Fy
            ' writes its own report lines, so each applicable case appears in MyXML.
            If PILESTR.Count > 0 Then
                For iA As Integer = 0 To PILESTR.Count - 1
                    If PILESTR(iA).IsApplicable(H, LoadType, MyDIAM, MyI, MyPileMat, HasExtCasingB) Then
                        ' Return_Fy receives the original Fy on each pass, not the running
                        ' minimum, so factors and caps from different rows never compound. Two
                        ' rows giving 25 and 16 yield 16, not a product of their factors.
                        Dim MyLocalFy As Double = PILESTR(iA).Return_Fy(Fy, MyI, MyXML, MainFyParam, SubScriptS)
                        MinFy = Math.Min(MinFy, MyLocalFy)
                        FoundCase = True
                    End If
                Next
            End If
            ' When no case applies, the result is 0 rather than Fy, so a material the selected
            ' code does not cover gets no design strength. The same happens when PILESTR is empty.
            If Not FoundCase Then
                MinFy = 0
                '  applicable case of material type: "AASHTO LRFD 6th" and its not defined --> probably need to list complete
            End If
            ReturnDesignFy_Material = MinFy
        End Function
        ''' <summary>
        ''' Returns the smallest ratio of design stress to Fy over the applicable cases. It starts
        ''' at 1, so when no case applies the result is 1, unlike ReturnDesignFy_Material, which
        ''' gives 0. The ratio includes the MaxFyALL cap: Fy 50 reduced to 16 gives 0.32, not the
        ''' alpha_MAT of 0.35. Each call repeats the Return_Fy report steps for every applicable
        ''' case.
        ''' </summary>
        Public Function ReturnDesignAlpha(ByRef LoadType As Integer, ByRef MyI As ProjectInformation, ByRef Fy As Double, ByRef H As Helical_Pile, ByRef MyDIAM As Double, ByRef MyPileMat As Integer, ByRef HasExtCasingB As Boolean, ByRef MainFyParam As String, ByRef SubScriptS As String, ByRef MyXML As MyXML_Result) As Double
            'the idea is to return the most conservative Fy based on all codes h-pile-driven, pile not driven, number of blows, ect
            Dim MinAlpha As Double = 1
            ' With an empty PILESTR the loop is skipped, so the function returns 1 and writes
            ' nothing to MyXML.
            If PILESTR.Count > 0 Then
                For iA As Integer = 0 To PILESTR.Count - 1
                    If PILESTR(iA).IsApplicable(H, LoadType, MyDIAM, MyI, MyPileMat, HasExtCasingB) Then
                        ' With Fy = 0, Return_Fy gives 0 and the ratio is 0/0. That is NaN in
                        ' Double arithmetic, and Math.Min returns NaN when either argument is NaN.
                        MinAlpha = Math.Min(PILESTR(iA).Return_Fy(Fy, MyI, MyXML, MainFyParam, SubScriptS) / Fy, MinAlpha)
                        ' This line is written after every applicable case and shows the running
                        ' minimum, so an earlier line can show a larger factor than the final one.
                        MyXML.Add_TwoParameterFraction("Design stress factor " & Mod_Math.GREEK_ALPHA, SubScriptS & ".des",
                                                       MainFyParam, SubScriptS & ".des", MainFyParam, SubScriptS,
                                                       Math.Round(MinAlpha, MyI.RoundF + 2), " ")
                    End If
                Next
            End If


            ReturnDesignAlpha = MinAlpha
        End Function


    End Class
    ''' <summary>
    ''' A plain holder for a description, a flag with a minimum percent, and a seismic flag. The
    ''' empty constructor leaves them at Nothing, False and 0.
    ''' </summary>
    Public Class SeismicMinPercentages_RC
        Public Describe As String

        Public HasMinRpercent As Boolean
        Public MinRpercent As Double
        Public HasMinRpercent_Seismic As Boolean

        Sub New()

        End Sub
    End Class


    ''' <summary>
    ''' One row of a code's factor table. It holds the filters that decide whether the row applies
    ''' to a pile (load type, casing, pile type, driving condition, material, diameter). It also
    ''' holds the factor and caps that turn Fy into a design stress.
    ''' </summary>
    Public Class PileSTR_FactorCase
        Public Describe As String
        Public DetailRequirements As String
        ''' <summary>
        ''' Holds PILETYPE_ codes. Besides the plain match, a PILETYPE_HELICAL entry is how helical
        ''' piles are matched, and a PILETYPE_DRIVEN entry turns on the driving-condition test.
        ''' </summary>
        Public PileType As New List(Of Integer)
        Public PileShape As New List(Of Integer)
        ''' <summary>
        ''' Left at 0 unless a case sets it, which limits driven piles to condition 0 for any case
        ''' that lists PILETYPE_DRIVEN.
        ''' </summary>
        Public PileDrivingConditions As Integer
        Public LoadingType As Integer
        ''' <summary>
        ''' Aliases of the MOD_Loading load-type values and equal to them by definition, so a row
        ''' may use either name.
        ''' </summary>
        Public Const LoadType_Tension As Integer = MOD_Loading.LoadType_Tension
        Public Const LoadType_ALL As Integer = MOD_Loading.LoadType_ALL
        Public Const LoadType_Comp As Integer = MOD_Loading.LoadType_Compression
        Public Const LoadType_CombinedMN As Integer = MOD_Loading.LoadType_CombinedMN

        ''' <summary>
        ''' These are the values compared with H.PileDriveConditions. In the AASHTO driven steel
        ''' rows, H-piles get alpha_MAT 0.5, 0.6 and 0.7, and pipe/HSS rows get 0.6, 0.7 and 0.8,
        ''' for conditions 2, 1 and 0.
        ''' </summary>
        Public Const PileDriving_Normal As Integer = 0
        Public Const PileDriving_Good As Integer = 1
        Public Const PileDriving_Severe As Integer = 2


        Public MaterialType As New List(Of Integer)
        Public UnitSystem As Integer
        ''' <summary>
        ''' Return_Fy applies this multiplier after the MaxFy and MinFy steps. Its default is 0, so
        ''' a row that left it unset would give a design stress of 0 and pull
        ''' ReturnDesignFy_Material down to 0.
        ''' </summary>
        Public alpha_MAT As Double

        Public HasMaxFy As Boolean
        Public HasMinFy As Boolean


        Public MaxFy As Double
        Public MinFy As Double
        Public alpha_fpc As Double
        ''' <summary>
        ''' Read as a flag in Return_Fy: any nonzero value enables the MaxFyALL cap.
        ''' </summary>
        Public HasMaxFyALL As Double
        ''' <summary>
        ''' Cap on the design stress, in the row's unit system. Return_Fy reads it only when
        ''' HasMaxFyALL is nonzero, and converts it to project units first.
        ''' </summary>
        Public MaxFyALL As Double
        Public AppliesToMaxSize As Boolean
        Public MaxPileSize As Double
        Public AppliesToMinSize As Boolean
        Public MinPileSize As Double
        Public AppliesToMinCasingSize As Boolean
        Public MinCasignSize As Double
        Public ConsiderExternalCasingStrength As Boolean
        Public AppliesMinRatioFyToFc As Boolean
        Public MinRatioExtFyToFc As Double
        Public LoadTestToBePerformed As Boolean
        Public MustHaveExtCasing As New List(Of Integer)
        ''' <summary>
        ''' These are instance fields, not constants, and are only compared by value. The setup code
        ''' reads them through the case being built, e.g. A.Casing_Required. The Concrete_* fields
        ''' use the same values 0, 1 and 2.
        ''' </summary>
        Public Casing_DoesNotMatter As Integer = 0
        Public Casing_Required As Integer = 1
        Public Casing_MustNotBePresent As Integer = 2
        Public MustBeFilled As New List(Of Integer)
        Public Concrete_DoesNotMatter As Integer = 0
        Public Concrete_Required As Integer = 1
        Public Concrete_MustNotBePresent As Integer = 2

        Public ConsiderNetSteel As Boolean
        Public SteelReduction As Double

        ''' <summary>
        ''' Every Set_* routine overwrites this with 1. Their size and stress limits are therefore
        ''' in unit system 1 whatever the project uses, and IsApplicable and Return_Fy convert them
        ''' when MyI.UnitSystem differs.
        ''' </summary>
        Sub New()
            UnitSystem = MOD_3D_Project.GeneralInfo.UnitSystem
        End Sub



        ''' <summary>
        ''' The tests run in a fixed order: load type, casing, pile type, driving condition,
        ''' material code, then minimum and maximum diameter. The diameter unit conversions are
        ''' reached only after every earlier test passes.
        ''' </summary>
        Public Function IsApplicable(ByRef H As Helical_Pile, ByRef MyLoadType As Integer, ByRef MyDIAM As Double, ByRef MyI As ProjectInformation, ByRef MyMatType As Integer, ByRef HasCasingB As Boolean) As Boolean
            ' The pile starts as applicable, and each failed test exits at once with False, so a
            ' case applies only when every test passes.
            IsApplicable = True
            ' A case tied to one load type matches only that type. Any other load type, such as
            ' LoadType_CombinedMN, reaches only cases marked LoadType_ALL.
            If LoadingType <> MOD_Loading.LoadType_ALL Then
                If MyLoadType <> LoadingType Then
                    IsApplicable = False
                    Exit Function
                End If
            End If
            ' MustHaveExtCasing holds Casing_* values. If it is empty, or holds
            ' Casing_DoesNotMatter, the casing test is skipped. Otherwise a cased pile needs
            ' Casing_Required present and Casing_MustNotBePresent absent. An uncased pile needs
            ' the reverse: Casing_MustNotBePresent present and Casing_Required absent. A list
            ' holding both values therefore matches neither kind of pile.
            If MustHaveExtCasing.Count > 0 Then
                If Not MustHaveExtCasing.Contains(Casing_DoesNotMatter) Then
                    If HasCasingB Then
                        If Not MustHaveExtCasing.Contains(Casing_Required) Then
                            IsApplicable = False
                            Exit Function
                        ElseIf MustHaveExtCasing.Contains(Casing_MustNotBePresent) Then
                            IsApplicable = False
                            Exit Function
                        End If
                    Else
                        If MustHaveExtCasing.Contains(Casing_Required) Then
                            IsApplicable = False
                            Exit Function
                        ElseIf Not MustHaveExtCasing.Contains(Casing_MustNotBePresent) Then
                            IsApplicable = False
                            Exit Function
                        End If
                    End If
                End If
            End If
            ' An empty PileType means any pile type, and PILETYPE_ALL also matches every pile,
            ' helical included. Otherwise a helical pile matches only through PILETYPE_HELICAL,
            ' never through its PileInstallMethod.
            If PileType.Count > 0 Then
                If Not PileType.Contains(PILETYPE_ALL) Then
                    If H.IsHelical Then
                        If Not PileType.Contains(PILETYPE_HELICAL) Then
                            IsApplicable = False
                            Exit Function
                        End If
                    Else
                        ' A non-helical pile matches when its PileInstallMethod is one of the
                        ' listed PILETYPE_ values.
                        If Not PileType.Contains(H.PileInstallMethod) Then
                            If Not PileType.Contains(H.PileInstallMethod) Then
                                IsApplicable = False
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            ' For a driven pile, any case that lists PILETYPE_DRIVEN also needs an exact match on
            ' driving condition. Cases that never set PileDrivingConditions keep 0, so for a
            ' driven pile they apply only when H.PileDriveConditions is 0. Cases whose PileType is
            ' empty or lists only PILETYPE_ALL skip this test.
            If H.PileInstallMethod = PILETYPE_DRIVEN AndAlso PileType.Contains(PILETYPE_DRIVEN) Then
                ' Example: a driven pile at condition 2 passes here for the AASHTO "H-piles severe
                ' driving" row, which sets 2. It fails for the AASHTO "Pile rebar" row, which
                ' lists PILETYPE_DRIVEN and keeps 0.
                If H.PileDriveConditions <> PileDrivingConditions Then
                    IsApplicable = False
                    Exit Function
                End If
            End If
            ' Unlike PileType, an empty MaterialType matches nothing. Each case must list every
            ' material code it covers, and the match is on the exact integer.
            If Not MaterialType.Contains(MyMatType) Then
                IsApplicable = False
                Exit Function
            End If
            If Not H.IsHelical Then
                If PileShape.Count > 0 Then
                    Select Case H.PileShape
                        Case Is = 1 'PIPE PILE
                    End Select
                End If

            End If

            ' The two size tests treat the boundary differently. A diameter equal to MinPileSize
            ' fails the min test, while one equal to MaxPileSize passes the max test. For the
            ' cast-in-place pairs split at 16, a diameter of exactly 16 takes the alpha 0.4 case
            ' and 16.5 takes the 0.33 case.
            If AppliesToMinSize Then
                Dim MinMyLocal As Double = MinPileSize
                Dim LocalDiam As Double = MyDIAM
                ' UnitSystem values are 1-based; subtracting 1 gives the index into
                ' ModMain.UnitConvert. The project diameter is scaled into the case's unit system,
                ' so the limits keep the units they were entered in.
                If MyI.UnitSystem <> Me.UnitSystem Then
                    LocalDiam *= ModMain.UnitConvert(MyI.UnitSystem - 1).D / ModMain.UnitConvert(Me.UnitSystem - 1).D
                End If
                If LocalDiam <= MinMyLocal Then
                    IsApplicable = False
                    Exit Function
                End If
            End If
            If AppliesToMaxSize Then
                Dim MaxMyLocal As Double = MaxPileSize
                Dim LocalDiam As Double = MyDIAM
                If MyI.UnitSystem <> Me.UnitSystem Then
                    LocalDiam *= ModMain.UnitConvert(MyI.UnitSystem - 1).D / ModMain.UnitConvert(Me.UnitSystem - 1).D
                End If
                If LocalDiam > MaxMyLocal Then
                    IsApplicable = False
                    Exit Function
                End If
            End If
        End Function
        ''' <summary>
        ''' Reads this row's fields and its arguments and assigns none of them; its results are the
        ''' return value and the entries written to MyXML. Each call adds at least three report
        ''' steps, and two more when the MaxFyALL cap is on.
        ''' </summary>
        Public Function Return_Fy(ByRef FyMAT As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MainParam As String, ByRef SubcriptS As String) As Double
            Dim MyLocalFy As Double = FyMAT
            ' Rounding to RoundF + 2 applies only to the reported values; the arithmetic carries
            ' the unrounded strength.
            MyXML.Add_SimpleEqual("Defined material strength " & MainParam, SubcriptS, Math.Round(MyLocalFy, MyI.RoundF + 2), MyI.UnitFy)
            If HasMaxFy Then

                Dim MaxMyLocal As Double = MaxFy
                ' Here the case limit is scaled into the project's units instead. MyLocalFy stays
                ' in project units throughout, which lets every report line use MyI.UnitFy.
                If MyI.UnitSystem <> Me.UnitSystem Then
                    MaxMyLocal *= ModMain.UnitConvert(Me.UnitSystem - 1).fc / ModMain.UnitConvert(MyI.UnitSystem - 1).fc
                End If
                MyXML.Add_SimpleEqual("Maximum material strength limited to " & MainParam, SubcriptS & ".max", Math.Round(MaxMyLocal, MyI.RoundF + 2), MyI.UnitFy)
                MyLocalFy = Math.Min(MyLocalFy, MaxMyLocal)
            End If
            If HasMinFy Then

                Dim MinMyLocal As Double = MyLocalFy
                If MyI.UnitSystem <> Me.UnitSystem Then
                    MinMyLocal *= ModMain.UnitConvert(Me.UnitSystem - 1).fc / ModMain.UnitConvert(MyI.UnitSystem - 1).fc
                End If
                MyXML.Add_SimpleEqual("Minimum design strength " & MainParam, SubcriptS & ".des.min", Math.Round(MinMyLocal, MyI.RoundF + 2), MyI.UnitFy)
                If MyLocalFy < MinMyLocal Then
                    MyLocalFy = 0
                    MyXML.Add_SimpleText("Material does not meet minimum code strength requirements, strength set to  zero.")
                End If
            End If

            ' This is the strength after the MaxFy and MinFy steps and before alpha_MAT.
            MyXML.Add_SimpleEqual("Adjusted material strength " & MainParam, SubcriptS & ".1", Math.Round(MyLocalFy, MyI.RoundF + 2), MyI.UnitFy)


            ' alpha_MAT is applied after the MaxFy and MinFy adjustments, so those limits act on
            ' the material strength, while MaxFyALL below acts on the design stress. Example: the
            ' helical cases give 0.6 × 36 = 21.6.
            MyLocalFy *= alpha_MAT
            MyXML.Add_TwoParameterMultiply("Design stress " & MainParam, SubcriptS & ".des",
                                           Math.Round(alpha_MAT, 3), "", MainParam, SubcriptS & ".1",
                                           Math.Round(MyLocalFy, MyI.RoundF + 2), MyI.UnitFy)



            ' HasMaxFyALL is a Double used as a flag. The cases assign it -1 or False, and False
            ' converts to 0, so any nonzero value turns the cap on. The cap acts on the design
            ' stress after alpha_MAT, not on the material strength. Example in unit system 1: Fy
            ' 50 with alpha_MAT 0.35 gives 17.5, which is capped to 16; Fy 36 with alpha_MAT 0.5
            ' gives 18, which stays under a cap of 32.
            If HasMaxFyALL <> 0 Then
                ' Example: an NYC 2014 micropile with external steel Fy 90 reaches this point at
                ' 0.4 × 90 = 36. The cap of 32 cuts it to 32, and the report shows both values.
                Dim MaxALLFY As Double = MaxFyALL
                If MyI.UnitSystem <> Me.UnitSystem Then
                    MaxALLFY *= ModMain.UnitConvert(Me.UnitSystem - 1).fc / ModMain.UnitConvert(MyI.UnitSystem - 1).fc
                End If

                MyXML.Add_SimpleEqual("Design stress limited to " & MainParam, SubcriptS & ".des.max", Math.Round(MaxALLFY, MyI.RoundF + 2), MyI.UnitFy)
                MyLocalFy = Math.Min(MyLocalFy, MaxALLFY)
                ' After the cap, the design stress is written a second time, so the report shows
                ' it both before and after limiting.
                MyXML.Add_SimpleEqual("Design stress " & MainParam, SubcriptS & ".des",
                                      Math.Round(MyLocalFy, MyI.RoundF + 2), MyI.UnitFy)


            End If

            Return_Fy = MyLocalFy
        End Function

    End Class
End Module
