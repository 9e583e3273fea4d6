' Computes per-slice quantities for a limit-equilibrium slope analysis: side resistance integrated
' along left and right depth profiles, the fluid force on a slice base, the normal load on the
' base, and the inter-slice normal and shear forces that satisfy horizontal balance at a trial
' factor of safety. The balance comes in active, passive, 2D and 3D forms. These routines read
' CosAn, SinAn and tanFR as cached by SetCosAnSinAn, so it must run after an or FR change. The
' Hoek-Brown routines take base strength from HoekBrownConverter for soil type 5. SoilNail holds
' nail geometry, per-stage inputs and results, and writes them to text according to file version.
Imports System.Math
Imports HelixPile.MOD_HoekBrown
Imports HelixPile.MOD_NewDrawingFunctions
Partial Module MOD_SlopeStabl

#Region "Convert and LOAD other versions of slope analysis input"
    Partial Public Class SlopeSlice
        'midpoint of the slice base

        'properties of soil under the slice

        'properties of soil under the slice
        'soils for calculation
        'soils for calculation

        'forces on slice
        'inter-slice forces (consider also interefect here...)

        'experimental multy-point support:

        'side slides when using a 3D landslide analysis (properties, DR_Z, DR_FR)

        Public Function IntegrateSideResistance(ByRef UseSVmax As Double, ByRef SVmax As Double, ByRef Cred As Double, ByRef SUMFT As Double, ByRef SUMFC As Double) As Double
            Dim DRZ1_avg As Double
            Dim DRZ2_avg As Double
            DRZ1_avg = Zs1
            DRZ2_avg = Zs2

            Dim tempZT1 As Double
            Dim tempZT2 As Double
            tempZT1 = ZT1
            tempZT2 = ZT2

            SUMFT = 0
            SUMFC = 0
            Dim I As Integer
            Dim I1 As Integer
            Dim ET1 As Double
            Dim ET2 As Double
            ' A profile needs an upper bound of at least 1 (two points) to form an interval; a
            ' one-point profile adds nothing.
            Dim up As Integer = SideL_Z.GetUpperBound(0)
            If up > 0 Then
                For I = 0 To up - 1
                    I1 = I + 1

                    ET1 = SideL_SVE(I)
                    ET2 = SideL_SVE(I1)
                    ' UseSVmax is compared with -1, the numeric value of a VB True, so a Double
                    ' set from a Boolean True switches on the cap that limits both end stresses to
                    ' SVmax.
                    If UseSVmax = -1 Then
                        ET1 = Min(ET1, SVmax)
                        ET2 = Min(ET2, SVmax)
                    End If
                    ' Each interval adds the depth drop times the sum of the end friction stresses
                    ' Ko*SVE*Tan(FR) times the sum of the end widths DX; the 0.25 applied after
                    ' both loops turns the two sums into averages. Example: Z 10 to 8, Ko 0.5, SVE
                    ' 40 and 60, Tan(FR) 0.5, DX 1 and 1 give 2*(10+15)*2 = 100, scaled to 25. Z
                    ' is expected to fall with index; a rising profile yields negative terms.
                    SUMFT += (SideL_Z(I) - SideL_Z(I1)) * (SideL_Ko(I) * ET1 * Tan(SideL_FR(I)) + SideL_Ko(I1) * ET2 * Tan(SideL_FR(I1))) * (SideL_DX(I) + SideL_DX(I1))
                    ' Cohesion uses the same scheme with c in place of the friction stress, and
                    ' the SVmax cap does not affect it.
                    SUMFC += (SideL_Z(I) - SideL_Z(I1)) * (SideL_c(I) + SideL_c(I1)) * (SideL_DX(I) + SideL_DX(I1))
                Next I
            End If
            ' The right-side profile is integrated the same way into the same totals, so the
            ' result is the combined resistance of both sides.
            up = SideR_Z.GetUpperBound(0)
            If up > 0 Then
                For I = 0 To up - 1
                    I1 = I + 1
                    ET1 = SideR_SVE(I)
                    ET2 = SideR_SVE(I1)
                    If UseSVmax = -1 Then
                        ET1 = Min(ET1, SVmax)
                        ET2 = Min(ET2, SVmax)
                    End If
                    SUMFT += (SideR_Z(I) - SideR_Z(I1)) * (SideR_Ko(I) * ET1 * Tan(SideR_FR(I)) + SideR_Ko(I1) * ET2 * Tan(SideR_FR(I1))) * (SideR_DX(I) + SideR_DX(I1))
                    SUMFC += (SideR_Z(I) - SideR_Z(I1)) * (SideR_c(I) + SideR_c(I1)) * (SideR_DX(I) + SideR_DX(I1))
                Next I
            End If
            SUMFT = SUMFT * 0.25
            ' Cred scales only the cohesive part, leaving the frictional total untouched.
            SUMFC = SUMFC * (0.25 * Cred)
            Return SUMFT + SUMFC
        End Function
        'calc force on base


        Public Function FluidForceAtBase(ByRef ELfluid As Double, ByRef gFluid As Double, ByRef MyWidth As Double) As Double
            Dim Fw As Double
            ' The two base elevations are ordered so DZtop is the higher one, making the result
            ' independent of which end Zs1 refers to.
            Dim DZtop As Double = Zs1
            Dim DZbase As Double = Zs2
            If DZtop < DZbase Then
                SwapValues(DZtop, DZbase)
            End If
            ' Fluid at or below the lower end gives no force; a level between the ends moves the
            ' top down to the fluid surface so only the submerged part counts.
            If ELfluid <= DZbase Then Return 0
            If ELfluid < DZtop Then DZtop = ELfluid
            Dim DZ1 As Double = ELfluid - DZtop 'distance from DZtop to the Fluid Level (FL or EL)
            Dim DZ2 As Double = ELfluid - DZbase
            ' Average of the hydrostatic pressures at the two clipped ends times their vertical
            ' separation. Example: Zs1 5, Zs2 3, ELfluid 4, gFluid 10 give DZtop 4, DZ1 0, DZ2 1
            ' and Fw = 10*1*(0+1)/2 = 5.
            Fw = gFluid * (DZtop - DZbase) * (DZ1 + DZ2) / 2
            Return Fw
        End Function

        'interslice forces
        'mBase = (1 / (cos(an))) * (1 + tan(an) * tan(FR) / fs) 
        Public Function CalculateQn(ByRef S As SlopeSlice) As Double
            ' Sums the vertical loads on S and projects them with Cos(anDIR). These are the top
            ' fluid force plus uTwave resolved by Cos(aT), weight scaled by (1 - Az), surface and
            ' support loads, and the side shear difference DR_Side*(TR - TL). It then subtracts
            ' the base fluid force UbF and the SFX term, and adds the inter-slice normal
            ' difference, both resolved with Sin(anDIR). uTwave is read from the instance the
            ' method is called on, not from S.
            CalculateQn = ((S.UtF + uTwave) * Cos(S.aT) + S.Wn * (1 - S.Az) + S.QsurY + S.FsupY - S.DR_Side * S.TL + S.DR_Side * S.TR) * Cos(S.anDIR) - S.UbF - S.SFX * Sin(S.anDIR) + (S.EiL - S.EiR) * S.DR_Side * Sin(S.anDIR)
        End Function

        ''' <summary>
        ''' Caches the trig values the force-balance routines use in place of an and FR; call it
        ''' again whenever an or FR change, or the balance runs on stale angles.
        ''' </summary>
        Public Sub SetCosAnSinAn()
            CosAn = Cos(an)
            SinAn = Sin(an)
            tanFR = Tan(FR)
        End Sub


        ''' <summary>
        ''' Solves the horizontal balance of the slice for the unknown inter-slice normal force on
        ''' one side from the known force on the other, then sets the matching shear to that normal
        ''' times MP_F_xR or MP_F_xL. tempCalcNbase is Cos(an) - mBase*Tan(FR)*Sin(an)/FS, and its
        ''' sign picks the branch. mBase scales every friction and cohesion term, so 0 removes base
        ''' strength.
        ''' </summary>
        Public Sub SetSliceForceBalance(ByRef mBase As Integer, ByRef tempFS As Double, ByRef SetLeftSideB As Boolean)
            'INPUT: SetLeftSideB sets the LEFT SIDE! Slices progress from the Left to the Right (high to low)
            'compute the normal forces:
            Dim tempCalcNbase As Double = CosAn - mBase * tanFR * SinAn / tempFS
            ' Despite the names, tempCalcUcAn is the cohesive force c*L/FS taken with SinAn and
            ' added to SUM_FY, while tempCalcUcSinAn is taken with CosAn and added to SUM_FX.
            Dim tempCalcUcAn As Double = mBase * c * L * SinAn / tempFS
            Dim tempCalcUcSinAn As Double = mBase * c * L * CosAn / tempFS
            Dim tn, Fbal As Double
            If tempCalcNbase > 0 Then
                tn = (SinAn + mBase * tanFR * CosAn / tempFS)
                ' Worked case: flat base (CosAn 1, SinAn 0), mBase 1, FS 1, c 0 and tanFR 0.5 give
                ' tempCalcNbase 1 and tn 0.5. With SUM_FX 10 and SUM_FY 100, Fbal = 10 + 100*0.5 =
                ' 60. With EiL = TL = 0 and MP_F_xR 0.2, EiR = 60/1.1 ≈ 54.5 and TR ≈ 10.9.
                Fbal = SUM_FX + tempCalcUcSinAn + (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    ' Solving for the left side rearranges the same equation, so Fbal is
                    ' subtracted and the divisor becomes 1 - tn*MP_F_xL; a product tn*MP_F_xL of
                    ' exactly 1 leaves no finite solution.
                    EiL = (EiR + TR * tn / tempCalcNbase - Fbal) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
            ElseIf tempCalcNbase < 0 Then
                tn = (SinAn + mBase * tanFR * CosAn / tempFS)
                ' With a negative denominator the vertical term is subtracted, so (SUM_FY +
                ' cohesion)*tn enters with the sign it would have over |tempCalcNbase|, while the
                ' shear terms TL*tn/tempCalcNbase and TR*tn/tempCalcNbase keep the raw negative
                ' divisor.
                Fbal = SUM_FX + tempCalcUcSinAn - (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    EiL = (EiR + TR * tn / tempCalcNbase - Fbal) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
            Else
                'in the unusual case where the base force is perfectly zero...
                Dim Nt As Double = (SUM_FY + tempCalcUcAn) / CosAn
                ' With a zero denominator the friction term cannot be divided through, so the
                ' vertical load is resolved with 1/CosAn and the unknown side is solved with
                ' Tan(an) computed directly rather than from the cached values.
                Fbal = SUM_FX + tempCalcUcSinAn + SinAn * Nt
                Try
                    If SetLeftSideB = False Then
                        EiR = (EiL - Tan(an) * TL - Fbal) / (1 - Tan(an) * MP_F_xR)
                    Else
                        EiL = (Fbal + EiR - Tan(an) * TR) / (1 + Tan(an) * MP_F_xL)
                    End If
                Catch ex As Exception
                    ' If the division throws, the unknown side's normal and shear are both reset
                    ' to zero.
                    If SetLeftSideB = False Then
                        EiR = 0
                        TR = 0
                    Else
                        EiL = 0
                        TL = 0
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Passive counterpart of SetSliceForceBalance: mBase multiplies SinAn inside tn rather
        ''' than the friction term, the cohesion term joined with SUM_FX has no mBase factor, and
        ''' the left-side solution adds Fbal. Unlike the active routine it also stores the base
        ''' normal N and mobilised base shear tB, but only when tempCalcNbase is positive.
        ''' </summary>
        Public Sub SetSliceForceBalancePassive(ByRef mBase As Integer, ByRef tempFS As Double, ByRef SetLeftSideB As Boolean)
            'INPUT: SetLeftSideB sets the LEFT SIDE! Slices progress from the Left to the Right (high to low)
            'compute the normal forces:
            Dim tempCalcNbase As Double = CosAn - mBase * tanFR * SinAn / tempFS
            Dim tempCalcUcAn As Double = mBase * c * L * SinAn / tempFS
            Dim tempCalcUcSinAn As Double = c * L * CosAn / tempFS
            Dim tn As Double = mBase * SinAn + tanFR * CosAn / tempFS
            Dim Fbal As Double
            If tempCalcNbase > 0 Then
                Fbal = SUM_FX + tempCalcUcSinAn + (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    EiL = (Fbal + EiR + TR * tn / tempCalcNbase) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
                ' N comes from vertical balance using the shears just set on both sides, and tB
                ' adds the cohesive part to N*tanFR/FS; a negative N is kept as is.
                N = (SUM_FY + tempCalcUcAn - TR + TL) / tempCalcNbase
                tB = tempCalcUcSinAn + N * tanFR / tempFS
            ElseIf tempCalcNbase < 0 Then
                Dim tDR As Double = tanFR
                ' A zero tanFR is replaced by 1 in tDR so the divisor tDIV still carries the
                ' tn/tempCalcNbase term.
                If tDR = 0 Then
                    tDR = 1
                End If
                Dim tDIV As Double = (1 + tn * tDR / tempCalcNbase) 'THIS IS THE DIRVISOR OF THE FLOW OF DIRECTION EQUATION.
                Fbal = (tempCalcUcSinAn + (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase) / tDIV 'DIRECTION ONLY (NO MAGNITUDE)
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    EiL = (Fbal + EiR + TR * tn / tempCalcNbase) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
                ' Fbal is then rebuilt from the full horizontal sum and replaced by its absolute
                ' value times 100, so its sign no longer follows the loads: a balance of -3 and
                ' one of 3 both become 300. The assignments after this set the final EiR/TR or
                ' EiL/TL.
                Fbal = SUM_FX + tempCalcUcSinAn + (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase
                Fbal = Math.Abs(Fbal) * 100
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    EiL = (EiR + TR * tn / tempCalcNbase + Fbal) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
            Else
                'in the unusual case where the base force is perfectly zero...
                Dim Nt As Double = (SUM_FY + tempCalcUcAn) / CosAn
                ' Same zero-denominator fallback as the active routine; N and tB are not updated
                ' in this branch.
                Fbal = SUM_FX + tempCalcUcSinAn + SinAn * Nt
                Try
                    If SetLeftSideB = False Then
                        EiR = (EiL - Tan(an) * TL - Fbal) / (1 - Tan(an) * MP_F_xR)
                    Else
                        EiL = (Fbal + EiR - Tan(an) * TR) / (1 + Tan(an) * MP_F_xL)
                    End If
                Catch ex As Exception
                    If SetLeftSideB = False Then
                        EiR = 0
                        TR = 0
                    Else
                        EiL = 0
                        TL = 0
                    End If
                End Try
            End If

        End Sub
        ''' <summary>
        ''' Same as SetSliceForceBalance, except that 2*Tside3D/MyWidth is added to c*L in both
        ''' cohesive terms. Example: c 10, L 2, Tside3D 5 and MyWidth 4 give 20 + 2.5 = 22.5. A zero
        ''' MyWidth makes both terms non-finite.
        ''' </summary>
        Public Sub SetSliceForceBalance3D(ByRef mBase As Integer, ByRef tempFS As Double, ByRef SetLeftSideB As Boolean, ByRef MyWidth As Double)
            'INPUT: SetLeftSideB sets the LEFT SIDE! Slices progress from the Left to the Right (high to low)
            'compute the normal forces:
            Dim tempCalcNbase As Double = CosAn - mBase * tanFR * SinAn / tempFS
            Dim tempCalcUcAn As Double = mBase * (c * L + 2 * Tside3D / MyWidth) * SinAn / tempFS
            Dim tempCalcUcSinAn As Double = mBase * (c * L + 2 * Tside3D / MyWidth) * CosAn / tempFS
            Dim tn, Fbal As Double
            If tempCalcNbase > 0 Then
                tn = (SinAn + mBase * tanFR * CosAn / tempFS)
                Fbal = SUM_FX + tempCalcUcSinAn + (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    EiL = (EiR + TR * tn / tempCalcNbase - Fbal) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
            ElseIf tempCalcNbase < 0 Then
                tn = (SinAn + mBase * tanFR * CosAn / tempFS)
                Fbal = SUM_FX + tempCalcUcSinAn - (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    EiL = (EiR + TR * tn / tempCalcNbase - Fbal) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
            Else
                'in the unusual case where the base force is perfectly zero...
                Dim Nt As Double = (SUM_FY + tempCalcUcAn) / CosAn
                Fbal = SUM_FX + tempCalcUcSinAn + SinAn * Nt
                Try
                    If SetLeftSideB = False Then
                        EiR = (EiL - Tan(an) * TL - Fbal) / (1 - Tan(an) * MP_F_xR)
                    Else
                        EiL = (Fbal + EiR - Tan(an) * TR) / (1 + Tan(an) * MP_F_xL)
                    End If
                Catch ex As Exception
                    If SetLeftSideB = False Then
                        EiR = 0
                        TR = 0
                    Else
                        EiL = 0
                        TL = 0
                    End If
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Passive equations with 2*Tside3D/MyWidth added to c*L; as in the 2D passive routine, the
        ''' cohesion term joined with SUM_FX carries no mBase.
        ''' </summary>
        Public Sub SetSliceForceBalancePassive3D(ByRef mBase As Integer, ByRef tempFS As Double, ByRef SetLeftSideB As Boolean, ByRef MyWidth As Double)
            'INPUT: SetLeftSideB sets the LEFT SIDE! Slices progress from the Left to the Right (high to low)
            'compute the normal forces:
            Dim tempCalcNbase As Double = CosAn - mBase * tanFR * SinAn / tempFS
            Dim tempCalcUcAn As Double = mBase * (c * L + 2 * Tside3D / MyWidth) * SinAn / tempFS
            Dim tempCalcUcSinAn As Double = (c * L + 2 * Tside3D / MyWidth) * CosAn / tempFS
            Dim tn As Double = mBase * SinAn + tanFR * CosAn / tempFS
            Dim Fbal As Double
            If tempCalcNbase > 0 Then
                Fbal = SUM_FX + tempCalcUcSinAn + (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    EiL = (Fbal + EiR + TR * tn / tempCalcNbase) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
                ' N and tB are stored only in this branch, from vertical balance with the current
                ' TL and TR.
                N = (SUM_FY + tempCalcUcAn - TR + TL) / tempCalcNbase
                tB = tempCalcUcSinAn + N * tanFR / tempFS
            ElseIf tempCalcNbase < 0 Then
                Dim tDR As Double = tanFR
                If tDR = 0 Then
                    tDR = 1
                End If
                Dim tDIV As Double = (1 + tn * tDR / tempCalcNbase) 'THIS IS THE DIRVISOR OF THE FLOW OF DIRECTION EQUATION.
                Fbal = (tempCalcUcSinAn + (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase) / tDIV 'DIRECTION ONLY (NO MAGNITUDE)
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    EiL = (Fbal + EiR + TR * tn / tempCalcNbase) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
                Fbal = SUM_FX + tempCalcUcSinAn + (SUM_FY + tempCalcUcAn) * tn / tempCalcNbase
                Fbal = Math.Abs(Fbal) * 100
                If SetLeftSideB = False Then
                    EiR = (Fbal + EiL + TL * tn / tempCalcNbase) / (1 + tn * MP_F_xR)
                    TR = EiR * MP_F_xR
                Else
                    EiL = (EiR + TR * tn / tempCalcNbase + Fbal) / (1 - tn * MP_F_xL)
                    TL = EiL * MP_F_xL
                End If
            Else
                'in the unusual case where the base force is perfectly zero...
                Dim Nt As Double = (SUM_FY + tempCalcUcAn) / CosAn
                Fbal = SUM_FX + tempCalcUcSinAn + SinAn * Nt
                Try
                    If SetLeftSideB = False Then
                        EiR = (EiL - Tan(an) * TL - Fbal) / (1 - Tan(an) * MP_F_xR)
                    Else
                        EiL = (Fbal + EiR - Tan(an) * TR) / (1 + Tan(an) * MP_F_xL)
                    End If
                Catch ex As Exception
                    If SetLeftSideB = False Then
                        EiR = 0
                        TR = 0
                    Else
                        EiL = 0
                        TL = 0
                    End If
                End Try
            End If

        End Sub
        'PASSIVE CRITERIA
        Private Sub Adjust_RTwallIntersection(ByRef R As MOD_RT_WALL.RT_Wall, ByRef Concrete() As MOD_Materials.StructuralMaterial, ByRef MyI As MODprojectInfo.ProjectInformation)
            ' When the base crosses the wall, cohesion on both soils is raised by the concrete Fc
            ' converted with ConvFY and ConvLD squared and multiplied by 5, and IntersectsRTwall
            ' is flagged. R.ConcMatIndex must index Concrete. Each call that finds a crossing adds
            ' the increment again, so two calls add it twice.
            If InterectsWithRTwall(R) = True Then
                Dim Creduction As Double 'Apply a small cohesion to the passive/
                Creduction = Concrete(R.ConcMatIndex).Fc * MyI.ConvFY * MyI.ConvLD ^ 2 * 5
                c1 += Creduction
                c2 += Creduction
                IntersectsRTwall = True
            End If
        End Sub


        Private Function InterectsWithRTwall(ByRef R As MOD_RT_WALL.RT_Wall) As Boolean
            Dim I As Integer

            ' Any runtime error jumps to the label and ends the function, returning False unless a
            ' crossing was already found.
            On Error GoTo InterectsWithRTwall_ERR

            Dim Ixs As Double
            Dim Izs As Double
            ' Tests the base segment (Xs1,Zs1)-(Xs2,Zs2) against each consecutive pair of wall
            ' points; the bound comes from R.y, so R.x needs at least as many entries.
            For I = 0 To R.y.GetUpperBound(0) - 1
                If LineSegmentsIntesect(Xs1, Zs1, Xs2, Zs2, R.x(I), R.y(I), R.x(I + 1), R.y(I + 1), Ixs, Izs) = True Then
                    ' A crossing whose x equals Xs2 is not counted, so a wall touching only the
                    ' base's Xs2 end does not mark the slice.
                    If Ixs <> Xs2 Then
                        InterectsWithRTwall = True
                        Exit For
                    End If
                End If
            Next I
            Exit Function
InterectsWithRTwall_ERR:
        End Function

        Public Function GetHoekBrownStrengthBase_SHEARONLY(ByRef tRES0 As Double, ByRef Nforce As Double, ByRef cTemp1 As Double, ByRef cTemp2 As Double) As Double
            ' cTemp1 and cTemp2 are outputs that start from c1 and c2, so a side not using
            ' Hoek-Brown reports its ordinary cohesion.
            cTemp1 = c1
            cTemp2 = c2
            Dim Use1 As Boolean
            ' Hoek-Brown strength applies to a side only when its SoilType is 5 and its
            ' HB_StrengthModel is at least 1; if neither side qualifies, the caller's tRES0 is
            ' returned untouched.
            If SoilType1 = 5 AndAlso HB_StrengthModel1 >= 1 Then
                Use1 = True
            End If
            Dim Use2 As Boolean
            If SoilType2 = 5 AndAlso HB_StrengthModel2 >= 1 Then
                Use2 = True
            End If
            If Use1 = False And Use2 = False Then
                Return tRES0
            End If
            If Use1 = True Then
                ' The base normal stress Nforce/L is split between the two soils in proportion to
                ' sveL and sveR. Example: sveL 30, sveR 10, Nforce 80 and L 2 give 30 for side 1
                ' and 10 for side 2. A sum sveL + sveR of zero gives NaN.
                Dim MyS31 As Double = (sveL / (sveL + sveR)) * Nforce / L 'propprtion the sigma3 and sigma1 strength to the appropriate side
                ' FR1 is zeroed on the slice itself, so this side carries all its strength as the
                ' cohesion returned by ReturnShearStrengthBase, and later reads of FR1 see zero.
                FR1 = 0
                cTemp1 = HoekBrownConverter.ReturnShearStrengthBase(Qu1, m_hb1, s_hb1, MyS31, GSI_1, HB_StrengthModel1, mi1, dhb1)
            End If
            If Use2 = True Then
                Dim MyS32 As Double = (sveR / (sveL + sveR)) * Nforce / L 'propprtion the sigma3 and sigma1 strength to the appropriate side
                FR2 = 0
                cTemp2 = HoekBrownConverter.ReturnShearStrengthBase(Qu2, m_hb2, s_hb2, MyS32, GSI_2, HB_StrengthModel2, mi2, dhb2)
            End If
            ' Shear-only strength is the average cohesion times base length, with no frictional
            ' term.
            Return 0.5 * (cTemp1 + cTemp2) * L
        End Function

        ''' <summary>
        ''' Passes each qualifying side to HoekBrownConverter.SetMohrCoulombFromS3 with myFR and
        ''' cTemp and returns cohesion plus friction. A side that does not qualify keeps c1 or c2
        ''' and whatever friction angle the caller passed in myFR1 or myFR2.
        ''' </summary>
        Public Function GetHoekBrownStrengthBase(ByRef tRES0 As Double, ByRef Nforce As Double, ByRef cTemp1 As Double, ByRef cTemp2 As Double, ByRef myFR1 As Double, ByRef myFR2 As Double) As Double
            cTemp1 = c1
            cTemp2 = c2
            Dim Use1 As Boolean
            If SoilType1 = 5 AndAlso HB_StrengthModel1 >= 1 Then
                Use1 = True
            End If
            Dim Use2 As Boolean
            If SoilType2 = 5 AndAlso HB_StrengthModel2 >= 1 Then
                Use2 = True
            End If
            If Use1 = False And Use2 = False Then
                Return tRES0
            End If
            If Use1 = True Then
                Dim MyS31 As Double = (sveL / (sveL + sveR)) * Nforce / L 'propprtion the sigma3 and sigma1 strength to the appropriate side
                HoekBrownConverter.SetMohrCoulombFromS3(myFR1, cTemp1, a_hb1, m_hb1, s_hb1, Qu1, MyS31, mi1)
            End If
            If Use2 = True Then
                Dim MyS32 As Double = (sveR / (sveL + sveR)) * Nforce / L 'propprtion the sigma3 and sigma1 strength to the appropriate side
                HoekBrownConverter.SetMohrCoulombFromS3(myFR2, cTemp2, a_hb2, m_hb2, s_hb2, Qu2, MyS32, mi2)
            End If
            ' Strength is the average cohesion times L plus the normal force times the average
            ' tangent, and a negative Nforce contributes no friction. Example: cohesions 10 and
            ' 20, L 2, Nforce 100 and tangents 0.5 and 0.7 give 30 + 60 = 90.
            Return 0.5 * (cTemp1 + cTemp2) * L + Max(Nforce, 0) * (0.5 * Tan(myFR1) + 0.5 * Tan(myFR2))
        End Function

    End Class

    Partial Public Class SoilNail
        Public Name As String
        Public TiebackIndex As Integer
        ''' <summary>
        ''' Ltotal is split into Lfree and Lfix; the parameterised constructor sets Lfree to 0, so
        ''' Lfix equals Ltotal.
        ''' </summary>
        Public Ltotal As Double
        Public Lfree As Double 'free length
        Public Lfix As Double 'fix length
        Public Angle As Double
        Public AnglePlate As Double
        'SOIL NAIL PARAMETERS
        Public S As Double
        Public Emat As Double
        Public IsPermanent As Boolean
        Public ExamineInternal As Boolean
        Public IncludeShear As Boolean
        'SOIL NAIL GEOMETRY:
        Public X As Double
        Public Z As Double
        Public X1 As Double '= Xstart
        Public Z1 As Double '= Zstart
        Public X2 As Double '= Xend
        Public Z2 As Double '= Zend
        Public nDIV As Double
        Public DL As Double
        ''' <summary>
        ''' Per-stage arrays; when the record is written, the upper bound of IsActive is taken as
        ''' the stage count for all of them.
        ''' </summary>
        Public IsActive() As Boolean
        Public UseCapacityLoss() As Boolean
        Public UsePercentageLoss As Boolean 'Only one set for all soil nails (this is probably a better approach)
        Public CapLoss() As Double 'this reduces the capacities by a percentage
        Public Tcorroded() As Double 'this reduces the capacities by a defined loss of steel capacity
        Public UseCustomCap() As Boolean
        Public CustomCap() As Double
        '** SOIL NAIL CALCULATION DATA
        Public Fx() As Double
        Public FxMAX() As Double 'This is for a global PLOT ONLY.
        Public Tc(,) As Double
        Public Tshear() As Double
        Public TshearMax() As Double
        Public XintShear() As Double
        Public ZintShear() As Double
        Public IintShear() As Double 'passive (0), or active (1)/ DOES NOT CHANGE WITH AN INDIVIDUAL LOAD CASE CHANGE
        Public XintShearMAX() As Double
        Public ZintShearMAX() As Double
        Public IintShearMAX() As Double 'passive (0), or active (1)/ DOES NOT CHANGE WITH AN INDIVIDUAL LOAD CASE CHANGE
        Public DRside() As Integer 'DRSIDE is +1 on the right side (active) and -1 on the left side
        Public Fi(,) As Double
        Public T(,) As Double
        Public M(,) As Double
        Public Xi() As Double
        Public Zi() As Double
        Public qU(,) As Double
        Public kS(,) As Double
        Public Lo(,) As Double
        Public pu(,) As Double    'unit length pu is x, z based
        Public SFu(,) As Double   'factor of safety (pu+/)/sigma1
        Public SFdistribute(,) As Double 'RESULT (distribution method in development)
        Public SFdistributeMOB(,) As Double 'RESULT for MoB Method in development
        Public FXmobilized(,) As Double 'X, Z
        Public MOB_Factor(,) As Double 'percentage
        Public IxxCalc() As Double
        Public SxxCalc() As Double
        Public Fhead() As Double
        Public FheadMax As Double 'Individual loadcase
        Public FheadMaxGlobal As Double
        Public StressCheck() As Double
        Public StressCheckGEO() As Double
        Public StressCheckSTR() As Double
        Public StressCheckSTRV() As Double
        Public StressCheckMax As Double
        Public StressCheckMaxSTR As Double
        Public StressCheckMaxSTRV As Double
        Public StressCheckMaxGEO As Double
        Public Pall() As Double
        Public Pult() As Double
        Public PallSTR() As Double
        Public PallGEO() As Double
        Public PultSTR() As Double
        Public PultSTRV() As Double
        Public MultSRT() As Double
        Public PultGEO() As Double
        Public FSgeoSKIN() As Double
        Public Rmax As Double
        Public Rmin As Double
        Public RmaxGlobal As Double
        Public RminGlobal As Double
        Public StressCheckMaxGlobal As Double
        Public StressCheckMaxSTRGlobal As Double
        Public StressCheckMaxGEOGlobal As Double
        Public iSTmaxCHK As Integer 'this is SnNfac(.. I . ..index for STmax
        Public iSTmaxSTR As Integer 'this is SnNfac(.. I . ..index for STmax
        Public iSTmaxGEO As Integer 'this is SnNfac(.. I . ..index for STmax
        Public FS_STR() As Double 'The active case always has the worst chance of causing a head pull-out since drilling, grouting, and pull tests to 1.25FS would have already ensured a FS for the passive condition.
        Public FS_GEO() As Double
        Public ConnectToFacing As Boolean '** EXPERIMENTAL. REQUIRES FACING ELEMENT TO ADJUST HEAD LOAD
        Public FacingIndex As Integer
        ' END SOIL NAIL CALCULATION DATA

        'Added July 4, 2013 for plate design
        Public UsePlate As Boolean
        Public PlateIndex As Integer 'a record of the plate used for this nail. The headload will be magnified by the plate design FS
        Public PlateBearingStrengthGEO() As Double
        Public PlateBearingStrengthSTR() As Double
        Public PlateBendingStrength() As Double
        Public PlateBendingM() As Double
        Public PlateRATM() As Double
        Public PlateRATP() As Double
        Public PlateRATMmax As Double
        Public PlateRATPmax As Double
        Public PlateRATMmaxGlobal As Double
        Public PlateRATPmaxGlobal As Double

        Public PlatePositionOption As Integer
        Public PlateConnectOffset As Double
        Public PlateConnectPosition As Dpoint
        Public PlateUseUserStrength As Boolean
        Public PlateUserStrength As Double
        Public PlatePunchingPerimeter() As Double
        Public PlatePunchingArea() As Double
        Public PlatePunchingDistance() As Double 'the punching distance
        'end plate design

        Public DetectPath As DetectionPath
        Public Sub New(ByRef nST As Integer, ByRef nACT As Integer, ByRef MyX As Double, ByRef MyZ As Double, ByRef MyX2 As Double, ByRef MyZ2 As Double, ByRef MyIndex As Integer, ByRef MyUnitSystem As Integer)
            X = MyX
            Z = MyZ
            X2 = MyX2
            Z2 = MyZ2
            ' Length is rounded to three decimals before Lfix is derived, so Lfree + Lfix equals
            ' the rounded value.
            Ltotal = CalcLtotal() : Ltotal = Math.Round(Ltotal, 3)
            Lfree = 0
            Lfix = Ltotal - Lfree
            SetAngle()
            TiebackIndex = MyIndex
            ' Per-stage input arrays are sized for nST before SetActiveFrom writes into them.
            RedimInputParameters(nST)
            nDIV = 10
            SetActiveFrom(nACT, nST, True, False) 'set active or passive from start to finish, include shear
            ' Defaults for S and DL depend on MyUnitSystem: the value 1 selects one pair, any
            ' other value the other.
            If MyUnitSystem = 1 Then
                S = 7
                DL = 0.5
            Else
                S = 1.8
                DL = 1 / 4
            End If
        End Sub
        ''' <summary>
        ''' The parameterless constructor leaves every array Nothing, so ToString on such an
        ''' instance fails at IsActive.GetUpperBound until the arrays are set.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Builds the nail's text record; since it takes ByRef parameters it is an overload, not an
        ''' override of Object.ToString. Lines end with vbCrLf and fields are separated by DIVS.
        ''' Values use VB's default conversions, so numbers follow the current culture.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            ' A blank name is replaced by a single space so the first line of the record is never
            ' empty; the stored Name itself is changed.
            If Name = "" Then Name = " "
            Dim Ts As String = Name & vbCrLf
            Ts = Ts & TiebackIndex & DIVS & Ltotal & DIVS & Lfree & DIVS & Lfix & DIVS & Angle & DIVS & S & DIVS & IsPermanent & DIVS & ExamineInternal & DIVS & IncludeShear & DIVS
            Ts = Ts & X & DIVS & Z & DIVS & X1 & DIVS & Z1 & DIVS & X2 & DIVS & Z2 & DIVS & nDIV & DIVS & DL & vbCrLf
            Ts = Ts & UsePercentageLoss & vbCrLf
            ' Optional blocks are written only when MyVER is at or above their thresholds, so any
            ' parser must apply the same thresholds to stay aligned with the fields.
            If MyVER >= 8.191 Then
                Ts = Ts & AnglePlate & vbCrLf
            End If
            Dim I As Integer
            ' nST is the upper bound of IsActive, so nST + 1 per-stage lines follow the count
            ' line. RedimInputParameters is called with it before the arrays are read, so writing
            ' the record also resizes.
            Dim nST As Integer = IsActive.GetUpperBound(0)
            Ts = Ts & nST & vbCrLf
            RedimInputParameters(nST)
            For I = 0 To nST
                Ts = Ts & IsActive(I) & DIVS & UseCapacityLoss(I) & DIVS & CapLoss(I) & DIVS & Tcorroded(I) & DIVS & UseCustomCap(I) & DIVS & CustomCap(I) & vbCrLf
            Next I
            If MyVER >= 9.04 Then
                Ts = Ts & UsePlate & DIVS
                Ts = Ts & PlateIndex & DIVS
                Ts = Ts & PlatePositionOption & DIVS
                Ts = Ts & PlateConnectOffset & DIVS
                Ts = Ts & PlateUseUserStrength & DIVS
                Ts = Ts & PlateUserStrength & vbCrLf
            End If
            If MyVER >= 9.041 Then
                ' The connection point is written as its X and Y, followed by the facing link, on
                ' one line.
                Ts = Ts & PlateConnectPosition.X & DIVS & PlateConnectPosition.Y & DIVS & ConnectToFacing & DIVS & FacingIndex & vbCrLf
            End If
            Return Ts
        End Function
    End Class
#End Region

End Module
