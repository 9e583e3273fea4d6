''' <summary>
''' Undrained shear strength of clays from the cone resistance, Su = (qc - SVT) / Nk, with the cone factor rising with plasticity: Nk = 11 + PI / 10, kept within 11 to 20.
''' </summary>
Public Class ESTform_SuNkPI
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal qc As Double, ByVal SVT As Double, ByVal PI As Double)
        Setup()
        Estimate(qc, SVT, PI)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_SuNkPI"
        Init("Undrained strength from CPT qc", "Undrained shear strength of clays from the cone resistance, Su = (qc - SVT) / Nk, with the cone factor rising with plasticity: Nk = 11 + PI / 10, kept within 11 to 20.", {"qc (" & UnitS() & ")", "Total vertical stress SVT (" & UnitS() & ")", "Plasticity index PI (%)"}, "Su (" & UnitS() & ")")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Dim Nk As Double = Math.Max(11, Math.Min(20, 11 + v(2) / 10))
        Return Math.Max(0, Soil_EST_Su_qCNK(v(1), Nk, v(0)))
    End Function
End Class
