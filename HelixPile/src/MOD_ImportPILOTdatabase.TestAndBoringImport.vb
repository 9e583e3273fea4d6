Imports System.Data.OleDb
Imports System.Text.RegularExpressions


Partial Module MOD_ImportPILOTdatabase

#Region "Main Import Methods"

    ''' <summary>
    ''' Import pile load test records with filtering options
    ''' </summary>
    Public Function ImportFilteredPILOTLoadTests(dbPath As String,
                                               Optional usableStaticOnly As Boolean = False,
                                               Optional usableDynamicOnly As Boolean = False,
                                               Optional recordCompleteOnly As Boolean = False,
                                               Optional pileTypes As List(Of String) = Nothing,
                                               Optional soilClassifications As List(Of String) = Nothing,
                                               Optional progressCallback As Action(Of Integer, Integer, String) = Nothing) As List(Of PILOTLoadTestRecord)

        Dim importedTests As New List(Of PILOTLoadTestRecord)()

        Using connection = CreatePILOTConnection(dbPath)
            connection.Open()

            ' Load lookup tables
            Dim pileTypeLookup = LoadPileTypes(connection)
            ' Lookup tables are loaded once and shared by every record import on the same open
            ' connection.
            Dim soilClassLookup = LoadSoilClassifications(connection)
            Dim iowaCounties = LoadIowaCounties(connection)

            ' Build filter conditions
            Dim filterConditions As String = "SELECT ID FROM [Pile Load Test Records] WHERE 1=1"

            ' Each filter adds a fixed literal clause. The "WHERE 1=1" base lets every clause
            ' start with AND.
            If usableStaticOnly Then
                filterConditions &= " AND [Usable-Static Test] = True"
            End If

            If usableDynamicOnly Then
                filterConditions &= " AND [Usable-Dynamic Test] = True"
            End If

            If recordCompleteOnly Then
                filterConditions &= " AND [Record Complete] = True"
            End If

            ' Get list of record IDs that match filters
            Dim testIDs As New List(Of Integer)()

            Using command As New OleDbCommand(filterConditions, connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' GetInt32 requires the ID column to be a 32-bit integer, otherwise the
                        ' read throws.
                        testIDs.Add(CInt(reader.GetInt32(0)))
                    End While
                End Using
            End Using

            ' Import each record and filter by pile type and soil classification
            Dim totalCount As Integer = testIDs.Count
            Dim currentCount As Integer = 0

            For Each testID In testIDs
                currentCount += 1

                ' A record that fails to load is logged and skipped, and the loop continues.
                Try
                    Dim loadTest = ImportPILOTLoadTest(connection, testID, pileTypeLookup, soilClassLookup, iowaCounties)

                    ' Apply pile type and soil classification filters
                    Dim includeRecord As Boolean = True

                    ' Pile type and soil filters run after each record is fully loaded. A Nothing
                    ' or empty list applies no filter.
                    If pileTypes IsNot Nothing AndAlso pileTypes.Count > 0 Then
                        If Not pileTypes.Contains(loadTest.PileType) Then
                            includeRecord = False
                        End If
                    End If

                    If soilClassifications IsNot Nothing AndAlso soilClassifications.Count > 0 Then

                        If Not soilClassifications.Contains(loadTest.TestSiteSoilClassification) Then
                            includeRecord = False

                        End If

                    End If

                    If includeRecord Then
                        importedTests.Add(loadTest)
                        ' Progress is reported only for included records, so currentCount can jump
                        ' between calls. Failed and excluded records still count toward
                        ' totalCount.
                        If progressCallback IsNot Nothing Then
                            progressCallback(currentCount, totalCount, $"Imported test {loadTest.LabNumber} ({importedTests.Count} selected)")
                        End If
                    End If

                Catch ex As Exception
                    ' Log error but continue with next record
                    Console.WriteLine($"Error importing test ID {testID}: {ex.Message}")
                End Try
            Next

            connection.Close()
        End Using

        Return importedTests
    End Function

    Public Function ConvertToDaldaDexLoadTest(pilotRecord As PILOTLoadTestRecord) As Object

        Throw New NotImplementedException("ConvertToDaldaDexLoadTest needs to be implemented based on your LoadTest class structure")

    End Function

    ''' <summary>
    ''' Main method to import PILOT project data into Project3D structure
    ''' </summary>
    Public Sub ImportPILOTProjectData(dbPath As String,
                                ByRef P3 As Project3D_Deep,
                                Optional testIDsToImport As List(Of Integer) = Nothing,
                                Optional usableStaticOnly As Boolean = False,
                                Optional usableDynamicOnly As Boolean = False,
                                Optional recordCompleteOnly As Boolean = False,
                            Optional askForOptimization As Boolean = True,
                            Optional SkipOptimization As Boolean = False,
                            Optional ModifyToMetric As Boolean = False)
        ' Import the requested PILOT data
        Dim importedTests As List(Of PILOTLoadTestRecord)

        If testIDsToImport IsNot Nothing AndAlso testIDsToImport.Count > 0 Then
            ' Import specific test IDs
            importedTests = ImportSpecificPILOTTests(dbPath, testIDsToImport)
        Else
            ' Import with filters
            importedTests = ImportFilteredPILOTLoadTests(dbPath, usableStaticOnly, usableDynamicOnly, recordCompleteOnly)
        End If

        ' Returns before any part of the project is changed.
        If importedTests Is Nothing OrElse importedTests.Count = 0 Then
            MessageBox.Show("No tests found matching the filter criteria.",
                       "Import Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The import writes every value in unit system 1, so existing design sections are
        ' converted to system 1 before anything is added.
        If P3.GeneralInfo.UnitSystem <> 1 Then ModifyUnitsNew(P3.GeneralInfo.UnitSystem, 1, UnitConvert, True, P3.DesignSections, False)

        P3.LoadTestRecords = Nothing
        P3.LoadTestRecordsLat = Nothing
        ' Initialize the project structure
        NonHelicalSections.Clear()
        P3.GeneralInfo.Name = "PILOT Iowa Database Import"
        P3.GeneralInfo.Description = "Imported from Iowa DOT PILOT pile load test database"
        P3.GeneralInfo.UnitSystem = 1

        ResetProjectInfo(P3.GeneralInfo, 1)

        ' Clear existing collections
        P3.Borings.Clear()
        P3.CPTlogs = New List(Of CPTlog)
        P3.SPT_Records = New List(Of SPT_Record)
        P3.Soils.Clear()

        ' FindOrCreateSoil starts searching at index 1, so this blank soil is never returned as a
        ' match.
        P3.Soils.Add(New Soil(False)) ' Add blank soil at index 0

        ' Create boring index counter
        Dim iBoring As Integer = -1

        ' Leaves exactly one design section, keeping the first if there was one, or creating it
        ' when the array is Nothing.
        ReDim Preserve P3.DesignSections(0)

        ' Process each imported test
        If importedTests.Count > 0 Then
            ' The project header fields come from the first imported test only.
            P3.GeneralInfo.Name = importedTests(0).ProjectNumber
            If importedTests(0).DateTested.HasValue Then P3.GeneralInfo.MyYear = importedTests(0).DateTested.Value.Year.ToString
            P3.GeneralInfo.MyState = "Iowa"
            P3.GeneralInfo.MyCountry = "USA"
            P3.GeneralInfo.MyCity = importedTests(0).Township & ", " & importedTests(0).County

        End If

        ResetProjectInfo(P3.DesignSections(0).ProjectInfo, 1)
        ResetProjectInfo(P3.DesignSections(0).MyInfo, 1)

        P3.GeneralInfo.Description = "Load test from PILOT DB"
        Call SetDefaultMaterials(1, P3)

        For Each testRecord In importedTests
            Try

                ' Adds one line per test, so the description lists every imported record ID.
                P3.GeneralInfo.Description += vbCrLf & "test record ID: " & testRecord.ID

                ' Import boring data
                If Not ImportBoringDataFromSPT_PILOT(testRecord, P3) Then
                    ' Runs only when the SPT-based import returns False, which happens when it
                    ' throws, for example when BoreholeSPTInformation is Nothing, or when it adds
                    ' no layer while an average soil profile is available.
                    ImportBoringDataFromPILOT(testRecord, P3)

                End If

                ' Assumes the boring calls above appended this test's boring. If neither added
                ' one, this points to the previous test's boring, or is -1 when the list is empty.
                Dim BoringPosition As Integer = P3.Borings.Count - 1

                ' Import SPT data
                ImportSPTDataFromPILOT(testRecord, P3)

                ' Import load test data
                ImportLoadTestsFromPILOT(testRecord, P3)

                ' Import pile record
                iBoring += 1

                ' iBoring counts the tests that reached this point, starting at 0. BoringPosition
                ' is a list index that is shifted by the placeholder boring at index 0, so the two
                ' numbers differ.
                ImportPilesFromPilotRevised(testRecord, P3, BoringPosition, iBoring)

            Catch ex As Exception
                ' Log error but continue
                Console.WriteLine($"Error importing PILOT test {testRecord.LabNumber}: {ex.Message}")
            End Try
        Next

        ' A count of 1 means only the blank soil at index 0 exists.
        If P3.Soils.Count <= 1 Then
            Dim soil As Soil = CreateDefaultSoil(P3)
            P3.Soils.Add(soil)
        End If

        ' Create default boring if none were created
        If P3.Borings.Count = 0 Then P3.Borings.Add(New Boring(False, False))
        If P3.Borings.Count = 1 Then CreateDefaultBoring(P3, 0)

        FixFHWAsoilsBorings(P3)

        ' Clean up boring names by removing duplicated prefixes
        CleanUpBoringNames(P3)
        CleanUpSoils(P3)

        CleanUpNonHelicalSectionNames()

        LightenDarkSoilColors(P3)

        ' Clean up load test names by removing project prefixes
        CleanUpLoadTestNamesWithDefaults(LoadTestRecords)

        ' Merge load tests for piles with same CPT location and similar depths
        MergeLoadTests(P3)

        If ModifyToMetric Then
            If P3.GeneralInfo.UnitSystem <> 2 Then
                P3.ModifyUnitsNew(P3.GeneralInfo.UnitSystem - 1, 1, UnitConvert, True, False)

            End If

        End If

        ' SkipOptimization takes precedence over the prompt.
        If SkipOptimization Then Exit Sub
        ' More than two borings means the placeholder plus at least two imported borings. With two
        ' or fewer, or with askForOptimization False, the reassignment runs without asking.
        If P3.Borings.Count > 2 And askForOptimization Then
            If MsgBox("Would you like for DaldaDex to investigate which borings and exploration methods better fit load tests?", MsgBoxStyle.YesNo, MyProgName & ": Examine best boring fitness?") = vbNo Then Exit Sub
        End If

        FHWAcleanupMethodsForBorings.ReassignBoringsOnFittness(P3, False)

    End Sub

    ''' <summary>
    ''' Import specific tests by their IDs
    ''' </summary>
    Public Function ImportSpecificPILOTTests(dbPath As String, testIDs As List(Of Integer)) As List(Of PILOTLoadTestRecord)
        Dim importedTests As New List(Of PILOTLoadTestRecord)()

        Using connection = CreatePILOTConnection(dbPath)
            connection.Open()

            Dim pileTypeLookup = LoadPileTypes(connection)
            Dim soilClassLookup = LoadSoilClassifications(connection)
            Dim iowaCounties = LoadIowaCounties(connection)

            For Each testID In testIDs
                Try
                    Dim loadTest = ImportPILOTLoadTest(connection, testID, pileTypeLookup, soilClassLookup, iowaCounties)
                    importedTests.Add(loadTest)
                    Console.WriteLine($"Imported test ID {testID}: {loadTest.LabNumber}")
                Catch ex As Exception
                    Console.WriteLine($"Error importing test ID {testID}: {ex.Message}")
                End Try
            Next

            connection.Close()
        End Using

        Return importedTests
    End Function

#End Region

#Region "Boring and Soil Data Import"

    ''' <summary>
    ''' Import boring data from PILOT database (using AverageSoilProfile)
    ''' </summary>
    Private Sub ImportBoringDataFromPILOT(testRecord As PILOTLoadTestRecord,
                                          ByRef P3 As Project3D_Deep)
        If testRecord.AverageSoilProfile IsNot Nothing AndAlso testRecord.AverageSoilProfile.Count <> 0 Then
            Try

                Dim boringName As String = $"B-{testRecord.LabNumber}"
                Dim newBoring As New Boring(False, False)
                newBoring.Name = boringName
                newBoring.X = 0 ' Coordinates not available in PILOT
                newBoring.Y = 0
                newBoring.Z = 0 ' Will be calculated from pile toe elevation

                ' Set boring properties
                newBoring.MyLayers.Clear()
                newBoring.MyLayers.Add(New SoilLayer) ' Ground surface layer

                ' Calculate boring toe depth and water table
                Dim pileToeEL As Double = 0
                Dim pileToeValue As Double

                If Not String.IsNullOrEmpty(testRecord.PileToeElevation) AndAlso
                 Double.TryParse(testRecord.PileToeElevation, pileToeValue) Then
                    ' Boring top elevation is the parsed toe elevation plus the embedded pile
                    ' length, e.g. 850 + 60 = 910. If the text does not parse, pileToeEL and Z
                    ' stay 0 and every layer elevation is measured from 0.
                    pileToeEL = pileToeValue + testRecord.EmbeddedPileLength
                    newBoring.Z = pileToeEL
                End If

                ' Set water table if available
                Dim waterTableDepth As Double = 5 ' Default

                Dim waterTableValue As Double

                ' All characters except digits, '.' and '-' are removed before parsing, e.g. "905
                ' ft" becomes 905. A zero, negative or unparseable result keeps the default depth.
                If Not String.IsNullOrEmpty(testRecord.WaterTableLocation) AndAlso
             Double.TryParse(Regex.Replace(testRecord.WaterTableLocation, "[^\d.-]", ""), waterTableValue) AndAlso
             waterTableValue > 0 Then
                    ' The value is read as an elevation and turned into a depth below the boring
                    ' top, e.g. 910 - 895 = 15. If the text says "below", the number is used as a
                    ' depth instead; a negative result keeps the default depth.
                    If testRecord.WaterTableLocation.ToLower.Contains("below") Then
                        waterTableDepth = waterTableValue
                    ElseIf pileToeEL - waterTableValue >= 0 Then
                        waterTableDepth = pileToeEL - waterTableValue
                    End If
                End If
                newBoring.DepthWaterTable = waterTableDepth

                ' Add soil layers from AverageSoilProfile
                Dim cumulativeDepth As Double = 0
                Dim layerNumber As Integer = 0

                ' Layers are stacked top-down in SoilLayer order, and cumulativeDepth is the depth
                ' to the current layer's top.
                For Each layer As AverageSoilProfileLayer In testRecord.AverageSoilProfile.OrderBy(Function(l) l.SoilLayer)

                    layerNumber += 1

                    ' FindOrCreateSoil also matches on description, so layers with the same
                    ' description share one Soil even though the number suffix differs.
                    Dim soilName As String = layer.MaterialDescription & "_" & layerNumber

                    ' Create or find soil in project
                    If String.IsNullOrEmpty(soilName) Then soilName = $"Soil Layer {layer.SoilLayer}"

                    Dim soilIndex As Integer = -1

                    Dim layerThickness As Double = layer.Thickness
                    Dim midPointDepth As Double = cumulativeDepth + (layerThickness / 2)
                    Dim aboveWaterTable As Double = Math.Max(midPointDepth - waterTableDepth, 0)
                    ' Vertical effective stress at the layer midpoint, using one total unit weight
                    ' of 0.115 and water at 0.0624 (115 pcf and 62.4 pcf written in kcf);
                    ' aboveWaterTable is the depth below the water table, floored at 0. Example:
                    ' midpoint 20, water table 5 gives 20*0.115 - 15*0.0624 = 2.3 - 0.936 = 1.364.
                    Dim mySVE As Double = (midPointDepth * 0.115) - (aboveWaterTable * 0.0624)

                    ' mySVE affects only a newly created soil. A soil matched by name or
                    ' description keeps the properties estimated for its first layer.
                    Dim mySoil As Soil = FindOrCreateSoil(P3, soilName, layer, soilIndex, layer.MaterialDescription, mySVE)

                    mySoil.Description = layer.MaterialDescription

                    If layer.NAVG IsNot Nothing Then
                        ' TryParse writes 0 when NAVG is not numeric. Because the Soil can be
                        ' shared, the last layer processed sets nSPT.
                        Double.TryParse(layer.NAVG, mySoil.nSPT)
                    End If

                    ' Add to boring
                    Dim myEL As Double = pileToeEL - cumulativeDepth

                    Dim mySoilLayer As New SoilLayer

                    ' EL is the elevation of the layer top: boring top minus the thickness of all
                    ' layers above it.
                    mySoilLayer.EL = myEL
                    mySoilLayer.LayerIndx = soilIndex

                    mySoilLayer.OCR = 1 '..assume vertically consolidated
                    If mySoil.Name.ToLower.Contains("glacial") Or mySoil.Description.ToLower.Contains("till") Then mySoilLayer.OCR = 2 '..glacially deposited
                    ' This is Jaky's Ko = 1 - sin(phi), with FR in degrees. It is recomputed on
                    ' the shared Soil for every layer that uses it.
                    mySoil.KoNC = 1 - Math.Sin(RAD(mySoil.FR))
                    mySoilLayer.Ko = Ko_nOCR(mySoil, mySoilLayer.OCR)

                    newBoring.MyLayers.Add(mySoilLayer)

                    cumulativeDepth += layerThickness

                Next

                ' Add to project
                If P3.Borings.Count = 0 Then P3.Borings.Add(New Boring(False, False))
                ' Index 0 holds a placeholder boring, added only when the list is empty, so the
                ' first imported boring lands at index 1.
                P3.Borings.Add(newBoring)

            Catch ex As Exception
                Console.WriteLine($"Error importing boring data from PILOT test {testRecord.LabNumber}: {ex.Message}")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Find or create soil
    ''' </summary>
    ''' <param name="P3"></param>
    ''' <param name="soilName"></param>
    ''' <param name="layer"></param>
    ''' <param name="iSOILindex"></param>
    ''' <returns></returns>

    Private Function FindOrCreateSoil(ByRef P3 As Project3D_Deep, soilName As String, layer As AverageSoilProfileLayer, ByRef iSOILindex As Integer, ByRef description As String, ByRef mySVE As Double) As Soil
        ' Check if soil already exists by name
        For i As Integer = 1 To P3.Soils.Count - 1
            If P3.Soils(i).Name.Equals(soilName, StringComparison.OrdinalIgnoreCase) Then
                iSOILindex = i
                Return P3.Soils(i)
            End If
        Next

        ' An empty description skips the description match, and a new soil is created.
        If description <> "" Then

            ' Check if soil already exists by description
            For i As Integer = 1 To P3.Soils.Count - 1

                If P3.Soils(i).Description.Equals(description, StringComparison.OrdinalIgnoreCase) Then
                    iSOILindex = i
                    Return P3.Soils(i)

                End If

            Next

        End If

        ' Create new soil with properties from PILOT
        Dim newSoil As New Soil(False)
        newSoil.Name = soilName
        newSoil.Description = layer.MaterialDescription
        Dim layerN As Double
        If Double.TryParse(layer.NAVG, layerN) Then newSoil.N60 = layerN

        ' Estimate soil properties based on soil type and N-value
        Dim soilClass = SoilClassifier.ClassifySoil(newSoil.Description)
        SoilClassifier.EstimateSoilProperties(newSoil, soilClass, newSoil.N60, mySVE)
        newSoil.Color = SoilColorAssignment.GetSoilColor(newSoil)
        ' These fallbacks apply only where the estimator left a property at zero.
        If newSoil.gt = 0 Then newSoil.gt = 120
        If newSoil.gd = 0 Then newSoil.gd = 115
        If newSoil.FR = 0 Then newSoil.FR = 30
        If newSoil.E = 0 Then newSoil.E = 500

        ' Add to project
        P3.Soils.Add(newSoil)
        iSOILindex = P3.Soils.Count - 1

        Return newSoil

    End Function

    Private Function FindOrCreateSoil(ByRef P3 As Project3D_Deep, soilName As String, layer As BoreholeSPTInfo, ByRef iSOILindex As Integer, ByRef description As String, ByRef MySVE As Double) As Soil

        ' Check if soil already exists
        For i As Integer = 1 To P3.Soils.Count - 1
            If P3.Soils(i).Name.Equals(soilName, StringComparison.OrdinalIgnoreCase) Then
                iSOILindex = i
                Return P3.Soils(i)
            End If
        Next

        If description <> "" Then

            ' Check if soil already exists by description
            For i As Integer = 1 To P3.Soils.Count - 1

                If P3.Soils(i).Description.Equals(description, StringComparison.OrdinalIgnoreCase) Then
                    iSOILindex = i
                    Return P3.Soils(i)

                End If

            Next

        End If

        ' Create new soil with Iowa-specific adjustments
        Dim adjuster As New SoilColorAssignment.RegionalSoilAdjustment()
        Dim newSoil As New Soil(False)
        newSoil.Name = soilName
        newSoil.Description = layer.Description
        newSoil.N60 = layer.AverageSPTValue

        ' Apply Iowa-specific SPT adjustments
        Dim region = SoilColorAssignment.RegionalSoilAdjustment.Region.Iowa
        Dim sptRange = SoilColorAssignment.RegionalSoilAdjustment.GetAdjustedSPTRange(layer.Description, region)

        ' Use regional adjustment if no N60 value available
        If newSoil.N60 = 0 OrElse newSoil.N60 < sptRange.Min OrElse newSoil.N60 > sptRange.Max Then
            ' A fresh soil's N60 is replaced by the regional mean when it is zero or outside the
            ' adjusted regional range.
            newSoil.N60 = sptRange.Mean
        End If

        ' Estimate soil properties with regional adjustments
        Dim soilClass = SoilClassifier.ClassifySoil(newSoil.Description)
        SoilClassifier.EstimateSoilProperties(newSoil, soilClass, newSoil.N60, MySVE)

        ' Apply regional Su adjustment for clay soils
        If newSoil.SoilType = 1 Then
            ' Only SoilType 1 gets the regional Su. A result of zero or less keeps the estimated
            ' Su.
            Dim adjustedSoilClass = SoilColorAssignment.RegionalSoilAdjustment.GetAdjustedSoilClassification(
                newSoil.N60, layer.Description, region)
            Dim adjustedSu = SoilColorAssignment.RegionalSoilAdjustment.GetAdjustedUndrainedShearStrength(
                adjustedSoilClass, newSoil.N60, region)
            If adjustedSu > 0 Then newSoil.Su = adjustedSu
        End If

        newSoil.Color = SoilColorAssignment.GetSoilColor(newSoil)
        If newSoil.gt = 0 Then newSoil.gt = 120
        If newSoil.gd = 0 Then newSoil.gd = 115
        If newSoil.FR = 0 Then newSoil.FR = 30
        If newSoil.E = 0 Then newSoil.E = 500

        P3.Soils.Add(newSoil)
        iSOILindex = P3.Soils.Count - 1
        Return newSoil

    End Function

    ''' <summary>
    ''' Estimate soil properties from SPT N-value
    ''' </summary>
    ''' <param name="soil"></param>
    ''' <param name="nValue"></param>

    Private Sub EstimateSoilPropertiesFromSPT(ByRef soil As Soil, nValue As Double)
        ' Basic correlations for Iowa soils
        If nValue < 4 Then
            ' Very soft/loose
            soil.gt = 100 : soil.gd = 95 : soil.FR = 28 : soil.Su = 250 : soil.E = 200
        ElseIf nValue < 10 Then
            ' Soft/loose  
            soil.gt = 110 : soil.gd = 105 : soil.FR = 30 : soil.Su = 500 : soil.E = 400
        ElseIf nValue < 30 Then
            ' Medium/dense
            soil.gt = 120 : soil.gd = 115 : soil.FR = 32 : soil.Su = 1000 : soil.E = 800
        ElseIf nValue < 50 Then
            ' Dense/stiff
            soil.gt = 130 : soil.gd = 125 : soil.FR = 35 : soil.Su = 2000 : soil.E = 1500
        Else
            ' Very dense/hard
            soil.gt = 135 : soil.gd = 130 : soil.FR = 38 : soil.Su = 3000 : soil.E = 2500
        End If
    End Sub

    ''' <summary>
    ''' Import SPT data from PILOT database and create SPT_Record
    ''' </summary>
    ''' <param name="testRecord"></param>
    ''' <param name="P3"></param>
    ''' <returns></returns>

    Private Function ImportSPTDataFromPILOT(testRecord As PILOTLoadTestRecord,
                                            ByRef P3 As Project3D_Deep) As Integer
        If testRecord.BoreholeSPTInformation Is Nothing OrElse testRecord.BoreholeSPTInformation.Count = 0 Then
            Return -1
        End If

        Try
            ' Get or create the boring for this test
            Dim boringName As String = $"B-{testRecord.LabNumber}"
            Dim boring As Boring = Nothing
            Dim iBoring As Integer = -1

            For j = 0 To P3.Borings.Count - 1
                ' Matches the "B-" & LabNumber name built by the boring import, so this finds the
                ' boring just created for this test.
                If P3.Borings(j).Name = boringName Then
                    boring = P3.Borings(j)
                    iBoring = j
                    Exit For
                End If
            Next

            If boring Is Nothing Then
                ' Boring should have been created by ImportBoringDataFromSPT_PILOT
                ' If not found, return error
                Return -1
            End If

            ' Check if SPT record already exists for this boring
            If P3.SPT_Records IsNot Nothing AndAlso P3.SPT_Records.Count > 0 Then
                ' Keeps one SPT record per boring name. Tests that share a LabNumber reuse the
                ' first record.
                For j = 0 To P3.SPT_Records.Count - 1
                    If P3.SPT_Records(j).Name = boringName Then
                        ' SPT record already exists, return its index
                        Return j
                    End If
                Next
            End If

            ' Create new SPT record
            Dim sptRecord As New SPT_Record
            sptRecord.Name = boringName
            ' Hammer efficiency is set as a percentage.
            sptRecord.nEfficiency = 70

            ' Set SPT record properties from BoreholeSPTInformation
            Dim cumulativeDepth As Double = 0
            For Each sptInfo As BoreholeSPTInfo In testRecord.BoreholeSPTInformation.OrderBy(Function(x) x.SoilLayer)
                ' Calculate midpoint depth for this SPT measurement
                Dim layerThickness As Double = sptInfo.Depth
                Dim midPointDepth As Double = cumulativeDepth + (layerThickness / 2)

                ' Add SPT data point if available
                If sptInfo.AverageSPTValue > 0 Then
                    sptRecord.AddPoint(midPointDepth, sptInfo.AverageSPTValue, 0)
                End If

                cumulativeDepth += layerThickness
            Next

            ' Only add if we have valid data
            If sptRecord.DP IsNot Nothing AndAlso sptRecord.DP.GetUpperBound(0) >= 0 Then
                P3.SPT_Records.Add(sptRecord)
                Return P3.SPT_Records.Count - 1
            End If

            ' No valid data found
            Return -1

        Catch ex As Exception
            Console.WriteLine($"Error importing SPT data from PILOT test {testRecord.LabNumber}: {ex.Message}")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Import boring data from PILOT database (alternative using BoreholeSPTInformation)
    ''' </summary>

    Private Function ImportBoringDataFromSPT_PILOT(testRecord As PILOTLoadTestRecord,
                                             ByRef P3 As Project3D_Deep) As Boolean
        ' Returns True whenever no exception occurs, except when no layer was added and an
        ' average soil profile is available.
        Try

            Dim boringName As String = $"B-{testRecord.LabNumber}"
            Dim newBoring As New Boring(False, False)
            newBoring.Name = boringName
            newBoring.X = 0 ' Coordinates not available in PILOT
            newBoring.Y = 0
            newBoring.Z = 0 ' Will be calculated from pile toe elevation

            ' Set boring properties
            newBoring.MyLayers.Clear()
            newBoring.MyLayers.Add(New SoilLayer) ' Ground surface layer

            ' Calculate boring toe depth and water table
            Dim pileToeEL As Double = 0

            If Not String.IsNullOrEmpty(testRecord.PileToeElevation) AndAlso
             Double.TryParse(testRecord.PileToeElevation, pileToeEL) Then
                pileToeEL = pileToeEL + testRecord.EmbeddedPileLength
                newBoring.Z = pileToeEL
            End If

            ' Set water table if available
            Dim waterTableDepth As Double = 15 ' Default

            Dim waterTableValue As Double

            If Not String.IsNullOrEmpty(testRecord.WaterTableLocation) AndAlso
         Double.TryParse(Regex.Replace(testRecord.WaterTableLocation, "[^\d.-]", ""), waterTableValue) AndAlso
         waterTableValue > 0 Then
                ' Read as an elevation first, e.g. 910 - 895 = 15. If the text says "below", the
                ' number is used as a depth instead; a negative result keeps the default depth.
                If pileToeEL - waterTableValue >= 0 Then waterTableDepth = pileToeEL - waterTableValue

                If testRecord.WaterTableLocation.ToLower.Contains("below") Then
                    waterTableDepth = waterTableValue

                End If

            End If
            newBoring.DepthWaterTable = waterTableDepth

            ' Add soil layers from BoreholeSPTInformation
            Dim cumulativeDepth As Double = 0
            Dim layerNumber As Integer = 0
            Dim lastRow As Integer = -1

            Dim lastIndex As Integer = testRecord.BoreholeSPTInformation.Count - 1

            For Each layer As BoreholeSPTInfo In testRecord.BoreholeSPTInformation

                lastRow += 1 '0-based

                ' Rows with an empty description add no layer, but their Depth is still added to
                ' cumulativeDepth. Unlike the SPT record, rows are taken in list order, not
                ' sorted by SoilLayer.
                If layer.Description <> "" Then

                    layerNumber += 1

                    Dim soilName As String = layer.Description & "_" & layerNumber

                    ' Create or find soil in project
                    If String.IsNullOrEmpty(soilName) Then soilName = $"Soil Layer {layer.SoilLayer}"

                    Dim soilIndex As Integer = -1

                    Dim layerThickness As Double = layer.Depth
                    Dim midPointDepth As Double = cumulativeDepth + (layerThickness / 2)
                    Dim aboveWaterTable As Double = Math.Max(midPointDepth - waterTableDepth, 0)
                    ' Same effective stress estimate as the average-profile import: 0.115 per unit
                    ' depth, less 0.0624 per unit depth below the water table. Example: midpoint
                    ' 10, water table 15 gives 10*0.115 = 1.15, with no water term.
                    Dim mySVE As Double = (midPointDepth * 0.115) - (aboveWaterTable * 0.0624)

                    Dim mySoil As Soil = FindOrCreateSoil(P3, soilName, layer, soilIndex, layer.Description, mySVE)

                    mySoil.Description = layer.Description

                    If layer.AverageSPTValue <> 0 Then
                        Double.TryParse(CStr(layer.AverageSPTValue), mySoil.nSPT)
                    End If

                    ' Add to boring
                    Dim myEL As Double = pileToeEL - cumulativeDepth

                    Dim mySoilLayer As New SoilLayer

                    mySoilLayer.EL = myEL
                    mySoilLayer.LayerIndx = soilIndex

                    mySoilLayer.OCR = 1 '..assume vertically consolidated
                    If mySoil.Name.ToLower.Contains("glacial") Or mySoil.Description.ToLower.Contains("till") Then mySoilLayer.OCR = 2 '..glacially deposited
                    mySoil.KoNC = 1 - Math.Sin(RAD(mySoil.FR))
                    mySoilLayer.Ko = Ko_nOCR(mySoil, mySoilLayer.OCR)

                    newBoring.MyLayers.Add(mySoilLayer)

                End If

                cumulativeDepth += layer.Depth

            Next

            ' Add to project
            If layerNumber = 0 AndAlso testRecord.AverageSoilProfile IsNot Nothing AndAlso testRecord.AverageSoilProfile.Count <> 0 Then Return False
            If P3.Borings.Count = 0 Then P3.Borings.Add(New Boring(False, False))
            ' Index 0 holds a placeholder boring, so the first imported boring lands at index 1.
            P3.Borings.Add(newBoring)
            Return True

        Catch ex As Exception
            Console.WriteLine($"Error importing boring data from PILOT test {testRecord.LabNumber}: {ex.Message}")
            Return False
        End Try
    End Function

#End Region

End Module
