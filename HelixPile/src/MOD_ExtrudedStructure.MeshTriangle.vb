' Adds duplicate removal for extruded structures, plus a mesh triangle type and an extruded wall
' type. Triangles hold three indices into a shared node list that is passed into nearly every
' method, so their coordinates live outside the triangle. Walls hold indices into a triangle list
' and take their elevations and line loads from those triangles. A triangle can carry a uniform
' area surcharge built from its node positions and averaged q values. Section methods cut a
' triangle with a line through a centre point at an angle, interpolate Z along the cut edges, and
' rotate the hits into the section frame for drawing and zone tests.
Imports MitaRen

Partial Module MOD_ExtrudedStructure
    Partial Public Class ExtrudedStructure

        '...................remove duplicates
        Public Shared Function RemoveDuplicateStructures(ByRef L As List(Of MOD_ExtrudedStructure.ExtrudedStructure)) As Integer
            ' Running total of removed entries across all passes; it is also returned when L is
            ' Nothing or empty.
            Dim K As Integer = 0 'to indicate number of removed duplicates
            Dim n As Integer
' Each removal shifts the indices, so the scan restarts from here and only ends after a full pass
' finds nothing to remove.
Label1:
            If L Is Nothing Then Return K
            If L.Count = 0 Then Return K
            For K0 As Integer = L.Count - 1 To 0 Step -1
                Dim myList As List(Of Integer) = MOD_ExtrudedStructure.ExtrudedStructure.ListOfDuplicateStructures(K0, L)
                If myList IsNot Nothing Then
                    If myList.Count > 0 Then
                        K = K + myList.Count
                        ' The indices are sorted ascending and removed from the highest down, so
                        ' each RemoveAt leaves the positions still pending unchanged.
                        myList.Sort()
                        For n = myList.Count - 1 To 0 Step -1
                            L.RemoveAt(myList(n))
                        Next
                        ' Restarting here also resets K0, because the list just shrank and K0 may
                        ' now be out of range.
                        GoTo Label1
                    End If
                End If
            Next
            Return K
        End Function

    End Class

    Public Class MeshTriangle
        Public N1 As Integer
        Public N2 As Integer
        Public N3 As Integer
        ''' <summary>
        ''' The h values are scaled as lengths and the q values as stresses in ModifyUnits;
        ''' SetUniformAreaSurcharge averages the q values into one load.
        ''' </summary>
        Public h1 As Double
        Public h2 As Double
        Public h3 As Double
        Public q1 As Double
        Public q2 As Double
        Public q3 As Double
        Public Color1 As Double
        Public Color2 As Double
        Public Color3 As Double
        ''' <summary>
        ''' Only the absolute X and Y parts of this vector are compared, in OrientationMatchesXY.
        ''' </summary>
        Public Normal As New NODE(False)
        Public TYPE As Integer         '0: element / 1: wall triangle
        Public Const TYPE_ELEMENT As Integer = 0
        Public Const TYPE_WALL As Integer = 1
        Public U As UniformAreaSurcharge
        ''' <summary>
        ''' The copy keeps only the node indices, TYPE and normal; h, q, colors and the surcharge U
        ''' keep their defaults in the clones.
        ''' </summary>
        Public Shared Function CloneBasic(ByRef L As List(Of MeshTriangle)) As List(Of MeshTriangle)
            CloneBasic = New List(Of MeshTriangle)
            For Each MyT As MeshTriangle In L
                CloneBasic.Add(MyT.CloneBasic)
            Next
            Return CloneBasic
        End Function
        Public Function CloneBasic() As MeshTriangle
            CloneBasic = New MeshTriangle
            CloneBasic.N1 = N1
            CloneBasic.N2 = N2
            CloneBasic.N3 = N3
            CloneBasic.TYPE = TYPE
            Copy_Node3D(Normal, CloneBasic.Normal)
            Return CloneBasic
        End Function
        ''' <summary>
        ''' The surcharge is converted only when one has been assigned.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u1 As ModMain.UnitConversion, ByRef DoRound As Boolean)
            h1 *= u1.L : h2 *= u1.L : h3 *= u1.L
            q1 *= u1.S : q2 *= u1.S : q3 *= u1.S
            If U Is Nothing Then Exit Sub
            U.ModifyUnits(u1, DoRound)
        End Sub
        Public Function IsDegenerate() As Boolean
            ' Any repeated index collapses the triangle, e.g. (4,4,7) or (4,7,4).
            Return N1 = N2 Or N2 = N3 Or N3 = N1
        End Function
        'checks whether the triangle N1-N2-N3 touches T2 along a triangle side
        Public Function IsConnectedTo(ByRef T2 As MeshTriangle) As Boolean
            ' Counts how many of T2's indices occur among this triangle's. Exactly 2 means one
            ' shared edge: (1,2,3) against (2,3,5) gives 2 and True, while an identical triangle
            ' gives 3 and False.
            Dim kk As Integer = 0
            Dim MyL As New List(Of Integer)({N1, N2, N3})
            If MyL.Contains(T2.N1) Then kk = kk + 1
            If MyL.Contains(T2.N2) Then kk = kk + 1
            If MyL.Contains(T2.N3) Then kk = kk + 1
            If kk = 2 Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Function OrientationMatchesXY(ByRef T2 As MeshTriangle, Optional ByRef TOL As Double = 0.05) As Boolean
            ' Signs are dropped, so normals facing opposite ways still match, and Z is not
            ' compared; with the default TOL, X parts of 0.70 and -0.73 pass.
            If Math.Abs(Math.Abs(T2.Normal.X) - Math.Abs(Normal.X)) > TOL Then Return False
            If Math.Abs(Math.Abs(T2.Normal.Y) - Math.Abs(Normal.Y)) > TOL Then Return False
            Return True
        End Function
        Public Function BaseElevation(ByRef v As List(Of NODE)) As Double
            ' Lowest Z of the three referenced nodes; GetBaseEL builds a wall's base elevation
            ' from these values.
            Return Math.Min(Math.Min(v(N1).Z, v(N2).Z), v(N3).Z)
        End Function
        Public Function TopElevation(ByRef v As List(Of NODE)) As Double
            Return Math.Max(Math.Max(v(N1).Z, v(N2).Z), v(N3).Z)
        End Function
        Public Sub SetUniformAreaSurcharge(ByRef v As List(Of NODE), ByRef BuildingBaseEL As Double)
            ' Single load level taken as the mean of the three corner values, e.g. q 10, 20, 30
            ' gives 20.
            Dim sNew As Double = (q1 + q2 + q3) / 3.0#
            U = New UniformAreaSurcharge
            ' The polygon is the triangle's plan outline, with three X and Y entries, and one
            ' active, permanent load level placed at BuildingBaseEL.
            ReDim U.X(2)
            ReDim U.Y(2)
            ReDim U.IsActive(0)
            ReDim U.qZ(0)
            ReDim U.Z(0)
            U.IsPerm = True
            U.IsActive(0) = True
            U.X(0) = v(N1).X : U.X(1) = v(N2).X : U.X(2) = v(N3).X
            U.Y(0) = v(N1).Y : U.Y(1) = v(N2).Y : U.Y(2) = v(N3).Y
            U.qZ(0) = sNew
            U.Z(0) = BuildingBaseEL
            U.MyColor = Color.FromArgb(100, Color.Orange)
            ' The outline is reversed when it is not clockwise, so every surcharge polygon leaves
            ' here with clockwise winding.
            If Path_IsClockWise(U.X, U.Y) = False Then
                Array_ReverseOrder(U.X)
                Array_ReverseOrder(U.Y)
            End If

        End Sub
        ''' <summary>
        ''' Requires U to exist, normally from SetUniformAreaSurcharge, because U.qZ is read without
        ''' a check.
        ''' </summary>
        Public Sub SetUniformAreaSurchargeColorFromMaxLimit(ByRef MyI As ProjectInformation)
            ' The reference maximum is 5 for UnitSystem 1 or lower, 250 for 2, and 250 times the
            ' stress converter above 2. It is then raised to ExtrudedStructure.qMax if that is
            ' larger, e.g. qZ 125 over qmax 250 gives a ratio of 0.5.
            Dim qmax As Double = 5.0#
            If MyI.UnitSystem > 1 Then
                qmax = 250.0#
                If MyI.UnitSystem > 2 Then
                    qmax *= DetermineUnitConvertorStress(2, MyI.UnitSystem)
                End If
            End If
            qmax = Math.Max(ExtrudedStructure.qMax, qmax)
            Dim myRatio As Double = U.qZ(0) / qmax
            U.MyColor = Color.FromArgb(100, interpolatedColor(myRatio))
        End Sub
        Public Function IntersectionNodesForSection(ByRef NC As NODE, ByRef THETArad As Double, ByRef vp As List(Of NODE)) As List(Of NODE)
            IntersectionNodesForSection = New List(Of NODE)
            Dim pt As New NODE(False)
            Dim d, d0 As Double
            'N1 - N2
            d0 = Math.Sqrt((vp(N2).X - vp(N1).X) ^ 2.0# + (vp(N2).Y - vp(N1).Y) ^ 2.0#)
            If VectorLineSegmentIntersect(NC, THETArad, vp(N1), vp(N2), pt, False) Then
                d = Math.Sqrt((pt.X - vp(N1).X) ^ 2.0# + (pt.Y - vp(N1).Y) ^ 2.0#)
                ' Linear interpolation along the edge: with end Z values 0 and 10 and d/d0 = 0.3,
                ' the hit gets Z = 3.
                pt.Z = vp(N1).Z + (vp(N2).Z - vp(N1).Z) * d / d0
                IntersectionNodesForSection.Add(pt)
            End If
            'N1-N3
            d0 = Math.Sqrt((vp(N3).X - vp(N1).X) ^ 2.0# + (vp(N3).Y - vp(N1).Y) ^ 2.0#)
            If VectorLineSegmentIntersect(NC, THETArad, vp(N1), vp(N3), pt, False) Then
                d = Math.Sqrt((pt.X - vp(N1).X) ^ 2.0# + (pt.Y - vp(N1).Y) ^ 2.0#)
                pt.Z = vp(N1).Z + (vp(N3).Z - vp(N1).Z) * d / d0
                IntersectionNodesForSection.Add(pt)
            End If
            'N2-N3
            d0 = Math.Sqrt((vp(N3).X - vp(N2).X) ^ 2.0# + (vp(N3).Y - vp(N2).Y) ^ 2.0#)
            If VectorLineSegmentIntersect(NC, THETArad, vp(N2), vp(N3), pt, False) Then
                d = Math.Sqrt((pt.X - vp(N2).X) ^ 2.0# + (pt.Y - vp(N2).Y) ^ 2.0#)
                pt.Z = vp(N2).Z + (vp(N3).Z - vp(N2).Z) * d / d0
                IntersectionNodesForSection.Add(pt)
            End If
            'also, transform the coordinates of the found intersection nodes
            If IntersectionNodesForSection.Count > 0 Then
                For I As Integer = 0 To IntersectionNodesForSection.Count - 1
                    MoveNode(IntersectionNodesForSection.Item(I), -NC.X, -NC.Y)
                    Rotate_Coordinates(IntersectionNodesForSection.Item(I), 0, 0, -THETArad)
                    MoveNode(IntersectionNodesForSection.Item(I), NC.X, NC.Y)
                Next
            End If
        End Function
        ''' <summary>
        ''' Draws the cut as a polyline in section coordinates from IntersectionNodesForSection and
        ''' does nothing when the triangle is not crossed.
        ''' </summary>
        Public Sub DrawIntersectedTriangleSection(ByRef g As Graphics, ByRef NC As NODE, ByRef angRAD As Double, ByRef vp As List(Of NODE), ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef MyPen As Pen)
            Dim MyInter As New List(Of NODE)
            MyInter = IntersectionNodesForSection(NC, angRAD, vp)
            If MyInter.Count = 0 Then Exit Sub
            Dim p(MyInter.Count - 1) As PointF
            For I As Integer = 0 To MyInter.Count - 1
                ' Section X maps to screen X from MyG.Xmin, and Z maps to screen Y measured down
                ' from MyG.Ymax, so higher elevations appear higher on screen.
                p(I).X = Xo + (MyInter(I).X - MyG.Xmin) * MyG.ScaleX
                p(I).Y = Yo + (MyG.Ymax - MyInter(I).Z) * MyG.ScaleY
            Next
            Dim MyPath As New Drawing2D.GraphicsPath
            MyPath.AddLines(p)
            g.DrawPath(MyPen, MyPath)
            MyPath.Dispose()
        End Sub
        'checks whether the current mesh triangle intersects a BEAM/SLAB/FOOTING section zone
        'VP are all problem nodes
        Public Function IsWithinZone(ByRef xWall As Double, ByRef yWall As Double, ByRef THETArad As Double, ByRef PlusZone As Double, ByRef MinusZone As Double, ByRef VP As List(Of NODE), ByRef Xmin As Double, ByRef Xmax As Double) As Boolean
            Dim ANGdeg As Double = DEG(THETArad)
            ' Two points offset from the wall point perpendicular to the wall direction, by
            ' PlusZone on one side and MinusZone on the other, bound the strip.
            Dim WallInLeft As Node3D = OffSetNode(xWall, yWall, 0, PlusZone, ANGdeg + 90, 0)
            Dim WallInRight As Node3D = OffSetNode(xWall, yWall, 0, -MinusZone, ANGdeg + 90, 0)
            ' These are new Node3D copies, so the transform below leaves the shared node list VP
            ' untouched.
            Dim VP2 As List(Of Node3D) = Me.ReturnNodeList(VP)
            For I As Integer = 0 To VP2.Count - 1
                ' The first vertex found inside the strip decides the result: all three vertices
                ' are moved into wall-local coordinates and tested against Xmin to Xmax.
                If PointIsWithinStrip(WallInLeft, WallInRight, THETArad, VP2(I)) Then
                    'yes: check if the x-coordinate of at least one node is within Xmin-Xmax zone
                    TransformCoordinatesXrefNodes(VP2, xWall, yWall, ANGdeg, False)
                    For I2 As Integer = 0 To VP2.Count - 1
                        If VP2(I2).X >= Xmin And VP2(I2).X <= Xmax Then
                            Return True
                        End If
                    Next
                    Return False
                End If
            Next
            'check whether the intersection of a strip defined by wall-zone and triangle
            Dim mid As New NODE(False)
            mid.X = xWall : mid.Y = yWall
            Dim pINTER As New List(Of NODE)
            pINTER = Me.IntersectionNodesForSection(mid, THETArad, VP)
            If pINTER.Count > 0 Then
                'yes: check if at least one node is within Xmin-Xmax zone
                For I As Integer = 0 To pINTER.Count - 1
                    If pINTER(I).X >= Xmin And pINTER(I).X <= Xmax Then
                        Return True
                    End If
                Next
                Return False
            Else
                Return False
            End If
        End Function
        Public Function ReturnNodeList(ByRef v As List(Of NODE)) As List(Of Node3D)
            '\\\\\\\\\\\\\\\\\\\\returns the triangle nodes (3) transformed to Node3D
            Dim N3_1 As New Node3D
            N3_1.X = v(N1).X : N3_1.Y = v(N1).Y : N3_1.Z = v(N1).Z
            ReturnNodeList = New List(Of Node3D)
            ReturnNodeList.Add(N3_1)
            Dim N3_2 As New Node3D
            N3_2.X = v(N2).X : N3_2.Y = v(N2).Y : N3_2.Z = v(N2).Z
            ReturnNodeList.Add(N3_2)
            Dim N3_3 As New Node3D
            N3_3.X = v(N3).X : N3_3.Y = v(N3).Y : N3_3.Z = v(N3).Z
            ReturnNodeList.Add(N3_3)
        End Function
        Public Function ReturnVertexList(ByRef v As List(Of NODE)) As List(Of Vertex)
            '\\\\\\\\\\\\\\\\\\\\returns the triangle nodes (3) transformed to Vertex
            Dim V1 As New Vertex
            V1.x = v(N1).X : V1.y = v(N1).Y : V1.z = v(N1).Z
            ReturnVertexList = New List(Of Vertex)
            ReturnVertexList.Add(V1)
            Dim V2 = New Vertex
            V2.x = v(N2).X : V2.y = v(N2).Y : V2.z = v(N2).Z
            ReturnVertexList.Add(V2)
            Dim V3 As New Vertex
            V3.x = v(N3).X : V3.y = v(N3).Y : V3.z = v(N3).Z
            ReturnVertexList.Add(V3)
        End Function
        ''' <summary>
        ''' Only the surcharge polygon is rotated about REFpt; the node indices and shared
        ''' coordinates stay as they are, and without a surcharge nothing changes.
        ''' </summary>
        Public Sub Rotate(ByVal REFpt As NODE, ByRef ANGrad As Double)
            If U Is Nothing = False Then
                Rotate_CoordinatesMult(U.X, U.Y, REFpt.X, REFpt.Y, ANGrad)
            End If
        End Sub
        Public Function PointIsWithin(ByRef MyPT As Node3D) As Boolean
            ' Requires a surcharge, since its plan polygon is the region tested; Z of the point is
            ' ignored.
            Return PointInPolygon(U.X, U.Y, MyPT.X, MyPT.Y)
        End Function
        Public Function MatchesTriangleSide(ByRef T2 As MeshTriangle) As Boolean
            ' Counts all nine index pairs, so unlike IsConnectedTo a repeated index counts twice:
            ' a degenerate (1,1,2) against (1,5,6) also reaches 2.
            Dim kk As Integer = 0
            If N1 = T2.N1 Then kk += 1
            If N1 = T2.N2 Then kk += 1
            If N1 = T2.N3 Then kk += 1
            If N2 = T2.N1 Then kk += 1
            If N2 = T2.N2 Then kk += 1
            If N2 = T2.N3 Then kk += 1
            If N3 = T2.N1 Then kk += 1
            If N3 = T2.N2 Then kk += 1
            If N3 = T2.N3 Then kk += 1
            If kk = 2 Then
                Return True 'sharing a side
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Collects indices of element-type triangles (TYPE 0) that share an edge with this one
        ''' through IsConnectedTo; iT1 is skipped as this triangle's own position in L.
        ''' </summary>
        Public Function ReturnListOfMatchingBaseTriangles(ByRef iT1 As Integer, ByRef L As List(Of MeshTriangle)) As List(Of Integer)
            ReturnListOfMatchingBaseTriangles = New List(Of Integer)
            If L Is Nothing Then Return ReturnListOfMatchingBaseTriangles
            For I2 As Integer = 0 To L.Count - 1
                If I2 <> iT1 Then
                    If L(I2).TYPE = 0 Then
                        If IsConnectedTo(L(I2)) Then ReturnListOfMatchingBaseTriangles.Add(I2)
                    End If
                End If
            Next
        End Function

    End Class

    Partial Public Class ExtrudedWall
        Public Name As String            'wall name
        Public BaseEL As Double          'the elevation of the lowest node the extruded wall
        Public TopEL As Double           'the elevation of the highest node
        ''' <summary>
        ''' Indices into the triangle list passed to GetBaseEL, GetTopEL and SetBaseAndTopEL.
        ''' </summary>
        Public TLIST As New List(Of Integer)  'list of triangle indices
        Public NN1 As New NODE(False)
        Public NN2 As New NODE(False)
        ''' <summary>
        ''' Line loads per unit length: ModifyUnits scales them by force over length, and
        ''' SetLineLoads sets them.
        ''' </summary>
        Public LL As Double
        Public DL As Double
        Public Foot As New Footing(False)
        Public Type As Integer           'Never used. Left it here for compatibility with previous versions 0: Sub. 1: Grade Beam, 2: Pile Cap
        Public IsLocationType As Integer      '0: EXT  1: INT
        Public LoadBearingType As Integer     'As defined in MOD_DefineConstants.vb
        Public eCrit As Double = 0.003         'critical or design strain used to compute nominal design strength of the section
        Public MatCritIndex As Integer = -1    '-1: e_negligible_axial, controlled by stirrup yielding or transverse reinforcement
        '1: e_depends_on_axial   (tapered sections) controlled by extreme tensile reinforcement - compression-controlled
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            ' Elevations and end nodes scale as lengths and loads as force per length, e.g. a
            ' force factor of 2 and a length factor of 0.5 multiply LL and DL by 4.
            BaseEL *= U.L : TopEL *= U.L
            NN1.ModifyUnits(U.L, DoRound)
            NN2.ModifyUnits(U.L, DoRound)
            LL *= U.F / U.L
            DL *= U.F / U.L
            If Foot Is Nothing = False Then Foot.modifyunits(U, DoRound, Nothing)
        End Sub
        Public Shared Sub WriteListToXML(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of ExtrudedWall), Optional ByRef GENNAME As String = "ExtrudedWalls")
            ' Each wall's ID is its zero-based position in L, counted by C.
            w.WriteStartElement(GENNAME)
            w.WriteStartAttribute("ID", GENNAME)
            Dim C As Integer = -1
            For Each MyW As ExtrudedWall In L
                C += 1
                MyW.WriteToXML(w, C)
            Next
            w.WriteEndElement()
        End Sub
        'read from XML
        Public Shared Sub ReadListXML(ByRef w1 As System.Xml.XmlNodeList, ByRef L As List(Of MOD_ExtrudedStructure.ExtrudedWall))
            ' The list is replaced rather than appended to, and only children named ExtrudedWall
            ' are read.
            L.Clear()
            Dim MyNode As System.Xml.XmlNode
            For Each MyNode In w1
                Dim sName As String = MyNode.LocalName
                Select Case sName
                    Case "ExtrudedWall"
                        Dim NEW_W As New ExtrudedWall
                        NEW_W.ReadXML(MyNode.ChildNodes)
                        L.Add(NEW_W)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("ExtrudedWall")
            w.WriteStartAttribute("ID", ID)
            ' These element names must match the Case labels in ReadXML. Numbers go through CStr
            ' here and CDbl there, both using the current culture's number format.
            w.WriteElementString("Name", Name)
            w.WriteElementString("BaseEL", CStr(BaseEL))
            w.WriteElementString("TopEL", CStr(TopEL))
            WriteNode3ToXML(w, NN1, "NN1", "NN1")
            WriteNode3ToXML(w, NN2, "NN2", "NN2")
            w.WriteElementString("LL", CStr(LL))
            w.WriteElementString("DL", CStr(DL))
            WriteIntegerListToXML(w, "TLIST", TLIST, "LIST")
            If Foot Is Nothing = False Then Foot.WriteXML(w, "Foot", "Footing")
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef w1 As Xml.XmlNodeList)
            Dim MyNode As System.Xml.XmlNode
            ' Unknown elements are ignored and missing ones leave the field as it was, except
            ' Foot, which gets a new instance before reading.
            For Each MyNode In w1
                Dim sName As String = MyNode.LocalName
                Select Case sName
                    Case "Name" : Name = MyNode.InnerText
                    Case "BaseEL" : BaseEL = CDbl(MyNode.InnerText)
                    Case "TopEL" : TopEL = CDbl(MyNode.InnerText)
                    Case "NN1" : ReadNodeFromXML(MyNode, NN1)
                    Case "NN2" : ReadNodeFromXML(MyNode, NN2)
                    Case "LL" : LL = CDbl(MyNode.InnerText)
                    Case "DL" : DL = CDbl(MyNode.InnerText)
                    Case "TLIST" : ReadIntegerListFromXML(MyNode, TLIST)
                    Case "Foot" : Foot = New Footing(False) : Foot.ReadXML(MyNode)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Should run before SetLineLoads, which uses the height TopEL minus BaseEL.
        ''' </summary>
        Public Sub SetBaseAndTopEL(ByRef v As List(Of NODE), ByRef T As List(Of MeshTriangle))
            BaseEL = Me.GetBaseEL(v, T)
            TopEL = Me.GetTopEL(v, T)
        End Sub
        Public Sub SetLineLoads(ByRef B As ExtrudedStructure)
            LL = 0
            ' LL is zeroed. DL is unit weight times thickness times wall height, clamped at zero,
            ' plus the same product over BasementH. E.g. gWall 24, tWall 0.3, height 3 and
            ' BasementH 2 give 21.6 + 14.4 = 36.
            DL = Math.Max(B.gWall * B.tWall * (TopEL - BaseEL), 0)
            DL += B.gWall * B.tWall * B.BasementH
        End Sub
        Public Function GetBaseEL(ByRef v As List(Of NODE), ByRef T As List(Of MeshTriangle)) As Double
            ' Minimum over all listed triangles' lowest node; an empty TLIST returns the default
            ' 0. Every index must be valid in T.
            If TLIST.Count > 0 Then
                GetBaseEL = T(TLIST(0)).BaseElevation(v)
                If TLIST.Count > 1 Then
                    For I As Integer = 1 To TLIST.Count - 1
                        GetBaseEL = Math.Min(GetBaseEL, T(TLIST(I)).BaseElevation(v))
                    Next
                End If
            End If
        End Function
        Public Function GetTopEL(ByRef v As List(Of NODE), ByRef T As List(Of MeshTriangle)) As Double
            ' Maximum over all listed triangles' highest node, with the same default 0 for an
            ' empty TLIST.
            If TLIST.Count > 0 Then
                GetTopEL = T(TLIST(0)).TopElevation(v)
                If TLIST.Count > 1 Then
                    For I As Integer = 1 To TLIST.Count - 1
                        GetTopEL = Math.Max(GetTopEL, T(TLIST(I)).TopElevation(v))
                    Next
                End If
            End If
        End Function
    End Class

End Module
