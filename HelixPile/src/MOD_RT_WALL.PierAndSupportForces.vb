' Sums the forces and moments that soil, water, surface loads and supports exert on one
' retaining-wall pier, taken about a caller-supplied point (Xc, Yc), and splits each sum into
' driving and resisting parts. Calc_RT_Wall_M_F_OverPier integrates the stress arrays stored on
' each region of R.RL over its boundary segments for stage MyN. Calc_RT_Wall_M_F_OverSupports
' turns the forces of the supports attached to wall Windex into components and lever-arm moments,
' scaled by SPACING over each support's own spacing. DR_Side picks which face counts as driving in
' both routines. Neither keeps module state, and each writes its results only through its ByRef
' arguments once its loop ends.
Partial Friend Module MOD_RT_WALL
    ''' <summary>
    ''' Walks every boundary segment of every region of R.RL and integrates the segment-end stresses
    ''' by the trapezoid rule: stress average times horizontal length DL for vertical components,
    ''' times vertical height DY for horizontal ones. Each increment is added to a resisting or a
    ''' driving total, and to a soil, water or load sub-total, with moment arm (Xc - x) for vertical
    ''' forces and (y - Yc) for horizontal ones. Regions flagged IsAtBot or IsKey for stage MyN take
    ''' a separate path that adds only water uplift and water thrust. Every output is assigned at
    ''' the end, after both loops finish.
    ''' </summary>
    Public Sub Calc_RT_Wall_M_F_OverPier(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef DR_Side As Integer, ByRef Mdr As Double,
                                              ByRef Mres As Double, ByRef FXdr As Double, ByRef FXres As Double, ByRef Nres As Double, ByRef Xres As Double, ByRef Xc As Double, ByRef Yc As Double,
                                              ByRef MyW As WallInstance, ByRef Nres_Soil As Double, ByRef Nres_Water As Double, ByRef Nres_Loads As Double, ByRef Ndr_Loads As Double,
                                               ByRef Mres_SoilY As Double, ByRef Mres_WaterY As Double, ByRef Mres_LoadsY As Double, ByRef Mdrive_loadsY As Double,
                                               ByRef Mres_SoilX As Double, ByRef Mres_WaterX As Double, ByRef Mres_LoadsX As Double, ByRef Mdrive_loadsX As Double,
                                               ByRef Mdr_WaterX As Double, ByRef FXres_SoilX As Double, ByRef FXdrive_SoilX As Double, ByRef FXres_Water As Double, ByRef FXdrive_Water As Double,
                                                   ByRef FXres_Loads As Double, ByRef FXdrive_Loads As Double, ByRef FYwater_UP As Double, ByRef FY_soilXY As Double, ByRef Mres_SoilXY As Double,
                                           ByRef Mdr_SoilX As Double, ByRef Mdr_WaterY As Double)

        Dim i As Integer
        ' Running totals. Names without _dr hold resisting quantities and names with _dr hold
        ' driving ones. NFx/NFy are forces and MFy/MFy_dr collect moments from both horizontal and
        ' vertical contributions.
        Dim NFx As Double, NFx_dr As Double, NFy As Double, NFy_dr As Double
        Dim MFy As Double, MFy_dr As Double
        Dim ALFA As Double, DELTA As Double, BETA As Double
        Dim DX As Double, DY As Double, CEN_X As Double, L_ As Integer
        Dim ND_X As Double, ND_CEN_Y As Double
        Dim NDx As Double, NDy As Double
        Dim DL As Double

        Dim Nupper As Integer

        ' Per-component sub-totals, copied one-to-one into the matching ByRef outputs at the end.
        Dim Nres_Soil_LOC As Double, Nres_Water_LOC As Double, Nres_Loads_LOC As Double, Ndr_Loads_LOC As Double
        Dim Mres_SoilY_LOC As Double, Mres_WaterY_LOC As Double, Mres_LoadsY_LOC As Double, Mdrive_loadsY_LOC As Double
        Dim Mres_SoilX_LOC As Double, Mres_WaterX_LOC As Double, Mres_LoadsX_LOC As Double, Mdrive_loadsX_LOC As Double
        Dim Mdr_WaterX_LOC As Double, Mdr_WaterY_LOC As Double, Mdr_SoilX_LOC As Double
        Dim FXres_SoilX_LOC As Double, FXdrive_SoilX_LOC As Double, FXres_Water_LOC As Double, FXdrive_Water_LOC As Double
        Dim FXres_Loads_LOC As Double, FXdrive_Loads_LOC As Double
        Dim FYwater_UP_LOC As Double, FY_soilXY_LOC As Double, Mres_SoilXY_LOC As Double

        ' a0 is the lower of two levels: the last point of the left surface and the first point of
        ' the right surface. For example, levels 10 and 7 give a0 = 7, so only segments whose
        ' start point lies below 7 get their horizontal forces scaled by the width ratios.
        Dim a0 As Double = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
        ' Width-to-spacing ratios that turn stresses per unit wall length into forces per pier.
        ' For example, WidthH = 0.6 and SpaceH = 2.0 give pAP = 0.3, so a stress of 10 over a
        ' length of 1 adds 3. pAP always scales vertical terms, while pact and ppass only scale
        ' soil thrust below a0.
        Dim pact As Double = R.Sact / R.SpaceH, ppass As Double = R.Spass / R.SpaceH, pAP As Double = R.WidthH / R.SpaceH

        ' All outputs are assigned after the loops, so an exception anywhere inside skips every
        ' assignment, and the ByRef arguments keep whatever values the caller passed in.
        Try

            ' A region whose IsAtBot array is Nothing adds nothing, because both branches below
            ' sit inside the Nothing test.
            For i = 0 To R.RL.GetUpperBound(0)

                If Not R.RL(i).IsAtBot Is Nothing Then
                    ' Ordinary regions add soil, water and load stresses on every face. Bottom or
                    ' key regions go to the Else branch and add only water.
                    If R.RL(i).IsAtBot(MyN) = False And R.RL(i).IsKey(MyN) = False Then


                        If Not R.RL(i).xp Is Nothing Then
                            Nupper = R.RL(i).xp.GetUpperBound(0)
                            ' A region whose first and last boundary points coincide is skipped as
                            ' a whole by jumping past its segment loop. This drops closed outlines
                            ' as well as single-point ones.
                            If Math.Sqrt((R.RL(i).xp(Nupper) - R.RL(i).xp(0)) ^ 2 + (R.RL(i).yp(Nupper) - R.RL(i).yp(0)) ^ 2) = 0 Then GoTo ExitI

                            ' Segment L_ runs from point L_ to L_ + 1, so the stress arrays are
                            ' read at both indices and must hold at least Nupper + 1 entries in
                            ' their first dimension.
                            For L_ = 0 To Nupper - 1

                                'Counterclockwise x+ , y+
                                DL = Math.Abs(R.RL(i).xp(L_ + 1) - R.RL(i).xp(L_))
                                DY = Math.Abs(R.RL(i).yp(L_ + 1) - R.RL(i).yp(L_))
                                ' ND_X is the horizontal midpoint of the segment, the point used
                                ' as the lever arm for all vertical forces on it.
                                ND_X = 0.5 * ((R.RL(i).xp(L_ + 1) + R.RL(i).xp(L_)))
                                ' CEN_X is copied before the mirroring below, so it stays in
                                ' unmirrored coordinates even when DR_Side = 1.
                                CEN_X = ND_X
                                ' Mirrored about Xc for right-side driving, so Xc - ND_X stays the lever from the toe.
                                If DR_Side = 1 Then ND_X = 2 * Xc - ND_X
                                ND_CEN_Y = 0.5 * ((R.RL(i).yp(L_ + 1) + R.RL(i).yp(L_)))


                                '-----vertical - gravity component soil ----------------------------   
                                NDy = 0.5 * ((R.RL(i).sy(L_, MyN) + R.RL(i).sy(L_ + 1, MyN))) * DL * pAP

                                ' Vertical soil weight always counts as resisting. Its moment goes
                                ' into MFy with a sign, but into Mres_SoilY as an absolute value,
                                ' so the two can differ when segments lie on both sides of Xc.
                                NFy += NDy
                                MFy += NDy * (Xc - ND_X)
                                Nres_Soil_LOC += NDy
                                Mres_SoilY_LOC += NDy * Math.Abs(Xc - ND_X)
                                '-----vertical - gravity component ----------------------------   
                                NDy = 0.5 * ((R.RL(i).up(L_, MyN) + R.RL(i).up(L_ + 1, MyN))) * DL * pAP

                                If R.UseDriveAtBackEdge = False Then
                                    NFy += NDy
                                    MFy += NDy * (Xc - ND_X)
                                    Nres_Water_LOC += NDy
                                    Mres_WaterY_LOC += NDy * (Xc - ND_X)
                                Else
                                    NFy += NDy
                                    MFy += NDy * (Xc - ND_X)
                                    Nres_Water_LOC += NDy
                                    Mres_WaterY_LOC += NDy * (Xc - ND_X)
                                End If
                                '---------------------------------------------------------------------vertical component pressure
                                NDy = 0.5 * ((R.RL(i).qy(L_, MyN) + R.RL(i).qy(L_ + 1, MyN))) * DL * pAP
                                ' The sign of the vertical surface load picks its role. Downward
                                ' (positive) load resists. Negative load is flipped to a positive
                                ' magnitude and added to the driving force and moment.
                                If NDy > 0 Then
                                    NFy += NDy
                                    MFy += NDy * (Xc - ND_X)
                                    Nres_Loads_LOC += NDy
                                    Mres_LoadsY_LOC += NDy * (Xc - ND_X)
                                Else
                                    NFy_dr += -NDy
                                    MFy_dr += -NDy * (Xc - ND_X)
                                    Ndr_Loads_LOC += -NDy
                                    Mdrive_loadsY_LOC += -NDy * (Xc - ND_X)

                                End If
                                ' DELTA is the average of the friction angles at the two segment
                                ' ends. When UseWallFRA is off it is never assigned and stays 0
                                ' from its declaration, so ALFA below uses the segment angle
                                ' alone.
                                If ST.UseWallFRA Then
                                    DELTA = 0.5 * (Return_ActiveWallFrictionDeltaRAD(MyW, R.RL(i).frj(L_)) +
                                    Return_ActiveWallFrictionDeltaRAD(MyW, R.RL(i).frj(L_ + 1)))

                                End If
                                '----------------------------------------------soil LOADS-----------------------------------------------------------------------------------------------------

                                DX = 0.5 * (R.RL(i).sxi(L_, MyN) + R.RL(i).sxj(L_ + 1, MyN)) * DY

                                ' For non-vertical segments with xDir = ±1, the lever point for
                                ' the vertical share of soil thrust is moved from the midpoint to
                                ' an offset that TrapezoidRight_Center returns for the segment
                                ' width and the two end stresses.
                                If R.RL(i).xp(L_) <> R.RL(i).xp(L_ + 1) Then
                                    If R.RL(i).xDir(L_) = -1 Or R.RL(i).xDir(L_) = 1 Then
                                        CEN_X = R.RL(i).xp(L_) + TrapezoidRight_Center(R.RL(i).xp(L_ + 1) - R.RL(i).xp(L_), R.RL(i).sxi(L_, MyN), R.RL(i).sxj(L_ + 1, MyN))
                                    End If
                                End If

                                ' With DR_Side <= 0, faces with xDir = 1 are driving. Otherwise
                                ' faces with xDir = -1 are. Any other xDir value falls into the
                                ' resisting branch on both sides.
                                If DR_Side <= 0 Then

                                    If R.RL(i).xDir(L_) = 1 Then

                                        ' Below a0, the driving soil thrust is scaled by the
                                        ' active width ratio. At or above a0, it is taken
                                        ' unscaled.
                                        If R.RL(i).yp(L_) < a0 Then
                                            DX = pact * DX

                                        End If

                                        ' When UseDriveAtBackEdge is set, driving soil thrust on
                                        ' this face adds nothing at all. This includes its
                                        ' vertical friction component.
                                        If R.UseDriveAtBackEdge = False Then
                                            NFx_dr += DX
                                            MFy_dr += DX * (ND_CEN_Y - Yc)

                                            FXdrive_SoilX_LOC += DX
                                            Mdr_SoilX_LOC += DX * (ND_CEN_Y - Yc)

                                            ' ALFA is the vertical component of the driving
                                            ' thrust, DX times the tangent of (DELTA + π/2 −
                                            ' segment angle). It is booked as resisting: it is
                                            ' added to Nres and, with lever |Xc − CEN_X|, to Mres
                                            ' at the end.
                                            ALFA = DX * Math.Tan(DELTA + Math.PI / 2 - R.RL(i).an(L_))
                                            FY_soilXY_LOC += ALFA
                                            Mres_SoilXY_LOC += ALFA * System.Math.Abs(Xc - CEN_X)
                                        End If
                                    Else
                                        ' Resisting soil thrust below a0 is scaled by the passive
                                        ' width ratio instead.
                                        If R.RL(i).yp(L_) < a0 Then
                                            DX = ppass * DX

                                        End If

                                        NFx += DX
                                        MFy += DX * (ND_CEN_Y - Yc)

                                        FXres_SoilX_LOC += DX
                                        Mres_SoilX_LOC += DX * (ND_CEN_Y - Yc)
                                    End If


                                Else
                                    ' Mirror of the left-side block. Here xDir = -1 marks the
                                    ' driving face.
                                    If R.RL(i).xDir(L_) = -1 Then

                                        If R.RL(i).yp(L_) < a0 Then
                                            DX = pact * DX

                                        End If

                                        If R.UseDriveAtBackEdge = False Then
                                            NFx_dr += DX
                                            MFy_dr += DX * (ND_CEN_Y - Yc)

                                            FXdrive_SoilX_LOC += DX
                                            Mdr_SoilX_LOC += DX * (ND_CEN_Y - Yc)

                                            ' Skipping the term when the cosine is exactly zero
                                            ' keeps Tan from being evaluated at a right angle.
                                            ' Only this side carries the check.
                                            If Math.Cos(DELTA + Math.PI / 2 - R.RL(i).an(L_)) <> 0 Then
                                                ALFA = DX * Math.Tan(DELTA + Math.PI / 2 - R.RL(i).an(L_))
                                                FY_soilXY_LOC += ALFA
                                                Mres_SoilXY_LOC += ALFA * System.Math.Abs(Xc - CEN_X)
                                            End If

                                        End If
                                    Else
                                        If R.RL(i).yp(L_) < a0 Then
                                            DX = ppass * DX

                                        End If

                                        NFx += DX
                                        MFy += DX * (ND_CEN_Y - Yc)

                                        FXres_SoilX_LOC += DX
                                        Mres_SoilX_LOC += DX * (ND_CEN_Y - Yc)
                                    End If
                                End If
                                '---------------------------------------------------------------------water pressure
                                NDx = 0.5 * ((R.RL(i).up(L_, MyN) + R.RL(i).up(L_ + 1, MyN))) * DY
                                ' Horizontal water pressure below a0 is scaled by the pier width
                                ' ratio pAP rather than pact or ppass. Above a0 it stays per unit
                                ' length.
                                If R.RL(i).yp(L_) < a0 Then
                                    NDx = pAP * NDx

                                End If

                                ' Water uses the same face classification as soil. Driving water
                                ' is dropped when UseDriveAtBackEdge is set.
                                If DR_Side <= 0 Then
                                    If R.RL(i).xDir(L_) = 1 Then
                                        If R.UseDriveAtBackEdge = False Then
                                            NFx_dr += NDx
                                            MFy_dr += NDx * (ND_CEN_Y - Yc)
                                            '--------------------------------fora
                                            FXdrive_Water_LOC += NDx
                                            Mdr_WaterX_LOC += NDx * (ND_CEN_Y - Yc)
                                        End If
                                    Else
                                        NFx += NDx
                                        MFy += NDx * (ND_CEN_Y - Yc)
                                        '--------------------------------fora
                                        FXres_Water_LOC += NDx
                                        Mres_WaterX_LOC += NDx * (ND_CEN_Y - Yc)
                                    End If


                                Else
                                    If R.RL(i).xDir(L_) = -1 Then

                                        If R.UseDriveAtBackEdge = False Then
                                            NFx_dr += NDx
                                            MFy_dr += NDx * (ND_CEN_Y - Yc)
                                            '--------------------------------fora
                                            FXdrive_Water_LOC += NDx
                                            Mdr_WaterX_LOC += NDx * (ND_CEN_Y - Yc)
                                        End If

                                    Else
                                        NFx += NDx
                                        MFy += NDx * (ND_CEN_Y - Yc)
                                        '--------------------------------fora
                                        FXres_Water_LOC += NDx
                                        Mres_WaterX_LOC += NDx * (ND_CEN_Y - Yc)
                                    End If

                                End If
                                '---------------------------------------------------------------------horizontal component pressure
                                BETA = 0.5 * ((R.RL(i).qx(L_, MyN) + R.RL(i).qx(L_ + 1, MyN))) * DY
                                ' The horizontal surface-load component follows the same a0
                                ' scaling (pAP) and the same driving and resisting split as water.
                                If R.RL(i).yp(L_) < a0 Then
                                    BETA = BETA * pAP

                                End If
                                If DR_Side <= 0 Then

                                    If R.RL(i).xDir(L_) = 1 Then
                                        If R.UseDriveAtBackEdge = False Then

                                            NFx_dr += BETA
                                            MFy_dr += BETA * (ND_CEN_Y - Yc)
                                            '--------------------------------fora
                                            FXdrive_Loads_LOC += BETA
                                            Mdrive_loadsX_LOC += BETA * (ND_CEN_Y - Yc)
                                        End If
                                    Else

                                        NFx += BETA
                                        MFy += BETA * (ND_CEN_Y - Yc)
                                        '--------------------------------fora
                                        FXres_Loads_LOC += BETA
                                        Mres_LoadsX_LOC += BETA * (ND_CEN_Y - Yc)
                                    End If


                                Else
                                    If R.RL(i).xDir(L_) = -1 Then

                                        If R.UseDriveAtBackEdge = False Then

                                            NFx_dr += BETA
                                            MFy_dr += BETA * (ND_CEN_Y - Yc)
                                            '--------------------------------fora
                                            FXdrive_Loads_LOC += BETA
                                            Mdrive_loadsX_LOC += BETA * (ND_CEN_Y - Yc)
                                        End If

                                    Else
                                        NFx += BETA
                                        MFy += BETA * (ND_CEN_Y - Yc)
                                        '--------------------------------fora
                                        FXres_Loads_LOC += BETA
                                        Mres_LoadsX_LOC += BETA * (ND_CEN_Y - Yc)
                                    End If

                                End If
                            Next
' Jump target for the zero-chord test above, so a degenerate region adds nothing.
ExitI:
                        End If
                    Else

                        ' Bottom or key regions have no zero-chord test. Their segments add
                        ' vertical water uplift, plus horizontal water where the segment has
                        ' height.
                        If Not R.RL(i).xp Is Nothing Then
                            Nupper = R.RL(i).xp.GetUpperBound(0)


                            For L_ = 0 To Nupper - 1

                                DL = Math.Abs(R.RL(i).xp(L_ + 1) - R.RL(i).xp(L_))
                                DY = Math.Abs(R.RL(i).yp(L_ + 1) - R.RL(i).yp(L_))
                                ND_X = 0.5 * ((R.RL(i).xp(L_ + 1) + R.RL(i).xp(L_)))
                                If DR_Side = 1 Then ND_X = 2 * Xc - ND_X
                                ND_CEN_Y = 0.5 * ((R.RL(i).yp(L_ + 1) + R.RL(i).yp(L_)))

                                '-----vertical - water uplift ----------------------------   
                                NDy = 0.5 * ((R.RL(i).up(L_, MyN) + R.RL(i).up(L_ + 1, MyN))) * DL * pAP

                                ' Uplift under the base always counts as driving, with moment arm
                                ' (Xc − ND_X) like the other vertical forces.
                                NFy_dr += NDy
                                MFy_dr += NDy * (Xc - ND_X)
                                FYwater_UP_LOC += NDy
                                Mdr_WaterY_LOC += NDy * (Xc - ND_X)

                                ' Flat segments (DY = 0) add no horizontal water. Horizontal water
                                ' here is always scaled by pAP, whatever the level against a0, and
                                ' adds to forces only, with no moment.
                                If DY > 0 Then
                                    'WATER
                                    NDx = 0.5 * ((R.RL(i).up(L_, MyN) + R.RL(i).up(L_ + 1, MyN))) * DY * pAP

                                    If DR_Side <= 0 Then
                                        If R.RL(i).xDir(L_) = 1 Then
                                            NFx_dr += NDx

                                            FXdrive_Water_LOC += NDx
                                        Else
                                            NFx += NDx

                                            FXres_Water_LOC += NDx
                                        End If

                                    Else
                                        If R.RL(i).xDir(L_) = -1 Then

                                            NFx_dr += NDx

                                            FXdrive_Water_LOC += NDx
                                        Else

                                            NFx += NDx

                                            FXres_Water_LOC += NDx


                                        End If
                                    End If

                                End If

                            Next
                        End If
                    End If
                End If
            Next

            ' Resisting moment is everything gathered in MFy plus the moment of the vertical
            ' friction components of driving soil thrust.
            Mres = MFy + Mres_SoilXY_LOC

            Mdr = MFy_dr


            ' Net vertical force is resisting vertical forces minus driving ones (upward loads and
            ' uplift), plus the vertical friction components. For example, NFy = 100, NFy_dr = 30
            ' and FY_soilXY = 5 give Nres = 75.
            Nres = NFy - NFy_dr + FY_soilXY_LOC


            ' FXdr and FXres are the totals across soil, water and loads. The lines below hand out
            ' the same sums split by component.
            FXdr = NFx_dr

            FXres = NFx

            FXres_SoilX = FXres_SoilX_LOC
            FXdrive_SoilX = FXdrive_SoilX_LOC
            FXres_Water = FXres_Water_LOC
            FXdrive_Water = FXdrive_Water_LOC
            FXres_Loads = FXres_Loads_LOC
            FXdrive_Loads = FXdrive_Loads_LOC

            Mdrive_loadsY = Mdrive_loadsY_LOC
            Mres_LoadsY = Mres_LoadsY_LOC
            Mdrive_loadsX = Mdrive_loadsX_LOC
            Mres_LoadsX = Mres_LoadsX_LOC

            Mres_SoilX = Mres_SoilX_LOC

            Mres_SoilY = Mres_SoilY_LOC

            Mdr_SoilX = Mdr_SoilX_LOC
            Mdr_WaterX = Mdr_WaterX_LOC
            Mdr_WaterY = Mdr_WaterY_LOC
            Mres_WaterX = Mres_WaterX_LOC
            Mres_WaterY = Mres_WaterY_LOC
            Mres_SoilXY = Mres_SoilXY_LOC

            FYwater_UP = FYwater_UP_LOC
            FY_soilXY = FY_soilXY_LOC

            Ndr_Loads = Ndr_Loads_LOC
            Nres_Loads = Nres_Loads_LOC
            Nres_Soil = Nres_Soil_LOC
            Nres_Water = Nres_Water_LOC

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' For every support active in stage MyN whose start or end attaches to wall Windex and which
    ''' SupportIsPile does not class as a pile, picks a working force UP and capacities PULT and
    ''' PALL by support type. It resolves UP along the support angle and adds self-weight for type
    ''' 3. Forces and moments about (Xc, Yc) are classed as driving or resisting by sign and
    ''' DR_Side. Every sum is scaled by SPACING / S, the pier spacing over the support spacing.
    ''' </summary>
    Public Sub Calc_RT_Wall_M_F_OverSupports(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef SP As List(Of Support), ByRef DR_Side As Integer, ByRef MdrSUP As Double,
                                              ByRef MresSUP As Double, ByRef FXdrSUP As Double, ByRef FXresSUP As Double, ByRef FYupSUP As Double, ByRef FYdownSUP As Double,
                                              ByRef NresSUP As Double, Windex As Integer, ByRef SPACING As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef MyU As Integer,
                                              ByRef MyI As ProjectInformation, ByRef FXresSUP_ULT As Double, ByRef FXresSUP_ALL As Double, ByRef P3 As Project3D_Deep,
                                              ByRef MRES_SUP_ALL As Double, ByRef MRES_SUP_ULT As Double)

        Dim i As Integer
        ' Running sums. PosRs/NegDr are resisting and driving horizontal forces, Nres/PosDr are
        ' downward and upward vertical forces, and Mres/Mdr are resisting and driving moments.
        Dim TOTL_NegDr_SUP As Double
        Dim TOTL_PosDr_SUP As Double
        Dim TOTL_PosRs_SUP As Double
        Dim TOTL_Nres_SUP As Double
        Dim TOTL_Mres_SUP As Double
        Dim TOTL_Mdr_SUP As Double
        Dim NFx As Double
        Dim NFy As Double
        Dim FY As Double
        Dim MFx As Double
        Dim MFy As Double
        Dim Mpier As Double
        Dim Npier As Double
        Dim PULT As Double
        Dim PALL As Double
        Dim YBREAK As Double
        Dim PRESTRESSED As Boolean
        Dim ANGLE As Double

        ' Capacity-based sums: the horizontal components of allowable and ultimate capacity, and
        ' the moments they give on the resisting side.
        Dim FXresSUP_ALL_LOC As Double, FXresSUP_ULT_LOC As Double

        Dim MRES_SUP_ALL_LOC As Double, MRES_SUP_LOC As Double
        Dim MRES_SUP_ALL_TOT As Double, MRES_SUP_ULT_TOT As Double
        Dim SUP_IsPile As Boolean

        ' With no support list, nothing is assigned, and every ByRef output keeps its incoming
        ' value.
        If Not SP Is Nothing Then
            For i = 0 To SP.Count - 1
                If SP(i).IsActive(MyN) = True Then

                    ' A support is counted at whichever of its ends sits on this wall. The [NEW]
                    ' flag below records when it is the far end.
                    If SP(i).WallIndex = Windex Or SP(i).WallIndexEnd = Windex Then
                        SUP_IsPile = SupportIsPile(MyN, R, Windex, SP(i), True)

                        If SUP_IsPile = False Then
                            Dim UP As Double = 0
                            'NOT PILE IN WALL 
                            Dim [NEW] As Boolean = True
                            ' A prestressed support uses its prestress as the working force.
                            ' Otherwise it uses Fx. When Fx is exactly 0, it falls back to the end
                            ' force stored for the end attached here.
                            If SP(i).IsPrestressed(MyN) = True Then
                                UP = SP(i).Prestress(MyN)
                            Else
                                UP = SP(i).Fx(MyN)

                                Dim UPst As Double = SP(i).FxST(MyN)
                                Dim UPen As Double = SP(i).FxEND(MyN)

                                If UP = 0 Then
                                    If Windex = SP(i).WallIndex Then
                                        ' The end force is multiplied by −DR_Side, so the same
                                        ' stored value changes sign with the driving side. With
                                        ' DR_Side = 0 the fallback gives 0.
                                        UP = UPst * (-DR_Side)
                                    Else
                                        UP = UPen * (-DR_Side)
                                    End If
                                End If
                            End If

                            'FILE
                            Dim ubraced_triangular_soil As Double = 0
                            Dim UBRACED_triangular_WATER As Double = 0
                            Dim BETA As Double = 0
                            ' xo is the horizontal position used as the lever arm for the vertical
                            ' component. Only type 3 moves it.
                            Dim xo As Double = SP(i).X

                            ' Types 0, 8, 9 and 10 cap the force by both geotechnical and
                            ' structural capacity. Types 1, 2 and 3 cap it by structural capacity
                            ' only. Types 4 and 5 take the working force itself as both
                            ' capacities.
                            Select Case SP(i).Type
                                Case 0, 8, 9, 10

                                    UP = Math.Min(UP, SP(i).PultGEO(MyN))
                                    UP = Math.Min(UP, SP(i).PultSTR(MyN))
                                    PULT = Math.Min(SP(i).PultSTR(MyN), SP(i).PultGEO(MyN))
                                    PALL = Math.Min(SP(i).PallSTR(MyN), SP(i).PallGEO(MyN))

                                    ' Reaching the support from its end side reverses its
                                    ' direction through the extra π added to ANGLE below.
                                    If SP(i).WallIndexEnd = Windex Then [NEW] = False

                                Case 1
                                    UP = Math.Min(UP, SP(i).PultSTR(MyN))
                                    ' BETA = −180 cancels the +180 in ANGLE, so these types act
                                    ' along their stored Angle rather than opposite to it.
                                    BETA = -180
                                    PULT = SP(i).PultSTR(MyN)
                                    PALL = SP(i).PallSTR(MyN)

                                    If SP(i).WallIndexEnd = Windex Then [NEW] = False

                                Case 2
                                    UP = Math.Min(UP, SP(i).PultSTR(MyN))

                                    PRESTRESSED = SP(i).IsPrestressed(MyN)

                                    PULT = SP(i).PultSTR(MyN)
                                    PALL = SP(i).PallSTR(MyN)

                                    BETA = -180
                                Case 3
                                    UP = Math.Min(UP, SP(i).PultSTR(MyN))

                                    If SP(i).WallIndexEnd = Windex Then
                                        'EXYLISMA
                                        [NEW] = False
                                        ' At the far end, the lever point moves along by the free
                                        ' length.
                                        xo = SP(i).X + SP(i).Lfree
                                    End If


                                    ' Half the free length, or half of LuV when UseCustomUnbraced
                                    ' is set, is the length over which the support's own weight
                                    ' (W_Slab of its slab) and its wL load are carried. Each is
                                    ' divided by the support spacing S.
                                    YBREAK = SP(i).Lfree / 2
                                    If SP(i).UseCustomUnbraced = True Then

                                        YBREAK = SP(i).LuV / 2
                                    End If

                                    ubraced_triangular_soil = YBREAK * W_Slab(P3.Slabs(SP(i).Index), MyU, MyI,
                                       P3.Concrete(P3.Slabs(SP(i).Index).ConcMatIndex).g) / SP(i).S

                                    UBRACED_triangular_WATER = YBREAK * SP(i).wL(MyN) / SP(i).S

                                    PULT = SP(i).PultSTR(MyN)
                                    PALL = SP(i).PallSTR(MyN)

                                    BETA = -180
                                Case 4
                                    ' These types have no capacity cap, so the capacity sums below
                                    ' just echo the working force.
                                    PULT = UP
                                    PALL = UP
                                Case 5
                                    PULT = UP
                                    PALL = UP

                            End Select
                            ' Degree sum converted by Mod_Math.RAD. For example, Angle = 30 gives
                            ' 210 for type 0 and 30 for types 1 to 3. A far-end type 0 adds π
                            ' again, which brings it back to 30.
                            ANGLE = Mod_Math.RAD(SP(i).Angle + 180 + BETA)

                            If [NEW] = False Then
                                ANGLE = ANGLE + Math.PI

                            End If
                            'ΤΟΤΑΛ
                            NFx = UP * Math.Cos(ANGLE)
                            ' The vertical component includes the type 3 self-weight terms, which
                            ' are zero for every other type. FY and FY_all repeat this with the
                            ' ultimate and allowable capacity in place of UP.
                            NFy = UP * Math.Sin(ANGLE) + UBRACED_triangular_WATER + ubraced_triangular_soil
                            FY = PULT * Math.Sin(ANGLE) + UBRACED_triangular_WATER + ubraced_triangular_soil
                            ' Capacities are reduced to their horizontal magnitudes. Abs makes
                            ' them non-negative whatever the direction.
                            PULT = PULT * Math.Abs(Math.Cos(ANGLE))
                            Dim FY_all As Double = PALL * Math.Sin(ANGLE) + UBRACED_triangular_WATER + ubraced_triangular_soil
                            PALL = PALL * Math.Abs(Math.Cos(ANGLE))


                            ' Capacity sums take every counted support whatever its direction. For
                            ' example, SPACING = 2.5 and S = 1.25 double each contribution.
                            FXresSUP_ALL_LOC += PALL * SPACING / SP(i).S
                            FXresSUP_ULT_LOC += PULT * SPACING / SP(i).S

                            'XRH TOU FOREA
                            If DR_Side > 0 Then
                                ' The horizontal component resists when it points away from the
                                ' driving side: positive for DR_Side > 0, negative otherwise. An
                                ' exactly zero component lands in the driving sum with magnitude
                                ' 0.
                                If NFx > 0 Then
                                    TOTL_PosRs_SUP += Math.Abs(NFx) * SPACING / SP(i).S
                                Else
                                    TOTL_NegDr_SUP += Math.Abs(NFx) * SPACING / SP(i).S
                                End If
                            Else
                                If NFx < 0 Then
                                    TOTL_PosRs_SUP += Math.Abs(NFx) * SPACING / SP(i).S
                                Else
                                    TOTL_NegDr_SUP += Math.Abs(NFx) * SPACING / SP(i).S
                                End If
                            End If

                            'XRH KATAKORIF
                            If NFy < 0 Then TOTL_Nres_SUP += Math.Abs(NFy) * SPACING / SP(i).S Else TOTL_PosDr_SUP += Math.Abs(NFy) * SPACING / SP(i).S

                            'RROPH
                            Mpier = NFx * (SP(i).Z - Yc)
                            ' Moment of the vertical component about Xc. A non-negative value
                            ' counts as resisting, whatever DR_Side is.
                            Npier = NFy * (Xc - xo)

                            ' Capacity-based moments are added to the ultimate and allowable
                            ' totals only in the branches where the working moment is resisting.
                            MRES_SUP_LOC = PULT * (SP(i).Z - Yc) * SPACING / SP(i).S
                            MRES_SUP_ALL_LOC = PALL * (SP(i).Z - Yc) * SPACING / SP(i).S
                            MFx = FY * (Xc - xo) * SPACING / SP(i).S
                            MFy = FY_all * (Xc - xo) * SPACING / SP(i).S
                            'DRIVE
                            If DR_Side <= 0 Then
                                ' For DR_Side <= 0, a non-positive horizontal-force moment
                                ' resists. For the other side a non-negative one does. Either way,
                                ' magnitudes are what get added.
                                If Mpier <= 0 Then
                                    '    AXH+
                                    TOTL_Mres_SUP += Math.Abs(Mpier) * SPACING / SP(i).S
                                    MRES_SUP_ULT_TOT += MRES_SUP_LOC
                                    MRES_SUP_ALL_TOT += MRES_SUP_ALL_LOC
                                Else
                                    '    AXH-
                                    TOTL_Mdr_SUP += Math.Abs(Mpier) * SPACING / SP(i).S

                                End If
                            Else
                                If Mpier >= 0 Then
                                    '    AXH+
                                    TOTL_Mres_SUP += Mpier * SPACING / SP(i).S
                                    MRES_SUP_ULT_TOT += MRES_SUP_LOC
                                    MRES_SUP_ALL_TOT += MRES_SUP_ALL_LOC
                                Else
                                    '    AXH-
                                    TOTL_Mdr_SUP += Math.Abs(Mpier) * SPACING / SP(i).S

                                End If
                            End If

                            '  DRIVE
                            If Npier >= 0 Then
                                '    AXH+
                                TOTL_Mres_SUP += Npier * SPACING / SP(i).S
                                ' MFx and MFy hold the vertical-capacity moments. Their names do
                                ' not match the horizontal and vertical split used for the other
                                ' totals.
                                MRES_SUP_ULT_TOT += MFx
                                MRES_SUP_ALL_TOT += MFy
                            Else
                                '    AXH-
                                TOTL_Mdr_SUP += Math.Abs(Npier) * SPACING / SP(i).S
                            End If


                        End If
                    End If ' IF WALLINDEX=SUP.WALLINDEX or REFERENCE TO WALL
                End If
            Next

            'ΔΥΣΜΕΝΕΣ ΡΟΠΕΣ   ΑΝΤΙΩΡΟΛ. rotxiretiki
            MdrSUP = TOTL_Mdr_SUP

            'ΑΜΕΣ ΡΟΠΕΣ   ΩΡΟΛΟΓΙΑΚΕΣ rotxiretiki
            MresSUP = TOTL_Mres_SUP

            'ΑΜΕΣ ΔΥΝΑΜΕΙΣ  X+  antistasis
            FXresSUP = TOTL_PosRs_SUP
            'ΔΥΣΜΕΝΕΣ ΔΥΝΑΜΕΙΣ X- energos
            FXdrSUP = TOTL_NegDr_SUP
            ' Upward vertical totals are reported as FYupSUP and downward ones as FYdownSUP.
            ' NresSUP is downward minus upward.
            FYupSUP = TOTL_PosDr_SUP
            FYdownSUP = TOTL_Nres_SUP
            'ΚΑΘΕΤΕΣ ΔΥΝΑΜΕΙΣ (-)
            NresSUP = TOTL_Nres_SUP - TOTL_PosDr_SUP

            ' Capacity sums are reported as they stand, without any driving or resisting split.
            FXresSUP_ALL = FXresSUP_ALL_LOC
            FXresSUP_ULT = FXresSUP_ULT_LOC

            MRES_SUP_ALL = MRES_SUP_ALL_TOT
            MRES_SUP_ULT = MRES_SUP_ULT_TOT
        End If


    End Sub


End Module
