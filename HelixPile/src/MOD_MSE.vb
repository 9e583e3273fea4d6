' Builds and draws the block rows of an MSE wall in a design section. User points enter through
' GenerateBlockWallFromUserPoints, which picks the two-, three- or four-point generator by the
' size of the point arrays. Each generator first orders the points so P1 is the upper one and
' works out the facing side and angles. It then steps rows upward from the lower point, trims the
' top row back to the upper point, and rewrites MyBlockRows, Pbot, Ptop, nBlocks and Beta. Stages
' is then sized to the section's stage count. Draw paints each block as a hatched quadrilateral in
' screen coordinates, and the module-level helpers add walls to a section, draw them all, and
' intersect lines for the four-point layout.
Imports System.Drawing 'Graphics, Drawing2d, Drawing2D, Bitmap, HatchBrush, Color
Imports System.Drawing.Drawing2D 'Drawing2D.SmoothingMode ...
Imports System.Windows.Forms
Imports HelixPile.MODprojectInfo

Module MOD_MSE 'Name the MODULE after the OBJECT it represents... 

    ''' <summary>
    ''' One wall's geometry plus its per-stage options; Draw has nothing to paint until one of the
    ''' generators has filled MyBlockRows, which starts empty.
    ''' </summary>
    Public Class MSEwall
        'class for generation of MSE walls
        Public Name As String
        ''' <summary>
        ''' Draw paints hatched blocks for 1 and 2 and nothing for 0 or any other value.
        ''' </summary>
        Public WallType As Integer 'dummy, GB, CP
        Public DELTA As Double    'nested wall distance above y
        Public Nd As Integer       'footing outer edge point
        Public Y As Double
        '----top and bottom of the wall
        Public Ptop As Dpoint      'top point
        ''' <summary>
        ''' Set by the generators to corner index 0 of the first block in the bottom row, which is
        ''' the lower user point.
        ''' </summary>
        Public Pbot As Dpoint      'bottom pont
        ''' <summary>
        ''' Degrees, converted from the AlphaBase_rad each generator computes.
        ''' </summary>
        Public Beta As Double
        ''' <summary>
        ''' Set by every generator: True when, after the points are ordered, the upper point lies to
        ''' the right of the lower one (P1.X &gt; P2.X); equal X counts as left.
        ''' </summary>
        Public ReinforcementIsR As Boolean 'right=True, Left=Fals
        'general properties
        Public gType(2) As Double
        ''' <summary>
        ''' Receives nBlocksF, the index of the top row, so the number of rows is nBlocks + 1.
        ''' </summary>
        Public nBlocks As Integer 'number of gabion blocks
        '--- footing
        Public UseConcreteFooting As Boolean
        Public FootB As Double
        Public FootT As Double
        ''' <summary>
        ''' Degrees; the two-point generator stores 0, the three- and four-point generators store
        ''' ALFAp converted to degrees.
        ''' </summary>
        Public AlphaBase As Double 'wall rotation angle
        '---conc panel type
        Public SlabIndex As Integer 'slab type index
        '---general
        Public GB_UseCustom As Boolean
        Public GabionRows As Integer
        ''' <summary>
        ''' Template block created and defaulted in New; its Height and Width size the two-point
        ''' rows and its Height sizes the three-point rows.
        ''' </summary>
        Public Gabion As BlockBox
        ''' <summary>
        ''' Cleared and rebuilt by each generator, one BlockRow per row from the bottom (index 0) to
        ''' the top (index nBlocks).
        ''' </summary>
        Public MyBlockRows As List(Of BlockRow) = New List(Of BlockRow)
        'sets of block rows (not necessarily the same as "stages")
        '---soil reinforcements
        Public SoilReinforcements As List(Of SoilReinforcement) = New List(Of SoilReinforcement)
        '____stages (each point of reference for this "wallsubprofile" is linked to different soil designsections)
        Public Stages As List(Of MSEstageOptions) = New List(Of MSEstageOptions)
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath

        ''' <summary>
        ''' MyU is the unit system code; BlockBox.SetDefault gives the larger gabion size for 1 and
        ''' the smaller one for any other value.
        ''' </summary>
        Public Sub New(ByRef MyU As Integer)
            Me.Name = "MSE Wall"
            Gabion = New BlockBox
            Gabion.SetDefault(MyU)
        End Sub
        Public Overloads Function ToString(ByRef DIV As String, ByRef MyVER As Double) As String
            Dim S As String
        End Function
        ''' <summary>
        ''' The array upper bound selects the layout: bound 1, 2 or 3 means two, three or four
        ''' points, so a three-element X reaches the three-point case. Any other size leaves the
        ''' geometry untouched, but the stages are still resized and activated.
        ''' </summary>
        Public Sub GenerateBlockWallFromUserPoints(ByRef X() As Double, ByRef Y() As Double, ByRef DS As DesignSection, ByRef MyN As Integer)
            'creates a vertical block wall from user supplied points

            Select Case X.GetUpperBound(0)
                Case 1 'user has supplied two points
                    Dim P1 As New Dpoint
                    Dim P2 As New Dpoint
                    P1.X = X(0)
                    P2.X = X(1)
                    P1.Y = Y(0)
                    P2.Y = Y(1)
                    GenerateBlockWallFromTwoPoints(P1, P2)
                Case 2 'user has supplied three points
                    Dim P1 As New Dpoint
                    Dim P2 As New Dpoint
                    Dim P3 As New Dpoint
                    P1.X = X(0)
                    P2.X = X(1)
                    P3.X = X(2)
                    P1.Y = Y(0)
                    P2.Y = Y(1)
                    P3.Y = Y(2)
                    GenerateBlockWallFromThreePoints(P1, P2, P3)
                Case 3 'user has supplied four points
                    Dim P1 As New Dpoint
                    Dim P2 As New Dpoint
                    Dim P3 As New Dpoint
                    Dim P4 As New Dpoint
                    P1.X = X(0)
                    P2.X = X(1)
                    P3.X = X(2)
                    P4.X = X(3)
                    P1.Y = Y(0)
                    P2.Y = Y(1)
                    P3.Y = Y(2)
                    P4.Y = Y(3)
                    ' The four-point layout needs the project information because its unit system
                    ' fixes the row height.
                    GenerateBlockWallFromFourPoints(P1, P2, P3, P4, DS.ProjectInfo)
            End Select
            'resize wall info to number of stages
            Dim nST As Integer = DS.GetNumberOfStages()
            ' Stages gets nST + 1 entries, and then stages MyN through nST are switched on; a
            ' range past the end is absorbed silently by SetActiveFrom.
            Me.RedimInputParameters(nST)
            Me.SetActiveFrom(MyN, nST, True, False)
        End Sub
        ''' <summary>
        ''' Rows take their width and height from the Gabion template.
        ''' </summary>
        Public Sub GenerateBlockWallFromTwoPoints(ByRef P1 As Dpoint, ByRef P2 As Dpoint)
            'creates a vertical block wall from two user supplied points
            'PHASE1: fill vertical blocks with initial coordinates
            Pass_coordinates_to_blocks(P1, P2, Gabion)
        End Sub
        Public Sub GenerateBlockWallFromThreePoints(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef P3 As Dpoint)
            'design from three points
            Pass_coordinates_to_blocks_ThreePTs(P1, P2, P3, Gabion, False)
        End Sub
        Public Sub GenerateBlockWallFromFourPoints(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef P3 As Dpoint, ByRef P4 As Dpoint, ByRef MyI As ProjectInformation)
            'design form four points
            Pass_coordinates_to_blocks_FourPTs(P1, P2, P3, P4, MyI, False)
        End Sub
        ''' <summary>
        ''' Lays a column of Gabion-sized blocks along the line from the lower point P2 to the upper
        ''' point P1, with every block base horizontal.
        ''' </summary>
        Public Sub Pass_coordinates_to_blocks(ByVal P1 As Dpoint, ByVal P2 As Dpoint, ByRef BB As BlockBox)
            ' Orders the points so P1 is the upper one and P2 the lower one; rows are stacked from
            ' P2 upward.
            If P1.Y < P2.Y Then
                SwapValues(P1.Y, P2.Y)
                SwapValues(P1.X, P2.X)
            End If
            If P1.X <= P2.X Then
                ReinforcementIsR = False
            Else
                ReinforcementIsR = True
            End If
            Dim DX As Double = P2.X - P1.X
            Dim DY As Double = P1.Y - P2.Y
            Dim Lgabion As Double = Math.Sqrt((DX ^ 2) + (DY ^ 2))
            Dim ALFA As Double = FindAnglefromX(P1.X, P1.Y, P2.X, P2.Y)
            ' The base angle is fixed at zero here, so AlphaBase_rad reduces to ALFA minus 90
            ' degrees.
            Dim ALFAp As Double = 0 * PI / 180
            Dim AlphaBase_rad As Double = ALFA - ALFAp - 90 * PI / 180
            Me.AlphaBase = 0 'always vertical wall
            'PHASE1: fill rows of blocks with initial coordinates
            Dim X1 As Double, Y1 As Double
            ' This is the length along the P2–P1 line that rises one block height; dividing by the
            ' cosine lengthens it as the line leans. With AlphaBase_rad equal to 0 and Height 0.8,
            ' it is 0.8.
            Dim BlockBase As Double = Math.Abs(BB.Height / Math.Cos(AlphaBase_rad))
            ' Step from one row origin to the next along the line; Y is taken as an absolute value
            ' so that rows always climb.
            X1 = Math.Cos(ALFA) * BlockBase : Y1 = Math.Abs(Math.Sin(ALFA) * BlockBase)
            Dim nBlocksF As Integer
            '----number of rows of blocks
            nBlocksF = Int((Lgabion / Math.Abs(BlockBase)))
            nBlocksF = Math.Max(nBlocksF, 1)
            'create an array to fill in the blocks
            Dim APX1(0 To nBlocksF) As Double, APX2(0 To nBlocksF) As Double, APX3(0 To nBlocksF) As Double, APX4(0 To nBlocksF) As Double
            Dim APY1(0 To nBlocksF) As Double, APY2(0 To nBlocksF) As Double, APY3(0 To nBlocksF) As Double, APY4(0 To nBlocksF) As Double
            'define points of first block in row
            APX1(0) = P2.X
            APY1(0) = P2.Y
            'add blocks in the right of first block (using starting block as reference)
            Dim iBlck As Integer
            ' Each row origin is the previous origin plus the step, so row i starts i steps above
            ' P2.
            For iBlck = 1 To nBlocksF
                APX1(iBlck) = APX1(iBlck - 1) + X1
                APY1(iBlck) = APY1(iBlck - 1) + Y1
            Next iBlck
            'define points for the other 3 blocks
            For iBlck = 0 To nBlocksF
                ' With base angle 0, an origin (0,0), width 0.9 and height 0.8 give corners
                ' (0.9,0), (0.9,0.8) and (0,0.8).
                Pass_coordinates_to_One_block_ReinLeft(P1, P2, APX1(iBlck), APX2(iBlck), APX3(iBlck), APX4(iBlck), APY1(iBlck), APY2(iBlck), APY3(iBlck), APY4(iBlck), BB.Height, BB.Width, ALFAp)
            Next iBlck
            'phase2: along access at user input Pt2 to give vertical wall
            'first calculate CX,CY which is the distance between point 1 ad block 1
            Dim CX As Double = Math.Abs(P1.X - APX4(nBlocksF)), Cy As Double = Math.Abs(P1.Y - APY4(nBlocksF))
            'subtract displacement Cy from the top Y coordinates
            APY3(nBlocksF) = APY3(nBlocksF) - Cy : APY4(nBlocksF) = APY4(nBlocksF) - Cy
            ' Before this line, the top row's upper corners have been pulled down by Cy. For a
            ' vertical line from y 0 to 4.2 with 0.8 rows, row 5 reaches 4.8, Cy is 0.6, and its
            ' top drops to 4.2. Clearing discards any earlier layout.
            MyBlockRows.Clear()
            ' A left-facing wall keeps the blocks to the right of the line, and its RefPoint is
            ' corner 1.
            If ReinforcementIsR = False Then
                For iBlck = 0 To nBlocksF
                    MyBlockRows.Add(New BlockRow)
                    MyBlockRows(iBlck).Blocks.Add(New BlockBox)
                    MyBlockRows(iBlck).Blocks(0).X(0) = APX1(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(0) = APY1(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(1) = APX2(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(1) = APY2(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(2) = APX3(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(2) = APY3(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(3) = APX4(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(3) = APY4(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Width = BB.Width
                    MyBlockRows(iBlck).Blocks(0).Height = BB.Height
                    MyBlockRows(iBlck).RefPoint.X = APX1(iBlck)
                    MyBlockRows(iBlck).RefPoint.Y = APY1(iBlck)
                Next iBlck
            Else 'adjust coordinated, depending on orientation of wall
                ' A right-facing wall shifts every corner left by the block width so the blocks
                ' sit on the other side of the line; RefPoint is read from the unshifted corner-2
                ' arrays.
                For iBlck = 0 To nBlocksF
                    MyBlockRows.Add(New BlockRow)
                    MyBlockRows(iBlck).Blocks.Add(New BlockBox)
                    MyBlockRows(iBlck).Blocks(0).X(0) = APX1(iBlck) - BB.Width
                    MyBlockRows(iBlck).Blocks(0).Y(0) = APY1(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(1) = APX2(iBlck) - BB.Width
                    MyBlockRows(iBlck).Blocks(0).Y(1) = APY2(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(2) = APX3(iBlck) - BB.Width
                    MyBlockRows(iBlck).Blocks(0).Y(2) = APY3(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(3) = APX4(iBlck) - BB.Width
                    MyBlockRows(iBlck).Blocks(0).Y(3) = APY4(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Width = BB.Width
                    MyBlockRows(iBlck).Blocks(0).Height = BB.Height
                    MyBlockRows(iBlck).RefPoint.X = APX2(iBlck)
                    MyBlockRows(iBlck).RefPoint.Y = APY2(iBlck)
                Next iBlck
            End If
            'adjust EL height of last block
            MyBlockRows(nBlocksF).Blocks(0).Height = Math.Sqrt((APX4(nBlocksF) - APX1(nBlocksF)) ^ 2 + (APY4(nBlocksF) - APY1(nBlocksF)) ^ 2)
            ' Just before this line, the top row's Height was replaced by its real corner-1 to
            ' corner-4 distance, so in the example above it reports 0.2 instead of 0.8.
            Me.Pbot.X = MyBlockRows(0).Blocks(0).X(0)
            Me.Pbot.Y = MyBlockRows(0).Blocks(0).Y(0)
            Me.Ptop.X = MyBlockRows(nBlocksF).Blocks(0).X(3)
            Me.Ptop.Y = MyBlockRows(nBlocksF).Blocks(0).Y(3)
            ' Row index of the top row, not the row count.
            Me.nBlocks = nBlocksF
            Me.Beta = AlphaBase_rad * 180 / PI
        End Sub
        ''' <summary>
        ''' Like the two-point layout, but P3 gives the base direction and width: every block base
        ''' is parallel to the P2–P3 line, and its length is the block width.
        ''' </summary>
        Public Sub Pass_coordinates_to_blocks_ThreePTs(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef P3 As Dpoint, ByRef BB As BlockBox, Optional ByVal GenerateMult As Boolean = False)
            If P1.Y < P2.Y Then
                SwapValues(P1.Y, P2.Y)
                SwapValues(P1.X, P2.X)
            End If
            If P1.X <= P2.X Then
                ReinforcementIsR = False
            Else
                ReinforcementIsR = True
            End If
            Dim DX As Double = P2.X - P1.X
            Dim DY As Double = P1.Y - P2.Y
            Dim Lgabion As Double = Math.Sqrt((DX ^ 2) + (DY ^ 2))
            Dim ALFA As Double = FindAnglefromX(P1.X, P1.Y, P2.X, P2.Y)
            Dim AlphaBase_rad As Double
            ' ALFAp is the angle of the base line; for a right-facing wall it is mirrored with PI
            ' minus the angle so both sides measure the tilt the same way.
            Dim ALFAp As Double = FindAnglefromX(P3.X, P3.Y, P2.X, P2.Y)
            If ReinforcementIsR Then 'in case the wall faces left
                ALFAp = PI - ALFAp
            End If
            ' AlphaBase_rad combines the face angle and the base tilt; it only stretches BlockBase
            ' and is reported in Beta.
            If ReinforcementIsR Then 'For wall facing right 
                AlphaBase_rad = PI / 2 - ALFA - ALFAp
            Else
                AlphaBase_rad = ALFA - ALFAp - PI / 2
            End If
            ' Block width is the P2–P3 distance, for example 1.0 for P2 (0,0) and P3 (0.6,0.8).
            Dim Blockwidth As Double = Math.Sqrt(((P3.Y) - (P2.Y)) ^ 2 + ((P3.X) - (P2.X)) ^ 2)
            Me.AlphaBase = ALFAp * 180 / PI
            'PHASE1: fill rows of blocks with initial coordinates
            'GABION PIVOT POINT==================================================
            Dim CX As Double, CY As Double
            Dim BlockBase As Double = Math.Abs(BB.Height / Math.Cos(AlphaBase_rad))
            CX = Math.Cos(ALFA) * BlockBase : CY = Math.Abs(Math.Sin(ALFA) * BlockBase)
            'now do the rest blocks
            Dim nBlocksF As Integer
            '----Number of BLOCK ROWS
            nBlocksF = Int((Lgabion / Math.Abs(BlockBase)))
            nBlocksF = Math.Max(nBlocksF, 1)
            'create ana array to fill in the blocks
            Dim APX1(0 To nBlocksF) As Double, APX2(0 To nBlocksF) As Double, APX3(0 To nBlocksF) As Double, APX4(0 To nBlocksF) As Double
            Dim APY1(0 To nBlocksF) As Double, APY2(0 To nBlocksF) As Double, APY3(0 To nBlocksF) As Double, APY4(0 To nBlocksF) As Double
            'define points
            APX1(0) = P2.X : APY1(0) = P2.Y
            'add blocks in the right of first block (using starting block as reference)
            Dim iBlck As Integer
            ' Row origins climb the P2–P1 line one BlockBase step at a time, as in the two-point
            ' layout.
            For iBlck = 1 To nBlocksF
                APX1(iBlck) = APX1(iBlck - 1) + CX
                APY1(iBlck) = APY1(iBlck - 1) + CY
            Next iBlck
            'define points for the other 3 poins
            If ReinforcementIsR = False Then
                For iBlck = 0 To nBlocksF
                    Pass_coordinates_to_One_block_ReinLeft(P1, P2, APX1(iBlck), APX2(iBlck), APX3(iBlck), APX4(iBlck), APY1(iBlck), APY2(iBlck), APY3(iBlck), APY4(iBlck), BB.Height, Blockwidth, ALFAp)
                Next iBlck
            Else
                For iBlck = 0 To nBlocksF
                    Pass_coordinates_to_One_block_ReinRight(P1, P2, APX1(iBlck), APX2(iBlck), APX3(iBlck), APX4(iBlck), APY1(iBlck), APY2(iBlck), APY3(iBlck), APY4(iBlck), BB.Height, Blockwidth, ALFAp)
                Next iBlck
            End If


            'phase2 
            Dim AX1 As Double, ay1 As Double
            ' The top row is trimmed along its tilted sides. AY1 is the vertical overshoot above
            ' P1, and AX1 = AY1·tan(ALFAp) is the matching sideways shift; with AY1 0.5 and ALFAp
            ' 0.1 rad, AX1 is about 0.05. For a positive ALFAp, left-facing sides lean toward −X
            ' going up, so moving down adds AX1; right-facing sides mirror that.
            If ReinforcementIsR = False Then
                'along acsess at user input Pt2 to give vertical wall, using geomtric similarities
                'Use the displacement in the y axis in order to calculate the displacement AX1 in the x direction
                'symmetry applies as DX=Tan(alfap)DY
                AY1 = Math.Abs(P1.Y - APY4(nBlocksF))
                AX1 = Math.Abs(AY1 * Math.Tan(ALFAp))
                'AX1 and AY1 are the absolute displacements of the top line
                APX3(nBlocksF) = APX3(nBlocksF) + AX1
                APX4(nBlocksF) = APX4(nBlocksF) + AX1
                APY3(nBlocksF) = APY3(nBlocksF) - AY1
                APY4(nBlocksF) = APY4(nBlocksF) - AY1
            Else 'user input is on the right
                AY1 = Math.Abs(P1.Y - APY4(nBlocksF))
                AX1 = Math.Abs(AY1 * Math.Tan(ALFAp))
                'AX1 and AY1 are the absolute displacements of the top line
                APX3(nBlocksF) = APX3(nBlocksF) - AX1
                APX4(nBlocksF) = APX4(nBlocksF) - AX1
                APY3(nBlocksF) = APY3(nBlocksF) - AY1
                APY4(nBlocksF) = APY4(nBlocksF) - AY1
            End If
            '________________define blocks
            MyBlockRows.Clear()
            ' Both branches write one block per row with the same corners, Width Blockwidth and
            ' Height BB.Height; RefPoint is corner 1 for left-facing walls and corner 2 for
            ' right-facing ones.
            If GenerateMult = False Then
                For iBlck = 0 To nBlocksF 'all blocks are the same so this is not an issue
                    MyBlockRows.Add(New BlockRow)
                    MyBlockRows(iBlck).Blocks.Add(New BlockBox)
                    MyBlockRows(iBlck).Blocks(0).X(0) = APX1(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(0) = APY1(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(1) = APX2(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(1) = APY2(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(2) = APX3(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(2) = APY3(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(3) = APX4(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(3) = APY4(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Width = Blockwidth
                    MyBlockRows(iBlck).Blocks(0).Height = BB.Height
                    If Me.ReinforcementIsR = False Then
                        MyBlockRows(iBlck).RefPoint.X = APX1(iBlck)
                        MyBlockRows(iBlck).RefPoint.Y = APY1(iBlck)
                    Else
                        MyBlockRows(iBlck).RefPoint.X = APX2(iBlck)
                        MyBlockRows(iBlck).RefPoint.Y = APY2(iBlck)
                    End If
                Next iBlck
            Else
                Dim UnitSys As Integer = Project3D.GeneralInfo.UnitSystem
                For iBlck = 0 To nBlocksF 'all blocks are the same so this is not an issue
                    MyBlockRows.Add(New BlockRow)
                    MyBlockRows(iBlck).Blocks.Add(New BlockBox)
                    MyBlockRows(iBlck).Blocks(0).X(0) = APX1(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(0) = APY1(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(1) = APX2(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(1) = APY2(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(2) = APX3(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(2) = APY3(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(3) = APX4(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(3) = APY4(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Width = Blockwidth
                    MyBlockRows(iBlck).Blocks(0).Height = BB.Height
                    If Me.ReinforcementIsR = False Then
                        MyBlockRows(iBlck).RefPoint.X = APX1(iBlck)
                        MyBlockRows(iBlck).RefPoint.Y = APY1(iBlck)
                    Else
                        MyBlockRows(iBlck).RefPoint.X = APX2(iBlck)
                        MyBlockRows(iBlck).RefPoint.Y = APY2(iBlck)
                    End If
                Next iBlck
            End If

            'adjust the EL height of the last block
            MyBlockRows(nBlocksF).Blocks(0).Height = Math.Sqrt((APX4(nBlocksF) - APX1(nBlocksF)) ^ 2 + (APY4(nBlocksF) - APY1(nBlocksF)) ^ 2)
            ' The top row's Height was just reset to its trimmed corner-1 to corner-4 length
            ' before the end points are read.
            Me.Pbot.X = MyBlockRows(0).Blocks(0).X(0)
            Me.Pbot.Y = MyBlockRows(0).Blocks(0).Y(0)
            Me.Ptop.X = MyBlockRows(nBlocksF).Blocks(0).X(3)
            Me.Ptop.Y = MyBlockRows(nBlocksF).Blocks(0).Y(3)
            Me.nBlocks = nBlocksF
            Me.Beta = AlphaBase_rad * 180 / PI
        End Sub
        ''' <summary>
        ''' P2–P3 is the base of the bottom row, and P1 is the top of the face line through P2. P4
        ''' and P3 define the back line. Each row keeps the base slope and runs between the face and
        ''' back lines, so row widths can change from row to row.
        ''' </summary>
        Public Sub Pass_coordinates_to_blocks_FourPTs(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef P3 As Dpoint, ByRef P4 As Dpoint, ByRef MyI As ProjectInformation, Optional ByVal GenerateMult As Boolean = False)
            If P1.Y < P2.Y Then
                SwapValues(P1.Y, P2.Y)
                SwapValues(P1.X, P2.X)
            End If
            If P1.X <= P2.X Then
                ReinforcementIsR = False
            Else
                ReinforcementIsR = True
            End If
            Dim DX As Double = P2.X - P1.X
            Dim DY As Double = P1.Y - P2.Y
            Dim Lgabion As Double = Math.Sqrt((DX ^ 2) + (DY ^ 2))
            Dim ALFA As Double = FindAnglefromX(P1.X, P1.Y, P2.X, P2.Y)
            Dim AlphaBase_rad As Double
            Dim ALFAp As Double = FindAnglefromX(P3.X, P3.Y, P2.X, P2.Y)
            If ReinforcementIsR Then 'in case the wall faces left
                ALFAp = PI - ALFAp
            End If
            If ReinforcementIsR Then 'For wall facing right 
                AlphaBase_rad = PI / 2 - ALFA - ALFAp
            Else
                AlphaBase_rad = ALFA - ALFAp - PI / 2
            End If
            'use this angle to calculate total block base
            Me.AlphaBase = ALFAp * 180 / PI
            'PHASE1: fill rows of blocks with initial coordinates
            'GABION BLOCKS ANGLE ==================================================
            Dim BlockBase As Double, CY As Double
            ' The row height CY is fixed by the unit system (3.0 for system 1, otherwise 0.8), the
            ' same values as BlockBox.SetDefault; the Gabion template is not consulted here.
            If MyI.UnitSystem = 1 Then CY = 3.0# Else CY = 0.8
            ' BlockBase here is only used to count rows; the rows themselves are placed by line
            ' intersections below.
            BlockBase = Math.Abs(CY / Math.Cos(AlphaBase_rad))
            'use the block base, to calculate XY2
            Dim CX As Double = Math.Cos(ALFA) * BlockBase
            Dim CY0 As Double = Math.Abs(Math.Sin(ALFA) * BlockBase)
            'use BLockbase to calculate the number of blocks
            Dim nBlocksF As Integer
            ' Same truncation and minimum of two rows as in the other layouts.
            nBlocksF = Int((Lgabion / Math.Abs(BlockBase)))
            nBlocksF = Math.Max(nBlocksF, 1)
            'create ana array to fill in the blocks
            Dim APX1(0 To nBlocksF) As Double, APX2(0 To nBlocksF) As Double, APX3(0 To nBlocksF) As Double, APX4(0 To nBlocksF) As Double
            Dim APY1(0 To nBlocksF) As Double, APY2(0 To nBlocksF) As Double, APY3(0 To nBlocksF) As Double, APY4(0 To nBlocksF) As Double
            ' BLX(i) holds the width of row i.
            Dim BLX(0 To nBlocksF) As Double
            'define points of first block in row
            APX1(0) = P2.X : APY1(0) = P2.Y
            ' The bottom row's base corners are the user points P2 and P3 themselves.
            APX2(0) = P3.X : APY2(0) = P3.Y
            If ReinforcementIsR = False Then
                ' Corners 3 and 4 are raised by CY along the normal to the base: (−sin, cos) for
                ' left-facing walls and (+sin, cos) for right-facing ones.
                APX3(0) = APX2(0) - CY * Math.Sin(ALFAp)
                APY3(0) = APY2(0) + CY * Math.Cos(ALFAp)
                APX4(0) = APX1(0) - CY * Math.Sin(ALFAp)
                APY4(0) = APY1(0) + CY * Math.Cos(ALFAp)
            Else
                APX3(0) = APX2(0) + CY * Math.Sin(ALFAp)
                APY3(0) = APY2(0) + CY * Math.Cos(ALFAp)
                APX4(0) = APX1(0) + CY * Math.Sin(ALFAp)
                APY4(0) = APY1(0) + CY * Math.Cos(ALFAp)
            End If
            BLX(0) = Math.Sqrt((P3.X - P2.X) ^ 2 + (P3.Y - P2.Y) ^ 2)
            Dim AB1ROW As Double, AB2ROW As Double
            ' With GenerateMult, the width is rounded up to a whole number of CY lengths. For
            ' example, 2.0 with CY 0.8 gives Int(2.5)·0.8 = 1.6, which is less than 2.0, so the
            ' width becomes 2.4; an exact 1.6 stays as it is. Rounding to three decimals stops
            ' float residue from bumping a whole multiple. Only BLX changes, not the corners.
            If GenerateMult = True Then
                AB2ROW = Int(BLX(0) / CY) * CY 'if block length is not multiple of Depth, this is solved here
                If Math.Round(AB2ROW, 3) < Math.Round(BLX(0), 3) Then
                    AB2ROW = AB2ROW + CY
                    BLX(0) = AB2ROW
                End If
            End If
            'add blocks in row, starting from the top points of the previous block
            'to choose points, calculate the lines they belong in order to find the intersection
            Dim DIRE12 As Double = Calculate_Line_Direction(P2, P3)
            Dim DIRE23 As Double = Calculate_Line_Direction(P1, P2)
            Dim DIRE43 As Double = Calculate_Line_Direction(P4, P3)
            Dim AreParallel As Boolean, Xint As Double, Yint As Double
            Dim AreParallel1 As Boolean, Xint1 As Double, Yint1 As Double
            Dim iBlck As Integer
            ' For each row, a line with the base slope through the previous row's corner 4 is cut
            ' by the face line through P1 to give corner 1, and by the back line through P4 to
            ' give corner 2. This keeps rows parallel to the base while their ends follow the user
            ' lines.
            For iBlck = 1 To nBlocksF
                AreParallel = False
                Find_two_lines_intersection(DIRE12, DIRE23, APX4(iBlck - 1), APY4(iBlck - 1), P1.X, P1.Y, AreParallel, Xint, Yint)
                ' Parallel lines jump to label 11 at the end. MyBlockRows, Pbot, Ptop, nBlocks and
                ' Beta then keep their earlier values, while ReinforcementIsR and AlphaBase have
                ' already been updated.
                If AreParallel = True Then GoTo 11
                APX1(iBlck) = Xint : APY1(iBlck) = Yint
                AreParallel1 = False
                Find_two_lines_intersection(DIRE12, DIRE43, APX4(iBlck - 1), APY4(iBlck - 1), P4.X, P4.Y, AreParallel1, Xint1, Yint1)
                If AreParallel1 = True Then GoTo 11
                APX2(iBlck) = Xint1 : APY2(iBlck) = Yint1
                'with the use of CY find the other two points
                'these points are common for the two configurations
                If ReinforcementIsR = False Then
                    APX3(iBlck) = APX2(iBlck) - CY * Math.Sin(ALFAp)
                    APY3(iBlck) = APY2(iBlck) + CY * Math.Cos(ALFAp)
                    APX4(iBlck) = APX1(iBlck) - CY * Math.Sin(ALFAp)
                    APY4(iBlck) = APY1(iBlck) + CY * Math.Cos(ALFAp)

                Else
                    APX3(iBlck) = APX2(iBlck) + CY * Math.Sin(ALFAp)
                    APY3(iBlck) = APY2(iBlck) + CY * Math.Cos(ALFAp)
                    APX4(iBlck) = APX1(iBlck) + CY * Math.Sin(ALFAp)
                    APY4(iBlck) = APY1(iBlck) + CY * Math.Cos(ALFAp)
                End If
                ' Row width is the distance between corners 1 and 2, which is the length cut off
                ' between the face and back lines.
                BLX(iBlck) = Math.Sqrt((APX2(iBlck) - APX1(iBlck)) ^ 2 + (APY2(iBlck) - APY1(iBlck)) ^ 2)
                If GenerateMult = True Then
                    AB2ROW = Int(BLX(iBlck) / CY) * CY 'if block length is not multiple of Depth, this is solved 
                    If Math.Round(AB2ROW, 3) < Math.Round(BLX(iBlck), 3) Then
                        AB2ROW = AB2ROW + CY
                        BLX(iBlck) = AB2ROW
                    End If
                End If
            Next iBlck
            'phase2: along acsess at user input Pt2 to give vertical wall
            'using geomtric similarities
            'Use the displacement in the y axis in order to calculate the displacement AX1 in the x direction
            'symmetry applies as DX=Tan(alfap)DY
            Dim AX1 As Double, AY1 As Double
            ' Same sideways-and-down trim of the top row as in the three-point layout, using the
            ' fixed CY rows.
            If ReinforcementIsR = False Then
                AY1 = Math.Abs(P1.Y - APY4(nBlocksF))
                AX1 = Math.Abs(AY1 * Math.Tan(ALFAp))
                'AX1 and AY1 are the absolute displacements of the top line
                APX3(nBlocksF) = APX3(nBlocksF) + AX1
                APX4(nBlocksF) = APX4(nBlocksF) + AX1
                APY3(nBlocksF) = APY3(nBlocksF) - AY1
                APY4(nBlocksF) = APY4(nBlocksF) - AY1
            Else
                AY1 = Math.Abs(P1.Y - APY4(nBlocksF))
                AX1 = Math.Abs(AY1 * Math.Tan(ALFAp))
                'AX1 and AY1 are the absolute displacements of the top line
                APX3(nBlocksF) = APX3(nBlocksF) - AX1
                APX4(nBlocksF) = APX4(nBlocksF) - AX1
                APY3(nBlocksF) = APY3(nBlocksF) - AY1
                APY4(nBlocksF) = APY4(nBlocksF) - AY1
            End If
            MyBlockRows.Clear()
            ' One block per row with Width BLX and Height CY; the trimmed top row also keeps
            ' Height CY.
            If GenerateMult = False Then
                For iBlck = 0 To nBlocksF
                    MyBlockRows.Add(New BlockRow)
                    MyBlockRows(iBlck).Blocks.Add(New BlockBox)
                    MyBlockRows(iBlck).Blocks(0).X(0) = APX1(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(0) = APY1(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(1) = APX2(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(1) = APY2(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(2) = APX3(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(2) = APY3(iBlck)
                    MyBlockRows(iBlck).Blocks(0).X(3) = APX4(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Y(3) = APY4(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Width = BLX(iBlck)
                    MyBlockRows(iBlck).Blocks(0).Height = CY
                    If Me.ReinforcementIsR = False Then
                        MyBlockRows(iBlck).RefPoint.X = APX1(iBlck)
                        MyBlockRows(iBlck).RefPoint.Y = APY1(iBlck)
                    Else
                        MyBlockRows(iBlck).RefPoint.X = APX2(iBlck)
                        MyBlockRows(iBlck).RefPoint.Y = APY2(iBlck)
                    End If
                Next iBlck
            Else
                For iBlck = 0 To nBlocksF
                    MyBlockRows.Add(New BlockRow)
                    ' GenerateMult puts Round(BLX/CY) blocks in a row, for example 3 for 2.4 /
                    ' 0.8. Each block carries the full row's corners and width, so only the count
                    ' varies.
                    For Ctr As Integer = 0 To CInt(Math.Round(BLX(iBlck) / CY, 0)) - 1
                        MyBlockRows(iBlck).Blocks.Add(New BlockBox)
                        MyBlockRows(iBlck).Blocks(Ctr).X(0) = APX1(iBlck)
                        MyBlockRows(iBlck).Blocks(Ctr).Y(0) = APY1(iBlck)
                        MyBlockRows(iBlck).Blocks(Ctr).X(1) = APX2(iBlck)
                        MyBlockRows(iBlck).Blocks(Ctr).Y(1) = APY2(iBlck)
                        MyBlockRows(iBlck).Blocks(Ctr).X(2) = APX3(iBlck)
                        MyBlockRows(iBlck).Blocks(Ctr).Y(2) = APY3(iBlck)
                        MyBlockRows(iBlck).Blocks(Ctr).X(3) = APX4(iBlck)
                        MyBlockRows(iBlck).Blocks(Ctr).Y(3) = APY4(iBlck)
                        MyBlockRows(iBlck).Blocks(Ctr).Width = BLX(iBlck)
                        MyBlockRows(iBlck).Blocks(Ctr).Height = CY
                    Next Ctr
                    If Me.ReinforcementIsR = False Then
                        MyBlockRows(iBlck).RefPoint.X = APX1(iBlck)
                        MyBlockRows(iBlck).RefPoint.Y = APY1(iBlck)
                    Else
                        MyBlockRows(iBlck).RefPoint.X = APX2(iBlck)
                        MyBlockRows(iBlck).RefPoint.Y = APY2(iBlck)
                    End If
                Next iBlck
            End If

            ' The end points and counts come from the first block of the bottom and top rows.
            Me.Pbot.X = MyBlockRows(0).Blocks(0).X(0)
            Me.Pbot.Y = MyBlockRows(0).Blocks(0).Y(0)
            Me.Ptop.X = MyBlockRows(nBlocksF).Blocks(0).X(3)
            Me.Ptop.Y = MyBlockRows(nBlocksF).Blocks(0).Y(3)
            Me.nBlocks = nBlocksF
            Me.Beta = AlphaBase_rad * 180 / PI
11:
        End Sub
        ''' <summary>
        ''' Completes a block from corner 1 (X1, Y1). Corner 2 lies along the base angle at the
        ''' block width, and corners 3 and 4 are offset by the height along the normal (−sin, cos).
        ''' At angle 0, origin (1,2), width 0.9 and height 0.8 give (1.9,2), (1.9,2.8) and (1,2.8).
        ''' </summary>
        Public Sub Pass_coordinates_to_One_block_ReinLeft(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef X1 As Double, ByRef X2 As Double, ByRef X3 As Double, ByRef X4 As Double, ByRef Y1 As Double, ByRef Y2 As Double, ByRef Y3 As Double, ByRef Y4 As Double, ByRef BlockHeight As Double, ByRef Blockwidth As Double, ByRef AngleBase_rad As Double)
            X2 = X1 + Blockwidth * Math.Cos(AngleBase_rad)
            Y2 = Y1 + Blockwidth * Math.Sin(AngleBase_rad)
            X3 = X2 - BlockHeight * Math.Sin(AngleBase_rad)
            Y3 = Y2 + BlockHeight * Math.Cos(AngleBase_rad)
            X4 = X1 - BlockHeight * Math.Sin(AngleBase_rad)
            Y4 = Y1 + BlockHeight * Math.Cos(AngleBase_rad)
        End Sub
        ''' <summary>
        ''' Mirror of the left version: the base runs toward −X and the normal is (+sin, cos). At
        ''' angle 0, origin (1,2), width 0.9 and height 0.8 give (0.1,2), (0.1,2.8) and (1,2.8).
        ''' </summary>
        Public Sub Pass_coordinates_to_One_block_ReinRight(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef X1 As Double, ByRef X2 As Double, ByRef X3 As Double, ByRef X4 As Double, ByRef Y1 As Double, ByRef Y2 As Double, ByRef Y3 As Double, ByRef Y4 As Double, ByRef BlockHeight As Double, ByRef Blockwidth As Double, ByRef AngleBase_rad As Double)
            X2 = X1 - Blockwidth * Math.Cos(AngleBase_rad)
            Y2 = Y1 + Blockwidth * Math.Sin(AngleBase_rad)
            X3 = X2 + BlockHeight * Math.Sin(AngleBase_rad)
            Y3 = Y2 + BlockHeight * Math.Cos(AngleBase_rad)
            X4 = X1 + BlockHeight * Math.Sin(AngleBase_rad)
            Y4 = Y1 + BlockHeight * Math.Cos(AngleBase_rad)
        End Sub
        ''' <summary>
        ''' Chooses a hatch by WallType and hands every block of every row to Draw_Blockbox with the
        ''' graph's scales; the brushes created here are disposed here.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As Font)
            'draw gabions
            Dim myp As New System.Drawing.Pen(Color.DimGray)
            Dim myn As Integer
            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Dim RevX = MyG.ReverseX
            Dim RevY = MyG.ReverseY
            Select Case Me.WallType
                Case 1
                    'draw the wall with simple block color
                    '1: dummy blocks
                    Dim WS As New System.Drawing.SolidBrush(Color.Black)
                    ' Dotted-diamond hatch in black on orange; Draw_Blockbox fills with this hatch
                    ' and outlines in black.
                    Dim WH As New System.Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.DottedDiamond, Color.Black, Color.Orange)
                    Dim nMax = Me.MyBlockRows.Count - 1
                    For myn = 0 To nMax
                        For Each B1 As BlockBox In Me.MyBlockRows(myn).Blocks
                            B1.Draw_Blockbox(g, MyG, Xo, Yo, SCLX, SCLY, Color.Black, WS, WH, MyI)
                        Next
                    Next
                    WS.Dispose() : WH.Dispose()
                Case 2
                    '2: draw gabions
                    Dim WS As New System.Drawing.SolidBrush(Color.Black)
                    ' Backward-diagonal hatch in black on gray.
                    Dim WH As New System.Drawing.Drawing2D.HatchBrush(Drawing.Drawing2D.HatchStyle.BackwardDiagonal, Color.Black, Color.Gray)
                    Dim nMax = Me.MyBlockRows.Count - 1
                    For myn = 0 To nMax
                        For Each B1 As BlockBox In Me.MyBlockRows(myn).Blocks
                            B1.Draw_Blockbox(g, MyG, Xo, Yo, SCLX, SCLY, Color.Black, WS, WH, MyI)
                        Next
                    Next
                    WS.Dispose() : WH.Dispose()
                Case 0
                    'nothing to draw
            End Select
            myp.Dispose()
        End Sub
        ''' <summary>
        ''' Brings Stages to exactly nST + 1 entries. For example, Count 3 with nST 5 appends
        ''' entries 3, 4 and 5, while Count 6 with nST 3 removes entries 5 and 4.
        ''' </summary>
        Public Sub RedimInputParameters(ByVal nST As Integer)
            'add or remove parameters when cahnging the number of stages of deformation-integration method
            Dim I1 As Integer = Stages.Count - 1
            ' An empty list gets nST + 1 fresh entries, all active.
            If Stages.Count = 0 Then 'create all stages
                For I = 0 To nST
                    Stages.Add(New MSEstageOptions With {.IsActive = True})
                Next
            ElseIf Stages.Count - 1 < nST Then 'add new
                ' Every new entry is a clone of the entry that was last before growing (index I1),
                ' so the new stages start with its settings without sharing the object.
                For I = Stages.Count To nST 'add new rows
                    Stages.Add(Me.Stages(I1).Clone)                               'with duplication of components from previous stage
                Next
            ElseIf Stages.Count - 1 > nST Then
                ' Removing from the end downward keeps the remaining indices valid while the loop
                ' runs.
                For I = I1 To nST + 1 Step -1 'delete multiple rows, reverse order loop
                    Stages.RemoveAt(I)
                Next I
            End If
        End Sub
        ''' <summary>
        ''' Sets IsActive to StateB for stages MyN1 through MyN2 inclusive.
        ''' </summary>
        Public Sub SetActiveFrom(ByVal MyN1 As Integer, ByVal MyN2 As Integer, ByRef StateB As Boolean, ByVal OptionSetAllB As Boolean)
            'make active/inactive stages
            'b1 to b2
            If OptionSetAllB Then
                MyN1 = 0
                MyN2 = Stages.Count - 1
            End If
            ' An index past the end is caught by the empty Catch, which stops the loop; stages
            ' already set keep the new state.
            Try
                Dim i As Integer
                For i = MyN1 To MyN2
                    Stages(i).IsActive = StateB
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Appends one stage and fills it with a clone of the previous last stage; expects at least
        ''' one stage, since index Count − 1 is read.
        ''' </summary>
        Public Sub AddStage()
            Dim MyN As Integer = Stages.Count
            Me.RedimInputParameters(MyN)
            Me.CopyStageInput(MyN - 1, MyN)
        End Sub
        ''' <summary>
        ''' List.RemoveAt throws for an index outside the list.
        ''' </summary>
        Public Sub DeleteStage(ByRef nDEL As Integer)
            Me.Stages.RemoveAt(nDEL)
        End Sub
        ''' <summary>
        ''' Inserts a clone of stage iST at iST, so the original moves to iST + 1 and the two are
        ''' identical but separate.
        ''' </summary>
        Public Sub InsertStage(ByRef iST)
            Dim STS As MSEstageOptions
            STS = Me.Stages(iST).Clone()
            Stages.Insert(iST, STS)
        End Sub
        ''' <summary>
        ''' Replaces slot MyN2 with an independent clone of MyN1; both indices must already exist.
        ''' </summary>
        Public Sub CopyStageInput(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            Stages(MyN2) = Stages(MyN1).Clone
        End Sub
        ''' <summary>
        ''' Copies the wall into W2 with new arrays and lists so the two do not share rows or
        ''' stages. Nd, GabionRows, SoilReinforcements and DetectPath are not copied.
        ''' </summary>
        Public Sub Copy(ByRef W1 As MSEwall, ByRef W2 As MSEwall)
            'exact copy of the main wall component from 1 to 2
            If W1.Name = "" Then W1.Name = " "
            W2.Name = W1.Name
            W2.WallType = W1.WallType
            W2.DELTA = W1.DELTA
            W2.Y = W1.Y
            W2.Ptop.X = W1.Ptop.X
            W2.Ptop.Y = W1.Ptop.Y
            W2.Pbot.X = W1.Pbot.X
            W2.Pbot.Y = W1.Pbot.Y
            W2.Beta = W1.Beta
            W2.ReinforcementIsR = W1.ReinforcementIsR
            ' A fresh array keeps W2 from sharing W1's gType.
            W2.gType = New Double(2) {}
            For I = 0 To 2
                W2.gType(I) = W1.gType(I)
            Next
            W2.nBlocks = W1.nBlocks
            W2.UseConcreteFooting = W1.UseConcreteFooting
            W2.FootB = W1.FootB
            W2.FootT = W1.FootT
            W2.AlphaBase = W1.AlphaBase
            W2.SlabIndex = W1.SlabIndex
            W2.GB_UseCustom = W1.GB_UseCustom
            W2.GB_UseCustom = W1.GB_UseCustom
            ' Writes into W2's existing Gabion, which New always creates.
            W1.Gabion.Copy_Blockbox(W1.Gabion, W2.Gabion)
            Dim MyMax = W1.MyBlockRows.Count - 1
            ' Each row copy goes into a brand-new BlockRow, because Copy_Blockrow appends to
            ' whatever blocks the target already holds.
            W2.MyBlockRows = New List(Of BlockRow)
            For I = 0 To MyMax
                W2.MyBlockRows.Add(New BlockRow)
                W1.MyBlockRows(I).Copy_Blockrow(W1.MyBlockRows(I), W2.MyBlockRows(I))
            Next I
            'sets of block rows (not necessarily the same as "stages")
            '____stages (each point of reference for this "wallsubprofile" is linked to different soil designsections)
            Dim MyMax1 = W1.Stages.Count - 1
            ' W2's stages are cleared and refilled with clones, so later edits to either wall stay
            ' separate.
            W2.Stages.Clear()
            For I = 0 To MyMax1
                W2.Stages.Add(W1.Stages(I).Clone)
            Next I
        End Sub
    End Class
    ''' <summary>
    ''' Per-stage switches for a wall; Clone copies all three fields into a new instance.
    ''' </summary>
    Public Class MSEstageOptions
        Public IsActive As Boolean
        Public UseStageActivations As Boolean
        Public ActiveTopElevation As Double
        Public Function Clone() As MSEstageOptions
            Return New MSEstageOptions With {.IsActive = Me.IsActive, .UseStageActivations = Me.UseStageActivations, .ActiveTopElevation = Me.ActiveTopElevation}
        End Function
    End Class
    Public Class ConcretePanel
        Public Name As String
        Public Width As Double
        Public Height As Double
        Public Length As Double
    End Class
    ''' <summary>
    ''' A quadrilateral block. The generators store corners 0 to 3 in X and Y as base start, base
    ''' end, above base end and above base start, while Width and Height hold its size.
    ''' </summary>
    Public Class BlockBox
        'general dimensions
        Public Name As String
        Public Width As Double
        Public Height As Double
        Public Length As Double
        'gabions
        Public g As Double, W As Double
        'concrete panel blocks'thickness same as wall width
        Public X(3) As Double
        Public Y(3) As Double
        'detectin window support
        Public DetectPath As DetectionPath
        ''' <summary>
        ''' Unit system 1 gets 3 by 3 by 6, and any other value gets 0.9 by 0.8 by 1.5.
        ''' </summary>
        Public Sub SetDefault(ByRef MyU As Integer)
            If MyU = 1 Then
                Width = 3
                Height = 3
                Length = 6
            Else
                Width = 0.9
                Height = 0.8
                Length = 1.5
            End If
        End Sub
        ''' <summary>
        ''' Maps the four corners to screen pixels, closes them into a path, fills it with the hatch
        ''' MyB2 and outlines it in black.
        ''' </summary>
        Public Sub Draw_Blockbox(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLX As Double, ByRef SCLY As Double, ByRef Fcolor As Color, ByRef MyB As SolidBrush, ByRef MyB2 As Drawing2D.HatchBrush, ByRef MyI As ProjectInformation)
            'use gradient brush for layers
            Dim APX(3) As Integer, APY(3) As Integer
            Dim CX As Integer, Cy As Integer
            Dim lb As New Pen(Color.Black)
            Dim AP As New Drawing2D.GraphicsPath
            Dim WDM As Double = 12
            If MyI.UnitSystem >= 2 Then WDM = MyI.ConvLD
            Dim SC As Double = SCLX / WDM
            'careful: here the rule max-min align with screen coordinates system
            Dim II As Integer = 0
            ' Screen X grows with world X from Xmin, and screen Y is flipped from Ymax because
            ' screen Y grows downward. With Xo = Yo = 0, Xmin 0, Ymax 10 and both scales 20, the
            ' corner (2,3) maps to (40,140); the result is rounded into an Integer.
            APX(II) = Xo + (X(II) - MyG.Xmin) * SCLX
            APY(II) = Yo + (MyG.Ymax - Y(II)) * SCLY
            CX = APX(II) : Cy = APY(II)
            ' Adds the edges 0→1, 1→2 and 2→3 in order, each starting where the last ended.
            For II = 1 To 3
                APX(II) = Xo + (X(II) - MyG.Xmin) * SCLX
                APY(II) = Yo + (MyG.Ymax - Y(II)) * SCLY
                AP.AddLine(CX, Cy, APX(II), APY(II))
                CX = APX(II) : Cy = APY(II)
            Next
            ' The closing edge 3→0 completes the outline before it is filled.
            AP.AddLine(CX, Cy, APX(0), APY(0))
            g.FillPath(MyB2, AP)
            g.DrawPath(lb, AP)
            lb.Dispose()
            AP.Dispose()
        End Sub
        ''' <summary>
        ''' Appends the same four screen-mapped edges to a path owned by the caller without drawing
        ''' it, so several blocks can be combined into one figure.
        ''' </summary>
        Public Sub AddToPath(ByRef GRP As Drawing2D.GraphicsPath, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLX As Double, ByRef SCLY As Double)
            Dim APX(3) As Integer, APY(3) As Integer
            Dim CX As Integer, Cy As Integer
            'careful: here the rule max-min align with screen coordinates system
            Dim II As Integer = 0
            APX(II) = Xo + (X(II) - MyG.Xmin) * SCLX
            APY(II) = Yo + (MyG.Ymax - Y(II)) * SCLY
            CX = APX(II) : Cy = APY(II)
            For II = 1 To 3
                APX(II) = Xo + (X(II) - MyG.Xmin) * SCLX
                APY(II) = Yo + (MyG.Ymax - Y(II)) * SCLY
                GRP.AddLine(CX, Cy, APX(II), APY(II))
                CX = APX(II) : Cy = APY(II)
            Next
            GRP.AddLine(CX, Cy, APX(0), APY(0))
        End Sub
        ''' <summary>
        ''' Gives B2 new corner arrays sized like B1's and copies indices 0 to 3, so the two blocks
        ''' never share arrays.
        ''' </summary>
        Public Sub Copy_Blockbox(ByRef B1 As BlockBox, ByRef B2 As BlockBox)
            B2.Name = B1.Name
            B2.Width = B1.Width
            B2.Height = B1.Height
            B2.Length = B1.Length
            B2.g = B1.g
            B2.W = B1.W
            Dim UBE As Integer = (B1.X.GetUpperBound(0))
            B2.X = New Double(UBE) {}
            B2.Y = New Double(UBE) {}
            Dim I As Integer = 0
            Do
                B2.X(I) = B1.X(I)
                B2.Y(I) = B1.Y(I)
                I = I + 1
            Loop While I <= 3
        End Sub
    End Class
    ''' <summary>
    ''' One row of blocks; RefPoint is the row's anchor corner, chosen by the generators from the
    ''' wall's facing side.
    ''' </summary>
    Public Class BlockRow
        Public Blocks As New List(Of BlockBox)
        Public ReferenceRight As Boolean
        Public RefPoint As Dpoint
        ''' <summary>
        ''' Appends copies of B1's blocks to B2 without clearing B2 first, so B2 should be a new
        ''' row.
        ''' </summary>
        Public Sub Copy_Blockrow(ByRef B1 As BlockRow, ByRef B2 As BlockRow)
            If B1.Blocks Is Nothing Then
                B2.Blocks.Clear()
            Else
                Dim MyMax = B1.Blocks.Count - 1
                For I = 0 To MyMax
                    B2.Blocks.Add(New BlockBox)
                    B1.Blocks(I).Copy_Blockbox(B1.Blocks(I), B2.Blocks(I))
                Next I
            End If
            B2.ReferenceRight = B1.ReferenceRight
            B2.RefPoint.X = B1.RefPoint.X
            B2.RefPoint.Y = B1.RefPoint.Y
        End Sub
    End Class

    ''' <summary>
    ''' Grows the section's wall array by one and places a new default wall at the end.
    ''' </summary>
    Public Sub Create_New_MSEWall(ByRef DS As DesignSection, ByRef PT() As Dpoint)
        'dimension first stage object array
        Dim N As Integer
        ' With no array yet, N is −1, so ReDim Preserve creates a one-element array at index 0.
        If DS.MSEwalls Is Nothing Then N = -1 Else N = (DS.MSEwalls.GetUpperBound(0))
        ReDim Preserve DS.MSEwalls(N + 1)
        DS.MSEwalls(N + 1) = New MSEwall(DS.ProjectInfo.UnitSystem)

    End Sub
    ''' <summary>
    ''' Draws each wall of the section in array order.
    ''' </summary>
    Public Sub DrawMSEWalls(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef g As Graphics, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As Font)
        'draw mse walls
        If DS.MSEwalls Is Nothing Then Exit Sub
        ' An exception ends the drawing of the remaining walls without reporting anything.
        Try ' prevent end drawing in case of unexisting datya
            For i = 0 To DS.MSEwalls.GetUpperBound(0)
                DS.MSEwalls(i).Draw(g, MyN, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, MyFont)
            Next
        Catch ex As Exception
            'i dont need to do anything if this happens. This happens when the first stage is created and becauseof referencing the drawing 
            'function is called vut there is no information yet to draw
        End Try
    End Sub

    '==========================================================
    Public Function Calculate_Line_Direction(ByRef P1 As Dpoint, ByRef P2 As Dpoint) As Double
        ' Returns the slope of the line P1→P2. For example, (0,0) to (2,1) gives 0.5; a vertical
        ' line gets 1e8, so two vertical lines count as parallel.
        Dim LineDirection As Double
        If P2.X = P1.X Then
            LineDirection = 1 / (10 ^ -8)
        Else
            LineDirection = (P2.Y - P1.Y) / (P2.X - P1.X)
        End If
        Return LineDirection
    End Function
    ''' <summary>
    ''' Intersects the lines y = lamda1·(x − X1) + Y1 and y = lamda2·(x − X2) + Y2. When the slopes
    ''' are equal, only AreParallel is set and Xint and Yint are left unchanged.
    ''' </summary>
    Public Sub Find_two_lines_intersection(ByRef lamda1 As Double, ByRef lamda2 As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef AreParallel As Boolean, ByRef Xint As Double, ByRef Yint As Double)
        ' The test is exact equality, so nearly parallel lines still produce a distant
        ' intersection.
        If lamda1 = lamda2 Then
            AreParallel = True
            Exit Sub
        Else
            AreParallel = False
        End If
        ' Setting the two line equations equal gives x·(lamda1 − lamda2) = lamda1·X1 − Y1 −
        ' lamda2·X2 + Y2. For example, slope 0 through (0,2) and slope 1 through (0,0) give Xint =
        ' 2 and Yint = 2.
        Xint = (lamda1 * X1 - Y1 - lamda2 * X2 + Y2) / (lamda1 - lamda2)
        Yint = (lamda1 * (Xint - X1)) + Y1
    End Sub
End Module
