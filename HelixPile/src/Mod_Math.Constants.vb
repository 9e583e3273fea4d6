' Numeric constants the calculation modules use by name.
Partial Module Mod_Math
    Public Const consPI As Double = Math.PI
    Public Const pigreco As Double = Math.PI
    Public Const ZERO As Double = 0
    ''' <summary>Degrees per radian (multiply radians by it).</summary>
    Public Const toDEG As Double = 180 / Math.PI
    ''' <summary>Metres in one foot.</summary>
    Public Const ft_m As Double = 0.3048
End Module
