' Keeps a lightweight terrain model as vertex and triangle lists, plus a name-to-position
' dictionary for quick lookups. After the lists are filled, initialize renumbers each vertex id to
' its list position and remaps triangle corners to match. Whenever the lists change,
' generateVertexDictionary must be rerun. The index and name getters return Nothing instead of
' throwing when a lookup misses.
Imports Clipper2Lib

Namespace CalnotoCad
''' <summary>
''' Clase que permeite gestionar el DTM en el helixPile, el DTM sólo deberia ser modificado por esta librería con eso se reduce la cantidad de errores
''' adicionalmente reducimos la información almacena en el DTM.
''' </summary>


Public Class sDtmLite
    ''' Lista de vertices
    Property vertexList As List(Of sDtmVertexL)

    ''' LIsta de triangulos
    Property triangleList As List(Of sDtmTriangleL)

    Friend Property vertexDictionary As Dictionary(Of String, Integer)

    Property initialized As Boolean

    Sub New()
        vertexList = New List(Of sDtmVertexL)
        triangleList = New List(Of sDtmTriangleL)
        vertexDictionary = New Dictionary(Of String, Integer)
        initialized = False
    End Sub
    ''' <summary>
    ''' retona True Si se ha producido un error, este método al concluir pone initialized  = true
    ''' </summary>
    ''' <returns>true = ocurrio un error;  false= todo OK</returns>
    Friend Function initialize() As Boolean
        ' Maps old ids to positions: ids 10, 20, 30 become 0, 1, 2, so a triangle (20, 30, 10)
        ' becomes (1, 2, 0).
        Dim intDictionary As New Dictionary(Of Integer, Integer) 'Convertir indicados de la lista a los que coinciden con la posicion en la lista
        Dim hayError As Boolean = False
        For i = 0 To vertexList.Count - 1
            Dim vertex1 As sDtmVertexL = vertexList(i)
            ' A duplicate id makes Add throw here, outside the Try, so the exception leaves the
            ' method before any triangle is remapped.
            intDictionary.Add(vertex1.id, i)
            vertex1.id = i
        Next
        For Each tri In triangleList
            Dim i0 As Integer = CInt(tri.v0)
            Dim i1 As Integer = CInt(tri.v1)
            Dim i2 As Integer = CInt(tri.v2)
            ' A corner id missing from the map sets the error flag, but corners already rewritten
            ' in that triangle stay rewritten; later triangles are still processed.
            Try

                tri.v0 = intDictionary(i0)
                tri.v1 = intDictionary(i1)
                tri.v2 = intDictionary(i2)
            Catch ex As Exception
                hayError = True
            End Try

        Next
        generateVertexDictionary()
        If Not hayError Then initialized = True
        ' The return value is inverted, with True meaning failure, and initialized stays unchanged
        ' on failure.
        initialize = hayError
    End Function
    ''' <summary>
    ''' Vertices with an empty name are skipped, and a repeated name keeps the first index.
    ''' </summary>
    Friend Function generateVertexDictionary() As Boolean
        vertexDictionary.Clear()
        For i = 0 To vertexList.Count - 1
            Dim vertex As sDtmVertexL = vertexList(i)
            If vertex.name = "" Then
                Continue For
            End If
            If Not vertexDictionary.ContainsKey(vertex.name) Then
                vertexDictionary.Add(vertex.name, i)
            End If

        Next

    End Function
    Function getVertexByIndex(index As Integer) As sDtmVertexL
        Dim ret As sDtmVertexL
        If (index >= 0 And index < vertexList.Count) Then
            ret = vertexList(index)
        Else
            ret = Nothing
        End If
        getVertexByIndex = ret
    End Function
    Function getVertexByName(vertexName As String) As sDtmVertexL
        Dim ret As sDtmVertexL
        If vertexDictionary.ContainsKey(vertexName) Then
            ret = getVertexByIndex(vertexDictionary(vertexName))
        Else
            ret = Nothing
        End If
        getVertexByName = ret
    End Function
    ''' <summary>
    ''' Uses the same bounds check as getVertexByIndex but returns Object.
    ''' </summary>
    Function getTriangle(index As Integer)
        Dim ret As Object
        If (index >= 0 And index < triangleList.Count) Then
            ret = triangleList(index)
        Else
            ret = Nothing
        End If
        getTriangle = ret

    End Function

    ''' <summary>
    ''' Serializes the public properties; any failure only beeps, so callers cannot detect it.
    ''' </summary>
    Friend Sub exportToXML(filename As String)
        Try
            Dim myS As New System.Xml.Serialization.XmlSerializer(Me.GetType)
            Using myW As New System.IO.StreamWriter(filename)
                myS.Serialize(myW, Me)
                myW.Close()
            End Using
        Catch ex As Exception
            Beep()
        End Try
    End Sub
    ''' <summary>
    ''' Copies only the two lists and rebuilds the name map. It does not renumber ids or set
    ''' initialized, so initialize is still a separate step.
    ''' </summary>
    Friend Function importFromXML(filename As String) As Boolean
        Try
            Dim myS As New System.Xml.Serialization.XmlSerializer(Me.GetType)
            Dim dtmBase As sDtmLite
            Using myW As New System.IO.StreamReader(filename)
                dtmBase = CType(myS.Deserialize(myW), sDtmLite)
                myW.Close()
            End Using
            Me.vertexList = dtmBase.vertexList
            Me.triangleList = dtmBase.triangleList
            generateVertexDictionary()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#Region "realTimeDrawing"
    Class displayPolygon
        Public vertex As List(Of Single())
        Public ht As Single
    End Class
    Dim polygonCache As List(Of displayPolygon)

    Public Function getPolygonCache() As List(Of displayPolygon)
        ' Returns the field itself, not a copy, so callers share and can mutate the cache.
        getPolygonCache = polygonCache
    End Function

#End Region

End Class
End Namespace
