' Imports FHWA deep-foundation records into a Project3D_Deep model, one design section per
' foundation. For each foundation, CreatePileFromFHWAFixed builds a pile, filling the step-taper
' fields first when the type code is ST. The pile's non-helical section properties are then
' appended to the shared NonHelicalSections list, and embedded-length Lsections are laid out from
' the pile top downwards, each holding an index into that list. The design section at the
' foundation's ordinal position is configured, linked to load tests, a boring and CPT/SPT records,
' and given a model bottom below both the boring and the pile tip. The dictionary helpers and
' GetFoundationEmbeddedLength convert raw FHWA values, returning empty results or -1 when data are
' absent.
Imports System.Data
Imports HelixPile.MOD_ImportFHWAdatabase
Imports HelixPile.MOD_ImportCPT
Imports HelixPile.MOD_SPT

Partial Module MOD_ImportFHWAdatabase

#Region "pile import"

    ''' <summary>
    ''' Builds design sections in P3 from projectData.DeepFoundations. A failure on one foundation
    ''' is logged and the loop moves on to the next. Any error outside the per-foundation block is
    ''' rethrown, wrapped. NonHelicalSections is only ever appended to here, so the indexes stored
    ''' in earlier Lsections stay valid.
    ''' </summary>
    Private Sub ImportPilesFromFHWARevised(projectData As FHWAProjectData, ByRef P3 As Project3D_Deep, retriever As FHWADataRetriever)

        ' There is nothing to import when the project or its foundation list is missing or empty,
        ' and P3 is then left untouched.
        If projectData?.DeepFoundations Is Nothing OrElse projectData.DeepFoundations.Count = 0 Then Return

        Try
            ' iFound is the zero-based ordinal of the current foundation and also serves as its
            ' design-section index. It is incremented before any skip, so positions stay aligned
            ' with the source list.
            Dim iFound As Integer = -1
            Dim iConc As Integer = -1

            ' Shrinks the design-section array to a single slot (index 0) and keeps its first
            ' entry; the loop below grows the array on demand.
            ReDim Preserve P3.DesignSections(0)

            Dim dblSectionCurve As New List(Of CustomPressureEnvelope)()
            Dim elevation = projectData.ProjectInfo.ReferenceElevation
            If elevation.HasValue Then
                Dim referenceElevation = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(projectData.ProjectInfo.ReferenceElevation, "tbl_Project", "dbl_GroundElevation")
                If referenceElevation.HasValue Then
                    Dim dblRelev As Double = referenceElevation.Value
                End If
            End If

            ' Borings(1) is read below for every foundation. When only one boring exists (the slot
            ' at index 0), a default boring B1 is appended so that index 1 exists. Its layer 1
            ' gets Ko 0.5 when it has more than one layer.
            If P3.Borings.Count = 1 Then
                Dim B As New MOD_BoringClass.Boring(False, False)
                B.Name = "B1"
                If B.MyLayers.Count > 1 Then
                    B.MyLayers(1).Ko = 0.5
                End If
                P3.Borings.Add(B)
            End If

            For Each foundation In projectData.DeepFoundations
                iFound += 1
                Try
                    ' A pile that cannot be built comes back as Nothing, and the foundation is
                    ' skipped without creating a design section; iFound has already advanced by
                    ' then.
                    Dim pile = CreatePileFromFHWAFixed(foundation, projectData, iConc)
                    If pile Is Nothing Then Continue For
                    Dim Index0, Index1 As Integer

                    ' sorts Properties of sections into list for each boring
                    Dim properties = ImportFHWAPileNonHelicalSectionFixed(P3, foundation, pile, P3.Borings(1), iConc)
                    ' Index0 and Index1 are the last list index before and after the append. So
                    ' Index1 - Index0 is the number of sections just added, and Index0 + 1 ..
                    ' Index1 are their positions. Example: 4 existing entries and 2 new ones give
                    ' Index0 = 3 and Index1 = 5.
                    Index0 = NonHelicalSections.Count - 1
                    NonHelicalSections().AddRange(properties)
                    Index1 = NonHelicalSections.Count - 1
                    Dim IndexSection = NonHelicalSections.Count - 1

                    ' Configure as non-helical pile with embedded length sections
                    pile.MyPile.X = 0.0
                    ' dlExcess receives how far the laid-out sections reach past the embedded
                    ' length Lfix; it stays 0 for the single-section layout.
                    Dim dlExcess As Double = 0.0

                    ' A single imported section covers the whole embedded length, from the top (0)
                    ' to Lfix.
                    If Index1 - Index0 = 1 Then
                        Dim sect As New Lsection(3, 0)
                        sect.Li = 0.0
                        sect.Lf = CSng(pile.MyPile.Lfix)
                        sect.dL = CSng(pile.MyPile.Lfix)
                        ' NonHelicalIndex links the Lsection to its entry in the shared
                        ' NonHelicalSections list.
                        sect.NonHelicalIndex = IndexSection
                        pile.MyPile.Li.Add(sect)
                    Else
                        ' More hardcoded embedded lengths for different pile types
                        Dim Li As Double = 0.0 ' top of pile

                        Dim dL As Double
                        Dim TaperLowerSection As Boolean = False
                        ' This is the default length of each section when the general layout below
                        ' is used.
                        dL = 3.66
                        ' if more than one section was imported, dL is the length of the lower section

                        If (foundation.PileType?.ToUpper() = "T") AndAlso (Index1 - Index0 = 2) Then ' timber pile
                            ' The bottom length is the smaller of 6 and Lfix - 1, but at least 1.
                            ' For example, Lfix = 20 gives 6 (top 0-14, bottom 14-20), Lfix = 4
                            ' gives 3 (top 0-1, bottom 1-4), and any Lfix up to 2 gives 1.
                            dL = Math.Min(6, Math.Max(1, pile.MyPile.Lfix - 1)) ' taper length of the bottom section
                            TaperLowerSection = True
                            Console.WriteLine($"Timber pile with taper: DL = {dL} m, taperLowerSection = {TaperLowerSection}")

                            ' top section
                            Dim topIndex = Index1 - 1
                            ' In the two-section layouts, the first appended section (Index1 - 1)
                            ' goes on top and the last appended (Index1) goes at the tip. This is
                            ' the reverse of the order used by the general loop below.
                            Dim sect As New Lsection(3, 0) ' top section
                            sect.Li = CSng(Li)
                            sect.Lf = CSng(Li + pile.MyPile.Lfix - dL)
                            sect.dL = sect.Lf - sect.Li
                            sect.NonHelicalIndex = CInt(topIndex)
                            pile.MyPile.Li.Add(sect)
                            ' bottom of top section
                            Li = Li + pile.MyPile.Lfix - dL

                            ' bottom section
                            Dim lowerIndex = Index1
                            Dim lowerSect As New Lsection(3, 0) ' bottom section
                            lowerSect.Li = CSng(Li)
                            lowerSect.Lf = CSng(pile.MyPile.Lfix)
                            lowerSect.dL = CSng(lowerSect.Lf - lowerSect.Li)
                            lowerSect.NonHelicalIndex = CInt(lowerIndex)
                            ' The section is marked as tapered here, but the check after the
                            ' branches writes TaperLowerSection to the last section again.
                            lowerSect.IsTampered = True
                            pile.MyPile.Li.Add(lowerSect)

                        ElseIf (foundation.PileType?.ToUpper() = "M") AndAlso (Index1 - Index0 = 2) Then

                            ' This uses the same layout as the timber case, with the bottom length
                            ' capped at 5 instead of 6. For example, Lfix = 12 gives top 0-7 and
                            ' bottom 7-12.
                            dL = Math.Min(5, Math.Max(1, pile.MyPile.Lfix - 1)) ' taper length of the bottom section
                            TaperLowerSection = True
                            Console.WriteLine($"Monotube pile with taper: DL = {dL} m, taperLowerSection = {TaperLowerSection}")

                            ' top section
                            Dim topIndex = Index1 - 1
                            Dim sect As New Lsection(3, 0) ' top section
                            sect.Li = CSng(Li)
                            sect.Lf = CSng(Li + pile.MyPile.Lfix - dL)
                            sect.dL = sect.Lf - sect.Li
                            sect.NonHelicalIndex = CInt(topIndex)
                            pile.MyPile.Li.Add(sect)
                            ' bottom of top section
                            Li = Li + pile.MyPile.Lfix - dL

                            ' bottom section
                            Dim lowerIndex = Index1
                            Dim lowerSect As New Lsection(3, 0) ' bottom section
                            lowerSect.Li = CSng(Li)
                            lowerSect.Lf = CSng(pile.MyPile.Lfix)
                            lowerSect.dL = CSng(lowerSect.Lf - lowerSect.Li)
                            lowerSect.NonHelicalIndex = CInt(lowerIndex)
                            lowerSect.IsTampered = True
                            pile.MyPile.Li.Add(lowerSect)

                        ElseIf (foundation.PileType?.ToUpper() = "FC") AndAlso (Index1 - Index0 = 2) Then

                            ' The bottom section has a fixed length of 1; for example, Lfix = 15
                            ' gives top 0-14 and bottom 14-15. The IsTampered flag set on it below
                            ' is reset to False by the check after the branches.
                            dL = 1 ' length of the bottom section
                            TaperLowerSection = False
                            Console.WriteLine($"Franki pile without taper: DL = {dL} m, TaperLowerSection = {TaperLowerSection}")

                            ' top section
                            Dim topIndex = Index1 - 1
                            Dim sect As New Lsection(3, 0) ' top section
                            sect.Li = CSng(Li)
                            sect.Lf = CSng(Li + pile.MyPile.Lfix - dL)
                            sect.dL = sect.Lf - sect.Li
                            sect.NonHelicalIndex = CInt(topIndex)
                            pile.MyPile.Li.Add(sect)
                            ' bottom of top section
                            Li = Li + pile.MyPile.Lfix - dL

                            ' bottom section
                            Dim lowerIndex = Index1
                            Dim lowerSect As New Lsection(3, 0) ' bottom section
                            lowerSect.Li = CSng(Li)
                            lowerSect.Lf = CSng(pile.MyPile.Lfix)
                            lowerSect.dL = CSng(lowerSect.Lf - lowerSect.Li)
                            lowerSect.NonHelicalIndex = CInt(lowerIndex)
                            lowerSect.IsTampered = True
                            pile.MyPile.Li.Add(lowerSect)

                        Else
                            ' add the sections from the top of the pile downwards
                            ' Index1 is the first section placed, Index0 + 1 the last
                            For S = Index1 To Index0 + 1 Step -1
                                ' Each section spans a fixed 3.66 regardless of Lfix, so the stack
                                ' can end above or below the tip; three sections give 0-3.66,
                                ' 3.66-7.32 and 7.32-10.98. When no section was imported, Index1
                                ' equals Index0, the loop does not run and no Lsection is added.
                                Dim sect As New Lsection(3, 0)
                                sect.Li = CSng(Li)
                                sect.Lf = CSng(Li + dL)
                                sect.dL = sect.Lf - sect.Li
                                sect.NonHelicalIndex = S
                                pile.MyPile.Li.Add(sect)
                                Li += dL
                            Next

                        End If
                        ' The taper flag of the last Lsection always ends as TaperLowerSection. It
                        ' is True only for the timber and monotube layouts and False for the
                        ' Franki and general layouts.
                        If pile.MyPile.Li.Count > 1 Then
                            pile.MyPile.Li(pile.MyPile.Li.Count - 1).IsTampered = TaperLowerSection
                        End If
                        ' In the general layout, Li is the bottom of the last section; three 3.66
                        ' sections over Lfix = 10 leave Li = 10.98 and dlExcess = 0.98. In the
                        ' two-section layouts, Li stops at Lfix - dL with dL at least 1, so
                        ' dlExcess stays 0.
                        If Li >= pile.MyPile.Lfix Then
                            dlExcess = Li - pile.MyPile.Lfix
                        End If
                    End If

                    ' Appends default design sections until index iFound exists. A skipped
                    ' foundation therefore leaves a default section at its position, and each
                    ' later foundation still lands at its own ordinal.
                    Do While iFound > P3.DesignSections.GetUpperBound(0)
                        ADD_DesignSection(P3.DesignSections, False)
                    Loop
                    Dim designSection = P3.DesignSections(iFound)
                    ' Copies the project location data into both info objects of the section
                    ' before it is configured.
                    MODprojectInfo.CopyProjectInfoLocationData(P3.GeneralInfo, designSection.ProjectInfo)
                    MODprojectInfo.CopyProjectInfoLocationData(P3.GeneralInfo, designSection.MyInfo)

                    ConfigureFHWADesignSectionFixed(designSection, foundation, projectData, pile, dlExcess)
                    ' Assign boring, SPT, and CPT records
                    LinkFHWALoadTestsToFoundationFixed(designSection, foundation, projectData.LoadTests)

                    Try
                        ' A connection is opened and disposed for each foundation.
                        ' AssignExplorationToFoundation returns the boring index, and a failure in
                        ' either step falls back to a boring chosen by position.
                        Using connection As IDbConnection = retriever.DatabaseConnection.CreateConnection()
                            connection.Open()
                            designSection.BoringIndex = AssignExplorationToFoundation(connection, designSection, foundation, P3.Borings, P3.CPTlogs, iFound, retriever)
                        End Using
                    Catch ex As Exception
                        Console.WriteLine($"Error assigning exploration to foundation {foundation.PileDesignation}: {ex.Message}")
                        ' The fallback clamps iFound + 1 into the range 1 .. Borings.Count - 1,
                        ' never choosing index 0. For example, iFound = 4 with 3 borings gives
                        ' min(5, 2) = 2, and iFound = 0 gives 1.
                        designSection.BoringIndex = Math.Max(1, Math.Min(iFound + 1, P3.Borings.Count - 1))
                    End Try
                    ' A boring whose name starts with CPT is linked to the CPT log of the same
                    ' name when the assignment set no CPT index.
                    If P3.Borings(designSection.BoringIndex).Name.StartsWith("CPT") AndAlso designSection.CPTindex < 0 Then
                        Dim iCPT = MOD_ImportCPT.CPTlog.ReturnIndexFromName(P3.CPTlogs, P3.Borings(designSection.BoringIndex).Name, True)
                        designSection.CPTindex = iCPT
                    End If
                    ' Shifts the assigned boring vertically so that the elevation of its layer 1
                    ' matches the stage-0 ground surface. For example, a surface at 102.0 and a
                    ' layer top at 100.0 give Ydif = 2.0.
                    If designSection.Stages(0).SurfaceL(0).Y <> P3.Borings(designSection.BoringIndex).MyLayers(1).EL Then
                        Dim Ydif = designSection.Stages(0).SurfaceL(0).Y - P3.Borings(designSection.BoringIndex).MyLayers(1).EL
                        Move_Boring(P3.Borings(designSection.BoringIndex), 0, Ydif)
                    End If
                    For Each tmpStage In designSection.Stages()
                        ' Where a stage's ground surface lies below both the water level and zero,
                        ' both water elevations are reset to 0. For example, a surface at -3 with
                        ' water at -1 ends with the water at 0.
                        If tmpStage.SurfaceL(0).Y < tmpStage.Water.Z AndAlso tmpStage.SurfaceL(0).Y < 0 Then
                            tmpStage.Water.Z = 0
                            tmpStage.Water.Zexc = 0
                        End If
                    Next
                    ' The model bottom is the lower of the boring bottom and the pile tip (Z -
                    ' Lfix), less 4. For example, a boring bottom of 80 with Z = 100 and Lfix = 25
                    ' gives min(80, 75) - 4 = 71. The same value is written to the project info,
                    ' the section info and the Y limit, so all three agree.
                    Dim GSbot As Double = P3.Borings(designSection.BoringIndex).ReturnBottomElevation(designSection.ProjectInfo.Bottom)
                    GSbot = Math.Min(GSbot, designSection.PileSupports(0).MyPile.Z - designSection.PileSupports(0).MyPile.Lfix)
                    GSbot -= 4
                    designSection.ProjectInfo.Bottom = GSbot
                    designSection.MyInfo.Bottom = GSbot
                    designSection.GlobalXY.Ymin = GSbot

                    ' skip SPT import
                    designSection.SPTindex = -1
                    ' SPT-based soil estimates are switched off first, so a section without a
                    ' matching SPT record keeps them off.
                    designSection.Stages(0).HelicalSettings.Soil_EstimateSu_FromSPT = False
                    designSection.Stages(0).HelicalSettings.SoilFrictionFromSPT = 0
                    designSection.Stages(0).HelicalSettings.Soil_EstimateE_FromSPT = False
                    If (P3.SPT_Records.Count > 0) Then
                        Dim iSPT = SPT_Record.ReturnIndexFromName(P3.SPT_Records, P3.Borings(designSection.BoringIndex).Name, True) ' corresponding to boring above
                        ' Only a match at index 1 or above enables the SPT-based E, Su and
                        ' friction estimates (friction option 3). A result of 0 or below leaves
                        ' these defaults in place.
                        If iSPT > 0 Then
                            designSection.SPTindex = iSPT
                            designSection.Stages(0).HelicalSettings.Soil_EstimateE_FromSPT = True
                            designSection.Stages(0).HelicalSettings.Soil_EstimateSu_FromSPT = True
                            designSection.Stages(0).HelicalSettings.SoilFrictionFromSPT = 3
                        End If
                    End If


                Catch ex As Exception
                    ' Per-foundation errors are only logged. A design section that was already
                    ' created keeps whatever had been set before the failure.
                    Console.WriteLine($"Error importing pile {foundation.PileDesignation}: {ex.Message}")
                End Try
            Next

            ' When settlement criteria exist, they are replaced by a single Davisson criterion
            ' built with argument 2. A Nothing array is left as it is.
            If PileSettlementCriteria IsNot Nothing Then
                ReDim Preserve PileSettlementCriteria(0)
                PileSettlementCriteria(0) = New PileSettlementAcceptance()
                PileSettlementCriteria(0).SetFrom_Davisson(2)
            End If

        Catch ex As Exception
            ' The original exception is kept as the inner exception, so its stack trace is not
            ' lost.
            Throw New Exception($"Error in FHWA pile import: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a single-stage, active, vertical Pile from one foundation record by running the
    ''' geometry, installation, position and construction setters in turn. Any error outside the
    ''' type-code mapping returns Nothing.
    ''' </summary>
    Private Function CreatePileFromFHWAFixed(foundation As FHWAFoundation, projectData As FHWAProjectData, ByRef iConc As Integer) As Pile

        Dim myPile As New Pile()
        Try

            ' Set basic pile properties
            myPile.MyPile.Name = If(String.IsNullOrEmpty(foundation.PileDesignation), $"Pile-{foundation.FoundationKey}", foundation.PileDesignation)

            ' Populate step taper properties if this is a step taper pile
            If foundation.PileType?.ToUpper() = "ST" Then
                ' Fills the StepTaper fields on the foundation object before the geometry,
                ' installation, position and construction setters receive it.
                PopulateStepTaperProperties(foundation)
            End If

            ' Set pile geometry based on type
            SetFHWAPileGeometryFixed(myPile, foundation)

            ' Set installation method and driving resistance
            SetFHWAPileInstallationMethod(myPile, foundation)

            ' Set pile position (elevation and X,Y coordinates)
            SetFHWAPilePositionFixed(myPile, foundation, projectData)

            ' Link pile construction details
            SetFHWAConstructionDetails(myPile, foundation)

            ' Support and results data are sized for one stage (index 0), which is the only stage
            ' made active here.
            myPile.MyPile.Redim_Support_Nstages(0)
            myPile.Redim_ResultsNstages(0, False)
            myPile.MyPile.IsActive(0) = True
            myPile.MyPile.kUnbraced = 1
            myPile.MyPile.Angle = 90.0 ' Default to vertical piles
            ' Failures in the type-code lookups are swallowed so the pile is still returned. Codes
            ' assigned before the failing lookup are kept, and the remaining codes keep their
            ' earlier values.
            Try
                ' import FHWA pile code types that match LPC enumertions
                myPile.MyPile.DeepFoundationTypeCode = MOD_Helical.Helical_Pile.GetDeepFoundationTypeConstant(foundation.PileType)
                myPile.MyPile.PileTipTreatment = MOD_Helical.Helical_Pile.GetPileTipTreatmentFromCode(foundation.TipTreatmentCode)
                myPile.MyPile.BottomCleanOutMethod = MOD_Helical.Helical_Pile.GetBottomCleanOutConstant(foundation.BottomCleanOutMethod)
                myPile.MyPile.ConcretePlacementMethod = MOD_Helical.Helical_Pile.GetConstructionMethodConstant(foundation.ConstructionMethodDescription)
            Catch ex As Exception
            End Try
            Return myPile

        Catch ex As Exception
            Console.WriteLine($"Error creating pile {foundation.PileDesignation}: {ex.Message}")
            ' A result of Nothing tells the caller to skip this foundation.
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Copies step-taper values from SectionProperties onto the foundation's StepTaper fields, and
    ''' a key that is missing or holds Nothing leaves its field unchanged. A boxed Double is used as
    ''' is; anything else is parsed from its text with the current culture. A parse failure stores 0
    ''' because TryParse resets parsed to 0, so "12.5" gives 12.5 and "n/a" gives 0.
    ''' </summary>
    Private Sub PopulateStepTaperProperties(foundation As FHWAFoundation)
        If foundation.SectionProperties Is Nothing Then Return

        Try
            ' Populate step taper specific properties from SectionProperties dictionary
            Dim myVar As Object
            Dim parsed As Double
            If foundation.SectionProperties.ContainsKey("Diameter") AndAlso foundation.SectionProperties("Diameter") IsNot Nothing Then
                myVar = foundation.SectionProperties("Diameter")
                If TypeOf myVar Is Double Then
                    foundation.StepTaperDiameter = CDbl(myVar)
                Else
                    Double.TryParse(myVar.ToString(), parsed)
                    foundation.StepTaperDiameter = parsed
                End If
            End If

            If foundation.SectionProperties.ContainsKey("Gauge") AndAlso foundation.SectionProperties("Gauge") IsNot Nothing Then
                myVar = foundation.SectionProperties("Gauge")
                If TypeOf myVar Is Double Then
                    foundation.StepTaperGauge = CDbl(myVar)
                Else
                    Double.TryParse(myVar.ToString(), parsed)
                    foundation.StepTaperGauge = parsed
                End If
            End If

            If foundation.SectionProperties.ContainsKey("ConcreteFilledYN") AndAlso foundation.SectionProperties("ConcreteFilledYN") IsNot Nothing Then
                ' The concrete-filled flag is stored as text without parsing.
                foundation.StepTaperConcreteFilledYN = foundation.SectionProperties("ConcreteFilledYN").ToString()
            End If

            If foundation.SectionProperties.ContainsKey("SurfaceArea") AndAlso foundation.SectionProperties("SurfaceArea") IsNot Nothing Then
                myVar = foundation.SectionProperties("SurfaceArea")
                If TypeOf myVar Is Double Then
                    foundation.StepTaperSurfaceArea = CDbl(myVar)
                Else
                    Double.TryParse(myVar.ToString(), parsed)
                    foundation.StepTaperSurfaceArea = parsed
                End If
            End If

            If foundation.SectionProperties.ContainsKey("CrossSectionArea") AndAlso foundation.SectionProperties("CrossSectionArea") IsNot Nothing Then
                myVar = foundation.SectionProperties("CrossSectionArea")
                If TypeOf myVar Is Double Then
                    foundation.StepTaperCrossSectionArea = CDbl(myVar)
                Else
                    Double.TryParse(myVar.ToString(), parsed)
                    foundation.StepTaperCrossSectionArea = parsed
                End If
            End If

            If foundation.SectionProperties.ContainsKey("MomentInertia") AndAlso foundation.SectionProperties("MomentInertia") IsNot Nothing Then
                myVar = foundation.SectionProperties("MomentInertia")
                If TypeOf myVar Is Double Then
                    foundation.StepTaperMomentInertia = CDbl(myVar)
                Else
                    Double.TryParse(myVar.ToString(), parsed)
                    foundation.StepTaperMomentInertia = parsed
                End If
            End If

            If foundation.SectionProperties.ContainsKey("Modulus") AndAlso foundation.SectionProperties("Modulus") IsNot Nothing Then
                myVar = foundation.SectionProperties("Modulus")
                If TypeOf myVar Is Double Then
                    foundation.StepTaperModulus = CDbl(myVar)
                Else
                    Double.TryParse(myVar.ToString(), parsed)
                    foundation.StepTaperModulus = parsed
                End If
            End If

            Console.WriteLine("Populated step taper properties:")
            Console.WriteLine($"  Diameter: {foundation.StepTaperDiameter}")
            Console.WriteLine($"  Gauge: {foundation.StepTaperGauge}")
            Console.WriteLine($"  Concrete Filled: {foundation.StepTaperConcreteFilledYN}")
            Console.WriteLine($"  Cross Section Area: {foundation.StepTaperCrossSectionArea}")
            Console.WriteLine($"  Modulus: {foundation.StepTaperModulus}")

        Catch ex As Exception
            Console.WriteLine($"Error populating step taper properties: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Alternative overload that handles mixed data types more robustly
    ''' </summary>
    ''' <param name="foundation">FHWA foundation with populated SectionProperties</param>
    Private Sub PopulateStepTaperPropertiesCompact(foundation As FHWAFoundation)
        ' Unlike PopulateStepTaperProperties, this assigns every field even when its key is
        ' absent. Missing or unparsable values therefore overwrite existing ones with the helpers'
        ' empty results: Nothing for numbers and an empty string for the flag.
        If foundation.SectionProperties Is Nothing Then Return

        foundation.StepTaperDiameter = SafeGetDoubleFromDictionary(foundation.SectionProperties, "Diameter")
        foundation.StepTaperGauge = SafeGetDoubleFromDictionary(foundation.SectionProperties, "Gauge")
        foundation.StepTaperConcreteFilledYN = SafeGetStringFromDictionary(foundation.SectionProperties, "ConcreteFilledYN")
        foundation.StepTaperSurfaceArea = SafeGetDoubleFromDictionary(foundation.SectionProperties, "SurfaceArea")
        foundation.StepTaperCrossSectionArea = SafeGetDoubleFromDictionary(foundation.SectionProperties, "CrossSectionArea")
        foundation.StepTaperMomentInertia = SafeGetDoubleFromDictionary(foundation.SectionProperties, "MomentInertia")
        foundation.StepTaperModulus = SafeGetDoubleFromDictionary(foundation.SectionProperties, "Modulus")

        Console.WriteLine($"Step taper properties: Diameter={foundation.StepTaperDiameter}, ConcreteF illed={foundation.StepTaperConcreteFilledYN}")
    End Sub

    ' Helper function to safely convert to Double
    Private Function SafeGetDoubleFromDictionary(dict As Dictionary(Of String, Object), key As String) As Double?
        ' Returns a value only for a present, non-Nothing entry that is a Double or whose text
        ' parses as one. A missing key, a Nothing entry or unparsable text yields Nothing, so
        ' callers can tell "no value" apart from 0. Errors are logged and also yield Nothing.
        Try
            If dict.ContainsKey(key) AndAlso dict(key) IsNot Nothing Then
                Dim value = dict(key)
                If TypeOf value Is Double Then
                    Return CDbl(value)
                ElseIf TypeOf value Is Double? Then
                    Return DirectCast(value, Double?)
                Else
                    Dim tempValue As Double
                    If Double.TryParse(value.ToString(), tempValue) Then
                        Return tempValue
                    End If
                End If
            End If
        Catch ex As Exception
            Console.WriteLine($"Error getting double value for key '{key}': {ex.Message}")
        End Try
        Return Nothing
    End Function

    ' Helper function to safely get string
    Private Function SafeGetStringFromDictionary(dict As Dictionary(Of String, Object), key As String) As String
        ' Returns the entry's text, or String.Empty for a missing key, a Nothing entry or an
        ' error, so callers get a string rather than Nothing in those cases.
        Try
            If dict.ContainsKey(key) AndAlso dict(key) IsNot Nothing Then
                Return dict(key).ToString()
            End If
        Catch ex As Exception
            Console.WriteLine($"Error getting string value for key '{key}': {ex.Message}")
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the embedded length after unit conversion, but only when the converted value is
    ''' above 0. A missing, unconvertible, zero or negative length yields -1.
    ''' </summary>
    Private Function GetFoundationEmbeddedLength(foundation As FHWAFoundation) As Double
        Dim dl As Double = -1 ' this is a negative value if embedded length is not available, the length will be estimated from case history correlations
        If foundation.EmbeddedLength.HasValue Then
            ' Convert embedded length using field-specific conversion from project data
            Dim convertedLength = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(
                foundation.EmbeddedLength,
                "tbl_DeepFoundation",
                "dbl_EmbeddedLength")

            If convertedLength.HasValue AndAlso convertedLength.Value > 0 Then
                dl = convertedLength.Value
                Console.WriteLine($"Converted embedded length: {foundation.EmbeddedLength} mm -> {dl} m")
            End If
        End If
        Return dl
    End Function

#End Region


End Module
