Imports System.ComponentModel   'Needed for sorting listbox
Imports System.Math


Imports Clipper2Lib
Imports Triangle

Imports netDxf

Imports HelixPile.GA

Imports DevExpress.XtraEditors.Popup

Imports HelixPile.GMap.NET
Imports DevExpress.CodeParser
Imports DevExpress.DataAccess.Native
Imports HelixPile.GMap.NET.WindowsForms
Imports HelixPile.GMap.NET.MapProviders

Imports System.Net.Mail

Imports System.Numerics

Imports MathNet.Numerics
Imports MathNet.Numerics.RootFinding
Imports DevExpress.Utils.CodedUISupport
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraLayout.Utils
Imports DevExpress.XtraPivotGrid.FilterEditor
Imports DevExpress.XtraVerticalGrid.Layout.Extensions
Imports System.Windows.Interop
Imports DevExpress.Utils.Frames
Imports System.Windows
Imports DevExpress.XtraPieChart.DiagramLayoutConstraints
Imports System.Windows.Controls
Imports RenveVo.MathCAL
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraRichEdit.Model
Imports HelixPile.MOD_CSS

Imports HelixPile.ClipperFunctions

Imports HelixPile.ModMain


Partial Module MOD_Walls


    Partial Public Class Wall

        'Identification
        Public Name As String
        Public Tag As string
        Public ID As Integer


        'Input data
        Public WallType As Integer
        Public WallTypeClassIndex As Integer    'Since 19.11.0
        Public PileType As Integer


        'NEW: since 17.7.6
        Public PipeIsCustom As Boolean

        'since 18.0.0
        Public PlainConcreteCodeMode As Integer = 0

        Public Lb As Double      'Length of piles/wall
        Public W As Double       'Width of piles/wall
        Public S As Double       'Spacing of piles/walls
        Public UseElPass As Boolean
        Public ELpass As Double  'Lb of sheet is the embedment depth of it.
        Public UseReinforcement As Boolean
        Public Sheet As MOD_SheetPiles.SheetPile   'Sheet pile wall

        Public Beam As MOD_SteelBeams.SteelBeam
        Public UseDoubleChannel As Boolean   'NEW: 10.0.2  - this allows for the analysis of Double Channel to be performed considering the Majjor Axis I_M1.
        Public ChannelOffset As Double  'Distance from the connecting channel web to the center of the pile.

        Public Diaphragm() As MOD_ConcreteSections.ConcreteSection
        Public UseMultipleSlabs As Boolean
        Public Lslabsection() As Double   '(1), beam, (2) Diaphragm of the wall

        Public Fc As Double      'Concrete compressive strength
        Public Econc As Double   'concrete stiffness
        Public FyRebar As Double  'Yield strength of rebar
        Public Esteel As Double  'steel stiffness
        Public FySteel As Double 'Yield strength of steel of W section/HP/RR
        Public FcTP As Double      'Concrete compressive strength of the tremie pour concrete for marine construction analysis.
        Public UsePlainConcrete As Boolean
        Public gConc As Double       'Unit weight of concrete
        Public gSteel As Double  'Unit weight of steel
        Public ConcMatIndex As Integer 'Concrete material from the library of materials
        Public ConcSteelIndex As Integer 'Concrete steel material from the library of materials
        Public SteelMatIndex As Integer 'Steel material from the library of materials
        Public UnreinforcedConcMatIndex As Integer 'Unreinforced concrete material from the library of materials
        Public TimberMatIndex As Integer 'Timber material from the library of materials
        Public GFRPmatIndex As Integer

        Public UseGFRP As Boolean   'The default is false.  To be set to true when assigning the GFRP material

        Public vP As Double       'Poisson ratios
        Public Elcut As Double     'Soil inside the wall that is to be cut (excavated) from the start of analysis.
        Public Spass As Double     'Soil below inside the wall but not excavated (passive side)
        Public Sact As Double     'Soil above inside the wall but not excavated (active side)
        Public Swater As Double    'Water above inside the wall unexcavated (active side)

        Public UserBeams() As ModMain.UserBeam     'Extra loads on this wall provided by user

        'NEW VERSION 4.2.1
        Public SP_ClaysIgnore As Boolean   'Boolean - are clays to be simulated (not shear strength of clay at the side of the pile?)
        Public SP_ClaysM As Double        'The % of the Su of clays that acts as adhesion pressure between pile and clay.

        'NEW VERSION 5.4
        Public FillWConcrete As Boolean  'Applies only to hollow cross sections.  TRUE if the section is also filled with concrete.

        'NEW VERSION 7.3
        Public ThreadReduce As Double     'cutout of the I beam or tubular section to make a thread connection.  0 means no cut out, meaning that full I beam or tube capacities are used.  %15 means that 15% of I-beam flanges are cut out, etc.

        Public UsePipeThread As Boolean

        'NEW VERSION 5.5.1
        Public LagType As Integer
        Public LagPosition As Integer
        Public LagIndex_Conc As Integer
        Public LagIndex_Timber As Integer
        Public LagPositionUser As Double

        Public ConcreteEffectI As Double  'This changes from 0 to 1 and identifies the ratio of effective inertia in concrete type of piles.  When 0 then the effective inertia is that of the sluffing concrete = INTW^3/12.  When 1, it is that of the uncracked concrete section defined.

        Public PipesIncludeConcreteCap As Boolean      '7.0.1

        Public LxUnbraced_Subgrade As Double      '10.0.9  - unbraced length of piles given to the program by the user.

        'NEW VERSION 11.1.0
        Public UsePileOffset As Boolean
        Public PileOffset As Double   'If the piles are offset from the center line of the wall, then this represents the offset.

        'NEW VERSION 11.1.3
        Public PileOffsetRigidBehavior As Boolean
        Public PileOffsetStiffnessFactor As Double

        'NEW: 12.? - Concept of cover or virtual infill was developed following a filed observation: the case of cutting the wall face, and supporting later with cover (shotrete).  see WallFeatures section for further discussion.
        Public CutWallFace As Boolean       'Says that the front side of the wall is to be cut at the start.
        Public UseCover As Boolean


        'The following are the sheet piles from the library.  There could be only one pair whose name is unique.  It cannot be shared between walls.
        Public CombinedSheet As MOD_SheetPiles.SheetPile   '8.0.1
        Public CombinedSheetData As MOD_SheetPiles.CombinedSheetPileAdditionalData

        Public Lag_Settings As MOD_Lagging.LaggingAnalysisSettings   '15.07.11

        'NEW: 16.06.00 - Provide by user
        Public Secant_EmptyPile_Different As Boolean
        Public Secant_EmptyPile_Size As Double
        Public Secant_MultipleEmptyPiles As Boolean
        Public Secant_NemptyPiles As Integer

        'NEW: 17.06.01 - Flag9 correction when providing user lagging spacing for the wall.
        Public Lag_SteelT As Double    'The representative steel spacing, usually xs or the distance over which the forces are to be distributed.  In the ACADS manual, this is vs/xs
        Public Lag_SteelFy As Double   'The yield strength of lagging
        Public Lag_TimberT As Double   'The representative timber lagging spacing, usually xt as defined in the ACADS manual

        'NEW: 19.11.1
        Public MyBoxSheet As MOD_BoxSheetPiles.BoxSheetPile
        Public HasReinforcedSecondaryPile As Boolean
        Public SecondaryPile As MOD_ConcreteSections.ConcreteSection  'Only for type TYPE_FILLERPILE

        'NEW: 21.02.01 - Vinyl type of sheet
        Public MyVinylSheet As New MOD_VinylSheetPiles.VinylSheetPile

        'NEW: 24.08.2 - corrugated sheeting
        Public CorrugatedSheet As New MOD_CorrugatedSheeting.CorrugatedSheeting

        'NEW: 26.04.02
        Public Permeability As Double = -1  'cm/sec - this variable is used primarily for the Elapased Time analysis.  If assigned a positive value, then it is users' permeability.  Negative value identifies that permeability is to be obtained from the soil database.

        'NEW VERSION 26.06.02 - 3D plate loads
        Public FEM3DMODE As Integer        '0 = Auto; 1= %; 2 = user defined.
        ''' <summary>
        ''' These are the accepted values of FEM3DMODE. FEM3DMODE has no initializer, so a new wall
        ''' starts at 0, which is FEM3DMODE_AUTO.
        ''' </summary>
        Public Const FEM3DMODE_AUTO As Integer = 0
        Public Const FEM3DMODE_PERCENTAGE As Integer = 1
        Public Const FEM3DMODE_USER As Integer = 2
        Public USERPLATE As New Plate3Dproperties
        ''' <summary>
        ''' Round to zero decimals turns these ratios into whole numbers: 5, 10, 33 (from 33.33…)
        ''' and 10. Any value written back here should follow the same whole-number form if results
        ''' are to match a fresh wall.
        ''' </summary>
        Public FEM3D_RATIOI2 As Double = Round(5 / 1, 0)
        Public FEM3D_RATIOI12 As Double = Round(10 / 1, 0)
        Public FEM3D_RATIOA13 As Double = Round(100 / 3, 0)
        Public FEM3D_RATIOA23 As Double = Round(100 / 10, 0)

        'New: 5.2.2026
        Public IncludeReinforcementEI As Boolean = False
        Public SoldierPileIsDrilled As Boolean = False

        'NEW: 5.12.2026
        Public HasFillerPile As Boolean = False

        ''' <summary>
        ''' Only Name is set here. The arrays Diaphragm, Lslabsection and UserBeams stay Nothing
        ''' until assigned, so check them before indexing. MyVinylSheet, CorrugatedSheet and
        ''' USERPLATE are created at declaration, so they exist on every new wall. All numeric
        ''' fields without an initializer start at 0, and flags start at False.
        ''' </summary>
        Public Sub New()
            Me.Name = "New wall section"
        End Sub

        ''' <summary>
        ''' Only wall types 0 and 3 can return a nonzero offset, and every other type gives 0. For
        ''' type 3 the offset depends only on HasFillerPile, and UsePileOffset is ignored. For type
        ''' 0 it depends only on UsePileOffset.
        ''' </summary>
        Public Function GetPileOffsetBasedOnWallType() As Double
            'NEW FUNCTION: 5.12.2026 - This allows to control both the Pile offset and the filler piles.

            GetPileOffsetBasedOnWallType = 0

            ' Or evaluates both sides, which does no harm here because both are plain field reads.
            If (Me.WallType = 0 Or Me.WallType = 3) Then
                If (Me.WallType = 3) Then
                    'Filler piles - 5.12.2026
                    If (Me.HasFillerPile) Then
                        If (Me.Secant_EmptyPile_Different) Then
                            ' The offset is measured to the outer face of the filler pile relative
                            ' to the wall's own half width, and is never allowed below zero. For
                            ' example, PileOffset 0.5, Secant_EmptyPile_Size 1.0 and W 0.8 give
                            ' 0.5 + 0.5 - 0.4 = 0.6. PileOffset 0.1, size 0.4 and W 1.0 give -0.2,
                            ' which becomes 0.
                            GetPileOffsetBasedOnWallType = Max(Me.PileOffset + Me.Secant_EmptyPile_Size / 2 - Me.W / 2, 0)
                        Else
                            ' Here PileOffset is returned as stored, without the zero floor used
                            ' in the branch above.
                            GetPileOffsetBasedOnWallType = Me.PileOffset
                        End If
                    End If
                Else
                    ' UsePileOffset decides the result only for wall type 0.
                    If (Me.UsePileOffset) Then
                        'The piles are occasionally set at an offset on both sides of the wall.
                        GetPileOffsetBasedOnWallType = Me.PileOffset
                    End If
                End If
            End If

        End Function

        ''' <summary>
        ''' The total width is W plus the offset from GetPileOffsetBasedOnWallType, so it equals W
        ''' whenever that function returns 0. For example, W 0.8 with an offset of 0.6 gives 1.4.
        ''' </summary>
        Public Function GetSectionWidth() As Double
            GetSectionWidth = Me.W + Me.GetPileOffsetBasedOnWallType
        End Function

    End Class


End Module
