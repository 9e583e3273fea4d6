' Scans calculated wall, support, wale-beam and slope results for a design section and turns
' out-of-range ones into entries of the warnings list W. It also loads and unit-converts the
' standard warning definitions those entries are built from. Each check picks a definition from
' the standard list STW by fixed index and hands it to AddFromStandardWarning with the section
' index, the wall or element index, the stage and the offending value. Several checks then edit
' the last entry of W to set its recommendation or recommended value. Most checks catch and
' discard their own errors, so a failing check adds nothing rather than stopping the others.
Imports DeepEx
Imports HelixPile.MOD_Walls

Partial Module MOD_Warnings
    ''' <summary>
    ''' For each active stage, finds the worst demand-to-capacity ratio across all elements in four
    ''' categories: negative moment, positive moment, positive shear and negative shear. It raises
    ''' one warning for each category whose worst ratio exceeds 1. Both end values of each element
    ''' (MI/MJ and VI/VJ) are tested against the same capacities. The reported stage is the current
    ''' one, and the reported value is the absolute demand at the worst point.
    ''' </summary>
    Sub Warnings_WallElementCapacity(ByRef MyW As WallElement, ByRef DS_Index As Integer, ByRef Windex As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef iELEM As Integer)

        '// STW <--- Standards warnings

        Dim index As Integer
        Dim i As Integer, mi As Double, MI_L As Double, MI_R As Double
        Dim vi As Double, VJ_R As Double, VJ_L As Double
        Dim V_L As Double, V_R As Double

        Dim MI_LEFT As Integer, MI_Right As Integer
        Dim VI_LEFT As Integer, VI_Right As Integer
        Dim Warnval As Double
        Try

            For iT = 0 To MyW.IsActive.GetUpperBound(0)
                If MyW.IsActive(iT) Then


                    ' The running maxima and the demands reported with them are reset here, so one
                    ' stage's results never carry into the next stage's warnings.
                    MI_R = 0 : MI_L = 0 : V_L = 0 : V_R = 0
                    vi = 0 : mi = 0

                    For index = 0 To MyW.EL.GetUpperBound(0)
                        ' A non-positive capacity gives the fixed ratio 1000, which is always
                        ' above the threshold of 1, so a non-zero demand against a missing
                        ' capacity is always reported.
                        Warnval = 0
                        Try
                            ' Negative moments are divided by MultR and tracked in MI_L, while
                            ' positive ones are divided by MultL and tracked in MI_R. Example: MI
                            ' = -150 with MultR = 120 gives a ratio of 1.25, which beats MI_L = 0,
                            ' so stage iT and demand 150 are recorded.
                            If (MyW.MI(index, iT) < 0) Then    ' ---- Moment Capacity

                                If MyW.MultR(index, iT) > 0 Then
                                    Warnval = Math.Abs(MyW.MI(index, iT) / MyW.MultR(index, iT))
                                Else : Warnval = 1000
                                End If

                                If MI_L < Warnval Then
                                    MI_LEFT = iT
                                    MI_L = Math.Max(MI_L, Warnval)
                                    mi = Math.Abs(MyW.MI(index, iT))
                                End If

                            ElseIf (MyW.MI(index, iT) > 0) Then

                                If MyW.MultL(index, iT) > 0 Then
                                    Warnval = Math.Abs(MyW.MI(index, iT) / MyW.MultL(index, iT))
                                Else : Warnval = 1000
                                End If

                                If MI_R < Warnval Then
                                    MI_Right = iT
                                    MI_R = Math.Max(MI_R, Warnval)
                                    vi = Math.Abs(MyW.MI(index, iT))
                                End If
                            End If

                            If MyW.MJ(index, iT) <> MyW.MI(index, iT) Then
                                If (MyW.MJ(index, iT) < 0) Then  ' ---- Moment Capacity

                                    If MyW.MultR(index, iT) > 0 Then
                                        Warnval = Math.Abs(MyW.MJ(index, iT) / MyW.MultR(index, iT))
                                    Else : Warnval = 1000
                                    End If

                                    If MI_L < Warnval Then
                                        MI_LEFT = iT
                                        MI_L = Math.Max(MI_L, Warnval)
                                        mi = Math.Abs(MyW.MJ(index, iT))
                                    End If

                                ElseIf (MyW.MJ(index, iT) > 0) Then

                                    If MyW.MultL(index, iT) > 0 Then
                                        Warnval = Math.Abs(MyW.MJ(index, iT) / MyW.MultL(index, iT))
                                    Else : Warnval = 1000
                                    End If

                                    If MI_R < Warnval Then
                                        MI_Right = iT
                                        MI_R = Math.Max(MI_R, Warnval)
                                        vi = Math.Abs(MyW.MJ(index, iT))
                                    End If

                                End If
                            End If
                        Catch ex As Exception

                        End Try

                        'VI - Shear
                        Try
                            ' Shear mirrors the moment checks with its own sign pairing: positive
                            ' shear uses VultR and V_R, negative shear uses VultL and V_L. A
                            ' demand of exactly zero matches neither branch and is never compared.
                            If (MyW.VI(index, iT) > 0) Then ' ---- Shear Capacity
                                If MyW.VultR(index, iT) > 0 Then
                                    Warnval = Math.Abs(MyW.VI(index, iT) / MyW.VultR(index, iT))
                                Else : Warnval = 1000
                                End If

                                If V_R < Warnval Then
                                    VI_Right = iT
                                    V_R = Math.Max(V_R, Warnval)
                                    VJ_R = Math.Abs(MyW.VI(index, iT))
                                End If
                            ElseIf (MyW.VI(index, iT) < 0) Then ' ---- Shear Capacity

                                If MyW.VultL(index, iT) > 0 Then
                                    Warnval = Math.Abs(MyW.VI(index, iT) / MyW.VultL(index, iT))
                                Else : Warnval = 1000
                                End If

                                If V_L < Warnval Then
                                    VI_LEFT = iT
                                    V_L = Math.Max(V_L, Warnval)
                                    VJ_L = Math.Abs(MyW.VI(index, iT))
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                        'VJ - Shear
                        Warnval = 0
                        Try
                            If (MyW.VJ(index, iT) > 0) Then ' ---- Shear Capacity

                                If MyW.VultR(index, iT) > 0 Then
                                    Warnval = Math.Abs(MyW.VJ(index, iT) / MyW.VultR(index, iT))
                                Else : Warnval = 1000
                                End If


                                If V_R < Warnval Then
                                    VI_Right = iT
                                    V_R = Math.Max(V_R, Warnval)
                                    VJ_R = Math.Abs(MyW.VJ(index, iT))
                                End If
                            ElseIf (MyW.VJ(index, iT) < 0) Then

                                If MyW.VultL(index, iT) > 0 Then
                                    Warnval = Math.Abs(MyW.VJ(index, iT) / MyW.VultL(index, iT))
                                Else : Warnval = 1000
                                End If

                                If V_L < Warnval Then
                                    VI_LEFT = iT
                                    V_L = Math.Max(V_L, Warnval)
                                    VJ_L = Math.Abs(MyW.VJ(index, iT))
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                    Next

                    ' Only ratios strictly above 1 raise warnings. The value passed on is the
                    ' absolute demand rounded to three decimals, not the ratio itself.
                    If MI_R > 1 Then
                        i = 88 ' --- MI R

                        STW(i).AddFromStandardWarning(W, STW(i), DS_Index, Windex, MI_Right, iELEM, "", Math.Round(vi, 3), "")

                    End If

                    If MI_L > 1 Then
                        i = 89 ' --- MI L
                        STW(i).AddFromStandardWarning(W, STW(i), DS_Index, Windex, MI_LEFT, iELEM, "", Math.Round(mi, 3), "")
                    End If

                    If V_L > 1 Then
                        i = 90 ' --- VI L
                        STW(i).AddFromStandardWarning(W, STW(i), DS_Index, Windex, VI_LEFT, iELEM, "", Math.Round(VJ_L, 3), "")
                    End If

                    If V_R > 1 Then
                        i = 91 ' --- VI R
                        STW(i).AddFromStandardWarning(W, STW(i), DS_Index, Windex, VI_Right, iELEM, "", Math.Round(VJ_R, 3), "")

                    End If

                End If
            Next


        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' For each active stage where shear reinforcement was checked, raises warnings when the
    ''' minimum shear area is not met, or when the vertical spacing Sv of the first diaphragm of the
    ''' stage's wall section falls outside the allowed limits. The wall section is found through
    ''' WallProperty(iT). Each warning's recommendation is then set to the code limit rounded to
    ''' five decimals.
    ''' </summary>
    Sub Warnings_WallElementReinforcement(ByRef WL As WallElement, ByRef W As List(Of Warning), ByRef STW As List(Of Warning),
                                          ByRef DS_Index As Integer, ByRef iW As Integer, ByRef WSEC() As Wall, iWEL As Integer)

        'REINFORCEMENT
        Dim i As Integer, a As Double
        For iT = 0 To WL.IsActive.GetUpperBound(0)

            If WL.IsActive(iT) Then

                Dim ISEC As Integer = WL.WallProperty(iT)

                If WL.Shear_ReinforcementIsChecked(iT) Then

                    i = 85
                    ' The minimum-area warning is skipped whenever the code minimum is negative.
                    If WL.Shear_MeetsMinArea(iT) = False And WL.Shear_MinShearAreaCode(iT) >= 0 Then
                        STW(i).AddFromStandardWarning(W, STW(i), DS_Index, 0, -1, iW, " (" & (iW + 1) & " Wall)", a,
                                                      " (" & iWEL & " Wall element)")

                        ' The entry at the end of W is treated as the warning just added and
                        ' receives the code minimum area as its recommendation.
                        W(W.Count - 1).Recommend = Math.Round(WL.Shear_MinShearAreaCode(iT), 5)

                    End If

                    ' The two spacing limits are tested only when the overall spacing check
                    ' failed, and a limit of zero or less disables that side. Example: Sv = 0.40
                    ' with Shear_MaxSpaceV = 0.30 raises the maximum-spacing warning with value
                    ' 0.4 and recommendation 0.3.
                    If WL.Shear_MeetsSpacing(iT) = False Then


                        i = 86
                        If (WSEC(ISEC).Diaphragm(0).Sv > WL.Shear_MaxSpaceV(iT)) And WL.Shear_MaxSpaceV(iT) > 0 Then
                            a = Math.Round(WSEC(ISEC).Diaphragm(0).Sv, 5)

                            STW(i).AddFromStandardWarning(W, STW(i), DS_Index, 0, -1, iW, " (" & (iW + 1) & " Wall)", a,
                                                          " (" & iWEL & " Wall element)")
                            W(W.Count - 1).Recommend = Math.Round(WL.Shear_MaxSpaceV(iT), 5)

                        End If

                        i = 87
                        If (WSEC(ISEC).Diaphragm(0).Sv < WL.Shear_MinSpaceV(iT)) And WL.Shear_MinSpaceV(iT) > 0 Then
                            a = Math.Round(WSEC(ISEC).Diaphragm(0).Sv, 5)

                            STW(i).AddFromStandardWarning(W, STW(i), DS_Index, 0, -1, iW, " (" & (iW + 1) & " Wall)", a,
                                                          " (" & iWEL & " Wall element)")
                            W(W.Count - 1).Recommend = Math.Round(WL.Shear_MinSpaceV(iT), 5)

                        End If

                    End If
                End If 'reinforcement checked
            End If 'active at stage
        Next

    End Sub
    ''' <summary>
    ''' For each stage with a calculated slope stability result, copies definition 21 into one
    ''' reused warning, marks it vital, and adds it when the critical rotational factor of safety
    ''' FSrot is below the required value. Any runtime error jumps to EX1, which ends the check for
    ''' all remaining stages.
    ''' </summary>
    Sub Warnings_SlopeStability(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef Windex As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning))
        Dim value As String
        On Error GoTo EX1
        Dim iStage As Integer
        Dim i As Integer
        Dim FSmin As Double = 1
        Dim SwL As New Warning
        i = 21

        ' The loop bound is inclusive, so GetNumberOfStages + 1 stage entries of Staging(0) are
        ' read.
        For iStage = 0 To DS.GetNumberOfStages
            If DS.Staging(0).S(iStage).SlopeStabIsCalculated Then
                SwL.Copy(STW(i), SwL)

                ' FSmin falls back to 1 unless the stage supplies a positive suggested minimum,
                ' which also becomes the recommended value and is quoted in the description.
                ' Example: a suggested minimum of 1.3 with FSrot 1.25 adds a warning with value
                ' 1.25; with no suggestion, 1.25 passes.
                FSmin = 1
                If DS.Staging(0).S(iStage).FSslopeMinSuggested > 0 Then
                    SwL.ValueRec = DS.Staging(0).S(iStage).FSslopeMinSuggested
                    FSmin = DS.Staging(0).S(iStage).FSslopeMinSuggested
                    SwL.Description = "Current Slope FS appears to be smaller than suggested slope FS depends on the conditions examined. Current code may have more than one suggested minimum value of global FS= " & DS.Staging(0).S(iStage).FSslopeMinSuggested
                End If

                SwL.Vital = True

                If DS.Staging(0).S(iStage).SLPcrit.FSrot < FSmin Then
                    SwL.AddFromStandardWarning(W, SwL, DS_Index, 0, iStage, 21, value,
                                               Math.Round(DS.Staging(0).S(iStage).SLPcrit.FSrot, 3), " ")
                End If

            End If
        Next
EX1:
    End Sub
    ''' <summary>
    ''' Raises one warning for every wale beam and stress index whose stress check exceeds 1. The
    ''' warning describes the beam by elevation, x position and support index, and reports the
    ''' absolute stress check rounded to three decimals. Advice is appended to the added warning's
    ''' recommendation, and its recommended value is set to 1, the limit the check compares against.
    ''' </summary>
    Sub Warnings_WaleBeams(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning))
        If DS.WaleBeams.Count <> 0 Then
            Try
                Dim Stages, Ibeam, stressIndex As Integer

                Stages = DS.GetNumberOfStages

                Dim stress As Double
                Dim Str1, Str2 As String
                Dim i As Integer
                For Ibeam = 0 To DS.WaleBeams.Count - 1
                    ' The stress index runs over the bounds of the beam's IsActive array, and the
                    ' same index is passed on as the stage of the warning.
                    For stressIndex = 0 To DS.WaleBeams(Ibeam).IsActive.GetUpperBound(0)
                        If DS.WaleBeams(Ibeam).StressCheck(stressIndex) > 1 Then
                            Str2 = ""
                            Str1 = ""
                            Str1 = "Wale beam at El. " & Math.Round(DS.WaleBeams(Ibeam).z, 3) & DS.ProjectInfo.UnitL & ", x= " & Math.Round(DS.WaleBeams(Ibeam).x, 3)
                            Str1 += ", on support index: " & DS.WaleBeams(Ibeam).Supportindex
                            i = 93 ' --- # of 93 in the .csv files for standard warnings
                            ' Example: a StressCheck of 1.2345 is reported as 1.235, while a value
                            ' of exactly 1.0 adds no warning.
                            stress = Math.Abs(Math.Round(DS.WaleBeams(Ibeam).StressCheck(stressIndex), 3))

                            STW(i).AddFromStandardWarning(W, STW(i), DS_Index, DS.WaleBeams(Ibeam).Wallindex, stressIndex, Ibeam, Str1, stress, Str2)
                            W(W.Count - 1).Recommend &= ". Increase wale section properties, area, moment of inertia or reinforcement."
                            W(W.Count - 1).ValueRec = 1
                        End If
                    Next
                Next

            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Raises at most one warning, and only when a support of type 0, 7 or 5 is steeper than 30
    ''' degrees. The check compares the tangent of the support's absolute angle with the tangent of
    ''' 30, and the first qualifying support's signed angle is passed on. Example: a support at -35
    ''' gives tan 35 ≈ 0.700, which is above tan 30 ≈ 0.577, so -35 is reported.
    ''' </summary>
    Sub Warnings_SupportWallAxial(ByRef DS As DesignSection, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef DS_Index As Integer)
        Dim RecommendWarning As Boolean = False
        Dim SupportTypes As New List(Of Integer) From {0, 7, 5} ' struts and Anchors 
        Dim SupportAngleToWarning As Double = 0
        Try
            Dim maxAngle As Double = 30
            Dim MaxTan As Double = Math.Tan(RAD(maxAngle))
            For Each Support As MOD_Supports.Support In DS.Supports
                If SupportTypes.Contains(Support.Type) AndAlso Math.Tan(Math.Abs(RAD(Support.Angle))) > MaxTan Then
                    SupportAngleToWarning = Support.Angle
                    RecommendWarning = True
                    Exit For
                End If
            Next
            If RecommendWarning = True Then
                Warnings_SupportWallAxialIncline(DS, DS_Index, W, STW, DS.ProjectInfo, SupportAngleToWarning)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds definition 98 with the fixed inclined-support message as both the leading and the
    ''' trailing text. The value is the angle rounded to three decimals followed by " deg".
    ''' </summary>
    Sub Warnings_SupportWallAxialIncline(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef MyI As ProjectInformation,
                                         ByRef val As Double)
        Try
            Dim i As Integer

            i = 98 ' --- # of 98 in the .csv files for standard warnings
            Dim Str1 As String = "Supports are inclined more than 30 degrees from horizontal. Axial loads should be included in wall design"

            STW(i).AddFromStandardWarning(W, STW(i), DS_Index, -1, -1, -1, Str1, Math.Round(val, 3) & " deg", Str1)

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' When VersionRelease is set and RunsDX is positive, sets CalculationState to 2 on every
    ''' calculated design section, clears the 3D frame flag and zeroes the systematic 3D
    ''' IsCalculated array. Both the object and its array are checked for Nothing before the array
    ''' is cleared.
    ''' </summary>
    Sub CheckDeepExcavationStabilityChecks502(ByRef P3 As Project3D_Deep)
        If VersionRelease AndAlso RunsDX > 0 Then
            For Each DS In P3.DesignSections
                If DS.IsCalculated Then
                    DS.CalculationState = 2
                End If
            Next
            P3.Frame3DisCalculated = False
            If Not P3.systematic3d Is Nothing Then
                If Not P3.systematic3d.IsCalculated Is Nothing Then
                    ArraySetVal(P3.systematic3d.IsCalculated, 0)
                End If
            End If
        End If
    End Sub

    Partial Public Class Warning

        ''' <summary>
        ''' BaseID is read from the first tab-separated column of a warning definition line.
        ''' </summary>
        Public BaseID As Integer = -1
        Public Type As Integer = -1
        ' name of warning
        Public Name As String = "N/A"
        Public Subject As String = "N/A"
        ''' <summary>
        ''' SubjectType, AnalysisType and ActionDirection are parsed as numbers from the third,
        ''' fourth and seventh columns. A non-numeric cell stops parsing of the rest of that line.
        ''' </summary>
        Public SubjectType As Double = 0
        Public AnalysisType As Integer = 0

        Public Description As String = "N/A"

        Public Recommend As String = "N/A"

        Public ActionDirection As Double = 0
        ''' <summary>
        ''' MyU is the 1-based unit system that ValueRec is written in; a value below 1 means
        ''' ValueRec is never converted.
        ''' </summary>
        Public MyU As Integer = 0

        ''' <summary>
        ''' ValueRec is held as text, but ModifyUnit multiplies and rounds it. It must therefore
        ''' read as a number whenever MyU is 1 or more and differs from the active unit system.
        ''' </summary>
        Public ValueRec As String = "N/A"

        ''' <summary>
        ''' UnitType selects, case-insensitively, which factor of the unit table ModifyUnit applies:
        ''' DISPLACEMENT, STRESS, DENSITY or LENGTH.
        ''' </summary>
        Public UnitType As String = "N/A"

        Public Comparison As String = "N/A"

        Public ActionLauches As String = "N/A"


        Public DSindex As Integer = 0 ' --- Member of DSindex of the Warning
        Public WLindex As Integer = 0 ' --- WL index of the warning
        Public Index As Integer

        Public StageNo As Integer = 0

        Public Value As String = "N/A"

        Public Critical As Boolean = False
        ''' <summary>
        ''' Vital has no initializer and is read from the last column of a definition line; the
        ''' slope check sets it to true on its copy.
        ''' </summary>
        Public Vital As Boolean

        Public IsResolved As Boolean = False


        ''' <summary>
        ''' Rebuilds W from the Italian table when LanguageN is 1 and from the English table
        ''' otherwise, then converts each recommended value to MyUnits. Errors are caught, so a
        ''' missing or unreadable file leaves W empty or holding only the rows parsed so far.
        ''' </summary>
        Shared Sub LoadWarnings(ByRef LanguageN As Integer, ByRef W As List(Of Warning), ByRef MyUnits As Integer, ByRef U() As ModMain.UnitConversion)

            Dim FileName As String = ModMain.ParentDirectory & "TXTdata\Warnings\"
            W = New List(Of Warning)

            If LanguageN = 1 Then
                FileName &= "Warnings_Tab_ITA.txt"
            Else
                FileName &= "Warnings_Tab_English.txt"
            End If

            Dim index As Integer
            Dim i, LastUsed As Integer
            Dim F As Integer = 115
            Dim Baselines() As String
            Try
                ' File number 115 is closed first, in case an earlier run left it open, so that
                ' FileOpen can reuse it.
                Try : FileClose(F) : Catch : End Try  ' --- Hosting file 

                FileOpen(F, FileName, OpenMode.Input)
                LastUsed = -1
                Do While Not EOF(F)
                    LastUsed += 1
                    ReDim Preserve Baselines(LastUsed)
                    ' A tab is appended to every line so the last column also ends in a tab, which
                    ' GetWarningFromLine needs in order to find where that column ends.
                    Baselines(LastUsed) = LineInput(F) & vbTab
                Loop

                ' Starting at 1 skips the first line of the file, so a file of n lines yields n -
                ' 1 warnings.
                For i = 1 To LastUsed
                    index = i - 1

                    Dim Wtemp As New Warning
                    Wtemp.GetWarningFromLine(Baselines(i), Wtemp)
                    W.Add(Wtemp)

                Next

                'nowMofifies the units
                MofifyUnitsForAll(W, MyUnits, U)

            Catch ex As Exception

            End Try
            Try : FileClose(F) : Catch : End Try  ' --- Hosting file 
        End Sub

        ''' <summary>
        ''' Splits one line into columns by moving a cursor, Nest, from tab to tab. The columns are
        ''' read in the order BaseID, Subject, SubjectType, AnalysisType, Description, Recommend,
        ''' ActionDirection, MyU, ValueRec, UnitType, Comparison, ActionLauches, Vital. Example: for
        ''' a line starting with 7, a tab and Wall, BaseID becomes 7 and Nest moves to 2. A missing
        ''' tab makes IndexOf return -1, so Substring throws. The exception is swallowed, so earlier
        ''' fields keep their parsed values and later ones keep their defaults.
        ''' </summary>
        Private Sub GetWarningFromLine(ByRef e As String, ByRef W As Warning)
            Dim Nest As Integer
            Dim w1 As Integer
            Dim tab As String = vbTab
            Dim Words As String
            Try

                ' --- Reads and validate all the information from the ending.

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.BaseID = CInt(Words)
                Nest += Words.Length + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.Subject = Words
                Nest += Words.Length + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.SubjectType = CDbl(Words)
                Nest += Words.Length + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.AnalysisType = CInt(Words)
                Nest += Words.Length + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.Description = Words
                Nest += Words.Length + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.Recommend = Words
                Nest += CInt(Words.Length) + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.ActionDirection = CDbl(Words)
                Nest += CInt(Words.Length) + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.MyU = CInt(Words)
                Nest += CInt(Words.Length) + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                ModMain.Smart_DecimalStringReplace(Words, ".")
                W.ValueRec = Words
                Nest += CInt(Words.Length) + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.UnitType = Words
                Nest += CInt(Words.Length) + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.Comparison = Words
                Nest += CInt(Words.Length) + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.ActionLauches = Words
                Nest += CInt(Words.Length) + 1

                w1 = e.IndexOf(tab, Nest)
                Words = e.Substring(Nest, w1 - Nest)
                W.Vital = CBool(Words)
                Nest += CInt(Words.Length) + 1
            Catch ex As Exception

            End Try
        End Sub

        ' --- Here to modify units of the warnings
        Sub ModifyUnit(ByRef W As Warning, ByRef MyU As Integer, ByRef U() As ModMain.UnitConversion)
            ' Converts ValueRec only when the warning has a unit system that differs from MyU. The
            ' factor is the source entry of U divided by the target entry, both indexed from 1,
            ' and the result is rounded with the target system's rounding digits (one decimal for
            ' LENGTH). Example: with U(0).L = 1 and U(1).L = 0.5, a LENGTH value of 2 written in
            ' system 1 becomes 4 in system 2.
            If W.MyU >= 1 Then
                If W.MyU <> MyU Then
                    Dim ChangeUnits As Double, DX_Rnd As Integer
                    Select Case W.UnitType.ToUpper
                        Case "DISPLACEMENT"

                            ChangeUnits = U(W.MyU - 1).Dx / U(MyU - 1).Dx
                            DX_Rnd = U(MyU - 1).rDx


                        Case "STRESS"

                            ChangeUnits = U(W.MyU - 1).S / U(MyU - 1).S
                            DX_Rnd = U(MyU - 1).rS

                        Case "DENSITY"

                            ChangeUnits = U(W.MyU - 1).g / U(MyU - 1).g
                            DX_Rnd = U(MyU - 1).rD


                        Case "LENGTH"

                            ChangeUnits = U(W.MyU - 1).L / U(MyU - 1).L
                            DX_Rnd = 1

                    End Select

                    W.ValueRec *= ChangeUnits
                    W.ValueRec = Math.Round(CDbl(W.ValueRec), DX_Rnd)

                End If
            End If


        End Sub

        Shared Sub MofifyUnitsForAll(ByRef W As List(Of Warning), ByRef MyUnit As Integer, ByRef U() As ModMain.UnitConversion)

            Try
                ' Each warning is converted in place; an exception stops conversion of the rest of
                ' the list.
                For i = 0 To W.Count - 1
                    W(i).ModifyUnit(W(i), MyUnit, U)

                Next

            Catch ex As Exception

            End Try

        End Sub

    End Class


End Module
