' Holds up to three indexes and an optional integer list, can copy itself, and stores the three
' indexes as XML. WriteToXML writes one element with an ID attribute and Index1 to Index3
' children; ReadXML takes those children and sets fields by element name.
Imports System.Xml

Module MOD_PairItemSelection

    Public Class PairItemSelection
        Public Index1 As Integer
        Public Index2 As Integer
        Public Index3 As Integer = -1
        Public Index1Items As List(Of Integer)

        Public Function Clone() As PairItemSelection
            Dim OUT As New PairItemSelection
            OUT.Index1 = Me.Index1
            OUT.Index2 = Me.Index2
            OUT.Index3 = Me.Index3
            ' A new list is built, so edits to the copy's list don't reach the original. A Nothing
            ' list stays Nothing.
            If Me.Index1Items IsNot Nothing Then
                OUT.Index1Items = New List(Of Integer)
                OUT.Index1Items.AddRange(Me.Index1Items)
            End If
            Return OUT
        End Function

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "PairItemSelection")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Index1", Index1)
            w.WriteElementString("Index2", Index2)
            w.WriteElementString("Index3", Index3)

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Unknown names are skipped and a missing element keeps the current value. CInt throws on
        ''' non-numeric text.
        ''' </summary>
        Public Sub ReadXML(ByRef wx As System.Xml.XmlNodeList)
            For Each x As XmlNode In wx

                Select Case x.LocalName

                    Case "Index1" : Index1 = CInt(x.InnerText)
                    Case "Index2" : Index2 = CInt(x.InnerText)
                    Case "Index3" : Index3 = CInt(x.InnerText)

                End Select

            Next
        End Sub

    End Class

End Module
