Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

#Region "BS5950"
        Function HK_Lamda_Lt(ByRef s As SteelBeam,
                                 ByRef Le As Double,
                                 ByRef MyI As ProjectInformation,
                                 ByRef MyClassNumber As Integer,
                                 ByRef ZxEff As Double,
                                 ByRef MyCalc As MyXML_Result) As Double

            'BS5950:2000 Code
            '4.3.5.3 & 4.3.6.6           
            '       Table 15 Effective length
            '4.3.7                      Equivalent slenderness ratio

            'A - Area (cm2)(in2)
            'D - depth (mm)(in)
            'rx - r.o.gyration about x-x (mm or in)
            'rY - r.o.gyration about y-y (mm or in)
            'Lx - effective length for buckling about x-x
            'Ly - effective length for buckling about y-y
            'Lt - effective length for determining lat-tor. buck stres

            'Class - Cross-section class   (1.2.3 or 4)
            'ClassW - Cross-section classification as major axis bending
            'ClassC - Cross-section classification as pure compression
            'ZxEff - effective plastic modules about x-x

            'Cy - buckling curve
            'FY - yield strength

            ''NOTE for tapered members see 4.3.6.7 and 4.3.6.8

            Dim lamda As Double = (Le * MyI.ConvLD) / s.rY
            ' Le is multiplied by ConvLD so that it is in the same length unit as rY.
            MyCalc.Add_FractionSimple(GREEK_Lamda, "", "", "L", "t", "", "", "r", "y", "", "", Math.Round((Le * MyI.ConvLD) / s.rY, 3), "")


            '-Calc Lt as a function of the eff. length (Le)
            '4.3.7.4

            'BUCKLING PARAMETER n (4.3.7.5)
            Dim fi As Double = 1 - s.Iyy / s.Ixx
            ' Approaches 0 as Iyy approaches Ixx, which drives u towards 0. Example: Iyy = 0.2 Ixx
            ' gives 0.8.
            MyCalc.Add_OneParameterMergeTwoParameterFraction(GREEK_GAMMA, "", "1", "", "-", "I", "yy", "I", "xx", Math.Round(fi, 3), " Eq. A8.20")

            'SLENDERNESS FACTOR
            Dim u As Double
            Dim w As Double
            Select Case s.Type

                Case 0
                    MyCalc.Add_SimpleText("Lt calculations for H beam")
                    ' Distance between flange centroids. Example: D = 300 and tf = 10 give 290.
                    Dim qs As Double = s.D - s.tf
                    MyCalc.Add_TwoParameterSubtract("h", "s", "D", "", "t", "f", Math.Round(qs, MyI.RoundDX), MyI.UnitD)
                    u = (4 * s.Zxx ^ 2 * fi / (s.A ^ 2 * qs ^ 2)) ^ 0.25
                    MyCalc.Add_FractionTwoByTwo("u", "", "4 Z", "xx", "2", GREEK_GAMMA, "", "", "A", "", "2", "h", "s", "2", Math.Round(u, 4), " Eq. A8.14", "", "", "0.25")

                    w = 0.566 * qs * Math.Sqrt(s.A / s.J)
                    MyCalc.Add_TwoParameterMultiply("x", "", "0.566 h", "s", "(A/J)^0.5", "", Math.Round(w, 4), " Eq. A8.17")

                Case 3
                    MyCalc.Add_SimpleText("Lt calculations for channel")
                    u = (s.Iyy * s.Zxx ^ 2 * fi / (s.A ^ 2 * s.Cw)) ^ 0.25
                    MyCalc.Add_FractionTwoByTwo("u", "", "Ixx Z", "xx", "2", GREEK_GAMMA, "", "", "A", "", "2", "C", "", "w", Math.Round(u, 4), " Eq. A8.15", "", "", "0.25")

                    w = 1.132 * Math.Sqrt(s.A * s.Cw / (s.J * s.Iyy))
                    MyCalc.Add_TwoParameterMultiply("x", "", "1.132 ", "s", "(A/Cw)^0.5", "", Math.Round(w, 4), " Eq. A8.18")

            End Select

            Dim zC As Double
            ' Class 0 is treated like class 1. Class 2 uses the elastic/plastic modulus ratio, and
            ' class 3 uses the supplied effective modulus.
            Select Case MyClassNumber
                Case 0, 1
                    zC = 1
                    MyCalc.Add_SimpleEqual(GREEK_BETA, "w", "1", " Class 1")

                Case 2
                    zC = s.Sxx / s.Zxx
                    MyCalc.Add_TwoParameterFraction(GREEK_BETA, "w", "W", "el.x", "W", "pl.x", Math.Round(zC, 3), " Eq. 8.28")

                Case 3
                    zC = ZxEff / s.Zxx
                    MyCalc.Add_TwoParameterFraction(GREEK_BETA, "w", "W", "el.x.Effective", "W", "pl.x", Math.Round(zC, 3), " Eq. 8.29")

            End Select

            ' Example: lamda/x = 10 gives 1 + 0.05 * 100 = 6, and 6^-0.25 is about 0.639.
            Dim vw As Double = 1 / (1 + 0.05 * (lamda / w) ^ 2) ^ 0.25
            MyCalc.Add_TwoParameterFraction("v", "", "1", "", "(1+ 0.05(" & GREEK_Lamda & "/x)^2)^0.25", "", Math.Round(vw, 4), "Eq. A8.16")

            Dim tUll1 As Double = u * vw * lamda * Math.Sqrt(zC)
            MyCalc.Add_ThreeParameterMerge(GREEK_Lamda, "LT", "u v", "", "", "", "", GREEK_Lamda, "", "", "", GREEK_BETA, "w", "0.5", "", Math.Round(tUll1, 3), " Eq. A8.12")
            Return tUll1

        End Function

        Function HK_ShearBucklingWebStrength(ByRef S As SteelBeam, ByRef fy As Double, ByRef MyI As ProjectInformation, ByRef MyB As Beam_Check) As Double

            'BS5950:2000 Code
            '4.4.5.4  Serviceability limit state
            '4.8.2    Web Buckling
            'Section will be doing flange buckling with an unreinforced web 

            '-calculate shear buckling in UDL steel beam

            ' fv=is the average intensiy of shear stress induced in the web of the beam.
            ' D=overall depth of the beam
            ' t=thickness of web
            ' fy=design strength

            'shear buckling resistance (Table 9)
            Dim Z As Double = 0.6 * fy
            ' Ratio of MyB.Lb to the clear web depth D - 2 tf.
            Dim lamda As Double = (MyB.Lb * MyI.ConvLD) / (S.D - 2 * S.tf)

            Dim U As Double
            ' If Lb is 0 then lamda is 0, and Double division gives U = Infinity. lamdaW then
            ' becomes 0 and the stress is the full Z. Example: lamda = 0.5 gives 0.75 + 4 = 4.75.
            If lamda <= 1 Then
                U = (0.75 + 1 / lamda ^ 2) * (1000 / (S.D / S.tw)) ^ 2
            Else ' if lamda>1
                U = (1 + 0.75 / lamda ^ 2) * (1000 / (S.D / S.tw)) ^ 2
            End If

            ' The formula yields U in the stress units of unit system 2. Other systems are
            ' rescaled by the ratio of the fc factors so that U matches Z = 0.6 fy.
            If MyI.UnitSystem = 2 Then
                'U=ok
            Else
                U = U * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            End If

            Dim CRITICAL_SHEAR_BUCKLINGSTRESS As Double
            'critical shear buckling stress
            Dim lamdaW As Double = Math.Sqrt(Z / U)

            ' The welded curve is continuous. At lamdaW = 0.8 it gives (13.48 - 4.48)/9 = 1.0 Z,
            ' and at 1.25 it gives 0.72 Z, the same as 0.9/1.25. Non-welded sections reach Z
            ' exactly at 0.9.
            If S.IsWelded Then
                If lamdaW <= 0.8 Then
                    CRITICAL_SHEAR_BUCKLINGSTRESS = Z
                ElseIf lamdaW > 0.8 And lamdaW < 1.25 Then
                    CRITICAL_SHEAR_BUCKLINGSTRESS = (13.48 - 5.6 * lamdaW) * Z / 9
                Else 'lamdaW>=1.25
                    CRITICAL_SHEAR_BUCKLINGSTRESS = 0.9 * Z / lamdaW
                End If
            Else 'IsNOTWeld
                If lamdaW <= 0.9 Then
                    CRITICAL_SHEAR_BUCKLINGSTRESS = Z
                Else 'lamdaW>0.9
                    CRITICAL_SHEAR_BUCKLINGSTRESS = 0.9 * Z / lamdaW
                End If
            End If

            ' Resistance is the critical stress times the clear web area tw (D - 2 tf).
            Return CRITICAL_SHEAR_BUCKLINGSTRESS * S.tw * (S.D - 2 * S.tf)


        End Function

        ''' <summary>
        ''' Declared without an As clause, so it returns Object. The value returned is always the
        ''' Double pc2.
        ''' </summary>
        Function HK_CompressiveBucklingStrenthPC(ByRef S As SteelBeam, ByRef E As Double, ByRef MyFY As Double, ByRef MyI As ProjectInformation,
                                               ByRef IsWeakAxis As Boolean, ByRef MyCalc As MyXML_Result, ByRef myLamda As Double)

            'b'crushing stress
            'BS5950:2000 Code
            '4.7.5.3 Perfect circular tubes in compression

            'E=youngs modulus of steel
            'D = external diameter of tube avenarged with 2 diam messurements
            't=tube thickness
            'fy=design strength

            'round hollowsections
            'pipe stress majoer or minoer

            Dim curve As Integer = BS5950_ReturnBucklingCurve(S, MyFY, IsWeakAxis, MyI, MyCalc, S.IsWelded, S.IsColdFormed)
            Dim majorminor As String = "x"
            If IsWeakAxis Then majorminor = "y"
            '   basic square alfa values for pc

            Dim alfa As Double = 0.0
            Dim tole As String

            ' Only curves 0 to 4 set alfa. Any other value leaves alfa at 0, so n = 0 and pc
            ' reduces to min(pe, fy).
            Select Case curve
                Case 0
                    tole = "a0"
                    alfa = 1.8
                Case 1
                    tole = "A"
                    alfa = 2.0
                Case 2
                    tole = "B"
                    alfa = 3.5
                Case 3
                    alfa = 5.5
                    tole = "C"
                Case 4
                    tole = "D"
                    alfa = 8.0
            End Select

            MyCalc.Add_SimpleEqual(GREEK_ALPHA, "", alfa, " for curve " & tole)

            ' Limiting slenderness. Example: E = 205000 and fy = 275 give 0.2 * sqrt(9.8696 *
            ' 745.45), which is about 17.16.
            Dim pcq As Double = 0.2 * Math.Sqrt((Math.PI ^ 2) * E / MyFY)
            MyCalc.Add_OneParameterMergeTwoParameterFractionWithExponent(GREEK_Lamda, "0", "0.2 " & GREEK_PI, "", "", "E", "", "f", "y", Math.Round(pcq, 3), " Eq. A8.35", "0.5")

            ' Example: alfa = 3.5, lambda = 100 and lambda0 = 17.16 give n = 3.5 * 82.84 / 1000,
            ' which is about 0.290.
            Dim pc As Double = (alfa * (myLamda - pcq)) / 1000
            MyCalc.Add_ThreeParameterMerge("n", "", "0.001 " & GREEK_ALPHA, "", "", "", "(", GREEK_Lamda, majorminor, "", "-", GREEK_Lamda, "0", "", ")", Math.Round(pc, 6), "")
            ' Clamped so that stocky members with lambda below lambda0 get no imperfection, rather
            ' than a negative n.
            pc = Math.Max(pc, 0)
            MyCalc.Add_TwoParameterMaxComma("n", "", "n", "", "0", "", Math.Round(pc, 6), "")

            Dim Pe As Double = ((Math.PI ^ 2) * E) / (myLamda ^ 2)
            MyCalc.Add_FractionTwoByOneExtended("p", "e", "E", "", "", GREEK_PI, "", "2", GREEK_Lamda, majorminor, "2", Math.Round(Pe, MyI.RoundF), MyI.UnitFy & " Eq. A8.32", Math.Round(E, 3), 1, 2, Math.Round(Math.PI, 4), 2, Math.Round(myLamda, 3))

            Dim K As Double = (MyFY + (pc + 1) * Pe) / 2
            MyCalc.Add_FractionTwoByOne(GREEK_PHI, "c", "f", "y", "", "+(n+1)p", "e", "", "2", "", "", Math.Round(K, MyI.RoundF), MyI.UnitFy & " Eq. A8.33")

            ' Takes the smaller root of the Perry-Robertson equation in a form that avoids
            ' subtractive cancellation. Because n is clamped at 0, K^2 - pe*fy is at least ((fy -
            ' pe)/2)^2, so the root stays real and pc never exceeds min(pe, fy).
            Dim pc2 As Double = (Pe * MyFY) / (K + Math.Sqrt(K ^ 2 - Pe * MyFY))
            MyCalc.Add_FractionTwoByTwo("p", "c", "p", "e", "", "f", "y", "", GREEK_PHI, "c", "", "+(" & GREEK_PHI & ".c^2-p.e fy)^0.5", "", "", Math.Round(pc2, MyI.RoundF + 1), " Eq. A8.31")

            Return pc2


        End Function

        Sub CSA_S16_19_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef L As BeamLoad, ByRef MyB As Beam_Check,
                                    ByRef MyResult As String, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation)

            ' "" compares equal to Nothing in Visual Basic, so both become a single space.
            If MyResult = vbNullString Then MyResult = " "


            '        1/This subroutine writes beam properties, checks if section is compact or noncompact 
            '2/            if section is adequate then numbers are written in cs16_19_beamcheck
            '3/            if not then user is notified.

            Dim [myClass] As Integer

            ' Moments are combined with their dead-load parts and then made absolute, so their
            ' sign is ignored. The axial load keeps its sign.
            Dim mux As Double = L.Mx + L.MxDL
            Dim muy As Double = L.Myy + L.MyDL
            mux = Math.Abs(mux)
            muy = Math.Abs(muy)
            Dim P As Double = L.P

            Dim myResult2 As String = "SECTION: " & MyS.DES & vbNewLine
            If MyS.Type = 0 Then
                myResult2 = myResult2 & "Section is W or I beam" & vbNewLine
            End If
            If MyS.Type = 1 Then
                myResult2 = myResult2 & "Section is pipe" & vbNewLine
            End If
            If MyS.Type = 2 Then
                myResult2 = myResult2 & "Section is hollow" & vbNewLine
            End If
            If MyS.IsCustom = True Then
                myResult2 = myResult2 & "Section is custom" & vbNewLine
            End If

            MyCalc.Add_SimpleText(myResult2)
            ' Appended after the text was added to MyCalc, so the section string is not in the
            ' report.
            myResult2 = myResult2 & MyS.Section & vbNewLine

            Dim StrongB As Double = -1
            Dim WeakB As Double = -1
            ' StrongB and WeakB start at -1 and are passed ByRef through the classification and on
            ' to CSA_S16_19_Cr.
            [myClass] = CSA_S16_19_IsCompact(MyS, MyS.WebIsCompact, MyS.FlangeIsCompact, MyCalc, MyI, mux, muy, P, MyC, StrongB, WeakB)

            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 2 Then
                MyCalc.Add_SimpleText("Section has web in class " & MyS.WebIsCompact)
                MyCalc.Add_SimpleText("Section has flange in class " & MyS.FlangeIsCompact)
            End If
            If MyS.Type = 1 Then
                MyCalc.Add_SimpleText("Pipe classified in class " & MyS.WebIsCompact)
            End If

            ' Zero axial load goes through the compression branch.
            If P >= 0 Then   '-it means MyP>0=compresion
                MyB.Pa = CSA_S16_19_Cr(MyS, MyB, MyI, MyCalc, MyS.IsWelded, StrongB, WeakB)
                '- MyB.Pa=crushing load of the whole cross section
            Else
                MyB.Fa = MyS.Fy * MyC.Rtb
                MyB.Pa = MyB.Fa * MyS.A
                MyCalc.Add_TwoParameterMultiply("C", "rt", GREEK_PHI & " A", "", "F", "y", Math.Round(MyB.Pa, MyI.RoundF), MyI.UnitF & " in tension")
            End If   '-between compresive and tensile load values

            MyB.MaX = CSA_S16_19_Mrx(MyS, MyB, [myClass], MyI, MyCalc)    '- min moment
            MyB.MaY = CSA_S16_19_Mry(MyS, MyB, [myClass], MyI, MyCalc)    'rx,ry=Bending Resistance 

            'only now that we know which load is bigger we can make the stress check
            Dim Mrx As Double
            MyB.StressCheck = CSA_S16_19_StressCheck(MyS, MyB, mux, muy, P, L, MyCalc, [myClass], MyI, Mrx)    'rx,ry=Bending Resistance 
            ' MaX is overwritten by the Mrx that the stress check returns through its ByRef
            ' argument. The value from CSA_S16_19_Mrx is therefore only what the stress check sees
            ' on entry.
            MyB.MaX = Mrx

            'build result output

            If MyB.StressCheck > 1 Then
                myResult2 = ">1.0 Section not adequate."
            Else
                myResult2 = "<=1.0 Section adequate."
            End If
            MyResult = myResult2

        End Sub

#End Region

    End Class

End Module
