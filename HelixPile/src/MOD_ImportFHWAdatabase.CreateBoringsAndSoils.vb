' Builds the project's borings and soil list from FHWA exploration layer records.
' CreateBoringsFromFHWADataFixed groups the layers by exploration name and positions each boring
' from its matching exploration record, falling back to the project reference elevation. It then
' turns each layer into a soil layer whose elevation is the boring top minus the converted bottom
' depth. Soils are shared across borings through a text key, and a soil is built only when that
' key is not already in P3.Soils. A new soil is classified from its description or its USCS and
' FHWA codes, then gets stresses, analysis parameters, correlations, unit weights and a color, in
' that order.
Imports System.Data.OleDb
Imports HelixPile.MODsoils
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_BoringClass

Partial Module MOD_ImportFHWAdatabase

    ' ===== Create borings from the FHWA exploration layers =====
    Public Sub CreateBoringsFromFHWADataFixed(projectData As FHWAProjectData, ByRef P3 As Project3D_Deep, gwtDepth As Double)
        ' Index 0 of P3.Borings holds a placeholder boring, so every loop over real borings here
        ' starts at 1.
        P3.Borings.Clear()
        P3.Borings.Add(New Boring(False, False))

        ' One boring is built per distinct ExplorationName, and each group holds all the soil
        ' layers for that exploration.
        Dim exploration_groups = projectData.ExplorationSoilLayers.GroupBy(Function(esl) esl.ExplorationName)
        ' Stays 0.0 when the project has no reference elevation or the converter returns nothing
        ' for it.
        Dim projectGroundLevel As Double = 0.0
        If projectData.ProjectInfo.ReferenceElevation IsNot Nothing Then
            Dim convertedRefElev = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(projectData.ProjectInfo.ReferenceElevation, "tbl_Project", "dbl_GroundElevation")
            If convertedRefElev IsNot Nothing Then
                projectGroundLevel = convertedRefElev.Value
            End If
        End If
        For Each exploration_group In exploration_groups
            Try
                ' Matches on BoringName, and FirstOrDefault takes the first record if names
                ' repeat; with no match the boring gets placeholder coordinates.
                Dim matchingBoring = projectData.Borings.FirstOrDefault(Function(b) b.BoringName = exploration_group.Key)
                Dim newBoring = New Boring(False, False)
                newBoring.Name = exploration_group.Key
                ' Index 1 is dropped if present, so index 0 stays as the surface entry and the
                ' soil layers appended below start at index 1.
                If newBoring.MyLayers.Count > 1 Then newBoring.MyLayers.RemoveAt(1)
                If matchingBoring IsNot Nothing Then
                    If matchingBoring.Easting IsNot Nothing And matchingBoring.Northing IsNot Nothing Then
                        Dim convertedEasting = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(matchingBoring.Easting, "tbl_Exploration", "dbl_Easting")
                        Dim convertedNorthing = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(matchingBoring.Northing, "tbl_Exploration", "dbl_Northing")
                        If convertedEasting IsNot Nothing Then newBoring.X = convertedEasting.Value
                        If convertedNorthing IsNot Nothing Then newBoring.Y = convertedNorthing.Value
                    End If
                    If matchingBoring.GroundElevation IsNot Nothing Then
                        Dim convertedElevation = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(matchingBoring.GroundElevation, "tbl_Exploration", "dbl_GroundElevation")
                        If convertedElevation IsNot Nothing Then
                            newBoring.Z = convertedElevation.Value
                            Console.WriteLine($"Converted exploration ground elevation: {matchingBoring.GroundElevation} -> {convertedElevation.Value} m")
                        Else
                            ' An elevation that is missing or that the converter cannot handle
                            ' falls back to the project ground level.
                            newBoring.Z = projectGroundLevel
                        End If
                    Else
                        newBoring.Z = projectGroundLevel
                    End If
                Else
                    ' Spaces unmatched borings 10 apart along X using the current list size. With
                    ' the placeholder and two borings already added, Count is 3, so X is 30.
                    newBoring.X = P3.Borings.Count * 10
                    newBoring.Y = 0
                    newBoring.Z = projectGroundLevel
                End If
                ' Ascending bottom depth puts the shallowest layer first, so the elevations
                ' appended below come out in decreasing order.
                Dim sortedLayers = exploration_group.OrderBy(Function(esl) esl.DepthToBottom).ToList()
                For Each esl In sortedLayers
                    Dim soilKey = CreateSoilKeyFromExplorationLayer(esl)
                    ' A negative index means no soil with this key exists yet. Explorations with
                    ' equal keys therefore share one soil entry.
                    Dim soilIndx = MODsoils.Soil.returnIndexFromName(P3.Soils, soilKey, esl.LayerDescription)
                    If soilIndx < 0 Then
                        Dim newSoil = CreateSoilFromExplorationLayerFixed(esl, projectData, gwtDepth, P3)
                        ' In a single-line If, both statements after Then are conditional, so
                        ' soilIndx changes only when a soil was actually added.
                        If newSoil IsNot Nothing Then P3.Soils.Add(newSoil) : soilIndx = P3.Soils.Count - 1
                    End If
                    If soilIndx >= 0 Then
                        Dim layer = New SoilLayer
                        Dim convertedDepth = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(esl.DepthToBottom, "tbl_ExplorationSoilLayerBoring", "dbl_KeyDepthToBottom")
                        If convertedDepth IsNot Nothing Then
                            ' Elevation is the boring top minus the depth. For a Z of 100 and a
                            ' converted depth of 3.5 m, EL is 96.5.
                            layer.EL = newBoring.Z - convertedDepth.Value
                            Console.WriteLine($"Converted layer depth: {esl.DepthToBottom} -> {convertedDepth.Value} m")
                        Else
                            ' When the table-based conversion gives nothing, the value is tried as
                            ' millimetres through AutoConvertFHWAField. If that also fails, it is
                            ' divided by 1000, so 3500 becomes 3.5 m below Z.
                            Dim autoConvertedDepth = FHWAUnitConverter.AutoConvertFHWAField(esl.DepthToBottom, "DepthToBottom", "mm")
                            If autoConvertedDepth IsNot Nothing Then
                                layer.EL = newBoring.Z - autoConvertedDepth.Value
                                Console.WriteLine($"Auto-converted layer depth: {esl.DepthToBottom} mm -> {autoConvertedDepth.Value} m")
                            Else
                                ' Final fallback - manual conversion
                                layer.EL = newBoring.Z - (esl.DepthToBottom / 1000)
                                Console.WriteLine($"Manual conversion layer depth: {esl.DepthToBottom} mm -> {esl.DepthToBottom / 1000} m")
                            End If
                        End If

                        layer.LayerIndx = soilIndx
                        ' An interpreted OCR is used only when it is positive, and it is raised to
                        ' at least 1. Otherwise the soil's own OCR, also floored at 1, is used.
                        If esl.OCRInterpreted IsNot Nothing AndAlso esl.OCRInterpreted.Value > 0 Then
                            layer.OCR = Math.Max(1, esl.OCRInterpreted.Value)
                        Else
                            layer.OCR = Math.Max(1, P3.Soils(soilIndx).OCR)
                            ' Resets the shared soil's KoNC to 1 − sin of its FR converted by RAD.
                            ' For an FR of 30 this gives 0.5. The change affects every boring that
                            ' uses this soil.
                            P3.Soils(soilIndx).KoNC = 1 - Math.Sin(RAD(P3.Soils(soilIndx).FR))
                        End If

                        If esl.KoInterpreted IsNot Nothing AndAlso esl.KoInterpreted.Value > 0 Then
                            layer.Ko = esl.KoInterpreted.Value
                        Else
                            ' Without a positive interpreted Ko, Ko_nOCR derives it from the soil
                            ' and the OCR just chosen for this layer.
                            layer.Ko = Ko_nOCR(P3.Soils(soilIndx), layer.OCR)
                            P3.Soils(soilIndx).KoNC = 1 - Math.Sin(RAD(P3.Soils(soilIndx).FR))
                        End If
                        ' Rounding to 2 decimals happens before the elevation shift below.
                        layer.EL = Math.Round(layer.EL, 2)
                        newBoring.MyLayers.Add(layer)
                    End If
                Next
                If newBoring.MyLayers.Count > 1 Then
                    ' Shifts all soil layers by one offset so the shallowest layer's bottom lands
                    ' on the project ground level and the spacing between layers is kept. With a
                    ' ground level of 100 and layer 1 at 96.5, every layer moves up by 3.5, so
                    ' layer 1 goes to 100 and a layer at 92 goes to 95.5.
                    Dim el_dif = projectGroundLevel - newBoring.MyLayers(1).EL
                    newBoring.ReturnBottomElevation(projectGroundLevel)
                    For i = 1 To newBoring.MyLayers.Count - 1
                        newBoring.MyLayers(i).EL += el_dif
                    Next
                    ' The surface entry takes the boring's own top elevation, which is not
                    ' shifted.
                    newBoring.MyLayers(0).EL = newBoring.Z
                    ' Borings that produced no soil layers are not added.
                    P3.Borings.Add(newBoring)
                End If

            Catch ex As Exception
                ' A failure skips only this exploration, and the remaining groups are still
                ' processed.
                Console.WriteLine($"Error creating boring for exploration {exploration_group.Key}: {ex.Message}")
            End Try
        Next

        ' Explode layers
        For i = 1 To P3.Borings.Count - 1
            ' Only borings with the surface entry plus at least two soil layers are exploded, and
            ' the placeholder at index 0 is skipped.
            If P3.Borings(i).MyLayers.Count > 2 Then P3.Borings(i).ExplodeBoringLayers(P3.Soils)
        Next
    End Sub

    ' ===== Create soil key from exploration layer =====
    Private Function CreateSoilKeyFromExplorationLayer(explorationLayer As FHWAExplorationSoilLayer) As String
        ' Builds the text key used both as the soil name and for finding an existing soil in
        ' P3.Soils.
        Dim soilKey As String = ""

        ' Try USCS code first
        If Not String.IsNullOrEmpty(explorationLayer.USCSCode) Then
            ' A USCS code wins over the ASTM code, and only one of the two ends up in the key.
            soilKey = explorationLayer.USCSCode.Trim()
        ElseIf Not String.IsNullOrEmpty(explorationLayer.ASTMCode) Then
            soilKey = explorationLayer.ASTMCode.Trim()
        End If

        ' Add description if available
        If Not String.IsNullOrEmpty(explorationLayer.LayerDescription) Then
            If Not String.IsNullOrEmpty(soilKey) Then soilKey += "_"
            Dim cleanDesc = explorationLayer.LayerDescription.Trim().Replace(" ", "_")
            ' Spaces become underscores and the description is cut to 20 characters. A USCS code
            ' of " CL " with "Stiff gray clay with organic matter" gives
            ' "CL_Stiff_gray_clay_with". Descriptions that agree in their first 20 characters
            ' therefore give the same key.
            soilKey += cleanDesc.Substring(0, Math.Min(20, cleanDesc.Length))
        End If

        ' Fallback if everything is empty
        If String.IsNullOrEmpty(soilKey) Then
            soilKey = "UNKNOWN"
        End If

        ' The key is never empty, because "UNKNOWN" is used when there is no code and no
        ' description.
        Return soilKey
    End Function

    ' ===== Create soil from exploration layer =====
    Private Function CreateSoilFromExplorationLayerFixed(explorationLayer As FHWAExplorationSoilLayer, projectData As FHWAProjectData, gwtDepth As Double, ByRef P3 As Project3D_Deep) As Soil
        Dim s As New MODsoils.Soil(False)
        Dim descriptionSoil As Soil = Nothing

        Try

            ' The name uses the same key as the lookup in CreateBoringsFromFHWADataFixed, so this
            ' soil is found again for later layers with equal data.
            s.Name = CreateSoilKeyFromExplorationLayer(explorationLayer)
            s.Description = explorationLayer.LayerDescription
            If s.Description IsNot Nothing AndAlso s.Description.StartsWith("Stiff gray clay with organic matter") Then
                s.Name = s.Name
            End If
            Dim usedDescriptionClassifier As Boolean = False
            If Not String.IsNullOrEmpty(explorationLayer.LayerDescription) Then
                Try
                    ' The description classifier gets the mid-depth of the layer, or 5 when the
                    ' depth is not positive or cannot be converted. A converted bottom of 8 m
                    ' gives 4.
                    Dim estimatedDepth As Double = 5.0
                    If explorationLayer.DepthToBottom > 0 Then
                        Dim convertedDepth = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(explorationLayer.DepthToBottom, "tbl_ExplorationSoilLayerBoring", "dbl_KeyDepthToBottom")
                        If convertedDepth IsNot Nothing Then
                            estimatedDepth = convertedDepth.Value / 2
                        End If
                    End If

                    ' Passed as -1 when there is no primary description code.
                    Dim primary As Integer = -1
                    If explorationLayer.PrimarySoilDescriptionCode IsNot Nothing AndAlso explorationLayer.PrimarySoilDescriptionCode <> "" Then
                        primary = Soil.ConvertPrimaryDescriptionToSoilType(Soil.GetSoilDescriptionPrimaryFromCode(explorationLayer.PrimarySoilDescriptionCode))
                    End If
                    descriptionSoil = SoilDescriptionClassifier.CreateSoilFromDatasetDescription(explorationLayer.LayerDescription, estimatedDepth, gwtDepth, primary)

                    ' On success, the classifier's properties are copied field by field onto the
                    ' new soil.
                    If descriptionSoil IsNot Nothing Then
                        s.SoilType = descriptionSoil.SoilType
                        s.ASTMcode = descriptionSoil.ASTMcode
                        s.FR = descriptionSoil.FR
                        s.c = descriptionSoil.c
                        s.Su = descriptionSoil.Su
                        s.gt = descriptionSoil.gt
                        s.gd = descriptionSoil.gd
                        s.E = descriptionSoil.E
                        s.PYmodel = descriptionSoil.PYmodel
                        s.IsUndrained = descriptionSoil.IsUndrained
                        s.IsDrained = descriptionSoil.IsDrained
                        s.m = descriptionSoil.m
                        ' Pref is always set to 100 rather than copied.
                        s.Pref = 100
                        s.FRpeak = descriptionSoil.FRpeak
                        s.FRcv = descriptionSoil.FRcv
                        s.nOCR = descriptionSoil.nOCR
                        s.kReese = descriptionSoil.kReese
                        s.e50 = descriptionSoil.e50
                        s.OCR = descriptionSoil.OCR
                        s.KoNC = descriptionSoil.KoNC
                        ' Marks the classifier path as taken, so the code mapping below is
                        ' skipped.
                        usedDescriptionClassifier = True

                        Console.WriteLine($"Used description classifier for exploration soil: {s.Name} -> Type: {s.SoilType}")
                    End If
                Catch ex As Exception
                    Console.WriteLine($"Error using description classifier: {ex.Message}")
                End Try
            End If

            ' Code mapping runs when there is no description, when the classifier returned
            ' nothing, or when it threw.
            If Not usedDescriptionClassifier Then
                MapUSCSCodeToSoilType(s, explorationLayer.USCSCode,
                         explorationLayer.PrimarySoilDescriptionCode)
                Console.WriteLine($"Used code mapping for exploration soil: {s.Name} -> Type: {s.SoilType}")
            End If
            ' Runs after either path, so whatever it writes to s overrides the values from the
            ' classifier or the code mapping.
            ApplyExplorationPropertiesToSoilFixed(s, explorationLayer, P3)
            If s.Name.ToLower.StartsWith("oh_stiff_gray_with") Then
                s.Name = s.Name
            End If
            ' For clays, the classifier's Su is restored when it is more than twice the value left
            ' after the exploration properties. A classifier Su of 60 against a current Su of 25
            ' gives 60 > 50, so Su becomes 60.
            If descriptionSoil IsNot Nothing Then
                If descriptionSoil.SoilType = clays Then
                    If descriptionSoil.Su > 2 * s.Su Then s.Su = descriptionSoil.Su
                End If
            End If

            ' The remaining steps run in a fixed order: stresses, analysis parameters, SPT/CPT
            ' correlations, unit weight defaults, then the color for the final SoilType.
            CalculateStressDependentPropertiesFromExplorationFixed(s, explorationLayer, gwtDepth)
            SetAnalysisParameters(s)
            ApplySPTCPTCorrelations(s, projectData)
            EnsureValidUnitWeight(s)
            s.Color = GetSoilTypeColor(s.SoilType)

            Return s

        Catch ex As Exception
            Console.WriteLine($"Error creating soil {s.Name}: {ex.Message}")
            ' Any exception still yields a soil from CreateDefaultSoil(P3) rather than Nothing.
            Return CreateDefaultSoil(P3)
        End Try
    End Function

    ' ===== Create soil key with bounds checking =====
    Private Function CreateSoilKey(uscsCode As String, description As String) As String
        ' Builds a key from a USCS code and a description only, without the ASTM fallback.
        Dim soilKey As String = ""

        If Not String.IsNullOrEmpty(uscsCode) Then
            soilKey = uscsCode.Trim()
        End If

        If Not String.IsNullOrEmpty(description) Then
            If Not String.IsNullOrEmpty(soilKey) Then soilKey += "_"
            Dim cleanDesc = description.Trim()
            ' Truncating before replacing gives the same text as replacing first, because swapping
            ' spaces for underscores keeps the length.
            soilKey += cleanDesc.Substring(0, Math.Min(20, cleanDesc.Length)).Replace(" ", "_")
        End If

        If String.IsNullOrEmpty(soilKey) Then
            soilKey = "UNKNOWN"
        End If

        Return soilKey
    End Function

    ' ===== Calculate stress-dependent properties =====
    Public Sub CalculateStressDependentPropertiesFromExplorationFixed(ByRef soil As Soil,
                                                                     explorationLayer As FHWAExplorationSoilLayer,
                                                                     gwtDepth As Double)
        ' Calculate representative depth for this layer
        Dim representativeDepth As Double = 5.0 ' Default

        ' The representative depth is half the layer's bottom depth. Depths that are zero or
        ' negative keep the default of 5.
        If explorationLayer.DepthToBottom > 0 Then
            Dim convertedDepth = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(explorationLayer.DepthToBottom, "tbl_ExplorationSoilLayerBoring", "dbl_KeyDepthToBottom")
            If convertedDepth IsNot Nothing Then
                representativeDepth = convertedDepth.Value / 2
                Console.WriteLine($"Converted exploration depth: {explorationLayer.DepthToBottom} -> {convertedDepth.Value} m")
            Else
                ' Manual conversion for exploration data (mm to m)
                representativeDepth = explorationLayer.DepthToBottom / 1000.0 / 2.0
                ' Unlike the classifier's depth estimate, a failed conversion here falls back to
                ' treating the value as millimetres.
                Console.WriteLine($"Manual conversion exploration depth: {explorationLayer.DepthToBottom} mm -> {representativeDepth * 2} m")
            End If
        End If

        ' Total overburden pressure
        Dim SVtot As Double = soil.gt * representativeDepth

        ' Effective stress (subtracting GWT pressure)
        Dim SVeff As Double = SVtot - 10 * Math.Max(0, representativeDepth - gwtDepth)

        ' Set stress properties
        soil.SVtot = SVtot
        ' Only the depth below the water table is counted, using 10 per metre. With a gt of 19, a
        ' 6 m bottom (mid-depth 3) and a water table at 1, SVtot is 57 and SVeff is 57 − 20 = 37.
        soil.SVeff = SVeff
    End Sub

    ''' <summary>
    ''' Maps the FHWA primary description code or the USCS code to soil type and ASTM code
    ''' </summary>
    Private Sub MapUSCSCodeToSoilType(ByRef targetSoil As Soil, uscsCode As String, Optional primaryDescCode As String = "")
        ' First: try the FHWA primary description code
        If Not String.IsNullOrEmpty(primaryDescCode) Then
            ' The primary description code is tried before the USCS code.
            Dim fhwaDescription = MODsoils.Soil.GetSoilDescriptionPrimaryFromCode(primaryDescCode.Trim())
            Dim fhwaSoilType = Soil.ConvertPrimaryDescriptionToSoilType(fhwaDescription)

            ' A negative soil type means the primary code was not recognised, so control falls
            ' through to the USCS mapping.
            If fhwaSoilType >= 0 Then
                ' FHWA lookup succeeded
                targetSoil.SoilType = fhwaSoilType

                ' Set ASTM code from the USCS code
                If Not String.IsNullOrEmpty(uscsCode) Then
                    MapUSCSToASTMCode(targetSoil, uscsCode.Trim().ToUpper())
                End If

                Console.WriteLine($"Mapped soil using FHWA primary code '{primaryDescCode}' to soil type {fhwaSoilType}")
                Exit Sub
            End If
        End If
        ' With neither usable code, the soil becomes clays with ASTMcode 0.
        If String.IsNullOrEmpty(uscsCode) Then
            targetSoil.SoilType = clays ' Default to clay if no code is provided
            targetSoil.ASTMcode = 0 ' Undefined (default)
            Exit Sub
        End If

        ' Normalize the USCS code by trimming whitespace and converting to uppercase
        Dim normalizedCode As String = uscsCode.Trim().ToUpper()

        ' Now map the normalized USCS code
        MapUSCSToASTMCode(targetSoil, normalizedCode)
    End Sub
    ''' <summary>
    ''' Matches the code exactly, so callers trim and uppercase it first. Each recognised code sets
    ''' both ASTMcode and SoilType, except ROCK, which changes only SoilType.
    ''' </summary>
    Private Sub MapUSCSToASTMCode(ByRef targetSoil As Soil, code As String)
        ' Select the case based on the USCS code
        Select Case code
            Case "CH"
                targetSoil.ASTMcode = 1
                targetSoil.SoilType = clays
            Case "CL"
                targetSoil.ASTMcode = 8
                targetSoil.SoilType = clays
            Case "MH"
                targetSoil.ASTMcode = 31
                targetSoil.SoilType = 2
            Case "ML"
                targetSoil.ASTMcode = 38
                targetSoil.SoilType = 2
            Case "SW"
                targetSoil.ASTMcode = 61
                targetSoil.SoilType = coarse
            Case "SP"
                targetSoil.ASTMcode = 55
                targetSoil.SoilType = coarse
            Case "SM"
                targetSoil.ASTMcode = 53
                targetSoil.SoilType = coarse
            Case "SC"
                targetSoil.ASTMcode = 51
                targetSoil.SoilType = coarse
            Case "GW"
                targetSoil.ASTMcode = 25
                targetSoil.SoilType = 3
            Case "GP"
                targetSoil.ASTMcode = 19
                targetSoil.SoilType = 3
            Case "GM"
                targetSoil.ASTMcode = 17
                targetSoil.SoilType = 3
            Case "GC"
                targetSoil.ASTMcode = 15
                targetSoil.SoilType = 3
            ' OL, OH, OL/OH and PT all map to ASTMcode 45 with SoilType 2.
            Case "OL", "OH", "OL/OH"
                targetSoil.ASTMcode = 45
                targetSoil.SoilType = 2
            Case "PT"
                targetSoil.ASTMcode = 45
                targetSoil.SoilType = 2
            Case "ROCK"
                targetSoil.SoilType = HardRock
            Case Else
                ' Try to extract the first part of a hyphenated code (e.g., "CH-CL" -> "CH")
                If code.Contains("-") Then
                    ' Hyphenated codes recurse on their first part, so "CH-CL" resolves as "CH" to
                    ' ASTMcode 1 and clays. Slash-joined codes other than OL/OH are not split and
                    ' reach the default.
                    Dim firstCodePart As String = code.Split("-"c)(0)
                    MapUSCSToASTMCode(targetSoil, firstCodePart)
                Else
                    ' Default for unknown codes
                    targetSoil.SoilType = clays
                    targetSoil.ASTMcode = 0  ' Undefined
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Fills gt and gd only when gt is zero or negative, with values chosen per SoilType. It also
    ''' repairs gd when gd alone is missing.
    ''' </summary>
    Private Sub EnsureValidUnitWeight(ByRef targetSoil As Soil)
        ' Set default unit weights based on soil type if no unit weight was provided
        If targetSoil.gt <= 0 Then
            Select Case targetSoil.SoilType
                Case clays
                    targetSoil.gt = 19.0 ' Default clay unit weight
                    targetSoil.gd = 17.0
                Case coarse
                    targetSoil.gt = 18.0 ' Default sand unit weight
                    targetSoil.gd = 16.0
                Case 2
                    targetSoil.gt = 17.0 ' Default silt unit weight
                    targetSoil.gd = 15.0
                Case 3
                    targetSoil.gt = 20.0
                    targetSoil.gd = 18.0
                Case HardRock
                    targetSoil.gt = 24.0 ' Default hard rock unit weight
                    targetSoil.gd = 24.0
                Case 4
                    targetSoil.gt = 16.0
                    targetSoil.gd = 14.0
                Case Else
                    targetSoil.gt = 18.0 ' General default
                    targetSoil.gd = 16.0
            End Select

            Console.WriteLine($"Set default unit weights for soil {targetSoil.Name}: gt={targetSoil.gt} kN/m³, gd={targetSoil.gd} kN/m³")
        End If

        ' Ensure dry unit weight is reasonable
        If targetSoil.gd <= 0 AndAlso targetSoil.gt > 0 Then
            ' The dry value is taken as 2 below gt, so a gt of 19 with a gd of 0 gives a gd of 17.
            targetSoil.gd = targetSoil.gt - 2.0
        End If
    End Sub

    ' Apply FHWA properties without complex unit conversion
    Private Sub ApplyFHWAPropertiesToSoilFixed(ByRef s As Soil, fhwaSoil As FHWASoilLayer, ByRef P3 As Project3D_Deep)
        ' Unit weight - convert from FHWA field if available
        If fhwaSoil.UnitWeight IsNot Nothing Then
            ' Unit weight is taken only when the conversion gives a positive value, and gd is
            ' again set 2 below it.
            Dim convertedUnitWeight = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(fhwaSoil.UnitWeight, "tbl_DeepFoundationSoilLayer", "dbl_UnitWeightInterpreted")
            If convertedUnitWeight IsNot Nothing AndAlso convertedUnitWeight.Value > 0 Then
                s.gt = convertedUnitWeight.Value
                s.gd = convertedUnitWeight.Value - 2.0
                Console.WriteLine($"Converted unit weight: {fhwaSoil.UnitWeight} -> {convertedUnitWeight.Value} kN/m³")
            End If
        End If

        ' Friction angle (already in degrees from FHWA)
        If fhwaSoil.FrictionAngle IsNot Nothing Then
            ' One friction angle fills FR, FRpeak and FRcv alike.
            s.FR = fhwaSoil.FrictionAngle.Value
            s.FRpeak = s.FR
            s.FRcv = s.FR
        End If

        ' Cohesion - convert from FHWA field formula
        If fhwaSoil.Cohesion IsNot Nothing Then
            ' Cohesion is used only when it converts to a positive value.
            Dim convertedCohesion = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(fhwaSoil.Cohesion, "tbl_DeepFoundationSoilLayer", "dbl_CohesionInterpreted")
            If convertedCohesion IsNot Nothing AndAlso convertedCohesion.Value > 0 Then
                ' Set both Su and c based on soil type
                If s.SoilType = clays OrElse s.SoilType = 2 Then
                    ' For clays and silts: Su is undrained shear strength, c=0 (total stress analysis)
                    If convertedCohesion.Value > 1000 Then
                        ' For clays and SoilType 2, values above 1000 are read as Pa and divided
                        ' by 1000, so 48000 becomes an Su of 48. Values at or below 1000 are used
                        ' as given.
                        s.Su = convertedCohesion.Value / 1000.0 ' Convert Pa to kPa
                        Console.WriteLine($"Converted undrained shear strength (Su): {fhwaSoil.Cohesion} Pa -> {s.Su} kPa (Pa to kPa conversion)")
                    Else
                        ' Value might already be in kPa
                        s.Su = convertedCohesion.Value
                        Console.WriteLine($"Used undrained shear strength (Su): {fhwaSoil.Cohesion} -> {s.Su} kPa (already in kPa)")
                    End If
                    s.IsUndrained = True
                    s.IsDrained = False ' For short-term/undrained analysis
                    ' c is 0 for undrained soils unless a positive friction angle is also given.
                    ' In that case c takes Su, and the soil ends with both IsUndrained and
                    ' IsDrained True.
                    s.c = 0
                    If fhwaSoil.FrictionAngle IsNot Nothing Then
                        If fhwaSoil.FrictionAngle.Value > 0 Then
                            ' Friction angle given: use su as cohesion for total stress
                            s.c = s.Su
                            s.IsDrained = True ' For total stress analysis
                            Console.WriteLine($"Using total stress parameters: c = {s.c} kPa, φ = {s.FR}°")
                        End If
                    End If
                Else
                    ' Sand and other materials
                    s.c = convertedCohesion.Value
                    s.IsDrained = True
                    s.IsUndrained = False
                    ' Other soil types keep the converted value as c and are marked drained only,
                    ' with Su cleared.
                    s.Su = 0
                    Console.WriteLine($"Converted effective cohesion (c'): {fhwaSoil.Cohesion} Pa -> {convertedCohesion.Value} kPa")
                End If
            End If
        End If
        ' Ensure we have valid properties even if FHWA data is missing values
        If s.gt <= 0 Then
            ' SetDefaultSoilProperties runs only when no positive gt has been set by this point.
            SetDefaultSoilProperties(s, P3)
        End If
    End Sub


End Module
