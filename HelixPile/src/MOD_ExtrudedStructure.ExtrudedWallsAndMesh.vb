' Draws walls, footings and mesh triangles, either in plan on a scaled graph or over a map
' control, and builds extruded walls with their loads from a triangle mesh. ConsolidateMesh merges
' coincident vertices and rebuilds Triangles, VertProj and VertLatLong. It then clears
' ListOfBaseTriangles, which the load-drawing methods rebuild on their next call. CalculateNormals
' must run before GenerateTriangleClearHeights, because that method reads each Normal.Z to mark
' wall triangles. GenerateExtudedWalls groups those wall triangles into Walls, and
' RecalculateWallLoadsAndElevations then recomputes wall, footing and slab loads from the
' structure's elevations and pressures.
Imports ValriLix
Imports MathNet.Numerics

Partial Module MOD_ExtrudedStructure
    Partial Public Class ExtrudedStructure

        ''' <summary>
        ''' fh is a reference length of 4, or 12 when UnitSystem is 1, and ff is its size on screen,
        ''' which sets the drawing detail. For example, ScaleX 3 with unit system 1 gives ff 36, so
        ''' footings are drawn and the pen keeps width 4.
        ''' </summary>
        Public Sub DrawExtrudedWallPlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim fh As Double = 4
            Dim penWidth As Integer = 4
            If P3.GeneralInfo.UnitSystem = 1 Then
                fh = 12
            End If
            Dim ff As Double = MyG.ScaleX * fh

            ' Footings are painted only when ff exceeds 25, in translucent light gray, and before
            ' the wall lines so that the lines sit on top.
            If ff > 25 Then
                For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                    If w.Foot IsNot Nothing Then
                        w.Foot.DrawPlan(g, Color.FromArgb(100, Color.LightGray), 0, MyG, Xo, Yo, MyG.ScaleX, False, False, P3.GeneralInfo, False, 0, P3.DesignSections(0), 0, False, False, False, 0, False, False)
                    End If
                Next
            End If

            ' Pen width steps with ff: up to 5 gives 1, up to 10 gives 2, below 15 gives 3, and
            ' anything else keeps the default of 4. For example, ff 12 gives width 3.
            If ff <= 5 Then
                penWidth = 1
            ElseIf ff <= 10 Then
                penWidth = 2
            ElseIf ff < 15 Then
                penWidth = 3
            End If

            ' Below 2 the wall lines are skipped entirely; footings were already skipped, since ff
            ' is then far under 25.
            If ff < 2.0 Then Exit Sub

            Dim penColor As Color = Color.Violet
            Dim ph As New Pen(penColor)
            ph.Width = penWidth

            For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                ' World to screen: X runs right from Xmin, while Y is measured down from Ymax
                ' because screen Y grows downward. Each Double result is converted to Integer by
                ' rounding.
                Dim scx1 As Integer = Xo + (w.NN1.X - MyG.Xmin) * MyG.ScaleX
                Dim scx2 As Integer = Xo + (w.NN2.X - MyG.Xmin) * MyG.ScaleX
                Dim scy1 As Integer = Yo + (MyG.Ymax - w.NN1.Y) * MyG.ScaleY
                Dim scy2 As Integer = Yo + (MyG.Ymax - w.NN2.Y) * MyG.ScaleY
                g.DrawLine(ph, scx1, scy1, scx2, scy2)
            Next
            ph.Dispose()


        End Sub
        ''' <summary>
        ''' Clears the detection path and region, builds the base-triangle index cache on first use,
        ''' then draws the area load U of each base triangle. If the mesh has no base triangles, the
        ''' cache stays empty and is rescanned on every call.
        ''' </summary>
        Public Sub DrawMeshTriangleLoads(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation)
            MyDetect.GRP = Nothing
            MyDetect.REG = Nothing
            ' ListOfBaseTriangles holds indices into Triangles, so it stays valid only until
            ' Triangles is rebuilt; ConsolidateMesh clears it for that reason.
            If Me.ListOfBaseTriangles.Count = 0 Then
                For i As Integer = 0 To Triangles.Count - 1
                    If Triangles(i).TYPE = MeshTriangle.eMeshTriangleType.Base Then
                        ListOfBaseTriangles.Add(i)
                    End If
                Next
            End If


            For Each ib As Integer In Me.ListOfBaseTriangles
                Me.Triangles(ib).U.DrawPlan(g, 0, MyG, Xo, Yo, MyI, MyDetect.REG)
            Next
        End Sub
        ''' <summary>
        ''' Same as the overload above, but passes a drawing colour and the DrawLinePaths flag
        ''' through to each load's DrawPlan.
        ''' </summary>
        Public Sub DrawMeshTriangleLoads(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyColor As Color, Optional DrawLinePaths As Boolean = True)
            MyDetect.GRP = Nothing
            MyDetect.REG = Nothing
            If Me.ListOfBaseTriangles.Count = 0 Then
                For i As Integer = 0 To Triangles.Count - 1
                    If Triangles(i).TYPE = MeshTriangle.eMeshTriangleType.Base Then
                        ListOfBaseTriangles.Add(i)
                    End If
                Next
            End If

            For Each ib As Integer In Me.ListOfBaseTriangles
                Me.Triangles(ib).U.DrawPlan(g, 0, MyG, Xo, Yo, MyI, MyDetect.REG, MyColor, DrawLinePaths)
            Next
        End Sub
        ''' <summary>
        ''' With MeshType -1, every triangle is drawn without a label. Otherwise only triangles
        ''' whose TYPE equals MeshType are drawn, each labelled "T" plus its index in Triangles.
        ''' </summary>
        Public Sub DrawTriangleLatitude(ByRef gmp As GMap.NET.WindowsForms.GMapControl, ByRef MyPen As Pen, ByRef g As Graphics, Optional ByRef FillBrush As Brush = Nothing, Optional MeshType As Integer = -1)
            Dim MyText As String
            If MeshType = -1 Then
                For Each T As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                    DrawTriangleLatitude(gmp, T, MyPen, g, MyDetect.GRP, FillBrush)
                Next
            Else
                ' The counter advances for every triangle, including skipped ones, so labels match
                ' list indices. For example, the fifth triangle is labelled "T4" even when the
                ' four before it are not drawn.
                Dim i As Integer = -1
                For Each T As MeshTriangle In Me.Triangles
                    i = i + 1
                    MyText = "T" & CStr(i)
                    If T.TYPE = MeshType Then
                        DrawTriangleLatitude(gmp, T, MyPen, g, MyDetect.GRP, FillBrush, MyText)
                    End If
                Next
            End If


        End Sub
        ''' <summary>
        ''' Corner positions come from VertLatLong, with Y as latitude and X as longitude, and are
        ''' converted to control-local pixels. PointLatLng takes latitude first.
        ''' </summary>
        Public Sub DrawTriangleLatitude(ByRef gmp As GMap.NET.WindowsForms.GMapControl, ByRef T As MOD_ExtrudedStructure.MeshTriangle, ByRef MyPen As Pen, ByRef g As Graphics, ByRef GRPB As Drawing2D.GraphicsPath, Optional ByRef FillBrush As Brush = Nothing, Optional MyText As String = "")
            ' Any exception is swallowed, so only this triangle's drawing stops. With GRPB
            ' Nothing, for instance, the fill and outline are drawn but AddPath throws, so the
            ' label is skipped.
            Try
                Using MyPath As New Drawing2D.GraphicsPath
                Dim MPointf(2) As PointF
                Dim LL As GMap.NET.GPoint
                LL = gmp.FromLatLngToLocal(New GMap.NET.PointLatLng(Me.VertLatLong(T.N1).Y, Me.VertLatLong(T.N1).X))
                MPointf(0).X = LL.X
                MPointf(0).Y = LL.Y
                LL = gmp.FromLatLngToLocal(New GMap.NET.PointLatLng(Me.VertLatLong(T.N2).Y, Me.VertLatLong(T.N2).X))
                MPointf(1).X = LL.X
                MPointf(1).Y = LL.Y
                LL = gmp.FromLatLngToLocal(New GMap.NET.PointLatLng(Me.VertLatLong(T.N3).Y, Me.VertLatLong(T.N3).X))
                MPointf(2).X = LL.X
                MPointf(2).Y = LL.Y
                ' AddLines followed by CloseFigure gives a closed three-sided outline that can be
                ' both filled and stroked.
                MyPath.AddLines(MPointf)
                MyPath.CloseFigure()
                If FillBrush IsNot Nothing Then
                    g.FillPath(FillBrush, MyPath)
                End If
                g.DrawPath(MyPen, MyPath)
                ' Each outline is appended to GRPB as a separate figure (connect = False), so the
                ' caller's path accumulates every drawn triangle.
                GRPB.AddPath(MyPath, False)

                'write triangle name "T#"
                If MyText <> "" Then
                    Dim MyTextPoint As PointF
                    ' The label sits at the centroid, which is the mean of the three corners. For
                    ' example, (0,0), (30,0) and (0,30) place it at (10,10).
                    MyTextPoint.X = (MPointf(0).X + MPointf(1).X + MPointf(2).X) / 3
                    MyTextPoint.Y = (MPointf(0).Y + MPointf(1).Y + MPointf(2).Y) / 3

                    g.DrawString(MyText, MyFontMedium, Brushes.Red, MyTextPoint)
                End If
                End Using


            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Normals use the projected coordinates in VertProj, not latitude and longitude, so
        ''' VertProj must be filled and index-aligned with the triangles' node numbers.
        ''' </summary>
        Public Sub CalculateNormals()
            For Each t As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                t.Normal = Mod_Math.CalculateNormalFromTriangle(Me.VertProj(t.N1), Me.VertProj(t.N2), Me.VertProj(t.N3))
            Next
        End Sub
        ''' <summary>
        ''' Turns latitude/longitude nodes (X = longitude, Y = latitude) into length offsets from
        ''' the reference point, and returns a new list in the same order as verLL.
        ''' </summary>
        Shared Function GenerateProjectVertices(ByRef verLL As List(Of MOD_NodeClass.NODE), ByRef LatRef As Double, ByRef LongRef As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As List(Of MOD_NodeClass.NODE)
            Dim R As New List(Of MOD_NodeClass.NODE)
            MOD_MapReferences.MapReference.LongitudeToLength(LongRef, MyI, LatRef)
            Dim LatRef0 As Double = MOD_MapReferences.MapReference.LatitudeToLength(LatRef, MyI)
            For Each ll As MOD_NodeClass.NODE In verLL
                Dim p As New MOD_NodeClass.NODE(False)
                ' The longitude difference is converted at each node's own latitude, whereas Y is
                ' the node's converted latitude minus the converted reference latitude. A node at
                ' the reference point therefore gets Y of 0.
                p.X = MOD_MapReferences.MapReference.LongitudeToLength(ll.X - LongRef, MyI, ll.Y)
                p.Y = MOD_MapReferences.MapReference.LatitudeToLength(ll.Y, MyI) - LatRef0
                ' Elevation is copied unchanged, so VertProj and VertLatLong carry the same Z for
                ' each vertex.
                p.Z = ll.Z
                R.Add(p)
            Next
            Return R

        End Function

        ''' <summary>
        ''' Corner heights are measured above BaseEL using the Z of VertLatLong. A triangle whose
        ''' normal has a Z component within 0.05 of zero is retyped as Wall.
        ''' </summary>
        Public Sub GenerateTriangleClearHeights()
            For Each t As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                t.h1 = VertLatLong(t.N1).Z - Me.BaseEL
                t.h2 = VertLatLong(t.N2).Z - Me.BaseEL
                t.h3 = VertLatLong(t.N3).Z - Me.BaseEL
                ' With a unit normal, this threshold means the face is within about 2.9 degrees of
                ' vertical. Triangles that fail the test keep their current TYPE rather than being
                ' reset.
                If Math.Abs(t.Normal.Z) <= 0.05 Then
                    t.TYPE = MeshTriangle.eMeshTriangleType.Wall
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each corner's pressure is the floor load at depth h + BasementH plus the slab weight
        ''' wSlab, so corners at different heights get different pressures.
        ''' </summary>
        Public Sub SetVerticalPressuresOnTriangles(ByRef wSlab As Double)
            For Each t As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                t.q1 = Me.VerticalPressureDeadLoadPlusLive(t.h1 + BasementH) + wSlab
                t.q2 = Me.VerticalPressureDeadLoadPlusLive(t.h2 + BasementH) + wSlab
                t.q3 = Me.VerticalPressureDeadLoadPlusLive(t.h3 + BasementH) + wSlab
            Next
        End Sub
        ''' <summary>
        ''' Floor load scales linearly with height, in units of Hfloor. For example, qLL + qDL = 10
        ''' with Hfloor 3 and h 6 gives 20. If Hfloor is 0, the Double division yields Infinity or
        ''' NaN rather than throwing.
        ''' </summary>
        Public Function VerticalPressureDeadLoadPlusLive(ByRef h As Double) As Double
            Return (Me.qLL + Me.qDL) * h / Hfloor
        End Function
        Private Sub SetNodeZ(ByRef n As MOD_NodeClass.NODE, ByRef z As Double)
            n.Z = z
        End Sub

        ''' <summary>
        ''' Rebuilds Walls from scratch out of Wall-type triangles. A triangle already in a wall
        ''' only adds its matches to that wall, and one whose match already lies in a wall joins
        ''' that wall. Otherwise it starts a new wall named by its position in the list.
        ''' </summary>
        Public Sub GenerateExtudedWalls(ByRef MyI As MODprojectInfo.ProjectInformation)
            Me.Walls.Clear()
            Dim WTriangles As New List(Of Integer)
            Dim k As Integer
            For i As Integer = 0 To Me.Triangles.Count - 1
                If Triangles(i).TYPE = MeshTriangle.eMeshTriangleType.Wall Then
                    WTriangles.Add(i)
                End If
            Next
            Me.Walls.Clear()
            ' Example: A and B share an edge at the same plan angle. A finds no wall, so wall "1"
            ' is created holding A, and then B is merged in; when B is processed later, it finds
            ' wall 1 and only merges its own matches.
            For i As Integer = 0 To WTriangles.Count - 1

                Dim W As MOD_ExtrudedStructure.ExtrudedWall = Nothing
                W = MatchExistingExtrudedWall(WTriangles(i), Me.Walls)
                Dim TlistMatch As New List(Of Integer)

                ' The argument is a position in WTriangles, not a Triangles index, but the
                ' returned list holds Triangles indices, the same kind of value that TLIST stores.
                TlistMatch = ReturnListOfMatchingWallTriangles(i, WTriangles)
                Dim BNewWall As Boolean = False
                If W Is Nothing Then
                    If TlistMatch.Count > 0 Then
                        For Each it As Integer In TlistMatch
                            Dim WM As MOD_ExtrudedStructure.ExtrudedWall
                            WM = MatchExistingExtrudedWall(it, Me.Walls)
                            If WM IsNot Nothing Then
                                W = WM
                                GoTo SKIP_WALL_CREATION
                            End If
                        Next
                        BNewWall = True
                    Else
                        'if the previeous elements in the wall do not invert orientation but are vertcally adjacent orientation 
                        BNewWall = True
                    End If


SKIP_WALL_CREATION:
                    If BNewWall Then
                        W = New MOD_ExtrudedStructure.ExtrudedWall
                        W.Name = CStr(Me.Walls.Count + 1)
                        W.TLIST.Add(WTriangles(i))
                    End If
                End If
                If TlistMatch IsNot Nothing Then
                    For Each iM As Integer In TlistMatch
                        If W.TLIST.Contains(iM) = False Then
                            W.TLIST.Add(iM)
                        End If
                    Next
                End If

                ' A wall is appended only after its matches are merged, so later triangles can
                ' find it through MatchExistingExtrudedWall.
                If BNewWall Then
                    Me.Walls.Add(W)
                End If
            Next
            k = -1
            For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                k = k + 1
                ' Elevations and nodes are set before the line loads and footing, with the footing
                ' placed at BaseEL - BasementH.
                w.SetBaseAndTopEL(Me.VertProj, Me.Triangles)
                w.SetNodes(Me.VertProj, Me.Triangles)
                w.SetLineLoads(Me)
                w.SetFooting(MyI, Me.BaseEL - Me.BasementH)
            Next

        End Sub
        ''' <summary>
        ''' Recomputes loads after elevations or pressures change. It works on existing walls and
        ''' triangles without regrouping them.
        ''' </summary>
        Public Sub RecalculateWallLoadsAndElevations(ByRef MyI As MODprojectInfo.ProjectInformation)
            For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                ' A wall whose BaseEL is still 0 inherits the structure's base elevation, but only
                ' when that elevation is nonzero.
                If w.BaseEL = 0 And Me.BaseEL <> 0 Then
                    w.BaseEL = Me.BaseEL
                End If
                w.SetLineLoads(Me)
                w.SetFooting(MyI, Me.BaseEL - Me.BasementH)
            Next
            'reassign footing loads if user has specified it
            If Me.UseUserSpecifiedFootingPressure Then
                For Each w As MOD_ExtrudedStructure.ExtrudedWall In Me.Walls
                    If w.Foot IsNot Nothing Then
                        ' The user-specified pressure times the footing area replaces the computed
                        ' footing load. For example, qFOOT 150 on a 2 × 3 footing gives P(0) =
                        ' 900.
                        w.Foot.P(0) = Me.qFOOT * w.Foot.Bx * w.Foot.By
                    End If
                Next
            End If
            ' Slab weight is the g value of the first concrete entry times the slab thickness
            ' Tslab, and it is added to every triangle's corner pressures.
            Dim wSLAB As Double = Project3D.Concrete(0).g * Me.Tslab
            SetVerticalPressuresOnTriangles(wSLAB)

            For Each t As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                If t.TYPE = MeshTriangle.eMeshTriangleType.Base Then
                    If t.U IsNot Nothing Then
                        ' The surcharge is recomputed first and its elevation then set to BaseEL -
                        ' BasementH, matching the footing level used for walls.
                        t.SetUniformAreaSurcharge(Me.VertProj, Me.BaseEL)
                        t.U.Z(0) = Me.BaseEL - Me.BasementH

                    End If
                End If
            Next
            'reassign slab pressures if the user has specified them
            If UseUserSpecifiedSlabPressure Then
                For Each t As MOD_ExtrudedStructure.MeshTriangle In Me.Triangles
                    If t.TYPE = MeshTriangle.eMeshTriangleType.Base Then
                        If t.U IsNot Nothing Then
                            t.U.qZ(0) = Me.qSLAB
                            t.SetUniformAreaSurchargeColorFromMaxLimit(MyI)
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Linear search that returns the first wall whose TLIST holds the triangle index, or
        ''' Nothing when no wall does.
        ''' </summary>
        Public Function MatchExistingExtrudedWall(ByRef iTriangle As Integer, ByRef exw As List(Of MOD_ExtrudedStructure.ExtrudedWall)) As MOD_ExtrudedStructure.ExtrudedWall
            For Each w As MOD_ExtrudedStructure.ExtrudedWall In exw
                If w.TLIST.Contains(iTriangle) Then
                    Return w
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Finds the wall triangles connected to WL(iWL) that face the same plan direction. For
        ''' each triangle, the plan angle runs from the lower node of its vertical edge to its third
        ''' node, normalised to the range 0 to 2π.
        ''' </summary>
        Public Function ReturnListOfMatchingWallTriangles(ByRef iWL As Integer, ByRef WL As List(Of Integer)) As List(Of Integer)
            'this sub returns a list of integers containing with the matching mesh triangles
            ReturnListOfMatchingWallTriangles = New List(Of Integer)
            Dim TOLRNC As Double = 0.1 'radians = 5.72 degrees
            Dim NonVertIndx As Integer = -1
            Dim iv1 As Integer
            iv1 = TriangeVerticalNodeIndexBase(Triangles(WL(iWL)), NonVertIndx)
            ' Without a vertical edge, the function exits with the empty list it was initialised
            ' to.
            If iv1 < 0 Or NonVertIndx < 0 Then
                Exit Function
            End If
            Dim a1 As Double
            a1 = Mod_Math.FindAnglefromX(Me.VertProj(iv1), Me.VertProj(NonVertIndx))
            If a1 < 0 Then a1 = a1 + 2 * Math.PI
            For i As Integer = 0 To WL.Count - 1
                If i <> iWL Then
                    If Triangles(WL(iWL)).IsConnectedTo(Triangles(WL(i))) Then
                        If Triangles(WL(iWL)).OrientationMatchesXY(Triangles(WL(i)), TOLRNC) Then

                            Dim i2 As Integer = -1
                            Dim iv2 As Integer = TriangeVerticalNodeIndexBase(Triangles(WL(i)), i2)
                            If i2 >= 0 Then
                                Dim a2 As Double = Mod_Math.FindAnglefromX(Me.VertProj(iv2), Me.VertProj(i2))
                                If a2 < 0 Then a2 = a2 + 2 * Math.PI
                                Dim ab As Double = Math.Max(a2, a1)
                                Dim ll As Double = Math.Min(a2, a1)
                                ' Angles within 0.1 radian match directly; the next test covers
                                ' pairs that straddle 0 and 2π.
                                If ab - ll <= TOLRNC Then
                                    ReturnListOfMatchingWallTriangles.Add(WL(i))
                                ElseIf 2 * Math.PI - (ab - ll) <= TOLRNC Then
                                    ReturnListOfMatchingWallTriangles.Add(WL(i))
                                ElseIf Math.Abs(ab - Math.PI - ll) <= TOLRNC Then
                                    'this can happen with an inverted triangle on top or below
                                    ReturnListOfMatchingWallTriangles.Add(WL(i))
                                End If
                            End If
                        End If
                    End If
                End If
            Next


        End Function
        ''' <summary>
        ''' Checks the corner pairs (N1,N2), (N1,N3) and (N2,N3) in that order for a shared plan
        ''' position, which marks a vertical edge. It returns the lower VertProj index of the first
        ''' such pair and sets NonVertIndx to the third corner.
        ''' </summary>
        Public Function TriangeVerticalNodeIndexBase(ByRef T2 As MOD_ExtrudedStructure.MeshTriangle, ByRef NonVertIndx As Integer) As Integer
            NonVertIndx = -1
            If Mod_Math.NodesMatchPlan(Me.VertProj(T2.N1), Me.VertProj(T2.N2), False) Then
                NonVertIndx = T2.N3
                ' On equal Z the first node of the pair is returned. When no pair shares a plan
                ' position, both the result and NonVertIndx stay -1.
                If Me.VertProj(T2.N1).Z > Me.VertProj(T2.N2).Z Then
                    Return T2.N2
                Else
                    Return T2.N1
                End If
            ElseIf Mod_Math.NodesMatchPlan(Me.VertProj(T2.N1), Me.VertProj(T2.N3), False) Then
                NonVertIndx = T2.N2
                If Me.VertProj(T2.N1).Z > Me.VertProj(T2.N3).Z Then
                    Return T2.N3
                Else
                    Return T2.N1
                End If
            ElseIf Mod_Math.NodesMatchPlan(Me.VertProj(T2.N2), Me.VertProj(T2.N3), False) Then
                NonVertIndx = T2.N1
                If Me.VertProj(T2.N2).Z > Me.VertProj(T2.N3).Z Then
                    Return T2.N3
                Else
                    Return T2.N2
                End If
            End If
            Return -1
        End Function

        ''' <summary>
        ''' Merges vertices that agree within 1e-6 in X, Y and Z, renumbers the survivors compactly,
        ''' and rebuilds the triangles against the new numbering. srcVertLatLong must be
        ''' index-aligned with srcVertProj.
        ''' </summary>
        Public Sub ConsolidateMesh(ByRef srcVertProj As List(Of MOD_NodeClass.NODE), ByRef srcVertLatLong As List(Of MOD_NodeClass.NODE), ByRef trigs As List(Of MOD_ExtrudedStructure.MeshTriangle))
            Dim V As List(Of sVector3) = GenerateVertexList(srcVertProj)
            Dim iXref(V.Count - 1) As Integer
            Dim NKill As Integer = 0
            'find duplicates
            For i As Integer = 0 To V.Count - 1
                If iXref(i) = 0 Then
                    iXref(i) = -1
                    Dim cv As sVector3 = V(i)
                    Dim LISTMATCH As New List(Of Integer)
                    For j As Integer = 0 To V.Count - 1
                        If Math.Abs(V(j).X - cv.X) <= 0.000001 Then
                            If Math.Abs(V(j).Y - cv.Y) <= 0.000001 Then
                                If Math.Abs(V(j).Z - cv.Z) <= 0.000001 Then
                                    LISTMATCH.Add(j)
                                End If
                            End If
                        End If
                    Next
                    If LISTMATCH.Count > 0 Then
                        For Each l As Integer In LISTMATCH
                            If l <> i Then
                                iXref(l) = i
                                NKill = NKill + 1
                            End If
                        Next
                    End If
                End If
            Next
            Dim iXrefCopy(V.Count - 1) As Integer
            Dim k2 As Integer = 0
            Dim iXrefCopyList As New List(Of Integer)
            Dim iXrefInverseCopy(V.Count - 1) As Integer

            For i As Integer = 0 To V.Count - 1
                iXrefCopy(i) = -2
                iXrefInverseCopy(i) = -2
            Next
            ' Kept vertices get consecutive new indices in their original order, while merged ones
            ' stay at -2 in iXrefCopy.
            For i As Integer = 0 To V.Count - 1
                If iXref(i) = -1 Then
                    iXrefCopyList.Add(i)
                    iXrefCopy(i) = k2
                    k2 = k2 + 1
                End If
            Next
            ' Maps every old index to its new index, either directly or through its
            ' representative. For example, V0 = (0,0,0), V1 = (1,0,0) and V2 = (1,0,0) give iXref
            ' [-1,-1,1] and a final map [0,1,1].
            For i As Integer = 0 To V.Count - 1
                If iXref(i) = -1 Then
                    iXrefInverseCopy(i) = iXrefCopy(i)
                Else
                    iXrefInverseCopy(i) = iXrefCopy(iXref(i))
                End If
            Next

            'kill the attached nodes
            Me.VertLatLong.Clear()
            Me.VertProj.Clear()
            ' Both vertex lists are rebuilt from the same kept indices, so VertLatLong and
            ' VertProj stay aligned entry by entry.
            For i As Integer = 0 To iXrefCopyList.Count - 1
                Me.VertLatLong.Add(srcVertLatLong(iXrefCopyList(i)))
                Me.VertProj.Add(srcVertProj(iXrefCopyList(i)))

            Next

            'Add nodes back to triangles
            Dim iKillCount As Integer = 0
            Me.Triangles.Clear()
            Me.ListOfBaseTriangles.Clear()
            For i As Integer = 0 To trigs.Count - 1
                Dim T1 As MeshTriangle = trigs(i)
                ' Clones carry only the fields CloneTriangle copies. Normals and area loads
                ' therefore have to be regenerated afterwards.
                Dim T2 As MeshTriangle = Me.CloneTriangle(T1)
                T2.N1 = iXrefInverseCopy(T1.N1)
                T2.N2 = iXrefInverseCopy(T1.N2)
                T2.N3 = iXrefInverseCopy(T1.N3)
                ' Triangles that collapse under merging are dropped; for example, corners (0,1,2)
                ' become (0,1,1).
                If T2.IsDegenerate() = False Then
                    Me.Triangles.Add(T2)
                Else
                    iKillCount = iKillCount + 1
                End If
            Next
        End Sub
        ''' <summary>
        ''' Sorts each triangle's node indices so that the same node set in any order compares
        ''' equal. The first member of each duplicate group is marked -1, each later member stores
        ''' that first index, and triangles with no duplicate stay 0.
        ''' </summary>
        Public Function MarkDuplicateTriangles(ByRef trigs As List(Of MOD_ExtrudedStructure.MeshTriangle)) As Integer()
            'this subroutine marks duplicate triangles kills them one by one and reurns a list of all the killed triangles
            Dim NK As Integer
            Dim LNodesSorted As New List(Of Integer())
            Dim vref() As Integer
            Dim v() As Integer
            For Each t As MeshTriangle In trigs
                Dim V3(2) As Integer
                V3(0) = t.N1
                V3(1) = t.N2
                V3(2) = t.N3
                Array.Sort(V3)
                LNodesSorted.Add(V3)
            Next
            Dim Done(trigs.Count - 1) As Boolean
            Dim svert(trigs.Count - 1) As Integer
            For i As Integer = 0 To LNodesSorted.Count - 1
                vref = LNodesSorted(i)
                If Done(i) = False Then
                    ' Only later, unmatched triangles are compared. Triangles (4,5,6), (1,2,3) and
                    ' (3,1,2), for example, give [0, -1, 1].
                    For j As Integer = i + 1 To trigs.Count - 1
                        v = LNodesSorted(j)
                        If Done(j) = False Then
                            If vref(0) = v(0) And vref(1) = v(1) And vref(2) = v(2) Then
                                svert(i) = -1
                                svert(j) = i
                                Done(j) = True
                            End If
                        End If
                    Next
                    Done(i) = True
                End If
            Next

            NK = 0
            For Each sv As Integer In svert
                If sv = -1 Then NK = NK + 1
            Next
            Return svert
        End Function
        ''' <summary>
        ''' Copies colours, heights, nodes, pressures and type into a new triangle. Normal and U are
        ''' not copied.
        ''' </summary>
        Public Function CloneTriangle(ByRef t As MOD_ExtrudedStructure.MeshTriangle) As MeshTriangle
            Dim MyTNew As New MeshTriangle
            MyTNew.Color1 = t.Color1
            MyTNew.Color2 = t.Color2
            MyTNew.Color3 = t.Color3
            MyTNew.h1 = t.h1
            MyTNew.h2 = t.h2
            MyTNew.h3 = t.h3
            MyTNew.N1 = t.N1
            MyTNew.N2 = t.N2
            MyTNew.N3 = t.N3
            MyTNew.q1 = t.q1
            MyTNew.q2 = t.q2
            MyTNew.q3 = t.q3
            MyTNew.TYPE = t.TYPE
            Return MyTNew
        End Function
        ''' <summary>
        ''' Copies X, Y and Z into a new sVector3 without changing the node.
        ''' </summary>
        Public Function NodeToVertex(ByRef n As MOD_NodeClass.NODE) As sVector3
            Dim Vr As New sVector3
            Vr.X = n.X
            Vr.Y = n.Y
            Vr.Z = n.Z
            Return Vr
        End Function

    End Class


End Module
