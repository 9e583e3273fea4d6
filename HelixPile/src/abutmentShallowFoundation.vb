''' <summary>
''' Plain holder of three public slab dimensions, with no behavior.
''' </summary>
Public Class abutmentShallowFoundation
    Public SlabH As Double
    Public SlabB As Double
    Public SlabL As Double
    Public Sub New()

    End Sub

End Class
