' Part of WaveAnalysisSettings that loads and saves the wave settings as XML and computes the ho
' and hp heights. readXMLString parses a string and hands the children of a WaveAnalysisSettings
' element under a WaveAnalysisOptions root to ReadXML, which copies each element's text into the
' field of matching name. WriteXMLstring builds that same root with a Version attribute and has
' WriteToXml write the body. Return_ho picks a formula by Method and, when a result object is
' given, records each step for the report, and Return_hp adds the incident height to a given ho.
Imports System.IO
Imports System.Math
Imports System.Text
Imports System.Xml
Imports HelixPile.MOD_XmlResults
Imports HelixPile.Mod_Math

Partial Module MOD_WavePressures


    Partial Public Class WaveAnalysisSettings

        'Optional wave height input parameters: All may be used in the pressure distribtion

        'Wave Period. 


        'Goda Variables

        Public Sub ReadXML(ByRef x As XmlNodeList)
            ' Elements are matched only by local name, so namespace prefixes are ignored. Unknown
            ' names are skipped. If a name repeats, the last one wins. InnerText is a string, so
            ' any field that is not a String gets it through VB's implicit conversion, which
            ' throws on text that does not convert.
            Dim node As XmlNode
            For Each node In x
                Dim LocalName As String = node.LocalName
                Select Case LocalName
                    Case "DesignMethod" : DesignMethod = node.InnerText
                    Case "DesignMethod_Seaward" : DesignMethod_Seaward = node.InnerText
                    Case "LowWaveBaseAssumeUplift" : LowWaveBaseAssumeUplift = node.InnerText
                    Case "LowWaveBaseUplift_UseLandwardValue" : LowWaveBaseUplift_UseLandwardValue = node.InnerText
                    Case "BETA" : BETA = node.InnerText
                    Case "Hdesign" : Hdesign = node.InnerText
                    Case "Hdesign_Option" : Hdesign_Option = node.InnerText

                    Case "Hs" : Hs = node.InnerText
                    Case "Hsi" : Hsi = node.InnerText
                    Case "H" : H = node.InnerText
                    Case "ho" : ho = node.InnerText
                    Case "H1_3" : H1_3 = node.InnerText
                    Case "H1_10" : H1_10 = node.InnerText
                    Case "k" : k = node.InnerText
                    Case "Duration" : Duration = node.InnerText
                    Case "Hmo" : Hmo = node.InnerText

                    Case "Tp" : Tp = node.InnerText
                    Case "T1_3" : T1_3 = node.InnerText
                    Case "Tavg" : Tavg = node.InnerText
                    Case "Tloc" : Tloc = node.InnerText
                    Case "L" : L = node.InnerText


                    Case "WaveLengthMethod" : WaveLengthMethod = node.InnerText
                    Case "Side" : Side = node.InnerText
                    Case "WaveType" : WaveType = node.InnerText
                    Case "WaveTypeLeft" : WaveTypeLeft = node.InnerText
                    Case "WaveTypeRight" : WaveTypeRight = node.InnerText
                    Case "Goda_l1" : Goda_l1 = node.InnerText
                    Case "Goda_l2" : Goda_l2 = node.InnerText
                    Case "Goda_l3" : Goda_l3 = node.InnerText
                    Case "BrokenTopOption" : BrokenTopOption = node.InnerText
                    Case "RubbleMoundReductions" : RubbleMoundReductions = node.InnerText
                    Case "UseLowWaveAdjustment" : UseLowWaveAdjustment = node.InnerText
                    Case "lowWaveAdjust" : lowWaveAdjust = node.InnerText
                    Case "Cr" : Cr = node.InnerText
                    Case "EuroTopEquation" : EuroTopEquation = node.InnerText
                    Case "InfluenceOfForeShore" : InfluenceOfForeshore = node.InnerText
                    Case "Cp" : Cp = node.InnerText
                    Case "ASCE7_RISK_CATEGORY" : ASCE7_RISK_CATEGORY = node.InnerText
                    Case "isASCEbreakingWave" : isASCEbreakingWave = node.InnerText
                    Case "FootingIncludeUplift" : FootingIncludeUplift = node.InnerText
                End Select
            Next node

        End Sub


        ''' <summary>
        ''' Any failure while writing returns an empty string rather than throwing, so callers must
        ''' treat "" as failure.
        ''' </summary>
        Public Function WriteXMLstring() As String
            Dim s As New StringBuilder
            Try
                Dim settings As New XmlWriterSettings()
                settings.Indent = True
                settings.IndentChars = vbTab
                settings.Encoding = New UTF8Encoding()
                Dim writer As XmlWriter = XmlWriter.Create(s, settings)
                writer.WriteStartElement("WaveAnalysisOptions")
                ' Attributes must be written before any child content, so Version goes out right
                ' after the root element opens.
                writer.WriteAttributeString("Version", MyVersion)

                ' readXMLString only reads a WaveAnalysisSettings child of this root, so the body
                ' written here must use that element for the text to load back.
                WriteToXml(writer, "STAGE")

                writer.WriteEndElement()
                ' Flush before Close so all buffered output reaches the StringBuilder before it is
                ' read below.
                writer.Flush()
                writer.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return s.ToString
        End Function

        ''' <summary>
        ''' Returns False on any parse or conversion error. Fields that ReadXML already assigned
        ''' before the error keep their new values. A well-formed string with another root name
        ''' still returns True and changes nothing.
        ''' </summary>
        Public Function readXMLString(ByRef xml As String) As Boolean
            Try

                'Now parse the XML File
                Dim reader As XmlReader = XmlReader.Create(New StringReader(xml))
                Dim doc As New XmlDocument
                doc.Load(reader)

                ' The absolute path matches only a root element named WaveAnalysisOptions, so at
                ' most one node is visited here.
                Dim x1 As XmlNodeList = doc.SelectNodes("/WaveAnalysisOptions")
                For Each node As XmlNode In x1
                    Dim LocalName As String = node.LocalName
                    Select Case LocalName
                        Case "WaveAnalysisOptions"
                            For Each node2 As XmlNode In node.ChildNodes
                                Dim LocalName2 As String = node2.LocalName
                                Select Case LocalName2
                                    Case "WaveAnalysisSettings"
                                        Dim x3 As XmlNodeList = node2.ChildNodes
                                        ReadXML(x3)
                                End Select
                            Next node2
                    End Select
                Next node

                reader.Close()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        'CEM 2002 p. 5-2-83
        Public Function Return_ho(ByRef Method As Integer, ByRef Hinc As Double, ByRef d_water As Double, ByRef Hwave As Double, ByRef Lwave As Double, ByRef myxml As MyXML_Result, ByRef d_water_front As Double, ByRef MyI As ProjectInformation) As Double
            ' Method 1 is the full Sainflou form, 2 to 4 take half of it, 5 is Miche, and any
            ' other value uses coth with the front depth. Example: Hinc=2, Lwave=40, d_water=10
            ' gives π·4/40=0.314 and cosh(1.571)=2.509, so case 1 gives 0.788 and cases 2 to 4
            ' give 0.394.
            Select Case Method
                Case 1
                    Return_ho = PI * Hinc ^ 2 / Lwave * Cosh(2 * PI * d_water / Lwave)
                    ' MyI is only read when myxml is given, so both can be Nothing when no report
                    ' is wanted.
                    If Not myxml Is Nothing Then myxml.Add_ThreeParameterMerge("h", "o", "(" & GREEK_PI & " H", "inc", "2", "/", "", "L", "wave", "", ") cosh(", "2" & GREEK_PI & "dwater/L", "wave", "", ")", Round(Return_ho, 3), MyI.UnitL & " per Sainflou")
                Case 2, 3, 4
                    Return_ho = 0.5 * (PI * Hinc ^ 2 / Lwave) * Cosh(2 * PI * d_water / Lwave)
                    If Not myxml Is Nothing Then myxml.Add_SimpleText("Leidraad-Kustwerken 2023, CEM 2002, and Sainflou Simplified methods:")
                    If Not myxml Is Nothing Then myxml.Add_ThreeParameterMerge("h", "o", "0.5 (" & GREEK_PI & " H", "inc", "2", "/", "", "L", "wave", "", ") cosh(", "2" & GREEK_PI & "dwater/L", "wave", "", ")", Round(Return_ho, 3), MyI.UnitL)
                Case 5
                    ' Unlike the other cases, Miche uses Hwave, not Hinc. Example: Hwave=2,
                    ' Lwave=40, d_water=10 gives v1=0.0785, v2≈1+0.1416−0.0397=1.102,
                    ' v3=2.509/2.301=1.090, so ho≈0.094.
                    Dim v1 As Double = PI * Hwave ^ 2 / (4 * Lwave)
                    ' As coded, 3/(4 sinh²) is added and 1/(4 cosh²) is subtracted.
                    Dim v2 As Double = 1 + 3 / (4 * sinh((2 * PI * d_water / Lwave)) ^ 2) - 1 / (4 * Cosh(2 * PI * d_water / Lwave) ^ 2)
                    Dim v3 As Double = Coth(2 * PI * d_water / Lwave)
                    Return_ho = v1 * v2 * v3
                    If Not myxml Is Nothing Then myxml.Add_SimpleText("Miche method:")
                    If Not myxml Is Nothing Then myxml.Add_FractionTwoByOneExtended("v", "1", GREEK_PI, "", "", "H", "wave", "2", "4 L", "wave", "", Round(v1, 3) & MyI.UnitL, "", Math.Round(PI, 4), 1, 2, Round(Hwave, 3), 1, Round(4 * Lwave, 3))
                    If Not myxml Is Nothing Then myxml.Add_SimpleEqual("v", "2", "1 + 3/(4 (sinh(2 PI dwater/Lwave))^2) - 1/(4(Cosh(2 PI dwater/Lwave))^2)= " & Round(v2, 3), " ")
                    If Not myxml Is Nothing Then myxml.Add_SimpleEqual("v", "3", "coth(2 " & GREEK_PI & " dwater/Lwave )=" & Round(v3, 3), "")
                    If Not myxml Is Nothing Then myxml.Add_ThreeParameterMultiply("h", "o", "v", "1", "v", "2", "v", "3", Round(Return_ho, 3), MyI.UnitL)
                Case Else
                    ' The fallback uses d_water_front and coth, the same formula as
                    ' Return_ho_Sainflou_McConnell but with a different report label. Lwave=0
                    ' yields an infinite or NaN Double instead of an exception.
                    Return_ho = PI * Hinc ^ 2 / Lwave * Coth(2 * PI * d_water_front / Lwave)
                    If Not myxml Is Nothing Then myxml.Add_SimpleEqual("d", "water.front", Round(d_water_front, 3), MyI.UnitL)
                    If Not myxml Is Nothing Then myxml.Add_ThreeParameterMerge("h", "o", "(" & GREEK_PI & " H", "inc", "2", "/", "", "L", "wave", "", ") coth(", "2" & GREEK_PI & "dwater.front/L", "wave", "", ")", Round(Return_ho, 3), MyI.UnitL & " per Sainflou")
            End Select
        End Function
        'Melby 2001 - Separate version of the equation for shallow water McConnell Coastal Engienerring. Paper 156 Equations 1 and 4.
        Public Function Return_ho_Sainflou_McConnell(ByRef Hinc As Double, ByRef Lwave As Double, ByRef d_water_Front As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ' With Hinc=2, Lwave=40 and d_water_Front=10: V1=0.314, coth(1.571)=1.090, so
            ' ho≈0.342. The report labels it o.low.wave.
            Dim V1 As Double = PI * Hinc ^ 2 / Lwave
            Return_ho_Sainflou_McConnell = V1 * Coth(2 * PI * d_water_Front / Lwave)
            If Not MyXML Is Nothing Then MyXML.Add_ThreeParameterMerge("h", "o.low.wave", "(" & GREEK_PI & " H", "inc", "2", "/", "", "L", "wave", "", ") coth(", "2" & GREEK_PI & "dwater.front/L", "wave", "", ")", Round(Return_ho_Sainflou_McConnell, 3), MyI.UnitL & " per Sainflou-McConnell")
        End Function

        'CEM 5-201
        Public Function Return_hp(ByRef Method As Integer, ByRef Hinc As Double, ByRef ho As Double) As Double
            ' Only Method 2 adds Hinc once. Every other value, including 1 and 3 to 5, adds twice
            ' Hinc. Example: ho=0.394 and Hinc=2 gives 2.394 for Method 2 and 4.394 otherwise.
            Select Case Method
                Case 2 : Return_hp = ho + Hinc
                Case Else : Return_hp = ho + 2 * Hinc
            End Select
        End Function
    End Class

End Module
