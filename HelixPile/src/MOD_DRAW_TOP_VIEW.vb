' Draws a plan (top) view of one deep-excavation design section onto a bitmap: ground and water
' zones, every pile, sheet or lagging board along each wall line, supports, surcharges, line
' loads, area loads, footings, buildings, point loads, vehicles and axes. DrawPlanImage builds the
' GraphSetting window and scale, then DrawPlan paints the layers in a fixed order, so later layers
' cover earlier ones. DrawPlan_WallALL picks between a retaining-wall object and
' DrawPlan_WallALLbase, which finds the range of pile indices whose positions fall inside the view
' and calls DrawPlan_WallSingle once per pile. All routines share the graph window in MyG and
' convert model points to pixels as xo + (x - Xmin) * scale and yo + (Ymax - y) * scale. The
' ground colour chosen by DrawPlan_Ground is passed back by reference and later used as the wall
' background fill.
Imports HelixPile.ModMain
Imports HelixPile.Mod_Math
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_Draw2DPlan
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_SheetPiles
Imports HelixPile.MOD_RT_WALL
Imports HelixPile.MOD_Walls

Module MOD_DRAW_TOP_VIEW
    ''' <summary>
    ''' Holds only Shared routines and no instance state, so the class is used as a namespace for
    ''' the plan-view drawing steps.
    ''' </summary>
    Public Class DrawTopViewDeepEX
        ''' <summary>
        ''' Returns a new bitmap of MyWidth by MyHeight pixels holding the plan of design section DS
        ''' at stage MyN. The caller owns the bitmap and must dispose it; the Graphics object and
        ''' the pens created here are disposed before returning. OptConsiderZoomExtends is only
        ''' passed through to the extruded-structure drawing routines.
        ''' </summary>
        Public Shared Function DrawPlanImage(ByRef DS As DesignSection, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef MyN As Integer, ByVal ShowLetters As Boolean, ByRef P3 As Project3D_Deep, ByVal OptConsiderZoomExtends As Boolean) As Bitmap
            Dim MyImage As New Bitmap(MyWidth, MyHeight)
            Dim GP As Graphics = Graphics.FromImage(MyImage)
            Dim Xc1, Yc1 As Double
            ' Left and top margins in pixels, kept free for the axis labels and ticks that
            ' DrawGraphAxesGR draws at the end of DrawPlan.
            Dim xo As Integer = 60
            Dim yo As Integer = 60
            Dim SCL, SCLP As Double
            Dim MyG As GraphSetting

            MyG.Xmin = DS.ProjectInfo.Left
            MyG.Xmax = DS.ProjectInfo.Right
            ' Int floors toward negative infinity, so the left edge snaps down to a multiple of
            ' 10, which matches the 10-unit major grid set below; for example Left = -23.4 gives
            ' Int(-2.34) * 10 = -30.
            MyG.Xmin = Int(MyG.Xmin / 10) * 10.0#
            MyG.Ymax = Int(MyG.Xmax / 10) * 10.0# + 10.0#

            ' SCLP is pixels per model length unit, taken from the usable width; for example a
            ' width of 860 px, the 60 px margin and an x range of 0 to 80 give 800 / 80 = 10 px
            ' per unit.
            SCLP = CDbl(MyWidth - xo) / (MyG.Xmax - MyG.Xmin)

            ' The first staged wall is the reference point of the plan: the view is centred
            ' vertically on its Y, and angled walls, surcharges and line loads are later placed
            ' relative to it.
            Xc1 = DS.Staging(0).MyWall.X
            Yc1 = DS.Staging(0).MyWall.Y

            ' The y range uses the same scale as x and is centred on the wall; with a height of
            ' 660 px, the 60 px margin and 10 px per unit it spans 30 units above and 30 below
            ' Yc1.
            MyG.Ymax = Yc1 + CDbl(MyHeight - yo) * 0.5# / SCLP
            MyG.Ymin = Yc1 - CDbl(MyHeight - yo) * 0.5# / SCLP

            ' Equal x and y scales keep the plan undistorted, so circles such as drilled piles
            ' stay round.
            MyG.ScaleX = SCLP
            MyG.ScaleY = SCLP
            MyG.MinorGridPenY = New Pen(Color.Black)
            MyG.MajorGridPenY = New Pen(Color.Black)
            MyG.MinorGridPenX = New Pen(Color.Black)
            MyG.MajorGridPenX = New Pen(Color.Black)
            MyG.XaxisPen = New Pen(Color.Black)
            MyG.YaxisPen = New Pen(Color.Black)
            MyG.TickSizeX = 10
            MyG.TickSizeXmin = 5
            MyG.TickSizeY = 10
            MyG.TickSizeYmin = 5
            MyG.UseMajorTickX = True
            MyG.UseMajorTickY = True
            ' Screen y grows downward, so every conversion in this class measures y as Ymax minus
            ' the model value.
            MyG.ReverseY = True
            MyG.UseMajorTickX = True
            ' Major gridlines every 10 length units, consistent with the rounding of Xmin above.
            MyG.MajorGridX = 10.0#
            MyG.MajorGridY = 10.0#
            MyG.UseMajorTickY = True
            MyG.Xtitle = "x (" & DS.ProjectInfo.UnitL & ")"
            MyG.Ytitle = "y (" & DS.ProjectInfo.UnitL & ")"

            ' SCL starts equal to SCLP; DrawPlan receives both by reference and recomputes them,
            ' so their values after this call come from DrawPlan rather than from here.
            SCL = SCLP

            ' Draws every project layer. The ground-water record is taken for the first wall at
            ' the current stage MyN, and ShowLetters controls both load labels and names.
            DrawPlan(GP, MyG, MyN, DS.Staging(0).MyWall, P3.Buildings, P3.Footings, DS.Stages(DS.StageCur), DS.Water(0, MyN), DS.Supports, Xc1, Yc1, SCL, SCLP, DS.ProjectInfo, xo, yo, MyWidth, MyHeight, ShowLetters, ShowLetters, DS, D3_ShowBlackWhite, DS.GetWallSection(0, P3), P3)


            ' Extruded structures are drawn after DrawPlan, so they sit on top of the axes and all
            ' other layers; the alert-status variant is chosen by a shared flag on
            ' ExtrudedStructure.
            If Not ExtrudedStructure.ShowAlertStatusColor Then
                ProjectPlanDraw.DrawExtrudedStructures(GP, xo, yo, MyG, MyN, P3.ExtrudedStructures, P3, OptConsiderZoomExtends)
            Else
                ProjectPlanDraw.DrawExtrudedStructuresWithAlertStatus(GP, xo, yo, MyG, MyN, P3.ExtrudedStructures, P3, OptConsiderZoomExtends)
            End If
            ' The pens were created in this method for the GraphSetting, so they are released here
            ' once every drawing call that uses MyG has returned.
            GP.Dispose()
            MyG.MinorGridPenY.Dispose()
            MyG.MajorGridPenY.Dispose()
            MyG.MinorGridPenX.Dispose()
            MyG.MajorGridPenX.Dispose()
            MyG.XaxisPen.Dispose()
            MyG.YaxisPen.Dispose()
            Return MyImage

        End Function
        ''' <summary>
        ''' Paints the plan layers in order: ground and water, supports, walls, strip surcharges,
        ''' line loads, area surcharges, footings, buildings, point loads, vehicles and axes. Most
        ''' layers sit in their own Try block whose Catch is empty, so an exception ends that layer
        ''' and drawing resumes with the next one. MyColor starts empty, is filled in by
        ''' DrawPlan_Ground through its ByRef parameter and is then handed to every wall call as the
        ''' background colour.
        ''' </summary>
        Public Shared Sub DrawPlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef MyN As Integer, ByRef MyW As WallInstance, ByRef B As List(Of Building), ByRef F As List(Of Footing), ByRef ST As Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef MySP As List(Of MOD_Supports.Support), ByRef Xc As Double, ByRef Yc As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef ShowLoads As Boolean, ByRef ShowName As Boolean, ByRef DS As DesignSection, ByRef OptDrawBlackWhite As Boolean, ByRef MyWsec As Wall, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim X, Y, THETA As Double
            Dim MyColor As Color = Color.Empty


            ' Plan_Scales gets the graph settings, centre and scale by reference before anything
            ' is drawn, so every layer below uses whatever it leaves in MyG and SCLP.
            Call Plan_Scales(MyG, Xc, Yc, SCLP, MyWidth, MyHeight)

            ' SCL converts section dimensions given in small units (inches, centimetres or the
            ' project unit) to pixels; with 10 px per ft, UnitSystem 1 gives SCL = 10 / 12, about
            ' 0.83 px per inch.
            Select Case MyI.UnitSystem
                Case 1 'ft
                    SCL = SCLP / 12.0#
                Case 2
                    SCL = SCLP / 100.0#
                Case Else
                    SCL = SCLP / MyI.ConvLD
            End Select


            'ground surface
            DrawPlan_Ground(MyN, g, Color.Tan, MyG, ST, GWT, MyXo, MyYo, MyWidth, MyHeight, MyColor, DS)

            'supports (struts/anchors/props/soil nails)
            Try
                ' Supports are drawn after the ground but before the walls, so wall sections cover
                ' support ends where they overlap. 10.0 and the main wall's Y are passed through
                ' to the support routine.
                ProjectPlanDraw.DrawPlan_Supports(g, MyN, MySP, MyG, MyI, MyXo, MyYo, 10.0#, MyW.Y, DS, P3)
            Catch ex As Exception
            End Try

            'walls
            DrawPlan_WallALL(g, MyW, MyWsec, MyG, SCLP, SCL, MyYo, MyXo, MyColor, MyI, DS.AngleFromY, 0.0#, MyW.X, MyW.Y, True, 1, 1, ModMain.MyFontMedium, OptDrawBlackWhite, DS.Staging(0).RT_Wal, DS.UseRT_Wall(0), P3)

            ' Index 0 of Staging is the main wall drawn just above; the indices 1 to
            ' GetNumberOfWalls are the extra walls.
            If DS.GetNumberOfWalls > 0 Then
                THETA = 0.0#
                X = DS.Staging(1).MyWall.X
                Y = DS.Staging(1).MyWall.Y
                ' For an angled section, the extra walls are drawn from the main wall's origin,
                ' and THETA temporarily holds the x distance between wall 1 and wall 0. It is
                ' passed as OffSet, so the base routine shifts the wall by that distance along the
                ' rotated normal direction instead of using wall 1's own coordinates.
                If DS.AngleFromY Then
                    THETA = DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X
                    X = DS.Staging(0).MyWall.X
                    Y = DS.Staging(0).MyWall.Y
                End If

                For i = 1 To DS.GetNumberOfWalls
                    ' An extra wall whose X lies outside the current view is skipped entirely,
                    ' even if part of its width would be visible.
                    If DS.Staging(i).MyWall.X <= MyG.Xmax And DS.Staging(i).MyWall.X >= MyG.Xmin Then
                        DrawPlan_WallALL(g, DS.Staging(i).MyWall, DS.GetWallSection(i, P3), MyG, SCLP, SCL, MyYo, MyXo, MyColor, MyI, DS.AngleFromY, THETA, X, Y, True, 1, 1, ModMain.MyFontMedium, OptDrawBlackWhite, DS.Staging(i).RT_Wal, DS.UseRT_Wall(i), P3)
                    End If

                Next

            End If

            Try
                ' AngleFromY is in degrees and is used as a Boolean here (non-zero means angled);
                ' the surcharge routines expect radians.
                If DS.AngleFromY Then
                    THETA = DS.AngleFromY * Math.PI / 180.0#
                Else
                    THETA = 0.0#
                End If
                ' Only surcharges flagged as surface loads appear in plan.
                For i = 0 To DS.Surcharges.Count - 1
                    If DS.Surcharges(i).IsSurface Then
                        DrawPlan_StripSurcharge(g, DS.Surcharges(i), MyN, MyG, MyXo, MyYo, Xc, Yc, THETA, MyI, DS)
                    End If
                Next
            Catch ex As Exception
            End Try

            'line loads
            Try
                ' Recomputes the same radian angle for the line-load layer; the area-surcharge
                ' loop below also uses this value of THETA.
                If DS.AngleFromY Then
                    THETA = DS.AngleFromY * Math.PI / 180.0#
                Else
                    THETA = 0.0#
                End If
                For Each Lload As LineLoad In DS.LineLoads
                    If Lload.IsSurface Then
                        DrawPlan_LineLoad(g, Lload, MyN, MyG, MyXo, MyYo, Xc, Yc, THETA, MyI, DS)
                    End If
                Next
            Catch ex As Exception
            End Try


            Try
                ' Area surcharges come from the 3D project rather than the design section, so they
                ' are drawn whether or not the section carries them.
                For i = 0 To P3.UniformAreaSurcharges.Count - 1
                    UniformSurcharge_DrawPlan(g, P3.UniformAreaSurcharges(i), MyN, MyG, MyXo, MyYo, Xc, Yc, THETA, MyI)
                Next
            Catch ex As Exception
            End Try

            'footings
            Try
                For i = 0 To F.Count - 1

                    X = F(i).x
                    Y = F(i).y
                    ' A footing is drawn only when its reference point lies inside the view
                    ' window; footings that only partly overlap the window are skipped.
                    If X >= MyG.Xmin And X <= MyG.Xmax Then
                        If Y <= MyG.Ymax And Y >= MyG.Ymin Then
                            ' Footings are drawn light grey against the first design section of
                            ' the project, with the load and name flags from the caller.
                            F(i).DrawPlan(g, Color.LightGray, MyN, MyG, MyXo, MyYo, SCLP, ShowLoads, ShowName, MyI, False, 0, P3.DesignSections(0), 0, False, False, False, 0, False, False)
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try


            Try
                ' Buildings are not filtered by the view window here; each building's DrawPlan
                ' receives the centre Xc, Yc and is left to handle clipping.
                For i = 0 To B.Count - 1
                    B(i).DrawPlan(g, MyN, MyG, MyXo, MyYo, SCLP, MyI, ShowName, Xc, Yc, P3)
                Next
            Catch ex As Exception

            End Try

            ' Point loads are drawn without a Try block, so an exception here reaches the caller
            ' and the vehicles and axes are not drawn.
            Call Pointloads_DrawPlan(MyN, P3.PointLoads, g, MyG, MyXo, MyYo, Xc, Yc, DS.AngleFromY, MyI)
            Try
                Call DrawPlan_Vehicles(g, P3.Vehicles, MyN, MyG, MyXo, MyYo, Xc, Yc, MyI)
            Catch ex As Exception
            End Try

            Try
                Dim ds_ As Boolean = DS.Stages(DS.StageCur).IsCalculated
            Catch ex As Exception
            End Try


            Try

                ' Axes and grid come last so they stay visible over the filled ground and load
                ' areas.
                DrawGraphAxesGR(g, MyWidth, MyHeight, MyXo, MyYo, MyG, MyFontMedium, MyFontMedium)

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Fills the plot area with ground colours for the two sides of the wall, turns a side blue
        ''' where the water level is above its surface, and handles an optional right wall. Fcolor
        ''' is the outer ground colour; FcolorIn is passed by reference and returns the colour
        ''' chosen for the inner side, which DrawPlan then gives to the wall drawing. For an angled
        ''' section the split between sides is a polygon bounded by the wall line, found by
        ''' ArrowBoxIntersect.
        ''' </summary>
        Public Shared Sub DrawPlan_Ground(ByRef MyN As Integer, ByRef g As Graphics, ByRef Fcolor As Color, ByRef MyG As GraphSetting, ByRef ST As Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyWidth As Integer, ByRef Myheight As Integer, ByRef FcolorIn As Color, ByRef DS As DesignSection)
            ' B paints the side left of the wall and BIn the side right of it; their colours are
            ' swapped below depending on which surface is higher.
            Dim B As New SolidBrush(Fcolor)

            FcolorIn = Color.Khaki
            Dim BIn As New SolidBrush(FcolorIn)
            ' Paints the whole plot area first so that any strip not painted later still shows the
            ' outer ground colour.
            g.FillRectangle(B, MyXo, MyYo, MyWidth, Myheight)
            Dim i As Integer
            ' MaxI indexes the last point of the left surface profile, the point next to the wall,
            ' which is compared with the first point of the right profile.
            Dim MaxI As Integer = ST.SurfaceL.GetUpperBound(0)
            Dim xbar As Integer
            Dim X1, X2, Y1, Y2 As Integer
            Dim Xarr(5), Yarr(5), XW(5), TWxc(5) As Double
            Dim X, Y, X0, Y0, THETA_Side, Right, THETA As Double
            Dim SideWALL, iD As Integer
            Dim path As New Drawing2D.GraphicsPath


            ' AngleFromY is the wall direction in degrees measured from the y axis; THETA is the
            ' same angle in radians for the geometry below.
            THETA_Side = DS.AngleFromY
            THETA = THETA_Side * Math.PI / 180.0#

            If THETA_Side = 0.0# Then
                ' xbar is the pixel width from the view's left edge to the first right-surface
                ' point; with Xmin = -30, that point at X = 0 and 10 px per unit, xbar = 300. It
                ' is clamped at 0 so a boundary left of the view does not give a negative width.
                xbar = CInt((ST.SurfaceR(0).X - MyG.Xmin) * MyG.ScaleX)
                xbar = Math.Max(xbar, 0)

                X1 = MyXo + xbar
                ' The higher ground surface is painted tan and the lower one khaki; when the right
                ' side is higher the two brushes swap colours, and when both surfaces are level
                ' both sides become tan.
                If ST.SurfaceR(0).Y > ST.SurfaceL(MaxI).Y Then
                    B.Color = BIn.Color
                    BIn.Color = Fcolor
                    FcolorIn = BIn.Color

                ElseIf ST.SurfaceR(0).Y = ST.SurfaceL(MaxI).Y Then
                    BIn.Color = Fcolor
                    FcolorIn = Fcolor
                End If
                ' The left strip turns blue when the ground-water level Z rises above the left
                ' ground surface; otherwise it keeps the colour chosen above.
                If GWT.Z <= ST.SurfaceL(MaxI).Y Then

                    g.FillRectangle(B, MyXo, MyYo, xbar, Myheight)
                Else
                    B.Color = Color.Blue
                    g.FillRectangle(B, MyXo, MyYo, xbar, Myheight)
                End If

                ' The right strip uses the excavation-side water level Zexc against the right
                ' surface; above it the strip is blue and FcolorIn returns blue to the caller.
                If GWT.Zexc <= ST.SurfaceR(0).Y Then
                    g.FillRectangle(BIn, X1, MyYo, MyWidth - xbar, Myheight)
                Else
                    Dim hatch As Drawing2D.HatchBrush = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.Blue, FcolorIn)
                    BIn.Color = Color.Blue
                    FcolorIn = Color.Blue
                    g.FillRectangle(BIn, X1, MyYo, MyWidth - xbar, Myheight)

                End If

                ' With a right wall, the strip from wall 1's right face (centre X plus half its
                ' width W) to the view's right edge is repainted. With wall 1 at X = 20, W = 2,
                ' Xmin = -30 and 10 px per unit, the strip starts 510 px right of the margin.
                If DS.UseRightWall = True And DS.GetNumberOfWalls > 0 Then
                    If DS.Staging(1).MyWall.X >= MyG.Xmin And DS.Staging(1).MyWall.X < MyG.Xmax Then
                        X1 = CInt(MyXo + (DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W / 2 - MyG.Xmin) * MyG.ScaleX)
                        xbar = CInt((MyG.Xmax - (DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W / 2)) * MyG.ScaleX)

                        ' That outer strip is blue when wall 1's excavation water level is above
                        ' its own right surface at stage MyN.
                        If DS.Water(1, MyN).Zexc > DS.Staging(1).S(MyN).SurfaceR(0).Y Then
                            BIn.Color = Color.Blue
                            g.FillRectangle(BIn, X1, MyYo, xbar, Myheight)
                        Else
                            ' Otherwise it is tan when wall 1's right ground is higher than the
                            ' main wall's, else the inner colour.
                            If DS.Staging(1).S(MyN).SurfaceR(0).Y > DS.Staging(0).S(MyN).SurfaceR(0).Y Then
                                BIn.Color = Fcolor
                            Else
                                BIn.Color = FcolorIn
                            End If

                            g.FillRectangle(BIn, X1, MyYo, xbar, Myheight)

                        End If
                    End If

                End If
            Else
                ' The colour choices mirror the unrotated branch; here B and BIn only choose
                ' colours for the polygon fills below.
                If ST.SurfaceR(0).Y > ST.SurfaceL(MaxI).Y Then
                    B.Color = BIn.Color
                    BIn.Color = Fcolor
                    FcolorIn = BIn.Color

                ElseIf ST.SurfaceR(0).Y = ST.SurfaceL(MaxI).Y Then
                    BIn.Color = Fcolor
                    FcolorIn = Fcolor
                End If

                If GWT.Z <= ST.SurfaceL(MaxI).Y Then

                Else
                    B.Color = Color.Blue
                    g.FillRectangle(B, MyXo, MyYo, xbar, Myheight)

                End If
                If GWT.Zexc <= ST.SurfaceR(0).Y Then

                Else
                    BIn.Color = Color.Blue
                    FcolorIn = Color.Blue

                End If

                ' Starts from the main wall's origin and moves by its width W along the angle, to
                ' a point on the wall's far face.
                X0 = DS.Staging(0).MyWall.X
                Y0 = DS.Staging(0).MyWall.Y

                X = X0 + DS.Staging(0).MyWall.W * Math.Cos(THETA)
                Y = Y0 + DS.Staging(0).MyWall.W * Math.Sin(THETA)

                ' Right keeps the wall's across direction for the right-wall step; adding pi/2
                ' turns THETA into the direction along the wall.
                Right = THETA
                THETA = THETA + Math.PI / 2.0#
                ' Clips the line through the far-face point, in the wall direction, against the
                ' view box. On success Xarr(0..1) and Yarr(0..1) hold the two crossing points, and
                ' SideWALL and iD identify the box sides that were hit.
                If ArrowBoxIntersect(X, Y, THETA, MyG.Xmin, MyG.Xmax, MyG.Ymax, MyG.Ymin, Xarr(0), Yarr(0), SideWALL, Xarr(1), Yarr(1), iD) Then
                    ' Each pair of hit sides selects the view-box corners that close the polygon
                    ' on one side of the wall, stored in Xarr(2) up to Xarr(4); xbar is reused as
                    ' the index of the last polygon vertex, from 2 to 4.
                    If SideWALL = 0 Then
                        Select Case iD
                            Case 1
                                Xarr(2) = MyG.Xmin
                                Yarr(2) = MyG.Ymax
                                xbar = 2
                            Case 2
                                Xarr(2) = MyG.Xmin
                                Yarr(2) = MyG.Ymin

                                Xarr(3) = MyG.Xmin
                                Yarr(3) = MyG.Ymax
                                xbar = 3
                            Case 3
                                Xarr(2) = MyG.Xmax
                                Yarr(2) = MyG.Ymin

                                Xarr(3) = MyG.Xmin
                                Yarr(3) = MyG.Ymin

                                Xarr(4) = MyG.Xmin
                                Yarr(4) = MyG.Ymax
                                xbar = 4

                        End Select
                    End If
                    If SideWALL = 1 Then
                        Select Case iD
                            Case 0
                                Xarr(2) = MyG.Xmax
                                Yarr(2) = MyG.Ymax

                                Xarr(3) = MyG.Xmax
                                Yarr(3) = MyG.Ymin

                                Xarr(4) = MyG.Xmin
                                Yarr(4) = MyG.Ymin
                                xbar = 4
                            Case 2
                                Xarr(2) = MyG.Xmin
                                Yarr(2) = MyG.Ymin
                                xbar = 2
                            Case 3
                                Xarr(2) = MyG.Xmax
                                Yarr(2) = MyG.Ymin

                                Xarr(3) = MyG.Xmin
                                Yarr(3) = MyG.Ymin
                                xbar = 3
                        End Select
                    End If
                    If SideWALL = 2 Then
                        Select Case iD
                            Case 0
                                Xarr(2) = MyG.Xmax
                                Yarr(2) = MyG.Ymax

                                Xarr(3) = MyG.Xmax
                                Yarr(3) = MyG.Ymin
                                xbar = 3
                            Case 1
                                Xarr(2) = MyG.Xmin
                                Yarr(2) = MyG.Ymax

                                Xarr(3) = MyG.Xmax
                                Yarr(3) = MyG.Ymax

                                Xarr(4) = MyG.Xmin
                                Yarr(4) = MyG.Ymin
                                xbar = 4
                            Case 3
                                Xarr(2) = MyG.Xmax
                                Yarr(2) = MyG.Ymin
                                xbar = 2
                        End Select
                    End If
                    If SideWALL = 3 Then
                        Select Case iD
                            Case 0
                                Xarr(2) = MyG.Xmax
                                Yarr(2) = MyG.Ymax
                                xbar = 2
                            Case 1
                                Xarr(2) = MyG.Xmin
                                Yarr(2) = MyG.Ymax

                                Xarr(3) = MyG.Xmax
                                Yarr(3) = MyG.Ymax
                                xbar = 3
                            Case 2
                                Xarr(2) = MyG.Xmin
                                Yarr(2) = MyG.Ymin

                                Xarr(3) = MyG.Xmin
                                Yarr(3) = MyG.Ymax

                                Xarr(4) = MyG.Xmax
                                Yarr(4) = MyG.Ymax
                                xbar = 4

                        End Select
                    End If


                    ' Paints the whole plot area in the inner colour first; the polygon filled
                    ' next then paints the other side in the outer colour.
                    X1 = CInt((MyG.Xmax - MyG.Xmin) * MyG.ScaleX)
                    Y1 = CInt((MyG.Ymax - MyG.Ymin) * MyG.ScaleY)
                    g.FillRectangle(BIn, MyXo, MyYo, X1, Y1)

                    ' Adds edges from each vertex to the next and then a closing edge from vertex
                    ' xbar back to vertex 0; xbar stays below 1 when no case matched, and then no
                    ' polygon is drawn.
                    If xbar >= 1 Then
                        For i = 0 To xbar - 1

                            X1 = CInt(MyXo + (Xarr(i) - MyG.Xmin) * MyG.ScaleX)
                            Y1 = CInt(MyYo + (MyG.Ymax - Yarr(i)) * MyG.ScaleY)

                            X2 = CInt(MyXo + (Xarr(i + 1) - MyG.Xmin) * MyG.ScaleX)
                            Y2 = CInt(MyYo + (MyG.Ymax - Yarr(i + 1)) * MyG.ScaleY)
                            path.AddLine(X1, Y1, X2, Y2)

                        Next
                        i = xbar
                        X1 = CInt(MyXo + (Xarr(i) - MyG.Xmin) * MyG.ScaleX)
                        Y1 = CInt(MyYo + (MyG.Ymax - Yarr(i)) * MyG.ScaleY)

                        X2 = CInt(MyXo + (Xarr(0) - MyG.Xmin) * MyG.ScaleX)
                        Y2 = CInt(MyYo + (MyG.Ymax - Yarr(0)) * MyG.ScaleY)
                        path.AddLine(X1, Y1, X2, Y2)
                        g.FillPath(B, path)

                    End If

                End If


                ' For a right wall in an angled section the inner colour follows the same water
                ' and height rules as the unrotated branch.
                If DS.UseRightWall Then
                    If DS.UseRightWall = True And DS.GetNumberOfWalls > 0 Then
                        If DS.Water(1, MyN).Zexc > DS.Staging(1).S(MyN).SurfaceR(0).Y Then
                            BIn.Color = Color.Blue
                        Else
                            If DS.Staging(1).S(MyN).SurfaceR(0).Y > DS.Staging(0).S(MyN).SurfaceR(0).Y Then
                                BIn.Color = Fcolor
                            Else
                                BIn.Color = FcolorIn
                            End If

                        End If
                    End If

                    ' Reverses the wall direction and resets xbar to -1, so a polygon is drawn
                    ' only if a hit-side case sets a vertex count again.
                    THETA = THETA + Math.PI
                    xbar = -1
                    ' Wall 1's position is taken as wall 0's origin plus the x distance between
                    ' the two walls, measured along the across direction saved in Right.
                    X = DS.Staging(0).MyWall.X + (DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X) * Math.Cos(Right)
                    Y = DS.Staging(0).MyWall.Y + (DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X) * Math.Sin(Right)

                    If ArrowBoxIntersect(X, Y, THETA, MyG.Xmin, MyG.Xmax, MyG.Ymax, MyG.Ymin, Xarr(0), Yarr(0), SideWALL, Xarr(1), Yarr(1), iD) Then
                        If SideWALL = 0 Then
                            Select Case iD
                                Case 1
                                    Xarr(2) = MyG.Xmin
                                    Yarr(2) = MyG.Ymax
                                    xbar = 2
                                Case 2
                                    Xarr(2) = MyG.Xmin
                                    Yarr(2) = MyG.Ymin

                                    Xarr(3) = MyG.Xmin
                                    Yarr(3) = MyG.Ymax
                                    xbar = 3
                                Case 3
                                    Xarr(2) = MyG.Xmax
                                    Yarr(2) = MyG.Ymin

                                    Xarr(3) = MyG.Xmin
                                    Yarr(3) = MyG.Ymin

                                    Xarr(4) = MyG.Xmin
                                    Yarr(4) = MyG.Ymax
                                    xbar = 4

                            End Select
                        End If
                        If SideWALL = 1 Then
                            Select Case iD
                                Case 0
                                    Xarr(2) = MyG.Xmax
                                    Yarr(2) = MyG.Ymax

                                    Xarr(3) = MyG.Xmax
                                    Yarr(3) = MyG.Ymin

                                    Xarr(4) = MyG.Xmin
                                    Yarr(4) = MyG.Ymin
                                    xbar = 4
                                Case 2
                                    Xarr(2) = MyG.Xmin
                                    Yarr(2) = MyG.Ymin
                                    xbar = 2
                                Case 3
                                    Xarr(2) = MyG.Xmax
                                    Yarr(2) = MyG.Ymin

                                    Xarr(3) = MyG.Xmin
                                    Yarr(3) = MyG.Ymin
                                    xbar = 3
                            End Select
                        End If
                        If SideWALL = 2 Then
                            Select Case iD
                                Case 0
                                    Xarr(2) = MyG.Xmax
                                    Yarr(2) = MyG.Ymax

                                    Xarr(3) = MyG.Xmax
                                    Yarr(3) = MyG.Ymin
                                    xbar = 3
                                Case 1
                                    Xarr(2) = MyG.Xmin
                                    Yarr(2) = MyG.Ymax

                                    Xarr(3) = MyG.Xmax
                                    Yarr(3) = MyG.Ymax

                                    Xarr(4) = MyG.Xmin
                                    Yarr(4) = MyG.Ymin
                                    xbar = 4
                                Case 3
                                    Xarr(2) = MyG.Xmax
                                    Yarr(2) = MyG.Ymin
                                    xbar = 2
                            End Select
                        End If
                        If SideWALL = 3 Then
                            Select Case iD
                                Case 0
                                    Xarr(2) = MyG.Xmax
                                    Yarr(2) = MyG.Ymax
                                    xbar = 2
                                Case 1
                                    Xarr(2) = MyG.Xmin
                                    Yarr(2) = MyG.Ymax

                                    Xarr(3) = MyG.Xmax
                                    Yarr(3) = MyG.Ymax
                                    xbar = 3
                                Case 2
                                    Xarr(2) = MyG.Xmin
                                    Yarr(2) = MyG.Ymin

                                    Xarr(3) = MyG.Xmin
                                    Yarr(3) = MyG.Ymax

                                    Xarr(4) = MyG.Xmax
                                    Yarr(4) = MyG.Ymax
                                    xbar = 4

                            End Select
                        End If
                        ' Clears the first polygon so the right-wall polygon is built from scratch
                        ' in the same GraphicsPath.
                        path.Reset()
                        If xbar >= 1 Then
                            For i = 0 To xbar - 1

                                X1 = CInt(MyXo + (Xarr(i) - MyG.Xmin) * MyG.ScaleX)
                                Y1 = CInt(MyYo + (MyG.Ymax - Yarr(i)) * MyG.ScaleY)

                                X2 = CInt(MyXo + (Xarr(i + 1) - MyG.Xmin) * MyG.ScaleX)
                                Y2 = CInt(MyYo + (MyG.Ymax - Yarr(i + 1)) * MyG.ScaleY)
                                path.AddLine(X1, Y1, X2, Y2)

                            Next
                            i = xbar
                            X1 = CInt(MyXo + (Xarr(i) - MyG.Xmin) * MyG.ScaleX)
                            Y1 = CInt(MyYo + (MyG.Ymax - Yarr(i)) * MyG.ScaleY)

                            X2 = CInt(MyXo + (Xarr(0) - MyG.Xmin) * MyG.ScaleX)
                            Y2 = CInt(MyYo + (MyG.Ymax - Yarr(0)) * MyG.ScaleY)
                            path.AddLine(X1, Y1, X2, Y2)
                            g.FillPath(B, path)
                        End If
                    End If
                End If
            End If

        End Sub
        ''' <summary>
        ''' Sends a wall either to the retaining-wall object RT, when UseRTwall is set, or to
        ''' DrawPlan_WallALLbase for pile, sheet and lagging walls. THETA is the wall angle in
        ''' degrees; it goes through Mod_Math.RAD before reaching RT.DrawPlan.
        ''' </summary>
        Public Shared Sub DrawPlan_WallALL(ByRef g As Graphics, ByRef Winst As WallInstance, ByRef MyW As Wall, ByRef MyG As GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef yo As Integer, ByRef xo As Integer, ByRef FcolorIn As Color, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef THETA As Double, ByRef OffSet As Double, ByRef MyWX As Double, ByRef MyWY As Double, ByRef ShowDSY As Boolean, ByRef iDim As Integer, ByRef iWallNote As Integer, ByRef MyF As Font, ByRef OptDrawBlackWhite As Boolean, ByRef RT As RT_Wall, ByRef UseRTwall As Boolean, ByRef P3 As Project3D_Deep)
            If UseRTwall = False Then
                DrawPlan_WallALLbase(g, Winst, MyW, MyG, SCLP, SCL, yo, xo, FcolorIn, MyI, THETA, OffSet, MyWX, MyWY, ShowDSY, iDim, iWallNote, MyF, OptDrawBlackWhite, P3)
            Else
                ' Only retaining walls of general type 2 or 3 are drawn in plan; other types
                ' produce nothing here.
                If RT.GeneralType = 2 Or RT.GeneralType = 3 Then
                    RT.DrawPlan(g, MyG, 0, xo, yo, MyWX, MyWY, Mod_Math.RAD(THETA), MyI, P3)

                End If
            End If
        End Sub
        ''' <summary>
        ''' Draws one wall line as repeated sections. First it sets the section spacing Lsheet and
        ''' works out the signed index range Nc to Nmax of the positions that fall inside the view.
        ''' Then it draws the sections, lagging and offsets for the wall type, and finally adds the
        ''' wall note, the spacing dimension and the design-section marker. Positions are MyWX, MyWY
        ''' plus OffSet along the wall's normal plus i * Lsheet along the wall line, so index 0 is
        ''' the design section itself.
        ''' </summary>
        Public Shared Sub DrawPlan_WallALLbase(ByRef g As Graphics, ByRef Winst As WallInstance, ByRef MyW As Wall, ByRef MyG As GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, ByRef yo As Integer, ByRef xo As Integer, ByRef FcolorIn As Color, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef THETA As Double, ByRef OffSet As Double, ByRef MyWX As Double, ByRef MyWY As Double, ByRef ShowDSY As Boolean, ByRef iDim As Integer, ByRef iWallNote As Integer, ByRef MyF As Font, ByRef OptDrawBlackWhite As Boolean, ByRef P3 As Project3D_Deep)
            Dim B As New SolidBrush(Color.Black)
            Dim MyZ As Double

            Dim i, Nmax, Nc, Nstep As Integer
            Dim X1, Y1 As Double
            Dim Lsheet, LagL, LagT, LagMY, SO As Double
            Dim pendiente, B1, B2, SideR, HD As Double
            Dim X, Y As Integer
            Dim Xd, Yd, Xt, Yt As Integer
            Dim Wnote As String
            Dim Lb, TB As String
            Dim ZexcLeft As Double

            ' Label suffixes default to feet and inches; for UnitSystem 2 and above they come from
            ' the project's length and dimension units.
            Lb = " ft"
            TB = " in"
            If MyI.UnitSystem >= 2 Then
                Lb = " " & P3.GeneralInfo.UnitL
                TB = " " & P3.GeneralInfo.UnitD
                Dim Q As String = " " & P3.GeneralInfo.UnitA

            End If

            ' The wall is skipped when its start lies right of the view or its far face lies left
            ' of it.
            If MyWX > MyG.Xmax Then Exit Sub
            If MyWX + MyW.W < MyG.Xmin Then Exit Sub
            'Sheet perimeter
            Lsheet = MyW.S
            ' Lsheet is the model-length distance between successive drawn sections, defaulting to
            ' the wall spacing S.
            Select Case MyW.WallType
                Case 1, 11
                    ' A sheet's width b is in small units, and SCL / SCLP turns it into length
                    ' units; b = 24 in with SCL = SCLP / 12 gives Lsheet = 2 ft.
                    Lsheet = MyW.Sheet.b * SCL / SCLP
                Case 2
                    ' Secant walls alternate two kinds of pile inside one spacing S, so each drawn
                    ' position is S / 2 apart.
                    Lsheet = MyW.S / 2.0#
                Case 3
                    If MyW.HasFillerPile Then
                        ' With filler piles a filler sits between main piles, halving the distance
                        ' between drawn positions.
                        Lsheet = Lsheet * 0.5
                    End If
                Case 9
                    Lsheet = MyW.MyBoxSheet.SheetEquivalent.b * SCL / SCLP
                Case 12
                    Lsheet = MyW.CorrugatedSheet.L * SCL / SCLP
                    ' A zero corrugated-sheet length would make the index range divide by zero, so
                    ' 1.0 is used instead.
                    If Lsheet = 0.0# Then Lsheet = 1.0#

                Case 10
            End Select

            ' For an unangled wall the line runs straight up the y axis, so SideR points along +y
            ' and the index range follows from the view's y limits only.
            If THETA = 0.0# Then
                SideR = Math.PI / 2.0#

                ' Assigning the quotient to an Integer rounds to the nearest integer, ties to
                ' even: Ymin = -25, MyWY = 0 and Lsheet = 2 give -12.5, which becomes Nc = -12.
                Nc = ((MyG.Ymin - MyWY) / Lsheet)
                Nmax = ((MyG.Ymax - MyWY) / Lsheet)

            Else 'Coordinate graph=real model
                Dim iii As Integer
                ' pendiente is the slope dy/dx of the wall line, which runs at THETA + 90 degrees
                ' from the x axis; HD is the normal direction in radians, along which OffSet moves
                ' the wall.
                pendiente = 90.0# + THETA
                pendiente = Math.Tan(pendiente * Math.PI / 180.0#)
                HD = THETA * Math.PI / 180.0#

                ' SideR is the wall's running direction in radians, used for every along-wall step
                ' i * Lsheet.
                SideR = THETA + 90.0#
                SideR = SideR * (Math.PI / 180.0#)

                'A) 
                B1 = (MyWX + OffSet * Math.Cos(HD)) + (MyG.Ymax - MyWY) / pendiente
                ' Case A finds where the wall line meets the top edge y = Ymax; if that x lies
                ' inside the view, Nmax is the distance from the wall point to it, in spacings,
                ' given the sign of Ymax - MyWY.
                If B1 >= MyG.Xmin And B1 <= MyG.Xmax Then
                    Nmax = (Math.Sqrt((B1 - Winst.X) ^ 2.0# + (MyG.Ymax - MyWY) ^ 2.0#) / Lsheet)
                    Try
                        Nmax = Nmax * (MyG.Ymax - MyWY) / Math.Abs(MyG.Ymax - MyWY)
                    Catch ex As Exception
                        Nmax = 0
                    End Try

                Else

                    ' Otherwise the line must cross the left edge x = Xmin, and Nmax is measured
                    ' to that crossing instead.
                    B1 = (MyWY + OffSet * Math.Sin(HD)) + pendiente * (MyG.Xmin - Winst.X)
                    If B1 >= MyG.Ymin And B1 <= MyG.Ymax Then
                        Nmax = (Math.Sqrt((MyG.Xmin - Winst.X) ^ 2.0# + (B1 - MyWY) ^ 2.0#) / Lsheet)
                        Try
                            Nmax = Nmax * (MyG.Xmin - Winst.X) / Math.Abs(MyG.Xmin - Winst.X)
                        Catch ex As Exception
                            Nmax = 0
                        End Try
                    Else
                        ' The wall line misses both the top and left edges, so no part of it is
                        ' drawn.
                        Exit Sub
                    End If
                End If

                'B) 
                B2 = (MyWX + OffSet * Math.Cos(HD)) + (MyG.Ymin - MyWY) / pendiente
                ' Case B finds the other end of the visible range on the bottom edge y = Ymin, or
                ' failing that the right edge x = Xmax, giving Nc with the same sign rule.
                If B2 >= MyG.Xmin And B2 <= MyG.Xmax Then
                    Nc = (Math.Sqrt((B2 - Winst.X) ^ 2.0# + (MyG.Ymin - MyWY) ^ 2.0#) / Lsheet)
                    Try
                        Nc = Nc * (MyG.Ymin - MyWY) / Math.Abs(MyG.Ymin - MyWY)
                    Catch ex As Exception
                        Nc = 0
                    End Try


                Else
                    B2 = (MyWY + OffSet * Math.Sin(HD)) + pendiente * (MyG.Xmax - Winst.X)
                    iii = (Math.Sqrt((MyG.Xmax - Winst.X) ^ 2.0# + (B2 - MyWY) ^ 2.0#) / Lsheet)
                    If B2 >= MyG.Ymin And B2 <= MyG.Ymax Then
                        Try
                            Nc = iii * (MyG.Xmax - Winst.X) / Math.Abs(MyG.Xmax - Winst.X)
                        Catch ex As Exception
                            Nc = 0
                        End Try
                    Else
                        ' The line misses both the bottom and right edges, so the wall is not
                        ' drawn.
                        Exit Sub
                    End If

                End If

            End If

            Dim AMA As Boolean
            ' AMA records the parity of Nmax: it toggles once for each index from 0 to Nmax, so
            ' Nmax = 4 (five toggles) ends True and Nmax = 3 ends False, while Nmax = 0 leaves it
            ' False. This sets which of the two alternating section kinds sits at index Nmax.
            If Nmax Then
                AMA = False
                ' Nstep becomes the sign of Nmax, +1 or -1, so the parity loop walks from 0 toward
                ' Nmax.
                Nstep = Math.Abs(Nmax)
                Nstep = Nmax / Nstep
                For i = 0 To Nmax Step Nstep
                    If AMA = False Then
                        AMA = True
                    Else
                        AMA = False
                    End If
                Next
            End If


            ' The drawing loops run from Nmax down to Nc when Nmax is the larger index, otherwise
            ' upward.
            If Nmax >= Nc Then
                Nstep = -1
            Else
                Nstep = 1
            End If

            ' Initial pixel x of the wall centreline, half the wall width W past the wall's
            ' reference line.
            X = CInt(xo + SCLP * (MyWX + MyW.W / 2.0# - MyG.Xmin))

            Select Case MyW.WallType
                ' Secant walls draw two interleaved families at every other index, using step 2 *
                ' Nstep: the family drawn with UpperSection True is the full pile, and the other
                ' is the secondary pile.
                Case 2 'secant pile wall's
                    Dim Z As Double
                    ' AMA True means index Nmax holds a full pile, so the secondary family starts
                    ' one index before it; in the other branch the roles swap, which keeps the
                    ' same family on the same indices whatever range is visible.
                    If AMA = True Then
                        'SECANT
                        ''***upper section

                        If MyW.Secant_MultipleEmptyPiles And MyW.Secant_NemptyPiles > 1 Then
                            For i = Nmax - 1 To Nc Step 2 * Nstep
                                ' Along-wall position of index i: for an unangled wall HD is 0 and
                                ' SideR is pi / 2, so y = MyWY + i * Lsheet and x = MyWX + OffSet
                                ' + W / 2.
                                X1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR)
                                If X1 <= MyG.Ymax And X1 >= MyG.Ymin Then
                                    Y = CInt(yo + (MyG.Ymax - X1) * SCLP)
                                    SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR)
                                    X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                    ' AQ is the along-wall distance of the extra secondary piles
                                    ' from the nominal position, obtained from
                                    ' SecantWall_MultiplePilesOffset for this wall and spacing.
                                    Dim AQ As Double = SecantWall_MultiplePilesOffset(MyW, Lsheet, MyZ)

                                    ' Two secondary piles are drawn at -AQ and +AQ from the
                                    ' nominal position; three piles add one at the nominal
                                    ' position itself.
                                    Select Case MyW.Secant_NemptyPiles
                                        Case 2
                                            Y1 = MyWY + OffSet * Math.Sin(HD) + (i * Lsheet - AQ) * Math.Sin(SideR)
                                            SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + (i * Lsheet - AQ) * Math.Cos(SideR)
                                            Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                                            X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)

                                            Y1 = MyWY + OffSet * Math.Sin(HD) + (i * Lsheet + AQ) * Math.Sin(SideR)
                                            SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + (i * Lsheet + AQ) * Math.Cos(SideR)
                                            Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                                            X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)

                                        Case 3
                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)

                                            Y1 = MyWY + OffSet * Math.Sin(HD) + (i * Lsheet - AQ) * Math.Sin(SideR)
                                            SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + (i * Lsheet - AQ) * Math.Cos(SideR)
                                            Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                                            X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)

                                            Y1 = MyWY + OffSet * Math.Sin(HD) + (i * Lsheet + AQ) * Math.Sin(SideR)
                                            SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + (i * Lsheet + AQ) * Math.Cos(SideR)
                                            Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                                            X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)
                                    End Select

                                End If
                            Next

                        Else

                            For i = Nmax - 1 To Nc Step 2 * Nstep
                                X1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR)

                                If X1 <= MyG.Ymax And X1 >= MyG.Ymin Then
                                    Y = CInt(yo + (MyG.Ymax - X1) * SCLP)
                                    SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR)
                                    X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                    DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)
                                End If
                            Next

                            ''lower section
                        End If

                        ' Full piles go on the indices between the secondary ones, passed with
                        ' UpperSection True so that DrawPlan_WallSingle draws their beam or
                        ' reinforcement.
                        For i = Nmax To Nc Step 2 * Nstep
                            X1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR)
                            If X1 <= MyG.Ymax And X1 >= MyG.Ymin Then
                                Y = CInt(yo + (MyG.Ymax - X1) * SCLP)
                                SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR)
                                X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                DrawPlan_WallSingle(g, MyW, THETA, X, Y, True, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)
                            End If
                        Next

                    Else


                        ''***upper section
                        If MyW.Secant_MultipleEmptyPiles And MyW.Secant_NemptyPiles > 1 Then
                            ' Mirror of the branch above with the families swapped: the secondary
                            ' piles now take the indices starting at Nmax.
                            For i = Nmax To Nc Step 2 * Nstep
                                X1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR)
                                If X1 <= MyG.Ymax And X1 >= MyG.Ymin Then
                                    Y = CInt(yo + (MyG.Ymax - X1) * SCLP)
                                    SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR)
                                    X = CInt(xo + SCLP * (SO - MyG.Xmin))

                                    Select Case MyW.Secant_NemptyPiles
                                        Case 2
                                            If MyW.Secant_EmptyPile_Different Then
                                                ' For two secondary piles of width W the offset is Z
                                                ' = W / 2 - Y1 / 2 with Y1 = (3W - 2 Lsheet) / 3; W
                                                ' = 1 and Lsheet = 0.8 give Y1 = 0.467 and Z =
                                                ' 0.267. A different empty-pile size replaces the
                                                ' first W.
                                                Y1 = (2.0# * MyW.Secant_EmptyPile_Size - (2.0# * Lsheet - MyW.W)) / 3.0#
                                                Z = MyW.Secant_EmptyPile_Size / 2.0# - Y1 / 2.0#
                                            Else
                                                Y1 = (2.0# * MyW.W - (2.0# * Lsheet - MyW.W)) / 3.0#
                                                Z = MyW.W / 2.0# - Y1 / 2.0#
                                            End If

                                            Y1 = MyWY + OffSet * Math.Sin(HD) + (i * Lsheet - Z) * Math.Sin(SideR)
                                            SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + (i * Lsheet - Z) * Math.Cos(SideR)
                                            Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                                            X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)

                                            Y1 = MyWY + OffSet * Math.Sin(HD) + (i * Lsheet + Z) * Math.Sin(SideR)
                                            SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + (i * Lsheet + Z) * Math.Cos(SideR)
                                            Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                                            X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)

                                        Case 3
                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)

                                            If MyW.Secant_EmptyPile_Different Then
                                                ' For three secondary piles, Y1 = (4W - 2 Lsheet) /
                                                ' 4 and Z = W - Y1; W = 1 and Lsheet = 0.8 give Y1 =
                                                ' 0.6 and Z = 0.4, so the piles sit at 0 and plus or
                                                ' minus 0.4.
                                                Y1 = (3.0# * MyW.Secant_EmptyPile_Size - (2.0# * Lsheet - MyW.W)) / 4.0#
                                                Z = MyW.Secant_EmptyPile_Size - Y1
                                            Else
                                                Y1 = (3.0# * MyW.W - (2.0# * Lsheet - MyW.W)) / 4.0#
                                                Z = MyW.W - Y1
                                            End If


                                            Y1 = MyWY + OffSet * Math.Sin(HD) + (i * Lsheet - Z) * Math.Sin(SideR)
                                            SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + (i * Lsheet - Z) * Math.Cos(SideR)
                                            Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                                            X = CInt(xo + SCLP * (SO - MyG.Xmin))

                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)

                                            Y1 = MyWY + OffSet * Math.Sin(HD) + (i * Lsheet + Z) * Math.Sin(SideR)
                                            SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + (i * Lsheet + Z) * Math.Cos(SideR)
                                            Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                                            X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                            DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)

                                    End Select

                                End If
                            Next
                        Else
                            For i = Nmax To Nc Step 2 * Nstep
                                X1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR)
                                If X1 <= MyG.Ymax And X1 >= MyG.Ymin Then
                                    Y = CInt(yo + (MyG.Ymax - X1) * SCLP)
                                    SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR)
                                    X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                    DrawPlan_WallSingle(g, MyW, THETA, X, Y, False, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)
                                End If
                            Next
                        End If


                        ' Full piles take the other indices, starting one step before Nmax.
                        For i = Nmax - 1 To Nc Step 2 * Nstep

                            X1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR)
                            If X1 <= MyG.Ymax And X1 >= MyG.Ymin Then
                                Y = CInt(yo + (MyG.Ymax - X1) * SCLP)
                                SO = MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR)
                                X = CInt(xo + SCLP * (SO - MyG.Xmin))
                                DrawPlan_WallSingle(g, MyW, THETA, X, Y, True, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)
                            End If
                        Next

                    End If

                Case Else

#Region "." 'Lagging
                    ' Soldier-pile walls (type 0) get lagging boards drawn midway between piles,
                    ' at S / 2 + i * S along the wall.
                    If MyW.WallType = 0 Then
                        If MyW.LagType = 0 Then
                            ' Lagging thickness comes from the chosen timber or concrete section,
                            ' or the steel plate thickness, and is turned into length units by
                            ' ConvDX; a concrete section also supplies the arch angle.
                            LagT = P3.TimberLaggingSections(MyW.LagIndex_Timber).Thick * P3.GeneralInfo.ConvDX
                        ElseIf MyW.LagType = 1 Then
                            LagT = P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.H * P3.GeneralInfo.ConvDX
                            LagMY = P3.ConcreteLaggingSections(MyW.LagIndex_Conc).ArchAngle
                        ElseIf MyW.LagType = 2 Then
                            LagT = MyW.Lag_SteelT * P3.GeneralInfo.ConvDX
                        End If
                        X1 = (MyWX + OffSet * Math.Cos(HD) + ((MyW.Beam.D - MyW.Beam.tf) * SCL) / SCLP)
                        ' Board length is the spacing S less two web thicknesses converted to
                        ' length units through SCL / SCLP.
                        LagL = MyW.S - (MyW.Beam.tw * 2) * SCL / SCLP

                        ' ZexcLeft is half the difference between the hole width W and the beam
                        ' depth in length units, the gap in front of the beam; W = 2 with a
                        ' converted depth of 1 gives 0.5.
                        ZexcLeft = 0.5 * (MyW.W - MyW.Beam.D * P3.GeneralInfo.ConvDX)

                        Dim MyDR, MyDT, Myiw, MytF As Double

                        ' Beam depths used for positioning: MyDR is depth less one flange, Myiw
                        ' the full depth, MytF a flange and MyDT a web, all in small units.
                        MyDR = MyW.Beam.D - MyW.Beam.tf
                        Myiw = MyW.Beam.D
                        MytF = MyW.Beam.tf
                        MyDT = MyW.Beam.tw

                        ' A reinforced pile has no steel beam, so the gap is zero and the full
                        ' hole width, scaled by ConvLD and later by ConvDX, replaces the beam
                        ' depths.
                        If MyW.UseReinforcement = True Then
                            ZexcLeft = 0.0#
                            Myiw = MyW.W * P3.GeneralInfo.ConvLD
                            MyDR = MyW.W * P3.GeneralInfo.ConvLD
                            MytF = 0.0#
                            MyDT = 0.0#

                        End If

                        ' A beam deeper than the hole would give a negative gap, so it is clamped
                        ' to zero.
                        ZexcLeft = Math.Max(ZexcLeft, 0.0#)

                        For i = Nmax To Nc Step Nstep
                            ' The across-wall term uses sin(SideR - pi/2), which is 0 for an
                            ' unangled wall, so there the board's y is just the midpoint between
                            ' piles less a web width.
                            Y1 = MyWY + OffSet * Math.Sin(HD) + (MyW.S / 2.0# + i * MyW.S - MyDT * SCL / SCLP) * Math.Sin(SideR) + (ZexcLeft + MyDR * P3.GeneralInfo.ConvDX) * Math.Sin(SideR - Math.PI / 2.0#)
                            ' LagPosition picks where across the wall the board sits: at the
                            ' reference line, in front of the centre, on the centreline, behind
                            ' it, or past the far side of the beam plus the board thickness.
                            Select Case MyW.LagPosition
                                Case DsPosition.RightSide
                                    X1 = (MyWX + OffSet * Math.Cos(HD) - 0.0# * Math.Cos(SideR - Math.PI / 2.0#) + (MyW.S / 2.0# + i * MyW.S) * Math.Cos(SideR))
                                Case DsPosition.BeforeCL
                                    X1 = (MyWX + OffSet * Math.Cos(HD) + (ZexcLeft + LagT + MytF * P3.GeneralInfo.ConvDX) * Math.Cos(SideR - Math.PI / 2.0#) + (MyW.S / 2.0# + i * MyW.S) * Math.Cos(SideR))
                                Case DsPosition.AtCL
                                    X1 = (MyWX + OffSet * Math.Cos(HD) + (LagT * 0.5# + 0.5 * MyW.W) * Math.Cos(SideR - Math.PI / 2.0#) + (MyW.S / 2.0# + i * MyW.S) * Math.Cos(SideR))
                                Case DsPosition.AfterCL
                                    X1 = (MyWX + OffSet * Math.Cos(HD) + (ZexcLeft + P3.GeneralInfo.ConvDX * MyDR) * Math.Cos(SideR - Math.PI / 2.0#) + (MyW.S / 2.0# + i * MyW.S) * Math.Cos(SideR))
                                Case DsPosition.LeftSide
                                    X1 = (MyWX + OffSet * Math.Cos(HD) + (LagT + ZexcLeft + Myiw * P3.GeneralInfo.ConvDX) * Math.Cos(SideR - Math.PI / 2.0#) + (MyW.S / 2.0# + i * MyW.S) * Math.Cos(SideR))
                            End Select

                            ' A board is drawn only when its anchor point lies inside the view.
                            If Y1 <= MyG.Ymax And Y1 >= MyG.Ymin Then
                                If X1 >= MyG.Xmin And X1 <= MyG.Xmax Then
                                    ' Timber is brown and orange hatch, concrete uses the arched
                                    ' routine with the arch angle, and steel plate reuses the
                                    ' timber shape in crimson and dark red.
                                    Select Case MyW.LagType
                                        Case 0
                                            DrawPlan_TimberLagging(g, MyG, LagT, X1, Y1, LagL, THETA, xo, yo, Color.Brown, SCLP, Color.Orange)

                                        Case 1
                                            DrawPlan_ConcreteLagging(g, MyG, LagT, X1, Y1, LagL, THETA, xo, yo, Color.Brown, SCLP, LagMY)
                                        Case 2

                                            DrawPlan_TimberLagging(g, MyG, LagT, X1, Y1, LagL, THETA, xo, yo, Color.Crimson, SCLP, Color.DarkRed)
                                    End Select


                                End If

                            End If
                        Next
                    End If
#End Region


                    ' Only wall types 0 and 3 reach the offset check; sheet walls (1, 11) and
                    ' types 4 and above go straight to the plain loop below.
                    If Not (MyW.WallType >= 4 Or MyW.WallType = 1 Or MyW.WallType = 11) Then
                        Dim SCLP_ As Boolean = False
                        If MyW.WallType = 0 Then
                            ' SCLP_ here is a flag, not a scale: it marks walls whose piles
                            ' alternate between two across-wall positions.
                            If MyW.UsePileOffset Then SCLP_ = True
                        End If
                        If MyW.WallType = 3 Then
                            If MyW.HasFillerPile Then
                                SCLP_ = True
                                ' Filler-pile walls invert the parity so the main pile, not the
                                ' filler, lands on the indices drawn with UpperSection True.
                                AMA = Not AMA
                            End If
                        End If


                        If SCLP_ Then
                            If MyW.WallType <> 0 And MyW.WallType <> 3 Then
                                Exit Select
                            End If
                            Dim Zdump As Double = 0.0#

                            ' Every second pile is shifted across the wall by -PileOffset.
                            Dim ZOFT As Double = -MyW.PileOffset

                            If MyW.WallType = 3 AndAlso MyW.HasFillerPile Then
                                If MyW.Secant_EmptyPile_Different Then
                                    ZOFT = -MyW.PileOffset
                                Else
                                    ZOFT = -MyW.PileOffset
                                End If
                            End If

                            ' Zdump flips between 0 and ZOFT at every index; with PileOffset = 0.5
                            ' the piles sit at 0, -0.5, 0, -0.5 across the wall going from Nmax
                            ' toward Nc.
                            For i = Nmax To Nc Step Nstep
                                Y1 = MyWY + (OffSet + Zdump) * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR) + MyW.W / 2.0# * Math.Sin(SideR - Math.PI / 2.0#)
                                X1 = MyWX + (OffSet + Zdump) * Math.Cos(HD) + (MyW.W * Math.Cos(SideR - Math.PI / 2.0#) + i * MyW.S * Math.Cos(SideR)) 'Pile axis (left rail axis)
                                Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                                X = CInt(xo + SCLP * (MyWX + (OffSet + Zdump) * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR) - MyG.Xmin))
                                If Y1 <= MyG.Ymax And Y1 >= MyG.Ymin Then
                                    If X1 >= MyG.Xmin And X1 <= MyG.Xmax Then
                                        DrawPlan_WallSingle(g, MyW, THETA, X, Y, AMA, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)
                                        ' The section kind alternates for each pile that is
                                        ' actually drawn.
                                        If AMA = False Then
                                            AMA = True
                                        Else
                                            AMA = False
                                        End If
                                    End If
                                End If

                                If Zdump = 0.0# Then
                                    Zdump = ZOFT
                                Else
                                    Zdump = 0.0#
                                End If
                            Next

                            ' Leaves the Select so the plain loop below does not draw the same
                            ' piles again without offsets.
                            Exit Select
                        End If
                    End If
                    ' Plain loop for the remaining wall types: one section per index, alternating
                    ' the UpperSection flag between drawn sections.
                    For i = Nmax To Nc Step Nstep
                        Y1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR) + MyW.W / 2.0# * Math.Sin(SideR - Math.PI / 2.0#)
                        X1 = MyWX + OffSet * Math.Cos(HD) + (MyW.W * Math.Cos(SideR - Math.PI / 2.0#) + i * MyW.S * Math.Cos(SideR)) 'Pile axis (left rail axis)
                        Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                        X = CInt(xo + SCLP * (MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR) - MyG.Xmin))
                        If Y1 <= MyG.Ymax And Y1 >= MyG.Ymin Then
                            If X1 >= MyG.Xmin And X1 <= MyG.Xmax Then
                                DrawPlan_WallSingle(g, MyW, THETA, X, Y, AMA, SCL, SCLP, FcolorIn, OptDrawBlackWhite, P3)
                                If AMA = False Then
                                    AMA = True
                                Else
                                    AMA = False
                                End If
                            End If
                        End If
                    Next
            End Select

            ' The note points at the index midway between Nc and Nmax, shifted by iWallNote
            ' spacings; with Nc = -12, Nmax = 12 and iWallNote = 1 it uses index 1.
            Try
                i = CInt((Nc + Nmax) / 2.0# + iWallNote)
                Y1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR)
                Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                X = CInt(xo + SCLP * (MyWX + OffSet * Math.Cos(HD) + MyW.W / 2.0# * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR) - MyG.Xmin))

                Select Case MyW.WallType
                    Case 0
                        ' Class index 33 is labelled with a diameter and 42 with a square size;
                        ' other soldier piles show the beam designation and Sx, or the diameter
                        ' and rebar for reinforced piles.
                        If MyW.WallTypeClassIndex = 33 Then
                            Wnote = "Diam= " & Math.Round(MyW.W, 3) & Lb & vbCrLf
                        ElseIf MyW.WallTypeClassIndex = 42 Then
                            Wnote = "HxB= " & Math.Round(MyW.W, 3) & Lb & vbCrLf
                        Else
                            If MyW.UseReinforcement = False Then
                                Wnote = MyW.Beam.DES & vbCrLf & "Sx= " & Math.Round(MyW.Beam.Sxx, 2)
                            Else
                                Wnote = "Diam= " & Math.Round(MyW.W, 2) & Lb & vbCrLf
                                If MyW.UsePlainConcrete = False Then
                                    If MyW.Diaphragm(0).UseUserRebars Then
                                        Wnote = Wnote & "     Custom rebar layout"
                                    Else
                                        ' Clear cover is the rebar centre distance C less half the
                                        ' bar diameter, rounded to 2 decimals, with the small-unit
                                        ' suffix.
                                        Wnote = Wnote & "     Rebar: " & Math.Round(MyW.Diaphragm(0).RStop(0).N, 2) & MyW.Diaphragm(0).RStop(0).R.Name & vbCrLf & "     Clear: " & Math.Round((MyW.Diaphragm(0).RStop(0).C - MyW.Diaphragm(0).RStop(0).R.D * 0.5), 2) & TB
                                    End If
                                End If
                            End If
                        End If

                    Case 2, 3
                        If MyW.UseReinforcement = False Then
                            Wnote = MyW.Beam.DES & vbCrLf & "Sx= " & Math.Round(MyW.Beam.Sxx, 2)
                        Else
                            Wnote = "Diam= " & Math.Round(MyW.W, 2) & Lb & vbCrLf
                            If MyW.UsePlainConcrete = False Then
                                If MyW.Diaphragm(0).UseUserRebars Then
                                    Wnote = Wnote & "     Custom rebar layout"
                                Else
                                    Wnote = Wnote & "     Rebar: " & Math.Round(MyW.Diaphragm(0).RStop(0).N, 2) & MyW.Diaphragm(0).RStop(0).R.Name & vbCrLf & "     Clear: " & Math.Round((MyW.Diaphragm(0).RStop(0).C - MyW.Diaphragm(0).RStop(0).R.D * 0.5), 2) & TB
                                End If
                            End If

                        End If

                    Case 1, 11
                        Wnote = MyW.Sheet.Designation & vbCrLf & "Sx= " & Math.Round(MyW.Sheet.Sxx, 2)
                    Case 4
                        Wnote = vbCrLf & "Left R: " & Math.Round(MyW.Diaphragm(0).RStop(0).N, 2) & MyW.Diaphragm(0).RStop(0).R.Name & ", Right R: " & Math.Round(MyW.Diaphragm(0).RSbot(0).N, 2) & MyW.Diaphragm(0).RSbot(0).R.Name & " over " & Math.Round(MyW.Diaphragm(0).Bf, 2)
                    Case 5
                        Wnote = MyW.Beam.DES & vbCrLf & "Sx= " & Math.Round(MyW.Beam.Sxx, 2)
                    Case 6
                        Wnote = "EL= " & Math.Round(MyW.UserBeams(0).Ztop, 3) & ", t= " & Math.Round(MyW.UserBeams(0).t, 3) & P3.GeneralInfo.UnitL & vbCrLf
                        For i = 1 To MyW.UserBeams.GetUpperBound(0)
                            Wnote = Wnote & "            " & "EL= " & Math.Round(MyW.UserBeams(i).Ztop, 3) & ",t= " & Math.Round(MyW.UserBeams(i).t, 3) & P3.GeneralInfo.UnitL & vbCrLf
                        Next
                    Case 8
                        Wnote = MyW.Beam.DES & "/" & MyW.Sheet.Designation & vbCrLf
                    Case 9
                        Wnote = MyW.MyBoxSheet.SheetEquivalent.Designation & vbCrLf & "Sx= " & Math.Round(MyW.MyBoxSheet.SheetEquivalent.Sxx, 2)

                End Select

                ' The section-modulus unit is appended only where the note ends with an Sx value:
                ' not for slab or custom walls, and not for reinforced piles.
                If MyW.WallType <> 4 And MyW.WallType <> 6 Then
                    If Not MyW.UseReinforcement Then
                        Wnote = Wnote & " " & P3.GeneralInfo.UnitSxx
                    End If
                End If

                ' The arrow joins a point 30 px right of and 30 px above the section to the
                ' section itself, labelled "WALL:" plus the note.
                Draw_Arrow_FromToGR(g, 2, 10, X + 30, Y - 30, X, Y, "WALL: " & Wnote, True, Color.Black, MyF)

                X = CInt(X - (2.0# + MyW.W * SCLP / 2.0#))

            Catch ex As Exception

            End Try
            Try
                ' The spacing dimension runs between the indices iDim and iDim + 1 below the
                ' midpoint, set at the wall's far face W and pushed a further 20 px outward across
                ' the wall.
                i = CInt((Nc + Nmax) / 2.0# - iDim)
                Y1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR) + MyW.W * Math.Sin(SideR - Math.PI / 2.0#)
                Y = CInt(yo + (MyG.Ymax - Y1) * SCLP - 20.0# * Math.Sin(SideR - Math.PI / 2.0#))
                X = CInt(xo + SCLP * (MyWX + OffSet * Math.Cos(HD) + MyW.W * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR) - MyG.Xmin) + 20.0# * Math.Cos(SideR - Math.PI / 2.0#))
                i = CInt((Nc + Nmax) / 2.0# - (iDim + 1))
                Y1 = MyWY + OffSet * Math.Sin(HD) + i * Lsheet * Math.Sin(SideR) + MyW.W * Math.Sin(SideR - Math.PI / 2.0#)
                Yd = CInt(yo + (MyG.Ymax - Y1) * SCLP - 20.0# * Math.Sin(SideR - Math.PI / 2.0#))
                Xd = CInt(xo + SCLP * (MyWX + OffSet * Math.Cos(HD) + MyW.W * Math.Cos(SideR - Math.PI / 2.0#) + i * Lsheet * Math.Cos(SideR) - MyG.Xmin) + 20.0# * Math.Cos(SideR - Math.PI / 2.0#))

                ' Drawing the arrow in both directions gives arrowheads at both ends of the
                ' dimension line.
                Draw_Arrow_FromToGR(g, 2, 8, X, Y, Xd, Yd, " ", False, Color.Black, MyF)

                Draw_Arrow_FromToGR(g, 2, 8, Xd, Yd, X, Y, " ", False, Color.Black, MyF)

                ' The label shows Lsheet, the drawn spacing, so secant walls show S / 2 rather
                ' than S.
                Wnote = Math.Round(Lsheet, 2) & " " & MyI.UnitL
                Yd = CInt((Yd + Y) / 2.0# - 10.0#)
                g.DrawString(Wnote, MyF, B, CInt(Xd + 5), CInt(Yd))


            Catch ex As Exception

            End Try
            Try
                ' The design-section marker is optional; returning here skips only the marker,
                ' since the note and dimension are already drawn.
                If ShowDSY = False Then Exit Sub

                ' The marker line crosses the wall at the design-section position, from 1.5 W in
                ' front of the reference line to 2 W past it.
                X = CInt(xo + (MyWX + OffSet * Math.Cos(HD)) * SCLP - 1.5 * MyW.W * SCLP * Math.Cos(SideR - Math.PI / 2.0#) - MyG.Xmin * SCLP)
                Y1 = MyWY + OffSet * Math.Sin(HD) + -1.5 * MyW.W * Math.Sin(SideR - Math.PI / 2.0#)

                Y = CInt(yo + (MyG.Ymax - Y1) * SCLP)


                Xd = CInt(xo + (MyWX + OffSet * Math.Cos(HD)) * SCLP + 2.0# * MyW.W * SCLP * Math.Cos(SideR - Math.PI / 2.0#) - MyG.Xmin * SCLP)
                Y1 = MyWY + OffSet * Math.Sin(HD) + 2.0# * MyW.W * Math.Sin(SideR - Math.PI / 2.0#)
                Yd = CInt(yo + (MyG.Ymax - Y1) * SCLP)
                ' Each end gets a 20 px red arrow pointing along the wall direction SideR, marking
                ' which way the section is cut.
                Xt = CInt(X + 20.0# * Math.Cos(SideR))
                Yt = CInt(Y - 20.0# * Math.Sin(SideR))

                Draw_Arrow_FromToGR(g, 3, 8, X, Y, Xt, Yt, " ", False, Color.Red, MyF)

                Xt = CInt(Xd + 20.0# * Math.Cos(SideR))
                Yt = CInt(Yd - 20.0# * Math.Sin(SideR))
                Draw_Arrow_FromToGR(g, 3, 8, Xd, Yd, Xt, Yt, " ", False, Color.Red, MyF)

                ' The line is labelled with the design section's Y coordinate rounded to 2
                ' decimals.
                g.DrawLine(Pens.Red, X, Y, Xd, Yd)
                g.DrawString("Design Section at Y= " & Math.Round(MyWY, 2) & " " & MyI.UnitL, MyF, Brushes.Red, CInt(Xd + 5), CInt(Yd - 10))
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Draws one wall section centred on pixel x1, y1. THETA is the wall angle in degrees, SCL
        ''' turns small-unit section sizes into pixels and SCLP turns length units into pixels.
        ''' UpperSection tells alternating sections apart: for secant and filler walls False means
        ''' the secondary or filler pile, and for sheet piles it is passed on to the sheet drawing.
        ''' Section shapes follow WallType, with WallTypeClassIndex choosing variants.
        ''' </summary>
        Public Shared Sub DrawPlan_WallSingle(ByRef g As Graphics, ByRef MyW As Wall, ByRef THETA As Double, ByRef x1 As Integer, ByRef y1 As Integer, ByRef UpperSection As Boolean, ByRef SCL As Double, ByRef SCLP As Double, ByRef FcolorIn As Color, ByRef OptDrawBlackWhite As Boolean, ByRef P3 As Project3D_Deep)
            Dim i, j, k, N As Integer
            Dim C1(3), C2(3) As Double
            Dim Xp(3), Yp(3) As Integer
            Dim ZTHETA As Double
            Dim LT As Double

            ' Fill colours for concrete, background and empty secant piles; black-and-white output
            ' turns all three white.
            Dim Colors_Last As Color = Color.LightGray
            Dim Back_Colors_Last As Color = Color.Khaki
            Dim Secant_Empty As Color = Color.DarkGray

            If OptDrawBlackWhite = True Then
                Colors_Last = Color.White
                Back_Colors_Last = Color.White
                Secant_Empty = Color.White
            End If

            Dim ACB As New SolidBrush(Colors_Last)
            Dim BCB As New SolidBrush(Color.DarkOrange)
            Dim CCP As New Pen(Color.Black)
            Dim PATH As New Drawing2D.GraphicsPath
            ' MyConvDx turns beam dimensions into length units: 1/12 for inches to feet, or the
            ' project's ConvDX for other systems.
            Dim MyConvDx As Double = 1 / 12
            If P3.GeneralInfo.UnitSystem >= 2 Then MyConvDx = P3.GeneralInfo.ConvDX

            Select Case MyW.WallType

                Case 0
                    ' Class 33 is a plain orange circle and class 42 an orange square, each W
                    ' wide; neither draws a beam.
                    If MyW.WallTypeClassIndex = 33 Then

                        j = CInt(x1 - MyW.W * 0.5 * SCLP)
                        k = CInt(y1 - MyW.W * 0.5 * SCLP)
                        N = CInt(MyW.W * SCLP)
                        g.FillEllipse(BCB, j, k, N, N)
                        g.DrawEllipse(CCP, j, k, N, N)
                        Exit Select

                    ElseIf MyW.WallTypeClassIndex = 42 Then

                        j = CInt(x1 - MyW.W * 0.5 * SCLP)
                        k = CInt(y1 - MyW.W * 0.5 * SCLP)
                        N = CInt(MyW.W * SCLP)
                        g.FillRectangle(BCB, j, k, N, N)
                        g.DrawRectangle(CCP, j, k, N, N)
                        Exit Select

                    Else
                        If MyW.UseReinforcement = False Then './/solo si tiene beam
                            'HELICOIDALS
                            If Math.Round(MyW.W, 2) > Math.Round(MyW.Beam.D * MyConvDx, 2) Then './/solo hay plain concrete si tiene barrenos diam > b del beam
                                ' The drilled hole is drawn only when its width, rounded to 2
                                ' decimals, exceeds the beam depth in length units; a 12 in beam
                                ' converts to 1.0, so W = 2 draws the circle and W = 1.0 does not.
                                j = CInt(x1 - MyW.W * 0.5 * SCLP)
                                k = CInt(y1 - MyW.W * 0.5 * SCLP)
                                N = CInt(MyW.W * SCLP)
                                g.FillEllipse(ACB, j, k, N, N)
                                g.DrawEllipse(CCP, j, k, N, N)
                            End If


                            'STEEL I
                            If MyW.FillWConcrete = False Then
                                ' An unfilled beam is drawn over the background colour, a
                                ' concrete-filled one over the concrete colour.
                                Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Back_Colors_Last, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                            Else
                                Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Colors_Last, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                            End If
                        End If

                    End If
                    ' Piles with a steel beam are finished; only reinforced piles continue to the
                    ' concrete section below.
                    If MyW.UseReinforcement = False Then Exit Select

                    j = CInt(x1 - MyW.W * 0.5 * SCLP)
                    k = CInt(y1 - MyW.W * 0.5 * SCLP)
                    N = CInt(MyW.W * SCLP)



                    ' Errors while building or drawing the detailed concrete section are ignored,
                    ' leaving only what was drawn so far.
                    Try
                        If MyW.UsePlainConcrete = False Then
                            Dim B1 As New ConcreteDetailedSection
                            B1.SetFromConcreteSection(MyW.Diaphragm(0), 0.0#, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
                            Dim GPATH As New Drawing2D.GraphicsPath
                            ' The detailed section is rotated by pi/2 less the wall angle in
                            ' radians, so its axis follows the wall line.
                            B1.DrawRotatedPlanFullAtPoint(g, x1, y1, SCLP, P3.GeneralInfo.ConvDX, Math.PI / 2.0# - THETA * Math.PI / 180.0#, SCL, MyW.Diaphragm(0))
                        Else
                            g.FillEllipse(ACB, j, k, N, N)
                            g.DrawEllipse(CCP, j, k, N, N)
                        End If
                    Catch ex As Exception

                    End Try

                Case 1, 11 'Sheet pile
                    ' Sheet piles get the empty-secant colour and the inner ground colour from
                    ' DrawPlan_Ground, plus the caller's alternating UpperSection flag.
                    Draw_SheetPileSection(g, MyW.Sheet, SCL, x1, y1, UpperSection, Secant_Empty, FcolorIn, THETA)

                Case 2
                    'BxD
                    Dim Dvr As Double = MyW.W
                    ' A secondary secant pile uses its own diameter when the wall defines a
                    ' different empty-pile size.
                    If UpperSection = False Then
                        If MyW.Secant_EmptyPile_Different Then
                            Dvr = MyW.Secant_EmptyPile_Size
                        End If
                    End If

                    j = CInt(x1 - Dvr * 0.5 * SCLP)
                    k = CInt(y1 - Dvr * 0.5 * SCLP)
                    N = CInt(Dvr * SCLP)
                    g.FillEllipse(ACB, j, k, N, N)
                    g.DrawEllipse(CCP, j, k, N, N)

                    ' Only full piles carry a beam or primary reinforcement; secondary piles stay
                    ' plain unless reinforced below.
                    If UpperSection = True Then
                        If MyW.UseReinforcement = False And MyW.UsePlainConcrete = False Then
                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Colors_Last, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                        Else
                            Try
                                If MyW.UsePlainConcrete = False Then
                                    If MyW.Diaphragm(0).UseUserRebars = False Then
                                        Draw_CIRCOLreinf(g, x1, y1, MyW.Diaphragm(0), MyConvDx, SCLP, SCL)
                                    Else
                                        Dim B1 As New ConcreteDetailedSection
                                        B1.SetFromConcreteSection(MyW.Diaphragm(0), 0.0#, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

                                        B1.DrawPositionedRebarsRotated(g, B1.MyRB, False, x1, y1, SCLP, SCL, -THETA * Math.PI / 180.0# + Math.PI / 2.0#, System.Drawing.Color.Black, P3.GeneralInfo)

                                        B1.DrawPositionedSteelBeamsRotated(g, MyW.Diaphragm(0), MyW.Diaphragm(0).SteelBMS, False, x1, y1, SCLP, SCL, THETA, P3.GeneralInfo)
                                    End If

                                End If

                            Catch ex As Exception
                            End Try

                        End If

                    Else
                        ' A reinforced secondary pile draws its own section: circular rebar when
                        ' no custom layout is set, otherwise the positioned bars and steel shapes.
                        If MyW.HasReinforcedSecondaryPile = True Then './/si la seccion inferior tiene imposts sin refuerzo, se dibujan muñones de pilas inferiores
                            If MyW.SecondaryPile.UseUserRebars = False Then
                                Draw_CIRCOLreinf(g, x1, y1, MyW.SecondaryPile, MyConvDx, SCLP, SCL)
                            Else


                                Dim B1 As New ConcreteDetailedSection
                                B1.SetFromConcreteSection(MyW.SecondaryPile, 0.0#, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
                                B1.DrawPositionedRebarsRotated(g, B1.MyRB, False, x1, y1, SCLP, SCL, -THETA * Math.PI / 180.0# + Math.PI / 2.0#, System.Drawing.Color.Black, P3.GeneralInfo)

                                B1.DrawPositionedSteelBeamsRotated(g, MyW.SecondaryPile, MyW.SecondaryPile.SteelBMS, False, x1, y1, SCLP, SCL, THETA, P3.GeneralInfo)

                            End If
                        End If

                    End If


                Case 3

                    ' The circle diameter is W, or the filler size for a filler pile when a
                    ' different size is set.
                    LT = MyW.W
                    If MyW.HasFillerPile Then
                        If UpperSection = False Then
                            If MyW.Secant_EmptyPile_Different Then
                                LT = MyW.Secant_EmptyPile_Size
                            End If
                        End If

                    End If

                    N = CInt(LT * SCLP)
                    j = CInt(x1 - LT * 0.5 * SCLP)
                    k = CInt(y1 - LT * 0.5 * SCLP)
                    N = CInt(LT * SCLP)
                    g.FillEllipse(ACB, j, k, N, N)
                    g.DrawEllipse(CCP, j, k, N, N)

                    ' A filler pile is drawn as a plain circle only, so the sub returns before any
                    ' beam or rebar.
                    If MyW.HasFillerPile = True Then
                        If UpperSection = False Then
                            Exit Sub
                        End If

                    End If
                    ' Main piles show a steel beam unless reinforced, in which case circular or
                    ' custom rebar layouts are drawn, ignoring drawing errors.
                    If MyW.UseReinforcement = False Then './/solo si tiene beam
                        Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Colors_Last, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                    Else

                        Try
                            If MyW.UsePlainConcrete = False Then
                                If MyW.Diaphragm(0).UseUserRebars = False Then
                                    Draw_CIRCOLreinf(g, x1, y1, MyW.Diaphragm(0), MyConvDx, SCLP, SCL)
                                Else
                                    Dim B1 As New ConcreteDetailedSection
                                    B1.SetFromConcreteSection(MyW.Diaphragm(0), 0.0#, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
                                    B1.DrawPositionedRebarsRotated(g, B1.MyRB, False, x1, y1, SCLP, SCL, -THETA * Math.PI / 180.0# + Math.PI / 2.0#, System.Drawing.Color.Black, P3.GeneralInfo)

                                    B1.DrawPositionedSteelBeamsRotated(g, MyW.Diaphragm(0), MyW.Diaphragm(0).SteelBMS, False, x1, y1, SCLP, SCL, THETA, P3.GeneralInfo)

                                End If
                            End If

                        Catch ex As Exception

                        End Try

                    End If
                Case 4
                    ' Slab-type walls pick flat, T or reversed-T slab drawings by class index,
                    ' with the angle negated.
                    Select Case MyW.WallTypeClassIndex
                        Case 20
                            Draw_SlabSection(g, MyW.Diaphragm(0), -THETA, x1, y1, SCL, Colors_Last, P3.GeneralInfo)

                        Case 29
                            Draw_TSlabSection(g, MyW.Diaphragm(0), -THETA, x1, y1, SCL, Colors_Last, P3.GeneralInfo)

                        Case 30
                            Draw_TSlabSectionReversed(g, MyW.Diaphragm(0), -THETA, x1, y1, SCL, Colors_Last, P3.GeneralInfo)

                    End Select

                Case 5
                    ' Builds a W by S rectangle around the origin, then shifts it by -S/2 along
                    ' the wall so it spans -S to 0; with S = 2 the edges move from -1 and 1 to -2
                    ' and 0.
                    C1(0) = -MyW.W * 0.5
                    C1(1) = MyW.W * 0.5
                    C1(2) = C1(1)
                    C1(3) = C1(0)

                    C2(0) = -MyW.S * 0.5
                    C2(1) = C2(0)
                    C2(2) = MyW.S * 0.5
                    C2(3) = C2(2)
                    For i = 0 To 3
                        C2(i) += -MyW.S * 0.5
                    Next

                    ' The corners are rotated about the section centre by the wall angle in
                    ' radians; an unangled wall skips this.
                    If THETA <> 0 Then
                        ZTHETA = THETA * Math.PI / 180.0#
                        Rotate_CoordinatesMult(C1, C2, 0.0#, 0.0#, ZTHETA)
                    End If

                    ' Screen y subtracts the model offset because y grows downward on screen; the
                    ' corners are scaled by SCLP since W and S are length units.
                    Xp(0) = CInt(x1 + C1(0) * SCLP)
                    Yp(0) = CInt(y1 - C2(0) * SCLP)
                    For i = 1 To 3
                        Xp(i) = CInt(x1 + C1(i) * SCLP)
                        Yp(i) = CInt(y1 - C2(i) * SCLP)
                        PATH.AddLine(Xp(i - 1), Yp(i - 1), Xp(i), Yp(i))
                    Next
                    ' The path holds three edges; FillPath closes the figure from the last corner
                    ' back to the first.
                    g.FillPath(ACB, PATH)

                    ' The steel beam is drawn over the rectangle with an empty fill so the
                    ' rectangle's colour shows through.
                    Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)

                Case 6
                    ' Custom sections receive SCLP as their scale because the user beam thickness
                    ' and spacing are length units.
                    Draw_CustomSection(g, MyW, THETA, x1, y1, SCLP, Color.LightCoral, P3.GeneralInfo)

                Case 8
                    Dim SO, Xa, Ya, Xb, Yb As Double
                    ' Beam type 0 takes the channel layout and type 1 an H-beam layout, with two
                    ' sheet piles hung beside the beam.
                    If MyW.Beam.Type = 0 Then
                        If MyW.UseDoubleChannel = False Then
                            'CHANNEL
                            SO = (MyW.S - (2 * MyW.Sheet.b + MyW.Beam.bf) * P3.GeneralInfo.ConvDX) / P3.GeneralInfo.ConvDX
                            ' SO is the free gap in small units between the spacing S and two
                            ' sheet widths plus the flange width, clamped at zero; S = 6 ft with
                            ' 24 in sheets, a 10 in flange and 1/12 conversion gives 14 in.
                            SO = Math.Max(SO, 0)
                            ' The first sheet is set back from the beam centre so that its centre
                            ' lies half a sheet depth inside the beam's half depth; the second
                            ' sheet sits one sheet width further along the wall.
                            Xa = x1 - (MyW.Beam.D / 2.0# - MyW.Sheet.h / 2.0#) * SCL
                            Ya = y1 - (MyW.Beam.bf * SCL / 2.0# + SO * SCL / 2.0#)
                            Yb = Ya - MyW.Sheet.b * SCL
                            Xb = Xa
                            ' Both sheet anchors rotate about the beam centre by the negated angle
                            ' in radians, matching the screen's downward y.
                            ZTHETA = -THETA * Math.PI / 180.0#
                            Rotate_Coordinates(Xa, Ya, x1, y1, ZTHETA)
                            Rotate_Coordinates(Xb, Yb, x1, y1, ZTHETA)
                        Else
                            'CHANNEL
                            SO = (MyW.S - (2 * MyW.Sheet.b * 2 + MyW.Beam.bf) * P3.GeneralInfo.ConvDX) / P3.GeneralInfo.ConvDX
                            ' A double channel uses the full flange width and twice the sheet
                            ' width in the gap, since channels sit on both sides.
                            SO = Math.Max(SO, 0)
                            Xa = x1 - (MyW.Beam.D / 2.0# - MyW.Sheet.h / 2.0#) * SCL
                            Ya = y1 - (MyW.Beam.bf * SCL + SO * SCL / 2.0#)
                            Yb = Ya - MyW.Sheet.b * SCL
                            Xb = Xa
                            ZTHETA = -THETA * Math.PI / 180.0#
                            Rotate_Coordinates(Xa, Ya, x1, y1, ZTHETA)
                            Rotate_Coordinates(Xb, Yb, x1, y1, ZTHETA)
                        End If

                        ' The two sheets get opposite UpperSection flags so that adjacent sheets
                        ' are drawn as a pair.
                        Draw_SheetPileSection(g, MyW.Sheet, SCL, Xa, Ya, True, Colors_Last, Color.Empty, THETA)
                        Draw_SheetPileSection(g, MyW.Sheet, SCL, Xb, Yb, False, Colors_Last, Color.Empty, THETA)

                    ElseIf MyW.Beam.Type = 1 Then
                        ' For H beams the beam depth D takes the place of the flange width in the
                        ' gap and offset formulas.
                        SO = (MyW.S - (2 * MyW.Sheet.b + MyW.Beam.D) * P3.GeneralInfo.ConvDX) / P3.GeneralInfo.ConvDX
                        SO = Math.Max(SO, 0)
                        Xa = x1 - MyW.Sheet.h * SCL / 2.0#
                        Ya = y1 - (MyW.Beam.D * SCL / 2.0# + SO * SCL / 2.0#)
                        Yb = Ya - MyW.Sheet.b * SCL
                        Xb = Xa
                        ZTHETA = -THETA * Math.PI / 180.0#
                        Rotate_Coordinates(Xa, Ya, x1, y1, ZTHETA)
                        Rotate_Coordinates(Xb, Yb, x1, y1, ZTHETA)

                        Draw_SheetPileSection(g, MyW.Sheet, SCL, Xa, Ya, False, Colors_Last, Color.Empty, THETA)
                        Draw_SheetPileSection(g, MyW.Sheet, SCL, Xb, Yb, True, Colors_Last, Color.Empty, THETA)

                    End If

                    ' Beam type 0 draws either one channel at the centre or two channels at plus
                    ' and minus half a flange width, rotated with the same angle as the sheets.
                    If MyW.Beam.Type = 0 Then
                        If MyW.UseDoubleChannel = False Then
                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                        Else
                            Dim Xc1 As Double = x1
                            Dim Yc1 As Double
                            Dim Xc2 As Double = x1
                            Yc1 = y1 - MyW.Beam.bf / 2.0# * SCL
                            Dim Yc2 As Double = y1 + MyW.Beam.bf / 2.0# * SCL

                            Rotate_Coordinates(Xc1, Yc1, x1, y1, ZTHETA)
                            Rotate_Coordinates(Xc2, Yc2, x1, y1, ZTHETA)

                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, Xc1, Yc1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)

                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, Xc2, Yc2, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                        End If


                    ElseIf MyW.Beam.Type = 1 Then
                        ' Class 46 also draws a detailed concrete section behind the H beam before
                        ' the beam outline.
                        If MyW.WallTypeClassIndex <> 46 Then
                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Khaki, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                        Else
                            Dim B1 As New ConcreteDetailedSection
                            B1.SetFromConcreteSection(MyW.Diaphragm(0), 0.0#, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
                            Dim GPATH As New Drawing2D.GraphicsPath
                            B1.DrawRotatedPlanFullAtPoint(g, x1, y1, SCLP, P3.GeneralInfo.ConvDX, Math.PI / 2.0# - THETA * Math.PI / 180.0#, SCL, MyW.Diaphragm(0))

                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)

                        End If
                    End If

                Case 9 'box sheet pile
                    ' Box sheet piles draw themselves at the pixel centre with the wall angle and
                    ' small-unit scale.
                    MyW.MyBoxSheet.Draw(g, x1, y1, Secant_Empty, FcolorIn, THETA, SCL)

                Case 10 'Beam
                    ' Beam walls use the same shifted and rotated rectangle as type 5, filled
                    ' saddle brown for class 48 and orange otherwise, with a black outline.
                    C1(0) = -MyW.W * 0.5
                    C1(1) = MyW.W * 0.5
                    C1(2) = C1(1)
                    C1(3) = C1(0)

                    C2(0) = -MyW.S * 0.5
                    C2(1) = C2(0)
                    C2(2) = MyW.S * 0.5
                    C2(3) = C2(2)
                    For i = 0 To 3
                        C2(i) += -MyW.S * 0.5
                    Next

                    If THETA <> 0 Then
                        ZTHETA = THETA * Math.PI / 180.0#
                        Rotate_CoordinatesMult(C1, C2, 0.0#, 0.0#, ZTHETA)
                    End If

                    Xp(0) = CInt(x1 + C1(0) * SCLP)
                    Yp(0) = CInt(y1 - C2(0) * SCLP)
                    For i = 1 To 3
                        Xp(i) = CInt(x1 + C1(i) * SCLP)
                        Yp(i) = CInt(y1 - C2(i) * SCLP)
                        PATH.AddLine(Xp(i - 1), Yp(i - 1), Xp(i), Yp(i))
                    Next

                    If MyW.WallTypeClassIndex = 48 Then
                        g.FillPath(Brushes.SaddleBrown, PATH)

                    Else
                        g.FillPath(BCB, PATH)
                    End If
                    g.DrawPath(CCP, PATH)
                ' Types 7 and 12 draw nothing in plan.
                Case 7
                Case 12
            End Select

        End Sub
        ''' <summary>
        ''' Draws one lagging board as a hatched rectangle. Its front edge runs through Xc1, it is T
        ''' thick toward smaller x and L long centred on Yc1, and it is rotated by THETA degrees
        ''' about its own centre. All inputs are length units and SCLP gives pixels per unit.
        ''' </summary>
        Public Shared Sub DrawPlan_TimberLagging(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef T As Double, ByRef Xc1 As Double, ByRef Yc1 As Double, ByRef L As Double, ByRef THETA As Double, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Fcolor As Color, ByRef SCLP As Double, ByRef BackCol As Color)
            Dim B As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Fcolor, BackCol)
            Dim P As New Pen(Color.Black)
            Dim i As Integer
            Dim ZTHETA As Double
            Dim PATH As New Drawing2D.GraphicsPath
            Dim XC(3), YC(3) As Integer
            Dim Xa(3), Ya(3) As Double

            ' Corners go front bottom, front top, back top, back bottom, so the four edges below
            ' trace the outline in order.
            Xa(0) = Xc1
            Xa(1) = Xa(0)
            Xa(2) = Xc1 - T
            Xa(3) = Xa(2)

            Ya(0) = Yc1 - L / 2.0#
            Ya(3) = Ya(0)
            Ya(1) = Yc1 + L / 2.0#
            Ya(2) = Ya(1)
            Dim XO, YO As Double
            ' The rotation centre is the board's centre, half a thickness behind the front edge.
            XO = Xc1 - T / 2.0#
            YO = Yc1

            If THETA <> 0.0# Then
                ZTHETA = THETA * Math.PI / 180.0#
                Rotate_CoordinatesMult(Xa, Ya, XO, YO, ZTHETA)
            End If

            ' Model corners become pixels with the shared rule: x from Xmin rightward, y from Ymax
            ' downward.
            For i = 0 To 3
                XC(i) = CInt(MyXo + (Xa(i) - MyG.Xmin) * SCLP)
                YC(i) = CInt(MyYo + (MyG.Ymax - Ya(i)) * SCLP)
            Next
            PATH.AddLine(XC(0), YC(0), XC(1), YC(1))
            PATH.AddLine(XC(1), YC(1), XC(2), YC(2))
            PATH.AddLine(XC(2), YC(2), XC(3), YC(3))
            PATH.AddLine(XC(3), YC(3), XC(0), YC(0))
            g.FillPath(B, PATH)
            g.DrawPath(P, PATH)
        End Sub
        ''' <summary>
        ''' Draws a concrete lagging board: a plain rectangle like the timber board when ArchAngle
        ''' is 0, otherwise an arched 16-point outline whose chord L subtends twice ArchAngle
        ''' degrees. The board is T thick and rotated by THETA degrees about Xc1, Yc1.
        ''' </summary>
        Public Shared Sub DrawPlan_ConcreteLagging(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef T As Double, ByRef Xc1 As Double, ByRef Yc1 As Double, ByRef L As Double, ByRef THETA As Double, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Fcolor As Color, ByRef SCLP As Double, ByRef ArchAngle As Double)
            Dim B As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedDiamond, Fcolor, Color.LightGray)
            Dim P As New Pen(Color.Black)
            Dim i As Integer
            Dim ZTHETA As Double
            Dim PATH As New Drawing2D.GraphicsPath
            Dim XC(3), YC(3) As Integer
            Dim Xa(3), Ya(3) As Double
            Dim XO, YO As Double
            ' A flat board reuses the timber geometry with a dotted-diamond hatch and returns
            ' early.
            If ArchAngle = 0.0# Then
                ReDim XC(3), YC(3)
                ReDim Xa(3), Ya(3)

                Xa(0) = Xc1
                Xa(1) = Xa(0)
                Xa(2) = Xc1 - T
                Xa(3) = Xa(2)

                Ya(0) = Yc1 - L / 2.0#
                Ya(3) = Ya(0)
                Ya(1) = Yc1 + L / 2.0#
                Ya(2) = Ya(1)
                XO = Xc1 - T / 2.0#
                YO = Yc1

                If THETA <> 0.0# Then
                    ZTHETA = THETA * Math.PI / 180.0#
                    Rotate_CoordinatesMult(Xa, Ya, XO, YO, ZTHETA)
                End If

                For i = 0 To 3
                    XC(i) = CInt(MyXo + (Xa(i) - MyG.Xmin) * SCLP)
                    YC(i) = CInt(MyYo + (MyG.Ymax - Ya(i)) * SCLP)
                Next
                PATH.AddLine(XC(0), YC(0), XC(1), YC(1))
                PATH.AddLine(XC(1), YC(1), XC(2), YC(2))
                PATH.AddLine(XC(2), YC(2), XC(3), YC(3))
                PATH.AddLine(XC(3), YC(3), XC(0), YC(0))
                g.FillPath(B, PATH)
                g.DrawPath(P, PATH)
                Exit Sub
            End If

            ' Points 0 to 7 trace the inner arc and 8 to 15 the outer arc, 8 points each.
            ReDim XC(15), YC(15)
            ReDim Xa(15), Ya(15)
            Dim XAC, YAC, LAC, DE, THETA2 As Double

            ZTHETA = ArchAngle * Math.PI / 180.0#

            ' The arc ends lie on the front edge at Yc1 plus or minus L / 2; the back ends are set
            ' T / cos(angle) further back so the thickness is measured across the arc at its ends.
            Xa(0) = Xc1
            Xa(7) = Xa(0)
            Xa(8) = Xc1 - T / Math.Cos(ZTHETA)
            Xa(15) = Xa(8)

            Ya(0) = Yc1 - L / 2.0#
            Ya(7) = Yc1 + L / 2.0#
            Ya(8) = Ya(7)
            Ya(15) = Ya(0)


            ' LAC is the arc radius for half-chord L / 2 and half-angle alpha; alpha = 30 degrees
            ' gives LAC = L, and the centre XAC sits LAC cos(alpha) in front of the chord.
            LAC = 0.5 * L / Math.Sin(ZTHETA)
            XAC = Xa(0) + LAC * Math.Cos(ZTHETA)
            YAC = Yc1
            ' Six interior points split the arc into 7 equal steps of 2 alpha / 7 between the end
            ' points.
            DE = 2.0# * ZTHETA / 7.0#
            For i = 1 To 6
                THETA2 = -ZTHETA + i * DE
                Xa(i) = XAC - LAC * Math.Cos(THETA2)
                Ya(i) = YAC + LAC * Math.Sin(THETA2)

                ' The outer arc uses radius LAC + T with the sine term negated, so its points run
                ' from the top end back down to the bottom; the outline then goes up the inner arc
                ' and down the outer arc without crossing itself.
                Xa(i + 8) = XAC - (LAC + T) * Math.Cos(THETA2)
                Ya(i + 8) = YAC - (LAC + T) * Math.Sin(THETA2)

            Next

            ' Unlike the flat board, the arched board rotates about the front-edge centre.
            XO = Xc1
            YO = Yc1

            If THETA <> 0.0# Then
                ZTHETA = THETA * Math.PI / 180.0#
                Rotate_CoordinatesMult(Xa, Ya, XO, YO, ZTHETA)
            End If

            For i = 0 To Xa.GetUpperBound(0)
                XC(i) = CInt(MyXo + (Xa(i) - MyG.Xmin) * SCLP)
                YC(i) = CInt(MyYo + (MyG.Ymax - Ya(i)) * SCLP)
            Next


            For i = 1 To Xa.GetUpperBound(0)
                PATH.AddLine(XC(i - 1), YC(i - 1), XC(i), YC(i))
            Next

            ' The closing edge joins point 15 back to point 0 so the filled shape is closed.
            PATH.AddLine(XC(Xa.GetUpperBound(0)), YC(Xa.GetUpperBound(0)), XC(0), YC(0))
            g.FillPath(B, PATH)
            g.DrawPath(P, PATH)
        End Sub
        ''' <summary>
        ''' Draws a custom wall section as a filled rectangle, the first user beam's thickness t
        ''' across the wall by the spacing S along it. It is centred on pixel Xo, Yo and rotated by
        ''' THETA degrees; SCL here is pixels per length unit.
        ''' </summary>
        Public Shared Sub Draw_CustomSection(ByRef g As Graphics, ByRef S As Wall, ByRef THETA As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef Fcolor As Color, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim FiP As Integer
            Dim X(3), Y(3) As Integer
            Dim i As Integer

            Dim A5 As New SolidBrush(Fcolor)
            Dim C5 As New Pen(Color.Black)
            Dim PATH As New Drawing2D.GraphicsPath
            Dim PL As Double = 12.0#
            If MyI.UnitSystem >= 2 Then
                PL = MyI.ConvLD
            End If
            Dim TSaver As Double = SCL / PL
            Dim C2(3), C1(3) As Double
            ' Corners go in order around the rectangle so that the loop below and the closing edge
            ' outline it.
            C1(0) = -0.5 * S.UserBeams(0).t
            C1(1) = 0.5 * S.UserBeams(0).t
            C1(2) = C1(1)
            C1(3) = C1(0)

            C2(0) = -0.5 * S.S
            C2(1) = C2(0)
            C2(2) = 0.5 * S.S
            C2(3) = C2(2)

            ' The rotation is about the section centre, the model origin of these corner offsets.
            If THETA <> 0 Then
                Dim ZTHETA As Double = THETA * Math.PI / 180.0#
                Dim XR0 As Double = 0.0#
                Dim YR0 As Double = 0.0#
                Rotate_CoordinatesMult(C1, C2, XR0, YR0, ZTHETA)

            End If

            FiP = 0
            ' i is still 0 here, so the first corner is stored in slot 0 and becomes the start of
            ' the outline.
            X(i) = CInt(Xo + C1(FiP) * SCL)
            Y(i) = CInt(Yo - C2(FiP) * SCL)

            Dim WPX As Integer = CInt(S.W * SCL)
            Dim WPY As Integer = CInt(S.S * SCL)
            Dim Xant As Integer = X(i)
            Dim Yant As Integer = Y(i)
            ' Adds an edge from each corner to the next; the edge after the loop closes the
            ' rectangle.
            For FiP = 1 To 3
                X(FiP) = CInt(Xo + C1(FiP) * SCL)
                Y(FiP) = CInt(Yo - C2(FiP) * SCL)
                PATH.AddLine(Xant, Yant, X(FiP), Y(FiP))
                Xant = X(FiP)
                Yant = Y(FiP)
            Next
            PATH.AddLine(Xant, Yant, X(0), Y(0))
            g.FillPath(A5, PATH)
            g.DrawPath(C5, PATH)

        End Sub
        ''' <summary>
        ''' Draws a strip surcharge as a hatched band parallel to the main wall, with its name and
        ''' its start and end intensities for stage MyN. The band edges lie at the surcharge's two x
        ''' offsets from the main wall and are rotated with the wall by THETArad, then extended to
        ''' the edges of the view.
        ''' </summary>
        Public Shared Sub DrawPlan_StripSurcharge(ByRef g As Graphics, ByRef S As Surcharge, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As DesignSection)
            Dim AB As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.OrangeRed, Color.Khaki)
            Dim AC As New Pen(Color.Red)
            Dim i As Integer
            Dim X(3), Y(3) As Double
            Dim XP(3), YP(3) As Integer
            Dim S1 As String
            Dim F1 As New Drawing.Font("Verdana", 10, FontStyle.Bold)
            Dim B1 As New SolidBrush(Color.Black)

            ' A surcharge inactive at stage MyN is drawn in grey, with its labels in a pale
            ' colour.
            If S.IsActive(MyN) = False Then
                AB.Dispose()
                AB = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.LightGray, Color.Khaki)
                B1.Color = Color.Black
                AC.Color = Color.LightGray
                B1.Color = Color.BlanchedAlmond

            End If

            ' THETA here holds the tangent of the wall angle, the rate of change between x and y
            ' along a band edge, not an angle.
            Dim THETA = Math.Tan(DS.AngleFromY * Math.PI / 180.0#)


            Dim XC1, XC2 As Double
            ' Both edges start at the main wall's Y and are rotated about the main wall's
            ' position, so the band follows the wall angle.
            XC1 = S.x(0)
            Dim Y1 As Double = DS.Staging(0).MyWall.Y
            Dim Y2 As Double = DS.Staging(0).MyWall.Y
            XC2 = S.x(1)
            Rotate_Coordinates(XC1, Y1, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, THETArad)
            Rotate_Coordinates(XC2, Y2, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, THETArad)

            ' When the wall is almost perpendicular to the y axis (cosine under 0.1) the band
            ' edges are extended to the view's left and right edges by dividing by the slope.
            ' Otherwise they are extended to the top and bottom edges, which avoids dividing by a
            ' tangent near zero.
            If Math.Abs(Math.Cos(THETArad)) < 0.1 Then
                X(0) = MyG.Xmin
                X(1) = MyG.Xmax
                X(2) = MyG.Xmax
                X(3) = MyG.Xmin

                Y(0) = Y1 - (MyG.Xmin - XC1) / THETA
                Y(1) = Y1 - (MyG.Xmax - XC1) / THETA
                Y(2) = Y2 - (MyG.Xmax - XC2) / THETA
                Y(3) = Y2 - (MyG.Xmin - XC2) / THETA

            Else
                ' Each edge's x at the view's top and bottom shifts by the y distance times the
                ' tangent; at 10 degrees (tangent 0.176) and 30 units below Y1, the bottom corner
                ' lies 5.3 units right of XC1.
                X(0) = XC1 - (MyG.Ymin - Y1) * THETA
                X(1) = XC2 - (MyG.Ymin - Y2) * THETA
                X(2) = XC2 - (MyG.Ymax - Y2) * THETA
                X(3) = XC1 - (MyG.Ymax - Y1) * THETA

                Y(0) = MyG.Ymin
                Y(1) = MyG.Ymin
                Y(2) = MyG.Ymax
                Y(3) = MyG.Ymax

            End If

            ' The band is skipped, releasing its drawing objects, when both bottom corners lie on
            ' the same side outside the view.
            If (X(0) <= MyG.Xmin And X(1) <= MyG.Xmin) Or (X(0) >= MyG.Xmax And X(1) >= MyG.Xmax) Then
                AB.Dispose()
                AC.Dispose()
                F1.Dispose()
                B1.Dispose()
                Exit Sub
            End If

            Dim PATH As New Drawing2D.GraphicsPath

            ' Corners are converted with the graph's own ScaleX and ScaleY rather than a passed-in
            ' scale.
            For i = 0 To 3
                XP(i) = CInt(MyXo + (X(i) - MyG.Xmin) * MyG.ScaleX)
                YP(i) = CInt(MyYo + (MyG.Ymax - Y(i)) * MyG.ScaleY)
            Next

            PATH.AddLine(XP(0), YP(0), XP(1), YP(1))
            PATH.AddLine(XP(1), YP(1), XP(2), YP(2))
            PATH.AddLine(XP(2), YP(2), XP(3), YP(3))
            PATH.AddLine(XP(3), YP(3), XP(0), YP(0))

            g.FillPath(AB, PATH)
            g.DrawPath(AC, PATH)
            S1 = "Surcharge"

            ' The name is centred 40 px left of the midpoint of the two top corners, 15 px below
            ' them; the two intensities are placed 40 px below corners 3 and 2.
            Dim Text1 As Integer = CInt(0.5 * (XP(2) + XP(3)) - 40.0#)
            g.DrawString(S1, F1, B1, Text1, YP(2) + 15)

            S1 = Math.Round(S.Qz(0, MyN), 2) & " " & MyI.UnitS
            g.DrawString(S1, F1, B1, XP(3) - 20, YP(3) + 40)

            S1 = Math.Round(S.Qz(1, MyN), 2) & " " & MyI.UnitS

            g.DrawString(S1, F1, B1, XP(2) - 20, YP(2) + 40)
            AB.Dispose()
            AC.Dispose()
            F1.Dispose()
            B1.Dispose()

        End Sub
        ''' <summary>
        ''' Draws a line load as a narrow hatched band 0.1 length units wide, centred on the load's
        ''' x offset from the main wall and rotated with the wall. It uses the same corner
        ''' construction and colours as the strip surcharge, and its label shows the stage intensity
        ''' per unit length.
        ''' </summary>
        Public Shared Sub DrawPlan_LineLoad(ByRef g As Graphics, ByRef S As LineLoad, ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As DesignSection)
            Dim AB As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.OrangeRed, Color.Khaki)
            Dim AC As New Pen(Color.Red)
            Dim i As Integer
            Dim X(3), Y(3) As Double
            Dim XP(3), YP(3) As Integer
            Dim S1 As String
            Dim F1 As New Drawing.Font("Verdana", 10, FontStyle.Bold)
            Dim B1 As New SolidBrush(Color.Black)

            If S.IsActive(MyN) = False Then
                AB.Dispose()
                AB = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.LightGray, Color.Khaki)
                B1.Color = Color.Black
                AC.Color = Color.LightGray
                B1.Color = Color.BlanchedAlmond

            End If

            Dim THETA = Math.Tan(DS.AngleFromY * Math.PI / 180.0#)


            Dim XC1, XC2 As Double
            ' Band edges 0.05 units either side of the load; S.X = 10 gives edges at 9.95 and
            ' 10.05 before rotation.
            XC1 = S.X - 0.05
            Dim Y1 As Double = DS.Staging(0).MyWall.Y
            Dim Y2 As Double = DS.Staging(0).MyWall.Y
            XC2 = S.X + 0.05
            Rotate_Coordinates(XC1, Y1, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, THETArad)
            Rotate_Coordinates(XC2, Y2, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, THETArad)

            ' Corners are built as for the strip surcharge, but there is no check for a band lying
            ' fully outside the view, so it is always filled.
            If Math.Abs(Math.Cos(THETArad)) < 0.1 Then
                X(0) = MyG.Xmin
                X(1) = MyG.Xmax
                X(2) = MyG.Xmax
                X(3) = MyG.Xmin

                Y(0) = Y1 - (MyG.Xmin - XC1) / THETA
                Y(1) = Y1 - (MyG.Xmax - XC1) / THETA
                Y(2) = Y2 - (MyG.Xmax - XC2) / THETA
                Y(3) = Y2 - (MyG.Xmin - XC2) / THETA

            Else
                X(0) = XC1 - (MyG.Ymin - Y1) * THETA
                X(1) = XC2 - (MyG.Ymin - Y2) * THETA
                X(2) = XC2 - (MyG.Ymax - Y2) * THETA
                X(3) = XC1 - (MyG.Ymax - Y1) * THETA

                Y(0) = MyG.Ymin
                Y(1) = MyG.Ymin
                Y(2) = MyG.Ymax
                Y(3) = MyG.Ymax

            End If

            Dim PATH As New Drawing2D.GraphicsPath
            For i = 0 To 3
                XP(i) = CInt(MyXo + (X(i) - MyG.Xmin) * MyG.ScaleX)
                YP(i) = CInt(MyYo + (MyG.Ymax - Y(i)) * MyG.ScaleY)
            Next

            PATH.AddLine(XP(0), YP(0), XP(1), YP(1))
            PATH.AddLine(XP(1), YP(1), XP(2), YP(2))
            PATH.AddLine(XP(2), YP(2), XP(3), YP(3))
            PATH.AddLine(XP(3), YP(3), XP(0), YP(0))

            g.FillPath(AB, PATH)
            g.DrawPath(AC, PATH)
            S1 = "Line Load"

            Dim Text1 As Integer = CInt(0.5 * (XP(2) + XP(3)) - 40.0#)
            g.DrawString(S1, F1, B1, Text1, YP(2) + 15)

            ' The intensity for stage MyN is labelled in force per length units, 20 px left of and
            ' 20 px above the first two corners.
            S1 = Math.Round(S.Pz(MyN), 2) & " " & MyI.UnitF & "/" & MyI.UnitL
            g.DrawString(S1, F1, B1, XP(1) - 20, YP(0) - 20)
            AB.Dispose()
            AC.Dispose()
            F1.Dispose()
            B1.Dispose()
        End Sub

    End Class
End Module
