' Saves a COST record and its nested cost groups as XML and loads it back. WriteCostToXML writes
' one element, named by the caller, that holds each plain field as a child element. It hands each
' nested group (city, currency, wall, tieback, strut, slab, wale, excavation, dewatering) to that
' group's own writer. ReadCostFromXML walks the child elements by local name and calls the
' matching reader, so element order does not matter. Unknown elements are skipped, and a missing
' element leaves its field unchanged.
#Region "Imports"
Imports System.IO.Compression
Imports System.Xml
Imports HelixPile.MOD_DATA
Imports HelixPile.MOD_STRING
Imports HelixPile.MOD_XML
Imports MathNet.Numerics
#End Region

Partial Module MOD_COST

    ''' <summary>
    ''' The caller picks the element name and the ID attribute, so the same writer can save several
    ''' COST records side by side. Each child element name here must match a Case label in
    ''' ReadCostFromXML, or that value is silently dropped when the file is loaded.
    ''' </summary>
    Sub WriteCostToXML(ByRef w As XmlWriter, ByRef C As COST, ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Include_MOB", C.Include_MOB)
        w.WriteElementString("Include_Over", C.Include_Over)
        w.WriteElementString("Include_Cont", C.Include_Cont)
        w.WriteElementString("Include_MGlobal", C.Include_MGlobal)
        w.WriteElementString("P_MOB", C.P_MOB)
        w.WriteElementString("P_Over", C.P_Over)
        w.WriteElementString("P_Cont", C.P_Cont)
        w.WriteElementString("M_Global", C.M_Global)
        w.WriteElementString("Use_total_M", C.Use_total_M)
        w.WriteElementString("UnitSystem", C.UnitSystem)
        w.WriteElementString("Currency_AutoConvert", C.Currency_AutoConvert)
        w.WriteElementString("Use_Length", C.Use_Length)
        w.WriteElementString("Exc_L", C.Exc_L)
        w.WriteElementString("Exc_PER", C.Exc_PER)
        w.WriteElementString("Exc_Lsup", C.Exc_Lsup)
        w.WriteElementString("TimeType", C.TimeType)
        w.WriteElementString("TimePerStage", C.TimePerStage)
        w.WriteElementString("TimeTotal", C.TimeTotal)
        ' The nested city record sits among the plain fields. The reader finds it by the name
        ' "CityCST", not by its position.
        WriteCityCostToXML(w, C.CityCST, "CityCST", "opts")
        w.WriteElementString("CountryDes", C.CountryDes)
        w.WriteElementString("StateDes", C.StateDes)
        WriteCurrencyToXML(w, C.CUR, "CUR")
        WriteWallCostToXML(w, C.C_WALL, "C_WALL", "wall cost")
        WriteTiebackCostToXML(w, C.C_TB, "C_TB", "opts")
        WriteStrutCostToXML(w, C.C_STR, "C_STR")
        WriteSlabCostToXML(w, C.C_SLB, "C_SLB")
        WriteWaleCostToXML(w, C.C_WALE, "C_WALE")
        WriteExcavationCostToXML(w, C.C_EXC, "C_EXC")
        WriteDewaterCostToXML(w, C.C_WTR, "C_WTR")
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' C is passed ByRef so that field assignments reach the caller's variable even if COST is a
    ''' value type. Each field takes the element's InnerText, so its type must accept a conversion
    ''' from that text.
    ''' </summary>
    Sub ReadCostFromXML(ByRef wn As XmlNode, ByRef C As COST)
        ' If an element name appears twice, the later element overwrites the earlier value.
        For Each xn As XmlNode In wn.ChildNodes
            Select Case xn.LocalName
                Case "Include_MOB" : C.Include_MOB = xn.InnerText
                Case "Include_Over" : C.Include_Over = xn.InnerText
                Case "Include_Cont" : C.Include_Cont = xn.InnerText
                Case "Include_MGlobal" : C.Include_MGlobal = xn.InnerText
                Case "P_MOB" : C.P_MOB = xn.InnerText
                Case "P_Over" : C.P_Over = xn.InnerText
                Case "P_Cont" : C.P_Cont = xn.InnerText
                Case "M_Global" : C.M_Global = xn.InnerText
                Case "Use_total_M" : C.Use_total_M = xn.InnerText
                Case "UnitSystem" : C.UnitSystem = xn.InnerText
                Case "Currency_AutoConvert" : C.Currency_AutoConvert = xn.InnerText
                Case "Use_Length" : C.Use_Length = xn.InnerText
                Case "Exc_L" : C.Exc_L = xn.InnerText
                Case "Exc_PER" : C.Exc_PER = xn.InnerText
                Case "Exc_Lsup" : C.Exc_Lsup = xn.InnerText
                Case "TimeType" : C.TimeType = xn.InnerText
                Case "TimePerStage" : C.TimePerStage = xn.InnerText
                Case "TimeTotal" : C.TimeTotal = xn.InnerText
                Case "CityCST" : ReadCityCostToXML(xn, C.CityCST)
                Case "CountryDes" : C.CountryDes = xn.InnerText
                Case "StateDes" : C.StateDes = xn.InnerText
                Case "CUR" : ReadCurrencyXML(xn, C.CUR)
                Case "C_WALL" : ReadWallCostToXML(xn, C.C_WALL)
                Case "C_TB" : ReadtiebackCostXML(xn, C.C_TB)
                Case "C_STR" : ReadStrutCostToXML(xn, C.C_STR)
                Case "C_SLB" : ReadSlabCostFromXML(xn, C.C_SLB)
                Case "C_WALE" : ReadWaleCostFromXML(xn, C.C_WALE)
                Case "C_EXC" : ReadExcavationCostFromXML(xn, C.C_EXC)
                Case "C_WTR" : ReadDewaterCostFromXML(xn, C.C_WTR)

            End Select
        Next
    End Sub

    ''' <summary>
    ''' The element always gets the ID attribute "opt". The reader ignores attributes, so this ID
    ''' only labels the element.
    ''' </summary>
    Sub WriteCurrencyToXML(ByRef w As XmlWriter, ByRef C As Currency, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "opt")
        w.WriteElementString("DES", C.DES)
        w.WriteElementString("CONV", C.CONV)
        ' The country list goes through the shared integer-array writer. ReadCurrencyXML reads it
        ' back with ReadIntegerArrayFromXML.
        WriteIntegerArrayToXML(w, "Countries", C.Countries, "all")

        w.WriteEndElement()
    End Sub

    Sub ReadCurrencyXML(ByRef wn As XmlNode, ByRef C As Currency)
        ' Countries is cleared first, so a file with no Countries element yields Nothing instead
        ' of keeping the array already in C.
        C.Countries = Nothing
        ' Enumerating the node itself visits the same direct children as ChildNodes does in the
        ' other readers.
        For Each xn As XmlNode In wn
            Select Case xn.LocalName
                Case "DES" : C.DES = xn.InnerText
                Case "CONV" : C.CONV = xn.InnerText
                Case "Countries" : ReadIntegerArrayFromXML(xn, C.Countries)
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Writes a country's name, then a count field, then one child element per state.
    ''' </summary>
    Sub WriteCountryCostToXML(ByRef w As XmlWriter, ByRef C As CountryCost, ByRef GENNAME As String)



        Dim i As Integer
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "opt")
        w.WriteElementString("NAME", C.Name)


        ' NSTATES holds the upper bound, not the count. Three states give 2, and a missing array
        ' gives -1. An empty array also has an upper bound of -1, so an empty array and a missing
        ' one produce the same output.
        Dim NSTATES As Integer = -1
        If C.States IsNot Nothing Then NSTATES = C.States.GetUpperBound(0)
        w.WriteElementString("NSTATES", NSTATES)

        ' Every state element is named "States", and its ID attribute is its array index. Three
        ' states therefore produce IDs 0, 1 and 2 after NSTATES=2.
        If NSTATES >= 0 Then For i = 0 To NSTATES Step 1 : WriteStateCostToXML(w, C.States(i), "States", i) : Next

        w.WriteEndElement()


    End Sub

    ''' <summary>
    ''' Uses the same layout as the country writer, one level down: a name, the NCITIES upper bound,
    ''' then indexed "Cities" elements.
    ''' </summary>
    Sub WriteStateCostToXML(ByRef w As XmlWriter, ByRef C As StateCost, ByRef GENNAME As String, ByRef ID As String)

        Dim i As Integer
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("NAME", C.Name)

        Dim NCITIES As Integer = -1
        If C.Cities IsNot Nothing Then NCITIES = C.Cities.GetUpperBound(0)
        w.WriteElementString("NCITIES", NCITIES)

        ' Each city goes through WriteCityCostToXML, the same writer COST uses for its single
        ' CityCST record, so both kinds of element share one layout.
        If NCITIES >= 0 Then For i = 0 To NCITIES Step 1 : WriteCityCostToXML(w, C.Cities(i), "Cities", i) : Next

        w.WriteEndElement()

    End Sub

    Sub WriteCityCostToXML(ByRef w As XmlWriter, ByRef C As CityCost, ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Type", C.Type)
        w.WriteElementString("M_Inst", C.M_Inst)
        w.WriteElementString("M_lab", C.M_lab)
        w.WriteElementString("M_mat", C.M_mat)
        w.WriteElementString("M_Tot", C.M_Tot)
        w.WriteElementString("Use_Mtot", C.Use_Mtot)
        w.WriteElementString("ZIP1", C.ZIP1)
        w.WriteElementString("ZIP2", C.ZIP2)
        w.WriteElementString("City", C.City)
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Reads the child elements written by WriteCityCostToXML. It matches them by name, so any
    ''' order works, and fields with no element keep their current values.
    ''' </summary>
    Sub ReadCityCostToXML(ByRef wn As XmlNode, ByRef C As CityCost)

        For Each xn As XmlNode In wn.ChildNodes


            Select Case xn.LocalName
                Case "Type" : C.Type = xn.InnerText
                Case "M_Inst" : C.M_Inst = xn.InnerText
                Case "M_lab" : C.M_lab = xn.InnerText
                Case "M_mat" : C.M_mat = xn.InnerText
                Case "M_Tot" : C.M_Tot = xn.InnerText
                Case "Use_Mtot" : C.Use_Mtot = xn.InnerText
                Case "ZIP1" : C.ZIP1 = xn.InnerText
                Case "ZIP2" : C.ZIP2 = xn.InnerText
                Case "City" : C.City = xn.InnerText

            End Select

        Next
    End Sub

    ''' <summary>
    ''' Writes the tieback's plain fields as child elements. Its three number arrays (SC, RC,
    ''' Strand_MAT) go through WriteDoubleArrayToXM, each under an element named after the array.
    ''' </summary>
    Sub WriteTiebackCostToXML(ByRef w As XmlWriter, ByRef C As MOD_COST.TiebackCost, ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)

        w.WriteElementString("S_Type", C.S_Type)
        w.WriteElementString("Use_M_Obstruct", C.Use_M_Obstruct)
        w.WriteElementString("M_Obstruct", C.M_Obstruct)
        WriteDoubleArrayToXM(w, "SC", C.SC, "SC")

        w.WriteElementString("R_Type", C.R_Type)
        WriteDoubleArrayToXM(w, "RC", C.RC, "RC")

        w.WriteElementString("Use_Header", C.Use_Header)
        w.WriteElementString("Header", C.Header)
        w.WriteElementString("UseSizeFactors", C.UseSizeFactors)
        w.WriteElementString("f", C.f)
        w.WriteElementString("m", C.m)
        w.WriteElementString("ST_D", C.ST_D)
        WriteDoubleArrayToXM(w, "Strand_MAT", C.Strand_MAT, "Strand_MAT")
        w.WriteElementString("grout_MAT", C.grout_MAT)
        w.WriteElementString("grout_INST", C.grout_INST)
        w.WriteElementString("grout_Over", C.grout_Over)
        w.WriteEndElement()

    End Sub



End Module
