' Computes passive resistance on one side of a wall below a sloping ground surface and then
' reshapes the wall's passive pressures to match it. For each wall node below the surface it steps
' a wedge exit point along the surface, calls Rx_Pass for each trial and keeps the smallest
' resistance in bestTrial0 and its exit x in xOpt. It then builds Rankine level-ground pressures,
' integrated into the running force Pass1 plus any surcharge. bestTrial0 and Pass1 go to either
' the pressure-rating or the net adjustment. The net path then scales, de-spikes and optionally
' smooths the pressures, and a final limit step uses Pass2 and Pass3.
Partial Module MOD_DeepCalculator

    Sub Calculate_PassiveP_Slope_Wall(ByVal MyN As Integer, ByVal R_Side As Integer, ByRef myW As MOD_WallResults.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal PlaceInArray As Boolean, ByRef PP() As Double, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseOptimizationB As Boolean, ByRef UseCustomLineMode As Boolean, ByRef Winst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        '---------------------------------
        'Determine Wall resistance
        '---------------------------------
        'The final trick to keeping the wall flat along a slope is to
        'determine the minimum Pp at a location where forces are extremely high.
        '------------------------------------
        Dim myiX As Integer
        ' Starts at 0; a trial wedge is kept only when this is above 1 after Rx_Pass, and keeping
        ' one sets it back to 1.
        Dim FindFirstResultN As Integer = 0
        ' Node count of the wall; each per-node array below is sized 0 to Nd, one slot per wall
        ' node.
        Dim NumI As Double = myW.Nd
        Dim lastiX As Integer
        Dim xOpt(NumI) As Double
        Dim bestTrialD(NumI) As Double
        Dim xOpt0 As Double
        Dim Trial0 As Double
        ' Per node, the smallest wedge resistance found so far; nodes at or above the surface hold
        ' 0 and every result is clamped to 0 or more.
        Dim bestTrial0(NumI) As Double
        Dim MovingTotal As Double
        Dim Save_XBP As Double
        Dim DW As Double
        'Dec 22,2022
        Dim TrialA As Double
        Dim Trial As Double
        Dim Trial1 As Double
        Dim Trial2 As Double
        Dim FooTrial As Double
        Dim K_Surcharge As Double
        Dim Ymod As Double
        Dim SubFlex As Double
        'July 10,2023
        Dim Save_MinRX As Double
        Dim i As Double
        Dim iex As Integer
        Dim FoundC As Boolean
        Dim ResistCD As Double
        Dim Cpres As Double
        Dim x As Double
        Dim SimpAW As Double
        Dim SimpBW As Double
        Dim Ratio1 As Double
        Dim ResistCD1 As Double
        Dim ResistCD2 As Double
        Dim LimitP As Double
        Dim Crank1 As Double
        Dim Crank2 As Double
        Dim SB4 As Double

        '-------------------
        'Dec 21,2022
        Dim CONV As Double
        ' For MyU of 1 or more, CONV is the reciprocal of the project's ConvC; any other MyU
        ' leaves it at 0.
        Select Case MyU
            Case 1
                CONV = 1 / DS.ProjectInfo.ConvC
            Case Is >= 2
                CONV = 1 / DS.ProjectInfo.ConvC
        End Select
        ' PAS bounds scale the Rankine wedge length to give the near and far ends of the
        ' exit-point search.
        Dim PASmin As Double = 0.75
        Dim PASmax As Double = 1.25
        'Mar 9,2023
        'switch wedge methods to PAS (passive abutment strength)
        PASmin = MyST.WedgeSettings.Wedge_PASmin
        PASmax = MyST.WedgeSettings.Wedge_PASmax
        ' Keeps the search window open: stage values 0 and 0 give PASmin 0.75, then PASmax Max(0,
        ' 0.75) = 0.75, which equals PASmin and so becomes 0.85.
        If PASmin = 0 Then PASmin = 0.75
        PASmax = Math.Max(PASmax, PASmin)
        If PASmax = PASmin Then PASmax = PASmin + 0.1
        Dim WedgeF As Double
        Dim LeftWaterEL As Double
        Dim RightWAterEL As Double
        ' Water levels on each side at the wall's X, used for the level-ground vertical stresses
        ' below.
        MyST.GetLeftRightWaterElev(LeftWaterEL, RightWAterEL, myW.RES.X)
        Dim Wedge1 As Double
        Dim Wedge2 As Double
        '------------------------
        Dim Surcharge As Double
        Dim AtEL As Integer
        Dim YTopResistance As Double
        Dim SpiralA As Double
        Dim PinTemp As Double
        Dim Y_Mod As Double
        Dim MySVE As Double
        Dim St1 As MOD_StageClass.Stage
        'Dec 28,2022
        Dim TheAasIs As Double
        If R_Side = 1 Then
            ' Index of the wall node at the right surface's first point, clamped to 0 so the array
            ' reads below stay in range.
            AtEL = MOD_Walls.Find_iAtEL(myW, MyST.SurfaceR(0).Y)
            AtEL = Math.Max(AtEL, 0)
            ' When that node sits below the surface, the gap is added to each wedge height so the
            ' wedge starts from the ground line.
            If myW.RES.EL(AtEL) < MyST.SurfaceR(0).Y Then
                'this should be an option for the resistance at 0
                YTopResistance = MyST.SurfaceR(0).Y - myW.RES.EL(AtEL)
            End If
            ' Nodes at or above the surface carry no wedge resistance.
            For SpiralA = 0 To AtEL
                bestTrial0(SpiralA) = 0
            Next
            If AtEL < myW.Nd() Then
                '------------------------
                'initialize trial points
                '------------------------------
                Trial1 = 0.95 * (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(AtEL + 1))
                Trial2 = 5 * (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA))
                ' Each deeper node gets its own search; its wedge height H is the surface-to-node
                ' drop.
                For SpiralA = AtEL + 1 To myW.Nd
                    '------------------------------
                    'Dec 22,2023 
                    'added the tan function
                    '------------------------------
                    'march9,2023
                    'this used to be 2
                    Trial1 = (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)) * PASmin * Math.Tan(Math.PI / 4 + myW.SpRJ(SpiralA).Fr(MyN) / 2)
                    Trial2 = (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)) * PASmax * Math.Tan(Math.PI / 4 + myW.SpRJ(SpiralA).Fr(MyN) / 2)
                    '-------------------------
                    'improve computations since this increases precision
                    '----------------------
                    If UseOptimizationB And SpiralA > AtEL + 10 Then
                        'decrease by 0.1
                        'increase to meet and interset with the other pressure
                        Trial1 = Math.Max(Save_XBP - 0.1 * (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)), 0.7 * (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)))
                        Trial2 = Save_XBP + 0.1 * (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA))
                    End If
                    '---------------------------
                    'we get our definitions
                    'each trial will then be a multiple of DW
                    '--------------------
                    If DW = 0 Then DW = 0.025 * myW.RES.L
                    bestTrial0(SpiralA) = 10 ^ 10
                    FooTrial = 0
                    ' Step size grows with H and shrinks with depth count, floored at 0.1. For H =
                    ' 4 five nodes down, 4 / (1.5 × 25) = 0.107.
                    DW = Math.Max(0.1, (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)) / (1.5 * (SpiralA - AtEL + 20)))
                    '------------------------
                    'July 10,2023
                    'prevent from exceeding 0.5 in increment
                    DW = Math.Min(DW, 0.5)

                    DW = Math.Min(DW, Math.Abs(Trial2 - Trial1) / 20)

                    ' Right-side exits are measured outward from the wall's back face, RES.X plus
                    ' the wall width.
                    For x = myW.RES.X + Winst.W() + Trial1 To myW.RES.X + Winst.W() + Trial2 Step DW
                        ' Slope of the line from the node up to the ground at x; flattening below
                        ' 0.25, or an infinite value when x is at the wall face, ends the search
                        ' for this node.
                        Ymod = (MOD_SVE.Y_Surface(MyN, x, MyST, Winst, P3, False) - myW.RES.EL(SpiralA)) / (x - myW.RES.X - Winst.W)
                        ' Resistance of the trial wedge from this node's elevation to the exit at
                        ' x.
                        FooTrial = Rx_Pass(MyN, Winst, MyST.Water, R_Side, myW.RES.EL(SpiralA), myW.RES.X + Winst.W, x, MyST, MySTF, MyB, 0, DW, 0, FindFirstResultN, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, myW, P3)
                        If FooTrial < bestTrial0(SpiralA) And FindFirstResultN > 1 Then
                            bestTrial0(SpiralA) = FooTrial
                            bestTrial0(SpiralA) = Math.Max(bestTrial0(SpiralA), 0)
                            FindFirstResultN = 1
                            ' The exit x and its distance from the wall face are kept; that
                            ' distance sets the narrowed window for deeper nodes.
                            xOpt(SpiralA) = x
                            Save_XBP = xOpt(SpiralA) - myW.RES.X - Winst.W
                            '----------------------------------------------------
                            'give some room for exploring wedge effects 
                            '----------------------------------------------------
                            'Mar 2,2023
                            Trial0 = 0.8 * (xOpt(SpiralA) - myW.RES.X - Winst.W)
                            TrialA = 1.5 * (xOpt(SpiralA) - myW.RES.X - Winst.W)
                        End If
                        If Ymod < 0.25 OrElse Double.IsInfinity(Ymod) Then Exit For
                    Next
                    'done because PP is necessarily > 0 and have to move toward slope until reclaim a value > PP
                    Trial1 = Trial0
                    Trial2 = TrialA
                Next
            End If
        End If
        If R_Side = -1 Then
            ' Left side uses the last point of SurfaceL as the ground at the wall, mirroring the
            ' right-side search.
            AtEL = MOD_Walls.Find_iAtEL(myW, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y)
            AtEL = Math.Max(AtEL, 0)
            If myW.RES.EL(AtEL) < MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y Then
                'this should be an option for the resistance at 0
                YTopResistance = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y - myW.RES.EL(AtEL)
            End If
            For SpiralA = 0 To AtEL
                bestTrial0(SpiralA) = 0
            Next
            '-----------------------------------
            'March 9,2023
            '----------------------------
            If AtEL < myW.Nd Then
                '------------------------
                'initialize trial points
                '------------------------------
                Trial1 = -0.95 * (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(AtEL + 1))
                Trial2 = -5 * (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(AtEL + 1))
                For SpiralA = AtEL + 1 To myW.Nd
                    bestTrial0(SpiralA) = 10 ^ 10
                    If SpiralA = myW.Nd Then
                        SpiralA = SpiralA
                    End If
                    FooTrial = 0
                    '------------------------------
                    'Dec 22,2023 
                    'added the tan function
                    '------------------------------
                    'march9,2023
                    'this used to be 2
                    Trial1 = (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)) * PASmin * Math.Tan(Math.PI / 4 + myW.SpRJ(SpiralA).Fr(MyN) / 2)
                    Trial2 = (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)) * PASmax * Math.Tan(Math.PI / 4 + myW.SpRJ(SpiralA).Fr(MyN) / 2)

                    ' Deeper left nodes also narrow around the previous best distance. Here the
                    ' near-end floor is 0.75 times the node drop, without the top gap.
                    If UseOptimizationB And SpiralA > AtEL + 10 Then
                        'ADJUST TRIAL ONE BASED ON THE FAILURE PLANE
                        Trial1 = Math.Max(Save_XBP - 0.1 * (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)), 0.75 * (myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)))
                        Trial2 = Save_XBP + 0.1 * (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA))
                    End If
                    '---------------------------
                    'we get our definitions
                    'each trial will then be a multiple of DW
                    '--------------------
                    If DW = 0 Then DW = 0.025 * myW.RES.L
                    ' Left step uses +30 in the divisor and no 0.1 floor; a zero step after the
                    ' caps is reset to 0.1 on the next lines.
                    DW = (YTopResistance + myW.RES.EL(AtEL) - myW.RES.EL(SpiralA)) / (1.5 * (SpiralA - AtEL + 30))
                    '------------------------
                    'July 10,2023
                    'prevent from exceeding 0.5 in increment
                    DW = Math.Min(DW, 0.5)

                    DW = Math.Min(DW, Math.Abs(Trial2 - Trial1) / 20)
                    If DW = 0 Then DW = 0.1
                    ' Left exits run from the wall's X outward toward smaller x, so distances stay
                    ' positive as RES.X − x.
                    For x = myW.RES.X - Trial1 To myW.RES.X - Trial2 Step -DW
                        Ymod = (MOD_SVE.Y_Surface(MyN, x, MyST, Winst, P3, False) - myW.RES.EL(SpiralA)) / (myW.RES.X - x)
                        FooTrial = Rx_Pass(MyN, Winst, MyST.Water, R_Side, myW.RES.EL(SpiralA), myW.RES.X, x, MyST, MySTF, MyB, 0, DW, 0, FindFirstResultN, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, myW, P3)
                        If FooTrial < bestTrial0(SpiralA) And FindFirstResultN > 1 Then
                            bestTrial0(SpiralA) = FooTrial
                            If FooTrial <= 0 Then
                                SpiralA = SpiralA
                            End If
                            bestTrial0(SpiralA) = Math.Max(bestTrial0(SpiralA), 0)
                            FindFirstResultN = 1
                            xOpt(SpiralA) = x
                            ' Stored as a positive distance from the wall, matching the right side
                            ' so the window formula works for both.
                            Save_XBP = myW.RES.X - xOpt(SpiralA)
                            TrialA = 1.5 * (xOpt(SpiralA) - myW.RES.X)
                            'Mar 5,2023
                            Trial0 = 0.8 * (xOpt(SpiralA) - myW.RES.X)
                        End If
                        If Ymod < 0.25 OrElse Double.IsInfinity(Ymod) Then Exit For
                    Next
                Next
            End If
        End If
        For SpiralA = 1 To myW.Nd - 1
            FooTrial = bestTrial0(SpiralA)
            FooTrial = bestTrial0(SpiralA - 1)
        Next
        '------------------------------------
        Resist_Kp(MyN, myW, R_Side)
        '--------------------
        'set passive pressures
        '----------------------------------
        Dim Pass1(myW.Nd) As Double
        Dim Pass2(myW.Nd) As Double
        '---------------------
        Dim Stemp1(myW.Nd) As Double
        Dim Stemp2(myW.Nd) As Double
        Dim Pass3(myW.Nd) As Double
        Dim St As MOD_StageClass.Stage = New MOD_StageClass.Stage
        '-------------------------
        Dim Kp_G As Double
        '-------------------------
        Dim K_Active As Double
        ' Total soil force on this side over all nodes; it is compared with the integrated passive
        ' force at the end.
        Dim ActiveSum As Double = MOD_NL.SoilForceOnWallSide(myW, MyN, 0, myW.Nd, True, R_Side, False, 0)
        If R_Side = -1 Then
            ' Level-ground pressures are first built with a flat surface at the ground elevation
            ' next to the wall.
            Wedge1 = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
            'might be assigning the highest surface level to val1. So could be above the wall. Fix by trying again
            Save_MinRX = Wedge1
            ' Save_MinRX becomes the highest elevation on the left surface.
            For SpiralA = 1 To MyST.SurfaceL.GetUpperBound(0)
                Save_MinRX = Math.Max(Save_MinRX, MyST.SurfaceL(SpiralA).Y)
            Next
            ' A wall top below the ground at the wall gives a surcharge from PassiveP_LevelGround
            ' with 0.25 passed in.
            If MyST.WallTopActive < Wedge1 Then
                '--------------------
                Surcharge = PassiveP_LevelGround(MyN, MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X, Wedge1, MyST.WallTopActive, 0.25, DS, K_Surcharge, K_Active, Winst, RightWAterEL, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
            End If
            ' Temporary two-point flat surface spanning the real surface's X range, so SVE returns
            ' vertical stress under level ground at Wedge1.
            St.SurfaceL = New MODgraphs.Dpoint(1) {}
            St.SurfaceL(0).X = MyST.SurfaceL(0).X
            St.SurfaceL(0).Y = Wedge1
            St.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
            St.SurfaceL(1).Y = Wedge1
            ''------------------------
            For SpiralA = 0 To myW.Nd
                If myW.RES.EL(SpiralA) <= Wedge1 Then
                    ' Rankine Kp = (1 + sin phi) / (1 − sin phi); phi 30° gives 1.5 / 0.5 = 3.
                    ' Pressure is σv Kp + 2c√Kp, so σv 50 and c 10 give 150 + 34.6 = 184.6.
                    Kp_G = (1 + Math.Sin(myW.SpLI(SpiralA).Fr(MyN))) / (1 - Math.Sin(myW.SpLI(SpiralA).Fr(MyN)))
                    SubFlex = MOD_SVE.SVE(P3.Slabs, MyN, myW.RES.X, myW.RES.EL(SpiralA), LeftWaterEL, myW.WpresL(SpiralA, MyN), St, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    'do not subtract surface surcharge
                    Stemp1(SpiralA) = SubFlex * Kp_G + 2 * myW.SpLI(SpiralA).c(MyN) * Math.Sqrt(Kp_G)
                    Kp_G = (1 + Math.Sin(myW.SpLJ(SpiralA).Fr(MyN))) / (1 - Math.Sin(myW.SpLJ(SpiralA).Fr(MyN)))
                    'add this as well
                    Stemp2(SpiralA) = SubFlex * Kp_G + 2 * myW.SpLJ(SpiralA).c(MyN) * Math.Sqrt(Kp_G)
                End If
            Next
            ' Save_MinRX starts at Wedge1 and only grows, so this block always runs. It builds
            ' Pass2 and Pass3 for a flat surface at the highest ground point, using
            ' ReturnKP_LevelGround.
            If Save_MinRX >= Wedge1 Then
                St.SurfaceL(0).X = MyST.SurfaceL(0).X
                St.SurfaceL(0).Y = Save_MinRX
                St.SurfaceL(1).X = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
                St.SurfaceL(1).Y = Save_MinRX
                '----------------------
                'Dec30,2022
                '----------------------
                For SpiralA = 0 To myW.Nd
                    If myW.RES.EL(SpiralA) <= Save_MinRX Then
                        Kp_G = ReturnKP_LevelGround(myW.SpLI(SpiralA).Fr(MyN), Winst, MyST, K_Surcharge, K_Active)
                        SubFlex = MOD_SVE.SVE(P3.Slabs, MyN, myW.RES.X, myW.RES.EL(SpiralA), LeftWaterEL, myW.WpresL(SpiralA, MyN), St, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        'do not subtract surface surcharge
                        Pass2(SpiralA) = SubFlex * Kp_G + 2 * myW.SpLI(SpiralA).c(MyN) * Math.Sqrt(Kp_G)
                        Kp_G = ReturnKP_LevelGround(myW.SpLJ(SpiralA).Fr(MyN), Winst, MyST, K_Surcharge, K_Active)
                        'add this as well
                        Pass3(SpiralA) = SubFlex * Kp_G + 2 * myW.SpLJ(SpiralA).c(MyN) * Math.Sqrt(Kp_G)
                    End If
                Next
            End If
            Pass1(0) = 0
            For SpiralA = 1 To myW.Nd
                Pass1(SpiralA) = Pass1(SpiralA - 1) + (myW.RES.EL(SpiralA - 1) - myW.RES.EL(SpiralA)) * (Stemp2(SpiralA - 1) + Stemp1(SpiralA)) / 2
            Next
            'add surcharge 
            If Surcharge > 0 Then
                ' Surcharge is added as a constant force from the excavation node iExc(MyN) down
                ' to the tip.
                For SpiralA = myW.RES.iExc(MyN) To myW.Nd
                    Pass1(SpiralA) += Surcharge
                Next
            End If
            SpiralA = SpiralA
            '------------------------------
        Else
            ' Right side uses the first point of SurfaceR as the ground at the wall; otherwise it
            ' follows the left-side steps with right-side properties and water.
            Wedge1 = MyST.SurfaceR(0).Y
            'might be assigning the highest surface level to val1. So could be above the wall. Fix by trying again
            Save_MinRX = Wedge1
            For SpiralA = 1 To MyST.SurfaceR.GetUpperBound(0)
                Save_MinRX = Math.Max(Save_MinRX, MyST.SurfaceR(SpiralA).Y)
            Next
            If MyST.WallTopActive < MyST.SurfaceR(0).Y Then
                Surcharge = PassiveP_LevelGround(MyN, MyST.SurfaceR(0).X, MyST.SurfaceR(0).Y, MyST.WallTopActive, 0.25, DS, K_Surcharge, K_Active, Winst, RightWAterEL, MyB, MySoils, tempUserCode, UseCustomLineMode, MyST, P3)
            End If
            ''------------------------------
            St.SurfaceR = New MODgraphs.Dpoint(1) {}
            St.SurfaceR(0).X = MyST.SurfaceR(0).X
            St.SurfaceR(0).Y = Wedge1
            St.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            St.SurfaceR(1).Y = Wedge1
            For SpiralA = 0 To myW.Nd
                If myW.RES.EL(SpiralA) <= Wedge1 Then
                    Kp_G = (1 + Math.Sin(myW.SpRI(SpiralA).Fr(MyN))) / (1 - Math.Sin(myW.SpRI(SpiralA).Fr(MyN)))
                    ' Vertical stress is taken at the wall's back face, Winst.X plus its width.
                    SubFlex = MOD_SVE.SVE(P3.Slabs, MyN, Winst.X + Winst.W(), myW.RES.EL(SpiralA), RightWAterEL, myW.WpresR(SpiralA, MyN), St, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                    'do not subtract surface surcharge
                    Stemp1(SpiralA) = SubFlex * Kp_G + 2 * myW.SpRI(SpiralA).c(MyN) * Math.Sqrt(Kp_G)
                    Kp_G = (1 + Math.Sin(myW.SpRJ(SpiralA).Fr(MyN))) / (1 - Math.Sin(myW.SpRJ(SpiralA).Fr(MyN)))
                    'add this as well
                    Stemp2(SpiralA) = SubFlex * Kp_G + 2 * myW.SpRJ(SpiralA).c(MyN) * Math.Sqrt(Kp_G)
                End If
            Next
            If Save_MinRX >= Wedge1 Then
                St.SurfaceR(0).X = MyST.SurfaceR(0).X
                St.SurfaceR(0).Y = Save_MinRX
                St.SurfaceR(1).X = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
                St.SurfaceR(1).Y = Save_MinRX
                For SpiralA = 0 To myW.Nd
                    If myW.RES.EL(SpiralA) <= Save_MinRX Then
                        Kp_G = ReturnKP_LevelGround(myW.SpRI(SpiralA).Fr(MyN), Winst, MyST, K_Surcharge, K_Active)
                        SubFlex = MOD_SVE.SVE(P3.Slabs, MyN, Winst.X + Winst.W(), myW.RES.EL(SpiralA), RightWAterEL, myW.WpresR(SpiralA, MyN), St, MyB, Winst, True, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
                        'do not subtract surface surcharge
                        Pass2(SpiralA) = SubFlex * Kp_G + 2 * myW.SpRI(SpiralA).c(MyN) * Math.Sqrt(Kp_G)
                        Kp_G = ReturnKP_LevelGround(myW.SpRJ(SpiralA).Fr(MyN), Winst, MyST, K_Surcharge, K_Active)
                        'add this as well
                        Pass3(SpiralA) = SubFlex * Kp_G + 2 * myW.SpRJ(SpiralA).c(MyN) * Math.Sqrt(Kp_G)
                    End If
                Next
            End If
            '------------------------------------
            'add surcharge from the surface right
            Pass1(0) = 0
            ' Integration starts below the node at Wedge1; Pass1 entries above it stay at their
            ' zero initial value.
            For SpiralA = Math.Max(MOD_Walls.Find_iAtEL(myW, Wedge1), 0) + 1 To myW.Nd
                Pass1(SpiralA) = Pass1(SpiralA - 1) + (myW.RES.EL(SpiralA - 1) - myW.RES.EL(SpiralA)) * (Stemp2(SpiralA - 1) + Stemp1(SpiralA)) / 2
            Next
            'add surcharge 
            If Surcharge > 0 Then
                For SpiralA = myW.RES.iExc(MyN) To myW.Nd
                    Pass1(SpiralA) += Surcharge
                Next
            End If
        End If
        '------------------------------------------------------------------------------------------------
        If MyST.WedgeSettings.UsePressureRatingMethod Then
            ' Pressure-rating path also needs the exit points xOpt and the surface node index
            ' AtEL.
            PassiveP_Slope_AdjustSoilPressures(MyN, myW, AtEL, R_Side, bestTrial0, Pass1, MyST, xOpt, Winst, P3)
        Else
            ' Net path reshapes the pressures from bestTrial0 and Pass1 alone.
            PassiveP_Slope_AdjustSoilPressuresNetMethod(MyN, myW, R_Side, bestTrial0, Pass1)

            Dim FN_Active(myW.Nd) As Double
            ' Cumulative soil force per node on this side; its last entry is the total to the tip.
            Set_SoilForceArray(FN_Active, myW, R_Side, MyN)
            ' When the total to the tip, rounded to 3 places, exceeds the tip wedge resistance,
            ' every passive pressure is scaled by their ratio; 150 over 200 gives 0.75.
            If Math.Round(FN_Active(myW.Nd), 3) > Math.Round(bestTrial0(myW.Nd), 3) Then
                'this is a good indication that all Pp values must be based on this ratio...
                Dim FTrial As Double = bestTrial0(myW.Nd) / FN_Active(myW.Nd)
                Multiply_PassPressures(myW, R_Side, MyN, FTrial)

            End If

            Crank1 = 3
            ' Spike removal runs on the net path before any optional smoothing, with a setting of
            ' 3.
            PassiveP_Slope_Wedge_SmoothSpikes(MyN, R_Side, Crank1, myW, bestTrial0)

            If MyST.WedgeSettings.SmoothPassivePressures Then
                'we don't just want the pressures to be smooth. We want them to alll line up for each layer
                'e.g. clean sand then layers together
                'if shear strength values are already almost the same (within like 10 or 20 %) then smooth withing whole curve
                'otherwise smooth within each layer
                PassiveP_NoiseAdaptiveSmoothing(MyN, R_Side, myW)
                PassiveP_AdaptiveLayerSmoothing(MyN, R_Side, myW)
                PassiveP_BottomUpNoiseFitting(myW, MyN, R_Side)
            End If
        End If
        ' When the total soil force equals the level-ground passive force to 4 places, pressures
        ' are limited against the level-ground Pass2 and Pass3.
        If Math.Round(ActiveSum, 4) = Math.Round(Pass1(myW.Nd), 4) Then
            PassiveP_Slope_LimitPressures(MyN, myW, R_Side, Pass2, Pass3)
        End If
        '--------------------------------------------------------------------------------------------

    End Sub


End Module
