''' <summary>
''' Undrained shear strength of clays: Su / SVE = (0.11 + 0.0037 PI) OCR^0.8 (Skempton's normally consolidated ratio with the SHANSEP overconsolidation exponent).
''' </summary>
Public Class ESTform_Su_PI_OCR
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal SVE As Double, ByVal PI As Double, ByVal OCR As Double)
        Setup()
        Estimate(SVE, PI, OCR)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_Su_PI_OCR"
        Init("Undrained strength from PI and OCR", "Undrained shear strength of clays: Su / SVE = (0.11 + 0.0037 PI) OCR^0.8 (Skempton's normally consolidated ratio with the SHANSEP overconsolidation exponent).", {"Effective vertical stress SVE (" & UnitS() & ")", "Plasticity index PI (%)", "OCR"}, "Su (" & UnitS() & ")")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Dim Ratio As Double
        Return Soil_EST_Su_PI_OCR(v(2), v(0), v(1), Ratio)
    End Function
End Class
