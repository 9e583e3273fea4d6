' Holds the state of one footing or pile cap and draws it. The state covers plan and elevation
' geometry, material and shape codes, per-load-case load arrays, attached piles, analysis result
' holders and private graphics lists. Draw cuts the footing outline at a mid elevation and turns
' each pair of crossings into a filled GraphicsPath, with optional side walls above or below the
' slab. For an active load case it then adds piles, a name label, point loads and area loads.
' DrawOnRotatedAxis and IntersectionPTSalongLine both take the footing's four plan corners, rotate
' them by THETA and map them into a wall frame before using them. Callers must size the
' per-load-case arrays so that index MyN exists before drawing.
Option Strict Off
Option Explicit On

Imports STRAUSS
Imports System.Drawing.Drawing2D
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_Methods
Imports HelixPile.MOD_NewDrawingFunctions
Imports g3
Imports HelixPile.MODgraphs
Partial Module MOD_Footings

    Partial Public Class Footing

        Public id As Integer
        ''' <summary>
        ''' Set to "New Footing" by the constructor, and shown in both drawing routines with " (3D)"
        ''' appended.
        ''' </summary>
        Public Name As String 'Unique name to Identify the Helical Anchor

        Public TAG As String


        ''' <summary>
        ''' z is the base elevation: Draw puts the slab bottom at z and the slab top at z + T. x and
        ''' y are the plan centre used for the corner points.
        ''' </summary>
        Public x As Double
        Public z As Double
        Public y As Double
        ''' <summary>
        ''' Compared against MAT_CONC and MAT_STEEL; it defaults to concrete.
        ''' </summary>
        Public MaterialType As Integer = 0 'see below
        Public Const MAT_CONC As Integer = 0
        Public Const MAT_STEEL As Integer = 1

        Public xg As Double
        Public zg As Double
        Public yg As Double
        Public ConcMatIndex As Integer
        Public RebarMatIndex As Integer

        ''' <summary>
        ''' T is the slab thickness. L is the height of the narrow stub drawn above the slab top,
        ''' which reaches z + T + L.
        ''' </summary>
        Public T As Double
        Public L As Double
        ''' <summary>
        ''' Bx and By are the plan dimensions used to build the rectangle corners in
        ''' DrawOnRotatedAxis and IntersectionPTSalongLine, whatever the Shape value.
        ''' </summary>
        Public Bx As Double
        Public By As Double
        Public r As Double
        Public chamfer As Double
        Public Dx As Double
        Public Dy As Double
        Public nMin As Double
        Public Dyw As Double
        Public Shape As Integer 'see below
        Public Const Shape_Rect As Integer = 0
        Public Const Shape_CIRC As Integer = 1
        Public Const Shape_TRIANGLE As Integer = 2
        Public Const Shape_HEX As Integer = 3
        Public Const Shape_OCT As Integer = 4
        Public Const Shape_USER As Integer = 5  'Note: this is not used anymore -> We use a user defined polygon Now


        'Loads that are still used ----------------
        'Loads for each Load Case
        Public IsActive() As Boolean       'Records weither the point is active or not for a given load case
        Public IsSurface As Boolean        'Involves areal load is actually actiing on the entire surface of the element i.e. P = p*area)
        Public TreatAsPointLoad() As Boolean
        Public AverageLoad() As Boolean
        ''' <summary>
        ''' Each array is indexed by load case number, the MyN of the drawing routines. Draw reads
        ''' P, Mx, Vx, Myy and Vy only when LoadingMode is LoadingModeType_OneLoad.
        ''' </summary>
        Public P() As Double 'Direct Load
        Public Vx() As Double 'Used for pushing
        Public Vy() As Double 'Used for pushing
        Public Mx() As Double 'Used for pushing
        Public Myy() As Double 'Used for pushing
        Public Torsion() As Double
        'End of loads that are still used---------------------

        Public THETA As Double
        Public WallIndex As Integer
        Public ElasticityEquation As Integer
        Public DetectPath As DetectionPath
        Public DetectPathPlan As DetectionPath
        Public Piles As New List(Of FootingPile) 'This is the list of individual piles attached to the footing or cap.

        Public RES As New PileCapResults
        Public PilesAreFixed As Boolean
        Public PileCapLatLoadSharePercent As Double 'if a latreal load is applied to a pile cap; percent of lateral load assigned to pile cap

        Public LoadingMode As Integer = LoadingModeType_OneLoad

        ''' <summary>
        ''' Draw labels point loads only in this mode. In LoadingModeType_LoadGroups the loads come
        ''' from MyLoads instead.
        ''' </summary>
        Public Const LoadingModeType_OneLoad = 0  'D, Mx,ort My, Vx or Vy - in thisi mode, load cases are managed globally at the all footings
        Public Const LoadingModeType_LoadGroups = 1  'Load Groups are use to specify load idealizaitons which include various load cases
        'LoadGroup data is managed via footing's MyLoads function

        Public MyLoads As New List(Of LoadGroup)
        'LoadingMode values = 0       LoadingMode=1
        'Load Groups        No          Yes
        'Global Loads Used  Yes         No
        Public LateralGroupMode As Integer = GrouMode_Default
        ''' <summary>
        ''' Three of the constants below share the value 2, so a comparison cannot tell them apart.
        ''' The meaning depends on whether LateralGroupMode or VerticalGroupMode is being read.
        ''' </summary>
        Public VerticalGroupMode As Integer = GrouMode_Default
        Public Const GroupMode_Ignore As Integer = -1
        Public Const GrouMode_Default As Integer = 0
        Public Const GroupMode_UserIndividual As Integer = 1
        Public Const GroupMode_PoulosDavisFloating As Integer = 2
        Public Const GroupMode_LateralXYindendent As Integer = 2
        Public Const GroupMode_VerticalSingle As Integer = 2

        Public TreatAsPileRaft As Boolean
        Public IgnorePileCapWeight As Boolean
        Public RigidPerimeterConnection As Boolean = False

        Public PileRaftPileMethod As Integer  'Defines the way the piles are designed
        Public Const PileRaftPileMethod_Default = 0
        Public Const PileRaftPileMethod_GroupMultiplies As Integer = 1

        Public PileRaftSoilSpringMethod As Integer = 0 'set to False if we put User springs under the slab or user lateral springs on perimeter walls
        Public PileRaftLateralResMethod As Integer = 0
        Public Const PileRaftSoilSpringMethod_Center As Integer = 0
        Public Const PileRaftSoilSpringMethod_AtEachPT As Integer = 1

        ''' <summary>
        ''' Shared flags, so a change applies to every Footing at once.
        ''' </summary>
        Public Shared ShowTopReinforcementBars As Boolean = False
        Public Shared ShowBottomReinforcementBars As Boolean = False
        Public Shared ShowReinforcementNames As Boolean = True
        Public Shared ShowPunchingChecks As Boolean = False
        Public Shared ShowPunchingChecksTensionOnly As Boolean = False

        Public RunTimeSidewallSprings As New List(Of slabSpring)
        Public RestrainSlabSprings As New List(Of slabSpring)

        Public pilegroupAnalysis As HelixPile.MOD_PyPileGroup.Pilegroup
        Public CapMeshResults As New List(Of PileCapMeshResults)
        Public CapMeshResultsDyn As New List(Of List(Of MOD_PileCapResults.PileCapMeshResults))


        Public SlabResults As New List(Of FEslab3D)
        Public ShellCoords As New List(Of shellResultsCoordinator)
        Public soilMeshResults As New List(Of SoilmeshResults)


        Public UserPerimeter As New ModBorings.SurfaceLine
        Public MyAreaLoads As New List(Of AreaLoad)

        Public MyLinearLoads As New List(Of LinearLoad)


        'Drawing and graphic Objects---------------------
        Private graphicObjectsLoads As New List(Of GraphicsObjectInt) 'Graphics Object Holder
        Private graphicObjectsLoadswords As New List(Of text3D) 'Load Text Properties
        Private graphicObjectsSlab As New List(Of GraphicsObjectInt) 'Graphics Object Holder
        Private graphicsObjectsSlabReinf As New List(Of GraphicsObjectInt) 'Graphics Object Holder
        Private graphicObjects3dSoil As New List(Of GraphicsObjectInt) 'Graphics Object Holder

        Public SlabStrips As New List(Of MOD_SlabStrip.SlabStrip)
        Public PreferredReinforcements As New MOD_SlabStrip.SlabPreferredReinforcementSets
        Public TreatAsSlab As Boolean = True
        Public RAT_MAX_STR As Double = 0
        Public RAT_MAX_STR_MOMENT As Double = 0
        Public RAT_MAX_STR_SHEAR As Double = 0
        Public PunchingResults As New MOD_SlabStrip.PunchingResultsHolder
        Public SteelMatIndex As Integer = 0
        Public UseSideWalls As Boolean = False
        ''' <summary>
        ''' The sign of Hwalls picks the wall direction: zero or positive walls rise above the slab
        ''' top, and negative walls hang below the slab base. Twalls is the wall thickness inset
        ''' from each outer edge.
        ''' </summary>
        Public Hwalls As Double = 3
        Public Twalls As Double = 2
        Public SideWalls As New List(Of PerimeterWall)
        Public FlowDirectionCalcRAD() As Double

        ''' <summary>
        ''' The argument is not read. The per-load-case arrays are not allocated here, so they must
        ''' be sized before Draw indexes them.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean)
            Name = "New Footing"
            TAG = " "
        End Sub

        ''' <summary>
        ''' Example: z = 0, T = 2, Hwalls = 3 with side walls on gives 5. With Hwalls = -3 the walls
        ''' hang down, so the top stays at the slab top, 2.
        ''' </summary>
        Public Function GetSideWallElevationTOP() As Double
            'Reports the Sidewall elevation at the top of the sidewall

            If UseSideWalls = False Then
                Return Me.z + Me.T
            Else
                If Me.Hwalls >= 0 Then
                    Return Me.z + Me.T + Me.Hwalls
                Else
                    Return Me.z + Me.T
                End If
            End If

        End Function
        ''' <summary>
        ''' Example: z = 0 and Hwalls = -3 with side walls on gives -3. Positive or zero Hwalls
        ''' leaves the bottom at the slab base z.
        ''' </summary>
        Public Function GetSideWallElevationBOTTOM() As Double
            'Reports the sidewall elevation at the bottom of the sidewall

            If UseSideWalls = False Then
                Return Me.z
            Else
                If Me.Hwalls >= 0 Then
                    Return Me.z
                Else
                    Return Me.z + Me.Hwalls
                End If
            End If

        End Function
        ''' <summary>
        ''' Draws a side-view section of the footing for load case MyN using the MyG scales and
        ''' origin Xo, Yo. The section is taken at the middle of the y1Min..y1Max band. Screen y
        ''' grows downward, so larger elevations map to smaller pixel rows.
        ''' </summary>
        Public Sub Draw(ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByVal MyN As Integer, ByVal Xo As Double, ByVal Yo As Double, ByRef MyI As ProjectInformation, ByRef OptConsiderYlims As Boolean, ByRef y1Min As Double, ByRef y1Max As Double, ByVal OptShowPileNames As Boolean, ByRef DS As DesignSection)

            Dim HatchX As Integer
            Dim pen As New Pen(Color.Black)
            pen.Width = 1

            Dim x1 As Integer
            Dim x2 As Integer
            Dim y1 As Integer
            Dim y2 As Integer
            Dim pfont As New System.Drawing.Font("Arial", 8, FontStyle.Regular)
            Dim brush As New SolidBrush(Color.Black)
            Dim brush2 As New SolidBrush(Color.Black)
            Dim ScaleX = MyG.ScaleX
            Dim ScaleY = MyG.ScaleY

            Dim HatchY As Integer
            Dim xwidth As Integer
            Dim yTop As Integer
            Dim ltxt As String
            Dim Wtxt As SizeF

            ' Example: y1Min = 0 and y1Max = 10 cut the footing outline at y = 5. The returned x
            ' values are the crossings along that line.
            Dim Ylat As Double = 0.5 * (y1Max + y1Min)
            Dim arr As New List(Of Double)
            arr = Me.ReturnListOfIntersectsAtY(Ylat)

            ' With no crossings the cut line misses the footing, so only the pens, brushes and
            ' font are released and nothing is drawn.
            If arr.Count = 0 Then
                pen.Dispose()
                pfont.Dispose()
                brush.Dispose()
                brush2.Dispose()
                Exit Sub
            End If

            ' y1 is the pixel row of the slab top (z + T) and y2 the row of the slab base (z), so
            ' y1 < y2 whenever T > 0.
            y1 = Yo + (MyG.Ymax - (Me.Z + Me.T)) * ScaleY
            Dim Xc As Integer = Xo + (Me.X - Me.bx / 2 - MyG.Xmin) * ScaleX
            y2 = Yo + (MyG.Ymax - Me.Z) * ScaleY
            Xc = Xo + (Me.X + Me.bx / 2 - MyG.Xmin) * ScaleX
            xwidth = Math.Max(CInt(Me.Bx * ScaleX), 5)
            HatchX = Math.Max(HatchX, 5)

            'calculate the hatch width
            Dim ltem As Double = Math.Abs(bx * Math.Cos(THETA * Math.PI / 180) + by * Math.Sin(THETA * Math.PI / 180))
            ' The stub width uses the footing width projected onto x for rotation THETA, with 4
            ' pixels as the minimum. Example: Bx = 10, By = 4, THETA = 0 gives ltem = 10, and with
            ' ScaleX = 5 HatchY becomes max(4, 10) = 10 pixels.
            HatchY = 4
            HatchY = Math.Max(HatchY, 0.2 * ltem * ScaleX)

            ' The stub runs from the slab top up L units. xl shifts its left edge by half of
            ' HatchY so the stub is centred on the footing's x.
            yTop = Yo + (MyG.Ymax - (Me.Z + Me.T + Me.L)) * ScaleY
            Dim xl As Integer = Xo + (Me.X - MyG.Xmin) * ScaleX - HatchY / 2
            Dim hws As Integer = Me.L * ScaleY

            brush.Color = Color.LightGray
            pen.DashStyle = Drawing.Drawing2D.DashStyle.Dash

            pen.Color = Color.Gray
            brush2.Color = Color.LightGray

            Dim footingPath As New Drawing2D.GraphicsPath

            Dim IncludeSideWalls As Boolean = False
            ' Walls are drawn only when they are enabled and have a nonzero height. A zero Hwalls
            ' falls back to the plain slab section.
            If Me.UseSideWalls = True And Me.Hwalls <> 0 Then
                IncludeSideWalls = True
            End If

            ' Without walls, each span becomes a rectangle from the slab top row y1 to the base
            ' row y2. All spans are gathered into one path so a single fill and stroke cover them.
            If IncludeSideWalls = False Then
                ' Each pair of crossings (entry, exit) bounds one solid span of the cut, so arr is
                ' read two at a time; an unpaired last entry is skipped.
                For i = 0 To arr.Count - 2 Step 2

                    Dim footingPathSolid As New Drawing2D.GraphicsPath

                    x1 = CInt(Xo + (arr(i) - MyG.Xmin) * ScaleX)
                    x2 = CInt(Xo + (arr(i + 1) - MyG.Xmin) * ScaleX)

                    footingPathSolid.AddLine(x1, y1, x2, y1)
                    footingPathSolid.AddLine(x2, y1, x2, y2)
                    footingPathSolid.AddLine(x2, y2, x1, y2)
                    footingPathSolid.CloseFigure()

                    footingPath.AddPath(footingPathSolid, False)
                    footingPathSolid.Dispose()

                Next
            ElseIf Me.Hwalls >= 0 Then

                ' Walls rise above the slab, so their top row is at z + T + Hwalls. This row sits
                ' above y1 on screen.
                Dim ybTOP As Integer = Yo + (MyG.Ymax - (Me.z + Me.T + Me.Hwalls)) * ScaleY

                For i = 0 To arr.Count - 2 Step 2

                    Dim footingPathSolid As New Drawing2D.GraphicsPath

                    x1 = CInt(Xo + (arr(i) - MyG.Xmin) * ScaleX)
                    Dim x1b As Integer = Xo + (arr(i) + Me.Twalls - MyG.Xmin) * ScaleX
                    Dim x2b As Integer = Xo + (arr(i + 1) - Me.Twalls - MyG.Xmin) * ScaleX
                    x2 = CInt(Xo + (arr(i + 1) - MyG.Xmin) * ScaleX)

                    ' The outline traces a U: up the outer left face to the wall top, in by
                    ' Twalls, down to the slab top, across, up the inner right face, out to the
                    ' right edge, down to the base, then back along the base. Example: crossings 0
                    ' and 10 with Twalls 2 put the inner faces at 2 and 8.
                    footingPathSolid.AddLine(x1, y2, x1, ybTOP)
                    footingPathSolid.AddLine(x1, ybTOP, x1b, ybTOP)


                    footingPathSolid.AddLine(x1b, ybTOP, x1b, y1)


                    footingPathSolid.AddLine(x1b, y1, x2b, y1)


                    footingPathSolid.AddLine(x2b, y1, x2b, ybTOP)


                    footingPathSolid.AddLine(x2b, ybTOP, x2, ybTOP)


                    footingPathSolid.AddLine(x2, ybTOP, x2, y2)
                    footingPathSolid.AddLine(x2, y2, x1, y2)
                    footingPathSolid.CloseFigure()

                    footingPath.AddPath(footingPathSolid, False)
                    footingPathSolid.Dispose()

                Next
            Else
                ' Walls hang below the base, so ybTOP is here the row of the wall bottom, z +
                ' Hwalls. This row is below y2 on screen.
                Dim ybTOP As Integer = Yo + (MyG.Ymax - (Me.z + Me.Hwalls)) * ScaleY

                For i = 0 To arr.Count - 2 Step 2

                    Dim footingPathSolid As New Drawing2D.GraphicsPath

                    x1 = CInt(Xo + (arr(i) - MyG.Xmin) * ScaleX)
                    Dim x1b As Integer = Xo + (arr(i) + Me.Twalls - MyG.Xmin) * ScaleX
                    Dim x2b As Integer = Xo + (arr(i + 1) - Me.Twalls - MyG.Xmin) * ScaleX
                    x2 = CInt(Xo + (arr(i + 1) - MyG.Xmin) * ScaleX)

                    ' The inverted U goes from the slab top down the outer faces to the wall
                    ' bottom, and in by Twalls to meet the slab base at y2. The slab's upper edge
                    ' closes the figure at y1.
                    footingPathSolid.AddLine(x1, y1, x1, ybTOP)
                    footingPathSolid.AddLine(x1, ybTOP, x1b, ybTOP)


                    footingPathSolid.AddLine(x1b, ybTOP, x1b, y2)


                    footingPathSolid.AddLine(x1b, y2, x2b, y2)


                    footingPathSolid.AddLine(x2b, y2, x2b, ybTOP)


                    footingPathSolid.AddLine(x2b, ybTOP, x2, ybTOP)


                    footingPathSolid.AddLine(x2, ybTOP, x2, y1)
                    footingPathSolid.AddLine(x2, y1, x1, y1)


                    footingPathSolid.CloseFigure()

                    footingPath.AddPath(footingPathSolid, False)
                    footingPathSolid.Dispose()


                Next
            End If


            ' IsActive must hold an entry for MyN. Inactive footings keep the dashed grey outline
            ' and stub with no fill and no piles, and their label stays light grey.
            If Me.IsActive(MyN) = True Then
                g.FillPath(brush, footingPath)

                g.FillRectangle(brush, xl, yTop, HatchY, hws)
                pen.DashStyle = Drawing.Drawing2D.DashStyle.Solid
                pen.Color = Color.Black
                brush2.Color = Color.Red

                '3D view for cap
                Try
                    ' Many arguments are module-level display settings. Any exception from pile
                    ' drawing is swallowed, so the outline and labels are still drawn.
                    DrawSideViewPiles(g, MyG, MyN, Xo, Yo, MyI, NonHelicalSections, HelicalAnchors(), ShowTransparentModel, ShowTransparentLevel, MyFontSmall, 0, OptConsiderYlims, y1Min, y1Max, OptShowPileNames)
                Catch ex As Exception

                End Try


            End If
            ' The stroke comes after the fill so the outline stays visible. It is solid black when
            ' active and dashed grey otherwise.
            g.DrawPath(pen, footingPath)


            g.DrawRectangle(pen, xl, yTop, HatchY, hws)

            ' xl is reset to the footing centre so that the text below can be centred by half its
            ' measured width.
            xl = CInt(Xo + (Me.X - MyG.Xmin) * ScaleX)


            Try
                ltxt = Me.Name & " (3D)"
                Wtxt = g.MeasureString(ltxt, pfont)
                g.DrawString(ltxt, pfont, brush2, xl - 0.5 * Wtxt.Width, yTop - 22)
            Catch ex As Exception

            End Try
            ' The load text is built only from nonzero components. Mx and Vx go on the first line,
            ' after P. My and Vy go on a second line, which is started only if one of them is
            ' nonzero.
            If Me.LoadingMode = HelixPile.MOD_Footings.Footing.LoadingModeType_OneLoad Then
                ltxt = ""
                Try
                    ' Example: P = 100, Vx = 5, all others zero gives "P= 100" plus the force
                    ' unit, followed by " Vx= 5" plus the force unit. If an array read throws, the
                    ' text built so far is still drawn.
                    If Me.P(MyN) <> 0 Then
                        ltxt = Math.Round(Me.P(MyN), MyI.RoundF)
                        ltxt = ("P= " & ltxt & (MOD_3D_Project.GeneralInfo.UnitF))
                    End If
                    If Me.Mx(MyN) <> 0 Then
                        ltxt = ltxt & " Mx= " & Math.Round(Me.Mx(MyN), MyI.RoundM) & MOD_3D_Project.GeneralInfo.UnitM
                    End If
                    If Me.Vx(MyN) <> 0 Then
                        ltxt = ltxt & " Vx= " & Math.Round(Me.Vx(MyN), MyI.RoundF) & MOD_3D_Project.GeneralInfo.UnitF
                    End If
                    If Me.Myy(MyN) <> 0 Or Me.Vy(MyN) <> 0 Then
                        ltxt = ltxt & vbNewLine
                    End If
                    If Me.Myy(MyN) <> 0 Then
                        ltxt = ltxt & " My= " & Math.Round(Me.Myy(MyN), MyI.RoundM) & MOD_3D_Project.GeneralInfo.UnitM
                    End If
                    If Me.Vy(MyN) <> 0 Then
                        ltxt = ltxt & " Vy= " & Math.Round(Me.Vy(MyN), MyI.RoundF) & MOD_3D_Project.GeneralInfo.UnitF
                    End If
                Catch ex As Exception

                End Try
                Wtxt = g.MeasureString(ltxt, pfont)
                g.DrawString(ltxt, pfont, brush2, xl - 0.5 * Wtxt.Width, yTop - 12)
            End If

            ' Area loads are drawn whether or not the footing is active for MyN.
            DrawFullAreaLoads(g, MyN, Xo, CInt(Yo), MyG, MyI, False, ShowTransparentLevel, pfont, DS, True, y1Max, y1Min)

            ' Every GDI object created above is released here. The early exit path releases them
            ' too, apart from footingPath, which does not exist yet at that point.
            footingPath.Dispose()
            pen.Dispose()
            pfont.Dispose()
            brush.Dispose()
            brush2.Dispose()




        End Sub
        ''' <summary>
        ''' Draws the footing as a single box in a wall's elevation frame. The box's horizontal
        ''' extent is the x range of the rotated and transformed plan corners. The caller's SCLx and
        ''' SCLy replace the MyG scales. No piles or area loads are drawn.
        ''' </summary>
        Public Sub DrawOnRotatedAxis(ByRef g As System.Drawing.Graphics, ByRef SCLx As Double, ByRef SCLy As Double, ByRef MyG As GraphSetting, ByVal MyN As Integer, ByVal Xo As Double, ByVal Yo As Double, ByRef MyI As ProjectInformation, ByRef DRAW_NAME As Boolean, ByRef DRAW_LOAD As Boolean, ByRef THETAdeg As Double, ByRef xWall As Double, ByRef yWall As Double)


            Dim HatchX As Integer
            Dim pen As New Pen(Color.Black)
            pen.Width = 1

            Dim x1 As Integer
            Dim x2 As Integer
            Dim y1 As Integer
            Dim y2 As Integer
            Dim pfont As New System.Drawing.Font("Arial", 8, FontStyle.Regular)
            Dim brush As New SolidBrush(Color.Black)
            Dim brush2 As New SolidBrush(Color.Black)


            Dim HatchY As Integer
            Dim xwidth As Integer
            Dim yTop As Integer
            Dim ltxt As String


            ' The four corners go around a Bx by By rectangle centred on (x, y). The same
            ' construction appears in IntersectionPTSalongLine, so changes must be kept in step.
            Dim XX(0 To 3) As Double
            Dim YY(0 To 3) As Double
            XX(0) = x + Bx / 2
            XX(1) = x - Bx / 2
            XX(2) = XX(1)
            XX(3) = XX(0)
            YY(0) = y - By / 2
            YY(1) = YY(0)
            YY(2) = y + By / 2
            YY(3) = YY(2)

            ' The footing's own rotation about its plan centre is applied first. Only then are the
            ' points mapped into the wall frame, because the rotation centre (x, y) is a plan
            ' coordinate.
            If THETA <> 0 Then
                Call Rotate_CoordinatesMult(XX, YY, x, y, Mod_Math.RAD(THETA))
            End If

            If THETAdeg <> 0 Then
                TransformCoordinatesXref(XX, YY, xWall, yWall, THETAdeg, False)
            End If

            ' The box width is the span of the transformed corners. Example: Bx = 10, By = 4,
            ' THETA = 90 and no wall transform give a span of 4.
            Dim xLeftM As Double = Mod_Math.Array_FindMin(XX)
            Dim xRightM As Double = Mod_Math.Array_FindMax(XX)
            Dim Xwidth2 As Double = xRightM - xLeftM

            y1 = Yo + (MyG.Ymax - (Me.z + Me.T)) * SCLy
            x1 = Xo + (xLeftM - MyG.Xmin) * SCLx
            y2 = Yo + (MyG.Ymax - Me.z) * SCLy
            x2 = Xo + (xRightM - MyG.Xmin) * SCLx
            xwidth = Math.Max(CInt(Me.Bx * SCLx), 5)
            HatchX = Math.Max(HatchX, 5)

            ' The stub width is fixed at 4 pixels here, unlike Draw, which scales it with the
            ' footing width.
            HatchY = 4
            yTop = Yo + (MyG.Ymax - (Me.z + Me.T + Me.L)) * SCLy
            Dim xl As Integer = Xo + (xLeftM + Xwidth2 / 2 - MyG.Xmin) * SCLx - HatchY / 2
            Dim hws As Integer = Me.L * SCLy

            brush.Color = Color.LightGray
            pen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            pen.Color = Color.Gray
            brush2.Color = Color.LightGray

            Dim footingPathSolid As New Drawing2D.GraphicsPath
            footingPathSolid.AddLine(x1, y1, x2, y1)
            footingPathSolid.AddLine(x2, y1, x2, y2)
            footingPathSolid.AddLine(x2, y2, x1, y2)
            footingPathSolid.CloseFigure()

            ' The same active-case styling as Draw applies. IsActive must have an entry for MyN.
            If Me.IsActive(MyN) = True Then
                g.FillPath(brush, footingPathSolid)

                g.FillRectangle(brush, xl, yTop, HatchY, hws)
                pen.DashStyle = Drawing.Drawing2D.DashStyle.Solid
                pen.Color = Color.Black
                brush2.Color = Color.Red
            End If
            g.DrawPath(pen, footingPathSolid)


            g.DrawRectangle(pen, xl, yTop, HatchY, hws)

            If DRAW_NAME Then
                Try
                    ltxt = Me.Name & " (3D)"
                    ' The text is roughly centred by shifting 2 pixels per character rather than
                    ' measuring the string.
                    g.DrawString(ltxt, pfont, brush2, xl - ltxt.Length * 2, yTop - 22)
                Catch ex As Exception

                End Try

            End If


            If DRAW_LOAD Then
                Try
                    ' P is rounded to 2 places. The unit suffix is " k" for UnitSystem 1 and " kN"
                    ' for UnitSystem 2, and there is no suffix for any other value.
                    ltxt = Math.Round(Me.P(MyN), 2)
                    If MyI.UnitSystem = 1 Then
                        ltxt = ltxt & " k"
                    ElseIf MyI.UnitSystem = 2 Then
                        ltxt = ltxt & " kN"
                    End If
                    g.DrawString(ltxt, pfont, brush2, xl - ltxt.Length * 2, yTop - 12)
                Catch ex As Exception

                End Try
            End If

            footingPathSolid.Dispose()
            pen.Dispose()
            pfont.Dispose()
            brush.Dispose()
            brush2.Dispose()

        End Sub
        ''' <summary>
        ''' Builds the same rotated and transformed corners as DrawOnRotatedAxis and intersects that
        ''' closed outline with the line at yWall. Only the smallest and largest crossing are
        ''' returned, so a footing cut several times reduces to one span. Nothing is returned when
        ''' the helper reports no crossing, so callers must check for Nothing.
        ''' </summary>
        Public Function IntersectionPTSalongLine(ByRef THETAdeg As Double, ByRef xWall As Double, ByRef yWall As Double) As List(Of Double)

            Dim XX(0 To 3) As Double
            Dim YY(0 To 3) As Double
            XX(0) = x + Bx / 2
            XX(1) = x - Bx / 2
            XX(2) = XX(1)
            XX(3) = XX(0)
            YY(0) = y - By / 2
            YY(1) = YY(0)
            YY(2) = y + By / 2
            YY(3) = YY(2)

            If THETA <> 0 Then
                Call Rotate_CoordinatesMult(XX, YY, x, y, Mod_Math.RAD(THETA))
            End If

            If THETAdeg <> 0 Then
                TransformCoordinatesXref(XX, YY, xWall, yWall, THETAdeg, False)
            End If


            Dim xStartM As Double
            Dim xEndM As Double
            Dim ListI() As Double
            If Mod_Math.Inter_ClosedPath_MultiYatX(YY, XX, ListI, yWall, True, True) Then
                xStartM = Mod_Math.Array_FindMin(ListI)   'Sort By x for pile location
                xEndM = Mod_Math.Array_FindMax(ListI)   'Sort By x for pile location
                Return New List(Of Double) From {xStartM, xEndM}
            Else
                Return Nothing
            End If

        End Function
        ''' <summary>
        ''' Every vertex from GenerateCoordinatePath must lie within the box for the result to be
        ''' True. The bounds are inclusive, so a vertex exactly on an edge passes. The first vertex
        ''' outside returns False at once.
        ''' </summary>
        Public Function IsWithinBoxLimits(ByRef xMIN As Double, ByRef xMAX As Double, ByRef yMIN As Double, ByRef Ymax As Double) As Boolean

            Dim XI() As Double
            Dim yi() As Double
            Call GenerateCoordinatePath(XI, yi)
            For Nq = 0 To XI.GetUpperBound(0)
                If XI(Nq) < xMIN Then Return False
                If XI(Nq) > xMAX Then Return False
                If yi(Nq) > Ymax Then Return False
                If yi(Nq) < yMIN Then Return False
            Next


            Return True
        End Function
    End Class

End Module
