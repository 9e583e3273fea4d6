''' <summary>
''' Plain load records: a point load P at X, and a distributed load with intensities w1, w2 at
''' positions x1, x2.
''' </summary>
Public Class FemPointLoad
    Public P As Single
    Public X As Single
End Class
Public Class FemDistributedLoad
    Public w1, w2 As Single
    Public x1, x2 As Single
End Class
