' Serialises one soil code case to XML through a caller-supplied XmlWriter, producing a single
' SoilCodeCase element that holds one child element per setting, in a fixed order. Grouped load
' factors are handed to WriteAASHTOLoadFactorToXML, which writes each one as a small nested
' element with a maximum and a minimum value. The recommendation block is handed to
' WriteFSrequirementsToXML. The caller owns the writer and must open the document and close it.
' Each call here leaves the writer balanced, with every element it opened closed again.
Option Explicit On
Imports DevExpress.XtraPrinting.Native.WebClientUIControl
Imports DeepEx

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Writes the case as one self-contained element, so the caller can call it once per case in a
    ''' loop. The ID comes from the caller, not from S, so the caller decides how cases are told
    ''' apart in the file. Passing Nothing for S fails at the first property read, after the opening
    ''' tag has already been written.
    ''' </summary>
    Public Sub WriteSoilCodeCaseToXML(ByRef w As Xml.XmlWriter, ByRef S As SoilCodeCase, ByRef ID As String)
        w.WriteStartElement("SoilCodeCase")
        ' The attribute must be written straight after WriteStartElement and before any child
        ' element. Once content has been written, XmlWriter no longer accepts attributes on this
        ' element and throws.
        w.WriteAttributeString("ID", ID)
        ' Values that are not already strings are turned into text by Visual Basic's implicit
        ' conversion. Booleans and numbers therefore appear in the file as their converted text,
        ' and whatever reads them back must parse that form. A Nothing string gives an empty
        ' element.
        w.WriteElementString("Name", S.Name)
        w.WriteElementString("Description", S.Description)

        ' The order of these writes sets the order of elements in the output. Moving, inserting or
        ' removing a line changes the file layout that existing files were written with.
        w.WriteElementString("F_Fr", S.F_Fr)
        w.WriteElementString("F_C", S.F_C)
        w.WriteElementString("F_Su", S.F_Su)
        w.WriteElementString("F_LV", S.F_LV)
        w.WriteElementString("F_LP", S.F_LP)
        w.WriteElementString("F_LVfavor", S.F_LVfavor)
        w.WriteElementString("F_LPfavor", S.F_LPfavor)
        w.WriteElementString("F_EQ", S.F_EQ)
        w.WriteElementString("F_ANCH_T", S.F_ANCH_T)
        w.WriteElementString("F_ANCH_P", S.F_ANCH_P)
        w.WriteElementString("F_Wall", S.F_Wall)
        w.WriteElementString("F_gSTAB", S.F_gSTAB)
        w.WriteElementString("F_gDSTAB", S.F_gDSTAB)
        w.WriteElementString("F_RES", S.F_RES)

        w.WriteElementString("F_WaterDR", S.F_WaterDR)
        w.WriteElementString("F_WaterRES", S.F_WaterRES)
        w.WriteElementString("F_HYDgSTAB", S.F_HYDgSTAB)
        w.WriteElementString("F_HYDgDST", S.F_HYDgDST)
        w.WriteElementString("F_DriveEarth", S.F_DriveEarth)
        ' Switches and mode values sit among the numeric factors. Each one is written
        ' unconditionally, like every other field in this method.
        w.WriteElementString("UseWallFS", S.UseWallFS)
        w.WriteElementString("UseGlobalMultiplierInParatie", S.UseGlobalMultiplierInParatie)
        w.WriteElementString("UseGlobalMultiplierInLEM", S.UseGlobalMultiplierInLEM)
        w.WriteElementString("FEM_GlobalMultiplierMode", S.FEM_GlobalMultiplierMode)
        w.WriteElementString("FS_EffectActionsLEM", S.FS_EffectActionsLEM)
        w.WriteElementString("AllowFSgeoUSER", S.AllowFSgeoUSER)
        w.WriteElementString("IsService", S.IsService)

        ' Factors are grouped by blank lines only for reading. Nothing in the output marks the
        ' groups, and the elements follow each other as siblings.
        w.WriteElementString("F_Qskin", S.F_Qskin)
        w.WriteElementString("F_QskinNails", S.F_QskinNails)
        w.WriteElementString("F_QskinNailsTests", S.F_QskinNailsTests)

        w.WriteElementString("F_FrNailM", S.F_FrNailM)
        w.WriteElementString("F_CnailM", S.F_CnailM)
        w.WriteElementString("F_SuNailM", S.F_SuNailM)

        w.WriteElementString("F_PL", S.F_PL)
        w.WriteElementString("F_EksB", S.F_EksB)
        w.WriteElementString("RcombPiles", S.RcombPiles)

        w.WriteElementString("RcombHelical", S.RcombHelical)

        w.WriteElementString("F_Slope", S.F_Slope)

        w.WriteElementString("F_Bearing", S.F_Bearing)
        w.WriteElementString("F_Sliding", S.F_Sliding)
        w.WriteElementString("F_BearingMSE", S.F_BearingMSE)
        w.WriteElementString("UseCustomGravityWallFactors", S.UseCustomGravityWallFactors)
        w.WriteElementString("F_gWall_Bearing", S.F_gWall_Bearing)
        w.WriteElementString("F_gWall_Sliding", S.F_gWall_Sliding)
        w.WriteElementString("F_gBackFill_Bearing", S.F_gBackFill_Bearing)
        w.WriteElementString("F_gBackFill_Sliding", S.F_gBackFill_Sliding)
        w.WriteElementString("UseOnlyInSlope", S.UseOnlyInSlope)
        w.WriteElementString("UseInSlope", S.UseInSlope)

        w.WriteElementString("LinkCaseToSpecificSlopeCase", S.LinkCaseToSpecificSlopeCase)
        w.WriteElementString("SlopeLinkCase", S.SlopeLinkCase)

        ' A Use flag and its value are both written whatever the flag holds. Every case therefore
        ' carries the same set of elements, and the flag only tells a reader whether to apply the
        ' value.
        w.WriteElementString("UseFS_STR_Nails", S.UseFS_STR_Nails)
        w.WriteElementString("FS_STR_NAILS", S.FS_STR_NAILS)

        w.WriteElementString("UseCustomFS_DriveActive", S.UseCustomFS_DriveActive)
        w.WriteElementString("FS_DriveActive", S.FS_DriveActive)

        w.WriteElementString("UseCustomFS_DriveAtRest", S.UseCustomFS_DriveAtRest)
        w.WriteElementString("FS_DriveAtRest", S.FS_DriveAtRest)

        ' The flag is followed by six minimum values whose suffixes number them from 0 to 5. All
        ' six are always present.
        w.WriteElementString("HasFSslopeRequirements", S.HasFSslopeRequirements)
        w.WriteElementString("FS_SlopeMinRequired_0General", S.FS_SlopeMinRequired_0General)
        w.WriteElementString("FS_SlopeMinRequired_1Excavate", S.FS_SlopeMinRequired_1Excavate)
        w.WriteElementString("FS_SlopeMinRequired_2Temporary", S.FS_SlopeMinRequired_2Temporary)
        w.WriteElementString("FS_SlopeMinRequired_3Permanent", S.FS_SlopeMinRequired_3Permanent)
        w.WriteElementString("FS_SlopeMinRequired_4ExtremeEQK", S.FS_SlopeMinRequired_4ExtremeEQK)
        w.WriteElementString("FS_SlopeMinRequired_5ExtremeWater", S.FS_SlopeMinRequired_5ExtremeWater)

        w.WriteElementString("UseSoilReinf_FS", S.UseSoilReinf_FS)
        w.WriteElementString("FS_SteelStrip_Static", S.FS_SteelStrip_Static)
        w.WriteElementString("FS_SteelStrip_Eq", S.FS_SteelStrip_Eq)
        w.WriteElementString("FS_SteelGrid_Static", S.FS_SteelGrid_Static)
        w.WriteElementString("FS_SteelGrid_Eq", S.FS_SteelGrid_Eq)
        w.WriteElementString("FS_Geosynthetics_Static", S.FS_Geosynthetics_Static)
        w.WriteElementString("FS_Geosynthetics_Eq", S.FS_Geosynthetics_Eq)

        w.WriteElementString("DivideRatEnd", S.DivideRatEnd)

        w.WriteElementString("UseFS_STR_SoinNailFacing", S.UseFS_STR_SoinNailFacing)
        w.WriteElementString("FS_STR_SoilNailFacing", S.FS_STR_SoilNailFacing)
        w.WriteElementString("FS_STR_SoilNailFacingPermanent", S.FS_STR_SoilNailFacingPermanent)

        ' Each setting in this group is a single flat element, unlike the nested factor elements
        ' further down.
        w.WriteElementString("DoNotUseNetWaterMethod", S.DoNotUseNetWaterMethod)
        w.WriteElementString("UseSlopeFactorForTiebackShear", S.UseSlopeFactorForTiebackShear)
        w.WriteElementString("SlopeFactorForTiebackShear", S.SlopeFactorForTiebackShear)
        w.WriteElementString("IgnoreNormalTiebackAtWall", S.IgnoreNormalTiebackAtWall)

        ' The flag is written as a plain element. The block it refers to is then written by
        ' WriteFSrequirementsToXML with the element name and a second text argument, whatever the
        ' flag holds.
        w.WriteElementString("HasFSrecommendations", S.HasFSrecommendations)
        WriteFSrequirementsToXML(w, S.FSrecommend, "FSrecommend", "min vals")


        w.WriteElementString("UseExtendedAASHTOdefinitions", S.UseExtendedAASHTOdefinitions)
        w.WriteElementString("HasExtendedBS_6349_definitions", S.HasExtendedBS_6349_definitions)

        ' From here on most factors are pairs of values. Each pair becomes a nested element named
        ' by the third argument, and that name, not the property name, is what appears in the
        ' file.
        WriteAASHTOLoadFactorToXML(w, S.FS_DeadLoad, "FS_DeadLoad")
        WriteAASHTOLoadFactorToXML(w, S.FS_LiveLoad, "FS_LiveLoad")
        WriteAASHTOLoadFactorToXML(w, S.FS_EQ, "FS_EQ")
        WriteAASHTOLoadFactorToXML(w, S.FS_CR, "FS_CR")
        WriteAASHTOLoadFactorToXML(w, S.FS_DW, "FS_DW")
        WriteAASHTOLoadFactorToXML(w, S.FS_DDRAG, "FS_DDRAG")
        WriteAASHTOLoadFactorToXML(w, S.FS_EH, "FS_EH")
        WriteAASHTOLoadFactorToXML(w, S.FS_EL, "FS_EL")
        WriteAASHTOLoadFactorToXML(w, S.FS_ES, "FS_ES")
        WriteAASHTOLoadFactorToXML(w, S.FS_EV, "FS_EV")
        WriteAASHTOLoadFactorToXML(w, S.FS_PS, "FS_PS")
        WriteAASHTOLoadFactorToXML(w, S.FS_SH, "FS_SH")
        WriteAASHTOLoadFactorToXML(w, S.FS_BR, "FS_BR")
        WriteAASHTOLoadFactorToXML(w, S.FS_CE, "FS_CE")
        WriteAASHTOLoadFactorToXML(w, S.FS_CT, "FS_CT")
        WriteAASHTOLoadFactorToXML(w, S.FS_CV, "FS_CV")
        WriteAASHTOLoadFactorToXML(w, S.FS_FR, "FS_FR")
        WriteAASHTOLoadFactorToXML(w, S.FS_IC, "FC_IC")
        WriteAASHTOLoadFactorToXML(w, S.FS_IM, "FS_IM")
        WriteAASHTOLoadFactorToXML(w, S.FS_LS, "FS_LS")
        WriteAASHTOLoadFactorToXML(w, S.FS_PL, "FS_PL")
        WriteAASHTOLoadFactorToXML(w, S.FS_SE, "FS_SE")
        WriteAASHTOLoadFactorToXML(w, S.FS_TG, "FS_TG")
        WriteAASHTOLoadFactorToXML(w, S.FS_TU, "FS_TU")
        WriteAASHTOLoadFactorToXML(w, S.FS_WA, "FS_WA")
        WriteAASHTOLoadFactorToXML(w, S.FS_WL, "FS_WL")
        WriteAASHTOLoadFactorToXML(w, S.FS_WS, "FS_WS")

        w.WriteElementString("HasExtendedBS_6349_definitions", S.HasExtendedBS_6349_definitions)
        ' These calls continue the same nested-factor pattern. Each one adds one more element with
        ' its own tag name.
        WriteAASHTOLoadFactorToXML(w, S.FS_WT, "FS_WT")
        WriteAASHTOLoadFactorToXML(w, S.FS_WV, "FS_WV")
        WriteAASHTOLoadFactorToXML(w, S.FS_FA_T, "FS_FA_T")
        WriteAASHTOLoadFactorToXML(w, S.FS_FA_C, "FS_FA_C")
        WriteAASHTOLoadFactorToXML(w, S.FS_FA_L, "FS_FA_L")
        WriteAASHTOLoadFactorToXML(w, S.FS_FA_B, "FS_FA_B")
        WriteAASHTOLoadFactorToXML(w, S.FS_BT_D, "FS_BT_D")

        WriteAASHTOLoadFactorToXML(w, S.FS_MR, "FS_MR")
        WriteAASHTOLoadFactorToXML(w, S.FS_MR_E, "FS_MR_E")
        WriteAASHTOLoadFactorToXML(w, S.FS_TH, "FS_TH")
        WriteAASHTOLoadFactorToXML(w, S.FS_SNOW, "FS_SNOW")
        WriteAASHTOLoadFactorToXML(w, S.FS_CRANE_DL, "FS_CRANE_DL")
        WriteAASHTOLoadFactorToXML(w, S.FS_CRANE_LL, "FS_CRANE_LL")

        ' Flat elements resume here, between the groups of nested factor elements.
        w.WriteElementString("UseSoilReinf_FS_GEO", S.UseSoilReinf_FS_GEO)
        w.WriteElementString("FS_SoilReinforcementGeo", S.FS_SoilReinforcementGeo)
        w.WriteElementString("FS_SoilReinforcementGeo_EQ", S.FS_SoilReinforcementGeo_EQ)

        ' Each optional factor family is written as its Has flag, followed by its nested factor
        ' elements. Both are always written.
        w.WriteElementString("HasAccidentalEC7", S.HasAccidentalEC7)
        WriteAASHTOLoadFactorToXML(w, S.FS_AccidentalEC7, "FS_ACCIDENTALEC7")

        w.WriteElementString("HasFloodFactor", S.HasFloodFactor)
        WriteAASHTOLoadFactorToXML(w, S.FS_FLOOD_COASTAL, "FS_FLOOD_COASTAL")
        WriteAASHTOLoadFactorToXML(w, S.FS_FLOOD_NONCOASTAL, "FS_FLOOD_NONCOASTAL")

        ' The overstress setting is a flag plus a single value, written flat.
        w.WriteElementString("HasOverstress", S.HasOverstress)
        w.WriteElementString("Overstress", S.Overstress)

        w.WriteElementString("RiskBasedMethodForPileCapacity", S.RiskBasedMethodForPileCapacity)

        ' The AS1170 group is a flag followed by ten nested factor elements. Blank lines split
        ' them into distributed, concentrated and long-term loads.
        w.WriteElementString("HasAS1170Factors", S.HasAS1170Factors)
        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_FLOORS_DISTRIBUTED, "FS_AS1170_FLOORS_DISTRIBUTED")
        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER, "FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER")
        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT, "FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT")
        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER, "FS_AS1170_ROOFS_DISTRIBUTED_OTHER")

        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_FLOORS_CONCENTRATED, "FS_AS1170_FLOORS_CONCENTRATED")
        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC, "FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC")
        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT, "FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT")
        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_ROOFS_CONCENTRATED_OTHER, "FS_AS1170_ROOFS_CONCENTRATED_OTHER")
        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES, "FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES")

        WriteAASHTOLoadFactorToXML(w, S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT, "FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT")

        ' This closes the SoilCodeCase element opened at the top. Without it, the next case
        ' written by the caller would be nested inside this one.
        w.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Writes one factor pair as an element named GENNAME, with ValMax and ValMin as children, in
    ''' that order. GENNAME must be a valid XML name, or the writer throws.
    ''' </summary>
    Public Sub WriteAASHTOLoadFactorToXML(ByRef w As Xml.XmlWriter, ByRef F As AASHTO_LoadFactor, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        ' Every factor element carries the same ID value. The element name is therefore the only
        ' thing that tells one factor from another.
        w.WriteAttributeString("ID", "factors")
        w.WriteElementString("ValMax", F.ValMax)
        w.WriteElementString("ValMin", F.ValMin)
        w.WriteEndElement()
    End Sub
End Module
