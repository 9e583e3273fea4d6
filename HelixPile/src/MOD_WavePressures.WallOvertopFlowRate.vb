Partial Module MOD_WavePressures

    Partial Public Class WaveAnalysisSettings

        ''' <summary>
        ''' 6-2-2-2 Overtopping According to EuroTop TOW Manual, 2nd edition 2018
        ''' </summary>
        ''' <param name="MyN">Stage</param>
        ''' <param name="DS">Design Section Object</param>
        ''' <param name="Wres">wall result object of the current wall interaction (wall loops alaways include wall over wall interaction)</param>
        ''' <param name="EL_SUR">Elevation surface</param>
        ''' <param name="ELW">Elevation Water</param>
        ''' <param name="MyXML">XML Result object</param>
        ''' <param name="MySIDE">Left == 0. Right = 1</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OvertopFlowRate(ByRef MyN As Integer, ByRef DS As DesignSection,
                                      ByRef Wres As WallResults,
                                          ByRef ELW As Double, ByRef EL_SUR As Double, ByRef MyXML As MyXML_Result,
                                          ByRef MySIDE As Integer, ByRef EQ_USED As Integer,
                                          ByRef P3 As Project3D_Deep) As Double


            ' EQ_USED is reset first, so a caller still sees 0 when the function leaves early with
            ' -1 or -2.
            EQ_USED = 0

            ' A negative result is a status, not a flow rate: -1 means no EuroTop equation is
            ' selected. Nothing is written to the report in that case.
            If EuroTopEquation <= 0 Then Return -1
            With MyXML

                .Add_SimpleText("Calculate water overtopping flow rates:")

                ' The stage is taken by index MyN from DS.Stages, and it supplies the surface used
                ' for the wall base and berm elevations.
                Dim STA As Stage = DS.Stages(MyN)

                '55 9-5-7-4 Wave overtopping
                'Eq. 55 requires the determination of the height of a berm to the 
                'water level in front of the berm (d f in Figure 55). 
                'This berm height is relative to the water level and not to the terrain behind the berm.

                Dim EL_WALL As Double = Y_SurfaceNoWalls(Wres.DXmax, STA)

                'set equation used to flow over the wall
                Dim WALL_HEIGHT As Double = Wres.RES.Top
                ' Both depths are positive when the water is above the wall base or the ground.
                ' Example: water 3.0 and surface 1.2 give d.f = 1.8.
                Dim h_d As Double = ELW - EL_WALL
                Dim h_f As Double = ELW - EL_SUR
                .Add_SimpleEqual("d", "water", Math.Round(h_d, 3), DS.ProjectInfo.UnitL & " water depth to wall base")
                .Add_SimpleEqual("d", "f", Math.Round(h_f, 3), DS.ProjectInfo.UnitL & " water depth to ground surface")

                Call RAD(BETA)
                Dim MyB_Top As Double
                Dim MyB_Base As Double
                Dim B_BEFORE As Double

                Call Return_BermHeightAndBaseWidth(STA, MySIDE, MyB_Top, MyB_Base, B_BEFORE, DS.ProjectInfo, MyN, Wres.RES.x)

                .Add_SimpleEqual("B", "b.base", Math.Round(MyB_Top, 3), DS.ProjectInfo.UnitL & " berm width at base")
                .Add_SimpleEqual("B", "b.top", Math.Round(B_BEFORE, 3), DS.ProjectInfo.UnitL & " top berm width")
                .Add_SimpleEqual("h", "b", Math.Round(B_BEFORE, 3), DS.ProjectInfo.UnitL & " berm height")


                'Institute berm width as average of Tor top and bottom:
                Dim B_MED As Double = 0.5 * (B_BEFORE + MyB_Top)
                .Add_FractionTwoByOne("B", "eq", "B", "b.base", "", "B", "b.top", "", "2", "", "", Math.Round(B_MED, 3), DS.ProjectInfo.UnitL & " average berm widht")

                Dim SURF As Double = ELW - Y_SurfaceNoWalls(MyB_Base, STA)

                Dim WL As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)
                ' Example: Hmo = 1.5 and a wave length of 30 give s = 0.05. A zero wave length
                ' gives infinity, not an exception.
                Dim s_water As Double = (Hmo) / WL

                .Add_SimpleEqual("H", "mo", Math.Round(Hmo, 3), DS.ProjectInfo.UnitL)
                .Add_FractionSimple("s", "mo", "", "H", "mo", "", "", "L", "wave", "", "", Math.Round(s_water, 3), " wave steepness")

                'Initial freeboard calculation following Eq. 6-49
                'Following Eq 6-55
                'assume equation 53
                'if hf/h1 < 0.5 use Equation 6-56 for case 2 first
                'if hf/h1 > 0.5 use equation as stated for freeboard and 
                Dim EQUAT As Integer = EuroTopEquation
                ' Freeboard is the wall crest minus the water level, and it is negative when water
                ' is above the crest. Example: crest 5.0, water 3.0 gives Rc = 2.0.
                Dim Rf As Double = Wres.RES.Top - ELW
                .Add_TwoParameterSubtract("R", "c", "EL", "wall.top", "EL", "water", Math.Round(Rf, 3), DS.ProjectInfo.UnitL)

                ' This starts True. Case 1 has no statements, so that setting keeps foreshore
                ' action on without checking the angle.
                Dim fore_shore_action As Boolean = True
                'Apply foreshore action
                Select Case InfluenceOfForeshore
                    Case 0
                        Dim single_Surface_b_j As Double
                        Dim single_surface As Boolean
                        ' A side of 0 or below (left) passes True to SingleStageSurfaceAlpha. Any
                        ' other side passes False.
                        If MySIDE <= 0 Then
                            single_surface = SingleStageSurfaceAlpha(single_Surface_b_j, STA, True)
                        Else
                            single_surface = SingleStageSurfaceAlpha(single_Surface_b_j, STA, False)
                        End If

                        If single_surface Then
                            .Add_SimpleEqual(GREEK_ALPHA, "surface", Math.Round(DEG(single_Surface_b_j), 2), "deg single surface angle")

                            ' The angle is in radians, because DEG converts it for the report.
                            ' Rounding to 2 decimals treats any angle below about 0.005 rad (0.29
                            ' deg) as flat, and foreshore action is then skipped.
                            If Math.Round(single_Surface_b_j, 2) = 0.00 Then
                                fore_shore_action = False
                                .Add_SimpleText("Surface angle is close to zero, foreshore action ignored.")
                            Else
                                .Add_SimpleEqual(GREEK_ALPHA, "surface", Math.Round(DEG(single_Surface_b_j), 2), "deg approximate surface angle")

                                ' A tangent of 0.1 is a slope of 1:10. For example, 5 deg (tan
                                ' 0.087) passes, while 6 deg (tan 0.105) returns -2. That return
                                ' comes before EQ_USED is set, so the caller sees 0.
                                If Math.Abs(Math.Tan(single_Surface_b_j)) <= 0.1 Then
                                    .Add_SimpleText("Tangent of surface angle is smaller equal to 0.1, foreshore action included.")
                                    fore_shore_action = True
                                Else
                                    .Add_SimpleText("Tangent of surface angle is greater than 0.1, foreshore cannot be made based on current methods.")
                                    Return -2
                                End If
                            End If
                        Else
                            .Add_SimpleEqual(GREEK_ALPHA, "surface", Math.Round(DEG(single_Surface_b_j), 2), "deg approximate surface angle for irregular berm")
                            .Add_SimpleText("Freshore action included in overtopping calculations.")
                            fore_shore_action = True
                        End If
                    Case 1
                    Case 2
                        fore_shore_action = False
                        .Add_SimpleText("Freshore action ignored by user selection.")
                End Select

                ' Only the value 1 starts the automatic choice of equation. Any other positive
                ' EuroTopEquation is used directly as EQUAT, and the foreshore checks above only
                ' add report text.
                If EuroTopEquation = 1 Then


                    EQUAT = 2
                    .Add_SimpleText("Overtopping calculations performed according to EuroTop equations, initially as EQ. 6-49:")

                    ' Example: Rc = 2.0 and Hmo = 1.5 give rat = 1.333, which is below the 1.35
                    ' limit used in both branches. Hmo = 0 gives infinity or NaN, not an
                    ' exception.
                    Dim rat As Double = Rf / Hmo
                    .Add_FractionSimple("rat", "2", "R", "c", "H", "mo", Math.Round(rat, 3), " ")

                    Dim v_2 As Double

                    If fore_shore_action Then
                        'Will be only here if the berm and or surface is nearly horizonatl
                        'the not nearly horizontal is handled above where the program stops.

                        'Apply foreshare correction in the case of a near horizontal berm.
                        .Add_SimpleText("For foreshore action:")
                        ' SURF is the water depth above the ground at the berm base, so rat_1
                        ' compares the depth at the surface with the depth at the berm base.
                        Dim rat_1 As Double = h_f / SURF
                        .Add_FractionSimple("rat", "1", "d", "f", "H", "mo", Math.Round(rat_1, 3), " ")

                        ' rat_1 above 0.6 goes to the vertical-wall branch with the 0.23 limit.
                        ' Otherwise the composite branch with the 0.65 limit is used.
                        If rat_1 > 0.6 Then

                            .Add_SimpleText("rat.1 is greater than 0.6 treat case as vertical wall:")
                            ' Example: SURF = 2, Hmo = 1.5, L = 12 gives v_2 = 4 / 18 = 0.222.
                            ' That is below 0.23, so the choice is Eq. 6-51 or 6-52, decided by
                            ' rat.
                            v_2 = SURF ^ 2 / (Hmo * L)
                            .Add_FractionOneByTwo("v", "2", "h", "s.water", "2", "H", "mo", "", "L", "", "", Math.Round(v_2, 3), " ")
                            'Fig. 50 to assume the new overtopping flow rate for foreshore condition
                            If v_2 < 0.23 Then
                                If rat < 1.35 Then
                                    EQUAT = 4
                                    .Add_SimpleText("v2 smaller than 0.23 and rat.2 is smaller than 1.35, low freeboard use Eq. 6-51.")

                                Else
                                    EQUAT = 5
                                    .Add_SimpleText("v2 smaller than 0.23 and rat.2= 1.35 or greater, low freeboard use Eq. 6-52.")
                                End If
                            Else
                                EQUAT = 3
                                .Add_SimpleText("v2= 0.23 or greater, no possible breaking use Eq. 6-50.")
                            End If
                        Else
                            .Add_SimpleText("rat.1 is greater than 0.6 treat as composite wall (shape)")

                            'This is where we have a rat1 value of less or equal to 0.6
                            'Exceedance and limit state Page 247, TOW Version A
                            'Relative to figure 53 the water height is now viewed as h and the surface of the shore s as the base (for wind waves). Thus, if the relative
                            'depth (rat 1) of the water in front with respect to the height of seaward surface ranges from 0 to 0.6 (causing various extents of reshaping
                            'and wave breaking intensity) adapters follow below to refine the calculated reference wave height H mo or peak wave
                            'period T p for closed vertical barriers (figure 50).

                            v_2 = SURF * h_f / (Hmo * L)
                            .Add_FractionTwoByTwo("v", "2", "h", "s.water", "", "d", "f", "", "H", "mo", "", "L", "", "", Math.Round(v_2, 3), " ")

                            ' Here v_2 uses both depths. Example: SURF = 2, h_f = 1.8, Hmo = 1.5,
                            ' L = 4 gives 3.6 / 6 = 0.6, which is below 0.65, so Eq. 6-53 or 6-54 is used, decided by rat.
                            If v_2 >= 0.65 Then
                                EQUAT = 3
                                .Add_SimpleText("v2= 0.65 or greater, use Eq. 6-50.")

                            Else
                                If rat < 1.35 Then
                                    EQUAT = 6
                                    .Add_SimpleText("v2 smaller than 0.65 and rat.2 is smaller than 1.35, low freeboard use Eq. 6-53.")
                                Else
                                    EQUAT = 7
                                    .Add_SimpleText("v2 smaller than 0.65 and rat.2= 1.35 or greater, low freeboard use Eq. 6-54.")
                                End If
                            End If
                        End If

                    End If
                End If

                ' This records the equation that was actually chosen, after any automatic
                ' selection has replaced the user setting.
                EQ_USED = EQUAT

                ' The method text is added only when OverTopMethodString returns something for
                ' this equation number.
                Dim MSG As String = OverTopMethodString(EQUAT)
                If MSG <> "" Then .Add_SimpleText(MSG)

                ' EQUAT 2 to 7 map to EuroTop Eq. 6-49 to 6-54. Any other value matches no case,
                ' and the function returns the Double default of 0.
                Select Case EQUAT
                    Case 2
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_49(Hmo, Rf, DS.ProjectInfo, MyXML)

                    Case 3
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_50(Hmo, Rf, DS.ProjectInfo, MyXML)

                    Case 4
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_51(Hmo, Rf, SURF, s_water, DS.ProjectInfo, MyXML)

                    Case 5
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_52(Hmo, Rf, SURF, s_water, DS.ProjectInfo, MyXML)

                    Case 6
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_53(Hmo, Rf, s_water, h_f, SURF, DS.ProjectInfo, MyXML)

                    Case 7
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_54(Hmo, Rf, s_water, h_f, SURF, DS.ProjectInfo, MyXML)

                End Select

            End With

        End Function

        ''' <summary>
        ''' This overload takes the stage from DS.Staging(Windex) and uses the stage's active wall
        ''' top and bottom instead of a WallResults object. The equation choice and return codes are
        ''' the same as in the other overload.
        ''' </summary>
        Public Function OvertopFlowRate(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer,
                                          ByRef ELW As Double, ByRef EL_SUR As Double, ByRef MyXML As MyXML_Result,
                                          ByRef MySIDE As Integer, ByRef EQ_USED As Integer,
                                          ByRef P3 As Project3D_Deep) As Double


            ' EQ_USED is reset first, so a caller still sees 0 after an early -1 or -2.
            EQ_USED = 0

            If EuroTopEquation <= 0 Then Return -1
            With MyXML

                .Add_SimpleText("Calculate water overtopping flow rates:")

                Dim STA As Stage = DS.Staging(Windex).S(MyN)

                '55 9-5-7-4 Wave overtopping
                'Eq. 55 requires the determination of the height of a berm to the 
                'water level in front of the berm (d f in Figure 55). 
                'This berm height is relative to the water level and not to the terrain behind the berm.

                Dim EL_WALL As Double = STA.WallBottomActive
                ' Without an RT wall, the wall base is the ground surface, so d.water equals d.f.
                If Not DS.Staging(Windex).MyWall.UseRT_Wall Then EL_WALL = EL_SUR

                'set equation used to flow over the wall
                Dim WALL_HEIGHT As Double = STA.WallTopActive
                Dim h_d As Double = ELW - EL_WALL
                Dim h_f As Double = ELW - EL_SUR
                .Add_SimpleEqual("d", "water", Math.Round(h_d, 3), DS.ProjectInfo.UnitL & " water depth to wall base")
                .Add_SimpleEqual("d", "f", Math.Round(h_f, 3), DS.ProjectInfo.UnitL & " water depth to ground surface")

                Call RAD(BETA)
                Dim MyB_Top As Double
                Dim MyB_Base As Double
                Dim B_BEFORE As Double

                Call Return_BermHeightAndBaseWidth(STA, MySIDE, MyB_Top, MyB_Base, B_BEFORE, DS.ProjectInfo)

                .Add_SimpleEqual("B", "b.base", Math.Round(MyB_Top, 3), DS.ProjectInfo.UnitL & " berm width at base")
                .Add_SimpleEqual("B", "b.top", Math.Round(B_BEFORE, 3), DS.ProjectInfo.UnitL & " top berm width")
                .Add_SimpleEqual("h", "b", Math.Round(B_BEFORE, 3), DS.ProjectInfo.UnitL & " berm height")


                'Institute berm width as average of Tor top and bottom:
                Dim B_MED As Double = 0.5 * (B_BEFORE + MyB_Top)
                .Add_FractionTwoByOne("B", "eq", "B", "b.base", "", "B", "b.top", "", "2", "", "", Math.Round(B_MED, 3), DS.ProjectInfo.UnitL & " average berm widht")

                ' The depth at the berm base uses the general surface for this stage and the 3D
                ' project, unlike the other overload.
                Dim SURF As Double = ELW - Y_SurfaceGeneral(MyN, MyB_Base, DS, P3)

                Dim WL As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo, MyXML)
                Dim s_water As Double = (Hmo) / WL

                .Add_SimpleEqual("H", "mo", Math.Round(Hmo, 3), DS.ProjectInfo.UnitL)
                .Add_FractionSimple("s", "mo", "", "H", "mo", "", "", "L", "wave", "", "", Math.Round(s_water, 3), " wave steepness")

                'Initial freeboard calculation following Eq. 6-49
                'Following Eq 6-55
                'assume equation 53
                'if hf/h1 < 0.5 use Equation 6-56 for case 2 first
                'if hf/h1 > 0.5 use equation as stated for freeboard and 
                Dim EQUAT As Integer = EuroTopEquation
                ' Freeboard is measured from the stage's active wall top. Example: top 5.0, water
                ' 3.0 gives Rc = 2.0.
                Dim Rf As Double = STA.WallTopActive - ELW
                .Add_TwoParameterSubtract("R", "c", "EL", "wall.top", "EL", "water", Math.Round(Rf, 3), DS.ProjectInfo.UnitL)


                Dim fore_shore_action As Boolean = True
                'Apply foreshore action
                Select Case InfluenceOfForeshore
                    Case 0
                        Dim single_Surface_b_j As Double
                        Dim single_surface As Boolean
                        If MySIDE <= 0 Then
                            single_surface = SingleStageSurfaceAlpha(single_Surface_b_j, STA, True)
                        Else
                            single_surface = SingleStageSurfaceAlpha(single_Surface_b_j, STA, False)
                        End If

                        If single_surface Then
                            .Add_SimpleEqual(GREEK_ALPHA, "surface", Math.Round(DEG(single_Surface_b_j), 2), "deg single surface angle")

                            ' Angles below about 0.005 rad round to 0, and foreshore action is
                            ' then skipped.
                            If Math.Round(single_Surface_b_j, 2) = 0.00 Then
                                fore_shore_action = False
                                .Add_SimpleText("Surface angle is close to zero, foreshore action ignored.")

                            Else
                                .Add_SimpleEqual(GREEK_ALPHA, "surface", Math.Round(DEG(single_Surface_b_j), 2), "deg approximate surface angle")

                                ' The limit is a 1:10 slope. Steeper surfaces return -2 before
                                ' EQ_USED is set.
                                If Math.Abs(Math.Tan(single_Surface_b_j)) <= 0.1 Then
                                    .Add_SimpleText("Tangent of surface angle is smaller equal to 0.1, foreshore action included.")
                                    fore_shore_action = True
                                Else
                                    .Add_SimpleText("Tangent of surface angle is greater than 0.1, foreshore cannot be made based on current methods.")
                                    Return -2
                                End If
                            End If
                        Else
                            .Add_SimpleEqual(GREEK_ALPHA, "surface", Math.Round(DEG(single_Surface_b_j), 2), "deg approximate surface angle for irregular berm")
                            .Add_SimpleText("Freshore action included in overtopping calculations.")
                            fore_shore_action = True
                        End If
                    Case 1
                    Case 2
                        fore_shore_action = False
                        .Add_SimpleText("Freshore action ignored by user selection.")
                End Select


                ' Only the value 1 starts the automatic choice. Other positive values are used as
                ' given.
                If EuroTopEquation = 1 Then


                    EQUAT = 2
                    .Add_SimpleText("Overtopping calculations performed according to EuroTop equations, initially as EQ. 6-49:")

                    Dim rat As Double = Rf / Hmo
                    .Add_FractionSimple("rat", "2", "R", "c", "H", "mo", Math.Round(rat, 3), " ")

                    Dim v_2 As Double

                    If fore_shore_action Then
                        'Will be only here if the berm and or surface is nearly horizonatl
                        'the not nearly horizontal is handled above where the program stops.

                        'Apply foreshare correction in the case of a near horizontal berm.
                        .Add_SimpleText("For foreshore action:")
                        Dim rat_1 As Double = h_f / SURF
                        .Add_FractionSimple("rat", "1", "d", "f", "H", "mo", Math.Round(rat_1, 3), " ")

                        ' 0.6 separates the vertical-wall branch (0.23 limit) from the composite
                        ' branch (0.65 limit).
                        If rat_1 > 0.6 Then

                            .Add_SimpleText("rat.1 is greater than 0.6 treat case as vertical wall:")
                            v_2 = SURF ^ 2 / (Hmo * L)
                            .Add_FractionOneByTwo("v", "2", "h", "s.water", "2", "H", "mo", "", "L", "", "", Math.Round(v_2, 3), " ")
                            'Fig. 50 to assume the new overtopping flow rate for foreshore condition
                            If v_2 < 0.23 Then
                                If rat < 1.35 Then
                                    EQUAT = 4
                                    .Add_SimpleText("v2 smaller than 0.23 and rat.2 is smaller than 1.35, low freeboard use Eq. 6-51.")

                                Else
                                    EQUAT = 5
                                    .Add_SimpleText("v2 smaller than 0.23 and rat.2= 1.35 or greater, low freeboard use Eq. 6-52.")
                                End If
                            Else
                                EQUAT = 3
                                .Add_SimpleText("v2= 0.23 or greater, no possible breaking use Eq. 6-50.")
                            End If
                        Else

                            .Add_SimpleText("rat.1 is greater than 0.6 treat as composite wall (shape)")

                            'This is where we have a rat1 value of less or equal to 0.6
                            'Exceedance and limit state Page 247, TOW Version A
                            'Relative to figure 53 the water height is now viewed as h and the surface of the shore s as the base (for wind waves). Thus, if the relative
                            'depth (rat 1) of the water in front with respect to the height of seaward surface ranges from 0 to 0.6 (causing various extents of reshaping
                            'and wave breaking intensity) adapters follow below to refine the calculated reference wave height H mo or peak wave
                            'period T p for closed vertical barriers (figure 50).

                            v_2 = SURF * h_f / (Hmo * L)
                            .Add_FractionTwoByTwo("v", "2", "h", "s.water", "", "d", "f", "", "H", "mo", "", "L", "", "", Math.Round(v_2, 3), " ")

                            If v_2 >= 0.65 Then
                                EQUAT = 3
                                .Add_SimpleText("v2= 0.65 or greater, use Eq. 6-50.")

                            Else
                                If rat < 1.35 Then
                                    EQUAT = 6
                                    .Add_SimpleText("v2 smaller than 0.65 and rat.2 is smaller than 1.35, low freeboard use Eq. 6-53.")
                                Else
                                    EQUAT = 7
                                    .Add_SimpleText("v2 smaller than 0.65 and rat.2= 1.35 or greater, low freeboard use Eq. 6-54.")
                                End If
                            End If
                        End If

                    End If
                End If

                EQ_USED = EQUAT

                Dim MSG As String = OverTopMethodString(EQUAT)
                If MSG <> "" Then .Add_SimpleText(MSG)

                ' Values outside 2 to 7 leave the return value at 0.
                Select Case EQUAT
                    Case 2
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_49(Hmo, Rf, DS.ProjectInfo, MyXML)

                    Case 3
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_50(Hmo, Rf, DS.ProjectInfo, MyXML)

                    Case 4
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_51(Hmo, Rf, SURF, s_water, DS.ProjectInfo, MyXML)

                    Case 5
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_52(Hmo, Rf, SURF, s_water, DS.ProjectInfo, MyXML)

                    Case 6
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_53(Hmo, Rf, s_water, h_f, SURF, DS.ProjectInfo, MyXML)

                    Case 7
                        'Water overtopping calculation
                        OvertopFlowRate = q_EQ_6_54(Hmo, Rf, s_water, h_f, SURF, DS.ProjectInfo, MyXML)

                End Select

            End With

        End Function

        ''' <summary>
        ''' This writes a left-side pressure profile for stage MyN. The profile is 0 at EL_TOP, pMax
        ''' at EL_MAX and pBase at ELBOT, with the upper and lower segments handled separately.
        ''' </summary>
        Public Sub ApplyWavePressuresLeft(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef pMax As Double, ByRef pBase As Double)

            For i As Integer = 0 To MyW.GetNd
                ' A node exactly at EL_TOP is skipped, and a node exactly at ELBOT is included.
                ' Nodes outside that range keep whatever uWaveL already holds.
                If MyW.RES.EL(i) < EL_TOP And MyW.RES.EL(i) >= ELBOT Then
                    ' A node exactly at EL_MAX uses the upper segment between (EL_MAX, pMax) and
                    ' (EL_TOP, 0).
                    If MyW.RES.EL(i) >= EL_MAX Then
                        MyW.uWaveL(i, MyN) = Find_VALinBetweenX(MyW.RES.EL(i), EL_MAX, pMax, EL_TOP, 0)
                    Else
                        MyW.uWaveL(i, MyN) = Find_VALinBetweenX(MyW.RES.EL(i), ELBOT, pBase, EL_MAX, pMax)

                    End If
                End If
            Next
        End Sub
    End Class

End Module
