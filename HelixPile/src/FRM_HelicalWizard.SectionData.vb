' Shows a chosen helical section in the wizard's section controls (the reverse of what
' SetWizardDesignSection reads from them).
Partial Public Class FRM_HelicalWizard
    ''' <summary>
    ''' External casing O.D. and thickness come from the section's external pipe when it has one; the
    ''' grout diameter is raised to the shaft Dp when smaller, as SetWizardDesignSection enforces.
    ''' </summary>
    Private Sub UpdateHelicalSectionData(ByRef H As MOD_Helical.Helical_Anchor)
        If H Is Nothing Then Exit Sub
        If H.HasExternalPipe Then
            TXT_EXT_Dp.Text = CStr(H.ExternalPipe.Dp)
            TXT_EXT_Tp.Text = CStr(H.ExternalPipe.Tp)
        End If
        Dim G As Double = If(IsNumeric(TXT_Dgrout.Text), CDbl(TXT_Dgrout.Text), 0)
        If G < H.Dp Then TXT_Dgrout.Text = CStr(H.Dp)
    End Sub
End Class
