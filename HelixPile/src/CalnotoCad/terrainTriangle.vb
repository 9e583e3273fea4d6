' Holds terrain-model vertices and triangles that refer to a shared vertex list by position. A
' triangle builds a closed polyline from its three positions whenever its centroid or area is
' asked for. It can also keep private copies of its vertices.
Namespace CalnotoCad
Public Class sDtmVertexL
    Inherits sVertexType
    Public Property id As Integer
    Public Property name As String

    Public Function clone() As sDtmVertexL
        Return Me.MemberwiseClone
    End Function

End Class
Public Class sDtmTriangleL
    ''' <summary>
    ''' v0, v1 and v2 are positions in the vertex list passed to each method, not vertex ids.
    ''' </summary>
    Public Property v0 As Long
    Public Property v1 As Long
    Public Property v2 As Long
    Public Property id As Integer
    Public Property isActive As Boolean = True
    Private cachedVertex(3) As sDtmVertexL
    Private cacheDirty As Boolean = True
    Private cacheSortedVertex(3) As Integer
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Stores MemberwiseClone copies rather than the list's objects, so later edits to the list's
    ''' vertices do not reach cachedVertex; the list is indexed directly, so an out-of-range
    ''' position throws.
    ''' </summary>
    Public Sub initCache(ByRef triang As List(Of sDtmVertexL))
        Me.cachedVertex(0) = triang(Me.v0).clone
        Me.cachedVertex(1) = triang(Me.v1).clone
        Me.cachedVertex(2) = triang(Me.v2).clone
    End Sub
    Friend Function getTrianglePoly(ByRef terrainPoints As List(Of sDtmVertexL)) As sPolylineType
        Dim pg As New sPolylineType("TRIANGLES", 5)
        ' The list's own vertex objects go into the polyline, with no range check of the kind
        ' getVertex makes.
        pg.addVertex(terrainPoints(Me.v0))
        pg.addVertex(terrainPoints(Me.v1))
        pg.addVertex(terrainPoints(Me.v2))
        pg.closed = True
        Return pg
    End Function
    Friend Function getVertex(ByVal triangleVertexIndex As Integer, ByRef terrainPoints As List(Of sDtmVertexL)) As sDtmVertexL
        Dim i As Integer
        ' Either check failing gives Nothing, e.g. triangleVertexIndex 3 or a stored position of
        ' -1.
        If triangleVertexIndex >= 0 And triangleVertexIndex <= 2 Then
            Select Case triangleVertexIndex
                Case 0
                    i = Me.v0
                Case 1
                    i = Me.v1
                Case 2
                    i = Me.v2
            End Select
            If i >= 0 And i <= terrainPoints.Count - 1 Then
                Return terrainPoints(i)
            End If
        End If
        Return Nothing
    End Function
    Public Function getCentroid(ByRef terrainPoints As List(Of sDtmVertexL)) As sVertexType
        ' A new polyline is built on each call, so results follow the current list, not
        ' cachedVertex.
        Return Me.getTrianglePoly(terrainPoints).getCentroid
    End Function
    Friend Function getArea(ByRef terrainPoints As List(Of sDtmVertexL)) As Double
        Return Me.getTrianglePoly(terrainPoints).getArea
    End Function

End Class
End Namespace
