''' <summary>
''' Defines NODE, a 3D point carrying a name, a string tag, an index and a surface flag, together
''' with shared helpers that create tags, look nodes up by tag or index, convert units, clone, take
''' bounds, match positions and move a node to a new elevation. Tags come from one shared counter,
''' and the tag lookups scan a list in order and return the first hit. Position matching hands the
''' plan comparison to MOD_Math.NodesMatchPlan and adds an elevation check on top. Several helpers
''' change the lists passed to them in place.
''' </summary>
Module MOD_NodeClass

    Public Class NODE
        Public Name As String
        Public TAG As String
        Public Index As Integer
        Public X, Y, Z As Double
        Public IsSurface As Boolean
        ''' <summary>
        ''' Shared by every NODE and never reset here, so tags stay unique for the whole run;
        ''' starting at -1 makes the first tag "N_0".
        ''' </summary>
        Public Shared CounterNextTag As Integer = -1
        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath

        ''' <summary>
        ''' A tag is drawn only when SetTag is True, so plain construction and Clone do not advance
        ''' the shared counter.
        ''' </summary>
        Public Sub New(Optional SetTag As Boolean = False)
            If SetTag Then TAG = SetNextTag()
        End Sub

        ''' <summary>
        ''' Scales all three coordinates by the same factor, e.g. X=10 with convL=0.3048 gives
        ''' 3.048; the optional rounding keeps 3 decimals using Math.Round's default to-even
        ''' midpoint rule.
        ''' </summary>
        Public Sub ModifyUnits(ByRef convL As Double, Optional DoRound As Boolean = False)
            X *= convL
            Y *= convL
            Z *= convL
            If DoRound = True Then
                X = Math.Round(X, 3)
                Y = Math.Round(Y, 3)
                Z = Math.Round(Z, 3)
            End If
        End Sub

        ''' <summary>
        ''' Copies the coordinates and attributes but leaves DetectPath unset; with OptCopyTag False
        ''' the copy has no tag until the caller assigns one.
        ''' </summary>
        Public Function Clone(Optional OptCopyTag As Boolean = True) As NODE
            Dim NEW_NODE As New NODE(False)
            With NEW_NODE
                .Name = Name
                .Index = Index
                .X = X
                .Y = Y
                .Z = Z
                .IsSurface = IsSurface
                If OptCopyTag = True Then .TAG = TAG
            End With
            Return NEW_NODE
        End Function

        Public Shared Function SetNextTag() As String
            CounterNextTag += 1
            Return "N_" & CounterNextTag
        End Function

        ''' <summary>
        ''' Returns the position of the first node whose tag equals TAG_TO_MATCH, or -1 for a null
        ''' list, an empty list or no match.
        ''' </summary>
        Public Shared Function ReturnNodeIndexFromTag(ByRef NN As List(Of NODE), ByRef TAG_TO_MATCH As String) As Integer
            If NN Is Nothing Then Return -1
            If NN.Count = 0 Then Return -1
            For i = 0 To NN.Count - 1
                If NN(i).TAG = TAG_TO_MATCH Then Return i
            Next
            Return -1
        End Function

        Public Shared Function ReturnNodeTagFromIndex(ByRef NN As List(Of NODE), ByRef i As Integer) As String
            If NN Is Nothing Then Return ""
            If NN.Count = 0 Then Return ""
            If i < 0 Then Return ""
            If i > NN.Count - 1 Then Return ""
            Return NN(i).TAG
        End Function




        Public Shared Function ReturnFromTag(ByRef NN As List(Of NODE), ByRef TAG_TO_MATCH As String) As NODE
            If NN Is Nothing Then Return Nothing
            If NN.Count = 0 Then Return Nothing
            For i = 0 To NN.Count - 1
                If NN(i).TAG = TAG_TO_MATCH Then Return NN(i)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' With OptResetVals False, the values the caller passes in seed the extremes, so bounds
        ''' can accumulate over several lists; an empty list leaves all six outputs untouched.
        ''' </summary>
        Public Shared Sub FindMaxMinXY(ByRef L As List(Of NODE), ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef zMIN As Double, ByRef Zmax As Double, Optional OptResetVals As Boolean = True)
            If L.Count = 0 Then Return
            If OptResetVals = True Then
                xmin = L(0).X
                xmax = xmin
                ymin = L(0).Y
                ymax = ymin
                zMIN = L(0).Z
                Zmax = zMIN
            End If

            For i = 0 To L.Count - 1
                xmin = Math.Min(L(i).X, xmin)
                xmax = Math.Max(xmax, L(i).X)
                ymin = Math.Min(L(i).Y, ymin)
                ymax = Math.Max(L(i).Y, ymax)
                zMIN = Math.Min(L(i).Z, zMIN)
                Zmax = Math.Max(L(i).Z, Zmax)
            Next
        End Sub


        Public Shared Function CloneList(ByRef L As List(Of NODE)) As List(Of NODE)
            Dim Y As New List(Of NODE)
            For Each n In L
                Y.Add(n.Clone(True))
            Next
            Return Y
        End Function

        ''' <summary>
        ''' Compares exact coordinates with no tolerance, unlike the plan-matching helpers below.
        ''' </summary>
        Public Function NodesAreDifferent(ByRef n As NODE) As Boolean
            If Me.X <> n.X Then Return True
            If Me.Y <> n.Y Then Return True
            If Me.Z <> n.Z Then Return True
            Return False
        End Function

        Public Function ReturnMathchingNodeFromList(ByRef L As List(Of NODE)) As List(Of Integer)
            Dim OUT As New List(Of Integer)
            For i = 0 To L.Count - 1
                If MOD_Math.NodesMatchPlan(Me, L(i), True) Then OUT.Add(i)
            Next
            Return OUT
        End Function

        ''' <summary>
        ''' Moves this node along the line n1-n2 to elevation Znew. For n1=(0,0,0), n2=(10,4,5) and
        ''' Znew=2.5 the ratio is 0.5, giving X=5 and Y=2; a Znew outside n1.Z..n2.Z extends the
        ''' line beyond the segment.
        ''' </summary>
        Public Sub OffsetNodeAlongPathForElevation(ByRef n1 As NODE, ByRef n2 As NODE, ByRef Znew As Double)

            ' With a level segment there is no ratio to take, so only Z is set to n1.Z; X and Y
            ' are kept and Znew is not used.
            If n1.Z = n2.Z Then
                Me.Z = n1.Z
                Exit Sub
            End If

            If n1.X = n2.X Then
                Me.X = n1.X
            Else
                Me.X = n1.X + (Znew - n1.Z) / (n2.Z - n1.Z) * (n2.X - n1.X)
            End If

            If n1.Y = n2.Y Then
                Me.Y = n1.Y
            Else
                Me.Y = n1.Y + (Znew - n1.Z) / (n2.Z - n1.Z) * (n2.Y - n1.Y)
            End If

            Me.Z = Znew
        End Sub

        Public Function ToNode3D() As MOD_RC_Slab.Node3D
            Return New MOD_RC_Slab.Node3D With {.X = X, .Y = Y, .Z = Z}
        End Function

        Public Function FindMatchingPlanNodeIndex(ByRef L As List(Of NODE)) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1

            For i = 0 To L.Count - 1
                If MOD_Math.NodesMatchPlan(Me, L(i), True) Then Return i
            Next

            Return -1
        End Function
        ''' <summary>
        ''' Returns Nothing rather than an empty list for a null or empty L; MyIndex skips the
        ''' node's own slot when it lies in L.
        ''' </summary>
        Public Function FindMatchingPlanNodeIndexList(ByRef L As List(Of NODE), ByRef MyIndex As Integer, ExamineElevations As Boolean,
                                                      Optional ByRef MustBedifferentPlan As Boolean = False) As List(Of Integer)

            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing

            Dim x As New List(Of Integer)

            If MustBedifferentPlan Then
                If ExamineElevations Then
                    Dim nDec As Integer = 3
                    For i = 0 To L.Count - 1
                        ' Keeps nodes that match through NodesMatchPlan with True but not with
                        ' False, and that share Z to 3 decimals; And evaluates both calls every
                        ' time.
                        If MOD_Math.NodesMatchPlan(Me, L(i), True) = True And MOD_Math.NodesMatchPlan(L(i), Me, False) = False _
                            AndAlso MyIndex <> i AndAlso Math.Round(Me.Z, nDec) = Math.Round(L(i).Z, nDec) Then x.Add(i)
                    Next
                Else
                    For i = 0 To L.Count - 1
                        If MOD_Math.NodesMatchPlan(Me, L(i), True) = True And MOD_Math.NodesMatchPlan(L(i), Me, False) = False _
                            AndAlso MyIndex <> i Then x.Add(i)
                    Next
                End If
            Else

                If ExamineElevations Then
                    Dim nDec As Integer = 3
                    For i = 0 To L.Count - 1
                        If MOD_Math.NodesMatchPlan(Me, L(i), True) = True AndAlso MyIndex <> i AndAlso Math.Round(Me.Z, nDec) = Math.Round(L(i).Z, nDec) Then x.Add(i)
                    Next
                Else
                    For i = 0 To L.Count - 1
                        If MOD_Math.NodesMatchPlan(Me, L(i), True) AndAlso MyIndex <> i Then x.Add(i)
                    Next
                End If

            End If
            Return x
        End Function

        ''' <summary>
        ''' With DoRound the elevation must match exactly; without it, Z is compared at 5 decimals.
        ''' Returns the first hit or -1.
        ''' </summary>
        Public Function FindMatchingNodeIndex(ByRef L As List(Of NODE), DoRound As Boolean) As Integer
            If L Is Nothing Then Return -1

            For i = 0 To L.Count - 1
                If MOD_Math.NodesMatchPlan(Me, L(i), DoRound) Then
                    If DoRound Then
                        If L(i).Z <> Z Then Continue For
                        Return i
                    Else
                        If Math.Round(L(i).Z, 5) = Math.Round(Z, 5) Then Return i
                    End If
                End If
            Next
            Return -1
        End Function

        Public Shared Sub DeleteNodesByTags(ByRef L As List(Of NODE), ByRef TagsToDelete As List(Of String))
            If TagsToDelete Is Nothing Then Exit Sub
            If TagsToDelete.Count = 0 Then Exit Sub
            If L Is Nothing Then Exit Sub
            If L.Count = 0 Then Exit Sub
            ' Runs backwards so that removing a found tag from TagsToDelete does not shift entries
            ' still to be visited; when it finishes, TagsToDelete holds only the tags that were
            ' not found.
            For i = TagsToDelete.Count - 1 To 0 Step -1
                Dim indexN As Integer = ReturnNodeIndexFromTag(L, TagsToDelete(i))
                If indexN >= 0 Then
                    ' Only the first node with a given tag is removed for each entry in
                    ' TagsToDelete.
                    L.RemoveAt(indexN)
                    TagsToDelete.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Every node in L gets the same elevation; X and Y are left as they are.
        ''' </summary>
        Public Shared Sub SetElevations(ByRef L As List(Of NODE), ByRef val As Double)
            For Each n In L
                n.Z = val
            Next
        End Sub

    End Class

End Module
