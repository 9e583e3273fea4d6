Partial Module MOD_BoreholeLogTemplate
    ''' <summary>The borehole log templates in use; entry 0 is the base template (ReadTemplatesXML fills such a list).</summary>
    Public BoreholeTemplates As New System.Collections.Generic.List(Of BoreholeLogTemplate)
End Module
