' Checks or sizes the pair of web stiffeners a beam needs where a strut frames in, using the AISC
' 360-16 K1 rules, and writes the results and messages into RES. The dispatcher picks skip,
' automatic design or a check of user stiffeners from C.StiffenerDesignMode. The check routine
' reads the required forces already stored in RES.STIFFEQ, so that list must be filled before
' either path runs. It checks the size limits, buckling through FPnColumnAISC_360_16, tension
' yielding and the welds. Auto design writes trial sizes into C.Stiffener and calls the check
' again after each change, so the caller sees the final sizes in C.
Imports System.Numerics
Imports System.Math
Imports DeepEx2

Partial Module MOD_SteelConnectionCalculator
    Partial Public Class SteelConnectionCalculator
        'STIFFENER EVALUATIONS BASED ON AISC 360-16 SPECIFICATION SECTION "K1"

        'AISC 360-16 STIFFENER FUNCTIONS
        Public Function EffectiveDb(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults) As Double
            'DETERMINES "Db" DIMENSION FOR BLOCK SHEAR WHEN COMPRESSION LOAD IS EXERTED
            'ASSUMES CONNECTION PLATE EMBED "X" IS ZERO, OTHERWISE SECTOR SHOULD BE USED
            Dim Db As Double
            ' The UseStrutAngle flags multiply the angles, so a flag of zero makes Cos return 1
            ' and the strut is treated as square to the beam.
            Dim Bangle As Double = C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180
            Dim Bangle2 As Double = C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180
            ' For a StrutAlignment other than 1 or 2 no case matches and Db keeps its default of
            ' zero.
            Select Case C.StrutAlignment
                Case 1
                    Db = (C.Strut.D - C.Strut.tf / 2) / Cos(Bangle)
                Case 2
                    Db = C.Strut.tf * 2 / 3 / Cos(Bangle2)
            End Select
            ' Double web angles without moment angles replace the Db chosen above. Case 1 takes
            ' the angle length minus the bearing length RES.Nbear.
            If C.UseDoubleWebAngles And Not C.UseMomentAngles Then
                Select Case C.StrutAlignment
                    Case 1
                        Db = C.WebAnglesLtoBeam - RES.Nbear
                    Case 2
                        Db = 2 * C.WebAnglesWtoBeam + C.Strut.tw / Cos(Bangle2)
                End Select
            End If
            Return Db
        End Function

        ''' <summary>
        ''' Any StiffenerDesignMode other than 1 to 3 adds no note and leaves RES.UseStiffeners as
        ''' it is.
        ''' </summary>
        Public Sub AISC_360_16_STiffenerDesign(ByRef C As SteelConnection, ByVal MyPcomp As Double, ByVal MyPtension As Double, ByRef RES As SteelConnectionResults, ByRef IsASD As Boolean)
            Select Case C.StiffenerDesignMode
                Case 1 'NO STIFFENER DESIGN
                    RES.TextWarnings.Add("NOTE: Stiffener design is not considered.")
                    RES.UseStiffeners = False
                Case 2 'AUTO DESIGN STIFFENERS
                    RES.TextWarnings.Add("NOTE: Stiffener design is Automatic.")
                    AutoDesignStiffenerAISC_360_16(C, MyPcomp, MyPtension, RES, IsASD)
                Case 3 'CHECK USER DEFINED STIFFENERS
                    RES.TextWarnings.Add("NOTE: User defined stiffeners investigated.")
                    CheckStiffenerAISC_360_16(C, MyPcomp, MyPtension, RES, IsASD)
            End Select
        End Sub
        ''' <summary>
        ''' AutoDesignStiffenerAISC_360_16 calls this many times on the same RES. Each call resets
        ''' the summary flags below but appends to RES.TextWarnings, so that caller trims the list
        ''' between trials.
        ''' </summary>
        Public Sub CheckStiffenerAISC_360_16(ByRef C As SteelConnection, ByVal MyPcomp As Double, ByVal MyPtension As Double, ByRef RES As SteelConnectionResults, ByRef IsASD As Boolean)

            ' In ASD, PHI becomes 1/Omega, about 0.599, so every capacity below that multiplies by
            ' PHI uses the same scale.
            Dim PHI As Double = 0.9 'phi for sections with single plane of symmetry (COMPRESSION)
            'ASD: PHI = 1/OMEGA, OMEGA = 1.67
            If IsASD Then PHI = 1 / 1.67

            RES.StiffSummary.OK = True
            RES.UseStiffeners = True
            RES.StiffStageSummary.StressCheckPlates = 0
            RES.StiffStageSummary.StressCheckWelds = 0

            'COMPUTE FORCES IN STIFFENERS
            Dim ForceTstiff As Object = 0
            Dim ForceCstiff As Object = 0
            ' Only equations up to 9 feed the governing forces. Both maxima start at zero, so
            ' negative demands never lower them.
            For Each sE As StiffenerEquationResult In RES.STIFFEQ
                If sE.Equation <= 9 Then
                    ForceTstiff = Math.Max(ForceTstiff, sE.StiffenerForceReqT)
                    ForceCstiff = Math.Max(ForceCstiff, sE.StiffenerForceReqC)
                End If
            Next
            RES.StiffSummary.StiffenerForceReqT = Math.Round(ForceTstiff, 2)
            RES.StiffSummary.StiffenerForceReqC = Math.Round(ForceCstiff, 2)

            'MINIMUM LENGTH TO USE BE/3
            Dim BE, Hmin As Double
            ' When a base plate exists, BE keeps its default of zero. Hmin then becomes -tw/2 and
            ' any stiffener height passes.
            If Not C.BasePlateExists Then
                Select Case C.StrutAlignment
                    Case 1
                        BE = C.Strut.bf / Cos(C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180)
                    Case 2
                        BE = C.Strut.bf / Cos(C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180)
                        Dim B2 As Double = C.Strut.D / Cos(C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180)
                        BE = Math.Max(BE, B2)
                End Select
                ' Example: strut bf 8 with no angle gives BE 8. With beam bf 10, BE stays 8, and
                ' with tw 0.3 the minimum height is 8/3 - 0.15, about 2.52 in.
                BE = Math.Min(BE, C.Beam.bf)
            End If
            '(K1-9)AISC-360-16----------------------------------------------------------------
            Hmin = ((BE / 3) - (C.Beam.tw / 2))
            If C.Stiffener.Height < Hmin Then
                RES.StiffSummary.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener height " & C.Stiffener.Height & " in does not meet minimum requirements for LRFD Section K1-9(1)= " & Hmin & " in.")
            End If
            RES.StiffStageSummary.Hmin = Math.Round(Hmin, 3)

            'MINIMUM THICKNESS
            '(K1-9)AISC-360-16----------------------------------------------------------------
            Dim Tmin As Double = 0.5 * C.Strut.tf / Cos(C.UseStrutAngleAA * Mod_Math.RAD(C.StrutAngleAA))
            ' Hmin is reused here to hold the slenderness limit for thickness. Example: height 4
            ' and Fy 50 give 4 x 7.071 / 95, about 0.298 in, against half the strut flange
            ' thickness.
            Hmin = C.Stiffener.Height * (C.Beam.Fy ^ 0.5) / (95)
            Tmin = Math.Max(Tmin, Hmin)
            If Tmin > C.Stiffener.T Then
                RES.StiffSummary.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener thickness " & C.Stiffener.T & " in does not meet minimum requirements for LRFD Section K1-9(2)= " & Tmin & " in.")
            End If
            RES.StiffStageSummary.Tmin = Math.Round(Tmin, 3)

            'DEPTH SHALL NOT BE LESS BEAM DEPTH - 2*tf
            RES.StiffSummary.StiffenersRequired = 0
            Dim Wmin As Double = 0
            For Each sE As StiffenerEquationResult In RES.STIFFEQ
                If sE.Equation <= 8 Then
                    ' Demands from equations up to 8 need at least half the clear web depth (D -
                    ' 2tf). Equation 9 needs the full clear depth. Equations with zero force add
                    ' nothing.
                    If sE.StiffenerForceReqT > 0 Or sE.StiffenerForceReqC > 0 Then Wmin = Max(Wmin, (C.Beam.D - 2 * C.beam.tf) / 2)
                ElseIf sE.Equation = 9 Then
                    If sE.StiffenerForceReqT > 0 Or sE.StiffenerForceReqC > 0 Then Wmin = Max(Wmin, C.Beam.D - 2 * C.beam.tf)
                End If
                If sE.STiffenersRequired = 1 Then RES.StiffSummary.StiffenersRequired = 1
            Next
            ' Both sides are rounded to two places so that floating noise does not fail a width
            ' equal to the limit.
            If Math.Round(C.Stiffener.Width, 2) < Math.Round(Wmin, 2) Then
                RES.StiffSummary.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener depth =" & C.Stiffener.Width & " in does not meet mimimum LRFD code requirements =" & Wmin & "in.")
            End If
            RES.StiffenerRes.Wmin = Math.Round(Wmin, 2)

            '.25 TO .4*BF FOR MOMENTS
            'OR SEE 4.13.2.2 AISC DESIGN GUIDE 13
            'Except when beam is extended beyond brace--> brace connection
            'ASUMES MINIMUM REQUIREMENTS ARE EVALUATED SEPARATELY
            Dim Leff, Ieff, Aeff As Double 'Ieff for local strength stiffener plate+col flange
            ' For option 3 the strut face distance is XstrutLocation less half the projected strut
            ' width. Leff stays zero if that distance equals Beam.D exactly, or if the option is
            ' not 1 to 3.
            Select Case C.StrutLocationOption
                Case 1 'WITHIN HALF DEPTH OF BEAM
                    LeFF = 12 * C.Beam.tw
                Case 2 'EXACTLY AT HALF BEAM DEPTH
                    LeFF = 25 * C.Beam.tw
                Case 3 'DETERMINE STRUT POSITION ACCORDING TO CONNECTION GEOMETRY
                    BE = C.XstrutLocation
                    If C.StrutAlignment = 1 Then BE -= 0.5 * C.Strut.bf / Cos(C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180)
                    If C.StrutAlignment = 2 Then BE -= 0.5 * C.Strut.D / Cos(C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180)

                    If Be < C.Beam.D Then
                        LeFF = 12 * C.Beam.tw
                    End If
                    If Be > C.Beam.D Then
                        LeFF = 25 * C.Beam.tw
                    End If
            End Select
            ' The web length is shared among the plates. Example: tw 0.3 within the half depth
            ' gives 3.6 in, and with Nplates 2 that is 1.8 in per plate.
            LeFF = LeFF / C.Nplates

            ' This changes C.Stiffener.Width itself (ByRef), so the capped width stays in effect
            ' for the caller.
            If C.Stiffener.Width > C.Beam.D - 2 * C.Beam.tf Then C.Stiffener.Width = C.Beam.D - 2 * C.Beam.tf
            RES.StiffenerRes.Wmax = C.Beam.D - 2 * C.Beam.tf
            ' The section is the two stiffeners plus the web between them as one plate across the
            ' web, plus a strip of web Leff long.
            Ieff = C.Stiffener.T * (2 * C.Stiffener.Height + C.Beam.tw) ^ 3 / 12 + LeFF * (C.Beam.tw) ^ 3 / 12
            Aeff = C.Stiffener.Height * C.Stiffener.T * 2 + LeFF * C.Beam.tw

            'COLUMN OR BEAM PL * pl FORCE CAPACITY (USE kc=1) --->region 1
            Dim kc As Double = 1
            ' The stiffener is treated as a column whose length is its width. K drops to 0.75 once
            ' the width spans the full clear depth, and E is taken as 29000.
            If C.Stiffener.Width >= C.Beam.D - 2 * C.Beam.tf Then kc = 0.75 '---> region 2 (kc=0.75 )
            '---------------------------------------------------------------
            BE = FPnColumnAISC_360_16(kc, C.Stiffener.Width, Ieff, Aeff, C.Beam.Fy, 29000, PHI)
            RES.StiffStageSummary.ForceCprovided = Math.Round(BE, 2)
            If ForceCstiff > 0 Then
                'CALCULATE STRESS=Af*Fy

                If MyPcomp <= BE Then
                    If RES.StiffSummary.OK Then RES.StiffSummary.OK = True
                Else
                    RES.StiffSummary.OK = False
                    RES.TextWarnings.Add("WARNING: Existing stiffeners are not adequate for compression buckling. Solution increase stiffener thickness, height or both.")
                End If
                ' The ratio uses the applied MyPcomp, not the stiffener force ForceCstiff, against
                ' the buckling capacity held in BE.
                RES.StiffStageSummary.StressCheckPlates = Math.Max(RES.StiffStageSummary.StressCheckPlates, MyPcomp / BE)
            End If

            '(K1-8) NOMINAL TENSILE RUptureS STRENGTH OF STIFFENER BASED ON MAXIMUM STRUT FORCE
            '----------------------------------------------------------------------------------------
            RES.StiffStageSummary.ForceTprovided = 2 * PHI * C.Stiffener.Height * C.Stiffener.T * C.Beam.Fy
            RES.StiffStageSummary.ForceTprovided = Math.Round(RES.StiffStageSummary.ForceTprovided, 2)
            If ForceTstiff > 0 Then
                ' The tension capacity is two stiffeners yielding. Example: LRFD with height 4, T
                ' 0.375 and Fy 50 gives 67.5 per stiffener, 135 for the pair.
                Dim Fi As Double = PHI * C.Stiffener.Height * C.Stiffener.T * C.Beam.Fy
                RES.StiffStageSummary.ForceTprovided = Math.Round(2 * Fi, 2)
                If Math.Abs(MyPtension) < 2 * Fi Then
                    If RES.StiffSummary.OK Then RES.StiffSummary.OK = True
                Else
                    RES.StiffSummary.OK = False
                    RES.TextWarnings.Add("WARNING: Existing stiffeners are not adequate for tension.Solution increase stiffener thickness, height or both.")
                End If
                RES.StiffStageSummary.StressCheckPlates = Math.Max(RES.StiffStageSummary.StressCheckPlates, Math.Abs(MyPtension) / (2 * Fi))
            End If

            'CHECK WELD CAPACITY---> IN TENSION UNIT VOLUME PER inch
            Dim PHI1, PHI2 As Double
            ' ASD factors are 1/2.0 for weld metal and 1/1.5 for base metal yielding. LRFD factors
            ' are 0.75 and 1.0.
            PHI1 = 0.75 : PHI2 = 1
            If IsASD Then
                PHI1 = 0.5
                PHI2 = 2 / 3 '---> 2/3
            End If
            Dim FexxW, VolE As Double 'effective weld stress
            ' Designation 0 uses 70 ksi filler and 1 uses 80 ksi. Any other value leaves FexxW at
            ' zero, so the weld capacity is zero.
            Select Case C.WeldDesignation
                Case 0
                    FexxW = PHI1 * 0.6 * 70
                Case 1
                    FexxW = PHI1 * 0.6 * 80
            End Select
            'AISC-360-16 SPECS TABLE J2.5
            'A.Limit ultimate tensile stress on effective throat
            VolE = FexxW * 0.707 * C.Stiffener.Weld
            'J2.4. B) Limit yield stress on gross section of connected base metal
            Ieff = 0.6 * C.Stiffener.Weld * C.Beam.Fy * PHI2
            ' Ieff is reused for the base metal limit per inch, and the smaller of the two limits
            ' governs. Example: LRFD with E70 and a 0.375 weld gives 8.35 against 11.25, so 8.35
            ' governs.
            If Ieff < Vole Then VolE = Ieff
            'SHEAR CAPACITY OF WELD METAL/unit weld length
            BE = VolE * C.Stiffener.Width
            'INCLUDE 2 WELDS OF CHANNEL K1.8.c
            RES.StiffenerRes.WeldCapacity = Math.Round(2 * 2 * BE, 2)
            ' The factor 4 counts two stiffeners with two weld lines each. With width 10 the
            ' example above gives 334 kips.
            RES.StiffenerRes.WeldCapacityMin = Math.Round(Math.Max(ForceTstiff, ForceCstiff), 2)
            ' A tension weld failure clears both OK flags. Otherwise the weld flag is set true
            ' only when the capacity strictly exceeds the demand.
            If 2 * 2 * BE < ForceTstiff And ForceTstiff > 0 Then
                RES.StiffSummary.OK = False
                RES.StiffenerRes.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener Welds are not adequate to resist tension loads. Solution increase weld size.")
            Else
                If 2 * 2 * BE > ForceTstiff Then RES.StiffenerRes.OK = True
                If RES.StiffSummary.OK And ForceTstiff > 0 Then
                    RES.StiffSummary.OK = True
                    RES.TextWarnings.Add("NOTE: WELD STIFFENERS TO FLANGES FOR TENSION")
                End If
            End If
            RES.StiffStageSummary.StressCheckWelds = Max(RES.StiffStageSummary.StressCheckWelds, Math.Abs(ForceTstiff) / (2 * 2 * BE))

            If 2 * 2 * BE < ForceCstiff And ForceCstiff > 0 Then
                RES.StiffSummary.OK = False
                RES.StiffenerRes.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener Welds are not adequate to resist compression loads. Solution increase weld size.")
            Else
                ' This guard keeps a tension weld failure from being undone by a passing
                ' compression check.
                If 2 * 2 * BE > ForceCstiff And Not (2 * 2 * BE < ForceTstiff And ForceTstiff > 0) Then RES.StiffenerRes.OK = True
                If RES.StiffSummary.OK And ForceCstiff > 0 Then
                    RES.StiffSummary.OK = True
                    RES.StiffenerRes.OK = True
                End If
            End If
            RES.StiffStageSummary.StressCheckWelds = Max(RES.StiffStageSummary.StressCheckWelds, Math.Abs(ForceCstiff) / (2 * 2 * BE))


            If RES.StiffSummary.OK Then
                RES.TextWarnings.Add("Existing Stiffener Design is Adequate.")
            Else
                RES.TextWarnings.Add("WARNING: Existing Stiffener Design is NOT Adequate.")
            End If
            ' The overall ratio is the larger of the plate ratio and the weld ratio. Both stay
            ' zero when no force applies.
            RES.StiffStageSummary.StressCheck = Max(RES.StiffStageSummary.StressCheckPlates, RES.StiffStageSummary.StressCheckWelds)
        End Sub
        ''' <summary>
        ''' Returns a factored compression capacity, PHI x A x stress. PHI is supplied by the
        ''' caller, so the same routine serves LRFD and ASD.
        ''' </summary>
        Public Function FPnColumnAISC_360_16(ByVal Keff As Double, ByVal Leff As Double, ByVal Icol As Double, ByVal Acol As Double, ByVal FyCol As Double, ByVal Ecol As Double, ByRef PHI As Double) As Double
            'BASED ON AISC 360-16-----------------------------15.11.17
            'RADIUS OF GYRATION
            Dim r As Double = (Icol / Acol) ^ 0.5
            Dim KL As Double = Keff * Leff
            Dim klr As Double = KL / r
            ' When KL/r is 25 or less, full yielding is assumed with no buckling reduction.
            If Klr <= 25 Then
                'Local yielding of all compression elements
                FPnColumnAISC_360_16 = PHI * Acol * FyCol
            Else
                ' Example: KL/r 50 gives Fe of about 114.5 ksi. With Fy 50 the limit is 4.71 x
                ' sqrt(580), about 113.4, so the inelastic formula applies and FCR is about 41.6
                ' ksi.
                Dim Fe As Double = (PI ^ 2 * Ecol) / ((KL / r) ^ 2)
                Dim CC As Double = 4.71 * Math.Sqrt(Ecol / FyCol)
                Dim FCR As Double
                If klr <= CC Then
                    FCR = (FyCol * (0.658 ^ (FyCol / Fe)))
                Else
                    FCR = (0.877 * Fe)
                End If
                FPnColumnAISC_360_16 = PHI * Acol * FCR '---AISC360-16(E3-3A)
            End If
        End Function
        ''' <summary>
        ''' Sizes one stiffener set for both load directions. It checks the weld size first, then
        ''' grows the thickness, and runs CheckStiffenerAISC_360_16 after each change.
        ''' </summary>
        Public Sub AutoDesignStiffenerAISC_360_16(ByRef C As SteelConnection, ByVal MyPcomp As Double, ByVal MyPtension As Double, ByRef RES As SteelConnectionResults, ByRef IsASD As Boolean)
            'PROPOSE TO DESIGN ONE SET OF STIFFENERS THAT WORK FOR BOTH TENSION OR COMPRESSION
            Dim IsNeed As Boolean = False
            Dim BE, B2, Bmin As Double
            Dim AMSG As String = ""
            Dim I As Integer

            RES.UseStiffeners = False
            ' Stiffeners are needed when any equation below 10 flags them. Equation 10 is handled
            ' only by the diagonal step at the end.
            For Each sE As StiffenerEquationResult In RES.STIFFEQ
                If sE.Equation < 10 Then
                    If sE.STiffenersRequired = 1 Then
                        IsNeed = True
                        RES.UseStiffeners = True
                        Exit For
                    End If
                End If
            Next
            If Not IsNeed Then
                AMSG &= "NOTE: Stiffeners are not required."
                AMSG &= vbCrLf
            Else
                If Not C.BasePlateExists Then
                    Select Case C.StrutAlignment
                        Case 1
                            BE = C.Strut.bf / Cos(C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180)
                        Case 2
                            BE = C.Strut.bf / Cos(C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180)
                            B2 = C.Strut.D / Cos(C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180)
                            BE = Math.Max(BE, B2)
                    End Select
                    BE = Math.Min(BE, C.Beam.bf)
                End If

                'SET UP MAXIMUM HEIGHT FOR STIFFENER FOR BOTH TENSION OR COMPRESSION STIFFENERS
                Bmin = ((C.Beam.bf / 2) - (C.Beam.tw / 2)) 'm.critmin
                ' The height starts at the full flange outstand, (bf - tw)/2, which is also the
                ' cap applied later.
                C.Stiffener.Height = Bmin

                'SET UP FOR DIAGONAL STIFFENER REQUIREMENTS
                B2 = 0.5 * C.Strut.tf / Abs(Cos(C.UseStrutAngleAA * Mod_Math.RAD(C.StrutAngleAA)))
                Bmin = C.Stiffener.Height * (C.Beam.Fy ^ 0.5) / (95)
                Bmin = Math.Max(B2, Bmin)
                C.Stiffener.T = 0.375
                ' The thickness rises from 3/8 in by 1/8 in steps until it reaches the minimum.
                ' Example: a 4.85 in height with Fy 50 needs 0.361 in, so 0.375 in is kept.
                Do While C.Stiffener.T < Bmin
                    C.Stiffener.T = C.Stiffener.T + 0.125
                Loop

                '(K1-9) DEPTH SHALL NOT BE LESS BEAM DEPTH - 2*tf
                Dim WMin As Double = 0
                'SET UP MAXIMUM WIDHT FOR STIFFENER FOR BOTH TENSION OR COMPRESSION STIFFENERS
                For Each sE As StiffenerEquationResult In RES.STIFFEQ
                    If sE.Equation <= 8 Then
                        If sE.StiffenerForceReqT > 0 Or sE.StiffenerForceReqC > 0 Then Wmin = Max(Wmin, (C.Beam.D - 2 * C.beam.tf) / 2)
                    End If
                    ' Unlike the check routine, equation 9 sets the full clear depth here even
                    ' when its forces are zero.
                    If sE.Equation = 9 Then
                        WMin = Max(Wmin, C.Beam.D - 2 * C.beam.tf)
                    End If
                Next
                C.Stiffener.Width = Wmin

                'TRY TO ITERATE A FEW TIMES TO FIND MINIMUM USABLE STIFFENER WELDS
                RES.StiffenerRes.OK = False
                Dim NWarn As Integer = RES.TextWarnings.Count
                ' The weld grows from 3/8 in to 3/4 in in 1/16 in steps, and each failed trial
                ' also widens the stiffener by a quarter of the clear depth.
                For I = 0 To 6
                    'STARTS WITH SMALLEST WELD, IF THAT FAILS, GO TO NEXT ITERATION, UP TO 3/4 INCH
                    Bmin = 0.375 + 0.0625 * I
                    C.Stiffener.Weld = Bmin
                    ' Messages added since the loop began are removed, so only the last trial's
                    ' warnings remain.
                    RES.TextWarnings.RemoveRange(NWarn, RES.TextWarnings.Count - NWarn)

                    'CHECK GLOBAL STIFFENER REQUIREMENTS BY FORCES
                    CheckStiffenerAISC_360_16(C, MyPcomp, MyPtension, RES, IsASD)
                    If RES.StiffenerRes.OK Then Exit For
                    C.Stiffener.Width = C.Stiffener.Width + (C.Beam.D - C.Beam.tf * 2) / 4
                    If C.Stiffener.Width > C.Beam.D - C.Beam.tf * 2 Then
                        C.Stiffener.Width = C.Beam.D - C.Beam.tf * 2
                    End If
                Next
                ' This records the last weld size tried, whether or not it passed.
                RES.StiffStageSummary.Twelds = Bmin
                If RES.StiffenerRes.OK Then
                    ' The height already starts at its cap, so each pass clamps it back to that
                    ' value unless rounding lowers it. In practice the thickness does the growing
                    ' here.
                    For I = 0 To 10
                        RES.TextWarnings.RemoveRange(NWarn, RES.TextWarnings.Count - NWarn)
                        'CHECK GLOBAL STIFFENER REQUIREMENTS BY FORCES
                        CheckStiffenerAISC_360_16(C, MyPcomp, MyPtension, RES, IsASD)
                        If RES.StiffSummary.OK Then Exit For
                        ' This exit on the last pass keeps the dimensions that were actually
                        ' checked, rather than enlarging them once more.
                        If I = 10 Then Exit For
                        If Not ForceFullHeightStiffeners Then
                            C.Stiffener.Height = C.Stiffener.Height + C.Beam.bf / 8
                            C.Stiffener.Height = Math.Round(C.Stiffener.Height / 0.25, 0) * 0.25
                            If C.Stiffener.Height > (C.Beam.bf - C.Beam.tw) / 2 Then C.Stiffener.Height = (C.Beam.bf - C.Beam.tw) / 2
                        Else
                            C.Stiffener.Height = (C.Beam.bf - C.Beam.tw) / 2
                        End If
                        ' The thickness grows by 1/8 in per failed pass, up to 10 increments.
                        C.Stiffener.T = C.Stiffener.T + 0.125
                    Next
                    C.Stiffener.Height = Math.Round(C.Stiffener.Height, 3)
                End If
                RES.StiffStageSummary.Tstiff = C.Stiffener.T
                RES.StiffStageSummary.Hstiff = C.Stiffener.Height
                If RES.StiffenerRes.OK Then
                    AMSG &= "Note: Weld Stiffeners on Both Sides. Weld Size is " & C.Stiffener.Weld & " in."
                Else
                    RES.StiffSummary.OK = False
                    AMSG &= "WARNING: AutoDesign can not determine Reasonable Stiffener Weld Size. Maximum Examined Weld Size is " & C.Stiffener.Weld & " in."
                End If

                If RES.StiffSummary.OK Then
                    AMSG &= "NOTE: Stiffener AutoDesign OK. Dimensions: Depth = " & C.Stiffener.Width & " in, Height = " & Math.Round(C.Stiffener.Height, 2) & " in, Thickness = " & C.Stiffener.T & " in."
                Else
                    AMSG &= "WARNING: AutoDesign can not determine Reasonable Stiffener Design"
                    If RES.StiffenerRes.OK = False Then AMSG &= " because of Weld Sizes"
                    AMSG &= ". Dimensions: Depth = " & C.Stiffener.Width & " in, Height = " & Math.Round(C.Stiffener.Height, 2) & " in, Thickness = " & C.Stiffener.T & " in."
                End If
            End If

            RES.TextWarnings.Add(AMSG)

            '(K1-10) DIAGONAL STIFFENER CAPACITY (DESIGN FOR ALL LOADS INCLUDING ASD -IF REQUIRED-)
            For Each sE As StiffenerEquationResult In RES.STIFFEQ
                ' Only the first equation 10 entry is designed, and it uses its compression force
                ' only. This step runs even when IsNeed is false.
                If sE.Equation = 10 Then
                    AutoDesignDiagStiffenerLRFD(C, sE.StiffenerForceReqC, RES)
                    Exit Sub
                End If
            Next
        End Sub
        ''' <summary>
        ''' Uses the same mode dispatch as AISC_360_16_STiffenerDesign, but routes to the LRFD
        ''' routines, which take no ASD flag.
        ''' </summary>
        Public Sub LRFDSTiffenerDesign(ByRef C As SteelConnection, ByVal MyPcomp As Double, ByVal MyPtension As Double, ByRef RES As SteelConnectionResults)
            Select Case C.StiffenerDesignMode
                Case 1 'NO STIFFENER DESIGN
                    RES.TextWarnings.Add("NOTE: Stiffener design is not considered.")
                    RES.UseStiffeners = False
                Case 2 'AUTO DESIGN STIFFENERS
                    RES.TextWarnings.Add("NOTE: Stiffener design is Automatic.")
                    AutoDesignStiffenerLRFD(C, MyPcomp, MyPtension, RES)
                Case 3 'CHECK USER DEFINED STIFFENERS
                    RES.TextWarnings.Add("NOTE: User defined stiffeners investigated.")
                    CheckStiffenerLRFD(C, MyPcomp, MyPtension, RES)
            End Select
        End Sub
    End Class
End Module
