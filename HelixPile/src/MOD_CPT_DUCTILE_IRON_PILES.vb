Module MOD_CPT_DUCTILE_IRON_PILES
    ''' <summary>
    ''' Shaft (fs) and base (Qult) resistance for ductile iron piles from cone resistance qC. Each
    ''' result picks a correlation factor by percentile from three fixed values, then applies a
    ''' capped formula in qC. Results come back in the project's stress units.
    ''' </summary>
    Public Class CPT_DIP_TRM_Piles


        ''' <summary>
        ''' SOIL_TYPE 1 takes the cohesive formula. Every other value, including 0 or an unknown
        ''' code, takes the non-cohesive one.
        ''' </summary>
        Public Function Returnfs(ByRef SOIL_TYPE As Integer, ByRef qC As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef PercentP As Double, ByRef Depth As Double, ByRef svo As Double) As Double
            'Returns a shaft resistance based on the percentage probability of exceedance (1-one sigma (15.8%), , 50-expected, 84-three sigma)
            'Returns Qs in tsf or Mpa based on project information
            If SOIL_TYPE = 1 Then
                'cohesive soil take the three cases where CF = 6,7, & 8
                Dim CF8 As Double = 8
                Dim CF7 As Double = 7
                Dim CF6 As Double = 6
                Dim P As Double 'percentile, limited to between 10 and 90
                ' The 10..90 clamp matches the range ReturnValBetweenLowAveHigh is written for. A
                ' PercentP outside it gives the same factor as the nearest bound.
                P = Math.Max(PercentP, 10)
                P = Math.Min(P, 90)
                Dim CF As Double = ReturnValBetweenLowAveHigh(CF6, CF7, CF8, P)
                Returnfs = ReturnQsiCohesive(svo, qC, MyI, CF)
            Else
                'NonCohesive soil take the three cases where CF = 50,60, & 70
                Dim CF70 As Double = 70
                Dim CF60 As Double = 60
                Dim CF50 As Double = 50
                Dim P As Double 'percentile, limited to between 10 and 90
                P = Math.Max(PercentP, 10)
                P = Math.Min(P, 90)
                Dim CF As Double = ReturnValBetweenLowAveHigh(CF50, CF60, CF70, P)
                Returnfs = ReturnQsiNonCohesive(qC, MyI, CF)
            End If

        End Function
        Public Function ReturnQsiCohesive(ByRef svo As Double, ByRef qC As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef cFactor As Double) As Double
            'we are using english units in the equation.
            'convert svo and qc values to tsf
            Dim lsvo As Double = svo
            Dim lQc As Double = qC
            Dim Upconvert As Double
            ' Unit system 2 input is used as given apart from the 0.001 scale on qC. Any other
            ' system is first converted to system 2, so the limits and the formula always see
            ' system-2 numbers.
            If MyI.UnitSystem = 2 Then
                'we are inputting qc in MPa. convert to Tsf and svo in Kpa to Tsf
                lQc = lQc * 0.0010
            Else
                Upconvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)   'convert to tsf
                ' svo is converted but not scaled by 0.001. In the formula lsvo is therefore in
                ' system-2 units while lQc is in thousandths of them.
                lsvo = lsvo * Upconvert
                lQc = lQc * Upconvert
                lQc = lQc * 0.0010
            End If
            ' Below 1.0 the result is zero. At 1.0 it steps straight to cFactor*sqrt(50 - lsvo/20)
            ' rather than rising from zero.
            If lQc < 1.0 Then
                'data is less than one mpa or 11.4 tsf...source is the CPT handbook...this is also the value at which fs = 0.
                'ADDITIONALLY such data is less than the curve in figure 4.14a when loading into sand is restricted
                Return 0.0
            Else
                ' The 6.0 cap bounds the result. With CF 7 and lsvo 100, any larger qc gives
                ' 7*sqrt(300 - 5), about 120.2.
                If lQc > 6.0 Then lQc = 6.0
                ' Example: lQc 3, lsvo 100 and CF 7 give 7*sqrt(150 - 5), about 84.3. The root
                ' argument goes negative, and Math.Sqrt returns NaN, once lsvo exceeds 1000*lQc.
                Dim Qsi As Double = cFactor * Math.Sqrt(50 * lQc - lsvo / 20)
                'convert back to original units of Kpa
                If MyI.UnitSystem <> 2 Then Qsi = Qsi * DetermineUnitConvertorStress(2, MyI.UnitSystem)
                Return Qsi
            End If
        End Function

        ''' <summary>
        ''' PercFromLow is taken to lie in 10..90, and every caller here clamps it first. The branch
        ''' switches at lPerc 40, which is PercFromLow 50.
        ''' </summary>
        Public Shared Function ReturnValBetweenLowAveHigh(ByRef Qlow As Double, ByRef Qave As Double, ByRef Qhigh As Double, ByVal PercFromLow As Double) As Double
            'we are returning the value between Qlow, Qmid, Qhigh based on three sets of values with a linear slope.  Here
            'is a nominal example The value is desired at a value of 65 percent.  The curve is linear on both slopes, however, the
            'slope differs between the mid and high curves.  We desire to know the value on these curves. If the values are
            'described at: 10, 50, 90%, then we are interpolating between points. for this reason, the percent values are
            'described as "FromLow" such that the Qlow value is at PercFromLow = 10 (or a percentile equal to 0.1).  The highest
            'Qhigh value is at 90% and the mid value, Qave, equals 50%.
            'HERE we desire a return at 65%--we are going to slide the reference to be 40%< Qave<=90%

            Dim lPerc As Double = PercFromLow - 10.0 'slides the Curve 10 percent to the left.
            'OK lPerc is between 0 and 80
            'we now take the absolute value of the difference of the lQave - 50
            'this number will always be between 0 and 40
            Dim outQval As Double
            If lPerc <= 40.0 Then
                'meaning we want a value <= 50%
                outQval = Qlow + (Qave - Qlow) * lPerc / 40.0
            Else
                outQval = Qave + (Qhigh - Qave) * (lPerc - 40.0) / 40.0
            End If
            Return outQval
        End Function

        Public Function ReturnQsiNonCohesive(ByRef qC As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef cFactor As Double) As Double
            ' non-cohesive soil
            Dim lQc As Double = qC
            Dim Upconvert As Double
            If MyI.UnitSystem = 2 Then
                'we are inputting qc in MPa. convert to Tsf and svo in Kpa to Tsf
                lQc = lQc * 0.0010
            Else
                Upconvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)   'convert to tsf
                lQc = lQc * Upconvert
                lQc = lQc * 0.0010
            End If
            ' The non-cohesive window is 5.0 to 25.0 on the scaled qc. At the threshold the result
            ' steps from 0 to CF*sqrt(5), about 134 for CF 60.
            If lQc < 5.0 Then
                'data is less than five mpa or 5.7 tsf...source is the CPT handbook...this is also the value at which we assume fs = 0
                'ADDITIONALLY such data is less than the curve in figure 4.14a when loading into sand is restricted
                Return 0.0
            Else
                If lQc > 25.0 Then lQc = 25.0
                ' Example: lQc 16 with CF 60 gives 60*4 = 240. Any lQc above 25 gives 60*5 = 300.
                Dim Qsi As Double = cFactor * Math.Sqrt(lQc)
                'now convert QSI to original units
                If MyI.UnitSystem <> 2 Then Qsi = Qsi * DetermineUnitConvertorStress(2, MyI.UnitSystem)
                Return Qsi
            End If
        End Function

        ''' <summary>
        ''' This uses the same percentile clamp and soil split as Returnfs, with larger factor sets
        ''' for the base.
        ''' </summary>
        Public Function Return_Qult(ByRef SOIL_TYPE As Integer, ByRef qC As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef PercentP As Double, ByRef Depth As Double, ByRef svo As Double) As Double
            'Returns Qult in tsf or Mpa based on project information
            'Returns a nose point bearing resistance based on the percentage probability of exceedance (1-one sigma (15.8%), , 50-expected, 84-three sigma)
            If SOIL_TYPE = 1 Then
                'cohesive soil take the three cases where CF = 129, 154, & 179
                Dim CF179 As Double = 179
                Dim CF154 As Double = 154
                Dim CF129 As Double = 129
                Dim P As Double 'percentile, limited to between 10 and 90
                P = Math.Max(PercentP, 10)
                P = Math.Min(P, 90)
                Dim CF As Double = ReturnValBetweenLowAveHigh(CF129, CF154, CF179, P)
                Return_Qult = ReturnQbCohesive(svo, qC, MyI, CF)
            Else
                'NonCohesive soil take the three cases where CF = 1197, 1425, & 1653
                Dim CF1653 As Double = 1653
                Dim CF1425 As Double = 1425
                Dim CF1197 As Double = 1197
                Dim P As Double 'percentile, limited to between 10 and 90
                P = Math.Max(PercentP, 10)
                P = Math.Min(P, 90)
                Dim CF As Double = ReturnValBetweenLowAveHigh(CF1197, CF1425, CF1653, P)
                Return_Qult = ReturnQbiNonCohesive(qC, MyI, CF)
            End If
        End Function

        Public Function ReturnQbCohesive(ByRef svo As Double, ByRef qC As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef cFactor As Double) As Double
            'we are using english units in the equation.
            'convert svo and qc values to tsf
            Dim lsvo As Double = svo
            Dim lQc As Double = qC
            Dim Upconvert As Double
            If MyI.UnitSystem = 2 Then
                'we are inputting qc in MPa. convert to Tsf and svo in Kpa to Tsf
                lQc = lQc * 0.0010
            Else
                Upconvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)   'convert to tsf
                lsvo = lsvo * Upconvert
                lQc = lQc * Upconvert
                lQc = lQc * 0.0010
            End If
            If lQc < 1.0 Then
                'data is less than one mpa or 11.4 tsf...source is the CPT handbook...this is also the value at which fs = 0.
                'ADDITIONALLY such data is less than the curve in figure 4.14a when loading into sand is restricted
                Return 0.0
            Else
                If lQc > 6.0 Then lQc = 6.0
                ' The formula, limits and svo handling are the same as in ReturnQsiCohesive. Only
                ' the factor range passed in differs.
                Dim Qbi As Double = cFactor * Math.Sqrt(50 * lQc - lsvo / 20)
                'convert back to original units of Kpa
                If MyI.UnitSystem <> 2 Then Qbi = Qbi * DetermineUnitConvertorStress(2, MyI.UnitSystem)
                Return Qbi
            End If
        End Function

        Public Function ReturnQbiNonCohesive(ByRef qC As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef cFactor As Double) As Double
            ' non-cohesive soil
            Dim lQc As Double = qC
            Dim Upconvert As Double
            If MyI.UnitSystem = 2 Then
                'we are inputting qc in MPa. convert to Tsf and svo in Kpa to Tsf
                lQc = lQc * 0.0010
            Else
                Upconvert = DetermineUnitConvertorStress(MyI.UnitSystem, 2)   'convert to tsf
                lQc = lQc * Upconvert
                lQc = lQc * 0.0010
            End If
            If lQc < 5.0 Then
                'data is less than five mpa or 5.7 tsf...source is the CPT handbook...this is also the value at which we assume fs = 0
                'ADDITIONALLY such data is less than the curve in figure 4.14a when loading into sand is restricted
                Return 0.0
            Else
                If lQc > 25.0 Then lQc = 25.0
                ' Example: lQc 16 at the expected factor 1425 gives 1425*4 = 5700 before
                ' conversion back to project units.
                Dim Qbi As Double = cFactor * Math.Sqrt(lQc)
                'now convert Qbi to original units.
                If MyI.UnitSystem <> 2 Then Qbi = Qbi * DetermineUnitConvertorStress(2, MyI.UnitSystem)
                Return Qbi
            End If
        End Function

    End Class

End Module
