Option Strict Off

Partial Module MOD_Concrete

#Region "Concrete beam flexure capacity"
    Public Function I_rect(MyW As Double, MyH As Double) As Double
        I_rect = 1 / 12 * MyW * MyH ^ 3
    End Function
    Public Function A_Tbeam(B As Double, Bw As Double, Tf As Double, D As Double) As Double
        'Gross area of a Tbeam
        A_Tbeam = B * Tf + (D - Tf) * Bw
    End Function
    Public Function I_Tbeam(B As Double, Bw As Double, Tf As Double, D As Double) As Double
        'Moment of inerita of a T beam.
        Dim Af As Double = B * Tf
        Dim Aw As Double = Bw * (D - Tf)
        Dim Yc As Double = (Af * (D - Tf / 2) + Aw * (D - Tf) / 2) / (Af + Aw)
        I_Tbeam = I_rect(B, Tf) + Af * (D - Tf / 2 - Yc) ^ 2 + I_rect(Bw, D - Tf) + Aw * ((D - Tf) / 2 - Yc) ^ 2
    End Function
    Public Function Mn_Conc_Rect(ByRef SL_1 As MOD_ConcreteSections.ConcreteSection, TopM As Boolean, ByRef PHI_M As Double, ByRef MyU As Integer) As Double
        Dim OptionEffectiveDepth As Boolean = True
        Dim C1 As Double
        Dim a As Double
        Dim C As Double
        Dim FF As Double
        Dim T As Double
        Dim n As Double
        Dim Fc2 As Double
        Dim Asteel1 As Double
        Dim Asteel2 As Double
        Dim q As Double
        Dim StrainC As Double
        Dim e2 As Double
        Dim Yc_Ps As Double
        Dim Yt_Pst As Double
        Dim Yt_Psc As Double
        Dim ConvVar As MOD_ConcreteSections.ConcreteSection
        Dim tempunitX As ModMain.UnitConversion
        Dim useDepth As Integer = 0 'used in negative bypass of using the effective depth
        ConvVar = New MOD_ConcreteSections.ConcreteSection(ChildClass_Type:=useDepth)
        'build the nominal moment capacity
        tempunitX = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
        ' ModifyUnits acts on ConvVar, not SL_1, so the caller's section keeps its units. Only MyU
        ' above 1 triggers the conversion.
        SL_1.Copy(ConvVar)
        If MyU > 1 Then
            ConvVar.ModifyUnits(tempunitX, False) 'go to inches.
        End If
        Try
            With ConvVar
                ' This is the modular ratio Es/Ec, with Es = 29000 ksi and Ec = 57000 sqrt(f'c in
                ' psi) converted to ksi. f'c = 4 ksi gives Ec of about 3605 ksi and n of about
                ' 8.04.
                n = 29000 / (57000 * Math.Sqrt(.Fc * 1000) / 1000)  ' Modular ratio between Steel and concrete
                If SL_1.UseSingleLayer = False Then 'ductile design
                    Select Case TopM
                        ' OptionEffectiveDepth is always True, so this case is TopM = True.
                        Case OptionEffectiveDepth 'Top is in tension. That is postive moment
                            Asteel1 = .RStop(0).Ast 'Steel in tension TOP steel. Is used for the concrete make up.
                            Asteel2 = .RSbot(0).Ast    'Steel in compression
                            Yc_Ps = .H - .RStop(0).C 'Effective depth of compression steel
                            Yt_Pst = .RSbot(0).C    'Effective depth tensile Steel
                        Case Else  'compression is on top
                            Asteel1 = .RSbot(0).Ast    'tension
                            Asteel2 = .RStop(0).Ast    'compression
                            Yc_Ps = .H - .RSbot(0).C  'Effective depth of compression steel
                            Yt_Pst = .RStop(0).C      'Effective depth tensile Steel
                    End Select
                Else 'brittle style is typical for precast
                    Asteel1 = .RStop(0).Ast
                    Asteel2 = 0 'nothing on the BOTTOM that can be used to find the compression in the blocl assuming
                    Select Case TopM
                        Case OptionEffectiveDepth
                            Yc_Ps = .H - .RStop(0).C
                            Yt_Pst = .RStop(0).C
                        Case ELSE
                            Yt_Pst = .H - .RStop(0).C
                            Yc_Ps = .RStop(0).C
                    End Select

                End If
                'find the neutral axis
                Asteel2 = Asteel2 * (n - 1) / n
                ' Asteel2 has already been reduced by (n-1)/n for the displaced concrete. This is
                ' the discriminant of Bf*a^2 + 2n(As1+As2)a - 2n(Yc_Ps*As1 + Yt_Pst*As2) = 0, and
                ' the next line keeps the positive root.
                FF = (2 * n * (Asteel1 + Asteel2)) ^ 2 + 4 * .Bf * 2 * n * (Yc_Ps * Asteel1 + Yt_Pst * Asteel2)
                a = (-2 * n * (Asteel1 + Asteel2) + Math.Sqrt(FF)) / (2 * .Bf)
                'check the tension strains in the concrete
                Fc2 = .Fy / 29000
                e2 = Fc2
                ' This is the extreme-fibre concrete strain when the tension steel is exactly at
                ' yield, by similar triangles: a/(Yc_Ps - a) times the yield strain.
                Yt_Psc = a * Fc2 / (Yc_Ps - a)
                StrainC = Fc2 * (a - Yt_Pst) / (Yc_Ps - a)
                ' Cases are tried in order: steel yields first, concrete reaches 0.003 first, then
                ' the other steel layer governs. If none fits, all steel is taken at yield.
                If StrainC <= e2 And Yt_Psc <= 0.003 Then 'everything works! section is yielding!
                    C = Asteel1 * .Fy
                    T = Asteel2 * .Fy * StrainC / e2
                    'FORCE AND MOMENT ACTION: determine effective depth
                    C1 = 0.85 * a
                    ' Concrete force is 0.85 f'c times Bf times a 0.85a block, scaled by the ratio
                    ' of the actual extreme strain to 0.003.
                    FF = Yt_Psc / 0.003 * (C1 * 0.85 * .Fc * .Bf)
                Else 'Set the concrete at maximum allowable strain and find the strain in the steel
                    Yt_Psc = 0.003
                    Fc2 = Yt_Psc * (Yc_Ps - a) / a
                    StrainC = Yt_Psc * (a - Yt_Pst) / a
                    If StrainC <= e2 And Fc2 <= e2 Then
                        C = Fc2 * Asteel1 * .Fy / e2
                        T = Asteel2 * .Fy * StrainC / e2
                        C1 = 0.85 * a
                        FF = Yt_Psc / 0.003 * (C1 * 0.85 * .Fc * .Bf)
                    Else    'the neutral axist is wrong! Assume the bottom of the rectangle (shouldn't happen)
                        StrainC = e2
                        Fc2 = (Yc_Ps - a) * StrainC / (a - Yt_Pst)
                        Yt_Psc = a * StrainC / (a - Yt_Pst)
                        If Fc2 <= e2 And Yt_Psc <= 0.003 Then
                            C = Fc2 * Asteel1 * .Fy / e2
                            T = Asteel2 * .Fy * StrainC / e2
                            C1 = 0.85 * a
                            FF = Yt_Psc / 0.003 * (C1 * 0.85 * .Fc * .Bf)
                        Else 'Everthing is yielding Bottom is in tension!
                            C = Asteel1 * .Fy
                            ' Here C1 is the stress-block depth that balances the tension steel
                            ' force at yield.
                            C1 = C / (.Bf * 0.85 * .Fc)
                            FF = C
                            T = 0
                        End If
                    End If
                End If
                'moment diagram
                q = C * (Yc_Ps - a) + (a - Yt_Pst) * T + FF * (a - C1 / 2)
                q = q / 12
            End With
        Catch ex As Exception
        End Try

        ' Converts back to the caller's units before PHI_M is applied. Any exception above leaves
        ' q at zero, so the result is zero.
        q *= (1 / tempunitX.M)
        Mn_Conc_Rect = PHI_M * q

    End Function
    Public Function W_Slab(ByRef S As MOD_ConcreteSections.ConcreteSection, MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef g As Double) As Double
        Dim gg As Double = MyI.ConvLD ^ 2

        Dim ggg As Double

        'normallly kips/in/in = lb/in/in
        'need Kips/ft/ft

        ggg = g

        Dim Area As Double = S.A

        ' S.A is used unless the type is a rectangle or a T shape; T shapes pass Tw as the web
        ' width.
        Select Case S.Type
            Case ModMain.SectionType.Rectangle
                Area = S.H * S.Bf
            Case ModMain.SectionType.Tbeam, ModMain.SectionType.DoubleTbeam, ModMain.SectionType.LeftExTbeam, ModMain.SectionType.RightExTbeam
                Area = MOD_Concrete.A_Tbeam(S.Bf, S.Tw, S.Tf, S.H)
        End Select

        ' Dividing by ConvLD squared converts the area to the load units.
        W_Slab = Area * ggg / gg
    End Function
    Public Function Ieff_ConcRect(ByRef S As MOD_ConcreteSections.ConcreteSection, Esteel As Double, M As Double, ByRef MyU As Integer, ByRef Utemp As ModMain.UnitConversion) As Double
        Dim Iuncrack As Double
        Dim Mcr As Double
        Dim Icr As Double
        Dim tempyc As Double
        Dim morcha As Double
        Dim MomCon As MOD_ConcreteSections.ConcreteSection
        Dim useDepth As Integer = 0
        MomCon = New MOD_ConcreteSections.ConcreteSection(ChildClass_Type:=useDepth)
        ' The copy into MomCon must come before ModifyUnits, because MomCon.Copy(S) at the end is
        ' what returns S to the caller's units.
        If MyU >= 2 Then
            S.Copy(MomCon) 'copy out original reinforcing layers
            Esteel = Esteel * Utemp.E
            M = M * Utemp.M
            S.ModifyUnits(Utemp, False) 'go to inches.
        End If

        'use a rectangular section
        Try
            Iuncrack = I_RectBeamUncracked(S, Esteel, tempyc)
            morcha = I_rect(S.Bf, S.H)
            ' Cracking moment is fr*Ig/(h/2), with fr = 7.5 sqrt(f'c psi)/1000 in ksi and Ig taken
            ' from the plain rectangle without steel; /12 turns kip-in into the kip-ft of M.
            Mcr = morcha * Math.Sqrt(S.Fc * 1000) * 7.5 / (1000 * S.H / 2) / 12
            If Math.Abs(M) <= Mcr Then
                Ieff_ConcRect = morcha
            Else
                'compressed in bottom
                Try
                    ' Non-negative M uses the bottom-cracked section; negative M uses the
                    ' top-cracked section.
                    If M >= 0 Then
                        Icr = I_RectCrackBot(S, Esteel)
                    Else
                        Icr = I_RectCrackTOP(S, Esteel)
                    End If
                    ' Interpolates by (Mcr/|M|)^3: at |M| = 2 Mcr the weights are 0.125 on the
                    ' gross and 0.875 on the cracked inertia. If the cracked routine returns zero,
                    ' only the first term remains.
                    Ieff_ConcRect = (Mcr / Math.Abs(M)) ^ 3 * morcha + (1 - (Mcr / Math.Abs(M)) ^ 3) * Icr
                    Ieff_ConcRect = Math.Min(Ieff_ConcRect, morcha)
                Catch ex As Exception
                    Ieff_ConcRect = 0
                End Try
            End If
        Catch ex As Exception
            Ieff_ConcRect = 0
        End Try
        If MyU >= 2 Then
            MomCon.Copy(S)
            ' Converts the inertia back to the caller's units.
            Ieff_ConcRect *= UnitConvert(0).I / UnitConvert(MyU - 1).I
        End If
    End Function
    Public Function I_RectBeamUncracked(ByRef S As MOD_ConcreteSections.ConcreteSection, Esteel As Double, ByRef Yc As Double) As Double
        Dim m As Double
        Dim b As Double
        Dim h As Double

        Dim yt As Double
        Dim At As Double

        Dim yb As Double
        Dim Ab As Double

        Dim Ics As Double


        m = Esteel / S.E
        h = S.H
        b = S.Bf
        yt = S.RStop(0).C
        yb = S.RSbot(0).C
        At = S.RStop(0).Ast
        Ab = S.RSbot(0).Ast


        ' First moment about the bottom face. Each steel layer adds (m-1) times its area for the
        ' concrete it displaces, with the top layer at h - yt and the bottom layer at yb.
        Dim Q As Double = b * h * h / 2 + At * (m - 1) * (h - yt) + Ab * (m - 1) * (yb)
        Dim a As Double = b * h + At * (m - 1) + Ab * (m - 1)

        'find yc
        Try
            Yc = Q / a
        Catch ex As Exception
            Yc = h / 2
        End Try


        ' Concrete inertia about the centroid, as two rectangles meeting there. With no steel, b =
        ' 12 and h = 24 give Yc = 12 and 13824, equal to b h^3/12.
        Ics = b * Yc ^ 3 / 3 + b * (h - Yc) ^ 3 / 3

        I_RectBeamUncracked = (m - 1) * (Ab * (Yc - yb) ^ 2 + At * (h - yt - Yc) ^ 2) + Ics

    End Function
    Public Function M_CrackedRectBeam(ByRef S As MOD_ConcreteSections.ConcreteSection, Esteel As Double, M As Double) As Double
        'Note: Tensile reinforcing is ignored here.
        Dim UncrackI As Double
        ' This holds the modulus of rupture 7.5 sqrt(f'c psi) in ksi, not a moment; f'c = 4 ksi
        ' gives about 0.474 ksi.
        Dim Mcr As Double = Math.Sqrt(S.Fc * 1000) * 7.5 / 1000
        Dim Yc As Double
        UncrackI = I_RectBeamUncracked(S, Esteel, Yc)
        'twelve added since Mcr, is in feet while Icr, is in inches.
        If M >= 0 Then 'in the baseline direction
            Try
                ' Non-negative M divides by Yc, the distance from the bottom face; the negative
                ' case divides by the distance to the top face.
                M_CrackedRectBeam = UncrackI * Mcr / Yc / 12
            Catch ex As Exception
                M_CrackedRectBeam = 0
            End Try
        Else 'in the opposite direction!
            Try
                M_CrackedRectBeam = UncrackI * Mcr / (S.H - Yc) / 12
            Catch ex As Exception
                M_CrackedRectBeam = 0
            End Try
        End If

    End Function
    Public Function I_RectCrackBot(ByRef S As MOD_ConcreteSections.ConcreteSection, Esteel As Double) As Double
        Dim Yc As Double
        Dim Yt As Double
        Dim Yt_bot As Double
        Dim Yt_top As Double
        Dim b As Double

        Dim At As Double
        Dim Ab As Double

        'assume a bottom crack!
        Yt_bot = S.RSbot(0).C
        Yt_top = S.RStop(0).C
        Yt = S.H - Yt_bot  'distance to the neutral axis
        b = S.Bf
        At = S.RStop(0).Ast 'compressed top steel. Ignore for extra stiffness
        Ab = S.RSbot(0).Ast 'tensile Steel at the bottom

        Dim z As Double = Esteel / S.E
        Dim Yc1 As Double, Yc2 As Double
        'Solve for the neutral axis! Cracking at the bottom is assumed as a default.
        'reaches the local nuetral axis at the top of the section.
        Dim PA As Double = b / 2  'UNITS: in^2
        ' Neutral-axis depth from the top solves b/2 c^2 + [(z-1)At + z Ab] c - [(z-1)At*Yt_top +
        ' z Ab*Yt] = 0.
        Dim PB As Double = (z - 1) * At + z * Ab  'UNITS: in^2
        Dim PC As Double = -(z - 1) * Yt_top * At - z * Ab * Yt  'UNITS: in^3
        If Mod_Math.Solve_Quadratic(Yc1, Yc2, PA, PB, PC) = True Then
            ' The larger root is used. With no real root, or a negative one, the function returns
            ' its default of zero.
            Yc = Math.Max(Yc1, Yc2)
            If Yc >= 0 Then
                Dim PartA As Double = b * Yc ^ 3 / 3
                Dim PartB As Double = (z - 1) * At * (Yc - Yt_top) ^ 2
                Dim PartC As Double = z * Ab * (Yt - Yc) ^ 2
                I_RectCrackBot = PartA + PartB + PartC
                I_RectCrackBot = Math.Max(I_RectCrackBot, 0)
            End If
        End If
    End Function
    Public Function I_RectCrackTOP(ByRef S As MOD_ConcreteSections.ConcreteSection, Esteel As Double) As Double
        Dim Yc As Double
        Dim Yt As Double
        Dim Yt_bot As Double
        Dim Yt_top As Double
        Dim b As Double

        Dim At As Double
        Dim Ab As Double

        Yt_top = S.RStop(0).C
        Yt_bot = S.RSbot(0).C
        Yt = S.H - Yt_top  'distance to the neutral axis
        b = S.Bf
        ' Roles are mirrored from I_RectCrackBot: At is the bottom layer in compression and Ab the
        ' top layer in tension.
        At = S.RSbot(0).Ast
        Ab = S.RStop(0).Ast

        Dim z As Double = Esteel / S.E
        Dim Yc1 As Double, Yc2 As Double
        Dim PA As Double = b / 2  'UNITS: in^2
        Dim PB As Double = (z - 1) * At + z * Ab  'UNITS: in^2
        Dim PC As Double = -(z - 1) * Yt_bot * At - z * Ab * Yt  'UNITS: in^3
        If Mod_Math.Solve_Quadratic(Yc1, Yc2, PA, PB, PC) = True Then
            Yc = Math.Max(Yc1, Yc2)
            If Yc >= 0 Then
                Dim PartA As Double = b * Yc ^ 3 / 3
                Dim PartB As Double = (z - 1) * At * (Yc - Yt_bot) ^ 2
                Dim PartC As Double = z * Ab * (Yt - Yc) ^ 2
                I_RectCrackTOP = PartA + PartB + PartC
                I_RectCrackTOP = Math.Max(I_RectCrackTOP, 0)
            End If
        End If
    End Function
    Public Function X_PLCentroid_Rect(ByRef S As MOD_ConcreteSections.ConcreteSection) As Double
        'Determines the location of centroid of plastic stresses with respect to T.
        Dim C1 As Double
        Dim C2 As Double
        Dim C3 As Double

        C1 = S.RStop(0).Ast * S.Fy 'steel
        C2 = 0.85 * S.Fc * S.H * S.Bf  'concrete
        C3 = S.RSbot(0).Ast * S.Fy

        ' Lever arms are measured from the bottom steel, so the bottom steel force C3 enters only
        ' the denominator.
        X_PLCentroid_Rect = (C1 * (S.H - S.RStop(0).C - S.RSbot(0).C) + C2 * (S.H / 2 - S.RSbot(0).C)) / (C1 + C2 + C3)

    End Function
    Public Function eB_RectCol(ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef Pb As Double, ByRef Mb As Double) As Double
        'Determines the balanced condition for a rectangular reinforced section as controlled by the top of the compresion block reaches the balance point.
        'Left Ttop, Bottom, Rtop, bottom face
        Dim AtL As Double = S.RSbot(0).Ast
        Dim Atr As Double = S.RStop(0).Ast
        Dim PC As Double
        Dim PSL As Double
        Dim TL As Double = S.RSbot(0).Ast * S.Fy  'force in the bottom steel
        Dim DB As Double = S.H - S.RSbot(0).C
        Dim DT As Double = S.RStop(0).C
        Dim YP As Double = X_PLCentroid_Rect(S)  'plastic centroid of stress block
        Dim YC As Double
        ' β1 is fixed at 0.85 here, while Pn_RegionII_RectConc takes it from CONC_B1.
        Dim B1 As Double = 0.85
        Dim ey As Double = S.Fy / 29000
        Dim Cy As Double = 29000
        'Balance point!
        YC = (87000 * DB) / (S.Fy * 1000 + 87000)
        Dim C As Double = YC * B1  'depth of the compression block
        'Base point
        PC = 0.85 * S.Fc * S.Bf * B1 * YC  'concrete force
        ' Top steel stress follows strain compatibility, capped at yield, less 0.85 f'c for the
        ' displaced concrete.
        PSL = (Math.Min(((YC - S.RStop(0).C) * 0.003 / YC), ey)) * Cy * Atr - (0.85 * S.Fc * Atr)  'force in the top steel
        Pb = PC + PSL - TL
        ' Eccentricity is measured from the plastic centroid. A zero Pb gives an infinite or
        ' undefined double rather than an exception.
        Dim eB As Double = (PC * (DB - C / 2 - YP) + PSL * (DB - DT - YP) + TL * YP) / Pb
        'Moment
        Mb = Pb * eB / 12
        'YC is the ultimate neutral axis distance for a balanced point.
        eB_RectCol = eB
    End Function
    Public Function Pu_RectSlab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef M As Double, ByRef P As Double, ByRef Mu As Double, ByRef MyU As Integer) As Double
        Dim ecc As Double
        Dim PHI_M As Double = 0.9
        Dim PHI_P As Double = 0.9
        Dim tempnt As Double
        Dim ConvVar As MOD_ConcreteSections.ConcreteSection
        Dim Mx As Double
        Dim Mux As Double
        Dim Px As Double
        Dim tempunitX As ModMain.UnitConversion
        Dim useDepth As Integer = 0
        Dim pna As Double

        ConvVar = New MOD_ConcreteSections.ConcreteSection(ChildClass_Type:=useDepth)
        S.Copy(ConvVar)

        'Change the units and build a temp section
        'make sure that M and P are in base units (Kips - Feet)
        Mx = M
        Mux = Mu
        Px = P
        If MyU >= 2 Then
            tempunitX = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(MyU - 1), ModMain.UnitConvert(0))
        End If
        'if not the base unit then we conver.
        If MyU >= 2 Then
            'maybe a problem here.
            ConvVar.ModifyUnits(tempunitX, False)
            Mx *= tempunitX.M
            Mux *= tempunitX.M
            Px *= tempunitX.F
        End If


        Try
            X_PLCentroid_Rect(ConvVar)
            If P <> 0 Then
                ' Mx/Px in feet times 12 gives inches. When P is zero and M is not, ecc keeps its
                ' default of zero.
                ecc = (Mx / Px) * 12	 'POSITIVE indicates LEFT compression NEGATIVE Indicates RIGHT Compression
            ElseIf (P = 0 And M = 0) Then
                ecc = 0
            End If
            ' Mux is passed by reference and overwritten here with the nominal moment, which is
            ' then factored below.
            pna = Pn_RectConc(ConvVar, ecc, Mux, tempnt)
            ' The factor from the tensile strain is applied to both force and moment.
            PHI_M = F_Conc(tempnt, 0)
            PHI_P = PHI_M
            Pu_RectSlab = pna * PHI_M
            Mux *= PHI_P
        Catch ex As Exception
        End Try

        'return things to the base untis.
        If MyU >= 2 Then
            Mux = Mux * UnitConvert(0).M / UnitConvert(MyU - 1).M
            Pu_RectSlab *= UnitConvert(0).F / UnitConvert(MyU - 1).F
        End If
        Mu = Mux
    End Function
    Public Function Pn_RectConc(ByRef S As MOD_ConcreteSections.ConcreteSection, e As Double, ByRef Mn As Double, ByRef et As Double) As Double
        Dim eB As Double
        Dim PnI As Double
        Dim PnII As Double
        Dim BasePb As Double
        Dim BaseMb As Double
        'pure comp. no bending

        PnI = Pn_RegionI_RectConc(S)
        'no bending
        et = 0  'gross I will set this to zero!
        'check to see what controls
        eB = eB_RectCol(S, BasePb, BaseMb)
        ' An eccentricity below balanced is compression-controlled, above it is
        ' tension-controlled, and an exact match returns the balanced point.
        If e < eB Then
            PnII = Pn_RegionII_RectConc(S, e, Mn, et)
            ' Capacity never exceeds pure compression; Mn is recomputed at that capped load.
            If PnII > PnI Then
                PnII = PnI
                Mn = PnI * e / 12
            End If
            Pn_RectConc = PnII
        ElseIf e > eB Then 'PURE TENSION IS TOO BIG. It is not possible.
            Pn_RectConc = Pn_RegionIII_RectConc(S, e, Mn)
            ' 0.006 exceeds 0.005, so F_Conc gives 0.9 for every tension-controlled result.
            et = 0.006
            If Pn_RectConc > PnI Then
                Pn_RectConc = PnI
                Mn = PnI * e / 12
            End If
        Else
            Pn_RectConc = BasePb
            Mn = BaseMb
        End If
    End Function
    Public Function Pn_RegionI_RectConc(ByRef S As MOD_ConcreteSections.ConcreteSection) As Double
        'Pure Concrete compression
        Pn_RegionI_RectConc = 0.85 * S.Fc * (S.Bf * S.H - S.RSbot(0).Ast - S.RStop(0).Ast) + S.Fy * (S.RSbot(0).Ast + S.RStop(0).Ast)
    End Function
    Public Function Pn_RegionII_RectConc(ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef e As Double, ByRef Mn As Double, ByRef eT As Double) As Double
        'Compression controls! Bottom compression. R & L Tension
        Dim esu As Double = 0.003 'maximum compress
        Dim B1 As Double = 0.85
        Dim Astop As Double
        Dim D1 As Double
        Dim D2 As Double
        Dim Ys1 As Double
        Dim Es As Double = 29000
        Dim Ffs1 As Double
        Dim Ffs2 As Double
        Dim Fe1 As Double = 0.1
        Dim Cc As Double
        Dim B As Double
        Dim A As Double
        Dim C As Double
        Dim Pn As Double
        'effective depths top and bottom of the slab
        Dim DB As Double = S.H - S.RSbot(0).C
        Dim DT As Double = S.RStop(0).C
        Dim TryB1 As Boolean = False
        B1 = CONC_B1(S.Fc)
        Ys1 = X_PLCentroid_Rect(S)  ' center to center distance
        Astop = S.RStop(0).Ast * (S.Fy - 0.85 * S.Fc)
        C = Astop * (DB - DT - Ys1 - e)
        A = 0.85 * S.Fc * (B1) * S.Bf
        B = Es * S.RSbot(0).Ast * esu * (Ys1 + e)
        Cc = (-A * B1 / 2)
        D1 = DB - Ys1 - e
        D2 = (A * D1)
        Ffs1 = C - B
        Ffs2 = (B * DB)
        ' Dividing every coefficient by the old cubic coefficient makes the leading term exactly 1
        ' for CUBIC_Bisect.
        A = Cc
        Cc = Cc / A
        D2 = D2 / A
        Ffs1 = Ffs1 / A
        Ffs2 = Ffs2 / A
        'depths
        Fe1 = Math.Max(Fe1, DB / 500)
        'Perform the Cubic solve using ak + b
        Ys1 = Mod_Math.CUBIC_Bisect(0, DB, Fe1, Cc, D2, Ffs1, Ffs2, TryB1)
        If TryB1 = True Then
            ' Bottom steel strain comes from a linear profile with 0.003 at the compression face;
            ' Ys1 = 5 and DB = 20 give 0.009.
            eT = esu * (DB - Ys1) / Ys1
            Fe1 = S.RSbot(0).Ast * Es * eT
            Pn = 0.85 * S.Fc * (B1) * S.Bf * Ys1 + Astop - Fe1
            Mn = Pn * e / 12
        Else 'outside appropriate h+-tolerance my try again with a pure compression
            ' With no root in range, pure compression capacity is used and Mn follows from e.
            Pn = Pn_RegionI_RectConc(S)
            Mn = e * Pn / 12
        End If
        Pn_RegionII_RectConc = Pn
    End Function
    Public Function Pn_RegionIII_RectConc(ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef e As Double, ByRef Mn As Double) As Double
        'Tension controls! Bottom tension. R & L Compression
        Dim FF As Double
        Dim tE As Double
        Dim tT As Double
        Dim tC As Double
        Dim dP As Double
        'effective depths top and bottom of the slab
        Dim DB As Double = S.H - S.RSbot(0).C
        Dim DT As Double = S.RStop(0).C
        Dim CC0 As Double
        CC0 = X_PLCentroid_Rect(S)
        tE = S.Fy / (0.85 * S.Fc)
        tT = S.RSbot(0).Ast / (S.Bf * DB)
        tC = S.RStop(0).Ast / (S.Bf * DB)
        dP = CC0 + e
        ' Closed-form root of tension-controlled equilibrium. tE is fy/(0.85 f'c), tT and tC are
        ' the bottom and top steel ratios over Bf*DB, and dP is the eccentricity measured from the
        ' bottom steel.
        FF = tC * (tE - 1) - tT * tE + (1 - dP / DB)
        Dim D1 As Double = (1 - dP / DB) ^ 2
        Dim D2 As Double = 2 * ((dP / DB) * (tT * tE - tC * tE + tC) + tC * (tE - 1) * (1 - (DT / DB)))
        ' A negative discriminant is clamped to zero so Sqrt never yields NaN.
        Pn_RegionIII_RectConc = 0.85 * S.Fc * S.Bf * DB * (FF + Math.Sqrt(Math.Max(D1 + D2, 0)))
        Mn = Pn_RegionIII_RectConc * e / 12

    End Function
    Public Function Mu_RectConc(ByRef S As MOD_ConcreteSections.ConcreteSection, Paxial1 As Double, BotR As Boolean, ByRef MyU As Integer, ByRef PHI_M As Double) As Double
        'determines the ultimate moment that can be applied to a concrete column
        Dim ecc As Double
        ' PnMax is declared as Object; Option Strict Off lets the numeric comparison below bind at
        ' run time.
        Dim PnMax As Object
        'finds the E for the highest PnMax = Pn_RegionIII_RectConc
        Dim PnA As Double = Paxial1
        Dim tempnt As Double = 0.9
        Dim tempPHI_P As Double = 0.9
        Dim ConvVar As MOD_ConcreteSections.ConcreteSection
        Dim tempntd As Double
        Dim etb As Double
        Dim tempunitX As ModMain.UnitConversion
        Dim useDepthA As Integer = 0
        Dim ccol As MOD_ConcreteSections.ConcreteSection

        ConvVar = New MOD_ConcreteSections.ConcreteSection(ChildClass_Type:=useDepthA)
        'build the nominal moment capacity
        'if the units are correct
        tempunitX = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
        PnA *= tempunitX.F


        S.Copy(ConvVar)
        'Change the units and build a temp section
        'make sure that M and P are in base units (Kips - Feet)
        ConvVar.ModifyUnits(tempunitX, False)
        'maybe a problem here.

        PnA = Math.Round(PnA, 3)

        Try
            tempntd = 0.005 'this way we get maximum tensile reinforcing. WE load the beam to MAX_Pnd
            ' The third argument of Pn_RectConc receives the nominal moment and the fourth the
            ' tensile strain. So etb holds a moment here, and tempntd is reset to zero by this
            ' call.
            PnMax = tempnt * Pn_RectConc(ConvVar, 0, etb, tempntd)
            If PnA > PnMax Then
                Mu_RectConc = 0  'means its to big!
            Else
                If BotR = True Then
                    'NOTE THAT THE Pn_RectConc increases as the CG decreases!
                    If PnA <= 0 Then
                        ' With no compression the column is checked in flexure; 1 is passed
                        ' because ConvVar is already in base units.
                        Mu_RectConc = Mn_Conc_Rect(ConvVar, False, PHI_M, 1)
                    Else 'positive moment: Bottom of the column is in tension
                        Dim temp1 As Double
                        ecc = 0
                        Dim deltaE As Double = 0.1
                        temp1 = PnMax
                        ' Steps eccentricity by 0.1 until nominal capacity drops to PnA, stopping
                        ' at 100 times S.H. The result is 0.9 times the moment from the last
                        ' evaluation.
                        Do While PnA < temp1
                            temp1 = Pn_RectConc(ConvVar, ecc, etb, tempntd)  'reduces if ecc increases
                            ecc += deltaE
                            If ecc > 100 * S.H Then
                                Exit Do
                            End If
                        Loop
                        Mu_RectConc = tempPHI_P * etb
                    End If
                End If
                If BotR = False Then 'negative moment Top of the column is in tension
                    If PnA <= 0 Then
                        Mu_RectConc = Mn_Conc_Rect(ConvVar, True, PHI_M, 1)
                    Else
                        Dim useDepth As Integer = 0
                        ccol = New MOD_ConcreteSections.ConcreteSection(ChildClass_Type:=useDepth)
                        ConvVar.Copy(ccol)
                        'compression and tension are flipped in this comparison (Asteel2,YC_Ps)
                        ccol.RStop(0) = ConvVar.RSbot(0)
                        ccol.RSbot(0) = ConvVar.RStop(0)
                        Dim temp1 As Double
                        ecc = 0
                        Dim deltaE As Double = 0.1
                        temp1 = PnMax 'reversed from zero
                        Do While temp1 > PnA
                            temp1 = Pn_RectConc(ccol, ecc, etb, tempntd)  'reduces as ECC increases
                            ecc += deltaE
                            If ecc > 100 * S.H Then
                                Exit Do
                            End If
                        Loop
                        Mu_RectConc = tempPHI_P * etb
                    End If
                End If

            End If
        Catch ex As Exception
        End Try

        Mu_RectConc *= (1 / tempunitX.M)
    End Function
    Public Function F_Conc(et As Double, n As Integer) As Double
        'Computes the strength reduction factor!

        Dim n1 As Integer = n 'default computation ignores the stuff

        Select Case n1
            Case 0
                If et <= 0.002 Then
                    F_Conc = 0.65
                ElseIf et > 0.002 And et < 0.005 Then
                    ' Linear transition: 0.002 gives 0.646 and 0.005 gives 0.895, meeting the 0.65
                    ' and 0.9 ends. Any n other than 0 returns zero.
                    F_Conc = 0.48 + 83 * et
                ElseIf et >= 0.005 Then
                    F_Conc = 0.9
                End If
        End Select

    End Function
    Public Function CONC_B1(ByRef Fc As Double, Optional MyU As Integer = 1) As Double
        'settings are ksi = 1
        Dim tempFC As Double = Fc
        If MyU <> 1 Then
            ' Input is taken as ksi when MyU is 1; other units are converted to ksi first.
            tempFC = tempFC * UnitConvert(0).fc / UnitConvert(MyU - 1).fc
        End If
        Do
            If tempFC <= 4 Then
                CONC_B1 = 0.85
                Exit Do
            Else
                ' β1 drops 0.05 per ksi above 4 ksi, with a floor of 0.65: 6 ksi gives 0.75, and 8
                ' ksi or more gives 0.65. The loop runs once.
                CONC_B1 = 0.85 - 0.05 * (tempFC * 1000 - 4000) / 1000
                CONC_B1 = Math.Max(CONC_B1, 0.65)
                Exit Do
            End If
        Loop
    End Function
    Public Function Vconc_Cap_Rect(ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef Av As Double, ByRef Sv As Double, ByRef Mu As Double, ByRef Vu As Double, ByRef Nu As Double, OptionIncludeAxial As Boolean, OptionIsCircularB As Boolean) As Double
        'WILL ASSUME THAT YOU ARE WORKING WITH THE BOTTOM TYPE OF DESIGN
        'RETURN: OUTPUT STRESS = stress + || - Nu/ag/12 in kips per square inch
        'SPACING and Vs is in feet
        Dim m As Double
        Dim tempRF As Double
        Dim tempCA As Double
        Dim BeforeNuMOMENT As Double
        Dim VcCap As Double
        Dim A As Double
        Dim P As Double
        Dim stress As Double
        Dim Ag As Double
        Dim D As Double
        Dim Heff As Double
        'VARIABLES
        m = S.Fc * 1000
        Try 'for beams with H and Heff chnges in zero region THUS THE SHEAR CRIT MUST CHANGE!
            'want to allow vs. to change with the moment direction!
            D = S.H
            If S.Type = ModMain.SectionType.RoundColumn Or S.Type = ModMain.SectionType.RoundPile Or S.Type = ModMain.SectionType.RoundPileTap Then
                ' This writes S.Bf on the section passed by reference, so the caller's round
                ' section keeps Bf equal to H afterwards.
                S.Bf = S.H  'treat circular sections as rectangular for practical purposes
            End If
            ' The sign of Vu selects which layer is the tension steel for Heff and the
            ' reinforcement ratio.
            If Vu >= 0 Then
                Heff = S.H - S.RSbot(0).C
                tempRF = S.RSbot(0).Ast / (S.Bf * Heff)
            Else
                Heff = S.H - S.RStop(0).C
                tempRF = S.RStop(0).Ast / (S.Bf * Heff)
            End If
            tempCA = S.Bf * Heff
            Ag = S.Bf * S.H
            If OptionIsCircularB = True Then
                Ag = S.A
                Heff = S.H - S.RSbot(0).C
                tempRF = S.RStop(0).Ast / (Ag)
            End If
            P = Math.Abs(Mu) * 12  '1 ft * 1 kip = 12 in * 1 kip
            stress = Math.Abs(Vu)
            ' This is the upper limit 3.5 sqrt(f'c) bw d in pounds; the result is capped by it at
            ' the end.
            VcCap = 3.5 * Math.Sqrt(m) * tempCA

            If OptionIncludeAxial = True Then
                If Nu >= -0.02 * m * tempCA Then
                    If P <> 0 Then
                        If OptionIncludeAxial = True And Nu <> 0 Then
                            If Nu >= 0 Then
                                ' The moment is reduced by Nu(4h - d)/8. When the result is not
                                ' positive, the axial formula applies instead.
                                BeforeNuMOMENT = P - Nu * (4 * D - Heff) / 8
                                ' Nu*1000 converts kips to pounds so Nu/Ag is in psi.
                                VcCap = 3.5 * Math.Sqrt(m) * (tempCA) * Math.Sqrt(1 + Nu * 1000 / (500 * Ag))
                                If BeforeNuMOMENT <= 0 Then
                                    Vconc_Cap_Rect = 2 * (1 + Nu * 1000 / (2000 * Ag)) * Math.Sqrt(m) * (tempCA)
                                Else
                                    A = (stress * Heff) / BeforeNuMOMENT
                                    Vconc_Cap_Rect = (1.9 * Math.Sqrt(m) + 2500 * tempRF * A) * tempCA
                                End If
                            Else
                                Vconc_Cap_Rect = (1.9 * Math.Sqrt(m) + 2500 * tempRF * A) * tempCA
                            End If
                        Else
                            A = (stress * Heff) / P
                            ' Vu d/Mu is capped at 1.
                            A = Math.Min(A, 1)
                            Vconc_Cap_Rect = (1.9 * Math.Sqrt(m) + 2500 * tempRF * A) * tempCA
                        End If
                    ElseIf Nu = 0 Then
                        Vconc_Cap_Rect = 2 * Math.Sqrt(m) * tempCA
                    ElseIf Nu > 0 Then
                        Vconc_Cap_Rect = 2 * (1 + Nu * 1000 / (2000 * Ag)) * Math.Sqrt(m) * tempCA
                    Else
                        ' Axial tension lowers the value, which is clamped at zero rather than
                        ' going negative.
                        Vconc_Cap_Rect = 2 * (1 + Nu * 1000 / (500 * Ag)) * Math.Sqrt(m) * (tempCA)
                        Vconc_Cap_Rect = Math.Max(Vconc_Cap_Rect, 0)
                    End If
                Else
                    Vconc_Cap_Rect = 2 * (1 + Nu * 1000 / (500 * Ag)) * Math.Sqrt(m) * (tempCA)
                    Vconc_Cap_Rect = Math.Max(Vconc_Cap_Rect, 0)
                End If
            Else
                'TOTALLY For pure concrete Shear!
                Vconc_Cap_Rect = 2 * Math.Sqrt(m) * tempCA
            End If
            Vconc_Cap_Rect = Math.Min(Vconc_Cap_Rect, VcCap)
        Catch ex As Exception
            Vconc_Cap_Rect = 0
        End Try

        ' Converts pounds to kips: f'c = 4000 psi, bw = 12 and d = 20 give 2*63.25*240 = 30,360
        ' lb, or about 30.4 kips.
        Vconc_Cap_Rect = Vconc_Cap_Rect / 1000

    End Function
#End Region

    Public Function Vu_CIRCOL(ByRef SL As MOD_ConcreteSections.ConcreteSection, Mu As Double, Vu As Double, ByRef IsSpiral As Boolean, ByRef V_RebarIsGood As Boolean, ByRef OUTtext As String, MyU As Integer, ByRef Smax1 As Double, ByRef MeetsSmax As Boolean, ByRef CC As MOD_ConcreteCode.ConcreteCode, Nu As Double, ByRef OptionIncludeAxial As Boolean) As Double
        'OPTION: IS COLUMN OR PILE
        'for colums shears in rectangular columns and circular columns
        Dim Smax As Double
        Dim tempunitX As ModMain.UnitConversion
        Dim Vs1 As Double
        Dim Sv1 As Double = SL.Sv
        Dim Av1 As Double
        Dim SLtemp As MOD_ConcreteSections.ConcreteSection
        Dim fv As Double
        Dim fvs As Double
        Dim fs As Double
        Dim Vmax1 As Double
        Dim Vc1 As Double
        Dim AG As Double
        Dim d1 As Double
        'add up the shear capacity
        Dim useDepthA As Integer = 0
        SLtemp = New MOD_ConcreteSections.ConcreteSection(ChildClass_Type:=useDepthA)
        SL.Copy(SLtemp)
        ' Two legs per tie or hoop are counted.
        Av1 = SL.Rv.Ast * 2
        If MyU >= 2 Then
            tempunitX = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(MyU - 1), ModMain.UnitConvert(0))
            SLtemp.ModifyUnits(tempunitX, False)
            Vu *= tempunitX.F
            Nu *= tempunitX.F
            Mu *= tempunitX.M
            Sv1 *= tempunitX.Dx
            Av1 *= tempunitX.A
        End If
        '- sets the phi factors for the shear and the rebar.
        fv = CC.Fv
        fvs = CC.Fv
        fs = SLtemp.Fy
        'should be using inch ksi
        fs = Math.Min(fs, 60)
        Vc1 = fv * Vconc_Cap_Rect(SLtemp, Av1, Sv1, Mu, Vu, Nu, OptionIncludeAxial, OptionIsCircularB:=True)
        d1 = SLtemp.H - 2 * SLtemp.RStop(0).C
        ' Effective depth is at least 0.8 times the diameter; AG is the circle of that depth.
        d1 = Math.Max(d1, 0.8 * SLtemp.H)
        AG = Math.PI * d1 ^ 2 / 4
        Vs1 = fvs * Vs_COL(Sv1, Av1, fs, d1, IsSpiral)
        Vmax1 = 4 * Math.Sqrt(SLtemp.Fc * 1000) * AG / 1000
        ' When steel shear exceeds twice Vmax1, the result stays zero and Smax1 returns zero.
        If Vs1 > 2 * Vmax1 Then
            V_RebarIsGood = False
            OUTtext = OUTtext & "Shear reinf greater than upper limit" & vbCrLf
        Else
            ' Every branch below replaces this with Vs1 plus half of Vc1.
            Vu_CIRCOL = Vs1 + Vc1
            If Math.Abs(Vu) > (Vc1 / 2) Then
                ' The spacing limit is d/2 up to 24 while demand stays below Vmax1, otherwise d/4
                ' up to 12.
                If Math.Max(Math.Abs(Vu) - (Vc1 / 2), (0.05 * AG)) < Vmax1 Then 'at least minimum
                    'reduced
                    Smax = Math.Min(d1 / 2, 24)
                    If Sv1 <= Smax Then
                        V_RebarIsGood = True
                        Vu_CIRCOL = Vs1 + (Vc1 / 2)
                    Else
                        V_RebarIsGood = False
                        MeetsSmax = False
                        Vu_CIRCOL = Vs1 + (Vc1 / 2)
                        OUTtext = OUTtext & "Shear reinf. spacing greater than d/2." & vbCrLf
                    End If 'away from the critical section
                Else       'SMAX
                    Smax = Math.Min(d1 / 4, 12)
                    If Sv1 > Smax Then
                        V_RebarIsGood = False
                        MeetsSmax = False
                        Vu_CIRCOL = Vs1 + (Vc1 / 2)
                        OUTtext = OUTtext & "Shear reinf. spacing greater than d/4." & vbCrLf
                    Else
                        V_RebarIsGood = True
                        Vu_CIRCOL = Vs1 + (Vc1 / 2)
                    End If 'away from the critical section
                End If
            Else
                'no shear reinf is needed
                Vu_CIRCOL = Vs1 + (Vc1 / 2)
                V_RebarIsGood = True
            End If
        End If
        ' Smax stays zero when Vu does not exceed half of Vc1.
        Smax1 = Smax
        If MyU >= 2 Then
            ' tempunitX is set only for MyU of 2 or more, so only then is the result converted
            ' back.
            Vu_CIRCOL *= (1 / tempunitX.F)
            Smax1 = Smax1 * (1 / tempunitX.Dx)
        End If
    End Function
    Public Function Vconc_Cap_CIRC(ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef Av As Double, ByRef Sv As Double, ByRef Mu As Double, ByRef Vu As Double) As Double
        'WILL ASSUME THAT YOU ARE WORKING WITH THE BOTTOM TYPE OF DESIGN
        'RETURN: OUTPUT STRESS = stress + || - Nu/ag/12 in kips per square inch
        'SPACING and Vs is in feet
        Dim Heff As Double
        Dim RHO_W As Double
        Dim A1 As Double
        Dim Vumoment As Double
        Dim Vuactual As Double
        Dim Vumax As Double
        Dim VC As Double
        Dim m As Double = S.Fc * 1000
        Try
            Heff = S.H - 2 * S.RStop(0).C
            ' Effective diameter is H less twice the top cover, but never below 0.8 H.
            Heff = Math.Max(Heff, 0.8 * S.H)
            A1 = (Math.PI * Heff ^ 2 / 4)
            RHO_W = S.RSbot(0).Ast / A1
            Vumoment = Math.Abs(Mu) * 12  '1 ft * 1 kip = 12 in * 1 kip
            Vuactual = Math.Abs(Vu)
            Vumax = 3.5 * Math.Sqrt(m) * S.Bf * Heff

            If Vumoment <> 0 Then
                VC = (1.9 * Math.Sqrt(m) + 2500 * RHO_W * ((Vuactual * Heff) / Vumoment)) * A1
            Else
                ' With no moment, the upper limit is used directly.
                VC = Vumax
            End If
            VC = Math.Min(VC, Vumax)
        Catch ex As Exception
            VC = 0
        End Try
        Vconc_Cap_CIRC = VC / 1000
    End Function
    ''' <summary>
    ''' IsSpiral is declared Double while callers pass a Boolean. With Option Strict Off, True
    ''' arrives as -1 and False as 0, so only the comparison to False selects the plain-stirrup
    ''' formula.
    ''' </summary>
    Public Function Vs_COL(ByRef S As Double, ByRef Av As Double, ByRef Fy As Double, ByRef d As Double, ByRef IsSpiral As Double) As Double
        'Option if it is a spiral column IsSpiral = true
        Dim alphaRad As Double
        If IsSpiral = False Then
            Vs_COL = Av * Fy * d / S
        Else
            ' Angle from spacing to depth: s = 4 and d = 16 give atan(0.125), about 7.1 degrees,
            ' and sin + cos of about 1.116.
            alphaRad = Math.Atan(0.5 * S / d)
            'Spiral equation given in the Design using PCi Handbook in terms of rebar V = Av * Fy (Sin(alpha) + Cos(alpha))
            Vs_COL = Av * Fy * (Math.Sin(alphaRad) + Math.Cos(alphaRad)) * d / S
        End If
    End Function
    Public Function Vconc_Cap_Slab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef Av As Double, ByRef Sv As Double, ByRef Vu As Double) As Double
        'ASSUMES BOTTOM TYPE SOLID OR VOIDED SECTION
        'SPACING Sv IS IN FEET
        'compute  concrete contribution to shear on slab!!
        Dim m As Double = S.Fc * 1000
        Dim fy As Double = S.Fy * 1000
        ' fy is in psi here, capped at 60000.
        fy = Math.Min(fy, 60000) 'should never be OVER 60 usually
        Dim d As Double, RHO_W As Double, Vsmax As Double, Vs As Double, VC As Double
        Try
            If Vu >= 0 Then 'positive shear
                d = S.H - S.RSbot(0).C
                RHO_W = S.RSbot(0).Ast / (S.Bf * d)
            Else 'negative moment - compression on the botttom assumes a bottom type rebar
                d = S.H - S.RStop(0).C
                RHO_W = S.RStop(0).Ast / (S.Bf * d)
            End If
            Vsmax = 6 * Math.Sqrt(m) * S.Bf * d
            VC = 2 * Math.Sqrt(m) * S.Bf * d
            'spacing is in ft steel so I need to compute Vs the maximum.
            If Sv > 0 And Av > 0 Then
                Vs = Av * fy * d / Sv
            End If
            Vconc_Cap_Slab = Vs + VC
            ' The sum is capped at 6 sqrt(f'c) b d.
            Vconc_Cap_Slab = Math.Min(Vconc_Cap_Slab, Vsmax)
        Catch ex As Exception
            Vconc_Cap_Slab = 0
        End Try
        Vconc_Cap_Slab = Vconc_Cap_Slab / 1000
    End Function


End Module
