Partial Module MOD_SlopeStabl
    ''' <summary>
    ''' Rebuilds the node chain and result arrays of every soil nail for all stages (as
    ''' SoilrEINF_SetElementsAll does for soil reinforcements). A failure leaves later nails as they were.
    ''' </summary>
    Public Sub SoilNails_SetElementsAll(ByRef DS As MOD_DesignSection.DesignSection)
        If DS.SoilNails Is Nothing Then Exit Sub
        Dim nST As Integer = DS.GetNumberOfStages
        Try
            For Each N As SoilNail In DS.SoilNails
                N.SetNailElements(nST, N.nDIV, N.DL)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Clears the per-stage results of every soil nail facing.</summary>
    Public Sub SoilNailsFacing_ResetResults(ByRef DS As MOD_DesignSection.DesignSection)
        If DS.SoilNailFacings Is Nothing Then Exit Sub
        For Each F As SoilNailFacing In DS.SoilNailFacings
            F.ResetResults(DS)
        Next
    End Sub

    ''' <summary>
    ''' Structural capacities (flexure and punching shear, FHWA GEC 7 facing checks) of every soil
    ''' nail facing for all stages, with the design section's concrete code and the project's materials.
    ''' </summary>
    Public Sub SoilNailFacings_CalculateCapacities(ByRef DS As MOD_DesignSection.DesignSection, ByRef DSindex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If DS.SoilNailFacings Is Nothing Then Exit Sub
        For i As Integer = 0 To DS.SoilNailFacings.Count - 1
            DS.SoilNailFacings(i).CalculateCapacitiesAllStages(i, DSindex, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), P3.Concrete, P3.RebarSteel, DS.ProjectInfo, P3)
        Next
    End Sub
End Module
