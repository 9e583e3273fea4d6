' Works out the wave pressure values behind a wall for one stage, writing them into the ByRef
' outputs: peak and bottom pressures, base uplift landward and seaward, low-wave pressure and the
' wave elevations. The method first finds the water depth at the wall from the ground surface at
' the wall's x, then chooses a method from the integer code: Goda or modified Goda, Allsop, Cuomo,
' ASCE 7-16, ASCE 7-22, or SainFlou as the fallback. Several branches call SetSainFlouValues first
' and then overwrite some outputs with their own values. Two user switches then adjust the seaward
' base uplift. When a report object is given, each step is also logged to it.
Imports System.Linq
Imports HelixPile.MOD_StringFunctions
Imports System.Math
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_SVE
Imports HelixPile.MOD_HydraulicCond
Imports HelixPile.MOD_CSV
Imports DevExpress.XtraPrinting
Imports MathNet.Numerics
Imports MathNet.Numerics.Integration
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports HelixPile.MOD_Sections
Imports HelixPile.Mod_MatSql
Imports HelixPile.Mod_Allsop

Partial Module MOD_WavePressures

    Partial Public Class WaveAnalysisSettings

        Public Sub GenerateWavePressureBaseValues(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Wres As WallResults, ByRef ELW As Double, ByRef EL_SUR As Double, ByRef MyXML As MyXML_Result, ByRef SIDE As Integer, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef p1_max As Double, ByRef p2_bot As Double, ByRef p3_lowWave As Double, ByRef EL_3 As Double, MyDesignMethod As Integer, ByRef p2_seaward As Double, ByRef pu_base As Double, ByRef pu_base_seaward As Double, ByRef P3 As Project3D_Deep, ByRef BETA_WALLrad As Double)

            ' Code 0 returns at once, so every ByRef output keeps the value the caller passed in.
            If MyDesignMethod = 0 Then Exit Sub
            Dim S As Stage = DS.Stages(MyN)

            ELBOT = Wres.RES.Top - Wres.RES.L 'take critical elevation as the start of the gradient close to the wall
            With Wres.RES
                ' The ground elevation is read from the stage surface without walls at the wall's
                ' x, so dy below is the still-water depth right at the wall.
                ELBOT = Y_SurfaceNoWalls(Wres.RES.x, DS.Stages(MyN))
            End With
            Dim dy As Double = ELW - ELBOT
            Dim g As Double = DS.Water.g * DS.ProjectInfo.ConvG
            Dim BETA_WALL As Double = BETA_WALLrad
            Dim WaveLen As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)

            ' The seaward method starts as the class setting; only the automatic path below
            ' overrides it, and the override holds only for this call.
            Dim DesignMethod_Seaside As Integer = DesignMethod_Seaward

            ' MyDesignMethod is passed ByVal, so the code PROVERBS_METHOD picks replaces 9 only
            ' inside this call.
            If MyDesignMethod = 9 Then 'select automatic method

                MyDesignMethod = PROVERBS_METHOD(MyN, DS, Wres, ELW, EL_SUR, MyXML, SIDE, P3)
                DesignMethod_Seaside = 1 'For proverbs method also assume seaside presents

                ' After the warning the calculation goes on. A negative code falls to Case Else.
                If MyDesignMethod < 0 Then
                    MsgBox("Wave methods/conditions not applicable", MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  Warning")
                End If
            End If

            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual(GREEK_BETA, "", CStr(Round(DEG(BETA_WALLrad), 3)), " deg wall angle")
                MyXML.Add_SimpleEqual("d", "water", CStr(Round(dy, 3)), DS.ProjectInfo.UnitL)
            End If

            Select Case MyDesignMethod
                Case 6, 7

                    Select Case MyDesignMethod
                        Case 6
                            ' Methods 6 and 7 write to MyXML only when a report object is given.
                            MyXML?.Add_SimpleText("Calculate wave pressures with Goda method:")
                        Case 7
                            MyXML?.Add_SimpleText("Calculate wave pressures with modified Goda method:")
                    End Select

                    ' Both Goda variants use the same incident height Hinc for the crest height,
                    ' the lambda reduction, p1 and the base uplift.
                    Dim Hinc As Double = Return_Hinc(MyXML, DS.ProjectInfo)

                    Dim Goda_l1_local As Double = Goda_l1 'assign values to local variable so does not overwrite orginal values
                    Dim Goda_l2_local As Double = Goda_l2
                    Dim Goda_l3_local As Double = Goda_l3

                    MyXML?.Add_SimpleText("Set initial Goda lamda values.")
                    MyXML?.Add_SimpleEqual(GREEK_Lamda, "1", Goda_l1_local, " ")
                    MyXML?.Add_SimpleEqual(GREEK_Lamda, "2", Goda_l2_local, " ")
                    MyXML?.Add_SimpleEqual(GREEK_Lamda, "3", Goda_l3_local, " ")

                    Dim n_star As Double = Goda_nStar(BETA_WALL, Goda_l1_local, Hinc, MyXML)
                    Dim xfar As Double 'far distance from wall
                    Dim xnear As Double 'distance from wall

                    ' xnear is measured from the wall by 5 Hs rather than a wave length. Both
                    ' points are clamped to the surface ends. Example: x 20 and WaveLen 40 give
                    ' xfar -80, clamped to a left end at -50; with Hs 2, xnear is 10.
                    Dim far As Double = 2.5        '*Proverbs per documentation in 2019.1 manual
                    Dim near As Double = 5.0          '*laganarum per updated documentation in 2019.1 
                    Dim facL As Double
                    Dim facR As Double
                    Dim Depth_far As Double

                    ' facL is the water height above the surface level EL_SUR and facR is the
                    ' depth at the wall; they go to alpha_2 and alpha_3 respectively.
                    facL = ELW - EL_SUR
                    facR = dy
                    ' Only SIDE = -1 looks left, clamped to the first surface point; any other
                    ' value looks right, clamped to the stage's right limit.
                    If SIDE = -1 Then
                        xfar = Wres.RES.x
                        xnear = xfar
                        xfar = xfar - far * WaveLen
                        xfar = Max(xfar, S.SurfaceL(0).X)

                        xnear = Max(xnear - near * Hs, S.SurfaceL(0).X)
                    Else
                        xfar = Wres.RES.x
                        xnear = xfar
                        xfar = xfar + far * WaveLen 'updated to 2019.1 Version from Proverbs of Closed Method Free Eng Software version
                        xfar = Min(xfar, S.GetRightXLimit())

                        xnear = Min(xnear + near * Hs, S.GetRightXLimit())
                    End If
                    MyXML?.Add_SimpleEqual("x", "far", CStr(Round(xfar, 3)), DS.ProjectInfo.UnitL & " at far distance (2.5 times wave length)")
                    MyXML?.Add_SimpleEqual("x", "front", CStr(Round(xnear, 3)), DS.ProjectInfo.UnitL & " at front berm if present (5 times wave length)")

                    Dim ELBOTfar As Double
                    ' Depths at the far and near points come from the same wall-free surface used
                    ' at the wall, so dy, Depth_far and Depth_near_us are measured the same way.
                    ELBOTfar = Y_SurfaceNoWalls(xfar, S)
                    MyXML?.Add_SimpleEqual("EL", "ground.far", CStr(Round(ELBOTfar, 3)), DS.ProjectInfo.UnitL & " at xfar")

                    Depth_far = dy
                    Depth_far = ELW - ELBOTfar

                    Dim ELBOTnear As Double 'ground elevation at near distance 
                    ELBOTnear = Y_SurfaceNoWalls(xnear, S)
                    Dim Depth_near_us As Double
                    Depth_near_us = ELW - ELBOTnear

                    MyXML?.Add_TwoParameterSubtract("h", "b", "EL", "w", "EL", "ground.far", CStr(Round(Depth_far, 3)), DS.ProjectInfo.UnitL & " at xfar")

                    ' The rubble mound case needs the surface level above the water while the far
                    ' ground lies below it; only reduction option 1 changes the lambdas, and any
                    ' other option keeps the initial values.
                    If EL_SUR > ELW And ELW > ELBOTfar Then 'Rubble mound condition
                        Select Case RubbleMoundReductions
                            Case 1
                                MyXML?.Add_SimpleText("Modify Goda lamda values for Rubble mount according to Takasashi 1990:")
                                Goda_l1_local = RoubleMount_Lamda1_Takahashi(Hinc, Depth_far, MyXML)
                                ' Lambda 3 takes the class's original lambda 1, not the Takahashi
                                ' value just computed for lambda 1.
                                Goda_l3_local = Goda_l1
                                Goda_l2_local = RoubleMount_Lamda2_Takahashi()
                                MyXML?.Add_SimpleEqual(GREEK_Lamda, "1", Goda_l1_local, " ")
                                MyXML?.Add_SimpleEqual(GREEK_Lamda, "2", Goda_l2_local, " set to zero for method")
                                MyXML?.Add_SimpleEqual(GREEK_Lamda, "3", Goda_l3_local, " set to initial lamda 1")

                        End Select
                    End If

                    ' alpha_1 and alpha_3 use the near depth and alpha_2 the far depth, so a berm
                    ' in front of the wall affects alpha_1 and alpha_3 but not alpha_2.
                    Dim alpha_1 As Double = Goda_a1(Depth_near_us, WaveLen, MyXML)
                    Dim alpha_2 As Double = Goda_a2(Depth_far, Hinc, facL, MyXML)
                    Dim alpha_3 As Double = Goda_a3(Depth_near_us, facR, WaveLen, MyXML)

                    Dim alpha_2_new As Double = alpha_2

                    ' The modified Goda method keeps the larger of the standard alpha_2 and the
                    ' Takahashi impact factor. For example, alpha_2 0.3 and alpha_i1 0.5 give 0.5,
                    ' which raises p1.
                    If MyDesignMethod = 7 Then 'modified Goda

                        Dim MyBermWidth As Double = Return_BermWidthTop(MyN, S, SIDE, Wres.RES.x)
                        Dim alpha_io As Double = Takahashi_alpha_i0(Hinc, dy)
                        Dim d1 As Double = Takahashi_d1(Takahashi_d11(MyBermWidth, WaveLen, Depth_far, dy))
                        Takahashi_d22(MyBermWidth, WaveLen, Depth_far, dy)
                        Dim alph_io As Double = Takahashi_alpha_i0(Depth_far, dy)
                        Dim alpha_i1 As Double = Takahash_alpha_i1(alph_io, d1) * alpha_io
                        alpha_2_new = Max(alpha_2, alpha_i1) 'wave pressure factor facing sea side of wall
                    End If

                    Dim p1_max_low As Double
                    Dim p2_bot_low As Double

                    ' p1 depends on the wall angle, lambda 1 and 2, alpha_1 and the chosen
                    ' alpha_2, Hinc and g; the bottom pressure is p1 scaled by alpha_3.
                    p1_max_low = Goda_p1(BETA_WALL, Goda_l1_local, alpha_1, Goda_l2_local, alpha_2_new, Hinc, g)
                    p2_bot_low = alpha_3 * p1_max_low

                    If MyXML IsNot Nothing Then
                        MyXML.Add_TwoParameterMultiply("p", "o", GREEK_ALPHA, "3", "p", "1", CStr(Round(p2_bot_low, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS)
                    End If

                    ' The crest offset hc is built from the class field DesignMethod, not from the
                    ' method code chosen in this call.
                    Dim hc As Double = Return_ho(DesignMethod, Hinc, Depth_far, H, WaveLen, MyXML, dy, DS.ProjectInfo)

                    ' The low-wave pressure and the seaward bottom pressure come from the SainFlou
                    ' helpers using the seaward method, even though the landward side uses Goda.
                    p3_lowWave = SainFlou_p3(g, hc, Hinc, DesignMethod_Seaside, MyXML, DS.ProjectInfo, "o")

                    p2_bot = p2_bot_low
                    p2_seaward = SailFlou_p2bot_seaward(g, p2_bot_low, Hinc, dy, WaveLen, DesignMethod_Seaside, MyXML, DS.ProjectInfo, "d")
                    p1_max = p1_max_low

                    ' The wave top sits n* above the water, the peak-pressure level sits hc above
                    ' it, and EL_3 sits Hinc below the peak level. For example, ELW 10, Hinc 2 and
                    ' hc 0.5 give EL_MAX 10.5 and EL_3 8.5.
                    EL_TOP = ELW + n_star

                    EL_MAX = ELW + hc

                    EL_3 = ELW - Hinc + hc

                    ' Uplift is 0.5(1 + cos β) lambda3 alpha1 alpha3 g Hinc. For example, β 0,
                    ' lambda3 1, alpha1 0.8, alpha3 0.9, g 10 and Hinc 2 give 14.4.
                    pu_base = 0.5 * (1 + Cos(BETA_WALL)) * Goda_l3_local * alpha_1 * alpha_3 * g * Hinc

                    pu_base_seaward = p2_seaward

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("p", "2.bot", CStr(Round(p2_bot, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " bottom pressure")
                        MyXML.Add_SimpleEqual("p", "1.max", CStr(Round(p1_max, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " max pressure")

                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", CStr(Round(EL_TOP, 3)), DS.ProjectInfo.UnitL)

                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "h", "o", CStr(Round(EL_MAX, 3)), DS.ProjectInfo.UnitL)
                        MyXML.Add_ThreeParameterMerge("EL", "3", "EL", "water", "", "-", "", "h", "d", "", "+", "h", "o", "", "", CStr(Round(EL_3, 3)), DS.ProjectInfo.UnitL)

                        MyXML.Add_ThreeParameterMerge("p", "u.base", "0.5 cos(" & GREEK_BETA & ") " & GREEK_Lamda, "3", "", "", "", GREEK_ALPHA & "1 " & GREEK_ALPHA & "3 pg",
                                                      "water", "", "", "H", "d", "", "", CStr(Round(pu_base, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS)

                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", CStr(Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " bottom pressure seaward")

                    End If

                Case 8

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures with Allsop towards wall and SainFlou for seaward:")

                    ' SainFlou sets every output first, including p3_lowWave, EL_3 and p2_seaward;
                    ' the Allsop lines below then overwrite p1, p2, EL_TOP and EL_MAX only.
                    SetSainFlouValues(g, S, DS, MyN, Wres, WaveLen, ELW, dy, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, DesignMethod_Seaside, p2_seaward, P3)

                    Dim slope As Double

                    ' The slope is rise over run of the outer surface segment: the first two
                    ' points for SIDE zero or below, else the last segment ending at the right
                    ' limit. SIDE 0 therefore takes the left segment here but looks right in the
                    ' Goda branch.
                    If SIDE <= 0 Then
                        slope = Abs(S.SurfaceL(1).Y - S.SurfaceL(0).Y) / (S.SurfaceL(1).X - S.SurfaceL(0).X)
                    Else
                        slope = Abs(S.SurfaceL(S.SurfaceL.GetUpperBound(0)).Y - S.SurfaceL(S.SurfaceL.GetUpperBound(0) - 1).Y) / (S.GetRightXLimit() - S.SurfaceL(S.SurfaceL.GetUpperBound(0) - 1).X)
                    End If

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("Slope", "surface", CStr(Round(slope, 3)), " (i.e. Delta EL/Delta X ratio)")

                    Dim Qwh As Double = Qwh_Allsop(slope, g, Hsi, dy, MyXML)

                    Dim Hinc As Double = Return_Hinc(MyXML, DS.ProjectInfo)

                    ' n* here uses the class lambda 1 directly, with no rubble mound change.
                    Dim n_star_local As Double = Goda_nStar(BETA_WALL, Goda_l1, Hinc, MyXML)

                    ' The Allsop horizontal force is spread over a height of 0.5 n* + 0.725 d to
                    ' get the peak. For example, Qwh 100, n* 4 and d 2 give 100 / 3.45 = 28.99,
                    ' and p2_bot 0.45 of that is 13.04.
                    p1_max = Qwh / (0.5 * n_star_local + 0.725 * dy)

                    EL_TOP = ELW + n_star_local

                    EL_MAX = ELW

                    p2_bot = 0.45 * p1_max
                    pu_base = p2_bot
                    pu_base_seaward = p2_seaward

                    If MyXML IsNot Nothing Then

                        MyXML.Add_FractionOneByTwo("p", "1.max", "Q", "wh", "", "0.5 n", "*", "", " + 0.725 d", "water", "", CStr(Round(p1_max, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " max pressure")

                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", CStr(Round(EL_TOP, 3)), DS.ProjectInfo.UnitL)

                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0", "", CStr(Round(EL_MAX, 3)), DS.ProjectInfo.UnitL)

                        MyXML.Add_TwoParameterMultiply("p", "2.bot", "0.45", "", "p", "1.max", CStr(Round(p2_bot, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " bottom pressure")

                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", CStr(Round(pu_base, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " base pressure")

                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", CStr(Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " base pressure seaward")

                    End If

                Case 10

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate impact wave pressures with Cuomo 2010 towards wall, no seaward pressures:")

                    ' SainFlou values are set first so that an early exit from the range checks
                    ' below still leaves every output filled.
                    SetSainFlouValues(g, S, DS, MyN, Wres, WaveLen, ELW, dy, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, DesignMethod_Seaside, p2_seaward, P3)

                    Dim d_max As Double = 1.3
                    Dim d_min As Double = 0.5 'scomentato per FORCE un valore minimo di d è necessario

                    ' The depth limits are in metres; for US units they are multiplied by
                    ' 3.2808..., the feet per metre, so they compare with dy in feet.
                    If DS.ProjectInfo.UnitSystem = UnitSystemType.US Then
                        d_max = d_max * 3.280839895013123 'dy as water depth
                        d_min = d_min * 3.280839895013123
                    End If

                    ' Both bounds are exclusive, so a depth of exactly 0.5 or 1.3 also exits; an
                    ' exit here also skips the seaward uplift adjustments at the end of the
                    ' method.
                    If (dy >= d_max) Or dy <= d_min Then
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleEqual("d", "water", CStr(Round(dy, 3)), DS.ProjectInfo.UnitL)
                            MyXML.Add_SimpleText("Cuomo method is applicable for water depths between 1.3 and 0.5m depth. Method aborted")
                        End If

                        Exit Sub
                    End If

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("T", "avg", CStr(Round(Tavg, 3)), " sec, average wave period")
                    ' The period window is also exclusive: Tavg of exactly 2 or 3.7 exits with the
                    ' SainFlou values left in place.
                    If Tavg <= 2 Or Tavg >= 3.7 Then

                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleText("Cuomo method is applicable for average wave periods between 2 and 3.7 seconds. Method aborted")
                        End If
                        Exit Sub
                    End If

                    Dim H_local As Double
                    ' For example, L 10 and Hmo 1.4 give atan(1) = π/4, so H_local = 10/(2π)·π/4 =
                    ' 1.25.
                    H_local = L / (2 * PI) * Atan((Hmo) / (0.14 * L))

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("H", "mo", CStr(Round(H_local, 3)), DS.ProjectInfo.UnitL)
                        MyXML.Add_OneParameterMergeTwoParameterFraction("h", "b", "L", "wave", "/(2" & GREEK_PI & ") + ATAN", "H", "mo", "0.14 L", "wave", CStr(Round(H_local, 3)), DS.ProjectInfo.UnitL)
                    End If

                    Dim Qwh_i As Double = Qwh_Cuomo_2010(g, H_local, dy, Hmo, L, Cr, MyXML)
                    ' Lb reduces to 0.78 Hmo + 0.34 dy; for example, Hmo 0.5 and dy 1 give a lever
                    ' arm of 0.73.
                    Dim Lb As Double = dy * (0.78 * (Hmo / dy) + 0.34)

                    Dim hHsi As Double = 1.5 * Hmo

                    Dim M_local As Double = Lb * Qwh_i

                    p2_bot = Hmo * g

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("L", "arm", "d.water (0.78 Hmo / d.water + 0.34)= " & CStr(Round(Lb, 3)), DS.ProjectInfo.UnitL & " force location arm")
                        MyXML.Add_TwoParameterMultiply("n", "*", "1.5", "", "H", "mo", CStr(Round(hHsi, 3)), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterMultiply("M", "total", "L", "arm", "Q", "wh", CStr(Round(M_local, 3)), DS.ProjectInfo.UnitM)
                        MyXML.Add_TwoParameterMultiply("p", "2.bot", "H", "mo", "g", "water", CStr(Round(p2_bot, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " bottom pressure")
                    End If

                    ' The force, its moment about the base, the height dy + 0.2 Hmo and the crest
                    ' 1.5 Hmo are passed with p1_max last; the report treats p1_max as the peak
                    ' from fitting a trapezoidal load to that force and arm.
                    TrapezoidalLoadCalc.loadReturn(Lb, Hmo, Qwh_i, M_local, dy + 0.2 * Hmo, hHsi, p1_max)

                    EL_TOP = ELW + hHsi

                    EL_MAX = ELW + 0.2 * Hmo

                    ' This branch sets no seaward uplift, so pu_base_seaward stays as the caller
                    ' passed it unless the switches at the end change it.
                    pu_base = p2_bot

                    If MyXML IsNot Nothing Then

                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", CStr(Round(EL_TOP, 3)), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0.2 H", "mo", CStr(Round(EL_MAX, 3)), DS.ProjectInfo.UnitL)

                        MyXML.Add_SimpleEqual("p", "1.max", CStr(Round(p1_max, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " from integrating trapezoidal pressures to give Qwh total load and force location")

                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", CStr(Round(pu_base, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " base pressure")

                    End If

                Case 11

                    ' ASCE 7-16 uses the depth alone: for example, dy 2, g 10 and Cp 2.8 give a
                    ' wave top of ELW + 2.4, p1 (1.2 + 2.8)·2·10 = 80 and p2 1.2·2·10 = 24. The
                    ' seaward uplift is not set here either.
                    EL_TOP = ELW + 1.2 * dy
                    EL_MAX = ELW
                    Dim cp As Double = ReturnCP_ASCE7()
                    p1_max = (1.2 + cp) * dy * g
                    p2_bot = 1.2 * dy * g
                    pu_base = p2_bot

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-16 approach:")
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "1.2 d", "water", CStr(Round(EL_TOP, 3)), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", " ", " ", CStr(Round(EL_MAX, 3)), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("C", "p", CStr(Round(cp, 3)), " According to ASCE 7-16 Risk category")
                        MyXML.Add_ThreeParameterMerge("p", "1.max", "(1.2 + C", "p", "", ") (", "", "d", "water", "", "", "g", "water", "", ")", CStr(Round(p1_max, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS)
                        MyXML.Add_TwoParameterMultiply("p", "2.bot", "1.2 d", "water", "g", "water", CStr(Round(p2_bot, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " bottom pressure")
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", CStr(Round(pu_base, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " base pressure")

                    End If
                Case 12 'ASCE 7-22 Addendum 2 approach

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-22 Addendum 2 approach:")
                    End If

                    Dim Hinc As Double = Return_Hinc(MyXML, DS.ProjectInfo)

                    EL_TOP = ELW + Hinc

                    EL_MAX = ELW
                    Dim cp As Double = ReturnCP_ASCE7()

                    Dim Lwave As Double = L

                    ' The stored wave length is used only when it is nonzero and the length method
                    ' is 0; otherwise an ASCE 7-22 length is computed from depth and peak period.
                    If Lwave = 0 Or WaveLengthMethod > 0 Then
                        Lwave = WaveLength_ASCE7_22(DS.ProjectInfo, dy, Tp)
                    End If

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("H", "mo", "0", " user must specify water elevations in program")
                    End If

                    Dim Parameter_breaking1 As Double = 0

                    ' The breaking-wave term adds 0.8 to the pressure coefficient and is zero for
                    ' non-breaking waves.
                    If isASCEbreakingWave = True Then
                        Parameter_breaking1 = 0.8
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleEqual(GREEK_ALPHA, "*", "0.8", " for breaking waves")
                        End If
                    Else
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleEqual(GREEK_ALPHA, "*", "0", " for nonbreaking waves")
                        End If
                    End If


                    ' With x = 4π d/L, the coefficient is 0.6 + 0.5 (x / sinh x)² plus the
                    ' breaking term. As x approaches 0 the ratio tends to 1, so shallow water
                    ' approaches (1.1 + α*) Hs g.
                    p1_max = (0.6 + 0.5 * (12.566370614359172 * dy / Lwave / sinh(12.566370614359172 * dy / Lwave)) ^ 2 + Parameter_breaking1) * Hs * g

                    ' The bottom pressure falls off by cosh(2π d/L), so a deeper wall sees a
                    ' smaller p2 relative to p1.
                    p2_bot = p1_max / Math.Cosh(2 * PI * dy / Lwave)

                    pu_base = p2_bot

                    ' The SainFlou call writes into these local copies, so the ASCE 7-22 p1, p2
                    ' and elevations are kept. p3_lowWave, EL_3 and p2_seaward still come from
                    ' SainFlou.
                    Dim EL_TOP_SF As Double = EL_TOP
                    Dim EL_MAX_SF As Double
                    Dim ELBOT_SF As Double
                    Dim p1_max_SF As Double
                    Dim p2_bot_SF As Double

                    SetSainFlouValues(g, S, DS, MyN, Wres, WaveLen, ELW, dy, EL_TOP_SF, EL_MAX_SF, ELBOT_SF, p1_max_SF, p2_bot_SF, p3_lowWave, EL_3, MyXML, DesignMethod_Seaside, p2_seaward, P3)

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-22 Addendum 2:")
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", CStr(Round(EL_TOP, 3)), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0.2 H", "mo", CStr(Round(EL_MAX, 3)), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("C", "p", CStr(Round(cp, 3)), " According to ASCE 7-16 Risk category")
                        MyXML.Add_SimpleEqual("L", "wave", CStr(Round(Lwave, 3)), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("p", "1.max", "(0.6 + 0.5 ((4 " & GREEK_PI & "  d.water/Lwave) / (sinh(4 " & GREEK_PI & " d.water/Lwave)))^2 + a*) Hs  gwater =" & CStr(Round(p1_max, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " EQ. 5.4-9")
                        MyXML.Add_FractionOneByTwo("p", "2.bot", "p", "1.max", "", "cosh(2 " & GREEK_PI & " d", "water", "", "/Lwave)", "", "", CStr(Round(p2_bot, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " EQ. 5.4-11")

                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", CStr(Round(pu_base, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " base pressure")
                    End If

                Case Else

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures with SainFlou approach:")
                    End If

                    ' This is the fallback for code 9 results not listed above, including negative
                    ' ones; the uplift values simply reuse SainFlou's bottom pressures.
                    SetSainFlouValues(g, S, DS, MyN, Wres, WaveLen, ELW, dy, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, DesignMethod_Seaside, p2_seaward, P3)

                    pu_base = p2_bot
                    pu_base_seaward = p2_seaward

                    If MyXML IsNot Nothing Then

                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", CStr(Round(pu_base, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " base pressure")
                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", CStr(Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " base pressure seaward")
                    End If

            End Select


            ' This override runs before the scaling below, so when both switches are on the
            ' landward bottom pressure is itself multiplied by the user factor.
            If LowWaveBaseUplift_UseLandwardValue Then
                pu_base_seaward = p2_bot
                If MyXML IsNot Nothing Then
                    MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot", CStr(Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " use landward value per user selection")
                End If
            End If

            ' The factor applies to whatever seaward uplift is set by now, including a
            ' caller-supplied value left unchanged by branches that do not set it.
            If UseLowWaveAdjustment Then
                pu_base_seaward = pu_base_seaward * lowWaveAdjust
                If MyXML IsNot Nothing Then
                    MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", CStr(Round(lowWaveAdjust, 3)), "", "p", "u.base.seaward", CStr(Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1)), DS.ProjectInfo.UnitS & " base pressure for seaward adjusted times user factor.")
                End If
            End If

        End Sub

    End Class

End Module
