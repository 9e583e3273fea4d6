' Turns one design section's computed results into warnings. It checks support forces against
' allowable and ultimate capacities, the groundwater-flow safety factor, basal stability per wall
' and per method, and wall shear reinforcement; it also totals warnings across sections. Each
' check picks a template from STW by a fixed index and passes it to AddFromStandardWarning with
' the output list W, then often extends the Recommend text of the last entry in W.
' Warnings_BasalStability hands each basal method to AddBasalFSWarningFromRequirements, and both
' use template 20 with Comparison set to -1. Most routines swallow exceptions, so a failure
' partway through keeps the warnings already added and skips the rest.
Partial Module MOD_Warnings
    ''' <summary>
    ''' Scans every support at every stage index from 0 up to and including GetNumberOfStages. A
    ''' support is examined only when its StressCheck exceeds 1.0. Any exception ends the scan
    ''' silently, and warnings added before it remain in W.
    ''' </summary>
    Public Sub Warnings_SupportResults(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef P3 As Project3D_Deep)
        Try
            Dim NoOfST As Integer = DS.GetNumberOfStages()
            Dim I1 As Integer
            Dim value As Double
            Dim AdditionalInfo As String
            Dim support_name As String
            Dim IsCheckingPallGEO As Boolean
            Dim IsTemp As Boolean
            For i = 0 To DS.Supports.Count - 1
                ' The upper bound is inclusive, so a result of 3 visits stages 0, 1, 2 and 3.
                For I_st = 0 To NoOfST
                    '-----------------------------------------------
                    If DS.Supports(i).StressCheck(I_st) > 1.0 Then
                        ' Flags and label are reset for each support and stage, so a previous
                        ' support's type cannot leak into this one; support_name stays empty
                        ' throughout.
                        AdditionalInfo = ""
                        support_name = ""
                        IsCheckingPallGEO = False
                        IsTemp = False

                        ' Types 0 to 3 are flagged for the structural check below. Type 4, or any
                        ' other value, sets neither flag, so it produces no warning even when
                        ' overstressed.
                        Select Case DS.Supports(i).Type
                            Case 0 'tieback
                                IsTemp = True
                                ' The geotechnical check and the elevation label apply only to a
                                ' tieback that lacks a start or end wall index. A tieback with
                                ' both indices gets the structural check with an empty label.
                                If Not (DS.Supports(i).WallIndex >= 0 And DS.Supports(i).WallIndexEnd >= 0) Then
                                    IsCheckingPallGEO = True
                                    ' Elevation is rounded to 3 decimals and followed by the
                                    ' project length unit, e.g. Z = 12.34567 gives " Tieback @ EL.
                                    ' 12.346 m" when UnitL is "m".
                                    AdditionalInfo = " Tieback @ EL. " & Math.Round(DS.Supports(i).Z, 3) & " " & P3.GeneralInfo.UnitL
                                End If
                            Case 1 'strut
                                IsTemp = True
                                AdditionalInfo = " Strut @ EL. " & Math.Round(DS.Supports(i).Z, 3) & " " & P3.GeneralInfo.UnitL
                            Case 2 'Raker
                                IsTemp = True
                                AdditionalInfo = " Raker @ EL. " & Math.Round(DS.Supports(i).Z, 3) & " " & P3.GeneralInfo.UnitL
                            Case 3 'slab
                                IsTemp = True
                                AdditionalInfo = " Slab @ EL. " & Math.Round(DS.Supports(i).Z, 3) & " " & P3.GeneralInfo.UnitL
                            Case 4 'walllevel
                        End Select
                        '----------------------------------------------------
                        If IsCheckingPallGEO Then
                            ' Exceeding the ultimate geotechnical capacity uses template 7.
                            ' Because it is checked first, the allowable-band template 9 below is
                            ' never also raised for the same stage.
                            If Math.Abs(DS.Supports(i).Fx(I_st)) > DS.Supports(i).PultGEO(I_st) Then
                                I1 = 7
                                value = Math.Abs(Math.Round(DS.Supports(i).Fx(I_st), 3))
                                STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, DS.Supports(i).WallIndex, I_st, i, support_name, value, AdditionalInfo)
                                ' Appends to the last entry of W, relying on the call just above
                                ' having added it.
                                W(W.Count - 1).Recommend += ". PallGEO= " & Math.Round(DS.Supports(i).PallGEO(I_st), 3) & " " & P3.GeneralInfo.UnitF
                            ElseIf Math.Abs(DS.Supports(i).Fx(I_st)) > DS.Supports(i).PallGEO(I_st) And Math.Abs(DS.Supports(i).Fx(I_st)) <= DS.Supports(i).PultGEO(I_st) Then
                                I1 = 9
                                value = Math.Abs(Math.Round(DS.Supports(i).Fx(I_st), 3))
                                STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, DS.Supports(i).WallIndex, I_st, i, support_name, value, AdditionalInfo)
                                W(W.Count - 1).Recommend += ". PallGEO= " & Math.Round(DS.Supports(i).PallGEO(I_st), 3)
                            End If
                        End If

                        '----------------------------------------------------
                        If IsTemp Then
                            ' Example: Fx = -120, PallSTR = 100, PultSTR = 150. |Fx| = 120 is not
                            ' above 150, so this branch is skipped. It is above 100, so the next
                            ' branch raises template 8 with value 120.
                            If Math.Abs(DS.Supports(i).Fx(I_st)) > DS.Supports(i).PultSTR(I_st) Then
                                I1 = 6
                                value = Math.Abs(Math.Round(DS.Supports(i).Fx(I_st), 3))
                                STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, DS.Supports(i).WallIndex, I_st, i, support_name, value, AdditionalInfo)
                                W(W.Count - 1).Recommend += ". PallSTR= " & Math.Round(DS.Supports(i).PallSTR(I_st), 3) & " " & P3.GeneralInfo.UnitF
                            ElseIf Math.Abs(DS.Supports(i).Fx(I_st)) > DS.Supports(i).PallSTR(I_st) And Math.Abs(DS.Supports(i).Fx(I_st)) <= DS.Supports(i).PultSTR(I_st) Then
                                I1 = 8
                                value = Math.Abs(Math.Round(DS.Supports(i).Fx(I_st), 3))
                                STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, DS.Supports(i).WallIndex, I_st, i, support_name, value, AdditionalInfo)
                                W(W.Count - 1).Recommend += ". PallSTR= " & Math.Round(DS.Supports(i).PallSTR(I_st), 3) & " " & P3.GeneralInfo.UnitF
                            End If
                            '----------------------------------------------------
                            If DS.Supports(i).Type = 3 Then
                                'SLAB
                                I1 = 6
                                ' A slab gets a further template-6 warning whose value is the
                                ' stress ratio itself, not the force. It is added in addition to
                                ' any force warning above.
                                value = Math.Abs(Math.Round(DS.Supports(i).StressCheck(I_st), 3))
                                STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, DS.Supports(i).WallIndex, I_st, i, support_name, value, AdditionalInfo)
                                W(W.Count - 1).Recommend += ". Moment reinforcement may have to be increased"
                            End If
                        End If
                    End If
                Next

            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' For each stage whose water mode is 3, finds the smallest positive safety factor among active
    ''' pore-pressure grid cells. That minimum is compared with template 16.
    ''' </summary>
    Public Sub Warnings_GroundWaterFlow(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning))
        Dim NoOfST As Integer
        Dim i As Integer
        Dim I_st As Integer
        Dim I1 As Integer
        Dim value As Double
        ' 1000 is the starting minimum. If no active cell has a positive FS, the value 1000 is
        ' what gets compared.
        Dim min_FS As Double = 1000.0
        Try
            NoOfST = DS.GetNumberOfStages()
            For I_st = 0 To NoOfST
                min_FS = 1000.0
                If DS.Staging(0).S(I_st).Water.Mode = 3 Then
                    Try
                        ' The grid is two-dimensional; both bounds come from the array itself, so
                        ' any grid size is walked fully.
                        For j = 0 To DS.Staging(0).S(I_st).Pwp.GetUpperBound(0)
                            For i = 0 To DS.Staging(0).S(I_st).Pwp.GetUpperBound(1)
                                ' Inactive cells and cells with FS of zero or below are ignored.
                                ' Values 1.8, 0.0 and 1.2 give a minimum of 1.2.
                                If DS.Staging(0).S(I_st).Pwp(j, i).IsActive And DS.Staging(0).S(I_st).Pwp(j, i).FS > 0.0 Then
                                    min_FS = Math.Min(DS.Staging(0).S(I_st).Pwp(j, i).FS, min_FS)
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ' If the grid cannot be read, the minimum is forced to 1.0 so the
                        ' comparison still runs for this stage.
                        min_FS = 1.0
                    End Try
                    I1 = 16
                    value = min_FS
                    If STW(I1).CompareToValue(STW(I1), value) Then
                        ' No wall index is tied to this warning (-1); the stage index is passed in
                        ' both index slots.
                        STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, -1, I_st, I_st, "", value, "")
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' For each stage, finds the lower overall basal safety factor of the first wall (Staging(0))
    ''' and, when present, the right wall (Staging(1)). It warns once against the required value,
    ''' then warns per basal method for each wall.
    ''' </summary>
    Public Sub Warnings_BasalStability(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning))
        Dim I1 As Integer
        Dim i As Integer
        Dim I_st As Integer
        Dim var_W1, var_W2, min_FS As Double
        Dim maxWall As Integer = -1
        Dim IsTrue As Boolean
        Dim WallIdentity As String
        Try
            For I_st = 0 To DS.GetNumberOfStages()
                IsTrue = False
                ' A wall's factor counts only when basal FS is both requested and already
                ' calculated for that stage.
                If DS.Staging(0).S(I_st).Calculate_BasalFS And DS.Staging(0).S(I_st).FS_BasalIsCalculated Then
                    var_W1 = DS.Staging(0).S(I_st).FS_BasalStability
                    IsTrue = True
                Else
                    ' -2.0 marks a wall with no usable factor; only values above it take part in
                    ' the minimum below.
                    var_W1 = -2.0
                End If
                var_W2 = -2.0
                If DS.UseRightWall Then
                    If DS.Staging(1).S(I_st).Calculate_BasalFS And DS.Staging(1).S(I_st).FS_BasalIsCalculated Then
                        IsTrue = True
                        var_W2 = DS.Staging(1).S(I_st).FS_BasalStability
                    Else
                        var_W2 = -2.0
                    End If
                End If

                ' Example: first wall 1.4 and right wall 1.1 give min_FS 1.1 and maxWall 1,
                ' labelled " Right wall". With equal values the first wall is kept, because the
                ' swap needs a strictly smaller right-wall value.
                If IsTrue Then
                    If var_W1 > -2.0 Then
                        min_FS = var_W1
                        maxWall = 0
                    End If
                    If var_W2 > -2.0 Then
                        If var_W1 > -2.0 Then
                            If var_W2 < var_W1 Then
                                maxWall = 1
                                min_FS = var_W2
                            End If
                        Else
                            min_FS = var_W2
                            maxWall = 1
                        End If
                    End If
                    '------------------------------------------------------------------
                    If IsTrue Then
                        I1 = 20
                        ' Comparison is set on the shared template before every comparison, since
                        ' AddBasalFSWarningFromRequirements uses the same template 20.
                        STW(I1).Comparison = -1
                        ' The required value always comes from the first wall's stage, even when
                        ' the right wall supplies the minimum.
                        If STW(I1).CompareToValue(STW(I1), min_FS, DS.Staging(0).S(I_st).ToeFS_required.FS_Basal) Then
                            WallIdentity = " 1st wall"
                            If maxWall = 1 Then WallIdentity = " Right wall"
                            STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, maxWall, I_st, I_st, "", min_FS, WallIdentity, DS.Staging(0).S(I_st).ToeFS_required.FS_Basal)
                        End If
                        ' Per-method checks run for the first wall and then the right wall, each
                        ' against its own stage's requirements.
                        If DS.Staging(0).S(I_st).BasalFS_Methods.Count >= 1 Then
                            For i = 0 To DS.Staging(0).S(I_st).BasalFS_Methods.Count - 1
                                AddBasalFSWarningFromRequirements(W, STW, DS.Staging(0).S(I_st), DS.Staging(0).S(I_st).BasalFS_Methods(i), 0, I_st, DS_Index)
                            Next
                        End If
                        If DS.UseRightWall Then
                            If DS.Staging(1).S(I_st).BasalFS_Methods.Count >= 1 Then
                                For i = 0 To DS.Staging(1).S(I_st).BasalFS_Methods.Count - 1
                                    AddBasalFSWarningFromRequirements(W, STW, DS.Staging(1).S(I_st), DS.Staging(1).S(I_st).BasalFS_Methods(i), 1, I_st, DS_Index)
                                Next
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Picks the label and required safety factor for one basal method from its equation code: 0
    ''' standard, 1 Prandtl CN, 2 circular, 3 Prandtl. It warns through template 20 when the
    ''' method's FSbasal fails the comparison.
    ''' </summary>
    Public Sub AddBasalFSWarningFromRequirements(ByRef W As List(Of Warning), ByRef STW As List(Of Warning),
                                                 ByRef MyST As Stage, ByRef MyBasalFSmethod As BasalFSmethod,
                                                 ByRef nW As Integer, ByRef i1 As Integer, ByRef DS_Index As Integer)
        Dim value As Double = -1.0
        Dim MethodIdentity As String
        Dim WallIdentity As String = " 1st wall"
        ' nW is the wall index: 1 means the right wall, and any other value is treated as the
        ' first wall.
        If nW = 1 Then WallIdentity = " Right wall"
        Dim I2 As Integer = 20
        STW(I2).Comparison = -1
        Dim currentVal = MyBasalFSmethod.FSbasal
        Dim reqVal As FS_option
        Select Case MyBasalFSmethod.BasalFS_equation
            Case 0
                MethodIdentity = "Basal standard"
                ' value is computed from ToeFSvalWarning, but the comparison and the warning below
                ' use currentVal and reqVal.
                value = MyST.ToeFSvalWarning(MyST.ToeFS_required.FS_Basal, value)
                reqVal = MyST.ToeFS_required.FS_Basal
            Case 3
                MethodIdentity = "Basal Prandtl"
                value = MyST.ToeFSvalWarning(MyST.ToeFS_required.FS_Basal_Prandtl, value)
                reqVal = MyST.ToeFS_required.FS_Basal_Prandtl
            Case 1
                MethodIdentity = "Basal Prandtl CN"
                value = MyST.ToeFSvalWarning(MyST.ToeFS_required.FS_Basal_PrandtlCN, value)
                reqVal = MyST.ToeFS_required.FS_Basal_PrandtlCN
            Case 2
                MethodIdentity = "Basal circular"
                value = MyST.ToeFSvalWarning(MyST.ToeFS_required.FS_Basal_Circular, value)
                reqVal = MyST.ToeFS_required.FS_Basal_Circular
        End Select
        ' The method's own FSbasal is tested against the requirement chosen above, using the
        ' Comparison mode set at the top.
        If STW(I2).CompareToValue(STW(I2), currentVal, reqVal) Then
            ' The stage index i1 fills both index slots, and the label reads e.g. ", Basal Prandtl
            ' Right wall".
            STW(I2).AddFromStandardWarning(W, STW(I2), DS_Index, nW, i1, i1, "", currentVal, ", " & MethodIdentity & " " & WallIdentity, reqVal)
        End If
    End Sub
    ''' <summary>
    ''' Totals warnings over all design sections, counting only those marked calculated. Counts of
    ''' 4, uncalculated and 2 give 6. On an exception the partial total reached so far is returned.
    ''' </summary>
    Public Function WarningNumbers(ByRef DS() As DesignSection) As Integer
        Dim DS_length, i, n_W As Integer
        Try
            DS_length = DS.GetUpperBound(0)
            For i = 0 To DS_length
                If DS(i).IsCalculated Then
                    n_W = DS(i).MyWarnings.Count
                    WarningNumbers += +n_W
                End If
            Next
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Raises shear-reinforcement warnings for one wall when its results say the shear check was
    ''' done. Template 85 covers minimum area, and 86 and 87 cover vertical spacing above the
    ''' maximum or below the minimum.
    ''' </summary>
    Public Sub Warnings_WallReinforcement(ByRef WL As WallResults, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef DS_Index As Integer, ByRef iW As Integer, ByRef WLsec As Wall)
        Dim I1 As Integer
        Dim value As Double

        With WL.RES
            If .Shear_ReinforcementIsChecked Then
                I1 = 85
                ' A negative code minimum area suppresses the minimum-area warning even when it is
                ' reported as not met.
                If Not .Shear_MeetsMinArea And .Shear_MinShearAreaCode >= 0.0 Then
                    ' iW + 1 is evaluated before concatenation, so wall index 0 is shown as " (1
                    ' Wall)".
                    STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, 0, -1, iW, " (" & iW + 1 & " Wall)", value, " (" & iW + 1 & " Wall)")
                    ' Recommend is replaced, not appended to, here and in both spacing branches.
                    ' It holds the code limit rounded to 5 decimals.
                    W(W.Count - 1).Recommend = Math.Round(.Shear_MinShearAreaCode, 5)
                End If
                If Not .Shear_MeetsSpacing Then
                    I1 = 86
                    ' Only the first diaphragm's vertical spacing Sv is tested, and a limit of
                    ' zero or below disables its spacing check.
                    If WLsec.Diaphragm(0).Sv > .Shear_MaxSpaceV And .Shear_MaxSpaceV > 0.0 Then
                        value = Math.Round(WLsec.Diaphragm(0).Sv, 5)
                        STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, 0, -1, iW, " (" & iW + 1 & " Wall)", value, " (" & iW + 1 & " Wall)")
                        W(W.Count - 1).Recommend = Math.Round(.Shear_MaxSpaceV, 5)
                    End If
                    I1 = 87
                    If WLsec.Diaphragm(0).Sv < .Shear_MinSpaceV And .Shear_MinSpaceV > 0.0 Then
                        value = Math.Round(WLsec.Diaphragm(0).Sv, 5)
                        STW(I1).AddFromStandardWarning(W, STW(I1), DS_Index, 0, -1, iW, " (" & iW + 1 & " Wall)", value, " (" & iW + 1 & " Wall)")
                        W(W.Count - 1).Recommend = Math.Round(.Shear_MinSpaceV, 5)
                    End If
                End If
            End If
        End With

    End Sub

End Module
