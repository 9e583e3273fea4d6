' Saves and loads the time-history multipliers and soil lists as XML, and estimates at-rest earth
' pressure coefficients and an IGM friction angle. Each writer emits an element named by GENNAME
' whose Number child holds the last index, not the count, followed by one child per item. The
' readers clear their target first and rebuild it from the children in document order. The
' stress-based estimates scale the 2.12 base value by DetermineUnitConvertorStress whenever
' UnitSystem is above 1.
Partial Module MODsoils

    Public Sub WriteTimeHistoriesToXML(ByRef x As System.Xml.XmlWriter, ByRef GENNAME As String)
        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("ID", GENNAME)
        Dim j As Integer
        Dim NN As Integer = DynamicExcitation.TimeHistoryMultipliers.Count - 1
        ' For an empty list Count - 1 is -1, so -1 is written and the loop runs zero times.
        x.WriteElementString("Number", NN)
        For j = 0 To NN
            DynamicExcitation.TimeHistoryMultipliers(j).WriteToXML(x, j)
        Next
        x.WriteEndElement()
    End Sub

    Public Sub ReadTimeHistoriesFromXML(ByRef xL As System.Xml.XmlNode)
        ' Number is not read here; the list length comes from how many TimeHistory children there
        ' are.
        DynamicExcitation.TimeHistoryMultipliers.Clear()
        For Each XL2 As System.Xml.XmlNode In xL.ChildNodes
            Select Case XL2.LocalName
                Case "TimeHistory"
                    'have to read new stuff:
                    DynamicExcitation.TimeHistoryMultipliers.Add(New timeHistoryMultiplier)
                    DynamicExcitation.TimeHistoryMultipliers.Last.ReadFromXML(XL2)
            End Select
        Next
    End Sub

    Public Sub WriteSoilsToXML(ByRef x As System.Xml.XmlWriter, ByRef s() As Soil, ByRef GENNAME As String)
        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("ID", GENNAME)
        Dim j As Integer
        Dim NN As Integer = s.GetUpperBound(0)
        x.WriteElementString("Number", NN)
        For j = 0 To NN
            SoilToXML(x, s(j), j)
        Next
        x.WriteEndElement()
    End Sub

    Public Sub WriteSoilsToXML(ByRef x As System.Xml.XmlWriter, ByRef s As List(Of Soil), ByRef GENNAME As String)
        x.WriteStartElement(GENNAME)
        x.WriteAttributeString("ID", GENNAME)
        Dim j As Integer
        Dim NN As Integer = s.Count - 1
        x.WriteElementString("Number", NN)
        For j = 0 To NN
            SoilToXML(x, s(j), j)
        Next
        x.WriteEndElement()
    End Sub

    Public Sub ReadSoilsFromXML(ByRef xL As System.Xml.XmlNode, ByRef S() As Soil)
        Dim NN As Integer

        S = Nothing

        For Each XL2 As System.Xml.XmlNode In xL.ChildNodes
            Select Case XL2.LocalName
                Case "Number"
                    NN = CInt(XL2.InnerText)
                    ' ReDim gives NN + 1 empty slots, so Number must come before any Soil child; a
                    ' Soil met first indexes Nothing and throws.
                    ReDim S(NN)
                Case "Soil"
                    Dim n As Integer = CInt(XL2.Attributes("ID").InnerText)
                    ReadSoilFromXML(XL2, S(n))
            End Select
        Next
    End Sub

    Public Sub ReadSoilsFromXML(ByRef xL As System.Xml.XmlNode, ByRef S As List(Of Soil))
        Dim NN As Integer

        S.Clear()

        For Each XL2 As System.Xml.XmlNode In xL.ChildNodes
            Select Case XL2.LocalName
                Case "Number"
                    NN = CInt(XL2.InnerText)
                Case "Soil"
                    Dim n As Integer = CInt(XL2.Attributes("ID").InnerText)
                    ' Each Soil appends one item but reads into index ID, so IDs must appear as 0,
                    ' 1, 2 in order; an ID beyond Count - 1 throws ArgumentOutOfRangeException.
                    S.Add(New Soil(False))
                    ReadSoilFromXML(XL2, S(n))
            End Select
        Next
    End Sub

    Public Function Ko_MayneKullhawy_1982_Sands(ByRef OCR As Double, ByVal FR As Double, ByRef IsRAD As Boolean) As Double
        Dim Kp As Double


        ' FR is ByVal, so the conversion to radians stays local.
        If (Not IsRAD) Then FR = FR * (Math.PI / 180.0)

        Kp = Rankine_Kp(FR, True)
        ' Example: 30° gives sin 0.5; with OCR 4, Ko = 0.5 × 4^0.5 = 1.0, then capped by
        ' Rankine_Kp.
        Ko_MayneKullhawy_1982_Sands = (1.0 - Math.Sin(FR)) * OCR ^ Math.Sin(FR)
        Ko_MayneKullhawy_1982_Sands = Math.Min(Ko_MayneKullhawy_1982_Sands, Kp)
    End Function

    Public Function Ko_nOCR(ByRef MySL As Soil, ByRef MyOCR As Double) As Double
        Ko_nOCR = MySL.KoNC * MyOCR ^ MySL.nOCR
    End Function

    Public Function Estimate_IGM_FrictionAngle_FHWA_1999(ByRef N60 As Double, ByRef svi As Double, ByRef MyI As ProjectInformation, IsDEg As Boolean) As Double
        Dim pa As Double
        Dim FR As Double
        pa = 2.12
        If (MyI.UnitSystem > 1) Then
            pa = pa * DetermineUnitConvertorStress(1, MyI.UnitSystem)
        End If

        ' Example: N60 of 50 with svi equal to pa gives (50 / 32.6)^0.34 ≈ 1.157, and atan of that
        ' ≈ 0.858 rad, about 49.2°.
        FR = (N60 / (12.3 + 20.3 * svi / pa)) ^ 0.34
        FR = Math.Atan(FR)
        If (IsDEg) Then FR = FR * (180.0 / Math.PI)
        Return FR
    End Function

    Public Function Estimate_IGM_Koi_FHWA_1999(ByRef N60 As Double, ByRef svi As Double, ByVal phiRAD As Double,
                                    ByRef MyI As ProjectInformation, IsDEg As Boolean) As Double
        'Koi = (1.0 - sin(FRi)) * (0.2 * ref n60 * pa / svi)) ^ sin(FRI)
        Dim pa As Double

        pa = 2.12
        If (MyI.UnitSystem > 1) Then
            pa = pa * DetermineUnitConvertorStress(1, MyI.UnitSystem)
        End If

        ' Keeps the division by svi below from dividing by zero or raising a negative base to a
        ' fractional power.
        If (svi <= 0) Then 'basically we have an error, so assume Ko = 1-sin(fi)
            Estimate_IGM_Koi_FHWA_1999 = 1.0 - Math.Sin(phiRAD)
            Exit Function
        End If


        Estimate_IGM_Koi_FHWA_1999 = (1.0 - Math.Sin(phiRAD)) *
                          (0.2 * pa * N60 / svi) ^ Math.Sin(phiRAD)

    End Function

End Module
