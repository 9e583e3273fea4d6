' Compares design-section and stage values against a list of standard warnings, STW, and appends
' the matching warnings to W. Each check reads a value, looks up a fixed STW position, and asks
' that warning's CompareToValue whether the value triggers it. If so, AddFromStandardWarning
' appends an entry tagged with DS_Index, a wall index, a stage range and label text. Wall 0 reads
' Staging(0), and wall 1 reads Staging(1) only when DS.UseRightWall is set. STW must hold an entry
' at each position used, up to 99, or the list indexer throws.
Partial Module MOD_Warnings


    ''' <summary>
    ''' For each stage, measures the vertical spread between three heights: the last SurfaceL point,
    ''' the first SurfaceR point and the wall top. The spread is the largest minus the smallest; for
    ''' example, heights 10, 4 and 12 give 12 - 4 = 8. Warning 25 is checked with that spread only
    ''' when no support tied to that wall is active in the stage.
    ''' </summary>
    Public Sub Warnings_Cantilever(ByRef DS As MOD_DesignSection.DesignSection, ByRef W As List(Of MOD_Warnings.Warning), ByRef STW As List(Of MOD_Warnings.Warning), ByRef DS_Index As Integer)
        Dim SN1 As Double
        Dim SN2 As Double
        Dim SN As Double
        Dim LC As Integer
        Dim TempVal As Double


        Dim I As Integer
        Dim J As Integer
        Dim NB As Integer

        ' An empty Supports list gives NB = -1, so the search loops do nothing and warning 25 is
        ' always checked.
        NB = DS.Supports.Count - 1

        Try

            ' The bound is inclusive, so each wall's S array needs entries for indices 0 through
            ' GetNumberOfStages.
            For I = 0 To DS.GetNumberOfStages

                LC = DS.Staging(0).S(I).SurfaceL.GetUpperBound(0)
                SN1 = Math.Min(DS.Staging(0).S(I).SurfaceL(LC).Y, DS.Staging(0).S(I).SurfaceR(0).Y)
                SN1 = Math.Min(SN1, DS.Staging(0).MyWall.Top)
                SN2 = Math.Max(DS.Staging(0).S(I).SurfaceL(LC).Y, DS.Staging(0).S(I).SurfaceR(0).Y)
                SN2 = Math.Max(SN2, DS.Staging(0).MyWall.Top)
                SN = SN2 - SN1
                SN = Math.Max(SN, 0.0)

                'determine if there's an anchor line on the left wall
                '   that would check if its anchor is above the surface

                For J = 0 To NB
                    ' Or evaluates both sides, and a support whose start or end lies on wall 0
                    ' counts as anchoring it.
                    If DS.Supports(J).WallIndex = 0 Or DS.Supports(J).WallIndexEnd = 0 Then
                        If DS.Supports(J).IsActive(I) Then
                            ' Jumps past the warning but still falls into the right-wall block,
                            ' because the label sits before it.
                            GoTo FoundAnchor1
                        End If
                    End If
                Next
                TempVal = SN
                ' J is reused as the STW position once the support search is over.
                J = 25
                If STW(J).CompareToValue(STW(J), TempVal) Then
                    Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, 0, I, I, "", TempVal, " (1st wall)")
                End If

FoundAnchor1:
                ' The right wall repeats the same measurement and support search using Staging(1)
                ' and wall index 1.
                If DS.UseRightWall = True Then

                    SN1 = Math.Min(DS.Staging(1).S(I).SurfaceL(LC).Y, DS.Staging(1).S(I).SurfaceR(0).Y)
                    SN1 = Math.Min(SN1, DS.Staging(1).MyWall.Top)
                    SN2 = Math.Max(DS.Staging(1).S(I).SurfaceL(LC).Y, DS.Staging(1).S(I).SurfaceR(0).Y)
                    SN2 = Math.Max(SN2, DS.Staging(1).MyWall.Top)
                    SN = SN2 - SN1
                    SN = Math.Max(SN, 0.0)

                    For J = 0 To NB
                        If DS.Supports(J).WallIndex = 1 Or DS.Supports(J).WallIndexEnd = 1 Then
                            If DS.Supports(J).IsActive(I) Then
                                GoTo FoundAnchor2
                            End If
                        End If
                    Next
                    TempVal = SN
                    J = 25
                    If STW(J).CompareToValue(STW(J), TempVal) Then
                        Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, 1, I, I, " (Right Wall)", TempVal, " (2nd wall)")
                    End If
FoundAnchor2:
                End If

            Next

        Catch ex As Exception

        End Try

    End Sub



    Public Sub Warnings_WallFriction(ByRef DS As MOD_DesignSection.DesignSection, ByRef W As List(Of MOD_Warnings.Warning), ByRef STW As List(Of MOD_Warnings.Warning), ByRef DS_Index As Integer)
        Dim I As Integer
        Dim WI As Integer
        Dim SV As Double 'stage value
        Dim FoundF1 As Boolean
        Dim FoundF2 As Boolean

        ' These flags make the per-stage loops repeat a warning only when it fired for that same
        ' wall.
        FoundF1 = False
        FoundF2 = False

        'WARNING #17 - Wall Friction Angle
        Select Case DS.Staging(0).MyWall.DFrictionType
            Case 1
                If DS.Staging(0).MyWall.DFRP <> 0.0 Then
                    SV = DS.Staging(0).MyWall.DFRP
                    WI = 17
                    If STW(WI).CompareToValue(STW(WI), SV) Then
                        I = WI
                        ' The stage range here is -1 to 0 rather than a stage number, unlike the
                        ' per-stage entries added in the loop below.
                        Call STW(WI).AddFromStandardWarning(W, STW(WI), DS_Index, 0, -1, 0, " (1st Wall)", SV, " (1st Wall)")
                        FoundF1 = True
                    End If
                End If
            Case 2
                If DS.Staging(0).MyWall.DFR <> 0.0 Then
                    SV = DS.Staging(0).MyWall.DFR
                    WI = 18
                    If STW(WI).CompareToValue(STW(WI), SV) Then
                        I = WI
                        Call STW(WI).AddFromStandardWarning(W, STW(WI), DS_Index, 0, -1, 0, " (Left Wall)", SV, " (1st Wall)")
                        FoundF1 = True
                    End If
                End If
            Case Else
                'do nothing
        End Select

        'Passive Wall Friction
        'For 1st WALL
        For WI = 0 To DS.GetNumberOfStages

            ' And evaluates both operands, so S(WI) is read even when FoundF1 is False.
            If DS.Staging(0).S(WI).UseWallFRP = True And FoundF1 = True Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, 0, WI, WI, " (Passive Wall Friction Left Wall)", SV, " (1st Wall)")
            End If

        Next

        'WARNING #17 - Wall Friction Angle
        'For 2nd WALL
        If DS.UseRightWall = True Then
            ' FoundF2 is kept separately, so a friction warning on the left wall alone never adds
            ' per-stage entries for the right wall.
            Select Case DS.Staging(1).MyWall.DFrictionType
                Case 1
                    If DS.Staging(1).MyWall.DFRP <> 0.0 Then
                        SV = DS.Staging(1).MyWall.DFRP
                        WI = 17
                        If STW(WI).CompareToValue(STW(WI), SV) Then
                            Call STW(WI).AddFromStandardWarning(W, STW(WI), DS_Index, 1, -1, 1, " (Right Wall)", SV, " (Right Wall)")
                            FoundF2 = True
                            I = WI
                        End If
                    End If
                Case 2
                    If DS.Staging(1).MyWall.DFR <> 0.0 Then
                        SV = DS.Staging(1).MyWall.DFR
                        WI = 18
                        If STW(WI).CompareToValue(STW(WI), SV) Then
                            I = 18
                            Call STW(WI).AddFromStandardWarning(W, STW(WI), DS_Index, 1, -1, 1, " (Right Wall)", SV, " (Right Wall)")
                            FoundF2 = True
                        End If
                    End If
                Case Else
                    'do nothing
            End Select
            'Passive Wall Friction
            'for all stages
            For WI = 0 To DS.GetNumberOfStages
                If DS.Staging(1).S(WI).UseWallFRP = True And FoundF2 = True Then
                    Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, 1, WI, WI, " (Passive Wall Friction Right Wall)", SV, " (Right Wall)")
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Checks a single stage ST. The drive pressure method picks one group of checks, and methods 4
    ''' and below-listed others differ as follows: 3 and 6 compare coefficient multipliers, 1 adds
    ''' warning 61, and any method other than 4 runs the anchor search. Further checks follow for
    ''' the below-grade distribution, the resist method and the wall beam analysis type.
    ''' </summary>
    Public Sub Warnings_ClassicalAssumptions(ByRef MyN As Integer, ByRef ST As MOD_StageClass.Stage, ByRef W As List(Of MOD_Warnings.Warning), ByRef STW As List(Of MOD_Warnings.Warning), ByRef DS_Index As Integer, ByRef Windex As Integer, ByRef DS As MOD_DesignSection.DesignSection)

        Dim I As Integer
        Dim J As Integer
        Dim NB As Integer

        Dim TempVec As Object
        Dim TempCheck As Boolean
        Dim TempStringStart As String
        Dim NoAnchorCheck As Boolean

        ' The label marks Windex 0 as left, 1 as right, any negative value as both walls, and any
        ' other value by its number, for example " (wall 2)".
        If Windex = 0 Then
            TempStringStart = " (left wall)"
        ElseIf Windex = 1 Then
            TempStringStart = " (right wall)"
        ElseIf Windex < 0 Then
            TempStringStart = " (both walls)"
        Else
            TempStringStart = " (wall " & Windex & ")"
        End If


        If ST.Drive_PressureMethod = 3 Then 'Active Rigid

            'WARNING #53 - Use no noassurface multiplier
            I = 53
            ' TempVec is an Object, so CompareToValue receives a boxed Double in some checks and a
            ' String in others.
            TempVec = ST.Drive_Ka_Mult
            TempCheck = STW(I).CompareToValue(STW(I), TempVec)
            If TempCheck Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If

            'WARNING #54 - Active Rigid Ka Guidance
            I = 54
            TempVec = ST.Drive_Ka_Mult
            TempCheck = STW(I).CompareToValue(STW(I), TempVec)
            If TempCheck Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If

            'WARNING #55 - Use no noassurface multiplier for triangular
            I = 55
            TempVec = ST.Drive_Ka_Htri
            TempCheck = STW(I).CompareToValue(STW(I), TempVec)
            If TempCheck Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If

            'WARNING #56 - Active Rigid Ka Triangular Top Guidance
            I = 56
            TempVec = ST.Drive_Ka_HtriBot
            TempCheck = STW(I).CompareToValue(STW(I), TempVec)
            If TempCheck Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If


            'WARNING #59 - Active Rigid Ka Triangular Bottom Guidance
            I = 59
            TempVec = ST.Drive_Ka_HtriBot
            TempCheck = STW(I).CompareToValue(STW(I), TempVec)
            If TempCheck Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If

        ElseIf ST.Drive_PressureMethod = 6 Then 'Critical Network Method

            'WARNING #57 - Critical Network Use no noassurface multiplier
            I = 57
            TempVec = ST.Drive_Ka_Mult
            TempCheck = STW(I).CompareToValue(STW(I), TempVec)
            If TempCheck Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If

            'WARNING #58 - Nominal Multiplier
            I = 58
            TempVec = ST.Drive_Ka_Mult
            TempCheck = STW(I).CompareToValue(STW(I), TempVec)
            If TempCheck Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If

            'WARNING #59 - Critical Network Pull all from works
            If ST.Use50PerCentLimitStiffProfiles = False Then
                ' Warning 59 is added without a comparison whenever the 50 percent limit option is
                ' off, with a value of 0.
                TempVec = 0
                I = 59
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If


        ElseIf ST.Drive_PressureMethod = 1 Then 'At-Rest and Working Stress Method  AASHTO 5.8.3

            'WARNING - Ok Assumption since consistent with guidance
            I = 61
            TempVec = "Ko"
            ' Warning 61 is added without a comparison whenever the method is 1.
            Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)

        ElseIf ST.Drive_PressureMethod <> 4 Then 'Active / User Defined Coefficient

            'determine if there's an anchor line on the left wall
            Try
                ' If Supports cannot be counted, the exception is caught and NB = -1 skips the
                ' search.
                NB = DS.Supports.Count - 1
            Catch ex As Exception
                NB = -1
            End Try
            If NB >= 0 Then
                For J = 0 To NB
                    If DS.Supports(J).WallIndex = 0 Or DS.Supports(J).WallIndexEnd = 0 Then
                        If DS.Supports(J).IsActive(I) Then
                            NoAnchorCheck = True
                            ' Leaves the search at the first match and jumps past the warning 60
                            ' block.
                            GoTo FoundAnchor1
                        End If
                    End If
                Next
            Else
                NoAnchorCheck = False
            End If
            If NoAnchorCheck = True Then
                'WARNING #60 - Active No Anchor Line Present:
                I = 60
                TempVec = "Ka"
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If
FoundAnchor1:
        End If

        ' Warning 62 is added without a comparison whenever the below-grade distribution type is
        ' 1.
        If ST.DriveType_PressuresBelowGrade = 1 Then '"Assume a triangular distribution starting at the water"

            'WARNING - Conservative load condition, triangular distributino is implied by fill height measured along the wall.
            I = 62
            TempVec = "Potentially Unsafe"
            Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)

        End If

        'Additional checks based on stage type:

        If ST.Resist_PressureMethod = 2 Then 'T&Y Ko, -1 user defined multiplier

            '#63 
            I = 63
            ' Method 2 compares Resist_Ko_M against warning 63, and method 3 compares Resist_KpDIV
            ' against warning 64.
            TempVec = ST.Resist_Ko_M
            TempCheck = STW(I).CompareToValue(STW(I), TempVec)
            If TempCheck Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If

        ElseIf ST.Resist_PressureMethod = 3 Then 'T&Y Kp, -1 reduction factor

            '#64 
            I = 64
            TempVec = ST.Resist_KpDIV
            TempCheck = STW(I).CompareToValue(STW(I), TempVec)
            If TempCheck Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)
            End If

        End If

        'strip shear

        If ST.WallBeamAnalysisType = 1 Or ST.WallBeamAnalysisType = 4 Then 'we are doing a classical analysis with Strip Shear

            '#99
            I = 99
            ' Warning 99 is added for analysis types 1 and 4, passing whatever value TempVec holds
            ' from the last step that set it.
            Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVec, TempStringStart)

        End If




    End Sub
    ''' <summary>
    ''' Runs only when the stage's water mode is 1. Compares the absolute gap between Water.Z and
    ''' Water.Zexc against warning 65; for example, Z = 5 and Zexc = 2 give 3. ST is the stage list,
    ''' indexed here by MyN.
    ''' </summary>
    Public Sub Warnings_WaterChecks(ByRef MyN As Integer, ByRef ST As List(Of MOD_StageClass.Stage), ByRef W As List(Of MOD_Warnings.Warning), ByRef STW As List(Of MOD_Warnings.Warning), ByRef DS_Index As Integer, ByRef Windex As Integer)


        Dim I As Integer
        Dim TempVal As Double
        Dim V As Double
        Dim TempStringStart As String


        If ST(MyN).Water.Mode = 1 Then

            ' The wall label follows the same rule as in Warnings_ClassicalAssumptions for 0, 1
            ' and negative indices.
            If Windex = 0 Then
                TempStringStart = " (left wall)"
            ElseIf Windex = 1 Then
                TempStringStart = " (right wall)"
            ElseIf Windex < 0 Then
                TempStringStart = " (both walls)"
            End If

            V = Math.Abs(ST(MyN).Water.Z - ST(MyN).Water.Zexc)
            I = 65
            TempVal = V
            If STW(I).CompareToValue(STW(I), TempVal) Then
                Call STW(I).AddFromStandardWarning(W, STW(I), DS_Index, Windex, MyN, MyN, TempStringStart, TempVal, TempStringStart)
            End If


        End If


    End Sub
End Module
