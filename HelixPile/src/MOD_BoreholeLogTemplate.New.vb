Partial Module MOD_BoreholeLogTemplate
    Partial Public Class BoreholeLogTemplate
        ''' <summary>An empty template (no columns, no headers); SetTag gives it the next template tag.</summary>
        Public Sub New(ByVal SetTag As Boolean)
            Columns = New List(Of BoreholeColumn)
            Headers = New List(Of HeaderBox)
            If SetTag Then Tag = MOD_GeoBaseProject.GeoBaseProjectInfo.GetNextTemplateTag()
        End Sub
    End Class
End Module
