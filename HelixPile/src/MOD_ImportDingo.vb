Imports HelixPile.ModMain
Imports System.IO

Partial Module MOD_ImportDingo

	''' <summary>
	''' Throws when the dictionary is Nothing. A missing key returns defaultValue, which is Nothing
	''' unless the caller passes one.
	''' </summary>
	<System.Runtime.CompilerServices.Extension> Public Function GetValueOrDefault(Of TKey, TValue)(dict As Dictionary(Of TKey, TValue), key As TKey, Optional defaultValue As TValue = Nothing) As TValue
		If dict Is Nothing Then
			Throw New ArgumentNullException(NameOf(dict))
		End If

		Dim value As TValue
		If dict.TryGetValue(key, value) Then
			Return value
		Else
			Return defaultValue
		End If
	End Function

	Partial Public Class DingoImporter

		' Add as class field
		Private ReadOnly tableDefinitions As New Dictionary(Of String, String) From {
	{"PROJ", "Project information"},
	{"LOCA", "Location information"},
	{"GEOL", "Geology information"},
	{"LLPL", "Atterberg Limits"},
	{"ISPT", "Standard Penetration Test data"},
	{"TRIG", "Triaxial test data (undrained shear strength)"},
	{"CULN", "Undrained shear strength design lines"},
	{"CONS", "Consolidation test data"},
	{"WSTG", "Water strike data"},
	{"PIEZ", "Piezometric head data"},
	{"PILE", "Pile details"},
	{"BORE", "Bored pile details"},
	{"DRIV", "Driven pile details"},
	{"PTST", "Pile test details"},
	{"PSLT", "Pile static load test results"},
	{"CTST", "Concrete test data"},
	{"CYCL", "Pile cyclic load test results"}
		}
		''' <summary>
		''' Reads the whole delimited file at once. A table starts on each line that begins with
		''' "TABLE" in quotes and runs up to the next such line, so each block passed to ParseTable
		''' includes its own header line and any blank lines after it.
		''' </summary>
		Public Function ImportDingoFile(filePath As String) As DingoFile
			Dim dingoFile As New DingoFile
			Dim tables As New Dictionary(Of String, DingoDataTable)

			' Read the file content
			Dim fileContent As String() = File.ReadAllText(filePath).Split(New String() {Environment.NewLine, vbCr, vbLf}, StringSplitOptions.None)

			' Find all table start positions
			Dim tableStartIndexes As New List(Of KeyValuePair(Of Integer, String))()
			For i As Integer = 0 To fileContent.Length - 1
				If fileContent(i).StartsWith("""TABLE""") Then
					' The table name is the second comma field with its quotes removed. Header
					' lines with fewer than two fields are ignored, so their rows join the
					' previous table.
					Dim parts As String() = fileContent(i).Split(","c)
					If parts.Length >= 2 Then
						Dim tableName As String = parts(1).Replace("""", "").Trim()
						tableStartIndexes.Add(New KeyValuePair(Of Integer, String)(i, tableName))
					End If
				End If
			Next

			' Process each table
			For i As Integer = 0 To tableStartIndexes.Count - 1
				Dim startIndex As Integer = tableStartIndexes(i).Key
				Dim tableName As String = tableStartIndexes(i).Value
				Dim endIndex As Integer

				If i < tableStartIndexes.Count - 1 Then
					' Ends one line before the next table header; the last table runs to the end
					' of the file.
					endIndex = tableStartIndexes(i + 1).Key - 1
				Else
					endIndex = fileContent.Length - 1
				End If

				' Extract table content
				Dim tableContent As String() = New String(endIndex - startIndex) {}
				Array.Copy(fileContent, startIndex, tableContent, 0, endIndex - startIndex + 1)

				' Parse the table
				Dim dataTable As DingoDataTable = ParseTable(tableContent, tableName)
				' Dictionary.Add throws on a name seen before, so a file that repeats a table name
				' fails the whole import.
				tables.Add(tableName, dataTable)
			Next

			' Process each table type with the base properties
			dingoFile.ProjectInfo = ExtractProjectInfo(GetValueOrDefault(tables, "PROJ"))
			dingoFile.Locations = ExtractLocations(GetValueOrDefault(tables, "LOCA"))
			dingoFile.GeologyLayers = ExtractGeology(GetValueOrDefault(tables, "GEOL"))

			dingoFile.Piezometric = ExtractPiezometricHead(GetValueOrDefault(tables, "PIEZ"))
			dingoFile.Parameters = ExtractParameters(GetValueOrDefault(tables, "PARA"))
			dingoFile.SPTResults = ExtractSPTData(GetValueOrDefault(tables, "ISPT"))
			dingoFile.AtterbergLimits = ExtractAtterbergLimits(GetValueOrDefault(tables, "LLPL"))
			dingoFile.TriaxialTests = ExtractTriaxialTests(GetValueOrDefault(tables, "TRIG"))

			' Extract pile data
			dingoFile.Piles = ExtractPiles(GetValueOrDefault(tables, "PILE"))
			dingoFile.BoredPileDetails = ExtractBoredDetails(GetValueOrDefault(tables, "BORE"))
			dingoFile.DrivenPileDetails = ExtractDrivenDetails(GetValueOrDefault(tables, "DRIV"))
			dingoFile.PileTests = ExtractPileTests(GetValueOrDefault(tables, "PTST"))
			dingoFile.StaticLoadTests = ExtractStaticLoadTests(GetValueOrDefault(tables, "PSLT"))
			dingoFile.CyclicLoadTests = ExtractCyclicLoadTests(GetValueOrDefault(tables, "CYCL"))
			Return dingoFile
		End Function

		Public Sub ImportDingoFileToDaldaDex(filePath As String, ByRef P3 As Project3D_Deep)
			Dim dingoFile As DingoFile
			'load input DINGO File
			dingoFile = ImportDingoFile(filePath)

			If dingoFile Is Nothing Then Exit Sub

			'convert project units if needed
			If P3.GeneralInfo.UnitSystem <> 2 Then
				' Runs before anything is written from the file, so the imported values are added
				' after the conversion rather than converted by it.
				ModifyUnitsNew(P3.GeneralInfo.UnitSystem - 1, 1, UnitConvert, True, P3.DesignSections, False)
			End If

			'initialize pile testing records
			P3.LoadTestRecords = Nothing
			P3.LoadTestRecordsLat = Nothing


			' DINGO file contains only one Section - and it is NON-HELICAL --> Make sure it is non-helical
			NonHelicalSections.Clear()
			'Project Info:
			SetProjectInfoFromInfo(dingoFile, P3.GeneralInfo)
			' Keeps only the first design section with its existing settings. The file's project
			' info is then copied into both the project and that section.
			ReDim Preserve P3.DesignSections(0) 'remove all design sections
			SetProjectInfoFromInfo(dingoFile, P3.DesignSections(0).ProjectInfo)

			ImportLocationSiteToMapRef(dingoFile, P3.MapRef, P3.GeneralInfo)

			' Load tests
			ImportDingoLoadTests(dingoFile.StaticLoadTests, dingoFile, P3)

			ImportBoringsFromDingo(dingoFile, P3)

			'add SPT to DaldaDex
			ImporSPTrecordsToDaldaDex(dingoFile, P3)
			ImportTriaxialTests(dingoFile, P3)
			ImportPilesToDaldaDex(dingoFile, P3, -1)
			'assign average SPT
			SPT_AverageProfiler.AssignSPTaveragesToSoil(P3, P3.Soils)

		End Sub
		Public Sub ImportDingoFileExcelToDaldaDex(filePath As String, ByRef P3 As Project3D_Deep)
			Dim dingoExcelImporter As New DingoExcelImporter
			Dim dingoFile As DingoFile
			'load input DINGO File
			dingoFile = dingoExcelImporter.ImportDingoFileExcel(filePath)

			If dingoFile Is Nothing Then Exit Sub

			'convert project units if needed
			If P3.GeneralInfo.UnitSystem <> 2 Then
				ModifyUnitsNew(P3.GeneralInfo.UnitSystem - 1, 1, UnitConvert, True, P3.DesignSections, False)
			End If

			'initialize pile testing records
			P3.LoadTestRecords = Nothing
			P3.LoadTestRecordsLat = Nothing
			' This path starts with empty CPT and SPT lists before importing them.
			P3.CPTlogs = New List(Of CPTlog)
			P3.SPT_Records = New List(Of SPT_Record)
			' DINGO file contains only one Section - and it is NON-HELICAL --> Make sure it is non-helical
			NonHelicalSections.Clear()
			'Project Info:
			SetProjectInfoFromInfo(dingoFile, P3.GeneralInfo)
			ReDim Preserve P3.DesignSections(0) 'remove all design sections
			SetProjectInfoFromInfo(dingoFile, P3.DesignSections(0).ProjectInfo)

			ImportLocationSiteToMapRef(dingoFile, P3.MapRef, P3.GeneralInfo)

			' Load tests
			ImportDingoLoadTests(dingoFile.StaticLoadTests, dingoFile, P3)

			ImportBoringsFromDingo(dingoFile, P3)

			'add SPT to DaldaDex
			ImporSPTrecordsToDaldaDex(dingoFile, P3)
			ImportCPTrecordsToDaldaDex(dingoFile, P3)
			ImportTriaxialTests(dingoFile, P3)
			ImportPilesToDaldaDex(dingoFile, P3, -1)

			'add CPT methods
			'add cpt logs and interpret SOILS - for each boring
			'save cpt methods and SPT interpretation method in Ds.Stata array
			'add use layering to CPT.Data array - C.CPTclass.PenetrationTests(i).InterpretedSoils

			'fills Ds.Layering array and cpt.InterpretedSoils data array
			HandleCPTlogSoilCreation(dingoFile, P3, True)
			' HandleCPTlogSoilCreation must run first because it fills the layering that the
			' stages and soil descriptions below read.
			AddDesignSectionStagesForCPTmethods(P3)

			'create SOIL DESCRIPTION (decription by order native language) and add to CPT.data.CPTSoil array
			For Each ds As DesignSection In P3.DesignSections
				' An index below zero means the section has no CPT log or no boring, and such
				' sections get no description.
				If ds.CPTindex >= 0 And ds.BoringIndex >= 0 Then
					CPTprofiler.GenerateDetailedSoilDescriptionForBoringSoils(P3.Borings(ds.BoringIndex), P3.CPTlogs(ds.CPTindex), P3.Soils, P3.GeneralInfo)
				End If
			Next
			' Starts at 1, so the soil at index 0 keeps its colour.
			For i As Integer = 1 To P3.Soils.Count - 1
				If IsDarkColor(P3.Soils(i).Color) Then
					P3.Soils(i).Color = BrightenColor(P3.Soils(i).Color)
				End If
			Next
			'assign average SPT
			SPT_AverageProfiler.AssignSPTaveragesToSoil(P3, P3.Soils)
		End Sub
		Private Function IsDarkColor(c As Color) As Boolean
			' Weighted luminance on a 0-255 scale. Pure blue (0,0,255) gives 29.1 and counts as
			' dark; pure red gives 76.2 and does not.
			Return (0.299 * c.R + 0.587 * c.G + 0.114 * c.B) < 40
		End Function

		Private Function BrightenColor(c As Color) As Color
			' Adds 50 to each channel, capped at 255, and returns an opaque colour. For example,
			' (0,0,255) becomes (50,50,255).
			Dim i As Integer = 50
			Dim r = Math.Min(c.R + i, 255)
			Dim g = Math.Min(c.G + i, 255)
			Dim b = Math.Min(c.B + i, 255)
			Return Color.FromArgb(r, g, b)
		End Function

		''' <summary>
		''' Helper method to retrieve a test result by PileId and TestId from the collection of pile tests
		''' </summary>
		''' <param name="tests"></param>
		''' <param name="pileId"></param>
		''' <param name="testId"></param>
		''' <returns></returns>
		Public Function GetTestById(tests As List(Of DingoPileTest), pileId As String, testId As String) As DingoPileTest
			' Returns Nothing for a missing list or an empty id.
			If tests Is Nothing OrElse String.IsNullOrEmpty(testId) Then Return Nothing

			For Each test In tests
				If test.PileId = pileId AndAlso test.TestId = testId Then Return test
			Next

			Return Nothing ' Not found
		End Function

		''' <summary>
		''' NEW improved method to convert Dingo Tables to Deep-Fnd 
		''' </summary>
		''' <param name="staticLoadTests"></param>
		''' <param name="d"></param>
		''' <param name="P3"></param>
		Public Sub ImportDingoLoadTests(ByVal staticLoadTests As List(Of DingoStaticLoadTestResult), ByRef d As DingoFile, ByRef P3 As Project3D_Deep)
			If staticLoadTests Is Nothing OrElse staticLoadTests.Count = 0 Then Exit Sub

			' Step 1: Group by PileId and TestId
			Dim pileTestGroups As New Dictionary(Of String, List(Of DingoStaticLoadTestResult))
			Dim lateralTestGroups As New Dictionary(Of String, List(Of DingoStaticLoadTestResult))
			' StartsWith is case-sensitive, so only these three spellings at the very start of
			' Remarks mark a lateral test. "LATERAL TEST" is not matched.
			Dim lateralTestKeywords As New List(Of String)
			lateralTestKeywords.Add("Lateral test")
			lateralTestKeywords.Add("lateral test")
			lateralTestKeywords.Add("Lateral Test")

			' Step 0: Find lateral tests from pile tests
			Dim lateralTestsForPilesList As New List(Of Tuple(Of String, String))


			If d.PileTests IsNot Nothing Then
				For Each pileTest In d.PileTests
					If pileTest IsNot Nothing AndAlso pileTest.Remarks IsNot Nothing Then
						For Each keyword As String In lateralTestKeywords
							If pileTest.Remarks.StartsWith(keyword) Then
								' Create tuple of PileId and TestId to identify this lateral test
								lateralTestsForPilesList.Add(New Tuple(Of String, String)(pileTest.PileId, pileTest.TestId))
								Exit For
							End If
						Next
					End If
				Next
			End If
			' Step 1: Group by PileId and TestId
			For Each testRecord As DingoStaticLoadTestResult In staticLoadTests
				' Results without a PileId are dropped here, and results without a TestId are
				' dropped when grouping below.
				If String.IsNullOrEmpty(testRecord.PileId) Then Continue For

				' First check if this is a lateral test from pile tests
				Dim isLateralTest As Boolean = False

				' Check using lateralTestsForPilesList
				If lateralTestsForPilesList.Count > 0 Then
					For Each lateralInfo As Tuple(Of String, String) In lateralTestsForPilesList
						' A result is lateral only when both its PileId and its TestId match a
						' lateral pile test.
						If lateralInfo.Item1 = testRecord.PileId AndAlso lateralInfo.Item2 = testRecord.TestId Then
							isLateralTest = True
							Exit For
						End If
					Next
				End If

				' Add to appropriate dictionary
				If isLateralTest = False Then
					If Not pileTestGroups.ContainsKey(testRecord.PileId) Then
						pileTestGroups(testRecord.PileId) = New List(Of DingoStaticLoadTestResult)
					End If
					pileTestGroups(testRecord.PileId).Add(testRecord)
				Else
					If Not lateralTestGroups.ContainsKey(testRecord.PileId) Then
						lateralTestGroups(testRecord.PileId) = New List(Of DingoStaticLoadTestResult)
					End If
					lateralTestGroups(testRecord.PileId).Add(testRecord)
				End If
			Next

			' Step 2: Create LoadTest objects for each pile/test
			Dim loadTests As New List(Of LoadTest)
			For Each pileId As String In pileTestGroups.Keys
				Dim testsForPile As List(Of DingoStaticLoadTestResult) = pileTestGroups(pileId)

				' Group tests by TestId
				Dim testIdGroups As New Dictionary(Of String, List(Of DingoStaticLoadTestResult))
				For Each test As DingoStaticLoadTestResult In testsForPile
					If Not String.IsNullOrEmpty(test.TestId) Then
						If Not testIdGroups.ContainsKey(test.TestId) Then
							testIdGroups(test.TestId) = New List(Of DingoStaticLoadTestResult)
						End If
						testIdGroups(test.TestId).Add(test)
					End If
				Next

				For Each testId As String In testIdGroups.Keys
					Dim tests As List(Of DingoStaticLoadTestResult) = testIdGroups(testId)

					Dim loadTest As New LoadTest()
					loadTest.Name = $"Pile {pileId} - Test {testId}"
					loadTest.PileID = pileId
					' Provisional only. LoadTestType is overwritten below, and LoadType is
					' recomputed from the displacement sum when the test is copied into the
					' project.
					loadTest.LoadTestType = LoadTypesSelection.AxialLoadTest 'axial static load test
					loadTest.IsTensionTest = False
					If loadTest.IsTensionTest = True Then
						loadTest.LoadType = 2
					Else
						loadTest.LoadType = 1
					End If

					' Assign load and settlement data
					loadTest.PY = ExtractPYDataFromDingoTests(tests)
					loadTests.Add(loadTest)
					' Find the full pile test info...
					Dim pileTestInfo As DingoPileTest = GetTestById(d.PileTests, pileId, testId)
					' To determine load type, use the Dingo pile test record and add later Loads + S data per Pile ID and TestID, if passed

					loadTest.LoadTestType = LoadTypesSelection.StaticLoadTest
					'additional info about Load test
					If pileTestInfo IsNot Nothing Then
						If pileTestInfo.LoadingType IsNot Nothing Then
							If pileTestInfo.LoadingType.ToLower.StartsWith("cap") Then
								loadTest.LoadTestType = LoadTypesSelection.CapacityStaticLoadTest
							End If
						End If
					End If

				Next
			Next


			' LoadTestRecords stays Nothing when no axial result had both ids.
			If loadTests.Count > 0 Then
				ReDim P3.LoadTestRecords(loadTests.Count - 1)
				For i As Integer = 0 To loadTests.Count - 1
					P3.LoadTestRecords(i) = loadTests(i)
					P3.LoadTestRecords(i).LoadType = P3.LoadTestRecords(i).GetLoadTypeFromDisplacementSum()
					If P3.LoadTestRecords(i).LoadType = 2 Then
						P3.LoadTestRecords(i).IsTensionTest = True
					End If
				Next
			End If

			' Step 3: Create LoadTest objects for each pile/test
			' Create load test objects for lateral tests
			Dim lateralLoadTests As New List(Of LoadTest)
			For Each pileId As String In lateralTestGroups.Keys
				Dim testsForPile As List(Of DingoStaticLoadTestResult) = lateralTestGroups(pileId)

				' Group tests by TestId
				Dim testIdGroups As New Dictionary(Of String, List(Of DingoStaticLoadTestResult))
				For Each test As DingoStaticLoadTestResult In testsForPile
					If Not String.IsNullOrEmpty(test.TestId) Then
						If Not testIdGroups.ContainsKey(test.TestId) Then
							testIdGroups(test.TestId) = New List(Of DingoStaticLoadTestResult)
						End If
						testIdGroups(test.TestId).Add(test)
					End If
				Next

				For Each testId As String In testIdGroups.Keys
					Dim tests As List(Of DingoStaticLoadTestResult) = testIdGroups(testId)

					Dim loadTest As New LoadTest()
					loadTest.Name = $"Pile {pileId} - Test {testId}"
					loadTest.PileID = pileId
					loadTest.IsLateralLoadTest = True
					'lateral load Test
					loadTest.LoadTestType = LoadTypesSelection.AxialLoadTest
					loadTest.IsTensionTest = False

					' Assign load and settlement data
					loadTest.PY = ExtractPYDataFromDingoTests(tests)
					lateralLoadTests.Add(loadTest)
					' Find the full pile test info...
					Dim pileTestInfo As DingoPileTest = GetTestById(d.PileTests, pileId, testId)
					' To determine load type, use the Dingo pile test record and add later Loads + S data per Pile ID and TestID, if passed

					loadTest.LoadTestType = LoadTypesSelection.StaticLoadTest
					'additional info about Load test
					If pileTestInfo IsNot Nothing Then
						If pileTestInfo.LoadingType IsNot Nothing Then
							If pileTestInfo.LoadingType.ToLower.StartsWith("cap") Then
								loadTest.LoadTestType = LoadTypesSelection.CapacityStaticLoadTest
							End If
						End If
					End If

				Next
			Next


			If lateralLoadTests.Count > 0 Then
				ReDim P3.LoadTestRecordsLat(lateralLoadTests.Count - 1)
				For i As Integer = 0 To lateralLoadTests.Count - 1
					P3.LoadTestRecordsLat(i) = lateralLoadTests(i)
					P3.LoadTestRecordsLat(i).IsLateralLoadTest = True
				Next
			End If
		End Sub

		''' <summary>
		''' Converts real data load and settlements per each test single test per pile
		''' </summary>
		''' <param name="testResults"></param>
		''' <returns></returns>
		Private Function ExtractPYDataFromDingoTests(ByVal testResults As List(Of DingoStaticLoadTestResult)) As PYresponse
			' Extract load and settlement data
			Dim pyData As New PYresponse

			Dim loadData As List(Of DingoStaticLoadTestResult) = testResults

			' Every group passed here holds at least one record. With an empty list, P would be
			' empty and P(0) below would throw.
			ReDim pyData.P(loadData.Count - 1)
			ReDim pyData.y(loadData.Count - 1)

			For i As Integer = 0 To loadData.Count - 1

				If loadData(i).Load.HasValue Then
					' Loads are stored as magnitudes, so negative loads become positive.
					' Settlements keep their sign. A missing value becomes 0.
					pyData.P(i) = Math.Abs(CDbl(loadData(i).Load))
				Else
					pyData.P(i) = 0
				End If
				If loadData(i).Settlement.HasValue Then
					' For example, a settlement of 25 is stored as 2.5.
					pyData.y(i) = CDbl(loadData(i).Settlement / 10)
				Else
					pyData.y(i) = 0
				End If
			Next
			'make sure that the first data point is not required at elevated load - if o load, insert zero
			If pyData.P(0) <> 0 Then
				Array_InsertPoint(pyData.P, 0, 0)
				Array_InsertPoint(pyData.y, 0, 0)
			End If

			pyData.Name = "Load-Settlement Data"

			Return pyData

		End Function

	End Class

End Module
