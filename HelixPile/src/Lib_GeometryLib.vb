' The maker's GeometryLib as this program names it: a mesh saved by the building importer
' ("<name>_Serialized.v", read by MOD_ExtrudedStructure.ImportFromUnityFiles).
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Global.GeometryLib

    ''' <summary>
    ''' A triangle mesh in flat arrays: vertices and normals as x, y, z triples, uv as u, v pairs,
    ''' triangles as vertex index triples.
    ''' </summary>
    <Serializable>
    Public Class SerializableMeshInfo
        Public vertices As Single()
        Public triangles As Integer()
        <OptionalField> Public uv As Single()
        <OptionalField> Public normals As Single()
    End Class

    Public Class _3DOBj

        ''' <summary>
        ''' Reads a mesh written with .NET binary serialization (any assembly's
        ''' SerializableMeshInfo with the same fields). Returns Nothing when the file is missing or
        ''' holds no such mesh.
        ''' </summary>
        Public Shared Function MeshUndump(ByVal fileName As String) As SerializableMeshInfo
            If Not IO.File.Exists(fileName) Then Return Nothing
            Try
                Using fs As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
                    Dim bf As New BinaryFormatter With {.Binder = New MeshBinder}
                    Return TryCast(bf.Deserialize(fs), SerializableMeshInfo)
                End Using
            Catch ex As Exception When TypeOf ex Is SerializationException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is InvalidCastException
                Return Nothing
            End Try
        End Function

        ''' <summary>Maps the saved type, whatever assembly wrote it, to SerializableMeshInfo.</summary>
        Private Class MeshBinder
            Inherits SerializationBinder
            Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
                If typeName.EndsWith("SerializableMeshInfo") Then Return GetType(SerializableMeshInfo)
                Return Type.GetType(typeName & ", " & assemblyName, False)
            End Function
        End Class

    End Class

End Namespace
