''' <summary>
''' Declares a plain data holder with two public Double arrays, PressI and PressJ.
''' </summary>
Module MOD_EnvelopeCalculations

    Public Class ApparentPressureEnvelope
        Public PressI() As Double
        Public PressJ() As Double
    End Class

End Module
