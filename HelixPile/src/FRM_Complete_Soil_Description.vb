' Shows each soil's description in an editable grid, grades every description as you type, and
' returns the edited texts to the caller. The constructor builds the grid from v1, appends one
' quality code per soil to the caller's list k, and then blocks in ShowDialog until OK or Cancel
' hides the form. Grading is keyword matching: DescriptionChecker adds up weighted hits against
' the shared word lists, and ValidateDescription turns that sum into a code from 0 to 5. The same
' word lists drive the shared functions that compare two descriptions, test for rock words and
' pull out the main soil, strength or weathering term.
Imports System.Text.RegularExpressions
Imports Word = Microsoft.Office.Interop.Word
Imports System.Runtime.InteropServices

Public Class FRM_Complete_Soil_Description
    ''' <summary>
    ''' Set to True only by the OK button, so a caller can tell OK apart from Cancel or closing the
    ''' window once the dialog returns.
    ''' </summary>
    Public GetVals As Boolean = False
    ''' <summary>
    ''' Working soil list the grid is built from; the constructor passes it to Soil.CopyArray
    ''' together with the caller's list.
    ''' </summary>
    Dim v1 As List(Of Soil)
    ''' <summary>
    ''' The caller's own list object, not a copy: populategrid appends one quality code per soil,
    ''' and EditBox_TextChanged overwrites entry k(rowIndex) as the user types, so the caller sees
    ''' the latest codes.
    ''' </summary>
    Dim k As List(Of Integer)
    ''' <summary>
    ''' The grid's editing text box while a Description cell is being edited, or Nothing otherwise;
    ''' its TextChanged event is wired up by hand in EditingControlShowing.
    ''' </summary>
    Private WithEvents _editBox As TextBox

    ' Grid column indices
    Private Const COL_INDEX = 0
    ''' <summary>
    ''' These indices must match the order in which populategrid adds the five columns, because
    ''' cells are read and written by number.
    ''' </summary>
    Private Const COL_TYPE = 1
    Private Const COL_NAME = 2
    Private Const COL_DESC = 3
    Private Const COL_VALIDATION = 4

    ''' <summary>
    ''' One description per grid row, in row order; it is rebuilt from the grid on every keystroke
    ''' so the caller gets the edited text after OK.
    ''' </summary>
    Public newDescriptions As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Gets the soil-type description text for each soil (the same value as the Soil Type column),
    ''' not Soil.Name.
    ''' </summary>
    Public SoilNames As List(Of String) = New List(Of String)

    ''' <summary>
    ''' Everything runs inside the constructor: the form fills its grid and then shows itself
    ''' modally, so New does not return until the user presses OK or Cancel.
    ''' </summary>
    Friend Sub New(ByRef val1 As List(Of Soil), ByRef errors As List(Of Integer))
        InitializeComponent()
        ' Soil.CopyArray is given val1 and v1, and the grid is then built from v1.
        Soil.CopyArray(val1, v1, True, True)
        ' Only the reference is kept, so later changes to k are changes to the caller's list.
        k = errors
        populategrid(v1)
        ' ShowDialog blocks here; both buttons call Hide, which ends the modal loop and lets New
        ' return.
        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch: five columns, one row per soil with its one-based index,
    ''' type, name, description and validation text. It also fills newDescriptions and SoilNames and
    ''' appends each soil's quality code to k.
    ''' </summary>
    Private Sub populategrid(ByRef v1 As List(Of Soil))
        ' Both lists are cleared so that calling this again does not duplicate entries.
        newDescriptions.Clear()
        SoilNames.Clear()

        ' Clearing the columns also drops the rows; the explicit Rows.Clear keeps the order of
        ' steps clear.
        DGV_SoilDescr.Columns.Clear()
        DGV_SoilDescr.Rows.Clear()
        ' Without the blank new-row placeholder, every grid row stands for a real soil, so row
        ' index i matches v1(i) and newDescriptions(i).
        DGV_SoilDescr.AllowUserToAddRows = False

        Dim HeaderArray As New List(Of String)
        HeaderArray.Add("description")
        HeaderArray.Add("typename")

        ' Add columns including validation
        DGV_SoilDescr.Columns.Add("Index", "Soil Index")
        DGV_SoilDescr.Columns.Add("SoilType", "Soil Type")
        DGV_SoilDescr.Columns.Add("SoilName", "Soil Name")
        DGV_SoilDescr.Columns.Add("SoilDescription", "Description")
        DGV_SoilDescr.Columns.Add("ValidateDescr", "Validation")

        DGV_SoilDescr.Columns("Index").ReadOnly = True
        DGV_SoilDescr.Columns("SoilType").ReadOnly = True
        DGV_SoilDescr.Columns("SoilName").ReadOnly = True
        DGV_SoilDescr.Columns("ValidateDescr").ReadOnly = True ' Validation is read-only

        ' The cells in Rows.Add follow the column order fixed by the COL_* constants.
        For i = 0 To v1.Count - 1
            Dim s = v1(i)
            ' The soil-type text is computed twice, once for SoilNames and once for the grid cell.
            SoilNames.Add(s.GetSoilTypeDescription(s.SoilType))
            newDescriptions.Add(s.Description)

            ' Validate and get priority level
            Dim PriorityCode As Integer = ValidateDescription(s.Description)
            ' Appended, not assigned: the code for the first soil lands after whatever the
            ' caller's list already held.
            k.Add(PriorityCode)

            ' Create a row with validation text
            Dim Feedback = ValidationText(PriorityCode)

            ' Add row with validation feedback
            DGV_SoilDescr.Rows.Add(
                i + 1,
                s.GetSoilTypeDescription(s.SoilType),
                s.Name,
                s.Description,
                Feedback)
        Next

        ' Starts at 1, so the narrow index column keeps its default width and the other four
        ' become 300 pixels wide.
        For i = 1 To DGV_SoilDescr.ColumnCount - 1
            DGV_SoilDescr.Columns(i).Width = 300
        Next
    End Sub

    ''' <summary>
    ''' Marks the result as accepted; newDescriptions already holds the edited texts because
    ''' EditBox_TextChanged keeps it up to date.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        ' Hide rather than Close, so the form and its public lists stay readable after ShowDialog
        ' returns.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' GetVals stays False; edits already made are still in newDescriptions and k, so the caller
    ''' must check GetVals before using them.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Validates a soil description and returns a quality level.
    ''' Returns 0 for bad description, 1 for default/incomplete, 2 non-value, 3 acceptable, 4 good, 5 excellent.
    ''' This method relies on the shared lists defined below
    ''' </summary>
    Private Function ValidateDescription(ByVal desc As String) As Integer
        ' Trim or handle null description if needed
        Dim description = If(desc, "").Trim()
        ' Check for null or empty input
        If description = "" Then Return 2 ' Missing
        ' Exact, whole-string matches to these preset descriptions give code 1 before any scoring,
        ' so "Medium dense sand" gets 1 even though its keywords alone would score higher.
        Select Case description
            Case "Soft organic clay/peat", "Varved clay (glacial)", "Organic Silt", "Dense glacial till", "Medium dense sand", "Bedrock (good condition)", "Miscellaneous fill" : Return 1
        End Select

        ' Use DescriptionChecker to compute score
        Dim score = DescriptionChecker(description)
        ' Categorize based on score
        If score = 0 Then Return 0 ' Invalid
        ' Thresholds on the floored score: 1–2 gives 3, 3–4 gives 4, 5 and above gives 5. For
        ' example, "stiff brown clay" scores 2.5 ("stiff") + 1 ("clay") + 0.25 ("brown") = 3.75,
        ' which floors to 3 and gives code 4. "very loose sand" matches both "very loose" and
        ' "loose" for 5, plus 1 for "sand", so it gets 6 and code 5.
        If score >= 5 Then Return 5 ' Excellent
        If score >= 3 Then Return 4 ' Good
        If score >= 1 Then Return 3 ' Acceptable
        ' Reached only for negative scores, which the non-negative weights in DescriptionChecker
        ' do not produce; a lone colour word such as "brown" scores 0.25, floors to 0, and already
        ' returned 0 above.
        Return 0 ' Fallback to invalid
    End Function

    ''' <summary>
    ''' Converts validation code to user-friendly text.
    ''' </summary>
    Private Function ValidationText(ByVal code As Integer) As String
        ' Code 0 means keywords were found but none counted (score 0); code 2 means the text was
        ' empty. Codes outside 0–5 fall through to the warning text.
        Select Case code
            Case 0 : Return "Use geotechnical terminology for better accuracy."
            Case 1 : Return "❌ Default description detected."
            Case 2 : Return "❌ Description is missing or empty."
            Case 3 : Return "✔ Acceptable description."
            Case 4 : Return "✔✔ Good, detailed description."
            Case 5 : Return "✔✔✔ Excellent and precise description."
            Case Else : Return "⚠ Unrecognized description quality level."
        End Select
    End Function

    ''' <summary>
    ''' The grid can hand out the same editing text box for more than one cell, so the handler is
    ''' always detached before it is attached again. Otherwise one keystroke would run
    ''' EditBox_TextChanged once for every earlier attachment.
    ''' </summary>
    Private Sub DGV_SoilDescr_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles DGV_SoilDescr.EditingControlShowing
        If DGV_SoilDescr.CurrentCell IsNot Nothing AndAlso DGV_SoilDescr.CurrentCell.ColumnIndex = COL_DESC Then

            ' First, clean up any previous event subscription
            If _editBox IsNot Nothing Then
                ' Detaching first keeps at most one TextChanged subscription on the box.
                RemoveHandler _editBox.TextChanged, AddressOf EditBox_TextChanged
            End If

            ' Store new edit box reference
            _editBox = TryCast(e.Control, TextBox)

            ' Add new eventHandler if we have a valid textbox
            If _editBox IsNot Nothing Then
                ' Only the Description column gets live validation; the other columns are
                ' read-only.
                AddHandler _editBox.TextChanged, AddressOf EditBox_TextChanged
            End If
        Else
            ' Not editing the right column - clean up
            If _editBox IsNot Nothing Then
                ' Editing any other column drops the reference, so a late TextChanged cannot write
                ' into the Description column.
                RemoveHandler _editBox.TextChanged, AddressOf EditBox_TextChanged
                _editBox = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on every keystroke in a Description cell. It re-grades the text, updates that row's
    ''' description and validation cells, rebuilds newDescriptions from every row, and stores the
    ''' new code in k at the same row index.
    ''' </summary>
    Private Sub EditBox_TextChanged(sender As Object, e As EventArgs)
        ' Guards against events that arrive after CellEndEdit or a column change has cleared the
        ' edit box.
        If DGV_SoilDescr.CurrentCell Is Nothing OrElse _editBox Is Nothing Then Return

        Dim rowIndex As Integer = DGV_SoilDescr.CurrentCell.RowIndex
        If rowIndex < 0 Then Return ' Invalid row index

        Dim newText As String = _editBox.Text
        Dim newPriorityCode As Integer = ValidateDescription(newText)

        ' Update DataGridView
        DGV_SoilDescr.Rows(rowIndex).Cells(COL_DESC).Value = newText
        ' The cell value is set before editing ends, so the grid and newDescriptions already hold
        ' the typed text even if the edit is never committed.
        DGV_SoilDescr.Rows(rowIndex).Cells(COL_VALIDATION).Value = ValidationText(newPriorityCode)

        ' Update newDescriptions
        newDescriptions.Clear()
        ' Rebuilt from the grid instead of updating one entry, so the list always follows grid row
        ' order; IsNewRow never applies here because AllowUserToAddRows is False.
        For Each gridRow As DataGridViewRow In DGV_SoilDescr.Rows
            If gridRow.IsNewRow Then Continue For
            newDescriptions.Add(CStr(gridRow.Cells(COL_DESC).Value))
        Next

        ' Update K safely
        If rowIndex <= k.Count - 1 Then
            ' When k has an entry for this row it is overwritten; a shorter list gets the code
            ' appended instead of raising an index error.
            k(rowIndex) = newPriorityCode
        Else
            k.Add(newPriorityCode) ' Optional fallback
        End If
    End Sub
    ''' <summary>
    ''' Ending the edit detaches the handler, so the text box can be reused for another cell without
    ''' stray validation.
    ''' </summary>
    Private Sub DGV_SoilDescr_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_SoilDescr.CellEndEdit
        ' Clean up event subscription when edit mode is ended
        If _editBox IsNot Nothing Then
            RemoveHandler _editBox.TextChanged, AddressOf EditBox_TextChanged
            _editBox = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Scores a description by unweighted keyword counts: 1 per Passable or Acceptable hit, 2 per
    ''' Great hit and 4 per Excelent hit. String.Contains here is case-sensitive and the input is
    ''' not lowercased, so capitalised words do not count.
    ''' </summary>
    Private Function DescriptionChecker_OLD(ByVal Inputstring As String) As Integer
        Dim grade As Integer = 0
        For Each item In PassableDescription
            If Inputstring.Contains(item) Then grade += 1
        Next
        For Each item In AcceptableDescription
            If Inputstring.Contains(item) Then grade += 1
        Next
        For Each item In ExcelentDescription
            If Inputstring.Contains(item) Then grade += 4
        Next
        For Each item In GreatDescription
            If Inputstring.Contains(item) Then grade += 2
        Next
        Return grade
    End Function
    ''' <summary>
    ''' Pairwise version of the keyword count: a term scores only if it appears in both descriptions
    ''' (Passable and Acceptable 1, Great 2, Excelent 3). Identical strings get a further 3.
    ''' </summary>
    Shared Function DescriptionCheckerFor2Soils_OLD(ByVal SoilDescription1 As String, ByVal SoilDescription2 As String) As Integer
        Dim grade As Integer = 0
        For Each item In PassableDescription
            If SoilDescription1.Contains(item) And SoilDescription2.Contains(item) Then grade += 1
        Next
        For Each item In AcceptableDescription
            If SoilDescription1.Contains(item) And SoilDescription2.Contains(item) Then grade += 1
        Next
        For Each item In ExcelentDescription
            If SoilDescription1.Contains(item) And SoilDescription2.Contains(item) Then grade += 3
        Next
        For Each item In GreatDescription
            If SoilDescription1.Contains(item) And SoilDescription2.Contains(item) Then grade += 2
        Next
        ' The comparison uses the original, unnormalised strings, so a difference only in case or
        ' spacing gets no bonus.
        If SoilDescription1 = SoilDescription2 Then grade += 3
        Return grade
    End Function

    ''' <summary>
    ''' Evaluates soil descriptions using bottom-up hierarchical analysis with tiered weights.
    ''' High-priority terms (e.g., geological formations, weathering states) are weighted more heavily to reflect their engineering significance.
    ''' Uses partial matching for flexibility, with word boundaries for specific terms (e.g., "ml") to avoid false positives.
    ''' </summary>
    ''' <param name="InputString">The soil description to evaluate.</param>
    ''' <returns>Integer score (0 or more), rounded down, representing description quality.</returns>
    Private Function DescriptionChecker(ByVal InputString As String) As Integer
        ' Handle null or empty input
        If String.IsNullOrWhiteSpace(InputString) Then Return 0 ' Bad

        ' Normalize input: lowercase and trim for consistent comparison
        Dim descLower = InputString.ToLower().Trim()

        ' Calculate weighted score based on tiers
        Dim grade As Double = 0
        ' Each list adds its number of distinct terms found, times its weight. Terms are
        ' substrings, so one phrase can match several entries: "very loose" also contains "loose",
        ' and "residual" is in both the weathering and origin lists.
        grade += CountMatches(descLower, GeologicalFormations) * 4
        grade += CountMatches(descLower, WeatheringDescriptors) * 3
        grade += CountMatches(descLower, StrengthDescriptors) * 2.5
        ' Word boundaries stop short codes from matching inside words, so "cl" does not match
        ' "clay". A hyphenated code still matches its parts: "cl-ml" matches "cl", "ml" and
        ' "cl-ml", which is 3 hits × 3 = 9.
        grade += CountMatchesWithBoundary(descLower, ClassificationCodes) * 3
        grade += CountMatches(descLower, RockTypes) * 2
        grade += CountMatches(descLower, PrimarySoilTypes) * 1
        grade += CountMatches(descLower, CompositeSoilTypes) * 1.5
        grade += CountMatches(descLower, GradingDescriptors) * 1
        grade += CountMatches(descLower, PlasticityDescriptors) * 1.5
        grade += CountMatches(descLower, ClayBehaviorDescriptors) * 1.5
        grade += CountMatches(descLower, RockStructureDescriptors) * 1.5
        grade += CountMatches(descLower, MoistureDescriptors) * 0.5
        grade += CountMatches(descLower, SoilModifiers) * 0.5
        grade += CountMatches(descLower, StructureDescriptors) * 1
        grade += CountMatches(descLower, OriginDescriptors) * 1
        grade += CountMatches(descLower, ColorDescriptors) * 0.25
        grade += CountMatches(descLower, FillDescriptors) * 1

        ' Flooring means fractional weights only count once they add up to a whole point; four
        ' colour words at 0.25 make exactly 1.
        Return CInt(Math.Floor(grade))
    End Function
    ''' <summary>
    ''' Pre-designed tiers mapping of descriptions
    ''' </summary>
    ''' <param name="SoilDescription1"></param>
    ''' <param name="SoilDescription2"></param>
    ''' <returns></returns>
    Shared Function DescriptionCheckerFor2Soils(ByVal SoilDescription1 As String, ByVal SoilDescription2 As String) As Double
        ' Handle null or empty inputs 
        If String.IsNullOrWhiteSpace(SoilDescription1) OrElse String.IsNullOrWhiteSpace(SoilDescription2) Then
            ' A blank description on either side gives 0, whatever the other one says.
            Return 0 ' Virtually non-similar
        End If
        ' Normalize inputs: lowercase and trim
        Dim desc1 = SoilDescription1.ToLower().Trim()
        ' Comparison ignores case and outer spaces, so "Stiff Clay " and "stiff clay" count as
        ' identical and return 50 at once.
        Dim desc2 = SoilDescription2.ToLower().Trim()
        ' If descriptions are identical, return maximum similarity
        If desc1 = desc2 Then Return 50 ' Maximum score
        ' Initialize grade
        Dim grade As Double = 0
        ' Passed ByRef through every tier helper, which adds each tier's weight for every term
        ' found in either description.
        Dim maxPossible As Double = 0
        ' Apply tiered weights
        grade += CalculateTierSimilarity(desc1, desc2, GeologicalFormations, 25, maxPossible)
        ' A tier adds its weight only for terms present in both texts. For example, "stiff clay"
        ' against "stiff clay deposit" gets 15 for "stiff" plus 8 for "clay", which is 23.
        grade += CalculateTierSimilarity(desc1, desc2, WeatheringDescriptors, 15, maxPossible)
        ' Strength is the one tier that can subtract: "stiff clay" against "soft clay" scores −7.5
        ' for the soft/stiff conflict and +8 for the shared "clay", so the total is 0.5.
        grade += CalculateTierSimilarityWithConflict(desc1, desc2, StrengthDescriptors, 15, maxPossible)
        grade += CalculateTierSimilarityWithBoundary(desc1, desc2, ClassificationCodes, 20, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, RockTypes, 15, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, PrimarySoilTypes, 8, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, CompositeSoilTypes, 10, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, GradingDescriptors, 5, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, PlasticityDescriptors, 6, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, ClayBehaviorDescriptors, 8, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, RockStructureDescriptors, 8, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, MoistureDescriptors, 1, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, SoilModifiers, 3, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, StructureDescriptors, 4, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, OriginDescriptors, 4, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, ColorDescriptors, 1, maxPossible)
        grade += CalculateTierSimilarity(desc1, desc2, FillDescriptors, 6, maxPossible)
        ' The sum is returned as is. It is not scaled by maxPossible, so it can exceed 50 or go
        ' below 0.
        Return grade
    End Function
    ''' <summary>
    ''' Checks if the soil name starts with a rock type or if any rock type is in the soil description.
    ''' Used to determine if the soil is a rock or fill material.
    ''' </summary>
    ''' <param name="SoilName"></param>
    ''' <param name="SoilDescription"></param>
    ''' <returns></returns>
    Shared Function NameStartsFromRockForSoil(ByRef SoilName As String, ByRef SoilDescription As String) As Boolean
        ' Despite the name, any space-separated word of the name or the description counts, not
        ' only the first. Words must equal a RockTypes entry exactly, so "limestone," with a
        ' trailing comma does not match.
        If Not SoilName Is Nothing Then
            ' Splitting on a single space leaves empty entries for repeated spaces; they never
            ' equal a rock type.
            Dim StringArraysoilname = SoilName.ToLower.Split(" ")
            If Not StringArraysoilname Is Nothing AndAlso StringArraysoilname.GetUpperBound(0) >= 0 Then
                For i = 0 To StringArraysoilname.GetUpperBound(0)
                    ' Two-word entries such as "quartz diorite" can only be reached through the
                    ' separate word "diorite", which is also in the list.
                    If RockTypes.Contains(StringArraysoilname(i)) Then Return True
                Next
            End If
        End If
        If Not SoilDescription Is Nothing Then
            Dim StringArraysoilDescription = SoilDescription.ToLower.Split(" ")
            If Not StringArraysoilDescription Is Nothing AndAlso StringArraysoilDescription.GetUpperBound(0) >= 0 Then
                For i = 0 To StringArraysoilDescription.GetUpperBound(0)
                    If RockTypes.Contains(StringArraysoilDescription(i)) Then Return True
                Next
            End If
        End If
        Return False
    End Function
    ' Word lists based on soil classification charts
    Private Shared GeologicalFormations As New List(Of String) From {
        "boston blue clay", "bay mud", "san francisco bay mud", "colma sand", "potomac group", "chicago clay", "chicago lake clay",
        "glacial till", "varved clay", "connecticut varved clay", "atchafalaya clay", "maine organic clay", "old bay clay", "lower bay mud",
        "london clay", "oxford clay", "kimmeridge clay", "gault formation", "gault clay", "lambeth group", "woolwich and reading", "reading beds",
        "upnor formation", "thanet sand", "white chalk", "mercia mudstone", "boulder clay", "lodgement till", "lower greensand", "crag group",
        "barton clay", "barton group", "ampthill clay", "headon hill", "coombe deposits", "taplow gravel", "tidal flat deposits", "enville member",
        "bangkok clay", "mexico city clay", "champlain sea clay", "leda clay", "ariake clay", "oslo clay", "drammen clay", "singapore marine clay"
    }
    ''' <summary>
    ''' Weathering terms, weighted 3 in DescriptionChecker and 15 in the pairwise comparison;
    ''' "residual" also appears in OriginDescriptors, so it scores in both tiers.
    ''' </summary>
    Private Shared WeatheringDescriptors As New List(Of String) From {
        "fresh", "unweathered", "slightly weathered", "faintly weathered", "moderately weathered", "highly weathered", "severely weathered",
        "completely weathered", "slightly decomposed", "moderately decomposed", "highly decomposed", "completely decomposed",
        "decomposed granite", "decomposed rock", "residual", "residual soil", "saprolite", "saprolitic", "laterite", "lateritic",
        "grade i", "grade ii", "grade iii", "grade iv", "grade v", "grade vi", "partially weathered",
        "severely to completely weathered", "highly to completely weathered", "moderately to highly weathered", "slightly to moderately weathered", "highly to moderately weathered"
    }
    ''' <summary>
    ''' Strength and density terms. Short entries such as "soft", "dense" and "medium" are
    ''' substrings of longer ones, so a phrase like "very soft" matches several entries at once.
    ''' </summary>
    Private Shared StrengthDescriptors As New List(Of String) From {
        "very loose", "loose", "medium dense", "dense", "very dense", "loose to medium dense", "medium dense to dense", "dense to very dense",
        "very soft", "soft", "firm", "stiff", "very stiff", "hard", "very hard", "extremely hard", "medium", "medium stiff", "medium soft",
        "very soft to soft", "soft to firm", "soft to medium", "firm to stiff", "medium to stiff", "medium stiff to stiff", "stiff to very stiff", "very stiff to hard", "hard to very hard",
        "extremely weak rock", "very weak rock", "weak rock", "medium strong", "moderately strong", "moderately weak", "strong rock", "very strong rock", "extremely strong rock",
        "extremely weak to very weak", "very weak to weak", "weak to medium strong", "weak to moderately strong", "medium strong to strong", "strong to very strong",
        "indurated", "lithified", "cementite", "weakly cemented", "moderately cemented", "strongly cemented", "well cemented", "cemented", "slightly cemented"
    }
    ''' <summary>
    ''' Soil classification codes; because they are so short, they are always matched with word
    ''' boundaries.
    ''' </summary>
    Private Shared ClassificationCodes As New List(Of String) From {
        "gw", "gp", "gw-gm", "gp-gm", "gw-gc", "gp-gc", "gm", "gc", "gm-gc",
        "sw", "sp", "sw-sm", "sp-sm", "sw-sc", "sp-sc", "sm", "sc", "sc-sm",
        "ml", "cl", "ol", "mh", "ch", "oh", "cl-ml", "pt", "a-1-a", "a-1-b", "a-2-4", "a-2-5", "a-2-6", "a-2-7", "a-3", "a-4", "a-5", "a-6", "a-7-5", "a-7-6"
    }
    ''' <summary>
    ''' Rock names, also used by NameStartsFromRockForSoil; "chalk" and "marl" are also in
    ''' PrimarySoilTypes, and ExtractPrimaryType checks rocks first.
    ''' </summary>
    Private Shared RockTypes As New List(Of String) From {
        "limestone", "mudstone", "siltstone", "shale", "sandstone", "conglomerate", "breccia", "dolomite", "chalk",
        "marl", "claystone", "calcarenite", "greywacke", "marble", "slate", "quartzite", "schist", "phyllite", "gneiss",
        "amphibolite", "migmatite", "hornfels", "metachert", "granite", "dolerite", "diabase", "gabbro", "diorite", "syenite",
        "peridotite", "quartz diorite", "granodiorite", "basalt", "rhyolite", "andesite", "dacite", "tuff", "obsidian", "pumice",
        "ignimbrite", "gypsum", "halite", "siderite", "anhydrite"
    }
    ''' <summary>
    ''' Basic soil names with weight 1; "fill" and "made ground" also score in FillDescriptors.
    ''' </summary>
    Private Shared PrimarySoilTypes As New List(Of String) From {
        "sand", "silt", "clay", "gravel", "cobbles", "boulders", "peat", "organic", "topsoil", "fill", "made ground",
        "loam", "marl", "chalk"
    }
    ''' <summary>
    ''' Mixed-soil names and "with ..." qualifiers; ExtractPrimaryType checks these before
    ''' PrimarySoilTypes, so "sandy clay" is returned rather than "sand".
    ''' </summary>
    Private Shared CompositeSoilTypes As New List(Of String) From {
        "sandy clay", "clayey sand", "silty sand", "sandy silt", "silty clay", "clayey silt", "gravelly sand", "sandy gravel",
        "silty gravel", "gravelly clay", "clayey gravel", "gravelly silt", "sandy clayey silt", "clayey silty sand", "silty clayey sand",
        "sandy silt with gravel", "gravelly silty sand", "silty sandy gravel", "sandy silty clay", "gravelly sandy clay",
        "with trace", "with some", "with occasional", "with frequent"
    }
    ''' <summary>
    ''' Grain-size and grading terms; spaced and hyphenated forms are listed separately, because
    ''' matching is by literal substring.
    ''' </summary>
    Private Shared GradingDescriptors As New List(Of String) From {
        "fine", "medium", "coarse", "fine-grained", "medium-grained", "coarse-grained", "fine grained", "medium grained", "coarse grained",
        "fine to medium", "medium to coarse", "fine to coarse", "well graded", "poorly graded", "uniformly graded", "gap graded",
        "well-graded", "poorly-graded", "uniformly-graded", "gap-graded", "well sorted", "poorly sorted"
    }
    ''' <summary>
    ''' Plasticity terms; "plastic" also matches inside "non-plastic", so a non-plastic description
    ''' gets both hits.
    ''' </summary>
    Private Shared PlasticityDescriptors As New List(Of String) From {
        "non-plastic", "nonplastic", "low plasticity", "medium plasticity", "high plasticity", "very high plasticity", "extremely high plasticity",
        "lean clay", "fat clay", "plastic", "slightly plastic", "lean", "fat"
    }
    ''' <summary>
    ''' Clay sensitivity, consolidation and fabric terms; "unoxidized" contains "oxidized", so both
    ''' match.
    ''' </summary>
    Private Shared ClayBehaviorDescriptors As New List(Of String) From {
        "insensitive", "low sensitivity", "medium sensitivity", "sensitive", "highly sensitive", "quick clay", "extra sensitive",
        "normally consolidated", "lightly overconsolidated", "overconsolidated", "heavily overconsolidated",
        "intact", "fissured", "closely fissured", "highly fissured", "heavily fissured", "slickensided", "polished surfaces",
        "expansive", "swelling", "dispersive", "collapsible", "thixotropic", "desiccated", "desiccated crust", "oxidized", "unoxidized"
    }
    ''' <summary>
    ''' Rock mass structure and quality terms; "blocky" and "laminated" also appear in
    ''' StructureDescriptors and score in both tiers.
    ''' </summary>
    Private Shared RockStructureDescriptors As New List(Of String) From {
        "massive", "blocky", "jointed", "closely jointed", "widely jointed", "fractured", "highly fractured", "crushed", "shattered",
        "thinly bedded", "medium bedded", "thickly bedded", "thinly laminated", "laminated", "foliated",
        "tight joints", "open joints", "clay-filled joints", "iron-stained", "clay infill", "clean joints", "brecciated", "highly brecciated", "fragmented",
        "very poor quality", "poor quality", "fair quality", "good quality", "excellent quality"
    }
    ''' <summary>
    ''' Moisture terms; they carry the lowest weights, 0.5 in DescriptionChecker and 1 in the
    ''' pairwise comparison.
    ''' </summary>
    Private Shared MoistureDescriptors As New List(Of String) From {
        "dry", "slightly moist", "moist", "wet", "very wet", "saturated", "damp", "water-bearing", "water bearing", "submerged"
    }
    ''' <summary>
    ''' Adjective forms of soil names; they match inside composite names too, so "sandy clay" also
    ''' hits "sandy".
    ''' </summary>
    Private Shared SoilModifiers As New List(Of String) From {
        "sandy", "silty", "clayey", "gravelly", "peaty", "organic", "calcareous", "micaceous", "ferruginous", "gypsiferous", "carbonaceous", "shelly",
        "chalky", "marly"
    }
    ''' <summary>
    ''' Layering and fabric terms for soil.
    ''' </summary>
    Private Shared StructureDescriptors As New List(Of String) From {
        "homogeneous", "heterogeneous", "laminated", "varved", "layered", "banded", "mottled", "blocky", "prismatic", "columnar", "stratified",
        "interbedded", "interlayered"
    }
    ''' <summary>
    ''' Depositional origin terms; "glacial" also matches inside "glaciofluvial" and
    ''' "glaciolacustrine".
    ''' </summary>
    Private Shared OriginDescriptors As New List(Of String) From {
        "alluvial", "alluvium", "colluvial", "colluvium", "residual", "transported", "in-situ", "in situ",
        "marine", "lacustrine", "fluvial", "aeolian", "eolian", "glacial", "glaciofluvial", "glaciolacustrine",
        "deltaic", "estuarine", "littoral", "offshore"
    }
    ''' <summary>
    ''' Colour words, the lowest weight in DescriptionChecker at 0.25. Short ones such as "red",
    ''' "tan" and "ash"-like fragments can match inside longer words, for example "red" in "reddish
    ''' brown".
    ''' </summary>
    Private Shared ColorDescriptors As New List(Of String) From {
        "brown", "dark brown", "light brown", "reddish brown", "yellowish brown", "gray", "grey", "dark gray", "dark grey",
        "light gray", "light grey", "bluish gray", "bluish grey", "greenish gray", "greenish grey", "black", "tan", "olive",
        "orange", "red", "white", "green", "mottled", "speckled", "banded"
    }
    ''' <summary>
    ''' Fill and made-ground terms; short entries such as "ash" and "slag" match as substrings
    ''' anywhere in the text.
    ''' </summary>
    Private Shared FillDescriptors As New List(Of String) From {
        "fill", "made ground", "engineered fill", "controlled fill", "structural fill", "compacted fill", "uncontrolled fill",
        "poorly compacted", "well compacted", "compacted", "reclaimed", "reclamation", "dredged", "hydraulic fill",
        "mine spoil", "slag", "ash", "demolition debris", "construction debris", "clay fill", "miscellaneous fill"
    }

    ' Hierarchical tier weighting to prioritize high-value descriptors
    Private Shared ReadOnly TierWeights As New Dictionary(Of String, Double) From {
        {"GeologicalFormations", 15.0},
        {"WeatheringDescriptors", 10.0},
        {"StrengthDescriptors", 8.0},
        {"ClassificationCodes", 12.0},
        {"RockTypes", 8.0},
        {"PrimarySoilTypes", 4.0},
        {"CompositeSoilTypes", 6.0},
        {"GradingDescriptors", 3.0},
        {"PlasticityDescriptors", 4.0},
        {"ClayBehaviorDescriptors", 5.0},
        {"RockStructureDescriptors", 5.0},
        {"MoistureDescriptors", 1.0},
        {"SoilModifiers", 2.0},
        {"StructureDescriptors", 3.0},
        {"OriginDescriptors", 3.0},
        {"ColorDescriptors", 1.0},
        {"FillDescriptors", 4.0}
    }
    ''' <summary>
    ''' Keyed by word-list name; the values equal the literal weights DescriptionCheckerFor2Soils
    ''' passes for each list, so the two must be changed together.
    ''' </summary>
    Private Shared ReadOnly SimilarityWeights As New Dictionary(Of String, Double) From {
        {"GeologicalFormations", 25.0},
        {"WeatheringDescriptors", 15.0},
        {"StrengthDescriptors", 15.0},
        {"ClassificationCodes", 20.0},
        {"RockTypes", 15.0},
        {"PrimarySoilTypes", 8.0},
        {"CompositeSoilTypes", 10.0},
        {"GradingDescriptors", 5.0},
        {"PlasticityDescriptors", 6.0},
        {"ClayBehaviorDescriptors", 8.0},
        {"RockStructureDescriptors", 8.0},
        {"MoistureDescriptors", 1.0},
        {"SoilModifiers", 3.0},
        {"StructureDescriptors", 4.0},
        {"OriginDescriptors", 4.0},
        {"ColorDescriptors", 1.0},
        {"FillDescriptors", 6.0}
    }
    ''' <summary>
    ''' Keyword lists for the older scoring functions; entries are lowercase and compared
    ''' case-sensitively.
    ''' </summary>
    Private Shared PassableDescription As New List(Of String) From {"sand", "silt", "clay", "gravel", "loam", "peat", "topsoil", "fill", "marl", "organic",
             "chalk", "ash", "rock", "boulders", "cobbles", "shells", "made ground", "bedrock", "ml"}
    ''' <summary>
    ''' Soil adjectives, worth 1 point each in the older scoring.
    ''' </summary>
    Private Shared AcceptableDescription As New List(Of String) From {"sandy", "clayey", "silty", "gravelly", "loamy", "organic", "peaty", "calcareous", "ferruginous",
                "micaceous", "plastic", "non-plastic", "gypsiferous", "carbonaceous", "shelly"}
    ''' <summary>
    ''' Strength, moisture, structure, grading, colour and weathering words, worth 2 points each in
    ''' the older scoring.
    ''' </summary>
    Private Shared GreatDescription As New List(Of String) From {"very loose", "loose", "medium dense", "dense", "very dense",
             "very soft", "soft", "firm", "stiff", "very stiff", "hard", "very hard", "medium", "medium stiff", "extremely hard", "dry",
             "moist", "wet", "very wet", "saturated", "damp", "low plasticity", "medium plasticity", "high plasticity", "non-plastic",
             "cohesive", "non-cohesive", "fissured", "laminated", "intact", "jointed", "fractured", "blocky", "slickensided", "alluvium",
             "colluvium", "residual", "fill material", "made ground", "weathered rock", "fine", "medium", "coarse", "fine-grained",
             "medium-grained", "coarse-grained", "well graded", "poorly graded", "uniformly graded", "brown", "dark brown", "light brown",
             "gray", "dark gray", "yellowish brown", "reddish brown", "black", "bluish gray", "tan", "olive", "grey", "mottled", "slightly weathered",
             "moderately weathered", "highly weathered", "completely weathered", "fresh", "decomposed"}
    ''' <summary>
    ''' Composite soils, named formations, specific phrases and classification codes, worth the most
    ''' in the older scoring. The codes are matched as plain substrings there, so "cl" also hits
    ''' "clay".
    ''' </summary>
    Private Shared ExcelentDescription As New List(Of String) From {"sandy clay", "sandy silt", "clayey sand", "silty sand", "silty clay", "gravelly sand",
              "gravelly clay", "sandy gravel", "silty gravel", "sandy clayey silt", "clayey silty sand", "silty clayey sand",
              "sandy silt with gravel", "gravelly silty sand", "boston blue clay", "london clay", "glacial till", "boulder clay",
              "bbc", "bay mud", "varved clay", "oxford clay", "gault formation", "mercia mudstone", "thanet sand", "lambeth group",
              "white chalk", "weathered granite", "decomposed granite", "weathered sandstone", "fractured limestone", "intact mudstone",
              "very stiff clay", "dense sand", "very dense gravel", "soft to firm clay", "medium dense to dense sand",
              "cl", "ch", "ml", "mh", "sm", "sc", "sw", "sp", "gw", "gp", "gm", "gc"}

    ' Helper method to count term matches in a description
    Private Shared Function CountMatches(desc As String, terms As List(Of String)) As Integer
        ' Counts each term at most once, however often it appears; the caller has already
        ' lowercased desc.
        Dim matchCount As Integer = 0
        ' Terms are lowercased on each call, so list entries with capitals would still match.
        For Each term In terms
            If desc.Contains(term.ToLower()) Then matchCount += 1
        Next
        Return matchCount
    End Function

    ' Helper method to count matches with word boundaries
    Private Shared Function CountMatchesWithBoundary(desc As String, terms As List(Of String)) As Integer
        Dim matchCount As Integer = 0
        For Each term In terms
            ' Regex.Escape keeps hyphenated codes such as "a-2-4" literal; \b needs a letter or
            ' digit next to a non-word character, so "(ml)" matches but "mlx" does not.
            If Regex.IsMatch(desc, "\b" & Regex.Escape(term.ToLower()) & "\b") Then matchCount += 1
        Next
        Return matchCount
    End Function
    ''' <summary>
    ''' For each term found in either text, adds the weight to maxPossible; the weight is added to
    ''' the returned score only when both texts contain the term.
    ''' </summary>
    Private Shared Function CalculateTierSimilarity(d1 As String, d2 As String, terms As List(Of String), weight As Double, ByRef maxPossible As Double) As Double
        Dim score As Double = 0
        For Each term In terms
            Dim term1 = term.ToLower()
            Dim inD1 = d1.Contains(term1)
            Dim inD2 = d2.Contains(term1)
            ' Non-short-circuit Or/And are harmless here, because both flags are already computed
            ' booleans.
            If inD1 Or inD2 Then
                maxPossible += weight
                If inD1 And inD2 Then score += weight
            End If
        Next
        Return score
    End Function

    ''' <summary>
    ''' Calculates tier-based similarity score, supporting word boundary matching.
    ''' Matches both descriptions if both contain mention the same term
    ''' Used for short terms such as classification codes to avoid partial matching issues.
    ''' </summary>
    ''' <param name="d1"></param>
    ''' <param name="d2"></param>
    ''' <param name="terms"></param>
    ''' <param name="weight"></param>
    ''' <param name="maxPossible"></param>
    ''' <returns></returns>
    Private Shared Function CalculateTierSimilarityWithBoundary(d1 As String, d2 As String, terms As List(Of String), weight As Double, ByRef maxPossible As Double) As Double
        Dim score As Double = 0
        For Each term In terms
            ' The same boundary pattern as CountMatchesWithBoundary, so "cl" in "clay" is not
            ' treated as a shared code.
            Dim pattern = "\b" & Regex.Escape(term.ToLower()) & "\b"
            Dim inD1 = Regex.IsMatch(d1, pattern)
            Dim inD2 = Regex.IsMatch(d2, pattern)
            If inD1 Or inD2 Then
                maxPossible += weight
                If inD1 And inD2 Then score += weight
            End If
        Next
        Return score
    End Function

    ''' <summary>
    ''' Calculates tier-based similarity score with a low score for strong conflicts (e.g., "very soft" vs "very stiff").
    ''' </summary>
    ''' <param name="d1"></param>
    ''' <param name="d2"></param>
    ''' <param name="terms"></param>
    ''' <param name="weight"></param>
    ''' <param name="maxPossible"></param>
    ''' <returns></returns>
    Private Shared Function CalculateTierSimilarityWithConflict(d1 As String, d2 As String, terms As List(Of String), weight As Double, ByRef maxPossible As Double) As Double
        ' Adds half the weight as a penalty for each opposing pair split across the two texts,
        ' then adds the usual shared-term score.
        Dim score As Double = 0
        ' Define conflicting terms 
        Dim conflicts As New List(Of Tuple(Of String, String)) From {
        New Tuple(Of String, String)("very soft", "very stiff"),
                New Tuple(Of String, String)("very soft", "hard"),
                New Tuple(Of String, String)("very soft", "very hard"),
                New Tuple(Of String, String)("soft", "stiff"),
                New Tuple(Of String, String)("soft", "very stiff"),
                New Tuple(Of String, String)("soft", "hard"),
                New Tuple(Of String, String)("firm", "hard"),
                New Tuple(Of String, String)("very loose", "very dense"),
                New Tuple(Of String, String)("very loose", "dense"),
                New Tuple(Of String, String)("loose", "dense"),
                New Tuple(Of String, String)("loose", "very dense"),
                New Tuple(Of String, String)("medium dense", "very loose"),
                New Tuple(Of String, String)("extremely weak", "strong"),
                New Tuple(Of String, String)("extremely weak", "very strong"),
                New Tuple(Of String, String)("very weak", "strong"),
                New Tuple(Of String, String)("very weak", "very strong"),
                New Tuple(Of String, String)("weak", "strong"),
                New Tuple(Of String, String)("weak", "very strong"),
                New Tuple(Of String, String)("fresh", "completely weathered"),
                New Tuple(Of String, String)("fresh", "highly weathered"),
                New Tuple(Of String, String)("unweathered", "completely weathered"),
                New Tuple(Of String, String)("unweathered", "highly weathered"),
                New Tuple(Of String, String)("slightly weathered", "completely weathered"),
                New Tuple(Of String, String)("intact", "highly fractured"),
                New Tuple(Of String, String)("intact", "crushed"),
                New Tuple(Of String, String)("massive", "shattered")
        }
        ' Check for conflicts
        For Each conflict In conflicts
            ' Substring tests let one contrast trigger several pairs: with weight 15, "very soft"
            ' against "very stiff" trips the very soft/very stiff, soft/stiff and soft/very stiff
            ' pairs, giving −22.5, with no shared strength term to offset it.
            Dim d1a = d1.Contains(conflict.Item1.ToLower())
            Dim d1b = d1.Contains(conflict.Item2.ToLower())
            Dim d2a = d2.Contains(conflict.Item1.ToLower())
            Dim d2b = d2.Contains(conflict.Item2.ToLower())
            ' If one has item1 and the other has item2 (or vice versa), treat as a mismatch
            If (d1a And d2b) Or (d1b And d2a) Then
                ' The penalty also raises maxPossible by the full weight, as a matched term would.
                score -= weight * 0.5 ' Penalize 
                maxPossible += weight
            End If
        Next
        ' Proceed with standard similarity for matching terms
        For Each term In terms
            ' The same shared-term scoring as CalculateTierSimilarity, run after the penalties.
            Dim t = term.ToLower()
            Dim inD1 = d1.Contains(t)
            Dim inD2 = d2.Contains(t)
            If inD1 Or inD2 Then
                maxPossible += weight
                If inD1 And inD2 Then
                    score += weight
                End If
            End If
        Next
        Return score
    End Function
    ''' <summary>
    ''' Returns similarity percentage (0 to 100) for better interpretability, with 50 being the score
    ''' of identical descriptions. 
    ''' </summary>
    ''' <param name="SoilDescription1"></param>
    ''' <param name="SoilDescription2"></param>
    ''' <returns></returns>
    Shared Function GetSimilarityPercentage(ByVal SoilDescription1 As String, ByVal SoilDescription2 As String) As Double
        ' Takes the raw pairwise score, where identical descriptions give 50.
        Dim grade = DescriptionCheckerFor2Soils(SoilDescription1, SoilDescription2)
        ' Identical descriptions map to 100%, and 23 maps to 46%. Only the top is capped, so
        ' scores above 50 give 100% and a negative score gives a negative percentage.
        Return Math.Min(100.0, (grade / 50.0) * 100.0)
    End Function
    ''' <summary>
    ''' Checks if two soil descriptions are "similar" enough to warrant continued analysis.
    ''' Default threshold is 15 (based on domain-specific matching).
    ''' </summary>
    ''' <param name="SoilDescription1"></param>
    ''' <param name="SoilDescription2"></param>
    ''' <param name="threshold"></param>
    ''' <returns></returns>
    Shared Function AreSoilsSimilar(ByVal SoilDescription1 As String, ByVal SoilDescription2 As String, Optional ByVal threshold As Double = 15) As Boolean
        ' Works on the raw score, not the percentage; at the default threshold of 15, "stiff clay"
        ' against "stiff clay deposit" (23) counts as similar, and "stiff clay" against "soft
        ' clay" (0.5) does not.
        Dim score = DescriptionCheckerFor2Soils(SoilDescription1, SoilDescription2)

        ' Identical non-blank descriptions (50) always pass the default threshold; blank input (0)
        ' never does.
        Return score >= threshold
    End Function

    ''' <summary>
    ''' Extracts the primary soil or rock type from a description.
    ''' Prioritizes geological formations, then rock types, then composite soils, then primary soils.
    ''' Returns Unknown if no match is found.
    ''' </summary>
    ''' <param name="description"></param>
    ''' <returns></returns>
    Shared Function ExtractPrimaryType(ByVal description As String) As String
        ' Returns the matched list entry in its list spelling, not the text as written in the
        ' description.
        If String.IsNullOrWhiteSpace(description) Then Return "Unknown"
        Dim descLower = description.ToLower()

        ' The first match in list order wins within each tier, and the tiers are checked in a
        ' fixed order: for example, "chalky clay" returns "chalk" from RockTypes before any soil
        ' list is tried.
        For Each term In GeologicalFormations
            If descLower.Contains(term.ToLower()) Then Return term
        Next

        For Each term In RockTypes
            If descLower.Contains(term.ToLower()) Then Return term
        Next

        For Each term In CompositeSoilTypes
            If descLower.Contains(term.ToLower()) Then Return term
        Next

        For Each term In PrimarySoilTypes
            If descLower.Contains(term.ToLower()) Then Return term
        Next

        Return "Unknown"
    End Function

    ''' <summary>
    ''' Extracts the strength descriptor from a description.
    ''' </summary>
    ''' <param name="description"></param>
    ''' <returns></returns>
    Shared Function ExtractStrengthDescriptor(ByVal description As String) As String
        ' An empty string, not "Unknown", means that no strength term was found.
        If String.IsNullOrWhiteSpace(description) Then Return ""
        Dim descLower = description.ToLower()

        ' Specific phrases come before the single words they contain, so "very stiff clay" returns
        ' "very stiff". Among single words order still decides: "firm to stiff clay" returns
        ' "stiff", because "stiff" is listed before "firm".
        Dim strengthTermsOrdered = New List(Of String) From {
            "extremely hard", "very hard", "very stiff", "very soft", "very loose", "very dense",
            "medium dense", "medium stiff", "medium soft",
            "extremely strong", "very strong", "extremely weak", "very weak", "medium strong", "moderately strong", "moderately weak",
            "hard", "stiff", "firm", "soft", "loose", "dense",
            "strong", "weak"
        }

        For Each term In strengthTermsOrdered
            If descLower.Contains(term) Then Return term
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Extracts the weathering state from a description.
    ''' </summary>
    ''' <param name="description"></param>
    ''' <returns></returns>
    Shared Function ExtractWeatheringState(ByVal description As String) As String
        ' As with strength, an empty string means that no term was found.
        If String.IsNullOrWhiteSpace(description) Then Return ""
        Dim descLower = description.ToLower()

        ' The first substring hit wins. "highly weathered" is listed before "highly to completely
        ' weathered", so "moderately to highly weathered granite" returns "highly weathered", and
        ' any text containing "completely weathered" returns that term first.
        Dim weatheringTermsOrdered = New List(Of String) From {
            "completely weathered", "completely decomposed", "highly weathered", "highly decomposed",
            "severely weathered", "highly to completely weathered", "highly to moderately weathered",
            "moderately to highly weathered", "moderately weathered", "moderately decomposed",
            "slightly to moderately weathered", "slightly weathered", "slightly decomposed",
            "faintly weathered", "partially weathered", "fresh", "unweathered"
        }

        For Each term In weatheringTermsOrdered
            If descLower.Contains(term) Then Return term
        Next

        Return ""
    End Function

End Class
