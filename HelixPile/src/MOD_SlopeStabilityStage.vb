Module MOD_SlopeStabilityStage
    ''' <summary>
    ''' Slope search settings that override the section-wide DS.SlopeSR(0) for one stage. A design
    ''' section keeps at most one entry per stage number in DS.SlopeStageAssumptions.
    ''' </summary>
    Public Class SlopeStabilityStageAssumptions
        Public StageNumber As Integer
        Public SlopeSR As MOD_SlopeStabl.SlopeSearch

        ''' <summary>Index in L of the entry for stage MyN, or -1 when there is none.</summary>
        Public Shared Function GetObjectIndexFromStageNumber(ByRef L As List(Of SlopeStabilityStageAssumptions), ByVal MyN As Integer) As Integer
            If L Is Nothing Then Return -1
            For i As Integer = 0 To L.Count - 1
                If L(i).StageNumber = MyN Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Adds an entry for stage MyN holding a copy of S, unless the stage has one.</summary>
        Public Shared Sub AddOnlyIfDoesNotExistForStage(ByRef L As List(Of SlopeStabilityStageAssumptions), ByVal MyN As Integer, ByVal S As MOD_SlopeStabl.SlopeSearch)
            If L Is Nothing Then L = New List(Of SlopeStabilityStageAssumptions)
            If GetObjectIndexFromStageNumber(L, MyN) >= 0 Then Exit Sub
            Dim A As New SlopeStabilityStageAssumptions With {.StageNumber = MyN}
            MOD_SlopeStabl.CopySlopeSearch(S, A.SlopeSR, True)
            L.Add(A)
        End Sub

        ''' <summary>Copies every entry; the code case is carried over only with OptCopyCodeCase.</summary>
        Public Shared Function CloneList(ByRef L As List(Of SlopeStabilityStageAssumptions), ByVal OptCopyCodeCase As Boolean) As List(Of SlopeStabilityStageAssumptions)
            Dim R As New List(Of SlopeStabilityStageAssumptions)
            If L Is Nothing Then Return R
            For Each A In L
                Dim B As New SlopeStabilityStageAssumptions With {.StageNumber = A.StageNumber}
                MOD_SlopeStabl.CopySlopeSearch(A.SlopeSR, B.SlopeSR, OptCopyCodeCase)
                R.Add(B)
            Next
            Return R
        End Function

        ''' <summary>Removes the entry of deleted stage MyN and renumbers the later stages.</summary>
        Public Shared Sub DeleteStage(ByVal MyN As Integer, ByRef L As List(Of SlopeStabilityStageAssumptions))
            If L Is Nothing Then Exit Sub
            L.RemoveAll(Function(a) a.StageNumber = MyN)
            For Each A In L
                If A.StageNumber > MyN Then A.StageNumber -= 1
            Next
        End Sub

        ''' <summary>A stage inserted at MyN shifts the entries of stage MyN and later by one.</summary>
        Public Shared Sub InsertStage(ByVal MyN As Integer, ByRef L As List(Of SlopeStabilityStageAssumptions))
            If L Is Nothing Then Exit Sub
            For Each A In L
                If A.StageNumber >= MyN Then A.StageNumber += 1
            Next
        End Sub
    End Class
End Module
