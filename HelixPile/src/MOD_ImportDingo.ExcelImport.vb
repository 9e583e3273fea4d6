Partial Module MOD_ImportDingo

    Partial Public Class DingoExcelImporter

        ''' <summary>
        ''' Imports a Dingo file from Excel format (.xlsx)
        ''' </summary>
        ''' <param name="filePath">Path to the Excel file</param>
        ''' <returns>The parsed DingoFile object with project data</returns>
        Public Function ImportDingoFileExcel(filePath As String) As DingoFile
            Dim result As New DingoFile()
            Dim tables As New Dictionary(Of String, DingoDataTable)

            ' Use Excel through late-bound COM automation for reading Excel files
            Dim excelApp As Object = Nothing
            Dim workbook As Object = Nothing
            Dim worksheet As Object = Nothing

            Try
                ' Create Excel application instance
                excelApp = CreateObject("Excel.Application")
                ' Hidden and with alerts off so that no dialog can block the automation while the
                ' workbook is read.
                excelApp.Visible = False
                excelApp.DisplayAlerts = False

                ' Open the workbook
                workbook = excelApp.Workbooks.Open(filePath)

                ' Process each worksheet
                For sheetIndex As Integer = 1 To workbook.Worksheets.Count
                    worksheet = workbook.Worksheets(sheetIndex)
                    Call ProcessWorksheet(worksheet, tables)
                Next

                ' Extract project information
                result.ProjectInfo = ExtractProjectInfo(tables.GetValueOrDefault("PROJ", Nothing))

                ' Extract all other data into the DingoFile object
                result.Locations = ExtractLocations(tables.GetValueOrDefault("LOCA", Nothing))
                ' A table absent from the workbook is passed to its extractor as Nothing.
                result.GeologyLayers = ExtractGeology(tables.GetValueOrDefault("GEOL", Nothing))
                result.Piezometric = ExtractPiezometricHead(tables.GetValueOrDefault("PIEZ", Nothing))
                result.Parameters = ExtractParameters(tables.GetValueOrDefault("PARA", Nothing))
                result.SPTResults = ExtractSPTData(tables.GetValueOrDefault("ISPT", Nothing))
                result.CPTPoints = ExtractCPTData(tables.GetValueOrDefault("CPT", Nothing))
                result.AtterbergLimits = ExtractAtterbergLimits(tables.GetValueOrDefault("LLPL", Nothing))
                result.TriaxialTests = ExtractTriaxialTests(tables.GetValueOrDefault("TRIG", Nothing))
                result.Piles = ExtractPiles(tables.GetValueOrDefault("PILE", Nothing))
                result.BoredPileDetails = ExtractBoredDetails(tables.GetValueOrDefault("BORE", Nothing))
                result.DrivenPileDetails = ExtractDrivenDetails(tables.GetValueOrDefault("DRIV", Nothing))
                result.PileTests = ExtractPileTests(tables.GetValueOrDefault("PTST", Nothing))
                result.StaticLoadTests = ExtractStaticLoadTests(tables.GetValueOrDefault("PSLT", Nothing))
                result.CyclicLoadTests = ExtractCyclicLoadTests(tables.GetValueOrDefault("CYCL", Nothing))

            Catch ex As Exception
                ' A failure is written to the console and passed on to the caller; the Finally
                ' block still closes the workbook and Excel.
                Console.WriteLine("Error importing Excel file: " & ex.Message)
                Throw
            Finally
                ' Clean up COM objects
                If worksheet IsNot Nothing Then
                    If System.Runtime.InteropServices.Marshal.IsComObject(worksheet) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(worksheet)
                End If

                If workbook IsNot Nothing Then
                    ' Closed without saving, so no prompt appears and nothing is written back.
                    workbook.Close(False)
                    If System.Runtime.InteropServices.Marshal.IsComObject(workbook) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(workbook)
                End If

                If excelApp IsNot Nothing Then
                    excelApp.Quit()
                    If System.Runtime.InteropServices.Marshal.IsComObject(excelApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(excelApp)
                End If

                ' Forcing collection and pending finalizers releases remaining COM wrappers so the
                ' Excel process can exit after Quit.
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End Try

            Return result
        End Function
        ''' <summary>
        ''' Processes a worksheet and extracts DingoDataTables from it
        ''' </summary>
        ''' <param name="worksheet">The Excel worksheet object</param>
        ''' <param name="tables">Dictionary to store the extracted tables</param>
        ''' <param name="keyRowIndex">The row index containing fieldIDs (1-based, default = 2)</param>
        Private Sub ProcessWorksheet(worksheet As Object, tables As Dictionary(Of String, DingoDataTable), Optional keyRowIndex As Integer = 2)
            ' Get sheet name and used range
            Dim sheetName As String = worksheet.Name
            ' UsedRange may start below or to the right of A1. Every row and column index in the
            ' parsers is relative to its top-left cell, not to sheet row numbers, and Range.Value
            ' gives a 1-based array.
            Dim range As Object = worksheet.UsedRange
            Dim rowCount As Integer = range.Rows.Count
            Dim colCount As Integer = range.Columns.Count

            ' Create data array to work with
            Dim data(rowCount, colCount) As Object

            ' Read all data into array
            Dim rangeValue As Object = range.Value
            If TypeOf rangeValue Is Object(,) Then
                data = DirectCast(rangeValue, Object(,))
            Else
                ' An empty sheet or a single used cell gives Nothing or a scalar, not an array.
                data(1, 1) = rangeValue
            End If

            ' Special handling for PROJ sheet which has a different format
            If sheetName.ToUpper() = "PROJ" Then
                ' The sheet name is compared case-insensitively. A PROJ sheet bypasses marker
                ' detection entirely, so any TABLE rows on it are read as field-value pairs.
                Call ProcessProjSheet(data, rowCount, colCount, tables)
                Return
            End If

            ' Collect all TABLE markers to correctly identify table ranges
            Dim tableMarkers As New List(Of KeyValuePair(Of Integer, String))
            For row As Integer = 1 To rowCount
                ' The marker must be exactly "TABLE" in column 1 (case-sensitive, untrimmed), with
                ' a non-null cell beside it holding the table name, which is trimmed.
                If data(row, 1) IsNot Nothing AndAlso data(row, 1).ToString() = "TABLE" AndAlso data(row, 2) IsNot Nothing Then
                    Dim explicitTableName As String = data(row, 2).ToString().Trim()
                    tableMarkers.Add(New KeyValuePair(Of Integer, String)(row, explicitTableName))
                End If
            Next

            ' Process tables based on TABLE markers
            If tableMarkers.Count > 0 Then
                For i As Integer = 0 To tableMarkers.Count - 1
                    Dim tableStart As Integer = tableMarkers(i).Key
                    Dim tableName As String = tableMarkers(i).Value

                    Dim tableEnd As Integer
                    ' Each table runs up to the row before the next marker; the last runs to the
                    ' end of the used range. Example: markers at rows 1 and 12 give rows 1 to 11
                    ' and 12 to rowCount.
                    If i < tableMarkers.Count - 1 Then
                        tableEnd = tableMarkers(i + 1).Key - 1
                    Else
                        tableEnd = rowCount
                    End If

                    ' Parse this table - keep first two columns (type and field ID) intact
                    Dim table As DingoDataTable = ParseTableFromExcel(data, tableStart, tableEnd, colCount, tableName, keyRowIndex)
                    If table IsNot Nothing Then
                        ' A later table with the same name, on this or any later sheet, replaces
                        ' the earlier one. Here even a table with no rows replaces it, unlike the
                        ' whole-sheet path, which stores only tables that have rows.
                        tables(tableName) = table
                    End If
                Next
            Else
                ' Legacy format - treat entire sheet as one table
                Dim tableStart As Integer = 1
                Dim tableEnd As Integer = rowCount
                Dim detectedName As String = IdentifyTableTypeFromSheetName(sheetName)
                If detectedName = "" Then
                    ' This comparison is case-sensitive, unlike the sheet-name lookup above.
                    If sheetName = "CTST" Then
                        detectedName = "CTST"
                    Else
                        ' Only the first five rows and only the LOCA_, GEOL_, BORE_, PILE_ and
                        ' CPT_ prefixes are searched, case-sensitively. The first match, scanning
                        ' row by row, becomes the header row.
                        For row As Integer = 1 To Math.Min(5, rowCount)
                            For col As Integer = 1 To colCount
                                If data(row, col) IsNot Nothing Then
                                    Dim cellValue As String = data(row, col).ToString()
                                    If cellValue.StartsWith("LOCA_") OrElse cellValue.StartsWith("GEOL_") OrElse
                                       cellValue.StartsWith("BORE_") OrElse cellValue.StartsWith("PILE_") OrElse
                                       cellValue.StartsWith("CPT_") Then
                                        tableStart = row
                                        detectedName = GetTableNameFromHeaderIdentifier(cellValue)
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Exit For above leaves only the column loop; this check ends the row
                            ' loop.
                            If detectedName <> "" Then
                                Exit For
                            End If
                        Next
                    End If
                End If

                If detectedName = "" Then
                    ' Unrecognised sheets are stored under their own name, which the extraction
                    ' step in ImportDingoFileExcel reads only if it equals one of its keys.
                    detectedName = sheetName
                End If

                Dim table As DingoDataTable = ParseWholeSheetAsTable(data, tableStart, tableEnd, colCount, detectedName, keyRowIndex)
                If table IsNot Nothing AndAlso table.Rows.Count > 0 Then
                    tables(detectedName) = table
                End If
            End If
        End Sub
        ''' <summary>
        ''' Parses a table from Excel data array
        ''' </summary>
        ''' <param name="data">The Excel data as 2D array</param>
        ''' <param name="startRow">Starting row index</param>
        ''' <param name="endRow">Ending row index</param>
        ''' <param name="columns">Number of columns</param>
        ''' <param name="tableName">Name of the table</param>
        ''' <param name="keyRowIndex">The row index containing fieldIDs (1-based, default = 2)</param>
        ''' <returns>Parsed DingoDataTable</returns>
        Private Function ParseTableFromExcel(data As Object(,), startRow As Integer, endRow As Integer, columns As Integer, tableName As String, Optional keyRowIndex As Integer = 2) As DingoDataTable
            Dim table As New DingoDataTable()
            table.TableName = tableName

            ' Compute row offsets relative to startRow
            ' startRow is the 'TABLE' row, the header is the next row and the key row is at startRow + keyRowIndex
            ' With the default keyRowIndex the key row is startRow + 2, the units row is startRow + 3
            ' and data starts at startRow + 4

            ' Skip if we don't have enough rows for a minimal table
            ' Need at least: TABLE row, header row, keyRow, unitsRow, and at least one data row
            If endRow - startRow < 3 Then
                Return table
            End If

            Dim headerRowOffset As Integer = 1
            Dim keyRowOffset As Integer = keyRowIndex


            ' Get headers from the specified header row (header is usually one row BEFORE keys)
            Dim headerRowIndex As Integer = startRow + headerRowOffset
            ' The header row is always the row after TABLE, whatever keyRowIndex is; with
            ' keyRowIndex = 1 the keys are read from the header row itself.
            Dim keyRowIndexAbs As Integer = startRow + keyRowOffset

            ' Make sure we have rows to work with
            If keyRowIndexAbs > endRow Then
                Return table
            End If

            ' The row after the keys is always taken as units without any unit check, and data
            ' starts right after it. A table with no units row therefore loses its first data row
            ' into Units.
            Dim unitRowIndex As Integer = keyRowIndexAbs + 1


            ' Get headers from the specified header row
            Dim headers(columns) As String
            Dim keys(columns) As String
            Dim units(columns) As String

            For col As Integer = 1 To columns
                ' Get header from the specified header row (potential naming from Excel sheet - "EN" version)
                headers(col - 1) = If(data(headerRowIndex, col) IsNot Nothing, data(headerRowIndex, col).ToString(), "")

                ' FieldId from the FieldID row (should be standardized)
                keys(col - 1) = If(data(keyRowIndexAbs, col) IsNot Nothing, data(keyRowIndexAbs, col).ToString(), "")

                ' Units from the units row (if it exists in the sheet)
                If unitRowIndex <= endRow Then
                    units(col - 1) = If(data(unitRowIndex, col) IsNot Nothing, data(unitRowIndex, col).ToString(), "")
                Else
                    units(col - 1) = ""
                End If
            Next

            ' Assign to table
            table.Headers = headers
            table.FieldIds = keys
            table.Units = units

            ' Calculate first data row: it's the first row after the units row
            Dim firstDataRow As Integer = unitRowIndex + 1

            ' Process each data row after the units row
            For row As Integer = firstDataRow To endRow
                ' Skip empty rows but check if the row has any data first
                Dim hasData As Boolean = False

                For col As Integer = 1 To columns
                    ' Rows whose cells are all empty or whitespace are skipped; they do not end
                    ' the table.
                    If data(row, col) IsNot Nothing AndAlso data(row, col).ToString().Trim() <> "" Then
                        hasData = True
                        Exit For
                    End If
                Next

                If hasData Then
                    Dim rowData As New Dictionary(Of String, String)
                    ' Add data for each column
                    For col As Integer = 1 To columns
                        If col - 1 < keys.Length AndAlso Not String.IsNullOrEmpty(keys(col - 1)) Then
                            Dim cellValue As String = ""

                            If data(row, col) IsNot Nothing Then
                                cellValue = data(row, col).ToString()
                            End If

                            ' Two columns with the same key collapse into one entry, and the
                            ' rightmost value wins. Values are not trimmed and come from ToString,
                            ' so numbers and dates follow the current culture's format.
                            rowData(keys(col - 1)) = cellValue
                        End If
                    Next

                    ' Only add row if it has data for at least one column
                    If rowData.Count > 0 Then
                        table.Rows.Add(rowData)
                    End If
                End If
            Next

            Return table
        End Function
        ''' <summary>
        ''' Parses an entire worksheet as a table, with flexible detection of key and unit rows
        ''' </summary>
        ''' <param name="data">The Excel data as 2D array</param>
        ''' <param name="headerRow">Header row index (1-based)</param>
        ''' <param name="endRow">Ending row index (1-based)</param>
        ''' <param name="cols">Number of columns</param>
        ''' <param name="tableName">Name of the table</param>
        ''' <param name="keyRowIndex">The row index containing FieldIDs (1-based, default = 2)</param>
        ''' <returns>Parsed DingoDataTable</returns>
        Private Function ParseWholeSheetAsTable(data As Object(,), headerRow As Integer, endRow As Integer, cols As Integer, tableName As String, Optional keyRowIndex As Integer = 2) As DingoDataTable
            Dim table As New DingoDataTable()
            table.TableName = tableName

            ' Row indices (absolute)
            Dim hdrRow As Integer = headerRow            ' Header row (where the table begins)
            ' keyRowIndex is an absolute row of the data array. A header found by its field IDs
            ' (LOCA_, GEOL_, ...) below that row is itself the key row, so a header found at row 4
            ' gives key row 4.
            Dim keyRow As Integer = Math.Max(headerRow, keyRowIndex)          ' Key row

            ' Validate key row index
            If keyRow < 1 Or keyRow > endRow Then
                ' An out-of-range key row falls back to the header row, so headers and keys then
                ' come from the same row.
                keyRow = headerRow
            End If

            ' Extract headers from headerRow
            Dim headers(cols) As String
            For col As Integer = 1 To cols
                If data(hdrRow, col) IsNot Nothing Then
                    headers(col - 1) = data(hdrRow, col).ToString().Trim()
                Else
                    headers(col - 1) = ""
                End If
            Next

            ' Extract keys from keyRow
            Dim keys(cols) As String
            For col As Integer = 1 To cols
                If keyRow <= endRow AndAlso data(keyRow, col) IsNot Nothing Then
                    keys(col - 1) = data(keyRow, col).ToString().Trim()
                    ' Keys without an underscore are qualified with the table name, so "top depth"
                    ' in table GEOL becomes "GEOL_TOP_DEPTH". Keys that already contain an
                    ' underscore are kept unchanged, including their case.
                    If Not keys(col - 1).Contains("_") AndAlso Not String.IsNullOrEmpty(tableName) Then
                        keys(col - 1) = tableName.ToUpper() & "_" & keys(col - 1).ToUpper().Replace(" ", "_")
                    End If
                Else
                    keys(col - 1) = ""
                End If
            Next

            ' Assign to table
            table.Headers = headers
            table.FieldIds = keys

            ' Extract units if present (based on keyRow + 1)
            Dim unitRow As Integer = keyRow + 1
            Dim units(cols) As String
            If unitRow <= endRow Then
                For col As Integer = 1 To cols
                    If data(unitRow, col) IsNot Nothing Then
                        Dim unitValue As String = data(unitRow, col).ToString().Trim()
                        ' Unit-row cells that fail the unit test are stored as blank.
                        If IsUnitValue(unitValue) Then
                            units(col - 1) = unitValue
                        Else
                            units(col - 1) = ""
                        End If
                    Else
                        units(col - 1) = ""
                    End If
                Next
            Else
                For i = 0 To cols - 1
                    units(i) = ""
                Next
            End If
            table.Units = units

            ' Detect whether units were actually present
            Dim unitsDetected As Boolean = False
            For i = 0 To cols - 1
                If units(i) <> "" AndAlso IsUnitValue(units(i)) Then
                    unitsDetected = True
                    Exit For
                End If
            Next

            ' Determine where data starts
            Dim firstDataRow As Integer = Math.Max(headerRow, keyRow) + 1
            ' Units count as present if any single column passes IsUnitValue. Example: header row
            ' 1, key row 2 and "m" in row 3 start data at row 4; without it, row 3 is read as
            ' data.
            If unitsDetected Then
                firstDataRow = unitRow + 1
            End If

            ' Parse data rows
            For row As Integer = firstDataRow To endRow
                Dim hasData As Boolean = False
                For col As Integer = 1 To cols
                    If data(row, col) IsNot Nothing AndAlso data(row, col).ToString().Trim() <> "" Then
                        hasData = True
                        Exit For
                    End If
                Next

                If hasData Then
                    Dim rowData As New Dictionary(Of String, String)
                    For col As Integer = 1 To cols
                        If col - 1 < keys.Length AndAlso Not String.IsNullOrEmpty(keys(col - 1)) Then
                            Dim cellValue As String = ""
                            If data(row, col) IsNot Nothing Then
                                cellValue = data(row, col).ToString()
                            End If
                            rowData(keys(col - 1)) = cellValue
                        End If
                    Next

                    If rowData.Count > 0 Then
                        table.Rows.Add(rowData)
                    End If
                End If
            Next

            Return table
        End Function


        ''' <summary>
        ''' Processes the PROJ sheet which has a specialized format (Field, Value pairs)
        ''' </summary>
        ''' <param name="data">The Excel data as 2D array</param>
        ''' <param name="rows">Number of rows</param>
        ''' <param name="cols">Number of columns</param>
        ''' <param name="tables">Dictionary to store the extracted tables</param>
        Private Sub ProcessProjSheet(data As Object(,), rows As Integer, cols As Integer, tables As Dictionary(Of String, DingoDataTable))
            Dim table As New DingoDataTable()
            table.TableName = "PROJ"

            ' Set up headers and fields for the PROJ table
            table.Headers = {"Field", "Value"}
            table.FieldIds = {"PROJ_FIELD", "PROJ_VALUE"}
            table.Units = {"", ""}

            ' Process each row (each row is a field-value pair)
            For row As Integer = 1 To rows
                ' Column 1 holds the field name and column 2 its value, both trimmed. Rows with a
                ' blank field are skipped. There is no header row, so a "Field" label in row 1 is
                ' stored as a pair, and repeated field names are kept as separate rows.
                If data(row, 1) IsNot Nothing Then
                    Dim rowData As New Dictionary(Of String, String)
                    Dim cellValue As String = data(row, 1).ToString().Trim()
                    Dim cellValue2 As String = ""
                    If data(row, 2) IsNot Nothing Then cellValue2 = data(row, 2).ToString().Trim()

                    If cellValue <> "" Then
                        rowData("PROJ_FIELD") = cellValue
                        rowData("PROJ_VALUE") = cellValue2
                        table.Rows.Add(rowData)
                    End If

                End If
            Next

            ' Add the table to the collection
            If table.Rows.Count > 0 Then
                ' Stored only when at least one pair was found, so an empty PROJ sheet leaves no
                ' PROJ entry.
                tables("PROJ") = table
            End If
        End Sub

        ''' <summary>
        ''' Attempts to identify table type from sheet name
        ''' </summary>
        ''' <param name="sheetName">Name of the worksheet</param>
        ''' <returns>Identified table type or empty string if unknown</returns>
        Private Function IdentifyTableTypeFromSheetName(sheetName As String) As String
            ' Note: PROJ sheet is handled separately, not routed through here
            If sheetName.ToUpper() = "LOCA" OrElse sheetName.ToUpper() = "LOCATIONS" OrElse sheetName.ToUpper() = "BOREHOLES" Then
                Return "LOCA"
            ElseIf sheetName.ToUpper() = "GEOL" OrElse sheetName.ToUpper() = "GEOLOGY" Then
                Return "GEOL"
            ElseIf sheetName.ToUpper() = "ISPT" OrElse sheetName.ToUpper() = "SPT" Then
                Return "ISPT"
            ElseIf sheetName.ToUpper() = "LLPL" OrElse sheetName.ToUpper() = "ATTERBERG" Then
                Return "LLPL"
            ElseIf sheetName.ToUpper() = "TRIG" OrElse sheetName.ToUpper() = "TRIAXIAL" Then
                Return "TRIG"
            ElseIf sheetName.ToUpper() = "PIEZ" OrElse sheetName.ToUpper() = "PIEZOMETER" Then
                Return "PIEZ"
            ElseIf sheetName.ToUpper() = "PILE" OrElse sheetName.ToUpper() = "PILES" Then
                Return "PILE"
            ElseIf sheetName.ToUpper() = "BORE" OrElse sheetName.ToUpper() = "BORED" Then
                Return "BORE"
            ElseIf sheetName.ToUpper() = "DRIV" OrElse sheetName.ToUpper() = "DRIVEN" Then
                Return "DRIV"
            ElseIf sheetName.ToUpper() = "PTST" OrElse sheetName.ToUpper() = "PILETEST" Then
                Return "PTST"
            ElseIf sheetName.ToUpper() = "PSLT" OrElse sheetName.ToUpper() = "STATICTEST" Then
                Return "PSLT"
            ElseIf sheetName.ToUpper() = "CYCL" OrElse sheetName.ToUpper() = "CYCLICTEST" Then
                Return "CYCL"
            ElseIf sheetName.ToUpper() = "CPT" Then
                Return "CPT"
            ElseIf sheetName.ToUpper() = "PARA" OrElse sheetName.ToUpper() = "PARAMETERS" Then
                Return "PARA"
            End If

            ' Unable to identify by name alone
            Return ""
        End Function

        ''' <summary>
        ''' Gets table name from header identifier
        ''' </summary>
        ''' <param name="headerValue">Value from header cell</param>
        ''' <returns>Table name or empty string if unknown</returns>
        Private Function GetTableNameFromHeaderIdentifier(headerValue As String) As String
            ' Prefixes are case-sensitive and none is a prefix of another, so the order of the
            ' checks does not matter.
            If headerValue.StartsWith("LOCA_") Then Return "LOCA"
            If headerValue.StartsWith("GEOL_") Then Return "GEOL"
            If headerValue.StartsWith("ISPT_") Then Return "ISPT"
            If headerValue.StartsWith("LLPL_") Then Return "LLPL"
            If headerValue.StartsWith("TRIG_") Then Return "TRIG"
            If headerValue.StartsWith("PIEZ_") Then Return "PIEZ"
            If headerValue.StartsWith("PILE_") Then Return "PILE"
            If headerValue.StartsWith("BORE_") Then Return "BORE"
            If headerValue.StartsWith("DRIV_") Then Return "DRIV"
            If headerValue.StartsWith("PTST_") Then Return "PTST"
            If headerValue.StartsWith("PSLT_") Then Return "PSLT"
            If headerValue.StartsWith("CYCL_") Then Return "CYCL"
            If headerValue.StartsWith("CPT_") Then Return "CPT"
            If headerValue.StartsWith("PARA_") Then Return "PARA"
            Return ""
        End Function

        ''' <summary>
        ''' Checks if a value appears to be a unit value (like m, kN, kPa, etc.)
        ''' </summary>
        ''' <param name="value">Value to check</param>
        ''' <returns>True if the value appears to be a unit</returns>
        Private Function IsUnitValue(value As String) As Boolean
            ' Check if the value contains any common unit
            If String.IsNullOrEmpty(value) Then
                Return False
            End If

            ' Common unit symbols and abbreviations
            ' This list needs to be potentially controlled with master unit file / dictionary 
            Dim commonUnits As String() = {
                "m", "mm", "cm", "km", "ft", "in",
                "kPa", "MPa", "Pa", "psi", "psf",
                "kg", "g", "kN", "N", "lb", "ton",
                "°", "deg", "rad",
                "%",
                "s", "min", "hr", "day"
            }

            For Each unit In commonUnits
                ' Matching is case-sensitive and a unit must not be part of a longer word, so
                ' "kN/m2" returns True while "Notes", "Name" and "12.5" return False.
                If System.Text.RegularExpressions.Regex.IsMatch(value, "(?<!\p{L})" & System.Text.RegularExpressions.Regex.Escape(unit) & "(?!\p{L})") Then
                    Return True
                End If
            Next

            ' If it doesn't match common units, don't assume it's a unit
            Return False
        End Function

        ''' <summary>
        ''' Parses a table from Excel data array
        ''' </summary>
        ''' <param name="data">The Excel data as 2D array</param>
        ''' <param name="startRow">Starting row index</param>
        ''' <param name="endRow">Ending row index</param>
        ''' <param name="columns">Number of columns</param>
        ''' <param name="tableName">Name of the table</param>
        ''' <returns>Parsed DingoDataTable</returns>
        Private Function ParseTableFromExcel(data As Object(,), startRow As Integer, endRow As Integer, columns As Integer, tableName As String) As DingoDataTable
            ' Fixed layout: header at startRow + 1, keys at + 2, units at + 3, data from + 4.
            ' Five-argument calls bind here rather than to the overload with the optional
            ' keyRowIndex, because Visual Basic prefers the candidate that needs no optional
            ' argument.
            Dim table As New DingoDataTable()
            table.TableName = tableName

            ' Skip if we don't have enough rows for a minimal table
            ' Need at least: TABLE row, header row, keyRow, unitsRow, and at least one data row
            If endRow - startRow < 3 Then
                Return table
            End If

            ' Get headers, fields, and units from appropriate rows
            Dim headers(columns) As String
            Dim fieldIds(columns) As String
            Dim units(columns) As String

            For col As Integer = 1 To columns
                headers(col - 1) = If(data(startRow + 1, col) IsNot Nothing, data(startRow + 1, col).ToString(), "")
                fieldIds(col - 1) = If(data(startRow + 2, col) IsNot Nothing, data(startRow + 2, col).ToString(), "")
                units(col - 1) = If(data(startRow + 3, col) IsNot Nothing, data(startRow + 3, col).ToString(), "")
            Next

            table.Headers = headers
            table.FieldIds = fieldIds
            table.Units = units

            ' Process each data row
            For row As Integer = startRow + 4 To endRow
                ' A row is kept only when its first cell is non-null, even if other columns hold
                ' data. A whitespace first cell still counts, unlike the other overload, which
                ' checks every column for non-blank text.
                If data(row, 1) IsNot Nothing Then
                    Dim rowData As New Dictionary(Of String, String)

                    For col As Integer = 1 To columns
                        If col - 1 < fieldIds.Length AndAlso Not String.IsNullOrEmpty(fieldIds(col - 1)) Then
                            Dim cellValue As String = ""
                            If data(row, col) IsNot Nothing Then
                                cellValue = data(row, col).ToString()
                            End If
                            rowData(fieldIds(col - 1)) = cellValue
                        End If
                    Next

                    If rowData.Count > 0 Then
                        table.Rows.Add(rowData)
                    End If
                End If
            Next

            Return table
        End Function
    End Class

End Module
