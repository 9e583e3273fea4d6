' Builds and manages a tunnel cross-section from user-drawn polylines: one external boundary
' (ExPolUser) and any number of internal ones (IntPolUser). SubdivideAreas runs the full pipeline
' in order: linearize the polylines, turn them into node lists that draw ids from the shared nodes
' registry, insert crossing nodes where boundaries meet, split the external area along each
' internal polyline, and cut the boundaries into control segments at flagged nodes. The nodes
' registry deduplicates points by coordinates rounded to 6 decimals, so equal ids mean the same
' location. The class also copies itself, persists to XML, rescales units, and maps a flat model
' index onto areas and linings.
Imports HelixPile.MOD_Tunnels

Class genericTunnelSection

    Public GroupSegments As Boolean = True
    ''' <summary>
    ''' Set to True only at the end of SubdivideAreas; copied and written to XML.
    ''' </summary>
    Public SectionIsGenerated As Boolean = False
    Public ExPolUser As New UserPolyline
    Public IntPolUser As New List(Of UserPolyline)
    ''' <summary>
    ''' Linearized form of ExPolUser, rebuilt by ExternalUserToLinear and read by
    ''' createExternalPolySegment. It is not copied by copyme or persisted, so it is only valid
    ''' after a pipeline run.
    ''' </summary>
    Private externalPolygon As New polygon(nothing)
    ''' <summary>
    ''' One linearized polygon per IntPolUser entry, in the same order; index j here becomes
    ''' polysegmentsIn(j).
    ''' </summary>
    Private internalSegments As New List(Of polygon)

    ''' <summary>
    ''' External boundary as mesh nodes. findInterfaces inserts crossing nodes into it in place, and
    ''' SubdivideAreas seeds Areas from a copy of it.
    ''' </summary>
    Public polysegmentEx As New MeshPolySegment
    ''' <summary>
    ''' Registry of unique points, where each node's id equals its index because new nodes get id
    ''' nodes.Count. findInterfaces and the Eliminate methods index it by id. It is cleared at the
    ''' start of each pipeline run so ids restart at 0, and it is neither copied nor persisted.
    ''' </summary>
    Dim nodes As New List(Of MeshNode)
    Dim polysegmentsIn As New List(Of MeshPolySegment)

    ''' <summary>
    ''' After SubdivideAreas, holds only the active pieces of the external area left after all
    ''' internal splits.
    ''' </summary>
    Public Areas As New List(Of MeshPolySegment)
    ''' <summary>
    ''' Pieces of the external boundary between IntersectNode-flagged nodes, built by
    ''' subdivideSegments. They are listed before ControlableSegmentsIn when ModelToGenericObject
    ''' counts linings.
    ''' </summary>
    Public ControlableSegmentsEx As New List(Of controlSegment)
    Public ControlableSegmentsIn As New List(Of controlSegment)

    ''' <summary>
    ''' Overwritten by CalculateScaleControlSegs as half the sum of the bounding-box width and
    ''' height, and multiplied by the factor in UpdateUnits.
    ''' </summary>
    Public Lmax As Double = 10
    Private soilLossAreas() As List(Of soilLossArea)

    ''' <summary>
    ''' Copies user data and results from oldsec. IntPolUser is cleared first, while Areas and both
    ''' control-segment lists are appended to. Lmax and polysegmentEx are not taken from oldsec.
    ''' </summary>
    Public Sub copyfrom(oldsec As genericTunnelSection)
        Me.SectionIsGenerated = oldsec.SectionIsGenerated
        Me.GroupSegments = oldsec.GroupSegments
        Me.ExPolUser = oldsec.ExPolUser.copyme
        Me.IntPolUser.Clear()
        For i As Integer = 0 To oldsec.IntPolUser.Count - 1
            Me.IntPolUser.Add(oldsec.IntPolUser(i).copyme)
        Next
        For i As Integer = 0 To oldsec.Areas.Count - 1
            Me.Areas.Add(oldsec.Areas(i).copyme)
        Next
        For i As Integer = 0 To oldsec.ControlableSegmentsEx.Count - 1
            Me.ControlableSegmentsEx.Add(oldsec.ControlableSegmentsEx(i).copyme)
        Next
        For i As Integer = 0 To oldsec.ControlableSegmentsIn.Count - 1
            Me.ControlableSegmentsIn.Add(oldsec.ControlableSegmentsIn(i).copyme)
        Next
    End Sub
    ''' <summary>
    ''' Returns a new section (typed Object) built from element-wise copyme calls on user polylines,
    ''' polysegmentEx, areas and control segments. The working state (nodes, polygons,
    ''' polysegmentsIn) starts empty in the copy; SubdivideAreas and CreateExternalInternalPolys
    ''' rebuild it from the user polylines.
    ''' </summary>
    Public Function copyme()
        Dim newObj As New genericTunnelSection
        newObj.SectionIsGenerated = Me.SectionIsGenerated
        newObj.GroupSegments = Me.GroupSegments
        newObj.Lmax = Me.Lmax
        newObj.ExPolUser = Me.ExPolUser.copyme
        For i As Integer = 0 To Me.IntPolUser.Count - 1
            newObj.IntPolUser.Add(Me.IntPolUser(i).copyme)
        Next
        newObj.polysegmentEx = Me.polysegmentEx.copyme
        For i As Integer = 0 To Me.Areas.Count - 1
            newObj.Areas.Add(Me.Areas(i).copyme)
        Next
        For i As Integer = 0 To Me.ControlableSegmentsEx.Count - 1
            newObj.ControlableSegmentsEx.Add(Me.ControlableSegmentsEx(i).copyme)
        Next
        For i As Integer = 0 To Me.ControlableSegmentsIn.Count - 1
            newObj.ControlableSegmentsIn.Add(Me.ControlableSegmentsIn(i).copyme)
        Next

        Return newObj
    End Function
    ''' <summary>
    ''' Fits all control-segment nodes into a Width by height view with a 10% margin. Example: a
    ''' bounding box with x from 0 to 10 and y from 0 to 5, drawn in a 500 by 300 view, gives centre
    ''' (5, 2.5), scale min(0.9*500/10, 0.9*300/5) = min(45, 54) = 45, and Lmax 7.5. A zero span
    ''' makes its term infinite under Double division, so the other term decides.
    ''' </summary>
    Public Sub CalculateScaleControlSegs(ByRef xc As Double, ByRef yc As Double, ByRef scale As Double, ByRef Width As Double, ByRef height As Double)
        ' The min and max start at opposite sentinels of plus and minus 1e6, so the first node
        ' seen replaces them. With no control segments they stay as they are: the centre comes out
        ' as (0, 0) and the spans as negative.
        Dim xmin As Double = 1.0E+6, xmax As Double = -1.0E+6, ymin As Double = 1.0E+6, ymax As Double = -1.0E+6
        For segmentID As Integer = 0 To Me.ControlableSegmentsEx.Count - 1
            For i As Integer = 0 To Me.ControlableSegmentsEx(segmentID).actualsegment.n.Count - 1
                xmin = Math.Min(xmin, Me.ControlableSegmentsEx(segmentID).actualsegment.n(i).x)
                xmax = Math.Max(xmax, Me.ControlableSegmentsEx(segmentID).actualsegment.n(i).x)
                ymin = Math.Min(ymin, Me.ControlableSegmentsEx(segmentID).actualsegment.n(i).y)
                ymax = Math.Max(ymax, Me.ControlableSegmentsEx(segmentID).actualsegment.n(i).y)
            Next
        Next
        For segmentID As Integer = 0 To Me.ControlableSegmentsIn.Count - 1
            For i As Integer = 0 To Me.ControlableSegmentsIn(segmentID).actualsegment.n.Count - 1
                xmin = Math.Min(xmin, Me.ControlableSegmentsIn(segmentID).actualsegment.n(i).x)
                xmax = Math.Max(xmax, Me.ControlableSegmentsIn(segmentID).actualsegment.n(i).x)
                ymin = Math.Min(ymin, Me.ControlableSegmentsIn(segmentID).actualsegment.n(i).y)
                ymax = Math.Max(ymax, Me.ControlableSegmentsIn(segmentID).actualsegment.n(i).y)
            Next
        Next

        xc = (xmin + xmax) / 2
        yc = (ymin + ymax) / 2
        scale = Math.Min(0.9 * Width / (xmax - xmin), 0.9 * height / (ymax - ymin))
        Me.Lmax = (xmax - xmin + ymax - ymin) / 2
    End Sub
    ''' <summary>
    ''' Writes one genericTunnelSection element with ID as an attribute. The Boolean and Double
    ''' values are converted to text implicitly. ReadFromXML recognizes child elements only by these
    ''' element names, so a renamed tag here must be renamed there too. GroupSegments is not
    ''' written.
    ''' </summary>
    Public Sub WriteToXML(ByRef v As Xml.XmlWriter, ByRef ID As String)

        v.WriteStartElement("genericTunnelSection") 'begin
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("SectionIsGenerated", Me.SectionIsGenerated)
        v.WriteElementString("Lmax", Me.Lmax)

        Me.ExPolUser.WriteToXMLex(v, ID)
        For i As Integer = 0 To Me.IntPolUser.Count - 1
            Me.IntPolUser(i).WriteToXML(v, ID)
        Next
        Me.polysegmentEx.WriteToXML("ExArea", v, ID)
        For i As Integer = 0 To Me.Areas.Count - 1
            Me.Areas(i).WriteToXML(v, ID)
        Next

        For i As Integer = 0 To Me.ControlableSegmentsEx.Count - 1
            Me.ControlableSegmentsEx(i).WriteToXML("ControlableSegmentEx", v, ID)
        Next
        For i As Integer = 0 To Me.ControlableSegmentsIn.Count - 1
            Me.ControlableSegmentsIn(i).WriteToXML("ControlableSegmentIn", v, ID)
        Next

        v.WriteEndElement() 'end genericTunnelSection
    End Sub
    ''' <summary>
    ''' Dispatches on each child's LocalName and ignores names it does not know. InnerText is
    ''' converted implicitly to Boolean or Double, so unparsable text throws. IntPolUser and Areas
    ''' are cleared first, but control segments read here are appended to whatever the lists already
    ''' hold.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
        Dim x As Xml.XmlNode

        Me.IntPolUser.Clear()
        Me.Areas.Clear()

        For Each x In xl
            Select Case x.LocalName
                Case "SectionIsGenerated"
                    Me.SectionIsGenerated = x.InnerText
                Case "Lmax"
                    Me.Lmax = x.InnerText
                Case "UserPolylineEx"
                    Me.ExPolUser.ReadFromXML(x.ChildNodes)
                Case "UserPolyline"
                    Dim newObj As New UserPolyline
                    newObj.ReadFromXML(x.ChildNodes)
                    Me.IntPolUser.Add(newObj)
                Case "ExArea"
                    Dim newobj As New MeshPolySegment
                    newobj.ReadFromXML(x.ChildNodes)
                    Me.polysegmentEx = newobj
                Case "MeshPolySegment"
                    Dim newObj As New MeshPolySegment
                    newObj.ReadFromXML(x.ChildNodes)
                    Me.Areas.Add(newObj)
                Case "ControlableSegmentEx"
                    Dim newObj As New controlSegment
                    newObj.ReadFromXML(x.ChildNodes)
                    Me.ControlableSegmentsEx.Add(newObj)
                Case "ControlableSegmentIn"
                    Dim newObj As New controlSegment
                    newObj.ReadFromXML(x.ChildNodes)
                    Me.ControlableSegmentsIn.Add(newObj)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' The first vertex seeds the coordinate lists. Each later vertex extends them through addxy,
    ''' which is given the previous vertex's coordinates as its start. An empty pointlist yields an
    ''' empty polygon.
    ''' </summary>
    Public Sub ExternalUserToLinear()
        Dim xlin As New List(Of Double)
        Dim ylin As New List(Of Double)
        For i As Integer = 0 To ExPolUser.pointlist.Count - 1
            If i = 0 Then
                xlin.Add(ExPolUser.pointlist(i).x)
                ylin.Add(ExPolUser.pointlist(i).y)
            Else
                ExPolUser.pointlist(i).addxy(xlin, ylin, ExPolUser.pointlist(i - 1).x, ExPolUser.pointlist(i - 1).y)
            End If
        Next
        externalPolygon = New polygon(xlin, ylin)
    End Sub

    ''' <summary>
    ''' Each internal polyline is linearized independently, in the same way as the external one,
    ''' keeping the IntPolUser order.
    ''' </summary>
    Public Sub InternalUserToLinear()
        internalSegments.Clear()
        For j As Integer = 0 To IntPolUser.Count - 1
            Dim xlin As New List(Of Double)
            Dim ylin As New List(Of Double)
            For i As Integer = 0 To IntPolUser(j).pointlist.Count - 1
                If i = 0 Then
                    xlin.Add(IntPolUser(j).pointlist(i).x)
                    ylin.Add(IntPolUser(j).pointlist(i).y)
                Else
                    IntPolUser(j).pointlist(i).addxy(xlin, ylin, IntPolUser(j).pointlist(i - 1).x, IntPolUser(j).pointlist(i - 1).y)
                End If
            Next
            internalSegments.Add(New polygon(xlin, ylin))
        Next
    End Sub
    ''' <summary>
    ''' Forwards the stage count to every area and control segment so their per-stage arrays match.
    ''' </summary>
    Public Sub redimStg(Nstages)
        For i As Integer = 0 To Areas.Count - 1
            Areas(i).redimStg(Nstages)
        Next
        For i As Integer = 0 To ControlableSegmentsEx.Count - 1
            ControlableSegmentsEx(i).redimStg(Nstages)
        Next
        For i As Integer = 0 To ControlableSegmentsIn.Count - 1
            ControlableSegmentsIn(i).redimStg(Nstages)
        Next
    End Sub
    ''' <summary>
    ''' Cuts each boundary into pieces at nodes flagged IntersectNode. A flagged node ends the
    ''' current piece, if that piece has at least 2 nodes, and also starts the next one, so
    ''' neighbouring pieces share it. Example: a, b*, c, d*, e gives [a,b], [b,c,d] and [d,e]. A
    ''' flagged first node does not cut, because the piece then holds only 1 node.
    ''' </summary>
    Public Sub subdivideSegments()
        ControlableSegmentsEx.Clear()
        Dim actualsegment As New controlSegment
        For i As Integer = 0 To Me.polysegmentEx.n.Count - 1
            actualsegment.actualsegment.n.Add(polysegmentEx.n(i))
            If polysegmentEx.n(i).IntersectNode And actualsegment.actualsegment.n.Count > 1 Then
                ControlableSegmentsEx.Add(actualsegment.copyme)
                ' A fresh MeshPolySegment is assigned so that later nodes go into a new list, not
                ' into the one just stored via copyme.
                actualsegment.actualsegment = New MeshPolySegment
                actualsegment.actualsegment.n.Add(polysegmentEx.n(i))
            End If
        Next
        ' The trailing run after the last flagged node is kept only if it forms a segment of at
        ' least 2 nodes.
        If actualsegment.actualsegment.n.Count > 1 Then
            ControlableSegmentsEx.Add(actualsegment.copyme)
        End If

        ControlableSegmentsIn.Clear()
        ' Internal polylines are cut separately, so no piece spans two of them.
        For k As Integer = 0 To polysegmentsIn.Count - 1
            actualsegment = New controlSegment
            For i As Integer = 0 To Me.polysegmentsIn(k).n.Count - 1
                actualsegment.actualsegment.n.Add(polysegmentsIn(k).n(i))
                If polysegmentsIn(k).n(i).IntersectNode And actualsegment.actualsegment.n.Count > 1 Then
                    ControlableSegmentsIn.Add(actualsegment.copyme)
                    actualsegment.actualsegment = New MeshPolySegment
                    actualsegment.actualsegment.n.Add(polysegmentsIn(k).n(i))
                End If
            Next
            If actualsegment.actualsegment.n.Count > 1 Then
                ControlableSegmentsIn.Add(actualsegment.copyme)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs only the first half of the pipeline. The linearizing calls must come first because the
    ''' create methods read externalPolygon and internalSegments. Clearing nodes restarts the ids.
    ''' No intersections, areas or control segments are produced here.
    ''' </summary>
    Public Sub CreateExternalInternalPolys()
        Call Me.ExternalUserToLinear()
        Call Me.InternalUserToLinear()
        nodes.Clear()
        polysegmentsIn.Clear()
        Call Me.createExternalPolySegment()
        Call Me.createInternalPolySegments()
    End Sub
    ''' <summary>
    ''' Full pipeline. Areas starts as one copy of the external boundary, taken after
    ''' calculateInterfacePoints has inserted the crossing nodes, so its ids match those in
    ''' polysegmentsIn. For each internal polyline, every active area that shares exactly two node
    ''' ids with it is split in two and deactivated. Areas sharing any other number of ids stay
    ''' unchanged.
    ''' </summary>
    Public Sub SubdivideAreas()
        Call Me.ExternalUserToLinear()
        Call Me.InternalUserToLinear()
        nodes.Clear()
        polysegmentsIn.Clear()
        Call Me.createExternalPolySegment()
        Call Me.createInternalPolySegments()
        Call Me.calculateInterfacePoints()
        Me.Areas.Clear()
        Me.Areas.Add(Me.polysegmentEx.copyme)
        Dim i As Integer
        For z As Integer = 0 To polysegmentsIn.Count - 1
            ' New pieces are appended only after the pass over Areas ends, so the same internal
            ' polyline never splits them again. Later internal polylines do see them.
            Dim newareas As New List(Of MeshPolySegment)
            For i = 0 To Areas.Count - 1
                If Areas(i).Active Then
                    Dim intersections As New List(Of MeshNode)
                    ' The area's nodes form the outer loop, so intersections lists the shared
                    ' nodes in the area's own order. DivideAreaWithSegment relies on this, because
                    ' it expects intersections(0) to be met first when walking oldarea.
                    For iz As Integer = 0 To Me.Areas(i).n.Count - 1
                        For ez As Integer = 0 To Me.polysegmentsIn(z).n.Count - 1
                            If Me.polysegmentsIn(z).n(ez).id = Me.Areas(i).n(iz).id Then
                                intersections.Add(Me.polysegmentsIn(z).n(ez))
                            End If
                        Next
                    Next
                    If intersections.Count = 2 Then
                        Call Me.DivideAreaWithSegment(Me.Areas(i), Me.polysegmentsIn(z), intersections, newareas)
                        Me.Areas(i).Active = False
                    End If
                End If
            Next
            For j As Integer = 0 To newareas.Count - 1
                Me.Areas.Add(newareas(j))
            Next
        Next
        ' Uses the IntersectNode flags set by calculateInterfacePoints to build both lists of
        ' control segments.
        Call subdivideSegments()
        i = 0
        ' The index advances only when an area is kept, because RemoveAt shifts the later items
        ' down.
        While i <= Me.Areas.Count - 1
            If Not Me.Areas(i).Active Then
                Me.Areas.RemoveAt(i)
            Else
                i += 1
            End If
        End While
        SectionIsGenerated = True
    End Sub
    ''' <summary>
    ''' Splits oldarea along the part of segment between the two shared nodes. i1 and i2 are their
    ''' positions in segment, and both stay 0 if an id is not found. Example: area P,Q,R,S,P cut by
    ''' the path Q,X,S gives A = P,Q,X,S,P and B = S,X,Q,R,S.
    ''' </summary>
    Sub DivideAreaWithSegment(ByRef oldarea As MeshPolySegment, ByRef segment As MeshPolySegment, intersections As List(Of MeshNode), ByRef newareas As List(Of MeshPolySegment))
        Dim A As New MeshPolySegment
        Dim B As New MeshPolySegment
        Dim n As New List(Of MeshNode)
        Dim oppositedir As Boolean = False

        Dim i1 As Integer, i2 As Integer
        For i = 0 To segment.n.Count - 1
            If segment.n(i).id = intersections(0).id Then i1 = i
            If segment.n(i).id = intersections(1).id Then i2 = i
        Next
        ' If the second shared node comes first along segment, the path is reversed and both
        ' positions are mirrored so that i1 <= i2. Example: Count 5 with i1=3 and i2=1 becomes
        ' i1=1 and i2=3.
        If i2 < i1 Then
            oppositedir = True
            i1 = segment.n.Count - 1 - i1
            i2 = segment.n.Count - 1 - i2
        End If

        For i = 0 To segment.n.Count - 1
            If oppositedir Then
                n.Add(segment.n(segment.n.Count - 1 - i))
            Else
                n.Add(segment.n(i))
            End If
        Next

        ' Stage 1 copies area nodes to A until intersections(0) is reached. Stage 2 sends nodes to
        ' B until intersections(1), then closes B with n(i2). Stage 3 sends the rest to A. The
        ' shared nodes themselves come only from the cut path n.
        Dim stage As Integer = 1
        For i = 0 To oldarea.n.Count - 1
            If stage = 1 Then
                If oldarea.n(i).id = intersections(0).id Then
                    ' A follows the cut forward from i1 to i2, while B gets the same nodes
                    ' backward, from i2 to i1.
                    For z As Integer = i1 To i2
                        A.n.Add(n(z))
                        B.n.Add(n(i2 - (z - i1)))
                    Next
                    stage = 2
                Else
                    A.n.Add(oldarea.n(i))
                End If
            ElseIf stage = 2 Then
                If oldarea.n(i).id = intersections(1).id Then
                    B.n.Add(n(i2))
                    stage = 3
                Else
                    B.n.Add(oldarea.n(i))
                End If
            ElseIf stage = 3 Then
                A.n.Add(oldarea.n(i))
            End If
        Next
        newareas.Add(A)
        newareas.Add(B)


    End Sub
    ''' <summary>
    ''' Tests the external boundary against each internal one, then each pair of internal boundaries
    ''' once (j &gt; i). Because nodes are inserted in place, later pairs see the nodes added by
    ''' earlier ones. No boundary is tested against itself.
    ''' </summary>
    Public Sub calculateInterfacePoints()
        For i As Integer = 0 To polysegmentsIn.Count - 1
            Call findInterfaces(polysegmentEx, polysegmentsIn(i))
        Next
        For i As Integer = 0 To polysegmentsIn.Count - 1
            For j As Integer = i + 1 To polysegmentsIn.Count - 1
                Call findInterfaces(polysegmentsIn(i), polysegmentsIn(j))
            Next
        Next
    End Sub
    Sub sortinternalsegments()
    End Sub

    ''' <summary>
    ''' Each vertex gets its id from the registry, so equal rounded coordinates on different
    ''' boundaries share an id. The MeshNode objects created here are separate from the registry's
    ''' instances, which is why findInterfaces sets IntersectNode on both.
    ''' </summary>
    Sub createExternalPolySegment()
        Dim nlst As New List(Of MeshNode)
        Dim x As Double, y As Double

        For i As Integer = 0 To Me.externalPolygon.points2d.Count - 1
            x = Me.externalPolygon.x(i)
            y = Me.externalPolygon.y(i)
            nlst.Add(New MeshNode(CheckIfExistingElseNewPoint(x, y), x, y, 0))
        Next
        Me.polysegmentEx = New MeshPolySegment(nlst)
    End Sub
    ''' <summary>
    ''' Builds one node list per internal polygon in the same way as the external one, so
    ''' polysegmentsIn(j) matches internalSegments(j).
    ''' </summary>
    Sub createInternalPolySegments()
        Dim nlst As New List(Of MeshNode)
        Dim x As Double, y As Double

        For j As Integer = 0 To Me.internalSegments.Count - 1
            nlst = New List(Of MeshNode)
            For i As Integer = 0 To Me.internalSegments(j).points2d.Count - 1
                x = Me.internalSegments(j).x(i)
                y = Me.internalSegments(j).y(i)
                nlst.Add(New MeshNode(CheckIfExistingElseNewPoint(x, y), x, y, 0))
            Next
            Me.polysegmentsIn.Add(New MeshPolySegment(nlst))
        Next
    End Sub
    ''' <summary>
    ''' Appends the area's node coordinates, shifted by (xo, yo), to the caller's lists without
    ''' clearing them. The last node is skipped because the loop stops at Count-2.
    ''' </summary>
    Sub getAreaIds(ByVal areaId As Integer, ByRef xo As Double, ByRef yo As Double, ByRef xl As List(Of Double), ByRef yl As List(Of Double))
        For i As Integer = 0 To Areas(areaId).n.Count - 2
            xl.Add(xo + Areas(areaId).n(i).x)
            yl.Add(yo + Areas(areaId).n(i).y)
        Next
    End Sub
    ''' <summary>
    ''' ro is the total thickness of the linings before liningid. Example: thicknesses 0.3, 0.2 and
    ''' 0.1 with liningid 2 give ro 0.5 and a half-thickness of 0.05 passed to GetPolygon. The
    ''' offset loop then shifts every entry in xl and yl, including any the caller had already
    ''' added.
    ''' </summary>
    Sub getexSegmentIds(ByVal segId As Integer, ByVal liningid As Integer, ByRef xo As Double, ByRef yo As Double, ByRef xl As List(Of Double), ByRef yl As List(Of Double))
        Dim ro As Double = 0
        For k As Integer = 1 To liningid
            ro += ControlableSegmentsEx(segId).linings(k - 1).thickness
        Next
        ControlableSegmentsEx(segId).GetPolygon(ControlableSegmentsEx(segId).linings(liningid).thickness / 2, xl, yl, ro)

        For i As Integer = 0 To xl.Count - 1
            xl(i) = xl(i) + xo
            yl(i) = yl(i) + yo
        Next
    End Sub
    ''' <summary>
    ''' Delegates to the external control segment's GetPerimeterLine, with the reference point
    ''' passed unchanged.
    ''' </summary>
    Public Function GetCenterlineExternal(ByRef segID As Integer, ByRef Xref As Double, ByRef Yref As Double) As PerimeterLine
        Return Me.ControlableSegmentsEx(segID).GetPerimeterLine(Xref, Yref)
    End Function
    Public Function GetCenterlineInternal(ByRef segID As Integer, ByRef Xref As Double, ByRef Yref As Double) As PerimeterLine
        Return Me.ControlableSegmentsIn(segID).GetPerimeterLine(Xref, Yref)
    End Function
    ''' <summary>
    ''' Same as getexSegmentIds, but ro is fixed at 0, so inner linings are not offset by the
    ''' thickness of the linings before them.
    ''' </summary>
    Sub getinSegmentIds(ByVal segId As Integer, ByVal liningid As Integer, ByRef xo As Double, ByRef yo As Double, ByRef xl As List(Of Double), ByRef yl As List(Of Double))
        Me.ControlableSegmentsIn(segId).GetPolygon(Me.ControlableSegmentsIn(segId).linings(liningid).thickness / 2, xl, yl, 0)
        For i As Integer = 0 To xl.Count - 1
            xl(i) = xl(i) + xo
            yl(i) = yl(i) + yo
        Next
    End Sub
    ''' <summary>
    ''' Multiplies every stored length by convL, working state included, so geometry stays
    ''' consistent without rerunning the pipeline. Example: a factor of 1000 turns Lmax 10 into
    ''' 10000. Only the node geometry of control segments is scaled here.
    ''' </summary>
    Public Sub UpdateUnits(ByRef convL As Double)
        ExPolUser.updateUnits(convL)
        For i As Integer = 0 To IntPolUser.Count - 1
            IntPolUser(i).updateUnits(convL)
        Next
        Lmax *= convL

        externalPolygon.updateUnits(convL)
        For i As Integer = 0 To internalSegments.Count - 1
            internalSegments(i).updateUnits(convL)
        Next

        polysegmentEx.updateUnits(convL)
        For i As Integer = 0 To polysegmentsIn.Count - 1
            polysegmentsIn(i).updateUnits(convL)
        Next

        For i As Integer = 0 To Me.nodes.Count - 1
            nodes(i).x *= convL
            nodes(i).y *= convL
        Next
        For i As Integer = 0 To Me.Areas.Count - 1
            Areas(i).updateUnits(convL)
        Next
        For i As Integer = 0 To ControlableSegmentsEx.Count - 1
            ControlableSegmentsEx(i).actualsegment.updateUnits(convL)
        Next
        For i As Integer = 0 To ControlableSegmentsIn.Count - 1
            ControlableSegmentsIn(i).actualsegment.updateUnits(convL)
        Next
    End Sub
    ''' <summary>
    ''' Read-only version of findInterfaces. It returns the crossing and touching points as new
    ''' nodes with id 0 and changes neither the registry nor p1 or p2. Edge pairs whose endpoint ids
    ''' match, in either direction, are skipped.
    ''' </summary>
    Function getInterfaces(p1 As MeshPolySegment, p2 As MeshPolySegment)
        Dim newnodes As New List(Of MeshNode)
        For i = 0 To p1.n.Count - 2
            For j As Integer = 0 To p2.n.Count - 2
                If p1.n(i).id = p2.n(j).id And p1.n(i + 1).id = p2.n(j + 1).id Then
                ElseIf p1.n(i).id = p2.n(j + 1).id And p1.n(i + 1).id = p2.n(j).id Then
                Else
                    Dim intersection = SegmentsIntersecting(New MeshSegment(p1.n(i), p1.n(i + 1)), New MeshSegment(p2.n(j), p2.n(j + 1)))
                    If intersection(0) = 0 Then
                    ElseIf intersection(0) = 1 Then
                    ElseIf intersection(0) = 2 Then
                        If intersection(1) = 1 And intersection(2) = 1 Then
                            newnodes.Add(New MeshNode(0, p2.n(j).x, p2.n(j).y, 0))
                        ElseIf intersection(1) = 1 And intersection(2) = 2 Then
                            newnodes.Add(New MeshNode(0, p2.n(j + 1).x, p2.n(j + 1).y, 0))
                        ElseIf intersection(1) = 2 And intersection(2) = 1 Then
                            newnodes.Add(New MeshNode(0, p1.n(i).x, p1.n(i).y, 0))
                        ElseIf intersection(1) = 2 And intersection(2) = 2 Then
                            newnodes.Add(New MeshNode(0, p1.n(i + 1).x, p1.n(i + 1).y, 0))
                        End If
                    ElseIf intersection(0) = 3 Then
                        newnodes.Add(New MeshNode(0, intersection(1), intersection(2), 0))
                    ElseIf intersection(0) = 4 Then
                    End If
                End If
            Next
        Next
        Return newnodes
    End Function
    ''' <summary>
    ''' While loops are used because the bounds are read again on each pass. VB For bounds are fixed
    ''' at the start, whereas the Eliminate methods insert nodes into p1 and p2, and the shortened
    ''' edges created that way are then tested too.
    ''' </summary>
    Sub findInterfaces(p1 As MeshPolySegment, p2 As MeshPolySegment)
        Dim i As Integer = 0
        While i <= p1.n.Count - 2
            Dim j As Integer = 0
            While j <= p2.n.Count - 2
                If p1.n(i).id = p2.n(j).id And p1.n(i + 1).id = p2.n(j + 1).id Then
                ElseIf p1.n(i).id = p2.n(j + 1).id And p1.n(i + 1).id = p2.n(j).id Then
                Else
                    Dim intersection = SegmentsIntersecting(New MeshSegment(p1.n(i), p1.n(i + 1)), New MeshSegment(p2.n(j), p2.n(j + 1)))
                    If intersection(0) = 0 Then
                    ElseIf intersection(0) = 1 Then
                        EliminateCollinearSegments(intersection, i, j)
                    ElseIf intersection(0) = 2 Then
                        'an endpoint of one segment lies on the other segment
                        EliminateEndpoints(intersection, i, j, p1, p2)
                    ElseIf intersection(0) = 3 Then
                        EliminateIntersection(intersection(1), intersection(2), i, j, p1, p2)
                    ElseIf intersection(0) = 4 Then
                        'overlapping segments
                        If p1.n(i).id = p2.n(j).id Then
                            ' The flag is set on the registry node and on both polysegment
                            ' instances, because nodes built by the create methods are distinct
                            ' objects that share only the id.
                            nodes(p1.n(i).id).IntersectNode = True
                            p1.n(i).IntersectNode = True
                            p2.n(j).IntersectNode = True
                        End If
                        If p1.n(i).id = p2.n(j + 1).id Then
                            nodes(p1.n(i).id).IntersectNode = True
                            p1.n(i).IntersectNode = True
                            p2.n(j + 1).IntersectNode = True
                        End If
                        If p1.n(i + 1).id = p2.n(j).id Then
                            nodes(p1.n(i + 1).id).IntersectNode = True
                            p1.n(i + 1).IntersectNode = True
                            p2.n(j).IntersectNode = True
                        End If
                        If p1.n(i + 1).id = p2.n(j + 1).id Then
                            nodes(p1.n(i + 1).id).IntersectNode = True
                            p1.n(i + 1).IntersectNode = True
                            p2.n(j + 1).IntersectNode = True
                        End If
                    End If
                End If
                j += 1
            End While
            i += 1
        End While
    End Sub
    Public Sub EliminateCollinearSegments(intersec, i, z)
    End Sub
    ''' <summary>
    ''' Code {2, a, b}: a = 1 means an endpoint of p2's edge lies inside p1's edge, so that endpoint
    ''' goes into p1 after position i. a = 2 is the reverse case, with insertion into p2. b chooses
    ''' the edge's first (1) or second (2) endpoint. The id is looked up again so that the registry
    ''' instance is inserted.
    ''' </summary>
    Public Sub EliminateEndpoints(intersec As Object, i As Integer, z As Integer, ByRef p1 As MeshPolySegment, ByRef p2 As MeshPolySegment)
        If intersec(1) = 1 And intersec(2) = 1 Then
            Dim idout As Double = CheckIfExistingElseNewPoint(p2.n(z).x, p2.n(z).y, 0)
            p1.n.Insert(i + 1, nodes(idout))
            nodes(idout).IntersectNode = True
        ElseIf intersec(1) = 1 And intersec(2) = 2 Then
            Dim idout As Double = CheckIfExistingElseNewPoint(p2.n(z + 1).x, p2.n(z + 1).y, 0)
            p1.n.Insert(i + 1, nodes(idout))
            nodes(idout).IntersectNode = True
        ElseIf intersec(1) = 2 And intersec(2) = 1 Then
            Dim idout As Double = CheckIfExistingElseNewPoint(p1.n(i).x, p1.n(i).y, 0)
            p2.n.Insert(z + 1, nodes(idout))
            nodes(idout).IntersectNode = True
        ElseIf intersec(1) = 2 And intersec(2) = 2 Then
            Dim idout As Double = CheckIfExistingElseNewPoint(p1.n(i + 1).x, p1.n(i + 1).y, 0)
            p2.n.Insert(z + 1, nodes(idout))
            nodes(idout).IntersectNode = True
        End If
    End Sub
    ''' <summary>
    ''' Inserts one registry node into both boundaries just after the crossing edges, so both hold
    ''' the same instance. Example: edges (0,0)-(2,0) and (1,-1)-(1,1) give Ta = Tb = 0.5, and the
    ''' node (1,0) is inserted into both.
    ''' </summary>
    Public Sub EliminateIntersection(x As Double, y As Double, i As Integer, z As Integer, ByRef p1 As MeshPolySegment, ByRef p2 As MeshPolySegment)
        Dim idout As Double = CheckIfExistingElseNewPoint(x, y, 0)
        nodes(idout).IntersectNode = True
        p1.n.Insert(i + 1, nodes(idout))
        p2.n.Insert(z + 1, nodes(idout))
    End Sub
    ''' <summary>
    ''' Linear search comparing coordinates rounded to 6 decimals: 1.0000004 matches an existing 1,
    ''' but 1.0000006 rounds to 1.000001 and does not. A miss appends a node whose id is the current
    ''' count, which keeps id equal to index.
    ''' </summary>
    Function CheckIfExistingElseNewPoint(x, y, Optional correctMeshD = True)
        For i As Integer = 0 To nodes.Count - 1
            If Math.Round(nodes(i).x, 6) = Math.Round(x, 6) And Math.Round(nodes(i).y, 6) = Math.Round(y, 6) Then
                Return nodes(i).id
            End If
        Next

        nodes.Add(New MeshNode(nodes.Count, x, y, 0))
        Return nodes(nodes.Count - 1).id
    End Function
    ''' <summary>
    ''' Returns an array whose first element is the case. 0 means no contact, 1 a collinear overlap,
    ''' 2 an endpoint of one edge inside the other (plus which one), 3 an interior crossing followed
    ''' by x and y, and 4 contact only at endpoints. The result is Integer() except in case 3, which
    ''' is Double().
    ''' </summary>
    Function SegmentsIntersecting(seg1 As MeshSegment, seg2 As MeshSegment)

        Dim KSMALL As Double = 0.0000001
        Dim A, B, C, D As MeshNode
        A = seg1.n1 : B = seg1.n2 : C = seg2.n1 : D = seg2.n2

        Dim u As New MeshNode(0, B.x - A.x, B.y - A.y, 0)
        Dim v As New MeshNode(0, D.x - C.x, D.y - C.y, 0)
        Dim w As New MeshNode(0, C.x - A.x, C.y - A.y, 0)

        ' With u = B-A, v = D-C and w = C-A, D1 near 0 means the edges are parallel, and Da near 0
        ' also means C lies on line AB. KSMALL is an absolute threshold, so its effect depends on
        ' the coordinate scale.
        Dim D1 As Double = cross2D(u, v)
        Dim Da As Double = cross2D(w, u)
        Dim Db As Double = cross2D(w, v)

        'case of equal segments in opposite direction
        If A.x = D.x And A.y = D.y And B.x = C.x And B.y = C.y Then
            Return New Integer() {0}

            'Case of similarly oriented segments
        ElseIf A.x = C.x And A.y = C.y And B.x = D.x And B.y = D.y Then
            Return New Integer() {0}
            'Segments are parallel
        ElseIf Math.Abs(D1) <= KSMALL And Math.Abs(Da) <= KSMALL Then
            If 0 <= dotProduct(w, u) And dotProduct(w, u) <= dotProduct(u, u) Or
            0 <= dotProduct(w, v) And dotProduct(w, v) <= dotProduct(v, v) Then
                'intersecting/overlapping segments
                Return New Integer() {1}
            Else
                Return New Integer() {0}
            End If

        ElseIf Math.Abs(D1) <= KSMALL And Not Da = 0 Then
            Return New Integer() {0}

        Else
            ' Solving A + Ta*u = C + Tb*v gives Ta = Db/D1 and Tb = Da/D1. Rounding to 8 decimals
            ' lets endpoint hits compare exactly with 0 and 1; for example, 0.999999999 becomes 1.
            Dim Ta = Math.Round(Db / D1, 8)
            Dim Tb = Math.Round(Da / D1, 8)
            'parameters Ta, Tb represent proportions of intersection point position from A to B and C to D respectively
            'Case of coinciding segments order AB DC or AB CD
            If (Ta = 1 Or Ta = 0) And (Tb = 1 Or Tb = 0) Then
                Return New Integer() {4}
                'scenaria of coincidence of endpoints
            ElseIf Ta = 1 And (0 < Tb And Tb < 1) Then  'A==D
                Return New Integer() {2, 2, 2}
            ElseIf Ta = 0 And (0 < Tb And Tb < 1) Then    'A==C
                Return New Integer() {2, 2, 1}
            ElseIf Tb = 1 And (0 < Ta And Ta < 1) Then  'B==D
                Return New Integer() {2, 1, 2}
            ElseIf Tb = 0 And (0 < Ta And Ta < 1) Then  'B==C
                Return New Integer() {2, 1, 1}
            ElseIf D1 <> 0 And (0 <= Ta And Ta <= 1) And (0 <= Tb And Tb <= 1) Then
                'case interior points intersection, may either i=be actual lines or point like
                Dim x, y As Double
                ' If an edge is vertical or horizontal, the computed coordinate is replaced with
                ' that edge's exact fixed value, so the new node lies exactly on it.
                x = Math.Round(A.x + Ta * u.x, 7) : y = Math.Round(A.y + Ta * u.y, 7)
                If A.x = B.x Then x = A.x
                If A.y = B.y Then y = A.y
                If C.x = D.x Then x = C.x
                If C.y = D.y Then y = C.y
                Return New Double() {3, x, y}
            Else
                Return New Integer() {0}
            End If
        End If

    End Function
    ''' <summary>
    ''' Dot product of two points treated as vectors, used for the overlap projection tests.
    ''' </summary>
    Function dotProduct(u, v)
        Return (u.x * v.x + u.y * v.y)
    End Function
    ''' <summary>
    ''' z-component of the 2D cross product; it is zero for parallel vectors.
    ''' </summary>
    Function cross2D(u, v)
        Return (u.x * v.y - u.y * v.x)
    End Function


    'numberofSegmentPoints = True returns the actual segment points, False returns the lining (regardless of number of stages each lining has)
    Public Function ModelToGenericObject(ByRef id As Integer, Optional ByRef SectionId As Integer = 0, Optional numberofSegmentPoints As Boolean = False)

        SectionId = -1
        If id <= Areas.Count - 1 Then 'not a segment in p
            Return Areas(id)
        ElseIf True Then
            Dim count As Integer = 0

            For i As Integer = 0 To Me.ControlableSegmentsEx.Count - 1
                For j As Integer = 0 To Me.ControlableSegmentsEx(i).linings.Count - 1
                    If id - Me.Areas.Count = count Then
                        SectionId = Me.ControlableSegmentsEx(i).linings(j).SectionId
                        If numberofSegmentPoints Then
                            Return Me.ControlableSegmentsEx(i).actualsegment.n
                        Else
                            Return Me.ControlableSegmentsEx(i).linings(j)
                        End If
                    End If
                    count += 1
                Next
            Next

            Dim nEx = count
            Dim count2 As Integer = 0
            For i As Integer = 0 To Me.ControlableSegmentsIn.Count - 1
                For j As Integer = 0 To Me.ControlableSegmentsIn(i).linings.Count - 1
                    If id - Me.Areas.Count - nEx = count2 Then
                        SectionId = Me.ControlableSegmentsIn(i).linings(j).SectionId
                        If numberofSegmentPoints Then
                            Return Me.ControlableSegmentsIn(i).actualsegment.n
                        Else
                            Return Me.ControlableSegmentsIn(i).linings(j)
                        End If
                    End If
                    count2 += 1
                Next
            Next
        End If
        MsgBox("could not find tunnel Model region!")
        Return 0
    End Function
    ''' <summary>
    ''' Writes stiffAdjust(k) into stage k of every lining, in both external and internal segments.
    ''' stiffAdjust must have at least as many entries as each lining's stage array, otherwise the
    ''' indexing throws.
    ''' </summary>
    Sub adjustLiningStiffness(ByRef stiffAdjust As List(Of Double))
        For i As Integer = 0 To Me.ControlableSegmentsEx.Count - 1
            For j As Integer = 0 To Me.ControlableSegmentsEx(i).linings.Count - 1
                For k As Integer = 0 To Me.ControlableSegmentsEx(i).linings(j).stg_StiffnessAdjust.GetUpperBound(0)
                    Me.ControlableSegmentsEx(i).linings(j).stg_StiffnessAdjust(k) = stiffAdjust(k)
                Next

            Next
        Next
        For i As Integer = 0 To Me.ControlableSegmentsIn.Count - 1
            For j As Integer = 0 To Me.ControlableSegmentsIn(i).linings.Count - 1
                For k As Integer = 0 To Me.ControlableSegmentsIn(i).linings(j).stg_StiffnessAdjust.GetUpperBound(0)
                    Me.ControlableSegmentsIn(i).linings(j).stg_StiffnessAdjust(k) = stiffAdjust(k)
                Next
            Next
        Next
    End Sub
End Class
