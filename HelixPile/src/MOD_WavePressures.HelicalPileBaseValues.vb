' Computes the base wave-pressure values for a helical pile at one design stage and returns them
' all through ByRef outputs. It takes still-water depth from the ground under the pile and
' dispatches on a method number: Goda or modified Goda (6, 7), Allsop (8), impact pressures per
' Cuomo (10), ASCE 7-16 (11), ASCE 7-22 (12), and SainFlou for any other value; method 9 first
' asks PROVERBS_METHOD to pick one. Several branches first fill every output through
' SetSainFlouValues and then overwrite some of them. Each step is optionally written to the MyXML
' report. After the branch, the seaward base uplift may be replaced by the landward bottom
' pressure and is then scaled by a user factor, in that order.
Partial Module MOD_WavePressures

#Region "Wave Pressure"
    Public Partial Class WaveAnalysisSettings

        Public Sub GenerateWavePressureBaseValues(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef HP As Helical_Pile, ByRef ELW As Double, ByRef EL_SUR As Double,
                                                     ByRef MyXML As MyXML_Result, ByRef SIDE As Integer, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double,
                                                     ByRef p1_max As Double, ByRef p2_bot As Double, ByRef p3_lowWave As Double, ByRef EL_3 As Double, MyDesignMethod As Integer,
                                                     ByRef p2_seaward As Double, ByRef pu_base As Double, ByRef pu_base_seaward As Double)
            ' Method 0 returns at once, so every ByRef output keeps the value the caller passed
            ' in. Any output a branch does not set also keeps its incoming value; for example,
            ' Cases 11 and 12 leave p3_lowWave, EL_3 and p2_seaward untouched.
            If MyDesignMethod = 0 Then Exit Sub

            ' The stage is picked by index MyN. The pile position is wrapped in a one-node list
            ' because PROVERBS_METHOD and SetSainFlouValues take the position as a list. ELBOT is
            ' overwritten from the ground under that node's X, so d = ELW − ELBOT; for example,
            ' ELW 3.0 and ELBOT −2.0 give d = 5.0.
            Dim MyStage As Stage = DS.Stages(MyN)
            Dim Nodes As New List(Of Node3D)
            Nodes.Add(New Node3D With {.X = HP.X, .Y = HP.Y, .Z = HP.Z})

            'SURFACE ELEVATION
            ELBOT = Y_SurfaceNoWalls(MyN, Nodes(0).X, DS.Stages(MyN))

            'WATER HEIGHT
            Dim d As Double = ELW - ELBOT

            'SPECIFIC WEIGHT OF WATER
            Dim Yw As Double = DS.Water.g * DS.ProjectInfo.ConvG

            'RADIANS
            Dim MyBeta As Double = RAD(BETA)

            'wave length
            Dim MyL As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)

            ' The seaward method defaults to the class setting but is forced to 1 when method 9
            ' chooses the method.
            Dim MyDesignMethod_Seaward As Integer = DesignMethod_Seaward

            If MyDesignMethod = 9 Then
                ' A negative result only raises a warning box. Because no Case matches a negative
                ' number, such a result falls through to the SainFlou path in Case Else.
                MyDesignMethod = PROVERBS_METHOD(MyN, DS, Nothing, ELW, EL_SUR, MyXML, SIDE, Nodes)
                MyDesignMethod_Seaward = 1
                If MyDesignMethod < 0 Then
                    MsgBox("Wave methods/conditions not applicable", MsgBoxStyle.OkOnly, MyProgName & ":  Warning")
                End If
            End If

            ' Wall angle and still-water depth are reported once, before any branch.
            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual(GREEK_BETA, "", Math.Round(BETA, 3), " deg wall angle")
                MyXML.Add_SimpleEqual("d", "water", Math.Round(d, 3), DS.ProjectInfo.UnitL)
            End If


            Select Case MyDesignMethod

                ' Goda and modified Goda share every step; method 7 differs only by possibly
                ' raising alpha2 further down.
                Case 6, 7
                    Select Case MyDesignMethod
                        Case 6
                            MyXML?.Add_SimpleText("Calculate wave pressures with Goda method:")
                        Case 7
                            MyXML?.Add_SimpleText("Calculate wave pressures with modified Goda method:")
                    End Select

                    'ONE HALF WAVE HEIGHT
                    Dim Hs2 As Double = Return_Hinc(MyXML, DS.ProjectInfo)

                    'SET LAMDA VALUES
                    Dim MyLamda1 As Double = Goda_l1
                    Dim MyLamda2 As Double = Goda_l2
                    Dim MyLamda3 As Double = Goda_l3
                    ' The report lists the lamda values before any rubble-mound change, so a later
                    ' reduction shows as a second set.
                    MyXML?.Add_SimpleText("Set initial Goda lamda values.")
                    MyXML?.Add_SimpleEqual(GREEK_Lamda, "1", MyLamda1, " ")
                    MyXML?.Add_SimpleEqual(GREEK_Lamda, "2", MyLamda2, " ")
                    MyXML?.Add_SimpleEqual(GREEK_Lamda, "3", MyLamda3, " ")

                    'SLOPE ANGLE ON NEAR SIDE THAT IS USED TO DETERMINE STILL WATER LEVEL INCREASE
                    Dim MyNstar As Double = Goda_nStar(MyBeta, MyLamda1, Hs2, MyXML)

                    'X LOCATION AT A DISTANCE AWAY IN OPEN WATER
                    Dim mFar As Double = 2.5
                    ' mFar multiplies the wave length and mShort multiplies Hs to place the two
                    ' probe points. mHt is the water height above EL_SUR and is negative when that
                    ' surface is above still water. msf is the still-water depth at the pile.
                    Dim mShort As Double = 5
                    Dim mHt As Double = ELW - EL_SUR
                    Dim msf As Double = d

                    'DEFINE POINTS WHERE CALCULATIONS CAN BE IN OR OUT OF WATER
                    Dim xWT As Double
                    Dim xShort As Double

                    Dim iMaxNode As Integer = MyStage.SurfaceL.GetUpperBound(0)
                    ' SIDE −1 probes toward lower X and is clamped at the first surface node; any
                    ' other SIDE probes toward higher X and is clamped at the last node, so both
                    ' probe points stay on the surface profile. Example: pile X 50, L 20, Hs 2,
                    ' first node X 0 and SIDE −1 give xWT = max(50 − 50, 0) = 0 and xShort =
                    ' max(50 − 10, 0) = 40.
                    If SIDE = -1 Then
                        'check point -- far out in water
                        xWT = Nodes(0).X
                        xShort = xWT
                        xWT -= mFar * MyL
                        xWT = Math.Max(xWT, MyStage.SurfaceL(0).X)

                        'check point -- within a short distance
                        xShort = Math.Max(xShort - mShort * Hs, MyStage.SurfaceL(0).X)
                    Else
                        'check point -- far out in water
                        xWT = Nodes(0).X
                        xShort = xWT
                        xWT += mFar * MyL
                        xWT = Math.Min(xWT, MyStage.SurfaceL(iMaxNode).X)

                        'check point -- within a short distance
                        xShort = Math.Min(xShort + mShort * Hs, MyStage.SurfaceL(iMaxNode).X)
                    End If
                    MyXML?.Add_SimpleEqual("x", "far", Math.Round(xWT, 3), DS.ProjectInfo.UnitL & " at far distance (2.5 times wave length)")
                    MyXML?.Add_SimpleEqual("x", "front", Math.Round(xShort, 3), DS.ProjectInfo.UnitL & " at front berm if present (5 times wave length)")

                    'GROUND AND WATER ELEVATION AT AREA OF ZERO PRESSURES
                    Dim EL_groundWT As Double = Y_Surface(MyN, xWT, DS)
                    ' The ground at the far point sets obDistance, the water depth there. It
                    ' replaces the initial d and goes negative if that ground lies above ELW.
                    MyXML?.Add_SimpleEqual("EL", "ground.far", Math.Round(EL_groundWT, 3), DS.ProjectInfo.UnitL & " at xfar")

                    'WATER HEIGHT AT AREA OF ZERO PRESSURES
                    Dim obDistance As Double = d
                    obDistance = ELW - EL_groundWT

                    'GROUND AND WATER ELEVATION AT SHORT DISTANCE
                    Dim EL_groundSHORT As Double = Y_Surface(MyN, xShort, DS)
                    ' EL_waterSHORT is a water depth at the short probe point, not an elevation.
                    ' It feeds alpha1 and alpha3.
                    Dim EL_waterSHORT As Double = ELW - EL_groundSHORT

                    MyXML?.Add_TwoParameterSubtract("h", "b", "EL", "w", "EL", "ground.far",
                                               Math.Round(obDistance, 3), DS.ProjectInfo.UnitL & " at xfar")

                    'ADJUST LAMDA FOR RUBBLE MOUND WITH TAKAHASHI IF APPLICABLE
                    If EL_SUR > ELW And ELW > EL_groundWT Then
                        ' The Takahashi reduction applies only when EL_SUR is above still water,
                        ' the far ground is below it, and RubbleMoundReductions is 1. Lamda3 then
                        ' takes the initial lamda1, while lamda1 is recomputed from Hs2 and the
                        ' far depth.
                        Select Case RubbleMoundReductions
                            Case 1
                                MyXML?.Add_SimpleText("Modify Goda lamda values for Rubble mount according to Takasashi 1990:")
                                MyLamda1 = RoubleMount_Lamda1_Takahashi(Hs2, obDistance, MyXML)
                                MyLamda3 = Goda_l1
                                MyLamda2 = RoubleMount_Lamda2_Takahashi()
                                MyXML?.Add_SimpleEqual(GREEK_Lamda, "1", MyLamda1, " ")
                                MyXML?.Add_SimpleEqual(GREEK_Lamda, "2", MyLamda2, " set to zero for method")
                                MyXML?.Add_SimpleEqual(GREEK_Lamda, "3", MyLamda3, " set to initial lamda 1")
                        End Select
                    End If

                    'ALPHA COEFFICIENTS
                    Dim MyAlpha1 As Double = Goda_a1(EL_waterSHORT, MyL, MyXML)
                    ' Alpha2 uses the far-point depth, Hs2 and mHt, while alpha1 and alpha3 use
                    ' the depth at the short point.
                    Dim MyAlpha2 As Double = Goda_a2(obDistance, Hs2, mHt, MyXML)
                    Dim MyAlpha3 As Double = Goda_a3(EL_waterSHORT, msf, MyL, MyXML)

                    ' Method 6 keeps Goda's alpha2. Method 7 uses the larger of alpha2 and the
                    ' Takahashi impact coefficient, so the modification can only raise p1, never
                    ' lower it.
                    Dim MyAlpha2_GodaMod As Double = MyAlpha2
                    If MyDesignMethod = 7 Then
                        Dim bT As Double = Return_BermWidthTop(MyN, MyStage, SIDE, HP.X)
                        Dim alpha_i0_50 As Double = Takahashi_alpha_i0(Hs2, d)
                        Dim d1 As Double = Takahashi_d1(Takahashi_d11(bT, MyL, obDistance, d))
                        Takahashi_d22(bT, MyL, obDistance, d)
                        Dim alpha_i0_30 As Double = Takahashi_alpha_i0(obDistance, d)
                        ' The impact coefficient is alpha_i1 (from the far-depth alpha_i0 and d1)
                        ' times the alpha_i0 obtained from Hs2 and d.
                        Dim alpha_j_a As Double = Takahash_alpha_i1(alpha_i0_30, d1) * alpha_i0_50
                        'FOLLOWING CONVENTION: ALLOW MODIFIED WAVE HEIGHT TO INCREASE BUT NOT REDUCE PRESSURES TO BE IN FAVOR OF SAFETY
                        MyAlpha2_GodaMod = Math.Max(MyAlpha2, alpha_j_a)
                    End If

                    'MAXIMUM PRESSURE AT BERM OR WALL
                    Dim p1 As Double = Goda_p1(MyBeta, MyLamda1, MyAlpha1, MyLamda2, MyAlpha2_GodaMod, Hs2, Yw)

                    'MAXIMUM PRESSURE AT BOTTOM
                    Dim p2 As Double
                    ' The bottom pressure scales p1 by alpha3; for example, alpha3 0.8 and p1 20
                    ' give p2 = 16.
                    p2 = MyAlpha3 * p1


                    If MyXML IsNot Nothing Then
                        MyXML.Add_TwoParameterMultiply("p", "o", GREEK_ALPHA, "3", "p", "1", Math.Round(p2, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
                    End If
                    'LOCATION OF EL_MAX
                    Dim hOb As Double = Return_ho(DesignMethod, Hs2, obDistance, H, MyL, MyXML, d, DS.ProjectInfo)

                    'PRESSURES ON SURFACE WALLS
                    p3_lowWave = SainFlou_p3(Yw, hOb, Hs2, MyDesignMethod_Seaward, MyXML, DS.ProjectInfo, "o")
                    p2_bot = p2
                    p2_seaward = SailFlou_p2bot_seaward(Yw, p2, Hs2, d, MyL, MyDesignMethod_Seaward, MyXML, DS.ProjectInfo, "d")

                    'ASSIGN VALUES
                    p1_max = p1
                    ' Worked example: ELW 3, Hs2 2 and hOb 0.5 give EL_MAX = 3.5 and EL_3 = 1.5.
                    ' EL_TOP rises above still water by the n* value from Goda_nStar.
                    EL_TOP = ELW + MyNstar
                    EL_MAX = ELW + hOb
                    EL_3 = ELW - Hs2 + hOb

                    ' Uplift at the base is 0.5(1 + cos β)·λ3·α1·α3·γw·Hs2. With β = 0 this
                    ' reduces to λ3·α1·α3·γw·Hs2; for example, 1 × 0.9 × 0.8 × 10 × 2 = 14.4.
                    pu_base = 1 / 2 * (1 + Math.Cos(MyBeta)) * MyLamda3 * MyAlpha1 * MyAlpha3 * Yw * Hs2

                    'u.base  may change if max pressure pressure method is used
                    pu_base_seaward = p2_seaward

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("p", "2.bot", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure")
                        MyXML.Add_SimpleEqual("p", "1.max", Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " max pressure")
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "h", "o", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_ThreeParameterMerge("EL", "3", "EL", "water", "", "-", "", "h", "d", "", "+", "h", "o", "", "", Math.Round(EL_3, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_ThreeParameterMerge("p", "u.base",
                                                      "0.5 cos(" & GREEK_BETA & ") " & GREEK_Lamda, "3", "", "", "", GREEK_ALPHA & "1 " & GREEK_ALPHA & "3 pg", "water", "", "", "H", "d", "", "", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)

                        'pwaterseaward
                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure seaward")

                    End If


                ' SetSainFlouValues first fills every elevation and pressure. The Allsop steps
                ' then overwrite p1_max, EL_TOP, EL_MAX and p2_bot, so EL_3, p3_lowWave and
                ' p2_seaward keep their SainFlou values.
                Case 8

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures with Allsop towards wall and SainFlou for seaward:")
                    End If

                    'SET HOB AND LOWER WAVE PRESSURE
                    Call SetSainFlouValues(Yw, MyStage, DS, MyN, Nothing, MyL, ELW, d, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, MyDesignMethod_Seaward, p2_seaward, Nodes)


                    'CALCULATE TANGENT OF SLOPE AT NEAR SIDE
                    Dim Slope As Double
                    ' For SIDE ≤ 0 the slope comes from the first two surface points, otherwise
                    ' from the last two. This needs at least two points with different X.
                    If SIDE <= 0 Then
                        Slope = Math.Abs(MyStage.SurfaceL(1).Y - MyStage.SurfaceL(0).Y) / (MyStage.SurfaceL(1).X - MyStage.SurfaceL(0).X)
                    Else
                        Dim ii As Integer = MyStage.SurfaceL.GetUpperBound(0)
                        Slope = Math.Abs(MyStage.SurfaceL(ii).Y - MyStage.SurfaceL(ii - 1).Y) / (MyStage.SurfaceL(ii).X - MyStage.SurfaceL(ii - 1).X)
                    End If
                    MyXML?.Add_SimpleEqual("Slope", "surface", Math.Round(Slope, 3), " (i.e. Delta EL/Delta X ratio)")

                    ' qwh is the horizontal wave load, and n* is computed from the initial Goda
                    ' lamda1 regardless of any rubble-mound setting.
                    Dim qwh As Double = Qwh_Allsop(Slope, Yw, Hsi, d, MyXML)
                    Dim Hsa As Double = Return_Hinc(MyXML, DS.ProjectInfo)
                    Dim NstarA As Double = Goda_nStar(MyBeta, Goda_l1, Hsa, MyXML)
                    ' The load is spread over 0.5·n* + 0.725·d to give the peak pressure; for
                    ' example, qwh 100, n* 4 and d 6 give 100 / 6.35 ≈ 15.75.
                    p1_max = qwh / (0.5 * NstarA + 0.725 * d)
                    EL_TOP = ELW + NstarA
                    EL_MAX = ELW
                    ' The bottom pressure is fixed at 45% of the peak, and the base uplift equals
                    ' it.
                    p2_bot = 0.45 * p1_max

                    pu_base = p2_bot

                    'u.base  may change if max pressure pressure method is used
                    pu_base_seaward = p2_seaward

                    If MyXML IsNot Nothing Then
                        MyXML.Add_FractionOneByTwo("p", "1.max", "Q", "wh", "", "0.5 n", "*", "", " + 0.725 d", "water", "", Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " max pressure")
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0", "", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterMultiply("p", "2.bot", "0.45", "", "p", "1.max", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure")
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")

                        'pwaterseaward
                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure seaward")

                    End If

                ' SetSainFlouValues runs before the applicability checks, so an aborted Cuomo run
                ' still returns SainFlou values.
                Case 10
                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate impact wave pressures with Cuomo 2010 towards wall, no seaward pressures:")
                    End If

                    'SET HOB AND LOWER WAVE PRESSURE
                    Call SetSainFlouValues(Yw, MyStage, DS, MyN, Nothing, MyL, ELW, d, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, MyDesignMethod_Seaward, p2_seaward, Nodes)

                    'MAKE SURE NO IMPACT RISK AND EXIT
                    Dim Cmaxwaterdepth As Double = 1.3
                    Dim Cminwaterdepth As Double = 1 / 2
                    ' UnitSystem 1 converts the metre depth limits by the metre-to-foot factor so
                    ' they can be compared with d in project units.
                    If DS.ProjectInfo.UnitSystem = 1 Then
                        Cmaxwaterdepth = Cmaxwaterdepth * 3.280839895013123
                        Cminwaterdepth = Cminwaterdepth * 3.280839895013123
                    End If

                    ' Both limits are exclusive. Exit Sub here and in the period check also skips
                    ' the seaward adjustments at the end of the method.
                    If d >= Cmaxwaterdepth Or d <= Cminwaterdepth Then
                        If MyXML Is Nothing Then Exit Sub
                        MyXML.Add_SimpleEqual("d", "water", Math.Round(d, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleText("Cuomo method is applicable for water depths between 1.3 and 0.5m depth. Method aborted")
                        Exit Sub
                    End If

                    'CHECK PERIOD
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("T", "avg", Math.Round(Tavg, 3), " sec, average wave period")
                    ' The period limits are exclusive too, so Tavg of exactly 2 or 3.7 aborts.
                    If Tavg <= 2 Or Tavg >= 3.7 Then
                        If MyXML Is Nothing Then Exit Sub
                        MyXML.Add_SimpleText("Cuomo method is applicable for average wave periods between 2 and 3.7 seconds. Method aborted")
                        Exit Sub
                    End If

                    'CUOMO PARAMETERS
                    Dim hm As Double = L / (2 * Math.PI) * Math.Atan(Hmo / (0.14 * L))
                    ' hm = L/(2π)·atan(Hmo/(0.14·L)) is computed just above from the class values
                    ' L and Hmo, not from MyL.
                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("H", "mo", Math.Round(hm, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_OneParameterMergeTwoParameterFraction("h", "b", "L", "wave", "/(2" & GREEK_PI & ") + ATAN", "H", "mo", "0.14 L", "wave", Math.Round(hm, 3), DS.ProjectInfo.UnitL)
                    End If

                    Dim qwh_Cuomo As Double = Qwh_Cuomo_2010(Yw, hm, d, Hmo, L, Cr, MyXML)
                    ' The force arm simplifies to 0.78·Hmo + 0.34·d; for example, d 1 and Hmo 0.5
                    ' give 0.39 + 0.34 = 0.73.
                    Dim L_Cuomo As Double = d * (0.78 * Hmo / d + 0.34)

                    ' The pressure height n* is 1.5·Hmo, and the total moment is the arm times the
                    ' Cuomo load.
                    Dim n_Cuomo As Double = 1.5
                    Dim q_Cuomo As Double = n_Cuomo * Hmo
                    Dim M_cuomo As Double = L_Cuomo * qwh_Cuomo

                    ' The bottom pressure is a hydrostatic head of Hmo, and the base uplift takes
                    ' the same value.
                    p2_bot = Hmo * Yw

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("L", "arm", "d.water (0.78 Hmo / d.water + 0.34)= " & Math.Round(L_Cuomo, 3), DS.ProjectInfo.UnitL & " force location arm")
                        MyXML.Add_TwoParameterMultiply("n", "*", "1.5", "", "H", "mo", Math.Round(q_Cuomo, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterMultiply("M", "total", "L", "arm", "Q", "wh", Math.Round(M_cuomo, 3), DS.ProjectInfo.UnitM)
                        MyXML.Add_TwoParameterMultiply("p", "2.bot", "H", "mo", "g", "water", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure")
                    End If

                    'trapezoidal distribution of the dynamic load
                    TrapezoidalLoadCalc.loadReturn(L_Cuomo, Hmo, qwh_Cuomo, M_cuomo, d + 0.2 * Hmo, q_Cuomo, p1_max)
                    ' p1_max is passed to the trapezoidal calculation along with the arm, load,
                    ' moment, height d + 0.2·Hmo and n*. The report treats the value it holds
                    ' afterward as the peak pressure. EL_TOP and EL_MAX then sit 1.5·Hmo and
                    ' 0.2·Hmo above still water.
                    EL_TOP = ELW + q_Cuomo
                    EL_MAX = ELW + 0.2 * Hmo

                    pu_base = p2_bot


                    If MyXML IsNot Nothing Then
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0.2 H", "mo", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("p", "1.max", Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " from integrating trapezoidal pressures to give Qwh total load and force location")
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                    End If

                ' The ASCE 7-16 pressures depend only on d and Cp, not on any wave height. For
                ' example, d 2, γw 10 and Cp 1 give p1 = 2.2 × 2 × 10 = 44 and p2 = 1.2 × 2 × 10 =
                ' 24.
                Case 11

                    'TOP EL and bottom EL
                    EL_TOP = ELW + 1.2 * d
                    EL_MAX = ELW
                    Dim Cprisk As Double = ReturnCP_ASCE7()
                    p1_max = (1.2 + Cprisk) * d * Yw
                    p2_bot = 1.2 * d * Yw
                    pu_base = p2_bot

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-16 approach:")
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "1.2 d", "water", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", " ", " ", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("C", "p", Math.Round(Cprisk, 3), " According to ASCE 7-16 Risk category")
                        MyXML.Add_ThreeParameterMerge("p", "1.max", "(1.2 + C", "p", "", ") (", "", "d", "water", "", "", "g", "water", "", ")", Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
                        MyXML.Add_TwoParameterMultiply("p", "2.bot", "1.2 d", "water", "g", "water", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure")
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                    End If

                Case 12

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-22 Addendum 2 approach:")
                    End If

                    'FIND ELEVATION OF WAVES CREST
                    Dim Hs_asce7_22 As Double = Return_Hinc(MyXML, DS.ProjectInfo)

                    ' The crest sits one incident wave height above still water, while EL_MAX is
                    ' held at still water.
                    EL_TOP = ELW + Hs_asce7_22

                    'EL_MAX = Max wave water surface elevation = SWL
                    'this is defined by user -- below textual output is added
                    EL_MAX = ELW


                    Dim Cprisk As Double = ReturnCP_ASCE7()

                    'determine wave length
                    Dim L_asce7_22 = L
                    ' The class value L is used unless it is zero or a wave-length method is
                    ' selected, in which case the length comes from d and Tp.
                    If L_asce7_22 = 0 Or WaveLengthMethod > 0 Then L_asce7_22 = WaveLength_ASCE7_22(DS.ProjectInfo, d, Tp)

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("H", "mo", "0", " user must specify water elevations in program")

                    'breaking wave Term
                    Dim addendum_addition = 0.0
                    ' Breaking waves add 0.8 to the pressure coefficient; nonbreaking waves add
                    ' nothing.
                    If isASCEbreakingWave Then
                        addendum_addition = 0.8
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_ALPHA, "*", "0.8", " for breaking waves")
                    Else
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_ALPHA, "*", "0", " for nonbreaking waves")
                    End If

                    ' The ratio x/sinh(x), with x = 4πd/L, tends to 1 in shallow water and to 0 in
                    ' deep water. The coefficient therefore runs from 1.1 + α* down to 0.6 + α*,
                    ' times Hs·γw.
                    p1_max = (0.6 + 0.5 * ((4 * Math.PI * d / L_asce7_22) / (sinh((4 * Math.PI * d / L_asce7_22)))) ^ 2 + addendum_addition) * Hs * Yw
                    ' The pressure decays with depth by cosh(2πd/L); for example, d/L = 0.1 gives
                    ' cosh(0.628) ≈ 1.204, so p2 ≈ 0.83·p1.
                    p2_bot = p1_max / Math.Cosh(2 * Math.PI * d / L_asce7_22)
                    pu_base = p2_bot

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-22 Addendum 2:")

                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0.2 H", "mo", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("C", "p", Math.Round(Cprisk, 3), " According to ASCE 7-16 Risk category")
                        MyXML.Add_SimpleEqual("L", "wave", Math.Round(L_asce7_22, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("p", "1.max", "(0.6 + 0.5 ((4 " & GREEK_PI & "  d.water/Lwave) / (sinh(4 " & GREEK_PI & " d.water/Lwave)))^2 + a*) Hs  gwater =" & Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " EQ. 5.4-9")
                        MyXML.Add_FractionOneByTwo("p", "2.bot", "p", "1.max", "", "cosh(2 " & GREEK_PI & " d", "water", "", "/Lwave)", "", "", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " EQ. 5.4-11")
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                    End If

                ' Methods 1 to 5 and any other unmatched number, including a negative method 9
                ' result, use SainFlou for every output. Both base uplifts are set equal to their
                ' bottom pressures.
                Case Else

                    'CALC p2.max using goda method, use the code with a few tweeks
                    'ASSUME SainFlou Method DIVIDED PANEL
                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures with SainFlou approach:")
                    End If
                    Call SetSainFlouValues(Yw, MyStage, DS, MyN, Nothing, MyL, ELW, d, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, MyDesignMethod_Seaward, p2_seaward, Nodes)

                    'u.base  may change if max pressure pressure method is used
                    pu_base = p2_bot
                    pu_base_seaward = p2_seaward

                    If MyXML IsNot Nothing Then
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure seaward")
                    End If

            End Select

            'CHECK SEAWARD
            If LowWaveBaseUplift_UseLandwardValue Then
                ' When selected, the seaward uplift is replaced by the landward bottom pressure
                ' from whichever branch ran, and this overrides the branch's own seaward value.
                pu_base_seaward = p2_bot
                If MyXML IsNot Nothing Then
                    MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " use landward value per user selection")
                End If

            End If

            ' The user factor applies after any landward override, so it scales that replaced
            ' value too; for example, p2_bot 16 with lowWaveAdjust 0.5 gives 8.
            If UseLowWaveAdjustment Then
                pu_base_seaward = pu_base_seaward * lowWaveAdjust
                If MyXML IsNot Nothing Then
                    MyXML.Add_TwoParameterMultiply("p", "u.base.seaward",
                                                    Math.Round(lowWaveAdjust, 3), "", "p", "u.base.seaward",
                                                   Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure for seaward adjusted times user factor.")
                End If
            End If


        End Sub

    End Class

#End Region

End Module
