' Holds the data model that turns recognized speech text into command intents plus integer
' "reason" codes. MyVoiceCommandAction describes one command: its trigger phrases, an intent
' constant, and a list of ReasonChoice entries that map qualifier words to action codes. A caller
' tests text with MyCommandMatchPhrase, then calls AppendVoiceCommandActionResultForReasonChoices
' to write spoken descriptions and action codes into a MyVoiceCommandActionResult. The result's
' predicate and getter methods then read MyReasonActs, testing for single codes or code ranges.
' MyVoiceCommandReasonValue pairs a choice code with a number and text, and its shared lookup
' finds an entry by that code.
Imports DeepEx
Imports System.Text.RegularExpressions
Module MOD_DeepSpeech

    ''' <summary>
    ''' Members of a Module are implicitly Shared, so these four fields are global state that any
    ''' code in the project can read or set; nothing in this module reads them.
    ''' </summary>
    Public VoiceDirect As String
    Public DeepVoiceIsOn As Boolean = True
    Public DeepVoiceCulture As String = "en"
    Public VoiceOffForForm As Boolean = False

    ''' <summary>
    ''' Plain holder pairing a description text with an integer unit type code; nothing in this
    ''' module creates or reads it.
    ''' </summary>
    Public Class UnitDescribe
        Public Describe As String
        Public UnitType As Integer
    End Class

    ''' <summary>
    ''' One voice command definition. MyCommands(0) is the default phrase used by
    ''' ReturnSpokenActionString and GenerateExamples, so an instance needs at least one command
    ''' before either is called.
    ''' </summary>
    Public Class MyVoiceCommandAction
        Public MyCommands As New List(Of String)
        ''' <summary>
        ''' Filled only by GenerateExamples.
        ''' </summary>
        Public MyExample As New List(Of String)
        ''' <summary>
        ''' Optional alternate spoken forms, set only by the three-argument constructor and searched
        ''' by ReturnSpokenActionString.
        ''' </summary>
        Public MySpokenActions As New List(Of String)


        ''' <summary>
        ''' Holds one of the Intend_ constants below: negative values are control commands (start or
        ''' end of a multi-command, list what can be said), and zero and above name an operation.
        ''' </summary>
        Public MyIntend As Integer
        Public MyChoices As New List(Of ReasonChoice)
        Public Const Intend_StartMultiCommand As Integer = -3
        Public Const Intend_EndMultiCommand As Integer = -2
        Public Const Intend_WhatCanIsay As Integer = -1
        Public Const Intend_Excavate As Integer = 0
        Public Const Intend_Add As Integer = 1
        Public Const Intend_Backfill As Integer = 2
        Public Const Intend_Slope As Integer = 3
        Public Const Intend_WaterLevel As Integer = 4
        Public Const Intend_Edit As Integer = 5
        Public Const Intend_Create As Integer = 6
        Public Const Intend_Apply As Integer = 7
        Public Const Intend_Perform As Integer = 8
        Public Const Intend_Optimize As Integer = 9
        Public Const Intend_WhoIs As Integer = 10
        Public Const Intend_Change As Integer = 11
        Sub New()

        End Sub
        ''' <summary>
        ''' The array is copied element by element, so later changes to the caller's array do not
        ''' reach MyCommands; an empty array (upper bound -1) leaves the list empty.
        ''' </summary>
        Sub New(ByRef MyComs() As String, ByRef MyAct As Integer)
            For K As Integer = 0 To MyComs.GetUpperBound(0)
                Me.MyCommands.Add(MyComs(K))
            Next
            Me.MyIntend = MyAct
        End Sub
        ''' <summary>
        ''' Same as the two-argument constructor, but also copies the spoken-back forms that
        ''' ReturnSpokenActionString searches.
        ''' </summary>
        Sub New(ByRef MyComs() As String, ByRef MyAct As Integer, ByRef MySpokenBack() As String)
            For K As Integer = 0 To MyComs.GetUpperBound(0)
                Me.MyCommands.Add(MyComs(K))
            Next
            For K As Integer = 0 To MySpokenBack.GetUpperBound(0)
                Me.MySpokenActions.Add(MySpokenBack(K))
            Next
            Me.MyIntend = MyAct
        End Sub
        ''' <summary>
        ''' Only commands, intent and choices are carried over, and MySpokenActions and MyExample
        ''' start empty in the copy. AddRange copies references, so the ReasonChoice objects are
        ''' shared between the original and the clone.
        ''' </summary>
        Public Function Clone() As MyVoiceCommandAction
            Dim T As New MyVoiceCommandAction
            T.MyCommands.AddRange(Me.MyCommands)
            T.MyIntend = Me.MyIntend
            T.MyChoices.AddRange(Me.MyChoices)
            Clone = T
        End Function

        ''' <summary>
        ''' Choices are searched in the order they are added, which decides which description is
        ''' recorded first during matching.
        ''' </summary>
        Public Sub AddChoice(ByRef MyDES() As String, ByVal MyAct As Integer)
            Dim T As New ReasonChoice(MyDES, MyAct)
            Me.MyChoices.Add(T)
        End Sub

        ''' <summary>
        ''' Returns the first spoken action that starts with the lowercased word, or with that word
        ''' minus its last letter; otherwise it returns MyCommands(0). For example, with
        ''' MySpokenActions {"dig"} and MyWord "Digs", the first test fails and "dig" matches the
        ''' trimmed form. The stored actions are compared as they are, so they need to be lowercase
        ''' to match.
        ''' </summary>
        Public Function ReturnSpokenActionString(ByRef MyWord As String) As String
            ReturnSpokenActionString = MyCommands(0)
            If Me.MySpokenActions.Count > 0 Then
                For I As Integer = 0 To Me.MySpokenActions.Count - 1
                    If Me.MySpokenActions(I).StartsWith(MyWord.ToLower) = True Then
                        ReturnSpokenActionString = Me.MySpokenActions(I)
                        Exit For
                    Else
                        ' Trimming the last character lets a plural or inflected form such as
                        ' "walls" still find "wall".
                        If Me.MySpokenActions(I).StartsWith(MyWord.ToLower.Substring(0, MyWord.Length - 1)) = True Then
                            ReturnSpokenActionString = Me.MySpokenActions(I)
                            Exit For
                        End If
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' A case-insensitive substring test against each command phrase. It returns False when the
        ''' list is empty or nothing matches, and a phrase also matches inside a longer word.
        ''' </summary>
        Public Function MyCommandMatchPhrase(ByRef MyResultText As String) As Boolean
            If Me.MyCommands.Count > 0 Then
                For K As Integer = 0 To Me.MyCommands.Count - 1
                    If MyResultText.ToLower.Contains(Me.MyCommands(K).ToLower) = True Then
                        MyCommandMatchPhrase = True
                        Exit For
                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Works in two passes and returns True if any choice matched, or if the command has no
        ''' choices at all. W is ByRef, and the caller sees it rebuilt from the text left after
        ''' whole-word matches. Both passes append to MyVCR.MyDescribe and MyVCR.MyReasonActs, so
        ''' the result can already hold earlier entries. A final step handles the soil codes 501 and
        ''' 505.
        ''' </summary>
        Public Function AppendVoiceCommandActionResultForReasonChoices(ByRef W As List(Of String), ByRef MyVCR As MyVoiceCommandActionResult, Optional ByRef FullText As String = "") As Boolean
            Dim MatchList As New List(Of Integer)
            If Me.MyChoices.Count > 0 Then
                ' The whole-word pass runs only when the full utterance is supplied, because
                ' multi-word descriptors can only match against the complete text.
                If FullText <> "" Then
                    Dim TDS As String = FullText.ToLower
                    TDS = TDS.Replace(vbLf, "")
                    For I As Integer = 0 To W.Count - 1
                        For J As Integer = 0 To Me.MyChoices.Count - 1
                            For JJ As Integer = 0 To Me.MyChoices(J).Describe.Count - 1
                                If Me.ContainsWholeWord(TDS, Me.MyChoices(J).Describe(JJ)) Then
                                    MyVCR.MyDescribe.Add(Me.MyChoices(J).ReturnSpokenActionString(W(Math.Min(I, W.Count - 1))))
                                    Dim LI As Integer = Me.MyChoices(J).ActionItem
                                    ' Code 7 is turned into 126 when the last two words of W are
                                    ' "right wall". For example, W = {"add","right","wall"} gives
                                    ' iL = 2, and W(1) and W(2) match. This check reads W as it
                                    ' stands at this moment, which may already be rebuilt by an
                                    ' earlier hit.
                                    If LI = 7 AndAlso W.Count > 1 Then
                                        Dim iL As Integer = W.Count - 1
                                        If W(iL - 1).ToUpper = "RIGHT" And W(iL).ToUpper = "WALL" Then
                                            LI = 126
                                        End If
                                    End If
                                    MyVCR.MyReasonActs.Add(LI)
                                    ' Records the codes found in this pass so the single-word pass
                                    ' below does not add them a second time.
                                    MatchList.Add(LI)
                                    ' Removing the matched descriptor, with its leading space,
                                    ' stops later iterations from recording it again. Split always
                                    ' returns at least one element, so W is never empty
                                    ' afterwards.
                                    TDS = TDS.Replace(" " + Me.MyChoices(J).Describe(JJ).ToLower, "")
                                    Dim NW() As String = TDS.Split(" "c)
                                    W.Clear()
                                    W.AddRange(NW)
                                    AppendVoiceCommandActionResultForReasonChoices = True
                                End If
                            Next
                        Next
                    Next
                End If
                ' Describe.Contains is exact list membership, so the lowercased single word must
                ' equal a stored descriptor, and multi-word descriptors cannot match here.
                ' MatchList only filters codes from the first pass, so two words that map to the
                ' same code in this pass both add it.
                For I As Integer = 0 To W.Count - 1
                    For J As Integer = 0 To Me.MyChoices.Count - 1
                        If Me.MyChoices(J).Describe.Contains(W(I).ToLower) AndAlso Not MatchList.Contains(Me.MyChoices(J).ActionItem) Then
                            MyVCR.MyDescribe.Add(Me.MyChoices(J).ReturnSpokenActionString(W(I)))
                            MyVCR.MyReasonActs.Add(Me.MyChoices(J).ActionItem)
                            AppendVoiceCommandActionResultForReasonChoices = True
                        End If
                    Next
                Next
            Else
                ' A command with no choices needs no qualifier, so it counts as matched.
                AppendVoiceCommandActionResultForReasonChoices = True
            End If
            If AppendVoiceCommandActionResultForReasonChoices = True Then
                ' This step runs only after a successful match. Code 505 is added when 501 is
                ' present and the original, non-lowercased text contains either "with" phrase;
                ' this Contains check is case-sensitive.
                If MyVCR.MyReasonActs.Contains(501) = True Then
                    AppendVoiceCommandActionResultForReasonChoices = True
                    If MyVCR.MyReasonActs.Contains(505) = False Then
                        If FullText.Contains("with set soil") Or FullText.Contains("with soil") Then
                            MyVCR.MyReasonActs.Add(505)
                        End If
                    End If
                    If MyVCR.MyReasonActs.Contains(505) = True Then
                        AppendVoiceCommandActionResultForReasonChoices = True
                        ' The last "with" segment of the text is rebuilt with "with" in front, and
                        ' the text from its first period onward is kept. For example, SS = "with
                        ' soil 1.5" gives D = 11, and "set soil .5" is added to MyDescribe.
                        ' Nothing is added when the segment has no period.
                        Dim S() As String = Mod_Math.SplitStringIntoArray(FullText, "with")
                        If S IsNot Nothing Then
                            Dim SS As String = "with" & S(S.GetUpperBound(0))
                            Dim D As Integer = SS.IndexOf(".")
                            If D >= 0 Then
                                SS = SS.Substring(D, SS.Length - D)
                                SS = "set soil " + SS
                                MyVCR.MyDescribe.Add(SS)
                            End If
                        End If
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns False on an empty or null input. Otherwise searchWord is escaped, so regex
        ''' symbols in it are treated as text, and it is wrapped in \b word boundaries, ignoring
        ''' case. For example, "wall" matches "right wall." but not "right walls".
        ''' </summary>
        Public Function ContainsWholeWord(txtTemp As String, searchWord As String) As Boolean
            If String.IsNullOrEmpty(txtTemp) OrElse String.IsNullOrEmpty(searchWord) Then
                Return False
            End If
            Dim Pattern As String = "\b" & Regex.Escape(searchWord) & "\b"
            ContainsWholeWord = Regex.IsMatch(txtTemp, Pattern, RegexOptions.IgnoreCase)
        End Function

        ''' <summary>
        ''' Builds one example for each choice descriptor as MyCommands(0), a space, then the
        ''' descriptor. It appends without clearing, so calling it again adds the same examples a
        ''' second time.
        ''' </summary>
        Public Sub GenerateExamples()
            If Me.MyChoices.Count > 0 Then
                For I As Integer = 0 To MyChoices.Count - 1
                    For K As Integer = 0 To Me.MyChoices(I).Describe.Count - 1
                        Dim A As String = MyCommands(0) + " " + Me.MyChoices(I).Describe(K)
                        Me.MyExample.Add(A)
                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Looks for an exact, case-insensitive match of the whole text against "command
        ''' descriptor", checking every command with every descriptor. For example, command
        ''' "excavate" with descriptor "slope" matches "Excavate Slope" but not "excavate the slope"
        ''' or text with a trailing space. The first hit is taken in command, choice, descriptor
        ''' order; Nothing means no match.
        ''' </summary>
        Public Function ReturnExactReasonChoice(ByRef FullTextMatch As String) As ReasonChoice
            Dim F1 As String = FullTextMatch.ToUpper
            Dim F As String = ""
            For I As Integer = 0 To Me.MyCommands.Count - 1
                For L As Integer = 0 To Me.MyChoices.Count - 1
                    For M As Integer = 0 To Me.MyChoices(L).Describe.Count - 1
                        F = MyCommands(I).ToUpper
                        F = F + " " + Me.MyChoices(L).Describe(M).ToUpper
                        If F1 = F Then
                            ReturnExactReasonChoice = MyChoices(L)
                            Exit Function
                        End If
                    Next
                Next
            Next
            ReturnExactReasonChoice = Nothing
        End Function

    End Class

    ''' <summary>
    ''' A set of synonymous descriptor words that all yield one integer action code. Describe(0) is
    ''' the default spoken form, so at least one descriptor is needed.
    ''' </summary>
    Public Class ReasonChoice
        Public Describe As New List(Of String)
        Public ActionItem As Integer
        Sub New()

        End Sub
        Sub New(ByRef MyDES() As String, ByVal MyAct As Integer)
            For K As Integer = 0 To MyDES.GetUpperBound(0)
                Me.Describe.Add(MyDES(K))
            Next
            Me.ActionItem = MyAct
        End Sub
        ''' <summary>
        ''' Returns the first descriptor that starts with the lowercased word, falling back to
        ''' Describe(0). For example, {"left","lower"} with "Lo" gives "lower". Unlike the action
        ''' version, there is no trimmed-last-letter retry.
        ''' </summary>
        Public Function ReturnSpokenActionString(ByRef MyWord As String) As String
            ReturnSpokenActionString = Describe(0)
            For I As Integer = 0 To Me.Describe.Count - 1
                If Me.Describe(I).StartsWith(MyWord.ToLower) = True Then
                    ReturnSpokenActionString = Me.Describe(I)
                    Exit For
                End If
            Next
        End Function
    End Class

    ''' <summary>
    ''' Accumulates what a parse recognized. MyReasonActs is the list that every Has and Get method
    ''' below tests. The number helpers treat a NaN entry in MyNumber as absent.
    ''' </summary>
    Public Class MyVoiceCommandActionResult
        Public MyDescribe As New List(Of String)
        Public MyIntends As New List(Of Integer)
        Public MyReasonActs As New List(Of Integer)
        Public MyNumber As New List(Of Double)
        Public MyUnits As New List(Of String)
        Public MyOrder As New List(Of Integer)
        Sub New()

        End Sub
        ''' <summary>
        ''' Each description is followed by a space, so a non-empty result ends with one. With no
        ''' descriptions, the function returns Nothing, the default value of an unassigned String
        ''' function.
        ''' </summary>
        Function SynthesizeDescriptionString() As String
            If Me.MyDescribe.Count > 0 Then
                For I As Integer = 0 To Me.MyDescribe.Count - 1
                    SynthesizeDescriptionString = SynthesizeDescriptionString + Me.MyDescribe(I) + " "
                Next
            End If
        End Function
        ''' <summary>
        ''' Ignores this instance's own lists and concatenates the description strings of each
        ''' result in the given list. It returns Nothing for an empty list.
        ''' </summary>
        Function SynthesizeDescriptionString(ByRef MyVC As List(Of MyVoiceCommandActionResult)) As String
            If MyVC.Count > 0 Then
                For I As Integer = 0 To MyVC.Count - 1
                    SynthesizeDescriptionString += MyVC(I).SynthesizeDescriptionString
                Next
            End If
        End Function
        ''' <summary>
        ''' True as soon as any entry is not NaN; the loop keeps going, but the answer cannot change
        ''' back.
        ''' </summary>
        Function HasValidNumber() As Boolean
            HasValidNumber = False
            If Me.MyNumber.Count > 0 Then
                For I As Integer = 0 To Me.MyNumber.Count - 1
                    If Not Double.IsNaN(Me.MyNumber(I)) Then
                        HasValidNumber = True
                    End If
                Next
            End If
        End Function
        ''' <summary>
        ''' Returns the first non-NaN entry, or 0.0 when there is none. Call HasValidNumber first to
        ''' tell that case apart from a real zero.
        ''' </summary>
        Function ReturnFirstValidNumber() As Double
            For I As Integer = 0 To Me.MyNumber.Count - 1
                If Not Double.IsNaN(Me.MyNumber(I)) Then
                    ReturnFirstValidNumber = Me.MyNumber(I)
                    Exit For
                End If
            Next
        End Function
        ''' <summary>
        ''' iVAL must be a valid index into MyNumber; an index out of range makes the List indexer
        ''' throw.
        ''' </summary>
        Public Function IsValidNumber(ByRef iVAL As Integer) As Boolean
            IsValidNumber = True
            If Double.IsNaN(Me.MyNumber(iVAL)) Then
                IsValidNumber = False
            End If
        End Function
        ''' <summary>
        ''' Counts codes 100, 101, 102 and 104. Code 103 is not counted here, although
        ''' ReturnSupportType maps it to type 3.
        ''' </summary>
        Public Function HasSupportItems() As Boolean
            HasSupportItems = False
            If Me.MyReasonActs.Contains(100) = True Then
                HasSupportItems = True
            End If
            If Me.MyReasonActs.Contains(101) = True Then
                HasSupportItems = True
            End If
            If Me.MyReasonActs.Contains(102) = True Then
                HasSupportItems = True
            End If
            If Me.MyReasonActs.Contains(104) = True Then
                HasSupportItems = True
            End If
        End Function
        Public Function HasStage() As Boolean
            HasStage = False
            If Me.MyReasonActs.Contains(20) = True Then
                HasStage = True
            End If
        End Function
        ''' <summary>
        ''' Code 151 can only come from a choice defined with that action code.
        ''' </summary>
        Public Function HasGravityWall() As Boolean
            HasGravityWall = False
            If Me.MyReasonActs.Contains(151) = True Then
                HasGravityWall = True
            End If
        End Function
        ''' <summary>
        ''' Code 126 comes either from the "right wall" rewrite in
        ''' AppendVoiceCommandActionResultForReasonChoices or from a choice defined with 126.
        ''' </summary>
        Public Function HasRightWall() As Boolean
            HasRightWall = False
            If Me.MyReasonActs.Contains(126) = True Then
                HasRightWall = True
            End If
        End Function
        Public Function HasWalls() As Boolean
            HasWalls = False
            If Me.MyReasonActs.Contains(125) = True Then
                HasWalls = True
            End If
            If Me.MyReasonActs.Contains(126) = True Then
                HasWalls = True
            End If
        End Function
        ''' <summary>
        ''' These are reason codes 0 to 2 and 3 to 4, not the Intend_ constants that share the same
        ''' numbers.
        ''' </summary>
        Function HasSide() As Boolean
            HasSide = False
            If Me.MyReasonActs.Contains(0) = True Then HasSide = True
            If Me.MyReasonActs.Contains(1) = True Then HasSide = True
            If Me.MyReasonActs.Contains(2) = True Then HasSide = True
        End Function
        Function HasUpDown() As Boolean
            HasUpDown = False
            If Me.MyReasonActs.Contains(3) = True Then HasUpDown = True
            If Me.MyReasonActs.Contains(4) = True Then HasUpDown = True
        End Function

        ''' <summary>
        ''' Maps ordinal words to numbers in word order and skips every other word. For example,
        ''' {"the","second","and","fourth"} gives {2,4}.
        ''' </summary>
        Function ReturnOrderNumberList(ByRef mywords As List(Of String)) As List(Of Integer)
            Dim T As New List(Of Integer)
            For I As Integer = 0 To mywords.Count - 1
                Dim Tx As Integer = Me.ReturnOrderNumber(mywords(I))
                If Tx >= 0 Then
                    T.Add(Tx)
                End If
            Next
            ReturnOrderNumberList = T
        End Function

        ''' <summary>
        ''' Matching is exact on the lowercased word, so only the spellings listed are recognized;
        ''' anything else, including numerals such as "2nd", returns -1.
        ''' </summary>
        Function ReturnOrderNumber(ByRef myword As String) As Integer
            ReturnOrderNumber = -1
            Select Case myword.ToLower
                Case "first"
                    ReturnOrderNumber = 1
                Case "second"
                    ReturnOrderNumber = 2
                Case "third"
                    ReturnOrderNumber = 3
                Case "fourth"
                    ReturnOrderNumber = 4
                Case "fifth"
                    ReturnOrderNumber = 5
                Case "sixth"
                    ReturnOrderNumber = 6
                Case "seventh"
                    ReturnOrderNumber = 7
                Case "eighth"
                    ReturnOrderNumber = 8
                Case "nineth"
                    ReturnOrderNumber = 9
                Case "tenth"
                    ReturnOrderNumber = 10
                Case "eleventh"
                    ReturnOrderNumber = 11
                Case "twelveth"
                    ReturnOrderNumber = 12

            End Select
        End Function

        ''' <summary>
        ''' True for any support item, any wall, or codes 111, 300, 500 or 502.
        ''' </summary>
        Function HasEditableItem() As Boolean
            HasEditableItem = False
            If Me.HasSupportItems = True Then HasEditableItem = True
            If Me.HasWalls = True Then HasEditableItem = True
            If Me.MyReasonActs.Contains(111) Then HasEditableItem = True
            If Me.MyReasonActs.Contains(300) Then HasEditableItem = True
            If Me.MyReasonActs.Contains(500) Then HasEditableItem = True
            If Me.MyReasonActs.Contains(502) Then HasEditableItem = True
        End Function
        ''' <summary>
        ''' Adds 99 only for support types above 0, so code 100 alone (type 0) adds nothing. Walls
        ''' and general surcharge both add 9, so 9 can appear twice.
        ''' </summary>
        Function ReturnEditableItemList() As List(Of Integer)
            Dim T As New List(Of Integer)
            If Me.ReturnSupportType > 0 Then T.Add(99)
            If Me.HasWalls = True Then T.Add(9)
            If Me.HasGeneralSurcharge = True Then T.Add(9)
            ReturnEditableItemList = T
        End Function

        ''' <summary>
        ''' Each later check overwrites the earlier ones, so the highest code from 100 to 104 wins.
        ''' For example, {100,103} gives 3, and -1 means there is no support item.
        ''' </summary>
        Function ReturnSupportType() As Integer
            ReturnSupportType = -1
            If Me.MyReasonActs.Contains(100) Then ReturnSupportType = 0
            If Me.MyReasonActs.Contains(101) Then ReturnSupportType = 1
            If Me.MyReasonActs.Contains(102) Then ReturnSupportType = 2
            If Me.MyReasonActs.Contains(103) Then ReturnSupportType = 3
            If Me.MyReasonActs.Contains(104) Then ReturnSupportType = 4
        End Function

        Function HasGeneralSurcharge() As Boolean
            HasGeneralSurcharge = False
            If Me.MyReasonActs.Contains(300) Then HasGeneralSurcharge = True
            If Me.MyReasonActs.Contains(303) Then HasGeneralSurcharge = True
            If Me.MyReasonActs.Contains(302) Then HasGeneralSurcharge = True
        End Function


        ''' <summary>
        ''' Covers every code from 1998 to 2006, plus any exact rock type from 3000 to 3034.
        ''' </summary>
        Function HasSoilTypeItem() As Boolean
            HasSoilTypeItem = False
            If Me.MyReasonActs.Contains(2002) Then HasSoilTypeItem = True
            If Me.MyReasonActs.Contains(2000) Then HasSoilTypeItem = True
            If Me.MyReasonActs.Contains(2001) Then HasSoilTypeItem = True
            If Me.MyReasonActs.Contains(2006) Then HasSoilTypeItem = True
            If Me.MyReasonActs.Contains(2003) Then HasSoilTypeItem = True
            If Me.MyReasonActs.Contains(1999) Then HasSoilTypeItem = True
            If Me.MyReasonActs.Contains(2005) Then HasSoilTypeItem = True
            If Me.MyReasonActs.Contains(2004) Then HasSoilTypeItem = True
            If Me.MyReasonActs.Contains(1998) Then HasSoilTypeItem = True
            If Me.HasRockExactType Then HasSoilTypeItem = True
        End Function
        ''' <summary>
        ''' The checks overwrite in order, so the last matching line wins rather than the lowest
        ''' code. For example, {2004,2005} gives 4 because 2004 is tested after 2005, and an exact
        ''' rock type always forces 5. With no soil code, the result is the Integer default 0, so
        ''' check HasSoilTypeItem first.
        ''' </summary>
        Function ReturnGeneralSoilType() As Integer
            If Me.MyReasonActs.Contains(2002) Then ReturnGeneralSoilType = 1
            If Me.MyReasonActs.Contains(2000) Then ReturnGeneralSoilType = 0
            If Me.MyReasonActs.Contains(2001) Then ReturnGeneralSoilType = 2
            If Me.MyReasonActs.Contains(2006) Then ReturnGeneralSoilType = 2
            If Me.MyReasonActs.Contains(2003) Then ReturnGeneralSoilType = 3
            If Me.MyReasonActs.Contains(1999) Then ReturnGeneralSoilType = 1
            If Me.MyReasonActs.Contains(2005) Then ReturnGeneralSoilType = 5
            If Me.MyReasonActs.Contains(2004) Then ReturnGeneralSoilType = 4
            If Me.MyReasonActs.Contains(1998) Then ReturnGeneralSoilType = 0
            If Me.HasRockExactType = True Then ReturnGeneralSoilType = 5
        End Function

        Function HasClayTypeCharacterization() As Boolean
            If Me.MyReasonActs.Contains(2020) Then Return True
            If Me.MyReasonActs.Contains(2021) Then Return True
            If Me.MyReasonActs.Contains(2022) Then Return True
            If Me.MyReasonActs.Contains(2023) Then Return True
            If Me.MyReasonActs.Contains(2024) Then Return True
            Return False
        End Function
        Function HasSandTypeCharacterization() As Boolean
            If Me.MyReasonActs.Contains(2009) Then Return True
            If Me.MyReasonActs.Contains(2010) Then Return True
            If Me.MyReasonActs.Contains(2011) Then Return True
            If Me.MyReasonActs.Contains(2012) Then Return True
            If Me.MyReasonActs.Contains(2013) Then Return True
            Return False
        End Function
        Function GetSandCharacterization() As Integer
            If Me.MyReasonActs.Contains(2009) Then
            End If
            If Me.MyReasonActs.Contains(2010) Then
            End If
            If Me.MyReasonActs.Contains(2011) Then
            End If
            If Me.MyReasonActs.Contains(2012) Then
            End If
            If Me.MyReasonActs.Contains(2013) Then
            End If
        End Function
        ''' <summary>
        ''' True if any code from 2100 to 2103 is present.
        ''' </summary>
        Function HasCohesiveCharacterization() As Boolean
            If Me.MyReasonActs.Contains(2101) Then
                Return True
            ElseIf Me.MyReasonActs.Contains(2100) Then
                Return True
            ElseIf Me.MyReasonActs.Contains(2102) Then
                Return True
            ElseIf Me.MyReasonActs.Contains(2103) Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Uses the fixed priority 2100, 2102, 2103, 2101 and returns 0 when none is present. For
        ''' example, {2101,2103} gives 2103.
        ''' </summary>
        Public Function GetCohesiveCharacterization() As Integer
            If Me.MyReasonActs.Contains(2100) Then
                Return 2100
            ElseIf Me.MyReasonActs.Contains(2102) Then
                Return 2102
            ElseIf Me.MyReasonActs.Contains(2103) Then
                Return 2103
            ElseIf Me.MyReasonActs.Contains(2101) Then
                Return 2101
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Defaults to 2021. Because each check overwrites the last, the highest clay code present
        ''' from 2020 to 2024 wins.
        ''' </summary>
        Function GetClayCharacterization() As Integer
            GetClayCharacterization = 2021
            If Me.MyReasonActs.Contains(2020) Then GetClayCharacterization = 2020
            If Me.MyReasonActs.Contains(2021) Then GetClayCharacterization = 2021
            If Me.MyReasonActs.Contains(2022) Then GetClayCharacterization = 2022
            If Me.MyReasonActs.Contains(2023) Then GetClayCharacterization = 2023
            If Me.MyReasonActs.Contains(2024) Then GetClayCharacterization = 2024
        End Function

        Public Function HasRockTypeCharacterization() As Boolean
            HasRockTypeCharacterization = False
            If Me.MyReasonActs.Contains(2050) Then Return True
            If Me.MyReasonActs.Contains(2051) Then Return True
            If Me.MyReasonActs.Contains(2052) Then Return True
            If Me.MyReasonActs.Contains(2053) Then Return True
            If Me.MyReasonActs.Contains(2054) Then Return True
            If Me.MyReasonActs.Contains(2055) Then Return True
        End Function
        ''' <summary>
        ''' Takes the first code in list order from 2051 to 2055; 2050 counts for
        ''' HasRockTypeCharacterization but is never returned here. It returns 2052 when none is
        ''' found.
        ''' </summary>
        Function GetFirstRockType() As Integer
            For Each Act As Integer In Me.MyReasonActs
                If Act >= 2051 AndAlso Act <= 2055 Then Return Act
            Next
            Return 2052
        End Function


        ''' <summary>
        ''' True for any code from 3000 to 3034 inclusive.
        ''' </summary>
        Public Function HasRockExactType() As Boolean
            HasRockExactType = False
            If Me.MyReasonActs.Contains(3000) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3001) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3002) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3003) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3004) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3005) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3006) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3007) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3008) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3009) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3010) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3011) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3012) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3013) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3014) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3015) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3016) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3017) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3018) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3019) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3020) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3021) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3022) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3023) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3024) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3025) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3026) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3027) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3028) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3029) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3030) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3031) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3032) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3033) Then HasRockExactType = True
            If Me.MyReasonActs.Contains(3034) Then HasRockExactType = True
        End Function
        ''' <summary>
        ''' Returns the first code in list order from 3000 to 3034. Otherwise it returns 2999, just
        ''' below that range, so callers can tell that nothing was found.
        ''' </summary>
        Function GetFirstRockExactType() As Integer
            For Each Act As Integer In Me.MyReasonActs
                If Act >= 3000 AndAlso Act <= 3034 Then Return Act
            Next
            Return 2999
        End Function

        ''' <summary>
        ''' Returns False when MyReasonActs is Nothing instead of throwing.
        ''' </summary>
        Function HasReasonChoice(ByRef ReasonChoiceToCheck As Integer) As Boolean
            If Me.MyReasonActs Is Nothing Then Return False
            If Me.MyReasonActs.Contains(ReasonChoiceToCheck) = True Then Return True
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Pairs a reason choice code with a numeric value, 0.0 by default, and a text value, empty by
    ''' default.
    ''' </summary>
    Public Class MyVoiceCommandReasonValue
        Public MyChoice As Integer
        Public val As Double = 0.0
        Public valText As String = ""
        ''' <summary>
        ''' Returns the first item in list order whose MyChoice equals the code. It returns Nothing
        ''' for a null list or when no item matches.
        ''' </summary>
        Shared Function ReturnFromChoice(ByRef L As List(Of MyVoiceCommandReasonValue), ByRef Choice_To_Match As Integer) As MyVoiceCommandReasonValue
            If L Is Nothing Then Return Nothing
            For Each Item As MyVoiceCommandReasonValue In L
                If Item.MyChoice = Choice_To_Match Then Return Item
            Next
            Return Nothing
        End Function
    End Class

End Module
