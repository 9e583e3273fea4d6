Partial Public Class BaseFooting
    ''' <summary>Writes the footing as element GENNAME with attribute ID, in the style of the other XML writers.</summary>
    Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByVal GENNAME As String, ByVal ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Width", Width)
        w.WriteElementString("T", T)
        w.WriteEndElement()
    End Sub
    ''' <summary>Reads the child elements written by WriteToXML; unknown elements are skipped.</summary>
    Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
        For Each node As Xml.XmlNode In wn
            Select Case node.LocalName
                Case "Width" : Width = node.InnerText()
                Case "T" : T = node.InnerText()
            End Select
        Next
    End Sub
End Class
