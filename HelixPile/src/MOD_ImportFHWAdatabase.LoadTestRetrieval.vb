' Reads drilled-shaft cleanout details, load-test headers and load-test step readings from an FHWA
' database. Results come back as tuples, FHWALoadTest objects and FHWALoadTestStep lists. Every
' query is built through the dbConnection helper and binds its values to positional "?" markers,
' so parameters must be added in the same order as the markers in the SQL. GetLoadTests reads the
' tests for a set of foundations and then fills each test's steps on the same open connection.
' GetLoadTestDataPoints opens its own connection, looks up the test type and sends the work to a
' static, Osterberg or Statnamic reader. The static and Statnamic readers choose one instrument
' column per step by a fixed priority, convert it with FHWAUnitConverter and store the absolute
' value. Most failures are written to the console and turned into empty or default results.
Option Strict Off

Imports System.Data.Odbc

Partial Module MOD_ImportFHWAdatabase


    ''' <summary>
    ''' FHWA Data Retriever
    ''' </summary>
    Partial Public Class FHWADataRetriever

        ''' <summary>
        ''' Runs on a connection the caller has already opened. The LEFT JOIN keeps the shaft row
        ''' even when its cleanout code has no lookup entry; in that case the description column is
        ''' null and SafeGetString falls back to "". The tuple is ("", "") when no row matches or
        ''' when anything throws, so callers cannot tell a failure from missing data.
        ''' </summary>
        Public Function GetBottomCleanOutMethod(connection As IDbConnection, projectKey As Integer, foundationKey As Integer) As (Code As String, Description As String)
            Try
                Dim sql As String = "
        SELECT 
            ids.txt_BottomCleanOutCode,
            lkp.txt_BottomCleanOutDescription
        FROM tbl_InstallDrilledShaft ids
        LEFT JOIN lkp_BottomCleanOut lkp ON ids.txt_BottomCleanOutCode = lkp.txt_BottomCleanOutCode
        WHERE ids.lng_KeyProject = ? AND ids.lng_KeyDeepFoundation = ?"

                ' The markers are bound by position, so the project key must be added before the
                ' foundation key to match the WHERE clause, whatever names the parameters carry.
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        ' Only the first matching row is used; any further rows for the same
                        ' project and foundation are ignored.
                        If reader.Read() Then
                            Dim code As String = SafeGetString(reader, "txt_BottomCleanOutCode", "")
                            Dim description As String = SafeGetString(reader, "txt_BottomCleanOutDescription", "")
                            Return (code, description)
                        End If
                    End Using
                End Using

            Catch ex As Exception
                ' The exception is swallowed here and control falls through to the empty tuple
                ' below.
                Console.WriteLine($"Error getting bottom cleanout method: {ex.Message}")
            End Try

            Return ("", "") ' Default empty values
        End Function

        ''' <summary>
        ''' Takes foundationKey first and projectKey second, which is the reverse of
        ''' GetBottomCleanOutMethod; the call below swaps them back, so keep that order if either
        ''' signature changes. This catch handles connection failures, while query failures are
        ''' already handled inside GetBottomCleanOutMethod.
        ''' </summary>
        Public Function GetFoundationBottomCleanOut(foundationKey As Integer, projectKey As Integer) As (Code As String, Description As String)
            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()
                    ' Returning from inside the Using block still disposes the connection once the
                    ' inner call has finished.
                    Return GetBottomCleanOutMethod(connection, projectKey, foundationKey)
                End Using
            Catch ex As Exception
                Console.WriteLine($"Error getting foundation bottom cleanout: {ex.Message}")
                Return ("", "")
            End Try
        End Function

        ''' <summary>
        ''' All foundations are expected to belong to one project, because only the first
        ''' foundation's ProjectKey filters the query. Each returned test also has its LoadSteps
        ''' filled, which issues one extra query per test on the same connection.
        ''' </summary>
        Private Function GetLoadTests(connection As IDbConnection, foundations As List(Of FHWAFoundation)) As List(Of FHWALoadTest)
            Dim loadTests As New List(Of FHWALoadTest)

            ' Returning early on an empty list also keeps the query from being built with an empty
            ' IN () list.
            If foundations.Count = 0 Then Return loadTests

            Dim projectKey As Integer = foundations(0).ProjectKey

            ' The integer keys are joined as literal text, not bound, so foundations with keys 12
            ' and 15 give "IN (12,15)"; only the project key remains a "?" parameter.
            Dim foundationKeys As String = String.Join(",", foundations.Select(Function(f) f.FoundationKey.ToString()))

            Dim sql As String = String.Format("
SELECT 
    lng_KeyProject,
    lng_KeyDeepFoundation,
    lng_KeyLoadTest,
    dte_TestDate,
    txt_LoadTestCode,
    txt_LoadDirectionCode,
    dbl_StaticTotalLoadApplied,
    dbl_StaticTotalDisplacement,
    txt_ASTMProcedureCode,
    txt_LoadTestSubcontractor
FROM tbl_LoadTest 
WHERE lng_KeyProject = ? AND lng_KeyDeepFoundation IN ({0})
ORDER BY lng_KeyDeepFoundation, lng_KeyLoadTest", foundationKeys)

            ' The single "?" marker in this query is the project key.
            Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                dbConnection.CreateParameter("@ProjectKey", projectKey, command)

                Using reader As IDataReader = command.ExecuteReader()
                    ' Rows arrive ordered by foundation and then by test key, so the list is
                    ' grouped by foundation with tests in key order.
                    While reader.Read()
                        Dim loadTest As New FHWALoadTest()
                        loadTest.LoadTestKey = SafeGetInt32(reader, "lng_KeyLoadTest", 0)
                        loadTest.FoundationKey = SafeGetInt32(reader, "lng_KeyDeepFoundation", 0)
                        loadTest.TestDate = SafeGetDateTime(reader, "dte_TestDate")
                        loadTest.TestType = SafeGetString(reader, "txt_LoadTestCode", "")
                        loadTest.LoadDirection = SafeGetString(reader, "txt_LoadDirectionCode", "")
                        ' Maximum load and displacement are stored as read, with no
                        ' FHWAUnitConverter call, unlike the step readers further down.
                        loadTest.MaxLoad = SafeGetDouble(reader, "dbl_StaticTotalLoadApplied")
                        loadTest.MaxDisplacement = SafeGetDouble(reader, "dbl_StaticTotalDisplacement")
                        loadTest.TestProcedure = SafeGetString(reader, "txt_ASTMProcedureCode", "")
                        loadTest.Contractor = SafeGetString(reader, "txt_LoadTestSubcontractor", "")

                        loadTests.Add(loadTest)
                    End While
                End Using
            End Using

            ' Load steps for each load test based on test type
            For Each loadTest In loadTests
                ' The reader above is already closed at this point, so these per-test step queries
                ' on the shared connection do not overlap an open reader.
                loadTest.LoadSteps = GetLoadTestSteps(connection, loadTest.LoadTestKey, loadTest.TestType)
            Next

            Return loadTests
        End Function

        ''' <summary>
        ''' Returns "STD" when no row matches (ExecuteScalar gives Nothing) or when the query
        ''' throws. A row whose code is null returns DBNull, whose ToString is "". That value
        ''' matches neither the Statnamic nor the Osterberg test, so it also ends up on the static
        ''' path in GetLoadTestDataPoints.
        ''' </summary>
        Private Function GetLoadTestType(connection As IDbConnection, projectKey As Integer, foundationKey As Integer, loadTestKey As Integer) As String
            Try
                Dim sql As String = "
            SELECT txt_LoadTestCode 
            FROM tbl_LoadTest 
            WHERE lng_KeyProject = ? 
            AND lng_KeyDeepFoundation = ? 
            AND lng_KeyLoadTest = ?"

                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@LoadTestKey", loadTestKey, command)

                    Dim result As Object = command.ExecuteScalar()
                    Return If(result IsNot Nothing, result.ToString(), "STD")
                End Using

            Catch ex As Exception
                Console.WriteLine($"Error getting load test type: {ex.Message}")
                Return "STD"
            End Try
        End Function
        ''' <summary>
        ''' Matching ignores case and works on substrings, so "statnamic" or "XSTN" both count.
        ''' "STA" needs its own exact test because it contains neither "STAT" nor "STN".
        ''' </summary>
        Private Function IsStatnamicTest(testType As String) As Boolean
            If String.IsNullOrEmpty(testType) Then Return False
            Dim type As String = testType.ToUpper()
            Return type.Contains("STAT") OrElse type.Contains("STN") OrElse type = "STA"
        End Function

        ''' <summary>
        ''' GetLoadTestDataPoints runs this check only after IsStatnamicTest, so a code that
        ''' satisfies both tests is handled as Statnamic. A bare "O" has to match exactly, while the
        ''' other forms match anywhere in the code.
        ''' </summary>
        Private Function IsOsterbergTest(testType As String) As Boolean
            If String.IsNullOrEmpty(testType) Then Return False
            Dim type As String = testType.ToUpper()
            Return type.Contains("OST") OrElse type.Contains("OCELL") OrElse type.Contains("O-CELL") OrElse type = "O"
        End Function

        ''' <summary>
        ''' The table and column names are fixed literals chosen here, so String.Format can only
        ''' insert these known identifiers. This query filters only on the load-test key, not on
        ''' project or foundation. On error the steps read so far are still returned.
        ''' </summary>
        Private Function GetLoadTestSteps(connection As IDbConnection, loadTestKey As Integer, testType As String) As List(Of FHWALoadTestStep)
            Dim steps As New List(Of FHWALoadTestStep)

            ' Get the appropriate table and column names based on test type
            Dim tableName As String = "tbl_LoadTestStatic"
            ' These defaults apply to every type that is not Statnamic, Osterberg included, and
            ' read only the generic load and displacement columns.
            Dim loadColumn As String = "dbl_TotalAppliedLoadGeneric"
            Dim displacementColumn As String = "dbl_DisplGeneric"

            ' For Statnamic tests (STAT), use the dedicated Statnamic table
            If IsStatnamicTest(testType) Then
                tableName = "tbl_LoadTestStatnamic"
                loadColumn = "dbl_StatnamicForce"
                displacementColumn = "dbl_StatnamicDisplacement"
            End If

            Dim sql As String = String.Format("
        SELECT 
            lng_KeyLoadStep,
            dbl_ElapsedTime,
            {0} as LoadValue,
            {1} as DisplacementValue
        FROM {2}
        WHERE lng_KeyLoadTest = ?
        ORDER BY lng_KeyLoadStep", loadColumn, displacementColumn, tableName)

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@LoadTestKey", loadTestKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim [step] As New FHWALoadTestStep()
                            [step].StepNumber = SafeGetInt32(reader, "lng_KeyLoadStep", 0)
                            ' Load and displacement pass 0 as the fallback and are unwrapped with
                            ' .Value, while Time below keeps the nullable result.
                            [step].Load = SafeGetDouble(reader, "LoadValue", 0).Value
                            [step].Displacement = SafeGetDouble(reader, "DisplacementValue", 0).Value
                            [step].Time = SafeGetDouble(reader, "dbl_ElapsedTime")

                            steps.Add([step])
                        End While
                    End Using
                End Using
            Catch ex As Exception
                ' The exception is not rethrown, so the caller gets a list that may be partial or
                ' empty.
                Console.WriteLine($"Error getting load test steps: {ex.Message}")
            End Try

            Return steps
        End Function
        ''' <summary>
        ''' Opens a connection of its own and uses it for the type lookup and for the Osterberg and
        ''' static readers. The Statnamic branch passes only keys, a flag and the Conservative
        ''' preference to GetStatnamicLoadTestDataCleaned, not this connection. Any exception,
        ''' including the one GetStaticLoadTestData rethrows, leaves the empty list as the result.
        ''' </summary>
        Public Function GetLoadTestDataPoints(foundationKey As Integer, loadTestKey As Integer, projectKey As Integer) As List(Of FHWALoadTestStep)
            Dim dataPoints As New List(Of FHWALoadTestStep)

            Try
                Using connection As IDbConnection = dbConnection.CreateConnection()
                    connection.Open()

                    ' First, get the test type
                    Dim testType As String = GetLoadTestType(connection, projectKey, foundationKey, loadTestKey)

                    ' Determine test type and call appropriate method
                    If IsStatnamicTest(testType) Then
                        ' For Statnamic tests, use the preference-based method (default to Conservative)
                        dataPoints = GetStatnamicLoadTestDataCleaned(foundationKey, loadTestKey, projectKey, True, FHWADataRetriever.StatnamicAnalysisPreference.Conservative)
                    ElseIf IsOsterbergTest(testType) Then
                        ' Only codes that fail the Statnamic check can reach this branch.
                        dataPoints = GetOsterbergLoadTestData(connection, projectKey, foundationKey, loadTestKey)
                    Else
                        ' Every other code ends up here, including the "STD" fallback and an empty
                        ' code from a null column.
                        dataPoints = GetStaticLoadTestData(connection, projectKey, foundationKey, loadTestKey)
                    End If

                End Using

            Catch ex As Exception
                ' When a reader throws, the assignment never happens, so the caller gets an empty
                ' list and not a partial one.
                Console.WriteLine($"Error getting load test data points: {ex.Message}")
            End Try

            Return dataPoints
        End Function

        ''' <summary>
        ''' For each step, one load column and one displacement column are chosen by priority,
        ''' converted to "N" and "mm" with the chosen column name as the source, and stored as
        ''' absolute values. The three key parameters must be added in WHERE-clause order. Unlike
        ''' the other readers, this one logs an error and then rethrows it.
        ''' </summary>
        Private Function GetStaticLoadTestData(connection As IDbConnection, projectKey As Integer, foundationKey As Integer, loadTestKey As Integer) As List(Of FHWALoadTestStep)
            Dim dataPoints As New List(Of FHWALoadTestStep)

            Dim sql As String = "
        SELECT 
            lng_KeyLoadStep,
            dbl_ElapsedTime,
            dbl_TotalAppliedLoadGeneric,
            dbl_TotalAppliedLoadCell,
            dbl_TotalAppliedLoadJack,
            dbl_TotalAppliedLoadStrainGage,
            dbl_DisplGeneric,
            dbl_DisplPileHeadSurvey,
            dbl_DisplDialGage,
            dbl_DisplWireLine,
            dbl_DisplLiquidLevelGage
        FROM tbl_LoadTestStatic 
        WHERE lng_KeyProject = ? 
        AND lng_KeyDeepFoundation = ? 
        AND lng_KeyLoadTest = ?
        ORDER BY lng_KeyLoadStep"

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@LoadTestKey", loadTestKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim dataPoint As New FHWALoadTestStep()

                            dataPoint.StepNumber = SafeGetInt32(reader, "lng_KeyLoadStep", 0)

                            ' Log all raw load values from database
                            Dim loadGeneric As Double? = SafeGetDouble(reader, "dbl_TotalAppliedLoadGeneric")
                            ' All four load columns are read before selection so that the debug
                            ' line below shows every raw value.
                            Dim loadCell As Double? = SafeGetDouble(reader, "dbl_TotalAppliedLoadCell")
                            Dim loadJack As Double? = SafeGetDouble(reader, "dbl_TotalAppliedLoadJack")
                            Dim loadStrainGage As Double? = SafeGetDouble(reader, "dbl_TotalAppliedLoadStrainGage")

                            Console.WriteLine($"DEBUG Load Step {dataPoint.StepNumber}: " &
                                                $"Generic={loadGeneric}, Cell={loadCell}, Jack={loadJack}, StrainGage={loadStrainGage}")

                            ' Load value selection (prefer cell, then strain gage, then jack, then generic)
                            Dim loadValue As Double? = Nothing
                            Dim loadSource As String = ""
                            ' A preferred instrument that reads zero counts as absent and the
                            ' choice falls through to the next one; only the generic column is
                            ' accepted at zero. For example, Cell=0, StrainGage=null, Jack=250 and
                            ' Generic=240 selects Jack, 250.
                            If loadCell.HasValue AndAlso loadCell.Value <> 0 Then
                                loadValue = loadCell.Value
                                loadSource = "dbl_TotalAppliedLoadCell"
                            ElseIf loadStrainGage.HasValue AndAlso loadStrainGage.Value <> 0 Then
                                loadValue = loadStrainGage.Value
                                loadSource = "dbl_TotalAppliedLoadStrainGage"
                            ElseIf loadJack.HasValue AndAlso loadJack.Value <> 0 Then
                                loadValue = loadJack.Value
                                loadSource = "dbl_TotalAppliedLoadJack"
                            ElseIf loadGeneric.HasValue Then
                                loadValue = loadGeneric.Value
                                loadSource = "dbl_TotalAppliedLoadGeneric"
                            End If

                            ' When every load column is null, the value prints empty and the
                            ' source is "".
                            Console.WriteLine($"DEBUG Selected Load: {loadValue} from {loadSource}")

                            If loadValue.HasValue Then
                                ' The column name is passed along with the value, so
                                ' FHWAUnitConverter works from the selected source column.
                                Dim convertedLoad As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(loadValue, loadSource, "N", "Force")
                                ' A null conversion result becomes 0. Math.Abs removes the sign,
                                ' so a reading of -250 is stored as the magnitude of its converted
                                ' value.
                                dataPoint.Load = If(convertedLoad.HasValue, Math.Abs(convertedLoad.Value), 0)

                            Else
                                dataPoint.Load = 0
                            End If


                            ' Log all raw displacement values
                            Dim dispGeneric As Double? = SafeGetDouble(reader, "dbl_DisplGeneric")
                            ' All five displacement columns are read first so that every raw value
                            ' can be logged before one is chosen.
                            Dim dispPileHeadSurvey As Double? = SafeGetDouble(reader, "dbl_DisplPileHeadSurvey")
                            Dim dispDialGage As Double? = SafeGetDouble(reader, "dbl_DisplDialGage")
                            Dim dispWireLine As Double? = SafeGetDouble(reader, "dbl_DisplWireLine")
                            Dim dispLiquidLevel As Double? = SafeGetDouble(reader, "dbl_DisplLiquidLevelGage")

                            Console.WriteLine($"DEBUG Displacement Step {dataPoint.StepNumber}: " &
                                              $"Generic={dispGeneric}, PileHeadSurvey={dispPileHeadSurvey}, " &
                                              $"DialGage={dispDialGage}, WireLine={dispWireLine}, LiquidLevel={dispLiquidLevel}")

                            ' Displacement value selection in order of preference
                            Dim dispValue As Double? = Nothing
                            ' The displacement priority differs from the column order in the
                            ' SELECT: pile head survey, wire line, dial gage, liquid level, then
                            ' generic. For example, PileHeadSurvey=0, WireLine=null and
                            ' DialGage=1.2 selects DialGage, 1.2.
                            Dim dispSource As String = ""

                            ' First priority: Pile Head Survey (most accurate)
                            If dispPileHeadSurvey.HasValue AndAlso dispPileHeadSurvey.Value <> 0 Then
                                dispValue = dispPileHeadSurvey.Value
                                dispSource = "dbl_DisplPileHeadSurvey"
                                ' Only this branch logs its choice separately; the others are
                                ' reported by the summary line below.
                                Console.WriteLine($"Using PileHeadSurvey as priority for step {dataPoint.StepNumber}")

                                ' Second priority: Wire Line
                            ElseIf dispWireLine.HasValue AndAlso dispWireLine.Value <> 0 Then
                                dispValue = dispWireLine.Value
                                dispSource = "dbl_DisplWireLine"
                                ' Third priority: Dial Gage
                            ElseIf dispDialGage.HasValue AndAlso dispDialGage.Value <> 0 Then
                                dispValue = dispDialGage.Value
                                dispSource = "dbl_DisplDialGage"
                                ' Fourth priority: Liquid Level Gage
                            ElseIf dispLiquidLevel.HasValue AndAlso dispLiquidLevel.Value <> 0 Then
                                dispValue = dispLiquidLevel.Value
                                dispSource = "dbl_DisplLiquidLevelGage"
                                ' Last resort: Generic displacement
                            ElseIf dispGeneric.HasValue Then
                                dispValue = dispGeneric.Value
                                dispSource = "dbl_DisplGeneric"
                            End If


                            Console.WriteLine($"DEBUG Selected Displacement: {dispValue} from {dispSource}")

                            If dispValue.HasValue Then
                                ' The chosen column name goes to the converter so that it can tell
                                ' which source to convert from; the target is "mm" for the
                                ' "SmallLength" quantity.
                                Dim convertedDisp As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(dispValue, dispSource, "mm", "SmallLength")
                                ' As with load, the stored displacement is never negative, and a
                                ' failed conversion gives 0.
                                dataPoint.Displacement = If(convertedDisp.HasValue, Math.Abs(convertedDisp.Value), 0)
                            Else
                                dataPoint.Displacement = 0
                            End If


                            ' Elapsed time is stored without conversion and stays nullable.
                            dataPoint.Time = SafeGetDouble(reader, "dbl_ElapsedTime")

                            dataPoints.Add(dataPoint)
                        End While
                    End Using
                End Using

                Console.WriteLine($"Retrieved {dataPoints.Count} static load test data points for foundation {foundationKey}, test {loadTestKey}")

            Catch ex As Exception
                Console.WriteLine($"Error getting static load test data: {ex.Message}")
                ' Rethrowing passes the failure to the caller, which in GetLoadTestDataPoints logs
                ' it a second time and returns an empty list.
                Throw
            End Try

            Return dataPoints
        End Function

        ''' <summary>
        ''' Same per-step pattern as the static reader, but over the Statnamic table's variant
        ''' columns. Load and displacement are each chosen in the order standard, Middendorp, SUP,
        ''' MUP, Base. Errors are logged and not rethrown, so any steps read before a failure are
        ''' returned.
        ''' </summary>
        Private Function GetStatnamicLoadTestData(connection As IDbConnection, projectKey As Integer, foundationKey As Integer, loadTestKey As Integer) As List(Of FHWALoadTestStep)
            Dim dataPoints As New List(Of FHWALoadTestStep)

            Dim sql As String = "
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

            ' The three parameters must be added in the same order as the project, foundation and
            ' test markers in the WHERE clause.
            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@LoadTestKey", loadTestKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim dataPoint As New FHWALoadTestStep()

                            dataPoint.StepNumber = SafeGetInt32(reader, "lng_KeyLoadStep", 0)

                            ' Load value selection (prefer standard, then Middendorp, then SUP, then MUP, then Base)
                            Dim loadStandard As Double? = SafeGetDouble(reader, "dbl_StatnamicForce")
                            Dim loadMiddendorp As Double? = SafeGetDouble(reader, "dbl_StatnamicForceMiddendorp")
                            Dim loadSUP As Double? = SafeGetDouble(reader, "dbl_StatnamicForceSUP")
                            Dim loadMUP As Double? = SafeGetDouble(reader, "dbl_StatnamicForceMUP")
                            Dim loadBase As Double? = SafeGetDouble(reader, "dbl_StatnamicForceBase")

                            Dim loadValue As Double? = Nothing
                            Dim loadSource As String = ""

                            ' A zero in a preferred variant falls through to the next; only Base
                            ' is accepted at zero. For example, Standard=0, Middendorp=null and
                            ' SUP=3.1 selects SUP, 3.1.
                            If loadStandard.HasValue AndAlso loadStandard.Value <> 0 Then
                                loadValue = loadStandard.Value
                                loadSource = "dbl_StatnamicForce"
                            ElseIf loadMiddendorp.HasValue AndAlso loadMiddendorp.Value <> 0 Then
                                loadValue = loadMiddendorp.Value
                                loadSource = "dbl_StatnamicForceMiddendorp"
                            ElseIf loadSUP.HasValue AndAlso loadSUP.Value <> 0 Then
                                loadValue = loadSUP.Value
                                loadSource = "dbl_StatnamicForceSUP"
                            ElseIf loadMUP.HasValue AndAlso loadMUP.Value <> 0 Then
                                loadValue = loadMUP.Value
                                loadSource = "dbl_StatnamicForceMUP"
                            ElseIf loadBase.HasValue Then
                                loadValue = loadBase.Value
                                loadSource = "dbl_StatnamicForceBase"
                            End If

                            If loadValue.HasValue Then
                                ' The selected column name is the source passed to the converter,
                                ' so a new variant needs both its column name here and support in
                                ' FHWAUnitConverter.
                                Dim convertedLoad As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(loadValue, loadSource, "N", "Force")
                                dataPoint.Load = If(convertedLoad.HasValue, Math.Abs(convertedLoad.Value), 0)
                            Else
                                dataPoint.Load = 0
                            End If

                            ' Displacement value selection (prefer standard, then Middendorp, then SUP, then MUP, then Base)
                            Dim dispStandard As Double? = SafeGetDouble(reader, "dbl_StatnamicDisplacement")
                            Dim dispMiddendorp As Double? = SafeGetDouble(reader, "dbl_StatnamicDisplacementMiddendorp")
                            Dim dispSUP As Double? = SafeGetDouble(reader, "dbl_StatnamicDisplacementSUP")
                            Dim dispMUP As Double? = SafeGetDouble(reader, "dbl_StatnamicDisplacementMUP")
                            Dim dispBase As Double? = SafeGetDouble(reader, "dbl_StatnamicDisplacementBase")

                            Dim dispValue As Double? = Nothing
                            Dim dispSource As String = ""

                            ' Displacement is chosen on its own, so one step can take its load
                            ' from one variant and its displacement from another.
                            If dispStandard.HasValue AndAlso dispStandard.Value <> 0 Then
                                dispValue = dispStandard.Value
                                dispSource = "dbl_StatnamicDisplacement"
                            ElseIf dispMiddendorp.HasValue AndAlso dispMiddendorp.Value <> 0 Then
                                dispValue = dispMiddendorp.Value
                                dispSource = "dbl_StatnamicDisplacementMiddendorp"
                            ElseIf dispSUP.HasValue AndAlso dispSUP.Value <> 0 Then
                                dispValue = dispSUP.Value
                                dispSource = "dbl_StatnamicDisplacementSUP"
                            ElseIf dispMUP.HasValue AndAlso dispMUP.Value <> 0 Then
                                dispValue = dispMUP.Value
                                dispSource = "dbl_StatnamicDisplacementMUP"
                            ElseIf dispBase.HasValue Then
                                dispValue = dispBase.Value
                                dispSource = "dbl_StatnamicDisplacementBase"
                            End If

                            If dispValue.HasValue Then
                                Dim convertedDisp As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(dispValue, dispSource, "mm", "SmallLength")
                                dataPoint.Displacement = If(convertedDisp.HasValue, Math.Abs(convertedDisp.Value), 0)
                            Else
                                dataPoint.Displacement = 0
                            End If

                            ' Uses the same column name as the SELECT above; Time is left
                            ' unconverted and nullable.
                            dataPoint.Time = SafeGetDouble(reader, "dbl_ElapsedTIme")

                            dataPoints.Add(dataPoint)
                        End While
                    End Using
                End Using

                Console.WriteLine($"Retrieved {dataPoints.Count} Statnamic load test data points for foundation {foundationKey}, test {loadTestKey}")

            Catch ex As Exception
                ' Unlike the static reader, this reader does not rethrow.
                Console.WriteLine($"Error getting Statnamic load test data: {ex.Message}")
            End Try

            Return dataPoints
        End Function

        ''' <summary>
        ''' Reads Statnamic data and selects the best available values by preference
        ''' </summary>
        Private Function GetStatnamicLoadTestDataWithPreferences(connection As IDbConnection, projectKey As Integer, foundationKey As Integer, loadTestKey As Integer, Optional preference As StatnamicAnalysisPreference = StatnamicAnalysisPreference.Conservative) As List(Of FHWALoadTestStep)
            ' Reads every Statnamic variant for each step and leaves the choice to
            ' SelectBestStatnamicValue, which gets the preference and a "Force" or "Displacement"
            ' label. The first item of its returned tuple is the chosen value and the second is a
            ' string appended to "dbl_Statnamic" to name the source for conversion.
            Dim dataPoints As New List(Of FHWALoadTestStep)

            Dim sql As String = "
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

            Try
                Using command As IDbCommand = dbConnection.CreateCommand(sql, connection)
                    dbConnection.CreateParameter("@ProjectKey", projectKey, command)
                    dbConnection.CreateParameter("@FoundationKey", foundationKey, command)
                    dbConnection.CreateParameter("@LoadTestKey", loadTestKey, command)

                    Using reader As IDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim dataPoint As New FHWALoadTestStep()
                            dataPoint.StepNumber = SafeGetInt32(reader, "lng_KeyLoadStep", 0)

                            ' Get all load values
                            Dim loadValues As New Dictionary(Of String, Double?)
                            ' A new dictionary is built for each row, so no value carries over
                            ' from the previous step. All five keys are set even when their
                            ' columns are null.
                            loadValues("Standard") = SafeGetDouble(reader, "dbl_StatnamicForce")
                            loadValues("Middendorp") = SafeGetDouble(reader, "dbl_StatnamicForceMiddendorp")
                            loadValues("SUP") = SafeGetDouble(reader, "dbl_StatnamicForceSUP")
                            loadValues("MUP") = SafeGetDouble(reader, "dbl_StatnamicForceMUP")
                            loadValues("Base") = SafeGetDouble(reader, "dbl_StatnamicForceBase")

                            ' Get all displacement values
                            Dim dispValues As New Dictionary(Of String, Double?)
                            dispValues("Standard") = SafeGetDouble(reader, "dbl_StatnamicDisplacement")
                            dispValues("Middendorp") = SafeGetDouble(reader, "dbl_StatnamicDisplacementMiddendorp")
                            dispValues("SUP") = SafeGetDouble(reader, "dbl_StatnamicDisplacementSUP")
                            dispValues("MUP") = SafeGetDouble(reader, "dbl_StatnamicDisplacementMUP")
                            dispValues("Base") = SafeGetDouble(reader, "dbl_StatnamicDisplacementBase")

                            ' Select best load value
                            Dim selectedLoad = SelectBestStatnamicValue(loadValues, preference, "Force")
                            ' Load and displacement are chosen separately under the same
                            ' preference, so they can come from different variants.
                            Dim selectedDisp = SelectBestStatnamicValue(dispValues, preference, "Displacement")

                            ' Convert and assign values
                            If selectedLoad.Item1.HasValue Then
                                ' The source name given to the converter is "dbl_Statnamic"
                                ' followed by the second tuple item, so that string must form a
                                ' name the converter recognises.
                                Dim convertedLoad As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(selectedLoad.Item1, $"dbl_Statnamic{selectedLoad.Item2}", "N", "Force")
                                dataPoint.Load = If(convertedLoad.HasValue, Math.Abs(convertedLoad.Value), 0)
                            Else
                                dataPoint.Load = 0
                            End If

                            If selectedDisp.Item1.HasValue Then
                                Dim convertedDisp As Double? = FHWAUnitConverter.ConvertFHWALoadTestValue(selectedDisp.Item1, $"dbl_Statnamic{selectedDisp.Item2}", "mm", "SmallLength")
                                ' As in the other readers, a failed conversion becomes 0 and the
                                ' sign is dropped.
                                dataPoint.Displacement = If(convertedDisp.HasValue, Math.Abs(convertedDisp.Value), 0)
                            Else
                                dataPoint.Displacement = 0
                            End If

                            dataPoint.Time = SafeGetDouble(reader, "dbl_ElapsedTIme")
                            dataPoints.Add(dataPoint)
                        End While
                    End Using
                End Using

                ' The preference is written into the log by its enum name, showing which choice
                ' produced this list.
                Console.WriteLine($"Retrieved {dataPoints.Count} Statnamic data points using {preference} preference")

            Catch ex As Exception
                ' The error is logged without being rethrown, so any steps collected before the
                ' failure are still returned.
                Console.WriteLine($"Error getting Statnamic load test data: {ex.Message}")
            End Try

            Return dataPoints
        End Function

    End Class
End Module
