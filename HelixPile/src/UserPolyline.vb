Imports System.Xml
''' <summary>
''' A tunnel outline drawn by the user as a list of line and arc segments (userSegment). The
''' external outline is written as "UserPolylineEx", internal ones as "UserPolyline".
''' </summary>
Public Class UserPolyline
    Public pointlist As New List(Of userSegment)

    Public Function copyme() As UserPolyline
        Dim c As New UserPolyline
        For Each s In pointlist
            c.pointlist.Add(s.copyme())
        Next
        Return c
    End Function

    Public Sub updateUnits(ByRef convL As Double)
        For Each s In pointlist
            s.updateUnits(convL)
        Next
    End Sub

    Public Sub WriteToXML(ByRef v As XmlWriter, ByRef ID As String)
        Write(v, ID, "UserPolyline")
    End Sub
    Public Sub WriteToXMLex(ByRef v As XmlWriter, ByRef ID As String)
        Write(v, ID, "UserPolylineEx")
    End Sub
    Private Sub Write(ByRef v As XmlWriter, ByRef ID As String, ByVal name As String)
        v.WriteStartElement(name)
        v.WriteAttributeString("ID", ID)
        For Each s In pointlist
            s.WriteToXML(v, ID)
        Next
        v.WriteEndElement()
    End Sub

    Public Sub ReadFromXML(ByRef xl As XmlNodeList)
        pointlist.Clear()
        For Each x As XmlNode In xl
            If x.LocalName = "userSegment" Then
                Dim s As New userSegment(0, 0)
                s.ReadFromXML(x.ChildNodes)
                ' An arc is rebuilt through copyme so its construction points are set again.
                pointlist.Add(If(s.type = userSegment.type_arc, CType(s.copyme(), userSegment), s))
            End If
        Next
    End Sub
End Class
