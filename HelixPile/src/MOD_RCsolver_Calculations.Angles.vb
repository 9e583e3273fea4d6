' Holds HalfPI, a right angle in radians, about 1.5708.
Partial Module MOD_RCsolver_Calculations
    Public Const HalfPI As Double = Math.PI / 2.0#
End Module
