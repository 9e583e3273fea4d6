' Computes the wave pressure values that a footing's load calculation needs for one stage. These
' are the peak and bottom wall pressures, a low-wave pressure, wave elevations, and landward and
' seaward base uplift. GenerateWavePressureBaseValues finds the footing's extreme points along the
' wave direction and takes the still-water depth from the ground under the first point. It then
' branches on the design method: Goda or modified Goda, Proverbs, Allsop, Cuomo impact, two ASCE 7
' forms, or SainFlou as the default. Allsop and Cuomo first call SetSainFlouValues and then
' overwrite part of its results. Each step logs its formula and value to MyXML when a report
' object is given, and two user options finally rework the seaward uplift.
Partial Module MOD_WavePressures
    Partial Public Class WaveAnalysisSettings

#Region "WAVE PRESSSURE CALC"
        ''' <summary>
        ''' Results come back only through the ByRef outputs, and each branch writes only the
        ''' outputs it computes, so an output a branch skips keeps the value the caller passed in.
        ''' MyDesignMethod is passed by value, so the Proverbs reassignment below changes only the
        ''' local copy.
        ''' </summary>
        Public Sub GenerateWavePressureBaseValues(ByRef MyN As Integer,
                                        ByRef DS As MOD_DesignSection.DesignSection,
                                        ByRef FT As MOD_Footings.Footing,
                                        ByRef ELW As Double, ByRef EL_SUR As Double,
                                        ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                        ByRef SIDE As Integer, ByRef EL_TOP As Double,
                                        ByRef EL_MAX As Double, ByRef ELBOT As Double,
                                        ByRef p1_max As Double, ByRef p2_bot As Double,
                                        ByRef p3_lowWave As Double, ByRef EL_3 As Double,
                                        MyDesignMethod As Integer, ByRef p2_seaward As Double,
                                        ByRef pu_base As Double, ByRef pu_base_seaward As Double)

            ' A method code of zero means no wave design: the sub returns before any output is
            ' written and before the user adjustments at the end.
            If MyDesignMethod = 0 Then Exit Sub

            Dim STG As MOD_StageClass.Stage = DS.Stages(MyN)

            Dim BETA_WAVE As Double = Me.AngleWaveDEG
            ' Uses the instance's own Side, not the SIDE argument that later picks the far-point
            ' direction: Side 2 forces a 180 degree wave direction, and every other value keeps
            ' AngleWaveDEG.
            Select Case Me.Side
                Case 2
                    BETA_WAVE = 180.0
            End Select

            ' Index 0 and index 1 of the returned list are the two footing points used for that
            ' direction; their X values locate the ground elevations below and, in the Goda
            ' branch, the far and front points.
            Dim df_PTS As List(Of Node3D) = FT.ReturnMinMaxPTSatVector(BETA_WAVE)

            Dim ELS As Double = MOD_SVE.Y_SurfaceNoWalls(MyN, df_PTS(0).X, DS.Stages(MyN))
            Dim ELE As Double = MOD_SVE.Y_SurfaceNoWalls(MyN, df_PTS(1).X, DS.Stages(MyN))

            ' Only the ground under df_PTS(0) sets the bottom, so the still-water depth is ELW
            ' minus that elevation, e.g. ELW 5 and ELBOT 1 give a depth of 4.
            ELBOT = ELS 'Slope the same from wall to wall

            Dim DF_waveXForm As Double = ELW - ELBOT
            ' Every pressure below scales linearly with this unit weight: the water's g value
            ' times the project's ConvG factor.
            Dim GAMMA_W As Double = DS.Water.g * DS.ProjectInfo.ConvG
            ' The wall angle Me.BETA, not BETA_WAVE, is converted to radians for the cosine terms
            ' in nstar, Goda_p1 and the Goda base uplift.
            Dim BETA_wave_rad As Double = MOD_Math.RAD(Me.BETA)
            ' Only the Goda branch uses this wave length; the Cuomo and ASCE 7-22 branches read
            ' the L field directly.
            Dim L_wave As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)
            ' Seaward pressures default to the instance's seaward method; Proverbs forces SainFlou
            ' for them.
            Dim tempDesign_seaward As Integer = Me.DesignMethod_Seaward
            Select Case MyDesignMethod
                Case WaveDesignMethods.PROVERBS_METHOD
                    ' The Proverbs check returns the method that is actually applied. A negative
                    ' code shows a warning, and any returned code that matches none of the cases
                    ' below runs the SainFlou Case Else.
                    MyDesignMethod = Me.PROVERBS_METHOD(MyN, DS, FT, ELW, EL_SUR, MyXML, SIDE, df_PTS)
                    tempDesign_seaward = WaveDesignMethods.SainFlou
                    If MyDesignMethod < 0 Then MsgBox("Wave methods/conditions not applicable", MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  Warning")
            End Select

            'wave length correct, water
            If MyXML IsNot Nothing Then
                ' Logs Me.BETA, the wall angle, and the depth derived above, before any
                ' method-specific text.
                MyXML.Add_SimpleEqual(MOD_Math.GREEK_BETA, "", Math.Round(BETA, 3), " deg wall angle")
                MyXML.Add_SimpleEqual("d", "water", Math.Round(DF_waveXForm, 3), DS.ProjectInfo.UnitL)
            End If

            ' Several of these are reused with different meanings per branch. F_large is an
            ' incident wave height in the Goda, Allsop and ASCE 7-22 branches but a lever arm in
            ' Cuomo. AL and FA are distance multipliers in Goda but a crest height and a moment in
            ' Cuomo.
            Dim F_large As Double
            Dim FA As Double
            Dim AL As Double
            Dim X_farX As Double
            Dim EL_far_Slope As Double
            Dim bfar As Double
            Dim wfar As Double
            Dim EL_W_CFS As Double
            Dim Lamda2_new As Double
            Dim nstar As Double
            Dim F_large_X As Double
            Dim F_large_Y As Double
            Dim F_F_LW As Double
            Dim ELfr As Double
            Dim p1_max_LowWave As Double
            Dim Goda_a2_location As Double

            Select Case MyDesignMethod
                Case WaveDesignMethods.GODA_METHOD, WaveDesignMethods.GODA_METHOD_MODIFIED
                    Select Case MyDesignMethod
                        Case WaveDesignMethods.GODA_METHOD
                            If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures with Goda method:")
                        Case WaveDesignMethods.GODA_METHOD_MODIFIED
                            If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures with modified Goda method:")
                    End Select

                    'Goda Lamda values from method, 1, 2, 3, beta1, beta2, dmax
                    F_large = Return_Hinc(MyXML, DS.ProjectInfo)
                    ' The variable names do not match their roles: Lamda2_new carries lambda 1,
                    ' EL_W_CFS carries lambda 2 and Goda_a2_location carries lambda 3, as the
                    ' report lines show.
                    Lamda2_new = Goda_l1
                    EL_W_CFS = Goda_l2
                    Goda_a2_location = Goda_l3
                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Set initial Goda lamda values.")
                        MyXML.Add_SimpleEqual(MOD_Math.GREEK_Lamda, "1", Lamda2_new, " ")
                        MyXML.Add_SimpleEqual(MOD_Math.GREEK_Lamda, "2", EL_W_CFS, " ")
                        MyXML.Add_SimpleEqual(MOD_Math.GREEK_Lamda, "3", Goda_a2_location, " ")
                    End If

                    ' nstar is the height above still water that the wave reaches; it becomes
                    ' EL_TOP below.
                    nstar = Goda_nStar(BETA_wave_rad, Lamda2_new, F_large, MyXML)
                    AL = 2.5
                    FA = 5

                    ' F_large_Y is ELW minus EL_SUR and goes to Goda_a2; it is negative when
                    ' EL_SUR lies above the water.
                    F_large_Y = ELW - EL_SUR
                    F_F_LW = DF_waveXForm

                    'Based on direction
                    Dim NK As Integer = STG.SurfaceL.GetUpperBound(0)
                    ' SIDE -1 puts the far and front points to the left of df_PTS(0), and any
                    ' other value puts them to the right of df_PTS(1). For example, an edge at 20,
                    ' L_wave 4 and Hs 1 on side -1 give a far point of 20 - 2.5*4 = 10, raised to
                    ' SurfaceL(0).X if that is larger, and a front point of 20 - 5*1 = 15.
                    Select Case SIDE
                        Case -1
                            X_farX = df_PTS(0).X
                            F_large_X = X_farX
                            X_farX -= AL * L_wave
                            X_farX = Math.Max(X_farX, STG.SurfaceL(0).X)
                            F_large_X = F_large_X - FA * Hs
                        Case Else
                            X_farX = df_PTS(1).X
                            F_large_X = X_farX
                            X_farX += AL * L_wave
                            X_farX = Math.Min(X_farX, STG.SurfaceL(NK).X)
                            F_large_X = F_large_X + FA * Hs
                    End Select
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("x", "far", Math.Round(X_farX, 3), DS.ProjectInfo.UnitL & " at far distance (2.5 times wave length)")
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("x", "front", Math.Round(F_large_X, 3), DS.ProjectInfo.UnitL & " at front berm if present (5 times wave length)")
                    ' The ground level at the clamped far point sets bfar, the water depth there,
                    ' which drives Goda_a2, the rubble-mound test and Return_ho.
                    EL_far_Slope = MOD_SVE.Y_Surface(MyN, X_farX, DS)
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("EL", "ground.far", Math.Round(EL_far_Slope, 3), DS.ProjectInfo.UnitL & " at xfar")
                    bfar = DF_waveXForm
                    bfar = ELW - EL_far_Slope
                    wfar = MOD_SVE.Y_Surface(MyN, F_large_X, DS)
                    ' ELfr is the water depth at the front point, FA*Hs from the footing edge; it
                    ' feeds alpha 1 and alpha 3.
                    ELfr = ELW - wfar
                    If MyXML IsNot Nothing Then MyXML.Add_TwoParameterSubtract("h", "b", "EL", "w", "EL", "ground.far", Math.Round(bfar, 3), DS.ProjectInfo.UnitL & " at xfar")

                    ' The rubble-mound reduction applies only when EL_SUR is above the still water
                    ' and the water is above the far ground, and only for RubbleMoundReductions 1.
                    ' Lambda 3 then takes the initial lambda 1 (Goda_l1), and lambda 1 and lambda
                    ' 2 are recomputed.
                    If EL_SUR > ELW And ELW > EL_far_Slope Then
                        Select Case RubbleMoundReductions
                            Case 1
                                If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Modify Goda lamda values for Rubble mount according to Takasashi 1990:")
                                Lamda2_new = Me.RoubleMount_Lamda1_Takahashi(F_large, bfar, MyXML)
                                Goda_a2_location = Me.Goda_l1
                                EL_W_CFS = RoubleMount_Lamda2_Takahashi()
                                If MyXML IsNot Nothing Then
                                    MyXML.Add_SimpleEqual(MOD_Math.GREEK_Lamda, "1", Lamda2_new, " ")
                                    MyXML.Add_SimpleEqual(MOD_Math.GREEK_Lamda, "2", EL_W_CFS, " set to zero for method")
                                    MyXML.Add_SimpleEqual(MOD_Math.GREEK_Lamda, "3", Goda_a2_location, " set to initial lamda 1")
                                End If
                        End Select
                    End If

                    ' The three Goda alpha factors are computed after any lambda change; only
                    ' alpha 2 can be replaced by the modified method below.
                    Dim Goda_a1_FACTOR As Double = Goda_a1(ELfr, L_wave, MyXML)
                    Dim GODA_A2_FACTOR As Double = Goda_a2(bfar, F_large, F_large_Y, MyXML)
                    Dim GODA_A3_FACTOR As Double = Goda_a3(ELfr, F_F_LW, L_wave, MyXML)
                    Dim Goda_a31 As Double = GODA_A2_FACTOR

                    ' For the modified method, the impulsive coefficient is the product of the two
                    ' Takahashi alpha terms built from berm width, wave length and depths. The
                    ' larger of that product and alpha 2 replaces alpha 2 in the p1 formula.
                    If MyDesignMethod = WaveDesignMethods.GODA_METHOD_MODIFIED Then
                        Dim Takahashi_Bw1 As Double = Return_BermWidthTop(MyN, STG, SIDE, FT.x)
                        Dim Takahashi_alpha_io As Double = Me.Takahashi_alpha_i0(F_large, DF_waveXForm)
                        Dim Takahashi_d11 As Double = Me.Takahashi_d11(Takahashi_Bw1, L_wave, bfar, DF_waveXForm)
                        Dim Takahashi_d1 As Double = Me.Takahashi_d1(Takahashi_d11)
                        Dim Takahashi_d22 As Double = Me.Takahashi_d22(Takahashi_Bw1, L_wave, bfar, DF_waveXForm)
                        Dim Takahashi_alpha_io2 As Double = Me.Takahashi_alpha_i0(bfar, DF_waveXForm)
                        Dim Takahashi_alpha_i1 As Double = Me.Takahash_alpha_i1(Takahashi_alpha_io2, Takahashi_d1)
                        Dim Goda_Takagashi_a31 As Double = Takahashi_alpha_i1 * Takahashi_alpha_io
                        Goda_a31 = Math.Max(GODA_A2_FACTOR, Goda_Takagashi_a31)
                    End If

                    ' Goda_p1 combines the wall angle, lambdas, alpha 1, the chosen alpha 2, wave
                    ' height and unit weight. Scaling it by alpha 3 gives the low-wave pressure.
                    Dim Goda_p1_LWAV As Double = Goda_p1(BETA_wave_rad, Lamda2_new, Goda_a1_FACTOR, EL_W_CFS, Goda_a31, F_large, GAMMA_W)
                    p1_max_LowWave = GODA_A3_FACTOR * Goda_p1_LWAV
                    If MyXML IsNot Nothing Then
                        MyXML.Add_TwoParameterMultiply("p", "o", GREEK_ALPHA, "3", "p", "1", Math.Round(p1_max_LowWave, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
                    End If

                    ' Return_ho gives FB, the elevation of peak pressure above still water, which
                    ' sets the low-wave pressure p3 and EL_MAX. Both seaward values use
                    ' tempDesign_seaward, so a Proverbs run still uses SainFlou here.
                    Dim FB As Double = Return_ho(DesignMethod, F_large, bfar, H, L_wave, MyXML, DF_waveXForm, DS.ProjectInfo)
                    p3_lowWave = SainFlou_p3(GAMMA_W, FB, F_large, tempDesign_seaward, MyXML, DS.ProjectInfo, "o")
                    ' In Goda the bottom pressure equals the alpha-3-scaled low-wave pressure,
                    ' while p1_max keeps the unscaled peak.
                    p2_bot = p1_max_LowWave
                    p2_seaward = SailFlou_p2bot_seaward(GAMMA_W, p1_max_LowWave, F_large, DF_waveXForm, L_wave, tempDesign_seaward, MyXML, DS.ProjectInfo, "d")

                    'Get soem max wave values as needed
                    p1_max = Goda_p1_LWAV 'Max
                    ' EL_3 lies FB above the point F_large below still water, e.g. ELW 5, F_large
                    ' 2 and FB 1 give 4.
                    EL_TOP = ELW + nstar
                    EL_MAX = ELW + FB
                    EL_3 = ELW - F_large + FB
                    ' The Goda uplift factor 0.5(1+cos beta) is 1 for a wall angle of 0 and 0.5
                    ' for 90 degrees. It multiplies lambda 3, alpha 1, alpha 3, unit weight and
                    ' wave height.
                    pu_base = 0.5 * (1 + Math.Cos(BETA_wave_rad)) * Goda_a2_location * Goda_a1_FACTOR * GODA_A3_FACTOR * GAMMA_W * F_large
                    pu_base_seaward = p2_seaward
                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("p", "2.bot", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure")
                        MyXML.Add_SimpleEqual("p", "1.max", Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " max pressure")
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "h", "o", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_ThreeParameterMerge("EL", "3", "EL", "water", "", "-", "", "h", "d", "", "+", "h", "o", "", "", Math.Round(EL_3, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_ThreeParameterMerge("p", "u.base", "0.5 cos(" & GREEK_BETA & ") " & GREEK_Lamda, "3", "", "", "", GREEK_ALPHA & "1 " & GREEK_ALPHA & "3 pg", "water", "", "", "H", "d", "", "", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure seaward")
                    End If

                Case WaveDesignMethods.ALLSOP
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures with Allsop towards wall and SainFlou for seaward:")
                    ' SetSainFlouValues fills every elevation and pressure first. Allsop then
                    ' overwrites p1_max, EL_TOP, EL_MAX, p2_bot and pu_base, so p3_lowWave, EL_3
                    ' and p2_seaward stay at their SainFlou values.
                    SetSainFlouValues(GAMMA_W, STG, DS, MyN, FT, L_wave, ELW, DF_waveXForm, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave,
                                      EL_3, MyXML, tempDesign_seaward, p2_seaward, df_PTS)

                    'Slope of surface for Allsop method
                    Dim SLOPE As Double
                    ' The slope is taken from the first two surface points for SIDE zero or below,
                    ' and from the last two otherwise, so the surface needs at least two points
                    ' with distinct X. For example, points (0, 10) and (20, 8) give 2/20 = 0.1.
                    Select Case SIDE
                        Case Is <= 0 'Same for both ends
                            SLOPE = Math.Abs(STG.SurfaceL(1).Y - STG.SurfaceL(0).Y) / (STG.SurfaceL(1).X - STG.SurfaceL(0).X)
                        Case Else
                            Dim nn As Integer = STG.SurfaceL.GetUpperBound(0)
                            SLOPE = Math.Abs(STG.SurfaceL(nn).Y - STG.SurfaceL(nn - 1).Y) / (STG.SurfaceL(nn).X - STG.SurfaceL(nn - 1).X)
                    End Select
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("Slope", "surface", Math.Round(SLOPE, 3), " (i.e. Delta EL/Delta X ratio)")

                    'p1.max
                    Dim Qwh_Allsop As Double = Me.Qwh_Allsop(SLOPE, GAMMA_W, Me.Hsi, DF_waveXForm, MyXML)
                    ' Qwh_Allsop above is the total horizontal load; dividing it by a height term
                    ' turns it into a peak pressure.
                    F_large = Return_Hinc(MyXML, DS.ProjectInfo)
                    Dim Allsop_nstar As Double = Goda_nStar(BETA_wave_rad, Me.Goda_l1, F_large, MyXML)
                    ' For example, Qwh 100, nstar 2 and depth 4 give 100 / (1 + 2.9), about 25.6.
                    p1_max = Qwh_Allsop / (0.5 * Allsop_nstar + 0.725 * DF_waveXForm)

                    'set EL top and wave max wave elev
                    EL_TOP = ELW + Allsop_nstar
                    ' For Allsop the peak pressure sits at still water, and the bottom pressure is
                    ' fixed at 45 percent of the peak.
                    EL_MAX = ELW

                    p2_bot = 0.45 * p1_max
                    pu_base = p2_bot
                    pu_base_seaward = p2_seaward

                    If MyXML IsNot Nothing Then
                        MyXML.Add_FractionOneByTwo("p", "1.max", "Q", "wh", "", "0.5 n", "*", "", " + 0.725 d", "water", "", Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " max pressure")
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0", "", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterMultiply("p", "2.bot", "0.45", "", "p", "1.max", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure")
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure seaward")
                    End If

                Case WaveDesignMethods.CUOMO_IMPACT
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate impact wave pressures with Cuomo 2010 towards wall, no seaward pressures:")
                    ' The SainFlou values are written before the applicability checks, so an abort
                    ' below returns with them in place. It also skips the user options at the end,
                    ' and this branch never sets pu_base_seaward.
                    SetSainFlouValues(GAMMA_W, STG, DS, MyN, FT, L_wave, ELW, DF_waveXForm, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave,
                                    EL_3, MyXML, tempDesign_seaward, p2_seaward, df_PTS)
                    '   https://doi.org/10.1016/j.coastaleng.2009.09.018.

                    'Check conditions
                    Dim MAX_DF As Double = 1.3
                    ' The depth limits are in metres and are scaled to feet when the project uses
                    ' inch-pound units. Both depth bounds and both period bounds are exclusive.
                    Dim MIN_DF As Double = 0.5
                    If DS.ProjectInfo.UnitSystem = UnitSystemTypes.inch_lbs_pounds Then
                        MAX_DF = MAX_DF * 3.280839895013123
                        MIN_DF = MIN_DF * 3.280839895013123
                    End If

                    If DF_waveXForm >= MAX_DF Or DF_waveXForm <= (MIN_DF) Then
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleEqual("d", "water", Math.Round(DF_waveXForm, 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_SimpleText("Cuomo method is applicable for water depths between 1.3 and 0.5m depth. Method aborted")
                        End If
                        Exit Sub
                    ElseIf MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("T", "avg", Math.Round(Tavg, 3), " sec, average wave period")
                    End If

                    If Tavg <= 2 Or Tavg >= 3.7 Then
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleText("Cuomo method is applicable for average wave periods between 2 and 3.7 seconds. Method aborted")
                        End If
                        Exit Sub
                    End If

                    'Calculate
                    Dim H_arm As Double = L / (2 * Math.PI) * Math.Atan(Hmo / (0.14 * L))
                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("H", "mo", Math.Round(H_arm, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_OneParameterMergeTwoParameterFraction("h", "b", "L", "wave", "/(2" & GREEK_PI & ") + ATAN", "H", "mo", "0.14 L", "wave", Math.Round(H_arm, 3), DS.ProjectInfo.UnitL)
                    End If

                    'Method uses a seaward pressure similar to Goda but does not include sainflou
                    'Qwh_Cuomo_2010 computes p1.max
                    Dim Goda_p1_max As Double = Me.Qwh_Cuomo_2010(GAMMA_W, H_arm, DF_waveXForm, Hmo, L, Cr, MyXML)

                    'Force location arms
                    F_large = DF_waveXForm * (0.78 * Hmo / DF_waveXForm + 0.34)
                    ' AL becomes the crest height of 1.5 Hmo above still water, which later sets
                    ' EL_TOP.
                    AL = 1.5 * Hmo
                    ' F_large is now the lever arm 0.78 Hmo + 0.34 d (for example, d 1 and Hmo 0.5
                    ' give 0.73), and FA is that arm times the total load, the overturning moment.
                    FA = F_large * Goda_p1_max

                    ' The bottom pressure is one wave height of water, Hmo times unit weight, and
                    ' it is also the base uplift.
                    p2_bot = Hmo * GAMMA_W
                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleEqual("L", "arm", "d.water (0.78 Hmo / d.water + 0.34)= " & Math.Round(F_large, 3), DS.ProjectInfo.UnitL & " force location arm")
                        MyXML.Add_TwoParameterMultiply("n", "*", "1.5", "", "H", "mo", Math.Round(AL, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterMultiply("M", "total", "L", "arm", "Q", "wh", Math.Round(FA, 3), DS.ProjectInfo.UnitM)
                        MyXML.Add_TwoParameterMultiply("p", "2.bot", "H", "mo", "g", "water", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure")
                    End If

                    'Load is a trapezoidal with load arms to W line
                    'Pressure arms and load arm are defined above
                    Dim ELZ As Double = DF_waveXForm + 0.2 * Hmo
                    ' p1_max is passed to loadReturn with the arm, Hmo, total load, moment, ELZ
                    ' and crest height. The value reported afterwards is the trapezoid peak
                    ' matching that load and arm.
                    TrapezoidalLoadCalc.loadReturn(F_large, Hmo, Goda_p1_max, FA, ELZ, AL, p1_max)

                    EL_TOP = ELW + AL
                    EL_MAX = ELW + 0.2 * Hmo

                    pu_base = p2_bot

                    If MyXML IsNot Nothing Then
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0.2 H", "mo", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("p", "1.max", Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " from integrating trapezoidal pressures to give Qwh total load and force location")
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                    End If

                Case WaveDesignMethods.ASCE7
                    ' The ASCE 7 branch uses only depth: the wave top is 1.2 depths above still
                    ' water, the peak is at still water, and the bottom pressure is 1.2 d times
                    ' unit weight. For example, d 2, unit weight 10 and Cp 2.8 give p1 = 4*2*10 =
                    ' 80 and p2 = 24.
                    EL_TOP = ELW + 1.2 * DF_waveXForm
                    EL_MAX = ELW
                    Dim CP As Double = Me.ReturnCP_ASCE7()
                    p1_max = (1.2 + CP) * DF_waveXForm * GAMMA_W
                    p2_bot = (1.2 * DF_waveXForm * GAMMA_W)
                    pu_base = p2_bot

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-16 approach:")
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "1.2 d", "water", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", " ", " ", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("C", "p", Math.Round(CP, 3), " According to ASCE 7-16 Risk category")
                        MyXML.Add_ThreeParameterMerge("p", "1.max", "(1.2 + C", "p", "", ") (", "", "d", "water", "", "", "g", "water", "", ")", Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
                        MyXML.Add_TwoParameterMultiply("p", "2.bot", "1.2 d", "water", "g", "water", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure")
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                    End If

                Case WaveDesignMethods.ASCE7_22_Addendum
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-22 Addendum 2 approach:")
                    F_large = Return_Hinc(MyXML, DS.ProjectInfo)
                    EL_TOP = ELW + F_large

                    EL_MAX = ELW

                    Dim CP As Double = ReturnCP_ASCE7()

                    'Get wave length (if applicable)
                    Dim WLTemp As Double = L
                    ' The L field is used as is unless it is zero or a wave-length method is
                    ' selected, in which case the length is computed from depth and Tp.
                    If WLTemp = 0 Or Me.WaveLengthMethod > 0 Then WLTemp = Me.WaveLength_ASCE7_22(DS.ProjectInfo, DF_waveXForm, Tp)

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("H", "mo", "0", " user must specify water elevations in program")
                    Dim ALPHA As Double = 0.0
                    ' Breaking waves add 0.8 to the pressure coefficient, and non-breaking waves
                    ' add nothing.
                    If isASCEbreakingWave Then
                        ALPHA = 0.8
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(MOD_Math.GREEK_ALPHA, "*", "0.8", " for breaking waves")
                    Else
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(MOD_Math.GREEK_ALPHA, "*", "0", " for nonbreaking waves")
                    End If

                    ' With 4 pi d/L equal to 1, the ratio 1/sinh(1) is about 0.851; squared and
                    ' halved it gives 0.362, so a non-breaking wave's coefficient is 0.962 times
                    ' Hs times unit weight.
                    p1_max = (0.6 + 0.5 * (4 * Math.PI * DF_waveXForm / WLTemp / MOD_Math.sinh(4 * Math.PI * DF_waveXForm / WLTemp)) ^ 2 + ALPHA) * Hs * GAMMA_W
                    ' The bottom pressure falls off by cosh(2 pi d/L); with 4 pi d/L of 1 it is
                    ' the peak divided by cosh(0.5), about 1.128.
                    p2_bot = p1_max / Math.Cosh(2 * Math.PI * DF_waveXForm / WLTemp)
                    pu_base = p2_bot

                    If MyXML IsNot Nothing Then
                        MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-22 Addendum 2:")
                        MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0.2 H", "mo", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("C", "p", Math.Round(CP, 3), " According to ASCE 7-16 Risk category")
                        MyXML.Add_SimpleEqual("L", "wave", Math.Round(WLTemp, 3), DS.ProjectInfo.UnitL)
                        MyXML.Add_SimpleEqual("p", "1.max", "(0.6 + 0.5 ((4 " & MOD_Math.GREEK_PI & "  d.water/Lwave) / (sinh(4 " & MOD_Math.GREEK_PI & " d.water/Lwave)))" & "^2 + a*) Hs  gwater =" & Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " EQ. 5.4-9")
                        MyXML.Add_FractionOneByTwo("p", "2.bot", "p", "1.max", "", "cosh(2 " & MOD_Math.GREEK_PI & " d", "water", "", "/Lwave)", "", "", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " EQ. 5.4-11")
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                    End If

                Case Else
                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures with SainFlou approach:")
                    ' The default and Proverbs path takes every value from SetSainFlouValues and
                    ' copies both bottom pressures into the landward and seaward uplift.
                    SetSainFlouValues(GAMMA_W, STG, DS, MyN, FT, L_wave, ELW, DF_waveXForm, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave,
                                      EL_3, MyXML, tempDesign_seaward, p2_seaward, df_PTS)
                    pu_base = p2_bot
                    pu_base_seaward = p2_seaward
                    If MyXML IsNot Nothing Then
                        MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure seaward")
                    End If

            End Select

            'Use landward wave value by user selection
            If LowWaveBaseUplift_UseLandwardValue Then
                ' This replacement runs before the adjustment factor below, so a replaced value is
                ' scaled as well. For example, p2_bot 30 with a factor of 0.5 gives 15.
                pu_base_seaward = p2_bot
                If MyXML IsNot Nothing Then MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " use landward value per user selection")
            End If

            ' The user factor multiplies whatever seaward uplift the branch and the option above
            ' left.
            If UseLowWaveAdjustment Then 'Adjust per user input
                pu_base_seaward = pu_base_seaward * lowWaveAdjust
                If MyXML IsNot Nothing Then MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", Math.Round(lowWaveAdjust, 3), "", "p", "u.base.seaward", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure for seaward adjusted times user factor.")
            End If

        End Sub
#End Region

    End Class 'class

End Module
