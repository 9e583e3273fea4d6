''' <summary>
''' Computes consolidation test results for one specimen: initial wet density from specimen weights
''' and ring size, water content from trimmings, initial void ratio assuming full saturation and dry
''' density, then per-reading strains and void ratios, and final water content and dry density from
''' the last reading. CalculateAll runs these steps in order and writes each result back into the
''' ConsolidationRawData record. It stops early, leaving later fields unset, when wet density or
''' water content cannot be computed. UnitSystem 1 uses the built-in constants; higher systems scale
''' them by DetermineUnitConvertor.
''' </summary>
Module MOD_ConsolidationCalcs

    Public Class ConsolidationCalculator

        'does all calculation on a single point
        Public Shared Sub CalculateAll(ByRef c As ConsolidationRawData, ByRef MyI As ProjectInformation)
            Dim wetdens = InitialWetDensity(c, MyI)
            If wetdens Is Nothing Then
                Exit Sub
            Else
                c.Wet_Density = wetdens
            End If
            ' wc stays a ratio for every later formula; only the stored Water_Content is turned
            ' into a percent.
            Dim wc As Object = WaterContent(c, False)
            If wc Is Nothing Then Exit Sub
            c.Water_Content = wc * 100

            'next - eo
            Dim eo As Double = VoidRatio(c.Gs, wc)
            c.eo = eo
            Dim gammaw As Double = 62.4
            If MyI.UnitSystem > 1 Then
                gammaw = 10 'kN/m3
                gammaw *= DetermineUnitConvertor(2, MyI.UnitSystem).g
            End If
            c.Dry_Density = DryDensity(wc, c.Gs, eo, gammaw)

            'after this point, the sample is unable to be used for moisture content, so skip to the last e
            CalculateStrainsAndVoidRatios(c, c.eo)

            'final water content
            If c.Data IsNot Nothing AndAlso c.Data.Count > 0 Then
                Dim nn = c.Data.Count - 1
                Dim e_final As Double = c.Data(nn).e
                ' Assumes the specimen is still saturated, so w = e/Gs; e_final 0.71 with Gs 2.7
                ' gives about 26.3 percent.
                c.Water_Content_After = e_final / c.Gs * 100
                c.Dry_Density_After = DryDensity(c.Water_Content_After / 100, c.Gs, e_final, gammaw)
            End If

        End Sub

        Public Shared Sub CalculateStrainsAndVoidRatios(ByRef c As ConsolidationRawData, ByRef eo As Object)
            Dim factor As Double = 1
            If c.DeflectionUnits = 0 Then factor = 25.4
            ' Deflection codes other than 0 are divided by Height_mm without scaling. For code 0,
            ' 0.05 times 25.4 over a height of 25.4 gives strain 0.05.
            For Each p In c.Data
                p.Strain = p.Cumulative_Deflection * factor / c.Height_mm
            Next
            ' Strains are still stored when eo is Nothing; only the void ratios are skipped.
            If eo Is Nothing Then Exit Sub 'unable to back-calc e
            For Each p In c.Data
                ' Same as eo - strain*(1+eo); eo 0.8 at strain 0.05 gives 0.71.
                p.e = (1 - p.Strain) * eo - p.Strain
            Next
        End Sub

        Public Shared Function SampleInitVolume(ByRef c As ConsolidationRawData, ByRef MyI As ProjectInformation) As Double

            Dim rr As Double
            If MyI.UnitSystem = 1 Then
                ' Cylinder volume in cubic millimetres, scaled to cubic metres by 1e-9.
                rr = c.Height_mm * Math.PI * c.Diameter_mm ^ 2 / 4 * 0.000000001
                rr *= 35.31466672148858
            Else
                rr = c.Height_mm * Math.PI * c.Diameter_mm ^ 2 / 4 * 0.000000001
            End If
            Return rr

        End Function

        Public Shared Function InitialWetDensity(ByRef c As ConsolidationRawData, ByRef MyI As ProjectInformation) As Object
            Dim initVol As Double = SampleInitVolume(c, MyI)
            Dim initweight As Double = c.Wt_Spec_tare - c.Wt_Tare
            initweight = convertGramsToWeight(initweight, MyI)
            If initVol > 0 And initweight > 0 Then
                Return initweight / initVol
            Else
                Return Nothing
            End If
        End Function
        Public Shared Function VoidRatio(ByRef Gs As Double, ByRef wc As Double, Optional ByRef SaturR As Double = 1) As Double
            Return wc * Gs / SaturR
        End Function
        Public Shared Function DryDensity(ByRef wc As Double, ByRef gs As Double, ByRef e As Double, ByRef gamma_w As Double) As Double
            ' vs is zero when e equals wc*gs, so a saturated sample returns gs*gamma_w/(1+e);
            ' 2.7*62.4/1.81 is about 93.1.
            Dim vs As Double = (e - wc * gs) / (1 + e)
            Return gs * (1 - vs) * gamma_w / (1 + wc * gs)
        End Function

        Public Shared Function WaterContent(ByRef c As ConsolidationRawData, ReturnPercent As Boolean) As Object
            If c.WC_Wt_Wet Is Nothing Then Return Nothing
            If c.Wc_Wt_Tare Is Nothing Then Return Nothing
            If c.WC_Wt_Dry Is Nothing Then Return Nothing
            Dim wm As Double = c.WC_Wt_Wet - c.Wc_Wt_Tare
            Dim ws As Double = c.WC_Wt_Dry - c.Wc_Wt_Tare
            ' Missing, zero or negative net weights, or a wet weight below the dry weight, give
            ' Nothing. Callers take that to mean no water content.
            If ws <= 0 Or wm <= 0 Then Return Nothing
            If wm < ws Then Return Nothing
            ' Wet 150, dry 130, tare 30 gives (120-100)/100 = 0.2.
            Dim ru As Double = (wm - ws) / ws 'ratio units, 0 if dry sample
            ru = Math.Max(ru, 0)
            If ReturnPercent Then ru *= 100
            Return ru
        End Function

        Public Shared Function convertGramsToWeight(ByRef w_grams As Double, ByRef MyI As ProjectInformation) As Double
            Dim rr As Double = w_grams / 454
            If MyI.UnitSystem > 1 Then rr *= DetermineUnitConvertor(1, MyI.UnitSystem).g
            Return rr
        End Function

        Public Shared Function TotalDensity(ByRef Gs As Double, ByRef Sr As Double, ByRef e As Double, ByRef gammaw As Double) As Double
            ' Gs 2.7, Sr 1, e 0.81 gives 3.51*62.4/1.81, about 121.0.
            Return (Gs + Sr * e) * gammaw / (1 + e)
        End Function

    End Class

End Module
