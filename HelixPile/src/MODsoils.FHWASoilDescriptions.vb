' These Soil members compute stiffness for a given stress and overconsolidation state, derive
' density and an at-rest coefficient, and blend one soil into another by a ratio. They also
' translate between integer codes, short text codes and display labels for the FHWA general soil
' types, plasticity, primary and secondary descriptions, and rock types. Blending runs every
' numeric property through AdjustProperty, a linear interpolation, except friction angle, which is
' blended on its tangent. Each lookup comes as a forward map and a reverse parser, and every one
' falls back to a fixed default instead of throwing on an unknown value. The labels and codes come
' from shared constants and a secondary table defined outside this class.
Imports HelixPile.ModGlobals
Imports MathNet.Numerics.Integration
Imports OpenTK.Graphics.OpenGL
Imports SAP2000v1
Imports System.ComponentModel
Imports TPD4Engine

Partial Module MODsoils
    Partial Public Class Soil
        ''' <summary>
        ''' Chooses stiffness by SpringType. An OCR of exactly 1 takes the loading branch; any other
        ''' OCR, including values below 1, takes the unload/reload branch scaled by rEur (or rkur
        ''' for type 2). For example, E=20000, SVeff=50, Pref=100 and m=0.5 give 20000·0.7071 ≈
        ''' 14142; with OCR=2 and rEur=3 that becomes ≈ 42426. A SpringType outside 0–3 matches no
        ''' case and returns 0. Neither ByRef argument is changed, and Pref must be nonzero for
        ''' types 1 and 3.
        ''' </summary>
        Public Function GetEatSVE(ByRef myOCR As Double, ByRef SVeff As Double) As Double
            Select Case SpringType
                Case 0      'constant
                    If myOCR = 1 Then
                        GetEatSVE = E
                    Else
                        GetEatSVE = E * rEur
                    End If
                ' The power law makes stiffness grow with effective stress: SVeff equal to Pref
                ' returns E unchanged, and m=0 makes the result independent of stress.
                Case 1      '.eta ˙E = E0(p/p0)^m
                    If myOCR = 1 Then
                        GetEatSVE = E * (SVeff / Pref) ^ m
                    Else
                        GetEatSVE = E * rEur * (SVeff / Pref) ^ m   'Sempre OCR=1 can be used !!!
                    End If
                ' This branch ignores SVeff and returns f, multiplied by rkur when OCR isn't 1.
                Case 2      '.k = k0 * p
                    If myOCR = 1 Then
                        GetEatSVE = f
                    Else
                        GetEatSVE = f * rkur
                    End If
                ' This evaluates the same expression as case 1; the c and FR terms in the label
                ' are not used in this calculation.
                Case 3      '.Eur = KRc · k3 · pa · (c·cotFR+SVec·)/pa )^n_ur
                    If myOCR = 1 Then
                        GetEatSVE = E * (SVeff / Pref) ^ m
                    Else
                        GetEatSVE = E * rEur * (SVeff / Pref) ^ m   'Sempre OCR=1 can be used !!!
                    End If
            End Select
        End Function
        ''' <summary>
        ''' Return Soil's Density in Kg/m3 or in #/f3
        ''' </summary>
        ''' <returns></returns>
        Public Function rho()
            ' Density is unit weight gt times ConvG divided by gravitational acceleration: 32.1768
            ' for UnitSystem 1, 9.81 for any other value. For example, gt=18 and ConvG=1000 give
            ' 18000/9.81 ≈ 1834.9. No return type is declared, so the value comes back as Object.
            If MOD_3D_Project.GeneralInfo.UnitSystem = 1 Then
                Return gt * MOD_3D_Project.GeneralInfo.ConvG / 32.1768
            Else
                Return gt * MOD_3D_Project.GeneralInfo.ConvG / 9.81
            End If
        End Function

        ''' <summary>
        ''' S = S * (1-RAT) + SoilMix * RAT
        ''' </summary>
        Public Shared Sub AdjustSoilsMix(ByRef S As Soil, ByRef SoilMix As Soil, ByRef RAT As Double, ByRef IsRadians As Boolean, ByRef UseRadians As Boolean, ByRef ForceSecondSoilType As Boolean)

            ' S is overwritten in place and SoilMix is only read. RAT=0 keeps S, RAT=1 copies
            ' SoilMix, and gd 16 blended with 20 at RAT=0.25 gives 17. Properties not listed here
            ' (KoNC, m, Pref, f, rkur, FRcv and others) keep S's values.
            S.gd = AdjustProperty(S.gd, SoilMix.gd, RAT)

            S.gt = AdjustProperty(S.gt, SoilMix.gt, RAT)

            S.c = AdjustProperty(S.c, SoilMix.c, RAT)

            S.E = AdjustProperty(S.E, SoilMix.E, RAT)

            S.rEur = AdjustProperty(S.rEur, SoilMix.rEur, RAT)

            'FR
            If IsRadians = True Then
                ' Friction is blended through tangents, so the result is not a linear mix of
                ' angles. tan30°=0.5774 and tan40°=0.8391 at RAT=0.5 average to 0.7082, and the
                ' arctangent is ≈35.3°, not 35°. IsRadians says whether the stored FR values are
                ' already in radians; Atan always yields radians.
                S.FR = Math.Atan(AdjustProperty(Math.Tan(S.FR), Math.Tan(SoilMix.FR), RAT))
            Else
                S.FR = Math.Atan(AdjustProperty(Math.Tan(RAD(S.FR)), Math.Tan(RAD(SoilMix.FR)), RAT))
            End If
            ' The blended angle stays in radians only when UseRadians is True. With IsRadians
            ' False and UseRadians True, S.FR changes units from degrees to radians, while KoJacky
            ' expects degrees.
            If UseRadians = False Then S.FR = DEG(S.FR)

            ' Type codes are categorical and cannot be interpolated, so they are replaced only on
            ' request; otherwise S keeps its own SoilType and SpringType even at RAT=1.
            If ForceSecondSoilType = True Then
                S.SoilType = SoilMix.SoilType
                S.SpringType = SoilMix.SpringType
            End If

            S.Kx = AdjustProperty(S.Kx, SoilMix.Kx, RAT)

            S.Kz = AdjustProperty(S.Kz, SoilMix.Kz, RAT)

            S.v = AdjustProperty(S.v, SoilMix.v, RAT)

            S.qBearingULT = AdjustProperty(S.qBearingULT, SoilMix.qBearingULT, RAT)

        End Sub

        ''' <summary>
        ''' Linear interpolation between val1 (RAT=0) and val2 (RAT=1). A RAT outside 0–1
        ''' extrapolates, for example 10 and 20 at RAT=1.5 give 25. The ByRef arguments are not
        ''' modified.
        ''' </summary>
        Public Shared Function AdjustProperty(ByRef val1 As Double, ByRef val2 As Double, ByRef RAT As Double) As Double
            AdjustProperty = val1 * (1 - RAT) + val2 * RAT
        End Function

        ''' <summary>
        ''' Applies the per-soil reset to every item; an empty list does nothing, and a Nothing list
        ''' throws on the For Each.
        ''' </summary>
        Public Shared Sub ResetKoForClaysIfZero(ByRef L As List(Of Soil))
            For Each s As Soil In L
                s.ResetKoForClaysIfZero()
            Next

        End Sub
        Public Sub ResetKoForClaysIfZero()
            ' Only SoilType 1 with KoNC exactly 0 is filled, so a nonzero KoNC is kept. Passing
            ' OCR 1 makes the nOCR factor equal 1, so the stored value is the normally
            ' consolidated coefficient.
            If SoilType = 1 AndAlso KoNC = 0 Then
                KoNC = KoJacky(1.0)
            End If
        End Sub

        ''' <summary>
        ''' Computes 1 − sin φ, treating FR (or FRcv) as degrees because RAD is applied, then scales
        ''' by OCR^nOCR. For example, FR=30 gives 0.5, and OCR=4 with nOCR=0.5 doubles it to 1.0.
        ''' </summary>
        Public Function KoJacky(ByRef MyOCR As Double) As Double

            KoJacky = 1 - Math.Sin(RAD(FR))
            ' For SoilType 1, a positive FRcv replaces FR; a zero or negative FRcv falls back to
            ' FR.
            If SoilType = 1 AndAlso FRcv > 0 Then
                KoJacky = 1 - Math.Sin(RAD(FRcv))
            End If
            KoJacky = KoJacky * MyOCR ^ nOCR

        End Function

#Region "Soil Type Description (FHWA-NHI-07-031_DFLTS2 Manual)"
        ''' <summary>
        ''' General types are indexed 0–5, with 4 as rock; any other index returns an empty string
        ''' rather than a label. This numbering differs from the SoilType numbering in
        ''' ConvertPrimaryDescriptionToSoilType, where rock is 5.
        ''' </summary>
        Public Shared Function GetGeneralSoilTypeCodeFHWADFLT2(ByVal typeID As Integer) As String
            Select Case typeID
                Case 0 : Return "NONE"
                Case 1 : Return "Cohesive"
                Case 2 : Return "Intermediate Geomaterials"
                Case 3 : Return "Non-Cohesive"
                Case 4 : Return SoilDescriptionPrimaryDesc_ROCK
                Case 5 : Return "Variable"
                Case Else : Return ""
            End Select
        End Function
        ''' <summary>
        ''' The description is the same string as the code, so both can be stored or shown
        ''' interchangeably.
        ''' </summary>
        Public Shared Function GetGeneralSoilTypeDescriptionFHWADFLT2(ByVal typeID As Integer) As String
            Return GetGeneralSoilTypeCodeFHWADFLT2(typeID)
        End Function
        ''' <summary>
        ''' Trims but does not change case, so "cohesive" is rejected with −1, unlike the plasticity
        ''' and primary parsers, which upper-case. A Nothing code throws on Trim.
        ''' </summary>
        Public Shared Function GetGeneralSoilTypeFromCodeFHWADFLT2(ByVal code As String) As Integer
            Dim s As String = code.Trim()
            Select Case s
                Case "NONE" : Return 0
                Case "Cohesive" : Return 1
                Case "Intermediate Geomaterials" : Return 2
                Case "Non-Cohesive" : Return 3
                Case SoilDescriptionPrimaryDesc_ROCK : Return 4
                Case "Variable" : Return 5
                Case Else : Return -1
            End Select
        End Function
        ''' <summary>
        ''' Validity simply means the parser does not return −1, so it has the same case sensitivity
        ''' and trimming.
        ''' </summary>
        Public Shared Function IsValidGeneralSoilTypeCodeFHWADFLT2(ByVal code As String) As Boolean
            Return GetGeneralSoilTypeFromCodeFHWADFLT2(code) <> -1
        End Function
        ''' <summary>
        ''' The list order matches typeIDs 0–5, so a list index can be passed to
        ''' GetGeneralSoilTypeCodeFHWADFLT2 and the same text returns. An out-of-range typeID never
        ''' appears here.
        ''' </summary>
        Public Shared Function GetAllGeneralSoilTypeCodesFHWADFLT2() As List(Of String)
            Dim list As New List(Of String)
            list.Add("NONE")
            list.Add("Cohesive")
            list.Add("Intermediate Geomaterials")
            list.Add("Non-Cohesive")
            list.Add(SoilDescriptionPrimaryDesc_ROCK)
            list.Add("Variable")
            Return list
        End Function

#End Region

#Region "Soil Plasticity (FHWA-NHI-07-031_DFLTS2 Manual)"
        ''' <summary>
        ''' Any unlisted plasticity value maps to the NA code instead of failing.
        ''' </summary>
        Public Shared Function GetSoilPlasticityCode(ByVal plasticityType As Integer) As String
            Select Case plasticityType
                Case SoilPlasticityType_NA : Return SoilPlasticityCode_NA
                Case SoilPlasticityType_LP : Return SoilPlasticityCode_LP
                Case SoilPlasticityType_HP : Return SoilPlasticityCode_HP
                Case Else
                    Return SoilPlasticityCode_NA
            End Select
        End Function

        Public Shared Function GetSoilPlasticityDescription(ByVal plasticityType As Integer) As String
            Select Case plasticityType
                Case SoilPlasticityType_NA : Return SoilPlasticityDesc_NA
                Case SoilPlasticityType_LP : Return SoilPlasticityDesc_LP
                Case SoilPlasticityType_HP : Return SoilPlasticityDesc_HP
                Case Else
                    Return SoilPlasticityDesc_NA
            End Select
        End Function

        ''' <summary>
        ''' Input is trimmed and upper-cased before matching. An unknown code returns the NA type,
        ''' so a caller cannot tell a bad code from an explicit NA.
        ''' </summary>
        Public Shared Function GetSoilPlasticityFromCode(ByVal code As String) As Integer
            Dim s As String = code.Trim().ToUpper()
            Select Case s
                Case SoilPlasticityCode_NA : Return SoilPlasticityType_NA
                Case SoilPlasticityCode_LP : Return SoilPlasticityType_LP
                Case SoilPlasticityCode_HP : Return SoilPlasticityType_HP
                Case Else
                    Return SoilPlasticityType_NA
            End Select
        End Function

        ''' <summary>
        ''' Chains the parser and the description lookup, so an unrecognized code yields the NA
        ''' description.
        ''' </summary>
        Public Shared Function GetSoilPlasticityDescriptionFromCode(ByVal code As String) As String
            Return GetSoilPlasticityDescription(GetSoilPlasticityFromCode(code))
        End Function

#End Region

#Region "Soil Type & Description from FHWA-NHI-07-031_DFLTS2"
        'Primary Descriptions
        Public Shared Function ConvertPrimaryDescriptionToSoilType(ByVal primaryDescription As Integer) As Integer
            ' Groups primary descriptions into SoilType values: the SA group to 0, CL group to 1,
            ' SI group to 2, GR group to 3, BAS/LMSTN/ROCK/SASTN/SISTN/WROCK to 5, and
            ' ASPH/CONC/PT/TRASH/UNK/NOSMP to 4. CLSA and any unlisted value go to 0. Descriptions
            ' mapped to 1 receive the SoilType 1 treatment in ResetKoForClaysIfZero and KoJacky.
            Select Case primaryDescription
                Case SoilDescriptionPrimary_GRSA, SoilDescriptionPrimary_SA, SoilDescriptionPrimary_SISA : Return 0
                Case SoilDescriptionPrimary_CL, SoilDescriptionPrimary_GRCL, SoilDescriptionPrimary_ORCL, SoilDescriptionPrimary_SACL, SoilDescriptionPrimary_SICL : Return 1
                Case SoilDescriptionPrimary_CLSI, SoilDescriptionPrimary_GRSI, SoilDescriptionPrimary_ORSI, SoilDescriptionPrimary_SASI, SoilDescriptionPrimary_SI : Return 2
                Case SoilDescriptionPrimary_CLGR, SoilDescriptionPrimary_GR, SoilDescriptionPrimary_SAGR, SoilDescriptionPrimary_SIGR : Return 3
                Case SoilDescriptionPrimary_BAS, SoilDescriptionPrimary_LMSTN, SoilDescriptionPrimary_ROCK, SoilDescriptionPrimary_SASTN, SoilDescriptionPrimary_SISTN, SoilDescriptionPrimary_WROCK : Return 5
                Case SoilDescriptionPrimary_ASPH, SoilDescriptionPrimary_CONC, SoilDescriptionPrimary_PT, SoilDescriptionPrimary_TRASH : Return 4
                Case SoilDescriptionPrimary_CLSA : Return 0
                Case SoilDescriptionPrimary_UNK, SoilDescriptionPrimary_NOSMP : Return 4
                Case Else
                    Return 0
            End Select
        End Function
        ''' <summary>
        ''' Labels the SoilType numbering produced by ConvertPrimaryDescriptionToSoilType, with 4 as
        ''' a plain literal and any other value as the unknown description. It reads no instance
        ''' state even though it is not Shared.
        ''' </summary>
        Public Function GetSoilTypeDescription(ByVal soilTypeValue As Integer) As String
            Select Case soilTypeValue
                Case 0 : Return SoilDescriptionPrimaryDesc_SA
                Case 1 : Return SoilDescriptionPrimaryDesc_CL
                Case 2 : Return SoilDescriptionPrimaryDesc_SI

                Case 3 : Return SoilDescriptionPrimaryDesc_GR

                Case 4 : Return "Intermediate Materials"

                Case 5 : Return SoilDescriptionPrimaryDesc_ROCK

                Case Else
                    Return SoilDescriptionPrimaryDesc_UNK
            End Select

        End Function
        ''' <summary>
        ''' One case per primary description constant; any unlisted value returns the UNK code.
        ''' </summary>
        Public Shared Function GetSoilDescriptionPrimaryCode(ByVal soilDescType As Integer) As String
            Select Case soilDescType
                Case SoilDescriptionPrimary_UNK : Return SoilDescriptionPrimaryCode_UNK
                Case SoilDescriptionPrimary_ASPH : Return SoilDescriptionPrimaryCode_ASPH
                Case SoilDescriptionPrimary_BAS : Return SoilDescriptionPrimaryCode_BAS
                Case SoilDescriptionPrimary_CL : Return SoilDescriptionPrimaryCode_CL
                Case SoilDescriptionPrimary_CLGR : Return SoilDescriptionPrimaryCode_CLGR
                Case SoilDescriptionPrimary_CLSA : Return SoilDescriptionPrimaryCode_CLSA
                Case SoilDescriptionPrimary_CLSI : Return SoilDescriptionPrimaryCode_CLSI
                Case SoilDescriptionPrimary_CONC : Return SoilDescriptionPrimaryCode_CONC
                Case SoilDescriptionPrimary_GR : Return SoilDescriptionPrimaryCode_GR
                Case SoilDescriptionPrimary_GRCL : Return SoilDescriptionPrimaryCode_GRCL
                Case SoilDescriptionPrimary_GRSA : Return SoilDescriptionPrimaryCode_GRSA
                Case SoilDescriptionPrimary_GRSI : Return SoilDescriptionPrimaryCode_GRSI
                Case SoilDescriptionPrimary_LMSTN : Return SoilDescriptionPrimaryCode_LMSTN
                Case SoilDescriptionPrimary_NOSMP : Return SoilDescriptionPrimaryCode_NOSMP
                Case SoilDescriptionPrimary_ORCL : Return SoilDescriptionPrimaryCode_ORCL
                Case SoilDescriptionPrimary_ORSI : Return SoilDescriptionPrimaryCode_ORSI
                Case SoilDescriptionPrimary_PT : Return SoilDescriptionPrimaryCode_PT
                Case SoilDescriptionPrimary_ROCK : Return SoilDescriptionPrimaryCode_ROCK
                Case SoilDescriptionPrimary_SA : Return SoilDescriptionPrimaryCode_SA
                Case SoilDescriptionPrimary_SACL : Return SoilDescriptionPrimaryCode_SACL
                Case SoilDescriptionPrimary_SAGR : Return SoilDescriptionPrimaryCode_SAGR
                Case SoilDescriptionPrimary_SASI : Return SoilDescriptionPrimaryCode_SASI
                Case SoilDescriptionPrimary_SASTN : Return SoilDescriptionPrimaryCode_SASTN
                Case SoilDescriptionPrimary_SI : Return SoilDescriptionPrimaryCode_SI
                Case SoilDescriptionPrimary_SICL : Return SoilDescriptionPrimaryCode_SICL
                Case SoilDescriptionPrimary_SIGR : Return SoilDescriptionPrimaryCode_SIGR
                Case SoilDescriptionPrimary_SISA : Return SoilDescriptionPrimaryCode_SISA
                Case SoilDescriptionPrimary_SISTN : Return SoilDescriptionPrimaryCode_SISTN
                Case SoilDescriptionPrimary_TRASH : Return SoilDescriptionPrimaryCode_TRASH
                Case SoilDescriptionPrimary_WROCK : Return SoilDescriptionPrimaryCode_WROCK
                Case Else : Return SoilDescriptionPrimaryCode_UNK
            End Select
        End Function

        ''' <summary>
        ''' Mirrors GetSoilDescriptionPrimaryCode case for case but returns the display text; any
        ''' unlisted value returns the UNK description.
        ''' </summary>
        Public Shared Function GetSoilDescriptionPrimaryDescription(ByVal soilDescType As Integer) As String
            Select Case soilDescType
                Case SoilDescriptionPrimary_UNK : Return SoilDescriptionPrimaryDesc_UNK
                Case SoilDescriptionPrimary_ASPH : Return SoilDescriptionPrimaryDesc_ASPH
                Case SoilDescriptionPrimary_BAS : Return SoilDescriptionPrimaryDesc_BAS
                Case SoilDescriptionPrimary_CL : Return SoilDescriptionPrimaryDesc_CL
                Case SoilDescriptionPrimary_CLGR : Return SoilDescriptionPrimaryDesc_CLGR
                Case SoilDescriptionPrimary_CLSA : Return SoilDescriptionPrimaryDesc_CLSA
                Case SoilDescriptionPrimary_CLSI : Return SoilDescriptionPrimaryDesc_CLSI
                Case SoilDescriptionPrimary_CONC : Return SoilDescriptionPrimaryDesc_CONC
                Case SoilDescriptionPrimary_GR : Return SoilDescriptionPrimaryDesc_GR
                Case SoilDescriptionPrimary_GRCL : Return SoilDescriptionPrimaryDesc_GRCL
                Case SoilDescriptionPrimary_GRSA : Return SoilDescriptionPrimaryDesc_GRSA
                Case SoilDescriptionPrimary_GRSI : Return SoilDescriptionPrimaryDesc_GRSI
                Case SoilDescriptionPrimary_LMSTN : Return SoilDescriptionPrimaryDesc_LMSTN
                Case SoilDescriptionPrimary_NOSMP : Return SoilDescriptionPrimaryDesc_NOSMP
                Case SoilDescriptionPrimary_ORCL : Return SoilDescriptionPrimaryDesc_ORCL
                Case SoilDescriptionPrimary_ORSI : Return SoilDescriptionPrimaryDesc_ORSI
                Case SoilDescriptionPrimary_PT : Return SoilDescriptionPrimaryDesc_PT
                Case SoilDescriptionPrimary_ROCK : Return SoilDescriptionPrimaryDesc_ROCK
                Case SoilDescriptionPrimary_SA : Return SoilDescriptionPrimaryDesc_SA
                Case SoilDescriptionPrimary_SACL : Return SoilDescriptionPrimaryDesc_SACL
                Case SoilDescriptionPrimary_SAGR : Return SoilDescriptionPrimaryDesc_SAGR
                Case SoilDescriptionPrimary_SASI : Return SoilDescriptionPrimaryDesc_SASI
                Case SoilDescriptionPrimary_SASTN : Return SoilDescriptionPrimaryDesc_SASTN
                Case SoilDescriptionPrimary_SI : Return SoilDescriptionPrimaryDesc_SI
                Case SoilDescriptionPrimary_SICL : Return SoilDescriptionPrimaryDesc_SICL
                Case SoilDescriptionPrimary_SIGR : Return SoilDescriptionPrimaryDesc_SIGR
                Case SoilDescriptionPrimary_SISA : Return SoilDescriptionPrimaryDesc_SISA
                Case SoilDescriptionPrimary_SISTN : Return SoilDescriptionPrimaryDesc_SISTN
                Case SoilDescriptionPrimary_TRASH : Return SoilDescriptionPrimaryDesc_TRASH
                Case SoilDescriptionPrimary_WROCK : Return SoilDescriptionPrimaryDesc_WROCK
                Case Else : Return SoilDescriptionPrimaryDesc_UNK
            End Select
        End Function

        ''' <summary>
        ''' Trims and upper-cases before matching against the code constants, so a mixed-case entry
        ''' still matches an uppercase constant. Any unmatched text, including an empty string,
        ''' returns UNK; a Nothing code throws on Trim.
        ''' </summary>
        Public Shared Function GetSoilDescriptionPrimaryFromCode(ByVal code As String) As Integer
            Dim s As String = code.Trim().ToUpper()
            Select Case s
                Case SoilDescriptionPrimaryCode_UNK : Return SoilDescriptionPrimary_UNK
                Case SoilDescriptionPrimaryCode_ASPH : Return SoilDescriptionPrimary_ASPH
                Case SoilDescriptionPrimaryCode_BAS : Return SoilDescriptionPrimary_BAS
                Case SoilDescriptionPrimaryCode_CL : Return SoilDescriptionPrimary_CL
                Case SoilDescriptionPrimaryCode_CLGR : Return SoilDescriptionPrimary_CLGR
                Case SoilDescriptionPrimaryCode_CLSA : Return SoilDescriptionPrimary_CLSA
                Case SoilDescriptionPrimaryCode_CLSI : Return SoilDescriptionPrimary_CLSI
                Case SoilDescriptionPrimaryCode_CONC : Return SoilDescriptionPrimary_CONC
                Case SoilDescriptionPrimaryCode_GR : Return SoilDescriptionPrimary_GR
                Case SoilDescriptionPrimaryCode_GRCL : Return SoilDescriptionPrimary_GRCL
                Case SoilDescriptionPrimaryCode_GRSA : Return SoilDescriptionPrimary_GRSA
                Case SoilDescriptionPrimaryCode_GRSI : Return SoilDescriptionPrimary_GRSI
                Case SoilDescriptionPrimaryCode_LMSTN : Return SoilDescriptionPrimary_LMSTN
                Case SoilDescriptionPrimaryCode_NOSMP : Return SoilDescriptionPrimary_NOSMP
                Case SoilDescriptionPrimaryCode_ORCL : Return SoilDescriptionPrimary_ORCL
                Case SoilDescriptionPrimaryCode_ORSI : Return SoilDescriptionPrimary_ORSI
                Case SoilDescriptionPrimaryCode_PT : Return SoilDescriptionPrimary_PT
                Case SoilDescriptionPrimaryCode_ROCK : Return SoilDescriptionPrimary_ROCK
                Case SoilDescriptionPrimaryCode_SA : Return SoilDescriptionPrimary_SA
                Case SoilDescriptionPrimaryCode_SACL : Return SoilDescriptionPrimary_SACL
                Case SoilDescriptionPrimaryCode_SAGR : Return SoilDescriptionPrimary_SAGR
                Case SoilDescriptionPrimaryCode_SASI : Return SoilDescriptionPrimary_SASI
                Case SoilDescriptionPrimaryCode_SASTN : Return SoilDescriptionPrimary_SASTN
                Case SoilDescriptionPrimaryCode_SI : Return SoilDescriptionPrimary_SI
                Case SoilDescriptionPrimaryCode_SICL : Return SoilDescriptionPrimary_SICL
                Case SoilDescriptionPrimaryCode_SIGR : Return SoilDescriptionPrimary_SIGR
                Case SoilDescriptionPrimaryCode_SISA : Return SoilDescriptionPrimary_SISA
                Case SoilDescriptionPrimaryCode_SISTN : Return SoilDescriptionPrimary_SISTN
                Case SoilDescriptionPrimaryCode_TRASH : Return SoilDescriptionPrimary_TRASH
                Case SoilDescriptionPrimaryCode_WROCK : Return SoilDescriptionPrimary_WROCK
                Case Else : Return SoilDescriptionPrimary_UNK
            End Select
        End Function

        ''' <summary>
        ''' Parses then describes, so an unrecognized code ends up as the UNK description.
        ''' </summary>
        Public Shared Function GetSoilDescriptionPrimaryDescriptionFromCode(ByVal code As String) As String
            Return GetSoilDescriptionPrimaryDescription(GetSoilDescriptionPrimaryFromCode(code))
        End Function

        ' Secondary Descriptions ----------------------------
        Public Shared Function GetSecondarySoilDescriptionFromCode(ByVal code As Integer) As String
            ' SoilDescriptionSecondaryTable is keyed by integer code; Item1 of each value is read
            ' as the short code and Item2 as the description. A missing key returns the primary
            ' UNK description.
            If SoilDescriptionSecondaryTable.ContainsKey(code) Then
                Return SoilDescriptionSecondaryTable(code).Item2
            Else
                Return SoilDescriptionPrimaryDesc_UNK
            End If
        End Function

        ''' <summary>
        ''' A missing key returns the plasticity NA code, not a secondary-table entry.
        ''' </summary>
        Public Shared Function GetSecondarySoilShortCodeFromCode(ByVal code As Integer) As String
            If SoilDescriptionSecondaryTable.ContainsKey(code) Then
                Return SoilDescriptionSecondaryTable(code).Item1
            Else
                Return SoilPlasticityCode_NA
            End If
        End Function

        ''' <summary>
        ''' Linear scan comparing short codes case-insensitively without trimming; the first match
        ''' in the dictionary's enumeration order wins. When nothing matches, including a Nothing
        ''' argument, it returns 0.
        ''' </summary>
        Public Shared Function GetSecondaryCodeFromShortCode(ByVal shortCode As String) As Integer
            For Each kvp In SoilDescriptionSecondaryTable
                If String.Equals(kvp.Value.Item1, shortCode, StringComparison.OrdinalIgnoreCase) Then
                    Return kvp.Key
                End If
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Same scan as GetSecondaryCodeFromShortCode, but it matches the description in Item2, and
        ''' it also returns 0 when nothing matches.
        ''' </summary>
        Public Shared Function GetSecondaryCodeFromDescription(ByVal description As String) As Integer
            For Each kvp In SoilDescriptionSecondaryTable
                If String.Equals(kvp.Value.Item2, description, StringComparison.OrdinalIgnoreCase) Then
                    Return kvp.Key
                End If
            Next
            Return 0
        End Function
#End Region

#Region "Rock Types"
        ''' <summary>
        ''' Rock types run from −1 ("Not Defined") to 34. Indices 0, 3, 6 and 26 reuse the shared
        ''' primary-description labels, so changing those constants changes these names. Any other
        ''' value returns "Unknown Rock Type".
        ''' </summary>
        Public Shared Function GetRockTypeName(ByVal rockType As Integer) As String
            Select Case rockType
                Case -1 : Return "Not Defined"
                Case 0 : Return SoilDescriptionPrimaryDesc_LMSTN
                Case 1 : Return "Marble"
                Case 2 : Return "Mudstone"
                Case 3 : Return SoilDescriptionPrimaryDesc_SISTN
                Case 4 : Return "Shale"
                Case 5 : Return "Slate"
                Case 6 : Return SoilDescriptionPrimaryDesc_SASTN
                Case 7 : Return "Quartzite"
                Case 8 : Return "Andesite"
                Case 9 : Return "Dolerite"
                Case 10 : Return "Diabase"
                Case 11 : Return "Rhyolite"
                Case 12 : Return "Amphibole"
                Case 13 : Return "Gabbro"
                Case 14 : Return "Gneiss"
                Case 15 : Return "Granite"
                Case 16 : Return "Rorite"
                Case 17 : Return "Quartz Diorite"
                Case 18 : Return "Woodbine Shale"
                Case 19 : Return "Conglomerate"
                Case 20 : Return "Breccia"
                Case 21 : Return "Dolomite"
                Case 22 : Return "Chalk"
                Case 23 : Return "Schist"
                Case 24 : Return "Phyllite"
                Case 25 : Return "Migmatite"
                Case 26 : Return SoilDescriptionPrimaryDesc_BAS
                Case 27 : Return "Dacite"
                Case 28 : Return "Tuff"
                Case 29 : Return "Obsidian"
                Case 30 : Return "Pumice"
                Case 31 : Return "Peridotite"
                Case 32 : Return "Syenite"
                Case 33 : Return "Diorite"
                Case 34 : Return "Amphibolite"
                Case Else : Return "Unknown Rock Type"
            End Select
        End Function

#End Region


    End Class

End Module
