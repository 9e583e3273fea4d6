Imports DeepEx
Imports err = DeepEx.ErrorsDeepEx
Imports cf = DeepEx.ConstantsAndFunctions
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports System.Text.RegularExpressions

Partial Module MOD_ImportFHWAdatabase

#Region "Helper functions"


    ''' <summary>
    ''' Creates a pile and adds one or more pile sections to the pile object for a foundation element within the FHWA GEC-12 database
    ''' </summary>
    ''' <param name="P3"></param>
    ''' <param name="foundation"></param>
    ''' <param name="pile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ImportFHWAPileNonHelicalSectionFixed(ByRef P3 As MOD_3D_Project.Project3D_Deep, foundation As FHWAFoundation, ByRef pile As MOD_PileClass.Pile,
                                        ByRef b As MOD_BoringClass.Boring, ByRef iConc As Integer) As List(Of Object)

        Dim SectionList As New List(Of Object)

        ' Every type starts as plugged (1). Only the H-pile case changes this, to 0.
        pile.MyPile.PileTipPlugCondition = 1

        Try
            ' Matching ignores case. A missing PileType matches no listed code and falls to the
            ' default section.
            Select Case foundation.PileType?.ToUpper()
                Case "SH" ' Steel H-pile from FHWA
                    Dim hPileSection = CreateSteelHPileSection(foundation, ProjectImportBasedUnitSystem)
                    If hPileSection IsNot Nothing Then
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(hPileSection))
                    End If
                    pile.MyPile.PileTipPlugCondition = 0 ' H-piles are open-ended
                Case "SPC", "SPO" ' Steel pipe closed or open-ended by FHWA
                    Dim pipeSection = CreateSteelPipeSection(foundation, ProjectImportBasedUnitSystem)
                    If pipeSection IsNot Nothing Then
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(pipeSection))
                    End If
                Case "BC", "MI" ' FHWA BC is Bored Cast-in-place, possibly with casing when cased length > 0.  FHWA MI is pressure injected footing, consider CIP as well
                    Dim drilledShaftSection = CreateDrilledShaftSection(P3, foundation, ProjectImportBasedUnitSystem, iConc)
                    If drilledShaftSection IsNot Nothing Then
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(drilledShaftSection))
                    End If
                Case "FC" ' FHWA cast in place with permanent casing and excavate inside the casing to depth
                    Dim drilledShaftSection = CreateDrilledShaftSection(P3, foundation, ProjectImportBasedUnitSystem, iConc)

                    If drilledShaftSection IsNot Nothing Then
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(drilledShaftSection))

                        'combine group consists a shell that has a diameter found in the notes.  This may be equivalent to the casing diameter
                        'Find this expanded base section and add it.
                        Dim diameterRatioBase As Double = 2.75
                        ' This looks for a drilled-shaft section whose H equals 2.75 times this
                        ' shaft's H after rounding.
                        FindMatchForCircularConcreteWithDiameterRatio(drilledShaftSection, diameterRatioBase, SectionList)

                        Dim concreteShaftBulbListA As MOD_ConcreteSections.ConcreteSection = Nothing
                        Dim ntype As Integer = 0
                        concreteShaftBulbListA = New MOD_ConcreteSections.ConcreteSection(ntype)
                        drilledShaftSection.Copy(concreteShaftBulbListA)
                        concreteShaftBulbListA.Name = "Expanded base " & drilledShaftSection.Name
                        ' The expanded base is a copy of the shaft with H scaled by 2.75. For
                        ' example, H 0.5 becomes 1.375, which rounds to 1.38 at 2 decimal places.
                        concreteShaftBulbListA.H *= 2.75
                        ' Rounding keeps H comparable with the rounded H × 2.75 test in
                        ' FindMatchForCircularConcreteWithDiameterRatio.
                        concreteShaftBulbListA.H = Math.Round(concreteShaftBulbListA.H, ProjectImportDecimalPlaces)
                        ' A is recomputed so that the area follows the scaled H.
                        concreteShaftBulbListA.A = concreteShaftBulbListA.ReturnGrossConcreteArea(0)

                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(concreteShaftBulbListA))
                    End If

                Case "SP" ' A timber pile, these probably need specialty code if we create this

                    ' This diameter cap is passed to CreateDrilledShaftSection. It is 47 unless
                    ' the designation contains "omega" in any case, which raises it to 60. A
                    ' missing designation keeps 47.
                    Dim diamMax = 47.0 'Friction fit frame timber pile to micropile
                    If foundation.PileDesignation?.ToLower().Contains("omega") Then
                        diamMax = 60.0 'micropile container.  not described in GEC-12 but is during NHI course.
                    End If

                    Dim drilledShaftSection = CreateDrilledShaftSection(P3, foundation, ProjectImportBasedUnitSystem, iConc, diamMax)
                    SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(drilledShaftSection))
                Case "AC" ' Auger cast-in-place (helical screwpile)
                    Dim augerSection = CreateAugerCastSection(foundation, ProjectImportBasedUnitSystem, iConc, P3)
                    If augerSection IsNot Nothing Then
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(augerSection))
                    End If
                Case "T" ' these would be useful code, but FHWA suggest that the non-circular parts are neglected
                    Dim sections = CreateTimberSections(foundation, ProjectImportBasedUnitSystem)
                    AddConcreteSectionsToSections(SectionList, sections)
                Case "SC" ' this would be useful code for precast concrete design sections
                    Dim squareSection = CreateSquareConcreteSection(foundation, ProjectImportBasedUnitSystem, iConc)
                    If squareSection IsNot Nothing Then
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(squareSection))
                    End If
                Case "CMP" 'GEC-12 states that corrugated metal pipes can be modeled as steel pipe sections, for now use wall thickness as found in "GEC-12 Dataset 04 Guidelines for Pile Material Properties.pdf"
                    Dim CMPSection As ConcreteSection = CreateSteelPipeSection(foundation, ProjectImportBasedUnitSystem)
                    If CMPSection IsNot Nothing Then
                        CMPSection.SteelSecHasConc = True
                        ' The concrete fill uses the inner diameter of the pipe. For example, D
                        ' 0.6 and tP 0.003 give H 0.594.
                        CMPSection.H = CMPSection.SteelBMS(0).BM.D - 2 * CMPSection.SteelBMS(0).BM.tP
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(CMPSection))
                    End If
                Case "M" ' If this is for older timber piles, could create code for these piles as circular or octagon.
                    Dim monotubeSections = CreateMonotubeSections(foundation, ProjectImportBasedUnitSystem, iConc, P3)
                    AddConcreteSectionsToSections(SectionList, monotubeSections)
                Case "OC" 'octagonal concrete
                    Dim octagonalSection = CreateOctagonalConcreteSection(foundation, ProjectImportBasedUnitSystem, iConc, P3)
                    If octagonalSection IsNot Nothing Then
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(octagonalSection))
                    End If
                Case "CC" 'conical cylinder concrete
                    Dim cylinderSection = CreateHollowCylinderConcreteSection(foundation, ProjectImportBasedUnitSystem, iConc, P3)
                    If cylinderSection IsNot Nothing Then
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(cylinderSection))
                    End If
                Case "ST" ' Step Tapered.  A timber pile in the database
                    Dim stepTaperedSections = CreateStepTaperPileFromFHWA(foundation)
                    AddConcreteSectionsToSections(SectionList, stepTaperedSections)
                Case Else
                    Dim defaultSection = CreateDefaultConcreteSection(foundation, ProjectImportBasedUnitSystem, iConc, P3)
                    If defaultSection IsNot Nothing Then
                        SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(defaultSection))
                    End If
            End Select

        Catch ex As Exception
            ' A failure in any pile type still yields a default section, so the caller gets no
            ' exception. An error while creating that default section is not caught here.
            Console.WriteLine($"Error creating sections for pile {foundation.PileDesignation}: {ex.Message}")
            ' Return a default section
            Dim defaultSection = CreateDefaultConcreteSection(foundation, ProjectImportBasedUnitSystem, iConc, P3)
            If defaultSection IsNot Nothing Then
                SectionList.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(defaultSection))
            End If
        End Try

        ' The list is empty when the creator returned Nothing.
        Return SectionList
    End Function

    ''' <summary>
    ''' Add list L of concrete sections to the list sections
    ''' </summary>
    ''' <param name="sections"></param>
    ''' <param name="L"></param>
    ''' <remarks></remarks>
    Private Sub AddConcreteSectionsToSections(ByRef sections As List(Of Object), ByRef L As List(Of ConcreteSection))

        ' Nothing entries are skipped, so sections can grow by fewer items than L holds.
        For Each item As ConcreteSection In L
            If item IsNot Nothing Then
                sections.Add(InterfaceAdditionalFunctions.addConcreteSectiontoNonhelical(item))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Find the index in the list of Sections that matches the concrete cbase with the associated diameterRatio that exists in FHWA database notes.
    ''' </summary>
    ''' <param name="sections"></param>
    ''' <param name="cbase"></param>
    ''' <param name="diamRatio"></param>
    ''' <remarks></remarks>
    Private Function FindMatchForCircularConcreteWithDiameterRatio(ByRef cbase As ConcreteSection, ByRef diamRatio As Double, ByRef sections As List(Of Object)) As Integer
        Dim sIndex As Integer = -1
        For Each item In sections
            ' The index is advanced before the test so it always equals the item's position. Items
            ' that throw while being read are skipped silently.
            sIndex += 1
            Try
                Dim CS As ConcreteSection = item.SectionConcreteSection
                If CS.Type = SectionTypes.cDrilledShaft AndAlso Math.Round(CS.H, ProjectImportDecimalPlaces) = Math.Round(cbase.H * 2.75, ProjectImportDecimalPlaces) Then
                    Return sIndex
                End If
            Catch ex As Exception

            End Try
        Next

        ' -1 means no section matched.
        Return -1
    End Function


    Private Sub ConfigureFHWADesignSectionFixed(ByRef ds As DesignSection, foundation As FHWAFoundation, projectData As FHWAProjectData, pile As MOD_PileClass.Pile, DLoffsetTOP As Double)
        Try
            ' Set basic design section properties
            ds.Name = $"Pile: {pile.MyPile.Name}"
            ds.ProjectInfo.Name = ds.Name

            ' Stages are reset before any stage or staging data is written.
            ds.ResetStages(0)

            ' Setup collections
            ds.PileSupports = New List(Of MOD_PileClass.Pile)
            ds.PileSupports.Add(pile)

            Dim nw As Integer = ds.GetNumberOfWalls, nst As Integer = 0
            ' This sets the water unit weight in every staging entry from 0 through nw.
            For nst = 0 To nw
                ds.Staging(nst).Water.g = 10.0 'default for US case
            Next

            ' Z is rounded to a whole unit before zbase is taken, so the ground surface sits at
            ' that rounded level. The offset is added afterwards and moves only the pile head. For
            ' example, Z 12.4 with offset 0.5 gives a surface of 12 and a head of 12.5.
            pile.MyPile.Z = Math.Round(pile.MyPile.Z) 'Round to nearest 1ft/300mm
            Dim zbase = Math.Round(pile.MyPile.Z, 2)
            pile.MyPile.Z += DLoffsetTOP

            ' Set up a reasonable project extent
            ds.ProjectInfo.Top = pile.MyPile.Z + 10
            ' The extent spans from 10 above the head to 10 below the tip. For example, Z 12.5,
            ' Lfix 20 and Lfree 1 give Bottom −18.5.
            ds.ProjectInfo.Bottom = pile.MyPile.Z - pile.MyPile.Lfix - pile.MyPile.Lfree - 10
            ds.ProjectInfo.Right = 15
            ds.ProjectInfo.Left = -15
            ds.ProjectInfo.UnitSystem = ProjectImportBasedUnitSystem

            ' Create a surface line
            ResetProjectInfo(ds.ProjectInfo, ProjectImportBasedUnitSystem)
            ds.MyInfo.UnitSystem = ProjectImportBasedUnitSystem
            ResetProjectInfo(ds.MyInfo, ProjectImportBasedUnitSystem)

            ' A two-point line from Left to Right at zbase gives a flat ground surface.
            ds.Stages(0).SurfaceL = New Dpoint(1) {}
            ds.Stages(0).SurfaceL(0).X = ds.ProjectInfo.Left
            ds.Stages(0).SurfaceL(1).X = ds.ProjectInfo.Right
            ds.Stages(0).SurfaceL(0).Y = zbase
            ds.Stages(0).SurfaceL(1).Y = zbase

            'it would be good to have a boring, but that data is not found in the FHWA database.

            ' Set embedded length behavior
            Dim embeddedLengthPile As Double = GetFoundationEmbeddedLength(foundation)
            ' The pile is moved only when an embedded length exists and pile.Z still equals the
            ' rounded surface to 3 decimals. It is then raised by its length minus the embedded
            ' length, never by a negative amount. For example, length 25 and embedded 20 raise Z
            ' by 5.
            If embeddedLengthPile > 0 AndAlso Math.Round(pile.Z, 3) = Math.Round(zbase, 3) Then 'D - the embedded length is 0 for glulams without a measured depth, for those sections we're going to just let the pile anchor out of the user interface.
                Dim embeddedLengthPileZinfo As Double = Math.Max(pile.MyPile.GetLength() - embeddedLengthPile, 0)
                pile.MyPile.Z += Math.Round(embeddedLengthPileZinfo, 3)
                ' We can't exactly recreate the embedded length mode since it requires a boring
            End If

            ' Set water conditions
            ds.Stages(0).Water.Z = zbase - 3 'D Adding this here for the time being.
            ds.Stages(0).Water.Mode = 1 ' Physical water

            ' Use project-specific groundwater level if available
            If projectData.ProjectInfo.GroundWaterLevel IsNot Nothing Then
                Dim gwDepth = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(projectData.ProjectInfo.GroundWaterLevel, "tbl_Project", "dbl_DepthToWaterStatic")
                If gwDepth IsNot Nothing Then
                    ' The database gives a depth below the surface, so it is subtracted. For
                    ' example, zbase 12 and depth 4.2 give a water level of 7.8.
                    ds.Stages(0).Water.Z = Math.Round(zbase - gwDepth.Value, 3)
                End If
            End If

            ' Set analysis settings
            ds.Stages(0).HelicalSettings.PerformDepthAnalysis = False
            ds.Stages(0).HelicalSettings.PerformSettlementAnalysis = True
            ds.Stages(0).HelicalSettings.BearingCapEquation = BearingCapacityMethod.Meyerhof
            ds.Stages(0).HelicalSettings.Settlement_Ymax = 5.0
            ds.Stages(0).HelicalSettings.MaxDepth = 30.0
            ds.Stages(0).HelicalSettings.DeltaDepth = 0.25
            ' The value is 50 when PileInstallMethod is 2 and 100 for any other method.
            ds.Stages(0).HelicalSettings.DFRC = If(pile.MyPile.PileInstallMethod = 2, 50, 100)

            ' For non-helical piles, use different default settings
            ds.ConcCodeIndex = StandardMaterialCode.cAASHTO_Concrete_Bridge_Design
            ds.SteelCodeIndex = StandardMaterialCode.cSteel_AISC
            ds.MySteelCode = ds.SteelCodeIndex
            ds.MySupportConcCodeALL = ds.ConcCodeIndex

            ' Set options for nonhelical piles
            ds.UseCustomLineMode = False
            ds.LayerLines = New List(Of SurfaceLine)

            ' Add default loads
            ds.ApplyAxialGeoSuggestedSettings()
            ds.PileSupports(0).ResetLoad(0, 100, 0, 0)

            ' Apply construction effects based on foundation metadata
            ' we need to force these for numerous cases that we find designated in the database, these can be found, for example, using Remarks LIKE '%correction notes:CE%' in the FND_Foundation table of the FHWA database.

            If Not String.IsNullOrEmpty(foundation.Remarks) Then
                ' Construction effects are applied only when Remarks holds text.
                ApplyFHWAConstructionEffects(ds, foundation.Remarks)
            End If

            ' Force plot limits for immediate visibility
            ds.GlobalXY.Xmin = ds.ProjectInfo.Left
            ds.GlobalXY.Xmax = ds.ProjectInfo.Right
            ds.GlobalXY.Ymax = ds.ProjectInfo.Top
            ds.GlobalXY.Ymin = ds.ProjectInfo.Bottom

            ' Store project info
            ds.MyInfo = ds.ProjectInfo

        Catch ex As Exception
            ' Errors are only logged. The design section keeps whatever was set before the
            ' failure.
            Console.WriteLine($"Error configuring design section: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    '''Link load tests to a particular design section
    ''' </summary>
    ''' <param name="ds"></param>
    ''' <param name="foundation"></param>
    ''' <param name="loadTests"></param>
    ''' <remarks></remarks>
    Private Sub LinkFHWALoadTestsToFoundationFixed(ByRef ds As DesignSection, foundation As FHWAFoundation, loadTests As List(Of FHWALoadTest))
        ' Find the load test matching this pile
        ' Match approach: Try to match by pile designation

        Try
            'Sort load test lists by matches for the pile name and assign those load tests to stages in the design section.
            Dim matchingTests As List(Of FHWALoadTest) =
                If(loadTests IsNot Nothing, loadTests.Where(Function(test) test.FoundationKey = foundation.FoundationKey).ToList(), Nothing)

            ' The FoundationKey filter only decides whether to go on and what count is logged. The
            ' stage indices below are taken from LoadTestRecords by PileID or name, not from
            ' matchingTests.
            If matchingTests?.Count > 0 Then
                ' Found matching tests - use them
                Console.WriteLine($"Found {matchingTests.Count} load tests for foundation {foundation.PileDesignation}")

                ' Find the index of the first matching test
                ' This is more complex since we need to find the index in the full array
                Dim testIndex As Integer = -1

                If LoadTestRecords() IsNot Nothing AndAlso LoadTestRecords.Length > 0 Then
                    For i As Integer = 0 To LoadTestRecords().GetUpperBound(0)
                        If LoadTestRecords(i) IsNot Nothing Then
                            ' Try to match by pile designation or key
                            Dim matchesPile = False

                            ' The first primary match uses the same whole-token name check as
                            ' the later checks.
                            If LoadTestRecords(i).PileID = foundation.PileDesignation OrElse
                               LoadTestRecords(i).PileID = foundation.FoundationKey.ToString() OrElse
                               IsExactPileMatch(LoadTestRecords(i).Name, foundation.PileDesignation) Then
                                matchesPile = True
                            End If

                            If matchesPile Then
                                testIndex = i
                                ' The first matching record becomes the primary test.
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' If an index is found, assign it to the design section
                If testIndex >= 0 Then
                    ds.Stages(0).LoadTestIndex = testIndex
                    ds.Stages(0).Name = $"Test: {LoadTestRecords(testIndex).Name}"
                    ds.Name &= $" - Test: {LoadTestRecords(testIndex).Name}"

                    ' Set analysis to check settlement based on load test results
                    ds.Stages(0).HelicalSettings.PerformSettlementAnalysis = True
                    ds.Stages(0).HelicalSettings.PerformDepthAnalysis = False
                    ds.Stages(0).HelicalSettings.Settlement_Ymax = 5.0
                    ds.Stages(0).HelicalSettings.MaxDepth = 30.0
                    ds.Stages(0).HelicalSettings.DeltaDepth = 0.25

                    'the following maybe should make the Max head settlement at the last load test displacement
                    ds.Stages(0).HelicalSettings.Settlement_Ymax = LoadTestRecords(testIndex).ReturnMaxY(5.0)

                    Console.WriteLine($"Assigned load test index {testIndex} to design section {ds.Name}")
                Else
                    Console.WriteLine($"Warning: Could not find matching load test for foundation {foundation.PileDesignation}")
                    ' -1 marks the stage as having no load test.
                    ds.Stages(0).LoadTestIndex = -1
                End If

                'additional
                If LoadTestRecords IsNot Nothing AndAlso LoadTestRecords().Length > 1 Then
                    ' Add multiple load tests to different stages - once a valid test is found, make sure that other tests that match this pile and add them as a construction stage code.
                    Dim additionalTestIndices As New List(Of Integer)

                    For i As Integer = 0 To LoadTestRecords().GetUpperBound(0)
                        ' The primary index is skipped so its test is not staged twice.
                        ' Whole-token matching is used here rather than substring matching.
                        If LoadTestRecords(i) IsNot Nothing AndAlso i <> testIndex Then
                            If LoadTestRecords(i).PileID = foundation.PileDesignation OrElse
                               LoadTestRecords(i).PileID = foundation.FoundationKey.ToString() OrElse
                               IsExactPileMatch(LoadTestRecords(i).Name, foundation.PileDesignation) Then
                                additionalTestIndices.Add(i)
                            End If
                        End If
                    Next

                    ' Add stages for each additional load test beyond the first
                    For i As Integer = 0 To additionalTestIndices.Count - 1
                        ' Additional axial tests fill stages 1 to n in the order they were found,
                        ' after the primary test in stage 0.
                        Dim stageIndex As Integer = i + 1 ' Start at stage 1
                        ds.AddStage(ds.Stages(), stageIndex)

                        ds.Stages(stageIndex).LoadTestIndex = additionalTestIndices(i)
                        ds.Stages(stageIndex).Name = $"Test: {LoadTestRecords(additionalTestIndices(i)).Name}"
                        ds.Stages(stageIndex).HelicalSettings.PerformSettlementAnalysis = True
                        ds.Stages(stageIndex).HelicalSettings.PerformDepthAnalysis = False
                        ds.Stages(stageIndex).HelicalSettings.Settlement_Ymax = 5.0

                        Console.WriteLine($"Added additional stage {stageIndex} with load test index {additionalTestIndices(i)}")
                    Next
                End If

                'if multiple stages with different loads are present, set the conditions for each load test.
                If ds.PileSupports.Count > 0 Then
                    ' Loads must differ per stage so that each stage's VAL(i) can carry its own
                    ' sign.
                    ds.PileSupports(0).MyLoads.MyLoads(0).IsSameAllStages = False

                    ' Determine if tests is compression or tension test and adjust load.
                    For i As Integer = 0 To ds.GetNumberOfStages()
                        If ds.Stages(i).LoadTestIndex >= 0 AndAlso ds.Stages(i).LoadTestIndex <= LoadTestRecords().GetUpperBound(0) Then
                            If LoadTestRecords(ds.Stages(i).LoadTestIndex).IsTensionTest Then
                                ds.PileSupports(0).MyLoads.MyLoads(0).VAL(i).Fz = -1
                            Else
                                ds.PileSupports(0).MyLoads.MyLoads(0).VAL(i).Fz = 1
                            End If
                        End If
                    Next
                End If

                If Project3D.LoadTestRecordsLat IsNot Nothing AndAlso LoadTestRecordsLat().Length > 0 Then
                    ' Check for lateral load tests linked to this foundation
                    Dim lateralTestIndices As New List(Of Integer)

                    For i As Integer = 0 To LoadTestRecordsLat().GetUpperBound(0)
                        If LoadTestRecordsLat(i) IsNot Nothing Then
                            ' Check if this lateral test matches the foundation
                            If LoadTestRecordsLat(i).PileID = foundation.PileDesignation OrElse
                               LoadTestRecordsLat(i).PileID = foundation.FoundationKey.ToString() OrElse
                               IsExactPileMatch(LoadTestRecordsLat(i).Name, foundation.PileDesignation) Then
                                lateralTestIndices.Add(i)
                            End If
                        End If
                    Next

                    ' Add lateral test stages if any found
                    If lateralTestIndices.Count > 0 Then
                        ' If we have both tension and lateral, add lateral to additional stages
                        Dim nextStageIndex As Integer = ds.GetNumberOfStages()

                        For i As Integer = 0 To lateralTestIndices.Count - 1
                            Dim lateralStageIndex As Integer = nextStageIndex + i + 1

                            ' A stage is added only when the index lies past the current last
                            ' stage, so existing stages are never replaced here.
                            If lateralStageIndex > ds.GetNumberOfStages() Then
                                ds.AddStage(ds.Stages(), lateralStageIndex)
                            End If

                            ' Assign lateral load test
                            ds.Stages(lateralStageIndex).LateralLoadIndex = lateralTestIndices(i)
                            ds.Stages(lateralStageIndex).Name = $"Lat Test: {LoadTestRecordsLat(lateralTestIndices(i)).Name}"

                            Console.WriteLine($"Added lateral load test index {lateralTestIndices(i)} to stage {lateralStageIndex}")
                        Next
                    End If
                End If

            Else
                Console.WriteLine($"No load tests found for foundation {foundation.PileDesignation}")
                ' A foundation without tests leaves stage 0 at -1, and no stages are added.
                ds.Stages(0).LoadTestIndex = -1
            End If

        Catch ex As Exception
            ' On any error stage 0 is left without a test, and stages added before the error
            ' remain.
            Console.WriteLine($"Error linking load tests for foundation {foundation.PileDesignation}: {ex.Message}")
            ' Initialize with no load test
            ds.Stages(0).LoadTestIndex = -1
        End Try
    End Sub

    ''' <summary>
    ''' Checks load test pile IDs using an exact name
    ''' </summary>
    ''' <param name="testName">Load test name</param>
    ''' <param name="pileDesignation">Foundation pile designation</param>
    ''' <returns>True if there is a match, false otherwise</returns>
    ''' <remarks></remarks>
    Private Function IsExactPileMatch(ByVal testName As String, ByVal pileDesignation As String) As Boolean
        ' The name is split on space, hyphen, underscore and period, and the designation must
        ' equal one whole token, ignoring case. "Pile-A12_test" matches "A12" but not "A1". A
        ' designation that itself contains one of these separators can never match, and a Nothing
        ' test name throws.
        Dim testParts As String() = testName.Split(New String() {" ", "-", "_", "."}, StringSplitOptions.RemoveEmptyEntries)
        Return testParts.Contains(pileDesignation, StringComparer.OrdinalIgnoreCase)
    End Function

#End Region

End Module
