' Renders the full project plan onto one Graphics surface, layer by layer from back to front. The
' order is map image, plan images, subway and utility lines, ground model, soil zones, slabs,
' walls, supports, loads, soil statistics, settlement results, nodes, borings, sections,
' dimensions, frame results and axes, so later layers paint over earlier ones. Plan_Scales first
' updates the view in MyG, and those limits drive the visible-item lists kept on P3. When
' optRegenExtents is set those lists are rebuilt, and when OptConsiderZoomExtends is set several
' layers draw only the listed indices instead of whole collections. Most layers sit in empty
' Try/Catch blocks, so a failing layer is skipped and the rest still draw.
Imports System.Drawing.Imaging
Imports System.Xml.Serialization
Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress.Utils.Win
Imports System.Runtime.InteropServices
Imports System.Numerics
Imports GeometryLibNet
Imports Microsoft.Office.Interop

Partial Module MOD_3D_ProjectDraw

    Partial Public Class ProjectPlanDraw


        ''' <summary>
        ''' MyN is handed to nearly every layer and to IsActiveGeneral, so it decides which items
        ''' count as active. MyXo and MyYo are the pixel offsets passed to every draw call. Xc, Yc,
        ''' SCLP, MyWidth and MyHeight feed Plan_Scales before anything view-dependent is computed.
        ''' </summary>
        Public Shared Sub Draw_ProjectPlan(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef DS() As DesignSection, ByRef F As List(Of Footing),
        ByRef B As List(Of Building),
        ByRef MyI As ProjectInformation,
        ByRef MyG As GraphSetting,
        ByRef MyHeight As Integer,
        ByRef MyWidth As Integer,
       ByRef MyXo As Integer,
       ByRef MyYo As Integer,
       ByRef Xc As Double,
       ByRef Yc As Double,
       ByRef SCLP As Double,
       ByVal ShowLoads As Boolean,
       ByVal ShowName As Boolean,
       ByRef MyCurrentLevel As Integer,
       ByRef OptShowAll As Boolean,
       ByRef MyDrawResults() As Boolean,
       ByRef OptDrawBlackWhite As Boolean,
       ByRef OptShowStrutNames As Boolean,
       ByRef OptShowSections As Boolean,
       ByRef SESTPLAN As SoilStatPlanMap, ByRef P3 As Project3D_Deep, ByRef MyFormWidth As Integer, ByRef MyFormHeight As Integer, ByRef OptConsiderZoomExtends As Boolean, ByRef optRegenExtents As Boolean)

            'bring image

            If P3.MapRef.MapSourceType = ENUM_MAP_TYPE.BITMAPMAP Then
                ' The georeferenced map is drawn first so every later layer lies on top of it;
                ' only bitmap map sources are drawn here.
                P3.MapRef.DrawImageWithGeoref(g, MyXo, MyYo, MyG, MyFormWidth, MyFormHeight, P3.GeneralInfo)
            End If


            'bring images
            ProjectPlanImage.DrawImages(PlanImages, g, MyG, 150, MyXo, MyYo)

            ' This single font is shared by the soil-statistic point labels and the axes, and it
            ' is disposed at the very end.
            Dim MyFont As New Font("Verdana", 9)

            'call scale
            Dim LowestLevel As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
            ' The scale is captured before Plan_Scales runs so a change in zoom can be detected
            ' right after it.
            Dim DX As Double = MyG.ScaleX
            ' Plan_Scales recomputes MyG from the centre, scale and size, so it must run before
            ' any visibility list or draw call reads MyG.
            Plan_Scales(MyG, Xc, Yc, SCLP, MyWidth, MyHeight)

            'regen extrude 3D structures

            If OptConsiderZoomExtends And Not optRegenExtents Then
                ' In zoom-extends mode without a full regen, only a change of ScaleX rebuilds the
                ' extruded-structure and strut lists. For example, ScaleX going from 1.0 to 1.2
                ' rebuilds them, while a pan at the same scale keeps the old lists.
                If Not (DX = MyG.ScaleX) Then 'regen extends

                    P3.ExtrudedStructuresVisible = P3.GenerateListOfExtrudedStructuresWithinViewLimits(MyG)
                    P3.Struts3Dvisible = P3.GenerateListOfStruts3DwithinViewLimits(MyN, MyG, LowestLevel)

                End If


            End If

            ' Convension is the unit conversion multiplied by the plan scale; the walls, struts
            ' and wales receive it.
            Dim Convension As Double = MyI.ConvDX * SCLP

            'utility networks
            If optRegenExtents Then
                Try

                    ' Only the visible list for utility networks is refreshed here; nothing in
                    ' this method draws the networks themselves.
                    P3.UtilityNetworksVisible = P3.GenerateUtilityNetworksVisibleItems(MyN, MyG, P3.UtilityNetworks)

                Catch ex As Exception

                End Try
            End If


            'draw subway lines
            Try

                If optRegenExtents Then
                    P3.SubwayLinesVisible = P3.GenerateSubwayLinesNetworkVisibleItems(MyN, MyG, P3.SubwayLines)
                End If

                ' Entries of SubwayLinesVisible are indices into SubwayLines. In zoom mode only
                ' those are drawn; otherwise every subway line is drawn.
                If P3.SubwayLines.Count > 0 Then

                    If OptConsiderZoomExtends Then


                        For Each Ls In P3.SubwayLinesVisible

                            ' Each line gets its own 3-pixel pen in its colour, disposed right
                            ' after that line is drawn.
                            Using myPenx As New Pen(P3.SubwayLines(Ls).MyColor, 3)
                                P3.SubwayLines(Ls).Draw(g, MyG, myPenx, -1, MyXo, MyYo)
                            End Using

                        Next


                    Else

                        For LS = 0 To P3.SubwayLines.Count - 1

                            Using myPenx As New Pen(P3.SubwayLines(LS).MyColor, 3)
                                P3.SubwayLines(LS).Draw(g, MyG, myPenx, -1, MyXo, MyYo)
                            End Using

                        Next

                    End If

                End If

            Catch ex As Exception

            End Try


            'draw utility lines
            Try

                ' Unlike the subway block, this visible list is only rebuilt when at least one
                ' utility line exists.
                If P3.UtilityLines.Count > 0 Then

                    If optRegenExtents Then
                        ' The visible indices come from the same generator used for subways,
                        ' applied here to UtilityLines.
                        P3.UtilityLinesVisible = P3.GenerateSubwayLinesNetworkVisibleItems(MyN, MyG, P3.UtilityLines)
                    End If

                    If OptConsiderZoomExtends Then

                        For Each Ls In P3.UtilityLinesVisible

                            ' Pen width is at least 2 px. A line with DiameterDX > 0 uses
                            ' DiameterDX*ConvDX rounded to an integer: 0.5*10 gives 5 px, while
                            ' 0.1*10 gives 1 and stays at 2.
                            Dim lineWidth As Integer = 2
                            If P3.UtilityLines(Ls).DiameterDX > 0 Then
                                lineWidth = Math.Max(lineWidth, (P3.UtilityLines(Ls).DiameterDX * MyI.ConvDX))
                            End If

                            Using myPenx As New Pen(P3.UtilityLines(Ls).MyColor, lineWidth)
                                myPenx.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                                P3.UtilityLines(Ls).Draw(g, MyG, myPenx, -1, MyXo, MyYo)
                            End Using

                        Next

                    Else
                        For LS = 0 To P3.UtilityLines.Count - 1

                            Dim lineWidth As Integer = 2
                            If P3.UtilityLines(LS).DiameterDX > 0 Then
                                lineWidth = Math.Max(lineWidth, (P3.UtilityLines(LS).DiameterDX * MyI.ConvDX))
                            End If

                            Using myPenx As New Pen(P3.UtilityLines(LS).MyColor, lineWidth)
                                myPenx.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                                P3.UtilityLines(LS).Draw(g, MyG, myPenx, -1, MyXo, MyYo)
                            End Using

                        Next
                    End If

                End If


            Catch ex As Exception

            End Try

            'draw elevation dtm

            Try

                ' The elevation model is drawn beneath the structural layers that follow.
                DrawElevationDTM(g, MyG, MyXo, MyYo, P3)

            Catch ex As Exception

            End Try


            'draw surface model
            Try

                ' Surfaces are skipped entirely in black-and-white mode.
                If OptDrawBlackWhite = False Then
                    DrawPlan_3Dsurfaces(MyN, g, P3.NODES, P3.NODES_VAR, P3.Perimeters3D, P3.Surfaces3D, MyXo, MyYo, MyG, MyI, SCLP)
                End If

            Catch ex As Exception

            End Try

            'draw soil zones

            Try

                ' Soil zones paint over the surfaces and under the slabs.
                DrawSoilZones3D(MyN, g, MyG, MyXo, MyYo, P3)

            Catch ex As Exception

            End Try


            'draw slabs
            Try

                DrawPlan_3DSlabs(g, MyN, P3.Slabs3D, P3.NODES, P3.NODES_VAR, P3.Perimeters3D, P3.Surfaces3D, MyXo, MyYo, MyG, MyI, SCLP, P3)

            Catch ex As Exception

            End Try


            'draw basement walls plan
            Try

                ' Basement walls are drawn in plan before perimeters and retaining walls.
                Call DrawBasementWallsPlan(P3.BasementWalls, g, MyN, MyG, MyXo, MyYo, True)

            Catch ex As Exception

            End Try

            'draw perim 3D
            Try

                ' Perimeters3Dvisible is a flag read from outside this method. The loop starts at
                ' 1, so the perimeter at index 0 is never drawn, and every drawn perimeter uses
                ' red.
                If Perimeters3Dvisible = True Then
                    For i = 1 To P3.Perimeters3D.Count - 1 Step 1
                        MOD_Draw2DPlan.DrawPlan_Perimeter3D(g, P3.Perimeters3D(i), P3.NODES, P3.NODES_VAR, MyG, MyI, MyXo, MyYo, SCLP, Color.Red, 0)
                    Next


                End If


            Catch ex As Exception

            End Try

            'draw walls

            If optRegenExtents Then

                ' The wall visible list is rebuilt only on a full regen; otherwise the previous
                ' list is reused.
                P3.WallPerimetersVisible = P3.GenerateListOfWallPerimetersViewLimits(MyN, MyG)

            End If

            ' MySNo is reused further down as the loop counter for surcharges and footings.
            Dim MySNo As Integer

            Try

                If OptConsiderZoomExtends Then

                    ' In zoom mode the cached indices point into P3.WallPerimeters, while the
                    ' other branch walks the WP parameter instead.
                    For Each wpx In P3.WallPerimetersVisible
                        Dim SX As WallPerimeter = P3.WallPerimeters(wpx)

                        ' Walls not active for MyN are skipped.
                        If SX.IsActiveGeneral(MyN) = True Then
                            MySNo = SX.W_Index
                            ' The wall index is capped at the number of walls in its design
                            ' section. For example, W_Index 5 with 3 walls draws section 3.
                            MySNo = Math.Min(MySNo, DS(SX.DS_Index).GetNumberOfWalls) 'fix bad no import

                            SX.Draw(g, DS(SX.DS_Index).GetWallSection(MySNo, P3), P3.NODES, P3.NODES_VAR, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, Xc, Yc, SCLP, Convension, OptDrawBlackWhite, P3, MyN)

                        End If

                    Next
                Else

                    ' Without zoom extends every wall in WP is drawn, subject to the same activity
                    ' check and index cap.
                    For i3 = 0 To WP.Count - 1
                        Dim SX As WallPerimeter = WP(i3)

                        If WP(i3).IsActiveGeneral(MyN) = True Then
                            MySNo = WP(i3).W_Index
                            MySNo = Math.Min(MySNo, DS(WP(i3).DS_Index).GetNumberOfWalls) 'fix bad no import

                            SX.Draw(g, DS(WP(i3).DS_Index).GetWallSection(MySNo, P3), P3.NODES, P3.NODES_VAR, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, Xc, Yc, SCLP, Convension, OptDrawBlackWhite, P3, MyN)

                        End If

                    Next

                End If

            Catch ex As Exception

            End Try

            'draw struts
            If optRegenExtents Then
                ' DrawPlan_3DStruts receives OptConsiderZoomExtends and chooses between this list
                ' and the full strut set itself.
                P3.Struts3Dvisible = P3.GenerateListOfStruts3DwithinViewLimits(MyN, MyG, LowestLevel)
            End If
            Try

                DrawPlan_3DStruts(g, MyN, P3.Struts3D, P3.NODES, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, SCLP, Convension, P3.WaleSegments, P3.WallPerimeters, P3.Perimeters3D, P3.NODES_VAR, OptShowAll, LowestLevel, MyDrawResults, OptDrawBlackWhite, OptShowStrutNames, OptShowSections, P3, OptConsiderZoomExtends)

            Catch ex As Exception

            End Try


            'draw wales
            If optRegenExtents Then
                ' The wale visible list is refreshed the same way and consumed inside
                ' DrawPlan_Wales.
                P3.WaleSegmentsVisible = P3.GenerateListOfWaleSegments3DwithinViewLimits(MyN, MyG, LowestLevel)
            End If

            Dim ShowAssumptions As Boolean = False

            Try

                ' The outside Show_Assumptions setting is copied into a local that defaults to
                ' False.
                If Show_Assumptions = True Then ShowAssumptions = True


                DrawPlan_Wales(g, MyN, P3.WaleSegments, P3.WaleSections, WP, DS, P3.NODES, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, SCLP, Convension, P3.NODES_VAR, OptShowAll, LowestLevel, OptDrawBlackWhite, ShowAssumptions, OptShowSections, P3, OptConsiderZoomExtends)

            Catch ex As Exception

            End Try

            'DRAW WALER WIZARD
            If ShowDebugStrutGen = True Then
                Try

                    ' The waler-generation overlay is drawn only when ShowDebugStrutGen is set.
                    Call DrawPlan_WalerGenWiz(g, P3, MyG, MyXo, MyYo)

                Catch ex As Exception

                End Try
            End If


            'draw connections
            If optRegenExtents Then
                P3.SteelConnectionsVisible = P3.GenerateListOfSteelConnection3DwithinViewLimits(MyN, MyG, LowestLevel)
            End If

            Try

                ' The two connection layers each have their own Try, so a failure in
                ' waler-to-waler connections does not prevent base-plate welds from drawing.
                DrawPlan_ConnectionsWalerToWaler(g, MyN, P3.SteelConnections, P3.WaleSegments, MyG, MyXo, MyYo, OptShowAll, LowestLevel, OptDrawBlackWhite, P3.Frame3DisCalculated, P3, OptConsiderZoomExtends)

            Catch ex As Exception

            End Try

            Try

                Call DrawPlan_ConnectionsBasePlateWelds(g, MyN, P3.SteelConnections, P3.WaleSegments, MyG, MyXo, MyYo, OptShowAll, LowestLevel, OptDrawBlackWhite, P3, OptConsiderZoomExtends)

            Catch ex As Exception

            End Try


            'draw anchors
            If optRegenExtents Then
                P3.Anchors3DVisible = P3.GenerateListOfAnchors3DwithinViewLimits(MyN, MyG, LowestLevel)
            End If
            Try

                DrawPlan_3DAnchors(g, MyN, P3.Anchors3D, P3.Tiebacks, DS, WP, P3.WaleSegments, P3.NODES, MyN, MyXo, MyYo, MyG, MyI, P3.NODES_VAR, MyDrawResults, OptShowAll, LowestLevel, P3, OptConsiderZoomExtends)

            Catch ex As Exception

            End Try


            'Draw support groups
            If optRegenExtents Then
                ' The support-group list depends only on MyG and MyN, not on LowestLevel.
                P3.SupportElementGroupsVisible = P3.GenerateSupportElementGroupsVisible(MyG, P3.SupportElementGroups, MyN)
            End If

            Try
                If OptConsiderZoomExtends Then

                    ' Passing the visible list limits drawing to it; the Nothing in the other
                    ' branch is the non-zoom call.
                    DrawSupportElementGroups(g, P3, MyN, MyG, MyXo, MyYo, MyDrawResults, P3.SupportElementGroupsVisible)

                Else

                    DrawSupportElementGroups(g, P3, MyN, MyG, MyXo, MyYo, MyDrawResults, Nothing)

                End If

            Catch ex As Exception

            End Try

            'uniform area surcharges
            Try

                ' Surcharges are skipped when the collection is Nothing.
                If P3.UniformAreaSurcharges IsNot Nothing Then
                    For MySNo = 0 To P3.UniformAreaSurcharges.Count - 1

                        UniformSurcharge_DrawPlan(g, P3.UniformAreaSurcharges(MySNo), MyN, MyG, MyXo, MyYo, Xc, Yc, 0, MyI)

                    Next
                End If

            Catch ex As Exception

            End Try

            'footing
            Try
                ' Footings are culled by their insertion point only. A footing whose point lies
                ' just outside Xmin..Xmax is not drawn even if its outline reaches into view.
                For MySNo = 0 To F.Count - 1
                    Dim FX As Double = F(MySNo).x
                    Dim FY As Double = F(MySNo).y

                    If FX >= MyG.Xmin And FX <= MyG.Xmax Then
                        If FY <= MyG.Ymax And FY >= MyG.Ymin Then
                            ' Every footing is drawn light grey against the first design section.
                            F(MySNo).DrawPlan(g, Color.LightGray, MyN, MyG, MyXo, MyYo, SCLP, ShowLoads, ShowName, MyI, False, 0, P3.DesignSections(0), 0, False, False, False, 0, False, False)

                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
            'draw building
            Try
                For aSectionNo = 0 To B.Count - 1
                    ' Each building has its own Try so one failing building does not stop the
                    ' rest; the outer Try guards the loop itself.
                    Try
                        B(aSectionNo).DrawPlan(g, MyN, MyG, MyXo, MyYo, SCLP, MyI, ShowName, Xc, Yc, P3)
                    Catch ex As Exception

                    End Try

                Next
            Catch ex As Exception

            End Try

            'draw point load
            Pointloads_DrawPlan(MyN, P3.PointLoads, g, MyG, MyXo, MyYo, Xc, Yc, 0, MyI)

            'vehicles

            Try

                ' Vehicles are drawn after point loads and before the soil-statistic overlay.
                DrawPlan_Vehicles(g, P3.Vehicles, MyN, MyG, MyXo, MyYo, Xc, Yc, MyI)

            Catch ex As Exception

            End Try

            ' These two values become the top-left pixel position of the gradient legend.
            Dim SminER As Double
            Dim SminER2 As Double


            'draw soil statistic dtm
            If SESTPLAN IsNot Nothing Then
                If SESTPLAN.IsVisible = True Then 'new 15-5-2021

                    ' A Nothing DTM skips the coloured triangles and legend, but the statistic
                    ' points below are still drawn.
                    Dim DTMX As ValriLix.Dtm.sDtmLite = SESTPLAN.GetDtm(False)

                    If DTMX IsNot Nothing Then


                        ' The gradient runs from semi-transparent blue to semi-transparent yellow
                        ' (alpha 100). Its range and contour step come from the map's MinVal,
                        ' MaxVal and DIV.
                        Dim gc As New ColorGradient()
                        gc.MinColor = Color.FromArgb(100, 0, 100, 255)
                        gc.MaxColor = Color.FromArgb(100, 255, 255, 0)
                        gc.ContourColor = Color.Brown
                        gc.PerimeterColor = Color.Gray
                        gc.ValueStep = SESTPLAN.DIV
                        gc.MinValue = SESTPLAN.MinVal
                        gc.MaxValue = SESTPLAN.MaxVal

                        ' Every triangle of the DTM is filled with this one gradient.
                        For MyTrI = 0 To DTMX.triangleList.Count - 1
                            SoilStatPlanMap.DrawTriangle(g, MyG, DTMX, MyTrI, gc, False, True, True, MyXo, MyYo)
                        Next

                        ' The legend is placed 50 px right of and below the drawing offsets.
                        SminER = MyXo + 50
                        SminER2 = MyYo + 50

                        Dim SUS As Double = 25
                        Dim SUS2 As Integer = 5

                        SESTPLAN.DrawGradientBarPixel(g, 150, gc, SUS, SUS2, SminER, SminER2)
                    End If


                    ' Statistic points are drawn whenever the map is visible, with or without a
                    ' DTM.
                    SESTPLAN.DrawPTpoint(g, MyFont, MyXo, MyYo, MyG)

                End If
            End If


            'DRAW MAX MIN POINTS  CHECK
            If DrawMyResults(24) = True Or GlobalSettlementMaxMin.ShowDXYarrows = True Then
                ' The settlement visible points are rebuilt only when zoom mode and a full regen
                ' are both on and one of the two settlement displays is enabled.
                If OptConsiderZoomExtends = True Then 'draw only within window
                    If optRegenExtents = True Then
                        GlobalSettlements3D.VisiblePTS = P3.GenerateSettlementPTSvisible(MyN, MyG, GlobalSettlements3D)

                    End If
                End If
            End If


            'this will display solid balls

            If DrawMyResults(24) = True Then
                ' Solid settlement points and the DXY arrows below are independent, so both may be
                ' drawn in one pass.
                GlobalSettlements3D.DrawSettlementPointPlan_DV(g, MyG, MyXo, MyYo, MyN, True, OptConsiderZoomExtends)

            End If

            'draw arrows
            If GlobalSettlementMaxMin.ShowDXYarrows = True Then
                GlobalSettlements3D.DrawSettlementPointPlan_DXY_Arrows(g, MyG, MyXo, MyYo, MyN, True, OptConsiderZoomExtends)

            End If


            ' ShowContour picks at most one colouring of the line results; any value other than 1
            ' to 6 draws none.
            Select Case LineResults3d.ShowContour
                Case Is = 1 'dispalcement
                    UtilityDamageDrawing.DrawSettlements_Coloring(P3.LineDisplacementResults, MyN, g, MyG, MyXo, MyYo, True)

                Case Is = 2  'Axial STRAINS
                    UtilityDamageDrawing.DrawAxialStrains_Coloring(P3.LineDisplacementResults, MyN, g, MyG, MyXo, MyYo, True)


                Case Is = 3 ' Lateral/vertical strains
                    UtilityDamageDrawing.DrawShearStrainsV_Coloring(P3.LineDisplacementResults, MyN, g, MyG, MyXo, MyYo, True)


                Case Is = 4 ' Lateral/Horizontal strains
                    UtilityDamageDrawing.DrawShearStrainsH_Coloring(P3.LineDisplacementResults, MyN, g, MyG, MyXo, MyYo, True)


                Case Is = 5 'Lateral/cross strains
                    UtilityDamageDrawing.DrawShearStrainsC_Coloring(P3.LineDisplacementResults, MyN, g, MyG, MyXo, MyYo, True)


                Case Is = 6 'damages
                    UtilityDamageDrawing.DamageScorePoints_Coloring(P3.LineDisplacementResults, MyN, g, MyG, MyXo, MyYo, P3.GeneralInfo, True)


            End Select

            If LineResults3d.ShowDXY = True Then

                ' Displacement arrows for line results are drawn independently of the chosen
                ' contour.
                UtilityDamageDrawing.DrawSettlementPointsDXY_Arrow(P3.LineDisplacementResults, MyN, g, MyG, MyXo, MyYo, True)

            End If


            'draw nodes
            If MyG.ScaleX > 1.5 Then
                ' Nodes appear only when ScaleX exceeds 1.5; exactly 1.5 still hides them.
                DrawNodes3D(P3.NODES, g, MyG, MyXo, MyYo)
            End If

            'draw borings
            If optRegenExtents = True Then
                ' In zoom mode borings are drawn from this list; otherwise all borings are drawn.
                P3.BoringsVisible = P3.GenerateBoringsVisible(MyG, P3.Borings)
            End If
            If OptConsiderZoomExtends = True Then
                Boring.DrawPlanBorings(P3.Borings, g, MyG, MyXo, MyYo, False, ShowTransparentLevel, P3.GeneralInfo, P3.BoringsVisible)

            Else
                Boring.DrawPlanBorings(P3.Borings, g, MyG, MyXo, MyYo, False, ShowTransparentLevel, P3.GeneralInfo)


            End If


            'draw gecross sections
            ' One dashed orange pen serves all sections, and each section has its own Try so one
            ' failure does not stop the others.
            Dim myPen2 As New Pen(Color.Orange)
            myPen2.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
            For Each X In P3.GeoSections
                Try

                    X.DrawPlan(myPen2, g, MyG, MyXo, MyYo)

                Catch ex As Exception

                End Try

            Next
            ' The pen is not in a Using block, so it is released explicitly once every section is
            ' drawn.
            myPen2.Dispose()


            If Show_Dimensions = True Then
                ' Waler dimensions are drawn only when Show_Dimensions is set.
                Call DrawPlan_WalerDimensions(MyN, g, MyG, P3.WaleSegments, MyXo, MyYo, OptShowAll, MyCurrentLevel, MyDrawResults, P3, OptConsiderZoomExtends)
            End If
            ' Frame results are drawn only after the 3D frame has been calculated.
            If P3.Frame3DisCalculated = True Then
                Try
                    DrawPlan_Results(MyN, g, P3.WaleSegments, MyG, MyI, MyXo, MyYo, MyDrawResults, OptShowAll, MyCurrentLevel, P3, OptConsiderZoomExtends)


                Catch ex As Exception

                End Try
            End If

            Try
                If ShowAxes = True Then

                    ' Axes are drawn last so they lie over every other layer.
                    MODgraphs.DrawGraphAxesGR(g, MyWidth, MyHeight, MyXo, MyYo, MyG, MyFont, MyFont)

                End If
            Catch ex As Exception

            End Try

            ' The font is disposed only after its last use by the axes.
            MyFont.Dispose()

        End Sub


    End Class

End Module
