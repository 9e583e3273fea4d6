' Computes allowable stresses (in ksi) for a steel member by allowable stress design (ASD): major-
' and minor-axis bending, compression and tension. It then combines them into an interaction
' ratio, and also checks slenderness and writes a text report for a separate LRFD path. Each
' stress function reads the section (MyS) and member data (MyB), returns a stress, and writes the
' governing equation label into MyEQ by reference. Check_SteelBeam_ASD reads MyB.Fa, MyB.Fbx and
' MyB.Fby, so those must already hold allowable stresses before it runs. Working lines are
' appended to MyCalc as row strings for display.
Imports System.Math
Imports DevEx_Ribbon_Shapefiles
Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress.XtraRichEdit.Layout

Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Major-axis allowable bending stress. Types 0, 3 and 10 and custom sections take the
        ''' flanged path, which compares the unbraced length Lb (feet) with Lp: compactness decides
        ''' Fb at or below Lp, and lateral-torsional buckling decides it above. Types 1 and 2 get a
        ''' fixed fraction of Fy. MyFB starts at 0, so any other type returns 0. MyB.Cb may be
        ''' lowered to 2.3 and is written back to the caller.
        ''' </summary>
        Function FbX_ASD(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String)

            Dim MyFB As Double
            Dim LTB_Eq As String

            ' The Or operators evaluate every test; a custom section enters here whatever its Type
            ' value.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                'STEP 1 DETERMINE THE bf/2tf RATIO
                'STEP 2 DETERMINE THE Lp and Lr LIMITS

                Dim Aw As Double = MyS.bf * MyS.tf
                ' Lp is the smaller of 76 bf/sqrt(Fy) and 20000/(d Fy/Af) in inches, divided by 12
                ' to compare with Lb in feet. With bf=8, tf=0.5, d=16 and Fy=36, this gives
                ' min(101.3, 138.9)/12 = 8.44 ft.
                Dim Lp As Double = Min(76 * MyS.bf / Pow(MyS.Fy, 0.5), 20000 / (MyS.D * MyS.Fy / Aw)) / 12
                Dim Lr As Double
                Dim RT As Double
                Dim CKT As Double
                Dim Fl As Double
                Dim JC As Double

                ' At or below Lp, the flags pick the equation: 0 is compact and 1 is noncompact.
                ' The later buckling block needs Lb > Lp, so only one of the two blocks assigns
                ' MyFB.
                If MyB.Lb <= Lp Then
                    ' Compact web and flange: the allowable is Fy scaled by the code object's RbX
                    ' coefficient.
                    If MyS.WebIsCompact = 0 And MyS.FlangeIsCompact = 0 Then
                        'Section 1.5.1.4.1.a -STEP 3 COMPACT GIRDERS
                        MyFB = MyC.RbX * MyS.Fy
                        MyEQ = "ASD F1-1"
                    ElseIf MyS.WebIsCompact = 0 And MyS.FlangeIsCompact = 1 _
                    And MyS.Fy <= 65 Then
                        'WEB COMPACT INELASTIC FLANGE
                        'Section 1.5.1.4.1.b -STEP 5 COMPACT OR noncompact sections
                        MyFB = MyS.Fy * (0.79 - 0.002 * MyS.bf * Pow(MyS.Fy, 0.5) / (2 * MyS.tf))
                        ' F1-3 reduces Fy by the flange ratio bf/2tf. With bf/2tf=8 and Fy=50:
                        ' 0.79 - 0.002*8*7.071 = 0.677, so Fb = 33.8 ksi. A custom section with a
                        ' compact web also lands here, ahead of the F1-4 test.
                        MyEQ = "ASD F1-3"
                    ElseIf MyS.IsCustom And MyS.Fy <= 65 And MyS.FlangeIsCompact = 1 Then
                        ' Web ratio T/tw sets Kc. Above 70, Kc = 4.05/ratio^0.46 (ratio 100 gives
                        ' 0.487), which raises Fy/Kc and lowers Fb. Otherwise Kc is 1 and the
                        ' result equals F1-3.
                        JC = MyS.T / MyS.tw
                        Dim Kc As Double
                        If JC > 70 Then
                            Kc = 4.05 / Pow(JC, 0.46)
                        Else
                            Kc = 1.0#
                        End If
                        MyFB = MyS.Fy * (0.79 - 0.002 * MyS.bf * Pow((MyS.Fy / Kc), 0.5) / (2 * MyS.tf))
                        MyEQ = "ASD F1-4"
                    Else
                        ' This covers every other case, such as Fy above 65 or a slender flag: 0.6
                        ' Fy.
                        MyFB = 0.6 * MyS.Fy
                        MyEQ = "ASD F1-5"
                    End If
                End If

                'STEP 10 LATERAL TORSIONAL BUCKLING CHECK
                'Section 1.5.1.4.1.c -STEP 5 COMPACT OR NON-COMPACT STOCKY SECTIONS
                If MyB.Lb > Lp AndAlso MyS.WebIsCompact >= 0 Then
                    'LATERAL TORSIONAL BUCKLING CHECK
                    MyB.Cb = Min(MyB.Cb, 2.3)
                    '1.5.1.4.1.c -STEP 5 COMPACT OR NON-COMPACT STOCKY SECTIONS
                    Lr = Pow(102000 * MyB.Cb / MyS.Fy, 0.5)
                    '1.5.1.4.1.c -STEP 6 SLENDER SECTIONS
                    RT = Pow(510000 * MyB.Cb / MyS.Fy, 0.5)
                    'Slenderness of the compression flange L/rT
                    Fl = MyB.Lb * 12 / MyS.rT
                    ' Before this test, Cb is capped at 2.3, and Lr and RT are reused as
                    ' slenderness bounds sqrt(102000 Cb/Fy) and sqrt(510000 Cb/Fy). Fl is
                    ' Lb*12/rT. With Cb=1 and Fy=36 the bounds are 53.2 and 119.0. When Fl is
                    ' below Lr, neither branch assigns and MyFB stays 0 until the F1-8 check
                    ' replaces it.
                    If Lr <= Fl And Fl <= RT Then
                        ' F1-6: with Fy=36, Fl=80 and Cb=1, (2/3 - 36*6400/1530000)*36 = 18.6 ksi.
                        MyFB = (2 / 3 - MyS.Fy * Pow(Fl, 2) / (1530000 * MyB.Cb)) * MyS.Fy
                        MyEQ = "ASD F1-6"
                    ElseIf Fl > RT Then
                        ' F1-7: with Fl=150 and Cb=1, 170000/22500 = 7.56 ksi.
                        MyFB = 170000 * MyB.Cb / Pow(Fl, 2)
                        MyEQ = "ASD F1-7"
                    End If

                    'Check minimum Fb EQ F1-8
                    Lr = 12000 * MyB.Cb / (MyB.Lb * 12 * MyS.D / Aw)
                    ' Lr now holds F1-8 = 12000 Cb/(Lb*12*d/Af). With Lb=10 ft, d=16, Af=4 and
                    ' Cb=1 this is 12000/480 = 25 ksi. When it beats the buckling value it governs
                    ' and relabels MyEQ. The line after caps the result at 0.6 Fy.
                    If Lr > MyFB Then
                        MyFB = Max(MyFB, Lr)
                        MyEQ = "ASD F1-8"
                    End If

                    'Limit allowable stress to 0.6Fy
                    MyFB = Min(MyFB, 0.6 * MyS.Fy)
                End If
            End If

            ' Pipe and hollow types ignore Lb: web flag 0 gives 0.66 Fy, and any other value gives
            ' 0.6 Fy.
            If MyS.Type = 1 Or MyS.Type = 2 Then
                If MyS.WebIsCompact = 0 Then
                    'Section 2.5.1.4.2.a -STEP 3 COMPACT SHAPES
                    'OR
                    'Section 2.5.1.4.2.b STOCKY SHAPES
                    'ALLOWABLE BUCKLING STRESS
                    MyFB = 0.66 * MyS.Fy
                    MyEQ = "ASD F3-1"
                Else
                    MyFB = 0.6 * MyS.Fy
                    MyEQ = "ASD F3-3"
                End If
            End If


            ' The result is also 0 for a flanged section above Lp whose web flag is negative.
            FbX_ASD = MyFB
        End Function

        ''' <summary>
        ''' Minor-axis allowable bending stress; unbraced length plays no part. Types 0, 3 and 10
        ''' choose by the flange flag and Fy, and types 1 and 2 repeat the major-axis rule. Any
        ''' other non-custom type returns 0.
        ''' </summary>
        Function FbY_ASD(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String)
            Dim MyFB As Double

            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.Type = 10 Then
                'STEP 1 DETERMINE THE bf/tf RATIO
                If MyS.FlangeIsCompact = 0 And MyS.Fy <= 65 Then
                    'Section 1.5.1.4.2.a -STEP 3 COMPACT GIRDERS
                    MyFB = 0.75 * MyS.Fy
                    MyEQ = "ASD F2-1"
                ElseIf MyS.FlangeIsCompact = 1 And MyS.Fy <= 65 Then
                    'Section 1.5.1.4.2.b -STEP 4 COMPACT AND noncompact GIRDERS
                    MyFB = MyS.Fy * (1.075 - 0.005 * (0.5 * MyS.bf / MyS.tf) * Pow(MyS.Fy, 0.5))
                    ' F2-3 with bf/2tf=8 and Fy=50: 1.075 - 0.005*8*7.071 = 0.792, so Fb = 39.6
                    ' ksi.
                    MyEQ = "ASD F2-3"
                Else
                    MyFB = 0.6 * MyS.Fy
                    MyEQ = "ASD F2-2"
                End If
            End If
            ' Runs after the type test, so a custom section always ends at 0.6 Fy, overriding any
            ' value set above.
            If MyS.IsCustom Then
                MyFB = 0.6 * MyS.Fy
                MyEQ = "ASD F2-2"
            End If

            If MyS.Type = 1 Or MyS.Type = 2 Then
                If MyS.WebIsCompact = 0 Then
                    'COMPACT SHAPE
                    MyFB = MyS.Fy * 0.66
                    MyEQ = "ASD F3-1"
                Else
                    MyFB = MyS.Fy * 0.6
                    MyEQ = "ASD F3-3"
                End If
            End If

            FbY_ASD = MyFB
        End Function

        ''' <summary>
        ''' Allowable axial compressive stress. Three kL/r values are formed, the largest governs,
        ''' and Cc is compared with it to choose E2-1 or E2-2. When the flags mark the section
        ''' slender, a plate-buckling estimate capped by E2-2 is used instead. Each step is logged
        ''' to MyCalc, and other types return 0.
        ''' </summary>
        Function Fa_Comp_ASD(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyCalc As List(Of String))

            Dim MyKLr As Double
            Dim MyKLrx As Double
            Dim MyKLry As Double
            Dim MyKLrt As Double
            Dim MyFa As Double
            Dim MyCc As Double
            Dim MyFae As Double
            Dim K As Double
            Dim LL As Double = Max(Max(MyB.Lx, MyB.Ly), MyB.Lb)
            Dim MyS1, MyS2 As String
            Dim n, v, kc As Double

            'Calculate KL/R for given size.
            MyS1 = "Determine kL/r ratios for all directions."
            MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

            ' Lengths are in feet, so times 12 gives inches over the radius of gyration. The first
            ' ratio pairs Kx with Lb rather than Lx.
            MyKLrx = MyB.Kx * MyB.Lb * 12 / MyS.rX
            MyKLry = MyB.Ky * MyB.Ly * 12 / MyS.rY
            MyKLrt = MyB.Kx * MyB.Lx * 12 / MyS.rX

            MyS1 = "for flange kx * Lb/rx = " & Round(MyKLrx, 3)
            MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
            MyS1 = "for strong x-x axis kx * Lx/rx = " & Round(MyKLrt, 3)
            MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
            MyS1 = "for weak axis ky * Ly/ry = " & Round(MyKLry, 3)
            MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

            ' The largest of the three ratios governs.
            MyKLr = Max(MyKLrx, MyKLry)
            MyKLr = Max(MyKLr, MyKLrt)
            MyS1 = "Critical kL/r= " & Round(MyKLr, 3)
            MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
            MyKLrx = MyKLr

            ' For flanged shapes, E2 applies only when both flags are 0 or 1; a 2 in either flag
            ' selects the slender estimate.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                'USE SECTION E2 -
                'DETERMINE IF SECTIONS ARE NON-COMPACT OR SLENDER
                If MyS.WebIsCompact <= 1 And MyS.FlangeIsCompact <= 1 Then

                    'STEP 1 DETERMINE THE KL/r ratio and Cc
                    MyCc = Pow(2 * PI ^ 2 * MyS.E / (MyS.Fy), 0.5)
                    ' Cc = sqrt(2 pi^2 E/Fy). With E=29000 this is 126.1 for Fy=36 and 107.0 for
                    ' Fy=50.
                    MyS1 = "Cc= (2 x " & GREEK_PI & "^2 x E/Fy)^0.5 = " & Round(MyCc, 3)
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

                    'STEP 2 DETERMINE ALLOWABLE BUCKLING STRESS FOR COMPRESSION
                    If MyKLr < MyCc Then
                        'Eq. E2-1
                        MyS1 = "kL/r smaller than Cc, equation E2-1 applies for allowable compression."
                        MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                        ' E2-1 with kL/r=60, Cc=126.1 and Fy=36: the numerator is 0.887*36 = 31.9
                        ' and the denominator is 1.667 + 0.178 - 0.013 = 1.832, so Fa = 17.4 ksi.
                        MyFa = (1 - 0.5 * (MyKLr / MyCc) ^ 2) * MyS.Fy / (5 / 3 + 3 * MyKLr / (8 * MyCc) - MyKLr ^ 3 / (8 * MyCc ^ 3))
                        MyS1 = "Fa= [1- (kL/r)^2/(2*Cc^2)] Fy/[5/3 + 3 (kL/r)/(8 Cc) - (kL/r)^3/(8 Cc^3)] = " & Round(MyFa, 2) & "ksi"
                        MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                        MyEQ = "ASD E2-1"
                    Else
                        'Eq. E2-2
                        MyS1 = "kL/r greater than Cc, equation E2-2 applies for allowable compression."
                        MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                        ' kL/r equal to Cc also falls here. With kL/r=150 and E=29000:
                        ' 3434621/517500 = 6.64 ksi.
                        MyFa = 12 * PI ^ 2 * MyS.E / (23 * MyKLr ^ 2)
                        MyS1 = "Fa= 12 " & GREEK_PI & "^2 E/[23 (kL/r)^2]= " & Round(MyFa, 2) & "ksi"
                        MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                        MyEQ = "ASD E2-2"
                    End If
                Else
                    'CLASS NOTES EQ. C-B5-1
                    '14_6340_Lect_5
                    n = 1.0
                    v = 0.3
                    kc = 0.425
                    MyS1 = "Slender section, allowable compression EQ. ASD C-B5-1 used which is approximate. n=1, v=0.3, kc=0.425"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    ' Plate buckling of the web using clear depth (D - 2k)/tw. With n=1 the square
                    ' root is 1. The result is capped by the E2-2 Euler value two steps later, and
                    ' MyEQ carries a warning label instead of an equation.
                    MyFa = kc * (PI ^ 2 * MyS.E * Pow(n, 0.5) / (12 * (1 - v ^ 2) * ((MyS.D - 2 * MyS.k) / MyS.tw) ^ 2))
                    MyFae = 12 * PI ^ 2 * MyS.E / (23 * MyKLr ^ 2)
                    MyS1 = "Fa= kc " & GREEK_PI & "^2 x n^0.5/[12 x (1-v^2) x ((D-2k)/tw)^2]= " & Round(MyFa, 2) & "ksi"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyS1 = "But smaller than Fa= 12 " & GREEK_PI & "^2 E/[23 (kL/r)^2]= " & Round(MyFae, 2) & "ksi, EQ. E2-2"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyFa = Min(MyFa, MyFae)
                    MyS1 = "Fac= " & Round(MyFa, 3) & "ksi"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyEQ = "WARNING EQ. ASD C-B5-1 IS APPROX."
                End If
            End If


            ' Pipe and hollow types use only the web flag: 0 or 1 follows E2, and 2 uses the
            ' wall-based estimate below.
            If MyS.Type = 1 Or MyS.Type = 2 Then
                'USE SECTION 5.1.2 -STEP 1 COMPACT, OR NON-COMPACT CIRCULAR sectionS
                'HAVE THE SAME EQ. AS ABOVE
                'IF SLENDER CIRCULAR
                If MyS.WebIsCompact <= 1 Then

                    'STEP 1 DETERMINE THE KL/r ratio and Cc
                    MyCc = Pow(2 * PI ^ 2 * MyS.E / (MyS.Fy), 0.5)
                    MyS1 = "Cc= (2 x " & GREEK_PI & "^2 x E/Fy)^0.5 = " & Round(MyCc, 3)
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

                    'STEP 2 DETERMINE ALLOWABLE BUCKLING STRESS FOR COMPRESSION
                    If MyKLr < MyCc Then
                        'Eq. E2-1
                        MyS1 = "kL/r smaller than Cc, equation E2-1 applies for allowable compression."
                        MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                        MyFa = (1 - 0.5 * (MyKLr / MyCc) ^ 2) * MyS.Fy / (5 / 3 + 3 * MyKLr / (8 * MyCc) - MyKLr ^ 3 / (8 * MyCc ^ 3))
                        MyS1 = "Fa= [1- (kL/r)^2/(2*Cc^2)] Fy/[5/3 + 3 (kL/r)/(8 Cc) - (kL/r)^3/(8 Cc^3)] = " & Round(MyFa, 2) & "ksi"
                        MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                        MyEQ = "ASD E2-1"
                    Else
                        'Eq. E2-2
                        MyS1 = "kL/r greater than Cc, equation E2-2 applies for allowable compression."
                        MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                        MyFa = 12 * PI ^ 2 * MyS.E / (23 * MyKLr ^ 2)
                        MyS1 = "Fa= 12 " & GREEK_PI & "^2 E/[23 (kL/r)^2]= " & Round(MyFa, 2) & "ksi"
                        MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                        MyEQ = "ASD E2-2"
                    End If
                Else
                    'CLASS NOTES EQ. C-B5-1
                    '14_6340_Lect_5
                    n = 1.0
                    v = 0.3
                    kc = 0.425
                    MyS1 = "Slender section, allowable compression EQ. ASD C-B5-1 used which is approximate. n=1, v=0.3, kc=0.425"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    ' Same plate formula, with slenderness taken as (D - 2 tP)/tP from the wall
                    ' thickness.
                    MyFa = kc * (PI ^ 2 * MyS.E * Pow(n, 0.5) / (12 * (1 - v ^ 2) * ((MyS.D - 2 * MyS.tP) / MyS.tP) ^ 2))
                    MyFae = 12 * PI ^ 2 * MyS.E / (23 * MyKLr ^ 2)
                    MyS1 = "Fa= kc " & GREEK_PI & "^2 x n^0.5/[12 x (1-v^2) x ((D-2 tp)/tp)^2]= " & Round(MyFa, 2) & "ksi"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyS1 = "But smaller than Fa= 12 " & GREEK_PI & "^2 E/[23 (kL/r)^2]= " & Round(MyFae, 2) & "ksi, EQ. E2-2"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyFa = Min(MyFa, MyFae)
                    MyS1 = "Fa= " & Round(MyFa, 3) & "ksi"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyEQ = "WARNING EQ. ASD C-B5-1 IS APPROX."
                End If
            End If

            Fa_Comp_ASD = MyFa
        End Function

        ''' <summary>
        ''' Tension allowable is 0.6 Fy for any section; the other arguments are not read.
        ''' </summary>
        Function Fa_Tens_ASD(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code)

            Return 0.6 * MyS.Fy

        End Function

        ''' <summary>
        ''' Combined axial and bending ratio, returned as R1 where 1.0 or less passes. P is positive
        ''' in compression and negative in tension, and moments are in kip-ft. Mdes_XX returns the
        ''' major-axis moment (kip-ft) that would bring the governing equation to 1.0 with the other
        ''' actions held fixed. It falls back to MyB.MaX when that cannot be computed.
        ''' </summary>
        Function Check_SteelBeam_ASD(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, P As Double, Mx As Double, Myy As Double, ByRef MyCalc As List(Of String), ByRef Mdes_XX As Double) As Double

            Dim sa As Double  'AXIAL LOAD
            Dim sbx As Double 'Bending stress in major x-x axis
            Dim sby As Double 'Bending stress in minor y-y axis
            Dim MYRAT As Double
            Dim R1, R2, R3, R4, R5 As Double
            Dim MyS1 As String
            Dim FeX, FeY As Double

            'STEP 1 Calculate stresses
            'Calculate sa
            sa = P / MyS.A
            ' Axial stress P/A in ksi, keeping the sign of P; the tension test at the end relies
            ' on it.
            MyS1 = "Axial stress sa= P/Ast= " & Round(P, 3) & "/" & Round(MyS.A, 2) & "= " & Round(sa, 2) & " ksi"
            MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

            'Bending Stress ksi sbx=Mx 12/Sxx
            sbx = Abs(Mx * 12 / MyS.Sxx)
            ' Moments times 12 convert kip-ft to kip-in, over section modulus gives ksi. Abs drops
            ' the moment sign, so both bending ratios are always non-negative.
            MyS1 = "Bending stress major axis sbx= Mx/Sxx= " & Round(Mx, 2) & " x 12/" & Round(MyS.Sxx, 2) & "= " & Round(sbx, 2) & " ksi"
            MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
            'Bending Stress ksi sby=My 12/Syy
            sby = Abs(Myy * 12 / MyS.Syy)
            MyS1 = "Bending stress minor axis sby= My/Syy= " & Round(Myy, 2) & " x 12/" & Round(MyS.Syy, 2) & "= " & Round(sby, 2) & " ksi"
            MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

            ' This default survives for tension and whenever the remaining-capacity term below is
            ' not positive.
            Mdes_XX = MyB.MaX

            ' P of zero counts as compression: the ratio is then 0 and H1-3 is used.
            If P >= 0 Then
                'C. ALLOWABLE STRENGTH DESIGN ASD
                'STEP 1 DETERMINE THE AXIAL STRESS RATIO fa/Fa
                'COMPARE axial RATIO with 0.15.
                MYRAT = sa / MyB.Fa
                MyS1 = "Axial stress/allowable compressive load ratP= sa/Fa = " & Round(MYRAT, 3)

                ' Three cases follow: a ratio from 0.15 to 1.0 uses H1-1 and H1-2, below 0.15 uses
                ' H1-3, and anything else gets a warning. A ratio that is NaN fails both tests and
                ' also reaches the warning branch.
                If MYRAT >= 0.15 And MYRAT <= 1.0 Then

                    'BENDING STRESS AMPLIFICATION
                    'Fex Euler Stress x-x
                    FeX = 12 * PI ^ 2 * MyS.E / (23 * (MyB.Kx * MyB.Lx * 12 / MyS.rX) ^ 2)
                    ' Amplified major-axis term Cmx fbx/((1 - fa/F'ex) Fbx). With KxLx/rx=60, F'ex
                    ' = 41.5 ksi, and fa=10 ksi amplifies by 1/0.759 = 1.32.
                    R2 = MyB.CmX * sbx / ((1 - sa / FeX) * MyB.Fbx)

                    'Fey Euler Stress y-y
                    FeY = 12 * PI ^ 2 * MyS.E / (23 * (MyB.Ky * MyB.Ly * 12 / MyS.rY) ^ 2)
                    R3 = MyB.CmY * sby / ((1 - sa / FeY) * MyB.Fby)


                    MyS1 = "Fex= 12 " & GREEK_PI & "^2 E/[23 (Kx Lx/rx)^2]= " & Round(FeX, 2) & "ksi"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyS1 = "Fey= 12 " & GREEK_PI & "^2 E/[23 (Ky Ly/ry)^2]= " & Round(FeY, 2) & "ksi"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

                    'MAKE THE FOLLOWING EQUATION =<1.0
                    'If ratio is greater than 0.15 USE AISC EQ. H1-1
                    R1 = MYRAT + R2 + R3

                    ' R1 is the H1-1 sum of the axial ratio and both amplified bending terms.
                    MyEQ = "fa/Fa>=0.15 ASD H1-1"
                    MyS1 = "fa/Fa is greater than 0.15, Eq. H1-1 applies for combined stress check."
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyS1 = "RAT.H1-1= fa/Fa + Cmx fbx/[(1-fa/Fex)Fbx] + Cmy fby/[(1-fa/Fey)Fby]= " & Round(R1, 3)
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    'HOWEVER, CHECK IF EQ. H1-2 CONTROLS
                    R4 = sa / (0.6 * MyS.Fy) + sbx / MyB.Fbx + sby / MyB.Fby
                    MyS1 = "Examine if equation H1-2 is more critical."
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyS1 = "RAT.H1-2= fa/(0.60Fy) + fbx/Fbx + fby/Fby = " & Round(R4, 3)
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    ' The larger of H1-1 and H1-2 governs, and the moment capacity below is solved
                    ' from whichever one controls.
                    If R4 > R1 Then
                        R1 = R4
                        MyS1 = "Equation H1-2 is more critical than H1-1, stress ratio= " & Round(R1, 3)
                        MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

                        MyEQ = "fa/Fa>=0.15 ASD H1-2"
                        If sa / (0.6 * MyS.Fy) + sby / MyB.Fby < 1.0 Then
                            ' Solves H1-2 for the major-axis moment at ratio 1. With fa/0.6Fy=0.3,
                            ' fby/Fby=0.2, Fbx=24 and Sxx=100: 0.5*24*100/12 = 100 k-ft.
                            Mdes_XX = (1.0 - sa / (0.6 * MyS.Fy) - sby / MyB.Fby) * MyB.Fbx * MyS.Sxx / 12
                        End If
                    Else
                        If MYRAT + R3 < 1.0# Then
                            ' Solves H1-1 for the major-axis moment, undoing the amplification and
                            ' Cmx: (1 - fa/Fa - R3)(1 - fa/F'ex)Fbx Sxx/(Cmx*12).
                            Mdes_XX = (1.0 - MYRAT - R3) * ((1.0# - sa / FeX) * MyB.Fbx) * MyS.Sxx / MyB.CmX / 12
                        End If
                    End If

                ElseIf MYRAT < 0.15 Then
                    'OTHERWISE USE H1-3
                    'IF THE AXIAL RATIO IS LESS THAN 0.15
                    MyS1 = "fa/Fa smaller than 0.15, equation H1-3 is permitted."
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

                    'Calculate Fx Euler Buckling Stress
                    FeX = 12 * PI ^ 2 * MyS.E / (23 * (MyB.Kx * MyB.Lx * 12 / MyS.rX) ^ 2)

                    'Calculate Fy Euler Buckling Stress
                    FeY = 12 * PI ^ 2 * MyS.E / (23 * (MyB.Ky * MyB.Ly * 12 / MyS.rY) ^ 2)

                    MyS1 = "Fex= 12 " & GREEK_PI & "^2 E/[23 (Kx Lx/rx)^2]= " & Round(FeX, 2) & "ksi"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    MyS1 = "Fey= 12 " & GREEK_PI & "^2 E/[23 (Ky Ly/ry)^2]= " & Round(FeY, 2) & "ksi"
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

                    'MAKE THE FOLLOWING EQUATION =<1.0
                    R1 = MYRAT + sbx / MyB.Fbx + sby / MyB.Fby
                    MyEQ = "fa/Fa<=0.15 ASD H1-3"
                    MyS1 = "RAT.H1-3= fa/Fa + fbx/Fbx + fby/Fby = " & Round(R1, 3)
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")

                    If MYRAT + sby / MyB.Fby < 1.0# Then
                        ' Solves H1-3 the same way; no amplification is involved.
                        Mdes_XX = (1.0 - MYRAT - sby / MyB.Fby) * MyB.Fbx * MyS.Sxx / 12
                    End If
                Else
                    R1 = MYRAT + sbx / MyB.Fbx + sby / MyB.Fby
                    MyEQ = "WARNING: AXIAL FORCE EXCEEDS MAX. ALLOWABLE"
                    MyS1 = MyEQ & Round(R1, 3)
                    MyCalc.Add("<row><c><x v='" & MyS1 & "'/></c></row>")
                    If MYRAT + sby / MyB.Fbx < 1.0# Then
                        Mdes_XX = (1.0# - MYRAT - sby / MyB.Fbx) * MyS.Sxx / 12
                    End If
                End If
            End If

            'TENSION MEMBER SECTION H2 DESIGN
            If sa < 0 Then
                ' Tension replaces R1 with |fa|/Fa plus the unamplified bending ratios. MyB.Fa is
                ' expected to hold the tension allowable here. The compression block was skipped,
                ' so Mdes_XX stays MyB.MaX.
                R1 = Abs(sa) / MyB.Fa + sbx / MyB.Fbx + sby / MyB.Fby
                MyEQ = "TENSION ASD H2-2"
            End If
            Return R1
        End Function

        ''' <summary>
        ''' Returns slenderness warnings as CRLF-terminated lines, or an empty string when no ratio
        ''' exceeds its limit.
        ''' </summary>
        Function Check_KLR(ByRef MyS As SteelBeam, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check) As String

            Dim MyKLR_X As Double
            Dim MyKLR_Y As Double
            Dim ErrorKLR As String = ""

            'Calculate kl/r ratios KL/R
            'Kx Lx/rx

            Try
                MyKLR_X = MyB.Kx * MyB.Lx * 12 / MyS.rX
                MyKLR_Y = MyB.Ky * MyB.Ly * 12 / MyS.rY
            Catch ex As Exception
                MyKLR_X = 0
                MyKLR_Y = 0
                ErrorKLR &= "ERROR: KL/r could not be calculated r=0" & vbCrLf
            End Try

            ' The limit for compression (P of zero or more) is 200; for tension it is 300.
            If MyL.P >= 0 Then
                'Maximum slenderness ratio for compression members: 200
                If MyKLR_X > 200 Then
                    ErrorKLR &= "SLENDERNESS WARNING: For Compression Kx Lx /rX  = " & Round(MyKLR_X, 1) & " > 200" & vbCrLf
                End If
                If MyKLR_Y > 200 Then
                    ErrorKLR &= "SLENDERNESS WARNING: For Compression Ky Ly /rY  = " & Round(MyKLR_Y, 1) & " > 200" & vbCrLf
                End If
            Else
                'Maximum slenderness ratio for tension members: 300
                If MyKLR_X > 300 Then
                    ErrorKLR &= "SLENDERNESS WARNING: Kx Lx /rX  = " & Round(MyKLR_X, 1) & " > 300" & vbCrLf
                End If
                If MyKLR_Y > 300 Then
                    ErrorKLR &= "SLENDERNESS WARNING: Ky Ly /rY  = " & Round(MyKLR_Y, 1) & " > 300" & vbCrLf
                End If
            End If

            Return ErrorKLR
        End Function

        ''' <summary>
        ''' Builds the LRFD text report and fills MyB.Fa, Pa, MaX, MaY and StressCheck, returning
        ''' the text in MyResult. The order matters: the compactness call comes before the flag
        ''' reports and the capacity functions that read the flags. The axial capacity comes before
        ''' the moment capacities, and the combined check comes last. LTB_Eq is overwritten by each
        ''' capacity call, so each report line takes the label from the call just before it.
        ''' </summary>
        Public Sub LRFD_2_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyL As BeamLoad, ByRef MyB As Beam_Check, ByRef MyResult As String)
            Dim LTB_Eq As String = ""
            Dim Output2 As String = ""
            Dim Output As String = ""

            Dim fu As Double  'AXIAL LOAD
            Dim Fcx As Double 'Bending stress in major x-x axis
            Dim Fcy As Double 'Bending stress in minor y-y axis

            ' The sign of P carries through; negative means tension and selects the tension branch
            ' below.
            fu = MyL.P / MyS.A

            ' Dead-load moments are added by magnitude to the applied moments. With Mx=40, MxDL=10
            ' and Sxx=100: 50*12/100 = 6 ksi.
            Dim Max_Mx_LRFD As Double = (Abs(MyL.Mx) + Abs(MyL.MxDL)) * 12 / MyS.Sxx
            Dim Max_My_LRFD As Double = (Abs(MyL.Myy) + Abs(MyL.MyDL)) * 12 / MyS.Syy

            'INPUT
            Output2 = "SECTION: " & MyS.DES & vbCrLf
            ' Types 3 and 10 get no type line, and a custom section gets its own line in addition
            ' to any type line.
            If MyS.Type = 0 Then
                Output2 &= "Section is W or I beam" & vbCrLf
            End If
            If MyS.Type = 1 Then
                Output2 &= "Section is pipe" & vbCrLf
            End If
            If MyS.Type = 2 Then
                Output2 &= "Section is hollow type" & vbCrLf
            End If
            If MyS.IsCustom Then
                Output2 &= "Section is custom" & vbCrLf
            End If
            Output2 &= MyS.Section & vbCrLf
            Output &= Output2 & vbCrLf

            Output2 = "Dead Load Moments: MxDL= " & Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Round(MyL.MyDL, 2) & " k-ft"
            Output &= Output2 & vbCrLf

            'Check KL/R condition
            Output2 = Check_KLR(MyS, MyL, MyB)
            ' Check_KLR text already ends in line breaks, or is empty when there are no warnings.
            Output &= Output2

            'NOTE:
            'COMPRESSION ONLY: CHECK "fu" and "fc" w/ (5, 6)
            'TENSION/BENDING CONDITION: ACTS LIKE BENDING
            ' CHECK EQUATION "fu" and "fc" w/(6)
            LRFD_2_IsCompact(MyS, Max(fu, 0), MyS.WebIsCompact, MyS.FlangeIsCompact, MyS.FlangeIsCompactB)

            ' The flags were just classified using max(fu, 0), so tensile stress counts as zero
            ' axial stress. The third flag describes the flange in flexure and feeds the
            ' minor-axis capacity below.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        Output2 = "Section has compact web"
                    Case 1
                        Output2 = "Section has noncompact web"
                    Case 2
                        Output2 = "Section has slender web"
                End Select
                Output &= Output2 & vbCrLf

                Select Case MyS.FlangeIsCompact
                    Case 0
                        Output2 = "Section has compact flange in compression"
                    Case 1
                        Output2 = "Section has noncompact flange in compression"
                    Case 2
                        Output2 = "Section has slender flange in compression"
                End Select
                Output &= Output2 & vbCrLf

                Select Case MyS.FlangeIsCompactB
                    Case 0
                        Output2 = "Section has compact flange in flexure"
                    Case 1
                        Output2 = "Section has noncompact flange in flexure"
                    Case 2
                        Output2 = "Section has slender flange in flexure"
                End Select
                Output &= Output2 & vbCrLf


            End If

            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        Output2 = "Pipe is compact"
                    Case 1
                        Output2 = "Pipe is noncompact"
                    Case 2
                        Output2 = "Pipe is slender"
                End Select
                Output &= Output2 & vbCrLf

            End If


            If MyS.Type = 2 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        Output2 = "Section is compact"
                    Case 1
                        Output2 = "Section is noncompact"
                    Case 2
                        Output2 = "Section is slender"
                End Select
                Output &= Output2 & vbCrLf
            End If

            'DETERMINE IF AXIAL LOAD IS IN TENSION OR COMPRESSION
            If fu >= 0 Then
                Output &= "Axial Compression Stress, fa= " & Round(Abs(fu), 2) & " ksi" & vbCrLf
            Else
                Output &= "Axial Tensile Stress, fa= " & Round(Abs(fu), 2) & " ksi" & vbCrLf
            End If
            Output &= "Bending Stress in X-X, fbx= " & Round(Abs(Max_Mx_LRFD), 2) & " ksi" & vbCrLf
            Output &= "Bending Stress in Y-Y, fby= " & Round(Abs(Max_My_LRFD), 2) & " ksi" & vbCrLf

            ' Capacity stress times area gives axial capacity in kips, stored in MyB.Pa for the
            ' report and for later use.
            If fu >= 0 Then
                'COMPRESSION STRESS
                MyB.Fa = Fu_Comp_LRFD_2(MyS, MyB, MyC, LTB_Eq)
                'Multiply by A to obtain the compressive capacity
                MyB.Pa = MyB.Fa * MyS.A
                Output &= "Ult. Compression Cap. f Pn= " & Round(MyB.Pa, 2) & " k, Eq. " & LTB_Eq & vbCrLf
            Else
                'AXIAL TENSILE LOAD
                MyB.Fa = Fu_Tens_LRFD_2(MyS)

                'Always calculate MyB.Pa for capacity from axial load
                MyB.Pa = MyB.Fa * MyS.A
                Output &= "All. Tension Cap f Pn= " & Round(MyB.Pa, 2) & " k" & vbCrLf
            End If

            'Set Mux
            MyB.MaX = Mux_LRFD_2(MyS, MyB, MyC, LTB_Eq)
            Output &= "Ult. Bending Cap. fMnx= " & Round(MyB.MaX, 2) & " k-ft, Eq. " & LTB_Eq & vbCrLf
            ' The minor-axis capacity is given the web flag and the flexure flange flag
            ' explicitly.
            MyB.MaY = Muy_LRFD_2(MyS, MyB, MyC, LTB_Eq, MyS.WebIsCompact, MyS.FlangeIsCompactB)
            Output &= "Ult. Bending Cap. fMny= " & Round(MyB.MaY, 2) & " k-ft, Eq. " & LTB_Eq & vbCrLf

            'LIMIT STRESS CHECK TO 3 DECIMAL PLACES
            MyB.StressCheck = Round(Check_SteelBeam_LRFD_2(MyS, MyB, MyC, LTB_Eq, MyL.P, Abs(MyL.Mx) + Abs(MyL.MxDL), Abs(MyL.Myy) + Abs(MyL.MyDL)), 3)

            ' StressCheck has already been rounded to three decimals, so a raw 1.0004 becomes 1.0
            ' and reports as adequate.
            If MyB.StressCheck > 1.0 Then
                Output2 = ">1.0 Section not adequate."
            Else
                Output2 = "<=1.0 Section adequate."
            End If

            Output &= "Combined Stress Check= " & MyB.StressCheck & " " & Output2 & " Eq. " & LTB_Eq & vbCrLf

            ' MyResult receives the full report text only after all the steps above have run.
            MyResult = Output
        End Sub


    End Class

End Module
