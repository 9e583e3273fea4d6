' Computes the section quantities used elsewhere: area, Ixx and Sxx, net and gross concrete area,
' EA, weight, prestress totals, casing diameters and axial and moment utilisation ratios. Each
' geometric routine selects its formula from Me.Type and reads the stored dimensions, the rebar
' layers and the steel members in SteelBMS. Material data comes either from arrays passed in or
' from the module-level MOD_3D_Project and Project3D collections. Several routines write back to
' the instance: Tw is defaulted to Bf, H and A are reset to a casing bore, and bars are renamed or
' swapped. Results from later calls can therefore depend on which of these ran first.
Partial Module MOD_ConcreteSections
    Partial Public Class ConcreteSection
        ''' <summary>
        ''' Compared with Me.Type alongside the WALL_Sec values, so timber sections skip the casing
        ''' and concrete branches below.
        ''' </summary>
        Public Const Section_Type_Timber As Integer = 10

        ''' <summary>
        ''' Each index i pairs FX(i) with MX(i) as one load point, and its results go to the same
        ''' index of MxULT, Pult and STRrat. MX and all three outputs are indexed with FX's bounds,
        ''' so each needs at least as many elements as FX. Any exception escaping an inner Try is
        ''' swallowed by the outer Catch and ends the loop, leaving the remaining entries unwritten.
        ''' </summary>
        Public Sub UltimateMoments_STRChecksStageMultiplePoints(ByRef MySLB As ConcreteSection, ByRef UseCombinedMethodB As Boolean, ByRef FX() As Double, ByRef MX() As Double,
                                                                ByRef MxULT() As Double, ByRef Pult() As Double, ByRef STRrat() As Double)
            Dim i As Integer
            Dim Pcap, Pcap2, Mcap, Mcap2 As Object
            Dim Mut, Pact, Pul As Double
            Dim TEMP_MX, MCOMB, EPanel, RAT, ELB As Double
            Try
                ' Baseline capacities at zero moment. Each load point starts from these before any
                ' load-dependent query.
                DetermineAllowableAxialLoadFromEnvelope(MySLB, Pcap, Pcap2, 0, False)
            Catch ex As Exception
            End Try
            Try
                ' Baseline moment capacities at zero axial load.
                DetermineAllowableMomentsFromEnvelope(MySLB, Mcap, Mcap2, 0, True)
            Catch ex As Exception
            End Try
            Try
                For i = 0 To FX.GetUpperBound(0)
                    ' Resets every working value for each point. A point with FX and MX both zero
                    ' therefore reports MxULT = Mcap, Pult = Pcap2 and STRrat = 0.
                    TEMP_MX = CDbl(Mcap2) : EPanel = CDbl(Mcap) : Mut = CDbl(Pcap2) : Pul = CDbl(Pcap) : Pact = Mut : MCOMB = EPanel : RAT = 0 : ELB = 0
                    If FX(i) <> 0 Or MX(i) <> 0 Then
                        If UseCombinedMethodB = False Then
                            Try
                                ' Method A queries moment capacity at this point's axial load. If
                                ' that query fails, both moment capacities drop to zero.
                                DetermineAllowableMomentsFromEnvelope(MySLB, EPanel, TEMP_MX, FX(i), True)
                            Catch ex As Exception
                                TEMP_MX = 0 : EPanel = 0
                            End Try
                            Try
                                ' Axial capacities at this point's moment. Pul is the value later
                                ' used for negative FX, and Mut the value used for zero or
                                ' positive FX.
                                DetermineAllowableAxialLoadFromEnvelope(MySLB, Pul, Mut, MX(i), True)
                            Catch ex As Exception
                                Pul = 0 : Mut = 0
                            End Try
                            ' The sign of MX picks which moment capacity governs, and the sign of
                            ' FX picks which axial capacity governs. Both axial capacities are
                            ' made positive. Example: FX = -200 with Pul = -1000 gives Pact =
                            ' 1000.
                            If MX(i) >= 0 Then MCOMB = EPanel Else MCOMB = TEMP_MX
                            If FX(i) >= 0 Then Pact = Math.Abs(Mut) Else Pact = Math.Abs(Pul)
                            Try
                                ' Axial and moment utilisations are taken separately and the
                                ' larger one wins. Example: FX = 200 with Pact = 1000 gives 0.2,
                                ' and MX = 50 with MCOMB = 100 gives 0.5, so RAT = 0.5.
                                Dim EFX As Double = Math.Abs(FX(i) / Pact)
                                ELB = Math.Abs(MX(i) / MCOMB)
                                RAT = Math.Max(EFX, ELB)
                            Catch ex As Exception
                                RAT = 100
                            End Try
                        Else
                            ' Method B fills Pact and MCOMB in one call using the load vector
                            ' (MX(i), FX(i)). This call has no Try of its own, so a failure here
                            ' is caught by the outer handler and ends the loop.
                            DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(MySLB, Pact, MCOMB, Pul, TEMP_MX, MX(i), FX(i), True)
                            Try
                                ' Ratio of the load vector's length to the capacity vector's
                                ' length. Example: FX = 300 and MX = 400 give 500, and Pact = 600
                                ' with MCOMB = 800 gives 1000, so RAT = 0.5.
                                RAT = (Math.Sqrt(MX(i) ^ 2 + FX(i) ^ 2)) / (Math.Sqrt(Pact ^ 2 + MCOMB ^ 2))
                            Catch ex As Exception
                                RAT = 100
                            End Try
                        End If
                    End If
                    MxULT(i) = MCOMB : Pult(i) = Pact : STRrat(i) = RAT
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the bar in each top and bottom layer with the "#" bar chosen by
        ''' ReturnEquivalentUSbar, then recomputes the layer total Ast as bar Ast times N. Rv is
        ''' swapped only when its Ast is positive, and it has no layer total to refresh.
        ''' </summary>
        Public Sub SetUpUSbarsApproximate()
            If Me.RStop Is Nothing = False Then
                For i = 0 To RStop.GetUpperBound(0)
                    RStop(i).R = Me.ReturnEquivalentUSbar(RStop(i).R)
                    RStop(i).Ast = RStop(i).R.Ast * RStop(i).N
                Next i
            End If
            If Me.RSbot Is Nothing = False Then
                For i = 0 To RSbot.GetUpperBound(0)
                    RSbot(i).R = Me.ReturnEquivalentUSbar(RSbot(i).R)
                    RSbot(i).Ast = RSbot(i).R.Ast * RSbot(i).N
                Next i
            End If
            If Rv.Ast > 0 Then Rv = Me.ReturnEquivalentUSbar(Rv)
        End Sub

        ''' <summary>
        ''' Bars whose name is Nothing or already starts with "#" come back unchanged. Otherwise the
        ''' result is the first "#" entry in Rebars order whose Ast is at least the current Ast, so
        ''' it is the smallest adequate bar only if Rebars is in ascending order. Example: with "#"
        ''' entries of 200, 310 and 400 in that order and A = 300, the 310 bar is returned. If no
        ''' entry is large enough, the original bar is returned.
        ''' </summary>
        Public Function ReturnEquivalentUSbar(ByRef R As MOD_Concrete.Rebar) As MOD_Concrete.Rebar
            Dim i As Integer
            Dim A As Double
            Dim Rnew As MOD_Concrete.Rebar
            Rnew = R
            If R.Name Is Nothing = False AndAlso R.Name.StartsWith("#") = False Then
                A = R.Ast
                For i = 0 To Rebars.GetUpperBound(0)
                    If Rebars(i).Name.StartsWith("#") Then
                        If Rebars(i).Ast >= A Then
                            Return Rebars(i)
                        End If
                    End If
                Next i
            End If
            Return Rnew
        End Function

        ''' <summary>
        ''' Renames every bar in both layer arrays and Rv through the ByRef overload. Rv is only
        ''' renamed when its Ast is positive.
        ''' </summary>
        Public Sub AdjustMetricRebarNameFtoPHI()
            Dim i As Integer
            If RStop Is Nothing = False Then
                For i = 0 To RStop.GetUpperBound(0)
                    Me.AdjustMetricRebarNameFtoPHI(RStop(i).R)
                Next i
            End If
            If RSbot Is Nothing = False Then
                For i = 0 To RSbot.GetUpperBound(0)
                    Me.AdjustMetricRebarNameFtoPHI(RSbot(i).R)
                Next i
            End If
            If Rv.Ast > 0 Then Me.AdjustMetricRebarNameFtoPHI(Rv)
        End Sub

        Public Sub AdjustMetricRebarNameFtoPHI(ByRef R As MOD_Concrete.Rebar)
            If R.Name Is Nothing = False Then
                ' Replace swaps every "F" in the name for GREEK_PHI, not just the leading one.
                ' Names that do not start with "F" are left untouched.
                If R.Name.StartsWith("F") Then R.Name = R.Name.Replace("F", GREEK_PHI)
            End If
        End Sub

        ''' <summary>
        ''' Sets H and Bf from Wwall and Swall scaled by ConvLD, then recomputes A and Ixx so both
        ''' reflect the new dimensions. CIRCULAR ignores Swall and sets Bf equal to H. RectWall also
        ''' sets Tw equal to Bf. Types not listed keep their existing Bf.
        ''' </summary>
        Public Sub Update_Section_PropertiesWall(ByRef Wwall As Double, ByRef Swall As Double, ByRef DoRound As Boolean, ByRef MyI As ProjectInformation)
            Me.H = Wwall * MyI.ConvLD
            Select Case Me.Type
                Case WALL_Sec.CIRCULAR
                    Me.Bf = Me.H
                Case WALL_Sec.T, WALL_Sec.L, WALL_Sec.C, WALL_Sec.T2
                    Me.Bf = Swall * MyI.ConvLD
                Case WALL_Sec.RectWall
                    Me.Bf = Swall * MyI.ConvLD : Me.Tw = Me.Bf
            End Select
            Me.A = Me.Return_Area(DoRound, MyI)
            Me.Ixx = Me.Return_Ixx(DoRound, MyI)
        End Sub

        '---> A
        Public Function Return_Area(ByVal DoRound As Boolean, ByRef MyI As ProjectInformation) As Double
            Dim A As Double
            ' A type with no matching Case returns 0.
            Select Case Me.Type
                Case WALL_Sec.CIRCULAR
                    A = Math.PI * Me.H ^ 2 / 4
                Case WALL_Sec.CIRC_CONC_INSIDE_STEEL
                    A = (Math.PI * (Me.H ^ 2 - Me.Dinside ^ 2)) / 4
                Case WALL_Sec.POLY_OCTOGON
                    ' Reduces to 4·H²·sin45° ≈ 2.828·H², which is the area of a regular octagon
                    ' whose vertices sit at distance H from the centre.
                    A = 8 * ((1 * Me.H) * Math.Cos(22.5 / 180 * Math.PI) * (Me.H * Math.Sin(22.5 / 180 * Math.PI)))
                Case WALL_Sec.T, WALL_Sec.L, WALL_Sec.T2, WALL_Sec.C
                    ' Full flange plus the web below it. Example: Bf = 1000, Tf = 200, H = 600 and
                    ' Tw = 300 give 200000 + 120000 = 320000.
                    A = Me.Bf * Me.Tf + (Me.H - Me.Tf) * Me.Tw
                Case WALL_Sec.RectWall
                    A = Me.Bf * Me.H
            End Select
            If DoRound = True Then A = Math.Round(A, MyI.RoundA)
            Return A
        End Function

        '---> Ixx
        Public Function Return_Ixx(ByVal DoRound As Boolean, ByRef MyI As ProjectInformation) As Double
            Dim I As Double
            ' Types with no matching Case return 0. Rounding uses the RoundIX setting.
            Select Case Me.Type
                Case WALL_Sec.CIRCULAR
                    I = PipeI(Me.H, 0.5 * Me.H, MyI.RoundIX)
                Case WALL_Sec.T, WALL_Sec.L, WALL_Sec.T2, WALL_Sec.C
                    I = Me.Tbeam_Ixx
                Case WALL_Sec.RectWall
                    I = Me.RectBeam_Ixx
            End Select
            If DoRound = True Then I = Math.Round(I, MyI.RoundIX)
            Return I
        End Function

        Public Function RectBeam_Ixx() As Double
            ' The result varies with the cube of H. Return_Sxx divides this value by 0.5·H, giving
            ' Bf·H²/6.
            Return (Me.Bf * Me.H ^ 3) / 12
        End Function

        Public Function Tbeam_Ixx() As Double
            Return Me.Return_I_for_T_Beam(Me.H, Me.Tf, Me.Tw, Me.Bf)
        End Function

        ''' <summary>
        ''' The subtracted term is the first moment of the web (full depth) plus the flange overhang
        ''' about the flange's outer face, divided by the area. So y is D minus the centroid's
        ''' distance from that face, which is the centroid's distance from the web end. Example: D =
        ''' 600, Tf = 200, Tw = 300 and Beff = 1000 give 136e6 / 640000 = 212.5, so y = 387.5. When
        ''' the area is zero or negative, IsVALID stays False and y is returned as 0.
        ''' </summary>
        Private Function Return_y_for_T_Beam(ByRef D As Double, ByRef Tf As Double, ByRef Tw As Double, ByRef Beff As Double, ByRef IsVALID As Boolean) As Double
            Dim y As Double                '//location from TOP
            Dim DenSEC As Double
            IsVALID = False
            Dim Aoffset As Double = D - Tf
            DenSEC = Beff * Tf + Aoffset * Tw
            If DenSEC > 0 Then
                y = D - (D ^ 2 * Tw + Tf ^ 2 * (Beff - Tw)) / (2 * DenSEC)
                IsVALID = True
            End If
            Return y
        End Function

        ''' <summary>
        ''' Sums second moments about the centroid. The web below the centroid gives Tw·y³/3, and
        ''' the full width above it gives Beff·(D−y)³/3 minus the void beside the web. For the
        ''' line-170 example this is 27.05e9 / 3 ≈ 9.017e9, matching the parallel-axis sum of flange
        ''' and web. It returns 0 when the centroid is invalid.
        ''' </summary>
        Private Function Return_I_for_T_Beam(ByRef D As Double, ByRef Tf As Double, ByRef Tw As Double, ByRef Beff As Double) As Double
            Dim y, Ic As Double
            Dim IsVALID As Boolean
            y = Return_y_for_T_Beam(D, Tf, Tw, Beff, IsVALID)
            If IsVALID = True Then
                Ic = (1 / 3) * (Tw * y ^ 3 + Beff * (D - y) ^ 3 - (Beff - Tw) * (D - y - Tf) ^ 3)
            End If
            Return Ic
        End Function

        '---> Sxx
        Public Function Return_Sxx(ByVal DoRound As Boolean, ByRef MyI As ProjectInformation) As Double
            Dim S As Double
            Select Case Me.Type
                Case WALL_Sec.CIRCULAR
                    S = PipeSxx(Me.H, 0.5 * Me.H, MyI.RoundIX)
                Case WALL_Sec.T, WALL_Sec.L, WALL_Sec.T2, WALL_Sec.C
                    S = Me.Return_Sxx_for_T_Beam(Me.H, Me.Tf, Me.Tw, Me.Bf)
                Case WALL_Sec.RectWall
                    S = RectBeam_Ixx() / (0.5 * Me.H)
            End Select
            If DoRound = True Then S = Math.Round(S, MyI.RoundIX)
            Return S
        End Function

        ''' <summary>
        ''' Same inertia as Return_I_for_T_Beam, divided by y, the centroid's distance from the web
        ''' end. For the line-170 example this gives 9.017e9 / 387.5 ≈ 2.327e7.
        ''' </summary>
        Private Function Return_Sxx_for_T_Beam(ByRef D As Double, ByRef Tf As Double, ByRef Tw As Double, ByRef Beff As Double) As Double
            Dim y, Ic As Double
            Dim IsVALID As Boolean
            y = Return_y_for_T_Beam(D, Tf, Tw, Beff, IsVALID)
            If IsVALID = True Then
                Ic = (1 / 3) * (Tw * y ^ 3 + Beff * (D - y) ^ 3 - (Beff - Tw) * (D - y - Tf) ^ 3)
                Ic *= 1 / y
            End If
            Return Ic
        End Function

        Public Sub ResetBasedOnExternalCasing(OptAsk As Boolean)
            Dim i As Integer
            Dim Dnew As Double
            Dim UseCase As Boolean
            ' Applies only to non-timber, non-steel sections that are flagged as having steel
            ' members.
            If Me.Type <> Section_Type_Timber AndAlso Me.Type <> WALL_Sec.STEELSection AndAlso Me.HasSteelBeams = True Then
                ' An empty member list clears the HasSteelBeams flag.
                If Me.HasSteelBeams = True AndAlso Me.SteelBMS.Count <= 0 Then Me.HasSteelBeams = False
                If Me.SteelBMS.Count > 0 Then

                    For i = 0 To Me.SteelBMS.Count - 1
                        ' Only the first external Type 1 member is used. The Exit Sub below runs
                        ' after it whatever the outcome.
                        If Me.SteelBMS(i).IsInternal = False AndAlso Me.SteelBMS(i).BM.Type = 1 Then 'Circular Pipe
                            ' Dnew is the pipe's inner bore: D minus twice tP.
                            Dnew = Me.SteelBMS(i).BM.D - 2 * Me.SteelBMS(i).BM.tP
                            ' With OptAsk, the user is asked only when H differs from the bore. If
                            ' H already matches, UseCase stays False, which changes nothing.
                            ' Without OptAsk, the resize always happens.
                            If OptAsk = True Then
                                If Dnew <> Me.H Then
                                    If MsgBox("The concrete diameter is different from the external casing internal diameter." &
                    "Would you like to resize the concrete diameter to match the internal pipe size?", vbYesNo,
                              "Concrete section " & Me.Name & ": Warning") = vbYes Then UseCase = True
                                End If
                            Else : UseCase = True
                            End If
                            If UseCase = True Then
                                ' A is recomputed with the solid-circle formula whatever the
                                ' section's Type.
                                Me.H = Dnew : Me.A = (Math.PI * (Me.H ^ 2)) / 4
                            End If
                            Exit Sub
                        End If
                    Next i
                End If
            End If
        End Sub

        ''' <summary>
        ''' For a steel section, the first member counts as a casing when it is Type 1, unless
        ''' concrete is present and H exceeds its D. For other sections, any external Type 1 member
        ''' with D at least H sets the result to True.
        ''' </summary>
        Public Function HasExternalCasing() As Boolean
            HasExternalCasing = False
            If Me.Type <> Section_Type_Timber Then
                If Me.Type = WALL_Sec.STEELSection Then
                    If SteelBMS(0).BM.Type = 1 Then
                        HasExternalCasing = True
                        If Me.SteelSecHasConc = True AndAlso Me.H > Me.SteelBMS(0).BM.D Then HasExternalCasing = False
                    End If
                Else
                    If Me.HasSteelBeams = True AndAlso Me.SteelBMS.Count > 0 Then
                        For i = 0 To Me.SteelBMS.Count - 1
                            If Me.SteelBMS(i).BM.Type = 1 AndAlso Me.SteelBMS(i).IsInternal = False AndAlso
                                Me.SteelBMS(i).BM.D >= Me.H Then HasExternalCasing = True
                        Next i
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns -1 when nothing qualifies: timber, a steel section whose first member is not
        ''' Type 1, or a concrete section without steel members. Otherwise it returns the larger of
        ''' the section's own diameter and any external Type 1 member's D. Example: H = 600 with an
        ''' external pipe of D = 610 gives 610.
        ''' </summary>
        Public Function ExternalCasingAndSectionDiameter() As Double
            ExternalCasingAndSectionDiameter = -1
            If Me.Type <> Section_Type_Timber Then
                If Me.Type = WALL_Sec.STEELSection Then
                    If SteelBMS(0).BM.Type = 1 Then
                        ExternalCasingAndSectionDiameter = SteelBMS(0).BM.D
                        If Me.SteelSecHasConc = True AndAlso Me.H > Me.SteelBMS(0).BM.D Then
                            ' Reached only when H exceeds D, so this yields H.
                            ExternalCasingAndSectionDiameter = Math.Max(Me.H, ExternalCasingAndSectionDiameter)
                        End If
                    End If
                Else
                    If Me.HasSteelBeams = True Then
                        ExternalCasingAndSectionDiameter = Me.H
                        If Me.SteelBMS.Count > 0 Then
                            For i = 0 To SteelBMS.Count - 1
                                If SteelBMS(i).BM.Type = 1 AndAlso SteelBMS(i).IsInternal = False Then
                                    ExternalCasingAndSectionDiameter = Math.Max(ExternalCasingAndSectionDiameter, SteelBMS(i).BM.D)
                                End If
                            Next i
                        End If
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns the percentage of total longitudinal bar area over gross concrete area. Example:
        ''' 4000 over 400000 gives 1.0. Any exception gives -1.
        ''' </summary>
        Public Function ReturnReinforcementPercent() As Double
            Try
                Dim ArebarsTot As Double = Me.ReturnTotalLongBarArea
                ' The bar total is copied before the next call, because ReturnGrossConcreteArea
                ' zeroes the ArebarsTot argument it receives by reference.
                Dim ANety As Double = ArebarsTot
                Dim AConc As Double
                AConc = Me.ReturnGrossConcreteArea(ArebarsTot)
                Return 100.0# * (ANety / AConc)
            Catch ex As Exception
            End Try
            Return -1
        End Function

        ''' <summary>
        ''' Starts from the gross area for the type, then subtracts internal steel member areas and
        ''' the longitudinal rebar area, clamping at zero. ArebarsTot is reset and returns the rebar
        ''' area that was subtracted. Steel sections skip both subtractions and return ArebarsTot =
        ''' 0.
        ''' </summary>
        Public Function ReturnNetConcreteArea(ByRef ArebarsTot As Double, ByRef P3 As Project3D_Deep) As Double
            Dim AConc As Double
            Dim NetArebars As Boolean = True
            ArebarsTot = 0
            Select Case Me.Type
                Case WALL_Sec.RectWall
                    ' Writes Tw back to the instance when it is zero, so later calls see Tw equal
                    ' to Bf.
                    If Me.Tw = 0 Then Me.Tw = Me.Bf
                    AConc = Me.H * Me.Tw
                ' CInt(Me.Section) is evaluated when the Select runs, so any Type equal to that
                ' value also takes the T formula.
                Case WALL_Sec.T, CInt(Me.Section), WALL_Sec.L
                    AConc = Me.H * Me.Tw + Me.Tf * (Me.Bf - Me.Tw)
                Case WALL_Sec.C, WALL_Sec.T2
                    AConc = Me.H * Me.Tw + Me.Tf * (Me.Bf - Me.Tw)
                Case WALL_Sec.CIRCULAR
                    AConc = Math.PI * Me.H ^ 2 / 4
                Case WALL_Sec.CIRC_RING
                    AConc = Me.A
                Case WALL_Sec.CIRC_CONC_INSIDE_STEEL
                    AConc = Math.PI * (Me.H ^ 2 - Me.Dinside ^ 2) / 4
                    AConc = Math.Max(AConc, 0)
                Case WALL_Sec.POLY_OCTOGON
                    AConc = 8 * ((1 * Me.H) * Math.Cos(22.5 / 180 * Math.PI) * (Me.H * Math.Sin(22.5 / 180 * Math.PI)))
                Case WALL_Sec.STEELSection
                    If Me.SteelSecHasConc = True Then
                        AConc = Me.SteelSection_ExternalConcreteArea + Me.SteelSection_InternalConcreteArea
                    End If
                    NetArebars = False
            End Select
            If NetArebars = True Then
                If Me.HasSteelBeams = True Then
                    If Me.SteelBMS.Count > 0 Then
                        For i = 0 To Me.SteelBMS.Count - 1
                            If Me.SteelBMS(i).IsInternal = True Then
                                AConc = AConc - Me.SteelBMS(i).BM.A
                            End If
                        Next i
                    End If
                    ' When steel members exist, the rebar total comes from a detailed section
                    ' built from this one using P3's materials rather than from
                    ' ReturnTotalLongBarArea.
                    Dim Meshed As New MOD_ConcreteDetailSection.ConcreteDetailedSection
                    Meshed.SetFromConcreteSection(Me, 0, True, False, False, 0, Me.IsBeam, 1,
                                                  P3.Concrete, P3.RebarSteel, P3.GeneralInfo, P3)
                    Dim ArebarConc As Double = Meshed.ReturnReinforcementBarTotalArea
                    ArebarsTot = ArebarConc
                    AConc = AConc - ArebarConc
                    AConc = Math.Max(AConc, 0)
                Else
                    ArebarsTot = Me.ReturnTotalLongBarArea
                    AConc = AConc - ArebarsTot
                    AConc = Math.Max(AConc, 0)
                End If
            End If
            Return AConc
        End Function

        ''' <summary>
        ''' Same procedure as the P3 overload, but takes the material arrays and ProjectInformation
        ''' directly. It has no CInt(Me.Section) case.
        ''' </summary>
        Public Function ReturnNetConcreteArea(ByRef ArebarsTot As Double, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation) As Double
            Dim AConc As Double
            Dim NetArebars As Boolean = True
            ArebarsTot = 0
            Select Case Me.Type
                Case WALL_Sec.RectWall
                    If Me.Tw = 0 Then Me.Tw = Me.Bf
                    AConc = Me.H * Me.Tw
                Case WALL_Sec.T, WALL_Sec.L
                    AConc = Me.H * Me.Tw + Me.Tf * (Me.Bf - Me.Tw)
                Case WALL_Sec.C, WALL_Sec.T2
                    AConc = Me.H * Me.Tw + Me.Tf * (Me.Bf - Me.Tw)
                Case WALL_Sec.CIRCULAR
                    AConc = Math.PI * Me.H ^ 2 / 4
                Case WALL_Sec.CIRC_RING
                    AConc = Me.A
                Case WALL_Sec.CIRC_CONC_INSIDE_STEEL
                    AConc = Math.PI * (Me.H ^ 2 - Me.Dinside ^ 2) / 4
                    AConc = Math.Max(AConc, 0)
                Case WALL_Sec.POLY_OCTOGON
                    AConc = 8 * ((1 * Me.H) * Math.Cos(22.5 / 180 * Math.PI) * (Me.H * Math.Sin(22.5 / 180 * Math.PI)))
                Case WALL_Sec.STEELSection
                    If Me.SteelSecHasConc = True Then
                        AConc = Me.SteelSection_ExternalConcreteArea + Me.SteelSection_InternalConcreteArea
                    End If
                    NetArebars = False
            End Select
            If NetArebars = True Then
                If Me.HasSteelBeams = True Then
                    If Me.SteelBMS.Count > 0 Then
                        For i = 0 To Me.SteelBMS.Count - 1
                            If Me.SteelBMS(i).IsInternal = True Then
                                AConc = AConc - Me.SteelBMS(i).BM.A
                            End If
                        Next i
                    End If
                    Dim Meshed As New MOD_ConcreteDetailSection.ConcreteDetailedSection
                    Meshed.SetFromConcreteSection(Me, 0, True, False, False, 0, Me.IsBeam, 1,
                                                  MCONC, MREB, MyI)
                    Dim ArebarConc As Double = Meshed.ReturnReinforcementBarTotalArea
                    ArebarsTot = ArebarConc
                    AConc = AConc - ArebarConc
                    AConc = Math.Max(AConc, 0)
                Else
                    ArebarsTot = Me.ReturnTotalLongBarArea
                    AConc = AConc - ArebarsTot
                    AConc = Math.Max(AConc, 0)
                End If
            End If
            Return AConc
        End Function

        ''' <summary>
        ''' Gross area by type with nothing subtracted. ArebarsTot is only zeroed. Types with no
        ''' matching Case, and steel sections without concrete, return 0.
        ''' </summary>
        Public Function ReturnGrossConcreteArea(ByRef ArebarsTot As Double) As Double
            Dim AConc As Double
            ArebarsTot = 0
            Select Case Me.Type
                Case WALL_Sec.RectWall
                    If Me.Tw = 0 Then Me.Tw = Me.Bf
                    AConc = Me.H * Me.Tw
                Case WALL_Sec.T, CInt(Me.Section), WALL_Sec.L
                    AConc = Me.H * Me.Tw + Me.Tf * (Me.Bf - Me.Tw)
                Case WALL_Sec.C, WALL_Sec.T2
                    AConc = Me.H * Me.Tw + Me.Tf * (Me.Bf - Me.Tw)
                Case WALL_Sec.CIRCULAR
                    AConc = Math.PI * Me.H ^ 2 / 4
                Case WALL_Sec.CIRC_RING
                    AConc = Me.A
                Case WALL_Sec.CIRC_CONC_INSIDE_STEEL
                    AConc = Math.PI * (Me.H ^ 2 - Me.Dinside ^ 2) / 4
                    AConc = Math.Max(AConc, 0)
                Case WALL_Sec.POLY_OCTOGON
                    AConc = 8 * ((1 * Me.H) * Math.Cos(22.5 / 180 * Math.PI) * (Me.H * Math.Sin(22.5 / 180 * Math.PI)))
                Case WALL_Sec.STEELSection
                    If Me.SteelSecHasConc = True Then
                        AConc = Me.SteelSection_ExternalConcreteArea + Me.SteelSection_InternalConcreteArea
                    End If
            End Select
            Return AConc
        End Function

        ''' <summary>
        ''' Area of a circle whose diameter is the smaller of the pipe bore (D minus 2·tP) and H.
        ''' Example: D = 600, tP = 10 and H = 700 give a 580 diameter. A first member that is not
        ''' Type 1 returns 0.
        ''' </summary>
        Public Function SteelSection_InternalConcreteArea() As Double
            If Me.SteelBMS(0).BM.Type = 1 Then 'Circular Section
                SteelSection_InternalConcreteArea = Math.Min(Me.SteelBMS(0).BM.D - 2 * Me.SteelBMS(0).BM.tP, Me.H) ^ 2 * Math.PI / 4
            End If
        End Function

        ''' <summary>
        ''' Area inside a circle of diameter H but outside the first member. A circular member
        ''' removes a circle of diameter D, or leaves 0 when H does not exceed D. Any other member
        ''' removes its A, clamped at 0.
        ''' </summary>
        Public Function SteelSection_ExternalConcreteArea() As Double 'WITHOUT REINFORCEMENT
            Dim AE As Double = (Me.H ^ 2) * (Math.PI) / 4
            If Me.SteelBMS(0).BM.Type = 1 Then 'Circular Section
                If Me.H > Me.SteelBMS(0).BM.D Then
                    AE -= (Math.PI * (Me.SteelBMS(0).BM.D ^ 2)) / 4
                Else
                    AE = 0
                End If
            Else
                AE -= Me.SteelBMS(0).BM.A
                AE = Math.Max(AE, 0)
            End If
            Return AE
        End Function

        ''' <summary>
        ''' Returns Object because no type is declared. Net concrete area and rebar area come from
        ''' ReturnNetConcreteArea, which may also default Tw. The modulus values are read from the
        ''' MOD_3D_Project tables by this section's indices, not from P3.
        ''' </summary>
        Public Function GetEA(ByRef MyI As ProjectInformation, ByRef LoadType As Integer, ByRef P3 As Project3D_Deep)
            Dim AConc, [AS], EA, ES As Double
            Dim ArebarsTot As Double
            AConc = ReturnNetConcreteArea(ArebarsTot, P3)
            Dim ESTL, EBACK As Double
            If Me.Type = Section_Type_Timber Then
                ' The timber branch uses a circle of diameter H and ignores the AConc computed
                ' above.
                EA = (Project3D.Timber(Me.TimberMatIndex).E * Me.H ^ 2 * Math.PI / 4)
            Else
                If Me.HasSteelBeams = True Then
                    If Me.SteelBMS.Count > 0 Then
                        For i = 0 To Me.SteelBMS.Count - 1
                            ' ESTL totals A·E over all steel members, and EBACK over the internal
                            ' ones only.
                            ESTL += Me.SteelBMS(i).BM.A * Me.SteelBMS(i).BM.E
                            If Me.SteelBMS(i).IsInternal = True Then EBACK += Me.SteelBMS(i).BM.A * Me.SteelBMS(i).BM.E
                        Next i
                    End If
                End If
                ES = MOD_3D_Project.Concrete(Me.ConcMatIndex).E * AConc
                [AS] = MOD_3D_Project.RebarSteel(Me.RebarMatIndex).E * ArebarsTot
                ' For zero or positive LoadType, concrete, rebar and steel all count in full.
                If LoadType >= 0 Then
                    EA = ES + [AS] + ESTL
                Else
                    EA = [AS] + ESTL + 0.1 * ES
                    ' For negative LoadType, concrete counts at 10%. When rebar is present, the
                    ' steel members count as the larger of the internal part and 0.45 of the
                    ' external part. Example: ESTL = 500 with EBACK = 200 gives max(200, 135) =
                    ' 200. Without rebar, all of ESTL counts.
                    If [AS] > 0 Then EA = ([AS] + Math.Max(EBACK, 0.45 * Math.Max(ESTL - EBACK, 0)) + 0.1 * ES)
                End If
            End If
            ' One ConvFY scale factor is applied to every branch, timber included.
            EA *= MyI.ConvFY
            Return EA
        End Function

        ''' <summary>
        ''' Sums unit-weight times area for concrete, rebar and steel members. Rebar and steel
        ''' members both use the unit weight of MSTL(0). The concrete unit weight comes from MCONC
        ''' at ConcMatIndex.
        ''' </summary>
        Public Function GetWeight(ByRef MyI As ProjectInformation, ByRef MCONC() As StructuralMaterial, ByRef MTIMB() As StructuralMaterial, ByRef MSTL() As StructuralMaterial, ByRef MREB() As StructuralMaterial) As Double
            Dim WREB, WS, W, WC As Double
            Dim gSTEEL As Double = MSTL(0).g
            If Me.Type = WALL_Sec.STEELSection Then
                WS += Me.SteelBMS(0).BM.A
                If Me.SteelSecHasConc = True Then
                    WC = Me.SteelSection_ExternalConcreteArea + Me.SteelSection_InternalConcreteArea
                End If
            Else
                WREB = Me.ReturnTotalLongBarArea * MyI.ConvDX ^ 2
                ' ReturnNetConcreteArea resets and refills WREB through its ByRef argument.
                ' Afterward WREB holds that method's rebar total, and WC holds the concrete area
                ' net of rebar and internal members.
                WC = Me.ReturnNetConcreteArea(WREB, MCONC, MREB, MyI)
                '-----> THESE IN MM3
                WREB *= MyI.ConvDX ^ 2
                WC *= MyI.ConvDX ^ 2
                If Me.HasSteelBeams = True Then
                    For i = 0 To Me.SteelBMS.Count - 1
                        WS += Me.SteelBMS(i).BM.A
                    Next i
                    WS *= MyI.ConvDX ^ 2
                End If
            End If
            W = MCONC(Me.ConcMatIndex).g * WC + WREB * gSTEEL + WS * gSTEEL
            Return W
        End Function

        ''' <summary>
        ''' Each bar carries jackPercentage/100 of Pu, multiplied by the bar count for the layout.
        ''' Layout 1 counts the perimeter of an N×N grid as 2N + 2(N−2): N = 4 gives 12 bars, and
        ''' with jackPercentage 70 and Pu 100 the total is 840. Layout 2 counts 2·(NbarsX + NbarsY),
        ''' and layout 3 sums nBars over the strands. Any other layout value returns 0.
        ''' </summary>
        Public Function returnTotalprestressForce() As Double
            Dim P As Double
            If Me.PRS.PrestressBarLayout = 0 Then 'rectangular layout
                P = Me.PRS.PrestressSet_NbarsX * (Me.PRS.jackPercentage / 100 * Project3D.PrestressedReinforcements(Me.PRS.PrestressBarIndex).Pu)
            ElseIf Me.PRS.PrestressBarLayout = 1 Then ' square layout
                P = (Me.PRS.PrestressSet_NbarsX * 2 + 2 * (Me.PRS.PrestressSet_NbarsX - 2)) * (Me.PRS.jackPercentage / 100 * Project3D.PrestressedReinforcements(Me.PRS.PrestressBarIndex).Pu)
            ElseIf Me.PRS.PrestressBarLayout = 2 Then 'custom layout
                P = (2 * (Me.PRS.PrestressSet_NbarsX + Me.PRS.PrestressSet_NbarsY)) * (Me.PRS.jackPercentage / 100 * Project3D.PrestressedReinforcements(Me.PRS.PrestressBarIndex).Pu)
            ElseIf Me.PRS.PrestressBarLayout = 3 Then ' custom layout 2
                For i = 0 To Me.PRS.PrestressStrands.Count - 1
                    P += (Me.PRS.PrestressStrands(i).nBars * (Me.PRS.jackPercentage / 100 * Project3D.PrestressedReinforcements(Me.PRS.PrestressBarIndex).Pu))
                Next i
            End If
            Return P
        End Function

        ''' <summary>
        ''' Uses the same bar counts per layout as returnTotalprestressForce but with the full Pu,
        ''' without the jack fraction.
        ''' </summary>
        Public Function ReturnTotalprestressTensionCap() As Double
            Dim P As Double
            If Me.PRS.PrestressBarLayout = 0 Then 'rectangular layout
                P = Me.PRS.PrestressSet_NbarsX * (Project3D.PrestressedReinforcements(Me.PRS.PrestressBarIndex).Pu)
            ElseIf Me.PRS.PrestressBarLayout = 1 Then ' square layout
                P = (Me.PRS.PrestressSet_NbarsX * 2 + 2 * (Me.PRS.PrestressSet_NbarsX - 2)) * (Project3D.PrestressedReinforcements(Me.PRS.PrestressBarIndex).Pu)
            ElseIf Me.PRS.PrestressBarLayout = 2 Then 'custom layout
                P = (2 * (Me.PRS.PrestressSet_NbarsX + Me.PRS.PrestressSet_NbarsY)) * (Project3D.PrestressedReinforcements(Me.PRS.PrestressBarIndex).Pu)
            ElseIf Me.PRS.PrestressBarLayout = 3 Then ' custom layout 2
                For i = 0 To Me.PRS.PrestressStrands.Count - 1
                    P += (Me.PRS.PrestressStrands(i).nBars * (Project3D.PrestressedReinforcements(Me.PRS.PrestressBarIndex).Pu))
                Next i
            End If
            Return P
        End Function

        ''' <summary>
        ''' Takes the larger of H and every steel member's D when steel members are flagged.
        ''' </summary>
        Public Function ReturnSectionDepth() As Double
            ReturnSectionDepth = Me.H
            If Me.HasSteelBeams = True AndAlso Me.SteelBMS Is Nothing = False Then
                For i = 0 To Me.SteelBMS.Count - 1
                    ReturnSectionDepth = Math.Max(ReturnSectionDepth, Me.SteelBMS(i).BM.D)
                Next i
            End If
        End Function

        Public Sub SetFcFy(ByRef MATC() As StructuralMaterial, ByRef MATREB() As StructuralMaterial)
            ' An index out of range skips that assignment and leaves the previous value in place.
            ' Execution then continues to the next line.
            On Error Resume Next
            Me.Fc = MATC(Me.ConcMatIndex).Fc
            ' Fy is taken from the rebar material's Fb field.
            Me.Fy = MATREB(Me.RebarMatIndex).Fb
        End Sub

        Public Sub Pass_Fcd_Fyd(ByRef CC As ConcreteCode)
            Dim gam, accF, kta, gams As Double
            gam = CC.gConc : accF = CC.acc : kta = CC.kt
            ' ACI codes force kta to 1, ignoring the code's kt.
            If CC.IsACI = True Then kta = 1.0#
            gams = CC.gSteel
            Dim myS As New RCsolver
            Fcd = myS.Return_Fcd(Me.Fc, gam, accF, kta)
            Fyd = myS.Return_Fyd(Me.Fy, gams)
        End Sub
    End Class
End Module
