''' <summary>
''' Computes design coefficients for continuous flight auger and drilled piles: the clay adhesion
''' factor, the end-bearing factor Nc, beta and K side-friction coefficients for sands and silts,
''' and SPT-based unit side and base resistance. Overloads that take ProjectInformation set a
''' reference pressure or depth in the project's unit system, scaling by a ratio of UnitConvert
''' entries, then call the overload that works in consistent units. The K functions divide a beta
''' result by the tangent of the friction angle, so they rely on the matching beta function. No
''' state is kept between calls.
''' </summary>
Module MOD_Pile_CFA
    ''' <summary>
    ''' Has no fields, so an instance only groups the functions, and each result depends only on the
    ''' arguments and the UnitConvert entries.
    ''' </summary>
    Public Class FHWA_CFA_Methods
        'FHWA: Design and Construction of Continuous Flight Auger (CFA) Piles
        Public Function FHWA_adhesion_alpha(ByRef Su As Double, _
                                            ByRef MyI As ProjectInformation) As Double
            ' Unit system 1 takes the 2.12 tsf value as is; other systems scale it by the index-0
            ' UnitConvert scale over the current system's scale.
            Dim PA As Double = 2.12 'US (tsf)
            If MyI.UnitSystem <> 1 Then PA = PA * (UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S)
            Return FHWA_adhesion_alpha(Su, PA)
        End Function
        Public Function FHWA_adhesion_alpha(ByRef Su As Double, _
                                            ByRef Pa As Double) As Double
            '"alpha" refers to coefficient applied to su to obtain the local unit skin friction
            'on the pile. fs = alpha * Su
            '
            'SUMMARY:
            '"alpha" = adhesion factor (dimensionless), 
            '"Su" = undrained shear strength of soil layer, 
            '"Pa" = atmospheric pressure, in the same units as Su
            Dim A As Double = 0.55

            ' Su/Pa of 1.5 or less gives 0.55, above 2.5 gives 0.45, and between them alpha falls
            ' linearly, e.g. R = 2.0 gives 0.55 - 0.1 * 0.5 = 0.50.
            Dim R As Double = Su / Pa
            If R <= 1.5 Then
                A = 0.55
            ElseIf R > 2.5 Then
                A = 0.45
            Else
                A = 0.55 - 0.1 * (R - 1.5) / 1.0
                A = Math.Max(A, 0.45)
            End If

            Return A
        End Function

        Public Function FHWA_Nc(ByRef EsAVE As Double, _
                                ByRef SuAVE As Double, _
                                ByRef RAT_LbyD As Double, _
                                ByRef MyI As ProjectInformation) As Double
            ' Unit system 2 uses 101 kPa directly; other systems convert it with the index-1
            ' UnitConvert scale as the base.
            Dim PA As Double = 101.0# 'metric (kPa)
            If MyI.UnitSystem <> 2 Then PA = PA * (UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S)
            Return FHWA_Nc(EsAVE, SuAVE, RAT_LbyD, PA)
        End Function

        Public Function FHWA_Nc(ByRef EsAVE As Double, _
                                ByRef SuAVE As Double, _
                                ByRef RAT_LbyD As Double, _
                                ByRef Pa As Double) As Double
            'Bearing capacity factor (Nc) for CFAs:
            Dim aCFA As Double = 9.0#

            'NOTE: Pa = atmospheric pressure
            Dim RAT As Double = SuAVE / Pa
            ' Nc starts at 9 and drops only for soft soil, meaning positive SuAVE below 2 Pa. Then
            ' Nc = 4/3 * (ln(Es/(3 Su)) + 1), so Es = 15000 and Su = 50 give ln(100) = 4.61 and Nc
            ' = 7.47. EsAVE must be positive for the log to be finite.
            If RAT_LbyD >= 3.0 Then 'for long piles
                If SuAVE / Pa < 2.0 And SuAVE > 0.0 Then 'for soft soils
                    Dim HH As Double = EsAVE / (3.0 * SuAVE)
                    aCFA = (4.0 / 3.0) * (Math.Log(HH) + 1.0)
                End If
            Else 'L/D is less than 3
                If SuAVE / Pa < 2.0 And SuAVE > 0.0 Then 'for soft soils
                    Dim HH As Double = EsAVE / (3.0 * SuAVE)
                    aCFA = (4.0 / 3.0) * (Math.Log(HH) + 1.0)
                End If
                ' Short piles scale Nc by 2/3 * (1 + L/D / 6), which runs from 2/3 at L/D = 0 to
                ' 1.0 at L/D = 3. L/D = 1.5 turns 9 into 7.5.
                aCFA *= (2.0 / 3.0) * (1.0 + RAT_LbyD / 6.0)
            End If
            Return aCFA
        End Function


        Public Function FHWA_Bsands_Nspt(ByRef N60 As Double, _
                                         ByRef Z As Double, _
                                         ByRef MyI As ProjectInformation) As Double

            'KS = Bsands * Tan(FR)
            '   US or metric has no effect on Beta
            'Z is needed in FEET...metric depths are converted here from METERS
            Dim BETA As Double
            Dim DDX As Double = Z
            ' Any system above 1 is taken to give depth in meters and converts it to feet for the
            ' formula.
            If MyI.UnitSystem > 1 Then DDX = DDX * 3.280839895013123

            ' At 25 ft, dense soil gets 1.5 - 0.135 * 5 = 0.825, and N60 = 10 scales that by 10/15
            ' to 0.55. The result is then held between 0.25 and 1.2, so shallow depths cap at 1.2.
            If N60 >= 15.0 Then
                BETA = 1.5 - 0.135 * DDX ^ 0.5
            Else
                BETA = N60 / 15.0 * (1.5 - (0.135 * DDX ^ 0.5))
            End If

            BETA = Math.Max(BETA, 0.25)
            BETA = Math.Min(BETA, 1.2)
            Return BETA
        End Function

        Public Function FHWA_Ksands_Nspt(ByRef N60 As Double, _
                                         ByRef Z As Double, _
                                         ByRef MyI As ProjectInformation, _
                                         ByRef FR As Double) As Double
            'KS = Bsands / Tan(FR)
            Return FHWA_Bsands_Nspt(N60, Z, MyI) / Math.Tan(FR)
        End Function

        Public Function FHWA_KsandsSilts_Alt(ByRef MySL As Soil, _
                                      ByRef MyDepth As Double, _
                                      ByRef MyI As ProjectInformation, _
                                      ByRef MySVE As Double, _
                                      ByRef IsRad As Boolean)
            'IsRad tells whether the friction angle is given in radians or degrees.
            Dim BS As Double = FHWA_BsandsSilts_Alt(MySL, MyDepth, MyI, MySVE)
            ' Degrees are turned into radians before the tangent. The function has no As clause,
            ' so the value comes back as Object.
            If IsRad Then
                Return BS / Math.Tan(MySL.FR)
            Else
                Return BS / Math.Tan(MySL.FR * Math.PI / 180.0)
            End If
        End Function

        Public Function FHWA_BsandsSilts_Alt(ByRef MySL As Soil, _
                                             ByRef MyDepth As Double, _
                                             ByRef MyI As ProjectInformation, _
                                             ByRef MySVE As Double)
            'WE *DO* need the soil type to distinguish between Sands and Silts
            Dim DDX As Double = MyDepth 'To prevent recursive modifications
            ' The 200 kPa or 4 tsf value caps unit side friction, beta times effective vertical
            ' stress. US depths become meters because the overload below works in meters.
            Dim QSU As Double = 200.0 'metric (kPa)
            If MyI.UnitSystem = 1 Then
                DDX = MyDepth * ft_m '(ft to m)
                QSU = 4.0 'US (tsf)
            End If
            If MyI.UnitSystem > 2 Then QSU *= UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
            Dim BSS As Double = FHWA_BsandsSilts_Alt(MySL, DDX) '(based upon depth in meters)
            ' With effective stress 100 kPa at 2 m in sand, the raw beta of 4.35 is clamped to
            ' 2.5, and 2.5 * 100 = 250 exceeds 200, so beta becomes 2.0. Zero stress never
            ' triggers the division.
            If BSS * MySVE > QSU Then BSS = QSU / MySVE 'limiting value
            Return BSS
        End Function

        Public Function FHWA_BsandsSilts_Alt(ByRef MySL As Soil, _
                                             ByRef MyDepthMeters As Double) As Double
            ' Soil type 2 uses the silt curve and every other type uses the sand curve. At 10 m
            ' these give 0.54 and 0.49. Depth zero yields infinity, which the clamp cuts to 2.5.
            Dim BETA As Double = 10.72 * (MyDepthMeters ^ -1.3)
            If MySL.SoilType = 2 Then BETA = 2.27 * (MyDepthMeters ^ -0.67)

            BETA = Math.Max(0.2, BETA)
            BETA = Math.Min(2.5, BETA)

            Return BETA
        End Function

        Public Function FHWA_DDpiles_KsandsSilts_n60(ByRef N60 As Double, _
                                                     ByRef MySL As Soil, _
                                                     ByRef MyI As ProjectInformation, _
                                                     ByRef Ko_Initial As Double, _
                                                     ByRef MySVE As Double, _
                                                     ByRef IsRAD As Boolean) As Double

            Dim Ks As Double = Ko_Initial
            ' Soil types other than 0 and 2, or non-positive effective stress, return Ko_Initial
            ' unchanged.
            If MySL.SoilType = 0 Or MySL.SoilType = 2 Then
                'Convert fs to "Ks": fs = Ks * Sigma_V_Effective * Tan(delta) 
                Dim FS_MPa As Double = FHWA_DDpiles_fs_N60_SandsSilts(N60, MyI, MySL.PercentFines, MySL.SoilType, MySL.WellGradedPercent)
                If MySVE > 0.0 Then
                    Dim DeltaAngle As Double = MySL.FR
                    If IsRAD = False Then DeltaAngle = DeltaAngle * (Math.PI / 180.0)
                    'Back-calculate Ks = fs / (Sigma_V_Effective * Tan(delta))
                    Ks = FS_MPa / (Math.Tan(DeltaAngle) * MySVE)
                    ' Ks is capped at the value Rankine_Kp returns for the same angle.
                    Ks = Math.Min(Ks, _
                                  Rankine_Kp(DeltaAngle, True)) 'Kp Limiting function!
                End If
            End If
            Return Ks
        End Function

        Public Function FHWA_DDpiles_fs_N60_SandsSilts(ByRef N60 As Double, _
                                                       ByRef MyI As ProjectInformation, _
                                                       ByRef PercentFines As Double, _
                                                       ByRef SOIL_TYPE As Integer, _
                                                       ByRef WellGradedPercent As Double) As Double
            'fs = intercept + slope * N60, limited to fs_Max
            Dim fs_Intercept As Double = 1.0
            Dim AlphaSlope As Double = 0.1
            Dim fs_Max As Double = 4.4
            ' N60 counts above 50 add nothing. Soils with more than 10 percent fines have no
            ' intercept and a 4.4 cap. Cleaner soils scale the intercept by the well-graded
            ' fraction, clipped to 0 to 1, and raise the cap from 3.4 to 4.4 by the same fraction.
            Dim N60Capped As Double = Math.Min(N60, 50.0)
            If PercentFines > 10.0 Then
                fs_Intercept = 0.0
            Else
                fs_Intercept *= Math.Min(Math.Max(WellGradedPercent, 0.0) / 100.0, 1.0)
                fs_Max = 3.4 + Math.Min(Math.Max(WellGradedPercent, 0.0) / 100.0, 1.0) * (4.4 - 3.4) 'from 3.4 to 4.4 depending on grading
            End If
            ' The constants are in index-0 UnitConvert units, so every other system rescales the
            ' slope, intercept and cap together.
            If MyI.UnitSystem > 1 Then
                Dim FreeConversion As Double = (UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S)
                AlphaSlope = AlphaSlope * FreeConversion
                fs_Max = fs_Max * FreeConversion
                fs_Intercept = fs_Intercept * FreeConversion
            End If

            ' With 5 percent fines, 50 percent well graded and N60 = 30, the result is 0.1 * 30 +
            ' 0.5 = 3.5, below the 3.9 cap. N60 = 60 reaches the 3.9 cap.
            Return Math.Min(AlphaSlope * N60Capped + fs_Intercept, fs_Max)

        End Function

        Public Function FHWA_DDpiles_Qbearing_N60_SandsSilts(ByRef N60 As Double, _
                                                             ByRef MyI As ProjectInformation, _
                                                             ByRef MySL As Soil) As Double
            ' Pulls fines, type and grading from the soil record. The type is passed along but the
            ' bearing formula does not read it.
            Return FHWA_DDpiles_Qbearing_N60_SandsSilts(N60, MyI, MySL.PercentFines, MySL.SoilType, MySL.WellGradedPercent)
        End Function
        Public Function FHWA_DDpiles_Qbearing_N60_SandsSilts(ByRef N60 As Double, _
                                                             ByRef MyI As ProjectInformation, _
                                                             ByRef PercentFines As Double, _
                                                             ByRef SOIL_TYPE As Integer, _
                                                             ByRef WellGradedPercent As Double) As Double
            'qB = intercept + slope * N60, limited to q_bearing_Max
            Dim q_bearing_intercept As Double = 28.0
            Dim q_bearing_slope As Double = 0.38
            Dim q_bearing_Max As Double = 178.0
            ' A fines content of exactly 10 percent takes the sand branch. Sands scale the 28
            ' intercept by the well-graded fraction and set the cap between 150 and 178.
            Dim N60Capped As Double = Math.Min(N60, 50.0)
            If PercentFines > 10.0 Then 'SILTS
                q_bearing_intercept = 0.0
            Else 'SANDS...
                q_bearing_intercept *= Math.Min(Math.Max(WellGradedPercent, 0.0) / 100.0, 1.0)
                q_bearing_Max = 150.0 + Math.Min(Math.Max(WellGradedPercent, 0.0) / 100.0, 1.0) * 28.0
            End If

            ' Slope, cap and intercept are in index-0 units and are converted together for other
            ' systems.
            If MyI.UnitSystem > 1 Then
                Dim normal_conversion As Double = UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
                q_bearing_slope *= normal_conversion
                q_bearing_Max *= normal_conversion
                q_bearing_intercept *= normal_conversion
            End If
            ' A silt with N60 = 30 gives 0.38 * 30 = 11.4. A fully well-graded sand with N60 = 40
            ' gives 15.2 + 28 = 43.2.
            Return Math.Min(q_bearing_slope * N60Capped + q_bearing_intercept, q_bearing_Max)

        End Function


    End Class



End Module
