' Converts the program's points, nodes and numeric, Boolean and string collections to XML through
' an XmlWriter, and rebuilds them from XmlDocument nodes; it also loads files and runs XPath
' queries on them. Each writer opens an element named by the caller with an ID attribute, writes a
' size element and then one "Point" child per item, and the matching reader walks that element's
' children by local name. Size elements hold the upper bound, not the count, with -1 meaning
' nothing or empty, and the name differs by family ("Npoints", "Points", "ni"/"nj"), so data must
' be read back with the reader that pairs with its writer. A single module-level document is
' shared only by XmlLoad and XmlSave; the query helpers each load their own copy of the file.
Imports System.Xml


Module MOD_XML
    ''' <summary>
    ''' Shared between XmlLoad and XmlSave only: XmlSave writes whatever this document holds, so
    ''' XmlLoad must have filled it first or an empty document is saved.
    ''' </summary>
    Private xmldoc As XmlDocument = New XmlDocument()
    Private myelement As XmlElement

    ''' <summary>
    ''' Replaces the shared document's content with the file at path; load errors from
    ''' XmlDocument.Load propagate to the caller.
    ''' </summary>
    Public Sub XmlLoad(path As String)
        xmldoc.Load(path)
    End Sub


    ''' <summary>
    ''' Loads the file into a fresh document on every call and returns the first node matching the
    ''' XPath, or Nothing when none matches. The element belongs to that private document, so edits
    ''' made to it (for example with Set_Value) are not written by XmlSave.
    ''' </summary>
    Public Function Return_XML_Element(ByVal Xdoc As String, ByVal Path As String) As XmlElement
        Dim _xmldoc As New XmlDocument()
        _xmldoc.Load(Xdoc)
        Return _xmldoc.SelectSingleNode(Path)
    End Function

    ''' <summary>
    ''' Looks up a direct child of inParentElement by name and returns its text; only one level is
    ''' searched, and the first matching child wins when names repeat.
    ''' </summary>
    Public Function Return_Column_Value(ByVal inParentElement As XmlElement, ByVal columnName As String) As String
        If (inParentElement.HasChildNodes) Then
            For i As Integer = 0 To inParentElement.ChildNodes.Count - 1
                ' Names are compared after upper-casing and trimming both sides, so "width", "
                ' WIDTH " and "Width" all match the same child.
                If (Trim(UCase(inParentElement.ChildNodes(i).Name)) = Trim(UCase(columnName))) Then
                    Return inParentElement.ChildNodes(i).InnerText
                End If
            Next
        End If
        ' An element with no children, or no child of that name, gives an empty string, so a
        ' missing column cannot be told apart from one that is present but empty.
        Return ""
    End Function

    ''' <summary>
    ''' Replaces the text of the first direct child whose name matches columnName, using the same
    ''' case- and space-insensitive comparison as Return_Column_Value; when no child matches,
    ''' nothing is changed and no error is raised.
    ''' </summary>
    Public Sub Set_Value(ByVal inParentElement As XmlElement, ByVal columnName As String, ByVal inNewInnerText As String)
        If (inParentElement.HasChildNodes) Then
            For i As Integer = 0 To inParentElement.ChildNodes.Count - 1
                If (Trim(UCase(inParentElement.ChildNodes(i).Name)) = Trim(UCase(columnName))) Then
                    inParentElement.ChildNodes(i).InnerText = inNewInnerText
                    Return
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Persists the shared document loaded by XmlLoad; only changes made to that document's own
    ''' nodes appear in the saved file.
    ''' </summary>
    Public Sub XmlSave(ByVal SaveFilepath As String)
        xmldoc.Save(SaveFilepath) 'save xml file
    End Sub

    ''' <summary>
    ''' Loads the file anew and returns every node matching the XPath; an unmatched path yields an
    ''' empty list rather than Nothing.
    ''' </summary>
    Public Function ReturnXmlNodeList(ByVal Xdoc As String, ByVal Path As String) As XmlNodeList
        Dim _xmldoc As New XmlDocument()
        _xmldoc.Load(Xdoc)
        Return _xmldoc.SelectNodes(Path)
    End Function
    ''' <summary>
    ''' Same node list as the two-argument overload, and additionally passes back through
    ''' AttributeVal the value of ReturnAttribute on the first node that matches the path.
    ''' </summary>
    Public Function ReturnXmlNodeList(ByVal Xdoc As String, ByVal Path As String, ByVal ReturnAttribute As String, ByRef AttributeVal As String) As XmlNodeList
        Dim _xmldoc As New XmlDocument()
        Dim xmldoc As New XmlDocument()
        xmldoc.Load(Xdoc)
        Dim myNodelist = xmldoc.SelectNodes(Path)
        _xmldoc.Load(Xdoc)
        ' The single node is the first in document order, i.e. the same node as the first entry of
        ' myNodelist, since both queries run on the same loaded document.
        Dim myNode = xmldoc.SelectSingleNode(Path)
        ' AttributeVal is always assigned: an empty string when the path matches nothing or when
        ' the first node lacks the attribute.
        If myNode IsNot Nothing Then
            If myNode.Attributes(ReturnAttribute) IsNot Nothing Then
                AttributeVal = myNode.Attributes(ReturnAttribute).Value
            Else
                AttributeVal = ""
            End If
        Else
            AttributeVal = ""
        End If
        Return myNodelist
    End Function

    ''' <summary>
    ''' Writes GenName with attribute ID, then "Npoints" holding the upper bound, then one "Point"
    ''' per element carrying its index as ID. Numbers pass through Visual Basic's implicit string
    ''' conversion and are read back with CDbl, both following the current culture, so files
    ''' round-trip when written and read under the same culture settings.
    ''' </summary>
    Public Sub WriteDpointArrayToXML(ByRef x As XmlWriter, ByRef s() As MODgraphs.Dpoint, ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not s Is Nothing Then
            ' Npoints is the upper bound: three points give Npoints 2 and Point IDs 0, 1 and 2; an
            ' empty array gives -1 and no Point elements.
            Dim n As Integer = s.GetUpperBound(0)
            x.WriteElementString("Npoints", n)
            For i = 0 To n
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("X", s(i).X)
                ' The Y member is stored under the element name "Z", and ReadDpointArrayFromXML,
                ' ReadDpointListFromXML and ReadDpointToXML map "Z" back to Y.
                x.WriteElementString("Z", s(i).Y)
                x.WriteEndElement()
            Next
        Else
            ' A Nothing array is written as Npoints -1, the same as an empty array, so the reader
            ' cannot distinguish the two.
            x.WriteElementString("Npoints", -1)
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' List form of WriteDpointArrayToXML producing identical XML, so either reader can load the
    ''' result.
    ''' </summary>
    Public Sub WriteDpointListToXML(ByRef x As XmlWriter, ByRef s As List(Of MODgraphs.Dpoint), ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not s Is Nothing Then
            ' Count minus one keeps Npoints as an upper bound, matching the array writer: an empty
            ' list writes -1.
            Dim n As Integer = s.Count - 1
            x.WriteElementString("Npoints", n)
            For i = 0 To n
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("X", s(i).X)
                x.WriteElementString("Z", s(i).Y)
                x.WriteEndElement()
            Next
        Else
            x.WriteElementString("Npoints", -1)
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Writes one point as GENNAME with an ID attribute and X and Z children; there is no size
    ''' element, so it pairs with ReadDpointToXML, not with the array or list readers.
    ''' </summary>
    Public Sub WriteDpointToXML(ByRef x As XmlWriter, ByRef s As MODgraphs.Dpoint, ByRef GENNAME As String, ByRef iD As String)
        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("ID", iD)
        x.WriteElementString("X", s.X)
        x.WriteElementString("Z", s.Y)
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Fills s from the X and Z children of w, Z going to Y; children with other names are ignored,
    ''' and a member whose child is absent keeps its previous value.
    ''' </summary>
    Public Sub ReadDpointToXML(ByRef w As XmlNode, ByRef s As MODgraphs.Dpoint)
        For Each wl As System.Xml.XmlNode In w.ChildNodes
            Select Case wl.LocalName
                Case "X"
                    s.X = wl.InnerText
                Case "Z"
                    s.Y = wl.InnerText
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Writes GenName with ID, then "Points" (not "Npoints") holding Count minus one, then one
    ''' "Point" with an ID attribute and a "Value" child per item. B must not be Nothing because
    ''' Count is read before any check; an empty list writes Points -1 and no Point elements. Read
    ''' back with ReadIntegerListFromXML.
    ''' </summary>
    Public Sub WriteIntegerListToXML(ByRef x As XmlWriter, ByRef GenName As String, ByRef B As List(Of Integer), ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        ' Example: a list {4, 7} gives Points 1 and Point IDs 0 and 1.
        Dim ni As Integer = B.Count - 1
        x.WriteElementString("Points", ni)
        If ni >= 0 Then
            For i = 0 To ni
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("Value", B(i))
                x.WriteEndElement()
            Next
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Same layout as WriteIntegerListToXML; read back with ReadDoubleListFromXML.
    ''' </summary>
    Public Sub WriteDoubleListToXML(ByRef x As XmlWriter, ByRef GenName As String, ByRef B As List(Of Double), ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        Dim ni As Integer = B.Count - 1
        x.WriteElementString("Points", ni)
        If ni >= 0 Then
            For i = 0 To ni
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("Value", B(i))
                x.WriteEndElement()
            Next
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Same layout as WriteIntegerListToXML; values become "True"/"False" text, which CBool in
    ''' ReadBooleanListFromXML accepts.
    ''' </summary>
    Public Sub WriteBooleanListToXML(ByRef x As XmlWriter, ByRef GenName As String, ByRef B As List(Of Boolean), ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        Dim ni As Integer = B.Count - 1
        x.WriteElementString("Points", ni)
        If ni >= 0 Then
            For i = 0 To ni
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("Value", B(i))
                x.WriteEndElement()
            Next
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Same layout as WriteIntegerListToXML; read back with ReadStringListFromXML, which keeps each
    ''' Value's text unchanged.
    ''' </summary>
    Public Sub WriteStringListToXML(ByRef x As XmlWriter, ByRef GenName As String, ByRef B As List(Of String), ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        Dim ni As Integer = B.Count - 1
        x.WriteElementString("Points", ni)
        If ni >= 0 Then
            For i = 0 To ni
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("Value", B(i))
                x.WriteEndElement()
            Next
        End If
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Array form of the "Points" layout; unlike the list writers a Nothing array is accepted and
    ''' written as Points -1. Read back with ReadBooleanArrayFromXML.
    ''' </summary>
    Public Sub WriteBooleanArrayToXM(ByRef x As XmlWriter, ByRef GenName As String, ByRef B() As Boolean, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        ' Starting at -1 makes Nothing and an empty array both produce Points -1 and skip the
        ' Point loop.
        Dim ni As Integer = -1
        If Not B Is Nothing Then
            ni = B.GetUpperBound(0)
        End If
        x.WriteElementString("Points", ni)
        If ni >= 0 Then
            For i = 0 To ni
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("Value", B(i))
                x.WriteEndElement()
            Next
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Same layout as WriteBooleanArrayToXM; also used by WriteVariableNodearrayToXML for each
    ''' node's Z array, and read back with ReadDoubleArrayFromXML.
    ''' </summary>
    Public Sub WriteDoubleArrayToXM(ByRef x As XmlWriter, ByRef GenName As String, ByRef B() As Double, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        Dim ni As Integer = -1
        If Not B Is Nothing Then
            ni = B.GetUpperBound(0)
        End If
        x.WriteElementString("Points", ni)
        If ni >= 0 Then
            For i = 0 To ni
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("Value", B(i))
                x.WriteEndElement()
            Next
        End If
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Same layout as WriteBooleanArrayToXM; read back with ReadIntegerArrayFromXML.
    ''' </summary>
    Public Sub WriteIntegerArrayToXML(ByRef x As XmlWriter, ByRef GenName As String, ByRef B() As Integer, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        Dim ni As Integer = -1
        If Not B Is Nothing Then
            ni = B.GetUpperBound(0)
        End If
        x.WriteElementString("Points", ni)
        If ni >= 0 Then
            For i = 0 To ni
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("Value", B(i))
                x.WriteEndElement()
            Next
        End If
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes a two-dimensional array as "ni" and "nj" (upper bounds of each dimension, -1 when B
    ''' is Nothing) followed by one "Point" per cell with explicit "i", "j" and "Value" children.
    ''' The reader places cells by their i and j children, so the Point ID attribute is not needed
    ''' to rebuild the array.
    ''' </summary>
    Public Sub WriteBoolean2ArrayToXML(ByRef x As XmlWriter, ByRef GenName As String, ByRef B(,) As Boolean, ByRef ID As String)
        Dim ni As Integer
        Dim nj As Integer
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not B Is Nothing Then
            ni = B.GetUpperBound(0)
            nj = B.GetUpperBound(1)
            x.WriteElementString("ni", ni)
            x.WriteElementString("nj", nj)
        Else
            x.WriteElementString("ni", -1)
            x.WriteElementString("nj", -1)
            ni = -1
            nj = -1
        End If
        ' Both bounds must be at least zero before any cell is written; for Nothing the -1 values
        ' set above skip the loop.
        If ni >= 0 And nj >= 0 Then
            Dim n As Integer = -1
            For i = 0 To ni
                For j = 0 To nj
                    x.WriteStartElement("Point")
                    n = n + i
                    x.WriteAttributeString("ID", n)
                    ' Row-major order: for a 2x3 array cells go (0,0), (0,1), (0,2), (1,0) and so
                    ' on, with i and j written before Value as ReadBoolean2ArrayXML expects.
                    x.WriteElementString("i", i)
                    x.WriteElementString("j", j)
                    x.WriteElementString("Value", CBool(B(i, j)))
                    x.WriteEndElement()
                Next
            Next
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Integer version of WriteBoolean2ArrayToXML with the same layout; read back with
    ''' ReadInteger2ArrayXML.
    ''' </summary>
    Public Sub WriteInteger2ArrayToXML(ByRef x As XmlWriter, ByRef GenName As String, ByRef B(,) As Integer, ByRef ID As String)
        Dim ni As Integer
        Dim nj As Integer
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not B Is Nothing Then
            ni = B.GetUpperBound(0)
            nj = B.GetUpperBound(1)
            x.WriteElementString("ni", ni)
            x.WriteElementString("nj", nj)
        Else
            x.WriteElementString("ni", -1)
            x.WriteElementString("nj", -1)
            ni = -1
            nj = -1
        End If
        If ni >= 0 And nj >= 0 Then
            Dim n As Integer = -1
            For i = 0 To ni
                For j = 0 To nj
                    x.WriteStartElement("Point")
                    n = n + i
                    x.WriteAttributeString("ID", n)
                    x.WriteElementString("i", i)
                    x.WriteElementString("j", j)
                    x.WriteElementString("Value", B(i, j))
                    x.WriteEndElement()
                Next
            Next
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Double version of WriteBoolean2ArrayToXML with the same layout; read back with
    ''' ReadDouble2ArrayXML.
    ''' </summary>
    Public Sub WriteDouble2ArrayToXML(ByRef x As XmlWriter, ByRef GenName As String, ByRef B(,) As Double, ByRef ID As String)
        Dim ni As Integer
        Dim nj As Integer
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not B Is Nothing Then
            ni = B.GetUpperBound(0)
            nj = B.GetUpperBound(1)
            x.WriteElementString("ni", ni)
            x.WriteElementString("nj", nj)
        Else
            x.WriteElementString("ni", -1)
            x.WriteElementString("nj", -1)
            ni = -1
            nj = -1
        End If
        If ni >= 0 And nj >= 0 Then
            Dim n As Integer = -1
            For i = 0 To ni
                For j = 0 To nj
                    x.WriteStartElement("Point")
                    n = n + i
                    x.WriteAttributeString("ID", n)
                    x.WriteElementString("i", i)
                    x.WriteElementString("j", j)
                    x.WriteElementString("Value", B(i, j))
                    x.WriteEndElement()
                Next
            Next
        End If
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes an array of nodes as GenName with ID, "Npoints" holding the upper bound, then one
    ''' "Point" per node with NAME, X, Y, Z and IsSurface children. Read back with ReadNodearrayXML.
    ''' </summary>
    Public Sub WriteNodearrayToXML(ByRef x As XmlWriter, ByRef s() As MOD_NodeClass.NODE, ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not s Is Nothing Then
            Dim n As Integer = s.GetUpperBound(0)
            x.WriteElementString("Npoints", n)
            For i = 0 To n
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                ' A node with an empty name is given "N" plus its index before writing, and the
                ' new name stays on the caller's node: the fourth unnamed node becomes "N3" both
                ' in the file and in memory.
                If s(i).Name = "" Then s(i).Name = "N" & i
                x.WriteElementString("NAME", s(i).Name)
                x.WriteElementString("X", s(i).X)
                x.WriteElementString("Y", s(i).Y)
                x.WriteElementString("Z", s(i).Z)
                x.WriteElementString("IsSurface", s(i).IsSurface)
                x.WriteEndElement()
            Next
        Else
            x.WriteElementString("Npoints", -1)
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' List counterpart of WriteNodearrayToXML that also writes each node's TAG; read back with
    ''' ReadNodeListXML, which restores TAG and IsSurface.
    ''' </summary>
    Public Sub WriteNodeListToXML(ByRef x As XmlWriter, ByRef s As List(Of MOD_NodeClass.NODE), ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not s Is Nothing Then
            Dim n As Integer = s.Count - 1
            x.WriteElementString("Npoints", n)
            For i As Integer = 0 To n
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                ' Like the array writer, an empty name is replaced by "N" plus the list index on
                ' the node itself, not only in the output.
                If s(i).Name = "" Then s(i).Name = "N" & i
                x.WriteElementString("NAME", s(i).Name)
                x.WriteElementString("TAG", s(i).TAG)
                x.WriteElementString("X", s(i).X)
                x.WriteElementString("Y", s(i).Y)
                x.WriteElementString("Z", s(i).Z)
                x.WriteElementString("IsSurface", s(i).IsSurface)
                x.WriteEndElement()
            Next
        Else
            x.WriteElementString("Npoints", -1)
        End If
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Rebuilds a node array from the children of a node-array element. s is first set to Nothing,
    ''' then sized from Npoints, and Point elements are filled in document order by a running
    ''' counter rather than by their ID attribute. Only NAME, X, Y and Z are taken from each Point;
    ''' other child elements are skipped.
    ''' </summary>
    Public Sub ReadNodearrayXML(ByRef wn As XmlNodeList, ByRef s() As MOD_NodeClass.NODE)
        s = Nothing
        Dim n As Integer = -1
        For Each wl As System.Xml.XmlNode In wn
            Select Case wl.LocalName
                Case "Npoints"
                    ' Npoints must come before any Point, as the writers emit it, because Points
                    ' are stored into the array it creates. A negative size leaves s as Nothing,
                    ' which is how an empty or Nothing array written as -1 comes back.
                    Dim size As Integer = CInt(wl.InnerText)
                    If size < 0 Then
                        Exit Select
                    End If
                    ReDim s(size)
                Case "Point"
                    n = n + 1
                    ' Each slot gets a fresh NODE(False) before its fields are set, so members not
                    ' present in the XML keep that constructor's values.
                    s(n) = New MOD_NodeClass.NODE(False)
                    For Each l As System.Xml.XmlNode In wl.ChildNodes
                        Select Case l.LocalName
                            Case "NAME"
                                s(n).Name = l.InnerText
                            Case "X"
                                s(n).X = l.InnerText
                            Case "Y"
                                s(n).Y = l.InnerText
                            Case "Z"
                                s(n).Z = l.InnerText
                        End Select
                    Next
                    ' Unnamed nodes get "N" plus their position, the same default the writers
                    ' apply, so a round trip never leaves an empty name.
                    If s(n).Name = "" Then s(n).Name = "N" & n
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds a node list from the children of a node-list element; s is always replaced by a new
    ''' list, and its length is the number of Point elements found, not the Npoints value. When
    ''' OptResetNullTags is True, nodes read with an empty TAG receive a value from NODE.SetNextTag.
    ''' </summary>
    Public Sub ReadNodeListXML(ByRef wn As XmlNodeList, ByRef s As List(Of MOD_NodeClass.NODE), OptResetNullTags As Boolean)
        s = New List(Of MOD_NodeClass.NODE)
        Dim n As Integer = -1
        For Each wl As System.Xml.XmlNode In wn
            Select Case wl.LocalName
                Case "Npoints"
                    Dim size As Integer = CInt(wl.InnerText)
                Case "Point"
                    n = n + 1
                    ' The node is added before its fields are read so that s(n) refers to it; n
                    ' tracks the index of the node just added.
                    s.Add(New MOD_NodeClass.NODE(False))
                    For Each l As System.Xml.XmlNode In wl.ChildNodes
                        Select Case l.LocalName
                            Case "NAME"
                                s(n).Name = l.InnerText
                            Case "TAG"
                                s(n).TAG = l.InnerText
                            Case "X"
                                s(n).X = l.InnerText
                            Case "Y"
                                s(n).Y = l.InnerText
                            Case "Z"
                                s(n).Z = l.InnerText
                            Case "IsSurface"
                                ' IsSurface text is the "True"/"False" produced by the writers'
                                ' implicit Boolean conversion, which CBool parses back.
                                s(n).IsSurface = CBool(l.InnerText)
                        End Select
                    Next
                    If s(n).Name = "" Then s(n).Name = "N" & n
                    ' Tags are assigned in document order, so with the option on, loading the same
                    ' file twice calls SetNextTag once per untagged node each time.
                    If OptResetNullTags Then
                        If s(n).TAG = "" Then s(n).TAG = MOD_NodeClass.NODE.SetNextTag()
                    End If

            End Select
        Next
    End Sub


    ''' <summary>
    ''' Writes a list of variable nodes like WriteNodeListToXML, except that each Point's Z is
    ''' itself an array, nested as a "Z" element in the "Points" layout with ID "array". An empty
    ''' list writes Npoints -1 and no points, the same as Nothing.
    ''' </summary>
    Public Sub WriteVariableNodearrayToXML(ByRef x As XmlWriter, ByRef s As List(Of Mod_Math.NODE_VAR), ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not s Is Nothing Then
            Dim n As Integer = s.Count - 1
            x.WriteElementString("Npoints", n)
            If n >= 0 Then
                For i = 0 To n
                    x.WriteStartElement("Point")
                    x.WriteAttributeString("ID", i)
                    x.WriteElementString("NAME", s(i).Name)
                    x.WriteElementString("X", s(i).X)
                    x.WriteElementString("Y", s(i).Y)
                    x.WriteElementString("TAG", s(i).TAG)
                    ' Nesting the double array under the element name "Z" is what lets
                    ' ReadVariableNodearrayXML hand that element straight to
                    ' ReadDoubleArrayFromXML.
                    WriteDoubleArrayToXM(x, "Z", s(i).Z, "array")
                    x.WriteEndElement()
                Next
            End If
        Else
            x.WriteElementString("Npoints", -1)
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Rebuilds a list of variable nodes from the children of the element written by
    ''' WriteVariableNodearrayToXML; s is always a new list, sized by the number of Point elements.
    ''' Each node's Z array is rebuilt from its nested "Z" element, and empty names and tags get
    ''' defaults.
    ''' </summary>
    Public Sub ReadVariableNodearrayXML(ByRef wn As XmlNodeList, ByRef s As List(Of Mod_Math.NODE_VAR))
        s = New List(Of Mod_Math.NODE_VAR)
        Dim n As Integer = -1
        For Each wl As System.Xml.XmlNode In wn
            Select Case wl.LocalName
                Case "Npoints"
                    Dim size As Integer = CInt(wl.InnerText)
                Case "Point"
                    s.Add(New Mod_Math.NODE_VAR(False))
                    ' n is taken from the list after adding, so it always indexes the node being
                    ' filled even though Npoints is not used.
                    n = s.Count - 1
                    For Each l As System.Xml.XmlNode In wl.ChildNodes
                        Select Case l.LocalName
                            Case "NAME"
                                s(n).Name = l.InnerText
                                ' The default name uses the "NV" prefix, so the third unnamed
                                ' variable node becomes "NV2"; a Point with no NAME child at all
                                ' keeps whatever name the constructor gives.
                                If s(n).Name = "" Then s(n).Name = "NV" & n
                            Case "X"
                                s(n).X = l.InnerText
                            Case "Y"
                                s(n).Y = l.InnerText
                            Case "TAG"
                                s(n).TAG = l.InnerText
                            Case "Z"
                                ' The nested "Z" element is in the "Points" layout, so
                                ' ReadDoubleArrayFromXML resets and resizes s(n).Z from it.
                                ReadDoubleArrayFromXML(l, s(n).Z)
                        End Select
                    Next
                    ' Unlike ReadNodeListXML this default is unconditional: every node left with
                    ' an empty TAG gets one from NODE_VAR.SetNextTag.
                    If s(n).TAG = "" Then s(n).TAG = Mod_Math.NODE_VAR.SetNextTag()
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Writes a list of Node3D as "Npoints" plus one "Point" per node with NAME, TAG, X, Y and Z;
    ''' the output matches what ReadNode3DListFromXML and ReadNode3DarrayFromXML read.
    ''' </summary>
    Public Sub WriteNode3DListToXML(ByRef x As XmlWriter, ByRef s As List(Of MOD_RC_Slab.Node3D), ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not s Is Nothing Then
            Dim n As Integer = s.Count - 1
            x.WriteElementString("Npoints", n)
            For i = 0 To n
                x.WriteStartElement("Point")
                x.WriteAttributeString("ID", i)
                x.WriteElementString("NAME", s(i).Name)
                x.WriteElementString("TAG", s(i).TAG)
                x.WriteElementString("X", s(i).X)
                x.WriteElementString("Y", s(i).Y)
                x.WriteElementString("Z", s(i).Z)
                x.WriteEndElement()
            Next
        Else
            x.WriteElementString("Npoints", -1)
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Writes each node as a "Node3" child with ID "node" and no size element, so the list length
    ''' is simply the number of Node3 children; a Nothing list writes an empty GenName element. Read
    ''' back with ReadNode3toXMLlist.
    ''' </summary>
    Public Sub WriteNode3toXMLlist(ByRef x As XmlWriter, ByRef s As List(Of MOD_NodeClass.NODE), ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not s Is Nothing Then
            For Each no In s
                ' Every Node3 element carries the full field set of WriteNode3ToXML, including
                ' Index and IsSurface, which the Npoints-style node writers leave out.
                WriteNode3ToXML(x, no, "Node3", "node")
            Next
        End If

        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Collects every "Node3" element from the given list in document order into a new list; other
    ''' element names are skipped, so an empty GenName element yields an empty list rather than
    ''' Nothing.
    ''' </summary>
    Public Sub ReadNode3toXMLlist(ByRef w As XmlNodeList, ByRef s As List(Of MOD_NodeClass.NODE))
        s = New List(Of MOD_NodeClass.NODE)
        s.Clear()
        For Each wl As System.Xml.XmlNode In w
            Select Case wl.LocalName
                Case "Node3"
                    Dim NewNode = New MOD_NodeClass.NODE(False)
                    ' NewNode already exists, so ReadNodeFromXML updates it in place instead of
                    ' creating another.
                    ReadNodeFromXML(wl, NewNode)
                    s.Add(NewNode)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Writes one node with NAME, TAG, IsSurface, Index, X, Y and Z children, the set
    ''' ReadNodeFromXML understands.
    ''' </summary>
    Public Sub WriteNode3ToXML(ByRef x As XmlWriter, ByRef s As MOD_NodeClass.NODE, ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        ' A Nothing node is replaced by NODE(False) and, being passed ByRef, that new node is
        ' handed back to the caller's variable as well as written.
        If s Is Nothing Then s = New MOD_NodeClass.NODE(False)
        x.WriteElementString("NAME", s.Name)
        x.WriteElementString("TAG", s.TAG)
        x.WriteElementString("IsSurface", s.IsSurface)
        x.WriteElementString("Index", s.Index)
        x.WriteElementString("X", s.X)
        x.WriteElementString("Y", s.Y)
        x.WriteElementString("Z", s.Z)
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Writes one Node3D with NAME, TAG, X, Y and Z; used per element by WriteNode3DarrayToXML and
    ''' readable with ReadNode3DFromXML.
    ''' </summary>
    Public Sub WriteNode3DToXML(ByRef x As XmlWriter, ByRef s As MOD_RC_Slab.Node3D, ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        x.WriteElementString("NAME", s.Name)
        x.WriteElementString("TAG", s.TAG)
        x.WriteElementString("X", s.X)
        x.WriteElementString("Y", s.Y)
        x.WriteElementString("Z", s.Z)
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Same element layout as WriteNode3DToXML for a NodeDx; read back with ReadNode3DXFromXML.
    ''' </summary>
    Public Sub WriteNode3DXToXML(ByRef x As XmlWriter, ByRef s As MitaRen.NodeDx, ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        x.WriteElementString("NAME", s.Name)
        x.WriteElementString("TAG", s.Tag)
        x.WriteElementString("X", s.x)
        x.WriteElementString("Y", s.y)
        x.WriteElementString("Z", s.z)
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes a Node3D array as "Npoints" plus one "Point" per slot via WriteNode3DToXML, with the
    ''' slot index as the ID that ReadNode3DarrayFromXML uses to place it.
    ''' </summary>
    Public Sub WriteNode3DarrayToXML(ByRef x As XmlWriter, ByRef s() As MOD_RC_Slab.Node3D, ByRef GenName As String, ByRef ID As String)
        x.WriteStartElement(GenName)
        x.WriteAttributeString("ID", ID)
        If Not s Is Nothing Then
            Dim n As Integer = s.GetUpperBound(0)
            x.WriteElementString("Npoints", n)
            For i = 0 To n
                ' Empty slots are filled with a new Node3D in the caller's array before writing,
                ' so every index from 0 to Npoints appears in the output.
                If s(i) Is Nothing Then s(i) = New MOD_RC_Slab.Node3D
                WriteNode3DToXML(x, s(i), "Point", i)
            Next
        Else
            x.WriteElementString("Npoints", -1)
        End If
        x.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Fills a Dpoint array from an element written by WriteDpointArrayToXML, placing each Point at
    ''' the index in its ID attribute. s is not cleared first, so when Npoints is negative it keeps
    ''' whatever the caller passed in.
    ''' </summary>
    Public Sub ReadDpointArrayFromXML(ByRef xL As Xml.XmlNode, ByRef s() As MODgraphs.Dpoint)
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Npoints"
                    Dim nc As Integer = CInt(xl1.InnerText)
                    ' A non-negative Npoints must precede the Points: ReDim allocates slots 0 to
                    ' nc, and an ID outside that range raises an IndexOutOfRangeException.
                    If nc < 0 Then Exit Select
                    ReDim s(nc)
                Case "Point"
                    ' Placement comes from the ID attribute, so Point elements may appear in any
                    ' order; every Point must carry an ID or reading fails.
                    Dim index As Integer = CInt(xl1.Attributes("ID").InnerText)
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        Select Case xl2.LocalName
                            Case "X"
                                s(index).X = CDbl(xl2.InnerText)
                            Case "Z"
                                s(index).Y = CDbl(xl2.InnerText)
                        End Select
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reads the same XML as ReadDpointArrayFromXML into a list, appending points in document
    ''' order; the caller's list is reused if present and always cleared first.
    ''' </summary>
    Public Sub ReadDpointListFromXML(ByRef xL As Xml.XmlNode, ByRef s As List(Of MODgraphs.Dpoint))
        If s Is Nothing Then s = New List(Of MODgraphs.Dpoint)
        s.Clear()
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Npoints"
                    Dim nc As Integer = CInt(xl1.InnerText)
                Case "Point"
                    Dim index As Integer = CInt(xl1.Attributes("ID").InnerText)
                    ' lp starts from Nothing for each Point, so a Point missing X or Z gets that
                    ' member's default instead of the previous point's value.
                    Dim lp As MODgraphs.Dpoint = Nothing
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        Select Case xl2.LocalName
                            Case "X"
                                lp.X = CDbl(xl2.InnerText)
                            Case "Z"
                                lp.Y = CDbl(xl2.InnerText)
                        End Select
                    Next
                    ' Order in the list follows element order, not the ID attribute, so IDs
                    ' written out of sequence do not reorder the points.
                    s.Add(lp)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Reads a Node3D list written by WriteNode3DListToXML or WriteNode3DarrayToXML, appending one
    ''' new Node3D per Point in document order; the list is reused when present and always cleared
    ''' first.
    ''' </summary>
    Public Sub ReadNode3DListFromXML(ByRef xL As Xml.XmlNode, ByRef s As List(Of MOD_RC_Slab.Node3D))
        If s Is Nothing Then s = New List(Of MOD_RC_Slab.Node3D)
        s.Clear()
        Dim ni As Integer
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Npoints"
                    Dim nc As Integer = CInt(xl1.InnerText)
                Case "Point"
                    ni = CInt(xl1.Attributes("ID").InnerText)
                    Dim lp As New MOD_RC_Slab.Node3D
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        Select Case xl2.LocalName
                            Case "NAME"
                                lp.Name = xl2.InnerText
                            Case "TAG"
                                lp.TAG = xl2.InnerText
                            Case "X"
                                lp.X = CDbl(xl2.InnerText)
                            Case "Y"
                                lp.Y = CDbl(xl2.InnerText)
                            ' Both "Z" and "z" are accepted for the third coordinate; all other
                            ' names are case-sensitive.
                            Case "Z",
                                 "z"
                                lp.Z = CDbl(xl2.InnerText)
                        End Select
                    Next
                    s.Add(lp)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds a Node3D array, sized from Npoints and filled by each Point's ID attribute; s is
    ''' reset to Nothing first.
    ''' </summary>
    Public Sub ReadNode3DarrayFromXML(ByRef xL As Xml.XmlNode, ByRef s() As MOD_RC_Slab.Node3D)
        s = Nothing
        Dim ni As Integer = -1
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Npoints"
                    Dim nc As Integer = CInt(xl1.InnerText)
                    ' No negative check here: Npoints -1 gives ReDim s(-1), a zero-length array,
                    ' so an empty or Nothing array comes back as empty rather than Nothing.
                    ' Npoints must come before the Points.
                    ReDim s(nc)
                Case "Point"
                    ' Each Point creates a new Node3D at its ID; slots that no Point names stay
                    ' Nothing.
                    ni = CInt(xl1.Attributes("ID").InnerText)
                    s(ni) = New MOD_RC_Slab.Node3D
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        Select Case xl2.LocalName
                            Case "NAME"
                                s(ni).Name = xl2.InnerText
                            Case "TAG"
                                s(ni).TAG = xl2.InnerText
                            Case "X"
                                s(ni).X = CDbl(xl2.InnerText)
                            Case "Y"
                                s(ni).Y = CDbl(xl2.InnerText)
                            Case "z",
                                 "Z"
                                s(ni).Z = CDbl(xl2.InnerText)
                        End Select
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Reads one node's children into p, creating p only when it is Nothing; an existing node is
    ''' updated in place, so fields absent from the XML keep their current values.
    ''' </summary>
    Public Sub ReadNodeFromXML(ByRef xl As XmlNode, ByRef p As MOD_NodeClass.NODE)
        ' Because p is ByRef, a node created here replaces the caller's Nothing variable.
        If p Is Nothing Then p = New MOD_NodeClass.NODE(False)
        For Each xl1 As XmlNode In xl.ChildNodes
            Select Case xl1.LocalName
                Case "NAME"
                    p.Name = xl1.InnerText
                Case "TAG"
                    p.TAG = xl1.InnerText

                Case "X"
                    p.X = CDbl(xl1.InnerText)
                Case "Y"
                    p.Y = CDbl(xl1.InnerText)
                Case "z",
                     "Z"
                    p.Z = CDbl(xl1.InnerText)
                Case "IsSurface"
                    p.IsSurface = CBool(xl1.InnerText)
                Case "Index"
                    p.Index = CInt(xl1.InnerText)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Always replaces p with a new Node3D before reading, so any previous values are discarded and
    ''' absent fields take the constructor's defaults.
    ''' </summary>
    Public Sub ReadNode3DFromXML(ByRef xl As XmlNode, ByRef p As MOD_RC_Slab.Node3D)
        p = New MOD_RC_Slab.Node3D
        For Each xl1 As XmlNode In xl.ChildNodes
            Select Case xl1.LocalName
                Case "NAME"
                    p.Name = xl1.InnerText
                Case "TAG"
                    p.TAG = xl1.InnerText
                Case "X"
                    p.X = CDbl(xl1.InnerText)
                Case "Y"
                    p.Y = CDbl(xl1.InnerText)
                Case "z",
                     "Z"
                    p.Z = CDbl(xl1.InnerText)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Same reading rules as ReadNode3DFromXML for a NodeDx, always starting from a new instance.
    ''' </summary>
    Public Sub ReadNode3DXFromXML(ByRef xl As XmlNode, ByRef p As MitaRen.NodeDx)
        p = New MitaRen.NodeDx
        For Each xl1 As XmlNode In xl.ChildNodes
            Select Case xl1.LocalName
                Case "NAME"
                    p.Name = xl1.InnerText
                Case "TAG"
                    p.Tag = xl1.InnerText
                Case "X"
                    p.x = CDbl(xl1.InnerText)
                Case "Y"
                    p.y = CDbl(xl1.InnerText)
                Case "z",
                     "Z"
                    p.z = CDbl(xl1.InnerText)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds a two-dimensional Boolean array from the children written by
    ''' WriteBoolean2ArrayToXML, placing each Value at the i and j given beside it. ni and nj start
    ''' at 0, and the array is allocated only when "nj" is seen, so "ni" must precede "nj" as the
    ''' writer emits them.
    ''' </summary>
    Public Sub ReadBoolean2ArrayXML(ByRef wn As XmlNodeList, ByRef B(,) As Boolean)
        Dim ni As Integer
        Dim nj As Integer
        Dim i As Integer
        Dim j As Integer
        For Each wl As System.Xml.XmlNode In wn
            Select Case wl.LocalName
                Case "ni"
                    ni = CInt(wl.InnerText)
                Case "nj"
                    nj = CInt(wl.InnerText)
                    ' For the -1/-1 written for a Nothing array no ReDim happens and B keeps
                    ' whatever the caller passed; otherwise ni 1 and nj 2 give a 2x3 array with
                    ' every cell False until set.
                    If ni >= 0 And nj >= 0 Then
                        ReDim B(ni, nj)
                    End If
                Case "Point"
                    ' i and j are declared outside the loop and keep their last values, so within
                    ' a Point they must precede Value, and a Point lacking one reuses the previous
                    ' Point's index.
                    For Each l As System.Xml.XmlNode In wl.ChildNodes
                        Select Case l.LocalName
                            Case "i"
                                i = CInt(l.InnerText)
                            Case "j"
                                j = CInt(l.InnerText)
                            Case "Value"
                                B(i, j) = CBool(l.InnerText)
                        End Select
                    Next
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Double version of ReadBoolean2ArrayXML with the same ordering rules; Values go through CDbl.
    ''' </summary>
    Public Sub ReadDouble2ArrayXML(ByRef wn As XmlNodeList, ByRef B(,) As Double)
        Dim ni As Integer
        Dim nj As Integer
        Dim i As Integer
        Dim j As Integer
        For Each wl As System.Xml.XmlNode In wn
            Select Case wl.LocalName
                Case "ni"
                    ni = CInt(wl.InnerText)
                Case "nj"
                    nj = CInt(wl.InnerText)
                    If ni >= 0 And nj >= 0 Then
                        ReDim B(ni, nj)
                    End If
                Case "Point"
                    For Each l As System.Xml.XmlNode In wl.ChildNodes
                        Select Case l.LocalName
                            Case "i"
                                i = CInt(l.InnerText)
                            Case "j"
                                j = CInt(l.InnerText)
                            Case "Value"
                                B(i, j) = CDbl(l.InnerText)
                        End Select
                    Next
            End Select
        Next

    End Sub
    ''' <summary>
    ''' Integer version of ReadBoolean2ArrayXML with the same ordering rules; Values go through
    ''' CInt.
    ''' </summary>
    Public Sub ReadInteger2ArrayXML(ByRef wn As XmlNodeList, ByRef B(,) As Integer)
        Dim ni As Integer
        Dim nj As Integer
        Dim i As Integer
        Dim j As Integer
        For Each wl As System.Xml.XmlNode In wn
            Select Case wl.LocalName
                Case "ni"
                    ni = CInt(wl.InnerText)
                Case "nj"
                    nj = CInt(wl.InnerText)
                    If ni >= 0 And nj >= 0 Then
                        ReDim B(ni, nj)
                    End If
                Case "Point"
                    For Each l As System.Xml.XmlNode In wl.ChildNodes
                        Select Case l.LocalName
                            Case "i"
                                i = CInt(l.InnerText)
                            Case "j"
                                j = CInt(l.InnerText)
                            Case "Value"
                                B(i, j) = CInt(l.InnerText)
                        End Select
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds a Boolean array from the "Points" layout of WriteBooleanArrayToXM, placing each
    ''' Value at its Point's ID. B is reset to Nothing first.
    ''' </summary>
    Public Sub ReadBooleanArrayFromXML(ByRef xL As Xml.XmlNode, ByRef B() As Boolean)
        Dim ni As Integer = -1
        Dim ind As Integer
        Dim nc As Integer
        B = Nothing
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Points"
                    nc = CInt(xl1.InnerText)
                    ' A negative size (-1 for Nothing or empty) leaves B as Nothing; otherwise
                    ' ReDim allocates 0 to nc with all entries False until a Point sets them.
                    If nc < 0 Then Exit Select
                    ReDim B(nc)
                Case "Point"
                    ' The ID attribute chooses the slot, so every Point needs an ID within 0 to
                    ' nc, and "Points" must come before them.
                    ind = CInt(xl1.Attributes("ID").InnerText)
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        If xl2.LocalName = "Value" Then B(ind) = CBool(xl2.InnerText)
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Appends each Point's Value in document order to the caller's list, which must not be Nothing
    ''' because it is cleared first; the Points size and ID attributes do not affect placement.
    ''' </summary>
    Public Sub ReadIntegerListFromXML(ByRef xL As Xml.XmlNode, ByRef B As List(Of Integer))
        Dim ind As Integer
        B.Clear()
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Points"
                    Dim nc As Integer = CInt(xl1.InnerText)
                Case "Point"
                    ind = CInt(xl1.Attributes("ID").InnerText)
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        If xl2.LocalName = "Value" Then
                            ' Each Value goes through CInt, so non-numeric text raises an
                            ' InvalidCastException and leaves the list partly filled.
                            Dim b1 As Integer = CInt(xl2.InnerText)
                            B.Add(b1)
                        End If
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Double counterpart of ReadIntegerListFromXML: same order and Nothing rules, with values
    ''' parsed by CDbl.
    ''' </summary>
    Public Sub ReadDoubleListFromXML(ByRef xL As Xml.XmlNode, ByRef B As List(Of Double))
        Dim ind As Integer
        B.Clear()
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Points"
                    Dim nc As Integer = CInt(xl1.InnerText)
                Case "Point"
                    ind = CInt(xl1.Attributes("ID").InnerText)
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        If xl2.LocalName = "Value" Then
                            Dim b1 As Double = CDbl(xl2.InnerText)
                            B.Add(b1)
                        End If
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Boolean counterpart of ReadIntegerListFromXML, parsing the "True"/"False" text with CBool.
    ''' </summary>
    Public Sub ReadBooleanListFromXML(ByRef xL As Xml.XmlNode, ByRef B As List(Of Boolean))
        Dim ind As Integer
        B.Clear()
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Points"
                    Dim nc As Integer = CInt(xl1.InnerText)
                Case "Point"
                    ind = CInt(xl1.Attributes("ID").InnerText)
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        If xl2.LocalName = "Value" Then
                            Dim b1 As Boolean = CBool(xl2.InnerText)
                            B.Add(b1)
                        End If
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Integer counterpart of ReadBooleanArrayFromXML: B is reset to Nothing, stays Nothing for a
    ''' negative size, and each Value lands at its Point's ID.
    ''' </summary>
    Public Sub ReadIntegerArrayFromXML(ByRef xL As Xml.XmlNode, ByRef B() As Integer)
        Dim ni As Integer = -1
        Dim ind As Integer
        Dim nc As Integer
        B = Nothing
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Points"
                    nc = CInt(xl1.InnerText)
                    If nc < 0 Then Exit Select
                    ReDim B(nc)
                Case "Point"
                    ind = CInt(xl1.Attributes("ID").InnerText)
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        If xl2.LocalName = "Value" Then B(ind) = CInt(xl2.InnerText)
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Double counterpart of ReadBooleanArrayFromXML; also reads the nested Z arrays of variable
    ''' nodes.
    ''' </summary>
    Public Sub ReadDoubleArrayFromXML(ByRef xL As Xml.XmlNode, ByRef B() As Double)
        Dim ni As Integer = -1
        Dim ind As Integer
        Dim nc As Integer
        B = Nothing
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Points"
                    nc = CInt(xl1.InnerText)
                    If nc < 0 Then Exit Select
                    ReDim B(nc)
                Case "Point"
                    ind = CInt(xl1.Attributes("ID").InnerText)
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        If xl2.LocalName = "Value" Then B(ind) = CDbl(xl2.InnerText)
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' String counterpart of ReadIntegerListFromXML: Values are appended as their text with no
    ''' conversion, so empty strings are kept as list entries.
    ''' </summary>
    Public Sub ReadStringListFromXML(ByRef xL As Xml.XmlNode, ByRef B As List(Of String))
        Dim ind As Integer
        B.Clear()
        For Each xl1 As System.Xml.XmlNode In xL.ChildNodes
            Select Case xl1.LocalName
                Case "Points"
                    Dim nc As Integer = CInt(xl1.InnerText)
                Case "Point"
                    ind = CInt(xl1.Attributes("ID").InnerText)
                    For Each xl2 As System.Xml.XmlNode In xl1.ChildNodes
                        If xl2.LocalName = "Value" Then
                            Dim b1 As String = xl2.InnerText
                            B.Add(b1)
                        End If
                    Next
            End Select
        Next
    End Sub

End Module
