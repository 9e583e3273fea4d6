''' <summary>
''' Young's modulus of sands from the cone resistance: E = 5.5 qc (qc in MPa, E in project stress units).
''' </summary>
Public Class ESTform_EsoilfromQc
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal qc As Double)
        Setup()
        Estimate(qc)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_EsoilfromQc"
        Init("Soil modulus from CPT qc", "Young's modulus of sands from the cone resistance: E = 5.5 qc (qc in MPa, E in project stress units).", {"qc (MPa)"}, "E (" & UnitS() & ")")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Return Soil_EST_E_qC(v(0), 0, UnitSystem())
    End Function
End Class
