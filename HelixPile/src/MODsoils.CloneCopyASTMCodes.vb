' Holds one soil record as a set of public parameter fields, plus helpers that tag records, give
' them temporary ids, duplicate them and manage lists of them. Tags of the form SOIL_<n> come from
' the shared NextItemTagCounter, which GetNextTag advances; SetEmptyTags fills blank tags from it,
' and GetMaxTagCounter reads the highest number back out of a list. Clone builds a new record from
' one fixed list of fields, and CopyTo and CopyArray are built on it, while Copy writes nearly the
' same fields into an existing record and never touches its tag. SetNextDBIDNegative takes ids
' from a second shared counter, NextSoilCounter, but only for records still at the default id of
' -1. Two shared lookups turn an integer classification code from 0 to 66 into a short group label
' or a longer description.
Partial Module MODsoils

    Partial Public Class Soil
        ''' <summary>
        ''' descriptive name
        ''' </summary>
        Public Name As String = ""
        ''' <summary>
        ''' Has no initializer, so it is Nothing until the constructor is asked to tag or a tag is
        ''' assigned; SetEmptyTags still catches that case because VB's = comparison treats a
        ''' Nothing string as equal to "".
        ''' </summary>
        Public TAG As String
        ''' <param name="SetTag">Set TRUE when creating new with tag</param>
        Public Sub New(Optional ByVal SetTag As Boolean = False)
            MyBase.New()
            ' Only a tagged construction uses up a counter value; the parameterless form, which
            ' Clone and RedimPreserve use, leaves TAG unset and does not advance the counter.
            If SetTag Then TAG = GetNextTag()
        End Sub
        ''' <summary>
        ''' Increments the shared counter before building the text, so if NextItemTagCounter holds 4
        ''' the call returns "SOIL_5" and leaves 5 behind; a number repeats only if the counter is
        ''' set lower in between.
        ''' </summary>
        Public Shared Function GetNextTag() As String
            NextItemTagCounter = NextItemTagCounter + 1
            Return "SOIL_" & NextItemTagCounter
        End Function
        ''' <summary>
        ''' Walks the list in order and tags only entries whose TAG is empty or Nothing, leaving the
        ''' others alone. It does not compare the new numbers with tags already in the list, so the
        ''' counter should already be at or above the highest one, which GetMaxTagCounter can
        ''' supply.
        ''' </summary>
        Public Shared Sub SetEmptyTags(ByRef L As List(Of Soil))
            For Each sl In L
                If sl.TAG = "" Then sl.TAG = GetNextTag()
            Next
        End Sub

        ''' <summary>
        ''' Starts from a parameterless Soil, so no tag number is used up and ids start at -1, then
        ''' copies the listed fields one at a time. The anisotropy fields, the AnistropyLayers list,
        ''' every DistributionType field and HasUnsatParameters are not assigned here, so the clone
        ''' keeps their declared defaults, including its own new empty layer list.
        ''' </summary>
        Public Function Clone(Optional ByVal CopyDatabaseIDS As Boolean = False,
                              Optional ByVal CopyTags As Boolean = False) As Soil
            Dim S As New Soil()
            ' Without this flag the clone keeps -1 for both ids, which is the value a new record
            ' starts with, so SetNextDBIDNegative will later treat the clone as unassigned.
            If CopyDatabaseIDS Then
                S.DatabaseID = Me.DatabaseID
                S.ProjectID = Me.ProjectID
            End If
            ' With CopyTags set, source and clone carry the same tag; with the default False, the
            ' clone stays untagged until SetEmptyTags or a direct assignment tags it.
            If CopyTags Then S.TAG = TAG
            S.Name = Name
            S.Description = Description
            S.SoilType = SoilType
            S.PYmodel = PYmodel
            S.FR = FR
            S.yAngle = yAngle
            S.c = c
            S.Su = Su
            S.gt = gt
            S.gd = gd
            S.UseInVariation = UseInVariation
            ' Color is a structure, so the clone gets its own copy of the value, not a shared
            ' reference.
            S.Color = Color
            S.Kx = Kx
            S.Kz = Kz
            S.RockQu = RockQu
            S.RockQt = RockQt
            S.RockDoNotUseQu = RockDoNotUseQu
            S.RQD = RQD
            S.Krm = Krm
            S.Rock_JointsOpen = Rock_JointsOpen
            S.Model = Model
            S.SpringType = SpringType
            S.IsDrained = IsDrained
            S.IsUndrained = IsUndrained
            S.E = E
            S.Eu = Eu
            S.m = m
            S.v = v
            S.vur = vur
            S.Pref = Pref
            S.Eoed = Eoed
            S.Cv = Cv
            S.Ch = Ch
            S.Cc = Cc
            S.Cr = Cr
            S.e0 = e0
            S.kReese = kReese
            S.e50 = e50
            S.f = f
            S.SpringType = SpringType
            S.nOCR = nOCR
            S.KoNC = KoNC
            S.KaCV = KaCV
            S.KpCV = KpCV
            S.KaP = KaP
            S.KpP = KpP
            S.Kwu = Kwu
            S.rEur = rEur
            S.SimpleClayType = SimpleClayType
            S.Coefv = Coefv
            S.Coefh = Coefh
            S.Pa = Pa
            S.Bond = Bond
            S.UseParatieResistance = UseParatieResistance
            S.N60 = N60
            S.nSPT = nSPT
            S.nSPTmin = nSPTmin
            S.nSPTmax = nSPTmax
            S.D50 = D50
            S.DR = DR
            S.SVeff = SVeff
            S.SVtot = SVtot
            S.PIindex = PIindex
            S.FRcv = FRcv
            S.FRpeak = FRpeak
            S.OCR = OCR
            S.nHammer = nHammer
            S.PL = PL
            S.Ks_Nails = Ks_Nails
            S.BondNails = BondNails
            S.D10 = D10
            S.D30 = D30
            S.D60 = D60
            S.Cu = Cu
            S.Ccc = Ccc
            S.eVoid = eVoid
            S.gSolids = gSolids
            S.LLlimit = LLlimit
            S.PLlimit = PLlimit
            S.rF = rF
            S.eRF = eRF
            S.qBearingULT = qBearingULT
            S.UseClaySVEslope = UseClaySVEslope
            S.SuStart = SuStart
            S.fClaySVEslope = fClaySVEslope
            S.PercentFines = PercentFines
            S.WellGradedPercent = WellGradedPercent
            S.RatioErock_Side = RatioErock_Side
            S.UseStrainSoftening = UseStrainSoftening
            S.RatioResidualReduce = RatioResidualReduce
            S.ePeak = ePeak
            S.eResidual = eResidual

            ' The rock, strength-model and classification-code fields below are copied by both
            ' Clone and Copy, so a field added to the class needs a line in both methods.
            S.RockQuality = RockQuality
            S.RockType = RockType
            S.RockJoint_Thickness = RockJoint_Thickness
            S.RockJoint_Spacing = RockJoint_Spacing
            S.RockExactType = RockExactType
            S.PercentGravel = PercentGravel
            S.MC = MC
            S.REC = REC
            S.RockStrengthModel = RockStrengthModel
            S.FRu = FRu
            S.GSI = GSI
            S.Dhb = Dhb
            S.sci = sci
            S.mi = mi
            S.m_HB = m_HB
            S.s_HB = s_HB
            S.userDefinedFEMmodel = userDefinedFEMmodel
            S.FEMmodel = FEMmodel
            S.UnDrainedType = UnDrainedType
            S.BondConcreteWalls = BondConcreteWalls
            S.pPRES_DRY = pPRES_DRY
            S.pPRES_WET = pPRES_WET
            S.RFhs = RFhs
            S.Go = Go
            S.g70 = g70
            S.SandCharacter = SandCharacter
            S.KnownSoilType = KnownSoilType
            S.SoilDescriptionFHWADFLT2 = SoilDescriptionFHWADFLT2
            S.SoilPlasticityDescribe = SoilPlasticityDescribe
            S.SoilDescriptionFHWADFLT2_FULL = SoilDescriptionFHWADFLT2_FULL
            S.SoilDescriptionFHWADFLT2_Secondary = SoilDescriptionFHWADFLT2_Secondary
            S.USCS_Code = USCS_Code
            S.ASTMcode = ASTMcode

            ' qC and qS come last here but sit among the SPT fields in Copy; each assignment
            ' stands alone, so the order has no effect on the result.
            S.qC = qC
            S.qS = qS
            Return S
        End Function
        ''' <summary>
        ''' Overwrites the fields of an existing record in place, so every other reference to sl2
        ''' sees the new values. Unlike Clone, it never changes sl2.TAG, and it leaves sl2's
        ''' anisotropy, DistributionType and HasUnsatParameters fields as they were. sl2 must refer
        ''' to an object, because the fields are written straight onto it and it is never replaced.
        ''' </summary>
        Public Sub Copy(ByRef sl2 As Soil,
                        Optional ByVal CopyDatabaseIDS As Boolean = False)

            ' Without the flag sl2 keeps its own ids, so the record keeps its identity while its
            ' parameters are replaced by this one's.
            If CopyDatabaseIDS Then
                sl2.DatabaseID = Me.DatabaseID
                sl2.ProjectID = Me.ProjectID
            End If

            sl2.Name = Name
            sl2.Description = Description
            sl2.SoilType = SoilType
            sl2.PYmodel = PYmodel
            sl2.FR = FR
            sl2.yAngle = yAngle
            sl2.c = c
            sl2.Su = Su
            sl2.gt = gt
            sl2.gd = gd
            sl2.UseInVariation = UseInVariation
            sl2.Color = Color
            sl2.Kx = Kx
            sl2.Kz = Kz
            sl2.RockQu = RockQu
            sl2.RockQt = RockQt
            sl2.RockDoNotUseQu = RockDoNotUseQu
            sl2.RQD = RQD
            sl2.Krm = Krm
            sl2.Rock_JointsOpen = Rock_JointsOpen
            sl2.Model = Model
            sl2.SpringType = SpringType
            sl2.IsDrained = IsDrained
            sl2.IsUndrained = IsUndrained
            sl2.E = E
            sl2.Eu = Eu
            sl2.m = m
            sl2.v = v
            sl2.vur = vur
            sl2.Pref = Pref
            sl2.Eoed = Eoed
            sl2.Cv = Cv
            sl2.Ch = Ch
            sl2.Cc = Cc
            sl2.Cr = Cr
            sl2.e0 = e0
            sl2.kReese = kReese
            sl2.e50 = e50
            sl2.f = f
            sl2.SpringType = SpringType
            sl2.nOCR = nOCR
            sl2.KoNC = KoNC
            sl2.KaCV = KaCV
            sl2.KpCV = KpCV
            sl2.KaP = KaP
            sl2.KpP = KpP
            sl2.Kwu = Kwu
            sl2.rEur = rEur
            sl2.SimpleClayType = SimpleClayType
            sl2.Coefv = Coefv
            sl2.Coefh = Coefh
            sl2.Pa = Pa
            sl2.Bond = Bond
            sl2.UseParatieResistance = UseParatieResistance
            sl2.N60 = N60
            sl2.nSPT = nSPT
            sl2.nSPTmin = nSPTmin
            sl2.nSPTmax = nSPTmax
            sl2.qC = qC
            sl2.qS = qS
            sl2.D50 = D50
            sl2.DR = DR
            sl2.SVeff = SVeff
            sl2.SVtot = SVtot
            sl2.PIindex = PIindex
            sl2.FRcv = FRcv
            sl2.FRpeak = FRpeak
            sl2.OCR = OCR
            sl2.nHammer = nHammer
            sl2.PL = PL
            sl2.Ks_Nails = Ks_Nails
            sl2.BondNails = BondNails
            sl2.D10 = D10
            sl2.D30 = D30
            sl2.D60 = D60
            sl2.Cu = Cu
            sl2.Ccc = Ccc
            sl2.eVoid = eVoid
            sl2.gSolids = gSolids
            sl2.LLlimit = LLlimit
            sl2.PLlimit = PLlimit
            sl2.rF = rF
            sl2.eRF = eRF
            sl2.qBearingULT = qBearingULT
            sl2.UseClaySVEslope = UseClaySVEslope
            sl2.SuStart = SuStart
            sl2.fClaySVEslope = fClaySVEslope
            sl2.PercentFines = PercentFines
            sl2.WellGradedPercent = WellGradedPercent
            sl2.RatioErock_Side = RatioErock_Side
            sl2.UseStrainSoftening = UseStrainSoftening
            sl2.RatioResidualReduce = RatioResidualReduce
            sl2.ePeak = ePeak
            sl2.eResidual = eResidual

            sl2.RockQuality = RockQuality
            sl2.RockType = RockType
            sl2.RockJoint_Thickness = RockJoint_Thickness
            sl2.RockJoint_Spacing = RockJoint_Spacing
            sl2.RockExactType = RockExactType
            sl2.PercentGravel = PercentGravel
            sl2.MC = MC
            sl2.REC = REC
            sl2.RockStrengthModel = RockStrengthModel
            sl2.FRu = FRu
            sl2.GSI = GSI
            sl2.Dhb = Dhb
            sl2.sci = sci
            sl2.mi = mi
            sl2.m_HB = m_HB
            sl2.s_HB = s_HB
            sl2.userDefinedFEMmodel = userDefinedFEMmodel
            sl2.FEMmodel = FEMmodel
            sl2.UnDrainedType = UnDrainedType
            sl2.BondConcreteWalls = BondConcreteWalls
            sl2.pPRES_DRY = pPRES_DRY
            sl2.pPRES_WET = pPRES_WET
            sl2.RFhs = RFhs
            sl2.Go = Go
            sl2.g70 = g70
            sl2.SandCharacter = SandCharacter
            sl2.KnownSoilType = KnownSoilType
            sl2.SoilDescriptionFHWADFLT2 = SoilDescriptionFHWADFLT2
            sl2.SoilPlasticityDescribe = SoilPlasticityDescribe
            sl2.SoilDescriptionFHWADFLT2_FULL = SoilDescriptionFHWADFLT2_FULL
            sl2.SoilDescriptionFHWADFLT2_Secondary = SoilDescriptionFHWADFLT2_Secondary
            sl2.USCS_Code = USCS_Code
            sl2.ASTMcode = ASTMcode

        End Sub
        ''' <summary>
        ''' Gives a record that still has the default DatabaseID of -1 the next lower value of the
        ''' shared NextSoilCounter. A record with any other id is left unchanged, and that includes
        ''' one that got its id from an earlier call, so calling twice on one record uses only one
        ''' counter value.
        ''' </summary>
        Public Sub SetNextDBIDNegative()
            If DatabaseID = -1 Then
                ' Adding -1 steps the shared counter down: if NextSoilCounter holds -5 it becomes
                ' -6, and -6 becomes this record's id.
                NextSoilCounter = NextSoilCounter + -1
                DatabaseID = NextSoilCounter
            End If
        End Sub
        ''' <summary>
        ''' -1 is the value SetNextDBIDNegative treats as unassigned; Clone and Copy pass the
        ''' source's id along only when CopyDatabaseIDS is True.
        ''' </summary>
        Public DatabaseID As Integer = -1
        ''' <summary>
        ''' Nothing in these helpers ever sets ProjectID on its own; it is only copied together with
        ''' DatabaseID.
        ''' </summary>
        Public ProjectID As Integer = -1
        Public Description As String = ""
        Public SoilType As Integer
        Public PYmodel As Integer
        Public FR As Double
        Public yAngle As Double
        Public c As Double
        Public Su As Double
        Public gt As Double
        Public gd As Double
        ''' <summary>
        ''' Starts True, unlike the Boolean fields left to the default of False, so each new record,
        ''' including those added by RedimPreserve, has it set.
        ''' </summary>
        Public UseInVariation As Boolean = True
        Public Color As System.Drawing.Color
        Public Kx As Double
        Public Kz As Double
        Public RockQu As Double
        Public RockDoNotUseQu As Boolean
        Public RQD As Double
        Public Krm As Double
        Public Rock_JointsOpen As Boolean
        Public RockQt As Double = -1
        Public Model As Integer
        Public IsDrained As Boolean
        Public IsUndrained As Boolean
        Public E As Double
        Public Eu As Double
        Public m As Double
        Public v As Double
        Public vur As Double
        Public Pref As Double
        Public Eoed As Double
        Public Cv As Double
        Public Ch As Double
        Public Cc As Double
        Public Cr As Double
        Public e0 As Double
        Public kReese As Double
        Public e50 As Double
        Public f As Double
        Public SpringType As Integer
        Public nOCR As Double
        Public KoNC As Double
        Public KaCV As Double
        Public KpCV As Double
        Public KaP As Double
        Public KpP As Double
        Public Kwu As Double
        Public rEur As Double
        Public SimpleClayType As Integer
        Public Coefv As Double
        Public Coefh As Double
        Public Pa As Double
        Public nSPT As Double
        Public qC As Double
        Public qS As Double

        Public nSPTmin As Double = -1
        Public nSPTmax As Double = -1
        Public Bond As Double
        Public UseParatieResistance As Boolean
        Public N60 As Double
        Public D50 As Double
        Public DR As Double
        Public SVeff As Double
        Public SVtot As Double
        Public PIindex As Double
        Public FRcv As Double
        Public FRpeak As Double
        Public OCR As Double
        Public nHammer As Double
        Public PL As Double
        Public Ks_Nails As Double
        Public BondNails As Double
        Public D10 As Double
        Public D30 As Double
        Public D60 As Double
        Public Cu As Double
        Public Ccc As Double
        Public eVoid As Double
        Public gSolids As Double
        Public LLlimit As Double
        Public PLlimit As Double
        Public rF As Double
        Public eRF As Double
        Public qBearingULT As Double
        Public UseClaySVEslope As Boolean
        Public SuStart As Double
        Public fClaySVEslope As Double
        Public PercentFines As Double
        Public WellGradedPercent As Double
        Public RatioErock_Side As Double
        Public UseStrainSoftening As Boolean
        Public RatioResidualReduce As Double
        Public ePeak As Double
        Public eResidual As Double

        Public RockQuality As Integer
        Public RockType As Integer
        Public RockJoint_Thickness As Double
        Public RockJoint_Spacing As Double

        Public RockExactType As Integer
        Public PercentGravel As Double
        Public MC As Double
        Public REC As Double
        Public RockStrengthModel As Integer
        Public FRu As Double
        Public GSI As Double
        Public Dhb As Double
        Public sci As Double
        Public mi As Double
        Public m_HB As Double
        Public s_HB As Double

        Public userDefinedFEMmodel As Boolean = False
        Public FEMmodel As Integer

        ''' <summary>
        ''' Starts at 1, not 0, so a parameterless Soil and every record added by RedimPreserve
        ''' begin with UnDrainedType 1.
        ''' </summary>
        Public UnDrainedType As Integer = 1

        Public BondConcreteWalls As Double
        Public pPRES_DRY As Double
        Public pPRES_WET As Double

        ''' <summary>
        ''' Defaults to 0.9, which a new record keeps until it is assigned; Clone and Copy carry the
        ''' source's value.
        ''' </summary>
        Public RFhs As Double = 0.9
        Public Go As Double
        Public g70 As Double

        Public SandCharacter As Integer = 0
        Public KnownSoilType As Integer = 0

        ''' <summary>
        ''' GetASTMcode returns this constant for code 8, so the label text is defined in one place.
        ''' </summary>
        Public Const SoilDescriptionPrimaryCode_CL As String = "CL"
        ''' <summary>
        ''' Both code lookups fall back to this text for any code outside 0 to 66.
        ''' </summary>
        Public Const SoilDescriptionPrimaryDesc_UNK As String = "Unknown"

        ''' <summary>
        ''' Maps an integer code to a short group label. 0 means not defined, 1 to 66 run through
        ''' the groups in alphabetical symbol order from CH to SW-SM, and any other value gives
        ''' "Unknown"; for example 16 returns "GC w sand" and 67 returns "Unknown".
        ''' </summary>
        Public Shared Function GetASTMcode(codeValue As Integer) As String
            Select Case codeValue
                Case 0
                    Return "Not Defined"
                Case 1
                    Return "CH"
                Case 2
                    Return "CH w gravel"
                Case 3
                    Return "CH w sand"
                Case 4
                    Return "CH, gravelly"
                Case 5
                    Return "CH, gravelly w sand"
                Case 6
                    Return "CH, sandy"
                Case 7
                    Return "CH, sandy w gravel"
                Case 8
                    Return SoilDescriptionPrimaryCode_CL
                Case 9
                    Return "CL w gravel"
                Case 10
                    Return "CL w sand"
                Case 11
                    Return "CL, gravelly"
                Case 12
                    Return "CL, gravelly w sand"
                Case 13
                    Return "CL, sandy"
                Case 14
                    Return "CL, sandy w gravel"
                Case 15
                    Return "GC"
                Case 16
                    Return "GC w sand"
                Case 17
                    Return "GM"
                Case 18
                    Return "GM w sand"
                Case 19
                    Return "GP"
                Case 20
                    Return "GP w sand"
                Case 21
                    Return "GP-GC"
                Case 22
                    Return "GP-GC w sand"
                Case 23
                    Return "GP-GM"
                Case 24
                    Return "GP-GM w sand"
                Case 25
                    Return "GW"
                Case 26
                    Return "GW w sand"
                Case 27
                    Return "GW-GC"
                Case 28
                    Return "GW-GC w sand"
                Case 29
                    Return "GW-GM w silt"
                Case 30
                    Return "GW-GM w silt and sand"
                Case 31
                    Return "MH"
                Case 32
                    Return "MH w gravel"
                Case 33
                    Return "MH w sand"
                Case 34
                    Return "MH, gravelly"
                Case 35
                    Return "MH, gravelly w sand"
                Case 36
                    Return "MH, sandy"
                Case 37
                    Return "MH, sandy w gravel"
                Case 38
                    Return "ML"
                Case 39
                    Return "ML w gravel"
                Case 40
                    Return "ML w sand"
                Case 41
                    Return "ML, gravelly"
                Case 42
                    Return "ML, gravelly w sand"
                Case 43
                    Return "ML, sandy"
                Case 44
                    Return "ML, sandy w gravel"
                Case 45
                    Return "OL/OH"
                Case 46
                    Return "OL/OH w gravel"
                Case 47
                    Return "OL/OH, gravelly"
                Case 48
                    Return "OL/OH, gravelly w sand"
                Case 49
                    Return "OL/OH, sandy"
                Case 50
                    Return "OL/OH, sandy w gravel"
                Case 51
                    Return "SC"
                Case 52
                    Return "SC w gravel"
                Case 53
                    Return "SM"
                Case 54
                    Return "SM w gravel"
                Case 55
                    Return "SP"
                Case 56
                    Return "SP w gravel"
                Case 57
                    Return "SP-SC"
                Case 58
                    Return "SP-SC w gravel"
                Case 59
                    Return "SP-SM"
                Case 60
                    Return "SP-SM w gravel"
                Case 61
                    Return "SW"
                Case 62
                    Return "SW w gravel"
                Case 63
                    Return "SW-SC"
                Case 64
                    Return "SW-SC w gravel"
                Case 65
                    Return "SW-SM"
                Case 66
                    Return "SW-SM w gravel"
                ' Negative and too-large codes end here instead of raising an error, so the lookup
                ' returns text for every integer.
                Case Else
                    Return SoilDescriptionPrimaryDesc_UNK
            End Select
        End Function
        ''' <summary>
        ''' Uses the same numbering as GetASTMcode but returns the group symbol followed by a
        ''' spelled-out name, so a code that is added or renumbered must change both Select blocks
        ''' together. For example, 8 gives "CL: Lean CLAY" here and "CL" there, and out-of-range
        ''' codes get the same "Unknown" fallback.
        ''' </summary>
        Public Shared Function ASTMcodeDescription(codeValue As Integer) As String
            Select Case codeValue
                Case 0
                    Return "Not Defined"
                Case 1
                    Return "CH: Fat CLAY"
                Case 2
                    Return "CH: FAT Clay with Gravel"
                Case 3
                    Return "CH: Fat CLAY with Sand"
                Case 4
                    Return "CH: Gravelly Fat CLAY"
                Case 5
                    Return "CH: Gravelly Fat CLAY with Sand"
                Case 6
                    Return "CH: Sandy Fat CLAY"
                Case 7
                    Return "CH: Sandy Fat CLAY with Gravel"
                Case 8
                    Return "CL: Lean CLAY"
                Case 9
                    Return "CL: Lean CLAY with Gravel"
                Case 10
                    Return "CL: Lean CLAY with Sand"
                Case 11
                    Return "CL: Gravelly Lean CLAY"
                Case 12
                    Return "CL: Gravelly Lean CLAY with Sand"
                Case 13
                    Return "CL: Sandy Lean CLAY"
                Case 14
                    Return "CL: Sandy Lean CLAY with Gravel"
                Case 15
                    Return "GC: Clayey GRAVEL"
                Case 16
                    Return "GC: Clayey GRAVEL with Sand"
                Case 17
                    Return "GM: Silty GRAVEL"
                Case 18
                    Return "GM: Silty GRAVEL with Sand"
                Case 19
                    Return "GP: Poorly Graded GRAVEL"
                Case 20
                    Return "GP: Poorly Graded GRAVEL with Sand"
                Case 21
                    Return "GP-GC: Poorly Graded GRAVEL with Clay"
                Case 22
                    Return "GP-GC: Poorly Graded GRAVEL with Clay and Sand"
                Case 23
                    Return "GP-GM: Poorly Graded GRAVEL with Silt"
                Case 24
                    Return "GP-GM: Poorly Graded GRAVEL with Silt and Sand"
                Case 25
                    Return "GW: Well-Graded GRAVEL"
                Case 26
                    Return "GW: Well-Graded GRAVEL with Sand"
                Case 27
                    Return "GW-GC: Well-Graded GRAVEL with Clay"
                Case 28
                    Return "GW-GC: Well-Graded GRAVEL with Clay and Sand"
                Case 29
                    Return "GW-GM: Well-Graded GRAVEL with Silt"
                Case 30
                    Return "GW-GM: Well-Graded GRAVEL with Silt and Sand"
                Case 31
                    Return "MH: Elastic SILT"
                Case 32
                    Return "MH: Elastic SILT with Gravel"
                Case 33
                    Return "MH: Elastic SILT with Sand"
                Case 34
                    Return "MH: Gravelly Elastic SILT"
                Case 35
                    Return "MH: Gravelly Elastic SILT with Sand"
                Case 36
                    Return "MH: Sandy Elastic SILT"
                Case 37
                    Return "MH: Sandy Elastic SILT with Gravel"
                Case 38
                    Return "ML: SILT"
                Case 39
                    Return "ML: SILT with Gravel"
                Case 40
                    Return "ML: SILT with Sand"
                Case 41
                    Return "ML: Gravelly SILT"
                Case 42
                    Return "ML: Gravelly SILT with Sand"
                Case 43
                    Return "ML: Sandy SILT"
                Case 44
                    Return "ML: Sandy SILT with Gravel"
                Case 45
                    Return "OL/OH: ORGANIC SOIL"
                Case 46
                    Return "OL/OH: ORGANIC SOIL with Gravel"
                Case 47
                    Return "OL/OH: Gravelly ORGANIC SOIL"
                Case 48
                    Return "OL/OH: Gravelly ORGANIC SOIL with Sand"
                Case 49
                    Return "OL/OH: Sandy ORGANIC SOIL"
                Case 50
                    Return "OL/OH: Sandy ORGANIC SOIL with Gravel"
                Case 51
                    Return "SC: Clayey SAND"
                Case 52
                    Return "SC: Clayey SAND with Gravel"
                Case 53
                    Return "SM: Silty SAND"
                Case 54
                    Return "SM: Silty SAND with Gravel"
                Case 55
                    Return "SP: Poorly Graded SAND"
                Case 56
                    Return "SP: Poorly Graded SAND with Gravel"
                Case 57
                    Return "SP-SC: Poorly Graded SAND with Clay"
                Case 58
                    Return "SP-SC: Poorly Graded SAND with Clay and Gravel"
                Case 59
                    Return "SP-SM: Poorly Graded SAND with Silt"
                Case 60
                    Return "SP-SM: Poorly Graded SAND with Silt and Gravel"
                Case 61
                    Return "SW: Well-Graded SAND"
                Case 62
                    Return "SW: Well-Graded SAND with Gravel"
                Case 63
                    Return "SW-SC: Well-Graded SAND with Clay"
                Case 64
                    Return "SW-SC: Well-Graded SAND with Clay and Gravel"
                Case 65
                    Return "SW-SM: Well-Graded SAND with Silt"
                Case 66
                    Return "SW-SM: Well-Graded SAND with Silt and Gravel"
                ' Same fallback as GetASTMcode, so both lookups agree on every code outside 0 to
                ' 66.
                Case Else
                    Return SoilDescriptionPrimaryDesc_UNK
            End Select
        End Function

        ''' <summary>
        ''' Strength anisotropy model
        ''' </summary>
        Public AnisotropyModel As Integer = 0
        ''' <summary>
        ''' The anisotropy settings and layer list are left out of both field lists in Clone and
        ''' Copy, so a clone starts with these defaults and Copy leaves the target's own values in
        ''' place.
        ''' </summary>
        Public AnisotropyRatio As Double = 1
        Public AnisotropyAngle As Double = 0
        ''' <summary>
        ''' The initializer runs for each new record, so every Soil gets its own layer list and
        ''' records made with New never share one.
        ''' </summary>
        Public AnistropyLayers As List(Of StrengthAnisotropyLayer) = New List(Of StrengthAnisotropyLayer)

        ''' <summary>
        ''' All six classification codes start at 0 and are carried over by both Clone and Copy.
        ''' </summary>
        Public SoilDescriptionFHWADFLT2 As Integer = 0
        Public SoilPlasticityDescribe As Integer = 0
        Public SoilDescriptionFHWADFLT2_FULL As Integer = 0
        Public SoilDescriptionFHWADFLT2_Secondary As Integer = 0
        Public USCS_Code As Integer = 0
        Public ASTMcode As Integer = 0

        Public DistributionTypeGlobal As Integer = 0

        ''' <summary>
        ''' The per-parameter DistributionType fields start at -1, while DistributionTypeGlobal
        ''' starts at 0; Clone and Copy copy none of them.
        ''' </summary>
        Public DistributionType_FR As Integer = -1
        Public DistributionType_C As Integer = -1
        Public DistributionType_Su As Integer = -1
        Public DistributionType_E As Integer = -1
        Public DistributionType_K As Integer = -1
        Public DistributionType_Kx As Integer = -1
        Public DistributionType_Kz As Integer = -1

        ''' <summary>
        ''' Clone and Copy do not carry this flag, so a clone always starts with False.
        ''' </summary>
        Public HasUnsatParameters As Boolean = False

        ''' <summary>
        ''' Resizes the list so that n becomes its last index, keeping the existing entries at their
        ''' positions, so the list ends with n+1 items. For example, with 5 entries and n = 2 the
        ''' entries at indices 4 and 3 are removed, leaving 3; with 2 entries and n = 3 two new
        ''' records are added, making 4; n = -1 empties the list. n is passed ByRef but is never
        ''' changed.
        ''' </summary>
        Public Shared Sub RedimPreserve(ByRef s As List(Of Soil), ByRef n As Integer)
            Dim np = s.Count - 1
            ' np is the current last index, so it is -1 for an empty list; equal indices leave the
            ' list untouched.
            If np > n Then
                ' Removing from the highest index downward means every RemoveAt targets the
                ' current last item, so the indices still to be removed stay valid.
                For i = np To n + 1 Step -1
                    s.RemoveAt(i)
                Next
            ElseIf np < n Then
                For i = np + 1 To n
                    ' Added records come from the parameterless constructor, so they have no tag,
                    ' DatabaseID -1 and default parameters; SetEmptyTags and SetNextDBIDNegative
                    ' can fill those in afterwards.
                    s.Add(New Soil())
                Next
            End If
        End Sub
        ''' <summary>
        ''' Points the caller's variable at a new clone of this record, not at the object S referred
        ''' to before, which is left unmodified. Use Copy when an existing object must receive the
        ''' values.
        ''' </summary>
        Public Sub CopyTo(ByRef S As Soil, Optional ByVal CopyDatabaseIDS As Boolean = False, Optional ByVal CopyTags As Boolean = False)
            If S Is Nothing Then
                S = New Soil
            End If
            ' Since S is ByRef, the caller's variable receives Clone's result whatever it held
            ' before the call.
            S = Clone(CopyDatabaseIDS, CopyTags)
        End Sub

        ''' <summary>
        ''' Rebuilds S2 as a list of clones of s1's records in the same order. Unlike Clone, both
        ''' flags default to True here, so ids and tags are carried over unless the caller turns
        ''' them off.
        ''' </summary>
        Public Shared Sub CopyArray(ByRef s1 As List(Of Soil), ByRef S2 As List(Of Soil), Optional ByVal CopyDatabaseIDS As Boolean = True, Optional ByVal CopyTags As Boolean = True)
            Dim n = s1.Count - 1
            ' Creating the list when S2 is Nothing works because S2 is ByRef, so the caller's
            ' variable gets the new list.
            If S2 Is Nothing Then S2 = New List(Of Soil)
            ' S2 is emptied before s1 is read, so s1 and S2 must be different lists; passing one
            ' list for both would leave it empty.
            S2.Clear()
            For i = 0 To n
                ' Every entry is a separate clone, so later changes to a record in S2 do not reach
                ' the matching record in s1.
                S2.Add(s1(i).Clone(CopyDatabaseIDS, CopyTags))
            Next

        End Sub

        ''' <summary>
        ''' Returns the largest number found after the underscore in tags such as "SOIL_12" across
        ''' the list, or 0 when the list is empty or no tag fits that pattern. Setting
        ''' NextItemTagCounter to the result makes the next GetNextTag return a number above every
        ''' parsed tag. Split is called on each TAG directly, so every entry must have a tag, for
        ''' instance after SetEmptyTags.
        ''' </summary>
        Public Shared Function GetMaxTagCounter(ByRef L As List(Of Soil)) As Integer
            Dim k As Integer
            Dim SpTags As String()
            ' The running maximum lives in the function's own return variable, so a list with no
            ' usable tag returns this starting 0.
            GetMaxTagCounter = 0
            For Each sl In L
                ' Splitting on the underscore turns "SOIL_12" into the two parts "SOIL" and "12".
                SpTags = sl.TAG.Split("_"c)
                ' An upper bound of 1 means exactly two parts, so a tag with no underscore, or
                ' with more than one such as "A_B_3", is skipped.
                If SpTags IsNot Nothing AndAlso SpTags.GetUpperBound(0) = 1 Then
                    ' TryParse skips tags whose second part is not an integer, such as "SOIL_x",
                    ' instead of raising an error; for a parsed value of 12 the maximum becomes at
                    ' least 12.
                    If Int32.TryParse(SpTags(1), k) Then
                        GetMaxTagCounter = Math.Max(GetMaxTagCounter, k)
                    End If
                End If

            Next

        End Function

    End Class

End Module
