' The concrete panel of the structural materials form.
Partial Public Class FRM_StructuralMaterials
    ''' <summary>Shows a concrete: name, strength Fc', modulus E, tension strength FcTP (% of Fc'), unit weight g and Poisson v.</summary>
    Private Sub Update_Conc_Panel(ByRef M As MOD_Materials.StructuralMaterial)
        TXT_C_Name.Text = M.Name
        TXT_Fc.Text = M.Fc.ToString
        TXT_C_E.Text = M.E.ToString
        TXT_C_Ft.Text = M.FcTP.ToString
        TXT_C_g.Text = M.g.ToString
        TXT_CONC_Poisson.Text = M.v.ToString
    End Sub
End Class
