Imports System.Math
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MODwater
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_ScratchWriter
Imports HelixPile.MOD_3D_Project


Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Works mostly through ByRef arguments: it writes active pressures into myW's springs for
    ''' stage MyN and can switch the caller's UseOptimizationB off.
    ''' </summary>
    Public Sub Calculate_ActiveP_Slope_Wall(MyN As Integer, DR_Side As Integer, ByRef myW As WallResults, ByRef GWT As GroundWaterStageData, ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyB As Boring, PlaceInArray As Boolean, ByRef PA() As Double, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseOptimizationB As Boolean, ByRef TXT_Up As TextBox, ByRef UseCustomLineMode As Boolean, ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim Y As Double
        ' Rx carries the best wedge distance from one node to the next, so each node's search
        ' limits depend on the node above.
        Dim IncrL As Double, Rx As Double, L1 As Double, L2 As Double
        Dim iW As Integer, [iS] As Integer, iG As Integer
        Dim MSG, MSG01 As String
        Dim CountLowHit As Integer
        ' Best wedge distance per node, recorded each time a new maximum force is found.
        Dim XopRlimit() As Double
        ' Largest trial wedge force per node, cumulative from the ground surface down to that
        ' node.
        Dim Ps_SoilF() As Double
        Dim SvE1L(), SvE2L(), SvE1R(), SvE2R(), SvEref() As Double
        Dim wtR, wtL As Double
        Dim Sai(), Saj(), maxPa() As Double
        Dim aiTMP As Double
        Dim hSFP, SvRref, SvLref As Double
        Dim iSFP, iW0 As Integer
        Dim UseActivePressureSmoothing As Boolean
        Dim aiEL As Double
        ' Factor by which a one-segment triangular pressure at the first loaded node may exceed
        ' that node's SvL/SvR value before the force is spread over higher nodes; it is set to 3
        ' again before use.
        Dim SFC As Double = 3
        Dim surfEL As Double
        Dim ii, iiStart, iiStop As Integer
        Dim iR_FC As Integer, iL_FC As Integer
        Dim LRef As Integer
        Dim dEL As Double
        Dim dPa As Double
        Dim newPa As Double
        Dim iS_reversed As Integer
        Dim ic As Integer
2:      ic = 0
        ' The restart label just above is the target of the retry at the end, so these arrays are
        ' re-created on each pass, with one slot per node from 0 to Nd.
        Dim nW As Integer = myW.Nd
        ReDim XopRlimit(nW)
        ReDim Ps_SoilF(nW)
        ' With optimization on, a node's search stops after this many trial positions give less
        ' force than the best so far.
        Dim NumIterPerStep As Integer = 10
        Dim mL1 As Double = 0.75 : Dim mL2 As Double = 1.25

        ' Search-range multipliers come from the stage settings; a zero minimum falls back to 0.75
        ' and the maximum is raised to at least the minimum, so settings of 0 and 0.5 become 0.75
        ' and 0.75.
        mL1 = MyST.WedgeSettings.Wedge_ACTmin
        mL2 = MyST.WedgeSettings.Wedge_ACTmax
        If mL1 = 0 Then mL1 = 0.75
        mL2 = Math.Max(mL2, mL1)
        ' The starting limits are kept so that each node restarts from them when optimization is
        ' off; with optimization, widened limits carry over to later nodes.
        Dim mLmin1 As Double = mL1
        Dim mLmax2 As Double = mL2
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        ACTIVE PRESSURES DUE TO SOIL BASED ON A SLICE INTERGRATION METHOD")

        ' Water levels on each side at the wall's X; wtL and wtR feed the surcharge and SVE calls
        ' later.
        MyST.GetLeftRightWaterElev(wtL, wtR, myW.RES.X)
        If DR_Side = 1 Then
            '*******************************
            'RIGHT
            '*******************************
            'WALL HEIGHT ABOVE SURFACE
            'First, find the index on the right side that starts with an active wedge
            iG = Find_iAtEL(myW, MyST.SurfaceR(0).Y)
            ' A negative index is clamped to node 0, so node 0 is always zeroed.
            iG = Math.Max(iG, 0)
            'Set PA to zero above the ground surface
            For [iS] = 0 To iG
                Ps_SoilF([iS]) = 0
            Next [iS]

            If iG < myW.Nd Then
                ' Each node below the surface node gets its own wedge search, and its result is
                ' the total force of a wedge reaching down to that node's elevation.
                For [iS] = iG + 1 To myW.Nd
                    If UseOptimizationB = False Then
                        mL1 = mLmin1
                        mL2 = mLmax2
                    End If

1102:               CountLowHit = 0
                    Ps_SoilF([iS]) = 0 'check interference in length of wedge
                    newPa = 0
                    ' The step is 2% of the height below the surface node, capped at 0.25: a
                    ' height of 10 gives 0.2, and a height of 20 gives 0.25.
                    IncrL = Min(0.25, 0.02 * (myW.RES.EL(iG) - myW.RES.EL([iS])))
                    ' The limits are the height times each multiplier times tan(45° − φ/2), the
                    ' horizontal reach of a Rankine failure plane, with φ in radians; a height of
                    ' 10, φ = 30° and multipliers 0.75 and 1.25 give about 4.33 and 7.22.
                    L1 = (myW.RES.EL(iG) - myW.RES.EL([iS])) * mL1 * Tan(PI / 4 - myW.SpRJ([iS]).Fr(MyN) / 2)
                    L2 = (myW.RES.EL(iG) - myW.RES.EL([iS])) * mL2 * Tan(PI / 4 - myW.SpRJ([iS]).Fr(MyN) / 2)
                    ' From node 6 on, the far limit reaches at least 1.4 times the best distance
                    ' found at the node above.
                    If [iS] > 5 Then
                        L2 = Max(L2, Rx * 1.4) 'do not allow active wedge to change too much
                    End If
                    ' With optimization, nodes more than 10 below the surface search a narrow band
                    ' around the previous best: with height 10 and Rx = 5, L1 = max(4.75, 0.25) =
                    ' 4.75 and L2 = 6. This replaces the limits set above.
                    If UseOptimizationB = True And [iS] > iG + 10 Then
                        L1 = Max(Rx - 0.025 * (myW.RES.EL(iG) - myW.RES.EL([iS])), 0.025 * (myW.RES.EL(iG) - myW.RES.EL([iS])))
                        L2 = Rx + 0.1 * (myW.RES.EL(iG) - myW.RES.EL([iS]))
                    End If
                    ' A node at the surface elevation has zero height and so a zero step, which
                    ' would keep the For loop from advancing; the step falls back to 2.5% of the
                    ' instance length.
                    If IncrL = 0 Then
                        IncrL = 0.025 * MyWinst.L
                        If L2 = L1 Then
                            If L2 = myW.RES.X Then L2 = MyST.SurfaceR(0).X + 0.01
                            If L1 = myW.RES.X Then L2 = MyST.SurfaceR(0).X + 0.05 * MyWinst.L
                        End If
                    End If
                    ' iW counts every trial below the best so far and is not reset when a new best
                    ' appears.
                    iW = 0 'count successive drops in force
                    ' Trials run from the far limit toward the wall, measured from the first right
                    ' surface point; each Rx_Active call returns the wedge force for a surface end
                    ' at Xop1 and this node's elevation.
                    For Xop1 As Double = MyST.SurfaceR(0).X + L2 To MyST.SurfaceR(0).X + L1 Step -IncrL
                        newPa = Rx_Active(MyN, myW, GWT, DR_Side, myW.RES.EL([iS]), MyST.SurfaceR(0).X, Xop1, MyST, MySTF, MyB, 0, 1, 0, ic, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, MyWinst, P3)
                        ' The active thrust is the largest trial wedge force, so only an increase
                        ' replaces the stored value; Rx is kept as a distance from the surface
                        ' start so that it can set the next node's limits.
                        If newPa > Ps_SoilF([iS]) Then
                            Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (right side) at El. " & myW.RES.EL([iS]) & ", with X= " & Math.Round(Xop1, 4) & " total Fx= " & newPa & vbNewLine
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                            Ps_SoilF([iS]) = newPa
                            Rx = Xop1 - MyST.SurfaceR(0).X
                            XopRlimit([iS]) = Rx
                        End If
                        If UseOptimizationB = True Then
                            If newPa < Ps_SoilF([iS]) Then iW = iW + 1
                            If iW = NumIterPerStep Then Exit For
                        End If
                    Next Xop1
                    ' If the best position equals the far limit, the first trial, the peak may lie
                    ' beyond the range. The multipliers then grow by 0.25 and 0.5 and the node is
                    ' redone from label 1102. Once mL2 reaches 5 after growing, the node keeps its
                    ' current result.
                    If MyST.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = True Then
                        If Math.Round(Rx, 6) = Abs(Math.Round(L2, 6)) Then
                            mL1 = mL1 + 0.25 : mL2 = mL2 + 0.5
                            If mL2 >= 5 Then Continue For
                            Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (right side) at El. " & myW.RES.EL([iS]) & ", solution with initial limits did not converge Xop1= left limit " & Math.Round(Rx, 4) & " total Fx= " & newPa & vbNewLine
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                            Calc_Message = "Active search limits changed with mL1= " & Math.Round(mL1, 3) & ", mL2= " & Math.Round(mL2, 3)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                            GoTo 1102
                        End If
                    End If
                    ' Clears the progress box after each node on the right side; the left side
                    ' clears it after every trial.
                    If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                Next [iS] 'ACTIVE right side
            End If 'Make sure index <=nW
        End If
        '3 CASES OF WALL HEIGHT ABOVE SURFACE
        If DR_Side = -1 Then
            '*******************************
            'LEFT
            '*******************************
            'WALL HEIGHT ABOVE SURFACE
            'First, find the index on the left side that starts with an active wedge
            iG = Find_iAtEL(myW, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y)
            iG = Math.Max(iG, 0)
            'Set PA to zero above the ground surface
            For [iS] = 0 To iG
                Ps_SoilF([iS]) = 0
            Next [iS]

            If iG < myW.Nd Then
                ' Mirrors the right-side search, measured from the wall's X toward negative X. The
                ' 1.4 rule applies here only with optimization, the narrow band's lower bound uses
                ' 0.25% of the height, and Rx is preset to the middle of the range.
                For [iS] = iG + 1 To myW.Nd
                    If UseOptimizationB = False Then
                        mL1 = mLmin1
                        mL2 = mLmax2
                    End If

1101:               Ps_SoilF([iS]) = 0
                    newPa = 0
                    IncrL = Min(0.25, 0.02 * (myW.RES.EL(iG) - myW.RES.EL([iS])))
                    L1 = (myW.RES.EL(iG) - myW.RES.EL([iS])) * mL1 * Tan(PI / 4 - myW.SpLJ([iS]).Fr(MyN) / 2)
                    L2 = (myW.RES.EL(iG) - myW.RES.EL([iS])) * mL2 * Tan(PI / 4 - myW.SpLJ([iS]).Fr(MyN) / 2)
                    If [iS] > 5 Then
                        If UseOptimizationB = True Then L2 = Max(L2, Rx * 1.4) 'do not allow active wedge to change too much
                    End If
                    iW = 0 'count successive drops in force
                    If UseOptimizationB = True And [iS] > iG + 10 Then
                        L1 = Max(Rx - 0.025 * (myW.RES.EL(iG) - myW.RES.EL([iS])), 0.0025 * (myW.RES.EL(iG) - myW.RES.EL([iS])))
                        L2 = Rx + 0.1 * (myW.RES.EL(iG) - myW.RES.EL([iS]))
                    End If
                    ' A zero-height node falls back to a step of 2.5% of the result length.
                    If IncrL = 0 Then
                        IncrL = 0.025 * myW.RES.L
                    End If
                    If L2 = L1 And L2 = myW.RES.X Then
                        If L2 = myW.RES.X Then L2 = myW.RES.X - 0.01
                        If L1 = myW.RES.X Then L2 = myW.RES.X - 0.05 * myW.RES.L
                    End If
                    ' Rx starts at mid-range, so it still holds a value for the next node when no
                    ' trial gives a positive force.
                    Rx = (L2 + L1) / 2D
                    ' Trials run from the far point (RES.X − L2) toward the wall (RES.X − L1); Rx
                    ' is the distance back from RES.X.
                    For Xop1 As Double = myW.RES.X - L2 To myW.RES.X - L1 Step IncrL
                        newPa = Rx_Active(MyN, myW, GWT, DR_Side, myW.RES.EL([iS]), myW.RES.X, Xop1, MyST, MySTF, MyB, 0, 1, 0, ic, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, MyWinst, P3)
                        If newPa > Ps_SoilF([iS]) Then
                            Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (left side) at El. " & myW.RES.EL([iS]) & ", with X= " & Math.Round(Xop1, 4) & " total Fx= " & newPa & vbNewLine
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                            Ps_SoilF([iS]) = newPa
                            Rx = myW.RES.X - Xop1
                            XopRlimit([iS]) = Rx
                        End If
                        If UseOptimizationB = True Then
                            If newPa < Ps_SoilF([iS]) Then iW = iW + 1
                            If iW = NumIterPerStep Then Exit For
                        End If
                        If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                    Next Xop1
                    If MyST.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = True Then
                        ' Widening requires a positive force at the far limit. Here the cap is
                        ' checked before the multipliers grow, so the last widening can take mL2
                        ' above 5, for example from 4.75 to 5.25.
                        If Math.Round(Rx, 6) = Abs(Math.Round(L2, 6)) And Ps_SoilF([iS]) > 0 Then
                            If mL2 >= 5 Then Continue For
                            mL1 = mL1 + 0.25 : mL2 = mL2 + 0.5
                            Calc_Message = "Iteration Stage " & MyN & ": Active Wedge (left side) at El. " & myW.RES.EL([iS]) & ", solution with initial limits did not converge Xop1= left limit " & Math.Round(Rx, 4) & " total Fx= " & newPa & vbNewLine
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                            Calc_Message = "Active search limits changed with mL1= " & Math.Round(mL1, 3) & ", mL2= " & Math.Round(mL2, 3)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                            GoTo 1101
                        End If
                    End If
                Next [iS]
            End If
        End If
        ' Posts a note for long runs without optimization: more than 50 nodes, from stage 3 on.
        If UseOptimizationB = False AndAlso (myW.Nd > 50 And MyN >= 3) Then
            Calc_Message = "Reset text to speed up performance" & vbNewLine
            Update_TXTbox(TXT_Up, Calc_Message)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
        End If
        ' Cumulative wedge force should not drop with depth, so a node below the node above is
        ' replaced by the mean of its neighbours: forces of 10, 8 and 14 become 10, 12 and 14. The
        ' loop ends at Nd − 1 because it reads the node below.
        For [iS] = 1 To myW.Nd - 1
            If Ps_SoilF([iS]) < Ps_SoilF([iS] - 1) Then Ps_SoilF([iS]) = (Ps_SoilF([iS] - 1) + Ps_SoilF([iS] + 1)) / 2
        Next [iS]
        ' Runs once the wedge forces are final and before the surcharge profile is built.
        Drive_Ka(MyN, myW, DR_Side)

        'rewrote on Nov 2023 (version 26.0.5.2)
        'Find the active pressure due to surface surcharge
        'Process it as a delta of pressure to be superimposed on the active pressure
        Dim nVpoints As Integer = myW.Nd
        ReDim SvE1L(nVpoints), SvE2L(nVpoints), SvE1R(nVpoints), SvE2R(nVpoints), SvEref(nVpoints)
        Dim etmpL As Double
        Dim etmpR As Double
        ' Temporary stage with level surfaces, passed to SVE in place of the real ground.
        Dim TopSoilActive As New Stage
        ReDim Sai(nVpoints)
        ReDim Saj(nVpoints)
        ReDim maxPa(nVpoints)
        Dim FailsurfaceForSur As Double
        ' Left face: when the wall top is below the left ground surface, ActiveP_LevelGround gives
        ' an extra force that is added later as a constant from the surcharge node down.
        If DR_Side <= 0 Then
            'find the active pressure due to the ground surface
            Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y 'surface on the other side of wall, not to include sur in calculations for sliding wedge passive
            If MyST.WallTopActive < Y Then
                FailsurfaceForSur = ActiveP_LevelGround(MyN, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X, Y, MyST.WallTopActive, 0.25F, DS, 0, 0, MyWinst, wtL, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)  'add effect of active soil failure wedge on traffic surcharge
            End If
            'Get the pressure distribution due to surcharge
            TopSoilActive.SurfaceL = New Dpoint(1) {}
            ' Each temporary surface is a two-point horizontal line over the original X span: the
            ' left one at the elevation of the left surface's last point, the right one at the
            ' elevation of the right surface's first point.
            TopSoilActive.SurfaceL(0).X = MyST.SurfaceL(0).X
            TopSoilActive.SurfaceL(0).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            TopSoilActive.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            TopSoilActive.SurfaceL(1).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            TopSoilActive.SurfaceR = New Dpoint(1) {}
            TopSoilActive.SurfaceR(0).X = MyST.SurfaceR(0).X
            TopSoilActive.SurfaceR(0).Y = MyST.SurfaceR(0).Y
            TopSoilActive.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            TopSoilActive.SurfaceR(1).Y = MyST.SurfaceR(0).Y
            ' In these water modes one stress per node is enough, and the R arrays copy the L
            ' arrays.
            If MyST.Water.Mode <= 1 Or MyST.Water.Mode = 3 Then
                For [iS] = 0 To myW.Nd
                    ' Ka = (1 − sin φ)/(1 + sin φ), and pressure = max(σv·Ka − 2c√Ka, 0). For
                    ' example, φ = 30° gives Ka = 1/3, so σv = 100 and c = 10 give 33.3 − 11.5 ≈
                    ' 21.8; a negative result is cut to zero.
                    Sai([iS]) = (1 - Sin(myW.SpLI([iS]).Fr(MyN))) / (1 + Sin(myW.SpLI([iS]).Fr(MyN)))
                    maxPa([iS]) = SVE(P3.Slabs, MyN, myW.RES.X, myW.RES.EL([iS]), wtL, myW.WpresL([iS], MyN), TopSoilActive, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    SvE1L([iS]) = Math.Max(maxPa([iS]) * Sai([iS]) - 2 * myW.SpLI([iS]).c(MyN) * Sqrt(Sai([iS])), 0.0F) 'from stratum I, on the left
                    Saj([iS]) = (1 - Sin(myW.SpLJ([iS]).Fr(MyN))) / (1 + Sin(myW.SpLJ([iS]).Fr(MyN)))
                    SvE2L([iS]) = Math.Max(maxPa([iS]) * Saj([iS]) - 2 * myW.SpLJ([iS]).c(MyN) * Sqrt(Saj([iS])), 0.0F) 'from stratum J, on the right
                    SvE1R([iS]) = SvE1L([iS])
                    SvE2R([iS]) = SvE2L([iS])
                Next
            Else
                ' Other water modes build two profiles: the L arrays use hydrostatic pore pressure
                ' below the left water level, and the R arrays use the wall's stored WpresL.
                Dim gamma_water As Double = DS.Water(0).g * DS.ProjectInfo.ConvG
                For [iS] = 0 To myW.Nd 'stratum I
                    Sai([iS]) = (1 - Sin(myW.SpLI([iS]).Fr(MyN))) / (1 + Sin(myW.SpLI([iS]).Fr(MyN)))
                    ' Hydrostatic pressure below the level: a level of 5, a node at 2 and a unit
                    ' weight of 9.81 give 29.43; above the level the pressure is 0.
                    Dim dPw As Double = Max(wtL - myW.RES.EL([iS]), 0.0F) * gamma_water 'assumes constant specific weight of water
                    maxPa([iS]) = SVE(P3.Slabs, MyN, myW.RES.X, myW.RES.EL([iS]), wtL, dPw, TopSoilActive, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    SvE1L([iS]) = Math.Max(maxPa([iS]) * Sai([iS]) - 2 * myW.SpLI([iS]).c(MyN) * Sqrt(Sai([iS])), 0.0F) 'from stratum I, on the left
                    Saj([iS]) = (1 - Sin(myW.SpLJ([iS]).Fr(MyN))) / (1 + Sin(myW.SpLJ([iS]).Fr(MyN)))
                    SvE2L([iS]) = Math.Max(maxPa([iS]) * Saj([iS]) - 2 * myW.SpLJ([iS]).c(MyN) * Sqrt(Saj([iS])), 0.0F) 'from stratum J, on the right

                    Sai([iS]) = (1 - Sin(myW.SpLI([iS]).Fr(MyN))) / (1 + Sin(myW.SpLI([iS]).Fr(MyN)))
                    maxPa([iS]) = SVE(P3.Slabs, MyN, myW.RES.X, myW.RES.EL([iS]), wtL, myW.WpresL([iS], MyN), TopSoilActive, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    SvE1R([iS]) = Math.Max(maxPa([iS]) * Sai([iS]) - 2 * myW.SpLI([iS]).c(MyN) * Sqrt(Sai([iS])), 0.0F) 'from stratum I, on the left
                    Saj([iS]) = (1 - Sin(myW.SpLJ([iS]).Fr(MyN))) / (1 + Sin(myW.SpLJ([iS]).Fr(MyN)))
                    SvE2R([iS]) = Math.Max(maxPa([iS]) * Saj([iS]) - 2 * myW.SpLJ([iS]).c(MyN) * Sqrt(Saj([iS])), 0.0F) 'from stratum J, on the right
                Next
            End If
            SvEref(0) = 0
            For [iS] = 1 To myW.Nd
                dEL = (myW.RES.EL([iS] - 1) - myW.RES.EL([iS])) 'could be a different than IncrL
                dPa = dEL * (SvE2L([iS] - 1) + SvE1L([iS])) / 2
                SvEref([iS]) = SvEref([iS] - 1) + dPa
            Next
            'Now add the driving force from other surcharge sources
            If FailsurfaceForSur > 0 Then
                ' Starts at this stage's surcharge node, clamped to node 0.
                For [iS] = Math.Max(myW.RES.iSUR(MyN), 0) To myW.Nd
                    SvEref([iS]) += FailsurfaceForSur
                Next
            End If
        Else
            'find the active pressure due to the ground surface
            Y = MyST.SurfaceR(0).Y
            For [iS] = 1 To MyST.SurfaceR.GetUpperBound(0)
                Y = Max(Y, MyST.SurfaceR([iS]).Y)
            Next
            ' Right face: same construction with the right surface, the right water level, and
            ' stresses taken at the right face X (instance X plus width).
            If MyST.WallTopActive < MyST.SurfaceR(0).Y Then
                FailsurfaceForSur = ActiveP_LevelGround(MyN, MyST.SurfaceR(0).X, MyST.SurfaceR(0).Y, MyST.WallTopActive, 0.25F, DS, 0, 0, MyWinst, wtR, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)  'add effect of active soil failure wedge on traffic surcharge
            End If
            'Get the pressure distribution due to surcharge
            TopSoilActive.SurfaceL = New Dpoint(1) {}
            TopSoilActive.SurfaceL(0).X = MyST.SurfaceL(0).X
            TopSoilActive.SurfaceL(0).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            TopSoilActive.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            TopSoilActive.SurfaceL(1).Y = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            TopSoilActive.SurfaceR = New Dpoint(1) {}
            TopSoilActive.SurfaceR(0).X = MyST.SurfaceR(0).X
            TopSoilActive.SurfaceR(0).Y = MyST.SurfaceR(0).Y
            TopSoilActive.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            TopSoilActive.SurfaceR(1).Y = MyST.SurfaceR(0).Y
            If MyST.Water.Mode <= 1 Or MyST.Water.Mode = 3 Then
                For [iS] = 0 To myW.Nd
                    Sai([iS]) = (1 - Sin(myW.SpRI([iS]).Fr(MyN))) / (1 + Sin(myW.SpRI([iS]).Fr(MyN)))
                    maxPa([iS]) = SVE(P3.Slabs, MyN, MyWinst.X + MyWinst.W, myW.RES.EL([iS]), wtR, myW.WpresR([iS], MyN), TopSoilActive, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    SvE1R([iS]) = Math.Max(maxPa([iS]) * Sai([iS]) - 2 * myW.SpRI([iS]).c(MyN) * Sqrt(Sai([iS])), 0.0F) 'from stratum I, on the left
                    Saj([iS]) = (1 - Sin(myW.SpRJ([iS]).Fr(MyN))) / (1 + Sin(myW.SpRJ([iS]).Fr(MyN)))
                    SvE2R([iS]) = Math.Max(maxPa([iS]) * Saj([iS]) - 2 * myW.SpRJ([iS]).c(MyN) * Sqrt(Saj([iS])), 0.0F) 'from stratum J, on the right
                    SvE1L([iS]) = SvE1R([iS])
                    SvE2L([iS]) = SvE2R([iS])
                Next
            Else
                ' Here the hydrostatic profile goes to the L arrays and WpresR to the R arrays;
                ' SvEref below integrates the L arrays.
                Dim gamma_water As Double = DS.Water(0).g * DS.ProjectInfo.ConvG
                For [iS] = 0 To myW.Nd 'stratum I
                    Sai([iS]) = (1 - Sin(myW.SpRI([iS]).Fr(MyN))) / (1 + Sin(myW.SpRI([iS]).Fr(MyN)))
                    Dim dPw As Double = Max(wtR - myW.RES.EL([iS]), 0.0F) * gamma_water 'assumes constant specific weight of water
                    maxPa([iS]) = SVE(P3.Slabs, MyN, MyWinst.X + MyWinst.W, myW.RES.EL([iS]), wtR, dPw, TopSoilActive, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    SvE1L([iS]) = Math.Max(maxPa([iS]) * Sai([iS]) - 2 * myW.SpRI([iS]).c(MyN) * Sqrt(Sai([iS])), 0.0F) 'from stratum I, on the left
                    Saj([iS]) = (1 - Sin(myW.SpRJ([iS]).Fr(MyN))) / (1 + Sin(myW.SpRJ([iS]).Fr(MyN)))
                    SvE2L([iS]) = Math.Max(maxPa([iS]) * Saj([iS]) - 2 * myW.SpRJ([iS]).c(MyN) * Sqrt(Saj([iS])), 0.0F) 'from stratum J, on the right

                    Sai([iS]) = (1 - Sin(myW.SpRI([iS]).Fr(MyN))) / (1 + Sin(myW.SpRI([iS]).Fr(MyN)))
                    maxPa([iS]) = SVE(P3.Slabs, MyN, MyWinst.X + MyWinst.W, myW.RES.EL([iS]), wtR, myW.WpresR([iS], MyN), TopSoilActive, MyB, MyWinst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    SvE1R([iS]) = Math.Max(maxPa([iS]) * Sai([iS]) - 2 * myW.SpRI([iS]).c(MyN) * Sqrt(Sai([iS])), 0.0F) 'from stratum I, on the left
                    Saj([iS]) = (1 - Sin(myW.SpRJ([iS]).Fr(MyN))) / (1 + Sin(myW.SpRJ([iS]).Fr(MyN)))
                    SvE2R([iS]) = Math.Max(maxPa([iS]) * Saj([iS]) - 2 * myW.SpRJ([iS]).c(MyN) * Sqrt(Saj([iS])), 0.0F) 'from stratum J, on the right
                Next
            End If
            SvEref(0) = 0
            For [iS] = 1 To myW.Nd
                dEL = (myW.RES.EL([iS] - 1) - myW.RES.EL([iS])) 'could be a different than IncrL
                dPa = dEL * (SvE2L([iS] - 1) + SvE1L([iS])) / 2
                SvEref([iS]) = SvEref([iS] - 1) + dPa
            Next
            'Now add the driving force from other surcharge sources
            If FailsurfaceForSur > 0 Then
                For [iS] = Math.Max(myW.RES.iSUR(MyN), 0) To myW.Nd
                    SvEref([iS]) += FailsurfaceForSur
                Next
            End If
        End If

        Dim LookAtBoundaries As List(Of Integer)
        Dim ElDeltaLookAtBoundaries As List(Of Double)
        'Here make adjustments
        LookAtBoundaries = New List(Of Integer)
        ElDeltaLookAtBoundaries = New List(Of Double)
        Dim nElements As Integer = myW.Nd
        ' At nodes where the Rankine profile is zero on both ends of the segment but the wedge
        ' carries more force, a pressure is backed out of the force increment.
        For [iS] = 1 To nElements
            If SvE1R([iS]) = 0 And SvE2R([iS] - 1) = 0 And Ps_SoilF([iS]) > 0 Then
                aiTMP = Max(Ps_SoilF([iS]) - Ps_SoilF([iS] - 1), 0)
                dEL = myW.RES.EL([iS] - 1) - myW.RES.EL([iS])
                ' Inverts the trapezoid rule; with zero at the node above, an increment of 3 over
                ' dEL = 0.5 gives 2·3/0.5 = 12.
                If dEL <> 0 Then SvE1R([iS]) = Max(aiTMP * 2 / dEL - SvE2R([iS] - 1), 0)
                If DR_Side <= 0 Then
                    If myW.SpLI([iS]).SoilIndex(MyN) = myW.SpLJ([iS]).SoilIndex(MyN) Then
                        SvE2R([iS]) = SvE1R([iS])
                    Else
                        aiEL = (SvE1R([iS]) + 2 * myW.SpLI([iS]).c(MyN) * Sqrt(Sai([iS]))) / Sai([iS])
                        SvE2R([iS]) = Max(Saj([iS]) * aiEL - 2 * myW.SpLJ([iS]).c(MyN) * Sqrt(Saj([iS])), 0)
                    End If
                Else
                    If myW.SpRI([iS]).SoilIndex(MyN) = myW.SpRJ([iS]).SoilIndex(MyN) Then
                        SvE2R([iS]) = SvE1R([iS])
                    Else
                        aiEL = (SvE1R([iS]) + 2 * myW.SpRI([iS]).c(MyN) * Sqrt(Sai([iS]))) / Sai([iS])
                        SvE2R([iS]) = Max(Saj([iS]) * aiEL - 2 * myW.SpRJ([iS]).c(MyN) * Sqrt(Saj([iS])), 0)
                    End If
                End If
                ' Adjusted nodes are recorded so that their reference force can be replaced below.
                ElDeltaLookAtBoundaries.Add(aiTMP)
                LookAtBoundaries.Add([iS])
            End If
        Next


        'Now reapportion the difference in Sv under select boundaries
        If ElDeltaLookAtBoundaries.Count > 0 Then
            For ii = 0 To LookAtBoundaries.Count - 1
                ' At these nodes SvEref is set equal to the wedge force, so the scaling ratio
                ' there is 1 and the backed-out pressure is used unchanged.
                iiStop = LookAtBoundaries(ii)
                SvEref(iiStop) = Ps_SoilF(iiStop) 'boundary adjust
            Next
        End If

        UseActivePressureSmoothing = MyST.WedgeSettings.UseActivePressureSmoothing
        SFC = 3 'Slope factor for max pressure change

        If UseActivePressureSmoothing = False Then
            ' Without smoothing, the rating method scales the Rankine pressures at each node by
            ' wedge force over integrated Rankine force: Ps = 60 over SvEref = 50 gives 1.2. Both
            ' faces read the R arrays, which equal the L arrays in the standard water modes.
            If MyST.WedgeSettings.UsePressureRatingMethod Then
                'This method goes through and constructs the active pressure distribution based on adjusting the effective Sv distribution slope at each node
                If DR_Side = -1 Then
                    nVpoints = myW.Nd
                    For [iS] = 0 To nVpoints
                        If SvEref([iS]) > 0 Then
                            etmpL = Ps_SoilF([iS]) / SvEref([iS])
                            myW.SpLI([iS]).Sa(MyN) = SvE1R([iS]) * etmpL
                            myW.SpLJ([iS]).Sa(MyN) = SvE2R([iS]) * etmpL
                        Else
                            myW.SpLI([iS]).Sa(MyN) = 0
                            myW.SpLJ([iS]).Sa(MyN) = 0
                        End If
                    Next
                Else
                    nVpoints = myW.Nd
                    For [iS] = 0 To nVpoints
                        If SvEref([iS]) > 0 Then
                            etmpR = Ps_SoilF([iS]) / SvEref([iS])
                            myW.SpRI([iS]).Sa(MyN) = SvE1R([iS]) * etmpR
                            myW.SpRJ([iS]).Sa(MyN) = SvE2R([iS]) * etmpR
                        End If
                    Next
                End If
            Else
                ' Otherwise the force-difference routine receives the wedge forces and both
                ' Rankine profiles.
                ActiveWedgePressureDeltaForceAdjust(MyN, myW, DR_Side, SvE1R, SvE2R, Sai, Saj, maxPa, Ps_SoilF)
            End If
        Else
            If DR_Side = -1 Then
                'Smooth the distribution of pressure given the boundaries and the adjustments for the effective Sv varies
                surfEL = MyST.GetSurfaceELleft
                iR_FC = MOD_Walls.Find_iAtEL(myW.RES.EL, surfEL)
                iR_FC = Max(iR_FC, 0)
                iL_FC = Mod_Math.ArrayFind1stPositiveIndex(Ps_SoilF)
                iiStart = 1
                ' Only when the first loaded node is more than three nodes below the surface. The
                ' one-segment triangle there, 2·Ps/dEL, is compared with SFC times SvL; if it is
                ' steeper, the force is spread as a linear pressure starting from the node midway
                ' between the two.
                If iL_FC > iR_FC + 3 Then
                    ii = CInt(0.5 * (iL_FC + iR_FC))
                    'Find the slope of the triangle from the first non-zero PA
                    SvLref = 2 * Ps_SoilF(iL_FC) / (myW.RES.EL(iL_FC - 1) - myW.RES.EL(iL_FC))
                    If SvLref > myW.SvL(iL_FC, MyN) * SFC Then
                        'Change the slope of pressure at the first positive Pa from slope = change in pressure per change in elevation
                        'to slope = change in pressure per difference between top of soil and bottom of soil (0 at ground surface)
                        'in the layer where Pa>0
                        hSFP = Ps_SoilF(iL_FC) / (myW.RES.EL(ii) - myW.RES.EL(iL_FC - 1)) 'fix at a previous elevation (250421)
                        ' Sa rises linearly from zero at node ii to hSFP at iL_FC, in proportion
                        ' to the depth below node ii.
                        For iSFP = ii To iL_FC
                            myW.SpLI(iSFP).Sa(MyN) = hSFP * (myW.RES.EL(ii) - myW.RES.EL(iSFP)) / (myW.RES.EL(ii) - myW.RES.EL(iL_FC))  'height from ground surface now
                            AdjustJsoilSpringActivePressureFromI(myW.SpLI(iSFP), MyN, myW.SpLJ(iSFP), Sai(iSFP), Saj(iSFP))
                        Next
                    End If
                    ' Nodes down to iL_FC are now set, and differencing continues below them.
                    iiStart = iL_FC + 1
                End If
                For ii = iiStart To myW.Nd
                    ' Pressure at node ii that makes the segment's trapezoid carry exactly the
                    ' force increment, given the J pressure at the node above: an increment of 5
                    ' over 0.5 with 15 above gives 2·5/0.5 − 15 = 5. Zero-length segments and
                    ' non-positive results leave the spring as it was.
                    hSFP = 2 * (Ps_SoilF(ii) - Ps_SoilF(ii - 1)) / (myW.RES.EL(ii - 1) - myW.RES.EL(ii)) - myW.SpLJ(ii - 1).Sa(MyN)
                    If Math.Round(myW.RES.EL(ii - 1), 5) <> Math.Round(myW.RES.EL(ii), 5) AndAlso hSFP > 0 Then  'Activate a spring when wedge pressure is greater than the elevastic slope so far
                        myW.SpLI(ii).Sa(MyN) = hSFP
                        'Also adjust spring JSoil
                        AdjustJsoilSpringActivePressureFromI(myW.SpLI(ii), MyN, myW.SpLJ(ii), Sai(ii), Saj(ii))
                    End If
                Next ii

                'Smooth traffic surcharge effect
                'Start first with soil boundaries in the loaded area
                iW0 = iR_FC
                iS_reversed = myW.Nd
                For ii = Math.Max(iR_FC, 0) To myW.Nd
                    If myW.SpLI(ii).SoilIndex(MyN) = myW.SpLJ(iW0).SoilIndex(MyN) = False Or ii = iS_reversed Then
                        myW.Smooth_SPLI_l(MyN, iW0, ii, True, 10)
                        iW0 = ii
                    End If
                Next
            Else
                ' Mirror of the left path, except that the linear spread starts at the surface
                ' node iR_FC instead of a midpoint node.
                surfEL = MyST.GetSurfaceELright
                iR_FC = MOD_Walls.Find_iAtEL(myW.RES.EL, surfEL)
                iR_FC = Max(iR_FC, 0)
                iL_FC = Mod_Math.ArrayFind1stPositiveIndex(Ps_SoilF) 'this is to check if there are lower areas from surface to there to adjust - should start at the elevation of the ground surface
                iiStart = 1
                If iL_FC > iR_FC + 3 Then
                    ii = iR_FC 'the top of the pile wall is iR_FC
                    LRef = ii
                    'Find the slope of the triangle from the first non-zero PA
                    SvRref = 2 * Ps_SoilF(iL_FC) / (myW.RES.EL(iL_FC - 1) - myW.RES.EL(iL_FC))
                    If SvRref > myW.SvR(iL_FC, MyN) * SFC Then
                        hSFP = Ps_SoilF(iL_FC) / (myW.RES.EL(LRef) - myW.RES.EL(iL_FC - 1))
                        For iSFP = LRef To iL_FC
                            myW.SpRI(iSFP).Sa(MyN) = hSFP * (myW.RES.EL(LRef) - myW.RES.EL(iSFP)) / (myW.RES.EL(LRef) - myW.RES.EL(iL_FC))  'height from ground surface now
                            AdjustJsoilSpringActivePressureFromI(myW.SpRI(iSFP), MyN, myW.SpRJ(iSFP), Sai(iSFP), Saj(iSFP))
                        Next
                    End If
                    iiStart = iL_FC + 1
                End If
                For ii = iiStart To myW.Nd
                    hSFP = 2 * (Ps_SoilF(ii) - Ps_SoilF(ii - 1)) / (myW.RES.EL(ii - 1) - myW.RES.EL(ii)) - myW.SpRJ(ii - 1).Sa(MyN)
                    If hSFP > 0 AndAlso Math.Round(myW.RES.EL(ii - 1), 5) <> Math.Round(myW.RES.EL(ii), 5) Then 'Activate a spring when wedge pressure is greater than the elevastic slope so far
                        myW.SpRI(ii).Sa(MyN) = hSFP
                        'Also adjust spring JSoil
                        AdjustJsoilSpringActivePressureFromI(myW.SpRI(ii), MyN, myW.SpRJ(ii), Sai(ii), Saj(ii))
                    End If
                Next ii

                'Smooth traffic surcharge effect
                'Start first with soil boundaries in the loaded area
                iW0 = iR_FC
                iS_reversed = myW.Nd

                For ii = Math.Max(iR_FC, 0) To myW.Nd
                    If myW.SpRI(ii).SoilIndex(MyN) = myW.SpRJ(iW0).SoilIndex(MyN) = False Or ii = iS_reversed Then
                        myW.Smooth_SPRI_R(MyN, iW0, ii, True, 10)
                        iW0 = ii
                    End If
                Next
            End If
        End If

        ' After an optimized pass, a bottom wedge force under 70% of the integrated Rankine force
        ' (65 against 100, say) counts as a failed search. The routine warns unless in silent
        ' mode, logs the message, switches the caller's optimization flag off and restarts from
        ' label 2 with the full search. This happens at most once, because the test requires
        ' optimization to be on.
        If UseOptimizationB = True AndAlso Ps_SoilF(Ps_SoilF.GetUpperBound(0)) < 0.7 * SvEref(SvEref.GetUpperBound(0)) Then
            MSG = Reports.lstr(5278) & vbNewLine
            MSG01 = Reports.lstr(5277)
            MSG = MSG & MSG01
            If MOD_Walls.RunInSilentMode = False Then MsgBox(MSG, vbOKOnly, Reports.lstr(5276))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & MSG)
            UseOptimizationB = False
            GoTo 2
        End If
    End Sub

End Module
