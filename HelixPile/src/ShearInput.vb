''' <summary>Shear demand handed to a slab or facing shear check.</summary>
Public Class ShearInput
End Class
