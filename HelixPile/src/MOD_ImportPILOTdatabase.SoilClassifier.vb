Partial Module MOD_ImportPILOTdatabase

    Partial Public Class PILOTLoadTestRecord

        ''' <summary>
        ''' The lists start empty, so they are never null after construction.
        ''' </summary>
        Public Sub New()
            Me.StaticLoadTestResults = New List(Of StaticLoadTestResult)
            Me.AverageSoilProfile = New List(Of AverageSoilProfileLayer)
            Me.BoreholeSPTInformation = New List(Of BoreholeSPTInfo)

        End Sub

    End Class

    Public Class StaticLoadTestResult

        Public Property ID As Integer
        Public Property RecordID As Integer
        Public Property LoadTons As Double
        Public Property GaugeReadingInches As Double
    End Class

    Public Class AverageSoilProfileLayer
        Public Property ID As Integer
        Public Property RecordID As Integer
        Public Property SoilLayer As Integer
        Public Property MaterialDescription As String
        Public Property Thickness As Double
        Public Property NAVG As String
        Public Property UnitFriction As String
        Public Property TotalFriction As String

    End Class

    Public Class BoreholeSPTInfo

        Public Property ID As Integer
        Public Property RecordID As Integer
        Public Property BoreholeNumber As String
        Public Property SoilLayer As Integer
        Public Property Description As String
        Public Property Depth As Double
        Public Property AverageSPTValue As Double


    End Class

    Partial Public Class SoilClassifier

        ' Consistency constants
        Public Const CONSISTENCY_VERY_LOOSE As Integer = 0
        ''' <summary>
        ''' The scale is ordered so that range tests with &gt;= and &lt;= work. -1 lies below every
        ''' defined level.
        ''' </summary>
        Public Const CONSISTENCY_LOOSE As Integer = 1
        Public Const CONSISTENCY_MEDIUM_LOOSE As Integer = 2
        Public Const CONSISTENCY_MEDIUM As Integer = 3
        Public Const CONSISTENCY_MEDIUM_DENSE As Integer = 4
        Public Const CONSISTENCY_DENSE As Integer = 5
        Public Const CONSISTENCY_VERY_DENSE As Integer = 6
        Public Const CONSISTENCY_UNDEFINED As Integer = -1

        Private Shared ReadOnly RockKeywords As String() = {
        "limestone", "bedrock", "rock", "shale", "sandstone",
        "dolomite", "granite", "basalt", "slate", "schist",
        "gneiss", "quartzite"
        }

        ' Primary soil type keywords (nouns)
        Private Shared ReadOnly ClayNoun As String = "clay"
        Private Shared ReadOnly SiltNoun As String = "silt"
        Private Shared ReadOnly SandNoun As String = "sand"
        Private Shared ReadOnly GravelNoun As String = "gravel"

        ' Adjective forms used for multi-component classification
        Private Shared ReadOnly ClayAdjective As String = "clayey"
        Private Shared ReadOnly SiltAdjective As String = "silty"
        Private Shared ReadOnly SandAdjective As String = "sandy"
        Private Shared ReadOnly GravelAdjectives As String() = {"gravelly", "gravely"}

        ' Consistency keywords - ordered from softest to hardest
        Private Shared ReadOnly VeryLooseKeywords As String() = {"very soft", "very loose"}
        Private Shared ReadOnly LooseKeywords As String() = {"soft", "loose"}
        Private Shared ReadOnly MediumLooseKeywords As String() = {"medium soft", "medium loose"}
        Private Shared ReadOnly MediumKeywords As String() = {"medium", "firm"}
        Private Shared ReadOnly MediumDenseKeywords As String() = {"medium stiff", "medium dense", "medium firm", "very firm"}
        Private Shared ReadOnly DenseKeywords As String() = {"stiff", "dense", "hard"}
        Private Shared ReadOnly VeryDenseKeywords As String() = {"very stiff", "very dense", "very hard"}

        ' Keywords for special materials
        Private Shared ReadOnly FillKeywords As String() = {"fill", "backfill"}
        Private Shared ReadOnly OrganicKeywords As String() = {"organic", "peat", "topsoil", "humus"}

        ' Keywords for minor components - these indicate the material is NOT multi-component
        Private Shared ReadOnly MinorComponentKeywords As String() = {
        "trace", "traces", "little", "some", "occasional", "few", "minor"
        }

        ''' <summary>
        ''' Whole-word, case-insensitive match, so "sand" does not match "sandy". The keyword is
        ''' escaped, so "w/" and "." match literally.
        ''' </summary>
        Private Shared Function ContainsKeyword(text As String, keyword As String) As Boolean
            Dim pattern As String = "\b" & System.Text.RegularExpressions.Regex.Escape(keyword) & "\b"
            Return System.Text.RegularExpressions.Regex.IsMatch(text, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End Function


        Private Shared Function ContainsAnyKeyword(text As String, keywords As String()) As Boolean
            For Each keyword In keywords
                If ContainsKeyword(text, keyword) Then
                    Return True
                End If
            Next
            Return False
        End Function


        ''' <summary>
        ''' Returns the start index of the last whole-word match, or -1 when there is none.
        ''' </summary>
        Private Shared Function GetLastKeywordPosition(text As String, keyword As String) As Integer
            Dim pattern As String = "\b" & System.Text.RegularExpressions.Regex.Escape(keyword) & "\b"
            Dim matches As System.Text.RegularExpressions.MatchCollection =
            System.Text.RegularExpressions.Regex.Matches(text, pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            If matches.Count > 0 Then
                Return matches(matches.Count - 1).Index
            End If

            Return -1
        End Function

        ''' <summary>
        ''' Returns true when a minor word lies in the 40 characters before the position and only
        ''' connector words follow it.
        ''' </summary>
        Private Shared Function IsMinorComponent(text As String, keywordPosition As Integer) As Boolean
            ' Check for minor component keywords before the found position
            If keywordPosition <= 0 Then Return False

            ' Check the text before this component
            Dim textBefore As String
            ' For example, a position of 10 gives a window from index 0 to 9, and a position of
            ' 100 gives index 60 to 99.
            Dim contextStart As Integer = Math.Max(0, keywordPosition - 40)
            textBefore = text.Substring(contextStart, keywordPosition - contextStart).Trim()

            For Each keyword In MinorComponentKeywords
                If textBefore.Contains(keyword) Then
                    ' Check it's not followed by another soil type (like "trace clay" vs "trace of clay to silt")
                    Dim keywordIndex As Integer = textBefore.LastIndexOf(keyword)
                    Dim afterKeyword As String = textBefore.Substring(keywordIndex + keyword.Length).Trim()

                    ' If after the minor keyword there are no other significant soil types or grainsize descriptors, it's a minor component
                    Dim pattern As String = "^[\s,;:\-/]*(w/|with|occ|occasionally|of|to|amounts?|and)?[\s,;:\-/]*$"
                    If System.Text.RegularExpressions.Regex.IsMatch(afterKeyword, pattern,
                                   System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                        ' Check if there's a legitimate multi-component structure like "trace to little clay"
                        Dim isMultiComponent As Boolean = False
                        If afterKeyword.Contains("clay") OrElse
                       afterKeyword.Contains("silt") OrElse
                       afterKeyword.Contains("sand") OrElse
                       afterKeyword.Contains("gravel") Then
                            isMultiComponent = True
                        End If

                        If Not isMultiComponent Then
                            Return True
                        End If
                    End If
                End If
            Next

            Return False
        End Function


        ''' <summary>
        ''' Empty or null input returns types and consistency of -1, all flags false and no N60
        ''' estimate.
        ''' </summary>
        Public Shared Function ClassifySoil(description As String) As SoilClassification
            Dim result As New SoilClassification With {
            .OriginalDescription = description,
            .Consistency = CONSISTENCY_UNDEFINED,
            .PrimarySoilType = -1,
            .SecondaryComponent = -1,
            .TertiaryComponent = -1
        }

            ' Handle empty or null descriptions
            If String.IsNullOrEmpty(description) Then
                Return result
            End If

            ' Convert to lowercase for easier matching
            Dim descLower As String = description.ToLower()

            ' Check for special materials
            result.IsFill = ContainsAnyKeyword(descLower, FillKeywords)
            result.IsOrganic = ContainsAnyKeyword(descLower, OrganicKeywords)
            result.IsWeathered = ContainsKeyword(descLower, "weather") OrElse
                            ContainsKeyword(descLower, "weathered") OrElse
                            ContainsKeyword(descLower, "broken")
            result.HasBoulders = ContainsKeyword(descLower, "boulder") OrElse
                            ContainsKeyword(descLower, "cobble") OrElse
                            ContainsKeyword(descLower, "boulders")

            ' Determine consistency
            result.Consistency = DetermineConsistency(descLower)

            ' Adjust consistency for boulders
            If result.HasBoulders Then
                ' Boulders typically increase resistance significantly
                If result.Consistency >= CONSISTENCY_VERY_LOOSE AndAlso result.Consistency <= CONSISTENCY_MEDIUM Then
                    ' Increase consistency by 2 levels if it's on the soft end of the scale
                    result.Consistency += 2
                    ' But don't exceed very dense
                    result.Consistency = Math.Min(result.Consistency, CONSISTENCY_VERY_DENSE)
                ElseIf result.Consistency = CONSISTENCY_UNDEFINED Then
                    ' If undefined, set to dense
                    result.Consistency = CONSISTENCY_DENSE
                End If
            End If

            ' Determine primary soil type and detect multi-component types
            ClassifySoilTypes(descLower, result)

            ' Estimate properties
            result.EstimatedN60 = EstimateN60FromConsistency(result)

            Return result
        End Function

        ' Classify the soil types and detect multi-component soils
        Private Shared Sub ClassifySoilTypes(descLower As String, ByRef result As SoilClassification)
            ' First, check for rock keywords
            If ContainsAnyKeyword(descLower, RockKeywords) Then
                ' Rock returns before the secondary parsing, so its secondary and tertiary stay -1
                ' and IsMultiComponent stays false.
                result.PrimarySoilType = MODsoils.SOIL_TYPE_ROCK
                Return  ' Rock is a single component type
            End If

            ' Check if this appears to be a multi-component soil
            Dim isMultiComponent As Boolean = False
            Dim splitPosition As Integer = -1
            Dim splitKeyword As String = ""

            ' Check for patterns like "description w/ secondary component"
            If descLower.Contains(" w/ ") Then
                isMultiComponent = True
                splitPosition = descLower.IndexOf(" w/ ")
                splitKeyword = " w/ "
            ElseIf descLower.Contains(" w/occ ") Then
                isMultiComponent = True
                splitPosition = descLower.IndexOf(" w/occ ")
                splitKeyword = " w/occ "
            ElseIf descLower.Contains(" w/occ. ") Then
                isMultiComponent = True
                splitPosition = descLower.IndexOf(" w/occ. ")
                splitKeyword = " w/occ. "
            ElseIf descLower.Contains(" with ") Then
                isMultiComponent = True
                splitPosition = descLower.IndexOf(" with ")
                splitKeyword = " with "
            ElseIf descLower.Contains(",") AndAlso descLower.Contains(" trace ") Then
                isMultiComponent = True
                splitPosition = descLower.IndexOf(",")
                splitKeyword = ","
            End If

            ' Extract primary and secondary components for multi-component soils
            Dim primaryDescription As String = ""
            Dim secondaryDescription As String = ""

            If isMultiComponent AndAlso splitPosition >= 0 Then
                ' The primary part is the text before the separator and the secondary part is the
                ' text after it, both trimmed.
                primaryDescription = descLower.Substring(0, splitPosition).Trim()
                secondaryDescription = descLower.Substring(splitPosition + splitKeyword.Length).Trim()
            Else
                primaryDescription = descLower
            End If

            ' Find all soil type keywords in the primary description
            Dim hasPrimaryClay As Boolean = ContainsKeyword(primaryDescription, ClayNoun)
            Dim hasPrimarySilt As Boolean = ContainsKeyword(primaryDescription, SiltNoun)
            Dim hasPrimarySand As Boolean = ContainsKeyword(primaryDescription, SandNoun)
            Dim hasPrimaryGravel As Boolean = ContainsKeyword(primaryDescription, GravelNoun) OrElse
                                    ContainsKeyword(primaryDescription, "boulder")

            ' Special handling for "slc" (spelled out Sandy LC) which has both sand and clay
            If primaryDescription.EndsWith("slc") Then
                hasPrimaryClay = True
            ElseIf primaryDescription.EndsWith("lc") Then
                hasPrimaryClay = True
            End If

            ' Check for adjective forms in the primary description
            Dim hasPrimaryClayAdj As Boolean = ContainsKeyword(primaryDescription, ClayAdjective)
            Dim hasPrimarySiltAdj As Boolean = ContainsKeyword(primaryDescription, SiltAdjective)
            Dim hasPrimarySandAdj As Boolean = ContainsKeyword(primaryDescription, SandAdjective)
            Dim hasPrimaryGravelAdj As Boolean = ContainsAnyKeyword(primaryDescription, GravelAdjectives)

            ' Find the last occurrence of each component type to determine the primary soil type
            Dim lastPrimaryKeywordPos As Integer = -1
            Dim primarySoilType As Integer = -1

            ' Check for clay in the primary component
            Dim clayPos As Integer = -1
            If hasPrimaryClay Then
                clayPos = GetLastKeywordPosition(primaryDescription, ClayNoun)
                ' Special case for "slc" 
                If primaryDescription.EndsWith("slc") Then
                    ' Here the clay position is the index where the suffix starts, which is near
                    ' the end of the text, so clay usually wins the last-position contest. For
                    ' example, "stiff brown slc" has length 15, which gives clayPos 12.
                    clayPos = primaryDescription.Length - 3  ' Position before "slc"
                ElseIf primaryDescription.EndsWith("lc") Then
                    clayPos = primaryDescription.Length - 2  ' Position before "lc"
                End If
            End If

            Dim siltPos As Integer = -1
            If hasPrimarySilt Then
                siltPos = GetLastKeywordPosition(primaryDescription, SiltNoun)
            End If

            Dim sandPos As Integer = -1
            If hasPrimarySand Then
                sandPos = GetLastKeywordPosition(primaryDescription, SandNoun)
            End If

            Dim gravelPos As Integer = -1
            If hasPrimaryGravel Then
                gravelPos = Math.Max(GetLastKeywordPosition(primaryDescription, GravelNoun),
                                     GetLastKeywordPosition(primaryDescription, "boulder"))
            End If

            ' Determine the primary soil type based on the position of the last component
            ' Generally the component that appears last (closest to the end) is the primary soil type
            If clayPos > lastPrimaryKeywordPos Then
                lastPrimaryKeywordPos = clayPos
                primarySoilType = MODsoils.SOIL_TYPE_CLAY
            End If

            If siltPos > lastPrimaryKeywordPos Then
                lastPrimaryKeywordPos = siltPos
                primarySoilType = MODsoils.SOIL_TYPE_SILT
            End If

            If sandPos > lastPrimaryKeywordPos Then
                lastPrimaryKeywordPos = sandPos
                primarySoilType = MODsoils.SOIL_TYPE_SAND
            End If

            If gravelPos > lastPrimaryKeywordPos Then
                lastPrimaryKeywordPos = gravelPos
                primarySoilType = MODsoils.SOIL_TYPE_GRAVEL
            End If

            ' Set the primary soil type
            result.PrimarySoilType = primarySoilType

            ' Collect secondary components for multi-component soils
            Dim secondaryComponents As New List(Of Integer)

            ' Process based on primary soil type
            Select Case primarySoilType
                ' A component counts as secondary if its adjective appears anywhere in the primary
                ' part, or if its noun appears before the primary noun. Components are added in
                ' this fixed order, not in text order. For example, "gravelly silty clay" gives
                ' silt as secondary and gravel as tertiary.
                Case MODsoils.SOIL_TYPE_CLAY
                    ' If primary is clay, check for silt, sand, gravel as secondary/tertiary
                    If hasPrimarySiltAdj OrElse (hasPrimarySilt AndAlso siltPos < clayPos AndAlso siltPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_SILT)
                    End If
                    If hasPrimarySandAdj OrElse (hasPrimarySand AndAlso sandPos < clayPos AndAlso sandPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_SAND)
                    End If
                    If hasPrimaryGravelAdj OrElse (hasPrimaryGravel AndAlso gravelPos < clayPos AndAlso gravelPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_GRAVEL)
                    End If
                Case MODsoils.SOIL_TYPE_SILT
                    ' If primary is silt, check for clay, sand, gravel as secondary/tertiary
                    If hasPrimaryClayAdj OrElse (hasPrimaryClay AndAlso clayPos < siltPos AndAlso clayPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_CLAY)
                    End If
                    If hasPrimarySandAdj OrElse (hasPrimarySand AndAlso sandPos < siltPos AndAlso sandPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_SAND)
                    End If
                    If hasPrimaryGravelAdj OrElse (hasPrimaryGravel AndAlso gravelPos < siltPos AndAlso gravelPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_GRAVEL)
                    End If
                Case MODsoils.SOIL_TYPE_SAND
                    ' If primary is sand, check for clay, silt, gravel as secondary/tertiary
                    If hasPrimaryClayAdj OrElse (hasPrimaryClay AndAlso clayPos < sandPos AndAlso clayPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_CLAY)
                    End If
                    If hasPrimarySiltAdj OrElse (hasPrimarySilt AndAlso siltPos < sandPos AndAlso siltPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_SILT)
                    End If
                    If hasPrimaryGravelAdj OrElse (hasPrimaryGravel AndAlso gravelPos < sandPos AndAlso gravelPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_GRAVEL)
                    End If
                Case MODsoils.SOIL_TYPE_GRAVEL
                    ' If primary is gravel, check for clay, silt, sand as secondary/tertiary
                    If hasPrimaryClayAdj OrElse (hasPrimaryClay AndAlso clayPos < gravelPos AndAlso clayPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_CLAY)
                    End If
                    If hasPrimarySiltAdj OrElse (hasPrimarySilt AndAlso siltPos < gravelPos AndAlso siltPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_SILT)
                    End If
                    If hasPrimarySandAdj OrElse (hasPrimarySand AndAlso sandPos < gravelPos AndAlso sandPos >= 0) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_SAND)
                    End If
            End Select

            ' If this is definitely a multi-component soil, process the secondary/tertiary components
            If isMultiComponent AndAlso Not String.IsNullOrEmpty(secondaryDescription) Then
                ' The secondary has clear component boundaries, so clean the text first
                Dim cleanSecondary As String = secondaryDescription

                ' Remove typical extra words after "seam", "layer", etc.
                Dim extraWords As String() = {" seams", " seam", " layers", " layer", " lenses", " lens",
                                     " partings", " parting", " inclusions", " inclusion",
                                     " pockets", " pocket"}
                For Each word In extraWords
                    cleanSecondary = cleanSecondary.Replace(word, "")
                Next

                ' Remove leading/trailing spaces
                cleanSecondary = cleanSecondary.Trim()

                ' Check if this is a minor component, like "trace", "some", etc.
                Dim isMinor As Boolean = False
                For Each keyword In MinorComponentKeywords
                    ' This tests the raw secondary text as a plain, case-sensitive substring. Any
                    ' minor word, such as "some", causes every noun after the separator to be
                    ' ignored.
                    If secondaryDescription.Contains(keyword) Then
                        isMinor = True
                        Exit For
                    End If
                Next

                ' Only process secondary names that aren't minor components
                If Not isMinor Then
                    ' Process for possible additional components that aren't yet in the list
                    If ContainsKeyword(cleanSecondary, ClayNoun) AndAlso primarySoilType <> MODsoils.SOIL_TYPE_CLAY AndAlso
                   Not secondaryComponents.Contains(MODsoils.SOIL_TYPE_CLAY) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_CLAY)
                    End If

                    If ContainsKeyword(cleanSecondary, SiltNoun) AndAlso primarySoilType <> MODsoils.SOIL_TYPE_SILT AndAlso
                   Not secondaryComponents.Contains(MODsoils.SOIL_TYPE_SILT) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_SILT)
                    End If

                    If ContainsKeyword(cleanSecondary, SandNoun) AndAlso primarySoilType <> MODsoils.SOIL_TYPE_SAND AndAlso
                   Not secondaryComponents.Contains(MODsoils.SOIL_TYPE_SAND) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_SAND)
                    End If

                    If ContainsAnyKeyword(cleanSecondary, {GravelNoun, "boulder", "boulders"}) AndAlso
                   primarySoilType <> MODsoils.SOIL_TYPE_GRAVEL AndAlso
                   Not secondaryComponents.Contains(MODsoils.SOIL_TYPE_GRAVEL) Then
                        secondaryComponents.Add(MODsoils.SOIL_TYPE_GRAVEL)
                    End If
                End If
            End If

            ' Mark as multi-component if we have secondary components
            result.IsMultiComponent = secondaryComponents.Count > 0

            ' Assign secondary and tertiary components
            If secondaryComponents.Count > 0 Then
                result.SecondaryComponent = secondaryComponents(0)
            End If

            If secondaryComponents.Count > 1 Then
                result.TertiaryComponent = secondaryComponents(1)
            End If
        End Sub

        ' Determine the consistency from the descriptive keywords
        Private Shared Function DetermineConsistency(descLower As String) As Integer
            ' Check compound terms first so that more specific terms take precedence
            If ContainsAnyKeyword(descLower, VeryDenseKeywords) Then Return CONSISTENCY_VERY_DENSE
            If ContainsAnyKeyword(descLower, VeryLooseKeywords) Then Return CONSISTENCY_VERY_LOOSE
            If ContainsAnyKeyword(descLower, MediumDenseKeywords) Then Return CONSISTENCY_MEDIUM_DENSE
            If ContainsAnyKeyword(descLower, MediumLooseKeywords) Then Return CONSISTENCY_MEDIUM_LOOSE
            If ContainsAnyKeyword(descLower, DenseKeywords) Then Return CONSISTENCY_DENSE
            If ContainsAnyKeyword(descLower, MediumKeywords) Then Return CONSISTENCY_MEDIUM
            If ContainsAnyKeyword(descLower, LooseKeywords) Then Return CONSISTENCY_LOOSE

            Return CONSISTENCY_UNDEFINED
        End Function

        ' Estimate N60 value based on consistency and soil type
        Private Shared Function EstimateN60FromConsistency(classification As SoilClassification) As Double
            ' These values are estimates based on general correlations in literature
            ' Different soil types have different correlations between consistency and N-values
            ' These are general estimates and should be overridden when more specific data is available

            Select Case classification.Consistency
                Case CONSISTENCY_VERY_LOOSE
                    If classification.PrimarySoilType = MODsoils.SOIL_TYPE_CLAY Then
                        Return 2  ' Very soft clay typically 0-4
                    Else
                        Return 3  ' Very loose sand/gravel typically 0-4
                    End If

                Case CONSISTENCY_LOOSE
                    If classification.PrimarySoilType = MODsoils.SOIL_TYPE_CLAY Then
                        Return 4  ' Soft clay typically 2-8
                    Else
                        Return 8  ' Loose sand/gravel typically 4-10
                    End If

                Case CONSISTENCY_MEDIUM_LOOSE
                    If classification.PrimarySoilType = MODsoils.SOIL_TYPE_CLAY Then
                        Return 8  ' Medium soft clay typically 4-12
                    Else
                        Return 15  ' Medium loose sand/gravel typically 8-20
                    End If

                Case CONSISTENCY_MEDIUM
                    If classification.PrimarySoilType = MODsoils.SOIL_TYPE_CLAY Then
                        Return 12  ' Medium clay typically 8-15
                    Else
                        Return 20  ' Medium sand/gravel typically 15-30
                    End If

                Case CONSISTENCY_MEDIUM_DENSE
                    If classification.PrimarySoilType = MODsoils.SOIL_TYPE_CLAY Then
                        Return 18  ' Medium stiff clay typically 15-25
                    Else
                        Return 28  ' Medium dense sand/gravel typically 25-40
                    End If

                Case CONSISTENCY_DENSE
                    If classification.PrimarySoilType = MODsoils.SOIL_TYPE_CLAY Then
                        Return 25  ' Stiff clay typically 20-35
                    Else
                        Return 35  ' Dense sand/gravel typically 30-45
                    End If

                Case CONSISTENCY_VERY_DENSE
                    If classification.PrimarySoilType = MODsoils.SOIL_TYPE_CLAY Then
                        Return 40  ' Very stiff clay typically 35-50
                    Else
                        Return 50  ' Very dense sand/gravel typically 40-60+
                    End If

                Case Else
                    ' An undefined consistency falls back to 15 whatever the soil type.
                    Return 15  ' Default medium value if consistency is unknown
            End Select
        End Function

        ' Parameter estimation relies on investigations 
        Public Shared Sub EstimateSoilProperties(ByRef soil As MODsoils.Soil, classification As SoilClassification, nValue As Double, ByRef MySVE As Double)
            ' Handle N-value estimation if not provided 
            Dim N60 As Double = If(nValue > 0, nValue, classification.EstimatedN60)

            ' Take the larger N60 for boulders
            If (classification.HasBoulders = True) Then
                ' When boulders are present, the description-based estimate acts as a floor for a
                ' measured N.
                N60 = Math.Max(N60, classification.EstimatedN60)
            End If

            ' Base estimation on soil type and consistency
            soil.N60 = N60
            ' These defaults are set before the type-specific routines so that those routines can
            ' override them. For example, clay raises nOCR to 0.8.
            soil.SoilType = classification.PrimarySoilType
            soil.Model = 1
            ' Every soil type shares these starting values.
            soil.Pref = 2.0
            soil.e50 = 0.02
            soil.kReese = 30
            soil.rEur = 3.0
            soil.nOCR = 0.5

            Select Case classification.PrimarySoilType
                Case MODsoils.SOIL_TYPE_CLAY
                    EstimateClayProperties(soil, classification, N60)
                    If (Double.IsNaN(soil.FR)) Then soil.FR = 26
                Case MODsoils.SOIL_TYPE_SAND
                    EstimateSandProperties(soil, classification, N60, MySVE)
                    If (Double.IsNaN(soil.FR)) Then soil.FR = 30
                Case MODsoils.SOIL_TYPE_SILT
                    EstimateSiltProperties(soil, classification, N60)
                    If (Double.IsNaN(soil.FR)) Then soil.FR = 26
                Case MODsoils.SOIL_TYPE_GRAVEL
                    EstimateGravelProperties(soil, classification, N60)
                    If (Double.IsNaN(soil.FR)) Then soil.FR = 35
                Case MODsoils.SOIL_TYPE_ROCK
                    EstimateRockProperties(soil, classification, N60)
                    If (Double.IsNaN(soil.FR)) Then soil.FR = 40
                Case Else
                    EstimateDefaultProperties(soil, N60)
                    If (Double.IsNaN(soil.FR)) Then soil.FR = 30
            End Select

            ' Adjust for multi-component soils
            If classification.IsMultiComponent Then
                AdjustForSecondaryComponent(soil, classification)
            End If

            ' Adjust for special materials
            If classification.IsFill Then
                AdjustForFill(soil)
            End If
            If classification.IsOrganic Then
                AdjustForOrganic(soil)
            End If
            If classification.IsWeathered Then
                AdjustForWeathering(soil)
            End If

            ' Handle any NaN Fr that wasn't set (shouldn't happen)
            If Double.IsNaN(soil.FR) Then soil.FR = 30
            ' This uses the final friction angle after all adjustments, so it must stay after
            ' them. For example, FR 30 degrees gives 1 - 0.5 = 0.5.
            soil.KoNC = 1.0 - Math.Sin(RAD(soil.FR))


            ' Set p-y and t-z models based on soil type
            SetPYModel(soil, classification)
        End Sub

        ''' <summary>
        ''' Clay is modelled as undrained, with its strength taken from consistency rather than from
        ''' N.
        ''' </summary>
        Private Shared Sub EstimateClayProperties(ByRef soil As MODsoils.Soil, classification As SoilClassification, nValue As Double)
            soil.SoilType = MODsoils.SOIL_TYPE_CLAY
            soil.IsDrained = False
            soil.IsUndrained = True
            soil.m = 1.0
            soil.nOCR = 0.8


            Select Case classification.Consistency
                Case CONSISTENCY_VERY_LOOSE
                    ' In every row the dry weight is 5 below the total weight. The fallback row
                    ' matches medium.
                    soil.gt = 100
                    soil.gd = 95
                Case CONSISTENCY_LOOSE
                    soil.gt = 108
                    soil.gd = 103
                Case CONSISTENCY_MEDIUM_LOOSE
                    soil.gt = 113
                    soil.gd = 108
                Case CONSISTENCY_MEDIUM
                    soil.gt = 118
                    soil.gd = 113
                Case CONSISTENCY_MEDIUM_DENSE
                    soil.gt = 123
                    soil.gd = 118
                Case CONSISTENCY_DENSE
                    soil.gt = 125
                    soil.gd = 120
                Case CONSISTENCY_VERY_DENSE
                    soil.gt = 130
                    soil.gd = 125
                Case Else
                    soil.gt = 118
                    soil.gd = 113
            End Select

            ' Friction angle estimation
            soil.FR = 28.0 + (nValue - 15.0) * 0.2
            If soil.FR < 25.0 Then soil.FR = 25.0
            If soil.FR > 32.0 Then soil.FR = 32.0

            ' Shear strength estimation based on consistency
            Select Case classification.Consistency
                Case CONSISTENCY_VERY_LOOSE
                    soil.Su = 300
                Case CONSISTENCY_LOOSE
                    soil.Su = 500
                Case CONSISTENCY_MEDIUM_LOOSE
                    soil.Su = 800
                Case CONSISTENCY_MEDIUM
                    soil.Su = 1100
                Case CONSISTENCY_MEDIUM_DENSE
                    soil.Su = 1500
                Case CONSISTENCY_DENSE
                    soil.Su = 2350
                Case CONSISTENCY_VERY_DENSE
                    soil.Su = 4000
                Case Else
                    ' This applies only when the consistency is undefined. For example, N = 12
                    ' gives 1200, and the result is clamped to 300 to 4000.
                    soil.Su = 100 * nValue
                    If soil.Su < 300 Then soil.Su = 300
                    If soil.Su > 4000 Then soil.Su = 4000
            End Select

            ' Cap the shear strength of glacial clay
            If classification.OriginalDescription.ToLower().Contains("glacial clay") Then
                soil.Su = Math.Min(soil.Su, 3000)
            End If

            ' Non-sandy lean clays behave more plastically
            If Not classification.OriginalDescription.ToLower().Contains("slc") AndAlso
           ContainsKeyword(classification.OriginalDescription.ToLower(), "lc") Then
                soil.Su *= 1.5
            End If

            ' Set other parameters
            soil.c = 0.0 ' Assume no cohesion in effective stress terms
            ' Cohesion is set only above 1500. For example, Su 2350 gives 156.7, and Su 4000 gives
            ' 266.7, which is capped at 250.
            If (soil.Su > 1500) Then
                soil.c = soil.Su / 15.0
                soil.c = Math.Min(soil.c, 250.0)
            End If

            ' For example, Su 2000 gives Eu = 500.
            soil.Eu = 250.0 * soil.Su / 1000.0
            soil.E = soil.Eu
            ' The stiffer classes, medium dense and above, are treated as overconsolidated.
            If (classification.Consistency >= CONSISTENCY_MEDIUM_DENSE) Then
                soil.OCR = 2.0
            Else
                soil.OCR = 1.0
            End If
            soil.v = 0.35
            soil.vur = 0.2
            soil.f = soil.E * 12.0
        End Sub

        ''' <summary>
        ''' MySVE is passed by reference and feeds the overburden correction below.
        ''' </summary>
        Private Shared Sub EstimateSandProperties(ByRef soil As MODsoils.Soil, classification As SoilClassification, nValue As Double, ByRef MySVE As Double)
            soil.SoilType = MODsoils.SOIL_TYPE_SAND
            soil.IsDrained = True
            soil.IsUndrained = False
            soil.nOCR = 0.5
            ' Set sand character if mentioned in description
            Dim desc As String = classification.OriginalDescription.ToLower()
            ' "fine" is tested first, so "fine to coarse" is read as fine.
            If ContainsKeyword(desc, "fine") Then
                soil.SandCharacter = MODsoils.SAND_FINE
            ElseIf ContainsKeyword(desc, "coarse") Then
                soil.SandCharacter = MODsoils.SAND_COARSE
            Else
                soil.SandCharacter = MODsoils.SAND_MEDIUM
            End If

            ' Base relative density and unit weight on consistency
            Select Case classification.Consistency
                Case CONSISTENCY_VERY_LOOSE
                    soil.gt = 100
                    soil.gd = 95
                    soil.DR = 20
                Case CONSISTENCY_LOOSE
                    soil.gt = 108
                    soil.gd = 103
                    soil.DR = 30
                Case CONSISTENCY_MEDIUM_LOOSE
                    soil.gt = 115
                    soil.gd = 110
                    soil.DR = 45
                Case CONSISTENCY_MEDIUM
                    soil.gt = 120
                    soil.gd = 115
                    soil.DR = 55
                Case CONSISTENCY_MEDIUM_DENSE
                    soil.gt = 126
                    soil.gd = 121
                    soil.DR = 65
                Case CONSISTENCY_DENSE
                    soil.gt = 130
                    soil.gd = 125
                    soil.DR = 75
                Case CONSISTENCY_VERY_DENSE
                    soil.gt = 135
                    soil.gd = 130
                    soil.DR = 90
                Case Else
                    soil.gt = 120
                    soil.gd = 115
                    soil.DR = 55
            End Select

            ' Friction angle estimation for sand (Kullhawy/Chen 2007)
            soil.FR = EstimateFrictionFromSPT_KullhawyChen_2007(nValue, False)
            If soil.FR < 28.0 Then soil.FR = 28.0
            If soil.FR > 45.0 Then soil.FR = 45.0

            ' The silt factor applies only when the type is silt.
            Dim KCFr As Double = MODsoils.Soil_EST_FR_Sand_Nspt(nValue)
            If soil.SoilType = MODsoils.SOIL_TYPE_SILT Then KCFr *= 0.85 ' multiply by a factor 

            'Estimate FR in the Liao-Whitman Manner
            'N60 ==> Liao-Whitman N60  (corrected for overburden)
            'Default Kullhawy/chen 2007 
            Dim Pc As Double = 2.0
            Dim MyGWD As Double = 70.0
            Dim MyResult As New MOD_XmlResults.MyXML_Result()
            ' This corrects N for overburden using the stress passed in through MySVE. The result
            ' is then turned into an angle.
            Dim N681 As Double = MODsoils.Soil_EST_N60_LiaoWhitman(nValue, MySVE, MyGWD, 1, Pc, MyResult)
            ' Despite its name, this variable holds a friction angle, not a blow count.
            Dim N60 As Double = MODsoils.EstimateFrictionFromSPT_KullhawyChen_2007(N681, False, MyResult)

            Dim SpreadFactor As Double = 0.4

            'Set The Friction Angle Taking LiaoWhitman Into account for Loose Sands
            soil.FR = Math.Min(N60, KCFr) + SpreadFactor * Math.Abs(N60 - KCFr)

            ' Cohesion and modulus parameters for drained behavior
            soil.c = 0.0
            'E Modulus
            soil.E = 7.0 * nValue
            If (soil.E < 300.0) Then soil.E = 300.0
            If (soil.E > 3000.0) Then soil.E = 3000.0
            soil.v = 0.3
            soil.vur = 0.2
            soil.f = soil.E * 12.0
        End Sub

        Private Shared Sub EstimateSiltProperties(ByRef soil As MODsoils.Soil, classification As SoilClassification, nValue As Double)
            soil.SoilType = MODsoils.SOIL_TYPE_SILT
            soil.IsDrained = True
            soil.IsUndrained = False

            Select Case classification.Consistency
                Case CONSISTENCY_VERY_LOOSE
                    soil.gt = 95
                    soil.gd = 90
                Case CONSISTENCY_LOOSE
                    soil.gt = 103
                    soil.gd = 98
                Case CONSISTENCY_MEDIUM_LOOSE
                    soil.gt = 110
                    soil.gd = 105
                Case CONSISTENCY_MEDIUM
                    soil.gt = 115
                    soil.gd = 110
                Case CONSISTENCY_MEDIUM_DENSE
                    soil.gt = 121
                    soil.gd = 116
                Case CONSISTENCY_DENSE
                    soil.gt = 125
                    soil.gd = 120
                Case CONSISTENCY_VERY_DENSE
                    soil.gt = 130
                    soil.gd = 125
                Case Else
                    soil.gt = 115
                    soil.gd = 110
            End Select

            ' Friction angle estimation (typically lower than clean sand)
            soil.FR = 24.0 + (nValue - 10.0) * 0.25
            If soil.FR < 22.0 Then soil.FR = 22.0
            If soil.FR > 34.0 Then soil.FR = 34.0

            ' Some cohesion for silt
            soil.c = nValue * 2.5
            If soil.c > 200 Then soil.c = 200
            ' For example, N = 100 gives 500, and the result is clamped to 250 to 2000.
            soil.E = 5.0 * nValue
            If (soil.E < 250) Then soil.E = 250
            If (soil.E > 2000) Then soil.E = 2000
            soil.m = 0.5
            soil.v = 0.32
            soil.vur = 0.22
            soil.f = soil.E * 12.0
        End Sub

        Private Shared Sub EstimateGravelProperties(ByRef soil As MODsoils.Soil, classification As SoilClassification, nValue As Double)
            soil.SoilType = MODsoils.SOIL_TYPE_GRAVEL
            soil.IsDrained = True
            soil.IsUndrained = False
            soil.nOCR = 0.5

            ' Gravel is typically dense
            soil.gt = 135
            soil.gd = 130

            ' Adjust for boulders
            If classification.HasBoulders Then
                ' With boulders, both weights rise by 5, whatever the consistency.
                soil.gt = 140
                soil.gd = 135
            End If

            ' Friction angle estimation for gravel
            ' Note: This should be evaluated cautiously - pressuremeter is often better
            soil.FR = 35.0 + (nValue - 30.0) * 0.15
            If soil.FR < 35.0 Then soil.FR = 35.0
            If soil.FR > 42.0 Then soil.FR = 42.0
            soil.c = 0.0
            ' Anything below N = 80 gives the 800 floor.
            soil.E = 10.0 * nValue ' Much higher for gravel
            If (soil.E < 800) Then soil.E = 800
            If (soil.E > 4000) Then soil.E = 4000
            soil.v = 0.28
            soil.vur = 0.18
            soil.f = soil.E * 12.0
        End Sub

    End Class

End Module
