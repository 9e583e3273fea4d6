Partial Public Class FRM_Main
    ''' <summary>
    ''' Icon of each row of LST_Sections from its design section (SectionImages): 0 not calculated,
    ''' 3 failed (a stress ratio above 1), 2 an unresolved vital warning, 4 an unresolved other
    ''' warning, 1 passed.
    ''' </summary>
    Private Sub updateSectionListImages()
        Try
            Dim DS() As DesignSection = Project3D.DesignSections
            For i As Integer = 0 To Math.Min(LST_Sections.Items.Count, DS.Length) - 1
                Dim img As Integer = 1
                If Not DS(i).IsCalculated Then
                    img = 0
                ElseIf DS(i).STRmax > 1 Then
                    img = 3
                ElseIf DS(i).MyWarnings.Exists(Function(w) Not w.IsResolved AndAlso w.Vital) Then
                    img = 2
                ElseIf DS(i).MyWarnings.Exists(Function(w) Not w.IsResolved) Then
                    img = 4
                End If
                LST_Sections.Items(i).ImageIndex = img
            Next
        Catch ex As Exception
        End Try
    End Sub
End Class
