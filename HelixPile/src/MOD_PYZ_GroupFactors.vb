' Holds six scaling factors, each defaulting to 1.0, and moves them between instances and XML.
' Copy fills a target, WriteToXML writes a PYgroupFactors element with an ID attribute and one
' child per factor, and ReadFromXML reads those children back by local name, so both methods must
' use the same element names.
Imports System.Xml

Module MOD_PYZ_GroupFactors
    Public Class PYgroupFactors
        Public PX As Double = 1.0
        Public PY As Double = 1.0
        Public PZ As Double = 1.0
        Public YX As Double = 1.0
        Public YY As Double = 1.0
        Public YZ As Double = 1.0

        ''' <summary>
        ''' P2 is ByRef so that a Nothing argument is replaced by a new instance the caller can see;
        ''' an existing target is overwritten field by field.
        ''' </summary>
        Public Sub Copy(ByRef P2 As PYgroupFactors)
            If P2 Is Nothing Then
                P2 = New PYgroupFactors
            End If

            P2.PX = Me.PX
            P2.PY = Me.PY
            P2.PZ = Me.PZ

            P2.YX = Me.YX
            P2.YY = Me.YY
            P2.YZ = Me.YZ

        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef MyID As String)
            w.WriteStartElement("PYgroupFactors")

            w.WriteAttributeString("ID", MyID)

            w.WriteElementString("PX", PX)
            w.WriteElementString("PY", PY)
            w.WriteElementString("PZ", PZ)
            w.WriteElementString("YX", YX)
            w.WriteElementString("YY", YY)
            w.WriteElementString("YZ", YZ)
            w.WriteEndElement()
        End Sub

        Public Sub ReadFromXML(ByRef xL As XmlNode)

            ' Children with other names are ignored, and a factor whose element is absent keeps
            ' its current value.
            For Each L As XmlNode In xL.ChildNodes

                Select Case L.LocalName
                    Case "PX"
                        PX = L.InnerText
                    Case "PY"
                        PY = L.InnerText
                    Case "PZ"
                        PZ = L.InnerText
                    Case "YX"
                        YX = L.InnerText
                    Case "YY"
                        YY = L.InnerText
                    Case "YZ"
                        YZ = L.InnerText

                End Select

            Next
        End Sub

    End Class
End Module
