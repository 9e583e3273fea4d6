''' <summary>
''' concPopovic (Concrete04) as the bridge pier sections use it: built from fc, ec, ecu and E in
''' one call, with the density rho used for the section mass.
''' </summary>
Public Class concPopovicLORNETIA
    Inherits concPopovic
    Public rho As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal fc As Double, ByVal ec As Double, ByVal ecu As Double, ByVal E As Double, ByVal rho As Double)
        inputconcrete(fc, ec, E)
        Me.ecu = CSng(ecu)
        Me.rho = rho
    End Sub
End Class
