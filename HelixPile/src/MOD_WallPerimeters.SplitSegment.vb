' Splits, detects and removes wall segments of a perimeter, and keeps the walers, struts, anchors,
' bracing lines and perimeter nodes that refer to them by index or tag in step. A split projects
' the cursor onto a segment, adds a node to NN and inserts a new segment before the original. It
' then cuts bracing lines and walers at the split distance and moves each attached strut or anchor
' to whichever half holds it. Removals go from highest index to lowest and delete walers in
' repeated passes so stored indexes stay valid. Model-wide updates through Project3D_Deep run
' last, after the lists are consistent.
Partial Module MOD_WallPerimeters

    Partial Public Class WallPerimeter


        ''' <summary>
        ''' Removes segment nRemove, then deletes walers whose segment index matches nRemove, then
        ''' reindexes the remaining walers, then drops anchors left without a waler. Errors in these
        ''' steps are swallowed, but the brace and column regeneration and the perimeter update
        ''' below still run.
        ''' </summary>
        Public Sub RemoveSegment3D(ByRef nRemove As Integer, ByRef iPER As Integer, ByRef P3 As Project3D_Deep)
            'THIS HANDLES ITEMS WITH REFERENCE TO THE SEGMENT NUMBER
            Try

                Dim Ncounter As Integer = SEGS.Count - 1
                ' The segment leaves SEGS before the walers are looked up, so the lookup below
                ' matches on the stored index nRemove rather than on the segment object.
                SEGS.RemoveAt(nRemove)
                RemoveItemsRelatedToSegmentIndex(nRemove, iPER, P3)
                'REASSIGN WALERS OF SEGMENTS AFTER REMOVED SEGMENT INDEX
                ResetWalersForDeletedSegmentIndex(P3.WaleSegments, iPER, nRemove)


                'DELETE ALL ANCHORS THAT ARE NOT ATTACHED TO A WALER
                Anchor3D.RemoveAnchorsThatAreNotAttached(P3.Anchors3D, P3)


            Catch ex As Exception

            End Try

            'UPDATE BRACE AND COLUMN LINES
            Call MOD_SteelConnectionInstance.SteelConnectionGenerator.RegenAll(False, P3)

            'REORDER THE SEGMENTS SO THAT THE ENDS ARE CONNECTED
            P3.UpdateWallPerimetersInModel()
        End Sub
        ''' <summary>
        ''' Removes entry nREMOVE from the inner SEGS list of segment nSEG. An index out of range is
        ''' swallowed by the Try, and the perimeter update still runs.
        ''' </summary>
        Public Sub RemoveSegment3D_wallelement(ByRef nSEG As Integer, ByRef iPER As Integer, ByVal nREMOVE As Integer, ByRef P3 As Project3D_Deep)
            'THIS HANDLES ITEMS WITH REFERENCE TO THE SEGMENT NUMBER
            Try
                Dim Ncounter As Integer = SEGS.Count - 1
                SEGS(nSEG).SEGS.RemoveAt(nREMOVE)

            Catch ex As Exception

            End Try
            'REORDER THE SEGMENTS SO THAT THE ENDS ARE CONNECTED
            P3.UpdateWallPerimetersInModel()
        End Sub
        ''' <summary>
        ''' True when DetectWallSegments3D finds at least one segment under screen point MyX, MyY.
        ''' When SEGS is Nothing the function falls through and returns the default False.
        ''' </summary>
        Public Function IsDetected(ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Boolean
            If SEGS IsNot Nothing Then
                Dim N = DetectWallSegments3D(SEGS, MyX, MyY, ChangeHasOccured)
                If N Is Nothing Then
                    Return False
                Else
                    If N.Count > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Index of the first segment whose detection path is selected, or -1 if none is. On an
        ''' error it returns whatever value was set before the error.
        ''' </summary>
        Public Function ReturnDetectedSegmentIndex() As Integer
            On Error GoTo L0
            ReturnDetectedSegmentIndex = -1
            If SEGS IsNot Nothing Then
                For i As Integer = 0 To SEGS.Count - 1
                    If SEGS(i).MyDetect.IsSelected Then
                        ReturnDetectedSegmentIndex = i
                        Exit For
                    End If
                Next
            End If
L0:
        End Function
        ''' <summary>
        ''' Uses only the first detected segment. The cursor is projected onto it to get the
        ''' distance L from its start. Each bracing line gives its elevation at L, and the first
        ''' within TOL_DZ of Z returns its Tag. Returns Nothing when no segment or bracing line
        ''' matches.
        ''' </summary>
        Public Function ReturnDetectedBraceLineTagAtElevation(ByRef Z As Double, ByRef TOL_DZ As Double, ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean, ByRef xCUR As Double, ByRef yCUR As Double, ByRef P3 As Project3D_Deep) As String
            If SEGS IsNot Nothing Then
                Dim N = DetectWallSegments3D(SEGS, MyX, MyY, ChangeHasOccured)
                If N IsNot Nothing AndAlso N.Count > 0 Then
                    If SEGS(N(0)).BracingLines.Count > 0 Then
                        ' L is measured along this segment, so every bracing line is sampled at
                        ' the same station under the cursor.
                        Dim L As Double = SEGS(N(0)).DistanceFromStartAtProjection(xCUR, yCUR, P3.NODES, P3.NODES_VAR)
                        For I As Integer = 0 To SEGS(N(0)).BracingLines.Count - 1
                            Dim BL As BracingLine3D = SEGS(N(0)).BracingLines(I)
                            Dim Zcur As Double = BL.GetElevationAtL(L, False, False)
                            If VAL_IsWithinTolerance(Zcur, Z, TOL_DZ) Then
                                Return SEGS(N(0)).BracingLines(I).Tag
                            End If
                        Next
                    End If
                End If
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Splits segment iSEG at the projection of the cursor onto it. After the insert below,
        ''' index iSEG holds a new segment that keeps the original tag and covers start to split
        ''' point. The original object moves to iSEG + 1 (iEND), gets a fresh tag and covers split
        ''' point to end.
        ''' </summary>
        Public Sub SplitSegment(ByRef iSEG As Integer, ByRef MyXcur As Double, ByRef MyYcur As Double, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyWallPerimeterIndex As Integer, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)


            Dim NC1 As New NODE(False)
            Dim NC2 As New NODE(False)

            Dim _ixSEG As Integer = iSEG

            ' Each end's coordinates come from NV when its IsVar flag is set, otherwise from NN,
            ' because N1 and N2 index whichever list the flag names.
            If SEGS(_ixSEG).IsVar1 = False Then
                NC1.X = NN(SEGS(_ixSEG).N1).X
                NC1.Y = NN(SEGS(_ixSEG).N1).Y
            Else
                NC1.X = NV(SEGS(_ixSEG).N1).X
                NC1.Y = NV(SEGS(_ixSEG).N1).Y
            End If

            If SEGS(_ixSEG).IsVar2 = False Then
                NC2.X = NN(SEGS(_ixSEG).N2).X
                NC2.Y = NN(SEGS(_ixSEG).N2).Y
            Else
                NC2.X = NV(SEGS(_ixSEG).N2).X
                NC2.Y = NV(SEGS(_ixSEG).N2).Y
            End If

            'ADD NEW NODE
            Dim NPOST As New NODE(True)

            ' NPOST gets the foot of the perpendicular from the cursor onto the line through the
            ' two ends. D1 is then the split distance from the start node, and D2 the distance
            ' from the end node.
            Call Projection_PointToLine(NC1.X, NC1.Y,
             NC2.X, NC2.Y, MyXcur, MyYcur, NPOST.X, NPOST.Y)

            Dim D1 As Double = Node_Distance(NC1, NPOST)
            Dim D2 As Double = Node_Distance(NC2, NPOST)

            'True as a new node
            Dim N As Integer = NN.Count - 1
            ' N equals NN.Count before the Add, so it is the index NPOST will have. Example: with
            ' 12 nodes, N is 12 and the name is "N12".
            N = N + 1
            NPOST.Name = "N" & N
            NN.Add(NPOST)

            'SET NEW SEGMENT 
            Dim MyTag As String = SEGS(iSEG).Tag


            ' Inserting at iSEG pushes the original segment and every later one up by one index.
            ' This is why waler WS_Index values above iSEG are raised in
            ' SplitWalersBelongingToSegment.
            SEGS.Insert(iSEG, New WallSegment(MyTag))

            Dim iEND As Integer = iSEG + 1


            'COPY PROPERTIES
            SEGS(iEND).Copy(SEGS(iSEG), True, MyTag, P3, True)
            ' The half at iEND gets a new tag, so the tag MyTag stays with the half at iSEG, which
            ' keeps the original start.
            SEGS(iEND).Tag = GetNextAvailableSegmentTag()

            'IT IS CHEAPER TO DETECT ALL WALELINES CONNECTED TO AN EXISTING BRACINGLINE THAN TO UPDATE 
            'ALL THE POINTERS TO THE BRACINGLINES
            Dim L1 As New List(Of String)
            ' L1 is then read by ReassignWalersConnectedByTagDueToSplit, which matches entry J
            ' against bracing line J of this segment. So each entry must line up with the bracing
            ' line at the same position.
            SEGS(iEND).ResetBracingLineTags(L1, P3)

            Dim M As Integer = SEGS.Count - 1

            ' Both halves meet at the new node. IsVAR is False because NPOST was added to NN, not
            ' NV.
            SEGS(iSEG).EndPT.N1 = N
            SEGS(iSEG).EndPT.NodeTAG = NPOST.TAG '??? This should CORRECT any ANCHOR ORIENTATION DIFFERENT ISSUES
            SEGS(iSEG).EndPT.IsVAR = False

            SEGS(iEND).StartPT.N1 = N
            SEGS(iEND).StartPT.IsVAR = False
            SEGS(iEND).StartPT.NodeTAG = NPOST.TAG

            SEGS(iEND).MyDetect = New DetectionPath(0, 0, 0, 0)

            SEGS(iEND).Name = "WS" & M

            ' Runs before the bracing lines are cut, so walers tied to bracing lines by tag are
            ' moved to the second half and shifted by D1.
            ReassignWalersConnectedByTagDueToSplit(L1, D1, P3.WaleSegments, SEGS(iEND))

            If SEGS(iSEG).BracingLines.Count > 0 Then
                For I As Integer = 0 To SEGS(iSEG).BracingLines.Count - 1

                    Dim myBL_ARR As New List(Of BracingLine3D)
                    myBL_ARR = SEGS(iSEG).BracingLines(I).SplitBracingLine(D1)

                    myBL_ARR(0).CopyTo(SEGS(iSEG).BracingLines(I), True)
                    myBL_ARR(1).CopyTo(SEGS(iEND).BracingLines(I), True)

                Next


                'THE USER WILL BE SIMPLY REMOVING/LOSING DIMENSIONING. 
                'HE WILL HAVE TO...IF HE WANTS IT...ADD A NEW RECTANGLE DIMENSION

                'NOW THAT THE BLs HAVE BEEN SPLIT, reassign the ends and starts....
                SEGS(iSEG).ResetBracingLineCoordinates(P3)
                SEGS(iEND).ResetBracingLineCoordinates(P3)
            End If


            SplitWalersBelongingToSegment(
                iSEG, P3.WaleSegments, MyWallPerimeterIndex, D1, D2, N,
                iEND, NN, NV, WP, P3)

            ' When the perimeter is kept as a node list, the new node must go in too. If the
            ' second half ends at the perimeter's first node, the split segment is the closing one
            ' and the node is appended. Otherwise it is inserted at position iSEG + 1, between the
            ' split segment's two end nodes.
            If UsePerimeterOnly = True Then
                'ADD THIS SEGMENT TO THE PERIMETER'S NODE ARRAY
                If SEGS(iEND).EndPT.N1 = P3.Perimeters3D(PER_Index).N1(0) Then
                    P3.Perimeters3D(PER_Index).AddNode(N, NN(N).TAG, False)
                Else
                    Perimeter3D_InsertNode(P3.Perimeters3D(PER_Index), iSEG + 1, N, False, 0, NN(N).TAG)
                End If
            End If


            Dim ARR As New List(Of WallSegment) From {SEGS(iSEG), SEGS(iEND)}
            ' Runs after every list above has been made consistent, because the model update reads
            ' segments, walers and nodes together.
            P3.UpdateAllInModel(True)

        End Sub

        ''' <summary>
        ''' Splits each waler on segment iSEG that is not tied to a bracing line into two at node
        ''' iNP. The first keeps index iW and the segment at iSEG. The copy iW2 is appended and
        ''' assigned to iSEGNEW. Struts and anchors are then handed to one half by comparing their
        ''' offset with L1. L2 is not read here.
        ''' </summary>
        Private Sub SplitWalersBelongingToSegment(
ByRef iSEG As Integer, ByRef WL3 As List(Of WaleSegment),
ByRef MyWallPerimeterIndex As Integer, ByRef L1 As Double, ByRef L2 As Double,
ByRef iNP As Integer, iSEGNEW As Integer,
ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)

            'PUSH UP ALL INDEX VALUES MATCHING COND FOR iseg>iSEG; wp_index=MyWallPerimeterIndex; ConnectToBracingLine = False
            PushWaleWallSegmentIndexesUp(WL3, iSEG, MyWallPerimeterIndex)

            'KEEP COLLECTION TO ONES NOT ATTACHED TO BRACELINES
            Dim ARR As New ArrayList
            ' Runs after the index push, so a waler on a segment that was above iSEG is not picked
            ' up by mistake. Only walers still at iSEG are split.
            ARR = GenerateWalerSegmentArray(WL3, MyWallPerimeterIndex, iSEG)

            If ARR.Count = 0 Then Exit Sub

            Dim iSIGN As Integer
            Dim iW As Integer, iW2 As Integer

            For K As Integer = 0 To ARR.Count - 1
                iW = ARR(K)
                ' MyL is taken before the end points change, so it is the full length of the
                ' unsplit waler.
                Dim MyL As Double = WL3(iW).ReturnLength(NN, NV, WP, WL3, False)
                Dim MyO() As Double = Nothing
                Dim MyT() As Integer = Nothing
                Dim MyF() As Integer = Nothing
                Dim MyI() As Integer = Nothing
                ' As used below, these calls fill parallel arrays for every strut and anchor on
                ' waler iW. MyO is the offset along the waler, MyT the kind (0 strut, 1 anchor, 2
                ' back side), MyF which end of the item (0 or 1) and MyI the item's index.
                WL3(iW).PositionStrutArrays(P3.Struts3D, 0, MyO, MyT, MyF, iW, MyI,
      True, NN, NV, WP, WL3, False)
                WL3(iW).PositionAnchorArrays(P3.Anchors3D, 0, MyO, MyT, MyF, iW, MyI, MyL,
       True, NN, NV, WP, WL3, False)

                'ADD NEW SEGEMENT
                AddWalerSegment(WL3, True, P3)

                'MYWS HERE IS THE NEW SEGMENT
                iW2 = WL3.Count - 1
                ' AddWalerSegment already copied the last waler into the new one. This copy
                ' overwrites that with the waler being split, and the name gets "-" and the new
                ' index appended.
                WL3(iW).CopyTo(WL3(iW2), False, P3) 'Copies everyhting to the new w 
                'WS2 will be revised later
                'will contain almost everything
                WL3(iW2).Name = WL3(iW2).Name & "-" & iW2

                '***WS1 & WS2 ALREADY EXIST....CREATE A NEW WS3 IN BETWEEN THEM

                '***ASSIGN NEW SEGMENT AS LOWER SEGMENT ELEVATION
                'REVISE WS1
                WL3(iW).EndPT.N1 = iNP
                ' A node tag is written only for non-variable ends, since iNP indexes NN.
                If WL3(iW).EndPT.IsVAR = False Then
                    WL3(iW).EndPT.NodeTAG = NN(iNP).TAG
                End If

                'REVISE WS2
                WL3(iW2).WS_Index = iSEGNEW 'REASSIGNMENT TO NEW SEGMENT
                WL3(iW2).StartPT.N1 = iNP
                If WL3(iW2).StartPT.IsVAR = False Then
                    WL3(iW2).StartPT.NodeTAG = NN(iNP).TAG
                End If

                'REASSIGN STARTER ADJACENT WALER
                '***If there is an adjacent waler assigned to 
                'the Start of iW, then reassign its END...here it be the start of iW2 and correct its end index and starter waler
                'CHECK FOR STARTER WALER

                If WL3(iW).EndWalerIndex >= 0 Then

                    ' Only walers before iW2 are scanned, as iW2 is the newest. Neighbours that
                    ' pointed at iW from the far end now point at iW2, which now owns that end.
                    For J As Integer = 0 To iW2 - 1
                        'J IS A COUNTER
                        If J <> iW Then 'NOT WL THAT WE AR  BREAKING UP!!!
                            ' A waler starting at iW2's end node had iW as its start neighbour. It
                            ' is relinked both ways with iW2.
                            If WL3(J).StartWalerIndex = iW AndAlso WL3(J).N1 = WL3(iW2).N2 Then
                                WL3(J).StartWalerIndex = iW2
                                WL3(J).StartWalerTag = WL3(iW2).Tag
                                WL3(iW2).EndWalerIndex = J
                                WL3(iW2).EndWalerTag = WL3(J).Tag
                            End If
                            ' A waler ending at the same node with iW as its end neighbour is
                            ' relinked one way to iW2.
                            If WL3(J).EndWalerIndex = iW AndAlso WL3(J).N2 = WL3(iW2).N2 Then
                                WL3(J).EndWalerIndex = iW2
                                WL3(J).EndWalerTag = WL3(iW2).Tag
                            End If
                        End If
                    Next
                End If

                ' The two halves are chained: iW ends into iW2 and iW2 starts from iW.
                WL3(iW).EndWalerIndex = iW2
                WL3(iW).EndWalerTag = WL3(iW2).Tag
                WL3(iW2).StartWalerIndex = iW
                WL3(iW2).StartWalerTag = WL3(iW).Tag

                '***THEN APPEND THEM TO THE MULTISEGMENT DATA
                'THERE NOW EXISTS THREE SEGMENTS OF DATA COVERING THE ORIGINAL FROM WS1 TO WS2
                'KEY ON DISTANCE FROM LOWER LEFT MOST PT OF WS1
                If MyO IsNot Nothing Then
                    For I As Integer = 0 To MyO.GetUpperBound(0)
                        iSIGN = MyI(I)
                        ' Items beyond the split distance L1 move to the new waler. Items at or
                        ' before it stay on iW with their offset unchanged.
                        If MyO(I) > L1 Then
                            'handles horiz force, anchors,
                            Select Case MyT(I)
                                ' Back-side items are left as they were. The else branch also has
                                ' no case for kind 2.
                                Case 2 'BACK SIDE
                                    Continue For
                                Case 0
                                    P3.Struts3D(iSIGN).UserActive = True
                                    Select Case MyF(I)
                                        Case 0
                                            P3.Struts3D(iSIGN).WL1_Index = iW2
                                            P3.Struts3D(iSIGN).WL1_TAG = WL3(iW2).Tag
                                            P3.Struts3D(iSIGN).N1 = SEGS(iSEGNEW).N2
                                            ' The stored offset is the distance from the original
                                            ' waler's far end. Example: MyL = 10 and MyO(I) = 6
                                            ' give 4.
                                            P3.Struts3D(iSIGN).OFFset1 = MyL - MyO(I) 'GEOM ORIGIN WILL CHANGE
                                        Case 1
                                            P3.Struts3D(iSIGN).WL2_Index = iW2
                                            P3.Struts3D(iSIGN).WL2_TAG = WL3(iW2).Tag
                                            P3.Struts3D(iSIGN).N2 = SEGS(iSEGNEW).N2
                                            P3.Struts3D(iSIGN).OFFset2 = MyL - MyO(I) 'GEOM ORIGIN WILL CHANGE
                                    End Select
                                Case 1 'ANCHOR
                                    P3.Anchors3D(iSIGN).UserActive = True
                                    Select Case MyF(I)
                                        Case 0
                                            P3.Anchors3D(iSIGN).WS_Index1 = iW2
                                            P3.Anchors3D(iSIGN).StartWalerTag = WL3(iW2).Tag
                                            P3.Anchors3D(iSIGN).N1 = SEGS(iSEGNEW).N2
                                            P3.Anchors3D(iSIGN).Xoff1 = MyL - MyO(I) 'GEOM ORIGIN WILL CHANGE
                                        Case 1
                                            P3.Anchors3D(iSIGN).WS_Index2 = iW2
                                            P3.Anchors3D(iSIGN).EndWalerTag = WL3(iW2).Tag
                                            P3.Anchors3D(iSIGN).N2 = SEGS(iSEGNEW).N2
                                            P3.Anchors3D(iSIGN).Xoff2 = MyL - MyO(I) 'GEOM ORIGIN WILL CHANGE
                                    End Select
                            End Select
                        Else
                            ' Items kept on the first half keep offset MyO(I) and are attached to
                            ' the start node of segment iSEG.
                            Select Case MyT(I)
                                Case 0
                                    P3.Struts3D(iSIGN).UserActive = True
                                    Select Case MyF(I)
                                        Case 0
                                            P3.Struts3D(iSIGN).WL1_Index = iW
                                            If iW >= 0 Then P3.Struts3D(iSIGN).WL1_TAG = WL3(iW).Tag
                                            P3.Struts3D(iSIGN).N1 = SEGS(iSEG).N1()
                                            P3.Struts3D(iSIGN).OFFset1 = MyO(I)
                                        Case 1
                                            P3.Struts3D(iSIGN).WL2_Index = iW
                                            If iW >= 0 Then P3.Struts3D(iSIGN).WL2_TAG = WL3(iW).Tag
                                            P3.Struts3D(iSIGN).N2 = SEGS(iSEG).N1()
                                            P3.Struts3D(iSIGN).OFFset2 = MyO(I)
                                    End Select
                                Case 1
                                    P3.Anchors3D(iSIGN).UserActive = True
                                    Select Case MyF(I)
                                        Case 0
                                            P3.Anchors3D(iSIGN).WS_Index1 = iW
                                            If iW >= 0 Then P3.Anchors3D(iSIGN).StartWalerTag = WL3(iW).Tag
                                            P3.Anchors3D(iSIGN).N1 = SEGS(iSEG).N1()
                                            P3.Anchors3D(iSIGN).Xoff1 = MyO(I)
                                        Case 1
                                            P3.Anchors3D(iSIGN).WS_Index2 = iW
                                            If iW >= 0 Then P3.Anchors3D(iSIGN).EndWalerTag = WL3(iW).Tag
                                            P3.Anchors3D(iSIGN).N2 = SEGS(iSEG).N1()
                                            P3.Anchors3D(iSIGN).Xoff2 = MyO(I)
                                    End Select
                            End Select
                        End If
                    Next
                End If
            Next K

        End Sub

        ''' <summary>
        ''' Moves walers tied to bracing lines of the split segment onto the matching bracing lines
        ''' of the second half. A waler moves only if it starts at or beyond L1, and then both its X
        ''' values drop by L1. Example: L1 = 4 with X_START 6 and X_END 9 gives 2 and 5. A waler
        ''' starting before 4 stays on the first half.
        ''' </summary>
        Private Sub ReassignWalersConnectedByTagDueToSplit(ByRef OrigTag As List(Of String), ByRef L1 As Double, ByRef WL As List(Of WaleSegment), ByRef WallSeg As WallSegment)
            If WL.Count = 0 Then Exit Sub
            For I As Integer = 0 To WL.Count - 1
                If WL(I).ConnectToBracingLine = True Then
                    For J As Integer = 0 To OrigTag.Count - 1
                        ' Tags are compared without regard to case.
                        If OrigTag(J).ToUpper = WL(I).ConnectedBracingLineTag.ToUpper Then
                            If WL(I).X_START.X >= L1 Then
                                WL(I).ConnectedBracingLineTag = WallSeg.BracingLines(J).Tag
                                WL(I).X_START.X -= L1
                                WL(I).X_END.X -= L1
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Indexes of walers in perimeter MyWallPerimeterIndex on segment iSEG that are not tied to
        ''' a bracing line. Returns an empty list for a Nothing input.
        ''' </summary>
        Public Function GenerateWalerSegmentArray(ByRef WL3 As List(Of WaleSegment), ByRef MyWallPerimeterIndex As Integer, ByRef iSEG As Integer) As ArrayList
            Dim ARR As New ArrayList
            If WL3 Is Nothing Then Return ARR
            For I As Integer = 0 To WL3.Count - 1
                If WL3(I).WP_Index = MyWallPerimeterIndex And WL3(I).ConnectToBracingLine = False Then
                    If WL3(I).WS_Index = iSEG Then
                        ARR.Add(I)
                    End If
                End If
            Next
            Return ARR
        End Function
        ''' <summary>
        ''' Raises WS_Index by one for each waler of this perimeter, not tied to a bracing line,
        ''' whose segment index is above iSEG. This matches the shift caused by inserting a segment
        ''' at iSEG. Walers at iSEG itself keep their index.
        ''' </summary>
        Public Sub PushWaleWallSegmentIndexesUp(ByRef WL3 As List(Of WaleSegment), ByRef iSEG As Integer, ByRef MyWallPerimeterIndex As Integer)
            If WL3 Is Nothing Then Exit Sub
            For I As Integer = 0 To WL3.Count - 1
                If WL3(I).WP_Index = MyWallPerimeterIndex And WL3(I).ConnectToBracingLine = False Then
                    If WL3(I).WS_Index > iSEG Then
                        WL3(I).WS_Index += 1
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Raises an anchor's waler index by one when it is above iWale, checking each end only
        ''' when that end uses a wale. This keeps references valid after a waler is inserted just
        ''' above index iWale.
        ''' </summary>
        Public Sub PushWaleAnchor3DSegmentIndexesUp(ByRef A3() As Anchor3D, ByRef iWale As Integer)
            If A3 Is Nothing Then Exit Sub
            For I As Integer = 0 To A3.GetUpperBound(0)
                If A3(I).UseWale1 = True Then
                    If A3(I).WS_Index1 > iWale Then
                        A3(I).WS_Index1 += 1
                    End If
                End If
                If A3(I).UseWale2 = True Then
                    If A3(I).WS_Index2 > iWale Then
                        A3(I).WS_Index2 += 1
                    End If
                End If
            Next
        End Sub




        ''' <summary>
        ''' Appends a new waler with a reset detection path and SP_Index -1, named "Waler" plus its
        ''' index if it has no name. When OptCopyLast is set and a previous waler exists, the
        ''' previous one is copied into it.
        ''' </summary>
        Public Sub AddWalerSegment(ByRef WL3 As List(Of WaleSegment), ByRef OptCopyLast As Boolean, ByRef P3 As Project3D_Deep)
            Dim i As Integer = -1
            WL3.Add(New WaleSegment(True, P3))
            i = WL3.Count - 1
            WL3(i).DetectPath = New DetectionPath(0, 0, 0, 0)
            WL3(i).SP_Index = -1
            If WL3(i).Name = "" Then WL3(i).Name = "Waler " & i
            If i > 0 And OptCopyLast = True Then
                WL3(i - 1).CopyTo(WL3.Item(i), False, P3)
            End If

        End Sub


        ''' <summary>
        ''' Appends a waler and fills it from segment iSEG. It runs from the segment's N1 to N2 at
        ''' elevation ELsp with no neighbours.
        ''' </summary>
        Public Sub AddWalerSegmentToWallSegmentIndex(
ByRef WL3 As List(Of WaleSegment), ByRef OptCopyLast As Boolean, ByRef P3 As Project3D_Deep,
ByRef iSEG As Integer, ByRef iWP As Integer, ByRef ELsp As Double, ByRef MyN0 As Integer, ByRef nST As Integer, ByRef MySectionType As Integer, ByRef MySecIndx As Integer)

            AddWalerSegment(WL3, OptCopyLast, P3)
            ' The new waler is read back as the last item of
            ' MOD_3D_Project.Project3D.WaleSegments, so WL3 must be that list for these settings
            ' to land on the waler just added.
            Dim iW As Integer = MOD_3D_Project.Project3D.WaleSegments.Count - 1

            With MOD_3D_Project.Project3D.WaleSegments(iW)
                Dim myWL As WallSegment = SEGS(iSEG)
                ' Example: iWP = 1, iSEG = 2 and ELsp = 3.14159 give "W1-2-EL3.142".
                .Name = "W" & iWP & "-" & iSEG & "-EL" & Math.Round(ELsp, 3)
                .StartPT.N1 = myWL.N1
                .EndPT.N1 = myWL.N2

                .WS_Index = iSEG
                .WP_Index = iWP
                .WL_Index = MySecIndx
                'Notice that I am setting this only for 1 Column (the walers only belong to the wall segment they are attached to)

                .SP_Index = 0
                .WalerSectionType = MySectionType

                .Z = ELsp
                .StartWalerIndex = -1
                .EndWalerIndex = -1
                .EndWalerTag = ""
                .StartWalerTag = ""

                ' IsActive gets nST + 1 entries. Only MyN0 to nST are set True, and lower entries
                ' keep the default False.
                ReDim .IsActive(nST)
                For J As Integer = MyN0 To nST
                    .IsActive(J) = True
                Next

            End With

        End Sub
        ''' <summary>
        ''' Returns True unless UserActive is set and an IsActive array exists. If both hold, the
        ''' entry at MYN is returned, clamped to the last index. Example: IsActive(0 To 4) with MYN
        ''' = 7 reads IsActive(4).
        ''' </summary>
        Public Function IsActiveGeneral(ByRef MYN As Integer) As Boolean
            IsActiveGeneral = True
            If UserActive = True Then
                If IsActive IsNot Nothing Then
                    IsActiveGeneral = IsActive(Math.Min(MYN, IsActive.GetUpperBound(0)))
                End If
            End If
        End Function


        Public Sub DeleteWallSegmentsAndItemsAttachedToNode(ByRef indxNodeDel As Integer, ByRef IsVAR As Boolean,
                ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyPERindex As Integer, ByRef P3 As Project3D_Deep)

            Dim ARR As New ArrayList
            Dim ARR2 As New ArrayList

            ' The list is sorted and removed from the highest index down, so each removal leaves
            ' the lower indexes still to be removed unchanged.
            ARR = ReturnWallSegmentsConnectedToNodeIndx(indxNodeDel, IsVAR)
            ARR.Sort()

            For J As Integer = ARR.Count - 1 To 0 Step -1
                Dim iDEL As Integer = ARR(J)
                Call RemoveSegment3D(iDEL, MyPERindex, P3)
            Next
        End Sub

        ''' <summary>
        ''' Deletes, with their attached anchors and struts, all walers that GetWallPerimeterIndex
        ''' places on segment iDEL of perimeter MyPERindex. Repeats until a search finds none.
        ''' </summary>
        Public Sub RemoveItemsRelatedToSegmentIndex(ByRef iDEL As Integer, ByRef MyPERindex As Integer, ByRef P3 As Project3D_Deep)
            If P3.WaleSegments Is Nothing Then Exit Sub

            Dim ARR As New ArrayList
            Do
                ARR = ReturnWalersConnectedToSegment(P3.WaleSegments, iDEL, MyPERindex, P3)
                ARR.Sort()
                If ARR.Count > 0 Then
                    Dim iw As Integer
                    For J As Integer = 0 To ARR.Count - 1
                        ' Indexes are sorted ascending, and each earlier deletion in this pass
                        ' shifts the later ones down by one. Example: {2, 5, 7} deletes at 2, then
                        ' 4, then 5.
                        iw = ARR(J) - J
                        WaleSegment.DeleteItemsConnectedToWaleIndex(iw, P3.Anchors3D, P3.Struts3D, False, P3)
                        WaleSegment.Delete_WaleSegment3D(P3.WaleSegments, iw, False, P3, True)
                    Next
                    ARR.Clear()
                Else
                    Exit Do
                End If
            Loop

        End Sub

        ''' <summary>
        ''' GetWallPerimeterIndex returns the perimeter index and fills myWL_Seg with the segment
        ''' index. The left operand is evaluated first, so myWL_Seg holds this waler's value when it
        ''' is compared.
        ''' </summary>
        Public Function ReturnWalersConnectedToSegment(ByRef WL3 As List(Of WaleSegment), ByRef iSEG As Integer, ByRef MyPERindex As Integer, ByRef P3 As Project3D_Deep) As ArrayList
            Dim ARR As New ArrayList
            Dim myWL_Seg As Integer
            If WL3 Is Nothing = False Then
                For I As Integer = 0 To WL3.Count - 1
                    If WL3(I).GetWallPerimeterIndex(myWL_Seg, P3.WallPerimeters) = MyPERindex And myWL_Seg = iSEG Then
                        ARR.Add(I)
                    End If
                Next
            End If
            Return ARR
        End Function

        ''' <summary>
        ''' Indexes of all segments that IsConnectedToNodeIndex reports as using node indxNodeDel in
        ''' the list chosen by IsVAR. Returns an empty list when SEGS is Nothing.
        ''' </summary>
        Public Function ReturnWallSegmentsConnectedToNodeIndx(ByRef indxNodeDel As Integer, ByRef IsVAR As Boolean) As ArrayList
            Dim ARR As New ArrayList
            If SEGS IsNot Nothing Then
                For I As Integer = 0 To SEGS.Count - 1
                    If SEGS(I).IsConnectedToNodeIndex(indxNodeDel, IsVAR) = True Then
                        ARR.Add(I)
                    End If
                Next
            End If
            Return ARR
        End Function
        ''' <summary>
        ''' Same search as above, returned as a List. A negative SegmentIndexToSkip means no segment
        ''' is skipped.
        ''' </summary>
        Public Function ReturnWallSegmentsConnectedToNodeIndxList(ByRef indxNodeDel As Integer, ByRef IsVAR As Boolean, Optional SegmentIndexToSkip As Integer = -1) As List(Of Integer)
            Dim myList As New List(Of Integer)
            If SEGS IsNot Nothing Then
                If SegmentIndexToSkip < 0 Then
                    For I As Integer = 0 To SEGS.Count - 1
                        If SEGS(I).IsConnectedToNodeIndex(indxNodeDel, IsVAR) Then
                            myList.Add(I)
                        End If
                    Next
                Else
                    For I As Integer = 0 To SEGS.Count - 1
                        If I <> SegmentIndexToSkip Then
                            If SEGS(I).IsConnectedToNodeIndex(indxNodeDel, IsVAR) Then
                                myList.Add(I)
                            End If
                        End If
                    Next
                End If
            End If
            Return myList
        End Function
        ''' <summary>
        ''' Segments using wseg's start node, with its variable flag, including wseg itself if it is
        ''' in SEGS. Segments whose Tag equals SegmentTagIndexToSkip are left out, and an empty skip
        ''' value skips none.
        ''' </summary>
        Public Function ReturnWallSegmentsConnectedToStart(ByRef wseg As WallSegment, Optional ByVal SegmentTagIndexToSkip As String = "") As List(Of WallSegment)
            Dim myList As New List(Of WallSegment)
            If SEGS IsNot Nothing Then
                Dim nodeIndex As Integer = wseg.N1
                Dim gIsVAR As Boolean = wseg.IsVar1
                If SegmentTagIndexToSkip = "" Then
                    For I As Integer = 0 To SEGS.Count - 1
                        If SEGS(I).IsConnectedToNodeIndex(nodeIndex, gIsVAR) Then
                            myList.Add(SEGS(I))
                        End If
                    Next
                Else
                    For I As Integer = 0 To SEGS.Count - 1
                        If (SEGS(I).Tag <> SegmentTagIndexToSkip) AndAlso SEGS(I).IsConnectedToNodeIndex(nodeIndex, gIsVAR) Then
                            myList.Add(SEGS(I))
                        End If
                    Next
                End If
            End If
            Return myList
        End Function


    End Class 'WALLPERIMETERS


End Module
