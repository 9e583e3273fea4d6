''' <summary>
''' Peak friction angle of sands, Schmertmann (1978): fine uniform sand 28 + 0.14 DR, medium well graded 31.5 + 0.115 DR, coarse well graded 34.5 + 0.10 DR (degrees, DR in %).
''' </summary>
Public Class ESTform_FrPeakSchmertmann
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal DR As Double, ByVal Gradation As Double)
        Setup()
        Estimate(DR, Gradation)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_FrPeakSchmertmann"
        Init("Peak friction angle from relative density", "Peak friction angle of sands, Schmertmann (1978): fine uniform sand 28 + 0.14 DR, medium well graded 31.5 + 0.115 DR, coarse well graded 34.5 + 0.10 DR (degrees, DR in %).", {"Relative density DR (%)", "Gradation (1 fine, 2 medium, 3 coarse)"}, "Peak friction angle (deg)")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Dim DR As Double = Math.Max(0, Math.Min(100, v(0)))
        Select Case CInt(v(1))
            Case Is <= 1 : Return 28 + 0.14 * DR
            Case 2 : Return 31.5 + 0.115 * DR
            Case Else : Return 34.5 + 0.1 * DR
        End Select
    End Function
End Class
