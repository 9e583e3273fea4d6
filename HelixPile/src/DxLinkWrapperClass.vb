' Each update method resets one part of internalProject and then has the converter export that
' part again from P3, so calling it again replaces the data instead of adding to it. The two flags
' record that perimeters and templates are present, whether they came from an update or from a
' loaded file. SaveFileName ties loading and saving to the project file name, so neither touches
' disk while the project has no name. The nested ConvertersToDxLink builds model wall segments
' from project wall segments, and IndexGetters turns indices into wale segments and node tags.
Imports MitaRen
''' <summary>
''' Keeps the project's linked MitaRen model (internalProject) in step with Project3D: nodes, wall
''' perimeters and segments, wall templates and beam sections are exported through
''' MOD_DeepLinkProjectGenerator.DeepExToHololensConverter; the model is saved to and read back
''' from an XML file beside the project file (project name + ".dxlink.xml").
''' </summary>
Friend Class DxLinkWrapperClass
    ''' <summary>
    ''' UpdateFromSaveFile replaces this object outright, so a reference taken before a load still
    ''' points at the previous project.
    ''' </summary>
    Public internalProject As New DeepExProject
    Public wallPerimetersUpdated As Boolean
    Public wallTemplatesUpdated As Boolean

    Private Shared Function SaveFileName() As String
        If String.IsNullOrEmpty(MyProjectFilename) Then Return ""
        ' ChangeExtension replaces only the last extension, so "Site.dxp" becomes
        ' "Site.dxlink.xml".
        Return IO.Path.ChangeExtension(MyProjectFilename, ".dxlink.xml")
    End Function

    ''' <summary>Rebuilds nodes, perimeters, supports and footings of the model from P3.</summary>
    Public Sub UpdateFromProject(ByRef P3 As MOD_3D_Project.Project3D_Deep)
        internalProject.GlobalProjectDB.ResetNodes()
        MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportNodesToProject(internalProject, P3)
        internalProject.CurrentModel().ResetWallPerimeters()
        MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportPerimetersToProject(internalProject, P3)
        ' Set before the Try block, so it stays True even when supports or footings fail below.
        wallPerimetersUpdated = True
        ' A failure here is only written to the console; the nodes and perimeters already exported
        ' stay in the model.
        Try
            internalProject.CurrentModel().ResetSupports()
            internalProject.CurrentModel().ResetWales()
            MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportSupportsToModel(internalProject.CurrentModel(), P3)
            internalProject.CurrentModel().ResetFootings()
            MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportFootingsToModel(internalProject.CurrentModel(), P3)
        Catch ex As Exception
            Console.WriteLine("DxLink update: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Replaces the wall templates of the model with those of every wall section.</summary>
    Public Sub updateWallTemplates(ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If P3.WallSections Is Nothing Then Exit Sub
        For Each W As MOD_Walls.Wall In P3.WallSections
            If W Is Nothing Then Continue For
            ' A wall whose template generation throws is logged and skipped, and the remaining
            ' walls are still processed.
            Try
                For Each T As WallTemplateDx In MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.GenerateFullWallTemplate(W, P3)
                    ' Removing by tag first means a template with the same tag is replaced rather
                    ' than duplicated.
                    internalProject.GlobalProjectDB.RemoveWallTemplate(T.Tag)
                    internalProject.GlobalProjectDB.AddWallTemplate(T)
                Next
            Catch ex As Exception
                Console.WriteLine("Wall template " & W.Tag & ": " & ex.Message)
            End Try
        Next
        ' Set after the loop even if every wall failed.
        wallTemplatesUpdated = True
    End Sub

    Public Sub UpdateBeamSections(ByRef P3 As MOD_3D_Project.Project3D_Deep)
        internalProject.GlobalProjectDB.ResetBeamSections()
        MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportBeamSectionsToProject(internalProject, P3)
    End Sub

    ''' <summary>Loads the model saved beside the project; False when there is none or it fails.</summary>
    Public Function UpdateFromSaveFile() As Boolean
        Dim f As String = SaveFileName()
        If f = "" OrElse Not IO.File.Exists(f) Then Return False
        Try
            Dim p As DeepExProject = Utilities.XML.ImportFromXML(Of DeepExProject)(f)
            ' When the import yields Nothing, internalProject is left as it was.
            If p Is Nothing Then Return False
            internalProject = p
            wallPerimetersUpdated = True
            ' Templates count as updated only when the loaded model holds at least one.
            wallTemplatesUpdated = internalProject.GlobalProjectDB.WallTemplateList.Count > 0
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ExportProjectToXML() As Boolean
        Dim f As String = SaveFileName()
        If f = "" Then Return False
        Try
            ' An exception gives False, the same as a failed export.
            Return Utilities.XML.ExportToXML(internalProject, f)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Class ConvertersToDxLink
        ''' <summary>
        ''' Model segment of wall segment S on perimeter WP: tags, end nodes, wall section and the
        ''' plan placement from the start node along the end node; individually generated items
        ''' (S.Items) are carried over.
        ''' </summary>
        Public Shared Function WallSegmentToDx(ByRef S As MOD_WallPerimeters.WallSegment, ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef P3 As MOD_3D_Project.Project3D_Deep) As WallSegmentDx
            If S Is Nothing Then Return Nothing
            Dim D As New WallSegmentDx With {.Tag = S.Tag, .Name = S.Name, .ParentPerimeterTag = WP.Tag}
            D.SetNodeTags(cl_HololensExporterDeep.DeepExLinkUtils.GetNodeTag(S.N1, S.IsVar1), cl_HololensExporterDeep.DeepExLinkUtils.GetNodeTag(S.N2, S.IsVar2))
            Dim Wsec As MOD_Walls.Wall = Nothing
            ' An index outside WallSections leaves no default section, and the width below falls
            ' back to D.Dimension.y.
            If P3.WallSections IsNot Nothing AndAlso S.WallSectionIndex >= 0 AndAlso S.WallSectionIndex <= P3.WallSections.GetUpperBound(0) Then Wsec = P3.WallSections(S.WallSectionIndex)
            If Wsec IsNot Nothing Then D.DefaultSectionTag = Wsec.Tag
            Dim A As Vertex = NodeVertex(S.N1, S.IsVar1, P3), B As Vertex = NodeVertex(S.N2, S.IsVar2, P3)
            If A IsNot Nothing AndAlso B IsNot Nothing Then
                ' Length and azimuth use plan coordinates only, so z is ignored: A (0,0) and B
                ' (3,4) give L = 5 and az ≈ 53.13 degrees.
                Dim L As Double = Math.Sqrt((B.x - A.x) ^ 2 + (B.y - A.y) ^ 2)
                Dim az As Double = Math.Atan2(B.y - A.y, B.x - A.x) * 180 / Math.PI
                D.SetupWallByNodeAndAzimuth(A, az, L, If(Wsec Is Nothing, D.Dimension.y, Wsec.W), D.Dimension.z)
            End If
            ' Individual items are used only when the flag is set and at least one item exists;
            ' otherwise the segment uses its single section.
            If S.UseIndividualElements AndAlso S.Items IsNot Nothing AndAlso S.Items.ItemList.Count > 0 Then
                D.UpdatePropertiesFrom(S.Items, True, False, False)
                ' Tag is assigned again after the items are copied, so the segment keeps S.Tag.
                D.Tag = S.Tag
                D.useSingleSection = False
            Else
                D.useSingleSection = True
            End If
            Return D
        End Function

        Public Shared Function WallsegmentsAsListFromPerimeterToDx(ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of WallSegmentDx)
            Dim R As New List(Of WallSegmentDx)
            For Each S In WP.SEGS
                Dim D As WallSegmentDx = WallSegmentToDx(S, WP, P3)
                ' Null project segments give Nothing and are left out of the list.
                If D IsNot Nothing Then R.Add(D)
            Next
            Return R
        End Function

        Private Shared Function NodeVertex(ByVal n As Integer, ByVal isVar As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Vertex
            If isVar Then
                ' An index out of range gives Nothing, so the segment gets no placement. A
                ' variable node takes the first entry of its Z values.
                If n < 0 OrElse n >= P3.NODES_VAR.Count Then Return Nothing
                Return New Vertex(P3.NODES_VAR(n).X, P3.NODES_VAR(n).Y, P3.NODES_VAR(n).Z(0))
            End If
            If n < 0 OrElse n >= P3.NODES.Count Then Return Nothing
            Return MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.NodeToVertexDX(P3.NODES(n))
        End Function
    End Class

    Public Class IndexGetters
        Public Shared Function GetWaleFromIndex(ByVal i As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MOD_Wales3D.WaleSegment
            ' An index out of range returns Nothing instead of throwing.
            If i < 0 OrElse i >= P3.WaleSegments.Count Then Return Nothing
            Return P3.WaleSegments(i)
        End Function
        Public Shared Function GetNodeTagFromIndex(ByVal n As Integer) As String
            ' The tag is always built as a fixed node (IsVar False).
            Return cl_HololensExporterDeep.DeepExLinkUtils.GetNodeTag(n, False)
        End Function
    End Class
End Class
