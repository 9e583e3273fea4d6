' Sizes and checks transverse web stiffeners, diagonal panel stiffeners and base-plate connections
' for a beam carrying a strut, in allowable-stress terms. AutoDesignStiffenerASD sets starting
' dimensions on the shared SteelConnection and then calls CheckStiffenerASD again and again.
' CheckStiffenerASD reads those dimensions (it changes only the depth, by clamping it) and the
' equation results in RES.STIFFEQ, and writes pass/fail flags, stage values and warnings into RES.
' The autodesign grows the weld, depth, height and thickness until those flags pass.
' CheckStiffenerASD gets the allowable buckling stress from SallColumnASD_E2, the autodesign
' finishes by calling AutoDesignDiagStiffenerASD, and ASDEndPlateDesign routes base-plate cases to
' design or check routines by connection type and design mode.
Option Explicit On
Imports System.Math

Partial Module MOD_SteelConnectionCalculator

    Partial Public Class SteelConnectionCalculator


        ''' <summary>
        ''' Autodesign of the stiffener pair. It takes the minimum height, thickness and depth,
        ''' steps the weld size until the weld checks pass, then steps height and thickness until
        ''' the full check passes, and appends one summary line to RES.TextWarnings. C and RES are
        ''' changed in place, and CheckStiffenerASD must see the current C dimensions on each pass.
        ''' </summary>
        Public Sub AutoDesignStiffenerASD(ByRef C As SteelConnection, ByVal MyNbear As Double, ByVal MyPcomp As Double, ByVal MyPtension As Double, ByVal MyPFS As Double, ByRef RES As SteelConnectionResults)
            'Depth, Height, Weld

            Dim NeedStiffeners As Boolean
            Dim WebCapacity As Double
            Dim HEQ As Double
            Dim TMin As Double
            Dim WMin As Double
            Dim WebWidth As Double
            Dim DummyBrace As Double
            Dim S As String = ""

            RES.UseStiffeners = False
            ' Stiffeners are needed if any equation result flags them. When none does, the
            ' dimensions in C are left untouched and control jumps to the summary and the
            ' diagonal-stiffener step.
            For Each STIFFEQ As StiffenerEquationResult In RES.STIFFEQ
                If STIFFEQ.StiffenersRequired = 1 Then
                    NeedStiffeners = True
                    RES.UseStiffeners = True
                End If
            Next
            If NeedStiffeners = False Then
                S &= "NOTE: Stiffeners are not required."
                S &= vbNewLine
                GoTo fx
            End If
            With C
                If C.BasePlateExists = False Then
                    Select Case C.StrutAlignment
                        ' -CInt(flag) is 1 when the angle flag is True (VB converts True to -1)
                        ' and 0 when it is False. So the strut width is projected by 1/cos(angle)
                        ' only when that angle is in use; otherwise cos(0)=1 leaves it unchanged.
                        Case 1
                            'A-A
                            WebWidth = C.Strut.bf / Cos(-CInt(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180)
                        Case 2
                            'B-B
                            WebWidth = C.Strut.bf / Cos(-CInt(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180)
                            ' For B-B alignment the wider of the projected flange width and the
                            ' projected strut depth governs, and the result is then limited to the
                            ' beam flange width.
                            DummyBrace = C.Strut.D / Cos(-CInt(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180)
                            WebWidth = Math.Max(WebWidth, DummyBrace)
                    End Select
                    ' When StrutAlignment is not 1 or 2, or a base plate exists, WebWidth keeps
                    ' its initial zero, which makes HEQ equal to -tw/2.
                    WebWidth = Math.Min(WebWidth, C.Beam.bf)
                Else
                    'BASE PLATE EXISTS
                End If

                'Calculate Height HEQ
                HEQ = WebWidth / 3 - C.Beam.tw / 2
                ' Starting height is the loaded width divided by three, less half the web. For
                ' example, WebWidth 9 and tw 0.5 give 3 - 0.25 = 2.75 in.
                C.Stiffener.Height = HEQ

                'Calculate thickness TMIN
                DummyBrace = 0.5 * C.Strut.tf / Cos(-CInt(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180)
                ' Thickness must meet the width-to-thickness limit H·√Fy/95 and be at least half
                ' the projected strut flange. For example, H 2.75 and Fy 36 give 2.75·6/95 ≈
                ' 0.174. A strut flange of tf 0.6 at zero angle gives 0.3, so TMin is 0.3.
                TMin = C.Stiffener.Height * (C.Beam.Fy) ^ 0.5 / 95
                TMin = Math.Max(DummyBrace, TMin)
                ' Thickness starts at 3/8 in and rises in 1/8 in steps until it reaches TMin. With
                ' TMin 0.3 it stays at 0.375, and with TMin 0.45 it becomes 0.5.
                C.Stiffener.T = 0.375
                Do While C.Stiffener.T < TMin
                    C.Stiffener.T = C.Stiffener.T + 0.125
                Loop

                'Calc Depth Wmin for ASD
                WMin = 0
                ' Any active equation up to 7 needs stiffeners at least half the clear web depth,
                ' and equation 8 needs the full clear depth. For example, D 12 and tf 0.5 give 5.5
                ' in or 11 in.
                For Each STIFFEQ As StiffenerEquationResult In RES.STIFFEQ
                    Select Case STIFFEQ.Equation
                        Case Is <= 7
                            If STIFFEQ.StiffenerForceReqT > 0 Or STIFFEQ.StiffenerForceReqC > 0 Then
                                WMin = Math.Max(WMin, (.Beam.D - 2 * .Beam.tf) / 2)
                            End If
                        Case 8
                            If STIFFEQ.StiffenerForceReqT > 0 Or STIFFEQ.StiffenerForceReqC > 0 Then
                                WMin = Math.Max(WMin, (.Beam.D - 2 * .Beam.tf))
                            End If
                    End Select
                Next
                C.Stiffener.Width = WMin
                RES.StiffenerRes.Wmin = WMin
                RES.StiffenerRes.OK = False
                ' Warnings that exist before the loop are kept. Each pass removes everything added
                ' after this count, so only the last check's warnings remain.
                Dim NWarn As Integer = RES.TextWarnings.Count
                ' Seven weld sizes from 0.375 to 0.75 in are tried in 1/16 in steps. After each
                ' failed pass the depth also grows by a quarter of the clear depth, capped at the
                ' full clear depth. With a clear depth of 11, a start at 5.5 reaches 8.25, then
                ' 11, and stays there.
                For i As Integer = 0 To 6
                    Dim MySize As Double
                    MySize = 0.375 + 0.0625 * i
                    C.Stiffener.Weld = MySize
                    RES.TextWarnings.RemoveRange(NWarn, RES.TextWarnings.Count - NWarn)
                    CheckStiffenerASD(C, MyNbear, MyPcomp, MyPtension, MyPFS, RES)
                    ' Only the weld flag StiffenerRes.OK ends this loop. Height and thickness
                    ' failures are left for the next loop, which runs only when a weld size
                    ' passed.
                    If RES.StiffenerRes.OK = True Then
                        Exit For
                    Else
                        C.Stiffener.Width = C.Stiffener.Width + (C.Beam.D - C.Beam.tf * 2) / 4
                        If C.Stiffener.Width > C.Beam.D - C.Beam.tf * 2 Then
                            C.Stiffener.Width = C.Beam.D - C.Beam.tf * 2
                        End If
                    End If
                Next
                If RES.StiffenerRes.OK = True Then
                    ' Up to eleven checks are made. After each failure the height grows by bf/8,
                    ' rounded to the nearest 0.25 in and capped at the flange outstand (bf -
                    ' tw)/2, and the thickness grows by 1/8 in. For example, bf 8 and height 2.75
                    ' give 3.75.
                    For i As Integer = 0 To 10
                        RES.TextWarnings.RemoveRange(NWarn, RES.TextWarnings.Count - NWarn)
                        CheckStiffenerASD(C, MyNbear, MyPcomp, MyPtension, MyPFS, RES)
                        If RES.StiffSummary.OK = True Or i = 10 Then
                            ' Setting the loop variable to 10 ends the loop, because Next then
                            ' takes it to 11. The warnings of a failed pass are taken out before
                            ' the next one.
                            i = 10
                        Else
                            C.Stiffener.Height = C.Stiffener.Height + C.Beam.bf / 8
                            ' Math.Round uses round-half-to-even by default, so a quotient of
                            ' exactly 15.5 becomes 16 and 14.5 becomes 14.
                            C.Stiffener.Height = Math.Round(C.Stiffener.Height / 0.25, 0) * 0.25
                            If C.Stiffener.Height > (.Beam.bf - .Beam.tw) / 2 Then
                                C.Stiffener.Height = (.Beam.bf - .Beam.tw) / 2
                            End If
                            C.Stiffener.T = C.Stiffener.T + 0.125
                        End If
                    Next
                    ' Only the stored height is rounded to two decimals here. Width and thickness
                    ' stay as the loops left them.
                    C.Stiffener.Height = Math.Round(C.Stiffener.Height, 2)
                End If
                If RES.StiffenerRes.OK = True Then
                    S &= "Note: Weld Stiffeners on Both Sides. Weld Size is " & C.Stiffener.Weld & " in."
                Else
                    ' A weld failure forces the overall summary to fail even if the last check had
                    ' passed the other items.
                    RES.StiffSummary.OK = False
                    S &= "WARNING: AutoDesign can not determine Reasonable Stiffener Weld Size. Maximum Examined Weld Size is " & C.Stiffener.Weld & " in."
                End If
                If RES.StiffSummary.OK = True Then
                    S &= "NOTE: Stiffener AutoDesign OK. Dimensions: Depth = " & C.Stiffener.Width & " in, Height = " & Math.Round(C.Stiffener.Height, 2) & " in, Thickness = " & C.Stiffener.T & " in."
                Else
                    S &= "WARNING: AutoDesign can not determine Reasonable Stiffener Design"
                    If RES.StiffenerRes.OK = False Then
                        S &= " because of Weld Sizes"
                    End If
                    S &= ". Dimensions: Depth = " & C.Stiffener.Width & " in, Height = " & Math.Round(C.Stiffener.Height, 2) & " in, Thickness = " & C.Stiffener.T & " in."

                End If

            End With
fx:
            ' The summary line is added after the trimmed check warnings, so it follows them in
            ' the list.
            RES.TextWarnings.Add(S)
            ' Only the first result for equation 10 is used, and its compression force drives the
            ' diagonal-stiffener design. If there is no equation 10, nothing is sized.
            For Each STIFFEQ As StiffenerEquationResult In RES.STIFFEQ
                If STIFFEQ.Equation = 10 Then
                    AutoDesignDiagStiffenerASD(C, STIFFEQ.StiffenerForceReqC, RES)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks the stiffener dimensions currently in C: height, thickness, depth, area, column
        ''' buckling, tension and welds. StiffSummary.OK starts True and each failed item sets it
        ''' False. The "If OK then OK = True" branches leave it unchanged. StiffenerRes.OK reflects
        ''' only the weld checks, and every finding is added to RES.TextWarnings.
        ''' </summary>
        Public Sub CheckStiffenerASD(ByRef C As SteelConnection, ByVal MyNBear As Double, ByVal MyPcomp As Double, ByVal MyPtension As Double, ByVal MyPFS As Double, ByRef RES As SteelConnectionResults)
            'Depth, Height, Weld

            RES.StiffSummary.OK = True
            RES.UseStiffeners = True
            ' Depth cannot exceed the clear web depth between flanges. The autodesign depends on
            ' this clamp as it grows the width.
            If C.Stiffener.Width > C.Beam.D - 2 * C.Beam.tf Then
                C.Stiffener.Width = C.Beam.D - 2 * C.Beam.tf
            End If

            ' These are declared as Object, so Math.Max, Math.Round and the later comparisons bind
            ' at run time. They collect the largest T and C forces over equations up to 9.
            Dim TmaxComp As Object = 0
            Dim TmaxTen As Object = 0
            For Each STIFFEQ As StiffenerEquationResult In RES.STIFFEQ
                Select Case STIFFEQ.Equation
                    Case Is <= 9
                        TmaxComp = Math.Max(TmaxComp, STIFFEQ.StiffenerForceReqT)
                        TmaxTen = Math.Max(TmaxTen, STIFFEQ.StiffenerForceReqC)
                End Select
            Next
            ' The area check further down overwrites StiffSummary.StiffenerForceReqT with
            ' AstMin·Fy.
            RES.StiffSummary.StiffenerForceReqT = Math.Round(TmaxComp, 2)
            RES.StiffSummary.StiffenerForceReqC = Math.Round(TmaxTen, 2)

            Dim WebWidth As Double
            Dim DummyBrace As Double
            If C.BasePlateExists = False Then
                With C
                    Select Case C.StrutAlignment
                        Case 1
                            'A-A
                            WebWidth = C.Strut.bf / Cos(-CInt(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180)
                        Case 2
                            'B-B
                            WebWidth = C.Strut.bf / Cos(-CInt(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180)
                            DummyBrace = C.Strut.D / Cos(-CInt(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180)
                            WebWidth = Math.Max(WebWidth, DummyBrace)
                    End Select
                    WebWidth = Math.Min(WebWidth, C.Beam.bf)
                End With
            Else
                'BASE PLATE EXISTS
            End If

            'Check Height
            Dim HEQ As Double
            ' The same minimum height formula is used as in the autodesign, so a height taken
            ' unchanged from the autodesign always passes this check.
            HEQ = WebWidth / 3 - C.Beam.tw / 2
            If C.Stiffener.Height < HEQ Then
                RES.StiffSummary.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener height " & C.Stiffener.Height & " in does not meet minimum requirements for ASD Section K1-9(1)= " & HEQ & " in.")
            End If
            RES.StiffStageSummary.Hmin = Math.Round(HEQ, 3)

            'Check Thickness
            Dim TMin As Double
            DummyBrace = 0.5 * C.Strut.tf / Cos(-CInt(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180)
            ' The thickness minimum is recomputed from the current height. Raising the height
            ' during the autodesign therefore also raises TMin, which is why the autodesign raises
            ' thickness alongside it.
            TMin = C.Stiffener.Height * (C.Beam.Fy) ^ 0.5 / 95
            TMin = Math.Max(DummyBrace, TMin)
            If TMin > C.Stiffener.T Then
                RES.StiffSummary.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener thickness " & C.Stiffener.T & " in does not meet minimum requirements for ASD Section K1-9(2)= " & TMin & " in.")
            End If
            RES.StiffStageSummary.Tmin = Math.Round(TMin, 3)

            'Calc Depth Wmin
            Dim WMin As Double = 0
            For Each STIFFEQ As StiffenerEquationResult In RES.STIFFEQ
                Select Case STIFFEQ.Equation
                    Case Is <= 7
                        If STIFFEQ.StiffenerForceReqT > 0 Or STIFFEQ.StiffenerForceReqC > 0 Then
                            WMin = Math.Max(WMin, (C.Beam.D - 2 * C.Beam.tf) / 2)
                        End If
                    Case 8
                        If STIFFEQ.StiffenerForceReqT > 0 Or STIFFEQ.StiffenerForceReqC > 0 Then
                            WMin = Math.Max(WMin, (C.Beam.D - 2 * C.Beam.tf))
                        End If
                End Select
            Next
            ' Both sides are rounded to two decimals so that a depth clamped to the clear depth is
            ' not failed by floating-point residue.
            If Math.Round(C.Stiffener.Width, 2) < Math.Round(WMin, 2) Then
                RES.StiffSummary.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener depth =" & C.Stiffener.Width & " in does not meet mimimum ASD code requirements =" & WMin & "in.")
            End If
            RES.StiffStageSummary.Wmin = Math.Round(WMin, 3)


            Dim AstMin As Double
            Dim AstProvided As Double
            AstMin = 0
            ' Provided area counts two stiffeners of height times thickness. For example, H 3 and
            ' T 0.5 give 3 in².
            AstProvided = 2 * C.Stiffener.Height * C.Stiffener.T
            Dim FC As Double = C.Beam.Fy
            If MyPcomp > 0 Then
                ' The required area is the compression the web cannot carry over the bearing
                ' length N + 5k, divided by Fy and floored at zero. For example, P 300, Fy 50, tw
                ' 0.4, N 6 and k 1 give (300 - 220)/50 = 1.6 in², which is less than 3, so the
                ' check passes.
                AstMin = (MyPcomp - C.Beam.Fy * C.Beam.tw * (MyNBear + 5 * C.Beam.k)) / FC
                AstMin = Math.Max(0, AstMin)
                If AstMin < AstProvided Then
                    If RES.StiffSummary.OK = True Then
                        RES.StiffSummary.OK = True
                    End If
                Else
                    RES.StiffSummary.OK = False
                    RES.TextWarnings.Add("WARNING: Existing Stiffener Area is Not Adequate. Solultion increase stiffener height or thickness.")
                End If
            End If
            RES.StiffStageSummary.AstMin = AstMin
            RES.StiffStageSummary.AstProvided = AstProvided
            RES.StiffStageSummary.ForceCprovided = Math.Round(AstProvided * FC, 2)
            RES.StiffSummary.StiffenerForceReqT = Math.Round(AstMin * FC, 2)

            Dim Tension As Boolean
            Tension = False
            ' The buckling check runs only when equation 4, 5 or 8 shows a nonzero stiffener
            ' force.
            For Each STIFFEQ As StiffenerEquationResult In RES.STIFFEQ
                Select Case STIFFEQ.Equation
                    Case 4, 5, 8
                        If STIFFEQ.StiffenerForceReqT > 0 Or STIFFEQ.StiffenerForceReqC > 0 Then
                            Tension = True
                        End If
                End Select
            Next
            RES.StiffStageSummary.StiffenerStress = 0
            RES.StiffStageSummary.StiffenerStressMax = 0
            If Tension = True Then
                With C
                    'Check for tension (Added: Cm = 1; Pn = total full area (w-2k)*tw )
                    Dim Lst As Double
                    Dim MyI As Double
                    Dim MyA As Double
                    Dim Bsta As Double
                    Dim StressA As Double
                    Dim Cma As Double
                    Dim Ka As Double
                    Dim Ra As Double
                    ' The effective web strip is 12·tw near a mid-height or interior location and
                    ' 25·tw at an end. For option 3 the strut's near edge distance decides it. A
                    ' distance exactly equal to D, or any other option value, leaves Bsta at zero.
                    Select Case C.StrutLocationOption
                        Case 1
                            'MID HEIGHT
                            Bsta = 12 * C.Beam.tw
                        Case 2
                            'END
                            Bsta = 25 * C.Beam.tw
                        Case 3
                            'ANYWHERE CALC
                            Dim MyDxstrut As Double
                            MyDxstrut = C.XstrutLocation
                            If C.StrutAlignment = 1 Then
                                MyDxstrut = MyDxstrut - 0.5 * C.Strut.bf / Cos(-CInt(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180)
                            End If
                            If C.StrutAlignment = 2 Then
                                MyDxstrut = MyDxstrut - 0.5 * C.Strut.D / Cos(-CInt(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180)
                            End If
                            If MyDxstrut < C.Beam.D Then Bsta = 12 * C.Beam.tw
                            If MyDxstrut > C.Beam.D Then Bsta = 25 * C.Beam.tw
                    End Select
                    ' The web strip is shared among the plates, so Nplates must be nonzero.
                    Bsta = Bsta / C.Nplates

                    ' The section is a cruciform: stiffeners of thickness T spanning 2H + tw, plus
                    ' the web strip of thickness tw. For example, T 0.5, H 3, tw 0.4 and Bsta 4.8
                    ' give I ≈ 0.5·6.4³/12 + 4.8·0.064/12 ≈ 10.95 in⁴ and A = 3 + 1.92 = 4.92 in².
                    MyI = C.Stiffener.T * (2 * C.Stiffener.Height + C.Beam.tw) ^ 3 / 12 + Bsta * C.Beam.tw ^ 3 / 12
                    MyA = C.Stiffener.Height * C.Stiffener.T * 2 + Bsta * C.Beam.tw

                    Lst = 0.75
                    Ka = 0.75
                    Ra = Math.Max(Math.Abs(MyPcomp), Math.Abs(MyPtension))
                    ' The larger of the compression and tension magnitudes is spread over the area
                    ' and divided by MyPFS to get a service stress.
                    StressA = Ra / MyA / MyPFS
                    Cma = 1
                    ' The column length is the stiffener depth with K = 0.75 and E = 29000 ksi.
                    ' HEQ is reused here to hold the allowable stress.
                    HEQ = SallColumnASD_E2(C, 0.75, C.Stiffener.Width, MyI, MyA, C.Beam.Fy, 29000)     '8/30/2019

                    If StressA < HEQ Then
                        If RES.StiffSummary.OK = True Then
                            RES.StiffSummary.OK = True
                        End If
                    Else
                        RES.StiffSummary.OK = False
                        RES.TextWarnings.Add("WARNING: Existing Stiffener Design is NOT Adequate for Equations K1-4,K1-5,K1-8. Current Service Stiffener Stress= " & Math.Round(StressA, 2) & " ksi exceeds allowable= " & Math.Round(HEQ, 2) & " ksi.")
                    End If
                    RES.StiffStageSummary.StiffenerStress = Math.Round(StressA, 2)
                    RES.StiffStageSummary.StiffenerStressMax = Math.Round(HEQ, 2)
                End With
            End If

            'Tension
            RES.StiffStageSummary.ForceTprovided = Math.Round(1.2 * C.Stiffener.Height * C.Stiffener.T * C.Beam.Fy, 2)
            ' The tension check runs only when the collected T-side force is positive. The
            ' stiffener pair then carries 2·0.6·H·T·Fy, which matches ForceTprovided above.
            If TmaxComp > 0 Then
                TMin = 0.6 * C.Stiffener.Height * C.Stiffener.T * C.Beam.Fy
                If Abs(MyPtension) < 2 * TMin Then
                    If RES.StiffSummary.OK = True Then
                        RES.StiffSummary.OK = True
                    End If
                Else
                    RES.StiffSummary.OK = False
                    RES.TextWarnings.Add("WARNING: Existing stiffeners are not adequate for tension.Solution increase stiffener thickness, height or both.")
                End If
            End If


            'Check Welds for hold down force
            '4 WELDS ON EACH STIFFENER
            Dim WeldCapacity As Double
            Dim WeldCapacity1sx As Double
            Dim FactorElectrode As Double
            FactorElectrode = 1                 'E70

            ' The per-inch weld value depends on WeldDesignation: 0 uses the base value and 1
            ' scales it by 80/70. Any other value leaves it zero, so every nonzero weld demand
            ' fails.
            Select Case C.WeldDesignation
                Case 0
                    WeldCapacity1sx = FactorElectrode * 0.928 * 16     'kips/in
                Case 1
                    WeldCapacity1sx = FactorElectrode * 0.928 * 16 * 80 / 70
            End Select
            ' Each weld line takes the lesser of the weld strength and the base-metal limit
            ' 0.4·weld·Fy per inch, times the stiffener depth. Four such welds resist the force.
            WeldCapacity = WeldCapacity1sx * C.Stiffener.Weld
            TMin = 0.4 * C.Stiffener.Weld * C.Beam.Fy
            If TMin < WeldCapacity Then
                WeldCapacity = TMin
            End If
            WeldCapacity = WeldCapacity * C.Stiffener.Width
            RES.StiffenerRes.WeldCapacity = Math.Round(4 * WeldCapacity, 2)

            RES.StiffenerRes.WeldCapacityMin = Math.Round(Math.Max(TmaxComp, TmaxTen) / MyPFS, 2)
            ' Both force maxima are divided by MyPFS before comparison. StiffenerRes.OK is set
            ' True in this branch, and the compression weld check below can still reset it to
            ' False.
            If 4 * WeldCapacity < TmaxComp / MyPFS Then
                RES.StiffSummary.OK = False
                RES.StiffenerRes.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener Welds are not adequate to resist tension loads. Solution increase weld size.")
            Else
                RES.StiffenerRes.OK = True
                If (RES.StiffSummary.OK = True) And (TmaxComp > 0) Then
                    RES.StiffSummary.OK = True
                    RES.TextWarnings.Add("NOTE: WELD STIFFENERS TO FLANGES FOR TENSION")
                End If
            End If

            If 4 * WeldCapacity < TmaxTen / MyPFS Then
                RES.StiffSummary.OK = False
                RES.StiffenerRes.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener Welds are not adequate to resist compression loads. Solution increase weld size.")
            Else
                If (RES.StiffSummary.OK = True) And (TmaxTen > 0) Then
                    RES.StiffSummary.OK = True
                End If
            End If

            ' This closing line is added on every call. The autodesign removes it along with the
            ' other warnings of a failed pass.
            If RES.StiffSummary.OK = True Then
                RES.TextWarnings.Add("Existing Stiffener Design is Adequate.")
            Else
                RES.TextWarnings.Add("WARNING: Existing Stiffener Design is NOT Adequate.")
            End If
        End Sub

        ''' <summary>
        ''' Allowable axial stress of a column with slenderness KL/r against Cc = √(2π²E/Fy). For
        ''' example, E 29000 and Fy 50 give Cc ≈ 107. At λ = 0 the short-column branch gives
        ''' Fy/(5/3) = 30 ksi. Any exception is caught and the return value is left unset.
        ''' </summary>
        Function SallColumnASD_E2(ByRef C As SteelConnection, ByVal MyKeff As Double, ByVal MyL As Double, ByVal MyIeff As Double, ByVal MyAeff As Double, ByVal MyFy As Double, ByVal MyE As Double)
            Try
                Dim MyReff As Double
                MyReff = (MyIeff / MyAeff) ^ 0.5
                Dim CemaStar As Double
                CemaStar = (2 * PI ^ 2 * MyE / MyFy) ^ 0.5
                Dim MyLambda As Double
                MyLambda = MyKeff * MyL / MyReff
                ' Beyond Cc the elastic formula applies. At or below Cc the inelastic formula
                ' applies, with its variable safety factor in the denominator.
                If MyLambda > CemaStar Then
                    'Eq. K2-4
                    SallColumnASD_E2 = 12 * PI ^ 2 * MyE / (23 * MyLambda ^ 2)
                Else
                    'Eq. K2-3
                    SallColumnASD_E2 = (1 - MyLambda ^ 2 / (2 * (CemaStar) ^ 2)) * MyFy / (5 / 3 + 3 * MyLambda / (8 * (CemaStar)) - MyLambda ^ 3 / (8 * (CemaStar) ^ 3))
                End If
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Sizes diagonal panel stiffeners for force Preq, reusing the transverse stiffener height.
        ''' It writes width, thickness and weld into C.DiagStiffener and overwrites
        ''' StiffStageSummary.AstMin. A Preq of zero or less only clears UseDiagonalStiffeners.
        ''' </summary>
        Public Sub AutoDesignDiagStiffenerASD(ByRef C As SteelConnection, ByVal Preq As Double, ByRef RES As SteelConnectionResults)
            'DIAGONAL STIFFENERS

            Dim FyStiff As Double
            Dim Widthdiag As Double
            Dim Dumm1 As Double
            Dim Dumm2 As Double
            Dim Hst As Double
            Dim Tst As Double
            Dim WeldSz As Double
            Dim S As String = ""
            FyStiff = C.Beam.Fy
            C.UseDiagonalStiffeners = False
            If Preq > 0 Then
                Try
                    ' Width is the panel diagonal from EffectiveDb and the clear web depth. If
                    ' that call throws, the exception is ignored and Widthdiag stays zero.
                    Widthdiag = (EffectiveDb(C, RES) ^ 2 + (C.Beam.D - 2 * C.Beam.tf) ^ 2) ^ 0.5
                Catch ex As Exception

                End Try
                C.UseDiagonalStiffeners = True
                ' Area uses 0.6·Fy, and the thickness is shared over two stiffeners. For example,
                ' Preq 60 and Fy 50 give 2 in², and with H 4 the thickness is 0.25.
                RES.StiffStageSummary.AstMin = Preq / (0.6 * FyStiff)
                Hst = C.Stiffener.Height
                Tst = RES.StiffStageSummary.AstMin / (2 * Hst)
                Dumm1 = Hst / Tst
                Dumm2 = 95 / (FyStiff ^ 0.5)
                ' If H/T exceeds 95/√Fy, the thickness is raised to meet it. Continuing the
                ' example, 16 > 13.43, so T = 4/13.43 ≈ 0.298.
                If Dumm1 > Dumm2 Then
                    Tst = Hst / Dumm2
                End If
                ' Thickness is rounded up to the next 1/8 in up to 2 in, so 0.298 becomes 0.375.
                ' Setting i past the bound stops the loop. Values above 2 in stay unrounded.
                For i As Integer = 1 To 16
                    Dumm2 = i / 8
                    If Dumm2 >= Tst Then
                        Tst = Dumm2
                        i = 17
                    End If
                Next
                ' Weld size spreads Preq over four welds along the diagonal, using
                ' RES.WeldStrength.faWelds per inch. It is rounded up to the next 1/16 in between
                ' 3/16 and 3/4 in. Larger sizes stay unrounded.
                WeldSz = Preq / (RES.WeldStrength.faWelds * Widthdiag * 4)
                For i As Integer = 3 To 12
                    Dumm2 = i / 16
                    If Dumm2 >= WeldSz Then
                        WeldSz = Dumm2
                        i = 13
                    End If
                Next
                C.DiagStiffener.Width = Widthdiag
                C.DiagStiffener.T = Tst
                C.DiagStiffener.Weld = WeldSz
                ' The provided area reuses Dumm2 as two stiffeners of H times T.
                Dumm2 = Hst * Tst * 2
                S &= "DIAGONAL STIFFENERS FOR PANEL WEB SHEAR ARE REQUIRED. AUTODESIGN MODE. Min Req. Area= " & Math.Round(RES.StiffStageSummary.AstMin, 3) & " in^2." & vbNewLine
                S &= "Diagonal Stiffener Dimensions, W= " & Math.Round(Widthdiag, 3) & " in, H= " & Math.Round(Hst, 3) & " in, Tst= " & Math.Round(Tst, 3) & " in, Weld Size=" & Math.Round(WeldSz, 3) & " in."
                S &= " Provided Diag. Stiff Area= " & Math.Round(Dumm2, 2) & " in^2."
                RES.TextWarnings.Add(S)
            End If
        End Sub

        ''' <summary>
        ''' Designs or checks a base-plate connection in ASD and does nothing when no base plate
        ''' exists. The moment components are swapped for B-B alignment. Connection 1 runs for
        ''' either alignment, while connections 2 and 3 run only with A-A alignment. DesignMode 1
        ''' autodesigns and 2 checks the entered plate.
        ''' </summary>
        Public Sub ASDEndPlateDesign(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad)

            Dim MyMx As Double
            Dim MyMy As Double

            Dim CwebA As Double
            Dim CwebB As Double
            Dim WebWidth As Double

            ' Strut depth and flange thickness are projected by the A-A angle, and flange width
            ' and web by the B-B angle. Each factor is 1 when its angle flag is off.
            CwebA = C.Strut.D / Cos(-CInt(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180)
            Dim StrutFLangeThickness As Double = C.Strut.tf / Cos(-CInt(C.UseStrutAngleAA) * C.StrutAngleAA * PI / 180)
            WebWidth = C.Strut.bf / Cos(-CInt(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180)
            CwebB = C.Strut.tw / Cos(-CInt(C.UseStrutAngleBB) * C.StrutAngleBB * PI / 180)


            '12/28/2019-----------------------------------------
            If C.BasePlateExists = True Then
                RES.TextWarnings.Add("NOTE: Base Plate Connection Calculated with ASD Requirements.")
                If C.StrutAlignment = 1 Or C.StrutAlignment = 2 Then
                    Select Case C.StrutAlignment
                        ' For alignment 2 the beam moments Mx and Myy swap roles, so the routines
                        ' below always receive the moment about the axis matching the strut
                        ' orientation first.
                        Case 1 : MyMx = MyL.Mx : MyMy = MyL.Myy
                        Case 2 : MyMx = MyL.Myy : MyMy = MyL.Mx
                    End Select

                    '4 BOLT 2 TENSION BEAM W-OUT STIFFENERS
                    If C.BasePlate.Connection = 1 Then
                        Select Case C.BasePlate.DesignMode
                            Case 1
                                AutoDesignWeldedEndPlateASD(C, MyMx, MyMy, MyL.Vy, MyL.Vx, MyL.P, C.BasePlate.W, C.BasePlate.B, RES)
                            Case 2
                                CheckEndPlateWeldASD(C, MyMx, MyMy, MyL.Vy, MyL.Vx, MyL.P, C.BasePlate.W, C.BasePlate.B, C.BasePlate.T, C.BasePlate.WeldSize, RES)
                        End Select
                    End If
                    '4 BOLT 4 TENSION DEPTWISE
                    If C.BasePlate.Connection = 2 And C.StrutAlignment = 1 Then
                        Select Case C.BasePlate.DesignMode
                            Case 1
                                AutoDesign4TensionBasePlateBoltsASD(C, C.BasePlate.BoltType, C.BasePlate.BoltOffsetYY, C.BasePlate.BoltOffsetXX, C.BasePlate.W, C.BasePlate.B, C.BasePlate.Fy, C.Beam.bf, CwebA, StrutFLangeThickness, WebWidth, CwebB, C.tWelds, MyMx, MyMy, MyL.Vx, MyL.Vy, MyL.P, RES)
                            Case 2
                                Check4TensionBasePlateBoltsASD(C, C.BasePlate.BoltD, C.BasePlate.BoltType, C.BasePlate.BoltOffsetYY, C.BasePlate.BoltOffsetXX, C.BasePlate.W, C.BasePlate.B, C.BasePlate.T, C.BasePlate.Fy, C.Beam.bf, CwebA, StrutFLangeThickness, WebWidth, CwebB, C.tWelds, MyMx, MyMy, MyL.Vx, MyL.Vy, MyL.P, RES)
                        End Select
                    End If
                    '8 BOLT 4 TENSION WIDTHWISE
                    If C.BasePlate.Connection = 3 And C.StrutAlignment = 1 Then
                        Select Case C.BasePlate.DesignMode
                            Case 1
                                AutoDesign8TensionBasePlateBoltsASD(C, C.BasePlate.BoltType, C.BasePlate.BoltOffsetYY, C.BasePlate.BoltOffsetXX, C.BasePlate.W, C.BasePlate.B, C.BasePlate.Fy, C.Beam.bf, CwebA, StrutFLangeThickness, WebWidth, CwebB, C.tWelds, MyMx, MyMy, MyL.Vx, MyL.Vy, MyL.P, RES)
                            Case 2
                                Check8TensionBasePlateBoltsASD(C, C.BasePlate.BoltD, C.BasePlate.BoltType, C.BasePlate.BoltOffsetYY, C.BasePlate.BoltOffsetXX, C.BasePlate.W, C.BasePlate.B, C.BasePlate.T, C.BasePlate.Fy, C.Beam.bf, CwebA, StrutFLangeThickness, WebWidth, CwebB, C.tWelds, MyMx, MyMy, MyL.Vx, MyL.Vy, MyL.P, RES)
                        End Select
                    End If
                End If
            End If
            '---------------------- 12/28/2019
        End Sub

    End Class

End Module
