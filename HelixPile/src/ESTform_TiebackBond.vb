''' <summary>
''' Ultimate bond of grouted anchors from the pressuremeter limit pressure PL, Bustamante and Doix (1985) charts (chart number as in the program's bond estimators).
''' </summary>
Public Class ESTform_TiebackBond
    Inherits ESTform_Base

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Setup()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>Shows the estimator for the given inputs; the caller reads Result and Value.</summary>
    Public Sub New(ByVal PL As Double, ByVal Chart As Double)
        Setup()
        Estimate(PL, Chart)
    End Sub

    Private Sub Setup()
        Me.Name = "ESTform_TiebackBond"
        Init("Grout-ground bond from pressuremeter limit pressure", "Ultimate bond of grouted anchors from the pressuremeter limit pressure PL, Bustamante and Doix (1985) charts (chart number as in the program's bond estimators).", {"Limit pressure PL (" & UnitS() & ")", "Chart number"}, "Ultimate bond (" & UnitS() & ")")
    End Sub

    Protected Overrides Function Calc(ByVal v() As Double) As Double
        Return Soil_EST_BondPL_Bustamante(v(0), UnitSystem(), CInt(v(1)))
    End Function
End Class
