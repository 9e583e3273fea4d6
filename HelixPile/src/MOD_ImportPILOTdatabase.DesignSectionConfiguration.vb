Imports System.Text


Partial Module MOD_ImportPILOTdatabase

#Region "PILOT SQLITE JSON DATABASE IMPORT"


#Region "Pilot Section Creation Method"

    ' Methods to create concrete sections for non-helical piles with embedded sections


    ''' <summary>
    ''' Creates concrete sections for non-helical piles using the same patterns as aashtoHYsoils
    ''' </summary>
    ''' <param name="P3">Project3D_Deep object</param>
    ''' <param name="foundation">PILOT load test record containing pile properties</param>
    ''' <param name="pile">Pile object to configure (modified in-place)</param>
    ''' <param name="b">Boring object (modified in-place if needed)</param>
    ''' <param name="iConc">Input/Output: Concrete section counter (incremented for each section created)</param>
    ''' <param name="MyU">Input/Output: Unit system (1=English, 2=Metric)</param>
    ''' <returns>List of objects (ConcreteSection or null)</returns>
    Private Function ImportPilotNonHelicalSectionFixed(ByRef P3 As Project3D_Deep, foundation As PILOTLoadTestRecord, ByRef pile As Pile, ByRef b As Boring, ByRef iConc As Integer, ByRef MyU As Integer) As List(Of Object)

        ' This collects the sections built below. Builders returning Nothing add nothing.
        Dim oMaterials As New List(Of Object)

        ' Configure pile properties for non-helical PILOT import
        pile.MyPile.PileTipPlugCondition = 1  ' Closed-end (plugged) pile

        ' IMPORTANT: DO NOT ASSIGN MATERIAL TO PILE GEOMETRY HERE
        ' Material assignment should only be done at the borehole P3.Borings[index].Profile.Layers[]
        ' Pile geometry will reference OriginalMaterialName from the layer that overlaps the pile location

        ' Determine section type based on foundation pile type
        Dim sectionTypeCode As String = If(foundation.PileType, "").ToUpper
        ' This stays empty when no keyword matches, and that case falls to the H-pile default.
        Dim pileSectionType As String = ""

        ' These checks run in order and each match overwrites the one before, so the last matching
        ' keyword wins: a type holding both "HP" and "PC" ends as PRESTRESSED_CONCRETE, and one
        ' holding "PIPE" and "MONO" ends as MONOTUBE. With no match the empty string reaches Case
        ' Else.
        If sectionTypeCode.Contains("HP") = True Then
            pileSectionType = "HP"
        End If
        If sectionTypeCode.Contains("HP") = True Then
            pileSectionType = "HP"
        End If

        If sectionTypeCode.Contains("PIPE") Then
            pileSectionType = "PIPE"
        End If
        If sectionTypeCode.Contains("PIPE") AndAlso (sectionTypeCode.Contains("CIP") OrElse sectionTypeCode.Contains("CAST")) Then
            pileSectionType = "CMP"
        End If
        If sectionTypeCode.Contains("TIMBER") Or sectionTypeCode.Contains("WOOD") Then
            pileSectionType = "TIMBER"
        End If
        If sectionTypeCode.Contains("PC") Then
            pileSectionType = "PRESTRESSED_CONCRETE"
        End If
        If sectionTypeCode.Contains("MONO") Then
            pileSectionType = "MONOTUBE"
        End If


        Try
            Select Case pileSectionType.ToUpper

                Case "HP"
                    ' Create steel H-pile section using CreateSteelHPileSection function (like aashtoHYsoils CreateSteelFPSection)
                    Dim PC As ConcreteSection = CreateSteelHPileSection(foundation, MyU)

                    If PC IsNot Nothing Then
                        ' Add to sections collection using interface function (like aashtoHYsoils)
                        oMaterials.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(PC))
                    End If

                    ' Set pile tip condition for H-piles
                    pile.MyPile.PileTipPlugCondition = 0

                Case "PIPE"
                    ' Create steel pipe section using CreateSteelPipeSection function (like aashtoHYsoils CreatepipeSection)
                    Dim pipeConcreteSec As ConcreteSection = CreateSteelPipeSection(foundation, MyU)
                    If pipeConcreteSec IsNot Nothing Then
                        ' Add to sections collection using interface function (like aashtoHYsoils)
                        oMaterials.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(pipeConcreteSec))
                    End If

                Case "TIMBER"
                    ' Create timber section using CreateTimberSection-like function (like aashtoHYsoils createTimberSection)
                    Dim timberSections As List(Of ConcreteSection) = CreateTimberSections(foundation, MyU, P3)
                    AddConcreteSectionsToSections(oMaterials, timberSections)

                Case "PRESTRESSED_CONCRETE"
                    ' Create prestressed concrete section
                    Dim pcSection As ConcreteSection = CreateSquareConcreteSection(foundation, 2, iConc, P3)
                    If pcSection IsNot Nothing Then
                        ' Add to sections collection using interface function (like aashtoHYsoils)
                        oMaterials.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(pcSection))
                    End If

                Case "CMP" ' Cast in place
                    Dim cmpSection As ConcreteSection = CreateSteelPipeSection(foundation, MyU)
                    If cmpSection IsNot Nothing Then
                        cmpSection.SteelSecHasConc = True
                        ' The concrete core fills the inside of the pipe, so H is the inner
                        ' diameter. For example, D = 12.75 and tP = 0.375 give H = 12.0.
                        cmpSection.H = cmpSection.SteelBMS(0).BM.D - 2 * cmpSection.SteelBMS(0).BM.tP
                        ' Add to sections collection using interface function (like aashtoHYsoils)
                        oMaterials.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(cmpSection))
                    End If

                Case "MONOTUBE"
                    ' Create monotube sections
                    Dim monoTubeConcSecs As List(Of ConcreteSection) = CreateMonotubeSections(foundation, 2, iConc, P3)
                    AddConcreteSectionsToSections(oMaterials, monoTubeConcSecs)

                Case Else
                    ' Default to steel H-pile if type is unknown
                    foundation.Section = "HP12x53"
                    Dim hpSection As ConcreteSection = CreateSteelHPileSection(foundation, MyU)
                    If hpSection IsNot Nothing Then
                        ' Add to sections collection using interface function
                        oMaterials.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(hpSection))
                    End If
                    ' This is an H-pile fallback, so it gets the same open-end tip as the HP case.
                    ' That overrides the closed-end value set at the top.
                    pile.MyPile.PileTipPlugCondition = 0

            End Select
        Catch ex As Exception
            ' Sections added before the failure stay in the list, so the fallback H-pile is
            ' appended after them. Unlike the HP and Case Else branches, this path leaves the plug
            ' condition as it was.
            Console.WriteLine($"Error creating sections for pile {foundation.Section}: {ex.Message}")
            ' Fallback to default section
            foundation.Section = "HP12x53"
            Dim hpSection As ConcreteSection = CreateSteelHPileSection(foundation, MyU)
            If hpSection IsNot Nothing Then
                ' Add to sections collection using interface function
                oMaterials.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(hpSection))
            End If
        End Try

        ' The list is empty when every section builder returned Nothing.
        Return oMaterials
    End Function

    ''' <summary>
    ''' Configures the design section for a PILOT pile
    ''' </summary>
    Private Sub ConfigurePilotDesignSectionFixed(ByRef ds As DesignSection, foundation As PILOTLoadTestRecord,
                                                     pile As Pile, DLoffsetTOP As Double,
                                                     ByRef P3 As Project3D_Deep)

        ' Any failure is only logged, so ds can be left partly configured.
        Try
            ' Set design section name
            ds.Name = $"Pile: {pile.MyPile.Name}"
            ds.ProjectInfo.Name = ds.Name
            ' Stages are reset before supports and stage settings are written, so nothing from an
            ' earlier stage set carries over.
            ds.ResetStages(0)

            ' Add pile as support
            ds.PileSupports = New List(Of Pile)()
            ds.PileSupports.Add(pile)


            Dim iinmax As Integer = ds.GetNumberOfWalls()
            For ii = 0 To iinmax
                ' 62.4 is the unit weight of water in pcf, matching the English unit system set
                ' below.
                ds.Staging(ii).Water.g = 62.4
            Next

            ' Z is rounded to a whole number before PDZ copies it, so ground and surface sit at
            ' that value. For example, 103.6 becomes 104. DLoffsetTOP then moves only the pile top
            ' and leaves the ground where it is.
            pile.MyPile.Z = Math.Round(pile.MyPile.Z)
            Dim PDZ As Double = Math.Round(pile.MyPile.Z, 2) 'rounded ground elevation
            pile.MyPile.Z += DLoffsetTOP 'adjust pile top elevation to be below the layer that entends from boring elevation


            ' Set boring elevation
            ' Set ground surface bounds BEFORE calling ApplyAxialGeoSuggestedSettings
            ' Top should be higher than pile top for proper pile length calculation
            ' Bottom should accommodate pile bottom with some margin
            ds.ProjectInfo.Top = pile.MyPile.Z + 25
            ' Bottom is the pile top minus both lengths minus 10. For example, Z = 104, Lfix = 40
            ' and Lfree = 0.1 give a bottom of 53.9.
            ds.ProjectInfo.Bottom = pile.MyPile.Z - pile.MyPile.Lfix - pile.MyPile.Lfree - 10.0 ' 10 ft below pile bottom

            ' Set Right/Left boundaries before calling ApplyAxialGeoSuggestedSettings
            ' Default 30 ft wide ground surface
            ds.ProjectInfo.Right = 15.0    ' Half of boring layer width (15 ft on each side = 30 ft total, common in aashtoHYsoils)
            ds.ProjectInfo.Left = -15.0
            ds.ProjectInfo.UnitSystem = 1 ' English units
            ResetProjectInfo(ds.ProjectInfo, 1)
            ' MyInfo is replaced by ProjectInfo at the end of this method, so these settings only
            ' hold until then.
            ds.MyInfo.UnitSystem = 1 ' English units
            ResetProjectInfo(ds.MyInfo, 1)


            ' Create default ground surface to ensure pile tip is within profile (critical fix)
            ds.Stages(0).SurfaceL = New Dpoint(1) {}
            ' The flat surface spans the full width from Left to Right at the rounded ground
            ' elevation. It is not at the offset pile top.
            ds.Stages(0).SurfaceL(0).X = ds.ProjectInfo.Left
            ds.Stages(0).SurfaceL(1).X = ds.ProjectInfo.Right
            ds.Stages(0).SurfaceL(0).Y = PDZ
            ds.Stages(0).SurfaceL(1).Y = PDZ

            ' Adjust pile elevation to ensure it's within boring bounds
            Dim designpilelength As Double = foundation.EmbeddedPileLength ' pile length in feet
            ' The top is shifted only while it still sits at the rounded ground elevation. If
            ' GetLength returns 40.1 and the design length is 40, the top rises by 0.1. Math.Max
            ' keeps the shift from ever lowering the top.
            If designpilelength > 0 AndAlso Math.Round(pile.Z, 3) = Math.Round(PDZ, 3) Then
                Dim NewZ = Math.Max(pile.MyPile.GetLength() - designpilelength, 0.0)
                pile.MyPile.Z += Math.Round(NewZ, 3)

            End If
            ' Set water table
            ds.Stages(0).Water.Z = PDZ - 15
            ds.Stages(0).Water.Mode = Water_Mode.Horizontal

            ' Use PILOT water table data if available, otherwise use DEFAULT
            Dim wtDepth As Double
            ' DepthWaterTable is a depth below ground, so it is subtracted from PDZ. For example,
            ' PDZ 104 and a depth of 7.5 give a water level of 96.5. A value that is missing or
            ' not numeric keeps the 15 ft default set above.
            If P3.Borings(ds.BoringIndex).DepthWaterTable IsNot Nothing AndAlso
               Double.TryParse(CStr(P3.Borings(ds.BoringIndex).DepthWaterTable), wtDepth) Then
                ds.Stages(0).Water.Z = Math.Round(PDZ - wtDepth, 3)

            End If
            ' Configure helical analysis settings
            ds.Stages(0).HelicalSettings.PerformDepthAnalysis = False ' Disable depth analysis
            ds.Stages(0).HelicalSettings.PerformSettlementAnalysis = True ' Enable settlement analysis
            ds.Stages(0).HelicalSettings.BearingCapEquation = 1 'API Equation
            ds.Stages(0).HelicalSettings.Settlement_Ymax = 5.0
            ds.Stages(0).HelicalSettings.MaxDepth = 90.0
            ds.Stages(0).HelicalSettings.DeltaDepth = 0.5


            ' Install method code 2 gets 50, and every other code gets 100.
            ds.Stages(0).HelicalSettings.DFRC = If(pile.MyPile.PileInstallMethod = 2, 50, 100)  ' Driven=50%, other=100%

            ' Set codes
            ds.ConcCodeIndex = 25 ' ACI code
            ds.SteelCodeIndex = 37 ' AISC steel code
            ds.MySteelCode = ds.SteelCodeIndex
            ds.MySupportConcCodeALL = ds.ConcCodeIndex

            ' CRITICAL: Disable custom line mode to ensure pile length calculation works properly
            ' With UseCustomLineMode=TRUE, only the custom layer lines are used for analysis,
            ' which can cause "pile tip is not within profile" errors if the pile extends below
            ' the custom layers. Setting UseCustomLineMode=FALSE ensures the full soil profile
            ' is used for pile length calculations.
            ds.UseCustomLineMode = False

            ' Clear any custom layer lines to ensure clean geometry calculation
            ds.LayerLines = New List(Of SurfaceLine)()

            ' Apply AxialGeoSuggestedSettings to ensure proper pile length calculation
            ds.ApplyAxialGeoSuggestedSettings()

            ' 30 is used when the record has no positive design load. Otherwise the load is
            ' doubled, so 45 gives 90.
            Dim DL As Double = 30.0
            If foundation.DesignLoad > 0 Then DL = foundation.DesignLoad * 2 ' Twice the design load
            ' Apply design load from foundation record
            ds.PileSupports(0).ResetLoad(0, DL, 0, 0)

            ' Set global coordinates
            ds.GlobalXY.Xmin = ds.ProjectInfo.Left
            ds.GlobalXY.Xmax = ds.ProjectInfo.Right
            ds.GlobalXY.Ymax = ds.ProjectInfo.Top
            ds.GlobalXY.Ymin = ds.ProjectInfo.Bottom
            ' This runs last so MyInfo takes the bounds and units set above.
            ds.MyInfo = ds.ProjectInfo ' Sync unit system
        Catch ex As Exception
            Console.WriteLine($"Error configuring design section: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Links a design section to PILOT load test data for settlement analysis
    ''' </summary>
    ''' <param name="ds">Design section to configure</param>
    ''' <param name="foundation">PILOT foundation record containing test data</param>
    ''' <param name="P3">Project3D_Deep object containing load test records</param>
    Private Sub LinkPilotLoadTestsToFoundationFixed(ByRef ds As DesignSection, foundation As PILOTLoadTestRecord,
                                                        ByRef P3 As Project3D_Deep)

        Try
            ' Get static load tests for this foundation
            Dim staticTests As List(Of StaticLoadTestResult) = foundation.StaticLoadTestResults

            ' When the list is Nothing, ?.Count gives Nothing and the comparison does not pass, so
            ' a null list takes the "no load tests" branch.
            If staticTests?.Count > 0 Then
                Console.WriteLine($"Found {staticTests.Count} load tests for foundation {foundation.ID}")

                ' Step 1: Find and assign the LoadTestIndex to the first stage
                Dim selectedTestIndex As Integer = -1

                ' Search for LoadTestRecords with PileID matching the foundation ID
                If P3.LoadTestRecords IsNot Nothing AndAlso P3.LoadTestRecords.Length > 0 Then
                    ' Only the first record whose PileID equals the foundation ID is taken for
                    ' stage 0.
                    For i = 0 To P3.LoadTestRecords.GetUpperBound(0)
                        If P3.LoadTestRecords(i) IsNot Nothing AndAlso
                           P3.LoadTestRecords(i).PileID = foundation.ID Then
                            selectedTestIndex = i
                            Exit For
                        End If
                    Next
                End If

                If selectedTestIndex >= 0 Then
                    ds.Stages(0).LoadTestIndex = selectedTestIndex
                    ds.Stages(0).Name = $"Test: {P3.LoadTestRecords(selectedTestIndex).Name}"
                    ds.Name &= $" - Test: {P3.LoadTestRecords(selectedTestIndex).Name}"
                    ds.Stages(0).HelicalSettings.PerformSettlementAnalysis = True ' Enable settlement analysis
                    ds.Stages(0).HelicalSettings.PerformDepthAnalysis = False
                    ds.Stages(0).HelicalSettings.Settlement_Ymax = 5.0
                    ' This overrides the 90 ft MaxDepth and 0.5 DeltaDepth set in
                    ' ConfigurePilotDesignSectionFixed, but only for stage 0 and only when a test
                    ' matched.
                    ds.Stages(0).HelicalSettings.MaxDepth = 30.0
                    ds.Stages(0).HelicalSettings.DeltaDepth = 0.25

                    ' This replaces the 5.0 set just above with the value from the matched test
                    ' record, passing 5.0 to ReturnMaxY.
                    ds.Stages(0).HelicalSettings.Settlement_Ymax = P3.LoadTestRecords(selectedTestIndex).ReturnMaxY(5.0)

                    Console.WriteLine($"Assigned load test index {selectedTestIndex} to design section {ds.Name}")
                Else
                    Console.WriteLine($"Warning: Could not find matching load test for foundation {foundation.ID}")
                    ds.Stages(0).LoadTestIndex = -1
                End If

                ' Step 2: If there are multiple load tests, add stages for each additional test
                If P3.LoadTestRecords IsNot Nothing AndAlso P3.LoadTestRecords.Length > 1 Then
                    ' Find all load tests that match this foundation (excluding the one already assigned to Stage 1)
                    Dim matchingTestIndexes As New List(Of Integer)
                    ' This pass also accepts a PileID equal to the ID as a string, or a whole-word
                    ' match in the test name, and skips the test already on stage 0. When no
                    ' PileID matched above, selectedTestIndex is -1, stage 0 keeps -1, and every
                    ' match here gets its own added stage starting at stage 1.
                    For i = 0 To P3.LoadTestRecords.GetUpperBound(0)
                        If P3.LoadTestRecords(i) IsNot Nothing AndAlso
                           i <> selectedTestIndex AndAlso
                           (P3.LoadTestRecords(i).PileID = foundation.ID OrElse
                            P3.LoadTestRecords(i).PileID = foundation.ID.ToString() OrElse
                            IsExactPileMatch(P3.LoadTestRecords(i).Name, foundation.ID)) Then
                            matchingTestIndexes.Add(i)
                        End If
                    Next

                    ' Add stages for each additional load test
                    For j = 0 To matchingTestIndexes.Count - 1
                        ' Added stages start at 1 because stage 0 holds the first matched test or
                        ' -1.
                        Dim stgg = j + 1
                        ds.AddStage(ds.Stages(), stgg)
                        ds.Stages(stgg).LoadTestIndex = matchingTestIndexes(j)
                        ds.Stages(stgg).Name = $"Test: {P3.LoadTestRecords(matchingTestIndexes(j)).Name}"
                        ds.Stages(stgg).HelicalSettings.PerformSettlementAnalysis = True
                        ds.Stages(stgg).HelicalSettings.PerformDepthAnalysis = False
                        ds.Stages(stgg).HelicalSettings.Settlement_Ymax = 5.0
                        Console.WriteLine($"Added additional stage {stgg} with load test index {matchingTestIndexes(j)}")
                    Next
                End If
                If ds.PileSupports.Count > 0 Then
                    ' Turning off IsSameAllStages lets each stage carry its own FZ. Tension tests
                    ' get -1 and all other tests +1. Stages with no valid test index keep whatever
                    ' load they already had.
                    ds.PileSupports(0).MyLoads.MyLoads(0).IsSameAllStages = False
                    For jj = 0 To ds.GetNumberOfStages
                        ' The bounds check skips stages marked -1 and any index outside
                        ' LoadTestRecords.
                        If ds.Stages(jj).LoadTestIndex >= 0 AndAlso ds.Stages(jj).LoadTestIndex <= P3.LoadTestRecords.GetUpperBound(0) Then
                            If P3.LoadTestRecords(ds.Stages(jj).LoadTestIndex).IsTensionTest = True Then
                                ds.PileSupports(0).MyLoads.MyLoads(0).VAL(jj).FZ = -1.0 ' Set tension load
                            Else
                                ds.PileSupports(0).MyLoads.MyLoads(0).VAL(jj).FZ = 1.0 ' Set compression load
                            End If
                        End If
                    Next
                End If
                ' Step 3: Handle Lateral Load Tests (if any)
                If Project3D.LoadTestRecordsLat IsNot Nothing AndAlso P3.LoadTestRecordsLat.Length > 0 Then

                    ' Find lateral load tests that match this foundation
                    Dim selectedLatTestIndexes As New List(Of Integer)
                    For i = 0 To LoadTestRecordsLat().GetUpperBound(0)
                        If P3.LoadTestRecordsLat(i) IsNot Nothing Then
                            If P3.LoadTestRecordsLat(i).PileID = foundation.ID OrElse
                               IsExactPileMatch(P3.LoadTestRecordsLat(i).Name, foundation.ID) Then
                                selectedLatTestIndexes.Add(i)
                            End If
                        End If
                    Next

                    ' If any lateral load tests were selected, add them to new stages
                    If selectedLatTestIndexes.Count > 0 Then
                        ' Get the current number of stages
                        Dim currentStages = ds.GetNumberOfStages()

                        ' Add stages for each lateral load test
                        For k = 0 To selectedLatTestIndexes.Count - 1
                            ' Create a new stage after the current ones
                            Dim latStageIndex = currentStages + k + 1

                            ' Make sure we have enough stages
                            If latStageIndex > ds.GetNumberOfStages() Then
                                ' Lateral stages are numbered one past the stage count read before
                                ' this loop, so they always follow the axial-test stages. For
                                ' example, with a count of 2 the first lateral test goes to stage
                                ' 3 and the second to stage 4.
                                ds.AddStage(ds.Stages(), latStageIndex)
                            End If

                            ' Set up the lateral test in this stage
                            ds.Stages(latStageIndex).LateralLoadIndex = selectedLatTestIndexes(k)
                            ds.Stages(latStageIndex).Name = $"Lat Test: {P3.LoadTestRecordsLat(selectedLatTestIndexes(k)).Name}"

                            Console.WriteLine($"Added lateral load test index {selectedLatTestIndexes(k)} to stage {latStageIndex}")
                        Next
                    End If
                End If

            Else
                Console.WriteLine($"No load tests found for foundation {foundation.ID}")
                ' -1 marks stage 0 as having no load test, and the FZ loop skips such stages.
                ds.Stages(0).LoadTestIndex = -1
            End If

        Catch ex As Exception
            ' Stages already added before the failure remain. Only stage 0's test link is cleared.
            Console.WriteLine($"Error linking load tests for foundation {foundation.ID}: {ex.Message}")
            ds.Stages(0).LoadTestIndex = -1
        End Try
    End Sub

    ''' <summary>
    ''' Checks for exact pile matches in test names using word boundary separation
    ''' Prevents cases like "EX-49-1" matching "EX-49-12"
    ''' </summary>
    ''' <param name="testName">Name of the load test to check</param>
    ''' <param name="pileDesignation">Pile designation to match against</param>
    ''' <returns>True if exact match found as whole word</returns>
    Private Function IsExactPileMatch(testName As String, pileDesignation As String) As Boolean
        ' Split by common separators and check for exact word matches
        Dim words = testName.Split(New String() {" ", "-", "_", "."}, StringSplitOptions.RemoveEmptyEntries)
        ' Matching ignores case and compares only whole pieces. "EX-49-12" splits into EX, 49 and
        ' 12, so "49" and "12" match but "1" does not. A designation that itself holds a space,
        ' hyphen, underscore or dot can never equal a piece, so it returns False.
        Return words.Contains(pileDesignation, StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Creates a pile from a PILOT load test record
    ''' </summary>
    Private Function CreatePileFromPILOT(testRecord As PILOTLoadTestRecord, ByRef iConc As Integer) As Pile
        ' If ImportPilotNonHelicalSectionFixed runs on this pile later, it resets the plug
        ' condition chosen by SetPILOTPileInstallationMethod.
        Dim pile As New Pile()
        Try

            ' Set basic pile identification
            pile.MyPile.Name = If(String.IsNullOrEmpty(testRecord.LabNumber),
                                 $"Pile-{testRecord.ID}",
                                 $"Pile-{testRecord.LabNumber}")

            ' Set pile geometry using EmbeddedPileLength
            SetPILOTPileGeometry(pile, testRecord)

            ' Set pile position using PileToeElevation + EmbeddedPileLength
            SetPILOTPilePosition(pile, testRecord)

            ' Set installation method and construction details
            SetPILOTPileInstallationMethod(pile, testRecord)
            SetPILOTConstructionDetails(pile, testRecord)

            ' Initialize pile properties
            pile.MyPile.Redim_Support_Nstages(0)
            pile.Redim_ResultsNstages(0, False)
            ' This is set after the stage arrays are sized for the single stage 0.
            pile.MyPile.IsActive(0) = True
            pile.MyPile.Angle = 90 ' Vertical pile
            pile.MyPile.IsPermanent = True

            ' Set pile type based on PILOT data (like Go_NonHelicalPileImportTool)
            Try
                ' An empty type leaves DeepFoundationTypeCode unchanged. A failed lookup is
                ' ignored so that the pile is still returned.
                If Not String.IsNullOrEmpty(testRecord.PileType) Then
                    pile.MyPile.DeepFoundationTypeCode = Helical_Pile.GetDeepFoundationTypeConstant(testRecord.PileType)
                End If
            Catch ex As Exception
            End Try

            Return pile

        Catch ex As Exception
            Console.WriteLine($"Error creating pile from PILOT test {testRecord.LabNumber}: {ex.Message}")
            ' Callers receive Nothing on any failure and must check for it before use.
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Sets pile geometry for PILOT data using embedded pile length calculation
    ''' </summary>
    Private Sub SetPILOTPileGeometry(ByRef pile As Pile, testRecord As PILOTLoadTestRecord)
        Try
            Dim PL = testRecord.EmbeddedPileLength

            ' Use embedded pile length for pile length
            pile.MyPile.Lfix = PL
            ' A small nonzero free length is kept above ground. ConfigurePilotDesignSectionFixed
            ' subtracts it along with Lfix when setting the profile bottom.
            pile.MyPile.Lfree = 0.1

            ' Set defaults if missing data
            If pile.MyPile.Lfix <= 0 Then pile.MyPile.Lfix = 35.0 ' 35 ft default

            ' A positive length under 1 ft is raised to 3 ft. For example, 0.5 becomes 3.0. Zero
            ' or a negative value was already replaced by 35 above.
            If pile.MyPile.Lfix < 1.0 Then pile.MyPile.Lfix = 3.0
            Console.WriteLine($"Pile length: {PL:F2} ft = {pile.MyPile.Lfix:F2} ft")

        Catch ex As Exception
            Console.WriteLine($"Error setting PILOT pile geometry: {ex.Message}")
            ' Set defaults
            pile.MyPile.Lfix = 32.0
            pile.MyPile.Lfree = 3.0
        End Try
    End Sub

    ''' <summary>
    ''' Sets pile position for PILOT data using PileToeElevation and EmbeddedPileLength
    ''' </summary>
    Private Sub SetPILOTPilePosition(ByRef pile As Pile, testRecord As PILOTLoadTestRecord)
        Try
            pile.MyPile.X = 0

            pile.MyPile.Y = 0

            Dim GLRef As Double = 0.0              'pile toe elevation

            If Not String.IsNullOrEmpty(testRecord.PileToeElevation) Then
                ' An unparseable toe elevation leaves GLRef at 0, so the top falls at the embedded
                ' length itself.
                Double.TryParse(testRecord.PileToeElevation, GLRef)

            End If
            Dim embeddedLength As Double = testRecord.EmbeddedPileLength

            ' Add embedded pile length to toe elevation like DesignSection.vb adds Lfree + Lfix to pile top
            Dim groundElevPL As Double = GLRef + embeddedLength
            ' Top equals toe plus embedded length. For example, a toe at 60 with 40 ft embedded
            ' puts the top at 100.
            pile.MyPile.Z = groundElevPL

            Console.WriteLine($"Pile position: Ground={groundElevPL:F2} ft = {pile.MyPile.Z:F2} ft")

        Catch ex As Exception
            Console.WriteLine($"Error setting PILOT pile position: {ex.Message}")
            pile.MyPile.X = 0
            pile.MyPile.Y = 0
            pile.MyPile.Z = 0
        End Try
    End Sub

    ''' <summary>
    ''' Sets pile installation method based on PILOT pile type data
    ''' </summary>
    Private Sub SetPILOTPileInstallationMethod(ByRef pile As Pile, testRecord As PILOTLoadTestRecord)
        Try
            ' Set pile type based on PILOT data
            Dim constructionMethod As String = If(testRecord.PileType, "").ToUpper()
            pile.MyPile.PileInstallMethod = Pile_Install_Method.Driven

            ' also deal the PileTip plug condition to not raize error in pile length calcs (pile tip is not within profile error)
            If constructionMethod.Contains("HP") OrElse
               constructionMethod.Contains("STEEL") OrElse
               constructionMethod.Contains("PIPE") OrElse
               constructionMethod.Contains("TIMBER") OrElse
               constructionMethod.Contains("WOOD") OrElse
               constructionMethod.Contains("PC") OrElse
               constructionMethod.Contains("PRESTRESS") Then
                pile.MyPile.PileInstallMethod = Pile_Install_Method.Driven


            ElseIf constructionMethod.Contains("CIP") OrElse
                   constructionMethod.Contains("CAST") OrElse
                   constructionMethod.Contains("DRILLED") Then
                pile.MyPile.PileInstallMethod = Pile_Install_Method.Drilled


            ElseIf constructionMethod.Contains("CFA") OrElse
                   constructionMethod.Contains("AUGER") Then
                pile.MyPile.PileInstallMethod = Pile_Install_Method.AugerCast

            End If

            ' Set tip plug condition from pile type if specified
            If constructionMethod.Contains("OEP") OrElse constructionMethod.Contains("OPEN") Then
                pile.MyPile.PileTipPlugCondition = 0
            ElseIf constructionMethod.Contains("CEP") OrElse constructionMethod.Contains("CLOSED") Then
                pile.MyPile.PileTipPlugCondition = 1
            Else
                pile.MyPile.PileTipPlugCondition = 1
            End If
        Catch ex As Exception
            Console.WriteLine($"Error setting PILOT pile installation method: {ex.Message}")
            pile.MyPile.PileInstallMethod = Pile_Install_Method.Driven
            pile.MyPile.PileTipPlugCondition = 1
            ' Default to driven
        End Try
    End Sub

    ''' <summary>
    ''' Sets construction details like dates, contractor, and other metadata
    ''' </summary>
    Private Sub SetPILOTConstructionDetails(ByRef pile As Pile, testRecord As PILOTLoadTestRecord)
        Try
            ' Set installation date if available
            If testRecord.DateDriven.HasValue Then
                pile.MyPile.InstallationDate = CStr(testRecord.DateDriven.Value)
            End If

            ' Set contractor information
            If Not String.IsNullOrEmpty(testRecord.Contractor) Then
                pile.MyPile.Contractor = testRecord.Contractor
            End If

            ' Build notes from available construction data and additional fields
            Dim notesText As New StringBuilder()

            If Not String.IsNullOrEmpty(testRecord.ProjectNumber) Then
                notesText.AppendLine($"Project: {testRecord.ProjectNumber}")
            End If

            If Not String.IsNullOrEmpty(testRecord.PileLocation) Then
                notesText.AppendLine($"Location: {testRecord.PileLocation}")
            End If

            If Not String.IsNullOrEmpty(testRecord.County) Then
                notesText.AppendLine($"County: {testRecord.County}")
            End If

            If Not String.IsNullOrEmpty(testRecord.HammerType) Then
                notesText.AppendLine($"Hammer: {testRecord.HammerType}")
            End If



            ' Add construction data if available
            If testRecord.NumberOfHammerBlowsPerFootOfPilePenetration > 0 Then
                notesText.AppendLine($"Blows/ft: {testRecord.NumberOfHammerBlowsPerFootOfPilePenetration:F1}")
            End If


            ' Notes are replaced only when at least one line was added, so an existing note
            ' survives empty data.
            If notesText.Length > 0 Then
                pile.MyPile.Notes = notesText.ToString()
            End If

        Catch ex As Exception
            Console.WriteLine($"Error setting PILOT construction details: {ex.Message}")
        End Try
    End Sub



    ''' <summary>
    ''' Creates steel H-pile section for PILOT import using similar code to sub CreatefPSection in aashtoHYsoils.vb. 
    ''' It follows the same structure with proper steel beam name and steel code handling.
    ''' </summary>
    ''' <param name="foundation">PILOT load test record containing section information</param>
    ''' <returns>Concrete section object with steel beam</returns>
    Private Function CreateSteelHPileSection(foundation As PILOTLoadTestRecord, targetUnitSystem As Integer) As ConcreteSection
        Try

            ' Create a concrete section object to hold the steel beam
            Dim CDSection As New ConcreteSection(0)


            ' Create and configure steel beam with proper name handling (like aashtoHYsoils)
            Dim m_steel As New SteelBeam
            m_steel.Fy = Steel(0).Fb  ' Load default steel strength
            m_steel.E = Steel(0).E
            m_steel.Type = 0 ' CSC
            ' Handle steel beam name retrieval (following aashtoHYsoils pattern)
            Dim ThisSteelSection As String = Nothing
            ' The beam name is the pile type with spaces removed, so "HP 12x53" is looked up as
            ' "HP12x53". Any type without "HP" uses the Section name when it holds "HP", else HP10x42.
            If Not foundation.PileType Is Nothing AndAlso foundation.PileType.ToUpper.Contains("HP") Then
                ThisSteelSection = foundation.PileType.Replace(" ", "")
            ElseIf Not foundation.Section Is Nothing AndAlso foundation.Section.ToUpper.Contains("HP") Then
                ThisSteelSection = foundation.Section.Replace(" ", "")
            End If
            If ThisSteelSection IsNot Nothing Then
                If GetSteelBeamFromDataBaseNew(ThisSteelSection, m_steel, False, targetUnitSystem, True) Then
                    m_steel.Name = ThisSteelSection
                Else
                    ' If the named beam is not found, HP10x42 is loaded instead. The result of
                    ' that second lookup is not checked.
                    m_steel.Name = "HP10x42"
                    GetSteelBeamFromDataBaseNew("HP10x42", m_steel, False, targetUnitSystem, True)
                End If
            Else
                m_steel.Name = "HP10x42"
                GetSteelBeamFromDataBaseNew("HP10x42", m_steel, False, targetUnitSystem, True)
            End If

            ' Configure concrete section properties for steel H-pile
            CDSection.SteelSecHasConc = False ' H-pile doesn't have concrete fill
            Dim posBeam As New PositionedSteelBeam
            posBeam.BM = m_steel
            CDSection.SteelBMS = New List(Of PositionedSteelBeam)
            CDSection.SteelBMS.Add(posBeam)

            CDSection.Type = 9 'steel section
            CDSection.Name = m_steel.Name

            Return CDSection

        Catch ex As Exception
            Console.WriteLine($"Error creating H-pile section: {ex.Message}")
            ' Returning Nothing makes every caller skip adding a section, so the materials list
            ' can end up empty.
            Return Nothing
        End Try
    End Function

#End Region

#End Region

End Module
