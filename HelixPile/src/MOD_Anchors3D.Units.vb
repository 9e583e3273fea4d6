Partial Module MOD_Anchors3D
    ' ProjectInformation.UnitSystem of imperial (US) projects.
    Public Const UnitsImperial As Integer = 1
End Module
