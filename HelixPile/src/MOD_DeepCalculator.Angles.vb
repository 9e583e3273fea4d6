Partial Module MOD_DeepCalculator
    ' Degrees to radians.
    Public Const toRAD As Double = Math.PI / 180.0#
End Module
