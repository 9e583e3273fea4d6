' Works out horizontal earth pressures on the vertical faces of a retaining wall's shear key, then
' checks the key's net horizontal soil force against a concrete shear capacity.
' Calculate_ShearKeyStresses walks the wall's line segments, picks the vertical key faces, and
' decides from DR_Side and the wall's x-limits at each face's mid-elevation whether that face
' resists or drives. It writes the face stresses into sxi/sxj for index MyN. ShearKeyShearCapacity
' reads those sxi/sxj values together with the up values, so it must run after the stress routine
' for the same MyN. Both routines swallow exceptions.
Imports HelixPile.ModMain

Partial Module MOD_RT_WALL


    ''' <summary>
    ''' Only segments flagged by IsKey(0) whose first and last xp are equal, which makes them
    ''' vertical faces, are processed. With DR_Side &lt;= 0 the face at L2X resists and the face at
    ''' L1X drives; with DR_Side &gt; 0 the roles swap. Each node i gets one horizontal stress, and
    ''' the same value is stored in both sxi(i, MyN) and sxj(i, MyN).
    ''' </summary>
    Public Sub Calculate_ShearKeyStresses(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef MySoils As List(Of Soil), ByRef GWT As GroundWaterStageData, ByRef MyW As WallInstance, ByRef tempusercode As General_SoilCode, ByRef DR_Side As Integer, ByVal MyB As Boring, ByRef DS As DesignSection, ByRef MyU As Integer, ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)

        Dim i As Integer, j As Integer, k As Integer
        Dim lenI As Double
        Dim Pr, I_Pr As Double
        Dim EL As Double
        Dim L1X, L2X As Double
        Dim StartX, EndX, Z1, KRER As Double
        Dim thisSoil As New Soil(False)
        ' Cohesion from SoilAt_XYZ is scaled by this ConvC factor before it is used in any c·√K
        ' term.
        Dim ucF As Double = DS.ProjectInfo.ConvC


        ' These default to zero, so Kp_Base gets no seismic term unless the stage enables it.
        Dim EQ_ax As Double = 0.0
        Dim EQ_ay As Double = 0.0


        Try
            ' Only the magnitude of the horizontal acceleration is used, while the vertical one
            ' keeps its sign. If reading the stage throws, both stay zero.
            If ST.EQ_Use Then
                EQ_ax = Math.Abs(ST.EQ_ax)
                EQ_ay = ST.EQ_ay

            End If
        Catch ex As Exception

        End Try

        ' ROWE RESULTS
        Try
            ' StartX and EndX are the base's left edge and its right edge (x(0) + B). They are
            ' adjusted below to sample soil just outside the base.
            StartX = R.x(0)
            EndX = R.x(0) + R.B
            For j = 0 To R.RL.GetUpperBound(0)
                If Not R.RL(j).IsKey Is Nothing Then
                    If R.RL(j).IsKey(0) Then
                        ' Vertical key face: all its points share one x, so comparing that x with
                        ' L1X or L2X tells which side of the wall it lies on.
                        If R.RL(j).xp(0) = R.RL(j).xp(R.RL(j).xp.GetUpperBound(0)) Then
                            '----- Shear Key-----------------------------------------------------
                            'This is a side of the shear key
                            k = R.RL(j).yp.GetUpperBound(0)
                            ' Mid-elevation of the face, used to get the wall's left and right
                            ' x-limits (L1X, L2X) at that height.
                            EL = 0.5 * (R.RL(j).yp(0) + R.RL(j).yp(k))
                            Call Find_RT_Xlimits_AtEL(R, EL, L1X, L2X)
                            If DR_Side <= 0 Then
                                If R.RL(j).xp(0) = L2X Then
                                    ' Resisting face on the right: soil is sampled 0.01 beyond the
                                    ' right base edge, so the lookup falls in the soil rather than
                                    ' on the wall boundary.
                                    EndX = R.x(0) + R.B + 0.01
                                    ' In custom line mode an equivalent boring is rebuilt at the
                                    ' sampling x before any soil or stress lookup, so SVE and
                                    ' SoilAt_XYZ see the layering at that x.
                                    If UseCustomLineMode Then
                                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, EndX, DS, MyB, MySoils, P3)
                                    End If
                                    For i = 0 To k
                                        Z1 = R.RL(j).up(i, MyN)
                                        ' Vertical effective stress at the node, with the
                                        ' excavation-side water level GWT.Zexc, because this face
                                        ' is on the resisting side.
                                        Pr = SVE(P3.Slabs, MyN, EndX, R.RL(j).yp(i), GWT.Zexc, Z1, ST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempusercode, False, P3)
                                        thisSoil = SoilAt_XYZ(MyN, EndX, R.RL(j).yp(i), ST, MyB, MyW, MySoils, tempusercode, False, DS, False, False, False, P3.Slabs, P3, 0.0)
                                        ' At-rest coefficient 1 − sin φ is the default. For φ =
                                        ' 30°, K = 0.5, so Pr = 100 gives I_Pr = 50 under method
                                        ' 0.
                                        KRER = 1.0 - Math.Sin(thisSoil.FR * Math.PI / 180.0)
                                        thisSoil.c *= ucF

                                        ' Methods 1 and 3 use a passive coefficient with cohesion,
                                        ' e.g. Kp = 3, c = 10, Pr = 100 gives 300 + 2·10·√3 ≈
                                        ' 334.6. Method 3 then divides that by Resist_KpDIV.
                                        If ST.Resist_PressureMethod = 1 Or ST.Resist_PressureMethod = 3 Then
                                            Dim rFA As Double = 0.0
                                            If ST.UseWallFRP Then
                                                ' Wall friction for the passive side: type 0 gives
                                                ' none, type 1 gives a percentage (DFRP) of the soil
                                                ' φ, and type 2 gives a fixed angle DFR. All are
                                                ' converted to radians.
                                                Select Case MyW.DFrictionType
                                                    Case 0
                                                        rFA = 0.0
                                                    Case 1
                                                        rFA = thisSoil.FR * MyW.DFRP / 100 * Math.PI / 180.0
                                                    Case 2
                                                        rFA = MyW.DFR * Math.PI / 180.0
                                                End Select
                                            End If

                                            KRER = Kp_Base(ST, thisSoil.FR * Math.PI / 180.0, rFA, 0, True, EQ_ax, EQ_ay, Math.PI / 2)
                                            ' Clamped at zero so the face never gets a negative
                                            ' (tensile) pressure.
                                            I_Pr = Math.Max(((Pr * (KRER)) + 2.0 * thisSoil.c * Math.Sqrt(1.0 * KRER)), 0)
                                            If ST.Resist_PressureMethod = 3 Then I_Pr *= 1.0 / ST.Resist_KpDIV
                                        End If
                                        If ST.Resist_PressureMethod = 0 Then
                                            I_Pr = Pr * KRER
                                        End If
                                        ' Method 2 divides the at-rest pressure by Resist_Ko_M,
                                        ' e.g. 50 / 2 = 25. Methods 0 and 2 ignore cohesion.
                                        If ST.Resist_PressureMethod = 2 Then
                                            I_Pr = (Pr * KRER) / ST.Resist_Ko_M
                                        End If
                                        R.RL(j).sxi(i, MyN) = I_Pr
                                        R.RL(j).sxj(i, MyN) = I_Pr

                                    Next
                                ElseIf Math.Round(R.RL(j).xp(0), 3) = Math.Round(L1X, 3) Then
                                    ' i is set to the upper node of the face, so Z1 takes the up
                                    ' value at the top of the key.
                                    If R.RL(j).yp(0) < R.RL(j).yp(k) Then
                                        i = k
                                    Else
                                        i = 0
                                    End If
                                    Z1 = R.RL(j).up(i, MyN)
                                    If UseCustomLineMode Then
                                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, L1X, DS, MyB, MySoils, P3)
                                    End If
                                    ' lenI holds the vertical stress at the top of the key face on
                                    ' the driving side, which uses the full water level GWT.Z.
                                    Pr = SVE(P3.Slabs, MyN, L1X, Math.Max(R.RL(j).yp(0), R.RL(j).yp(k)), GWT.Z, Z1, ST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempusercode, True, P3)
                                    lenI = Pr

                                    For i = 0 To k
                                        Z1 = R.RL(j).up(i, MyN)
                                        Pr = SVE(P3.Slabs, MyN, L1X, R.RL(j).yp(i), GWT.Z, Z1, ST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempusercode, True, P3)
                                        ' Nodes whose x lies right of L1X get the top-of-key
                                        ' stress subtracted, so their stress is measured from the
                                        ' key top. Nodes exactly at L1X keep the full value.
                                        If R.RL(j).xp(i) > L1X Then
                                            Pr -= lenI
                                        End If
                                        thisSoil = SoilAt_XYZ(MyN, L1X, R.RL(j).yp(i), ST, MyB, MyW, MySoils, tempusercode, Nothing, DS, Nothing, Nothing, Nothing, P3.Slabs, P3, 0.0)
                                        thisSoil.c *= ucF
                                        ' Drive method 1 uses at-rest 1 − sin φ without cohesion;
                                        ' any other method uses Coulomb Ka with cohesion.
                                        If ST.Drive_PressureMethod = 1 Then
                                            KRER = 1.0 - Math.Sin(thisSoil.FR * Math.PI / 180.0)
                                            I_Pr = Pr * KRER
                                        Else
                                            Dim rFA = 0.0
                                            If ST.UseWallFRA Then
                                                ' Active-side wall friction is applied only when the
                                                ' stage enables it; otherwise the angle stays zero.
                                                rFA = Return_ActiveWallFrictionDeltaRAD(MyW, thisSoil.FR)
                                            End If
                                            KRER = Coulomb_Ka(thisSoil.FR * Math.PI / 180.0, (Math.PI / 2), 0.0, rFA, True, True)
                                            ' Active pressure less the cohesion term, clamped at
                                            ' zero. For example, Ka = 1/3, Pr = 60 and c = 5 give
                                            ' 20 − 2·5·0.577 ≈ 14.2.
                                            I_Pr = Math.Max(KRER * Pr - 2.0 * thisSoil.c * Math.Sqrt(1.0 * KRER), 0)
                                        End If

                                        R.RL(j).sxi(i, MyN) = I_Pr
                                        R.RL(j).sxj(i, MyN) = I_Pr
                                    Next
                                End If
                            Else
                                ' Mirror case (DR_Side > 0): the left face resists, and soil is
                                ' sampled 0.01 left of the base's left edge.
                                If R.RL(j).xp(0) = L1X Then
                                    StartX = R.x(0) - 0.01
                                    If UseCustomLineMode Then
                                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, StartX, DS, MyB, MySoils, P3)
                                    End If
                                    For i = 0 To k
                                        Z1 = R.RL(j).up(i, MyN)
                                        ' Unlike the mirrored branch above, this resisting-side
                                        ' call passes GWT.Z rather than GWT.Zexc.
                                        Pr = SVE(P3.Slabs, MyN, StartX, R.RL(j).yp(i), GWT.Z, Z1, ST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempusercode, False, P3)
                                        thisSoil = SoilAt_XYZ(MyN, StartX, R.RL(j).yp(i), ST, MyB, MyW, MySoils, tempusercode, Nothing, DS, Nothing, Nothing, Nothing, P3.Slabs, P3, 0.0)
                                        KRER = 1.0 - Math.Sin(thisSoil.FR * Math.PI / 180.0)
                                        thisSoil.c *= ucF
                                        If ST.Resist_PressureMethod = 1 Or ST.Resist_PressureMethod = 3 Then
                                            Dim rFA As Double = 0.0
                                            If ST.UseWallFRP Then
                                                Select Case MyW.DFrictionType
                                                    Case 0
                                                        rFA = 0.0
                                                    Case 1
                                                        rFA = thisSoil.FR * MyW.DFRP / 100 * Math.PI / 180.0
                                                    Case 2
                                                        rFA = MyW.DFR * Math.PI / 180.0
                                                End Select
                                            End If

                                            KRER = Kp_Base(ST, thisSoil.FR * Math.PI / 180.0, rFA, 0, True, EQ_ax, EQ_ay, Math.PI / 2)
                                            I_Pr = Math.Max(((Pr * (KRER)) + 2.0 * thisSoil.c * Math.Sqrt(1.0 * KRER)), 0)
                                            If ST.Resist_PressureMethod = 3 Then I_Pr *= 1.0 / ST.Resist_KpDIV
                                        End If
                                        If ST.Resist_PressureMethod = 0 Then
                                            I_Pr = Pr * KRER
                                        End If
                                        If ST.Resist_PressureMethod = 2 Then
                                            I_Pr = (Pr * KRER) / ST.Resist_Ko_M
                                        End If
                                        R.RL(j).sxi(i, MyN) = I_Pr
                                        R.RL(j).sxj(i, MyN) = I_Pr
                                    Next
                                ElseIf R.RL(j).xp(0) = L2X Then
                                    ' As in the L1X driving branch, the up value at the higher end
                                    ' of the face is used for the top-of-key stress.
                                    If R.RL(j).yp(0) < R.RL(j).yp(k) Then
                                        i = k
                                    Else
                                        i = 0
                                    End If
                                    Z1 = R.RL(j).up(i, MyN)
                                    If UseCustomLineMode Then
                                        EndX = EndX
                                        ' The boring is built 0.01 past EndX, but the top-of-key
                                        ' stress below is taken at EndX itself.
                                        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, EndX + 0.01, DS, MyB, MySoils, P3)
                                    End If
                                    Pr = SVE(P3.Slabs, MyN, EndX, Math.Max(R.RL(j).yp(0), R.RL(j).yp(k)), GWT.Z, Z1, ST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempusercode, False, P3)
                                    lenI = Pr
                                    For i = 0 To k
                                        Z1 = R.RL(j).up(i, MyN)
                                        ' Node stresses here use GWT.Zexc at L2X, while the
                                        ' top-of-key stress lenI above used GWT.Z at EndX.
                                        Pr = SVE(P3.Slabs, MyN, L2X, R.RL(j).yp(i), GWT.Zexc, Z1, ST, MyB, MyW, True, MyU, MySoils, DS, R, False, tempusercode, False, P3)
                                        ' Nodes left of EndX get the top-of-key stress removed.
                                        If R.RL(j).xp(i) < EndX Then Pr -= lenI
                                        thisSoil = SoilAt_XYZ(MyN, L2X, R.RL(j).yp(i), ST, MyB, MyW, MySoils, tempusercode, False, DS, False, False, False, P3.Slabs, P3, 0.0)
                                        thisSoil.c *= ucF
                                        If ST.Drive_PressureMethod = 1 Then
                                            KRER = 1.0 - Math.Sin(thisSoil.FR * Math.PI / 180.0)
                                            I_Pr = Pr * KRER
                                        Else
                                            Dim rFA = 0.0
                                            If ST.UseWallFRA Then
                                                rFA = Return_ActiveWallFrictionDeltaRAD(MyW, thisSoil.FR)
                                            End If
                                            KRER = Coulomb_Ka(thisSoil.FR * Math.PI / 180.0, (Math.PI / 2), 0.0, rFA, True, True)
                                            I_Pr = Math.Max(KRER * Pr - 2.0 * thisSoil.c * Math.Sqrt(1.0 * KRER), 0)
                                        End If
                                        R.RL(j).sxi(i, MyN) = I_Pr
                                        R.RL(j).sxj(i, MyN) = I_Pr
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Returns the net horizontal soil force on the key (resisting minus driving), capped by the
    ''' concrete shear capacity of the wall section at the key. It reads sxi/sxj written by
    ''' Calculate_ShearKeyStresses for the same MyN.
    ''' </summary>
    Public Function ShearKeyShearCapacity(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef DR_Side As Integer, ByRef MyU As Integer, ByRef CC As ConcreteCode, ByRef OptionIncludeAxial As Boolean, ByRef P3 As Project3D_Deep) As Double
        Dim i As Integer, j As Integer, k As Integer
        Dim Z1 As Double, ARR As Double, ARE As Double
        Dim EL As Double
        Dim lenI As Double
        Dim StartX, EndX As Double


        Dim L2X, L1X As Double

        Dim WSL As Double, WSR As Double, WPL As Double, WPR As Double
        Dim ConcSeg As ConcreteSection = New ConcreteSection(0)
        Dim bC, HH, din, DOUT As Double

        Dim ShearResist As Double
        Dim ShearDrive As Double

        ' Fv from the concrete code multiplies the section capacity below, after scaling to the
        ' section's units.
        bC = CC.Fv


        ' ROWE RESULTS
        Try
            Call SlabResetReinforcementLayers(ConcSeg, 0, 0)
            StartX = R.x(0)
            EndX = R.x(0)
            EndX += R.B
            If R.GeneralType = 1 Then
                ' For GeneralType 1, stresses are weighted per SpaceH. The driving side uses
                ' Sact/SpaceH and the resisting side uses Spass/SpaceH. The up terms use
                ' WidthH/SpaceH on both sides.
                WSL = R.Sact / R.SpaceH
                WPL = R.Spass / R.SpaceH
                WPR = R.Spass / R.SpaceH
                WSR = R.Sact / R.SpaceH
                ARE = R.WidthH / R.SpaceH  ''passive side
                ARR = ARE
                For j = 0 To R.RL.GetUpperBound(0)
                    If Not R.RL(j).IsKey Is Nothing Then
                        If R.RL(j).IsKey(0) Then
                            ''This is a side of the shear key
                            k = R.RL(j).yp.GetUpperBound(0)
                            EL = 0.5 * (R.RL(j).yp(0) + R.RL(j).yp(k))
                            Call Find_RT_Xlimits_AtEL(R, EL, L1X, L2X)
                            ' Only vertical key faces contribute. Z1 keeps the mid-elevation of
                            ' the last face found, which later selects the concrete section. If no
                            ' face is found, Z1 stays 0.
                            If R.RL(j).xp(0) = R.RL(j).xp(R.RL(j).xp.GetUpperBound(0)) Then
                                Z1 = EL
                                For i = 0 To k - 1
                                    ' Each face is integrated strip by strip between consecutive
                                    ' nodes, with HH as the strip height.
                                    HH = Math.Abs(R.RL(j).yp(i) - R.RL(j).yp(i + 1))
                                    If DR_Side <= 0 Then
                                        If R.RL(j).xp(0) = L2X Then
                                            ' For a strip of HH = 2, up values 10 and 14, sxi and
                                            ' sxj of 30 each, and all weights 1, this adds
                                            ' 0.5·2·(24 + 60) = 84. The stress term uses the two
                                            ' values stored at node i only.
                                            EL = 0.5 * HH * ((R.RL(j).up(i, MyN) + R.RL(j).up(i + 1, MyN)) * ARE + (R.RL(j).sxi(i, MyN) + R.RL(j).sxj(i, MyN)) * WPL)
                                            ShearResist += EL
                                        ElseIf R.RL(j).xp(0) = L1X Then
                                            EL = 0.5 * HH * ((R.RL(j).up(i, MyN) + R.RL(j).up(i + 1, MyN)) * ARR + (R.RL(j).sxi(i, MyN) + R.RL(j).sxj(i, MyN)) * WSL)
                                            ShearDrive += EL
                                        End If
                                    Else
                                        If R.RL(j).xp(0) = L1X Then
                                            EL = 0.5 * HH * ((R.RL(j).up(i, MyN) + R.RL(j).up(i + 1, MyN)) * ARR + (R.RL(j).sxi(i, MyN) + R.RL(j).sxj(i, MyN)) * WPL)
                                            ShearResist += EL
                                        ElseIf R.RL(j).xp(0) = L2X Then
                                            EL = 0.5 * HH * ((R.RL(j).up(i, MyN) + R.RL(j).up(i + 1, MyN)) * ARE + (R.RL(j).sxi(i, MyN) + R.RL(j).sxj(i, MyN)) * WSL)
                                            ShearDrive += EL
                                        End If
                                    End If
                                Next

                            End If
                        End If
                    End If
                Next

            Else
                For j = 0 To R.RL.GetUpperBound(0)
                    If Not R.RL(j).IsKey Is Nothing Then
                        If R.RL(j).IsKey(0) Then
                            '----- Shear Key-----------------------------------------------------
                            'This is a side of the shear key
                            k = R.RL(j).yp.GetUpperBound(0)
                            EL = 0.5 * (R.RL(j).yp(0) + R.RL(j).yp(k))
                            Call Find_RT_Xlimits_AtEL(R, EL, L1X, L2X)
                            If R.RL(j).xp(0) = R.RL(j).xp(R.RL(j).xp.GetUpperBound(0)) Then
                                Z1 = EL
                                For i = 0 To k - 1
                                    HH = Math.Abs(R.RL(j).yp(i) - R.RL(j).yp(i + 1))
                                    ' Without spacing weights, up and stress terms are simply
                                    ' summed. The strip force is then added to the resist or drive
                                    ' total by side, using the same rule as the stress routine.
                                    EL = 0.5 * HH * (R.RL(j).up(i, MyN) + R.RL(j).up(i + 1, MyN) + R.RL(j).sxi(i, MyN) + R.RL(j).sxj(i, MyN))
                                    If DR_Side <= 0 Then
                                        If R.RL(j).xp(0) = L2X Then
                                            ShearResist += EL
                                        ElseIf R.RL(j).xp(0) = L1X Then
                                            ShearDrive += EL
                                        End If
                                    Else
                                        If R.RL(j).xp(0) = L1X Then
                                            ShearResist += EL
                                        ElseIf R.RL(j).xp(0) = L2X Then
                                            ShearDrive += EL
                                        End If
                                    End If

                                Next
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
        ' Net force on the key. For example, resist 120 and drive 80 give 40. A negative result
        ' means driving exceeds resisting.
        DOUT = ShearResist - ShearDrive
        ''We are dealing with horizontal S only

        Dim MethodC As Double
        Dim uf, uu As Double
        uu = 1.0
        uf = 1.0
        Try


            ' Gets the wall's concrete section at the key mid-elevation Z1, using the wall's
            ' concrete and rebar materials.
            Call RT_Wall_GetSlabAtZ(R, Z1, ConcSeg, MyU, P3.Concrete(R.ConcMatIndex).Fc, P3.RebarSteel(R.ConcSteelIndex).Fb, P3.Concrete(R.ConcMatIndex).E, P3.RebarSteel(R.ConcSteelIndex).E, P3.GeneralInfo, -1, -1)
            Dim UC As UnitConversion

            ' For unit systems with MyU >= 2, the section is converted, and uf and uu are set from
            ' UC.F to rescale Fv and the force into the section's units.
            If MyU >= 2 Then
                UC = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
                ConcSeg.ModifyUnits(UC, False)
                uf = 1.0 / UC.F
                uu = UC.F

            End If

            HH = uf * bC
            ARE = 0.0
            ARR = 0.0
            lenI = 0.0
            '---for the concrete capacity function HH, etc must be in the same units as the length of member---------
            MethodC = 0.0
            ' Capacity comes from the rectangular section with a zero length argument and zero
            ' area arguments. The demand passed in is the magnitude of the net force in section
            ' units.
            MethodC = HH * Vconc_Cap_Rect(ConcSeg, din, ARR, ARE, uu * Math.Abs(DOUT), lenI, OptionIncludeAxial, False)
            ' Scaled by WidthH/SpaceH for GeneralType 1, so it matches the per-spacing weighting
            ' of the forces.
            If R.GeneralType = 1 Then
                MethodC *= R.WidthH / R.SpaceH
            End If
            '----------------------------------------------------
            DOUT = Math.Min(MethodC, DOUT)
        Catch ex As Exception

        End Try
        ' Returns the smaller of capacity and net force, e.g. capacity 30 against net 40 returns
        ' 30. If the capacity step throws, the uncapped net force is returned.
        Return DOUT


    End Function

End Module
