Imports System.Data.SqlClient
Imports System.Text.RegularExpressions


Partial Module MOD_ImportFHWAdatabase



#Region "Supporting Classes"
#Region "FHWA Class on Import"

    Private Sub ImportLoadTestsFromFHWA(projectData As FHWAProjectData, ByRef P3 As Project3D_Deep, retriever As FHWADataRetriever)
        Dim allLoadTests As New List(Of LoadTest)
        ' Create axial load tests from FHWALoadTest
        For Each fhwaTest In projectData.LoadTests
            Try
                Dim loadTest As New LoadTest()

                ' Set basic properties
                Dim foundation = projectData.DeepFoundations.FirstOrDefault(Function(f) f.FoundationKey = fhwaTest.FoundationKey)
                If foundation IsNot Nothing Then
                    loadTest.Name = $"Pile {foundation.PileDesignation} - {fhwaTest.TestType}"
                    loadTest.PileID = foundation.PileDesignation
                Else
                    loadTest.Name = $"Foundation {fhwaTest.FoundationKey} - Test {fhwaTest.LoadTestKey}"
                    loadTest.PileID = fhwaTest.FoundationKey.ToString()
                End If

                ' Map test type
                Select Case fhwaTest.TestType?.ToUpper()
                    Case "STD", "STATIC", "STANDARD"
                        loadTest.LoadTestType = LoadTest.LoadType_FLAG.STANDARD
                    Case "CAP", "CAPWAP", "DYNAMIC"
                        loadTest.LoadTestType = LoadTest.LoadType_FLAG.CAPWAP
                    Case "STA", "STATNAMIC"
                        loadTest.LoadTestType = LoadTest.LoadType_FLAG.STATNAMIC
                    ' Unrecognised or missing type codes import as STANDARD.
                    Case Else
                        loadTest.LoadTestType = LoadTest.LoadType_FLAG.STANDARD
                End Select

                ' Set test direction
                Select Case fhwaTest.LoadDirection?.ToUpper()
                    Case "C", "COMPRESSION", "DOWN"
                        loadTest.LoadType = LoadTest.LoadTypeFlag.AxialCompression
                        loadTest.IsTensionTest = False

                    Case "T", "TENSION", "UP"
                        loadTest.LoadType = LoadTest.LoadTypeFlag.AxialTension
                        loadTest.IsTensionTest = True


                    ' Only the lateral flag is set and LoadType keeps its default. Lateral tests
                    ' are split off below and skip the displacement-sum correction.
                    Case "L", "LATERAL", "HORIZONTAL"
                        loadTest.IsLateralLoadTest = True
                    ' An unrecognised or missing direction counts as compression, and
                    ' IsTensionTest is left as it is.
                    Case Else
                        loadTest.LoadType = LoadTest.LoadTypeFlag.AxialCompression
                End Select

                ' Load actual data points from database
                Dim dataPoints = retriever.GetLoadTestDataPoints(fhwaTest.FoundationKey, fhwaTest.LoadTestKey, projectData.ProjectInfo.ProjectKey)

                If dataPoints.Count > 0 Then
                    ' Initialize PY array for load test data
                    loadTest.PY = Nothing
                    ReDim loadTest.PY.P(dataPoints.Count - 1)
                    ReDim loadTest.PY.y(dataPoints.Count - 1)

                    ' Fill in the actual data points
                    ' HelixPile expects: Load in kN (absolute value for display), Displacement in cm
                    For i As Integer = 0 To dataPoints.Count - 1
                        ' Apply absolute value so all load tests are in terms of magnitude (positive)
                        loadTest.PY.P(i) = Math.Abs(dataPoints(i).Load)         ' Already in kN from FHWA database, apply abs value
                        loadTest.PY.y(i) = Math.Abs(dataPoints(i).Displacement) ' Already in cm from FHWA database, apply abs value


                        Console.WriteLine($"Load test point {i}: Load = {loadTest.PY.P(i)} kN, Disp = {loadTest.PY.y(i)} cm")
                    Next
                    ' The curve must start at the origin. A first point such as (12, 0.3) gets (0,
                    ' 0) inserted before it; a first point of (0, 0) does not.
                    If loadTest.PY.P(0) <> 0 Or loadTest.PY.y(0) <> 0 Then
                        Array_InsertPoint(loadTest.PY.P, 0, 0)
                        Array_InsertPoint(loadTest.PY.y, 0, 0)
                    End If

                    Console.WriteLine($"Imported load test {loadTest.Name} with {loadTest.PY.P.Length} data points (kN vs cm)")
                Else
                    Console.WriteLine($"No data points found for load test {loadTest.Name}")
                End If

                loadTest.RemoveDuplicateConsecutivePoints()
                ' A test with no data points is still added to the list.
                allLoadTests.Add(loadTest)


            Catch ex As Exception
                Console.WriteLine($"Error importing load test {fhwaTest.LoadTestKey}: {ex.Message}")
            End Try
        Next
        Dim loadTests As List(Of LoadTest) = allLoadTests.Where(Function(lt) Not lt.IsLateralLoadTest).ToList()
        Dim lateralTests As List(Of LoadTest) = allLoadTests.Where(Function(lt) lt.IsLateralLoadTest).ToList()
        ' Add load tests to project
        If loadTests.Count > 0 Then
            ' Replaces any existing axial records. If no axial tests were imported, existing
            ' records are left as they are.
            P3.LoadTestRecords = New LoadTest(loadTests.Count - 1) {}
            For i As Integer = 0 To loadTests.Count - 1
                P3.LoadTestRecords(i) = loadTests(i)

                ' Correct LoadType based on DisplacementSum; the displacements were made positive
                ' above, so a test imported as tension keeps its direction.
                P3.LoadTestRecords(i).LoadType = If(P3.LoadTestRecords(i).IsTensionTest, LoadTest.LoadType_T, P3.LoadTestRecords(i).GetLoadTypeFromDisplacementSum())

                ' Set IsTensionTest flag based on the determined load type
                If P3.LoadTestRecords(i).LoadType = LoadTest.LoadType_T Then
                    P3.LoadTestRecords(i).IsTensionTest = True
                End If
            Next
            Console.WriteLine($"Created {loadTests.Count} axial load test records with proper units (kN, cm)")
        End If

        If lateralTests.Count > 0 Then
            P3.LoadTestRecordsLat = New LoadTest(lateralTests.Count - 1) {}
            For i As Integer = 0 To lateralTests.Count - 1
                P3.LoadTestRecordsLat(i) = lateralTests(i)
                ' Ensure lateral direction is set correctly
                P3.LoadTestRecordsLat(i).IsLateralLoadTest = True
            Next
            Console.WriteLine($"Created {lateralTests.Count} lateral load test records with proper units (kN, cm)")
        End If
    End Sub
    Private Sub CleanUpLoadTestNames(L() As LoadTest)
        ' Clean up load test names to avoid duplicates
        ' This method checks for duplicate base names and renames them with numeric suffixes

        If L Is Nothing OrElse L.Count = 0 Then Exit Sub

        Try
            Dim renamedCount As Integer = 0

            ' Group load tests by their base names (without numeric suffixes)
            Dim baseNameGroups = New Dictionary(Of String, List(Of LoadTest))(StringComparer.OrdinalIgnoreCase)

            ' Build groups by base name
            For Each loadTest As LoadTest In L
                If loadTest Is Nothing Then Continue For

                Dim baseName As String = GetBaseLoadTestName(loadTest.Name)

                If Not baseNameGroups.ContainsKey(baseName) Then
                    baseNameGroups(baseName) = New List(Of LoadTest)
                End If

                baseNameGroups(baseName).Add(loadTest)
            Next

            ' Process each group
            For Each group In baseNameGroups
                Dim baseName As String = group.Key
                Dim testsInGroup As List(Of LoadTest) = group.Value

                If testsInGroup.Count = 1 Then
                    ' Single test - rename to base name if it's not already
                    Dim loadTest As LoadTest = testsInGroup(0)
                    ' A lone "P1-3" becomes "P1".
                    If loadTest.Name <> baseName Then
                        loadTest.Name = baseName
                        renamedCount += 1
                    End If
                ElseIf testsInGroup.Count > 1 Then
                    ' Multiple tests with same base name - assign numeric suffixes
                    For i As Integer = 0 To testsInGroup.Count - 1
                        Dim loadTest As LoadTest = testsInGroup(i)
                        Dim newName As String

                        If i = 0 Then
                            ' First one gets the base name
                            newName = baseName
                        Else
                            ' Subsequent ones get numeric suffixes
                            newName = $"{baseName}-{i + 1}"
                        End If

                        If loadTest.Name <> newName Then
                            loadTest.Name = newName
                            renamedCount += 1
                        End If
                    Next
                End If
            Next

        Catch ex As Exception
            MessageBox.Show($"Error cleaning up load test names: {ex.Message}", "Cleanup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Function GetBaseLoadTestName(fullName As String) As String
        ' Removes a dash-separated numeric suffix to get the base name
        ' Examples:
        ' "LoadTest" -> "LoadTest"
        ' "LoadTest-1" -> "LoadTest"
        ' "LoadTest-2" -> "LoadTest"

        If String.IsNullOrEmpty(fullName) Then Return "LoadTest"

        ' Remove numeric suffix with dash

        Dim pattern As String = "-\d+$"  ' Dash followed by numbers at end
        ' Only one trailing suffix is stripped, so "A-1-2" gives "A-1". A trailing space stops the
        ' match, since trimming happens afterwards.
        Dim result As String = Regex.Replace(fullName, pattern, "")

        ' If we removed everything, return default name
        If String.IsNullOrEmpty(result.Trim()) Then
            Return "LoadTest"
        End If

        Return result.Trim()
    End Function
    Private Sub CleanUpLoadTestNamesWithDefaults(L() As LoadTest)
        ' Overload that also handles cases where Name property is null or empty
        If L Is Nothing OrElse L.Count = 0 Then Exit Sub

        Try
            Dim fixedCount As Integer = 0

            ' First, set default names for any null or empty names
            For i As Integer = 0 To L.Count - 1
                If String.IsNullOrEmpty(L(i).Name) Then
                    L(i).Name = "LoadTest"
                    fixedCount += 1
                End If
            Next

            ' Then run the standard cleanup
            CleanUpLoadTestNames(L)

        Catch ex As Exception
            MessageBox.Show($"Error cleaning up load test names: {ex.Message}", "Cleanup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Private Sub MergeLoadTests(ByRef P3 As Project3D_Deep)
        ' Merge load tests after MC move operations:
        ' Design Sections: Merge multiple load tests into continuation tests

        ' PHASE 1: Merge Design Sections load tests into continuation tests
        For DSindex As Integer = P3.DesignSections.GetUpperBound(0) To 0 Step -1
            Dim DS_i As DesignSection = P3.DesignSections(DSindex)

            ' Collect all unique load test indexes used by this design section
            Dim ld As New List(Of Integer)
            ' The bound is inclusive, the same convention used by every stage loop here.
            For k As Integer = 0 To DS_i.GetNumberOfStages()
                If DS_i.Stages(k).LoadTestIndex >= 0 AndAlso Not ld.Contains(DS_i.Stages(k).LoadTestIndex) Then
                    ld.Add(DS_i.Stages(k).LoadTestIndex)
                End If
            Next

            ' Process merging only if we have multiple load tests
            If ld.Count > 1 Then
                ' Use the first load test as the base and sort all indexes
                Dim iOLD As Integer = ld(0)
                ' After sorting, ld(0) is the lowest index and becomes the base that the others
                ' merge into.
                ld.Sort()

                ' Try to merge continuation load tests
                If MergeContinuationLoadTests(ld) Then
                    ' Successful merge - reassign load test indexes and cleanup
                    ReassignLoadTestIndexes(P3.DesignSections, DSindex, ld, ld(0))

                    ' Delete the continuation load tests by clearing their data
                    For i As Integer = 1 To ld.Count - 1
                        If LoadTestRecords(ld(i)) IsNot Nothing Then
                            LoadTestRecords(ld(i)).PY.P = Nothing
                            LoadTestRecords(ld(i)).PY.y = Nothing
                            LoadTestRecords(ld(i)).Name = "MERGED - DELETED"
                        End If
                    Next

                    ' Clean up design section stages that reference deleted load tests
                    For k As Integer = DS_i.GetNumberOfStages() To 1 Step -1
                        If DS_i.Stages(k).LoadTestIndex >= 0 AndAlso LoadTestRecords(DS_i.Stages(k).LoadTestIndex).Name = "MERGED - DELETED" Then
                            DS_i.DeleteStage(DS_i.Stages(), k)
                        End If
                    Next
                End If
            End If
        Next

        ' PHASE 2: Cleanup merged/deleted load tests and renumber
        CleanupMergedLoadTests(P3)

    End Sub
    Private Function MergeContinuationLoadTests(ByVal ld As List(Of Integer)) As Boolean
        Try
            ' Get the base load test (first one)

            Dim baseLoadTest As LoadTest = LoadTestRecords(ld(0))
            ' Returns False without changes when the base test has no points.
            If baseLoadTest Is Nothing OrElse baseLoadTest.PY.P Is Nothing OrElse baseLoadTest.PY.P.Length = 0 Then Return False

            Dim mergedNames As New List(Of String)
            mergedNames.Add(baseLoadTest.Name)
            Dim mergedIndexes As New List(Of Integer)
            mergedIndexes.Add(ld(0))

            ' Process each subsequent load test to merge
            For i As Integer = 1 To ld.Count - 1
                Dim continuationLoadTest As LoadTest = LoadTestRecords(ld(i))
                If continuationLoadTest Is Nothing OrElse continuationLoadTest.PY.P Is Nothing OrElse continuationLoadTest.PY.P.Length = 0 Then Continue For

                ' Check if this continuation test matches direction
                If baseLoadTest.IsTensionTest <> continuationLoadTest.IsTensionTest OrElse
               baseLoadTest.IsLateralLoadTest <> continuationLoadTest.IsLateralLoadTest Then
                    Continue For
                End If

                ' Find where the continuation test starts (when load goes positive again)
                Dim startIndex As Integer = FindContinuationStartIndex(continuationLoadTest)
                If startIndex < 0 Then Continue For

                ' Check if the starting displacement is close to the base test's ending displacement
                Dim baseEndDisp As Double = baseLoadTest.PY.y(baseLoadTest.PY.y.Length - 1)
                ' Tolerance is 0.25 in the imported displacement unit (cm). Example: base ends at
                ' 2.10, continuation starts at 2.30, gap 0.20, merged; a start at 2.40 is skipped.
                ' baseEndDisp is read on each pass, so a later continuation is compared with the
                ' end of the curve as already extended.
                If Math.Abs(continuationLoadTest.PY.y(startIndex) - baseEndDisp) > 0.25 Then
                    Continue For
                End If

                ' Merge this continuation test
                MergeSingleContinuationTest(baseLoadTest, continuationLoadTest, startIndex)
                mergedNames.Add(continuationLoadTest.Name)
                mergedIndexes.Add(ld(i))

                Console.WriteLine($"Merged continuation test {continuationLoadTest.Name} into {baseLoadTest.Name}")
            Next

            ' Update the name of the base load test if we merged anything
            If mergedNames.Count > 1 Then
                Dim mergedName As String = mergedNames(0)
                For i As Integer = 1 To mergedNames.Count - 1
                    mergedName &= $" - Merge ({mergedNames(i)})"
                Next
                baseLoadTest.Name = mergedName
                ld.RemoveAll(Function(x) Not mergedIndexes.Contains(x))
                Console.WriteLine($"Created merged test: {baseLoadTest.Name}")
                Return True
            End If

            Return False

        Catch ex As Exception
            Console.WriteLine($"Error merging continuation load tests: {ex.Message}")
            Return False
        End Try
    End Function
    Private Function FindContinuationStartIndex(ByVal continuationTest As LoadTest) As Integer
        Try
            ' A continuation test starts with a run of points where the load is ~0
            ' and the displacement shows the rebound from the previous test

            Dim zeroCount As Integer = 0
            Dim foundDip As Boolean = False

            For i As Integer = 0 To continuationTest.PY.P.Length - 1
                ' The 1.0 threshold is in the imported load unit (kN).
                If Math.Abs(continuationTest.PY.P(i)) <= 1.0 Then ' Close to zero
                    zeroCount += 1
                    ' Check if there's a meaningful displacement during the dip
                    If continuationTest.PY.y(i) > 0.25 Then ' At least 0.1 inch of rebound
                        foundDip = True
                    End If
                Else
                    Exit For
                End If
            Next

            ' Need at least 2 points near zero and meaningful rebound
            If zeroCount < 2 OrElse Not foundDip Then Return -1

            ' Return the index of the last zero point before the load rises
            For i As Integer = 0 To continuationTest.PY.P.Length - 1
                If Math.Abs(continuationTest.PY.P(i)) > 1.0 Then
                    Return Math.Max(0, i - 1)
                End If
            Next

            Return -1 ' Could not find continuation start

        Catch ex As Exception
            Console.WriteLine($"Error finding continuation start index: {ex.Message}")
            Return -1
        End Try
    End Function
    Private Sub MergeSingleContinuationTest(ByVal baseTest As LoadTest, ByVal continuationTest As LoadTest, ByVal startIndex As Integer)
        Try
            ' Calculate how many points to add from the continuation test
            Dim pointsToAdd As Integer = continuationTest.PY.P.Length - startIndex
            If pointsToAdd <= 0 Then Exit Sub

            ' Expand the base test arrays
            Dim oldLength As Integer = baseTest.PY.P.Length
            Dim newLength As Integer = oldLength + pointsToAdd

            ReDim Preserve baseTest.PY.P(newLength - 1)
            ReDim Preserve baseTest.PY.y(newLength - 1)

            ' Copy points from continuation test (starting from startIndex to preserve the starting point)
            For i As Integer = 0 To pointsToAdd - 1
                Dim sourceIndex As Integer = startIndex + i
                Dim destIndex As Integer = oldLength + i

                baseTest.PY.P(destIndex) = continuationTest.PY.P(sourceIndex)
                baseTest.PY.y(destIndex) = continuationTest.PY.y(sourceIndex)
            Next


            Console.WriteLine($"Added {pointsToAdd} points from continuation test starting at index {startIndex}")

        Catch ex As Exception
            Console.WriteLine($"Error merging single continuation test: {ex.Message}")
        End Try
    End Sub
    Private Sub ReassignLoadTestIndexes(ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef ld As List(Of Integer), ByRef iNEW As Integer)
        ' Reassign all references to the lowest load test index across all design sections
        For qi As Integer = 0 To DS.GetUpperBound(0)
            ' The section being merged is skipped; only other sections are redirected to iNEW.
            If qi <> DSindex Then
                For qq As Integer = 0 To DS(qi).GetNumberOfStages()
                    If ld.Contains(DS(qi).Stages(qq).LoadTestIndex) Then
                        DS(qi).Stages(qq).LoadTestIndex = iNEW
                    End If
                Next
            End If

        Next
    End Sub
    Private Sub CleanupMergedLoadTests(ByRef P3 As Project3D_Deep)
        ' Remove deleted load tests and renumber remaining ones
        ' This shifts all following load tests to fill the gaps

        Try
            If LoadTestRecords() Is Nothing OrElse LoadTestRecords().Length = 0 Then Exit Sub

            ' Identify which load tests to keep and build renumbering map
            Dim indexMapping As New Dictionary(Of Integer, Integer)
            Dim keptLoadTests As New List(Of LoadTest)

            For oldIndex As Integer = 0 To LoadTestRecords().GetUpperBound(0)
                If LoadTestRecords(oldIndex) IsNot Nothing AndAlso Not LoadTestRecords(oldIndex).Name.ToUpper.Contains("MERGED - DELETED") Then
                    ' Keep this load test
                    indexMapping(oldIndex) = keptLoadTests.Count
                    keptLoadTests.Add(LoadTestRecords(oldIndex))
                    Console.WriteLine($"Keeping load test {oldIndex} -> {keptLoadTests.Count - 1}: {LoadTestRecords(oldIndex).Name}")
                Else
                    ' This load test was deleted/merged - don't include in new array
                    indexMapping(oldIndex) = -1 ' Mark as deleted
                    If LoadTestRecords(oldIndex) IsNot Nothing Then
                        Console.WriteLine($"Deleting load test {oldIndex}: {LoadTestRecords(oldIndex).Name}")
                    End If
                End If
            Next

            ' Resize the load test array to remove deleted tests
            If keptLoadTests.Count > 0 Then
                P3.LoadTestRecords = New LoadTest(keptLoadTests.Count - 1) {}
                For i As Integer = 0 To keptLoadTests.Count - 1
                    P3.LoadTestRecords(i) = keptLoadTests(i)
                Next
            Else
                ' An empty array, not Nothing, when every record was removed.
                P3.LoadTestRecords = New LoadTest() {}
            End If

            ' Update all load test references in design sections
            UpdateLoadTestIndexesInDesignSections(P3.DesignSections, indexMapping)

            ' Also cleanup for lateral load tests if needed
            CleanupLateralLoadTests(indexMapping, P3)

            ' indexMapping holds one entry per old record, so its count is the old length.
            Console.WriteLine($"Cleanup complete. Reduced from {indexMapping.Count} to {keptLoadTests.Count} load test records.")

        Catch ex As Exception
            Console.WriteLine($"Error cleaning up merged load tests: {ex.Message}")
        End Try
    End Sub
    Private Sub UpdateLoadTestIndexesInDesignSections(designSections() As DesignSection, indexMapping As Dictionary(Of Integer, Integer))
        ' Update all load test index references in design sections after renumbering

        Try
            For dsIndex As Integer = 0 To designSections.GetUpperBound(0)
                Dim designSection As DesignSection = designSections(dsIndex)

                For stageIndex As Integer = 0 To designSection.GetNumberOfStages()
                    Dim currentIndex As Integer = designSection.Stages(stageIndex).LoadTestIndex

                    ' Indexes absent from the mapping are left unchanged.
                    If currentIndex >= 0 AndAlso indexMapping.ContainsKey(currentIndex) Then
                        Dim newIndex As Integer = indexMapping(currentIndex)

                        If newIndex >= 0 Then
                            ' Update to new index
                            designSection.Stages(stageIndex).LoadTestIndex = newIndex
                            ' Refreshed on every remap, including an index that maps to itself.
                            designSection.Stages(stageIndex).HelicalSettings.Settlement_Ymax = LoadTestRecords(newIndex).ReturnMaxY(5)
                            Console.WriteLine($"Updated DS {dsIndex}, Stage {stageIndex}: LoadTestIndex {currentIndex} -> {newIndex}")
                        Else
                            ' This stage referenced a deleted load test - reset to no load test
                            designSection.Stages(stageIndex).LoadTestIndex = -1
                            Console.WriteLine($"Warning: DS {dsIndex}, Stage {stageIndex} referenced deleted load test {currentIndex}")
                        End If
                    End If
                Next
            Next

        Catch ex As Exception
            Console.WriteLine($"Error updating load test indexes in design sections: {ex.Message}")
        End Try
    End Sub

#End Region
#Region "FHWA Class"
#Region "FHWA Project and Data Classes"

#End Region


#End Region
#End Region


End Module
