' Works out compression resistance for steel members in the calculator. HK2021_Pc_Force finds
' slenderness about both axes and turns each into an axial buckling capacity. For H and C sections
' it also takes a lateral torsional capacity from HK_bendingBucklingStrength, which uses
' HK_pbuckingStress8_1 for the Perry-type stress. L sections are handed to BS5950_Pc_Force. Every
' intermediate value is also written into the MyCalc report, with rounding only in what is shown.
' HK2021_Return_Fy_from_Lamda separately maps a steel grade and slenderness to a reduced strength
' through per-grade polynomials.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Evaluates a sixth-order polynomial in slenderness X, with coefficients picked by grade,
        ''' then caps the result at FyMPA so it never exceeds the nominal strength. Neither ByRef
        ''' argument is modified. A grade not listed exactly, such as 236 or 300, matches no Case,
        ''' so Fy stays equal to FyMPA.
        ''' </summary>
        Private Function HK2021_Return_Fy_from_Lamda(ByRef FyMPA As Double, ByRef Lamda As Double) As Double
            Dim Fy As Double = FyMPA
            Dim X As Double = Lamda
            '235 - 245 - 255 - 265 - 275 - 315 - 325 - 335 - 345 - 355 - 400 - 410 - 430 - 440 - 460
            '460 - 430 - 400 - 355 - 345 - 335 - 325 - 315 - 275 - 265 - 255 - 245 - 235
            Select Case FyMPA
                ' Example: for grade 235 at X = 0 the constant term gives 254.32, which the cap
                ' reduces to 235. For grade 460 at X = 0 the result is 423.36, below 460, so it is
                ' returned unchanged.
                Case 235
                    'A6.1.3N YIELD STRENGTH INCREASE (YES.100), GRADE 235 STEEL ONLY (YES.11)
                    'Y = -0.000000000008993X6 +0.000000009333362X5 -0.000003883970011X4 +0.0008020952774X3 -0.0778085665433X2 +1.418449253692X +254.321893643572
                    Fy = -0.000000000008993 * X ^ 6 + 0.000000009333362 * X ^ 5 - 0.000003883970011 * X ^ 4 + 0.00080209527738 * X ^ 3 - 0.07780856654334 * X ^ 2 + 1.41844925369222 * X + 254.321893643572
                Case 245
                    Fy = -0.00000000001113 * X ^ 6 + 0.0000000115102650 * X ^ 5 - 0.000004741321668 * X ^ 4 + 0.000966463982502 * X ^ 3 - 0.093230460483941 * X ^ 2 + 1.97573908133774 * X + 256.759237019677
                Case 255
                    Fy = -0.000000000010424 * X ^ 6 + 0.000000010972790 * X ^ 5 - 0.000004592592481 * X ^ 4 + 0.000946514953819 * X ^ 3 - 0.09121813912386 * X ^ 2 + 1.74274583689359 * X + 272.159158221343
                Case 265
                    Fy = -0.000000000014083 * X ^ 6 + 0.000000014270779 * X ^ 5 - 0.000005770323424 * X ^ 4 + 0.001156375041102 * X ^ 3 - 0.110148105163078 * X ^ 2 + 2.45607685625107 * X + 270.914907541112
                Case 275
                    Fy = -0.000000000016292 * X ^ 6 + 0.000000016308059 * X ^ 5 - 0.000006499875156 * X ^ 4 + 0.001282333354776 * X ^ 3 - 0.120358641881839 * X ^ 2 + 2.70071864513629 * X + 279.590209025205
                Case 315
                    Fy = -0.0000000000253220 * X ^ 6 + 0.0000000247585610 * X ^ 5 - 0.000009616657021 * X ^ 4 + 0.001846926978684 * X ^ 3 - 0.169956069268232 * X ^ 2 + 4.24171337124936 * X + 300.417495810911
                Case 325
                    Fy = -0.0000000000252570 * X ^ 6 + 0.0000000247346510 * X ^ 5 - 0.000009610680621 * X ^ 4 + 0.00184161885878 * X ^ 3 - 0.167894932919334 * X ^ 2 + 3.92298296247234 * X + 318.282626599727
                Case 335
                    Fy = -0.0000000000310740 * X ^ 6 + 0.0000000297857830 * X ^ 5 - 0.000011342955576 * X ^ 4 + 0.002137140741362 * X ^ 3 - 0.193399034654566 * X ^ 2 + 4.86130748623571 * X + 314.090828669233
                Case 345
                    Fy = -0.0000000000323410 * X ^ 6 + 0.0000000310033920 * X ^ 5 - 0.000011792882278 * X ^ 4 + 0.002215173353865 * X ^ 3 - 0.199234079799687 * X ^ 2 + 4.90965042466733 * X + 325.252330523935
                Case 355
                    Fy = -0.0000000000340550 * X ^ 6 + 0.0000000324751790 * X ^ 5 - 0.000012293564423 * X ^ 4 + 0.002298236078804 * X ^ 3 - 0.205442257554428 * X ^ 2 + 4.97153586333598 * X + 336.696027847273
                Case 400
                    Fy = -0.0000000000419200 * X ^ 6 + 0.0000000396746350 * X ^ 5 - 0.000014835172174 * X ^ 4 + 0.002722324056486 * X ^ 3 - 0.236447343726807 * X ^ 2 + 5.29374895121371 * X + 386.289464643103
                Case 410
                    Fy = -0.0000000000471010 * X ^ 6 + 0.0000000442484210 * X ^ 5 - 0.000016422059632 * X ^ 4 + 0.002993143835737 * X ^ 3 - 0.259284147446893 * X ^ 2 + 6.06632229615477 * X + 385.773012883074
                Case 430
                    Fy = -0.0000000000541480 * X ^ 6 + 0.0000000502557350 * X ^ 5 - 0.000018415606429 * X ^ 4 + 0.003311744176985 * X ^ 3 - 0.282908639522969 * X ^ 2 + 6.55380663821377 * X + 403.168845759958
                Case 440
                    Fy = -0.0000000000569390 * X ^ 6 + 0.0000000526655830 * X ^ 5 - 0.000019223851336 * X ^ 4 + 0.003441795668865 * X ^ 3 - 0.292510989586053 * X ^ 2 + 6.73194701392973 * X + 411.867572273924
                Case 460
                    Fy = -0.0000000000648650 * X ^ 6 + 0.0000000596746670 * X ^ 5 - 0.000021633521911 * X ^ 4 + 0.003841629525427 * X ^ 3 - 0.323952681247446 * X ^ 2 + 7.56825161056701 * X + 423.358498016986
            End Select
            'cap the value
            Fy = Math.Min(FyMPA, Fy)
            Return Fy
        End Function

        ''' <summary>
        ''' Returns the governing compression capacity, the smaller of PcX and PcY, and also leaves
        ''' both values in the ByRef arguments for the caller. Aeff, CurveX and CurveY are used only
        ''' when the call is passed on to BS5950_Pc_Force.
        ''' </summary>
        Function HK2021_Pc_Force(ByRef S As SteelBeam, ByRef Aeff As Double, ByRef Fy As Double, ByRef SectionClass As Integer, ByRef CurveX As Integer, ByRef CurveY As Integer, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result, ByRef MyBM As Beam_Check, ByRef PcX As Double, ByRef PcY As Double, ByRef Esteel As Double, ByRef ZxEff As Double) As Double
            'ENV 1993-1-5
            'BS 5950 Simple Statical cofficients.
            'axial force pc  
            Dim Lx As Double = MyBM.Lx * MyBM.Kx * MyI.ConvLD / S.rX
            ' Lx and Ly hold slenderness ratios, not lengths: length times effective length factor
            ' times unit conversion, divided by the radius of gyration. A zero radius gives an
            ' infinite ratio in Double arithmetic.
            Dim Ly As Double = MyBM.Ly * MyBM.Ky * MyI.ConvLD / S.rY
            ' Only the report value is rounded here; the unrounded Lx and Ly feed the capacity
            ' calculations.
            MyCalc.Add_FractionTwoByOne(GREEK_Lamda, "x", "L", "x", "", "K", "x", "", "r", "x", "", Math.Round(Lx, 3), "")
            MyCalc.Add_FractionTwoByOne(GREEK_Lamda, "y", "L", "y", "", "K", "y", "", "r", "y", "", Math.Round(Ly, 3), "")

            ' Capacity is gross area times the buckling stress from
            ' HK_CompressiveBucklingStrenthPC, scaled by ConvFY into force units. The Boolean
            ' argument is False for this call and True for the y-axis call.
            PcX = S.A * HK_CompressiveBucklingStrenthPC(S, Esteel, Fy, MyI, False, MyCalc, Lx) * MyI.ConvFY
            MyCalc.Add_TwoParameterMultiply("P", "cx", "A", "", "p", "cx", Math.Round(PcX, MyI.RoundF), MyI.UnitF)

            PcY = S.A * HK_CompressiveBucklingStrenthPC(S, Esteel, Fy, MyI, True, MyCalc, Ly) * MyI.ConvFY
            MyCalc.Add_TwoParameterMultiply("P", "cy", "A", "", "p", "cy", Math.Round(PcY, MyI.RoundF), MyI.UnitF)

            Dim PcLtx As Double = 0
            ' Only H and C sections get a lateral torsional check. Its force result can only lower
            ' PcX, never raise it.
            If S.Type = SteelSectionType.HSection Or S.Type = SteelSectionType.CSection Then
                'lateral torsional buckling
                PcLtx = HK_bendingBucklingStrength(S, Esteel, Fy, MyI, S.IsWelded, MyCalc, MyBM, SectionClass, ZxEff)
                PcX = Math.Min(PcLtx, PcX)
                MyCalc.Add_TwoParameterMinComma("P", "cx", "P", "cLT", "P", "cx", Math.Round(PcX, MyI.RoundF), MyI.UnitF)
            ElseIf S.Type = SteelSectionType.LSection Then

                ' BS5950_Pc_Force receives PcX and PcY by reference, so the minimum taken below
                ' uses whatever values it leaves in them, replacing the ones computed above.
                MyCalc.Add_SimpleText("HK code is missing provisions for HS sections, allows other codes, use BS 5950")
                'GOTO BS 5950
                Call BS5950_Pc_Force(S, Aeff, Fy, SectionClass, CurveX, CurveY, MyI, MyCalc, MyBM, PcX, PcY)

            Else
                'do nothing
            End If

            ' For section types outside all branches, the flexural values from the two axis calls
            ' stand as they are.
            Dim MyPc As Double = Math.Min(PcX, PcY)
            MyCalc.Add_TwoParameterMinComma("P", "c", "P", "cx", "P", "cy", Math.Round(MyPc, MyI.RoundF), MyI.UnitF)
            Return MyPc
        End Function

        ''' <summary>
        ''' Gives a force: gross area times the bending buckling stress. For any section other than
        ''' H or C nothing is assigned, so the result is the Double default of 0. Slenderness comes
        ''' from HK_Lamda_Lt using the unrestrained length MyB.Lb and the effective modulus ZxEff.
        ''' </summary>
        Function HK_bendingBucklingStrength(ByRef s As SteelBeam, ByRef E As Double, ByRef fy As Double, ByRef MyI As ProjectInformation, ByVal IsWelded As Boolean, ByRef MyCalc As MyXML_Result, ByRef MyB As Beam_Check, ByRef MyClassNumber As Integer, ByRef ZxEff As Double) As Double
            'pc bending
            'EXTENDED CALCULATION SHEET BRITISH STANDARDS iN ACCORDANCE WITH eurocodes ENV 1993-1-1 Structural steelwork, Chapter 5 IpE 240 cross-section, Respect of sidewayds buckling V1
            '6.3 buckling resistance moment :312
            'ENV 1993-1-1 Structural steelwork, Eurocode 3, 6.3.3.2/16
            'ENV 1993-1-1 Structural steelwork, Eurocode 3, 6.3.3.3 (5.5.2/17)
            'Calculate elastic lateral torsional buckling strength E 54 .
            '5.4.2.1 I and H sections, rolled or welded.:318

            If s.Type = SteelSectionType.HSection Or s.Type = SteelSectionType.CSection Then
                MyCalc.Add_SimpleText("Calculate bending buckling strength for H or C section:")

                'NOTE this is not complete for I and H sections it need to use equation 5.6(32) to calculate mccr

                Dim LambaLT As Double = HK_Lamda_Lt(s, MyB.Lb, MyI, MyClassNumber, ZxEff, MyCalc)
                ' The welded flag passed on is s.IsWelded, taken from the section object.
                Dim phiLT As Double = HK_pbuckingStress8_1(LambaLT, E, fy, MyI, s.IsWelded, MyCalc)
                ' Assigning to the function name sets the return value. Multiplying by area and
                ' ConvFY puts it in the same force units as PcX, so the Math.Min in the caller
                ' compares like with like.
                HK_bendingBucklingStrength = s.A * phiLT * MyI.ConvFY
                MyCalc.Add_TwoParameterMultiply("P", "C.LT", "A", "", "p", "b", Math.Round(HK_bendingBucklingStrength, MyI.RoundF), MyI.UnitF)
            End If


        End Function
        ''' <summary>
        ''' Perry-type bending strength. It computes the limiting slenderness Lamda0, the Euler
        ''' stress pE, and the Perry factor nLT, then the smaller root pb = pE fy / (phi +
        ''' sqrt(phi^2 - pE fy)). The return value is a stress.
        ''' </summary>
        Function HK_pbuckingStress8_1(ByRef lamda_lt As Double, ByRef E As Double, ByRef fy As Double, ByRef MyI As ProjectInformation, ByVal IsWelded As Boolean, ByRef MyCalc As MyXML_Result) As Double
            'pbuckingStress 
            Dim Lamda0 As Double = 0.4 * Math.Sqrt((Math.PI ^ 2 * E / fy))
            ' Example: E = 205000 and fy = 275 give Lamda0 = 0.4 x pi x sqrt(745.45), about 34.31.
            MyCalc.Add_SimpleEqual(GREEK_Lamda, "0", "0.4 " & GREEK_PI & "(E/fy)^0.5", Math.Round(Lamda0, 3) & " Eq. A8.10")

            ' A lamda_lt of zero makes SigmaE infinite in Double arithmetic instead of raising an
            ' error.
            Dim SigmaE As Double = Math.PI ^ 2 * E / lamda_lt ^ 2
            MyCalc.Add_FractionTwoByOneExtended("p", "E", GREEK_PI, "", "2", "E", "", "", GREEK_Lamda, "LT", "2", Math.Round(SigmaE, MyI.RoundF + 1), MyI.UnitFy, Math.Round(Math.PI, 4), 2, 1, Math.Round(E, MyI.RoundF), "2", Math.Round(lamda_lt, 3))

            ' The imperfection constant is fixed at 7 for every section passed in.
            Dim alfaCoeff As Double = 7
            MyCalc.Add_SimpleEqual(GREEK_ALPHA, "LT", "7", " Eq. A8.11")

            Dim nLT As Double

            ' The welded branches join without jumps. At 2 Lamda0 and at 3 Lamda0 the neighbouring
            ' formulas both give 2 x 7 x Lamda0 / 1000. Between those two points nLT stays
            ' constant.
            If IsWelded = True Then
                MyCalc.Add_SimpleText("Examine perry factor nLT for welded sections:")
                If lamda_lt <= Lamda0 Then
                    nLT = 0
                    MyCalc.Add_SimpleText("Lamda LT is smaller than Lamda 0")
                    MyCalc.Add_SimpleEqual("n", "LT", "0", " Eq. A8.6")
                ElseIf lamda_lt > Lamda0 And lamda_lt <= 2 * Lamda0 Then
                    MyCalc.Add_SimpleText("Lamda LT greater than Lamda0 and smaller equal than 2 Lamda0")
                    nLT = 2 * alfaCoeff * ((lamda_lt) - Lamda0) / 1000
                    MyCalc.Add_ThreeParameterMerge("n", "LT", "0.001 * 2 " & GREEK_ALPHA, "LT", "", "", "(", GREEK_Lamda, "LT", "", "-", GREEK_Lamda, "0", "", ")", Math.Round(nLT, 3), " Eq. A8.7")
                ElseIf lamda_lt > 2 * Lamda0 And lamda_lt <= 3 * Lamda0 Then
                    MyCalc.Add_SimpleText("Lamda LT greater than 2Lamda0 and smaller equal than 3 Lamda0")
                    nLT = 2 * alfaCoeff * ((Lamda0)) / 1000
                    MyCalc.Add_TwoParameterMultiply("n", "LT", "0.001 * 2 " & GREEK_ALPHA, "LT", GREEK_Lamda, "0", Math.Round(nLT, 3), " Eq. A8.8")
                ElseIf lamda_lt > 3 * Lamda0 Then
                    MyCalc.Add_SimpleText("Lamda LT greater than 3 Lamda0")
                    nLT = alfaCoeff * ((lamda_lt) - Lamda0) / 1000
                    MyCalc.Add_ThreeParameterMerge("n", "LT", "0.001 " & GREEK_ALPHA, "LT", "", "", "(", GREEK_Lamda, "LT", "", "-", GREEK_Lamda, "0", "", ")", Math.Round(nLT, 3), " Eq. A8.9")
                End If
            Else
                MyCalc.Add_SimpleText("Examine perry factor nLT for rolled section:")
                ' Below Lamda0 this difference is negative, so the next step clamps nLT to 0.
                nLT = alfaCoeff * (lamda_lt - Lamda0) / 1000
                MyCalc.Add_ThreeParameterMerge("n", "LT", "0.001 " & GREEK_ALPHA, "LT", "", "", "(", GREEK_Lamda, "LT", "", "-", GREEK_Lamda, "0", "", ")", Math.Round(nLT, 3), " Eq. A8.9")
                nLT = Math.Max(nLT, 0)
                MyCalc.Add_TwoParameterMaxComma("n", "LT", "n", "LT", "0", "", Math.Round(nLT, 3), "")
            End If

            Dim phiLT As Double
            Dim phiLT2 As Double

            ' phiLT2 is the phi term (fy + (1 + nLT) pE) / 2. With nLT of 0 or more it is at least
            ' sqrt(pE fy), so the square root below never receives a negative argument.
            phiLT2 = ((fy + (nLT + 1) * SigmaE) / 2)

            MyCalc.Add_FractionTwoByOne(GREEK_PHI, "LT", "f", "y", "", "(nLT+1) p", "e", "", "2", "", "", Math.Round(phiLT2, MyI.RoundF + 1), MyI.UnitFy & " Eq. A8.4")

            ' This is the smaller root of (pE - p)(fy - p) = nLT pE p, so the result never exceeds
            ' fy or pE. Example: with lamda_lt = 100 on a rolled section using the values above,
            ' pE = 202.33, nLT = 0.4598 and phiLT2 = 285.18, giving pb of about 124.9.
            phiLT = SigmaE * fy / (phiLT2 + (Math.Sqrt(phiLT2 ^ 2 - SigmaE * fy)))

            MyCalc.Add_FractionTwoByOne("p", "b", "p", "e", "", "f", "y", "", GREEK_PHI & ".LT +(" & GREEK_PHI & ".LT^2 -pe fy)^0.5", "", "", Math.Round(phiLT, MyI.RoundF + 1), MyI.UnitFy & " Eq A8.2")

            ' The caller multiplies this stress by area to get a force.
            Return phiLT

        End Function

    End Class

End Module
