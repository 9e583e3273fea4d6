' Converts cost settings records for tiebacks, walls, struts, slabs and wales to and from XML.
' Each writer opens one element whose name the caller passes, adds an ID attribute, writes one
' child element per field and closes the element. Each reader walks the child nodes of a given
' node and assigns a field whenever a child's local name matches one of its cases. Array fields go
' through the ReadDoubleArrayFromXML and WriteDoubleArrayToXM helpers. Readers only overwrite
' fields whose element is present, so any field missing from the XML keeps the value the record
' had before the call.
Imports System.Xml

Partial Module MOD_COST

    ''' <summary>
    ''' READS TIEBACK COSTS
    ''' </summary>
    Public Sub ReadtiebackCostXML(ByRef wn As XmlNode, ByRef C As TiebackCost)
        ' Enumerating an XmlNode yields its children. Names that match no case, along with
        ' comments and text nodes, fall through the Select without effect. Child order is
        ' irrelevant, and if a name appears twice the later element wins.
        For Each vn As XmlNode In wn
            Select Case vn.LocalName
                Case "S_Type"
                    ' The raw InnerText is assigned as is. If the target field is not a String,
                    ' Visual Basic converts it implicitly, and text that cannot be converted
                    ' raises an exception that ends the read part way through.
                    C.S_Type = vn.InnerText

                Case "Use_M_Obstruct"
                    C.Use_M_Obstruct = vn.InnerText

                Case "M_Obstruct"
                    C.M_Obstruct = vn.InnerText

                Case "SC"
                    ' The three array fields (SC, RC and Strand_MAT) are filled by the shared
                    ' helper from the child element's content rather than from InnerText.
                    ReadDoubleArrayFromXML(vn, C.SC)

                Case "R_Type"
                    C.R_Type = vn.InnerText

                Case "RC"
                    ReadDoubleArrayFromXML(vn, C.RC)

                Case "Use_Header"
                    C.Use_Header = vn.InnerText

                Case "Header"
                    C.Header = vn.InnerText

                Case "UseSizeFactors"
                    C.UseSizeFactors = vn.InnerText

                Case "f"
                    C.f = vn.InnerText

                Case "m"
                    C.m = vn.InnerText

                Case "ST_D"
                    C.ST_D = vn.InnerText

                Case "Strand_MAT"
                    ReadDoubleArrayFromXML(vn, C.Strand_MAT)

                Case "grout_MAT"
                    C.grout_MAT = vn.InnerText

                Case "grout_INST"
                    C.grout_INST = vn.InnerText

                Case "grout_Over"
                    C.grout_Over = vn.InnerText

            End Select
        Next
    End Sub

    ''' <summary>
    ''' The element names written here are the same ones ReadWallCostToXML matches, so a written
    ''' record reads back field for field. Unlike the strut, slab and wale writers, this one takes
    ''' its ID from the caller instead of fixing it to "opts".
    ''' </summary>
    Public Sub WriteWallCostToXML(ByRef w As XmlWriter, ByRef C As WallCost, ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("SP_Type", C.SP_Type)
        ' The four array fields pass different trailing arguments ("SP", "SCP", "SHP", "SHP_MAT"),
        ' so a change here must keep each argument paired with its array.
        WriteDoubleArrayToXM(w, "SP_INST", C.SP_INST, "SP")
        w.WriteElementString("SP_Lagging_I", C.SP_Lagging_I)
        w.WriteElementString("SP_Lagging_M", C.SP_Lagging_M)
        ' WriteElementString takes strings, so non-string fields are converted implicitly using
        ' the current culture's formatting.
        w.WriteElementString("SP_ST_D", C.SP_ST_D)

        w.WriteElementString("SCP_Type", C.SCP_Type)
        WriteDoubleArrayToXM(w, "SCP_INST", C.SCP_INST, "SCP")
        w.WriteElementString("SCP_ST_D", C.SCP_ST_D)

        w.WriteElementString("SHP_Type", C.SHP_Type)
        WriteDoubleArrayToXM(w, "SHP_INST", C.SHP_INST, "SHP")
        WriteDoubleArrayToXM(w, "SHP_MAT", C.SHP_MAT, "SHP_MAT")
        w.WriteElementString("SHP_ST_D", C.SHP_ST_D)

        w.WriteElementString("SW_Trench_SOIL", C.SW_Trench_SOIL)
        w.WriteElementString("SW_Trench_ROCK", C.SW_Trench_ROCK)
        w.WriteElementString("SW_Tremie_MAT", C.SW_Tremie_MAT)
        w.WriteElementString("SW_Tremie_INST", C.SW_Tremie_INST)
        w.WriteElementString("SW_ST_D", C.SW_ST_D)
        w.WriteElementString("SW_Over", C.SW_Over)
        w.WriteElementString("SW_M_R", C.SW_M_R)
        w.WriteElementString("Use_M_Obstruct", C.Use_M_Obstruct)
        w.WriteElementString("M_Obstruct", C.M_Obstruct)
        w.WriteElementString("f", C.f)
        w.WriteElementString("m", C.m)

        w.WriteElementString("Use_SizeFactors", C.Use_SizeFactors)
        w.WriteElementString("DoNotAllowLessThan1", C.DoNotAllowLessThan1)
        w.WriteElementString("SW_RebarMatMultiplier", C.SW_RebarMatMultiplier)
        ' This closes the element opened by WriteStartElement. Without it, whatever the caller
        ' writes next would nest inside this record.
        w.WriteEndElement()
    End Sub

    Public Sub ReadWallCostToXML(ByRef wn As XmlNode, ByRef C As WallCost)
        ' The default is set before the loop so that XML with no SW_RebarMatMultiplier element
        ' still yields 1.4. When the element is present, its value overwrites the default.
        C.SW_RebarMatMultiplier = 1.4
        For Each vn As XmlNode In wn
            Select Case vn.LocalName
                Case "SP_Type"
                    C.SP_Type = vn.InnerText
                Case "SP_INST"
                    ReadDoubleArrayFromXML(vn, C.SP_INST)
                Case "SP_Lagging_I"
                    C.SP_Lagging_I = vn.InnerText
                Case "SP_Lagging_M"
                    C.SP_Lagging_M = vn.InnerText
                Case "SP_ST_D"
                    C.SP_ST_D = vn.InnerText

                Case "SCP_Type"
                    C.SCP_Type = vn.InnerText
                Case "SCP_INST"
                    ReadDoubleArrayFromXML(vn, C.SCP_INST)
                Case "SCP_ST_D"
                    C.SCP_ST_D = vn.InnerText

                Case "SHP_Type"
                    C.SHP_Type = vn.InnerText
                Case "SHP_INST"
                    ReadDoubleArrayFromXML(vn, C.SHP_INST)
                Case "SHP_MAT"
                    ReadDoubleArrayFromXML(vn, C.SHP_MAT)
                Case "SHP_ST_D"
                    C.SHP_ST_D = vn.InnerText

                Case "SW_Trench_SOIL"
                    C.SW_Trench_SOIL = vn.InnerText
                Case "SW_Trench_ROCK"
                    C.SW_Trench_ROCK = vn.InnerText
                Case "SW_Tremie_MAT"
                    C.SW_Tremie_MAT = vn.InnerText
                Case "SW_Tremie_INST"
                    C.SW_Tremie_INST = vn.InnerText
                Case "SW_ST_D"
                    C.SW_ST_D = vn.InnerText
                Case "SW_Over"
                    C.SW_Over = vn.InnerText
                Case "SW_M_R"
                    C.SW_M_R = vn.InnerText

                Case "Use_M_Obstruct"
                    C.Use_M_Obstruct = vn.InnerText
                Case "M_Obstruct"
                    C.M_Obstruct = vn.InnerText
                Case "f"
                    C.f = vn.InnerText
                Case "m"
                    C.m = vn.InnerText

                Case "Use_SizeFactors"
                    C.Use_SizeFactors = vn.InnerText
                Case "DoNotAllowLessThan1"
                    C.DoNotAllowLessThan1 = vn.InnerText

                Case "SW_RebarMatMultiplier"
                    ' CDbl parses using the current culture, so "1.4" written under one culture
                    ' may not parse as 1.4 under another. Text that is not numeric raises an
                    ' exception and stops the read.
                    C.SW_RebarMatMultiplier = CDbl(vn.InnerText)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The strut record is always written with the fixed ID "opts" and three fields. Their names
    ''' match the cases in ReadStrutCostToXML.
    ''' </summary>
    Public Sub WriteStrutCostToXML(ByRef w As XmlWriter, ByRef C As StrutCost, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "opts")
        w.WriteElementString("Steel_C_36", C.Steel_C_36)
        w.WriteElementString("Steel_C_50", C.Steel_C_50)
        w.WriteElementString("INST", C.INST)
        w.WriteEndElement()
    End Sub

    Public Sub ReadStrutCostToXML(ByRef wn As XmlNode, ByRef C As StrutCost)
        ' This follows the same name-matching pattern as the other readers, and fields with no
        ' matching element keep their prior values.
        For Each vn As XmlNode In wn
            Select Case vn.LocalName
                Case "Steel_C_36"
                    C.Steel_C_36 = vn.InnerText
                Case "Steel_C_50"
                    C.Steel_C_50 = vn.InnerText
                Case "INST"
                    C.INST = vn.InnerText
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The slab record is written with the fixed ID "opts". Its eight element names are the ones
    ''' ReadSlabCostFromXML matches.
    ''' </summary>
    Public Sub WriteSlabCostToXML(ByRef w As XmlWriter, ByRef C As SlabCost, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "opts")
        w.WriteElementString("R_MAT", C.R_MAT)
        w.WriteElementString("C_MAT", C.C_MAT)
        w.WriteElementString("Mties", C.Mties)
        w.WriteElementString("R_INST", C.R_INST)
        w.WriteElementString("C_INST", C.C_INST)
        w.WriteElementString("Mtop", C.Mtop)
        w.WriteElementString("Conventional", C.Conventional)
        w.WriteElementString("SW_M", C.SW_M)
        w.WriteEndElement()
    End Sub

    Public Sub ReadSlabCostFromXML(ByRef wn As XmlNode, ByRef C As SlabCost)
        ' Iterating ChildNodes explicitly visits the same children as enumerating the node itself,
        ' as the other readers do.
        For Each vn As XmlNode In wn.ChildNodes
            Select Case vn.LocalName
                Case "R_MAT"
                    C.R_MAT = vn.InnerText
                Case "C_MAT"
                    C.C_MAT = vn.InnerText
                Case "Mties"
                    C.Mties = vn.InnerText

                Case "R_INST"
                    C.R_INST = vn.InnerText
                Case "C_INST"
                    C.C_INST = vn.InnerText
                Case "Mtop"
                    C.Mtop = vn.InnerText
                Case "Conventional"
                    C.Conventional = vn.InnerText
                Case "SW_M"
                    C.SW_M = vn.InnerText
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The wale record is written with the fixed ID "opts" and six fields, including the
    ''' Use_Assume_Weight flag alongside the user-supplied weight W_User.
    ''' </summary>
    Public Sub WriteWaleCostToXML(ByRef w As XmlWriter, ByRef C As WaleCost, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "opts")
        w.WriteElementString("Include", C.Include)
        w.WriteElementString("Cost_MAT_36", C.Cost_MAT_36)
        w.WriteElementString("Cost_MAT_50", C.Cost_MAT_50)
        w.WriteElementString("INST", C.INST)
        w.WriteElementString("Use_Assume_Weight", C.Use_Assume_Weight)
        w.WriteElementString("W_User", C.W_User)
        w.WriteEndElement()
    End Sub

End Module
