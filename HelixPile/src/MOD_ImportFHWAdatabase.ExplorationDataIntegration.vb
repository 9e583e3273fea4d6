Imports HelixPile.MOD_ImportFHWAdatabase

Partial Module MOD_ImportFHWAdatabase

#Region "Enhanced Exploration Data Integration"

    ''' <summary>
    ''' Apply interpreted exploration properties to soil with advanced unit conversion and correlations
    ''' </summary>
    ''' <param name="s">Soil being modified</param>
    ''' <param name="explorationLayer">Exploration soil layer data</param>
    ''' <param name="P3">Project3D_Deep object</param>
    Private Sub ApplyExplorationPropertiesToSoilFixed(ByRef s As Soil, ByVal explorationLayer As FHWAExplorationSoilLayer,
                                                    ByRef P3 As Project3D_Deep)

        ' === DIRECT PROPERTY ASSIGNMENT WITH UNIT CONVERSION ===

        ' Unit weight - converted to DaldaDex units
        If explorationLayer.UnitWeightInterpreted.HasValue Then
            Dim convertedUnitWeight = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(explorationLayer.UnitWeightInterpreted, "tbl_ExplorationSoilLayerBoring", "dbl_UnitWeightInterpreted")
            If convertedUnitWeight.HasValue AndAlso convertedUnitWeight.Value > 0 Then
                s.gt = convertedUnitWeight.Value ' Total unit weight in kN/m³ (DaldaDex standard)
                ' gd is only set here, so a layer without a positive converted weight keeps its
                ' earlier gd. 19 kN/m³ gives 17.
                s.gd = convertedUnitWeight.Value - 2.0 ' Simple estimate: γd ≈ γt - 2 kN/m³

                Console.WriteLine($"Converted exploration unit weight: {explorationLayer.UnitWeightInterpreted} -> {convertedUnitWeight.Value} kN/m³")
            End If
        End If

        ' Friction angle - direct assignment (no unit conversion needed - dimensionless)
        If explorationLayer.FrictionAngleInterpreted.HasValue Then
            ' A zero angle is copied as well, and the later FR <= 0 checks treat it as missing.
            s.FR = explorationLayer.FrictionAngleInterpreted.Value ' Dimensionless (degrees)
            s.FRpeak = s.FR ' Assume same peak and critical state angles
            s.FRcv = s.FR   ' for simplicity (can be adjusted later)

        End If

        ' === IMPROVED COHESION HANDLING WITH PROPER SOIL TYPE LOGIC ===

        ' Cohesion - Handle both undrained (Su) and drained (c') cases
        If explorationLayer.CohesionInterpreted.HasValue Then
            Dim convertedCohesion = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(explorationLayer.CohesionInterpreted, "tbl_ExplorationSoilLayerBoring", "dbl_CohesionInterpreted")
            If convertedCohesion.HasValue AndAlso convertedCohesion.Value > 0 Then

                ' First determine if this should be treated as undrained or drained
                Dim isClayeyMaterial As Boolean = DetermineIfClayeyMaterial(s, explorationLayer)

                ' Su is divided by 1000 only when the converted value is above 1000. 50000 gives
                ' 50 kPa, while 900 is kept as 900.
                If isClayeyMaterial Then
                    ' For clayey soils, the value is typically undrained shear strength (Su)
                    If convertedCohesion.Value > 1000 Then
                        ' Large values likely in Pa - convert to kPa
                        s.Su = convertedCohesion.Value / 1000.0
                        Console.WriteLine($"Converted exploration undrained shear strength (Su): {explorationLayer.CohesionInterpreted} Pa -> {s.Su} kPa (Pa to kPa conversion)")
                    Else
                        ' Reasonable value already in kPa or manually converted
                        s.Su = convertedCohesion.Value
                        Console.WriteLine($"Used exploration undrained shear strength (Su): {explorationLayer.CohesionInterpreted} -> {s.Su} kPa (already in kPa)")
                    End If

                    ' Ensure the soil is treated as undrained
                    s.IsUndrained = True
                    s.IsDrained = False

                    ' Don't set c' for undrained soils - clear any existing value
                    s.c = 0

                    ' However, if we have friction angle, also set up for drained analysis
                    If explorationLayer.FrictionAngleInterpreted.HasValue Then
                        ' A zero or negative angle leaves c at 0 and the layer undrained only. A
                        ' positive one sets both flags with c = Su.
                        If explorationLayer.FrictionAngleInterpreted.Value > 0 Then
                            ' For mixed/complex soils, use Su as total stress cohesion
                            s.c = s.Su ' For total stress analysis with FR
                            s.IsDrained = True ' Also enable drained analysis option
                            Console.WriteLine($"Using total stress parameters: c = {s.c} kPa, φ = {s.FR}°")
                        End If
                    End If

                Else
                    ' For sandy/granular soils, this is effective cohesion (c')
                    s.c = convertedCohesion.Value
                    s.IsDrained = True
                    s.IsUndrained = False

                    ' Clear undrained strength for drained soils
                    s.Su = 0

                    Console.WriteLine($"Converted exploration effective cohesion (c'): {explorationLayer.CohesionInterpreted} Pa -> {s.c} kPa")
                End If
            End If
        End If

        ' Young's modulus - FHWA (ksf) to DaldaDex (MPa)
        If explorationLayer.YoungsModulusInterpreted.HasValue Then
            Dim convertedModulus = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(explorationLayer.YoungsModulusInterpreted, "tbl_ExplorationSoilLayerBoring", "dbl_YoungsModulusInterpreted")
            If convertedModulus.HasValue AndAlso convertedModulus.Value > 0 Then
                ' 25 MPa gives 25000 kPa. The log line prints the MPa figure, not the stored one.
                s.E = convertedModulus.Value * 1000.0 ' Convert MPa to kPa for DaldaDex internal calculations
                Console.WriteLine($"Converted Young's modulus: {explorationLayer.YoungsModulusInterpreted} -> {convertedModulus.Value} MPa")
            End If
        End If

        ' SPT blow count - direct assignment (no unit conversion needed - count value)
        If explorationLayer.BlowCountInterpreted.HasValue Then
            s.nSPT = explorationLayer.BlowCountInterpreted.Value
            ' N60 takes the raw count, and no energy correction is applied.
            s.N60 = explorationLayer.BlowCountInterpreted.Value
        End If

        ' === ENHANCED GEOTECHNICAL CORRELATIONS ===

        ' Apply correlations with proper soil type handling
        ApplyGeotechnicalCorrelations(s, explorationLayer)

        ' === FALLBACK PROPERTIES (if critical properties missing) ===

        ' Ensure basic properties exist
        If s.gt <= 0 Then
            ' This runs after the correlations, so only values still at zero get defaults, while
            ' PYmodel, m, KoNC, OCR, nOCR, rEur and nHammer are overwritten every time.
            SetDefaultSoilProperties(s, P3)
        End If
    End Sub

    ''' <summary>
    ''' Determine if the material should be treated as clayey for proper Su/c' assignment
    ''' </summary>
    ''' <param name="s">Soil object being analyzed</param>
    ''' <param name="explorationLayer">Exploration soil layer data</param>
    ''' <returns>True if material should be treated as clayey (undrained behavior expected)</returns>
    Private Function DetermineIfClayeyMaterial(ByVal s As Soil, ByVal explorationLayer As FHWAExplorationSoilLayer) As Boolean

        ' Check USCS classification first (most reliable)
        If Not String.IsNullOrEmpty(explorationLayer.USCSCode) Then
            ' The checks run in order and the first decisive one wins: USCS code, then SoilType 1
            ' or 2, then PI, then the description. Dual codes go by their prefix, so SP-SC is
            ' granular and CL-ML is clayey. Codes in neither list, such as SM, ML or GC, fall
            ' through.
            Dim uscsCode As String = explorationLayer.USCSCode.ToUpper().Trim()

            ' Clayey soils determinations (CH, CL, OL, OH, etc.)
            If uscsCode.StartsWith("CH") OrElse uscsCode.StartsWith("CL") OrElse uscsCode.Contains("CLAY") OrElse
               uscsCode.StartsWith("OL") OrElse uscsCode.StartsWith("OH") Then
                Return True
            End If

            ' Sandy/granular soils (SW, SP, GW, GP, etc.)
            If uscsCode.StartsWith("SW") OrElse uscsCode.StartsWith("SP") OrElse
               uscsCode.StartsWith("GW") OrElse uscsCode.StartsWith("GP") Then
                Return False
            End If
        End If

        ' If USCS not available or unclear, use other indicators

        ' Check DaldaDex soil type (Type 1 = Clay, Type 2 = Rock would be undrained)
        If s.SoilType = 1 OrElse s.SoilType = 2 Then ' Type 1 = Clay, Type 2 = Rock (both behave undrained)
            Return True
        End If

        ' Check PI (Plasticity Index) if available - high PI indicates clayey soil
        If explorationLayer.PIInterpreted.HasValue Then
            ' A PI of exactly 4 does not count.
            If explorationLayer.PIInterpreted.Value > 4 Then ' PI > 4 typically indicates silty/clayey soils
                Return True
            End If
        End If

        ' Check layer description for clay-related terms
        If Not String.IsNullOrEmpty(explorationLayer.LayerDescription) Then
            Dim description As String = explorationLayer.LayerDescription.ToLower()
            ' The description is lowercased, so matching ignores case.
            If description.Contains("clay") OrElse description.Contains("clayey") OrElse
               description.Contains("plastic") OrElse description.Contains("fat") OrElse
               description.Contains("lean") Then
                Return True
            End If
        End If

        ' Default: no clear cohesive indicators found, assume drained (granular)
        Return False
    End Function

    ''' <summary>
    ''' Apply geotechnical correlations with proper soil type handling for SPT data
    ''' </summary>
    ''' <param name="s">Soil being modified</param>
    ''' <param name="explorationLayer">Exploration soil layer data</param>
    Private Sub ApplyGeotechnicalCorrelations(ByRef s As Soil, ByVal explorationLayer As FHWAExplorationSoilLayer)

        ' Any exception is logged and swallowed, and changes made before it stay on the soil.
        Try
            ' SPT correlations for strength (only if we have SPT value but missing strength properties)
            If explorationLayer.BlowCountInterpreted.HasValue Then
                Dim sptValue As Integer = explorationLayer.BlowCountInterpreted.Value
                If sptValue > 0 Then
                    ' Apply SPT correlations if properties are missing
                    ApplySPTCorrelationsToSoil(s, sptValue)
                End If
            End If

            ' Ensure we don't have both Su and c' for the same soil type
            If s.SoilType = 1 Then ' Clay - should use undrained parameters
                ' For SoilType 1 this overrides the caller: a drained flag set by the total-stress
                ' or granular branch is cleared, and a Su zeroed by the granular branch is
                ' refilled from the blow count.
                s.IsDrained = False
                s.IsUndrained = True
            End If

            ' Correlations for missing undrained strength (clayey soils)
            If s.IsUndrained AndAlso s.Su <= 0 Then
                ' Estimate undrained shear strength from NSPT or other correlations
                If explorationLayer.BlowCountInterpreted.HasValue Then
                    ' Su can still be zero here only if the SPT step above did not set it. That
                    ' means an undrained layer of another SoilType, or a blow count of zero or
                    ' less, which gives the 10 kPa floor. N = 20 gives 120 kPa, and there is no
                    ' upper cap here.
                    s.Su = Math.Max(10, explorationLayer.BlowCountInterpreted.Value * 6) ' Typical correlation: Su (kPa) ≈ 6 * N60
                    Console.WriteLine($"Estimated Su from SPT: {s.Su} kPa (N = {explorationLayer.BlowCountInterpreted.Value})")
                End If
            End If

            ' Correlations for missing friction angle (drained soils)
            If s.IsDrained AndAlso s.FR <= 0 Then
                ' Estimate friction angle from NSPT or other correlations
                If explorationLayer.BlowCountInterpreted.HasValue Then
                    ' Sandy soils: φ' ≈ 28° + 15°log10(N60)
                    If s.SoilType = 0 OrElse s.SoilType = 3 Then ' Sand or typically drained
                        ' FR can still be zero here only if the blow count is zero or less, which
                        ' gives the 28° floor. Max(1, N) keeps the logarithm defined. N = 10 gives
                        ' 43°.
                        s.FR = Math.Max(28, Math.Min(45, 28 + 15 * Math.Log10(Math.Max(1, explorationLayer.BlowCountInterpreted.Value))))
                        s.FRpeak = s.FR
                        s.FRcv = s.FR
                        Console.WriteLine($"Estimated friction angle from SPT: {s.FR}° (N = {explorationLayer.BlowCountInterpreted.Value})")
                    End If
                End If
            End If

        Catch ex As Exception
            Console.WriteLine($"Error applying correlations: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Apply SPT correlations with proper soil type handling (standalone version)
    ''' </summary>
    ''' <param name="s">Soil being modified</param>
    ''' <param name="sptValue">SPT blow count</param>
    Private Sub ApplySPTCorrelationsToSoil(ByRef s As Soil, ByVal sptValue As Integer)

        Try
            Select Case s.SoilType
                Case 0, 3 ' Sand or drained soils - friction angle from SPT
                    If s.FR <= 0 Then
                        ' φ' ≈ 28° + 15°log10(N60) for sands
                        s.FR = Math.Max(28, Math.Min(45, 28 + 15 * Math.Log10(Math.Max(1, sptValue))))
                        s.FRpeak = s.FR
                        s.FRcv = s.FR
                    End If

                    ' Relative density correlations for sandy soils
                    ' Dr ≈ 100 * sqrt((N60 / 20)) for clean sands (simplified)
                    Dim relativeDensity = Math.Sqrt(sptValue / 20.0) * 100
                    ' N = 5 gives 50 %. Loose (below 35 %) needs N ≤ 2, and dense (above 85 %)
                    ' needs N ≥ 15. Counts above 20 are clamped to 100 %.
                    relativeDensity = Math.Max(0, Math.Min(100, relativeDensity))

                    ' Adjust friction angle based on relative density typical for soil type
                    If relativeDensity < 35 Then ' Loose sand
                        ' The shift applies to any FR, including one read from the data, and
                        ' FRpeak and FRcv keep the earlier value. N = 2 gives 32.5°, lowered to
                        ' 28°.
                        s.FR = Math.Max(s.FR - 5, 28)
                    ElseIf relativeDensity > 85 Then ' Dense sand
                        ' A correlated FR is already at the 45° cap in the dense case (N = 15
                        ' gives 45°), so only an FR taken from the data can rise here.
                        s.FR = Math.Min(s.FR + 5, 45)
                    End If

                Case 1 ' Clay - undrained strength from SPT
                    ' Su is set only when still zero, so a value from the data is kept. N = 20
                    ' gives 120 kPa. Later, Su above 200 kPa (N ≥ 34 if correlated) together with
                    ' a positive FR adds the drained flag without clearing IsUndrained.
                    If s.Su <= 0 Then
                        ' Su (kPa) ≈ 6-10 * N60 for stiff clays, lower for soft clays
                        s.Su = Math.Max(10, sptValue * 6)
                    End If

                    ' Very soft clays
                    If s.Su < 25 Then
                        ' A correlated Su below 25 kPa means N ≤ 4 (6 × 4 = 24). IsDrained is left
                        ' as it was.
                        s.IsUndrained = True ' Confirm undrained behavior
                    ElseIf s.Su > 200 AndAlso s.FR > 0 Then
                        ' Very stiff clays may behave drained with some friction angle
                        s.IsDrained = True ' Add drained capability for very stiff clays
                    End If

                ' c is estimated only when neither Su nor c is positive. N = 10 gives 20, with a
                ' floor of 5. FR is capped at 35°, with N = 10 giving 33°. FRpeak and FRcv are not
                ' set in this case.
                Case 2 ' Rock - typically undrained/drained mixed
                    If s.Su <= 0 AndAlso s.c <= 0 Then
                        ' Low strength rock estimates
                        s.c = Math.Max(5, sptValue * 2) ' Low cohesion estimate for rock
                    End If

                    If s.FR <= 0 Then
                        ' Rock friction angle estimates
                        s.FR = Math.Max(25, Math.Min(35, 25 + 8 * Math.Log10(Math.Max(1, sptValue))))
                    End If
            End Select

        Catch ex As Exception
            Console.WriteLine($"Error in SPT correlations: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Convert FHWA unit weight to DaldaDex system
    ''' </summary>
    Private Function ConvertUnitWeight(ByVal value As Double, ByVal fromSystem As Integer, ByVal toSystem As Integer) As Double
        ' Unit weight conversion factors
        Select Case fromSystem
            Case 1 ' FHWA Imperial
                Select Case toSystem
                    Case 1 ' DaldaDex Imperial: pcf (same)
                        Return value
                    Case 2 ' DaldaDex Metric: pcf to kN/m³
                        ' 120 pcf gives about 18.8 kN/m³.
                        Return value * 0.157
                End Select
            Case 2 ' FHWA Metric
                Select Case toSystem
                    Case 1 ' DaldaDex Imperial: kg/m³ to pcf
                        ' 1900 kg/m³ gives about 118.6 pcf.
                        Return value * 0.06242796
                    Case 2 ' DaldaDex Metric: kg/m³ to kN/m³
                        ' This multiplies density by g, so 1900 kg/m³ gives about 18.6 kN/m³.
                        Return value * 0.00980665
                End Select
        End Select

        ' Fallback
        Return value
    End Function

    ''' <summary>
    ''' Set default properties based on soil type - Updated for proper soil type handling
    ''' </summary>
    ''' <param name="s">Soil being modified</param>
    ''' <param name="P3">Project3D_Deep object</param>
    Private Sub SetDefaultSoilProperties(ByRef s As Soil, ByRef P3 As Project3D_Deep)

        ' SoilType 4 and any other unlisted type receive only the common settings after the
        ' Select.
        Select Case s.SoilType
            Case 1 ' Clay - undrained behavior
                If s.FR = 0 Then s.FR = 25 ' Lower friction for clay
                ' c becomes 2 only when gt exceeds 160, and Su becomes 100 only when gt exceeds
                ' 20. With gt = 18 or gt <= 0, a zero c stays 0 and a zero Su becomes 50.
                If s.c = 0 Then s.c = If(s.gt * 0.1 > 16, 2, 0) ' Minimal cohesion
                If s.Su = 0 Then s.Su = If(s.gt * 0.8 > 16, 100, 50) ' Su estimate
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = UnitsType.uSI, 250, 14000) ' kPa for SI
                ' Clay typically uses undrained parameters - set soil type flags
                s.PYmodel = 6 'PISANO model for clay
                s.IsUndrained = True ' Clay typically uses average su parameters (val: 0 -> soft, 1 -> average, 2 -> stiff )
                s.e50 = 0.02          ' Recommended value by Mcvay (1989) for stiff Saturated clays
                s.m = 0.8 ' For Stiff Clays (Values: 0.8 -> High, 0.5 -> Intermediate, 0 -> Rigid)

            Case 0 ' Sand - drained behavior
                If s.FR = 0 Then s.FR = 32 ' Moderate sand friction
                If s.c = 0 Then s.c = 0 ' No cohesion for sand
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = UnitsType.uSI, 300, 20000) ' kPa for SI
                ' Sand uses drained parameters - set soil type flags
                s.PYmodel = 1 ' for sands it's recommended to use ASTM - Reese (0 -> Vesic, 1 -> ASTM o Reese)
                s.IsDrained = True
                s.m = 0.5 ' For Sands (Values: 0.8 -> High, 0.5 -> Intermediate, 0 -> Rigid)
                s.kReese = 10000 ' Type 1 Coefficient: Initial Modulus of subgrade reaction for Reese submerged loose sand (py analysis)

            Case 2 ' Rock - mixed behavior possible
                If s.FR = 0 Then s.FR = 26 ' Lower friction for rock
                ' c is cleared even when it came from the data or from the rock SPT correlation.
                s.c = 0
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = UnitsType.uSI, 240, 12000) ' kPa for SI
                ' Default to weak rock semi-empirical model
                s.PYmodel = 2 ' 0 -> weak rock damage model, 1-> semi-empirical elastic plastic concrete model, 2-> weak semi-empirical rock model, 3->  basaltic rock mass mohr-coulumb model
                s.m = 0.7 ' For Fractured Stratified Rocks  (Values: 1 -> High, 0.7 -> Intermediate, 0.5 -> Rigid)
                s.kReese = 8000 ' Type 1 Coefficient: Initial Modulus of subgrade reaction for Reese submerged loose sand (py analysis)

            Case 3 ' Typically drained
                If s.FR = 0 Then s.FR = 38 ' High friction for typically drained
                If s.c = 0 Then s.c = 0 ' No cohesion
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = UnitsType.uSI, 600, 37500) ' kPa for SI
                ' Default to drained behavior - set soil type flags
                s.PYmodel = 1 ' 0 -> Vesic,  1-> ASTM - Reese
                s.IsDrained = True
                s.m = 0.5 ' For typically drained soils (sand-like materials)
                s.kReese = 25000 ' Type 1 Coefficient: Initial Modulus of subgrade reaction for Reese submerged loose sand (py analysis)

            Case 5 ' Strong rock
                If s.FR = 0 Then s.FR = 45      ' High friction for strong rock
                ' With the SI default c = 500, a zero RockQu below becomes 1000.
                If s.c = 0 Then s.c = If(P3.GeneralInfo.UnitSystem = UnitsType.uSI, 500, 3500)  ' ksf for imperial
                If s.E = 0 Then s.E = If(P3.GeneralInfo.UnitSystem = UnitsType.uSI, 7500, 350000)  ' kPa for SI
                ' Strong rock typically behaves drained - set soil type flags
                s.PYmodel = 5 '0 -> Brittle Rock Failure Criterion, 1-> NGI-05 employs the correlation to RQD and UCS derived by NGI (2015), 2-> The Streng and Zimbone (2016) formulation estimates the RMR/GSI from the RQD, 5-> simple analytical equations
                'note: Streng and Dasenbrock (2006) analytical equations: the ultimate side capacity for rock taken as a percentage of UCS, Quick reference guide for estimating subsurface conditions
                If s.RockQu = 0 Then s.RockQu = s.c * 2 ' when rock is classified as intacted (smooth—V-shaped socket),  adhesion is between 10% -20% UCS (Type A)
                ' when rock is classified as slightly weathered smooth wall. "as-cut" socket roughness is Type B
                ' when rock is slightly weathered with a smooth side, "dressed" socket roughness is Type C.

        End Select

        ' Additional default properties
        If s.v = 0 Then s.v = 0.3 ' Default Poisson's ratio
        If s.Pref = 0 Then s.Pref = If(P3.GeneralInfo.UnitSystem = UnitsType.uSI, 2, 100) ' kPa for SI
        ' This uses FR after the defaults above. FR = 30° gives 0.5, and a zero FR (SoilType 4
        ' with no angle) gives 1.
        s.KoNC = 1 - System.Math.Sin(s.FR * Math.PI / 180) ' Jaky formula
        s.nOCR = 0.8 ' Default OCR correlation exponent
        ' These are overwritten every time, unlike the zero-only fields above.
        s.OCR = 1 ' Normally consolidated by default
        s.rEur = 3 '  Value reccomended by Randolph, M.F. (2003)
        s.nHammer = 70 ' Value reccomended by Randolph, M.F. (2003)

    End Sub

    ''' <summary>
    ''' Calculate stress-dependent properties with unit conversion - Updated to not override soil type flags
    ''' </summary>
    ''' <param name="soil">Soil being modified</param>
    ''' <param name="fhwaSoil">FHWA soil layer data</param>
    ''' <param name="gwtDepth">Ground water table depth</param>
    Private Sub CalculateStressDependentPropertiesFixed(ByRef soil As Soil, ByVal fhwaSoil As FHWASoilLayer, ByVal gwtDepth As Double)

        ' Calculate representative depth with unit conversion
        Dim representativeDepth As Double = 5.0 ' Default 5m
        If fhwaSoil.DepthToBottom > 0 Then
            Dim convertedDepth = FHWAUnitConverter.ConvertFHWAFieldToDaldaDex(fhwaSoil.DepthToBottom, "tbl_DeepFoundationSoilLayer", "dbl_KeyDepthToBottom")
            If convertedDepth.HasValue Then
                ' The representative depth is half the depth to the layer bottom, so a bottom at 8
                ' m gives 4 m. A zero or negative bottom depth keeps the 5 m default.
                representativeDepth = convertedDepth.Value / 2.0 ' Mid-layer depth
                Console.WriteLine($"Converted soil depth: {fhwaSoil.DepthToBottom} -> {convertedDepth.Value} m")
            Else
                ' Fallback manual conversion
                representativeDepth = (fhwaSoil.DepthToBottom / 1000.0) / 2.0 ' Convert mm to m, then to mid-layer
                ' The fallback above treats the raw depth as millimetres, so 8000 gives a 4 m
                ' representative depth.
                Console.WriteLine($"Manual conversion soil depth: {fhwaSoil.DepthToBottom} mm -> {representativeDepth * 2} m")
            End If
        End If

        ' Total stress at mid-layer
        Dim totalStress As Double = soil.gt * representativeDepth

        ' Effective stress (subtract water if below GWT)
        Dim effectiveStress As Double = totalStress - (10.0 * Math.Max(0, representativeDepth - gwtDepth)) ' 10 kN/m³ for water

        ' These assume gt in kN/m³ and depth in m. gt = 18, depth 4 m and water at 1 m give 72 kPa
        ' total and 72 − 30 = 42 kPa effective. ApplySPTCPTCorrelations divides SVtot by gt to get
        ' this depth back, so the two must stay in step.
        soil.SVtot = totalStress
        soil.SVeff = effectiveStress


    End Sub

    ''' <summary>
    ''' Set P-Y Analysis Parameters
    ''' </summary>
    ''' <param name="s">Soil being modified</param>
    Private Sub SetAnalysisParameters(ByRef s As Soil)
        ' Set drainage conditions
        s.IsDrained = True ' Default

        ' Calculate e50 if not set (from NSPT correlation or default)
        If s.e50 <= 0 Then
            s.e50 = 0.02 ' Default value use NSPT correlation or optional for stiff Saturated clays
        End If

        ' Default p-y model parameters based on soil type
        Select Case s.SoilType
            Case 1 ' Clay
                s.Model = 1             'Model value (2: PYRock40, 1: PYCapacity, 0:PYGapped)
                s.SpringType = 3        ' 0 -> No Gap, 2 -> Gap Close A (Top), 3 -> Gap Close B (Standard), 4-> Gap Closed B (KH0), 5 -> Gap Open  
                s.UnDrainedType = 0     ' Stiff, 0-> recommended for stiff clays; 1->recommended for soft clays
                ' IsDrained keeps the True set above the Select, so clay ends with both drainage
                ' flags set.
                s.IsUndrained = True
                s.v = 0.4               ' Poisson's ratio for clay
            Case 3, 4 ' Other weak soils (organic, peat, mud)
                ' Use more soft clay-like properties but with drained behavior
                If s.kReese <= 0 Then s.kReese = 12000
                s.Model = 1             ' Capacity-based model for insensitive linear elastic soils like clayey silts, loose sands, granular fills  
                s.SpringType = 0        ' 0 -> No Gap, 2 -> Gap Close A (Top), 3 -> Gap Close B (Standard), 4-> Gap Closed B (KH0), 5 -> Gap Open  
                s.IsDrained = True
                s.v = 0.3                'Poisson's ratio for weak cohesive soils
            Case 0 ' Sand
                s.Model = 1                 ' Capacity-based model for linear elastic soils like dense sands
                s.SpringType = 0        ' 0 -> No Gap, 2 -> Gap Close A (Top), 3 -> Gap Close B (Standard), 4-> Gap Closed B (KH0), 5 -> Gap Open  
                s.IsDrained = True
                If s.kReese <= 0 Then s.kReese = 9000
                s.v = 0.35                 ' Poisson's ratio for sands
            Case 2 ' Rock
                ' Use rock-specific model if available, otherwise default
                s.Model = 1              '2: PYRock40 -> RocHeM, 1: PYCapacity-> Classical model, 0:PYGapped
                s.SpringType = 1         ' 0 -> No Gap, 1 spring for intact rock, 2 -> Gap Close A (Top), 3 -> Gap Close B (Standard), 4-> Gap Closed B (KH0), 5 -> Gap Open  

                If s.kReese <= 0 Then s.kReese = 4000

                s.v = 0.35
            Case 5 ' Strong rock
                ' For strong rock, we typically don't use p-y analysis
                s.Model = 0               ' deactivated for this soil type considering pure frictional or purely coehsive soils
                s.SpringType = 0          ' no spring
                If s.kReese <= 0 Then s.kReese = 62000

                s.v = 0.15

        End Select

        If s.kReese <= 0 Then s.kReese = 8000

        ' Set hydraulic conductivity defaults
        s.Kx = If(s.SoilType = 1, 1.0E-8, 1.0E-5)
        ' Kz is 3e-9 for clay and 3e-6 for every other type.
        s.Kz = s.Kx * 0.3
    End Sub

    ''' <summary>
    ''' Apply SPT and CPT correlations for additional properties (legacy method kept for compatibility)
    ''' </summary>
    ''' <param name="soil">Soil being modified</param>
    ''' <param name="projectData">FHWA project data</param>
    Private Sub ApplySPTCPTCorrelations(ByRef soil As Soil, ByVal projectData As FHWAProjectData)

        ' Find relevant SPT data
        For Each spt In projectData.SPTData
            ' The depth is recovered as SVtot / gt. The first record within 5 m wins, so list
            ' order decides which one is used.
            If Math.Abs(spt.Depth - soil.SVtot / soil.gt) < 5.0 Then ' Within 5m of soil depth
                soil.nSPT = spt.SPTValue
                soil.N60 = spt.SPTValue ' Assume same value
                soil.RQD = spt.RQD

                ' Apply SPT correlations if not already set
                ApplySPTCorrelations(soil)
                Exit For
            End If
        Next

        ' Find relevant CPT data
        For Each cpt In projectData.CPTData
            If Math.Abs(cpt.Depth - soil.SVtot / soil.gt) < 5.0 Then
                If cpt.SleeveFriction.HasValue Then soil.qS = cpt.SleeveFriction.Value
                If cpt.ConeResistance.HasValue Then soil.qC = cpt.ConeResistance.Value

                ApplyCPTCorrelations(soil)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Apply SPT-based correlations
    ''' </summary>
    Private Sub ApplySPTCorrelations(ByRef soil As Soil)

        ' This checks nSPT, but the correlations read N60. ApplySPTCPTCorrelations sets both to
        ' the same count.
        If soil.nSPT <= 0 Then Return

        Select Case soil.SoilType
            Case 0 ' Sand
                ' Friction angle from NSPT (Hatanaka & Uchida, 1996)
                If soil.SVeff > 0 Then
                    ' The count is normalised to 100 kPa effective stress. N60 = 10 at 100 kPa
                    ' gives 43°, and N60 = 20 at 50 kPa gives about 28.3, which hits the 45° cap.
                    ' FR is replaced even if already set.
                    Dim Nc As Double = soil.N60 * Math.Sqrt(100.0 / soil.SVeff)
                    soil.FR = 28.0 + 15.0 * Math.Log10(Nc)
                    soil.FR = Math.Max(28.0, Math.Min(45.0, soil.FR))
                End If

            Case 1 ' Clay
                ' Undrained shear strength from NSPT
                soil.Su = soil.N60 * 6.0 ' Approximate correlation
                ' N60 = 100 gives 600, capped at 500 kPa. Su is replaced even if already set.
                soil.Su = Math.Max(10.0, Math.Min(500.0, soil.Su))

            Case 2 ' Rock
                ' Weak rock estimates from NSPT
                soil.FR = 25.0 + 10.0 * Math.Log10(Math.Max(1.0, soil.N60))
                soil.Su = soil.N60 * 4.0 ' Low strength estimate
        End Select

    End Sub

    ''' <summary>
    ''' Apply CPT-based correlations
    ''' </summary>
    Private Sub ApplyCPTCorrelations(ByRef soil As Soil)

        If soil.qC <= 0 Then Return

        Select Case soil.SoilType
            Case 0 ' Sand
                ' Robertson & Campanella (1983) correlation
                If soil.SVeff > 0 Then
                    ' qC and SVeff must share units. qC = 2000 at 100 kPa gives 20 and 40°, while
                    ' qC = 5000 gives 50 and is capped at 45°.
                    Dim Nc As Double = soil.qC / soil.SVeff * Math.Sqrt(100.0 / soil.SVeff)
                    soil.FR = 15.4 * Math.Log10(Nc) + 20.0
                    soil.FR = Math.Max(28.0, Math.Min(45.0, soil.FR))
                End If

            Case 1 ' Clay
                ' Undrained shear strength from cone resistance
                soil.Su = soil.qC / 15.0 ' Nkt = 15 typical
                soil.Su = Math.Max(10.0, Math.Min(500.0, soil.Su))
        End Select

    End Sub

    ''' <summary>
    ''' Create a default boring with a single soil layer
    ''' </summary>
    Private Sub CreateDefaultBoring(ByRef P3 As Project3D_Deep, ByVal groundElevation As Double)
        Dim defaultBoring As New Boring(False, False)
        defaultBoring.Name = "Default Boring"
        defaultBoring.X = 0
        defaultBoring.Y = 0
        defaultBoring.Z = groundElevation

        ' Add a single layer extending to 10m below ground
        If P3.Soils.Count <= 1 AndAlso P3.Soils.Count > 0 Then
            Dim layer As New SoilLayer
            layer.EL = groundElevation - 10.0
            layer.LayerIndx = 1
            layer.OCR = 1.0
            layer.Ko = 0.5
            defaultBoring.MyLayers.Add(layer)
        End If
        defaultBoring.MyLayers(1).LayerIndx = 1
        defaultBoring.MyLayers(1).EL = groundElevation
        defaultBoring.MyLayers(1).LayerIndx = 1
        defaultBoring.MyLayers(1).OCR = 1.0
        defaultBoring.MyLayers(1).Ko = 0.5

        P3.Borings.Add(defaultBoring)
    End Sub

    ''' <summary>
    ''' Create a default sand soil when no FHWA data available - updated with proper soil type flags
    ''' </summary>
    Private Function CreateDefaultSoil(ByRef P3 As Project3D_Deep) As Soil
        Dim defaultSoil As New Soil(False)

        defaultSoil.Name = "Default Sand"
        defaultSoil.Description = "Default sand soil"
        defaultSoil.SoilType = 0 ' Sand
        defaultSoil.ASTMcode = 53 ' Sand code

        ' Basic sand properties (SI units - kN/m³ and kPa)
        defaultSoil.gt = 17.0     ' kN/m³ (about 108 pcf)
        defaultSoil.gd = 16.5
        defaultSoil.E = 15000

        ' Non-zero FR and E survive SetDefaultSoilProperties, which fills them only when zero.
        ' KoNC from 28° comes out at about 0.53.
        defaultSoil.FR = 28.0      ' degrees
        defaultSoil.m = 0.5
        defaultSoil.Model = 1       ' Capacity-based model for linear elastic soils like dense sands
        defaultSoil.Pref = 100

        ' Set other properties with soil type-aware defaults
        SetDefaultSoilProperties(defaultSoil, P3)
        ' This runs after the sand defaults, so v ends at 0.35, kReese stays at 10000,
        ' and IsDrained stays True.
        SetAnalysisParameters(defaultSoil)

        ' Set visualization
        defaultSoil.Color = GetSoilTypeColor(defaultSoil.SoilType)

        Return defaultSoil
    End Function

    ''' <summary>
    ''' Get color for soil type visualization
    ''' </summary>
    Private Function GetSoilTypeColor(ByVal soilType As Integer) As Color
        Select Case soilType
            Case 1 : Return Color.FromArgb(205, 133, 63)   ' Clay - brown
            Case 0 : Return Color.FromArgb(238, 203, 173)   ' Sand - tan
            Case 2 : Return Color.FromArgb(188, 143, 143)   ' Rock - rosy brown
            Case 3 : Return Color.FromArgb(169, 169, 169)   ' Typically drained - gray
            Case 5 : Return Color.FromArgb(105, 105, 105)   ' Strong rock - dark gray
            Case 4 : Return Color.FromArgb(160, 82, 45)     ' Organic/weak - brown-purple
            Case Else : Return Color.FromArgb(220, 220, 220) ' Default - light gray
        End Select
    End Function

    ''' <summary>
    ''' Calculate Ko from OCR using Mayne & Kulhawy (1982) formula
    ''' </summary>
    ''' <param name="soil">Soil object</param>
    ''' <param name="ocr">Overconsolidation ratio</param>
    ''' <returns>Ko at the given OCR</returns>
    Private Function Ko_nOCR(ByVal soil As Soil, ByVal ocr As Double) As Double
        ' The exponent is fixed at 0.5 and s.nOCR is not read. FR = 30° and OCR = 4 give 0.5 × 2 =
        ' 1.0.
        Return (1 - Math.Sin(soil.FR * Math.PI / 180)) * ocr ^ 0.5
    End Function

#End Region

End Module
