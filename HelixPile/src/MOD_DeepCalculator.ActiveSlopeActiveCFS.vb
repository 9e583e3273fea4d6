' Computes active earth pressure on one side of a wall for stage MyN by a trial-wedge search, then
' turns the resulting cumulative forces into per-node active spring pressures (Sa). For each wall
' node below the retained ground, a straight trial line from the wall point up to the ground is
' swept across a distance window scaled from Rankine theory. Each line is analysed by a
' CriticalFailureSearch, and the largest horizontal force is kept as the cumulative wedge force
' ACTPX at that node. Rankine pressures from vertical effective stress are then integrated down
' the wall into SumX. The wedge forces are reconciled with them by force-ratio scaling, by
' layer-by-layer back-calculation with smoothing, or by ActiveWedgePressureDeltaForceAdjust, as
' the stage's wedge settings choose. When the optimized search gives a final wedge force below 70%
' of the integrated Rankine force, the whole calculation reruns once with optimization switched
' off.
Option Strict Off
Option Explicit On

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' DR_Side selects the side: 1 runs the right-side wedge search, -1 the left-side search, and 0
    ''' or below takes the left Rankine branch, while only -1 writes the left springs in the final
    ''' distribution. Spring, elevation and pressure arrays on myW are indexed 0 to myW.Nd.
    ''' UseOptimizationB is ByRef and is cleared here when the optimized result is rejected, so the
    ''' caller sees that change.
    ''' </summary>
    Public Sub Calculate_ActiveP_Slope_Wall_WithActiveCFS(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef myW As MOD_WallResults.WallResults, ByRef GWT As MODwater.GroundWaterStageData,
                                                          ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring,
                                                          ByVal PlaceInArray As Boolean, ByRef PA() As Double, ByRef MyU As Integer,
                                                          ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                                          ByRef DS As MOD_DesignSection.DesignSection, ByRef UseOptimizationB As Boolean, ByRef TXT_Up As TextBox,
                                                          ByRef UseCustomLineMode As Boolean, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                                          ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                                          ByRef UserSoilCase1 As Integer, ByRef nWindex As Integer,
                                                          Optional IncludeSurchargeY As Boolean = False, Optional IncludeSurchargeX As Boolean = False)

        ''''''''''Calculates the lateral earth pressures behind the wall, Slope Stability algorithm is used to find the 
        ''''''''''Active pressure at any particular point
        'Get initial mobilization factor based on stage (or assume all stages are Mobilized to the maximum mobilization)
        Dim MyWallST As MOD_StageClass.Stage, XF As Single

' Jump target for the full rerun at the end; execution returns here only with UseOptimizationB
' False, and the Dim statements with bounds below allocate fresh arrays for that pass.
RestartCalc:
        Dim Ms As Integer = myW.Nd
        Dim i As Integer, Mt As Double, MtF As Double

        Dim XTOP As Double
        Dim XTOPR As Double
        Dim ACT_Xlmin As Double
        Dim ACT_XLmax As Double
        Dim ACT_XRmax As Double
        Dim ACT_XRmin As Double
        Dim ACT_XSTEP As Double

        Dim ACTPZ(Ms) As Double

        Dim ACTPX(Ms) As Double

        Dim ACTPI(Ms) As Double

        Dim K As Integer

        Dim SL As Double

        Dim LG As Double
        Dim LMX As Double
        Dim WTclear As Double
        Dim FX As Double
        Dim Ei As Double
        Dim SUR_X As Double
        Dim J As Double
        Dim BESTX As Double
        Dim OpI As Integer
        Dim BestOpi As Integer
        Dim MINPRESS As Double
        Dim USE_MINPRESS As Boolean
        Dim MYM1 As Double = 0.75
        Dim MYM2 As Double = 1.25

        Dim WA As Double
        Dim WL As Double
        Dim OPS As Integer = 10
        Dim MINFX As Double
        Dim CTS As Integer
        Dim SL1 As Double

        Dim YK As Double
        Dim iXtop As Integer
        Dim ACT_XSTEPS As Double

        ' Wedge_ACTmin and Wedge_ACTmax scale the Rankine wedge width to set the search window; a
        ' zero minimum falls back to 0.75 and the maximum is raised to at least the minimum, so
        ' the initial window is not inverted.
        MYM1 = MyST.WedgeSettings.Wedge_ACTmin
        MYM2 = MyST.WedgeSettings.Wedge_ACTmax
        If MYM1 = 0 Then MYM1 = 0.75
        MYM2 = Math.Max(MYM2, MYM1)

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        ACTIVE PRESSURES DUE TO SOIL BASED ON A SLICE INTERGRATION METHOD")

        ' WA and WL receive the left and right water elevations at the wall x; WA feeds the left
        ' Rankine pressures and the left level-ground force, and WL the right ones.
        MyST.GetLeftRightWaterElev(WA, WL, myW.RES.x)

        Dim disableAUTO As Boolean = False

        ' The starting multipliers are kept so that, without optimization, each node's search
        ' starts from them again even after the node above widened its limits.
        Dim tempMYM1 As Double = MYM1
        Dim tempMYM2 As Double = MYM2

        Dim ACT_Lmin As Double
        Dim ACT_Lmax As Double

        Dim ACTSettings As New MOD_SlopeStabl.SlopeSearch

        ' Both branches zero the same four AUTO limits, so the side does not change these
        ' settings.
        If DR_Side <= 0 Then
            ACTSettings.AUTO_XLmin = 0
            ACTSettings.AUTO_XLmax = 0
            ACTSettings.AUTO_XRmax = 0
            ACTSettings.AUTO_XRmin = 0
        Else
            ACTSettings.AUTO_XLmax = 0
            ACTSettings.AUTO_XLmin = 0
            ACTSettings.AUTO_XRmin = 0
            ACTSettings.AUTO_XRmax = 0
        End If

        'POST 2018 adjust to consider alternate active wedges
        Dim MyGroundSurfaceXY() As Dpoint

        Dim MyGroundSurfaceX() As Double

        Dim MyGroundSurfaceY() As Double

        ' Ground surface coordinates for stage MyN are built once and reused by every trial
        ' analysis below.
        Call MOD_SlopeStabl.SlidingSurface.SetGroundSurfaceArray(MyN, DS, MyGroundSurfaceX, MyGroundSurfaceY, True)

        Dim ASP As New MOD_SlopeActivePassive.CriticalFailureSearch
        ' Out-of-plane limits come from the first staging's wall and are passed unchanged to every
        ' trial as ylimmin and ylimmax.
        ASP.SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, ACTSettings, P3)
        Dim ylimmin As Double
        Dim ylimmax As Double
        ylimmin = ASP.YlimMIN
        ylimmax = ASP.YlimMax

        ACTSettings.AUTO_Use = True
        ACTSettings.Type = 1
        ' Right-side search: nodes down to iXtop, the node at the elevation of the first right
        ' surface point, get zero wedge force, and each lower node K gets its own sweep.
        If DR_Side = 1 Then
            iXtop = MOD_Walls.Find_iAtEL(myW, MyST.SurfaceR(0).Y)
            ' The clamp keeps iXtop a valid index for the zero-fill loop and the depth reference
            ' EL(iXtop) even if Find_iAtEL returns a negative value.
            iXtop = Math.Max(iXtop, 0)
            For i = 0 To iXtop
                ACTPX(i) = 0
            Next
            If iXtop < myW.Nd Then
                For K = iXtop + 1 To myW.Nd
                    'get clear distance to ground surface at this elevation
                    If UseOptimizationB = False Then
                        ' Without optimization any widening made at the node above is discarded
                        ' here; with optimization widened multipliers carry on to the next node.
                        MYM1 = tempMYM1
                        MYM2 = tempMYM2
                    End If
' Restart point for this node after the limits are widened; the best force is reset so the new
' sweep is judged on its own.
Start1:             OpI = 0
                    ACTPX(K) = 0


                    FX = 0

                    ' The depth H below the top node sets the step: 2% of H, capped at 0.25, so H
                    ' = 10 gives 0.2 and H = 20 gives 0.25.
                    ACT_XSTEP = Math.Min(0.25, 0.02 * (myW.RES.EL(iXtop) - myW.RES.EL(K)))
                    ' The window spans MYM1 to MYM2 times the Rankine wedge width H·tan(45° −
                    ' φ/2), with φ in radians from the J spring; e.g. H = 10 and φ = 30° give tan
                    ' 30° ≈ 0.577, so 4.33 to 7.22 with the defaults 0.75 and 1.25, swept at 0.2
                    ' in 15 trials.
                    ACT_Xlmin = (myW.RES.EL(iXtop) - myW.RES.EL(K)) * MYM1 * Math.Tan(Math.PI / 4 - myW.SpRJ(K).Fr(MyN) / 2)
                    ACT_XLmax = (myW.RES.EL(iXtop) - myW.RES.EL(K)) * MYM2 * Math.Tan(Math.PI / 4 - myW.SpRJ(K).Fr(MyN) / 2)
                    ' Past the fifth node the outer limit is kept at least 1.4 times the best
                    ' distance YK found at the node above.
                    If K > 5 Then
                        ACT_XLmax = Math.Max(ACT_XLmax, YK * 1.4)
                    End If
                    ' In optimized mode, more than ten nodes below the top, the window narrows to
                    ' a band around the previous best distance: from YK − 0.025H (but not under
                    ' 0.025H) to YK + 0.1H.
                    If UseOptimizationB And K > iXtop + 10 Then
                        ACT_Xlmin = Math.Max(YK - 0.025 * (myW.RES.EL(iXtop) - myW.RES.EL(K)), 0.025 * (myW.RES.EL(iXtop) - myW.RES.EL(K)))
                        ACT_XLmax = YK + 0.1 * (myW.RES.EL(iXtop) - myW.RES.EL(K))
                    End If
                    ' A zero step only arises when H is 0; the step then falls back to 2.5% of
                    ' MyWinst.L before the collapsed-window checks.
                    If ACT_XSTEP = 0 Then
                        ACT_XSTEP = 0.025 * MyWinst.L
                        If ACT_XLmax = ACT_Xlmin Then
                            If ACT_XLmax = myW.RES.x Then ACT_XLmax = MyST.SurfaceR(0).X + 0.01
                            If ACT_Xlmin = myW.RES.x Then ACT_XLmax = MyST.SurfaceR(0).X + 0.05 * MyWinst.L
                        End If
                    End If

                    OpI = 0
                    ' The sweep starts at the far limit and steps toward the wall, so the first
                    ' trial sits exactly at ACT_XLmax, which the limit check after the loop relies
                    ' on.
                    For J = MyST.SurfaceR(0).X + ACT_XLmax To MyST.SurfaceR(0).X + ACT_Xlmin Step -ACT_XSTEP
                        Dim ACTALT As New ModBorings.SurfaceLine
                        ReDim ACTALT.PT(1)

                        ' The trial wedge line runs from the wall point at node K's elevation up
                        ' to the ground at J, taking the elevation that Y_SurfaceGeneral returns
                        ' there.
                        ACTALT.PT(0) = New Dpoint With {.x = MyST.SurfaceR(0).X, .y = myW.RES.EL(K)}
                        ACTALT.PT(1) = New Dpoint With {.x = J, .y = MOD_SVE.Y_SurfaceGeneral(MyN, J, DS, P3)}

                        'get failure surface
                        Dim IP As New MOD_SlopeStabl.SlidingSurface

                        Dim AP As New MOD_SlopeActivePassive.ActivePassivePressureCalculator
                        AP.nP = 4
                        AP.SetCriticalSearchSettings(ASP, ACTALT.PT(0).y, MyST.SurfaceR(0).y, 1, MyST.SurfaceR(0).X, DS.ProjectInfo)

                        ' Side 1 and the trial line ACTALT drive the active analysis; the result
                        ' is read back from ASP.FX, so each trial overwrites the previous one's
                        ' value in ASP.
                        ASP.AnalyzeActiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, 1, MyB, MySoils, nWindex, IP, TXT_Up, UserSoilCase1, UseCustomLineMode, MyGroundSurfaceX, MyGroundSurfaceY, False, ylimmin, ylimmax, Nothing, False, False, disableAUTO, True, ACTALT, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                        FX = ASP.FX
                        ' The largest FX over the sweep becomes the active force for node K; YK
                        ' and ACTPI(K) keep its distance from the surface point, and YK also seeds
                        ' the next node's window.
                        If FX > ACTPX(K) Then
                            Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (right side) at El. " & myW.RES.EL(K) & ", with X= " & Math.Round(J, 4) & " total Fx= " & FX & vbNewLine
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                            ACTPX(K) = FX
                            YK = J - MyST.SurfaceR(0).X
                            ACTPI(K) = YK
                        End If
                        ' In optimized mode the sweep stops after OPS (10) trials below the
                        ' current best, counted cumulatively rather than consecutively.
                        If UseOptimizationB = True Then
                            If FX < ACTPX(K) Then OpI += 1
                            If OpI = OPS Then Exit For
                        End If

                    Next
                    ' If the best wedge is the first trial at the far limit, the maximum may lie
                    ' beyond it, so MYM1 grows by 0.25 and MYM2 by 0.5 and the node is searched
                    ' again; starting from 1.25 this allows seven re-searches before MYM2 reaches
                    ' 5.25 and the node is accepted as is.
                    If MyST.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = True Then
                        If Not Math.Round(YK, 6) = Math.Abs(Math.Round(ACT_XLmax, 6)) Then GoTo Next1
                        MYM1 += 0.25
                        MYM2 += 0.5

                        If MYM2 >= 5 Then GoTo Skip1
                        Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (right side) at El. " & myW.RES.EL(K) & ", solution with initial limits did not converge Xop1= left limit " & Math.Round(YK, 4) & " total Fx= " & FX & vbNewLine
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                        Calc_Message = "Active search limits changed with mL1= " & Math.Round(MYM1, 3) & ", mL2= " & Math.Round(MYM2, 3)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                        GoTo Start1
                    End If
Next1:

                    If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
Skip1:

                    If K = 6 Then
                        K = K
                    End If
                Next K
            End If

        End If

        ' The left-side search mirrors the right, with the top node at the elevation of the last
        ' left surface point and trial lines reaching leftward from the wall x.
        If DR_Side = -1 Then

            iXtop = MOD_Walls.Find_iAtEL(myW, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y)
            iXtop = Math.Max(iXtop, 0)
            For i = 0 To iXtop
                ACTPX(i) = 0
            Next
            If iXtop < myW.Nd Then
                For K = iXtop + 1 To myW.Nd
                    If UseOptimizationB = False Then
                        MYM1 = tempMYM1
                        MYM2 = tempMYM2
                    End If
' Restart point after widening; OpI is reset just below, after the window is rebuilt.
Start2:             ACTPX(K) = 0
                    FX = 0

                    ' Same depth-scaled step and Rankine window as on the right side, using the
                    ' left J spring's φ.
                    ACT_XSTEP = Math.Min(0.25, 0.02 * (myW.RES.EL(iXtop) - myW.RES.EL(K)))
                    ACT_Xlmin = (myW.RES.EL(iXtop) - myW.RES.EL(K)) * MYM1 * Math.Tan(Math.PI / 4 - myW.SpLJ(K).Fr(MyN) / 2)
                    ACT_XLmax = (myW.RES.EL(iXtop) - myW.RES.EL(K)) * MYM2 * Math.Tan(Math.PI / 4 - myW.SpLJ(K).Fr(MyN) / 2)
                    ' Unlike the right side, the 1.4·YK floor on the outer limit applies only in
                    ' optimized mode.
                    If K > 5 Then
                        If UseOptimizationB Then
                            ACT_XLmax = Math.Max(ACT_XLmax, YK * 1.4)
                        End If
                    End If
                    OpI = 0
                    ' The narrowed optimized band here has a floor of 0.0025H, a tenth of the
                    ' right side's.
                    If UseOptimizationB And K > iXtop + 10 Then
                        ACT_Xlmin = Math.Max(YK - 0.025 * (myW.RES.EL(iXtop) - myW.RES.EL(K)), 0.0025 * (myW.RES.EL(iXtop) - myW.RES.EL(K)))
                        ACT_XLmax = YK + 0.1 * (myW.RES.EL(iXtop) - myW.RES.EL(K))
                    End If

                    ' A zero step falls back to 2.5% of myW.RES.L; the collapsed-window check only
                    ' acts when both limits equal the wall x.
                    If ACT_XSTEP = 0 Then
                        ACT_XSTEP = 0.025 * myW.RES.L
                    End If
                    If ACT_XLmax = ACT_Xlmin And ACT_XLmax = myW.RES.x Then
                        If ACT_XLmax = myW.RES.x Then ACT_XLmax = myW.RES.x - 0.01
                        If ACT_Xlmin = myW.RES.x Then ACT_XLmax = myW.RES.x - 0.05 * myW.RES.L
                    End If
                    ' YK starts at the window midpoint, so if no trial force exceeds zero it still
                    ' holds a distance from this node's window rather than the previous node's
                    ' best.
                    YK = (ACT_XLmax + ACT_Xlmin) / 2
                    If Math.Round(myW.RES.EL(K), 1) = 47 Then
                        K = K
                    End If
                    ' The sweep ascends from the far point x − ACT_XLmax toward the wall, so the
                    ' first trial is again at the outer limit.
                    For J = myW.RES.x - ACT_XLmax To myW.RES.x - ACT_Xlmin Step ACT_XSTEP
                        Dim ACTALT As New ModBorings.SurfaceLine
                        ReDim ACTALT.PT(1)
                        ' The trial line starts on the ground at J and ends at the wall at node
                        ' K's elevation, the reverse point order of the right side.
                        ACTALT.PT(0) = New Dpoint With {.x = J, .y = MOD_SVE.Y_SurfaceGeneral(MyN, J, DS, P3)}
                        ACTALT.PT(1) = New Dpoint With {.x = myW.RES.x, .y = myW.RES.EL(K)}
                        'get failure surface

                        Dim IP As New MOD_SlopeStabl.SlidingSurface

                        Dim AP As New MOD_SlopeActivePassive.ActivePassivePressureCalculator
                        AP.nP = 4
                        AP.SetCriticalSearchSettings(ASP, ACTALT.PT(0).y, MyST.SurfaceR(0).y, 1, MyST.SurfaceR(0).X, DS.ProjectInfo)

                        ' Side −1 selects the left active analysis.
                        ASP.AnalyzeActiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, -1, MyB, MySoils, nWindex, IP, TXT_Up, UserSoilCase1, UseCustomLineMode, MyGroundSurfaceX, MyGroundSurfaceY, False, ylimmin, ylimmax, Nothing, False, False, disableAUTO, True, ACTALT, MyScratch, False, P3, IncludeSurchargeY, IncludeSurchargeX)
                        FX = ASP.FX
                        If FX > ACTPX(K) Then
                            Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (left side) at El. " & myW.RES.EL(K) & ", with X= " & Math.Round(J, 4) & " total Fx= " & FX & vbNewLine
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                            ACTPX(K) = FX
                            ' The distance is measured leftward from the wall x.
                            YK = myW.RES.x - J
                            ACTPI(K) = YK
                        End If
                        If UseOptimizationB = True Then
                            If FX < ACTPX(K) Then OpI += 1
                            If OpI = OPS Then Exit For
                        End If
                        If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                    Next
                    ' Widening here also requires a positive force and checks the cap before
                    ' incrementing, so starting from 1.25 the node can be re-searched eight times,
                    ' the last with MYM2 = 5.25.
                    If Not MyST.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS Then GoTo Next2
                    If Not (Math.Round(YK, 6) = Math.Abs(Math.Round(ACT_XLmax, 6)) And ACTPX(K) > 0) Then GoTo Next2

                    If MYM2 >= 5 Then GoTo Next2
                    MYM1 += 0.25
                    MYM2 += 0.5
                    Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (left side) at El. " & myW.RES.EL(K) & ", solution with initial limits did not converge Xop1= left limit " & Math.Round(YK, 4) & " total Fx= " & FX & vbNewLine
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    Calc_Message = "Active search limits changed with mL1= " & Math.Round(MYM1, 3) & ", mL2= " & Math.Round(MYM2, 3)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    GoTo Start2
Next2:

                    If K = 6 Then
                        K = K
                    End If
                Next
            End If


        End If

        If UseOptimizationB = False Then
            If myW.Nd > 50 And MyN >= 3 Then
                Calc_Message = "Reset text to speed up performance" & vbNewLine
                Update_TXTbox(TXT_Up, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
            End If
        End If

        ' One forward pass replaces any drop in cumulative force with the average of its
        ' neighbours, using the already-adjusted value above and the raw value below; e.g. 10, 8,
        ' 14 becomes 10, 12, 14. The last node itself is never checked.
        For i = 1 To myW.Nd - 1
            If ACTPX(i) < ACTPX(i - 1) Then
                ACTPX(i) = (ACTPX(i - 1) + ACTPX(i + 1)) / 2
            End If
        Next i

        Drive_Ka(MyN, myW, DR_Side)

        ' SumX holds the integrated Rankine force down to each node and is compared later with the
        ' wedge force ACTPX.
        Dim SumX(myW.Nd) As Double

        Dim ACTPY(myW.Nd) As Double

        Dim ACTP2(myW.Nd) As Double

        'POST 2017 updated for Jsoil pressures

        Dim avgV1(myW.Nd) As Double

        Dim avgV2(myW.Nd) As Double

        ' myST1 is a simplified stage with flat ground on both sides at the wall-side surface
        ' elevations, used only for the vertical stresses from SVE.
        Dim myST1 As New MOD_StageClass.Stage

        Dim I1(myW.Nd) As Double

        Dim J1(myW.Nd) As Double

        Dim ACTP1(myW.Nd) As Double

        Dim MV As Double
        Dim S1 As Double
        Dim S2 As Double
        Dim Sy As Double
        Dim WDX As Double
        Dim ys0 As Double
        Dim SX1 As Double
        Dim m2 As Double

        Dim ez0 As Double

        Dim WTS1 As Double
        Dim WTS2 As Double
        Dim WS1 As Double
        Dim WS2 As Double
        Dim VG1 As Double
        Dim VG2 As Double

        Dim MV1 As Double

        Dim MV2 As Double

        Dim M As Double
        Dim ACT1 As Double

        If DR_Side <= 0 Then

            ' Left side: a wall top below the left ground surface gets a level-ground active force
            ' XTOP for the soil above it, added to the cumulative force after integration.
            Mt = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            If MyST.WallTopActive < Mt Then

                XTOP = ActiveP_LevelGround(MyN, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X, Mt, MyST.WallTopActive, 0.25, DS, 0, 0, MyWinst, WA, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)

            End If

            ' Flat left ground at the elevation of the last left surface point, spanning the left
            ' surface's x range.
            ReDim myST1.SurfaceL(1)
            myST1.SurfaceL(0).x = MyST.SurfaceL(0).X
            myST1.SurfaceL(0).y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            myST1.SurfaceL(1).x = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            myST1.SurfaceL(1).y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y

            ' Flat right ground at the elevation of the first right surface point, spanning the
            ' right surface's x range.
            ReDim myST1.SurfaceR(1)
            myST1.SurfaceR(0).x = MyST.SurfaceR(0).X
            myST1.SurfaceR(0).y = MyST.SurfaceR(0).Y
            myST1.SurfaceR(1).x = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            myST1.SurfaceR(1).y = MyST.SurfaceR(0).Y


            'POST 2017 updated for Jsoil pressures
            If MyST.Water.Mode <= 1 Or MyST.Water.Mode = 3 Then

                For i = 0 To myW.Nd
                    'left side
                    I1(i) = (1 - Math.Sin(myW.SpLI(i).Fr(MyN))) / (1 + Math.Sin(myW.SpLI(i).Fr(MyN)))
                    ACTP1(i) = MOD_SVE.SVE(P3.Slabs, MyN, myW.RES.x, myW.RES.EL(i), WA, myW.WpresL(i, MyN), myST1, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    ACTPY(i) = Math.Max(ACTP1(i) * I1(i) - 2 * myW.SpLI(i).c(MyN) * Math.Sqrt(I1(i)), 0)
                    J1(i) = (1 - Math.Sin(myW.SpLJ(i).Fr(MyN))) / (1 + Math.Sin(myW.SpLJ(i).Fr(MyN)))
                    ACTP2(i) = Math.Max(ACTP1(i) * J1(i) - 2 * myW.SpLJ(i).c(MyN) * Math.Sqrt(J1(i)), 0)
                    avgV1(i) = ACTPY(i)
                    avgV2(i) = ACTP2(i)
                Next i
            Else 'stage is surface water events... for now just add water pressure
                ' Other water modes: the integrated pressures use a hydrostatic pore pressure
                ' below the left water level WA, with unit weight DS.Water(0).g·ConvG, while avgV1
                ' and avgV2 for the distribution are recomputed with the stored WpresL.
                WS1 = DS.Water(0).g * DS.ProjectInfo.ConvG

                For i = 0 To myW.Nd
                    'left side
                    I1(i) = (1 - Math.Sin(myW.SpLI(i).Fr(MyN))) / (1 + Math.Sin(myW.SpLI(i).Fr(MyN)))
                    ' Zero above the water level; below it, depth times unit weight.
                    WDX = Math.Max(WA - myW.RES.EL(i), 0) * WS1

                    ACTP1(i) = MOD_SVE.SVE(P3.Slabs, MyN, myW.RES.x, myW.RES.EL(i), WA, WDX, myST1, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    ACTPY(i) = Math.Max(ACTP1(i) * I1(i) - 2 * myW.SpLI(i).c(MyN) * Math.Sqrt(I1(i)), 0)


                    J1(i) = (1 - Math.Sin(myW.SpLJ(i).Fr(MyN))) / (1 + Math.Sin(myW.SpLJ(i).Fr(MyN)))
                    ACTP2(i) = Math.Max(ACTP1(i) * J1(i) - 2 * myW.SpLJ(i).c(MyN) * Math.Sqrt(J1(i)), 0)

                    'POST 2017: convert to effective normal from V1 which is not effective normal
                    I1(i) = (1 - Math.Sin(myW.SpLI(i).Fr(MyN))) / (1 + Math.Sin(myW.SpLI(i).Fr(MyN)))
                    ' Same Rankine formula with WpresL, so ACTP1 ends up holding these stresses,
                    ' which is what ActiveWedgePressureDeltaForceAdjust receives.
                    ACTP1(i) = MOD_SVE.SVE(P3.Slabs, MyN, myW.RES.x, myW.RES.EL(i), WA, myW.WpresL(i, MyN), myST1, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    avgV1(i) = Math.Max(ACTP1(i) * I1(i) - 2 * myW.SpLI(i).c(MyN) * Math.Sqrt(I1(i)), 0)
                    J1(i) = (1 - Math.Sin(myW.SpLJ(i).Fr(MyN))) / (1 + Math.Sin(myW.SpLJ(i).Fr(MyN)))
                    avgV2(i) = Math.Max(ACTP1(i) * J1(i) - 2 * myW.SpLJ(i).c(MyN) * Math.Sqrt(J1(i)), 0)

                Next i

            End If

            SumX(0) = 0
            For i = 1 To myW.Nd
                'integrate pressure at current layers and fill interin layers
                'left pressures
                M = (myW.RES.EL(i - 1) - myW.RES.EL(i)) * (ACTP2(i - 1) + ACTPY(i)) / 2

                SumX(i) = SumX(i - 1) + M

            Next i

            'include pressures due to a wall top surcharge
            If XTOP > 0 Then
                ' XTOP is added to every node from iSUR(MyN), clamped at 0, down to the base,
                ' giving a step in the cumulative force there.
                For i = Math.Max(myW.RES.iSUR(MyN), 0) To myW.Nd
                    SumX(i) += XTOP
                Next
            End If

        Else
            'depended on a point within a Surface, updated Nov 2015 to account for both analysis types
            Mt = MyST.SurfaceR(0).Y
            For i = 1 To MyST.SurfaceR.GetUpperBound(0)
                Mt = System.Math.Max(Mt, MyST.SurfaceR(i).Y)
            Next

            ' Right side: a wall top below the first right surface point gets a level-ground force
            ' XTOPR computed with the right water level WL.
            If MyST.WallTopActive < MyST.SurfaceR(0).Y Then
                XTOPR = ActiveP_LevelGround(MyN, MyST.SurfaceR(0).X, MyST.SurfaceR(0).Y, MyST.WallTopActive, 0.25, DS, 0, 0, MyWinst, WL, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
            End If

            ReDim myST1.SurfaceL(1)
            myST1.SurfaceL(0).x = MyST.SurfaceL(0).X
            myST1.SurfaceL(0).y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            myST1.SurfaceL(1).x = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            myST1.SurfaceL(1).y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y

            ReDim myST1.SurfaceR(1)
            myST1.SurfaceR(0).x = MyST.SurfaceR(0).X
            myST1.SurfaceR(0).y = MyST.SurfaceR(0).Y
            myST1.SurfaceR(1).x = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            myST1.SurfaceR(1).y = MyST.SurfaceR(0).Y

            If MyST.Water.Mode <= 1 Or MyST.Water.Mode = 3 Then

                For i = 0 To myW.Nd
                    I1(i) = (1 - Math.Sin(myW.SpRI(i).Fr(MyN))) / (1 + Math.Sin(myW.SpRI(i).Fr(MyN)))
                    ' Right-side stresses are taken at MyWinst.X + MyWinst.W with WpresR; the
                    ' Rankine steps are the same as on the left.
                    ACTP1(i) = MOD_SVE.SVE(P3.Slabs, MyN, MyWinst.X + MyWinst.W, myW.RES.EL(i), WL, myW.WpresR(i, MyN), myST1, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

                    ACTPY(i) = Math.Max(ACTP1(i) * I1(i) - 2 * myW.SpRI(i).c(MyN) * Math.Sqrt(I1(i)), 0)
                    J1(i) = (1 - Math.Sin(myW.SpRJ(i).Fr(MyN))) / (1 + Math.Sin(myW.SpRJ(i).Fr(MyN)))
                    ACTP2(i) = Math.Max(ACTP1(i) * J1(i) - 2 * myW.SpRJ(i).c(MyN) * Math.Sqrt(J1(i)), 0)

                    avgV1(i) = ACTPY(i)
                    avgV2(i) = ACTP2(i)
                Next i

            Else 'stage is surface water events... for now just add water pressure
                ' Hydrostatic pressures from WL go to the integration and stored WpresR pressures
                ' to the distribution, as on the left.
                WS2 = DS.Water(0).g * DS.ProjectInfo.ConvG
                For i = 0 To myW.Nd

                    I1(i) = (1 - Math.Sin(myW.SpRI(i).Fr(MyN))) / (1 + Math.Sin(myW.SpRI(i).Fr(MyN)))
                    WDX = Math.Max(WL - myW.RES.EL(i), 0) * WS2
                    ACTP1(i) = MOD_SVE.SVE(P3.Slabs, MyN, MyWinst.X + MyWinst.W, myW.RES.EL(i), WL, WDX, myST1, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

                    ACTPY(i) = Math.Max(ACTP1(i) * I1(i) - 2 * myW.SpRI(i).c(MyN) * Math.Sqrt(I1(i)), 0)
                    J1(i) = (1 - Math.Sin(myW.SpRJ(i).Fr(MyN))) / (1 + Math.Sin(myW.SpRJ(i).Fr(MyN)))
                    ACTP2(i) = Math.Max(ACTP1(i) * J1(i) - 2 * myW.SpRJ(i).c(MyN) * Math.Sqrt(J1(i)), 0)

                    'POST 2017 updated for Jsoil pressures
                    'change to account for effective normal adjustment for water pressures on the stage side
                    I1(i) = (1 - Math.Sin(myW.SpRI(i).Fr(MyN))) / (1 + Math.Sin(myW.SpRI(i).Fr(MyN)))
                    ACTP1(i) = MOD_SVE.SVE(P3.Slabs, MyN, MyWinst.X + MyWinst.W, myW.RES.EL(i), WL, myW.WpresR(i, MyN), myST1, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    avgV1(i) = Math.Max(ACTP1(i) * I1(i) - 2 * myW.SpRI(i).c(MyN) * Math.Sqrt(I1(i)), 0)
                    J1(i) = (1 - Math.Sin(myW.SpRJ(i).Fr(MyN))) / (1 + Math.Sin(myW.SpRJ(i).Fr(MyN)))
                    avgV2(i) = Math.Max(ACTP1(i) * J1(i) - 2 * myW.SpRJ(i).c(MyN) * Math.Sqrt(J1(i)), 0)

                Next i

            End If

            ' Same trapezoid integration as on the left, using the right springs' pressures.
            SumX(0) = 0
            For i = 1 To myW.Nd
                'integrate pressure at current layers and fill interin layers

                'right pressures
                M = (myW.RES.EL(i - 1) - myW.RES.EL(i)) * (ACTP2(i - 1) + ACTPY(i)) / 2

                SumX(i) = SumX(i - 1) + M

            Next i

            If XTOPR > 0 Then
                For i = Math.Max(myW.RES.iSUR(MyN), 0) To myW.Nd
                    SumX(i) += XTOPR
                Next
            End If

        End If

        ' These lists record the nodes where the wedge search finds force but the Rankine
        ' pressures at both ends of the layer are zero, together with the force increment there.
        Dim ielDisagree As New List(Of Integer)
        Dim JpdOnDefecit As New List(Of Double)

        'sanity check on
        For i = 1 To myW.Nd
            'if we have zero spg or no sa current index but have a defecit force from the pressure equilibrium solve
            'then adjust SpgJ and SpgI at this layer
            If avgV1(i) = 0 And avgV2(i - 1) = 0 And ACTPX(i) > 0 Then

                ' The layer's force increment is carried by a triangle from zero at the top to
                ' avgV1 at the bottom: avgV1 = 2·ΔF/thickness − avgV2(i−1), e.g. ΔF = 10 over 2
                ' units gives 10; a negative increment gives zero.
                ACT1 = Math.Max(ACTPX(i) - ACTPX(i - 1), 0)
                Ei = myW.RES.EL(i - 1) - myW.RES.EL(i)
                avgV1(i) = Math.Max(ACT1 * 2 / Ei - avgV2(i - 1), 0)

                If DR_Side <= 0 Then
                    If myW.SpLI(i).SoilIndex(MyN) = myW.SpLJ(i).SoilIndex(MyN) Then
                        avgV2(i) = avgV1(i)
                    Else
                        MV1 = (avgV1(i) + 2 * myW.SpLI(i).c(MyN) * Math.Sqrt(I1(i))) / I1(i)
                        avgV2(i) = Math.Max(J1(i) * MV1 - 2 * myW.SpLJ(i).c(MyN) * Math.Sqrt(J1(i)), 0)
                    End If
                Else
                    If myW.SpRI(i).SoilIndex(MyN) = myW.SpRJ(i).SoilIndex(MyN) Then
                        avgV2(i) = avgV1(i)
                    Else
                        MV2 = (avgV1(i) + 2 * myW.SpRI(i).c(MyN) * Math.Sqrt(I1(i))) / I1(i)
                        avgV2(i) = Math.Max(J1(i) * MV2 - 2 * myW.SpRJ(i).c(MyN) * Math.Sqrt(J1(i)), 0)
                    End If

                End If

                JpdOnDefecit.Add(ACT1)
                ielDisagree.Add(i)
            End If

        Next

        'reset smoothing array to account for defects
        If JpdOnDefecit.Count > 0 Then
            ' At those nodes SumX is set equal to ACTPX, so the ratio scaling below gives a factor
            ' of 1 and keeps the back-computed pressures.
            For i = 0 To ielDisagree.Count - 1
                K = ielDisagree(i)
                SumX(K) = ACTPX(K)
            Next
        End If

        'used iner layers for updated springs
        Dim IELALTDiag As Boolean = MyST.WedgeSettings.UseActivePressureSmoothing
        Dim SPRlBreakPressures As Double = 3

        If Not IELALTDiag Then

            ' Ratio method: each node's Rankine pressures are scaled by ACTPX/SumX at that node,
            ' e.g. 30/40 turns 40 into 30. On the left a non-positive SumX zeroes both springs; on
            ' the right those springs keep their previous Sa.
            If MyST.WedgeSettings.UsePressureRatingMethod Then
                If DR_Side = -1 Then
                    For i = 0 To myW.Nd
                        'move the springs back by integrated deltas
                        If SumX(i) > 0 Then
                            M = ACTPX(i) / SumX(i)
                            myW.SpLI(i).Sa(MyN) = avgV1(i) * M
                            myW.SpLJ(i).Sa(MyN) = avgV2(i) * M
                        Else
                            myW.SpLI(i).Sa(MyN) = 0
                            myW.SpLJ(i).Sa(MyN) = 0
                        End If
                    Next i
                Else
                    For i = 0 To myW.Nd
                        If SumX(i) > 0 Then
                            M = ACTPX(i) / SumX(i)
                            myW.SpRI(i).Sa(MyN) = avgV1(i) * M
                            myW.SpRJ(i).Sa(MyN) = avgV2(i) * M
                        End If
                    Next
                End If
            Else
                ' Otherwise the wedge forces are reconciled with the Rankine values by
                ' ActiveWedgePressureDeltaForceAdjust, which receives both pressure sets, the Ka
                ' arrays and the stresses left in ACTP1.
                ActiveWedgePressureDeltaForceAdjust(MyN, myW, DR_Side, avgV1, avgV2, I1, J1, ACTP1, ACTPX)
            End If

        Else
            ' Back-calculation path: spring pressures come from the increments of the wedge force
            ' between nodes rather than from the Rankine values.
            If DR_Side = -1 Then

                'for smoothing a percentage to Spg

                Dim ELmax As Double = MyST.GetSurfaceELleft

                ' imax is the node at the left surface elevation, and iAct1 is the index
                ' ArrayFind1stPositiveIndex returns for ACTPX.
                Dim imax As Integer = MOD_Walls.Find_iAtEL(myW.RES.EL, ELmax)
                Dim iAct1 As Integer = Mod_Math.ArrayFind1stPositiveIndex(ACTPX)
                Dim iSol As Integer = 1
                Dim Spg0 As Double
                ' When iAct1 is more than three nodes below imax, the pressure 2·F/thickness that
                ' would carry the whole first force in one layer is tested against three times
                ' SvL; if higher, the I-spring pressure instead ramps linearly from 0 at ILT to
                ' Spg0 at iAct1, with each J spring then set by
                ' AdjustJsoilSpringActivePressureFromI.
                If iAct1 > imax + 3 Then
                    ' (iAct1 + imax)/2 is a Double converted with round-half-to-even, e.g. 7.5
                    ' gives 8 and 8.5 also gives 8.
                    Dim ILT As Integer = (iAct1 + imax) / 2
                    Spg0 = 2 * ACTPX(iAct1) / (myW.RES.EL(iAct1 - 1) - myW.RES.EL(iAct1))

                    If Spg0 > myW.SvL(iAct1, MyN) * SPRlBreakPressures Then
                        Spg0 = ACTPX(iAct1) / (myW.RES.EL(ILT) - myW.RES.EL(iAct1 - 1))
                        For i = ILT To iAct1

                            myW.SpLI(i).Sa(MyN) = Spg0 * (myW.RES.EL(ILT) - myW.RES.EL(i)) / (myW.RES.EL(ILT) - myW.RES.EL(iAct1))
                            AdjustJsoilSpringActivePressureFromI(myW.SpLI(i), MyN, myW.SpLJ(i), I1(i), J1(i))
                        Next
                    End If
                    ' Node-by-node solving starts below iAct1 whether or not the ramp was applied.
                    iSol = iAct1 + 1
                End If
                For i = iSol To myW.Nd
                    Spg0 = 2 * (ACTPX(i) - ACTPX(i - 1)) / (myW.RES.EL(i - 1) - myW.RES.EL(i)) - myW.SpLJ(i - 1).Sa(MyN)
                    If Spg0 > 0 Then
                        myW.SpLI(i).Sa(MyN) = Spg0

                        AdjustJsoilSpringActivePressureFromI(myW.SpLI(i), MyN, myW.SpLJ(i), I1(i), J1(i))
                    End If
                Next
                Dim iZeroStart As Integer = Math.Max(imax, 0)
                Dim iZeroStart0 As Integer = myW.Nd
                Dim iZeroEnd As Integer = myW.Nd
                For i = Math.Max(imax, 0) To myW.Nd 'fix all break and offset break layers

                    If myW.SpLI(i).SoilIndex(MyN) <> myW.SpLJ(iZeroStart).SoilIndex(MyN) Or i = iZeroEnd Then
                        myW.Smooth_SPLI_l(MyN, iZeroStart, i, True, 10)
                        iZeroStart = i
                    End If
                Next
            Else
                ' Right-side mirror of the same steps, except that the ramp starts at imax itself
                ' rather than midway to iAct1.
                Dim ELmax As Double = MyST.GetSurfaceELright

                Dim imax As Integer = MOD_Walls.Find_iAtEL(myW.RES.EL, ELmax)
                Dim iAct1 As Integer = Mod_Math.ArrayFind1stPositiveIndex(ACTPX)
                Dim iSol As Integer = 1
                Dim Spg0 As Double
                If iAct1 > imax + 3 Then
                    Dim ILT As Integer = imax
                    Spg0 = 2 * ACTPX(iAct1) / (myW.RES.EL(iAct1 - 1) - myW.RES.EL(iAct1))

                    If Spg0 > myW.SvR(iAct1, MyN) * SPRlBreakPressures Then
                        Spg0 = ACTPX(iAct1) / (myW.RES.EL(ILT) - myW.RES.EL(iAct1 - 1))
                        For i = ILT To iAct1

                            myW.SpRI(i).Sa(MyN) = Spg0 * (myW.RES.EL(ILT) - myW.RES.EL(i)) / (myW.RES.EL(ILT) - myW.RES.EL(iAct1))
                            AdjustJsoilSpringActivePressureFromI(myW.SpRI(i), MyN, myW.SpRJ(i), I1(i), J1(i))
                        Next
                    End If
                    iSol = iAct1 + 1
                End If
                For i = iSol To myW.Nd
                    Spg0 = 2 * (ACTPX(i) - ACTPX(i - 1)) / (myW.RES.EL(i - 1) - myW.RES.EL(i)) - myW.SpRJ(i - 1).Sa(MyN)
                    If Spg0 > 0 Then
                        myW.SpRI(i).Sa(MyN) = Spg0

                        AdjustJsoilSpringActivePressureFromI(myW.SpRI(i), MyN, myW.SpRJ(i), I1(i), J1(i))
                    End If
                Next
                Dim iZeroStart As Integer = Math.Max(imax, 0)
                Dim iZeroStart0 As Integer = myW.Nd
                Dim iZeroEnd As Integer = myW.Nd
                For i = Math.Max(imax, 0) To myW.Nd 'fix all break and offset break layers

                    If myW.SpRI(i).SoilIndex(MyN) <> myW.SpRJ(iZeroStart).SoilIndex(MyN) Or i = iZeroEnd Then
                        myW.Smooth_SPRI_R(MyN, iZeroStart, i, True, 10)
                        iZeroStart = i
                    End If
                Next
            End If

        End If

        ' Optimized-search check: if the final wedge force is under 70% of the integrated Rankine
        ' force, the user is told unless messages are suppressed, optimization is turned off for
        ' the caller too, and the calculation reruns from RestartCalc; the rerun cannot enter this
        ' branch again.
        If UseOptimizationB Then
            If ACTPX(ACTPX.GetUpperBound(0)) < 0.7 * SumX(SumX.GetUpperBound(0)) Then

                Dim OptMessage As String = lstr(5278) & vbCrLf
                OptMessage &= lstr(5277)
                If Not DeepCalculatorSimple.IgnoreCalcMessages Then MsgBox(OptMessage, vbOKOnly, lstr(5276))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & OptMessage)
                UseOptimizationB = False
                GoTo RestartCalc
            End If
        End If

    End Sub







End Module
