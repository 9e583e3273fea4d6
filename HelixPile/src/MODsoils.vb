' Builds and prints the project's soil table. ResetMySoils fills a soil list with eight default
' materials, derives earth-pressure, at-rest and nail parameters from each one's own values, and
' converts every entry from the base unit set into the project's unit system. PrintSoils builds a
' soil array into a grid of strings, draws it as a ruled table on a print page, and returns the
' height it used. Smaller helpers reset a soil's test fields, compare two soils and apply
' SOIL_Statistical pairwise across two lists. The module also holds integer codes for soil types,
' p-y models, rock types and rock strength classes.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Math
Imports System.Windows.Forms
Imports HelixPile.ModMain
Imports HelixPile.MOD_3D_Project
Imports HelixPile.ModUnits
Imports HelixPile.MODsoils
Imports HelixPile.Polygons2D
Imports HelixPile.modPiles
Imports HelixPile.ModMain.FileOperations

Partial Module MODsoils

    ''' <summary>
    ''' Holds the highest index used, not the count: ResetMySoils sets it to 7 and then creates
    ''' entries 0 through 7, eight in all.
    ''' </summary>
    Public Nsoils As Integer 'number of defined soils
    ''' <summary>
    ''' Soil type codes; PrintSoils fills the Su column only for SOIL_TYPE_CLAY and prints N/A for
    ''' every other type.
    ''' </summary>
    Public Const SOIL_TYPE_SAND As Integer = 0, SOIL_TYPE_CLAY As Integer = 1, SOIL_TYPE_SILT As Integer = 2, SOIL_TYPE_GRAVEL As Integer = 3
    Public Const SOIL_TYPE_IGM As Integer = 4, SOIL_TYPE_ROCK As Integer = 5
    Public Const SOIL_CHARACTER_FINE_SANDS As Integer = 0, SOIL_CHARACTER_MEDIUM_SANDS As Integer = 1, SOIL_CHARACTER_COARSE_SAND As Integer = 2
    Public Const PYmodel_Sand_API As Integer = 0
    Public Const PYmodel_Sand_Reese As Integer = 1
    Public Const PYmodel_Silt_Reese As Integer = 2
    Public Const PYmodel_StiffClayNW As Integer = 3
    Public Const PYmodel_StiffClayW As Integer = 4
    Public Const PYmodel_WeakRockReese As Integer = 5
    Public Const PYmodel_SoftClay As Integer = 6

    'rock types
    Public Const ROCK_TYPE_NOTDEFINED = 0
    ''' <summary>
    ''' Rock type codes are not contiguous (no 10, 11, 20 or 22 to 25 here), so code must match
    ''' values rather than walk a numeric range. ROCK_TYPE_gabbro and ROCK_TYPE_granite also serve
    ''' as plain numbers in PrintSoils, so changing them changes that printout.
    ''' </summary>
    Public Const ROCK_TYPE_Limestone = 1
    Public Const ROCK_TYPE_Marble = 2
    Public Const ROCK_TYPE_Mudstone = 3
    Public Const ROCK_TYPE_Siltstone = 4
    Public Const ROCK_TYPE_Shale = 5
    Public Const ROCK_TYPE_Slate = 6
    Public Const ROCK_TYPE_Sandstone = 7
    Public Const ROCK_TYPE_Quartzite = 8
    Public Const ROCK_TYPE_Andesite = 9
    Public Const ROCK_TYPE_Rhyolite = 12
    Public Const ROCK_TYPE_amphibole = 13
    Public Const ROCK_TYPE_gabbro = 14
    Public Const ROCK_TYPE_gneiss = 15
    Public Const ROCK_TYPE_granite = 16
    Public Const ROCK_TYPE_Rorite = 17
    Public Const ROCK_TYPE_QuartzDiorite = 18
    Public Const ROCK_TYPE_WoodbineShale = 19
    Public Const ROCK_TYPE_Breccia = 21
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
    Public Const ROCK_Type_Gypsum = 36

    'General item rock strength:
    Public Const Item_RockType_NotDefined As Integer = -1
    ''' <summary>
    ''' Strength classes run from 0 for very weak to 5 for extremely strong, with -1 for not
    ''' defined.
    ''' </summary>
    Public Const Item_Rock_VeryWeak As Integer = 0
    Public Const Item_Rock_Weak As Integer = 1
    Public Const Item_Rock_MediumStrong As Integer = 2
    Public Const Item_Rock_Strong As Integer = 3
    Public Const Item_Rock_VeryStrong As Integer = 4
    Public Const Item_Rock_ExtremelyStrong As Integer = 5

    Public SoilsDatabaseDirectoryForStability As String = ""
    Public PerformStabilityCheck As Boolean = False

    ''' <summary>
    ''' Discards whatever MySoils held and rebuilds it with eight defaults, indices 0 to 7. Values
    ''' are written in the units of UnitConvert(0) and converted only at the end, so new defaults
    ''' must be entered in that base set; MyI is read only for its UnitSystem. Each entry's own
    ''' block sets its identity and main strengths, and a shared loop afterwards fills derived and
    ''' test fields for all of them.
    ''' </summary>
    Public Sub ResetMySoils(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySoils As List(Of Soil))
        Nsoils = 7
        Dim k As Integer
        MySoils.Clear()

        ' Nsoils is the top index, so the loop adds Nsoils + 1 soils; the indexed assignments
        ' below rely on index 7 existing.
        For k = 0 To Nsoils
            MySoils.Add(New Soil(False))
        Next

        ' Index 1 is filled before index 0; the order has no effect because each block writes only
        ' its own entry. Entries 0 and 1 share the name F and description but differ in type (clay
        ' versus sand), colour, permeability, E and e50.
        MySoils(1).SoilType = SOIL_TYPE_SAND
        MySoils(1).Name = "F"
        MySoils(1).Description = "Miscellaneous fill"
        MySoils(1).c = 0.0
        MySoils(1).FR = 30.0
        MySoils(1).yAngle = 0.0
        MySoils(1).gt = 120.0
        MySoils(1).gd = 120.0
        MySoils(1).UseInVariation = False
        MySoils(1).Color = Color.Khaki
        MySoils(1).Kx = 0.1
        MySoils(1).Kz = 0.1
        ' Model is written as 0.0 though PrintSoils compares it with ElasticModel values; Option
        ' Strict Off allows the implicit conversion.
        MySoils(1).Model = 0.0
        MySoils(1).IsDrained = True
        MySoils(1).IsUndrained = False
        MySoils(1).E = 300.0
        MySoils(1).rEur = 3.0
        MySoils(1).m = 0.5
        MySoils(1).v = 0.35
        MySoils(1).vur = 0.2
        MySoils(1).Pref = 2.0
        MySoils(1).Eoed = 300.0
        MySoils(1).Cv = 100.0
        MySoils(1).Ch = 300.0
        MySoils(1).Cc = 0.5
        MySoils(1).Cr = 0.05
        MySoils(1).e0 = 0.5
        MySoils(1).kReese = 30.0
        MySoils(1).e50 = 0.0
        MySoils(1).f = 20.0
        MySoils(1).Bond = 20.0

        MySoils(0).SoilType = SOIL_TYPE_CLAY
        MySoils(0).Name = "F"
        MySoils(0).Description = "Miscellaneous fill"
        MySoils(0).c = 0.0
        MySoils(0).FR = 30.0
        MySoils(0).yAngle = 0.0
        MySoils(0).gt = 120.0
        MySoils(0).gd = 120.0
        MySoils(0).UseInVariation = False
        MySoils(0).Color = Color.Coral
        MySoils(0).Kx = 0.01
        MySoils(0).Kz = 0.01
        MySoils(0).Bond = 20.0
        MySoils(0).Model = 0.0
        MySoils(0).IsDrained = True
        MySoils(0).IsUndrained = False
        MySoils(0).E = 200.0
        MySoils(0).rEur = 3.0
        MySoils(0).m = 0.5
        MySoils(0).v = 0.35
        MySoils(0).vur = 0.2
        MySoils(0).Pref = 2.0
        MySoils(0).Eoed = 300.0
        MySoils(0).Cv = 100.0
        MySoils(0).Ch = 300.0
        MySoils(0).Cc = 0.5
        MySoils(0).Cr = 0.05
        MySoils(0).e0 = 0.5
        MySoils(0).kReese = 30.0
        MySoils(0).e50 = 0.01
        MySoils(0).f = 20.0

        ' FR is 0 here, so the shared loop below hands Rankine_Ka and Rankine_Kp an angle of 0
        ' degrees and KoNC comes out as 1 - sin 0 = 1.0.
        MySoils(2).SoilType = SOIL_TYPE_CLAY
        MySoils(2).Name = "O1"
        MySoils(2).Description = "Soft organic clay/peat"
        MySoils(2).c = 400.0
        MySoils(2).FR = 0.0
        MySoils(2).yAngle = 0.0
        MySoils(2).gt = 105.0
        MySoils(2).gd = 90.0
        MySoils(2).UseInVariation = False
        MySoils(2).Color = Color.LightGreen
        MySoils(2).Kx = 0.01
        MySoils(2).Kz = 0.01
        MySoils(2).Model = 0.0
        MySoils(2).IsDrained = True
        MySoils(2).IsUndrained = True
        MySoils(2).E = 60.0
        MySoils(2).rEur = 3.0
        MySoils(2).m = 0.5
        MySoils(2).v = 0.45
        MySoils(2).vur = 0.2
        MySoils(2).Pref = 2.0
        MySoils(2).Eoed = 60.0
        MySoils(2).Cv = 100.0
        MySoils(2).Ch = 300.0
        MySoils(2).Cc = 0.5
        MySoils(2).Cr = 0.05
        MySoils(2).e0 = 1.5
        MySoils(2).kReese = 0.0
        MySoils(2).e50 = 0.02
        MySoils(2).f = 20.0
        MySoils(2).Bond = 5.0

        Dim I As Integer = 3
        MySoils(I).SoilType = SOIL_TYPE_SILT
        MySoils(I).Name = "O2"
        MySoils(I).Description = "Organic Silt"
        MySoils(I).c = 0.0
        MySoils(I).FR = 28.0
        MySoils(I).yAngle = 0.0
        MySoils(I).gt = 110.0
        MySoils(I).gd = 100.0
        MySoils(I).UseInVariation = False
        MySoils(I).Color = Color.Yellow
        MySoils(I).Kx = 0.05
        MySoils(I).Kz = 0.05
        MySoils(I).Model = 0.0
        MySoils(I).IsDrained = False
        MySoils(I).IsUndrained = True
        MySoils(I).E = 150.0
        MySoils(I).rEur = 3.0
        MySoils(I).m = 0.5
        MySoils(I).v = 0.35
        MySoils(I).vur = 0.2
        MySoils(I).Pref = 2.0
        MySoils(I).Eoed = 150.0
        MySoils(I).Cv = 100.0
        MySoils(I).Ch = 300.0
        MySoils(I).Cc = 0.5
        MySoils(I).Cr = 0.05
        MySoils(I).e0 = 1.0
        MySoils(I).kReese = 30.0
        MySoils(I).e50 = 0.0
        MySoils(I).f = 20.0
        MySoils(I).Bond = 20.0

        ' This entry is typed SOIL_TYPE_SAND, so PrintSoils shows "N/A" in its
        ' Su column.
        I = 4  ' medium dense sand
        MySoils(I).SoilType = SOIL_TYPE_SAND
        MySoils(I).Name = "S1"
        MySoils(I).Description = "Medium dense sand"
        MySoils(I).c = 0.0
        MySoils(I).FR = 34.0
        MySoils(I).yAngle = 0.0
        MySoils(I).gt = 125.0
        MySoils(I).gd = 105.0
        MySoils(I).UseInVariation = False
        MySoils(I).Color = Color.SandyBrown
        MySoils(I).Kx = 0.01
        MySoils(I).Kz = 0.01
        MySoils(I).Model = 0.0
        MySoils(I).IsDrained = True
        MySoils(I).IsUndrained = False
        MySoils(I).E = 400.0
        MySoils(I).rEur = 3.0
        MySoils(I).m = 0.5
        MySoils(I).v = 0.35
        MySoils(I).vur = 0.2
        MySoils(I).Pref = 2.0
        MySoils(I).Eoed = 400.0
        MySoils(I).Cv = 100.0
        MySoils(I).Ch = 300.0
        MySoils(I).Cc = 0.5
        MySoils(I).Cr = 0.05
        MySoils(I).e0 = 0.6
        MySoils(I).kReese = 50.0
        MySoils(I).e50 = 0.0
        MySoils(I).f = 30.0
        MySoils(I).Bond = 30.0

        I = 5
        MySoils(I).SoilType = SOIL_TYPE_CLAY
        MySoils(I).Name = "V"
        MySoils(I).Description = "Varved clay (glacial)"
        MySoils(I).c = 300.0
        ' Only this entry sets Su here; entries 0 and 2 are also clay, so PrintSoils shows for
        ' them whatever Su the Soil constructor leaves.
        MySoils(I).Su = 1500
        MySoils(I).FR = 28.0
        MySoils(I).yAngle = 0.0
        MySoils(I).gt = 125.0
        MySoils(I).gd = 105.0
        MySoils(I).UseInVariation = False
        MySoils(I).Color = Color.Tan
        MySoils(I).Kx = 0.001
        MySoils(I).Kz = 0.001
        MySoils(I).Model = 0.0
        MySoils(I).IsDrained = False
        MySoils(I).IsUndrained = True
        MySoils(I).E = 300.0
        MySoils(I).rEur = 3.0
        MySoils(I).m = 0.5
        MySoils(I).v = 0.45
        MySoils(I).vur = 0.2
        MySoils(I).Pref = 2.0
        MySoils(I).Eoed = 300.0
        MySoils(I).Cv = 100.0
        MySoils(I).Ch = 300.0
        MySoils(I).Cc = 0.5
        MySoils(I).Cr = 0.05
        MySoils(I).e0 = 0.6
        MySoils(I).kReese = 0.0
        MySoils(I).e50 = 0.005
        MySoils(I).f = 30.0
        MySoils(I).Bond = 30.0

        I = 6
        ' Typed as IGM, so PrintSoils shows N/A for its Su even though c is 200.
        MySoils(I).SoilType = SOIL_TYPE_IGM
        MySoils(I).Name = "GT"
        MySoils(I).Description = "Dense glacial till"
        MySoils(I).c = 200.0
        MySoils(I).FR = 36.0
        MySoils(I).yAngle = 0.0
        MySoils(I).gt = 130.0
        MySoils(I).gd = 110.0
        MySoils(I).UseInVariation = False
        MySoils(I).Color = Color.Teal
        MySoils(I).Kx = 0.01
        MySoils(I).Kz = 0.01
        MySoils(I).Model = 0.0
        MySoils(I).IsDrained = True
        MySoils(I).IsUndrained = False
        MySoils(I).E = 300.0
        MySoils(I).rEur = 3.0
        MySoils(I).m = 0.5
        MySoils(I).v = 0.45
        MySoils(I).vur = 0.2
        MySoils(I).Pref = 2.0
        MySoils(I).Eoed = 300.0
        MySoils(I).Cv = 100.0
        MySoils(I).Ch = 300.0
        MySoils(I).Cc = 0.5
        MySoils(I).Cr = 0.05
        MySoils(I).e0 = 0.6
        MySoils(I).kReese = 100.0
        MySoils(I).e50 = 0.005
        MySoils(I).f = 70.0
        MySoils(I).Bond = 40.0

        I = 7
        MySoils(I).SoilType = SOIL_TYPE_ROCK
        MySoils(I).Name = "R"
        MySoils(I).Description = "Bedrock (good condition)"
        MySoils(I).c = 2000.0
        MySoils(I).FR = 30.0
        MySoils(I).yAngle = 0.0
        MySoils(I).gt = 170.0
        MySoils(I).gd = 160.0
        MySoils(I).UseInVariation = False
        MySoils(I).Color = Color.LightGray
        MySoils(I).Kx = 0.01
        MySoils(I).Kz = 0.01
        MySoils(I).Model = 0.0
        MySoils(I).IsDrained = True
        MySoils(I).IsUndrained = False
        MySoils(I).E = 10000.0
        MySoils(I).rEur = 3.0
        MySoils(I).m = 0.5
        MySoils(I).v = 0.45
        MySoils(I).vur = 0.2
        MySoils(I).Pref = 2.0
        MySoils(I).Eoed = 10000
        MySoils(I).Cv = 100.0
        MySoils(I).Ch = 300.0
        MySoils(I).Cc = 0.5
        MySoils(I).Cr = 0.05
        MySoils(I).e0 = 0.2
        MySoils(I).kReese = 300.0
        MySoils(I).e50 = 0.001
        MySoils(I).f = 200.0
        MySoils(I).Bond = 100.0

        ' Derived and test fields are applied after the individual blocks so they use each entry's
        ' final FR, yAngle, f and Bond. UseInVariation is forced True here, replacing the False
        ' each block set.
        For k = 0 To Nsoils
            MySoils(k).OCR = 1.0
            ' Peak coefficients use FR; the CV pair uses FR minus yAngle. Every default has yAngle
            ' 0, so both pairs come out equal, e.g. Rankine at 34 degrees for S1.
            MySoils(k).KaP = Rankine_Ka(MySoils(k).FR)
            MySoils(k).KpP = Rankine_Kp(MySoils(k).FR)
            MySoils(k).KaCV = Rankine_Ka(MySoils(k).FR - MySoils(k).yAngle)
            MySoils(k).KpCV = Rankine_Kp(MySoils(k).FR - MySoils(k).yAngle)
            MySoils(k).Coefh = 0.5
            MySoils(k).Coefv = 0.5
            ' Kwu, and Ks_Nails below, copy the value f, e.g. 70 for the till entry.
            MySoils(k).Kwu = MySoils(k).f
            MySoils(k).nOCR = 0.5
            ' Converts FR from degrees to radians for Sin. Worked: FR 30 gives 1 - 0.5 = 0.5; FR
            ' 34 gives about 1 - 0.559 = 0.441.
            MySoils(k).KoNC = 1.0 - Sin(MySoils(k).FR * PI / 180)

            MySoils(k).UseInVariation = True
            MySoils(k).qNK = 15.0
            MySoils(k).nSPT = 0.0
            ' The -1.0 given to these test and index fields is the same value
            ' ResetSoilTestParameters writes, so the two routines agree on the starting state.
            MySoils(k).qS = -1.0
            MySoils(k).qC = -1.0

            MySoils(k).MinK = 0.0
            MySoils(k).MinSh = 0.0
            MySoils(k).UseParatieResistance = False
            MySoils(k).FRcv = MySoils(k).FR
            MySoils(k).FRpeak = MySoils(k).FR
            MySoils(k).SVeff = -1.0
            MySoils(k).SVtot = -1.0
            MySoils(k).PIindex = -1.0
            MySoils(k).N60 = -1.0
            MySoils(k).nHammer = 65.0
            MySoils(k).PL = -1.0
            MySoils(k).Ks_Nails = MySoils(k).f
            MySoils(k).SimpleClayType = 0
            ' BondNails is two thirds of Bond: 20 gives about 13.33, 100 gives about 66.67.
            MySoils(k).BondNails = MySoils(k).Bond / 1.5
            MySoils(k).D10 = -1.0
            MySoils(k).D30 = -1.0
            MySoils(k).D60 = -1.0
            MySoils(k).Cu = 4.0
            MySoils(k).Ccc = -1.0
            MySoils(k).eVoid = -1.0
            MySoils(k).gSolids = 2.7
            MySoils(k).LLlimit = -1
            MySoils(k).PLlimit = -1
            MySoils(k).rF = 0.8 'rupture strain of rock
            MySoils(k).eRF = 4 'maximum strain before failure of rock
            MySoils(k).RatioErock_Side = 0.25
            MySoils(k).RatioResidualReduce = 20
            MySoils(k).UseStrainSoftening = False
            MySoils(k).ePeak = 1.5
            MySoils(k).eResidual = 4
        Next k

        ' UnitSystem is 1-based here: system 1 maps to UnitConvert(0), the set the defaults are
        ' written in, and system n to UnitConvert(n - 1). Conversion runs last, after the derived
        ' fields, and covers every list entry via Count rather than Nsoils.
        Dim cF As ModMain.UnitConversion
        cF = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
        For k = 0 To MySoils.Count - 1
            ModifyUnits_Soil(MySoils(k), cF, True)
        Next
    End Sub

    ''' <summary>
    ''' Delegates entirely to Soil.Equals, so the result follows whatever that type's Equals
    ''' compares.
    ''' </summary>
    Public Function CompareSoils(ByVal MyS1 As Soil, ByVal MyS2 As Soil) As Boolean
        Return MyS1.Equals(MyS2)
    End Function

    ''' <summary>
    ''' Draws the soil table with its top-left at (MyXo, MyYo) and returns the vertical space it
    ''' used, so a caller can place the next block below it. The grid is first built as strings in
    ''' MySoilList, indexed (column, row): row 0 holds headings, row 1 unit labels, and rows 2 to
    ''' SoilCount one soil each. Column 0 is never drawn; columns run from 1 to ROCK_TYPE_granite,
    ''' which is 16.
    ''' </summary>
    Public Function PrintSoils(ByVal MySL() As Soil, MyXo As Integer, MyYo As Integer, ByRef ev As System.Drawing.Printing.PrintPageEventArgs) As Integer
        ' SoilCount is the array length; data rows read MySL(i - 1) for i from 2, so element 0 is
        ' never printed. With eight soils, rows 2 to 8 show elements 1 to 7.
        Dim SoilCount As Integer = MySL.GetUpperBound(0) + 1
        Dim Yo As Integer = MyYo
        Dim Xo As Integer = MyXo

        Dim i As Integer
        ' ROCK_TYPE_gabbro supplies 14 as the size; this font is replaced before any text is
        ' drawn.
        Dim f As Font = New System.Drawing.Font("Arial", ROCK_TYPE_gabbro, FontStyle.Bold)         ' Sets up the printing to 14 point Arial font
        Dim pen1 As System.Drawing.Pen = New System.Drawing.Pen(Color.Black)
        Dim x As Single, y As Single, w As Single, h As Single, LY As Single

        Dim str As String
        Dim MyBrush As System.Drawing.SolidBrush = New SolidBrush(Color.Black)
        ' Both bounds use ROCK_TYPE_granite, giving indices 0 to 16: the 16 printed columns plus
        ' an undrawn column 0.
        Dim MySoilList(ROCK_TYPE_granite, SoilCount) As String
        Dim StrL As Integer
        Dim MySidebarWidth(ROCK_TYPE_granite) As Integer

        MySoilList(1, 0) = "Name"
        MySoilList(2, 0) = "g tot"
        MySoilList(3, 0) = "g dry"
        MySoilList(4, 0) = "Frict"
        MySoilList(5, 0) = "c'"
        MySoilList(6, 0) = "Su"
        MySoilList(7, 0) = "Dilat."
        MySoilList(8, 0) = "Eload"
        MySoilList(9, 0) = "rEur"
        MySoilList(ROCK_TYPE_Dolerite, 0) = "kAp"
        MySoilList(ROCK_TYPE_Diabase, 0) = "kPp"
        MySoilList(ROCK_TYPE_Rhyolite, 0) = "kAcv"
        MySoilList(ROCK_TYPE_amphibole, 0) = "kPcv"
        MySoilList(ROCK_TYPE_gabbro, 0) = "Vary"
        MySoilList(ROCK_TYPE_gneiss, 0) = "Spring"
        MySoilList(ROCK_TYPE_granite, 0) = "Color"

        ' Only unit systems 1 and above fill the units row, and the drawing loop reads the Length
        ' of each label, so it needs one of those values. System 1 uses fixed imperial labels;
        ' higher systems take labels from GeneralInfo and leave the rEur unit blank.
        Select Case GeneralInfo.UnitSystem
            Case 1
                MySoilList(1, 1) = "  "
                MySoilList(2, 1) = "(pcf)"
                MySoilList(3, 1) = "(pcf)"
                MySoilList(4, 1) = "(deg)"
                MySoilList(5, 1) = "(psf)"
                MySoilList(6, 1) = "(psf)"
                MySoilList(7, 1) = "(deg)"
                MySoilList(8, 1) = "(ksf)"
                MySoilList(9, 1) = "(ksf)"
                MySoilList(ROCK_TYPE_Dolerite, 1) = "Springs"
                MySoilList(ROCK_TYPE_Diabase, 1) = "Springs"
                MySoilList(ROCK_TYPE_Rhyolite, 1) = "Springs"
                MySoilList(ROCK_TYPE_amphibole, 1) = "Springs"
                MySoilList(ROCK_TYPE_gabbro, 1) = "(True/False)"
                MySoilList(ROCK_TYPE_gneiss, 1) = "Model"
                MySoilList(ROCK_TYPE_granite, 1) = " "
            Case Is >= 2
                MySoilList(1, 1) = "  "
                MySoilList(2, 1) = "(" & GeneralInfo.UnitDS & ")"
                MySoilList(3, 1) = "(" & GeneralInfo.UnitDS & ")"
                MySoilList(4, 1) = "(deg)"
                MySoilList(5, 1) = "(" & GeneralInfo.UnitC & ")"
                MySoilList(6, 1) = "(" & GeneralInfo.UnitC & ")"
                MySoilList(7, 1) = "(deg)"
                MySoilList(8, 1) = "(" & GeneralInfo.UnitE & ")"
                MySoilList(9, 1) = " "
                MySoilList(ROCK_TYPE_Dolerite, 1) = "Springs"
                MySoilList(ROCK_TYPE_Diabase, 1) = "Springs"
                MySoilList(ROCK_TYPE_Rhyolite, 1) = "Springs"
                MySoilList(ROCK_TYPE_amphibole, 1) = "Springs"
                MySoilList(ROCK_TYPE_gabbro, 1) = "c,Fr,Su"
                MySoilList(ROCK_TYPE_gneiss, 1) = "Model"
                MySoilList(ROCK_TYPE_granite, 1) = " "

        End Select

        For i = 2 To SoilCount
            MySoilList(1, i) = MySL(i - 1).Name
            MySoilList(2, i) = CStr(Round(MySL(i - 1).gt, 2))
            MySoilList(3, i) = CStr(Round(MySL(i - 1).gd, 2))
            MySoilList(4, i) = CStr(Round(MySL(i - 1).FR, 2))
            MySoilList(5, i) = CStr(Round(MySL(i - 1).c, 2))
            If MySL(i - 1).SoilType = SOIL_TYPE_CLAY Then
                MySoilList(6, i) = CStr(Round(MySL(i - 1).Su, 2))
            Else
                MySoilList(6, i) = "N/A"

            End If
            MySoilList(7, i) = CStr(Round(MySL(i - 1).yAngle, 2))
            MySoilList(8, i) = CStr(Round(MySL(i - 1).E, 2))
            MySoilList(9, i) = CStr(Round(MySL(i - 1).rEur, 2))
            MySoilList(ROCK_TYPE_Dolerite, i) = CStr(Round(MySL(i - 1).KaP, 2))
            MySoilList(ROCK_TYPE_Diabase, i) = CStr(Round(MySL(i - 1).KpP, 2))
            MySoilList(ROCK_TYPE_Rhyolite, i) = CStr(Round(MySL(i - 1).KaCV, 2))
            MySoilList(ROCK_TYPE_amphibole, i) = CStr(Round(MySL(i - 1).KpCV, 2))
            ' UseInVariation prints as True or False through CStr.
            MySoilList(ROCK_TYPE_gabbro, i) = CStr(MySL(i - 1).UseInVariation)
            ' str starts as N/A and keeps that value when Model matches none of the four
            ' ElasticModel cases.
            str = "N/A"
            Select Case MySL(i - 1).Model
                Case ElasticModel.LinearElastic
                    str = "Linear"
                Case ElasticModel.HyperSimple
                    str = "EXP"
                Case ElasticModel.Hyperbolic
                    str = "SUB"
                Case ElasticModel.SoftSoilCreep
                    str = "SIMC"
            End Select
            MySoilList(ROCK_TYPE_gneiss, i) = str

            MySoilList(ROCK_TYPE_granite, i) = " " 'color
        Next i


        ' Widths are 60 for the name, 50 for the two unit weights and 40 for the rest, so columns
        ' start at Xo, Xo+60, Xo+110, Xo+160 and then every 40.
        MySidebarWidth(1) = 60
        For i = 2 To ROCK_TYPE_granite
            MySidebarWidth(i) = 40
        Next i
        MySidebarWidth(2) = 50
        MySidebarWidth(3) = 50

        x = Xo 'left X coordinate
        StrL = Xo
        ' Width 0 is zero, so the first pass adds nothing and column 1 starts exactly at Xo; each
        ' later pass adds the previous column's width.
        MySidebarWidth(0) = 0
        For i = 1 To ROCK_TYPE_granite
            'first row
            myBrush.Color = Color.Black
            w = MySidebarWidth(i) ' width
            h = 40  ' ver height
            StrL = StrL + MySidebarWidth(i - 1)
            x = StrL 'left X coordinate
            y = Yo 'top Y coordinate
            ev.Graphics.DrawRectangle(pen1, x, y, w, h)
            ' The font switches to italic for the heading and to regular for units and data,
            ' disposing the old one each time; after the loop f is the regular 8-point font the
            ' notes use.
            f.Dispose()
            f = New Font("Times New Roman", 8, FontStyle.Italic)  'change font 
            ' Centres text using an estimate of 2.5 units per character: Name in the 60-wide first
            ' column starts at Xo + 30 - 10 = Xo + 20. Data cells use 3 per character.
            Dim MyStrL As Integer = CInt(x + (w / 2) - (MySoilList(i, 0).Length * 2.5))
            ev.Graphics.DrawString(MySoilList(i, 0), f, myBrush, MyStrL, Yo + 10)
            f.Dispose()
            f = New Font("Times New Roman", 8, FontStyle.Regular)  'change font   
            MyStrL = CInt(x + (w / 2) - ((MySoilList(i, 1).Length) * 2.5))  'length for half string
            ev.Graphics.DrawString(MySoilList(i, 1), f, myBrush, MyStrL, Yo + 25)
            For j = 2 To SoilCount
                ' Data rows sit below the 40-high header, spaced by ROCK_TYPE_Conglomerate; each
                ' cell box is 20 high, with its text 5 below the top.
                LY = y + h + (ROCK_TYPE_Conglomerate * (j - 2))
                ev.Graphics.DrawRectangle(pen1, x, LY, w, 20)
                MyStrL = CInt(x + (w / 2) - (MySoilList(i, j).Length * 3))  'length for half string
                ev.Graphics.DrawString(MySoilList(i, j), f, myBrush, MyStrL, LY + 5)
                If i = ROCK_TYPE_granite Then 'color
                    ' The colour swatch reads Project3D.Soils(j - 1), not MySL, so it matches the
                    ' printed soil only when MySL lines up index for index with Project3D.Soils.
                    ' The brush is set back to black at the start of the next column.
                    myBrush.Color = Project3D.Soils(j - 1).Color
                    ev.Graphics.FillRectangle(myBrush, x + 2, LY + 5, w - 5, 15)
                End If
            Next j
        Next i

        str = "Notes: Su = Undrained Shear Strength used for clays only when undrained modelling is used." & vbCrLf
        str += "Dilatancy & other parameters are used in spring analysis only, some spring parameters are not printed." & vbCrLf
        str += "Spring models: LIN= Linear-Elastic-Perfectly Plastic, EXP: Exponential, SUB: Modulus of Subgrade Reaction " & vbCrLf
        str += "SIMC= Simplified Clay model (not recommended), Suggestion: EXP model provides more realistic modelling."
        myBrush.Color = Color.Black
        ' LY still holds the last data row's top, so the notes start 40 below it; with fewer than
        ' two soils the inner loop never runs, LY stays 0 and the notes land at page Y 40.
        ev.Graphics.DrawString(str, f, myBrush, Xo, LY + 40)
        f.Dispose()
        pen1.Dispose()
        MyBrush.Dispose()

        ' The height is the 40-high header, plus one row spacing for each data row after the
        ' first, plus 60. With eight soils this is 40 + 6 × spacing + 60.
        PrintSoils = CInt(h + (ROCK_TYPE_Conglomerate * (SoilCount - 2)) + 60)
    End Function

    ''' <summary>
    ''' Restores one soil's in-situ and laboratory test fields to the values ResetMySoils uses,
    ''' leaving strength, stiffness and identity untouched. It also resets DR and D50, which
    ''' ResetMySoils does not set.
    ''' </summary>
    Public Sub ResetSoilTestParameters(ByRef S As Soil)
        S.qNK = 15.0
        S.nSPT = 0.0
        S.qS = -1.0
        S.qC = -1.0
        S.SVeff = -1.0
        S.SVtot = -1.0
        S.PIindex = -1.0
        S.N60 = -1.0
        S.DR = -1.0
        S.D50 = -1.0
        S.OCR = 1.0
        S.nHammer = 65.0
    End Sub


    ''' <summary>
    ''' Calls SOIL_Statistical on each pair SL1(i), SL2(i) from iStart to SL1's last index. SL2
    ''' needs at least as many entries as SL1, and an iStart past the end runs nothing.
    ''' </summary>
    Public Sub SOIL_AllSoilsStatistical(ByRef SL1 As List(Of Soil), ByRef SL2 As List(Of Soil), iStart As Integer)
        Dim i As Integer
        For i = iStart To SL1.Count - 1
            Call SOIL_Statistical(SL1(i), SL2(i))
        Next
    End Sub


End Module
