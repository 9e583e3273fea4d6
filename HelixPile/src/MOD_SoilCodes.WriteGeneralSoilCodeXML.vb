' Serializes a list of General_SoilCode records into nested XML elements through a caller-supplied
' XmlWriter. The array writer opens a wrapper element, records the list's last index, and hands
' each item to the per-code writer. The per-code writer emits scalar fields and then three
' sub-lists, delegating soil cases to WriteSoilCodeCaseToXML and resistance factor sets to their
' own WriteToXML. Every element opened is closed before returning, so calls nest cleanly.
Imports System.Net.Mime.MediaTypeNames
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Xml
Imports HelixPile.HPCL_Script

Partial Module MOD_SoilCodes

#Region "XML save and load"
    Public Sub WriteGeneralSoilCodeArrayToXML(ByRef w As XmlWriter, ByRef G As List(Of General_SoilCode), ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "array")
        Dim i As Int32
        Dim ms As Int32 = -1
        ' A null list leaves ms at -1, so a missing or empty list both write Number -1 with no
        ' children; three codes write Number 2.
        If Not G Is Nothing Then ms = G.Count - 1
        w.WriteElementString("Number", CStr(ms))
        If ms >= 0 Then
            For i = 0 To ms
                ' The Int32 index converts implicitly to the String ID parameter, tagging items
                ' "0", "1", and so on.
                WriteGeneralSoilCodeToXML(w, G(i), "General_SoilCode", i)
            Next
        End If
        w.WriteEndElement()
    End Sub
    Public Sub WriteGeneralSoilCodeToXML(ByRef w As XmlWriter, ByRef S As General_SoilCode, ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Name", S.Name)
        w.WriteElementString("HasAASHTOfefs", CStr(S.HasAASHTOdefs))
        w.WriteElementString("HasGeneralCodeMode", CStr(S.HasGeneralCodeMode))
        w.WriteElementString("GeneralCodeMode", CStr(S.GeneralCodeMode))

        'Пишем массив
        w.WriteStartElement("SoilCodeCases")
        w.WriteAttributeString("ID", "all")
        Dim i As Int32
        Dim ms As Int32 = -1
        If Not S.S Is Nothing Then ms = S.S.Count - 1
        ' Like Number, Cases stores the last index rather than the count.
        w.WriteElementString("Cases", CStr(ms))
        If ms >= 0 Then
            For i = 0 To ms
                WriteSoilCodeCaseToXML(w, S.S(i), i)
            Next
        End If
        w.WriteEndElement()

        'Пишем массив PileR
        ms = -1
        If Not S.PileR Is Nothing Then ms = S.PileR.Count - 1
        w.WriteStartElement("PileResistanceFactorSet")
        w.WriteAttributeString("ID", "all")
        w.WriteElementString("Cases", CStr(ms))
        If ms >= 0 Then
            For i = 0 To ms
                ' Each factor set serializes itself, receiving its position as an index.
                S.PileR(i).WriteToXML(w, i)
            Next
        End If
        w.WriteEndElement()

        'Пишем массив PileR_AASHTO
        ms = -1
        If Not S.PileR_AASHTO Is Nothing Then ms = S.PileR_AASHTO.Count - 1
        w.WriteStartElement("PileResistanceFactorSetAASHTO")
        w.WriteAttributeString("ID", "all")
        w.WriteElementString("Cases", CStr(ms))
        If ms >= 0 Then
            For i = 0 To ms
                S.PileR_AASHTO(i).WriteToXML(w, i)
            Next
        End If
        w.WriteEndElement()

        'GeneralSoilCode
        w.WriteEndElement()
    End Sub

#End Region

End Module
