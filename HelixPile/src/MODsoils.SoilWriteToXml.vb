' Turns one Soil's parameter set into a single Soil XML element, and rebuilds a list of Soil
' objects from a sequence of XML nodes. WriteToXML writes the ID attribute and then one child
' element per field, each value turned to text by Visual Basic's implicit conversion. Both readers
' walk the same node list. An nSoils node sets the module-level nSoils count and resizes the list
' through RedimPreserve, and each Soil node gets a fresh Soil(False) filled by ReadFromXML from
' its children. ReadXMLarray ends with a ResetKoForClaysIfZero pass over the loaded list, while
' ReadXMLarrayFromGeo appends Soil nodes that fall beyond the list's current size.
Option Explicit On
Imports System.Xml
Imports System.Text.Json
Imports WordExp = Microsoft.Office.Interop.Word

Partial Module MODsoils


    Partial Class Soil
        ''' <summary>
        ''' Written under the element name rKur, with a capital K. XML names are case-sensitive, so
        ''' any reader must match that exact spelling rather than the field name.
        ''' </summary>
        Public rkur As Double
        Public qNK As Double
        Public MinSh As Double
        Public MinK As Double
        ''' <summary>
        ''' The STD_, LIMmD_, LIMmU_ and VAR_ fields repeat one pattern over the same parameter
        ''' suffixes (Fr, c, Su, E, mE, K, Rur), and LIMmL_ exists only for Rur. WriteToXML writes
        ''' each of them under an element named exactly as the field.
        ''' </summary>
        Public STD_Fr As Double
        Public STD_c As Double
        Public STD_Su As Double
        Public STD_E As Double 'Made for PLAXIS calibration 20200211
        Public STD_mE As Double 'Made for PLAXIS calibration 20200211
        Public STD_K As Double
        Public STD_Rur As Double
        Public LIMmD_Fr As Double
        Public LIMmU_Fr As Double
        Public LIMmD_c As Double
        Public LIMmU_c As Double
        Public LIMmD_Su As Double
        Public LIMmU_Su As Double
        Public LIMmD_E As Double 'Made for PLAXIS calibration 20200211
        Public LIMmU_E As Double 'Made for PLAXIS calibration 20200211
        Public LIMmD_K As Double
        Public LIMmU_K As Double
        Public LIMmD_mE As Double 'Made for PLAXIS calibration 20200211
        Public LIMmU_mE As Double 'Made for PLAXIS calibration 20200211
        Public LIMmL_Rur As Double 'Made for PLAXIS calibration 20200211
        Public LIMmD_Rur As Double
        Public LIMmU_Rur As Double
        Public VAR_FR As Boolean
        Public VAR_C As Boolean
        Public VAR_Su As Boolean
        Public VAR_E As Boolean 'Made for PLAXIS calibration 20200211
        Public VAR_K As Boolean
        Public VAR_mE As Boolean 'Made for PLAXIS calibration 20200211
        Public VAR_Rur As Boolean
        Public Use_Percentages As Boolean

        ''' <summary>
        ''' The method opens and closes exactly one Soil element, so calls for several soils can
        ''' follow one another on the same writer, provided the writer is at a point where an
        ''' element may appear. Each value reaches WriteElementString as text through implicit
        ''' conversion, so Double values follow the current culture's number format and Boolean
        ''' values become True or False.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, id As String)
            w.WriteStartElement("Soil")
            ' The caller's id goes into an attribute rather than a child element, so it is not
            ' among the child nodes that ReadXMLarray later hands to ReadFromXML.
            w.WriteAttributeString("ID", id)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Description", Description)
            w.WriteElementString("DatabaseID", DatabaseID)
            w.WriteElementString("ProjectID", ProjectID)
            w.WriteElementString("SoilType", SoilType)
            w.WriteElementString("FR", FR)
            w.WriteElementString("FRu", FRu)
            w.WriteElementString("yAngle", yAngle)
            w.WriteElementString("c", c)
            w.WriteElementString("Su", Su)
            w.WriteElementString("gt", gt)
            w.WriteElementString("gd", gd)
            w.WriteElementString("UseInVariation", UseInVariation)
            ' Color is stored as its signed 32-bit ARGB integer, not as a name. For example,
            ' opaque red (alpha FF, red FF, green 00, blue 00) is written as -65536.
            w.WriteElementString("Color", Color.ToArgb)
            w.WriteElementString("Kx", Kx)
            w.WriteElementString("Kz", Kz)
            w.WriteElementString("Model", Model)
            w.WriteElementString("userDefinedFEMmodel", userDefinedFEMmodel)
            w.WriteElementString("FEMmodel", FEMmodel)
            w.WriteElementString("IsDrained", IsDrained)
            w.WriteElementString("IsUndrained", IsUndrained)
            w.WriteElementString("UndrainedType", UnDrainedType)
            w.WriteElementString("E", E) '20200211
            w.WriteElementString("Eu", Eu) '20200211
            w.WriteElementString("m", m) '20200211
            w.WriteElementString("v", v)
            w.WriteElementString("vur", vur)
            w.WriteElementString("Pref", Pref)
            w.WriteElementString("Eoed", Eoed)
            w.WriteElementString("Cv", Cv)
            w.WriteElementString("Ch", Ch)
            w.WriteElementString("Cc", Cc)
            w.WriteElementString("Cr", Cr)
            w.WriteElementString("e0", e0)
            w.WriteElementString("kReese", kReese)
            w.WriteElementString("e50", e50)
            w.WriteElementString("f", f)
            w.WriteElementString("SpringType", SpringType)
            w.WriteElementString("nOCR", nOCR)
            w.WriteElementString("KoNC", KoNC)
            w.WriteElementString("KaCV", KaCV)
            w.WriteElementString("KpCV", KpCV)
            w.WriteElementString("KaP", KaP)
            w.WriteElementString("KpP", KpP)
            w.WriteElementString("Kwu", Kwu)
            w.WriteElementString("rEur", rEur)
            w.WriteElementString("SimpleClayType", SimpleClayType)
            w.WriteElementString("Coefv", Coefv)
            w.WriteElementString("Coefh", Coefh)
            w.WriteElementString("Pa", Pa)
            w.WriteElementString("rKur", rkur)
            w.WriteElementString("nSPT", nSPT)
            w.WriteElementString("qC", qC)
            w.WriteElementString("qS", qS)
            w.WriteElementString("qNK", qNK)
            w.WriteElementString("nSPTmin", nSPTmin)
            w.WriteElementString("nSPTmax", nSPTmax)
            w.WriteElementString("MinSh", MinSh)
            w.WriteElementString("MinK", MinK)
            w.WriteElementString("STD_Fr", STD_Fr)
            w.WriteElementString("STD_c", STD_c)
            w.WriteElementString("STD_Su", STD_Su)
            w.WriteElementString("STD_E", STD_E) '20200211
            w.WriteElementString("STD_mE", STD_mE) '20200211
            w.WriteElementString("STD_K", STD_K)
            w.WriteElementString("STD_Rur", STD_Rur)
            w.WriteElementString("LIMmD_Fr", LIMmD_Fr)
            w.WriteElementString("LIMmU_Fr", LIMmU_Fr)
            w.WriteElementString("LIMmD_c", LIMmD_c)
            w.WriteElementString("LIMmU_c", LIMmU_c)
            w.WriteElementString("LIMmD_Su", LIMmD_Su)
            w.WriteElementString("LIMmU_Su", LIMmU_Su)
            w.WriteElementString("LIMmD_E", LIMmD_E) '20200211
            w.WriteElementString("LIMmU_E", LIMmU_E) '20200211
            w.WriteElementString("LIMmD_K", LIMmD_K)
            w.WriteElementString("LIMmU_K", LIMmU_K)
            w.WriteElementString("LIMmD_mE", LIMmD_mE) '20200211
            w.WriteElementString("LIMmU_mE", LIMmU_mE) '20200211
            w.WriteElementString("LIMmL_Rur", LIMmL_Rur) '20200211
            w.WriteElementString("LIMmD_Rur", LIMmD_Rur)
            w.WriteElementString("LIMmU_Rur", LIMmU_Rur)
            w.WriteElementString("VAR_FR", VAR_FR)
            w.WriteElementString("VAR_C", VAR_C)
            w.WriteElementString("VAR_Su", VAR_Su)
            w.WriteElementString("VAR_E", VAR_E) '20200211
            w.WriteElementString("VAR_K", VAR_K)
            w.WriteElementString("VAR_mE", VAR_mE) '20200211
            w.WriteElementString("VAR_Rur", VAR_Rur)
            w.WriteElementString("Use_Percentages", Use_Percentages)
            w.WriteElementString("Bond", Bond)
            w.WriteElementString("UseParatieResistance", UseParatieResistance)
            w.WriteElementString("N60", N60)
            w.WriteElementString("D50", D50)
            w.WriteElementString("DR", DR)
            w.WriteElementString("SVeff", SVeff)
            w.WriteElementString("SVtot", SVtot)
            w.WriteElementString("PIindex", PIindex)
            w.WriteElementString("FRcv", FRcv)
            w.WriteElementString("FRpeak", FRpeak)
            w.WriteElementString("OCR", OCR)
            w.WriteElementString("nHammer", nHammer)
            w.WriteElementString("PL", PL)
            w.WriteElementString("Ks_Nails", Ks_Nails)
            w.WriteElementString("BondNails", BondNails)
            w.WriteElementString("D10", D10)
            w.WriteElementString("D30", D30)
            w.WriteElementString("D60", D60)
            w.WriteElementString("Cu", Cu)
            w.WriteElementString("Ccc", Ccc)
            w.WriteElementString("eVoid", eVoid)
            w.WriteElementString("gSolids", gSolids)
            w.WriteElementString("LLlimit", LLlimit)
            w.WriteElementString("PLlimit", PLlimit)
            w.WriteElementString("BondConcreteWalls", BondConcreteWalls)
            w.WriteElementString("pPRES_DRY", pPRES_DRY)
            w.WriteElementString("pPRES_WET", pPRES_WET)
            w.WriteElementString("UseClaySVEslope", UseClaySVEslope)
            w.WriteElementString("SuStart", SuStart)
            w.WriteElementString("fClaySVEslope", fClaySVEslope)
            w.WriteElementString("RFhs", RFhs)
            w.WriteElementString("Go", Go)
            w.WriteElementString("g70", g70)
            w.WriteElementString("PYmodel", PYmodel)
            w.WriteElementString("PercentFines", PercentFines)
            w.WriteElementString("WellGradedPercent", WellGradedPercent)
            w.WriteElementString("RatioErock_Side", RatioErock_Side)
            w.WriteElementString("RockQu", RockQu)
            w.WriteElementString("RQD", RQD)
            w.WriteElementString("Rock_JointsOpen", Rock_JointsOpen)
            w.WriteElementString("UseStrainSoftening", UseStrainSoftening)
            w.WriteElementString("RatioResidualReduce", RatioResidualReduce)
            w.WriteElementString("ePeak", ePeak)
            w.WriteElementString("eResidual", eResidual)
            w.WriteElementString("qBearingULT", qBearingULT)
            w.WriteElementString("eRF", eRF)
            w.WriteElementString("rF", rF)
            w.WriteElementString("Krm", Krm)
            w.WriteElementString("SandCharacter", SandCharacter)
            w.WriteElementString("KnownSoilType", KnownSoilType)
            w.WriteElementString("RockStrengthModel", RockStrengthModel)
            w.WriteElementString("GSI", GSI)
            w.WriteElementString("yAngle", yAngle)
            w.WriteElementString("mi", mi)
            w.WriteElementString("Dhb", Dhb)
            w.WriteElementString("sci", sci)
            w.WriteElementString("m_hb", m_HB)
            w.WriteElementString("s_hb", s_HB)
            w.WriteElementString("SoilDescriptionFHWADFLT2", SoilDescriptionFHWADFLT2)
            w.WriteElementString("SoilPlasticityDescribe", SoilPlasticityDescribe)
            w.WriteElementString("SoilDescriptionFHWADFLT2_FULL", SoilDescriptionFHWADFLT2_FULL)
            w.WriteElementString("SoilDescriptionFHWADFLT2_Secondary", SoilDescriptionFHWADFLT2_Secondary)
            w.WriteElementString("USCS_Code", USCS_Code)
            ' Closes the Soil element opened at the start of the method; every element written
            ' above is its child.
            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Nodes are matched by LocalName, so a namespace prefix does not affect the match, and
        ''' nodes with any other name are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLarray(ByRef wn As Xml.XmlNodeList, ByRef S As List(Of Soil))
            ' The list is emptied first, so nothing from earlier contents survives a read.
            S.Clear()
            ' Starts at -1 so that the increment on the first Soil node yields index 0.
            Dim i As Integer = -1
            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "nSoils"
                        ' CInt throws on non-numeric text and rounds fractions to even, so "2.5"
                        ' gives 2. The value goes into the module-level nSoils, not into S itself.
                        nSoils = CInt(n.InnerText)
                        RedimPreserve(S, nSoils)

                    Case "Soil"
                        i += 1
                        ' Assigning S(i) needs an item already at index i. After S.Clear, the only
                        ' step here that can supply one is the RedimPreserve call, so an nSoils
                        ' node with a count greater than i must come before this Soil node, or the
                        ' List indexer throws.
                        S(i) = New Soil(False)
                        ' Only the element's child nodes are passed on, so the ID attribute
                        ' written by WriteToXML is not read here.
                        S(i).ReadFromXML(n.ChildNodes)

                End Select
            Next
            ' Runs once, after every node has been handled, so it sees the complete list rather
            ' than a partly loaded one.
            ResetKoForClaysIfZero(S)
        End Sub
        ''' <summary>
        ''' Same node layout as ReadXMLarray, but Soil nodes fill existing entries when present
        ''' and are otherwise appended with Add. No ResetKoForClaysIfZero pass follows.
        ''' </summary>
        Public Shared Sub ReadXMLarrayFromGeo(ByRef wn As Xml.XmlNodeList, ByRef S As List(Of Soil))
            S.Clear()
            Dim i As Integer = -1
            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "nSoils"
                        ' If more Soil nodes follow than this count, the extras are appended
                        ' below, so S.Count can end up larger than the nSoils value set here. With
                        ' no nSoils node at all, the list is built purely by appending.
                        nSoils = CInt(n.InnerText)
                        RedimPreserve(S, nSoils)
                    Case "Soil"
                        i += 1
                        ' Entries sized by an earlier nSoils node are replaced; otherwise Add
                        ' appends at index S.Count, which equals i here.
                        If i < S.Count Then S(i) = New Soil(False) Else S.Add(New Soil(False))
                        S(i).ReadFromXML(n.ChildNodes)
                End Select
            Next
        End Sub

    End Class

End Module
