' Saves and loads concrete beam and column sections and their reinforcement sets as XML, with the
' module-level section arrays as the data source. Each writer emits a count element followed by
' one child per item. The count holds the upper bound, not the item count, and is -1 when the
' collection is Nothing or empty. Array readers use that count to size their arrays before filling
' slots in document order. ReadConcreteSectionsXML attaches each rebar child to the most recent
' "Concrete_Section", so writers must emit a section before its rebar elements.
Imports System.Windows.Forms
Imports HelixPile.MOD_SectionRCtoXML
Imports HelixPile.MOD_CorrectTOLs
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Math

Partial Module MOD_ConcreteSections
    ''' <summary>
    ''' Writes the array under GENNAME with an ID attribute. Number is GetUpperBound, so three sets
    ''' write "2" and a Nothing array writes "-1" with no children.
    ''' </summary>
    Public Sub WriteReinforcementSetsToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef R() As ReinforcementSet)
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)
        Dim k As Integer = -1
        If R IsNot Nothing Then
            k = R.GetUpperBound(0)
        End If
        wn.WriteElementString("Number", k)
        If k >= 0 Then
            For i = 0 To k
                WriteReinforcementSetToXML(wn, "ReinforcementSet", i, R(i))
            Next
        End If
        wn.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Uses Count - 1, so this List overload writes exactly the same XML layout as the array
    ''' overload, and either reader can load it.
    ''' </summary>
    Public Sub WriteReinforcementSetsToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef R As List(Of ReinforcementSet))
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)
        Dim k As Integer = -1
        If R IsNot Nothing Then
            k = R.Count - 1
        End If
        wn.WriteElementString("Number", k)
        If k >= 0 Then
            For i = 0 To k
                WriteReinforcementSetToXML(wn, "ReinforcementSet", i, R(i))
            Next
        End If
        wn.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Each field becomes a named child. The rebar is nested under "R". Readers match by element
    ''' name, so the order of children does not matter when loading.
    ''' </summary>
    Public Sub WriteReinforcementSetToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef R As ReinforcementSet)
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)
        WriteRebarToXML(wn, "R", R.R, "R")
        wn.WriteElementString("N", R.N)
        wn.WriteElementString("C", R.C)
        wn.WriteElementString("Cclear", R.Cclear)
        wn.WriteElementString("Ast", R.Ast)
        wn.WriteElementString("UseSpacing", R.UseSpacing)
        wn.WriteElementString("Space", R.Space)
        wn.WriteElementString("Placement", R.Placement)
        wn.WriteElementString("L1", R.L1)
        wn.WriteElementString("L2", R.L2)
        wn.WriteElementString("OffsetX", R.OffsetX)
        wn.WriteElementString("Use", R.Use)
        wn.WriteEndElement()
    End Sub
    ''' <summary>
    ''' R is cleared first and only allocated when "Number" is read. This reader therefore relies on
    ''' "Number" coming before the first "ReinforcementSet" node. Set nodes fill slots 0, 1, 2 in
    ''' the order they appear.
    ''' </summary>
    Public Sub ReadReinforcementSetsFromXML(ByRef w As Xml.XmlNodeList, ByRef R() As ReinforcementSet)
        Dim OutputNumber As Integer
        R = Nothing
        Dim j As Integer = -1
        For Each node As Xml.XmlNode In w
            Select Case node.LocalName
                Case "Number"
                    OutputNumber = node.InnerText
                    If OutputNumber >= 0 Then
                        ' Number is an upper bound, so "2" allocates three slots, each pre-filled
                        ' with a new set. A negative value leaves R as Nothing.
                        ReDim R(OutputNumber)
                        For i = 0 To OutputNumber
                            R(i) = New ReinforcementSet
                        Next
                    End If
                Case "ReinforcementSet"
                    j = j + 1
                    If IsNothing(R(j)) Then R(j) = New ReinforcementSet
                    ReadReinforcementSetFromXML(node.ChildNodes, R(j))
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Ignores "Number" and appends one new set per "ReinforcementSet" node, so the list length
    ''' equals the number of set elements found. R must already be a list, because Clear is called
    ''' on it.
    ''' </summary>
    Public Sub ReadReinforcementSetsFromXML(ByRef w As Xml.XmlNodeList, ByRef R As List(Of ReinforcementSet))
        R.Clear()
        Dim j As Integer = -1
        For Each node As Xml.XmlNode In w
            Select Case node.LocalName
                Case "Number"
                Case "ReinforcementSet"
                    j = j + 1
                    Dim Rnew As New ReinforcementSet
                    ReadReinforcementSetFromXML(node.ChildNodes, Rnew)
                    R.Add(Rnew)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Fields whose element is absent keep their current values. Text is turned into each field's
    ''' type by Visual Basic's implicit conversion.
    ''' </summary>
    Public Sub ReadReinforcementSetFromXML(ByRef w As Xml.XmlNodeList, ByRef R As ReinforcementSet)
        For Each node As Xml.XmlNode In w
            Select Case node.LocalName
                Case "R" : ReadRebarXML(node, R.R)
                Case "N" : R.N = node.InnerText
                Case "C" : R.C = node.InnerText
                Case "Cclear" : R.Cclear = node.InnerText
                Case "Ast" : R.Ast = node.InnerText
                Case "UseSpacing" : R.UseSpacing = node.InnerText
                Case "Space" : R.Space = node.InnerText
                Case "Placement" : R.Placement = node.InnerText
                Case "L1" : R.L1 = node.InnerText
                Case "L2" : R.L2 = node.InnerText
                Case "OffsetX" : R.OffsetX = node.InnerText
                Case "Use" : R.Use = node.InnerText
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Builds a new layer from the scalar fields and then copies the four rebar fields into the new
    ''' layer's own R instead of pointing it at old.R. Later edits to the clone's rebar therefore
    ''' leave the original untouched. The return type is undeclared, so callers receive an Object.
    ''' </summary>
    Public Function copyReinforcmentLayer(ByVal old As ReinforcementLayer)
        Dim ClonedLayer As New ReinforcementLayer With {.X1 = old.X1, .Y1 = old.Y1, .X2 = old.X2, .Y2 = old.Y2, .Placement = old.Placement, .nBars = old.nBars,
        .cIsToOuter = old.cIsToOuter, .c = old.c, .cCLEAR = old.cCLEAR, .IsCircular = old.IsCircular}
        ClonedLayer.R.Ast = old.R.Ast
        ClonedLayer.R.D = old.R.D
        ClonedLayer.R.Name = old.R.Name
        ClonedLayer.R.Standard = old.R.Standard
        Return ClonedLayer
    End Function
    ''' <summary>
    ''' Writes two blocks, Beam_Sections then Column_Sections. Each block starts with an upper-bound
    ''' count (-1 when the array is Nothing). Each section is followed by its rebar elements, which
    ''' is the order ReadConcreteSectionsXML needs.
    ''' </summary>
    Public Sub WriteConcreteSectionsToXML(ByRef x As Xml.XmlWriter, ByRef id As String)
        Dim i As Integer
        Dim k As Integer
        x.WriteStartElement("Beam_Sections")
        x.WriteAttributeString("id", "All")
        If Sections_Beams Is Nothing Then
            k = -1
        Else
            k = Sections_Beams.GetUpperBound(0)
        End If
        x.WriteElementString("Number_of_Beam_Sections", k)
        If k >= 0 Then
            For i = 0 To k
                ' The loop index serves as the section id, and the rebar groups for section i come
                ' right after its "Concrete_Section" element.
                Sections_Beams(i).WriteConcreteSectionToXML(x, i, "Concrete_Section")
                WriteRebarsToXML(x, i, Sections_Beams(i))
            Next
        End If
        x.WriteEndElement()
        x.WriteStartElement("Column_Sections")
        x.WriteAttributeString("id", "All")
        If Sections_Columns Is Nothing Then
            k = -1
        Else
            k = Sections_Columns.GetUpperBound(0)
        End If
        x.WriteElementString("Number_of_Column_Sections", k)
        If k >= 0 Then
            For i = 0 To k
                Sections_Columns(i).WriteConcreteSectionToXML(x, i, "Concrete_Section")
                WriteRebarsToXML(x, i, Sections_Columns(i))
            Next
        End If
        x.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Reads one block, either beams or columns, into SC. Because of On Error Resume Next, a
    ''' failing step is skipped and reading goes on. k is the index of the last "Concrete_Section"
    ''' read, and every later rebar child updates that section.
    ''' </summary>
    Sub ReadConcreteSectionsXML(ByRef xL As Xml.XmlNode, ByRef SC() As ConcreteSection, ByRef MyVER As Double)
        On Error Resume Next
        Dim i As Integer
        Dim x As Integer
        Dim xNod As Xml.XmlNode
        Dim k As Integer = -1
        SC = Nothing
        For Each xNod In xL.ChildNodes
            Select Case xNod.LocalName
                Case "Number_of_Beam_Sections", "Number_of_Column_Sections"
                    i = xNod.InnerText
                    ' The stored count is an upper bound, so "3" yields four slots.
                    ReDim SC(i)
                Case "Concrete_Section"
                    k = k + 1
                    ' Each section starts from New ConcreteSection(0) and then reads its own
                    ' fields, with MyVER passed through for version-dependent reading.
                    SC(k) = New ConcreteSection(0)
                    SC(k).ReadConcreteSectionXML(xNod, MyVER)
                Case "RebarNumbers"
                    ' ReDim Preserve trims or extends each side array to a single slot and keeps
                    ' any first set the section reader already created. An empty slot is then
                    ' filled with a new set.
                    ReDim Preserve SC(k).RStop(0)
                    ReDim Preserve SC(k).RSbot(0)
                    ReDim Preserve SC(k).RSleft(0)
                    ReDim Preserve SC(k).RSright(0)
                    If SC(k).RStop(0) Is Nothing Then SC(k).RStop(0) = New ReinforcementSet
                    If SC(k).RSbot(0) Is Nothing Then SC(k).RSbot(0) = New ReinforcementSet
                    If SC(k).RSleft(0) Is Nothing Then SC(k).RSleft(0) = New ReinforcementSet
                    If SC(k).RSright(0) Is Nothing Then SC(k).RSright(0) = New ReinforcementSet
                    ' The NRtop, NRbot, NRleft and NRright counts become N on the first set of the
                    ' matching side.
                    For x = 0 To xNod.ChildNodes.Count - 1
                        Select Case xNod.ChildNodes(x).LocalName
                            Case "NRtop"
                                i = xNod.ChildNodes(x).InnerText
                                SC(k).RStop(0).N = i
                            Case "NRbot"
                                i = xNod.ChildNodes(x).InnerText
                                SC(k).RSbot(0).N = i
                            Case "NRleft"
                                i = xNod.ChildNodes(x).InnerText
                                SC(k).RSleft(0).N = i
                            Case "NRright"
                                i = xNod.ChildNodes(x).InnerText
                                SC(k).RSright(0).N = i
                        End Select
                    Next
                ' Rebar groups load into R of each side's first set, and "Rv" loads into the
                ' section's own Rv.
                Case "Rtop" : ReadRebarsXML(xNod, SC(k).RStop(0).R)
                Case "RBot" : ReadRebarsXML(xNod, SC(k).RSbot(0).R)
                Case "RLeft" : ReadRebarsXML(xNod, SC(k).RSleft(0).R)
                Case "RRight" : ReadRebarsXML(xNod, SC(k).RSright(0).R)
                Case "Rv" : ReadRebarsXML(xNod, SC(k).Rv)
                Case "N_stirrup_legs" : SC(k).N_stirrup_legs = xNod.InnerText
                Case "UserBarSettings" : SC(k).ReadUserBarSettingsXML(xNod)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Only the first ReinforcementSet of each side is written. A missing side array writes -1 as
    ''' its count and an empty rebar group. After that come Rv, the stirrup leg count and the user
    ''' bar settings, all of which the section reader matches by element name.
    ''' </summary>
    Public Sub WriteRebarsToXML(ByRef x As Xml.XmlWriter, ByRef id As String, ByRef SC As ConcreteSection)
        Dim i As Integer
        x.WriteStartElement("RebarNumbers")
        x.WriteAttributeString("id", id)
        If SC.RSbot Is Nothing Then
            i = -1
        Else
            i = SC.RSbot(0).N
        End If
        x.WriteElementString("NRbot", i)
        If SC.RStop Is Nothing Then
            i = -1
        Else
            i = SC.RStop(0).N
        End If
        x.WriteElementString("NRtop", i)
        If SC.RSleft Is Nothing Then
            i = -1
        Else
            i = SC.RSleft(0).N
        End If
        x.WriteElementString("NRleft", i)
        If SC.RSright Is Nothing Then
            i = -1
        Else
            i = SC.RSright(0).N
        End If
        x.WriteElementString("NRright", i)
        x.WriteEndElement()

        x.WriteStartElement("Rtop")
        x.WriteAttributeString("id", "All")
        ' The second argument passed to WriteRebarToXML is 0 for top, 1 for the other sides and 2
        ' for Rv. ReadRebarsXML picks "Rebar_steel" children by name only.
        If SC.RStop IsNot Nothing Then WriteRebarToXML(x, 0, SC.RStop(0).R, "Rebar_steel")
        x.WriteEndElement()
        x.WriteStartElement("RBot")
        x.WriteAttributeString("id", "All")
        If SC.RSbot IsNot Nothing Then WriteRebarToXML(x, 1, SC.RSbot(0).R, "Rebar_steel")
        x.WriteEndElement()
        x.WriteStartElement("RLeft")
        x.WriteAttributeString("id", "All")
        If SC.RSleft IsNot Nothing Then WriteRebarToXML(x, 1, SC.RSleft(0).R, "Rebar_steel")
        x.WriteEndElement()
        x.WriteStartElement("RRight")
        x.WriteAttributeString("id", "All")
        If SC.RSright IsNot Nothing Then WriteRebarToXML(x, 1, SC.RSright(0).R, "Rebar_steel")
        x.WriteEndElement()
        x.WriteStartElement("Rv")
        x.WriteAttributeString("id", "All")
        WriteRebarToXML(x, 2, SC.Rv, "Rebar_steel")
        x.WriteEndElement()
        x.WriteElementString("N_stirrup_legs", SC.N_stirrup_legs)
        SC.WriteUserBarSettingsToXML(x)
    End Sub
    ''' <summary>
    ''' A fresh Rebar is assigned for every "Rebar_steel" child, so with several children the last
    ''' one is what remains. With none, R is left unchanged. Errors are skipped because of On Error
    ''' Resume Next.
    ''' </summary>
    Public Sub ReadRebarsXML(ByRef xL As Xml.XmlNode, ByRef R As Rebar)
        On Error Resume Next
        Dim xNod As Xml.XmlNode
        For Each xNod In xL.ChildNodes
            Select Case xNod.LocalName
                Case "Rebar_steel"
                    R = New Rebar
                    ReadRebarXML(xNod, R)
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Placement type for rebar in beams
    ''' </summary>
    Public Const PLACE_REBARS_ALWAYS As Integer = 0  'могут быть стержни
    ''' <summary>
    ''' Value 1 also allows bars, like value 0.
    ''' </summary>
    Public Const PLACE_REBARS_MIDDLE As Integer = 1  'могут быть стержни
    ''' <summary>
    ''' Value 2 limits bars to the edges only.
    ''' </summary>
    Public Const PLACE_REBARS_ENDS As Integer = 2  'только по краям

    ''' <summary>
    ''' These arrays are shared module-wide and are what WriteConcreteSectionsToXML saves. A Nothing
    ''' array is written as count -1 with no sections.
    ''' </summary>
    Public Sections_Beams() As ConcreteSection
    Public Sections_Columns() As ConcreteSection
    Public Elements_Beams() As ConcreteElement
    Public Elements_Columns() As ConcreteElement
    Public Joints() As Joint
    Public Project_nodes() As Node3D

End Module
