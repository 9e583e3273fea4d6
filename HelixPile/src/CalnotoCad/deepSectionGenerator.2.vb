' Builds the geometry of a deep-excavation cross section from stored inputs and round-trips those
' inputs through XML. generateFromProperties turns each of the left, middle and right
' ground-surface lists into an upper outline via generateEnvelope. It then joins the section
' limits, wall tops and outlines into the closed outer boundary, adds wall rectangles as
' breaklines and draws supports as polylines. Results go to outerBound and to the Friend lists
' generatorSurfaces, generatorSurfacesVertical and generatorBreaklines; these lists are only
' appended to, so a second call adds a second copy. exportToXML and importFromXML serialize the
' public properties only.
Imports OpenTK
Imports HelixPile.CalnotoCad
Imports System.Xml.Serialization

Namespace calnotoCad

    Public Class deepSectionGenerator

        Public Property pointArray As New List(Of HelixPile.CalnotoCad.sTopoPointType)
        Public Property outerBound As New HelixPile.CalnotoCad.sPolylineType

        ''' <summary>
        ''' Ground surfaces for the three zones; generateFromProperties builds one outline from each
        ''' list and also adds the polylines themselves to generatorSurfaces.
        ''' </summary>
        Public Property surfacesLeft As New List(Of sPolylineType)
        Public Property surfacesMid As New List(Of sPolylineType)
        Public Property surfacesRight As New List(Of sPolylineType)
        ''' <summary>
        ''' Added to generatorSurfaces with color 5 but never turned into an outline or used in the
        ''' outer boundary.
        ''' </summary>
        Public Property waterSurfaces As New List(Of HelixPile.CalnotoCad.sPolylineType)

        ''' <summary>
        ''' As used by generateFromProperties: x is the left face, W the width, top the crest level
        ''' and L the depth below top, so the wall is the rectangle from (x, top-L) to (x+W, top).
        ''' </summary>
        Public Class generatorWall
            Public Property x As Double
            Public Property top As Double
            Public Property L As Double
            Public Property W As Double
        End Class

        ''' <summary>
        ''' x and y give the start of the support, angle its direction in degrees, and Lfree and
        ''' Lfix the two successive lengths drawn from that start.
        ''' </summary>
        Public Class generatorSupport
            Public Property type As Integer
            Public Property x As Double
            Public Property y As Double
            Public Property angle As Double
            Public Property Lfree As Double
            Public Property Lfix As Double
            Public Property w As Double
        End Class

        Public Class LinearDensifier
            Public startPoint As sVertexType = New sVertexType
            Public endPoint As sVertexType = New sVertexType

            Public FirstLayerDistance As Double = 5
            Public FirstLayerDensity As Double = 1
            Public InitialLayerDistance As Double = 1
            Public NumberOfLayers As Integer = 5
            Public Falloff As Double = 0.7

            Public generateRadialStart As Boolean = True
            Public generateRadialEnd As Boolean = True
            Public generateBothSides As Boolean = True

        End Class

        Public Property supports As New List(Of generatorSupport)
        Public Property densifiers As New List(Of LinearDensifier)

        ''' <summary>
        ''' piLeft and piRight are the x of the two vertical boundary lines and piBottom the base
        ''' level of both; they also form the bottom corners of outerBound.
        ''' </summary>
        Public Property piLeft As Double
        Public Property piRight As Double
        Public Property piTop As Double
        Public Property piBottom As Double

        Public Property Wall0 As generatorWall
        Public Property Wall1 As generatorWall
        ''' <summary>
        ''' When False, Wall1 and the right outline are left out of the outer boundary, and the
        ''' right boundary line takes its height from the middle outline.
        ''' </summary>
        Public Property useRightWall As Boolean

        Public Property stepHorizontal As Double = 2.5
        Public Property stepVertical As Double = 2.5

        Public Property stepDensifyHorizontal As Double = 2.5
        Public Property stepDensifyVertical As Double = 2.5

        Public Property generateSimpleDTM As Boolean = False

        ''' <summary>
        ''' Output lists filled by generateFromProperties; as Friend fields they are skipped by
        ''' XmlSerializer.
        ''' </summary>
        Friend generatorSurfaces As New List(Of sPolylineType)
        Friend generatorSurfacesVertical As New List(Of sLineType)
        Friend generatorBreaklines As New List(Of sPolylineType)

        Friend breaklineEntitiesSource As New List(Of sPolylineType)


        ''' <summary>
        ''' Exposes a point list through vertexProvider by position index; it keeps a reference to
        ''' the caller's list, so later changes to that list show through.
        ''' </summary>
        Friend Class sorterContainer
            Implements vertexProvider

            Dim points As List(Of sTopoPointType)

            Public Sub New(ByRef inplist As List(Of sTopoPointType))
                points = inplist
            End Sub

            Public Function getPointByIndex(ByVal index As Integer) As searchableByPosition Implements vertexProvider.getPointByIndex
                Dim pt As sTopoPointType = points(index)
                Return pt
            End Function

            ''' <summary>
            ''' Indices are simply 0 to Count-1 in list order; an empty list gives an empty result.
            ''' </summary>
            Public Function getPointIndicesList() As List(Of Integer) Implements vertexProvider.getPointIndicesList
                Dim res As New List(Of Integer)
                For i As Integer = 0 To points.Count - 1
                    res.Add(i)
                Next
                Return res
            End Function

        End Class

        ''' <summary>
        ''' Returns the upper outline of a set of polylines: one vertex per distinct x, at the
        ''' highest y found there among all polyline vertices and all crossings between segments of
        ''' different polylines. Output z is always 0, and an empty input gives an empty list.
        ''' </summary>
        Friend Function generateEnvelope(ByRef polyList As List(Of sPolylineType)) As List(Of sVertexType)
            Dim rawIntersections As New List(Of sTopoPointType)

            For Each poly In polyList
                For Each vertex In poly.vertex
                    Dim word As New sTopoPointType(vertex)
                    rawIntersections.Add(word)
                Next

                ' Every ordered pair of distinct polylines is tested, so each crossing is found
                ' from both sides; the sweep below merges copies whose x values match exactly.
                For Each polyTarget In polyList

                    If poly IsNot polyTarget Then

                        For i1 As Integer = 0 To poly.maxVertex - 1
                            Dim seg1 = poly.getSegmentFromIndex(i1)
                            For i2 As Integer = 0 To polyTarget.maxVertex - 1
                                Dim seg2 = polyTarget.getSegmentFromIndex(i2)

                                Dim vt = seg1.calcIntersectionWithLineContained(seg2, True, 3)

                                If vt IsNot Nothing Then
                                    Dim word2 As New sTopoPointType(vt)
                                    rawIntersections.Add(word2)
                                End If

                            Next
                        Next

                    End If
                Next
            Next

            Dim v3index As New List(Of Integer)
            Dim vlist As New List(Of vertex3DBinarySearch.indexedVertex)
            For i As Integer = 0 To rawIntersections.Count - 1
                Dim p As sTopoPointType = rawIntersections(i)
                Dim vt As New vertex3DBinarySearch.indexedVertex(p.position, i)
                vlist.Add(vt)
            Next
            ' Sorting by x puts equal x values next to each other; v3index then holds positions
            ' into rawIntersections in x order.
            vlist.Sort(Function(p1, p2) p1.x.CompareTo(p2.x))

            For Each item In vlist
                v3index.Add(item.id)
            Next

            Dim envelope3end As New List(Of sVertexType)
            Dim minX As Double
            Dim minY As Double
            If rawIntersections.Count > 0 Then
                minX = rawIntersections(v3index(0)).position.x
                minY = rawIntersections(v3index(0)).position.y
            End If

            ' minX and minY track the current x group and its highest y; a larger x flushes that
            ' pair and starts a new group. Example: points (0,1), (0,3), (2,2) flush (0,3) when x
            ' reaches 2, then (2,2) is added after the loop.
            For Each mk In v3index

                Dim vh As sVertexType = rawIntersections(mk).position
                If vh.x > minX Then
                    Dim tp As New sVertexType(minX, minY, 0)
                    envelope3end.Add(tp)
                    minX = vh.x
                    minY = vh.y
                Else
                    minY = Math.Max(minY, vh.y)
                End If

            Next

            ' Flushes the last x group, which the loop itself never emits.
            If rawIntersections.Count > 0 Then
                Dim tp As New sVertexType(minX, minY, 0)
                envelope3end.Add(tp)
            End If

            Return envelope3end

        End Function

        ''' <summary>
        ''' Requires Wall0 to be set, and Wall1 too when useRightWall is True. It also needs
        ''' non-empty outlines for the surfaces read below, since vertex(0) and vertex(maxVertex)
        ''' are read directly.
        ''' </summary>
        Friend Sub generateFromProperties()

            Dim surfaceLeftMod As New sPolylineType With {.color = 9, .lineWeight = 30}
            surfaceLeftMod.addVertexArray(generateEnvelope(surfacesLeft))

            Dim surfaceCenterMod As New sPolylineType With {.color = 9, .lineWeight = 30}
            surfaceCenterMod.addVertexArray(generateEnvelope(surfacesMid))

            Dim surfaceRightMod As New sPolylineType With {.color = 9, .lineWeight = 30}
            surfaceRightMod.addVertexArray(generateEnvelope(surfacesRight))

            ' The source polylines are recolored in place and the same objects are added, so the
            ' input lists see the color change.
            For Each ss In surfacesLeft
                ss.color = 3
                generatorSurfaces.Add(ss)
            Next
            For Each ss In surfacesMid
                ss.color = 132
                generatorSurfaces.Add(ss)
            Next
            For Each ss In surfacesRight
                ss.color = 30
                generatorSurfaces.Add(ss)
            Next
            For Each ss In waterSurfaces
                ss.color = 5
                generatorSurfaces.Add(ss)
            Next

            ' The left line rises from piBottom to the first (leftmost) vertex of the left
            ' outline. The right line rises to the last vertex of the right outline, or of the
            ' middle one when there is no right wall.
            Dim sectionLeftLine As New sLineType(piLeft, piBottom, piLeft, surfaceLeftMod.vertex(0).y, "0", "ByLayer")
            Dim hrightmost As Double
            If useRightWall Then hrightmost = surfaceRightMod.vertex(surfaceRightMod.maxVertex).y Else hrightmost = surfaceCenterMod.vertex(surfaceCenterMod.maxVertex).y
            Dim sectionRightLine As New sLineType(piRight, piBottom, piRight, hrightmost, "0", "ByLayer")

            generatorSurfacesVertical.Add(sectionLeftLine)
            generatorSurfacesVertical.Add(sectionRightLine)

            ' Vertices run left to right along the top: bottom-left corner, left outline, both top
            ' corners of Wall0, middle outline, optionally Wall1's top and the right outline, then
            ' bottom-right; closing returns to the start.
            Dim SectionOuter As New sPolylineType
            SectionOuter.addVertex(piLeft, piBottom, 0)
            SectionOuter.addVertexArray(surfaceLeftMod.vertex)
            SectionOuter.addVertex(Wall0.x, Wall0.top, 0)
            SectionOuter.addVertex(Wall0.x + Wall0.W, Wall0.top, 0)
            SectionOuter.addVertexArray(surfaceCenterMod.vertex)
            If useRightWall Then
                SectionOuter.addVertex(Wall1.x, Wall1.top, 0)
                SectionOuter.addVertex(Wall1.x + Wall1.W, Wall1.top, 0)
                SectionOuter.addVertexArray(surfaceRightMod.vertex)
            End If
            SectionOuter.addVertex(piRight, piBottom, 0)
            SectionOuter.closed = True
            SectionOuter.color = 122
            outerBound = SectionOuter

            ' Rectangle hangs down by L from the top corners. For example, x=10, W=0.8, top=0,
            ' L=12 gives (10,0), (10.8,0), (10.8,-12), (10,-12).
            Dim wall0poly = New sPolylineType("WALLS", "ByLayer")
            With wall0poly
                wall0poly.addVertex(Wall0.x, Wall0.top, 0)
                wall0poly.addVertex(Wall0.x + Wall0.W, Wall0.top, 0)
                wall0poly.addVertex(Wall0.x + Wall0.W, Wall0.top - Wall0.L, 0)
                wall0poly.addVertex(Wall0.x, Wall0.top - Wall0.L, 0)
                .closed = True
            End With
            generatorBreaklines.Add(wall0poly)
            If useRightWall Then
                Dim wall1poly = New sPolylineType("WALLS", "ByLayer")
                wall1poly.addVertex(Wall1.x, Wall1.top, 0)
                wall1poly.addVertex(Wall1.x + Wall1.W, Wall1.top, 0)
                wall1poly.addVertex(Wall1.x + Wall1.W, Wall1.top - Wall1.L, 0)
                wall1poly.addVertex(Wall1.x, Wall1.top - Wall1.L, 0)
                wall1poly.closed = True
                generatorBreaklines.Add(wall1poly)
            End If

            For Each sup As generatorSupport In supports

                ' angle 0 gives atheta 270 and angle 30 gives 240. c1 and c2 use this same heading
                ' at distances Lfree and Lfree+Lfix from start, so the polyline shows the free
                ' part and then the fixed part.
                Dim atheta As Double = 360 - (sup.angle + 90)

                Dim start As New sVertexType(sup.x, sup.y, 0)

                Dim c1 = start.themA_deg(atheta, sup.Lfree)
                Dim c2 = start.themA_deg(atheta, sup.Lfree + sup.Lfix)

                Dim hopoly As New sPolylineType() With {.layer = "SUPPORTS", .color = 8}
                hopoly.addVertex(start)
                hopoly.addVertex(c1)
                hopoly.addVertex(c2)
                generatorSurfaces.Add(hopoly)
            Next

        End Sub

        ''' <summary>
        ''' Writes all public properties, including outerBound and the nested wall, support and
        ''' densifier data. Any exception is swallowed with a beep, and False is returned.
        ''' </summary>
        Friend Function exportToXML(filename As String) As Boolean
            Try
                Dim mxs = New XmlSerializer(Me.GetType)
                Using myWriter As New System.IO.StreamWriter(filename)
                    mxs.Serialize(myWriter, Me)
                End Using
                Return True
            Catch ex As Exception
                Beep()
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Reads a file written by exportToXML; on any failure it beeps and returns Nothing, so
        ''' callers must check. The Friend output lists come back empty.
        ''' </summary>
        Friend Shared Function importFromXML(filename As String) As deepSectionGenerator
            Dim checkxml As deepSectionGenerator
            Try
                Dim mxs = New XmlSerializer(GetType(deepSectionGenerator))
                Using myreader As New System.IO.StreamReader(filename)
                    checkxml = mxs.Deserialize(myreader)
                End Using
                Return checkxml
            Catch ex As Exception
                Beep()
            End Try
            Return Nothing
        End Function

    End Class

End Namespace
