' Computes the base wave pressures and elevations for one wall in one stage and returns them
' through ByRef arguments. A numeric code picks the method. The stage at index MyN of the staging
' at Windex supplies the wall bottom and the surface profile, from which the water depth, ground
' elevations and slopes are taken. Each method branch fills in the pressure and elevation outputs.
' Two user switches at the end may then replace and scale the seaward base uplift. When MyXML is
' set, most steps are also written to it as report lines; when it is Nothing, the same numbers are
' still computed.
Imports DeepEx

Partial Module MOD_WavePressures
    Partial Public Class WaveAnalysisSettings
        ''' <summary>
        ''' MyDesignMethod is the only parameter passed ByVal, so its reassignment for code 9 stays
        ''' local to this call. ELBOT, EL_TOP, EL_MAX, EL_3, p1_max, p2_bot, p3_lowWave, p2_seaward,
        ''' pu_base and pu_base_seaward are the values a branch writes back to the caller. A branch
        ''' that does not set one of them leaves the caller's value in place.
        ''' </summary>
        Public Sub GenerateWavePressureBaseValues(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef ELW As Double,
                                         ByRef EL_SUR As Double, ByRef MyXML As MyXML_Result, ByRef SIDE As Integer,
                                         ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double,
                                         ByRef p1_max As Double, ByRef p2_bot As Double, ByRef p3_lowWave As Double, ByRef EL_3 As Double,
                                         MyDesignMethod As Integer, ByRef p2_seaward As Double, ByRef pu_base As Double, ByRef pu_base_seaward As Double, ByRef P3 As Project3D_Deep)

            ' Code 0 returns before anything is assigned, so every ByRef output keeps the value
            ' the caller passed in.
            If MyDesignMethod = 0 Then Exit Sub 'do not calculate

            'FIRST GENERATE BASE CONDITIONS
            Dim CurStage As Stage = DS.Staging(Windex).S(MyN)
            With CurStage
                ELBOT = .WallBottomActive
                If Not DS.Staging(Windex).MyWall.UseRT_Wall Then ELBOT = EL_SUR  'Extend wall down to the surface (avoids unbalanced forces below the deepest excavation in non-RT_Wall analyses).
                Dim WallTop As Double = .WallTopActive

                ' The water depth is measured from ELBOT after the surface override above. In a
                ' non-RT_Wall analysis it is therefore ELW minus EL_SUR, not the depth down to the
                ' active wall bottom.
                Dim dWater As Double = ELW - ELBOT
                ' Always read from stage 0's water, whatever Windex is, and scaled by the
                ' project's ConvG. Every pressure below is a multiple of this value.
                Dim g As Double = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
                Dim Beta_rad As Double = RAD(BETA)
                Dim WaveLength As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)
                ' The seaward mode comes from the class setting, except for code 9, which forces
                ' it to 1.
                Dim useSeaward As Integer = DesignMethod_Seaward

                If MyDesignMethod = 9 Then
                    ' PROVERBS_METHOD returns the method code to use. A negative code only raises
                    ' a warning and does not stop the call. Because no Case matches a negative
                    ' code, it falls through to Case Else and gives SainFlou values.
                    MyDesignMethod = PROVERBS_METHOD(MyN, DS, Windex, ELW, EL_SUR, MyXML, SIDE, P3)
                    useSeaward = 1
                    If MyDesignMethod < 0 Then
                        MsgBox("Wave methods/conditions not applicable", , MyProgName & ":  Warning")
                    End If

                End If
                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleEqual(GREEK_BETA, "", Math.Round(BETA, 3), " deg wall angle")
                    MyXML.Add_SimpleEqual("d", "water", Math.Round(dWater, 3), DS.ProjectInfo.UnitL)
                End If

                ' Codes 6 and 7 use Goda, 8 Allsop, 10 Cuomo, 11 ASCE 7-16 and 12 ASCE 7-22. Any
                ' other code, including 1 to 5 and a code 9 result that is not listed, takes the
                ' SainFlou branch.
                Select Case MyDesignMethod

                    Case 6, 7 'Goda, modified Goda
                        Select Case MyDesignMethod
                            Case 6
                                If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures with Goda method:")
                            Case 7
                                If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures with modified Goda method:")
                        End Select

                        ' Hinc is read fresh in each branch that needs it. Here it drives nStar,
                        ' the alpha factors, the p1 pressure and the elevation offsets.
                        Dim Hinc As Double = Return_Hinc(MyXML, DS.ProjectInfo)
                        Dim lamda1 As Double = Goda_l1
                        Dim lamda2 As Double = Goda_l2
                        Dim lamda3 As Double = Goda_l3

                        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Set initial Goda lamda values.")
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_Lamda, "1", lamda1, " ")
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_Lamda, "2", lamda2, " ")
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_Lamda, "3", lamda3, " ")
                        ' nStar is taken with the initial lamda1. A later rubble-mound change to
                        ' lamda1 therefore changes p1 but not the wave top elevation.
                        Dim nStar_Goda As Double = Goda_nStar(Beta_rad, lamda1, Hinc, MyXML)

                        ' farDist is a multiple of the wave length, and nearDist is a multiple of
                        ' Hs taken from the wall side. Example for SIDE -1: wall X 100, wave length 40
                        ' and Hs 2 give x_far 0 and x_near 90.
                        Dim farDist As Double = 2.5
                        Dim nearDist As Double = 5
                        Dim x_far As Double
                        Dim x_near As Double
                        ' h1 is the depth over the surface at the wall and h2 is the depth over
                        ' ELBOT. These two are equal unless the RT_Wall option keeps ELBOT at the
                        ' active wall bottom.
                        Dim h1 As Double = ELW - EL_SUR
                        Dim h2 As Double = dWater
                        If SIDE = -1 Then
                            x_far = DS.Staging(Windex).MyWall.X
                            x_near = x_far
                            x_far = x_far - farDist * WaveLength
                            ' The far point is clamped so it never lies left of the first left
                            ' surface point. The near point is not clamped and can fall outside
                            ' the profile.
                            x_far = Math.Max(x_far, .SurfaceL(0).X)
                            x_near = x_near - nearDist * Hs

                        Else
                            x_far = .SurfaceR(0).X
                            x_near = x_far
                            x_far = x_far + farDist * WaveLength
                            ' On the right side both distances start from the first right surface
                            ' point, and the far point is capped at the stage's right X limit.
                            x_far = Math.Min(x_far, .GetRightXLimit)
                            x_near = x_near + nearDist * Hs
                        End If
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("x", "far", Math.Round(x_far, 3), DS.ProjectInfo.UnitL & " at far distance (2.5 times wave length)")
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("x", "front", Math.Round(x_near, 3), DS.ProjectInfo.UnitL & " at front berm if present (5 times wave length)")

                        Dim EL_G_far As Double = Y_SurfaceGeneral(MyN, x_far, DS, P3)
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("EL", "ground.far", Math.Round(EL_G_far, 3), DS.ProjectInfo.UnitL & " at xfar")
                        Dim h3 As Double = dWater
                        ' h3 is the water depth at the far point. It feeds alpha_2, the Takahashi
                        ' terms and the bottom height.
                        h3 = ELW - EL_G_far
                        Dim Yo_far As Double = Y_SurfaceGeneral(MyN, x_near, DS, P3)
                        ' Yo is the water depth at the near (berm) point. It feeds alpha_1 and
                        ' alpha_3.
                        Dim Yo As Double = ELW - Yo_far
                        If MyXML IsNot Nothing Then MyXML.Add_TwoParameterSubtract("h", "b", "EL", "w", "EL", "ground.far", Math.Round(h3, 3), DS.ProjectInfo.UnitL & " at xfar")


                        '21.07.19
                        If EL_SUR > ELW And ELW > EL_G_far Then
                            Select Case RubbleMoundReductions
                                Case = 1
                                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Modify Goda lamda values for Rubble mount according to Takasashi 1990:")
                                    lamda1 = RoubleMount_Lamda1_Takahashi(Hinc, h3, MyXML)
                                    ' lamda3 takes the initial lamda1 value, read before lamda1 is
                                    ' overwritten on the line above.
                                    lamda3 = Goda_l1
                                    lamda2 = RoubleMount_Lamda2_Takahashi()
                                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_Lamda, "1", lamda1, " ")
                                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_Lamda, "2", lamda2, " set to zero for method")
                                    If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual(GREEK_Lamda, "3", lamda3, " set to initial lamda 1")

                            End Select
                        End If

                        Dim alpha_1 As Double = Goda_a1(Yo, WaveLength, MyXML)
                        Dim alpha_2 As Double = Goda_a2(h3, Hinc, h1, MyXML)
                        Dim alpha_3 As Double = Goda_a3(Yo, h2, WaveLength, MyXML)
                        Dim alpha_2_7 As Double = alpha_2
                        'Cuomo 2012 revisions No. 7 use alpha_i from Takashi b/h1 and b/h2 separately
                        If MyDesignMethod = 7 Then
                            Dim bermWidthTop As Double = Return_BermWidthTop(CurStage, SIDE)
                            Dim ALPHA_i0_of_h1 As Double = Takahashi_alpha_i0(Hinc, dWater)
                            Dim d11 As Double = Takahashi_d11(bermWidthTop, WaveLength, h3, dWater)
                            Dim D1 As Double = Takahashi_d1(d11)
                            Dim D2 As Double = Takahashi_d22(bermWidthTop, WaveLength, h3, dWater)
                            Dim ALPHA_i0_of_h2 As Double = Takahashi_alpha_i0(h3, dWater)
                            Dim alpha_i_of_b As Double = Takahash_alpha_i1(ALPHA_i0_of_h2, D1)
                            ' The berm factor, built from the far depth h3, is scaled by the
                            ' alpha_i0 term built from Hinc and dWater.
                            Dim alpha_i_of_bp As Double = alpha_i_of_b * ALPHA_i0_of_h1
                            alpha_2_7 = Math.Max(alpha_2, alpha_i_of_bp)
                        End If

                        Dim p1_G As Double = Goda_p1(Beta_rad, lamda1, alpha_1, lamda2, alpha_2_7, Hinc, g)
                        ' The bottom pressure is a fixed fraction of p1. For example, alpha_3 0.8
                        ' and p1 50 give p2 40, and the same value is returned as p2_bot.
                        Dim p2_G As Double = alpha_3 * p1_G
                        If MyXML IsNot Nothing Then
                            MyXML.Add_TwoParameterMultiply("p", "o", GREEK_ALPHA, "3", "p", "1", Math.Round(p2_G, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
                        End If
                        ' Note that DesignMethod (the class field) is passed here, not the local
                        ' MyDesignMethod.
                        Dim bottoHeight As Double = Return_ho(DesignMethod, Hinc, h3, H, WaveLength, MyXML, dWater, DS.ProjectInfo)
                        p3_lowWave = SainFlou_p3(g, bottoHeight, Hinc, useSeaward, MyXML, DS.ProjectInfo, "o")
                        p2_bot = p2_G
                        p2_seaward = SailFlou_p2bot_seaward(g, p2_G, Hinc, dWater, WaveLength, useSeaward, MyXML, DS.ProjectInfo, "d")
                        p1_max = p1_G
                        ' The three elevations all hang off the still water line: the top at ELW
                        ' plus nStar, the peak at ELW plus the bottom height, and EL_3 a further
                        ' Hinc below that peak.
                        EL_TOP = ELW + nStar_Goda
                        EL_MAX = ELW + bottoHeight
                        EL_3 = ELW - Hinc + bottoHeight
                        ' With a vertical wall (BETA 0) the cosine factor becomes 0.5 times 2,
                        ' which is 1, so pu_base reduces to lamda3 times alpha_1 times alpha_3
                        ' times g times Hinc.
                        pu_base = 0.5 * (1 + Math.Cos(Beta_rad)) * lamda3 * alpha_1 * alpha_3 * g * Hinc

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

                    Case = 8 'Allsop
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures with Allsop towards wall and SainFlou for seaward:")
                        ' SainFlou first fills every output, including the seaward and low-wave
                        ' values. The Allsop lines below then overwrite only the landward peak,
                        ' top, peak elevation, bottom and uplift.
                        Call SetSainFlouValues(g, CurStage, DS, MyN, Windex, WaveLength, ELW, dWater, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, useSeaward, p2_seaward, P3)
                        Dim slope As Double
                        ' On the left side, or with SIDE 0, the slope is taken from the first two
                        ' left surface points; on the right side it is taken from the last segment
                        ' of the right surface. In both cases only the rise is made absolute.
                        If SIDE <= 0 Then slope = Math.Abs(.surfaceL(1).Y - .surfaceL(0).Y) / (.surfaceL(1).X - .surfaceL(0).X)
                        ' The run of the last right segment ends at GetRightXLimit rather than at
                        ' the stored X of the final point.
                        If SIDE > 0 Then slope = Math.Abs(.surfaceR(.surfaceR.GetUpperBound(0)).Y - .surfaceR(.surfaceR.GetUpperBound(0) - 1).Y) / (.GetRightXLimit - .surfaceR(.surfaceR.GetUpperBound(0) - 1).X)
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("Slope", "surface", Math.Round(slope, 3), " (i.e. Delta EL/Delta X ratio)")
                        Dim Qwh_Money As Double = Qwh_Allsop(slope, g, Hsi, dWater, MyXML)
                        Dim Hinc As Double = Return_Hinc(MyXML, DS.ProjectInfo)
                        Dim nStar_Money As Double = Goda_nStar(Beta_rad, Goda_l1, Hinc, MyXML)
                        ' The Qwh force is spread over an effective height of half nStar plus
                        ' 0.725 times the water depth. For example, Qwh 69, nStar 4 and dWater 2
                        ' give 69 divided by 3.45, which is 20.
                        p1_max = Qwh_Money / (0.5 * nStar_Money + 0.725 * dWater)
                        EL_TOP = ELW + nStar_Money
                        EL_MAX = ELW
                        ' Continuing the example, a peak of 20 gives a bottom pressure of 9, and
                        ' that value is also used as the landward base uplift.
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

                    Case = 10 'Cuomo
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate impact wave pressures with Cuomo 2010 towards wall, no seaward pressures:")
                        ' SainFlou fills the outputs first, so an early exit below still returns
                        ' SainFlou values. pu_base_seaward is never set in this branch, so it
                        ' keeps the caller's value unless the landward switch at the end replaces
                        ' it.
                        Call SetSainFlouValues(g, CurStage, DS, MyN, Windex, WaveLength, ELW, dWater, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, useSeaward, p2_seaward, P3)
                        Dim maxWaterD As Double = 1.3
                        Dim min_WaterD As Double = 0.5
                        ' When UnitSystem is 1, both depth limits are scaled by the same factor,
                        ' so the check compares them in the project's length unit.
                        If DS.ProjectInfo.UnitSystem = 1 Then
                            maxWaterD *= 3.280839895013123
                            min_WaterD *= 3.280839895013123
                        End If

                        ' Both bounds are strict, so a depth of exactly 1.3 or 0.5 also aborts.
                        ' Exit Sub skips the Cuomo values and both final seaward adjustments.
                        If dWater >= maxWaterD Or dWater <= min_WaterD Then
                            If MyXML IsNot Nothing Then
                                MyXML.Add_SimpleEqual("d", "water", Math.Round(dWater, 3), DS.ProjectInfo.UnitL)
                                MyXML.Add_SimpleText("Cuomo method is applicable for water depths between 1.3 and 0.5m depth. Method aborted")
                            End If
                            Exit Sub
                        End If
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleEqual("T", "avg", Math.Round(Tavg, 3), " sec, average wave period")
                        End If
                        ' The bounds are strict here too, so a Tavg of exactly 2 or 3.7 exits
                        ' before any Cuomo pressure is set.
                        If Tavg <= 2 Or Tavg >= 3.7 Then
                            If MyXML IsNot Nothing Then
                                MyXML.Add_SimpleText("Cuomo method is applicable for average wave periods between 2 and 3.7 seconds. Method aborted")
                            End If
                            Exit Sub
                        End If
                        Dim Himpact As Double = L / (2 * Math.PI) * Math.Atan(Hmo / (0.14 * L))
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleEqual("H", "mo", Math.Round(Himpact, 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_OneParameterMergeTwoParameterFraction("h", "b", "L", "wave", "/(2" & GREEK_PI & ") + ATAN", "H", "mo", "0.14 L", "wave", Math.Round(Himpact, 3), DS.ProjectInfo.UnitL)
                        End If
                        Dim Qwh_Cuomo As Double = Qwh_Cuomo_2010(g, Himpact, dWater, Hmo, L, Cr, MyXML)
                        ' The lever arm equals 0.78 Hmo plus 0.34 dWater. For example, dWater 1
                        ' and Hmo 0.5 give 1 times (0.39 plus 0.34), which is 0.73.
                        Dim armLength As Double = dWater * (0.78 * Hmo / dWater + 0.34)
                        ' F_Total is a height (1.5 Hmo) rather than a force. It becomes the wave
                        ' top offset above ELW.
                        Dim F_Total As Double = 1.5 * Hmo
                        Dim M_Total As Double = armLength * Qwh_Cuomo
                        p2_bot = Hmo * g
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleEqual("L", "arm", "d.water (0.78 Hmo / d.water + 0.34)= " & Math.Round(armLength, 3), DS.ProjectInfo.UnitL & " force location arm")
                            MyXML.Add_TwoParameterMultiply("n", "*", "1.5", "", "H", "mo", Math.Round(F_Total, 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_TwoParameterMultiply("M", "total", "L", "arm", "Q", "wh", Math.Round(M_Total, 3), DS.ProjectInfo.UnitM)
                            MyXML.Add_TwoParameterMultiply("p", "2.bot", "H", "mo", "g", "water", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " bottom pressure")
                        End If
                        ' The loader receives the arm, Hmo, the total load and the moment, plus
                        ' the pressure height dWater plus 0.2 Hmo. p1_max is then reported as the
                        ' peak found by that trapezoid fit.
                        Call TrapezoidalLoadCalc.loadReturn(armLength, Hmo, Qwh_Cuomo, M_Total, dWater + 0.2 * Hmo, F_Total, p1_max)
                        EL_TOP = ELW + F_Total
                        EL_MAX = ELW + 0.2 * Hmo
                        pu_base = p2_bot
                        If MyXML IsNot Nothing Then
                            MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0.2 H", "mo", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_SimpleEqual("p", "1.max", Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " from integrating trapezoidal pressures to give Qwh total load and force location")
                            MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                        End If

                    Case = 11 'ASCE 7-16
                        ' The top sits 1.2 water depths above still water, and the peak pressure
                        ' is placed at ELW itself.
                        EL_TOP = ELW + 1.2 * dWater
                        EL_MAX = ELW
                        Dim CP As Double = ReturnCP_ASCE7()
                        ' For example, with dWater 2, g 10 and CP 1.8, p1_max is 3 times 20, which
                        ' is 60, and p2_bot is 1.2 times 20, which is 24.
                        p1_max = (1.2 + CP) * dWater * g
                        p2_bot = 1.2 * dWater * g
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

                    Case = 12 'ASCE 7-22
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-22 Addendum 2 approach:")
                        End If
                        Dim Hinc As Double = Return_Hinc(MyXML, DS.ProjectInfo)
                        EL_TOP = ELW + Hinc
                        EL_MAX = ELW
                        Dim CP As Double = ReturnCP_ASCE7()
                        Dim curlL As Double = L
                        ' The ASCE 7-22 wave length replaces L when L is zero, which would divide
                        ' by zero in the formula below, or when a wave length method is selected.
                        If curlL = 0 Or WaveLengthMethod > 0 Then
                            curlL = WaveLength_ASCE7_22(DS.ProjectInfo, dWater, Tp)
                        End If
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleEqual("H", "mo", 0, " user must specify water elevations in program")
                        End If
                        Dim alpha As Double = 0.0
                        If isASCEbreakingWave Then
                            'Formula for moving debris loads from the ASCE 7-22 Standard:
                            'Minimum load to account for proximity to breaking wave, per the nonexclusive example in the ASCE 7-22 Standard (see 5.4.3, item #3)
                            alpha = 0.8
                            If MyXML IsNot Nothing Then
                                MyXML.Add_SimpleEqual(GREEK_ALPHA, "*", "0.8", " for breaking waves") ' Item #3 on page 37 of ASCE 7-22 Standard
                            End If
                        Else
                            If MyXML IsNot Nothing Then
                                MyXML.Add_SimpleEqual(GREEK_ALPHA, "*", "0", " for nonbreaking waves") ' Item #2 on page 37 of ASCE 7-22 Standard
                            End If
                        End If
                        ' The argument is 4 pi dWater over the wave length. For example, dWater 2
                        ' and a wave length of 50 give 0.503 and sinh 0.524. The ratio 0.959
                        ' squared and halved adds 0.46, so p1 is 1.06 Hs g with alpha 0, or 1.86
                        ' Hs g for a breaking wave.
                        p1_max = (0.6 + 0.5 * ((2 * Math.PI * 2 * dWater / curlL) / (sinh(2 * Math.PI * 2 * dWater / curlL))) ^ 2 + alpha) * Hs * g   'UPDATED 29 APR 2024 with hd
                        ' The bottom pressure decays by cosh of half the p1 argument. In the
                        ' example above that is cosh 0.251, which is 1.032, so p2 is about 97
                        ' percent of p1.
                        p2_bot = p1_max / Math.Cosh(2 * Math.PI * dWater / curlL)
                        pu_base = p2_bot
                        If MyXML IsNot Nothing Then
                            MyXML.Add_SimpleText("Calculate wave pressures ASCE 7-22 Addendum 2:")
                            MyXML.Add_TwoParameterAdd("EL", "wave.top", "EL", "water", "n", "*", Math.Round(EL_TOP, 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_TwoParameterAdd("EL", "wave.p.max", "EL", "water", "0.2 H", "mo", Math.Round(EL_MAX, 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_SimpleEqual("C", "p", Math.Round(CP, 3), " According to ASCE 7-16 Risk category")
                            MyXML.Add_SimpleEqual("L", "wave", Math.Round(curlL, 3), DS.ProjectInfo.UnitL)
                            MyXML.Add_SimpleEqual("p", "1.max", "(0.6 + 0.5 ((4 " & GREEK_PI & "  d.water/Lwave) / (sinh(4 " & GREEK_PI & " d.water/Lwave)))^2 + a*) Hs  gwater =" & Math.Round(p1_max, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " EQ. 5.4-9")
                            MyXML.Add_FractionOneByTwo("p", "2.bot", "p", "1.max", "", "cosh(2 " & GREEK_PI & " d", "water", "", "/Lwave)", "", "", Math.Round(p2_bot, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " EQ. 5.4-11")
                            MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                        End If

                    Case Else
                        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Calculate wave pressures with SainFlou approach:")
                        Call SetSainFlouValues(g, CurStage, DS, MyN, Windex, WaveLength, ELW, dWater, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, useSeaward, p2_seaward, P3)
                        ' In the SainFlou branch the landward and seaward base uplifts are the two
                        ' bottom pressures that SetSainFlouValues produced.
                        pu_base = p2_bot
                        pu_base_seaward = p2_seaward
                        If MyXML IsNot Nothing Then
                            MyXML.Add_TwoParameterMultiply("p", "u.base", " ", "", "p", "2.bot", Math.Round(pu_base, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure")
                            MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot.seaward", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure seaward")
                        End If

                End Select

                ' This runs after every branch that did not exit early. It replaces the seaward
                ' uplift with the landward bottom pressure before the user factor is applied
                ' below.
                If LowWaveBaseUplift_UseLandwardValue Then
                    pu_base_seaward = p2_bot
                    If MyXML IsNot Nothing Then
                        MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", " ", "", "p", "2.bot", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " use landward value per user selection")
                    End If
                End If

                If UseLowWaveAdjustment Then
                    ' The factor applies to whichever value is present at this point, including
                    ' one taken from p2_bot above. For example, p2_bot 10 with lowWaveAdjust 0.5
                    ' gives 5.
                    pu_base_seaward = pu_base_seaward * lowWaveAdjust
                    If MyXML IsNot Nothing Then MyXML.Add_TwoParameterMultiply("p", "u.base.seaward", Math.Round(lowWaveAdjust, 3), "", "p", "u.base.seaward", Math.Round(pu_base_seaward, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS & " base pressure for seaward adjusted times user factor.")
                End If

            End With
        End Sub

    End Class
End Module
