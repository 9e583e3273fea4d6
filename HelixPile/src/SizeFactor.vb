' Paired size and factor lists feed ReturnValue. WriteToXML saves them as P elements with S and F
' children, ReadXML rebuilds them, and ModifyUnits rescales only the sizes. Nothing sorts the
' sizes, so interpolation relies on them already being in ascending order.
Imports System.Xml
''' <summary>
''' Piecewise-linear factor by size (depth below ground for the 3D cost of struts and slabs).
''' ReturnValue interpolates between the points and holds the end values outside them; with no
''' points the factor is 1. Sizes are lengths and convert with U.L.
''' </summary>
Class SizeFactor
    Public Use As Boolean
    Public Sizes As New List(Of Double)
    Public Factors As New List(Of Double)

    Public Function ReturnValue(ByVal Size As Double) As Double
        ' With lists of unequal length only the shorter count of pairs is used, and the extra
        ' entries are ignored.
        Dim n As Integer = Math.Min(Sizes.Count, Factors.Count)
        If n = 0 Then Return 1
        If Size <= Sizes(0) Then Return Factors(0)
        For i As Integer = 1 To n - 1
            If Size <= Sizes(i) Then
                Dim dx As Double = Sizes(i) - Sizes(i - 1)
                If dx = 0 Then Return Factors(i)
                ' For example, sizes {0, 10} with factors {1, 2} and Size 4 give 1 + 1·4/10 = 1.4.
                Return Factors(i - 1) + (Factors(i) - Factors(i - 1)) * (Size - Sizes(i - 1)) / dx
            End If
        Next
        Return Factors(n - 1)
    End Function

    Public Sub WriteToXML(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(ID)
        w.WriteAttributeString("ID", GENNAME)
        w.WriteElementString("Use", Use.ToString)
        For i As Integer = 0 To Math.Min(Sizes.Count, Factors.Count) - 1
            w.WriteStartElement("P")
            w.WriteElementString("S", Sizes(i).ToString(Globalization.CultureInfo.InvariantCulture))
            w.WriteElementString("F", Factors(i).ToString(Globalization.CultureInfo.InvariantCulture))
            w.WriteEndElement()
        Next
        w.WriteEndElement()
    End Sub

    Public Sub ReadXML(ByRef wn As XmlNodeList)
        ' Clearing first makes a reload replace the points rather than append to them. Use keeps
        ' its old value when no Use element is present.
        Sizes.Clear() : Factors.Clear()
        Dim inv = Globalization.CultureInfo.InvariantCulture
        For Each x As XmlNode In wn
            Select Case x.LocalName
                Case "Use" : Use = CBool(x.InnerText)
                Case "P"
                    ' Values are parsed with the invariant culture, matching WriteToXML, so a file
                    ' reads the same in any locale.
                    Sizes.Add(Double.Parse(x("S").InnerText, inv))
                    Factors.Add(Double.Parse(x("F").InnerText, inv))
            End Select
        Next
    End Sub

    Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
        For i As Integer = 0 To Sizes.Count - 1
            ' Factors have no units and are left unchanged. Rounding to U.rL decimals is applied
            ' after scaling.
            Sizes(i) *= U.L
            If DoRound Then Sizes(i) = Math.Round(Sizes(i), U.rL)
        Next
    End Sub
End Class
