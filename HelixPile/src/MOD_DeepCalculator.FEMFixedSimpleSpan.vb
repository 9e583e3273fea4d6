' Solves one wall for stage MyN as a continuous beam on its lateral supports, then stores its
' shears, moments, deflections and toe safety factors. The supports that count are gathered,
' mapped to wall nodes, merged where several share a node, and ordered from top to bottom. They
' are cut off at the excavation node, which becomes the bottom node of the beam. Distributed loads
' and pressures are placed on the node arrays qQ, X_deflect and Y_deflect, which every later
' helper reads. Fixed-end moments per span are balanced by moment distribution, and statics turns
' them into node reactions that are written to the supports. Shear, moment, stiffness and
' deflection routines then run in that order, followed by the toe checks that set MyST.ToeFS and
' MyST.HasFailed.
Option Strict Off
Option Explicit On

Partial Module MOD_DeepCalculator
    '---------------------------------------------------------------------------------------------------------------------------
    Public Sub FEM_Solution_Fixed_SimpleSpan(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support),
                                                       ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal DR_Side As Integer, ByVal RS_Side As Integer,
                                                       ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection,
                                                       ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean,
                                                       ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                                                       ByVal FSeffectActions As Double, ByRef MySoils As List(Of Soil), ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
        '----------------------------------------------------------------------------------------------------------------------------
        Dim i As Integer
        Dim j As Integer
        Dim kk As Integer
        Dim jj As Integer

        Dim iSupportAtEL() As Integer
        Dim iSupport() As Integer
        Dim iSupportIndex(,) As Double
        Dim nSupportNum As Integer = -1
        Dim iTemp3() As Integer
        Dim iSupportsPerEl() As Integer
        Dim NodeDesignMOM As Integer
        Dim i1 As Integer
        Dim i2 As Integer
        Dim iTemp As Integer
        Dim ELTemp As Double
        Dim mystr As String = ""
        Dim SupportREACT As Double
        Dim DR_EL As Double
        Dim iExc As Integer

        Dim U2 As Integer
        Dim Num1 As Integer
        Dim Vi() As Double, Vj() As Double, Mi() As Double, qQ() As Double, qA() As Double
        Dim X_deflect() As Double
        Dim Y_deflect() As Double
        Dim DoPass As Boolean
        Dim IY1 As Double
        Dim MR As Double

        Dim MTOP As Double
        Dim MBT() As Double, MBM() As Double, MBVI() As Double, MBVJ() As Double, MBVIsoil() As Double, MBVJsoil() As Double
        Dim dXT() As Double
        Dim MK() As Double, MK_Total() As Double
        Dim V_LeverArm As Double, dM1 As Double, MQ() As Double

        Dim temp1 As Double
        Dim bb() As Double, aa() As Double
        Dim Lj() As Double
        Dim SupportEL() As Double
        Dim CantMom() As Double
        Dim CANT_SLOPE() As Double
        Dim CANT_DEFLECT() As Double
        Dim CANT_SLOPE_TOTAL() As Double
        Dim CANT_DEFLECT_TOTAL() As Double
        Dim PasM As Double
        Dim NotMySoilCode As Boolean = UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
        Dim DoUndrained As Boolean = False
        Dim FloodFactorDRsimple As Double
        Dim IgnorePointForFHWAwater As Integer
        Dim Toebearing As Double
        Dim FloodFactorDRfliud As Double
        Dim FloodFactorRESfliud As Double
        Dim FloodWallFactor As Double

        ' Each toe factor starts at 1000 so a check that is switched off or skipped leaves it well
        ' above the failure limit of 1 tested near the end.
        MyST.ToeFSpas = 1000.0#
        MyST.ToeFSrot = 1000.0#
        MyST.ToeFSembed = 1000.0#
        MyST.ToeFS = 1000.0#

        '----------------------------------------------------  REACTIONS , NODES AT WHICH SUPPORTS ARE LOCATED
        For i = 0 To MySP.Count - 1
            ' A support is left out of the beam if its angle is from 80 to 100 inclusive, if it is
            ' inactive in stage MyN, or if neither of its ends is on wall Windex.
            If (MySP(i).Angle >= 80) And MySP(i).Angle <= 100 Then GoTo skipper
            If Not MySP(i).IsActive(MyN) Then GoTo skipper
            If (MySP(i).WallIndex <> Windex) And (MySP(i).WallIndexEnd <> Windex) Then GoTo skipper

            ' nSupportNum starts at -1 and holds the upper index of the collected supports. If it
            ' is still -1, the whole solution block further down is skipped and only the placed
            ' loads and the 1000 factors remain.
            nSupportNum = nSupportNum + 1

            ReDim Preserve iSupportAtEL(nSupportNum)
            ReDim Preserve iSupport(nSupportNum)
            ' input INDEX for Reactions
            ' input iSupportAtEL is (Nw) array which holds EL for Supports/Reactions from max to min
            iSupportAtEL(nSupportNum) = Find_iAtEL(MyW, MySP(i).Z)
            ELTemp = MyW.RES.EL(iSupportAtEL(nSupportNum))
            iSupport(nSupportNum) = i
            mystr = mystr & CStr(i) & " ," & CStr(iSupportAtEL(nSupportNum)) & Chr(13) & Chr(10)
skipper:
        Next i

        ' sort them from to max, find  number of supports at each EL
        MyST.ToeFS_CALC_TYPE = nSupportNum + 1
        ' iTemp3 is a copy of the support nodes that is reduced to unique node indices, keeping
        ' the order of first occurrence.
        ReDim iTemp3(nSupportNum)
        For i = 0 To nSupportNum
            iTemp3(i) = iSupportAtEL(i)
        Next
' On each duplicate the tail shifts left one slot, the array shrinks by one and the scan restarts.
' Example: nodes {5,12,5,20} become {5,12,20}.
FromBegin:
        kk = iTemp3.GetUpperBound(0)

        For i = 0 To kk - 1
            For j = i + 1 To kk
                If iTemp3(i) = iTemp3(j) Then
                    For jj = j To kk - 1
                        iTemp3(jj) = iTemp3(jj + 1)
                    Next jj
                    ReDim Preserve iTemp3(0 To kk - 1)
                    GoTo FromBegin
                End If
            Next j
        Next i

        ' iSupportsPerEl counts the supports at each unique node minus one, so a lone support
        ' gives 0. The counts are filled only when merging takes place, so without duplicates
        ' every entry stays -1.
        kk = iTemp3.GetUpperBound(0)
        ReDim iSupportsPerEl(kk)
        For i = 0 To kk
            iSupportsPerEl(i) = -1
        Next

        ' Runs only when some node carries more than one support. Example: supports 0, 1 and 2 at
        ' nodes 5, 5 and 12 give iTemp3={5,12}, iSupportsPerEl={1,0}, iSupportIndex rows {0,1} and
        ' {2}, and finally iSupport={0,2}, so the first support at each node stands for the group.
        If kk < nSupportNum Then
            For i = 0 To kk
                For j = 0 To nSupportNum
                    If iTemp3(i) = iSupportAtEL(j) Then iSupportsPerEl(i) = iSupportsPerEl(i) + 1
                Next j
            Next i
            i1 = 0
            For i = 0 To kk
                If iSupportsPerEl(i) > i1 Then i1 = iSupportsPerEl(i)
            Next i

            ReDim iSupportIndex(kk, i1)
            For i = 0 To kk
                i2 = 0
                For j = 0 To nSupportNum
                    If iTemp3(i) = iSupportAtEL(j) Then
                        iSupportIndex(i, i2) = iSupport(j)
                        i2 = i2 + 1
                    End If
                Next j
            Next i

            ReDim iSupportAtEL(kk)
            ReDim iSupport(kk)
            For i = 0 To kk
                iSupportAtEL(i) = iTemp3(i)
                iSupport(i) = iSupportIndex(i, 0)
            Next i
            nSupportNum = kk
        End If

        ' pair Reactions vs.  EL  from largest to smallest

        For i = 0 To nSupportNum
            For j = i To nSupportNum
                If iSupportAtEL(i) > iSupportAtEL(j) Then
                    iTemp = iSupportAtEL(i)
                    i1 = iSupport(i)
                    iSupportAtEL(i) = iSupportAtEL(j)
                    iSupport(i) = iSupport(j)
                    iSupportAtEL(j) = iTemp
                    iSupport(j) = i1
                End If
            Next j
        Next i

        ' DR_EL is the lower of the last left-surface point and the first right-surface point.
        ' When UseElPass is set it is also capped at ELpass, and the result is passed to both
        ' load-placement routines.
        DR_EL = Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, MyST.SurfaceR(0).Y)
        If Winst.UseElPass Then DR_EL = Math.Min(DR_EL, Winst.ELpass)

        U2 = 0

        ' DECLARATIONS

        Num1 = MyW.Nd

        ' Each node array has MyW.Nd+1 entries, one per wall node.
        ReDim Vi(Num1) : ReDim Vj(Num1) : ReDim X_deflect(Num1) : ReDim Y_deflect(Num1) : ReDim qQ(Num1) : ReDim qA(Num1) : ReDim Mi(Num1)
        ReDim CANT_SLOPE_TOTAL(Num1)
        ReDim CANT_DEFLECT_TOTAL(Num1)
        ReDim CANT_DEFLECT(Num1)

        DoPass = False

        ' qQ receives the nodal line loads. Its copy into column MyN of MyW.QL keeps the loads of
        ' this stage.
        Place_LineLoadQ(MyN, qQ, MyW, MyST, MyGWT, MyB, DR_EL, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS) ' place distributed load q on the wall

        Array_TransferSingleRowToDoubleArray(qQ, MyW.QL, MyN)

        ' Only an UndrainedAnalysis value of 3 turns on the undrained mode passed to the pressure
        ' and toe routines.
        If MyST.UndrainedAnalysis = 3 Then DoUndrained = True

        FloodFactorDRsimple = 1.0#
        FloodFactorRESfliud = 1.0#


        FloodFactorDRfliud = TempUserCode.S(SoilCase1).ReturnWaveFactorUnfavorable(MyST.Water.WavesAreFloodLoads, MyST.FloodSettings.IsCoastal)

        FloodWallFactor = TempUserCode.S(SoilCase1).ReturnFloodWallFactor(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)

        ' Caps the simple driving flood factor at 1. Example: a wave factor of 1.3 gives 1.0,
        ' while 0.9 stays 0.9.
        FloodFactorDRsimple = Math.Min(FloodFactorDRfliud, FloodFactorDRsimple)

        FloodFactorRESfliud = TempUserCode.S(SoilCase1).ReturnFloodWallFactorResisting(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)


        IgnorePointForFHWAwater = ReturnIgnorePointForFHWAwater(MyST, MyW, MyN)
        ' Fills X_deflect and Y_deflect. Below they are used as the two end intensities of each
        ' element in trapezoid sums, so they carry load intensities at this point.
        Place_TotalPres(MyN, MyW, X_deflect, Y_deflect,
                        DR_EL, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES,
                        NotMySoilCode, DoUndrained,
                        FloodFactorDRfliud, FloodFactorDRsimple, FloodWallFactor, FloodFactorRESfliud, IgnorePointForFHWAwater)

        Pass_WL_ToWall(MyW, MyN, X_deflect, Y_deflect)

        ' Every later sum and moment uses these values rounded to 4 decimals.
        For i = 0 To MyW.Nd
            X_deflect(i) = Math.Round(X_deflect(i), 4)
            Y_deflect(i) = Math.Round(Y_deflect(i), 4)
        Next i

        ' iExc is the excavation node for stage MyN. MR holds its elevation only until the span
        ' loop below reuses MR for span load totals.
        iExc = MyW.RES.iExc(MyN)
        MR = MyW.RES.EL(iExc)

        ' The list is sorted downward, so the first support below the excavation node cuts off it
        ' and every support after it. If the first support is already below, nSupportNum becomes
        ' -1 and the solution block is skipped.
        For i = 0 To nSupportNum
            If iSupportAtEL(i) > iExc Then
                nSupportNum = i - 1
                ReDim Preserve iSupportAtEL(nSupportNum)
                ReDim Preserve iSupport(nSupportNum)
                Exit For
            End If
        Next i

        ' the end node of the wall segment depends on whether or not the wall is simply supported at toe or fixed
        ' dome solution is fixed
        ' If simply supported the last ReactionNumber = iSupportAtEL(nSupportNum) +  1 (because load is on free node)
        ' If simply fixed  iSupportAtEL(nSupportNum) +  0 (because load is on fixed node)

        If nSupportNum >= 0 Then
            ' When the lowest support is at the excavation node and nodes exist below it, that
            ' support is the bottom joint. U2=1 then shortens the span loops, which read node i+1,
            ' by one so they end at that joint.
            If iSupportAtEL(nSupportNum) = iExc Then
                If Not DoPass Then
                    If iExc < MyW.Nd Then
                        NodeDesignMOM = nSupportNum
                        U2 = 1
                    End If
                Else
                    NodeDesignMOM = nSupportNum
                End If
            ElseIf iSupportAtEL(nSupportNum) < iExc And Not DoPass Then
                NodeDesignMOM = nSupportNum + 1
                ReDim Preserve iSupportAtEL(NodeDesignMOM)
                ReDim Preserve iSupport(NodeDesignMOM)
                iSupportAtEL(NodeDesignMOM) = iExc
                iSupport(NodeDesignMOM) = -1
            End If

            If DoPass Then NodeDesignMOM = nSupportNum

            ReDim Lj(nSupportNum)
            ReDim bb(NodeDesignMOM)
            ReDim aa(NodeDesignMOM)
            ReDim MBT(NodeDesignMOM)
            ReDim MBM(NodeDesignMOM)
            ReDim SupportEL(NodeDesignMOM)
            ReDim dXT(NodeDesignMOM)
            ReDim MBVI(NodeDesignMOM)
            ReDim MBVJ(NodeDesignMOM)
            ReDim MBVJsoil(NodeDesignMOM)
            ReDim MBVIsoil(NodeDesignMOM)
            ReDim CANT_SLOPE(NodeDesignMOM)
            ReDim CantMom(NodeDesignMOM)
            ReDim MQ(NodeDesignMOM)
            ReDim MK(NodeDesignMOM)
            ReDim MK_Total(NodeDesignMOM)

            ' Span lengths are elevation differences between successive joints. They are positive
            ' because elevation falls as the node index grows.
            For i = 0 To NodeDesignMOM
                SupportEL(i) = MyW.RES.EL(iSupportAtEL(i))
            Next i
            For i = 1 To NodeDesignMOM
                Lj(i - 1) = SupportEL(i - 1) - SupportEL(i)
            Next i

            ' For an inclined wall, spans and load integrals are scaled by
            ' 1/ReturnWallInclinedCosSine to measure along the wall. Example: a factor of 0.8
            ' turns a vertical span of 10 into 12.5.
            V_LeverArm = 1.0#
            If Winst.WallIsInclined Then
                V_LeverArm = 1.0# / ReturnWallInclinedCosSine(Winst)
                For i = 1 To NodeDesignMOM
                    Lj(i - 1) = Lj(i - 1) * V_LeverArm
                Next i
            End If

            ' bb and aa are the fractions of a joint's unbalanced moment released on the span
            ' above and on the span below; 0 holds the joint fixed. Here the top joint is fully
            ' released into the span below, the inner joints are held, and the bottom joint is
            ' released upward only when DoPass is set.
            bb(0) = 0.0#
            aa(0) = 1.0#
            For i = 1 To nSupportNum
                bb(i) = 0.0#
                aa(i) = 0.0#
            Next i
            If DoPass Then
                bb(nSupportNum) = 1.0#
                aa(nSupportNum) = 0.0#
            Else
                bb(NodeDesignMOM) = 0.0#
                aa(NodeDesignMOM) = 0.0#
            End If

            'for simply supported wall , Mbot = 0
            'Mtop at top node sis due Y deflection only , there is no X_deflection bec. of pin connection at top
            ' for all other nodes (other than top) Mtop = 0 because they are free
            'so only node 1 (top) has Mtop =/ 0
            ' for simply supported wall, do as such:
            Try
                ' Moment, about the first support, of the loads from the top node down to that
                ' support. If the call raises an error, for example when the first support is at
                ' node 0, it is 0.
                MBT(0) = Mtop_about_i(iSupportAtEL(0), 0, MyW, qQ, X_deflect, Y_deflect, 0.0#, DR_Side, Winst)
            Catch ex As Exception
                MBT(0) = 0.0#
            End Try

            ' calculate Q and moment due to lateral load
            If Not DoPass Then
                ' Fixed-end moment at the upper joint of each span, from node i to node i+1. If
                ' the loop overruns the joint list and raises, it is repeated over nSupportNum
                ' spans, which always have a lower joint.
                Try
                    For i = 0 To nSupportNum - U2
                        MBM(i) = FX_M1N(MyN, X_deflect, Y_deflect, qQ, iSupportAtEL(i), iSupportAtEL(i + 1), MyW)
                        ' Different MBM calculation.
                        MBM(i) = FX_M1(MyN, X_deflect, Y_deflect, qQ, iSupportAtEL(i), iSupportAtEL(i + 1), MyW, Winst)
                    Next i
                Catch ex As Exception
                    For i = 0 To nSupportNum - 1
                        MBM(i) = FX_M1N(MyN, X_deflect, Y_deflect, qQ, iSupportAtEL(i), iSupportAtEL(i + 1), MyW)
                        ' Different MBM calculation.
                        MBM(i) = FX_M1(MyN, X_deflect, Y_deflect, qQ, iSupportAtEL(i), iSupportAtEL(i + 1), MyW, Winst)
                    Next i
                End Try
            Else
                For i = 0 To nSupportNum - 1
                    MBM(i) = FX_M1N(MyN, X_deflect, Y_deflect, qQ, iSupportAtEL(i), iSupportAtEL(i + 1), MyW)
                    ' Different MBM calculation.
                    MBM(i) = FX_M1(MyN, X_deflect, Y_deflect, qQ, iSupportAtEL(i), iSupportAtEL(i + 1), MyW, Winst)
                Next i


            End If

            'If positive water outside sheet pile bottom and sheets do not cross then Mbot = 0
            'otherwise Mbot = moment of water outside pile attempting to rotate bottom

            If Not DoPass Then
                ' Without DoPass the bottom joint has no span below it, so it gets no moment from
                ' below.
                MBM(NodeDesignMOM) = 0.0#
            Else
                Try
                    ' With DoPass the bottom joint takes the moment of the loads from the last
                    ' support down to the tip node MyW.Nd.
                    MBM(NodeDesignMOM) = Mbot_about_i(iSupportAtEL(NodeDesignMOM), MyW.Nd, MyW, qQ, X_deflect, Y_deflect, 0.0#, DR_Side, Winst)
                    IY1 = Mbot_about_i(iSupportAtEL(NodeDesignMOM), MyW.Nd, MyW, qQ, X_deflect, Y_deflect, 0.0#, DR_Side, Winst)
                Catch ex As Exception
                End Try
            End If

            ' for simply supported wall
            ' only node 1 (top) has Mtop =/ 0

            For i = 1 To NodeDesignMOM
                ' Fixed-end moment at the lower joint of each span, stored as the top-side moment
                ' MBT of that joint.
                MBT(i) = FX_M2N(MyN, X_deflect, Y_deflect, qQ, iSupportAtEL(i - 1), iSupportAtEL(i), MyW)
                ' Different MBT calculation.
                MBT(i) = FX_M2(MyN, X_deflect, Y_deflect, qQ, iSupportAtEL(i - 1), iSupportAtEL(i), MyW)
            Next
            i = i
            ' NOW MBT = top moment and MBM = bottom moment at panel

            For i = 0 To NodeDesignMOM
                dM1 = MBT(i) + MBM(i)
                MBVI(i) = -bb(i) * dM1
                MBVJ(i) = -aa(i) * dM1
                MBT(i) = MBT(i) + MBVI(i)
                MBM(i) = MBM(i) + MBVJ(i)
            Next i

            If Not DoPass Then
                ' Moment distribution with a carry-over factor of one half: half of a moment
                ' released at one end of a span is sent to its far end, and the joints are
                ' rebalanced. This runs for 150 cycles here and 50 with DoPass.
                For j = 1 To 150
                    For i = 0 To nSupportNum - U2
                        'in an attempt to separate top from bottom Vi and Vj
                        MBVJsoil(i + 1) = MBVJ(i) / 2.0#
                        MBVIsoil(i) = MBVI(i + 1) / 2.0#
                        MBT(i + 1) = MBT(i + 1) + MBVJsoil(i + 1)
                        MBM(i) = MBM(i) + MBVIsoil(i)
                    Next i
                    For i = 0 To NodeDesignMOM
                        dM1 = MBVJsoil(i) + MBVIsoil(i)
                        MBVI(i) = -bb(i) * dM1
                        MBVJ(i) = -aa(i) * dM1
                        MBT(i) = MBT(i) + MBVI(i)
                        MBM(i) = MBM(i) + MBVJ(i)
                    Next i
                Next j
            End If

            If DoPass Then
                For j = 1 To 50
                    For i = 0 To nSupportNum - 1
                        ' TO SEPARATE MBT & MBM  (effect in the soil)
                        MBVJsoil(i + 1) = MBVJ(i) / 2.0#
                        MBVIsoil(i) = MBVI(i + 1) / 2.0#
                        MBT(i + 1) = MBT(i + 1) + MBVJsoil(i + 1)
                        MBM(i) = MBM(i) + MBVIsoil(i)
                    Next i
                    For i = 0 To nSupportNum
                        dM1 = MBVJsoil(i) + MBVIsoil(i)
                        MBVI(i) = -bb(i) * dM1
                        MBVJ(i) = -aa(i) * dM1
                        MBT(i) = MBT(i) + MBVI(i)
                        MBM(i) = MBM(i) + MBVJ(i)
                    Next i
                Next j
            End If

            '----------------------------------------------------------------------------------
            'FS for cantilever stands regardless on depth
            'minimum depth for cantilever stability needed for toe fs rotational stability

            Try
                ' Total lateral load above the first support: for each element, the average of its
                ' two end intensities times its length times V_LeverArm, plus the nodal loads qQ,
                ' including the one at the support node. Example: intensities 100 and 200 over EL
                ' 10 to 8 give 300 plus qQ.
                For i = 0 To iSupportAtEL(0) - 1
                    CANT_SLOPE(0) = CANT_SLOPE(0) + ((Y_deflect(i) + X_deflect(i + 1)) * V_LeverArm * (MyW.RES.EL(i) - MyW.RES.EL(i + 1))) / 2.0# + qQ(i)
                Next i
                CANT_SLOPE(0) = CANT_SLOPE(0) + qQ(iSupportAtEL(0))
            Catch ex As Exception
                CANT_SLOPE(0) = 0.0#
            End Try

            If DoPass Then
                Try
                    ' With DoPass, the loads from the last support down to the tip are added up
                    ' the same way into CantMom(nSupportNum).
                    For i = iSupportAtEL(nSupportNum) To MyW.Nd - 1
                        CantMom(nSupportNum) = CantMom(nSupportNum) + ((Y_deflect(i) + X_deflect(i + 1)) * V_LeverArm * (MyW.RES.EL(i) - MyW.RES.EL(i + 1))) / 2.0# + qQ(i)
                    Next i
                    CantMom(0) = CantMom(0) + qQ(iSupportAtEL(nSupportNum))
                Catch ex As Exception
                End Try
            End If

            ' Each span is treated as simply supported. MR is its total load, and MTOP is the
            ' moment of that load about the lower joint, so MTOP/Lj is the share at the upper
            ' joint and the rest goes to the lower joint. Example: 500 acting 4 above the lower
            ' joint on a span of 10 gives 200 up and 300 down.
            For i = 1 To NodeDesignMOM
                MTOP = 0.0#
                MR = 0.0#
                For j = iSupportAtEL(i - 1) To iSupportAtEL(i) - 1
                    MR = MR + ((Y_deflect(j) + X_deflect(j + 1)) * V_LeverArm * (MyW.RES.EL(j) - MyW.RES.EL(j + 1))) / 2.0# + qQ(j)
                Next j
                MTOP = Mtop_about_i(iSupportAtEL(i), iSupportAtEL(i - 1), MyW, qQ, X_deflect, Y_deflect, 0.0#, DR_Side, Winst)
                CantMom(i - 1) = MTOP / Lj(i - 1)
                CANT_SLOPE(i) = (MR - CantMom(i - 1))
            Next i
            '-------cantilever ends  here

            If Not DoPass Then
                ' After the lower moments are cleared, only MBM(0) at the top joint is left. Each
                ' span's net end moment divided by its length gives equal and opposite forces: MK
                ' on the upper joint and MQ on the lower joint. Example: 600 over 10 gives -60 and
                ' +60.
                For i = 1 To NodeDesignMOM
                    MBT(i) = 0.0#
                    MBM(i) = 0.0#
                Next i
                Try
                    For i = 0 To nSupportNum
                        SupportREACT = MBM(i) + MBT(i + 1)
                        MK(i) = (-SupportREACT / Lj(i))
                        MQ(i + 1) = (SupportREACT / Lj(i))
                    Next i
                Catch ex As Exception
                    ' Reached when the first loop overruns Lj or MBT at the last span. It repeats
                    ' the couple forces without that last span.
                    For i = 0 To nSupportNum - 1
                        SupportREACT = MBM(i) + MBT(i + 1)
                        MK(i) = (-SupportREACT / Lj(i))
                        MQ(i + 1) = (SupportREACT / Lj(i))
                    Next i
                End Try
            Else
                For i = 1 To nSupportNum - 1
                    MBT(i) = 0.0#
                    MBM(i) = 0.0#
                Next i

                For i = 0 To nSupportNum - 1
                    SupportREACT = MBM(i) + MBT(i + 1)
                    MK(i) = (-SupportREACT / Lj(i))
                    MQ(i + 1) = (SupportREACT / Lj(i))
                Next i
            End If
            '----------- REACTIONS COMPLETE
            '-------------------------------------------------------
            'mq is shear due to moments

            For i = 0 To NodeDesignMOM
                ' A joint's reaction is the simple-span share from the span above (CANT_SLOPE),
                ' the share from the span below (CantMom), and both couple forces. The top joint
                ' has no span above, so its total is rebuilt without MQ.
                MK_Total(i) = CANT_SLOPE(i) + CantMom(i) + MK(i) + MQ(i)
            Next i
            MK_Total(0) = CANT_SLOPE(0) + CantMom(0) + MK(0)
            For i = 0 To NodeDesignMOM
                ' Reactions enter the shear calculation as negative nodal loads at the joint
                ' nodes.
                qA(iSupportAtEL(i)) = -MK_Total(i)
            Next i
            '----------------------------------------
            RedistributeSharedReactions(iSupport, MySP, MK_Total)
            ' Only indices up to nSupportNum are placed, so a joint added at the excavation node
            ' with support index -1 never gets a support reaction.
            For i = 0 To nSupportNum
                Place_SupportReaction(MyN, MySP(iSupport(i)), MyW.S, MK_Total(i), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, Winst, DS.ProjectInfo)
            Next
            'return the supports to the main block
            Place_Shear(MyN, MyW, Vi, Vj, X_deflect, Y_deflect, qQ, qA, Winst)

            For i = 0 To NodeDesignMOM
                temp1 = MBT(i)
                IY1 = MBM(i)
            Next i

            ' Moments are first built from the top node to the first support, and the moment there
            ' is saved in PasM. Each following span is then built from joint to joint. The moment
            ' at each lower joint is set to 0, and the first joint gets PasM back.
            Place_MomentFromNodeToNode(MyN, MyW, Mi, Vi, Vj, X_deflect, Y_deflect, qQ, 0, iSupportAtEL(0), Winst)
            ' if ignore top moment (for pinned support at top)

            PasM = Mi(iSupportAtEL(0))
            '' complement of actives
            If iSupportAtEL.GetUpperBound(0) > 0 Then
                Place_MomentFromNodeToNode(MyN, MyW, Mi, Vi, Vj, X_deflect, Y_deflect, qQ, iSupportAtEL(0), iSupportAtEL(1), Winst)
                Mi(iSupportAtEL(1)) = 0.0#
                Mi(iSupportAtEL(0)) = PasM
            End If
            If iSupportAtEL.GetUpperBound(0) > 1 Then
                For i = 1 To iSupportAtEL.GetUpperBound(0) - 1
                    Place_MomentFromNodeToNode(MyN, MyW, Mi, Vi, Vj, X_deflect, Y_deflect, qQ, iSupportAtEL(i), iSupportAtEL(i + 1), Winst)
                    Mi(iSupportAtEL(i + 1)) = 0.0#
                Next i
            End If


            '##############-------------------SIGN

            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                Mi(i) = Mi(i) * -1.0#
            Next

            ' SetUpWallEI receives the sign-flipped moments and the wall section for Windex, so it
            ' runs after the moment diagram is complete.
            SetUpWallEI(MyW, MyN, Mi, MyU, DS, CType(DS.GetWallSection(Windex, P3), Wall), DS.UseRT_Wall(Windex), Windex, P3)
            IY1 = Mi(iExc)

            If iExc < MyW.Nd Then
                IY1 = Mi(iExc + 1)
            End If


            If Not DoPass Then
                ' When at least two nodes lie below the excavation node, loads, shears, moments
                ' and intensities there are cleared. The slope and deflection integration then
                ' sees no loading below excavation.
                If iExc + 1 < MyW.Nd Then
                    Y_deflect(iExc) = 0.0#
                    Vj(iExc) = 0.0#
                    For i = iExc + 1 To MyW.Nd
                        X_deflect(i) = 0.0#
                        Y_deflect(i) = 0.0#
                        Vi(i) = 0.0#
                        Vj(i) = 0.0#
                        qQ(i) = 0.0#
                        Mi(i) = 0.0#
                    Next i
                End If

                ' COMPUTE I DEFLECTIONS

                Place_CantSlope(MyN, MyW, CANT_SLOPE_TOTAL, Mi, Vi, Vj, X_deflect, Y_deflect, qQ, DS.ProjectInfo, Winst)
                Place_CantDeflections(MyN, MyW, CANT_DEFLECT_TOTAL, CANT_DEFLECT, CANT_SLOPE_TOTAL, Mi, Vi, Vj, X_deflect, Y_deflect, qQ, DS.ProjectInfo, Winst)
                'Still need the numbers immediately below
                Reallign_DX(MyN, MyW, iExc, iSupportAtEL(0), CANT_DEFLECT_TOTAL, 0.0#, 0.0#, False, True, False)
                Reallign_DX(MyN, MyW, iExc, iSupportAtEL(nSupportNum), CANT_DEFLECT_TOTAL, 0.0#, 0.0#, False, True, False)

                For i = nSupportNum To 1 Step -1
                    Reallign_DX(MyN, MyW, iSupportAtEL(i), iSupportAtEL(i - 1), CANT_DEFLECT_TOTAL, 0.0#, 0.0#, False, True, False)
                Next i

            Else
                'MyN, 		MyW.Nd,  False , Supported Node
                Place_CantSlope(MyN, MyW, CANT_SLOPE_TOTAL, Mi, Vi, Vj, X_deflect, Y_deflect, qQ, DS.ProjectInfo, Winst)
                Place_CantDeflections(MyN, MyW, CANT_DEFLECT_TOTAL, CANT_DEFLECT, CANT_SLOPE_TOTAL, Mi, Vi, Vj, X_deflect, Y_deflect, qQ, DS.ProjectInfo, Winst)
                ' With DoPass, the bottom joint is paired with the second-lowest joint using the
                ' last flag set, and the higher pairs follow only when more than two remain. An
                ' error in any pair is shown in a message box and the loop goes on.
                Reallign_DX(MyN, MyW, iSupportAtEL(NodeDesignMOM), iSupportAtEL(nSupportNum - 1), CANT_DEFLECT_TOTAL, 0.0#, 0.0#, False, True, True)
                If nSupportNum - 1 > 1 Then
                    For i = nSupportNum - 1 To 1 Step -1
                        Try
                            Reallign_DX(MyN, MyW, iSupportAtEL(i), iSupportAtEL(i - 1), CANT_DEFLECT_TOTAL, 0.0#, 0.0#, False, True, False)
                        Catch ex As Exception
                            MsgBox(ex.ToString)
                        End Try
                    Next i
                End If

            End If

            ' Toebearing stays 0 unless base resistance is enabled for the stage. It then goes
            ' into the translational check.
            If MyST.UseBaseResistanceInToeFS Then
                Dim BRC As New ToeBaseResistanceCalculator
                Toebearing = BRC.BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, Winst, P3)
            End If


            Try
                ' The rotational check receives MR, which now holds the total load of the lowest
                ' span. MR is later reported as the required toe for rotation.
                If (MyST.Use_FS_ROT) Then
                    'Toe Fs for Rotational Stability
                    MyST.ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side, iSupportAtEL(nSupportNum), qQ, MyW.RES.EL(MyW.RES.iExc(MyN)),
                                   MR, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, NotMySoilCode,
                                   MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, 0.0#, EchoString, MySpaceS, OptRecordXML, MyXML, DoUndrained, Winst, DS.ProjectInfo, 0.0#)

                End If

                If Not DoPass Then
                    ' The translational check runs only when the reaction at the bottom joint is
                    ' not zero, and it uses the bottom joint and PasM.
                    If (MyST.Use_FS_PAS) And (MK_Total(NodeDesignMOM) <> 0.0#) Then
                        'Toe Fs for Translational Stability
                        MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, iSupportAtEL(nSupportNum), qQ, MyW.RES.EL(MyW.RES.iExc(MyN)),
                                                         MK_Total(NodeDesignMOM),
                                                         iSupportAtEL(NodeDesignMOM), PasM, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, NotMySoilCode,
                                                         MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, DoUndrained, Toebearing, Winst, DS.ProjectInfo, 0.0#)
                        If MyST.ToeFSpas < 0.0# Then PasM = PasM
                    End If
                Else
                    If MyST.Use_FS_PAS Then
                        ' Integer assignment under Option Strict Off rounds to even, so i is the
                        ' node midway between the last support and the excavation node. Example:
                        ' nodes 15 and 20 give 17.5, which becomes 18.
                        i = Int(iSupportAtEL(nSupportNum) + MyW.RES.iExc(MyN)) / 2.0#
                        MyST.ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, MyW, MyST, DR_Side, iSupportAtEL(nSupportNum), qQ, MyW.RES.EL(MyW.RES.iExc(MyN)), i,
                                 PasM, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, NotMySoilCode,
                                 MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, DoUndrained, Toebearing, Winst, DS.ProjectInfo)

                        If MyST.ToeFSpas < 0.0# Then PasM = PasM
                    End If
                End If
                ' END PASIVE


                If (MyST.Use_FS_PAS) And (MyST.Use_FS_ROT) Then
                    MyST.ToeFS = Math.Min(MyST.ToeFSpas, MyST.ToeFSrot)
                    MyST.ReqToe = Math.Max(PasM, MR)
                End If

                If (MyST.Use_FS_PAS) And (Not MyST.Use_FS_ROT) Then
                    MyST.ToeFS = MyST.ToeFSpas
                    MyST.ReqToe = PasM
                End If

                If (Not MyST.Use_FS_PAS) And (MyST.Use_FS_ROT) Then
                    MyST.ToeFS = MyST.ToeFSrot
                    MyST.ReqToe = MR
                End If

                ' A stage fails when its governing toe factor is below 1. Any error in the checks
                ' also marks failure, with ToeFS set to 1.
                If MyST.ToeFS < 1.0# Then
                    MyST.HasFailed = True
                Else
                    MyST.HasFailed = False
                End If
            Catch ex As Exception
                MyST.ToeFS = 1.0#
                MyST.HasFailed = True
            End Try

            If Not DoPass Then
                'REDIFINE PARAMETERS
                Set_Value(0.0#, iSupportAtEL(NodeDesignMOM), MyW.Nd, Mi)
                Set_Value(0.0#, iSupportAtEL(NodeDesignMOM), MyW.Nd, Vj)
                Try
                    Set_Value(0.0#, iSupportAtEL(NodeDesignMOM) + 1, MyW.Nd, Vi)
                Catch ex As Exception
                End Try
            End If

            ' Stores shear, moment and deflection of every node in column MyN of the wall result
            ' arrays.
            For i = 0 To MyW.Nd
                MyW.RES.VI(i, MyN) = Vi(i)
                MyW.RES.VJ(i, MyN) = Vj(i)
                MyW.RES.M(i, MyN) = Mi(i)
                MyW.dx(i, MyN) = CANT_DEFLECT_TOTAL(i)
            Next
            'NOW DO SUPPORTS AT EXCAVATION LEVEL
            kk = iTemp3.GetUpperBound(0)
            nSupportNum = -1
            For i = 0 To MySP.Count - 1
                If Not MySP(i).IsActive(MyN) Then GoTo Skipper1
                nSupportNum = nSupportNum + 1
Skipper1:
            Next i

            ' Each merged node's reaction is split equally among the supports sharing it, and each
            ' support is placed again. Example: 300 on a node with 3 supports gives 100 each.
            ' Nodes cut off below excavation are not found by IndexOf and are skipped, and
            ' unmerged counts of -1 skip the inner loop.
            If nSupportNum > kk Then
                For i = 0 To kk
                    i1 = Array.IndexOf(iSupportAtEL, iTemp3(i))
                    If i1 < 0 Then Continue For
                    jj = iSupportsPerEl(i)
                    For j = 0 To jj
                        SupportREACT = MK_Total(i1) / (iSupportsPerEl(i) + 1)
                        Place_SupportReaction(MyN, MySP(CInt(iSupportIndex(i, j))), MyW.S, SupportREACT, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, Winst, DS.ProjectInfo)
                    Next
                Next
            End If
        End If
        '------------------------------------------------------------------------------------------------------------------------

    End Sub

End Module
