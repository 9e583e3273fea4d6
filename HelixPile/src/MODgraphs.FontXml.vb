Partial Module MODgraphs
    ''' <summary>Writes F as element ElementName with Name, Size and Style children, the form FontFromXML
    ''' reads back; Title, when given, goes in a Title attribute.</summary>
    Public Sub FontToXML(ByVal F As Font, ByRef w As Xml.XmlWriter, ByVal ElementName As String, Optional ByVal Title As String = "")
        If F Is Nothing Then Return
        w.WriteStartElement(ElementName)
        If Title <> "" Then w.WriteAttributeString("Title", Title)
        w.WriteElementString("Name", F.FontFamily.Name)
        w.WriteElementString("Size", F.Size.ToString(Globalization.CultureInfo.InvariantCulture))
        w.WriteElementString("Style", CInt(F.Style).ToString)
        w.WriteEndElement()
    End Sub
End Module
