' Draws the project's plan view over a GMap map control. It first derives the world scale and view
' window from the map's zoom and the project's reference point, then draws in this order: the
' project region, the main plan, the extruded structures (plain, alert-coloured or
' cost-contoured), and optional cost labels. An extruded structure counts as active at a stage
' when its Deactivate value is below zero, or when the stage is below Deactivate; after that, only
' its walls can remain, if KeepExternalWalls is set. With zoom extents on, the loops walk the
' project's ExtrudedStructuresVisible index list instead of the full list, and that list can be
' rebuilt from the current view window first. A separate routine draws steel connection base plate
' welds, chosen by stage activity of the linked wale and strut or by the visible-connection list.
Imports System.Math
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_ExtrudedStructure
Imports HelixPile.MOD_BuildingDamageCostProfile

Partial Module MOD_3D_ProjectDraw

Partial Public Class ProjectPlanDraw

    ''' <summary>
    ''' Several ByRef arguments are outputs written back to the caller: MyWidth, MyHeight, SCLP,
    ''' MyXc, MyYc and the window fields of MyG. The whole body sits in a Try whose Catch is empty,
    ''' so a failure part-way leaves whatever was already drawn and the caller gets no signal.
    ''' </summary>
    Public Shared Sub DrawOnGMAPcontrol(ByRef iSTAGE As Integer, ByRef g As System.Drawing.Graphics, ByRef GMP As GMap.NET.WindowsForms.GMapControl, ByRef P3 As Project3D_Deep, ByRef MyG As MODgraphs.GraphSetting, ByRef MyWidth As Integer, ByRef MyHeight As Integer, ByRef SCLP As Double, ByRef MyXc As Double, ByRef MyYc As Double, ByRef ShowLetters As Boolean, OptConsiderZoomExtends As Boolean, ByRef optregenextends As Boolean)
        'DRAWS the 3D plan view of the project- externally called by forms...
        Dim MyXo As Integer
        Dim MyYo As Integer
        Dim MyPixelScale As Double


        Try


            MyWidth = GMP.Width
            MyHeight = GMP.Height

            MyXo = 0
            MyYo = 0

            ' The pixel scale depends on the map's latitude and zoom. SCLP is its reciprocal and
            ' is used below as world units per screen pixel, turning pixel offsets into world
            ' distances.
            MyPixelScale = MOD_MapReferences.MapReference.PixelScaleGMAP(GMP.Position.Lat, GMP.Zoom, P3.GeneralInfo)
            SCLP = 1 / MyPixelScale
            Dim CenterP As GMap.NET.GPoint = GMP.FromLatLngToLocal(New GMap.NET.PointLatLng(P3.MapRef.RefLatitude, P3.MapRef.RefLongitude))
            Dim CurrentCenter As GMap.NET.GPoint = GMP.FromLatLngToLocal(GMP.Position)

            ' Both axes use the same scale, so plan shapes keep their proportions on the map.
            MyG.ScaleX = SCLP
            MyG.ScaleY = MyG.ScaleX

            ' The reference point's pixel position, times SCLP, gives its world distance from the
            ' control's left edge. For example, CenterP.X = 200 with SCLP = 0.5 gives XLonB = 100,
            ' so Xmin = RefX - 100.
            Dim XLonB As Double = CenterP.X * SCLP
            MyG.Xmin = P3.MapRef.RefX - XLonB
            ' The pixel Y is negated because screen Y grows downward and world Y grows upward,
            ' which makes Ymax equal to RefY + CenterP.Y * SCLP.
            Dim YLatB As Double = -CenterP.Y * SCLP
            MyG.Ymax = P3.MapRef.RefY - YLatB

            ' The window spans the control's full pixel size converted to world units, and Ymin
            ' lies below Ymax by the converted height.
            MyG.Xmax = MyG.Xmin + GMP.Width * SCLP
            MyG.Ymin = MyG.Ymax - GMP.Height * SCLP

            ' MyXc and MyYc are derived from the pixel offset between the map's current position
            ' and the project reference point, with the Y offset subtracted because of the flipped
            ' axis.
            MyXc = (CurrentCenter.X - CenterP.X) / SCLP + P3.MapRef.RefX
            MyYc = P3.MapRef.RefY - (CurrentCenter.Y - CenterP.Y) / SCLP

            ' The dashed red pen is used only during the region call, so it is disposed right
            ' after it.
            Dim MyPen1 As New System.Drawing.Pen(Drawing.Color.Red)
            MyPen1.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash


            Call DrawProjectRegion(g, MyXo, MyYo, GMP, P3.ProjectRegion, MyG, MyPen1)
            MyPen1.Dispose()
            ' The main plan is drawn before the extruded structures, so structures and contours
            ' paint over it. ShowLetters feeds two separate flags.
            Call Draw_ProjectPlan(g, iSTAGE, P3.WallPerimeters, P3.DesignSections, P3.Footings, P3.Buildings, P3.GeneralInfo, MyG, MyHeight, MyWidth, MyXo, MyYo, MyXc, MyYc, SCLP, ShowLetters, ShowLetters, P3.D3_CurrentLevel, False, DrawMyResults, D3_ShowBlackWhite, Show_Assumptions, Project3D_Deep.Show_3D_StructuralSections, MOD_SoilStatPlanMap.SoilStatPlanView, P3, MyWidth, MyHeight, OptConsiderZoomExtends, optregenextends)

            ' This holds the structures picked out by the visible-index list. It is rebuilt before
            ' the average-cost labels when the list is regenerated.
            Dim EXT_Visible_subset As List(Of MOD_ExtrudedStructure.ExtrudedStructure) = New List(Of MOD_ExtrudedStructure.ExtrudedStructure)

            If OptConsiderZoomExtends Then
                'ExtrudedStructuresVisible overrules
                For Each i As Integer In P3.ExtrudedStructuresVisible
                    EXT_Visible_subset.Add(P3.ExtrudedStructures(i))
                Next

            End If
            If Not P3.HideExtrudedStructures Then

                ' Regeneration must come after the MyG window is set above, because the new list
                ' is computed from those limits. The drawing calls that follow then read the fresh
                ' list.
                If optregenextends Then
                    P3.ExtrudedStructuresVisible = P3.GenerateListOfExtrudedStructuresWithinViewLimits(MyG)
                End If
                ' The alert-status variant colours a structure's mesh by its alert category; the
                ' plain variant uses default mesh drawing.
                If Not ExtrudedStructure.ShowAlertStatusColor Then
                    Call DrawExtrudedStructures(g, MyXo, MyYo, MyG, iSTAGE, P3.ExtrudedStructures, P3, OptConsiderZoomExtends)
                Else
                    Call DrawExtrudedStructuresWithAlertStatus(g, MyXo, MyYo, MyG, iSTAGE, P3.ExtrudedStructures, P3, OptConsiderZoomExtends)
                End If
                ' Cost contours are drawn after the structures so the translucent fills lie on
                ' top. iSTAGE is passed as the stage used for activity and stage cost lookup.
                If MOD_BuildingDamageCostProfile.BuildingDamageCostAnalysisSettings.ContourResults > 0 Then
                    If OptConsiderZoomExtends Then
                        Call ProjectPlanDraw.DrawExtrudedStructuresWithCostContours(g, MyXo, MyYo, MyG, iSTAGE, P3.ExtrudedStructures, P3)
                    Else
                        Call ProjectPlanDraw.DrawExtrudedStructuresWithCostContours(g, MyXo, MyYo, MyG, iSTAGE, P3.ExtrudedStructures, P3)
                    End If
                End If
            End If

            '----------------DRAW Entire Buildings IF show cost is on----
            Dim COST_y As Double = 0
            ' The total cost block is drawn 40 pixels down. COST_y then moves later text down by
            ' 60 per block, so with both options on the average-cost labels receive COST_y = 60.
            If P3.ShowCost3D Then
                Call DrawTotalCost3D(g, iSTAGE, P3, MyXo, MyYo + 40, MyG)
                COST_y += 60
            End If

            If MOD_BuildingDamageCostProfile.BuildingDamageCostAnalysisSettings.ShowAverageCosts Then
                ' After regeneration, average-cost labels are limited to structures in the
                ' visible-index list; otherwise every extruded structure is labelled.
                If optregenextends Then
                    EXT_Visible_subset.Clear()
                    For Each i As Integer In P3.ExtrudedStructuresVisible
                        EXT_Visible_subset.Add(P3.ExtrudedStructures(i))
                    Next
                    MOD_ExtrudedStructure.ExtrudedStructure.DrawCostAtStageAllBuildings(g, EXT_Visible_subset, P3, MyG, iSTAGE, Brushes.Yellow, MyFontMedium, MyXo, MyYo, COST_y)

                Else
                    MOD_ExtrudedStructure.ExtrudedStructure.DrawCostAtStageAllBuildings(g, P3.ExtrudedStructures, P3, MyG, iSTAGE, Brushes.Yellow, MyFontMedium, MyXo, MyYo, COST_y)
                End If

                COST_y += 60
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns at once when there is no project area. A dashed red pen is made when none is passed,
    ''' and any drawing exception is swallowed.
    ''' </summary>
    Public Shared Sub DrawProjectRegion(ByRef g As System.Drawing.Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef GMP As GMap.NET.WindowsForms.GMapControl, ByRef a As MOD_ProjectAreas.ProjectArea, ByRef MyG As MODgraphs.GraphSetting, MyPen1 As System.Drawing.Pen)
        'draws the project area region
        If a Is Nothing Then Return

        Try
            If MyPen1 Is Nothing Then
                MyPen1 = New System.Drawing.Pen(Drawing.Color.Red)
                MyPen1.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
            End If

            a.DrawPlan(GMP, MyPen1, g, MyG, MyXo, MyYo, Nothing)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Stage rule: with Deactivate = 3, stages 0 to 2 draw mesh loads and walls, while stage 3 and
    ''' later draw only the walls, and only when KeepExternalWalls is set. A negative Deactivate
    ''' always draws both.
    ''' </summary>
    Public Shared Sub DrawExtrudedStructures(ByRef g As System.Drawing.Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyN As Integer, ByRef EXTLIST As List(Of MOD_ExtrudedStructure.ExtrudedStructure), ByRef P3 As MOD_3D_Project.Project3D_Deep, OptConsiderZoomExtends As Boolean)
        Dim MyActivePen As System.Drawing.Pen = New System.Drawing.Pen(Drawing.Color.Orange)
        MyActivePen.DashStyle = Drawing2D.DashStyle.Dot
        ' Without zoom extents the passed EXTLIST is drawn. With zoom extents EXTLIST is ignored,
        ' and the project's visible-index list is read instead.
        If Not OptConsiderZoomExtends Then
            For Each e As MOD_ExtrudedStructure.ExtrudedStructure In EXTLIST
                If e.Deactivate < 0 Then
                    ' Mesh loads come first so the wall outline is drawn on top of them.
                    Call e.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
                    Call e.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                Else
                    If MyN < e.Deactivate Then
                        Call e.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
                        Call e.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                    Else
                        If e.KeepExternalWalls Then Call e.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                    End If
                End If
            Next
        Else

            For i As Integer = 0 To P3.ExtrudedStructuresVisible.Count - 1
                ' Each entry is an index into P3.ExtrudedStructures, so the list must have been
                ' built against that same collection.
                Dim e As MOD_ExtrudedStructure.ExtrudedStructure = P3.ExtrudedStructures(P3.ExtrudedStructuresVisible(i))

                If e.Deactivate < 0 Then
                    Call e.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
                    Call e.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                Else
                    If MyN < e.Deactivate Then
                        Call e.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
                        Call e.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                    Else
                        If e.KeepExternalWalls Then Call e.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
                    End If
                End If
            Next

        End If

        MyActivePen.Dispose()

    End Sub

    ''' <summary>
    ''' Selects structures the same way as DrawExtrudedStructures, either through the visible-index
    ''' list or the whole EXTLIST, and hands each one to the single-structure routine.
    ''' </summary>
    Public Shared Sub DrawExtrudedStructuresWithAlertStatus(ByRef g As System.Drawing.Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyN As Integer, ByRef EXTLIST As List(Of MOD_ExtrudedStructure.ExtrudedStructure), ByRef P3 As MOD_3D_Project.Project3D_Deep, OptConsiderZoomExtends As Boolean)
        Dim MyActivePen As System.Drawing.Pen = New System.Drawing.Pen(Drawing.Color.Orange)
        MyActivePen.DashStyle = Drawing2D.DashStyle.Dot

        If OptConsiderZoomExtends Then
            For Each i As Integer In P3.ExtrudedStructuresVisible
                Dim EXT As MOD_ExtrudedStructure.ExtrudedStructure = P3.ExtrudedStructures(i)
                DrawExtrudedStructureWithAlertStatus(g, EXT, MyXo, MyYo, MyG, MyN, P3)
            Next
        Else
            For Each EXT In EXTLIST
                DrawExtrudedStructureWithAlertStatus(g, EXT, MyXo, MyYo, MyG, MyN, P3)
            Next
        End If
        MyActivePen.Dispose()

    End Sub

    ''' <summary>
    ''' Applies the same stage rule as the plain drawing. When the structure's alert CATmax is above
    ''' zero, the mesh is filled with its alert colour at alpha 150 of 255; otherwise default mesh
    ''' drawing is used.
    ''' </summary>
    Public Shared Sub DrawExtrudedStructureWithAlertStatus(ByRef g As System.Drawing.Graphics, ByRef EXT As MOD_ExtrudedStructure.ExtrudedStructure, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        If EXT.Deactivate < 0 Then
            'draw if active
            If EXT.AlertStatus.CATmax > 0 Then
                Call EXT.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(150, EXT.AlertStatus.MyColor), True)
            Else
                Call EXT.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
            End If

            Call EXT.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)

        Else
            If MyN < EXT.Deactivate Then

                If EXT.AlertStatus.CATmax > 0 Then
                    Call EXT.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(150, EXT.AlertStatus.MyColor), True)
                Else
                    Call EXT.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo)
                End If

                Call EXT.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
            Else
                If EXT.KeepExternalWalls Then Call EXT.DrawExtrudedWallPlan(g, MyG, MyXo, MyYo, P3)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fills each active structure's mesh with a colour from interpolatedColor, at alpha 150, fed
    ''' with the chosen value divided by the project's view maximum for that measure. For example,
    ''' COST_AVERAGE 40 against a view maximum of 80 passes 0.5. Unlike the other routines, it
    ''' always walks the passed EXTLIST and draws no walls.
    ''' </summary>
    Public Shared Sub DrawExtrudedStructuresWithCostContours(ByRef g As System.Drawing.Graphics, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyN As Integer, ByRef EXTLIST As List(Of MOD_ExtrudedStructure.ExtrudedStructure), ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim MyActivePen As System.Drawing.Pen = New System.Drawing.Pen(Drawing.Color.Orange)
        MyActivePen.DashStyle = Drawing2D.DashStyle.Dot
        Dim transparency As Integer = 150
        Dim MyZ As Double
        ' ContourResults is compared against the named mode constants; a value matching none of
        ' them draws nothing.
        Dim ContourResults = BuildingDamageCostAnalysisSettings.ContourResults

        If ContourResults = BuildingDamageCostAnalysisSettings.ContourResults_Cost_Average Then

            For Each e As MOD_ExtrudedStructure.ExtrudedStructure In EXTLIST
                ' DOKE applies the stage activity rule; KeepExternalWalls plays no part here, so
                ' inactive structures are left out entirely.
                Dim DOKE As Boolean = False
                If e.Deactivate < 0 Then
                    DOKE = True
                Else
                    If MyN < e.Deactivate Then
                        DOKE = True
                    End If
                End If
                If DOKE = True Then

                    ' Structures with no positive average unit-area cost are skipped in all four
                    ' cost modes, including the 95 percent and total modes below.
                    If e.WallDamageSummary.UnitAreaCostAverage > 0 Then
                        ' The cost record for the current stage is preferred; when none is
                        ' returned, the structure's summary value is used instead.
                        Dim A As BuildingDamageCost = e.ReturnWallDamageCostAtStage(MyN)
                        MyZ = e.WallDamageSummary.UnitAreaCostAverage
                        If A IsNot Nothing Then
                            MyZ = A.COST_AVERAGE
                        End If
                        Call e.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(transparency, interpolatedColor(MyZ / P3.BuildingDamageMaxForView.COST_AVERAGE)), True)
                    End If

                End If
            Next

        ElseIf ContourResults = BuildingDamageCostAnalysisSettings.ContourResults_Cost_95 Then

            For Each e As MOD_ExtrudedStructure.ExtrudedStructure In EXTLIST
                Dim DOKE As Boolean = False
                If e.Deactivate < 0 Then
                    DOKE = True
                Else
                    If MyN < e.Deactivate Then
                        DOKE = True
                    End If
                End If
                If DOKE = True Then

                    If e.WallDamageSummary.UnitAreaCostAverage > 0 Then
                        Dim A As BuildingDamageCost = e.ReturnWallDamageCostAtStage(MyN)
                        ' This mode falls back to the summary's 95 percent unit-area cost but
                        ' still gates on the average being positive.
                        MyZ = e.WallDamageSummary.UnitAreaCost95percent
                        If A IsNot Nothing Then
                            MyZ = A.COST_95_PERCENT
                        End If
                        Call e.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(transparency, interpolatedColor(MyZ / P3.BuildingDamageMaxForView.COST_95_PERCENT)), True)
                    End If

                End If
            Next

        ElseIf ContourResults = BuildingDamageCostAnalysisSettings.ContourResults_Total_Cost Then
            For Each e As MOD_ExtrudedStructure.ExtrudedStructure In EXTLIST
                Dim DOKE As Boolean = False

                If e.Deactivate < 0 Then
                    DOKE = True
                Else
                    If MyN < e.Deactivate Then
                        DOKE = True
                    End If
                End If
                If DOKE = True Then

                    If e.WallDamageSummary.UnitAreaCostAverage > 0 Then
                        Dim A As BuildingDamageCost = e.ReturnWallDamageCostAtStage(MyN)
                        ' The total-cost modes fall back to the summary's maximum totals when no
                        ' stage record exists.
                        MyZ = e.WallDamageSummary.TotalCostAverageMax
                        If A IsNot Nothing Then
                            MyZ = A.TOTAL_AVERAGE_COST
                        End If
                        Call e.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(transparency, interpolatedColor(MyZ / P3.BuildingDamageMaxForView.TOTAL_AVERAGE_COST)), True)
                    End If

                End If
            Next

        ElseIf ContourResults = BuildingDamageCostAnalysisSettings.ContourResults_Total_Cost_95 Then
            For Each e As MOD_ExtrudedStructure.ExtrudedStructure In EXTLIST
                Dim DOKE As Boolean = False

                If e.Deactivate < 0 Then
                    DOKE = True
                Else
                    If MyN < e.Deactivate Then
                        DOKE = True
                    End If
                End If
                If DOKE = True Then

                    If e.WallDamageSummary.UnitAreaCostAverage > 0 Then
                        Dim A As BuildingDamageCost = e.ReturnWallDamageCostAtStage(MyN)
                        MyZ = e.WallDamageSummary.TotalCost95percentMax
                        If A IsNot Nothing Then
                            MyZ = A.TOTAL_95_COST
                        End If
                        Call e.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(transparency, interpolatedColor(MyZ / P3.BuildingDamageMaxForView.TOTAL_95_COST)), True)
                    End If


                End If
            Next

        ElseIf ContourResults = BuildingDamageCostAnalysisSettings.ContourResults_DamageCategory Then
            For Each e As MOD_ExtrudedStructure.ExtrudedStructure In EXTLIST
                Dim DOKE As Boolean = False
                If e.Deactivate < 0 Then
                    DOKE = True
                Else
                    If MyN < e.Deactivate Then
                        DOKE = True
                    End If
                End If
                If DOKE = True Then
                    ' The damage index is scaled by 5, so an index of 3 passes 0.6 to
                    ' interpolatedColor. Zero is included and negative values are skipped.
                    If e.WallDamageSummary.DamageIndexMax >= 0 Then
                        MyZ = e.WallDamageSummary.DamageIndexMax
                        Call e.DrawMeshTriangleLoads(g, MyG, MyXo, MyYo, P3.GeneralInfo, Color.FromArgb(transparency, interpolatedColor(MyZ / 5)), True)
                    End If
                End If
            Next

        End If

        MyActivePen.Dispose()

    End Sub

    ''' <summary>
    ''' Three modes are tried in order and each exits when done: show-all, then zoom extents, then
    ''' the default lowest-level filter. Nothing is drawn for an empty connection list or when
    ''' MyG.ScaleX is below 3.
    ''' </summary>
    Public Shared Sub DrawPlan_ConnectionsBasePlateWelds(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef CL As List(Of MOD_SteelConnectionInstance.SteelConnectionInstance), ByRef WS As List(Of MOD_Wales3D.WaleSegment), ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Double, ByRef Yo As Double, ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef OptDrawBlackWhite As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, OptConsiderZoomExtends As Boolean)
        'draws base plate welds
        If CL.Count = 0 Then Exit Sub
        'Draw Base Plate Welds
        Dim Draw_Print_Results As Boolean = ModMain.DrawMyResults(25)

        ' ScaleX set in DrawOnGMAPcontrol is the world-per-pixel SCLP; below 3 the routine draws
        ' nothing.
        If MyG.ScaleX < 3 Then Exit Sub
        Dim Done As Boolean

        Try

            Dim Wi As MOD_Wales3D.WaleSegment
            Dim ST3 As MOD_Struts3D.Strut3DD

            ' Show-all draws every STRUT_TAG_TYPE 0 connection that has at least one base plate
            ' weld and whose wale and strut are both active at stage MyN.
            If OptShowAll = True Then
                For Each Ci As MOD_SteelConnectionInstance.SteelConnectionInstance In CL
                    If Ci.BasePlateWelds.Count > 0 Then
                        If Ci.STRUT_TAG_TYPE = 0 Then
                            Wi = MOD_Wales3D.WaleSegment.ReturnFromTag(WS, Ci.WALER_TAG)
                            ST3 = MOD_Struts3D.Strut3DD.ReturnFromTag(P3.Struts3D, Ci.STRUT_TAG)
                            ' Connections whose wale or strut tag does not resolve are skipped
                            ' rather than failing.
                            If Wi Is Nothing Or ST3 Is Nothing Then Continue For
                            If Wi.ReturnIsActive(MyN) = True And ST3.IsActive(MyN) = True Then
                                ' Done is reset to True before each call and passed ByRef, so any
                                ' change the callee makes lasts only until the next connection.
                                Done = True
                                DrawBasePlateWeldsLogged(Ci, Done, g, MyG, Xo, Yo, Draw_Print_Results, MyN, P3)
                            End If

                        End If
                    End If
                Next
                ' Exiting here keeps show-all from also running the zoom or default selections.
                Exit Sub
            End If

            If OptConsiderZoomExtends Then
                ' In zoom mode only the project's visible-connection indices are used, and the CL
                ' and WS lists are not read. Only connections with STRUT_TAG_TYPE 1 are drawn,
                ' with no activity or weld-count check.
                For Each j As Integer In P3.SteelConnectionsVisible
                    Dim CI As MOD_SteelConnectionInstance.SteelConnectionInstance = P3.SteelConnections(j)
                    If CI.STRUT_TAG_TYPE = 1 Then
                        Done = True
                        DrawBasePlateWeldsLogged(CI, Done, g, MyG, Xo, Yo, Draw_Print_Results, MyN, P3)
                    End If
                Next
                Exit Sub
            End If

            ' The default mode requires STRUT_TAG_TYPE 0, an active wale and strut at MyN, and a
            ' wale Z that Mod_Math.VAL_IsWithinTolerance accepts against Zlowest with 0.5.
            For Each Ci As MOD_SteelConnectionInstance.SteelConnectionInstance In CL
                If Ci.STRUT_TAG_TYPE = 0 Then
                    Wi = MOD_Wales3D.WaleSegment.ReturnFromTag(WS, Ci.WALER_TAG)
                    ST3 = MOD_Struts3D.Strut3DD.ReturnFromTag(P3.Struts3D, Ci.STRUT_TAG)
                    If Wi Is Nothing Or ST3 Is Nothing Then Continue For
                    If Wi.ReturnIsActive(MyN) = True And ST3.IsActive(MyN) = True Then
                        If Mod_Math.VAL_IsWithinTolerance(Wi.Z, Zlowest, 0.5) Then
                            Done = True
                            DrawBasePlateWeldsLogged(Ci, Done, g, MyG, Xo, Yo, Draw_Print_Results, MyN, P3)
                        End If

                    End If
                End If

            Next
        Catch ex As Exception
            ' A failure in tag lookup or activity checks ends the whole loop here. Drawing
            ' failures are contained per connection by DrawBasePlateWeldsLogged.
            System.Diagnostics.Debug.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Draws one connection's base plate welds. A failure is logged and does not stop the others.
    ''' </summary>
    Private Shared Sub DrawBasePlateWeldsLogged(ByRef Ci As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef Done As Boolean, ByRef g As System.Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Double, ByRef Yo As Double, ByRef Draw_Print_Results As Boolean, ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Try
            ' Reading Ci.DetectPath.GRP inside the Try means a missing DetectPath is caught and
            ' logged here too. Whether the frame has been calculated is passed through to the
            ' drawing routine.
            Call MOD_SteelConnectionInstance.SteelConnectionDraw.DrawBasePlateWelds(Ci, Done, g, MyG, Xo, Yo, Ci.DetectPath.GRP, Draw_Print_Results, MyN, P3.Frame3DisCalculated)
        Catch exW As Exception
            System.Diagnostics.Debug.WriteLine(exW.ToString())
        End Try
    End Sub


End Class

End Module
