' Holds a station's plan outline as a list of alignment nodes, together with the design settings
' that go with it, and turns that outline into geometry, screen drawings and XML. Outlines are
' built around PointOfRef by edditRectangle, addRectangle and AddCircle, or by appending nodes one
' at a time. GenerateNodes then expands arc nodes into a dense point list through
' SubwayAlignment.ArcPoints. Draw paints both the raw nodes and that polyline, and stores the
' widened outline in MyDetect. Clone and CloneList make independent copies of nodes and stations,
' and WriteXMLlist writes each station through WriteToXML.
Partial Module MOD_SubwayAlignment
    Partial Public Class AlignmentNode

        ''' <summary>
        ''' Returns Nothing for a Nothing list rather than an empty one, so callers must check for
        ''' it; otherwise every entry is replaced by a new AlignmentNode made by Clone.
        ''' </summary>
        Shared Function CloneList(ByRef L As List(Of AlignmentNode)) As List(Of AlignmentNode)
            If L Is Nothing Then Return Nothing
            Dim Lout As New List(Of AlignmentNode)
            For Each M As AlignmentNode In L
                Lout.Add(M.Clone)
            Next
            Return Lout
        End Function

        Function Clone() As AlignmentNode
            Dim ND As New AlignmentNode
            ' Point is duplicated through its own Clone, while Shape, StationX and GroundEL are
            ' assigned directly.
            ND.Point = Point.Clone
            ND.Shape = Shape
            ND.StationX = StationX
            ND.GroundEL = GroundEL
            Return ND
        End Function
    End Class
    Partial Public Class StationTemplate
        Public Name As String
        ''' <summary>
        ''' Passed unchanged to SubwayAlignment.ArcPoints by GenerateNodes for every arc it expands.
        ''' </summary>
        Public Multiplier As Integer = 10
        Public Azimuth As Double = 0
        Public AngleFromX As Double = 0
        ''' <summary>
        ''' Anchor for the shape builders: edditRectangle centres its rectangle here, addRectangle
        ''' starts its rectangle here and rotates about it, and AddCircle centres its circle here.
        ''' </summary>
        Public PointOfRef As New MOD_RC_Slab.Node3D
        ''' <summary>
        ''' Outline nodes in order; GenerateNodes treats Shape 0 as a straight vertex and Shape 1 as
        ''' an arc node, and drops any other Shape value.
        ''' </summary>
        Public Points As New List(Of AlignmentNode)

        Public Depth As Double = 0
        Public EL_BASE As Double
        Public GENERAL_SHAPE_TYPE As Integer
        Public Const Shape_Rectangle = 0
        Public Const Shape_Arc = 1
        Public Const Shape_User = 2

        Public width As Double
        Public Length As Double
        Public Radius As Double
        Public ArcNumber As Integer = 0
        ''' <summary>
        ''' Every completed Draw replaces its GRP with the pen-widened outline; Clone does not copy
        ''' it, so a clone starts with the new DetectionPath from this initializer.
        ''' </summary>
        Public MyDetect As New DetectionPath
        Public StationLengthPosition As Double
        Public MyColor As Color = Drawing.Color.DarkViolet
        Public CONSTRUCTION_TYPE As Integer
        Public Const TYPE_SOE = 0
        Public Const TYPE_SINGLE_TUNNEL = 1
        Public Const TYPE_SEM_TUNNEL_DOUBLE = 2
        Public TUNNEL_SECTION_TAG As String
        Public WALL_SECTION_TAG As String = ""
        Public TYPE_SUPPORT As Integer = 1

        Public WALL_EMBED_TYPE As Integer = 0
        Public Const EMBED_IN_ROCK = 0
        Public Const EMBED_MIN_BELOW_EXC = 1

        Public WallEmbedUserRock As Double = -1
        Public RelationToTunnelingWorks As Integer = RelationToTunnel_Intercepts
        Public Const RelationToTunnel_Intercepts = 0
        Public Const RelationToTunnel_OnTop = 1
        Public Const RelationToTunnel_Adjacent = 2
        Public SupportElMode As Integer
        Public Const SupportMode_AUTO = 0
        Public Const SupportMode_USER_EL = 1
        Public Const SupportMode_USER_H = 2
        Public SupportUserH As Double = -1
        ''' <summary>
        ''' Clone copies these values into the clone's own lists, so editing one station's support
        ''' list does not change the other's.
        ''' </summary>
        Public SupportELS As New List(Of Double)
        Public SupportDepths As New List(Of Double)
        Public ExcavateToCloseRock As Integer = 0
        Public Const ExcavateToCloseRock_AUTO = 0
        Public Const ExcavateToCloseRock_NO = 1
        Public TopElevation As Double = -10000
        Public WaterElevation As Double = -10000
        Public WallTypeMode As Integer = 0
        Public Const WallTypeModeDS = 0
        Public Const WallTypeModeAvailable = 1
        Public Const WallTypeModeUser = 2
        Public WallTypeUser As Integer = 2

        Public LocationIsFixed As Boolean

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Uses a copy of the given node as the reference point and takes its Z as Depth; all other
        ''' fields keep their defaults.
        ''' </summary>
        Public Sub New(ByRef PointOfRef2 As MOD_RC_Slab.Node3D)
            PointOfRef = PointOfRef2.Clone
            Depth = PointOfRef2.Z
        End Sub

        ''' <summary>
        ''' Follows the same Nothing-in, Nothing-out rule as AlignmentNode.CloneList, with each
        ''' station deep-copied by Clone.
        ''' </summary>
        Shared Function CloneList(ByRef L As List(Of StationTemplate)) As List(Of StationTemplate)
            If L Is Nothing Then Return Nothing
            Dim Lout As New List(Of StationTemplate)
            For Each M As StationTemplate In L
                Lout.Add(M.Clone)
            Next
            Return Lout
        End Function

        ''' <summary>
        ''' Copies settings field by field, so a new field must also be added here or the clone
        ''' keeps its default. PointOfRef and Points are cloned rather than shared; if Points is
        ''' Nothing, the clone's Points becomes Nothing.
        ''' </summary>
        Function Clone() As StationTemplate
            Dim ST As New StationTemplate
            ST.Name = Name
            ST.Multiplier = Multiplier
            ST.Azimuth = Azimuth
            ST.AngleFromX = AngleFromX
            ST.PointOfRef = PointOfRef.Clone
            ST.Depth = Depth
            ST.Length = Length
            ST.width = width
            ST.Radius = Radius
            ST.ArcNumber = ArcNumber
            ST.StationLengthPosition = StationLengthPosition
            ST.Points = AlignmentNode.CloneList(Points)
            ST.MyColor = MyColor
            ST.TUNNEL_SECTION_TAG = TUNNEL_SECTION_TAG
            ST.CONSTRUCTION_TYPE = CONSTRUCTION_TYPE
            ST.WALL_SECTION_TAG = WALL_SECTION_TAG
            ST.EL_BASE = EL_BASE
            ST.GENERAL_SHAPE_TYPE = GENERAL_SHAPE_TYPE
            ST.TYPE_SUPPORT = TYPE_SUPPORT
            ST.RelationToTunnelingWorks = RelationToTunnelingWorks
            ST.WallEmbedUserRock = WallEmbedUserRock
            ST.WALL_EMBED_TYPE = WALL_EMBED_TYPE
            ST.SupportElMode = SupportElMode
            ST.SupportELS.AddRange(SupportELS)
            ST.SupportDepths.AddRange(SupportDepths)
            ST.SupportUserH = SupportUserH
            ST.ExcavateToCloseRock = ExcavateToCloseRock
            ST.TopElevation = TopElevation
            ST.WaterElevation = WaterElevation
            ST.WallTypeMode = WallTypeMode
            ST.WallTypeUser = WallTypeUser
            ST.LocationIsFixed = LocationIsFixed
            Return ST
        End Function

        ''' <summary>
        ''' Despite the name, appends a new straight node (Shape 0) at the end of Points rather than
        ''' replacing the last one.
        ''' </summary>
        Sub SetLastPoint(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            Dim PT As New MOD_RC_Slab.Node3D
            PT.X = x
            PT.Y = y
            PT.Z = z
            Points.Add(New AlignmentNode(PT, 0))
        End Sub
        Public Sub removeLastPoint()
            ' On an empty Points the index is -1, and RemoveAt throws ArgumentOutOfRangeException,
            ' so callers need at least one node.
            Points.RemoveAt(Points.Count - 1)
        End Sub

        Public Sub AddPoint(ByVal Point1 As MOD_RC_Slab.Node3D, ByVal Alignment1 As Integer)
            Points.Add(New AlignmentNode(Point1, Alignment1))
        End Sub
        ''' <summary>
        ''' Replaces the whole outline with a closed axis-aligned rectangle centred on PointOfRef at
        ''' its Z, with width along X and height along Y; / divides as floating point, so width 5
        ''' gives X offsets of ±2.5.
        ''' </summary>
        Public Sub edditRectangle(ByRef width As Integer, ByRef height As Integer, ByRef angle As Double)
            Dim X1 = PointOfRef.X
            Dim y1 = PointOfRef.Y
            Dim z1 = PointOfRef.Z
            Points.Clear()
            Dim PT As New MOD_RC_Slab.Node3D
            PT.Z = z1
            ' PT's coordinates at the five Adds run top-left, bottom-left, bottom-right, top-right
            ' and back to top-left; for example, PointOfRef (10,20), width 4 and height 2 give
            ' (8,21), (8,19), (12,19), (12,21), (8,21).
            PT.X = X1 - width / 2
            PT.Y = y1 + height / 2
            Points.Add(New AlignmentNode(PT, 0))
            PT.Y = y1 - height / 2
            Points.Add(New AlignmentNode(PT, 0))
            PT.X = X1 + width / 2
            Points.Add(New AlignmentNode(PT, 0))
            PT.Y = y1 + height / 2
            Points.Add(New AlignmentNode(PT, 0))
            PT.X = X1 - width / 2
            PT.Y = y1 + height / 2
            Points.Add(New AlignmentNode(PT, 0))
        End Sub
        ''' <summary>
        ''' Appends to the existing outline without clearing it. The new part is a closed five-point
        ''' rectangle that starts at PointOfRef, runs Length along +X and Width centred on the
        ''' reference Y, and is then turned about PointOfRef by AngleFromX. With PointOfRef (0,0),
        ''' Length 10 and Width 4, the points before rotation are (0,-2), (10,-2), (10,2), (0,2),
        ''' (0,-2); Z is not set.
        ''' </summary>
        Sub addRectangle(ByRef Length As Double, ByRef Width As Double)
            Dim pts As New List(Of MOD_RC_Slab.Node3D)
            pts.Add(New MOD_RC_Slab.Node3D With {.X = PointOfRef.X, .Y = PointOfRef.Y - Width / 2})
            pts.Add(New MOD_RC_Slab.Node3D With {.X = PointOfRef.X + Length, .Y = PointOfRef.Y - Width / 2})
            pts.Add(New MOD_RC_Slab.Node3D With {.X = PointOfRef.X + Length, .Y = PointOfRef.Y + Width / 2})
            pts.Add(New MOD_RC_Slab.Node3D With {.X = PointOfRef.X, .Y = PointOfRef.Y + Width / 2})
            pts.Add(New MOD_RC_Slab.Node3D With {.X = PointOfRef.X, .Y = PointOfRef.Y - Width / 2})
            ' The whole list is rotated in one call before the points become nodes, so the stored
            ' nodes are already rotated.
            Rotate_CoordinatesMult(pts, PointOfRef.X, PointOfRef.Y, AngleFromX)
            For i As Integer = 0 To pts.Count - 1
                Points.Add(New AlignmentNode(pts(i), 0))
            Next
        End Sub
        ''' <summary>
        ''' Appends, without clearing, a closed polygon on a circle of MyRadius around PointOfRef,
        ''' with one vertex every 45 degrees and Z not set. Every node is marked Shape 1 so that
        ''' GenerateNodes expands it as arcs.
        ''' </summary>
        Public Sub AddCircle(ByRef MyRadius As Double)
            Dim PointList As List(Of MOD_RC_Slab.Node3D)
            PointList = New List(Of MOD_RC_Slab.Node3D)
            Dim Angle1 As Double = 45 * Math.PI / 180
            Dim StartAngle As Double = 0
            ' Stops one step short of a full turn so the start angle is not produced twice; the
            ' closing point is instead copied from the first one below.
            Dim D2 As Double = 360 * Math.PI / 180 - Angle1
            Dim D1 As Double = Angle1
            For i = StartAngle To D2 Step D1
                PointList.Add(New MOD_RC_Slab.Node3D With {.X = Me.PointOfRef.X + MyRadius * Math.Cos(i), .Y = Me.PointOfRef.Y + MyRadius * Math.Sin(i)})
            Next
            PointList.Add(New MOD_RC_Slab.Node3D With {.X = PointList(0).X, .Y = PointList(0).Y})
            ' Reversing puts the points in decreasing-angle order, so with Y up the outline runs
            ' clockwise from angle 0 back to angle 0.
            PointList.Reverse()
            For i As Integer = 0 To PointList.Count - 1
                Points.Add(New AlignmentNode(PointList(i), 1))
            Next
        End Sub
        ''' <summary>
        ''' Turns Points into the polyline that is drawn. Straight nodes are copied, and consecutive
        ''' duplicates in plan, as judged by NodesMatchPlan, are skipped. A Shape 1 node followed by
        ''' another node becomes the centre of an arc from the previous node to the next one, with
        ''' the arc points coming from SubwayAlignment.ArcPoints. Points needs at least one node,
        ''' since Points(0) is read first.
        ''' </summary>
        Function GenerateNodes() As List(Of MOD_RC_Slab.Node3D)
            Dim PTs As New List(Of MOD_RC_Slab.Node3D)
            PTs.Add(Points(0).Point.Clone)
            Dim i2 As Integer
            For i = 1 To Points.Count - 1
                ' i2 indexes the last output point, which each new point is checked against.
                i2 = PTs.Count - 1
                Select Case Points(i).Shape
                    Case 0
                        If NodesMatchPlan(PTs(i2), Points(i).Point, False) Then Continue For
                        PTs.Add(Points(i).Point.Clone)
                    Case 1
                        If i < Points.Count - 1 Then
                            If Points(i).Shape = 1 Then
                                Try
                                    Dim p1 = Points(i - 1).Point.Clone
                                    Dim P2 = Points(i + 1).Point.Clone
                                    Dim center = Points(i).Point.Clone
                                    ' Example: nodes A (Shape 0), C (Shape 1) and B give an arc
                                    ' from A to B around C. A is already in PTs, so a first arc
                                    ' point matching A is dropped, as is a last one matching B,
                                    ' and B is then added once.
                                    Dim ptsout As List(Of MOD_RC_Slab.Node3D) = SubwayAlignment.ArcPoints(p1, P2, center, Points(i).Shape, Multiplier)
                                    If ptsout IsNot Nothing Then


                                        If NodesMatchPlan(PTs(i2), ptsout(0), False) Then ptsout.RemoveAt(0)
                                        If NodesMatchPlan(ptsout(ptsout.Count - 1), Points(i + 1).Point, True) Then ptsout.RemoveAt(ptsout.Count - 1)
                                        PTs.AddRange(ptsout)
                                        i2 = PTs.Count - 1
                                        If NodesMatchPlan(PTs(i2), Points(i + 1).Point, False) = False Then
                                            PTs.Add(Points(i + 1).Point.Clone)
                                        End If
                                        ' Changing the counter inside a VB For loop carries into
                                        ' the next pass, so the node after the arc, already used
                                        ' as its end point, is not processed again.
                                        i += 1
                                    Else
                                        ' If ArcPoints returns Nothing, the centre node is kept as
                                        ' a plain vertex, and the next node is handled on its own
                                        ' pass.
                                        If NodesMatchPlan(PTs(i2), Points(i).Point, False) = False Then PTs.Add(Points(i).Point.Clone)
                                    End If
                                Catch ex As Exception

                                    ' Any failure in the arc expansion, such as indexing an empty
                                    ' arc list, falls back to treating the node as a plain vertex
                                    ' instead of aborting the outline.
                                    If NodesMatchPlan(PTs(i2), Points(i).Point, False) = False Then PTs.Add(Points(i).Point.Clone)
                                End Try
                            Else
                                If NodesMatchPlan(PTs(i2), Points(i).Point, False) = False Then PTs.Add(Points(i).Point.Clone)
                            End If
                        Else
                            ' A Shape 1 node in last place has no following node, so it becomes
                            ' the arc's end point, the node before it the centre and the one
                            ' before that the start. With only two nodes there is no start, and
                            ' the node is simply appended.
                            If Points.Count > 2 Then
                                Dim p1 = Points(i - 2).Point.Clone
                                Dim P2 = Points(i).Point.Clone
                                Dim center = Points(i - 1).Point.Clone
                                Dim ptsout As List(Of MOD_RC_Slab.Node3D) = SubwayAlignment.ArcPoints(p1, P2, center, Points(i).Shape, Multiplier)


                                ' AddLimitedArchPoints appends the arc into PTs using the centre
                                ' node; i2 is then refreshed so the end point is compared with the
                                ' new last output point.
                                If ptsout IsNot Nothing Then SubwayAlignment.AddLimitedArchPoints(PTs, ptsout, Points(i - 1).Point)
                                i2 = PTs.Count - 1
                                If NodesMatchPlan(PTs(i2), Points(i).Point, False) = False Then PTs.Add(Points(i).Point.Clone)

                            Else
                                i2 = PTs.Count - 1
                                If NodesMatchPlan(PTs(i2), Points(i).Point, False) = False Then PTs.Add(Points(i).Point.Clone)
                            End If
                        End If
                End Select
            Next
            Return PTs

        End Function
        ''' <summary>
        ''' The MyColor parameter shadows the field of the same name, so the pen uses the caller's
        ''' colour, not the station's stored one.
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics, ByVal MyG As MODgraphs.GraphSetting, ByVal MyColor As Color)
            Dim MyPen As Pen
            MyPen = New Pen(MyColor, 3)
            MyPen.DashStyle = Drawing2D.DashStyle.Solid

            On Error GoTo L0
            Dim X1, X2, y1, y2 As Integer
            Dim GRAPH_PATH As New Drawing2D.GraphicsPath
            For i = 0 To Points.Count - 1

                ' World-to-screen mapping: X is offset from Xmin, and Y is flipped from Ymax
                ' because screen Y grows downward; the -3 centres the 6-pixel marker. For example,
                ' X 12 with Xmin 10 and ScaleX 5 gives 7, so the marker spans 7 to 13.
                X1 = (Points(i).Point.X - MyG.Xmin) * MyG.ScaleX - 3
                y1 = (MyG.Ymax - Points(i).Point.Y) * MyG.ScaleY - 3
                g.DrawEllipse(MyPen, X1, y1, 6, 6)
                ArcNumber = 0
            Next

            ' The lines follow the generated polyline, so arcs appear as their expanded points,
            ' while the markers above sit on the raw nodes.
            Dim pts = GenerateNodes()
            For i = 1 To pts.Count - 1
                X1 = (pts(i - 1).X - MyG.Xmin) * MyG.ScaleX
                X2 = (pts(i).X - MyG.Xmin) * MyG.ScaleX
                y1 = (MyG.Ymax - pts(i - 1).Y) * MyG.ScaleY
                y2 = (MyG.Ymax - pts(i).Y) * MyG.ScaleY
                GRAPH_PATH.AddLine(X1, y1, X2, y2)
                g.DrawLine(MyPen, X1, y1, X2, y2)
            Next
            MyDetect.GRP = New System.Drawing.Drawing2D.GraphicsPath
            GRAPH_PATH.CloseFigure()

            ' Widening by the 3-pixel pen turns the closed outline into a band of that width in
            ' screen coordinates, and that band is what MyDetect.GRP ends up holding.
            GRAPH_PATH.Widen(MyPen)
            MyDetect.GRP.AddPath(GRAPH_PATH, True)
L0:
            ' Reached both on the normal path and after an error; AddPath appended GRAPH_PATH's
            ' figures to MyDetect.GRP, so disposing GRAPH_PATH here leaves that copy intact.
            If GRAPH_PATH IsNot Nothing Then GRAPH_PATH.Dispose()
            MyPen.Dispose()
        End Sub

        ''' <summary>
        ''' Returns node i's Shape code as GenerateNodes reads it; an index outside Points throws.
        ''' </summary>
        Public Function Shape(ByRef i As Integer) As Integer
            Return Points(i).Shape
        End Function


        ''' <summary>
        ''' Writes one GENNAME element holding a RoadRef entry for each inner list through
        ''' MOD_XML.WriteIntegerListToXML. An empty outer list yields just the wrapper, and unlike
        ''' WriteXMLlist, L must not be Nothing.
        ''' </summary>
        Shared Sub WriteXmlRoadref(ByRef w As Xml.XmlWriter, ByRef L As List(Of List(Of Integer)), Optional ByRef GENNAME As String = "StationRoadRefList")
            w.WriteStartElement(GENNAME)
            Dim i = -1
            For Each Lint In L
                i += 1
                MOD_XML.WriteIntegerListToXML(w, "RoadRef", Lint, "List")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' A Nothing list is written as an empty wrapper with ID "List"; otherwise each station
        ''' receives its zero-based position as its ID, so the IDs in the file run 0, 1, 2 in list
        ''' order.
        ''' </summary>
        Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of StationTemplate), Optional ByRef GENNAME As String = "StationTemplateList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            If L IsNot Nothing Then
                Dim i = -1
                For Each ST In L
                    i += 1
                    ST.WriteToXML(w, i)
                Next
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Writes the station as one element with an ID attribute. Numbers and Booleans are
        ''' converted to strings implicitly, MyColor is stored as its ARGB integer, and
        ''' RelationToTunnelingWorks is stored under the name RelationshipToTunnelingWorks, so a
        ''' reader has to use these element names.
        ''' </summary>
        Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("StationTemplate", ID)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Multiplier", Multiplier)
            w.WriteElementString("Azimuth", Azimuth)
            w.WriteElementString("AngleFromX", AngleFromX)
            MOD_XML.WriteNode3DToXML(w, PointOfRef, "PointOfRef", "REF")
            AlignmentNode.WriteXMLlist(w, Points, "Points")
            w.WriteElementString("Depth", Depth)
            w.WriteElementString("Width", width)
            w.WriteElementString("Length", Length)
            w.WriteElementString("ArcNumber", ArcNumber)
            w.WriteElementString("Radius", Radius)
            w.WriteElementString("MyColor", MyColor.ToArgb)
            w.WriteElementString("TUNNEL_SECTION_TAG", TUNNEL_SECTION_TAG)
            w.WriteElementString("CONSTRUCTION_TYPE", CONSTRUCTION_TYPE)
            w.WriteElementString("WALL_SECTION_TAG", WALL_SECTION_TAG)
            w.WriteElementString("EL_BASE", EL_BASE)
            w.WriteElementString("GENERAL_SHAPE_TYPE", GENERAL_SHAPE_TYPE)
            w.WriteElementString("RelationshipToTunnelingWorks", RelationToTunnelingWorks)
            w.WriteElementString("WallEmbedUserRock", WallEmbedUserRock)
            w.WriteElementString("SupportElMode", SupportElMode)
            MOD_XML.WriteDoubleListToXML(w, "SupportELS", SupportELS, "list")
            MOD_XML.WriteDoubleListToXML(w, "SupportDepths", SupportDepths, "List")
            w.WriteElementString("ExcavateToCloseRock", ExcavateToCloseRock)
            w.WriteElementString("TopElevation", TopElevation)
            w.WriteElementString("WaterElevation", WaterElevation)
            w.WriteElementString("WallTypeMode", WallTypeMode)
            w.WriteElementString("WallTypeUser", WallTypeUser)
            w.WriteElementString("LocationIsFixed", LocationIsFixed)
            w.WriteEndElement()
        End Sub

    End Class

End Module
