' Holds the tieback (ground anchor) data model and its helpers. Design sections are scanned for
' supports whose pile is type 0 to collect their tieback indices, and default tiebacks are seeded
' from the project's last concrete and rebar entries and its first design section's steel codes.
' The side-resistance factor alpha is picked by Adhesion_Mode. The soil-aware TB_AdhesionTB
' overload handles the driven-pile, rock and IS 2911 cases itself and hands every other mode to
' the simpler overload. DrawPlan_Tieback projects a support's free and bonded lengths into plan
' pixels using a GraphSetting's limits, scales and axis reversal.
Imports System.Math
Imports HelixPile.MODgraphs

Partial Module MOD_Tiebacks
    ''' <summary>
    ''' Iused is shared across all sections: each UsedTiebacks call appends after whatever earlier
    ''' sections added, so indices pile up before the single clean-up pass below.
    ''' </summary>
    Public Function UsedTiebacksInAllDesignSections(ByRef DS() As DesignSection, ByRef Iused() As Integer) As Boolean
        Dim j As Integer
        Dim ResB As Boolean

        For j = 0 To DS.GetUpperBound(0)
            If UsedTiebacks(DS(j), Iused) Then ResB = True
        Next
        ' Clean-up runs only when some section had a type-0 support; otherwise Iused is returned
        ' exactly as passed in, possibly Nothing.
        If ResB = True Then
            Mod_Math.Array_removeDuplicates(Iused)
            ' Walking from the top index down keeps positions not yet visited stable while
            ' Array_RemoveItem shifts later items left; entries equal to -1 are dropped after
            ' duplicates are merged.
            For i = Iused.GetUpperBound(0) To 0 Step -1
                If Iused(i) = -1 Then Mod_Math.Array_RemoveItem(Iused, i)
            Next
        End If
        UsedTiebacksInAllDesignSections = ResB
    End Function
    ''' <summary>
    ''' Appends MyPile.Index for each support whose pile type is 0 and returns True if at least one
    ''' was added; with no match or no PileSupports the result is the default False and Iused is
    ''' unchanged.
    ''' </summary>
    Public Function UsedTiebacks(ByRef DS As DesignSection, ByRef Iused() As Integer) As Boolean
        Dim IC As Integer, Last As Integer
        ' A Nothing array starts Last at -1, so the first ReDim Preserve creates element 0.
        If Iused Is Nothing Then
            Last = -1
        Else
            Last = Iused.GetUpperBound(0)
        End If
        If Not DS.PileSupports Is Nothing Then
            For i = 0 To DS.PileSupports.Count - 1
                If DS.PileSupports(i).MyPile.Type = 0 Then
                    Last = Last + 1
                    ReDim Preserve Iused(Last)
                    Iused(Last) = DS.PileSupports(i).MyPile.Index
                    UsedTiebacks = True
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Replaces P3.Tiebacks with three fully initialised tiebacks named "Tieback 0" to "Tieback 2",
    ''' holding 4, 5 and 6 strands.
    ''' </summary>
    Sub SetDefaultTiebacks(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
        ReDim Preserve P3.Tiebacks(2)
        For i = 0 To 2
            ' The constructor already fills most fields; the loop then rewrites them, and the
            ' values set here differ from it in the name, Nstrands, Cmult (2 vs 1) and DFRmult (3
            ' vs 1).
            P3.Tiebacks(i) = New Tieback(MyI, P3)
            P3.Tiebacks(i).StrandColor = Color.Black
            P3.Tiebacks(i).Name = "Tieback " & i
            P3.Tiebacks(i).FixColor = Color.LightGray
            P3.Tiebacks(i).Dfix = 4
            ' When UnitSystem is above 1 the bond diameter becomes 15 divided by that system's Dx
            ' conversion factor, rounded to 3 decimals; otherwise the 4 set above stays.
            If MyI.UnitSystem > 1 Then P3.Tiebacks(i).Dfix = Round(15 / UnitConvert(MyI.UnitSystem - 1).Dx, 3)
            ' Bond area is the circle area of Dfix: for Dfix 4, PI*16/4 = 12.566.
            P3.Tiebacks(i).Afix = Round(PI * P3.Tiebacks(i).Dfix ^ 2 / 4, 3)
            P3.Tiebacks(i).Dstrand = 0.6
            If MyI.UnitSystem > 1 Then P3.Tiebacks(i).Dstrand = Round(1.37 / UnitConvert(MyI.UnitSystem - 1).Dx, 3)
            P3.Tiebacks(i).Astrand = Round(PI * P3.Tiebacks(i).Dstrand ^ 2 / 4, 3)
            P3.Tiebacks(i).Nstrands = 4 + i
            ' Free area is strand area times count: Dstrand 0.6 gives Astrand 0.283, and for i = 0
            ' (4 strands) Afree = 1.132, rounded to 1.13.
            P3.Tiebacks(i).Afree = Round(P3.Tiebacks(i).Astrand * P3.Tiebacks(i).Nstrands, 2)
            ' Material properties come from the entry whose index is P3's last rebar steel and
            ' concrete index, matching RebarMatIndex and ConcMatIndex set at the end of the loop.
            P3.Tiebacks(i).Efree = RebarSteel(P3.RebarSteel.GetUpperBound(0)).E
            P3.Tiebacks(i).FSgeo = 1.5
            P3.Tiebacks(i).FmaxGEO = 0
            P3.Tiebacks(i).FallGEO = 0
            P3.Tiebacks(i).Efix = Concrete(P3.Concrete.GetUpperBound(0)).E
            P3.Tiebacks(i).Fy = RebarSteel(P3.RebarSteel.GetUpperBound(0)).Ft(0)
            P3.Tiebacks(i).Fc = Concrete(P3.Concrete.GetUpperBound(0)).Fc
            P3.Tiebacks(i).AllSTR = SteelCodes(P3.DesignSections(0).MySupportSteelCodeALL).Rtb
            ' Ultimate capacity uses the Rtb factor of the first design section's ultimate steel
            ' code, allowable capacity the Rtb of its allowable code (stored in AllSTR); both go
            ' through TiebackFmax, so Afree and Fy must be set before these lines.
            P3.Tiebacks(i).Fmax = Round(P3.Tiebacks(i).TiebackFmax(MyI, SteelCodes(P3.DesignSections(0).MySupportSteelCodeULT).Rtb), 2)
            P3.Tiebacks(i).Fall = Round(P3.Tiebacks(i).TiebackFmax(MyI, P3.Tiebacks(i).AllSTR), 2)
            P3.Tiebacks(i).Pressure = 10
            P3.Tiebacks(i).IsPressured = False
            P3.Tiebacks(i).Adhesion_Mode = Tieback.Adhesion_Mode_Trilinear
            P3.Tiebacks(i).UseDFR_mult = False
            P3.Tiebacks(i).Cmult = 2
            P3.Tiebacks(i).DFRmult = 3
            P3.Tiebacks(i).Clim1 = 1
            P3.Tiebacks(i).Clim2 = 2
            P3.Tiebacks(i).aC1 = 0.8
            P3.Tiebacks(i).aC2 = 0.5
            P3.Tiebacks(i).ConcMatIndex = P3.Concrete.GetUpperBound(0)
            P3.Tiebacks(i).RebarMatIndex = P3.RebarSteel.GetUpperBound(0)
            P3.Tiebacks(i).UseWire = True
        Next
    End Sub
    ''' <summary>
    ''' T2 is resized to T1's length and receives the same element references; since Tieback is a
    ''' class, editing T2(i) changes the object in T1(i).
    ''' </summary>
    Sub TiebackCopyArray(ByRef T1() As Tieback, ByRef T2() As Tieback)
        Dim II As Integer = T1.GetUpperBound(0)
        ReDim T2(II)
        For i = 0 To II
            T2(i) = T1(i)
        Next
    End Sub
    ''' <summary>
    ''' Builds a one-line label: name, then a type-specific part (0 strands, 1 bars with Dstrand
    ''' used as the bar diameter, 2 to 4 fixed text), then fy; other Type values get only name and
    ''' fy.
    ''' </summary>
    Public Function ReturnTiebackDescription(ByRef T As Tieback, ByRef P3 As Project3D_Deep) As String
        Dim Desc As String = T.Name
        Select Case T.Type
            Case 0
                Desc = Desc & " strand diameter: " & Round(T.Dstrand, P3.GeneralInfo.RoundDX) & " " & P3.GeneralInfo.UnitD & " number of strands: " & T.Nstrands
            Case 1
                Desc = Desc & " bar name: " & T.BarName & " bar diameter: " & Round(T.Dstrand, P3.GeneralInfo.RoundDX) & " " & P3.GeneralInfo.UnitD & " number of bars: " & T.Nstrands
            Case 2
                Desc &= " user area defined"
            Case 3
                Desc &= " micropile with pipe"
            Case 4
                Desc &= " micropile with H beam"
        End Select
        ' Fy is shown with one more decimal than the project's force rounding setting.
        Desc = Desc & " fy= " & Round(T.Fy, P3.GeneralInfo.RoundF + 1) & P3.GeneralInfo.UnitFy
        Return Desc
    End Function
    Partial Public Class Tieback
        Public Name As String
        Public StrandColor As Color
        Public FixColor As Color
        ''' <summary>
        ''' Fmax and Fall are structural ultimate and allowable capacities from TiebackFmax; the GEO
        ''' pair and FSgeo are set to 0 and 1.5 by the defaults.
        ''' </summary>
        Public Fmax As Double, Fall As Double, FmaxGEO As Double, FallGEO As Double, FSgeo As Double
        Public UserGeoCap As Boolean
        Public IsPressured As Boolean, Pressure As Double
        ''' <summary>
        ''' For pipe sections Dstrand acts as outside diameter and Dinternal as inside diameter in
        ''' Tieback_SetSxxZxxIxx.
        ''' </summary>
        Public Efree As Double, Nstrands As Double, Dstrand As Double, Dinternal As Double, Astrand As Double, Fy As Double, Afree As Double
        Public Efix As Double, Afix As Double, Dfix As Double, Fc As Double
        Public AllSTR As Double
        Public UseDFR_mult As Boolean, DFRmult As Double
        ''' <summary>
        ''' Selects the alpha formula in TB_AdhesionTB; valid values are the constants below, and
        ''' any value matching no Case leaves alpha at its initial value.
        ''' </summary>
        Public Adhesion_Mode As Integer
        Public Const Adhesion_Mode_Trilinear As Integer = 0
        Public Const Adhesion_Mode_SingleFactor As Integer = 1
        Public Const Adhesion_Mode_Hyperbolic As Integer = 2
        Public Const Adhesion_Mode_FHWA_GEC8_CFA As Integer = 3
        Public Const Adhesion_Mode_FHWA_GEC10_DRILLED As Integer = 4
        Public Const Adhesion_Mode_AASHTO_DrivenPiles As Integer = 5
        Public Const Adhesion_Mode_Randolph_Murphy_Driven_1985 As Integer = 6
        Public Const Adhesion_Mode_Semple_Driven_1984 As Integer = 7
        Public Const Adhesion_Mode_Bowles_1997 As Integer = 8
        Public Const Adhesion_Mode_Sladen_1992 As Integer = 9
        Public Const Adhesion_Mode_Oneil_Reise_Drilled_1987 As Integer = 10
        Public Const Adhesion_Mode_USACE_1991 As Integer = 11
        Public Const Adhesion_Mode_FHWA_1999_DrilledPiles As Integer = 12
        Public Const ADhesion_Mode_IS2911 As Integer = 13
        Public Const Adhesion_Mode_RIL As Integer = 14
        ''' <summary>
        ''' Cmult is the constant alpha of the single-factor mode; Clim1 &lt; Clim2 and aC1, aC2
        ''' define the trilinear curve.
        ''' </summary>
        Public Cmult As Double, Clim1 As Double, aC1 As Double, Clim2 As Double, aC2 As Double
        Public UseWire As Boolean
        Public UseHelical As Boolean, Helical_Index As Integer
        Public ConcMatIndex As Integer, RebarMatIndex As Integer
        Public BarName As String
        Public Manufacturer As String, Telephone As String, ManWeb As String, ManCountry As String
        Public Ixx As Double, Sxx As Double, Zxx As Double, MUxx As Double, VUxx As Double
        Public Type As Integer
        Public Sub New()
        End Sub
        Public Sub New(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            ' Any failing assignment is skipped and its field keeps the default (0, Nothing or
            ' False), so a project with empty material or design section arrays still yields a
            ' Tieback object.
            On Error Resume Next
            StrandColor = Color.Black
            Name = "Tieback"
            FixColor = Color.LightGray
            Dfix = 4
            If MyI.UnitSystem > 1 Then Dfix = Round(15 / UnitConvert(MyI.UnitSystem - 1).Dx, 3)
            Afix = Round(PI * Dfix ^ 2 / 4, 3)
            Dstrand = 0.6
            If MyI.UnitSystem > 1 Then Dstrand = Round(1.37 / UnitConvert(MyI.UnitSystem - 1).Dx, 3)
            Astrand = Round(PI * Dstrand ^ 2 / 4, 3)
            Nstrands = 4
            Afree = Round(Astrand * Nstrands, 2)
            Efree = RebarSteel(P3.RebarSteel.GetUpperBound(0)).E
            FSgeo = 1.5
            FmaxGEO = 0
            FallGEO = 0
            Efix = Concrete(P3.Concrete.GetUpperBound(0)).E
            Fy = RebarSteel(P3.RebarSteel.GetUpperBound(0)).Ft(0)
            Fc = Concrete(P3.Concrete.GetUpperBound(0)).Fc
            ' These lines read the first design section of Project3D rather than the P3 argument.
            AllSTR = SteelCodes(Project3D.DesignSections(0).MySupportSteelCodeALL).Rtb
            Fmax = Round(TiebackFmax(MyI, SteelCodes(Project3D.DesignSections(0).MySupportSteelCodeULT).Rtb), 2)
            Fall = Round(TiebackFmax(MyI, AllSTR), 2)
            Pressure = 10
            IsPressured = False
            Adhesion_Mode = Adhesion_Mode_Trilinear
            UseDFR_mult = False
            Cmult = 1
            DFRmult = 1
            Clim1 = 1
            Clim2 = 2
            aC1 = 0.8
            aC2 = 0.5
            ConcMatIndex = P3.Concrete.GetUpperBound(0)
            RebarMatIndex = P3.RebarSteel.GetUpperBound(0)
            UseWire = True
        End Sub
        ''' <summary>
        ''' Returns alpha, the ratio of side adhesion to c; sv is vertical stress, LbyD the length
        ''' to diameter ratio. Modes with no Case here, such as AASHTO, return 1.
        ''' </summary>
        Public Shared Function TB_AdhesionTB(ByRef TB As Tieback, ByVal c As Double, ByRef sv As Double, ByRef LbyD As Double, ByRef PileInstallMethod As Integer) As Double
            Dim alpha As Double = 1
            Select Case TB.Adhesion_Mode
                Case Adhesion_Mode_Trilinear
                    ' With Clim1 = 1, Clim2 = 2, aC1 = 0.8, aC2 = 0.5 and c = 1.5, alpha = 0.8 +
                    ' 0.5*(-0.3)/1 = 0.65; the three tests cover every c, so the ends stay flat.
                    If c <= TB.Clim1 Then
                        alpha = TB.aC1
                    End If
                    If c > TB.Clim1 And c < TB.Clim2 Then
                        alpha = (TB.aC1 + (c - TB.Clim1) * (TB.aC2 - TB.aC1) / (TB.Clim2 - TB.Clim1))
                    End If
                    If c >= TB.Clim2 Then
                        alpha = TB.aC2
                    End If
                Case Adhesion_Mode_SingleFactor
                    alpha = TB.Cmult

                Case Adhesion_Mode_Hyperbolic
                    ' c of 0 or less keeps alpha at 1; otherwise alpha = K/c clamped to 0.25..3,
                    ' e.g. K = 1.12 and c = 0.5 give 2.24.
                    If c > 0 Then
                        Dim K As Double = 1.12    'KN/m^2
                        If GeneralInfo.UnitSystem = 2 Then K = 56.2   'LB/FT^2
                        If GeneralInfo.UnitSystem > 2 Then K = 56.2 * UnitConvert(1).S / UnitConvert(GeneralInfo.UnitSystem - 1).S    'LB/FT^2
                        alpha = K / c
                        alpha = Min(alpha, 3)
                        alpha = Max(alpha, 0.25)
                    End If
                Case Adhesion_Mode_FHWA_GEC8_CFA
                    Dim FHCFA As New FHWA_CFA_Methods
                    alpha = FHCFA.FHWA_adhesion_alpha(c, Project3D.GeneralInfo)

                Case Adhesion_Mode_FHWA_GEC10_DRILLED, Adhesion_Mode_FHWA_1999_DrilledPiles
                    Dim FHD As New FHWA_DRILLED_PILE_METHODS
                    alpha = FHD.FHWA_adhesion_alpha(c, Project3D.GeneralInfo)
                Case Adhesion_Mode_Randolph_Murphy_Driven_1985
                    ' Uses the ratio c/sv: ratio 4 gives 0.5*4^-0.75 = 0.177, ratio 0.25 gives
                    ' 0.5*2 = 1, capped at 1; sv of 0 or less gives 0.
                    If sv > 0 Then
                        If c / sv >= 1 Then
                            alpha = 0.5 * (c / sv) ^ (-0.75)
                        Else
                            alpha = Min(0.5 * (c / sv) ^ (-0.5), 1)
                        End If
                    Else
                        alpha = 0
                    End If
                Case Adhesion_Mode_Semple_Driven_1984
                    ' Two factors interpolated on a log scale: the c/sv factor is 1 at ratio 0.35
                    ' and 0.5 at 0.8, the L/D factor 1 at 50 and 0.7 at 120, each clamped to its
                    ' range; without positive sv and LbyD alpha stays 1.
                    If sv > 0 And LbyD > 0 Then
                        Dim Ta As Double = Log10(0.5) * (Log(c / sv) - Log(0.35)) / (Log(0.8) - Log(0.35))
                        Dim aT1 As Double = Min(Max(10 ^ Ta, 0.5), 1)
                        Dim Tb2 As Double = Log10(0.7) * (Log(LbyD) - Log(50)) / (Log(120) - Log(50))
                        Dim aT2 As Double = Min(Max(10 ^ Tb2, 0.7), 1)
                        alpha = aT1 * aT2
                    End If
                Case Adhesion_Mode_Bowles_1997
                    Dim K1, K2, k3 As Double
                    K1 = 75             'KN/m^2
                    K2 = 125            'KN/m^2
                    k3 = 200            'KN/m^2
                    ' Thresholds are scaled by UnitConvert(1).S over the active system's S for
                    ' every system except 2.
                    If GeneralInfo.UnitSystem <> 2 Then
                        K1 *= UnitConvert(1).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
                        K2 *= UnitConvert(1).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
                        k3 *= UnitConvert(1).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
                    End If
                    ' The two lower branches meet at c = K1 (both 0.8); the second falls to 0.68
                    ' as c nears K2, then alpha drops to 0.5 from K2 upward.
                    If c < K1 Then
                        alpha = 1.1 - 0.3 * (c / K1)
                    ElseIf c >= K1 And c < K2 Then
                        alpha = 0.98 - 0.3 * c / K2
                    Else
                        alpha = 0.5
                    End If
                Case Adhesion_Mode_Sladen_1992
                    Dim K As Double = 0.4
                    ' K depends on PileInstallMethod: -1 gives 0.2, 2 gives 0.5, 6 gives 0.45,
                    ' anything else 0.4.
                    Select Case PileInstallMethod
                        Case -1
                            K = 0.2
                        Case 2
                            K = 0.5
                        Case 6
                            K = 0.45
                        Case Else
                            K = 0.4
                    End Select
                    If sv > 0 Then
                        alpha = K * (c / sv) ^ (-0.45)

                    Else
                        ' With no positive vertical stress 0.5 is returned at once.
                        Return 0.5
                    End If
                Case Adhesion_Mode_Oneil_Reise_Drilled_1987
                    Dim K1 As Double = 100            'KN/m^2
                    If GeneralInfo.UnitSystem <> 2 Then K1 *= UnitConvert(1).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
                    Dim ssu_square_ft As Double = c / K1
                    ' For c/K1 = 2, alpha = 0.55 - 0.1*0.5 = 0.5; the curve is flat at 0.55 up to
                    ' 1.5 and at 0.45 beyond 2.5.
                    If ssu_square_ft <= 1.5 Then
                        alpha = 0.55
                    ElseIf ssu_square_ft > 1.5 And ssu_square_ft <= 2.5 Then
                        alpha = 0.55 - 0.1 * (c / K1 - 1.5)
                    Else
                        alpha = 0.45
                    End If
                Case Adhesion_Mode_USACE_1991
                    Dim K1 As Double = 0.5          'KN/m^2
                    Dim K2 As Double = 1.5          'KN/m^2
                    ' Here the scale uses UnitConvert(0) and skips conversion only for system 1.
                    If GeneralInfo.UnitSystem <> 1 Then
                        K1 *= UnitConvert(0).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
                        K2 *= UnitConvert(0).S / UnitConvert(GeneralInfo.UnitSystem - 1).S
                    End If
                    ' Linear from 1 at K1 to 0.5 at K2, then clamped; with K1 0.5, K2 1.5 and c =
                    ' 1, alpha = 0.75.
                    alpha = 1 - 0.5 * (c - K1) / (K2 - K1)
                    alpha = Min(Max(alpha, 0.5), 1)
                Case ADhesion_Mode_IS2911
                    Dim CuB As Double = c
                    ' In unit system 1 c is multiplied by 1000 before the IS 2911 curve lookup.
                    If GeneralInfo.UnitSystem = 1 Then CuB *= 1000
                    alpha = PileAnalysisCalculator.IS2911_GetAdhesionFactorCurve(CuB, GeneralInfo)
                Case Adhesion_Mode_RIL
                    Dim T_Cu_SIGMAV As Double = c
                    ' With no positive sv the ratio defaults to 0.1, which is below 0.35 and so
                    ' yields the upper plateau of each curve.
                    Dim T_SigmaVo As Double = 0.1
                    If sv > 0 Then
                        T_SigmaVo = T_Cu_SIGMAV / sv
                    End If
                    ' Curves for L/D 50 (1 to 0.5) and L/D 120 (0.7 to 0.35) over ratios
                    ' 0.35..0.8; L/D at or beyond either end returns that curve directly.
                    Dim CaC50_T As Double = TrilinearRatioValue(T_SigmaVo, 0.35, 0.8, 1, 0.5)
                    Dim CaC120_T As Double = TrilinearRatioValue(T_SigmaVo, 0.35, 0.8, 0.7, 0.35)
                    If LbyD <= 50 Then Return CaC50_T
                    If LbyD >= 120 Then Return CaC120_T
                    ' Recomputed with identical arguments, so these equal the _T values;
                    ' Find_VALinBetweenX gets both curves placed at L/D 50 and 120.
                    Dim CaC50_S As Double = TrilinearRatioValue(T_SigmaVo, 0.35, 0.8, 1, 0.5)
                    Dim CaC120_S As Double = TrilinearRatioValue(T_SigmaVo, 0.35, 0.8, 0.7, 0.35)
                    Return Find_VALinBetweenX(LbyD, 50, CaC50_S, 120, CaC120_S)

            End Select
            Return alpha
        End Function
        ''' <summary>
        ''' Soil-aware entry point; IGM_MET_WITH_QU_BASED is reset to False and set True only when
        ''' alpha came from the rock qu-based route, telling the caller which basis was used.
        ''' </summary>
        Public Shared Function TB_AdhesionTB(ByRef TB As Tieback, ByVal c As Double, ByRef PILE_MAT As Integer, ByRef LbyD As Double, ByRef MySL As Soil, ByRef MyDepth As Double, ByRef sv As Double, ByRef PILEINSTALLMETHOD As Integer, ByRef IGM_MET_WITH_QU_BASED As Boolean) As Double
            Dim alpha As Double
            IGM_MET_WITH_QU_BASED = False
            Select Case TB.Adhesion_Mode
                Case Adhesion_Mode_AASHTO_DrivenPiles
                    Dim NOR As New NorlundMethod
                    alpha = NOR.Pile_Adhesion(c, Project3D.GeneralInfo, PILE_MAT, LbyD)
                    ' The Norlund result is divided by c to turn it into a ratio; with c of 0 or
                    ' less it is returned undivided.
                    If c > 0 Then alpha /= c
                Case Adhesion_Mode_FHWA_GEC10_DRILLED
                    ' The qu-based route needs soil type 4, positive c, FR and RockQu, and RQD of
                    ' at least 20; any other case falls back to the basic overload.
                    If MySL.SoilType = 4 And c > 0 And MySL.FR > 0 And MySL.RockQu > 0 And MySL.RQD >= 20 Then
                        Dim FHD As New FHWA_DRILLED_PILE_METHODS
                        Dim sigman As Double = FHD.FHWA_IGM_sigmaNByPa(MySL.RockQu, Project3D.GeneralInfo, MySL.FR, MySL.RQD, MySL.Rock_JointsOpen, 150, MyDepth)
                        alpha = FHD.FHWA_IGM_Alpha(MySL.RockQu, Project3D.GeneralInfo, MySL.WellGradedPercent, MySL.RQD, MySL.Rock_JointsOpen, sigman)
                        ' The IGM alpha is doubled before being returned.
                        alpha *= 2
                        IGM_MET_WITH_QU_BASED = True
                    Else
                        alpha = TB_AdhesionTB(TB, c, sv, LbyD, PILEINSTALLMETHOD)
                    End If
                Case Adhesion_Mode_FHWA_1999_DrilledPiles
                    ' Same route as GEC10 but with no RQD limit.
                    If MySL.SoilType = 4 Then
                        If c > 0 And MySL.FR > 0 And MySL.RockQu > 0 Then
                            Dim FHD As New FHWA_DRILLED_PILE_METHODS
                            Dim sigman As Double = FHD.FHWA_IGM_sigmaNByPa(MySL.RockQu, Project3D.GeneralInfo, MySL.FR, MySL.RQD, MySL.Rock_JointsOpen, 150, MyDepth)
                            alpha = FHD.FHWA_IGM_Alpha(MySL.RockQu, Project3D.GeneralInfo, MySL.WellGradedPercent, MySL.RQD, MySL.Rock_JointsOpen, sigman)
                            alpha *= 2
                            IGM_MET_WITH_QU_BASED = True
                        Else
                            alpha = TB_AdhesionTB(TB, c, sv, LbyD, PILEINSTALLMETHOD)
                        End If
                    Else
                        alpha = TB_AdhesionTB(TB, c, sv, LbyD, PILEINSTALLMETHOD)
                    End If

                Case ADhesion_Mode_IS2911
                    Dim CuB As Double = c
                    If GeneralInfo.UnitSystem = 1 Then CuB *= 1000
                    alpha = PileAnalysisCalculator.IS2911_GetAdhesionFactorCurve(CuB, GeneralInfo)
                Case Else
                    alpha = TB_AdhesionTB(TB, c, sv, LbyD, PILEINSTALLMETHOD)
            End Select
            Return alpha
        End Function
        ''' <summary>
        ''' Flat at y1 up to x1, flat at y2 from x2, linear between: x = 0.575 with (0.35, 0.8, 1,
        ''' 0.5) gives 0.75; x1 must differ from x2.
        ''' </summary>
        Public Shared Function TrilinearRatioValue(ByRef x As Double, ByRef x1 As Double, ByRef x2 As Double, ByRef y1 As Double, ByRef y2 As Double) As Double
            If x <= x1 Then Return y1
            If x >= x2 Then Return y2
            Return y1 + (x - x1) * (y2 - y1) / (x2 - x1)
        End Function
        ''' <summary>
        ''' Capacity = FI * Afree * Fy * ConvE * ConvAE, negative results become 0, rounded to 2
        ''' decimals.
        ''' </summary>
        Public Function TiebackFmax(ByRef MyI As ProjectInformation, ByRef FI As Double) As Double
            TiebackFmax = Round(Max(FI * Afree * Fy * MyI.ConvE * MyI.ConvAE, 0), 2)
        End Function
        Public Function TiebackFall(ByRef R As Double, ByRef F As Double) As Double
            TiebackFall = Round(R * F, 2)
        End Function
        ''' <summary>
        ''' Wall thickness is half the gap between Dstrand and Dinternal; a Dinternal of 0 makes it
        ''' Dstrand/2. Four extra decimals beyond the project rounding are kept.
        ''' </summary>
        Public Function Tieback_SetSxxZxxIxx(ByRef MyI As ProjectInformation)
            Dim Tp As Double = 0.5 * (Dstrand - Dinternal)
            Sxx = PipeSxx(Dstrand, Tp, MyI.RoundSX + 4)
            Zxx = PipeZ(Dstrand, Tp, MyI.RoundSX + 4)
            Ixx = PipeI(Dstrand, Tp, MyI.RoundIX + 4)
        End Function
        ''' <summary>
        ''' Point 1 is the head at (Xcoord, Ycoord), point 2 the end of Lfree, point 3 the end of
        ''' Lfree + Lfix, all along direction THETArad.
        ''' </summary>
        Public Shared Sub DrawPlan_Tieback(ByRef g As Graphics, ByRef MySP As Support, ByRef MyTB As Tieback, ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Ycoord As Double, ByRef MyG As GraphSetting, MyI As ProjectInformation, ByRef Xcoord As Double, ByRef THETArad As Double)
            Dim X1 As Integer, X2 As Integer, Y1 As Integer, Y2 As Integer, X3 As Integer, Y3 As Integer
            Dim MyPen As New Pen(Color.DimGray)
            Dim fX As Single, fy As Single
            Dim LTfont As SolidBrush = New SolidBrush(Color.Black)
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim Xreverse As Integer, Yreverse As Integer
            Dim TempXmn As Double
            ' A reversed axis measures from Xmax or Ymax with a negative sign, so pixel = origin +
            ' (coord - reference) * sign * scale.
            If MyG.ReverseX = False Then
                Xreverse = 1
                TempXmn = MyG.Xmin
            Else
                Xreverse = -1
                TempXmn = MyG.Xmax
            End If
            Dim TempYmn As Double
            If MyG.ReverseY = False Then
                Yreverse = 1
                TempYmn = MyG.Ymin
            Else
                Yreverse = -1
                TempYmn = MyG.Ymax
            End If
            X1 = Xo + (Xcoord - TempXmn) * Xreverse * ScaleX
            Y1 = Yo + (Ycoord - TempYmn) * Yreverse * ScaleY
            ' Only the horizontal projection is drawn: length * cos(Angle in degrees), so Lfree 10
            ' at 60 degrees spans 5 units.
            X2 = Xo + (Xcoord + MySP.Lfree * (Cos(MySP.Angle * PI / 180)) * Cos(THETArad) - TempXmn) * Xreverse * ScaleX
            Y2 = Yo + (Ycoord + MySP.Lfree * (Cos(MySP.Angle * PI / 180)) * Sin(THETArad) - TempYmn) * Yreverse * ScaleY
            X3 = Xo + (Xcoord + (MySP.Lfree + MySP.Lfix) * (Cos(MySP.Angle * PI / 180)) * Cos(THETArad) - TempXmn) * Xreverse * ScaleX
            Y3 = Yo + (Ycoord + (MySP.Lfix + MySP.Lfree) * (Cos(MySP.Angle * PI / 180)) * Sin(THETArad) - TempYmn) * Yreverse * ScaleY
            MyPen.Color = Color.DimGray
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
            ' In an active stage the bond zone is first drawn solid black and wide, then redrawn
            ' in FixColor 2 pixels narrower, leaving a black outline; in other stages it stays
            ' dashed dim gray.
            If MySP.IsActive(MyStage) Then
                MyPen.DashStyle = Drawing2D.DashStyle.Solid
                MyPen.Color = Color.Black
                If MyI.UnitSystem = 1 Then
                    ' Width is Dfix with a floor of 8 in unit system 1, Dfix/100 with the same
                    ' floor otherwise.
                    MyPen.Width = CSng(Math.Max(8, MyTB.Dfix))
                Else
                    MyPen.Width = CSng(Math.Max(8, MyTB.Dfix / 100))
                End If
                g.DrawLine(MyPen, X3, Y3, X2, Y2)
                MyPen.Color = MyTB.FixColor
            End If
            ' An inactive pen still has its initial width of 1 here, so the floor of 6 sets the
            ' dashed bond width.
            MyPen.Width = Max(MyPen.Width - 2, 6)
            g.DrawLine(MyPen, X3, Y3, X2, Y2)
            MyPen.Width = 2
            MyPen.Color = Color.DimGray
            If MySP.IsActive(MyStage) Then MyPen.Color = MyTB.StrandColor
            ' The strand line runs from the bond end back to the head, so it crosses the bond zone
            ' drawn above.
            g.DrawLine(MyPen, X3, Y3, X1, Y1)
            If MySP.IsPrestressed(MyStage) Then
                Dim MyFont = New Font("Arial", 12, FontStyle.Bold)
                ' The label shows prestress divided by spacing S as force per length; its position
                ' is centred on the bond segment by assuming about 5 pixels per character.
                Dim MyString As String = "p " & CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) & " " & MyI.UnitF & "/" & MyI.UnitL
                fX = CSng((X3 + X2) / 2 - MyString.Length * 5)
                fy = CSng((Y3 + Y2) / 2 - 6)
                g.DrawString(MyString, MyFont, LTfont, fX, fy)
                MyFont.Dispose()
            End If
            MyPen.Dispose()
            LTfont.Dispose()
        End Sub
    End Class
End Module
