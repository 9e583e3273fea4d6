' Defines the preset and comparison members of the Soil parameter class. MatchesSoil compares two
' soils field by field and stops at the first difference. Five preset routines (relief prism,
' dense base, MSE backfill, toe berm rock and the parameterised armor units) each follow the same
' order: they assign base values in the system of UnitConvert(0), derive earth-pressure
' coefficients, KoNC and Go from FR, E and v, then convert everything when the project unit system
' is above 1 and finally overwrite the unit weights. WriteXMLarray serialises a list of soils by
' calling WriteToXML on each soil.
Imports System.Math
Imports System.Xml

Partial Module MODsoils


    'MAIN CLASSES FOR HOLDING SOIL IDENTIFICATION AND PARAMETER DEFINITION

    ''' <summary>
    ''' Main soil parameter definition class for all geotechnical calculations with soils. Soil characterization data options are available as default.
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class Soil

        '---public---public---public---public---public---

        ''' <summary>
        ''' True if correspondent soil parameters match and optionally also name and description. 
        ''' The routine enables potential reduction of memory requirements by identifying soils that can use same parameter set, therefore avoiding soil duplicates in definition.
        ''' </summary>
        Public Function MatchesSoil(ByRef S As Soil, Optional IncludeNameMatch As Boolean = True) As Boolean
            ' S is passed ByRef, so a Nothing argument is replaced in the caller's variable by a
            ' new Soil(False), and that fresh soil is what gets compared against Me.
            If IsNothing(S) Then S = New MODsoils.Soil(False)
            ' When IncludeNameMatch is False, two soils with different labels but identical
            ' parameters still match, so one parameter set can stand in for both. VB string
            ' comparison treats Nothing and "" as equal, so a missing name matches an empty one.
            If IncludeNameMatch Then
                If S.Name <> Me.Name Then Return False
                If S.Description <> Me.Description Then Return False
            End If
            ' From here on every check returns False at the first field that differs, so the order
            ' of the checks only affects speed, not the result. The values are compared with plain
            ' <> and no tolerance, so 34 and 34.0000001 count as different.
            If S.SoilType <> Me.SoilType Then Return False
            If S.FR <> Me.FR Then Return False
            If S.FRu <> Me.FRu Then Return False
            If S.yAngle <> Me.yAngle Then Return False
            If S.c <> Me.c Then Return False
            If S.Su <> Me.Su Then Return False
            If S.gt <> Me.gt Then Return False
            If S.gd <> Me.gd Then Return False
            If S.UseInVariation <> Me.UseInVariation Then Return False
            ' Display colour is part of the comparison, so two soils that differ only in colour
            ' are not treated as duplicates.
            If S.Color <> Me.Color Then Return False
            If S.Kx <> Me.Kx Then Return False
            If S.Kz <> Me.Kz Then Return False

            ' Constitutive model selection must agree as well as the numbers, so equal stiffness
            ' values under different models do not match.
            If S.Model <> Me.Model Then Return False
            If S.userDefinedFEMmodel <> Me.userDefinedFEMmodel Then Return False
            If S.FEMmodel <> Me.FEMmodel Then Return False

            If S.IsDrained <> Me.IsDrained Then Return False
            If S.IsUndrained <> Me.IsUndrained Then Return False
            If S.UnDrainedType <> Me.UnDrainedType Then Return False
            If S.E <> Me.E Then Return False
            If S.Eu <> Me.Eu Then Return False
            If S.m <> Me.m Then Return False
            If S.v <> Me.v Then Return False
            If S.vur <> Me.vur Then Return False
            If S.Pref <> Me.Pref Then Return False
            If S.Eoed <> Me.Eoed Then Return False
            If S.Cv <> Me.Cv Then Return False
            If S.Ch <> Me.Ch Then Return False
            If S.Cc <> Me.Cc Then Return False
            If S.Cr <> Me.Cr Then Return False
            If S.e0 <> Me.e0 Then Return False

            If S.RFhs <> Me.RFhs Then Return False
            If S.GSI <> Me.GSI Then Return False
            If S.Dhb <> Me.Dhb Then Return False
            If S.sci <> Me.sci Then Return False
            If S.mi <> Me.mi Then Return False

            If S.kReese <> Me.kReese Then Return False
            If S.e50 <> Me.e50 Then Return False
            If S.f <> Me.f Then Return False

            If S.SpringType <> Me.SpringType Then Return False
            If S.nOCR <> Me.nOCR Then Return False
            If S.KoNC <> Me.KoNC Then Return False
            If S.KaCV <> Me.KaCV Then Return False
            If S.KpCV <> Me.KpCV Then Return False
            If S.KaP <> Me.KaP Then Return False
            If S.KpP <> Me.KpP Then Return False
            If S.Kwu <> Me.Kwu Then Return False
            If S.rEur <> Me.rEur Then Return False 'unload - reload young's modulus / plaxis 2d/3d
            If S.SimpleClayType <> Me.SimpleClayType Then Return False

            If S.Coefv <> Me.Coefv Then Return False
            If S.Coefh <> Me.Coefh Then Return False
            If S.Pa <> Me.Pa Then Return False
            If S.rkur <> Me.rkur Then Return False

            If S.nSPT <> Me.nSPT Then Return False
            If S.nSPTmin <> Me.nSPTmin Then Return False
            If S.nSPTmax <> Me.nSPTmax Then Return False
            If S.qC <> Me.qC Then Return False
            If S.qS <> Me.qS Then Return False
            If S.qNK <> Me.qNK Then Return False

            If S.MinSh <> Me.MinSh Then Return False
            If S.MinK <> Me.MinK Then Return False

            ' This block and the next two compare the variation settings (standard deviations,
            ' lower/upper limits and variation flags). A soil used in parameter variation
            ' therefore matches only another soil with the same scatter definition.
            If S.STD_Fr <> Me.STD_Fr Then Return False
            If S.STD_c <> Me.STD_c Then Return False
            If S.STD_Su <> Me.STD_Su Then Return False
            If S.STD_E <> Me.STD_E Then Return False
            If S.STD_mE <> Me.STD_mE Then Return False
            If S.STD_K <> Me.STD_K Then Return False 'stress dependent modulus coef.
            If S.STD_Rur <> Me.STD_Rur Then Return False 'stess dependent modulus ratio


            If S.LIMmD_Fr <> Me.LIMmD_Fr Then Return False
            If S.LIMmU_Fr <> Me.LIMmU_Fr Then Return False
            If S.LIMmD_c <> Me.LIMmD_c Then Return False
            If S.LIMmU_c <> Me.LIMmU_c Then Return False
            If S.LIMmD_Su <> Me.LIMmD_Su Then Return False
            If S.LIMmU_Su <> Me.LIMmU_Su Then Return False
            If S.LIMmD_E <> Me.LIMmD_E Then Return False
            If S.LIMmU_E <> Me.LIMmU_E Then Return False
            If S.LIMmD_K <> Me.LIMmD_K Then Return False
            If S.LIMmU_K <> Me.LIMmU_K Then Return False
            If S.LIMmD_mE <> Me.LIMmD_mE Then Return False
            If S.LIMmU_mE <> Me.LIMmU_mE Then Return False
            If S.LIMmL_Rur <> Me.LIMmL_Rur Then Return False
            If S.LIMmD_Rur <> Me.LIMmD_Rur Then Return False
            If S.LIMmU_Rur <> Me.LIMmU_Rur Then Return False

            If S.VAR_FR <> Me.VAR_FR Then Return False
            If S.VAR_C <> Me.VAR_C Then Return False
            If S.VAR_Su <> Me.VAR_Su Then Return False
            If S.VAR_E <> Me.VAR_E Then Return False
            If S.VAR_K <> Me.VAR_K Then Return False
            If S.VAR_mE <> Me.VAR_mE Then Return False
            If S.VAR_Rur <> Me.VAR_Rur Then Return False 'deltaE
            If S.Use_Percentages <> Me.Use_Percentages Then Return False

            If S.Bond <> Me.Bond Then Return False
            If S.UseParatieResistance <> Me.UseParatieResistance Then Return False
            If S.N60 <> Me.N60 Then Return False
            If S.D50 <> Me.D50 Then Return False
            If S.DR <> Me.DR Then Return False
            If S.SVeff <> Me.SVeff Then Return False
            If S.SVtot <> Me.SVtot Then Return False

            If S.PIindex <> Me.PIindex Then Return False
            If S.FRcv <> Me.FRcv Then Return False
            If S.FRpeak <> Me.FRpeak Then Return False
            If S.OCR <> Me.OCR Then Return False
            If S.nHammer <> Me.nHammer Then Return False
            If S.PL <> Me.PL Then Return False
            If S.Ks_Nails <> Me.Ks_Nails Then Return False
            If S.BondNails <> Me.BondNails Then Return False
            If S.D10 <> Me.D10 Then Return False
            If S.D30 <> Me.D30 Then Return False
            If S.D60 <> Me.D60 Then Return False
            If S.Cu <> Me.Cu Then Return False
            If S.Ccc <> Me.Ccc Then Return False
            If S.eVoid <> Me.eVoid Then Return False
            If S.gSolids <> Me.gSolids Then Return False
            If S.LLlimit <> Me.LLlimit Then Return False
            If S.PLlimit <> Me.PLlimit Then Return False
            If S.BondConcreteWalls <> Me.BondConcreteWalls Then Return False
            If S.pPRES_DRY <> Me.pPRES_DRY Then Return False
            If S.pPRES_WET <> Me.pPRES_WET Then Return False

            If S.UseClaySVEslope <> Me.UseClaySVEslope Then Return False
            If S.SuStart <> Me.SuStart Then Return False
            If S.fClaySVEslope <> Me.fClaySVEslope Then Return False

            If S.Go <> Me.Go Then Return False
            If S.g70 <> Me.g70 Then Return False

            If S.PYmodel <> Me.PYmodel Then Return False
            If S.PercentFines <> Me.PercentFines Then Return False

            If S.WellGradedPercent <> Me.WellGradedPercent Then Return False
            If S.RatioErock_Side <> Me.RatioErock_Side Then Return False

            If S.RockQu <> Me.RockQu Then Return False
            If S.RockQt <> Me.RockQt Then Return False
            If S.RQD <> Me.RQD Then Return False
            If S.Rock_JointsOpen <> Me.Rock_JointsOpen Then Return False

            If S.UseStrainSoftening <> Me.UseStrainSoftening Then Return False
            If S.RatioResidualReduce <> Me.RatioResidualReduce Then Return False
            If S.ePeak <> Me.ePeak Then Return False
            If S.eResidual <> Me.eResidual Then Return False
            If S.qBearingULT <> Me.qBearingULT Then Return False

            If S.eRF <> Me.eRF Then Return False
            If S.rF <> Me.rF Then Return False
            If S.Krm <> Me.Krm Then Return False

            If S.SandCharacter <> Me.SandCharacter Then Return False
            If S.KnownSoilType <> Me.KnownSoilType Then Return False
            If S.RockStrengthModel <> Me.RockStrengthModel Then Return False
            If S.m_HB <> Me.m_HB Then Return False
            If S.s_HB <> Me.s_HB Then Return False

            ' Only reached when every comparison above found equal values.
            Return True 'if at this place -> match
        End Function

        ''' <summary>
        ''' Sets default soil at position 1 that should be always avaiable in Helix.
        ''' </summary>
        Public Sub SetDefaultReliefSoil(ByRef MyI As MODprojectInfo.ProjectInformation)
            ' uc is only assigned and used inside the unit-conversion branch at the end.
            Dim uc As UnitConversion

            SoilType = 3
            Name = "RF"
            Description = "Relief prism soil"
            c = 0
            FR = 40
            yAngle = 0
            gt = 120
            gd = 120
            UseInVariation = False
            ' The same colour as the MSE backfill preset, so colour alone does not separate these
            ' two soils in a display.
            Color = Color.LightSalmon
            Kx = 0.1
            Kz = 0.1

            Model = 0
            IsDrained = True
            IsUndrained = False
            E = 900
            m = 0.4
            v = 0.35
            vur = 0.2
            Pref = 2
            Eoed = 300 '*Pref '300 kPa
            Cv = 100
            Ch = 300 '3*Cv
            Cc = 0.5
            Cr = 0.05
            e0 = 0.5
            kReese = 30
            e50 = 0
            f = 20
            Bond = 20

            OCR = 1

            ' The Rankine coefficients are computed from the FR assigned above, so FR must be set
            ' before these lines. Because yAngle is 0, the CV pair is computed with the same angle
            ' as the peak pair.
            KaP = Rankine_Ka(FR)
            KpP = Rankine_Kp(FR)

            KaCV = Rankine_Ka(FR - yAngle)
            KpCV = Rankine_Kp(FR - yAngle)
            Coefh = 0.5
            Coefv = 0.5

            ' Kwu and, further down, Ks_Nails copy f, so they follow whatever f is set to at this
            ' point.
            Kwu = f
            nOCR = 0.5
            ' Worked example: FR = 40 gives 1 - sin(40°) = 1 - 0.643 = 0.357.
            KoNC = 1 - Sin(FR * PI / 180)
            ' This later assignment replaces the False set near the top, so the preset ends with
            ' UseInVariation True.
            UseInVariation = True

            qNK = 15
            nSPT = 0
            qS = -1
            qC = -1
            MinK = 0
            MinSh = 0
            UseParatieResistance = False

            ' FRcv and FRpeak both take the single friction angle of this preset.
            FRcv = FR
            FRpeak = FR
            SVeff = -1
            SVtot = -1
            PIindex = -1
            N60 = -1
            nHammer = 65 '(%)
            PL = -1
            Ks_Nails = f

            SimpleClayType = 0
            ' With Bond = 20 this gives 20 / 1.5 = 13.33.
            BondNails = Bond / 1.5

            D10 = -1
            D30 = -1
            D60 = -1
            Cu = 4
            Ccc = -1
            eVoid = -1
            gSolids = 2.7
            LLlimit = -1
            PLlimit = -1

            pPRES_DRY = 0.026
            pPRES_WET = 0.014

            rEur = 3
            rkur = 3

            UseClaySVEslope = False
            fClaySVEslope = 0
            SuStart = 0

            ' Computed from the E and v above: 4 * 900 / (2 * 1.35) = 3600 / 2.7 = 1333.3. It has
            ' to be computed before the unit branch so that it sits with the other parameters when
            ' the conversion runs.
            Go = 4 * E / (2 * (1 + v))
            g70 = 0.0005

            ' All preset values above are in the system at UnitConvert(0). UnitSystem is offset by
            ' one from the UnitConvert index, so UnitSystem 1 keeps the values as written, and any
            ' higher value converts to table entry UnitSystem - 1.
            If MyI.UnitSystem > 1 Then

                ' Whatever ModifyUnits_Soil does with these two values, gt and gd are overwritten
                ' as soon as it returns.
                gt = 122.0391714286
                gd = 115.6160571429

                ' Builds a convertor from the base system (entry 0) to the project system.
                ' ModifyUnits_Soil then rescales this soil in place.
                uc = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1)) 'find the unit convertor
                ModifyUnits_Soil(Me, uc, True) 'modify all parameters in this soil
                ' 19 and 18.5 are given in the system at UnitConvert(1) and scaled by the ratio of
                ' g values. For UnitSystem = 2 the ratio is 1, so gt ends at exactly 19 and gd at
                ' 18.5.
                gt = 19 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
                gd = 18.5 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g

            End If

        End Sub

        ''' <summary>
        ''' Sets default soil at positions 2 which is dense base soil that may be used for backfills below MSE wall.
        ''' </summary>
        Public Sub SetDefaultDenseBaseSoil(ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim uc As UnitConversion

            SoilType = 3
            ' The name comes from a shared code constant rather than a literal, unlike the other
            ' presets.
            Name = SoilDescriptionPrimaryCode_GR
            Description = "Dense Base Soil"
            c = 0
            FR = 42.5
            yAngle = 0
            ' gd is set lower than gt, unlike the relief and backfill presets where both are
            ' equal.
            gt = 135
            gd = 125
            UseInVariation = False
            Color = Color.BurlyWood
            Kx = 0.1
            Kz = 0.1

            Model = 0
            IsDrained = True
            IsUndrained = False
            E = 1200
            m = 0.35
            v = 0.35
            vur = 0.2
            Pref = 2
            Eoed = 300 '*Pref '300 kPa
            Cv = 100
            Ch = 300 '3*Cv
            Cc = 0.5
            Cr = 0.05
            e0 = 0.5
            kReese = 30
            e50 = 0
            f = 20
            Bond = 20

            OCR = 1

            KaP = Rankine_Ka(FR)
            KpP = Rankine_Kp(FR)

            KaCV = Rankine_Ka(FR - yAngle)
            KpCV = Rankine_Kp(FR - yAngle)
            Coefh = 0.5
            Coefv = 0.5

            Kwu = f
            nOCR = 0.5
            ' FR = 42.5 gives 1 - sin(42.5°) = 1 - 0.676 = 0.324.
            KoNC = 1 - Sin(FR * PI / 180)
            UseInVariation = True

            qNK = 15
            nSPT = 0
            qS = -1
            qC = -1
            MinK = 0
            MinSh = 0
            UseParatieResistance = False

            FRcv = FR
            FRpeak = FR
            SVeff = -1
            SVtot = -1
            PIindex = -1
            N60 = -1
            nHammer = 65 '(%)
            PL = -1
            Ks_Nails = f

            SimpleClayType = 0
            BondNails = Bond / 1.5

            D10 = -1
            D30 = -1
            D60 = -1
            Cu = 4
            Ccc = -1
            eVoid = -1
            gSolids = 2.7
            LLlimit = -1
            PLlimit = -1

            pPRES_DRY = 0.026
            pPRES_WET = 0.014

            rEur = 3
            rkur = 3

            UseClaySVEslope = False
            fClaySVEslope = 0
            SuStart = 0

            ' 4 * 1200 / 2.7 = 1777.8 before any unit conversion.
            Go = 4 * E / (2 * (1 + v))
            g70 = 0.0005

            If MyI.UnitSystem > 1 Then

                ' These are replaced again after ModifyUnits_Soil returns, so the final weights
                ' come only from the two lines after the conversion.
                gt = 134.8854
                gd = 128.4622857143

                uc = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1)) 'find the unit convertor
                ModifyUnits_Soil(Me, uc, True) 'modify all parameters in this soil
                ' For UnitSystem = 2 this gives gt = 21 and gd = 20, keeping the same ordering gd
                ' < gt as the base values.
                gt = 21 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
                gd = 20 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g

            End If

        End Sub

        ''' <summary>
        ''' Sets default properties for MSE wall backfill.
        ''' </summary>
        Public Sub SetDefaultMSEbackFillSoil(ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim uc As UnitConversion

            ' This is the only preset routine here that uses SoilType 0; all the others use 3.
            SoilType = 0
            Name = "BF"
            Description = "Backfill structural"
            c = 0
            FR = 34
            yAngle = 0
            gt = 125
            gd = 125
            UseInVariation = False
            Color = Color.LightSalmon
            Kx = 0.1
            Kz = 0.1

            Model = 0
            IsDrained = True
            IsUndrained = False
            ' The lowest stiffness of the presets in this file. The same E and v as used in the Go
            ' line below give 4 * 600 / 2.7 = 888.9.
            E = 600
            m = 0.4
            v = 0.35
            vur = 0.2
            Pref = 2
            Eoed = 300 '*Pref '300 kPa
            Cv = 100
            Ch = 300 '3*Cv
            Cc = 0.5
            Cr = 0.05
            e0 = 0.5
            kReese = 30
            e50 = 0
            f = 20
            Bond = 20

            OCR = 1

            KaP = Rankine_Ka(FR)
            KpP = Rankine_Kp(FR)

            KaCV = Rankine_Ka(FR - yAngle)
            KpCV = Rankine_Kp(FR - yAngle)
            Coefh = 0.5
            Coefv = 0.5

            Kwu = f
            nOCR = 0.5
            ' FR = 34 gives 1 - sin(34°) = 1 - 0.559 = 0.441.
            KoNC = 1 - Sin(FR * PI / 180)
            UseInVariation = True

            qNK = 15
            nSPT = 0
            qS = -1
            qC = -1
            MinK = 0
            MinSh = 0
            UseParatieResistance = False

            FRcv = FR
            FRpeak = FR
            SVeff = -1
            SVtot = -1
            PIindex = -1
            N60 = -1
            nHammer = 65 '(%)
            PL = -1
            Ks_Nails = f

            SimpleClayType = 0
            BondNails = Bond / 1.5

            D10 = -1
            D30 = -1
            D60 = -1
            Cu = 4
            Ccc = -1
            eVoid = -1
            gSolids = 2.7
            LLlimit = -1
            PLlimit = -1

            pPRES_DRY = 0.026
            pPRES_WET = 0.014

            rEur = 3
            rkur = 3

            UseClaySVEslope = False
            fClaySVEslope = 0
            SuStart = 0

            Go = 4 * E / (2 * (1 + v))
            g70 = 0.0005

            If MyI.UnitSystem > 1 Then

                gt = 122.0391714286
                gd = 115.6160571429

                ' The conversion path and the final weights (19 and 18.5 scaled by the g ratio)
                ' are the same as in the relief prism preset.
                uc = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1)) 'find the unit convertor
                ModifyUnits_Soil(Me, uc, True) 'modify all parameters in this soil
                gt = 19 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
                gd = 18.5 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g

            End If

        End Sub

        ''' <summary>
        ''' Sets default default berm rock armor properties.
        ''' </summary>
        Public Sub SetDefaultToeBermBreakWaterSoil(ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim uc As UnitConversion

            'set default parameter values
            SoilType = 3
            ' These are the same characteristic values as the TROCKS and default branches of
            ' SetArmorSoilParameters, except for the unit weights and colour.
            Name = "TBR"
            Description = "Toe berm rock armor"
            c = 0
            FR = 60
            yAngle = 0
            gt = 105
            gd = 70
            UseInVariation = True
            Color = Color.DarkGray
            ' Kx and Kz are set ten times higher than in the fine-grained presets above.
            Kx = 1.0
            Kz = 1.0

            Model = 0
            IsDrained = True
            IsUndrained = False
            E = 2500
            m = 0.4
            v = 0.35
            vur = 0.2
            Pref = 2
            Eoed = 300 '*Pref '300 kPa
            Cv = 100
            Ch = 300 '3*Cv
            Cc = 0.5
            Cr = 0.05
            e0 = 0.5
            ' This copy is overwritten at the eVoid = 0.45 line further down, so the preset ends
            ' with eVoid 0.45 while e0 stays 0.5.
            eVoid = e0
            kReese = 30
            e50 = 0
            f = 20
            Bond = 20

            OCR = 1

            KaP = Rankine_Ka(FR)
            KpP = Rankine_Kp(FR)

            KaCV = Rankine_Ka(FR - yAngle)
            KpCV = Rankine_Kp(FR - yAngle)
            Coefh = 0.5
            Coefv = 0.5

            Kwu = f
            nOCR = 0.5
            ' FR = 60 gives 1 - sin(60°) = 1 - 0.866 = 0.134.
            KoNC = 1 - Sin(FR * PI / 180)
            UseInVariation = True

            qNK = 15
            nSPT = 0
            qS = -1
            qC = -1
            MinK = 0
            MinSh = 0
            UseParatieResistance = False

            FRcv = FR
            FRpeak = FR
            SVeff = -1
            SVtot = -1
            PIindex = -1
            N60 = -1
            nHammer = 65 '(%)
            PL = -1
            Ks_Nails = f

            SimpleClayType = 0
            BondNails = Bond / 1.5

            D10 = -1
            D30 = -1
            D60 = -1
            Cu = 4
            Ccc = -1
            eVoid = 0.45
            gSolids = 2.7
            LLlimit = -1
            PLlimit = -1

            pPRES_DRY = 0.026
            pPRES_WET = 0.014

            rEur = 3
            rkur = 3

            UseClaySVEslope = False
            fClaySVEslope = 0
            SuStart = 0

            ' 4 * 2500 / 2.7 = 3703.7 in base units.
            Go = 4 * E / (2 * (1 + v))
            g70 = 0.0005

            ' D50 is assigned before the unit branch, so it is already set when ModifyUnits_Soil
            ' runs.
            D50 = 350

            If MyI.UnitSystem > 1 Then
                ' These are the same values assigned at the top of the routine. They are in turn
                ' overwritten by the 17 and 11 weights after the conversion.
                gt = 105
                gd = 70
                uc = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1)) 'find the unit convertor
                ModifyUnits_Soil(Me, uc, True) 'modify all parameters in this soil
                gt = 17 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
                gd = 11 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
            End If

            ' Assigned outside the unit branch, so it is set in every unit system and after any
            ' conversion.
            DistributionTypeGlobal = StoneDistributionType.ConstantDiameter

        End Sub

        ''' <summary>
        ''' Sets default soil parameters for alternative armor
        ''' </summary>
        ''' <param name="MyI">Project info</param>
        ''' <param name="ArmorType">1 = CBL, 2 = TRP, 3 = Toe berm Rock (TROCKS), 4 = Rip Rap (RRP), 5 = Quarried Rock (QR), 6 = Tetrapod (TET), other = ARM</param>
        ''' <remarks></remarks>
        Public Sub SetArmorSoilParameters(ByRef MyI As MODprojectInfo.ProjectInformation, ArmorType As Integer)
            ' As in the other presets, uc is only used when the project unit system needs
            ' conversion.
            Dim uc As UnitConversion

            ' These locals are the codes accepted in ArmorType. Any value outside 1 to 6,
            ' including 0 or negatives, falls to Case Else.
            Dim ARM_CBL = 1, ARM_TRP = 2, ARM_TROCKS = 3, ARM_RRP = 4, ARM_QR = 5, ARM_TET = 6

            'do not change parameters that will stay the same for all armor types
            SoilType = 3
            c = 0
            yAngle = 0
            UseInVariation = True
            ' Gray is the default colour. Every branch below except CBL overwrites it, so only
            ' concrete blocks keep Gray.
            Color = Color.Gray
            Model = 0
            IsDrained = True
            IsUndrained = False
            m = 0.4
            vur = 0.2
            Pref = 2
            Eoed = 300 '*Pref '300 kPa
            Cv = 100
            Ch = 300 '3*Cv
            Cc = 0.5
            Cr = 0.05
            e50 = 0
            Bond = 20
            OCR = 1
            Coefh = 0.5
            Coefv = 0.5
            nOCR = 0.5
            UseInVariation = True
            qNK = 15
            nSPT = 0
            qS = -1
            qC = -1
            MinK = 0
            MinSh = 0
            UseParatieResistance = False

            SVeff = -1
            SVtot = -1
            PIindex = -1
            N60 = -1
            nHammer = 65 '(%)
            PL = -1

            SimpleClayType = 0
            BondNails = Bond / 1.5

            D10 = -1
            D30 = -1
            D60 = -1
            Cu = 4
            Ccc = -1
            gSolids = 2.7
            LLlimit = -1
            PLlimit = -1

            pPRES_DRY = 0.026
            pPRES_WET = 0.014

            rEur = 3
            rkur = 3

            UseClaySVEslope = False
            fClaySVEslope = 0
            SuStart = 0

            g70 = 0.0005

            DistributionTypeGlobal = StoneDistributionType.ConstantDiameter
            ' Every branch of the Select, Case Else included, assigns D50, so this value is always
            ' replaced.
            D50 = 250

            ' Each branch sets Name, Description, FR, gt, gd, Kx, Kz, E, v, eVoid, e0, kReese, f
            ' and D50, so no value from a previously applied preset survives in those fields.
            Select Case ArmorType
                Case ARM_CBL
                    Name = "CBL"
                    Description = "Concrete block armor"
                    FR = 50
                    gt = 145
                    gd = 105
                    Kx = 0.7
                    Kz = 0.7
                    E = 3750
                    v = 0.25
                    eVoid = 0.35
                    e0 = 0.35
                    kReese = 40
                    f = 25
                    D50 = 1500

                Case ARM_TRP
                    Name = "TRP"
                    Description = "Tripod armor units"
                    FR = 65
                    gt = 145
                    gd = 105
                    Kx = 0.9
                    Kz = 0.9
                    E = 3000
                    v = 0.3
                    eVoid = 0.53
                    e0 = 0.53
                    kReese = 35
                    f = 23
                    Color = Color.LightGray
                    D50 = 1500

                Case ARM_TROCKS
                    Name = "TROCKS"
                    Description = "Toe berm rock armor"
                    FR = 60
                    gt = 115
                    gd = 90
                    Kx = 1.0
                    Kz = 1.0
                    E = 2500
                    v = 0.35
                    eVoid = 0.45
                    e0 = 0.5
                    kReese = 30
                    f = 20
                    Color = Color.LightGray
                    D50 = 750

                Case ARM_RRP
                    Name = "RRP"
                    Description = "Rip rap armor"
                    FR = 45
                    gt = 115
                    gd = 90
                    Kx = 0.4
                    Kz = 0.4
                    E = 1750
                    v = 0.35
                    eVoid = 0.38
                    e0 = 0.38
                    kReese = 25
                    f = 18
                    Color = Color.DarkGoldenrod
                    D50 = 500

                ' The soil name written for this type is "QRK".
                Case ARM_QR
                    Name = "QRK"
                    Description = "Quarried rock armor"
                    FR = 62
                    gt = 110
                    gd = 90
                    Kx = 1.0
                    Kz = 1.0
                    E = 3000
                    v = 0.35
                    eVoid = 0.43
                    e0 = 0.43
                    kReese = 35
                    f = 22
                    Color = Color.DarkKhaki
                    D50 = 350

                ' Tetrapods get the highest FR (70) and void ratio (0.63) of all the branches.
                Case ARM_TET
                    Name = "TET"
                    Description = "Tetrapod armor units"
                    FR = 70
                    gt = 145
                    gd = 105
                    Kx = 1.2
                    Kz = 1.2
                    E = 2800
                    v = 0.25
                    eVoid = 0.63
                    e0 = 0.63
                    kReese = 40
                    f = 23
                    Color = Color.SlateGray
                    D50 = 1500

                ' This branch covers every ArmorType code not listed above. It uses the same
                ' strength and stiffness values as TROCKS, but with its own unit weights and
                ' colour.
                Case Else
                    Name = "ARM"
                    Description = "Default armor"
                    FR = 60
                    gt = 105
                    gd = 95
                    Kx = 1.0
                    Kz = 1.0
                    E = 2500
                    v = 0.35
                    eVoid = 0.45
                    e0 = 0.5
                    kReese = 30
                    f = 20
                    Color = Color.DarkTurquoise
                    D50 = 750

            End Select


            ' These derived values come after the Select so they reflect the FR, f, E and v chosen
            ' by the branch. Moving them above it would compute them from the previous soil's
            ' values.
            FRcv = FR
            FRpeak = FR
            KaP = Rankine_Ka(FR)
            KpP = Rankine_Kp(FR)

            KaCV = Rankine_Ka(FR - yAngle)
            KpCV = Rankine_Kp(FR - yAngle)

            Kwu = f
            ' For example, TET (FR = 70) gives 1 - sin(70°) = 1 - 0.940 = 0.060.
            KoNC = 1 - Sin(FR * PI / 180)
            Ks_Nails = f

            ' For example, CBL gives 4 * 3750 / (2 * 1.25) = 6000 in base units.
            Go = 4 * E / (2 * (1 + v))


            ' Unlike the other presets, gt and gd are not reset before conversion. Both are
            ' rebuilt afterwards from a fixed bulk weight and the branch's void ratio.
            If MyI.UnitSystem > 1 Then
                uc = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1)) 'find the unit convertor
                ModifyUnits_Soil(Me, uc, True) 'modify all parameters in this soil
                Select Case ArmorType
                    ' Concrete units (CBL, TRP, TET) use a bulk weight of 23 and all rock types
                    ' use 18, both in the UnitConvert(1) system scaled by the g ratio.
                    Case ARM_CBL, ARM_TRP, ARM_TET
                        gt = 23 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
                        ' The dry weight subtracts the pore fraction eVoid / (1 + eVoid) times 10.
                        ' With UnitSystem = 2 and TET (eVoid 0.63) this gives 23 - 0.3865 * 10 =
                        ' 19.135.
                        gd = gt - (eVoid / (1 + eVoid)) * 10 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
                    Case Else
                        gt = 18 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
                        ' With UnitSystem = 2 and RRP (eVoid 0.38) this gives 18 - 0.2754 * 10 =
                        ' 15.246.
                        gd = gt - (eVoid / (1 + eVoid)) * 10 * UnitConvert(1).g / UnitConvert(MyI.UnitSystem - 1).g
                End Select

                ' Only the converted branch rounds, to RoundF decimals, using .NET Math.Round's
                ' default midpoint-to-even rule. In the base unit system gd keeps the branch value
                ' unrounded.
                gd = Math.Round(gd, MyI.RoundF)

            End If


        End Sub

        ''' <summary>
        ''' Writes one collection element named by the caller. It contains an "ID" attribute, an
        ''' nSoils entry and then each soil's own XML in list order.
        ''' </summary>
        Public Shared Sub WriteXMLarray(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef S As List(Of Soil))
            Dim j As Integer
            ' jmin stays -1 when the list is Nothing, so the loop below runs zero times and only
            ' the header is written.
            Dim jmin As Integer = -1
            w.WriteStartElement(GENNAME) 'start collection element
            w.WriteAttributeString("ID", "array")
            If Not S Is Nothing Then jmin = S.Count - 1

            ' The value written is the last index, not the number of soils: three soils give "2"
            ' and a missing list gives "-1". The count is therefore nSoils + 1.
            w.WriteElementString("nSoils", jmin)

            For j = 0 To jmin
                ' A Nothing entry is replaced in the caller's list itself by a new Soil(False)
                ' before writing. This way each index from 0 to jmin produces an element and the
                ' list no longer holds Nothing afterwards.
                If S(j) Is Nothing Then S(j) = New MODsoils.Soil(False)

                ' The index j is passed along, so each soil's element is tied to its position in
                ' the list.
                S(j).WriteToXML(w, j)

            Next j
            ' Closes the element opened by WriteStartElement above. The two calls must stay paired
            ' for the writer to produce well-formed XML.
            w.WriteEndElement() 'end collection element
        End Sub


    End Class

End Module
