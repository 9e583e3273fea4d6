Imports System.Numerics
Imports System.Runtime.InteropServices
Imports DeepEx

Partial Module MOD_ImportPILOTdatabase

    ''' <summary>
    ''' Enhanced soil type classification system that matches PDF definitions directly
    ''' </summary>
    Partial Public Class SoilClassifier
        ''' <summary>
        ''' Complete soil classification result
        ''' </summary>
        Public Structure SoilClassification
            ' Primary soil type classification
            Public PrimarySoilType As Integer      ' 0=Sand, 1=Clay, 2=Silt, 3=Gravel, 5=Rock, 4=Intermediate

            ' Secondary soil type for multi-component soils (e.g., "silty sand")
            Public SecondaryComponent As Integer   ' -1=None, 0=Sand, 1=Clay, 2=Silt, 3=Gravel

            ' NEW: Tertiary component for complex multicomponent soils (e.g., "Sandy Silty Clay")
            Public TertiaryComponent As Integer    ' -1=None, 0=Sand, 1=Clay, 2=Silt, 3=Gravel

            ' Flag for multicomponent soil
            Public IsMultiComponent As Boolean

            ' Soil consistency (0=Very Loose/Soft to 6=Very Dense/Stiff)
            Public Consistency As Integer

            ' Flags for special conditions
            Public IsFill As Boolean
            Public IsOrganic As Boolean
            Public IsWeathered As Boolean
            Public HasBoulders As Boolean  ' NEW: Flag for boulder content

            ' Original soil description for reference
            Public OriginalDescription As String

            ' Empirical N60 value (often estimated from description)
            Public EstimatedN60 As Double
        End Structure

        ''' <summary>
        ''' Runs tests on the soil classification algorithm with example descriptions
        ''' </summary>
        Public Shared Sub RunClassificationTests()
            Dim testDescriptions As String() = {
            "Stiff to Firm Silty Clay",
            "Sandy Clay",
            "Sandy LC, trace gravel",
            "Silty Clay w/ trace sand",
            "Medium Dense Sand w/occ gravel",
            "Dense Sand w/occ. silt seams",
            "Stiff Clay w/ sand layers",
            "Sandy Silt w/ some gravel",
            "Firm Clay w/ clay lenses",
            "Medium Sand with silt partings",
            "Dense Sand with boulders",
            "Silty Sand w/ trace clay seams"
        }

            ' Debug.WriteLine calls are compiled only when DEBUG is defined, so this test prints
            ' nothing in a release build.
            Debug.WriteLine("Running soil classification tests...")

            For Each description In testDescriptions
                Dim result = ClassifySoil(description)
                Dim output = $"Description: '{description}'" & vbCrLf &
                         $"  Primary Type: {GetSoilTypeName(result.PrimarySoilType)}" & vbCrLf &
                         $"  Secondary: {If(result.SecondaryComponent >= 0, GetSoilTypeName(result.SecondaryComponent), "None")}" & vbCrLf &
                         $"  Tertiary: {If(result.TertiaryComponent >= 0, GetSoilTypeName(result.TertiaryComponent), "None")}" & vbCrLf &
                         $"  Is Multi-component: {result.IsMultiComponent}" & vbCrLf &
                         $"  Consistency: {GetConsistencyName(result.Consistency)}" & vbCrLf &
                         $"  Has Boulders: {result.HasBoulders}" & vbCrLf

                Debug.WriteLine(output)
            Next
        End Sub

        ''' <summary>
        ''' Helper function to get soil type name
        ''' </summary>
        Private Shared Function GetSoilTypeName(soilType As Integer) As String
            ' Intermediate (4) has no name here and prints as UNDEFINED.
            Select Case soilType
                Case 1 : Return "CLAY"
                Case 2 : Return "SILT"
                Case 0 : Return "SAND"
                Case 3 : Return "GRAVEL"
                Case 5 : Return "ROCK"
                Case Else : Return "UNDEFINED"
            End Select
        End Function

        ''' <summary>
        ''' Helper function to get consistency name
        ''' </summary>
        Private Shared Function GetConsistencyName(consistency As Integer) As String
            Select Case consistency
                Case 0 : Return "VERY LOOSE/SOFT"
                Case 1 : Return "LOOSE/SOFT"
                Case 2 : Return "MEDIUM LOOSE/SOFT"
                Case 3 : Return "MEDIUM/FIRM"
                Case 4 : Return "MEDIUM DENSE/STIFF"
                Case 5 : Return "DENSE/STIFF"
                Case 6 : Return "VERY DENSE/STIFF"
                Case Else : Return "UNDEFINED"
            End Select
        End Function

        Private Shared Sub EstimateRockProperties(ByRef soil As MODsoils.Soil, classification As SoilClassification, nValue As Double)
            soil.SoilType = 5

            soil.IsDrained = True
            soil.IsUndrained = False

            'set default properties to allow creating p-y curves
            soil.nOCR = 0.5
            ' Rock always gets complete strength and stiffness values from one of these two sets,
            ' so p-y curves can be built without measured rock data.
            If classification.IsWeathered Then
                soil.gt = 145
                soil.gd = 140
                soil.FR = 38
                soil.c = 1500
                soil.E = 5000
                soil.RockQu = 50
                soil.RQD = 30
            Else
                soil.gt = 160
                soil.gd = 155
                soil.FR = 45
                soil.c = 5000
                soil.E = 50000
                soil.RockQu = 500
                soil.RQD = 75
            End If
            soil.v = 0.25
            soil.vur = 0.15

            'detect rock type from the description
            Dim _lowerDesc As String = classification.OriginalDescription.ToLower

            'Limestone
            If ContainsKeyword(_lowerDesc, "limestone") Then
                ' The limestone, shale and sandstone codes set here (1, 5 and 7) are the ones
                ' GetRockBaseColor maps back to matching colors. Limestone is checked first, so
                ' "limestone with shale" is recorded as limestone.
                soil.RockExactType = 1

                'shale
            ElseIf ContainsKeyword(_lowerDesc, "shale") Then
                soil.RockExactType = 5
                ' This halves whichever strength was set above. Weathered shale drops from 50 to
                ' 25, and intact shale drops from 500 to 250.
                soil.RockQu *= 0.5 ' Shale typically weaker than other rocks

                'sandstone
            ElseIf ContainsKeyword(_lowerDesc, "sandstone") Then
                soil.RockExactType = 7

            Else
                soil.RockExactType = 0
            End If

            'set pressuremeter model (limestone, shale, sandstone, etc.)
            soil.Model = 0
        End Sub

        Private Shared Sub EstimateDefaultProperties(ByRef soil As MODsoils.Soil, nValue As Double)
            ' Set intermediate soil type
            soil.SoilType = 4

            ' Set default geotechnical parameters
            soil.gt = 120.0
            soil.gd = 115.0
            soil.FR = 30.0
            soil.c = 200.0
            soil.E = 500.0
            soil.v = 0.3
            soil.vur = 0.2
            soil.f = 6000.0
        End Sub

        Private Shared Sub AdjustForSecondaryComponent(ByRef soil As MODsoils.Soil, classification As SoilClassification)
            ' Adjust properties based on secondary soil component
            If classification.PrimarySoilType = 1 Then ' Primary clay
                ' All of these changes are relative to the current values, so calling this twice
                ' compounds them. TertiaryComponent is not used here.
                If classification.SecondaryComponent = 0 Then ' Sand
                    ' Sandy clay
                    soil.FR += 2.0
                    soil.Su *= 0.9
                    soil.E *= 1.1
                ElseIf classification.SecondaryComponent = 2 Then ' Silt
                    ' Silty clay
                    soil.FR += 1.0
                End If
            ElseIf classification.PrimarySoilType = 0 Then ' Primary sand
                If classification.SecondaryComponent = 1 Then ' Clay
                    ' Clayey sand
                    soil.FR -= 2.0
                    ' This reads soil.N60, so N60 must be set before this runs. For example, N60 =
                    ' 20 gives c = 50 + 100 = 150.
                    soil.c = 50 + soil.N60 * 5
                    soil.E *= 0.9
                ElseIf classification.SecondaryComponent = 2 Then ' Silt
                    ' Silty sand
                    soil.FR -= 2.0
                    ' Unlike the clayey case, silty sand gets a fixed cohesion of 50 whatever its
                    ' N value.
                    soil.c = 50
                ElseIf classification.SecondaryComponent = 3 Then ' Gravel
                    ' Gravelly sand
                    soil.FR += 2.0
                    soil.E *= 1.2
                    soil.gt += 5.0
                    soil.gd += 5.0
                End If

            ElseIf classification.PrimarySoilType = 2 Then ' Primary silt
                If classification.SecondaryComponent = 1 Then ' Clay
                    ' Clayey silt - cohesive behavior
                    soil.c *= 1.5

                    ' Original friction angle adjustment
                    soil.FR -= 1.0

                ElseIf classification.SecondaryComponent = 0 Then ' Sand
                    ' Sandy silt - more friction
                    soil.FR += 1.0
                    soil.E *= 1.1
                End If
            End If

        End Sub

        Private Shared Sub AdjustForFill(ByRef soil As MODsoils.Soil)
            ' Adjust properties for fill materials
            soil.E *= 0.85
            ' The floor can raise FR. A value of 26 drops to 24 and then becomes 25, and a value
            ' already at 20 also ends up at 25.
            soil.FR -= 2.0 ' Generally more loose

            ' Ensure minimum friction angle
            If soil.FR < 25.0 Then
                soil.FR = 25.0
            End If
        End Sub

        Private Shared Sub AdjustForOrganic(ByRef soil As MODsoils.Soil)
            ' Adjust properties for organic materials
            soil.gt -= 15.0
            soil.gd -= 15.0
            ' Unit weights drop by 15 but not below 70 and 65. A default of 120 becomes 105.
            If soil.gt < 70.0 Then soil.gt = 70.0
            If soil.gd < 65.0 Then soil.gd = 65.0

            ' Reduce strength and stiffness
            soil.FR -= 5.0
            If soil.FR < 20.0 Then soil.FR = 20.0

            soil.c *= 0.5
            soil.Su *= 0.5
            ' E keeps 30% with a floor of 100. For example, 500 becomes 150 and 200 becomes 100.
            ' Cohesion and Su are halved with no floor.
            soil.E *= 0.3
            If soil.E < 100.0 Then soil.E = 100.0
        End Sub

        Private Shared Sub AdjustForWeathering(ByRef soil As MODsoils.Soil)
            ' Adjust properties for weathered materials
            If soil.SoilType = 5 Then ' Rock
                ' This acts only when SoilType is already 5, so it must run after the type is set.
                ' It scales the current values: for example RockQu 500 becomes 150 and RQD 75
                ' becomes 37.5. The reduction compounds with any weathered defaults already
                ' applied.
                soil.RockQu *= 0.3
                soil.E *= 0.4
                soil.RQD *= 0.5
            End If
        End Sub

        Private Shared Sub SetPYModel(ByRef soil As MODsoils.Soil, classification As SoilClassification)
            ' Set the p-y curve model based on soil type and consistency
            Select Case classification.PrimarySoilType
                Case 0 ' Sand
                    soil.PYmodel = 0 ' Reese 1974
                Case 2 ' Silt
                    soil.PYmodel = 2 ' Lymon Reese
                Case 1 ' Clay
                    ' Consistency 4 and above (medium dense/stiff or stiffer) uses model 3 with
                    ' e50 = 0.01. Softer clay uses model 6 with e50 = 0.02. e50 is set only for
                    ' clay.
                    If classification.Consistency >= 4 Then
                        soil.PYmodel = 3 ' Sullivan 1980
                        soil.e50 = 0.01
                    Else
                        soil.PYmodel = 6 ' Reese and Welch
                        soil.e50 = 0.02
                    End If
                Case 5 ' Rock
                    soil.PYmodel = 5 ' API 2007
                ' Gravel (3) and intermediate (4) also use model 0. The model follows
                ' classification.PrimarySoilType, not soil.SoilType.
                Case Else
                    soil.PYmodel = 0 ' Default to Reese 1974
            End Select
        End Sub

        ''' <summary>
        ''' Estimates the effective friction angle (phi') based on N-SPT using Kullhawy & Chen (2007) Table 2.2.
        ''' </summary>
        ''' <param name="n60">SPT N-value (corrected for energy, e.g., N60)</param>
        ''' <param name="isNormalized">If True, N is assumed normalized to 100 kPa. 
        ''' If False, assumes N is field N and applies a simple overburden correction for very low pressure.
        ''' Kullhawy/Chen Table uses normalized N' (N-prime). If N is field N, ensure it's corrected.</param>
        ''' <returns>Estimated friction angle (phi') in degrees.</returns>
        ''' <remarks>
        ''' Based on Table 2.2 from Kullhawy, F.H., and Chen, J.-R. (2007).
        ''' </remarks>
        Private Shared Function EstimateFrictionFromSPT_KullhawyChen_2007(ByVal n60 As Double, ByVal isNormalized As Boolean) As Double
            ' This function estimates the effective friction angle (phi') based on N-SPT
            ' using Kullhawy & Chen (2007) Table 2.2 recommendations, which refer to N'
            ' (assumed normalized to 100 kPa overburden).
            '
            ' Formula: phiPrime [degrees] = 27.5 + 11.0 * log10(n'_60)
            '
            ' Parameter 'n60' is the N-value needed. Parameter 'isNormalized' tells
            ' whether the N value passed is already normalized (True) or if it needs
            ' adjustment for low overburden (False). Kullhawy-Chen Table 2.2 seems
            ' to be based on field N for correlations to phi'.

            ' Ensure N is positive for log10
            ' If N is very small, log10 can be negative or undefined. A minimum value is safer.
            ' Calculate friction angle using Kullhawy & Chen (2007) formula
            ' Based on the table's lower value.
            Dim phiPrime As Double = 27.5 + 11.0 * System.Math.Log10(System.Math.Max(1.0, n60))

            ' Apply reasonable limits for the table's recommended range
            If phiPrime < 28.0 Then phiPrime = 28.0 ' Minimum recommended in the table
            ' With the Max(1, N) guard the raw value is at least 27.5, so the 28 floor only
            ' matters for N below about 1.11. The 45 cap is reached near N = 39. For example, N =
            ' 10 gives 27.5 + 11 = 38.5 degrees.
            If phiPrime > 45.0 Then phiPrime = 45.0 ' Maximum recommended in the table (some sources suggest up to 50 for very dense)

            'Themodel used in SPT N to Friction Angle Relationships in Geotechnical Applications, by Kazeminezhad and Nazari (2023) , is N<5, φ= 40o; 5 < N ≤ 20, Φ= 40 o + 0.4(N-5);
            '20< N <25, φ= 46 o + 0.18 (N-20)

            Return phiPrime ' Friction angle in degrees
        End Function
    End Class

    ''' <summary>
    ''' Improved soil color assignment system with consistency variations and enhanced smart descriptions
    ''' </summary>
    Partial Public Class SoilColorAssignment

#Region "Base Soil Color Constants"
        ' Base colors for primary soil types
        ' Basic Classifications
        Private Shared ReadOnly COLOR_SAND As Color = Color.FromArgb(255, 218, 185)       ' Peachpuff
        Private Shared ReadOnly COLOR_CLAY As Color = Color.FromArgb(205, 133, 63)        ' Peru
        Private Shared ReadOnly COLOR_SILT As Color = Color.FromArgb(210, 180, 140)       ' Tan
        Private Shared ReadOnly COLOR_GRAVEL As Color = Color.FromArgb(169, 169, 169)     ' Dark gray
        Private Shared ReadOnly COLOR_ROCK As Color = Color.FromArgb(176, 196, 222)       ' Light steel blue
        Private Shared ReadOnly COLOR_ORGANIC As Color = Color.FromArgb(107, 142, 35)     ' Olive
        Private Shared ReadOnly COLOR_FILL As Color = Color.FromArgb(200, 222, 150)       ' Olive-tinted tan
        Private Shared ReadOnly COLOR_INTERMEDIATE As Color = Color.FromArgb(188, 143, 143) ' Rosy brown

        ' Sand variations
        Private Shared ReadOnly COLOR_SAND_FINE As Color = Color.FromArgb(226, 166, 77)    ' Light tan
        Private Shared ReadOnly COLOR_SAND_MEDIUM As Color = Color.FromArgb(220, 177, 55)  ' Standard tan
        Private Shared ReadOnly COLOR_SAND_COARSE As Color = Color.FromArgb(219, 166, 35)  ' Darker tan

        ' Clay variations
        Private Shared ReadOnly COLOR_CLAY_SOFT As Color = Color.FromArgb(222, 184, 135)   ' Light tan/beige
        Private Shared ReadOnly COLOR_CLAY_FIRM As Color = Color.FromArgb(205, 133, 63)    ' Standard clay (Peru)
        Private Shared ReadOnly COLOR_CLAY_STIFF As Color = Color.FromArgb(160, 82, 45)    ' Darker brown (Sienna)

        ' Silt variations
        Private Shared ReadOnly COLOR_SILT_SOFT As Color = Color.FromArgb(230, 200, 160)   ' Lighter tan
        Private Shared ReadOnly COLOR_SILT_FIRM As Color = Color.FromArgb(210, 180, 140)   ' Standard silt (Tan)
        Private Shared ReadOnly COLOR_SILT_STIFF As Color = Color.FromArgb(189, 154, 122)  ' Muted tan

        ' Gravel variations
        Private Shared ReadOnly COLOR_GRAVEL_CLEAN As Color = Color.FromArgb(169, 169, 169) ' Dark gray
        Private Shared ReadOnly COLOR_GRAVEL_SANDY As Color = Color.FromArgb(192, 192, 192) ' Light gray

        ' Boulder color - darker gray/brown
        Private Shared ReadOnly COLOR_BOULDER As Color = Color.FromArgb(128, 128, 128)      ' Gray

        ' Rock variations - mineral colors
        Private Shared ReadOnly COLOR_ROCK_LIMESTONE As Color = Color.FromArgb(230, 230, 250)  ' Light lavender
        Private Shared ReadOnly COLOR_ROCK_SANDSTONE As Color = Color.FromArgb(244, 164, 96)   ' SandyBrown
        Private Shared ReadOnly COLOR_ROCK_SHALE As Color = Color.FromArgb(119, 136, 153)     ' Slate gray
        Private Shared ReadOnly COLOR_ROCK_GRANITE As Color = Color.FromArgb(176, 196, 222)   ' Light steel blue
        Private Shared ReadOnly COLOR_ROCK_BASALT As Color = Color.FromArgb(112, 128, 144)    ' Slate gray
        Private Shared ReadOnly COLOR_ROCK_WEATHERED As Color = Color.FromArgb(205, 190, 112) ' Light khaki
#End Region

#Region "Color Modifiers"
        ' Water-influenced soil tint
        Private Shared ReadOnly COLOR_WET_TINT As Color = Color.FromArgb(173, 216, 230)     ' Light blue

        ' Organic content tint
        Private Shared ReadOnly COLOR_ORGANIC_TINT As Color = Color.FromArgb(154, 205, 50)  ' Yellow-green
#End Region

        ''' <summary>
        ''' Default transparency value (255 = fully opaque, 0 = fully transparent)
        ''' </summary>
        Private Const DEFAULT_SOIL_ALPHA As Byte = 255

        ''' <summary>
        ''' Assigns an appropriate color to a soil based on its type, properties, and description.
        ''' </summary>
        ''' <param name="soil">The soil to assign a color to.</param>
        ''' <param name="description">Optional description to help with color selection.</param>
        ''' <returns>The assigned color.</returns>
        Public Shared Function AssignSoilColor(soil As MODsoils.Soil, Optional description As String = "") As Color
            ' Use the provided description if available, otherwise use the soil's description
            If String.IsNullOrEmpty(description) Then description = soil.Description

            ' Convert to lower case once for efficient comparison
            Dim _lowerDesc = If(description IsNot Nothing, description.ToLower(), "")

            ' Main color assignment algorithm flow:
            ' 1. Get base color from soil type
            ' 2. Refine based on description details
            ' 3. Apply consistency-based variation
            ' 4. Apply special conditions (water content, organics, etc.)
            ' 5. Ensure minimum brightness for visibility

            Dim baseColor As Color = GetBaseColorFromType(soil, _lowerDesc)
            ' The order of these steps matters. Consistency can replace the refined color for clay
            ' and silt, the special-condition tints are applied after it, and the brightness floor
            ' runs last so it has the final say.
            Dim refinedColor As Color = RefineColorFromDescription(baseColor, soil, _lowerDesc)
            Dim consistencyColor As Color = ApplyConsistencyVariation(refinedColor, soil, _lowerDesc)
            Dim specialConditionColor As Color = ApplySpecialConditions(consistencyColor, _lowerDesc)

            ' Ensure minimum brightness for visibility
            Return EnsureBrightness(specialConditionColor)
        End Function

        ''' <summary>
        ''' Gets the base color of a soil based on its primary type and basic characteristics.
        ''' </summary>
        Private Shared Function GetBaseColorFromType(soil As MODsoils.Soil, descLower As String) As Color
            ' First check for specialized soil types based on description
            If descLower.Contains("organic") OrElse descLower.Contains("peat") OrElse descLower.Contains("topsoil") Then
                ' Description keywords take priority over SoilType, so an organic or fill
                ' description overrides the stored type. Organic is tested before fill.
                Return COLOR_ORGANIC
            ElseIf descLower.Contains("fill") OrElse descLower.Contains("backfill") Then
                Return COLOR_FILL
            Else
                ' Then assign base color based on soil type
                Select Case soil.SoilType
                    Case 0 ' Sand
                        Return GetSandBaseColor(soil, descLower)
                    Case 1 ' Clay
                        Return GetClayBaseColor(soil, descLower)
                    Case 2 ' Silt
                        Return GetSiltBaseColor(soil, descLower)
                    Case 3 ' Gravel
                        Return GetGravelBaseColor(soil, descLower)
                    Case 5 ' Rock
                        Return GetRockBaseColor(soil, descLower)
                    Case 4 ' Intermediate
                        Return COLOR_INTERMEDIATE
                    Case Else
                        Return COLOR_INTERMEDIATE
                End Select
            End If
        End Function

        ''' <summary>
        ''' Determines the base color for sand soils based on characteristics.
        ''' </summary>
        Private Shared Function GetSandBaseColor(soil As MODsoils.Soil, descLower As String) As Color
            ' Use sand character if available
            If descLower.Contains("fine") Then
                ' "fine" is tested before "coarse" and "medium". A description that names several
                ' sizes takes the first one matched, and "medium" also matches consistency wording
                ' such as "medium dense".
                Return COLOR_SAND_FINE
            ElseIf descLower.Contains("coarse") Then
                Return COLOR_SAND_COARSE
            ElseIf descLower.Contains("medium") Then
                Return COLOR_SAND_MEDIUM
            Else
                Select Case soil.SandCharacter
                    Case 0 : Return COLOR_SAND_FINE
                    Case 1 : Return COLOR_SAND_MEDIUM
                    Case 2 : Return COLOR_SAND_COARSE
                    Case Else : Return COLOR_SAND_MEDIUM
                End Select
            End If
        End Function

        ''' <summary>
        ''' Determines the base color for clay soils based on characteristics.
        ''' </summary>
        Private Shared Function GetClayBaseColor(soil As MODsoils.Soil, descLower As String) As Color
            Return COLOR_CLAY_FIRM ' Default
        End Function

        ''' <summary>
        ''' Determines the base color for silt soils based on characteristics.
        ''' </summary>
        Private Shared Function GetSiltBaseColor(soil As MODsoils.Soil, descLower As String) As Color
            Return COLOR_SILT_FIRM ' Default
        End Function

        ''' <summary>
        ''' Determines the base color for gravel soils based on characteristics.
        ''' </summary>
        Private Shared Function GetGravelBaseColor(soil As MODsoils.Soil, descLower As String) As Color
            ' Check for special gravel types
            If descLower.Contains("boulder") OrElse descLower.Contains("cobble") Then
                Return COLOR_BOULDER
            ElseIf descLower.Contains("sandy") OrElse descLower.Contains("sand") Then
                Return COLOR_GRAVEL_SANDY
            Else
                Return COLOR_GRAVEL_CLEAN
            End If
        End Function

        ''' <summary>
        ''' Determines the base color for rock soils based on characteristics.
        ''' </summary>
        Private Shared Function GetRockBaseColor(soil As MODsoils.Soil, descLower As String) As Color
            ' Check for specific rock types from description
            If descLower.Contains("limestone") OrElse descLower.Contains("dolomite") Then
                ' Description keywords are checked before RockExactType, and "weather" is checked
                ' after the named rock types. So "weathered limestone" still gets the limestone
                ' color.
                Return COLOR_ROCK_LIMESTONE
            ElseIf descLower.Contains("sandstone") Then
                Return COLOR_ROCK_SANDSTONE
            ElseIf descLower.Contains("shale") Then
                Return COLOR_ROCK_SHALE
            ElseIf descLower.Contains("granite") Then
                Return COLOR_ROCK_GRANITE
            ElseIf descLower.Contains("basalt") Then
                Return COLOR_ROCK_BASALT
            ElseIf descLower.Contains("weather") OrElse descLower.Contains("broken") Then
                Return COLOR_ROCK_WEATHERED
            Else
                ' Use exact rock type if available
                Select Case soil.RockExactType
                    Case 1, 2, 22, 23 ' Limestone types
                        Return COLOR_ROCK_LIMESTONE
                    Case 7, 8 ' Sandstone types
                        Return COLOR_ROCK_SANDSTONE
                    Case 3, 4, 5, 6 ' Shale types
                        Return COLOR_ROCK_SHALE
                    Case 15, 16, 33 ' Granite types
                        Return COLOR_ROCK_GRANITE
                    Case 10, 11, 27 ' Basalt types
                        Return COLOR_ROCK_BASALT
                    Case Else
                        ' A RockExactType of 0, the value EstimateRockProperties sets when no rock
                        ' name matches, lands here and gets the granite color.
                        Return COLOR_ROCK_GRANITE ' Default rock color
                End Select
            End If
        End Function

        ''' <summary>
        ''' Refines the base color based on more detailed description analysis.
        ''' </summary>
        Private Shared Function RefineColorFromDescription(baseColor As Color, soil As MODsoils.Soil, descLower As String) As Color
            ' Adjust color based on mineralogical indicators in the description
            Dim _refinedColor = baseColor

            ' Check for color indicators in description - lower priority than type-based colors
            If descLower.Contains("gray") OrElse descLower.Contains("grey") Then
                ' Only the first matching color word is applied, with gray taking priority over
                ' brown, red, yellow and light.
                _refinedColor = BlendWithGray(_refinedColor, 0.3)
            ElseIf descLower.Contains("brown") Then
                _refinedColor = BlendWithBrown(_refinedColor, 0.3)
            ElseIf descLower.Contains("red") OrElse descLower.Contains("reddish") Then
                _refinedColor = BlendWithRed(_refinedColor, 0.2)
            ElseIf descLower.Contains("yellow") OrElse descLower.Contains("tan") Then
                _refinedColor = BlendWithYellow(_refinedColor, 0.2)
            ElseIf descLower.Contains("white") OrElse descLower.Contains("light") Then
                _refinedColor = LightenColor(_refinedColor, 0.2)
            End If

            ' Check for mixed materials and adjust color accordingly
            If soil.SoilType = 0 Then ' Sand
                If descLower.Contains("clay") OrElse descLower.Contains("clayey") Then
                    _refinedColor = BlendColors(_refinedColor, COLOR_CLAY_FIRM, 0.3)
                ElseIf descLower.Contains("silt") OrElse descLower.Contains("silty") Then
                    _refinedColor = BlendColors(_refinedColor, COLOR_SILT_FIRM, 0.25)
                End If
            ElseIf soil.SoilType = 1 Then ' Clay
                If descLower.Contains("sand") OrElse descLower.Contains("sandy") Then
                    _refinedColor = BlendColors(_refinedColor, COLOR_SAND_MEDIUM, 0.3)
                ElseIf descLower.Contains("silt") OrElse descLower.Contains("silty") Then
                    _refinedColor = BlendColors(_refinedColor, COLOR_SILT_FIRM, 0.25)
                End If
            ElseIf soil.SoilType = 2 Then ' Silt
                If descLower.Contains("sand") OrElse descLower.Contains("sandy") Then
                    _refinedColor = BlendColors(_refinedColor, COLOR_SAND_MEDIUM, 0.3)
                ElseIf descLower.Contains("clay") OrElse descLower.Contains("clayey") Then
                    _refinedColor = BlendColors(_refinedColor, COLOR_CLAY_FIRM, 0.3)
                End If
            End If

            Return _refinedColor
        End Function

        ''' <summary>
        ''' Applies consistency/stiffness variation to soil color.
        ''' </summary>
        Private Shared Function ApplyConsistencyVariation(baseColor As Color, soil As MODsoils.Soil, descLower As String) As Color
            Dim _variedColor = baseColor

            ' Apply consistency-based color variations
            If soil.SoilType = 1 Then ' Clay
                ' The soft test comes first, so a range such as "soft to stiff" is colored soft.
                ' For clay and silt, a matched consistency replaces the color entirely, which
                ' discards any tint or mix blend applied in the refinement step.
                If descLower.Contains("soft") OrElse descLower.Contains("very soft") Then
                    _variedColor = COLOR_CLAY_SOFT
                ElseIf descLower.Contains("very stiff") OrElse descLower.Contains("hard") OrElse descLower.Contains("very firm") Then
                    _variedColor = COLOR_CLAY_STIFF
                ElseIf descLower.Contains("stiff") OrElse descLower.Contains("firm") Then
                    _variedColor = COLOR_CLAY_FIRM
                End If
            ElseIf soil.SoilType = 2 Then ' Silt
                If descLower.Contains("soft") OrElse descLower.Contains("very soft") OrElse descLower.Contains("loose") Then
                    _variedColor = COLOR_SILT_SOFT
                ElseIf descLower.Contains("stiff") OrElse descLower.Contains("dense") OrElse descLower.Contains("firm") Then
                    _variedColor = COLOR_SILT_STIFF
                Else
                    ' Silt with no consistency word still falls back to the firm color. Because of
                    ' that, silt never keeps the color built by the refinement step.
                    _variedColor = COLOR_SILT_FIRM
                End If
            End If

            ' For sands and gravels, adjust brightness based on density
            If soil.SoilType = 0 Then ' Sand
                If descLower.Contains("loose") OrElse descLower.Contains("very loose") Then
                    _variedColor = LightenColor(_variedColor, 0.15)
                ElseIf descLower.Contains("dense") OrElse descLower.Contains("very dense") Then
                    _variedColor = DarkenColor(_variedColor, 0.15)
                End If
            End If

            Return _variedColor
        End Function

        ''' <summary>
        ''' Applies special conditions like water content, organic content to soil color.
        ''' </summary>
        Private Shared Function ApplySpecialConditions(baseColor As Color, descLower As String) As Color
            Dim _modifiedColor = baseColor

            ' Water effect - blend with blue tint
            If descLower.Contains("saturated") OrElse descLower.Contains("wet") Then
                ' These tints are independent and stack in this order. A description matching
                ' several of them gets each blend applied in turn.
                _modifiedColor = BlendColors(_modifiedColor, COLOR_WET_TINT, 0.15)
            End If

            ' Organic effect - blend with green tint
            If descLower.Contains("organic") OrElse descLower.Contains("peat") Then
                ' Organic descriptions already start from the organic base color, so this green
                ' tint is applied on top of it.
                _modifiedColor = BlendColors(_modifiedColor, COLOR_ORGANIC_TINT, 0.2)
            End If

            ' Glacial deposits often have distinctive appearance
            If descLower.Contains("glacial") Then
                _modifiedColor = BlendWithGray(_modifiedColor, 0.2)
            End If

            ' Weathering effects
            If descLower.Contains("weather") Then
                _modifiedColor = BlendWithBrown(_modifiedColor, 0.2)
            End If

            Return _modifiedColor
        End Function

        ''' <summary>
        ''' Ensures soil colors have sufficient brightness for visibility.
        ''' </summary>
        Private Shared Function EnsureBrightness(inputColor As Color) As Color
            ' Check if color is too dark - adjust brightness while preserving hue
            Dim _brightness = inputColor.GetBrightness()

            ' If the color is too dark, brighten it
            If _brightness < 0.35F Then
                ' Calculate adjustment factor
                Dim _adjustmentFactor = 0.35F / Math.Max(_brightness, 0.01F)

                ' Apply adjustment to each component while maintaining hue
                Dim _r As Integer = Math.Min(255, CInt(inputColor.R * _adjustmentFactor))
                ' The factor scales each channel so the color's lightness moves toward 0.35. For
                ' example, lightness 0.2 gives a factor of 1.75, so a channel of 60 becomes 105.
                ' Channels are capped at 255, so the hue can drift when one channel saturates.
                Dim _g As Integer = Math.Min(255, CInt(inputColor.G * _adjustmentFactor))
                Dim _b As Integer = Math.Min(255, CInt(inputColor.B * _adjustmentFactor))

                ' Ensure the color isn't too dark
                _r = Math.Max(60, _r)
                ' Pure black has lightness 0. The Max(…, 0.01) guard avoids dividing by zero, but
                ' scaling 0 still gives 0, so only this floor of 60 lifts black to (60,60,60).
                _g = Math.Max(60, _g)
                _b = Math.Max(60, _b)

                ' Return the brightened color with appropriate transparency
                Return Color.FromArgb(255, _r, _g, _b)
            End If

            ' Ensure minimum brightness even for light colors
            Const minComponentValue As Integer = 60 ' Minimum value of each component

            ' Colors at or above 0.35 lightness can still have a single dark channel, for example
            ' (240,200,20). Each channel is raised to at least 60 so that no channel stays near
            ' zero.
            Dim _finalR As Integer = Math.Max(minComponentValue, CInt(inputColor.R))
            Dim _finalG As Integer = Math.Max(minComponentValue, CInt(inputColor.G))
            Dim _finalB As Integer = Math.Max(minComponentValue, CInt(inputColor.B))

            ' If any component was adjusted, create a new color
            If _finalR <> inputColor.R OrElse _finalG <> inputColor.G OrElse _finalB <> inputColor.B Then
                Return Color.FromArgb(255, _finalR, _finalG, _finalB)
            End If

            ' Only this path keeps the input alpha. Every other path returns a fully opaque color.
            Return inputColor
        End Function

#Region "Color Blending and Adjustment Functions"
        ''' <summary>
        ''' Blends two colors with the specified weight.
        ''' </summary>
        ''' <param name="color1">First color.</param>
        ''' <param name="color2">Second color.</param>
        ''' <param name="weight">Weight of second color (0.0 to 1.0).</param>
        ''' <returns>Blended color.</returns>
        Private Shared Function BlendColors(color1 As Color, color2 As Color, weight As Double) As Color
            ' Ensure weight is between 0 and 1
            Dim _w As Double = Math.Max(0.0, Math.Min(1.0, weight))

            ' Blend the colors with the given weight
            Dim _r As Integer = CInt(color1.R * (1 - _w) + color2.R * _w)
            ' Weight 0 returns color1 and weight 1 returns color2. For example, R 200 blended
            ' toward 100 at 0.3 gives 170. Results stay within 0–255 because each channel is a
            ' weighted average.
            Dim _g As Integer = CInt(color1.G * (1 - _w) + color2.G * _w)
            Dim _b As Integer = CInt(color1.B * (1 - _w) + color2.B * _w)

            Return Color.FromArgb(DEFAULT_SOIL_ALPHA, _r, _g, _b)
        End Function

        ''' <summary>
        ''' Lightens a color by the specified factor.
        ''' </summary>
        ''' <param name="inputColor">Color to lighten.</param>
        ''' <param name="factor">Lightening factor (0.0 to 1.0).</param>
        ''' <returns>Lightened color.</returns>
        Private Shared Function LightenColor(inputColor As Color, factor As Double) As Color
            ' Lightening is a blend toward white, so the factor is the share of white. For
            ' example, 0.2 moves a channel of 200 to 211.
            Dim _lighterColor As Color = Color.White

            ' Lighten the color by blending toward white
            Return BlendColors(inputColor, _lighterColor, factor)
        End Function

        ''' <summary>
        ''' Darkens a color by the specified factor.
        ''' </summary>
        ''' <param name="inputColor">Color to darken.</param>
        ''' <param name="factor">Darkening factor (0.0 to 1.0).</param>
        ''' <returns>Darkened color.</returns>
        Private Shared Function DarkenColor(inputColor As Color, factor As Double) As Color
            ' Darken the color by reducing RGB values
            Dim _r = Math.Max(60, CInt(inputColor.R * (1 - factor)))
            ' The factor is not clamped. Each channel is floored at 60, so dark inputs cannot
            ' reach black. For example, 200 at factor 0.15 gives 170, and 65 gives 60.
            Dim _g = Math.Max(60, CInt(inputColor.G * (1 - factor)))
            Dim _b = Math.Max(60, CInt(inputColor.B * (1 - factor)))

            Return Color.FromArgb(DEFAULT_SOIL_ALPHA, _r, _g, _b)
        End Function

        ''' <summary>
        ''' Blends with gray.
        ''' </summary>
        Private Shared Function BlendWithGray(inputColor As Color, weight As Double) As Color
            Return BlendColors(inputColor, Color.FromArgb(180, 180, 180), weight)
        End Function

        ''' <summary>
        ''' Blends with brown.
        ''' </summary>
        Private Shared Function BlendWithBrown(inputColor As Color, weight As Double) As Color
            Return BlendColors(inputColor, Color.FromArgb(165, 103, 63), weight)
        End Function

        ''' <summary>
        ''' Blends with red.
        ''' </summary>
        Private Shared Function BlendWithRed(inputColor As Color, weight As Double) As Color
            Return BlendColors(inputColor, Color.FromArgb(205, 92, 92), weight)
        End Function

        ''' <summary>
        ''' Blends with yellow.
        ''' </summary>
        Private Shared Function BlendWithYellow(inputColor As Color, weight As Double) As Color
            Return BlendColors(inputColor, Color.FromArgb(238, 232, 170), weight)
        End Function
#End Region

        ''' <summary>
        ''' Batch process: Assigns appropriate colors to a collection of soils.
        ''' </summary>
        ''' <param name="soils">The soils to assign colors to.</param>
        Public Shared Sub AssignColorsToProject(ByVal soils As List(Of MODsoils.Soil))
            ' First pass: Assign colors based on soil type
            Dim _colorMap As New Dictionary(Of Color, Integer)
            ' Order matters. The first soil always keeps its assigned color, and each later soil
            ' is only compared with the colors already placed before it.
            For Each _soil In soils
                ' Assign the color
                Dim _soilColor = SoilColorAssignment.AssignSoilColor(_soil)

                ' Each soil gets a unique color to avoid confusion
                ' Check if the color is too similar to existing colors
                If _colorMap.Count > 0 Then
                    Dim _tooSimilar As Boolean = False
                    For Each _existingColor As Color In _colorMap.Keys
                        If AreColorsSimilar(_soilColor, _existingColor) Then
                            _tooSimilar = True
                            Exit For
                        End If
                    Next

                    ' If too similar, adjust the hue slightly
                    If _tooSimilar Then
                        ' The existing keys are copied to a list here, so the dictionary can be
                        ' updated later in the loop without changing the candidates compared in
                        ' this call.
                        _soilColor = AdjustColorForDistinction(_soilColor, _colorMap.Keys.ToList())
                    End If
                End If

                ' Assign the color to the soil
                _soil.Color = _soilColor

                ' Track this color to avoid similar colors
                If _colorMap.ContainsKey(_soilColor) Then
                    ' A color can arrive here more than once, because the lightened fallback or an
                    ' unadjusted color can repeat an existing key. This check keeps Dictionary.Add
                    ' from throwing on a duplicate key. Only the keys are ever read, so the count
                    ' does not affect color choice.
                    _colorMap(_soilColor) += 1
                Else
                    _colorMap.Add(_soilColor, 1)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks if two colors are too similar.
        ''' </summary>
        Private Shared Function AreColorsSimilar(color1 As Color, color2 As Color) As Boolean
            ' Calculate difference between colors
            Dim _rDiff As Short = Math.Abs(CType(color1.R, Short) - color2.R)
            ' The distance is the sum of the absolute R, G and B differences, from 0 to 765, and
            ' anything under 30 counts as too close. For example (200,150,100) against
            ' (210,160,105) gives 10 + 10 + 5 = 25, so the two are similar.
            Dim _gDiff As Integer = Math.Abs(CInt(color1.G) - color2.G)
            Dim _bDiff As Integer = Math.Abs(CInt(color1.B) - color2.B)

            ' If the colors are within 30 units, consider them similar
            Return (_rDiff + _gDiff + _bDiff) < 30
        End Function

        ''' <summary>
        ''' Adjusts a color to make it more distinct from existing colors.
        ''' </summary>
        Private Shared Function AdjustColorForDistinction(baseColor As Color, existingColors As List(Of Color)) As Color
            ' Try shifting hue slightly to get a more distinct color
            Dim _shiftAmount As Double = 0.05 ' 5% hue shift
            Const _maxAttempts As Integer = 10

            ' The loop runs 11 times, from 0 to 10. Attempt 0 applies no hue shift, so the first
            ' candidate is the input color after only the brightness pass. The last attempt shifts
            ' the hue by 0.5 × 360 = 180 degrees.
            For attempt As Integer = 0 To _maxAttempts
                Dim _adjustedColor = ShiftHue(baseColor, _shiftAmount * attempt)

                ' Ensure it meets minimum brightness requirements
                _adjustedColor = EnsureBrightness(_adjustedColor)

                ' Check if the adjusted color is now sufficiently distinct
                Dim _isDistinct As Boolean = True
                For Each existingColor In existingColors
                    If AreColorsSimilar(_adjustedColor, existingColor) Then
                        _isDistinct = False
                        Exit For
                    End If
                Next

                ' If we found a distinct color, return it
                If _isDistinct Then
                    Return _adjustedColor
                End If
            Next

            ' If all else fails, lighten the original color
            Return LightenColor(baseColor, 0.2)
        End Function

        ''' <summary>
        ''' Shifts the hue of a color by the specified amount.
        ''' </summary>
        Private Shared Function ShiftHue(inputColor As Color, shift As Double) As Color
            ' Extract HSB components
            Dim _hue As Single = inputColor.GetHue()         ' 0-360 degrees
            ' The hue comes from Color.GetHue in degrees. The shift below wraps past 360, so 340
            ' plus a 0.1 shift (36 degrees) becomes 16.
            Dim _max As Integer = Math.Max(inputColor.R, Math.Max(inputColor.G, inputColor.B))
            Dim _min As Integer = Math.Min(inputColor.R, Math.Min(inputColor.G, inputColor.B))
            Dim _saturation As Single = If(_max = 0, 0.0F, CSng((_max - _min) / _max)) ' 0-1
            Dim _brightness As Single = CSng(_max / 255) ' 0-1

            ' Shift hue by the specified amount
            _hue = CSng(((_hue + (shift * 360)) Mod 360))

            ' Convert back to RGB
            Return ColorFromHSB(_hue, _saturation, _brightness)
        End Function

        ''' <summary>
        ''' Creates a color from HSB values.
        ''' </summary>
        Private Shared Function ColorFromHSB(hue As Single, saturation As Single, brightness As Single) As Color
            ' Implementation of HSB to RGB conversion
            Dim _r, _g, _b As Integer

            If saturation = 0 Then
                ' No saturation - shade of gray
                _r = CInt(brightness * 255)
                _g = CInt(brightness * 255)
                _b = CInt(brightness * 255)
            Else
                ' The hue is split into six 60-degree sectors. For example, hue 200 gives 3.33,
                ' which is sector 3 with fraction 0.33. ShiftHue keeps the hue below 360, so
                ' sector 5 lands in Case Else.
                Dim _huesection As Single = hue / 60
                Dim _sector As Integer = CInt(Math.Floor(_huesection))
                Dim _fraction As Single = _huesection - _sector
                Dim _p As Single = brightness * (1 - saturation)
                Dim _q As Single = brightness * (1 - saturation * _fraction)
                Dim _t As Single = brightness * (1 - saturation * (1 - _fraction))

                Select Case _sector
                    Case 0
                        _r = CInt(brightness * 255)
                        _g = CInt(_t * 255)
                        _b = CInt(_p * 255)
                    Case 1
                        _r = CInt(_q * 255)
                        _g = CInt(brightness * 255)
                        _b = CInt(_p * 255)
                    Case 2
                        _r = CInt(_p * 255)
                        _g = CInt(brightness * 255)
                        _b = CInt(_t * 255)
                    Case 3
                        _r = CInt(_p * 255)
                        _g = CInt(_q * 255)
                        _b = CInt(brightness * 255)
                    Case 4
                        _r = CInt(_t * 255)
                        _g = CInt(_p * 255)
                        _b = CInt(brightness * 255)
                    Case Else
                        _r = CInt(brightness * 255)
                        _g = CInt(_p * 255)
                        _b = CInt(_q * 255)
                End Select
            End If

            Return Color.FromArgb(DEFAULT_SOIL_ALPHA, _r, _g, _b)
        End Function

        ''' <summary>
        ''' Gets a suitable color for plotting a soil in 3D visualization.
        ''' </summary>
        Public Shared Function GetSoilColor(soil As MODsoils.Soil) As Color
            Return AssignSoilColor(soil)
        End Function

        ''' <summary>
        ''' Gets a suitable color for plotting a soil in 3D visualization based on its description.
        ''' </summary>
        Public Shared Function GetColorFromDescription(description As String, soilType As Integer) As Color
            ' Create a temporary soil to leverage the AssignSoilColor method
            Dim _tempSoil = New MODsoils.Soil(False) With {.SoilType = soilType, .Description = description}
            ' Only SoilType and Description are set on the temporary soil. Other fields that the
            ' color rules read, such as SandCharacter or RockExactType, keep whatever the
            ' constructor gives them.
            Return AssignSoilColor(_tempSoil, description)
        End Function

        ''' <summary>
        ''' Additional helper class for handling region-specific color variations
        ''' </summary>
        Partial Public Class RegionalSoilAdjustment
            ''' <summary>
            ''' Gets the SPT N ranges for a specific soil type according to the selected region
            ''' </summary>
            Public Shared Function GetAdjustedSPTRange(soilDescription As String, region As Region) As SPTRange
                ' Iowa gets its own SPT ranges, and every other region uses the standard ranges.
                Select Case region
                    Case Region.Iowa
                        ' Use Iowa type SPT N ranges
                        Return GetIowaSPTRange(soilDescription)
                    Case Else ' Default to FDOT standard
                        ' Use the standard SPT ranges
                        Return GetStandardSPTRange(soilDescription)
                End Select
            End Function
        End Class
    End Class

End Module
