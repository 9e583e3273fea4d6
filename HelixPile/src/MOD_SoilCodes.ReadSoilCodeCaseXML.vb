' Fills one SoilCodeCase from an XML element by matching each direct child element's local name to
' a field and copying its value. Plain values are assigned straight from InnerText, and Option
' Strict Off lets Visual Basic convert that text to each field's type at runtime. Nested groups go
' to two helpers: ReadFSrequirementsXML for the recommendation block and ReadAASHTOLoadFactorToXML
' for each load factor element. Names that match no case are skipped, so child order does not
' matter and a repeated element overwrites the earlier one.
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Module MOD_SoilCodes


    ''' <summary>
    ''' S is ByRef so the assignments reach the caller's variable even if SoilCodeCase is a
    ''' structure. Only the three geosynthetic reinforcement fields are reset here; every other
    ''' field keeps whatever S already held when its element is absent, so a reused SoilCodeCase can
    ''' carry values from an earlier read.
    ''' </summary>
    Public Sub ReadSoilCodeCaseXML(ByRef wn As XmlNode, ByRef S As SoilCodeCase)

        ' These defaults hold for input that has no geosynthetic reinforcement elements. For
        ' example, an element with no FS_SoilReinforcementGeo child leaves the flag False and both
        ' factors at 1.0. When the elements are present, the cases near the end of the Select
        ' overwrite these values.
        S.UseSoilReinf_FS_GEO = False
        S.FS_SoilReinforcementGeo = 1.0#
        S.FS_SoilReinforcementGeo_EQ = 1.0#

        ' Only direct children are visited. Text and comment nodes report LocalName values such as
        ' "#text" and "#comment", which match no case and are skipped. LocalName ignores any
        ' namespace prefix, so a prefixed tag still matches.
        For Each wn1 As XmlNode In wn.ChildNodes
            Select Case wn1.LocalName
                ' Name and Description are copied as raw text with no trimming.
                Case "Name" : S.Name = wn1.InnerText
                Case "Description" : S.Description = wn1.InnerText
                ' Partial factors are converted from text at runtime. If a field is numeric or
                ' Boolean and its text cannot be converted, the assignment throws and the rest of
                ' the case is not read.
                Case "F_Fr" : S.F_Fr = wn1.InnerText
                Case "F_C" : S.F_C = wn1.InnerText
                Case "F_Su" : S.F_Su = wn1.InnerText
                Case "F_LV" : S.F_LV = wn1.InnerText
                Case "F_LP" : S.F_LP = wn1.InnerText
                Case "F_LVfavor" : S.F_LVfavor = wn1.InnerText
                Case "F_LPfavor" : S.F_LPfavor = wn1.InnerText
                Case "F_EQ" : S.F_EQ = wn1.InnerText
                Case "F_ANCH_T" : S.F_ANCH_T = wn1.InnerText
                Case "F_ANCH_P" : S.F_ANCH_P = wn1.InnerText
                Case "F_Wall" : S.F_Wall = wn1.InnerText
                Case "F_gSTAB" : S.F_gSTAB = wn1.InnerText
                Case "F_gDSTAB" : S.F_gDSTAB = wn1.InnerText
                Case "F_RES" : S.F_RES = wn1.InnerText
                Case "F_WaterDR" : S.F_WaterDR = wn1.InnerText
                Case "F_WaterRES" : S.F_WaterRES = wn1.InnerText
                Case "F_HYDgSTAB" : S.F_HYDgSTAB = wn1.InnerText
                Case "F_HYDgDST" : S.F_HYDgDST = wn1.InnerText
                Case "F_DriveEarth" : S.F_DriveEarth = wn1.InnerText
                ' These switches and the multiplier mode control whether factors from this case
                ' are applied in the wall, FEM and LEM analyses. They are stored as read, with no
                ' cross-check against the factors above.
                Case "UseWallFS" : S.UseWallFS = wn1.InnerText
                Case "UseGlobalMultiplierInParatie" : S.UseGlobalMultiplierInParatie = wn1.InnerText
                Case "UseGlobalMultiplierInLEM" : S.UseGlobalMultiplierInLEM = wn1.InnerText
                Case "FEM_GlobalMultiplierMode" : S.FEM_GlobalMultiplierMode = wn1.InnerText
                Case "FS_EffectActionsLEM" : S.FS_EffectActionsLEM = wn1.InnerText

                Case "AllowFSgeoUSER" : S.AllowFSgeoUSER = wn1.InnerText
                Case "IsService" : S.IsService = wn1.InnerText

                ' Skin friction factor for piles. The nail-specific skin and strength factors
                ' below are read separately, so nail values never fall back to these.
                Case "F_Qskin" : S.F_Qskin = wn1.InnerText

                Case "F_QskinNails" : S.F_QskinNails = wn1.InnerText
                Case "F_QskinNailsTests" : S.F_QskinNailsTests = wn1.InnerText
                Case "F_FrNailM" : S.F_FrNailM = wn1.InnerText
                Case "F_CnailM" : S.F_CnailM = wn1.InnerText
                Case "F_SuNailM" : S.F_SuNailM = wn1.InnerText


                ' Pile, helical and foundation resistance factors are read independently, and no
                ' combination rule is applied while reading.
                Case "F_PL" : S.F_PL = wn1.InnerText
                Case "F_EksB" : S.F_EksB = wn1.InnerText
                Case "RcombPiles" : S.RcombPiles = wn1.InnerText
                Case "RcombHelical" : S.RcombHelical = wn1.InnerText
                Case "F_Slope" : S.F_Slope = wn1.InnerText
                Case "F_Bearing" : S.F_Bearing = wn1.InnerText
                Case "F_BearingMSE" : S.F_BearingMSE = wn1.InnerText
                Case "F_Sliding" : S.F_Sliding = wn1.InnerText

                ' The custom gravity wall flag and its four factors are stored side by side. Each
                ' factor is read whether or not the flag is set.
                Case "UseCustomGravityWallFactors" : S.UseCustomGravityWallFactors = wn1.InnerText
                Case "F_gWall_Bearing" : S.F_gWall_Bearing = wn1.InnerText
                Case "F_gWall_Sliding" : S.F_gWall_Sliding = wn1.InnerText
                Case "F_gBackFill_Bearing" : S.F_gBackFill_Bearing = wn1.InnerText
                Case "F_gBackFill_Sliding" : S.F_gBackFill_Sliding = wn1.InnerText

                ' The slope-use flags and the linked slope case are read as stored. No link is
                ' resolved here.
                Case "UseOnlyInSlope" : S.UseOnlyInSlope = wn1.InnerText
                Case "UseInSlope" : S.UseInSlope = wn1.InnerText
                Case "LinkCaseToSpecificSlopeCase" : S.LinkCaseToSpecificSlopeCase = wn1.InnerText
                Case "SlopeLinkCase" : S.SlopeLinkCase = wn1.InnerText


                ' Each Use... flag is read alongside its factor, so a factor loaded while its flag
                ' is false stays in S.
                Case "UseFS_STR_Nails" : S.UseFS_STR_Nails = wn1.InnerText
                Case "FS_STR_NAILS" : S.FS_STR_NAILS = wn1.InnerText
                Case "UseCustomFS_DriveActive" : S.UseCustomFS_DriveActive = wn1.InnerText
                Case "FS_DriveActive" : S.FS_DriveActive = wn1.InnerText
                Case "UseCustomFS_DriveAtRest" : S.UseCustomFS_DriveAtRest = wn1.InnerText
                Case "FS_DriveAtRest" : S.FS_DriveAtRest = wn1.InnerText


                ' The minimum required slope factors are indexed by the numeric suffix in their
                ' tag, from 0 (general) to 5 (extreme water). The tags must match exactly.
                Case "HasFSslopeRequirements" : S.HasFSslopeRequirements = wn1.InnerText
                Case "FS_SlopeMinRequired_0General" : S.FS_SlopeMinRequired_0General = wn1.InnerText
                Case "FS_SlopeMinRequired_1Excavate" : S.FS_SlopeMinRequired_1Excavate = wn1.InnerText
                Case "FS_SlopeMinRequired_2Temporary" : S.FS_SlopeMinRequired_2Temporary = wn1.InnerText
                Case "FS_SlopeMinRequired_3Permanent" : S.FS_SlopeMinRequired_3Permanent = wn1.InnerText
                Case "FS_SlopeMinRequired_4ExtremeEQK" : S.FS_SlopeMinRequired_4ExtremeEQK = wn1.InnerText
                Case "FS_SlopeMinRequired_5ExtremeWater" : S.FS_SlopeMinRequired_5ExtremeWater = wn1.InnerText

                ' Static and seismic factors come in pairs for each reinforcement type: steel
                ' strip, steel grid and geosynthetics.
                Case "UseSoilReinf_FS" : S.UseSoilReinf_FS = wn1.InnerText
                Case "FS_SteelStrip_Static" : S.FS_SteelStrip_Static = wn1.InnerText
                Case "FS_SteelStrip_Eq" : S.FS_SteelStrip_Eq = wn1.InnerText
                Case "FS_SteelGrid_Static" : S.FS_SteelGrid_Static = wn1.InnerText
                Case "FS_SteelGrid_Eq" : S.FS_SteelGrid_Eq = wn1.InnerText
                Case "FS_Geosynthetics_Static" : S.FS_Geosynthetics_Static = wn1.InnerText
                Case "FS_Geosynthetics_Eq" : S.FS_Geosynthetics_Eq = wn1.InnerText


                ' These facing and tieback options are stored as read; their meaning applies only
                ' later, in the analysis.
                Case "DivideRatEnd" : S.DivideRatEnd = wn1.InnerText
                Case "UseFS_STR_SoinNailFacing" : S.UseFS_STR_SoinNailFacing = wn1.InnerText
                Case "FS_STR_SoilNailFacing" : S.FS_STR_SoilNailFacing = wn1.InnerText
                Case "FS_STR_SoilNailFacingPermanent" : S.FS_STR_SoilNailFacingPermanent = wn1.InnerText

                Case "DoNotUseNetWaterMethod" : S.DoNotUseNetWaterMethod = wn1.InnerText
                Case "UseSlopeFactorForTiebackShear" : S.UseSlopeFactorForTiebackShear = wn1.InnerText
                Case "SlopeFactorForTiebackShear" : S.SlopeFactorForTiebackShear = wn1.InnerText
                Case "IgnoreNormalTiebackAtWall" : S.IgnoreNormalTiebackAtWall = wn1.InnerText

                Case "HasFSrecommendations" : S.HasFSrecommendations = wn1.InnerText

                ' Unlike the load factor cases, this passes only the child list, so the helper
                ' receives the nested nodes and never the FSrecommend element itself.
                Case "FSrecommend" : ReadFSrequirementsXML(wn1.ChildNodes, S.FSrecommend)

                ' Both flags are stored as read. The load factor elements below are read whether
                ' or not the flags are set.
                Case "UseExtendedAASHTOdefinitions" : S.UseExtendedAASHTOdefinitions = wn1.InnerText
                Case "HasExtendedBS_6349_definitions" : S.HasExtendedBS_6349_definitions = wn1.InnerText

                ' Each load factor element is passed whole to ReadAASHTOLoadFactorToXML, which
                ' fills the matching member of S from the element's own children.
                Case "FS_DeadLoad" : ReadAASHTOLoadFactorToXML(wn1, S.FS_DeadLoad)
                Case "FS_LiveLoad" : ReadAASHTOLoadFactorToXML(wn1, S.FS_LiveLoad)
                Case "FS_EQ" : ReadAASHTOLoadFactorToXML(wn1, S.FS_EQ)
                Case "FS_CR" : ReadAASHTOLoadFactorToXML(wn1, S.FS_CR)
                Case "FS_DW" : ReadAASHTOLoadFactorToXML(wn1, S.FS_DW)
                Case "FS_DDRAG" : ReadAASHTOLoadFactorToXML(wn1, S.FS_DDRAG)
                Case "FS_EH" : ReadAASHTOLoadFactorToXML(wn1, S.FS_EH)
                Case "FS_EL" : ReadAASHTOLoadFactorToXML(wn1, S.FS_EL)
                Case "FS_ES" : ReadAASHTOLoadFactorToXML(wn1, S.FS_ES)
                Case "FS_EV" : ReadAASHTOLoadFactorToXML(wn1, S.FS_EV)
                Case "FS_PS" : ReadAASHTOLoadFactorToXML(wn1, S.FS_PS)
                Case "FS_SH" : ReadAASHTOLoadFactorToXML(wn1, S.FS_SH)
                Case "FS_BR" : ReadAASHTOLoadFactorToXML(wn1, S.FS_BR)
                Case "FS_CE" : ReadAASHTOLoadFactorToXML(wn1, S.FS_CE)
                Case "FS_CT" : ReadAASHTOLoadFactorToXML(wn1, S.FS_CT)
                Case "FS_CV" : ReadAASHTOLoadFactorToXML(wn1, S.FS_CV)
                Case "FS_FR" : ReadAASHTOLoadFactorToXML(wn1, S.FS_FR)
                ' The tag matched here is "FC_IC" while the field is FS_IC, so data reaches FS_IC
                ' only under that exact tag; an element named "FS_IC" matches no case and is
                ' skipped.
                Case "FC_IC" : ReadAASHTOLoadFactorToXML(wn1, S.FS_IC)
                Case "FS_IM" : ReadAASHTOLoadFactorToXML(wn1, S.FS_IM)
                Case "FS_LS" : ReadAASHTOLoadFactorToXML(wn1, S.FS_LS)
                Case "FS_PL" : ReadAASHTOLoadFactorToXML(wn1, S.FS_PL)
                Case "FS_SE" : ReadAASHTOLoadFactorToXML(wn1, S.FS_SE)
                Case "FS_TG" : ReadAASHTOLoadFactorToXML(wn1, S.FS_TG)
                Case "FS_TU" : ReadAASHTOLoadFactorToXML(wn1, S.FS_TU)
                Case "FS_WA" : ReadAASHTOLoadFactorToXML(wn1, S.FS_WA)
                Case "FS_WL" : ReadAASHTOLoadFactorToXML(wn1, S.FS_WL)
                Case "FS_WS" : ReadAASHTOLoadFactorToXML(wn1, S.FS_WS)
                Case "FS_WT" : ReadAASHTOLoadFactorToXML(wn1, S.FS_WT)
                Case "FS_WV" : ReadAASHTOLoadFactorToXML(wn1, S.FS_WV)
                Case "FS_FA_T" : ReadAASHTOLoadFactorToXML(wn1, S.FS_FA_T)
                Case "FS_FA_C" : ReadAASHTOLoadFactorToXML(wn1, S.FS_FA_C)
                Case "FS_FA_L" : ReadAASHTOLoadFactorToXML(wn1, S.FS_FA_L)
                Case "FS_FA_B" : ReadAASHTOLoadFactorToXML(wn1, S.FS_FA_B)
                Case "FS_BT_D" : ReadAASHTOLoadFactorToXML(wn1, S.FS_BT_D)
                Case "FS_MR" : ReadAASHTOLoadFactorToXML(wn1, S.FS_MR)
                Case "FS_MR_E" : ReadAASHTOLoadFactorToXML(wn1, S.FS_MR_E)
                Case "FS_TH" : ReadAASHTOLoadFactorToXML(wn1, S.FS_TH)
                Case "FS_SNOW" : ReadAASHTOLoadFactorToXML(wn1, S.FS_SNOW)
                Case "FS_CRANE_DL" : ReadAASHTOLoadFactorToXML(wn1, S.FS_CRANE_DL)
                Case "FS_CRANE_LL" : ReadAASHTOLoadFactorToXML(wn1, S.FS_CRANE_LL)

                ' These three cases replace the defaults set before the loop.
                Case "UseSoilReinf_FS_GEO" : S.UseSoilReinf_FS_GEO = wn1.InnerText
                Case "FS_SoilReinforcementGeo" : S.FS_SoilReinforcementGeo = wn1.InnerText
                Case "FS_SoilReinforcementGeo_EQ" : S.FS_SoilReinforcementGeo_EQ = wn1.InnerText

                Case "HasAccidentalEC7" : S.HasAccidentalEC7 = wn1.InnerText
                ' The tag is all upper case while the field is FS_AccidentalEC7, so the writer
                ' must emit exactly "FS_ACCIDENTALEC7" for the value to load.
                Case "FS_ACCIDENTALEC7" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AccidentalEC7)

                ' The flood and overstress flags are read next to their values, and each value is
                ' stored even when its flag is false.
                Case "HasFloodFactor" : S.HasFloodFactor = wn1.InnerText
                Case "FS_FLOOD_COASTAL" : ReadAASHTOLoadFactorToXML(wn1, S.FS_FLOOD_COASTAL)
                Case "FS_FLOOD_NONCOASTAL" : ReadAASHTOLoadFactorToXML(wn1, S.FS_FLOOD_NONCOASTAL)
                Case "HasOverstress" : S.HasOverstress = wn1.InnerText
                Case "Overstress" : S.Overstress = wn1.InnerText

                ' This option is copied by the same text conversion as the other plain values.
                Case "RiskBasedMethodForPileCapacity" : S.RiskBasedMethodForPileCapacity = wn1.InnerText

                ' Every AS1170 load category uses the same load factor reader as the AASHTO
                ' entries, so all these members share one layout.
                Case "HasAS1170Factors" : S.HasAS1170Factors = wn1.InnerText
                Case "FS_AS1170_FLOORS_DISTRIBUTED" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_FLOORS_DISTRIBUTED)
                Case "FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_FLOORS_DISTRIBUTED_STORAGE_OTHER)
                Case "FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_ROOFS_DISTRIBUTED_USED_FLOOR_ACT)
                Case "FS_AS1170_ROOFS_DISTRIBUTED_OTHER" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_ROOFS_DISTRIBUTED_OTHER)
                Case "FS_AS1170_FLOORS_CONCENTRATED" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_FLOORS_CONCENTRATED)
                Case "FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_FLOORS_CONCENTRATED_DOMESTIC)
                Case "FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_ROOFS_CONCENTRATED_USED_FLOOR_ACT)
                Case "FS_AS1170_ROOFS_CONCENTRATED_OTHER" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_ROOFS_CONCENTRATED_OTHER)
                Case "FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_ROOFS_CONCENTRATED_BALLUSTRADES)
                Case "FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT" : ReadAASHTOLoadFactorToXML(wn1, S.FS_AS1170_LONG_TERM_MACHINE_TARE_WEIGHT)
            End Select
        Next

    End Sub


End Module
