Imports HelixPile.HFvaluesModule

Partial Module MOD_ImportPILOTdatabase
    ''' <summary>
    ''' Walks design sections from last to first and, where one uses more than one load test, merges
    ''' the later records into the lowest-numbered one. Records are only renamed and emptied inside
    ''' the loop, so every stored index stays valid until CleanupMergedLoadTests compacts the array
    ''' at the end.
    ''' </summary>
    Private Sub MergeLoadTests(ByRef P3 As Project3D_Deep)
        ' Merge continuation load tests into main ones and delete the continuation tests
        ' Process from last to first to avoid index shifting issues

        For iDS = P3.DesignSections.GetUpperBound(0) To 0 Step -1
            Dim DS As DesignSection = P3.DesignSections(iDS)

            ' Look for stages with similar load test indexes that form continuations
            Dim loadTestGroups As New List(Of Integer)

            ' Collect all unique load test indexes used in this design section
            For s = 0 To DS.GetNumberOfStages()
                ' Negative indexes mean no load test, and each index is kept once.
                If DS.Stages(s).LoadTestIndex >= 0 AndAlso Not loadTestGroups.Contains(DS.Stages(s).LoadTestIndex) Then
                    loadTestGroups.Add(DS.Stages(s).LoadTestIndex)
                End If
            Next

            ' If we have multiple load tests in a design section, look for continuations to merge
            If loadTestGroups.Count > 1 Then
                Dim mainLoadTestIndex = loadTestGroups.Item(0)  ' Assume first is the main one

                ' After sorting, the lowest record index is treated as the main test, whatever
                ' stage it came from.
                loadTestGroups.Sort()  ' Sort indexes for consistent processing

                ' Look for load tests that are continuations and merge them into the main ones
                If MergeContinuationLoadTests(loadTestGroups) Then
                    ' Point the stages of the other design sections to the main load test
                    ReassignLoadTestIndexes(P3.DesignSections, iDS, loadTestGroups, loadTestGroups.Item(0))  '  Use the read/write item in List(of ) for the first item ByRef

                    ' Mark continuation load tests for deletion by setting their names to indicate they should be deleted
                    For iContinue = 1 To loadTestGroups.Count - 1
                        ' Every group member after the first is marked. Clearing P and y also
                        ' makes MergeContinuationLoadTests skip the record if another design
                        ' section lists it later.
                        Dim LDT = MOD_3D_Project.LoadTestRecords(loadTestGroups.Item(iContinue))
                        If LDT IsNot Nothing Then
                            ' Mark this load test record as deleted
                            MOD_3D_Project.LoadTestRecords(loadTestGroups.Item(iContinue)).PY.P = Nothing
                            MOD_3D_Project.LoadTestRecords(loadTestGroups.Item(iContinue)).PY.y = Nothing
                            MOD_3D_Project.LoadTestRecords(loadTestGroups.Item(iContinue)).Name = "MERGED - DELETED"
                        End If
                    Next
                    ' NOW - Delete all stages that point to load tests marked for deletion
                    For [iS] = DS.GetNumberOfStages To 1 Step -1  ' Stage 0 is excluded
                        ' Stages are walked downward so DeleteStage does not shift those still to
                        ' check, and stage 0 is never deleted. Indexes are still the old ones
                        ' here, because records are only marked until CleanupMergedLoadTests runs
                        ' after the loop.
                        If DS.Stages([iS]).LoadTestIndex >= 0 AndAlso MOD_3D_Project.LoadTestRecords(DS.Stages([iS]).LoadTestIndex).Name = "MERGED - DELETED" Then
                            DS.DeleteStage(DS.Stages, [iS])
                        End If
                    Next
                End If
            End If
        Next
        ' Clean up the LoadTestRecords array by removing deleted entries and updating indexes
        CleanupMergedLoadTests(P3)
    End Sub
    ''' <summary>
    ''' ld(0) must be the main test, sorted by the caller. Returns True only if at least one record
    ''' was appended; exceptions are logged and give False.
    ''' </summary>
    Private Function MergeContinuationLoadTests(ld As List(Of Integer)) As Boolean
        Try
            ' A main test with no P points merges nothing.
            Dim mainTest = MOD_3D_Project.LoadTestRecords(ld.Item(0))
            If mainTest Is Nothing OrElse mainTest.PY.P Is Nothing OrElse mainTest.PY.P.Length = 0 Then
                Return False
            End If

            Dim mergedNames As New List(Of String)
            mergedNames.Add(mainTest.Name)
            Dim mergedIndexes As New List(Of Integer)
            mergedIndexes.Add(ld.Item(0))

            ' Look through all other load tests
            For i = 1 To ld.Count - 1
                Dim iLdTi = ld.Item(i)
                Dim continuationTest = MOD_3D_Project.LoadTestRecords(iLdTi)
                If continuationTest Is Nothing OrElse continuationTest.PY.P Is Nothing OrElse continuationTest.PY.P.Length = 0 Then Continue For

                ' Check if this is a valid continuation test
                If mainTest.IsTensionTest = continuationTest.IsTensionTest AndAlso
                   mainTest.IsLateralLoadTest = continuationTest.IsLateralLoadTest Then

                    ' Look for where the continuation starts (near zero with significant Y deflection)
                    Dim continuationStart = FindContinuationStartIndex(continuationTest)

                    If continuationStart >= 0 Then
                        ' Verify this should be a continuation (end of main test should be close to start of continuation)
                        Dim mainTestEndY = mainTest.PY.y(mainTest.PY.y.Length - 1)
                        Dim continuationStartY = continuationTest.PY.y(continuationStart)

                        ' If they're reasonably close, this is likely a continuation
                        If Not (Math.Abs(continuationStartY - mainTestEndY) > 0.25) Then
                            ' Reached when the continuation's start y is within 0.25 of the main
                            ' test's last y, boundary included: 1.80 against 1.95 differ by 0.15
                            ' and merge.
                            MergeSingleContinuationTest(mainTest, continuationTest, continuationStart)
                            mergedNames.Add(continuationTest.Name)
                            mergedIndexes.Add(iLdTi)
                            Console.WriteLine(String.Format("Merged continuation test {0} into {1}", continuationTest.Name, mainTest.Name))
                        End If
                    End If
                End If
            Next

            ' Update the name of the merged test if we actually merged something
            If mergedNames.Count > 1 Then
                ' Names join in merge order: A, B and C give "A - Merge (B) - Merge (C)".
                Dim newName = mergedNames(0)
                For i = 1 To mergedNames.Count - 1
                    newName += String.Format(" - Merge ({0})", mergedNames(i))
                Next
                mainTest.Name = newName
                ' Keep only the main test and the records actually merged into it in the list.
                ld.RemoveAll(Function(x) Not mergedIndexes.Contains(x))
                Console.WriteLine(String.Format("Created merged test: {0}", mainTest.Name))
                Return True
            End If

            Return False

        Catch ex As Exception
            Console.WriteLine(String.Format("Error merging continuation load tests: {0}", ex.Message))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the index of the last leading near-zero point, or -1. P = {0, 0.5, 0.2, 40, 80} with
    ''' y above 0.25 on one of the first three points gives 2. Fewer than two leading points with
    ''' |P| &lt;= 1.0, none of them displaced beyond 0.25, or no loaded point at all gives -1.
    ''' </summary>
    Private Function FindContinuationStartIndex(continuationTest As LoadTest) As Integer
        ' Look for the leading near-zero load points of the continuation test, then for the first loaded point
        Try
            Dim nearZeroCount = 0
            Dim hasInitialDisplacement As Boolean = False

            ' Count the near-zero load points at the start of the test
            For i = 0 To continuationTest.PY.P.Length - 1
                If Not (Math.Abs(continuationTest.PY.P(i)) <= 1.0) Then ' Near zero load (adjust threshold as needed)
                    Exit For
                End If
                nearZeroCount += 1

                If continuationTest.PY.y(i) > 0.25 Then ' Has initial displacement
                    hasInitialDisplacement = True
                End If
            Next

            If nearZeroCount < 2 OrElse Not hasInitialDisplacement Then
                Return -1  ' Can't find continuation start
            End If

            ' Look for a significant increase in load
            For i = 0 To continuationTest.PY.P.Length - 1
                If Math.Abs(continuationTest.PY.P(i)) > 1.0 Then  ' Loaded above near-zero
                    ' The first loaded point follows the near-zero run, so this is nearZeroCount -
                    ' 1, at least 1 after the check above.
                    Return Math.Max(0, i - 1)  ' Back up to include one near-zero point if available
                End If
            Next

            Return -1  ' No significant load increase found

        Catch ex As Exception
            Console.WriteLine(String.Format("Error finding continuation start index: {0}", ex.Message))
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Appends P and y from startIndex on to the end of baseTest. A base of 10 points, a
    ''' continuation of 8 and startIndex 2 add 6 points, and continuation index 2 lands at base
    ''' index 10.
    ''' </summary>
    Private Sub MergeSingleContinuationTest(baseTest As LoadTest, continuationTest As LoadTest, startIndex As Integer)
        ' Merge the continuation test data into the base test
        Try
            Dim additionalPoints = continuationTest.PY.P.Length - startIndex
            If additionalPoints <= 0 Then Return

            ' Store original array lengths
            Dim originalLength = baseTest.PY.P.Length
            Dim newLength = originalLength + additionalPoints

            ' Resize the base arrays
            ReDim Preserve baseTest.PY.P(0 To newLength - 1)
            ' Both arrays get P's new length, so y must be as long as P in both tests.
            ReDim Preserve baseTest.PY.y(0 To newLength - 1)

            ' Copy the continuation data
            For i = 0 To additionalPoints - 1
                Dim sourceIndex = startIndex + i
                Dim destIndex = originalLength + i

                baseTest.PY.P(destIndex) = continuationTest.PY.P(sourceIndex)
                baseTest.PY.y(destIndex) = continuationTest.PY.y(sourceIndex)
            Next

            Console.WriteLine(String.Format("Added {0} points from continuation test starting at index {1}", additionalPoints, startIndex))

        Catch ex As Exception
            Console.WriteLine(String.Format("Error merging single continuation test: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Stages of every other design section that point at any group member, the main test included,
    ''' are repointed to iNEW. Section DSindex is skipped because its continuation stages are
    ''' deleted instead.
    ''' </summary>
    Private Sub ReassignLoadTestIndexes(ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef ld As List(Of Integer), ByRef iNEW As Integer)
        ' Update all references to continuation load tests to point to the main (merged) test
        For i = 0 To DS.GetUpperBound(0)
            If i <> DSindex Then
                For iSTAGE = 0 To DS(i).GetNumberOfStages()
                    If ld.Contains(DS(i).Stages(iSTAGE).LoadTestIndex) Then
                        DS(i).Stages(iSTAGE).LoadTestIndex = iNEW
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Compacts the record array, dropping Nothing entries and names containing the marker, and
    ''' rewrites stage indexes through an old-to-new map.
    ''' </summary>
    Private Sub CleanupMergedLoadTests(ByRef P3 As Project3D_Deep)
        ' Remove deleted load test records and update all indexes
        Try
            If MOD_3D_Project.LoadTestRecords() Is Nothing OrElse MOD_3D_Project.LoadTestRecords().Length = 0 Then
                Return
            End If

            ' Create a mapping of old indexes to new indexes
            Dim indexMapping As New Dictionary(Of Integer, Integer)
            Dim newLoadTestRecords As New List(Of LoadTest)

            ' Build the new records array excluding deleted ones
            For Oiindex As Integer = 0 To MOD_3D_Project.LoadTestRecords().GetUpperBound(0)
                ' ToUpper makes the match case-insensitive, and any name containing the marker
                ' text is dropped.
                If MOD_3D_Project.LoadTestRecords(Oiindex) IsNot Nothing AndAlso Not MOD_3D_Project.LoadTestRecords(Oiindex).Name.ToUpper().Contains("MERGED - DELETED") Then
                    ' Records A, marked B and C map 0 to 0, 1 to -1 and 2 to 1. Every old index
                    ' gets an entry, so indexMapping.Count is the original record count.
                    indexMapping(Oiindex) = newLoadTestRecords.Count
                    newLoadTestRecords.Add(MOD_3D_Project.LoadTestRecords(Oiindex))
                    Console.WriteLine(String.Format("Keeping load test {0} -> {1}: {2}", Oiindex,
                                                    newLoadTestRecords.Count - 1, MOD_3D_Project.LoadTestRecords(Oiindex).Name))
                Else
                    ' Mark this load test record as deleted
                    indexMapping(Oiindex) = -1
                    If MOD_3D_Project.LoadTestRecords(Oiindex) IsNot Nothing Then
                        Console.WriteLine(String.Format("Deleting load test {0}: {1}", Oiindex,
                                                            MOD_3D_Project.LoadTestRecords(Oiindex).Name))
                    End If
                End If
            Next

            ' Update the project's load test records array
            If newLoadTestRecords.Count > 0 Then
                P3.LoadTestRecords = New LoadTest(newLoadTestRecords.Count - 1) {}
                For i = 0 To newLoadTestRecords.Count - 1
                    P3.LoadTestRecords(i) = newLoadTestRecords(i)
                Next
            Else
                ' An empty result leaves a zero-length array, not Nothing.
                P3.LoadTestRecords = New LoadTest(-1) {}
            End If

            ' Update all stage references in design sections
            UpdateLoadTestIndexesInDesignSections(P3.DesignSections, indexMapping)

            ' Also clean up lateral load tests if they exist
            CleanupLateralLoadTests(indexMapping, P3)

            Console.WriteLine(String.Format("Cleanup complete. Reduced from {0} to {1} load test records.",
                                          indexMapping.Count, newLoadTestRecords.Count))

        Catch ex As Exception
            Console.WriteLine(String.Format("Error cleaning up merged load tests: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Stages pointing at kept records get the new index and a Settlement_Ymax from that record.
    ''' Stages pointing at dropped ones get -1. Negative indexes and indexes outside the map are
    ''' left alone.
    ''' </summary>
    Private Sub UpdateLoadTestIndexesInDesignSections(designSections() As DesignSection, indexMapping As Dictionary(Of Integer, Integer))
        ' Update all stage references to load test indexes based on the new mapping
        Try
            For dsIndex As Integer = 0 To designSections.GetUpperBound(0)
                Dim DS = designSections(dsIndex)

                For stageIndex As Integer = 0 To DS.GetNumberOfStages()
                    Dim iTesti = DS.Stages(stageIndex).LoadTestIndex

                    If iTesti >= 0 AndAlso indexMapping.ContainsKey(iTesti) Then
                        Dim iNewLtest = indexMapping(iTesti)
                        If iNewLtest >= 0 Then
                            DS.Stages(stageIndex).LoadTestIndex = iNewLtest
                            ' Set the stage's settlement limit from the load test
                            DS.Stages(stageIndex).HelicalSettings.Settlement_Ymax =
                                            MOD_3D_Project.LoadTestRecords(iNewLtest).ReturnMaxY(5.0)
                            Console.WriteLine(String.Format("Updated DS {0}, Stage {1}: LoadTestIndex {2} -> {3}", dsIndex, stageIndex,
                                                                iTesti, iNewLtest))
                        Else
                            ' Load test was deleted, set to -1
                            DS.Stages(stageIndex).LoadTestIndex = -1
                            Console.WriteLine(String.Format("Warning: DS {0}, Stage {1} referenced deleted load test {2}", dsIndex, stageIndex, iTesti))
                        End If
                    End If
                Next
            Next

        Catch ex As Exception
            Console.WriteLine(String.Format("Error updating load test indexes in design sections: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Drops Nothing and marker-named lateral records. Runs only when the lateral array has
    ''' entries; otherwise P3.LoadTestRecordsLat is untouched.
    ''' </summary>
    Private Sub CleanupLateralLoadTests(indexMapping As Dictionary(Of Integer, Integer), ByRef P3 As Project3D_Deep)
        ' Clean up lateral load tests if they exist
        Try
            If MOD_3D_Project.LoadTestRecordsLat IsNot Nothing AndAlso MOD_3D_Project.LoadTestRecordsLat.Length > 0 Then
                Dim newLateralRecords As New List(Of LoadTest)

                For oiIndex As Integer = 0 To MOD_3D_Project.LoadTestRecordsLat().GetUpperBound(0)
                    If MOD_3D_Project.LoadTestRecordsLat(oiIndex) IsNot Nothing AndAlso Not MOD_3D_Project.LoadTestRecordsLat(oiIndex).Name.ToUpper().Contains("MERGED - DELETED") Then
                        newLateralRecords.Add(MOD_3D_Project.LoadTestRecordsLat(oiIndex))
                        Console.WriteLine(String.Format("Keeping lateral load test {0} -> {1}: {2}", oiIndex,
                                                    newLateralRecords.Count - 1, MOD_3D_Project.LoadTestRecordsLat(oiIndex).Name))
                    ElseIf MOD_3D_Project.LoadTestRecordsLat(oiIndex) IsNot Nothing Then
                        Console.WriteLine(String.Format("Deleting lateral load test {0}: {1}", oiIndex, MOD_3D_Project.LoadTestRecordsLat(oiIndex).Name))
                    End If
                Next

                If newLateralRecords.Count > 0 Then
                    P3.LoadTestRecordsLat = New LoadTest(newLateralRecords.Count - 1) {}
                    For i = 0 To newLateralRecords.Count - 1
                        P3.LoadTestRecordsLat(i) = newLateralRecords(i)
                    Next
                Else
                    P3.LoadTestRecordsLat = New LoadTest(-1) {}
                End If

                Console.WriteLine(String.Format("Lateral load tests: reduced to {0} records", newLateralRecords.Count))
            End If

        Catch ex As Exception
            Console.WriteLine(String.Format("Error cleaning up lateral load tests: {0}", ex.Message))
        End Try
    End Sub
    ''' <summary>
    ''' Imports one pile when the record has static load test results or remarks. Errors while
    ''' building the pile are logged and the import goes on; other errors are rethrown wrapped.
    ''' </summary>
    Private Sub ImportPilesFromPilotRevised(ByVal projectData As PILOTLoadTestRecord, ByRef P3 As Project3D_Deep, ByRef iBORING As Integer, ByRef iDS As Integer)
        ' FHWA pile import using existing PILOT import methodology
        If projectData?.StaticLoadTestResults IsNot Nothing OrElse (projectData?.StaticLoadTestRemarks IsNot Nothing AndAlso projectData.StaticLoadTestRemarks.Count() <> 0) Then
            Try
                ' Initialize variables needed for PILOT-style import
                Dim ILdT As Integer = -1

                ' Ensure the design section exists
                If P3.DesignSections.GetUpperBound(0) < iDS Then
                    ' iDS is ByRef, so the caller gets the index of the section actually added.
                    MOD_DesignSection.ADD_DesignSection(P3.DesignSections, False)
                    iDS = P3.DesignSections.GetUpperBound(0)
                End If
                MODprojectInfo.ResetProjectInfo(P3.DesignSections(iDS).ProjectInfo, 1)
                MODprojectInfo.ResetProjectInfo(P3.DesignSections(iDS).MyInfo, 1)

                Dim listCustomPressureEnvelope As New List(Of CustomPressureEnvelope) ' NOT USED
                Dim BorElev = P3.Borings(iBORING).TopElevation

                ' Add a basic boring to the project if only one exists
                Dim iBOR As Integer = 1
                ' P3.Borings(1) is read when the sections are built, so a project with a single
                ' boring gets a second one here.
                If P3.Borings.Count = 1 Then
                    Dim newBoring As New Boring(False, False)
                    newBoring.Name = "B1"
                    If newBoring.MyLayers.Count > 1 Then
                        newBoring.MyLayers(1).Ko = 0.5
                    End If
                    P3.Borings.Add(newBoring)
                End If

                ' Create a pile based on FHWA data - Use PILOT's pile creation logic adapted for FHWA
                Dim PILE As Pile
                Dim listOfSections As List(Of Object)
                Dim iNonHfixStart As Integer
                Dim iNonHfixEnd As Integer
                Dim iNonHelicalIndexBottom As Integer
                Dim totalExtension As Double
                Dim DS As DesignSection
                Dim minBoringY As Double
                Dim listOfBorings As List(Of Boring)
                Dim bor As Boring
                Dim LS As Lsection

                Try
                    ' Use the FHWA-adapted version of the pile creation logic
                    PILE = CreatePileFromPILOT(projectData, ILdT)
                    ' This Return leaves the whole Sub, so the settlement criteria below are not
                    ' reset. Errors caught by the inner Catch do not skip that reset.
                    If PILE Is Nothing Then Return
                    ' Use PILOT's section creation logic (adapted for FHWA naming)
                    listOfSections = ImportPilotNonHelicalSectionFixed(P3, projectData, PILE, P3.Borings(1), ILdT, iBOR)
                    ' Add to the project's section records
                    iNonHfixStart = MOD_3D_Project.NonHelicalSections.Count - 1
                    MOD_3D_Project.NonHelicalSections.AddRange(listOfSections)
                    iNonHfixEnd = MOD_3D_Project.NonHelicalSections.Count - 1

                    ' Get the lowest non-helical index, from FHWA import
                    iNonHelicalIndexBottom = MOD_3D_Project.NonHelicalSections.Count - 1
                    PILE.MyPile.X = 0.0 ' Horizontal offset of pile from boring location - Normally assume 0

                    ' Adjust pile length to reach ground surface
                    totalExtension = 0.0

                    ' A single added section spans the whole embedded length from 0 to Lfix.
                    If iNonHfixEnd - iNonHfixStart = 1 Then
                        LS = New Lsection(3, 0)
                        LS.Li = 0.0
                        LS.Lf = PILE.MyPile.Lfix
                        LS.dL = LS.Lf - LS.Li
                        LS.NonHelicalIndex = iNonHelicalIndexBottom
                        PILE.MyPile.Li.Add(LS)
                    Else
                        ' If we do not have a helical pile, then define the different sections; start at the bottom and work up
                        Dim Lstart As Double = 0.0
                        Dim Lincrement = 3.66 ' Length per section in m

                        ' New values for when we have custom tapers built into the pile
                        Dim iIndexTaper As Integer = -1
                        Dim taperLowerSection As Boolean = False
                        ' Only check for timber taper if it's explicitly a timber section
                        If projectData.Section?.ToUpper().Contains("TIMBER") Then
                            If iNonHfixEnd - iNonHfixStart = 2 Then ' Only apply taper for pile with 3 sections
                                ' This value is never below 1.0, so Lfix must exceed 1.0 for the
                                ' lower section to have a positive length.
                                Lincrement = Math.Min(6.0, Math.Max(1.0, PILE.MyPile.Lfix - 1.0)) ' Length of the top section
                                taperLowerSection = True
                                Console.WriteLine(String.Format("Timber pile with taper: DL = {0} m, taperLowerSection = {1}", Lincrement, taperLowerSection))

                                ' Timber pile with taper - use the overlapping length configuration
                                ' Create lower section with full length (overlapping with pointed lower part)
                                ' For a 3-section pile, use section index 1 as the lower cylindrical section
                                iIndexTaper = iNonHfixEnd - 1 ' Use index 1 when we have sections [pointed, cylindrical, timber]
                                ' The taper sections reverse the default order: the second-to-last
                                ' added section goes at the bottom and the last added one on top.
                                ' With Lfix = 10 the top length is Min(6, Max(1, 9)) = 6, so the
                                ' lower section spans 0 to 4 and the top one 4 to 10.
                                LS = New Lsection(3, 0)
                                LS.Li = Lstart
                                LS.Lf = Lstart + PILE.MyPile.Lfix - Lincrement
                                LS.dL = LS.Lf - LS.Li
                                LS.NonHelicalIndex = iIndexTaper
                                PILE.MyPile.Li.Add(LS)

                                ' Lstart ends at Lfix - Lincrement, below Lfix, so a taper pile
                                ' never gets a totalExtension.
                                Lstart += PILE.MyPile.Lfix - Lincrement

                                ' Add the reduced timber section on top (index 2 for [pointed, cylindrical, timber])
                                LS = New Lsection(3, 0)
                                LS.Li = Lstart
                                LS.Lf = PILE.MyPile.Lfix
                                LS.dL = LS.Lf - LS.Li
                                LS.NonHelicalIndex = iNonHfixEnd
                                LS.IsTampered = True ' Mark this as tampered so it shows as cylindrical
                                PILE.MyPile.Li.Add(LS)

                                ' Jumps past the monotube check. Its Else branch would otherwise
                                ' stack the default sections on top of the two taper sections.
                                GoTo FinishLayerCreation
                            End If
                        End If

                        If projectData.Section IsNot Nothing AndAlso projectData.Section.Contains("MONOTUBE") AndAlso iNonHfixEnd - iNonHfixStart = 2 Then
                            Lincrement = Math.Min(5.0, Math.Max(1.0, PILE.MyPile.Lfix - 1.0)) ' Length of the top section
                            taperLowerSection = True
                            Console.WriteLine(String.Format("Monotube pile with taper: DL = {0} m, taperLowerSection = {1}", Lincrement, taperLowerSection))

                            ' Monotube pile with taper - use the overlapping length configuration
                            ' Create lower section with full length (overlapping with pointed lower part)
                            ' For a 3-section pile, use section index 1 as the lower cylindrical section
                            iIndexTaper = iNonHfixEnd - 1
                            LS = New Lsection(3, 0)
                            LS.Li = Lstart
                            LS.Lf = Lstart + PILE.MyPile.Lfix - Lincrement
                            LS.dL = LS.Lf - LS.Li
                            LS.NonHelicalIndex = iIndexTaper
                            PILE.MyPile.Li.Add(LS)

                            Lstart += PILE.MyPile.Lfix - Lincrement

                            ' Add the reduced section on top
                            LS = New Lsection(3, 0)
                            LS.Li = Lstart
                            LS.Lf = PILE.MyPile.Lfix
                            LS.dL = LS.Lf - LS.Li
                            LS.NonHelicalIndex = iNonHfixEnd
                            LS.IsTampered = True ' Mark this as tampered so it shows as cylindrical
                            PILE.MyPile.Li.Add(LS)
                        Else
                            ' for both default HP sections and custom sections, assume that the bottom most section is the pointed end section
                            For iINDEX As Integer = iNonHfixEnd To iNonHfixStart + 1 Step -1
                                ' Each default section is 3.66 long whatever Lfix is, and the last
                                ' added section sits at the bottom. Three sections give 0-3.66,
                                ' 3.66-7.32 and 7.32-10.98; with Lfix = 10 the extension is 0.98.
                                LS = New Lsection(3, 0)
                                LS.Li = Lstart
                                LS.Lf = Lstart + Lincrement
                                LS.dL = LS.Lf - LS.Li
                                LS.NonHelicalIndex = iINDEX
                                PILE.MyPile.Li.Add(LS)

                                Lstart += Lincrement
                            Next iINDEX
                        End If
FinishLayerCreation:
                        ' Set tampering flags for transition detection in drawings
                        If PILE.MyPile.Li.Count > 1 Then
                            ' The top section takes the taper flag: True after either taper
                            ' branch, False for the default stack.
                            PILE.MyPile.Li.Item(PILE.MyPile.Li.Count - 1).IsTampered = taperLowerSection
                        End If

                        ' Calculate the total extension if the sections reach beyond Lfix
                        If Lstart >= PILE.MyPile.Lfix Then
                            totalExtension = Lstart - PILE.MyPile.Lfix
                        End If
                    End If

                    ' Like PILOT, assume that all of the PILE's soil layers are the same as the boring used to find the pile resistance
                    DS = P3.DesignSections(iDS)
                    DS.BoringIndex = iBORING
                    MODprojectInfo.CopyProjectInfoLocationData(P3.GeneralInfo, DS.ProjectInfo)
                    MODprojectInfo.CopyProjectInfoLocationData(P3.GeneralInfo, DS.MyInfo)


                    ' Use PILOT-style import configuration (adapted for FHWA)
                    ConfigurePilotDesignSectionFixed(DS, projectData, PILE, totalExtension, P3)
                    Dim recordPileLength As Double
                    ' Double.TryParse uses the current culture. An unparsable record length, or
                    ' one not longer than the pile, leaves the pile as built.
                    If projectData.PileLength IsNot Nothing AndAlso Double.TryParse(projectData.PileLength, recordPileLength) Then
                        Dim currentLength = PILE.Lfix + PILE.Lfree
                        If recordPileLength > currentLength Then
                            ' Lfix 10 and Lfree 0.5 against a record length of 12 add 1.5 to
                            ' Lfree, to Z and to the top section, which is last in Li because
                            ' sections are built bottom up.
                            Dim addLength = recordPileLength - currentLength
                            PILE.MyPile.Lfree += addLength
                            PILE.MyPile.Z += addLength
                            Dim iLi = PILE.MyPile.Li.Count - 1
                            PILE.MyPile.Li.Item(iLi).dL += addLength
                            PILE.MyPile.Li.Item(iLi).Lf += addLength
                        End If
                    End If

                    ' Link FHWA load tests to the appropriate foundation model's stage
                    LinkPilotLoadTestsToFoundationFixed(DS, projectData, P3)

                    Dim deltaY As Double
                    Dim stage As Stage
                    ' A surface at 100.0 and a boring top at 98.5 move the boring up by 1.5. The
                    ' comparison is exact, so any difference moves it.
                    If DS.Stages(0).SurfaceL(0).Y <> P3.Borings(DS.BoringIndex).MyLayers(1).EL Then ' If the initial stage surface differs from the top of the boring, move the whole boring
                        deltaY = DS.Stages(0).SurfaceL(0).Y - P3.Borings(DS.BoringIndex).MyLayers(1).EL
                        MOD_DesignSection.Move_Boring(P3.Borings(DS.BoringIndex), 0.0, deltaY)
                    End If

                    ' If the stage's surface is below the water elevation and below zero, then reset the stage's water elevations to zero
                    For Each stage In DS.Stages()
                        ' A surface at -2.0 under water at 1.0 gets both water levels set to 0.0.
                        ' A surface at 3.0 under water at 5.0 keeps its levels, since only
                        ' surfaces below zero qualify.
                        If stage.SurfaceL(0).Y < stage.Water.Z AndAlso stage.SurfaceL(0).Y < 0.0 Then
                            stage.Water.Z = 0.0
                            stage.Water.Zexc = 0.0
                        End If
                    Next

                    ' Determine boring elevation and section for PILOT-style import (adapted for FHWA)
                    minBoringY = P3.Borings(DS.BoringIndex).ReturnBottomElevation(DS.ProjectInfo.Bottom)

                    ' Make sure the bottom reaches below the pile tip
                    minBoringY = Math.Min(minBoringY, DS.PileSupports(0).MyPile.Z - DS.PileSupports(0).MyPile.Lfix)
                    ' Increase the depth of the minimum boring elevation to account for low capacity piles
                    minBoringY = minBoringY - 4.0
                    ' A boring bottom of -15 and a pile tip (Z - Lfix) of -18 give -22, and all
                    ' three bottoms take that same value.
                    DS.ProjectInfo.Bottom = minBoringY
                    DS.MyInfo.Bottom = minBoringY
                    DS.GlobalXY.Ymin = minBoringY
                    ' SPT use is cleared first, so it stays off when no SPT record matches the
                    ' boring name. The three estimate flags stay off even when one does.
                    DS.SPTindex = -1
                    DS.Stages(0).HelicalSettings.Soil_EstimateSu_FromSPT = False
                    DS.Stages(0).HelicalSettings.SoilFrictionFromSPT = 0
                    DS.Stages(0).HelicalSettings.Soil_EstimateE_FromSPT = False
                    ' Now link the SPT record of the boring if available
                    If P3.SPT_Records.Count > 0 Then
                        Dim iSPTindex As Integer = SPT_Record.ReturnIndexFromName(P3.SPT_Records, P3.Borings(DS.BoringIndex).Name, True)
                        If iSPTindex >= 0 Then
                            DS.SPTindex = iSPTindex
                        End If
                    End If


                Catch ex As Exception
                    Console.WriteLine(String.Format("Error importing pile {0}: {1}", projectData.ID, ex.Message))
                End Try
                ' Runs after logged pile errors too. Only an existing array is replaced, by a
                ' single Davisson criterion; a Nothing array stays Nothing.
                If MOD_Helical.PileSettlementCriteria IsNot Nothing Then
                    ReDim Preserve MOD_Helical.PileSettlementCriteria(0 To 0)
                    MOD_Helical.PileSettlementCriteria(0) = New PileSettlementAcceptance
                    MOD_Helical.PileSettlementCriteria(0).SetFrom_Davisson(2)
                End If

            Catch ex As Exception
                ' Keeps the original exception as InnerException.
                Throw New Exception(String.Format("Error in FHWA pile import: {0}", ex.Message), ex)
            End Try
        End If
    End Sub

End Module
