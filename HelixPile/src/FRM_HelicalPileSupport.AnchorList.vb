Partial Public Class FRM_HelicalPileSupport
    ''' <summary>Fills CBX_Index with the names of the project's helical sections (the index a helical
    ''' pile uses), keeping the selection when it still exists.</summary>
    Private Sub UpdateHelicalAnchorList()
        Dim sel As Integer = CBX_Index.SelectedIndex
        CBX_Index.Items.Clear()
        Dim H() As MOD_Helical.Helical_Anchor = HelicalAnchors()
        If H Is Nothing Then Return
        For i As Integer = 0 To H.GetUpperBound(0)
            CBX_Index.Items.Add(If(H(i) Is Nothing OrElse H(i).Name = "", "Helical " & (i + 1), H(i).Name))
        Next
        If sel >= 0 AndAlso sel < CBX_Index.Items.Count Then CBX_Index.SelectedIndex = sel
    End Sub
End Class
