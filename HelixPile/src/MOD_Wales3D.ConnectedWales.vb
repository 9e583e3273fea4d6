' Works out how wale segments meet one another at their ends in plan, walks chains of connected
' segments, and moves axial and strut forces from one segment's staged results into another's.
' Ends are matched either by comparing start and end coordinates rounded to three decimals or
' through NodesMatchPlan together with a level tolerance, and chains follow the StartWalerIndex
' and EndWalerIndex links while checking that each segment is active at the stage. Most methods
' clamp the stage number to the upper bound of IsActive or RES, so a later stage reuses the last
' stored one. Force transfer reads the end axial values PI(0) and PJ(last) of MyWaler.RES, then
' either adds increments to a neighbour's arrays or solves a new load case and sums it into RES
' with AddWalerStageResultsToR1. Arching analysis scales the distributed loads wi and wj by
' factors derived from two surfaces.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports DeepEx2
Imports FEMintersections
Imports g3
Imports HelixPile.MOD_LoggerClasses
Imports MathNet.Numerics.Integration
Imports MathNet.Numerics.RootFinding
Imports TopoMarkMapProjections

Partial Module MOD_Wales3D
    Partial Class WaleSegment

        ''' <summary>
        ''' Start and end come from GetStartEndNodes, so with OptConsiderWalerEXT the distance is
        ''' measured from the extended start. Example: start (0,0), end (10,0), and a line hitting
        ''' the segment at (4,0) returns 4.
        ''' </summary>
        Public Function LineWaleSegmentIntersectionFromStart(ByRef nL As NODE, ByRef angHOR As Double, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef nInt As NODE, ByRef WLS As List(Of WaleSegment), ByRef OptConsiderWalerEXT As Boolean) As Double
            ' Kept at -1 when VectorLineSegmentIntersect reports no hit; a real plan distance is
            ' never negative, so callers can tell the two cases apart.
            Dim dx As Double = -1
            Dim mypts As New List(Of NODE)
            mypts = Me.GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerEXT)
            If (VectorLineSegmentIntersect(nL, angHOR, mypts(0), mypts(1), nInt, True) = True) Then
                dx = Node_DistancePlan(mypts(0), nInt)
            End If
            Return dx
        End Function

        ''' <summary>
        ''' Tests four end pairings in this order: this end to W2 start, this start to W2 end, start
        ''' to start, end to end. The first match wins, and it sets the two ByRef flags telling
        ''' which end of each segment touches. The shared node goes first to FindAngle_From3Points,
        ''' followed by the two far ends. If no pairing matches, the result is 0 and the flags keep
        ''' the values they had on entry.
        ''' </summary>
        Public Function GetAngleBetweenMatchingWales(ByVal WLS As List(Of WaleSegment), ByRef W2 As WaleSegment, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByVal OptConsiderWalerEXT As Boolean, Optional ByRef W2matchesAtStart As Boolean = True, Optional ByRef W1MatchesAtStart As Boolean = False) As Double
            Dim myang As Double
            Dim myEXTS As New List(Of NODE) 'true muss immer am rechten Boundary oder vor Ende des Walers sein
            Dim myEXTS2 As New List(Of NODE)
            Dim IP1, IP2, IP3, Ksup As NODE

            myEXTS = Me.GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerEXT)
            myEXTS2 = W2.GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerEXT)
            ' X and Y are compared after rounding to three decimals, so 1.2344 and 1.2341 match,
            ' while 1.2344 and 1.2346 (1.234 against 1.235) do not, even though they are closer.
            If Math.Round(myEXTS(1).X, 3) = Math.Round(myEXTS2(0).X, 3) And Math.Round(myEXTS(1).Y, 3) = Math.Round(myEXTS2(0).Y, 3) Then
                'angle myexts(0) - myexst(1)
                IP1 = myEXTS(1)
                IP2 = myEXTS(0)
                IP3 = myEXTS2(1)
                myang = FindAngle_From3Points(IP1, IP2, IP3)
                W2matchesAtStart = True
                W1MatchesAtStart = False
            ElseIf Math.Round(myEXTS(0).X, 3) = Math.Round(myEXTS2(1).X, 3) And Math.Round(myEXTS(0).Y, 3) = Math.Round(myEXTS2(1).Y, 3) Then
                'angle myexts(1) - myexst(0)

                IP1 = myEXTS(0)
                IP2 = myEXTS(1)
                IP3 = myEXTS2(0)
                myang = FindAngle_From3Points(IP1, IP2, IP3)
                W2matchesAtStart = False
                W1MatchesAtStart = True

            ElseIf Math.Round(myEXTS(0).X, 3) = Math.Round(myEXTS2(0).X, 3) And Math.Round(myEXTS(0).Y, 3) = Math.Round(myEXTS2(0).Y, 3) Then

                IP1 = myEXTS(0)
                IP2 = myEXTS(1)
                IP3 = myEXTS2(1)
                myang = FindAngle_From3Points(IP1, IP2, IP3)
                W2matchesAtStart = True
                W1MatchesAtStart = True


            ElseIf Math.Round(myEXTS(1).X, 3) = Math.Round(myEXTS2(1).X, 3) And Math.Round(myEXTS(1).Y, 3) = Math.Round(myEXTS2(1).Y, 3) Then
                IP1 = myEXTS(1)
                IP2 = myEXTS(0)
                IP3 = myEXTS2(0)
                myang = FindAngle_From3Points(IP1, IP2, IP3)
                W2matchesAtStart = False
                W1MatchesAtStart = False

            End If

            Return myang

        End Function


        ''' <summary>
        ''' Returns the index of the first other segment in W at a similar level whose start or end
        ''' meets this segment's chosen end in plan, or -1 when none does. MatchesWalerAtEndB is set
        ''' only when a match is found: True means the match is at the other segment's end node.
        ''' When MyN1 is given, this segment and the candidate must both be active at their clamped
        ''' stage.
        ''' </summary>
        Public Function FindMatchingWaleIndex(ByVal OptConsiderWalerEXT As Boolean, ByRef W As List(Of WaleSegment), ByVal AtStartNode As Boolean, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef MatchesWalerAtEndB As Boolean, Optional ByVal MyN1 As Integer = -1) As Integer
            Dim myEXTS As New List(Of NODE)
            Dim myEXTS2 As New List(Of NODE)
            Dim myNode As NODE
            ' Levels are compared through VAL_IsWithinTolerance with this tolerance, so segments
            ' at slightly different Z can still be joined.
            Dim ztol As Double = 0.25


            myEXTS = Me.GetStartEndNodes(NN, NV, WP, W, OptConsiderWalerEXT)
            myNode = myEXTS(0)
            If AtStartNode = False Then
                myNode = myEXTS(1)
            End If
            If MyN1 < 0 Then
                For i = 0 To W.Count - 1
                    ' Skips any segment that has the same Tag, including this one.
                    If Tag <> W(i).Tag Then
                        If VAL_IsWithinTolerance(W(i).Z, Z, ztol) = True Then
                            myEXTS2 = New List(Of NODE)
                            myEXTS2 = W(i).GetStartEndNodes(NN, NV, WP, W, OptConsiderWalerEXT)

                            ' The candidate's start is tested before its end, so a candidate that
                            ' touches the node at both ends is reported as matching at its start.
                            If NodesMatchPlan(myNode, myEXTS2(0)) = True Then
                                MatchesWalerAtEndB = False
                                Return i
                            ElseIf NodesMatchPlan(myNode, myEXTS2(1)) = True Then
                                MatchesWalerAtEndB = True
                                Return i
                            End If
                        End If
                    End If
                Next
            Else
                ' Example: if IsActive has upper bound 3 and MyN1 is 5, stage 3 is read.
                Dim iStage As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
                ' An inactive segment returns -1 before any candidate is scanned.
                If IsActive(iStage) = False Then Return -1
                For i = 0 To W.Count - 1
                    If Tag <> W(i).Tag Then
                        Dim iStage2 As Integer = Math.Min(MyN1, W(i).IsActive.GetUpperBound(0))

                        If W(i).IsActive(iStage2) = True Then
                            If VAL_IsWithinTolerance(W(i).Z, Z, ztol) = True Then
                                myEXTS2 = New List(Of NODE)
                                myEXTS2 = W(i).GetStartEndNodes(NN, NV, WP, W, OptConsiderWalerEXT)


                                If NodesMatchPlan(myNode, myEXTS2(0)) = True Then
                                    MatchesWalerAtEndB = False

                                    Return i
                                ElseIf NodesMatchPlan(myNode, myEXTS2(1)) = True Then
                                    MatchesWalerAtEndB = True
                                    Return i
                                End If
                            End If

                        End If
                    End If

                Next
            End If

            Return -1
        End Function

        ''' <summary>
        ''' Follows neighbour links from iSEG in one direction and collects the visited indices,
        ''' without iSEG itself. At each step GetNextConnectedWalerAt gives the next index, and
        ''' ConnectedWaleNextEndLookAtStart decides which end of that neighbour to look at next. The
        ''' walk ends at a negative index, at a segment inactive at the clamped stage, or when the
        ''' next index is the start segment or the current one. myprevSEG stays at iSEG, so a ring
        ''' closes when it leads back to the start.
        ''' </summary>
        Public Shared Function ListOfConnectedWalesFrom(ByRef iSEG As Integer, ByRef LookFromStart As Boolean, ByRef W As List(Of WaleSegment), ByRef MyN1 As Integer) As List(Of Integer)
            Dim myal As New List(Of Integer)
            Dim i0 As Integer
            Dim myseg0 As Integer
            Dim idone As Integer
            Dim myprevSEG As Integer
            Dim MyLOOK As Boolean
            Dim iStage As Integer
            ' With fewer than two segments, an empty list is returned instead of Nothing.
            If W.Count <= 1 Then
                Return myal
            End If
            myseg0 = iSEG
            myprevSEG = iSEG
            MyLOOK = LookFromStart
            Do
                ' Example: for a chain 0-1-2 walked from 0 towards its end, EndWalerIndex 1 is
                ' added, then 2, and then a negative link returns {1, 2}.
                idone = W(myseg0).GetNextConnectedWalerAt(MyLOOK)
                If idone < 0 Then
                    Return myal
                Else
                    iStage = Math.Min(MyN1, W(idone).IsActive.GetUpperBound(0))
                    If W(idone).IsActive(iStage) = False Then
                        Return myal
                    End If
                    If idone >= 0 Then
                        If idone <> myprevSEG And idone <> myseg0 Then
                            myal.Add(idone)
                            MyLOOK = W(myseg0).ConnectedWaleNextEndLookAtStart(W(idone))
                            myseg0 = idone
                        Else
                            Exit Do
                        End If
                    Else
                        Return myal
                    End If
                End If

            Loop

            Return myal
        End Function

        ''' <summary>
        ''' Performs the same walk as the shared overload, but also stops where the joint angle
        ''' fails the limit. Unlike that overload, it returns Nothing rather than an empty list when
        ''' W has fewer than two segments.
        ''' </summary>
        Public Function ListOfConnectedWalesFrom(ByRef iSEG As Integer, ByRef LookFromStart As Boolean, ByRef W As List(Of WaleSegment), ByRef MyN1 As Integer, ByRef AngLimitRAD As Double, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByVal OptConsiderWalerEXT As Boolean) As List(Of Integer)
            Dim myal As New List(Of Integer)
            Dim i0 As Integer
            Dim myseg0 As Integer
            Dim idone As Integer
            Dim myprevSEG As Integer
            Dim MyLOOK As Boolean
            If W.Count <= 1 Then
                Return Nothing
            End If
            myseg0 = iSEG
            myprevSEG = iSEG
            MyLOOK = LookFromStart
            Do
                idone = W(myseg0).GetNextConnectedWalerAt(MyLOOK)
                If idone < 0 Then
                    Return myal
                Else
                    Dim id As Integer = Math.Min(MyN1, W(idone).IsActive.GetUpperBound(0))
                    If W(idone).IsActive(id) = False Then
                        Return myal
                    End If
                    If idone >= 0 Then
                        If idone <> myprevSEG And idone <> myseg0 Then
                            ' The next look direction is computed here but adopted only if the
                            ' joint passes the angle test below.
                            Dim neMYLOOK As Boolean = W(myseg0).ConnectedWaleNextEndLookAtStart(W(idone))
                            ' The matching-end flags are left at their optional defaults; only the
                            ' angle is used.
                            Dim angby As Double = W(myseg0).GetAngleBetweenMatchingWales(W, W(idone), NN, NV, WP, OptConsiderWalerEXT)
                            ' Compares sines, so joints near 0 and near 180 degrees both pass.
                            ' Example: a 10 degree limit gives about 0.174, so a joint with sine
                            ' 0.087 continues the chain and a 90 degree joint (sine 1) stops it.
                            If Math.Abs(Math.Sin(angby)) <= Math.Abs(Math.Sin(AngLimitRAD)) Then
                                MyLOOK = neMYLOOK
                                myal.Add(idone)
                                myseg0 = idone
                            Else
                                Return myal
                            End If

                        Else
                            Return myal
                        End If
                    Else
                        Return myal
                    End If

                End If
            Loop
            Return myal
        End Function
        ''' <summary>
        ''' Walks both directions through the shared overload and then removes repeats, which appear
        ''' when a closed ring is reached from both sides. With AddIseg, iSEG comes first.
        ''' </summary>
        Public Function ListOfConnectedWales(ByRef iSEG As Integer, ByRef W As List(Of WaleSegment), ByRef MyN1 As Integer, Optional ByVal AddIseg As Boolean = False) As List(Of Integer)
            Dim myal As New List(Of Integer)
            If AddIseg = True Then
                myal.Add(iSEG)
            End If
            myal.AddRange(ListOfConnectedWalesFrom(iSEG, True, W, MyN1))
            myal.AddRange(ListOfConnectedWalesFrom(iSEG, False, W, MyN1))
            ListRemoveDuplicates(myal)
            Return myal

        End Function
        ''' <summary>
        ''' Returns the stored neighbour index at the chosen end; callers treat a negative value as
        ''' having no neighbour.
        ''' </summary>
        Public Function GetNextConnectedWalerAt(ByRef LookAtStart As Boolean) As Integer
            If LookAtStart = True Then
                Return StartWalerIndex
            Else
                Return EndWalerIndex
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty list, for a null or empty W, so callers must check for
        ''' Nothing. Otherwise it lists the indices that are active at each segment's own clamped
        ''' stage.
        ''' </summary>
        Public Shared Function ListOfActiveWales(ByRef W As List(Of WaleSegment), ByRef myN1 As Integer) As List(Of Integer)

            If W Is Nothing Then Return Nothing
            If W.Count = 0 Then Return Nothing
            Dim myo As New List(Of Integer)
            Dim iStage As Integer


            For i = 0 To W.Count - 1
                iStage = Math.Min(myN1, W(i).IsActive.GetUpperBound(0))

                If W(i).IsActive(iStage) = True Then
                    myo.Add(i)
                End If
            Next

            Return myo
        End Function

        ''' <summary>
        ''' Works out the part of this segment's end axial force that acts along W2 and that W2 does
        ''' not already carry, and adds it to every PI and PJ entry of W2. Example: F=100 at a 60
        ''' degree angle gives 50, and with PTOT=20, Pres=30 is added to every entry. With PTOT of
        ''' 50 or more, nothing is added.
        ''' </summary>
        Public Sub PassWalerAxialLoadToAdjacentWaler(ByRef WLS As List(Of WaleSegment), ByRef W2 As WaleSegment, ByRef MyN1 As Integer, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByVal OptConsiderWalerEXT As Boolean, Optional ByVal AdaptShearFrictionDirection As Boolean = False)
            Dim myang As Double
            Dim W1AtStart, W2AtStart As Boolean
            ' The flags start False, so if no ends match, the angle is 0 and both end forces are
            ' read at the end nodes.
            myang = GetAngleBetweenMatchingWales(WLS, W2, NN, NV, WP, OptConsiderWalerEXT, W2AtStart, W1AtStart)

            Dim F As Double = ReturnAxialEdgeForce(MyN1, W1AtStart)
            Dim PTOT As Double = W2.ReturnAxialEdgeForce(MyN1, W2AtStart)
            Dim Pres As Double = Math.Abs(F * Math.Cos(myang)) - PTOT
            Pres = Math.Max(Pres, 0)
            ' W2's stage is clamped to W2's own IsActive bound, which can differ from this
            ' segment's bound.
            Dim iStage2 As Integer = Math.Min(MyN1, W2.IsActive.GetUpperBound(0))
            Dim MyNID As Integer = W2.MyWaler.RES(iStage2).PI.GetUpperBound(0)
            Dim W2AxialIsTowardsStart As Boolean = W2.AxialLoadingIsTowardsStart(iStage2)
            ' The end values are taken before the increment, so the direction test below compares
            ' the values as they were before the transfer.
            Dim ORIG_STARTVALUE As Double = W2.MyWaler.RES(iStage2).PI(0)
            Dim ORIG_ENDVALUE As Double = W2.MyWaler.RES(iStage2).PJ(W2.MyWaler.RES(iStage2).PJ.GetUpperBound(0))
            ' With FrictionReductionMode of 2 or more, a zero at either end flips the assumed
            ' axial direction before the comparison.
            If W2.FrictionReductionMode >= 2 Then
                If ORIG_STARTVALUE = 0 Or ORIG_ENDVALUE = 0 Then
                    W2AxialIsTowardsStart = Not W2AxialIsTowardsStart
                End If

            End If


            ' The bound is taken from PI but used for PJ as well, so PJ must be at least as long
            ' as PI.
            For i = 0 To MyNID
                W2.MyWaler.RES(iStage2).PI(i) += Pres
                W2.MyWaler.RES(iStage2).PJ(i) += Pres
            Next

            ' Only mode 2 re-decides the shear direction. Example: load entering at W2's start,
            ' start 10, end 25, Pres 20 gives 30 > 25, so Retval becomes False and
            ' ReverseShearAlongWaler runs if the flag differs.
            If AdaptShearFrictionDirection = True Then
                If W2.FrictionReductionMode = 2 Then

                    Dim Retval As Boolean = True

                    If W2AtStart = True Then
                        If ORIG_STARTVALUE + Pres > ORIG_ENDVALUE Then Retval = False

                    Else
                        If ORIG_ENDVALUE + Pres < ORIG_STARTVALUE Then Retval = False
                    End If
                    If Retval <> W2AxialIsTowardsStart Then
                        W2.ReverseShearAlongWaler(MyN1, Retval)
                    End If

                End If

            End If


        End Sub
        ''' <summary>
        ''' Builds a fresh stage result that holds only end point loads taken from the matched
        ''' segments' end axial values, solves it with FEM_SolutionFreeEndsNewTest, and adds the
        ''' result into RES. iWL, MatchedWaleNode2 and IsAtStartNodeB are parallel lists read at the
        ''' same index.
        ''' </summary>
        Public Sub ReAnalyzeEntrantWale(ByRef MyN1 As Integer, ByRef MyIndex As Integer, ByRef W2 As List(Of WaleSegment), ByRef iWL As List(Of Integer), ByRef MatchedWaleNode2 As List(Of Integer), ByRef IsAtStartNodeB As List(Of Boolean), ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerExtensions As Boolean)

            Dim MyWLStageRES As WalerBeamStageResults
            ResetWalerBeamStageResults(MyWLStageRES, nNodes)

            For i = 0 To iWL.Count - 1
                'add as extra axial on entry node effect of the previously calculated strut forces

                Dim iStage As Integer = Math.Min(MyN1, W2(iWL(i)).IsActive.GetUpperBound(0))

                ' Defaults to the matched segment's start value PJ(0); when MatchedWaleNode2 is 1,
                ' its last PI entry is used.
                Dim ENDPOINT As Double = W2(iWL(i)).MyWaler.RES(iStage).PJ(0)
                Dim MyNID As Integer = W2(iWL(i)).MyWaler.RES(iStage).PI.GetUpperBound(0)
                If MatchedWaleNode2(i) = 1 Then
                    'end node
                    ENDPOINT = W2(iWL(i)).MyWaler.RES(iStage).PI(MyNID)

                End If
                ' Entries that share an end add up in the same QL slot: slot 0 for this segment's
                ' start, slot nNodes for its end.
                If IsAtStartNodeB(i) = True Then
                    MyWLStageRES.QL(0) += ENDPOINT

                Else
                    MyWLStageRES.QL(Me.nNodes) += ENDPOINT

                End If
            Next
            'run ordinary loading reaction and return Result2
            Dim Result2 As New MyXML_Result
            Dim WSI, WSE, WSI_ORIG, WSE_ORIG As Integer
            WSI = StartWalerIndex
            WSE = EndWalerIndex
            Dim CONNECTSTART, CONNECTEND As Boolean
            CONNECTSTART = StartConnectionIsLoadedFromPreviousWaler
            CONNECTEND = EndConnectionIsLoadedFromPreviousWaler


            WSI = Me.StartWalerIndex
            WSE = Me.EndWalerIndex
            WSI_ORIG = WSI
            WSE_ORIG = WSE
            ' Without extensions, the solver gets -3 for ends loaded from a previous waler, and
            ' the ORIG values equal the modified ones. With extensions, the originals come from
            ' GetStartWalerIndex and GetEndWalerIndex, and -3 is applied only where they equal the
            ' stored links.
            If OptConsiderWalerExtensions = False Then
                If CONNECTSTART = True Then WSI = -3
                If CONNECTEND = True Then WSE = -3
                WSI_ORIG = WSI
                WSE_ORIG = WSE
            Else
                WSI_ORIG = GetStartWalerIndex(P3.WaleSegments, True)
                WSE_ORIG = GetEndWalerIndex(P3.WaleSegments, True)
                If WSI_ORIG = Me.StartWalerIndex Then
                    If Me.StartConnectionIsLoadedFromPreviousWaler = True Then
                        WSI = -3
                    End If
                End If
                If WSE_ORIG = Me.EndWalerIndex Then
                    If Me.EndConnectionIsLoadedFromPreviousWaler = True Then
                        WSE = -3
                    End If
                End If
            End If

            If Me.WalerSectionType = 1 Then
                Dim MyL As New List(Of Double)
                'pin joints
                MyL = Me.HYDpinJointLocations
                Dim MyL2 As New List(Of Double)
                If P3.HydraulicWalers(Me.WL_Index).JointCapMout_ALL = 0 Then
                    MyL2 = Me.HYDpinJointLocationsnl(MyL, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExtensions)

                End If
                If MyL.Count > 0 Or MyL2.Count > 0 Then
                End If

            Else
                Dim PINTOT As Integer = Me.MC_L.Count

            End If

            Dim myK, myI, myN As Integer
            ' The solve uses the stage clamped to RES, and its result is then added into
            ' RES of that same clamped stage.
            myK = Math.Min(MyN1, Me.MyWaler.RES.GetUpperBound(0))
            myN = Me.MyWaler.RES(myK).MI.GetUpperBound(0)
            Dim myOFFSETSTR As Double
            myOFFSETSTR = 0
            Dim mySTARTNODEID, myENDNODEID As Integer
            mySTARTNODEID = -1
            myENDNODEID = -1
            ' Without extensions, the solver receives node ids of -1 and an offset of 0.
            If OptConsiderWalerExtensions = True Then
                mySTARTNODEID = Me.PositionIndexStartPoint(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W2, True, myOFFSETSTR)
                myENDNODEID = Me.PositionIndexENDPoint(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, W2, True)
                mySTARTNODEID = mySTARTNODEID
                myENDNODEID = myENDNODEID
            End If
            'run ordinary instance of 0
            FEM_SolutionFreeEndsNewTest(myK, False, Result2, MyIndex, WSI, WSE, MyWLStageRES, P3, OptConsiderWalerExtensions, WSI_ORIG, WSE_ORIG, myOFFSETSTR, mySTARTNODEID, myENDNODEID)

            ' The solve is added onto the stored results, so calling this twice for one stage adds
            ' the load twice.
            AddWalerStageResultsToR1(Me.MyWaler.RES(myK), MyWLStageRES)

        End Sub

        ''' <summary>
        ''' For each matched segment, finds a strut of this segment lying within 0.4 of the
        ''' connecting end and projects its remaining force perpendicular to this segment. Whatever
        ''' exceeds the matched segment's end axial value is added to that segment through
        ''' AddForceToAxialFromJnode.
        ''' </summary>
        Public Sub RedistributeAxialLoadFromMatchingStrutAtEdge(ByRef MyN1 As Integer, ByRef MyIndex As Integer, ByRef W2 As List(Of WaleSegment), ByRef iWL As List(Of Integer), ByRef MatchedWaleNode2 As List(Of Integer), ByRef IsAtStartNodeB As List(Of Boolean), ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerExtensions As Boolean)


            For i = 0 To iWL.Count - 1
                'add as extra axial on entry node effect of the previously calculated strut forces
                Dim myAxLength As Integer
                Dim iStage As Integer = Math.Min(MyN1, W2(iWL(i)).IsActive.GetUpperBound(0))

                myAxLength = W2(iWL(i)).MyWaler.RES(iStage).PI.GetUpperBound(0)

                Dim strutAx(), STRDX(), STRUTCOND() As Integer
                Dim stdis(), stMOM(), strutCOORDX(), strutCOORDY() As Double
                Dim ENDPOINT As Double
                Dim CURRDELTA As New List(Of Double)


                Dim EDGENODEID As Integer
                EDGENODEID = -1

                Dim IDCLS As Integer
                IDCLS = Me.MyWaler.l.GetUpperBound(0)
                Dim ULTL As Double
                ULTL = Me.MyWaler.l(IDCLS)


                ' Strut distances, axial values, conditions and strut indices are filled into
                ' parallel arrays; stdis Nothing means no strut is handled for this entry.
                Me.PositionStrutArrays(P3.Struts3D, MyN1, stdis, strutAx, STRUTCOND, MyIndex, STRDX, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExtensions)


                'kein Reaktionslastfall hat die Verschiebung gemacht, daher kann es auch nicht
                'von negative nach positive inside wandern.
                If stdis IsNot Nothing Then

                    ' Exchange sort by ascending distance that keeps all four arrays aligned;
                    ' equal distances are swapped as well.
                    For ax = 0 To stdis.GetUpperBound(0) - 1
                        For ax2 = ax + 1 To stdis.GetUpperBound(0)
                            If stdis(ax2) <= stdis(ax) Then
                                SwapValues(stdis(ax2), stdis(ax))
                                SwapValues(strutAx(ax2), strutAx(ax))
                                SwapValues(STRUTCOND(ax2), STRUTCOND(ax))
                                SwapValues(STRDX(ax2), STRDX(ax))
                            End If
                        Next
                    Next
                    Dim MyIndexOdStrut As Integer = -1
                    Dim ULTV As Double
                    ' The matched segment's end value is read the same way as in
                    ' ReAnalyzeEntrantWale: the last PI entry for node 1, otherwise PJ(0).
                    If MatchedWaleNode2(i) = 1 Then
                        ULTV = W2(iWL(i)).MyWaler.RES(iStage).PI(myAxLength)
                    Else
                        ULTV = W2(iWL(i)).MyWaler.RES(iStage).PJ(0)
                    End If
                    If IsAtStartNodeB(i) = False Then

                        'its the last index only the one to be selected, in order to add as extra perpendicular force

                        If stdis(stdis.GetUpperBound(0)) >= Me.MyWaler.l(Me.MyWaler.l.GetUpperBound(0)) - 0.4 Then
                            MyIndexOdStrut = STRDX(stdis.GetUpperBound(0))
                            EDGENODEID = stdis.GetUpperBound(0)
                        End If
                    Else
                        ' At the start, only the nearest strut counts, and only if it lies within
                        ' 0.4 of the origin.
                        If stdis(0) <= 0.4 Then
                            'start point reached first

                            MyIndexOdStrut = STRDX(0)
                            EDGENODEID = 0
                        End If
                    End If

                    Dim ENDNODEFORCE, ENDNODEFORCEsp, ENDPOINTFORCE As Double
                    If MyIndexOdStrut >= 0 Then
                        ENDNODEFORCE = Math.Abs(P3.Struts3D(MyIndexOdStrut).MySupport.Fx(MyN1))
                        ' Condition 0 removes the FxST part and any other condition removes the
                        ' FxEND part, clipped at zero. MyN1 indexes these arrays without clamping.
                        If STRUTCOND(EDGENODEID) = 0 Then
                            ENDNODEFORCEsp = Math.Max(ENDNODEFORCE - Math.Abs(P3.Struts3D(MyIndexOdStrut).MySupport.FxST(MyN1)), 0)
                        Else
                            ENDNODEFORCEsp = Math.Max(ENDNODEFORCE - Math.Abs(P3.Struts3D(MyIndexOdStrut).MySupport.FxEND(MyN1)), 0)
                        End If

                        Dim HAng As Double
                        HAng = Me.GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, Not IsAtStartNodeB(i))
                        Dim mysTRUTANGLE As Double = P3.Struts3D(MyIndexOdStrut).MyAngle(P3.NODES, W2, True, P3.WallPerimeters, P3)
                        ' Example: a segment at 90 degrees and a strut at 0 degrees give sin 90 =
                        ' 1, the full force; a strut parallel to the segment gives 0.
                        mysTRUTANGLE = HAng - mysTRUTANGLE
                        ENDNODEFORCEsp *= Math.Abs(Math.Sin(mysTRUTANGLE))
                        If ENDNODEFORCEsp > 0 Then
                            ' Example: a projected force of 80 against ULTV 50 passes 30 to the
                            ' matched segment.
                            If ENDNODEFORCEsp > ULTV Then

                                Dim DELTAF As Double = ENDNODEFORCEsp - ULTV


                                W2(iWL(i)).AddForceToAxialFromJnode(MyN1, 0, DELTAF)

                            End If
                        End If

                    End If

                End If


            Next

        End Sub


        ''' <summary>
        ''' Sums eleven result arrays element by element. The loop bound comes from R2.MI, so every
        ''' other array in R1 and R2 must be at least that long.
        ''' </summary>
        Public Sub AddWalerStageResultsToR1(ByRef R1 As WalerBeamStageResults, ByRef R2 As WalerBeamStageResults)
            Dim myk As Integer = R2.MI.GetUpperBound(0)
            For i = 0 To R2.MI.GetUpperBound(0)

                R1.wi(i) += R2.wi(i)
                R1.wj(i) += R2.wj(i)
                R1.QL(i) += R2.QL(i)
                R1.MI(i) += R2.MI(i)
                R1.MJ(i) += R2.MJ(i)

                R1.VI(i) += R2.VI(i)
                R1.VJ(i) += R2.VJ(i)
                R1.PI(i) += R2.PI(i)
                R1.PJ(i) += R2.PJ(i)
                R1.DYI(i) += R2.DYI(i)
                R1.DYJ(i) += R2.DYJ(i)
            Next

        End Sub

        ''' <summary>
        ''' Only the start value is taken as absolute. Example: PI(0)=-40 and PJ=30 give 40, while
        ''' PI(0)=10 and PJ=-60 give 10. The stage is clamped by IsActive, so RES must reach that
        ''' index.
        ''' </summary>
        Public Function ReturnMaxAxialEdgeForce(ByRef MyN1 As Integer) As Double


            Dim myk As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            Dim myn = MyWaler.RES(myk).PJ.GetUpperBound(0)
            Return Math.Max(Math.Abs(MyWaler.RES(myk).PI(0)), MyWaler.RES(myk).PJ(myn))

        End Function

        ''' <summary>
        ''' Returns the signed value at one end, PI(0) or the last PJ entry.
        ''' </summary>
        Public Function ReturnAxialEdgeForce(ByRef MyN1 As Integer, ByVal AtStart As Boolean) As Double
            Dim myk As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            If AtStart = True Then
                Return MyWaler.RES(myk).PI(0)
            Else
                Dim myn = MyWaler.RES(myk).PJ.GetUpperBound(0)
                Return MyWaler.RES(myk).PJ(myn)
            End If

        End Function
        ''' <summary>
        ''' A tie returns False, so the end is preferred when the magnitudes are equal.
        ''' </summary>
        Public Function MaxAxialEdgeForceIsOnStart(ByRef MyN1 As Integer) As Boolean
            MaxAxialEdgeForceIsOnStart = False
            Dim myk As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            Dim myn = MyWaler.RES(myk).PJ.GetUpperBound(0)
            If Math.Abs(MyWaler.RES(myk).PI(0)) > MyWaler.RES(myk).PJ(myn) Then
                MaxAxialEdgeForceIsOnStart = True
            End If
        End Function

        ''' <summary>
        ''' Does nothing when the perimeter or segment index is out of range, when there are no
        ''' surfaces, or when ArchMode is 0. Otherwise it multiplies wi and wj by per-node factors
        ''' from ArchingAnalysisWithSurfaces3D over the full range or Istart1..Iend2. MyN indexes
        ''' RES without clamping.
        ''' </summary>
        Public Sub PerformArchingAnalysis(ByRef WP As List(Of WallPerimeter), ByRef MyN As Integer, ByRef SUR3D As List(Of Surface3D), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef Loffset As Double, Optional ByVal Istart1 As Integer = -1, Optional ByVal Iend2 As Integer = -1)
            Dim myPERID As Integer
            If Me.WP_Index > WP.Count - 1 Then Exit Sub
            If Me.WS_Index > WP(WP_Index).SEGS.Count - 1 Then Exit Sub
            If SUR3D.Count = 0 Then Exit Sub
            If WP(Me.WP_Index).SEGS(Me.WS_Index).ArchMode = 0 Then Exit Sub
            myPERID = WP(Me.WP_Index).PER_Index
            Dim ISUR1, ISUR2 As Integer
            ISUR1 = -1
            ISUR2 = -1
            ' When several surfaces qualify, the last one of each kind wins: a Type 0 surface, and
            ' a Type 1 surface on this perimeter.
            For I = 0 To SUR3D.Count - 1

                If SUR3D(I).Type = 0 Then
                    ISUR1 = I
                End If
                If SUR3D(I).UsePerimeter = True And SUR3D(I).Type = 1 Then
                    If SUR3D(I).iPER = myPERID Then
                        ISUR2 = I
                    End If
                End If

            Next
            If ISUR1 < 0 Then Exit Sub
            If ISUR2 < 0 Then Exit Sub
            Dim factorsinarching As Double()
            factorsinarching = Me.ArchingAnalysisWithSurfaces3D(MyN, SUR3D(ISUR1), SUR3D(ISUR2), WP(Me.WP_Index).SEGS(Me.WS_Index), NN, NV, Loffset, Istart1, Iend2)

            If factorsinarching IsNot Nothing Then
                Dim JSTART, JEND As Integer
                JSTART = 0
                JEND = Me.MyWaler.RES(MyN).wi.GetUpperBound(0)
                ' The factor array must cover every index up to JEND, otherwise the loop reads
                ' beyond it.
                If Istart1 > -1 Then JSTART = Istart1
                If Iend2 > -1 Then JEND = Iend2

                For i = JSTART To JEND


                    Me.MyWaler.RES(MyN).wi(i) *= factorsinarching(i)
                    Me.MyWaler.RES(MyN).wj(i) *= factorsinarching(i)

                Next
            End If


        End Sub

    End Class
End Module
