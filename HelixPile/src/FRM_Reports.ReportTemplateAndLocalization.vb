' ReportTemplate holds a report's layout choices (section numbers, selected detail results and
' step settings, building-detail flags, a logo path, and stage graphs with their selected curve
' indices) and turns them into XML and back. writeXMLString and writeXML emit the same element
' tree; readXMLString rebuilds the object by streaming a string, while readXML walks an already
' parsed node. save and load pair the string forms with a file, getTemplateList lists the .rtpl
' files in the Templates folder by bare name, and launchFromFile turns one of those names into a
' DevExpress print preview. Localization copies translated "text" attributes from a language XML
' file onto a form and its named controls, matching element names to control names level by level.
Imports DevExpress.XtraReports.UI
Imports Microsoft.Office.Interop
Imports <xmlns:w="http://schemas.microsoft.com/office/word/2003/wordml">

Public Class ReportTemplate
    ''' <summary>
    ''' Section numbers in the order they were added; the constructor fills ten defaults and both
    ''' readers rebuild it from the XML.
    ''' </summary>
    Public sections As SectionList = Nothing
    ''' <summary>
    ''' Detail selection plus the UseStep and Step values, which are serialized inside the Details
    ''' element.
    ''' </summary>
    Public detailResults As DetailResult = Nothing
    Public stageGraphs As StageGraph() = Nothing
    Public showBldGeneralWallDetails As Boolean = True
    Public showBldFloorDetails As Boolean = False
    Public showBldColumnDetails As Boolean = False
    Public showBldFootingDetails As Boolean = False
    Public showBldWallDetails As Boolean = False
    ''' <summary>
    ''' Starts from the shared FRM_Reports.defaultLogoFile value and is replaced by any LogoFile
    ''' element read later.
    ''' </summary>
    Public logoFile As String = FRM_Reports.defaultLogoFile
    ''' <summary>
    ''' Not part of the XML written or read below; launchFromFile takes its own parameter of the
    ''' same name.
    ''' </summary>
    Public OptionIncludeWallElementsB As Boolean = True

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Sub New()
        ' Default template: these ten section numbers are added in this order, and writeXMLString
        ' writes them back in index order.
        Me.sections = New SectionList()
        Me.sections.addSection(59)
        Me.sections.addSection(6)
        Me.sections.addSection(7)
        Me.sections.addSection(77)
        Me.sections.addSection(86)
        Me.sections.addSection(78)
        Me.sections.addSection(26)
        Me.sections.addSection(79)
        Me.sections.addSection(80)
        Me.sections.addSection(85)
        ' Both readers start from a DetailResult built with these same arguments.
        Me.detailResults = New DetailResult(True, 2, 10)
        ' Selects every detail index from 0 to count()-1, so a new template prints all details;
        ' the readers skip this loop and select only the indices listed in the XML.
        For i As Integer = 0 To Me.detailResults.count() - 1
            Me.detailResults.setDetail(i, True)
        Next
        ' VB array bounds are inclusive, so (3) gives four slots, indices 0 to 3, one per default
        ' graph below.
        Me.stageGraphs = New StageGraph(3) {}
        ' Graph 0 draws curves 0, 1, 2, 3 and 7 together; each of the other three graphs draws a
        ' single curve (4, 6 and 5).
        Me.stageGraphs(0) = New StageGraph(True, "Lateral pressures", "", 10)
        Me.stageGraphs(0).setGraph(0, True)
        Me.stageGraphs(0).setGraph(1, True)
        Me.stageGraphs(0).setGraph(2, True)
        Me.stageGraphs(0).setGraph(3, True)
        Me.stageGraphs(0).setGraph(7, True)

        Me.stageGraphs(1) = New StageGraph(True, "Bending moments", "", 10)
        Me.stageGraphs(1).setGraph(4, True)

        Me.stageGraphs(2) = New StageGraph(True, "Lateral wall deflections", "", 10)
        Me.stageGraphs(2).setGraph(6, True)

        Me.stageGraphs(3) = New StageGraph(True, "Shear forces", "", 10)
        Me.stageGraphs(3).setGraph(5, True)

    End Sub

    ''' <summary>
    ''' Returns the shared default template
    ''' </summary>
    Public Function defaultTemplate() As ReportTemplate
        ' Instance method that ignores Me and hands back the shared FRM_Reports.defaultTemplate
        ' object.
        Return FRM_Reports.defaultTemplate
    End Function

    ''' <summary>
    ''' Writes template to xml string
    ''' </summary>
    Function writeXMLString() As String

        ' The writer appends into this builder, whose text is returned once the writer has been
        ' closed.
        Dim xml As New System.Text.StringBuilder()

        ' Any exception while writing makes the method return an empty string rather than part of
        ' a document.
        Try
            Dim settings As New System.Xml.XmlWriterSettings()
            settings.Indent = True
            settings.IndentChars = ChrW(9)
            settings.Encoding = New System.Text.UTF8Encoding()
            Dim writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(xml, settings)

            writer.WriteStartElement("ReportTemplate")
            'sections
            writer.WriteStartElement("Sections")
            For i As Integer = 0 To Me.sections.count() - 1
                writer.WriteElementString("Section", Me.sections.getSection(i))
            Next
            writer.WriteEndElement()
            'Details AND STEPS
            writer.WriteStartElement("Details")
            ' Boolean.ToString yields "True" or "False", the exact text the readers compare
            ' against or convert from.
            writer.WriteElementString("UseStep", Me.detailResults.useStep.ToString())
            writer.WriteElementString("Step", Me.detailResults.steps.ToString())
            ' Only selected indices are written, one Detail element each; with details 0 and 3
            ' selected the output holds Detail 0 and Detail 3 and nothing for the rest.
            For i As Integer = 0 To Me.detailResults.count() - 1
                If (Me.detailResults.getDetail(i)) Then
                    writer.WriteElementString("Detail", i)
                End If
            Next
            writer.WriteEndElement()
            'bld details
            writer.WriteStartElement("BldDetails")
            writer.WriteElementString("ShowBldGeneralWallDetails", Me.showBldGeneralWallDetails.ToString)
            writer.WriteElementString("ShowBldFloorDetails", Me.showBldFloorDetails.ToString)
            writer.WriteElementString("ShowBldColumnDetails", Me.showBldColumnDetails.ToString)
            writer.WriteElementString("ShowBldFootingDetails", Me.showBldFootingDetails.ToString)
            writer.WriteElementString("ShowBldWallDetails", Me.showBldWallDetails.ToString)
            writer.WriteEndElement()
            'logo
            writer.WriteElementString("LogoFile", Me.logoFile)
            'graphs
            writer.WriteStartElement("StageGraphs")
            ' When stageGraphs is Nothing an empty StageGraphs element is still written, which
            ' reads back as Nothing.
            If (Me.stageGraphs IsNot Nothing) Then
                For sgi = Me.stageGraphs.GetLowerBound(0) To Me.stageGraphs.GetUpperBound(0)
                    writer.WriteStartElement("StageGraph")
                    writer.WriteElementString("Print", Me.stageGraphs(sgi).print.ToString())
                    writer.WriteElementString("Title", Me.stageGraphs(sgi).title)
                    writer.WriteElementString("Descr", Me.stageGraphs(sgi).descr)
                    ' Like details, a graph stores only the indices of its selected curves; graph
                    ' 1 of the default template writes a single Curve 4.
                    For i = 0 To Me.stageGraphs(sgi).graphCount() - 1
                        If (Me.stageGraphs(sgi).getGraph(i)) Then
                            writer.WriteElementString("Curve", i.ToString())
                        End If
                    Next
                    writer.WriteEndElement()
                Next
            End If
            writer.WriteEndElement()

            writer.WriteEndElement() 'main ReportTemplate node
            ' Flushing and closing push any buffered output into the builder before ToString reads
            ' it.
            writer.Flush()
            writer.Close()

        Catch ex As Exception
            Return ""
        End Try

        Return xml.ToString()

    End Function

    ''' <summary>
    ''' Writes template to xml document writer
    ''' </summary>
    ''' <param name="Writer">xml writer</param>
    Sub writeXML(ByRef Writer As System.Xml.XmlWriter)

        Dim xml As New System.Text.StringBuilder()

        ' Writes the same tree as writeXMLString, but into the caller's writer, which it neither
        ' flushes nor closes; an exception is swallowed and can leave the caller's document with
        ' unclosed elements.
        Try
            Writer.WriteStartElement("ReportTemplate")
            'sections
            Writer.WriteStartElement("Sections")
            For i As Integer = 0 To Me.sections.count() - 1
                Writer.WriteElementString("Section", Me.sections.getSection(i))
            Next
            Writer.WriteEndElement()
            'Details AND STEPS
            Writer.WriteStartElement("Details")
            Writer.WriteElementString("UseStep", Me.detailResults.useStep.ToString())
            Writer.WriteElementString("Step", Me.detailResults.steps.ToString())
            For i As Integer = 0 To Me.detailResults.count() - 1
                If (Me.detailResults.getDetail(i)) Then
                    Writer.WriteElementString("Detail", i)
                End If
            Next
            Writer.WriteEndElement()
            'bld details
            Writer.WriteStartElement("BldDetails")
            Writer.WriteElementString("ShowBldGeneralWallDetails", Me.showBldGeneralWallDetails.ToString)
            Writer.WriteElementString("ShowBldFloorDetails", Me.showBldFloorDetails.ToString)
            Writer.WriteElementString("ShowBldColumnDetails", Me.showBldColumnDetails.ToString)
            Writer.WriteElementString("ShowBldFootingDetails", Me.showBldFootingDetails.ToString)
            Writer.WriteElementString("ShowBldWallDetails", Me.showBldWallDetails.ToString)
            Writer.WriteEndElement()
            'logo
            Writer.WriteElementString("LogoFile", Me.logoFile)
            'graphs
            Writer.WriteStartElement("StageGraphs")
            If (Me.stageGraphs IsNot Nothing) Then
                For sgi = Me.stageGraphs.GetLowerBound(0) To Me.stageGraphs.GetUpperBound(0)
                    Writer.WriteStartElement("StageGraph")
                    Writer.WriteElementString("Print", Me.stageGraphs(sgi).print.ToString())
                    Writer.WriteElementString("Title", Me.stageGraphs(sgi).title)
                    Writer.WriteElementString("Descr", Me.stageGraphs(sgi).descr)
                    For i = 0 To Me.stageGraphs(sgi).graphCount() - 1
                        If (Me.stageGraphs(sgi).getGraph(i)) Then
                            Writer.WriteElementString("Curve", i.ToString())
                        End If
                    Next
                    Writer.WriteEndElement()
                Next
            End If
            Writer.WriteEndElement()

            Writer.WriteEndElement() 'main ReportTemplate node

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Streams the XML and reacts to element names wherever they appear, not only under their
    ''' expected parent; returns False on any exception, for example when Convert.ToInt32 meets
    ''' empty or non-numeric text.
    ''' </summary>
    Function readXMLString(ByRef xml As String) As Boolean
        Try
            ' Only sections, details and graphs are reset; the five show flags and logoFile keep
            ' their current values unless the XML contains their elements.
            Me.sections = New SectionList()
            Me.detailResults = New DetailResult(True, 2, 10)
            Me.stageGraphs = Nothing
            '
            Dim xmlStringReader As New System.IO.StringReader(xml)
            Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(xmlStringReader)
            '
            While (reader.Read())
                If (reader.NodeType = System.Xml.XmlNodeType.Element) Then
                    Select Case reader.Name
                        Case "Section"
                            ' Each scalar case reads once more to step from the start tag onto its
                            ' text node and then takes that node's Value.
                            reader.Read()
                            Dim sectionNo As Integer = Convert.ToInt32(reader.Value())
                            Me.sections.addSection(sectionNo)
                        Case "Detail"
                            reader.Read()
                            Dim detailNo As Integer = Convert.ToInt32(reader.Value())
                            Me.detailResults.setDetail(detailNo, True)
                        Case "UseStep"
                            reader.Read()
                            Select Case reader.Value()
                                ' Only the exact text "True" sets the flag; any other text,
                                ' including "true", sets it False.
                                Case Boolean.TrueString
                                    Me.detailResults.useStep = True
                                Case Else
                                    Me.detailResults.useStep = False
                            End Select
                        Case "ShowBldGeneralWallDetails"
                            reader.Read()
                            Select Case reader.Value()
                                Case Boolean.TrueString
                                    Me.showBldGeneralWallDetails = True
                                Case Else
                                    Me.showBldGeneralWallDetails = False
                            End Select
                        Case "ShowBldFloorDetails"
                            reader.Read()
                            Select Case reader.Value()
                                Case Boolean.TrueString
                                    Me.showBldFloorDetails = True
                                Case Else
                                    Me.showBldFloorDetails = False
                            End Select
                        Case "ShowBldColumnDetails"
                            reader.Read()
                            Select Case reader.Value()
                                Case Boolean.TrueString
                                    Me.showBldColumnDetails = True
                                Case Else
                                    Me.showBldColumnDetails = False
                            End Select
                        Case "ShowBldFootingDetails"
                            reader.Read()
                            Select Case reader.Value()
                                Case Boolean.TrueString
                                    Me.showBldFootingDetails = True
                                Case Else
                                    Me.showBldFootingDetails = False
                            End Select
                        Case "ShowBldWallDetails"
                            reader.Read()
                            Select Case reader.Value()
                                Case Boolean.TrueString
                                    Me.showBldWallDetails = True
                                Case Else
                                    Me.showBldWallDetails = False
                            End Select
                        Case "LogoFile"
                            reader.Read()
                            Me.logoFile = reader.Value()
                        Case "Step"
                            reader.Read()
                            Dim stepCount As Integer = Convert.ToInt32(reader.Value())
                            Me.detailResults.steps = stepCount
                        ' Each StageGraph element appends one graph: with two graphs already read
                        ' the upper bound is 1, so graphCount is 2 and ReDim Preserve grows the
                        ' array to indices 0 to 2.
                        Case "StageGraph"
                            'additional graph
                            Dim graphCount As Integer = If(Me.stageGraphs Is Nothing, 0, Me.stageGraphs.GetUpperBound(0) + 1)
                            ReDim Preserve Me.stageGraphs(graphCount)
                            Me.stageGraphs(graphCount) = New StageGraph("", 10)
                            ' Reads the graph's children until its own end tag, or until input
                            ' runs out, so its Print, Title, Descr and Curve elements are not seen
                            ' again by the outer Select.
                            While (reader.Read() And Not (reader.NodeType = System.Xml.XmlNodeType.EndElement And reader.Name = "StageGraph"))
                                If (reader.NodeType = System.Xml.XmlNodeType.Element) Then
                                    Select Case reader.Name
                                        Case "Print"
                                            reader.Read()
                                            Select Case reader.Value()
                                                Case Boolean.TrueString
                                                    Me.stageGraphs(graphCount).print = True
                                                Case Else
                                                    Me.stageGraphs(graphCount).print = False
                                            End Select
                                        Case "Title"
                                            reader.Read()
                                            Me.stageGraphs(graphCount).title = reader.Value
                                        Case "Descr"
                                            reader.Read()
                                            Me.stageGraphs(graphCount).descr = reader.Value
                                        Case "Curve"
                                            reader.Read()
                                            ' Curve holds a curve index, so "6" selects curve 6 on
                                            ' the graph being built.
                                            Dim curveNo As Integer = Convert.ToInt32(reader.Value())
                                            Me.stageGraphs(graphCount).setGraph(curveNo, True)
                                    End Select
                                End If
                            End While

                    End Select

                End If
            End While
            reader.Close()

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Expects the ReportTemplate element itself and looks only at its direct children and their
    ''' children, matched by LocalName, so prefixed elements still match.
    ''' </summary>
    Sub readXML(ByRef xml As System.Xml.XmlNode)
        Me.sections = New SectionList()
        Me.detailResults = New DetailResult(True, 2, 10)
        Me.stageGraphs = Nothing
        ' The Try blocks here have no Catch, so a failed conversion propagates to the caller, and
        ' every field assigned before that point keeps its new value.
        Try
            For Each child As Xml.XmlNode In xml.ChildNodes()
                Select Case child.LocalName
                    Case "Sections"
                        Try
                            For Each sectionNode As Xml.XmlNode In child.ChildNodes()
                                If (sectionNode.LocalName = "Section") Then
                                    Dim sectionNo As Integer = Convert.ToInt32(sectionNode.InnerText)
                                    Me.sections.addSection(sectionNo)
                                End If
                            Next
                        Finally

                        End Try
                    Case "Details"
                        Try
                            For Each detailNode As Xml.XmlNode In child.ChildNodes()
                                Select Case detailNode.LocalName
                                    Case "Detail"
                                        Dim detailNo As Integer = Convert.ToInt32(detailNode.InnerText)
                                        Me.detailResults.setDetail(detailNo, True)
                                    Case "UseStep"
                                        ' InnerText is converted by VB's implicit String to
                                        ' Boolean conversion, which accepts "True" or "False" in
                                        ' any case and throws on other text.
                                        Me.detailResults.useStep = detailNode.InnerText
                                    Case "Step"
                                        ' Step text is converted implicitly to the type of steps,
                                        ' where readXMLString uses Convert.ToInt32.
                                        Me.detailResults.steps = detailNode.InnerText
                                End Select
                            Next
                        Finally
                        End Try
                    Case "BldDetails"
                        Try
                            For Each detailNode As Xml.XmlNode In child.ChildNodes()
                                Select Case detailNode.LocalName
                                    Case "ShowBldGeneralWallDetails"
                                        Me.showBldGeneralWallDetails = detailNode.InnerText
                                    Case "ShowBldFloorDetails"
                                        Me.showBldFloorDetails = detailNode.InnerText
                                    Case "ShowBldColumnDetails"
                                        Me.showBldColumnDetails = detailNode.InnerText
                                    Case "ShowBldFootingDetails"
                                        Me.showBldFootingDetails = detailNode.InnerText
                                    Case "ShowBldWallDetails"
                                        Me.showBldWallDetails = detailNode.InnerText
                                End Select
                            Next
                        Finally
                        End Try
                    Case "LogoFile"
                        Me.logoFile = child.InnerText
                    Case "StageGraphs"
                        Try
                            For Each graphNode As Xml.XmlNode In child.ChildNodes()
                                If (graphNode.LocalName = "StageGraph") Then
                                    'additional graph
                                    Dim graphCount As Integer = If(Me.stageGraphs Is Nothing, 0, Me.stageGraphs.GetUpperBound(0) + 1)
                                    ReDim Preserve Me.stageGraphs(graphCount)
                                    Me.stageGraphs(graphCount) = New StageGraph("", 10)
                                    For Each directNode As Xml.XmlNode In graphNode.ChildNodes()
                                        Select Case directNode.LocalName
                                            Case "Print"
                                                Me.stageGraphs(graphCount).print = directNode.InnerText
                                            Case "Title"
                                                Me.stageGraphs(graphCount).title = directNode.InnerText
                                            Case "Descr"
                                                Me.stageGraphs(graphCount).descr = directNode.InnerText
                                            Case "Curve"
                                                Dim curveNo As Integer = Convert.ToInt32(directNode.InnerText)
                                                Me.stageGraphs(graphCount).setGraph(curveNo, True)
                                        End Select
                                    Next
                                End If
                            Next
                        Finally
                        End Try
                End Select
            Next
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Creates or overwrites the file with the XML string plus a line break; if writeXMLString
    ''' failed and returned an empty string, only the line break is written and True is still
    ''' returned.
    ''' </summary>
    Function save(ByRef fileName As String) As Boolean
        Try
            Dim writer As System.IO.StreamWriter = New System.IO.StreamWriter(fileName)
            writer.WriteLine(Me.writeXMLString)
            writer.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the parse result from readXMLString, or False when the file cannot be opened or
    ''' read.
    ''' </summary>
    Function load(ByRef fileName As String) As Boolean
        Try
            Dim reader As System.IO.StreamReader = New System.IO.StreamReader(fileName)
            Dim retVal = Me.readXMLString(reader.ReadToEnd)
            reader.Close()
            Return retVal
        Catch ex As Exception
            Return False
        End Try
    End Function

    Shared Function getTemplateList() As String()
        ' fileDir is joined directly to "Templates\", so it must already end in a path separator;
        ' GetFiles throws if the folder does not exist.
        Dim files As String() = System.IO.Directory.GetFiles(Reports.ReportContent.fileDir + "Templates\", "*.rtpl")
        If (files IsNot Nothing) Then
            For i = 0 To files.Length - 1
                ' Cuts each full path down to its file name minus the five characters of ".rtpl";
                ' for example "D:\Data\Templates\Wall.rtpl" gives "Wall".
                Dim index As Integer = files(i).LastIndexOf("\") + 1
                files(i) = files(i).Substring(index, files(i).Length - index - 5)
            Next
        End If
        Return files
    End Function

    Shared Sub launchFromFile(ByRef name As String, ByVal OptionIncludeWallElementsB As Boolean)
        ' Rebuilds the full path from a bare name, the reverse of what getTemplateList produced.
        Dim file As String = Reports.ReportContent.fileDir + "Templates\" + name + ".rtpl"
        ' No preview is shown when createReportFromTemplate returns Nothing.
        Dim report = Reports.createReportFromTemplate(file, nDesignSection, True, True, OptionIncludeWallElementsB)
        If (report IsNot Nothing) Then
            Dim xrl As New ReportPrintTool(report)
            ' SaveState False keeps the preview window from saving its layout, and
            ' ShowPreviewDialog blocks until the user closes it.
            xrl.PreviewForm.SaveState = False
            xrl.PreviewForm.StartPosition = FormStartPosition.CenterScreen
            xrl.ShowPreviewDialog()
        End If
    End Sub


End Class

''' <summary>
''' Language files are laid out as Language/Forms/&lt;form name&gt;, with one nested element per
''' named control and an optional text attribute on each.
''' </summary>
Public Class Localization

    ''' <summary>
    ''' Shared setting whose default is "English"; nothing in this class reads it.
    ''' </summary>
    Public Shared language As String = "English"

    ''' <summary>
    ''' Applies a non-empty text attribute to the control, then recurses into each child that has a
    ''' name and a child element of the same name; unnamed children and every control below them
    ''' stay unchanged.
    ''' </summary>
    Private Shared Sub applyLanguage(ByRef control As Control, ByRef node As Xml.XmlNode)
        Dim iText As Xml.XmlNode = node.Attributes.GetNamedItem("text")
        If (iText IsNot Nothing AndAlso iText.Value <> "") Then
            control.Text = iText.Value
        End If

        For Each childControl As Control In control.Controls
            ' SelectSingleNode treats the control name as an XPath step, so it finds only a direct
            ' child element of node with exactly that name.
            Dim childNode As Xml.XmlNode = If(childControl.Name = "", Nothing, node.SelectSingleNode(childControl.Name))
            If (childNode IsNot Nothing) Then
                applyLanguage(childControl, childNode)
            End If
        Next
    End Sub

    ''' <summary>
    ''' For a form named FRM_A, the file must contain Language/Forms/FRM_A; a button btnOk on it is
    ''' translated by a btnOk element with a text attribute inside FRM_A.
    ''' </summary>
    Public Shared Sub applyLanguage(ByRef form As Form, ByRef fileName As String)
        Try
            Dim dataDocument As New Xml.XmlDataDocument()
            ' Setting XmlResolver to Nothing stops Load from fetching external resources such as
            ' referenced DTDs while parsing the file.
            dataDocument.XmlResolver = Nothing
            dataDocument.Load(fileName)
            ' If Language or Forms is missing, the chained SelectSingleNode calls throw on
            ' Nothing, and the empty Catch leaves the form untouched; a missing form element is
            ' skipped without error.
            Dim formNode As Xml.XmlNode = dataDocument.SelectSingleNode("Language").SelectSingleNode("Forms").SelectSingleNode(form.Name)
            If (formNode IsNot Nothing) Then
                Dim iText As Xml.XmlNode = formNode.Attributes.GetNamedItem("text")
                If (iText IsNot Nothing AndAlso iText.Value <> "") Then
                    form.Text = iText.Value
                End If
                For Each control As Control In form.Controls
                    ' Unnamed top-level controls are skipped, since an empty name cannot select a
                    ' node.
                    If (control.Name <> "") Then
                        Dim node = formNode.SelectSingleNode(control.Name)
                        If (node IsNot Nothing) Then
                            applyLanguage(control, node)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Shared Function addXMLNode(ByRef node As Xml.XmlNode, ByRef control As Control)
    End Function

    ''' <summary>
    ''' Builds a one-element document named after the form and returns its root, or Nothing on any
    ''' failure, such as a form name that is not a valid XML element name.
    ''' </summary>
    Public Shared Function createXMLNode(ByRef form As Form) As Xml.XmlNode
        Dim baseNode As Xml.XmlNode
        Try
            Dim dataDocument As New Xml.XmlDataDocument()
            ' SecurityElement.Escape turns &, <, >, quotes and apostrophes in the caption into
            ' entities so the caption can sit inside the double-quoted attribute; the attribute is
            ' named test, not text.
            dataDocument.InnerXml = "<" + form.Name + " test=""" + System.Security.SecurityElement.Escape(form.Text) + """></" + form.Name + ">"

            baseNode = dataDocument.SelectSingleNode(form.Name)
            ' Hands each top-level control of the form to addXMLNode together with the root node.
            For Each control As Control In form.Controls

                addXMLNode(baseNode, control)
            Next
        Catch ex As Exception
            Return Nothing
        End Try

        Return baseNode
    End Function

End Class
