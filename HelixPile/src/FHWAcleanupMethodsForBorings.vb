''' <summary>
''' Reassignment of borings to design sections by how well each boring's computed capacity fits the
''' section's load test. The result types below are what FRM_BoringReassignment shows.
''' </summary>
Partial Public Class FHWAcleanupMethodsForBorings

    ''' <summary>
    ''' One boring tried for a section: FitnessScore is computed over measured capacity (1 = exact,
    ''' 0 or less = the calculation failed); MethodUsed names the soil source ("Description",
    ''' "SPT", "CPT-ESLAMI", "CPT-LCPC", "CPT-EC7").
    ''' </summary>
    Public Class TestedBoring
        Public BoringIndex As Integer
        Public CalculationSuccessful As Boolean
        Public FitnessScore As Double
        Public MethodUsed As String = ""
    End Class

    ''' <summary>Outcome for one design section: its boring before, the best one found and why.</summary>
    Public Class BoringAssignmentResult
        Public DesignSectionIndex As Integer
        Public OriginalBoringIndex As Integer
        Public NewBoringIndex As Integer
        Public BestFitnessScore As Double
        Public BestMethod As String = ""
        Public TestedBorings As New List(Of TestedBoring)
    End Class
End Class
