' Saves a list of support stage settings to XML and loads it back. WriteXMLlist writes one wrapper
' element with ID "list" and has each item write itself as a child element. ReadXMLlist clears the
' target list, then rebuilds it from the child elements, letting ReadXML fill each new object.
' Every value is stored as element text and matched back by element name.
Imports System.Math
Imports HelixPile.clsLayeredSoil.clsSoilLayer

Imports DeepExLinkCsharp
Imports Clipper2Lib
Imports GeometryLibNet

Partial Module MOD_Supports

    Partial Public Class SupportStageProperties


        Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of SupportStageProperties))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")

            Dim i As Integer = -1
            ' Items get IDs 0, 1, 2 and so on in list order, and the integer index is passed as
            ' text for the ID attribute.
            For Each O In L
                i += 1
                O.WriteToXML(w, i)
            Next
            w.WriteEndElement()

        End Sub

        Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SupportStageProperties))
            ' The list is emptied first, so reading replaces its contents rather than appending,
            ' and a node list with no matching children leaves it empty.
            L.Clear()
            For Each xn As Xml.XmlNode In wn
                Select Case xn.LocalName
                    ' Only this name is read, which matches WriteToXML's default element name; any
                    ' other child is skipped.
                    Case "SupportStageProperties"
                        Dim O As SupportStageProperties
                        O = New SupportStageProperties()
                        O.ReadXML(xn.ChildNodes)
                        L.Add(O)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writing with a different GENNAME produces elements that ReadXMLlist will not pick up.
        ''' </summary>
        Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "SupportStageProperties")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("MyN", MyN)


            w.WriteElementString("IsActive", IsActive)
            w.WriteElementString("IsPrestressed", IsPrestressed)
            w.WriteElementString("Prestress", Prestress)
            w.WriteElementString("ThermalE", ThermalE)
            w.WriteElementString("Temperature", Temperature)
            w.WriteElementString("TreatSlabAsPlug", TreatSlabAsPlug)
            w.WriteElementString("PaccidentH", PaccidentH)
            w.WriteElementString("PaccidentY", PaccidentY)

            w.WriteEndElement()
        End Sub

        Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            ' Elements may come in any order; an absent one leaves its field at the value the
            ' constructor set, and unknown names are ignored.
            For Each xn As Xml.XmlNode In wn
                Select Case xn.LocalName
                    Case "MyN" : MyN = xn.InnerText

                    Case "IsActive" : IsActive = xn.InnerText
                    Case "IsPrestressed" : IsPrestressed = xn.InnerText
                    Case "Prestress" : Prestress = xn.InnerText
                    Case "ThermalE" : ThermalE = xn.InnerText
                    Case "Temperature" : Temperature = xn.InnerText
                    Case "TreatSlabAsPlug" : TreatSlabAsPlug = xn.InnerText
                    Case "PaccidentH" : PaccidentH = xn.InnerText
                    Case "PaccidentY" : PaccidentY = xn.InnerText
                End Select
            Next
        End Sub


    End Class

End Module
