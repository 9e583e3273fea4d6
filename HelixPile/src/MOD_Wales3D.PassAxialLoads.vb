' Turns support forces and neighbouring walers' results into axial loads on a waler segment for
' construction stage MyN, and also pushes the waler's fix-point forces back into the supports.
' PassLoadToSupportsNew writes those fix-point totals into the FxST/FxEND loads of struts and
' anchors. The PassAxialLoadFrom routines do the reverse: they read support forces or neighbouring
' walers' RES results and add the part acting along this waler to its nodes, mostly through
' AddForceToAxialFromJnode. Stage indexes into other objects are clamped to those objects' own
' array bounds, and degree values (anchor angleZ, the WaleSegment_AzAngle azimuth) go through RAD
' before use.
Partial Module MOD_Wales3D
    Partial Public Class WaleSegment

        ''' <summary>
        ''' Distributes FXtotal(i), the force at each fix point, over the strut or anchor at that
        ''' point and the supports in its n_SP_common list, at stage MyN. fixPT must hold at least
        ''' as many entries as FXtotal, since both loops index fixPT by FXtotal's bounds. Unless
        ''' AddToExistingLoad is True, the targeted loads are zeroed first so that repeated calls
        ''' replace rather than accumulate.
        ''' </summary>
        Private Sub PassLoadToSupportsNew(ByRef MyN As Integer, ByRef fixPT As List(Of WalerFixityHelper), ByRef S3 As List(Of Strut3DD), ByRef FXtotal() As Double, ByRef A3 As List(Of Anchor3D), ByRef P3 As Project3D_Deep, Optional AddToExistingLoad As Boolean = False)
            ' A missing or empty fix-point list leaves every support load unchanged.
            If fixPT Is Nothing OrElse fixPT.Count = 0 Then
                Return
            End If

            ' The wale direction is turned by -90 degrees to the wale normal; a strut whose plan
            ' angle equals it has cosine 1 below.
            Dim AngleWaleMyDirection As Double = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            AngleWaleMyDirection += -Math.PI / 2
            Dim MyAngle As Double
            ' Only the side named by MySD is cleared; anchors are only ever loaded at their start,
            ' and type 2 fix points are skipped in both passes.
            If AddToExistingLoad = False Then
                For i = 0 To FXtotal.GetUpperBound(0)
                    Dim obj = fixPT(i)
                    Dim A_SPclear_list As New List(Of Integer)
                    A_SPclear_list.Add(obj.N_SP)
                    A_SPclear_list.AddRange(obj.n_SP_common)
                    For Each jclear In A_SPclear_list

                    Select Case obj.typ3

                        Case 0 'strut
                            Select Case fixPT(i).MySD
                                Case 0 'At start

                                    S3(jclear).MySupport.FxST(MyN) = 0

                                Case 1 'at end

                                    S3(jclear).MySupport.FxEND(MyN) = 0

                            End Select
                        Case 1 'Anchor
                            Select Case fixPT(i).MySD
                                Case 0 'At start
                                    A3(jclear).MySupport.FxST(MyN) = 0

                            End Select
                        Case 2
                            Continue For

                    End Select
                    Next
                Next
            End If
            ' Example: FXtotal(i) = 30 with two common supports gives j = 3, so each support takes
            ' 10 before the angle corrections.
            For i As Integer = 0 To FXtotal.GetUpperBound(0)
                Dim j As Integer = 1 + fixPT(i).n_SP_common.Count
                Dim MyResFrictionForce = FXtotal(i) / j

                Dim A_SPalpha_list As New List(Of Integer)
                A_SPalpha_list.Add(fixPT(i).N_SP)
                If fixPT(i).n_SP_common.Count > 0 Then
                    A_SPalpha_list.AddRange(fixPT(i).n_SP_common)
                End If
                For Each jalpha In A_SPalpha_list
                    Dim mySupAngle As Double
                    Select Case fixPT(i).typ3

                        Case 0 'strut
                            Select Case fixPT(i).MySD
                                Case 0 'At start
                                    mySupAngle = S3(jalpha).MyAngleZ(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                    MyAngle = S3(jalpha).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                    ' Dividing by the plan and vertical cosines turns the share
                                    ' into the strut's own force; a strut 60 degrees off the wale
                                    ' normal in plan has cosine 0.5, so a share of 10 becomes 20,
                                    ' and any vertical inclination raises it further.
                                    S3(jalpha).MySupport.FxST(MyN) += MyResFrictionForce / Math.Abs(Math.Cos(MyAngle - AngleWaleMyDirection)) / Math.Abs(Math.Cos(mySupAngle))
                                Case 1 'at end
                                    mySupAngle = S3(jalpha).MyAngleZ(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                                    MyAngle = S3(jalpha).MyAngle(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                                    S3(jalpha).MySupport.FxEND(MyN) += MyResFrictionForce / Math.Abs(Math.Cos(MyAngle - AngleWaleMyDirection)) / Math.Abs(Math.Cos(mySupAngle))

                            End Select
                        Case 1 'Anchor
                            Select Case fixPT(i).MySD
                                Case 0 'At start

                                    ' Anchors get only the vertical correction from angleZ in
                                    ' degrees; at 30 degrees a share of 10 becomes about 11.5.
                                    A3(jalpha).MySupport.FxST(MyN) += MyResFrictionForce / Math.Abs(Math.Cos(RAD(A3(jalpha).angleZ)))
                            End Select
                        Case 2
                            Continue For

                    End Select
                Next
            Next


        End Sub
        ''' <summary>
        ''' Adds to this waler's nodes the part of each strut's force that acts along the waler at
        ''' stage MyN. PositionStrutArrays fills the ByRef arrays with position along the waler,
        ''' support type, start or end side and strut index, all sharing one index; a Nothing
        ''' position array means no strut bears on this waler.
        ''' </summary>
        Public Sub PassAxialLoadFromStruts(ByRef MyN As Integer, ByRef S3 As List(Of Strut3DD), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep, OptConsiderWalerExtensions As Boolean)
            Dim sAlphalist() As Double
            Dim typeList() As Integer
            Dim sAlphaPosition() As Integer
            Dim sAlphaNumber() As Integer
            PositionStrutArrays(P3.Struts3D, MyN, sAlphalist, typeList, sAlphaPosition, MyIndex, sAlphaNumber, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExtensions)

            If sAlphalist Is Nothing Then Return


            Dim AngleWaleMyDirection = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            AngleWaleMyDirection += -Math.PI / 2
            ' sAngle holds node indexes found from the positions, not angles.
            Dim sAngle(sAlphaNumber.GetUpperBound(0)) As Integer
            Dim AzAngleWale As Double = WaleSegment_AzAngle(P3.WaleSections, P3.DesignSections, P3.WallPerimeters) - 90
            Dim MyAngle_S3() As Double = (New Double(sAlphaNumber.GetUpperBound(0) - 0) {})
            Dim mySupAngle As Double

            For i = 0 To sAlphaNumber.GetUpperBound(0)
                ' Defaults to the wale normal so that non-strut entries, whose force stays 0,
                ' still have a defined angle.
                MyAngle_S3(i) = AngleWaleMyDirection
                Dim S3Fx As Double = 0
                Dim iiAt As Integer
                sAngle(i) = Find_iAtX(sAlphalist(i))
                Select Case typeList(i)
                    Case 0 'Strut
                        Select Case sAlphaPosition(i)
                            Case 0 'At start
                                mySupAngle = S3(sAlphaNumber(i)).MyAngleZ(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                                MyAngle_S3(i) = S3(sAlphaNumber(i)).MyAngle(P3.NODES, P3.WaleSegments, True, P3.WallPerimeters, P3)
                            Case 1 'at end
                                mySupAngle = S3(sAlphaNumber(i)).MyAngleZ(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                                MyAngle_S3(i) = S3(sAlphaNumber(i)).MyAngle(P3.NODES, P3.WaleSegments, False, P3.WallPerimeters, P3)
                        End Select
                        ' Clamping to the strut's IsActive bound makes a strut with fewer stage
                        ' entries read its last one instead of running past the array.
                        iiAt = System.Math.Min(MyN, S3(sAlphaNumber(i)).IsActive.GetUpperBound(0))
                        S3Fx = S3(sAlphaNumber(i)).MySupport.Fx(iiAt)
                        ' The strut force is scaled by the cosine between the wale azimuth less 90
                        ' degrees and the strut's vertical angle.
                        S3Fx *= Math.Abs(Math.Cos(RAD(AzAngleWale) - mySupAngle))
                        ' In mode 1 the force is multiplied by tan(deltaInterface); 100 with a 20
                        ' degree interface angle gives about 36.4.
                        If FrictionReductionMode = 1 Then
                            S3Fx *= Math.Tan(deltaInterface * Math.PI / 180)
                        End If
                    ' Anchor and top entries leave S3Fx at 0 and so add nothing; anchors are
                    ' handled by PassAxialLoadFromAnchors.
                    Case 1 'Anchor

                    Case 2 'Top


                End Select

                ' The sine of the angle between the normal and the strut keeps only the along-wale
                ' part, with its sign: a strut square to the wale gives 0, and one 30 degrees off
                ' turns 36.4 into about ±18.2.
                S3Fx *= Math.Sin(AngleWaleMyDirection - MyAngle_S3(i))
                AddForceToAxialFromJnode(MyN, sAngle(i), S3Fx)
            Next
        End Sub



        ''' <summary>
        ''' Same scheme as PassAxialLoadFromStruts, but for anchors; PositionAnchorArrays also
        ''' receives L, the last entry of MyWaler.l.
        ''' </summary>
        Public Sub PassAxialLoadFromAnchors(ByRef MyN As Integer, ByRef S3 As List(Of Anchor3D), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep, OptConsiderWalerExt As Boolean)
            Dim sAlphalist() As Double
            Dim typeList() As Integer
            Dim sAlphaPosition() As Integer
            Dim sAlphaNumber() As Integer
            Dim L As Double = MyWaler.l(MyWaler.l.GetUpperBound(0))
            PositionAnchorArrays(S3, MyN, sAlphalist, typeList, sAlphaPosition, MyIndex, sAlphaNumber, L, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt)
            If sAlphalist Is Nothing Then Return
            Dim AngleWaleMyDirection = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            AngleWaleMyDirection += -Math.PI / 2
            Dim AzAngleWale As Double = WaleSegment_AzAngle(P3.WaleSections, P3.DesignSections, P3.WallPerimeters) - 90

            Dim sAngle(sAlphaNumber.GetUpperBound(0)) As Integer
            Dim MyAngle_S3(sAlphaNumber.GetUpperBound(0)) As Double
            Dim j As Integer
            Dim F1 As Double
            For i = 0 To sAlphaNumber.GetUpperBound(0)
                MyAngle_S3(i) = AngleWaleMyDirection
                F1 = 0
                sAngle(i) = Find_iAtX(sAlphalist(i))
                Select Case typeList(i)
                    Case 1
                        Select Case sAlphaPosition(i)
                            Case 0 'At start
                                MyAngle_S3(i) = S3(sAlphaNumber(i)).MyAngle(P3.NODES, P3.WaleSegments, True)
                            Case 1 'at end
                                MyAngle_S3(i) = S3(sAlphaNumber(i)).MyAngle(P3.NODES, P3.WaleSegments, False)
                        End Select
                        j = System.Math.Min(MyN, S3(sAlphaNumber(i)).IsActive.GetUpperBound(0))
                        ' The anchor force is scaled by the cosine between the wale azimuth less
                        ' 90 and angleZ, both converted from degrees.
                        F1 = S3(sAlphaNumber(i)).MySupport.Fx(j) * Math.Abs(Math.Cos(RAD(AzAngleWale) - RAD(S3(sAlphaNumber(i)).angleZ)))
                        If FrictionReductionMode = 1 Then
                            F1 *= Math.Tan(deltaInterface * Math.PI / 180)
                        End If
                    ' Strut and top entries leave F1 at 0.
                    Case 0

                    Case 2

                End Select

                F1 *= Math.Sin(AngleWaleMyDirection - MyAngle_S3(i))
                AddForceToAxialFromJnode(MyN, sAngle(i), F1)
            Next
        End Sub
        ''' <summary>
        ''' Adds the loads of the walers attached at this waler's start and end at stage MyN; unlike
        ''' the support routines, AngleWaleMyDirection is used here without the -90 degree turn.
        ''' </summary>
        Public Sub PassAxialLoadFromConnectedWalers(ByRef MyN As Integer, ByRef W3 As List(Of WaleSegment), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim AngleWaleMyDirection = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            Dim ii As Integer
            Dim F1 As Double
            ' An index of -1 means no waler is attached at that end, and a waler is never loaded
            ' by itself.
            If StartWalerIndex >= 0 And StartWalerIndex <> MyIndex Then
                Dim i = StartWalerIndex
                Dim iAt = System.Math.Min(MyN, W3(i).IsActive.GetUpperBound(0))
                Dim AngleStart As Double = W3(i).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                AngleStart += Math.PI / 2

                ' The neighbour's result is read at the end it shares with this waler: VJ of its
                ' first element if both have the same N1, otherwise VI of its last element.
                If N1() = W3(i).N1 Then
                    F1 = W3(i).MyWaler.RES(iAt).VJ(0)
                Else
                    ii = W3(i).MyWaler.x.GetUpperBound(0)
                    F1 = W3(i).MyWaler.RES(iAt).VI(ii)
                End If

                ' When the neighbour has a fix point at its own start and its own start waler, F1
                ' becomes the jump between the elements on either side of its corner pin.
                If W3(i).StartFixPointType > 0 And W3(i).StartWalerIndex >= 0 Then
                    Dim xPitLocationN As Double = W3(i).ReturnCornerPointPinDistanceFromStart(W3(i).StartFixPointType, P3)
                    Dim ifirst As Integer = W3(i).Find_iAtX(xPitLocationN)
                    Dim isecond As Integer = ifirst + 1
                    F1 = W3(i).MyWaler.RES(iAt).VI(isecond) - W3(i).MyWaler.RES(iAt).VJ(ifirst)
                End If

                ' The neighbour's angle was turned by +90 degrees, so a neighbour square to this
                ' waler passes |F1| in full and a collinear one passes nothing; F1 = 50 at 45
                ' degrees gives about 35.4.
                Dim ff = Math.Abs(F1 * Math.Cos(AngleWaleMyDirection - AngleStart))

                ' The start load enters at node 0.
                AddForceToAxialFromJnode(MyN, 0, ff)
            End If
            If EndWalerIndex >= 0 And EndWalerIndex <> MyIndex Then
                Dim i = EndWalerIndex
                Dim iAt = System.Math.Min(MyN, W3(i).IsActive.GetUpperBound(0))
                Dim AngleEnd As Double = W3(i).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                AngleEnd += Math.PI / 2
                If N1() = W3(i).N1 Then
                    F1 = W3(i).MyWaler.RES(iAt).VJ(0)
                Else
                    ii = W3(i).MyWaler.x.GetUpperBound(0)
                    F1 = W3(i).MyWaler.RES(iAt).VI(ii)

                End If

                If W3(i).EndFixPointType > 0 And W3(i).EndWalerIndex >= 0 Then
                    Dim xPitLocationN As Double = W3(i).ReturnCornerPointPinDistanceEndFromStart(W3(i).EndFixPointType, W3(i), P3, False)
                    Dim ifirst As Integer = W3(i).Find_iAtX(xPitLocationN)
                    Dim isecond As Integer = ifirst + 1
                    F1 = W3(i).MyWaler.RES(iAt).VI(isecond) - W3(i).MyWaler.RES(iAt).VJ(ifirst)
                End If

                Dim ff = Math.Abs(F1 * Math.Cos(AngleWaleMyDirection - AngleEnd))

                ii = MyWaler.x.GetUpperBound(0)
                ' The end load skips AddForceToAxialFromJnode: PJ of this waler's last element at
                ' stage MyN is set to its PI minus ff, replacing the earlier PJ value.
                MyWaler.RES(MyN).PJ(ii) = MyWaler.RES(MyN).PI(ii) - ff
            End If

        End Sub

        ''' <summary>
        ''' Variant for walers with extended ends. It loads the real start and end neighbours and
        ''' the neighbours at the extended ends through AddAxialWalerLoadBaseStart and
        ''' AddAxialWalerLoadBaseEND.
        ''' </summary>
        Public Sub PassAxialLoadFromConnectedWalersWithExtension(ByRef MyN As Integer, ByRef W3 As List(Of WaleSegment), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim AngleWaleMyDirection = GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            Dim iAt, i As Integer

            ' NodesOrigin and NodesStart come from GetStartEndNodes with its flag False and True;
            ' the plan distance between their first nodes gives the node index iAt used for the
            ' real neighbours.
            Dim NodesOrigin As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, False)
            Dim NodesStart As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True)
            Dim MyNodesNew As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True, True, P3)

            Dim opt0 As Integer = -1
            Dim iAtEND0 As Integer = -1

            ' iAt keeps its default 0 unless a start extension with more than one node is found,
            ' and that same iAt is passed to both end calls below.
            If HasExtensionStart(W3) Then
                If MyNodesNew.Count > 1 Then
                    Dim xx As Double = Node_DistancePlan(NodesOrigin(0), NodesStart(0))

                    iAt = Find_iAtX(xx)
                    opt0 = GetStartWalerIndex(W3, True)
                End If

            End If

            If StartWalerIndex >= 0 And StartWalerIndex <> MyIndex And opt0 <> StartWalerIndex Then
                i = StartWalerIndex
                AddAxialWalerLoadBaseStart(MyN, P3, W3, W3(i), AngleWaleMyDirection, iAt, True)
            End If

            ' The waler at the extended start is always loaded at node 0.
            If opt0 >= 0 And opt0 <> StartWalerIndex Then
                AddAxialWalerLoadBaseStart(MyN, P3, W3, (W3(opt0)), AngleWaleMyDirection, 0, True)
            End If

            If EndWalerIndex >= 0 And EndWalerIndex <> MyIndex And iAtEND0 <> EndWalerIndex Then
                i = EndWalerIndex
                AddAxialWalerLoadBaseEND(MyN, P3, W3, W3(i), AngleWaleMyDirection, iAt, True)
            End If


            ' The end-extension neighbour is passed with the last flag False, unlike the other
            ' three calls.
            If HasExtensionEnd(W3) Then
                If NodesStart.Count > 1 Then
                    iAtEND0 = GetEndWalerIndex(W3, True)
                End If
            End If

            If iAtEND0 >= 0 And iAtEND0 <> EndWalerIndex Then
                AddAxialWalerLoadBaseEND(MyN, P3, W3, (W3(iAtEND0)), AngleWaleMyDirection, iAt, False)
            End If
        End Sub
        ''' <summary>
        ''' Adds loads from other active walers whose extended start or end lands on this waler at
        ''' an intermediate node, leaving out the walers already handled by the end routines.
        ''' </summary>
        Public Sub PassAxialLoadFromIntermediateWalersNotAssociatedWithRealAndExtendedEnds(ByRef MyN As Integer, ByRef W3 As List(Of WaleSegment), ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            ' The exclude list gathers the real and extended start and end neighbours; duplicates
            ' are removed because a real and an extended neighbour can be the same waler.
            Dim excludeList As New List(Of Integer)
            If StartWalerIndex >= 0 Then
                excludeList.Add(StartWalerIndex)
            End If
            If EndWalerIndex >= 0 Then
                excludeList.Add(EndWalerIndex)
            End If

            If HasExtensionStart(W3) Then
                excludeList.Add(GetStartWalerIndex(W3, True))
            End If
            If HasExtensionEnd(W3) Then
                excludeList.Add(GetEndWalerIndex(W3, True))
            End If

            ListRemoveDuplicates(excludeList)

            Dim NodesOrigin As List(Of NODE) = GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True)
            ' This waler itself and walers inactive at stage MyN are skipped.
            For i = 0 To W3.Count - 1
                If i = MyIndex Then Continue For
                If Not W3(i).IsActiveGeneral(MyN) Then Continue For
                Dim iextStart As Integer = W3(i).GetStartWalerIndex(W3, True)
                Dim iextEnd As Integer = W3(i).GetEndWalerIndex(W3, True)

                If iextStart = MyIndex AndAlso excludeList.Contains(i) = False Then
                    Dim MyNodesNew0 As List(Of NODE) = W3(i).GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True, True, P3)

                    ' The plan distance from this waler's first node to the neighbour's start is
                    ' mapped onto MyWaler.l to pick the node that takes the load.
                    Dim xx As Double = Node_DistancePlan(NodesOrigin(0), MyNodesNew0(0))
                    Dim iAt = Find_iAtL(xx, MyWaler.l)
                    If iAt > 0 Then 'if iAt=0 the load is already added
                        Dim angle1 As Double = FindAnglefromX(NodesOrigin(0), NodesOrigin(1))
                        ' angle2 turns the neighbour's direction by -90 degrees, so a neighbour
                        ' square to this waler gives cosine 1 and passes its VJ(0) in full, with
                        ' its sign kept.
                        Dim angle2 As Double = FindAnglefromX(MyNodesNew0(0), MyNodesNew0(1)) - Math.PI / 2
                        Dim jj = W3(i).MyWaler.RES.GetUpperBound(0)
                        ' The stage is clamped to the neighbour's RES bound.
                        jj = System.Math.Min(jj, MyN)

                        Dim FTemp = W3(i).MyWaler.RES(jj).VJ(0) * Math.Cos(angle1 - angle2)
                        AddForceToAxialFromJnode(MyN, iAt, FTemp)
                        ' A neighbour loaded at its start here is not checked again at its end.
                        Continue For
                    End If
                End If
                ' The end case mirrors the start: the distance uses the neighbour's second node,
                ' its direction runs from node 1 toward node 0, and the force is VI of its last
                ' element.
                If iextEnd = MyIndex AndAlso excludeList.Contains(i) = False Then
                    Dim MyNodesNew0 As List(Of NODE) = W3(i).GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W3, True, True, P3)
                    Dim xxx As Double = Node_DistancePlan(NodesOrigin(0), MyNodesNew0(1))
                    Dim iAt = Find_iAtL(xxx, MyWaler.l)
                    If iAt > 0 Then 'if iAt=0 the load is already added
                        Dim angle1 As Double = FindAnglefromX(NodesOrigin(0), NodesOrigin(1))
                        Dim angle2 As Double = FindAnglefromX(MyNodesNew0(1), MyNodesNew0(0)) - Math.PI / 2
                        Dim jj = W3(i).MyWaler.RES.GetUpperBound(0)
                        jj = System.Math.Min(jj, MyN)
                        Dim jjj = W3(i).MyWaler.RES(jj).VI.GetUpperBound(0)
                        Dim FTemp = W3(i).MyWaler.RES(jj).VI(jjj) * Math.Cos(angle1 - angle2)
                        AddForceToAxialFromJnode(MyN, iAt, FTemp)
                    End If

                End If

            Next

        End Sub


    End Class

End Module
