' Fills a Soil from the child nodes of one XML element. The local name of each node picks the
' matching property, and the node's inner text is assigned to it. Option Strict Off lets those
' strings convert implicitly to numeric, Boolean or enum properties. After the loop, defaults are
' applied where older files leave values empty or missing: Poisson's ratio, e50 for sand, and the
' friction angle when it is NaN. SetNextDBIDNegative is then called once everything is loaded.
Option Strict Off
Option Explicit On

Partial Module MODsoils
    ''' <summary>
    ''' Data_class containing properties of a soil.
    ''' </summary>
    Partial Public Class Soil

 
    ''' <summary>
    ''' wn should hold the children of a single soil element. Properties with no matching node keep
    ''' whatever the object already held, except RockQt. If the list is empty, only RockQt and the
    ''' defaults after the loop change.
    ''' </summary>
    Public Sub ReadFromXML(ByRef wn As Xml.XmlNodeList)
        ' This runs before the loop, so a file with no RockQt node leaves -1 rather than a value
        ' left over from earlier use of this object. A RockQt node, if present, overwrites it
        ' during the loop.
        RockQt = -1 'otherwise default to RD
        ' Nodes are visited in document order. If a name appears twice, the later node wins
        ' because it is assigned last.
        For Each ws As Xml.XmlNode In wn
            ' LocalName drops any namespace prefix. A name with no matching Case is skipped
            ' silently, since there is no Case Else.
            Select Case ws.LocalName
                ' Each assignment converts InnerText implicitly, using the current culture for
                ' numbers. Text that cannot convert, such as an empty string going into a Double,
                ' throws. That aborts the read with only the earlier nodes applied.
                Case "Name" : Name = ws.InnerText
                Case "Description" : Description = ws.InnerText
                Case "DatabaseID" : DatabaseID = ws.InnerText
                Case "ProjectID" : ProjectID = ws.InnerText
                Case "SoilType" : SoilType = ws.InnerText
                Case "FR" : FR = ws.InnerText
                Case "FRu" : FRu = ws.InnerText
                Case "yAngle" : yAngle = ws.InnerText
                Case "c" : c = ws.InnerText
                Case "Su" : Su = ws.InnerText
                Case "gt" : gt = ws.InnerText
                Case "gd" : gd = ws.InnerText
                Case "UseInVariation" : UseInVariation = ws.InnerText
                Case "Color"
                    ' The colour is stored as a signed 32-bit ARGB integer. For example,
                    ' "-16777216" is 0xFF000000, which is opaque black. Text outside the Integer
                    ' range fails here.
                    Dim argb As Integer = ws.InnerText
                    Color = Color.FromArgb(argb)
                Case "Kx" : Kx = ws.InnerText
                Case "Kz" : Kz = ws.InnerText
                Case "Model" : Model = ws.InnerText
                Case "userDefinedFEMmodel" : userDefinedFEMmodel = ws.InnerText
                Case "FEMmodel" : FEMmodel = ws.InnerText
                Case "IsDrained" : IsDrained = ws.InnerText
                Case "IsUndrained" : IsUndrained = ws.InnerText
                Case "UndrainedType" : UnDrainedType = ws.InnerText
                Case "E" : E = ws.InnerText
                Case "Eu" : Eu = ws.InnerText
                Case "m" : m = ws.InnerText
                Case "v" : v = ws.InnerText
                Case "vur" : vur = ws.InnerText
                Case "Pref" : Pref = ws.InnerText
                Case "Eoed" : Eoed = ws.InnerText
                Case "Cv" : Cv = ws.InnerText
                Case "Ch" : Ch = ws.InnerText
                Case "Cc" : Cc = ws.InnerText
                Case "Cr" : Cr = ws.InnerText
                Case "e0" : e0 = ws.InnerText
                Case "kReese" : kReese = ws.InnerText
                Case "e50" : e50 = ws.InnerText
                Case "f" : f = ws.InnerText
                Case "SpringType" : SpringType = ws.InnerText
                Case "nOCR" : nOCR = ws.InnerText
                Case "KoNC" : KoNC = ws.InnerText
                Case "KaCV" : KaCV = ws.InnerText
                Case "KpCV" : KpCV = ws.InnerText
                Case "KaP" : KaP = ws.InnerText
                Case "KpP" : KpP = ws.InnerText
                Case "Kwu" : Kwu = ws.InnerText
                Case "rEur" : rEur = ws.InnerText
                Case "SimpleClayType" : SimpleClayType = ws.InnerText
                Case "Coefv" : Coefv = ws.InnerText
                Case "Coefh" : Coefh = ws.InnerText
                Case "Pa" : Pa = ws.InnerText
                ' VB identifiers ignore case, so rkur is the same member as rKur. Only the XML
                ' name has to be spelled "rKur".
                Case "rKur" : rkur = ws.InnerText
                Case "nSPT" : nSPT = ws.InnerText
                Case "qC" : qC = ws.InnerText
                Case "qS" : qS = ws.InnerText
                Case "qNK" : qNK = ws.InnerText
                Case "nSPTmin" : nSPTmin = ws.InnerText
                Case "nSPTmax" : nSPTmax = ws.InnerText
                Case "MinSh" : MinSh = ws.InnerText
                Case "MinK" : MinK = ws.InnerText
                Case "STD_Fr" : STD_Fr = ws.InnerText
                Case "STD_c" : STD_c = ws.InnerText
                Case "STD_Su" : STD_Su = ws.InnerText
                Case "STD_E" : STD_E = ws.InnerText
                Case "STD_mE" : STD_mE = ws.InnerText
                Case "STD_K" : STD_K = ws.InnerText
                Case "STD_Rur" : STD_Rur = ws.InnerText
                Case "LIMmD_Fr" : LIMmD_Fr = ws.InnerText
                Case "LIMmU_Fr" : LIMmU_Fr = ws.InnerText
                Case "LIMmD_c" : LIMmD_c = ws.InnerText
                Case "LIMmU_c" : LIMmU_c = ws.InnerText
                Case "LIMmD_Su" : LIMmD_Su = ws.InnerText
                Case "LIMmU_Su" : LIMmU_Su = ws.InnerText
                Case "LIMmD_E" : LIMmD_E = ws.InnerText
                Case "LIMmU_E" : LIMmU_E = ws.InnerText
                Case "LIMmD_K" : LIMmD_K = ws.InnerText
                Case "LIMmU_K" : LIMmU_K = ws.InnerText
                Case "LIMmD_mE" : LIMmD_mE = ws.InnerText
                Case "LIMmU_mE" : LIMmU_mE = ws.InnerText
                Case "LIMmL_Rur" : LIMmL_Rur = ws.InnerText
                Case "LIMmD_Rur" : LIMmD_Rur = ws.InnerText
                Case "LIMmU_Rur" : LIMmU_Rur = ws.InnerText
                Case "VAR_FR" : VAR_FR = ws.InnerText
                Case "VAR_C" : VAR_C = ws.InnerText
                Case "VAR_Su" : VAR_Su = ws.InnerText
                Case "VAR_E" : VAR_E = ws.InnerText
                Case "VAR_K" : VAR_K = ws.InnerText
                Case "VAR_mE" : VAR_mE = ws.InnerText
                Case "VAR_Rur" : VAR_Rur = ws.InnerText
                Case "Use_Percentages" : Use_Percentages = ws.InnerText
                Case "Bond" : Bond = ws.InnerText
                Case "UseParatieResistance" : UseParatieResistance = ws.InnerText
                Case "N60" : N60 = ws.InnerText
                Case "D50" : D50 = ws.InnerText
                Case "DR" : DR = ws.InnerText
                Case "SVeff" : SVeff = ws.InnerText
                Case "SVtot" : SVtot = ws.InnerText
                Case "PIindex" : PIindex = ws.InnerText
                Case "FRcv" : FRcv = ws.InnerText
                Case "FRpeak" : FRpeak = ws.InnerText
                Case "OCR" : OCR = ws.InnerText
                Case "nHammer" : nHammer = ws.InnerText
                Case "PL" : PL = ws.InnerText
                Case "Ks_Nails" : Ks_Nails = ws.InnerText
                Case "BondNails" : BondNails = ws.InnerText
                Case "D10" : D10 = ws.InnerText
                Case "D30" : D30 = ws.InnerText
                Case "D60" : D60 = ws.InnerText
                Case "Cu" : Cu = ws.InnerText
                Case "Ccc" : Ccc = ws.InnerText
                Case "eVoid" : eVoid = ws.InnerText
                Case "gSolids" : gSolids = ws.InnerText
                Case "LLlimit" : LLlimit = ws.InnerText
                Case "PLlimit" : PLlimit = ws.InnerText
                Case "BondConcreteWalls" : BondConcreteWalls = ws.InnerText
                Case "pPRES_DRY" : pPRES_DRY = ws.InnerText
                Case "pPRES_WET" : pPRES_WET = ws.InnerText
                Case "UseClaySVEslope" : UseClaySVEslope = ws.InnerText
                Case "SuStart" : SuStart = ws.InnerText
                Case "fClaySVEslope" : fClaySVEslope = ws.InnerText
                Case "RFhs" : RFhs = ws.InnerText
                Case "Go" : Go = ws.InnerText
                Case "g70" : g70 = ws.InnerText
                Case "PYmodel" : PYmodel = ws.InnerText
                Case "PercentFines" : PercentFines = ws.InnerText
                Case "WellGradedPercent" : WellGradedPercent = ws.InnerText
                Case "RatioErock_Side" : RatioErock_Side = ws.InnerText
                Case "RockQu" : RockQu = ws.InnerText
                ' This overrides the -1 set before the loop whenever the file supplies a value.
                Case "RockQt" : RockQt = ws.InnerText
                Case "RQD" : RQD = ws.InnerText
                Case "Rock_JointsOpen" : Rock_JointsOpen = ws.InnerText
                Case "UseStrainSoftening" : UseStrainSoftening = ws.InnerText
                Case "RatioResidualReduce" : RatioResidualReduce = ws.InnerText
                Case "ePeak" : ePeak = ws.InnerText
                Case "eResidual" : eResidual = ws.InnerText
                Case "qBearingULT" : qBearingULT = ws.InnerText
                Case "eRF" : eRF = ws.InnerText
                Case "rF" : rF = ws.InnerText
                Case "Krm" : Krm = ws.InnerText
                Case "SandCharacter" : SandCharacter = ws.InnerText
                Case "KnownSoilType" : KnownSoilType = ws.InnerText
                Case "RockStrengthModel" : RockStrengthModel = ws.InnerText
                Case "GSI" : GSI = ws.InnerText
                Case "mi" : mi = ws.InnerText
                Case "Dhb" : Dhb = ws.InnerText
                Case "sci" : sci = ws.InnerText
                ' As with rKur, m_HB and s_HB are the same members whatever their case. The tag
                ' names here are the lower-case "m_hb" and "s_hb".
                Case "m_hb" : m_HB = ws.InnerText
                Case "s_hb" : s_HB = ws.InnerText
                Case "SoilDescriptionFHWADFLT2" : SoilDescriptionFHWADFLT2 = ws.InnerText
                Case "SoilPlasticityDescribe" : SoilPlasticityDescribe = ws.InnerText
                Case "SoilDescriptionFHWADFLT2_FULL" : SoilDescriptionFHWADFLT2_FULL = ws.InnerText
                Case "SoilDescriptionFHWADFLT2_Secondary" : SoilDescriptionFHWADFLT2_Secondary = ws.InnerText
                Case "USCS_Code" : USCS_Code = ws.InnerText

            End Select
        Next
        ' A value of zero is treated as missing, so a file that deliberately stored 0 for vur is
        ' loaded as 0.2.
        If vur = 0.0# Then vur = 0.2
        ' SoilType is compared numerically. Only type 1 gets the e50 default, and every other type
        ' keeps whatever e50 was read, including 0.
        If SoilType = 1 Then 'Sand
            'shouldn't be there for old exported files...
            If e50 = 0.0# Then e50 = 0.03 'used in lateral loading, simpson's power en-masse group of sands model
        End If

        ' Only NaN triggers these defaults; an FR of 0 read from the file is kept as is. FRcv and
        ' FRpeak are overwritten here even if the file supplied them. FRu is left untouched.
        If CBool(Double.IsNaN(FR)) Then
            FR = 32
            FRcv = 32
            FRpeak = 32
            ' KoNC is recomputed from the defaulted FR instead of being kept from the file. If
            ' Mod_Math.RAD converts degrees to radians, this is the 1 − sin φ form and gives about
            ' 1 − 0.530 = 0.470 for 32.
            KoNC = 1 - Math.Sin(Mod_Math.RAD(FR))
        End If


        ' This runs last, after every property including DatabaseID and ProjectID has been
        ' assigned and the defaults applied. Anything it works out therefore sees the loaded
        ' values.
        SetNextDBIDNegative()

    End Sub
    End Class

End Module
