''' <summary>
''' SPT blow count corrected to 60% hammer energy and normalized to one atmosphere, Liao and Whitman (1986): (N1)60 = N (ER / 60) (pa / SVE)^0.58.
''' </summary>
Public Class ESTform_N60
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal Nspt As Double, ByVal SVE As Double, ByVal Efficiency As Double)
        Setup()
        Estimate(Nspt, SVE, Efficiency)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_N60"
        Init("Normalized SPT blow count", "SPT blow count corrected to 60% hammer energy and normalized to one atmosphere, Liao and Whitman (1986): (N1)60 = N (ER / 60) (pa / SVE)^0.58.", {"Field blow count N", "Effective vertical stress SVE (" & UnitS() & ")", "Hammer energy ratio ER (%)"}, "(N1)60")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Return Soil_EST_N60_LiaoWhitman(v(0), v(1), v(2), UnitSystem(), 0)
    End Function
End Class
