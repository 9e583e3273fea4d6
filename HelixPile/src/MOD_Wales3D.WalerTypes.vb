Partial Module MOD_Wales3D
    ' WaleSegment.WalerSectionType: 0 steel beam, 1 hydraulic, 2 timber, 3 drawn in CAD.
    Public Const TypeWale_BEAM As Integer = 0
    Public Const TypeWALE_HYDRAULIC As Integer = 1
    Public Const WALERSCETION_CAD_TYPE As Integer = 3
End Module
