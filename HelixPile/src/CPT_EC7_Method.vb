''' <summary>
''' Estimates pile base resistance and shaft friction from CPT cone resistance. Return_qUlt averages
''' three cone resistance values and scales them by three factors: a pile-type factor from
''' Return_factor_alphaP_Sands_GravellySands_Clays, a shape factor Nc from the friction angle and
''' length ratio, and, when Hbase is positive, a base coefficient read from the BcoeffCalculation
''' grid. It then caps the result at a stress limit. Return_Sidefs picks one of two shaft-factor
''' functions by soil type and multiplies the factor by qC. Stress limits are stated for UnitSystem
''' 2 and rescaled through UnitConvert for any other system. The class keeps no state between calls.
''' </summary>
Module MOD_CPT_EC7_Methods
    Public Class CPT_EC7_Method


        ''' <summary>
        ''' Example in UnitSystem 2 with a pile type outside the listed ones (alphaPile 0.3), Hbase
        ''' 0 (Bcoeff 1) and Nc 1: qCImean = qCIImean = 10000 and qCIIImean = 8000 give 0.5 × 0.3 ×
        ''' (10000 + 8000) = 2700, which is below the 15000 cap.
        ''' </summary>
        Public Function Return_qUlt(ByRef PILEINSTALL As Integer, ByRef SOIL_TYPE As Integer, ByRef qCImean As Double, ByRef qCIImean As Double, ByRef qCIIImean As Double, ByRef MyI As ProjectInformation, ByRef MyFRrad As Double, ByRef ratLbyD As Double, ByRef Hbase As Double, ByRef DpileTOP As Double, ByRef DpileBase As Double) As Double
            Dim Qult As Double
            Dim Nc As Double
            Dim stressLimit As Double
            Dim rat1 As Double
            Dim rat2 As Double
            Dim ratLim As Double
            Dim Bcoeff As Double


            ' rat1 compares base to top diameter, and its square is what BcoeffCalculation
            ' receives as the column coordinate; base 0.6 on top 0.3 gives rat1 2, squared 4,
            ' which the grid clamps to 3.
            rat1 = DpileBase / DpileTOP
            ' rat2 restates the length ratio against the base diameter instead of the top one;
            ' ratLbyD 2 with top 0.3 and base 0.6 gives rat2 = 1, the row coordinate of the grid.
            rat2 = ratLbyD * DpileTOP / DpileBase
            ' The cap of 15000 holds in UnitSystem 2; other systems multiply it by the ratio of
            ' UnitConvert stress factors, so that it is in the same units as qC.
            stressLimit = 15000
            If MyI.UnitSystem <> 2 Then 'English System
                stressLimit = stressLimit * (UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S)
            End If
            ' The floor of 0.5 bounds sin/ratLim for short lengths, and MyFRrad goes to Math.Sin,
            ' which takes radians. With a 30° angle (sin 0.5), ratLbyD 1 gives Nc = 1.5 / 1.5 = 1,
            ' while ratLbyD 0.25 is raised to 0.5 and gives Nc = 2 / 1.5 ≈ 1.33. As ratLbyD grows,
            ' Nc falls toward 1 / (1 + sin).
            ratLim = Math.Max(0.5, ratLbyD)
            Nc = (1 + Math.Sin(MyFRrad) / ratLim) / (1 + Math.Sin(MyFRrad))

            ' With no base height the coefficient stays 1, the same value the grid gives on its
            ' first column and last row.
            Bcoeff = 1
            If Hbase > 0 Then
                ' The Double arguments are narrowed to Single on entry and then clamped inside
                ' BcoeffCalculation.
                Bcoeff = BcoeffCalculation(rat1 ^ 2, rat2)
            End If
            Dim alphaPile As Double = Return_factor_alphaP_Sands_GravellySands_Clays(SOIL_TYPE, PILEINSTALL)
            ' The first two means are averaged, the third is added in full, and the sum is halved;
            ' Min applies the cap after every factor has been multiplied in.
            Qult = Math.Min(0.5 * alphaPile * Bcoeff * Nc * ((qCImean + qCIImean) / 2 + qCIIImean), stressLimit)
            Return Qult
        End Function
        ''' <summary>
        ''' Starts at 0.6 for pile types not listed, 0.8 for both displacement concrete sections and
        ''' 1 for steel plate; the halving after the Select gives final values of 0.3, 0.4 or 0.5.
        ''' </summary>
        Public Function Return_factor_alphaP_Sands_GravellySands_Clays(ByRef SOIL_TYPE As Integer, ByRef PILE_TYPE As Integer) As Double
            Dim alphaP As Double = 0.6
            Select Case PILE_TYPE
                Case PileType.DISPLACEMENT_CONC_SQUARE
                    alphaP = 0.8
                Case PileType.DISPLACEMENT_CONC_CIRCULAR
                    alphaP = 0.8
                Case PileType.DISPLACEMENT_STEEL_PLATE
                    alphaP = 1
            End Select
            alphaP = alphaP * 0.5 'FOR DIRECT USE WITH qC NOT qCm
            Return alphaP
        End Function
        ''' <summary>
        ''' Soil types outside the four listed leave fs at 0, so the result is 0. Example:
        ''' SAND_SILT_CS with a circular displacement concrete pile gives 0.0072 × 0.5 = 0.0036, and
        ''' qC 10000 then returns 36.
        ''' </summary>
        Public Function Return_Sidefs(ByRef SOIL_TYPE As Integer, ByRef PILETYPE As Integer, ByRef qC As Double, ByRef MyI As ProjectInformation) As Double
            Dim fs As Double
            Select Case SOIL_TYPE
                Case soil_type_call.soil_type_SAND_CS, soil_type_call.soil_type_SILT_CS
                    fs = return_factor_alphaS_ClaySilt(SOIL_TYPE, qC, MyI)
                Case soil_type_call.soil_type_gravel_CS, soil_type_call.soil_type_SAND_SILT_CS
                    fs = Return_factor_alphaS_Sands_GravellySands(SOIL_TYPE, PILETYPE)
            End Select
            Return fs * qC
        End Function
        ''' <summary>
        ''' The base value of 0.005 is replaced per displacement pile type, and SAND_SILT_CS halves
        ''' whatever was chosen, so steel plate 0.01 becomes 0.005.
        ''' </summary>
        Public Function Return_factor_alphaS_Sands_GravellySands(ByRef SOIL_TYPE As Integer, ByRef PILE_TYPE As Integer) As Double
            Dim alphaS As Double = 0.005
            Select Case PILE_TYPE
                Case PileType.DISPLACEMENT_CONC_SQUARE
                    alphaS = 0.006
                Case PileType.DISPLACEMENT_CONC_CIRCULAR
                    alphaS = 0.0072
                Case PileType.DISPLACEMENT_STEEL_PLATE
                    alphaS = 0.01
            End Select
            If SOIL_TYPE = soil_type_call.soil_type_SAND_SILT_CS Then
                alphaS = alphaS * 0.5
            End If
            Return alphaS
        End Function
        ''' <summary>
        ''' SILT_CS keeps 0.025 whatever qC is. SAND_CS gets 0.03 only when qC is strictly above the
        ''' limit, so qC exactly 3000 in UnitSystem 2 gets 0.02.
        ''' </summary>
        Public Function return_factor_alphaS_ClaySilt(ByVal SOIL_TYPE As Integer, ByVal qC As Double, ByRef MyI As ProjectInformation) As Double
            Dim alphaS As Double = 0.025
            Dim stressLimit As Double = 3000
            If MyI.UnitSystem <> 2 Then 'English System
                stressLimit = stressLimit * (UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S)
            End If
            If SOIL_TYPE = soil_type_call.soil_type_SAND_CS Then
                If qC > stressLimit Then
                    alphaS = 0.03
                Else
                    alphaS = 0.02
                End If
            End If
            Return alphaS
        End Function
        ''' <summary>
        ''' Returns the value at the nearest point of a 21 × 21 grid, with no interpolation: xo
        ''' picks a column on 1 to 3 and yo a row on 0 to 2, both in steps of 0.1. The function
        ''' declares no return type, so the Double comes back as Object.
        ''' </summary>
        Public Function BcoeffCalculation(ByVal xo As Single, ByVal yo As Single)
            Dim Bcoeff As Double

            ' Clamping keeps both coordinates on the grid so each search loop finds an interval;
            ' any xo below 1 or above 3 takes the edge column.
            xo = Math.Max(Math.Min(3, xo), 1)
            yo = Math.Max(Math.Min(2, yo), 0)

            Dim XA As Double() = {1, 1.1, 1.2, 1.3, 1.4, 1.5, 1.6, 1.7, 1.8, 1.9, 2, 2.1, 2.2, 2.3, 2.4, 2.5, 2.6, 2.7, 2.8, 2.9, 3}
            Dim YA As Double() = {0, 0.1, 0.2, 0.3, 0.4, 0.5, 0.6, 0.7, 0.8, 0.9, 1, 1.1, 1.2, 1.3, 1.4, 1.5, 1.6, 1.7, 1.8, 1.9, 2}
            ' ZA is indexed as (row from yo, column from xo); its first column and its last row
            ' are all 1.
            Dim ZA As Double(,) = {{1, 0.893, 0.868, 0.843, 0.817, 0.792, 0.767, 0.741, 0.716, 0.69, 0.662, 0.634, 0.606, 0.6, 0.6, 0.6, 0.6, 0.6, 0.6, 0.6, 0.6},
                                   {1, 0.9, 0.876, 0.853, 0.83, 0.808, 0.786, 0.759, 0.731, 0.715, 0.698, 0.676, 0.655, 0.645, 0.645, 0.644, 0.634, 0.621, 0.606, 0.6, 0.6},
                                   {1, 0.913, 0.883, 0.859, 0.836, 0.818, 0.8, 0.773, 0.752, 0.735, 0.717, 0.709, 0.702, 0.69, 0.682, 0.672, 0.662, 0.648, 0.633, 0.618, 0.6},
                                   {1, 0.925, 0.889, 0.865, 0.845, 0.827, 0.809, 0.789, 0.771, 0.753, 0.735, 0.727, 0.72, 0.713, 0.706, 0.7, 0.69, 0.675, 0.65, 0.625, 0.6},
                                   {1, 0.938, 0.895, 0.873, 0.855, 0.837, 0.82, 0.805, 0.789, 0.772, 0.754, 0.745, 0.738, 0.731, 0.725, 0.718, 0.711, 0.709, 0.706, 0.704, 0.702},
                                   {1, 0.951, 0.902, 0.883, 0.866, 0.848, 0.831, 0.817, 0.805, 0.79, 0.772, 0.763, 0.756, 0.75, 0.742, 0.734, 0.728, 0.725, 0.723, 0.721, 0.717},
                                   {1, 0.951, 0.913, 0.894, 0.877, 0.86, 0.842, 0.83, 0.817, 0.805, 0.79, 0.781, 0.774, 0.766, 0.758, 0.75, 0.745, 0.742, 0.74, 0.737, 0.733},
                                   {1, 0.951, 0.925, 0.906, 0.888, 0.871, 0.854, 0.842, 0.83, 0.818, 0.806, 0.798, 0.79, 0.782, 0.774, 0.766, 0.761, 0.759, 0.756, 0.752, 0.749},
                                   {1, 0.956, 0.937, 0.918, 0.899, 0.882, 0.866, 0.854, 0.842, 0.831, 0.821, 0.813, 0.806, 0.798, 0.79, 0.782, 0.778, 0.775, 0.771, 0.768, 0.764},
                                   {1, 0.969, 0.95, 0.931, 0.912, 0.893, 0.879, 0.867, 0.857, 0.847, 0.837, 0.829, 0.821, 0.813, 0.806, 0.798, 0.794, 0.791, 0.787, 0.783, 0.78},
                                   {1, 0.981, 0.962, 0.943, 0.924, 0.905, 0.893, 0.883, 0.872, 0.862, 0.852, 0.844, 0.837, 0.829, 0.821, 0.815, 0.811, 0.807, 0.803, 0.799, 0.795},
                                   {1, 0.981, 0.962, 0.943, 0.924, 0.912, 0.905, 0.898, 0.888, 0.878, 0.868, 0.86, 0.852, 0.845, 0.838, 0.832, 0.828, 0.824, 0.82, 0.816, 0.813},
                                   {1, 0.981, 0.962, 0.943, 0.932, 0.922, 0.915, 0.909, 0.902, 0.893, 0.883, 0.875, 0.868, 0.862, 0.856, 0.85, 0.845, 0.841, 0.838, 0.834, 0.831},
                                   {1, 0.981, 0.962, 0.951, 0.942, 0.932, 0.925, 0.918, 0.912, 0.906, 0.899, 0.892, 0.886, 0.879, 0.873, 0.867, 0.863, 0.859, 0.856, 0.852, 0.849},
                                   {1, 0.981, 0.971, 0.961, 0.951, 0.942, 0.935, 0.928, 0.922, 0.916, 0.912, 0.908, 0.902, 0.897, 0.89, 0.884, 0.88, 0.877, 0.874, 0.871, 0.868},
                                   {1, 0.99, 0.981, 0.971, 0.961, 0.951, 0.944, 0.938, 0.932, 0.927, 0.927, 0.922, 0.917, 0.912, 0.907, 0.901, 0.898, 0.895, 0.892, 0.889, 0.886},
                                   {1, 1, 0.99, 0.981, 0.971, 0.961, 0.954, 0.948, 0.942, 0.942, 0.942, 0.937, 0.932, 0.926, 0.921, 0.921, 0.918, 0.914, 0.911, 0.908, 0.905},
                                   {1, 1, 1, 0.99, 0.981, 0.971, 0.964, 0.958, 0.956, 0.956, 0.956, 0.951, 0.946, 0.941, 0.941, 0.941, 0.937, 0.934, 0.931, 0.929, 0.929},
                                   {1, 1, 1, 1, 0.99, 0.981, 0.974, 0.971, 0.971, 0.971, 0.971, 0.966, 0.961, 0.96, 0.96, 0.96, 0.957, 0.954, 0.952, 0.952, 0.952},
                                   {1, 1, 1, 1, 1, 0.99, 0.985, 0.985, 0.985, 0.985, 0.985, 0.98, 0.98, 0.98, 0.98, 0.98, 0.977, 0.976, 0.976, 0.976, 0.976},
                                   {1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1, 1}}

            'Find indexes
            Dim i1 As Integer
            Dim i2 As Integer
            ' Snaps to the closer end of the interval, and a tie goes to the higher index; xo 1.24
            ' lies in 1.2 to 1.3 and 0.04 < 0.06, so i1 = 2.
            For ii = 0 To XA.Count - 2
                If xo >= XA(ii) And xo <= XA(ii + 1) Then
                    If xo - XA(ii) < XA(ii + 1) - xo Then
                        i1 = ii
                        Exit For
                    Else
                        i1 = ii + 1
                        Exit For
                    End If
                End If
            Next
            ' Same rule for rows: yo 0.56 lies in 0.5 to 0.6, and 0.06 is not less than 0.04, so
            ' i2 = 6.
            For ii = 0 To YA.Count - 2
                If yo >= YA(ii) And yo <= YA(ii + 1) Then
                    If yo - YA(ii) < YA(ii + 1) - yo Then
                        i2 = ii
                        Exit For
                    Else
                        i2 = ii + 1
                        Exit For
                    End If
                End If
            Next
            ' Continuing the example, ZA(6, 2) = 0.913.
            Bcoeff = ZA(i2, i1)
            Return Bcoeff
        End Function
    End Class










End Module
