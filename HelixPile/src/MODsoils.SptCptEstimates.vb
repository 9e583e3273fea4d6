' Estimates soil parameters from SPT blow counts, cone resistance and stress, and reads a passive
' pressure coefficient from a tab-delimited table on disk. Each estimator stands alone: it applies
' a fitted formula, rescales constants or results between unit systems through UnitConvert with
' system 2 as the base, and often rounds or clamps. Overloads taking a MyXML_Result repeat the
' calculation while writing labelled equation lines for a report. The integer constants also serve
' as file number, row offsets and grid caps inside Kp_ButteeTable. Several functions write back
' through ByRef parameters (PA, RATIO, DR), so callers see those values change.
Partial Module MODsoils
    '******************* SOIL TYPES:
    Public Const ROCK_TYPE_Dolerite As Integer = 10
    ''' <summary>
    ''' Besides naming a rock type, 11 is the file number Kp_ButteeTable opens its table under, and
    ''' it closes file 11 before opening, so any other use of that number is closed too.
    ''' </summary>
    Public Const ROCK_TYPE_Diabase As Integer = 11
    Public Const ROCK_TYPE_Conglomerate As Integer = 20
    Public Const ROCK_TYPE_Dolomite As Integer = 22
    ''' <summary>
    ''' Kp_ButteeTable uses 23 as the spacing between delta blocks in its table and as the row where
    ''' reading stops when the delta ratio is 0; 20 is the offset from a block's first row to its
    ''' last start row, and 22 is the end row of the first block.
    ''' </summary>
    Public Const ROCK_TYPE_Chalk As Integer = 23
    Public Const ROCK_TYPE_Schist As Integer = 24
    Public Const ROCK_TYPE_Phyllite As Integer = 25

    ''' <summary>
    ''' Returns a passive coefficient from TABBUTEE_Table.TXT by resolving three directions in turn:
    ''' phi between two 2-degree columns, the ratio Bval/FRval between two rows, and delta/phi
    ''' between two row blocks. IsRad converts copies of the angles, so the ByRef inputs are not
    ''' changed. An exception leaves kp at its default of 1.0, and FRval = 0 also returns 1.0.
    ''' </summary>
    Public Function Kp_ButteeTable(ByRef Bval As Double, ByRef Dval As Double, ByRef FRval As Double, ByRef IsRad As Boolean, ByRef GetToHorizontalB As Boolean) As Double
        Dim Str As String
        Dim TextLine As Integer = Nothing
        Dim I As Integer
        Dim PHIstepNo As Integer
        Dim DELTAstepNo As Integer
        Dim StartCh As Integer
        Dim TestNo As Integer
        Dim FirstColumnLetter As Integer
        Dim LastColumnLetter As Integer
        Dim Checker As Integer
        Dim B() As String
        Dim kp As Double = 1.0

        Dim Bval2 As Double = Bval
        Dim Dval2 As Double = Dval
        Dim FRval2 As Double = FRval

        ' Table lookups and the phi grid work in degrees, so radian inputs are converted on the
        ' copies.
        If IsRad = True Then
            Bval2 *= 180 / Math.PI
            Dval2 *= 180 / Math.PI
            FRval2 *= 180 / Math.PI
        End If

        Try
            Dim FrictionAngleRatio As Double
            ' The delta/phi ratio selects the row block; a zero phi forces ratio 0 instead of
            ' dividing by zero.
            If FRval2 = 0 Then FrictionAngleRatio = 0 Else FrictionAngleRatio = Math.Abs(-Dval2 / FRval2)

            TestNo = ROCK_TYPE_Diabase
            Str = ParentDirectory
            Str += "TXTdata\TABBUTEE_Table.TXT"
            ' File 11 may still be open from an earlier failed call; closing it first keeps
            ' FileOpen from raising, and the empty Catch ignores the case where it was not open.
            Try
                FileClose(TestNo)
            Catch ex As Exception
            End Try

            FileOpen(TestNo, Str, OpenMode.Input)
            I = -1
            Do While EOF(TestNo) = False
                I += 1
                ReDim Preserve B(I)
                ' The appended tab ends the last field so GetString_SkipChar can count tabs up to
                ' it; each line also goes through Smart_DecimalStringReplace with the "."
                ' separator.
                B(I) = LineInput(TestNo) & vbTab
                Smart_DecimalStringReplace(B(I), ".")

                ' With ratio 0 only the first block (rows 2 to 22) is needed, so reading stops at
                ' row 23; any other ratio loads the whole file so later blocks exist.
                If FrictionAngleRatio = 0 And I = ROCK_TYPE_Chalk Then 'Column found:
                    StartCh = 2
                    PHIstepNo = ROCK_TYPE_Dolomite
                    Exit Do
                End If
            Loop   'Row found:
            TextLine = TextLine

            Dim AngleA As Double
            ' AngleA is Bval/phi, clamped to -1..1 to match the 21 rows of each block, which run
            ' from -1 to +1 in 0.1 steps.
            If FRval2 = 0 Then AngleA = 0 Else AngleA = Bval2 / FRval2
            AngleA = Math.Max(AngleA, -1)
            AngleA = Math.Min(AngleA, 1)

            ' Math.Floor truncates to the lower step. For example, 0.66 and 0.64 both give 6.
            ' The cap of 10 limits the ratio to 1.0.
            Dim DeltaStep1 As Integer = CInt(Math.Floor(FrictionAngleRatio / 0.1))
            Dim DeltaStep2 As Integer = CInt(DeltaStep1 + 1)
            DeltaStep1 = Math.Min(DeltaStep1, ROCK_TYPE_Dolerite)
            DeltaStep2 = Math.Min(DeltaStep2, ROCK_TYPE_Dolerite)
            Dim Delta1 As Double = 0.1 * DeltaStep1
            Dim Delta2 As Double = 0.1 * DeltaStep2

            ' Phi runs on a 2-degree grid read from field StepA+2. For phi = 31, Floor(15.5) = 15,
            ' so the columns are 30 and 32 degrees. Caps of 24 and 25 stop the grid at 48 and 50
            ' degrees.
            Dim StepA As Integer = CInt(Math.Floor(FRval2 / 2))
            StepA = Math.Min(StepA, ROCK_TYPE_Schist)
            Dim AngleA1 As Double = CInt(StepA * 2)
            Dim StepB As Integer = CInt(StepA + 1)
            StepB = Math.Min(StepB, ROCK_TYPE_Phyllite)
            Dim AngleA2 As Double = CInt(StepB * 2)

            'if angle B = 0 then..
            FirstColumnLetter = StartCh
            LastColumnLetter = PHIstepNo

            ' Blocks start at row 2 and repeat every 23 rows. For ratio 0.45, DeltaStep1 = 4 gives
            ' rows 94 to 114 and DeltaStep2 = 5 gives rows 117 to 137.
            If FrictionAngleRatio > 0 Then 'if Angle B<>0 THEN
                StartCh = 2 + (DeltaStep1 * ROCK_TYPE_Chalk)
                PHIstepNo = StartCh + ROCK_TYPE_Conglomerate
                'Column found:

                FirstColumnLetter = 2 + (DeltaStep2 * ROCK_TYPE_Chalk)
                LastColumnLetter = FirstColumnLetter + ROCK_TYPE_Conglomerate
                'Column found:
            End If
            TextLine = TextLine
            Dim Checker2 As Double
            Dim DeltaMin1 As Double
            Dim DeltaMax1 As Double
            Dim ValFromA1 As Double
            Dim ValFromA2 As Double
            Dim VAL1 As Double
            Dim VAL2 As Double
            Dim VAL3 As Double
            Dim VAL4 As Double
            Dim FinalVal As Double

            ' Row StartCh+k holds AngleA = -1 + 0.1k, and the first pair bracketing AngleA is
            ' taken; AngleA = 0.25 picks k = 12 (0.2) and k = 13 (0.3), reading the StepA and
            ' StepB columns from both rows.
            For TextLine = StartCh To PHIstepNo - 1
                DeltaMin1 = -1 + CDbl(TextLine - StartCh) * (0.1)
                DeltaMax1 = -1 + CDbl((TextLine + 1) - StartCh) * (0.1)
                If AngleA >= DeltaMin1 And AngleA <= DeltaMax1 Then
                    VAL1 = GetString_SkipChar(B(TextLine), 0, vbTab, vbTab, StepA + 2, Checker)
                    VAL2 = GetString_SkipChar(B(TextLine), 0, vbTab, vbTab, StepB + 2, Checker)
                    VAL3 = GetString_SkipChar(B(TextLine + 1), 0, vbTab, vbTab, StepA + 2, Checker)
                    VAL4 = GetString_SkipChar(B(TextLine + 1), 0, vbTab, vbTab, StepB + 2, Checker)
                    Exit For
                End If
            Next

            'second column found:
            DeltaMin1 = Math.Round(DeltaMin1, 1)
            DeltaMax1 = Math.Round(DeltaMax1, 1)
            ' Find_VALinBetweenX takes a target x then two (x, y) points: each row is first
            ' resolved at FRval2 between phi columns AngleA1 and AngleA2, then the two row values
            ' are resolved at AngleA.
            ValFromA1 = Find_VALinBetweenX(FRval2, AngleA1, VAL1, AngleA2, VAL2)
            ValFromA2 = Find_VALinBetweenX(FRval2, AngleA1, VAL3, AngleA2, VAL4)
            FinalVal = Find_VALinBetweenX(AngleA, DeltaMin1, ValFromA1, DeltaMax1, ValFromA2)
            Checker2 = FinalVal

            ' Repeats the lookup in the upper delta block; when both steps are capped at 10 (ratio
            ' 1.0 or more) the blocks coincide and Checker2 stays equal to FinalVal.
            If FirstColumnLetter <> StartCh Then
                For TextLine = FirstColumnLetter To LastColumnLetter - 1
                    DeltaMin1 = -1 + CDbl(TextLine - FirstColumnLetter) * (0.1)
                    DeltaMax1 = -1 + CDbl((TextLine + 1) - FirstColumnLetter) * (0.1)
                    If AngleA >= DeltaMin1 And AngleA <= DeltaMax1 Then
                        VAL1 = GetString_SkipChar(B(TextLine), 0, vbTab, vbTab, StepA + 2, Checker)
                        VAL2 = GetString_SkipChar(B(TextLine), 0, vbTab, vbTab, StepB + 2, Checker)
                        VAL3 = GetString_SkipChar(B(TextLine + 1), 0, vbTab, vbTab, StepA + 2, Checker)
                        VAL4 = GetString_SkipChar(B(TextLine + 1), 0, vbTab, vbTab, StepB + 2, Checker)
                        Exit For
                    End If
                Next
                ValFromA1 = Find_VALinBetweenX(FRval2, AngleA1, VAL1, AngleA2, VAL2)
                ValFromA2 = Find_VALinBetweenX(FRval2, AngleA1, VAL3, AngleA2, VAL4)
                DeltaMin1 = Math.Round(DeltaMin1, 1)
                DeltaMax1 = Math.Round(DeltaMax1, 1)
                Checker2 = Find_VALinBetweenX(AngleA, DeltaMin1, ValFromA1, DeltaMax1, ValFromA2)
            End If
            Delta1 = Math.Round(Delta1, 1)
            Delta2 = Math.Round(Delta2, 1)

            ' Blends the two block results by the delta/phi ratio; equal Delta1 and Delta2 would
            ' give a zero-width span, so FinalVal is used directly.
            If Delta1 <> Delta2 Then
                kp = Find_VALinBetweenX(FrictionAngleRatio, Delta1, FinalVal, Delta2, Checker2)
            Else
                kp = FinalVal
            End If

            ' Projects the coefficient onto the horizontal by cos(delta), converting delta back to
            ' radians for Math.Cos.
            If GetToHorizontalB = True Then
                kp *= Math.Cos(Dval2 * Math.PI / 180.0)
            End If
            ' Overrides any table result for phi = 0, where the ratios above were forced to 0.
            If FRval2 = 0 Then kp = 1.0
        Catch ex As Exception
        Finally
            ' Closes the table on every path, including after a caught exception.
            Try
                FileClose(TestNo)
            Catch ex As Exception
            End Try
        End Try

        Return kp
    End Function

    ''' <summary>
    ''' Modulus as N × 2(1 + v) × 1000 in unit system 2, e.g. N = 20, v = 0.3 gives 52000. Other
    ''' systems scale by UnitConvert(1).S / UnitConvert(MyU − 1).S, the same pattern each SPT
    ''' modulus estimator below applies before rounding to one decimal.
    ''' </summary>
    Public Function Soil_EST_E_RandolphNSPT(ByRef Nspt As Double, ByRef v As Double, ByRef MyU As Integer) As Double
        Dim Result As Double = Nspt * (2 * (1 + v)) * 1000
        If MyU = 2 Then Result = Result Else Result = Result * UnitConvert(1).S / UnitConvert(MyU - 1).S
        Result = Math.Round(Result, 1)
        Return Result
    End Function
    ''' <summary>
    ''' (18 + 0.75N) × 1000; N = 20 gives 33000 before conversion.
    ''' </summary>
    Public Function Soil_EST_E_DApollonia1970(ByRef Nspt As Double, ByVal MyU As Integer) As Double
        Dim Result As Double = ((18 + (0.75 * Nspt)) * 1000)
        If MyU = 2 Then Result = Result Else Result = Result * UnitConvert(1).S / UnitConvert(MyU - 1).S
        Result = Math.Round(Result, 1)
        Return Result
    End Function
    ''' <summary>
    ''' 1.2(N + 6) × 1000; N = 14 gives 24000.
    ''' </summary>
    Public Function Soil_EST_E_BowlesSandGravel1(ByRef Nspt As Double, ByVal MyU As Integer) As Double
        Dim Result As Double = (((1.2 * (Nspt + 6))) * 1000)
        If MyU = 2 Then Result = Result Else Result = Result * UnitConvert(1).S / UnitConvert(MyU - 1).S
        Result = Math.Round(Result, 1)
        Return Result
    End Function
    ''' <summary>
    ''' No × 1000 factor here, unlike its neighbours: N = 20 gives 7000.
    ''' </summary>
    Public Function Soil_EST_E_Mudstone(ByRef Nspt As Double, ByVal MyU As Integer) As Double
        Dim Result As Double = (350 * Nspt)
        If MyU = 2 Then Result = Result Else Result = Result * UnitConvert(1).S / UnitConvert(MyU - 1).S
        Result = Math.Round(Result, 1)
        Return Result
    End Function
    ''' <summary>
    ''' From N = 15 up the branch adds 2 before scaling, so the curve steps: N = 14 gives 12000
    ''' while N = 15 gives 14600.
    ''' </summary>
    Public Function Soil_EST_E_BowlesSandGravel2(ByRef Nspt As Double, ByVal MyU As Integer) As Double
        Dim Result As Double
        If Nspt < 15 Then
            Result = (((0.6 * (Nspt + 6))) * 1000)
        Else
            Result = ((((0.6 * (Nspt + 6)) + 2)) * 1000)
        End If
        If MyU = 2 Then Result = Result Else Result = Result * UnitConvert(1).S / UnitConvert(MyU - 1).S
        Result = Math.Round(Result, 1)
        Return Result
    End Function
    ''' <summary>
    ''' 0.3(N + 6) × 1000, half of the lower BowlesSandGravel2 branch.
    ''' </summary>
    Public Function Soil_EST_E_BowlesSiltySand(ByRef Nspt As Double, ByVal MyU As Integer) As Double
        Dim Result As Double = ((0.3 * (Nspt + 6)) * 1000)
        If MyU = 2 Then Result = Result Else Result = Result * UnitConvert(1).S / UnitConvert(MyU - 1).S
        Result = Math.Round(Result, 1)
        Return Result
    End Function
    ''' <summary>
    ''' 2500N; N = 10 gives 25000.
    ''' </summary>
    Public Function Soil_EST_E_25NSPT(ByRef Nspt As Double, ByRef MyU As Integer) As Double
        Dim Result As Double = ((Nspt * 2.5) * 1000)
        If MyU = 2 Then Result = Result Else Result = Result * UnitConvert(1).S / UnitConvert(MyU - 1).S
        Result = Math.Round(Result, 1)
        Return Result
    End Function
    ''' <summary>
    ''' 5.5 × qC × 1000 with the same unit scaling, but the result is returned unrounded.
    ''' </summary>
    Public Function Soil_EST_E_qC(ByRef qC As Double, ByRef v As Double, ByRef MyU As Integer) As Double
        Dim Result As Double = ((5.5 * qC) * 1000)
        If MyU = 2 Then Result = Result Else Result = Result * UnitConvert(1).S / UnitConvert(MyU - 1).S
        Return Result
    End Function
    ''' <summary>
    ''' Relative density in percent from a cubic in N divided by 1000 and capped at 100; N = 10
    ''' gives 30.77 and N = 0 about 2.44, with no lower clamp.
    ''' </summary>
    Public Function Soil_EST_DR_Sand_Nspt(ByRef N As Double) As Double
        Dim NumberToAvoid As Double = 10 ^ 3
        Return Math.Min((0.1748 * (System.Math.Pow(N, 3)) - 39.801 * (System.Math.Pow(N, 2)) + 3213.8 * N + 2436.5) / NumberToAvoid, 100)
    End Function
    ''' <summary>
    ''' Same fit as the one-argument overload, returned unrounded, with a caption and a three-term
    ''' formula line written to MyXML showing the value to three decimals.
    ''' </summary>
    Public Function Soil_EST_DR_Sand_Nspt(ByRef N As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
        Dim NumberToAvoid As Double = 10 ^ 3
        MyXML.Add_SimpleText("Relative density from Manual of Estimating Soil Parameters, Table 2-9, fitting:")

        Dim Dval As Double = Math.Min((0.1748 * (System.Math.Pow(N, 3)) - 39.801 * (System.Math.Pow(N, 2)) + 3213.8 * N + 2436.5) / NumberToAvoid, 100)

        MyXML.Add_ThreeParameterMerge("DR", "",
                                      "0.0001748 N", "SPT", "3", "-",
                                      "", "0.039801 N", "SPT", "2", "+",
                                      "0.2436.5", "", "", "",
                                      Math.Round(Dval, 3), "%")

        Return Dval
    End Function

    ''' <summary>
    ''' Relative density 68(log10(qC / √(pa·SVE)) − 1) with pa = 98.07 in system 2, rescaled by the
    ''' .S ratio otherwise, so qC and SVE must be in the caller's system. Clamped to 0..100 and
    ''' rounded to two decimals; qC = 10000, SVE = 100 in system 2 gives 68.29.
    ''' </summary>
    Public Function Soil_EST_DR_Sand_Qc_Jamiolkowski1988(ByRef qC As Double, ByRef SVE As Double, ByRef MyU As Integer) As Double

        Dim Joinder As Double = 98.07
        Dim Dval As Double
        Try
            If MyU <> 2 Then Joinder *= UnitConvert(1).S / UnitConvert(MyU - 1).S
            Dval = 68 * (Math.Log10((qC / (Math.Sqrt(Joinder * SVE)))) - 1.0#)
        Catch ex As Exception
            ' A caught exception gives 0, which the clamp below keeps.
            Dval = 0
        End Try
        Dval = Math.Max(Dval, 0)
        Dval = Math.Min(Dval, 100)
        Return Math.Round(Dval, 2)

    End Function

    ''' <summary>
    ''' Undrained strength 0.06·N·GmCF with a floor of SuMin. MyU = 1 uses 2116 and 200; higher
    ''' systems use 101.3 and 10 scaled by the .c ratio. Imperial N = 10 gives 1269.6, while N = 1
    ''' gives 126.96 so the floor 200 is returned.
    ''' </summary>
    Public Function Soil_EST_Su_Nspt(ByRef N As Double, ByRef MyU As Double) As Double
        Dim GmCF As Double = 2116
        Dim SuMin As Double = 200#

        If MyU > 1 Then
            SuMin = 10
            GmCF = 101.3
            SuMin *= UnitConvert(1).c / UnitConvert(CInt(MyU - 1)).c
            GmCF *= UnitConvert(1).c / UnitConvert(CInt(MyU - 1)).c
        End If

        Return Math.Max(0.06 * N * GmCF, SuMin)
    End Function
    ''' <summary>
    ''' Same rule as Soil_EST_Su_Nspt, but the imperial constants are 2.116 and 0.2, a thousandth of
    ''' those, while the metric ones match; the product, floor and result are written to MyXL
    ''' labelled with Project3D's UnitS.
    ''' </summary>
    Public Function Soil_EST_Su_Nspt_KSF(ByRef N As Double, ByRef MyU As Double, ByRef MyXL As MOD_XmlResults.MyXML_Result) As Double
        Dim GmCF As Double = 2.116
        Dim SuMin As Double = 0.2                              '(ksf)

        If MyU > 1 Then
            SuMin = 10
            GmCF = 101.3
            SuMin *= UnitConvert(1).c / UnitConvert(CInt(MyU - 1)).c
            GmCF *= UnitConvert(1).c / UnitConvert(CInt(MyU - 1)).c
        End If
        MyXL.Add_TwoParameterMultiply("S", "u", "0.06 N", "SPT", Math.Round(GmCF, 5), "", Math.Round(0.06 * N * GmCF, 3), Project3D.GeneralInfo.UnitS)
        MyXL.Add_SimpleEqual("S", "u.min", Math.Round(SuMin, 3), Project3D.GeneralInfo.UnitS & "(min value)")

        Soil_EST_Su_Nspt_KSF = Math.Max(0.06 * N * GmCF, SuMin)

        MyXL.Add_SimpleEqual("S", "u", Math.Round(Soil_EST_Su_Nspt_KSF, 3), Project3D.GeneralInfo.UnitS)
    End Function
    ''' <summary>
    ''' Identical calculation; the labels take their unit text from MyI.UnitS instead of Project3D.
    ''' </summary>
    Public Function Soil_EST_Su_Nspt_KSF(ByRef N As Double, ByRef MyU As Double, ByRef MyXL As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        Dim GmCF As Double = 2.116
        Dim SuMin As Double = 0.2                              '(ksf)

        If MyU > 1 Then
            SuMin = 10
            GmCF = 101.3
            SuMin *= UnitConvert(1).c / UnitConvert(CInt(MyU - 1)).c
            GmCF *= UnitConvert(1).c / UnitConvert(CInt(MyU - 1)).c
        End If
        MyXL.Add_TwoParameterMultiply("S", "u", "0.06 N", "SPT", Math.Round(GmCF, 5), "", Math.Round(0.06 * N * GmCF, 3), MyI.UnitS & " 0.06 N (ksf)")
        MyXL.Add_SimpleEqual("S", "u.min", Math.Round(SuMin, 3), MyI.UnitS & "(min value)")

        Soil_EST_Su_Nspt_KSF = Math.Max(0.06 * N * GmCF, SuMin)

        MyXL.Add_SimpleEqual("S", "u", Math.Round(Soil_EST_Su_Nspt_KSF, 3), MyI.UnitS)
    End Function

    ''' <summary>
    ''' Replaces the fixed 0.06 with lamda (default 0.065) and takes the unit system from
    ''' MyI.UnitSystem. Imperial N = 10 gives 0.065 × 10 × 2.116 = 1.3754, shown as 1.375; N = 1
    ''' gives 0.1375 and falls to the 0.2 floor.
    ''' </summary>
    Public Function Soil_EST_Su_Nspt_KSF_Extended(ByRef N As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXL As MOD_XmlResults.MyXML_Result, Optional ByRef lamda As Double = 0.065) As Double
        Dim GmCF As Double = 2.116
        Dim SuMin As Double = 0.2                              '(ksf)

        If MyI.UnitSystem > 1 Then
            SuMin = 10
            GmCF = 101.3
            SuMin *= UnitConvert(1).c / UnitConvert(MyI.UnitSystem - 1).c
            GmCF *= UnitConvert(1).c / UnitConvert(MyI.UnitSystem - 1).c
        End If
        MyXL.Add_TwoParameterMultiply("S", "u", GREEK_Lamda & " N", "SPT", Math.Round(GmCF, 5), lamda & vbNullString, Math.Round(lamda * N * GmCF, 3), MyI.UnitS)
        MyXL.Add_SimpleEqual(GREEK_Lamda, "", Math.Round(lamda, 3), "ksf/bpf adjusted based on units")
        MyXL.Add_SimpleEqual("S", "u.min", Math.Round(SuMin, 3), MyI.UnitS & "(min value)")

        Soil_EST_Su_Nspt_KSF_Extended = Math.Max(lamda * N * GmCF, SuMin)

        MyXL.Add_SimpleEqual("S", "u", Math.Round(Soil_EST_Su_Nspt_KSF_Extended, 3), MyI.UnitS)
    End Function

    ''' <summary>
    ''' Cone-based strength (qC − SVT)/Nk with no floor, so qC below SVT gives a negative value.
    ''' </summary>
    Public Function Soil_EST_Su_qCNK(ByRef SVT As Double, ByRef Nk As Double, ByRef qC As Double) As Double
        Try
            Soil_EST_Su_qCNK = ((qC - SVT) / Nk)
        Catch ex As Exception
            Soil_EST_Su_qCNK = 0
        End Try
    End Function
    ''' <summary>
    ''' Writes the strength ratio (0.11 + 0.0037·PI)·OCR^0.8 back through RATIO and returns
    ''' RATIO·SVE floored at 0. PI = 20, OCR = 1, SVE = 100 gives RATIO 0.184 and 18.4.
    ''' </summary>
    Public Function Soil_EST_Su_PI_OCR(ByRef OCR As Double, ByRef SVE As Double, ByRef PIindex As Double, ByRef RATIO As Double) As Double
        Try
            RATIO = (0.11 + 0.0037 * PIindex) * (System.Math.Pow(OCR, 0.8#))       'Soil Strength And Bearing Capacity (chpt.7)
            Soil_EST_Su_PI_OCR = RATIO * SVE
        Catch ex As Exception
            Soil_EST_Su_PI_OCR = 0
            RATIO = 0
        End Try
        Return Math.Max(Soil_EST_Su_PI_OCR, 0)
    End Function
    ''' <summary>
    ''' Friction angle from a quartic in N over 10^6: N = 0 gives 26 and N = 10 about 29.94. No cap
    ''' is applied, so the result follows the polynomial for any N.
    ''' </summary>
    Public Function Soil_EST_FR_Sand_Nspt(ByRef N As Double) As Double
        Dim NumberToAvoid As Double = 10 ^ 6
        Return (-0.336 * (System.Math.Pow(N, 4)) + 60.427 * (System.Math.Pow(N, 3)) - 5064 * (System.Math.Pow(N, 2)) + 438724 * N + (2.6 * (10 ^ 7))) / NumberToAvoid
    End Function
    ''' <summary>
    ''' Exponential fit rising from about 26.28 at N = 0 toward 53.881 as N grows; N = 10 gives
    ''' about 30.05.
    ''' </summary>
    Public Function Soil_EST_FR_Peck1974_Nspt(ByRef N As Double) As Double
        Return 53.881 - 27.6034 * Math.Exp(-0.0147 * N)
    End Function
    ''' <summary>
    ''' Unit weight interpolated between bounds chosen by Type (0, 1, 2) and unit system, with
    ''' DeltaR as the position. Metric bounds are written for system 2 and converted by the .g
    ''' ratio; imperial rounds to whole numbers, other systems to one decimal. A Type outside 0 to 2
    ''' leaves both bounds 0 and returns 0.
    ''' </summary>
    Public Function Soil_EST_GT_Nspt(ByRef Nspt As Double, ByVal Type As Integer, ByRef MyU As Double) As Double
        Dim GTmax As Double
        Dim GTmin As Double
        Dim DeltaR As Double
        Dim Decp As Integer = 0
        ' In this overload, Type 2 uses N/30 and the other types use the sand Nspt fit.
        If Type = 2 Then
            DeltaR = Nspt / 30 'SAND or CLAY
        Else
            DeltaR = Soil_EST_DR_Sand_Nspt(Nspt) / 100
        End If
        If MyU >= 2 Then ' skip imperial (already done)
            Decp = 1
            Select Case Type
                Case 0 'SILT
                    GTmax = 22 '(22-23)*1.1=24 'SILT
                    GTmin = 18
                    ' The 1.1 cap would allow up to 10% above the upper bound (1.1 × 4 + 18 =
                    ' 22.4 in MyU 2); the sand fit itself stops at 100%.
                    DeltaR = Math.Min(DeltaR, 1.1)
                Case 1 'SAND
                    GTmax = 22 '(22-23)
                    GTmin = 18 '(18-21)
                    DeltaR = Math.Min(DeltaR, 1)
                Case 2 'COHESIVE
                    GTmax = 24
                    GTmin = 17
                    DeltaR = Math.Min(DeltaR, 1)
            End Select
            'Convert
            GTmax *= UnitConvert(1).g / UnitConvert(CInt(MyU - 1)).g
            GTmin *= UnitConvert(1).g / UnitConvert(CInt(MyU - 1)).g
        End If

        If MyU = 1 Then 'Imperial?
            Select Case Type
                Case 0 'SILT
                    GTmax = 130 '(110-150)
                    GTmin = 105
                    DeltaR = Math.Min(DeltaR, 1.1)
                Case 1 'SAND
                    GTmax = 140 '(130-150)
                    GTmin = 100
                    DeltaR = Math.Min(DeltaR, 1)
                Case 2 'COHESIVE
                    GTmax = 140
                    GTmin = 105
                    DeltaR = Math.Min(DeltaR, 1)
            End Select
        End If

        ' Linear between the bounds. For example, imperial cohesive soil with N = 15 gives 0.5 × 35
        ' + 105 = 122.5, rounded to 122.
        Return Math.Round(DeltaR * (GTmax - GTmin) + GTmin, Decp)
    End Function

    ''' <summary>
    ''' Reporting version: DR is derived only when DR_IS_DEFINED is False, and being ByRef, the
    ''' derived and clamped value reaches the caller. It rounds to one decimal in every system,
    ''' unlike the first overload, and records the bounds only for imperial. Imperial sand with DR
    ''' 0.5 gives 0.5 × 40 + 100 = 120.0.
    ''' </summary>
    Public Function Soil_EST_GT_Nspt(ByRef Nspt As Double, ByVal Type As Integer, ByRef MyU As Double, ByRef DR As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, DR_IS_DEFINED As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        Dim GTmax As Double
        Dim GTmin As Double
        Dim Decp As Integer = 1
        Dim Result As Double
        If DR_IS_DEFINED = False Then
            If Type = 2 Then
                DR = Nspt / 30 'SAND or CLAY
                MyXML.Add_FractionSimple("DR", "", "", "N", "SPT", "",
                                         "", "30", "", "", "",
                                         DR, " for clays")
            Else
                DR = Soil_EST_DR_Sand_Nspt(Nspt, MyXML) / 100
            End If
        End If

        If MyU >= 2 Then ' skip imperial (already done)
            Decp = 1
            Select Case Type
                Case 0 'SILT
                    GTmax = 22 '(22-23)*1.1=24 'SILT
                    GTmin = 18
                    ' Clamping here also changes the caller's DR.
                    DR = Math.Min(DR, 1.1)
                Case 1 'SAND
                    GTmax = 22 '(22-23)
                    GTmin = 18 '(18-21)
                    DR = Math.Min(DR, 1)
                Case 2 'COHESIVE
                    GTmax = 24
                    GTmin = 17
                    DR = Math.Min(DR, 1)
            End Select
            'Convert
            GTmax *= UnitConvert(1).g / UnitConvert(CInt(MyU - 1)).g
            GTmin *= UnitConvert(1).g / UnitConvert(CInt(MyU - 1)).g
        End If

        If MyU = 1 Then 'Imperial?
            Select Case Type
                Case 0 'SILT
                    GTmax = 130 '(110-150)
                    GTmin = 105
                    DR = Math.Min(DR, 1.1)
                Case 1 'SAND
                    GTmax = 140 '(130-150)
                    GTmin = 100
                    DR = Math.Min(DR, 1)
                Case 2 'COHESIVE
                    GTmax = 140
                    GTmin = 105
                    DR = Math.Min(DR, 1)
            End Select
            MyXML.Add_SimpleEqual("Max weight for 100% DR " & GREEK_GAMMA, "max", Math.Round(GTmax, MyI.RoundF + 1), "")
            MyXML.Add_SimpleEqual("Min weight for 0% DR " & GREEK_GAMMA, "min", Math.Round(GTmin, MyI.RoundF + 1), "")
        End If
        Result = Math.Round(DR * (GTmax - GTmin) + GTmin, Decp)
        MyXML.Add_ThreeParameterMerge(GREEK_GAMMA, "t", "DR (" & GREEK_GAMMA, "max", "", "-",
                                      "", GREEK_GAMMA, "min", "", ") + ",
                                      GREEK_GAMMA, "min", "", "", Math.Round(Result, MyI.RoundF), "")

        Return Result
    End Function

    ''' <summary>
    ''' Rescales N60 between stresses with Cn = √(100/σ), each capped at maxCn. For n60 = 20, sve1 =
    ''' 50, sve2 = 200: Cn1 = 1.414, Cn2 = 0.707, giving 40. With sve1 = 10, Cn1 would be 3.16, so
    ''' the 2.0 cap applies.
    ''' </summary>
    Public Function AdjustN60ByStress(n60 As Double, sve1 As Double, sve2 As Double, Optional maxCn As Double = 2.0) As Double
        ' Parameters:
        ' n60: Corrected N (60%) to be adjusted
        ' sve1: Original vertical stress
        ' sve2: Target vertical stress
        ' maxCn: Maximum allowed value for Cn (default is 2.0)
        ' Returns the adjusted N60 for the target vertical stress

        If sve1 <= 0 Or sve2 <= 0 Or n60 < 0 Then
            ' This estimator throws instead of returning 0 as the others do; n60 = 0 passes the
            ' check and returns 0.
            Throw New ArgumentException("Inputs must be positive and non-zero.")
        End If

        ' Calculate the correction factors Cn at both sve1 and sve2
        Dim cn1 = Math.Sqrt(100 / sve1)
        Dim cn2 = Math.Sqrt(100 / sve2)

        ' Apply the maximum value for Cn if necessary
        If cn1 > maxCn Then cn1 = maxCn
        If cn2 > maxCn Then cn2 = maxCn

        ' Calculate and return the adjusted N60
        Return n60 * cn1 / cn2
    End Function

    ''' <summary>
    ''' Overburden-corrected N as Nspt·(nEFF/60)·(PA/sve)^0.58, with PA = 98 in system 2 and scaled
    ''' by the .S ratio otherwise. PA is ByRef, so the caller receives the converted reference
    ''' pressure. nEFF = 60 with sve = PA returns Nspt unchanged; halving sve multiplies by 2^0.58 ≈
    ''' 1.495.
    ''' </summary>
    Public Function Soil_EST_N60_LiaoWhitman(ByRef Nspt As Double, ByRef sve As Double, ByRef nEFF As Double, ByRef MyU As Integer, ByRef PA As Double) As Double
        PA = 98
        Dim Conv As Double = 1
        If MyU <> 2 Then
            Conv = UnitConvert(1).S / UnitConvert(MyU - 1).S
        End If
        PA *= Conv

        Try
            Return Nspt * (nEFF / 60) * (((PA / sve)) ^ 0.58)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Same calculation, also writing the formula to MyXL: Merg1 holds six symbol pieces, Merg2
    ''' their subscripts by index, Merg3 only the 0.58 exponent on the closing bracket, and Merg4
    ''' has no entries set. An exception writes a zero N60 line instead.
    ''' </summary>
    Public Function Soil_EST_N60_LiaoWhitman(ByRef Nspt As Double, ByRef sve As Double, ByRef nEFF As Double, ByRef MyU As Integer, ByRef PA As Double, ByRef MyXL As MOD_XmlResults.MyXML_Result) As Double
        PA = 98
        Dim Conv As Double = 1
        If MyU <> 2 Then
            Conv = UnitConvert(1).S / UnitConvert(MyU - 1).S
        End If
        PA *= Conv

        Dim Result As Double
        Try
            Result = Nspt * (nEFF / 60) * (((PA / sve)) ^ 0.58)
            Dim Merg1 As String() = New String(5) {}
            Dim Merg2 As String() = New String(5) {}
            Dim Merg3 As String() = New String(5) {}
            Dim Merg4 As String() = New String(5) {}
            Dim Merg5 As String() = New String(5) {}
            Merg1(0) = "N"
            Merg2(0) = "SPT"
            Merg1(1) = "(n" & GREEK_Sigma
            Merg2(1) = "Eff"
            Merg1(2) = "/60)"
            Merg2(2) = ""
            Merg1(3) = "(P"
            Merg2(3) = "REF"
            Merg1(4) = "/" & GREEK_Sigma
            Merg2(4) = "ve"
            Merg1(5) = ")"
            Merg3(5) = "0.58"

            MyXL.Add_MergeGeneric("N", "60",
                                   Merg4, Merg1, Merg2, Merg3,
                                   Math.Round(Result, 3),
                                   "Liao Whitman corrected SPT")
        Catch ex As Exception
            Result = 0
            MyXL.Add_SimpleEqual("N", "60", 0, " corrected SPT")
        End Try
        Return Result
    End Function
End Module
