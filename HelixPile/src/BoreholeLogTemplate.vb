' Holds the layout of a borehole log or lab report page: depth-axis settings, page size, a list of
' columns and a list of header boxes. Builder methods append parent-container columns that stack
' several fixed-scale graph axes, or refill Headers with default box sets for a log, a
' consolidation report or a triaxial report. Serialisation walks Columns and then Headers in list
' order, giving each item a zero-based index. Reading clears both lists and rebuilds them from
' child nodes, so a read replaces the lists rather than merging into them. None of these methods
' create Columns, Headers or a column's Axes, so those lists must already exist.
Imports HelixPile.MOD_BoreholeLogTemplate

Partial Module MOD_BoreholeLogTemplate
    Partial Public Class BoreholeLogTemplate

        Public Name As String
        ''' <summary>
        ''' Kept as a plain Integer, so it is written to and read from XML as a number rather than
        ''' an enum name.
        ''' </summary>
        Public DepthAxisStyle As Integer
        'see constructs.BoreholeLogGraphicGlobalSettings.Enums.DepthAxisStyle
        Public DepthStep As Double
        ''' <summary>
        ''' Both tick spacings are only stored and serialised here; nothing in this class derives
        ''' one from the other or from DepthStep.
        ''' </summary>
        Public DepthMajorTicks As Double
        Public DepthMinorTicks As Double
        Public DepthColAlignment As Integer
        'see constructs.BoreholeLogGraphicGlobalSettings.Enums.DepthColumnAlignment

        Public DepthInc As Double

        ''' <summary>
        ''' Height and Width are passed to the bottom-anchored header setters, and Height also sets
        ''' the vertical shift in the report templates, so set the page size before calling
        ''' AddDefaultHeaders or the Set...ReportTemplate methods.
        ''' </summary>
        Public Width As Integer
        Public Height As Integer
        Public ColumnStartY As Integer
        Public ColumnEndY As Integer
        ''' <summary>
        ''' List order is kept when writing, and each column is written with its position as a
        ''' zero-based index.
        ''' </summary>
        Public Columns As List(Of BoreholeColumn)
        Public Headers As List(Of HeaderBox)


        ''' <summary>
        ''' ReadTemplatesXML gives a template a fresh tag when the value read here is empty.
        ''' </summary>
        Public Tag As String 'searches are performed ad hoc with whatever is in here, consider this like a text blob for external processing of the template object.

        ''' <summary>
        ''' Appends one 132-wide parent container whose axes are, in order, SPT, Atterberg limits
        ''' and fines content; the order of the Add... calls decides the order of entries in the
        ''' column's Axes.
        ''' </summary>
        Public Sub AddMultipleColumnGraph()
            Dim _C As New BoreholeColumn
            _C.Type = constructs.BoreholeLogGraphicGlobalSettings.Enums.ColumnType.ParentContainer

            _C.HeaderDescription = ""
            _C.HeaderIsVertical = False
            ' The second-page header is taller than the first-page one, 176 against 110.
            _C.Width = 132
            _C.HeaderHeight = 110
            _C.HeaderHeight2ndPage = 176
            ' Each call creates its own Font objects, so columns do not share font instances.
            _C.MyFont = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
            _C.HeaderFont = New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold)
            _C.VerticalAlignment = constructs.BoreholeLogGraphicGlobalSettings.Enums.VerticalAlignment.Center

            AddSPTgraphToColumn(_C) 'requires added SPT stuff in template
            AddAtterbergLimitsGraphToColumn(_C)
            AddPercentFinesGraphToColumn(_C)

            ' Added at the end of Columns, after any columns already in the template.
            Columns.Add(_C)
        End Sub

        ''' <summary>
        ''' Same container layout as AddMultipleColumnGraph, but the axes are, in order, SPT, RQD
        ''' and TCR.
        ''' </summary>
        Public Sub AddColumnGraphSPT_RQD()
            Dim _C As New BoreholeColumn
            _C.Type = constructs.BoreholeLogGraphicGlobalSettings.Enums.ColumnType.ParentContainer

            _C.HeaderDescription = ""
            _C.HeaderIsVertical = False
            _C.Width = 132
            _C.HeaderHeight = 110
            _C.HeaderHeight2ndPage = 176
            _C.MyFont = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
            _C.HeaderFont = New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold)
            _C.VerticalAlignment = constructs.BoreholeLogGraphicGlobalSettings.Enums.VerticalAlignment.Center


            AddSPTgraphToColumn(_C)
            AddRQDgraphToColumn(_C)
            AddTCRGraphToColumn(_C)

            Columns.Add(_C)
        End Sub

        ''' <summary>
        ''' Adds an axis with AutoScale off and a fixed range of 0 to 100. A major step of 10 and a
        ''' minor step of 5 give 10 major and 20 minor divisions. The caller's column must already
        ''' have an Axes list.
        ''' </summary>
        Public Sub AddAtterbergLimitsGraphToColumn(ByRef c As BoreholeColumn)
            Dim _Ai As New BoreholeColumnAxisSetting
            _Ai.Type = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphType.IndexProperty
            _Ai.SubType = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphSubTypeIndexProperty.PLMCLL
            _Ai.AutoScale = False
            _Ai.ValMax = 100
            _Ai.ValMin = 0
            _Ai.MajorStep = 10
            _Ai.MinorStep = 5
            _Ai.MarkerStyle = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphMarkerStleTriaxialEps.Circle
            _Ai.MarkerSize = 10
            _Ai.ShowValue = False
            _Ai.HeaderTitle = "PL/MC/LL (%)"

            c.Axes.Add(_Ai)
        End Sub

        ''' <summary>
        ''' Uses the same fixed 0 to 100 scale and steps as the Atterberg axis, and adds the axis to
        ''' the end of c.Axes.
        ''' </summary>
        Public Sub AddPercentFinesGraphToColumn(ByRef c As BoreholeColumn)
            Dim _Ai1 As New BoreholeColumnAxisSetting
            _Ai1.Type = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphType.IndexProperty
            _Ai1.SubType = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphSubTypeIndexProperty.PercentFines
            _Ai1.AutoScale = False
            _Ai1.ValMax = 100
            _Ai1.ValMin = 0
            _Ai1.MajorStep = 10
            _Ai1.MinorStep = 5
            _Ai1.MarkerStyle = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphMarkerStleTriaxialEps.UpperTriangle
            _Ai1.MarkerSize = 8
            _Ai1.ShowValue = False

            ' UseBackColor is turned on here, unlike the other axis builders, which leave it at
            ' its default.
            _Ai1.UseBackColor = True
            _Ai1.BackColor = System.Drawing.Color.Empty
            _Ai1.HeaderTitle = "FINES CONTENT (%)"

            c.Axes.Add(_Ai1)
        End Sub

        ''' <summary>
        ''' Rock-core axis with the same fixed 0 to 100 percent scale; only the subtype, marker and
        ''' title differ from the TCR builder.
        ''' </summary>
        Public Sub AddRQDgraphToColumn(ByRef c As BoreholeColumn)
            Dim _Ai As New BoreholeColumnAxisSetting
            _Ai.Type = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphType.RockCore
            _Ai.SubType = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphSubTypeRockCore.RQD
            _Ai.AutoScale = False
            _Ai.ValMax = 100
            _Ai.ValMin = 0
            _Ai.MajorStep = 10
            _Ai.MinorStep = 5
            _Ai.MarkerStyle = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphMarkerStleTriaxialEps.Star5
            _Ai.MarkerSize = 10
            _Ai.ShowValue = False
            _Ai.HeaderTitle = "RQD (%)"

            c.Axes.Add(_Ai)
        End Sub

        ''' <summary>
        ''' Rock-core TCR axis on the fixed 0 to 100 scale. It sets BackColor but leaves
        ''' UseBackColor at its default.
        ''' </summary>
        Public Sub AddTCRGraphToColumn(ByRef c As BoreholeColumn)
            Dim _Ai As New BoreholeColumnAxisSetting
            _Ai.Type = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphType.RockCore
            _Ai.SubType = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphSubTypeRockCore.TCR
            _Ai.AutoScale = False
            _Ai.ValMax = 100
            _Ai.ValMin = 0
            _Ai.MajorStep = 10
            _Ai.MinorStep = 5
            _Ai.MarkerStyle = constructs.BoreholeLogGraphicGlobalSettings.Enums.BLTgraphMarkerStleTriaxialEps.HorizontalLine
            _Ai.MarkerSize = 10
            _Ai.ShowValue = False
            _Ai.BackColor = System.Drawing.Color.Empty
            _Ai.HeaderTitle = "TCR (%)"

            c.Axes.Add(_Ai)
        End Sub

        ''' <summary>
        ''' Replaces all headers with 14 boxes. The first 11 come from setters that take no
        ''' arguments. The last 3 are placed using the current Height and Width.
        ''' </summary>
        Public Sub AddDefaultHeaders()
            Headers.Clear()
            ' The same variable is reused, but a New box is created before each setter, so every
            ' list entry is a separate object.
            Dim _H As New HeaderBox
            _H.SetProjectTopLeft()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetBoringName()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetProjectLatLong()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetDateStart()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetDateComplete()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetDrillMethod()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetHammerDrop()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetHammerType()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetSamplerTypes()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetSampleColumnMerge()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetLoggedBy()
            Headers.Add(_H)

            ' These footer boxes take the page size as it is when this runs.
            _H = New HeaderBox
            _H.SetCompanyNameBottom(Height, Width)
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetProjectNumberBottom(Height, Width)
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetFigureNumberBottom(Height, Width)
            Headers.Add(_H)


        End Sub

        ''' <summary>
        ''' Writes one wrapping BoreholeTemplates element and passes the same ID argument on to
        ''' every template written inside it.
        ''' </summary>
        Public Shared Sub WriteTemplatesToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, ByRef t As List(Of BoreholeLogTemplate))
            w.WriteStartElement("BoreholeTemplates")
            w.WriteStartAttribute("ID", ID)

            ' Templates are written in list order. ReadTemplatesXML appends them back in document
            ' order, so the order survives a round trip.
            For Each sT In t
                sT.WriteToXML(w, ID)
            Next
            w.WriteEndElement() 'BoreholeTemplates
        End Sub

        ''' <summary>
        ''' Empties t first, so its contents after the call are only the templates found in w. Nodes
        ''' with any local name other than BoreholeTemplate are skipped.
        ''' </summary>
        Public Shared Sub ReadTemplatesXML(ByRef w As Xml.XmlNodeList, ByRef t As List(Of BoreholeLogTemplate))
            t.Clear()

            ' Loop through each Node
            For Each n As Xml.XmlNode In w
                ' Get the name of the Node so we can use the correct code
                Select Case n.LocalName
                    Case "BoreholeTemplate"
                        Dim _T As New BoreholeLogTemplate(False)
                        _T.ReadXML(n.ChildNodes)
                        ' In Visual Basic, a Nothing string equals "", so a template with no Tag
                        ' element also gets a new tag.
                        If _T.Tag = "" Then
                            _T.Tag = MOD_GeoBaseProject.GeoBaseProjectInfo.GetNextTemplateTag()
                        End If
                        t.Add(_T)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' OverRideStartElement lets the caller write the template under a different element name.
        ''' ReadXML only looks at the child nodes, so it can read either form.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByVal OverRideStartElement As String = "")
            ' A negative DepthInc is replaced before writing: 30 for the SI unit system, 10
            ' otherwise. This changes the template object itself, not just the output. A value of
            ' zero is kept.
            If DepthInc < 0 Then
                If MOD_3D_Project.GeneralInfo.UnitSystem = constructs.ProjectUnitSystem.SI Then
                    DepthInc = 30
                Else
                    DepthInc = 10
                End If
            End If


            If OverRideStartElement = "" Then
                w.WriteStartElement("BoreholeTemplate")
            Else
                w.WriteStartElement(OverRideStartElement)
            End If


            w.WriteStartAttribute("ID", ID) '<Template ID="anID">

            w.WriteElementString("Name", Name)

            ' Numeric fields are turned into text by Visual Basic's implicit conversion, and
            ' ReadXML turns them back with CType. ReadXML matches elements by name, so the order
            ' of these elements does not matter when reading.
            w.WriteElementString("DepthAxisStyle", Me.DepthAxisStyle)
            w.WriteElementString("DepthStep", Me.DepthStep)
            w.WriteElementString("DepthMajorTicks", Me.DepthMajorTicks)
            w.WriteElementString("DepthMinorTicks", Me.DepthMinorTicks)
            w.WriteElementString("DepthInc", Me.DepthInc)

            w.WriteElementString("Width", Me.Width)
            w.WriteElementString("Height", Me.Height)
            w.WriteElementString("ColumnStartY", Me.ColumnStartY)
            w.WriteElementString("ColumnEndY", Me.ColumnEndY)
            w.WriteElementString("DepthColAlignment", Me.DepthColAlignment)
            w.WriteElementString("Tag", Me.Tag)

            ' n starts at -1 and is raised before each write, so the first column gets index 0.
            Dim n As Integer = -1
            For Each sC As BoreholeColumn In Columns
                n = n + 1
                sC.WriteToXML(w, n)
            Next

            ' Headers are numbered separately, also starting from 0.
            n = -1
            For Each sH As HeaderBox In Headers
                n = n + 1
                sH.WriteToXML(w, n)
            Next

            ' Closes whichever start element was opened above.
            w.WriteEndElement() 'Borehole Template

        End Sub

        ''' <summary>
        ''' Only the two lists are cleared. Scalar fields with no matching element keep their
        ''' earlier values, and unknown elements are ignored. A non-numeric value makes CType throw
        ''' partway through, leaving the template partly filled.
        ''' </summary>
        Public Sub ReadXML(ByRef w As Xml.XmlNodeList)
            Me.Columns.Clear()
            Me.Headers.Clear()

            ' Loop through each Node
            For Each n As Xml.XmlNode In w
                ' Get the name of the Node so we can use the correct code
                Select Case n.LocalName
                    Case "Name"
                        Me.Name = n.InnerText
                    Case "DepthAxisStyle"
                        Me.DepthAxisStyle = CType(n.InnerText, Integer)
                    Case "DepthStep"
                        Me.DepthStep = CType(n.InnerText, Double)
                    Case "DepthMajorTicks"
                        Me.DepthMajorTicks = CType(n.InnerText, Double)
                    Case "DepthMinorTicks"
                        Me.DepthMinorTicks = CType(n.InnerText, Double)
                    Case "DepthInc"
                        Me.DepthInc = CType(n.InnerText, Double)
                    Case "Width"
                        Me.Width = CType(n.InnerText, Integer)
                    Case "Height"
                        Me.Height = CType(n.InnerText, Integer)
                    Case "ColumnStartY"
                        Me.ColumnStartY = CType(n.InnerText, Integer)
                    Case "ColumnEndY"
                        Me.ColumnEndY = CType(n.InnerText, Integer)
                    Case "DepthColAlignment"
                        Me.DepthColAlignment = CType(n.InnerText, Integer)
                    Case "Tag"
                        Me.Tag = n.InnerText
                    ' Columns and headers are appended in document order, which is the order
                    ' WriteToXML wrote them.
                    Case "BoreholeColumn"
                        Dim _C As New BoreholeColumn
                        _C.ReadXML(n.ChildNodes)
                        Me.Columns.Add(_C)
                    Case "HeaderBox"
                        Dim _H As New HeaderBox
                        _H.ReadXML(n.ChildNodes)
                        Me.Headers.Add(_H)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Passes the same project information to each column in turn and changes nothing at the
        ''' template level.
        ''' </summary>
        Public Sub ResetColumnUnits(ByRef MyI As MODprojectInfo.ProjectInformation)
            For Each sC In Me.Columns
                sC.ResetColumnUnits(MyI)
            Next
        End Sub

        ''' <summary>
        ''' Clears both lists, then builds the consolidation report body boxes: sampler, test
        ''' conditions, and the initial and final water content, void ratio, saturation and dry
        ''' density. Next come the index-property and identification boxes. After that it moves the
        ''' header boxes, and only then adds the footer boxes, which are positioned from Height and
        ''' Width.
        ''' </summary>
        Public Sub SetDefaultConsolidationReportTemplate()
            Columns.Clear()
            Headers.Clear()

            Dim _H As New HeaderBox
            _H.SetSamplerTypeBottom()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetConditionHeader()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetBeforeTestHeader()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetAfterTestHeader()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetSampleDiameter()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetSampleHeight()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetWaterContent()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetWaterContentSymbol()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetWaterContentTestValue()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetWaterContentSymbolFinal()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetWaterContentTestValueFinal()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetConsolidationOverburdenPress()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetVoidRatioConsolidation()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetVoidRatioInitialSymbol()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SeVoidRatioInitialConsolidationTestValue()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetVoidRatioConsolidationSymbolFinal()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetVoidRationConsolidationValueFinal()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetPreConsolidationPressure()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetSaturationRatioConsolidation()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetSaturationRatioInitialSymbol()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SeSaturationRatioInitialConsolidationTestValue()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetSaturationRatioConsolidationSymbolFinal()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetSatirationRationConsolidationValueFinal()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetCompressionRatioConsolidation()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetInitialDryDensityConsolidation()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetInitialDryDensitySymbol()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetInitialDryDensityConsolidationTestValue()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetFinalDensityConsolidationSymbolFinal()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetFinalDryDensityConsolidationValueFinal()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetReCompressionRatioConsolidation()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetLLSampleBottom()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetPLSampleBottom()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetPISampleBottom()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetSpecificGravity()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetMaterialDescriptionBottom()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetBoringNameBottom()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetGeotechTestDepthBottom()
            Headers.Add(_H)

            ' Called once all body boxes are in Headers and before any footer box is added, with 0
            ' and Height - 210; for a Height of 1100 the second argument is 890.
            MoveHeaderBoxes(0, Me.Height - 210)

            ' Footer boxes are placed from the page size by their own setters rather than by the
            ' move above.
            _H = New HeaderBox
            _H.SetFigureNumberBottom(Height, Width)
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetProjectNumberBottom(Height, Width)
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetCompanyNameBottomLeft(Height, Width)
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetProjectBottomCenter(Height)
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetTestDescriptionBottom(Height, Width, "CONSOLIDATION TEST REPORT")
            Headers.Add(_H)
        End Sub


        ''' <summary>
        ''' Follows the same sequence as the consolidation template: clear both lists, add the body
        ''' boxes, move the header boxes, then add the footer boxes and a title box carrying the
        ''' report name.
        ''' </summary>
        Public Sub SetDefaultTriaxialReportTemplate()
            Columns.Clear()
            Headers.Clear()

            Dim _H As New HeaderBox
            _H.SetSamplerTypeBottom()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetTriaxialSampleDiameter()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetTriaxialSampleHeight()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetWaterContentGeotest()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetDryDensityGeotestBottomLeft()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetShearStrengthGeotestBottomRight()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetStrainAtFailureGeotestBottomRight()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetConfiningPressureGeotestBottomRight()
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetVoidRatioGeotestBottomRight()
            Headers.Add(_H)

            _H = New HeaderBox
            _H.SetMaterialDescriptionBottom()
            ' Rect.Y is overwritten after the setter runs, so these three boxes start at Y 88
            ' whatever the setter chose, and this happens before the move.
            _H.Rect.Y = 88
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetBoringNameBottom()
            _H.Rect.Y = 88
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetGeotechTestDepthBottom()
            _H.Rect.Y = 88
            Headers.Add(_H)

            ' Uses Height - 166 instead of the consolidation offset; for a Height of 1100 that is
            ' 934.
            MoveHeaderBoxes(0, Me.Height - 166)

            _H = New HeaderBox
            _H.SetFigureNumberBottom(Height, Width)
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetProjectNumberBottom(Height, Width)
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetCompanyNameBottomLeft(Height, Width)
            Headers.Add(_H)
            _H = New HeaderBox
            _H.SetProjectBottomCenter(Height)
            Headers.Add(_H)
            ' A separate variable is used here, but the box is built and appended just like the
            ' ones before it.
            Dim _H1 As New HeaderBox
            _H1.SetTestDescriptionBottom(Height, Width, "TRIAXIAL TEST REPORT")
            Headers.Add(_H1)
        End Sub

    End Class
End Module
