' Computes the vertical and horizontal stresses that line loads cause at a point in the soil, and
' writes most steps of the horizontal calculation into an XML report as it goes. SH_LineLoad picks
' one of three formulas for the vertical load: a Boussinesq surface formula, a wall-height formula
' (Terzaghi near the wall, DB33/T 1008-2014 further out), or Melan's solution for a buried load.
' It then adds the share of the horizontal load component. SZ_LineLoad does the same for vertical
' stress. The two AtPoint functions loop over a list of line loads, keeping those active at the
' stage and not on the wall. They turn each load's position into offsets from the point and sum
' the single-load stresses times a load factor, and both swallow exceptions and return whatever
' sum was reached.
Option Explicit On
Option Strict Off

Partial Module MOD_DeepCalculator

    'This class will calculate results using some simplifications
    Partial Public Class DeepCalculatorSimple
        'Horizontal surcharge from a line load (Boussinesq, Terzaghi, DB33/T 1008-2014 or Melan)
        'IsSurface -> is the strip at surface or within soil
        Public Shared Function SH_LineLoad(ByVal MyPX As Double, ByVal MyPZ As Double, ByVal v As Double, ByVal DZ As Double, ByVal DX As Double, _
                                           ByVal IsSurface As Boolean, ByRef d As Double, ByVal Hwall As Double, ByRef UseHwallEquationB As Boolean, ByRef OptEquationApproach As Integer, _
                                           ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ' Stays 0 unless a branch assigns it; the horizontal-component term at label 1000 is
            ' added on top of whatever the chosen branch left here.
            Dim s As Double     'Final Result
            Dim r2 As Double
            Dim m As Double
            Dim n As Double
            Dim r1 As Double
            ' Stays 0 unless the Melan branch ran, which is how the code at label 1000 tells
            ' whether r1, zd, rd and m still need computing.
            Dim rd As Double
            Dim zd As Double
            Dim t1 As Double
            Dim t2 As Double
            Dim t1b As Double
            Dim t1c As Double
            Dim t2a As Double
            Dim t2b As Double
            Dim t2c As Double

            'Select case Option Equation Approach
            If OptEquationApproach > 0 Then
                ' A positive OptEquationApproach overrides IsSurface and UseHwallEquationB for the
                ' vertical-load formula, but the term at label 1000 still follows IsSurface, so
                ' approach 1 with a buried load pairs a Boussinesq vertical part with a Melan
                ' horizontal part. Values above 3 match no case and fall through to the IsSurface
                ' test.
                Select Case OptEquationApproach
                    Case 1 ' surface
                        GoTo 100
                    Case 2 ' within, plasticity
                        GoTo 200
                    Case 3 ' within, elasticity
                        GoTo 300
                End Select
            End If

            '1) At Surface

            If IsSurface = True Then
                ' UseHwallEquationB only matters for surface loads, where it switches them from
                ' Boussinesq to the wall-height formulas.
                If UseHwallEquationB = True Then GoTo 200

100:
                'Calculate distance
                r2 = (DX ^ 2 + DZ ^ 2) ^ 2

                'Calculate factor
                s = 2 * MyPZ * DX ^ 2 * DZ / (PI * r2)

                'Add calculation to report
                With MyXML
                    ' r2 holds r to the fourth power, not r squared. Example: Pz = 10, DX = 1, DZ
                    ' = 1 gives r2 = 4 and s = 2·10·1·1/(π·4) ≈ 1.592. If DX and DZ are both 0, r2
                    ' is 0 and the Double division yields NaN rather than an exception.
                    .Add_SimpleText("Calculate horizontal surcharge from Boussinesq Eq., Poulos and Davis Eq. 2.7.a:")
                    .Add_ThreeParameterMerge(GREEK_DELTA_CAP & "r" & "^4",
                                             "", "(" & GREEK_DELTA_CAP, "x", "2", "+", "", GREEK_DELTA_CAP, "z", "2", "", ")", "", "2", "",
                                                        Math.Round(r2, 3), " Eq. 2.7a")

                    ' Index i of each array forms one printed term: MyLines holds numerator text,
                    ' MyFactors its subscript and MyLines2 its exponent, while MyLines3,
                    ' MyFactors3 and MyLines4 do the same for the denominator.
                    Dim MyLines(2), MyFactors(2), MyLines2(2), MyFactors2(2), MyLines3(1), MyFactors3(1), MyLines4(1), MyFactors4(1) As String
                    MyLines(0) = "2 P" : MyFactors(0) = "z"
                    MyLines(1) = GREEK_DELTA_CAP : MyFactors(1) = "x" : MyLines2(1) = "2"
                    MyLines(2) = GREEK_DELTA_CAP : MyFactors(2) = "z" : MyLines2(2) = "2"
                    MyLines3(0) = GREEK_PI : MyLines3(1) = GREEK_DELTA_CAP : MyFactors3(1) = "r" : MyLines4(1) = "4"
                    .Add_FractionGeneric("Produced surcharge q", "h", MyFactors2, MyLines, MyFactors, MyLines2, MyFactors4, MyLines3, MyFactors3, MyLines4, Math.Round(s, 3), MyI.UnitS)
                End With
                ' Skips the wall-height and Melan blocks, so only the horizontal-component term
                ' remains.
                GoTo 1000

                '2) Within

200:
                '2a) Terzaghi method (as function of wall depth)
                If Hwall <= 0 Then Hwall = 1
                ' Hwall is ByVal, so replacing a non-positive height with 1 above only affects
                ' this call, and it keeps m and n finite.
                With MyXML
                    .Add_SimpleText("Calculate horizontal surcharge from Terzaghi equations that use wall height:")
                    ' m is never negative. n is clamped to 0 when DZ is negative, which makes the
                    ' Terzaghi formula give 0, whereas the DB33 function recomputes its own n from
                    ' Abs(DZ).
                    m = Math.Max(Math.Abs(DX / Hwall), 0)
                    .Add_TwoParameterFractionExtended("Factor m", "", GREEK_DELTA_CAP, "x", "", "H", "wall", "", Math.Round(m, 3), " ",
                                                        Math.Abs(Math.Round(DX, 3)), 1, 1, Math.Abs(Math.Round(Hwall, 3)))
                    n = Math.Max(DZ / Hwall, 0)
                    .Add_TwoParameterFractionExtended("Factor n", "", GREEK_DELTA_CAP, "z", "", "H", "wall", "", Math.Round(n, 3), " ",
                                                        Math.Abs(Math.Round(DZ, 3)), 1, 1, Math.Abs(Math.Round(Hwall, 3)))

                    'Verify near and far limits of the surcharge
                    If m <= 0.4 Then
                        ' Loads within 0.4 wall heights use the near formula. Example: Hwall = 10,
                        ' DX = 2, DZ = 4 gives m = 0.2, n = 0.4 and (0.16 + 0.16)² = 0.1024, so s
                        ' = 0.2·Pz/10·0.4/0.1024 ≈ 0.0781·Pz.
                        .Add_SimpleText("m is smaller equal than 0.4, thus:")
                        s = 0.2 * MyPZ / Hwall * n / (0.16 + n ^ 2) ^ 2

                        Dim MyLines(1), MyFactors(1), MyLines2(1), MyFactors2(1), MyLines3(3), MyFactors3(3), MyLines4(3), MyFactors4(3) As String
                        MyLines(0) = "2 P" : MyFactors(0) = "z"
                        MyLines(1) = "n"
                        MyLines3(0) = "H" : MyFactors3(0) = "wall"
                        MyLines3(1) = "(0.16 +" : MyLines3(2) = "n" : MyLines4(2) = "2"
                        MyLines3(3) = ")" : MyLines4(3) = "2"
                        .Add_FractionGeneric("Produced surcharge q", "h", MyFactors2, MyLines, MyFactors, MyLines2, MyFactors4, MyLines3, MyFactors3, MyLines4, Math.Round(s, 3), MyI.UnitS)
                        ' Skips the DB33 block, so exactly one of the two wall-height formulas is
                        ' used.
                        GoTo 1000
                    End If
                End With

                '2b) DB 33/T 1008-2014 method - rigid behaviour
                Dim mLoad As Double = 2
                ' mLoad = 2 makes the coefficient 2·mLoad = 4. Example: Hwall = 10, DX = DZ = 5
                ' gives m = n = 0.5 and (m² + n²)² = 0.25, so s = 4·Pz·0.25·0.5/(π·10·0.25) ≈
                ' 0.0637·Pz.
                s = SH_LineLoad_ChinaDB33_T1008_2014(MyPZ, v, DZ, DX, IsSurface, d, Hwall, mLoad)

                With MyXML
                    .Add_SimpleText("Calculate horizontal surcharge from DB33/T 1008-2014 equations that use wall height (rigid wall):")
                    Dim MyLines(2), MyFactors(2), MyLines2(2), MyFactors2(2), MyLines3(3), MyFactors3(3), MyLines4(3), MyFactors4(3) As String
                    MyLines(0) = "4 P" : MyFactors(0) = "z"
                    MyLines(1) = "n" : MyFactors(1) = "1.x"
                    MyLines(2) = "n" : MyFactors(2) = "2.z" : MyLines2(1) = "2"

                    MyLines3(0) = GREEK_PI & " H" : MyFactors3(0) = "wall"
                    MyLines3(1) = "(n" : MyFactors3(1) = "1.x" : MyLines4(1) = "2"
                    MyLines3(2) = "+ n" : MyFactors3(2) = "2.z" : MyLines4(2) = "2"
                    MyLines3(3) = ")" : MyLines4(3) = "2"

                    .Add_FractionGeneric("Produced surcharge q", "h", MyFactors2, MyLines, MyFactors, MyLines2, MyFactors4, MyLines3, MyFactors3, MyLines4, Math.Round(s, 3), MyI.UnitS)
                End With

                GoTo 1000

                '3) Within, elasticity
300:
                Dim RigidLines(2), RigidFactors(2), RigidLines2(2), RigidFactors2(2), RigidLines3(3), RigidFactors3(3), RigidLines4(3), RigidFactors4(3) As String
                RigidLines(0) = "1.28 P" : RigidFactors(0) = "z"
                RigidLines(1) = "n"
                RigidLines(2) = "m" : RigidLines2(2) = "2"
                RigidLines3(0) = "H" : RigidFactors3(0) = "wall"
                RigidLines3(1) = "(m" : RigidLines4(1) = "2"
                RigidLines3(2) = "+ n" : RigidLines4(2) = "2"
                RigidLines3(3) = ")" : RigidLines4(3) = "2"
                GoTo 1000

            Else
                'Line load within soil mass: Melan problem I
                With MyXML
                    ' Here d is the load's depth below the ground surface, as
                    ' Calculate_SH_LineLoads_AtPoint computes it.
                    .Add_SimpleText("Line load is within soil mass, apply Melan problem I, eq. 2.10b:")
                    ' Needs v > 0: v = 0 makes m infinite and the later (m+1)/(2m) NaN, with no
                    ' exception. Example: v = 0.25 gives m = 3, so t1 is scaled by 4/6 ≈ 0.667 and
                    ' t2 by 2/12 ≈ 0.167.
                    m = (1 - v) / v
                    .Add_TwoParameterFractionExtended("Factor m", "", "1 - v", "", "", "v", "", "", Math.Round(m, 4), "",
                                                        1 - v, 1, 1, v)

                    'Distance from the load
                    r1 = Math.Sqrt(DX ^ 2 + DZ ^ 2)
                    .Add_ThreeParameterMerge("r", "1", "(" & GREEK_DELTA_CAP, "x", "2", "+", "", GREEK_DELTA_CAP, "z", "2", "", ")", "", "0.5", "",
                                             Math.Round(r1, 3), " ")
                    .Add_SimpleEqual("d", "", Math.Round(d, 3), MyI.UnitL)
                    ' With the caller's values, DZ is load elevation minus point elevation and d
                    ' is surface minus load elevation, so zd is the point's depth below the
                    ' surface and zd − d equals DZ.
                    zd = DZ + d
                    .Add_TwoParameterAdd("z", "", GREEK_DELTA_CAP, "z", "d", "", Math.Round(zd, 3), MyI.UnitL)

                    'Distance from the mirrored load
                    rd = Math.Sqrt(DX ^ 2 + (d + zd) ^ 2)
                    ' rd measures from the load mirrored at height d above the surface, so its
                    ' vertical leg d + zd equals 2d + DZ.
                    .Add_ThreeParameterMerge("r", "2", "(" & GREEK_DELTA_CAP, "x", "2", "+", "", "(d + z)", "", "2", "", ")", "", "0.5", "",
                                             Math.Round(rd, 3), " ")

                    'First term
                    t1 = (zd - d) * DX ^ 2 / r1 ^ 4 + ((zd + d) * (DX ^ 2 + 2 * d ^ 2) - 2 * d * DX ^ 2) / rd ^ 4 + 8 * d * zd * (d + zd) * DX ^ 2 / rd ^ 6
                    ' t1 comes from its single-line expression above; t1a, t1b and t1c are
                    ' recomputed only for the report, so a change to the formula must be made in
                    ' both places.
                    .Add_FractionTwoByOne("t", "1a", "(z - d)", "", "", GREEK_DELTA_CAP, "x", "2", "r", "1", "4",
                                          Math.Round((zd - d) * DX ^ 2 / r1 ^ 4, 4), " ")

                    Dim MyLines(4), MyFactors(4), MyLines2(4), MyFactors2(4), MyLines3(0), MyFactors3(0), MyLines4(0), MyFactors4(0) As String
                    MyLines(0) = "(z + d)"
                    MyLines(1) = "(" & GREEK_DELTA_CAP : MyFactors(1) = "x" : MyLines2(1) = "2"
                    MyLines(2) = "+ 2 d" : MyLines2(2) = "2"
                    MyLines(3) = ") - 2 d " & GREEK_DELTA_CAP : MyFactors(3) = "x" : MyLines2(3) = "2"
                    MyLines(4) = ")"
                    MyLines3(0) = "r" : MyFactors3(0) = "2" : MyLines4(0) = "4"
                    t1b = ((zd + d) * (DX ^ 2 + 2 * d ^ 2) - 2 * d * DX ^ 2) / rd ^ 4
                    .Add_FractionGeneric("t", "1b", MyFactors2, MyLines, MyFactors, MyLines2, MyFactors4, MyLines3, MyFactors3, MyLines4, Math.Round(t1b, 4), " ")

                    t1c = 8 * d * zd * (d + zd) * DX ^ 2 / rd ^ 6
                    .Add_TwoParameterFractionExtended("t", "1c", "8 d z (d+z) " & GREEK_DELTA_CAP, "x", "2", "r", "2", "4", Math.Round(t1c, 4), " ")

                    ' Scales the bracket by (m+1)/(2m); with v = 0.25 that factor is 4/6.
                    t1 = t1 * (m + 1) / (2 * m)
                    ' ReDim without Preserve empties every array, so labels from the previous
                    ' fraction do not carry into this one.
                    ReDim MyLines(4), MyFactors(4), MyLines2(4), MyFactors2(4), MyLines3(0), MyFactors3(0), MyLines4(0), MyFactors4(0)
                    MyLines(0) = "(t" : MyFactors(0) = "1a"
                    MyLines(1) = "+ t" : MyFactors(1) = "1b"
                    MyLines(2) = "+ t" : MyFactors(2) = "1c"
                    MyLines(3) = ")"
                    MyLines(4) = "(m + 1)"
                    MyLines3(0) = "2 m"
                    .Add_FractionGeneric("t", "1", MyFactors2, MyLines, MyFactors, MyLines2, MyFactors4, MyLines3, MyFactors3, MyLines4, Math.Round(t1, 4), " ")

                    'Second term
                    t2 = (-(zd - d) / r1 ^ 2 + (zd + 3 * d) / rd ^ 2 + 4 * zd * DX ^ 2 / rd ^ 4) * (m - 1) / (4 * m)
                    ' As with t1, t2 is taken from its single-line expression and t2a to t2c only
                    ' feed the report. t2 is 0 for v = 0.5, because m − 1 = 0.
                    t2a = -(zd - d) / r1 ^ 2
                    .Add_TwoParameterFractionExtended("t", "2a", "-(z-d)", "r", "", "r", "1", "2", Math.Round(t2a, 4), " ")
                    t2b = (zd + 3 * d) / rd ^ 2
                    .Add_TwoParameterFractionExtended("t", "2b", "(z + 3 d)", "r", "", "r", "2", "2", Math.Round(t2b, 4), " ")
                    t2c = 4 * zd * DX ^ 2 / rd ^ 4
                    .Add_TwoParameterFractionExtended("t", "2c", "4 z " & GREEK_DELTA_CAP, "x", "2", "r", "2", "4", Math.Round(t2c, 4), " ")

                    ReDim MyLines(4), MyFactors(4), MyLines2(4), MyFactors2(4), MyLines3(0), MyFactors3(0), MyLines4(0), MyFactors4(0)
                    MyLines(0) = "(t" : MyFactors(0) = "2a"
                    MyLines(1) = "+ t" : MyFactors(1) = "2b"
                    MyLines(2) = "+ t" : MyFactors(2) = "2c"
                    MyLines(3) = ")(m-1)"
                    MyLines3(0) = "4 m"
                    .Add_FractionGeneric("t", "2", MyFactors2, MyLines, MyFactors, MyLines2, MyFactors4, MyLines3, MyFactors3, MyLines4, Math.Round(t2, 4), " ")

                    'Produced surcharge
                    s = MyPZ / PI * (t1 + t2)
                    ' Only the second ReDim's sizes take effect, leaving four numerator slots and
                    ' one denominator slot for Pz(t1 + t2)/π.
                    ReDim MyLines(0), MyFactors(0), MyLines2(0), MyFactors2(0), MyLines3(3), MyFactors3(3), MyLines4(3), MyFactors4(3)
                    ReDim MyLines(3), MyFactors(3), MyLines2(3), MyFactors2(3), MyLines3(0), MyFactors3(0), MyLines4(0), MyFactors4(0)
                    MyLines(0) = "P" : MyFactors(0) = "z"
                    MyLines3(0) = GREEK_PI
                    MyLines(1) = "(t" : MyFactors(1) = "1"
                    MyLines(2) = "+ t" : MyFactors(2) = "2"
                    MyLines(3) = ")"
                    .Add_FractionGeneric("Produced surcharge " & GREEK_Sigma, "h", MyFactors2, MyLines, MyFactors, MyLines2, MyFactors4, MyLines3, MyFactors3, MyLines4, Math.Round(s, 3), MyI.UnitS)
                End With
            End If

1000:
            'Add the contribution of the horizontal component of the line load
            If IsSurface = True Then
                ' Surface case: adds 2·Px·DX³/(π·r⁴), which takes the sign of DX. Px = 10 with DX
                ' = DZ = 1 adds 20/(4π) ≈ 1.592.
                r2 = (DX ^ 2 + DZ ^ 2) ^ 2
                s = s + 2 * MyPX * DX ^ 3 / (PI * r2)
            Else
                ' rd is still 0 when a buried load took one of the GoTo paths instead of Melan, so
                ' the Melan geometry is rebuilt here, and m is reset to (1 − v)/v, replacing the
                ' wall ratio the Terzaghi path left in it.
                If rd = 0 Then
                    m = (1 - v) / v
                    r1 = Math.Sqrt(DX ^ 2 + DZ ^ 2)
                    zd = DZ + d
                    rd = Math.Sqrt(DX ^ 2 + (d + zd) ^ 2)
                End If
                ' If rd is still 0 (DX = 0 and d + zd = 0) the term is skipped, since each
                ' expression below divides by rd.
                If rd > 0 Then
                    ' Buried horizontal-load terms use the same (m+1)/(2m) and (m−1)/(4m) scalings
                    ' as the vertical case. The sum is multiplied by Px·DX/π, so it changes sign
                    ' with DX.
                    t1 = DX ^ 2 / r1 ^ 4 + (DX ^ 2 + 8 * d * zd + 6 * d ^ 2) / rd ^ 4 + 8 * d * zd * (d + zd) ^ 2 / rd ^ 6
                    t1 = t1 * (m + 1) / (2 * m)
                    t2 = (1 / r1 ^ 2 + 3 / rd ^ 2 - 4 * zd * (d + zd) / rd ^ 4) * (m - 1) / (4 * m)
                    s = s + MyPX * DX / PI * (t1 + t2)
                End If
            End If

            ' Unrounded; only the values written to the report are rounded.
            Return s
        End Function


        'Compute horizontal surcharge based on DB33/T 1008-2014 equations that use wall height (rigid wall)
        Public Shared Function SH_LineLoad_ChinaDB33_T1008_2014(ByVal MyPZ As Double, ByVal v As Double, ByVal DZ As Double, ByVal DX As Double, _
                                           ByVal IsSurface As Boolean, ByRef d As Double, ByVal Hwall As Double, ByRef mLoad As Double) As Double
            Dim n, m As Double

            'Wall height can not be zero
            If Hwall <> 0 Then
                ' A zero Hwall skips the formula and returns the function's default 0. SH_LineLoad
                ' passes only positive heights; a negative one would still give positive m and n
                ' but a negative result through the denominator.
                m = Math.Abs(DX / Hwall)
                n = Math.Abs(DZ / Hwall)

                ' n comes from Abs(DZ), so a load below the point gives the same value as one the
                ' same distance above it.
                SH_LineLoad_ChinaDB33_T1008_2014 = 2 * mLoad * MyPZ * m ^ 2 * n / (Math.PI * Hwall * (m ^ 2 + n ^ 2) ^ 2)
            End If

        End Function

        'Compute vertical overburdern from line load using boussinesq or using Flamingh the vertical surcharge
        Public Shared Function SZ_LineLoad(ByVal MyPX As Double, ByVal MyPZ As Double, ByVal v As Double, ByVal DZ As Double, ByVal DX As Double, _
                                           ByVal IsSurface As Boolean) As Double
            Dim XX As Double    'Final Result
            Dim r2 As Double

            ' Surface loads use Boussinesq: σz = 2·Pz·DZ³/(π·r⁴). Example: Pz = 10, DX = 0, DZ = 2
            ' gives r2 = 16 and 160/(16π) ≈ 3.183, which equals 2·Pz/(π·DZ).
            If IsSurface = True Then
                r2 = (DX ^ 2 + DZ ^ 2) ^ 2
                XX = 2 * MyPZ * DZ ^ 3 / (PI * r2)
            Else
                ' Here r2 is r², not r⁴ as in the surface branch. Math.Max clamps the geometric
                ' factor at zero before it is multiplied by the load, so a negative Pz still gives
                ' a negative share.
                r2 = DX ^ 2 + DZ ^ 2
                XX = MyPZ * Math.Max(DZ / (2 * PI * (1 - v) * r2) * (-(1 - 2 * v) / 2 + DX ^ 2 / r2), 0)
            End If

            ' The Px share is added separately. At the surface it is 2·Px·DX·DZ²/(π·r⁴), signed by
            ' DX; buried, its geometric factor is clamped at zero on its own.
            If IsSurface = True Then
                r2 = (DX ^ 2 + DZ ^ 2) ^ 2
                XX = XX + 2 * MyPX * DX * DZ ^ 2 / (PI * r2)
            Else
                r2 = DX ^ 2 + DZ ^ 2
                'calculate vertical stresses
                XX = XX + MyPX * Math.Max(DZ / (2 * PI * (1 - v) * r2) * ((3 - 2 * v) / 2 - DX ^ 2 / r2), 0)
            End If

            Return XX
        End Function

        'Vertical stresses from the active line loads at a point
        Public Shared Function Calculate_SZ_LineLoads_AtPoint(ByRef MyN As Integer, ByRef L As List(Of LineLoad),
                                                   ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double,
                                                   ByRef ST As Stage, ByRef DS As DesignSection, ByRef qPermCalc As Double, ByRef s As SoilCodeCase) As Double
            Dim A As Double
            Dim Count As Integer
            Dim DZ As Double
            Dim DX As Double
            Dim LoadFactorQ1 As Double, LoadFactorQ2 As Double
            ' An empty list returns 0; otherwise the sum builds up in the function's own return
            ' variable, which starts at 0.
            If L.Count = 0 Then
                Calculate_SZ_LineLoads_AtPoint = 0
            Else
                ' A caught exception ends the loop and returns the sum of the loads handled before
                ' the failure.
                Try
                    For Count = 0 To L.Count - 1
                        ' Only loads active at stage MyN and not on the wall contribute.
                        If L.Item(Count).IsActive(MyN) = True And L(Count).IsOnWall = False Then
                            ' DZ is positive when the point is below the load, and DX is signed as
                            ' load minus point.
                            DZ = L(Count).Z(MyN) - z
                            DX = L(Count).X - x
                            A = SZ_LineLoad(L.Item(Count).Px(MyN), L.Item(Count).Pz(MyN), v, DZ, DX, L.Item(Count).IsSurface)

                            ' Only the first factor returned by SetSoilCaseLoadFactors scales the
                            ' stress.
                            SetSoilCaseLoadFactors(L.Item(Count).Type, s, LoadFactorQ1, LoadFactorQ2, False, False)
                            Calculate_SZ_LineLoads_AtPoint = Calculate_SZ_LineLoads_AtPoint + A * LoadFactorQ1
                            ' qPermCalc is only added to here, never reset, and only for loads
                            ' that LoadType.IsPermanent reports as permanent. The caller must
                            ' initialise it.
                            If LoadType.IsPermanent(L.Item(Count).Type) Then qPermCalc += A * LoadFactorQ1
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If

        End Function

        'Horizontal stresses from the active line loads at a point
        Public Shared Function Calculate_SH_LineLoads_AtPoint(ByRef MyN As Integer, ByRef L As List(Of LineLoad),
                                                   ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double,
                                                   ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef IgnoreSide As Integer, ByRef S As SoilCodeCase, ByRef mElastic As Double, ByRef P3 As Project3D_Deep) As Double
            Dim A As Double
            Dim Count As Integer
            Dim DZ As Double
            Dim DX As Double
            If L.Count = 0 Then
                Calculate_SH_LineLoads_AtPoint = 0
            Else
                Dim MyHwallA As Double, MyHwallP As Double
                'Define the entire surface of the wall on the excavation side of the wall (MyHwallA)
                Try
                    ' Wall height on the excavated side is the ground surface at the wall's x,
                    ' ignoring walls, minus the wall bottom. If the call throws, the height stays
                    ' 0 and is replaced by 1 below.
                    MyHwallA = Y_SurfaceNoWalls(MyW.x, ST) - MyW.ReturnBottom
                Catch ex As Exception

                End Try

                'Define the entire surface of the wall on the other side (not excavated - MyHwallP)
                Try
                    ' The retained-side height is set equal to the excavated-side one, so the X ≤
                    ' MyW.x test below yields the same value either way.
                    MyHwallP = MyHwallA
                Catch ex As Exception

                End Try

                'Ensure positive wall heights
                If MyHwallA <= 0 Then MyHwallA = 1
                ' Keeps the wall heights positive; SH_LineLoad would also turn a non-positive
                ' height into 1.
                If MyHwallP <= 0 Then MyHwallP = 1

                ' Passed ByRef but never changed by SH_LineLoad, so surface loads take the
                ' Boussinesq path unless their ElasticityEquation selects another.
                Dim UseHwallEquation As Boolean = False
                Dim LoadFactorQ1 As Double = 1, LoadFactorQ2 As Double = 1

                Try
                    For Count = 0 To L.Count - 1
                        If L.Item(Count).IsActive(MyN) = True And L(Count).IsOnWall = False Then
                            Dim m As Double
                            Dim n As Double
                            ' Here m and n are not ratios: m carries a wall height and n a load
                            ' depth, and they are passed as SH_LineLoad's Hwall and d.
                            If L.Item(Count).X <= MyW.x Then
                                m = MyHwallA
                            Else
                                m = MyHwallP
                            End If

                            DZ = L(Count).Z(MyN) - z
                            DX = L(Count).X - x
                            ' IgnoreSide = −1 keeps only loads strictly right of the point.
                            ' IgnoreSide = 1 keeps only loads strictly left and flips DX to x − X,
                            ' so in both modes DX is positive, while any other value keeps every
                            ' load with a signed DX.
                            If IgnoreSide = -1 Then
                                If L.Item(Count).X <= x Then
                                    GoTo contIgnore
                                End If
                            End If
                            If IgnoreSide = 1 Then
                                If L.Item(Count).X < x Then
                                    DX = x - L.Item(Count).X
                                Else
                                    GoTo contIgnore
                                End If
                            End If

                            'Depth of the load below the ground surface
                            n = 0
                            ' n is the load's depth below the general ground surface at the load's
                            ' x; surface loads keep n = 0.
                            If L.Item(Count).IsSurface = False Then
                                n = Y_SurfaceGeneral(MyN, L.Item(Count).X, DS, P3) - DS.LineLoads(Count).Z(MyN)
                            End If

                            Dim ItsSurface As Boolean
                            ItsSurface = L.Item(Count).IsSurface
                            ' Forces the surface branch, limits the wall height to the drop from
                            ' the load to the active wall bottom (at least 1), and caps the depth
                            ' at the load's elevation. A load with Px = 0 then adds nothing at
                            ' points above its elevation.
                            If L.Item(Count).CutOffAboveElevation = True Then
                                ItsSurface = True
                                'Artificially reduce the depths limits situation
                                m = Math.Min(m, L.Item(Count).Z(MyN) - ST.WallBottomActive)
                                m = Math.Max(m, 1)
                                n = Math.Min(n, L.Item(Count).Z(MyN))
                                If L.Item(Count).Px(MyN) = 0 Then
                                    If z > L.Item(Count).Z(MyN) Then
                                        GoTo contIgnore
                                    End If
                                End If
                            End If
                            ' ElasticityEquation is passed as OptEquationApproach and can override
                            ' the formula that ItsSurface would pick.
                            A = SH_LineLoad(L.Item(Count).Px(MyN), L.Item(Count).Pz(MyN), v, DZ, DX, ItsSurface, n, m, UseHwallEquation, L.Item(Count).ElasticityEquation, DS.ProjectInfo)
                            SetSoilCaseLoadFactors(L.Item(Count).Type, S, LoadFactorQ1, LoadFactorQ2, False, False)
                            ' Each load's stress is scaled by its first load factor and by
                            ' mElastic.
                            Calculate_SH_LineLoads_AtPoint = Calculate_SH_LineLoads_AtPoint + A * LoadFactorQ1 * mElastic

' Skipped loads jump here and add nothing; an exception in any load ends the loop and keeps the
' partial sum.
contIgnore:
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If
        End Function


    End Class
End Module
