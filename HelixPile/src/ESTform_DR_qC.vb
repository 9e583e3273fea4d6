''' <summary>
''' Relative density of sands from the cone resistance, Jamiolkowski et al. (1988): DR = 68 [log10(qc / sqrt(pa SVE)) - 1], clamped to 0-100%.
''' </summary>
Public Class ESTform_DR_qC
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal qc As Double, ByVal SVE As Double)
        Setup()
        Estimate(qc, SVE)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_DR_qC"
        Init("Relative density from CPT qc", "Relative density of sands from the cone resistance, Jamiolkowski et al. (1988): DR = 68 [log10(qc / sqrt(pa SVE)) - 1], clamped to 0-100%.", {"qc (" & UnitS() & ")", "Effective vertical stress SVE (" & UnitS() & ")"}, "DR (%)")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Return Soil_EST_DR_Sand_Qc_Jamiolkowski1988(v(0), v(1), UnitSystem())
    End Function
End Class
