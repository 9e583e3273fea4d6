Partial Module MOD_ConcreteElements
    ' Shape codes of ConcreteSection.Type under the names the element code uses.
    Public Const SEC_RECTANGULAR As Integer = ConcreteSection.Section_Type_Rectangular
    Public Const SEC_CIRCULAR_SOLID As Integer = ConcreteSection.Section_Type_Circular
End Module
