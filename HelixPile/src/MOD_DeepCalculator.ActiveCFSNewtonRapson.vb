' Computes active earth pressure on one side of a wall for one stage by combining a wedge search
' with Rankine pressures. For each node below the retained ground surface, a stepped search over
' the wedge position at the surface keeps the largest force returned by RightWedgeActiveCFS or
' LeftWedgeActiveCFS, which builds a cumulative force profile tempPA. Rankine pressures from SVE
' stresses are integrated into a second profile V. The two profiles are then reconciled in one of
' three ways: by scaling, by ActiveWedgePressureDeltaForceAdjust, or by ramping and smoothing the
' spring active pressures Sa stored on myW. If optimized limits give a bottom force under 70% of
' V, the routine runs again from the start without optimization.
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevExpress.XtraPrinting.Native
Imports HelixPile.Reports

Partial Module MOD_DeepCalculator

    Public Sub Calculate_ActiveP_Slope_Wall_WithActiveCFS_NewtonRapson(ByVal MyN As Integer, _
         ByVal DR_Side As Integer, ByRef myW As WallResults, _
         ByRef GWT As GroundWaterStageData, _
         ByRef MyST As Stage, _
         ByRef MySTF As Stage, _
         ByRef MyB As MOD_BoringClass.Boring, _
         ByVal PlaceInArray As Boolean, _
         ByRef PA() As Double, _
         ByRef MyU As Integer, _
         ByRef MySoils As List(Of MODsoils.Soil), _
         ByRef tempUserCode As General_SoilCode, _
         ByRef DS As DesignSection, ByRef UseOptimizationB As Boolean,
         ByRef TXT_Up As TextBox, ByRef UseCustomLineMode As Boolean,
         ByRef MyWinst As WallInstance,
         ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep,
         ByRef UserSoilCase1 As Integer, ByRef nWindex As Integer,
         Optional ByVal IncludeSurchargeY As Boolean = False, Optional ByVal IncludeSurchargeX As Boolean = False)

' Restart is reached only from the final check after UseOptimizationB has been set False, so that
' check cannot send control back here a second time; every local array is recreated.
Restart:
        Dim N As Integer = myW.Nd
        Dim i As Integer, iEL As Integer

        ' Arrays sized New Double(N) hold one entry per node 0..Nd of myW.RES.EL.
        Dim VH() As Double = New Double(N) {} ' V/H ratio
        Dim slope As Double, Fsearch As Double, slopeS() As Double
        Dim tempi As Integer, Fw As Double, tempF As Double
        Dim WW As Double, Ww1 As Double, TXT As Double
        Dim TempVeff As Double, Ymin As Double, Ymax As Double
        Dim mL1 As Double = 0.75, TX As Double
        Dim mL2 As Double = 1.25
        ' mL1 and mL2 multiply the Rankine wedge width to give the inner and outer search limits.
        ' A zero mL1 falls back to 0.75 and mL2 is raised to at least mL1, so the limits never
        ' cross.
        mL1 = MyST.WedgeSettings.Wedge_ACTmin
        mL2 = MyST.WedgeSettings.Wedge_ACTmax
        If mL1 = 0 Then mL1 = 0.75
        mL2 = Math.Max(mL2, mL1)


        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        ACTIVE PRESSURES DUE TO SOIL BASED ON A SLICE INTERGRATION METHOD")


        '******************** calculate active pressures due to soils and surcharge  


        Dim PWL As Double, PWR As Double

        ' PWL and PWR are the water elevations left and right of the wall at myW.RES.x; they feed
        ' the hydrostatic pressures and ActiveP_LevelGround later on.
        MyST.GetLeftRightWaterElev(PWL, PWR, myW.RES.x)

        'no surcharge: Set loop so that CFS tool will be used and surcharge will not be used for the search for the active wedge
        Dim UseWedgeOffsetOption As Boolean = False
        ' m1W and m2W keep the starting multipliers, because limit widening at Elem2 changes mL1
        ' and mL2 and non-optimized elements must start again from the configured values.
        Dim m1W, m2W As Double
        m1W = mL1 : m2W = mL2
        Dim Fsearch0 As New MOD_SlopeStabl.SlopeSearch

        ' Both branches clear all four automatic limits of Fsearch0 before SetOutOfPlane3Dlimits
        ' reads it.
        If DR_Side <= 0 Then
            Fsearch0.AUTO_XLmin = 0 : Fsearch0.AUTO_XLmax = 0
            Fsearch0.AUTO_XRmax = 0 : Fsearch0.AUTO_XRmin = 0
        Else
            Fsearch0.AUTO_XLmax = 0 : Fsearch0.AUTO_XLmin = 0
            Fsearch0.AUTO_XRmin = 0 : Fsearch0.AUTO_XRmax = 0
        End If


        'Set Slope Limits for out of plane adjustments
        '**********************
        Dim gxs(), gys() As Double
        ' The ground surface coordinates are built once per call and passed to every wedge
        ' evaluation below.
        MOD_SlopeStabl.SlidingSurface.SetGroundSurfaceArray(MyN, DS, gxs, gys, True)
        Dim ActiveList1 As New CriticalFailureSearch
        ' Ymin and Ymax from ActiveList1 bound the out-of-plane extent of every wedge evaluation.
        ActiveList1.SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, Fsearch0, P3)
        Ymin = ActiveList1.YlimMIN
        Ymax = ActiveList1.YlimMax
        '----------------------------------------------------------------------------


        'placed in do while loop for each element

        Dim tempPA() As Double = New Double(N) {}

        Fsearch0.AUTO_Use = True : Fsearch0.Type = 1
        ' Soil Active Pressure calculations
        If DR_Side = 1 Then
            ' i is the node at the elevation of the first right surface point, clamped to at least
            ' 0. Nodes down to i carry no force, and the search starts one node below.
            i = Find_iAtEL(myW, MyST.SurfaceR(0).Y)
            i = Math.Max(i, 0)
            For iEL = 0 To i
                tempPA(iEL) = 0
            Next

            If i < myW.Nd Then

                For iEL = i + 1 To myW.Nd

                    ' With optimization off, each element starts from the configured multipliers;
                    ' with it on, multipliers widened for one element carry over to deeper ones.
                    If UseOptimizationB = False Then
                        mL1 = m1W : mL2 = m2W
                    End If
Reset:

                    tempi = 0 : tempPA(iEL) = 0
                    Fw = 0
                    WW = Math.Min(0.25, 0.02 * (myW.RES.EL(i) - myW.RES.EL(iEL)))

                    ' Ww1 and TXT are distances from the surface point equal to mL1 and mL2 times
                    ' the Rankine width depth·tan(45° − φ/2), using the right J spring friction.
                    ' Example: depth 10 and φ = 30° give a width of 5.77, so 0.75 and 1.25 give
                    ' 4.33 and 7.22.
                    Ww1 = (myW.RES.EL(i) - myW.RES.EL(iEL)) * mL1 * Math.Tan(Math.PI / 4 - myW.SpRJ(iEL).Fr(MyN) / 2)
                    TXT = (myW.RES.EL(i) - myW.RES.EL(iEL)) * mL2 * Math.Tan(Math.PI / 4 - myW.SpRJ(iEL).Fr(MyN) / 2)

                    ' Below the fifth node the outer limit is kept at no less than 1.4 times TX.
                    If iEL > 5 Then TXT = Math.Max(TXT, TX * 1.4)
                    ' With optimization and more than ten nodes below the surface, the window
                    ' becomes a band around TX: from TX less 2.5% of the depth, but not below 2.5%
                    ' of the depth, up to TX plus 10% of the depth.
                    If UseOptimizationB = True And iEL > i + 10 Then
                        Ww1 = Math.Max(TX - 0.025 * (myW.RES.EL(i) - myW.RES.EL(iEL)), 0.025 * (myW.RES.EL(i) - myW.RES.EL(iEL)))
                        TXT = TX + 0.1 * (myW.RES.EL(i) - myW.RES.EL(iEL))
                    End If

                    ' Zero depth gives zero WW, so the step falls back to 2.5% of the wall
                    ' instance length, and equal limits are pulled apart so the window has width.
                    If WW = 0 Then
                        WW = 0.025 * MyWinst.L
                        If TXT = Ww1 Then
                            If TXT = myW.RES.x Then TXT = MyST.SurfaceR(0).X + 0.01
                            If Ww1 = myW.RES.x Then TXT = MyST.SurfaceR(0).X + 0.05 * MyWinst.L
                        End If
                    End If
                    If iEL = 103 And IncludeSurchargeY Then iEL = iEL

                    'newton-rapson method

SRelem:             tempi = 0


                    Slope = (MyST.SurfaceR(0).X + TXT + MyST.SurfaceR(0).X + Ww1) / 2
                    ' The search starts at the Rankine failure plane position: the surface X plus
                    ' depth·tan(45° − φ/2) with the left J spring friction.
                    slope = MyST.SurfaceR(0).X + (myW.RES.EL(i) - myW.RES.EL(iEL)) * Math.Tan(Math.PI / 4 - myW.SpLJ(iEL).Fr(MyN) / 2)
                    ' The probe spacing is a tenth of the window; with limits 4.33 and 7.22 the
                    ' probes sit 0.144 either side of the start.
                    WW = Math.Abs(TXT - Ww1) / 10

                    Dim slope1 As Double = slope - WW / 2
                    Dim slope2 As Double = slope + WW / 2
                    ' Two probes bracket the start, so the centre evaluation inside the loop
                    ' completes three points for the quadratic step.
                    tempF = RightWedgeActiveCFS(iEL, MyST, MyN, myW, slope1, ActiveList1, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode,
                        gxs, gys, False, Ymin, Ymax, UseWedgeOffsetOption, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                    Dim tempF1 As Double = RightWedgeActiveCFS(iEL, MyST, MyN, myW, slope2, ActiveList1, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode,
                        gxs, gys, False, Ymin, Ymax, UseWedgeOffsetOption, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)

                    ' The node force starts as the better probe, and every later evaluation can
                    ' only raise it through Math.Max.
                    tempPA(iEL) = Math.Max(tempF, tempF1)
                    Dim si As Integer = 0
                    ' slopeMin and slopeMax are the window in absolute X; a step leaving it ends
                    ' the search.
                    Dim slopeMin As Double = MyST.SurfaceR(0).X + Ww1
                    Dim slopeMax As Double = MyST.SurfaceR(0).X + TXT
                    ' Fmax is the relative convergence tolerance: two successive improving forces
                    ' within 0.01% stop the search.
                    Dim Fmax As Double = 0.0001
                    Dim tempF2 As Double = 0.0
                    Dim fmx As Double = 0.0
                    Dim Ft As Double = 0.0
                    Dim dFds As Double
                    tempi = 0

' Elem1 is the loop head. Each pass evaluates the force at slope, applies the stop rules and takes
' one step, for at most 100 passes.
Elem1:              Dim di As Double, dF As Double
                    Dim m As Integer = iEL
                    Ft = RightWedgeActiveCFS(m, MyST, MyN, myW, slope, ActiveList1, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode,
                        gxs, gys, False, Ymin, Ymax, UseWedgeOffsetOption, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                    tempPA(iEL) = Math.Max(tempPA(iEL), Ft)
                    ' A gain after the first pass stops the search when it is under Fmax in
                    ' relative terms and otherwise resets the miss counter. The first pass stores
                    ' its force in fmx. A non-improving pass counts a miss, and after ten misses
                    ' the search ends if fmx beats both recent values. Example: 1000 then 1000.05
                    ' gives a change of 5e-5, below 1e-4, so it stops.
                    If Ft > tempF2 Then
                        If si >= 1 Then
                            If Math.Abs((Ft - tempF2) / Ft) < Fmax Then
                                tempPA(iEL) = Math.Max(Ft, tempPA(iEL))
                                GoTo Elem2
                            Else : tempi = 0
                            End If
                        Else : fmx = Ft
                        End If
                        tempF2 = Ft
                    Else
                        tempi = tempi + 1
                        If tempi >= 10 Then
                            If fmx > Ft And fmx > tempF2 Then
                                tempPA(iEL) = Math.Max(fmx, tempPA(iEL))
                                GoTo Elem2
                            End If
                        End If
                    End If

                    ' The three (position, force) pairs go to CalculateQuadraticDerivative. Half
                    ' of its result is added to slope to give the next position, and the step
                    ' length becomes the new probe spacing.
                    dFds = CalculateQuadraticDerivative(slope1, tempF, slope, Ft, slope2, tempF1)

                    dF = slope + dFds / 2
                    WW = Math.Abs(dF - slope)

                    ' A step outside the window stops the search with the best force so far, so
                    ' the centre call never evaluates a position beyond the limits.
                    If dF < slopeMin Or dF > slopeMax Then
                        tempPA(iEL) = Math.Max(tempF2, tempPA(iEL))
                        GoTo Elem2
                    End If

                    tempF2 = Ft
                    m = iEL
                    ' The bracket shifts toward the step. The old centre becomes the trailing
                    ' probe and its force is reused, and only the leading probe, clamped to the
                    ' window, is evaluated. A zero step ends the search.
                    If dF > slope Then
                        slope1 = slope
                        tempF = Ft
                        slope2 = Math.Min(slopeMax, dF + WW / 2)
                        tempF1 = RightWedgeActiveCFS(m, MyST, MyN, myW, slope2, ActiveList1, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode,
                        gxs, gys, False, Ymin, Ymax, UseWedgeOffsetOption, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                    ElseIf dF < slope Then
                        slope2 = slope : tempF1 = Ft
                        slope1 = Math.Max(slopeMin, dF - WW / 2)
                        tempF = RightWedgeActiveCFS(m, MyST, MyN, myW, slope1, ActiveList1, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode,
                        gxs, gys, False, Ymin, Ymax, UseWedgeOffsetOption, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                    Else
                        tempPA(iEL) = Math.Max(tempF2, tempPA(iEL))
                        GoTo Elem2
                    End If
                    slope = dF

                    si = si + 1
                    If si < 100 Then GoTo Elem1
' When limit adjustment is on and TX equals the magnitude of TXT to six decimals, the multipliers
' grow by 0.25 and 0.5 and the element is redone from Reset. Once mL2 reaches 5, the element keeps
' its current force.
Elem2:
                    If MyST.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = True Then
                        If Math.Round(TX, 6) = Math.Abs(Math.Round(TXT, 6)) Then
                            mL1 = mL1 + 0.25 : mL2 = mL2 + 0.5
                            If mL2 >= 5.0 Then GoTo EndL
                            Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (left side) at El. " & myW.RES.EL(iEL) & ", solution with initial limits did not converge Xop1= left limit " _
                            & Math.Round(TX, 4) & " total Fx= " & Fw & vbNewLine

                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                            Calc_Message = "Active search limits changed with mL1= " & Math.Round(mL1, 3) & ", mL2= " & Math.Round(mL2, 3)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                            GoTo Reset
                        End If
                    End If
                    ' The progress box is cleared after each finished element.
                    If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
EndL:           Next
            End If
        End If
        ' The left side mirrors the right, with positions measured leftward from wall x =
        ' myW.RES.x and i taken at the elevation of the last left surface point.
        If DR_Side = -1 Then
            i = Find_iAtEL(myW, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y)
            i = Math.Max(i, 0)
            For iEL = 0 To i
                tempPA(iEL) = 0
            Next
            If i < myW.Nd Then
                ' TX carries the position found for the previous element, starting at the wall, so
                ' myW.RES.x − TX is the previous wedge width.
                TX = myW.RES.x
                For iEL = i + 1 To myW.Nd
                    If UseOptimizationB = False Then
                        mL1 = m1W : mL2 = m2W
                    End If
reset1:
                    tempPA(iEL) = 0 : Fw = 0
                    WW = Math.Min(0.25, 0.02 * (myW.RES.EL(i) - myW.RES.EL(iEL)))
                    ' The left limits use the Rankine width with the left J spring friction,
                    ' measured as distances leftward from the wall.
                    Ww1 = (myW.RES.EL(i) - myW.RES.EL(iEL)) * mL1 * Math.Tan(Math.PI / 4 - myW.SpLJ(iEL).Fr(MyN) / 2)
                    TXT = (myW.RES.EL(i) - myW.RES.EL(iEL)) * mL2 * Math.Tan(Math.PI / 4 - myW.SpLJ(iEL).Fr(MyN) / 2)
                    ' With optimization, below the fifth node the outer distance is at least 1.4
                    ' times the previous wedge width.
                    If iEL > 5 Then If UseOptimizationB = True Then TXT = Math.Max(TXT, (myW.RES.x - TX) * 1.4)
                    tempi = 0
                    If UseOptimizationB = True And iEL > i + 10 Then
                        ' Example: a previous width of 6 and a depth of 20 give Ww1 = max(6 − 0.5,
                        ' 0.05) = 5.5 and TXT = 6 + 2 = 8, so the window runs from x − 8 to x −
                        ' 5.5.
                        Ww1 = Math.Max((myW.RES.x - TX) - 0.025 * (myW.RES.EL(i) - myW.RES.EL(iEL)), 0.0025 * (myW.RES.EL(i) - myW.RES.EL(iEL)))
                        TXT = (myW.RES.x - TX) + 0.1 * (myW.RES.EL(i) - myW.RES.EL(iEL))
                    End If
                    If WW = 0 Then WW = 0.025 * myW.RES.L
                    ' Equal limits at the wall position are pulled apart so the window has width.
                    If TXT = Ww1 And TXT = myW.RES.x Then
                        If TXT = myW.RES.x Then TXT = myW.RES.x - 0.01
                        If Ww1 = myW.RES.x Then TXT = myW.RES.x - 0.05 * myW.RES.L
                    End If
                    TX = myW.RES.x - (TXT + Ww1) / 2

                    If iEL = myW.Nd Then

                        iEL = iEL
                    End If
                    If iEL = 103 And IncludeSurchargeY Then iEL = iEL

                    'newton-rapson method
                    Slope = (myW.RES.x - TXT + myW.RES.x - Ww1) / 2
                    WW = Math.Abs(TXT - Ww1) / 10
                    ' The search starts at the Rankine plane position, that width to the left of
                    ' the wall.
                    Slope = myW.RES.x - (myW.RES.EL(i) - myW.RES.EL(iEL)) * Math.Tan(Math.PI / 4 - myW.SpLJ(iEL).Fr(MyN) / 2)
                    Dim slope1 As Double = Slope - WW / 2, slope2 As Double = Slope + WW / 2
                    Dim fx As Double = LeftWedgeActiveCFS(iEL, MyST, MyN, myW, slope1, ActiveList1, DS, tempUserCode, DR_Side, MyB,
                                MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, gxs, gys, False, Ymin, Ymax, UseWedgeOffsetOption,
                                    MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                    Dim fx1 As Double = LeftWedgeActiveCFS(iEL, MyST, MyN, myW, slope2, ActiveList1, DS, tempUserCode, DR_Side, MyB,
                       MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, gxs, gys, False, Ymin, Ymax,
                       UseWedgeOffsetOption, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                    ' Because positions decrease leftward, slopeMin = x − TXT is the outer limit.
                    ' mySlope tracks the position of the last improving evaluation and becomes TX
                    ' at Elem4.
                    Dim si As Integer = 0,
                        slopeMin As Double = myW.RES.x - TXT, slopeMax As Double = myW.RES.x - Ww1, fm As Double = 0.0001, fx2 As Double = 0.0, fmx As Double = 0.0, mySlope As Double = Slope
                    tempPA(iEL) = Math.Max(fx, fx1)

' Elem3a resets the miss counter once, and Elem3 is the head of the repeated pass.
Elem3a:             tempi = 0
Elem3:              Dim dF As Double, dslp As Double
                    Dim ft As Double = 0.0

                    Dim m As Integer = iEL
                    ft = LeftWedgeActiveCFS(m, MyST, MyN, myW, Slope, ActiveList1, DS, tempUserCode, DR_Side, MyB,
                        MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, gxs, gys, False, Ymin, Ymax,
                        UseWedgeOffsetOption, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                    tempPA(iEL) = Math.Max(ft, tempPA(iEL))

                    ' The stop rules match the right side, with mySlope updated on each gain.
                    ' After ten misses, however, the left search always stops, falling back to the
                    ' larger of fmx and ft when fmx does not beat both.
                    If ft > fx2 Then
                        If si >= 1 Then
                            If Math.Abs((ft - fx2) / ft) < fm Then
                                tempPA(iEL) = Math.Max(ft, tempPA(iEL))
                                mySlope = Slope
                                GoTo Elem4
                            End If
                            tempPA(iEL) = Math.Max(tempPA(iEL), ft)
                            tempi = 0
                        Else
                            fmx = ft
                        End If
                        fx2 = ft
                        mySlope = Slope
                    Else
                        tempi = tempi + 1
                        If tempi >= 10 Then
                            If fmx > ft And fmx >= fx2 Then
                                tempPA(iEL) = Math.Max(fmx, tempPA(iEL))
                                mySlope = Slope
                                GoTo Elem4
                            End If
                            tempPA(iEL) = Math.Max(fmx, ft)
                            GoTo Elem4
                        End If
                    End If


                    ' The quadratic step, window check and bracket shift work as on the right
                    ' side, each pass costing two evaluations.
                    dslp = CalculateQuadraticDerivative(slope1, fx, Slope, ft, slope2, fx1)


                    dF = Slope + dslp / 2
                    WW = Math.Abs(dF - Slope)

                    If dF < slopeMin Or dF > slopeMax Then
                        tempPA(iEL) = Math.Max(fx2, tempPA(iEL))
                        GoTo Elem4
                    End If

                    fx2 = ft
                    If dF > Slope Then
                        slope1 = Slope
                        fx = ft
                        slope2 = Math.Min(slopeMax, dF + WW / 2)
                        fx1 = LeftWedgeActiveCFS(m, MyST, MyN, myW, slope2, ActiveList1, DS, tempUserCode, DR_Side, MyB,
                        MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, gxs, gys, False, Ymin, Ymax,
                        UseWedgeOffsetOption, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                    ElseIf dF < Slope Then
                        slope2 = Slope : fx1 = ft
                        slope1 = Math.Max(slopeMin, dF - WW / 2)
                        fx = LeftWedgeActiveCFS(m, MyST, MyN, myW, slope1, ActiveList1, DS, tempUserCode, DR_Side, MyB,
                        MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, gxs, gys, False, Ymin, Ymax,
                         UseWedgeOffsetOption, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                    Else
                        tempPA(iEL) = Math.Max(fx2, tempPA(iEL))
                        GoTo Elem4
                    End If

                    Slope = dF

                    si = si + 1
                    If si < 100 Then GoTo Elem3
' Elem4 stores the result position in TX, which sets the optimized window of the next element, and
' copies the node force into PA.
Elem4:              TX = mySlope

                    PA(iEL) = tempPA(iEL)
                    If iEL = 6 Then iEL = iEL
                Next

            End If
        End If
        ' Without optimization, on walls with more than 50 nodes from stage 3 on, a message is
        ' written to the progress box and the scratch output.
        If UseOptimizationB = False Then
            If myW.Nd > 50 And MyN >= 3 Then
                Calc_Message = "Reset text to speed up performance" & vbNewLine
                Update_TXTbox(TXT_Up, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
            End If
        End If
        ' A node whose force falls below the node above takes the average of its neighbours.
        ' Example: 10, 8, 14 becomes 10, 12, 14. The last node has no lower neighbour and is not
        ' checked.
        For iEL = 1 To myW.Nd - 1
            If tempPA(iEL) < tempPA(iEL - 1) Then tempPA(iEL) = (tempPA(iEL - 1) + tempPA(iEL + 1)) / 2
        Next

        Drive_Ka(MyN, myW, DR_Side)

        Dim V(0 To myW.Nd) As Double
        Dim fp(0 To myW.Nd) As Double, tpRaw(0 To myW.Nd) As Double, tempAP2(0 To myW.Nd) As Double, tp(0 To myW.Nd) As Double
        ' MyST2 is a two-point level surface on each side. The left side sits at the elevation of
        ' the last left point and the right side at the first right point, and SVE reads stresses
        ' from these level surfaces.
        Dim MyST2 As New Stage

        Dim Kf() As Double = New Double(myW.Nd) {}, Ks() As Double = New Double(myW.Nd) {}, tempAP() As Double = New Double(myW.Nd) {}


        Dim Fh As Double

        Dim fy As Double
        If DR_Side <= 0 Then
            WW = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            ' Ground above the active wall top gives a force Fh from ActiveP_LevelGround, which is
            ' later added to V from the surcharge node down.
            If MyST.WallTopActive < WW Then
                Fh = ActiveP_LevelGround(MyN, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X, WW, MyST.WallTopActive, 0.25, DS, 0, 0, MyWinst, PWR, MyB, MySoils, tempUserCode, UseCustomLineMode,
                            MyST, P3)
            End If

            ReDim MyST2.SurfaceL(0 To 1) : MyST2.SurfaceL(0).X = MyST.SurfaceL(0).X
            MyST2.SurfaceL(0).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            MyST2.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            MyST2.SurfaceL(1).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            ReDim MyST2.SurfaceR(0 To 1) : MyST2.SurfaceR(0).X = MyST.SurfaceR(0).X
            MyST2.SurfaceR(0).Y = MyST.SurfaceR(0).Y
            MyST2.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            MyST2.SurfaceR(1).Y = MyST.SurfaceR(0).Y
            ' Water modes ≤ 1 or 3 use the stored pore pressure WpresL for all pressures. Other
            ' modes compute fp and tpRaw with hydrostatic pressure below PWL, and tempAP2 and tp
            ' with the stored pressure.
            If MyST.Water.Mode <= 1 Or MyST.Water.Mode = 3 Then
                For iEL = 0 To myW.Nd
                    ' Rankine Ka = (1 − sin φ)/(1 + sin φ), and the active pressure is σ·Ka −
                    ' 2c√Ka clipped at zero. Example: φ = 30° gives Ka = 1/3, so σ = 1200 and c =
                    ' 100 give 400 − 115.5 = 284.5.
                    Kf(iEL) = (1 - Math.Sin(myW.SpLI(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpLI(iEL).Fr(MyN)))
                    tempAP(iEL) = SVE(P3.Slabs, MyN, myW.RES.x, myW.RES.EL(iEL), PWL, myW.WpresL(iEL, MyN), MyST2, MyB, MyWinst, True,
                        MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    fp(iEL) = Math.Max(tempAP(iEL) * Kf(iEL) - 2 * myW.SpLI(iEL).c(MyN) * Math.Sqrt(Kf(iEL)), 0)
                    Ks(iEL) = (1 - Math.Sin(myW.SpLJ(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpLJ(iEL).Fr(MyN)))
                    tpRaw(iEL) = Math.Max(tempAP(iEL) * Ks(iEL) - 2 * myW.SpLJ(iEL).c(MyN) * Math.Sqrt(Ks(iEL)), 0)
                    tempAP2(iEL) = fp(iEL)
                    tp(iEL) = tpRaw(iEL)
                Next
            Else
                Dim gamma As Double = DS.Water(0).g * DS.ProjectInfo.ConvG
                Dim temp2 As Double
                For iEL = 0 To myW.Nd
                    Kf(iEL) = (1 - Math.Sin(myW.SpLI(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpLI(iEL).Fr(MyN)))
                    ' The hydrostatic pressure is the head below PWL times the water unit weight,
                    ' and zero above the water level.
                    temp2 = Math.Max(PWL - myW.RES.EL(iEL), 0) * gamma
                    tempAP(iEL) = SVE(P3.Slabs, MyN, myW.RES.x, myW.RES.EL(iEL), PWL, temp2, MyST2, MyB, MyWinst, True,
                        MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    fp(iEL) = Math.Max(tempAP(iEL) * Kf(iEL) - 2 * myW.SpLI(iEL).c(MyN) * Math.Sqrt(Kf(iEL)), 0)
                    Ks(iEL) = (1 - Math.Sin(myW.SpLJ(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpLJ(iEL).Fr(MyN)))
                    tpRaw(iEL) = Math.Max(tempAP(iEL) * Ks(iEL) - 2 * myW.SpLJ(iEL).c(MyN) * Math.Sqrt(Ks(iEL)), 0)
                    Kf(iEL) = (1 - Math.Sin(myW.SpLI(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpLI(iEL).Fr(MyN)))
                    tempAP(iEL) = SVE(P3.Slabs, MyN, myW.RES.x, myW.RES.EL(iEL), PWL, myW.WpresL(iEL, MyN), MyST2, MyB, MyWinst, True,
                        MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    tempAP2(iEL) = Math.Max(tempAP(iEL) * Kf(iEL) - 2 * myW.SpLI(iEL).c(MyN) * Math.Sqrt(Kf(iEL)), 0)
                    Ks(iEL) = (1 - Math.Sin(myW.SpLJ(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpLJ(iEL).Fr(MyN)))
                    tp(iEL) = Math.Max(tempAP(iEL) * Ks(iEL) - 2 * myW.SpLJ(iEL).c(MyN) * Math.Sqrt(Ks(iEL)), 0)
                Next

            End If
            V(0) = 0
            For iEL = 1 To myW.Nd
                V(iEL) = V(iEL - 1) + (myW.RES.EL(iEL - 1) - myW.RES.EL(iEL)) * (tpRaw(iEL - 1) + fp(iEL)) / 2
            Next
            If Fh > 0 Then
                ' The level-ground force above the wall top is added as a constant offset from the
                ' surcharge node down, with the start index clamped to 0.
                For iEL = System.Math.Max(myW.RES.iSUR(MyN), 0) To myW.Nd
                    V(iEL) += Fh
                Next
            End If
        Else
            WW = MyST.SurfaceR(0).Y

            For i1 As Integer = 1 To MyST.SurfaceR.GetUpperBound(0)
                WW = Math.Max(WW, MyST.SurfaceR(i1).Y)
            Next

            If MyST.WallTopActive < MyST.SurfaceR(0).Y Then
                fy = ActiveP_LevelGround(MyN, MyST.SurfaceR(0).X, MyST.SurfaceR(0).Y, MyST.WallTopActive, 0.25, DS, 0, 0, MyWinst, PWR, MyB, MySoils, tempUserCode, UseCustomLineMode,
                            MyST, P3)
            End If

            ReDim MyST2.SurfaceL(0 To 1) : MyST2.SurfaceL(0).X = MyST.SurfaceL(0).X
            MyST2.SurfaceL(0).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            MyST2.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            MyST2.SurfaceL(1).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            ReDim MyST2.SurfaceR(0 To 1) : MyST2.SurfaceR(0).X = MyST.SurfaceR(0).X
            MyST2.SurfaceR(0).Y = MyST.SurfaceR(0).Y
            MyST2.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            MyST2.SurfaceR(1).Y = MyST.SurfaceR(0).Y

            If MyST.Water.Mode <= 1 Or MyST.Water.Mode = 3 Then
                For iEL = 0 To myW.Nd
                    Kf(iEL) = (1 - Math.Sin(myW.SpRI(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpRI(iEL).Fr(MyN)))
                    ' Right-side stresses are read at X + W of the wall instance.
                    tempAP(iEL) = SVE(P3.Slabs, MyN, MyWinst.X + MyWinst.W, myW.RES.EL(iEL), PWR, myW.WpresR(iEL, MyN), MyST2, MyB, MyWinst, True, MyU, MySoils, DS,
                                        True, UseCustomLineMode, tempUserCode, True, P3)
                    fp(iEL) = Math.Max(tempAP(iEL) * Kf(iEL) - 2 * myW.SpRI(iEL).c(MyN) * Math.Sqrt(Kf(iEL)), 0)
                    Ks(iEL) = (1 - Math.Sin(myW.SpRJ(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpRJ(iEL).Fr(MyN)))
                    tpRaw(iEL) = Math.Max(tempAP(iEL) * Ks(iEL) - 2 * myW.SpRJ(iEL).c(MyN) * Math.Sqrt(Ks(iEL)), 0)
                    tempAP2(iEL) = fp(iEL)
                    tp(iEL) = tpRaw(iEL)
                Next
            Else
                Dim gamma As Double = DS.Water(0).g * DS.ProjectInfo.ConvG
                Dim temp2 As Double
                For iEL = 0 To myW.Nd
                    Kf(iEL) = (1 - Math.Sin(myW.SpRI(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpRI(iEL).Fr(MyN)))
                    temp2 = Math.Max(PWR - myW.RES.EL(iEL), 0) * gamma
                    tempAP(iEL) = SVE(P3.Slabs, MyN, MyWinst.X + MyWinst.W, myW.RES.EL(iEL), PWR, temp2, MyST2, MyB, MyWinst, True,
                        MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    fp(iEL) = Math.Max(tempAP(iEL) * Kf(iEL) - 2 * myW.SpRI(iEL).c(MyN) * Math.Sqrt(Kf(iEL)), 0)
                    Ks(iEL) = (1 - Math.Sin(myW.SpRJ(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpRJ(iEL).Fr(MyN)))
                    tpRaw(iEL) = Math.Max(tempAP(iEL) * Ks(iEL) - 2 * myW.SpRJ(iEL).c(MyN) * Math.Sqrt(Ks(iEL)), 0)
                    Kf(iEL) = (1 - Math.Sin(myW.SpRI(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpRI(iEL).Fr(MyN)))
                    tempAP(iEL) = SVE(P3.Slabs, MyN, MyWinst.X + MyWinst.W, myW.RES.EL(iEL), PWR, myW.WpresR(iEL, MyN), MyST2, MyB, MyWinst, True,
                        MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    tempAP2(iEL) = Math.Max(tempAP(iEL) * Kf(iEL) - 2 * myW.SpRI(iEL).c(MyN) * Math.Sqrt(Kf(iEL)), 0)
                    Ks(iEL) = (1 - Math.Sin(myW.SpRJ(iEL).Fr(MyN))) / (1 + Math.Sin(myW.SpRJ(iEL).Fr(MyN)))
                    tp(iEL) = Math.Max(tempAP(iEL) * Ks(iEL) - 2 * myW.SpRJ(iEL).c(MyN) * Math.Sqrt(Ks(iEL)), 0)

                Next

            End If
            V(0) = 0

            For iEL = 1 To myW.Nd

                V(iEL) = V(iEL - 1) + (myW.RES.EL(iEL - 1) - myW.RES.EL(iEL)) * (tpRaw(iEL - 1) + fp(iEL)) / 2
            Next
            If fy > 0 Then
                For iEL = System.Math.Max(myW.RES.iSUR(MyN), 0) To myW.Nd
                    V(iEL) += fy
                Next
            End If
        End If

        Dim EVio As New List(Of Integer)
        Dim FVio As New List(Of Double)

        For iEL = 1 To myW.Nd

            If tempAP2(iEL) = 0 And tp(iEL - 1) = 0 And tempPA(iEL) > 0 Then
                Dim TempT As Double = Math.Max(tempPA(iEL) - tempPA(iEL - 1), 0)
                Dim LD As Double = myW.RES.EL(iEL - 1) - myW.RES.EL(iEL)
                tempAP2(iEL) = Math.Max(TempT * 2 / LD - tp(iEL - 1), 0)
                If DR_Side <= 0 Then
                    If myW.SpLI(iEL).SoilIndex(MyN) = myW.SpLJ(iEL).SoilIndex(MyN) Then tp(iEL) = tempAP2(iEL) Else _
                    tp(iEL) = Math.Max(Ks(iEL) * ((tempAP2(iEL) + 2 * myW.SpLI(iEL).c(MyN) * Math.Sqrt(Kf(iEL))) / Kf(iEL)) - 2 * myW.SpLJ(iEL).c(MyN) * Math.Sqrt(Ks(iEL)), 0)
                Else
                    If myW.SpRI(iEL).SoilIndex(MyN) = myW.SpRJ(iEL).SoilIndex(MyN) Then tp(iEL) = tempAP2(iEL) Else _
                    tp(iEL) = Math.Max(Ks(iEL) * ((tempAP2(iEL) + 2 * myW.SpRI(iEL).c(MyN) * Math.Sqrt(Kf(iEL))) / Kf(iEL)) - 2 * myW.SpRJ(iEL).c(MyN) * Math.Sqrt(Ks(iEL)), 0)
                End If
                FVio.Add(TempT) : EVio.Add(iEL)
            End If

        Next

        ' At these nodes V is set to the wedge force, so the pressure rating there is 1.
        If FVio.Count > 0 Then
            For i = 0 To EVio.Count - 1
                Dim j As Integer = EVio(i)
                V(j) = tempPA(j)
            Next
        End If

        'Adjust Active Wedge Pressures according to Formula

        Select Case MyST.WedgeSettings.UseActivePressureSmoothing


            ' The only case is Case Else, so every setting reaches this block and the inner Select
            ' chooses the method.
            Case Else

                Dim SmoothFactor As Double = 3
                Select Case MyST.WedgeSettings.UseActivePressureSmoothing
                    Case False
                        'No smoothing is being used in this case

                        If MyST.WedgeSettings.UsePressureRatingMethod = True Then ' Wall Area Pressure Rating Method
                            If DR_Side = -1 Then
                                For iEL = 0 To myW.Nd
                                    If V(iEL) > 0 Then
                                        Dim pRating As Double = 0
                                        pRating = tempPA(iEL) / V(iEL)
                                        myW.SpLI(iEL).Sa(MyN) = tempAP2(iEL) * pRating
                                        myW.SpLJ(iEL).Sa(MyN) = tp(iEL) * pRating
                                    Else
                                        myW.SpLI(iEL).Sa(MyN) = 0
                                        myW.SpLJ(iEL).Sa(MyN) = 0
                                    End If

                                Next

                            Else

                                For iEL = 0 To myW.Nd

                                    If V(iEL) > 0 Then
                                        Dim pRating As Double = 0
                                        pRating = tempPA(iEL) / V(iEL)
                                        myW.SpRI(iEL).Sa(MyN) = tempAP2(iEL) * pRating
                                        myW.SpRJ(iEL).Sa(MyN) = tp(iEL) * pRating
                                    End If

                                Next


                            End If

                        Else

                            ' Otherwise the pressures are adjusted from force increments by
                            ' ActiveWedgePressureDeltaForceAdjust using every pressure and
                            ' coefficient array.
                            ActiveWedgePressureDeltaForceAdjust(MyN, myW, DR_Side, tempAP2, tp, Kf, Ks, tempAP, tempPA)
                        End If
                    ' Smoothing runs in three steps: an optional ramp above the first loaded node,
                    ' increment inversion below it, then smoothing per soil layer.
                    Case Else
                        Dim ElL As Integer

                        If DR_Side = -1 Then   'Left Side

                            ' access left side elevation
                            Dim Esurface As Double = MyST.GetSurfaceELleft
                            ' ELStart is the surface node and iFWL the first node with positive
                            ' force; the ramp applies only when iFWL is more than three nodes
                            ' below the surface.
                            Dim ELStart As Integer = Find_iAtEL(myW.RES.EL, Esurface)
                            Dim iFWL As Integer = Mod_Math.ArrayFind1stPositiveIndex(tempPA)

                            'Find the i of the first non-zero active force applied to the wall
                            Dim b0 As Integer = 1
                            Dim rTempEL As Double = 0
                            If iFWL > ELStart + 3 Then


                                '2) Calculate and apply ramped active pressure spring force to any element from first positive element
                                'out to PASmoothingf0 * I depth, which also has a positive V value.
                                Dim Ptop As Integer = CInt((0.5 * (iFWL + ELStart)))
                                ' This is the pressure a triangle over one element needs to carry
                                ' the first force. If it exceeds 3 × SvL there, the force is
                                ' spread as a linear ramp from zero at Ptop, midway between
                                ' surface and iFWL. Example: 200 over 0.5 gives 800, above 3 × 250
                                ' = 750, so the ramp is used.
                                rTempEL = 2 * tempPA(iFWL) / (myW.RES.EL(iFWL - 1) - myW.RES.EL(iFWL))
                                If rTempEL > myW.SvL(iFWL, MyN) * SmoothFactor Then
                                    rTempEL = tempPA(iFWL) / (myW.RES.EL(Ptop) - myW.RES.EL(iFWL - 1))
                                    For ElL = Ptop To iFWL
                                        myW.SpLI(ElL).Sa(MyN) = rTempEL * (myW.RES.EL(Ptop) - myW.RES.EL(ElL)) / (myW.RES.EL(Ptop) - myW.RES.EL(iFWL))
                                        AdjustJsoilSpringActivePressureFromI(myW.SpLI(ElL), MyN, myW.SpLJ(ElL), Kf(ElL), Ks(ElL))
                                    Next
                                End If

                                b0 = iFWL + 1

                            End If

                            'Now put smoothing on rest of wall

                            For ElL = b0 To myW.Nd
                                rTempEL = 2 * (tempPA(ElL) - tempPA(ElL - 1)) / (myW.RES.EL(ElL - 1) - myW.RES.EL(ElL)) - myW.SpLJ(ElL - 1).Sa(MyN)
                                If rTempEL > 0 Then
                                    myW.SpLI(ElL).Sa(MyN) = rTempEL
                                    AdjustJsoilSpringActivePressureFromI(myW.SpLI(ElL), MyN, myW.SpLJ(ElL), Kf(ElL), Ks(ElL))
                                End If
                            Next

                            Dim p0a As Integer = ELStart

                            Dim p5a As Integer = myW.Nd
                            For ElL = ELStart To myW.Nd
                                If myW.SpLI(ElL).SoilIndex(MyN) <> myW.SpLJ(p0a).SoilIndex(MyN) Or ElL = p5a Then
                                    myW.Smooth_SPLI_l(MyN, p0a, ElL, True, 10)
                                    p0a = ElL
                                End If
                            Next

                        Else

                            Dim Esurface As Double = MyST.GetSurfaceELright
                            Dim ELStart As Integer = Find_iAtEL(myW.RES.EL, Esurface)
                            Dim iFWL As Integer = Mod_Math.ArrayFind1stPositiveIndex(tempPA)

                            'Find the i of the first non-zero active force applied to the wall
                            Dim b0 As Integer = 1
                            Dim rTempEL As Double = 0
                            If iFWL > ELStart + 3 Then


                                '2) Calculate and apply ramped active pressure spring force to any element from first positive element
                                'out to PASmoothingf0 * I depth, which also has a positive V value.
                                Dim Ptop As Integer = ELStart
                                rTempEL = 2 * tempPA(iFWL) / (myW.RES.EL(iFWL - 1) - myW.RES.EL(iFWL))
                                If rTempEL > myW.SvR(iFWL, MyN) * SmoothFactor Then
                                    rTempEL = tempPA(iFWL) / (myW.RES.EL(Ptop) - myW.RES.EL(iFWL - 1))
                                    For ElL = Ptop To iFWL
                                        myW.SpRI(ElL).Sa(MyN) = rTempEL * (myW.RES.EL(Ptop) - myW.RES.EL(ElL)) / (myW.RES.EL(Ptop) - myW.RES.EL(iFWL))
                                        AdjustJsoilSpringActivePressureFromI(myW.SpRI(ElL), MyN, myW.SpRJ(ElL), Kf(ElL), Ks(ElL))
                                    Next
                                End If

                                b0 = iFWL + 1

                            End If

                            'Now put smoothing on rest of wall

                            For ElL = b0 To myW.Nd
                                rTempEL = 2 * (tempPA(ElL) - tempPA(ElL - 1)) / (myW.RES.EL(ElL - 1) - myW.RES.EL(ElL)) - myW.SpRJ(ElL - 1).Sa(MyN)
                                If rTempEL > 0 Then
                                    myW.SpRI(ElL).Sa(MyN) = rTempEL
                                    AdjustJsoilSpringActivePressureFromI(myW.SpRI(ElL), MyN, myW.SpRJ(ElL), Kf(ElL), Ks(ElL))
                                End If
                            Next

                            Dim p0a As Integer = ELStart

                            Dim p5a As Integer = myW.Nd
                            For ElL = ELStart To myW.Nd
                                If myW.SpRI(ElL).SoilIndex(MyN) <> myW.SpRJ(p0a).SoilIndex(MyN) Or ElL = p5a Then
                                    myW.Smooth_SPRI_R(MyN, p0a, ElL, True, 10)
                                    p0a = ElL
                                End If
                            Next
                        End If


                End Select

                If UseOptimizationB = True Then
                    ' With optimization, a bottom force below 70% of the bottom V rejects the run.
                    ' Example: 600 against 1000 is under 700, so a message is shown (unless
                    ' suppressed), optimization is cleared and the calculation restarts.
                    If tempPA(tempPA.GetUpperBound(0)) < 0.7 * V(V.GetUpperBound(0)) Then
                        Dim Stmsg As String = lstr(5278) & vbCrLf & lstr(5277)
                        If Not DeepCalculatorSimple.IgnoreCalcMessages Then MsgBox(Stmsg, , lstr(5276))
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Stmsg)
                        UseOptimizationB = False : GoTo Restart
                    End If
                End If

                ' Every path through the Select ends the routine here.
                Exit Sub

        End Select

    End Sub


End Module
