''' <summary>
''' Undrained modulus of clays Eu = K Su, with K from Duncan and Buchignani (1976) by overconsolidation ratio and plasticity index (PI below 30: 600/400/150; 30-50: 300/200/75; above 50: 125/75/50 for OCR below 3 / 3-5 / above 5).
''' </summary>
Public Class ESTform_EU_OCR_PI
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal Su As Double, ByVal OCR As Double, ByVal PI As Double)
        Setup()
        Estimate(Su, OCR, PI)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_EU_OCR_PI"
        Init("Undrained modulus from OCR and PI", "Undrained modulus of clays Eu = K Su, with K from Duncan and Buchignani (1976) by overconsolidation ratio and plasticity index (PI < 30: 600/400/150; 30-50: 300/200/75; > 50: 125/75/50 for OCR < 3 / 3-5 / > 5).", {"Undrained strength Su (" & UnitS() & ")", "OCR", "Plasticity index PI (%)"}, "Eu (" & UnitS() & ")")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Dim K(,) As Double = {{600, 400, 150}, {300, 200, 75}, {125, 75, 50}}
        Dim iP As Integer = If(v(2) < 30, 0, If(v(2) <= 50, 1, 2))
        Dim iO As Integer = If(v(1) < 3, 0, If(v(1) <= 5, 1, 2))
        Return K(iP, iO) * v(0)
    End Function
End Class
