' Computes the nominal axial compression resistance of steel members using AASHTO 9th edition
' clauses named in the code, writing each intermediate value into a MyXML_Result report.
' AASHTO_9TH_Pn drives the chain. AASHTO_9TH_Pe picks the governing elastic buckling load from
' flexural modes and, depending on the member Type, torsional or flexural-torsional modes, and
' AASHTO_9TH_Pcr_Pn turns that load into a critical load. Dividing the critical load by gross area
' gives Fcr, which then feeds AASHTO_9th_A_EFFECTIVE; that function reduces gross area for slender
' elements through AASHTO_9TH_be, and Pn is Fcr times the effective area. Report entries appear in
' calculation order, so reordering calls reorders the report.
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODprojectInfo
Imports HelixPile.Mod_Math
Imports System.Math
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Returns the effective area: gross area minus (b − be)·t for each element flagged for
        ''' reduction, clamped at zero. Types 5 and 6 return gross area directly. Type 1 first
        ''' passes a D/tp check that can return gross area or zero before any element is reduced.
        ''' </summary>
        Public Function AASHTO_9th_A_EFFECTIVE(ByRef S As SteelBeam, ByRef WebIsCompact As Integer, ByRef FlangeIsCompact As Integer, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, ByRef LamdaR_flange As Double, ByRef LamdaR_Web As Double, ByRef Fcr As Double) As Double


            Dim b_width_to_thick As Double
            Dim IsGIRDER As Boolean
            Dim c1 As Double, c2 As Double, c3 As Double, ks As Double
            Dim LamdaA As Double
            Dim bEff As List(Of Double)
            Dim tf As List(Of Double)
            Dim bt_ratio As List(Of Double)
            Dim Flange_For_Web As Boolean
            Dim L2 As Double
            Dim m1 As Double
            Dim b As Double
            Dim IsSlender As Boolean
            Dim be As Double

            b_width_to_thick = 0
            IsGIRDER = False
            c1 = 0 : c2 = 0 : c3 = 0
            ' LamdaA holds the gross area, not a slenderness; it is both the early return value
            ' and the starting value of the Aeff sum.
            LamdaA = S.A
            '--------------------------------------------------------------
            '           REFERENCE  AASHTO 9TH EDITION 6.9.4.2.2

            If S.Type = 6 Or S.Type = 5 Then
                Return LamdaA
            End If

            If S.Type = 1 Then IsGIRDER = True

            'WEB COMPACTNESS EVALUATION
            If IsGIRDER Then
                ' The girder web check compares D/tp directly against 0.11E/Fy and 0.45E/Fy. For
                ' example, E = 29000 and Fy = 50 give limits of 63.8 and 261, so D/tp = 100 falls
                ' in the middle band and continues on to element reduction.
                m1 = S.D / S.tP
                L2 = 0.11 * S.E / S.Fy
                Dim L3 = 0.45 * S.E / S.Fy
                MyXML.Add_FractionSimple(GREEK_Lamda, "r", "", "0.11 E", "", "", "", "f", "y", "", "", Round(L2, 3), " ")
                MyXML.Add_FractionSimple(GREEK_Lamda, "2", "", "0.45 E", "", "", "", "f", "y", "", "", Round(L3, 3), " ")
                MyXML.Add_FractionSimple("m", "1", "", "D", "", "", "", "t", "p", "", "", Round(m1, 3), "")
                If (m1 <= L2) Then
                    MyXML.Add_SimpleText("m1 is smaller equal to " & GREEK_Lamda & "r")
                    MyXML.Add_SimpleEqual("A", "eff", Round(S.A, MyI.RoundA), MyI.UnitA & " gross area for non-slender sections")
                    Return LamdaA
                ElseIf m1 > L2 And m1 <= L3 Then
                    MyXML.Add_SimpleText("m1 greater than " & GREEK_Lamda & "r and smaller than " & GREEK_Lamda & "2")
                    MyXML.Add_FractionSimple("rat", "2", "", "D", "", "", "", "t", "p", "", "", Round(m1, 3), "")
                Else
                    MyXML.Add_SimpleText("m1 is greater than " & GREEK_Lamda & "2, Aeff set to zero")
                    ' Above the upper limit the function returns zero effective area, so
                    ' AASHTO_9TH_Pn yields zero.
                    Return 0
                End If
            End If

            bt_ratio = New List(Of Double)
            bEff = New List(Of Double)
            tf = New List(Of Double)

            If WebIsCompact > 0 Then
                '----------------------------------------------------------------------------------------------
                '       CALCULATION OF C1 C2 C3
                b_width_to_thick = S.tw
                MyXML.Add_SimpleText("Calculate effective width factors for web with Table 6.9.4.2.2b-1")
                ' The web call passes True. Afterwards ks is used as the element's full width,
                ' b_width_to_thick as its thickness, and Flange_For_Web as whether a second
                ' identical element is counted.
                AASHTO_9TH_SET_C1C2C3(S, True, c1, c2, c3, ks, b_width_to_thick, Flange_For_Web)
                MyXML.Add_SimpleEqual("c", "1", Round(c1, 3), " ")
                MyXML.Add_SimpleEqual("c", "2", Round(c2, 3), " ")
                MyXML.Add_SimpleEqual("c", "3", Round(c3, 3), " ")
                '---------------------------------------------------------------------------------------------

                be = AASHTO_9TH_be(ks, b_width_to_thick, LamdaR_Web, S.Fy, Fcr, c1, c2, c3, MyXML)
                ' When the flag is set, the same full width, effective width and thickness are
                ' appended twice, so the area deduction doubles.
                bEff.Add(be)
                bt_ratio.Add(ks)
                tf.Add(b_width_to_thick)
                If Flange_For_Web Then
                    bEff.Add(be)
                    bt_ratio.Add(ks)
                    tf.Add(b_width_to_thick)
                End If

            End If

            ' A positive FlangeIsCompact triggers the flange reduction. It mirrors the web block
            ' but passes False, uses b as the full width, IsSlender as the duplicate flag and
            ' LamdaR_flange as the slenderness limit.
            If FlangeIsCompact > 0 Then
                b_width_to_thick = S.tw
                MyXML.Add_SimpleText("Calculate effective width factors for flange with Table 6.9.4.2.2b-1")
                AASHTO_9TH_SET_C1C2C3(S, False, c1, c2, c3, b, b_width_to_thick, IsSlender)
                MyXML.Add_SimpleEqual("c", "1", Round(c1, 3), " ")
                MyXML.Add_SimpleEqual("c", "2", Round(c2, 3), " ")
                MyXML.Add_SimpleEqual("c", "3", Round(c3, 3), " ")

                be = AASHTO_9TH_be(b, b_width_to_thick, LamdaR_flange, S.Fy, Fcr, c1, c2, c3, MyXML)
                bEff.Add(be)
                bt_ratio.Add(b)
                tf.Add(b_width_to_thick)
                If IsSlender Then
                    bEff.Add(be)
                    bt_ratio.Add(b)
                    tf.Add(b_width_to_thick)
                End If
            End If
            '--------------------------------------------------
            '       CALCULATION EFFECTIVE AREA A_EFF

            Dim Aeff As Double
            Aeff = LamdaA

            ' With no reduced elements, the gross area is returned unchanged.
            If bEff.Count = 0 Then Return Aeff

            ' Each element removes (full width − effective width) × thickness. For example, b =
            ' 10, be = 6.98 and t = 0.5 remove 1.51. Elements kept at full width (be = b) remove
            ' nothing.
            For I = 0 To bEff.Count - 1
                Aeff += -(bt_ratio.Item(I) - bEff.Item(I)) * tf.Item(I)
            Next
            ' Max clamps the result to zero if the deductions exceed the gross area.
            AASHTO_9th_A_EFFECTIVE = System.Math.Max(Aeff, 0)
        End Function
        ''' <summary>
        ''' Elastic local buckling stress Fel = Fy·(c2·λr/(b/t))², reported and consumed by
        ''' AASHTO_9TH_be; b must be nonzero.
        ''' </summary>
        Public Function AASHTO_9TH_Fel(ByRef b As Double, ByRef t As Double, ByRef Fy As Double, ByRef lamdar As Double, ByRef c2 As Double, ByRef myxml As MyXML_Result) As Double
            Dim Fel As Double = ((c2 * lamdar) / (b / t)) ^ 2 * Fy
            myxml.Add_SimpleText("Fel=Fy (c2 " & GREEK_Lamda & "r  / (b / t))^2 =" & Round(Fel, 3) & "ksi")
            Return Fel
        End Function
        ''' <summary>
        ''' Returns the full width when b/t ≤ λr·√(Fy/Fcr), otherwise b·[(1 −
        ''' c1·√(Fel/Fcr))·√(Fel/Fcr) − c3]. Example: b = 10, t = 0.5, λr = 15, Fy = 50 and Fcr = 40
        ''' give a limit of 16.77, which is below b/t = 20. With c1 = 0.2, c2 = 1 and c3 = 0, Fel =
        ''' 28.125 and be ≈ 6.98.
        ''' </summary>
        Public Function AASHTO_9TH_be(ByRef b As Double, ByRef t As Double, ByRef lamda_r As Double, ByRef Fy As Double, ByRef Fcr As Double, ByRef c1 As Double, ByRef c2 As Double, ByRef c3 As Double, ByRef Myxml As MyXML_Result) As Double
            Dim bef As Double
            Dim Fel As Double = AASHTO_9TH_Fel(b, t, Fy, lamda_r, c2, Myxml)
            ' Fcr must be positive. The limit grows as Fcr drops, so members with a lower critical
            ' stress keep more of their width.
            If b / t <= lamda_r * Math.Sqrt(Fy / Fcr) Then
                bef = b
            Else
                bef = b * ((1 - c1 * Math.Sqrt(Fel / Fcr)) * Math.Sqrt(Fel / Fcr) - c3)
            End If
            Return bef
        End Function

        ''' <summary>
        ''' Fcr is overwritten here with Pcr/Ag and handed back to the caller through ByRef; the
        ''' incoming value is ignored.
        ''' </summary>
        Public Function AASHTO_9TH_Pn(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef WebIsCompact As Integer, ByRef FlangeIsCompact As Integer, ByRef lamda_r_flange As Double, ByRef lamda_r_web As Double, ByRef Fcr As Double) As Double

            Dim Aeff As Double
            Dim Pe As Double

            Aeff = MyS.A

            MyXML.Add_SimpleText("Calculate nominal axial compression capacity with Eq. 6.9.4.2.2a-1")
            ' The value stored in Pe is the critical load from AASHTO_9TH_Pcr_Pn, so Fcr below is
            ' a critical stress, not an elastic one.
            Pe = AASHTO_9TH_Pcr_Pn(MyS, MyB, MyI, MyXML)

            Fcr = Pe / MyS.A

            MyXML.Add_FractionSimple("F", "cr", "", "P", "cr", "", "", "A", "g", "", "", Round(Fcr, 2), " ksi")

            ' This call must follow the Fcr assignment, because both its slenderness limit and its
            ' effective widths depend on Fcr.
            Aeff = AASHTO_9th_A_EFFECTIVE(MyS, WebIsCompact, FlangeIsCompact, MyXML, MyI, lamda_r_flange, lamda_r_web, Fcr)

            AASHTO_9TH_Pn = Fcr * Aeff

            MyXML.Add_TwoParameterMultiply("P", "n", "F", "cr", "A", "eff", Round(AASHTO_9TH_Pn, 3), MyI.UnitF & " Eq. 6.9.4.2.2a-1")

        End Function
        ''' <summary>
        ''' The ratio λ = Po/Pe selects the inelastic or the elastic branch. Example: Po = 500 and
        ''' Pe = 400 give λ = 1.25 ≤ 2.25, so Pcr = 0.658^1.25 × 500 ≈ 296. Above 2.25 the result is
        ''' 0.877·Pe instead.
        ''' </summary>
        Public Function AASHTO_9TH_Pcr_Pn(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Po As Double
            Dim PE As Double
            Dim lamda0 As Double
            Po = MyS.Fy * MyS.A
            MyXML.Add_TwoParameterMultiply("P", "o", "f", "y", "A", "g", Round(Po, 3), MyI.UnitF)
            PE = AASHTO_9TH_Pe(MyS, MyB, MyI, MyXML)
            lamda0 = Po / PE
            MyXML.Add_FractionSimple("a", "1", "", "P", "o", "", "", "P", "e", "", "", Round(lamda0, 3), " pg. 6-110")

            If lamda0 <= 2.25 Then
                MyXML.Add_SimpleText("a1 smaller equal than 2.25")
                AASHTO_9TH_Pcr_Pn = (0.658 ^ lamda0) * Po
                MyXML.Add_OneParameterMultiplyLastParenthesesPower("P", "cr", "P", "o", "0.658", "", "a1", Round(AASHTO_9TH_Pcr_Pn, MyI.RoundF), " Eq. 6.9.4.1-1")
            Else
                MyXML.Add_SimpleText("a1 greater than 2.25")
                AASHTO_9TH_Pcr_Pn = 0.877 * PE
                MyXML.Add_TwoParameterMultiply("P", "cr", "0.877", "", "P", "e", Round(AASHTO_9TH_Pcr_Pn, MyI.RoundF), " Eq. 6.9.4.1-2")
            End If
        End Function
        ''' <summary>
        ''' Builds a list of buckling modes from the member Type, evaluates each mode, and returns
        ''' the smallest load. Mode 0 is flexural buckling about both axes, mode 1 is Eq.
        ''' 6.9.4.1.3-1 and mode 2 is the coupled Eq. 6.9.4.1.3-2. Types 0 and 10 add mode 1 only
        ''' when Lb·Kx exceeds Ly·Ky. A Type matching no case leaves the list empty and returns 0.
        ''' </summary>
        Public Function AASHTO_9TH_Pe(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim FlexuralBucklingList As List(Of Integer) = New List(Of Integer)
            Dim PeList As List(Of Double) = New List(Of Double)
            Dim Pe As Double
            Select Case MyS.Type
                Case 0, 10
                    FlexuralBucklingList.Add(0)
                    If MyB.Lb * MyB.Kx > MyB.Ly * MyB.Ky Then FlexuralBucklingList.Add(1)
                Case 3, 4
                    FlexuralBucklingList.Add(0)
                    FlexuralBucklingList.Add(2)
                Case 1
                    FlexuralBucklingList.Add(0)
                Case 2
                    FlexuralBucklingList.Add(0)
                Case 7
                    FlexuralBucklingList.Add(0)
                Case 5
                    FlexuralBucklingList.Add(0)
            End Select


            Dim Pa As Double
            For Each II In FlexuralBucklingList
                Select Case II
                    Case 0
                        MyXML.Add_SimpleText("Examine elastic flexural resistance with Eq. 6.9.4.1.2-1 for both x And y axes.")
                        MyXML.Add_SimpleText("Note: Ixx = Ag rx^2, Iyy= Ag ry^2")

                        Dim Pet = Euler_Buckling_Load(MyS.E, MyS.Ixx, MyB.Lx * MyB.Kx, MyI, MyXML, "e.x", "x", "xx", "P")
                        Dim Pe1 = Euler_Buckling_Load(MyS.E, MyS.Iyy, MyB.Ly * MyB.Ky, MyI, MyXML, "e.y", "y", "yy", "P")

                        ' Flexural resistance is the weaker of the x-axis load, using Lx·Kx, and
                        ' the y-axis load, using Ly·Ky.
                        Pa = Math.Min(Pet, Pe1)
                    Case 1
                        MyXML.Add_SimpleText("Examine elastic torsional and flex-torsional buckling resistance with Eq. 6.9.4.1.3-1")
                        Pa = AASHTO_9TH_PE_TB_FTB(MyS, MyS.Fy, MyI, MyB, MyXML)
                    Case 2
                        MyXML.Add_SimpleText("Examine elastic torsional and flex-torsional buckling resistance with Eq. 6.9.4.1.3-2")
                        Pa = AASHTO_9TH_PE_TB_FTB_EQ_6_9_4_1_3_2(MyS, MyB, MyI, MyXML)
                End Select
                PeList.Add(Pa)
                Pe = Pa
            Next

            ' Pe starts as the last mode's load, so this loop leaves the minimum over all
            ' evaluated modes.
            For Each p In PeList
                Pe = System.Math.Min(p, Pe)
            Next
            Return Pe
        End Function
        ''' <summary>
        ''' Computes (π²·E·Cw/Lu² + G·J)·A/(Ixx+Iyy), with G = 0.385E and Lu = Lb·Kx scaled by
        ''' ConvLD. ConvE and ConvEA adjust the units of the warping term.
        ''' </summary>
        Public Function AASHTO_9TH_PE_TB_FTB(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef MyI As ProjectInformation, ByRef B As Beam_Check, ByRef MyCalc As MyXML_Result) As Double

            'Eq. 6.9.4.1.3 - 1 Elastic Torsional and Flexural Torsional Buckling Resistance
            Dim Pe As Double, C As Double
            Dim L_b As Double
            Dim G As Double
            G = 0.385 * S.E
            L_b = MyI.ConvLD * B.Lb * B.Kx
            MyCalc.Add_TwoParameterMultiply("L", "u", "L", "b", "K", "x", Round(L_b, MyI.RoundDX), MyI.UnitD)
            C = 1
            MyCalc.Add_SimpleEqual("C", "2", Round(C, 3), "")
            MyCalc.Add_TwoParameterMultiply("G", "", "0.385", "", "E", "", Round(G, 3), MyI.UnitE)


            ' Evaluation runs left to right, so π²·E·ConvE/ConvEA·Cw is divided by Lu², which must
            ' be nonzero.
            Pe = Math.PI ^ 2 * S.E * MyI.ConvE / MyI.ConvEA * S.Cw / L_b ^ 2 + G * S.J
            MyCalc.Add_FractionTwoByOneMergeParameter("Interim parameter val", "1", "E C", "w", "", GREEK_PI, "", "2", "L", "u", "2", "+", "G J", "", Round(Pe, MyI.RoundDX), MyI.UnitF & " " & MyI.UnitD & "2")

            Dim C2 As Double
            C2 = S.A / (S.Ixx + S.Iyy)
            MyCalc.Add_FractionOneByTwo("Interim fraction val", "2", "A", "g", "", "I", "xx", "", "I", "yy", "", Round(C2, MyI.RoundDX), " ")

            ' Multiplying by A/(Ixx+Iyy) is the same as dividing by the centroidal polar radius of
            ' gyration squared.
            AASHTO_9TH_PE_TB_FTB = Pe * C2
            MyCalc.Add_TwoParameterMultiply("P", "e", "val", "1", "val", "2", Round(AASHTO_9TH_PE_TB_FTB, 3), " Eq. 6.9.4.1.3-1")
            Return (AASHTO_9TH_PE_TB_FTB)

        End Function
        ''' <summary>
        ''' Combines the y-axis flexural load Pey with the torsional load Pez: Pe =
        ''' (Pey+Pez)/(2H)·[1 − √(1 − 4·Pey·Pez·H/(Pey+Pez)²)], where H = 1 − xo²/ro². Example: Pey
        ''' = 300, Pez = 500 and H = 0.8 give val1 = 500, val2 = 0.75, val3 = 0.5 and Pe = 250.
        ''' </summary>
        Public Function AASHTO_9TH_PE_TB_FTB_EQ_6_9_4_1_3_2(ByRef S As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result) As Double
            'Eq. 6.9.4.1.3-2 for channels and T shape
            Dim Pe_FB_en_X As Double, Pe_FB_en_Y As Double, Pe_FT_T As Double
            Dim ro_02 As Double, H As Double, val1 As Double, val2 As Double, val3 As Double
            Dim x_o As Double

            Pe_FB_en_X = Euler_Buckling_Load(S.E, S.Ixx, MyB.Lx * MyB.Kx, MyI, MyCalc, "e.x", "x", "xx", "P")
            Pe_FB_en_Y = Euler_Buckling_Load(S.E, S.Iyy, MyB.Ly * MyB.Ky, MyI, MyCalc, "e.y", "y", "yy", "P")

            Select Case S.Type
                Case 3, 4
            End Select
            ' ro² adds xo² to the centroidal polar term (Ixx+Iyy)/A. It must be computed before
            ' Pez, which divides by it.
            ro_02 = x_o ^ 2 + ((S.Ixx + S.Iyy) / S.A)

            Pe_FT_T = AASHTO_9TH_Pez_6_9_4_1_3_5(S, S.Fy, MyI, MyB, MyCalc, ro_02)

            H = 1 - x_o ^ 2 / ro_02
            val1 = (Pe_FB_en_Y + Pe_FT_T) / (2 * H)
            MyCalc.Add_FractionTwoByOne("Interim parameter val", "1", "P", "ex", "", "+ P", "ey", "", "2 H", "", "", Round(val1, 3), MyI.UnitF)
            ' For positive Pey and Pez, 4·Pey·Pez/(Pey+Pez)² never exceeds 1, so with 0 < H ≤ 1
            ' the square root's argument stays nonnegative.
            val2 = 4 * Pe_FB_en_Y * Pe_FT_T * H / (Pe_FB_en_Y + Pe_FT_T) ^ 2
            MyCalc.Add_SimpleText("Interim parameter val2= 4 Pey Pez H /(Pey+Pez)^2= " & Round(val2, 3))
            val3 = 1 - Math.Sqrt(1 - val2)
            MyCalc.Add_SimpleText("Interim parameter val3= 1-(1-val2)^0.5 =" & Round(val3, 3))
            AASHTO_9TH_PE_TB_FTB_EQ_6_9_4_1_3_2 = val1 * val3
            MyCalc.Add_TwoParameterMultiply("P", "e", "val", "1", "val", "3", Round(AASHTO_9TH_PE_TB_FTB_EQ_6_9_4_1_3_2, 3), " Eq. 6.9.4.1.3-2")
            Return (AASHTO_9TH_PE_TB_FTB_EQ_6_9_4_1_3_2)

        End Function
        ''' <summary>
        ''' Uses the same warping plus St. Venant term as AASHTO_9TH_PE_TB_FTB, but divides by the
        ''' caller's ro2 instead of using (Ixx+Iyy)/A. A larger ro2 therefore lowers Pez, and ro2
        ''' must be nonzero.
        ''' </summary>
        Public Function AASHTO_9TH_Pez_6_9_4_1_3_5(ByRef S As SteelBeam, ByRef MyFy As Double, ByRef MyI As ProjectInformation, ByRef B As Beam_Check, ByRef MyCalc As MyXML_Result, ByRef ro2 As Double) As Double

            Dim Pez As Double, C As Double
            Dim L_b As Double
            Dim G As Double, co As Double

            G = 0.385 * S.E
            L_b = MyI.ConvLD * B.Lb * B.Kx
            MyCalc.Add_TwoParameterMultiply("L", "u", "L", "b", "K", "x", Round(L_b, MyI.RoundDX), MyI.UnitD)
            C = 1
            MyCalc.Add_SimpleEqual("C", "2", Round(C, 3), "")
            MyCalc.Add_TwoParameterMultiply("G", "", "0.385", "", "E", "", Round(G, 3), MyI.UnitE)
            Pez = Math.PI ^ 2 * S.E * MyI.ConvE / MyI.ConvEA * S.Cw / L_b ^ 2 + G * S.J
            MyCalc.Add_FractionTwoByOneMergeParameter("Interim parameter val", "1", "E C", "w", "", GREEK_PI, "", "2", "L", "u", "2", "+", "G J", "", Round(Pez, MyI.RoundDX), MyI.UnitF & " " & MyI.UnitD & "2")

            co = 1 / ro2
            MyCalc.Add_FractionSimple("Interim parameter val", "2", "", "1", "", "", "", "r", "o", "2", "", Round(co, 4), " ")

            ' The result is assigned to the function name and returned implicitly at End Function.
            AASHTO_9TH_Pez_6_9_4_1_3_5 = Pez * co
            MyCalc.Add_TwoParameterMultiply("P", "e", "val", "1", "val", "2", Round(AASHTO_9TH_Pez_6_9_4_1_3_5, 3), " Eq. 6.9.4.1.3-5")

        End Function

    End Class

End Module
