Partial Public Class FRM_SoilCodeSummary
    ''' <summary>The section/user-code grid for the code list the form holds (Update_DGR_UserDS reads the codes from UserSoilCodes1).</summary>
    Private Sub Update_DGR_UserDSnew(ByRef D As DataGridView, ByRef DS() As DesignSection, ByRef UC As System.Collections.Generic.List(Of General_SoilCode), ByVal UpdateRowsNowB As Boolean)
        Update_DGR_UserDS(D, DS, UC.ToArray(), UpdateRowsNowB)
    End Sub
End Class
