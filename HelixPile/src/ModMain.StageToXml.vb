' Serializes one analysis stage into a single "Stage" XML element carrying the given ID as an
' attribute. Each scalar setting is written as its own child element, then nested data is handed
' to its own writer: the code list, surface points, helical settings, water, waves, flood and
' uplift pressure. The caller supplies an XmlWriter already positioned where an element may start.
' The method opens and closes exactly one element, so it can be called once per stage in sequence.
Imports OpenTK
Imports DevExpress.Utils.Frames
Imports DevExpress.Office.Utils
Imports DevExpress.XtraExport.Xls
Imports MathNet.Numerics

Partial Module ModMain

    ''' <summary>
    ''' Neither parameter is reassigned here, so ByRef has no visible effect. ID is used twice: as
    ''' the Stage attribute and, with a "Stage" prefix, as the tag passed to the surface-point
    ''' writer.
    ''' </summary>
    Public Sub StageToXML(ByRef x As System.Xml.XmlWriter, ByRef S As MOD_StageClass.Stage, ByRef ID As String)

        ' Opens the element that the WriteEndElement at the end closes. If any nested writer below
        ' throws, the element is left open in the writer.
        x.WriteStartElement("Stage")
        x.WriteAttributeString("ID", ID)

        'Data
        x.WriteElementString("Name", S.Name)
        ' Non-string values such as flags and numbers reach WriteElementString through Visual
        ' Basic implicit conversion to text. A reader must parse them back with matching types.
        x.WriteElementString("Converge", S.Converge)
        x.WriteElementString("DR_Side", S.DR_Side)
        x.WriteElementString("UseConventional", S.UseConventional)
        x.WriteElementString("UseSprings", S.UseSprings)
        x.WriteElementString("SpringIsCalculated", S.SpringIsCalculated)
        x.WriteElementString("UseFE", S.UseFE)
        x.WriteElementString("Drive_Ka", S.Drive_Ka)
        x.WriteElementString("Drive_Ko", S.Drive_Ko)
        x.WriteElementString("Drive_Peck", S.Drive_Peck)
        x.WriteElementString("Drive_KaTrapezoid", S.Drive_KaTrapezoid)
        x.WriteElementString("Drive_Ka_Mult", S.Drive_Ka_Mult)
        x.WriteElementString("Drive_Ka_Htri", S.Drive_Ka_Htri)
        x.WriteElementString("Drive_Ka_HtriBot", S.Drive_Ka_HtriBot)
        x.WriteElementString("Drive_Zero_BelowSubgrade", S.Drive_Zero_BelowSubgrade)
        x.WriteElementString("Drive_Custom", S.Drive_Custom)
        x.WriteElementString("Drive_TwoStep_Rect", S.Drive_TwoStep_Rect)
        x.WriteElementString("Drive_TwoStep_RM1", S.Drive_TwoStep_RM1)
        x.WriteElementString("Drive_TwoStep_RM2", S.Drive_TwoStep_RM2)
        x.WriteElementString("Drive_ForceKaBelowSubgrade", S.Drive_ForceKaBelowSubgrade)
        x.WriteElementString("Drive_FHWA", S.Drive_FHWA)
        x.WriteElementString("Resist_Ko", S.Resist_Ko)
        x.WriteElementString("Resist_Kp", S.Resist_Kp)
        x.WriteElementString("Resist_Ko_Custom", S.Resist_Ko_Custom)
        x.WriteElementString("Resist_Ko_M", S.Resist_Ko_M)
        x.WriteElementString("Resist_KpDIV", S.Resist_KpDIV)
        x.WriteElementString("Resist_KpMult", S.Resist_KpMult)
        x.WriteElementString("Resist_UseCaquot", S.Resist_UseCaquot)
        x.WriteElementString("Resist_CaquotEquation", S.Resist_CaquotEquation)
        x.WriteElementString("Resist_UseLancellotta", S.Resist_UseLancellotta)
        x.WriteElementString("FreeEarth", S.FreeEarth)
        x.WriteElementString("FixedEarth", S.FixedEarth)
        x.WriteElementString("Multi_Auto", S.Multi_Auto)
        x.WriteElementString("Multi_Fixed", S.Multi_Fixed)
        ' The element name is written exactly as the property is spelled, so a reader must look
        ' for this same spelling.
        x.WriteElementString("Mutli_PreviousDx", S.Mutli_PreviousDx)
        x.WriteElementString("Multi_DistributeF", S.Multi_DistributeF)
        x.WriteElementString("Use_FS_ROT", S.Use_FS_ROT)
        x.WriteElementString("Use_FS_PAS", S.Use_FS_PAS)
        x.WriteElementString("Use_FS_Embed", S.Use_FS_Embed)
        x.WriteElementString("UseNetWaterForceMethod", S.UseNetWaterForceMethod)
        x.WriteElementString("UseWallFRA", S.UseWallFRA)
        x.WriteElementString("UseWallFRP", S.UseWallFRP)
        x.WriteElementString("UseWallKaC", S.UseWallKaC)
        x.WriteElementString("UseWallKpC", S.UseWallKpC)
        x.WriteElementString("UseWallAxial", S.UseWallAxial)
        x.WriteElementString("UseWallFS", S.UseWallFS)
        x.WriteElementString("FS_STR_Wall", S.FS_STR_Wall)
        x.WriteElementString("OptionStoreIntermediateSlopes", S.OptionStoreIntermediateSlopes)

        ' Dates are stored as OLE Automation numbers, counting days from the OLE base date with
        ' the time as a fraction, so noon adds 0.5. A reader restores them with
        ' DateTime.FromOADate.
        x.WriteElementString("Stage_StartDate", S.Stage_StartDate.ToOADate)
        x.WriteElementString("Stage_EndDate", S.Stage_EndDate.ToOADate)
        x.WriteElementString("Stage_Overlap", S.Stage_Overlap)
        x.WriteElementString("Stage_Duration", S.Stage_Duration)
        x.WriteElementString("Calculate_BasalFS", S.Calculate_BasalFS)
        x.WriteElementString("FS_BasalStability", S.FS_BasalStability)
        x.WriteElementString("Clough_Calculate", S.Clough_Calculate)
        x.WriteElementString("Clough_Factors", S.Clough_Factors)
        x.WriteElementString("UndrainedAnalysis", S.UndrainedAnalysis)

        x.WriteElementString("SoilCode_Use", S.SoilCode_Use)
        x.WriteElementString("SoilCode_Index", S.SoilCode_Index)
        x.WriteElementString("SoilCode_Case", S.SoilCode_Case)
        x.WriteElementString("STRIP_BETA", S.STRIP_BETA)
        x.WriteElementString("mClay", S.mClay)
        x.WriteElementString("mElasticLoads", S.mElasticLoads)
        x.WriteElementString("Use50PerCentLimitStiffProfiles", S.Use50PerCentLimitStiffProfiles)

        x.WriteElementString("Zcut", S.Zcut)
        x.WriteElementString("Use_Zcut", S.Use_Zcut)

        x.WriteElementString("EQ_Use", S.EQ_Use)
        x.WriteElementString("EQ_Method", S.EQ_Method)
        x.WriteElementString("EQ_UseCodeAx", S.EQ_UseCodeAx)
        x.WriteElementString("EQ_CodeIndex", S.EQ_CodeIndex)
        x.WriteElementString("EQ_ax", S.EQ_ax)
        x.WriteElementString("EQ_ay", S.EQ_ay)
        x.WriteElementString("EQ_az", S.EQ_az)
        x.WriteElementString("EQ_B", S.EQ_B)
        x.WriteElementString("EQ_Hexc", S.EQ_Hexc)
        x.WriteElementString("EQ_Utop", S.EQ_Utop)
        x.WriteElementString("EQ_Ubot", S.EQ_Ubot)
        x.WriteElementString("EQ_Ztop", S.EQ_Ztop)
        x.WriteElementString("EQ_Zbot", S.EQ_Zbot)
        x.WriteElementString("EQ_Ru", S.EQ_Ru)
        x.WriteElementString("EQ_kFlag", S.EQ_kFlag)
        x.WriteElementString("EQ_St", S.EQ_St)
        x.WriteElementString("EQ_AutoDisplacement", S.EQ_AutoDisplacement)
        x.WriteElementString("EQ_aHbase", S.EQ_aHbase)

        x.WriteElementString("EQ_S", S.EQ_S)
        x.WriteElementString("EQ_R", S.EQ_R)
        x.WriteElementString("EQ_Gamma", S.EQ_Gamma)
        x.WriteElementString("EQ_kH", S.EQ_kH)
        x.WriteElementString("EQ_Kv_UH", S.EQ_Kv_UH)
        x.WriteElementString("EQ_Kv_DH", S.EQ_Kv_DH)
        x.WriteElementString("EQ_ZS", S.EQ_ZS)
        x.WriteElementString("EQ_DXallowDes", S.EQ_DXallowDes)
        x.WriteElementString("EQ_VmaxByAmax", S.EQ_VmaxByAmax)
        x.WriteElementString("EQ_aMax", S.EQ_aMax)
        x.WriteElementString("EQ_Tc", S.EQ_Tc)
        x.WriteElementString("EQ_vMax", S.EQ_vMax)
        x.WriteElementString("EQ_Fo", S.EQ_Fo)
        x.WriteElementString("EQ_SoilType", S.EQ_SoilType)

        x.WriteElementString("EQ_WallIsRigid", S.EQ_WallIsRigid)
        x.WriteElementString("EQ_UseCustomHwall", S.EQ_UseCustomHwall)
        x.WriteElementString("EQ_UseWallInertia", S.EQ_UseWallInertia)
        x.WriteElementString("EQ_Hwall", S.EQ_Hwall)

        x.WriteElementString("EQ_ITA_alpha", S.EQ_ITA_alpha)
        x.WriteElementString("EQ_ITA_beta", S.EQ_ITA_beta)
        x.WriteElementString("EQ_ITA_Us", S.EQ_ITA_Us)
        x.WriteElementString("EQ_Rmethod", S.EQ_Rmethod)

        x.WriteElementString("EQ_HydroDynamic_UsePressures", S.EQ_HydroDynamic_UsePressures)
        x.WriteElementString("EQ_UseCustomTrapezoid", S.EQ_UseCustomTrapezoid)
        x.WriteElementString("EQ_TrapTopPercent", S.EQ_TrapTopPercent)
        x.WriteElementString("EQ_IgnoreFreeWaterHydrodynamic", S.EQ_IgnoreFreeWaterHydrodynamic)
        x.WriteElementString("EQ_UseAutoActiveSearchFX_EQ", S.EQ_UseAutoActiveSearchFX_EQ)

        x.WriteElementString("EQ_MO_TO_ROCK", S.EQ_MO_TO_ROCK)

        x.WriteElementString("MononobeFormulation", S.MononobeFormulation)
        ' This element name was already written earlier with the same value, so the output holds
        ' two identical copies. A reader taking either match gets the same value.
        x.WriteElementString("UseNetWaterForceMethod", S.UseNetWaterForceMethod)


        ' This is also a repeat of an element written earlier in the settings block, carrying the
        ' same property.
        x.WriteElementString("Use50PerCentLimitStiffProfiles", S.Use50PerCentLimitStiffProfiles)
        x.WriteElementString("IncludeInReport", S.IncludeInReport)
        x.WriteElementString("Use_UserTiebackGEOFS", S.Use_UserTiebackGEOFS)
        x.WriteElementString("FS_TiebackGEO", S.FS_TiebackGEO)
        x.WriteElementString("Use_UserTiebackSTRFS", S.Use_UserTiebackSTRFS)
        x.WriteElementString("FS_TiebackSTR", S.FS_TiebackSTR)
        x.WriteElementString("UseMaxPassivePressure", S.UseMaxPassivePressure)
        x.WriteElementString("PassiveMaxPressure", S.PassiveMaxPressure)
        x.WriteElementString("UseElasticityRigidityEquations", S.UseElasticityRigidityEquations)
        x.WriteElementString("PARATIE_UseConventionalFS", S.PARATIE_UseConventionalFS)
        x.WriteElementString("UseLongTermConditions", S.UseLongTermConditions)
        x.WriteElementString("UseWedgeOptimization", S.UseWedgeOptimization)

        ' The element name differs from the property it comes from (AnyWallIsActive). Readers must
        ' map the name "WallIsActive" back to that property.
        x.WriteElementString("WallIsActive", S.AnyWallIsActive)
        x.WriteElementString("WallBottomActive", S.WallBottomActive)
        x.WriteElementString("WallTopActive", S.WallTopActive)

        x.WriteElementString("UseDifferentCenterWaterEL", S.UseDifferentCenterWaterEL)
        x.WriteElementString("IncludeWallFrictionForClays", S.IncludeWallFrictionForClays)

        x.WriteElementString("SlopeCharacterize", S.SlopeCharacterize)
        x.WriteElementString("FSslopeMinSuggested", S.FSslopeMinSuggested)

        x.WriteElementString("Calculate_AxialGEO", S.Calculate_AxialGEO)
        x.WriteElementString("UseSimpleSpanMoments", S.UseSimpleSpanMoments)

        x.WriteElementString("UseMultipleCodes", S.UseMultipleCodes)
        ' The code list is written by a shared routine on MultCode's own type under the name
        ' "MultCode". Its layout is decided there, not here.
        MOD_StageClass.MultCodeUse.WriteXMLlist(x, "MultCode", S.MultCode)

        ' The surface points get the tag "Stage" plus the ID, so ID "3" gives "Stage3". This
        ' distinguishes point sets from different stages in one document.
        WriteDpointArrayToXML(x, S.SurfaceL, "SurfacePoints", "Stage" & ID)

        ' Called with no Nothing check, so every stage passed in must already have HelicalSettings
        ' set, or this line throws. The stage ID is passed through to it.
        S.HelicalSettings.WriteToXML(x, ID)

        x.WriteElementString("LoadTestIndex", S.LoadTestIndex)
        ' The element name "LateralLoadTestIndex" differs from the property LateralLoadIndex. A
        ' reader must use this element name.
        x.WriteElementString("LateralLoadTestIndex", S.LateralLoadIndex)


        ' Water is optional. When it is Nothing, neither the "WaterData" block nor the tidal flag
        ' below is written, and a reader must tolerate both being absent.
        If S.Water IsNot Nothing Then
            S.Water.WriteToXML(x, "WaterData", "GWT")
        End If

        ' WaveSettings is written without a Nothing check, so it must exist on every stage. It is
        ' placed between the water block and the tidal flag, which fixes that order in the output.
        S.WaveSettings.WriteToXml(x, "Waves")
        If S.Water IsNot Nothing Then
            ' The tidal flag is written apart from the water block, as a flat element whose name
            ' contains a dot. It depends on the same Water check as the block above.
            x.WriteElementString("Water.IsTidal", S.Water.IsTidal)
        End If
        ' Flood settings are optional and are skipped entirely when absent. When present, both an
        ' element name and an extra tag are passed to the nested writer.
        If S.FloodSettings IsNot Nothing Then
            S.FloodSettings.WriteToXML(x, "Flood", "FloodSettings")
        End If

        ' The uplift pressure data (UPRESSL) is optional in the same way as the flood settings,
        ' using the same two-name call.
        If S.UPRESSL IsNot Nothing Then
            S.UPRESSL.WriteToXML(x, "UpressL", "UPRESSL")
        End If


        ' Closes the Stage element opened at the start, leaving the writer at the same depth the
        ' caller had.
        x.WriteEndElement()


    End Sub
End Module
