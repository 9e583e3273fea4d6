''' <summary>
''' Groups the material values E, G and rho, set together by the three-argument constructor.
''' </summary>
Public Class Elastic
    Public E As Double
    Public G As Double
    Public rho As Double

    Public Sub New()

    End Sub
    Public Sub New(E, G, rho)
        Me.E = E
        Me.G = G
        Me.rho = rho
    End Sub
End Class
