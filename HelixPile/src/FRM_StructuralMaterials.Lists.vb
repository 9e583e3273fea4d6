' Material lists and the rebar and steel panels of the structural materials form.
Imports System.Windows.Forms
Partial Public Class FRM_StructuralMaterials
    ''' <summary>Fills the list with the materials' names, keeping the selection when it still fits.</summary>
    Private Sub Update_LST_Mat(ByRef L As ListBox, ByRef M() As MOD_Materials.StructuralMaterial)
        Dim sel As Integer = L.SelectedIndex
        L.Items.Clear()
        If M IsNot Nothing Then
            For Each x As MOD_Materials.StructuralMaterial In M : L.Items.Add(x.Name) : Next
        End If
        If sel >= 0 AndAlso sel < L.Items.Count Then L.SelectedIndex = sel
    End Sub

    Private Sub Update_LST_GFRP_Mat(ByRef L As ListBox, ByRef M As System.Collections.Generic.List(Of GFRP_Material))
        Dim sel As Integer = L.SelectedIndex
        L.Items.Clear()
        If M IsNot Nothing Then
            For Each x As GFRP_Material In M : L.Items.Add(x.Name) : Next
        End If
        If sel >= 0 AndAlso sel < L.Items.Count Then L.SelectedIndex = sel
    End Sub

    ''' <summary>Shows a rebar steel: name, yield strength Ft(0), modulus E and ultimate strain eru.</summary>
    Private Sub Update_REB_Panel(ByRef M As MOD_Materials.StructuralMaterial)
        TXT_R_Name.Text = M.Name
        If M.Ft IsNot Nothing AndAlso M.Ft.Length > 0 Then TXT_R_Fy.Text = M.Ft(0).ToString
        TXT_R_E.Text = M.E.ToString
        TXT_R_eRU.Text = M.eru.ToString
    End Sub

    ''' <summary>Shows a steel: name, Fy Ft(0), Fu Fut(0), modulus E, unit weight g, Poisson v, and its thickness ranges.</summary>
    Private Sub Update_STL_Panel(ByRef M As MOD_Materials.StructuralMaterial)
        TXT_S_Name.Text = M.Name
        If M.Ft IsNot Nothing AndAlso M.Ft.Length > 0 Then TXT_S_fy.Text = M.Ft(0).ToString : TXT_S_Fu.Text = M.Fut(0).ToString
        TXT_S_E.Text = M.E.ToString
        TXT_S_g.Text = M.g.ToString
        TXT_ST_PoissonV.Text = M.v.ToString
        Update_DGR_SteelM(M)
    End Sub
End Class
