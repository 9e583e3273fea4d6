' Holds the global choice of how DX is extrapolated in settlement analysis, turns that choice into
' a distribution angle, and saves and loads both settings as XML.
Imports System.Xml

Module MOD_SettlementAnalysisOptions

    Public Class GlobalSettlementAnalysisOption
        Public MethodExtrapolateDX As Integer ' 0 -> at footing elevation, 1 -> default angle, 2 -> based on user angle
        Public Const MethodExtrapolateDX_AtFootingElevation As Integer = 0 ' at footing elevation
        Public Const MethodExtrapolateDX_AtDefaultAngle As Integer = 1 ' default angle
        Public Const MethodExtrapolateDX_AtUserAngle As Integer = 2 ' based on user angle
        Public UserDistributionAngle As Double = 60 ' user def distribution angle

        ''' <summary>
        ''' Maps the method to an angle: 0 gives 0, 1 gives a fixed 60, and 2 gives
        ''' UserDistributionAngle. Any other value falls through to 0. The case numbers match the
        ''' MethodExtrapolateDX_ constants.
        ''' </summary>
        Public Function ReturnDistributionAngleForDX() As Double
            Dim ReturnDefaultValue As Double = 0
            Select Case MethodExtrapolateDX
                Case 0 : Return 0 ' (at footing elevation)
                Case 1 : Return 60 ' at default angle
                Case 2 : Return UserDistributionAngle
            End Select
            Return ReturnDefaultValue
        End Function
        ''' <summary>
        ''' Writes both settings inside an element named GENNAME that carries the ID attribute.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "GlobalSettlementAnalysisOptions")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("MethodExtrapolateDX", MethodExtrapolateDX)
            w.WriteElementString("UserDistributionAngle", UserDistributionAngle)

            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Elements are matched by name, and missing ones keep their current values, so a new
        ''' instance keeps UserDistributionAngle at 60 when it is absent.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As XmlNodeList)
            For Each n As XmlNode In wl
                Select Case n.LocalName

                    Case "MethodExtrapolateDX" : Me.MethodExtrapolateDX = CInt(n.InnerText)
                    Case "UserDistributionAngle" : Me.UserDistributionAngle = CDbl(n.InnerText)

                End Select
            Next
        End Sub

    End Class
End Module
