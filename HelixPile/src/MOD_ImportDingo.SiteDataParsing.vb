' Converts DINGO-style CSV exports into keyed tables and domain objects, and turns imported CPT
' logs and triaxial tests into project data. ParseTable separates each table's header, field-ID
' and unit lines from its data rows, and stores each row as a dictionary keyed by field ID;
' TryParseCSVLine splits each line, falling back from TextFieldParser to a manual quote-aware
' splitter. The Extract methods read those keyed rows into project info, locations, geology
' layers, piezometric heads and parameters, dropping rows that lack their identifying key.
' Triaxial tests are grouped per location into Su profiles, with depths converted to elevations
' against the project reference level. CPT handling links design sections to CPT logs through
' CPTindex, and AddDesignSectionStagesForCPTmethods depends on that index to add CPT method
' stages.
Imports System.IO
Imports System.Text.RegularExpressions
Imports DeepEx
Imports DeepEx.GEOMETRY
Imports DeepEx.UI_OBJECT_EXTENSIONS
Imports DeepExGrid
Imports HelixPile.GEOMETRY
Imports HelixPile.MODELLING
Imports HelixPile.PROGRAM
Imports HelixPile.USERINTERFACE
Imports Microsoft.VisualBasic.FileIO
Imports ZedGraph

Partial Module MOD_ImportDingo

    Partial Public Class DingoImporter

        ''' <summary>
        ''' Ends at once when there are no CPT logs. Otherwise it imports CPT data, either
        ''' automatically or through the FRM_CPT form, then links each design section to a CPT log.
        ''' A section is linked when its name contains the log's name, ignoring case. Logs are
        ''' visited in list order and later matches overwrite earlier ones, so the last matching log
        ''' wins. For example, if logs "CPT1" (index 0) and "CPT12" (index 1) both occur in the name
        ''' "Section CPT12", CPTindex ends as 1.
        ''' </summary>
        Private Sub HandleCPTlogSoilCreation(ByRef d As DingoFile, ByRef P3 As Project3D_Deep, Optional AutomaticGeneration As Boolean = True)
            'check if cpt logs have been imported:
            If P3.CPTlogs Is Nothing OrElse P3.CPTlogs.Count = 0 Then Exit Sub

            '=================================================================
            'IMPORT CPT AS SOIL DATA:
            'if no groundwater level has been initialised then automatic generation is not possible:
            If AutomaticGeneration = True AndAlso d.ProjectInfo.GroundWaterLevel Is Nothing Then
                ' Automatic import needs a groundwater level from the project info, so without one
                ' the interactive form is used instead.
                AutomaticGeneration = False
            End If

            ' Sections are linked to CPT logs only when this flag is set, that is, when the user
            ' confirms the form or automatic generation has run.
            Dim displayCPTselection As Boolean = False

            'whether to generate automatically or whether to allow the user to interact with the form:
            If AutomaticGeneration = False Then
                'only import soil data if required by the user:
                Dim frm As New FRM_CPT(0)
                ' If the form returns False, the import counts as declined and no design section
                ' is linked.
                If frm.GetvaluesB Then
                    displayCPTselection = True
                End If

            Else
                'Generate CPT automatically:
                P3.ImportCPTautomaticIntoProject(0)
                displayCPTselection = True
            End If

            ' The log count is checked again because it is read after the import step. `And` does
            ' not short-circuit, so both sides are evaluated.
            If P3.CPTlogs.Count > 0 And displayCPTselection = True Then
                Dim ii As Integer = -1
                ' ii tracks the position of the current log in P3.CPTlogs, and that position is
                ' what gets stored in DS.CPTindex.
                For Each cpt As CPTlog In P3.CPTlogs
                    ii += 1
                    'for all design section cpt method get ref to the cpt index:
                    For Each DS In P3.DesignSections
                        ' The match is a substring test, so a short log name can match several
                        ' sections, and one section can match several logs.
                        If DS.Name.ToLower.Contains(cpt.Name.ToLower) Then
                            DS.CPTindex = ii
                        End If
                    Next
                Next
            End If

        End Sub

        ''' <summary>
        ''' For each design section linked to a CPT log that holds at least one sample, this renames
        ''' the stage at GetNumberOfStages as "Average soil" and tells it to ignore CPT strengths.
        ''' It then inserts four stages after it, one per method: "Direct", "CPT Eslami", "CPT LCPC"
        ''' and "CPT EC7". Each added name is a prefix plus the name the stage has after AddStage.
        ''' For example, a section where GetNumberOfStages returns 2 ends with its CPT stages at
        ''' indices 2 to 6. Running this twice on the same project adds the stages a second time.
        ''' </summary>
        Public Shared Sub AddDesignSectionStagesForCPTmethods(ByRef P3 As Project3D_Deep)
            '======================================
            'ADD DEFAULT STAGES: FOR CPT SOIL STRENGTH
            '======================================
            For Each DS In P3.DesignSections
                ' A negative CPTindex means the section has no linked CPT log, so the section is
                ' left unchanged.
                If DS.CPTindex >= 0 Then
                    ' An index past the end of CPTlogs, for example after logs were removed, is
                    ' reset to -1 rather than used.
                    If DS.CPTindex > P3.CPTlogs.Count - 1 Then
                        DS.CPTindex = -1
                    Else
                        Dim ccpt = P3.CPTlogs(DS.CPTindex)
                        ' GetUpperBound(0) >= 0 means the Samples array has at least one element,
                        ' so a log with no samples adds no stages.
                        If ccpt.Samples IsNot Nothing AndAlso ccpt.Samples.GetUpperBound(0) >= 0 Then
                            Dim stageindex As Integer
                            stageindex = DS.GetNumberOfStages()
                            DS.Stages(stageindex).HelicalSettings.IgnoreCPTsoilStrengths = True
                            DS.Stages(stageindex).Name = "Average soil"

                            ' Each new stage is inserted right after the current one, and
                            ' stageindex is advanced so that the lines below configure the stage
                            ' just added.
                            DS.AddStage(DS.Stages, stageindex + 1)
                            stageindex += 1
                            DS.Stages(stageindex).HelicalSettings.IgnoreCPTsoilStrengths = False
                            DS.Stages(stageindex).Name = "Direct - " & DS.Stages(stageindex).Name

                            DS.AddStage(DS.Stages, stageindex + 1)
                            stageindex += 1
                            DS.Stages(stageindex).HelicalSettings.IgnoreCPTsoilStrengths = False
                            DS.Stages(stageindex).Name = "CPT Eslami - " & DS.Stages(stageindex).Name
                            ' The Eslami, LCPC and EC7 stages differ only in the side and tip
                            ' method codes (5, 4 and 3). All three use tip search method 2 with a
                            ' geometric average.
                            DS.Stages(stageindex).HelicalSettings.CPT_fsSideMethod = 5
                            DS.Stages(stageindex).HelicalSettings.CPT_TipMethod = 5
                            DS.Stages(stageindex).HelicalSettings.CPT_TipSearchMethod = 2
                            DS.Stages(stageindex).HelicalSettings.CPT_TipUseGeometricAverage = True

                            DS.AddStage(DS.Stages, stageindex + 1)
                            stageindex += 1
                            DS.Stages(stageindex).Name = "CPT LCPC - " & DS.Stages(stageindex).Name
                            DS.Stages(stageindex).HelicalSettings.CPT_fsSideMethod = 4
                            DS.Stages(stageindex).HelicalSettings.CPT_TipMethod = 4
                            DS.Stages(stageindex).HelicalSettings.CPT_TipSearchMethod = 2
                            DS.Stages(stageindex).HelicalSettings.CPT_TipUseGeometricAverage = True

                            DS.AddStage(DS.Stages, stageindex + 1)
                            stageindex += 1
                            DS.Stages(stageindex).Name = "CPT EC7 - " & DS.Stages(stageindex).Name
                            DS.Stages(stageindex).HelicalSettings.CPT_fsSideMethod = 3
                            DS.Stages(stageindex).HelicalSettings.CPT_TipMethod = 3
                            DS.Stages(stageindex).HelicalSettings.CPT_TipSearchMethod = 2
                            DS.Stages(stageindex).HelicalSettings.CPT_TipUseGeometricAverage = True
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' SuProfiles is reset to an empty list first. Missing, empty or failing triaxial data
        ''' therefore leaves an empty list, not profiles from an earlier import.
        ''' </summary>
        Public Sub ImportTriaxialTests(ByRef d As DingoFile, ByRef P3 As Project3D_Deep)

            P3.SuProfiles = New List(Of SuProfile)

            If d.TriaxialTests Is Nothing OrElse d.TriaxialTests.Count = 0 Then Exit Sub

            'try import undrained shear strength profiles from triaxial test data:
            Try
                ' If parsing throws, this assignment does not take place, so SuProfiles stays the
                ' empty list created above. The error is only written to the console.
                P3.SuProfiles = Me.ParseTriaxialTestDataFromDingo(d.TriaxialTests, d)
            Catch ex As Exception
                Console.WriteLine("Triaxial test import error: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Groups the tests by LocationId and builds one Su profile per group whose key is not
        ''' blank. Each profile's points are sorted by depth, their sign is corrected where needed,
        ''' and each depth becomes an elevation as REF_value minus depth. Samples without an
        ''' undrained shear strength add no point, but a profile with no points is still returned.
        ''' </summary>
        Public Function ParseTriaxialTestDataFromDingo(dingoTriaxialResults As List(Of DingoTriaxialTest), ByRef d As DingoFile) As List(Of SuProfile)
            'parses undrained shear strengths from triaxial test data imported from a dingo file
            'returns a list of su profiles, each found in the input data_

            'NOTE: (!!!):
            'du to the constrained format imported from dingo, the procedure assumes that all tests are undrained triaxial tests and does not check for this.
            'Furhter, the terms su_res and su_peak are equal, and therefore it is not possible to create peak and residual su profiles automatically
            'finally the r-parameter cannot be set from triaxial tests imported from dingo

            Dim REF_value As Double = 0.0
            If d.ProjectInfo IsNot Nothing AndAlso d.ProjectInfo.Reference IsNot Nothing Then
                ' If the project info or its reference level is missing, REF_value stays 0.0.
                ' Elevations then equal the negated depths.
                REF_value = d.ProjectInfo.Reference
            End If

            '-----------------------------------------------------------------------------------------
            Dim dingoSuProfiles As New List(Of SuProfile)

            'Group by 'LocationId':
            Dim groupedTriaxialTests = dingoTriaxialResults.GroupBy(Function(s) s.LocationId)

            'for each test, import the su_profiles:
            For Each Testresult In groupedTriaxialTests
                'get the borehole name:
                Dim boreholeName As String = Testresult.Key

                'create new su profile for each borehole:
                If String.IsNullOrWhiteSpace(boreholeName) = False Then
                    Dim Csu_profile As New SuProfile(True)
                    Csu_profile.Name = boreholeName

                    'sort samples in ascending order by depth:
                    Dim listTriaxialPoints As List(Of DingoTriaxialTest) = Testresult.OrderBy(Function(s) s.Depth).ToList

                    '-------------------------------------------------------------------------------------------------------
                    If listTriaxialPoints.Count > 0 AndAlso listTriaxialPoints(0).Depth < 0 Then
                        'this is when borehole depth is positive dewnwards rather than the CRS convention:
                        'reverse the depth points (with sign convention consistent with EL convention):
                        Dim lastIndex As Integer = listTriaxialPoints.Count - 1
                        ' Runs when the shallowest sorted depth is negative. lastDepth is the
                        ' largest (least negative) value, and each depth becomes lastDepth minus
                        ' depth. For example, -6, -4 and -1 become 5, 3 and 0. The list is then in
                        ' descending depth order, so points are added from the lowest elevation
                        ' upward.
                        Dim lastDepth As Double = listTriaxialPoints(lastIndex).Depth.Value
                        For Each Csample In listTriaxialPoints
                            Csample.Depth = lastDepth - Csample.Depth
                        Next
                    End If
                    '-------------------------------------------------------------------------------------------------------

                    'generate points for the su profile:
                    For i As Integer = 0 To listTriaxialPoints.Count - 1
                        Dim sample As New SuProfilePoint
                        If listTriaxialPoints(i).UndrainedShearStrength IsNot Nothing Then
                            ' With a reference level of 10.0 and a depth of 3.0, the point is
                            ' placed at EL 7.0.
                            sample.EL = REF_value - listTriaxialPoints(i).Depth  'convert from depth to elevation
                            sample.Su = listTriaxialPoints(i).UndrainedShearStrength
                            Csu_profile.PT.Add(sample)
                        End If

                    Next

                    'add the su-profile to the list:
                    dingoSuProfiles.Add(Csu_profile)
                End If
            Next

            Return dingoSuProfiles
        End Function

        '=========================================================================
        'general extraction methods:
        Private Function ParseTable(tableLines As String(), tableName As String) As DingoDataTable
            Dim table As New DingoDataTable
            table.TableName = tableName

            ' Filter out empty lines
            Dim validLines As New List(Of String)
            For Each lineB In tableLines
                If String.IsNullOrWhiteSpace(lineB) = False Then
                    validLines.Add(lineB)
                End If
            Next

            If validLines.Count < 4 Then
                ' Not enough valid lines to form a proper table
                Return table
            End If

            ' Get headers and field IDs with proper CSV parsing
            Dim headerNames As String() = TryParseCSVLine(validLines(1))
            ' Header lines are parsed outside any Try. A line that neither parser can split makes
            ' ParseTable throw, while a bad data row is only skipped.
            Dim fieldIds As String() = TryParseCSVLine(validLines(2))
            Dim units As String() = TryParseCSVLine(validLines(3))

            table.Headers = headerNames
            table.FieldIds = fieldIds
            table.Units = units

            ' Process data rows
            For i As Integer = 4 To validLines.Count - 1
                Try
                    ' Use the same robust parsing for data rows with error handling
                    Dim values As String() = TryParseCSVLine(validLines(i))

                    Dim rowDataInner As New Dictionary(Of String, String)
                    ' The loop stops at the shorter of the field-ID and value arrays. Extra values
                    ' are dropped, and missing trailing values produce no key at all. Columns with
                    ' an empty field ID are not stored, and a repeated field ID keeps the later
                    ' column's value.
                    For j As Integer = 0 To Math.Min(fieldIds.Length, values.Length) - 1
                        If Not String.IsNullOrEmpty(fieldIds(j)) Then
                            rowDataInner(fieldIds(j)) = If(j < values.Length, values(j), "")
                        End If
                    Next

                    ' Each row is its own dictionary, so rows can differ in which keys they
                    ' contain. The Extract methods therefore check ContainsKey before each read.
                    table.Rows.Add(rowDataInner)
                Catch ex As Exception
                    ' Skip rows that can't be parsed correctly
                    Continue For
                End Try
            Next

            Return table
        End Function

        ''' <summary>
        ''' Splits one line on commas and honours quoted fields. A line with nothing to read returns
        ''' an empty array. This is the same as the first stage of TryParseCSVLine, but without the
        ''' fallback.
        ''' </summary>
        Private Function ParseCSVLine(line As String) As String()
            ' Use TextFieldParser for robust CSV parsing that handles quotes correctly
            Using parser As New TextFieldParser(New StringReader(line))
                parser.TextFieldType = FieldType.Delimited
                parser.SetDelimiters(",")
                parser.HasFieldsEnclosedInQuotes = True

                If parser.EndOfData Then
                    Return New String() {}
                End If

                Return parser.ReadFields()
            End Using
        End Function

        ''' <summary>
        ''' Walks the line one character at a time, toggling the quote state and splitting on commas
        ''' only outside quotes. A doubled quote becomes one literal quote, even outside quotes. For
        ''' example, a,"b,c",d gives the three fields a, b,c and d. The last field is always added,
        ''' so an empty line yields one empty field and a trailing comma yields a trailing empty
        ''' field.
        ''' </summary>
        Private Function ParseComplexCSVLine(line As String) As String()
            ' Manual parsing for lines with quotes and commas
            Dim fields As New List(Of String)
            Dim currentField As New Text.StringBuilder
            Dim inQuotes As Boolean = False

            For i As Integer = 0 To line.Length - 1
                Dim c As Char = line(i)

                If c = """"c Then
                    ' Handle quote characters
                    ' Check if it's an escaped quote
                    If i < line.Length - 1 AndAlso line(i + 1) = """"c Then
                        currentField.Append(c)
                        ' Advancing i here also skips the second character of the doubled quote,
                        ' so it is not read again as a toggle.
                        i += 1
                    Else
                        ' Toggle quote state
                        inQuotes = Not inQuotes
                    End If

                ElseIf c = ","c AndAlso Not inQuotes Then
                    ' End of field
                    fields.Add(currentField.ToString())
                    currentField.Clear()
                Else
                    ' Add character to current field
                    currentField.Append(c)
                End If
            Next

            ' Add the final field
            fields.Add(currentField.ToString())

            ' Clean up fields (remove surrounding quotes if present)
            For i As Integer = 0 To fields.Count - 1
                Dim field As String = fields(i)
                ' Stripping is needed when escaped quotes sit at both ends of a field. For
                ' example, """x""" builds the field "x" with its literal quotes, which this step
                ' reduces to x.
                If field.Length >= 2 AndAlso
               field.StartsWith("""") AndAlso
               field.EndsWith("""") Then
                    fields(i) = field.Substring(1, field.Length - 2)
                End If
            Next

            Return fields.ToArray()
        End Function

        ''' <summary>
        ''' TextFieldParser is tried first. If it throws, for example on quoting it cannot handle,
        ''' the manual splitter is tried. If both fail, both messages go to the console and a new
        ''' exception is thrown that contains the line and wraps the second error.
        ''' </summary>
        Private Function TryParseCSVLine(line As String) As String()
            Try
                ' First try with the TextFieldParser for most lines
                Using parser As New TextFieldParser(New StringReader(line))
                    parser.TextFieldType = FieldType.Delimited
                    parser.SetDelimiters(",")
                    parser.HasFieldsEnclosedInQuotes = True

                    If parser.EndOfData Then
                        Return New String() {}
                    End If

                    Return parser.ReadFields()
                End Using
            Catch ex As Exception
                ' If that fails, try with our manual parser
                Try
                    Return ParseComplexCSVLine(line)
                Catch ex2 As Exception
                    ' Log the error but continue
                    Console.WriteLine("Primary parsing error: " & ex.Message)
                    Console.WriteLine("Secondary parsing error: " & ex2.Message)
                    Throw New Exception("Failed to parse CSV line using both methods: " & line, ex2)
                End Try
            End Try
        End Function

        ''' <summary>
        ''' The project ID is read from the second header cell. Each row is then read as a key-value
        ''' pair: the first value is the field name and the second is its value. Unknown field names
        ''' are ignored, and "Level Source" is matched but nothing is stored for it.
        ''' </summary>
        Protected Function ExtractProjectInfo(projTable As DingoDataTable) As DingoProjectInfo
            Dim info As New DingoProjectInfo
            If projTable Is Nothing OrElse projTable.Rows.Count = 0 Then Return info

            ' Based on the formal DINGO File: Line 2 has project ID name
            If projTable.Headers.Length >= 2 Then
                info.Id = projTable.Headers(1)
            End If

            ' The rest of the data is in a vertically structured key-value format
            For rowIndex As Integer = 0 To projTable.Rows.Count - 1
                Dim row As Dictionary(Of String, String) = projTable.Rows(rowIndex)

                ' Each row may have different structure
                If row.Count >= 2 Then
                    Dim keys As String() = row.Keys.ToArray()
                    Dim vals As String() = row.Values.ToArray()

                    Dim fieldName As String = vals(0)
                    Dim fieldValue As String = ""

                    If row.Count > 1 Then
                        fieldValue = vals(1)
                    End If

                    ' Map known fields
                    Select Case fieldName
                        Case "Location"
                            info.Location = fieldValue
                        Case "Year"
                            info.Year = fieldValue
                        Case "Remarks"
                            info.Remarks = fieldValue
                        Case "Reference Level"
                            info.Reference = fieldValue
                        Case "Level Source"

                        ' Only the first groundwater row sets the level. The regex takes the first
                        ' unsigned decimal in the text, so "approx 2.5 m" gives 2.5, and "-3.0"
                        ' gives 3.0 because the sign is not matched.
                        Case "Groundwater depth"
                            'set the location groundwater level:
                            If info.GroundWaterLevel Is Nothing Then
                                Dim rx As Double
                                Dim match As Match = Regex.Match(fieldValue, "\d+\.?\d*")
                                If match.Success AndAlso Double.TryParse(match.Value, rx) Then
                                    info.GroundWaterLevel = rx
                                End If
                            End If
                    End Select
                End If
            Next

            ' If no name was found, create one from field IDs
            If String.IsNullOrEmpty(info.Name) AndAlso projTable.FieldIds.Length >= 2 Then
                ' No row sets the name, so it is always built from the first two field IDs, as
                ' long as there are at least two.
                info.Name = projTable.FieldIds(0) & " " & projTable.FieldIds(1)
            End If

            Return info
        End Function

        ''' <summary>
        ''' Looks up each item with FindRow on the "PROJ" column and reads its value from the column
        ''' keyed by an empty string. The groundwater value goes through CDbl, which throws if the
        ''' text is not numeric.
        ''' </summary>
        Private Function ExtractProjectInfoOLD(projTable As DingoDataTable) As DingoProjectInfo
            Dim info As New DingoProjectInfo
            If projTable Is Nothing OrElse projTable.Rows.Count = 0 Then Return info

            ' Try to get project information from various possible keys
            Dim idRow = FindRow(projTable, "PROJ", "ID")
            If idRow IsNot Nothing AndAlso idRow.ContainsKey("") Then
                info.Id = idRow("")
            End If

            Dim nameRow = FindRow(projTable, "PROJ", "Name")
            If nameRow IsNot Nothing AndAlso nameRow.ContainsKey("") Then
                info.Name = nameRow("")
            End If

            Dim locationRow = FindRow(projTable, "PROJ", "Location")
            If locationRow IsNot Nothing AndAlso locationRow.ContainsKey("") Then
                info.Location = locationRow("")
            End If

            Dim YEARRow = FindRow(projTable, "PROJ", "Year")
            If YEARRow IsNot Nothing AndAlso YEARRow.ContainsKey("") Then
                info.Year = YEARRow("")
            End If

            Dim REMARKrow = FindRow(projTable, "PROJ", "Remarks")
            If REMARKrow IsNot Nothing AndAlso REMARKrow.ContainsKey("") Then
                info.Remarks = REMARKrow("")
            End If

            Dim REFERENCErow = FindRow(projTable, "PROJ", "Reference")
            If REFERENCErow IsNot Nothing AndAlso REFERENCErow.ContainsKey("") Then
                info.Reference = REFERENCErow("")
            End If

            Dim GWLrow = FindRow(projTable, "PROJ", "Groundwater depth")
            If GWLrow IsNot Nothing AndAlso GWLrow.ContainsKey("") Then
                info.GroundWaterLevel = CDbl(GWLrow(""))
            End If

            Return info
        End Function

        ''' <summary>
        ''' Returns the first row whose keyField value exactly matches keyValue, comparing
        ''' case-sensitively, or Nothing if no row matches or the table is missing or empty.
        ''' </summary>
        Private Function FindRow(table As DingoDataTable, keyField As String, keyValue As String) As Dictionary(Of String, String)
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return Nothing

            For Each row In table.Rows
                If row.ContainsKey(keyField) AndAlso row(keyField) = keyValue Then
                    Return row
                End If
            Next

            Return Nothing
        End Function

        '=========================================================================
        'PARSING METHODS:
        '=========================================================================
        Protected Function ExtractLocations(locaTable As DingoDataTable) As List(Of DingoLocation)
            ' Maps the LOCA_ columns of each row onto a DingoLocation, copying only the columns
            ' present in that row. Rows without a non-empty LOCA_ID are dropped, since the other
            ' tables refer to locations by that ID.
            Dim locations As New List(Of DingoLocation)
            If locaTable Is Nothing OrElse locaTable.Rows.Count = 0 Then Return locations

            For Each row In locaTable.Rows
                Dim location As New DingoLocation

                If row.ContainsKey("LOCA_ID") Then location.Id = row("LOCA_ID")
                If row.ContainsKey("LOCA_NATE") Then location.Easting = row("LOCA_NATE")
                If row.ContainsKey("LOCA_NATN") Then location.Northing = row("LOCA_NATN")
                If row.ContainsKey("LOCA_GL") Then location.GroundLevel = row("LOCA_GL")
                If row.ContainsKey("LOCA_FDEP") Then location.FinalDepth = row("LOCA_FDEP")
                If row.ContainsKey("LOCA_SOU") Then location.Source = row("LOCA_SOU")
                If row.ContainsKey("LOCA_REM") Then location.Remarks = row("LOCA_REM")

                If location.Id IsNot Nothing AndAlso location.Id <> "" Then
                    locations.Add(location)
                End If
            Next

            Return locations
        End Function

        ''' <summary>
        ''' Top and base depths go through SafeParseDouble, while codes and descriptions are copied
        ''' as text. Rows without a non-empty LOCA_ID are dropped.
        ''' </summary>
        Protected Function ExtractGeology(geolTable As DingoDataTable) As List(Of GeologyLayer)
            Dim geologyLayers As New List(Of GeologyLayer)
            If geolTable Is Nothing OrElse geolTable.Rows.Count = 0 Then Return geologyLayers

            For Each row In geolTable.Rows
                Dim layer As New GeologyLayer

                If row.ContainsKey("LOCA_ID") Then layer.LocationId = row("LOCA_ID")
                If row.ContainsKey("GEOL_TOP") Then layer.TopDepth = SafeParseDouble(row("GEOL_TOP"))
                If row.ContainsKey("GEOL_BASE") Then layer.BaseDepth = SafeParseDouble(row("GEOL_BASE"))
                If row.ContainsKey("GEOL_LEG") Then layer.LegendCode = row("GEOL_LEG")
                If row.ContainsKey("GEOL_GEOL") Then layer.GeologyCode = row("GEOL_GEOL")
                If row.ContainsKey("GEOL_DESC") Then layer.Description = row("GEOL_DESC")

                If layer.LocationId IsNot Nothing AndAlso layer.LocationId <> "" Then
                    geologyLayers.Add(layer)
                End If
            Next

            Return geologyLayers
        End Function

        ''' <summary>
        ''' A row is kept only when it has a non-empty LOCA_ID and a PIEZ_HEAD that Double.TryParse
        ''' accepts with the current culture. A failed parse throws into the empty Catch, which
        ''' drops the row without a message.
        ''' </summary>
        Protected Function ExtractPiezometricHead(ByRef pTable As DingoDataTable) As List(Of DingoPiezometricHead)
            Dim PiezometricHead As New List(Of DingoPiezometricHead)
            If pTable Is Nothing OrElse pTable.Rows.Count = 0 Then Return PiezometricHead

            For Each row In pTable.Rows
                Dim piezHead As New DingoPiezometricHead

                If row.ContainsKey("LOCA_ID") Then piezHead.LocationId = row("LOCA_ID")
                If row.ContainsKey("SAMP_TOP") Then piezHead.TopDepth = SafeParseDouble(row("SAMP_TOP"))
                If row.ContainsKey("SAMP_REF") Then piezHead.SampleRef = row("SAMP_REF")

                Try
                    If row.ContainsKey("PIEZ_HEAD") Then
                        If Double.TryParse(row("PIEZ_HEAD"), piezHead.PiezometricHead) = False Then
                            Throw New Exception
                        End If

                        If piezHead.LocationId IsNot Nothing AndAlso piezHead.LocationId <> "" Then
                            PiezometricHead.Add(piezHead)
                        End If
                    End If
                Catch ex As Exception
                End Try

            Next

            Return PiezometricHead
        End Function

        ''' <summary>
        ''' Maps the PARA_ columns of each row onto a DingoParameter, keyed by geology code. Rows
        ''' without a non-empty GEOL_GEOL are dropped.
        ''' </summary>
        Protected Function ExtractParameters(paraTable As DingoDataTable) As List(Of DingoParameter)
            Dim parameters As New List(Of DingoParameter)
            If paraTable Is Nothing OrElse paraTable.Rows.Count = 0 Then Return parameters

            For Each row In paraTable.Rows
                Dim parameter As New DingoParameter

                If row.ContainsKey("GEOL_GEOL") Then parameter.GeologyCode = row("GEOL_GEOL")
                If row.ContainsKey("GEOL_DESC") Then parameter.GeologyDescription = row("GEOL_DESC")
                If row.ContainsKey("PARA_BU") Then parameter.BulkDensity = row("PARA_BU")
                If row.ContainsKey("PARA_UN") Then parameter.Undrained = row("PARA_UN")
                If row.ContainsKey("PARA_CRI") Then parameter.CriticalState = row("PARA_CRI")
                If row.ContainsKey("PARA_EFF") Then parameter.EffectiveAngle = row("PARA_EFF")
                If row.ContainsKey("PARA_CON") Then parameter.Consolidation = row("PARA_CON")
                If row.ContainsKey("PARA_SPT") Then parameter.SPTValue = row("PARA_SPT")
                If row.ContainsKey("PARA_MC") Then parameter.MoistureContent = row("PARA_MC")
                If row.ContainsKey("PARA_LL") Then parameter.LiquidLimit = row("PARA_LL")
                If row.ContainsKey("PARA_PI") Then parameter.PlasticityIndex = row("PARA_PI")
                If row.ContainsKey("PARA_UNC") Then parameter.UnconfinedCompression = row("PARA_UNC")
                If row.ContainsKey("PARA_REM") Then parameter.Remarks = row("PARA_REM")

                If parameter.GeologyCode IsNot Nothing AndAlso parameter.GeologyCode <> "" Then
                    parameters.Add(parameter)
                End If
            Next

            Return parameters
        End Function

    End Class

End Module
