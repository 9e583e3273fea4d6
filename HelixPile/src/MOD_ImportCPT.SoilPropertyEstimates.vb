' Estimates soil design parameters for a CPT log point from cone readings, keyed by the soil
' behaviour type number SBTn (1–9) and the index Ic. The SBTn maps to a coarse soil class, a
' description and a plot colour. Empirical correlations then give unit weight, undrained strength,
' friction angle, OCR, Ko, SPT N60 and permeability, and several of them treat types 3, 4 and 9 as
' fine-grained and 5–8 as frictional. AdjustSoilProp copies the point's averaged Mean… values,
' SVeffect and MyData into a Soil record and adds derived coefficients, so those values must be
' set before it runs.
Imports HelixPile.MODsoils
Imports System.Math

Partial Module MOD_ImportCPT

    Partial Public Class CPTlogPoint

        ''' <summary>
        ''' Gives 1 (the Clay code in AdjustSoilProp's legend) for fine-grained zones 1–4 and 9, and
        ''' 0 (General) for 5–8 and for any number outside 1–9.
        ''' </summary>
        Public Function ReturnGeneralSoilType(ByRef MySBTn As Integer) As Integer
            ReturnGeneralSoilType = 0
            Select Case MySBTn
                Case 1, 2, 3, 4
                    ReturnGeneralSoilType = 1
                Case 5
                    ReturnGeneralSoilType = 0
                Case 6
                    ReturnGeneralSoilType = 0
                Case 7
                    ReturnGeneralSoilType = 0
                Case 8
                    ReturnGeneralSoilType = 0
                Case 9
                    ReturnGeneralSoilType = 1
            End Select


        End Function

        ''' <summary>
        ''' Looks up the six-point table of normalised cone resistance against friction angle in
        ''' degrees through Find_VALatX. If the lookup fails, it returns 0. For sand the angle is
        ''' capped at 40 even where the table goes up to 45.
        ''' </summary>
        Public Function Return_FrictionAngle_FHWA(ByRef qcByPa As Double, ByRef OptIsSand As Boolean) As Double
            Dim MyYA(5) As Double
            Dim MyYB(5) As Double
            Dim MyInd As Integer

            MyYA(0) = 0 'tsf or MPa (compress strength)
            MyYB(0) = 0 'svo

            MyYA(1) = 10
            MyYB(1) = 22

            MyYA(2) = 20
            MyYB(2) = 30

            MyYA(3) = 40
            MyYB(3) = 35

            MyYA(4) = 120
            MyYB(4) = 40

            MyYA(5) = 200
            MyYB(5) = 45

            Dim MyV As Double
            If Find_VALatX(MyYA, MyYB, qcByPa, MyV, MyInd) = True Then
                Return_FrictionAngle_FHWA = MyV
                If OptIsSand Then
                    Return_FrictionAngle_FHWA = Min(Return_FrictionAngle_FHWA, 40)
                End If
            Else
                Return_FrictionAngle_FHWA = 0
            End If
        End Function
        'The model for gammas in Terms of friction ratio(%) and Qt

        Public Function EstimateGammaSoil(ByRef Rf As Double, ByRef qt As Double, ByRef pa As Double, ByRef gammaw As Double) As Double
            ' Rf and qt/pa must be positive for Log10. For example, Rf = 1 and qt/pa = 100 give 0
            ' + 0.72 + 1.236 = 1.956, so gamma ≈ 1.96·gammaw.
            EstimateGammaSoil = (0.27 * Log10(Rf) + 0.36 * Log10(qt / pa) + 1.236) * gammaw
        End Function
        ''' <summary>
        ''' Net cone resistance divided by the cone factor: qT = 1000, sigmaV = 100 and Nkt = 15
        ''' give Su = 60 in the same stress units.
        ''' </summary>
        Public Function EstimateSu(ByRef qT As Double, ByRef sigmaV As Double, ByRef Nkt As Double) As Double
            Return (qT - sigmaV) / Nkt
        End Function
        ''' <summary>
        ''' SigmaVE cancels, so the result matches the three-argument overload unless SigmaVE is 0,
        ''' which gives 0/0 = NaN.
        ''' </summary>
        Public Function EstimateSu(ByRef qT As Double, ByRef sigmaV As Double, ByRef Nkt As Double, ByRef SigmaVE As Double) As Double
            Return SigmaVE * (qT - sigmaV) / (SigmaVE * Nkt)
        End Function
        ''' <summary>
        ''' Angle in degrees. For example, qT − svo = 10000, svoeff = 100 and satm = 100 give a
        ''' ratio of 10000/100 = 100, so 17.6 + 11·2 = 39.6°.
        ''' </summary>
        Public Function Estimate_FrictionMayne2006(ByRef qT As Double, ByRef svo As Double, ByRef svoeff As Double, ByRef satm As Double) As Double
            Return 17.6 + 11 * Math.Log10((qT - svo) / Math.Sqrt(svoeff * satm)) 'Significant in permanent slightly kaolinite clays Ip>10 and Su/svoe>0.6
        End Function
        ''' <summary>
        ''' Sensitivity is 7/Fr, so Fr = 2 gives 3.5. A zero or negative Fr falls back to 1 to avoid
        ''' dividing by zero.
        ''' </summary>
        Public Function EstimateSoilSensitivityIndex(ByRef Fr As Double) As Double
            EstimateSoilSensitivityIndex = 1
            If Fr > 0 Then EstimateSoilSensitivityIndex = 7 / Fr
        End Function
        Public Function EstimateSuRemolded(ByRef Fr As Double, ByRef Suo As Double) As Double
            ' Equals Suo divided by the sensitivity 7/Fr, limited so the remolded strength never
            ' exceeds Suo. For example, Fr = 2 gives 0.286·Suo, while any Fr ≥ 7 gives Suo.
            Return Suo * Min(Fr / 7.0#, 1.0#)
        End Function
        Public Function EstimateOCR(ByRef MyCPTslType As Integer, ByRef Qt As Double, ByRef N160 As Double, ByRef SOILTYP As Integer, ByRef SVe1 As Double, ByRef MyI As ProjectInformation, ByRef MyFR As Double) As Double
            EstimateOCR = 1
            ' Fine-grained zones use a power law in normalised resistance clipped to 1…9. For
            ' example, Qt = 10 gives 0.25·17.78 ≈ 4.45.
            If MyCPTslType = 3 Or MyCPTslType = 4 Or MyCPTslType = 9 Then
                EstimateOCR = 0.25 * Qt ^ 1.25
                EstimateOCR = Max(EstimateOCR, 1)
                EstimateOCR = Min(EstimateOCR, 9)
            Else
                ' Other zones use the SPT-based correlation and are then capped at 0.75 times the
                ' Rankine passive coefficient for angle MyFR.
                EstimateOCR = Estimate_OCR_FrictionalSoils_Mayne_SPT(N160, SOILTYP, SVe1)
                EstimateOCR = Min(EstimateOCR, 0.75 * Rankine_Kp(MyFR, False))
            End If
        End Function
        Public Function EstimateKo(ByRef MyCPTslType As Integer, ByRef qt As Double, ByRef MySVE As Double, ByRef MySVT As Double, ByRef N60 As Double, ByRef Patm As Double, ByRef MyI As ProjectInformation) As Double
            ' Zones 1, 2 and numbers outside 1–9 keep the default 0.5.
            EstimateKo = 0.5
            Select Case MyCPTslType
                Case 3, 4, 9
                    ' For example, qt = 1000, MySVT = 100 and MySVE = 60 give 0.1·900/60 = 1.5.
                    EstimateKo = 0.1 * (qt - MySVT) / MySVE
                Case 5, 6, 7, 8
                    ' A temporary Soil only carries the Mayne 2006 friction angle and the
                    ' soil-type switch into the SPT-based Ko–OCR correlation.
                    Dim MySL As New Soil(False)
                    MySL.SoilType = 0
                    MySL.FR = Me.Estimate_FrictionMayne2006(qt, MySVT, MySVE, Patm)
                    If MyCPTslType = 5 Then MySL.SoilType = 2 'to use coarse soils formula for KoOCR
                    EstimateKo = Estimate_KoOCR_FrictionalSoils_Mayne_SPT(N60, MySL.FR, MySL, MySVE, False, MyI)
            End Select
        End Function
        Public Function EstimateFrSands(ByRef qc As Double, ByRef MySVE As Double, ByRef isRad As Boolean) As Double
            'FR According to Kulhasek adaptation in hyperbolic model
            EstimateFrSands = 1 / 2.68 * (Log10(qc / MySVE) + 0.29)
            ' Arctangent of (log10(qc/σ'v) + 0.29)/2.68. For example, qc/MySVE = 100 gives
            ' 2.29/2.68 ≈ 0.854, so ≈ 0.707 rad ≈ 40.5°. The result stays in radians unless isRad
            ' is False.
            EstimateFrSands = ATan(EstimateFrSands)
            If Not isRad Then EstimateFrSands *= 180 / PI
        End Function

        Public Function EstimateFR(ByRef MyCPTslType As Integer, ByRef qt As Double, ByRef MySVE As Double, ByRef MySVT As Double, ByRef N60 As Double, ByRef Patm As Double) As Double
            ' Friction angle in degrees, with fixed values for zones 2, 3, 4 and 9. Zone 1 and
            ' numbers outside 1–9 leave FR at 0.
            Dim FR As Double
            Select Case MyCPTslType
                Case 3, 4
                    FR = 26 'midle of hasanli claye silt
                Case 9
                    FR = 28
                Case 2
                    FR = 12
                Case 5, 6, 7, 8
                    FR = Estimate_FrictionMayne2006(qt, MySVT, MySVE, Patm)
                Case Else
            End Select
            EstimateFR = FR
        End Function

        Public Function N60_SPT(ByRef qt As Double, ByRef MyIc As Double, ByRef MyI As ProjectInformation)
            ' Atmospheric pressure is 101 in SI units and is scaled by the ratio of UnitConvert
            ' factors for other unit systems.
            Dim Pa As Double = 101
            If MyI.UnitSystem <> UnitSystem.SI Then Pa = Pa * UnitConvert(1).S / UnitConvert(MyI.UnitSystem - 1).S
            ' Limiting Ic/4.6 to 0.99 keeps the divisor at least 0.085, and the result is capped
            ' at 250. For example, qt/Pa = 100 and Ic = 2.3 give 100/(8.5·0.5) ≈ 23.5.
            N60_SPT = Min(qt / Pa / (8.5 * (1 - Min(MyIc / 4.6, 0.99))), 250)
        End Function

        Public Function ReturnCPTsoilDescriptions(ByVal MySBTN As Integer) As String
            ' Zone numbers outside 1–9 return "N/A".
            ReturnCPTsoilDescriptions = "N/A"
            Select Case MySBTN
                Case 1
                    ReturnCPTsoilDescriptions = "Sensitive fine grained"
                Case 2
                    ReturnCPTsoilDescriptions = "Organic soils clay"
                Case 3
                    ReturnCPTsoilDescriptions = "Clays, silty clay to clay"
                Case 4
                    ReturnCPTsoilDescriptions = "Silt mixtures, clayey silt to silty clay"
                Case 5
                    ReturnCPTsoilDescriptions = "Silty sand to sandy silt"
                Case 6
                    ReturnCPTsoilDescriptions = "Clean sand to silty sand"
                Case 7
                    ReturnCPTsoilDescriptions = "Gravelly sand to dense sand"
                Case 8
                    ReturnCPTsoilDescriptions = "Very stiff sand to clayey sand"
                Case 9
                    ReturnCPTsoilDescriptions = "Very stiff fine grained"
            End Select
        End Function

        Public Function ReturnColorBasedOnSBTn(ByRef MySBTN As Integer) As System.Drawing.Color
            ' Zone numbers outside 1–9 return a default Color value.
            ReturnColorBasedOnSBTn = New System.Drawing.Color
            Select Case MySBTN
                Case 1
                    ReturnColorBasedOnSBTn = System.Drawing.Color.Red
                Case 2
                    ReturnColorBasedOnSBTn = System.Drawing.Color.BurlyWood
                Case 3
                    ReturnColorBasedOnSBTn = System.Drawing.Color.CornflowerBlue
                Case 4
                    ReturnColorBasedOnSBTn = System.Drawing.Color.Maroon
                Case 5
                    ReturnColorBasedOnSBTn = System.Drawing.Color.LightGreen
                Case 6
                    ReturnColorBasedOnSBTn = System.Drawing.Color.SandyBrown
                Case 7
                    ReturnColorBasedOnSBTn = System.Drawing.Color.Brown
                Case 8
                    ReturnColorBasedOnSBTn = System.Drawing.Color.Gray
                Case 9
                    ReturnColorBasedOnSBTn = System.Drawing.Color.LightGray
            End Select
        End Function


        Public Sub ConvertUnit_CPTpoint(ByRef ConvL As Double, ByRef ConvQc As Double, ByRef Convfs As Double, ByRef ConvU As Double, ByRef PT As CPT_RAW_DATA)
        End Sub
        '        SoilType            0: General 1:Clay, 2: Sand, 3:Silt, 4:Friable Rock
        ' IsUndrained        0: Drained, 1:Undrained
        ' name               name ofr the layer
        ' gt                 wet unit weight
        ' gd                 dry unit weight
        ' FR                 fricition angle (phi)
        ' c,su               cohesion, undrained shear strength
        ' E                  deformation modulus
        ' qC
        ' KoNC               Isotropic state of in-situ horizntal stress
        ' OCR                Over Consolidation Ratio
        ' v                  Poisson ratio
        ' Kx, Kz             horizontal and vertical permiabilities
        ' KaP, KoP, KpP      Active, rest and passive coeff. based on peak strength
        ' KaCV, KpCV         Active, rest and passive coeff. based on constant volume conditions
        Public Sub AdjustSoilProp(ByRef MySL As Soil, ByRef MyI As ProjectInformation, Optional IsRad As Boolean = False, Optional OptAdjustE As Boolean = True, Optional OptAdjustKoOCR As Boolean = True)
            ' The layer name combines the zone description with the bottom depth rounded to three
            ' decimals and the length unit. Because SoilType comes from ReturnGeneralSoilType, it
            ' is only ever 0 or 1 here.
            MySL.Name = SBTnDescription & "@" & Math.Round(EndDepth, 3) & MyI.UnitL
            MySL.SoilType = ReturnGeneralSoilType(SBTn)

            ' Every layer built here is marked undrained with zero cohesion, and the dry and wet
            ' weights and the peak, constant-volume and working friction angles all take the same
            ' mean value.
            MySL.IsUndrained = True
            MySL.gd = MeanGamma
            MySL.gt = MeanGamma
            MySL.FR = MeanPhi
            MySL.FRcv = MySL.FR
            MySL.FRpeak = MySL.FR
            MySL.c = 0
            MySL.Su = MeanSu
            MySL.qC = MyData.qt
            MySL.qS = MyData.fs
            '                           'choose an option to update
            If OptAdjustE Then
                MySL.E = MeanEs
                MySL.Pref = SVeffect
            End If
            If OptAdjustKoOCR Then
                MySL.OCR = MeanOCR
                If MySL.SoilType = 1 Then
                    MySL.nOCR = 0.8
                Else
                    ' The OCR exponent is 0.8 for clay and sin φ otherwise.
                    MySL.nOCR = Sin(MySL.FR * PI / 180)
                End If
                ' At-rest coefficient 1 − sin φ: φ = 30° gives 0.5.
                MySL.KoNC = 1 - Sin(MySL.FR * PI / 180)
            End If
            Select Case MySL.SoilType
                Case Soils.soiltype.Clay
                    MySL.v = 0.45
                Case Soils.soiltype.Fill
                    MySL.v = 0.45
                    If MySL.FR <= 30 Then MySL.v = 0.5
                Case Soils.soiltype.Sand
                    MySL.v = 0.35
                Case Soils.soiltype.Silt
                    MySL.v = 0.3
                ' Poisson's ratio falls in steps as φ rises: φ = 34° gives 0.45, and φ = 42° gives
                ' 0.35.
                Case Soils.soiltype.General
                    MySL.v = 0.4
                    If MySL.FR <= 32 Then MySL.v = 0.5
                    If MySL.FR > 32 And MySL.FR <= 36 Then MySL.v = 0.45
                    If MySL.FR > 36 And MySL.FR <= 40 Then MySL.v = 0.4
                    If MySL.FR > 40 Then MySL.v = 0.35
            End Select

            MySL.nSPT = MeanN60
            ' Active and passive coefficients at peak are also stored as the constant-volume
            ' values, matching FRcv = FR above.
            MySL.KaP = Rankine_Ka(MySL.FR, False)
            MySL.KaCV = MySL.KaP
            MySL.KpP = Rankine_Kp(MySL.FR, False)
            MySL.KpCV = MySL.KpP

            MySL.Kz = EstimatePermeability(MyData.Ic, MyI, SBTn)
            ' Horizontal permeability is taken as three times the vertical value.
            MySL.Kx = MySL.Kz * 3

        End Sub

        Public Function EstimatePermeability(ByRef MyIC As Double, ByRef MyI As ProjectInformation, ByRef MySBTn As Integer) As Double
            ' Between Ic 1 and 4 permeability follows two exponential fits, and at Ic = 3.27 their
            ' exponents nearly meet (−8.99 and −9.00). For example, Ic = 2 gives 3.28·10^−5.128 ≈
            ' 2.44e-5 before the unit factor.
            If MyIC > 1 And MyIC <= 3.27 Then
                EstimatePermeability = 3.28 * 10 ^ (0.952 - 3.04 * MyIC)
                ' Results from the fits are multiplied by ft_m for every unit system except
                ' ImperialUS.
                If MyI.UnitSystem <> UnitSystem.ImperialUS Then EstimatePermeability = EstimatePermeability * ft_m
            ElseIf MyIC > 3.27 And MyIC < 4 Then
                EstimatePermeability = 3.28 * 10 ^ (-4.52 - 1.37 * MyIC)
                If MyI.UnitSystem <> UnitSystem.ImperialUS Then EstimatePermeability = EstimatePermeability * ft_m
            Else
                ' Outside that Ic range, a fixed value per zone is used. Zone numbers outside 1–9
                ' leave the result at 0.
                Select Case MySBTn
                    Case 1
                        'SBTn =  1  Sensitive fine grained
                        EstimatePermeability = 1 / (1000000)
                    Case 2
                        'SBTn =  2   Organic soils clay
                        EstimatePermeability = 1 / (1000000)
                    Case 3
                        'SBTn =  3   Clays, silty clay to clay
                        EstimatePermeability = 1 / (10000000)
                    Case 4
                        'SBTn =  4   Silt mixtures, clayey silt to silty clay
                        EstimatePermeability = 1 / (100000000)
                    Case 5
                        'SBTn =  5   Cohesive soils, sandy soil to clayey sand
                        EstimatePermeability = 1 / (100000)
                    Case 6
                        'SBTn =  6   Sands, clean sand to silty sand
                        EstimatePermeability = 1 / (1000000)
                    Case 7
                        'SBTn =  7   Dense sand to gravelly sand
                        EstimatePermeability = 1 / (10000)
                    Case 8
                        'SBTn =  8   Stiff sand to clayey sand
                        EstimatePermeability = 1 / (100000)
                    Case 9
                        'SBTn =   9   Very stiff fine grained
                        EstimatePermeability = 1 / (1000000)
                End Select
                ' The tabulated values are the opposite way round: they are multiplied by 3.28
                ' only for ImperialUS.
                If MyI.UnitSystem = UnitSystem.ImperialUS Then EstimatePermeability = EstimatePermeability * 3.28
            End If
        End Function

    End Class

    ''' <summary>
    ''' Holds one depth reading of cone data. AdjustSoilProp copies qt and fs into the Soil record,
    ''' and EstimatePermeability reads Ic.
    ''' </summary>
    Structure CPT_RAW_DATA
        Public qc As Double
        Public fs As Double
        Public qt As Double
        Public u2 As Double
        Public Rf As Double
        Public Q_t As Double 'qT = Qc + (1-A) u2
        Public Q_tn As Double
        Public D_u As Double
        Public Bq As Double 'Bq = Δu / (qt — σv)
        Public Fratio As Double 'Friction ratio
        Public St As Double
        Public Ic As Double
    End Structure


End Module
