''' <summary>
''' Tracks, per item, whether it is active on each numbered stage, storing only the stages where the
''' state changes. ItemActiveStateManager keeps a list S of ItemStageActiveState points meant to be
''' sorted by StageNumber. A stage takes the state of the last point at or below it, and stages
''' below the first point take DefaultValue. The Set, Activate and Deactivate methods add, edit or
''' remove points so that one stage, a range starting or ending at a stage, or every stage takes a
''' value. InsertStage and DeleteStage renumber the points when stages are added or removed, and
''' both classes round-trip through XML.
''' </summary>
Module MOD_StageItemActive
    Class ItemActiveStateManager
        ''' <summary>
        ''' Returned by IsActive for any stage below the first point, and for every stage when S is
        ''' empty.
        ''' </summary>
        Public DefaultValue As Boolean = True
        ''' <summary>
        ''' Change points. The positional inserts in the Set methods and the lookup in
        ''' FindItemIndexFromStageNumber assume ascending StageNumber order.
        ''' </summary>
        Public S As New List(Of ItemStageActiveState)

        Public Function IsActive(ByRef MyN As Integer) As Boolean
            ' Example: with S = [{0,True},{3,False}], stage 2 resolves to index 0 (True), stage 5
            ' to index 1 (False), and stage -1 to -1, which gives DefaultValue.
            Dim tInx As Integer = ItemStageActiveState.FindItemIndexFromStageNumber(MyN, S)
            If tInx < 0 Then
                IsActive = DefaultValue
            Else
                IsActive = S(tInx).ActiveState
            End If
        End Function

        Public Function Clone() As ItemActiveStateManager
            ' Each point is copied with its own Clone, so edits to the copy leave this manager's
            ' points alone.
            Dim o As ItemActiveStateManager = New ItemActiveStateManager
            o.DefaultValue = Me.DefaultValue
            For Each k In S
                o.S.Add(k.Clone)
            Next
            Return o
        End Function

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String,
                              Optional ByRef GENNAME As String = "ItemActiveStageManager")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' The Boolean is written through implicit conversion to text, and ReadXML converts it
            ' back by the same means.
            w.WriteElementString("DefaultValue", Me.DefaultValue)
            Dim tIndx As Integer = -1
            For Each k In S
                tIndx += 1
                ' Each point gets its list position as its ID. ReadXML ignores that ID and
                ' restores the points in document order.
                k.WriteToXML(w, tIndx, "ItemStageActiveState")
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the child nodes of the element written by WriteToXML. S is cleared first, but
        ''' DefaultValue keeps its current value if no DefaultValue element is present.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            S.Clear()
            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "DefaultValue"
                        Me.DefaultValue = n.InnerText
                    Case "ItemStageActiveState"
                        Dim tState As New ItemStageActiveState
                        tState.ReadXML(n.ChildNodes)
                        S.Add(tState)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Direction codes accepted by SetActiveGeneral; any other value makes it do nothing.
        ''' </summary>
        Public Const DIR_FROM_STAGE0_TO_THISSTAGE As Integer = -1
        Public Const DIR_THIS_STAGE As Integer = 0
        Public Const DIR_FROM_THIS_STAGE As Integer = 1
        Public Const DIR_ALL_STAGES As Integer = 2

        Public Sub SetActiveGeneral(ByRef MyN As Integer, ByRef DIR As Integer, ByRef tempB As Boolean)
            Select Case DIR
                Case -1 '-1 means from stage 0 (0) to this one (MyN)
                    Me.SetActiveValToStage(MyN, tempB)
                Case 0 '0 means only this stage
                    Me.SetActiveOnStage(MyN, tempB)
                Case 1 '1 means from this stage (MyN) to the max
                    Me.SetActiveValFromStage(MyN, tempB)
                Case 2 '2 means on all stages
                    Me.SetActiveAll(tempB)
            End Select
        End Sub
        Public Sub SetActiveAll(ByRef tempB As Boolean)
            ' Leaves one point at stage 0, so every stage from 0 up takes tempB, while negative
            ' stages still fall back to DefaultValue.
            S.Clear()
            S.Add(New ItemStageActiveState With {.StageNumber = 0, .ActiveState = (tempB)})
        End Sub

        ''' <summary>
        ''' A point set here governs every stage from MyN up to the next point, not MyN alone.
        ''' Example: with S = [{0,True},{5,False}], MyN = 2 and val = False give
        ''' [{0,True},{2,False},{5,False}], so stages 2 to 4 become False.
        ''' </summary>
        Public Sub SetActiveOnStage(ByRef MyN As Integer, ByRef val As Boolean)
            ' Nothing changes when the resolved state already equals val.
            If Me.IsActive(MyN) = val Then
            Else
                If S.Count = 0 Then
                    Dim tState As New ItemStageActiveState With {.StageNumber = MyN, .ActiveState = val}
                    S.Add(tState)
                Else
                    Dim tInx As Integer = ItemStageActiveState.FindItemExactStageNumber(MyN, S)
                    If tInx >= 0 Then
                        S(tInx).ActiveState = val
                    Else
                        Dim tVal As List(Of Integer) = ItemStageActiveState.ReturnListOfStages(S)
                        Dim tNewState As New ItemStageActiveState With {.StageNumber = MyN, .ActiveState = val}
                        ' tVal is sorted, so its first and last values bound the list. Since no
                        ' exact point exists, MyN here lies strictly below the first point.
                        If MyN <= tVal(0) Then
                            S.Insert(0, tNewState)
                            Exit Sub
                        End If
                        Dim ncount As Integer = tVal.Count - 1
                        If MyN > tVal(ncount) Then
                            S.Add(tNewState)
                            Exit Sub
                        End If
                        For i As Integer = 0 To ncount - 1
                            ' Inserting at i + 1 places the point between its neighbours, and this
                            ' matches positions in S only while S is sorted.
                            If MyN > tVal(i) And MyN < tVal(i + 1) Then
                                S.Insert((i + 1), tNewState)
                                Exit Sub
                            Else
                            End If
                        Next
                    End If
                End If
            End If
        End Sub

        Public Sub ActivateFromStage(ByRef MyN As Integer)
            SetActiveValFromStage(MyN, True)
        End Sub
        Public Sub DeactivateFromStage(ByRef MyN As Integer)
            SetActiveValFromStage(MyN, False)
        End Sub
        Public Sub ActivateToStage(ByRef MyN As Integer, Optional ByRef nStageMax As Integer = -1)
            SetActiveValToStage(MyN, True, nStageMax)
        End Sub
        Public Sub DeactivateToStage(ByRef MyN As Integer, Optional ByRef nStageMax As Integer = -1)
            SetActiveValToStage(MyN, False, nStageMax)
        End Sub

        ''' <summary>
        ''' Makes val take effect from MyN. An existing point at MyN drops every point after it. A
        ''' new point is inserted in sorted position, and only the case where MyN is at or below the
        ''' first point clears the others.
        ''' </summary>
        Public Sub SetActiveValFromStage(ByRef MyN As Integer, ByRef val As Boolean)
            Dim tExactInx As Integer = ItemStageActiveState.FindItemExactStageNumber(MyN, S)
            Dim nMaxInx As Integer = S.Count - 1
            ' With exactly one entry before MyN, the new point is appended after it.
            If nMaxInx = 0 AndAlso S(0).StageNumber < MyN Then
                Dim tState As New ItemStageActiveState With {.ActiveState = val, .StageNumber = MyN}
                S.Add(tState)
                Exit Sub
            End If
            If tExactInx >= 0 Then
                If tExactInx < nMaxInx Then
                    ' Removing the later points first leaves the point at MyN as the last one, so
                    ' val then covers every higher stage.
                    Me.RemoveToItemFromMaxTo(tExactInx + 1)
                    S(tExactInx).ActiveState = val
                Else
                    S(tExactInx).ActiveState = val
                End If
            Else
                Dim tVAL As List(Of Integer) = ItemStageActiveState.ReturnListOfStages(S)
                ' With no points, stages 0 to MyN - 1 get explicit False points and MyN gets val.
                ' For example, MyN = 2 with val = True gives [{0,False},{1,False},{2,True}].
                If tVAL.Count = 0 Then
                    S = New List(Of ItemStageActiveState)
                    If MyN > 0 Then
                        For i As Integer = 0 To MyN - 1
                            Dim tState As New ItemStageActiveState With {.ActiveState = False, .StageNumber = i}
                            S.Add(tState)
                        Next
                    End If
                    For i As Integer = MyN To MyN
                        Dim tState As New ItemStageActiveState With {.ActiveState = val, .StageNumber = MyN}
                        S.Add(tState)
                    Next

                Else
                    If MyN <= tVAL(0) Then
                        ' When MyN is at or below the first point, all points are replaced by one,
                        ' so stages below MyN return to DefaultValue.
                        S.Clear()
                        Dim tState As New ItemStageActiveState With {.ActiveState = val, .StageNumber = MyN}
                        S.Add(tState)
                    Else
                        Dim tMxI As Integer = tVAL.Count - 1
                        If MyN > tVAL(tMxI) Then
                            Dim tState As New ItemStageActiveState With {.ActiveState = val, .StageNumber = MyN}
                            S.Add(tState)
                        Else
                            ' A point inserted between neighbours leaves the later points in
                            ' place, so they still change the state after it.
                            For i As Integer = 0 To tMxI - 1
                                If MyN > tVAL(i) And MyN < tVAL(i + 1) Then
                                    Dim tState As New ItemStageActiveState With {.ActiveState = val, .StageNumber = MyN}
                                    S.Insert(i + 1, tState)
                                    Exit For
                                Else
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Makes stages 0 to MyN take val, and Not val after MyN where a point is added at MyN + 1.
        ''' A non-negative nStageMax stops that point from being added beyond nStageMax.
        ''' </summary>
        Public Sub SetActiveValToStage(ByRef MyN As Integer, ByRef val As Boolean,
                                       Optional ByRef nStageMax As Integer = -1)
            Dim tExactInx As Integer = ItemStageActiveState.FindItemExactStageNumber(MyN, S)
            ' With a single point, the old point is dropped when it lies at or below MyN + 1;
            ' otherwise it is kept after the new points.
            If S.Count - 1 = 0 Then
                Dim tState As New ItemStageActiveState With {.ActiveState = val, .StageNumber = 0}
                If S(0).StageNumber <= MyN + 1 Then
                    S.Clear()
                End If
                S.Insert(0, tState)
                If nStageMax < 0 Then
                    Dim tstate2 As New ItemStageActiveState With {.ActiveState = Not val, .StageNumber = MyN + 1}
                    S.Insert(1, tstate2)
                Else
                    If MyN + 1 <= nStageMax Then
                        Dim tstate2 As New ItemStageActiveState With {.ActiveState = Not val, .StageNumber = MyN + 1}
                        S.Insert(1, tstate2)
                    Else

                    End If
                End If
                Exit Sub
            End If
            If tExactInx >= 0 Then
                ' The points from index 0 to the exact match all take val, and a stage-0 point is
                ' prepended if the first point starts higher.
                If tExactInx > 0 Then
                    Dim tState As New ItemStageActiveState With {.ActiveState = val, .StageNumber = 0}
                    For i As Integer = 0 To tExactInx
                        S(i).ActiveState = val
                    Next
                    If (nStageMax < 0 OrElse MyN + 1 <= nStageMax) AndAlso ItemStageActiveState.FindItemExactStageNumber(MyN + 1, S) < 0 Then
                        Dim tstate2 As New ItemStageActiveState With {.ActiveState = Not val, .StageNumber = MyN + 1}
                        S.Insert(tExactInx + 1, tstate2)
                    End If
                    If S(0).StageNumber > 0 Then
                        S.Insert(0, tState)
                    End If
                Else
                    ' With the exact match at index 0 and more points after it, only that point's
                    ' state changes and no point is added at MyN + 1.
                    S(0).ActiveState = val
                End If
            Else
                ' Example: S = [{0,False},{2,True},{6,False}], MyN = 4, val = True. {0,True} is
                ' prepended, the old points at 0 and 2 lie below 4 and are removed, and {5,False}
                ' goes in at index 1, giving [{0,True},{5,False},{6,False}].
                Dim tState As New ItemStageActiveState With {.ActiveState = val, .StageNumber = 0}
                S.Insert(0, tState)
                Dim lastActiveInx As Integer = -1
                For i As Integer = 1 To S.Count - 1

                    If S(i).StageNumber < MyN Then
                        S(i).ActiveState = val
                        lastActiveInx = i
                    End If
                Next
                If lastActiveInx > 0 Then
                    ' Removes indices lastActiveInx down to 1. Descending order keeps the
                    ' remaining indices valid, and with S sorted these are exactly the points
                    ' below MyN.
                    For i As Integer = lastActiveInx To 1 Step -1
                        S.RemoveAt(i)
                    Next
                Else

                End If
                If ItemStageActiveState.FindItemExactStageNumber(MyN + 1, S) >= 0 Then
                    ' A point already at MyN + 1 ends val there, so no switch-back point is added.
                ElseIf nStageMax < 0 Then
                    Dim tstate2 As New ItemStageActiveState With {.ActiveState = Not val, .StageNumber = MyN + 1}
                    S.Insert(1, tstate2)
                Else
                    If MyN + 1 <= nStageMax Then
                        Dim tstate2 As New ItemStageActiveState With {.ActiveState = Not val, .StageNumber = MyN + 1}
                        S.Insert(1, tstate2)
                    Else

                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Removes every point from ItemIndx to the end, working from the end so that each RemoveAt
        ''' index stays valid.
        ''' </summary>
        Public Sub RemoveToItemFromMaxTo(ByRef ItemIndx As Integer)
            Dim tNMax As Integer = S.Count - 1
            For i As Integer = tNMax To ItemIndx Step -1
                S.RemoveAt(i)
            Next
        End Sub
        ''' <summary>
        ''' Removes points 0 to ItemIndx inclusive, in descending order for the same reason.
        ''' </summary>
        Public Sub RemoveToItemFromZero(ByRef ItemIndx As Integer)

            For i As Integer = ItemIndx To 0 Step -1
                S.RemoveAt(i)
            Next
        End Sub
        ''' <summary>
        ''' t is the sorted stage list and u is a copy of it. A count change after
        ''' ListRemoveDuplicates(u) is taken to mean stage numbers repeat, and each stage is then
        ''' passed to RemoveDuplicateStageNumber.
        ''' </summary>
        Public Sub RemoveDuplicate()
            If S.Count > 1 Then
                Dim t As List(Of Integer) = ItemStageActiveState.ReturnListOfStages(S)
                Dim u As New List(Of Integer)
                u.AddRange(t)
                ListRemoveDuplicates(u)
                If u.Count <> t.Count Then
                    For Each k In t
                        ' Stages that repeat in t are passed again, which is harmless because the
                        ' second call finds a single point.
                        RemoveDuplicateStageNumber(k)
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Keeps the first point in list order for MyN and removes the rest, from the highest index
        ''' down so that earlier indices stay valid.
        ''' </summary>
        Public Sub RemoveDuplicateStageNumber(ByRef MyN As Integer)
            If S.Count > 1 Then
                Dim tInx As New List(Of Integer)
                For i As Integer = 0 To S.Count - 1
                    If S(i).StageNumber = MyN Then
                        tInx.Add(i)
                    End If
                Next
                If tInx.Count > 1 Then
                    For i As Integer = tInx.Count - 1 To 1 Step -1
                        S.RemoveAt(tInx(i))
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Removes the points on stage MyN and shifts higher ones down by one. Example:
        ''' [{0,True},{3,False},{5,True}] with MyN = 3 becomes [{0,True},{4,True}].
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            For i As Integer = S.Count - 1 To 0 Step -1
                If S(i).StageNumber = MyN Then
                    S.RemoveAt(i)
                ElseIf S(i).StageNumber > MyN Then
                    S(i).StageNumber -= 1
                End If
            Next
        End Sub
        ''' <summary>
        ''' Opens a new stage after MyN by shifting higher points up by one, so stage MyN + 1
        ''' inherits the state of stage MyN.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer)
            ' Any exception raised inside is caught and discarded, leaving S in whatever state it
            ' had reached.
            Try
                ' The entry that governs stage MyN is found by stage number, not by list index.
                Dim tInx As Integer = ItemStageActiveState.FindItemIndexFromStageNumber(MyN, S)
                For Each k In S
                    If k.StageNumber > MyN Then
                        k.StageNumber += 1
                    End If
                Next
                If tInx >= 0 Then
                    ' The clone keeps the governing point's stage number, so S then holds two
                    ' points for that stage until RemoveDuplicate collapses them. Example:
                    ' [{0,True},{3,False}] with MyN = 4 becomes [{0,True},{3,False},{3,False}].
                    Dim tCopState As ItemStageActiveState = S(tInx).Clone
                    S.Insert(tInx, tCopState)
                End If
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Returns the first stage in 0 to nST that resolves as active, or -1 if none does or nST
        ''' is negative.
        ''' </summary>
        Public Function GetFirstActiveStage(ByRef nST As Integer) As Integer
            For i As Integer = 0 To nST
                If Me.IsActive(i) Then
                    Return i
                End If
            Next
            Return -1
        End Function
    End Class
    Class ItemStageActiveState
        Public StageNumber As Integer
        Public ActiveState As Boolean
        ''' <summary>
        ''' Carried through Clone and XML but not read by the manager's methods.
        ''' </summary>
        Public ValueParameter1 As Double

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Returns the point governing stage MyN. That is an exact match if one exists, else the
        ''' last point when MyN is at or above its stage, else the last point in list order whose
        ''' stage is at or below MyN. It returns -1 when the list is Nothing or empty, or when MyN
        ''' lies below every point.
        ''' </summary>
        Public Shared Function FindItemIndexFromStageNumber(ByRef MyN As Integer, ByRef L As List(Of ItemStageActiveState)) As Integer
            If L Is Nothing Then
                Return -1
            Else
                If L.Count = 0 Then
                    Return -1
                End If
            End If
            Dim maxI As Integer = L.Count - 1
            For i As Integer = 0 To maxI
                If L(i).StageNumber = MyN Then
                    Return i
                Else
                End If
            Next
            ' The last-point shortcut relies on the list being sorted in ascending order.
            Dim tLastStage As Integer = L(maxI).StageNumber
            If MyN >= tLastStage Then
                Return maxI
            Else
                Dim tFnd As Integer = -1
                For i As Integer = 0 To maxI
                    If L(i).StageNumber <= MyN Then
                        tFnd = i
                    Else
                    End If
                Next
                Return tFnd
            End If
        End Function
        ''' <summary>
        ''' Returns the index of the item with the exact specified stage number 
        ''' </summary>
        ''' <param name="MyN">The index of the exact stage to find</param>
        ''' <returns>The index of the group with that exact stage number specified, otherwise -1 </returns>
        Public Shared Function FindItemExactStageNumber(ByRef MyN As Integer, ByRef L As List(Of ItemStageActiveState)) As Integer
            If L Is Nothing Then
                Return -1
            Else
                If L.Count = 0 Then
                    Return -1
                End If
            End If
            Dim maxI As Integer = L.Count - 1
            ' The first match in list order wins, so with duplicate stages the earliest point is
            ' returned.
            For i As Integer = 0 To maxI
                If L(i).StageNumber = MyN Then
                    Return i
                Else
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Returns the stage numbers sorted ascending. Callers use its positions as indices into S,
        ''' and these line up only while S itself is sorted.
        ''' </summary>
        Public Shared Function ReturnListOfStages(ByRef L As List(Of ItemStageActiveState)) As List(Of Integer)
            Dim r As New List(Of Integer)
            For i As Integer = 0 To L.Count - 1
                r.Add(L(i).StageNumber)
            Next
            r.Sort()
            Return r
        End Function

        Public Function Clone() As ItemStageActiveState
            ' Copies all three fields, ValueParameter1 included.
            Return New ItemStageActiveState With {.StageNumber = Me.StageNumber, .ActiveState = Me.ActiveState, .ValueParameter1 = Me.ValueParameter1}
        End Function


        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String,
                              Optional ByRef GENNAME As String = "ItemStageActiveState")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' Values are written through implicit conversion to text, and ReadXML converts them
            ' back by the same means.
            w.WriteElementString("StageNumber", Me.StageNumber)
            w.WriteElementString("ActiveState", Me.ActiveState)
            w.WriteElementString("ValueParameter1", Me.ValueParameter1)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Elements with other names are ignored, and fields with no element keep their current
        ''' values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "StageNumber"
                        Me.StageNumber = n.InnerText
                    Case "ActiveState"
                        Me.ActiveState = n.InnerText
                    Case "ValueParameter1"
                        Me.ValueParameter1 = n.InnerText
                End Select
            Next
        End Sub
    End Class
End Module
