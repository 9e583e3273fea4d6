' Holds the layout model for printed borehole log templates: page size, column definitions and
' header boxes, plus the lookup, copy and rescale operations used on them. The default-template
' methods discard all columns and headers and rebuild five bottom header boxes positioned from the
' template's current Height and Width, so the page size must be set before calling them. Templates
' are found by Tag in the shared BoreholeTemplates list, whose first entry is the fallback.
' RescaleTemplate works on a Clone, so the source template keeps its sizes while the copy's
' dimensions, columns and headers are scaled. BoreholeColumn writes itself to XML elements, reads
' them back, and derives its units or header text from project unit settings.
Imports HelixPile.MOD_BoreholeLogTemplate
Imports System.Math
Imports System.Xml

Partial Module MOD_BoreholeLogTemplate
    Partial Public Class BoreholeLogTemplate
        ''' <summary>
        ''' Copied by Clone along with the other layout settings; nothing else here reads or writes
        ''' it.
        ''' </summary>
        Public FileInfoLocation As Integer
        Public FileInfoType As Integer
        'Temp vars------------------
        Public ScaleX As Double
        ''' <summary>
        ''' Together with ScaleX, records the factors passed to RescaleTemplate. They are
        ''' overwritten, not multiplied, so rescaling by 0.5 and then rescaling that copy by 0.5
        ''' leaves 0.5 here even though sizes are now a quarter of the original.
        ''' </summary>
        Public ScaleY As Double

        ''' <summary>
        ''' Header positions come from Height and Width as they are at call time, so set the page
        ''' size first; a later size change does not move the boxes.
        ''' </summary>
        Public Sub SetDefaultSieveTestTemplate()
            ' Clearing both lists first means calling this on a populated template leaves no old
            ' columns and exactly five headers, not duplicates.
            Columns.Clear()
            Headers.Clear()
            'Figure number
            Dim h1 As New HeaderBox
            h1.SetFigureNumberBottom(Height, Width)
            Headers.Add(h1)
            'Project number
            Dim h2 As New HeaderBox
            h2.SetProjectNumberBottom(Height, Width)
            Headers.Add(h2)
            'Company name 
            Dim h3 As New HeaderBox
            h3.SetCompanyNameBottomLeft(Height, Width)
            Headers.Add(h3)
            'Project name 
            Dim h4 As New HeaderBox
            ' The project-name box is placed from Height alone, unlike the other four boxes, which
            ' also take Width.
            h4.SetProjectBottomCenter(Height)
            Headers.Add(h4)
            'Test description
            Dim h5 As New HeaderBox
            h5.SetTestDescriptionBottom(Height, Width, "PARTICLE SIZE ANALYSIS")
            Headers.Add(h5)
        End Sub

        ''' <summary>
        ''' Same five-box layout as the sieve template; only the description text differs.
        ''' </summary>
        Public Sub SetDefaultAtterbergTestTemplate()
            Columns.Clear()
            Headers.Clear()
            'Figure number
            Dim h1 As New HeaderBox
            h1.SetFigureNumberBottom(Height, Width)
            Headers.Add(h1)
            'Project number
            Dim h2 As New HeaderBox
            h2.SetProjectNumberBottom(Height, Width)
            Headers.Add(h2)
            'Company name 
            Dim h3 As New HeaderBox
            h3.SetCompanyNameBottomLeft(Height, Width)
            Headers.Add(h3)
            'Project name 
            Dim h4 As New HeaderBox
            h4.SetProjectBottomCenter(Height)
            Headers.Add(h4)
            'Test description
            Dim h5 As New HeaderBox
            h5.SetTestDescriptionBottom(Height, Width, "PLASTICITY CHART")
            Headers.Add(h5)
        End Sub

        ''' <summary>
        ''' TITLE is passed by reference but only read, so the caller's string is never changed.
        ''' </summary>
        Public Sub SetDefaultReportGraphcBasicTemplate(ByRef TITLE As String)
            Columns.Clear()
            Headers.Clear()
            'Figure number
            Dim h1 As New HeaderBox
            h1.SetFigureNumberBottom(Height, Width)
            Headers.Add(h1)
            'Project number
            Dim h2 As New HeaderBox
            h2.SetProjectNumberBottom(Height, Width)
            Headers.Add(h2)
            'Company name 
            Dim h3 As New HeaderBox
            h3.SetCompanyNameBottomLeft(Height, Width)
            Headers.Add(h3)
            'Project name 
            Dim h4 As New HeaderBox
            h4.SetProjectBottomCenter(Height)
            Headers.Add(h4)
            'Test description
            Dim h5 As New HeaderBox
            h5.SetTestDescriptionBottom(Height, Width, TITLE)
            Headers.Add(h5)
        End Sub

        ''' <summary>
        ''' Only header boxes are shifted; columns keep their positions, so header boxes move
        ''' relative to the columns.
        ''' </summary>
        Public Sub MoveHeaderBoxes(ByRef DX As Integer, ByRef DY As Integer)
            For Each H As HeaderBox In Headers
                H.Move(DX, DY)
            Next
        End Sub

        ''' <summary>
        ''' Linear search where the first template with a matching Tag wins. An empty MyTag never
        ''' matches, so it always falls through to the fallback. Returning BoreholeTemplates(0)
        ''' requires the shared list to hold at least one template, otherwise the index access
        ''' throws.
        ''' </summary>
        Public Shared Function ReturnTemplateByTag(ByRef MyTag As String, ByVal optionReturnBaseIfNoMatch As Boolean) As MOD_BoreholeLogTemplate.BoreholeLogTemplate
            For Each BT As MOD_BoreholeLogTemplate.BoreholeLogTemplate In BoreholeTemplates
                If MyTag <> "" AndAlso BT.Tag = MyTag Then Return BT
            Next
            If optionReturnBaseIfNoMatch Then
                Return BoreholeTemplates(0)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Returns 0 on no match whatever optionReturnBaseIfNoMatch is, which is the same index as
        ''' the base template; an empty MyTag therefore also yields 0.
        ''' </summary>
        Public Shared Function ReturnTemplateIndexByTag(ByRef MyTag As String, ByVal optionReturnBaseIfNoMatch As Boolean) As Integer
            For i = 0 To BoreholeTemplates.Count - 1
                If MyTag <> "" AndAlso BoreholeTemplates(i).Tag = MyTag Then Return i
            Next
            Return 0
        End Function

        ''' <summary>
        ''' The copy gets Tag only when CloneTag is True; otherwise Tag keeps whatever the
        ''' constructor gives it.
        ''' </summary>
        Public Function Clone(ByVal CloneTag As Boolean) As MOD_BoreholeLogTemplate.BoreholeLogTemplate
            Dim Output As New MOD_BoreholeLogTemplate.BoreholeLogTemplate(False)
            Output.Name = Name
            Output.DepthAxisStyle = DepthAxisStyle
            Output.DepthStep = DepthStep
            Output.DepthMajorTicks = DepthMajorTicks
            Output.DepthMinorTicks = DepthMinorTicks
            Output.DepthColAlignment = DepthColAlignment
            Output.DepthInc = DepthInc
            Output.Width = Width
            Output.Height = Height
            Output.ColumnStartY = ColumnStartY
            Output.ColumnEndY = ColumnEndY
            Output.ScaleX = ScaleX
            Output.ScaleY = ScaleY
            Output.FileInfoLocation = FileInfoLocation
            Output.FileInfoType = FileInfoType
            If CloneTag Then Output.Tag = Tag
            ' Each column is added through its own Clone, which builds a new BoreholeColumn with
            ' cloned fonts and axes, so editing the copy's columns leaves this template's columns
            ' unchanged.
            For Each C As BoreholeColumn In Columns
                Output.Columns.Add(C.Clone)
            Next
            For Each H As HeaderBox In Headers
                Output.Headers.Add(H.CLone)
            Next
            Return Output
        End Function

        Public Function RescaleTemplate(ByRef x As Double, ByRef y As Double, ByVal RescaleFonts As Boolean) As MOD_BoreholeLogTemplate.BoreholeLogTemplate
            Dim output As New MOD_BoreholeLogTemplate.BoreholeLogTemplate(False)
            ' Replaces the freshly constructed object with a clone that keeps the Tag, so all
            ' later scaling is applied to the copy and never to Me.
            output = Me.Clone(True)
            ' Horizontal sizes use x and vertical ones use y; for example Width 800 with x = 0.5
            ' gives 400 while Height is scaled only by y.
            output.Width *= x
            output.Height *= y
            ' Column start and end positions are vertical, so they take y only, keeping the column
            ' band in the same proportion of the page height.
            output.ColumnStartY *= y
            output.ColumnEndY *= y
            output.ScaleX = x
            output.ScaleY = y
            ' Each column's Width is multiplied by x and its header heights by y;
            ' BoreholeColumn.Rescale leaves fonts as they are whatever RescaleFonts is.
            For Each C As BoreholeColumn In output.Columns
                C.Rescale(x, y, RescaleFonts)
            Next
            For Each H As HeaderBox In output.Headers
                H.Rescale(x, y, RescaleFonts)
            Next
            Return output
        End Function
    End Class
    ''' <summary>
    ''' One column of a borehole log: a Type code, a list of SubItemType codes for the values it
    ''' shows, fonts, header sizes, alignment, water-table settings and graph axes.
    ''' </summary>
    Public Class BoreholeColumn
        Public Type As Integer
        Public HeaderDescription As String
        Public Units As String
        ''' <summary>
        ''' Holds SubType_ codes; ResetColumnUnits reads only the first entry, and XML keeps them in
        ''' list order as repeated SubItemType elements.
        ''' </summary>
        Public SubItemType As New List(Of Integer)
        Public HeaderIsVertical As Boolean
        Public MyFont As Font = New Font("Arial", 8)
        Public HeaderFont As Font = New Font("Arial", 8)
        ''' <summary>
        ''' Header heights and Width are in the same units as the template sizes and are scaled by
        ''' Rescale; defaults are 66, 176 and 33.
        ''' </summary>
        Public HeaderHeight As Integer = 66
        Public HeaderHeight2ndPage As Integer = 176
        Public Width As Integer = 33
        Public IsStackable As Boolean
        Public VerticalAlignment As Integer = 2
        Public HorizontalAlignment As Integer = 1
        Public ShowWaterTable As Boolean
        Public WaterTablePos As Integer = 0
        ''' <summary>
        ''' Codes run 0 to 10 with no constant for 7; NUMBER_OF_TYPES equals the highest code, and
        ''' ReturnTypeDescription gives an empty string for 7.
        ''' </summary>
        Public Const TYPE_DEPTH As Integer = 0
        Public Const TYPE_ELEV As Integer = 1
        Public Const TYPE_SAMPLE As Integer = 2
        Public Const TYPE_DESCRIPTION As Integer = 3
        Public Const TYPE_TESTS As Integer = 4
        Public Const TYPE_BOREHOLE As Integer = 5
        Public Const TYPE_SPTLOG As Integer = 6
        Public Const TYPE_PIEZOMETER_INSTALL As Integer = 8
        Public Const TYPE_GRAPH As Integer = 9
        Public Const TYPE_FOOTNOTE As Integer = 10
        Public Const NUMBER_OF_TYPES As Integer = 10
        Public Axes As New List(Of BoreholeColumnAxisSetting)
        ''' <summary>
        ''' Sub-item codes run 0 to 24 without gaps, so NUMBER_OF_SUBTYPE is the highest code, one
        ''' less than the number of constants.
        ''' </summary>
        Public Const SubType_SAMPLE_DES As Integer = 0
        Public Const SubType_SAMPLE_BOX As Integer = 1
        Public Const SubType_SAMPLE_N1N2N3 As Integer = 2
        Public Const SubType_SAMPLE_NSPT As Integer = 3
        Public Const SubType_SAMPLE_N1 As Integer = 4
        Public Const SubType_SAMPLE_N2 As Integer = 5
        Public Const SubType_SAMPLE_N3 As Integer = 6
        Public Const SubType_SAMPLE_TCR As Integer = 7
        Public Const SubType_SAMPLE_SCR As Integer = 8
        Public Const SubType_SAMPLE_RQD As Integer = 9
        Public Const SubType_SAMPLE_FI As Integer = 10
        Public Const SubType_DESCRIBE_LITHOLOGY As Integer = 11
        Public Const SubType_DESCRIBE_FULL As Integer = 12
        Public Const SubType_TEST_Su As Integer = 13
        Public Const SubType_TEST_Strength_Describe As Integer = 14
        Public Const SubType_TEST_PLASTICITY_INDEX As Integer = 15
        Public Const SubType_TEST_LIQUID_LIMIT As Integer = 16
        Public Const SubType_TEST_PLASTIC_LIMIT As Integer = 17
        Public Const SubType_TEST_ATTERBERG_LIMITS As Integer = 18
        Public Const SubType_TEST_NATURAL_MOISTURE_CONTENT As Integer = 19
        Public Const SubType_TEST_DRY_DENSITY As Integer = 20
        Public Const SubType_TEST_PERCENT_FINES As Integer = 21
        Public Const SubType_BORING_NAME As Integer = 22
        Public Const SubType_TEST_STRAIN_AT_FAILURE As Integer = 23
        Public Const SubType_DESCRIBE_MATERIALGRAPHIC As Integer = 24
        Public Const NUMBER_OF_SUBTYPE As Integer = 24

        ''' <summary>
        ''' Non-string values such as Integer and Boolean are converted to text implicitly, so
        ''' Booleans are stored as True or False and ReadXML converts them back the same way.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("BoreholeColumn")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("Type", Type)
            w.WriteElementString("HeaderDescription", HeaderDescription)
            w.WriteElementString("Units", Units)
            w.WriteElementString("HeaderIsVertical", HeaderIsVertical)
            FontToXML(MyFont, w, "ColumnFont", "ColumnFont")
            FontToXML(HeaderFont, w, "HeaderFontNew", "HeaderFont")
            w.WriteElementString("HeaderHeight", HeaderHeight)
            w.WriteElementString("HeaderHeight2ndPage", HeaderHeight2ndPage)
            w.WriteElementString("ColWidth", Width)
            w.WriteElementString("IsStackable", IsStackable)
            w.WriteElementString("HorizontalAlignment", HorizontalAlignment)
            w.WriteElementString("VerticalAlignment", VerticalAlignment)
            w.WriteElementString("ShowWaterTable", ShowWaterTable)
            w.WriteElementString("WaterTablePos", WaterTablePos)
            ' Each sub-item becomes its own element, so ReadXML rebuilds the list in the same
            ' order by appending.
            For Each S2 As Integer In SubItemType
                w.WriteElementString("SubItemType", S2)
            Next
            ' Starts at -1 and increments before each write, so axes get IDs 0, 1, 2 in list
            ' order.
            Dim axisID As Integer = -1
            For Each A As BoreholeColumnAxisSetting In Axes
                axisID += 1
                A.WriteToXML(w, axisID)
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the child nodes of one BoreholeColumn element. SubItemType and Axes are cleared
        ''' first so a second read replaces rather than appends, while scalar fields missing from
        ''' the XML keep their current values. Unknown element names are ignored, and non-numeric
        ''' text in a numeric field throws on conversion.
        ''' </summary>
        Public Sub ReadXML(ByRef w As XmlNodeList)
            SubItemType.Clear()
            Axes.Clear()
            For Each N As XmlNode In w
                '-----------------------------------------------------------------------
                Select Case N.LocalName
                    Case "Type" : Type = N.InnerText
                    Case "HeaderDescription" : HeaderDescription = N.InnerText
                    Case "Units" : Units = N.InnerText
                    Case "HeaderIsVertical" : HeaderIsVertical = N.InnerText
                    ' MyFont holds only a size, so the current family is kept and a new font of
                    ' that size is built.
                    Case "MyFont" : Dim fs As Integer = N.InnerText : MyFont = New Font(MyFont.FontFamily, fs)
                    Case "ColumnFont" : FontFromXML(MyFont, N.ChildNodes)
                    Case "HeaderFontNew" : FontFromXML(HeaderFont, N.ChildNodes)
                    ' HeaderFont and HeaderFontNew both assign HeaderFont, so whichever element
                    ' appears later in the node list wins.
                    Case "HeaderFont" : Dim fs As Integer = N.InnerText : HeaderFont = New Font(HeaderFont.FontFamily, fs)
                    Case "HeaderHeight" : HeaderHeight = N.InnerText
                    Case "HeaderHeight2ndPage" : HeaderHeight2ndPage = N.InnerText
                    Case "ColWidth" : Width = N.InnerText
                    Case "IsStackable" : IsStackable = N.InnerText
                    Case "HorizontalAlignment" : HorizontalAlignment = N.InnerText
                    Case "VerticalAlignment" : VerticalAlignment = N.InnerText
                    Case "ShowWaterTable" : ShowWaterTable = N.InnerText
                    Case "WaterTablePos" : WaterTablePos = N.InnerText
                    Case "SubItemType" : Dim S As Integer = N.InnerText : SubItemType.Add(S)
                    ' Each axis element is read into a new setting and appended, so axes come back
                    ' in document order.
                    Case "BoreholeColumnAxisSetting" : Dim ax As New BoreholeColumnAxisSetting : ax.ReadFromXml(N.ChildNodes) : Axes.Add(ax)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Integer fields multiplied by a Double are converted back with rounding to even; for
        ''' example Width 33 with x = 1.5 gives 49.5, stored as 50, and HeaderHeight 66 with y = 0.5
        ''' gives 33. RescaleFont is not read, so fonts never change here.
        ''' </summary>
        Public Sub Rescale(ByRef x As Double, ByRef y As Double, ByRef RescaleFont As Boolean)
            Width *= x
            HeaderHeight *= y
            HeaderHeight2ndPage *= y
        End Sub

        ''' <summary>
        ''' Depth and elevation columns take the project length unit. Test columns choose units from
        ''' their first sub-item only. SPT columns get header text instead of units.
        ''' </summary>
        Public Sub ResetColumnUnits(ByRef MyI As MODprojectInfo.ProjectInformation)
            Select Case Type
                Case TYPE_DEPTH : Units = MyI.UnitL
                Case TYPE_ELEV : Units = MyI.UnitL
                Case TYPE_TESTS
                    ' An empty SubItemType makes SubItemType(0) throw; the empty Catch leaves
                    ' Units unchanged in that case.
                    Try
                        Select Case SubItemType(0)
                            Case SubType_TEST_Su : Units = MyI.UnitC
                            Case SubType_TEST_DRY_DENSITY : Units = MyI.UnitDS
                        End Select
                    Catch ex As Exception
                    End Try
                Case TYPE_SPTLOG
                    ' This branch has no Try, so an SPT column with an empty SubItemType throws
                    ' here.
                    Select Case SubItemType(0)
                        Case SubType_SAMPLE_N1N2N3
                            HeaderDescription = "N SPT/6 in"
                            ' UnitSystem 0 or 1 keeps the per 6 in text; any larger value
                            ' overwrites it with the per 15 cm text.
                            If MyI.UnitSystem <= 1 Then Exit Select
                            HeaderDescription = "N SPT/15 cm"
                        Case SubType_SAMPLE_NSPT
                            HeaderDescription = "N SPT/ft"
                            If MyI.UnitSystem <= 1 Then Exit Select
                            HeaderDescription = "N SPT/30 cm"
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Only test columns produce entries. Each Su or strength-description sub-item adds the
        ''' four codes 3, 4, SubType_DESCRIBE_LITHOLOGY and 10, so a column holding both adds the
        ''' same four codes twice; any other column type returns an empty list.
        ''' </summary>
        Public Function ListOfAppicableGeoTests() As List(Of Integer)
            'LIST OF TYPES OF PARAMTERS THAT CAN BE DERIVED FROM TESTS - USED IN AUTOPULOATION SETTINGS
            Dim Output As New List(Of Integer)
            Select Case Type
                Case TYPE_TESTS
                    For Each s In SubItemType
                        If s = SubType_TEST_Su OrElse s = SubType_TEST_Strength_Describe Then 'IF UNDRAINED SHEAR STRENGTH TEST NEEDED
                            Output.Add(3)
                            Output.Add(4)
                            Output.Add(SubType_DESCRIBE_LITHOLOGY)
                            Output.Add(10)
                        End If
                    Next
            End Select
            Return Output
        End Function

        ''' <summary>
        ''' Codes with no case, such as 7 or anything outside 0 to 10, return an empty string.
        ''' </summary>
        Public Shared Function ReturnTypeDescription(ByRef MyType As Integer) As String
            Select Case MyType
                Case Is = TYPE_DEPTH : Return "Depth"
                Case Is = TYPE_ELEV : Return "Elevation"
                Case Is = TYPE_SAMPLE : Return "Sample"
                Case Is = TYPE_DESCRIPTION : Return "Geologic description"
                Case Is = TYPE_TESTS : Return "Geotechnical tests"
                Case Is = TYPE_BOREHOLE : Return "Borehole info"
                Case Is = TYPE_SPTLOG : Return "SPT log"
                Case Is = TYPE_PIEZOMETER_INSTALL : Return "Piezometer installation"
                Case Is = TYPE_GRAPH : Return "Graph item"
                Case Is = TYPE_FOOTNOTE : Return "Footnote"
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' There is no Return after the Select, so a code outside 0 to 24 returns Nothing rather
        ''' than an empty string.
        ''' </summary>
        Public Shared Function ReturnSubTypeDescription(ByRef MySubType As Integer) As String
            Select Case MySubType
                Case Is = SubType_SAMPLE_DES : Return "Sample designation"
                Case Is = SubType_SAMPLE_BOX : Return "Sample box"
                Case Is = SubType_SAMPLE_N1N2N3 : Return "Sample N1/N2/N3"
                Case Is = SubType_SAMPLE_NSPT : Return "Sample Nspt"
                Case Is = SubType_SAMPLE_N1 : Return "Sample N1"
                Case Is = SubType_SAMPLE_N2 : Return "Sample N2"
                Case Is = SubType_SAMPLE_N3 : Return "Sample N3"
                Case Is = SubType_SAMPLE_TCR : Return "Sample total core recovery"
                Case Is = SubType_SAMPLE_SCR : Return "Sample solid core recovery"
                Case Is = SubType_SAMPLE_RQD : Return "Sample Rock Quality Designation"
                Case Is = SubType_SAMPLE_FI : Return "Sample Fracture Index"
                Case Is = SubType_DESCRIBE_LITHOLOGY : Return "Short lithology description"
                Case Is = SubType_DESCRIBE_FULL : Return "Full sample description"
                Case Is = SubType_TEST_Su : Return "Su - Undrained shear strength from tests"
                Case Is = SubType_TEST_Strength_Describe : Return "Strength test description"
                Case Is = SubType_TEST_PLASTICITY_INDEX : Return "PI - Plasticity Index"
                Case Is = SubType_TEST_LIQUID_LIMIT : Return "LL - Liquid Limit"
                Case Is = SubType_TEST_PLASTIC_LIMIT : Return "PL - Plasticity Limit"
                Case Is = SubType_TEST_ATTERBERG_LIMITS : Return "Atterberg Limits"
                Case Is = SubType_TEST_NATURAL_MOISTURE_CONTENT : Return "Natural Moisture Content"
                Case Is = SubType_TEST_DRY_DENSITY : Return "Dry density "
                Case Is = SubType_TEST_PERCENT_FINES : Return "Percent fines"
                Case Is = SubType_BORING_NAME : Return "Boring name"
                Case Is = SubType_TEST_STRAIN_AT_FAILURE : Return "Strain at failure"
                Case Is = SubType_DESCRIBE_MATERIALGRAPHIC : Return "Material Symbol"
            End Select
        End Function

        Public Function Clone() As BoreholeColumn
            Dim Output As New BoreholeColumn
            Output.Type = Type
            Output.HeaderDescription = HeaderDescription
            Output.Units = Units
            Output.HeaderIsVertical = HeaderIsVertical
            ' Fonts are cloned so the copy can be changed or disposed without affecting this
            ' column's fonts.
            Output.MyFont = MyFont.Clone
            Output.HeaderFont = HeaderFont.Clone
            Output.HeaderHeight = HeaderHeight
            Output.HeaderHeight2ndPage = HeaderHeight2ndPage
            Output.Width = Width
            Output.IsStackable = IsStackable
            Output.VerticalAlignment = VerticalAlignment
            Output.HorizontalAlignment = HorizontalAlignment
            Output.ShowWaterTable = ShowWaterTable
            Output.WaterTablePos = WaterTablePos
            For Each I As Integer In SubItemType
                Output.SubItemType.Add(I)
            Next
            ' Axes are copied through their own Clone, so the copy gets its own axis objects in
            ' the same list.
            For Each A As BoreholeColumnAxisSetting In Axes
                Output.Axes.Add(A.Clone)
            Next
            Return Output
        End Function
    End Class
    Partial Public Class HeaderBox
        Public Rect As System.Drawing.Rectangle
        ''' <summary>
        ''' Defaults to 0, the value of Placement_ALL.
        ''' </summary>
        Public Placement As Integer
        Public Const Placement_ALL As Integer = 0
        Public Const Placement_1st As Integer = 1
        Public Const Placement_2nd As Integer = 2
        Public IsMergingColumns As Boolean
        Public OnPrintVersionOnly As Boolean
        Public C1 As Integer = -1
        Public C2 As Integer = -1
        Public Texts As New Collections.Generic.List(Of AdjustableText)
    End Class
End Module
