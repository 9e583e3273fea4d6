' Reads every top-level .json file in a directory, flattens each one through
' DaldaDexDataFlattener.FlattenDaldaDexJSON into named DataTables, and appends their rows into one
' set of consolidated tables. Each appended row is tagged with its source file name in a
' FileSource column. The consolidated tables are then joined on CaseID and FileSource, either per
' pile or per load-displacement point, into a single feature table chosen by a task name.
' ProcessDirectoryToSingleFile runs this whole chain and writes the result as CSV. Every method is
' Shared and each call to ProcessMultipleJSONFiles builds fresh tables, so no state carries over
' between runs. Missing or unparsable numbers pass through SafeDouble as NaN and are then either
' skipped or left empty in the output.
Imports System.IO

Public Class BatchDaldaDexProcessor

    ''' <summary>
    ''' Builds the consolidated tables for one directory. If reading, flattening or merging a file
    ''' throws, the error is written to the console, the file is counted as an error and the loop
    ''' moves on to the next file. Only failures outside the per-file loop end the call, such as
    ''' Directory.GetFiles being given a directory that does not exist. With no JSON files at all,
    ''' the returned dictionary still holds all ten tables, empty.
    ''' </summary>
    Public Shared Function ProcessMultipleJSONFiles(ByVal jsonDirectory As String) As Dictionary(Of String, DataTable)
        Try
            '1) create empty data tables
            Dim consolidatedTables As New Dictionary(Of String, DataTable)

            ' Create empty tables using the same schema from DaldaDexDataFlattener
            consolidatedTables.Add("Projects", CreateProjectsTable())
            ' The dictionary keys must equal the table names FlattenDaldaDexJSON returns, because
            ' the merge below matches on key. The dataset builders also look tables up by these
            ' exact keys.
            consolidatedTables.Add("DesignSections", CreateDesignSectionsTable())
            consolidatedTables.Add("Piles", CreatePilesTable())
            consolidatedTables.Add("SoilLayers", CreateSoilLayersTable())
            consolidatedTables.Add("Stages", CreateStagesTable())
            consolidatedTables.Add("LoadTests", CreateLoadTestsTable())
            consolidatedTables.Add("LoadDisplacementCurves", CreateLoadDisplacementTable())
            consolidatedTables.Add("SettlementResults", CreateSettlementTable())
            consolidatedTables.Add("AnalysisResults", CreateAnalysisResultsTable())
            ' FittedSoilLayers gets its own table instance built from the soil-layer schema, so
            ' its rows never mix with SoilLayers. The dataset builders in this class read only the
            ' SoilLayers table.
            consolidatedTables.Add("FittedSoilLayers", CreateSoilLayersTable())

            ' Get all JSON files
            Dim jsonFiles() As String = Directory.GetFiles(jsonDirectory, "*.json", SearchOption.TopDirectoryOnly)

            Console.WriteLine($"Found {jsonFiles.Length} JSON files to process...")

            ' These counters feed only the console summary. The caller receives no count of failed
            ' files.
            Dim successCount As Integer = 0
            Dim errorCount As Integer = 0

            For Each jsonFile In jsonFiles
                Try
                    Console.WriteLine($"Processing: {Path.GetFileName(jsonFile)}")

                    ' Each file is read whole into memory and flattened on its own, so one file's
                    ' tables are complete before any of their rows reach the consolidated set.
                    Dim jsonContent As String = File.ReadAllText(jsonFile)
                    Dim fileTables As Dictionary(Of String, DataTable) =
                        DaldaDexDataFlattener.FlattenDaldaDexJSON(jsonContent)

                    ' The file name without extension becomes the FileSource tag on every merged
                    ' row. The builders join on it together with CaseID, so equal CaseIDs from
                    ' different files stay apart. Example: rows from Site7.json are tagged Site7.
                    Dim fileNameWithoutExt As String = Path.GetFileNameWithoutExtension(jsonFile)

                    '2) looping over files and loading into the RAM
                    ' Merge data from this file into the consolidated tables
                    For Each tablePair In fileTables
                        ' A table that the flattener returns under a key not present in the
                        ' consolidated dictionary is dropped without notice.
                        If consolidatedTables.ContainsKey(tablePair.Key) Then
                            MergeDataTables(consolidatedTables(tablePair.Key), tablePair.Value, fileNameWithoutExt)
                        End If
                    Next

                    ' Reached only when every table of the file merged. If a merge throws part way
                    ' through, rows already added from this file's earlier tables stay in the
                    ' consolidated tables, even though the file is counted as an error.
                    successCount += 1

                Catch ex As Exception
                    Console.WriteLine($"Error processing {Path.GetFileName(jsonFile)}: {ex.Message}")
                    errorCount += 1
                End Try
            Next

            Console.WriteLine($"Processing complete: {successCount} successful, {errorCount} errors")

            ' Print summary of consolidated data
            For Each tablePair In consolidatedTables
                ' Counts are totals across all files, one line per consolidated table.
                Console.WriteLine($"- {tablePair.Key}: {tablePair.Value.Rows.Count} total rows")
            Next

            Return consolidatedTables

        Catch ex As Exception
            ' Only the message of the original exception is kept. Its type and stack trace are not
            ' attached as an inner exception.
            Throw New Exception($"Error processing JSON files: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Appends every row of sourceTable to destinationTable, tagged with fileId. Columns are
    ''' matched by name only: a source column absent from the destination is ignored, and a
    ''' destination column absent from the source stays DBNull in the new row. Each value is
    ''' converted to the destination column's type on assignment. A value that cannot be converted
    ''' throws and stops the remaining rows of this table, while rows added before it are kept.
    ''' </summary>
    Private Shared Sub MergeDataTables(ByVal destinationTable As DataTable,
                                     ByVal sourceTable As DataTable, ByVal fileId As String)
        ' Add a file source column if it doesn't exist
        If Not destinationTable.Columns.Contains("FileSource") Then
            ' FileSource is added on the first merge into a table, so a consolidated table that
            ' never receives a merge has no FileSource column.
            destinationTable.Columns.Add("FileSource", GetType(String))
        End If

        ' Copy all rows from source to destination with file identifier
        For Each sourceRow As DataRow In sourceTable.Rows
            Dim newRow As DataRow = destinationTable.NewRow()

            ' Copy all matching columns
            For Each sourceColumn As DataColumn In sourceTable.Columns
                If destinationTable.Columns.Contains(sourceColumn.ColumnName) Then
                    newRow(sourceColumn.ColumnName) = sourceRow(sourceColumn.ColumnName)
                End If
            Next


            ' Add file identifier
            newRow("FileSource") = fileId

            destinationTable.Rows.Add(newRow)
        Next
    End Sub


    ''' <summary>
    ''' Picks the feature-table builder by task name, compared after ToLower, so CAPACITY_PREDICTION
    ''' also matches. Any other name throws ArgumentException, and a Nothing name fails at ToLower.
    ''' Each builder looks its tables up by key and throws KeyNotFoundException if one is missing.
    ''' The dictionary returned by ProcessMultipleJSONFiles holds all of them.
    ''' </summary>
    Public Shared Function CreateConsolidatedMLDataset(ByVal consolidatedTables As Dictionary(Of String, DataTable),
                                                     ByVal targetTask As String) As DataTable

        Select Case targetTask.ToLower()
            Case "capacity_prediction"
                Return CreateCapacityMLDataset(consolidatedTables)
            Case "load_displacement_modeling"
                Return CreateLoadDisplacementMLDataset(consolidatedTables)
            Case "complete_dataset"
                Return CreateCompleteMLDataset(consolidatedTables)
            Case Else
                Throw New ArgumentException($"Unknown target task: {targetTask}")
        End Select
    End Function


    ''' <summary>
    ''' Produces one row per pile, in Piles row order. Each row joins the stage, original soil
    ''' layers, load test, settlement and analysis rows that share the pile's CaseID and FileSource.
    ''' Where several rows match, only the first one returned by DataTable.Select is used. Any
    ''' column that no matching row fills stays DBNull.
    ''' </summary>
    Private Shared Function CreateCompleteMLDataset(ByVal tables As Dictionary(Of String, DataTable)) As DataTable
        Dim result As New DataTable("CompleteMLDataset")

        ' Add columns for complete ML dataset
        result.Columns.Add("FileSource", GetType(String))
        result.Columns.Add("CaseID", GetType(String))
        result.Columns.Add("PileName", GetType(String))

        ' Pile properties
        result.Columns.Add("DesignSectionIndex", GetType(Integer))
        result.Columns.Add("PileLength", GetType(Double))
        result.Columns.Add("InstallationMethod", GetType(String))
        result.Columns.Add("GeneralType", GetType(Integer))
        result.Columns.Add("CoordinateZ", GetType(Double))
        result.Columns.Add("IncludeShaftFriction", GetType(Boolean))
        result.Columns.Add("IsGrouted", GetType(Boolean))

        ' Stage information
        result.Columns.Add("GroundElevation", GetType(Double))
        result.Columns.Add("GroundwaterDepth", GetType(Double))

        ' Soil properties (aggregated across layers)
        result.Columns.Add("LayerCount", GetType(Integer))
        result.Columns.Add("AvgFrictionAngle", GetType(Double))
        result.Columns.Add("MinFrictionAngle", GetType(Double))
        result.Columns.Add("MaxFrictionAngle", GetType(Double))
        result.Columns.Add("AvgCohesion", GetType(Double))
        result.Columns.Add("MinCohesion", GetType(Double))
        result.Columns.Add("MaxCohesion", GetType(Double))
        result.Columns.Add("AvgUnitWeight", GetType(Double))
        result.Columns.Add("AvgYoungsModulus", GetType(Double))
        result.Columns.Add("MinYoungsModulus", GetType(Double))
        result.Columns.Add("MaxYoungsModulus", GetType(Double))
        result.Columns.Add("AvgUndrainedStrength", GetType(Double))

        ' Length-weighted soil properties
        result.Columns.Add("WeightedFrictionAngle", GetType(Double))
        result.Columns.Add("WeightedCohesion", GetType(Double))
        result.Columns.Add("WeightedYoungsModulus", GetType(Double))

        ' Load test information
        result.Columns.Add("HasLoadTest", GetType(Boolean))
        result.Columns.Add("LoadTestType", GetType(String))
        result.Columns.Add("MeasuredMaxLoad", GetType(Double))
        result.Columns.Add("MeasuredMaxDisplacement", GetType(Double))
        result.Columns.Add("MeasuredInitialStiffness", GetType(Double))
        result.Columns.Add("FitnessRatioInitial", GetType(Double)) ' Before fitting
        result.Columns.Add("FitnessRatioFitted", GetType(Double)) ' After fitting

        ' Settlement information
        result.Columns.Add("SettlementMaxLoad", GetType(Double))
        result.Columns.Add("SettlementAt025Inch", GetType(Double))
        result.Columns.Add("SettlementAt05Inch", GetType(Double))
        result.Columns.Add("SettlementAt1Inch", GetType(Double))

        ' Capacity information
        result.Columns.Add("DesignCompressionCapacity", GetType(Double))
        result.Columns.Add("DesignTensionCapacity", GetType(Double))
        result.Columns.Add("UtilizationCompression", GetType(Double))
        result.Columns.Add("UtilizationTension", GetType(Double))
        result.Columns.Add("LoadTestToDesignRatio", GetType(Double))

        ' Statistical measures of soil variability (important for uncertainty)
        result.Columns.Add("SoilStrengthVariability", GetType(Double)) ' Coefficient of variation
        result.Columns.Add("ModulusVariability", GetType(Double)) ' Coefficient of variation

        Dim pilesTable As DataTable = tables("Piles")
        Dim soilLayersTable As DataTable = tables("SoilLayers")
        Dim stagesTable As DataTable = tables("Stages")
        Dim loadTestsTable As DataTable = tables("LoadTests")
        Dim settlementTable As DataTable = tables("SettlementResults")
        Dim analysisTable As DataTable = tables("AnalysisResults")

        ' Join data across all tables
        For Each pileRow As DataRow In pilesTable.Rows
            Dim newRow As DataRow = result.NewRow()
            Dim caseId As String = pileRow("CaseID").ToString()
            Dim fileSource As String = pileRow("FileSource").ToString()

            ' Basic info
            newRow("FileSource") = fileSource
            newRow("CaseID") = caseId
            newRow("PileName") = pileRow("PileName")

            ' Pile properties
            newRow("DesignSectionIndex") = pileRow("DesignSectionIndex")
            ' Free length plus fixed length, computed through SafeAdd so a missing part counts as
            ' zero. Example: LengthFree 2 with LengthFixed DBNull gives 2. Both missing gives 0,
            ' which cannot be told apart from a zero-length pile.
            newRow("PileLength") = SafeAdd(pileRow("LengthFree"), pileRow("LengthFixed"))
            newRow("InstallationMethod") = pileRow("InstallationMethod")
            newRow("GeneralType") = pileRow("GeneralType")
            newRow("CoordinateZ") = pileRow("CoordinateZ")
            newRow("IncludeShaftFriction") = pileRow("IncludeShaftFriction")
            newRow("IsGrouted") = pileRow("IsGrouted")

            ' Stage info
            Dim stageRows() As DataRow = stagesTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            ' EscapeFilterValue doubles any quote inside the key values so the filter string stays
            ' valid; a CaseID of A'1 is written as 'A''1'. Only the first matching stage supplies
            ' values.
            If stageRows.Length > 0 Then
                newRow("GroundElevation") = stageRows(0)("GroundElevation")
                Dim groundElev As Double = SafeDouble(stageRows(0)("GroundElevation"))
                Dim gwElev As Double = SafeDouble(stageRows(0)("GroundwaterElevation"))
                ' Depth is ground elevation minus groundwater elevation; for example, 10.0 and 7.5
                ' give 2.5. A missing groundwater elevation gives 0. A missing ground elevation
                ' with a groundwater elevation present gives NaN.
                newRow("GroundwaterDepth") = If(Double.IsNaN(gwElev), 0, groundElev - gwElev)
            End If

            ' Soil properties (original layers only)
            Dim soilRows() As DataRow = soilLayersTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND LayerType = 'Original' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            ' Only rows with LayerType 'Original' are aggregated. Each property is reduced on its
            ' own after dropping the values SafeDouble turns into NaN, so the averages may rest on
            ' different subsets of layers. A property with no usable value leaves its columns
            ' DBNull.
            If soilRows.Length > 0 Then
                ' Calculate aggregated soil properties
                Dim frictionAngles() As Double = soilRows.Select(Function(r) SafeDouble(r("FrictionAngle"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim cohesions() As Double = soilRows.Select(Function(r) SafeDouble(r("Cohesion"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim youngsModuli() As Double = soilRows.Select(Function(r) SafeDouble(r("YoungsModulus"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim undrainedStrengths() As Double = soilRows.Select(Function(r) SafeDouble(r("UndrainedShearStrength"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()

                ' Counts all matching layers, including layers whose properties are all missing.
                newRow("LayerCount") = soilRows.Length

                If frictionAngles.Length > 0 Then
                    newRow("AvgFrictionAngle") = frictionAngles.Average()
                    newRow("MinFrictionAngle") = frictionAngles.Min()
                    newRow("MaxFrictionAngle") = frictionAngles.Max()
                    ' Variability is the StandardDeviation extension result divided by the mean. A
                    ' mean of zero or below yields 0 instead of a division.
                    newRow("SoilStrengthVariability") = If(frictionAngles.Average() > 0, frictionAngles.StandardDeviation() / frictionAngles.Average(), 0)
                End If

                If cohesions.Length > 0 Then
                    newRow("AvgCohesion") = cohesions.Average()
                    newRow("MinCohesion") = cohesions.Min()
                    newRow("MaxCohesion") = cohesions.Max()
                End If

                If youngsModuli.Length > 0 Then
                    newRow("AvgYoungsModulus") = youngsModuli.Average()
                    newRow("MinYoungsModulus") = youngsModuli.Min()
                    newRow("MaxYoungsModulus") = youngsModuli.Max()
                    newRow("ModulusVariability") = If(youngsModuli.Average() > 0, youngsModuli.StandardDeviation() / youngsModuli.Average(), 0)
                End If

                If undrainedStrengths.Length > 0 Then
                    newRow("AvgUndrainedStrength") = undrainedStrengths.Average()
                End If
            End If

            ' Load test data
            Dim loadTestRows() As DataRow = loadTestsTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            If loadTestRows.Length > 0 Then
                ' The first matching load test supplies every measured value. HasLoadTest is set
                ' to True or False in every case, so it is never DBNull.
                newRow("HasLoadTest") = True
                newRow("LoadTestType") = loadTestRows(0)("TestTypeCode")
                newRow("MeasuredMaxLoad") = loadTestRows(0)("MaxLoad")
                newRow("MeasuredMaxDisplacement") = loadTestRows(0)("MaxDisplacement")
                newRow("MeasuredInitialStiffness") = loadTestRows(0)("InitialStiffness")
                newRow("FitnessRatioInitial") = loadTestRows(0)("FitnessRatioInitial")
                newRow("FitnessRatioFitted") = loadTestRows(0)("FitnessRatioFitted")
            Else
                newRow("HasLoadTest") = False
            End If

            ' Settlement data
            Dim settlementRows() As DataRow = settlementTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            If settlementRows.Length > 0 Then
                ' Values come from the first row Select returns for the case and file, whichever
                ' Source that row has.
                newRow("SettlementMaxLoad") = settlementRows(0)("MaxLoad")
                newRow("SettlementAt025Inch") = settlementRows(0)("LoadAt025Inch")
                newRow("SettlementAt05Inch") = settlementRows(0)("LoadAt05Inch")
                newRow("SettlementAt1Inch") = settlementRows(0)("LoadAt1Inch")
            End If

            ' Analysis data
            Dim analysisRows() As DataRow = analysisTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            If analysisRows.Length > 0 Then
                Dim designCap As Double = SafeDouble(analysisRows(0)("DesignCompressionCapacity"))
                ' MeasuredMaxLoad was filled by the load-test block above, so that block must run
                ' first. With no load test the cell is DBNull, SafeDouble returns NaN, and
                ' LoadTestToDesignRatio is left empty.
                Dim measuredCap As Double = SafeDouble(newRow("MeasuredMaxLoad"))

                newRow("DesignCompressionCapacity") = designCap
                newRow("DesignTensionCapacity") = analysisRows(0)("DesignTensionCapacity")
                newRow("UtilizationCompression") = analysisRows(0)("UtilizationCompression")
                newRow("UtilizationTension") = analysisRows(0)("UtilizationTension")

                ' The ratio is written only for a positive design capacity and a measured load
                ' that parsed. Example: measured 900 and design 600 give 1.5. A design capacity of
                ' 0 leaves the column DBNull.
                If Not Double.IsNaN(designCap) And designCap > 0 And Not Double.IsNaN(measuredCap) Then
                    newRow("LoadTestToDesignRatio") = measuredCap / designCap
                End If
            End If

            result.Rows.Add(newRow)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Performs the same per-pile join on CaseID and FileSource as the complete dataset, reduced to
    ''' capacity features. It reads no settlement or load-displacement data.
    ''' </summary>
    Private Shared Function CreateCapacityMLDataset(ByVal tables As Dictionary(Of String, DataTable)) As DataTable
        Dim result As New DataTable("CapacityMLDataset")

        ' Add columns for capacity prediction dataset
        result.Columns.Add("FileSource", GetType(String))
        result.Columns.Add("CaseID", GetType(String))
        result.Columns.Add("PileName", GetType(String))

        ' Pile properties
        result.Columns.Add("PileLength", GetType(Double))
        result.Columns.Add("PileDiameter", GetType(Double))
        result.Columns.Add("InstallationMethod", GetType(String))
        result.Columns.Add("InstallationMethodCode", GetType(Integer))
        result.Columns.Add("IsGrouted", GetType(Boolean))
        result.Columns.Add("IncludeShaftFriction", GetType(Boolean))
        result.Columns.Add("GroundwaterDepth", GetType(Double))

        ' Soil properties (aggregated)
        result.Columns.Add("TotalSoilLayers", GetType(Integer))
        result.Columns.Add("WeightedFrictionAngle", GetType(Double))
        result.Columns.Add("WeightedCohesion", GetType(Double))
        result.Columns.Add("WeightedUndrainedStrength", GetType(Double))
        result.Columns.Add("WeightedUnitWeight", GetType(Double))
        result.Columns.Add("AvgYoungsModulus", GetType(Double))
        result.Columns.Add("MinFrictionAngle", GetType(Double))
        result.Columns.Add("MaxFrictionAngle", GetType(Double))
        result.Columns.Add("SoilVariability", GetType(Double))

        ' Bearing layer properties
        result.Columns.Add("BearingLayerFrictionAngle", GetType(Double))
        result.Columns.Add("BearingLayerCohesion", GetType(Double))
        result.Columns.Add("BearingLayerType", GetType(Integer))

        ' Target variables
        result.Columns.Add("HasLoadTest", GetType(Boolean))
        result.Columns.Add("MeasuredCapacity", GetType(Double))
        result.Columns.Add("LoadTestType", GetType(String))
        result.Columns.Add("DesignCompressionCapacity", GetType(Double))
        result.Columns.Add("DesignTensionCapacity", GetType(Double))
        result.Columns.Add("MeasuredToDesignRatio", GetType(Double))

        Dim pilesTable As DataTable = tables("Piles")
        Dim soilLayersTable As DataTable = tables("SoilLayers")
        Dim stagesTable As DataTable = tables("Stages")
        Dim loadTestsTable As DataTable = tables("LoadTests")
        Dim analysisTable As DataTable = tables("AnalysisResults")

        ' Join data from multiple tables (joined by CaseID and FileSource)
        For Each pileRow As DataRow In pilesTable.Rows
            Dim newRow As DataRow = result.NewRow()
            Dim caseId As String = pileRow("CaseID").ToString()
            Dim fileSource As String = pileRow("FileSource").ToString()

            ' Copy basic pile data
            newRow("FileSource") = fileSource
            newRow("CaseID") = caseId
            newRow("PileName") = pileRow("PileName")
            newRow("PileLength") = SafeAdd(pileRow("LengthFree"), pileRow("LengthFixed"))
            newRow("PileDiameter") = 0.5 ' Assuming default diameter if not in data
            newRow("InstallationMethod") = pileRow("InstallationMethod")
            ' EncodeInstallationMethod turns the method text into the integer column. A DBNull
            ' method reaches it as an empty string through ToString.
            newRow("InstallationMethodCode") = MOD_Helical.EncodeInstallationMethod(pileRow("InstallationMethod").ToString())
            newRow("IsGrouted") = pileRow("IsGrouted")
            newRow("IncludeShaftFriction") = pileRow("IncludeShaftFriction")

            ' Get groundwater depth from stages
            Dim stageRows() As DataRow = stagesTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            If stageRows.Length > 0 Then
                Dim groundElev As Double = SafeDouble(stageRows(0)("GroundElevation"))
                Dim gwElev As Double = SafeDouble(stageRows(0)("GroundwaterElevation"))
                newRow("GroundwaterDepth") = If(Double.IsNaN(gwElev), 0, groundElev - gwElev)
            End If

            ' Calculate soil property aggregates from original layers only
            Dim soilRows() As DataRow = soilLayersTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND LayerType = 'Original' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            If soilRows.Length > 0 Then
                ' Counts matching original layers, including those with no usable values.
                newRow("TotalSoilLayers") = soilRows.Length

                ' Calculate weighted average soil properties
                Dim frictionAngles() As Double = soilRows.Select(Function(r) SafeDouble(r("FrictionAngle"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim cohesions() As Double = soilRows.Select(Function(r) SafeDouble(r("Cohesion"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim undrainedStrengths() As Double = soilRows.Select(Function(r) SafeDouble(r("UndrainedShearStrength"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim unitWeights() As Double = soilRows.Select(Function(r) SafeDouble(r("UnitWeightTotal"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim youngsModuli() As Double = soilRows.Select(Function(r) SafeDouble(r("YoungsModulus"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()

                If frictionAngles.Length > 0 Then
                    ' Each Weighted column receives the mean of the layer values that parsed, with
                    ' every layer counting once.
                    newRow("WeightedFrictionAngle") = frictionAngles.Average()
                    newRow("MinFrictionAngle") = frictionAngles.Min()
                    newRow("MaxFrictionAngle") = frictionAngles.Max()
                    newRow("SoilVariability") = If(frictionAngles.Average() > 0, frictionAngles.StandardDeviation() / frictionAngles.Average(), 0)
                End If

                If cohesions.Length > 0 Then
                    newRow("WeightedCohesion") = cohesions.Average()
                End If

                If undrainedStrengths.Length > 0 Then
                    newRow("WeightedUndrainedStrength") = undrainedStrengths.Average()
                End If

                If unitWeights.Length > 0 Then
                    newRow("WeightedUnitWeight") = unitWeights.Average()
                End If

                If youngsModuli.Length > 0 Then
                    newRow("AvgYoungsModulus") = youngsModuli.Average()
                End If

                ' Get bearing layer properties (deepest layer)
                Dim bearingLayer As DataRow = soilRows.OrderBy(Function(r) Double.IsNaN(SafeDouble(r("TopElevation")))).ThenBy(Function(r) SafeDouble(r("TopElevation"))).FirstOrDefault()
                ' Layers are sorted by TopElevation ascending and the first is taken, so the
                ' lowest top elevation counts as deepest. A missing or unparsable TopElevation
                ' becomes NaN, and such layers are placed after all others, so one is chosen only
                ' when no layer has a top elevation. Values are copied raw and may be DBNull.
                If bearingLayer IsNot Nothing Then
                    newRow("BearingLayerFrictionAngle") = bearingLayer("FrictionAngle")
                    newRow("BearingLayerCohesion") = bearingLayer("Cohesion")
                    newRow("BearingLayerType") = bearingLayer("SoilType")
                End If
            End If

            ' Check for load test data
            Dim loadTestRows() As DataRow = loadTestsTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            If loadTestRows.Length > 0 Then
                newRow("HasLoadTest") = True
                ' MeasuredCapacity is the first matching test's MaxLoad. The analysis block below
                ' reads it back for the ratio, so this block must come first.
                newRow("MeasuredCapacity") = loadTestRows(0)("MaxLoad")
                newRow("LoadTestType") = loadTestRows(0)("TestTypeCode")
            Else
                newRow("HasLoadTest") = False
            End If

            ' Get analysis results
            Dim analysisRows() As DataRow = analysisTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            If analysisRows.Length > 0 Then
                Dim designCap As Double = SafeDouble(analysisRows(0)("DesignCompressionCapacity"))
                Dim measuredCap As Double = SafeDouble(newRow("MeasuredCapacity"))

                newRow("DesignCompressionCapacity") = designCap
                newRow("DesignTensionCapacity") = analysisRows(0)("DesignTensionCapacity")

                If Not Double.IsNaN(designCap) And designCap > 0 And Not Double.IsNaN(measuredCap) Then
                    ' Example: MeasuredCapacity 1200 with design capacity 800 gives 1.5. A missing
                    ' load test or a non-positive design capacity leaves the column DBNull.
                    newRow("MeasuredToDesignRatio") = measuredCap / designCap
                End If
            End If

            result.Rows.Add(newRow)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Produces one row per point of LoadDisplacementCurves, not one per pile, so a pile with
    ''' several curves or stages appears many times. Each row carries the pile properties and
    ''' averaged original soil properties of its case, plus the point's load and displacement. It
    ''' also carries the maximum load and test type of the load test in the same stage, and the
    ''' increments from the previous point of the same curve.
    ''' </summary>
    Private Shared Function CreateLoadDisplacementMLDataset(ByVal tables As Dictionary(Of String, DataTable)) As DataTable
        Dim result As New DataTable("LoadDisplacementMLDataset")

        ' Add columns for load-displacement modeling dataset
        result.Columns.Add("FileSource", GetType(String))
        result.Columns.Add("CaseID", GetType(String))
        result.Columns.Add("PileName", GetType(String))
        result.Columns.Add("DataSource", GetType(String))
        result.Columns.Add("PointIndex", GetType(Integer))

        ' Pile properties
        result.Columns.Add("PileLength", GetType(Double))
        result.Columns.Add("InstallationMethod", GetType(String))
        result.Columns.Add("IsGrouted", GetType(Boolean))

        ' Soil properties
        result.Columns.Add("AvgFrictionAngle", GetType(Double))
        result.Columns.Add("AvgCohesion", GetType(Double))
        result.Columns.Add("AvgYoungsModulus", GetType(Double))
        result.Columns.Add("AvgUnitWeight", GetType(Double))

        ' Load-displacement data
        result.Columns.Add("Load", GetType(Double))
        result.Columns.Add("NormalizedLoad", GetType(Double)) ' Load / MaxLoad
        result.Columns.Add("LoadIncrement", GetType(Double)) ' Current - Previous load
        result.Columns.Add("LoadRate", GetType(Double)) ' Load increment / Displacement increment
        result.Columns.Add("PreviousDisplacement", GetType(Double)) ' Previous displacement in series
        result.Columns.Add("DisplacementIncrement", GetType(Double)) ' Current - Previous displacement
        result.Columns.Add("TestMaxLoad", GetType(Double))
        result.Columns.Add("TestType", GetType(String))
        result.Columns.Add("IsLoadingPhase", GetType(Boolean))

        ' Response variables
        result.Columns.Add("Displacement", GetType(Double))
        result.Columns.Add("Stiffness", GetType(Double)) ' dLoad/dDisplacement at this point


        Dim lddTable As DataTable = tables("LoadDisplacementCurves")
        Dim pilesTable As DataTable = tables("Piles")
        Dim soilLayersTable As DataTable = tables("SoilLayers")
        Dim loadTestsTable As DataTable = tables("LoadTests")

        ' Create dataset from load-displacement curves
        For Each lddRow As DataRow In lddTable.Rows
            Dim caseId As String = lddRow("CaseID").ToString()
            Dim fileSource As String = lddRow("FileSource").ToString()
            Dim dataSource As String = lddRow("DataSource").ToString()
            ' PointIndex must be present, because CInt on DBNull throws and nothing in this
            ' builder catches it.
            Dim pointIndex As Integer = CInt(lddRow("PointIndex"))

            Dim newRow As DataRow = result.NewRow()

            ' Basic info
            newRow("FileSource") = fileSource
            newRow("CaseID") = caseId
            newRow("DataSource") = dataSource
            newRow("PointIndex") = pointIndex

            ' Get pile properties
            Dim pileRows() As DataRow = pilesTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            ' Only the first pile matching the case supplies PileName and the pile properties.
            ' With no match, these columns stay DBNull.
            If pileRows.Length > 0 Then
                newRow("PileName") = pileRows(0)("PileName")
                newRow("PileLength") = SafeAdd(pileRows(0)("LengthFree"), pileRows(0)("LengthFixed"))
                newRow("InstallationMethod") = pileRows(0)("InstallationMethod")
                newRow("IsGrouted") = pileRows(0)("IsGrouted")
            End If

            ' Get soil properties (original layers average)
            Dim soilRows() As DataRow = soilLayersTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND LayerType = 'Original' AND FileSource = '{EscapeFilterValue(fileSource)}'")
            ' Uses the same non-NaN averaging as the per-pile builders, recomputed for every curve
            ' point of the case.
            If soilRows.Length > 0 Then
                Dim frictionAngles() As Double = soilRows.Select(Function(r) SafeDouble(r("FrictionAngle"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim cohesions() As Double = soilRows.Select(Function(r) SafeDouble(r("Cohesion"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim youngsModuli() As Double = soilRows.Select(Function(r) SafeDouble(r("YoungsModulus"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()
                Dim unitWeights() As Double = soilRows.Select(Function(r) SafeDouble(r("UnitWeightTotal"))).Where(Function(x) Not Double.IsNaN(x)).ToArray()

                If frictionAngles.Any() Then
                    newRow("AvgFrictionAngle") = frictionAngles.Average()
                End If

                If cohesions.Any() Then
                    newRow("AvgCohesion") = cohesions.Average()
                End If

                If youngsModuli.Any() Then
                    newRow("AvgYoungsModulus") = youngsModuli.Average()
                End If

                If unitWeights.Any() Then
                    newRow("AvgUnitWeight") = unitWeights.Average()
                End If
            End If

            ' Load-displacement data from the curve
            newRow("Load") = lddRow("Load")
            newRow("Displacement") = lddRow("Displacement")

            ' Get load test information
            Dim stageName As String = lddRow("StageName").ToString()
            ' Load tests are matched on the stage as well, so each curve takes the maximum load
            ' and test type of its own stage.
            Dim ltRows() As DataRow = loadTestsTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}' AND StageName = '{EscapeFilterValue(stageName)}'")
            If ltRows.Length > 0 Then
                Dim maxLoad As Double = SafeDouble(ltRows(0)("MaxLoad"))
                Dim currentLoad As Double = SafeDouble(lddRow("Load"))

                newRow("TestMaxLoad") = maxLoad
                newRow("TestType") = ltRows(0)("TestTypeCode")
                ' Example: Load 300 with a test MaxLoad of 1200 gives 0.25. A missing or
                ' non-positive MaxLoad gives 0, and a missing Load gives NaN.
                newRow("NormalizedLoad") = If(maxLoad > 0, currentLoad / maxLoad, 0)
            End If
            ' Previous point of the same curve
            Dim prevPointIndex As Integer = pointIndex - 1
            ' The previous point is found by case, file, stage, data source and PointIndex minus
            ' one. A missing index, including a gap in the
            ' numbering, makes the point handled as the first of its curve.
            Dim prevPointRows() As DataRow = lddTable.Select($"CaseID = '{EscapeFilterValue(caseId)}' AND FileSource = '{EscapeFilterValue(fileSource)}' AND StageName = '{EscapeFilterValue(stageName)}' AND DataSource = '{EscapeFilterValue(dataSource)}' AND PointIndex = {prevPointIndex}")

            ' Increments are current value minus previous value. IsLoadingPhase is True when the
            ' load did not fall, so a repeated load counts as loading. It is False when either
            ' load is NaN, because comparisons with NaN are false.
            If prevPointRows.Length > 0 Then
                ' We have a valid previous point
                Dim prevLoad As Double = SafeDouble(prevPointRows(0)("Load"))
                Dim prevDisp As Double = SafeDouble(prevPointRows(0)("Displacement"))
                Dim currentLoad As Double = SafeDouble(lddRow("Load"))
                Dim currentDisp As Double = SafeDouble(lddRow("Displacement"))

                newRow("PreviousDisplacement") = prevDisp
                newRow("LoadIncrement") = currentLoad - prevLoad
                newRow("DisplacementIncrement") = currentDisp - prevDisp

                ' Calculate stiffness (avoid division by zero)
                Dim dispIncrement As Double = currentDisp - prevDisp
                ' Stiffness is the secant slope between the two points and is written only when
                ' displacement changed by more than 1e-6. Example: load going from 100 to 200
                ' while displacement goes from 0.50 to 0.75 gives 400. An unchanged displacement
                ' leaves Stiffness DBNull.
                If Math.Abs(dispIncrement) > 0.000001 Then
                    newRow("Stiffness") = (currentLoad - prevLoad) / dispIncrement
                End If

                ' Determine loading phase
                newRow("IsLoadingPhase") = (currentLoad >= prevLoad)
            Else
                ' This is the first point, set defaults
                newRow("PreviousDisplacement") = 0
                ' The first point is measured from an origin of zero load and zero displacement.
                ' Example: load 50 at displacement 0.1 gives LoadIncrement 50 and
                ' DisplacementIncrement 0.1. Stiffness stays DBNull for this point.
                newRow("LoadIncrement") = SafeDouble(lddRow("Load"))
                newRow("DisplacementIncrement") = SafeDouble(lddRow("Displacement"))
                newRow("IsLoadingPhase") = True
            End If


            result.Rows.Add(newRow)
        Next

        Return result
    End Function

    ' Helper function to safely convert to Double
    Private Shared Function SafeDouble(ByVal value As Object) As Double
        ' Maps DBNull and Nothing to NaN. Any other value is turned into text and parsed with
        ' Double.TryParse under the current culture, and text that does not parse also gives NaN.
        ' The callers here treat NaN as the marker for a missing value.
        If IsDBNull(value) OrElse value Is Nothing Then Return Double.NaN

        Dim result As Double
        If Double.TryParse(value.ToString(), result) Then
            Return result
        Else
            Return Double.NaN
        End If
    End Function

    ' SafeAdd function with null handling
    Private Shared Function SafeAdd(ByVal value1 As Object, ByVal value2 As Object) As Double
        Dim v1 As Double = SafeDouble(value1)
        Dim v2 As Double = SafeDouble(value2)

        ' Each missing part counts as zero, so the sum is never NaN.
        If Double.IsNaN(v1) Then v1 = 0
        If Double.IsNaN(v2) Then v2 = 0

        Return v1 + v2
    End Function

    ' Escapes a value for use inside a quoted DataTable filter expression
    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        ' Doubles each single quote so the value can sit between quotes in a DataTable.Select
        ' filter; for example, B'2 becomes B''2. Nothing is returned unchanged and then
        ' interpolates as an empty string.
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function


    ' Export method to process entire directory to a single consolidated CSV file
    Public Shared Sub ProcessDirectoryToSingleFile(ByVal jsonDirectory As String,
                                                 ByVal outputFile As String,
                                                 Optional ByVal targetTask As String = "complete_dataset")
        ' Runs the whole pipeline: consolidate the directory, build the feature table for
        ' targetTask, then write it as CSV through ExportDataTableToCSV. Any exception, including
        ' an unknown task name, is written to the console and not rethrown, so the method returns
        ' normally either way. No CSV is written if consolidation or dataset building throws.
        Try
            ' Process all files and get consolidated tables
            Console.WriteLine($"Processing all JSON files in: {jsonDirectory}")
            Dim consolidatedTables As Dictionary(Of String, DataTable) = ProcessMultipleJSONFiles(jsonDirectory)

            ' Create ML-ready consolidated dataset
            Dim mlDataset As DataTable = CreateConsolidatedMLDataset(consolidatedTables, targetTask)

            ' Export to CSV
            DaldaDexDataFlattener.ExportDataTableToCSV(mlDataset, outputFile)

            ' These row and column counts belong to the feature table, not to the consolidated
            ' tables.
            Console.WriteLine($"Consolidated dataset exported: {outputFile}")
            Console.WriteLine($"Total records: {mlDataset.Rows.Count}")
            Console.WriteLine($"Total features: {mlDataset.Columns.Count}")

        Catch ex As Exception
            Console.WriteLine($"Error processing directory: {ex.Message}")
        End Try
    End Sub

    ' Create empty Projects table
    Private Shared Function CreateProjectsTable() As DataTable
        ' Projects has no CaseID column, so none of the dataset builders join it. Year is kept as
        ' text.
        Dim dt As New DataTable("Projects")
        dt.Columns.Add("ProjectName", GetType(String))
        dt.Columns.Add("Description", GetType(String))
        dt.Columns.Add("City", GetType(String))
        dt.Columns.Add("Country", GetType(String))
        dt.Columns.Add("Year", GetType(String))
        dt.Columns.Add("Latitude", GetType(Double))
        dt.Columns.Add("Longitude", GetType(Double))
        Return dt
    End Function

    ' Create empty DesignSections table
    Private Shared Function CreateDesignSectionsTable() As DataTable
        ' Like Projects, DesignSections is merged and counted in the summary but not read by the
        ' dataset builders in this class.
        Dim dt As New DataTable("DesignSections")
        dt.Columns.Add("DesignSectionIndex", GetType(Integer))
        dt.Columns.Add("DesignSectionName", GetType(String))
        dt.Columns.Add("BoringIndex", GetType(Integer))
        dt.Columns.Add("TotalPiles", GetType(Integer))
        Return dt
    End Function

    ' Create empty Piles table
    Private Shared Function CreatePilesTable() As DataTable
        ' Merging copies by column name, so these names must match the ones DaldaDexDataFlattener
        ' produces. A column it emits under any other name is lost.
        Dim dt As New DataTable("Piles")
        dt.Columns.Add("DesignSectionIndex", GetType(Integer))
        ' CaseID together with the FileSource column added during merging is the key every builder
        ' uses to find a pile's related rows.
        dt.Columns.Add("CaseID", GetType(String))
        dt.Columns.Add("PileName", GetType(String))
        dt.Columns.Add("GeneralType", GetType(Integer))
        dt.Columns.Add("GeneralTypeName", GetType(String))
        dt.Columns.Add("InstallationMethod", GetType(String))
        dt.Columns.Add("LengthFree", GetType(Double))
        dt.Columns.Add("LengthFixed", GetType(Double))
        dt.Columns.Add("CoordinateX", GetType(Double))
        dt.Columns.Add("CoordinateY", GetType(Double))
        dt.Columns.Add("CoordinateZ", GetType(Double))
        dt.Columns.Add("OrientationAngle", GetType(Double))
        dt.Columns.Add("OrientationAnglePlan", GetType(Double))
        dt.Columns.Add("IncludeShaftFriction", GetType(Boolean))
        dt.Columns.Add("IsGrouted", GetType(Boolean))
        dt.Columns.Add("PileInstallMethod", GetType(Integer))
        dt.Columns.Add("TotalSections", GetType(Integer))
        dt.Columns.Add("UnitLength", GetType(String))
        dt.Columns.Add("UnitForce", GetType(String))
        dt.Columns.Add("AnalysisMode", GetType(Integer))
        dt.Columns.Add("ModelType", GetType(String))
        Return dt
    End Function

    ' Create empty SoilLayers table
    Private Shared Function CreateSoilLayersTable() As DataTable
        Dim dt As New DataTable("SoilLayers")
        ' The builders aggregate only rows whose LayerType is 'Original'. TopElevation decides the
        ' bearing layer in the capacity dataset.
        dt.Columns.Add("DesignSectionIndex", GetType(Integer))
        dt.Columns.Add("CaseID", GetType(String))
        dt.Columns.Add("LayerID", GetType(Integer))
        dt.Columns.Add("LayerType", GetType(String))
        dt.Columns.Add("TopElevation", GetType(Double))
        dt.Columns.Add("SoilName", GetType(String))
        dt.Columns.Add("Description", GetType(String))
        dt.Columns.Add("SoilType", GetType(Integer))
        dt.Columns.Add("SoilTypeName", GetType(String))
        dt.Columns.Add("FrictionAngle", GetType(Double))
        dt.Columns.Add("DilatancyAngle", GetType(Double))
        dt.Columns.Add("Cohesion", GetType(Double))
        dt.Columns.Add("UndrainedShearStrength", GetType(Double))
        dt.Columns.Add("OCR", GetType(Double))
        dt.Columns.Add("UnitWeightTotal", GetType(Double))
        dt.Columns.Add("UnitWeightDry", GetType(Double))
        dt.Columns.Add("YoungsModulus", GetType(Double))
        dt.Columns.Add("PoissonsRatio", GetType(Double))
        dt.Columns.Add("HyperbolicFactor", GetType(Double))
        dt.Columns.Add("ReferenceStress", GetType(Double))
        dt.Columns.Add("HorizontalPermeability", GetType(Double))
        dt.Columns.Add("VerticalPermeability", GetType(Double))
        dt.Columns.Add("PYModel", GetType(Integer))
        dt.Columns.Add("PYModelName", GetType(String))
        Return dt
    End Function

    ' Create empty Stages table
    Private Shared Function CreateStagesTable() As DataTable
        ' The per-pile builders read only the first stage per case and file, and use only its
        ' GroundElevation and GroundwaterElevation.
        Dim dt As New DataTable("Stages")
        dt.Columns.Add("DesignSectionIndex", GetType(Integer))
        dt.Columns.Add("CaseID", GetType(String))
        dt.Columns.Add("StageName", GetType(String))
        dt.Columns.Add("GroundElevation", GetType(Double))
        dt.Columns.Add("GroundwaterElevation", GetType(Double))
        dt.Columns.Add("PileHeadFixity", GetType(String))
        dt.Columns.Add("HasLoadTest", GetType(Boolean))
        dt.Columns.Add("HasSettlementResults", GetType(Boolean))
        dt.Columns.Add("HasLateralResults", GetType(Boolean))
        dt.Columns.Add("HasFittedParameters", GetType(Boolean))
        Return dt
    End Function

    ' Create empty LoadTests table
    Private Shared Function CreateLoadTestsTable() As DataTable
        ' StageName links a load test to its curve points in the load-displacement dataset. The
        ' per-pile builders ignore StageName and take the first test of the case.
        Dim dt As New DataTable("LoadTests")
        dt.Columns.Add("DesignSectionIndex", GetType(Integer))
        dt.Columns.Add("CaseID", GetType(String))
        dt.Columns.Add("StageName", GetType(String))
        dt.Columns.Add("TestName", GetType(String))
        dt.Columns.Add("TestDate", GetType(String))
        dt.Columns.Add("TestType", GetType(Integer))
        dt.Columns.Add("TestTypeCode", GetType(String))
        dt.Columns.Add("TestTypeDescription", GetType(String))
        dt.Columns.Add("IsTensionTest", GetType(Boolean))
        dt.Columns.Add("IsLateralLoadTest", GetType(Boolean))
        dt.Columns.Add("MaxLoad", GetType(Double))
        dt.Columns.Add("MaxDisplacement", GetType(Double))
        dt.Columns.Add("DisplacementAtMaxLoad", GetType(Double))
        dt.Columns.Add("InitialStiffness", GetType(Double))
        dt.Columns.Add("FitnessRatioInitial", GetType(Double))
        dt.Columns.Add("FitnessRatioFitted", GetType(Double))
        Return dt
    End Function
    ' Create empty LoadDisplacementCurves table
    Private Shared Function CreateLoadDisplacementTable() As DataTable
        ' One curve is identified by CaseID, FileSource, StageName and DataSource. PointIndex
        ' orders the points within it, and the previous-point lookup relies on consecutive values.
        Dim dt As New DataTable("LoadDisplacementCurves")
        dt.Columns.Add("DesignSectionIndex", GetType(Integer))
        dt.Columns.Add("CaseID", GetType(String))
        dt.Columns.Add("StageName", GetType(String))
        dt.Columns.Add("DataSource", GetType(String))
        dt.Columns.Add("PointIndex", GetType(Integer))
        dt.Columns.Add("Load", GetType(Double))
        dt.Columns.Add("Displacement", GetType(Double))
        Return dt
    End Function

    ' Create empty Settlement table (unified from FittedPSF and PSFAtReportDisplacement)
    Private Shared Function CreateSettlementTable() As DataTable
        Dim dt As New DataTable("SettlementResults")
        dt.Columns.Add("DesignSectionIndex", GetType(Integer))
        dt.Columns.Add("CaseID", GetType(String))
        dt.Columns.Add("StageName", GetType(String))
        dt.Columns.Add("Source", GetType(String)) ' "Fitted" or "AtReportDisplacement"
        dt.Columns.Add("MaxLoad", GetType(Double))
        dt.Columns.Add("MaxDisplacement", GetType(Double))
        dt.Columns.Add("DisplacementAtMaxLoad", GetType(Double))
        dt.Columns.Add("LoadAt025Inch", GetType(Double))
        dt.Columns.Add("LoadAt05Inch", GetType(Double))
        dt.Columns.Add("LoadAt1Inch", GetType(Double))
        Return dt
    End Function

    ' Create empty AnalysisResults table
    Private Shared Function CreateAnalysisResultsTable() As DataTable
        ' The builders read only the first row per case and file, both for capacities and for
        ' utilizations.
        Dim dt As New DataTable("AnalysisResults")
        dt.Columns.Add("DesignSectionIndex", GetType(Integer))
        dt.Columns.Add("CaseID", GetType(String))
        dt.Columns.Add("DesignCompressionCapacity", GetType(Double))
        dt.Columns.Add("DesignTensionCapacity", GetType(Double))
        dt.Columns.Add("UtilizationCompression", GetType(Double))
        dt.Columns.Add("UtilizationTension", GetType(Double))
        dt.Columns.Add("CriticalCompressionStage", GetType(Integer))
        dt.Columns.Add("CriticalTensionStage", GetType(Integer))
        Return dt
    End Function

End Class
