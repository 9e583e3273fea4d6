Imports System.Collections.Generic
Imports HelixPile.MOD_ImportFHWAdatabase
Imports HelixPile.MOD_StatnamicLoadTestCleaner

Partial Module MOD_ImportFHWAdatabase

    ''' <summary>
    ''' Partial class containing the FHWADataRetriever methods for test data (Osterberg and Statnamic)
    ''' </summary>
    Partial Public Class FHWADataRetriever

#Region "Database Configuration"

#End Region

#Region "Test Data Methods"


#Region "Statnamic Load Test Data Retrieval"

        ''' <summary>
        ''' Simplified method to get the best Statnamic load-displacement data with logging
        ''' </summary>
        Private Function GetStatnamicDataWithLogging(connection As System.Data.IDbConnection, projectKey As Integer, foundationKey As Integer, loadTestKey As Integer) As List(Of FHWALoadTestStep)
            ' Use conservative approach by default - FHWA data structurally has difficulty discerning between buoyant and submerged, ags = maxes
            ' this is why we default to sup because it is the conservative input - lower value
            Dim testData As List(Of FHWALoadTestStep) = GetStatnamicLoadTestDataWithPreferences(connection, projectKey, foundationKey, loadTestKey, StatnamicAnalysisPreference.Conservative)
            
            ' The count is after zero-row filtering; no cleaning is applied on this path.
            Console.WriteLine($"Statnamic Load Test {loadTestKey} Analysis Summary:")
            Console.WriteLine($"  - Total data points: {testData.Count}")
            Console.WriteLine($"  - Using Conservative preference (SUP preferred)")
            ' This text repeats the Conservative order defined in SelectBestStatnamicValue and
            ' must be kept in step with it by hand.
            Console.WriteLine($"  - Fallback hierarchy: SUP -> Standard -> Middendorp -> Base -> MUP")
            
            Return testData
        End Function

        ''' <summary>
        ''' Gets cleaned Statnamic load test data using the specified method
        ''' </summary>
        ''' <param name="connection">Database connection</param>
        ''' <param name="projectKey">Project key</param>
        ''' <param name="foundationKey">Foundation key</param>
        ''' <param name="loadTestKey">Load test key</param>
        ''' <param name="preference">Method selection preference</param>
        ''' <param name="enableCleaning">Whether to enable data cleaning</param>
        ''' <returns>List of cleaned load test data points</returns>
        Private Function GetStatnamicLoadTestDataWithCleaning(
            connection As System.Data.IDbConnection, 
            projectKey As Integer, 
            foundationKey As Integer, 
            loadTestKey As Integer,
            Optional preference As StatnamicAnalysisPreference = StatnamicAnalysisPreference.Conservative,
            Optional enableCleaning As Boolean = True
        ) As List(Of FHWALoadTestStep)
            
            ' Get raw data first
            Dim rawData As List(Of FHWALoadTestStep) = GetRawStatnamicData(
                connection, projectKey, foundationKey, loadTestKey, preference
            )
            
            ' If no data found, return empty list
            If rawData.Count = 0 Then
                ' This covers no rows and rows that were all filtered out as zero.
                Console.WriteLine($"No Statnamic data found for test {loadTestKey}")
                Return New List(Of FHWALoadTestStep)()
            End If
            
            If Not enableCleaning Then
                Console.WriteLine($"Raw Statnamic data: {rawData.Count} points (cleaning disabled)")
                Return rawData
            End If
            
            Console.WriteLine($"Raw Statnamic data: {rawData.Count} points before cleaning")
            
            ' Convert to StatnamicDataPoint format for cleaning
            Dim statnamicPoints As New List(Of StatnamicDataPoint)
            For Each [step] In rawData
                ' Only load and displacement go to the cleaner; StepNumber and Time are dropped
                ' here.
                statnamicPoints.Add(New StatnamicDataPoint([step].Load, [step].Displacement))
            Next
            
            ' Clean the data
            Dim cleanedPoints As List(Of StatnamicDataPoint) = StatnamicDataCleaner.CleanData(
                statnamicPoints, 
                GetMaxPointsForProject(projectKey), 
                GetForceToleranceForProject(projectKey), 
                GetDisplacementToleranceForProject(projectKey),
                GetMaxReasonableDisplacementForProject(projectKey)
            )
            
            Console.WriteLine($"Cleaned Statnamic data: {cleanedPoints.Count} points after cleaning")
            
            ' Convert back to FHWALoadTestStep format
            Dim cleanedSteps As New List(Of FHWALoadTestStep)
            ' Steps are renumbered 1..n in cleaner output order, so StepNumber no longer matches
            ' lng_KeyLoadStep from the database.
            For i As Integer = 0 To cleanedPoints.Count - 1
                Dim [step] As New FHWALoadTestStep()
                [step].StepNumber = i + 1
                [step].Load = cleanedPoints(i).Force
                [step].Displacement = cleanedPoints(i).Displacement
                ' The cleaner points carry only force and displacement, so there is no time to map
                ' back.
                [step].Time = Nothing ' Time is lost after cleaning
                cleanedSteps.Add([step])
            Next
            
            Return cleanedSteps
            
        End Function

        ''' <summary>
        ''' Gets raw Statnamic data with the specified method preference
        ''' </summary>
        Private Function GetRawStatnamicData(
            connection As System.Data.IDbConnection, 
            projectKey As Integer, 
            foundationKey As Integer, 
            loadTestKey As Integer,
            preference As StatnamicAnalysisPreference
        ) As List(Of FHWALoadTestStep)
            
            ' Rows are added only while the reader runs; an error is logged and rethrown, so a
            ' partial list is never returned.
            Dim rawData As New List(Of FHWALoadTestStep)
            
            Dim commandText As String = "
        SELECT 
            lng_KeyLoadStep,
            dte_ReadTime,
            dbl_ElapsedTIme,
            dbl_StatnamicForce,
            dbl_StatnamicDisplacement,
            dbl_StatnamicForceMiddendorp,
            dbl_StatnamicDisplacementMiddendorp,
            dbl_StatnamicForceSUP,
            dbl_StatnamicDisplacementSUP,
            dbl_StatnamicForceMUP,
            dbl_StatnamicDisplacementMUP,
            dbl_StatnamicForceBase,
            dbl_StatnamicDisplacementBase
        FROM tbl_LoadTestStatnamic 
        WHERE lng_KeyProject = ? 
        AND lng_KeyDeepFoundation = ? 
        AND lng_KeyLoadTest = ?
        ORDER BY lng_KeyLoadStep"

            ' Any failure is printed and then rethrown, so callers see an exception rather than
            ' a partial list.
            Try
                Using command As System.Data.IDbCommand = dbConnection.CreateCommand(commandText, connection)
                    ' The query uses positional ? markers, so the parameters must be added in the
                    ' WHERE clause order: project, foundation, load test. The names given here do
                    ' not bind them.
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@LoadTestKey", loadTestKey, command)

                    Using reader As System.Data.IDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim [step] As New FHWALoadTestStep()
                            [step].StepNumber = SafeGetInt32(reader, "lng_KeyLoadStep", 0)
                            
                            ' Collect all available force values for the selected preference
                            Dim force_values = New Dictionary(Of String, Double?)
                            force_values("Standard") = SafeGetDouble(reader, "dbl_StatnamicForce", Nothing)
                            force_values("Middendorp") = SafeGetDouble(reader, "dbl_StatnamicForceMiddendorp", Nothing)
                            force_values("SUP") = SafeGetDouble(reader, "dbl_StatnamicForceSUP", Nothing)
                            force_values("MUP") = SafeGetDouble(reader, "dbl_StatnamicForceMUP", Nothing)
                            force_values("Base") = SafeGetDouble(reader, "dbl_StatnamicForceBase", Nothing)
                            
                            Dim displacement_values = New Dictionary(Of String, Double?)
                            displacement_values("Standard") = SafeGetDouble(reader, "dbl_StatnamicDisplacement", Nothing)
                            displacement_values("Middendorp") = SafeGetDouble(reader, "dbl_StatnamicDisplacementMiddendorp", Nothing)
                            displacement_values("SUP") = SafeGetDouble(reader, "dbl_StatnamicDisplacementSUP", Nothing)
                            displacement_values("MUP") = SafeGetDouble(reader, "dbl_StatnamicDisplacementMUP", Nothing)
                            displacement_values("Base") = SafeGetDouble(reader, "dbl_StatnamicDisplacementBase", Nothing)
                            
                            ' Select the best value for force based on preference
                            Dim force_selection = SelectBestStatnamicValue(force_values, preference, "Force")
                            ' Force and displacement are picked independently, so one step can
                            ' pair a SUP force with a Standard displacement whenever the SUP
                            ' displacement column is null.
                            Dim displacement_selection = SelectBestStatnamicValue(displacement_values, preference, "Displacement")
                            
                            ' Apply unit conversion to the selected force value
                            If force_selection.Item1.HasValue Then
                                ' The name passed is the prefix plus the chosen key, e.g.
                                ' "dbl_StatnamicSUP" when SUP was selected.
                                Dim convertedForce As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(force_selection.Item1, $"dbl_Statnamic{force_selection.Item2}", "N", "Force")
                                ' Convert negative readings to positive magnitude
                                [step].Load = If(convertedForce.HasValue, Math.Abs(convertedForce.Value), 0.0)
                            Else
                                ' With no usable column the force is 0, and the row survives only
                                ' if its displacement is positive.
                                [step].Load = 0.0 ' Default to 0 instead of skipping
                            End If
                            
                            ' Apply unit conversion to the selected displacement value
                            If displacement_selection.Item1.HasValue Then
                                Dim convertedDisplacement As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(displacement_selection.Item1, $"dbl_Statnamic{displacement_selection.Item2}", "mm", "SmallLength")
                                ' Convert negative readings to positive magnitude
                                [step].Displacement = If(convertedDisplacement.HasValue, Math.Abs(convertedDisplacement.Value), 0.0)
                            Else
                                [step].Displacement = 0.0 ' Default to 0 instead of skipping
                            End If
                            
                            ' Elapsed time is stored as read, with no unit conversion.
                            [step].Time = SafeGetDouble(reader, "dbl_ElapsedTIme", Nothing)
                            
                            ' Include points where we have at least one non-zero value
                            ' Only skip if both displacement AND force are exactly 0 or null
                            If [step].Load > 0 OrElse [step].Displacement > 0 Then
                                rawData.Add([step])
                            End If
                        End While
                    End Using
                End Using
                
            Catch ex As Exception
                Console.WriteLine($"Error getting raw Statnamic data: {ex.Message}")
                Throw
            End Try
            
            Return rawData
        End Function

        ''' <summary>
        ''' Select best Statnamic value based on preference and fallback hierarchy
        ''' </summary>
        Private Function SelectBestStatnamicValue(values As Dictionary(Of String, Double?), preference As StatnamicAnalysisPreference, valueType As String) As (Double?, String)
            
            ' Define preference order based on preference
            Dim priorities As String()
            
            ' The order decides which analysis column feeds every step. Conservative tries SUP
            ' first and MUP last.
            Select Case preference
                Case StatnamicAnalysisPreference.Conservative
                    priorities = {"SUP", "Standard", "Middendorp", "Base", "MUP"}
                Case StatnamicAnalysisPreference.Standard
                    priorities = {"Standard", "Middendorp", "SUP", "MUP", "Base"}
                Case StatnamicAnalysisPreference.Middendorp
                    priorities = {"Middendorp", "Standard", "SUP", "MUP", "Base"}
                Case StatnamicAnalysisPreference.MaximumCapacity
                    priorities = {"MUP", "Standard", "Middendorp", "SUP", "Base"}
                Case StatnamicAnalysisPreference.DataAvailability
                    ' This list is the same as the Standard order.
                    priorities = {"Standard", "Middendorp", "SUP", "MUP", "Base"} ' Most common columns first
                Case Else
                    ' An unrecognised preference falls back to the Conservative order.
                    priorities = {"SUP", "Standard", "Middendorp", "Base", "MUP"}
            End Select
            
            Return SelectByPriority(values, priorities)
        End Function
        
        ''' <summary>
        ''' Select value based on priority order
        ''' </summary>
        Private Function SelectByPriority(values As Dictionary(Of String, Double?), priorities As String()) As (Double?, String)
            
            For Each priority In priorities
                ' A stored 0.0 counts as available here, so a zero in a higher-priority column
                ' wins over a non-zero value further down. The Osterberg reader instead treats
                ' zero as missing.
                If values.ContainsKey(priority) AndAlso values(priority).HasValue Then
                    ' The first key in priority order with a non-null value wins; later keys are
                    ' not looked at.
                    Return (values(priority), priority)
                End If
            Next
            
            ' "None" is returned only with a null value. Callers check HasValue first, so the tag
            ' is never used to build a column name.
            Return (Nothing, "None")
        End Function
        
        ''' <summary>
        ''' Gets maximum points for cleaning based on project characteristics
        ''' </summary>
        Private Function GetMaxPointsForProject(projectKey As Integer) As Integer
            ' Could be customized based on project type, pile type, etc.
            ' Optimal amount
            Return 10
        End Function
        
        ''' <summary>
        ''' Gets force tolerance for project
        ''' </summary>
        Private Function GetForceToleranceForProject(projectKey As Integer) As Double
            ' Tolerance for adjacent force values (in same force units)
            Return 2.0 ' 2 units tolerance
        End Function
        
        ''' <summary>
        ''' Gets displacement tolerance for project
        ''' </summary>
        Private Function GetDisplacementToleranceForProject(projectKey As Integer) As Double
            ' Tolerance for adjacent displacement values (in mm)
            Return 0.1 ' 0.1 mm tolerance
        End Function

        ''' <summary>
        ''' Gets maximum reasonable displacement for project
        ''' </summary>
        Private Function GetMaxReasonableDisplacementForProject(projectKey As Integer) As Double
            ' Read as millimetres, matching the "mm" target used when displacement is converted.
            Return 50.0
        End Function

        Public Function GetStatnamicLoadTestDataCleaned(
    foundationKey As Integer,
    loadTestKey As Integer,
    projectKey As Integer,
    Optional enableCleaning As Boolean = True,
    Optional preference As StatnamicAnalysisPreference = StatnamicAnalysisPreference.Conservative
) As List(Of FHWALoadTestStep)

            ' Any failure, including opening the connection, gives an empty list, which looks the
            ' same as a test with no data.
            Try
                Using connection As System.Data.IDbConnection = dbConnection.CreateConnection()
                    connection.Open()
                    ' The list is fully built before returning, so disposing the connection at the
                    ' end of Using does not affect it.
                    Return GetStatnamicLoadTestDataWithCleaning(connection, projectKey, foundationKey, loadTestKey, preference, enableCleaning)
                End Using
            Catch ex As Exception
                Console.WriteLine($"Error getting cleaned Statnamic data: {ex.Message}")
                Return New List(Of FHWALoadTestStep)()
            End Try
        End Function

        ''' <summary>
        ''' Compares raw vs cleaned Statnamic data to see the impact
        ''' </summary>
        Public Function CompareRawVsCleanedStatnamicData(
    foundationKey As Integer,
    loadTestKey As Integer,
    projectKey As Integer
) As (List(Of FHWALoadTestStep), List(Of FHWALoadTestStep))

            Try
                Using connection As System.Data.IDbConnection = dbConnection.CreateConnection()
                    connection.Open()

                    ' Both reads run the full query on the same open connection, and both use the
                    ' Conservative preference so the two lists come from the same columns.
                    Dim rawData As List(Of FHWALoadTestStep) = GetStatnamicLoadTestDataWithCleaning(connection, projectKey, foundationKey, loadTestKey, StatnamicAnalysisPreference.Conservative, False)
                    Dim cleanedData As List(Of FHWALoadTestStep) = GetStatnamicLoadTestDataWithCleaning(connection, projectKey, foundationKey, loadTestKey, StatnamicAnalysisPreference.Conservative, True)

                    Console.WriteLine($"Statnamic Data Comparison for Test {loadTestKey}:")
                    Console.WriteLine($"  Raw data points: {rawData.Count}")
                    Console.WriteLine($"  Cleaned data points: {cleanedData.Count}")
                    ' Example: 120 raw points cleaned to 10 prints (120 - 10) / 120 * 100 = 91.7%.
                    ' CDbl forces floating-point division.
                    Console.WriteLine($"  Reduction: {(rawData.Count - cleanedData.Count) / CDbl(rawData.Count) * 100:F1}%")

                    Return (rawData, cleanedData)
                End Using
            Catch ex As Exception
                Console.WriteLine($"Error comparing Statnamic data: {ex.Message}")
                Return (New List(Of FHWALoadTestStep)(), New List(Of FHWALoadTestStep)())
            End Try
        End Function

        ''' <summary>
        ''' Private method to get Osterberg load test data with current unit handling
        ''' </summary>
        Private Function GetOsterbergLoadTestData(connection As System.Data.IDbConnection, projectKey As Integer, foundationKey As Integer, loadTestKey As Integer) As List(Of FHWALoadTestStep)
            ' Returned only when reading finished; a caught error is logged and rethrown.
            Dim testData As New List(Of FHWALoadTestStep)

            Dim commandText As String = "
        SELECT 
            lng_KeyLoadStep,
            dbl_ElapsedTime,
            dbl_TopLoad,
            dbl_TopDisplacement,
            dbl_EquivalentMaxTopLoad,
            dbl_EquivalentMaxTopDisplacement
        FROM tbl_LoadTestOsterberg 
        WHERE lng_KeyProject = ? 
        AND lng_KeyDeepFoundation = ? 
        AND lng_KeyLoadTest = ?
        ORDER BY lng_KeyLoadStep"

            Try
                Using command As System.Data.IDbCommand = dbConnection.CreateCommand(commandText, connection)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@LoadTestKey", loadTestKey, command)

                    Using reader As System.Data.IDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim [step] As New FHWALoadTestStep()
                            [step].StepNumber = SafeGetInt32(reader, "lng_KeyLoadStep", 0)

                            ' Load handling - get raw value explicitly
                            Dim topLoadValue As Double? = SafeGetDouble(reader, "dbl_TopLoad", Nothing)
                            Dim equivalentLoadValue As Double? = SafeGetDouble(reader, "dbl_EquivalentMaxTopLoad", Nothing)

                            ' Use same logic as ETL for load column selection
                            Dim loadValue As Double? = Nothing
                            ' The column name is used only when a value was selected, so the empty
                            ' default never reaches the converter.
                            Dim loadColumnName As String = ""

                            ' Null and 0.0 are both treated as missing, so a zero top load falls
                            ' back to the equivalent column. If both are null or zero, the load
                            ' becomes 0.
                            If topLoadValue.HasValue AndAlso topLoadValue.Value <> 0.0 Then
                                loadValue = topLoadValue
                                loadColumnName = "dbl_TopLoad"
                            ElseIf equivalentLoadValue.HasValue AndAlso equivalentLoadValue.Value <> 0.0 Then
                                loadValue = equivalentLoadValue
                                loadColumnName = "dbl_EquivalentMaxTopLoad"
                            End If

                            ' Apply unit conversion - Load values should be in N and handle negative readings
                            If loadValue.HasValue Then
                                Dim convertedLoad As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(loadValue, loadColumnName, "N", "Force")
                                [step].Load = If(convertedLoad.HasValue, Math.Abs(convertedLoad.Value), 0.0)
                            Else
                                [step].Load = 0.0 ' Default to 0 instead of skipping
                            End If

                            ' Displacement handling - get raw value explicitly
                            Dim topDispValue As Double? = SafeGetDouble(reader, "dbl_TopDisplacement", Nothing)
                            Dim equivalentDispValue As Double? = SafeGetDouble(reader, "dbl_EquivalentMaxTopDisplacement", Nothing)

                            ' Use same logic as ETL for displacement column selection
                            Dim displacementValue As Double? = Nothing
                            Dim displacementColumnName As String = ""

                            ' Same rule as for load: a zero or null top displacement falls back to
                            ' the equivalent column, and the two choices are made separately.
                            If topDispValue.HasValue AndAlso topDispValue.Value <> 0.0 Then
                                displacementValue = topDispValue
                                displacementColumnName = "dbl_TopDisplacement"
                            ElseIf equivalentDispValue.HasValue AndAlso equivalentDispValue.Value <> 0.0 Then
                                displacementValue = equivalentDispValue
                                displacementColumnName = "dbl_EquivalentMaxTopDisplacement"
                            End If

                            ' Apply unit conversion - Use millimeters for load test data and handle negative readings
                            If displacementValue.HasValue Then
                                Dim convertedDisplacement As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(displacementValue, displacementColumnName, "mm", "SmallLength")
                                [step].Displacement = If(convertedDisplacement.HasValue, Math.Abs(convertedDisplacement.Value), 0.0)
                            Else
                                [step].Displacement = 0.0 ' Default to 0 instead of skipping
                            End If

                            [step].Time = SafeGetDouble(reader, "dbl_ElapsedTime", Nothing)
                            ' Unlike the Statnamic reader, every row is kept here, including rows
                            ' where load and displacement both ended up as 0, so the count equals
                            ' the number of database rows.
                            testData.Add([step])
                        End While
                    End Using
                End Using

                ' Printed only when reading finished without error.
                Console.WriteLine($"Retrieved {testData.Count} Osterberg load test data points for foundation {foundationKey}, test {loadTestKey}")

            Catch ex As Exception
                Console.WriteLine($"Error getting Osterberg load test data: {ex.Message}")
                Throw
            End Try

            Return testData
        End Function


#End Region

#End Region

#Region "Exploration Data Methods"

        ''' <summary>
        ''' Private method to get CPT data
        ''' </summary>
        Private Function GetCPTData(connection As System.Data.IDbConnection, projectKey As Integer) As List(Of FHWACPTPoint)
            Dim cptData As New List(Of FHWACPTPoint)

            Dim commandText As String = "
SELECT 
    lng_KeyProject,
    txt_KeyExplorationName,
    dbl_KeyDepth,
    dbl_UncorrectedTipResistance,
    dbl_SleeveFriction,
    dbl_MeasuredPorePressure,
    dbl_RFFrictionRatio,
    dbl_qtCorrectedConeTipResistance,
    dbl_SBTSoilBehaviorType,
    lng_EquivalentSPTBlowCount,
    txt_USCSCodeLegacy
FROM tbl_ExplorationCPT
WHERE lng_KeyProject = ?
ORDER BY txt_KeyExplorationName, dbl_KeyDepth"

            ' There is no Try here, so query or conversion errors reach the caller, unlike the
            ' load-test readers.
            Using command As System.Data.IDbCommand = dbConnection.CreateCommand(commandText, connection)
                dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                Using reader As System.Data.IDataReader = command.ExecuteReader()
                    While reader.Read()
                        Dim point As New FHWACPTPoint()
                        point.ProjectKey = SafeGetInt32(reader, "lng_KeyProject", 0)
                        point.ExplorationName = SafeGetString(reader, "txt_KeyExplorationName", "")
                        ' A null depth becomes 0.0, placing the point at the top of the sounding.
                        point.Depth = SafeGetDouble(reader, "dbl_KeyDepth", 0.0).Value
                        ' Nulls stay null for these measurements so a missing reading is not
                        ' mistaken for zero.
                        point.ConeResistance = SafeGetDouble(reader, "dbl_UncorrectedTipResistance", Nothing)
                        point.CorrectedQT = SafeGetDouble(reader, "dbl_qtCorrectedConeTipResistance", Nothing)
                        point.SleeveFriction = SafeGetDouble(reader, "dbl_SleeveFriction", Nothing)
                        point.PorePressure = SafeGetDouble(reader, "dbl_MeasuredPorePressure", Nothing)
                        point.FrictionRatio = SafeGetDouble(reader, "dbl_RFFrictionRatio", Nothing)
                        point.SoilType = SafeGetString(reader, "txt_USCSCodeLegacy", "")

                        cptData.Add(point)
                    End While
                End Using
            End Using

            Return cptData
        End Function

        ''' <summary>
        ''' Private method to get SPT data
        ''' </summary>
        Private Function GetSPTData(connection As System.Data.IDbConnection, projectKey As Integer) As List(Of FHWASPTPoint)
            Dim sptData As New List(Of FHWASPTPoint)

            Dim commandText As String = "
SELECT 
    lng_KeyProject,
    txt_KeyExplorationName,
    dbl_KeyDepth,
    dbl_FieldBlowCount,
    dbl_BlowEquivalent,
    dbl_RQD,
    txt_USCSCodeLegacy
FROM tbl_ExplorationBoring
WHERE lng_KeyProject = ? AND dbl_FieldBlowCount IS NOT NULL
ORDER BY txt_KeyExplorationName, dbl_KeyDepth"

            ' Same as the CPT reader: errors are not caught here.
            Using command As System.Data.IDbCommand = dbConnection.CreateCommand(commandText, connection)
                dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                Using reader As System.Data.IDataReader = command.ExecuteReader()
                    While reader.Read()
                        Dim point As New FHWASPTPoint()
                        point.ProjectKey = SafeGetInt32(reader, "lng_KeyProject", 0)
                        point.ExplorationName = SafeGetString(reader, "txt_KeyExplorationName", "")
                        point.Depth = SafeGetDouble(reader, "dbl_KeyDepth", 0.0).Value
                        ' The WHERE clause excludes null field blow counts, so the 0.0 default is
                        ' not reached. CInt rounds half to even (12.5 gives 12, 13.5 gives 14) and
                        ' throws OverflowException beyond the Integer range.
                        point.SPTValue = CInt(SafeGetDouble(reader, "dbl_FieldBlowCount", 0.0).Value)
                        ' A null RQD becomes 0.0, indistinguishable from a measured zero.
                        point.RQD = SafeGetDouble(reader, "dbl_RQD", 0.0).Value

                        ' Handle potential BPF (blows per foot increment) values
                        Dim blowEq As Double? = SafeGetDouble(reader, "dbl_BlowEquivalent", Nothing)
                        ' When present, the blow equivalent replaces the field blow count for this
                        ' point, with the same CInt rounding.
                        If blowEq.HasValue Then
                            point.SPTValue = CInt(blowEq.Value)
                        End If

                        sptData.Add(point)
                    End While
                End Using
            End Using

            Return sptData
        End Function

#End Region

    End Class

End Module
