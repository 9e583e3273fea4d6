' Defines a flat catalog of integer codes for menu choices, model items, wall types, analysis
' methods, soil and rock descriptions and problem kinds, plus four small helpers for the
' wall-selection codes. Callers store and compare plain integers, and each group is recognised
' only by its numeric range. ReturnWallChoice turns a zero-based wall index into a wall code, and
' the two ReturnWallNumberIndex overloads turn a wall code back into that index. HasWallChoice
' reports whether a list holds any wall code. All four depend on the wall codes forming one
' unbroken run of values.
Imports System.Collections.Generic
''' <summary>
''' Types declared inside a module are promoted to the enclosing namespace, so other code can name
''' ReasonChoices without the module prefix; each constant is still reached as ReasonChoices.Name.
''' </summary>
Module MOD_DeepEX_ReasonChoices
    ''' <summary>
    ''' Has no instance state; every Const is implicitly Shared and both helpers are Shared, so
    ''' callers use the class name rather than an instance.
    ''' </summary>
    Public Class ReasonChoices

        ''' <summary>
        ''' The negative codes, from -1000 up to -9, never overlap the zero-and-above codes further
        ''' down, so they can sit in the same integer list and still be told apart by sign alone.
        ''' </summary>
        Public Const Item_From As Integer = -1000
        Public Const Item_To As Integer = -999
        ''' <summary>
        ''' Item_Nothing is -1, which is also the index ReturnWallChoice accepts for "all walls";
        ''' for that reason the wall helpers report "not found" with -2 instead of this value.
        ''' </summary>
        Public Const Item_Nothing As Integer = -1
        Public Const Item_PerformAnalysis As Integer = -100
        Public Const Item_PerformSlope As Integer = -99
        Public Const Item_PerformOptimization As Integer = -98

        ''' <summary>
        ''' The seven dimension codes run without gaps from -56 to -50 and stay clear of both the
        ''' -100 block above and the -11 to -9 block below.
        ''' </summary>
        Public Const Item_StickUp As Integer = -56
        Public Const Item_BaseWidth As Integer = -55
        Public Const Item_ItemHeight As Integer = -54
        Public Const Item_DistanceFrom As Integer = -53
        Public Const Item_Diameter As Integer = -52
        Public Const Item_Radius As Integer = -51
        Public Const Item_WallEmbedment As Integer = -50


        Public Const Item_SelectAllItems As Integer = -11
        Public Const Item_ApplyToAllStages As Integer = -10
        Public Const Item_ApplyToThisStage As Integer = -9

        'the items
        Public Const Item_Left As Integer = 0
        Public Const Item_Right As Integer = 1
        Public Const Item_Center As Integer = 2
        Public Const Item_Up As Integer = 3
        Public Const Item_Down As Integer = 4
        Public Const Item_Depth As Integer = 5
        Public Const Item_Elevation As Integer = 6
        Public Const Item_Wall As Integer = 9

        'water
        Public Const Item_Water As Integer = 10
        ''' <summary>
        ''' Each water option follows its group code, so Item_Water is 10 and its three kinds are
        ''' 11, 12 and 13; the water-density group at 30 to 33 uses the same base-plus-variants
        ''' layout.
        ''' </summary>
        Public Const Item_Water_Hydrostatic As Integer = 11
        Public Const Item_Water_SimpleFlow As Integer = 12
        Public Const Item_Water_Flownet As Integer = 13


        Public Const Item_Stage As Integer = 20 'index of 20
        Public Const Item_AllSides As Integer = 21
        Public Const Item_InitialValue As Integer = 22
        Public Const Item_InitialModelElevation As Integer = 23
        Public Const Item_InitialWaterElevation As Integer = 24

        'water density based on water type
        Public Const Item_WaterDensity As Integer = 30
        Public Const Item_WaterFresh As Integer = 31
        Public Const Item_WaterSeaWater As Integer = 32
        Public Const Item_WaterSaltLake As Integer = 33

        ''' <summary>
        ''' Several constants here and further down are written as Double literals with the #
        ''' suffix; each such value is a whole number, so the Integer constant keeps exactly that
        ''' value, for example 99.0# becomes 99.
        ''' </summary>
        Public Const Item_RakerSpacing As Integer = 95
        Public Const Item_StrutSpacing As Integer = 96
        Public Const Item_TiebackSpacing As Integer = 97
        Public Const Item_SupportSpacing As Integer = 98
        Public Const Item_Support As Integer = 99.0#
        Public Const Item_Tieback As Integer = 100.0#
        Public Const Item_Strut As Integer = 101.0#
        Public Const Item_Raker As Integer = 102
        Public Const Item_FloorSlab As Integer = 103.0#
        Public Const Item_FixedSupport As Integer = 104.0#
        Public Const Item_Geogrid As Integer = 106
        Public Const Item_Geotextile As Integer = 107
        Public Const Item_GeoStrip As Integer = 108
        Public Const Item_Heelblock As Integer = 110
        Public Const Item_Walers As Integer = 111
        Public Const Item_SupportElement As Integer = 112
        Public Const Item_Tunnel As Integer = 113
        'general items for 3D
        Public Const Item_Slab3D As Integer = 120
        Public Const Item_WallSegment As Integer = 121
        Public Const Item_WaleSegment As Integer = 122
        Public Const Item_Strut3D As Integer = 123

        ''' <summary>
        ''' Item_AllWalls (124) must stay one below Item_LeftWall (125), and the ten wall codes must
        ''' stay consecutive up to 134. ReturnWallChoice, both ReturnWallNumberIndex overloads and
        ''' HasWallChoice all compute indexes or range bounds from these values, so changing any one
        ''' of them would shift every wall index.
        ''' </summary>
        Public Const Item_AllWalls As Integer = 124
        Public Const Item_LeftWall As Integer = 125.0#
        Public Const Item_2ndWall As Integer = 126
        Public Const Item_3rdWall As Integer = 127
        Public Const Item_4thWall As Integer = 128
        Public Const Item_5thWall As Integer = 129
        Public Const Item_6thWall As Integer = 130
        Public Const Item_7thWall As Integer = 131
        Public Const Item_8thWall As Integer = 132
        Public Const Item_9thWall As Integer = 133
        Public Const Item_10thWall As Integer = 134

        Public Const Item_Tierod As Integer = 150
        Public Const Item_GravityWall As Integer = 151
        Public Const Item_ExistingWallSectionIndex As Integer = 152
        Public Const Item_NewWallTier As Integer = 153


        ''' <summary>
        ''' The wall-type codes fill every value from 200 to 248 with no gaps. However, 246, 247 and
        ''' 248 are declared next to related kinds rather than in numeric order.
        ''' </summary>
        Public Const Item_WallType_SoldierPile_RC As Integer = 200.0#
        Public Const Item_WallType_SoldierPile_SteelBeam_H As Integer = 201
        Public Const Item_WallType_SoldierPile_SteelPipe_Empty As Integer = 202
        Public Const Item_WallType_SoldierPile_SteelPile_Concrete As Integer = 203
        Public Const Item_WallType_SoldierPile_SteelDoubleChannel As Integer = 204
        Public Const Item_WallType_SoldierPile_SteelSingleChannel As Integer = 205
        Public Const Item_WallType_SoldierPile_SoilMix As Integer = 206.0#
        Public Const Item_WallType_SheetPile As Integer = 207
        Public Const Item_WallType_Secant_RC As Integer = 208
        Public Const Item_WallType_Secant_Hbeam As Integer = 209
        Public Const Item_WallType_Secant_Pipe As Integer = 210
        Public Const Item_WallType_Secant_SoilMix As Integer = 211
        Public Const Item_WallType_Secant_DoubleChannel As Integer = 212
        Public Const Item_WallType_Secant_SingleChannel As Integer = 213
        Public Const Item_WallType_Tangent_RC As Integer = 214.0#
        Public Const Item_WallType_Tangent_Hbeam As Integer = 215
        Public Const Item_WallType_Tangent_PipesConcrete As Integer = 216
        Public Const Item_WallType_Tangent_DoubleChannels As Integer = 217
        Public Const Item_WallType_Tangent_SoilMix As Integer = 218
        Public Const Item_WallType_Tangent_SingleChannel As Integer = 219
        Public Const Item_WallType_Diaphragm_RECT As Integer = 220
        Public Const Item_WallType_SPTC_Hbeam As Integer = 221
        Public Const Item_WallType_SPTC_PIPES As Integer = 222
        Public Const Item_WallType_SPTC_DoubleChannels As Integer = 223
        Public Const Item_WallType_SPTC_SingleChannels As Integer = 224
        Public Const Item_WallType_SPTC_DoubleBeams As Integer = 247
        Public Const Item_WallType_Custom As Integer = 225.0#
        Public Const Item_WallType_Combined_SheetPile_SingleH As Integer = 226.0#
        Public Const Item_WallType_Combined_SheetPile_DoubleH As Integer = 227.0#
        Public Const Item_WallType_Combined_SheetPile_Pipes As Integer = 228.0#
        Public Const Item_WallType_Combined_SheetPile_PipeFilledConcrete As Integer = 246.0#
        Public Const Item_WallType_Diaphragm_Tsection As Integer = 229.0#
        Public Const Item_WallType_Diaphragm_TsectionInverted As Integer = 230.0#
        Public Const Item_WallType_SheetPiles_BoxZ As Integer = 231
        Public Const Item_WallType_SheetPiles_DoubleBoxU As Integer = 232.0#
        Public Const Item_WallType_SoldierPile_TimberPile As Integer = 233.0#
        Public Const Item_WallType_Secant_RC_Reinforced2nd As Integer = 234.0#
        Public Const Item_WallType_Secant_Hbeam_Reinforced2nd As Integer = 235.0#
        Public Const Item_WallType_SoldierPile_HS As Integer = 236.0#
        Public Const Item_WallType_SECANT_HS As Integer = 237
        Public Const Item_WallType_TANGENT_HS As Integer = 238.0#
        Public Const Item_WallType_SheetTimber As Integer = 239
        Public Const Item_WallType_SoldierPile_RECT As Integer = 240.0#
        Public Const Item_WallType_SheetVinyl As Integer = 241.0#
        Public Const Item_WallType_SoldierPile_TimberRect As Integer = 242.0#
        Public Const Item_WallType_SoldierPile_DOUBLE_H_BEAM As Integer = 243.0#
        Public Const Item_WallType_SECANT_DOUBLE_H_BEAM As Integer = 244.0#
        Public Const Item_WallType_CORRUGATED_SHEET As Integer = 245.0#
        Public Const Item_WallType_STEELPLATE As Integer = 248

        ''' <summary>
        ''' Item_Surcharge is the group code at 300, and the three surcharge kinds follow it at 301
        ''' to 303.
        ''' </summary>
        Public Const Item_Surcharge As Integer = 300.0#
        Public Const Item_LineLoad As Integer = 301
        Public Const Item_WallSurcharge As Integer = 302
        Public Const Item_FieldSurcharge As Integer = 303


        Public Const Item_Order As Integer = 400

        Public Const Item_SoilTypes As Integer = 500
        Public Const Item_Soil As Integer = 501
        Public Const Item_Boring As Integer = 502
        Public Const Item_SPT As Integer = 503
        Public Const Item_CPT As Integer = 504
        Public Const Item_DefinedSoilParameters As Integer = 505

        Public Const Item_Wizard2D As Integer = 599

        Public Const Item_Excavation As Integer = 600
        Public Const Item_ExcavationWidth As Integer = 601

        Public Const Item_SOE_SHAPE_RECT As Integer = 602.0#

        Public Const Item_AddNewDesignSection As Integer = 888
        Public Const Item_AddNewLinkedDesignSection As Integer = 899

        ''' <summary>
        ''' The four analysis-method codes are consecutive, from 900 to 903.
        ''' </summary>
        Public Const Item_Analysis_LEM As Integer = 900
        Public Const Item_Analysis_NonLinearSprings As Integer = 901
        Public Const Item_Analysis_Combined As Integer = 902
        Public Const Item_Analysis_FEM As Integer = 903

        ''' <summary>
        ''' The 1000 to 1013 run mixes drive choices (1000 to 1007) and resisting choices (1008 to
        ''' 1011), then adds two more drive choices at 1012 and 1013. Later drive and resisting
        ''' codes continue from 1060 onward rather than filling this run.
        ''' </summary>
        Public Const Item_Analysis_DriveKa As Integer = 1000
        Public Const Item_Analysis_DriveKo As Integer = 1001
        Public Const Item_Analysis_DrivePeck As Integer = 1002
        Public Const Item_Analysis_DriveKaTrapezoid As Integer = 1003
        Public Const Item_Analysis_DriveTwoStepRectangular As Integer = 1004
        Public Const Item_Analysis_DriveCustom As Integer = 1005
        Public Const Item_Analysis_DriveFHWA As Integer = 1006
        Public Const Item_Analysis_IncludeWallfriction As Integer = 1007

        Public Const Item_Analysis_Resisting_Kp As Integer = 1008
        Public Const Item_Analysis_Resisting_Ko As Integer = 1009
        Public Const Item_Analysis_Resisting_KoTimesFactor As Integer = 1010
        Public Const Item_Analysis_Resisting_KpDivided As Integer = 1011 'this is divided be FS, i.e., 1/5 if FS = 5

        Public Const Item_Analysis_DriveAASHTOtemp As Integer = 1012
        Public Const Item_Analysis_DriveFluidPressures As Integer = 1013


        ''' <summary>
        ''' The wall property codes 2000 to 2008 reuse the numbers of the soil description codes
        ''' from 2000 on. For example, Item_WallBeam and Item_Soil_Sand are both 2000, so a stored
        ''' value can only be read correctly together with the group it was chosen from.
        ''' </summary>
        Public Const Item_WallBeam As Integer = 2000.0#
        Public Const Item_WallReinforcement As Integer = 2001.0#
        Public Const Item_WallSpacing As Integer = 2002.0#
        Public Const Item_WallRebarSize As Integer = 2003.0#
        Public Const Item_WallRebarNumbers As Integer = 2004.0#
        Public Const Item_WallReinforcementLeftSide As Integer = 2005.0#
        Public Const Item_WallReinforcementRightSide As Integer = 2006.0#
        Public Const Item_WallLength As Integer = 2007.0#
        Public Const Item_WallTop As Integer = 2008.0#

        ''' <summary>
        ''' Holds 3033, the same integer as Item_RockType_Diorite, so the two can only be told apart
        ''' by where the value is used.
        ''' </summary>
        Public Const Item_WhoIsYourDaddy As Integer = 3033

        Public Const Item_Analysis_DriveAdaptive As Integer = 1060
        Public Const Item_Analysis_Resisting_KpUser As Integer = 1061
        Public Const Item_Analysis_Resisting_KpPassiveSlope As Integer = 1062
        Public Const Item_Analysis_Resisting_NORVODEX As Integer = 1063

        Public Const Item_Analysis_DriveKaKo As Integer = 1070.0#

        Public Const Item_Analysis_DriveKaMult As Integer = 1075


        Public Const Item_Analysis_DriveEAB As Integer = 1078 'fem eab drive
        Public Const Item_Analysis_DriveNORVODEX As Integer = 1079 'fem wmasta drive, same as temporary load rectangular
        Public Const Item_Analysis_DriveNYDEP As Integer = 1080 'NYDEP for MSE wall backfill
        Public Const Item_Analysis_DriveCTA_2017 As Integer = 1081
        Public Const Item_Analysis_DriveSchabel1982 As Integer = 1082

        Public Const Item_Analysis_MSE As Integer = 1083

        Public Const Item_Analysis_Wall_Blum As Integer = 1100
        Public Const Item_Analysis_Wall_SimpleSpan As Integer = 1101
        Public Const Item_Analysis_Wall_SimpleSpanNegativeMoments As Integer = 1102
        Public Const Item_Analysis_Wall_CALTRANS As Integer = 1103

        Public Const Item_Analysis_Wall_NORVODEX As Integer = 1104


        Public Const Item_GeneralSetting_NORVODEX As Integer = 1504
        Public Const Item_GeneralSetting_CTA_2017 As Integer = 1505

        ''' <summary>
        ''' Soil descriptions are split into separate runs: kinds at 1998 to 2006, relative density
        ''' at 2009 to 2013, consistency at 2020 to 2025, rock strength at 2050 to 2055 and
        ''' cohesiveness at 2100 to 2103. This keeps each scale's values distinct from the other
        ''' scales.
        ''' </summary>
        Public Const Item_Soil_FILL As Integer = 1998
        Public Const Item_Soil_OrganicsPeat As Integer = 1999
        Public Const Item_Soil_Sand As Integer = 2000
        Public Const Item_Soil_Silt As Integer = 2001
        Public Const Item_Soil_Clay As Integer = 2002
        Public Const Item_Soil_Gravel As Integer = 2003
        Public Const Item_Soil_IGM As Integer = 2004
        Public Const Item_Soil_Rock As Integer = 2005
        Public Const Item_Soil_Loess As Integer = 2006

        Public Const Item_Soil_VeryLoose As Integer = 2009
        Public Const Item_Soil_Loose As Integer = 2010
        Public Const Item_Soil_MediumDense As Integer = 2011
        Public Const Item_Soil_Dense As Integer = 2012
        Public Const Item_Soil_VeryDense As Integer = 2013

        Public Const Item_Soil_VerySoft As Integer = 2020
        Public Const Item_Soil_Soft As Integer = 2021
        Public Const Item_Soil_MediumStiff As Integer = 2022
        Public Const Item_Soil_Stiff As Integer = 2023
        Public Const Item_Soil_VeryStiff As Integer = 2024
        Public Const Item_Soil_Hard As Integer = 2025

        Public Const Item_Rock_VeryWeak As Integer = 2050
        Public Const Item_Rock_Weak As Integer = 2051
        Public Const Item_Rock_MediumStrong As Integer = 2052
        Public Const Item_Rock_Strong As Integer = 2053
        Public Const Item_Rock_VeryStrong As Integer = 2054
        Public Const Item_Rock_ExtremelyStrong As Integer = 2055

        Public Const Item_Cohesive_Slightly As Integer = 2100
        Public Const Item_Cohesive As Integer = 2101
        Public Const Item_Cohesive_Medium As Integer = 2102
        Public Const Item_Cohesive_highly As Integer = 2103


        ''' <summary>
        ''' The rock-type run starts with a "not defined" entry at 2999, and the named rock kinds
        ''' follow consecutively from 3000 to 3034.
        ''' </summary>
        Public Const Item_RockType_NotDefined As Integer = 2999
        Public Const Item_RockType_Limestone As Integer = 3000
        Public Const Item_RockType_Marble As Integer = 3001
        Public Const Item_RockType_Mudstone As Integer = 3002
        Public Const Item_RockType_Siltstone As Integer = 3003
        Public Const Item_RockType_Shale As Integer = 3004
        Public Const Item_RockType_Slate As Integer = 3005
        Public Const Item_RockType_Sandstone As Integer = 3006
        Public Const Item_RockType_Quartzite As Integer = 3007

        Public Const Item_RockType_Andesite As Integer = 3008
        Public Const Item_RockType_Dolerite As Integer = 3009
        Public Const Item_RockType_Diabase As Integer = 3010
        Public Const Item_RockType_Rhyolite As Integer = 3011
        Public Const Item_RockType_Amphibole As Integer = 3012
        Public Const Item_RockType_Gabbro As Integer = 3013
        Public Const Item_RockType_Gneiss As Integer = 3014
        Public Const Item_RockType_Granite As Integer = 3015
        Public Const Item_RockType_Rorite As Integer = 3016
        Public Const Item_RockType_QuartzDiorite As Integer = 3017
        Public Const Item_RockType_WoodbineShale As Integer = 3018
        Public Const Item_RockType_Conglomerate As Integer = 3019
        Public Const Item_RockType_Breccia As Integer = 3020
        Public Const Item_RockType_Dolomite As Integer = 3021
        Public Const Item_RockType_Chalk As Integer = 3022
        Public Const Item_RockType_Schist As Integer = 3023
        Public Const Item_RockType_Phyllite As Integer = 3024
        Public Const Item_RockType_Migmatite As Integer = 3025
        Public Const Item_RockType_Basalt As Integer = 3026
        Public Const Item_RockType_Dacite As Integer = 3027
        Public Const Item_RockType_Tuff As Integer = 3028
        Public Const Item_RockType_Obsidian As Integer = 3029
        Public Const Item_RockType_Pumice As Integer = 3030
        Public Const Item_RockType_Peridotite As Integer = 3031
        Public Const Item_RockType_Syenite As Integer = 3032
        Public Const Item_RockType_Diorite As Integer = 3033
        Public Const Item_RockType_Amphibolite As Integer = 3034


        ''' <summary>
        ''' The problem-type codes are consecutive from 5000 to 5024 and lie above every item code
        ''' in this class.
        ''' </summary>
        Public Const ProblemType_TiebacksOneWall As Integer = 5000
        Public Const ProblemType_TiebacksTwoWalls As Integer = 5001
        Public Const ProblemType_StrutsTwoWalls As Integer = 5002
        Public Const ProblemType_RakersOneWall As Integer = 5003
        Public Const ProblemType_RakersOneWall_HeelBlock As Integer = 5004
        Public Const ProblemType_DeadManWall As Integer = 5005
        Public Const ProblemType_BinTypeWall As Integer = 5006
        Public Const ProblemType_OneWallWalerSupports As Integer = 5007
        Public Const ProblemType_TwoWallsStruts As Integer = 5008
        Public Const ProblemType_OneWallCircular As Integer = 5009
        Public Const ProblemType_TwoWallsConcreteSlabs As Integer = 5010
        Public Const ProblemType_Cantilever As Integer = 5011
        Public Const ProblemType_SegmentedUnderpin As Integer = 5012
        Public Const ProblemType_TieredWall As Integer = 5013
        Public Const ProblemType_QuayWall As Integer = 5014
        Public Const ProblemType_QuayWallSegmental As Integer = 5015
        Public Const ProblemType_QuayWallSegmentalSlantedBase As Integer = 5016
        Public Const ProblemType_MSE_BlockWall As Integer = 5017
        Public Const ProblemType_MSE_PrecastPanels As Integer = 5018
        Public Const ProblemType_QuayWall_WaveBarrier As Integer = 5019

        Public Const ProblemType_3D_ArbitaryPerimeter As Integer = 5020
        Public Const ProblemType_Cofferdam As Integer = 5021
        Public Const ProblemType_Cofferdam_3D As Integer = 5022

        Public Const ProblemType_GravityWall As Integer = 5023
        Public Const ProblemType_SoilNailWall As Integer = 5024

        ''' <summary>
        ''' Maps a zero-based wall index to its selection code: -1 gives Item_AllWalls, and 0 to 9
        ''' give Item_LeftWall through Item_10thWall. For example, iW = 3 returns Item_4thWall,
        ''' which is 128. The argument is passed ByRef but is only read.
        ''' </summary>
        Public Shared Function ReturnWallChoice(ByRef iW As Integer) As Integer
            Select Case iW
                Case -1
                    Return Item_AllWalls
                Case 0
                    Return Item_LeftWall
                Case 1
                    Return Item_2ndWall
                Case 2
                    Return Item_3rdWall
                Case 3
                    Return Item_4thWall
                Case 4
                    Return Item_5thWall
                Case 5
                    Return Item_6thWall
                Case 6
                    Return Item_7thWall
                Case 7
                    Return Item_8thWall
                Case 8
                    Return Item_9thWall
                Case 9
                    Return Item_10thWall
            End Select
            ' Any index outside -1 to 9, such as 10, falls through the Select to -2, the same "not
            ' found" value that ReturnWallNumberIndex returns.
            Return -2
        End Function
        ''' <summary>
        ''' Inverse of ReturnWallChoice for a list of chosen codes. It scans from the front and
        ''' converts the first wall code it meets, ignoring any later ones; an empty list, or one
        ''' without a wall code, gives -2.
        ''' </summary>
        Public Shared Function ReturnWallNumberIndex(ByRef v As List(Of Integer)) As Integer
            For i As Integer = 0 To v.Count - 1
                ' The range starts at Item_AllWalls, so that code maps to 124 - 125 = -1, the "all
                ' walls" index. Item_LeftWall maps to 0 and Item_10thWall maps to 9, which
                ' round-trips exactly with ReturnWallChoice.
                If v(i) >= Item_AllWalls And v(i) <= Item_10thWall Then
                    Return v(i) - Item_LeftWall
                End If
            Next
            Return -2
        End Function
        ''' <summary>
        ''' Single-value form of the same conversion, using plain subtraction with no range check.
        ''' For example, 130 gives 5 and Item_AllWalls gives -1, while a code outside 124 to 134
        ''' gives an offset that is not a wall index. Callers must pass a wall code.
        ''' </summary>
        Public Shared Function ReturnWallNumberIndex(ByRef val_choice As Integer) As Integer
            Return val_choice - Item_LeftWall
        End Function
        ''' <summary>
        ''' Tests each of the eleven wall codes from Item_AllWalls to Item_10thWall against the list
        ''' and returns True on the first match. If the loop finishes without a match, the function
        ''' ends without a Return statement and so yields the Boolean default, False.
        ''' </summary>
        Public Shared Function HasWallChoice(ByRef v As List(Of Integer)) As Boolean
            For i As Integer = Item_AllWalls To Item_10thWall

                ' List.Contains does a linear scan, so each call can walk the list up to eleven
                ' times; this cost grows with the list's length.
                If v.Contains(i) Then Return True
            Next
        End Function
    End Class
End Module
