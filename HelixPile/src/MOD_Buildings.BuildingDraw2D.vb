' Sets up a default building, rotates its generated parts about a point, and draws the building as
' a 2D elevation, either at a fixed grid row or along a section line at any angle.
' CreateDefaultBasicBuilding fills the shared fields: origin, sizes, counts, loads, section
' properties and wall settings. Rotate_BuildingItems and the two drawing methods read the grid
' arrays Foot, Floors, Columns, Beams and Walls. Both drawing methods paint walls, columns, floors
' and beams, then footings or a base slab, so later items overlay earlier ones. Each method ends
' at its own label, which draws the deactivated mark and the name.
Imports System.Drawing.Drawing2D
Imports System.Math
Imports DeepEx2POST.PROFILEDEEP
Imports DeepEx2POST.PROFILEDEEPCLS
Imports DeepEx2POST.TABULARdeep
Imports DeepEx2POST.TABULARDEEPCLS
Imports GeometryLibNet
Imports HelixPile.MOD_3DBoring
Imports HelixPile.MOD_Buildings
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_Geometry
Imports HelixPile.MOD_GeoSections
Imports HelixPile.MOD_LoadLRFD
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_StratigraphyDEEP
Imports HelixPile.MOD_UniformAreaSurcharge
Imports HelixPile.MOD_Walls
Imports MTH3D

Partial Module MOD_Buildings

    'DEFINE BUILDING-OBJECT
    Partial Public Class Building
        'DEFINING PROPERTIES
        'GEOMETRY
        ' < LOWER LEFT CORNER OF CONSTANT-TRIBUTARY-AREA
        ' < LOWER LEFT CORNER OF CONSTANT-TRIBUTARY-AREA
        ' < TOTAL WIDTH OF CONSTANT-TRIBUTARY-AREA (ACCOUNTS FOR 1st FOOTING)
        ' < TOTAL WIDTH OF CONSTANT-TRIBUTARY-AREA (ACCOUNTS FOR 1ST FOOTING)

        Public Sub CreateDefaultBasicBuilding(ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef MyI As ProjectInformation)

            ' The given point becomes the building origin and grade elevation. The arguments are
            ' ByRef but are only read here.
            X0 = X
            Y0 = Y
            GradeEL = Z


            'SELECT UNIT SYSTEM
            '*********************************************************************************************************
            Select Case MyI.UnitSystem

                ' English branch. Story and basement heights are fixed at 10 ft each, so the
                ' defaults give H = 3 * 10 = 30 and Hb = 1 * 10 = 10. Loads are 50 psf, stored as
                ' 0.05 ksf. If UnitSystem is below 1, neither branch runs and the dimension fields
                ' keep their previous values, while the wall settings after the Select still
                ' apply.
                Case Is = 1 'ENGLISH (ft-kip)

                 'DEFAULT DIMENSIONS (ENGLISH, 3-Story+1Basement)
                    '------------------------------------------------------------------------------------------
                    Xwidth = 30 'ft
                    Ywidth = 40 'ft
                    nFloors = 3
                    nBasement = 1
                    nXcol = 4
                    nYcol = 5
                H = nFloors * 10
                Hb = nBasement * 10
                    FloorTBase = 2 'ft
                    FloorT = 6 / 12 'ft
                    FloorTB = 6 / 12 'ft
                    DL = 50.0 / 1000.0 'ksf
                    DLB = 50.0 / 1000.0 'ksf
                    LL = 50.0 / 1000.0 'ksf
                    LLB = 50.0 / 1000.0 'ksf
                    FootT = 1 'ft
                    FootBx = 5 'ft
                    FootBy = 5 'ft

                    ' These are 1 x 1 square sections, so A matches bx * by. r is set as well, but
                    ' IsCircular is False.
                    GradeBeam.A = 1.0
                    GradeBeam.bx = 1.0
                    GradeBeam.by = 1.0
                    GradeBeam.r = 1.0
                    GradeBeam.IsCircular = False

                    ColSec.A = 1.0
                    ColSec.bx = 1.0
                    ColSec.by = 1.0
                    ColSec.r = 1.0
                    ColSec.IsCircular = False
                    ColDENS = 0.150 'kcf

                    BeamSec.A = 1.0
                    BeamSec.bx = 1.0
                    BeamSec.by = 1.0
                    BeamSec.r = 1.0
                    BeamSec.IsCircular = False
                    BeamDENS = 0.150 'kcf

                    BasementWall.DENS = 0.150 'kcf
                    InteriorWall.DENS = 0.06 'kcf
                    ExteriorWall.DENS = 0.15 'kcf


                ' Every unit system from 2 upward shares these metric defaults. Lengths are
                ' written directly in metres, and force-based values are scaled by ratios between
                ' UnitConvert entry 1 and entry UnitSystem - 1.
                Case Is >= 2 'METRIC (kN-m-Tonnef)

                    ' KN and Meter are conversion ratios. Densities multiply 25 or 10 by KN, and
                    ' surface loads multiply 2.5 by Meter.
                    Dim KN As Double = UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g 'UNIT CONVERSION FROM ENGLISH TO CURRENT-UNIT SYSTEM
                    Dim Meter As Double = UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S 'UNIT CONVERSION FROM ENGLISH TO CURRENT-UNIT SYSTEM

                 'DEFAULT DIMENSIONS (METRIC, 3-Story+1Basement)
                    '------------------------------------------------------------------------------------------
                    Xwidth = 10 'm
                    Ywidth = 15 'm
                    nFloors = 3
                    nBasement = 1
                    nXcol = 4
                    nYcol = 5
                ' Metric stories are 3 m, so the defaults give H = 3 * 3 = 9 and Hb = 1 * 3 = 3.
                H = nFloors * 3
                Hb = nBasement * 3
                    FloorTBase = 0.5 'm
                    FloorT = 0.1 'm
                    FloorTB = 0.1 'm
                    ' Each surface load is the converted value rounded to three decimals. The
                    ' trailing unit notes are not what the stored number is in.
                    DL = Math.Round(2.5 * Meter, 3) 'ksf
                    DLB = Math.Round(2.5 * Meter, 3) 'ksf
                    LL = Math.Round(2.5 * Meter, 3) 'ksf
                    LLB = Math.Round(2.5 * Meter, 3) 'ksf
                    FootT = 0.3 'm
                    FootBx = 1.5 'm
                    FootBy = 1.5 'm

                    ' These are 0.3 m square sections, so A = 0.3 * 0.3 = 0.09, consistent with bx
                    ' * by.
                    GradeBeam.A = 0.3 * 0.3
                    GradeBeam.bx = 0.3
                    GradeBeam.by = 0.3
                    GradeBeam.r = 0.3
                    GradeBeam.IsCircular = False

                    ColSec.A = 0.3 * 0.3
                    ColSec.bx = 0.3
                    ColSec.by = 0.3
                    ColSec.r = 0.3
                    ColSec.IsCircular = False
                    ColDENS = 25 * KN 'kcm

                    BeamSec.A = 0.3 * 0.3
                    BeamSec.bx = 0.3
                    BeamSec.by = 0.3
                    BeamSec.r = 0.3
                    BeamSec.IsCircular = False
                    BeamDENS = 25 * KN 'kcm

                    ' Wall densities are rounded to three decimals, while the column and beam
                    ' densities above keep the full converted value.
                    BasementWall.DENS = Math.Round(25 * KN, 3) 'kcm
                    InteriorWall.DENS = Math.Round(10 * KN, 3) 'kcm
                    ExteriorWall.DENS = Math.Round(25 * KN, 3) 'kcm

            End Select
            '*********************************************************************************************************

            HasBasementWalls = True
            HasExteriorWalls = True
            HasInteriorWalls = True

            ' Openings are 0 % for basement walls, 25 % for interior walls and 40 % for exterior
            ' walls. These values and the flags, colours and thicknesses below are the same for
            ' every unit system.
            BasementWall.PERcentOpen = 0
            InteriorWall.PERcentOpen = 25
            ExteriorWall.PERcentOpen = 40

            BasementWall.MyColor = Color.Crimson
            InteriorWall.MyColor = Color.Orange
            ExteriorWall.MyColor = Color.SkyBlue

            ' Thicknesses are not converted, so 1.0 means feet under English units and metres
            ' under metric units.
            BasementWall.T = 1.0
            InteriorWall.T = 0.5
            ExteriorWall.T = 1.0

            Name = "Bldg."
            ShowName = True

        End Sub
        ''' <summary>
        ''' Rotates the plan coordinates of each generated component group about (Xc, Yc) by THETA
        ''' degrees, converted once to radians; for example, 90 becomes PI / 2. Each group sits in
        ''' its own Try with an empty Catch. A group whose array is not allocated is therefore
        ''' skipped, and the remaining groups still rotate. Only x and y are changed here.
        ''' </summary>
        Public Sub Rotate_BuildingItems(ByRef Xc As Double, ByRef Yc As Double, ByRef THETA As Double)
            Dim iX, iY, iZ, nX, nY, nZ As Integer
            Dim THETArad As Double = THETA * PI / 180

            'FOOTINGS
            Try
                nX = Foot.GetUpperBound(0)
                nY = Foot.GetUpperBound(1)
                For iX = 0 To nX
                    For iY = 0 To nY
                        ' Footing orientation is copied from the building's own THETA field
                        ' through Me.THETA, not from the THETA argument, which shadows the field
                        ' inside this method.
                        Foot(iX, iY).THETA = Me.THETA
                        Rotate_Coordinates(Foot(iX, iY).x, Foot(iX, iY).y, Xc, Yc, THETArad)
                    Next iY
                Next iX
            Catch ex As Exception
            End Try

            'FLOORS
            Try
                nX = Floors.GetUpperBound(0)
                nY = Floors.GetUpperBound(1)
                nZ = Floors.GetUpperBound(2)
                For iZ = 0 To nZ
                    For iX = 0 To nX
                        For iY = 0 To nY
                            ' Floors go through Rotate_CoordinatesMult on their X and Y members,
                            ' whereas the other items rotate single points with
                            ' Rotate_Coordinates.
                            Rotate_CoordinatesMult(Floors(iX, iY, iZ).X, Floors(iX, iY, iZ).Y, Xc, Yc, THETArad)
                        Next iY
                    Next iX
                Next iZ
            Catch ex As Exception
            End Try

            'WALLS
            Try
                nX = Walls.GetUpperBound(0)
                For iX = 0 To nX
                    ' Both wall ends are rotated about the same centre, so the wall keeps its
                    ' length and turns with the rest of the plan.
                    Rotate_Coordinates(Walls(iX).xb1, Walls(iX).yb1, Xc, Yc, THETArad)
                    Rotate_Coordinates(Walls(iX).xb2, Walls(iX).yb2, Xc, Yc, THETArad)
                Next iX
            Catch ex As Exception
            End Try

            'BEAMS
            Try
                nX = Beams.GetUpperBound(0)
                For iX = 0 To nX
                    Rotate_Coordinates(Beams(iX).X1, Beams(iX).Y1, Xc, Yc, THETArad)
                    Rotate_Coordinates(Beams(iX).X2, Beams(iX).Y2, Xc, Yc, THETArad)
                Next iX
            Catch ex As Exception
            End Try

            'COLUMNS
            Try
                nX = Columns.GetUpperBound(0)
                nY = Columns.GetUpperBound(1)
                nZ = Columns.GetUpperBound(2)
                For iZ = 0 To nZ
                    For iX = 0 To nX
                        For iY = 0 To nY
                            ' The column bottom (Xb, Yb) and top (Xt, Yt) are rotated separately.
                            Rotate_Coordinates(Columns(iX, iY, iZ).Xb, Columns(iX, iY, iZ).Yb, Xc, Yc, THETArad)
                            Rotate_Coordinates(Columns(iX, iY, iZ).Xt, Columns(iX, iY, iZ).Yt, Xc, Yc, THETArad)
                        Next iY
                    Next iX
                Next iZ
            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Draws the elevation along column row nY. Items are read from the grid arrays by index,
        ''' with no geometric test. A hidden building jumps straight to the label at the end, which
        ''' draws only the deactivated mark and the name.
        ''' </summary>
        Public Sub Draw2D(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer,
                          ByRef Zo As Integer, ByRef Yo As Integer, ByRef nY As Integer, ByRef MyI As ProjectInformation,
                          ByRef THETArad As Double, ByRef DS As DesignSection)

            'GET Y-COORDINATE FOR 2D-VIEWING SECTION
            '-----------------------------------------------------------------------
            Dim mX, mY, nX, nZ, nXmax, iW As Integer
            Dim CB, CT As Double


            'CHECK IF BUILDING-ITEM HAS BEEN HIDDEN
            '----------------------------------------------------------------------
            If Me.IsActive(MyN) = False Then GoTo DrawBuildingName


            '****************************************************************************************
            'INVERT Y-COORDINATE
            Dim myY As Integer
            ' nXmax is the last column line along X. Floors, walls and beams are read for bays 0
            ' to nXmax - 1, the spaces between column lines.
            nXmax = Me.Columns.GetUpperBound(0)
            ' Math.Min(nY, nY - 1) always equals nY - 1, so floor data comes from the bay before
            ' row nY, clamped at 0. For example, nY = 0 gives -1 and then 0, and nY = 3 gives 2.
            myY = Math.Min(nY, nY - 1)
            myY = Math.Max(myY, 0)
            '****************************************************************************************


            '----------------------------------------------------------------------
            'DRAW INTERIOR WALLS
            nZ = Me.Floors.GetUpperBound(2)
            For mX = 0 To nXmax - 1
                For mY = 0 To nZ
                    ' Only the wall in slot 0 of each floor level is drawn, looked up through
                    ' WallIndex(0). A bad index is swallowed by the empty Catch.
                    If (Floors(mX, myY, mY).HasWall(0, MyN) = True) Then 'WEST SIDE
                        Try
                            iW = Floors(mX, myY, mY).WallIndex(0)
                            Me.Walls(iW).Draw(MyN, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True)
                        Catch ex As Exception
                        End Try
                    End If

                Next mY
            Next mX

            '----------------------------------------------------------------------
            'DRAW COLUMNS at Y=Constant (nY is the index of the FOOTING)
            nZ = Me.Columns.GetUpperBound(2)
            ' Columns run one index further (0 to nXmax) and use row nY directly, because there is
            ' one more column line than bays. Errors here show a message box, unlike the silent
            ' handlers elsewhere.
            For mX = 0 To nXmax
                For mY = 0 To nZ
                    If (Columns(mX, nY, mY).IsActive(MyN) = True) Then
                        Try
                            Me.Columns(mX, nY, mY).Draw_Column2D(MyN, MyG, g, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True)
                        Catch ex As Exception
                            MsgBox(ex.ToString, , "DEEP :ERROR DRAWING COLUMN")
                        End Try
                    End If
                Next mY
            Next mX

            '----------------------------------------------------------------------
            'DRAW FLOORS
            nZ = Me.Floors.GetUpperBound(2)
            For mX = 0 To nXmax - 1
                For mY = 0 To nZ
                    Try
                        ' The outer Try also covers the IsActive lookup, so a floor cell that
                        ' cannot be read is skipped rather than stopping the drawing.
                        If (Floors(mX, myY, mY).IsActive(MyN) = True) Then
                            Try
                                Me.Floors(mX, myY, mY).Draw_Floor2D(MyN, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True)
                            Catch ex As Exception
                            End Try
                        End If
                    Catch Ex As Exception
                    End Try

                Next mY
            Next mX


            '----------------------------------------------------------------------
            'DRAW GRADE BEAMS
            For mX = 0 To nXmax - 1
                ' nZ still holds the floor-level bound set before the floors loop. The beam in
                ' slot 0 of each floor is drawn, looked up through BeamIndex(0).
                For mY = 0 To nZ
                    If (Floors(mX, myY, mY).HasBeam(0, MyN) = True) Then
                        Try
                            Me.Beams(Floors(mX, myY, mY).BeamIndex(0)).Draw_BuildingBeam2D(MyN, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True)
                        Catch ex As Exception
                        End Try
                    End If
                Next mY
            Next mX

            'DRAW FOOTINGS
            '*********************************************
            If (Me.UseBaseSlab = False) Then

                ' Separate footings are drawn along row nY for every x index, each only if it is
                ' active for MyN.
                nX = Foot.GetUpperBound(0)

                'DRAW FOOTINGS AT Y=Constant (nY is the index of the FOOTING)
                For mX = 0 To nX
                    Try


                        If Foot(mX, nY).IsActive(MyN) = True Then
                            Foot(mX, nY).Draw(g, MyG, MyN, Xo, Zo, MyI, False, CB, CT, False, DS)
                        End If


                    Catch Ex As Exception
                    End Try
                Next mX
                '*********************************************

            Else

                Try

                    nX = Foot.GetUpperBound(0)

                    Dim X1, X2 As Double
                    ' The slab spans from the first to the last footing in row nY. Min and Max
                    ' keep X1 <= X2 even if rotation has reversed their order.
                    X1 = Math.Min(Foot(0, nY).x, Foot(nX, nY).x)
                    X2 = Math.Max(Foot(0, nY).x, Foot(nX, nY).x)


                    ' For example, BaseArea.Z = -10 and FloorTBase = 2 give Z0 = -8. Screen y
                    ' grows downward, so the rectangle's top edge is at z = -8 and its BH pixels
                    ' reach down to -10.
                    Dim Z0 As Double = Me.BaseArea.Z(MyN) + FloorTBase 'BASEMENT SLAB
                    Dim xx, yy, BW, BH As Integer
                    ' Assigning these Double expressions to Integer rounds each to the nearest
                    ' pixel.
                    xx = Xo + (X1 - MyG.Xmin) * MyG.ScaleX
                    yy = Zo + (MyG.Ymax - Z0) * MyG.ScaleY
                    BH = FloorTBase * MyG.ScaleY
                    BW = (X2 - X1) * MyG.ScaleX
                    g.FillRectangle(Brushes.Gray, xx, yy, BW, BH)
                    g.DrawRectangle(Pens.Black, xx, yy, BW, BH)


                    'DRAW BASE SLAB SURCHARGE
                    '*************************************************************************************
                    Dim mxunit As Double = 2 * BH / BaseArea.qZ(MyN) 'pixels/KN/m2
                    ' mxunit is 2 * BH / qZ, so the slab pressure qZ draws at twice the slab's
                    ' pixel thickness. For example, BH = 20 and qZ = 0.5 give 80 pixels per unit,
                    ' and 0.5 * 80 = 40 pixels.
                    UniformSurcharge_Draw(MyN, g, BaseArea, Foot(0, nY).y,
                                                               Xo, Zo, MyG, MyI, mxunit, MyFontSmall, THETArad, Foot(0, nY).x, True)

                Catch Ex As Exception

                End Try

            End If

            '*********************************************
            'DRAW BUILDING NAME
            If Me.ShowName Then Call Me.Draw_Name2D(MyN, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True, False, 0)

' This label is reached either by the jump for a hidden building or by falling through. For an
' active building the If below is False, so the name drawn just above is not drawn twice.
DrawBuildingName:
            '*********************************************
            'IF THIS ITEM IS DEACTIVATED DRAW THE MODEL WITH "X"
            If Me.IsActive(MyN) = False Then
                Call Me.Draw_BuildingDeactivated(MyN, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True)
                'DRAW BUILDING NAME
                If Me.ShowName Then Call Me.Draw_Name2D(MyN, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True, False, 0)
            End If
            '*********************************************

        End Sub

        ''' <summary>
        ''' Draws the elevation along a section line through (xWall, yWall) at THETAdeg. Items are
        ''' chosen geometrically: a point within tol of the line, or a crossing of it. Array indices
        ''' are not used for selection. The MyN1 index is clamped to each item's own IsActive bound
        ''' before use.
        ''' </summary>
        Public Sub Draw2D_AtRotatedSection(ByRef MyN1 As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer,
                  ByRef Zo As Integer, ByRef Yo As Integer, ByRef nY As Integer, ByRef MyI As ProjectInformation, ByRef xWall As Double, ByRef yWall As Double, ByRef THETAdeg As Double, ByRef viewZone As Double)


            'GET Y-COORDINATE FOR 2D-VIEWING SECTION
            '-----------------------------------------------------------------------
            Dim i As Integer = Math.Min(MyN1, Me.IsActive.GetUpperBound(0))
            ' The section line is extended 1000 units each way from (xWall, yWall), giving a
            ' segment 2000 long that is intersected with the building perimeter and with wall
            ' segments. i, clamped above, keeps MyN1 inside the building's IsActive array.
            Const ProjectiveDistance As Double = 1000.0 'meters
            ' viewZone is the full width of the band, so tol puts half of it on each side of the
            ' line.
            Dim tol As Double = viewZone / 2.0
            Dim DistAlongXsection As Double
            Dim ApX, ApY As Double

            'CHECK IF BUILDING-ITEM HAS BEEN HIDDEN
            '----------------------------------------------------------------------
            If Me.IsActive(i) = False Then GoTo DrawBuildingName


            '****************************************************************************************
            'INVERT Y-COORDINATE
            Dim myY As Integer
            Dim nXmax As Integer = Me.Columns.GetUpperBound(0)
            myY = Math.Min(nY, nY - 1)
            myY = Math.Max(myY, 0)

            'CREATE BUILDING CLIPPING PATH
            '----------------------------------------------------------------------
            Dim nZ As Integer = Me.Floors.GetUpperBound(2)

            'CREATE 2D INTERSECTION LINE
            '-----------------------------------------------------------------------
            Dim xIP(), yIP() As Double
            Dim xWallProj(1), yWallProj(1) As Double


            ' For example, THETAdeg = 0 gives end points (xWall - 1000, yWall) and (xWall + 1000,
            ' yWall).
            xWallProj(0) = xWall - ProjectiveDistance * Cos(RAD(THETAdeg))
            xWallProj(1) = xWall + ProjectiveDistance * Cos(RAD(THETAdeg))
            yWallProj(0) = yWall - ProjectiveDistance * Sin(RAD(THETAdeg))
            yWallProj(1) = yWall + ProjectiveDistance * Sin(RAD(THETAdeg))

            ' The perimeter is closed by appending a clone of its first vertex, so the last edge
            ' is also tested for crossings.
            Dim LstVertices As List(Of MitaRen.Vertex) = Me.GeneratePerimeterNodes(False)
            LstVertices.Add(LstVertices(0).Clone()) 'wrap list
            ' For a non-zero angle, the crossing points are moved into the section's own frame, so
            ' their x values become distances along the section line.
            If Path_Segment_Intersect_List(LstVertices, xWallProj(0), yWallProj(0), xWallProj(1), yWallProj(1), xIP, yIP) = True Then
                If THETAdeg <> 0 Then
                    TransformCoordinatesXref(xIP, yIP, xWall, yWall, THETAdeg, False)
                End If
                ' The name is placed midway between the first two crossings; for example, 2 and 12
                ' give 7. If nothing is crossed, DistAlongXsection stays 0.
                DistAlongXsection = 0.5 * (xIP(0) + xIP(1))
            End If

            '----------------------------------------------------------------------
            'DRAW INTERIOR WALLS
            For Each w As BuildingWall In Me.Walls
                Try
                    ' A wall is drawn if its first end lies in the band or if the wall segment
                    ' crosses the extended section line, so walls that cut through the section
                    ' obliquely still appear.
                    If (PointIsWithinZone(xWall, yWall, THETAdeg, tol, tol, w.xb1, w.yb1) = True) Then
                        w.Draw_Rotated(i, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True, xWall, yWall, THETAdeg)

                    ElseIf LineSegmentsIntesect(xWallProj(0), yWallProj(0), xWallProj(1), yWallProj(1), w.xb1, w.yb1, w.xb2, w.yb2, ApX, ApY) = True Then
                        w.Draw_Rotated(i, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True, xWall, yWall, THETAdeg)
                    End If
                Catch ex As Exception
                End Try
            Next w

            '----------------------------------------------------------------------
            'DRAW COLUMNS at Y=Constant (nY is the index of the FOOTING)
            '----------------------------------------------------------------------
            For Each c As BuildingColumn In Me.Columns

                ' Each column clamps MyN1 to its own IsActive bound, because the item arrays can
                ' differ in length from the building's.
                Dim j As Integer = Math.Min(MyN1, c.IsActive.GetUpperBound(0))

                If c.IsActive(j) = True Then
                    Try
                        ' Only the column's top point (Xt, Yt) is tested against the band.
                        If (PointIsWithinZone(xWall, yWall, THETAdeg, tol, tol, c.Xt, c.Yt) = True) Then
                            c.Draw_Column2D_RotatedAxis(j, MyG, g, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True, THETAdeg, xWall, yWall)
                        End If

                    Catch ex As Exception
                        MsgBox(ex.ToString, , "DEEP :ERROR DRAWING COLUMN")
                    End Try
                End If
            Next c


            '----------------------------------------------------------------------
            'DRAW FLOORS, COLS, BEAMS
            '----------------------------------------------------------------------
            For Each f As Floor In Me.Floors
                Dim k As Integer = Math.Min(MyN1, f.IsActive.GetUpperBound(0))

                'DRAW FLOOR
                If (f.IsActive(k) = True) Then
                    ' Floors are passed to Draw_Floor2D_RotatedAxis without a band test. That
                    ' method receives the section point and angle.
                    f.Draw_Floor2D_RotatedAxis(k, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True, xWall, yWall, THETAdeg)
                End If

                'DRAW BEAMS
                If f.HasBeam(0, k) Then
                    Try
                        ' A beam is tested by its first end only and is drawn with the
                        ' building-level index i, not the floor's k.
                        If (PointIsWithinZone(xWall, yWall, THETAdeg, tol, tol, Beams(f.BeamIndex(0)).X1, Beams(f.BeamIndex(0)).Y1) = True) Then
                            Beams(f.BeamIndex(0)).Draw_BuildingBeam2D_RotatedAxis(i, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True, THETAdeg)
                        End If
                    Catch ex As Exception
                    End Try
                End If

            Next f
            '----------------------------------------------------------------------


            'DRAW FOOTINGS
            '*********************************************
            If (Me.UseBaseSlab = False) Then

                For Each f As Footing In Me.Foot
                    Try
                        Dim j As Integer = Math.Min(MyN1, f.IsActive.GetUpperBound(0))
                        ' A footing must be active and have its centre (x, y) inside the band.
                        If (f.IsActive(j) = True) AndAlso (PointIsWithinZone(xWall, yWall, THETAdeg, tol, tol, f.x, f.y) = True) Then
                            f.DrawOnRotatedAxis(g, MyG.ScaleX, MyG.ScaleY, MyG, i, Xo, Zo, MyI, False, True, THETAdeg, xWall, yWall)
                        End If
                    Catch ex As Exception
                    End Try
                Next 'f

            Else

                Try
                    ' The perimeter crossing is recomputed here. If the line misses the building,
                    ' the slab is skipped and control goes straight to the name.
                    If Path_Segment_Intersect_List(LstVertices, xWallProj(0), yWallProj(0), xWallProj(1), yWallProj(1), xIP, yIP) = True Then
                        If THETAdeg <> 0 Then
                            TransformCoordinatesXref(xIP, yIP, xWall, yWall, THETAdeg, False)
                        End If
                    Else
                        GoTo DrawBuildingName
                    End If

                    Dim X1, X2 As Double
                    ' The slab runs between the extreme crossing positions along the section.
                    X1 = MOD_Math.Array_FindMin(xIP)
                    X2 = MOD_Math.Array_FindMax(xIP)

                    Dim Z0 As Double = Me.BaseArea.Z(i) 'BASEMENT SLAB
                    Dim xx, yy, BW, BH As Integer
                    xx = Xo + (X1 - MyG.Xmin) * MyG.ScaleX
                    ' Ymax - Z0 - FloorTBase puts the top edge at BaseArea.Z + FloorTBase, so this
                    ' slab occupies the same band as in Draw2D.
                    yy = Zo + (MyG.Ymax - Z0 - Me.FloorTBase) * MyG.ScaleY
                    BH = Me.FloorTBase * MyG.ScaleY
                    BW = Math.Abs(X2 - X1) * MyG.ScaleX
                    g.FillRectangle(Brushes.Gray, xx, yy, BW, BH)
                    g.DrawRectangle(Pens.Black, xx, yy, BW, BH)


                    'DRAW BASE SLAB SURCHARGE
                    '*************************************************************************************
                    Dim mxunit As Double = 2 * BH / Me.BaseArea.qZ(i) 'pixels/KN/m2
                    ' The surcharge is drawn only between X1 and X2 on the section, at the y of
                    ' the first footing in row nY.
                    UniformSurcharge_Draw_SpecifiedX1X2(i, g, Me.BaseArea, Me.Foot(0, nY).y,
                                                               Xo, Zo, MyG, MyI, mxunit, MyFontSmall, X1, X2)

                Catch ex As Exception

                End Try

            End If

            '*********************************************
DrawBuildingName:
            'IF THIS ITEM IS DEACTIVATED DRAW THE MODEL WITH "X"
            If Me.IsActive(i) = False Then Call Me.Draw_BuildingDeactivated(i, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True)

            'DRAW BUILDING NAME
            If Me.ShowName Then Call Me.Draw_Name2D(i, g, MyG, MyG.ScaleX, MyG.ScaleY, Xo, Zo, True, True, DistAlongXsection)
            '*********************************************

        End Sub

    End Class

End Module
