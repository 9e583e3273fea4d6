' Reads and writes an extruded structure as one XML element, with its geometry (projected
' vertices, geographic vertices and triangles) packed into a single serialized mesh string inside
' it. SaveToXML writes the scalar fields, then the mesh through ReturnMeshSerializedForSave,
' CreateBuildingMesh and ExportToXmlString, then the walls and any result sets that exist.
' ReadFromXML reverses this by matching child element names, rebuilding the three geometry lists
' through ImportFromXml and the Get...FromBuildingMesh functions. After reading, it fills in
' TopEL, surcharges and alert defaults. ReadXMLlist turns sibling nodes into a list of structures,
' and DrawOnGMAP draws the triangles on a map control.
Imports System.Xml
Imports ValriLix.Dtm

Imports DeepExLink.Utilities

Imports GMap.NET.WindowsForms
Imports ValriLix


Partial Module MOD_ExtrudedStructure

    Partial Public Class ExtrudedStructure



        ''' <summary>
        ''' Only nodes named ExtrudedStructure become items; each gets its child nodes, so the ID
        ''' attribute written by SaveToXML is not read back here.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef w1 As XmlNodeList, ByRef L As List(Of ExtrudedStructure), ByRef MyI As ProjectInformation, Optional ByVal ClearItems As Boolean = True)

            ' With ClearItems False the new structures are appended after those already in L.
            If ClearItems = True Then
                L.Clear()
            End If
            For Each w2 As XmlNode In w1

                Dim S As String = w2.LocalName
                Select Case S
                    Case "ExtrudedStructure"
                        Dim newE As New ExtrudedStructure
                        newE.ReadFromXML(w2.ChildNodes, MyI)
                        L.Add(newE)
                End Select
            Next w2

            ' qMax is used inside a Shared method, so it is not an instance field; the value left
            ' by the last ReadFromXML decides whether SetQmax runs over the whole list.
            If L Is Nothing = False Then
                If qMax = 0 Then
                    SetQmax(L)
                End If
            End If

        End Sub
        ''' <summary>
        ''' Element names written here must match the Case labels in ReadFromXML, or the value is
        ''' silently skipped on load.
        ''' </summary>
        Public Sub SaveToXML(ByRef w As XmlWriter, ByRef ID As String)

            w.WriteStartElement("ExtrudedStructure")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("GoogleID", GoogleID)
            ' CStr here and CDbl on load both use the current culture, so a file round-trips only
            ' when read under the same number format.
            w.WriteElementString("BaseEL", CStr(BaseEL))

            w.WriteElementString("Tslab", CStr(Tslab))

            w.WriteElementString("qLL", CStr(qLL))
            w.WriteElementString("qDL", CStr(qDL))
            w.WriteElementString("Hfloor", CStr(Hfloor))
            w.WriteElementString("gWall", CStr(gWall))
            w.WriteElementString("tWall", CStr(tWall))
            w.WriteElementString("qMax", CStr(qMax))

            w.WriteElementString("TopEL", CStr(TopEL))
            ' Written as a nested node and read back through ReadNodeFromXML, not as plain text.
            WriteNode3ToXML(w, AveLocation, "AveLocation", "NodeCoord")
            w.WriteElementString("Radius", CStr(Radius))

            w.WriteElementString("Deactivate", CStr(Deactivate))
            w.WriteElementString("KeepExternalWalls", CStr(KeepExternalWalls))

            'saving the mesh element
            w.WriteElementString("SerializedMesh", CStr(ReturnMeshSerializedForSave()))

            w.WriteElementString("UseUserSpecifiedFootingPressure", CStr(UseUserSpecifiedFootingPressure))
            w.WriteElementString("UseUserSpecifiedSlabPressure", CStr(UseUserSpecifiedSlabPressure))

            w.WriteElementString("BasementH", CStr(BasementH))
            w.WriteElementString("qFOOT", CStr(qFOOT))

            w.WriteElementString("qSLAB", CStr(qSLAB))

            w.WriteElementString("BuildingType", CStr(BuildingType))

            w.WriteElementString("DamageAnalysisMode", CStr(DamageAnalysisMode))
            w.WriteElementString("DSindex", CStr(DSindex))

            w.WriteElementString("eCrit", CStr(eCrit))
            w.WriteElementString("ExtWallCritMatIndex", CStr(ExtWallCritMatIndex))


            ' The wall list is nested under one ExtrudedWalls element and rebuilt by
            ' ExtrudedWall.ReadListXML.
            ExtrudedWall.WriteListToXML(w, Walls, "ExtrudedWalls")

            ' Optional sections are written only when their object exists; on load, a missing
            ' section leaves the object in its current state.
            If Me.CategoryScore IsNot Nothing Then
                CategoryScore.WriteToXML(w, "CategoryScore", NameOf(BuildingScoreClassification))
            End If

            If Me.BasicDisplacementLimits IsNot Nothing Then
                Me.BasicDisplacementLimits.WriteToXML(w, "Set", "BasicDisplacementLimits")
            End If
            If Me.StrainActionLimits IsNot Nothing Then
                StrainActionLimits.WriteToXML(w, "Set", NameOf(StrainActionLimits))
            End If
            If Me.WallDamageSummary IsNot Nothing Then
                Me.WallDamageSummary.WriteToXML(w, "Results", "WallDamageSummary")
            End If

            If Me.DamageStageCosts IsNot Nothing Then
                BuildingDamageCost.WriteXMLlist(w, Me.DamageStageCosts, "DamageStageCosts")
            End If

            w.WriteEndElement()
        End Sub


        Public Sub ReadFromXML(ByRef ww As XmlNodeList, ByRef MyI As ProjectInformation)

            For Each x As XmlNode In ww

                Select Case x.LocalName

                    Case "Name" : Name = x.InnerText
                    Case "GoogleID" : GoogleID = x.InnerText
                    Case "BaseEL" : BaseEL = CDbl(x.InnerText)

                    Case "Tslab" : Tslab = CDbl(x.InnerText)
                    Case "qLL" : qLL = CDbl(x.InnerText)
                    Case "qDL" : qDL = CDbl(x.InnerText)
                    Case "Hfloor" : Hfloor = CDbl(x.InnerText)
                    ' "tW" is accepted as an alternate element name for gWall.
                    Case "gWall", "tW" : gWall = CDbl(x.InnerText)
                    Case "tWall" : tWall = CDbl(x.InnerText)
                    Case "qMax" : qMax = CDbl(x.InnerText)

                    Case "TopEL" : TopEL = CDbl(x.InnerText)
                    Case "AveLocation" : ReadNodeFromXML(x, AveLocation)
                    Case "Radius" : Radius = CDbl(x.InnerText)

                    Case "Deactivate" : Deactivate = CInt(x.InnerText)
                    Case "KeepExternalWalls" : KeepExternalWalls = CBool(x.InnerText)

                    ' Replaces VertProj, VertLatLong and Triangles as a whole, so geometry always
                    ' comes from this one string.
                    Case "SerializedMesh" : ImportSerializedMeshFromString(x.InnerText)

                    Case "ExtrudedWalls" : ExtrudedWall.ReadListXML(x.ChildNodes, Walls)
                    Case "UseUserSpecifiedFootingPressure" : UseUserSpecifiedFootingPressure = CBool(x.InnerText)
                    Case "UseUserSpecifiedSlabPressure" : UseUserSpecifiedSlabPressure = CBool(x.InnerText)
                    Case "BasementH" : BasementH = CDbl(x.InnerText)
                    Case "qFOOT" : qFOOT = CDbl(x.InnerText)
                    Case "qSLAB" : qSLAB = CDbl(x.InnerText)
                    Case "BuildingType" : BuildingType = CInt(x.InnerText)

                    Case "DamageAnalysisMode" : DamageAnalysisMode = CInt(x.InnerText)

                    Case "DSindex" : DSindex = CInt(x.InnerText)
                    Case "eCrit" : eCrit = CDbl(x.InnerText)
                    Case "ExtWallCritMatIndex" : ExtWallCritMatIndex = CInt(x.InnerText)

                    ' Both element names load into the same object. ReadXML is called on the
                    ' existing instance, so CategoryScore and the sets below must already exist
                    ' before ReadFromXML runs.
                    Case "BuildingScoreClassification", "CategoryScore"
                        Me.CategoryScore.ReadXML(x.ChildNodes)

                    Case "BasicDisplacementLimits"
                        Me.BasicDisplacementLimits.ReadXML(x.ChildNodes)
                    Case "StrainActionLimits"
                        Me.StrainActionLimits.ReadXML(x.ChildNodes)

                    Case "WallDamageSummary"
                        Me.WallDamageSummary.ReadXML(x.ChildNodes)
                    Case "DamageStageCosts"
                        BuildingDamageCost.ReadXMLlist(x.ChildNodes, Me.DamageStageCosts)
                End Select

            Next x

            ' Equal elevations are taken to mean TopEL was never stored. Example: BaseEL 0, TopEL
            ' 0, vertex Z values 3, 7.5 and 5 give TopEL 7.5.
            If Me.BaseEL = Me.TopEL Then
                'the top EL is not set so set it from the vert list
                Try
                    ' The maximum starts from the first vertex rather than zero, so all-negative
                    ' heights still yield a correct top; any exception leaves TopEL unchanged.
                    If VertProj.Count > 0 Then
                        Me.TopEL = VertProj(0).Z
                        For Each vv As NODE In VertProj
                            Me.TopEL = Math.Max(Me.TopEL, vv.Z)
                        Next
                    End If
                Catch ex As Exception

                End Try
            End If

            ' Runs after the loop so it sees the loaded triangles and load values whatever the
            ' element order in the file.
            SetUniformSurchargesForNonWallTriangles(MyI)



            Try
                ' Default status sets are added only when none were loaded; any exception here is
                ' ignored so loading still finishes.
                If Me.AlertStatus.Status.Count = 0 Then
                    Me.AlertStatus.SetDefaultStatusSets()
                End If
            Catch ex As Exception

            End Try


        End Sub


        ''' <summary>
        ''' Returns the mesh XML string as Object; SaveToXML converts it back with CStr.
        ''' </summary>
        Function ReturnMeshSerializedForSave() As Object


            ' Built from the current vertex and triangle lists at save time, so unsaved geometry
            ' changes are included.
            Dim mesh As sMeshBuilding = CreateBuildingMesh(VertLatLong, VertProj, Triangles)
            Return ExportToXmlString(mesh, True)

        End Function

        Sub ImportSerializedMeshFromString(ByVal xmlString As String)


            ' Deserializes the nested mesh string back into an sMeshBuilding.
            Dim mesh As ValriLix.Dtm.sMeshBuilding = ImportFromXml(xmlString)

            Me.VertProj = GetProjectNodeListFromBuildingMesh(mesh)
            Me.VertLatLong = GetLatLongNodeListFromBuildingMesh(mesh)
            Me.Triangles = GetTriangleListFromBuildingMesh(mesh)


        End Sub

        ''' <summary>
        ''' The save passes omitDeclaration True, so the string has no XML declaration; it is
        ''' written as element text, so the writer escapes its markup.
        ''' </summary>
        Function ExportToXmlString(ByRef mesh As sMeshBuilding, ByVal omitDeclaration As Boolean) As String

            Return MitaRen.Utilities.XML.ExportToXMLstring(mesh, omitDeclaration)

        End Function
        Function ImportFromXml(ByVal xmlString As String) As sMeshBuilding

            Return MitaRen.Utilities.XML.ImportFromXMLString(Of sMeshBuilding)(xmlString)

        End Function
        ''' <summary>
        ''' Copies both vertex lists and the triangles into an sMeshBuilding in their existing
        ''' order, so vertex references stored in triangles keep meaning the same vertices after
        ''' reload.
        ''' </summary>
        Function CreateBuildingMesh(ByRef vertexLatLongList As List(Of NODE), ByRef vertexList As List(Of NODE), ByRef triangleList As List(Of MeshTriangle)) As ValriLix.Dtm.sMeshBuilding

            Dim newMesh As New sMeshBuilding
            Dim triangleIndex As Integer
            For Each vertexLL In vertexLatLongList

                Dim newVertex As New sDtmVertexL
                newVertex.x = vertexLL.X
                newVertex.y = vertexLL.Y
                newVertex.z = vertexLL.Z
                newVertex.Name = vertexLL.Name
                ' The node Index is kept as id and restored as Index by the Get functions below.
                newVertex.id = vertexLL.Index
                newMesh.vertexGeoCoordList.Add(newVertex)
            Next

            For Each vertex In vertexList

                Dim newVertex As New sDtmVertexL
                newVertex.x = vertex.X
                newVertex.y = vertex.Y
                newVertex.z = vertex.Z
                newVertex.Name = vertex.Name
                newVertex.id = vertex.Index
                newMesh.vertexList.Add(newVertex)
            Next
            For Each tri In triangleList

                ' The triangle Normal is copied into an sVector3 because the mesh triangle stores
                ' its normal in that type.
                Dim midPointCoords As New ValriLix.sVector3(tri.Normal.X, tri.Normal.Y, tri.Normal.Z)

                Dim newTriangleL As New sBuildingMeshTriangleL

                ' Vertex references, per-corner H, Q and color values and Type are copied
                ' unchanged; the Get function below maps them back field for field.
                newTriangleL.v0 = tri.N1
                newTriangleL.v1 = tri.N2
                newTriangleL.v2 = tri.N3
                newTriangleL.H1 = tri.h1
                newTriangleL.H2 = tri.h2
                newTriangleL.H3 = tri.h3
                newTriangleL.Q1 = tri.q1
                newTriangleL.Q2 = tri.q2
                newTriangleL.Q3 = tri.q3
                newTriangleL.Color1 = tri.Color1
                newTriangleL.Color2 = tri.Color2
                newTriangleL.Color3 = tri.Color3
                newTriangleL.id = triangleIndex
                newTriangleL.Type = tri.TYPE
                newTriangleL.Normal = midPointCoords
                newMesh.triangleList.Add(newTriangleL)
            Next


            Return newMesh

        End Function
        ''' <summary>
        ''' Rebuilds the geographic vertex list from vertexGeoCoordList, keeping order, names and
        ''' ids.
        ''' </summary>
        Function GetLatLongNodeListFromBuildingMesh(ByRef mesh As sMeshBuilding) As List(Of NODE)

            Dim newVertexList As New List(Of NODE)

            For Each vertex In mesh.vertexGeoCoordList

                Dim newNode = New NODE(False) With {.X = vertex.x, .Y = vertex.y, .Z = vertex.z, .Name = vertex.Name, .Index = vertex.id}
                newVertexList.Add(newNode)
            Next

            Return newVertexList

        End Function
        ''' <summary>
        ''' Same as the geographic version but reads vertexList, which holds the projected
        ''' coordinates.
        ''' </summary>
        Function GetProjectNodeListFromBuildingMesh(ByRef mesh As sMeshBuilding) As List(Of NODE)

            Dim newVertexList As New List(Of NODE)

            For Each vertex In mesh.vertexList

                Dim newNode = New NODE(False) With {.X = vertex.x, .Y = vertex.y, .Z = vertex.z, .Name = vertex.Name, .Index = vertex.id}
                newVertexList.Add(newNode)
            Next

            Return newVertexList

        End Function
        ''' <summary>
        ''' Inverse of the triangle part of CreateBuildingMesh; the stored triangle id is not copied
        ''' back.
        ''' </summary>
        Function GetTriangleListFromBuildingMesh(ByRef mesh As sMeshBuilding) As List(Of MeshTriangle)

            Dim newTriangleList As New List(Of MeshTriangle)

            For Each tri As sBuildingMeshTriangleL In mesh.triangleList

                ' The stored normal is restored as a NODE because MeshTriangle.Normal holds that
                ' type.
                Dim midPoint As New NODE(False) With {.X = tri.Normal.x, .Y = tri.Normal.y, .Z = tri.Normal.z}
                Dim newMeshTriangle As New MeshTriangle With {.N1 = tri.v0, .N2 = tri.v1, .N3 = tri.v2, .h1 = tri.H1, .h2 = tri.H2, .h3 = tri.H3, .q1 = tri.Q1, .q2 = tri.Q2, .q3 = tri.Q3, .Color1 = tri.Color1, .Color2 = tri.Color2, .Color3 = tri.Color3, .TYPE = tri.Type, .Normal = midPoint}
                newTriangleList.Add(newMeshTriangle)
            Next

            Return newTriangleList

        End Function
        ''' <summary>
        ''' MyMeshType defaults to -1 and is passed unchanged to DrawTriangleLatitude.
        ''' </summary>
        Sub DrawOnGMAP(ByRef gmp As GMapControl, ByRef MyPen As Pen, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, Optional MyMeshType As Integer = -1)


            Dim myBrush As New SolidBrush(Color.Orange)
            Dim myBrush2 As New SolidBrush(GetTransparentColor(100, Color.Yellow))
            ' A fresh path replaces the previous one on every draw, so MyDetect.GRP holds only the
            ' shapes from the current call.
            MyDetect.GRP = New System.Drawing.Drawing2D.GraphicsPath
            DrawTriangleLatitude(gmp, MyPen, g, myBrush2, MyMeshType)
            ' The brushes are disposed right after drawing because they are created on every call.
            myBrush2.Dispose()
            myBrush.Dispose()




        End Sub


    End Class

End Module
