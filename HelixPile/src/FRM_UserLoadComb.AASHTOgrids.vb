' Fills the load-factor grids (AASHTO, BS 6349, other) of the user load combination form.
Partial Public Class FRM_UserLoadComb
    ''' <summary>
    ''' One row per load type of L (none when L is Nothing): its description, maximum and minimum factor of case s, as
    ''' MOD_SoilCodes.SetSoilCaseLoadFactors gives them. The load type is kept in the row's Tag.
    ''' </summary>
    Private Sub UpdateDGVAASHTOTYPE(ByRef L As List(Of Integer), ByRef DGV As DataGridView, ByRef s As MOD_SoilCodes.SoilCodeCase)
        DGV.Rows.Clear()
        If L Is Nothing Then Exit Sub
        For Each t As Integer In L
            Dim fMax, fMin As Double, Describe As String = ""
            MOD_SoilCodes.SetSoilCaseLoadFactors(t, s, fMax, fMin, Describe)
            DGV.Rows(DGV.Rows.Add(Describe, fMax, fMin)).Tag = t
        Next
    End Sub
End Class
