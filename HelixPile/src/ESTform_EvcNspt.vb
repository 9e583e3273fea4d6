''' <summary>
''' Virgin compression (loading) modulus of sands from the SPT blow count: Evc = 2.5 N (MPa), in project stress units.
''' </summary>
Public Class ESTform_EvcNspt
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal Nspt As Double)
        Setup()
        Estimate(Nspt)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_EvcNspt"
        Init("Virgin compression modulus from SPT", "Virgin compression (loading) modulus of sands from the SPT blow count: Evc = 2.5 N (MPa), in project stress units.", {"SPT blow count N"}, "Evc (" & UnitS() & ")")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Return Soil_EST_E_25NSPT(v(0), UnitSystem())
    End Function
End Class
