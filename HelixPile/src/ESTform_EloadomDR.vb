''' <summary>
''' Drained loading (oedometric) modulus of sands rising with relative density, from about 10 MPa (very loose) to about 80 MPa (very dense): E = 10 + 0.7 DR (MPa).
''' </summary>
Public Class ESTform_EloadomDR
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal DR As Double)
        Setup()
        Estimate(DR)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_EloadomDR"
        Init("Loading modulus of sands from relative density", "Drained loading (oedometric) modulus of sands rising with relative density, from about 10 MPa (very loose) to about 80 MPa (very dense): E = 10 + 0.7 DR (MPa).", {"Relative density DR (%)"}, "Eload (" & UnitS() & ")")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Dim R As Double = (10 + 0.7 * Math.Max(0, Math.Min(100, v(0)))) * 1000
        If UnitSystem() <> 2 Then R = R * UnitConvert(1).S / UnitConvert(UnitSystem() - 1).S
        Return R
    End Function
End Class
