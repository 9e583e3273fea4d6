' Keeps a 3D deep-excavation project consistent after its item lists change. It remaps stored
' perimeter, surface and node indexes to their new positions, and rebuilds wall-perimeter segments
' from perimeter points. It also collects the distinct support levels and the lowest active level
' for each stage, and cascades the deletion of a 2D support or a node into the dependent wales,
' struts, anchors and steel connections. Most routines work on the project's own lists
' (WaleSegments, WallPerimeters, Struts3D, Anchors3D, LowestStageLevels, D3_Levels). Where indexes
' can shift, they resolve items by tag, and list deletions run from the highest index down so that
' earlier positions stay valid.
Imports HelixPile.Mod_Math
Imports DeepEx
Imports Elegant.Ui
Imports Newtonsoft.Json
Imports DevExpress.XtraPrinting.Native
Imports TopoMarkMapProjections.MapProjections
Imports DeepEx2
Imports Microsoft.Office.Interop

Partial Module MOD_3D_Project
    Partial Public Class Project3D_Deep

        ''' <summary>
        ''' Remaps the slab's stored perimeter or surface index to its new position. Each mapping
        ''' array holds, at new position k, the index the item had before. The search is linear and
        ''' the first match wins. For example, with iPerOriginal = {0, 2, 5} and PER_Index = 5,
        ''' PER_Index becomes 2 and the function returns False. True means no match was found,
        ''' including when the array is Nothing and GetUpperBound throws into the Catch.
        ''' </summary>
        Public Shared Function Examine_Slab3D(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef A3D As MOD_Slabs3D.Slab3D, ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iPerOriginal() As Integer, ByRef iSurOriginal() As Integer) As Boolean
            Dim NNct As Integer
            Dim NVct As Integer
            Examine_Slab3D = True
            Try
                NNct = NN.Count - 1
            Catch ex As Exception
            End Try
            Try
                NVct = NV.Count - 1
            Catch ex As Exception
            End Try

            Dim k As Integer
            ' Slabs of type Deep_Perimeters are keyed by PER_Index, and every other slab type is
            ' keyed by SUR_Index.
            If A3D.Type = MOD_LoadingType.Deep_Perimeters Then
                Try
                    For k = 0 To iPerOriginal.GetUpperBound(0)
                        If A3D.PER_Index = iPerOriginal(k) Then
                            A3D.PER_Index = k
                            Examine_Slab3D = False
                            Exit Function
                        End If
                    Next
                    Examine_Slab3D = True
                Catch ex As Exception
                    Examine_Slab3D = True
                End Try
            Else
                Try
                    For k = 0 To iSurOriginal.GetUpperBound(0)
                        If A3D.SUR_Index = iSurOriginal(k) Then
                            A3D.SUR_Index = k
                            Examine_Slab3D = False
                            Exit Function
                        End If
                    Next
                    Examine_Slab3D = True
                Catch ex As Exception
                    Examine_Slab3D = True
                End Try
            End If
        End Function

        ''' <summary>
        ''' Remaps a wall perimeter after nodes or perimeters have been renumbered. Returns False
        ''' when the wall perimeter still has content and True when it could not be matched or has
        ''' no segments left. The mapping arrays follow the same convention as in Examine_Slab3D:
        ''' the value at new position k is the old index.
        ''' </summary>
        Public Function Examine_WallPerimeter3D(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D), ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iPERoriginal() As Integer, ByRef P3 As Project3D_Deep) As Boolean
            Dim NNct As Integer
            Dim NVct As Integer
            Dim k As Integer
            Dim mN As Integer
            Dim asd() As Integer
            Dim icount As Integer = -1
            Dim tmpPER As Integer
            Dim i As Integer
            Examine_WallPerimeter3D = True
            Try
                NNct = NN.Count - 1
            Catch ex As Exception
            End Try
            Try
                NVct = NV.Count - 1
            Catch ex As Exception
            End Try

            ' A perimeter-only wall has its whole segment list regenerated from the matched
            ' perimeter, so individual segments are never remapped in this branch. PER(k) is read
            ' at the new position k.
            If WP.UsePerimeterOnly Then
                tmpPER = WP.PER_Index
                For k = 0 To iPERoriginal.GetUpperBound(0)
                    If tmpPER = iPERoriginal(k) Then
                        WP.PER_Index = k
                        WallPerimeterFromPerimeter3D(WP, PER(k), NN, NV, WP.DS_Index, WP.W_Index, P3)
                        Examine_WallPerimeter3D = False
                        Exit Function
                    End If
                Next
                Examine_WallPerimeter3D = True
            Else
                Try
                    ' Each end of each segment is looked up separately. IsVar1 and IsVar2 choose
                    ' whether the end refers to the NODES_VAR mapping (iOriginalV) or the plain
                    ' node mapping (iOriginal).
                    For k = 0 To WP.SEGS.Count - 1
                        If WP.SEGS(k).IsVar1 = False Then
                            Try
                                For mN = 0 To iOriginal.GetUpperBound(0)
                                    If iOriginal(mN) = WP.SEGS(k).N1 Then
                                        WP.SEGS(k).StartPT.N1 = mN
                                        ' Exit Try leaves the block before the append below, so
                                        ' only a segment end with no match is recorded in asd. A
                                        ' segment end is also recorded when the mapping array is
                                        ' Nothing, because the exception is swallowed only after
                                        ' the append is skipped.
                                        Exit Try
                                    End If
                                Next
                                icount = icount + 1
                                ReDim Preserve asd(icount)
                                asd(icount) = k
                            Catch ex As Exception
                            End Try
                        Else
                            Try
                                For mN = 0 To iOriginalV.GetUpperBound(0)
                                    If iOriginalV(mN) = WP.SEGS(k).N1 Then
                                        WP.SEGS(k).StartPT.N1 = mN
                                        Exit Try
                                    End If
                                Next
                                icount = icount + 1
                                ReDim Preserve asd(icount)
                                asd(icount) = k
                            Catch ex As Exception
                            End Try
                        End If
                        ' The end node is looked up from N2, but the new position is written to
                        ' EndPT.N1, in the same way as for StartPT.
                        If WP.SEGS(k).IsVar2 = False Then
                            Try
                                For i = 0 To iOriginal.GetUpperBound(0)
                                    If iOriginal(i) = WP.SEGS(k).N2 Then
                                        WP.SEGS(k).EndPT.N1 = i
                                        Exit Try
                                    End If
                                Next
                                icount = icount + 1
                                ReDim Preserve asd(icount)
                                asd(icount) = k
                            Catch ex As Exception
                            End Try
                        Else
                            Try
                                For i = 0 To iOriginalV.GetUpperBound(0)
                                    If iOriginalV(i) = WP.SEGS(k).N2 Then
                                        WP.SEGS(k).EndPT.N1 = i
                                        Exit Try
                                    End If
                                Next
                                icount = icount + 1
                                ReDim Preserve asd(icount)
                                asd(icount) = k
                            Catch ex As Exception
                            End Try


                        End If
                    Next
                    ' A segment whose two ends both fail appears twice in asd. After sorting, the
                    ' descending loop removes each distinct index once and starts from the
                    ' highest, so lower indexes still point to the same segments. For example, {3,
                    ' 1, 3} becomes {1, 3, 3}: i = 2 removes 3, i = 1 is skipped as a duplicate,
                    ' and i = 0 removes 1.
                    Try
                        If icount >= 0 Then
                            Array.Sort(asd)
                            For i = asd.GetUpperBound(0) To 0 Step -1
                                If i = asd.GetUpperBound(0) OrElse asd(i) <> asd(i + 1) Then WP.RemoveSegment3D(asd(i), WP.PER_Index, P3)
                            Next
                        End If
                    Catch ex As Exception
                    End Try
                    ' An empty segment list after pruning returns True, the same result as a
                    ' failed match.
                    If WP.SEGS.Count - 1 < 0 Then
                        Examine_WallPerimeter3D = True
                    Else
                        Examine_WallPerimeter3D = False
                    End If
                Catch ex As Exception
                End Try
            End If
        End Function
        ''' <summary>
        ''' Replaces every segment of WP with one plumb segment per pair of consecutive perimeter
        ''' points, plus a closing segment for a closed perimeter. For example, a closed perimeter
        ''' with 4 points gives s = 3, segments 0-1, 1-2 and 2-3, and then 3-0, for 4 in total. The
        ''' code reads SEGS(i) right after the i-th AddNewSegment since Clear, so it relies on each
        ''' call appending exactly one segment.
        ''' </summary>
        Public Sub WallPerimeterFromPerimeter3D(ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef PER As MOD_Perimeters3D.Perimeter3D, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef DS_Index As Integer, ByRef iWall As Integer, ByRef P3 As Project3D_Deep)
            Try
                Dim m As Integer = WP.PER_Index
                Dim s As Integer = PER.PTS.Count - 1
                WP.SEGS.Clear()
                WP.UsePerimeterOnly = True
                WP.DS_Index = DS_Index
                WP.W_Index = iWall
                Dim i As Integer
                ' The loop runs to s - 1 because each segment also reads point i + 1. A perimeter
                ' with 0 or 1 points produces no segments here.
                For i = 0 To s - 1
                    WP.AddNewSegment()
                    WP.SEGS(i).Name = "WPS_" & i
                    WP.SEGS(i).StartPT = PER.PTS(i).clone
                    WP.SEGS(i).EndPT = PER.PTS(i + 1).clone()
                    WP.SEGS(i).ToeType = MOD_BracingputType.Plumb
                Next i
                ' Whether the perimeter is open, and its points for the closing segment, are read
                ' from P3.Perimeters3D at WP.PER_Index and not from the PER argument. When this is
                ' called from Examine_WallPerimeter3D, WP.PER_Index has already been set to the
                ' new position k.
                If P3.Perimeters3D(m).IsOpen = False Then
                    i = s
                    WP.AddNewSegment()
                    WP.SEGS(i).Name = "WPS_" & i
                    WP.SEGS(i).StartPT = P3.Perimeters3D(m).PTS(s).clone
                    WP.SEGS(i).EndPT = P3.Perimeters3D(m).PTS(0).clone
                    WP.SEGS(i).ToeType = MOD_BracingputType.Plumb
                End If

            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' An out-of-range n is swallowed by the Catch, and the list is left unchanged.
        ''' </summary>
        Public Sub Delete_WallPerimeter3D(ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef n As Integer)
            Try
                WP.RemoveAt(n)
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' LowestStageLevels must be regenerated after the levels are reset because its cached
        ''' values come from the same wales and anchors.
        ''' </summary>
        Public Sub RESET_3D_LEVELS()
            RESET_3D_LEVELS(D3_Levels, Struts3D, Anchors3D, Slabs3D, WaleSegments)
            RegenLowestStageLevels()
        End Sub
        ''' <summary>
        ''' Builds the ascending distinct set of support levels in D3_L. The levels are the Z of
        ''' each wale, the start Z of each anchor, and z1 of each strut that is not of type Deep1.
        ''' Contains uses exact Double equality, so nearly equal levels are kept as separate
        ''' entries. D3_L is ByRef, so the new array or Nothing reaches the caller's field.
        ''' </summary>
        Public Shared Sub RESET_3D_LEVELS(ByRef D3_L() As Double, ByRef S3 As List(Of MOD_Struts3D.Strut3DD), ByRef A3 As List(Of MOD_Anchors3D.Anchor3D), ByRef SL3 As List(Of MOD_Slabs3D.Slab3D), ByRef WL3 As List(Of MOD_Wales3D.WaleSegment))
            Dim i, k As Integer
            Dim D3_LS() As Double
            Dim icount As Integer = -1
            Dim tDL As New List(Of Double)
            If WL3 IsNot Nothing AndAlso WL3.Count > 0 Then
                For i = 0 To WL3.Count - 1
                    If tDL.Contains(WL3(i).Z) = False Then
                        tDL.Add(WL3(i).Z)
                    End If
                Next
            End If
            If A3 IsNot Nothing AndAlso A3.Count > 0 Then
                For i = 0 To A3.Count - 1
                    If tDL.Contains(A3(i).X_START.Z) = False Then
                        tDL.Add(A3(i).X_START.Z)
                    End If
                Next
            End If
            For Each B3 As MOD_Struts3D.Strut3DD In S3
                If B3.GENERALTYPE <> MOD_StrutType.Deep1 Then
                    If tDL.Contains(B3.z1) = False Then
                        tDL.Add(B3.z1)
                    End If
                End If
            Next
            icount = tDL.Count - 1
            ' D3_L is overwritten when at least one distinct level exists, and cleared when none does.
            If icount >= 0 Then
                ReDim D3_LS(icount)
                For k = 0 To icount
                    D3_LS(k) = tDL(k)
                Next
                Array_Sort(D3_LS, True)
                Array_removeDuplicate(D3_LS)
                Array_Copy(D3_LS, D3_L, -1)
            Else
                D3_L = Nothing
            End If
        End Sub
        ''' <summary>
        ''' Scans every active wale and anchor at stage MyN and keeps the lowest Z. Each item's
        ''' IsActive array may be shorter than the stage count. MyN is clamped to its upper bound,
        ''' so later stages reuse the last flag. For example, with IsActive of length 3 and MyN = 5,
        ''' flag 2 is used.
        ''' </summary>
        Public Shared Function Return_3D_LowestLevel(ByRef MyN As Integer, ByRef WL3 As List(Of MOD_Wales3D.WaleSegment), ByRef A3 As List(Of MOD_Anchors3D.Anchor3D)) As Double
            Dim i, n As Integer
            ' This sentinel is returned when no wale or anchor is active at the stage.
            Dim tmpD As Double = 100000001
            If WL3 IsNot Nothing Then
                For i = 0 To WL3.Count - 1
                    n = Math.Min(MyN, WL3(i).IsActive.GetUpperBound(0))
                    If WL3(i).IsActive(n) = True Then
                        tmpD = Math.Min(tmpD, WL3(i).Z)
                    End If
                Next
            End If
            If A3 IsNot Nothing Then
                For i = 0 To A3.Count - 1
                    n = Math.Min(MyN, A3(i).IsActive.GetUpperBound(0))
                    If A3(i).IsActive(n) = True Then
                        tmpD = Math.Min(tmpD, A3(i).X_START.Z)
                    End If
                Next
            End If
            Return tmpD
        End Function
        ''' <summary>
        ''' Gives the level for a stage. A non-negative MyCurrentLevel selects that entry of the
        ''' distinct levels in D3_Levels directly. A negative MyCurrentLevel uses the cached
        ''' LowestStageLevels when MyN is within the cache, and otherwise falls back to a fresh scan
        ''' of the project's wales and anchors.
        ''' </summary>
        Public Shared Function Return_3D_LowestLevel(ByRef MyN As Integer, ByRef WL3 As List(Of MOD_Wales3D.WaleSegment), ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep) As Double
            If MyCurrentLevel < 0 Then
                If P3.LowestStageLevels.Count > 0 Then
                    If MyN <= P3.LowestStageLevels.Count - 1 Then
                        Return P3.LowestStageLevels(MyN)
                    Else
                        Return Return_3D_LowestLevel(MyN, P3.WaleSegments, P3.Anchors3D)
                    End If
                Else
                    Return Return_3D_LowestLevel(MyN, P3.WaleSegments, P3.Anchors3D)
                End If
            Else
                Return P3.D3_Levels(MyCurrentLevel)
            End If
        End Function
        ''' <summary>
        ''' Same scan and sentinel as Return_3D_LowestLevel, but only over wales whose
        ''' WP_Index equals iPER. Anchors are not considered.
        ''' </summary>
        Public Shared Function Return_3D_LowestLevel_iPER(ByRef MyN As Integer, ByRef WL3 As List(Of MOD_Wales3D.WaleSegment), ByRef iPER As Integer) As Double
            Dim i As Integer
            Dim n As Integer
            Dim tmpD As Double = 100000001
            If WL3 IsNot Nothing Then
                For i = 0 To WL3.Count - 1
                    n = Math.Min(MyN, WL3(i).IsActive.GetUpperBound(0))
                    If WL3(i).IsActive(n) = True Then
                        ' The filter on wall perimeter is applied only after the activity check,
                        ' so an inactive wale is excluded whatever its WP_Index is.
                        If WL3(i).WP_Index = iPER Then
                            tmpD = Math.Min(tmpD, WL3(i).Z)
                        End If
                    End If
                Next
            End If
            Return tmpD
        End Function
        ''' <summary>
        ''' The cache is cleared first, so each call below misses it. At stage i the list holds i
        ''' entries, so MyN &lt;= Count - 1 is false and every level is scanned fresh. The loop is
        ''' inclusive, so the list ends with MaxNumberOfStages() + 1 entries.
        ''' </summary>
        Public Sub RegenLowestStageLevels()
            LowestStageLevels.Clear()
            For i As Integer = 0 To MaxNumberOfStages()
                LowestStageLevels.Add(Return_3D_LowestLevel(i, WaleSegments, -1, Me))
            Next
        End Sub
        ''' <summary>
        ''' Handles deleting support SPindex from design section DXindex. Returns True when there is
        ''' nothing to do or when the attached 3D wales have been deleted. Returns False, with
        ''' nothing changed, when the user declines.
        ''' </summary>
        Public Shared Function HandleDeleting2DSupportFor3DwaleSegments(ByRef P3 As Project3D_Deep, ByRef DXindex As Integer, ByRef SPindex As Integer) As Boolean
            Dim lDS As New List(Of Integer)
            ' The affected sections are DXindex itself plus every design section linked to the
            ' same parent. Support numbering is treated as shared across them.
            Dim iPar As Integer = MOD_DesignSection.GetMyDSparent(P3.DesignSections, DXindex)
            Dim i As Integer = -1
            lDS.Add(DXindex)
            For Each DS As MOD_DesignSection.DesignSection In P3.DesignSections
                i = i + 1
                If DS.LinkToDesignSection = True And DS.LinkIndex = iPar Then
                    lDS.Add(i)
                End If
            Next

            Dim li As New List(Of Integer)
            For Each iDS As Integer In lDS
                Dim a As List(Of Integer) = ListOfWaleSegmentsAffectedBySupportIndexAndDesignSection(P3, iDS, SPindex)
                If a IsNot Nothing Then li.AddRange(a)
            Next

            ' The wales collected in li sit exactly on the deleted support. They are the ones
            ' deleted below, after confirmation.
            If li.Count = 0 Then
                Return True
            ElseIf MsgBox(li.Count & " 3D wale segments are associated with this support. Would you like us to delete these 3D wale segments?", MsgBoxStyle.YesNo, MyProgName & ": Connected 3D Items") = MsgBoxResult.No Then
                Return False
            End If

            ' Wales on supports above the deleted one are collected without duplicates, so each is
            ' renumbered once. Their support index drops by one so that it still names the same
            ' support after the removal shifts the higher supports down. For example, deleting
            ' support 2 moves a wale on support 4 to 3.
            Dim liA As New List(Of Integer)
            For Each iDS As Integer In lDS
                Dim a As List(Of Integer) = ListOfWaleSegmentsAffectedBySupportIndexAndDesignSectionAboveSelected(P3, iDS, SPindex)
                If a IsNot Nothing Then
                    For Each x As Integer In a
                        If Not liA.Contains(x) Then liA.Add(x)
                    Next
                End If
            Next
            Dim j, jmax As Integer
            jmax = P3.WallPerimeters.Count - 1
            Dim q As MOD_WallPerimeters.WallPerimeter
            Dim w, E As Integer
            If liA.Count > 0 Then
                For Each m As Integer In liA
                    With P3.WaleSegments(m)
                        ' For pattern-based wales, only the patterns that belong to one of the
                        ' affected sections are renumbered. Patterns for other sections keep their
                        ' support index.
                        If .UseLoadingPatters = True Then

                            For Each LP_ As MOD_Wales3D.WaleLoadingPattern In .LoadingPatterns
                                If lDS.Contains(LP_.DSindex) Then
                                    If LP_.SPindex > SPindex Then LP_.SPindex -= 1
                                End If
                            Next

                        End If

                        j = .WP_Index
                        ' For a plain wale, the design section is resolved as in the listing
                        ' functions: the segment's custom section when UseCustomDS is set, and
                        ' otherwise the wall perimeter's section. A WP_Index out of range leaves
                        ' SP_Index untouched.
                        If j >= 0 And j <= jmax Then
                            q = P3.WallPerimeters(j)
                            w = .WS_Index
                            If q.SEGS(w).UseCustomDS Then
                                E = q.SEGS(w).DSindex
                            Else
                                E = q.DS_Index
                            End If
                            If lDS.Contains(E) Then
                                If .SP_Index > SPindex Then .SP_Index -= 1
                            End If
                        End If


                    End With

                Next
            End If
            ' The indexes are turned into tags before any deletion, and each tag is resolved again
            ' just before its ItemDelete. In this way every delete hits the intended wale even if
            ' earlier deletions shift positions. A tag that no longer resolves is skipped.
            li.Sort()
            li.Reverse()

            Dim di As New List(Of String)
            For Each a As Integer In li
                di.Add(P3.WaleSegments(a).Tag)
            Next
            For Each bb As String In di
                i = MOD_Wales3D.WaleSegment.ReturnIndexFromTag(P3.WaleSegments, bb)
                If i >= 0 Then
                    P3.ItemDelete(ModelItem.WaleSegment, i)
                End If
            Next
            Return True
        End Function
        Public Shared Function ListOfWaleSegmentsAffectedBySupportIndexAndDesignSection(ByRef P3 As Project3D_Deep, ByRef DXindex As Integer, ByRef SPindex As Integer) As List(Of Integer)
            'Returns the indexes of the wale segments that are attached to a deleted 2D support as these wale segments also need to be deleted

            If P3.WaleSegments.Count = 0 Then Return Nothing
            Dim tmpList As New List(Of Integer)
            Dim jmax As Integer = P3.WallPerimeters.Count - 1
            Dim index As Integer = -1
            Dim j As Integer
            Dim q As MOD_WallPerimeters.WallPerimeter
            Dim E As Integer
            For Each WR As MOD_Wales3D.WaleSegment In P3.WaleSegments
                index = index + 1
                j = WR.WP_Index
                If WR.UseLoadingPatters = False Then
                    ' A WS_Index outside the wall perimeter's segments throws inside the Try, and
                    ' that wale is simply left out of the result.
                    Try
                        If j >= 0 And j <= jmax Then
                            q = P3.WallPerimeters(j)
                            E = WR.WS_Index
                            Dim kDS As Integer
                            If q.SEGS(E).UseCustomDS = True Then
                                kDS = q.SEGS(E).DSindex
                            Else
                                kDS = q.DS_Index
                            End If
                            If kDS = DXindex AndAlso SPindex = WR.SP_Index Then
                                tmpList.Add(index)
                            End If
                        End If

                    Catch ex As Exception

                    End Try
                Else
                    ' A pattern-based wale matches when any of its patterns targets the section at
                    ' support SPindex. Exit For keeps it to a single entry.
                    For Each ld As MOD_Wales3D.WaleLoadingPattern In WR.LoadingPatterns
                        If ld.DSindex = DXindex And ld.SPindex = SPindex Then
                            tmpList.Add(index)
                            Exit For
                        End If
                    Next
                End If
            Next

            Return tmpList
        End Function
        ''' <summary>
        ''' Same matching as ListOfWaleSegmentsAffectedBySupportIndexAndDesignSection, but with a
        ''' strictly greater support index. It yields the wales whose support numbering must shift
        ''' when support SPindex is removed. Returns Nothing when there are no wales.
        ''' </summary>
        Public Shared Function ListOfWaleSegmentsAffectedBySupportIndexAndDesignSectionAboveSelected(ByRef P3 As Project3D_Deep, ByRef DXindex As Integer, ByRef SPindex As Integer) As List(Of Integer)
            If P3.WaleSegments.Count = 0 Then Return Nothing
            Dim tmpList As New List(Of Integer)
            Dim jmax As Integer = P3.WallPerimeters.Count - 1
            Dim index As Integer = -1
            Dim j As Integer
            Dim q As MOD_WallPerimeters.WallPerimeter
            Dim E As Integer
            For Each WR As MOD_Wales3D.WaleSegment In P3.WaleSegments
                index = index + 1
                j = WR.WP_Index
                If WR.UseLoadingPatters = False Then
                    Try
                        If j >= 0 And j <= jmax Then
                            q = P3.WallPerimeters(j)
                            E = WR.WS_Index
                            Dim kDS As Integer
                            If q.SEGS(E).UseCustomDS = True Then
                                kDS = q.SEGS(E).DSindex
                            Else
                                kDS = q.DS_Index
                            End If
                            If kDS = DXindex AndAlso WR.SP_Index > SPindex Then
                                tmpList.Add(index)
                            End If
                        End If

                    Catch ex As Exception

                    End Try
                Else
                    ' A wale is listed once if any of its patterns is above SPindex in this
                    ' section. The caller renumbers every matching pattern of it separately.
                    For Each ld As MOD_Wales3D.WaleLoadingPattern In WR.LoadingPatterns
                        If ld.DSindex = DXindex And ld.SPindex > SPindex Then
                            tmpList.Add(index)
                            Exit For
                        End If
                    Next
                End If
            Next

            Return tmpList
        End Function
        ''' <summary>
        ''' Removes node nI from the plain or the variable node list, then repairs everything that
        ''' referred to it. Perimeters and wall perimeters drop points and segments bearing nodeTAG.
        ''' Wales refresh their neighbour indexes from their tags. Struts, anchors and steel
        ''' connections whose references no longer resolve are removed.
        ''' </summary>
        Public Sub DeletedNodeProject3D(ByRef nI As Integer, ByRef nodeTAG As String, ByVal IsNodeVAR As Boolean)

            If IsNodeVAR = True Then
                NODES_VAR.RemoveAt(nI)
            Else
                NODES.RemoveAt(nI)
            End If

            ' Each perimeter is re-indexed against both node lists after the removal, because
            ' positions after nI have shifted by one.
            For Each Per As MOD_Perimeters3D.Perimeter3D In Perimeters3D
                Per.RemoveNode(nodeTAG)
                Per.PassIndexesToPoints(NODES, NODES_VAR)
            Next

            Dim jmax As Integer = WallPerimeters.Count - 1
            For j As Integer = 0 To jmax
                WallPerimeters(j).DeleteWallSegmentsAttachedToNodeTag(nodeTAG, j, Me)
                ResetWallPerimeterSegmentStartEndNodeIndexes(WallPerimeters(j))
            Next
            Dim i As Integer
            ' Neighbouring wales are re-resolved from StartWalerTag and EndWalerTag rather than
            ' trusted by index. A tag that no longer resolves is cleared together with its index,
            ' which is set to -1.
            For i = WaleSegments.Count - 1 To 0 Step -1
                With WaleSegments(i)
                    Dim i1 As Integer = MOD_Wales3D.WaleSegment.ReturnIndexFromTag(WaleSegments, .StartWalerTag)
                    Dim i2 As Integer = MOD_Wales3D.WaleSegment.ReturnIndexFromTag(WaleSegments, .EndWalerTag)

                    If i1 < 0 Then
                        .StartWalerTag = ""
                        .StartWalerIndex = -1
                    Else
                        .StartWalerIndex = i1
                    End If

                    If i2 < 0 Then
                        .EndWalerTag = ""
                        .EndWalerIndex = -1
                    Else
                        .EndWalerIndex = i2

                    End If

                    If .StartPT IsNot Nothing Then
                        SetPerimeterPointInfoIndexFromTag(.StartPT)
                    End If
                    If .EndPT IsNot Nothing Then
                        SetPerimeterPointInfoIndexFromTag(.EndPT)
                    End If
                End With
            Next

            ' Struts are scanned from the end, so RemoveAt does not skip the next item. Continue
            ' For stops any further check on a strut that has already been removed.
            For l As Integer = Struts3D.Count - 1 To 0 Step -1
                Dim S3 As MOD_Struts3D.Strut3DD = Struts3D(l)
                Select Case S3.GENERALTYPE
                    ' A Raker2 strut is dropped if either wale it uses no longer resolves from its
                    ' tag. A Raker3 strut is checked only against its first wale. Other strut
                    ' types are not touched here.
                    Case MOD_StrutType.Raker2
                        If S3.UseWaleN1 = True Then
                            Dim W1 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WaleSegments, S3.WL1_TAG)
                            If W1 Is Nothing Then
                                Struts3D.RemoveAt(l)
                                Continue For
                            End If
                        End If

                        If S3.UseWaleN2 = True Then
                            Dim W2 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WaleSegments, S3.WL2_TAG)
                            If W2 Is Nothing Then
                                Struts3D.RemoveAt(l)
                                Continue For
                            End If
                        End If
                    Case MOD_StrutType.Raker3
                        If S3.UseWaleN1 = True Then
                            Dim W1 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WaleSegments, S3.WL1_TAG)
                            If W1 Is Nothing Then
                                Struts3D.RemoveAt(l)
                                Continue For
                            End If
                        End If

                End Select
            Next

            ' Start and end connections are checked in turn. Continue For after a removal at the
            ' start ensures the end check never reads an anchor that has already been removed.
            For n As Integer = Anchors3D.Count - 1 To 0 Step -1
                Dim A3 As MOD_Anchors3D.Anchor3D = Anchors3D(n)
                Select Case A3.ConnectedAtStartType
                    Case MOD_Anchors3D.Anchor3D.enumConnected.Diaphragm
                        Dim W1 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WaleSegments, A3.StartWalerTag)
                        If W1 Is Nothing Then
                            Anchors3D.RemoveAt(n)
                            Continue For
                        End If
                    Case MOD_Anchors3D.Anchor3D.enumConnected.[Structure]
                        ' Structure-connected anchors are removed when N1 or N2 equals the removed
                        ' position nI, and higher positions drop by one after a NODES removal.
                        If A3.N1 = nI Then
                            Anchors3D.RemoveAt(n)
                            Continue For
                        End If
                        If Not IsNodeVAR AndAlso A3.N1 > nI Then A3.N1 -= 1
                End Select
                ' The end is handled like the start. A Diaphragm end needs its end wale tag to
                ' resolve, and a Structure end compares N2 with the removed position nI.
                Select Case A3.ConnectedAtEndType
                    Case MOD_Anchors3D.Anchor3D.enumConnected.Diaphragm
                        Dim W2 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WaleSegments, A3.EndWalerTag)
                        If W2 Is Nothing Then
                            Anchors3D.RemoveAt(n)
                            Continue For
                        End If
                    Case MOD_Anchors3D.Anchor3D.enumConnected.[Structure]
                        If A3.N2 = nI Then
                            Anchors3D.RemoveAt(n)
                            Continue For
                        End If
                        If Not IsNodeVAR AndAlso A3.N2 > nI Then A3.N2 -= 1
                End Select
            Next
            ' This runs after the strut pass, so connections whose strut was just removed above
            ' are also dropped. A connection survives only while both its strut tag and its wale
            ' tag still resolve.
            For r As Integer = SteelConnections.Count - 1 To 0 Step -1
                Dim SC As MOD_SteelConnectionInstance.SteelConnectionInstance = SteelConnections(r)
                Dim St3 As MOD_Struts3D.Strut3DD = MOD_Struts3D.Strut3DD.ReturnFromTag(Struts3D, SC.STRUT_TAG)
                If St3 Is Nothing Then
                    SteelConnections.RemoveAt(r)
                Else
                    Dim W1 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WaleSegments, SC.WALER_TAG)
                    If W1 Is Nothing Then
                        SteelConnections.RemoveAt(r)
                    End If
                End If
            Next

        End Sub
    End Class
End Module
