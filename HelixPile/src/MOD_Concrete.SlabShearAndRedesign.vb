' Checks reinforced concrete slabs for shear and strength, and redesigns a slab's bottom bars
' against the governing load on a support. The two Vconc_Cap_Slab overloads return the one-way
' shear capacity from a concrete term plus a stirrup term, capped at a ceiling. VFrFvc_ACI318,
' Concrete_Amin, Concrete_Asmax_Comp and ShrinkageReinforcementRatio give stress limits and steel
' limits for the design code at index 0. Redesign_Slab uses the area limits to screen each bar
' size and spacing. It picks the smallest passing steel area, can thicken the slab and try again,
' and writes the new section and per-combination capacities back through its ByRef arguments.
Imports HelixPile.ModMain
Imports System.Math

Partial Module MOD_Concrete

    ''' <summary>
    ''' Shear capacity with the stirrup area and spacing given by the caller. The result is
    ''' converted back into the project's force units, and it is 0 if any step throws.
    ''' </summary>
    Function Vconc_Cap_Slab(ByRef SL As ConcreteSection, ByRef Av1 As Double, ByRef Sv1 As Double, ByRef Vu As Double, ByRef MyI As ProjectInformation) As Double
        Dim Fc1, Fy1, L5, L6, Fc As Double
        Dim Vconc_Lim, Vs, Vc As Double
        Dim SX As UnitConversion
        Dim C7 As New ConcreteSection
        Dim Av, Sv As Double
        ' Av and Sv are copied to locals so the unit scaling below never changes the caller's
        ' ByRef values.
        Av = Av1
        Sv = Sv1
        ' The section is copied into C7 so ModifyUnits works on the copy and leaves the caller's
        ' SL in project units.
        SL.Copy(C7)
        Try
            ' Unit systems 2 and up are first converted into the base system of UnitConvert(0).
            ' Spacing is scaled by the Dx ratio and area by the A ratio so they match the
            ' converted section.
            If MyI.UnitSystem >= 2 Then
                SX = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(0))
                C7.ModifyUnits(SX)
                Sv = Sv * (UnitConvert(MyI.UnitSystem - 1).Dx / UnitConvert(0).Dx)
                Av = Av * (UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A)
            End If


            ' Strengths are multiplied by 1000 before Sqrt and the result is divided by 1000 at
            ' the end. Example: Fc = 4 gives Sqrt(4000) ≈ 63.25.
            Fc = C7.Fc * 1000.0
            Fy1 = C7.Fy * 1000.0
            ' The effective depth L5 is measured from the top for positive shear, using the first
            ' bottom layer's C. For negative shear it uses the first top layer's C. Example: H =
            ' 10, C = 2 gives L5 = 8.
            If Vu >= 0.0 Then
                L5 = C7.H - C7.RSbot(0).C
                L6 = C7.RSbot(0).Ast / (C7.Bf * L5)
            Else
                L5 = C7.H - C7.RStop(0).C
                L6 = C7.RStop(0).Ast / (C7.Bf * L5)
            End If

            ' The ceiling is three times the concrete term. Example: Fc = 4, Bf = 12, L5 = 8 gives
            ' Vc = 2·63.25·12·8 ≈ 12144 and a limit of ≈ 36432.
            Vconc_Lim = 6.0 * Sqrt(Fc) * C7.Bf * L5
            Vc = 2.0 * Sqrt(Fc) * C7.Bf * L5

            Vs = 0.0
            ' A single-layer slab gets no stirrup contribution in this overload, even if Av and Sv
            ' are positive.
            If SL.UseSingleLayer Then
                Vs = 0.0
            Else
                If Sv > 0.0 And Av > 0.0 Then
                    Vs = Av * Fy1 * L5 / Sv
                End If
            End If
            ' The stirrup term Av·Fy·d/s is added before capping, so the sum can never exceed
            ' 6·√Fc·b·d.
            Vc = Vc + Vs

            Vc = Min(Vc, Vconc_Lim)
        Catch ex As Exception
            ' Any failure, for example a missing RSbot or RStop layer, makes the capacity 0 rather
            ' than raising an error.
            Vc = 0.0
        End Try

        ' The result goes back to the scale before the ×1000. For unit systems 2 and up it is then
        ' divided by the convertor's force factor F.
        Vc = Vc / 1000.0
        If MyI.UnitSystem >= 2 Then Vc = Vc * (1.0 / SX.F)
        Return Vc
    End Function

    ''' <summary>
    ''' Shear capacity with the stirrup data taken from the section itself. Sv comes from SL.Sv, and
    ''' Av is Rv.Ast spread over the width Bf at spacing Sh.
    ''' </summary>
    Function Vconc_Cap_Slab(ByRef SL As ConcreteSection, ByRef Vu As Double, ByRef MyI As ProjectInformation) As Double
        Dim Fc1, Fy1, L5, L6, Fc As Double
        Dim Vconc_Lim, Vs, Vc As Double
        Dim SX As UnitConversion
        Dim C7 As New ConcreteSection
        Dim Av, Sv As Double
        Av = 0.0 : Sv = SL.Sv
        ' Av = Rv.Ast·Bf/Sh. Example: 0.11 bar area, Bf = 12, Sh = 6 gives Av = 0.22. Any error,
        ' such as a missing Rv, leaves Av at 0 so only the concrete term remains.
        Try : Av = (SL.Rv.Ast * SL.Bf) / SL.Sh : Catch : Av = 0.0 : End Try
        SL.Copy(C7)
        Try
            If MyI.UnitSystem >= 2 Then
                SX = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(0))
                C7.ModifyUnits(SX)
                Sv = Sv * (UnitConvert(MyI.UnitSystem - 1).Dx / UnitConvert(0).Dx)
                Av = Av * (UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A)
            End If

            Fc = C7.Fc * 1000.0
            Fy1 = C7.Fy * 1000.0

            ' Unlike the first overload, the steel strength used for the stirrup term is capped at
            ' 60000 on the ×1000 scale.
            Fy1 = Min(Fy1, 60000.0)

            If Vu >= 0.0 Then
                L5 = C7.H - C7.RSbot(0).C
                L6 = C7.RSbot(0).Ast / (C7.Bf * L5)
            Else
                L5 = C7.H - C7.RStop(0).C
                L6 = C7.RStop(0).Ast / (C7.Bf * L5)
            End If

            Vconc_Lim = 6.0 * Sqrt(Fc) * C7.Bf * L5
            Vc = 2.0 * Sqrt(Fc) * C7.Bf * L5

            ' The stirrup term is added only when both spacing and area are positive, and
            ' UseSingleLayer is not consulted here.
            If Sv > 0.0 And Av > 0.0 Then
                Vs = Av * Fy1 * L5 / Sv
            End If
            Vc = Vc + Vs

            Vc = Min(Vc, Vconc_Lim)
        Catch ex As Exception
            Vc = 0.0
        End Try
        ' Conversion back follows the same path as the first overload: divide by 1000, then by
        ' SX.F for unit systems 2 and up.
        Vc = Vc / 1000.0
        If MyI.UnitSystem >= 2 Then Vc = Vc * (1.0 / SX.F)
        Return Vc
    End Function
    ''' <summary>
    ''' Returns the concrete shear stress limit FR·2·√Fc, or FR·(4/3)·√Fc for plain concrete. Only
    ''' Icode 0 computes a value.
    ''' </summary>
    Function VFrFvc_ACI318(ByRef Icode As Integer, ByRef Fc1 As Double, ByRef FR As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, OptReturnInForceDXunits As Boolean, Optional IsPlainConcrete As Boolean = False) As Double
        Dim Fc, VCONC, Cx1 As Double
        Fc = Fc1
        Cx1 = 1000.0
        If Icode = 0 Then
            Select Case MyU
                Case 1 : Cx1 = 1000.0
                ' For unit systems 2 and up, Cx1 combines the ×1000 scale with the fc ratio
                ' between the project system and the base system.
                Case Is >= 2 : Cx1 = 1000.0 * UnitConvert(MyU - 1).fc / UnitConvert(0).fc 'SHOULD CONVERT TO ksi (kip/in2)
            End Select
            Fc = Fc * Cx1
            ' Example: Fc = 4 ksi and FR = 0.75 give 0.75·2·63.25 ≈ 94.87, and after the division
            ' by 1000 about 0.0949.
            If IsPlainConcrete Then
                VCONC = FR * 4.0 * Sqrt(Fc) / 3.0
            Else
                VCONC = FR * 2.0 * Sqrt(Fc)
            End If
            ' The division undoes the ×1000 scale, and the fc ratio below returns the stress to
            ' the project's units.
            VCONC = VCONC / 1000.0
            If MyU >= 2 Then
                VCONC = VCONC * (UnitConvert(0).fc / UnitConvert(MyU - 1).fc) 'SHOULD CONVERT BACK
            End If
        End If
        ' When asked, the stress is also scaled by MyI.ConvFY so the caller gets it in the
        ' force-and-length units it works in.
        If OptReturnInForceDXunits Then VCONC = VCONC * MyI.ConvFY
        Return VCONC
    End Function
    ''' <summary>
    ''' Minimum flexural steel for code 0 is the larger of 3·√fc·A/fy and 200·A/fy, with both
    ''' strengths scaled by 1000 and A the section's area. Example: Fc = 4, Fy = 60, A = 120 give
    ''' 0.379 and 0.4, so 0.4 is returned.
    ''' </summary>
    Function Concrete_Amin(nC As Integer, S As ConcreteSection) As Double
        Dim C As Double
        Select Case nC
            Case 0
                C = 3.0 * Sqrt(S.Fc * 1000.0) * S.A / (S.Fy * 1000.0)
                Dim D As Double = 200.0 * S.A / (1000.0 * S.Fy)
                Concrete_Amin = Max(C, D)
            Case 1

            Case 2

        End Select
    End Function

    ''' <summary>
    ''' Maximum total steel for code 0 is 6% of the section area. Redesign_Slab compares the sum of
    ''' the first bottom layer and the first top layer against it.
    ''' </summary>
    Function Concrete_Asmax_Comp(nC As Integer, S As ConcreteSection) As Double

        Select Case nC
            Case 0
                Concrete_Asmax_Comp = 0.06 * S.A
            Case 1

        End Select
    End Function

    ''' <summary>
    ''' Returns the minimum shrinkage steel ratio and can reset Smax, the ByRef maximum spacing, in
    ''' project units. GFRP and steel follow separate paths.
    ''' </summary>
    Function ShrinkageReinforcementRatio(ByRef Icode As Integer, ByRef Fy As Double, ByRef Fc As Double, ByRef MyU As Integer,
                                         ByRef Smax As Double, ByRef IsGFRP As Boolean, ByRef M As GFRP_Material, ByRef Rs As Rebar,
                                         ByRef MyI As ProjectInformation) As Double
        Dim Fy1 As Double = Fy, C8 As UnitConversion
        ' For GFRP the ratio comes from GFRP_DesignCode.MinShringageReinf. Smax is set to 18 in
        ' the English system and converted from system 1 into MyU when the project uses another
        ' system.
        If IsGFRP Then
            ShrinkageReinforcementRatio = GFRP_DesignCode.MinShringageReinf(M, Rs, True, MyI)
            Smax = 18.0
            'CONVERT SMAX (in) TO THE UNITS OF THE PROJECT
            If MyU <> 1 Then
                C8 = DetermineUnitConvertor(1, MyU)
                Smax = Smax * C8.Dx
            End If
        Else
            ' Steel under code 0 first brings Fy into ksi, so the 60 threshold and the 0.108/Fy
            ' formula work in one scale.
            Select Case Icode
                Case 0
                    If MyU <> 1 Then
                        C8 = DetermineUnitConvertor(MyU, 1)
                        Fy1 = Fy1 * C8.fc 'CONVERT Fy TO KSI
                    End If
                    ' Below 60 the ratio is a flat 0.002, and Smax keeps the value the caller
                    ' passed in.
                    If Fy1 < 60.0 Then
                        ShrinkageReinforcementRatio = 0.002
                    Else
                        ' Example: Fy = 75 gives 0.00144. Fy = 80 gives 0.00135, which the floor
                        ' raises to 0.0014.
                        ShrinkageReinforcementRatio = 0.108 / Fy1
                        ShrinkageReinforcementRatio = Max(ShrinkageReinforcementRatio, 0.0014)
                        'CONVERT SMAX (in English Version) TO SMAX (in SI or Metric Version)
                        'WE ARE CONVERTING FROM ENGLISH TO METRIC (INSTEAD OF FROM METRIC TO ENGLISH)
                        Smax = 18.0 'in
                        If MyU <> 1 Then
                            C8 = DetermineUnitConvertor(1, MyU)
                            Smax = Smax * C8.Dx '(USE H FOR THIS AS WE ARE CONVERTING For Thickness (or length)
                        End If
                    End If
                Case 1
            End Select
        End If

    End Function
    ''' <summary>
    ''' Finds the bottom bar size and spacing with the least steel area that passes the governing
    ''' load combination on support nSP. Thickness grows in DSslab steps up to Dmax when allowed. On
    ''' success it updates S and the support's capacity arrays and returns True. If no active
    ''' combination has a positive StressCheck, or no candidate passes, it returns False and leaves
    ''' S unchanged.
    ''' </summary>
    Function Redesign_Slab(ByRef S As ConcreteSection, nSP As Integer, ByRef MySP As List(Of Support), M As Double, P As Double, ByRef R() As Rebar, Smin As Double, Smax As Double, DS As Double, IncreaseThickness As Boolean, Dmax As Double, DSslab As Double, MyI As ProjectInformation, ByRef DS1 As DesignSection, ByRef MCONC() As StructuralMaterial, ByRef P3 As Project3D_Deep)
        Dim My_Ds, MX, Ln As Double
        Dim Nz, jz As Integer

        Dim xP1, xM1, PUC1, Mall3 As Double
        Dim MallX3() As Double
        Dim StressX3() As Double
        Dim DCRx() As Boolean
        Dim AsX3(), AsY3() As Double
        Dim MinAs, MaxAs As Double
        Dim Rx() As Rebar
        Dim Moment_xlSTR As Double

        ' Mcr holds the support's free length, or LuV when UseCustomUnbraced is set, and is used
        ' as the span in the w·L²/8 moment FLS.
        Dim Mcr As Double = MySP(nSP).Lfree
        ' K is the load factor applied to live load and to the moments and axial values below, and
        ' stored ultimate values are divided by it to get allowable ones.
        Dim K As Double = 1.7
        Dim nSPx As Integer = MySP(nSP).IsActive.GetUpperBound(0)
        Dim xAxial, xMoment, PP1, EI1 As Double
        Dim xStress As Double = 0.0, LD As Double
        Dim UP_STRESS As Boolean = False
        Dim TempConc As New ConcreteSection

        Dim FLS, wLS, Asx, WidthFt As Double
        Dim HT, Asmin, Asmax, MIN_Ast, Ldt As Double
        Dim imx, I3, ICORE As Integer

        Dim SBAR_D, SBAR_B, As_T As Double
        Dim ConcCode As Integer
        Dim G_Conc As Double

        ' The concrete code index comes from the first design section of P3, whatever section S
        ' belongs to.
        ConcCode = P3.DesignSections(0).ConcCodeIndex

        Try
            G_Conc = MCONC(S.ConcMatIndex).g
            'Find the largest load and moment combination
            For I3 = 0 To nSPx
                ' Only active combinations count. A strictly larger StressCheck replaces the
                ' choice, so on ties the first combination wins, and jz and Moment_xlSTR record
                ' the governing combination.
                If MySP(nSP).IsActive(I3) Then
                    If MySP(nSP).StressCheck(I3) > xStress Then
                        xStress = Max(xStress, MySP(nSP).StressCheck(I3))
                        Moment_xlSTR = MySP(nSP).Fx(I3)
                        jz = I3
                    End If
                End If
            Next
            'If we didn't find a load and moment combination to exceed zero, then exit
            If xStress <= 0 Then
                ' Nothing to redesign: no active combination has a positive stress check.
                Return UP_STRESS
            End If
            If MyI.UnitSystem = 1 Then 'ENGLISH VERSION ****************************************
                'Unbraced Lenght
                If MySP(nSP).UseCustomUnbraced Then
                    Mcr = MySP(nSP).LuV
                End If
                ' All trials work on TempConc, so S changes only when a passing design is found.
                S.Copy(TempConc)
                ' Each pass rebuilds the candidate list for the current thickness. The loop ends
                ' on success, when thickening is not allowed, or when H reaches Dmax.
                Do
                    'Calculate Live LOad Shear in Slab
                    wLS = MySP(nSP).wL(jz)

                    ' Slab weight depends on H, so it is recomputed every pass. Bf/12 gives the
                    ' width in feet, used to express axial capacity per foot.
                    LD = W_Slab(TempConc, 1, MyI, G_Conc)
                    WidthFt = TempConc.Bf / 12.0

                    ' FLS = S·(1.4·LD + K·wL)·L²/8, the factored span moment from slab weight and
                    ' the governing live load.
                    FLS = MySP(nSP).S * (1.4 * LD + K * wLS) * Mcr ^ 2 / 8

                    'Try all size bars
                    ImX = -1
                    ' Every spacing from Smin to Smax in DS steps is paired with every bar in R.
                    ' The candidate index ImX restarts at -1 on each pass.
                    For WID = Smin To Smax Step DS
                        For I1 = 0 To R.GetUpperBound(0)
                            TempConc.RSbot(0).R = R(I1)
                            ' Bar area is spread over the width. Example: bar Ast 0.31, Bf 12,
                            ' spacing 6 give Ast = 0.62 with N = 2 bars.
                            TempConc.RSbot(0).Ast = (R(I1).Ast * TempConc.Bf) / WID
                            TempConc.RSbot(0).N = TempConc.Bf / WID
                            ImX = ImX + 1
                            ' ReDim Preserve grows the parallel candidate arrays one slot at a
                            ' time. Index ImX links the bar, count, area, pass flag and stress of
                            ' one trial.
                            ReDim Preserve AsX3(ImX), DCRx(ImX), StressX3(ImX), MallX3(ImX), Rx(ImX)
                            MallX3(ImX) = TempConc.RSbot(0).N
                            Rx(ImX) = TempConc.RSbot(0).R
                            ' Candidates below minimum steel, or above 6% of area including the
                            ' top layer, fail. Their area and stress slots stay at 0.
                            MinAs = Concrete_Amin(0, TempConc)
                            If TempConc.RSbot(0).Ast < MinAs Then
                                DCRx(ImX) = False
                            Else
                                MaxAs = Concrete_Asmax_Comp(0, TempConc)
                                If (TempConc.RSbot(0).Ast + TempConc.RStop(0).Ast) > MaxAs Then
                                    DCRx(ImX) = False
                                Else
                                    Try
                                        If TempConc.Type = 0 Then
                                            ' Moment capacity and axial capacity per foot are
                                            ' computed for rectangular sections (Type 0) only.
                                            ' Other types keep the pass flag False.
                                            MX = Mu_RectConc(TempConc, Moment_xlSTR * K, True, 1, ConcreteCodes(ConcCode).fb)
                                            'Convert from kips to kips per unit width
                                            xP1 = Pu_RectSlab(TempConc, FLS, Moment_xlSTR * K, MX, 1) / WidthFt
                                            ' A candidate passes only if its axial capacity has
                                            ' the same sign as the governing moment. In this
                                            ' branch zero counts as positive.
                                            If Moment_xlSTR >= 0 Then
                                                If xP1 >= 0 Then
                                                    DCRx(ImX) = True
                                                Else
                                                    DCRx(ImX) = False
                                                End If
                                            Else
                                                If xP1 < 0 Then
                                                    DCRx(ImX) = True
                                                Else
                                                    DCRx(ImX) = False
                                                End If
                                            End If
                                        End If
                                    Catch ex As Exception
                                        xP1 = 0.0 : DCRx(ImX) = False
                                    End Try
                                    'NOTE: MU and PU are already in terms of K (i.e. K = 1.7 MULTIPLIED ALREADY in the lines above)
                                    Try
                                        ' Interaction value √((K·M/P)² + (K·FLS/MX)²). A division
                                        ' or overflow error marks the candidate failed with a
                                        ' stress of 100000.
                                        xStress = Sqrt(((Moment_xlSTR * K) / xP1) ^ 2 + ((K * FLS) / MX) ^ 2)
                                    Catch ex As Exception
                                        DCRx(ImX) = False : xStress = 100000.0
                                    End Try
                                    AsX3(ImX) = TempConc.RSbot(0).Ast
                                    StressX3(ImX) = xStress
                                End If
                            End If
                        Next
                    Next

                    ' Among passing candidates with an interaction of 1.0 or less, the smallest
                    ' steel area is kept. On equal areas the earliest candidate in the grid stays.
                    MIN_Ast = 1000000.0
                    For I3 = 0 To ImX
                        If DCRx(I3) And StressX3(I3) <= 1.0 AndAlso AsX3(I3) < MIN_Ast Then
                            TempConc.RSbot(0).R = Rx(I3)
                            TempConc.RSbot(0).Ast = AsX3(I3)
                            TempConc.RSbot(0).N = MallX3(I3)
                            UP_STRESS = True
                            MIN_Ast = AsX3(I3)
                        End If
                    Next
                    ' Thickening happens only when nothing passed. A pass or a disabled option
                    ' ends the loop after one pass.
                    If Not UP_STRESS And IncreaseThickness Then
                        If TempConc.H < Dmax Then
                            TempConc.H = TempConc.H + DSslab
                        Else
                            Exit Do
                        End If
                    Else : Exit Do
                    End If
                Loop

                ' Each active combination is re-evaluated with the chosen section. Pall is Pult/K
                ' rounded to 2 decimals, geotechnical values are zeroed, and StressCheck is
                ' overwritten.
                If UP_STRESS Then
                    TempConc.Copy(S)
                    For ImX = 0 To nSPx
                        If MySP(nSP).IsActive(ImX) Then
                            LD = W_Slab(TempConc, 1, MyI, G_Conc)
                            wLS = MySP(nSP).wL(ImX)
                            FLS = MySP(nSP).S * (1.4 * LD + K * wLS) * Mcr ^ 2 / 8
                            MX = Mu_RectConc(TempConc, K * MySP(nSP).Fx(ImX), True, 1, ConcreteCodes(ConcCode).fb)
                            'Convert from kips to kips per unit width
                            xP1 = Pu_RectSlab(TempConc, FLS, MySP(nSP).Fx(ImX) * K, MX, 1) / WidthFt
                            xStress = Sqrt(((MySP(nSP).Fx(ImX) * K) / xP1) ^ 2 + ((K * FLS) / MX) ^ 2)
                            MySP(nSP).PallSTR(ImX) = Round(xP1 / K, 2)
                            MySP(nSP).PultSTR(ImX) = Round(xP1, 2)
                            MySP(nSP).Pall(ImX) = MySP(nSP).PallSTR(ImX)
                            MySP(nSP).Pult(ImX) = MySP(nSP).PultSTR(ImX)
                            MySP(nSP).PallGEO(ImX) = 0.0
                            MySP(nSP).PultGEO(ImX) = 0.0
                            MySP(nSP).StressCheck(ImX) = xStress
                        End If
                    Next
                End If
            ElseIf MyI.UnitSystem = 2 Then 'METRIC VERSION ********************************************************
                ' The metric branch scales the thickness step and limit by 1/2.54 to match the
                ' converted section's length units.
                My_Ds = DSslab / 2.54
                HT = Dmax / 2.54
                Nz = MySP.Count - 1

                ' Working copies of every support are sized to the first support's combination
                ' count, filled by CopySupport, then converted. The caller's supports stay
                ' untouched until success.
                Dim SPz(Nz) As Support
                nSPx = MySP(0).IsActive.GetUpperBound(0)
                For ImX = 0 To Nz
                    SPz(ImX) = New Support
                    REDIM_Support_Parameters(nSPx, SPz(ImX))
                Next

                'MySP is in N, N-mm units and needs to be converted to kips, in-kips
                For ImX = 0 To Nz
                    CopySupport(MySP(ImX), SPz(ImX), False, True, True)
                Next

                S.Copy(TempConc)

                ' Supports and section are converted with UnitConvert(0) so the search uses the
                ' same formulas and constants as the English branch.
                For ImX = 0 To Nz
                    ModifyUnits_Supports(SPz(ImX), UnitConvert(0), False, DS1.GetNumberOfStages, False, False)
                Next
                TempConc.ModifyUnits(UnitConvert(0))

                ' The governing combination jz from the first scan is reused on the converted
                ' copy, along with its moment and unbraced length.
                Moment_xlSTR = SPz(nSP).Fx(jz)
                If SPz(nSP).UseCustomUnbraced Then
                    Mcr = SPz(nSP).LuV
                Else
                    Mcr = SPz(nSP).Lfree
                End If

334:
                ' Thickening jumps back here with GoTo, so weight, width, FLS and the candidate
                ' index are recomputed for each new H.
                LD = W_Slab(TempConc, 1, MyI, G_Conc)
                WidthFt = TempConc.Bf / 12.0

                wLS = SPz(nSP).wL(jz)

                FLS = SPz(nSP).S * (1.4 * LD + K * wLS) * Mcr ^ 2 / 8

                ImX = -1

                ' The same size and spacing grid as the English branch. Smin, Smax and DS are
                ' applied to the converted Bf without scaling.
                For WID = Smin To Smax Step DS
                    For I1 = 0 To R.GetUpperBound(0)
                        TempConc.RSbot(0).R = R(I1)
                        TempConc.RSbot(0).Ast = (R(I1).Ast * TempConc.Bf) / WID
                        TempConc.RSbot(0).N = TempConc.Bf / WID
                        ImX = ImX + 1
                        ReDim Preserve AsX3(ImX), DCRx(ImX), StressX3(ImX), MallX3(ImX), Rx(ImX)
                        MallX3(ImX) = TempConc.RSbot(0).N
                        Rx(ImX) = TempConc.RSbot(0).R
                        MinAs = Concrete_Amin(0, TempConc)
                        If TempConc.RSbot(0).Ast < MinAs Then
                            DCRx(ImX) = False
                        Else
                            MaxAs = Concrete_Asmax_Comp(0, TempConc)
                            If (TempConc.RSbot(0).Ast + TempConc.RStop(0).Ast) > MaxAs Then
                                DCRx(ImX) = False
                            Else
                                Try
                                    If TempConc.Type = 0 Then
                                        MX = Mu_RectConc(TempConc, Moment_xlSTR * K, True, 1, ConcreteCodes(ConcCode).fb)
                                        'Convert from kips to kips per unit width
                                        xP1 = Pu_RectSlab(TempConc, FLS, Moment_xlSTR * K, MX, 1) / WidthFt
                                        ' Here zero axial capacity fails for a positive moment.
                                        ' The English branch accepts zero.
                                        If Moment_xlSTR >= 0 Then
                                            If xP1 > 0.0 Then
                                                DCRx(ImX) = True
                                            Else
                                                DCRx(ImX) = False
                                            End If
                                        Else
                                            If xP1 < 0.0 Then
                                                DCRx(ImX) = True
                                            Else
                                                DCRx(ImX) = False
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    xP1 = 0.0 : DCRx(ImX) = False
                                End Try
                                'NOTE: MU and PU are already in terms of K (i.e. K = 1.7 MULTIPLIED ALREADY in the lines above)
                                'Try catch here in case Pu is less than or equal to zero (in which case there is no solution)
                                Try
                                    xStress = Sqrt(((Moment_xlSTR * K) / xP1) ^ 2 + ((K * FLS) / MX) ^ 2)
                                Catch ex As Exception
                                    DCRx(ImX) = False : xStress = 100000.0
                                End Try
                                AsX3(ImX) = TempConc.RSbot(0).Ast
                                StressX3(ImX) = xStress
                            End If
                        End If
                    Next
                Next

                ' Keeps the passing candidate with the least steel. Failing that, thickening
                ' repeats while H is below the converted limit.
                MIN_Ast = 1000000.0
                For I3 = 0 To ImX
                    If DCRx(I3) And StressX3(I3) <= 1.0 AndAlso AsX3(I3) < MIN_Ast Then
                        TempConc.RSbot(0).R = Rx(I3)
                        TempConc.RSbot(0).Ast = AsX3(I3)
                        TempConc.RSbot(0).N = MallX3(I3)
                        UP_STRESS = True
                        MIN_Ast = AsX3(I3)
                    End If
                Next
                If Not UP_STRESS And IncreaseThickness Then
                    If TempConc.H < HT Then
                        TempConc.H = TempConc.H + My_Ds
                        GoTo 334
                    End If
                End If

                ' Capacities and StressCheck are written into the converted support copy. They
                ' reach MySP only through the swap below.
                If UP_STRESS Then
                    For ImX = 0 To nSPx
                        If SPz(nSP).IsActive(ImX) Then
                            LD = W_Slab(TempConc, 1, MyI, G_Conc)
                            wLS = SPz(nSP).wL(ImX)
                            FLS = SPz(nSP).S * (1.4 * LD + K * wLS) * Mcr ^ 2 / 8
                            MX = Mu_RectConc(TempConc, K * SPz(nSP).Fx(ImX), True, 1, ConcreteCodes(ConcCode).fb)
                            'Convert from kips to kips per unit width
                            xP1 = Pu_RectSlab(TempConc, FLS, SPz(nSP).Fx(ImX) * K, MX, 1) / WidthFt
                            xStress = Sqrt(((SPz(nSP).Fx(ImX) * K) / xP1) ^ 2 + ((K * FLS) / MX) ^ 2)
                            SPz(nSP).PallSTR(ImX) = Round(xP1 / K, 2)
                            SPz(nSP).PultSTR(ImX) = Round(xP1, 2)
                            SPz(nSP).Pall(ImX) = SPz(nSP).PallSTR(ImX)
                            SPz(nSP).Pult(ImX) = SPz(nSP).PultSTR(ImX)
                            SPz(nSP).PallGEO(ImX) = 0.0
                            SPz(nSP).PultGEO(ImX) = 0.0
                            SPz(nSP).StressCheck(ImX) = xStress
                        End If
                    Next
                End If

                ' Section and supports are converted back with UnitConvert(1), and the True
                ' argument marks the reverse direction. Errors are shown but do not stop the
                ' method.
                Try
                    TempConc.ModifyUnits(UnitConvert(1))
                    Nz = SPz.GetUpperBound(0)
                    For ImX = 0 To Nz
                        ModifyUnits_Supports(SPz(ImX), UnitConvert(1), True, DS1.GetNumberOfStages, False, False)
                    Next
                Catch ex As Exception
                    MsgBox(ex.ToString, 0 + 0, MyProgName + ": ERROR CONVERTING UNITS TEMP SLABS")
                End Try

                Try
                    If UP_STRESS Then
                        TempConc.Copy(S)
                        For ImX = 0 To Nz
                            ' On success each list slot is replaced by its converted copy, so MySP
                            ' holds new Support objects rather than updated originals.
                            MySP(ImX) = SPz(ImX)
                        Next
                    End If
                Catch ex As Exception
                    MsgBox(ex.ToString, 0 + 0, MyProgName + ": ERROR PASSING PARAMETERS TO PERMANENT SLABS")
                End Try
            End If
        Catch ex As Exception
            ' Any other failure is reported in a message box, and the method returns UP_STRESS as
            ' it stood when the error occurred.
            MsgBox(ex.ToString, 0 + 0, MyProgName + ": REDESIGN CONCRETE ERROR")
        End Try
        Return UP_STRESS
    End Function
End Module
