' Computes, for load case MyN, the active thrust on a wall from a trial-wedge search on the right
' side (DR_Side 1) or the left side (DR_Side -1). It then turns the part of that thrust that
' depends on the two trailing wedge flags into pressures added to QpresI and QpresJ. For each node
' below the surface elevation, a bracket of wedge positions is built from the depth and the
' Rankine factor tan(45° − φ/2). A Newton-style loop driven by CalculateQuadraticDerivative then
' moves the trial position toward the largest thrust returned by RightWedgeActiveCFS or
' LeftWedgeActiveCFS. The critical position found at one depth seeds the bracket at the next, so
' nodes are processed from the top down. The thrust at that position is evaluated again with the
' flags inverted, and the difference between the two runs, differentiated over depth and then
' smoothed, gives the pressure profile.
Imports DevExpress.XtraCharts
Imports DevExpress.XtraPrinting.Native
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_Walls
Imports GeometryLib
Imports Newtonsoft
Imports correlationControl
Partial Module MOD_DeepCalculator

    Public Sub Calculate_ActiveP_Slope_Wall_WithActiveCFS_NewtonRapson_AndSurcharge(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef myW As WallResults, ByRef GWT As GroundWaterStageData, ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyB As Boring, ByVal PlaceInArray As Boolean, ByRef PA() As Double, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                                                                            ByRef DS As DesignSection, ByRef UseOptimizationB As Boolean, ByRef TXT_Up As TextBox, ByRef UseCustomLineMode As Boolean, ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef UserSoilCase1 As Integer, ByVal InitialSurfaceWithSurcharges As Boolean, ByRef nWindex As Integer)


        Dim N As Integer = myW.Nd
        Dim i As Integer
        Dim k As Double
        Dim Ktol As Double
        Dim iMax As Integer
        ' Indexed 0 to Nd, one entry per wall node. h holds the maximum thrust found at each node,
        ' and Cs holds the thrust at the same critical position with the surcharge flags inverted.
        Dim h() As Double = New Double(N) {}
        Dim Cs() As Double = New Double(N) {}
        Dim XmaxA As Double
        Dim XminA As Double
        Dim LastDirection As Double


        Dim LeftWaterElev2 As Double
        Dim RightWaterElev2 As Double
        Dim Wminim As Double = 0.75
        Dim Wmaxim As Double = 1.25
        ' The wedge width limits come from the stage settings. A zero minimum falls back to 0.75,
        ' and the maximum is raised to at least the minimum, so the bracket is never inverted.
        Wminim = MyST.WedgeSettings.Wedge_ACTmin
        Wmaxim = MyST.WedgeSettings.Wedge_ACTmax
        If Wminim = 0 Then Wminim = 0.75
        Wmaxim = Math.Max(Wmaxim, Wminim)
        Dim WminimIN As Double
        Dim WmaxIn As Double
        Dim temp1 As Integer
        Dim temp2 As Double = 0
        Dim Slope1 As Boolean
        Dim StepNegated As Boolean
        Dim Slide As SlopeSearch
        Dim TempZig As Double()
        Dim TempZag As Double()
        Dim CF As CriticalFailureSearch


        Dim dact As Double
        Dim PrimeXmin As Double
        Dim PrimeXmax As Double
        Dim TempXval As Double
        Dim TempPRimeDY As Double
        Dim temp As Double


        Dim temp5 As Integer
        Dim temp6 As Double
        Dim iTemp As Integer



        Dim Cact As Double
        Dim LastGoodValue As Double
        Dim ELevGoodValue As Double

        Dim XMinR As Double
        Dim XMaxR As Double

        Dim TempPx As Double
        Dim Gslope As Double
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        ACTIVE PRESSURES DUE TO SOIL BASED ON A SLICE INTERGRATION METHOD")

        MyST.GetLeftRightWaterElev(LeftWaterElev2, RightWaterElev2, myW.RES.x)
        Slope1 = False


        ' Copies of the limits, kept so each depth can restore the stage values when optimization
        ' is off.
        WminimIN = Wminim
        WmaxIn = Wmaxim
        Slide = New SlopeSearch


        ' Both branches clear the same four automatic limits, so DR_Side makes no difference to
        ' them.
        If DR_Side <= 0 Then
            Slide.AUTO_XLmin = 0

            Slide.AUTO_XLmax = 0
            Slide.AUTO_XRmax = 0
            Slide.AUTO_XRmin = 0

        Else

            Slide.AUTO_XLmax = 0
            Slide.AUTO_XLmin = 0
            Slide.AUTO_XRmin = 0
            Slide.AUTO_XRmax = 0
        End If

        ' The ground surface arrays and the out-of-plane limits set up here are passed to every
        ' wedge evaluation below.
        Call SlidingSurface.SetGroundSurfaceArray(MyN, DS, TempZig, TempZag, True)
        CF = New CriticalFailureSearch
        CF.SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, Slide, P3)
        Dim YLIMmin As Double = CF.YlimMIN
        Dim YLimMax As Double = CF.YlimMax


        Slide.AUTO_Use = True

        Slide.Type = 1
        If DR_Side = 1 Then
            ' iMax is the wall node at the elevation of the first right surface point, floored at
            ' 0. Nodes at or above it carry no active thrust.
            iMax = Find_iAtEL(myW, MyST.SurfaceR(0).y)
            iMax = Math.Max(iMax, 0)

            For i = 0 To iMax
                h(i) = 0
            Next

            If iMax < myW.Nd Then
                temp2 = MyST.SurfaceR(0).X
                For i = iMax + 1 To myW.Nd
                    If UseOptimizationB = False Then
                        Wminim = WminimIN
                        Wmaxim = WmaxIn
                    End If

                    temp1 = 0
                    h(i) = 0
                    ' This starting step is used only by the zero-depth check below. Otherwise k
                    ' is recomputed from the bracket.
                    k = Math.Min(0.25, 0.02 * (myW.RES.EL(iMax) - myW.RES.EL(i)))


                    ' Bracket offsets from the surface point are depth × width factor × tan(45° −
                    ' φ/2), with Fr read in radians. Example: depth 10, factors 0.75 and 1.25, and
                    ' φ of 30° (tan 30° ≈ 0.577) give offsets of 4.33 and 7.22.
                    LastGoodValue = (myW.RES.EL(iMax) - myW.RES.EL(i)) * Wminim * Math.Tan(Math.PI * 0.25 - myW.SpRJ(i).Fr(MyN) / 2)
                    ELevGoodValue = (myW.RES.EL(iMax) - myW.RES.EL(i)) * Wmaxim * Math.Tan(Math.PI * 0.25 - myW.SpRJ(i).Fr(MyN) / 2)


                    ' Below node 5, the upper offset is at least 1.4 times the offset of temp2,
                    ' the critical position kept from the previous depth, from the surface point.
                    ' temp2 starts at the surface point, an offset of 0.
                    If i > 5 Then

                        ELevGoodValue = Math.Max(ELevGoodValue, (temp2 - MyST.SurfaceR(0).X) * 1.4)
                    End If


                    ' With optimization on, from ten nodes below iMax onward, the bracket is
                    ' rebuilt around the offset t of temp2 from the surface point. The lower limit
                    ' is max(t - 0.025·depth, 0.025·depth) and the upper is t + 0.1·depth.
                    ' Example: t 6 and depth 20 give 5.5 to 8.
                    If UseOptimizationB And i > (iMax + 10) Then 'check boundaries Kmin and Kmax
                        LastGoodValue = Math.Max(((temp2 - MyST.SurfaceR(0).X) - 0.025 * (myW.RES.EL(iMax) - myW.RES.EL(i))), 0.025 * (myW.RES.EL(iMax) - myW.RES.EL(i)))
                        ELevGoodValue = (temp2 - MyST.SurfaceR(0).X) + 0.1 * (myW.RES.EL(iMax) - myW.RES.EL(i))
                    End If


                    ' k is zero only at zero depth. In that case the bracket limits can coincide,
                    ' and in the cases tested the upper limit is pushed out so the bracket is not
                    ' empty.
                    If k = 0 Then
                        k = 0.025 * MyWinst.L
                        If ELevGoodValue = LastGoodValue Then
                            If ELevGoodValue = myW.RES.x Then ELevGoodValue = MyST.SurfaceR(0).X + 0.01
                            If LastGoodValue = myW.RES.x Then ELevGoodValue = MyST.SurfaceR(0).X + 0.05 * MyWinst.L
                        End If
                    End If

                    temp1 = 0
                    dact = (MyST.SurfaceR(0).X + ELevGoodValue + MyST.SurfaceR(0).X + LastGoodValue) / 2
                    ' The first trial is the Rankine wedge width measured from the surface point.
                    ' Continuing the example, that is surface X + 5.77.
                    dact = MyST.SurfaceR(0).X + (myW.RES.EL(iMax) - myW.RES.EL(i)) * Math.Tan(Math.PI * 0.25 - myW.SpRJ(i).Fr(MyN) / 2)


                    ' The two probes sit one tenth of the bracket width apart, centred on the
                    ' first trial. In the example, k ≈ 0.289, so the probes are at dact ± 0.144.
                    k = Math.Abs(ELevGoodValue - LastGoodValue) / 10
                    PrimeXmin = dact - k / 2

                    PrimeXmax = dact + k / 2


                    XminA = RightWedgeActiveCFS(i, MyST, MyN, myW, PrimeXmin, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)
                    XmaxA = RightWedgeActiveCFS(i, MyST, MyN, myW, PrimeXmax, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)


                    ' Seeds the running maximum with the better of the two probes, so a result
                    ' exists even if the loop exits at once.
                    h(i) = Math.Max(XminA, XmaxA)

                    temp5 = 0
                    ' Hard limits for the search, as absolute x positions. A step that leaves this
                    ' range ends the search for this node.
                    XMinR = MyST.SurfaceR(0).X + LastGoodValue
                    XMaxR = MyST.SurfaceR(0).X + ELevGoodValue
                    Ktol = 0.0001
                    LastDirection = 0
                    temp6 = 0
                    TempPRimeDY = dact
                    temp1 = 0
                    ' At most 100 steps per node. Each step evaluates the thrust at dact and fits
                    ' a parabola through three points to choose the next trial.
                    Do While temp5 < 100
                        TempPx = RightWedgeActiveCFS(i, MyST, MyN, myW, dact, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)

                        h(i) = Math.Max(h(i), TempPx)


                        ' A rise over the previous value below a relative tolerance of 0.0001
                        ' counts as converged, and dact is kept as the critical position. The very
                        ' first value is stored in temp6 for the stall test.
                        If TempPx > LastDirection Then
                            If temp5 >= 1 Then
                                If Math.Abs(((TempPx - LastDirection) / TempPx)) < Ktol Then
                                    h(i) = TempPx
                                    TempPRimeDY = dact
                                    Exit Do
                                Else
                                    temp1 = 0
                                End If
                            Else
                                temp6 = TempPx
                            End If
                            LastDirection = TempPx
                            TempPRimeDY = dact
                        Else
                            ' temp1 counts evaluations since the last improvement. After 10 of
                            ' them, if the first value still beats both the current and the
                            ' previous values, that first value is taken.
                            temp1 = temp1 + 1
                            If temp1 >= 10 Then
                                If temp6 > TempPx And temp6 > LastDirection Then
                                    h(i) = temp6
                                    TempPRimeDY = dact
                                    Exit Do
                                End If
                            End If

                        End If


                        ' The three points passed are the lower probe, the current trial, and the
                        ' upper probe, each paired with its thrust. The next trial moves by half
                        ' the returned value.
                        Cact = CalculateQuadraticDerivative(PrimeXmin, XminA, dact, TempPx, PrimeXmax, XmaxA)


                        Dim FX As Double = dact + Cact / 2
                        k = Math.Abs(FX - dact)

                        ' If the proposed position leaves the bracket, the search stops and keeps
                        ' the previous thrust.
                        If FX < XMinR Or FX > XMaxR Then
                            h(i) = LastDirection
                            Exit Do
                        Else

                            LastDirection = TempPx
                            ' The bracket is rebuilt around the move. The current trial becomes
                            ' the end the search moves away from, and the far end is placed half a
                            ' step past FX, clamped to the hard limit and re-evaluated. Only one
                            ' new wedge evaluation is needed per side.
                            If FX > dact Then
                                PrimeXmin = dact
                                XminA = TempPx
                                PrimeXmax = Math.Min(XMaxR, FX + k / 2)
                                TempXval = RightWedgeActiveCFS(i, MyST, MyN, myW, PrimeXmax, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)
                                XmaxA = TempXval
                            ElseIf FX < dact Then
                                PrimeXmax = dact
                                XmaxA = TempPx

                                PrimeXmin = Math.Max(XMinR, FX - k / 2)
                                TempXval = RightWedgeActiveCFS(i, MyST, MyN, myW, PrimeXmin, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)
                                XminA = TempXval
                            Else
                                h(i) = LastDirection
                                Exit Do
                            End If
                        End If
                        dact = FX
                        temp5 = temp5 + 1
                    Loop


                    ' The critical position is carried to the next, deeper node, where it drives
                    ' the 1.4 factor and the optimized bracket.
                    temp2 = TempPRimeDY
                    PA(i) = h(i)

                    ' Re-evaluates the thrust at the same critical position with both trailing
                    ' flags inverted, so h and Cs differ only in those flags.
                    StepNegated = Not InitialSurfaceWithSurcharges

                    Cs(i) = RightWedgeActiveCFS(i, MyST, MyN, myW, temp2, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, StepNegated, StepNegated)

                    If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                Next

            End If
        End If

        If DR_Side = -1 Then
            ' On the left, iMax comes from the last point of the left surface. All offsets are
            ' measured leftward from the wall x, and temp2 starts at the wall itself.
            iMax = Find_iAtEL(myW, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).y)
            iMax = Math.Max(iMax, 0)

            For i = 0 To iMax
                h(i) = 0
            Next

            If iMax < myW.Nd() Then
                temp2 = myW.RES.x
                For i = iMax + 1 To myW.Nd()
                    If UseOptimizationB = False Then
                        Wminim = WminimIN
                        Wmaxim = WmaxIn
                    End If
                    h(i) = 0
                    k = Math.Min(0.25, 0.02 * (myW.RES.EL(iMax) - myW.RES.EL(i)))

                    LastGoodValue = (myW.RES.EL(iMax) - myW.RES.EL(i)) * Wminim * Math.Tan(Math.PI * 0.25 - myW.SpLJ(i).Fr(MyN) / 2)
                    ELevGoodValue = (myW.RES.EL(iMax) - myW.RES.EL(i)) * Wmaxim * Math.Tan(Math.PI * 0.25 - myW.SpLJ(i).Fr(MyN) / 2)



                    ' Unlike the right side, the 1.4 factor here applies only with optimization
                    ' on. The optimized lower limit also floors at 0.0025·depth rather than
                    ' 0.025·depth.
                    If i > 5 Then
                        If UseOptimizationB = True Then
                            ELevGoodValue = Math.Max(ELevGoodValue, (myW.RES.x - temp2) * 1.4)
                        End If
                    End If
                    temp1 = 0
                    If UseOptimizationB And i > (iMax + 10) Then
                        LastGoodValue = Math.Max(((myW.RES.x - temp2) - 0.025 * (myW.RES.EL(iMax) - myW.RES.EL(i))), 0.0025 * (myW.RES.EL(iMax) - myW.RES.EL(i)))
                        ELevGoodValue = (myW.RES.x - temp2) + 0.1 * (myW.RES.EL(iMax) - myW.RES.EL(i))
                    End If


                    If k = 0 Then
                        k = 0.025 * myW.RES.L
                    End If

                    If ELevGoodValue = LastGoodValue And ELevGoodValue = myW.RES.x Then
                        If ELevGoodValue = myW.RES.x Then ELevGoodValue = myW.RES.x - 0.01
                        If LastGoodValue = myW.RES.x Then ELevGoodValue = myW.RES.x - 0.05 * myW.RES.L
                    End If
                    temp2 = myW.RES.x - (ELevGoodValue + LastGoodValue) / 2
                    temp = (myW.RES.x - ELevGoodValue + myW.RES.x - LastGoodValue) / 2
                    k = Math.Abs(ELevGoodValue - LastGoodValue) / 10
                    ' The first trial is the wall x minus the Rankine width, mirroring the right
                    ' side.
                    temp = myW.RES.x - (myW.RES.EL(iMax) - myW.RES.EL(i)) * Math.Tan(Math.PI * 0.25 - myW.SpLJ(i).Fr(MyN) / 2)
                    PrimeXmin = temp - k / 2
                    PrimeXmax = temp + k / 2


                    XminA = LeftWedgeActiveCFS(i, MyST, MyN, myW, PrimeXmin, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)

                    XmaxA = LeftWedgeActiveCFS(i, MyST, MyN, myW, PrimeXmax, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)


                    temp5 = 0
                    ' Because offsets run leftward, the larger offset gives the smaller x bound.
                    XMinR = myW.RES.x - ELevGoodValue
                    XMaxR = myW.RES.x - LastGoodValue
                    Ktol = 0.0001
                    LastDirection = 0
                    temp6 = 0

                    TempPRimeDY = temp
                    temp1 = 0
                    h(i) = Math.Max(XminA, XmaxA)
                    Do While temp5 < 100
                        iTemp = i
                        TempPx = LeftWedgeActiveCFS(iTemp, MyST, MyN, myW, temp, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)
                        ' Here h(i) is raised only on improvements after the first step. Once 10
                        ' evaluations pass without improvement, the loop always ends: it takes the
                        ' first value if that value dominates, and otherwise the larger of the
                        ' first and current values.
                        If TempPx > LastDirection Then
                            If temp5 >= 1 Then
                                If Math.Abs(((TempPx - LastDirection) / TempPx)) < Ktol Then
                                    h(i) = TempPx
                                    TempPRimeDY = temp
                                    Exit Do
                                End If
                                h(i) = Math.Max(h(i), TempPx)
                                temp1 = 0
                            Else
                                temp6 = TempPx
                            End If
                            LastDirection = TempPx

                            TempPRimeDY = temp
                        Else
                            temp1 = temp1 + 1

                            If temp1 >= 10 Then
                                If temp6 > TempPx And temp6 >= LastDirection Then
                                    h(i) = temp6
                                    TempPRimeDY = temp
                                    Exit Do
                                Else
                                    h(i) = Math.Max(temp6, TempPx)
                                    Exit Do
                                End If
                            End If
                        End If

                        ' This is the same parabolic step and bracket rebuild as on the right
                        ' side, mirrored on the trial position temp.
                        Cact = CalculateQuadraticDerivative(PrimeXmin, XminA, temp, TempPx, PrimeXmax, XmaxA)


                        Dim FX As Double = temp + Cact / 2
                        k = Math.Abs(FX - temp)

                        If FX < XMinR Or FX > XMaxR Then
                            h(i) = LastDirection
                            Exit Do
                        Else

                            LastDirection = TempPx
                            If FX > temp Then
                                PrimeXmin = temp
                                XminA = TempPx
                                PrimeXmax = Math.Min(XMaxR, FX + k / 2)
                                TempXval = LeftWedgeActiveCFS(iTemp, MyST, MyN, myW, PrimeXmax, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)
                                XmaxA = TempXval
                            ElseIf FX < temp Then
                                PrimeXmax = temp
                                XmaxA = TempPx

                                PrimeXmin = Math.Max(XMinR, FX - k / 2)
                                TempXval = LeftWedgeActiveCFS(iTemp, MyST, MyN, myW, PrimeXmin, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, InitialSurfaceWithSurcharges, InitialSurfaceWithSurcharges)
                                XminA = TempXval

                            Else
                                h(i) = LastDirection
                                Exit Do
                            End If
                        End If
                        temp = FX
                        temp5 = temp5 + 1
                    Loop

                    ' Carries the left critical position to the next node, then stores the result
                    ' and re-evaluates the thrust with the flags inverted, as on the right side.
                    temp2 = TempPRimeDY
                    PA(i) = h(i)


                    StepNegated = Not InitialSurfaceWithSurcharges

                    Cs(i) = LeftWedgeActiveCFS(i, MyST, MyN, myW, temp2, CF, DS, tempUserCode, DR_Side, MyB, MySoils, nWindex, TXT_Up, UserSoilCase1, UseCustomLineMode, TempZig, TempZag, False, YLIMmin, YLimMax, Slope1, MyScratch, False, P3, StepNegated, StepNegated)

                Next
            End If

        End If

        ' Long walls with load case 3 or higher, run without optimization, get a note written to
        ' the text box and to the scratch log.
        If UseOptimizationB = False Then
            If (myW.Nd > 50) And (MyN >= 3) Then
                Calc_Message = "Reset text to speed up performance" + vbNewLine
                Update_TXTbox(TXT_Up, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " + Calc_Message)
            End If
        End If

        Dim Gi As Double = 0
        Dim Gj As Double = 0
        Dim NV As Integer = myW.Nd
        Dim ZigI() As Double = New Double(NV) {}
        Dim ZagI() As Double = New Double(NV) {}




        ' In both branches, G is the thrust with the two trailing flags True minus the thrust with
        ' them False, because Cs always uses the inverted flags. Only nodes where that difference
        ' is positive contribute.
        If InitialSurfaceWithSurcharges = False Then
            For i = 1 To NV
                Gj = Cs(i - 1) - h(i - 1)
                Gi = Cs(i) - h(i)
                If Gi > 0 Then
                    ' Dividing the change in G by the node spacing gives a force per unit depth,
                    ' rounded to RoundF + 2 decimals. Example: G going from 2 to 5 across 0.5 of
                    ' elevation gives 6.
                    Gslope = Math.Round(((Gi - Gj) / (myW.RES.EL(i - 1) - myW.RES.EL(i))), DS.ProjectInfo.RoundF + 2)
                    ' Each segment's value is stored in ZigI at its upper node and in ZagI at its
                    ' lower node, giving two estimates per interior node.
                    ZigI(i - 1) = Gslope
                    ZagI(i) = Gslope
                End If
            Next
        Else
            For i = 1 To NV
                Gj = h(i - 1) - Cs(i - 1)
                Gi = h(i) - Cs(i)
                If Gi > 0 Then
                    Gslope = Math.Round(((Gi - Gj) / (myW.RES.EL(i - 1) - myW.RES.EL(i))), DS.ProjectInfo.RoundF + 2)
                    ZigI(i - 1) = Gslope
                    ZagI(i) = Gslope
                End If
            Next


        End If

        ' Where the two estimates at a node differ, both are replaced by their mean. Node 0 is
        ' skipped, and at node NV an unset ZigI counts as zero.
        For i = 1 To NV
            If ZigI(i) <> ZagI(i) Then
                ZigI(i) = 0.5 * (ZigI(i) + ZagI(i))
                ZagI(i) = ZigI(i)
            End If
        Next
        ' PRJ lists the elevations in reverse order, so PRJ(0) is the bottom node. This ordering
        ' is the one the smoothing routines receive.
        Dim PRJ() As Double = New Double(myW.Nd) {}
        For i = 0 To myW.Nd
            PRJ(i) = myW.RES.EL(NV - i)
        Next


        Dim DEL As Integer

        ' The averaging window size depends on the node count, the unit system, and the total wall
        ' height.
        DEL = GetDivSize(myW.Nd, DS.ProjectInfo.UnitSystem, Math.Abs(PRJ(0) - PRJ(myW.Nd)))

        ' Each profile is averaged over the window and then passed through noise removal with a
        ' parameter of 3, ZigI first and then ZagI.
        Call SmoothFunctionAverage(PRJ, ZigI, DEL)
        Call RemoveNoise(PRJ, ZigI, 3)


        Call SmoothFunctionAverage(PRJ, ZagI, DEL)
        Call RemoveNoise(PRJ, ZagI, 3)



        ' Only positive values are added to the load-case pressures. They are added as-is for the
        ' left side and negated for the right side, so each side's pressure acts in its own
        ' direction.
        If DR_Side <= 0 Then
            For i = 0 To NV
                If ZigI(i) > 0 Then myW.QpresI(i, MyN) += ZigI(i)
                If ZagI(i) > 0 Then myW.QpresJ(i, MyN) += ZagI(i)
            Next
        Else
            For i = 0 To NV
                If ZigI(i) > 0 Then myW.QpresI(i, MyN) += -ZigI(i)
                If ZagI(i) > 0 Then myW.QpresJ(i, MyN) += -ZagI(i)
            Next
        End If
    End Sub

End Module
