' Fills a stage object from one XML element by walking its direct children and matching each
' child's local name to a stage setting. Most settings are assigned straight from the element
' text. Nested structures such as surface points, water, wave, flood, helical and
' pressure-envelope data go to their own readers. Two load-test indices are set to -1 first, so a
' file that lacks them leaves that marker in place. A legacy boolean code array is gathered during
' the loop and applied only after it, and the spring option is forced off at the end whatever the
' XML holds.
Option Strict Off
Option Explicit On

Partial Module ModMain

    ''' <summary>
    ''' Any stage field that no child element matches keeps the value S already held, except the two
    ''' indices and UseSprings, which are set here. Child elements with unknown names are ignored
    ''' without error. A repeated element overwrites the value taken from the earlier one.
    ''' </summary>
    Public Sub StageFromXML(ByRef xL As Xml.XmlNode, ByRef S As MOD_StageClass.Stage)

        Dim i As Integer
        Dim a As Double
        ' b stays Nothing unless a Mult_Codes element is read, and the Nothing check after the
        ' loop uses this to decide whether MultCode is rebuilt.
        Dim b() As Boolean

        ' -1 marks that no load test is selected. It is set before the loop so that a file without
        ' LoadTestIndex or LateralLoadTestIndex does not keep an index left over from earlier
        ' contents of S.
        S.LoadTestIndex = -1
        S.LateralLoadIndex = -1

        For Each xLL As Xml.XmlNode In xL.ChildNodes
            ' Matching uses LocalName, so a namespace prefix on an element does not matter. Each
            ' name must match the saved spelling exactly, including "Mutli_PreviousDx" below.
            Select Case xLL.LocalName
                Case "Name"
                    S.Name = xLL.InnerText
                Case "Converge"
                    ' This and most later assignments take raw InnerText. Because Option Strict is
                    ' Off, the text is converted to the property's type at run time. Text that
                    ' cannot convert, such as "abc" for a numeric setting, throws and ends the
                    ' whole read rather than skipping that one setting.
                    S.Converge = xLL.InnerText

                Case "SurfacePoints"
                    ' The surface points come from this element's children through a shared helper
                    ' that is handed S.SurfaceL to fill.
                    ReadDpointArrayFromXML(xLL, S.SurfaceL)

                Case "DR_Side"
                    ' This is the only explicit conversion here. CInt on text goes through Double
                    ' and rounds half to even, so "2.5" becomes 2 and "3.5" becomes 4.
                    S.DR_Side = CInt(xLL.InnerText)

                Case "UseConventional"
                    S.UseConventional = xLL.InnerText

                Case "UseSprings"
                    ' Whatever is read here is discarded by the assignment at the end of the
                    ' method.
                    S.UseSprings = xLL.InnerText
                Case "SpringIsCalculated"
                    S.SpringIsCalculated = xLL.InnerText

                Case "UseFE"
                    S.UseFE = xLL.InnerText

                Case "Drive_Ka"
                    S.Drive_Ka = xLL.InnerText
                Case "Drive_Ko"
                    S.Drive_Ko = xLL.InnerText


                Case "Drive_Peck"
                    S.Drive_Peck = xLL.InnerText
                Case "Drive_KaTrapezoid"
                    S.Drive_KaTrapezoid = xLL.InnerText
                Case "Drive_Ka_Mult"
                    S.Drive_Ka_Mult = xLL.InnerText
                Case "Drive_Ka_Htri"
                    S.Drive_Ka_Htri = xLL.InnerText
                Case "Drive_Ka_HtriBot"
                    S.Drive_Ka_HtriBot = xLL.InnerText
                Case "Drive_Zero_BelowSubgrade"
                    S.Drive_Zero_BelowSubgrade = xLL.InnerText

                Case "Drive_Custom"
                    S.Drive_Custom = xLL.InnerText
                Case "Drive_TwoStep_Rect"
                    S.Drive_TwoStep_Rect = xLL.InnerText
                Case "Drive_TwoStep_RM1"
                    S.Drive_TwoStep_RM1 = xLL.InnerText
                Case "Drive_TwoStep_RM2"
                    S.Drive_TwoStep_RM2 = xLL.InnerText
                Case "Drive_ForceKaBelowSubgrade"
                    S.Drive_ForceKaBelowSubgrade = xLL.InnerText
                Case "Drive_FHWA"
                    S.Drive_FHWA = xLL.InnerText

                Case "Resist_Ko"
                    S.Resist_Ko = xLL.InnerText
                Case "Resist_Kp"
                    S.Resist_Kp = xLL.InnerText
                Case "Resist_Ko_Custom"
                    S.Resist_Ko_Custom = xLL.InnerText
                Case "Resist_Ko_M"
                    S.Resist_Ko_M = xLL.InnerText
                Case "Resist_KpDIV"
                    S.Resist_KpDIV = xLL.InnerText
                Case "Resist_KpMult"
                    S.Resist_KpMult = xLL.InnerText
                Case "Resist_UseCaquot"
                    S.Resist_UseCaquot = xLL.InnerText
                Case "Resist_CaquotEquation"
                    S.Resist_CaquotEquation = xLL.InnerText
                Case "Resist_UseLancellotta"
                    S.Resist_UseLancellotta = xLL.InnerText

                Case "FreeEarth"
                    S.FreeEarth = xLL.InnerText
                Case "FixedEarth"
                    S.FixedEarth = xLL.InnerText

                Case "Multi_Auto"
                    S.Multi_Auto = xLL.InnerText
                Case "Multi_Fixed"
                    S.Multi_Fixed = xLL.InnerText
                ' The element and the property share the spelling "Mutli", so both must keep it
                ' for saved files to load.
                Case "Mutli_PreviousDx"
                    S.Mutli_PreviousDx = xLL.InnerText
                Case "Multi_DistributeF"
                    S.Multi_DistributeF = xLL.InnerText

                Case "Use_FS_ROT"
                    S.Use_FS_ROT = xLL.InnerText
                Case "Use_FS_PAS"
                    S.Use_FS_PAS = xLL.InnerText
                Case "Use_FS_Embed"
                    S.Use_FS_Embed = xLL.InnerText

                Case "UseNetWaterForceMethod"
                    S.UseNetWaterForceMethod = xLL.InnerText

                Case "UseWallFRA"
                    S.UseWallFRA = xLL.InnerText
                Case "UseWallFRP"
                    S.UseWallFRP = xLL.InnerText
                Case "UseWallKaC"
                    S.UseWallKaC = xLL.InnerText
                Case "UseWallKpC"
                    S.UseWallKpC = xLL.InnerText
                Case "UseWallAxial"
                    S.UseWallAxial = xLL.InnerText
                Case "UseWallFS"
                    S.UseWallFS = xLL.InnerText
                Case "FS_STR_Wall"
                    S.FS_STR_Wall = xLL.InnerText
                Case "OptionStoreIntermediateSlopes"
                    S.OptionStoreIntermediateSlopes = xLL.InnerText

                Case "Stage_StartDate"
                    ' The text is parsed into a Double that holds an OLE Automation day count.
                    ' FromOADate takes the whole part as days and the fraction as time of day, so
                    ' adding 0.25 gives a time six hours later. A value outside the supported
                    ' range throws.
                    a = xLL.InnerText
                    S.Stage_StartDate = Date.FromOADate(a)
                Case "Stage_EndDate"
                    a = xLL.InnerText
                    S.Stage_EndDate = Date.FromOADate(a)
                Case "Stage_Overlap"
                    S.Stage_Overlap = xLL.InnerText
                Case "Stage_Duration"
                    S.Stage_Duration = xLL.InnerText

                Case "Calculate_BasalFS"
                    S.Calculate_BasalFS = xLL.InnerText
                Case "FS_BasalStability"
                    S.FS_BasalStability = xLL.InnerText

                Case "Clough_Calculate"
                    S.Clough_Calculate = xLL.InnerText
                Case "Clough_Factors"
                    S.Clough_Factors = xLL.InnerText

                Case "UndrainedAnalysis"
                    S.UndrainedAnalysis = xLL.InnerText

                Case "SoilCode_Use"
                    S.SoilCode_Use = xLL.InnerText
                Case "SoilCode_Index"
                    S.SoilCode_Index = xLL.InnerText
                Case "SoilCode_Case"
                    S.SoilCode_Case = xLL.InnerText

                Case "STRIP_BETA"
                    S.STRIP_BETA = xLL.InnerText

                Case "UseMultipleCodes"
                    S.UseMultipleCodes = xLL.InnerText

                Case "Mult_Codes"
                    ' This legacy boolean list is read into the local b, not into the stage. It is
                    ' applied only after every child has been seen.
                    MOD_XML.ReadBooleanArrayFromXML(xLL, b)
                Case "MultCode"
                    ' The newer per-code list is read straight into S.MultCode. If a Mult_Codes
                    ' element is also present, the block after the loop replaces this list
                    ' whatever the order of the two elements in the file.
                    MOD_StageClass.MultCodeUse.ReadXMLlist(xLL.ChildNodes, S.MultCode)

                Case "mClay"
                    S.mClay = xLL.InnerText
                Case "mElasticLoads"
                    S.mElasticLoads = xLL.InnerText

                Case "Use50PerCentLimitStiffProfiles"
                    S.Use50PerCentLimitStiffProfiles = xLL.InnerText

                Case "Zcut"
                    S.Zcut = xLL.InnerText
                Case "Use_Zcut"
                    S.Use_Zcut = xLL.InnerText

                Case "EQ_Use"
                    S.EQ_Use = xLL.InnerText
                Case "EQ_Method"
                    S.EQ_Method = xLL.InnerText
                Case "EQ_UseCodeAx"
                    S.EQ_UseCodeAx = xLL.InnerText
                Case "EQ_CodeIndex"
                    S.EQ_CodeIndex = xLL.InnerText
                Case "EQ_ax"
                    S.EQ_ax = xLL.InnerText
                Case "EQ_ay"
                    S.EQ_ay = xLL.InnerText
                Case "EQ_az"
                    S.EQ_az = xLL.InnerText

                Case "EQ_B"
                    S.EQ_B = xLL.InnerText
                Case "EQ_Hexc"
                    S.EQ_Hexc = xLL.InnerText
                Case "EQ_Utop"
                    S.EQ_Utop = xLL.InnerText
                Case "EQ_Ubot"
                    S.EQ_Ubot = xLL.InnerText
                Case "EQ_Ztop"
                    S.EQ_Ztop = xLL.InnerText
                Case "EQ_Zbot"
                    S.EQ_Zbot = xLL.InnerText
                Case "EQ_Ru"
                    S.EQ_Ru = xLL.InnerText
                Case "EQ_kFlag"
                    S.EQ_kFlag = xLL.InnerText
                Case "EQ_St"
                    S.EQ_St = xLL.InnerText

                Case "EQ_AutoDisplacement"
                    S.EQ_AutoDisplacement = xLL.InnerText

                Case "EQ_aHbase"
                    S.EQ_aHbase = xLL.InnerText

                Case "EQ_S"
                    S.EQ_S = xLL.InnerText
                Case "EQ_R"
                    S.EQ_R = xLL.InnerText
                Case "EQ_Gamma"
                    S.EQ_Gamma = xLL.InnerText
                Case "EQ_kH"
                    S.EQ_kH = xLL.InnerText
                Case "EQ_Kv_UH"
                    S.EQ_Kv_UH = xLL.InnerText
                Case "EQ_Kv_DH"
                    S.EQ_Kv_DH = xLL.InnerText
                Case "EQ_ZS"
                    S.EQ_ZS = xLL.InnerText
                Case "EQ_DXallowDes"
                    S.EQ_DXallowDes = xLL.InnerText
                Case "EQ_VmaxByAmax"
                    S.EQ_VmaxByAmax = xLL.InnerText

                Case "EQ_aMax"
                    S.EQ_aMax = xLL.InnerText
                Case "EQ_Tc"
                    S.EQ_Tc = xLL.InnerText
                Case "EQ_vMax"
                    S.EQ_vMax = xLL.InnerText
                Case "EQ_Fo"
                    S.EQ_Fo = xLL.InnerText

                Case "EQ_SoilType"
                    S.EQ_SoilType = xLL.InnerText
                Case "EQ_WallIsRigid"
                    S.EQ_WallIsRigid = xLL.InnerText
                Case "EQ_UseCustomHwall"
                    S.EQ_UseCustomHwall = xLL.InnerText
                Case "EQ_UseWallInertia"
                    S.EQ_UseWallInertia = xLL.InnerText
                Case "EQ_Hwall"
                    S.EQ_Hwall = xLL.InnerText


                Case "EQ_ITA_alpha"
                    S.EQ_ITA_alpha = xLL.InnerText
                Case "EQ_ITA_beta"
                    S.EQ_ITA_beta = xLL.InnerText
                Case "EQ_ITA_Us"
                    S.EQ_ITA_Us = xLL.InnerText
                Case "EQ_Rmethod"
                    S.EQ_Rmethod = xLL.InnerText
                Case "EQ_HydroDynamic_UsePressures"
                    S.EQ_HydroDynamic_UsePressures = xLL.InnerText
                Case "EQ_UseCustomTrapezoid"
                    S.EQ_UseCustomTrapezoid = xLL.InnerText
                Case "EQ_TrapTopPercent"
                    S.EQ_TrapTopPercent = xLL.InnerText
                Case "EQ_IgnoreFreeWaterHydrodynamic"
                    S.EQ_IgnoreFreeWaterHydrodynamic = xLL.InnerText
                Case "EQ_UseAutoActiveSearchFX_EQ"
                    S.EQ_UseAutoActiveSearchFX_EQ = xLL.InnerText
                Case "EQ_MO_TO_ROCK"
                    S.EQ_MO_TO_ROCK = xLL.InnerText
                Case "MononobeFormulation"
                    S.MononobeFormulation = xLL.InnerText

                Case "IncludeInReport"
                    S.IncludeInReport = xLL.InnerText

                Case "Use_UserTiebackGEOFS"
                    S.Use_UserTiebackGEOFS = xLL.InnerText
                Case "FS_TiebackGEO"
                    S.FS_TiebackGEO = xLL.InnerText
                Case "Use_UserTiebackSTRFS"
                    S.Use_UserTiebackSTRFS = xLL.InnerText
                Case "FS_TiebackSTR"
                    S.FS_TiebackSTR = xLL.InnerText

                Case "UseMaxPassivePressure"
                    S.UseMaxPassivePressure = xLL.InnerText
                Case "PassiveMaxPressure"
                    S.PassiveMaxPressure = xLL.InnerText

                Case "UseElasticityRigidityEquations"
                    S.UseElasticityRigidityEquations = xLL.InnerText

                Case "PARATIE_UseConventionalFS"
                    S.PARATIE_UseConventionalFS = xLL.InnerText
                Case "UseLongTermConditions"
                    S.UseLongTermConditions = xLL.InnerText
                Case "UseWedgeOptimization"
                    S.UseWedgeOptimization = xLL.InnerText

                Case "WallIsActive"
                    ' The XML element name WallIsActive fills the property AnyWallIsActive. The
                    ' names differ, so renaming either side breaks loading.
                    S.AnyWallIsActive = xLL.InnerText
                Case "WallBottomActive"
                    S.WallBottomActive = xLL.InnerText
                Case "WallTopActive"
                    S.WallTopActive = xLL.InnerText

                Case "UseDifferentCenterWaterEL"
                    S.UseDifferentCenterWaterEL = xLL.InnerText
                Case "IncludeWallFrictionForClays"
                    S.IncludeWallFrictionForClays = xLL.InnerText

                Case "SlopeCharacterize"
                    S.SlopeCharacterize = xLL.InnerText
                Case "FSslopeMinSuggested"
                    S.FSslopeMinSuggested = xLL.InnerText

                Case "Calculate_AxialGEO"
                    S.Calculate_AxialGEO = xLL.InnerText

                Case "UseSimpleSpanMoments"
                    S.UseSimpleSpanMoments = xLL.InnerText

                Case "HelicalAnalysisSettings"
                    ' A fresh settings object, built from the project's general info, replaces any
                    ' existing one before it is filled. No values carry over from the previous
                    ' settings object.
                    S.HelicalSettings = New MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings(MOD_3D_Project.GeneralInfo())
                    S.HelicalSettings.ReadFromXML(xLL)

                Case "LoadTestIndex"
                    S.LoadTestIndex = xLL.InnerText
                Case "LateralLoadTestIndex"
                    ' The element LateralLoadTestIndex feeds the property LateralLoadIndex. If the
                    ' element is missing, the value stays -1.
                    S.LateralLoadIndex = xLL.InnerText

                Case "WaterData"
                    ' S.Water is replaced with a new object each time this element appears. A
                    ' Water.IsTidal element that comes before WaterData in the file is therefore
                    ' lost. Only one that follows it survives.
                    S.Water = New MODwater.GroundWaterStageData
                    S.Water.ReadFromXML(xLL.ChildNodes)

                Case "WaveAnalysisSettings"
                    ' Unlike water and flood data, this reads into the existing WaveSettings
                    ' instance without creating one. S must already hold a WaveSettings object
                    ' when this element is present.
                    S.WaveSettings.ReadXML(xLL.ChildNodes)
                Case "Water.IsTidal"
                    ' This writes into whatever object S.Water holds at this point in the loop, so
                    ' the result depends on element order as noted above.
                    S.Water.IsTidal = xLL.InnerText

                Case "FloodSettings"
                    ' A new flood settings object replaces the old one before it is filled, so
                    ' values from an earlier instance are not merged in.
                    S.FloodSettings = New MOD_FloodLoads.FloodAnalysisSettings
                    S.FloodSettings.ReadXML(xLL.ChildNodes)


                Case "UPRESSL"
                    ' The custom pressure envelope is also rebuilt from scratch and filled from
                    ' this element's children.
                    S.UPRESSL = New CustomPressureEnvelope
                    S.UPRESSL.ReadFromXML(xLL.ChildNodes)

            End Select

        Next


        ' This runs after the loop, which lets the legacy array override any MultCode list read
        ' from the file.
        If b IsNot Nothing Then
            ' The list is cleared even when the array is empty. An empty array has an upper bound
            ' of -1, so the loop adds nothing and MultCode ends up empty.
            S.MultCode.Clear()
            For i = 0 To b.GetUpperBound(0)
                ' Each array position becomes its own code index. For example, b = {True, False,
                ' True} gives three entries with UserCodeIndex 0, 1, 2 and UseCode True, False,
                ' True.
                S.MultCode.Add(New MOD_StageClass.MultCodeUse With {.UserCodeIndex = i, .UseCode = b(i)})
            Next

        End If

        ' This is placed last so that any UseSprings value from the file is discarded, and every
        ' stage loaded here reports False.
        S.UseSprings = False 'depreciated

    End Sub

End Module
