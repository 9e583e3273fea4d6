' Builds a two-dimensional soil cross-section from serializable input: grouped surface polylines,
' water lines, one or two walls and supports. generateFromProperties reduces each surface group to
' an upper profile with generateEnvelope. It joins those profiles and the wall tops into a closed
' outer boundary, then appends recolored surfaces, wall rectangles and support tracks to the
' Friend output lists. exportToXML and importFromXML round-trip the object through XmlSerializer,
' which writes only public members, so the Friend output lists are not stored.
Imports System.Xml.Serialization
Imports System.IO
Namespace CalnotoCad
Public Class deepSectionGenerator

	Public Property pointArray As List(Of sTopoPointType) = New List(Of sTopoPointType)
	Public Property outerBound As sPolylineType = New sPolylineType

	Public Property surfacesLeft As List(Of sPolylineType) = New List(Of sPolylineType)
	Public Property surfacesMid As List(Of sPolylineType) = New List(Of sPolylineType)
	Public Property surfacesRight As List(Of sPolylineType) = New List(Of sPolylineType)

	Public Property waterSurfaces As List(Of sPolylineType) = New List(Of sPolylineType)

	Public Property supports As List(Of generatorSupport) = New List(Of generatorSupport)

	Public Property densifiers As List(Of LinearDensifier) = New List(Of LinearDensifier)

	''' <summary>
	''' piLeft, piRight and piBottom fix the side edges and the base in generateFromProperties;
	''' piTop is not read there.
	''' </summary>
	Public Property piLeft As Double
	Public Property piRight As Double
	Public Property piTop As Double
	Public Property piBottom As Double

	Public Property Wall0 As generatorWall
	Public Property Wall1 As generatorWall

	''' <summary>
	''' When False, Wall1 and the right group's profile are left out of the boundary, and the right
	''' edge stops at the end of the mid profile.
	''' </summary>
	Public Property useRightWall As Boolean

	Public Property stepHorizontal As Double = 2.5
	Public Property stepVertical As Double = 2.5
	Public Property stepDensifyHorizontal As Double = 2.5
	Public Property stepDensifyVertical As Double = 2.5

	Public Property generateSimpleDTM As Boolean = False

	''' <summary>
	''' A wall is drawn as a rectangle whose top-left corner is (x, top), extending W to the right
	''' and L downward.
	''' </summary>
	Public Class generatorWall
		Public Property x As Double
		Public Property top As Double
		Public Property L As Double
		Public Property W As Double
	End Class


	''' <summary>
	''' Only x, y, angle, Lfree and Lfix are read by generateFromProperties; type and w are not used
	''' there.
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
		Public FirstLayerDistance As Double = 5.0
		Public FirstLayerDensity As Double = 1
		Public InitialLayerDistance As Double = 1.0
		Public NumberOfLayers As Integer = 5
		Public Falloff As Double = 0.7
		Public generateRadialStart As Boolean = True
		Public generateRadialEnd As Boolean = True
		Public generateBothSides As Boolean = True
	End Class

	'serve per inizializzare l'oggetto "container" richiesto per fare la sort per punti  come richiesto da vertex3DBinarySearch
	Friend Class sorterContainer
		Implements vertexProvider
		''' <summary>
		''' Keeps a reference to the caller's list, so the indices it hands out follow later changes
		''' to that list.
		''' </summary>
		Private points As List(Of sTopoPointType)

		Sub New(ByRef inplist As List(Of sTopoPointType))
			Me.points = inplist
		End Sub


		Public Function getPointByIndex(index As Integer) As searchableByPosition Implements vertexProvider.getPointByIndex
			'restituisce un punto per la ricerca/ordinamneto
			Dim temp As sTopoPointType = Me.points(index)
			Return temp

		End Function

		''' <summary>
		''' Returns 0 to Count-1 in order, or an empty list for no points.
		''' </summary>
		Public Function getPointIndicesList() As List(Of Integer) Implements vertexProvider.getPointIndicesList
			'restituisce la lista dell'indici del vertexProvider
			Dim res As New List(Of Integer)
			Dim i As Integer

			For i = 0 To Me.points.Count - 1
				res.Add(i)
			Next
			Return res
		End Function

	End Class

	''' <summary>
	''' Filled by generateFromProperties, which appends on every call and never clears these lists.
	''' </summary>
	Friend generatorSurfaces As List(Of sPolylineType) = New List(Of sPolylineType)
	Friend generatorSurfacesVertical As List(Of slineType) = New List(Of slineType)
	Friend generatorBreaklines As List(Of sPolylineType) = New List(Of sPolylineType)
	Friend breaklineEntitiesSource As List(Of sPolylineType) = New List(Of sPolylineType)
	''' <summary>
	''' Returns the upper profile of a group of polylines. For each distinct x among their vertices
	''' and the crossings between them, it gives one vertex at the highest y found at that x, in
	''' increasing x, with z set to 0. No values are interpolated between those x positions.
	''' </summary>
	Friend Function generateEnvelope(ByRef polyList As List(Of sPolylineType)) As List(Of sVertexType)
		Dim pointlist As New List(Of sTopoPointType)
		Dim orderedindexlist As List(Of vertex3DBinarySearch.indexedVertex)
		Dim orderedPoints As List(Of Integer)
		Dim returnlist As List(Of sVertexType)
		Dim x As Double
		Dim y As Double
		For Each mypoly As sPolylineType In polyList
			For Each myvertex As sPolylineVertexType In mypoly.vertex
				Dim mytopopoint As New sTopoPointType(myvertex)
				pointlist.Add(mytopopoint)
			Next

			' Every pair of different polylines is tested in both orders, so a crossing can be
			' added twice; the max-per-x sweep below absorbs such duplicates.
			For Each otherpoly As sPolylineType In polyList
				If (mypoly IsNot otherpoly) Then
					For i = 0 To mypoly.maxVertex - 1
						Dim mySegment As slineType = mypoly.getSegmentFromIndex(i)
						For j = 0 To otherpoly.maxVertex - 1
							Dim otherSegment As slineType = otherpoly.getSegmentFromIndex(j)
							Dim crossResult As sVertexType = mySegment.calcIntersectionWithLineContained(otherSegment, True, 3)
							If Not crossResult Is Nothing Then
								Dim principalConflictPoint As New sTopoPointType(crossResult)
								pointlist.Add(principalConflictPoint)
							End If
						Next
					Next
				End If
			Next

		Next

		'orderedPoints=--> orderedindexlist
		orderedindexlist = New List(Of vertex3DBinarySearch.indexedVertex)
		' Pairs each position with its index in pointlist, so sorting reorders indices without
		' moving the points.
		For i = 0 To pointlist.Count - 1
			orderedindexlist.Add(New vertex3DBinarySearch.indexedVertex(pointlist(i).position, i))
		Next

		orderedPoints = New List(Of Integer)
		' Sorts on x only, so points with equal x come out in no set order; the sweep keeps the
		' largest y, so that order does not matter.
		orderedindexlist.Sort(Function(p1, p2) p1.x.CompareTo(p2.x))

		For Each p As vertex3DBinarySearch.indexedVertex In orderedindexlist
			orderedPoints.Add(p.id)
		Next


		'orderedPoints --> returnlist
		returnlist = New List(Of sVertexType)
		' Seeds the sweep with the leftmost point; with no points the loop is skipped and an empty
		' list is returned.
		If pointlist.Count > 0 Then
			x = pointlist(orderedPoints(0)).position.x
			y = pointlist(orderedPoints(0)).position.y
		End If
		' While x stays the same, y climbs to the maximum; when x grows, the finished column is
		' emitted. Example: (0,1),(0,3),(2,2),(2,5) emits (0,3) here and (2,5) at the close.
		For Each myindex In orderedPoints
			Dim cursor As sVertexType = pointlist(myindex).position
			If cursor.x > x Then
				Dim tmpvertex = New sVertexType(x, y, 0.0)
				returnlist.Add(tmpvertex)
				x = cursor.x
				y = cursor.y
			Else
				y = Math.Max(y, cursor.y)
			End If
		Next

		'close
		If (pointlist.Count > 0) Then
			Dim tmpvertex = New sVertexType(x, y, 0.0)
			returnlist.Add(tmpvertex)
		End If
		Return returnlist
	End Function

	Friend Sub generateFromProperties()
		'strato inferiore
		Dim layer0 As New sPolylineType With {
			.color = 9,
			.lineWeight = 30
		}
		layer0.addVertexArray(generateEnvelope(Me.surfacesLeft))
		Dim layer1 As New sPolylineType With {
			.color = 9,
			.lineWeight = 30
		}
		layer1.addVertexArray(generateEnvelope(Me.surfacesMid))
		Dim layer2 As New sPolylineType With {
			.color = 9,
			.lineWeight = 30
		}
		layer2.addVertexArray(generateEnvelope(Me.surfacesRight))


		' Recoloring changes the input polylines themselves, and those same objects go into
		' generatorSurfaces.
		For Each polyline In Me.surfacesLeft
			polyline.color = 3
			Me.generatorSurfaces.Add(polyline)
		Next
		For Each polyline In Me.surfacesMid
			polyline.color = 132
			Me.generatorSurfaces.Add(polyline)
		Next
		For Each polyline In Me.surfacesRight
			polyline.color = 30
			Me.generatorSurfaces.Add(polyline)
		Next
		For Each polyline In Me.waterSurfaces
			polyline.color = 5
			Me.generatorSurfaces.Add(polyline)
		Next

		'linee verticali
		Dim l0 As New slineType(Me.piLeft, Me.piBottom, Me.piLeft, layer0.vertex(0).y, "0", "ByLayer")
		Dim yd As Double
		' The right edge rises to the y of the vertex at maxVertex in the rightmost profile in
		' use.
		If Me.useRightWall Then
			yd = layer2.vertex(layer2.maxVertex).y
		Else
			yd = layer1.vertex(layer1.maxVertex).y
		End If
		Dim l2 As New slineType(Me.piRight, Me.piBottom, Me.piRight, yd, "0", "ByLayer")

		Me.generatorSurfacesVertical.Add(l0)
		Me.generatorSurfacesVertical.Add(l2)

		' Runs from the bottom-left corner along the left profile, across the top of Wall0, along
		' the mid profile, optionally across Wall1 and the right profile, then down to the
		' bottom-right corner; closed returns it to the start.
		Dim boundPolyline As New sPolylineType
		boundPolyline.addVertex(Me.piLeft, Me.piBottom, 0)
		boundPolyline.addVertexArray(layer0.vertex)
		boundPolyline.addVertex(Me.Wall0.x, Me.Wall0.top, 0)
		boundPolyline.addVertex(Me.Wall0.x + Me.Wall0.W, Me.Wall0.top, 0)
		boundPolyline.addVertexArray(layer1.vertex)
		If Me.useRightWall Then
			boundPolyline.addVertex(Me.Wall1.x, Me.Wall1.top, 0)
			boundPolyline.addVertex(Me.Wall1.x + Me.Wall1.W, Me.Wall1.top, 0)
			boundPolyline.addVertexArray(layer2.vertex)
		End If
		boundPolyline.addVertex(Me.piRight, Me.piBottom, 0)
		boundPolyline.closed = True
		boundPolyline.color = 122
		Me.outerBound = boundPolyline

		'muri 
		Dim wall0pline As New sPolylineType("WALLS", "ByLayer")
		wall0pline.addVertex(Me.Wall0.x, Me.Wall0.top, 0)
		wall0pline.addVertex(Me.Wall0.x + Me.Wall0.W, Me.Wall0.top, 0)
		wall0pline.addVertex(Me.Wall0.x + Me.Wall0.W, Me.Wall0.top - Me.Wall0.L, 0)
		wall0pline.addVertex(Me.Wall0.x, Me.Wall0.top - Me.Wall0.L, 0)
		wall0pline.closed = True

		Me.generatorBreaklines.Add(wall0pline)
		If Me.useRightWall Then
			Dim wall1pline As New sPolylineType("WALLS", "ByLayer")
			wall1pline.addVertex(Me.Wall1.x, Me.Wall1.top, 0)
			wall1pline.addVertex(Me.Wall1.x + Me.Wall1.W, Me.Wall1.top, 0)
			wall1pline.addVertex(Me.Wall1.x + Me.Wall1.W, Me.Wall1.top - Me.Wall1.L, 0)
			wall1pline.addVertex(Me.Wall1.x, Me.Wall1.top - Me.Wall1.L, 0)
			wall1pline.closed = True
			Me.generatorBreaklines.Add(wall1pline)

		End If

		'struts
		For Each mystrut In supports
			' Converts the input angle to the one passed to themA_deg; for example, angle 10 gives
			' 360 - 100 = 260.
			Dim targetAngle As Double = 360 - (mystrut.angle + 90)
			Dim starting As New sVertexType(mystrut.x, mystrut.y, 0)
			' Both ends lie on the same ray. With Lfree 4 and Lfix 6, ending1 is 4 from the start
			' and ending2 is 10.
			Dim ending1 As sVertexType = starting.themA_deg(targetAngle, mystrut.Lfree)
			Dim ending2 As sVertexType = starting.themA_deg(targetAngle, mystrut.Lfree + mystrut.Lfix)
			Dim track As New sPolylineType With {
				.layer = "SUPPORTS",
				.color = 8
			}
			track.addVertex(starting)
			track.addVertex(ending1)
			track.addVertex(ending2)
			' Support tracks go to generatorSurfaces, not to generatorBreaklines.
			Me.generatorSurfaces.Add(track)
		Next

	End Sub
	''' <summary>
	''' Serializes the object's runtime type and overwrites any existing file. Any exception gives a
	''' beep and returns False.
	''' </summary>
	Friend Function exportToXML(filename As String) As Boolean
		Try
			Dim serializer As New XmlSerializer(Me.GetType)
			Using myfile As New StreamWriter(filename)
				serializer.Serialize(myfile, Me)
			End Using
		Catch ex As Exception
			Beep()
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Returns Nothing after a beep on any read or format error, so callers must check the result
	''' before using it.
	''' </summary>
	Friend Shared Function importFromXML(filename As String) As deepSectionGenerator
		Dim returnobj As deepSectionGenerator
		Try
			Dim serializer As New XmlSerializer(GetType(deepSectionGenerator))
			Using myfile As New StreamReader(filename)
				returnobj = CType(serializer.Deserialize(myfile), deepSectionGenerator)
			End Using
		Catch ex As Exception
			Beep()
			Return Nothing
		End Try
		Return returnobj

	End Function


End Class

End Namespace
