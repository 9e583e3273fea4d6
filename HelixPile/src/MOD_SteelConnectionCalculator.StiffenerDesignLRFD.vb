' Sizes and checks web stiffeners for a steel connection by LRFD, sizes diagonal stiffeners when
' an entry in RES.STIFFEQ has Equation 10, and routes ASD stiffener design by mode.
' AutoDesignStiffenerLRFD sets a starting height, thickness and width on C.Stiffener, then calls
' CheckStiffenerLRFD repeatedly, growing weld size, width, height and thickness between trials.
' CheckStiffenerLRFD reads those dimensions and the forces in RES.STIFFEQ, uses FPnColumnLRFD for
' buckling, and writes pass flags, capacities and warnings into RES. RES.STIFFEQ must be filled
' before any of these run, and C is changed in place.
Partial Module MOD_SteelConnectionCalculator

    Partial Public Class SteelConnectionCalculator

#Region "LRFD Method"
        '--------------------------------------------------------------
        ''' <summary>
        ''' Auto Design of Stiffeners. 
        ''' </summary>
        ''' <param name="C">Connection Object</param>
        ''' <param name="MyPcomp">Required Compression Strength</param>
        ''' <param name="MyPtension">Required Tension Strength</param>
        ''' <param name="RES">Results Object</param>
        ''' <remarks></remarks>
        Public Sub AutoDesignStiffenerLRFD(ByRef C As SteelConnection, ByVal MyPcomp As Double, ByVal MyPtension As Double, ByRef RES As SteelConnectionResults)
            Dim Stiffener_Required As Boolean
            Dim MinStiffenW, MyE, MinW As Double
            Dim i As Integer
            Dim Wtry, Hmin2, Hmin As Double

            ' Setup variables
            Dim TT As String = ""
            ' UseStiffeners starts False and is switched on only by a qualifying equation entry
            ' below.
            RES.UseStiffeners = False
            Stiffener_Required = False

            'Check If Stiffeners are Required.
            For Each S In RES.STIFFEQ
                ' Only entries below Equation 10 with StiffenersRequired equal to 1 call for
                ' transverse stiffeners. Equation 10 is handled as the diagonal case at the end of
                ' this method.
                If S.Equation < 10 AndAlso S.StiffenersRequired = 1 Then
                    Stiffener_Required = True
                    RES.UseStiffeners = True
                    Exit For
                End If
            Next

            ' When nothing qualifies, the note is the only output of this branch, but the diagonal
            ' check at the end still runs.
            If Stiffener_Required = False Then
                TT = TT & "NOTE: Stiffeners are not required."
                TT = TT & vbCrLf
            Else
                'Assume Width of Stiffeners is Equal to Depth of Member Served.
                If C.BasePlateExists = False Then
                    ' MinStiffenW is the strut footprint on the beam: the flange width, and for
                    ' alignment 2 also the depth, divided by the cosine of the signed angle
                    ' product. A 6 in flange at a 30 degree product projects to about 6.93 in.
                    ' With a base plate, or with an alignment other than 1 or 2, it keeps the
                    ' default value 0.
                    Select Case C.StrutAlignment
                        Case 1
                            MinStiffenW = C.Strut.bf / (System.Math.Cos(-C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180))
                        Case 2
                            MinStiffenW = C.Strut.bf / (System.Math.Cos(-C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180))
                            MyE = C.Strut.D / (System.Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180))
                            MinStiffenW = System.Math.Max(MinStiffenW, MyE)
                    End Select
                    ' The footprint is capped at the beam flange width.
                    MinStiffenW = System.Math.Min(MinStiffenW, C.Beam.bf)
                End If

                ' Minimum stiffener height is
                Hmin2 = MinStiffenW / 3 - C.Beam.tw / 2

                ' Set Stiffener Height
                C.Stiffener.Height = Hmin2

                ' Minimum required thickness is 
                Hmin = 0.5 * C.Strut.tf / (System.Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180))
                ' Stiffener_Slenderness Check
                Hmin2 = C.Stiffener.Height * Math.Pow(C.Beam.Fy, 0.5) / 95
                ' Hmin2 first held the minimum height, one third of the footprint less half the
                ' web thickness, and that value was stored as the height. It is reused here for
                ' the slenderness thickness, height times sqrt(Fy) over 95, and the larger of that
                ' and half the projected strut flange thickness governs. For example, height 6 in
                ' and Fy 50 ksi give 6 x 7.071 / 95 = 0.447 in.
                Hmin = System.Math.Max(Hmin, Hmin2)

                ' Set Stiffener Material Thickness (Rounded to 1/8)
                C.Stiffener.T = 0.375
                ' Thickness starts at 3/8 in and rises in 1/8 in steps until it reaches Hmin, so
                ' 0.447 in becomes 0.5 in. It is never set below 0.375 in.
                While C.Stiffener.T < Hmin
                    C.Stiffener.T = C.Stiffener.T + 0.125
                End While

                'ESTIMATE THE REQUIRED WIDTH OF THE STIFFENERS
                MinW = 0
                ' Width is half the clear web depth D - 2tf when any loaded entry is at Equation 8
                ' or below, and the full clear depth when a loaded Equation 9 entry exists. D = 12
                ' and tf = 0.5 give 5.5 or 11 in. With no loaded entry, the width stays 0.
                For Each S In RES.STIFFEQ
                    If S.Equation <= 8 Then
                        If S.StiffenerForceReqT > 0 Or S.StiffenerForceReqC > 0 Then
                            MinW = Math.Max(MinW, (C.Beam.D - 2 * C.Beam.tf) / 2)
                        End If
                    ElseIf S.Equation = 9 Then
                        If S.StiffenerForceReqT > 0 Or S.StiffenerForceReqC > 0 Then
                            MinW = Math.Max(MinW, C.Beam.D - 2 * C.Beam.tf)
                        End If
                    End If
                Next
                C.Stiffener.Width = MinW

                'DETERMINE STIFFENER AND THEIR WELD CONDITIONS
                RES.StiffenerRes().OK = False
                ' NWarn records the warning count before the trials. Each RemoveRange trims the
                ' list back to this count, so only the last trial's messages remain.
                Dim NWarn As Integer = RES.TextWarnings.Count
                ' Seven weld sizes are tried, from 3/8 in to 3/4 in in 1/16 in steps. If none
                ' passes, the last size tried stays on C.Stiffener.Weld.
                For i = 0 To 6
                    Wtry = 0.375 + 0.0625 * i
                    'REM DEFINE WELD SIZES (1/2 FULLPENETRATION)
                    C.Stiffener.Weld = Wtry
                    ' The warnings of a discarded trial are taken out before the next one.
                    RES.TextWarnings.RemoveRange(NWarn, RES.TextWarnings.Count - NWarn)
                    ' Each trial reruns the whole check with the current weld size, width, height
                    ' and thickness.
                    CheckStiffenerLRFD(C, MyPcomp, MyPtension, RES)
                    If RES.StiffenerRes().OK = True Then
                        Exit For
                    Else
                        'REM IF IT IS NOT OK , RESET STIFFENER WIDTH
                        C.Stiffener.Width = C.Stiffener.Width + (C.Beam.D - C.Beam.tf * 2) / 4
                        ' After a failed weld trial, the width grows by a quarter of the clear web
                        ' depth (2.75 in for an 11 in clear depth) and is capped at the full clear
                        ' depth. Weld capacity in the check scales with width.
                        If C.Stiffener.Width > (C.Beam.D - C.Beam.tf * 2) Then C.Stiffener.Width = (C.Beam.D - C.Beam.tf * 2)
                    End If
                Next i

                ' Plate dimensions are grown only once the welds pass. The first pass re-checks
                ' the dimensions unchanged.
                If RES.StiffenerRes().OK = True Then
                    'IF STIFFENER WELDS ARE OK , CHECK THE STIFFENERS AND INCREASE THICKNESS IF REQUIRED
                    For i = 0 To 10
                        RES.TextWarnings.RemoveRange(NWarn, RES.TextWarnings.Count - NWarn)
                        CheckStiffenerLRFD(C, MyPcomp, MyPtension, RES)
                        ' The loop stops at the first passing summary or at the eleventh check (i
                        ' = 10), so dimensions change at most ten times.
                        If RES.StiffSummary.OK = True Or i = 10 Then
                            Exit For
                        Else
                            ' Height grows by one eighth of the flange width, is rounded to the
                            ' nearest 1/4 in and is capped at the outstand (bf - tw)/2. Thickness
                            ' grows by 1/8 in at the same step. With bf 8 in, a height of 2.5 in
                            ' becomes 3.5 in.
                            C.Stiffener.Height = C.Stiffener.Height + C.Beam.bf / 8
                            C.Stiffener.Height = Math.Round((C.Stiffener.Height / 0.25), 0) * 0.25
                            If C.Stiffener.Height > (C.Beam.bf - C.Beam.tw) / 2 Then C.Stiffener.Height = (C.Beam.bf - C.Beam.tw) / 2
                            C.Stiffener.T = C.Stiffener.T + 0.125
                        End If
                    Next
                    ' Heights changed in the loop are already multiples of 1/4 in, so this
                    ' rounding mainly trims the starting computed height.
                    C.Stiffener.Height = Math.Round(C.Stiffener.Height, 2)
                End If

                If RES.StiffenerRes().OK = True Then
                    TT = TT & "Note: Weld Stiffeners on Both Sides. Weld Size is " & C.Stiffener.Weld & " in."

                Else
                    ' A weld failure also forces the summary to fail, so the message below names
                    ' the welds as the cause.
                    RES.StiffSummary.OK = False
                    TT = TT & "WARNING: AutoDesign can not determine Reasonable Stiffener Weld Size. Maximum Examined Weld Size is " & C.Stiffener.Weld & " in."
                End If

                If RES.StiffSummary.OK = True Then
                    TT = TT & "NOTE: Stiffener AutoDesign OK. Dimensions: Depth = " & C.Stiffener.Width & " in, Height = " & Math.Round(C.Stiffener.Height, 2) & " in, Thickness = " & C.Stiffener.T & " in."
                Else
                    TT = TT & "WARNING: AutoDesign can not determine Reasonable Stiffener Design"
                    If RES.StiffenerRes().OK = False Then TT = TT & " because of Weld Sizes"
                    TT = TT & ". Dimensions: Depth = " & C.Stiffener.Width & " in, Height = " & Math.Round(C.Stiffener.Height, 2) & " in, Thickness = " & C.Stiffener.T & " in."
                End If
            End If
            ' Add Message
            RES.TextWarnings.Add(TT)

            ' check for diagonal stiffeners
            For Each S In RES.STIFFEQ
                ' Only the first Equation 10 entry is used, and its compression force becomes the
                ' diagonal stiffener demand.
                If S.Equation = 10 Then
                    AutoDesignDiagStiffenerLRFD(C, S.StiffenerForceReqC, RES)
                    Exit For
                End If
            Next

        End Sub
        '--------------------------------------------------------------
        ''' <summary>
        ''' Check LRFD Stiffeners
        ''' </summary>
        ''' <param name="C">Connection Object</param>
        ''' <param name="MyPcomp">Required Compressive Strength</param>
        ''' <param name="MyPtension">Required Tension Strength</param>
        ''' <param name="RES">Results Object</param>
        ''' <remarks></remarks>
        Public Sub CheckStiffenerLRFD(ByRef C As SteelConnection, ByVal MyPcomp As Double, ByVal MyPtension As Double, ByRef RES As SteelConnectionResults)

            'SET AS THE CRITERIA IS MET BEFORE
            RES.StiffSummary.OK = True
            ' Both flags start as passing, and each failed check below turns StiffSummary.OK off,
            ' so it ends True only if every check passes.
            RES.UseStiffeners = True

            Dim StiffFPT As Double = 0
            Dim StiffFPC As Double = 0
            Dim ICol, ACol, Pcol As Double
            Dim MinStiffenW, MyE, MinW As Double
            Dim Hmin, Hmin2 As Double
            Dim KEFF, Weld_DB As Double
            Dim So, AncFy As Double
            Dim Cnstif, TcNstif As Double

            'CHECK STIFFENER FORCES
            For Each S In RES.STIFFEQ

                ' The stiffener demand is the largest tension and the largest compression among
                ' entries up to Equation 9. Equation 10 belongs to the diagonal design.
                If S.Equation <= 9 Then
                    StiffFPT = Math.Max(StiffFPT, S.StiffenerForceReqT)
                    StiffFPC = Math.Max(StiffFPC, S.StiffenerForceReqC)
                End If

            Next

            RES.StiffSummary.StiffenerForceReqT = System.Math.Round(StiffFPT, 2)
            RES.StiffSummary.StiffenerForceReqC = System.Math.Round(StiffFPC, 2)

            ' Setup local variables
            If C.BasePlateExists = False Then
                ' This recomputes the same strut footprint used in auto design, so user-defined
                ' stiffeners are checked against it.
                Select Case C.StrutAlignment
                    Case 1
                        MinStiffenW = C.Strut.bf / (System.Math.Cos(-C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180))
                    Case 2
                        MinStiffenW = C.Strut.bf / (System.Math.Cos(-C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180))
                        MyE = C.Strut.D / (System.Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180))
                        MinStiffenW = System.Math.Max(MinStiffenW, MyE)
                End Select
                MinStiffenW = System.Math.Min(MinStiffenW, C.Beam.bf)
            End If

            ' Minimum stiffener height is
            Hmin2 = MinStiffenW / 3 - C.Beam.tw / 2

            ' check required stiffener height
            If C.Stiffener.Height < Hmin2 Then
                RES.StiffSummary.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener height " & C.Stiffener.Height & " in does not meet minimum requirements for LRFD Section K1-9(1)= " & Hmin2 & " in.")
            End If
            ' The minimum height is stored at three decimals whether or not the check passed.
            RES.StiffStageSummary.Hmin = System.Math.Round(Hmin2, 3)

            ' Minimum required thickness is 
            Hmin = 0.5 * C.Strut.tf / (System.Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180))
            ' Stiffener_Slenderness Check
            Hmin2 = C.Stiffener.Height * Math.Pow(C.Beam.Fy, 0.5) / 95
            ' This uses the same thickness rule as auto design, now applied to the actual height,
            ' so a taller stiffener raises the required thickness.
            Hmin = System.Math.Max(Hmin, Hmin2)

            ' check stiffener Thickness
            If Hmin > C.Stiffener.T Then
                RES.StiffSummary.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener thickness " & C.Stiffener.T & " in does not meet minimum requirements for LRFD Section K1-9(2)= " & Hmin & " in.")
            End If
            RES.StiffStageSummary.Tmin = System.Math.Round(Hmin, 3)

            'ESTIMATE THE REQUIRED WIDTH OF THE STIFFENERS
            MinW = 0
            For Each S In RES.STIFFEQ
                If S.Equation <= 8 Then
                    If S.StiffenerForceReqT > 0 Or S.StiffenerForceReqC > 0 Then
                        MinW = Math.Max(MinW, (C.Beam.D - 2 * C.Beam.tf) / 2)
                    End If
                ElseIf S.Equation = 9 Then
                    If S.StiffenerForceReqT > 0 Or S.StiffenerForceReqC > 0 Then
                        MinW = Math.Max(MinW, C.Beam.D - 2 * C.Beam.tf)
                    End If
                End If
            Next
            ' Both sides are rounded to two decimals so that a width set from the same formula is
            ' not failed by floating-point residue.
            If System.Math.Round(C.Stiffener.Width, 2) < System.Math.Round(MinW, 2) Then
                RES.StiffSummary.OK = False
                RES.TextWarnings.Add("WARNING: Stiffener depth =" & C.Stiffener.Width & " in does not meet mimimum LRFD code requirements =" & MinW & "in.")
            End If
            RES.StiffenerRes().Wmin = System.Math.Round(MinW, 2)

            ''Compute Required Weld Length
            Select Case C.StrutLocationOption
                ' Weld_DB is the web length counted with the stiffeners: 12 web thicknesses for
                ' option 1 and 25 for option 2. For option 3, the choice between these depends on
                ' whether XstrutLocation, less half the projected strut size, is under or over the
                ' beam depth. The result is then divided by C.Nplates.
                Case 1 '1"
                    Weld_DB = 12 * C.Beam.tw
                Case 2 'b (2.5")
                    Weld_DB = 25 * C.Beam.tw
                Case 3 'a (1/2")
                    Hmin = C.XstrutLocation
                    If C.StrutAlignment = 1 Then Hmin = Hmin - 0.5 * (C.Strut.bf) / (System.Math.Cos(-C.UseStrutAngleBB * C.StrutAngleBB * Math.PI / 180))
                    If C.StrutAlignment = 2 Then Hmin = Hmin - 0.5 * (C.Strut.D) / (System.Math.Cos(-C.UseStrutAngleAA * C.StrutAngleAA * Math.PI / 180))
                    If Hmin < C.Beam.D Then Weld_DB = 12 * C.Beam.tw
                    If Hmin > C.Beam.D Then Weld_DB = 25 * C.Beam.tw
            End Select
            Weld_DB = Weld_DB / C.Nplates

            ' The width is capped at the clear web depth on C itself, so the caller sees the
            ' trimmed value.
            If C.Stiffener.Width > C.Beam.D - 2 * C.Beam.tf Then C.Stiffener.Width = C.Beam.D - 2 * C.Beam.tf
            RES.StiffenerRes().Wmax = (C.Beam.D - 2 * C.Beam.tf)

            ''Compute Column Moment of Inertia And Area.
            ICol = C.Stiffener.T * ((2 * C.Stiffener.Height + C.Beam.tw) ^ 3) / 12 + Weld_DB * (C.Beam.tw ^ 3) / 12
            ACol = C.Stiffener.Height * C.Stiffener.T * 2 + Weld_DB * C.Beam.tw
            KEFF = 1
            ' A full-depth stiffener takes an effective length factor of 0.75 instead of 1. The
            ' buckling length passed is the stiffener width.
            If C.Stiffener.Width >= C.Beam.D - 2 * C.Beam.tf Then KEFF = 0.75

            ' Compression On Stiffeners.
            Pcol = FPnColumnLRFD(KEFF, C.Stiffener.Width, ICol, ACol, C.Beam.Fy, 29000)
            RES.StiffStageSummary.ForceCprovided = Math.Round(Pcol, 2)
            If StiffFPC > 0 Then
                If MyPcomp <= Pcol Then
                    If RES.StiffSummary.OK = True Then RES.StiffSummary.OK = True
                Else
                    RES.StiffSummary.OK = False
                    RES.TextWarnings.Add("WARNING: Existing stiffeners are not adequate for compression buckling. Solution increase stiffener thickness, height or both.")
                End If
            End If

            ' Tension capacity is 2 x 0.9 x H x T x Fy for the two plates, and it is recomputed
            ' the same way below when tension is demanded. H 3, T 0.5 and Fy 50 give 135 kips.
            RES.StiffStageSummary.ForceTprovided = 1.8 * C.Stiffener.Height * C.Stiffener.T * C.Beam.Fy
            RES.StiffStageSummary.ForceTprovided = Math.Round(RES.StiffStageSummary.ForceTprovided, 2)

            If StiffFPT > 0 Then
                Hmin = 0.9 * C.Stiffener.Height * C.Stiffener.T * C.Beam.Fy
                RES.StiffStageSummary.ForceTprovided = Math.Round(2 * Hmin, 2)
                'REM IF RESTRAINT TENSION ARE NEEDED
                'REM CHECK THE CAPACITY OF THE MATERIAL MINUS THE CAPACITY OF WELDS (+-)
                If Math.Abs(MyPtension) < 2 * Hmin Then
                    If RES.StiffSummary.OK = True Then RES.StiffSummary.OK = True
                Else
                    RES.StiffSummary.OK = False
                    RES.TextWarnings.Add("WARNING: Existing stiffeners are not adequate for tension.Solution increase stiffener thickness, height or both.")
                End If
            End If

            ''Determine Weld Strength
            KEFF = 0.75
            ' Weld stress is 0.75 x 0.6 times 70 or 80 ksi by designation, that is 31.5 or 36 ksi.
            ' Any other designation leaves it 0.
            Select Case C.WeldDesignation
                Case 0
                    AncFy = KEFF * 0.6 * 70
                Case 1
                    AncFy = KEFF * 0.6 * 80
            End Select

            'LAP Joint
            TcNstif = AncFy * 0.707 * C.Stiffener.Weld
            'ARBITRARILY SET ELECTRODE CORE STRESS TO 54% GROSS STRESS
            So = 0.54 * C.Stiffener.Weld * C.Beam.Fy
            ' Weld strength per inch is the smaller of the throat value (AncFy x 0.707 x size) and
            ' 0.54 x size x Fy. A 3/8 in weld at 70 ksi gives 8.35 kip/in against 10.13 at Fy 50,
            ' so 8.35 governs, and it is then multiplied by the width.
            If So < TcNstif Then TcNstif = So
            Cnstif = TcNstif * C.Stiffener.Width

            ''check weld capacity
            RES.StiffenerRes().WeldCapacity = Math.Round(4 * Cnstif, 2)

            ' Four times Cnstif is compared with each demand. The reported minimum is the larger
            ' of the two demands.
            RES.StiffenerRes().WeldCapacityMin = Math.Round(math.max(StiffFPT, StiffFPC), 2)
            ' A tension shortfall clears both flags. Otherwise the weld flag is set only when
            ' capacity strictly exceeds the tension demand.
            If (4 * Cnstif) < StiffFPT And StiffFPT > 0 Then
                RES.StiffSummary.OK = False
                RES.StiffenerRes().OK = False
                RES.TextWarnings.Add("WARNING: Stiffener Welds are not adequate to resist tension loads. Solution increase weld size.")
            Else
                If (4 * Cnstif) > StiffFPT Then
                    RES.StiffenerRes().OK = True
                End If
                If RES.StiffSummary.OK = True And StiffFPT > 0 Then
                    RES.StiffSummary.OK = True
                    RES.TextWarnings.Add("NOTE: WELD STIFFENERS TO FLANGES FOR TENSION")
                End If
            End If


            If (4 * Cnstif) < StiffFPC And StiffFPC > 0 Then
                RES.StiffSummary.OK = False
                RES.StiffenerRes().OK = False
                RES.TextWarnings.Add("WARNING: Stiffener Welds are not adequate to resist compression loads. Solution increase weld size.")
            Else
                ' The weld flag is set when capacity exceeds compression and at least matches
                ' tension. It is also set whenever compression is present and the summary still
                ' passes.
                If (4 * Cnstif) > StiffFPC And (4 * Cnstif) >= StiffFPT Then
                    RES.StiffenerRes().OK = True
                End If
                If RES.StiffSummary.OK = True And StiffFPC > 0 Then
                    RES.StiffSummary.OK = True
                    RES.StiffenerRes().OK = True
                End If
            End If

            ' The closing message follows the summary flag alone, after every check above has had
            ' its chance to clear it.
            If RES.StiffSummary.OK = True Then
                RES.TextWarnings.Add("Existing Stiffener Design is Adequate.")
            Else
                RES.TextWarnings.Add("WARNING: Existing Stiffener Design is NOT Adequate.")
            End If
        End Sub

        '--------------------------------------------------------------
        ''' <summary>
        ''' LRFD Column Compression Strength  Section E3-2 
        ''' </summary>
        ''' <param name="Keff">Effective Length Factor</param>
        ''' <param name="Leff">Effective Column Length (in)</param>
        ''' <param name="Icol">Column Inertia (in^4)</param>
        ''' <param name="Acol">Column Area (in^2)</param>
        ''' <param name="FyCol">Column Fy Strength (ksi)</param>
        ''' <param name="Ecol">Column Modulus of Elasticity (ksi)</param>
        ''' <remarks></remarks>
        Public Function FPnColumnLRFD(ByVal Keff As Double, ByVal Leff As Double, ByVal Icol As Double, ByVal Acol As Double, ByVal FyCol As Double, ByVal Ecol As Double)
            ' KL_R holds sqrt(I/A), and LAMDA_C is K L over pi times that, scaled by sqrt(Fy/E).
            ' Up to 1.5 the stress is 0.658^(LAMDA_C^2) Fy; above that it is 0.877 Fy divided by
            ' LAMDA_C. For the cross above with K 1, L 5.5 and Fy 50: r = 1.60 and LAMDA_C =
            ' 0.045, so Fcr is about 50 ksi and the result is 0.85 x 4.08 x 50, about 173 kips.
            Dim PHIc As Double = 0.85
            Dim KL_R, LAMDA_C, FCRL As Double
            'EYE SQRT(Beam_lyy / Beam_Area)
            KL_R = Math.Pow(Icol / Acol, 0.5)
            'EYE Keff * Lxxx / (Math.PI * KL_R) * SQRT(Fy / E)
            LAMDA_C = Keff * Leff / (Math.PI * KL_R) * (FyCol / Ecol) ^ 0.5
            If LAMDA_C <= 1.5 Then
                FCRL = (0.658 ^ (LAMDA_C ^ 2)) * FyCol
            End If
            If LAMDA_C > 1.5 Then
                FCRL = 0.877 * FyCol / LAMDA_C
            End If
            FPnColumnLRFD = PHIc * Acol * FCRL
        End Function
        '--------------------------------------------------------------
        ''' <summary>
        ''' LRFD Diagonal Stiffeners Design
        ''' </summary>
        ''' <param name="C">Conection Object</param>
        ''' <param name="Preq">Required Compression</param>
        ''' <remarks></remarks>
        Public Sub AutoDesignDiagStiffenerLRFD(ByRef C As SteelConnection, ByVal Preq As Double, ByRef RES As SteelConnectionResults)
            Dim Fy As Double = C.Beam.Fy
            Dim DiagW, Ast, Lf As Double
            Dim dd, dx As Double
            Dim i As Integer

            'SET NOT OK
            C.UseDiagonalStiffeners = False

            ' Nothing is sized for zero or negative demand, and UseDiagonalStiffeners stays False.
            If Preq > 0 Then
                Try
                    ' DiagW is the panel diagonal from EffectiveDb and the clear web depth. If
                    ' EffectiveDb throws, the error is swallowed and DiagW stays 0.
                    DiagW = (EffectiveDb(C, RES) ^ 2 + (C.Beam.D - 2 * C.Beam.tf) ^ 2) ^ 0.5
                Catch
                End Try
                C.UseDiagonalStiffeners = True
                'COMPUTE STIFFENER DEPTH, THICKNESS AND WELDS '
                'GET DIMENSIONS OF DIAGONALS
                RES.StiffStageSummary.AstMin = Preq / (0.9 * Fy)
                ' The minimum area is Preq / (0.9 Fy). Thickness dx spreads it over two plates of
                ' the transverse stiffener height dd, so that height must already be set.
                dd = C.Stiffener.Height
                dx = RES.StiffStageSummary.AstMin / (2 * dd)

                'MINIMUM AREA DETERMINED BY THICKNESS AND LENGTH OF TRIBURARY REGION
                Lf = dd / dx
                ' CHECK CANCEL
                If Lf > (95 / (Fy ^ 0.5)) Then
                    ' When height over thickness exceeds 95/sqrt(Fy), thickness is raised to meet
                    ' that ratio. Preq 90, Fy 50 and dd 4 give an area of 2.0, dx 0.25 and a ratio
                    ' of 16, above 13.43, so dx becomes 0.298.
                    dx = dd / (95 / (Fy ^ 0.5))
                End If

                'RESET THICKNESS IF Ast INSUFFICIENT
                For i = 1 To 16
                    ' Thickness is rounded up to the next 1/8 in, up to 2 in, and setting i to 17
                    ' ends the loop. A thickness above 2 in is left unrounded. Here 0.298 becomes
                    ' 0.375.
                    Lf = i / 8
                    If Lf >= dx Then
                        dx = Lf
                        i = 17
                    End If
                Next i

                ' Set Weld Size
                Ast = Preq / (RES.WeldStrengthStrut.fyWelds * 0.707 * DiagW * 4)
                ' Weld size is the demand over 4 x DiagW of weld at 0.707 x fyWelds, rounded up to
                ' a 1/16 in step from 3/16 to 3/4 in. A larger result is kept unrounded.
                For i = 3 To 12
                    Lf = i / 16
                    If Lf >= Ast Then
                        Ast = Lf
                        i = 13
                    End If
                Next i

                ' Set Values
                C.DiagStiffener.Width = DiagW
                C.DiagStiffener.T = dx
                C.DiagStiffener.Weld = Ast

                ' Lf is reused for the provided area, two plates of dd by dx, which gives 3.0 in^2
                ' in the example.
                Lf = dd * dx * 2

                ' Text Message
                Dim TT As String = "DIAGONAL STIFFENERS FOR PANEL WEB SHEAR ARE REQUIRED. AUTODESIGN MODE. Min Req. Area= " & Math.Round(RES.StiffStageSummary.AstMin, 3) & " in^2." & vbCrLf
                TT += "Diagonal Stiffener Dimensions, W= " & Math.Round(C.DiagStiffener.Width, 3) & " in, H= " & Math.Round(dd, 3) & " in, Tst= " & Math.Round(dx, 3) & " in, Weld Size=" & Math.Round(Ast, 3) & " in."
                TT += " Provided Diag. Stiff Area= " & Math.Round(Lf, 2) & " in^2."
                RES.TextWarnings.Add(TT)
            End If

        End Sub


#End Region

#Region "ASD Method"
        ''' <summary>
        ''' ASD Stiffener Design
        ''' </summary>
        ''' <param name="C">Connection Object</param>
        ''' <param name="MyPcomp">Required Compressive Strength</param>
        ''' <param name="MyPtension">Required Tensile Strength</param>
        ''' <param name="MyPFS">Flange Force</param>
        ''' <remarks></remarks>
        Public Sub ASDStiffenerDesign(ByRef C As SteelConnection, ByVal MyPcomp As Double, ByVal MyPtension As Double, ByVal MyPFS As Double,
                                      ByRef RES As SteelConnectionResults)

            ' Mode 1 turns stiffeners off. Mode 2 auto-designs using RES.Nbear and C.ASDPbfMult,
            ' and mode 3 checks the user's stiffeners with the flange force MyPFS. Any other mode
            ' adds no note and does nothing.
            Select Case C.StiffenerDesignMode
                Case 1
                    RES.TextWarnings.Add("NOTE: Stiffener design is not considered.")
                    RES.UseStiffeners = False
                Case 2
                    RES.TextWarnings.Add("NOTE: Stiffener design is Automatic.")
                    AutoDesignStiffenerASD(C, RES.Nbear, MyPcomp, MyPtension, C.ASDPbfMult, RES)
                Case 3
                    RES.TextWarnings.Add("NOTE: User defined stiffeners investigated.")
                    CheckStiffenerASD(C, RES.Nbear, MyPcomp, MyPtension, MyPFS, RES)
            End Select
        End Sub

        '------------------------------------------------------------------------------------------
#End Region
    End Class

End Module
