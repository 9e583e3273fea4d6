' Reads one CPT log interval's stored results from XML, converts raw readings from import units
' into the project's units, and turns a single raw cone reading into a soil behaviour type and
' estimated soil parameters. ProcessDataPoint drives the work. It repeats the normalisation of
' cone resistance and friction ratio until the behaviour index Ic settles, then classifies the
' point with returnCPTsoilType and its three region tests. It then passes those values to the
' estimation routines of the imported modules. Results go into the instance's Mean/StdDev fields
' and, in place, into the raw-data record passed by reference.
Imports HelixPile.Mod_Math
Imports HelixPile.ModMain
Imports HelixPile.MODsoils
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_SPT
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports System.Xml

Partial Module MOD_ImportCPT


    Partial Public Class CPTlogPoint

        ''' <summary>
        ''' Matches each child element by its local name and parses the text with CDbl/CInt. These
        ''' follow the current culture's number format and throw on non-numeric text. Unknown
        ''' elements are ignored, and fields with no element keep their current values.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xL As XmlNode)
            'reads from XML database file
            For Each Nod As XmlNode In xL.ChildNodes
                Select Case Nod.LocalName
                    Case "StartDepth"
                        StartDepth = CDbl(Nod.InnerText)
                    Case "EndDepth"
                        EndDepth = CDbl(Nod.InnerText)
                    Case "MeanQt"
                        MeanQt = CDbl(Nod.InnerText)
                    Case "StdDevQt"
                        StdDevQt = CDbl(Nod.InnerText)
                    Case "MeanFriction"
                        MeanFriction = CDbl(Nod.InnerText)
                    Case "StdDevFriction"
                        StdDevFriction = CDbl(Nod.InnerText)
                    Case "MeanIc"
                        MeanIc = CDbl(Nod.InnerText)
                    Case "SBTn"
                        SBTn = CInt(Nod.InnerText)
                    Case "SBTnDescription"
                        SBTnDescription = Nod.InnerText
                    Case "MeanKsbt"
                        MeanKsbt = CDbl(Nod.InnerText)
                    Case "StdDevKsbt"
                        StdDevKsbt = CDbl(Nod.InnerText)
                    Case "MeanN60"
                        MeanN60 = CDbl(Nod.InnerText)
                    Case "StdDevN60"
                        StdDevN60 = CDbl(Nod.InnerText)
                    Case "MeanEs"
                        MeanEs = CDbl(Nod.InnerText)
                    Case "StdDevEs"
                        StdDevEs = CDbl(Nod.InnerText)
                    Case "MeanDr"
                        MeanDr = CDbl(Nod.InnerText)
                    Case "StdDevDr"
                        StdDevDr = CDbl(Nod.InnerText)
                    Case "MeanPhi"
                        MeanPhi = CDbl(Nod.InnerText)
                    Case "StdDevPhi"
                        StdDevPhi = CDbl(Nod.InnerText)
                    Case "MeanM"
                        MeanM = CDbl(Nod.InnerText)
                    Case "StdDevM"
                        StdDevM = CDbl(Nod.InnerText)
                    Case "MeanG0"
                        MeanG0 = CDbl(Nod.InnerText)
                    Case "StdDevG0"
                        StdDevG0 = CDbl(Nod.InnerText)
                    Case "MeanSu"
                        MeanSu = CDbl(Nod.InnerText)
                    Case "StdDevSu"
                        StdDevSu = CDbl(Nod.InnerText)
                    Case "MeanSuRatio"
                        MeanSuRatio = CDbl(Nod.InnerText)
                    Case "StdDevSuRatio"
                        StdDevSuRatio = CDbl(Nod.InnerText)
                    Case "MeanOCR"
                        MeanOCR = CDbl(Nod.InnerText)
                    Case "StdDevOCR"
                        StdDevOCR = CDbl(Nod.InnerText)

                    Case "MeanGamma"
                        MeanGamma = CDbl(Nod.InnerText)
                    Case "StdDevGamma"
                        StdDevGamma = CDbl(Nod.InnerText)
                    Case "Ko"
                        Ko = CDbl(Nod.InnerText)
                    Case "SVt"
                        SVt = CDbl(Nod.InnerText)
                    Case "Ustatic"
                        Ustatic = CDbl(Nod.InnerText)
                    Case "SVeffect"
                        SVeffect = CDbl(Nod.InnerText)

                        'MyData
                    Case "MyData.qc"
                        ' Dotted names such as MyData.qc are matched literally as element names
                        ' and fill the nested raw-data record.
                        MyData.qc = CDbl(Nod.InnerText)
                    Case "MyData.fs"
                        MyData.fs = CDbl(Nod.InnerText)
                    Case "MyData.qt"
                        MyData.qt = CDbl(Nod.InnerText)
                    Case "MyData.u2"
                        MyData.u2 = CDbl(Nod.InnerText)
                    Case "MyData.Rf"
                        MyData.Rf = CDbl(Nod.InnerText)
                    Case "MyData.Q_t"
                        MyData.Q_t = CDbl(Nod.InnerText)
                    Case "MyData.Q_tn"
                        MyData.Q_tn = CDbl(Nod.InnerText)
                    Case "MyData.D_u"
                        MyData.D_u = CDbl(Nod.InnerText)
                    Case "MyData.Bq"
                        MyData.Bq = CDbl(Nod.InnerText)
                    Case "MyData.Fratio"
                        MyData.Fratio = CDbl(Nod.InnerText)
                    Case "MyData.St"
                        MyData.St = CDbl(Nod.InnerText)
                    Case "MyData.Ic"
                        MyData.Ic = CDbl(Nod.InnerText)

                End Select
            Next

        End Sub


        ''' <summary>
        ''' Picks target unit codes from the project unit system, then converts depths and raw
        ''' pressures in place from the import codes. Every system except SI300 keeps the defaults
        ''' (length 1, pressures 2), because its Case branch is empty; SI300 uses code 0 for all
        ''' three.
        ''' </summary>
        Public Sub ConvertUnitsFromImportToLocal(ByVal Unit_D As Integer, ByVal Unit_Qc As Integer, ByVal Unit_fs As Integer, ByVal Unit_u2 As Integer, ByRef MyI As ProjectInformation)

            Dim Unit_qt As Integer = 1
            Dim Unit_qcLocal As Integer = 2
            Dim Unit_u21 As Integer = 2

            Select Case MyI.UnitSystem

                Case eUnitSystem.SI300
                    Unit_qt = 0
                    Unit_qcLocal = 0
                    Unit_u21 = 0
                Case eUnitSystem.USCS400
                Case eUnitSystem.FR500
                Case eUnitSystem.UK600
                Case eUnitSystem.BR700

            End Select

            ' Unit_qt is used as the length target. qt and qc are both converted from the
            ' cone-resistance import unit, and sleeve friction goes to the same target as cone
            ' resistance.
            Dim Unit_FS2 As Integer
            Unit_FS2 = Unit_qcLocal
            StartDepth = CPTlog.ConvertLength(StartDepth, Unit_D, Unit_qt)
            EndDepth = CPTlog.ConvertLength(EndDepth, Unit_D, Unit_qt)
            MyData.qt = CPTlog.ConvertPressure(MyData.qt, Unit_Qc, Unit_qcLocal)
            MyData.qc = CPTlog.ConvertPressure(MyData.qc, Unit_Qc, Unit_qcLocal)
            MyData.fs = CPTlog.ConvertPressure(MyData.fs, Unit_fs, Unit_FS2)
            MyData.u2 = CPTlog.ConvertPressure(MyData.u2, Unit_u2, Unit_u21)

        End Sub


        ''' <summary>
        ''' MySVT and MySVE are the total and effective vertical stress used to normalise the
        ''' reading. P is updated in place (qt, Q_t, Fratio, Ic, Rf, St), while the estimates go
        ''' into this instance's fields.
        ''' </summary>
        Public Sub ProcessDataPoint(ByRef P As CPT_RAW_DATA, ByRef MySVE As Double, ByRef MySVT As Double, ByRef MyI As ProjectInformation, ByRef gammaW As Double, ByRef Nkt As Double)
            Dim i As Integer
            ' qt starts as the uncorrected qc; the pore-pressure correction is only applied inside
            ' the loop once Ic exceeds 2.05.
            P.qt = P.qc

            ' With no positive reading the point is left unclassified, and every estimate field
            ' keeps its previous value.
            If P.qc <= 0 And P.fs <= 0 And P.u2 <= 0 Then
                Exit Sub
            End If

            'quick assessment of SBT
            'iterate to get normalized q and f and final SBT index

            Dim iterations As Integer = 50
            ' Seeded with 6 so the first tolerance test fails unless the first Ic happens to lie
            ' within 0.05 of it.
            Dim ICprev As Double = 6 '    6 is too big a value
            Const tol As Double = 0.05
            Do
                i = i + 1
                ' Both helpers return 0 when the stress they divide by is not positive.
                P.Q_t = Calculate_Q_t(P.qt, MySVT, MySVE)
                P.Fratio = Calculate_FratioPercent(P.fs, P.qt, MySVT)
                ' Zero friction is nudged to 0.01 because CalculateIC takes its Log10. A negative
                ' Q_t or Fratio ends the loop, keeping the last computed Ic.
                If P.Fratio = 0 Then P.Fratio = 0.01
                If P.Fratio < 0 Then Exit Do
                If P.Q_t < 0 Then Exit Do
                P.Ic = CalculateIC(P.Q_t, P.Fratio)

                ' i is incremented before this test, so at most 51 passes compute Ic.
                If i > iterations Then Exit Do
                If VAL_IsWithinTolerance(ICprev, P.Ic, tol) Then Exit Do

                ' The stored Ic is the average of the previous and new values. For example, ICprev
                ' 6 and computed 2.0 give 4.0, which becomes ICprev for the next pass's tolerance
                ' test.
                P.Ic += 0.5 * (ICprev - P.Ic)
                ICprev = P.Ic
                ' Above 2.05, qt is rebuilt from qc as qc + 0.225·u2; for example, qc 100 and u2
                ' 20 give 104.5. Because it starts from qc each pass, the correction never
                ' accumulates.
                If P.Ic > 2.05 Then
                    P.qt = Calculate_qt(P.qc, P.u2, 0.775)
                End If

            Loop

            ' Captured before classification, because returnCPTsoilType may overwrite P.Ic with 1
            ' through its ByRef argument.
            MeanIc = P.Ic

            ' Atmospheric reference in kPa. Other systems rescale it by the ratio of UnitConvert's
            ' kPa scale factor to that of the entry at the unit-system value minus one.
            Dim ATM_kpa As Double = 101.0
            If MyI.UnitSystem <> eUnitSystem.SI300 Then
                ATM_kpa *= (UnitConvert(eUnits.kPa).S / UnitConvert(MyI.UnitSystem - 1).S)
            End If

            SBTn = returnCPTsoilType(P.Ic, P.Q_t, P.Fratio)
            SBTnDescription = ReturnCPTsoilDescriptions(SBTn)

            'Estimates Rf, Gamma and phi, OCR, Dr, phi, M, G0, Su
            P.Rf = Calculate_Rf(P.fs, P.qt)
            ' Rf is floored at 0.01, so zero or negative friction never reaches the gamma
            ' estimate.
            MeanGamma = EstimateGammaSoil(Max(P.Rf, 0.01), P.qt, ATM_kpa, gammaW)

            ' Undrained strength and sensitivity are estimated only for classes 1–4 and 9; every
            ' other class gets zero.
            If SBTn < 5 Or SBTn = 9 Then
                MeanSu = EstimateSu(P.qt, MySVT, Nkt, MySVE)

                P.St = EstimateSoilSensitivityIndex(P.Fratio) '   sensitivity
            Else
                MeanSu = 0
                P.St = 0
            End If

            Dim MainSoilType As Integer = ReturnGeneralSoilType(SBTn)

            If Me.EndDepth > 44 Then
                MeanN60 = 0
            End If
            ' This assignment replaces any earlier N60, and negative estimates are clamped to 0.
            MeanN60 = N60_SPT(P.qt, P.Ic, MyI)
            If MeanN60 < 0 Then MeanN60 = 0
            ' Uses the SVeffect field rather than the MySVE argument, so that field must already
            ' hold this point's effective stress.
            Dim N160 As Double = SPT_N1_60(MainSoilType, MeanN60, SVeffect, MyI)
            MeanPhi = EstimateFR(SBTn, P.qt, MySVE, MySVT, MeanN60, ATM_kpa)
            ' MeanPhi is computed first because the OCR estimate takes it as input.
            MeanOCR = EstimateOCR(SBTn, P.Q_t, N160, MainSoilType, SVeffect, MyI, MeanPhi)

            Ko = EstimateKo(SBTn, P.Q_t, MySVE, MySVT, MeanN60, ATM_kpa, MyI)

            ' A non-finite Ko falls back to 1 − sin(phi), with phi converted to radians through
            ' RAD.
            If Double.IsInfinity(Ko) Or Double.IsNaN(Ko) Then Ko = 1 - Sin(RAD(MeanPhi))

            Dim T As New SPT_Record
            MeanEs = T.SetElasticityFromSPT(MainSoilType, MeanN60, MyI)

        End Sub


        ''' <summary>CONE RESISTANCE CORRECTED FOR PORE PRESSURE EFFECTS ON THE SHOULDERS OF THE CONE
        ''' (ROBERTSON AND CAMPANELLA, 1983)</summary>
        ''' <param name="MyQC">Cone Resistance in Bars</param>
        ''' <param name="myU2">P2 [Measured] Pore Pressure in Bars</param>
        ''' <param name="alpha">The Area Ratio of the Cone, a, Typically Ranges from 
        ''' 0.70 for Small Cones to 0.85 for Large Cones
        ''' </param>
        ''' <returns></returns>
        ''' <remarks>qt= qc + u2 (1-a)</remarks>
        Public Shared Function Calculate_qt(ByRef MyQC As Double, ByRef myU2 As Double, Optional alpha As Double = 0.775) As Double
            ' For example, qc 100, u2 10 and alpha 0.775 give 100 + 10·0.225 = 102.25.
            Return MyQC + myU2 * (1 - alpha)
        End Function

        ''' <summary>Based on the area ratio
        ''' of the cone geometry, (Campanella and Robertson (1981)
        ''' </summary>
        ''' <param name="MyQT">Cone Resistance in Bars</param>
        ''' <param name="myU2">P2P Pore Pressure in Bars</param>
        ''' <param name="alpha">The Area Ratio of the Cone, a, Typically Ranges from 
        ''' 0.70 for Small Cones to 0.85 for Large Cones
        ''' </param>
        ''' <returns></returns>
        Public Shared Function Calculate_qc(ByRef MyQT As Double, ByRef myU2 As Double, Optional alpha As Double = 0.775) As Double
            ' Inverse of Calculate_qt: with the same u2 and alpha, it returns the original qc up
            ' to rounding.
            Return MyQT - myU2 * (1 - alpha)
        End Function

        ''' <summary>CORRECTING FOR THE NET AREA EFFECT ON TUBE CONES
        ''' (ROBERTSON AND CAMPANELLA, 1983)</summary>
        ''' <param name="Myfs"></param>
        ''' <param name="myU2">Pore Pressure at Shoulder in Bars</param>
        ''' <param name="myU3">Pore Pressure at Rear of Tube in Bars</param>
        ''' <param name="Asb">Area of Shoulder in mm2</param>
        ''' <param name="Ast">Area of Stem of Tube mm2</param>
        ''' <param name="As1">Area of Shaft in mm2</param>
        ''' <returns>Corrected FS in Bars</returns>
        ''' <remarks>This correction, indicated for tube cones without subtip porous elements,
        '''             is given in Table 2 (Kulhawy and Mayne 1990). It can be calculated from:
        '''             fs = f-s -(u2 {Asb} - u3 {Ast}/ A {s1} )</remarks>
        Public Function Calculate_ft(ByRef Myfs As Double, ByRef myU2 As Double, ByRef myU3 As Double,
                                     ByRef Asb As Double, ByRef Ast As Double, ByRef As1 As Double) As Double
            ' For example, fs 1, u2 2, Asb 10, u3 1, Ast 5 and As1 100 give 1 − (20 − 5)/100 =
            ' 0.85. An As1 of 0 yields an infinite or NaN result, because Double division does not
            ' throw.
            Return Myfs - ((myU2 * Asb) - (myU3 * Ast)) / As1
        End Function

        Public Function Calculate_Q_t(ByRef qt As Double, ByRef SigmaVoT As Double, ByRef SigmaVoEff As Double) As Double
            ' For example, qt 5000, total stress 100 and effective stress 60 give 4900/60 ≈ 81.67.
            ' When effective stress is not positive, the function falls through and returns 0.
            If SigmaVoEff > 0 Then Return (qt - SigmaVoT) / SigmaVoEff
        End Function

        Public Function Calculate_FratioPercent(ByRef MyFs As Double, ByRef myqt As Double, ByRef SigmaVoT As Double) As Double
            ' Friction as a percentage of net cone resistance; for example, fs 50, qt 5000 and
            ' stress 100 give 50/4900·100 ≈ 1.02. It returns 0 when total stress is not positive.
            If SigmaVoT > 0 Then Return (MyFs / (myqt - SigmaVoT)) * 100
        End Function

        Public Function Calculate_Rf(ByRef Myfs As Double, ByRef qt As Double) As Double
            ' Percentage of raw qt, with no stress subtracted; it returns 0 when qt is not
            ' positive.
            If qt > 0 Then Return Myfs / qt * 100
        End Function

        ''' <summary>
        ''' Multiplies a qt-dependent decay term by a term combining FRatio with a qt offset of
        ''' 21.6, then clamps the product into [0, 1].
        ''' </summary>
        Public Shared Function K_correctionU2U1(ByRef QtMPA As Double, FRatio As Double) As Double


            Dim Kup2U1V01 As Double = 0.91 * E ^ (-0.09 * QtMPA ^ 0.47)
            ' Sign·Abs^(1/3) is a signed real cube root; raising a negative Double to 1/3 directly
            ' gives NaN. At QtMPA 21.6 and FRatio 1 the terms are about 0.621 and 0.719, giving
            ' 0.447.
            Dim KU2U1Vo As Double = 1 / (1 + FRatio * (0.17 + 0.061 * Sign(QtMPA - 21.6) * Abs(QtMPA - 21.6) ^ (1 / 3))) - E ^ (-2 * FRatio)
            Dim Ku2U1 As Double = Kup2U1V01 * KU2U1Vo
            Ku2U1 = Min(Max(0.0, Ku2U1), 1.0)
            Return Ku2U1

        End Function

        ''' <summary>
        ''' Robertson-style index from normalised resistance and friction ratio. For example, Qtn
        ''' 100 and Fr 1 give sqrt(1.47² + 1.22²) ≈ 1.910.
        ''' </summary>
        Public Function CalculateIC(ByRef Qtn As Double, ByRef Fr As Double) As Double
            Try
                Return ((3.47 - Log10(Qtn)) ^ 2 + (Log10(Fr) + 1.22) ^ 2) ^ 0.5
            Catch ex As Exception
                ' Any exception during the calculation is reported as −1.
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Bands by Ic: above 3.6 is 2, then 3, 4, 5 and 6 at breaks 2.95, 2.6, 2.05 and 1.31, and
        ''' 1.31 or less is 7. A NaN Ic matches no band and stays −1 unless a region test applies.
        ''' For example, Ic 1.910 gives 6.
        ''' </summary>
        Public Function returnCPTsoilType(ByRef MyIC As Double, ByRef Qtn As Double, ByRef Fratio As Double) As Integer

            returnCPTsoilType = -1
            If MyIC > 3.6 Then returnCPTsoilType = 2
            If MyIC <= 3.6 And MyIC > 2.95 Then returnCPTsoilType = 3
            If MyIC <= 2.95 And MyIC > 2.6 Then returnCPTsoilType = 4
            If MyIC <= 2.6 And MyIC > 2.05 Then returnCPTsoilType = 5
            If MyIC <= 2.05 And MyIC > 1.31 Then returnCPTsoilType = 6
            If MyIC <= 1.31 Then returnCPTsoilType = 7

            ' A region test overrides the band, and class 1 also rewrites the caller's Ic to 1.
            ' Class 1 needs Fratio below 1.4 while classes 8 and 9 need at least 1.4, so their
            ' order cannot change the result.
            If BelongsToClass1Soil(Qtn, Fratio) Then
                MyIC = 1
                returnCPTsoilType = 1
            ElseIf BelongsToClass8Soil(Qtn, Fratio) Then
                returnCPTsoilType = 8
            ElseIf BelongsToClass9Soil(Qtn, Fratio) Then
                returnCPTsoilType = 9
            End If
        End Function

        ''' <summary>
        ''' Overload that derives Ic itself before classifying.
        ''' </summary>
        Public Function returnCPTsoilType(ByRef Qtn As Double, ByRef Fratio As Double) As Integer
            Dim IC As Double = CalculateIC(Qtn, Fratio)
            Return returnCPTsoilType(IC, Qtn, Fratio)
        End Function

        ''' <summary>
        ''' True for points on or below an ellipse centred at Fratio 0.1, Qtn 1, with semi-axes 1.3
        ''' and 9.5, inside Fratio &lt; 1.4 and Qtn &lt; 10.5. For example, Fratio 0.5 and Qtn 5
        ''' give a threshold of 9.5·sqrt(1 − (0.4/1.3)²) ≈ 9.04, and 4 ≤ 9.04 is true. A Fratio
        ''' below −1.2 makes Sqrt return NaN, and the test fails.
        ''' </summary>
        Public Function BelongsToClass1Soil(ByRef Qtn As Double, ByRef Fratio As Double)
            Dim Result As Boolean
            If Fratio < 1.4 And Qtn < 10.5 Then
                Dim xi As Double = Fratio - 0.1
                Dim yi As Double = Qtn - 1
                Dim a As Double = 1.4 - 0.1
                Dim b As Double = 9.5
                Dim SQuare As Double = 1 - (xi / a) ^ 2
                Dim ThresholdY As Double = b * Sqrt(SQuare)
                If yi <= ThresholdY Then Result = True
            End If
            Return Result
        End Function

        Public Function BelongsToClass8Soil(ByRef Qtn As Double, ByRef Fratio As Double)
            ' Classes 8 and 9 share this gate and the first boundary; they differ only in the
            ' final Fratio comparison.
            If Fratio < 1.4 Or Qtn < 56.5 Then Return False
            Dim fr_values As Double() = {1.4, 2.0, 3.0, 4.0, 5.0, 6.0, 8.0, 10.0}
            Dim fr_boundary As Double() = {1000.0, 400.0, 160.0, 91.0, 72.5, 65.0, 58.5, 56.5}
            Dim myYVal As Double
            ' The first table gives a minimum Qtn for the given Fratio, read through Find_VALatX;
            ' a failed lookup or a lower Qtn rejects the point.
            If Not Find_VALatX(fr_values, fr_boundary, Fratio, myYVal, 0) Then Return False
            If Qtn < myYVal Then Return False
            Dim F1_values As Double() = {1.4, 3.85, 4.0, 4.37, 4.65, 4.75}
            Dim F1_boundary As Double() = {24.0, 103.0, 120.0, 200.0, 400.0, 1000.0}
            ' The arrays are swapped here, giving a Fratio limit for the given Qtn. Class 8 lies
            ' at or below that limit.
            If Not Find_VALatX(F1_boundary, F1_values, Qtn, myYVal, 0) Then Return False
            If Fratio > myYVal Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Repeats the class 8 tests with the last comparison reversed, so any point passing both
        ''' lookups is exactly one of class 8 or class 9.
        ''' </summary>
        Public Function BelongsToClass9Soil(ByRef Qtn As Double, ByRef Fratio As Double)
            If Fratio < 1.4 Or Qtn < 56.5 Then Return False
            Dim fr_values As Double() = {1.4, 2.0, 3.0, 4.0, 5.0, 6.0, 8.0, 10.0}
            Dim fr_boundary As Double() = {1000.0, 400.0, 160.0, 91.0, 72.5, 65.0, 58.5, 56.5}
            Dim myYVal As Double
            If Not Find_VALatX(fr_values, fr_boundary, Fratio, myYVal, 0) Then Return False
            If Qtn < myYVal Then Return False
            Dim F1_values As Double() = {1.4, 3.85, 4.0, 4.37, 4.65, 4.75}
            Dim F1_boundary As Double() = {24.0, 103.0, 120.0, 200.0, 400.0, 1000.0}
            If Not Find_VALatX(F1_boundary, F1_values, Qtn, myYVal, 0) Then Return False
            If Fratio <= myYVal Then Return False
            Return True
        End Function

    End Class

End Module
