''' <summary>
''' Kinds of axial loading a structural pile factor applies to (PileSTR_FactorCase.LoadingType).
''' Callers pass Compression or Tension for the load being checked, or CombinedMN for axial load
''' with bending; a factor row marked ALL applies to any of them.
''' </summary>
Public Module MOD_Loading
    Public Const LoadType_Compression As Integer = 0
    Public Const LoadType_Tension As Integer = 1
    Public Const LoadType_CombinedMN As Integer = 2
    Public Const LoadType_ALL As Integer = -1
End Module
