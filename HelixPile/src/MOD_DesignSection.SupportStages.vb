' Stage switches of a support and the stage-name check, as the command centre calls them.
Partial Module MOD_DesignSection
    ''' <summary>Sets IsActive to State over stages StartStage..EndStage (inclusive); ResetAll first clears every stage. Arrays shorter than Nst+1 are extended.</summary>
    Public Sub ActivateSupportForStages(ByRef S As MOD_Supports.Support, ByVal State As Boolean, ByVal ResetAll As Boolean, ByVal StartStage As Integer, ByVal EndStage As Integer, ByVal Nst As Integer)
        If S.IsActive Is Nothing OrElse S.IsActive.GetUpperBound(0) < Nst Then ReDim Preserve S.IsActive(Nst)
        If ResetAll Then Array.Clear(S.IsActive, 0, S.IsActive.Length)
        For i As Integer = StartStage To Math.Min(EndStage, S.IsActive.GetUpperBound(0))
            S.IsActive(i) = State
        Next
    End Sub

    ''' <summary>Sets the wall-end and far-end fixity of S over stages StartStage..EndStage (inclusive).</summary>
    Public Sub SetSupportEndFix(ByRef S As MOD_Supports.Support, ByVal FixedAtWall As Boolean, ByVal FixedAtEnd As Boolean, ByVal StartStage As Integer, ByVal EndStage As Integer, ByVal Nst As Integer)
        If S.IsFixedatWall Is Nothing OrElse S.IsFixedatWall.GetUpperBound(0) < Nst Then ReDim Preserve S.IsFixedatWall(Nst)
        If S.IsFixedatEnd Is Nothing OrElse S.IsFixedatEnd.GetUpperBound(0) < Nst Then ReDim Preserve S.IsFixedatEnd(Nst)
        For i As Integer = StartStage To Math.Min(EndStage, Nst)
            S.IsFixedatWall(i) = FixedAtWall
            S.IsFixedatEnd(i) = FixedAtEnd
        Next
    End Sub

    Partial Public Class DesignSection
        ''' <summary>After stages were added: a stage without a name gets "Stage n"; a name already used by an earlier stage gets " (n)" appended.</summary>
        Public Sub ExamineStageNames()
            Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim L As List(Of MOD_StageClass.Stage) = Stages()
            For i As Integer = 0 To L.Count - 1
                If L(i) Is Nothing Then Continue For
                If String.IsNullOrWhiteSpace(L(i).Name) Then L(i).Name = "Stage " & i
                If used.Contains(L(i).Name) Then L(i).Name &= " (" & i & ")"
                used.Add(L(i).Name)
            Next
        End Sub
    End Class
End Module
