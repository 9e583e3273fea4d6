Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DeepEx
Imports HelixPile.MOD_Geotech.GeotechChart
Imports Newtonsoft.Json
Partial Module MOD_ImportPILOTdatabase
    ''' <summary>
    ''' Sets user-defined soil colors for Information Database spreadsheets 
    ''' </summary>
    Partial Public Class SoilColorAssignment

        '''''' <summary>
        '''''' Provides regional adjustments based on established geotechnical practice
        '''''' </summary>
        Partial Public Class RegionalSoilAdjustment

            ''' <summary>
            ''' Get Undrained Shear Strength Adjusted estimate based on regional practices
            ''' </summary>
            ''' <param name="soilDescription">Soil description from Information Database</param>
            ''' <param name="sptN">Soil SPT N value</param>
            ''' <param name="region">Regional identifier</param>
            ''' <returns>Adjusted undrained shear strength in kPa</returns>
            Public Shared Function GetAdjustedUndrainedShearStrength(soilDescription As String,
                                                                     sptN As Double, region As Region) As Double

                ' Only Iowa has its own branch. Standard, California, Texas, Custom and any
                ' undefined integer cast to Region all take the standard correlation.
                Select Case region
                    Case Region.Iowa
                        Return GetIowaSuFromSPT(soilDescription, sptN)
                    Case Else
                        Return GetStandardSuFromSPT(soilDescription, sptN)
                End Select

            End Function

            ''' <summary>
            ''' Iowa-specific soil classification criteria
            ''' </summary>
            Public Shared Function GetAdjustedSoilClassification(sptN As Double,
                                                     soilType As String,
                                                     region As Region) As String

                Select Case region
                    Case Region.Iowa
                        Return GetIowaSoilClassification(sptN, soilType)
                    Case Else
                        Return GetStandardSoilClassification(sptN, soilType)
                End Select

            End Function

            ''' <summary>
            ''' Iowa-specific SPT N ranges based on lithological descriptions
            ''' </summary>
            ''' <param name="soilDescription">Soil description from Information Database (column E)</param>
            ''' <returns>SPT N range for this soil type</returns>
            Private Shared Function GetIowaSPTRange(soilDescription As String) As SPTRange

                ' A null description throws here. An empty one matches nothing and ends with the
                ' standard default range. Branch order matters because Contains matches
                ' substrings: "soft" is inside "very soft", "firm" is inside "very firm", "silt"
                ' is inside "silty", and "glacial clay" is inside "sandy glacial clay". A narrower
                ' test must come before any broader test that also matches it.
                Dim desc As String = soilDescription.ToLower()

                ' Iowa-specific silty clay criteria (from grstats)
                If desc.Contains("very soft") And desc.Contains("silty clay") Then
                    Return New SPTRange(mean:=1, min:=0, max:=1)
                ElseIf desc.Contains("soft") And desc.Contains("silty clay") Then
                    Return New SPTRange(mean:=3, min:=2, max:=4)
                ElseIf desc.Contains("stiff") And desc.Contains("silty clay") Then
                    Return New SPTRange(mean:=6, min:=4, max:=8)  ' Overlaps with native sand/gravel
                ElseIf desc.Contains("firm") And desc.Contains("silty clay") Then
                    Return New SPTRange(mean:=11, min:=7, max:=15)

                    ' Other Iowa-specific lithologies
                ElseIf desc.Contains("stiff") And desc.Contains("sandy silt") Then
                    Return New SPTRange(mean:=6, min:=4, max:=8)  ' Overlaps with native sand/gravel
                ElseIf desc.Contains("stiff") And desc.Contains("silt") And Not desc.Contains("clay") Then
                    Return New SPTRange(mean:=6, min:=3, max:=7)
                ElseIf desc.Contains("stiff") And desc.Contains("sandy clay") Then
                    Return New SPTRange(mean:=6, min:=4, max:=8)  ' Overlaps with native sand/gravel

                    ' Material types
                ElseIf desc.Contains("silty sand") Then
                    Return New SPTRange(mean:=8, min:=3, max:=13)
                ElseIf desc.Contains("clayey sand") Then
                    Return New SPTRange(mean:=13, min:=6, max:=20)
                ElseIf desc.Contains("fine sand") Then
                    Return New SPTRange(mean:=15, min:=8, max:=22)
                ElseIf desc.Contains("coarse sand") Then
                    Return New SPTRange(mean:=20, min:=12, max:=28)
                ElseIf desc.Contains("gravely sand") Or desc.Contains("gravelly sand") Then
                    Return New SPTRange(mean:=21, min:=11, max:=31)
                ElseIf desc.Contains("granular") Then
                    Return New SPTRange(mean:=40, min:=40, max:=999)

                    ' Iowa-specific glacial material
                ElseIf desc.Contains("firm") And desc.Contains("silty glacial clay") Then
                    Return New SPTRange(mean:=11, min:=7, max:=15)
                ElseIf desc.Contains("firm") And desc.Contains("gumbotil") Then
                    Return New SPTRange(mean:=12, min:=9, max:=15)
                ElseIf desc.Contains("firm") And desc.Contains("sandy glacial clay") And Not desc.Contains("very") Then
                    Return New SPTRange(mean:=13, min:=9, max:=15)
                ElseIf desc.Contains("firm") And desc.Contains("glacial clay") And Not desc.Contains("very") Then
                    Return New SPTRange(mean:=11, min:=7, max:=15)
                ElseIf desc.Replace("very firm", "").Contains("firm") And desc.Contains("very firm") And desc.Contains("glacial clay") Then
                    Return New SPTRange(mean:=14, min:=11, max:=17)
                ElseIf desc.Contains("very firm") And desc.Contains("glacial clay") And Not desc.Contains("sandy") Then
                    Return New SPTRange(mean:=24, min:=17, max:=30)
                ElseIf desc.Contains("very firm") And desc.Contains("sandy glacial clay") Then
                    Return New SPTRange(mean:=25, min:=15, max:=30)
                ElseIf desc.Contains("cohesive") Or (desc.Contains("glacial") And desc.Contains("material")) Then
                    Return New SPTRange(mean:=35, min:=35, max:=999)

                Else
                    Return GetStandardSPTRange(soilDescription)
                End If
            End Function
            ''' <summary>
            ''' Provides SPT N ranges based on soil type
            ''' </summary>
            ''' <param name="soilDescription">Soil description from Information Database</param>
            ''' <returns>SPT N range for this lithology</returns>
            Private Shared Function GetStandardSPTRange(soilDescription As String) As SPTRange

                ' The consistency words are tested before "sand". A description with "medium",
                ' "firm", "soft", "stiff" or "hard" gets the clay range even if it names a sand.
                Dim desc As String = soilDescription.ToLower()

                ' Clays (from grclay.xls)
                If desc.Contains("very soft") Then
                    Return New SPTRange(mean:=1, min:=0, max:=2)
                ElseIf desc.Contains("soft") Then
                    Return New SPTRange(mean:=2, min:=2, max:=4)
                ElseIf desc.Contains("medium") Or desc.Contains("firm") Then
                    Return New SPTRange(mean:=5, min:=4, max:=8)
                ElseIf desc.Contains("stiff") And Not desc.Contains("very stiff") Then
                    Return New SPTRange(mean:=12, min:=8, max:=15)
                ElseIf desc.Contains("very stiff") Then
                    Return New SPTRange(mean:=20, min:=15, max:=30)
                ElseIf desc.Contains("hard") Then
                    Return New SPTRange(mean:=35, min:=30, max:=999)

                    ' Sands (from grsand.xls)
                ElseIf desc.Contains("sand") Then
                    ' "medium" is tested before "dense", so "medium dense" lands in the medium
                    ' band. A sand with none of these words falls through to the default below.
                    If desc.Contains("loose") Then
                        Return New SPTRange(mean:=8, min:=4, max:=10)
                    ElseIf desc.Contains("medium") Then
                        Return New SPTRange(mean:=20, min:=10, max:=30)
                    ElseIf desc.Contains("dense") Then
                        Return New SPTRange(mean:=40, min:=30, max:=50)
                    End If
                End If

                ' Default for unknown
                Return New SPTRange(mean:=10, min:=5, max:=15)
            End Function

            ''' <summary>
            ''' Iowa-specific Su-SPT relationships
            ''' </summary>
            ''' <param name="soilDescription">Soil description from Information Database</param>
            ''' <param name="sptN">Average SPT N for this layer</param>
            ''' <returns>Estimated undrained shear strength in kPa</returns>
            Private Shared Function GetIowaSuFromSPT(soilDescription As String, sptN As Double) As Double

                ' These Iowa branches return fixed values whatever sptN is. sptN only matters when
                ' the description falls through to the standard formula.
                Dim desc As String = soilDescription.ToLower()

                ' Iowa-specific cohesive material correlations
                If desc.Contains("very soft") And desc.Contains("silty clay") Then
                    Return 470  ' kPa from grstats
                ElseIf desc.Contains("soft") And desc.Contains("silty clay") Then
                    Return 700  ' kPa from grstats
                ElseIf desc.Contains("stiff") And desc.Contains("silty clay") Then
                    Return 1180  ' kPa from grstats
                ElseIf desc.Contains("firm") And desc.Contains("silty clay") Then
                    Return 1650  ' kPa from grstats
                ElseIf desc.Contains("stiff") And desc.Contains("sandy clay") Then
                    Return 1180  ' kPa - same as silty clay per Iowa practice

                    ' Iowa glacial material correlations (from grclayp.xls)
                ElseIf desc.Contains("firm") And desc.Contains("silty glacial clay") Then
                    Return 1880  ' kPa from grstats
                ElseIf desc.Contains("firm") And desc.Contains("gumbotil") Then
                    Return 1880  ' kPa from grstats
                ElseIf desc.Contains("firm") And desc.Contains("glacial clay") And Not desc.Contains("very") Then
                    Return 1770  ' kPa from grstats
                ElseIf desc.Contains("firm") And desc.Contains("sandy glacial clay") Then
                    Return 1770  ' kPa - same as firm glacial clay per Iowa practice
                ElseIf desc.Contains("firm") And desc.Contains("very firm") And desc.Contains("glacial clay") Then
                    Return 2120  ' kPa from grstats
                ElseIf desc.Contains("very firm") And desc.Contains("glacial clay") Then
                    Return 2120  ' kPa from grstats

                Else
                    ' Use standard correlations for non-Iowa-specific materials
                    Return GetStandardSuFromSPT(soilDescription, sptN)
                End If
            End Function

            ''' <summary>
            ''' Standard Su-SPT relationships
            ''' </summary>
            ''' <param name="soilDescription">Soil description from Information Database</param>
            ''' <returns>Estimated undrained shear strength in kPa</returns>
            Private Shared Function GetStandardSuFromSPT(soilDescription As String, sptN As Double) As Double
                ' Standard correlation: Su ≈ SPT N60 / 8.5, scaled by 1000
                Return (sptN / 8.5) * 1000
            End Function

            ''' <summary>
            ''' Iowa-specific soil classification criteria from grclay.xls and grsand.xls
            ''' Uses SPT N thresholds (average, not range) with Thomson and Palkie 1973 (1-4-8-15-30 kPa)
            ''' </summary>
            Private Shared Function GetIowaSoilClassification(sptN As Double, soilType As String) As String

                ' "clay" is tested before "sand", so a type containing both words, such as "sandy
                ' clay" or "clayey sand", is classed as cohesive.
                Dim lowerSoilType As String = soilType.ToLower()

                ' Cohesive soils - using grclay.xls criteria (Thomson and Palkie 1973)
                If lowerSoilType.Contains("clay") Then
                    ' Each bound is inclusive, and a fractional N moves to the next band. For
                    ' example, 4 is Soft and 4.5 is Stiff. These bounds match the max values of
                    ' the silty clay and glacial clay ranges in GetIowaSPTRange, so the two
                    ' methods must change together. A NaN fails every comparison and ends in the
                    ' last band.
                    If sptN <= 1 Then
                        Return "Very Soft Silty Clay"
                    ElseIf sptN <= 4 Then
                        Return "Soft Silty Clay"
                    ElseIf sptN <= 8 Then
                        Return "Stiff Silty Clay"
                    ElseIf sptN <= 15 Then
                        Return "Firm Silty Clay"
                    ElseIf sptN <= 17 Then
                        Return "Firm-Very Firm Glacial Clay"
                    ElseIf sptN <= 30 Then
                        Return "Very Firm Glacial Clay"
                    Else
                        Return "Cohesive/Glacial Material"
                    End If

                    ' Granular soils - using grsand.xls criteria
                ElseIf lowerSoilType.Contains("sand") Then
                    ' These bounds 13, 20, 22, 28 and 31 match the max values of the sand ranges
                    ' in GetIowaSPTRange.
                    If sptN <= 13 Then
                        Return "Silty Sand"
                    ElseIf sptN <= 20 Then
                        Return "Clayey Sand"
                    ElseIf sptN <= 22 Then
                        Return "Fine Sand"
                    ElseIf sptN <= 28 Then
                        Return "Coarse Sand"
                    ElseIf sptN <= 31 Then
                        Return "Gravelly Sand"
                    Else
                        Return "Granular Material"
                    End If

                Else
                    ' For other soil types, return basic classification
                    Return soilType
                End If

            End Function

            ''' <summary>
            ''' Standard soil classification using Terzaghi & Peck
            ''' </summary>
            Private Shared Function GetStandardSoilClassification(sptN As Double, soilType As String) As String

                ' As in the Iowa version, "clay" wins over "sand" when a type contains both words.
                Dim lowerSoilType As String = soilType.ToLower()

                ' Cohesive soils (Terzaghi & Peck 1974)
                If lowerSoilType.Contains("clay") Then
                    ' Each bound is inclusive: N = 2 is Very Soft and N = 2.5 is Soft. A NaN fails
                    ' every test and returns "Hard Clay".
                    If sptN <= 2 Then
                        Return "Very Soft Clay"
                    ElseIf sptN <= 4 Then
                        Return "Soft Clay"
                    ElseIf sptN <= 8 Then
                        Return "Medium/Firm Clay"
                    ElseIf sptN <= 15 Then
                        Return "Stiff Clay"
                    ElseIf sptN <= 30 Then
                        Return "Very Stiff Clay"
                    Else
                        Return "Hard Clay"
                    End If

                    ' Cohesionless soils (Terzaghi & Peck 1974)
                ElseIf lowerSoilType.Contains("sand") Then
                    ' For example, N = 30 is Medium Dense and N = 31 is Dense. Anything above 50,
                    ' or NaN, is Very Dense.
                    If sptN <= 10 Then
                        Return "Loose Sand"
                    ElseIf sptN <= 30 Then
                        Return "Medium Dense Sand"
                    ElseIf sptN <= 50 Then
                        Return "Dense Sand"
                    Else
                        Return "Very Dense Sand"
                    End If

                Else
                    ' For other soil types, return basic classification
                    Return soilType
                End If

            End Function

            ''' <summary>
            ''' SPT N range for a lithology based on regional practices 
            ''' </summary>
            Partial Public Structure SPTRange
                ''' <summary>
                ''' Dim fields in a Structure are public and writable. SPTRange is a value type, so
                ''' assigning it copies all three fields.
                ''' </summary>
                Dim Mean As Double
                Dim Min As Double
                Dim Max As Double

                ''' <summary>
                ''' The constructor does not check that min &lt;= mean &lt;= max. Callers supply
                ''' consistent values.
                ''' </summary>
                Public Sub New(mean As Double, min As Double, max As Double)
                    Me.Mean = mean
                    Me.Min = min
                    Me.Max = max
                End Sub
            End Structure

            Public Enum Region
                Standard = 0
                Iowa = 1
                California = 2
                Texas = 3
                Custom = 99
            End Enum

        End Class


    End Class


End Module
