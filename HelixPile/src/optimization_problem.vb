Class optimization_problem
    Private DsIndex As Integer ' the index of the design section to be optimized
    Private optimizeLength As Boolean ' flag to consider or not the length as a design variable
    Private optimizeSection As Boolean 'flag to consider or not the section as a design variable
    Private useLowerUpperBoundaries As Boolean
    Private optimizeNumberofPiles As Boolean

    Sub New(DsIndex As Integer)
        Me.DsIndex = DsIndex

    End Sub

    Sub RunOptimizationAnalysis()

    End Sub

    Sub runDs()
        Dim strt As Date
        Dim fin As Date

        ' An upper bound of 999 gives 1000 slots, indices 0 to 999.
        Dim DSoptions(999) As MOD_DesignSection.DesignSection
        For i = 0 To 999
            DSoptions(i) = New MOD_DesignSection.DesignSection
        Next

        strt = Now
        ' Names run from 1 to 1000 while slots run from 0 to 999, so slot i - 1 is named
        ' "population id i".
        For i = 1 To 1000
            DSoptions(i - 1).Name = "population id " & i
            Call MOD_DesignSection.Copy_DesignSection(MOD_3D_Project.DesignSections(0), DSoptions(i - 1), True, True, True, True, True, True, True, True, True, True)

        Next
        fin = Now
        Dim elapsedSeconds = fin.Subtract(strt).TotalSeconds
    End Sub
End Class
