' Reset of the project's concrete design code table.
Partial Module MOD_Concrete
    ''' <summary>Refills ConcreteCodes with the built-in concrete design codes (Set_ConcreteDesign_Codes).</summary>
    Public Sub SetDefaultConcreteCodes()
        Set_ConcreteDesign_Codes(ConcreteCodes)
    End Sub
End Module
