' Waler section type codes as WalerSectionType holds them: 0 steel beam, 1 hydraulic, 2 timber.
Partial Module MOD_Wales3D
    Public Const WALERSCETION_HYDRAULIC_TYPE As Integer = 1
    Public Const TypeWALE_TIMBER As Integer = 2
End Module
