' AdjustableText is one positioned text item on a borehole log template, and it works in three
' steps. ReturnText picks a data source from TextType (and TextSubType where needed) and builds
' the display string from the boring, project, geotech test or sample passed in. Draw calls
' ReturnText and paints the result at an offset from the page origin, either wrapped in a fixed
' box or at a single point. WriteToXML and ReadXML store and restore the layout fields under
' matching element names, and Clone makes an independent copy. The shared description functions
' turn type, subtype and raw-data codes into labels for selection lists.
Partial Module MOD_BoreholeLogTemplate
    Partial Public Class AdjustableText
        ''' <summary>
        ''' Literal text, returned unchanged only when TextType is TYPE_USER; for every other type
        ''' the text is computed at draw time.
        ''' </summary>
        Public Text As String

        ''' <summary>
        ''' Codes for TextType; each value has one branch in ReturnText and one label in
        ''' ReturnTypeDescription, and both are keyed by these numbers and saved as integers in XML,
        ''' so existing values must not be renumbered.
        ''' </summary>
        Public Const TYPE_USER As Integer = 0
        Public Const TYPE_BORING_NAME As Integer = 1
        Public Const TYPE_COMPANY_LOG As Integer = 2
        Public Const TYPE_LOGGED_BY As Integer = 3
        Public Const TYPE_CHECKED_BY As Integer = 4
        Public Const TYPE_DATE_DRILLED As Integer = 5
        Public Const TYPE_DATE_COMPLETED As Integer = 6
        Public Const TYPE_BORING_LENGTH As Integer = 7
        Public Const TYPE_BORING_FIGURE_NAME As Integer = 8
        Public Const TYPE_BORING_LATITUDE As Integer = 9
        Public Const TYPE_BORING_LONGITUDE As Integer = 10
        Public Const TYPE_PROJECT_COORDINATES As Integer = 11
        Public Const TYPE_PROJECT_NAME As Integer = 12
        Public Const TYPE_PROJECT_NUMBER As Integer = 13
        Public Const TYPE_BORING_WATER_START As Integer = 14
        Public Const TYPE_BORING_WATER_FINAL As Integer = 15
        Public Const TYPE_PROJECT_LAT As Integer = 16
        Public Const TYPE_PROJECT_LONG As Integer = 17
        Public Const TYPE_PROJECT_STREET As Integer = 18
        Public Const TYPE_PROJECT_CITY As Integer = 19
        Public Const TYPE_PROJECT_CITY_STATE As Integer = 20
        Public Const TYPE_SPT_DESCRIBE As Integer = 21
        Public Const TYPE_SPT_DROP As Integer = 22
        Public Const TYPE_COMPANY_NAME As Integer = 23
        Public Const TYPE_BORING_DRILL_METHOD As Integer = 24
        Public Const TYPE_SPT_TYPE As Integer = 25
        Public Const TYPE_SAMPLER_TYPES As Integer = 26
        Public Const TYPE_PAGE_OUT_OF_PAGES As Integer = 27
        Public Const TYPE_FIGURE_NUMBER As Integer = 28
        Public Const TYPE_GEOTECH_TEST As Integer = 29
        Public Const TYPE_GEOTECH_TEST_RAWDATA As Integer = 30
        Public Const TYPE_SAMPLE As Integer = 31
        Public Const TYPE_UNIT_STRESS As Integer = 32
        Public Const TYPE_UNIT_DENSITY As Integer = 33
        Public Const TYPE_GEOTECH_TEST_BOREHOLE_DATA_AT_DEPTH As Integer = 34
        Public Const TYPE_GEOTECH_TEST_DEPTH As Integer = 35
        Public Const TYPE_UNIT_LENGTH As Integer = 36
        Public Const TYPE_UNIT_COHESION As Integer = 37
        ''' <summary>
        ''' Holds the same value as the highest TYPE_ code, so a loop from 0 To NUMBER_OF_TYPES
        ''' visits every type.
        ''' </summary>
        Public Const NUMBER_OF_TYPES As Integer = 37

        ''' <summary>
        ''' Codes for TextSubType when TextType is TYPE_GEOTECH_TEST_RAWDATA; 0 to 16 read fields of
        ''' consolidation raw data.
        ''' </summary>
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_DIAM As Integer = 0
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_HEIGHT As Integer = 1
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_Wco As Integer = 2
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_eo As Integer = 3
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_WET_INIT As Integer = 4
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_DRY_INIT As Integer = 5
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_SATURATION_INIT As Integer = 6
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_Wcf As Integer = 7
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_ef As Integer = 8
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_WET_FINAL As Integer = 9
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_DRY_FINAL As Integer = 10
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_SATURATION_FINAL As Integer = 11
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_po As Integer = 12
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_pmax As Integer = 13
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_CompressionRatio As Integer = 14
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_ReCompressionRatio As Integer = 15
        Public Const RAWDATA_CONSOLIDATION_SAMPLE_Gs As Integer = 16

        ''' <summary>
        ''' Triaxial codes continue the same numbering after the consolidation codes, so one subtype
        ''' value never means both test kinds.
        ''' </summary>
        Public Const RAWDATA_TRIAXIAL_SAMPLE_DIAM As Integer = 17
        Public Const RAWDATA_TRIAXIAL_SAMPLE_HEIGHT As Integer = 18

        ''' <summary>
        ''' Matches the highest RAWDATA_ code, 18.
        ''' </summary>
        Public Const RAWDATA_MAX_NUMBER As Integer = 18

        ''' <summary>
        ''' Codes for TextSubType when TextType is TYPE_SAMPLE, matching the order of the list built
        ''' in ReturnSubTypeListDescriptionText.
        ''' </summary>
        Public Const SAMPLE_SAMPLETYPE As Integer = 0
        Public Const SAMPLE_SAMPLE_NAME As Integer = 1

        ''' <summary>
        ''' Selects the ReturnText branch; an unknown value falls through to an empty string, and
        ''' Draw then draws nothing.
        ''' </summary>
        Public TextType As Integer
        ''' <summary>
        ''' Meaning depends on TextType: a soil point index for TYPE_GEOTECH_TEST, a RAWDATA_ code
        ''' for raw data, a SAMPLE_ code for samples, or a column subtype for borehole data at
        ''' depth.
        ''' </summary>
        Public TextSubType As Integer
        ''' <summary>
        ''' Saved, loaded and cloned with the other fields; the raw-data branch of ReturnText
        ''' selects fields by TextSubType.
        ''' </summary>
        Public RawDataType As Integer
        ''' <summary>
        ''' Passed on to ReturnBoringDataAtDepth for the borehole-data-at-depth type.
        ''' </summary>
        Public ColumnSubItemType As Integer 'for boring table 

        ''' <summary>
        ''' Offsets added to the origin that Draw receives, so the item moves together with its page
        ''' or block.
        ''' </summary>
        Public X As Integer
        Public Y As Integer
        ''' <summary>
        ''' The default of -1 means no box; Draw uses the box only when both Width and Height are
        ''' positive.
        ''' </summary>
        Public Width As Integer = -1
        Public Height As Integer = -1
        ''' <summary>
        ''' Each instance owns its own Font object by default; Clone copies it so that two items
        ''' never share one font.
        ''' </summary>
        Public MyFont As New Font("Arial", 10)
        ''' <summary>
        ''' Stored as integers and passed to StringFormat as StringAlignment values (0 near, 1
        ''' center, 2 far); they only take effect in box mode.
        ''' </summary>
        Public HorizontalAligment As Integer = 0
        Public VerticalAlignment As Integer = 0
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Keeps the caller's Font reference itself rather than a copy, so the caller and this item
        ''' share that font object.
        ''' </summary>
        Public Sub New(ByRef MyF As Font)
            MyFont = MyF
        End Sub
        ''' <summary>
        ''' Copies every field that WriteToXML persists, so a new field added to serialization
        ''' should be added here as well.
        ''' </summary>
        Public Function Clone() As AdjustableText
            Dim AT As New AdjustableText
            With AT
                .Text = Text
                .TextType = TextType
                .TextSubType = TextSubType
                .RawDataType = RawDataType
                .ColumnSubItemType = ColumnSubItemType
                .X = X
                .Y = Y
                .Width = Width
                .Height = Height
                ' Font.Clone gives the copy its own font, so disposing or replacing one item's
                ' font leaves the other untouched.
                .MyFont = DirectCast(MyFont.Clone, Font)
                .HorizontalAligment = HorizontalAligment
                .VerticalAlignment = VerticalAlignment
            End With
            Return AT
        End Function
        ''' <summary>
        ''' Builds the display string for TextType from the arguments supplied; g, b and MyI are
        ''' used directly by most branches, while gt and sample are checked for Nothing and give ""
        ''' when absent.
        ''' </summary>
        Public Function ReturnText(ByRef g As MOD_GeoTestProject.GeoBaseProject,
                                ByRef b As MOD_BoringClass.Boring,
                                ByRef MyI As MODprojectInfo.ProjectInformation,
                                ByRef PageNumber As Integer,
                                ByRef NumberOfPages As Integer,
                                Optional ByRef gt As MOD_GeotechTest.GeotechTest = Nothing,
                                Optional ByRef sample As MOD_BoreholeSample.BoreHoleSample = Nothing) As String
            Select Case TextType
                ' Branches return strings, or numbers that are converted to String implicitly; any
                ' branch that ends without returning reaches the final empty-string return.
                Case TYPE_USER
                    Return Text
                Case TYPE_BORING_NAME
                    Return b.Name
                Case TYPE_COMPANY_LOG
                    Return GeneralInfo.Company
                Case TYPE_LOGGED_BY
                    Return b.LoggedBy
                Case TYPE_CHECKED_BY
                    Return b.CheckedBy
                Case TYPE_DATE_DRILLED
                    ' The start and completion dates are nullable and are shown in the current
                    ' culture's short date format.
                    If b.DateStarted Is Nothing Then
                        Return ""
                    Else
                        Return CDate(b.DateStarted).ToShortDateString
                    End If

                Case TYPE_DATE_COMPLETED
                    If b.DateCompleted Is Nothing Then
                        Return ""
                    Else
                        Return CDate(b.DateCompleted).ToShortDateString
                    End If

                Case TYPE_BORING_LENGTH
                    ' ReturnObject turns a Nothing field into "" and converts other values to
                    ' text, for example a TotalDepth of 25.5 gives "25.5".
                    If b Is Nothing Then
                        Return ""
                    Else
                        Return ReturnObject(b.TotalDepth)
                    End If

                Case TYPE_BORING_FIGURE_NAME
                    If b Is Nothing Then
                        Return ""
                    Else
                        Return ReturnObject(b.FigureName)
                    End If

                Case TYPE_BORING_LATITUDE
                    If b Is Nothing Then
                        Return ""
                    Else
                        Return ReturnObject(b.Latitude)
                    End If
                Case TYPE_BORING_LONGITUDE
                    If b Is Nothing Then
                        Return ""
                    Else
                        Return ReturnObject(b.Longitude)
                    End If
                Case TYPE_PROJECT_COORDINATES
                    Return "TODO: TEXT PROJECT COORDINATES LONG LAT"
                Case TYPE_PROJECT_NAME
                    Return GeneralInfo.Name
                Case TYPE_PROJECT_NUMBER
                    Return GeneralInfo.FileNumber
                Case TYPE_BORING_WATER_START
                    Return ReturnObject(b.DepthStartWaterTable)
                Case TYPE_BORING_WATER_FINAL
                    Return ReturnObject(b.DepthWaterTable)

                Case TYPE_PROJECT_LAT
                    Return g.MyInfo.Address.Latitude
                Case TYPE_PROJECT_LONG
                    Return g.MyInfo.Address.Longitude
                Case TYPE_PROJECT_STREET
                    Return g.MyInfo.Address.Street
                Case TYPE_PROJECT_CITY
                    Return g.MyInfo.Address.City
                Case TYPE_PROJECT_CITY_STATE
                    ' Joins the two address parts with a comma, for example a city "Fresno" and
                    ' state "CA" give "Fresno, CA".
                    Return g.MyInfo.Address.City & ", " & g.MyInfo.Address.State
                Case TYPE_SPT_DESCRIBE
                    Return ReturnObject(b.SPT_Describe)

                Case TYPE_SPT_DROP
                    ' UnitSystem 1 selects the foot-based label; any other value gives the metric
                    ' 30 cm label.
                    If MyI.UnitSystem = 1 Then
                        Return "Blows/ft"
                    Else
                        Return "Blows/30cm"
                    End If

                Case TYPE_COMPANY_NAME
                    Return GeneralInfo.Company

                Case TYPE_BORING_DRILL_METHOD
                    If b Is Nothing Then
                        Return ""
                    Else
                        Return b.DrillMethod
                    End If

                Case TYPE_SPT_TYPE
                    If b Is Nothing Then
                        Return ""
                    Else
                        Return ReturnObject(b.SPT_TYPE)
                    End If
                Case TYPE_SAMPLER_TYPES
                    If b Is Nothing Then
                        Return ""
                    Else
                        ' Builds a comma-separated list of "full name (short description)"
                        ' entries, one for each sampler type code the boring reports.
                        Dim SList As New List(Of Integer)
                        SList = b.ReturnListOfSamplerTypes()
                        Dim SamplerText As String
                        Dim CS As Integer = -1
                        Dim ST As Integer
                        ' CS counts the entries written so far, so the ", " separator is added
                        ' only before the second and later entries.
                        For Each ST In SList
                            CS += 1
                            If CS > 0 Then SamplerText &= ", "
                            SamplerText = SamplerText & BoreHoleSample.ReturnSamplerFull(ST) & " (" & BoreHoleSample.ReturnSamplerQuickDescribe(ST) & ")"
                        Next
                        ' If the boring has no sampler types, the text stays empty and control
                        ' reaches the final return of "".
                        If SamplerText <> "" Then
                            Return SamplerText
                        End If

                    End If

                Case TYPE_PAGE_OUT_OF_PAGES

                    Return "PAGE " & PageNumber & " OF " & NumberOfPages

                Case TYPE_FIGURE_NUMBER

                    If b Is Nothing Then
                        Return ""
                    Else
                        ' Appends the page number to the figure name, for example "B-3" on page 2
                        ' gives "B-3.2"; with no figure name control reaches the final return of
                        ' "".
                        If Not b.FigureName Is Nothing Then
                            Return b.FigureName & "." & PageNumber
                        End If
                    End If
                Case TYPE_GEOTECH_TEST
                    If gt Is Nothing Then
                        Return ""
                    Else

                        ' TextSubType is passed as the value selector; a Nothing result means the
                        ' test has no value of that kind.
                        Dim MyV = gt.GetValByType(TextSubType, Nothing)
                        If MyV Is Nothing Then Return ""
                        Dim V As Double = CDbl(MyV)
                        Dim R As Integer = SoilStatPoint.ReturnRoundDigits(TextSubType) 'The Text subtype is actually the number of MyPOINTTYPE_...IN_SoilPoints
                        V = Math.Round(V, R)
                        ' Negative values after rounding are shown as blank, for example -1 with 2
                        ' digits gives "".
                        If V < 0 Then Return ""
                        Return V

                    End If
                Case TYPE_GEOTECH_TEST_RAWDATA
                    If gt Is Nothing Then
                        Return ""
                    Else
                        'NOW GO BASED ON RAWDATA TYPE!!! 

                        Try
                            ' Each RawData entry is cast to consolidation data; if the entries are
                            ' of another kind the cast throws, the Catch swallows it, and the
                            ' triaxial loop below is tried next.
                            For Each MyTestData As MOD_ConsolidationTests.ConsolidationRawData In gt.RawData
                                Dim DX As Double
                                Select Case TextSubType
                                    Case RAWDATA_CONSOLIDATION_SAMPLE_DIAM
                                        DX = MyTestData.Diameter_mm
                                        ' Stored sizes are in millimetres; for UnitSystem 1 they
                                        ' are divided by 25.4 and rounded to 2 places, so 63.5 mm
                                        ' gives 2.5.
                                        If MyI.UnitSystem = 1 Then DX = Math.Round(DX / 25.4, 2)
                                        Return DX
                                    Case RAWDATA_CONSOLIDATION_SAMPLE_HEIGHT
                                        DX = MyTestData.Height_mm
                                        If MyI.UnitSystem = 1 Then DX = Math.Round(DX / 25.4, 2)
                                        Return DX

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_Wco
                                        Return Math.Round(MyTestData.Water_Content, 2)
                                    Case RAWDATA_CONSOLIDATION_SAMPLE_eo
                                        ' When eo is Nothing there is no Return, so the loop moves
                                        ' on to the next raw data entry.
                                        If Not MyTestData.eo Is Nothing Then
                                            DX = Math.Round(CDbl(MyTestData.eo), 3)
                                            Return DX.ToString
                                        End If
                                    Case RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_WET_INIT
                                        ' Densities keep one more decimal place than the project
                                        ' rounding RoundF; with RoundF 1, 18.734 gives 18.73.
                                        DX = Math.Round(MyTestData.Wet_Density, MyI.RoundF + 1)
                                        Return DX.ToString

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_DRY_INIT
                                        DX = Math.Round(MyTestData.Dry_Density, MyI.RoundF + 1)
                                        Return DX.ToString
                                    Case RAWDATA_CONSOLIDATION_SAMPLE_SATURATION_INIT
                                        DX = Math.Round(MyTestData.SaturationInitial, 2)
                                        Return DX.ToString
                                    Case RAWDATA_CONSOLIDATION_SAMPLE_Wcf
                                        DX = Math.Round(MyTestData.Water_Content_After, 2)
                                        Return DX.ToString
                                    Case RAWDATA_CONSOLIDATION_SAMPLE_ef
                                        If Not MyTestData.ef Is Nothing Then
                                            DX = Math.Round(CDbl(MyTestData.ef), 3)
                                            Return DX.ToString
                                        End If

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_WET_FINAL

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_DRY_FINAL
                                        DX = Math.Round(MyTestData.Dry_Density_After, MyI.RoundF + 1)
                                        Return DX.ToString

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_SATURATION_FINAL
                                        DX = Math.Round(MyTestData.SaturationFinal, 2)
                                        Return DX.ToString

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_po
                                        If Not MyTestData.Po Is Nothing Then
                                            ' Pressures round to RoundF places; a Nothing value
                                            ' lets the loop move on to the next entry.
                                            DX = Math.Round(CDbl(MyTestData.Po), MyI.RoundF)
                                            Return DX.ToString
                                        End If

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_pmax
                                        If Not MyTestData.Pmax Is Nothing Then
                                            DX = Math.Round(CDbl(MyTestData.Pmax), MyI.RoundF)
                                            Return DX.ToString
                                        End If

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_CompressionRatio

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_ReCompressionRatio

                                    Case RAWDATA_CONSOLIDATION_SAMPLE_Gs
                                        DX = Math.Round(MyTestData.Gs, 3)
                                        Return DX.ToString
                                End Select
                            Next
                        Catch ex As Exception

                        End Try
                        ' Reached when the consolidation loop found no value or threw; only the
                        ' two triaxial subtype codes return here, rounded to RoundDX places.
                        Try
                            For Each MyTestTria As MOD_Triaxial.TriaxialTest In gt.RawData
                                Dim DX As Double
                                Select Case TextSubType
                                    Case RAWDATA_TRIAXIAL_SAMPLE_DIAM
                                        DX = Math.Round(MyTestTria.Diameter, MyI.RoundDX)
                                        Return DX
                                    Case RAWDATA_TRIAXIAL_SAMPLE_HEIGHT
                                        DX = Math.Round(MyTestTria.Height, MyI.RoundDX)
                                        Return DX

                                End Select
                            Next
                        Catch ex As Exception

                        End Try
                    End If


                ' A missing sample, or a subtype other than the two SAMPLE_ codes, gives "".
                Case TYPE_SAMPLE
                    If sample Is Nothing Then
                        Return ""
                    Else
                        Select Case TextSubType
                            Case SAMPLE_SAMPLETYPE
                                Return MOD_BoreholeSample.BoreHoleSample.ReturnSamplerFull(sample.Type)
                            Case SAMPLE_SAMPLE_NAME
                                Return sample.Name
                        End Select
                    End If
                Case TYPE_UNIT_STRESS
                    Return MyI.UnitS
                Case TYPE_UNIT_DENSITY
                    Return MyI.UnitDS
                Case TYPE_GEOTECH_TEST_BOREHOLE_DATA_AT_DEPTH
                    If gt Is Nothing Then
                        Return ""
                    Else

                        Try
                            ' Looks up the borehole column value at the test's own depth, passing
                            ' that depth twice; if the lookup throws, control reaches the final
                            ' return of "".
                            Return BoreholeLogView.ReturnBoringDataAtDepth(b,
                                                                           gt.BoringIndex,
                                                                           gt.Position.Depth,
                                                                           gt.Position.Depth,
                                                                           TextSubType,
                                                                           ColumnSubItemType,
                                                                           g,
                                                                           gt)

                        Catch ex As Exception

                        End Try

                    End If

                Case TYPE_GEOTECH_TEST_DEPTH
                    If gt Is Nothing Then
                        Return ""
                    Else
                        ' Rounds to three decimals, for example 12.34567 gives "12.346".
                        Dim V As Double = gt.Position.Depth
                        Return Math.Round(V, 3).ToString
                    End If
                Case TYPE_UNIT_LENGTH
                    Return MyI.UnitL
                Case TYPE_UNIT_COHESION
                    Return MyI.UnitC

            End Select
            ' Common result for unknown types and for every branch that finishes without
            ' returning.
            Return ""
        End Function


        ''' <summary>
        ''' Converts any value to a string by late-bound conversion and gives "" for Nothing, so
        ''' missing optional fields print blank.
        ''' </summary>
        Function ReturnObject(ByRef o As Object) As String
            If o Is Nothing Then Return ""
            Return o
        End Function
        ''' <summary>
        ''' Xo and Yo give the origin of the page or block; the item's X and Y are added to them,
        ''' and PageNo and NPages feed the page and figure number types.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics,
                      ByRef Xo As Integer,
                      ByRef Yo As Integer,
               ByRef MyBrush As Brush,
                      ByRef gb As MOD_GeoTestProject.GeoBaseProject,
                ByRef B As MOD_BoringClass.Boring,
                      ByRef PageNo As Integer, ByRef NPages As Integer,
                      Optional ByRef gt As MOD_GeotechTest.GeotechTest = Nothing,
                      Optional ByRef sample As MOD_BoreholeSample.BoreHoleSample = Nothing)

            Dim s As String
            Try
                ' Project units and rounding come from GeneralInfo(); any exception while building
                ' the text skips drawing this item instead of stopping the whole page render.
                s = ReturnText(gb, B, GeneralInfo(), PageNo, NPages, gt, sample)
            Catch ex As Exception
                Exit Sub
            End Try

            ' An empty result draws nothing, so fields with no value leave blank space.
            If s = "" Then Exit Sub

            ' With a positive box the text wraps inside the rectangle and is aligned by the two
            ' alignment fields; otherwise it is drawn unwrapped with its top-left corner at the
            ' point.
            If Width > 0 And Height > 0 Then
                Dim R As New Rectangle
                R.X = Xo + X
                R.Y = Yo + Y
                R.Width = Width
                R.Height = Height
                Using MyStringFormat As New StringFormat()
                ' The integer fields convert to StringAlignment, for example HorizontalAligment 1
                ' centers the text within the box width.
                MyStringFormat.Alignment = HorizontalAligment
                MyStringFormat.LineAlignment = VerticalAlignment
                g.DrawString(s, MyFont, MyBrush, R, MyStringFormat)
                End Using
            Else
                ' In point mode the alignment fields have no effect.
                Dim MyX As Integer = Xo + X
                Dim MyY As Integer = Yo + Y
                g.DrawString(s, MyFont, MyBrush, MyX, MyY)
            End If
        End Sub
        ''' <summary>
        ''' Writes one AdjustableText element whose child names must match the Case labels in
        ''' ReadXML; the numeric fields are written as their integer text.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As Integer)
            w.WriteStartElement("AdjustableText")
            w.WriteElementString("Text", Text)
            w.WriteElementString("TextType", TextType)
            w.WriteElementString("TextSubType", TextSubType)
            w.WriteElementString("RawDataType", RawDataType)
            w.WriteElementString("ColumnSubItemType", ColumnSubItemType)
            w.WriteElementString("VerticalAlignment", VerticalAlignment)
            w.WriteElementString("HorizontalAlignment", HorizontalAligment)
            w.WriteElementString("X", X)
            w.WriteElementString("Y", Y)
            w.WriteElementString("Width", Width)
            w.WriteElementString("Height", Height)
            ' The font is written as a nested "MyFont" element, which ReadXML passes to
            ' FontFromXML.
            FontToXML(MyFont, w, "MyFont")
            w.WriteEndElement() 'ADJUSTABLE TEXT 
        End Sub
        ''' <summary>
        ''' Takes the child nodes of one AdjustableText element; elements that are missing leave the
        ''' current values, such as the -1 Width and Height defaults, and unknown names are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef x As Xml.XmlNodeList)
            For Each xchild As Xml.XmlNode In x
                Select Case xchild.LocalName
                    Case "Text" : Text = xchild.InnerText
                    ' InnerText is converted to Integer implicitly, so non-numeric text throws
                    ' here.
                    Case "TextType" : TextType = xchild.InnerText
                    Case "TextSubType" : TextSubType = xchild.InnerText
                    Case "RawDataType" : RawDataType = xchild.InnerText
                    Case "ColumnSubItemType" : ColumnSubItemType = xchild.InnerText
                    Case "VerticalAlignment" : VerticalAlignment = xchild.InnerText
                    Case "HorizontalAlignment" : HorizontalAligment = xchild.InnerText
                    Case "X" : Me.X = xchild.InnerText
                    Case "Y" : Y = xchild.InnerText
                    Case "Width" : Width = xchild.InnerText
                    Case "Height" : Height = xchild.InnerText
                    ' Loads the stored font settings into the existing MyFont through its child
                    ' nodes.
                    Case "MyFont" : FontFromXML(MyFont, xchild.ChildNodes)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Gives the label for each TYPE_ code for selection lists, and "" for any code outside 0
        ''' to 37.
        ''' </summary>
        Public Shared Function ReturnTypeDescription(ByRef MyType As Integer) As String
            Select Case MyType
                Case TYPE_USER : Return ("User defined")
                Case TYPE_BORING_NAME : Return "Boring name"
                Case TYPE_COMPANY_LOG : Return "Company"
                Case TYPE_LOGGED_BY : Return "Logged by"
                Case TYPE_CHECKED_BY : Return "Checked by"
                Case TYPE_DATE_DRILLED : Return "Drilled by"
                Case TYPE_DATE_COMPLETED : Return "Date completed"
                Case TYPE_BORING_LENGTH : Return "Boring length"
                Case TYPE_BORING_FIGURE_NAME : Return "Figure name"
                Case TYPE_BORING_LATITUDE : Return "Latitude"
                Case TYPE_BORING_LONGITUDE : Return "Longitude"
                Case TYPE_PROJECT_COORDINATES : Return "Project coordinates"
                Case TYPE_PROJECT_NAME : Return "Project name"
                Case TYPE_PROJECT_NUMBER : Return "Project number"
                Case TYPE_BORING_WATER_START : Return "Starting water depth"
                Case TYPE_BORING_WATER_FINAL : Return "Final water depth"
                Case TYPE_PROJECT_LAT : Return "Project latitude"
                Case TYPE_PROJECT_LONG : Return "Project longitude"
                Case TYPE_PROJECT_STREET : Return "Project street"
                Case TYPE_PROJECT_CITY : Return "Project city"
                Case TYPE_PROJECT_CITY_STATE : Return "Project state"
                Case TYPE_SPT_DESCRIBE : Return "SPT type description"
                Case TYPE_SPT_DROP : Return "SPT Drop"
                Case TYPE_COMPANY_NAME : Return "Company name"
                Case TYPE_BORING_DRILL_METHOD : Return "Drilling method"
                Case TYPE_SPT_TYPE : Return "SPT type"
                Case TYPE_SAMPLER_TYPES : Return "Sampler type"
                Case TYPE_PAGE_OUT_OF_PAGES : Return "Page out of pages"
                Case TYPE_FIGURE_NUMBER : Return "Figure number"
                Case TYPE_GEOTECH_TEST : Return "Geotech test"
                Case TYPE_GEOTECH_TEST_RAWDATA : Return "Geotech test raw data"
                Case TYPE_SAMPLE : Return "Borehole sample"
                Case TYPE_UNIT_STRESS : Return "Stress units"
                Case TYPE_UNIT_DENSITY : Return "Density units "
                Case TYPE_GEOTECH_TEST_BOREHOLE_DATA_AT_DEPTH : Return "Borehole data at depth"
                Case TYPE_GEOTECH_TEST_DEPTH : Return "Geotech test at depth"
                Case TYPE_UNIT_LENGTH : Return "Length unit"
                Case TYPE_UNIT_COHESION : Return "Cohesion unit "
                Case Else : Return ""

            End Select


        End Function

        ''' <summary>
        ''' Returns the subtype choices for a text type, with each list index equal to the
        ''' TextSubType value it stands for; types with no subtypes return Nothing.
        ''' </summary>
        Public Overloads Shared Function ReturnSubTypeListDescriptionText(ByRef MyTextType As Integer) As List(Of String)  'sub type has diffenent conotation for every type 
            Select Case MyTextType
                Case TYPE_GEOTECH_TEST
                    'YOU COULD USE GEOTECH TEST MEMBERS

                    Dim Mylist As New List(Of String)
                    ' Indexes 0 to 45 are the soil point kinds, which ReturnText passes to
                    ' GetValByType and ReturnRoundDigits as TextSubType.
                    For I As Integer = 0 To 45
                        Mylist.Add(MOD_SoilStatPoint.SoilStatPoint.GetInputDescription(I, False))
                    Next
                    Return Mylist
                Case TYPE_SAMPLE
                    Dim Mylist As New List(Of String)
                    Mylist.Add("Sample type")
                    Mylist.Add("Sample name")
                    Return Mylist

                Case TYPE_GEOTECH_TEST_BOREHOLE_DATA_AT_DEPTH
                    Dim Mylist As New List(Of String)
                    ' Column subtype labels come from the borehole log view, keyed by this text
                    ' type.
                    Return BoreholeLogView.ReturnColSubTypeList(MyTextType)

            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Labels for the RAWDATA_ codes, used to describe raw-data subtypes; unknown codes give
        ''' "".
        ''' </summary>
        Public Shared Function ReturnRawDataDescription(ByRef MyRawDataType As Integer) As String
            Select Case MyRawDataType
                Case RAWDATA_CONSOLIDATION_SAMPLE_DIAM
                    Return "Consolidation sample diameter"
                Case RAWDATA_CONSOLIDATION_SAMPLE_HEIGHT
                    Return "Consolidation sample height"
                Case RAWDATA_CONSOLIDATION_SAMPLE_Wco
                    Return "Consolidation sample initial water content Wco"
                Case RAWDATA_CONSOLIDATION_SAMPLE_eo
                    Return "Consolidation sample initial void ratio eo"
                Case RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_WET_INIT
                    Return "Consolidation sample initial wet density"
                Case RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_DRY_INIT
                    Return "Consolidation sample initial dry density"
                Case RAWDATA_CONSOLIDATION_SAMPLE_SATURATION_INIT
                    Return "Consolidation sample initial saturation"
                Case RAWDATA_CONSOLIDATION_SAMPLE_Wcf
                    Return "Consolidation sample final water content"
                Case RAWDATA_CONSOLIDATION_SAMPLE_ef
                    Return "Consolidation sample final void ratio ef"
                Case RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_WET_FINAL
                    Return "Consolidation sample final wet density"
                Case RAWDATA_CONSOLIDATION_SAMPLE_GAMMA_DRY_FINAL
                    Return "Consolidation sample final dry density"
                Case RAWDATA_CONSOLIDATION_SAMPLE_SATURATION_FINAL
                    Return "Consolidation sample final saturation"
                Case RAWDATA_CONSOLIDATION_SAMPLE_po
                    Return "Consolidation sample initial sample overburden pressure"
                Case RAWDATA_CONSOLIDATION_SAMPLE_pmax
                    Return "Consolidation sample max past preconsolidation pressure"
                Case RAWDATA_CONSOLIDATION_SAMPLE_CompressionRatio
                    Return "Consolidation compression ratio"
                Case RAWDATA_CONSOLIDATION_SAMPLE_ReCompressionRatio
                    Return "Consolidation recompression ratio"
                Case RAWDATA_CONSOLIDATION_SAMPLE_Gs
                    Return "Consolidation sample specific gravity of solids"
                Case RAWDATA_TRIAXIAL_SAMPLE_DIAM
                    Return "Triaxial sample diameter"
                Case RAWDATA_TRIAXIAL_SAMPLE_HEIGHT
                    Return "Triaxial sample height"
                Case Else
                    Return ""
            End Select
        End Function
    End Class

End Module
