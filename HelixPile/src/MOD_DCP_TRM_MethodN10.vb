' Estimates skin friction and tip resistance of ductile piles from an N10 value. Returnfs and
' ReturnQult each pick three coefficients by soil type (1 for granular, any other value otherwise)
' and clamp the percentile PercentP to 10–90. They then get one coefficient from
' CPT_DIP_TRM_Piles.ReturnValBetweenLowAveHigh and pass it to ReturnVal. ReturnVal scales that
' coefficient by the square root of N10 and converts the SI result to the project's unit system.
Imports DeepEx
Imports ReadWriteCsvArrays

Module MOD_DCP_TRM_MethodN10
    Class DCP_TRM_DuctileN10
        ' pile skin resistance for ductile piles
        Function Returnfs(ByRef SOIL_TYPE As Integer, ByRef N10 As Double, ByRef MyI As ProjectInformation, ByRef PercentP As Double, ByRef Depth As Double, ByRef svo As Double) As Double
            If SOIL_TYPE = 1 Then 'granular'
                Dim dLow As Double = 37
                Dim dAve As Double = 29
                Dim dHigh As Double = 18
                ' The percentile is held within 10–90, so 5 is treated as 10 and 95 as 90; the
                ' constants are passed in the order high, average, low.
                Dim Perf As Double = Math.Max(PercentP, 10)
                Perf = Math.Min(Perf, 90)
                Dim cFactor As Double = CPT_DIP_TRM_Piles.ReturnValBetweenLowAveHigh(dHigh, dAve, dLow, Perf)
                Returnfs = ReturnVal(N10, MyI, cFactor, SOIL_TYPE)
            Else
                ' Soil types other than 1 use these larger skin coefficients.
                Dim dLow As Double = 82
                Dim dAve As Double = 60
                Dim dHigh As Double = 38
                Dim Perf As Double = Math.Max(PercentP, 10)
                Perf = Math.Min(Perf, 90)
                Dim cFactor As Double = CPT_DIP_TRM_Piles.ReturnValBetweenLowAveHigh(dHigh, dAve, dLow, Perf)
                Returnfs = ReturnVal(N10, MyI, cFactor, SOIL_TYPE)
            End If
        End Function
        Function ReturnVal(ByRef N10 As Double, ByRef MyI As ProjectInformation, ByRef cFactor As Double, ByRef SOIL_TYPE As Integer) As Double
            Dim tN10 As Double = N10
            tN10 = Math.Min(tN10, 17) 'limit N values to 17
            ' Worked example: with cFactor 29, an N10 of 25 is capped to 17, giving 29 × √17 ≈
            ' 119.6 in SI units; an N10 of 2.9 returns 0.
            If tN10 < 3 Then
                ReturnVal = 0
            Else
                ReturnVal = (cFactor) * Math.Sqrt(tN10)

                ' The result is computed in SI and multiplied by a stress conversion factor only
                ' when the project uses another unit system.
                If MyI.UnitSystem <> UNITsystem.SI Then
                    Dim dConvert As Double = ModMain.DetermineUnitConvertorStress(UNITsystem.SI, MyI.UnitSystem)
                    ReturnVal *= dConvert
                End If
            End If

        End Function

        Function ReturnQult(ByRef SOIL_TYPE As Integer, ByRef N10 As Double, ByRef MyI As ProjectInformation, ByRef PercentP As Double, ByRef Depth As Double, ByRef svo As Double) As Double
            'Calculates the value of Q ultimate - variable tip resistance

            'these values for clay and scaled up from coyle and castello curve for silty sand
            If SOIL_TYPE = 1 Then 'granular'
                ' Tip coefficients follow the same path through ReturnVal, so tip resistance is
                ' also zero below N10 3 and capped at N10 17.
                Dim dLow As Double = 1029
                Dim dAve As Double = 750
                Dim dHigh As Double = 471
                Dim Perf As Double = Math.Max(PercentP, 10)
                Perf = Math.Min(Perf, 90)
                Dim cFactor As Double = CPT_DIP_TRM_Piles.ReturnValBetweenLowAveHigh(dHigh, dAve, dLow, Perf)
                ReturnQult = ReturnVal(N10, MyI, cFactor, SOIL_TYPE)
            Else
                Dim dLow As Double = 1955
                Dim dAve As Double = 1425
                Dim dHigh As Double = 895
                Dim Perf As Double = Math.Max(PercentP, 10)
                Perf = Math.Min(Perf, 90)
                Dim cFactor As Double = CPT_DIP_TRM_Piles.ReturnValBetweenLowAveHigh(dHigh, dAve, dLow, Perf)
                ReturnQult = ReturnVal(N10, MyI, cFactor, SOIL_TYPE)
            End If
        End Function
    End Class

End Module
