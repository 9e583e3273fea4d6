' Transfers the shear that connected wale segments carry at a junction into axial force along this
' segment's stations, and then adjusts that axial distribution. The shear used is one of three
' values from the connected wale at the clamped stage index: an end value, the jump VJ − VI at the
' station where the wales meet in plan, or the change across a pin station. It is projected onto
' this wale's axis with the cosine of the angle between this wale and the connected wale's normal.
' Every axial edit goes into MyWaler.RES(MyN).PI and PJ, through AddForceToAxialFromJnode,
' AdjustAxial or direct PJ writes, so the result depends on the order in which callers apply these
' steps. BalanceOutAxial lifts the whole distribution so the last station is not negative, and
' ReduceShearAlongWaler removes interface friction interval by interval, clamping at zero, while
' the remaining functions clear stored XML rows and look up section stiffness.
Imports HelixPile.MODprojectInfo

Partial Module MOD_Wales3D




    Partial Public Class WaleSegment

#Region "WaleDefinition"

        ''' <summary>
        ''' Finds the axial force this wale takes from Wconnected on its start side and adds it from
        ''' station iOFF1 onward through AddForceToAxialFromJnode. The shear is taken from an end of
        ''' Wconnected when their plan nodes match, otherwise from the jump where a ray along
        ''' Wconnected crosses this wale, and, with OptConsiderShearPTS and an end match, from the
        ''' change across Wconnected's start pin. iOFF1 is written only in the intersection path;
        ''' otherwise the caller's value is used.
        ''' </summary>
        Private Sub AddAxialWalerLoadBaseStart(ByRef MyN As Integer,
                                           ByRef P3 As Project3D_Deep,
                                           ByRef W3 As List(Of WaleSegment),
                                            ByRef Wconnected As WaleSegment,
                                            ByRef myANG As Double, ByRef iOFF1 As Integer, ByRef OptConsiderShearPTS As Boolean)

            Dim tempF As Double
            ' Clamps the stage index to the connected wale's result range, so MyN = 5 with
            ' IsActive bounded at 3 reads stage 3.
            Dim MyToN As Integer = Math.Min(MyN, Wconnected.IsActive.GetUpperBound(0))
            ' Adding π/2 turns the connected wale's horizontal direction into its normal, the
            ' direction its shear acts in plan.
            Dim OppositeAngle As Double = Wconnected.GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            OppositeAngle += Math.PI / 2
            Dim x_To As Integer = Wconnected.MyWaler.x.GetUpperBound(0)
            Dim AxialSet As Boolean
            ' myNodes are the connected wale's end nodes and MyOPPneighbouringNodes are this
            ' wale's; the DeltaShear lists come from the same call with two extra arguments and
            ' are used only when a crossing does not land on a plain node.
            Dim myNodes As List(Of NODE) = Wconnected.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True)
            Dim myNodesDeltaShear As List(Of NODE) = Wconnected.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True, True, P3)
            Dim MyOPPneighbouringNodes As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True)
            Dim MyOPPneighbouringNodesDELTAShear As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True, True, P3)

            ' The end-match paths apply only when this wale has no extension on that side; if both
            ' the start and end checks match, the end result overwrites the start one.
            If HasExtensionStart(W3) = False Then
                If Wconnected.WalesMatchW2PlanNodesOnStart(Me) Then
                    Dim MineToConnectedclosestNODE As Double = Node_DistancePlan(MyOPPneighbouringNodes(0), myNodes(0))
                    Dim Dist2 As Double = Node_DistancePlan(MyOPPneighbouringNodes(0), myNodes(1))
                    ' Picks whichever end of the connected wale is nearer this wale's first node:
                    ' VJ at its station 0, or the negated VI at its last station.
                    If MineToConnectedclosestNODE < Dist2 Then
                        tempF = Wconnected.MyWaler.RES(MyToN).VJ(0)
                    Else
                        tempF = -Wconnected.MyWaler.RES(MyToN).VI(x_To)
                    End If
                    AxialSet = True
                End If
            End If
            If HasExtensionEnd(W3) = False Then

                If Wconnected.WalesMatchW2PlanNodesOnEnd(Me) Then
                    Dim MineToConnectedclosestNODE As Double = Node_DistancePlan(MyOPPneighbouringNodes(1), myNodes(0))
                    Dim Dist2 As Double = Node_DistancePlan(MyOPPneighbouringNodes(1), myNodes(1))
                    If MineToConnectedclosestNODE < Dist2 Then
                        tempF = Wconnected.MyWaler.RES(MyToN).VJ(0)
                    Else
                        tempF = -Wconnected.MyWaler.RES(MyToN).VI(x_To)
                    End If
                    AxialSet = True
                End If
            End If
            ' With no matching end, the force is taken where a ray cast from the connected wale's
            ' first node along its own direction crosses this wale's segment in plan.
            If AxialSet = False Then
                Dim MineToConnectedFirstNODE As New NODE(False)
                Dim MineToConnectedclosestNODE As New NODE(False)
                Dim myANG2 As Double = FindAnglefromX(myNodes(0), myNodes(1))

                If VectorLineSegmentIntersect(myNodes(0), myANG2, MyOPPneighbouringNodes(0), MyOPPneighbouringNodes(1), MineToConnectedFirstNODE, True) Then
                    Dim Dist1 As Double
                    ' When the crossing coincides with a connected end node, the offset is
                    ' measured from this wale's first node; otherwise the crossing is recomputed
                    ' against the DeltaShear nodes and measured from those.
                    If NodesMatchPlan(myNodes(0), MineToConnectedFirstNODE, True) Then
                        Dist1 = Node_DistancePlan(MyOPPneighbouringNodes(0), MineToConnectedFirstNODE)
                        MineToConnectedclosestNODE = myNodes(0)
                    Else
                        If NodesMatchPlan(myNodes(1), MineToConnectedFirstNODE, True) Then
                            Dist1 = Node_DistancePlan(MyOPPneighbouringNodes(0), MineToConnectedFirstNODE)

                            MineToConnectedclosestNODE = myNodes(0)
                        Else
                            VectorLineSegmentIntersect(myNodes(0), myANG2, MyOPPneighbouringNodesDELTAShear(0), MyOPPneighbouringNodesDELTAShear(1), MineToConnectedFirstNODE, True)
                            Dist1 = Node_DistancePlan(MyOPPneighbouringNodesDELTAShear(0), MineToConnectedFirstNODE)
                            MineToConnectedclosestNODE = myNodesDeltaShear(0)
                        End If
                    End If
                    ' Converts the offset along this wale into a station index, which also becomes
                    ' the caller's iOFF1.
                    iOFF1 = Find_iAtX(Dist1)


                    ' The distance along the connected wale is capped at its last l value, so the
                    ' station lookup stays within its length.
                    Dim tempDIst As Double = Math.Min(Node_DistancePlan(MineToConnectedFirstNODE, MineToConnectedclosestNODE), Wconnected.MyWaler.l(Wconnected.MyWaler.l.GetUpperBound(0)))
                    Dim i_at_x As Integer = Wconnected.Find_iAtX(tempDIst)
                    ' VJ − VI at one station is the jump in the connected wale's shear there, the
                    ' load concentrated at that station; VI = −20 and VJ = 35 give 55.
                    tempF = (Wconnected.MyWaler.RES(MyToN).VJ(i_at_x) - Wconnected.MyWaler.RES(MyToN).VI(i_at_x))
                Else
                    ' If the forward ray misses, the reversed direction (second node toward first)
                    ' is tried from the same first node; if that also misses, tempF stays 0 and
                    ' nothing is added.
                    myANG2 = FindAnglefromX(myNodes(1), myNodes(0))
                    If VectorLineSegmentIntersect(myNodes(0), myANG2, MyOPPneighbouringNodes(0), MyOPPneighbouringNodes(1), MineToConnectedFirstNODE, True) Then
                        Dim MineToFIRSTnewDistance As Double
                        If NodesMatchPlan(myNodes(0), MineToConnectedFirstNODE, True) Then
                            MineToFIRSTnewDistance = Node_DistancePlan(MyOPPneighbouringNodes(0), MineToConnectedFirstNODE)
                            MineToConnectedclosestNODE = myNodes(0)
                        Else
                            If NodesMatchPlan(myNodes(1), MineToConnectedFirstNODE, True) Then
                                MineToFIRSTnewDistance = Node_DistancePlan(MyOPPneighbouringNodes(0), MineToConnectedFirstNODE)

                                MineToConnectedclosestNODE = myNodes(0)
                            Else
                                VectorLineSegmentIntersect(myNodes(0), myANG2, MyOPPneighbouringNodesDELTAShear(0), MyOPPneighbouringNodesDELTAShear(1), MineToConnectedFirstNODE, True)
                                MineToFIRSTnewDistance = Node_DistancePlan(MyOPPneighbouringNodesDELTAShear(0), MineToConnectedFirstNODE)
                                MineToConnectedclosestNODE = myNodesDeltaShear(0)
                            End If
                        End If
                        iOFF1 = Find_iAtX(MineToFIRSTnewDistance)
                        Dim tempDIst As Double = Math.Min(Node_DistancePlan(MineToConnectedFirstNODE, MineToConnectedclosestNODE), Wconnected.MyWaler.l(Wconnected.MyWaler.l.GetUpperBound(0)))
                        Dim i_at_x As Integer = Wconnected.Find_iAtX(tempDIst)
                        tempF = (Wconnected.MyWaler.RES(MyToN).VJ(i_at_x) - Wconnected.MyWaler.RES(MyToN).VI(i_at_x))
                    End If
                End If
            End If
            ' For a pinned start on the connected wale, the end value is replaced by the change
            ' from VJ at the pin station to VI at the next station.
            If OptConsiderShearPTS = True And AxialSet = True Then
                If Wconnected.StartFixPointType > 0 And Wconnected.StartWalerIndex >= 0 Then
                    Dim XPOSITION As Double = Wconnected.ReturnCornerPointPinDistanceFromStart(Wconnected.StartFixPointType, P3)
                    Dim i_at_PT As Integer = Wconnected.Find_iAtX(XPOSITION)
                    Dim iK As Integer = i_at_PT + 1
                    tempF = Wconnected.MyWaler.RES(MyToN).VI(iK) - Wconnected.MyWaler.RES(MyToN).VJ(i_at_PT)

                End If
            End If
            ' Projects onto this wale's axis: when myANG equals OppositeAngle the cosine is 1, so
            ' tempF = 40 adds −40; when they differ by 90° the cosine is 0 and nothing is added.
            Dim ConnF As Double = -tempF * Math.Cos(myANG - OppositeAngle)
            AddForceToAxialFromJnode(MyN, iOFF1, ConnF)
        End Sub
        ''' <summary>
        ''' End-side counterpart of AddAxialWalerLoadBaseStart. End values are used only when
        ''' Wconnected has no extension at either end, the intersection path moves the load to
        ''' x_from, and the result may be written into PJ directly instead of added from a station
        ''' onward.
        ''' </summary>
        Private Sub AddAxialWalerLoadBaseEND(ByRef MyN As Integer,
                                           ByRef P3 As Project3D_Deep,
                                           ByRef W3 As List(Of WaleSegment),
                                            ByRef Wconnected As WaleSegment,
                                            ByRef myANG As Double, ByRef iOFF1 As Integer, ByRef OptConsiderShearPTS As Boolean)

            Dim MyToN As Integer = Math.Min(MyN, Wconnected.IsActive.GetUpperBound(0))
            Dim OppositeAngle As Double = Wconnected.GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            OppositeAngle += Math.PI / 2
            Dim x_To As Integer = Wconnected.MyWaler.x.GetUpperBound(0)
            Dim AxialSet As Boolean
            Dim tempF As Double
            Dim myNodes As List(Of NODE) = Wconnected.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True)
            Dim myNodesDeltaShear As List(Of NODE) = Wconnected.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True, True, P3)
            Dim MyOPPneighbouringNodes As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True)
            Dim AxialFromIntersect As Boolean

            If HasExtensionStart(W3) = False Then

                If Wconnected.WalesMatchW2PlanNodesOnStart(Me) Then
                    ' If Wconnected has any extension, the end value is skipped and the
                    ' intersection path below decides the force.
                    If Wconnected.HasExtensionEnd(W3) = False And Wconnected.HasExtensionStart(W3) = False Then
                        Dim iA As Integer = 0
                        Dim MineToConnectedclosestNODE As Double = Node_DistancePlan(MyOPPneighbouringNodes(0), myNodes(0))
                        Dim Dist2 As Double = Node_DistancePlan(MyOPPneighbouringNodes(0), myNodes(1))
                        ' No sign flip here, unlike the start-side method: the nearer end gives VI
                        ' at the last station or VJ at station 0.
                        If Dist2 < MineToConnectedclosestNODE Then
                            iA = (Wconnected.MyWaler.RES(MyToN).VI.GetUpperBound(0))
                            tempF = Wconnected.MyWaler.RES(MyToN).VI(iA)
                        Else
                            tempF = Wconnected.MyWaler.RES(MyToN).VJ(iA)
                        End If
                        AxialSet = True
                    End If
                End If
            End If
            If HasExtensionEnd(W3) = False Then

                If Wconnected.WalesMatchW2PlanNodesOnEnd(Me) Then
                    Dim i_from_plus As Integer = x_To
                    Dim iA As Integer = 0
                    If Wconnected.HasExtensionEnd(W3) = False And Wconnected.HasExtensionStart(W3) = False Then
                        Dim MineToConnectedclosestNODE As Double = Node_DistancePlan(MyOPPneighbouringNodes(1), myNodes(0))
                        Dim Dist2 As Double = Node_DistancePlan(MyOPPneighbouringNodes(1), myNodes(1))
                        If Dist2 < MineToConnectedclosestNODE Then
                            iA = (Wconnected.MyWaler.RES(MyToN).VJ.GetUpperBound(0))
                            tempF = Wconnected.MyWaler.RES(MyToN).VI(iA)
                        Else
                            tempF = Wconnected.MyWaler.RES(MyToN).VJ(iA)
                        End If
                        AxialSet = True
                    End If
                End If
            End If
            ' By default the force goes to this wale's last station; the intersection paths move
            ' it to the station where the wales cross.
            Dim x_from As Integer = MyWaler.x.GetUpperBound(0)
            If AxialSet = False Then
                Dim myANG2 As Double = FindAnglefromX(myNodes(0), myNodes(1))
                Dim MyOPPneighbouringNodesDELTAShear As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True, True, P3)

                Dim MineToConnectedFirstNODE As New NODE(False)
                Dim MineToConnectedclosestNODE As New NODE(False)
                ' The first ray starts at the connected wale's DeltaShear first node and is tested
                ' against this wale's DeltaShear segment.
                If VectorLineSegmentIntersect(myNodesDeltaShear(0), myANG2, MyOPPneighbouringNodesDELTAShear(0), MyOPPneighbouringNodesDELTAShear(1), MineToConnectedFirstNODE, True) Then
                    Dim MineToFIRSTnewDistance As Double
                    If NodesMatchPlan(myNodes(0), MineToConnectedFirstNODE, True) Then
                        MineToFIRSTnewDistance = Node_DistancePlan(MyOPPneighbouringNodes(0), MineToConnectedFirstNODE)
                        MineToConnectedclosestNODE = myNodes(0)
                    Else
                        If NodesMatchPlan(myNodes(1), MineToConnectedFirstNODE, True) Then
                            MineToFIRSTnewDistance = Node_DistancePlan(MyOPPneighbouringNodes(0), MineToConnectedFirstNODE)

                            MineToConnectedclosestNODE = myNodes(0)
                        Else
                            VectorLineSegmentIntersect(myNodes(0), myANG2, MyOPPneighbouringNodesDELTAShear(0), MyOPPneighbouringNodesDELTAShear(1), MineToConnectedFirstNODE, True)
                            MineToFIRSTnewDistance = Node_DistancePlan(MyOPPneighbouringNodesDELTAShear(0), MineToConnectedFirstNODE)
                            MineToConnectedclosestNODE = myNodesDeltaShear(0)
                        End If
                    End If


                    iOFF1 = Find_iAtX(MineToFIRSTnewDistance)

                    ' Unlike the start-side method, this distance is not capped at the connected
                    ' wale's length.
                    Dim tempDIst As Double = Node_DistancePlan(MineToConnectedFirstNODE, MineToConnectedclosestNODE)
                    x_from = iOFF1
                    Dim i_at_x As Integer = Wconnected.Find_iAtX(tempDIst)
                    tempF = (Wconnected.MyWaler.RES(MyToN).VJ(i_at_x) - Wconnected.MyWaler.RES(MyToN).VI(i_at_x))
                    AxialFromIntersect = True
                Else
                    ' The retry casts the reversed direction from the connected wale's plain first
                    ' node against this wale's plain end nodes.
                    myANG2 = FindAnglefromX(myNodes(1), myNodes(0))

                    If VectorLineSegmentIntersect(myNodes(0), myANG2, MyOPPneighbouringNodes(0), MyOPPneighbouringNodes(1), MineToConnectedFirstNODE, True) Then
                        Dim MineToFIRSTnewDistance As Double
                        If NodesMatchPlan(myNodes(0), MineToConnectedFirstNODE, True) Then
                            MineToFIRSTnewDistance = Node_DistancePlan(MyOPPneighbouringNodes(0), MineToConnectedFirstNODE)
                            MineToConnectedclosestNODE = myNodes(0)
                        Else
                            If NodesMatchPlan(myNodes(1), MineToConnectedFirstNODE, True) Then
                                MineToFIRSTnewDistance = Node_DistancePlan(MyOPPneighbouringNodes(0), MineToConnectedFirstNODE)

                                MineToConnectedclosestNODE = myNodes(0)
                            Else
                                VectorLineSegmentIntersect(myNodes(0), myANG2, MyOPPneighbouringNodesDELTAShear(0), MyOPPneighbouringNodesDELTAShear(1), MineToConnectedFirstNODE, True)
                                MineToFIRSTnewDistance = Node_DistancePlan(MyOPPneighbouringNodesDELTAShear(0), MineToConnectedFirstNODE)
                                MineToConnectedclosestNODE = myNodesDeltaShear(0)
                            End If
                        End If
                        iOFF1 = Find_iAtX(MineToFIRSTnewDistance)



                        Dim tempDIst As Double = (Node_DistancePlan(MineToConnectedFirstNODE, MineToConnectedclosestNODE))
                        x_from = iOFF1
                        Dim i_at_x As Integer = Wconnected.Find_iAtX(tempDIst)
                        ' VI − VJ here, the opposite order to the forward-ray case.
                        tempF = (Wconnected.MyWaler.RES(MyToN).VI(i_at_x) - Wconnected.MyWaler.RES(MyToN).VJ(i_at_x))
                        AxialFromIntersect = True
                    End If
                End If
            End If
            ' The pin override applies whenever the force did not come from an intersection,
            ' including when no end match was found and tempF is still 0.
            If OptConsiderShearPTS = True And AxialFromIntersect = False Then
                If Wconnected.EndFixPointType > 0 And Wconnected.EndWalerIndex >= 0 Then
                    ' The end-side pin distance is measured from Wconnected's start, and the
                    ' change from VJ at that station to VI at the next replaces tempF.
                    Dim XPOSITION As Double = Wconnected.ReturnCornerPointPinDistanceEndFromStart(Wconnected.EndFixPointType, Wconnected, P3, False)
                    Dim i_at_PT As Integer = Wconnected.Find_iAtX(XPOSITION)
                    Dim iK As Integer = i_at_PT + 1
                    tempF = (Wconnected.MyWaler.RES(MyToN).VI(iK) - Wconnected.MyWaler.RES(MyToN).VJ(i_at_PT))

                End If
            End If
            ' Not negated, unlike the start-side method.
            Dim ConnF As Double = tempF * Math.Cos(myANG - OppositeAngle)
            ' For a crossing inside the wale the force is added from x_from to the end; at the
            ' last station nothing lies beyond, so PJ is set directly to PI − ConnF.
            If AxialFromIntersect = True Then
                Dim xUB As Integer = MyWaler.x.GetUpperBound(0)
                If x_from = xUB Then
                    MyWaler.RES(MyN).PJ(x_from) = MyWaler.RES(MyN).PI(x_from) - ConnF
                Else
                    AddForceToAxialFromJnode(MyN, x_from, ConnF)
                End If
            Else
                ' With no start connection and no axial force yet (PI sums to 0), the magnitude is
                ' added from station 0 so the whole wale carries it; otherwise PJ at the last
                ' station becomes PI − ConnF, so PI = 60 and ConnF = 25 give 35.
                If StartWalerIndex < 0 Then
                    If ArraySum(MyWaler.RES(MyN).PI) = 0 Then
                        AddForceToAxialFromJnode(MyN, 0, Math.Abs(ConnF))
                    Else
                        MyWaler.RES(MyN).PJ(x_from) = MyWaler.RES(MyN).PI(x_from) - ConnF

                    End If
                Else
                    MyWaler.RES(MyN).PJ(x_from) = MyWaler.RES(MyN).PI(x_from) - ConnF

                End If
            End If

        End Sub
        ''' <summary>
        ''' Turns the end shear of the wales attached at this wale's start and end, skipping an
        ''' index equal to MyIndex, into positive axial load. The start load is added from station 0
        ''' through the whole wale, and the end load sets PJ at the last station to PI minus that
        ''' load.
        ''' </summary>
        Public Sub PassUnbalancedAxialLoadFromConnectedWalers(ByRef MyN As Integer, ByRef W3 As List(Of WaleSegment), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim WalerAngle As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            Dim jx As Integer
            If StartWalerIndex >= 0 And Not StartWalerIndex = MyIndex Then

                Dim tempF As Double
                Dim tempDIrect As Double
                Dim j1 As Integer = StartWalerIndex
                Dim toN As Integer = Math.Min(MyN, W3(j1).IsActive.GetUpperBound(0))
                Dim OppositeAngle As Double = W3(j1).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                OppositeAngle += Math.PI / 2


                ' When this wale's N1() equals the connected wale's N1, its VJ at station 0 is
                ' used; otherwise its VI at the last station.
                If N1() = W3(j1).N1 Then
                    tempF = W3(j1).MyWaler.RES(toN).VJ(0)
                Else
                    jx = W3(j1).MyWaler.x.GetUpperBound(0)
                    tempF = W3(j1).MyWaler.RES(toN).VI(jx)
                End If

                ' Math.Abs makes the load positive whatever the sign of the shear or angle; tempF
                ' = −30 with a 60° difference gives 15.
                tempDIrect = Math.Abs(tempF * Math.Cos(WalerAngle - OppositeAngle))
                AddForceToAxialFromJnode(MyN, 0, tempDIrect)
            End If
            If EndWalerIndex >= 0 And Not EndWalerIndex = MyIndex Then

                Dim j1 As Integer = EndWalerIndex
                Dim toN As Integer = Math.Min(MyN, W3(j1).IsActive.GetUpperBound(0))
                Dim OppositeAngle As Double = W3(j1).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                OppositeAngle += Math.PI / 2
                Dim tempF As Double
                Dim tempDIrect As Double
                If N1() = W3(j1).N1 Then

                    tempF = W3(j1).MyWaler.RES(toN).VJ(0)
                Else
                    jx = W3(j1).MyWaler.x.GetUpperBound(0)
                    tempF = W3(j1).MyWaler.RES(toN).VI(jx)
                End If

                tempDIrect = Math.Abs(tempF * Math.Cos(WalerAngle - OppositeAngle))
                jx = MyWaler.x.GetUpperBound(0)    'iJ
                ' Writes rather than adds, so any earlier PJ at the last station is replaced; PI =
                ' 50 and tempDIrect = 30 leave PJ = 20.
                MyWaler.RES(MyN).PJ(jx) = MyWaler.RES(MyN).PI(jx) - tempDIrect
            End If
        End Sub
        ''' <summary>
        ''' Returns the plan distance between the first node of the GetStartEndNodes list built with
        ''' True and the first node of the list built with False, or 0 when the True list has fewer
        ''' than two nodes.
        ''' </summary>
        Public Function GetExtensionStartLength(ByRef P3 As Project3D_Deep, ByRef W3 As List(Of WaleSegment)) As Double

            Dim OneDeadEnd As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, False)
            Dim OneOpposite As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True)
            If OneOpposite.Count > 1 Then
                Return Node_DistancePlan(OneOpposite(0), OneDeadEnd(0))
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Same as GetExtensionStartLength but measured between the second nodes of the two lists.
        ''' </summary>
        Public Function GetExtensionEndLength(ByRef P3 As Project3D_Deep, ByRef W3 As List(Of WaleSegment)) As Double

            Dim OneDeadEnd As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, False)
            Dim OneOpposite As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True)
            If OneOpposite.Count > 1 Then
                Return Node_DistancePlan(OneOpposite(1), OneDeadEnd(1))
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Adds a point axial load at station iSP: PJ(iSP) and both PI and PJ of every later
        ''' station rise by Faxial, so the jump sits at iSP. With iSP = 1 of stations 0–3, station 0
        ''' and PI(1) stay unchanged. A zero force or an index past the last station changes
        ''' nothing.
        ''' </summary>
        Private Sub AddForceToAxialFromJnode(ByRef MyN As Integer, ByRef iSP As Integer, ByRef Faxial As Double)
            If Faxial = 0 Then Exit Sub
            Dim iB As Integer = MyWaler.x.GetUpperBound(0)
            If iSP > iB Then Exit Sub
            For i = (iSP + 1) To iB
                MyWaler.RES(MyN).PJ(i) += Faxial
                MyWaler.RES(MyN).PI(i) += Faxial
            Next
            MyWaler.RES(MyN).PJ(iSP) += Faxial
        End Sub

        ''' <summary>
        ''' If PJ at the last station is negative, shifts every PI and PJ up by that amount, so
        ''' PJ(last) = −12 becomes 0 and every other value rises by 12; a non-negative value leaves
        ''' the arrays untouched.
        ''' </summary>
        Public Sub BalanceOutAxial(ByRef MyN As Integer)


            Dim xUB As Integer = MyWaler.x.GetUpperBound(0)  'iJ
            If MyWaler.RES(MyN).PJ(xUB) < 0 Then
                Dim FCorrectionONLY As Double = Math.Abs(MyWaler.RES(MyN).PJ(xUB))
                Dim i As Integer
                For i = 0 To xUB
                    MyWaler.RES(MyN).PJ(i) += FCorrectionONLY
                    MyWaler.RES(MyN).PI(i) += FCorrectionONLY
                Next
            End If


        End Sub
        ''' <summary>
        ''' Chooses the friction direction at the clamped stage: PI at the last station above PJ at
        ''' station 0 runs the reduction with StartToEndB False, otherwise True, ties included.
        ''' </summary>
        Sub ReduceAxialForShearAlongWaler(ByRef MyN1 As Integer)
            Dim i As Integer
            Dim j As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            i = MyWaler.x.GetUpperBound(0)
            If MyWaler.RES(j).PI(i) > MyWaler.RES(j).PJ(0) Then
                ReduceShearAlongWaler(j, False)
            Else
                ReduceShearAlongWaler(j, True)
            End If
        End Sub
        ''' <summary>
        ''' Same comparison as ReduceAxialForShearAlongWaler, returned as a flag.
        ''' </summary>
        Function AxialLoadingIsTowardsEnd(ByRef MyN1 As Integer) As Boolean
            Dim i As Integer
            Dim j As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            i = MyWaler.x.GetUpperBound(0)
            If MyWaler.RES(j).PI(i) > MyWaler.RES(j).PJ(0) Then
                Return True
            Else
                Return False
            End If


        End Function
        ''' <summary>
        ''' Ties, where both ends are equal, count as towards the start.
        ''' </summary>
        Function AxialLoadingIsTowardsStart(ByRef MyN As Integer) As Boolean
            Return Not AxialLoadingIsTowardsEnd(MyN)

        End Function
        ''' <summary>
        ''' Subtracts interface friction interval by interval: each interval's load is the trapezoid
        ''' 0.5·(wj at one end + wi at the other)·length, times AddMultiplier and
        ''' tan(deltaInterface°). wj = 10, wi = 20, length 2 and 45° give −30.
        ''' </summary>
        Sub ReduceShearAlongWaler(ByRef MyN As Integer, ByRef StartToEndB As Boolean,
                              Optional AddMultiplier As Double = 1)
            Dim tempF As Double
            Dim i As Integer
            Dim xi As Integer = MyWaler.x.GetUpperBound(0)

            Dim ib As Integer = 1
            Dim ik As Integer = xi
            Dim step1 As Integer = 1
            ' The two branches differ only by the AddMultiplier factor, which is 1 here.
            If AddMultiplier = 1 Then
                If StartToEndB = False Then
                    ' Forward case: interval i−1..i reduces stations i to the last, so station k
                    ' loses the friction of every interval up to k.
                    For i = ib To ik Step step1
                        tempF = (-0.5 * (MyWaler.RES(MyN).wj(i - 1) + MyWaler.RES(MyN).wi(i)) * (MyWaler.l(i) - MyWaler.l(i - 1))) * Math.Tan((deltaInterface * Math.PI / 180))
                        AdjustAxial(MyN, i, xi, tempF)
                    Next
                Else
                    ' Reverse case runs from the last interval down: interval i..i+1 reduces
                    ' stations 0 to i.
                    ib = xi - 1
                    ik = 0
                    step1 = -1
                    For i = ib To ik Step step1
                        tempF = (-0.5 * (MyWaler.RES(MyN).wj(i + 1) + MyWaler.RES(MyN).wi(i)) * (MyWaler.l(i + 1) - MyWaler.l(i))) * Math.Tan((deltaInterface * Math.PI / 180))
                        AdjustAxial(MyN, 0, i, tempF)

                    Next
                End If

            Else

                If StartToEndB = False Then
                    For i = ib To ik Step step1
                        tempF = (-AddMultiplier * 0.5 * (MyWaler.RES(MyN).wj(i - 1) + MyWaler.RES(MyN).wi(i)) * (MyWaler.l(i) - MyWaler.l(i - 1))) * Math.Tan((deltaInterface * Math.PI / 180))
                        AdjustAxial(MyN, i, xi, tempF)
                    Next
                Else
                    ib = xi - 1
                    ik = 0
                    step1 = -1
                    For i = ib To ik Step step1
                        tempF = (-AddMultiplier * 0.5 * (MyWaler.RES(MyN).wj(i + 1) + MyWaler.RES(MyN).wi(i)) * (MyWaler.l(i + 1) - MyWaler.l(i))) * Math.Tan((deltaInterface * Math.PI / 180))
                        AdjustAxial(MyN, 0, i, tempF)
                    Next
                End If
            End If


        End Sub
        ''' <summary>
        ''' Runs the friction pass with twice the per-interval term.
        ''' </summary>
        Sub ReverseShearAlongWaler(ByRef MyN As Integer, ByRef FinalUnbalanceStartToEndB As Boolean)
            ReduceShearAlongWaler(MyN, FinalUnbalanceStartToEndB, 2)
        End Sub
        ''' <summary>
        ''' Adds tempF to PI and PJ of stations i1 to i2, then floors each at 0, so a reduction
        ''' larger than the current force stops at zero and the excess is not carried to later
        ''' calls.
        ''' </summary>
        Sub AdjustAxial(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef tempF As Double)
            Dim i As Integer
            For i = i1 To i2 Step 1
                MyWaler.RES(MyN).PJ(i) += tempF
                MyWaler.RES(MyN).PI(i) += tempF

            Next
            For i = i1 To i2 Step 1
                MyWaler.RES(MyN).PJ(i) = Math.Max(MyWaler.RES(MyN).PJ(i), 0)
                MyWaler.RES(MyN).PI(i) = Math.Max(MyWaler.RES(MyN).PI(i), 0)
            Next
        End Sub
        ''' <summary>
        ''' Empties MyRow of every stored XML result except those at iSTRmaxM and iSTRmaxV.
        ''' </summary>
        Private Sub ClearXMLresults(ByRef MyRES As WalerBeamStageResults)
            ' Any error, such as an unallocated array, jumps to the end and leaves the remaining
            ' rows as they are.
            On Error GoTo failed
            For i = 0 To MyRES.MyXML.GetUpperBound(0)

                If Not i = MyRES.iSTRmaxM And Not i = MyRES.iSTRmaxV Then
                    MyRES.MyXML(i).MyRow.Clear()
                End If
            Next
failed:
        End Sub
        ''' <summary>
        ''' The single-argument overloads pass P3.GeneralInfo along with P3 to the two-argument
        ''' versions.
        ''' </summary>
        Function Return_EI(ByRef P3 As Project3D_Deep) As Double
            Return Return_EI(P3.GeneralInfo, P3)
        End Function
        Function Return_E(ByRef P3 As Project3D_Deep) As Double
            Return Return_E(P3.GeneralInfo, P3)
        End Function
        Function Return_I(ByRef P3 As Project3D_Deep) As Double
            Return Return_I(P3.GeneralInfo, P3)

        End Function


        ''' <summary>
        ''' Looks up EI at WL_Index by WalerSectionType: 1 uses HydraulicWalers, 0 uses
        ''' TimberWalerSections with P3.Timber, 2 uses WaleSection_EI; any other type reaches End
        ''' Function and returns 0.
        ''' </summary>
        Function Return_EI(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
            Select Case WalerSectionType
                Case 1
                    Return P3.HydraulicWalers(WL_Index).ReturnEI(MyI)
                Case 0
                    Return P3.TimberWalerSections(WL_Index).ReturnEI(MyI, P3.Timber)
                Case 2
                    Return WaleSection_EI(P3.WaleSections(WL_Index), MyI, P3)
            End Select
        End Function
#End Region
    End Class

End Module
