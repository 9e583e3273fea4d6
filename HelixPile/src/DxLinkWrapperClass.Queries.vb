Imports MitaRen
''' <summary>Look-ups on the linked model and the refresh of its topo points and surfaces.</summary>
Partial Friend Class DxLinkWrapperClass

    ''' <summary>
    ''' Reference points of the items of wall segment SegTag (x = chainage from the start node, z
    ''' relative to it), filtered by wall type (Nothing = all) and, when FilterByElevation, to items
    ''' spanning EL; AddElevation shifts z by EL. Nothing when the model lacks the segment.
    ''' </summary>
    Public Function GetSegmentReferencePoints(ByVal SegTag As String, ByVal WallTypes As List(Of Integer), ByVal FilterByElevation As Boolean, ByVal EL As Double, ByVal AddElevation As Boolean) As List(Of Vertex)
        Dim S As WallSegmentDx = Nothing
        Try
            S = internalProject.CurrentModel().FindSegmentByTag(SegTag)
        Catch ex As Exception
            Return Nothing
        End Try
        If S Is Nothing Then Return Nothing
        Dim R As List(Of Vertex) = S.GetAllItemsReferencePoint(WallTypes, FilterByElevation, EL)
        If AddElevation Then
            For Each v In R
                v.z += EL
            Next
        End If
        Return R
    End Function

    Public Function GetSectionsAsList() As List(Of WallSectionDx)
        Return New List(Of WallSectionDx)(internalProject.GlobalProjectDB.WallSectionList)
    End Function

    Public Function GetTemplatesAsList() As List(Of WallTemplateDx)
        Return New List(Of WallTemplateDx)(internalProject.GlobalProjectDB.WallTemplateList)
    End Function

    ''' <summary>Replaces the model's topo points with those of the first 3D surface.</summary>
    Public Sub UpdateTopoPoints(ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If P3.Surfaces3D Is Nothing Then Exit Sub
        internalProject.CurrentModel().PointCollections.Clear()
        MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportTopoPointsToModel(internalProject, P3)
    End Sub

    ''' <summary>
    ''' Gives every 3D surface with topo points but no DTM its triangulated DTM, then rebuilds the
    ''' model surfaces.
    ''' </summary>
    Public Sub UpdateSurfaces(ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If P3.Surfaces3D Is Nothing OrElse P3.Surfaces3D.Count = 0 Then Exit Sub
        For Each S In P3.Surfaces3D
            If S IsNot Nothing AndAlso S.SurfaceDtm Is Nothing Then S.SetSurfaceDTMwithoutGrid()
        Next
        Try
            MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportSimple3dSurfacesToModel(internalProject, P3)
        Catch ex As Exception
            Console.WriteLine("DxLink surfaces: " & ex.Message)
        End Try
    End Sub
End Class
