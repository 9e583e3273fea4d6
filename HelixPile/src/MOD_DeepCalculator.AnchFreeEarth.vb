' Runs a free-earth analysis of a wall with one support level for a stage, and fills that stage's
' shear, moment, slope and deflection results and the support reaction. Anch_FreeEarth builds line
' loads and pressures and takes the moment above the support. It then asks i_MBot for the node
' below excavation where moments about the support balance, and turns the shear there into the
' support reaction. Shear and moment are then recomputed with that reaction applied, before toe
' safety, stiffness, slopes and deflections are found. Place_SupportReaction adjusts the reaction
' for an inclined wall and passes it to Place_SupportReaction_BASE, which scales it by spacing and
' angle and stores it on the support. Mtop_about_i and Mbot_about_i are separate helpers that sum
' moments about the support node from the loads above or below it.
Partial Module MOD_DeepCalculator
    Public Sub Anch_FreeEarth(ByVal MyN As Integer, ByRef MyW As WallResults, _
                                 ByRef MySP As Support, ByRef MyST As Stage, _
                                 ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, _
                                 ByVal Dr_Side As Integer, ByVal Rs_Side As Integer, _
                                 ByRef MyU As Integer, ByVal Windex As Integer, _
                                 ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, _
                                 ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, _
                                 ByRef StandardFactor As Double, ByRef EchoString As String, _
                                 ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, _
                                 ByRef MyXML As MyXML_Result, ByVal FSeffect As Double, _
                                 ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)

        ' Every node array here runs from 0 to Nd, so it holds Nd+1 values; node index grows
        ' downward, since elevation differences such as EL(iSP) - EL(i) are treated as positive
        ' below the support.
        Dim NumNodes As Integer = MyW.Nd()

        Dim SH() As Double = New Double(NumNodes) {}
        Dim SV() As Double = New Double(NumNodes) {}
        Dim QL() As Double = New Double(NumNodes) {}
        Dim M1() As Double = New Double(NumNodes) {}
        Dim maxx As Double

        Dim i, iSP, iExc, iBot, iSurfL As Integer
        Dim el_toe_req As Double
        Dim temp_wij As Double

        Dim QLcopy() As Double = New Double(NumNodes) {}


        'Introduced May 10, 2016
        Dim AN() As Double = New Double(NumNodes) {}
        Dim dX() As Double = New Double(NumNodes) {}
        Dim QD() As Double = New Double(NumNodes) {}

        Dim wij(NumNodes) As Double
        Dim wij_term2(NumNodes) As Double
        Dim Mbot As Double

        Dim Fx As Double

        Dim Mbot_for_sp As Boolean = False
        Dim CountBotMoment As Integer = 0

        Dim UseWaterForDR As Boolean

        UseWaterForDR = MOD_Stages.UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))

        ' QL and QLcopy start at zero; QLcopy is not written again in this routine before it goes
        ' to Place_CantDeflections.
        For i = 0 To NumNodes
            QLcopy(i) = 0
            QL(i) = 0
        Next

        iSurfL = MyST.SurfaceL.GetUpperBound(0)

        Dim WaveElevation As Double

        ' Water for the pressures sits at the lower of the last left surface point and the first
        ' right surface point; with UseElPass set, ELpass lowers it further when it is lower.
        WaveElevation = System.Math.Min(MyST.SurfaceL(iSurfL).Y, MyST.SurfaceR(0).Y)

        If Winst.UseElPass = True Then WaveElevation = Math.Min(WaveElevation, Winst.ELpass)

        ' iSP is the node at the support elevation, and iExc is this stage's excavation node; both
        ' bound the moment searches below.
        iSP = MOD_Walls.Find_iAtEL(MyW, MySP.Z)

        iExc = MyW.RES.iExc(MyN)

        '***Started Redesign
        Call Place_LineLoadQ(MyN, QD, MyW, MyST, MyGWT, MyB, WaveElevation, Dr_Side, Windex, DS, TempUserCode, SoilCase1, _
        UseStandardFactorB, StandardFactor, EchoString, MySpaceS)

        ' The line loads now in QD are copied to row MyN of MyW.QL before QD is changed by the
        ' support reaction later on.
        Call Array_TransferSingleRowToDoubleArray(QD, MyW.QL, MyN)


        Dim UseNAVF As Boolean
        UseNAVF = False

        ' Undrained analysis mode 3 sets UseNAVF, which goes to the pressure routine and to the
        ' toe check.
        If MyST.UndrainedAnalysis = 3 Then
            UseNAVF = True
        End If

        Dim P_D As Double = 1
        Dim P_R As Double = 1
        Dim WaterFS As Double
        Dim P_Flood As Double

        WaterFS = TempUserCode.S(SoilCase1).ReturnWaveFactorUnfavorable(MyST.Water.WavesAreFloodLoads, MyST.FloodSettings.IsCoastal)
        P_Flood = TempUserCode.S(SoilCase1).ReturnFloodWallFactor(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)
        ' Because P_D starts at 1 and takes the minimum, the driving water factor is WaterFS
        ' capped at 1, e.g. 1.2 gives 1 and 0.9 gives 0.9.
        P_D = System.Math.Min(WaterFS, P_D)
        P_R = TempUserCode.S(SoilCase1).ReturnFloodWallFactorResisting(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)

        Dim iPoint_for_Water As Integer
        iPoint_for_Water = ReturnIgnorePointForFHWAwater(MyST, MyW, MyN)

        '*** 12/5/2023
        Place_TotalPres(MyN, MyW, wij, wij_term2, WaveElevation, Dr_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, _
                        UseWaterForDR, UseNAVF, WaterFS, P_D, P_Flood, P_R, iPoint_for_Water)
        ' wij and wij_term2 now hold the pressures from Place_TotalPres; every later shear,
        ' moment, toe and deflection step in this routine reads them.
        Pass_WL_ToWall(MyW, MyN, wij, wij_term2)

        ' This first pass has no reaction in QD yet, so M1(iSP) is the moment at the support from
        ' loads above it, the moment that i_MBot must balance below.
        Call Place_Shear(MyN, MyW, SH, SV, wij, wij_term2, QD, QL, Winst)
        'NO FS Toe, free earth, single support only
        Mbot = Place_Moment(MyN, MyW, M1, SH, SV, wij, wij_term2, QD, Winst)
        maxx = M1(iSP)

        If OptRecordXML Then

            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Free earth analysis of wall with single support level for stage: " & MyST.Name)
            MyXML.Add_SimpleEqual("Consider moment balance about support at elevation El", "sp", Math.Round(MySP.Z, 3), P3.GeneralInfo.UnitL)
            MyXML.Add_SimpleEqual("M", "top", Math.Round(maxx, P3.GeneralInfo.RoundM), P3.GeneralInfo.UnitM & " moment above support.")

        End If

        ' CountBotMoment is always 0 at this point, so i_MBot runs once per call, starting from
        ' maxx.
        If CountBotMoment = 0 Then
            iBot = i_MBot(iSP, iExc, MyW, QD, wij, wij_term2, maxx, Dr_Side)
            CountBotMoment = CountBotMoment + 1
        End If

        'Are top and bottom wall point attached to the support?  If so, there is no spacing associated with it
        'This should, probably, be placed in the Place_Shear or the Place_Moment routine.
        Try
            If MySP.WallIndexEnd < 0 Then
                Fx = Fx * Math.Cos(MySP.Angle * Math.PI / 180) / Math.Abs(Math.Cos(MySP.Angle * Math.PI / 180))
            End If
        Catch ex As Exception
        End Try

        Dim excLevel As Double
        ' A strut, or a cantilever support with the right wall in use, that runs to a wall of
        ' higher index and sits at or below excavation level does not get its reaction placed on
        ' the support below.
        If (MySP.Type = supportTypeEnum.Strut Or _
            (MySP.Type = supportTypeEnum.Cantilever And DS.UseRightWall = True)) AndAlso MySP.WallIndexEnd > MySP.WallIndex Then
            excLevel = MyST.GetExcavationLevel
            If MySP.Z <= excLevel Then
                Mbot_for_sp = True
            End If
        End If


        ' No balance node was found: the stage is marked failed, ReqToe is -1, and the whole shear
        ' at the wall bottom, SH(Nd), is taken as the support reaction.
        If iBot < 0 Then
            MyST.HasFailed = True
            Fx = SH(MyW.Nd)

            MyST.ReqToe = -1.0

            ' Subtracting Fx at iSP enters the reaction into the load vector, so the second shear
            ' and moment pass below includes it.
            QD(iSP) = QD(iSP) - Fx
            If OptRecordXML Then
                MyXML.Add_SimpleText("Wall embedment is not adequate, wall appears to fail.")
            End If
            If Mbot_for_sp = False Then Place_SupportReaction(MyN, MySP, MyW.S, Fx, Dr_Side, Windex, OptRecordXML, MyXML, FSeffect, Winst, DS.ProjectInfo)

        Else
            MyST.HasFailed = False
            Fx = SH(iBot)
            QD(iSP) = QD(iSP) - Fx

            ' Required toe is the depth from excavation to the balance node, e.g. EL(iExc) = 10
            ' and EL(iBot) = 4 give 6.
            MyST.ReqToe = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(iBot)

            If OptRecordXML Then
                MyXML.Add_SimpleEqual("EL", "toe.FS=1.0", Math.Round(MyW.RES.EL(iBot), 3), P3.GeneralInfo.UnitL & " (elevation where FS=1.0 is obtained)")
                MyXML.Add_TwoParameterAdd("L", "toe.FS=1.0", "EL", "subgrade", "EL", "FS=1.0", Math.Round(MyST.ReqToe, 3), P3.GeneralInfo.UnitL)
            End If
            If Mbot_for_sp = False Then
                Place_SupportReaction(MyN, MySP, MyW.S, Fx, Dr_Side, Windex, OptRecordXML, MyXML, FSeffect, Winst, DS.ProjectInfo)
            End If
        End If

        ' Second pass with the reaction in QD; on success the results below iBot are then cleared.
        Call Place_Shear(MyN, MyW, SH, SV, wij, wij_term2, QD, QL, Winst)
        Mbot = Place_Moment(MyN, MyW, M1, SH, SV, wij, wij_term2, QD, Winst)

        ' Recorrect_Fixed_FEM_M gets the support and balance nodes and the negated support moment
        ' from this second pass.
        If MyST.HasFailed = False Then
            '*** 12/8/2023
            Recorrect_Fixed_FEM_M(M1, MyW, iSP, iBot, -M1(iSP), 0.0)
        End If

        ' Moment, SV and SH are set to 0 over the range iBot to Nd; SH(iBot) is saved before and
        ' restored after, so the shear that gave the reaction stays at the toe node.
        If MyST.HasFailed = False Then
            Set_Value(0, iBot, MyW.Nd, M1)
            Set_Value(0, iBot, MyW.Nd, SV)
            temp_wij = SH(iBot)
            Set_Value(0, iBot, MyW.Nd, SH)
            SH(iBot) = temp_wij
        End If

        ' Below excavation only moments of one sign are kept: with Dr_Side = -1 positive values
        ' become 0, with Dr_Side = 1 negative values become 0.
        If MyST.HasFailed = False Then
            If Dr_Side = -1 Then
                For i = MyW.RES.iExc(MyN) + 1 To MyW.Nd
                    If M1(i) > 0 Then M1(i) = 0
                Next i
            End If
            If Dr_Side = 1 Then
                For i = MyW.RES.iExc(MyN) + 1 To MyW.Nd
                    If M1(i) < 0 Then M1(i) = 0
                Next i
            End If
        End If

        ' Pressures below the balance node are cleared, together with wij_term2 at iBot itself, so
        ' slope and deflection steps see no load past the toe; this is skipped when iBot is within
        ' one node of the bottom.
        If MyST.HasFailed = False Then
            If iBot + 1 < MyW.Nd Then
                wij_term2(iBot) = 0
                For i = (iBot + 1) To MyW.Nd()
                    wij(i) = 0
                    wij_term2(i) = 0
                Next
            End If
        End If

        ' Toe safety uses the rotation method only, so ToeFSpas is set to 1; any exception in this
        ' block is discarded, and assignments made before it remain.
        Try
            MyST.Use_FS_PAS = False
            MyST.Use_FS_ROT = True
            MyST.ToeFS = FS_Toe_MULTI(MyN, MyW, _
                                                    MyST, Dr_Side, _
                                                          iSP, QD, MyW.RES.EL(MyW.RES.iExc(MyN)), _
                                                    el_toe_req, _
                                                    TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, _
                                                    UseWaterForDR, _
                                                    MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, -maxx, _
                                                    EchoString, MySpaceS, _
                                                    OptRecordXML, MyXML, UseNAVF, Winst, _
                                                    DS.ProjectInfo, 0.0)
            MyST.ReqToe = el_toe_req
            MyST.ToeFSrot = MyST.ToeFS
            MyST.ToeFSpas = 1

        Catch ex As Exception
        End Try

        ' Wall stiffness is set up from the final moments before slopes and deflections are taken
        ' from them.
        MOD_Walls.SetUpWallEI(MyW, MyN, M1, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)

        'Go ahead and place the Cant.
        Call Place_CantSlope(MyN, MyW, AN, M1, SH, SV, wij, wij_term2, QD, DS.ProjectInfo, Winst)
        Call Place_CantDeflections(MyN, MyW, dX, QLcopy, AN, M1, SH, SV, wij, wij_term2, QD, DS.ProjectInfo, Winst)

        ' On success, deflections are realigned between the support and balance nodes when the
        ' support lies above iBot.
        If MyST.HasFailed = False Then
            '*** 12/14/2023
            If iSP < iBot Then Call Reallign_DX(MyN, MyW, iBot, iSP, dX, 0.0, 0.0, False, True, False)
        Else
            ' On failure, every deflection is shifted by dX(iSP), with el_toe_req reused as the
            ' holder, so the support node has zero deflection, e.g. dX(iSP) = 0.3 turns 0.5 into
            ' 0.2.
            el_toe_req = dX(iSP)
            For i = 0 To MyW.Nd
                dX(i) = dX(i) - el_toe_req
            Next i

        End If


        ' Final node values are stored in column MyN of the wall result arrays.
        For i = 0 To MyW.Nd
            MyW.RES.M(i, MyN) = M1(i)
            MyW.RES.VI(i, MyN) = SH(i)
            MyW.RES.VJ(i, MyN) = SV(i)
            MyW.an(i, MyN) = AN(i)
            MyW.dx(i, MyN) = dX(i)
        Next i

        'Change beginning of 2025, now case of cantilever deflections sent here
        If MyST.HasFailed = False AndAlso MyST.CALTRANS_Settings.UseCantileverDeflectionMethod Then
            ' Only for a balanced wall with the cantilever deflection method are displacements
            ' adjusted after they have been stored.
            MOD_Walls.CALTRANS_AdjustAnchWallDisplacements(MyST, MyW, Dr_Side, iSP, MyN)
        End If


    End Sub

    Public Function ReturnIgnorePointForFHWAwater(ByRef ST As Stage, ByRef w As WallResults, ByRef MyN As Integer) As Integer
        ' Only drive pressure method 6 with water thrust in the trapezoid gives a node; otherwise
        ' -1 is returned.
        If ST.Drive_PressureMethod <> 6 Then Return -1
        If ST.FHWA_UseWaterThrustInTrapezoid = False Then Return -1
        ' The node is found at the higher of the excavation level and the active wall bottom.
        Return MOD_Walls.Find_iAtEL(w.RES.EL, Math.Max(ST.GetExcavationLevel, ST.WallBottomActive))
    End Function

    ''' <summary>
    ''' Returns the node below excavation where the moment about the support, starting at Mtop and
    ''' reduced by each segment load, first reaches the opposite sign; -1 when no such node exists.
    ''' </summary>
    Public Function i_MBot(ByVal iSP As Integer, ByVal iExc As Integer, _
                            ByRef MyW As WallResults, _
                            ByRef QL() As Double, _
                            ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, _
                            ByVal DR_Side As Integer) As Integer

        'find the location above which the pile is fixed, i_MBot

        Dim i As Integer
        Dim last_shear_above As Double
        Dim b As Integer
        Dim Mbot As Double
        Dim X1, X2 As Double
        Dim top As Boolean

        i_MBot = -1 'initialize variable

        b = wi.GetUpperBound(0)

        Mbot = Mtop
        ' A support at the last node has nothing below it, so -1 is returned.
        If iSP = MyW.RES.EL.GetUpperBound(0) Then
            i_MBot = -1

            Exit Function 'You are the last point nothing below should be examined.
        End If

        ' First pass covers the segments from the support down to excavation and only builds up
        ' the moment.
        For i = iSP To iExc - 1

            X1 = MyW.RES.EL(iSP) - MyW.RES.EL(i)
            X2 = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
            last_shear_above = Mbot
            ' Each segment between nodes i and i+1 is a trapezoid: wj(i) at its upper end and
            ' wi(i+1) at its lower end. The rectangle acts at X1+X2/2 below the support and the
            ' triangle at X1+2X2/3. E.g. wj=2, wi=4, X1=3, X2=1 subtract 7 + 3.667 = 10.667.
            Mbot = Mbot - (wj(i) * X2 * (X1 + X2 / 2) + 0.5 * (wi(i + 1) - wj(i)) * X2 * (X1 + 2 * X2 / 3))
            ' Line load at node i+1 acts at its full distance X1+X2 from the support.
            Mbot = Mbot - QL(i + 1) * (X1 + X2) 'include the effect of any lineload acting on the subsurface

        Next
        ' top marks that the moment has reached the driving sign (at most 0 for Dr_Side = -1, at
        ' least 0 for Dr_Side = 1); a balance point is sought only after that.
        top = False
        If DR_Side = -1 Then
            If Mbot <= 0 Then top = True
        Else
            If Mbot >= 0 Then top = True
        End If


        ' Second pass continues below excavation, or below the support if it is deeper.
        For i = Math.Max(iExc, iSP) To b - 1
            X1 = MyW.RES.EL(iSP) - MyW.RES.EL(i)
            X2 = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
            last_shear_above = Mbot
            Mbot = Mbot - (wj(i) * X2 * (X1 + X2 / 2) + 0.5 * (wi(i + 1) - wj(i)) * X2 * (X1 + 2 * X2 / 3))
            Mbot = Mbot - QL(i + 1) * (X1 + X2) 'include the effect of any lineload acting on the subsurface
            If top = True Then
                If i <= iExc Then Continue For
                If DR_Side = -1 Then
                    If Mbot >= 0 Then
                        ' Of the two nodes around the sign change, the one with the smaller moment
                        ' is chosen, e.g. last -2 and now 5 picks i.
                        If Math.Abs(last_shear_above) < Math.Abs(Mbot) Then
                            i_MBot = i
                        Else
                            i_MBot = i + 1
                        End If
                        Exit Function
                    End If

                ElseIf DR_Side = 1 Then
                    If Mbot <= 0 Then
                        If Math.Abs(last_shear_above) < Math.Abs(Mbot) Then
                            i_MBot = i
                        Else
                            i_MBot = i + 1
                        End If
                        Exit Function
                    End If
                End If
            Else
                If DR_Side = -1 Then
                    If Mbot <= 0 Then top = True
                Else
                    If Mbot >= 0 Then top = True
                End If
            End If
        Next

        ' Reached only when the second pass found nothing: the sum restarts from Mtop at the
        ' support, with no check that the driving sign was reached first.
        b = wi.GetUpperBound(0)
        Mbot = Mtop
        For i = iSP To b - 1

            X1 = MyW.RES.EL(iSP) - MyW.RES.EL(i)
            X2 = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
            last_shear_above = Mbot
            Mbot = Mbot - (wj(i) * X2 * (X1 + X2 / 2) + 0.5 * (wi(i + 1) - wj(i)) * X2 * (X1 + 2 * X2 / 3))
            Mbot = Mbot - QL(i + 1) * (X1 + X2) 'include the effect of any lineload acting on the subsurface

            ' Nodes at or above excavation still add their load but cannot be chosen.
            If i <= iExc Then Continue For

            If DR_Side = -1 Then
                ' Both branches give i+1, so the node below the sign change is returned.
                If Mbot >= 0 Then
                    If Math.Abs(last_shear_above) < Math.Abs(Mbot) Then
                        i_MBot = i + 1
                    Else
                        i_MBot = i + 1
                    End If
                    Exit For
                End If
            ElseIf DR_Side = 1 Then
                If Mbot <= 0 Then
                    If Math.Abs(last_shear_above) < Math.Abs(Mbot) Then
                        i_MBot = i + 1
                    Else
                        i_MBot = i + 1
                    End If
                    Exit For
                End If
            End If

        Next
        ' Stays -1 when the moment never reaches the opposite sign.
        Return i_MBot

    End Function


    ''' <summary>
    ''' Adds to Mtop the moment about node iSP of the pressures and line loads between node i0 and
    ''' the support; lever arms are positive, measured upward from the support.
    ''' </summary>
    Public Function Mtop_about_i(ByVal iSP As Integer, ByVal i0 As Integer, _
                            ByRef MyW As WallResults, _
                            ByRef QL() As Double, _
                            ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, _
                            ByVal DR_Side As Integer, ByRef MyWi As WallInstance) As Double
        'Note if you are using the netpressure to even to calculate which is needed, do NOT provide
        '0.25*WallWidth to the wij values, they are not raw pressures.

        Dim i, b As Integer
        Dim VBAR As Double
        Dim dxB, dxT As Double

        b = wi.GetUpperBound(0)

        If MyWi.WallIsInclined Then
            ' For an inclined wall each elevation difference is divided by the value returned by
            ' ReturnWallInclinedCosSine.
            Dim C As Double = 1 / ReturnWallInclinedCosSine(MyWi)
            For i = i0 To iSP - 1
                dxT = (MyW.RES.EL(i) - MyW.RES.EL(iSP)) * C
                dxB = (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * C
                VBAR = (dxB * (wj(i)) * (dxT - dxB / 2) + 0.5 * (wi(i + 1) - wj(i)) * dxB * (dxT - 2 * dxB / 3))
                Mtop = Mtop + VBAR

                'include the effect of any lineload acting on the subsurface from i=1 (second value of i) down to iSP
                Mtop = Mtop + QL(i) * dxT
            Next
        Else
            For i = i0 To iSP - 1
                dxT = MyW.RES.EL(i) - MyW.RES.EL(iSP)
                dxB = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
                ' Rectangle acts at dxT - dxB/2 and triangle at dxT - 2dxB/3, e.g. EL(i)=12,
                ' EL(i+1)=11, EL(iSP)=10 give levers 1.5 and 1.333.
                VBAR = (dxB * (wj(i)) * (dxT - dxB / 2) + 0.5 * (wi(i + 1) - wj(i)) * dxB * (dxT - 2 * dxB / 3))
                Mtop = Mtop + VBAR

                'include the effect of any lineload acting on the subsurface from i=1 (second value of i) down to iSP
                Mtop = Mtop + QL(i) * dxT
            Next
        End If

        Return Mtop

    End Function

    ''' <summary>
    ''' Same sum as Mtop_about_i, but over segments from the support down to node i0 starting from
    ''' Mtop; dxT is zero or negative there, so these loads add with negative lever arms.
    ''' </summary>
    Public Function Mbot_about_i(ByVal iSP As Integer, ByVal i0 As Integer, _
                            ByRef MyW As WallResults, _
                            ByRef QL() As Double, _
                            ByRef wi() As Double, ByVal wj() As Double, _
                            ByVal Mtop As Double, _
                            ByVal DR_Side As Integer, ByRef MyWinst As WallInstance) As Double

        'Note if you are using the netpressure to even to calculate which is needed, do NOT provide
        '0.25*WallWidth to the wij values, they are not raw pressures.

        Dim i, b As Integer
        Dim VBAR As Double
        Dim dxB, dxT As Double
        Dim Mbot As Double

        b = wi.GetUpperBound(0)

        If MyWinst.WallIsInclined Then
            Dim C As Double = 1 / ReturnWallInclinedCosSine(MyWinst)
            Mbot = Mtop
            For i = iSP To i0 - 1
                dxT = C * (MyW.RES.EL(i) - MyW.RES.EL(iSP))
                dxB = C * (MyW.RES.EL(i) - MyW.RES.EL(i + 1))
                VBAR = (dxB * (wj(i)) * (dxT - dxB / 2) + 0.5 * (wi(i + 1) - wj(i)) * dxB * (dxT - 2 * dxB / 3))
                Mbot = Mbot + VBAR

                'include the effect of any lineload acting on the subsurface from i=1 (second value of i) down to iSP
                Mbot = Mbot + QL(i) * dxT
            Next
        Else
            Mbot = Mtop
            For i = iSP To i0 - 1
                dxT = MyW.RES.EL(i) - MyW.RES.EL(iSP)
                dxB = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
                ' E.g. EL(iSP)=10, EL(i)=8, EL(i+1)=7 give dxT=-2 and dxB=1, so the rectangle
                ' lever is -2.5, reaching the segment midpoint at 7.5.
                VBAR = (dxB * (wj(i)) * (dxT - dxB / 2) + 0.5 * (wi(i + 1) - wj(i)) * dxB * (dxT - 2 * dxB / 3))
                Mbot = Mbot + VBAR

                'include the effect of any lineload acting on the subsurface from i=1 (second value of i) down to iSP
                Mbot = Mbot + QL(i) * dxT
            Next
        End If

        Return Mbot

    End Function

    ''' <summary>
    ''' Fx comes in along the wall; an inclined wall divides it by cos(BetaWall) before the shared
    ''' routine scales it and stores it.
    ''' </summary>
    Public Sub Place_SupportReaction(ByVal MyN As Integer, ByRef MySP As Support, _
                                                ByVal WallSpace As Double, _
                                                ByVal FX As Double, _
                                                ByVal xDir As Integer, ByVal Windex As Integer, _
                                                ByRef OptRecordXML As Boolean, _
                                                ByRef MyXML As MyXML_Result, _
                                                ByVal FSeffect As Double, _
                                                ByRef MyW As WallInstance, ByRef MyI As ProjectInformation)
        Dim SP_Reaction As Double
        SP_Reaction = FX


        If MyW.WallIsInclined = True Then
            If MyW.WallIsInclined Then
                SP_Reaction = SP_Reaction * (1 / Math.Cos(RAD(MyW.BetaWall)))
            End If
        End If

        Place_SupportReaction_BASE(MyN, MySP, WallSpace, SP_Reaction, xDir, Windex, OptRecordXML, MyXML, FSeffect, MyI)


    End Sub

    Public Sub Place_SupportReaction_BASE(ByVal MyN As Integer, ByRef MySP As Support, _
                                            ByVal WallSpace As Double, _
                                            ByVal FX As Double, _
                                            ByVal xDir As Integer, ByVal Windex As Integer, _
                                            ByRef OptRecordXML As Boolean, _
                                            ByRef MyXML As MyXML_Result, _
                                            ByVal FSeffect As Double, ByRef MyI As ProjectInformation)

        '********************************************************************************************
        'Place the support reaction into the MySP.FxST or MySP.FxEND.  This defines the support reaction for drawing routines.
        '
        'Inputs
        'MyN            the stage being considered
        'MySP           the support object of interest
        'WallSpace      the spacing of the wall the support is attached to
        'FX             the support reaction for the wall MUST be for WallSpace defined above IF sloped support and incline wall then F=F_ASD*Cos(MyW.betawall*pi/180)
        '
        Dim SupportReaction As Double

        ' Kdirect sets the reaction sign by support type; a type not listed, or type 6 with a
        ' Position other than -1, 0 or 1, leaves it 0, so the stored reaction is 0.
        Dim Kdirect As Integer = 0

        Select Case MySP.Type
            Case supportTypeEnum.Strut, 8, 9, 10
                Kdirect = 1
            Case supportTypeEnum.Cantilever
                Kdirect = -1
            Case 2, 7
                Kdirect = -1
            Case 3
                Kdirect = -1
                Select Case MySP.Angle
                    Case 0.0
                        Kdirect = -1
                    Case 180.0
                        Kdirect = -1
                    Case -180.0
                        Kdirect = -1
                End Select
            Case 4
                Kdirect = 1
            Case 5
                Kdirect = -1
            Case 6
                Select Case MySP.Position
                    Case -1
                        Kdirect = 1
                    Case 0
                        Kdirect = 1
                    Case 1
                        Kdirect = 1
                End Select
            Case Else
        End Select

        '*** 12/15/2023
        If MySP.Type = supportTypeEnum.Strut Then
            If MySP.WallIndexEnd > MySP.WallIndex Then
                Kdirect *= -1
            End If
        End If

        ' Reaction per support is scaled by support spacing over wall spacing and divided by the
        ' cosine of the support angle, e.g. FX=10, S=3, WallSpace=2, angle 60 give 30.
        SupportReaction = Kdirect * FX * MySP.S / WallSpace / Math.Cos(MySP.Angle * Math.PI / 180)

        If OptRecordXML Then
            MyXML.Add_FractionTwoByTwo("Support reaction F", "support.El(" & Math.Round(MySP.Z, 3) & ")", "F", "x", "", "S", "support", "", "S", "wall", "", "cos(" & Mod_Math.GREEK_ALPHA & ")", "", "", Math.Round(SupportReaction, MyI.RoundF), MyI.UnitF & " where:")
            MyXML.Add_SimpleEqual("S", "support", Math.Round(MySP.S, 3), MyI.UnitL & " (horizontal support spacing)")
            MyXML.Add_SimpleEqual("S", "wall", Math.Round(WallSpace, 3), MyI.UnitL & " (horizontal wall spacing, i.e. soldier pile spacing)")
            MyXML.Add_SimpleEqual("F", "x", Math.Round(FX, MyI.RoundF), MyI.UnitF & " (horizontal support reaction acting over wall spacing)")
            MyXML.Add_SimpleEqual(Mod_Math.GREEK_ALPHA, "", Math.Round(MySP.Angle, 3), " support angle from horizontal.")
            MyXML.Add_SimpleEqual("Linear support reaction F", "support.El(" & Math.Round(MySP.Z, 3) & ")", Math.Round(SupportReaction / MySP.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
        End If

        ' FSeffect scales the reaction only when it is positive and not 1, so 0 or a negative
        ' value leaves it unchanged.
        If FSeffect <> 1.0 And FSeffect > 0 Then
            SupportReaction = SupportReaction * FSeffect
            If OptRecordXML Then
                MyXML.Add_TwoParameterMultiply("Support reaction F", "support.El(" & Math.Round(MySP.Z, 3) & ")", "F", "original", Math.Round(FSeffect, 3), " ", Math.Round(SupportReaction / MySP.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
            End If
        End If


        ' The value is stored at the start, the end or both, depending on which support end is
        ' attached to this wall.
        If MySP.WallIndex = Windex Then
            MySP.FxST(MyN) = SupportReaction
        End If

        If MySP.WallIndexEnd = Windex Then
            MySP.FxEND(MyN) = SupportReaction
        End If


        ' An end attached to no wall (-1) clears the start value; an unattached far end copies the
        ' start value into Fx and clears FxEND.
        If MySP.WallIndex = -1 Then MySP.FxST(MyN) = 0.0
        If MySP.WallIndexEnd = -1 Then
            MySP.Fx(MyN) = MySP.FxST(MyN)
            MySP.FxEND(MyN) = 0.0
        End If

    End Sub

End Module
