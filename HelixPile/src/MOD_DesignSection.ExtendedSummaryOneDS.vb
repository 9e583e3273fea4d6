' Turns one design section's analysis results into a text grid for a summary table. The grid has
' one column per construction stage (0 through the stage count) and 35 rows: row 0 holds the stage
' name, and rows 1 to 34 hold status, wall profile, bending, shear, anchor, stability, flow, cost,
' hoop and global-stability values. The wall-specific rows read the results of the wall chosen by
' iW, while several stability rows read wall 0's stage data. Each row uses its own marker value
' (-1, -1000 or 1001.101) so that a missing result is written as "N/A" or "N/C" rather than a
' number. The row counter iR must reach the same index on every branch, so a skipped group still
' writes its placeholder cells.
Imports System.Math

Partial Module MOD_DesignSection
#Region "Generate Summary Table (Improved)"


    ''' <summary>
    ''' S is passed ByRef because it is re-dimensioned inside, so the caller receives the new array.
    ''' iW selects which wall's results (Staging(iW)) and which supports fill the wall rows. P3
    ''' supplies rounding precision and is handed to the wall-element lookups. DS must hold Staging
    ''' entries for index 0 and iW, with per-stage arrays covering at least nStages + 1 stages.
    ''' </summary>
    Public Sub CreateSummaryTableAllDesignSectionsExtendedViewOneDS(ByRef DS As DesignSection, ByRef S As String(,), ByRef OptionIncludeWallElementsB As Boolean,
                                                                    ByRef iW As Integer, ByRef P3 As Project3D_Deep)

        Dim nStages As Integer = DS.GetNumberOfStages
        Dim iR As Integer
        Dim iC As Integer
        Dim MaxMoment As Double
        Dim MaxMoment_Strcut As Integer
        Dim MaxShear As Double
        Dim SSTR As Double
        Dim ZcutB As Boolean
        Dim iStage As Integer
        Dim StringTemp As String
        Dim Temp As Double
        Dim Temp2 As Double
        Dim DSinWall As Double

        ' ReDim discards any earlier content and gives 35 rows (0 to 34) and nStages + 1 columns,
        ' since VB upper bounds are inclusive. Each numeric result assigned below is converted to
        ' text as it is stored.
        ReDim S(34, nStages) 'Initialize

        ' Rows are filled in a fixed order and iR is advanced before each write, so the row a
        ' value lands in depends only on how many cells were written before it in this column.
        For iC = 0 To nStages

            ' Row 0 is written for every stage, even when the design section has not been
            ' calculated.
            S(0, iC) = DS.Staging(0).S(iC).Name 'TYPE OR NAME OF INSTALLEMENTS!

            If DS.IsCalculated Then


                MaxMoment = 0 'EXTENSIVE SUMMARY
                MaxShear = 0
                iR = 1

                ' Row 1 reports convergence. When springs are used, the spring result replaces the
                ' ordinary one. An exception here is swallowed and the remaining rows are still
                ' filled.
                Try
                    StringTemp = "N/A"
                    If DS.Staging(0).S(iC).IsCalculated Then
                        StringTemp = "Calculated"
                    Else
                        StringTemp = "Not converged"
                    End If
                    If DS.UseSprings = True Then
                        If DS.Staging(0).S(iC).SpringIsCalculated Then
                            StringTemp = "Calculated"
                        Else
                            StringTemp = "Not converged"
                        End If
                    End If
                    S(iR, iC) = StringTemp
                Catch ex As Exception
                End Try


                ' Whether the wall rows are shown depends on wall 0's activity flag for this
                ' stage, whatever iW is. When the flag is off, rows 2 to 24 become "N/A" and iR is
                ' set to 24, the same index the active branch ends on, so the shared rows after it
                ' stay aligned.
                If Not DS.BaseWallIsActive(0, iC) Then
                    'For any other wall than the base wall:
                    For iR = 2 To 24 '23 for extensive view. Does not include "Anchor spacing -> if BASE WALL"
                        S(iR, iC) = "N/A"
                    Next
                    iR = 24
                Else
                    ' Row 2 holds the signed dx entry with the largest magnitude over its first
                    ' index for this stage. For example, entries 3, -5 and 4 give -5, keeping the
                    ' sign. The loop variable iStage is reused here as a plain index.
                    iR = iR + 1
                    'MAX PROFILE:
                    MaxMoment = 0
                    For iStage = 0 To DS.Staging(iW).Wres.dx.GetUpperBound(0)
                        If Math.Abs(DS.Staging(iW).Wres.dx(iStage, iC)) > Math.Abs(MaxMoment) Then
                            MaxMoment = DS.Staging(iW).Wres.dx(iStage, iC)
                        End If
                    Next
                    MaxMoment = Math.Round(MaxMoment, 2)
                    S(iR, iC) = MaxMoment



                    'ROW 2: SETTLEMENT
                    iR = iR + 1
                    StringTemp = "N/A"
                    ' Row 3 uses -1000 as the "not available" marker. If settlement was not
                    ' requested or not calculated, or SETTL_Max lies below -1000, Temp stays at
                    ' -1000 and the cell reads "N/A". For example, SETTL_Max = 12.347 gives 12.35.
                    Temp = -1000
                    If DS.Staging(iW).S(iC).SETTL_Calc = True And DS.Staging(iW).S(iC).SETTL_Calculated = True Then
                        Temp = Math.Max(Temp, DS.Staging(iW).S(iC).SETTL_Max)
                    End If
                    Temp = Math.Round(Temp, 2)
                    If Temp <> -1000 Then StringTemp = Temp
                    S(iR, iC) = StringTemp


                    'ROW 3: bending(POS):
                    iR = iR + 1
                    ' Row 4 is the larger magnitude of the stage's maximum and minimum moment,
                    ' divided by MyWall.S. For example, MmaxST = 120, MminST = -150 and S = 2.5
                    ' give 150 / 2.5 = 60. Row 5 repeats this without the division.
                    MaxMoment = Math.Max(Math.Abs(DS.Staging(iW).Wres.Res.MmaxST(iC)), Math.Abs(DS.Staging(iW).Wres.Res.MminST(iC))) / DS.Staging(iW).MyWall.S
                    Temp = 0
                    If OptionIncludeWallElementsB Then
                        ' With wall elements included, Temp is read back after the lookup with
                        ' result code 1, and its magnitude replaces the wall value when larger.
                        ' The two bending rows differ in the division and in the last flag passed.
                        ' Rows 6 and 7 follow the same pattern for shear with code 2.
                        WallElement_ReturnCriticalValues(Temp, MaxMoment, 1, iC, DS.WallElements, iW, False, True, False, False, False, P3)
                        MaxMoment = Math.Max(MaxMoment, Math.Abs(Temp))
                    End If
                    MaxMoment = Math.Round(MaxMoment, 2)
                    S(iR, iC) = MaxMoment

                    'ROW 4: bending(NEG):
                    iR = iR + 1
                    MaxMoment = Math.Max(Math.Abs(DS.Staging(iW).Wres.Res.MmaxST(iC)), Math.Abs(DS.Staging(iW).Wres.Res.MminST(iC)))
                    Temp = 0
                    If OptionIncludeWallElementsB Then
                        WallElement_ReturnCriticalValues(Temp, MaxMoment, 1, iC, DS.WallElements, iW, False, True, False, False, True, P3)
                        MaxMoment = Math.Max(MaxMoment, Math.Abs(Temp))
                    End If
                    MaxMoment = Math.Round(MaxMoment, 2)
                    S(iR, iC) = MaxMoment

                    'ROW 5: shear, POS:
                    iR = iR + 1
                    Temp = 0
                    ' For example, VmaxST = 40, VminST = -25 and S = 2 give 20 for row 6, and row
                    ' 7 shows 40.
                    MaxShear = Math.Max(Math.Abs(DS.Staging(iW).Wres.Res.VmaxST(iC)), Math.Abs(DS.Staging(iW).Wres.Res.VminST(iC))) / DS.Staging(iW).MyWall.S
                    If OptionIncludeWallElementsB Then
                        WallElement_ReturnCriticalValues(Temp, MaxShear, 2, iC, DS.WallElements, iW, False, True, False, False, False, P3)
                        MaxShear = Math.Max(MaxShear, Math.Abs(Temp))
                    End If
                    MaxShear = Math.Round(MaxShear, 2)
                    S(iR, iC) = MaxShear

                    'ROW 6: shear, NEG:
                    iR = iR + 1
                    Temp = 0
                    MaxShear = Math.Max(Math.Abs(DS.Staging(iW).Wres.Res.VmaxST(iC)), Math.Abs(DS.Staging(iW).Wres.Res.VminST(iC)))
                    If OptionIncludeWallElementsB Then
                        WallElement_ReturnCriticalValues(Temp, MaxShear, 2, iC, DS.WallElements, iW, False, True, False, False, True, P3)
                        MaxShear = Math.Max(MaxShear, Math.Abs(Temp))
                    End If
                    MaxShear = Math.Round(MaxShear, 2)
                    S(iR, iC) = MaxShear


                    'ROW 7: str
                    iR = iR + 1
                    ' Rows 8 to 12 are computed only when structural design is enabled. Otherwise
                    ' the Else branch writes five "N/A" cells so that iR still ends at row 12.
                    SSTR = 0
                    If DS.DoNotPerformStructuralDesign = False Then
                        ' Row 8 holds the largest stress check over the first index for this
                        ' stage. Because the search starts from 0, a stage whose checks are all
                        ' negative shows 0.
                        For iStage = 0 To DS.Staging(iW).Wres.Res.StressCheck.GetUpperBound(0)
                            If DS.Staging(iW).Wres.Res.StressCheck(iStage, iC) > SSTR Then
                                SSTR = DS.Staging(iW).Wres.Res.StressCheck(iStage, iC)
                            End If
                        Next
                        If OptionIncludeWallElementsB Then
                            ' Here SSTR itself is passed as the second argument for code 30 and is
                            ' written after the call; Temp is not merged as it was in rows 4 to 7.
                            ' Rows 9 and 10 do the same with codes 31 and 32.
                            WallElement_ReturnCriticalValues(Temp, SSTR, 30, iC, DS.WallElements, iW, False, True, False, False, True, P3)
                        End If
                        SSTR = Math.Round(SSTR, 3)
                        S(iR, iC) = SSTR

                        'ROW 8 str
                        iR = iR + 1
                        MaxMoment = 0
                        ' Row 9: DSinWall is the wall's lower elevation (top minus length). Only
                        ' result points with an elevation above it and at or below wall 0's top
                        ' are checked.
                        DSinWall = DS.Staging(iW).MyWall.Top - DS.Staging(iW).MyWall.L
                        For iStage = 0 To DS.Staging(iW).Wres.Res.M.GetUpperBound(0)
                            If DS.Staging(iW).Wres.Res.EL(iStage) <= DS.Staging(0).MyWall.Top And DS.Staging(iW).Wres.Res.EL(iStage) > DSinWall Then

                                Try
                                    ' The ratio divides by MultR for a zero or negative moment and
                                    ' by MultL for a positive one. For example, M = -50 with MultR
                                    ' = 200 gives 0.25, and M = 80 with MultL = 160 gives 0.5.
                                    If DS.Staging(iW).Wres.Res.M(iStage, iC) <= 0 Then
                                        Temp = Math.Abs(DS.Staging(iW).Wres.Res.M(iStage, iC) / DS.Staging(iW).Wres.Res.MultR(iStage, iC))
                                    Else
                                        Temp = Math.Abs(DS.Staging(iW).Wres.Res.M(iStage, iC) / DS.Staging(iW).Wres.Res.MultL(iStage, iC))
                                    End If
                                Catch ex As Exception
                                    ' A lookup that throws counts as a ratio of 100, so it
                                    ' dominates the maximum and shows in the table.
                                    Temp = 100
                                End Try

                                MaxMoment = Math.Max(MaxMoment, Temp)
                            End If
                        Next
                        If OptionIncludeWallElementsB Then
                            WallElement_ReturnCriticalValues(Temp, MaxMoment, 31, iC, DS.WallElements, iW, False, True, False, False, True, P3)
                        End If
                        ' Unlike the neighbouring rows, this ratio is written without rounding.
                        S(iR, iC) = MaxMoment
                        MaxMoment = 0

                        ' ROW 9: Shear stress
                        iR = iR + 1
                        ' Row 10 holds the largest shear stress check, again floored at 0 and
                        ' rounded to three places.
                        MaxShear = 0
                        For iStage = 0 To DS.Staging(iW).Wres.Res.StressCheckV.GetUpperBound(0)
                            If DS.Staging(iW).Wres.Res.StressCheckV(iStage, iC) > MaxShear Then
                                MaxShear = DS.Staging(iW).Wres.Res.StressCheckV(iStage, iC)
                            End If
                        Next
                        If OptionIncludeWallElementsB Then
                            WallElement_ReturnCriticalValues(Temp, MaxShear, 32, iC, DS.WallElements, iW, False, True, False, False, True, P3)
                        End If
                        MaxShear = Math.Round(MaxShear, 3)
                        S(iR, iC) = MaxShear

                        'ROW 10: service stress
                        iR = iR + 1
                        ' Rows 11 and 12 use -1 as the "no service stresses" marker. The cell
                        ' reads "N/A" unless a value of 0 or more remains after the optional
                        ' wall-element lookup and rounding. For example, FICmaxST = 0.4567 shows
                        ' 0.457.
                        Temp2 = -1
                        If DS.Staging(iW).Wres.Res.ServiceStressesExistB = True Then
                            Temp2 = DS.Staging(iW).Wres.Res.FICmaxST(iC) 'DO REALLY INCLUDE VISCOUS STRESS!!!
                        End If
                        If OptionIncludeWallElementsB Then
                            WallElement_ReturnCriticalValues(Temp, Temp2, 50, iC, DS.WallElements, iW, False, True, False, False, True, P3)
                        End If
                        Temp2 = Math.Round(Temp2, 3)
                        StringTemp = "N/A"
                        If Temp2 >= 0 Then StringTemp = Temp2
                        S(iR, iC) = StringTemp

                        'ROW 11: service stress (speranza capacity)
                        iR = iR + 1
                        Temp2 = -1
                        If DS.Staging(iW).Wres.Res.ServiceStressesExistB = True Then
                            Temp2 = DS.Staging(iW).Wres.Res.FISmaxST(iC) 'DO REALLY INCLUDE VISCOUS STRESS!!!
                        End If
                        If OptionIncludeWallElementsB Then
                            WallElement_ReturnCriticalValues(Temp, Temp2, 51, iC, DS.WallElements, iW, False, True, False, False, True, P3)
                        End If
                        Temp2 = Math.Round(Temp2, 3)
                        StringTemp = "N/A"
                        If Temp2 >= 0 Then StringTemp = Temp2
                        S(iR, iC) = StringTemp

                    Else 'structural design was not perfomed => don't show results:
                        S(iR, iC) = "N/A"
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                    End If

                    'ROW 12: Max anchor force (divided by spacing):

                    'MID: CHECKING
                    Temp = 0 'Max anchor force
                    iR = iR + 1
                    ' Rows 13 and 14 scan every support attached to wall iW at either end.
                    ' MaxMoment_Strcut starts at -1 and counts matches, so a value of 0 or more
                    ' means at least one support belongs to this wall. An empty support list
                    ' throws straight into the Catch, which writes "No supports".
                    MaxMoment_Strcut = -1 'using index
                    Try
                        'iW = 0 => left, iW = 1 => right, iW = 2 => base
                        If DS.Supports.Count - 1 < 0 Then Throw New Exception()
                        For iStage = 0 To DS.Supports.Count - 1
                            If DS.Supports(iStage).WallIndex = iW Or DS.Supports(iStage).WallIndexEnd = iW Then
                                MaxMoment_Strcut = MaxMoment_Strcut + 1
                                ' Row 13 divides each support force by that support's spacing S
                                ' before taking the largest magnitude. For example, Fx = -300 with
                                ' S = 2 contributes 150.
                                Temp = Math.Max(Temp, Math.Abs(DS.Supports(iStage).Fx(iC) / DS.Supports(iStage).S))
                            End If
                        Next
                        ' If supports exist but none is on wall iW, the cell names the wall
                        ' instead, for example "No supports on wall 1".
                        If MaxMoment_Strcut >= 0 Then
                            S(iR, iC) = Math.Round(Temp, 2)
                        Else
                            S(iR, iC) = "No supports on wall " & iW
                        End If
                    Catch SommeError As Exception
                        S(iR, iC) = "No supports"
                    End Try

                    'ROW 13: Max anchor force (not divided by spacing)
                    Temp = 0 'Max anchor force
                    MaxMoment_Strcut = -1 'using index
                    iR = iR + 1
                    Try
                        If DS.Supports.Count - 1 < 0 Then Throw New Exception()
                        For iStage = 0 To DS.Supports.Count - 1
                            If DS.Supports(iStage).WallIndex = iW Or DS.Supports(iStage).WallIndexEnd = iW Then
                                MaxMoment_Strcut = MaxMoment_Strcut + 1
                                ' Row 14 takes the largest raw force magnitude, without the
                                ' division by spacing.
                                Temp = Math.Max(Temp, Math.Abs(DS.Supports(iStage).Fx(iC)))
                            End If
                        Next
                        If MaxMoment_Strcut >= 0 Then
                            S(iR, iC) = Math.Round(Temp, 2)
                        Else
                            S(iR, iC) = "No supports on wall " & iW
                        End If
                    Catch SommeError As Exception
                        S(iR, iC) = "No supports"
                    End Try

                    'ROW 12: max tension check (generic stress ratio)
                    Temp = -1
                    iR = iR + 1
                    MaxMoment_Strcut = -1 'using index
                    Try
                        If DS.Supports.Count - 1 < 0 Then Throw New Exception()
                        For iStage = 0 To DS.Supports.Count - 1
                            If DS.Supports(iStage).WallIndex = iW Or DS.Supports(iStage).WallIndexEnd = iW Then
                                ' Rows 15 and 16 consider only supports of Type 0 to 3 or 6. Temp
                                ' starts at -1, so when no support qualifies the cell reads "N/A".
                                If DS.Supports(iStage).Type <= 3 Or DS.Supports(iStage).Type = 6 Then
                                    Temp = Math.Max(Temp, DS.Supports(iStage).StressCheck(iC))
                                End If
                            End If
                        Next
                        If Temp >= 0 Then
                            S(iR, iC) = Math.Round(Temp, 3)
                        Else
                            S(iR, iC) = "N/A"
                        End If
                    Catch SommeError As Exception
                        S(iR, iC) = "No supports"
                    End Try
                    ' When wall iW uses an RT wall of GeneralType 2 with piles, the pile check is
                    ' merged in afterwards. If it is 0 or more, it overwrites the cell, even one
                    ' that read "No supports" or "N/A", because Temp then holds either -1 or the
                    ' support maximum. An exception in this block leaves the support result as
                    ' written.
                    Try
                        Dim MAXCheck As Double = -1
                        iStage = iW 'RE-USING iStage although it is rather iW
                        If DS.UseRT_Wall(iStage) Then
                            If DS.Staging(iStage).RT_Wal.GeneralType = 2 And DS.Staging(iStage).RT_Wal.Piles.Count > 0 Then
                                MAXCheck = Math.Max(MAXCheck, DS.Staging(iStage).RT_Wal.ReturnMaxPileCheck)
                            End If
                        End If
                        ' MAXCheck starts at -1, so the cell is touched only when the pile check
                        ' returns 0 or more.
                        If MAXCheck >= 0 Then
                            Temp = Math.Max(Temp, MAXCheck)
                            If Temp >= 0 Then
                                S(iR, iC) = Math.Round(Temp, 3)
                            Else
                                S(iR, iC) = "N/A"
                            End If
                        End If
                    Catch KLK As Exception
                    End Try

                    'ROW 13: max tension check (STR stress ratio)
                    Temp = -1
                    iR = iR + 1
                    Try
                        If DS.Supports.Count - 1 < 0 Then Throw New Exception()
                        For iStage = 0 To DS.Supports.Count - 1
                            If DS.Supports(iStage).WallIndex = iW Or DS.Supports(iStage).WallIndexEnd = iW Then
                                If DS.Supports(iStage).Type <= 3 Or DS.Supports(iStage).Type = 6 Then
                                    Temp = Math.Max(Temp, DS.Supports(iStage).StressCheckSTR(iC))
                                End If
                            End If
                        Next
                        If Temp >= 0 Then
                            S(iR, iC) = Math.Round(Temp, 3)
                        Else
                            S(iR, iC) = "N/A"
                        End If
                    Catch SommeError As Exception
                        S(iR, iC) = "No supports"
                    End Try

                    ' Row 16 uses the same pile merge, applied to the STR ratio.
                    Try
                        Dim MAXCheck As Double = -1
                        iStage = iW
                        If DS.UseRT_Wall(iStage) Then
                            If DS.Staging(iStage).RT_Wal.GeneralType = 2 And DS.Staging(iStage).RT_Wal.Piles.Count > 0 Then
                                MAXCheck = Math.Max(MAXCheck, DS.Staging(iStage).RT_Wal.ReturnMaxPileCheckSTR)
                            End If
                        End If
                        If MAXCheck >= 0 Then
                            Temp = Math.Max(Temp, MAXCheck)
                            If Temp >= 0 Then
                                S(iR, iC) = Math.Round(Temp, 3)
                            Else
                                S(iR, iC) = "N/A"
                            End If
                        End If
                    Catch KLK As Exception
                    End Try


                    'ROW 14: max tension check (GEO stress ratio)
                    Temp = -1
                    iR = iR + 1
                    Try
                        If DS.Supports.Count - 1 < 0 Then Throw New Exception()
                        For iStage = 0 To DS.Supports.Count - 1
                            If DS.Supports(iStage).WallIndex = iW Or DS.Supports(iStage).WallIndexEnd = iW Then
                                ' Row 17 (the GEO ratio) considers only Type 0 supports, then
                                ' merges the GEO pile check the same way.
                                If DS.Supports(iStage).Type = 0 Then
                                    Temp = Math.Max(Temp, DS.Supports(iStage).StressCheckGEO(iC))
                                End If
                            End If
                        Next
                        If Temp >= 0 Then
                            S(iR, iC) = Math.Round(Temp, 3)
                        Else
                            S(iR, iC) = "N/A"
                        End If
                    Catch SommeError As Exception
                        S(iR, iC) = "No supports"
                    End Try
                    Try
                        Dim MAXCheck As Double = -1
                        iStage = iW
                        If DS.UseRT_Wall(iStage) Then
                            If DS.Staging(iStage).RT_Wal.GeneralType = 2 And DS.Staging(iStage).RT_Wal.Piles.Count > 0 Then
                                MAXCheck = Math.Max(MAXCheck, DS.Staging(iStage).RT_Wal.ReturnMaxPileCheckGEO)
                            End If
                        End If
                        If MAXCheck >= 0 Then
                            Temp = Math.Max(Temp, MAXCheck)
                            If Temp >= 0 Then
                                S(iR, iC) = Math.Round(Temp, 3)
                            Else
                                S(iR, iC) = "N/A"
                            End If
                        End If
                    Catch KLK As Exception
                    End Try


                    'ROW 15: bearing (factor of safety)
                    Try
                        ' 1001.101 is the "no value" marker for the factor-of-safety rows.
                        ' Math.Min keeps it unless a smaller non-NaN factor exists, and the marker
                        ' comparison runs before rounding. For example, FS_BasalStability = 1.8743
                        ' gives 1.874. A NaN, or a factor above 1001.101, leaves "N/A".
                        Temp = 1001.101
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                        If DS.Staging(iW).S(iC).Calculate_BasalFS = True And DS.Staging(iW).S(iC).FS_BasalIsCalculated = True Then
                            ' NaN is filtered first because Math.Min would return NaN, which never
                            ' equals the marker.
                            If Not Double.IsNaN(DS.Staging(iW).S(iC).FS_BasalStability) Then Temp = Math.Min(Temp, DS.Staging(iW).S(iC).FS_BasalStability)
                        End If
                        If Temp <> 1001.101 Then S(iR, iC) = Math.Round(Temp, 3)
                    Catch ex As Exception
                        S(iR, iC) = "N/A"
                    End Try

                    ' Rows 19 to 21 hold toe stability checks, each gated by its own Use flag, and
                    ' are filled only for conventional analysis. Otherwise three "N/A" cells keep
                    ' iR aligned.
                    If DS.UseConventional = True Then
                        'ROW 16: pile toe stability, RIGID OBLIQUE WALL CONDITION with free head.
                        Try
                            Temp = 1001.101
                            iR = iR + 1
                            S(iR, iC) = "N/A"
                            If DS.Staging(iW).S(iC).Use_FS_PAS = True Then
                                If Not Double.IsNaN(DS.Staging(iW).S(iC).ToeFSpas) Then Temp = Math.Min(Temp, DS.Staging(iW).S(iC).ToeFSpas)
                            End If
                            If Temp <> 1001.101 Then S(iR, iC) = Math.Round(Temp, 3)
                        Catch ex As Exception
                            S(iR, iC) = "N/A"
                        End Try
                        'ROW 17: pile toe stability, OBLIQUE ROTATION condition.
                        Try
                            Temp = 1001.101
                            iR = iR + 1
                            S(iR, iC) = "N/A"
                            If DS.Staging(iW).S(iC).Use_FS_ROT = True Then
                                If Not Double.IsNaN(DS.Staging(iW).S(iC).ToeFSrot) Then Temp = Math.Min(Temp, DS.Staging(iW).S(iC).ToeFSrot)
                            End If
                            If Temp <> 1001.101 Then S(iR, iC) = Math.Round(Temp, 3)
                        Catch ex As Exception
                            S(iR, iC) = "N/A"
                        End Try
                        'ROW 18: pile toe stability, EMBEDMENT conditions.
                        Try
                            Temp = 1001.101
                            iR = iR + 1
                            S(iR, iC) = "N/A"
                            If DS.Staging(iW).S(iC).Use_FS_Embed = True Then
                                If Not Double.IsNaN(DS.Staging(iW).S(iC).ToeFSembed) Then Temp = Math.Min(Temp, DS.Staging(iW).S(iC).ToeFSembed)
                            End If
                            If Temp <> 1001.101 Then S(iR, iC) = Math.Round(Temp, 3)
                        Catch ex As Exception
                            S(iR, iC) = "N/A"
                        End Try
                    Else
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                    End If

                    ' Rows 22 to 24 are filled only when springs are used, with three placeholder
                    ' cells otherwise. Their spring status is always read from wall 0's stage
                    ' data. For iW = 2 none of the wall branches applies, so all three cells stay
                    ' "N/A".
                    If DS.UseSprings Then

                        'ROW 16: Active displacement
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                        If iW = 0 Then
                            ' Row 22 starts from the wall's lower elevation and raises it to Zcut
                            ' when stage 0's spring result provides one. For example, a toe at -12
                            ' with Zcut = -9.5 gives -9.5, while Zcut = -14 still shows -12.
                            ' Without a Zcut the cell stays "N/A".
                            Temp = DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L
                            ZcutB = False
                            If DS.Staging(0).S(iC).SpringIsCalculated Then
                                If DS.Staging(0).S(iC).Use_Zcut Then 'both OK.
                                    Temp = Math.Max(Temp, DS.Staging(0).S(iC).Zcut)
                                    ZcutB = True
                                End If
                            End If
                        End If
                        If iW = 1 Then
                            Temp = DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L
                            ZcutB = False
                            ' For the right wall, the starting elevation is its own toe, but the
                            ' Zcut comes from wall 0's stage data.
                            If DS.Staging(0).S(iC).SpringIsCalculated Then
                                If DS.Staging(0).S(iC).Use_Zcut Then 'both OK.
                                    Temp = Math.Max(Temp, DS.Staging(0).S(iC).Zcut)
                                    ZcutB = True
                                End If
                            End If
                        End If
                        If ZcutB = True Then S(iR, iC) = Math.Round(Temp, 3)

                        'ROW 17: active toe stability (toeFS mobilized)
                        Try
                            Temp = 1001.101
                            iR = iR + 1
                            S(iR, iC) = "N/A"
                            ' Row 23 reads the mobilised toe factor of the chosen wall. The right
                            ' wall is used only when UseRightWall is set, and both cases are gated
                            ' on wall 0's spring flag.
                            If DS.Staging(0).S(iC).SpringIsCalculated Then
                                If iW = 0 Then
                                    If Not Double.IsNaN(DS.Staging(0).S(iC).ToeFS_Mob) Then Temp = Math.Min(Temp, DS.Staging(0).S(iC).ToeFS_Mob)
                                End If
                                If iW = 1 And DS.UseRightWall Then
                                    If Not Double.IsNaN(DS.Staging(1).S(iC).ToeFS_Mob) Then Temp = Math.Min(Temp, DS.Staging(1).S(iC).ToeFS_Mob)
                                End If
                            End If
                            If Temp <> 1001.101 Then S(iR, iC) = Math.Round(Temp, 3)
                        Catch ex As Exception
                            S(iR, iC) = "N/A"
                        End Try

                        'ROW 18: active toe stability (toeFS)
                        Try
                            Temp = 1001.101
                            iR = iR + 1
                            S(iR, iC) = "N/A"
                            If DS.Staging(0).S(iC).SpringIsCalculated Then
                                If iW = 0 Then
                                    If Not Double.IsNaN(DS.Staging(0).S(iC).FS_Active) Then Temp = Math.Min(Temp, DS.Staging(0).S(iC).FS_Active)
                                End If
                                If iW = 1 And DS.UseRightWall Then
                                    If Not Double.IsNaN(DS.Staging(1).S(iC).FS_Active) Then Temp = Math.Min(Temp, DS.Staging(1).S(iC).FS_Active)
                                End If
                            End If
                            If Temp <> 1001.101 Then S(iR, iC) = Math.Round(Temp, 3)
                            ' A factor of exactly -1 is shown as a failed stage instead of as a
                            ' number.
                            If Temp = -1 Then S(iR, iC) = "Calc. failed at one stage"
                        Catch ex As Exception
                            S(iR, iC) = "N/A"
                        End Try
                    Else
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                        iR = iR + 1
                        S(iR, iC) = "N/A"
                    End If
                End If

                'ROW 19: hyd sae
                Try
                    Temp = 1001.101
                    iR = iR + 1
                    S(iR, iC) = "N/A"
                    ' Row 25 is gated by wall iW's flag but takes its factor from wall 0's stage
                    ' data.
                    If DS.Staging(iW).S(iC).FShydIsCalculated Then
                        If Not Double.IsNaN(DS.Staging(0).S(iC).FShyd) Then Temp = Math.Min(Temp, DS.Staging(0).S(iC).FShyd)
                        'DO NOT CONSIDER RIGHT WALL, ONLY BASE SINCE LAST ANALYTICAL WALL WOULD DOMINATE!
                        If Temp <> 1001.101 Then S(iR, iC) = Math.Round(Temp, 3)
                    End If
                Catch ex As Exception
                    S(iR, iC) = "N/A"
                End Try

                'ROW 20: Q hyd.
                Try
                    iR = iR + 1
                    ' Row 26 shows the flow rounded to three places. A flow of zero or less reads
                    ' "N/A".
                    If DS.Staging(0).S(iC).QwaterFlow > 0 Then
                        S(iR, iC) = Math.Round(DS.Staging(0).S(iC).QwaterFlow, 3)
                    Else
                        S(iR, iC) = "N/A"
                    End If
                Catch ex As Exception
                    S(iR, iC) = "N/A"
                End Try


                'ROW 21: FS for slope stability.
                Try
                    iR = iR + 1
                    ' Rows 27 and 28 show "N/C" when slope stability or cost was not calculated,
                    ' or when reading them throws.
                    If DS.Staging(0).S(iC).SlopeStabIsCalculated Then
                        S(iR, iC) = Math.Round(DS.Staging(0).S(iC).SLPcrit.FSrot, 3)
                    Else
                        S(iR, iC) = "N/C"
                    End If
                Catch ex As Exception
                    S(iR, iC) = "N/C"
                End Try

                'ROW 22: Cost
                Try
                    iR = iR + 1
                    If DS.Staging(0).S(iC).CostIsCalculated Then
                        ' Cost is rounded to a whole number.
                        S(iR, iC) = Math.Round(DS.Staging(0).S(iC).Cost_S.C_Total, 0)
                    Else
                        S(iR, iC) = "N/C"
                    End If
                Catch ex As Exception
                    S(iR, iC) = "N/C"
                End Try

                'ROW 23: hoop stress
                If DS.ShapeType = 2 And DS.UseSprings = True Then
                    ' Rows 29 to 31 are filled only when ShapeType is 2 and springs are used.
                    ' Otherwise three "N/C" cells keep the count. The buckling factor stays "N/C"
                    ' when wall 0's spring result is missing.
                    iR = iR + 1
                    S(iR, iC) = "N/C"
                    If DS.Staging(0).S(iC).SpringIsCalculated Then
                        S(iR, iC) = Math.Round(DS.Staging(0).S(iC).FS_BucklingHoop, 3)
                    End If
                    ' The hoop value with the larger magnitude is shown, together with its
                    ' matching sigma; a tie picks the minimum. For example, HoopMax = 12 and
                    ' HoopMin = -30 show -30 and HoopMinSigma.
                    If Math.Abs(DS.Staging(iW).Wres.Res.HoopMax(iC)) > Math.Abs(DS.Staging(iW).Wres.Res.HoopMin(iC)) Then
                        iR = iR + 1
                        ' The number of decimal places comes from the project's RoundF setting,
                        ' with two more for the stress.
                        S(iR, iC) = Math.Round(DS.Staging(iW).Wres.Res.HoopMax(iC), P3.GeneralInfo.RoundF)
                        iR = iR + 1
                        S(iR, iC) = Math.Round(DS.Staging(iW).Wres.Res.HoopMaxSigma(iC), P3.GeneralInfo.RoundF + 2)
                    Else
                        iR = iR + 1
                        S(iR, iC) = Math.Round(DS.Staging(iW).Wres.Res.HoopMin(iC), P3.GeneralInfo.RoundF)
                        iR = iR + 1
                        S(iR, iC) = Math.Round(DS.Staging(iW).Wres.Res.HoopMinSigma(iC), P3.GeneralInfo.RoundF + 2)
                    End If
                Else
                    iR = iR + 1
                    S(iR, iC) = "N/C"
                    iR = iR + 1
                    S(iR, iC) = "N/C"
                    iR = iR + 1
                    S(iR, iC) = "N/C"

                End If

                'ROW 23/27 DesignSection.ReturnCriticalDS...
                iR = iR + 1
                ' Rows 32 and 33 hold the critical circular and tip-wedge factors for this stage
                ' and wall. A negative return means no value and is shown as "N/A".
                Temp = DS.ReturnCriticalDS_FScircular(iC, iW)
                If Temp >= 0 Then
                    S(iR, iC) = Math.Round(Temp, 3)
                Else
                    S(iR, iC) = "N/A"
                End If

                iR = iR + 1
                Temp = DS.ReturnCriticalDS_FStipWedge(iC, iW)
                If Temp >= 0 Then
                    S(iR, iC) = Math.Round(Temp, 3)
                Else
                    S(iR, iC) = "N/A"
                End If

                iR = iR + 1
                S(iR, iC) = "N/A"
                ' Row 34, the last row, shows the finite-element factor only when FE is used, this
                ' stage's analysis type is 2 and the stage has been calculated. It indexes
                ' DS.Stages rather than Staging.
                If DS.UseFE = True Then
                    If DS.Stages(iC).AnalysisType_FEM = 2 Then 'SSR level
                        If DS.Stages(iC).FEM_IsCalculated = True Then
                            S(iR, iC) = Math.Round(DS.Stages(iC).FS_FEM_C_PHI, 3)
                        End If
                    End If
                End If

            Else
                ' A design section that has not been calculated gets "Not analyzed" in rows 1 to
                ' 34, leaving only the stage name in row 0.
                For iStage = 1 To S.GetUpperBound(0)
                    S(iStage, iC) = "Not analyzed"
                Next
            End If

        Next 'Stage index


    End Sub


#End Region


End Module
