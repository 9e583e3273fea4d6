' Holds a lightweight triangulated terrain model: a vertex list, triangles that refer to vertices
' by list index, and a name-to-index dictionary. The lists are exchanged with XML through
' XmlSerializer, and initialize turns the vertex ids they store into list positions, renumbering
' the vertices and remapping every triangle's corners through one lookup table.
' generateVertexDictionary must be rerun whenever the vertex list changes, since getVertexByName
' depends on it. Triangle geometry such as area and centroid is computed by building a closed
' three-vertex polyline from the shared vertex list.
Imports System.Xml.Serialization
Imports System.IO

Namespace calnotoCad

    Public Class sDtmVertexL
        Inherits sVertexType

        Property id As Int32
        Property name As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy, so reference-type members are shared with the
        ''' original.
        ''' </summary>
        Public Function clone() As sDtmVertexL

            Return Me.MemberwiseClone

        End Function

    End Class

    Public Class sDtmTriangleL

        ''' <summary>
        ''' Corner indexes into the terrain vertex list; initialize converts them from vertex ids to
        ''' list positions.
        ''' </summary>
        Property v0 As Int64
        Property v1 As Int64
        Property v2 As Int64

        Property id As Int32
        Property isActive As Boolean = True

        Private cachedVertex(3) As sDtmVertexL
        Private cacheDirty As Boolean = True

        Private cacheSortedVertex(3) As Int32

        Public Sub New()

        End Sub

        Public Sub initCache(ByRef triang As List(Of sDtmVertexL))

            ' Stores copies of the three corners, so later edits to the vertex list do not change
            ' the cached vertices.
            Me.cachedVertex(0) = triang(Me.v0).clone
            Me.cachedVertex(1) = triang(Me.v1).clone
            Me.cachedVertex(2) = triang(Me.v2).clone

        End Sub

        ''' <summary>
        ''' The three corners come from the list passed in, so area and centroid reflect the current
        ''' vertex positions.
        ''' </summary>
        Friend Function getTrianglePoly(ByRef terrainPoints As List(Of sDtmVertexL)) As sPolylineType

            Dim oPoly As New sPolylineType("TRIANGLES", 5)
            oPoly.addVertex(terrainPoints(Me.v0))
            oPoly.addVertex(terrainPoints(Me.v1))
            oPoly.addVertex(terrainPoints(Me.v2))
            oPoly.closed = True

            Return oPoly
        End Function


        ''' <summary>
        ''' Returns Nothing when the corner number is not 0 to 2 or when the stored index is outside
        ''' the list.
        ''' </summary>
        Friend Function getVertex(ByVal triangleVertexIndex As Integer, ByRef terrainPoints As List(Of sDtmVertexL)) As sDtmVertexL

            Dim idx As Int32

            If triangleVertexIndex >= 0 And triangleVertexIndex <= 2 Then
                Select Case triangleVertexIndex
                    Case 0
                        idx = Me.v0
                    Case 1
                        idx = Me.v1
                    Case 2
                        idx = Me.v2
                End Select

                If idx >= 0 And idx < terrainPoints.Count Then
                    Return terrainPoints(idx)
                End If
            End If


        End Function

        Public Function getCentroid(ByRef terrainPoints As List(Of sDtmVertexL)) As sVertexType
            Dim oPoly As sPolylineType = getTrianglePoly(terrainPoints)
            Return oPoly.getCentroid
        End Function

        Friend Function getArea(ByRef terrainPoints As List(Of sDtmVertexL)) As Double
            Dim oPoly As sPolylineType = getTrianglePoly(terrainPoints)
            Return oPoly.getArea
        End Function

    End Class

    Public Class sDtmLite

        Public Class displayPolygon
            Public vertex As List(Of Single())
            Public ht As Single
        End Class

        Property vertexList As List(Of sDtmVertexL) = New List(Of sDtmVertexL)
        Property triangleList As List(Of sDtmTriangleL) = New List(Of sDtmTriangleL)
        Friend Property vertexDictionary As Dictionary(Of String, Int32) = New Dictionary(Of String, Int32)

        Property initialized As Boolean = False

        Sub New()
        End Sub

        ''' <summary>
        ''' Returns True when at least one triangle could not be remapped; initialized is set only
        ''' when every remap succeeded.
        ''' </summary>
        Friend Function initialize() As Boolean

            Dim indexRemap As New Dictionary(Of Int32, Int32)

            Dim err As Boolean
            Dim tr As sDtmTriangleL

            'Stename index a vatvoreni mapping table pro bezpecnou reindexaci
            For i As Int32 = 0 To Me.vertexList.Count - 1
                Dim vx As sDtmVertexL = Me.vertexList(i)
                'Na pozici i je puvodni index(vx.id) ... rozhodne si pak tento ten stejne index rucne proindexovat. zatim si zalohuju puvodni stav
                indexRemap.Add(vx.id, i)

                vx.id = i
            Next

            For Each tr In Me.triangleList
                Dim aa As Int32 = tr.v0
                Dim bb As Int32 = tr.v1
                Dim cc As Int32 = tr.v2

                Try
                    ' Example: vertices with ids 7 and 3 at positions 0 and 1 turn corners 7 and 3
                    ' into 0 and 1. If a lookup fails partway, the corners already done keep their
                    ' new index, the rest keep the old id, and the loop moves on to the next
                    ' triangle.
                    tr.v0 = indexRemap(aa)
                    tr.v1 = indexRemap(bb)
                    tr.v2 = indexRemap(cc)
                Catch ex As Exception
                    err = True
                End Try
            Next

            ' Rebuilt after renumbering so names map to the new positions.
            generateVertexDictionary()

            If Not err Then Me.initialized = True

            Return err
        End Function

        Friend Function generateVertexDictionary() As Boolean

            Me.vertexDictionary.Clear()
            Dim err As Boolean

            Dim vc As Int32 = Me.vertexList.Count - 1

            For idx = 0 To vc
                Dim vv As sDtmVertexL = Me.vertexList(idx)

                ' Blank names are skipped, and for a repeated name only the first vertex in list
                ' order is kept.
                If vv.name <> "" Then

                    If Not Me.vertexDictionary.ContainsKey(vv.name) Then
                        Me.vertexDictionary.Add(vv.name, idx)
                    End If
                End If
            Next

            Return err
        End Function

        Function getVertexByIndex(ByVal index As Int32) As sDtmVertexL

            If index >= 0 And index < Me.vertexList.Count Then
                Return Me.vertexList(index)
            Else
                Return Nothing
            End If

        End Function


        Public Function getVertexByName(ByVal vertexName As String) As sDtmVertexL

            If Me.vertexDictionary.ContainsKey(vertexName) Then
                Return getVertexByIndex(Me.vertexDictionary(vertexName))
            Else
                Return Nothing
            End If

        End Function


        Public Function getTriangle(ByVal index As Int32)

            If index >= 0 And index < Me.triangleList.Count Then
                Return Me.triangleList(index)
            Else
                Return Nothing
            End If

        End Function


        ''' <summary>
        ''' XmlSerializer writes the public properties, so the Friend vertex dictionary is not
        ''' saved; write errors are swallowed with a beep.
        ''' </summary>
        Friend Sub exportToXML(ByVal filename As String)

            Try
                Dim writer As XmlSerializer = New XmlSerializer(Me.GetType)
                Using file = New StreamWriter(filename)

                writer.Serialize(file, Me)
                file.Close()
                End Using

            Catch ex As Exception
                Beep()
            End Try

        End Sub

        Friend Function importFromXML(ByVal filename As String) As Boolean

            Dim output As Boolean

            Try
                Dim reader As XmlSerializer = New XmlSerializer(Me.GetType)
                Using file = New StreamReader(filename)

                ' Only the two lists are taken from the loaded object; initialized is left as it
                ' was and no id remapping is done, so triangle corners stay as they were stored.
                Dim overview = CType(reader.Deserialize(file), sDtmLite)
                file.Close()

                Me.vertexList = overview.vertexList
                Me.triangleList = overview.triangleList

                ' Rebuilds the name lookup, which is not part of the XML.
                Me.generateVertexDictionary()

                output = True
                End Using

            Catch ex As Exception
                ' A missing file or bad XML gives False; if the failure comes before the lists are
                ' assigned, the current lists are left unchanged.
                output = False
            End Try

            Return output
        End Function


        ''' <summary>
        ''' Returns the list object itself, not a copy.
        ''' </summary>
        Public Function getPolygonCache() As List(Of displayPolygon)
            Return polygonCache
        End Function

        Private polygonCache As List(Of displayPolygon)

    End Class


End Namespace
