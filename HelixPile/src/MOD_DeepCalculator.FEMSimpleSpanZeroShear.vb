' Computes support reactions, shears, moments, deflections and toe safety factors for one wall in
' one stage. Each span between supports is treated as simply supported, and only the cantilever
' moment above the top support (and, in the UNDRconstruction branch, the one below the last
' support) reaches an adjacent span as an end moment. Supports are first merged by wall node and
' sorted by node index. A base node from Find_VirtualBaseBelowExcavation then removes supports
' below it and may become an extra reaction point. The span reactions feed Place_Shear, then the
' node-to-node moment integration, EI setup, slopes and deflections, in that order. Results go to
' the wall's per-stage arrays, the stage's toe factors and the support reactions, and supports
' that share a node split its reaction equally.
Option Strict Off
Option Explicit On
Imports System.Math
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MODsoils
Imports HelixPile.MODwater
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_StageClass
Imports Microsoft.VisualBasic.FileIO
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_GlobalConst

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' MyN selects the stage column in the wall result arrays and the activity of each support, and
    ''' Windex selects which wall's supports and section are used.
    ''' </summary>
    Public Sub FEM_Solution_Fixed_SimpleSpanToZeroNetShear(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring,
                                              ByVal DR_Side As Integer, ByVal RS_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef NegativeMomentPercent As Double, FSeffectActions As Double,
                                              ByRef MySoils As List(Of Soil), ByRef MyWinst As WallInstance, ByRef P3 As Project3D_Deep)

        '##########################################################################################################
        '##########################################################################################################

        Dim NumSupports As Integer = -1
        ' Index into aa of the lowest reaction point used by the span solution; it is left at 0
        ' when none of the branches below assign it.
        Dim IndexSupportBot As Integer




        Dim SEPinputStr As String = ""

        Dim NetMethod As Boolean = UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
        Dim IgnorePoint4FHWA As Integer

        Dim aa() As Integer
        Dim bb() As Integer
        Dim cc() As Integer
        Dim dd() As Integer
        Dim rr(,) As Double
        Dim btm As Double
        Dim ktemp As Integer
        Dim i, j, k, j1, ih, jmax As Integer
        Dim ITB, ToeIgoreFlag, IV, IndexBot As Integer
        Dim J3, J4, J5, i1, i5, IK1 As Integer
        Dim cosv, ELP, AXtemp, Mtop, MJ1, Mtemp, PAS1, PAS2, MomentBot, MyBaseResistance, MM, AXEST As Double
        Dim FF_Wave, FF_GWT, FF_Wave_RES, FF_GWT_RES As Double
        Dim UNDRconstruction As Boolean
        Dim UndrainedFlag As Boolean
        Dim VI(), VJ(), WLDRlocal(), WLRESlocal(), QL(), QLR(), M(), AX5(), AXdx(), AXFdx() As Double
        Dim Vlocal(), ALT(), AX1(), SV2P(), EL(), AX1P(), FA1(), SV2(), FA1P(), SV2C(), SV0(), SV1(), SV4(), SV3(), MomentV() As Double
        Dim XL2(), MA2(), AX6() As Double


        ' A large start value means a check that is switched off never governs the minimum taken
        ' below and never fails the stage.
        MyST.ToeFSpas = 1000
        MyST.ToeFSrot = 1000
        MyST.ToeFSembed = 1000
        MyST.ToeFS = 1000


        '###############################################################
        '############ Find All Active Support Between ELtop and ELbase
        '###############################################################

        For Isup As Integer = 0 To MySP.Count - 1
            ' A support is used only when its Angle is outside 80 to 100 inclusive, it is active
            ' in stage MyN, and either of its ends is on this wall.
            If Not (MySP(Isup).Angle >= 80 And MySP(Isup).Angle <= 100) AndAlso MySP(Isup).IsActive(MyN) AndAlso (MySP(Isup).WallIndex = Windex Or MySP(Isup).WallIndexEnd = Windex) Then
                NumSupports = NumSupports + 1
                ReDim Preserve aa(NumSupports)
                ReDim Preserve bb(NumSupports)
                ' aa holds the wall node at the support elevation and bb holds the support's
                ' position in MySP; the two arrays stay paired through every later reorder.
                aa(NumSupports) = Find_iAtEL(MyW, MySP(Isup).Z)
                btm = MyW.RES.EL(aa(NumSupports)) 'btm = ELbot
                bb(NumSupports) = Isup
                SEPinputStr = SEPinputStr & CStr(Isup) & " ," & CStr(aa(NumSupports)) & Chr(13) & Chr(10)
            End If
        Next
        ' Records the number of qualifying supports before supports on the same node are merged.
        MyST.ToeFS_CALC_TYPE = NumSupports + 1
        ' Keeps the pre-merge upper bound so the final block can tell whether any node was shared.
        Dim nActiveSupports As Integer = NumSupports


        '###############################################################

        ReDim cc(NumSupports)
        For i = 0 To NumSupports
            cc(i) = aa(i)
        Next
100:
        ' Removes repeated node indexes from cc by shifting later entries down and shrinking the
        ' array, then restarts the scan from the top after each removal.
        ih = cc.GetUpperBound(0)
        For i = 0 To ih - 1
            For j = i + 1 To ih
                If cc(i) = cc(j) Then
                    For j1 = j To ih - 1
                        cc(j1) = cc(j1 + 1)
                    Next
                    ReDim Preserve cc(ih - 1)
                    GoTo 100
                End If
            Next
        Next

        ih = cc.GetUpperBound(0)
        ' Each dd entry starts at -1 and gains one per matching support, so dd(i) ends as the
        ' number of supports on node cc(i) minus one; for example, aa = {12, 30, 12} gives cc =
        ' {12, 30} and dd = {1, 0}.
        ReDim dd(ih)
        For i = 0 To ih
            dd(i) = -1
        Next

        If ih < NumSupports Then
            For i = 0 To ih
                For J1 = 0 To NumSupports
                    If cc(i) = aa(J1) Then
                        dd(i) = dd(i) + 1
                    End If
                Next
            Next
            jmax = 0
            For i = 0 To ih
                If dd(i) > jmax Then
                    jmax = dd(i)
                End If
            Next
            ' Row i of rr lists the MySP indexes of every support on node cc(i), in their original
            ' order.
            ReDim rr(ih, jmax)
            For i = 0 To ih
                J = 0
                For J1 = 0 To NumSupports
                    If cc(i) = aa(J1) Then
                        rr(i, J) = bb(J1)
                        J = J + 1
                    End If
                Next
            Next
            ReDim aa(ih)
            ReDim bb(ih)
            For i = 0 To ih
                aa(i) = cc(i)
                ' Each merged node is represented by its first support; the other supports on that
                ' node are handled in the block at the end.
                bb(i) = rr(i, 0)
            Next
            NumSupports = ih
        End If

        ' Exchange sort into ascending node index, swapping bb with aa; the span loops below
        ' assume aa(J3-1) comes before aa(J3).
        For i = 0 To NumSupports
            For k = i To NumSupports
                If aa(i) > aa(k) Then
                    btm = aa(i)
                    ktemp = bb(i)
                    aa(i) = aa(k)
                    bb(i) = bb(k)
                    aa(k) = btm
                    bb(k) = ktemp
                End If
            Next
        Next


        '#############################################################################
        '############################## Start solve one side at a Time ###############

        ITB = MyST.SurfaceL.GetUpperBound(0)


        ' Elevation passed to the load and pressure placement: the lower of the last left surface
        ' point and the first right surface point, and also of ELpass when UseElPass is set.
        btm = min(MyST.SurfaceL(ITB).Y, MyST.SurfaceR(0).Y)
        If MyWinst.UseElPass Then btm = min(btm, MyWinst.ELpass)

        ToeIgoreFlag = 0
        IV = MyW.Nd
        ReDim VI(IV)
        ReDim VJ(IV)
        ReDim WLDRlocal(IV)
        ReDim WLRESlocal(IV)
        ReDim QL(IV)
        ReDim QLR(IV)
        ReDim M(IV)
        ReDim AX5(IV)
        ReDim AXdx(IV)
        ReDim AXFdx(IV)

        UNDRconstruction = False

        Place_LineLoadQ(MyN, QL, MyW, MyST, MyGWT, MyB, btm, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
        ' Copies the line loads into the wall's QL for stage MyN; the local QL is still used for
        ' the solution.
        Array_TransferSingleRowToDoubleArray(QL, MyW.QL, MyN)

        If MyST.UndrainedAnalysis = 3 Then UndrainedFlag = True

        FF_Wave_RES = 1
        FF_GWT_RES = 1
        FF_Wave = TempUserCode.S(SoilCase1).ReturnWaveFactorUnfavorable(MyST.Water.WavesAreFloodLoads, MyST.FloodSettings.IsCoastal)
        FF_GWT = TempUserCode.S(SoilCase1).ReturnFloodWallFactor(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)
        ' The resisting wave factor is capped at 1, while the resisting flow factor comes from its
        ' own function and replaces its start value of 1.
        FF_Wave_RES = Min(FF_Wave, FF_Wave_RES)
        FF_GWT_RES = TempUserCode.S(SoilCase1).ReturnFloodWallFactorResisting(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)

        IgnorePoint4FHWA = ReturnIgnorePointForFHWAwater(MyST, MyW, MyN)

        Place_TotalPres(MyN, MyW, WLDRlocal, WLRESlocal, btm, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, NetMethod, UndrainedFlag, FF_Wave, FF_Wave_RES, FF_GWT, FF_GWT_RES, IgnorePoint4FHWA)
        Pass_WL_ToWall(MyW, MyN, WLDRlocal, WLRESlocal)


        ' The wall already holds the unrounded pressures; only these local copies, rounded to 4
        ' decimals, feed the base search and everything after it.
        For j = 0 To MyW.Nd
            WLDRlocal(j) = Math.Round(WLDRlocal(j), 4)
            WLRESlocal(j) = Math.Round(WLRESlocal(j), 4)
        Next
        ' IndexBot is the base node for the span solution, and the later branches depend on
        ' UNDRconstruction as it stands after this call.
        IndexBot = Find_VirtualBaseBelowExcavation(MyW, MyN, DR_Side, IV, WLDRlocal, WLRESlocal, MyXML, OptRecordXML, UNDRconstruction, DS.ProjectInfo)

        ' Drops the first support below IndexBot and every support after it; if even the first
        ' support is below, NumSupports becomes -1 and the whole solution block is skipped.
        For i = 0 To NumSupports
            If aa(i) > IndexBot Then
                NumSupports = i - 1
                ReDim Preserve aa(NumSupports)
                ReDim Preserve bb(NumSupports)
                GoTo AB
            End If
        Next
AB:
        ' If the last support sits on the base node, it becomes the bottom reaction, and
        ' ToeIgoreFlag stops the loops from reaching a span below it. If the last support is above
        ' the base node, the base node is added as an extra reaction point.
        If NumSupports >= 0 Then
            If aa(NumSupports) = IndexBot Then
                If Not UNDRconstruction Then
                    If IndexBot < MyW.Nd Then
                        IndexSupportBot = NumSupports
                        ToeIgoreFlag = 1
                    End If
                Else
                    IndexSupportBot = NumSupports
                End If
            ElseIf aa(NumSupports) < IndexBot And Not UNDRconstruction Then
                ' The added point has bb = -1 and no real support, and NumSupports is not
                ' increased, so loops up to NumSupports never touch it while loops up to
                ' IndexSupportBot do.
                IndexSupportBot = NumSupports + 1
                ReDim Preserve aa(NumSupports + 1)
                ReDim Preserve bb(NumSupports + 1)
                aa(NumSupports + 1) = IndexBot
                bb(NumSupports + 1) = -1
            End If
            ' In the UNDRconstruction case the bottom reaction is always the last real support,
            ' whatever the branch above chose.
            If UNDRconstruction Then IndexSupportBot = NumSupports


            '#############################################################################

            Dim QE(NumSupports) As Double

            ' Per-joint working arrays for the moment distribution and the reactions, one slot for
            ' each reaction point from aa(0) to aa(IndexSupportBot).
            ReDim Vlocal(IndexSupportBot)
            ReDim ALT(IndexSupportBot)
            ReDim AX1(IndexSupportBot)
            ReDim SV2P(IndexSupportBot)
            ReDim EL(IndexSupportBot)
            ReDim AX1P(IndexSupportBot)
            ReDim FA1(IndexSupportBot)
            ReDim SV2(IndexSupportBot)
            ReDim FA1P(IndexSupportBot)
            ReDim SV2C(IndexSupportBot)
            ReDim SV0(IndexSupportBot)
            ReDim SV1(IndexSupportBot)
            ReDim SV4(IndexSupportBot)
            ReDim SV3(IndexSupportBot)
            ReDim MomentV(IndexSupportBot)


            For i = 0 To IndexSupportBot
                EL(i) = MyW.RES.EL(aa(i))
            Next
            ' QE(J3-1) is the length of the span from aa(J3-1) to aa(J3), taken as an elevation
            ' drop; for example, 10.0 and 7.5 give 2.5.
            For J3 = 1 To IndexSupportBot
                QE(J3 - 1) = EL(J3 - 1) - EL(J3)
            Next
            cosv = 1
            ' For an inclined wall, span lengths are scaled by the reciprocal of
            ' ReturnWallInclinedCosSine, and the same cosv later scales the pressure integration.
            If MyWinst.WallIsInclined Then
                cosv = 1 / ReturnWallInclinedCosSine(MyWinst)
                For J3 = 1 To IndexSupportBot : QE(J3 - 1) = QE(J3 - 1) * cosv : Next
            End If

            ' Distribution factors per joint: Vlocal takes unbalance into the span above, and ALT
            ' into the span below. The top joint sends all of its unbalance down, and interior
            ' joints, with both factors 0, are held and release nothing.
            Vlocal(0) = 0
            ALT(0) = 1
            For J3 = 1 To NumSupports
                Vlocal(J3) = 0
                ALT(J3) = 0
            Next

            ' In this branch the last support sends all of its unbalance into the span above,
            ' balancing the cantilever below it.
            If UNDRconstruction Then
                Vlocal(NumSupports) = 1
                ALT(NumSupports) = 0
            Else
                Vlocal(IndexSupportBot) = 0
                ALT(IndexSupportBot) = 0
            End If




            Try
                ' Fixed-end term at the top support from the cantilever above it, using the moment
                ' about aa(0) of loads from node 0; if the call throws, it is taken as 0.
                AX1(0) = Mtop_about_i(aa(0), 0, MyW, QL, WLDRlocal, WLRESlocal, 0.0, DR_Side, MyWinst)
            Catch ex As Exception
                AX1(0) = 0
            End Try

            If Not UNDRconstruction Then
                ' The span below a joint needs aa(J3+1); when that entry does not exist, the index
                ' error sends control to the Catch, which recomputes the same values with one
                ' fewer joint.
                Try
                    For J3 = 0 To NumSupports - ToeIgoreFlag
                        ELP = MyW.RES.EL(aa(J3))
                        SV2P(J3) = FX_M1N(MyN, WLDRlocal, WLRESlocal, QL, aa(J3), aa(J3 + 1), MyW)
                        AXtemp = FX_M1(MyN, WLDRlocal, WLRESlocal, QL, aa(J3), aa(J3 + 1), MyW, MyWinst)
                        SV2P(J3) = AXtemp
                    Next
                Catch ex As Exception
                    For J3 = 0 To NumSupports - 1
                        SV2P(J3) = FX_M1N(MyN, WLDRlocal, WLRESlocal, QL, aa(J3), aa(J3 + 1), MyW)
                        AXtemp = FX_M1(MyN, WLDRlocal, WLRESlocal, QL, aa(J3), aa(J3 + 1), MyW, MyWinst)
                        SV2P(J3) = AXtemp
                    Next
                End Try

            Else
                For J3 = 0 To NumSupports - 1
                    SV2P(J3) = FX_M1N(MyN, WLDRlocal, WLRESlocal, QL, aa(J3), aa(J3 + 1), MyW)
                    AXtemp = FX_M1(MyN, WLDRlocal, WLRESlocal, QL, aa(J3), aa(J3 + 1), MyW, MyWinst)
                    SV2P(J3) = AXtemp
                Next

            End If


            ' With no span below the base point, its lower-side term is zero; in the
            ' UNDRconstruction case it instead holds the cantilever moment of the wall below the
            ' last support.
            If Not UNDRconstruction Then
                SV2P(IndexSupportBot) = 0
            Else
                Try
                    SV2P(IndexSupportBot) = Mbot_about_i(aa(IndexSupportBot), MyW.Nd, MyW, QL, WLDRlocal, WLRESlocal, 0.0, DR_Side, MyWinst)
                    AXtemp = Mbot_about_i(aa(IndexSupportBot), MyW.Nd, MyW, QL, WLDRlocal, WLRESlocal, 0.0, DR_Side, MyWinst)
                Catch ex As Exception
                End Try
            End If

            ' AX1(J3) is the fixed-end term at the lower end of the span above joint J3.
            For J3 = 1 To IndexSupportBot
                AX1(J3) = FX_M2N(MyN, WLDRlocal, WLRESlocal, QL, aa(J3 - 1), aa(J3), MyW)
                AXtemp = FX_M2(MyN, WLDRlocal, WLRESlocal, QL, aa(J3 - 1), aa(J3), MyW)
                AX1(J3) = AXtemp
            Next
            ' The first span's lower-end term is cleared so that only the carry-over from the top
            ' joint reaches it.
            AX1(1) = 0

            ' First balancing step: the unbalance AX1 + SV2P at each joint is split by the two
            ' factors, and the changes are added back.
            For J3 = 0 To IndexSupportBot
                ELP = AX1(J3) + SV2P(J3)
                FA1(J3) = -Vlocal(J3) * ELP
                SV2(J3) = -ALT(J3) * ELP
                AX1(J3) = AX1(J3) + FA1(J3)
                SV2P(J3) = SV2P(J3) + SV2(J3)
            Next

            If Not UNDRconstruction Then
                ' Each pass carries half of each distributed moment to the far end of its span and
                ' then rebalances the carried amounts. Because interior factors are 0, only the
                ' top joint redistributes anything, so the result settles after the first pass.
                For k = 1 To 150
                    For J3 = 0 To NumSupports - ToeIgoreFlag
                        FA1P(J3 + 1) = SV2(J3) / 2.0
                        SV2C(J3) = FA1(J3 + 1) / 2.0
                        AX1(J3 + 1) = AX1(J3 + 1) + FA1P(J3 + 1)
                        SV2P(J3) = SV2P(J3) + SV2C(J3)
                    Next
                    For J3 = 0 To IndexSupportBot
                        ELP = FA1P(J3) + SV2C(J3)
                        FA1(J3) = -Vlocal(J3) * ELP
                        SV2(J3) = -ALT(J3) * ELP
                        AX1(J3) = AX1(J3) + FA1(J3)
                        SV2P(J3) = SV2P(J3) + SV2(J3)
                    Next
                Next
            End If

            ' Same distribution with 50 passes over the real supports, where both the top and the
            ' bottom joints release their unbalance.
            If UNDRconstruction Then
                For k = 1 To 50
                    For J3 = 0 To NumSupports - 1
                        FA1P(J3 + 1) = SV2(J3) / 2.0
                        SV2C(J3) = FA1(J3 + 1) / 2.0
                        AX1(J3 + 1) = AX1(J3 + 1) + FA1P(J3 + 1)
                        SV2P(J3) = SV2P(J3) + SV2C(J3)
                    Next
                    For J3 = 0 To NumSupports
                        ELP = FA1P(J3) + SV2C(J3)
                        FA1(J3) = -Vlocal(J3) * ELP
                        SV2(J3) = -ALT(J3) * ELP
                        AX1(J3) = AX1(J3) + FA1(J3)
                        SV2P(J3) = SV2P(J3) + SV2(J3)
                    Next
                Next
            End If


            Try
                ' Reaction at the top support from everything above it: a trapezoid sum of the
                ' element-end pressures times element length over two, plus the nodal line loads,
                ' including the one at aa(0).
                For J3 = 0 To aa(0) - 1
                    SV0(0) = SV0(0) + (WLRESlocal(J3) + WLDRlocal(J3 + 1)) * cosv * (MyW.RES.EL(J3) - MyW.RES.EL(J3 + 1)) / 2.0 + QL(J3)
                Next J3
                SV0(0) = SV0(0) + QL(aa(0))
            Catch ex As Exception
                SV0(0) = 0
            End Try

            ' Load on the wall below the last support is added to that support's reaction in the
            ' UNDRconstruction case; any error leaves the values as they are.
            If UNDRconstruction Then
                Try
                    For J3 = aa(NumSupports) To MyW.Nd - 1
                        SV1(NumSupports) = SV1(NumSupports) + (WLRESlocal(J3) + WLDRlocal(J3 + 1)) * cosv * (MyW.RES.EL(J3) - MyW.RES.EL(J3 + 1)) / 2.0 + QL(J3)
                    Next J3
                    SV1(0) = SV1(0) + QL(aa(NumSupports))
                Catch ex As Exception
                End Try
            End If

            ' Simple-span statics per span: MJ1 is the total span load, the moment from
            ' Mtop_about_i divided by span length gives the upper support's share, and the lower
            ' support takes the rest. For example, MJ1 = 10, Mtemp = 12 and QE = 2 give SV1 = 6
            ' and SV0 = 4.
            For J3 = 1 To IndexSupportBot
                Mtop = 0
                MJ1 = 0.0
                For J4 = aa(J3 - 1) To aa(J3) - 1
                    MJ1 = MJ1 + (WLRESlocal(J4) + WLDRlocal(J4 + 1)) * cosv * (MyW.RES.EL(J4) - MyW.RES.EL(J4 + 1)) / 2 + QL(J4)

                Next J4
                Mtemp = Mtop_about_i(aa(J3), aa(J3 - 1), MyW, QL, WLDRlocal, WLRESlocal, 0.0, DR_Side, MyWinst)
                SV1(J3 - 1) = Mtemp / QE(J3 - 1)
                SV0(J3) = MJ1 - SV1(J3 - 1)

            Next

            ' All distributed end terms below the top joint are cleared, so only the first span
            ' carries an end-moment couple and every other span stays simply supported.
            If Not UNDRconstruction Then
                For J3 = 1 To IndexSupportBot
                    AX1(J3) = 0.0
                    SV2P(J3) = 0.0
                Next

                ' Each end-moment couple changes the two span reactions by plus and minus Mtop
                ' over the span length; the Catch covers the case where no span exists below the
                ' last support.
                Try
                    For J3 = 0 To NumSupports
                        Mtop = SV2P(J3) + AX1(J3 + 1)
                        SV3(J3) = -Mtop / QE(J3)
                        SV4(J3 + 1) = Mtop / QE(J3)
                    Next
                Catch ex As Exception
                    For J3 = 0 To NumSupports - 1
                        Mtop = SV2P(J3) + AX1(J3 + 1)
                        SV3(J3) = -Mtop / QE(J3)
                        SV4(J3 + 1) = Mtop / QE(J3)
                    Next
                End Try
            Else

                ' Interior end terms are cleared, but the top and bottom joints keep theirs, so
                ' the first and last spans both carry a couple.
                For J3 = 1 To NumSupports - 1
                    AX1(J3) = 0.0
                    SV2P(J3) = 0.0
                Next
                For J3 = 0 To NumSupports - 1
                    Mtop = SV2P(J3) + AX1(J3 + 1)
                    SV3(J3) = -Mtop / QE(J3)
                    SV4(J3 + 1) = Mtop / QE(J3)
                Next
            End If

            ' MomentV holds the total reaction at each point: the simple-span shares from both
            ' adjacent spans plus both couple terms.
            For J3 = 0 To IndexSupportBot
                MomentV(J3) = SV0(J3) + SV1(J3) + SV3(J3) + SV4(J3)
            Next

            ' The top point has no span above it, so its reaction leaves out SV4.
            J3 = 0
            MomentV(J3) = SV0(J3) + SV1(J3) + SV3(J3)

            ' The reactions are applied as opposite nodal loads at the support nodes for the shear
            ' calculation.
            For J3 = 0 To IndexSupportBot
                QLR(aa(J3)) = -MomentV(J3)
            Next
            'Take Care Of Cases Where First Anchor Below One Shared Reaction

            RedistributeSharedReactions(bb, MySP, MomentV)

            ' Only real supports get a reaction, so the added base point with bb = -1 is never
            ' used as a MySP index.
            For J3 = 0 To NumSupports
                Place_SupportReaction(MyN, MySP(bb(J3)), MyW.S, MomentV(J3), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWinst, DS.ProjectInfo)
            Next

            ' Shears use the pressures, line loads and the reaction loads in QLR.
            Place_Shear(MyN, MyW, VI, VJ, WLDRlocal, WLRESlocal, QL, QLR, MyWinst)
            For J3 = 0 To IndexSupportBot
                PAS1 = AX1(J3)
                PAS2 = SV2P(J3)
            Next

            ' The cantilever moment down to the top support is kept in btm because integrating the
            ' next span can overwrite that node.
            Place_MomentFromNodeToNode(MyN, MyW, M, VI, VJ, WLDRlocal, WLRESlocal, QL, 0, aa(0), MyWinst)

            btm = M(aa(0))

            ' Each span is integrated from its upper support, and its lower support node is then
            ' reset to zero moment, as a simple span needs.
            Place_MomentFromNodeToNode(MyN, MyW, M, VI, VJ, WLDRlocal, WLRESlocal, QL, aa(0), aa(1), MyWinst)
            M(aa(1)) = 0.0
            M(aa(0)) = btm

            If aa.GetUpperBound(0) > 1 Then
                For J3 = 1 To aa.GetUpperBound(0) - 1
                    Place_MomentFromNodeToNode(MyN, MyW, M, VI, VJ, WLDRlocal, WLRESlocal, QL, aa(J3), aa(J3 + 1), MyWinst)
                    M(aa(J3 + 1)) = 0.0
                Next
            End If

            ' Moments are sign-flipped for every node before EI setup and the later steps.
            For J3 = 0 To MyW.RES.EL.GetUpperBound(0)
                M(J3) = M(J3) * -1
            Next

            ' MomentBot below is taken from the base node, or from the node just under it when
            ' that node exists.
            SetUpWallEI(MyW, MyN, M, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)
            MomentBot = M(IndexBot)
            If IndexBot < MyW.Nd Then MomentBot = M(IndexBot + 1)


            If Not UNDRconstruction Then
                ' In the drained case, no load, shear or moment remains on the wall below the base
                ' node, so the slope and deflection steps see a wall that ends there.
                If IndexBot + 1 < MyW.Nd Then
                    WLRESlocal(IndexBot) = 0
                    VJ(IndexBot) = 0
                    For J3 = IndexBot + 1 To MyW.Nd
                        WLDRlocal(J3) = 0
                        WLRESlocal(J3) = 0
                        VI(J3) = 0
                        VJ(J3) = 0
                        QL(J3) = 0
                        M(J3) = 0
                    Next
                End If

                ' Slope comes first because Place_CantDeflections takes AX5 as input.
                Place_CantSlope(MyN, MyW, AX5, M, VI, VJ, WLDRlocal, WLRESlocal, QL, DS.ProjectInfo, MyWinst)

                Place_CantDeflections(MyN, MyW, AXdx, AXFdx, AX5, M, VI, VJ, WLDRlocal, WLRESlocal, QL, DS.ProjectInfo, MyWinst)

                ' The deflections are passed through Reallign_DX over the full supported length,
                ' then from the base to the last real support, then span by span from the bottom
                ' up. All of these calls run in that order on the same AXdx array.
                Reallign_DX(MyN, MyW, IndexBot, aa(0), AXdx, 0.0, 0.0, False, True, False)
                Reallign_DX(MyN, MyW, IndexBot, aa(NumSupports), AXdx, 0.0, 0.0, False, True, False)

                For J3 = NumSupports To 1 Step -1
                    Reallign_DX(MyN, MyW, aa(J3), aa(J3 - 1), AXdx, 0.0, 0.0, False, True, False)
                Next J3

                ' For each span, XL2 is the largest value of M times DR_Side, floored at 0,
                ' multiplied again by DR_Side. MA2 applies the negative-moment percentage to it;
                ' for example, DR_Side = -1 and span moments -30, -50, 10 give XL2 = -50, and 20
                ' percent gives MA2 = 10.
                ReDim XL2(NumSupports)
                ReDim MA2(NumSupports + 1)
                For J3 = NumSupports To 0 Step -1
                    For i1 = aa(J3 + 1) To aa(J3) Step -1
                        XL2(J3) = Max(M(i1) * DR_Side, XL2(J3))
                    Next i1
                    XL2(J3) = XL2(J3) * DR_Side
                    MA2(J3) = -MyST.WallBeam_NegativeMomentPercent * XL2(J3) / 100.0
                Next J3
                ' The top support keeps its cantilever moment, and MA2 at the bottom point stays
                ' 0.
                MA2(0) = M(aa(0))

                Array_Copy(M, AX6, -1)
                ' Reallign_M works on the copy AX6 span by span from the bottom up, and each
                ' span's result is copied back into M. The shared node is cleared in AX6 before
                ' the span above it is processed.
                For J3 = NumSupports To 0 Step -1
                    Reallign_M(MyN, MyW, aa(J3 + 1), aa(J3), AX6, MA2(J3 + 1), MA2(J3))
                    For J5 = aa(J3 + 1) To aa(J3) Step -1
                        M(J5) = AX6(J5)
                    Next
                    If J3 > 0 Then AX6(aa(J3)) = 0
                Next

            Else
                ' In the UNDRconstruction case the moment is integrated from the toe up to the
                ' last support before the slope and deflection steps.
                Place_MomentFromNodeToNode(MyN, MyW, M, VI, VJ, WLDRlocal, WLRESlocal, QL, MyW.Nd(), aa(NumSupports), MyWinst)
                Place_CantSlope(MyN, MyW, AX5, M, VI, VJ, WLDRlocal, WLRESlocal, QL, DS.ProjectInfo, MyWinst)
                Place_CantDeflections(MyN, MyW, AXdx, AXFdx, AX5, M, VI, VJ, WLDRlocal, WLRESlocal, QL, DS.ProjectInfo, MyWinst)

                ' The bottom span is realigned first with its last flag set, then each span above
                ' it, and any error in a span is shown in a message box.
                Reallign_DX(MyN, MyW, aa(IndexSupportBot), aa(NumSupports - 1), AXdx, 0.0, 0.0, False, True, True)
                For J3 = NumSupports - 1 To 1 Step -1
                    Try
                        Reallign_DX(MyN, MyW, aa(J3), aa(J3 - 1), AXdx, 0.0, 0.0, False, True, False)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try
                Next

            End If

            ' The base resistance is computed only when the stage asks for it, and it is passed to
            ' both passive toe checks below.
            If MyST.UseBaseResistanceInToeFS Then

                Dim MyTbase As New ToeBaseResistanceCalculator
                MyBaseResistance = MyTbase.BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, MyWinst, P3)
            End If

            Try
                ' The rotation check returns the factor and sets MM, which is later used as the
                ' required toe value.
                If MyST.Use_FS_ROT Then MyST.ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side, aa(NumSupports), QL, MyW.RES.EL(MyW.RES.iExc(MyN)), MM, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, NetMethod, MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, 0.0, EchoString, MySpaceS, OptRecordXML, MyXML, UndrainedFlag, MyWinst, DS.ProjectInfo, 0.0)

                If Not UNDRconstruction Then
                    ' The drained passive check uses the reaction at the bottom point, and it is
                    ' skipped when that reaction is exactly zero.
                    If MyST.Use_FS_PAS = True And MomentV(IndexSupportBot) <> 0 Then
                        MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, aa(NumSupports), QL, MyW.RES.EL(MyW.RES.iExc(MyN)), MomentV(IndexSupportBot), aa(IndexSupportBot), AXEST, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, NetMethod, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, UndrainedFlag, MyBaseResistance, MyWinst, DS.ProjectInfo, 0.0)
                    End If
                Else

                    If MyST.Use_FS_PAS = True Then

                        ' Midpoint node between the last support and the excavation node; the half
                        ' value is rounded when stored in the Integer, for example 40 + 25 gives
                        ' 32.5, which becomes 32, and 41 + 26 gives 33.5, which becomes 34.
                        IK1 = Int(aa(NumSupports) + MyW.RES.iExc(MyN)) / 2

                        MyST.ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, MyW, MyST, DR_Side, aa(NumSupports), QL, MyW.RES.EL(MyW.RES.iExc(MyN)), IK1, AXEST, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, NetMethod, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, UndrainedFlag, MyBaseResistance, MyWinst, DS.ProjectInfo)

                    End If
                End If

                ' The stage factor is the lowest of the checks that are enabled, and ReqToe
                ' follows the same choice. With neither check enabled, ToeFS stays at 1000.
                If MyST.Use_FS_PAS = True And MyST.Use_FS_ROT = True Then
                    MyST.ToeFS = Min(MyST.ToeFSpas, MyST.ToeFSrot)
                    MyST.ReqToe = Max(AXEST, MM)
                End If

                If MyST.Use_FS_PAS = True And MyST.Use_FS_ROT = False Then
                    MyST.ToeFS = MyST.ToeFSpas
                    MyST.ReqToe = AXEST
                End If


                If MyST.Use_FS_PAS = False And MyST.Use_FS_ROT = True Then
                    MyST.ToeFS = MyST.ToeFSrot
                    MyST.ReqToe = MM
                End If

                ' A factor below 1 marks the stage as failed.
                If MyST.ToeFS < 1 Then MyST.HasFailed = True Else MyST.HasFailed = False

            Catch err_doOnce As Exception
                ' Any error in the toe checks fails the stage with ToeFS set to 1.
                MyST.ToeFS = 1
                MyST.HasFailed = True
            End Try

            ' In the drained case, moment and end shear are cleared from the bottom reaction node
            ' down, and the start shear only from the next node down; that call is wrapped because
            ' the next node can be past the toe.
            If Not UNDRconstruction Then
                Set_Value(0.0, aa(IndexSupportBot), MyW.Nd, M)
                Set_Value(0.0, aa(IndexSupportBot), MyW.Nd, VJ)
                Try
                    Set_Value(0.0, aa(IndexSupportBot) + 1, MyW.Nd, VI)
                Catch
                End Try
            End If
            ' Final per-node shears, moments and deflections are written into column MyN of the
            ' wall results.
            For J3 = 0 To MyW.Nd
                MyW.RES.VI(J3, MyN) = VI(J3)
                MyW.RES.VJ(J3, MyN) = VJ(J3)
                MyW.RES.M(J3, MyN) = M(J3)
                MyW.dx(J3, MyN) = AXdx(J3)
            Next J3

            ' ih still holds the upper bound of the merged-node list, so this runs only when
            ' supports shared a node. Nodes dropped below the base are skipped because
            ' Array.IndexOf returns -1 for them.
            If nActiveSupports > ih Then
                For i5 = 0 To ih
                    k = Array.IndexOf(aa, cc(i5))
                    If k < 0 Then Continue For
                    For j5 = 0 To dd(i5)
                        ' The node's reaction is split equally among the supports on it; for
                        ' example, 90 on a node with three supports gives 30 to each. MM is reused
                        ' here after its toe value has been stored.
                        MM = MomentV(k) / (dd(i5) + 1)
                        Place_SupportReaction(MyN, MySP(CInt(rr(i5, j5))), MyW.S, MM, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWinst, DS.ProjectInfo)
                    Next
                Next
            End If

        End If


    End Sub

End Module
