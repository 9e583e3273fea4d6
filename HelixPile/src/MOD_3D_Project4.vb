' Keeps links between 3D project items consistent by converting between list positions and string
' tags. The tags-from-indexes methods read WaleSegments or Perimeters3D at a stored position and
' copy that item's Tag, and the indexes-from-tags methods look a tag up again with
' ReturnIndexFromTag, so a link held as a tag can be turned back into a position once the lists
' change. The Examine functions remap stored node, perimeter and wall numbers through "original
' index" arrays, which Examine3D_PassOriginalIndexes builds as identity maps. Tags must therefore
' be written while indexes still match the lists, and indexes must be rebuilt afterwards. Most
' lookups catch exceptions and fall back to an empty tag or -1.
Partial Module MOD_3D_Project
    Partial Public Class Project3D_Deep



        ''' <summary>
        ''' Sizes each ByRef array to its collection and fills it with its own positions, so NODES
        ''' with 3 items gives iOriginal = {0,1,2}. The Examine functions search these arrays for a
        ''' stored number and replace it with the position where it is found. Each collection has
        ''' its own Try, so one that throws (for example a Nothing collection on Count) leaves only
        ''' its own array as the caller passed it.
        ''' </summary>
        Public Sub Examine3D_PassOriginalIndexes(ByRef iOriginal As Integer(), ByRef iOriginalV As Integer(), ByRef iPerOriginal As Integer(), ByRef iSurOriginal As Integer(), ByRef iWallPerOriginal As Integer(), ByRef iWalesOriginal As Integer())
            Dim UB As Integer
            'execption un input matrix has infinite dimension
            Try
                ' An empty NODES gives UB = -1, and ReDim iOriginal(-1) yields a zero-length
                ' array, so the loop body never runs.
                UB = NODES.Count - 1
                ReDim iOriginal(UB)
                For I = 0 To UB
                    iOriginal(I) = I
                Next
            Catch ex As Exception

            End Try
            'execption un input matrix has infinite dimension
            Try
                UB = NODES_VAR.Count - 1
                ReDim iOriginalV(UB)
                For I = 0 To UB
                    iOriginalV(I) = I
                Next
            Catch ex As Exception


            End Try
            'execption un input matrix has infinite dimension
            Try
                UB = Perimeters3D.Count - 1
                ReDim iPerOriginal(UB)
                For I = 0 To UB
                    iPerOriginal(I) = I
                Next
            Catch ex As Exception


            End Try
            'execption un input matrix has infinite dimension
            Try
                UB = Surfaces3D.Count - 1
                ReDim iSurOriginal(UB)
                For I = 0 To UB
                    iSurOriginal(I) = I
                Next
            Catch ex As Exception


            End Try

            'execption un input matrix has infinite dimension
            Try
                UB = WallPerimeters.Count - 1
                ReDim iWallPerOriginal(UB)
                For I = 0 To UB
                    iWallPerOriginal(I) = I
                Next
            Catch ex As Exception


            End Try

            'execption un input matrix has infinite dimension
            Try
                UB = WaleSegments.Count - 1
                ReDim iWalesOriginal(UB)
                For I = 0 To UB
                    iWalesOriginal(I) = I
                Next
            Catch ex As Exception


            End Try
        End Sub

        ''' <summary>
        ''' Remaps one wale segment's references to positions in the original-index arrays. In
        ''' wall-segment mode only WP_Index is remapped; otherwise node N1 goes into StartPT.N1 and
        ''' N2 into EndPT.N1. True means a reference was not found, and False means every looked-up
        ''' reference was resolved. NN, NV and WP are only counted or passed, never searched.
        ''' </summary>
        Public Shared Function Examine_WaleSegment3D(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WL As WaleSegment, ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iWallPerOriginal() As Integer, ByRef WP As List(Of WallPerimeter)) As Boolean
            Dim nNN As Integer
            Dim nNV As Integer
            Dim I As Integer
            Dim J As Integer
            Dim index() As Integer
            Dim iNok As Integer

            'execption un input matrix has infinite dimension
            Try
                nNN = NN.Count - 1
            Catch ex As Exception

            End Try

            'execption un input matrix has infinite dimension
            Try
                nNV = NV.Count - 1
            Catch ex As Exception

            End Try

            ' Wall-segment mode returns before the node search, so StartPT and EndPT are left as
            ' they were. If iWallPerOriginal is Nothing, GetUpperBound throws, the Catch swallows
            ' it and control falls through to the node search.
            If WL.UseWallSegment Then

                Try
                    For I = 0 To iWallPerOriginal.GetUpperBound(0)
                        ' With iWallPerOriginal = {0,1,2}, a WP_Index of 2 stays 2 and the result
                        ' is False, while a WP_Index of 5 matches nothing, so the loop ends and
                        ' the result is True.
                        If WL.WP_Index = iWallPerOriginal(I) Then
                            WL.WP_Index = I
                            Return False
                        End If
                    Next
                    Return True

                Catch ex As Exception

                End Try
            End If

            Try
                ' iNok counts missed endpoints starting from -1, so any value of 0 or more at
                ' RESULT means at least one node was not found.
                iNok = -1
                Try
                    For J = 0 To iOriginal.GetUpperBound(0)
                        If iOriginal(J) = WL.N1 Then
                            WL.StartPT.N1 = J
                            ' N1 was found, so the search jumps to N2. If N1 is missing, the jump
                            ' below goes straight to RESULT, so N2 is never searched and EndPT
                            ' keeps its old value.
                            GoTo N2
                        End If
                    Next J
                    iNok += 1
                    ReDim Preserve index(iNok)
                    index(iNok) = I
                    GoTo RESULT
                Catch ex As Exception

                End Try
N2:
                Try
                    For J = 0 To iOriginal.GetUpperBound(0)
                        If iOriginal(J) = WL.N2 Then
                            WL.EndPT.N1 = J
                            ' Exit Try skips the miss-recording lines and falls through to RESULT
                            ' with iNok unchanged.
                            Exit Try
                        End If
                    Next J
                    iNok += 1
                    ReDim Preserve index(iNok)
                    index(iNok) = I
                Catch ex As Exception

                End Try
RESULT:
                ' If iOriginal is Nothing, both searches throw inside their own Try blocks and
                ' iNok stays -1, so this branch returns False.
                If iNok >= 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return True
            End Try
        End Function


        ''' <summary>
        ''' With OptSetOnlyEmpty set, only struts missing at least one tag are processed, but each
        ''' of those has both tags recomputed, not only the empty one.
        ''' </summary>
        Public Sub SetStrut3DWaleTagsFromIndexes(ByRef L As List(Of Strut3DD), OptSetOnlyEmpty As Boolean)
            If OptSetOnlyEmpty Then
                For Each S In L
                    If S.WL1_TAG = "" Or S.WL2_TAG = "" Then
                        SetStrut3DWaleTagsFromIndexes(S)
                    End If
                Next
            Else
                For Each S In L
                    SetStrut3DWaleTagsFromIndexes(S)
                Next
            End If

        End Sub
        ''' <summary>
        ''' GENERALTYPE decides which ends can reference a wale. The first end can for types below 3
        ''' and for type 4, and the second end only for type 0. An end that is not eligible gets an
        ''' empty tag. An eligible end whose Use flag is off keeps its existing tag. An out-of-range
        ''' index throws and also leaves an empty tag.
        ''' </summary>
        Public Sub SetStrut3DWaleTagsFromIndexes(ByRef s As Strut3DD)

            Try
                If s.GENERALTYPE < 3 Or s.GENERALTYPE = 4 Then
                    If s.UseWaleN1 Then
                        s.WL1_TAG = WaleSegments(s.WL1_Index).Tag
                    End If
                Else
                    s.WL1_TAG = ""
                End If

            Catch ex As Exception
                s.WL1_TAG = ""
            End Try

            Try
                If s.GENERALTYPE = 0 Then
                    If s.UseWaleN2 Then
                        s.WL2_TAG = WaleSegments(s.WL2_Index).Tag
                    End If
                Else
                    s.WL2_TAG = ""
                End If

            Catch ex As Exception
                s.WL2_TAG = ""
            End Try
        End Sub

        Public Sub SetStrut3DwalerIndexFromTags(ByRef L As List(Of Strut3DD))
            For Each S In L
                SetStrut3DwalerIndexFromTags(S)
            Next
        End Sub
        ''' <summary>
        ''' Reverse of the tags-from-indexes pass, with the same type rules, except that ineligible
        ''' ends are left untouched instead of cleared. An exception on the first end sets WL1_Index
        ''' to -1, while one on the second end leaves WL2_Index as it was.
        ''' </summary>
        Public Sub SetStrut3DwalerIndexFromTags(ByRef s As Strut3DD)

            Try
                ' Types below 3 and type 4 resolve the first index here.
                If s.GENERALTYPE < 3 Or s.GENERALTYPE = 4 Then
                    If s.UseWaleN1 Then
                        Dim newIndex = WaleSegment.ReturnIndexFromTag(WaleSegments, s.WL1_TAG)
                        s.WL1_Index = newIndex
                    End If
                End If

            Catch ex As Exception
                s.WL1_Index = -1
            End Try

            Try
                If s.GENERALTYPE = 0 Then
                    If s.UseWaleN2 Then
                        Dim newIndex = WaleSegment.ReturnIndexFromTag(WaleSegments, s.WL2_TAG)
                        s.WL2_Index = newIndex
                    End If
                End If

            Catch ex As Exception
            End Try
        End Sub

        Public Sub CheckStrutsTagsForDifferentWalerIndex()
            For Each s In Struts3D
                CheckStrutTagsForDifferentWalerIndex(s)
            Next
        End Sub


        ''' <summary>
        ''' When a strut's stored index and the index its tag resolves to differ, the index wins and
        ''' the tag is rewritten from the wale at that index. For example, WL1_Index 2 with a tag
        ''' that resolves to 5 receives WaleSegments(2).Tag. A negative stored index leaves the tag
        ''' alone. The type rules here differ from the tag and index passes: the first end is
        ''' checked for every type except 3, and the second end for every type except 2 and 3.
        ''' </summary>
        Public Sub CheckStrutTagsForDifferentWalerIndex(ByRef s As Strut3DD)
            If s.GENERALTYPE <> 3 Then
                Try

                    If s.UseWaleN1 Then
                        Dim IndexBefore = s.WL1_Index
                        Dim IndexAfter = WaleSegment.ReturnIndexFromTag(WaleSegments, s.WL1_TAG)
                        If IndexBefore <> IndexAfter Then

                            If IndexBefore >= 0 Then
                                s.WL1_TAG = WaleSegments(IndexBefore).Tag
                            End If
                        End If
                    End If
                Catch ex As Exception

                End Try
                Try
                    If s.GENERALTYPE <> 2 Then
                        If s.UseWaleN2 Then
                            Dim IndexBefore = s.WL2_Index
                            Dim IndexAfter = WaleSegment.ReturnIndexFromTag(WaleSegments, s.WL2_TAG)
                            If IndexBefore <> IndexAfter Then

                                If IndexBefore >= 0 Then
                                    s.WL2_TAG = WaleSegments(IndexBefore).Tag
                                End If
                            End If
                        End If
                    End If


                Catch ex As Exception

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Records struts, wale-to-wale connections and anchors as tags for every item. This must
        ''' run while the stored indexes still point at the right wales.
        ''' </summary>
        Public Sub SetStrutAnchor3DTagsFromIndexes()
            SetStrut3DWaleTagsFromIndexes(Struts3D, False)
            SetWaleSegmentConnectedTagsFromIndexes(WaleSegments, False)
            SetAnchor3DtagsFromIndexes(Anchors3D, False)
        End Sub

        ''' <summary>
        ''' Rebuilds strut and anchor indexes from their tags. Wale-to-wale indexes are rebuilt
        ''' separately by SetWaleSegmentIndexesFromTags.
        ''' </summary>
        Public Sub SetStrutAnchorIndexesFromTags()

            SetStrut3DwalerIndexFromTags(Struts3D)
            SetAnchor3DWalerindexesFromTags(Anchors3D, False)
        End Sub


#Region "WaleSegment"
        ''' <summary>
        ''' The only-empty option selects segments that are missing either connection tag, and then
        ''' recomputes both tags.
        ''' </summary>
        Public Sub SetWaleSegmentConnectedTagsFromIndexes(ByRef L As List(Of WaleSegment), OptSetOnlyEmpty As Boolean)
            If OptSetOnlyEmpty Then
                For Each w In L
                    If w.StartWalerTag = "" Or w.EndWalerTag = "" Then
                        SetWaleSegmentConnectedTagsFromIndexes(w)
                    End If
                Next
            Else
                For Each S In L
                    SetWaleSegmentConnectedTagsFromIndexes(S)
                Next
            End If

        End Sub
        ''' <summary>
        ''' A negative index means no connection, so the tag is cleared. An index past the end of
        ''' WaleSegments throws, and then both the index and the tag are reset, which drops the
        ''' link. Lookups always use the class's WaleSegments, even when w came from another list.
        ''' </summary>
        Public Sub SetWaleSegmentConnectedTagsFromIndexes(ByRef w As WaleSegment)
            If w.StartWalerIndex >= 0 Then
                Try
                    w.StartWalerTag = WaleSegments(w.StartWalerIndex).Tag
                Catch ex As Exception
                    w.StartWalerIndex = -1
                    w.StartWalerTag = ""
                End Try
            Else
                w.StartWalerTag = ""
            End If

            If w.EndWalerIndex >= 0 Then
                Try
                    w.EndWalerTag = WaleSegments(w.EndWalerIndex).Tag
                Catch ex As Exception
                    w.EndWalerIndex = -1
                    w.EndWalerTag = ""
                End Try
            Else
                w.EndWalerTag = ""
            End If
        End Sub

        Public Sub SetWaleSegmentIndexesFromTags(ByRef L As List(Of WaleSegment), optSetOnlyEmpty As Boolean)
            If optSetOnlyEmpty Then
                For Each w In L
                    If w.StartWalerTag = "" Or w.EndWalerTag = "" Then
                        SetWaleSegmentIndexesFromTags(w)
                    End If
                Next
            Else
                For Each S In L
                    SetWaleSegmentIndexesFromTags(S)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Only extensions with a type above 0 are compared. A start or end extension that points
        ''' at tagToMatch is switched off by setting its type to 0 and its tag to "-1", and the
        ''' other end is left alone.
        ''' </summary>
        Public Sub DisconnectExtendedWalersMatchedToWaleTag(ByRef L As List(Of WaleSegment), ByRef tagToMatch As String)
            If L.Count = 0 Then Exit Sub
            For Each w In L
                If w.ExtendWalerStartType > 0 Then

                    If w.ExtendStartToWalerTag = tagToMatch Then
                        w.ExtendWalerStartType = 0
                        w.ExtendStartToWalerTag = "-1"

                    End If
                End If
                If w.ExtendWalerEndType > 0 Then
                    If w.ExtendEndToWalerTag = tagToMatch Then
                        w.ExtendWalerEndType = 0
                        w.ExtendEndToWalerTag = "-1"

                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' A resolved tag replaces the stored index. An unresolved tag (negative result) clears the
        ''' tag and forces a non-negative index to -1, so the connection is dropped. For example, a
        ''' StartWalerTag that no longer names any segment ends with StartWalerTag = "" and a
        ''' negative StartWalerIndex.
        ''' </summary>
        Public Sub SetWaleSegmentIndexesFromTags(ByRef w As WaleSegment)
            Dim newIndexStart = WaleSegment.ReturnIndexFromTag(WaleSegments, w.StartWalerTag)
            If newIndexStart >= 0 Then
                w.StartWalerIndex = newIndexStart
            Else
                If w.StartWalerIndex >= 0 Then
                    w.StartWalerIndex = -1
                End If
                w.StartWalerTag = ""
            End If

            Dim newIndexEnd = WaleSegment.ReturnIndexFromTag(WaleSegments, w.EndWalerTag)

            If newIndexEnd >= 0 Then
                w.EndWalerIndex = newIndexEnd
            Else
                If w.EndWalerIndex >= 0 Then
                    w.EndWalerIndex = -1
                End If
                w.EndWalerTag = ""
            End If

        End Sub

#End Region

#Region "Anchor3DFunctions"
        ''' <summary>
        ''' setta la proprietà anchor3D.StartWalerTag e anchor3D.EndWalerTag a partire dagli indici presenti anchor3D.WS_Index1 e anchor3D.WS_Index2
        ''' </summary>
        Public Sub SetAnchor3DtagsFromIndexes(ByRef L As List(Of Anchor3D), OptSetOnlyEmpty As Boolean)
            ' Anchors without a tag first receive one from Project3D.CounterNextAnchor3D, in list
            ' order, so every anchor has its own Tag before the wale tags are derived.
            If OptSetOnlyEmpty Then
                For Each anchor In L
                    If anchor.Tag = "" Then
                        anchor.SetTag(Project3D.CounterNextAnchor3D)
                    End If
                    If anchor.StartWalerTag = "" Or anchor.EndWalerTag = "" Then
                        SetAnchor3DtagsFromIndexes(anchor)
                    End If
                Next
            Else

                For Each anchor In L
                    If anchor.Tag = "" Then
                        anchor.SetTag(Project3D.CounterNextAnchor3D)
                    End If
                    SetAnchor3DtagsFromIndexes(anchor)
                Next

            End If


        End Sub
        ''' <summary>
        ''' setta la proprietà anchor3D.StartWalerTag e anchor3D.EndWalerTag a partire dagli indici presenti anchor3D.WS_Index1 e anchor3D.WS_Index2
        ''' </summary>
        Public Sub SetAnchor3DtagsFromIndexes(ByRef a As Anchor3D)
            ' Only an end with ConnectedAtStartType 1 that is not tied to a bracing line gets a
            ' wale tag. Every other case, including an out-of-range WS_Index1 that throws, leaves
            ' StartWalerTag empty. The end side below follows the same rules with WS_Index2.
            Select Case a.ConnectedAtStartType
                Case 1
                    If Not a.ConnectToBracingLineStart Then
                        Try
                            a.StartWalerTag = WaleSegments(a.WS_Index1).Tag
                        Catch ex As Exception
                            a.StartWalerTag = ""
                        End Try
                    Else
                        a.StartWalerTag = ""
                    End If
                Case Else
                    a.StartWalerTag = ""

            End Select
            Select Case a.ConnectedAtEndType
                Case 1
                    If Not a.ConnectToBracingLineEND Then
                        Try
                            a.EndWalerTag = WaleSegments(a.WS_Index2).Tag
                        Catch ex As Exception
                            a.EndWalerTag = ""
                        End Try

                    Else
                        a.EndWalerTag = ""
                        Exit Sub
                    End If
                Case Else
                    a.EndWalerTag = ""

            End Select

        End Sub

        Public Sub SetAnchor3DWalerindexesFromTags(ByRef L As List(Of Anchor3D), OptSetOnlyEmpty As Boolean)
            If OptSetOnlyEmpty Then
                For Each anchor In L
                    If anchor.StartWalerTag = "" Or anchor.EndWalerTag = "" Then
                        SetAnchor3DWalerindexesFromTags(anchor)
                    End If
                Next
            Else

                For Each anchor In L
                    SetAnchor3DWalerindexesFromTags(anchor)
                Next

            End If


        End Sub
        ''' <summary>
        ''' Type 1 ends are resolved from their tags, and every other type gets -1. The bracing-line
        ''' flags are not checked here, so a type 1 bracing-line end stores whatever
        ''' ReturnIndexFromTag gives for its empty tag.
        ''' </summary>
        Public Sub SetAnchor3DWalerindexesFromTags(ByRef a As Anchor3D)
            Select Case a.ConnectedAtStartType
                Case 1
                    Dim newIndex = WaleSegment.ReturnIndexFromTag(WaleSegments, a.StartWalerTag)
                    a.WS_Index1 = newIndex
                Case Else
                    a.WS_Index1 = -1

            End Select
            Select Case a.ConnectedAtEndType
                Case 1
                    Dim newIndex = WaleSegment.ReturnIndexFromTag(WaleSegments, a.EndWalerTag)
                    a.WS_Index2 = newIndex
                Case Else
                    a.WS_Index2 = -1
            End Select

        End Sub

#End Region
#Region "Perimeter Functions"
        ''' <summary>
        ''' Fills only empty PerimeterTag values, and only for surfaces with UsePerimeter set.
        ''' AndAlso ensures Perimeters3D is indexed only when iPER is within 0 to Count-1, and
        ''' existing tags are never overwritten.
        ''' </summary>
        Public Sub SetMissingSurfaceTagsAndIndexes(ByRef L As List(Of Surface3D))
            For Each S In L
                If S.PerimeterTag = "" Then
                    If S.UsePerimeter And S.iPER >= 0 AndAlso S.iPER <= Perimeters3D.Count - 1 Then
                        S.PerimeterTag = Perimeters3D(S.iPER).TAG
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Overwrites iPER for every surface, including surfaces whose UsePerimeter is off.
        ''' </summary>
        Public Sub SetSurfaceIndexesFromTags(ByRef L As List(Of Surface3D))
            For Each S In L
                S.iPER = Perimeter3D.ReturnIndexFromTag(Perimeters3D, S.PerimeterTag)
            Next
        End Sub
        ''' <summary>
        ''' Rebuilds every perimeter reference from tags for water surfaces, ordinary surfaces and
        ''' wall perimeters, all against the current Perimeters3D.
        ''' </summary>
        Public Sub SetItemPerimeterIndexesFromTags()
            SetSurfaceIndexesFromTags(Water3D)
            SetSurfaceIndexesFromTags(Surfaces3D)
            SetWallPerimeterIndexesFromTags()
        End Sub

        ''' <summary>
        ''' Fills a missing PerimeterTag only for perimeter-only walls whose PER_Index lies within
        ''' Perimeters3D. Out-of-range or negative indexes leave the tag empty.
        ''' </summary>
        Public Sub SetWallPerimeterTagFromIndex()

            For Each w In WallPerimeters
                If w.UsePerimeterOnly Then
                    If w.PerimeterTag = "" Then
                        If w.PER_Index <= Perimeters3D.Count - 1 And w.PER_Index >= 0 Then
                            w.PerimeterTag = Perimeters3D(w.PER_Index).TAG
                        End If
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Overwrites PER_Index for every wall, including walls not flagged UsePerimeterOnly.
        ''' </summary>
        Public Sub SetWallPerimeterIndexesFromTags()

            For Each w In WallPerimeters
                w.PER_Index = Perimeter3D.ReturnIndexFromTag(Perimeters3D, w.PerimeterTag)

            Next
        End Sub


        ''' <summary>
        ''' Remaps each perimeter point's node number through iOriginal, or through iOriginalV when
        ''' IsVAR marks it as a variable node. A found number is replaced by its position, and the
        ''' positions of points not found are collected in index. True is returned only when an
        ''' exception escapes the inner Try blocks, for example when PER.PTS is Nothing.
        ''' </summary>
        Public Shared Function Examine_Perimeter3D(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                                    ByRef PER As Perimeter3D, ByRef iOriginal() As Integer,
                                                    ByRef iOriginalV() As Integer) As Boolean
            Dim nNN As Integer
            Dim nNV As Integer
            Dim I As Integer
            Dim J As Integer
            Dim index() As Integer
            Dim iNok As Integer
            'execption un input matrix has infinite dimension
            Try
                nNN = NN.Count - 1
            Catch ex As Exception

            End Try

            'execption un input matrix has infinite dimension
            Try
                nNV = NV.Count - 1
            Catch ex As Exception

            End Try

            Try

                iNok = -1
                ' With iOriginal = {0,1,2} and points referencing 1, 7 and 2, point 0 gets N1 = 1,
                ' point 1 is recorded as index(0) = 1, and point 2 gets N1 = 2. Point 1 is removed
                ' afterwards, leaving two points.
                For I = 0 To PER.PTS.Count - 1
                    If Not PER.IsVAR(I) Then
                        Try
                            For J = 0 To iOriginal.GetUpperBound(0)
                                If iOriginal(J) = PER.N1(I) Then
                                    PER.PTS(I).N1 = J
                                    GoTo NEXTI
                                End If
                            Next J
                            iNok += 1
                            ReDim Preserve index(iNok)
                            index(iNok) = I
                            ' Continue For skips the variable-node branch and the NEXTI label and
                            ' goes on to the next point.
                            Continue For
                        Catch ex As Exception

                        End Try
                    Else
                        Try
                            For J = 0 To iOriginalV.GetUpperBound(0)
                                If iOriginalV(J) = PER.N1(I) Then
                                    PER.PTS(I).N1 = J
                                    GoTo NEXTI
                                End If
                            Next J
                            iNok += 1
                            ReDim Preserve index(iNok)
                            index(iNok) = I
                        Catch ex As Exception

                        End Try
                    End If
NEXTI:
                Next

                ' Every unresolved point is removed, last first. The function returns False whether or
                ' not a point was removed.
                For J = iNok To 0 Step -1
                    ' Removing the highest position first keeps the lower recorded positions
                    ' valid. Removing position 1 before position 3 would shift the item at 3 down
                    ' to 2, and the wrong point would then be removed.
                    PER.PTS.RemoveAt(index(J))
                Next J
                Return False
            Catch ex As Exception
                ' The same True result covers any failure outside the per-point searches, such as
                ' a null PER or a failing RemoveAt.
                Return True
            End Try
        End Function

#End Region


    End Class
End Module
