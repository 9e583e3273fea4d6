' Fills a Soil from an XML element in which each child element holds one property as text.
' Properties that older or partial files may lack are set to defaults first; then each child's
' local name picks the property to overwrite. After the loop, a few values are settled from what
' was read: a fallback for rEur, a SoilType chosen from the Is* flags, and a default e50 or kReese
' depending on that type. The kReese default also depends on the shared GeneralInfo.UnitSystem, so
' that must be set before this runs.
Option Explicit On
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Runtime.CompilerServices




Partial Module MODsoils

#Region "Soil model reading and preening"

    ''' <summary>
    ''' Because s is ByRef, the caller sees every change whether Soil is a class or a structure. Any
    ''' property that is neither defaulted below nor present in the XML keeps whatever value s
    ''' already had, so callers that need a clean soil must pass one.
    ''' </summary>
    Public Sub ReadSoilFromXML(ByRef xL As Xml.XmlNode, ByRef s As Soil)
        ' These flags start False and change only if their elements appear. They are never stored
        ' on s; after the loop they are used only to override SoilType.
        Dim IsSand As Boolean, IsClay As Boolean, IsSilt As Boolean, IsRock As Boolean
        ' Defaults are assigned before the loop so that a matching element in the file replaces
        ' them, while a file without that element still gets a usable value.
        s.eRF = 4
        s.rF = 0.9
        s.PYmodel = 0

        s.RockQu = 0
        s.RockDoNotUseQu = False
        s.RQD = 0
        s.Krm = 0.0005
        ' -1 here and on REC, MC and rEur is a value the file itself would not normally give. Only
        ' rEur is resolved in this method, where anything at or below zero becomes 3; the others
        ' stay -1 when absent.
        s.PercentFines = -1
        s.WellGradedPercent = -1
        s.rEur = -1
        s.RatioErock_Side = .25
        s.ePeak = 1.5
        s.eResidual = 4
        s.RatioResidualReduce = 20


        s.REC = -1
        s.MC = -1
        ' Comment and whitespace nodes have local names such as "#comment" or "#text" that match
        ' no case, so they are skipped. If an element appears twice, the last one wins.
        For Each xN As Xml.XmlNode In xL.ChildNodes
            Dim Name As String = xN.LocalName
            Select Case Name
                Case "Name" : s.Name = xN.InnerText
                Case "Description" : s.Description = xN.InnerText
                Case "UnitSystem"
                    ' CInt still runs here, so a non-numeric UnitSystem element throws just like
                    ' any other bad value.
                    Dim unitSystem As Integer = CInt(xN.InnerText)
                Case "SoilType" : s.SoilType = CInt(xN.InnerText)
                Case "PYmodel" : s.PYmodel = CInt(xN.InnerText)
                Case "IsSand" : IsSand = CBool(xN.InnerText)
                Case "IsClay" : IsClay = CBool(xN.InnerText)
                Case "IsSilt" : IsSilt = CBool(xN.InnerText)
                Case "IsRock" : IsRock = CBool(xN.InnerText)

                ' Every conversion is done with CInt, CDbl or CBool on the raw text. CDbl follows
                ' the current culture's decimal separator, and any text that cannot be converted
                ' raises an exception that ends the whole read.
                Case "FR" : s.FR = CDbl(xN.InnerText)
                Case "yAngle" : s.yAngle = CDbl(xN.InnerText)
                Case "c" : s.c = CDbl(xN.InnerText)
                Case "Su" : s.Su = CDbl(xN.InnerText)
                Case "gt" : s.gt = CDbl(xN.InnerText)
                Case "gd" : s.gd = CDbl(xN.InnerText)
                Case "RockQu" : s.RockQu = CDbl(xN.InnerText)
                Case "RockDoNotUseQu" : s.RockDoNotUseQu = CBool(xN.InnerText)

                Case "RQD" : s.RQD = CDbl(xN.InnerText)
                Case "Krm" : s.Krm = CDbl(xN.InnerText)
                Case "Rock_JointsOpen" : s.Rock_JointsOpen = CBool(xN.InnerText)

                Case "UseInVariation" : s.UseInVariation = CBool(xN.InnerText)


                Case "Color"
                    ' The colour is held as one signed 32-bit ARGB integer with alpha in the high
                    ' byte. For example, -16777216 (hex FF000000) gives opaque black.
                    Dim i As Integer = CInt(xN.InnerText)
                    s.Color = Drawing.Color.FromArgb(i)
                Case "Kx" : s.Kx = CDbl(xN.InnerText)
                Case "Kz" : s.Kz = CDbl(xN.InnerText)
                Case "Model" : s.Model = CInt(xN.InnerText)
                Case "IsDrained" : s.IsDrained = CBool(xN.InnerText)
                Case "IsUndrained" : s.IsUndrained = CBool(xN.InnerText)
                Case "E" : s.E = CDbl(xN.InnerText)
                Case "Eu" : s.Eu = CDbl(xN.InnerText)
                Case "m" : s.m = CDbl(xN.InnerText)
                Case "v" : s.v = CDbl(xN.InnerText)
                Case "vur" : s.vur = CDbl(xN.InnerText)

                Case "Pref" : s.Pref = CDbl(xN.InnerText)
                Case "Eoed" : s.Eoed = CDbl(xN.InnerText)

                Case "Cv" : s.Cv = CDbl(xN.InnerText)
                Case "Ch" : s.Ch = CDbl(xN.InnerText)
                Case "Cc" : s.Cc = CDbl(xN.InnerText)
                Case "Cr" : s.Cr = CDbl(xN.InnerText)
                Case "e0" : s.e0 = CDbl(xN.InnerText)

                Case "kReese" : s.kReese = CDbl(xN.InnerText)
                Case "e50" : s.e50 = CDbl(xN.InnerText)
                Case "f" : s.f = CDbl(xN.InnerText)
                Case "SpringType" : s.SpringType = CInt(xN.InnerText)
                Case "nOCR" : s.nOCR = CDbl(xN.InnerText)
                Case "KoNC" : s.KoNC = CDbl(xN.InnerText)
                Case "KaCV" : s.KaCV = CDbl(xN.InnerText)
                Case "KpCV" : s.KpCV = CDbl(xN.InnerText)
                Case "KaP" : s.KaP = CDbl(xN.InnerText)
                Case "KpP" : s.KpP = CDbl(xN.InnerText)
                Case "Kwu" : s.Kwu = CDbl(xN.InnerText)

                Case "SimpleClayType" : s.SimpleClayType = CInt(xN.InnerText)
                Case "Coefv" : s.Coefv = CDbl(xN.InnerText)
                Case "Coefh" : s.Coefh = CDbl(xN.InnerText)
                Case "Pa" : s.Pa = CDbl(xN.InnerText)
                Case "rkur" : s.rkur = CDbl(xN.InnerText)
                Case "nSPT" : s.nSPT = CDbl(xN.InnerText)
                Case "qC" : s.qC = CDbl(xN.InnerText)
                Case "qS" : s.qS = CDbl(xN.InnerText)
                Case "qNK" : s.qNK = CDbl(xN.InnerText)
                Case "MinSh" : s.MinSh = CDbl(xN.InnerText)
                Case "MinK" : s.MinK = CDbl(xN.InnerText)
                Case "STD_Fr" : s.STD_Fr = CDbl(xN.InnerText)
                Case "STD_c" : s.STD_c = CDbl(xN.InnerText)
                Case "STD_Su" : s.STD_Su = CDbl(xN.InnerText)
                Case "STD_E" : s.STD_E = CDbl(xN.InnerText)
                Case "STD_mE" : s.STD_mE = CDbl(xN.InnerText)
                Case "STD_K" : s.STD_K = CDbl(xN.InnerText)
                Case "STD_Rur" : s.STD_Rur = CDbl(xN.InnerText)
                Case "LIMmD_Fr" : s.LIMmD_Fr = CDbl(xN.InnerText)
                Case "LIMmU_Fr" : s.LIMmU_Fr = CDbl(xN.InnerText)
                Case "LIMmD_c" : s.LIMmD_c = CDbl(xN.InnerText)
                Case "LIMmU_c" : s.LIMmU_c = CDbl(xN.InnerText)
                Case "LIMmD_Su" : s.LIMmD_Su = CDbl(xN.InnerText)
                Case "LIMmU_Su" : s.LIMmU_Su = CDbl(xN.InnerText)
                Case "LIMmD_E" : s.LIMmD_E = CDbl(xN.InnerText)
                Case "LIMmU_E" : s.LIMmU_E = CDbl(xN.InnerText)
                Case "LIMmD_K" : s.LIMmD_K = CDbl(xN.InnerText)
                Case "LIMmU_K" : s.LIMmU_K = CDbl(xN.InnerText)
                Case "LIMmD_mE" : s.LIMmD_mE = CDbl(xN.InnerText)
                Case "LIMmU_mE" : s.LIMmU_mE = CDbl(xN.InnerText)
                Case "LIMmL_Rur" : s.LIMmL_Rur = CDbl(xN.InnerText)
                Case "LIMmD_Rur" : s.LIMmD_Rur = CDbl(xN.InnerText)
                Case "LIMmU_Rur" : s.LIMmU_Rur = CDbl(xN.InnerText)

                Case "VAR_FR" : s.VAR_FR = CBool(xN.InnerText)
                Case "VAR_C" : s.VAR_C = CBool(xN.InnerText)
                Case "VAR_Su" : s.VAR_Su = CBool(xN.InnerText)
                Case "VAR_E" : s.VAR_E = CBool(xN.InnerText)
                Case "VAR_K" : s.VAR_K = CBool(xN.InnerText)
                Case "VAR_mE" : s.VAR_mE = CBool(xN.InnerText)
                Case "VAR_Rur" : s.VAR_Rur = CBool(xN.InnerText)

                Case "Use_Percentages" : s.Use_Percentages = CBool(xN.InnerText)
                Case "Bond" : s.Bond = CDbl(xN.InnerText)
                Case "UseParatieResistance" : s.UseParatieResistance = CBool(xN.InnerText)

                Case "N60" : s.N60 = CDbl(xN.InnerText)
                Case "D50" : s.D50 = CDbl(xN.InnerText)
                Case "DR" : s.DR = CDbl(xN.InnerText)
                Case "SVeff" : s.SVeff = CDbl(xN.InnerText)
                Case "SVtot" : s.SVtot = CDbl(xN.InnerText)

                Case "PIindex" : s.PIindex = CDbl(xN.InnerText)
                Case "FRcv" : s.FRcv = CDbl(xN.InnerText)
                Case "FRpeak" : s.FRpeak = CDbl(xN.InnerText)
                Case "OCR" : s.OCR = CDbl(xN.InnerText)
                Case "nHammer" : s.nHammer = CDbl(xN.InnerText)
                Case "UseClaySVEslope" : s.UseClaySVEslope = CBool(xN.InnerText)
                Case "SuStart" : s.SuStart = CDbl(xN.InnerText)
                Case "fClaySVEslope" : s.fClaySVEslope = CDbl(xN.InnerText)

                Case "PL" : s.PL = CDbl(xN.InnerText)
                Case "Ks_Nails" : s.Ks_Nails = CDbl(xN.InnerText)
                Case "BondNails" : s.BondNails = CDbl(xN.InnerText)

                Case "D10" : s.D10 = CDbl(xN.InnerText)
                Case "D30" : s.D30 = CDbl(xN.InnerText)
                Case "D60" : s.D60 = CDbl(xN.InnerText)
                Case "Cu" : s.Cu = CDbl(xN.InnerText)
                Case "Ccc" : s.Ccc = CDbl(xN.InnerText)

                Case "eVoid" : s.eVoid = CDbl(xN.InnerText)
                Case "gSolids" : s.gSolids = CDbl(xN.InnerText)
                Case "LLlimit" : s.LLlimit = CDbl(xN.InnerText)
                Case "PLlimit" : s.PLlimit = CDbl(xN.InnerText)
                ' These replace the defaults of 4 and 0.9 set at the top only when the file
                ' supplies them.
                Case "eRF" : s.eRF = CDbl(xN.InnerText)
                Case "rF" : s.rF = CDbl(xN.InnerText)

                Case "qBearingULT" : s.qBearingULT = CDbl(xN.InnerText)

                Case "PercentFines" : s.PercentFines = CDbl(xN.InnerText)
                Case "WellGradedPercent" : s.WellGradedPercent = CDbl(xN.InnerText)

                Case "RatioErock_Side" : s.RatioErock_Side = CDbl(xN.InnerText)
                Case "rEur" : s.rEur = CDbl(xN.InnerText)

                Case "UseStrainSoftening" : s.UseStrainSoftening = CBool(xN.InnerText)
                Case "RatioResidualReduce" : s.RatioResidualReduce = CDbl(xN.InnerText)
                Case "ePeak" : s.ePeak = CDbl(xN.InnerText)
                Case "eResidual" : s.eResidual = CDbl(xN.InnerText)

                ' RockQuality, RockType and RockExactType are stored as bare integer codes, with
                ' no range check here.
                Case "RockQuality" : s.RockQuality = CInt(xN.InnerText)
                Case "RockType" : s.RockType = CInt(xN.InnerText)
                Case "RockJoint_Thickness" : s.RockJoint_Thickness = CDbl(xN.InnerText)
                Case "RockJoint_Spacing" : s.RockJoint_Spacing = CDbl(xN.InnerText)

                Case "PercentGravel" : s.PercentGravel = CDbl(xN.InnerText)
                Case "RockExactType" : s.RockExactType = CInt(xN.InnerText)

                ' When these elements are absent, REC and MC keep the -1 set before the loop.
                Case "REC" : s.REC = CDbl(xN.InnerText)
                Case "MC" : s.MC = CDbl(xN.InnerText)

                ' These description and USCS fields are integer codes as well, copied without
                ' validation.
                Case "SoilDescriptionFHWADFLT2" : s.SoilDescriptionFHWADFLT2 = CInt(xN.InnerText)
                Case "SoilPlasticityDescribe" : s.SoilPlasticityDescribe = CInt(xN.InnerText)
                Case "SoilDescriptionFHWADFLT2_FULL" : s.SoilDescriptionFHWADFLT2_FULL = CInt(xN.InnerText)
                Case "SoilDescriptionFHWADFLT2_Secondary" : s.SoilDescriptionFHWADFLT2_Secondary = CInt(xN.InnerText)
                Case "USCS_Code" : s.USCS_Code = CInt(xN.InnerText)
            End Select
        Next
        ' This also replaces an explicit zero or negative rEur in the file, not only a missing
        ' one. For example, rEur = 0 ends as 3, while rEur = 2.5 is kept.
        If s.rEur <= 0 Then s.rEur = 3
        ' Order matters because each true flag overwrites the previous one, so sand beats silt,
        ' silt beats rock and rock beats clay. For example, IsClay and IsSand both True gives
        ' SoilType 0. If no flag is True, SoilType stays as the "SoilType" element or the earlier
        ' value of s left it.
        If IsClay Then s.SoilType = 1
        If IsRock Then s.SoilType = 5
        If IsSilt Then s.SoilType = 2
        If IsSand Then s.SoilType = 0
        ' Type 1 gets only an e50 default and type 5 gets nothing. Every other type, including 0,
        ' 2 and any code not handled here, gets only a kReese default.
        Select Case s.SoilType
            Case 1
                ' Only an exact zero is replaced, so a missing e50 on a fresh soil, or an explicit
                ' 0 in the file, becomes 0.03.
                If s.e50 = 0 Then s.e50 = 0.03
            Case 5
                'rock
            Case Else
                ' As with e50, a nonzero kReese from the file or from the earlier state of s is
                ' kept unchanged.
                If s.kReese = 0 Then
                    ' The default comes from the global GeneralInfo.UnitSystem, not from the
                    ' file's own UnitSystem element: 20 when it is 1, otherwise 5000.
                    If GeneralInfo.UnitSystem = 1 Then
                        s.kReese = 20
                    Else
                        s.kReese = 5000
                    End If
                End If
        End Select

    End Sub
#End Region

End Module
