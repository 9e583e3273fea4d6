Partial Module MOD_SteelBeamCalculator
    ' Unit system code of the metric (cm, kN) projects, and kip-in to kip-ft.
    Private Const SI As Integer = 0
    Public Const kip_in_2_kip_ft As Double = 1.0# / 12.0#
End Module
