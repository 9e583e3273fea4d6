' Supplies the stiffness properties of a wale segment, removes struts and anchors that lose their
' wale, keeps indexes valid after deletions, and runs per-stage capacity checks. The property
' functions and capacity checks dispatch on WalerSectionType: 0 reads P3.WaleSections, 1 reads
' P3.HydraulicWalers and 2 reads P3.TimberWalerSections, each indexed by WL_Index. The deletion
' routines first match items by tag. They then prune struts left without a connection and rebuild
' index fields from tags, because list removals shift positions. The capacity path goes from the
' top PerformCapacityChecks to a per-stage loop over active stages, then to a per-section-type
' check that writes capacities and stress ratios into MyWaler.RES.
Imports HelixPile.MOD_HydraulicWales
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_SheetPiles
Imports HelixPile.MOD_Strut
Imports HelixPile.MOD_Struts3D
Imports HelixPile.MOD_TimberSections
Imports HelixPile.MOD_Tools
Imports HelixPile.MOD_Wales
Imports HelixPile.MOD_WallPerimeters
Partial Module MOD_Wales3D
    Partial Public Class WaleSegment

        ''' <summary>
        ''' Picks the elastic modulus source by WalerSectionType; a type outside 0 to 2 reaches the
        ''' end without a Return, so the function yields the Double default of 0.
        ''' </summary>
        Public Function Return_E(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
            Select Case WalerSectionType
                Case 1
                    Return P3.HydraulicWalers(WL_Index).ReturnE(MyI)
                Case 0
                    Return WaleSection_E(P3.WaleSections(WL_Index), MyI, P3)
                Case 2
                    Return P3.TimberWalerSections(WL_Index).ReturnE(MyI, P3.Timber)
                Case Else

            End Select
        End Function

        ''' <summary>
        ''' Axial stiffness E times A: hydraulic and timber multiply the section area by the
        ''' material E and ConvFY, and timber takes E from P3.Timber at the section's TimbMatIndex.
        ''' </summary>
        Public Function Return_EA(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
            Select Case WalerSectionType
                Case 1
                    Return P3.HydraulicWalers(WL_Index).MainSection.A * P3.HydraulicWalers(WL_Index).MainSection.E * MyI.ConvFY
                Case 0
                    Return WaleSection_EA(P3.WaleSections(WL_Index), MyI, P3)
                Case 2
                    Return P3.TimberWalerSections(WL_Index).A * P3.Timber(P3.TimberWalerSections(WL_Index).TimbMatIndex).E * MyI.ConvFY

            End Select
        End Function

        ''' <summary>
        ''' Timber Ixx is scaled by ConvDX to the fourth power because a second moment carries
        ''' length^4 units; for example a ConvDX of 0.1 gives a factor of 0.0001.
        ''' </summary>
        Public Function Return_I(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
            Select Case WalerSectionType
                Case 1
                    Return P3.HydraulicWalers(WL_Index).ReturnI(MyI)
                Case 0
                    Return WaleSection_I(P3.WaleSections(WL_Index), MyI)
                Case 2
                    Return P3.TimberWalerSections(WL_Index).ReturnIxx() * MyI.ConvDX ^ 4

            End Select
        End Function

        ''' <summary>
        ''' Deletes anchors and struts whose wale end references the segment at iW. Matching uses
        ''' the segment's Tag rather than its index, so it still works after other removals shift
        ''' positions.
        ''' </summary>
        Public Shared Sub DeleteItemsConnectedToWaleIndex(ByRef iW As Integer, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD),
                                                          ByVal OptRegenSteelConnections As Boolean, ByRef P3 As Project3D_Deep)

            ' The tag is read before any deletion; iW must be a valid index into P3.WaleSegments.
            Dim tag As String = P3.WaleSegments(iW).Tag
            If A3 IsNot Nothing Then
                ' Iterates backward so each anchor removal does not shift entries still to be
                ' visited. An anchor end attached to a bracing line is kept even if its wale tag
                ' matches.
                For i = A3.Count - 1 To 0 Step -1
                    If Not A3(i).ConnectToBracingLineStart AndAlso (A3(i).UseWale1 And A3(i).StartWalerTag = tag) Then
                        Delete_Anchor3D(A3, i, False)
                    ElseIf Not A3(i).ConnectToBracingLineEND AndAlso (A3(i).UseWale2 And A3(i).EndWalerTag = tag) Then
                        Delete_Anchor3D(A3, i, False)
                    End If
                Next
            End If
' After every strut deletion the scan restarts from the current end of S3, so index i is never
' reused after the list has changed.
DoLoop:
            If S3 IsNot Nothing Then
                For i = S3.Count - 1 To 0 Step -1
                    ' Struts with GENERALTYPE 0, 1 or 2 are tested on their first wale end; only
                    ' GENERALTYPE 0 is also tested on its second wale end.
                    If S3(i).GENERALTYPE < 3 Then
                        If S3(i).UseWaleN1 And S3(i).WL1_TAG = tag Then
                            Delete_Strut3D(S3, i, False, P3, OptRegenSteelConnections)
                            GoTo DoLoop
                        End If
                    End If
                    If S3(i).GENERALTYPE = 0 Then
                        If S3(i).UseWaleN2 And S3(i).WL2_TAG = tag Then
                            Delete_Strut3D(S3, i, False, P3, OptRegenSteelConnections)
                            GoTo DoLoop
                        End If
                    End If
                Next
            End If

            ' This works on P3.Struts3D rather than the S3 argument, removing type 2 and 3 struts
            ' whose connection targets disappeared. The index fields of the remaining struts and
            ' anchors are then rebuilt from their tags.
            DeleteStrutsNotConnectedToStrutsAtEndOrStart(P3.Struts3D)
            P3.SetStrut3DwalerIndexFromTags(P3.Struts3D)
            P3.SetAnchor3DWalerindexesFromTags(P3.Anchors3D, False)

            ' Steel connections are regenerated once at the end, not per deletion, when the option
            ' is set.
            If OptRegenSteelConnections Then SteelConnectionGenerator.RegenAll(False, P3)
            Return
        End Sub

        ''' <summary>
        ''' Removes a type 2 strut whose end connection tag no longer resolves, and a type 3 strut
        ''' when either its start or end tag fails. A negative index from ReturnIndexFromTag counts
        ''' as missing. A single backward pass is made, so items already visited are not rechecked
        ''' after later removals.
        ''' </summary>
        Public Shared Sub DeleteStrutsNotConnectedToStrutsAtEndOrStart(ByRef L As List(Of Strut3DD))
            If L.Count = 0 Then Exit Sub
            For i = L.Count - 1 To 0 Step -1
                Select Case L(i).GENERALTYPE
                    Case 2
                        If Strut3DD.ReturnIndexFromTag(L, L(i).EndConnectionItemTag) < 0 Then
                            L.RemoveAt(i)
                            Continue For
                        End If
                    Case 3

                        If Strut3DD.ReturnIndexFromTag(L, L(i).EndConnectionItemTag) < 0 Then L.RemoveAt(i) : Continue For
                        If Strut3DD.ReturnIndexFromTag(L, L(i).StartConnectionItemTag) < 0 Then L.RemoveAt(i) : Continue For

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Same pruning as the overload above, but only struts whose GENERALTYPE equals the given
        ''' value are examined; a value other than 2 or 3 removes nothing.
        ''' </summary>
        Public Shared Sub DeleteStrutsNotConnectedToStrutsAtEndOrStart(ByRef L As List(Of Strut3DD), ByRef GENERAL_TYPE_TO_MATCH As Integer)
            If L.Count = 0 Then Exit Sub
            For i = L.Count - 1 To 0 Step -1
                If L(i).GENERALTYPE = GENERAL_TYPE_TO_MATCH Then
                    Select Case L(i).GENERALTYPE
                        Case 2
                            If Strut3DD.ReturnIndexFromTag(L, L(i).EndConnectionItemTag) < 0 Then
                                L.RemoveAt(i)
                                Continue For
                            End If
                        Case 3

                            If Strut3DD.ReturnIndexFromTag(L, L(i).EndConnectionItemTag) < 0 Then L.RemoveAt(i) : Continue For
                            If Strut3DD.ReturnIndexFromTag(L, L(i).StartConnectionItemTag) < 0 Then L.RemoveAt(i) : Continue For

                    End Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes segment n, then releases other segments that referenced it and, by default,
        ''' re-resolves strut and anchor wale indexes from tags.
        ''' </summary>
        Public Shared Sub Delete_WaleSegment3D(ByRef WL3D As List(Of WaleSegment), ByRef n As Integer, ByVal OptionUpdateWaleSegsInModel As Boolean, ByRef P3 As Project3D_Deep, Optional ByVal ResetStrutAnchorWalerIndexes As Boolean = True)
            Dim M As Integer
            Try
                ' A Nothing list raises inside the Try and sets M to -1, so the call does nothing;
                ' a negative n is also ignored.
                M = WL3D.Count - 1
            Catch ex As Exception

                M = -1

            End Try

            If M >= 0 Then
                If n >= 0 Then
                    ' The tag is captured before RemoveAt so that references to the removed
                    ' segment can still be found by tag.
                    Dim tag As String = WL3D(n).Tag
                    WL3D.RemoveAt(n)
                    SetWalersConnectedToWalerIndexFree(WL3D, n, tag, P3)
                    If ResetStrutAnchorWalerIndexes Then
                        P3.SetStrutAnchorIndexesFromTags()
                    End If
                End If
            End If
            Return
        End Sub

        ''' <summary>
        ''' With a non-empty tag, every segment's indexes are recomputed from tags and extensions
        ''' matched to that tag are disconnected. Only an empty tag falls back to index arithmetic.
        ''' </summary>
        Public Shared Sub SetWalersConnectedToWalerIndexFree(ByRef WL3 As List(Of WaleSegment), ByRef iDeleted As Integer, ByRef tgRemove As String, ByRef P3 As Project3D_Deep)
            If WL3 Is Nothing Then Exit Sub
            If WL3.Count = 0 Then Exit Sub

            If tgRemove <> "" Then
                P3.SetWaleSegmentIndexesFromTags(WL3, False)
                P3.DisconnectExtendedWalersMatchedToWaleTag(WL3, tgRemove)
                Exit Sub
            End If

            ' Index arithmetic after removing entry iDeleted: with iDeleted = 2, a reference of 2
            ' becomes -1, a reference of 5 becomes 4, and a reference of 1 is unchanged.
            For i = 0 To WL3.Count - 1
                If WL3(i).StartWalerIndex = iDeleted Then
                    WL3(i).StartWalerIndex = -1
                ElseIf WL3(i).StartWalerIndex > iDeleted Then
                    WL3(i).StartWalerIndex -= 1
                End If
                If WL3(i).EndWalerIndex = iDeleted Then
                    WL3(i).EndWalerIndex = -1
                ElseIf WL3(i).EndWalerIndex > iDeleted Then
                    WL3(i).EndWalerIndex -= 1
                End If
            Next

        End Sub

        ''' <summary>
        ''' Deletes all struts, then all anchors, that PositionStrutArrays and PositionAnchorArrays
        ''' report for the waler at MyIndex.
        ''' </summary>
        Public Sub RemoveItemsAttachedToWaler(ByRef NodeIndex1 As Integer, ByRef WL3 As List(Of WaleSegment), ByRef MyIndex As Integer,
                                           ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep) 'THIS INDEX ALWAYS REFER TO A WALER
            Dim di As Double()
            Dim TYPES As Integer()
            Dim indx As Integer()
            Dim iWS As Integer()
            Dim J1 As Integer = 0 'type of END
            Dim iiP As Integer
            ' The waler length LL is computed once and passed to the anchor positioning call.
            Dim LL As Double = ReturnLength(NN, NV, WP, P3.WaleSegments, True)
DoLoop:
            ' The output arrays are cleared before each call, so a search that finds nothing
            ' leaves di as Nothing and ends the loop.
            di = Nothing : TYPES = Nothing : indx = Nothing : iWS = Nothing
            Call PositionStrutArrays(P3.Struts3D, J1, di, TYPES, indx, MyIndex, iWS, True, NN, NV, WP, WL3, True)
            If di IsNot Nothing Then
                Dim MM = di.GetUpperBound(0)
                ' Only the first reported item is deleted before jumping back, because the
                ' deletion shifts list indexes and invalidates the remaining entries of iWS.
                For i = 0 To MM
                    iiP = iWS(i)
                    Call Delete_Strut3D(P3.Struts3D, iiP, False, P3, True)
                    GoTo DoLoop
                Next
            End If

            'anchors
DoLoop2:
            di = Nothing : TYPES = Nothing : indx = Nothing : iWS = Nothing
            Call PositionAnchorArrays(P3.Anchors3D, J1, di, TYPES, indx, MyIndex, iWS, LL, True, NN, NV, WP, P3.WaleSegments, True)
            If di IsNot Nothing Then
                Dim MM = di.GetUpperBound(0)
                For i = 0 To MM
                    iiP = iWS(i)
                    Call Delete_Anchor3D(P3.Anchors3D, iiP, True)
                    GoTo DoLoop2
                Next


                ' Releases extensions on other segments that point at this segment's Tag by
                ' resetting the tag to "-1" and the extension type to 0.
                For Each WL As WaleSegment In WL3
                    If WL.ExtendEndToWalerTag = Tag Then
                        WL.ExtendEndToWalerTag = "-1"
                        WL.ExtendWalerEndType = 0
                    End If
                    If WL.ExtendStartToWalerTag = Tag Then
                        WL.ExtendStartToWalerTag = "-1"
                        WL.ExtendWalerStartType = 0
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' For every segment with an end on the given node of the given kind, prunes items that
        ''' fall off that segment; the model is updated once after the loop.
        ''' </summary>
        Public Sub RemoveInadequateItemsWalersConnectedToNode(ByRef NodeIndex1 As Integer, ByRef WL3 As List(Of WaleSegment), ByRef IsVAR As Boolean,
                                                              ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            If WL3 Is Nothing Then Exit Sub
            For i = 0 To WL3.Count - 1
                If WL3(i).IsConnectedToNode(NodeIndex1, IsVAR) Then WL3(i).RemoveInadequateItems(i, NN, NV, WP, P3)
            Next
            P3.UpdateWaleSegmentsInModel()
        End Sub

        ''' <summary>
        ''' Deletes struts and anchors whose position along this waler lies outside 0 to LL. Both
        ''' searches fill the same arrays, and TYPES(i) tells which list iWS(i) indexes: 0 for
        ''' struts and 1 for anchors.
        ''' </summary>
        Public Sub RemoveInadequateItems(ByRef MyIndex As Integer, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            'THIS INDEX ALWAYS REFER TO A WALER

            Dim di As Double()
            Dim TYPES As Integer()
            Dim indx As Integer()
            Dim iWS As Integer()
            Dim J1 As Integer = 0 'type of END
            Dim iiP As Integer

            Dim LL As Double = ReturnLength(NN, NV, WP, P3.WaleSegments, True)
DoLoop:
            di = Nothing : TYPES = Nothing : indx = Nothing : iWS = Nothing
            Call PositionStrutArrays(P3.Struts3D, J1, di, TYPES, indx, MyIndex, iWS, True, NN, NV, WP, P3.WaleSegments, True)
            Call PositionAnchorArrays(P3.Anchors3D, J1, di, TYPES, indx, MyIndex, iWS, LL, True, NN, NV, WP, P3.WaleSegments, True)

            If di IsNot Nothing Then
                Dim MM = di.GetUpperBound(0)

                ' With LL = 12, an item at di = 12.5 or -0.1 is deleted, while an item at exactly
                ' 12 or 0 is kept. After each deletion both searches rerun because the indexes
                ' have shifted.
                For i = 0 To MM
                    If di(i) < 0.0# Or di(i) > LL Then
                        iiP = iWS(i)
                        Select Case TYPES(i)
                            Case 0
                                MOD_Struts3D.Delete_Strut3D(P3.Struts3D, iiP, False, P3, True)
                                GoTo DoLoop
                            Case 1
                                MOD_Anchors3D.Delete_Anchor3D(P3.Anchors3D, iiP, True)
                                GoTo DoLoop
                        End Select
                        Continue For
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' An end matches only when both its node index and its node-list kind (IsVAR) agree, so
        ''' index 5 in the NODE list and index 5 in the NODE_VAR list are different nodes; with no
        ''' match the result is False.
        ''' </summary>
        Public Function IsConnectedToNode(ByRef NodeIndex1 As Integer, ByRef IsVAR As Boolean) As Boolean
            If N1() = NodeIndex1 And IsVar1() = IsVAR Then Return True
            If N2() = NodeIndex1 And IsVar2() = IsVAR Then Return True

        End Function

        Public Function IsConnectedToWallSegment(ByRef iSEG As Integer, ByRef iPER As Integer) As Boolean

            If WP_Index = iPER And WS_Index = iSEG Then Return True

        End Function

        Public Function IsConnectedToWallPerimeter(ByRef iPER As Integer) As Boolean

            If WP_Index = iPER Then Return True

        End Function

        ''' <summary>
        ''' Applies the node-index shift to every segment after a node is removed from the list
        ''' selected by IsVAR.
        ''' </summary>
        Public Sub ResetWalerNodesForDeletedNodes(ByRef NodeDelindx As Integer, ByRef IsVAR As Boolean, ByRef WL3 As List(Of WaleSegment))
            If WL3 Is Nothing Then Exit Sub
            For i = 0 To WL3.Count - 1
                WL3(i).ResetWalerNodesForDeletedNode(NodeDelindx, IsVAR)
            Next
        End Sub

        ''' <summary>
        ''' Only an end whose node kind matches is shifted, and only when its index is above the
        ''' deleted one. For example, after deleting node 3, an end at 5 becomes 4, while an end at
        ''' 3 is left unchanged.
        ''' </summary>
        Public Sub ResetWalerNodesForDeletedNode(ByRef NodeDelindx As Integer, ByRef IsVAR As Boolean)


            If IsVar1() = IsVAR Then
                If N1() > NodeDelindx Then StartPT.N1 -= 1
            End If
            If IsVar2() = IsVAR Then
                If N2() > NodeDelindx Then EndPT.N1 -= 1
            End If
            Return
        End Sub

        ''' <summary>
        ''' Returns array positions of segments with either end at NDindex, without checking whether
        ''' that index refers to the NODE or NODE_VAR list.
        ''' </summary>
        Public Function ListConnectedToNodeIndex(ByRef WL3() As WaleSegment, ByRef NDindex As Integer) As List(Of Integer)
            Dim iL As New List(Of Integer)
            If WL3 Is Nothing Then Return iL
            Dim MM As Integer = WL3.GetUpperBound(0)
            For i = 0 To MM
                If WL3(i).N1 = NDindex Or WL3(i).N2 = NDindex Then
                    iL.Add(i)
                End If
            Next
            Return iL
        End Function

        ''' <summary>
        ''' Like the overload above, but also keeps only segments whose WalerSectionType equals the
        ''' third argument (0, 1 or 2).
        ''' </summary>
        Public Function ListConnectedToNodeIndex(ByRef WL3() As WaleSegment, ByRef NDindex As Integer, ByRef IsHydraulicB As Integer) As List(Of Integer)
            Dim iL As New List(Of Integer)
            If WL3 Is Nothing Then Return iL
            Dim MM As Integer = WL3.GetUpperBound(0)
            For i = 0 To MM
                If WL3(i).N1 = NDindex Or WL3(i).N2 = NDindex Then
                    If WL3(i).WalerSectionType = IsHydraulicB Then iL.Add(i)
                End If
            Next
            Return iL
        End Function

        ''' <summary>
        ''' Only section type 0 has a WaleSection, so the other types pass Nothing; the next
        ''' overload reads WLS only in its type 0 branch. SetMaximumStressChecks runs once after all
        ''' stages.
        ''' </summary>
        Public Sub PerformCapacityChecks(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerEXT As Boolean,
                                         Optional ByVal IsCalculated As List(Of Boolean) = Nothing)

            If WalerSectionType = 0 Then
                Call PerformCapacityChecks(MyIndex, DS, P3.WaleSections(WL_Index), P3, OptConsiderWalerEXT, IsCalculated)
            Else
                Call PerformCapacityChecks(MyIndex, DS, Nothing, P3, OptConsiderWalerEXT, IsCalculated)
            End If

            SetMaximumStressChecks()

        End Sub

        ''' <summary>
        ''' Checks each stage whose IsActive flag is set. When IsCalculated is given, the stage must
        ''' also be flagged there. After each check, the stage's maximum stress is set and its XML
        ''' results are cleared.
        ''' </summary>
        Public Sub PerformCapacityChecks(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef WLS As WaleSection, ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerEXT As Boolean,
                                         Optional ByVal IsCalculated As List(Of Boolean) = Nothing)
            Dim MM As Integer
            Dim FS As Double = 1.0#

            If IsCalculated Is Nothing Then
                For i = 0 To IsActive.GetUpperBound(0)
                    If IsActive(i) Then
                        Select Case WalerSectionType
                            Case 1
                                Call PerformCapacityHYDwaleChecks(MyIndex, DS, P3.HydraulicWalers(WL_Index), i, P3, OptConsiderWalerEXT)
                            Case 0
                                ' A WaleSection with Type 0 gets the steel beam check; any other
                                ' Type is checked as concrete with a factor of safety from
                                ' GetFS_Structural.
                                If WLS.Type = 0 Then
                                    Call PerformCapacityChecks(MyIndex, DS, WLS, i, P3, OptConsiderWalerEXT)
                                Else
                                    FS = GetFS_Structural(i, DS)
                                    PerformCapacityCheckConcrete(i, WLS, P3.Concrete, P3.RebarSteel, DS,
                                                                 ConcreteCodes(DS.ConcCodeIndex), FS)
                                End If
                            Case 2
                                Call PerformCapacityChecksTimber(MyIndex, DS, P3.TimberWalerSections(WL_Index), i, P3, OptConsiderWalerEXT)
                        End Select
                        Call SetMaximumStressChecks(i)
                        ClearXMLresults(MyWaler.RES(i))

                    End If
                Next
            Else
                MM = IsCalculated.Count - 1
                For i = 0 To IsActive.GetUpperBound(0)
                    ' Stages beyond the end of IsCalculated reuse its last flag; with 3 entries,
                    ' stage 5 reads entry 2.
                    Dim j = Math.Min(MM, i)
                    If IsActive(i) And IsCalculated(j) Then
                        Select Case WalerSectionType
                            Case 1
                                Call PerformCapacityHYDwaleChecks(MyIndex, DS, P3.HydraulicWalers(WL_Index), i, P3, OptConsiderWalerEXT)
                            Case 0
                                If WLS.Type = 0 Then
                                    Call PerformCapacityChecks(MyIndex, DS, WLS, i, P3, OptConsiderWalerEXT)
                                Else
                                    FS = GetFS_Structural(i, DS)
                                    PerformCapacityCheckConcrete(i, WLS, P3.Concrete, P3.RebarSteel, DS,
                                                                 ConcreteCodes(DS.ConcCodeIndex), FS)
                                End If
                            Case 2
                                Call PerformCapacityChecksTimber(MyIndex, DS, P3.TimberWalerSections(WL_Index), i, P3, OptConsiderWalerEXT)
                        End Select
                        Call SetMaximumStressChecks(i)
                        ClearXMLresults(MyWaler.RES(i))
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' Steel check for stage MyN at every analysis point of MyWaler. It takes unbraced lengths
        ''' and the y-direction shear capacity per point from GenerateUnbracedLengthsAndIndexes, and
        ''' stores moment and shear capacities and stress ratios into MyWaler.RES(MyN).
        ''' </summary>
        Public Sub PerformCapacityChecks(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef WLS As WaleSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerExt As Boolean)


            'To perform calculations all checks are in kN and m
            Dim BC As New SteelBeamCalculator

            Dim LoadDuration As Integer = -1
            Dim A As Integer() 'Alpha COEF for EACH span
            Dim IndexesAnl As Integer()
            Dim IndexesWLfr() As Integer
            Dim IndexesWLlb() As Integer


            Dim Ulti() As Double
            Dim Ulat() As Double
            Dim UltiF() As Double
            Dim UltiY() As Double
            Dim VcapYY() As Double

            Call GenerateUnbracedLengthsAndIndexes(UltiF, IndexesAnl, IndexesWLfr, IndexesWLlb, A, LoadDuration, MyN, MyIndex, Ulat, Ulti, P3,
                                               OptConsiderWalerExt, UltiY, VcapYY)

            Dim MbX, PJ, VYY, FS As Double
            Dim BM As New Beam_Check
            ' The effective length, moment gradient and Cb factors are all fixed at 1 for every
            ' point.
            BM.Kx = 1.0#
            BM.Ky = 1.0#
            BM.CmX = 1.0#
            BM.CmY = 1.0#
            BM.Cb = 1.0#

            Dim MULTIPLE_Beams As Double = 1.0#
            Dim tBetas As Double = 1.0#
            ' For multiple beams, actions are divided among the beams and the capacity of one beam
            ' is multiplied back. With nBeams = 2 and FS = 1.5, forces are passed at 0.75 times
            ' their value and Mcap = Mb * 2 / 1.5.
            If WLS.UseMultipleBeams Then
                MULTIPLE_Beams = WLS.nBeams
                tBetas = 1 / WLS.nBeams
            End If

            ' The wale section's beam takes its E and its Fy (the first Ft entry) from the steel
            ' material before the check runs.
            WLS.BM.E = P3.Steel(WLS.SteelMatIndex).E
            WLS.BM.Fy = P3.Steel(WLS.SteelMatIndex).Ft(0)

            ' The check angle is the complement of the wale's Beta.
            BM.AnB = 90 - WLS.Beta
            BM.IncludeWeight = True

            FS = GetFS_Structural(MyN, DS)

            ' Service steel codes drop the factor of safety to 1, so the capacities are not
            ' reduced.
            If SteelCodes(DS.MySteelCode).IsService Then FS = 1
            tBetas *= FS

            ' The per-point unbraced lengths and FS are recorded alongside the results, and
            ' descriptive lines are appended to that point's XML report.
            For i = 0 To MyWaler.x.GetUpperBound(0)
                BM.Lb = Ulat(i)
                BM.Lx = Ulti(i)
                BM.Ly = UltiY(i)
                MyWaler.RES(MyN).Lux(i) = Ulti(i)
                MyWaler.RES(MyN).Luy(i) = BM.Ly
                MyWaler.RES(MyN).Lub(i) = Ulat(i)

                MyWaler.RES(MyN).FS(i) = FS
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler structural checks for waler: " & Name)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler capacity at i= " & i & " stage " & MyN)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at x= " & Math.Round(MyWaler.x(i), 3) & P3.GeneralInfo.UnitL)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at y= " & Math.Round(MyWaler.y(i), 3) & P3.GeneralInfo.UnitL)

                ' PJ is the largest shear magnitude at either end in either direction and is
                ' passed to the beam calculator as a separate argument.
                PJ = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i)))
                PJ = Math.Max(PJ, Math.Max(Math.Abs(MyWaler.RES(MyN).VYI(i)), Math.Abs(MyWaler.RES(MyN).VYJ(i))))

                MbX = BC.Mall_SteelBeam(WLS.BM, SteelCodes(DS.MySteelCode),
                                        BM, tBetas * MyWaler.RES(MyN).PJ(i), DS.ProjectInfo.UnitSystem, tBetas * MyWaler.RES(MyN).MI(i), VcapYY(i),
                                        False,
                                        WLS.SteelMatIndex, MyWaler.RES(MyN).MyXML(i), PJ, DS.ProjectInfo, VYY, Nothing)


                MbX *= MULTIPLE_Beams
                MyWaler.RES(MyN).McapL(i) = MbX / FS
                MyWaler.RES(MyN).McapR(i) = MbX / FS
                MyWaler.RES(MyN).StressCheck(i) = BM.StressCheck
                MyWaler.RES(MyN).StressCheckM(i) = BM.StressCheck

                ' Shear capacity is scaled the same way as moment: multiplied by the number of
                ' beams and divided by FS.
                MyWaler.RES(MyN).VcapL(i) = BM.VcapXX * MULTIPLE_Beams / FS
                MyWaler.RES(MyN).VcapR(i) = BM.VcapXX * MULTIPLE_Beams / FS
                ' The shear ratio uses the larger end shear over VcapL; a zero or negative
                ' capacity gives a ratio of 100 instead of dividing.
                If BM.VcapXX > 0.0# Then
                    BM.StressCheckV = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i))) / MyWaler.RES(MyN).VcapL(i)
                Else
                    BM.StressCheckV = 100.0#
                End If
                MyWaler.RES(MyN).StressCheckV(i) = BM.StressCheckV

            Next
        End Sub

    End Class


End Module
