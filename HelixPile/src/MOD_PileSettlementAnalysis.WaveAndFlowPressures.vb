' Computes the structural axial capacity of a helical pile and turns wave and flood pressures into
' lateral loads on its stress points and pile cap. The capacity routine picks a design stress
' factor either from a building-code entry or from user settings, then writes compression and
' tension values per stage into the results object. The wave routines fill the per-stage
' StressPoints arrays (uWaveX/uWaveY) of the same results object, and
' GenerateWaveTrapLoadForLateralAnalysis later reads those arrays, together with uFlowX/uFlowY, to
' build trapezoidal segment loads. So pressures must be passed to the stress points before trap
' loads are generated. For pile caps, each pile is first checked for shielding inside another
' pile's downstream wake zone before its flood pressures are computed.
Imports System.Drawing.Drawing2D
Imports TriangleNet.Voronoi.Legacy
Imports DeepEx
Imports GMap.NET.Internals
Imports TriangleNet.Algorithm
Imports netDxf.Entities
Imports TriangleNet.Geometry


Partial Module MOD_PileSettlementAnalysis
    Partial Class PileAnalysisCalculator
        ''' <summary>
        ''' Writes each step to the XML report and stores the results in RES at stage index MyN. The
        ''' design factor multiplies both shaft strengths, and the lower of the two products becomes
        ''' the allowable compression capacity.
        ''' </summary>
        Public Sub SetAxialStructuralCapacity_Helical(ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef MyN As Integer, ByRef HP() As Helical_Anchor, ByRef MyXL As MyXML_Result, ByRef RES As HelicalPileResults)
            Dim BreakingFS As Double
            ' A negative code index means no building code is selected, so the factor comes from
            ' the tieback settings instead.
            If HA.PileSTRcode >= 0 Then
                MyXL.Add_SimpleText("Allowable stress factor selected according to building code: " & PileSTRCodes(HA.PileSTRcode).Decribe)
                BreakingFS = PileSTRCodes(HA.PileSTRcode).ReturnDesignAlpha(1, DS.ProjectInfo, HP(SP.Index).Fy, SP, HP(SP.Index).Dp, 2, False, "f", "y", MyXL)
            Else
                ' Starts from the general setting; a stage-level user override, when enabled,
                ' replaces it.
                BreakingFS = HA.MyTB.AllSTR
                If DS.Stages(MyN).Use_UserTiebackSTRFS Then
                    BreakingFS = DS.Stages(MyN).FS_TiebackSTR
                End If
            End If
            MyXL.Add_SimpleEqual(GREEK_ALPHA, "DES.STR", CStr(Math.Round(BreakingFS, 3)), " design stress factor for structural section.")

            MyXL.Add_SimpleEqual("Q", "y.Shaft", CStr(Math.Round(HP(SP.Index).Qshaft, Project3D.GeneralInfo.RoundF)), Project3D.GeneralInfo.UnitF & ", shaft yield strength (without buckling)")
            MyXL.Add_SimpleEqual("Q", "ULT.Shaft", CStr(Math.Round(HP(SP.Index).QuT, Project3D.GeneralInfo.RoundF)), Project3D.GeneralInfo.UnitF & ", shaft ultimate strength (without buckling)")
            RES.PultSTR(MyN) = HP(SP.Index).Qshaft
            ' The second term scales ultimate strength by 0.5/0.6 (about 0.833). Example:
            ' Qshaft=100, QuT=150, factor 0.5 gives min(50, 150*0.5*0.833=62.5) = 50.
            RES.PallSTR(MyN) = Math.Min(HP(SP.Index).Qshaft * BreakingFS, HP(SP.Index).QuT * BreakingFS * 0.5 / 0.6)
            MyXL.Add_TwoParameterMultiply("P", "DES.CAP.STR.1", "Q", "y.Shaft", GREEK_ALPHA, "DES.STR", CStr(Math.Round(HP(SP.Index).Qshaft * BreakingFS, Project3D.GeneralInfo.RoundF)), Project3D.GeneralInfo.UnitF)
            MyXL.Add_TwoParameterMultiply("P", "DES.CAP.STR.2", "Q", "ULT.Shaft", "0.833 " & GREEK_ALPHA, "DES.STR", CStr(Math.Round(HP(SP.Index).QuT * BreakingFS * 0.5 / 0.6, Project3D.GeneralInfo.RoundF)), Project3D.GeneralInfo.UnitF & " (0.833 =5/6 approximate adjustment)")
            MyXL.Add_TwoParameterMinComma("P", "DES.CAP.STR", "P", "DES.CAP.STR.1", "P", "DES.CAP.STR.2", CStr(Math.Round(RES.PallSTR(MyN), Project3D.GeneralInfo.RoundF)), Project3D.GeneralInfo.UnitF)

            If HA.ExamineDesignLife Then
                ' Runs before the tension copy below, so the tension values take whatever this
                ' step leaves in the compression entries.
                CalculateCapacityDueToCorrosion(MyN, HP(SP.Index), MyXL, RES)
            End If

            ' Tension capacity is set equal to the compression capacity.
            RES.PultSTRtension(MyN) = RES.PultSTR(MyN)
            RES.PallSTRtension(MyN) = RES.PallSTR(MyN)
        End Sub
        ''' <summary>
        ''' Wave and flood loads are handled independently per active stage, so one stage can
        ''' receive both. Wave pressures are added onto stress-point arrays that are not reset here.
        ''' </summary>
        Public Sub CalculateWaveAndFlowPressuresForAllStagesSinglePile(ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef RES As HelicalPileResults)
            For L = 0 To DS.GetNumberOfStages
                If SP.IsActive(L) Then
                    ' A DesignMethod of zero or less means no wave design for the stage.
                    If DS.Stages(L).WaveSettings.DesignMethod > 0 Then
                        If Not DS.Stages(L).HelicalSettings.LateralAssume.IgnoreWaveLoads Then
                            Dim WR As New WaveResult
                            Dim factPWAVEas1 As Boolean = False
                            Dim MyCode As New General_SoilCode
                            DS.Return_TempUserCode(L, MyCode)
                            DS.Stages(L).WaveSettings.CalculateWavePressures(L, DS, SP, RES.MyXML(L), WR, factPWAVEas1, MyCode, False, 1.0)
                            ' A zero peak pressure means no wave profile, so the stress points are
                            ' left untouched.
                            If WR.P1max <> 0 Then
                                ' A load direction of 0 gives cos=1 and sin=0, so only the X
                                ' components receive wave load.
                                PassWaveResultsToHelicalPileResults(L, RES, WR, 0.0)
                            End If
                        End If
                    End If
                    ' A CalculationMode above zero enables flood loads. The pile is treated alone
                    ' here, so the flow angle and separation arguments are passed as zero.
                    If DS.Stages(L).FloodSettings.CalculationMode > 0 Then
                        Dim MyCode As New General_SoilCode
                        DS.Return_TempUserCode(L, MyCode)

                        Call MOD_FloodLoads.FloodLoadCalculatorASCE7.CalculateFloodPressuresOnPileElement(DS, L, SP, SP.X, SP.Y, RAD(SP.AnglePlan), RES, MyCode.S(0), False, 1.0, False, False, RES.MyXML(L), 0.0, 0.0, 0.0, 0.0)

                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Computes pile flood loads unless IgnorePiles is set, then side-wall flow loads when the
        ''' footing uses side walls. Both are skipped when the stage's flood mode is zero.
        ''' </summary>
        Public Sub CalculateFlowPressuresPileCapAllPiles(ByRef P3 As Project3D_Deep, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef F As Footing, ByRef FlowAngleRAD As Double, ByRef IgnorePiles As Boolean)
            If Not DS.Stages(MyN).FloodSettings.CalculationMode = 0 Then
                If Not IgnorePiles Then
                    For L = 0 To F.Piles.Count - 1
                        ' The loop index is passed as iSP so each pile skips itself when checking
                        ' shielding and neighbour distances.
                        CalculateFlowPressuresPileCapSinglePile(MyN, DS, F.Piles(L).MyPile.MyPile, F.Piles(L).MyPile.MyRes, F, FlowAngleRAD, L, P3)
                    Next
                End If

                If F.UseSideWalls Then
                    Dim MyCode As New General_SoilCode
                    DS.Return_TempUserCode(MyN, MyCode)
                    MOD_DeepCalculator.DeepCalculatorSimple.FlowCalculationsFooringSideWalls(MyN, F, DS, MyCode, False, 1.0)
                End If

            End If
        End Sub
        ''' <summary>
        ''' Uses the footing's pile list to account for neighbouring piles before calling the flood
        ''' pressure calculation with the flow angle.
        ''' </summary>
        Public Sub CalculateFlowPressuresPileCapSinglePile(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef RES As HelicalPileResults, ByRef F As Footing, ByRef FlowAngleRAD As Double, ByRef iSP As Integer, ByRef P3 As Project3D_Deep)
            If DS.Stages(MyN).FloodSettings.CalculationMode > 0 Then
                Dim MyCode As New General_SoilCode
                DS.Return_TempUserCode(MyN, MyCode)
                Dim minimumSEPARATIONdistance As Double = 0.0
                ' A shielded pile keeps a separation of zero. Only an unshielded pile gets a
                ' measured clear distance to its neighbours.
                If Not PileIsInFlowZoneOfAnotherPile(P3, SP, iSP, F.Piles, FlowAngleRAD, DS.ProjectInfo) Then
                    minimumSEPARATIONdistance = ClearDistanceBetweenPilesForWaterFlow(SP, iSP, F.Piles, DS.ProjectInfo, FlowAngleRAD, P3)
                End If

                Call MOD_FloodLoads.FloodLoadCalculatorASCE7.CalculateFloodPressuresOnPileElement(DS, MyN, SP, SP.X, SP.Y, RAD(SP.AnglePlan), RES, MyCode.S(0), False, 1.0, False, False, RES.MyXML(MyN), 0.0, (FlowAngleRAD), minimumSEPARATIONdistance, 0.0)

            End If
        End Sub
        ''' <summary>
        ''' Builds, for every other pile, a trapezoid that starts at that pile's centre with
        ''' half-width t/2 and widens at angShapeDEG per side over d*t downstream. It returns True
        ''' on the first trapezoid that contains SP's centre. Example t=0.5: length 15, far
        ''' half-width 0.25+15*tan30° ≈ 8.91, giving corners (0,±0.25) and (15,±8.91).
        ''' </summary>
        Public Function PileIsInFlowZoneOfAnotherPile(ByRef P3 As Project3D_Deep, ByRef SP As Helical_Pile, ByRef iSP As Integer, ByRef L As List(Of FootingPile), ByRef AngFlowRad As Double, ByRef MyI As ProjectInformation, Optional ByRef angShapeDEG As Double = 30) As Boolean
            For i = 0 To L.Count - 1
                If i <> iSP Then
                    Dim xX(3) As Double
                    Dim yY(3) As Double
                    ' t is the other pile's basic diameter, so the zone scales with the upstream
                    ' pile, not with SP.
                    Dim t As Double = L(i).MyPile.MyPile.GetDiameterBasic(0, MyI, P3.HelicalAnchors, P3.NonHelicalSections)
                    ' Zone length in diameters. This constant is separate from the spread angle
                    ' parameter.
                    Dim d As Double = 30

                    xX(0) = 0.0
                    xX(1) = d * t
                    xX(2) = xX(1)
                    xX(3) = xX(0)

                    yY(0) = t / 2
                    yY(1) = yY(0) + d * t * Math.Tan(RAD(angShapeDEG))
                    yY(2) = -yY(1)
                    yY(3) = -yY(0)

                    ' Rotation is about the origin before the shift, so the zone turns about the
                    ' upstream pile's centre.
                    If AngFlowRad <> 0.0 Then
                        Rotate_CoordinatesMult(xX, yY, 0, 0, AngFlowRad)
                    End If
                    Move_Coordinates(xX, yY, L(i).MyPile.X, L(i).MyPile.Y)

                    If PointInPolygon(xX, yY, SP.X, SP.Y) Then
                        Return True
                    End If

                End If
            Next

            Return False
        End Function
        ''' <summary>
        ''' Applies a two-part linear pressure profile: zero at ELTOP rising to P1max at ELMAX, then
        ''' P1max falling or rising to P2base at ELBOT. Pressure times the point's width gives load
        ''' per length. Values are added with +=, so repeated calls accumulate. Points outside
        ''' ELBOT..ELTOP are unchanged.
        ''' </summary>
        Public Sub PassWaveResultsToHelicalPileResults(ByRef MyN As Integer, ByRef WRES As HelicalPileResults, ByRef WAVERES As WaveResult, ByRef LoadDirectionRadX As Double)
            With WRES.StressPoints(MyN)
                For sp = 0 To .uWaveX.GetUpperBound(0)
                    If .Z(sp) <= WAVERES.ELTOP And .Z(sp) >= WAVERES.ELMAX Then
                        ' Example: ELTOP=10, ELMAX=8, P1max=20; a point at z=9 lies halfway and
                        ' gets 10.
                        Dim i As Double = Find_VALinBetweenX(.Z(sp), WAVERES.ELMAX, WAVERES.P1max, WAVERES.ELTOP, 0.0)
                        .uWaveX(sp) += .xWidth(sp) * i * Math.Cos(LoadDirectionRadX)
                        .uWaveY(sp) += .yWidth(sp) * i * Math.Sin(LoadDirectionRadX)

                    ElseIf .Z(sp) < WAVERES.ELMAX And .Z(sp) >= WAVERES.ELBOT Then
                        Dim i As Double = Find_VALinBetweenX(.Z(sp), WAVERES.ELBOT, WAVERES.P2base, WAVERES.ELMAX, WAVERES.P1max)
                        .uWaveX(sp) += .xWidth(sp) * i * Math.Cos(LoadDirectionRadX)
                        .uWaveY(sp) += .yWidth(sp) * i * Math.Sin(LoadDirectionRadX)

                    End If
                Next
            End With
        End Sub
        ''' <summary>
        ''' Unlike the method above, this clears all wave values first. It then stops at the first
        ''' point in array order whose effective vertical stress is positive, so only points before
        ''' it can carry wave load.
        ''' </summary>
        Public Sub PassWaveResultsToHelicalPileResultsStopAtVerticalStressGreaterThanZero(ByRef MyN As Integer, ByRef WRES As HelicalPileResults, ByRef WAVERES As WaveResult, ByRef LoadDirectionRadX As Double, UseMaxElevation As Boolean, ByRef MaxEL As Double)

            With WRES.StressPoints(MyN)
                For sp = 0 To .uWaveX.GetUpperBound(0)
                    .uWaveX(sp) = 0.0
                    .uWaveY(sp) = 0.0
                Next
                If Not UseMaxElevation Then
                    For sp = 0 To .uWaveX.GetUpperBound(0)
                        If .SVeff(sp) > 0 Then
                            .uWaveX(sp) = 0.0
                            .uWaveY(sp) = 0.0
                            ' Return leaves all later points at the zero set by the reset loop.
                            Return
                        End If
                        If .Z(sp) <= WAVERES.ELTOP And .Z(sp) >= WAVERES.ELMAX Then
                            Dim i As Double = Find_VALinBetweenX(.Z(sp), WAVERES.ELMAX, WAVERES.P1max, WAVERES.ELTOP, 0.0)
                            .uWaveX(sp) += .xWidth(sp) * i * Math.Cos(LoadDirectionRadX)
                            .uWaveY(sp) += .yWidth(sp) * i * Math.Sin(LoadDirectionRadX)

                        ElseIf .Z(sp) < WAVERES.ELMAX And .Z(sp) >= WAVERES.ELBOT Then
                            Dim i As Double = Find_VALinBetweenX(.Z(sp), WAVERES.ELBOT, WAVERES.P2base, WAVERES.ELMAX, WAVERES.P1max)
                            .uWaveX(sp) += .xWidth(sp) * i * Math.Cos(LoadDirectionRadX)
                            .uWaveY(sp) += .yWidth(sp) * i * Math.Sin(LoadDirectionRadX)
                        End If
                    Next
                Else
                    For sp = 0 To .uWaveX.GetUpperBound(0)
                        If .SVeff(sp) > 0 Then
                            .uWaveX(sp) = 0.0
                            .uWaveY(sp) = 0.0
                            Return
                        End If
                        ' With UseMaxElevation, points above MaxEL are skipped but do not stop the
                        ' loop.
                        If .Z(sp) <= MaxEL Then
                            If .Z(sp) <= WAVERES.ELTOP And .Z(sp) >= WAVERES.ELMAX Then
                                Dim i As Double = Find_VALinBetweenX(.Z(sp), WAVERES.ELMAX, WAVERES.P1max, WAVERES.ELTOP, 0.0)
                                .uWaveX(sp) += .xWidth(sp) * i * Math.Cos(LoadDirectionRadX)
                                .uWaveY(sp) += .yWidth(sp) * i * Math.Sin(LoadDirectionRadX)

                            ElseIf .Z(sp) < WAVERES.ELMAX And .Z(sp) >= WAVERES.ELBOT Then
                                Dim i As Double = Find_VALinBetweenX(.Z(sp), WAVERES.ELBOT, WAVERES.P2base, WAVERES.ELMAX, WAVERES.P1max)
                                .uWaveX(sp) += .xWidth(sp) * i * Math.Cos(LoadDirectionRadX)
                                .uWaveY(sp) += .yWidth(sp) * i * Math.Sin(LoadDirectionRadX)
                            End If
                        End If
                    Next
                End If

            End With
        End Sub

        ''' <summary>
        ''' Makes one trapezoid load per segment between consecutive stress nodes L-1 and L. Start
        ''' and end intensities are wave plus flow at each node. An inactive pile yields an empty
        ''' group.
        ''' </summary>
        Public Shared Function GenerateWaveTrapLoadForLateralAnalysis(ByRef STRP As StressPoint, ByRef SP As Helical_Pile, ByRef DS As DesignSection, ByRef MyN As Integer) As TrapLoadGroup
            Dim TG As New TrapLoadGroup
            If Not SP.IsActive(MyN) Then Return TG

            For L = 1 To STRP.uWaveX.GetUpperBound(0)
                Dim myTRAPLOad1 As New BasicLoadTrap
                myTRAPLOad1.Type = CaseEqLoadGroup.Wave
                myTRAPLOad1.ResetStages(DS.GetNumberOfStages)

                ' Only the end node is tested, so a segment whose end node is zero is dropped even
                ' if its start node carries load.
                If STRP.uWaveX(L) <> 0.0 Or STRP.uWaveY(L) <> 0.0 Or STRP.uFlowX(L) <> 0.0 Or STRP.uFlowY(L) <> 0.0 Then
                    myTRAPLOad1.IsActive(MyN) = True
                    myTRAPLOad1.name = "Wave node " & L
                    myTRAPLOad1.IsSameAllStages = False
                    myTRAPLOad1.Qxs(MyN) = STRP.uWaveX(L - 1) + STRP.uFlowX(L - 1)
                    myTRAPLOad1.Qxf(MyN) = STRP.uWaveX(L) + STRP.uFlowX(L)
                    myTRAPLOad1.Qys(MyN) = STRP.uWaveY(L - 1) + STRP.uFlowY(L - 1)
                    myTRAPLOad1.Qyf(MyN) = STRP.uWaveY(L) + STRP.uFlowY(L)
                    ' Positions are straight-line distances from node 0, which match distances
                    ' along the pile when the nodes are collinear.
                    Dim gLs As Double = DistanceBetweenStressNodes(0, L - 1, STRP)
                    Dim gLf As Double = DistanceBetweenStressNodes(0, L, STRP)
                    ArraySetVal(myTRAPLOad1.Li, gLs)
                    ArraySetVal(myTRAPLOad1.Lf, gLf)
                    TG.myLoads.Add(myTRAPLOad1)
                End If
            Next
            ' Combinations receives the same load objects, not copies.
            If Not TG.myLoads Is Nothing Then TG.Combinations.AddRange(TG.myLoads)
            Return TG
        End Function
        ''' <summary>
        ''' Euclidean 3D distance between two stress nodes.
        ''' </summary>
        Public Shared Function DistanceBetweenStressNodes(ByRef i1 As Integer, ByRef i2 As Integer, ByRef STRP As StressPoint) As Double
            Dim dx As Double = STRP.X(i2) - STRP.X(i1)
            Dim dy As Double = STRP.Y(i2) - STRP.Y(i1)
            Dim dz As Double = STRP.Z(i2) - STRP.Z(i1)
            Return Math.Sqrt(dx ^ 2 + dy ^ 2 + dz ^ 2)
        End Function
        ''' <summary>
        ''' For each other pile, takes the point returned by FindProjectionPointToLine from SP's
        ''' position and the flow direction. Among piles whose projection lies within SP's diameter
        ''' of SP, it returns the smallest distance from the pile to its projection, or 0 if none
        ''' qualifies.
        ''' </summary>
        Public Shared Function ClearDistanceBetweenPilesForWaterFlow(ByRef SP As Helical_Pile, ByRef iSP As Integer, ByRef L As List(Of FootingPile), ByRef MyI As ProjectInformation, ByRef flowDirectionRAD As Double, ByRef P3 As Project3D_Deep) As Double
            'find minimum distance
            Dim D As Double = SP.GetDiameterBasic(0, MyI, P3.HelicalAnchors, P3.NonHelicalSections)
            ' Starting value. A candidate distance must fall below 1000 to be recorded.
            Dim minDis As Double = 1000.0
            Dim lessDis As Boolean = False
            Dim resultDis As Double = 0.0

            For i = 0 To L.Count - 1
                If i <> iSP Then
                    Dim x As Double
                    Dim y As Double
                    If FindProjectionPointToLine(SP.Y, SP.X, flowDirectionRAD, L(i).MyPile.X, L(i).MyPile.Y, x, y) Then
                        If Math.Sqrt((SP.X - x) ^ 2 + (SP.Y - y) ^ 2) <= D Then
                            Dim myD As Double = Math.Sqrt((L(i).MyPile.X - x) ^ 2 + (L(i).MyPile.Y - y) ^ 2)
                            If myD < minDis Then
                                lessDis = True
                                minDis = myD
                            End If
                        End If
                    End If
                End If

            Next
            ' Without a qualifying pile the result stays 0, which is the same value a shielded
            ' pile gets from the caller.
            If lessDis Then resultDis = minDis

            Return resultDis
        End Function

    End Class


End Module
