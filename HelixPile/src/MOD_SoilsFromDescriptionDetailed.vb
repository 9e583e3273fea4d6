''' <summary>
''' Soil classification for invariant soil descriptions from site investigation databases.
''' 
''' This class is designed for classifying simple, invariant soil descriptions such as:
''' - "Clayey Sand with shell"
''' - "Serpentine"
''' - "Mudstone" 
''' - "Medium Sand"
''' - "Stiff Clay"
''' - "Weak Shale"
''' - "Limestone"
''' 
''' The classifier provides classification for single-point soil descriptions.
''' </summary>
Module MOD_SoilsFromDescriptionDetailed
    ''' <summary>
    ''' Stateless pipeline. Each call builds a new Soil from one description, and no state is shared
    ''' between calls.
    ''' </summary>
    Public Class SoilDescriptionClassifier
        ''' <summary>
        ''' Creates a soil from simple invariant dataset descriptions
        ''' Optimized for short, clear soil descriptions from site investigation databases
        ''' </summary>
        ''' <param name="description">Invariant soil description from dataset (e.g., "Clayey Sand with shell", "Serpentine", "Mudstone")</param>
        ''' <param name="depth">Depth for stress calculations (m)</param>
        ''' <param name="gwtDepth">Groundwater table depth (m)</param>
        ''' <returns>Configured soil object based on dataset classification</returns>
        Public Shared Function CreateSoilFromDatasetDescription(description As String,
                                                          Optional depth As Double = 5.0,
                                                          Optional gwtDepth As Double = 3.0,
                                                          Optional ForceSoilType As Integer = -1) As Soil

            ' Every keyword test compares this lowered, trimmed copy against lowercase literals.
            ' Name and Description keep the original text. A Nothing description throws here.
            Dim desc = description.ToLower().Trim()
            Dim newSoil As New Soil(False)
            newSoil.Name = TruncateDescription(description, 50)
            newSoil.Description = description

            ' Initialize with default geotechnical properties
            InitializeDefaultProperties(newSoil, depth, gwtDepth)

            ' Classification for dataset descriptions
            ClassifyFromDatasetDescriptions(newSoil, desc, ForceSoilType)

            ' Apply dataset-specific modifiers and conditions
            ApplyDatasetModifiers(newSoil, desc)

            ' Finalize and validate properties
            FinalizeProperties(newSoil)

            Return newSoil
        End Function

        ''' <summary>
        ''' Initializes soil with default properties
        ''' </summary>
        Private Shared Sub InitializeDefaultProperties(ByRef s As Soil, depth As Double, gwtDepth As Double)
            ' Fundamental properties
            s.Pref = 100
            s.rEur = 3.0
            s.v = 0.3
            s.m = 0.5
            s.nHammer = 70
            s.OCR = 1.0
            s.Model = 1
            s.FR = 28.0
            ' With FR 28: 1 − sin 28° ≈ 0.53. FinalizeProperties recomputes this from the final
            ' FR.
            s.KoNC = 1.0 - Math.Sin(RAD(s.FR))
            s.nOCR = 0.5
            s.RQD = 50.0

            ' The sand, gravel and silt setters replace this value. Clay and rock keep 7000.
            s.kReese = 7000
            s.e50 = 0.02
            s.Krm = 0.00005
            s.UseInVariation = True

            ' Calculate stress properties
            Dim midDepth = depth + 2.5
            ' Stresses are taken 2.5 m below the given depth, with a fixed unit weight of 19.
            Dim totalStress = 19 * midDepth
            ' Subtracts 10 per metre of the midpoint below the water table, and nothing when the
            ' table is deeper. Example: depth 5, gwtDepth 3 gives midDepth 7.5, total 142.5,
            ' effective 142.5 − 10 × 4.5 = 97.5.
            Dim gwLevel = totalStress - 10 * Math.Max(0, midDepth - gwtDepth)
            s.SVeff = gwLevel
            s.SVtot = totalStress
        End Sub

        ''' <summary>
        ''' Classification specifically designed for dataset soil descriptions
        ''' </summary>
        Private Shared Sub ClassifyFromDatasetDescriptions(ByRef s As Soil, desc As String, Optional ForceSoilType As Integer = -1)
            ' Forced sand classification
            If ForceSoilType = 0 Then
                ' Forced sand returns before any keyword test, unlike the other forced types.
                SetSandPropertiesFromDataset(s, desc)
                Return
            End If


            ' Direct keyword matching for dataset descriptions - optimized for simple, invariant classifications
            If IsRockFromDataset(desc) Or ForceSoilType = 5 Then
                SetRockPropertiesFromDataset(s, desc)
            ElseIf IsClayFromDataset(desc) Or ForceSoilType = 1 Then
                SetClayPropertiesFromDataset(s, desc)
            ElseIf IsGravelFromDataset(desc) Or ForceSoilType = 3 Then
                SetGravelPropertiesFromDataset(s, desc)
            ElseIf IsSiltFromDataset(desc) Or ForceSoilType = 2 Then
                SetSiltPropertiesFromDataset(s, desc)
            Else
                SetSandPropertiesFromDataset(s, desc)
            End If
        End Sub

        ''' <summary>
        ''' Dataset-specific rock identification
        ''' </summary>
        Private Shared Function IsRockFromDataset(desc As String) As Boolean
            Dim rockTerms = {
                "limestone", "sandstone", "mudstone", "shale", "bedrock", "rock",
                "granite", "basalt", "serpentine", "serpentinite", "chert",
                "hard rock", "fresh rock", "sound rock", "solid rock",
                "recovery =", "% recovery", "rqd", "rock quality designation",
                "unconfined compressive strength", "fractured", "jointed",
                "interbedded sandstone", "weathered shale", "fresh granite",
                "moderately hard", "very hard", "extremely hard",
                "crystalline", "massive", "blocky", "argillite"
            }
            ' This is checked before any rock term. "sandstone aggregate" therefore falls through,
            ' fails the clay test because it contains "sand", and becomes gravel through the
            ' "stone" term.
            If desc.ToLower.Contains("sandstone aggregate") Then Return False
            Return ContainsAnyPattern(desc, rockTerms)
        End Function

        ''' <summary>
        ''' Dataset-specific clay identification
        ''' </summary>
        Private Shared Function IsClayFromDataset(desc As String) As Boolean
            Dim clayTerms = {
                "clay", "clayey", "lean clay", "fat clay", "silty clay", "sandy clay",
                "organic clay", "plastic clay", "cohesive", "very soft", "soft", "firm",
                "stiff", "very stiff", "hard", "plasticity", "cohesion", "undrained",
                "bay mud", "marine clay", "glacial clay", "overconsolidated"
            }
            ' Any mention of sand or gravel vetoes clay unless one of these four mixed phrases
            ' appears. "stiff sand" becomes sand. "clayey sand" and "clayey gravel" become clay
            ' (SoilType 1) and never reach the clayey branches of the sand and gravel setters.
            If (desc.Contains("sand") Or desc.Contains("gravel")) And Not (desc.Contains("clayey sand") Or desc.Contains("sandy clay") Or desc.Contains("clayey gravel") Or desc.Contains("gravelly clay")) Then Return False
            Return ContainsAnyPattern(desc, clayTerms)
        End Function

        ''' <summary>
        ''' Dataset-specific gravel identification
        ''' </summary>
        Private Shared Function IsGravelFromDataset(desc As String) As Boolean
            Dim gravelTerms = {
                "gravel", "gravelly", "cobble", "cobbles", "boulder", "boulders",
                "coarse gravel", "fine gravel", "pebble", "pebbles", "ballast",
                "angular gravel", "rounded gravel", "sub-rounded",
                "sand and gravel", "gravel and sand", "sandy gravel", "clayey gravel", "silty gravel",
                "granule", "granules", "coarse aggregate", "stone", "stones"
            }
            Return ContainsAnyPattern(desc, gravelTerms)
        End Function

        ''' <summary>
        ''' Dataset-specific silt identification
        ''' </summary>
        Private Shared Function IsSiltFromDataset(desc As String) As Boolean
            Dim siltTerms = {
                "silt", "silty", "micaceous", "mica", "very fine", "laminated",
                "varved", "organic silt", "plastic silt", "non-plastic silt",
                "sandy silt", "clayey silt"
            }

            ' Special rules for silt vs clay disambiguation
            If desc.Contains("silt") And Not desc.Contains("silty clay") And Not desc.Contains("silty sand") Then
                ' "clayey silt" has already gone to clay, and "silty clay" never reaches here.
                ' "sandy silt" fails the clay test and lands here as silt.
                Return True
            ElseIf desc.Contains("micaceous") And Not desc.Contains("clay") And Not desc.Contains("sand") Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Rock properties specific to dataset classifications
        ''' </summary>
        Private Shared Sub SetRockPropertiesFromDataset(ByRef s As Soil, desc As String)
            s.SoilType = 5
            s.Model = 0
            s.PYmodel = 5

            ' Rock properties - conservative for sedimentary rocks
            s.FR = 35.0
            ' RockQu is twice c in the base set and in every subtype (limestone 800 → 1600). Later
            ' strength and weathering factors scale c and RockQu differently, so the ratio does
            ' not survive them.
            s.c = 500
            s.gt = 22
            s.E = 300000
            s.RockQu = 1000
            s.Bond = 200
            s.BondNails = 200
            s.BondConcreteWalls = 200
            s.RQD = 60

            ' Rock-type specific refinement based on common dataset entries - conservative approach
            If desc.Contains("limestone") Then
                ' Subtypes are tested in this order and the first match wins. "interbedded
                ' sandstone and shale" is sandstone, and the "serpentine" test already matches
                ' "serpentinite".
                s.RockExactType = 1
                s.c = 800
                s.RockQu = 1600
                s.Bond = 300
                s.E = 400000
            ElseIf desc.Contains("sandstone") Then
                s.RockExactType = 7
                s.c = 600
                s.RockQu = 1200
                s.Bond = 250
                s.E = 350000
            ElseIf desc.Contains("mudstone") Then
                s.RockExactType = 3
                s.c = 400
                s.RockQu = 800
                s.Bond = 150
                s.FR = 28 ' Much more conservative for mudstone
                s.E = 250000
            ElseIf desc.Contains("shale") Then
                s.RockExactType = 5
                s.c = 350
                s.RockQu = 700
                s.Bond = 120
                s.FR = 26 ' Very conservative for shale
                s.E = 200000
            ElseIf desc.Contains("granite") Then
                s.RockExactType = 16
                s.c = 2000
                s.RockQu = 4000
                s.Bond = 500
                s.E = 600000
                s.FR = 40
            ElseIf desc.Contains("basalt") Then
                s.RockExactType = 27
                s.c = 1500
                s.RockQu = 3000
                s.Bond = 400
                s.E = 500000
                s.FR = 38
            ElseIf desc.Contains("serpentine") Or desc.Contains("serpentinite") Then
                s.RockExactType = 13
                s.c = 1200
                s.RockQu = 2400
                s.Bond = 350
                s.E = 450000
            End If

            ' Rock-specific parameters
            s.nOCR = 1.0
            ' Recomputed here because mudstone, shale, granite and basalt replace FR.
            s.KoNC = 1.0 - Math.Sin(RAD(s.FR))
            s.FRpeak = s.FR
            s.FRcv = s.FR
        End Sub

        ''' <summary>
        ''' Clay properties specific to dataset classifications
        ''' </summary>
        Private Shared Sub SetClayPropertiesFromDataset(ByRef s As Soil, desc As String)
            s.SoilType = 1
            ' 2024.11.14
            s.Model = 1  ' Mohr-Coulomb
            s.IsUndrained = True
            s.IsDrained = False

            s.PYmodel = 6

            ' Default clay properties
            s.FR = 25.0
            s.c = 0
            s.Su = 80
            s.gt = 18
            s.E = 20000
            s.e50 = 0.02
            s.m = 0.8
            s.OCR = 1.0

            ' Consistency-specific values (more conservative)
            If desc.Replace("inorganic", "").Contains("organic clay") Or desc.Contains("peat") Then
                ' Organic is tested before marine, so "organic marine clay" takes the organic
                ' values.
                s.Su = 15
                s.E = 5000
                s.gt = 14
                s.e50 = 0.06
                s.FR = 20        ' More conservative for organic clay

            ElseIf desc.Contains("marine clay") Or desc.Contains("bay mud") Then
                s.Su = 25        ' More conservative
                s.E = 8000
                s.gt = 16
                s.e50 = 0.04
                s.FR = 22        ' More conservative for marine clay

            ElseIf desc.Contains("glacial") Or desc.Contains("till") Then
                s.Su = 120
                s.E = 40000
                s.c = 15         ' More conservative for glacial till
                s.FR = 35        ' Conservative for glacial till
                s.gt = 21
                s.OCR = 2.5      ' Glacial deposits typically overconsolidated

            ElseIf desc.Contains("fat clay") Then
                ' From the defaults: Su 80 → 96, E 20000 → 22000. Lean clay gives Su 72.
                s.Su = s.Su * 1.2
                s.E = s.E * 1.1
                s.PIindex = 50   ' High plasticity implies high PI
                s.e50 = 0.02
                s.FR = 22        ' Fat clays have moderate FR (conservative)

            ElseIf desc.Contains("lean clay") Then
                s.Su = s.Su * 0.9
                s.PIindex = 25   ' Low plasticity implies medium PI
                s.e50 = 0.02
            End If

            ' Set triaxial parameters 
            s.FRcv = s.FR
            s.FRpeak = s.FR

            ' Calculate Ko using OCR
            s.KoNC = Ko_nOCR(s, s.OCR)
        End Sub

        ''' <summary>
        ''' Gravel properties specific to dataset classifications
        ''' </summary>
        Private Shared Sub SetGravelPropertiesFromDataset(ByRef s As Soil, desc As String)
            s.SoilType = 3
            s.Model = 1
            s.PYmodel = 1

            ' Default gravel properties
            s.FR = 38.0
            s.c = 0
            s.gt = 20
            s.E = 50000
            s.kReese = 25000
            s.m = 0.5

            ' Gravel-specific variations
            If desc.Contains("clayey gravel") Then
                s.c = 10
                s.FR = 36
                s.E = 45000
            ElseIf desc.Contains("silty gravel") Then
                s.c = 5
                s.FR = 37
                s.E = 48000
            ElseIf desc.Contains("sandy gravel") Or desc.Contains("gravelly sand") Then
                s.c = 0
                s.FR = 39
                s.E = 52000
            End If

            s.nOCR = 0.5
            s.KoNC = 1.0 - Math.Sin(RAD(s.FR))
            s.FRpeak = s.FR
            s.FRcv = s.FR
        End Sub

        ''' <summary>
        ''' Silt properties specific to dataset classifications
        ''' </summary>
        Private Shared Sub SetSiltPropertiesFromDataset(ByRef s As Soil, desc As String)
            s.SoilType = 2
            s.Model = 1 ' Drained Mohr-Coulomb
            s.PYmodel = 2

            ' Default silt properties
            s.FR = 28.0      ' Conservative
            s.c = 5          ' Some cohesion typical in silts
            s.gt = 17
            s.E = 15000
            s.kReese = 8000
            s.m = 0.7

            ' Silt-specific variations based on dataset patterns
            If desc.Replace("inorganic", "").Contains("organic silt") Then
                s.c = 2      ' Lower cohesion for organic silt
                s.FR = 24    ' More conservative for organic silt
                s.gt = 15    ' Lower unit weight for organic silt
                s.E = 8000   ' Much lower stiffness
            ElseIf desc.Contains("micaceous") Then
                s.FR = 26    ' Conservative reduction for micaceous
                s.E = 12000  ' Reduced stiffness for micaceous silt
            ElseIf desc.Contains("plastic silt") And Not desc.Contains("non-plastic silt") Then
                s.c = 8      ' Higher cohesion for plastic silt
                s.FR = 26    ' Conservative estimate for plastic silt
                s.E = 18000  ' Higher stiffness for plastic silt
            End If

            s.nOCR = 0.5
            s.KoNC = 1.0 - Math.Sin(RAD(s.FR))
            s.FRpeak = s.FR
            s.FRcv = s.FR
        End Sub

        ''' <summary>
        ''' Sand properties specific to dataset classifications
        ''' </summary>
        Private Shared Sub SetSandPropertiesFromDataset(ByRef s As Soil, desc As String)
            s.SoilType = 0
            s.Model = 1
            s.PYmodel = 1

            ' Default sand properties
            s.FR = 32.0      ' Conservative
            s.c = 0
            s.gt = 19
            s.E = 30000
            s.kReese = 10000
            s.m = 0.5

            ' Sand grain size variations
            If desc.Contains("fine sand") Then
                s.FR = 30         ' Fine sand typically lower friction
                s.E = 25000       ' Fine sand typically lower stiffness
                s.SandCharacter = 0 ' Fine sand
            ElseIf desc.Contains("medium sand") Then
                s.FR = 32         ' Medium sand moderate friction
                s.E = 30000       ' Medium sand moderate stiffness
                s.SandCharacter = 1 ' Medium sand
            ElseIf desc.Contains("coarse sand") Then
                s.FR = 34         ' Coarse sand higher friction
                s.E = 35000       ' Coarse sand higher stiffness
                s.SandCharacter = 2 ' Coarse sand
            End If

            ' Sand composition variations
            If desc.Contains("silty sand") Then
                s.c = 2          ' Light cohesion from silt content
                s.FR = 30        ' Reduced friction angle for silty sand
                s.E = 25000      ' Reduced stiffness for silty sand
            ElseIf desc.Contains("clayey sand") Then
                s.c = 5          ' Cohesion from clay content
                s.FR = 28        ' More reduced friction angle for clayey sand
                s.E = 22000      ' Lower stiffness for clayey sand
            ElseIf desc.Contains("clean sand") Then
                s.c = 0
                s.FR = 34         ' High friction for clean sand
                s.E = 32000       ' Higher stiffness for clean sand
            End If

            s.nOCR = 0.5
            s.KoNC = 1.0 - Math.Sin(RAD(s.FR))
            s.FRpeak = s.FR
            s.FRcv = s.FR
        End Sub


        ''' <summary>
        ''' Applies dataset-specific parameter modifiers
        ''' </summary>
        Private Shared Sub ApplyDatasetModifiers(ByRef s As Soil, desc As String)
            ' Consistency and density modifiers
            ApplyConsistencyModifiers(s, desc)

            ' Special conditions and additives
            ApplySpecialConditions(s, desc)

            ' Rock weathering conditions
            ApplyWeatheringConditions(s, desc)

            ' Environmental conditions
            ApplyEnvironmentalConditions(s, desc)
        End Sub

        ''' <summary>
        ''' Applies consistency, density and strength based parameter modifications
        ''' </summary>
        Private Shared Sub ApplyConsistencyModifiers(ByRef s As Soil, desc As String)
            ' Clay consistency modifiers (conservative)
            If s.SoilType = 1 Then ' Clay
                ' "very soft" is tested first because "soft" also matches it. From default Su 80:
                ' very soft 12, soft 24, firm 56, stiff 144, very stiff 200, hard 280. The floors
                ' 8 and 15 matter only for weaker subtypes, e.g. organic clay Su 15 × 0.15 = 2.25
                ' is raised to 8.
                If desc.Contains("very soft") Then
                    s.Su = Math.Max(s.Su * 0.15, 8)   ' Very low strength
                    s.E = Math.Max(s.E * 0.25, 2000)  ' Very soft stiffness
                    s.e50 = 0.08                       ' Very high strain at 50% strength
                    s.gt = Math.Max(s.gt - 2, 14)      ' Lower unit weight for very soft clay
                ElseIf desc.Contains("soft") And Not desc.Contains("very soft") Then
                    s.Su = Math.Max(s.Su * 0.3, 15)    ' Low strength
                    s.E = Math.Max(s.E * 0.4, 4000)    ' Low stiffness
                    s.e50 = 0.06                       ' High strain at 50% strength
                    s.gt = Math.Max(s.gt - 1, 15)      ' Slightly lower unit weight
                ElseIf desc.Contains("firm") Then
                    ' Firm: moderate softness
                    s.Su = s.Su * 0.7
                    s.E = s.E * 0.7
                    s.e50 = 0.03
                ElseIf desc.Contains("stiff") And Not desc.Contains("very stiff") Then
                    ' Stiff: enhanced properties but still conservative
                    s.Su = s.Su * 1.8
                    s.E = s.E * 1.5
                    s.PYmodel = 4
                    s.e50 = 0.015
                    s.OCR = Math.Max(s.OCR, 1.5)
                ElseIf desc.Contains("very stiff") Then
                    ' Very stiff: higher properties range
                    s.Su = s.Su * 2.5
                    s.E = s.E * 2.0
                    s.PYmodel = 4
                    s.e50 = 0.008
                    s.OCR = Math.Max(s.OCR, 2.0)
                ElseIf desc.Contains("hard") Then
                    ' Hard: very high properties
                    s.Su = s.Su * 3.5
                    s.E = s.E * 2.5
                    s.PYmodel = 4
                    s.e50 = 0.005
                    s.OCR = Math.Max(s.OCR, 3.0)
                End If

            ElseIf s.SoilType = 0 Or s.SoilType = 3 Then ' Sand or Gravel
                ' Sand density modifiers
                If desc.Contains("very loose") Then
                    ' Floors apply only to the loose reductions. FR 32 goes to 24 when very loose
                    ' and 28 when loose. Dense gives 36 and very dense 40, with no cap. Gravel
                    ' passes through these same rules.
                    s.FR = Math.Max(s.FR - 8, 24)   ' Much more conservative for very loose
                    s.E = s.E * 0.25
                    s.gt = s.gt * 0.85
                ElseIf desc.Contains("loose") And Not desc.Contains("very loose") Then
                    s.FR = Math.Max(s.FR - 4, 27)   ' More conservative reduction
                    s.E = s.E * 0.5
                    s.gt = s.gt * 0.9
                ElseIf desc.Contains("medium dense") Or desc.Contains("compact") Then
                    ' Nothing changes here, but this test must stay ahead of the "dense" test.
                    ' "medium dense" contains "dense" and would otherwise get the +4 and ×1.6
                    ' increase.
                    s.FR = s.FR
                    s.E = s.E
                    s.gt = s.gt
                ElseIf desc.Contains("dense") And Not desc.Contains("very dense") Then
                    ' More conservative increase
                    s.FR = s.FR + 4
                    s.E = s.E * 1.6
                    s.gt = s.gt * 1.05
                ElseIf desc.Contains("very dense") Then
                    s.FR = s.FR + 8  ' More conservative increase
                    s.E = s.E * 2.2
                    s.gt = s.gt * 1.12
                End If

            ElseIf s.SoilType = 5 Then ' Rock
                ' Rock strength modifiers -- more conservative
                If desc.Contains("very weak") Then
                    ' "very weak" is tested before "weak" because "weak" also matches it. RQD set
                    ' here is replaced if a weathering grade is named.
                    s.c = s.c * 0.1
                    s.RockQu = s.RockQu * 0.2
                    s.E = s.E * 0.1
                    s.Bond = s.Bond * 0.1
                    s.RQD = Math.Min(s.RQD, 20)
                ElseIf desc.Contains("weak") Then
                    s.c = s.c * 0.3  ' Much more conservative
                    s.RockQu = s.RockQu * 0.4
                    s.E = s.E * 0.3
                    s.Bond = s.Bond * 0.3
                    s.RQD = Math.Min(s.RQD, 40)
                ElseIf desc.Contains("strong") And Not desc.Contains("very strong") Then
                    s.c = s.c * 1.5  ' More conservative increase
                    s.RockQu = s.RockQu * 1.5
                    s.E = s.E * 1.5
                    s.Bond = s.Bond * 1.5
                    s.RQD = Math.Max(s.RQD, 80)
                ElseIf desc.Contains("very strong") Then
                    s.c = s.c * 2.0 ' More conservative increase
                    s.RockQu = s.RockQu * 2.0
                    s.E = s.E * 2.0
                    s.Bond = s.Bond * 2.0
                    s.RQD = Math.Max(s.RQD, 95)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Applies special conditions like organic content, fill materials, cementation
        ''' </summary>
        Private Shared Sub ApplySpecialConditions(ByRef s As Soil, desc As String)
            ' Organic content effects (more conservative)
            If desc.Replace("inorganic", "").Contains("organic") Or desc.Contains("peat") Then
                ' "with organic" is the lighter case. Any other mention of organic or peat,
                ' including "organic clay", takes the caps below.
                If desc.Contains("with organic") Then
                    s.gt = Math.Min(s.gt, 18)
                    s.E *= 0.8
                    If s.SoilType = 1 Then ' Clay - more conservative
                        s.Su *= 0.8
                        s.e50 = Math.Max(s.e50, 0.02)
                    Else
                        ' More conservative friction angle for other soil types
                        s.FR = Math.Min(s.FR, 25)
                        s.c = Math.Min(s.c, 10)
                    End If
                Else ' Peat or heavy organic
                    s.gt = Math.Min(s.gt, 16)
                    s.E = Math.Min(s.E, 8000)  ' More conservative E
                    If s.SoilType = 1 Then ' Clay - only conservative for clay soil type
                        s.Su = Math.Min(s.Su, 30)
                        s.e50 = Math.Max(s.e50, 0.04) ' High strain at 50% strength
                    Else
                        ' Very conservative friction angle for other soil types
                        s.FR = Math.Min(s.FR, 25)
                        s.c = Math.Min(s.c, 10)
                    End If
                End If
            End If

            ' Fill materials
            If desc.Contains("fill") Or desc.Contains("made ground") Or desc.Contains("artificial") Then
                ' Applies to every type, rock included. Sand fill also gets cohesion of at least
                ' 5.
                s.E = s.E * 0.7
                s.OCR = 1.0
                If s.SoilType = 0 Then ' Sand fill
                    s.c = Math.Max(s.c, 5)
                End If
            End If

            ' Cementation effects
            If desc.Replace("uncemented", "").Contains("cemented") Or desc.Contains("indurated") Then
                ' The cohesion floor applies to every type. Cemented sand then gets exactly 100
                ' regardless.
                s.c = Math.Max(s.c, 50)
                s.E = s.E * 1.5

                If s.SoilType = 0 Then ' Cemented sand
                    s.c = 100
                End If

                If s.SoilType = 1 Then ' Cemented clay
                    If desc.Contains("moderately cemented") Then
                        s.Su *= 1.5   ' More conservative
                    End If
                    ' "strongly lime cemented" must be tested before "lime cemented", which it
                    ' contains. The "moderately cemented" factor stacks with either.
                    If desc.Contains("strongly lime cemented") Then
                        s.Su *= 2.25   ' More conservative
                    ElseIf desc.Contains("lime cemented") Then
                        s.Su *= 1.4   ' More conservative
                    End If
                End If
            End If

            ' Shell content (minimal effects)
            If desc.Contains("shell") Or desc.Contains("shells") Then
                ' "shell" already matches "shells". The +2 applies to every type, rock included,
                ' with no cap. "clayey sand with shell" is clay, so FR 25 → 27 and E 20000 →
                ' 24000.
                s.FR = s.FR + 2
                s.E = s.E * 1.2
            End If

            ' Mica content (minimal effects)
            If desc.Contains("mica") Or desc.Contains("micaceous") Then
                ' "mica" already matches "micaceous". Micaceous silt takes two cuts: FR 26 → 24, E
                ' 12000 → 10800.
                s.FR = s.FR - 2
                s.E = s.E * 0.9
            End If
        End Sub

        ''' <summary>
        ''' Applies weathering conditions for rock materials
        ''' </summary>
        Private Shared Sub ApplyWeatheringConditions(ByRef s As Soil, desc As String)
            ' Runs after ApplyConsistencyModifiers, so strength terms and weathering compound:
            ' "weak highly weathered shale" gives c = 350 × 0.3 × 0.1 = 10.5. Runs before
            ' ApplyEnvironmentalConditions and FinalizeProperties, so a W5 rock retyped to 4 gets
            ' the type 4 permeability and colour there.
            If s.SoilType = 5 Then ' Rock only
                ' For completely/extremely weathered rock (W5), SoilType = 4
                If desc.Contains("completely weathered") Or desc.Contains("extremely weathered") Then
                    ' W5: Soil-like material
                    s.SoilType = 4
                    ' From here on this material is type 4. Rules keyed on SoilType = 5 no longer
                    ' apply, but the rock PYmodel 5 and the reduced rock values remain.
                    s.Model = 1 ' Use Mohr-Coulomb for very weathered rock
                    s.c = s.c * 0.05
                    s.E = s.E * 0.1
                    s.RockQu = s.RockQu * 0.1
                    s.Bond = s.Bond * 0.05
                    s.RQD = 0
                    
                ElseIf desc.Contains("highly weathered") Then
                    ' W4
                    s.c = s.c * 0.1
                    s.E = s.E * 0.2
                    s.RockQu = s.RockQu * 0.15
                    s.Bond = s.Bond * 0.1
                    ' RQD is set outright by weathering grade, replacing any value from the
                    ' strength terms.
                    s.RQD = 15
                    
                ElseIf desc.Contains("moderately weathered") Then
                    ' W3
                    s.c = s.c * 0.4
                    s.E = s.E * 0.5
                    s.RockQu = s.RockQu * 0.5
                    s.Bond = s.Bond * 0.4
                    s.RQD = 40
                    
                ElseIf desc.Contains("slightly weathered") Then
                    ' W2
                    s.c = s.c * 0.8
                    s.E = s.E * 0.8
                    s.RockQu = s.RockQu * 0.8
                    s.Bond = s.Bond * 0.8
                    s.RQD = 70
                    
                ElseIf desc.Contains("fresh") Or desc.Contains("sound") Then
                    ' W1: Fresh rock (no modification needed, use base values)
                    ' Already set correctly in SetRockPropertiesFromDataset
                    s.RQD = 90  ' Fresh rock
                End If
            End If
        End Sub

        ''' <summary>
        ''' Applies environmental conditions like water content, depositional environment
        ''' </summary>
        Private Shared Sub ApplyEnvironmentalConditions(ByRef s As Soil, desc As String)
            ' Water content effects
            If desc.Contains("saturated") Or desc.Contains("wet") Then
                ' "saturated" and "wet" raise unit weight only for sand and gravel. "dry" is
                ' tested only when neither appears, and it lowers unit weight for every type.
                If s.SoilType = 0 Or s.SoilType = 3 Then ' Sand/Gravel
                    s.gt = s.gt + 1
                End If
            ElseIf desc.Contains("dry") Then
                s.gt = s.gt - 1
            End If

            ' Depositional environment
            If (desc.Contains("marine") Or desc.Contains("bay mud") Or desc.Contains("estuarine")) AndAlso s.SoilType = 1 Then
                ' Marine clays generally have lower strength
                s.Su = Math.Min(s.Su, 40)
                ' These caps follow consistency, so "stiff marine clay" gets Su 25 × 1.8 = 45,
                ' capped to 40, and E 12000, capped to 10000.
                s.E = Math.Min(s.E, 10000)
                s.gt = Math.Min(s.gt, 16)
            End If

            ' Applies to every type, and to clay on top of the till subtype: glacial till clay
            ' goes c 15 → 20, E 40000 × 1.3 = 52000, and OCR stays 2.5.
            If desc.Contains("glacial") Or desc.Contains("till") Then
                ' Glacial deposits typically overconsolidated but heterogeneous
                s.c = Math.Max(s.c, 20)
                s.E = s.E * 1.3
                s.OCR = Math.Max(s.OCR, 2.0)
            End If
        End Sub

        ''' <summary>
        ''' Final property calculations and validation
        ''' </summary>
        Private Shared Sub FinalizeProperties(ByRef s As Soil)
            ' Calculate engineering properties
            s.KoNC = 1.0 - Math.Sin(RAD(s.FR))
            s.gd = s.gt - 1
            s.nOCR = 0.8

            ' Ensure minimum values based on soil type
            If s.SoilType = 1 AndAlso s.FR = 0 Then s.FR = 24
            If s.FRcv = 0 Then s.FRcv = s.FR
            ' 2024.10.22
            If s.SoilType = 1 And s.FRpeak = 0 Then s.FRpeak = Math.Round(DEG(Math.Atan(Math.Tan(RAD(s.FRcv)) / 1.5)), 1)

            s.Krm = 0.00005

            ' Set permeability values based on soil type
            Select Case s.SoilType
                ' Permeability depends on SoilType alone.
                Case 1 : s.Kx = 0.00000001 ' Clay
                Case 2 : s.Kx = 0.000001   ' Silt  
                Case 0 : s.Kx = 0.0001     ' Sand
                Case 3 : s.Kx = 0.001      ' Gravel
                Case 4, 5 : s.Kx = 0.000000001 ' Rock (very low)
                Case Else : s.Kx = 0.00001 ' Default
            End Select
            ' Example: sand Kx 1e-4 gives Kz 3e-5.
            s.Kz = s.Kx * 0.3 ' Vertical permeability is typically lower

            ' Ensure reasonable property ranges
            s.E = Math.Max(s.E, 1000)
            s.gt = Math.Max(s.gt, 12)
            s.FR = Math.Max(s.FR, 15)
            If s.SoilType = 1 Then s.Su = Math.Max(s.Su, 5)

            ' Set color based on soil type
            Select Case s.SoilType
                Case 0 : s.Color = Color.FromArgb(255, 229, 204) ' Sand color
                Case 1 : s.Color = Color.FromArgb(243, 223, 241) ' Clay color
                Case 2 : s.Color = Color.FromArgb(234, 209, 220) ' Silt color
                Case 3 : s.Color = Color.FromArgb(217, 210, 233) ' Gravel color
                ' Type 4 is reached only through W5 weathering.
                Case 4 : s.Color = Color.FromArgb(251, 214, 211) ' Weathered rock color
                Case 5 : s.Color = Color.FromArgb(204, 229, 255) ' Rock color
            End Select

            ' Additional geotechnical property consistency checks
            s.gd = s.gt
            ' Critical state angle follows FR after the floor above.
            s.FRcv = s.FR  ' Critical state friction angle

            s.Krm = 0.00005

            ' 2024.10.22
            If s.SoilType = 1 Then
                If s.FRpeak = 0 Then s.FRpeak = Math.Round(DEG(Math.Atan(Math.Tan(RAD(s.FRcv)) / 1.5)), 1)
                s.IsUndrained = True
                s.IsDrained = False
                ' Default e50 (if not already set)
                If s.e50 = 0 Then s.e50 = 0.02
            End If

            ' Sand-specific parameter validation and defaults
            If s.SoilType = 0 Then
                ' Set default Reese k if not already set
                If s.kReese = 0 Then s.kReese = 10000
                ' Set default m parameter if not already set
                If s.m = 0 Then s.m = 0.5
            End If

            ' Weathered rock parameter defaults
            If s.SoilType = 4 Then
                ' Set default Reese k if not already set
                If s.kReese = 0 Then s.kReese = 15000
                ' Set default m parameter if not already set
                If s.m = 0 Then s.m = 0.5
            End If

            ' Gravel-specific parameter defaults
            If s.SoilType = 3 Then
                ' Set default Reese k if not already set
                If s.kReese = 0 Then s.kReese = 25000
                ' Set default m parameter if not already set
                If s.m = 0 Then s.m = 0.5
            End If

            ' Silt-specific parameter defaults and validation
            If s.SoilType = 2 Then
                ' Set default Reese k if not already set
                If s.kReese = 0 Then s.kReese = 8000
                ' Silt always ends with PYmodel 2, whatever earlier steps set.
                s.PYmodel = 2
                ' Set default m parameter if not already set
                If s.m = 0 Then s.m = 0.7
            End If

            ' Rock-specific parameter defaults and validation
            If s.SoilType = 5 Then
                ' Set rock-specific parameters if not already set
                If s.RockQu = 0 Then
                    ' Conservative estimate of UCS: 2*C
                    s.RockQu = 2 * s.c
                End If

                ' Ensure rock PY model is set correctly
                s.PYmodel = 5
            End If
        End Sub


        ''' <summary>
        ''' Helper function to check if description contains any patterns
        ''' </summary>
        Private Shared Function ContainsAnyPattern(text As String, patterns As String()) As Boolean
            For Each pattern In patterns
                ' Plain case-sensitive substring match. Patterns must be lowercase to meet the
                ' lowered description, and a term also matches inside longer words, e.g. "rock"
                ' inside "bedrock". It returns on the first hit, so pattern order does not change
                ' the result.
                If text.Contains(pattern) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Truncates description for name use
        ''' </summary>
        Private Shared Function TruncateDescription(description As String, maxLength As Integer) As String
            If description.Length <= maxLength Then Return description
            Dim lastSpace = description.Substring(0, maxLength).LastIndexOf(" ")
            ' With maxLength 50, a space past position 40 cuts there without an ellipsis.
            ' Otherwise 47 characters plus "..." gives exactly 50.
            If lastSpace > maxLength * 0.8 Then
                Return description.Substring(0, lastSpace)
            Else
                Return description.Substring(0, maxLength - 3) & "..."
            End If
        End Function

        ''' <summary>
        ''' Degree to radian conversion
        ''' </summary>
        Private Shared Function RAD(degrees As Double) As Double
            Return degrees * Math.PI / 180.0
        End Function

        ''' <summary>
        ''' Radian to degree conversion
        ''' </summary>
        Private Shared Function DEG(radians As Double) As Double
            Return radians * 180.0 / Math.PI
        End Function

        ''' <summary>
        ''' Processes batch soil descriptions and creates a list of soils
        ''' </summary>
        Public Shared Function ProcessSoilDescriptions(descriptions As String(),
                                                      Optional startDepth As Double = 0.0,
                                                      Optional layerThickness As Double = 2.0,
                                                      Optional gwtDepth As Double = 3.0) As List(Of Soil)
            Dim soilList As New List(Of Soil)
            For i As Integer = 0 To descriptions.Length - 1
                ' Layer centres: start 0, thickness 2 gives 1, 3, 5. InitializeDefaultProperties
                ' adds 2.5 on top, so the first layer's stresses are taken at 3.5. An empty array
                ' returns an empty list.
                Dim depth = startDepth + i * layerThickness + layerThickness / 2.0
                Dim layerSoil = CreateSoilFromDatasetDescription(descriptions(i), depth, gwtDepth, -1)
                ' The "L1_" style prefix is added after truncation, so names can exceed 50
                ' characters.
                layerSoil.Name = "L" & (i + 1).ToString() & "_" & layerSoil.Name
                soilList.Add(layerSoil)
            Next
            Return soilList
        End Function

        ''' <summary>
        ''' Quick soil creation from single description
        ''' </summary>
        Public Shared Function ProcessSingleDescription(description As String,
                                                       Optional depth As Double = 5.0,
                                                       Optional gwtDepth As Double = 3.0) As Soil
            ' Same as CreateSoilFromDatasetDescription with no forced type, so keywords alone
            ' choose the soil type.
            Return CreateSoilFromDatasetDescription(description, depth, gwtDepth, -1)
        End Function
    End Class
End Module
