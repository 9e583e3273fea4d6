' Collects per-run statistical results for one wall (displacements, shear and several factors of
' safety) into arrays for reporting, plus small helpers for ground elevation, wall side, soil
' strength reduction, steel overstress and global maxima. Per-stage functions read
' Staging(iW).S(MyN).STAT, one entry per run. When springs or FE are used, they drop runs flagged
' as failed and append the failure percentage to the title passed by reference. All-stage
' overloads call the per-stage version for every stage index from 0 to GetNumberOfStages inclusive
' and merge the returned arrays index by index. Confidence functions scan
' STAT_ConfidenceParameters over the same stage range for one extreme value.
Option Strict Off
Option Explicit On
Imports DeepEx
Imports Word = Microsoft.Office.Interop.Word
Imports CBIOS4

Partial Module MOD_DesignSection
    Partial Public Class DesignSection
        ''' <summary>
        ''' Builds a shear envelope over all stages by taking, at each array index, the largest
        ''' value any stage returned. For example, stage 0 giving [3, 5] and stage 1 giving [4, 2,
        ''' 6] yields [4, 5, 6]. MyTitle is overwritten; the per-stage titles go into a throwaway
        ''' string.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsShear(ByRef iW As Integer, ByRef MyTitle As String) As Double()
            Dim i As Integer
            Dim Res() As Double = Nothing

            MyTitle = "Wall" & Staging(iW).MyWall.Name & ": Shears for all stages"
            MyTitle = MyTitle & " (" & ProjectInfo.UnitF & "/" & ProjectInfo.UnitL & ")"

            ' GetNumberOfStages is used as the last valid stage index, so the loop covers it
            ' inclusively; every all-stage function here follows this convention.
            For i = 0 To Me.GetNumberOfStages
                Dim s1 As String = ""
                Dim tempSR() As Double
                tempSR = ReturnWallStatisticalResultsShear(iW, i, s1)
                ' A stage whose per-stage call returns Nothing, such as one where the wall is
                ' inactive, adds nothing to the envelope.
                If tempSR Is Nothing = False Then
                    Dim UB2 As Integer = -1
                    If Res Is Nothing = False Then UB2 = Res.GetUpperBound(0)
                    Dim UB As Integer = tempSR.GetUpperBound(0)
                    ' ReDim Preserve keeps earlier stages' values and grows the array to the
                    ' longest result seen. Newly added slots start at 0, so the Max below compares
                    ' against 0 there.
                    ReDim Preserve Res(System.Math.Max(UB2, UB))
                    For j = 0 To UB
                        Res(j) = System.Math.Max(Res(j), tempSR(j))
                    Next
                End If
            Next i
            Return Res
        End Function
        ''' <summary>
        ''' Largest absolute confidence-level Vmax over all stages. It starts at 0, so 0 is returned
        ''' when every stage reports 0.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsShearConfidenceMax(ByRef iW As Integer) As Double
            Dim i As Integer
            Dim Result As Double
            Result = 0.0#

            For i = 0 To Me.GetNumberOfStages
                Result = System.Math.Max(System.Math.Abs(Staging(iW).S(i).STAT_ConfidenceParameters.Vmax), Result)
            Next i
            Return Result
        End Function
        ''' <summary>
        ''' Returns, for one stage, each run's displacement magnitude. It returns Nothing and leaves
        ''' MyTitle untouched when no wall is active in that stage.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsDX(ByRef iW As Integer, ByRef MyN As Integer, ByRef MyTitle As String) As Double()
            Dim Res() As Double = Nothing
            If Staging(iW).S(MyN).AnyWallIsActive = False Then
                ' The warning box appears only outside silent mode; callers in batch runs still
                ' get Nothing back.
                If RunInSilentMode = False Then MsgBox("Wall is not active for this stage." & vbCrLf & "Statistical results can not be generated.", MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Warning")
            Else
                MyTitle = "Wall" & Staging(iW).MyWall.Name & ": Stage: " & (MyN) & ": Displacements"
                MyTitle = MyTitle & " (" & ProjectInfo.UnitD & ")"
                ' UB is the last run index, so UB + 1 is the run count used as the denominator for
                ' the failure percentage.
                Dim UB As Integer = Staging(iW).S(MyN).STAT.GetUpperBound(0)
                Dim Nact As Integer = -1
                Dim i As Integer
                Dim NF As Integer = 0 'number of iterations that the solution did not converge.
                ' With springs or FE, a run can fail to converge. Failed runs are skipped, so the
                ' result is compacted and its indices no longer match run numbers.
                If UseSprings = True Or Me.UseFE Then
                    If Staging(iW).S(MyN).AnyWallIsActive = True Then
                        For i = 0 To UB
                            ' The failure flag is read from Me.Stages(MyN), not from Staging(iW),
                            ' so it is shared by all walls in that stage.
                            If Me.Stages(MyN).STAT(i).SpringHasFailed = False Then
                                Nact = Nact + 1
                                ' The array grows by one slot per kept run; if every run failed,
                                ' Res stays Nothing.
                                ReDim Preserve Res(Nact)
                                ' Keeps the larger magnitude of the two extremes. For example,
                                ' Dmax 0.02 and Dmin -0.05 give 0.05.
                                Res(Nact) = System.Math.Max(System.Math.Abs(Staging(iW).S(MyN).STAT(i).Dmax), System.Math.Abs(Staging(iW).S(MyN).STAT(i).Dmin))
                            Else
                                NF = NF + 1
                            End If
                        Next i
                    End If
                    ' Example: 3 failed runs out of 200 (UB = 199) gives 300 / 200 = 1.5, shown as
                    ' "1.5 % Model Failure". The note sits on a second title line.
                    If NF > 0 Then MyTitle = MyTitle & vbCrLf & " Note: " & System.Math.Round(CDbl(NF * 100) / (UB + 1), 1) & " % Model Failure, Results Not Included"
                Else
                    ' Without springs or FE, every run is kept, so Res(i) corresponds to run i.
                    ReDim Res(UB)
                    For i = 0 To UB
                        Res(i) = System.Math.Max(System.Math.Abs(Staging(iW).S(MyN).STAT(i).Dmax), System.Math.Abs(Staging(iW).S(MyN).STAT(i).Dmin))
                    Next i
                End If
            End If
            Return Res
        End Function
        ''' <summary>
        ''' All-stage displacement envelope: the maximum magnitude at each index across stages,
        ''' built the same way as the shear envelope.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsDX(ByRef iW As Integer, ByRef MyTitle As String) As Double()
            Dim i As Integer
            Dim Res() As Double = Nothing

            MyTitle = "Wall" & Staging(iW).MyWall.Name & ": Displacements for all stages"
            MyTitle = MyTitle & " (" & ProjectInfo.UnitD & ")"

            For i = 0 To Me.GetNumberOfStages
                Dim s1 As String = ""
                Dim tempSR() As Double
                tempSR = ReturnWallStatisticalResultsDX(iW, i, s1)
                If tempSR Is Nothing = False Then
                    Dim UB2 As Integer = -1
                    If Res Is Nothing = False Then UB2 = Res.GetUpperBound(0)
                    Dim UB As Integer = tempSR.GetUpperBound(0)
                    ReDim Preserve Res(System.Math.Max(UB2, UB))
                    For j = 0 To UB
                        ' Abs has no effect on the per-stage values, which are already magnitudes,
                        ' but it keeps the envelope non-negative.
                        Res(j) = System.Math.Max(Res(j), System.Math.Abs(tempSR(j)))
                    Next
                End If
            Next i
            Return Res
        End Function
        ''' <summary>
        ''' Largest magnitude among both confidence-level Dmax and Dmin over all stages; the value
        ''' is 0 when all are 0.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsDXConfidenceMax(ByRef iW As Integer) As Double
            Dim i As Integer
            Dim Result As Double
            Result = 0.0#

            For i = 0 To Me.GetNumberOfStages
                Result = System.Math.Max(System.Math.Abs(Staging(iW).S(i).STAT_ConfidenceParameters.Dmax), Result)
                Result = System.Math.Max(System.Math.Abs(Staging(iW).S(i).STAT_ConfidenceParameters.Dmin), Result)
            Next i
            Return Result
        End Function
        ''' <summary>
        ''' Per-stage rotation factor of safety (FSrot magnitudes) with the same failure filtering
        ''' as the displacement version. It yields Nothing when no wall is active or when
        ''' conventional analysis is off.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsFSrotation(ByRef iW As Integer, ByRef MyN As Integer, ByRef MyTitle As String) As Double()
            ' UB is read before the active-wall check, so STAT must exist for this stage even when
            ' the wall is inactive.
            Dim UB As Integer = Staging(iW).S(MyN).STAT.GetUpperBound(0)
            Dim Nact As Integer = -1
            Dim i As Integer
            Dim NF As Integer = 0 'number of iterations that the solution did not converge.
            Dim Res() As Double = Nothing
            If Staging(iW).S(MyN).AnyWallIsActive = False Then
                If RunInSilentMode = False Then MsgBox("Wall is not active for this stage." & vbCrLf & "Statistical results can not be generated.", MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Warning")
            Else
                MyTitle = "Wall: " & Staging(iW).MyWall.Name & ": Stage: " & (MyN) & ": FS Embedment.Rotation"
                If UseConventional = False Then
                    ' Exit Function returns the function's implicit value, which is Nothing
                    ' because nothing was assigned to it. The title has already been set by this
                    ' point.
                    Exit Function
                End If
                If UseSprings = True Or Me.UseFE Then
                    If Staging(iW).S(MyN).AnyWallIsActive = True Then
                        For i = 0 To UB
                            If Me.Stages(MyN).STAT(i).SpringHasFailed = False Then
                                Nact = Nact + 1
                                ReDim Preserve Res(Nact)
                                ' Runs that did not fail are packed consecutively, so Res(Nact) is
                                ' the Nact-th surviving run.
                                Res(Nact) = System.Math.Abs(Staging(iW).S(MyN).STAT(i).FSrot)
                            Else
                                NF = NF + 1
                            End If
                        Next i
                    End If
                    ' The percentage uses all runs (UB + 1) as denominator, not only the kept
                    ' ones.
                    If NF > 0 Then MyTitle = MyTitle & vbCrLf & " Note: " & System.Math.Round(CDbl(NF * 100) / (UB + 1), 1) & " % Model Failure, Results Not Included"
                Else
                    ReDim Res(UB)
                    For i = 0 To UB
                        Res(i) = System.Math.Abs(Staging(iW).S(MyN).STAT(i).FSrot)
                    Next i
                End If
            End If
            Return Res
        End Function
        ''' <summary>
        ''' Per-stage embedment-length factor of safety (FSembed magnitudes). It follows the same
        ''' active-wall, conventional-analysis and failed-run rules as the rotation version.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsFSembed(ByRef iW As Integer, ByRef MyN As Integer, ByRef MyTitle As String) As Double()
            Dim UB As Integer = Staging(iW).S(MyN).STAT.GetUpperBound(0)
            Dim Nact As Integer = -1
            Dim i As Integer
            Dim NF As Integer = 0 'number of iterations that the solution did not converge.
            Dim Res() As Double = Nothing
            If Staging(iW).S(MyN).AnyWallIsActive = False Then
                If RunInSilentMode = False Then MsgBox("Wall is not active for this stage." & vbCrLf & "Statistical results can not be generated.", MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Warning")
            Else
                MyTitle = "Wall: " & Staging(iW).MyWall.Name & ": Stage: " & (MyN) & ": FS Embedment.Length)"
                If UseConventional = False Then
                    Exit Function
                End If
                If UseSprings = True Or Me.UseFE Then
                    If Staging(iW).S(MyN).AnyWallIsActive = True Then
                        For i = 0 To UB
                            If Me.Stages(MyN).STAT(i).SpringHasFailed = False Then
                                Nact = Nact + 1
                                ReDim Preserve Res(Nact)
                                ' Only runs whose spring solution succeeded contribute.
                                Res(Nact) = System.Math.Abs(Staging(iW).S(MyN).STAT(i).FSembed)
                            Else
                                NF = NF + 1
                            End If
                        Next i
                    End If
                    If NF > 0 Then MyTitle = MyTitle & vbCrLf & " Note: " & System.Math.Round(CDbl(NF * 100) / (UB + 1), 1) & " % Model Failure, Results Not Included"
                Else
                    ' Without springs or FE, the array has one slot per run in run order.
                    ReDim Res(UB)
                    For i = 0 To UB
                        Res(i) = System.Math.Abs(Staging(iW).S(MyN).STAT(i).FSembed)
                    Next i
                End If
            End If
            Return Res
        End Function
        ''' <summary>
        ''' All-stage merge for FSembed. Unlike the shear and displacement envelopes, each stage
        ''' assigns rather than takes a maximum, so the last stage reaching an index wins. For
        ''' example, [1.5, 1.8, 2.0] then [1.2, 1.4] gives [1.2, 1.4, 2.0].
        ''' </summary>
        Public Function ReturnWallStatisticalResultsFSembed(ByRef iW As Integer, ByRef MyTitle As String) As Double()
            Dim i As Integer
            Dim Res() As Double = Nothing

            MyTitle = "Wall" & Staging(iW).MyWall.Name & ": FS Embedment for all stages"
            MyTitle = MyTitle & " (" & ProjectInfo.UnitD & ")"

            For i = 0 To Me.GetNumberOfStages
                Dim s1 As String = ""
                Dim tempSR() As Double
                tempSR = ReturnWallStatisticalResultsFSembed(iW, i, s1)
                If tempSR Is Nothing = False Then
                    Dim UB2 As Integer = -1
                    If Res Is Nothing = False Then UB2 = Res.GetUpperBound(0)
                    Dim UB As Integer = tempSR.GetUpperBound(0)
                    ReDim Preserve Res(System.Math.Max(UB2, UB))
                    For j = 0 To UB
                        ' Assignment, not Max: a later stage replaces the earlier value at index
                        ' j.
                        Res(j) = System.Math.Abs(tempSR(j))
                    Next
                End If
            Next i
            Return Res
        End Function
        ''' <summary>
        ''' Smallest positive confidence-level FSembed over all stages. Values of 0 or below are
        ''' ignored, for example stages with 1.3, 0 and 1.1 give 1.1.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsFSEmbedConfidenceMin(ByRef iW As Integer) As Double
            Dim i As Integer
            Dim Result As Double
            ' 10000 acts as a "nothing found" sentinel; any real positive factor of safety below
            ' it replaces it.
            Result = 10000.0#

            For i = 0 To Me.GetNumberOfStages
                If Staging(iW).S(i).STAT_ConfidenceParameters.FSembed > 0 Then
                    Result = System.Math.Min(Staging(iW).S(i).STAT_ConfidenceParameters.FSembed, Result)
                End If
            Next i
            ' If no stage had a positive value the sentinel is still there, and 0 is returned
            ' instead.
            If Result = 10000 Then Result = 0
            Return Result
        End Function
        ''' <summary>
        ''' Per-stage passive factor of safety (FSpass magnitudes), with the same filtering rules as
        ''' the other per-stage FS functions.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsFSpassive(ByRef iW As Integer, ByRef MyN As Integer, ByRef MyTitle As String) As Double()
            Dim UB As Integer = Staging(iW).S(MyN).STAT.GetUpperBound(0)
            Dim Nact As Integer = -1
            Dim i As Integer
            Dim NF As Integer = 0 'number of iterations that the solution did not converge.
            Dim Res() As Double = Nothing
            If Staging(iW).S(MyN).AnyWallIsActive = False Then
                If RunInSilentMode = False Then MsgBox("Wall is not active for this stage." & vbCrLf & "Statistical results can not be generated.", MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Warning")
            Else
                MyTitle = "Wall: " & Staging(iW).MyWall.Name & ": Stage: " & (MyN) & ": FS Embedment.Passive)"
                If UseConventional = False Then
                    Exit Function
                End If
                If UseSprings = True Or Me.UseFE Then
                    If Staging(iW).S(MyN).AnyWallIsActive = True Then
                        For i = 0 To UB
                            If Me.Stages(MyN).STAT(i).SpringHasFailed = False Then
                                Nact = Nact + 1
                                ReDim Preserve Res(Nact)
                                ' Magnitude of the passive FS for a run that converged.
                                Res(Nact) = System.Math.Abs(Staging(iW).S(MyN).STAT(i).FSpass)
                            Else
                                NF = NF + 1
                            End If
                        Next i
                    End If
                    If NF > 0 Then MyTitle = MyTitle & vbCrLf & " Note: " & System.Math.Round(CDbl(NF * 100) / (UB + 1), 1) & " % Model Failure, Results Not Included"
                Else
                    ReDim Res(UB)
                    For i = 0 To UB
                        Res(i) = System.Math.Abs(Staging(iW).S(MyN).STAT(i).FSpass)
                    Next i
                End If
            End If
            Return Res
        End Function
        ''' <summary>
        ''' Per-stage basal factor of safety (FSbasal magnitudes), with the same active-wall,
        ''' conventional-analysis and failed-run handling.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsFSbasal(ByRef iW As Integer, ByRef MyN As Integer, ByRef MyTitle As String) As Double()
            Dim UB As Integer = Staging(iW).S(MyN).STAT.GetUpperBound(0)
            Dim Nact As Integer = -1
            Dim i As Integer
            Dim NF As Integer = 0 'number of iterations that the solution did not converge.
            Dim Res() As Double = Nothing
            If Staging(iW).S(MyN).AnyWallIsActive = False Then
                If RunInSilentMode = False Then MsgBox("Wall is not active for this stage." & vbCrLf & "Statistical results can not be generated.", MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Warning")
            Else
                MyTitle = "Wall: " & Staging(iW).MyWall.Name & ": Stage: " & (MyN) & ": FS Basal)"
                If UseConventional = False Then
                    Exit Function
                End If
                If UseSprings = True Or Me.UseFE Then
                    If Staging(iW).S(MyN).AnyWallIsActive = True Then
                        For i = 0 To UB
                            If Me.Stages(MyN).STAT(i).SpringHasFailed = False Then
                                Nact = Nact + 1
                                ReDim Preserve Res(Nact)
                                Res(Nact) = System.Math.Abs(Staging(iW).S(MyN).STAT(i).FSbasal)
                            Else
                                NF = NF + 1
                            End If
                        Next i
                    End If
                    ' As elsewhere, the note reports failed runs as a share of all runs.
                    If NF > 0 Then MyTitle = MyTitle & vbCrLf & " Note: " & System.Math.Round(CDbl(NF * 100) / (UB + 1), 1) & " % Model Failure, Results Not Included"
                Else
                    ReDim Res(UB)
                    For i = 0 To UB
                        Res(i) = System.Math.Abs(Staging(iW).S(MyN).STAT(i).FSbasal)
                    Next i
                End If
            End If
            Return Res
        End Function
        ''' <summary>
        ''' Per-stage slope stability factors of safety. Unlike the other FS functions, this one
        ''' does not filter failed spring runs, so Res(i) always matches run i. It returns Nothing
        ''' when there are no runs, slope stability was not calculated, or conventional analysis is
        ''' off.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsFSslope(ByRef iW As Integer, ByRef MyN As Integer, ByRef MyTitle As String) As Double()
            Dim UB As Integer = Staging(iW).S(MyN).STAT.GetUpperBound(0)
            ' No runs for this stage: the function leaves early with Nothing and MyTitle
            ' unchanged.
            If UB < 0 Then Exit Function
            ' Whether slope stability was calculated is read from wall 0's staging for this stage,
            ' while the values below come from Staging(iW).
            If Staging(0).S(MyN).SlopeStabIsCalculated = False Then
                If RunInSilentMode = False Then MsgBox("slope stability not calculated." & vbCrLf & "Statistical results can not be generated.", MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Warning")
            Else
                Dim i As Integer
                MyTitle = "Stage: " & (MyN) & ", " & Staging(0).S(MyN).Name & ": FS Slope"
                If Me.UseConventional = False Then
                    Exit Function
                End If
                Dim Res() As Double
                ReDim Res(UB)
                For i = 0 To UB
                    Res(i) = System.Math.Abs(Staging(iW).S(MyN).STAT(i).FSslope)
                Next
                Return Res
            End If
        End Function
        ''' <summary>
        ''' All-stage merge for slope FS. Each stage overwrites the indices it covers, so the last
        ''' contributing stage wins per index, as in the FSembed merge.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsFSslope(ByRef iW As Integer, ByRef MyTitle As String) As Double()
            Dim i As Integer
            Dim Res() As Double = Nothing

            MyTitle = "Slope stability FS for all stages"
            MyTitle = MyTitle & " (" & ProjectInfo.UnitD & ")"

            For i = 0 To Me.GetNumberOfStages
                Dim s1 As String = ""
                Dim tempSR() As Double
                tempSR = ReturnWallStatisticalResultsFSslope(iW, i, s1)
                If tempSR Is Nothing = False Then
                    Dim UB2 As Integer = -1
                    If Res Is Nothing = False Then UB2 = Res.GetUpperBound(0)
                    Dim UB As Integer = tempSR.GetUpperBound(0)
                    ReDim Preserve Res(System.Math.Max(UB2, UB))
                    For j = 0 To UB
                        Res(j) = System.Math.Abs(tempSR(j))
                    Next
                End If
            Next i
            Return Res
        End Function
        ''' <summary>
        ''' Smallest positive confidence-level FSslope over all stages. It uses the same 10000
        ''' sentinel, and 0 is returned when no stage has a positive value.
        ''' </summary>
        Public Function ReturnWallStatisticalResultsFSslopeConfidenceMin(ByRef iW As Integer) As Double
            Dim i As Integer
            Dim Result As Double
            Result = 10000.0#

            For i = 0 To Me.GetNumberOfStages
                If Staging(iW).S(i).STAT_ConfidenceParameters.FSslope > 0 Then
                    Result = System.Math.Min(Staging(iW).S(i).STAT_ConfidenceParameters.FSslope, Result)
                End If
            Next i
            If Result = 10000 Then Result = 0
            Return Result
        End Function
        ''' <summary>
        ''' True as soon as any stage both requests slope stability and has it calculated; both
        ''' flags are read from wall 0's staging.
        ''' </summary>
        Public Function HasSlopeStabilityAnalysisResult() As Boolean
            Dim i As Integer
            For i = 0 To GetNumberOfStages()
                If Staging(0).S(i).AnalyzeSlopeStability = True Then
                    If Staging(0).S(i).SlopeStabIsCalculated = True Then
                        HasSlopeStabilityAnalysisResult = True
                        Exit Function
                    End If
                End If
            Next
            HasSlopeStabilityAnalysisResult = False
        End Function
        ''' <summary>
        ''' Stage indices past the last stage are clamped to it. The result is True only when EQ_Use
        ''' is on and at least one acceleration component is nonzero; otherwise the implicit False
        ''' is returned.
        ''' </summary>
        Public Function IsSeismic(ByRef MyN1 As Integer) As Boolean
            Dim MyN As Integer = System.Math.Min(MyN1, Me.GetNumberOfStages)
            If Me.Staging(0).S(MyN).EQ_Use = True Then
                'yes, this might be a seismic situation - check acceleration
                If Me.Staging(0).S(MyN).EQ_ax <> 0 Or Me.Staging(0).S(MyN).EQ_ay <> 0 Then
                    IsSeismic = True
                Else
                    'not seismic or incorrectly applied 
                End If
            End If
        End Function
        ''' <summary>
        ''' Resets the beam check to no overstress with factor 1, then enables the case's overstress
        ''' factor only when the load case is a service case, carries overstress, and the selected
        ''' steel code is a service code. Resetting first means a previous factor never carries
        ''' over.
        ''' </summary>
        Public Sub SetBeamCheckOverstress(ByRef tempUserCase As MOD_SoilCodes.SoilCodeCase, ByRef MyBM As MOD_SteelBeams.Beam_Check)
            MyBM.HasOverstress = False
            MyBM.Overstress = 1.0#
            If tempUserCase.IsService = True Then
                If tempUserCase.HasOverstress = True Then
                    If MOD_SteelCodes.SteelCodes(Me.MySteelCode).IsService = True Then
                        MyBM.HasOverstress = True
                        MyBM.Overstress = tempUserCase.Overstress
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Same three-way condition as SetBeamCheckOverstress, but returns the factor: the case's
        ''' Overstress when all hold, otherwise 1.0.
        ''' </summary>
        Public Function ReturnSteelCheckASDOverstress(ByRef tempUserCase As MOD_SoilCodes.SoilCodeCase) As Double
            If tempUserCase.IsService = True Then
                If tempUserCase.HasOverstress = True Then
                    If MOD_SteelCodes.SteelCodes(Me.MySteelCode).IsService = True Then
                        ReturnSteelCheckASDOverstress = tempUserCase.Overstress
                    Else
                        ReturnSteelCheckASDOverstress = 1.0#
                    End If
                Else

                    ReturnSteelCheckASDOverstress = 1.0#
                End If
            Else
                ReturnSteelCheckASDOverstress = 1.0#
            End If
        End Function

        Public Function SoilAt_XYZ_DS(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseRadians As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef ForceNailMassParametersB As Boolean, ByRef Slabs() As MOD_ConcreteSections.ConcreteSection, ByRef Borings As List(Of MOD_BoringClass.Boring), ByRef P3 As MOD_3D_Project.Project3D_Deep) As MODsoils.Soil
            ' Delegates to the module-level lookup, adding this section itself, the boring at
            ' BoringIndex, the section's custom line mode, and a final argument of 0.
            SoilAt_XYZ_DS = ModMain.SoilAt_XYZ_DS(MyN, X, Z, Me, Borings(BoringIndex), MySoils, tempUserCode, UseRadians, Me.UseCustomLineMode, UseSlopeCodeB, ForceNailMassParametersB, Slabs, P3, 0.0#)
        End Function
        Public Function GroundElev(ByRef MyN As Integer) As Double
            ' Ground elevation next to the wall is the higher of the last left-surface point and
            ' the first right-surface point. Both surface arrays must hold at least one point.
            GroundElev = System.Math.Max(Staging(0).S(MyN).SurfaceL(Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y, Staging(0).S(MyN).SurfaceR(0).Y)
        End Function
        Public Function GroundElev(ByRef MyN1 As Integer, ByRef MySide As Integer) As Double
            ' The stage is clamped to the last stage. MySide of 0 or below selects the left
            ' surface's last point; any positive value selects the right surface's first point.
            Dim MyN As Integer = System.Math.Min(MyN1, Me.GetNumberOfStages)
            If MySide <= 0 Then
                Return Staging(0).S(MyN).SurfaceL(Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y
            Else
                Return Staging(0).S(MyN).SurfaceR(0).Y
            End If
        End Function
        ''' <summary>
        ''' Copies the inputs into locals so that the rotation below does not change the caller's
        ''' ByRef coordinates.
        ''' </summary>
        Public Function PointIsOnSide(ByRef MyN As Integer, ByRef x11 As Double, ByRef y11 As Double, ByRef Windex As Integer) As Integer
            'returns -1 if the point is left of the wall
            'returns +1 if the point is on the right or on the wall
            Dim X As Double = x11
            Dim y As Double = y11
            ' When the section is at an angle, the point is rotated by -AngleFromY degrees about
            ' the wall's X, Y, so the comparison uses wall-aligned coordinates.
            If Me.AngleFromY <> 0 Then Call Rotate_Coordinates(X, y, Me.Staging(Windex).MyWall.X, Me.Staging(Windex).MyWall.Y, MOD_Math.RAD(-Me.AngleFromY))
            ' A point exactly at the wall's X falls in this branch and returns -1.
            If X <= Me.Staging(Windex).MyWall.X Then
                PointIsOnSide = -1
            Else
                PointIsOnSide = 1
            End If
        End Function
        ''' <summary>
        ''' Applies the case's partial factors to a soil. The friction angle is reduced through its
        ''' tangent: phi 30 with F_Fr 1.25 gives tan 0.5774 / 1.25 = 0.4619, so about 24.786 degrees
        ''' after rounding to three decimals. c and Su are divided by their factors. A factor of
        ''' exactly 1 leaves its property untouched.
        ''' </summary>
        Public Function SoilAdjustDueToDesignApproach(ByRef mySL As MODsoils.Soil, ByRef S As MOD_SoilCodes.SoilCodeCase) As MODsoils.Soil
            SoilAdjustDueToDesignApproach = mySL
            If S.F_Fr <> 1 Then SoilAdjustDueToDesignApproach.FR = System.Math.Round(System.Math.Atan(System.Math.Tan(MOD_Math.RAD(SoilAdjustDueToDesignApproach.FR)) / S.F_Fr) * 180 / System.Math.PI, 3)
            If S.F_C <> 1 Then SoilAdjustDueToDesignApproach.c *= (1.0# / S.F_C)
            If S.F_Su <> 1 Then SoilAdjustDueToDesignApproach.Su *= (1.0# / S.F_Su)
        End Function
        Public Sub AdjustSoilsForDesignApproach(ByRef SL As List(Of MODsoils.Soil))
            ' Uses case 0 of the current user soil code. The code is reset before being filled so
            ' no stale values remain.
            Dim k As Integer = Return_CurrentUserSoilCode()
            Dim tempUserCode As New MOD_SoilCodes.General_SoilCode
            MOD_SoilCodes.Reset_SoilCode(tempUserCode)
            Return_TempUserCode(0, k, tempUserCode)
            AdjustSoilsForDesignApproach(SL, tempUserCode.S(0))
        End Sub
        ''' <summary>
        ''' Calls SoilAdjustDueToDesignApproach on each soil in SL; the returned soil is not stored
        ''' back into the list.
        ''' </summary>
        Public Sub AdjustSoilsForDesignApproach(ByRef SL As List(Of MODsoils.Soil), ByRef S As MOD_SoilCodes.SoilCodeCase)
            Dim i As Integer
            For i = 0 To SL.Count - 1
                SoilAdjustDueToDesignApproach(SL(i), S)
            Next i
        End Sub
        ''' <summary>
        ''' Mmax is a maximum of moment divided by section modulus S, and Rmax is a maximum of
        ''' reaction divided by support S. Both are reset at the start, so they describe only the
        ''' current results.
        ''' </summary>
        Public Sub SetMaxMinMomentsReactions(ByRef WallSections() As MOD_Walls.Wall)
            'SIMPLE METHOD: Goes through all the stages and over all the walls to find the maximum positive and negative moments
            Mmax = 0.0#
            Rmax = 0.0#
            Dim i As Integer
            For i = 0 To Me.GetNumberOfWalls()
                Mmax = System.Math.Max(Mmax, System.Math.Abs(Staging(i).Wres.RES.MmaxP / Staging(i).MyWall.S()))
                Mmax = System.Math.Max(Mmax, System.Math.Abs(Staging(i).Wres.RES.MmaxN / Staging(i).MyWall.S()))
            Next i
            'UPDATED METHOD (Sept 2017): goes through all the wall elements to get a global envelope. This method doesn't require all walls to be active on all the stages
            Try
                ' Any exception in the element envelope is swallowed, leaving Mmax at the per-wall
                ' value computed above.
                If WallElements.Count > 0 Then
                    ' The global envelope is initialised from the whole element list before
                    ' MmaxN/MmaxP are read, so those values are current.
                    Call WallElements(0).SetInitialGlobalEnvelope(WallElements)
                    For i = 0 To WallElements.Count - 1
                        ' Each element's moment is divided by S of the wall section indexed by its
                        ' first WallProperty entry.
                        Mmax = System.Math.Max(Mmax, System.Math.Abs(WallElements(i).MmaxN / WallSections(WallElements(i).WallProperty(0)).S))
                        Mmax = System.Math.Max(Mmax, System.Math.Abs(WallElements(i).MmaxP / WallSections(WallElements(i).WallProperty(0)).S))
                    Next i
                End If
            Catch ex As System.Exception

            End Try
            Try
                ' Starts at -1, so Rmax stays -1 when there are no supports. On an exception, it
                ' keeps whatever maximum was reached before the failure.
                Rmax = -1.0#
                For i = 0 To Supports.Count - 1
                    Rmax = System.Math.Max(Rmax, System.Math.Abs(Supports(i).Rmax) / Supports(i).S)
                    Rmax = System.Math.Max(Rmax, System.Math.Abs(Supports(i).Rmin) / Supports(i).S)
                Next i
            Catch ex As System.Exception

            End Try
        End Sub
        ''' <summary>
        ''' Largest displacement magnitude over all walls, taken from their DXmax/DXmin; the
        ''' function value starts at its default 0.
        ''' </summary>
        Public Function GetMaxDX() As Double
            Dim i As Integer
            For i = 0 To Me.GetNumberOfWalls()
                GetMaxDX = System.Math.Max(GetMaxDX, System.Math.Max(System.Math.Abs(Staging(i).Wres.DXmax), System.Math.Abs(Staging(i).Wres.DXmin)))
            Next i
        End Function
        ''' <summary>
        ''' When DontUseWalls is set, removes the walls' effect from every stage. The ground step at
        ''' each wall is levelled, base walls are switched off, and every support and extended wall
        ''' element is marked inactive in all entries of its IsActive array.
        ''' </summary>
        Public Sub AdjustStagesForNoWalls()
            If DontUseWalls = True Then
                'do not use the walls that have been input in the model, as support should not be modeled as walls
                Dim i As Integer
                Dim j As Integer
                For j = 0 To Me.GetNumberOfStages()
                    For i = 0 To Me.GetNumberOfWalls()
                        ' Runs before the base wall is deactivated, so the right surface starts at
                        ' the same point where the left surface ends.
                        PassLastLeftPointToRight(Me.Staging(i).S(j))
                        Me.Staging(i).S(j).BaseWallIsActive = False
                    Next i
                Next j
                'make all supports inactive as we are instructed not to use walls here
                For Each S In Me.Supports
                    Call ArraySetVal(S.IsActive, 0.0#)
                Next
                'make all extended elements inactive as we are instrcuted not to use walls here
                For Each EE In Me.WallElements
                    Call ArraySetVal(EE.IsActive, 0.0#)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Copies the last left-surface point into the first right-surface point. Nothing is done
        ''' when SurfaceR is Nothing or empty, but SurfaceL must have at least one point.
        ''' </summary>
        Private Sub PassLastLeftPointToRight(ByRef s As MOD_StageClass.Stage)
            If s.SurfaceR Is Nothing = False Then
                If s.SurfaceR.GetUpperBound(0) >= 0 Then
                    s.SurfaceR(0).Y = s.SurfaceL(s.SurfaceL.GetUpperBound(0)).Y
                    s.SurfaceR(0).X = s.SurfaceL(s.SurfaceL.GetUpperBound(0)).X
                End If
            End If
        End Sub
        Public Function ReturnSlopeSearchAssumptionsOnStage(ByRef MyN As Integer) As MOD_SlopeStabl.SlopeSearch
            'ID: 260112
            ReturnSlopeSearchAssumptionsOnStage = Nothing
            ' Finds the per-stage slope search assumptions for this stage number; a negative index
            ' means none were stored for the stage.
            Dim ii As Integer = MOD_SlopeStabilityStage.SlopeStabilityStageAssumptions.GetObjectIndexFromStageNumber(Me.SlopeStageAssumptions, MyN)
            If ii < 0 Then
                'this may be a case of legacy instance, use the global values
                Return Me.SlopeSR(0)
            Else
                ' A match returns that stage's own SlopeSR. Otherwise the section-wide SlopeSR(0)
                ' is used.
                Return Me.SlopeStageAssumptions(ii).SlopeSR
            End If
        End Function
        ''' <summary>
        ''' Each later rule overrides the earlier ones. The default is the case's F_QskinNails, then
        ''' the test value if qskin tests are used, then the stage's user FS_TiebackGEO if the code
        ''' allows it. With UseSlopeCodeB, the factor comes from the slope code instead, and the
        ''' user value is ignored.
        ''' </summary>
        Public Function ReturnFSgeoSoilNails(ByRef MyN As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByVal UseSlopeCodeB As Boolean) As Double
            ReturnFSgeoSoilNails = tempUserCode.S(0).F_QskinNails
            If Me.SlopeSR(0).SoilNails_UseQskinTests = True Then ReturnFSgeoSoilNails = tempUserCode.S(0).F_QskinNailsTests
            If tempUserCode.S(0).AllowFSgeoUSER = True Then ReturnFSgeoSoilNails = Me.Staging(0).S(MyN).FS_TiebackGEO

            If UseSlopeCodeB = True Then
                ' The slope code is addressed by SlopeSR(0)'s code index and case, not by
                ' tempUserCode.
                ReturnFSgeoSoilNails = MOD_SoilCodes.SoilCodes(Me.SlopeSR(0).SoilCode_Index).S(Me.SlopeSR(0).SoilCode_Case).F_QskinNails

                If Me.SlopeSR(0).SoilNails_UseQskinTests = True Then ReturnFSgeoSoilNails = MOD_SoilCodes.SoilCodes(Me.SlopeSR(0).SoilCode_Index).S(Me.SlopeSR(0).SoilCode_Case).F_QskinNailsTests
            End If
        End Function
    End Class 'DesignSection
End Module 'MOD_DesignSection
