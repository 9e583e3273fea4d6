''' <summary>steel01 (Steel01) as the bridge pier sections use it: built from Fy and Es, with the density rho.</summary>
Public Class steel01LORNETIA
    Inherits steel01
    Public rho As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal Fy As Double, ByVal Es As Double, ByVal rho As Double)
        inputsteel(Fy, Es)
        Me.rho = rho
    End Sub
End Class
