' Solves one construction stage of a retaining wall by moment distribution, with each qualifying
' lateral support as a joint and a bottom joint held fixed. It gathers active supports that are
' neither piles nor tie-downs and sorts them by wall node. It builds line-load and pressure
' profiles, then finds the node below excavation where the resisting pressure changes sign and
' uses it as the bottom joint, adding one there if no support sits on it. Span fixed-end moments
' are balanced by repeated distribution and carry-over sweeps and combined with simple-span
' reactions into joint reactions. Those reactions drive support forces, shear, moment, stiffness,
' slope, deflection and the toe safety factors, and the results are stored in stage column MyN.
Imports MathNet.Numerics
Imports Microsoft.Office.Interop
Imports Microsoft.SqlServer
Imports Microsoft.VisualBasic.Logging
Imports Microsoft.Win32.SafeHandles
Imports System.Data.SqlTypes
Imports System.Numerics

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' MyN selects the stage column in every result array, DR_Side sets which pressure sign marks
    ''' the crossing, and iStem caps the bottom joint node. Outputs go to MyW.RES.VI, VJ and M,
    ''' MyW.dx, MyW.QL and the stage fields ToeFS_CALC_TYPE, ToeFS, ReqToe and HasFailed.
    ''' </summary>
    Public Sub FEM_Solution_Fixed_RT_wall(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal DR_Side As Integer, ByVal RS_Side As Integer, ByVal iStem As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByVal FSeffectActions As Double, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
        Dim HasList As Boolean = UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))

        Dim icEl() As Integer
        Dim iRows() As Integer
        Dim N_Supports As Integer = -1
        ' A support becomes a joint only if it is active at stage MyN and attached to this wall at
        ' either end. icEl holds the wall node at its elevation and iRows its index in MySP, and
        ' the two arrays are kept in step.
        For iM = 0 To MySP.Count - 1
            If Not SupportIsPile(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(iM), False) Then
                If Not SupportIsTiedown(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(iM), False) Then
                    If MySP(iM).IsActive(MyN) AndAlso (MySP(iM).WallIndex = Windex Or MySP(iM).WallIndexEnd = Windex) Then
                        N_Supports = N_Supports + 1
                        ReDim Preserve icEl(N_Supports)
                        ReDim Preserve iRows(N_Supports)
                        icEl(N_Supports) = Find_iAtEL(MyW, MySP(iM).Z)
                        iRows(N_Supports) = iM
                    End If
                End If
            End If
        Next

        ' Stores the joint count: three qualifying supports give 3, and none give 0 because
        ' N_Supports stays -1.
        MyST.ToeFS_CALC_TYPE = N_Supports + 1

        Dim iBottom As Integer
        ' Exchange sort by node index, ascending down the wall. iRows is swapped alongside so each
        ' joint keeps its MySP row.
        For i = 0 To N_Supports
            For j = i To N_Supports
                If icEl(i) > icEl(j) Then
                    Dim it As Integer = icEl(i)
                    Dim it2 As Integer = iRows(i)
                    icEl(i) = icEl(j)
                    iRows(i) = iRows(j)
                    icEl(j) = it
                    iRows(j) = it2
                End If
            Next
        Next
        '96 for now this will calculate only from the foundation
        Dim iSurfEnd As Integer = MyST.SurfaceL.GetUpperBound(0)
        ' Takes the lower of the left surface's last point and the right surface's first point, so
        ' 10.0 and 8.5 give 8.5. ELpass can only lower it further.
        Dim SurfWL As Double = Math.Min(MyST.SurfaceL(iSurfEnd).Y, MyST.SurfaceR(0).Y)
        If MyWi.UseElPass Then
            'inserted 11 18 2021
            SurfWL = Math.Min(SurfWL, MyWi.ELpass)
        End If

        ' Every profile array below is sized N + 1 so it can be indexed over nodes 0 to Nd.
        Dim N As Integer = MyW.Nd
        'added 01/02031
        'changed to double 06/28/220
        'changed this to use Water free active analysis 09-2022

        Dim ShearI As Double()
        ReDim ShearI(N)
        Dim ShearJ As Double()
        ReDim ShearJ(N)
        Dim PLeft As Double()
        ReDim PLeft(N)
        Dim PRight As Double()
        ReDim PRight(N)
        Dim LineLoadPerSq As Double()
        ReDim LineLoadPerSq(N)
        Dim QLd As Double()
        ReDim QLd(N)
        Dim Moment As Double()
        ReDim Moment(N)
        Dim kSlope As Double()
        ReDim kSlope(N)
        Dim Ldx As Double()
        ReDim Ldx(N)
        Dim IC3 As Double()
        ReDim IC3(N)

        'rankine approach on KaKp
        'kapnic Kp  0912_2019
        Call Place_LineLoadQ(MyN, LineLoadPerSq, MyW, MyST, MyGWT, MyB, SurfWL, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
        ' The stage's line loads are also copied into the wall results for column MyN.
        Array_TransferSingleRowToDoubleArray(LineLoadPerSq, MyW.QL, MyN)

        'rankine active water free
        'rankine active water free
        Dim WaterFSep As Double = 1

        Dim IsHydro As Boolean = False    'the hydrodynamic should be caluclated separatYOu 09/16/2023
        ' UndrainedAnalysis 3 sets the hydrodynamic flag, which is passed to both the pressure and
        ' the toe routines.
        If MyST.UndrainedAnalysis = 3 Then
            IsHydro = True
        End If

        Dim WaveF As Double = TempUserCode.S(SoilCase1).ReturnWaveFactorUnfavorable(MyST.Water.WavesAreFloodLoads, MyST.FloodSettings.IsCoastal)
        ' WaterFSep starts at 1, so the wave factor is capped: 1.2 gives 1 and 0.9 gives 0.9.
        WaterFSep = Math.Min(WaveF, WaterFSep)
        Dim WaterFlowFactor As Double = TempUserCode.S(SoilCase1).ReturnFloodWallFactor(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)
        Dim WaterFlowFactorResisting As Double = TempUserCode.S(SoilCase1).ReturnFloodWallFactorResisting(MyST.FloodSettings.IsCoastal, MyST.Water.WaterFlowAreFloodLoads)
        Dim IgnorePASSWater As Integer = ReturnIgnorePointForFHWAwater(MyST, MyW, MyN)

        Call Place_TotalPres(MyN, MyW, PLeft, PRight, SurfWL, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, HasList,
                             IsHydro, WaveF, WaterFSep, WaterFlowFactor, WaterFlowFactorResisting, IgnorePASSWater)

        Pass_WL_ToWall(MyW, MyN, PLeft, PRight)
        'this is to calculate sigma A and Pa for toe ic Fdr
        Dim iExcavation As Integer

        'rankine approach on KaKp
        'kapnic Kp
        Dim myelev As Double
        ' Walks down from the excavation node to the first node where PRight reaches the resisting
        ' sign (zero or below for DR_Side -1, zero or above for 1). Of the two nodes around that
        ' crossing, it keeps the one with the smaller pressure: PRight -2 against PLeft 5 picks i,
        ' while -6 against 5 picks i - 1. The i < N guard keeps the last node out.
        If DR_Side = -1 Then
            For i = MyW.RES.iExc(MyN) To N
                If PRight(i) <= 0 And i < N Then
                    If Math.Abs(PRight(i)) <= Math.Abs(PLeft(i - 1)) Then
                        iExcavation = i
                        myelev = MyW.RES.EL(iExcavation)
                        GoTo 1001
                    Else
                        iExcavation = i - 1
                        myelev = MyW.RES.EL(iExcavation)
                        GoTo 1001
                    End If
                End If
            Next
        End If

        ' Mirror of the search above for DR_Side 1. myelev is not assigned in this branch.
        If DR_Side = 1 Then
            For i = MyW.RES.iExc(MyN) To N
                If PRight(i) >= 0 And i < N Then
                    If Math.Abs(PRight(i)) <= Math.Abs(PLeft(i - 1)) Then
                        iExcavation = i
                    Else
                        iExcavation = i - 1
                    End If
                    GoTo 1001
                End If
            Next
        End If

        'excavation failed
        Dim IsCompletelyFail As Boolean
        ' With no crossing found, the bottom falls to the last node and control runs straight into
        ' label 1001.
        IsCompletelyFail = True
        iExcavation = MyW.Nd
1001:
        ' iStem caps the bottom joint, so a crossing at node 40 with iStem 35 gives 35.
        iExcavation = Math.Min(iStem, iExcavation)
        IsCompletelyFail = False

        ' Wall type 14 always puts the bottom joint one node above the last.
        If DS.Staging(Windex).RT_Wal.Type = 14 Then
            iExcavation = MyW.Nd - 1
        End If

        '09/04/2023
        For i = 0 To N_Supports
            ' Because icEl is sorted, the first support below the bottom joint cuts off it and
            ' every lower one. For example, nodes 5, 12 and 30 with the bottom at 20 keep 5 and
            ' 12, leaving N_Supports at 1.
            If icEl(i) > iExcavation Then
                N_Supports = i - 1
                ReDim Preserve icEl(N_Supports)
                ReDim Preserve iRows(N_Supports)
                Exit For
            End If
        Next
        ' If the lowest kept support sits on the bottom node, it is the bottom joint. Otherwise a
        ' joint is appended there with iRows -1 to mark that no real support exists, so iBottom is
        ' N_Supports or N_Supports + 1.
        If icEl(N_Supports) = iExcavation Then
            iBottom = N_Supports
        ElseIf icEl(N_Supports) < iExcavation And IsCompletelyFail = False Then
            iBottom = N_Supports + 1
            ReDim Preserve icEl(N_Supports + 1)
            ReDim Preserve iRows(N_Supports + 1)
            icEl(N_Supports + 1) = iExcavation
            iRows(N_Supports + 1) = -1
        End If

        If IsCompletelyFail = True Then
            iBottom = N_Supports
        End If

        ' Per-joint arrays over 0 to iBottom. ic2 and imyM1 hold a joint's end moment from the
        ' member above and from the member below. M1 and M2 hold the simple-span reactions from
        ' above and below. im1 and im2 hold the latest distributed moments, and ims and iFs the
        ' carry-overs.
        Dim ic2(iBottom) As Double

        Dim imyM1(iBottom) As Double

        Dim C As Double

        Dim M1(iBottom) As Double
        Dim M2(iBottom) As Double

        Dim im1(iBottom) As Double
        Dim im2(iBottom) As Double
        Dim RvB(iBottom) As Double

        Dim ims(iBottom) As Double
        Dim iFs(iBottom) As Double

        Dim msTop(iBottom) As Double
        Dim msBot(iBottom) As Double


        'coppied from below
        Dim ielBary(iBottom) As Double
        ' Elevation of each joint node, used for span lengths.
        For i = 0 To iBottom
            ielBary(i) = MyW.RES.EL(icEl(i))
        Next

        Dim ifB(N_Supports) As Double
        ' ifB(k) is the length of span k, the elevation drop from joint k to joint k + 1, so 12.0
        ' and 9.0 give 3.0. Its size covers all iBottom spans even when a bottom joint was
        ' appended.
        For i = 1 To iBottom
            ifB(i - 1) = ielBary(i - 1) - ielBary(i)
        Next

        Dim ik(iBottom) As Double
        Dim ik_alter(iBottom) As Double
        ik(0) = 0
        ' The cantilever above the top joint takes no share, so that joint's whole unbalanced
        ' moment goes into the span below it.
        ik_alter(0) = 1
        For i = 0 To N_Supports
            If i > 0 Then
                ' Shares are split by stiffness 1/L alone and sum to 1. Spans of 2 and 3 give 0.6
                ' to the span above and 0.4 to the span below.
                ik(i) = 1 / ifB(i - 1) / (1 / ifB(i - 1) + 1 / ifB(i))
                ik_alter(i) = 1 / ifB(i) / (1 / ifB(i - 1) + 1 / ifB(i))
            End If
        Next
        ' Zero factors at the bottom joint mean it never releases moment and only collects
        ' carry-overs, which is how the fixed base is modelled.
        If IsCompletelyFail = True Then
            ik(N_Supports) = 0
            ik_alter(N_Supports) = 0
        Else
            ik(iBottom) = 0
            ik_alter(iBottom) = 0
        End If
        'MAIN MAIN MAIN SOLVE
        Try
            'acoss 2 walls
            ic2(0) = Mtop_about_i(icEl(0), 0, MyW, LineLoadPerSq, PLeft, PRight, 0, DR_Side, MyWi)
        Catch ex As Exception
            ' If the top cantilever moment throws, the top joint starts with no cantilever moment.
            ic2(0) = 0
        End Try

        Dim ElToeStems As Double
        For i = 0 To iBottom - 1
            ' imyM1(i) becomes the fixed-end moment at the top end of span i, from loads between
            ' joints i and i + 1.
            imyM1(i) = FX_M1N(MyN, PLeft, PRight, LineLoadPerSq, icEl(i), icEl(i + 1), MyW)
            FX_M1(MyN, PLeft, PRight, LineLoadPerSq, icEl(i), icEl(i + 1), MyW, MyWi)
        Next

        If IsCompletelyFail = False Then
            ' No member hangs below the fixed bottom joint, so it contributes no moment from
            ' below.
            imyM1(iBottom) = 0
        Else
            Try
                'overtop two walls
                imyM1(iBottom) = Mbot_about_i(icEl(iBottom), MyW.Nd, MyW, LineLoadPerSq, PLeft, PRight, 0, DR_Side, MyWi)

                'must recontribute the slab on the gorund and include the water up to surface
                Mbot_about_i(icEl(iBottom), MyW.Nd, MyW, LineLoadPerSq, PLeft, PRight, 0, DR_Side, MyWi)


            Catch ex As Exception

            End Try
        End If


        For i = 1 To iBottom
            ' ic2(i) for i ≥ 1 is replaced by the fixed-end moment at the lower end of span i - 1.
            ' ic2(0) keeps the cantilever moment.
            ic2(i) = FX_M2N(MyN, PLeft, PRight, LineLoadPerSq, icEl(i - 1), icEl(i), MyW)
            '50 fixed
            FX_M2(MyN, PLeft, PRight, LineLoadPerSq, icEl(i - 1), icEl(i), MyW)
        Next

        ' First balance: C is the joint's unbalanced moment, and each side receives the negative
        ' of its share. C = 10 with 0.6 and 0.4 adds -6 to ic2 and -4 to imyM1, leaving the joint
        ' summing to zero.
        For i = 0 To iBottom
            C = ic2(i) + imyM1(i)
            im1(i) = -ik(i) * C
            im2(i) = -ik_alter(i) * C
            ic2(i) = ic2(i) + im1(i)
            imyM1(i) = imyM1(i) + im2(i)
        Next

        If IsCompletelyFail = True Then
            ' This branch runs a fixed 50 sweeps over the N_Supports spans, using the same
            ' carry-over and rebalance steps as below.
            For j = 1 To 50
                For i = 0 To N_Supports - 1
                    ims(i + 1) = im2(i) / 2
                    iFs(i) = im1(i + 1) / 2
                    ic2(i + 1) = ic2(i + 1) + ims(i + 1)
                    imyM1(i) = imyM1(i) + iFs(i)
                Next

                For i = 0 To N_Supports
                    C = ims(i) + iFs(i)
                    im1(i) = -ik(i) * C
                    im2(i) = -ik_alter(i) * C
                    ic2(i) = ic2(i) + im1(i)
                    imyM1(i) = imyM1(i) + im2(i)
                Next
            Next
        End If

        If IsCompletelyFail = False Then
            ' Each of the 80 sweeps carries half of the last distribution to the far end of each
            ' span, then rebalances only the carried moments. A -4 at a span's top gives -2 at its
            ' bottom. No convergence test is made, so the result is whatever residual remains
            ' after 80 rounds.
            For j = 1 To 80
                For i = 0 To iBottom - 1
                    ' Half of each distributed moment carries over to the far end of its span.
                    ' ims(0) and iFs(iBottom) are never written, so the end joints get no
                    ' carry-over from outside. The last span ends at the bottom joint iBottom.
                    ims(i + 1) = im2(i) / 2
                    iFs(i) = im1(i + 1) / 2


                    ic2(i + 1) = ic2(i + 1) + ims(i + 1)
                    imyM1(i) = imyM1(i) + iFs(i)
                Next

                ' Here C is only the moment carried into joint i during this sweep, not the full
                ' joint sum.
                For i = 0 To iBottom
                    C = ims(i) + iFs(i)
                    im1(i) = -ik(i) * C
                    im2(i) = -ik_alter(i) * C
                    ic2(i) = ic2(i) + im1(i)
                    imyM1(i) = imyM1(i) + im2(i)
                Next
            Next
        End If

        Try
            ' M1(0) is the resultant of loads above the first joint. Each segment adds its
            ' trapezoid, with PRight at the upper node and PLeft at the lower, times its length,
            ' plus nodal line loads: 4 and 6 over 2 m add 10. The joint node's own line load is
            ' added after the loop.
            For i = 0 To icEl(0) - 1
                M1(0) += (PRight(i) + PLeft(i + 1)) * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) / 2 + LineLoadPerSq(i)
            Next
            M1(0) = M1(0) + LineLoadPerSq(icEl(0))
        Catch ex As Exception
            M1(0) = 0
        End Try

        Try
            ' Same resultant, taken below the lowest support when the bottom search found no
            ' crossing.
            If IsCompletelyFail = True Then
                For i = icEl(N_Supports) To MyW.Nd - 1
                    M2(N_Supports) += (PRight(i) + PLeft(i + 1)) * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) / 2 + LineLoadPerSq(i)
                Next
                M2(0) = M2(0) + LineLoadPerSq(icEl(N_Supports))
            End If
        Catch ex As Exception

        End Try

        ' For each span, ElToeStems sums its total load and ZS its moment about the lower joint.
        For i = 1 To iBottom
            ElToeStems = 0
            Dim ZS As Double = 0
            For j = icEl(i - 1) To icEl(i) - 1
                ElToeStems = ElToeStems + (PRight(j) + PLeft(j + 1)) * (MyW.RES.EL(j) - MyW.RES.EL(j + 1)) / 2 + LineLoadPerSq(j)
                ' Pressure varies linearly within a segment, from PLeft(j+1) at its bottom to
                ' PRight(j) at its top. myS is that slope per unit height.
                Dim myS As Double = (PRight(j) - PLeft(j + 1)) / (MyW.RES.EL(j) - MyW.RES.EL(j + 1))
                Dim imlocal As Double = MyW.RES.EL(j) - MyW.RES.EL(icEl(i))

                Dim imlocal2 As Double = MyW.RES.EL(j + 1) - MyW.RES.EL(icEl(i))
                ' Adds the closed-form integral of p(z)·z between heights imlocal2 and imlocal
                ' above the lower joint. A uniform 5 from 0 to 2 gives 5·4/2 = 10. A nodal line
                ' load adds its load times its height.
                ZS = ZS + PLeft(j + 1) * ((imlocal ^ 2) / 2 - (imlocal2 ^ 2) / 2) + myS * ((imlocal ^ 3) / 3 - (imlocal2 ^ 3) / 3) - myS * (imlocal2 * (imlocal ^ 2) / 2 - imlocal2 * (imlocal2 ^ 2) / 2)
                ZS = ZS + LineLoadPerSq(j) * imlocal
            Next
            ' Simple-beam reactions: moment about the lower joint over the span gives the
            ' upper-joint share M2(i-1), and the remainder goes to M1(i). A total of 10 with ZS 10
            ' on a 2 m span gives 5 and 5. After the loop, ElToeStems holds the lowest span's
            ' total, which is used by the toe checks.
            M2(i - 1) = ZS / ifB(i - 1)
            M1(i) = ElToeStems - M2(i - 1)
        Next


        ' A span's two end moments add a couple: their sum over the length is taken from the upper
        ' reaction and added to the lower one. spanM 6 on 3 m gives -2 and +2. msBot(0) and
        ' msTop(iBottom) stay 0.
        For i = 0 To iBottom - 1
            Dim spanM As Double = imyM1(i) + ic2(i + 1)
            msTop(i) = -spanM / ifB(i)
            msBot(i + 1) = spanM / ifB(i)
        Next

        For i = 0 To iBottom
            ' Joint reaction is both simple-span shares plus the end-moment shears on either side.
            RvB(i) = M1(i) + M2(i) + msTop(i) + msBot(i)
        Next
        '
        'this does this in revere
        'this will change - 4 years pass by
        For i = 0 To iBottom
            ' Reactions enter the shear pass as opposite-sign point loads at joint nodes, and QLd
            ' stays zero everywhere else.
            QLd(icEl(i)) = -RvB(i)
        Next
        'RETREIVE SIDE STAFF AND DISPLACEMENTS
        Call RedistributeSharedReactions(iRows, MySP, RvB)
        ' The loop stops at N_Supports, so an appended bottom joint with iRows -1 is never posted
        ' as a support. Its reaction is kept in RvB(iBottom) for the passive check.
        For i = 0 To N_Supports
            Call Place_SupportReaction(MyN, MySP(iRows(i)), MyW.S, RvB(i), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWi, DS.ProjectInfo)
        Next
        Call Place_Shear(MyN, MyW, ShearI, ShearJ, PLeft, PRight, LineLoadPerSq, QLd, MyWi)
        'Now Place Moments

        Call Place_Moment(MyN, MyW, Moment, ShearI, ShearJ, PLeft, PRight, LineLoadPerSq, MyWi)

        ' Wall stiffness is set from the finished moment diagram before slopes and deflections are
        ' integrated.
        Call SetUpWallEI(MyW, MyN, Moment, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)
        'put last to be added automatically zero deflection

        If IsCompletelyFail = False Then
            'bottom
            If iExcavation + 1 < MyW.Nd Then
                ' Zeroing loads, shears and moments below the bottom joint, plus its right-side
                ' pressure and j-end shear, makes the slope and deflection integration see the
                ' wall below the base as unloaded.
                PRight(iExcavation) = 0
                ShearJ(iExcavation) = 0
                For i = iExcavation + 1 To MyW.Nd
                    PLeft(i) = 0
                    PRight(i) = 0
                    ShearI(i) = 0
                    ShearJ(i) = 0
                    LineLoadPerSq(i) = 0
                    Moment(i) = 0
                Next
            End If

            'primary function should be for fixed based condistoins 2/13/2026
            Call Place_CantSlope(MyN, MyW, kSlope, Moment, ShearI, ShearJ, PLeft, PRight, LineLoadPerSq, DS.ProjectInfo, MyWi)
            Call Place_CantDeflections(MyN, MyW, Ldx, IC3, kSlope, Moment, ShearI, ShearJ, PLeft, PRight, LineLoadPerSq, DS.ProjectInfo, MyWi)

            ' Reallign_DX runs on each adjacent joint pair from the bottom upward: first the
            ' bottom joint to the lowest support, then each span in turn.
            Call Reallign_DX(MyN, MyW, iExcavation, icEl(N_Supports), Ldx, 0, 0, False, True, False)
            For i = N_Supports To 1 Step -1
                Call Reallign_DX(MyN, MyW, icEl(i), icEl(i - 1), Ldx, 0, 0, False, True, False)
            Next
        Else
            'placed slope and def 02/16/2026 it was not present
            Call Place_CantSlope(MyN, MyW, kSlope, Moment, ShearI, ShearJ, PLeft, PRight, LineLoadPerSq, DS.ProjectInfo, MyWi)
            Call Place_CantDeflections(MyN, MyW, Ldx, IC3, kSlope, Moment, ShearI, ShearJ, PLeft, PRight, LineLoadPerSq, DS.ProjectInfo, MyWi)

            ' Same order for the branch without a crossing, starting from the lowest pair of
            ' joints; a throw in an upper span is shown in a message box and does not stop the
            ' loop.
            Call Reallign_DX(MyN, MyW, icEl(iBottom), icEl(N_Supports - 1), Ldx, 0, 0, False, True, True)
            If N_Supports - 1 > 1 Then
                For i = N_Supports - 1 To 1 Step -1
                    Try
                        Call Reallign_DX(MyN, MyW, icEl(i), icEl(i - 1), Ldx, 0, 0, False, True, False)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try

                Next
            End If
        End If


        Try
            Dim c1, c2, c3, bmdr, btda As Double
            ' Concrete unit weight comes from the wall's material. It is used as is when MyU is 1
            ' and multiplied by ConvG when MyU is 2 or more.
            c1 = P3.Concrete(DS.Staging(Windex).RT_Wal.ConcMatIndex).g
            Select Case MyU
                Case 1

                    btda = c1
                Case Is >= 2
                    btda = c1 * DS.ProjectInfo.ConvG
            End Select

            Call Calc_RT_Wall_SelfW(DS.Staging(Windex).RT_Wal, c2, bmdr, c3, btda, P3.GeneralInfo, DS.Staging(Windex).MyWall.x)

            Dim BaseSoil As MODsoils.Soil = ModMain.SoilAt_XYZ_DS(MyN, MyW.RES.x, MyST.WallBottomActive, DS, MyB, P3.Soils, TempUserCode,
                                                    True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)

            ' Base friction scales c2 by tan of BaseDeltaPercent percent of the soil's FR at
            ' WallBottomActive. Adhesion is adhesionPer percent of c, so 50 and 20 give 10, which
            ' is then scaled by the base width for BetaWall and by ConvC.
            Dim DF As Double = c2 * Math.Tan(MyWi.BaseDeltaPercent * BaseSoil.FR / 100)
            Dim adhF As Double = MyWi.adhesionPer / 100 * BaseSoil.c
            Dim RPWwall As Double = DS.Staging(Windex).RT_Wal.ReturnWallBase(Mod_Math.RAD(MyWi.BetaWall))
            Dim gammaConcType As Double = DF + adhF * RPWwall * DS.ProjectInfo.ConvC

            If MyST.Use_FS_ROT = True Then
                ' Base resistance multiplied by the height from the lowest support down to the
                ' active wall bottom.
                Dim StabilityForce As Double = gammaConcType * (MyW.RES.EL(icEl(N_Supports)) - MyST.WallBottomActive)

                MyST.ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side,
                                             icEl(N_Supports),
                                             LineLoadPerSq, MyW.RES.EL(MyW.RES.iExc(MyN)), ElToeStems, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES,
                                             HasList, MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, 0, EchoString, MySpaceS, OptRecordXML, MyXML, IsHydro, MyWi, DS.ProjectInfo,
                                             StabilityForce)

            End If
            If IsCompletelyFail = False Then
                If MyST.Use_FS_PAS = True Then
                    'must recontribute the slab on the ground and include the water up to surface
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side,
                                                 icEl(N_Supports), LineLoadPerSq, MyW.RES.EL(MyW.RES.iExc(MyN)),
                                             RvB(iBottom), icEl(iBottom), myelev, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES,
                                             HasList, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, IsHydro, gammaConcType, MyWi, DS.ProjectInfo, 0)
                End If

            Else
                If MyST.Use_FS_PAS = True Then
                    ' Int floors the node sum, and the /2 result is rounded to an Integer with
                    ' ties to even, so 7 gives 4 and 9 gives 4.
                    Dim iMiddleExc As Integer = Int(icEl(N_Supports) + MyW.RES.iExc(MyN)) / 2
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side,
                                                 icEl(N_Supports), LineLoadPerSq, MyW.RES.EL(MyW.RES.iExc(MyN)), 0.0#,
                                             iMiddleExc, myelev,
                                             TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES,
                                             HasList, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres + gammaConcType, EchoString, MySpaceS, OptRecordXML, MyXML, IsHydro, gammaConcType, MyWi, DS.ProjectInfo, 0)
                End If
            End If

            ' If neither check is enabled, ToeFS and ReqToe keep their earlier values.
            If MyST.Use_FS_PAS = True And MyST.Use_FS_ROT = True Then
                MyST.ToeFS = Math.Min(MyST.ToeFSpas, MyST.ToeFSrot)
                MyST.ReqToe = Math.Max(myelev, ElToeStems)
            End If

            If MyST.Use_FS_PAS = True And MyST.Use_FS_ROT = False Then
                MyST.ToeFS = MyST.ToeFSpas
                MyST.ReqToe = myelev
            End If

            If MyST.Use_FS_PAS = False And MyST.Use_FS_ROT = True Then
                MyST.ToeFS = MyST.ToeFSrot
                MyST.ReqToe = ElToeStems
            End If


            ' A combined factor below 1 marks the stage failed. Any throw in this block forces
            ' ToeFS to 1 and marks the stage failed.
            If MyST.ToeFS < 1 Then
                MyST.HasFailed = True
            Else
                MyST.HasFailed = False
            End If
        Catch ex As Exception
            MyST.ToeFS = 1
            MyST.HasFailed = True
        End Try

        If Not IsCompletelyFail Then
            ' Moment and ShearJ go to Set_Value from the bottom joint node to Nd, while ShearI
            ' starts one node lower.
            Call Set_Value(0, icEl(iBottom), MyW.Nd, Moment)
            Call Set_Value(0, icEl(iBottom), MyW.Nd, ShearJ)
            Try
                Call Set_Value(0, icEl(iBottom) + 1, MyW.Nd, ShearI)
            Catch ex As Exception

            End Try
        End If

        ' Every node from 0 to Nd is written into stage column MyN, with deflection taken from
        ' Ldx.
        For i = 0 To MyW.Nd
            MyW.RES.VI(i, MyN) = ShearI(i)
            MyW.RES.VJ(i, MyN) = ShearJ(i)
            MyW.RES.M(i, MyN) = Moment(i)
            MyW.dx(i, MyN) = Ldx(i)
        Next


    End Sub

End Module
