' Matches FHWA deep-foundation records to the project's soil explorations, then builds the
' concrete materials and steel sections the import needs. A pile gets a boring in one of three
' ways: by name, by the nearest coordinates, or by a clamped running index iDS. The fuller path
' asks the retriever for distance-table or manual assignments and resolves the chosen exploration
' to a boring or CPT log index. If that fails, it falls back to coordinates and then to a default.
' AssignExplorationToFoundation writes the result into a DesignSection and may drop a thin
' duplicate boring from the shared list. The searches and clamps start boring indices at 1.
Imports System.Data
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports GMap.NET.Projections


Partial Module MOD_ImportFHWAdatabase

    ''' <summary>
    ''' Returns a boring index for the pile. An exact name match wins first. Next comes the nearest
    ''' boring by planar distance, when coordinates exist and there are borings beyond index 0. Last
    ''' comes iDS + 1 clamped into 1..Count-1. Any exception, including a Nothing list reaching the
    ''' clamp, yields 1.
    ''' </summary>
    Private Function FindBestMatchingBoringFHWAFixed(borings As List(Of Boring), foundation As FHWAFoundation, ByRef iDS As Integer) As Integer
        Try
            Dim boringIndex As Integer = Boring.ReturnIndexFromName(borings, foundation.PileDesignation)
            If boringIndex > 0 Then
                Return boringIndex
            End If

            If borings?.Count > 1 AndAlso foundation.Latitude.HasValue AndAlso foundation.Longitude.HasValue Then
                Dim bestIndex As Integer = 1
                Dim minDistance As Double = Double.MaxValue
                ' Longitude and latitude are scaled by 100000 and passed through the unit
                ' converter so they can be compared with the borings' X and Y. If either
                ' conversion yields no value, the loop is skipped and bestIndex stays 1.
                Dim pileX As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(foundation.Longitude * 100000.0, "tbl_DeepFoundation", "dbl_Easting")
                Dim pileY As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(foundation.Latitude * 100000.0, "tbl_DeepFoundation", "dbl_Northing")
                If pileX.HasValue And pileY.HasValue Then
                    ' Index 0 is skipped. Ties keep the earlier boring, because only a strictly
                    ' smaller distance replaces the best.
                    For i As Integer = 1 To borings.Count - 1
                        Dim bor As Boring = borings(i)
                        Dim dist As Double = Math.Sqrt(Math.Pow(bor.X - pileX.Value, 2) + Math.Pow(bor.Y - pileY.Value, 2))
                        If dist < minDistance Then
                            minDistance = dist
                            bestIndex = i
                        End If
                    Next
                End If
                Return bestIndex
            End If

            ' With iDS = 4 and Count = 4, this gives Min(5, 3) = 3. With a single entry in the
            ' list, it gives Min(1, 0) = 0.
            boringIndex = Math.Max(1, iDS + 1)
            boringIndex = Math.Min(boringIndex, borings.Count - 1)
            Return boringIndex
        Catch ex As Exception
            Console.WriteLine($"Error finding matching boring: {ex.Message}")
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Enhanced boring assignment that processes all relevant explorations per pile
    ''' Uses distance table first, then manual assignments, then spatial proximity
    ''' </summary>
    Private Function FindBestExplorationsForFoundation(connection As IDbConnection,
                                                       borings As List(Of Boring),
                                                       cptLogs As List(Of CPTlog),
                                                       foundation As FHWAFoundation,
                                                       ByRef iDS As Integer,
                                                       ByRef retriever As FHWADataRetriever) As FHWAExplorationAssignment

        Try
            ' Primary method: Get explorations from distance table
            Dim explorations As List(Of FHWAExplorationAssignment) = retriever.GetFHWAExplorationAssignments(connection, foundation.ProjectKey, foundation.FoundationKey)
            ' Only rows with a distance drive the first choice. If every row lacks a distance,
            ' manual rows are tried next. If none of those are typed BOR or CPT, control falls
            ' through to the coordinate search.
            If explorations.Count > 0 Then
                Console.WriteLine($"Found {explorations.Count} exploration assignments for pile {foundation.PileDesignation}")
                ' Process explorations in order of priority (closest distance first)
                Dim sortedByDistance = explorations.Where(Function(exp) exp.Distance.HasValue).OrderBy(Function(exp) exp.Distance.Value).ToList()
                If sortedByDistance.Count > 0 Then
                    ' Use distance-based assignment for primary exploration
                    Dim primaryExploration = sortedByDistance(0)
                    Console.WriteLine($"Using closest exploration: {primaryExploration.ExplorationName} ({primaryExploration.ExplorationType}) at {primaryExploration.Distance:F1}m")
                    Return MatchAssignmentToLogs(primaryExploration, borings, cptLogs, iDS)
                End If

                ' Alternative method: Use manual assignments if no distance data
                ' Manual assignments (Used when there is no Distance table)
                Dim manualExplorations = explorations.Where(Function(exp) exp.IsManualAssignment).ToList()
                If manualExplorations.Count > 0 Then
                    ' Prefer borings over CPTs for manual assignments
                    Dim borings_manual = manualExplorations.Where(Function(exp) exp.ExplorationType = "BOR").ToList()
                    ' iDS selects the manual boring by position and is clamped to the last one, so
                    ' with three manual borings and iDS = 5 the third is used. The logged index
                    ' uses the same clamp.
                    If borings_manual.Count > 0 Then
                        Dim assignedExploration As FHWAExplorationAssignment = Nothing

                        ' Use existing logic for boring index assignment
                        If borings_manual.Count - 1 >= iDS Then
                            assignedExploration = borings_manual(iDS)
                        Else
                            assignedExploration = borings_manual(borings_manual.Count - 1)
                        End If

                        Console.WriteLine($"Using manual boring assignment: {assignedExploration.ExplorationName} (index {Math.Min(iDS, borings_manual.Count - 1)})")
                        Return MatchAssignmentToLogs(assignedExploration, borings, cptLogs, iDS)
                    End If

                    ' If no borings, use CPT
                    Dim cpts_manual = manualExplorations.Where(Function(exp) exp.ExplorationType = "CPT").ToList()
                    ' CPT rows are consulted only when no manual row is typed BOR, and they use
                    ' the same iDS clamp.
                    If cpts_manual.Count > 0 Then
                        Dim assignedExploration As FHWAExplorationAssignment = Nothing

                        ' Use existing logic for CPT index assignment
                        If cpts_manual.Count - 1 >= iDS Then
                            assignedExploration = cpts_manual(iDS)
                        Else
                            assignedExploration = cpts_manual(cpts_manual.Count - 1)
                        End If

                        Console.WriteLine($"Using manual CPT assignment: {assignedExploration.ExplorationName} (index {Math.Min(iDS, cpts_manual.Count - 1)})")
                        Return MatchAssignmentToLogs(assignedExploration, borings, cptLogs, iDS)
                    End If
                End If
            End If

            Console.WriteLine($"No distance table assignments found for pile {foundation.PileDesignation}, using spatial proximity")

            ' Fallback: Use location coordinates to find nearest exploration
            Return FindNearestExplorationByCoordinates(borings, cptLogs, foundation, iDS)
        Catch ex As Exception
            ' Any failure, including one inside the retriever call, goes to
            ' CreateDefaultAssignment rather than the coordinate search.
            Console.WriteLine($"Error finding explorations for foundation {foundation.PileDesignation}: {ex.Message}")
            Return CreateDefaultAssignment(borings, cptLogs, iDS)
        End Try

    End Function

    ''' <summary>
    ''' Resolves an assignment's exploration name to list indices and returns the same object with
    ''' BoringIndex or CPTIndex filled in. An empty type is treated as a boring, and the boring
    ''' index is written even when the name lookup finds nothing.
    ''' </summary>
    Private Function MatchAssignmentToLogs(assignment As FHWAExplorationAssignment, borings As List(Of Boring), cptLogs As List(Of CPTlog), ByRef iDS As Integer) As FHWAExplorationAssignment
        If assignment.ExplorationType = "BOR" OrElse String.IsNullOrEmpty(assignment.ExplorationType) Then
            assignment.BoringIndex = Boring.ReturnIndexFromName(borings, assignment.ExplorationName)
            If assignment.BoringIndex > 0 Then
                Console.WriteLine($"Matched boring: {assignment.ExplorationName} -> index {assignment.BoringIndex}")
            End If
        End If

        If assignment.ExplorationType = "CPT" Then
            For i As Integer = 0 To cptLogs.Count - 1
                ' The match is a case-insensitive substring test and the first hit is taken. So a
                ' name such as CPT-1 also matches a log named CPT-10 if that log comes first.
                If cptLogs(i).Name.ToLower().Contains(assignment.ExplorationName.ToLower()) Then
                    assignment.CPTIndex = i
                    Console.WriteLine($"Matched CPT log: {assignment.ExplorationName} -> index {assignment.CPTIndex}")
                    Exit For
                End If
            Next
        End If

        Return assignment
    End Function

    ''' <summary>
    ''' Picks the boring nearest the pile's converted coordinates and records its name, type and
    ''' distance. CPT logs only let the block run; they are not searched by distance here.
    ''' </summary>
    Private Function FindNearestExplorationByCoordinates(borings As List(Of Boring), cptLogs As List(Of CPTlog), foundation As FHWAFoundation, ByRef iDS As Integer) As FHWAExplorationAssignment
        Dim assignment As New FHWAExplorationAssignment()

        If foundation.Latitude.HasValue And foundation.Longitude.HasValue Then
            If borings?.Count > 1 OrElse cptLogs?.Count > 0 Then
                Dim pileX As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(foundation.Longitude * 100000.0, "tbl_DeepFoundation", "dbl_Easting")
                Dim pileY As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(foundation.Latitude * 100000.0, "tbl_DeepFoundation", "dbl_Northing")
                If pileX.HasValue And pileY.HasValue Then
                    Dim minDistance As Double = Double.MaxValue
                    If borings IsNot Nothing AndAlso borings.Count > 1 Then
                        For i As Integer = 1 To borings.Count - 1
                            Dim bor As Boring = borings(i)
                            Dim dist As Double = Math.Sqrt(Math.Pow(bor.X - pileX.Value, 2) + Math.Pow(bor.Y - pileY.Value, 2))
                            If dist < minDistance Then
                                minDistance = dist
                                assignment.BoringIndex = i
                                assignment.ExplorationName = bor.Name
                                assignment.ExplorationType = "BOR"
                                assignment.Distance = dist
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' When no positive boring index was set, falls back to iDS + 1 clamped into 1..Count-1, so
        ' iDS = 0 gives 1. With no borings beyond index 0, the assignment is returned without a
        ' boring.
        If assignment.BoringIndex <= 0 AndAlso borings IsNot Nothing AndAlso borings.Count > 1 Then
            assignment.BoringIndex = Math.Max(1, Math.Min(iDS + 1, borings.Count - 1))
            assignment.ExplorationName = borings(assignment.BoringIndex).Name
            assignment.ExplorationType = "BOR"
            Console.WriteLine($"Using systematic boring assignment: index {assignment.BoringIndex}")
        End If

        Return assignment
    End Function

    ''' <summary>
    ''' Runs after an exception. It picks the last boring when any exist beyond index 0, otherwise
    ''' the first CPT log. With neither, the assignment comes back as constructed, and iDS is not
    ''' consulted.
    ''' </summary>
    Private Function CreateDefaultAssignment(borings As List(Of Boring), cptLogs As List(Of CPTlog), iDS As Integer) As FHWAExplorationAssignment
        Dim assignment As New FHWAExplorationAssignment()
        If borings IsNot Nothing AndAlso borings.Count > 1 Then
            assignment.BoringIndex = Math.Max(1, borings.Count - 1)
            assignment.ExplorationName = borings(assignment.BoringIndex).Name
            assignment.ExplorationType = "BOR"
        ElseIf cptLogs IsNot Nothing AndAlso cptLogs.Count > 0 Then
            assignment.CPTIndex = 0
            assignment.ExplorationName = cptLogs(0).Name
            assignment.ExplorationType = "CPT"
        End If
        Return assignment
    End Function

    ''' <summary>
    ''' Applies the chosen exploration to the design section and returns the boring index the pile
    ''' should use. A CPT result overrides the boring with the last boring whose name matches the
    ''' CPT log. It may also remove a duplicate boring from the shared list, which shifts indices
    ''' for later callers.
    ''' </summary>
    Private Function AssignExplorationToFoundation(connection As IDbConnection,
                                                   ByRef ds As DesignSection,
                                                   foundation As FHWAFoundation,
                                                   borings As List(Of Boring),
                                                   cptLogs As List(Of CPTlog),
                                                   ByRef iDS As Integer,
                                                   ByRef retriever As FHWADataRetriever) As Integer
        Dim assignment As FHWAExplorationAssignment = FindBestExplorationsForFoundation(connection, borings, cptLogs, foundation, iDS, retriever)

        If assignment.BoringIndex > 0 Then
            ds.BoringIndex = assignment.BoringIndex
            Console.WriteLine($"Assigned boring index {assignment.BoringIndex} ({assignment.ExplorationName}) to pile {foundation.PileDesignation}")
        End If

        If assignment.CPTIndex >= 0 Then
            ds.CPTindex = assignment.CPTIndex
            ' The last name match becomes the pile's boring.
            Dim matches As List(Of Integer) = Boring.ReturnIndexFromNameMatch(borings, cptLogs(ds.CPTindex).Name)
            If matches IsNot Nothing AndAlso matches.Count > 0 Then
                Dim matchIndex As Integer = matches(matches.Count - 1)
                ds.BoringIndex = matchIndex
                assignment.BoringIndex = matchIndex
                ' When several borings match and the first has at most two layers, that boring is
                ' removed. The decrements keep the index on the same boring when the removed one
                ' sits before it in the list.
                If matches.Count > 1 AndAlso borings(matches(0)).MyLayers.Count <= 2 Then
                    borings.RemoveAt(matches(0))
                    ds.BoringIndex -= 1
                    assignment.BoringIndex -= 1
                End If
            End If
            Console.WriteLine($"CPT available ({assignment.ExplorationName}) for pile {foundation.PileDesignation}, using default boring")
        End If

        If assignment.BoringIndex > 0 Then
            Return assignment.BoringIndex
        Else
            ' Unlike the other fallbacks, this clamps iDS itself into 1..Count-1, not iDS + 1, so
            ' iDS = 0 and iDS = 1 both give boring 1.
            Dim lastBoring As Integer = borings.Count - 1
            ds.BoringIndex = Math.Min(lastBoring, Math.Max(1, iDS))
            Console.WriteLine($"No exploration assignment found for pile {foundation.PileDesignation}, using default boring")
            Return ds.BoringIndex
        End If
    End Function

    ''' <summary>
    ''' Acts only when the project has CPT logs. With AutomaticGeneration off, it reads values from
    ''' a CPT form constructed with 0 and skips the automatic import. Otherwise it calls
    ''' ImportCPTautomaticIntoProject with 0.
    ''' </summary>
    Private Sub HandleCPTlogSoilCreation(ByRef d As FHWADataRetriever, ByRef P3 As Project3D_Deep, Optional AutomaticGeneration As Boolean = True)
        If P3.CPTlogs IsNot Nothing AndAlso P3.CPTlogs.Count <> 0 Then
            If Not AutomaticGeneration Then
                Dim cptValues = (New FRM_CPT(0)).GetvaluesB
                Return
            End If
            P3.ImportCPTautomaticIntoProject(0)
        End If
    End Sub

    ''' <summary>
    ''' Moves each boring that no design section references and whose MyLayers(1).EL is exactly 0,
    ''' passing the Y of design section 0's first surface point in stage 0 to Move. Index 0 is never
    ''' moved, and design section 0 must have a stage and a surface point.
    ''' </summary>
    Private Sub AdjustBoringsAtZeroFromDS0(ByRef P3 As Project3D_Deep)
        Dim ds0 As DesignSection = P3.DesignSections(0)
        Dim surfaceY As Double
        Dim usedBorings As List(Of Integer)

        surfaceY = ds0.Stages(0).SurfaceL(0).Y
        usedBorings = New List(Of Integer)

        ' Builds the distinct set of boring indices referenced across all design sections.
        For i As Integer = 0 To P3.DesignSections.GetUpperBound(0)
            If Not usedBorings.Contains(P3.DesignSections(i).BoringIndex) Then
                usedBorings.Add(P3.DesignSections(i).BoringIndex)
            End If
        Next

        For i As Integer = 1 To P3.Borings.Count - 1
            If Not usedBorings.Contains(i) AndAlso P3.Borings(i).MyLayers(1).EL = 0 Then
                P3.Borings(i).Move(0, surfaceY)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the index of a concrete material for the pile's strength. It reuses an existing
    ''' entry within 1 unit of Fc, or else writes a new one at iConc + 1, growing the array by one
    ''' slot when needed. iConc advances only when no existing grade matches.
    ''' </summary>
    Private Function SetFHWAConcreteMaterialFixed(foundation As FHWAFoundation, ByRef iConc As Integer, ByRef P3 As Project3D_Deep) As Integer
        Try
            ' The strength defaults to 28 when the record has no usable value.
            Dim concreteStrength As Double = 28
            If foundation.SectionProperties IsNot Nothing AndAlso foundation.SectionProperties.ContainsKey("ConcreteStrength") Then
                Dim strength As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(CDbl(foundation.SectionProperties("ConcreteStrength")), "tbl_DescriptionDrilledShaft", "dbl_ConcreteStrength")
                If strength.HasValue AndAlso strength.Value > 0 Then
                    concreteStrength = strength.Value
                    ' Large converted values are scaled down by powers of 1000, so 28,000,000 and
                    ' 28,000 both become 28. Values of 1000 or below are kept.
                    If concreteStrength > 1000000.0 Then
                        concreteStrength *= 0.000001
                    ElseIf concreteStrength > 1000 Then
                        concreteStrength *= 0.001
                    End If
                End If
            End If

            For i As Integer = 0 To P3.Concrete.GetUpperBound(0)
                ' The first match wins, so a stored Fc of 27.6 is reused for a strength of 28.
                If Math.Abs(P3.Concrete(i).Fc - concreteStrength) < 1 Then
                    Return i
                End If
            Next

            iConc += 1
            ' The new last slot is first filled by Copy_Material from the previous material, so
            ' the fields not set below still hold values.
            If iConc > P3.Concrete.GetUpperBound(0) Then
                Dim newIndex As Integer = P3.Concrete.GetUpperBound(0) + 1
                ReDim Preserve P3.Concrete(newIndex)
                MOD_Materials.Copy_Material(P3.Concrete(newIndex - 1), P3.Concrete(newIndex))
                iConc = newIndex
            End If

            P3.Concrete(iConc).Name = String.Format("C{0:F0}", concreteStrength)
            P3.Concrete(iConc).Fc = concreteStrength

            If foundation.SectionProperties IsNot Nothing AndAlso foundation.SectionProperties.ContainsKey("ConcreteModulus") Then
                Dim modulus As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(CDbl(foundation.SectionProperties("ConcreteModulus")), "tbl_DescriptionDrilledShaft", "dbl_ConcreteModulus")
                If modulus.HasValue AndAlso modulus.Value > 0 Then
                    P3.Concrete(iConc).E = modulus.Value
                    ' A modulus above 100000, or a missing or non-positive one, is replaced by
                    ' 4700·√fc. For fc = 28 that is about 24,870.
                    If P3.Concrete(iConc).E > 100000 Then
                        P3.Concrete(iConc).E = 4700 * Math.Sqrt(concreteStrength)
                    End If
                Else
                    P3.Concrete(iConc).E = 4700 * Math.Sqrt(concreteStrength)
                End If
            Else
                P3.Concrete(iConc).E = 4700 * Math.Sqrt(concreteStrength)
            End If

            P3.Concrete(iConc).FcTP = 10
            P3.Concrete(iConc).g = 24
            P3.Concrete(iConc).v = 0.2
            P3.Concrete(iConc).eru = 0.003
            Return iConc
        Catch ex As Exception
            ' On failure the current iConc is returned, floored at 0.
            Console.WriteLine($"Error setting concrete material: {ex.Message}")
            Return Math.Max(iConc, 0)
        End Try
    End Function

    ''' <summary>
    ''' Builds a steel-only section of Type 9, with no concrete, holding one positioned H-beam. Beam
    ''' data come from one of three sources: the steel database via the converted FHWA code, the
    ''' FHWA section properties, or the HP12x53 entry when the record has no properties. Fy and E
    ''' come from the project's first steel. Returns Nothing on any exception, so callers must check
    ''' the result.
    ''' </summary>
    Private Function CreateSteelHPileSection(foundation As FHWAFoundation, targetUnitSystem As Integer) As ConcreteSection
        Try
            Dim positionedBeam As PositionedSteelBeam
            Dim section As New ConcreteSection(0)
            Dim beam As New SteelBeam()
            beam.Fy = MOD_3D_Project.Steel(0).Fb
            beam.E = MOD_3D_Project.Steel(0).E
            beam.Type = 0

            Dim pileCode As String
            Dim imperialCode As String
            If foundation.SectionProperties IsNot Nothing Then
                If foundation.SectionProperties.ContainsKey("HpileCode") Then
                    pileCode = CStr(foundation.SectionProperties("HpileCode"))
                    imperialCode = (New HPPileConverter()).ConvertToImperial(pileCode)
                    Dim foundInDatabase As Boolean = MOD_SteelBeams.GetSteelBeamFromDataBaseNew(imperialCode, beam, False, targetUnitSystem, True)
                    ' Fy and E are reassigned after the lookup so the beam ends with the project's
                    ' first steel values, whatever the lookup wrote.
                    beam.Fy = MOD_3D_Project.Steel(0).Fb
                    beam.E = MOD_3D_Project.Steel(0).E
                    ' On a database miss, the FHWA properties fill the beam and the original code
                    ' stays as its name. On a hit, the imperial code becomes the name.
                    If Not foundInDatabase Then
                        SetHPilePropertiesFromFHWAFixed(beam, foundation.SectionProperties)
                    Else
                        pileCode = imperialCode
                    End If
                    beam.Name = pileCode
                Else
                    SetHPilePropertiesFromFHWAFixed(beam, foundation.SectionProperties)
                    ' When depth and flange width exist, the geometry is rebuilt from them,
                    ' overriding what SetHPilePropertiesFromFHWAFixed set. Converted dimensions
                    ' are multiplied by 100 for the properties but by 1000 for the name. Both
                    ' thicknesses default to 1.5 unless FlangeDepth is given, in which case it
                    ' sets both flange and web thickness.
                    If foundation.SectionProperties.ContainsKey("DepthSection") And foundation.SectionProperties.ContainsKey("FlangeWidth") Then
                        Dim depth As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(CDbl(foundation.SectionProperties("DepthSection")), "tbl_DescriptionHPile", "dbl_DepthSection")
                        Dim flangeWidth As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(CDbl(foundation.SectionProperties("FlangeWidth")), "tbl_DescriptionHPile", "dbl_FlangeWidth")
                        If depth.HasValue And flangeWidth.HasValue Then
                            beam.Name = String.Format("H{0:F0}x{1:F0}", depth.Value * 1000, flangeWidth.Value * 1000)
                        End If
                        beam.tf = 1.5
                        beam.tw = 1.5
                        If foundation.SectionProperties.ContainsKey("FlangeDepth") Then
                            Dim flangeDepth As Double? = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(CDbl(foundation.SectionProperties("FlangeDepth")), "tbl_DescriptionHPile", "dbl_FlangeDepth")
                            beam.tf = (flangeDepth * 100).Value
                            beam.tw = (flangeDepth * 100).Value
                        End If
                        beam.D = (depth * 100).Value
                        beam.bf = (flangeWidth * 100).Value
                        ' Strong-axis inertia is the full bf by D rectangle minus the voids beside
                        ' the web (width bf - tw, height D - 2tf). Weak-axis inertia adds the two
                        ' flanges and the web. The section moduli divide by half the depth or half
                        ' the flange width, and the plastic moduli are set equal to them.
                        beam.Ixx = RectIxx(beam.bf, beam.D) - RectIxx(beam.bf - beam.tw, beam.D - 2 * beam.tf)
                        beam.Iyy = 2 * RectIxx(beam.tf, beam.bf) + RectIxx(beam.D - 2 * beam.tf, beam.tw)
                        beam.A = (beam.D - beam.tf * 2) * beam.tw + 2 * beam.bf * beam.tf
                        beam.Sxx = beam.Ixx / (0.5 * beam.D)
                        beam.Syy = beam.Iyy / (0.5 * beam.bf)
                        beam.Zxx = beam.Sxx
                        beam.Zyy = beam.Syy
                    End If
                End If
            Else
                ' Without any section properties, the beam takes its data from the HP12x53
                ' database entry.
                beam.Name = "HP12x53"
                MOD_SteelBeams.GetSteelBeamFromDataBaseNew("HP12x53", beam, False, targetUnitSystem, True)
            End If

            section.SteelSecHasConc = False
            positionedBeam = New PositionedSteelBeam()
            positionedBeam.BM = beam
            section.SteelBMS = New List(Of PositionedSteelBeam)
            section.SteelBMS.Add(positionedBeam)
            section.Type = 9
            section.Name = beam.Name
            Return section
        Catch ex As Exception
            Console.WriteLine($"Error creating H-pile section: {ex.Message}")
            Return Nothing
        End Try
    End Function

    End Module
