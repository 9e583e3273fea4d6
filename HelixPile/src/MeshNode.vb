''' <summary>
''' Узел сетки
''' </summary>
Public Class MeshNode
    ''' <summary>
    ''' координата по X
    ''' </summary>
    Public x As Double
    ''' <summary>
    ''' координата по Y
    ''' </summary>
    Public y As Double
    ''' <summary>
    ''' номер узла
    ''' </summary>
    Public id As Integer
    ''' <summary>
    ''' диаметр узла
    ''' </summary>
    Public meshD As Double
    Public IntersectNode As Boolean = False ' Пересекает ли грань сваю?
    ''' <summary>
    ''' Нагрузка на узел Px, дан
    ''' </summary>
    Public Px As Single
    ''' <summary>
    ''' Pz and Myy, together with Px, make up the point load that recordPointLoad writes. The load
    ''' fields, D and ProjectionLength are not saved by WriteToXML and are not copied by clone.
    ''' </summary>
    Public Pz As Single
    Public Myy As Single
    Public D As Single
    Public ProjectionLength As Single
    Public Sub New(id, x, y, meshD)
        Me.id = id
        Me.x = x
        Me.y = y
        Me.meshD = meshD
    End Sub
    ''' <summary>
    ''' Only id, x, y and meshD reach the copy, so its IntersectNode is False and its loads are
    ''' zero.
    ''' </summary>
    Public Function clone()
        Return New MeshNode(id, x, y, meshD)
    End Function
    ''' <summary>
    ''' Возвращает отметку узла
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function z() As Double
        ' The elevation is the y coordinate, so y is the vertical axis.
        Return y
    End Function
    ''' <summary>
    ''' Writes one MeshNode element whose ID attribute is elementId, which is separate from the id
    ''' child element. Numbers and the flag are converted to text implicitly.
    ''' </summary>
    Public Sub WriteToXML(ByRef v As System.Xml.XmlWriter, ByRef elementId As String)
        v.WriteStartElement("MeshNode")
        v.WriteAttributeString("ID", elementId)
        v.WriteElementString("x", x)
        v.WriteElementString("y", y)
        v.WriteElementString("id", id)
        v.WriteElementString("meshD", meshD)
        v.WriteElementString("IntersectNode", IntersectNode)
        v.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Expects the child nodes of an element written by WriteToXML. Unknown names are skipped, and
    ''' a missing child leaves its field unchanged.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xl As System.Xml.XmlNodeList)
        For Each n As System.Xml.XmlNode In xl
            Select Case n.LocalName
                Case "x"
                    x = n.InnerText
                Case "y"
                    y = n.InnerText
                Case "id"
                    id = n.InnerText
                Case "meshD"
                    meshD = n.InnerText
                Case "IntersectNode"
                    IntersectNode = n.InnerText
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Each record sub appends one text command to file number 1, which must already be open for
    ''' output. Here the node is written as id, x, then elevation.
    ''' </summary>
    Sub recordNode()
        PrintLine(1, "node " & id & " " & x & " " & z())
    End Sub
    ''' <summary>
    ''' The three fixity values are written after the id in the order received, without any checks.
    ''' </summary>
    Sub recordfixity(fixX, fixZ, fixRy)
        PrintLine(1, "fix " & id & " " & fixX & " " & fixZ & " " & fixRy)
    End Sub
    Sub recordPointLoad()
        PrintLine(1, "load " & id & " " & Px & " " & Pz & " " & Myy)
    End Sub
    ''' <summary>
    ''' Sends the degree-of-freedom 1 displacement of this node to PushoverOut.out, with a time
    ''' column first.
    ''' </summary>
    Sub recordDispRecorder()
        PrintLine(1, "recorder Node -file PushoverOut.out -time -node " & id & " -dof 1 disp ")
    End Sub
End Class
