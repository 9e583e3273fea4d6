' Reads pile load test data from a PILOT Access database through OleDb and builds
' PILOTLoadTestRecord objects with their child lists. ImportAllPILOTLoadTests drives the whole
' path. It gets a tested but unopened connection from CreatePILOTConnection and opens it. It loads
' the three ID-to-name lookup tables once, lists every test, and calls ImportPILOTLoadTest for
' each ID with those lookups. ImportPILOTLoadTest reads one main row field by field through the
' private Get*Value helpers, which turn NULL, absent columns or failed conversions into empty
' strings, zero, False or Nothing, and then fills the three child lists. Each query method expects
' the connection passed to it to be open already; some loaders raise their errors while others
' print them and return what they gathered.
Imports System.Data.OleDb
Imports System.Text
Partial Module MOD_ImportPILOTdatabase

    ''' <summary>
    ''' Create a connection to the PILOT Access database.
    ''' </summary>
    ''' <param name="dbPath">Full path to the PILOTData.accdb file</param>
    ''' <returns>An OleDbConnection that has not been opened yet</returns>
    Public Function CreatePILOTConnection(dbPath As String) As OleDbConnection
        ' Finds which OLE DB provider can open the file by opening and closing a probe connection.
        ' It then returns a fresh, unopened connection built with the string that worked, and the
        ' caller owns it and must Open and dispose it. The outer Catch also receives the Mono
        ' exception thrown just below, so under Mono the caller sees the message 'Failed to
        ' connect to PILOT database: OleDb is not implemented.'
        Try
            ' Mono's OleDbConnection throws this from its constructor and again from its finalizer,
            ' which ends the program, so under Mono none is made.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then Throw New NotImplementedException("OleDb is not implemented.")
            ' Try ACE.OLEDB for newer Access files
            Dim connectionString As String = $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={dbPath};Persist Security Info=False;"

            ' Any failure of the ACE probe sends control to the Jet attempt below, including a
            ' missing or locked file as well as a missing provider.
            Try
                Using testConn As New OleDbConnection(connectionString)
                    testConn.Open()
                    testConn.Close()
                End Using
                ' The probe connection is already disposed, so a new object is built from the same
                ' string, and it is returned closed.
                Return New OleDbConnection(connectionString)
            Catch ex As Exception
                ' Fallback to Jet for older files
                connectionString = $"Provider=Microsoft.Jet.OLEDB.4.0;Data Source={dbPath};Persist Security Info=False;"
                ' If Jet also fails, its exception reaches the outer Catch, so the wrapped message
                ' carries only Jet's error text and not the ACE one.
                Using jetConn As New OleDbConnection(connectionString)
                    jetConn.Open()
                    jetConn.Close()
                End Using
                Return New OleDbConnection(connectionString)
            End Try
        Catch ex As Exception
            ' Every failure leaves as a plain Exception with a prefixed message, and its
            ' InnerException is the provider or Mono error.
            Throw New Exception($"Failed to connect to PILOT database: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Get list of all load test records from the PILOT database.
    ''' </summary>
    ''' <param name="conn">Open database connection</param>
    ''' <returns>DataTable with all load test records</returns>
    Public Function GetPILOTTestList(conn As OleDbConnection) As DataTable
        Try
            Dim dt As New DataTable()

            ' Only summary columns are fetched. ImportAllPILOTLoadTests relies on ID and Lab
            ' Number from this table, and the ORDER BY on Test Folder then Lab Number fixes the
            ' order in which records are imported and reported as progress.
            Dim sql As String = "SELECT 
                ID,
                [Test Folder],
                [Lab Number],
                Contractor,
                [Project Number],
                [Design Number],
                County,
                Township,
                Section,
                [Pile Location],
                [Tested By],
                [Date Tested],
                [Pile Type],
                [Date Driven],
                [Design Load],
                [Embedded Pile Length],
                [Maximum Applied Load],
                [Davisson Pile Capacity],
                [Record Complete],
                [Usable-Static Test],
                [Usable-Dynamic Test],
                [Test Site Soil Classification]
            FROM [Pile Load Test Records]
            ORDER BY [Test Folder], [Lab Number]"

            Using cmd As New OleDbCommand(sql, conn)
                Using da As New OleDbDataAdapter(cmd)
                    ' With an already open connection, Fill leaves it open afterwards. If the
                    ' connection were closed, Fill would open it and close it again itself.
                    da.Fill(dt)
                End Using
            End Using

            Return dt
        Catch ex As Exception
            ' Any query or fill error is rethrown with a prefix, and the original is kept as
            ' InnerException.
            Throw New Exception($"Error retrieving PILOT test list: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Load pile type lookup dictionary.
    ''' </summary>
    ''' <param name="conn">Open database connection</param>
    ''' <returns>Dictionary of PileTypeID to Pile Type name</returns>
    Public Function LoadPileTypes(conn As OleDbConnection) As Dictionary(Of Integer, String)
        ' The dictionary is created before the Try, but in this loader a failure is rethrown
        ' rather than the empty dictionary being returned.
        Dim pileTypes As New Dictionary(Of Integer, String)

        Try
            Dim sql As String = "SELECT ID, [Pile Type] FROM [Pile Types]"

            Using cmd As New OleDbCommand(sql, conn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        ' A NULL ID becomes key 0 and a NULL name becomes an empty string.
                        ' Assignment by key overwrites, so a repeated ID keeps the last row read:
                        ' rows (3, 'A') then (3, 'B') leave 3 mapped to 'B'.
                        Dim id As Integer = If(IsDBNull(reader("ID")), 0, CInt(reader("ID")))
                        Dim typeName As String = If(IsDBNull(reader("Pile Type")), "", reader("Pile Type").ToString())
                        pileTypes(id) = typeName
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' On failure the error is raised to the caller with the original exception attached.
            Throw New Exception($"Error loading pile types: {ex.Message}", ex)
        End Try

        Return pileTypes
    End Function

    ''' <summary>
    ''' Load soil classification lookup dictionary.
    ''' </summary>
    ''' <param name="conn">Open database connection</param>
    ''' <returns>Dictionary of ClassificationID to Classification name</returns>
    Public Function LoadSoilClassifications(conn As OleDbConnection) As Dictionary(Of Integer, String)
        Dim classifications As New Dictionary(Of Integer, String)

        Try
            Dim sql As String = "SELECT ID, [Soil Type] FROM [Test Site Soil Classification Options]"

            Using cmd As New OleDbCommand(sql, conn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim id As Integer = If(IsDBNull(reader("ID")), 0, CInt(reader("ID")))
                        Dim classificationName As String = If(IsDBNull(reader("Soil Type")), "", reader("Soil Type").ToString())
                        ' Uses the same key rules as the pile type loader: a NULL ID maps to 0 and
                        ' a repeated ID keeps the last name read.
                        classifications(id) = classificationName
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' Errors here are only printed to the console, unlike in LoadPileTypes. The method
            ' then returns whatever pairs were added before the failure, possibly none, so a
            ' missing table leaves every soil classification blank in imported records.
            Console.WriteLine($"Error loading soil classifications: {ex.Message}")
        End Try

        Return classifications
    End Function

    ''' <summary>
    ''' Load Iowa counties lookup dictionary.
    ''' </summary>
    ''' <param name="conn">Open database connection</param>
    ''' <returns>Dictionary of id to County name</returns>
    Public Function LoadIowaCounties(conn As OleDbConnection) As Dictionary(Of Integer, String)
        Dim counties As New Dictionary(Of Integer, String)

        Try
            Dim sql As String = "SELECT ID, County FROM [Iowa Counties]"

            Using cmd As New OleDbCommand(sql, conn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim id As Integer = If(IsDBNull(reader("ID")), 0, CInt(reader("ID")))
                        Dim countyName As String = If(IsDBNull(reader("County")), "", reader("County").ToString())
                        counties(id) = countyName
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' Errors are printed and the partly filled or empty dictionary is returned, so county
            ' names then resolve to empty strings instead of stopping the import.
            Console.WriteLine($"Error loading counties: {ex.Message}")
        End Try

        Return counties
    End Function

    ''' <summary>
    ''' Import a single load test record from PILOT database into the PILOTLoadTestRecord class.
    ''' </summary>
    ''' <param name="conn">Open database connection</param>
    ''' <param name="recordID">ID from the Pile Load Test Records table</param>
    ''' <param name="pileTypesDict">Optional: Pre-loaded pile types dictionary (for performance)</param>
    ''' <param name="soilClassDict">Optional: Pre-loaded soil classifications dictionary (for performance)</param>
    ''' <param name="countiesDict">Optional: Pre-loaded counties dictionary (for performance)</param>
    ''' <returns>Populated PILOTLoadTestRecord object</returns>
    Public Function ImportPILOTLoadTest(conn As OleDbConnection, recordID As Integer,
                                    Optional pileTypesDict As Dictionary(Of Integer, String) = Nothing,
                                    Optional soilClassDict As Dictionary(Of Integer, String) = Nothing,
                                    Optional countiesDict As Dictionary(Of Integer, String) = Nothing) As PILOTLoadTestRecord

        ' Load lookup dictionaries if not provided
        If pileTypesDict Is Nothing Then
            ' Each lookup passed as Nothing is loaded here on every call. ImportAllPILOTLoadTests
            ' passes its preloaded dictionaries, so the lookup queries run once per import and not
            ' once per record. A failure in LoadPileTypes here escapes this method unwrapped,
            ' because it happens before the Try below.
            pileTypesDict = LoadPileTypes(conn)
        End If
        If soilClassDict Is Nothing Then
            soilClassDict = LoadSoilClassifications(conn)
        End If
        If countiesDict Is Nothing Then
            countiesDict = LoadIowaCounties(conn)
        End If

        ' The record is created before the query so the assignments below can fill it directly. It
        ' is returned only once the main row and all three child lists have been read.
        Dim record As New PILOTLoadTestRecord()

        Try
            ' OleDb binds '?' placeholders by position, not by name, so the '@ID' name given below
            ' is only a label and the single parameter fills the single placeholder.
            Dim sql As String = "SELECT * FROM [Pile Load Test Records] WHERE ID = ?"

            Using cmd As New OleDbCommand(sql, conn)
                cmd.Parameters.AddWithValue("@ID", recordID)

                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    ' Only the first matching row is read. When no row matches, control goes to
                    ' the Else branch.
                    If reader.Read() Then
                        ' Basic Information
                        record.ID = recordID
                        ' Each Get*Value call finds its column by name, so a column absent from
                        ' the table or spelled differently here does not raise. It leaves the
                        ' default instead: an empty string, 0, 0.0, False or Nothing.
                        record.TestFolder = GetStringValue(reader, "Test Folder")
                        record.LabNumber = GetStringValue(reader, "Lab Number")
                        record.Contractor = GetStringValue(reader, "Contractor")
                        record.ProjectNumber = GetStringValue(reader, "Project Number")
                        record.DesignNumber = GetStringValue(reader, "Design Number")

                        ' County - Convert ID to name
                        Dim countyID As Integer = GetIntValue(reader, "County")
                        ' The stored County is a numeric ID translated through the lookup. A NULL
                        ' or unconvertible value becomes 0 in GetIntValue, and an ID with no entry
                        ' yields an empty string, so county ID 42 missing from the lookup gives
                        ' ''.
                        record.County = If(countiesDict.ContainsKey(countyID), countiesDict(countyID), "")

                        record.Township = GetStringValue(reader, "Township")
                        record.Section = GetStringValue(reader, "Section")
                        record.PileLocation = GetStringValue(reader, "Pile Location")
                        record.TestedBy = GetStringValue(reader, "Tested By")
                        ' Dates come back as Nothing when NULL, so DateTested and DateReported
                        ' stay without a value instead of holding a default date.
                        record.DateTested = GetDateValue(reader, "Date Tested")
                        record.DateReported = GetDateValue(reader, "Date Reported")

                        ' Pile Type - Convert ID to name
                        Dim pileTypeID As Integer = GetIntValue(reader, "Pile Type")
                        ' Uses the same translation as the county: a pile type ID with no lookup
                        ' entry, or a NULL turned into 0, yields an empty string.
                        record.PileType = If(pileTypesDict.ContainsKey(pileTypeID), pileTypesDict(pileTypeID), "")

                        record.DateDriven = GetDateValue(reader, "Date Driven")
                        ' Many measurements such as Pile Length are taken as text through
                        ' GetStringValue. It returns trimmed text from a text column, and an empty
                        ' string for NULL or for a column GetString cannot read as text.
                        record.PileLength = GetStringValue(reader, "Pile Length")
                        record.PileCrossSectionalArea = GetStringValue(reader, "Pile Cross-Sectional Area")
                        record.WeightOfPile = GetStringValue(reader, "Weight of Pile")
                        ' Fields read through GetDoubleValue become 0.0 when NULL or
                        ' unconvertible, so a stored 0.0 cannot be told apart from a missing
                        ' reading.
                        record.EmbeddedPileLength = GetDoubleValue(reader, "Embedded Pile Length")
                        record.PileToeElevation = GetStringValue(reader, "Pile Toe Elevation")

                        ' Driving Record Data
                        record.HammerType = GetStringValue(reader, "Hammer Type")
                        record.InitialBoredHoleDepth = GetDoubleValue(reader, "Initial Bored Hole Depth")
                        ' GetIntValue goes through Convert.ToInt32, which rounds fractional values
                        ' to the nearest integer with ties to even, so 2.5 becomes 2 and 3.5
                        ' becomes 4.
                        record.EffectiveWeightOfHammer = GetIntValue(reader, "Effective Weight of Hammer")
                        record.WeightOfCap = GetStringValue(reader, "Weight of Cap")
                        record.WeightOfAnvil = GetStringValue(reader, "Weight of Anvil")
                        record.HammerStroke = GetDoubleValue(reader, "Hammer Stroke")
                        record.HammerEnergy = GetStringValue(reader, "Hammer Energy")
                        record.NumberOfHammerBlowsPerFootOfPilePenetration = GetDoubleValue(reader, "Number of Hammer Blows per Foot of Pile Penetration")

                        ' Static Load Test Data
                        record.DesignLoad = GetIntValue(reader, "Design Load")
                        record.MaximumAppliedLoad = GetDoubleValue(reader, "Maximum Applied Load")
                        record.HighestGaugeReading = GetDoubleValue(reader, "Highest Gauge Reading")
                        record.ReboundTimeDuration = GetStringValue(reader, "Rebound Time Duration")
                        record.ReboundGaugeReading = GetStringValue(reader, "Rebound Gauge Reading")
                        ' As an Integer field, a stored capacity of 120.6 is read as 121, and NULL
                        ' reads as 0.
                        record.DavissonPileCapacity = GetIntValue(reader, "Davisson Pile Capacity")
                        record.StaticLoadTestRemarks = GetStringValue(reader, "Static Load Test Remarks")

                        ' Static Capacity
                        record.FormulaBearing = GetStringValue(reader, "Formula Bearing")
                        record.BlueBookCapacity = GetStringValue(reader, "Blue Book Capacity")
                        record.SPTCapacity = GetStringValue(reader, "SPT Capacity")
                        record.AlphaCapacity = GetStringValue(reader, "Alpha Capacity")
                        record.BetaCapacity = GetStringValue(reader, "Beta Capacity")
                        record.NordlandCapacity = GetStringValue(reader, "Nordland Capacity")

                        ' Dynamic Capacity
                        record.WEAPCapacity = GetStringValue(reader, "WEAP Capacity")
                        record.WEAPQuakeShaft = GetStringValue(reader, "WEAP Quake (Shaft)")
                        record.WEAPQuakeTip = GetStringValue(reader, "WEAP Quake (Tip)")
                        record.WEAPDampingShaft = GetStringValue(reader, "WEAP Damping (Shaft)")
                        record.WEAPDampingTip = GetStringValue(reader, "WEAP Damping (Tip)")
                        record.PDACapacity = GetStringValue(reader, "PDA Capacity")
                        record.PDACaseDamping = GetStringValue(reader, "PDA Case Damping")
                        record.CAPWAPCapacity = GetStringValue(reader, "CAPWAP Capacity")
                        record.SmithDampingFactorShaft = GetStringValue(reader, "Smith Damping Factor (Shaft)")
                        record.SmithDampingFactorToe = GetStringValue(reader, "Smith Damping Factor (Toe)")
                        record.QuakeShaft = GetStringValue(reader, "Quake (Shaft)")
                        record.QuakeToe = GetStringValue(reader, "Quake (Toe)")
                        record.CaseDampingFactorShaft = GetStringValue(reader, "Case Damping Factor (Shaft)")
                        record.CaseDampingFactorToe = GetStringValue(reader, "Case Damping Factor (Toe)")
                        record.ENRCapacity = GetStringValue(reader, "ENR Capacity")
                        record.ModifiedENRCapacity = GetStringValue(reader, "Modified ENR Capacity")
                        record.GatesCapacity = GetStringValue(reader, "Gates Capacity")
                        record.FHWAModifiedGatesCapacity = GetStringValue(reader, "FHWA Modified Gates Capacity")
                        record.JanbuCapacity = GetStringValue(reader, "Janbu Capacity")
                        record.PCUBCCapacity = GetStringValue(reader, "PCUBC Capacity")
                        record.WSDOTCapacity = GetStringValue(reader, "WSDOT Capacity")

                        ' Monitoring
                        record.PDAMonitoring = GetBoolValue(reader, "PDA Monitoring")
                        record.EODCapacity = GetStringValue(reader, "EOD Capacity")
                        ' Each restrike capacity is text paired with a nullable date/time. A
                        ' missing date is Nothing, while a missing capacity is an empty string.
                        record.EODDateTime = GetDateValue(reader, "EOD Date/Time")
                        record.CapacityAfter1stRestrike = GetStringValue(reader, "Capacity After 1st Restrike")
                        record.FirstRestrikeDateTime = GetDateValue(reader, "1st Restrike Date/Time")
                        record.CapacityAfter2ndRestrike = GetStringValue(reader, "Capacity After 2nd Restrike")
                        record.SecondRestrikeDateTime = GetDateValue(reader, "2nd Restrike Date/Time")
                        record.CapacityAfter3rdRestrike = GetStringValue(reader, "Capacity After 3rd Restrike")
                        record.ThirdRestrikeDateTime = GetDateValue(reader, "3rd Restrike Date/Time")
                        record.CapacityAfter4thRestrike = GetStringValue(reader, "Capacity After 4th Restrike")
                        record.FourthRestrikeDateTime = GetDateValue(reader, "4th Restrike Date/Time")
                        record.CapacityAfter5thRestrike = GetStringValue(reader, "Capacity After 5th Restrike")
                        record.FifthRestrikeDateTime = GetDateValue(reader, "5th Restrike Date/Time")
                        record.CapacityAfter6thRestrike = GetStringValue(reader, "Capacity After 6th Restrike")
                        record.SixthRestrikeDateTime = GetDateValue(reader, "6th Restrike Date/Time")

                        ' Soil Profile Data - Convert classification ID to type
                        Dim classificationID As Integer = GetIntValue(reader, "Test Site Soil Classification")
                        ' Soil classification uses the same ID-to-name translation, and an empty
                        ' lookup dictionary makes this field an empty string for every record.
                        record.TestSiteSoilClassification = If(soilClassDict.ContainsKey(classificationID), soilClassDict(classificationID), "")

                        record.TotalSoilProfileThickness = GetStringValue(reader, "Total Soil Profile Thickness")
                        record.TotalSkinFriction = GetStringValue(reader, "Total Skin Friction")
                        record.TheoreticalEndBearing = GetStringValue(reader, "Theoretical End Bearing")
                        record.TheoreticalPileCapacity = GetStringValue(reader, "Theoretical Pile Capacity")
                        record.FactorOfSafety = GetDoubleValue(reader, "Factor of Safety")
                        record.WaterTableLocation = GetStringValue(reader, "Water Table Location")

                        ' Borehole Information
                        record.TotalNumberOfBoreholes = GetStringValue(reader, "Total Number of Boreholes")
                        record.BoreholesWithSPTData = GetStringValue(reader, "Boreholes With SPT Data")
                        ' Yes/No columns go through GetBoolValue, where NULL gives False, so an
                        ' unset flag reads the same as an explicit No.
                        record.BoreholeAtTestPileLocation = GetBoolValue(reader, "Borehole at Test Pile Location")
                        record.BoreholeNumbersAtTestPileLocation = GetStringValue(reader, "Borehole Numbers at Test Pile Location")
                        record.SPTAtTestPileLocation = GetStringValue(reader, "SPT at Test Pile Location")

                        ' Other Pertinent Information
                        record.CPTTest = GetBoolValue(reader, "CPT Test")
                        record.BST = GetBoolValue(reader, "BST")
                        record.PressureCells = GetBoolValue(reader, "Pressure Cells")
                        record.PressureCellData = GetStringValue(reader, "Pressure Cell Data")
                        record.ConePenetrationTestCPTData = GetStringValue(reader, "Cone Penetration Test (CPT) Data")
                        record.BoreholeShearTestBSTData = GetStringValue(reader, "Borehole Shear Test (BST) Data")
                        record.NumberOfPressureCellsUsed = GetStringValue(reader, "Number of Pressure Cells Used")
                        record.DepthsOfPressureCells = GetStringValue(reader, "Depths of Pressure Cells")
                        record.NumberOfBSTs = GetStringValue(reader, "Number of BSTs")
                        record.DepthsOfBSTs = GetStringValue(reader, "Depths of BSTs")
                        record.NumberOfPorePressureDissipationTests = GetStringValue(reader, "Number of Pore Pressure Dissipation Tests")
                        record.NumberOfCPTSoundings = GetStringValue(reader, "Number of CPT Soundings")

                        ' Recordkeeping
                        record.RecordComplete = GetBoolValue(reader, "Record Complete")
                        record.RecordComments = GetStringValue(reader, "Record Comments")
                        ' This field is read as a Boolean too. If the stored value cannot be
                        ' converted by Convert.ToBoolean, the helper's catch makes it False.
                        record.LoadTestReliabilityClassification = GetBoolValue(reader, "Load Test Reliability Classification")
                        record.UsableStaticTest = GetBoolValue(reader, "Usable-Static Test")
                        record.UsableDynamicTest = GetBoolValue(reader, "Usable-Dynamic Test")

                        ' Attachments
                        record.Attachment1 = GetStringValue(reader, "Attachments (1)")
                        ' Each attachment slot is read separately as text, and an empty slot is an
                        ' empty string, not Nothing.
                        record.Attachment2 = GetStringValue(reader, "Attachments (2)")
                        record.Attachment3 = GetStringValue(reader, "Attachments (3)")
                        record.Attachment4 = GetStringValue(reader, "Attachments (4)")
                        record.Attachment5 = GetStringValue(reader, "Attachments (5)")
                        record.Attachment6 = GetStringValue(reader, "Attachments (6)")
                    Else
                        ' This is thrown inside the Try, so the caller sees it wrapped. For record
                        ' 5 the message becomes 'Error importing PILOT load test record 5: Record
                        ' ID 5 not found in database'.
                        Throw New Exception($"Record ID {recordID} not found in database")
                    End If
                End Using
            End Using

            ' Load related tables
            record.StaticLoadTestResults = LoadStaticLoadTestResults(conn, recordID)
            ' The child tables are queried only after the main reader's Using block has disposed
            ' it, so this method has no reader of its own still open. LoadStaticLoadTestResults
            ' raises on error, which fails the whole import, while the soil profile and borehole
            ' loaders print and return partial lists.
            record.AverageSoilProfile = LoadAverageSoilProfile(conn, recordID)
            record.BoreholeSPTInformation = LoadBoreholeSPTInformation(conn, recordID)

            Return record
        Catch ex As Exception
            ' Errors from inside the Try gain one more prefix, including those already wrapped by
            ' LoadStaticLoadTestResults, so their messages nest two levels deep.
            Throw New Exception($"Error importing PILOT load test record {recordID}: {ex.Message}", ex)
        End Try
    End Function

    ''' <summary>
    ''' Load static load test results for a given record ID.
    ''' </summary>
    ''' <param name="conn">Open database connection</param>
    ''' <param name="recordID">Record ID to load data for</param>
    ''' <returns>List of StaticLoadTestResult objects</returns>
    Public Function LoadStaticLoadTestResults(conn As OleDbConnection, recordID As Integer) As List(Of StaticLoadTestResult)
        Dim results As New List(Of StaticLoadTestResult)

        Try
            ' Rows come back in ascending ID order, and the list keeps that order.
            Dim sql As String = "SELECT 
            ID,
            [Record ID],
            [Load (Tons)],
            [Gauge Reading (in)]
        FROM [Static Load Test Results]
        WHERE [Record ID] = ?
        ORDER BY ID"

            Using cmd As New OleDbCommand(sql, conn)
                ' This parameter is typed explicitly as Integer, unlike in the other loaders, but
                ' either form binds by position to the single '?'.
                cmd.Parameters.Add("@RecordID", OleDbType.Integer).Value = recordID

                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim result As New StaticLoadTestResult()

                        result.ID = GetIntValue(reader, "ID")
                        result.RecordID = GetIntValue(reader, "Record ID")
                        ' A NULL load or gauge reading becomes 0.0, so a missing point shows up as
                        ' a zero entry and is not skipped.
                        result.LoadTons = GetDoubleValue(reader, "Load (Tons)")
                        result.GaugeReadingInches = GetDoubleValue(reader, "Gauge Reading (in)")

                        results.Add(result)
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' On failure the rows read so far are discarded, because the exception leaves the
            ' method before the partial list is returned.
            Throw New Exception($"Error loading static load test results for record {recordID}: {ex.Message}", ex)
        End Try

        Return results
    End Function

    ''' <summary>
    ''' Load average soil profile data for a given record ID.
    ''' </summary>
    ''' <param name="conn">Open database connection</param>
    ''' <param name="recordID">Record ID to load data for</param>
    ''' <returns>List of AverageSoilProfileLayer objects</returns>
    Public Function LoadAverageSoilProfile(conn As OleDbConnection, recordID As Integer) As List(Of AverageSoilProfileLayer)
        Dim layers As New List(Of AverageSoilProfileLayer)

        Try
            ' Layers come back sorted by Soil Layer, and the list keeps that order.
            Dim sql As String = "SELECT 
                ID,
                [Record ID],
                [Soil Layer],
                [Material Description],
                Thickness,
                NAVG,
                [Unit Friction],
                [Total Friction]
            FROM [Average Soil Profile]
            WHERE [Record ID] = ?
            ORDER BY [Soil Layer]"

            Using cmd As New OleDbCommand(sql, conn)
                cmd.Parameters.AddWithValue("@RecordID", recordID)

                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim layer As New AverageSoilProfileLayer()

                        layer.ID = GetIntValue(reader, "ID")
                        layer.RecordID = GetIntValue(reader, "Record ID")
                        layer.SoilLayer = GetIntValue(reader, "Soil Layer")
                        layer.MaterialDescription = GetStringValue(reader, "Material Description")
                        layer.Thickness = GetDoubleValue(reader, "Thickness")
                        ' NAVG and both friction values are kept as text, so they can be empty
                        ' strings when NULL.
                        layer.NAVG = GetStringValue(reader, "NAVG")
                        layer.UnitFriction = GetStringValue(reader, "Unit Friction")
                        layer.TotalFriction = GetStringValue(reader, "Total Friction")

                        layers.Add(layer)
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' Errors are printed and the method falls through to return the layers added before
            ' the failure. A failure midway gives a shorter list, and the console line is the only
            ' sign of it.
            Console.WriteLine($"Error loading average soil profile for record {recordID}: {ex.Message}")
        End Try

        Return layers
    End Function

    ''' <summary>
    ''' Load borehole SPT information for a given record ID.
    ''' </summary>
    ''' <param name="conn">Open database connection</param>
    ''' <param name="recordID">Record ID to load data for</param>
    ''' <returns>List of BoreholeSPTInfo objects</returns>
    Public Function LoadBoreholeSPTInformation(conn As OleDbConnection, recordID As Integer) As List(Of BoreholeSPTInfo)
        Dim sptInfo As New List(Of BoreholeSPTInfo)

        Try
            ' Rows are sorted by Borehole Number and then by ascending Depth, which keeps each
            ' borehole's rows together in the returned list.
            Dim sql As String = "SELECT 
                ID,
                [Record ID],
                [Borehole Number],
                [Soil Layer],
                Description,
                Depth,
                [Average SPT Value]
            FROM [Borehole/SPT Information]
            WHERE [Record ID] = ?
            ORDER BY [Borehole Number], Depth"

            Using cmd As New OleDbCommand(sql, conn)
                cmd.Parameters.AddWithValue("@RecordID", recordID)

                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim info As New BoreholeSPTInfo()

                        info.ID = GetIntValue(reader, "ID")
                        info.RecordID = GetIntValue(reader, "Record ID")
                        info.BoreholeNumber = GetStringValue(reader, "Borehole Number")
                        info.SoilLayer = GetIntValue(reader, "Soil Layer")
                        info.Description = GetStringValue(reader, "Description")
                        info.Depth = GetDoubleValue(reader, "Depth")
                        info.AverageSPTValue = GetDoubleValue(reader, "Average SPT Value")

                        sptInfo.Add(info)
                    End While
                End Using
            End Using
        Catch ex As Exception
            ' As with the soil profile, errors are printed and the rows read so far are returned.
            Console.WriteLine($"Error loading borehole SPT information for record {recordID}: {ex.Message}")
        End Try

        Return sptInfo
    End Function

    ' Helper functions to safely get database values
    Private Function GetStringValue(reader As OleDbDataReader, fieldName As String) As String
        ' Every lookup is by column name through GetOrdinal, which raises for an unknown name. The
        ' catch turns that, and any read error, into an empty string.
        Try
            Dim ordinal As Integer = reader.GetOrdinal(fieldName)
            If reader.IsDBNull(ordinal) Then Return ""
            ' GetString does not convert other types, so a numeric or date column raises here and
            ' also ends as an empty string. Text values have surrounding spaces trimmed.
            Return reader.GetString(ordinal).Trim()
        Catch
            Return ""
        End Try
    End Function

    Private Function GetIntValue(reader As OleDbDataReader, fieldName As String) As Integer
        Try
            Dim ordinal As Integer = reader.GetOrdinal(fieldName)
            If reader.IsDBNull(ordinal) Then Return 0
            ' Convert.ToInt32 accepts numeric types, Booleans and numeric text. A value outside
            ' the Integer range or non-numeric text raises, and the catch returns 0.
            Return Convert.ToInt32(reader(ordinal))
        Catch
            Return 0
        End Try
    End Function

    Private Function GetDoubleValue(reader As OleDbDataReader, fieldName As String) As Double
        Try
            Dim ordinal As Integer = reader.GetOrdinal(fieldName)
            If reader.IsDBNull(ordinal) Then Return 0.0
            ' Numeric text is parsed with the current culture, and text that does not parse
            ' returns 0.0 through the catch.
            Return Convert.ToDouble(reader(ordinal))
        Catch
            Return 0.0
        End Try
    End Function

    Private Function GetBoolValue(reader As OleDbDataReader, fieldName As String) As Boolean
        Try
            Dim ordinal As Integer = reader.GetOrdinal(fieldName)
            If reader.IsDBNull(ordinal) Then Return False
            ' Convert.ToBoolean maps any nonzero number to True and zero to False.
            Return Convert.ToBoolean(reader(ordinal))
        Catch
            Return False
        End Try
    End Function

    Private Function GetDateValue(reader As OleDbDataReader, fieldName As String) As DateTime?
        Try
            Dim ordinal As Integer = reader.GetOrdinal(fieldName)
            If reader.IsDBNull(ordinal) Then Return Nothing
            ' Return Nothing in a DateTime? function gives a Nullable with no value, not
            ' DateTime.MinValue. GetDateTime does not convert text, so a date stored as text also
            ' yields Nothing.
            Return reader.GetDateTime(ordinal)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Import all load test records from PILOT database.
    ''' </summary>
    ''' <param name="dbPath">Full path to the PILOTData.accdb file</param>
    ''' <param name="progressCallback">Optional progress callback</param>
    ''' <returns>List of PILOTLoadTestRecord objects</returns>
    Public Function ImportAllPILOTLoadTests(dbPath As String,
                                           Optional progressCallback As Action(Of Integer, Integer, String) = Nothing) As List(Of PILOTLoadTestRecord)
        ' Only records that imported without error are added to this list, so its Count can be
        ' lower than the number of rows in the test list.
        Dim records As New List(Of PILOTLoadTestRecord)

        ' CreatePILOTConnection and Open sit outside any Try here, so a connection failure reaches
        ' the caller. The Using disposes the connection even if a later step raises.
        Using conn As OleDbConnection = CreatePILOTConnection(dbPath)
            conn.Open()

            ' Pre-load lookup tables
            Dim pileTypesDict As Dictionary(Of Integer, String) = LoadPileTypes(conn)
            ' The three lookups are loaded once and shared by every ImportPILOTLoadTest call. A
            ' failure loading pile types ends the whole import, while the other two loaders return
            ' whatever they could read.
            Dim soilClassDict As Dictionary(Of Integer, String) = LoadSoilClassifications(conn)
            Dim countiesDict As Dictionary(Of Integer, String) = LoadIowaCounties(conn)

            ' The test list supplies the IDs and the import order, and each row becomes one
            ' ImportPILOTLoadTest call with its own set of queries.
            Dim testList As DataTable = GetPILOTTestList(conn)
            Dim totalTests As Integer = testList.Rows.Count
            Dim processedTests As Integer = 0

            For Each row As DataRow In testList.Rows
                ' The counter is incremented before the callback, so with 3 tests the callback
                ' sees (1,3), (2,3), (3,3) whether or not the imports fail.
                processedTests += 1
                ' CInt on the ID runs outside the Try, so a NULL ID in the list raises out of the
                ' loop and ends the whole import.
                Dim recordID As Integer = CInt(row("ID"))
                Dim labNumber As String = If(IsDBNull(row("Lab Number")), "", row("Lab Number").ToString())

                Try
                    If progressCallback IsNot Nothing Then
                        ' The callback runs inside the Try, so an exception it throws is printed
                        ' and that record is skipped like a failed import.
                        progressCallback(processedTests, totalTests, $"Importing test {labNumber} ({processedTests} of {totalTests})")
                    End If

                    Dim record As PILOTLoadTestRecord = ImportPILOTLoadTest(conn, recordID, pileTypesDict, soilClassDict, countiesDict)
                    records.Add(record)

                Catch ex As Exception
                    ' A failure here is only printed, and the loop goes on to the next ID.
                    Console.WriteLine($"Error importing test ID {recordID} ({labNumber}): {ex.Message}")
                End Try
            Next

            conn.Close()
        End Using

        Return records
    End Function

End Module
