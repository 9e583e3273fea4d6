' Maintains the wall segments of a wall perimeter and the items that hang off them (wales,
' anchors, struts, excavation surfaces) when nodes or segments are deleted, when staging is
' refreshed, and when segments are rebuilt from a 3D perimeter. Deletion works in two passes:
' segments touching the removed node are deleted first, then the node indexes stored in the
' remaining segments and in anchors, struts and wales are shifted. Stage refresh collects every
' design section index that supports the perimeter, takes the largest stage count among them, and
' pushes that count down to the perimeter, its excavation surface and its wales. Anchors and
' struts then copy their activations from their wales, so wales must be refreshed before them.
' Perimeters are saved to and loaded from XML as a numbered list.
Option Explicit On

Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports HelixPile.MOD_3DView
Imports HelixPile.MOD_RC_Slab

Partial Module MOD_WallPerimeters

    Partial Public Class WallPerimeter

        ''' <summary>
        ''' Collects every segment of this perimeter that touches the end node of wseg, matched by
        ''' wseg's N2 index together with its IsVar2 flag. When SegmentTagIndexToSkip is not empty,
        ''' any segment whose Tag equals it is left out. Returns an empty list when SEGS is Nothing.
        ''' </summary>
        Public Function ReturnWallSegmentsConnectedToEnd(ByRef wseg As WallSegment, Optional ByVal SegmentTagIndexToSkip As String = "") As List(Of WallSegment)
            Dim ll As New List(Of WallSegment)
            If SEGS Is Nothing = False Then
                Dim n2 As Integer = wseg.N2
                Dim isVar2 As Boolean = wseg.IsVar2
                If SegmentTagIndexToSkip = "" Then
                    For i As Integer = 0 To SEGS.Count - 1
                        If SEGS(i).IsConnectedToNodeIndex(n2, isVar2) Then ll.Add(SEGS(i))
                    Next
                Else
                    For i As Integer = 0 To SEGS.Count - 1
                        If SEGS(i).Tag <> SegmentTagIndexToSkip Then
                            If SEGS(i).IsConnectedToNodeIndex(n2, isVar2) Then ll.Add(SEGS(i))
                        End If
                    Next
                End If
            End If
            Return ll
        End Function
        ''' <summary>
        ''' Call this after the segment at position iSEG of perimeter iPER has been removed. Only
        ''' wales on that perimeter whose WS_Index is above iSEG move down by one. For example, with
        ''' iSEG = 2 a wale at 5 becomes 4, while wales at 2 or below keep their index.
        ''' </summary>
        Public Sub ResetWalersForDeletedSegmentIndex(ByRef WL3 As List(Of WaleSegment), ByRef iPER As Integer, ByRef iSEG As Integer)
            If WL3 Is Nothing = False Then
                For i As Integer = 0 To WL3.Count - 1
                    If WL3(i).IsConnectedToWallPerimeter(iPER) Then
                        If WL3(i).WS_Index > iSEG Then WL3(i).WS_Index -= 1
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Order matters here. Segments are deleted in one full pass while every perimeter still
        ''' holds the old node numbering, and node indexes are shifted only in a second pass.
        ''' Anchors, struts and wales are readjusted even when WP is Nothing.
        ''' </summary>
        Public Sub DeleteWallPerimeterItemsConnectedToNode(ByRef NodeIndexDEL As Integer, ByRef IsVAR As Boolean,
                                                           ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)


            If WP Is Nothing = False Then
                'First Remove Wall Segment Data for Each Perimeter
                For i As Integer = 0 To WP.Count - 1
                    If WP(i).IsConnectedToNode(NodeIndexDEL, IsVAR) Then
                        ' The loop index i is passed as the perimeter's own index, so wales and
                        ' other items attached to it can be found by perimeter number.
                        WP(i).DeleteWallSegmentsAndItemsAttachedToNode(NodeIndexDEL, IsVAR, P3.NODES, P3.NODES_VAR,
                                                                i, P3)
                    End If
                Next
                'Reset Node Indexes for Remaining Perimeters
                For i As Integer = 0 To WP.Count - 1
                    ' Runs on every perimeter, not just the connected ones, because indexes above
                    ' the deleted node shift in all of them.
                    WP(i).ResetSegmentNodeIndexes(NodeIndexDEL, IsVAR)
                Next

            End If

            'anchors
            Dim ANC As New Anchor3D(False, P3)
            ' The Anchor3D and WaleSegment instances are created only to call their readjust
            ' routines. The lists that get adjusted are the ones held by P3.
            ANC.ReadjustForDeletedNode(NodeIndexDEL, IsVAR, P3.WaleSegments, P3.Anchors3D)
            'struts
            Strut3DD.ReadjustForDeletedNode(NodeIndexDEL, IsVAR, P3.WaleSegments, P3.Struts3D)
            'wales
            Dim WAL As New WaleSegment(False, Nothing)
            WAL.ResetWalerNodesForDeletedNodes(NodeIndexDEL, IsVAR, P3.WaleSegments)
        End Sub
        ''' <summary>
        ''' Returns True as soon as any segment matches both the node index and the variable-node
        ''' flag. Otherwise it returns the Boolean default, False, which includes the case where
        ''' SEGS is Nothing.
        ''' </summary>
        Public Function IsConnectedToNode(ByVal NodeIndex1 As Integer, ByRef IsVAR As Boolean) As Boolean
            If SEGS Is Nothing = False Then
                For i As Integer = 0 To SEGS.Count - 1
                    If SEGS(i).IsConnectedToNodeIndex(NodeIndex1, IsVAR) Then
                        IsConnectedToNode = True
                        Exit For
                    End If
                Next
            End If
        End Function
        Public Sub ResetSegmentNodeIndexes(ByRef NodeIndexDel As Integer, ByRef IsVAR As Boolean)
            If SEGS Is Nothing = False Then
                For i As Integer = 0 To SEGS.Count - 1
                    SEGS(i).ResetNodesForDeletedNode(NodeIndexDel, IsVAR)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The loop walks backward so that RemoveAt does not shift segments that have not been
        ''' visited yet. Continue For stops the end-point test from running on the item that has
        ''' just moved into position i. The index passed to the wale deletion is the removed
        ''' segment's former position. SEGS must not be Nothing.
        ''' </summary>
        Public Sub DeleteWallSegmentsAttachedToNodeTag(ByRef NodeTag As String, ByRef iWP As Integer, ByRef P3 As Project3D_Deep)
            For i As Integer = SEGS.Count - 1 To 0 Step -1
                If SEGS(i).StartPT.NodeTAG = NodeTag Then
                    SEGS.RemoveAt(i)
                    P3.DeleteWaleSegmentsAttachedToWallSegment(iWP, i)
                    Continue For
                End If
                If SEGS(i).EndPT.NodeTAG = NodeTag Then
                    SEGS.RemoveAt(i)
                    P3.DeleteWaleSegmentsAttachedToWallSegment(iWP, i)
                    Continue For
                End If
            Next

        End Sub
        ''' <summary>
        ''' Gathers matching segments from every perimeter in P3 into one list. One perimeter can
        ''' therefore contribute several segments.
        ''' </summary>
        Public Shared Function ListOfWallSegmentsWithMatchingNodesPlan(ByRef NP1 As Node3D, ByRef NP2 As Node3D,
                                                                      ByRef P3 As Project3D_Deep) _
                                                                      As List(Of WallSegment)
            Dim LL As New List(Of WallSegment)
            For Each wp As WallPerimeter In P3.WallPerimeters
                LL.AddRange(wp.ReturnListOfWallSegmentsWithMatchingNodesPlan(NP1, NP2, P3))
            Next

            Return LL
        End Function
        ''' <summary>
        ''' A segment matches when its two end nodes agree in plan with NP1 and NP2 in either
        ''' direction. A segment drawn from NP2 to NP1 is therefore also returned. Both checks pass
        ''' 3 as the second argument of NodeMatchesToPlan.
        ''' </summary>
        Public Function ReturnListOfWallSegmentsWithMatchingNodesPlan(ByRef NP1 As Node3D, ByRef NP2 As Node3D,
                                                               ByRef P3 As Project3D_Deep) As List(Of WallSegment)
            Dim LL As New List(Of WallSegment)
            Dim nD1 As Node3D
            Dim nD2 As Node3D
            For Each s As WallSegment In SEGS
                nD1 = s.GetStartVertexNode3D(P3.NODES, P3.NODES_VAR)
                nD2 = s.GetEndVertexNode3D(P3.NODES, P3.NODES_VAR)
                '------------------------------------
                If nD1.NodeMatchesToPlan(NP1, 3) And nD2.NodeMatchesToPlan(NP2, 3) Then
                    LL.Add(s)
                ElseIf nD2.NodeMatchesToPlan(NP1, 3) And nD1.NodeMatchesToPlan(NP2, 3) Then
                    LL.Add(s)
                End If
            Next
            Return LL
        End Function

        ''' <summary>
        ''' First refreshes every perimeter, which also resets the wales tied to it. Only then do
        ''' anchors and struts that use a wale copy that wale's activations. WL must be non-empty
        ''' whenever any anchor or strut reports that it uses a wale, because it is indexed
        ''' directly.
        ''' </summary>
        Public Shared Sub RefreshStagesForConnectedItems(ByRef DS() As DesignSection, ByRef WL As List(Of WaleSegment),
                                                         ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD),
                                                         ByRef SUR As List(Of Surface3D), ByRef PER As List(Of Perimeter3D), ByRef WP As List(Of WallPerimeter))
            If WP Is Nothing = False Then
                For i As Integer = 0 To WP.Count - 1
                    WP(i).RefreshStagesForConnectedItems(DS, WL, A3, S3, SUR, PER, i)
                Next
            End If
            If A3 Is Nothing = False Then 'the same for anchors
                For i As Integer = 0 To A3.Count - 1
                    If A3(i).UseWale1() Then A3(i).ResetActivationsFromWaler(WL(A3(i).WS_Index1))
                Next
            End If
            If S3 Is Nothing = False Then 'the same for struts
                For i As Integer = 0 To S3.Count - 1
                    If S3(i).UseWaleN1 Then S3(i).ResetActivationsFromWaler(WL(S3(i).WL1_Index))
                Next
            End If
        End Sub
        ''' <summary>
        ''' The stage count is the maximum over the distinct design sections gathered here. For
        ''' example, the perimeter's own section has 5 stages and one segment uses custom section 4
        ''' with 7 stages, so AA ends as {DS_Index, 4} and nST = 7. The perimeter then becomes
        ''' active for stages 0 to 7.
        ''' </summary>
        Public Sub RefreshStagesForConnectedItems(ByRef DS() As DesignSection, ByRef WL As List(Of WaleSegment),
                                                          ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD),
                                                          ByRef SUR As List(Of Surface3D), ByRef PER As List(Of Perimeter3D), ByRef MyIndex As Integer)
            'First get an array of Design Sections supporting and figure the maximum number of stages between them
            Dim AA As New ArrayList
            ' The perimeter's own design section is always added first, followed by each custom
            ' section used by a segment.
            SetDesignSectionArray(AA)
            'THIS IS SPECIAL. CHECK IF THE USER IS SUPPORTING ANY WALES. WALES WILL REFRESH WITH THEIR "MINIMUM ACTIVATION STAGE" THE NUMBER 
            'OF ACTIVATION STATES OF THE WALL PERIMETER. In other words, if wales exist supporting the wall, the number of stages cannot be
            'less than the one for wales.
            SetWaleSegmentDesignSectionArray(AA, WL, MyIndex)
            ' Duplicates are removed so that each design section is counted once when taking the
            ' maximum.
            ArrayList_RemoveDuplicates(AA) 'usually the minimum index is 0 (support to the primary section
            Dim nST As Integer = ReturnMaxStagesFromDS(DS, AA) 'though normally the same, we need to respect the supports of those sharing the same perimeter

            'First Reset Stages in the Group
            UserActive = True
            ' Nact = 0 marks every stage from 0 to nST active, so the whole perimeter starts
            ' active.
            ResetActivations(nST, 0) '(Perimeter should work on its own reference number of stages since all other things can be added

            'now instead of moving a lot of code around, which is a pain to due carefully, I do "extra" work to reset other stageholders
            Dim iSUR As Integer

            ' Only perimeter-based walls have their excavation surface toe levels rebuilt from the
            ' perimeter's own design section. For other walls the surface is left untouched.
            If UsePerimeterOnly Then 'in the case of segment designsection (at least one segment-based wall exists) the code will not consider the excavation acitivations from designsection.
                'Normally they will be marked as inactive since maxstages is zero if we exit here (no perimeter codes)
                iSUR = ReturnRelatedExcavationSurfaceIndex(SUR)
                If iSUR >= 0 Then ResetExcavationStagesFromDS(DS(DS_Index), SUR(iSUR))
            End If
            If WL Is Nothing = False Then
                For i As Integer = 0 To WL.Count - 1
                    ' Only wales whose WP_Index equals this perimeter's position in the list are
                    ' reset, and they receive the combined stage count nST.
                    If WL(i).WP_Index = MyIndex Then WL(i).SetActivationsFromDesignSections(DS, Me, nST)
                Next
            End If
        End Sub
        Private Sub SetDesignSectionArray(ByRef AA As ArrayList)
            AA.Add(DS_Index) 'DesignSection would always be one of them
            If SEGS Is Nothing = False Then
                For i As Integer = 0 To SEGS.Count - 1
                    If SEGS(i).UseCustomDS Then AA.Add(SEGS(i).DSindex)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Starts from the first active stage of the perimeter's main wall, then lowers it to the
        ''' earliest active stage found among segments with a custom design section. The initial
        ''' 100000 is overwritten right away.
        ''' </summary>
        Private Function ReturnStartActivationStage(ByRef DS() As DesignSection) As Integer
            ReturnStartActivationStage = 100000
            ReturnStartActivationStage = ReturnMinActivationStageForWall(DS(Me.DS_Index).Staging(Me.W_Index))
            If SEGS Is Nothing = False Then
                For i As Integer = 0 To SEGS.Count - 1
                    If SEGS(i).UseCustomDS Then
                        ReturnStartActivationStage = Math.Min(ReturnStartActivationStage,
                                                              ReturnMinActivationStageForWall(DS(SEGS(i).DSindex).Staging(SEGS(i).WallIndex)))
                    End If
                Next
            End If

        End Function
        ''' <summary>
        ''' Returns the lowest stage index k at which the base wall is active. It returns 10000 when
        ''' no stage is active, and 0 when the stage list S.S is Nothing.
        ''' </summary>
        Private Function ReturnMinActivationStageForWall(ByRef S As StageHolder) As Integer
            ReturnMinActivationStageForWall = 10000
            If S.S Is Nothing = False Then
                For k As Integer = 0 To S.S.Count - 1
                    If S.S(k).BaseWallIsActive Then
                        ReturnMinActivationStageForWall = Math.Min(ReturnMinActivationStageForWall, k)
                    End If
                Next
            Else
                ReturnMinActivationStageForWall = 0
            End If
        End Function
        ''' <summary>
        ''' Each wale decides for itself whether to add its design section indexes to AA for
        ''' perimeter MyIndex.
        ''' </summary>
        Private Sub SetWaleSegmentDesignSectionArray(ByRef AA As ArrayList, ByRef WL As List(Of WaleSegment), ByRef MyIndex As Integer)
            If WL Is Nothing = False Then
                For i As Integer = 0 To WL.Count - 1
                    WL(i).SetWaleSegmentDesignSectionArray(AA, MyIndex)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns 0 when AA is empty. The Integer return value starts at 0 and only grows through
        ''' Math.Max. Every entry in AA must be a valid index into DS.
        ''' </summary>
        Private Function ReturnMaxStagesFromDS(ByRef DS() As DesignSection, ByRef AA As ArrayList) As Integer
            If AA.Count > 0 Then
                Dim iDS As Integer
                For i As Integer = 0 To AA.Count - 1
                    iDS = CInt(AA.Item(i))
                    ReturnMaxStagesFromDS = Math.Max(ReturnMaxStagesFromDS, DS(iDS).GetNumberOfStages)
                Next
            End If
        End Function
        ''' <summary>
        ''' IsActive is resized to nST + 1 entries, and every entry from Nact to nST is set True.
        ''' For example, nST = 3 and Nact = 1 gives False, True, True, True. When Nact is greater
        ''' than nST, all entries stay False.
        ''' </summary>
        Public Sub ResetActivations(ByRef nST As Integer, ByRef Nact As Integer)
            ReDim IsActive(0 To nST)
            If Nact <= nST Then
                For i As Integer = Nact To nST
                    IsActive(i) = True
                Next
            End If
        End Sub
        ''' <summary>
        ''' Finds the first surface with Type 1 that belongs to this perimeter's PER_Index. Returns
        ''' -1 if there is none, or if SUR is Nothing.
        ''' </summary>
        Private Function ReturnRelatedExcavationSurfaceIndex(ByRef SUR As List(Of Surface3D)) As Integer
            ReturnRelatedExcavationSurfaceIndex = -1
            If SUR Is Nothing = False Then
                For i As Integer = 0 To SUR.Count - 1
                    If SUR(i).Type = 1 Then
                        If SUR(i).iPER = PER_Index Then
                            ReturnRelatedExcavationSurfaceIndex = i
                            Exit For
                        End If
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' For each stage, the toe elevation is the lower of two points: the first point of the
        ''' right surface and the last point of the left surface. They come from the staging of wall
        ''' 0, or of wall 1 when the section uses a right wall and W_Index is 1. IsActive is resized
        ''' but not filled here, so every entry is False.
        ''' </summary>
        Private Sub ResetExcavationStagesFromDS(ByRef DS As DesignSection, ByRef SUR As Surface3D)
            Dim nST As Integer = DS.GetNumberOfStages
            ReDim SUR.Zuser(0 To nST)
            ReDim SUR.IsActive(0 To nST)
            For i As Integer = 0 To nST
                'RESETS TOE ELEVATION FROM DESIGNSECTION
                If DS.UseRightWall Then
                    If W_Index = 0 Then
                        SUR.Zuser(i) = Math.Min(DS.Staging(0).S(i).SurfaceR(0).Y, DS.Staging(0).S(i).SurfaceL(DS.Staging(0).S(i).SurfaceL.GetUpperBound(0)).Y)
                    ElseIf W_Index = 1 Then
                        SUR.Zuser(i) = Math.Min(DS.Staging(1).S(i).SurfaceR(0).Y, DS.Staging(1).S(i).SurfaceL(DS.Staging(1).S(i).SurfaceL.GetUpperBound(0)).Y)
                    End If
                Else
                    SUR.Zuser(i) = Math.Min(DS.Staging(0).S(i).SurfaceR(0).Y, DS.Staging(0).S(i).SurfaceL(DS.Staging(0).S(i).SurfaceL.GetUpperBound(0)).Y)

                End If
            Next
        End Sub
        ''' <summary>
        ''' Every segment except the last is reset with the default flags. The last segment is
        ''' passed Set1st True and SetLast False explicitly. When SEGS is empty, A is -1 and nothing
        ''' runs.
        ''' </summary>
        Public Sub ResetWallPerimeterIndividualItems3D(ByRef DS() As DesignSection, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)

            'CONTINUOUS, LAST LOOP IS NOT ZEROED AND THIS SEGMENT IS THE END OF SEPARATE INITIAL SEGMENTS
            'ALL IS SEPARATED AND 1ST LOOP EXIT NOT ZEROED
            Dim A As Integer = SEGS.Count - 1
            For L As Integer = 0 To A - 1
                ResetSegmentItems(SEGS(L), DS, NN, NV, MyI, P3)
            Next
            If A >= 0 Then ResetSegmentItems(SEGS(A), DS, NN, NV, MyI, P3, True, False)
        End Sub
        ''' <summary>
        ''' Chooses the wall section that supplies the segment's properties. An unlinked segment
        ''' uses its own WallSectionIndex. Otherwise the perimeter's design section and wall index
        ''' are used, or the segment's custom ones if it has them, and the wall index is then mapped
        ''' through MyWallIndex.
        ''' </summary>
        Public Sub ResetSegmentItems(ByRef S As WallSegment, ByRef DS() As DesignSection, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyI As ProjectInformation,
                                     ByRef P3 As Project3D_Deep, Optional ByVal Set1st As Boolean = True, Optional ByVal SetLast As Boolean = False)

            Dim iWS As Integer
            If S.DoNotLinkToDesignSection Then
                iWS = S.WallSectionIndex
            Else
                Dim iDesigns As Integer = DS_Index
                Dim iWw As Integer = W_Index
                If S.UseCustomDS Then
                    iDesigns = S.DSindex
                    iWw = S.WallIndex
                End If
                iWS = DS(iDesigns).MyWallIndex(iWw)
            End If
            S.ResetItemsFromDSwall(P3.WallSections(iWS), NN, NV, MyI, Set1st, SetLast, iWS)
        End Sub
        ''' <summary>
        ''' The segment's own WallSectionIndex is returned only when the segment is not linked to
        ''' the design section.
        ''' </summary>
        Public Function ReturnWallSegmentWallSectionIndex(ByRef W1 As WallSegment, ByRef DS() As DesignSection) As Integer

            ' A segment linked to a design section follows the same precedence as
            ' ResetSegmentItems: the custom section, if present, overrides the perimeter's own
            ' section.
            ReturnWallSegmentWallSectionIndex = W1.WallSectionIndex
            If W1.DoNotLinkToDesignSection = False Then
                Dim L0 As Integer = DS(DS_Index).MyWallIndex(W_Index)
                ReturnWallSegmentWallSectionIndex = L0
                If W1.UseCustomDS Then
                    ReturnWallSegmentWallSectionIndex = DS(W1.DSindex).MyWallIndex(W1.WallIndex)
                End If

            End If
        End Function
        ''' <summary>
        ''' Compares only the raw N1 and N2 indexes of the segment. The variable-node flag is not
        ''' checked.
        ''' </summary>
        Public Function WallSegIsConnectedToNode(ByRef S As MOD_WallPerimeters.WallSegment, ByRef myND1 As Integer) As Boolean
            If S.N1 = myND1 Or S.N2 = myND1 Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Returns the positions in SEGS, not the segments themselves, of every segment whose N1 or
        ''' N2 equals myND1.
        ''' </summary>
        Public Function GenerateListOfConnectedWallSegments(ByRef myND1 As Integer) As List(Of Integer)
            GenerateListOfConnectedWallSegments = New List(Of Integer)
            If SEGS.Count > 0 Then
                For i As Integer = 0 To SEGS.Count - 1
                    If WallSegIsConnectedToNode(SEGS(i), myND1) Then GenerateListOfConnectedWallSegments.Add(i)
                Next
            End If
        End Function
        ''' <summary>
        ''' Each segment recomputes its own bracing line from the node coordinates held by P3.
        ''' </summary>
        Public Sub ResetBracingLines(ByRef P3 As Project3D_Deep)
            If SEGS.Count <> 0 Then
                'FOR VARIABLE NODES IT IS ASSUMED THAT THEY ARE CONNECTED TO FIXED ONES. NO OTHER METHOD TO SET ONLY ONE VAR NODE.
                For i As Integer = 0 To SEGS.Count - 1
                    SEGS(i).ResetBracingLineCoordinates(P3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds SEGS as a chain through all points of PER, joining point i to point i + 1. For
        ''' example, a perimeter with 4 points gives WN0 to WN2. If the perimeter is closed, a
        ''' fourth segment WN3 runs from point 3 back to point 0. A blank Tag is first replaced by
        ''' the next free tag from P3.
        ''' </summary>
        Public Sub SetFromPerimeter(ByRef PER As Perimeter3D, ByRef iPER As Integer, ByRef DS_Index1 As Integer, ByRef iWall As Integer, ByRef Nst As Integer, ByRef MyN0 As Integer, ByRef P3 As Project3D_Deep) 'using system default tag
            If Tag = " " Or Tag = "" Then SetFromNextAvailableTag(P3)


            UsePerimeterOnly = True
            DS_Index = DS_Index1
            W_Index = iWall
            PER_Index = iPER
            UserActive = True
            ReDim IsActive(0 To Nst)
            ' Stages from MyN0 to Nst become active. If MyN0 is greater than Nst, every stage
            ' stays inactive.
            For i As Integer = MyN0 To IsActive.GetUpperBound(0)
                IsActive(i) = True
            Next
            ' Any exception while rebuilding is caught and dropped, so SEGS keeps whatever
            ' segments had already been added.
            Try
                'RESET WALL SEGMENT ARRAY
                '===============================
                Dim A As Integer = PER.PTS.Count - 1
                SEGS.Clear()
                Dim i As Integer
                For i = 0 To A - 1
                    AddNewSegment
                    SEGS(i).Name = "WN" & CStr(i)
                    SEGS(i).StartPT.N1 = PER.N1(i)
                    SEGS(i).StartPT.IsVAR = PER.IsVAR(i)
                    SEGS(i).StartPT.NodeTAG = PER.PTS(i).NodeTAG
                    SEGS(i).EndPT.N1 = PER.N1(i + 1)
                    SEGS(i).EndPT.IsVAR = PER.IsVAR(i + 1)
                    SEGS(i).EndPT.NodeTAG = PER.PTS(i + 1).NodeTAG
                    SEGS(i).ToeType = 0 'CTYP_PERIMETER_BOTTOM
                Next

                'SET OPTIONS
                If P3.Perimeters3D(iPER).IsOpen Then
                Else
                    ' The closing segment reuses index A and joins the last perimeter point back
                    ' to the first one.
                    i = A
                    AddNewSegment
                    SEGS(i).Name = "WN" & CStr(i)
                    SEGS(i).StartPT.N1 = PER.N1(A)
                    SEGS(i).StartPT.IsVAR = PER.IsVAR(A)
                    SEGS(i).StartPT.NodeTAG = PER.PTS(i).NodeTAG
                    SEGS(i).EndPT.N1 = PER.N1(0)
                    SEGS(i).EndPT.IsVAR = PER.IsVAR(0)
                    SEGS(i).EndPT.NodeTAG = PER.PTS(0).NodeTAG
                    SEGS(i).ToeType = 0 'CTYP_PERIMETER_BOTTOM
                End If
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Builds segments only between points iPT1 and iPT2. Names come from the point index
        ''' rather than the list position. For example, iPT1 = 1 and iPT2 = 4 give WN1, WN2 and WN3
        ''' for the point pairs 1-2, 2-3 and 3-4.
        ''' </summary>
        Public Sub SetFromPerimeter(ByRef PER As Perimeter3D, ByRef iPER As Integer, ByRef DS_Index1 As Integer,
                                    ByRef iWall As Integer, ByRef Nst As Integer, ByRef MyN0 As Integer,
                                    ByRef P3 As Project3D_Deep, ByRef iPT1 As Integer, ByRef iPT2 As Integer, ByVal OptClose As Boolean) 'using system default tag
            If Tag = " " Or Tag = "" Then SetFromNextAvailableTag(P3)

            UsePerimeterOnly = True
            DS_Index = DS_Index1
            W_Index = iWall
            PER_Index = iPER
            UserActive = True
            ReDim IsActive(0 To Nst)
            For i As Integer = MyN0 To IsActive.GetUpperBound(0)
                IsActive(i) = True
            Next
            Try
                'RESET WALL SEGMENT ARRAY
                '===============================
                Dim A As Integer = PER.PTS.Count - 1
                ' If either point index is past the end of PER, the sub leaves before SEGS is
                ' cleared, so the old segments stay. The tag, indexes and IsActive set above still
                ' remain changed.
                If iPT2 > A Or iPT1 > A Then Exit Sub
                SEGS.Clear()
                Dim i As Integer
                For i = iPT1 To iPT2 - 1
                    AddNewSegment
                    Dim j As Integer = SEGS.Count - 1
                    SEGS(j).Name = "WN" & CStr(i)
                    SEGS(j).StartPT.N1 = PER.N1(i)
                    SEGS(j).StartPT.IsVAR = PER.IsVAR(i)
                    SEGS(j).StartPT.NodeTAG = PER.PTS(i).NodeTAG
                    SEGS(j).EndPT.N1 = PER.N1(i + 1)
                    SEGS(j).EndPT.IsVAR = PER.IsVAR(i + 1)
                    SEGS(j).EndPT.NodeTAG = PER.PTS(i + 1).NodeTAG
                    SEGS(j).ToeType = 0 'CTYP_PERIMETER_BOTTOM
                Next

                'SET OPTIONS
                If OptClose Then
                    ' The closing segment is appended first. Its end points are filled only when
                    ' the two chosen points reference different node indexes.
                    AddNewSegment
                    If PER.N1(iPT1) <> PER.N1(iPT2) Then
                        ' Normally the closing segment runs from iPT2 back to iPT1. When iPT2 is 0
                        ' or iPT1 is the last point, it runs from iPT1 to iPT2 instead. Either way
                        ' it is named after its list position.
                        If iPT2 <> 0 And iPT1 <> A Then
                            Dim j = SEGS.Count - 1
                            SEGS(j).Name = "WN" & CStr(j)
                            SEGS(j).StartPT.N1 = PER.N1(iPT2)
                            SEGS(j).StartPT.IsVAR = PER.IsVAR(iPT2)
                            SEGS(j).StartPT.NodeTAG = PER.PTS(iPT2).NodeTAG
                            SEGS(j).EndPT.N1 = PER.N1(iPT1)
                            SEGS(j).EndPT.IsVAR = PER.IsVAR(iPT1)
                            SEGS(j).EndPT.NodeTAG = PER.PTS(iPT1).NodeTAG
                            SEGS(j).ToeType = 0 'CTYP_PERIMETER_BOTTOM
                        Else
                            Dim j = SEGS.Count - 1
                            SEGS(j).Name = "WN" & CStr(j)
                            SEGS(j).StartPT.N1 = PER.N1(iPT1)
                            SEGS(j).StartPT.IsVAR = PER.IsVAR(iPT1)
                            SEGS(j).StartPT.NodeTAG = PER.PTS(iPT1).NodeTAG
                            SEGS(j).EndPT.N1 = PER.N1(iPT2)
                            SEGS(j).EndPT.IsVAR = PER.IsVAR(iPT2)
                            SEGS(j).EndPT.NodeTAG = PER.PTS(iPT2).NodeTAG
                            SEGS(j).ToeType = 0 'CTYP_PERIMETER_BOTTOM
                        End If
                    End If

                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Writes one GENNAME element carrying an ID attribute and holding one WallPerimeter child
        ''' per perimeter. The children are numbered from 1 in list order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef v As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim I As Integer
            If v Is Nothing = False Then
                For Each v1 As WallPerimeter In v
                    I += 1
                    v1.WriteToXML(wn, "WallPerimeter", I, P3)
                Next
            End If
            wn.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Clears v first, then creates one perimeter for each child element named WallPerimeter.
        ''' Other element names are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef v As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            v.Clear()
            Dim X As WallPerimeter
            For Each xn As Xml.XmlNode In wn
                Select Case xn.LocalName
                    Case "WallPerimeter"
                        X = New WallPerimeter(False, Nothing)
                        X.ReadXML(xn.ChildNodes, P3)
                        v.Add(X)
                End Select
            Next
        End Sub
    End Class

End Module
