' The load-group, area-load and slab-spring grids of the footing form.
Partial Friend Class FRM_Footing
    ''' <summary>One row per load group of F: its name and position x, y (the last column is the edit button).</summary>
    Private Sub UpdateLoadGroupGrid(ByRef F As MOD_Footings.Footing, ByRef DGV As DataGridView)
        DGV.Rows.Clear()
        For Each L In F.MyLoads
            DGV.Rows.Add(L.Name, L.X, L.Y)
        Next
    End Sub

    ''' <summary>One row per area load of F: its name (the last column is the edit button).</summary>
    Private Sub UpdateAreaLoadGroupGrid(ByRef F As MOD_Footings.Footing, ByRef DGV As DataGridView)
        DGV.Rows.Clear()
        For Each A In F.MyAreaLoads
            DGV.Rows.Add(A.Name)
        Next
    End Sub

    ''' <summary>One row per restraining slab spring of F: its name (the last column is the edit button).</summary>
    Private Sub UpdateSpringsGrid(ByRef F As MOD_Footings.Footing, ByRef DGV As DataGridView)
        DGV.Rows.Clear()
        For Each s In F.RestrainSlabSprings
            DGV.Rows.Add(s.name)
        Next
    End Sub
End Class
