' Imports one FHWA database project into a Project3D_Deep, replacing its borings, soils, SPT and
' CPT records and load tests with values converted to metric. ImportFHWAProjectData drives the
' sequence: it fills in a missing water level, copies project information, imports soils and
' borings, then SPT, load test and CPT data. It then adds a default soil or boring when none were
' imported, fills in soil and layer defaults, imports piles and normalizes names, colors and load
' tests. The steps share the project object passed ByRef, the module-level NonHelicalSections and
' LoadTestRecords lists and Project3D.MapRef. The loops over Soils and Borings start at index 1,
' so element 0 is left untouched throughout.
Imports System.Math
Imports System.Windows.Forms
Imports MathNet.Numerics
Imports Microsoft.Office.Interop.Word

Partial Module MOD_ImportFHWAdatabase


#Region "Importing FHWA Database"

    ''' <summary>
    ''' Runs the whole import in a fixed order; later steps rely on earlier ones. Exceptions from
    ''' the boring import are not caught here, so they reach the caller and the project is left
    ''' partly rebuilt.
    ''' </summary>
    Public Sub ImportFHWAProjectData(projectKey As Integer,
                               connectionString As String,
                               ByRef P3 As Project3D_Deep,
    Optional askForOptimization As Boolean = True,
    Optional SkipOptimization As Boolean = False)

        Dim retriever As New FHWADataRetriever(connectionString)
        Dim projectData = retriever.RetrieveProjectData(projectKey)
        ' Existing design sections are converted only when the project is not already metric,
        ' before the unit system is forced to metric further down.
        If Not P3.GeneralInfo.UnitSystem = projExportUnitSystem.Metric Then ModifyUnitsNew(P3.GeneralInfo.UnitSystem - 1, projExportUnitSystem.English,
                                                                      UnitConvert, True, P3.DesignSections, False)

        ' Must run before ImportBoringDataFromFHWAEnhanced, which reads
        ' ProjectInfo.GroundWaterLevel to set the water depth used for the soils.
        GuessMissingWater(retriever, projectData)
        P3.LoadTestRecords = Nothing
        P3.LoadTestRecordsLat = Nothing

        ' NonHelicalSections is module-level, so it is cleared here so that sections from an
        ' earlier import do not mix with this one. CleanUpNonHelicalSectionNames later works on
        ' the same list.
        NonHelicalSections.Clear()

        SetProjectInfoFromFHWA(projectData.ProjectInfo, P3.GeneralInfo)

        ' Overrides the unit system that SetProjectInfoFromFHWA just copied from the database,
        ' because every imported value is converted to metric.
        P3.GeneralInfo.UnitSystem = projExportUnitSystem.Metric
        ResetProjectInfo(P3.GeneralInfo, projExportUnitSystem.Metric)

        P3.Borings.Clear()
        P3.CPTlogs = New List(Of CPTlog)
        P3.SPT_Records = New List(Of SPT_Record)

        ImportBoringDataFromFHWAEnhanced(projectData, P3)
        ImportSPTDataFromFHWA(projectData, P3)
        ImportLoadTestsFromFHWA(projectData, P3, retriever)
        ' Metric is applied again after the load-test import, so the CPT import runs with metric
        ' settings whatever the steps in between changed.
        P3.GeneralInfo.UnitSystem = projExportUnitSystem.Metric
        ResetProjectInfo(P3.GeneralInfo, projExportUnitSystem.Metric)
        ImportCPTDataFromFHWA(projectData, P3)

        HandleCPTlogSoilCreation(retriever, P3, True)

        ' A count of 0 or 1 means no soil beyond element 0 was created, so a default soil is
        ' added. FixFHWAsoilsBorings indexes P3.Soils(1) and needs it.
        If P3.Soils.Count <= 1 Then
            Dim defaultSoil As Soil = CreateDefaultSoil(P3)
            P3.Soils.Add(defaultSoil)
        End If

        ' A count of 1 means only element 0 exists, i.e. the database gave no usable boring. The
        ' default boring is placed at the converted project reference elevation, or at 0 when none
        ' is stored or the conversion fails.
        If P3.Borings.Count = 1 Then
            Dim referenceElev As Double = 0

            If projectData.ProjectInfo.ReferenceElevation.HasValue Then
                Dim convertedElev = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(projectData.ProjectInfo.ReferenceElevation, "tbl_Project", "dbl_GroundElevation")
                If convertedElev.HasValue Then
                    referenceElev = convertedElev.Value
                End If
            End If

            CreateDefaultBoring(P3, referenceElev)
        End If

        ' Runs after the default soil and boring are added, so those also get layers, Ko and
        ' strength defaults before piles are imported against them.
        FixFHWAsoilsBorings(P3)

        ImportPilesFromFHWARevised(projectData, P3, retriever)

        AdjustBoringsAtZeroFromDS0(P3)
        MOD_ImportDingo.DingoImporter.AddDesignSectionStagesForCPTmethods(P3)


        CleanUpBoringNames(P3)


        CleanUpSoils(P3)
        CleanUpNonHelicalSectionNames()
        LightenDarkSoilColors(P3)
        CleanUpLoadTestNamesWithDefaults(LoadTestRecords)
        MergeLoadTests(P3)

        SPT_AverageProfiler.AssignSPTaveragesToSoil(P3, P3.Soils)

        ' The dialog appears only when there are more than two borings and askForOptimization is
        ' True, because OrElse skips MsgBox once the first test passes. With two or fewer borings,
        ' or with asking turned off, the refit runs without a prompt. Only an explicit No skips
        ' it.
        If Not SkipOptimization Then
            If Not (P3.Borings.Count > 2 And askForOptimization = True) OrElse MsgBox("Would you like for DaldaDex to investigate which borings and exploration methods better fit load tests?",
                                          MsgBoxStyle.YesNo, MyProgName & ": Examine best boring fitness?") <> MsgBoxResult.No Then
                FHWAcleanupMethodsForBorings.ReassignBoringsOnFittness(P3, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies FHWA project fields into the project information. Under On Error Resume Next, a
    ''' failing assignment is skipped and the rest still runs.
    ''' </summary>
    Private Sub SetProjectInfoFromFHWA(projectInfo As FHWAProjectInfo, ByRef MyI As ProjectInformation)
        On Error Resume Next
        ' The key is zero-padded to four digits, so key 12 with name "Bridge" gives "0012:
        ' Bridge".
        MyI.Name = projectInfo.ProjectKey.ToString("D4") & ": " & projectInfo.ProjectName
        MyI.Description = projectInfo.Description
        If projectInfo.Title IsNot Nothing Then MyI.Description &= " Title: " & projectInfo.Title

        MyI.Engineer = projectInfo.Engineer
        MyI.UnitSystem = projectInfo.UnitSystem

        MyI.MyAddress = projectInfo.MyAddress
        MyI.MyCity = projectInfo.MyCity
        MyI.MyState = projectInfo.MyState
        MyI.MyCountry = projectInfo.MyCountry
        ' VB's string = treats Nothing as equal to "", so a null country also becomes "USA" here,
        ' before the Nothing checks below.
        If MyI.MyCountry = "" Then MyI.MyCountry = "USA"
        MyI.MyYear = projectInfo.MyYear

        ' Latitude and longitude go to the shared Project3D.MapRef, not to MyI. When TryParse
        ' fails it writes 0 back to the property.
        If projectInfo.Latitude IsNot Nothing Then Double.TryParse(projectInfo.Latitude.ToString(), Project3D.MapRef.RefLatitude)
        If projectInfo.Longitude IsNot Nothing Then Double.TryParse(projectInfo.Longitude.ToString(), Project3D.MapRef.RefLongitude)

        ' Replaces Nothing with empty strings so that later code reading these fields never gets a
        ' null string.
        If MyI.MyYear Is Nothing Then MyI.MyYear = ""
        If MyI.MyCity Is Nothing Then MyI.MyCity = ""
        If MyI.MyState Is Nothing Then MyI.MyState = ""
        If MyI.MyCountry Is Nothing Then MyI.MyCountry = ""
        If MyI.Description Is Nothing Then MyI.Description = ""
        If MyI.MyAddress Is Nothing Then MyI.MyAddress = ""
        If MyI.Company Is Nothing Then MyI.Company = ""
        If MyI.MyYear Is Nothing Then MyI.MyYear = ""
    End Sub

    ''' <summary>
    ''' Fills in ProjectInfo.GroundWaterLevel only when the database has none. It uses the highest
    ''' ground elevation when the pile and ground elevations suggest an elevation datum, and 3.0
    ''' otherwise. Any exception during the analysis also falls back to 3.0.
    ''' </summary>
    Public Sub GuessMissingWater(ByRef retriever As FHWADataRetriever, ByRef ProjectData As FHWAProjectData)
        If ProjectData.ProjectInfo.GroundWaterLevel Is Nothing Then
            Try
                Dim useZeroWaterTable As Boolean = False
                Dim hasGroundBelowZero As Boolean = False
                Dim hasPileAboveZero As Boolean = False
                Dim maxGroundElev As Double = Double.MinValue
                Dim minPileElev As Double = Double.MaxValue

                ' Collects the highest converted ground elevation and the lowest converted tip
                ' elevation over all piles. It also notes whether any ground lies below zero or
                ' any tip lies above zero.
                For Each pile In ProjectData.DeepFoundations
                    If pile.GroundElevation IsNot Nothing Then
                        Dim groundElev = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(pile.GroundElevation, "tbl_DeepFoundation", "dbl_GroundElevation")
                        If groundElev IsNot Nothing Then
                            maxGroundElev = Math.Max(maxGroundElev, CDbl(groundElev))
                            If CDbl(groundElev) < 0 Then hasGroundBelowZero = True
                        End If
                    End If

                    If pile.TipElevation IsNot Nothing Then
                        Dim tipElev = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(pile.TipElevation, "tbl_DeepFoundation", "dbl_TipElevation")
                        If tipElev IsNot Nothing Then
                            minPileElev = Math.Min(minPileElev, CDbl(tipElev))
                            If CDbl(tipElev) > 0 Then hasPileAboveZero = True
                        End If
                    End If
                Next

                ' The project reference elevation counts as one more ground elevation.
                If ProjectData.ProjectInfo.ReferenceElevation IsNot Nothing Then
                    Dim refElev = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(ProjectData.ProjectInfo.ReferenceElevation, "tbl_Project", "dbl_GroundElevation")
                    If refElev IsNot Nothing Then
                        maxGroundElev = Math.Max(maxGroundElev, CDbl(refElev))
                        If CDbl(refElev) < 0 Then hasGroundBelowZero = True
                    End If
                End If

                ' Both extremes must have been found. Ground at 10 and a lowest tip at -5 differ
                ' by 15, which exceeds 2.0, so the water level becomes 10. Ground at 1 with a tip
                ' at 0 differs by only 1.
                If maxGroundElev <> Double.MinValue AndAlso minPileElev <> Double.MaxValue AndAlso Math.Abs(maxGroundElev - minPileElev) > 2.0 Then
                    useZeroWaterTable = True
                End If

                ' maxGroundElev always holds a real value here: each branch that reaches this
                ' assignment needs at least one ground elevation to have been read.
                If (hasGroundBelowZero AndAlso hasPileAboveZero = True) OrElse useZeroWaterTable = True Then
                    ProjectData.ProjectInfo.GroundWaterLevel = maxGroundElev
                    Console.WriteLine("Water table set to elevation 0 due to elevation analysis:")
                    Console.WriteLine($"  Ground below zero: {hasGroundBelowZero}")
                    Console.WriteLine($"  Pile above zero: {hasPileAboveZero}")
                    Console.WriteLine($"  Significant elevation difference: {useZeroWaterTable}")
                    Console.WriteLine($"  Max ground elevation: {maxGroundElev:F2} m")
                    Console.WriteLine($"  Min pile elevation: {minPileElev:F2} m")
                Else
                    ProjectData.ProjectInfo.GroundWaterLevel = 3.0
                    Console.WriteLine("Using default water table depth of 3.0 m below ground surface")
                End If
            Catch ex As Exception
                ProjectData.ProjectInfo.GroundWaterLevel = 3.0
                Console.WriteLine($"Error in water table analysis, using default: {ex.Message}")
            End Try
        Else
            Console.WriteLine($"Water table already defined: {ProjectData.ProjectInfo.GroundWaterLevel} m")
        End If
    End Sub

    ''' <summary>
    ''' Gives every boring from index 1 up a non-empty name that is unique without regard to case.
    ''' Errors are reported in a message box instead of being thrown.
    ''' </summary>
    Private Sub CleanUpBoringNames(ByRef P3 As Project3D_Deep)
        If P3 Is Nothing OrElse P3.Borings Is Nothing OrElse P3.Borings.Count = 0 Then Exit Sub
        Try
            ' Seeded with the current names so that generated names never collide with existing
            ' ones.
            Dim existingNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim renamedCount As Integer = 0

            For i As Integer = 1 To P3.Borings.Count - 1
                Dim name As String = P3.Borings(i).Name
                If Not String.IsNullOrEmpty(name) AndAlso Not existingNames.Contains(name) Then
                    existingNames.Add(name)
                End If
            Next

            For i As Integer = 1 To P3.Borings.Count - 1
                Dim currentName As String = P3.Borings(i).Name
                Dim needsRename As Boolean = False

                If String.IsNullOrEmpty(currentName) Then
                    needsRename = True
                Else
                    Dim duplicateCount As Integer = 0
                    ' Counts matches over all borings, including element 0, using the names as
                    ' they stand at that moment. With borings 1 and 2 both named "A", boring 1
                    ' counts 2 and is renamed. Boring 2 then counts 1 and keeps "A".
                    For j As Integer = 0 To P3.Borings.Count - 1
                        If String.Equals(P3.Borings(j).Name, currentName, StringComparison.OrdinalIgnoreCase) Then
                            duplicateCount += 1
                        End If
                    Next
                    If duplicateCount > 1 Then needsRename = True
                End If

                If needsRename Then
                    Dim counter As Integer = 1
                    Dim newName As String
                    ' Tries Boring-01, Boring-02 and so on, skipping taken names. Past 99 the D2
                    ' format gives three digits, e.g. Boring-100.
                    Do
                        newName = $"Boring-{counter:D2}"
                        counter += 1
                    Loop While existingNames.Contains(newName)
                    P3.Borings(i).Name = newName
                    existingNames.Add(newName)
                    renamedCount += 1
                End If
            Next


        Catch ex As Exception
            MessageBox.Show($"Error cleaning up boring names: {ex.Message}", "Cleanup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces properties that are exactly zero with fixed defaults for soils from index 1 up.
    ''' Negative values are left as they are.
    ''' </summary>
    Private Sub CleanUpSoils(ByRef P3 As Project3D_Deep)
        For i As Integer = 1 To P3.Soils.Count - 1
            Dim s As Soil = P3.Soils(i)
            ' A zero gt also resets gd, so the two unit weights are set together.
            If s.gt = 0 Then
                s.gt = 17
                s.gd = 16.5
            End If
            If s.FR = 0 Then s.FR = 25
            If s.E = 0 Then s.E = 15000
            If s.Krm = 0 Then s.Krm = 0.0005
            If s.kReese = 0 Then s.kReese = 5000

            ' Rock soils also get default RockQu and RQD values when these are zero.
            If s.SoilType = SoilSoilType.Rock Then
                If s.RockQu = 0 Then s.RockQu = 300
                If s.RQD = 0 Then s.RQD = 45
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same renaming scheme as CleanUpBoringNames, applied to the module-level NonHelicalSections
    ''' list and starting at index 0. Generated names follow the pattern Section-01, Section-02 and
    ''' so on.
    ''' </summary>
    Private Sub CleanUpNonHelicalSectionNames()
        If HelixPile.MOD_3D_Project.NonHelicalSections Is Nothing OrElse HelixPile.MOD_3D_Project.NonHelicalSections.Count = 0 Then Exit Sub

        Try
            Dim existingNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim renamedCount As Integer = 0

            For i As Integer = 0 To HelixPile.MOD_3D_Project.NonHelicalSections.Count - 1
                Dim name As String = HelixPile.MOD_3D_Project.NonHelicalSections(i).Name
                If Not String.IsNullOrEmpty(name) AndAlso Not existingNames.Contains(name) Then
                    existingNames.Add(name)
                End If
            Next

            For i As Integer = 0 To HelixPile.MOD_3D_Project.NonHelicalSections.Count - 1
                Dim currentName As String = HelixPile.MOD_3D_Project.NonHelicalSections(i).Name
                Dim needsRename As Boolean = False

                If String.IsNullOrEmpty(currentName) Then
                    needsRename = True
                Else
                    Dim duplicateCount As Integer = 0
                    For j As Integer = 0 To HelixPile.MOD_3D_Project.NonHelicalSections.Count - 1
                        If String.Equals(HelixPile.MOD_3D_Project.NonHelicalSections(j).Name, currentName, StringComparison.OrdinalIgnoreCase) Then
                            duplicateCount += 1
                        End If
                    Next
                    If duplicateCount > 1 Then needsRename = True
                End If

                If needsRename Then
                    Dim counter As Integer = 1
                    Dim newName As String
                    Do
                        newName = $"Section-{counter:D2}"
                        counter += 1
                    Loop While existingNames.Contains(newName)
                    HelixPile.MOD_3D_Project.NonHelicalSections(i).Name = newName
                    existingNames.Add(newName)
                    renamedCount += 1
                End If
            Next

        Catch ex As Exception
            MessageBox.Show($"Error cleaning up NonHelicalSection names: {ex.Message}", "Cleanup Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Fills in soil parameters that are zero or negative according to soil type, then makes sure
    ''' each boring has at least one real layer with a valid soil index and Ko. It indexes
    ''' P3.Soils(1), so at least two soil entries must exist.
    ''' </summary>
    Public Sub FixFHWAsoilsBorings(ByRef P3 As Project3D_Deep)

        For S As Integer = 1 To P3.Soils.Count - 1
            Select Case P3.Soils(S).SoilType
                ' For cohesive soils m is set to 1.0 here, so the general 0.5 fallback below
                ' applies only to the other types.
                Case SoilSoilType.Cohesive
                    If P3.Soils(S).Su <= 0 Then
                        P3.Soils(S).Su = 60.0#
                    End If
                    If P3.Soils(S).FR <= 0 Then
                        P3.Soils(S).FR = 26.0#
                    End If
                    If P3.Soils(S).m <= 0 Then
                        P3.Soils(S).m = 1.0#
                    End If
                Case SoilSoilType.NonCohesive
                    If P3.Soils(S).FR <= 0 Then
                        P3.Soils(S).FR = 23.0#
                    End If

                ' Rock keeps its friction angle and other values as they are. It still gets the
                ' KoNC and m fallbacks after the Select.
                Case SoilSoilType.Rock
            Case Else
                If P3.Soils(S).FR <= 0 Then
                    P3.Soils(S).FR = 30
                End If
            End Select
            If P3.Soils(S).KoNC <= 0 Then
                ' Ko at normal consolidation is derived as 1 - sin(FR). With FR = 30 degrees this
                ' gives 1 - 0.5 = 0.5.
                P3.Soils(S).KoNC = 1 - Math.Sin(P3.Soils(S).FR * Math.PI / 180)
            End If
            If P3.Soils(S).m <= 0 Then
                P3.Soils(S).m = 0.5
            End If
        Next
        'give borings without layers a default layer
        For B As Integer = 1 To P3.Borings.Count - 1
            ' Layer 0 acts as an unused placeholder, so an empty list gets two entries. The real
            ' layer 1 starts at the boring top Z and uses soil 1 with OCR 1.
            If P3.Borings(B).MyLayers.Count = 0 Then
                P3.Borings(B).MyLayers.Add(New SoilLayer)
                P3.Borings(B).MyLayers.Add(New SoilLayer)
                P3.Borings(B).MyLayers(1).LayerIndx = 1
                P3.Borings(B).MyLayers(1).EL = P3.Borings(B).Z
                P3.Borings(B).MyLayers(1).OCR = 1.0#
                P3.Borings(B).MyLayers(1).Ko = P3.Soils(1).KoNC
            ElseIf P3.Borings(B).MyLayers.Count = 1 Then
                P3.Borings(B).MyLayers.Add(New SoilLayer)
                P3.Borings(B).MyLayers(1).LayerIndx = 1
                P3.Borings(B).MyLayers(1).EL = P3.Borings(B).Z
                P3.Borings(B).MyLayers(1).OCR = 1.0#
                P3.Borings(B).MyLayers(1).Ko = P3.Soils(1).KoNC
            End If
            ' A layer with soil index 0 or less is pointed at soil 1. A layer whose Ko is missing
            ' takes the KoNC of its own soil, with OCR reset to 1.
            For L As Integer = 1 To P3.Borings(B).MyLayers.Count - 1
                If P3.Borings(B).MyLayers(L).LayerIndx <= 0 Then
                    P3.Borings(B).MyLayers(L).LayerIndx = 1
                    P3.Borings(B).MyLayers(L).OCR = 1.0#
                    P3.Borings(B).MyLayers(L).Ko = P3.Soils(1).KoNC
                End If
                If P3.Borings(B).MyLayers(L).Ko <= 0 Then
                    P3.Borings(B).MyLayers(L).OCR = 1.0#
                    P3.Borings(B).MyLayers(L).Ko = P3.Soils(P3.Borings(B).MyLayers(L).LayerIndx).KoNC
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' Brightens every soil color, from index 0, whose perceived brightness is below 0.3 by raising
    ''' its HSV value to 0.6. Hue is kept.
    ''' </summary>
    Private Sub LightenDarkSoilColors(ByRef P3 As Project3D_Deep)
        If P3 Is Nothing OrElse P3.Soils Is Nothing OrElse P3.Soils.Count = 0 Then Exit Sub

        Try
            Dim adjustedCount As Integer = 0
            Dim brightnessThreshold As Double = 0.3
            Dim targetBrightness As Double = 0.6

            For i As Integer = 0 To P3.Soils.Count - 1
                Dim currentSoil As Soil = P3.Soils(i)
                Dim originalColor As Color = currentSoil.Color
                ' Brown RGB(40,30,20) gives (11.96 + 17.61 + 2.28) / 255, about 0.125, so it is
                ' lightened.
                Dim brightness As Double = GetColorBrightness(originalColor)

                If brightness < brightnessThreshold Then
                    Dim newColor As Color = LightenColor(originalColor, targetBrightness)
                    currentSoil.Color = newColor
                    adjustedCount += 1

                    Console.WriteLine($"Lightened soil color from RGB({originalColor.R},{originalColor.G},{originalColor.B}) " &
                                    $"to RGB({newColor.R},{newColor.G},{newColor.B})")
                End If
            Next
        Catch ex As Exception
            MessageBox.Show($"Error lightening soil colors: {ex.Message}", "Color Adjustment Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Weighted luma of the RGB channels, scaled to 0 to 1. Green counts most and blue least.
    ''' </summary>
    Private Function GetColorBrightness(inputColor As Color) As Double
        Return (0.299 * inputColor.R + 0.587 * inputColor.G + 0.114 * inputColor.B) / 255.0
    End Function

#Region "Non-VB Native Code"
    ''' <summary>
    ''' Keeps hue and saturation and replaces the value with the target. In the Catch branch, it
    ''' scales the RGB channels instead.
    ''' </summary>
    Private Function LightenColor(originalColor As Color, targetBrightness As Double) As Color
        Try
            Dim h, s, v As Single
            ColorToHSV(originalColor, h, s, v)

            Dim newV As Single = CSng(targetBrightness)
            Dim newS As Single = s

            ' Very dark colors have their saturation capped at 0.7 so that the lifted color does
            ' not come out overly vivid.
            If v < 0.2 Then newS = Min(s, 0.7F)

            ' HSVToColor always returns alpha 255, so this path drops any transparency. The
            ' fallback below keeps the original alpha.
            Return HSVToColor(h, newS, newV)
        Catch
            ' The multiplier is capped at 3, and brightness is floored at 0.01 to avoid dividing
            ' by zero. Brightness 0.125 with target 0.6 gives 4.8, which is capped to 3, so
            ' RGB(40,30,20) becomes RGB(120,90,60).
            Dim brightnessMultiplier As Double = targetBrightness / Max(GetColorBrightness(originalColor), 0.01)
            brightnessMultiplier = Min(brightnessMultiplier, 3.0)

            Dim r As Integer = Min(255, CInt(originalColor.R * brightnessMultiplier))
            Dim g As Integer = Min(255, CInt(originalColor.G * brightnessMultiplier))
            Dim b As Integer = Min(255, CInt(originalColor.B * brightnessMultiplier))

            Return Color.FromArgb(originalColor.A, r, g, b)
        End Try
    End Function

    ''' <summary>
    ''' Converts RGB to hue in degrees from 0 up to 360, and saturation and value in 0 to 1. Black
    ''' gives saturation 0, and grays give hue 0.
    ''' </summary>
    Private Sub ColorToHSV(inputColor As Color, ByRef hue As Single, ByRef saturation As Single, ByRef value As Single)
        Dim r As Single = inputColor.R / 255.0F
        Dim g As Single = inputColor.G / 255.0F
        Dim b As Single = inputColor.B / 255.0F

        Dim max As Single = Math.Max(r, Math.Max(g, b))
        Dim min As Single = Math.Min(r, Math.Min(g, b))
        Dim delta As Single = max - min

        value = max

        If max = 0 Then
            saturation = 0
        Else
            saturation = delta / max
        End If

        If delta = 0 Then
            hue = 0
        ElseIf max = r Then
            ' VB Mod keeps the sign of the dividend, so this can be negative. For r=1, g=0, b=0.5
            ' it gives -0.5, which becomes -30 degrees and then 330 below.
            hue = ((g - b) / delta) Mod 6
        ElseIf max = g Then
            hue = ((b - r) / delta) + 2
        Else
            hue = ((r - g) / delta) + 4
        End If

        hue = hue * 60
        If hue < 0 Then hue += 360
    End Sub

    ''' <summary>
    ''' Picks the 60-degree hue sector to place the chroma c and the intermediate x, then adds m to
    ''' each channel. Hue 120 with saturation 1 and value 0.6 gives c=0.6, x=0 and m=0, so the
    ''' result is RGB(0,153,0).
    ''' </summary>
    Private Function HSVToColor(hue As Single, saturation As Single, value As Single) As Color
        Dim c As Single = value * saturation
        Dim x As Single = c * (1 - Math.Abs(((hue / 60) Mod 2) - 1))
        Dim m As Single = value - c

        Dim r As Single, g As Single, b As Single

        If hue >= 0 AndAlso hue < 60 Then
            r = c : g = x : b = 0
        ElseIf hue >= 60 AndAlso hue < 120 Then
            r = x : g = c : b = 0
        ElseIf hue >= 120 AndAlso hue < 180 Then
            r = 0 : g = c : b = x
        ElseIf hue >= 180 AndAlso hue < 240 Then
            r = 0 : g = x : b = c
        ElseIf hue >= 240 AndAlso hue < 300 Then
            r = x : g = 0 : b = c
        Else
            r = c : g = 0 : b = x
        End If

        Dim iR As Integer = CInt((r + m) * 255)
        Dim iG As Integer = CInt((g + m) * 255)
        Dim iB As Integer = CInt((b + m) * 255)
        Return Color.FromArgb(255, iR, iG, iB)
    End Function
#End Region

    ''' <summary>
    ''' Converts the water depth, then builds soils before borings, because
    ''' CreateSoilsFromFHWADataFixed resets the soil list that the boring step then uses. Failures
    ''' are rethrown with the original exception kept as the inner exception.
    ''' </summary>
    Public Sub ImportBoringDataFromFHWAEnhanced(projectData As FHWAProjectData, ByRef P3 As Project3D_Deep)
        If projectData Is Nothing Then Exit Sub

        Try
            ' 3.0 is used when the project has no water level or the conversion returns no value.
            Dim gwtDepth As Double = 3.0
            If projectData.ProjectInfo.GroundWaterLevel.HasValue Then
                Dim convertedGwt = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(projectData.ProjectInfo.GroundWaterLevel, "tbl_Project", "dbl_DepthToWaterStatic")
                If convertedGwt.HasValue Then
                    gwtDepth = convertedGwt.Value
                End If
            End If

            CreateSoilsFromFHWADataFixed(projectData, P3, gwtDepth)
            CreateBoringsFromFHWADataFixed(projectData, P3, gwtDepth)
            Soil.SimplifyLongSoilNames(P3.Soils)
        Catch ex As Exception
            Throw New Exception($"Error importing FHWA boring data: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates one soil per distinct key built from the USCS code and description. The first layer
    ''' seen for each key supplies the values, and later layers with the same key are ignored.
    ''' </summary>
    Private Sub CreateSoilsFromFHWADataFixed(projectData As FHWAProjectData, ByRef P3 As Project3D_Deep, gwtDepth As Double)
        Soil.ResizeList(P3.Soils, 0)
        Dim uniqueSoils As New Dictionary(Of String, FHWASoilLayer)

        For Each layer As FHWASoilLayer In projectData.SoilLayers
            Try
                Dim soilKey As String = CreateSoilKey(layer.USCSCode, layer.SoilDescription)
                If Not uniqueSoils.ContainsKey(soilKey) Then
                    uniqueSoils(soilKey) = layer
                End If
            Catch ex As Exception
                Console.WriteLine($"Error creating soilkey from layer: {ex.Message}")
            End Try
        Next

        ' A layer that fails to convert is logged and skipped, so the other soils are still
        ' created.
        For Each kvp As KeyValuePair(Of String, FHWASoilLayer) In uniqueSoils
            Try
                Dim newSoil As Soil = CreateSoilFromFHWALayerFixed(kvp.Value, projectData, gwtDepth, P3)
                If newSoil IsNot Nothing Then
                    newSoil.Pref = 100
                    newSoil.UseInVariation = True
                    P3.Soils.Add(newSoil)
                End If
            Catch ex As Exception
                Console.WriteLine($"Error creating soil from FHWA layer: {ex.Message}")
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds a soil from one FHWA layer. The description classifier is used first and the USCS
    ''' mapping only when the classifier gives nothing, after which FHWA values, derived properties
    ''' and the color are applied. Any exception returns CreateDefaultSoil instead of propagating.
    ''' </summary>
    Private Function CreateSoilFromFHWALayerFixed(fhwaSoil As FHWASoilLayer, projectData As FHWAProjectData, gwtDepth As Double, ByRef P3 As Project3D_Deep) As Soil
        Dim newSoil As New Soil(False)
        Dim classifiedSoil As Soil = Nothing

        Try
            newSoil.Name = CreateSoilKey(fhwaSoil.USCSCode, fhwaSoil.SoilDescription)
            newSoil.Description = fhwaSoil.SoilDescription
            If newSoil.Description IsNot Nothing AndAlso newSoil.Description.StartsWith("Stiff gray clay with organic matter") Then
                newSoil.Name = newSoil.Name
            End If

            Dim usedClassifier As Boolean = False
            If Not String.IsNullOrEmpty(fhwaSoil.SoilDescription) Then
                Try
                    ' The classifier is evaluated at half the layer bottom depth, or at 5.0 when
                    ' the depth is not positive or the conversion fails. A bottom at 12 gives 6.
                    Dim midDepth As Double = 5.0
                    If fhwaSoil.DepthToBottom > 0 Then
                        Dim convertedDepth = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(fhwaSoil.DepthToBottom, "tbl_DeepFoundationSoilLayer", "dbl_KeyDepthToBottom")
                        If convertedDepth.HasValue Then
                            midDepth = convertedDepth.Value / 2
                        End If
                    End If

                    ' -1 is passed when no primary description code is stored.
                    Dim primaryType As Integer = -1
                    If fhwaSoil.PrimarySoilDescriptionCode IsNot Nothing AndAlso fhwaSoil.PrimarySoilDescriptionCode <> "" Then
                        primaryType = Soil.ConvertPrimaryDescriptionToSoilType(Soil.GetSoilDescriptionPrimaryFromCode(fhwaSoil.PrimarySoilDescriptionCode))
                    End If

                    classifiedSoil = SoilDescriptionClassifier.CreateSoilFromDatasetDescription(fhwaSoil.SoilDescription, midDepth, gwtDepth, primaryType)
                    If classifiedSoil IsNot Nothing Then
                        newSoil.SoilType = classifiedSoil.SoilType
                        newSoil.ASTMcode = classifiedSoil.ASTMcode
                        newSoil.FR = classifiedSoil.FR
                        newSoil.c = classifiedSoil.c
                        newSoil.Su = classifiedSoil.Su
                        newSoil.gt = classifiedSoil.gt
                        newSoil.gd = classifiedSoil.gd
                        newSoil.E = classifiedSoil.E
                        newSoil.PYmodel = classifiedSoil.PYmodel
                        newSoil.IsUndrained = classifiedSoil.IsUndrained
                        newSoil.IsDrained = classifiedSoil.IsDrained
                        newSoil.m = classifiedSoil.m
                        newSoil.FRpeak = classifiedSoil.FRpeak
                        newSoil.FRcv = classifiedSoil.FRcv
                        newSoil.nOCR = classifiedSoil.nOCR
                        newSoil.kReese = classifiedSoil.kReese
                        newSoil.e50 = classifiedSoil.e50
                        newSoil.OCR = classifiedSoil.OCR
                        newSoil.KoNC = classifiedSoil.KoNC
                        usedClassifier = True
                        Console.WriteLine($"Used description classifier for soil: {newSoil.Name} -> Type: {newSoil.SoilType}")
                    End If
                Catch ex As Exception
                    Console.WriteLine($"Error using description classifier: {ex.Message}")
                End Try
            End If

            If Not usedClassifier Then
                MapUSCSCodeToSoilType(newSoil, fhwaSoil.USCSCode, "")
                Console.WriteLine($"Used USCS mapping for soil: {newSoil.Name} -> Type: {newSoil.SoilType}")
            End If

            ' FHWA values applied here can overwrite the values copied from the classifier.
            ApplyFHWAPropertiesToSoilFixed(newSoil, fhwaSoil, P3)

            ' For cohesive soils the classifier's Su comes back when it is more than twice the
            ' value left after the FHWA step. Classifier Su 80 against FHWA Su 30 gives 80 > 60,
            ' so 80 is kept.
            If classifiedSoil IsNot Nothing AndAlso classifiedSoil.SoilType = SoilSoilType.Cohesive AndAlso classifiedSoil.Su > 2 * newSoil.Su Then
                newSoil.Su = classifiedSoil.Su
            End If

            ' The remaining steps run in this order, and the color is chosen last, from the final
            ' soil type.
            CalculateStressDependentPropertiesFixed(newSoil, fhwaSoil, gwtDepth)
            SetAnalysisParameters(newSoil)
            ApplySPTCPTCorrelations(newSoil, projectData)
            EnsureValidUnitWeight(newSoil)
            newSoil.Color = GetSoilTypeColor(newSoil.SoilType)
            Return newSoil
        Catch ex As Exception
            Console.WriteLine($"Error creating soil {newSoil.Name}: {ex.Message}")
            Return CreateDefaultSoil(P3)
        End Try
    End Function
#End Region


End Module
