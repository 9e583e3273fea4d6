' Fills a SlopeSearch settings record from a list of XML child elements. It first sets defaults
' for five fields, then walks the nodes in order, matching each element's LocalName against a
' fixed set of tag names and converting its InnerText with CInt, CDbl or CBool into the field of
' the same name. Point-valued tags are handed to MOD_XML.ReadDpointToXML instead of being
' converted here. Tags that match no case are skipped, and fields whose tag is absent keep
' whatever value S already held.
Partial Module MOD_SlopeStabl
    ''' <summary>
    ''' S is passed ByRef so that the assignments reach the caller's variable even when SlopeSearch
    ''' is a value type. Any conversion failure raises an exception out of this routine and leaves S
    ''' partly filled: fields from earlier nodes are set, later ones untouched.
    ''' </summary>
    Public Sub ReadSlopeSearchXML(ByRef wn As Xml.XmlNodeList, ByRef S As SlopeSearch)

        ' These five defaults are written before the loop so that older files lacking these tags
        ' still get defined values. A matching tag later in the list overwrites them. For example,
        ' a file with no "Ru" element leaves S.Ru = 0.5, whatever UseRu holds. Every other field
        ' is not reset here and keeps its prior contents when its tag is missing.
        S.UseWavePressures = True
        S.Ru = 0.5
        S.UseSoftLayerExploration = True           '26.0.2_6
        S.UseWavePressuresOnSurface = False     '26.0.2_6
        S.WaveSurfaceAdjustmentFactor = 0.7

        ' Nodes are processed in list order, so if a tag appears twice the later value wins.
        ' Non-element nodes such as comments have a LocalName like "#comment" that matches no case
        ' and are passed over.
        For Each eleSubNode As Xml.XmlNode In wn
            ' Matching uses LocalName, so any namespace prefix on the tag is ignored. The
            ' comparison is case-sensitive: "type" would not match "Type".
            Select Case eleSubNode.LocalName
                ' CInt rounds fractional text to the nearest even integer on a tie, so "2.5" gives
                ' 2 and "3.5" gives 4. Non-numeric text throws InvalidCastException.
                Case "Type" : S.Type = CInt(eleSubNode.InnerText)
                Case "nIter" : S.nIter = CInt(eleSubNode.InnerText)
                ' CDbl parses using the current culture's decimal separator. A value written as
                ' "0.001" may therefore be read differently on a machine whose culture uses a
                ' comma.
                Case "TOL" : S.TOL = CDbl(eleSubNode.InnerText)
                    'Global Search
                Case "xL" : S.xL = CDbl(eleSubNode.InnerText)
                Case "xR" : S.xR = CDbl(eleSubNode.InnerText)
                Case "nX" : S.nX = CInt(eleSubNode.InnerText)
                Case "yT" : S.yT = CDbl(eleSubNode.InnerText)
                Case "yB" : S.yB = CDbl(eleSubNode.InnerText)
                Case "nY" : S.nY = CInt(eleSubNode.InnerText)
                Case "Rotation" : S.Rotation = CDbl(eleSubNode.InnerText)
                    'Search Step
                Case "Xc" : S.Xc = CDbl(eleSubNode.InnerText)
                Case "Yc" : S.Yc = CDbl(eleSubNode.InnerText)
                Case "DXX" : S.DXX = CDbl(eleSubNode.InnerText)
                Case "DZZ" : S.DZZ = CDbl(eleSubNode.InnerText)
                Case "CenterSearchMethod" : S.CenterSearchMethod = CInt(eleSubNode.InnerText)
                ' CBool accepts "True"/"False" in any letter case and numeric text, where "0"
                ' gives False and any other number gives True. Other text throws.
                Case "UseUserSurface" : S.UseUserSurface = CBool(eleSubNode.InnerText)
                Case "UseExactRadius" : S.UseExactRadius = CBool(eleSubNode.InnerText)
                Case "R_StartType" : S.R_StartType = CInt(eleSubNode.InnerText)
                Case "Rs_FromBot" : S.Rs_FromBot = CDbl(eleSubNode.InnerText)
                Case "Rs_FromSub" : S.Rs_FromSub = CDbl(eleSubNode.InnerText)
                Case "R_Start" : S.R_Start = CDbl(eleSubNode.InnerText)
                Case "R_FinType" : S.R_FinType = CInt(eleSubNode.InnerText)
                Case "Rf_StrP" : S.Rf_StrP = CDbl(eleSubNode.InnerText)
                Case "Rf_EL" : S.Rf_EL = CDbl(eleSubNode.InnerText)
                Case "R_Fin" : S.R_Fin = CDbl(eleSubNode.InnerText)
                Case "nR" : S.nR = CInt(eleSubNode.InnerText)
                Case "UseRadiiPoints" : S.UseRadiiPoints = CBool(eleSubNode.InnerText)
                ' The element node itself, not its InnerText, is passed together with the field to
                ' fill, so the point's content is interpreted by ReadDpointToXML.
                Case "RPstart" : Call MOD_XML.ReadDpointToXML(eleSubNode, S.RPstart)
                Case "RPfinish" : Call MOD_XML.ReadDpointToXML(eleSubNode, S.RPfinish)
                Case "IncludeAct" : S.IncludeAct = CBool(eleSubNode.InnerText)
                Case "IncludePas" : S.IncludePas = CBool(eleSubNode.InnerText)
                Case "A_act" : S.A_act = CDbl(eleSubNode.InnerText)
                Case "A_pas" : S.A_pas = CDbl(eleSubNode.InnerText)
                Case "Sweep_Act" : S.Sweep_Act = CDbl(eleSubNode.InnerText)
                Case "Sweep_Pas" : S.Sweep_Pas = CDbl(eleSubNode.InnerText)
                Case "Sweep_ActUse" : S.Sweep_ActUse = CBool(eleSubNode.InnerText)
                Case "Sweep_PasUse" : S.Sweep_PasUse = CBool(eleSubNode.InnerText)
                Case "Sweep_ActN" : S.Sweep_ActN = CInt(eleSubNode.InnerText)
                Case "Sweep_PasN" : S.Sweep_PasN = CInt(eleSubNode.InnerText)
                    'Vertical Splices
                Case "VER_Type" : S.VER_Type = CInt(eleSubNode.InnerText)
                Case "VER_Ndiv" : S.VER_Ndiv = CInt(eleSubNode.InnerText)

                    'Support Spacing
                Case "SUP_Type" : S.SUP_Type = CInt(eleSubNode.InnerText)
                Case "UseWallShear" : S.UseWallShear = CBool(eleSubNode.InnerText)
                Case "UseWallVult" : S.UseWallVult = CBool(eleSubNode.InnerText)
                Case "DX" : S.DX = CDbl(eleSubNode.InnerText)
                ' nMIN is converted with CDbl, so a fractional value such as "1.5" is kept as
                ' written rather than rounded as the CInt tags are.
                Case "nMIN" : S.nMIN = CDbl(eleSubNode.InnerText)
                    'L3D
                Case "L3D_Type" : S.L3D_Type = CInt(eleSubNode.InnerText)
                Case "L3D_Ymin" : S.L3D_Ymin = CDbl(eleSubNode.InnerText)
                Case "L3D_Yplus" : S.L3D_Yplus = CDbl(eleSubNode.InnerText)
                    'User Defined Single Radius
                Case "UseSingleRadius" : S.UseSingleRadius = CBool(eleSubNode.InnerText)
                Case "rSingle" : S.rSingle = CDbl(eleSubNode.InnerText)
                    'Reinforcement Options
                Case "Option_IncreaseBaseShearDueToTiebacks" : S.Option_IncreaseBaseShearDueToTiebacks = CBool(eleSubNode.InnerText)
                Case "MP_mEXP" : S.MP_mEXP = CDbl(eleSubNode.InnerText)
                Case "MP_vEXP" : S.MP_vEXP = CDbl(eleSubNode.InnerText)
                Case "MP_FSinitial" : S.MP_FSinitial = CDbl(eleSubNode.InnerText)
                Case "MP_LamdaZero" : S.MP_LamdaZero = CDbl(eleSubNode.InnerText)
                Case "MP_ApplyForceCorrectionsForNails" : S.MP_ApplyForceCorrectionsForNails = CBool(eleSubNode.InnerText)
                    'Tension Cracks
                Case "UseTensionCrack" : S.UseTensionCrack = CBool(eleSubNode.InnerText)
                Case "Crack_FillWithWater" : S.Crack_FillWithWater = CBool(eleSubNode.InnerText)
                Case "Crack_Depth" : S.Crack_Depth = CDbl(eleSubNode.InnerText)
                Case "Crack_Auto" : S.Crack_Auto = CBool(eleSubNode.InnerText)
                    'Block Analysis
                Case "UseBlockAnalysis" : S.UseBlockAnalysis = CBool(eleSubNode.InnerText)
                ' Block-analysis end points go through the same point reader as RPstart and
                ' RPfinish above.
                Case "BL_PT1" : Call MOD_XML.ReadDpointToXML(eleSubNode, S.BL_PT1)
                Case "BL_PT2" : Call MOD_XML.ReadDpointToXML(eleSubNode, S.BL_PT2)
                Case "BL_Ndiv" : S.BL_Ndiv = CInt(eleSubNode.InnerText)
                    'Custom Soil Code
                Case "UseCustomSoilCode" : S.UseCustomSoilCode = CBool(eleSubNode.InnerText)
                Case "SoilCode_Index" : S.SoilCode_Index = CInt(eleSubNode.InnerText)
                Case "SoilCode_Case" : S.SoilCode_Case = CInt(eleSubNode.InnerText)
                Case "SoilNails_CalculateMobilizationFromIteration" : S.SoilNails_CalculateMobilizationFromIteration = CBool(eleSubNode.InnerText)

                Case "SoilNails_MobilizationInteractionFactor" : S.SoilNails_MobilizationInteractionFactor = CDbl(eleSubNode.InnerText)
                Case "SoilsNails_MinMobilizationFactor" : S.SoilsNails_MinMobilizationFactor = CDbl(eleSubNode.InnerText)

                    'Auto Search Options
                Case "AUTO_Use" : S.AUTO_Use = CBool(eleSubNode.InnerText)
                Case "AUTO_DXi" : S.AUTO_DXi = CDbl(eleSubNode.InnerText)
                Case "AUTO_DYi" : S.AUTO_DYi = CDbl(eleSubNode.InnerText)
                Case "AUTO_nP" : S.AUTO_nP = CInt(eleSubNode.InnerText)
                Case "AUTO_XLmin" : S.AUTO_XLmin = CDbl(eleSubNode.InnerText)
                Case "AUTO_XLmax" : S.AUTO_XLmax = CDbl(eleSubNode.InnerText)
                Case "AUTO_XRmin" : S.AUTO_XRmin = CDbl(eleSubNode.InnerText)
                Case "AUTO_XRmax" : S.AUTO_XRmax = CDbl(eleSubNode.InnerText)
                Case "AUTO_MaxIter" : S.AUTO_MaxIter = CInt(eleSubNode.InnerText)
                Case "AUTO_MultiSurface" : S.AUTO_MultiSurface = CBool(eleSubNode.InnerText)
                Case "AUTO_MultiThread" : S.AUTO_MultiThread = CBool(eleSubNode.InnerText)
                Case "ForceTolerance" : S.ForceTolerance = CDbl(eleSubNode.InnerText)
                Case "ExamineForceTol" : S.ExamineForceTol = CBool(eleSubNode.InnerText)
                Case "UseFactorForTiebackShear" : S.UseFactorForTiebackShear = CBool(eleSubNode.InnerText)
                Case "FactorTiebackShear" : S.FactorTiebackShear = CDbl(eleSubNode.InnerText)

                Case "IgnoreTiebackNormalAtWall" : S.IgnoreTiebackNormalAtWall = CBool(eleSubNode.InnerText)
                Case "UseAvailableNailShearMethod" : S.UseAvailableNailShearMethod = CBool(eleSubNode.InnerText)
                Case "LimitNegativeAngle" : S.LimitNegativeAngle = CBool(eleSubNode.InnerText)
                Case "NegAngLim" : S.NegAngLim = CDbl(eleSubNode.InnerText)

                Case "ForceUltimateWallShear" : S.ForceUltimateWallShear = CBool(eleSubNode.InnerText)
                ' This overrides the True default set before the loop; a file containing "False"
                ' here turns wave pressures off.
                Case "UseWavePressures" : S.UseWavePressures = CBool(eleSubNode.InnerText)
                Case "UseRu" : S.UseRu = CBool(eleSubNode.InnerText)
                ' Replaces the 0.5 default. It is stored independently of UseRu, so the value is
                ' kept even when UseRu is False.
                Case "Ru" : S.Ru = CDbl(eleSubNode.InnerText)


                Case "LimitAngleSmall" : S.LimitAngleSmall = CBool(eleSubNode.InnerText)
                Case "PosAngLim" : S.PosAngLim = CDbl(eleSubNode.InnerText)

                Case "HoekBrownMode" : S.HoekBrownMode = CInt(eleSubNode.InnerText)
                Case "SOILREINF_TYPE" : S.SOILREINF_TYPE = CInt(eleSubNode.InnerText)

                Case "AngleConstraintsEnabled" : S.AngleConstraintsEnabled = CBool(eleSubNode.InnerText)
                Case "MinAngle" : S.MinAngle = CDbl(eleSubNode.InnerText)
                Case "MaxAngle" : S.MaxAngle = CDbl(eleSubNode.InnerText)
                Case "AutoSearchAlgorithm" : S.AutoSearchAlgorithm = CInt(eleSubNode.InnerText)

                ' These three tags override the corresponding defaults set before the loop.
                ' Without them, soft-layer exploration stays on, surface wave pressures stay off,
                ' and the adjustment factor stays at 0.7.
                Case "UseSoftLayerExploration" : S.UseSoftLayerExploration = CBool(eleSubNode.InnerText)
                Case "UseWavePressuresOnSurface" : S.UseWavePressuresOnSurface = CBool(eleSubNode.InnerText)
                Case "WaveSurfaceAdjustmentFactor" : S.WaveSurfaceAdjustmentFactor = CDbl(eleSubNode.InnerText)

                    '26.0.4_5
                Case "DrivingSideMode" : S.DrivingSideMode = CInt(eleSubNode.InnerText)
            End Select
        Next

    End Sub

End Module
