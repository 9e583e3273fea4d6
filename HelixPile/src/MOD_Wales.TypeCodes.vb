' WaleSection.Type codes as CalnotoCad/encapSupport.vb names them: 0 steel beams, 1 concrete slab section.
Partial Module MOD_Wales
    Public Const SteelBeams As Integer = 0
    Public Const AdvancedSlab As Integer = 1
End Module
