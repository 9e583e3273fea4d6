Imports System.Collections.Generic
Imports ZedGraph
Imports System.Math
Imports MathNet.Numerics.Distributions
Imports HelixPile.MODgraphs
Imports HelixPile.ModDeepFound
Imports HelixPile.ModMain

Partial Module MOD_SlopeActivePassive


    Partial Public Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface

        ''' <summary>
        ''' Adaptive Simulated Annealing with force-gradient control for active force analysis.
        ''' Uses successive acceptance provisions informed by force gradient to dynamically 
        ''' adjust the annealing effort, improving speed while maintaining solution quality.
        ''' </summary>
        Public Sub AnalyzeActiveSurfaceSimulatedAnnealingAdaptive(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)

            Dim tempStr As String
            Dim UseReversals As Boolean
            Dim Use_EQK As Boolean = True  'this should be this way for all Analysissubs that involve intersects with a water surface
            Dim SlopeIsUpToLeft As Boolean
            Dim EQKcf As Double = 0.0#
            ' DR_Side <= 0 means the slope rises to the left and no reversal is used; any positive
            ' value turns reversals on and leaves SlopeIsUpToLeft False.
            Dim DR_Side As Integer = Me.DR_Side
            If DR_Side <= 0 Then
                SlopeIsUpToLeft = True
            Else
                UseReversals = True
            End If

            Dim MaxLoop As Integer
            Dim TempLoops As Integer
            Dim TempDecay As Double
            Dim SAspeed As Integer
            Dim Speed10 As Integer
            Dim DoOnce As Boolean
            GetSAParameters(MaxLoop, TempDecay, TempLoops, SAspeed, Speed10, DoOnce, SL)

            'Adaptive parameters
            Dim MinIterations As Integer = System.Math.Max(10, SL.AUTO_nP)
            Dim BaseStepSize As Double = 3.0  'Initial step scale
            Dim BaseTemperature As Double = 3.0  'Initial temperature

            ' Minimum loop count before the convergence exit below may fire.
            Dim NoChangeThreshold As Integer = If(SASpeedMode = 1, 5, 8)

            ' For example, ForceTolerance = 0.05 gives 0.0005, which is raised to the 0.001 floor.
            Dim ToleranceScaled As Double = System.Math.Max(SL.ForceTolerance / 100.0, 0.001)  'this is the tolerance of change in the SA search to accept inital work

            Dim EQC_weight As Double = 1.0 - RC_Side

            Dim UsefulDomainLeft As Double = SL.AUTO_XLmax - SL.AUTO_XLmin
            Dim UsefulDomainRight As Double = Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin)
            Dim YrangeGround As Double = Array_FindMax(Zground) - Array_FindMin(Zground)
            Dim UsefulDomainX As Double = Math.Max(UsefulDomainLeft, UsefulDomainRight)

            ' Precompute feasible directions
            Dim FeasibleDirectionsX(8) As Integer
            Dim FeasibleDirectionsY(8) As Integer
            AUTO_SetDirectionVectors(FeasibleDirectionsX, FeasibleDirectionsY)

            ' Initialize solution objects
            Dim BestSolution As New ModBorings.SurfaceLine
            Dim CurrentSolution As New ModBorings.SurfaceLine
            Dim TrialSolution As New ModBorings.SurfaceLine

            ' Sentinel value; a seed must exceed it, and the finalization check below relies on
            ' it.
            Dim BestForce As Double = -1.0E+06
            Dim CurrentForce As Double = -1.0E+06
            Dim TrialForce As Double
            Dim LastForce As Double = -1.0E+06

            ' Ring buffer for efficient force tracking (avoids shifting)
            Dim ForceBuffer(9) As Double  ' Store recent force differences
            Dim ForceBufferIndex As Integer = 0
            ' Starts at 1.0, not at BaseStepSize; BaseStepSize feeds StepScale only.
            Dim CurrentBaseStepSize As Double = 1.0
            Dim LastForceDifference As Double = 0.0
            Dim LowGradientCount As Integer = 0
            Dim PlateauFactor As Double = 1.0

            ' Track successful moves by position index for better learning
            Dim PositionSuccessCount(MinIterations) As Integer
            Dim PositionTryCount(MinIterations) As Integer

            tempStr = "Stage " & MyN & ": Initializing Adaptive SA for Active Force Search (Force-Gradient Control)" & vbCrLf
            Update_TXTbox(TXT_Up, tempStr)

            Dim DoGlobalSeedOk As Boolean = False
            If OptUseCustomSurface Then
                Dim TestSlopeVE As New SlopePoint
                Dim TestSliceWeight As Double = 0.0
                Dim SurfaceLineFull As Boolean = True
                'this is for custom surface translation/rotation only

                BestForce = CustomSurface_HorizontalForce(UseReversals, SurfaceLineFull, EQKcf, MyN, DS, tempUserCode, MyB, MySoils, SL, TestSlopeVE, TestSliceWeight, Windex, UserSoilCase1, Xground, Zground, True, DS.Staging(0).S(MyN).CustomSlopeSurface(0), UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0#, 0.0#, 0.0#, Use_EQK, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, EQC_weight, IncludeNailsInRes, P3)
                ' A NaN force from the custom surface falls through to the grid seeding.
                If Not Double.IsNaN(BestForce) Then
                    CurrentForce = BestForce
                    LastForce = BestForce
                    DS.Staging(0).S(MyN).CustomSlopeSurface(0).Copy(DS.Staging(0).S(MyN).CustomSlopeSurface(0), BestSolution)
                    DS.Staging(0).S(MyN).CustomSlopeSurface(0).Copy(DS.Staging(0).S(MyN).CustomSlopeSurface(0), CurrentSolution)
                    DoGlobalSeedOk = True
                    tempStr = "Adaptive SA using custom surface, Force = " & Math.Round(BestForce, 3) & DS.ProjectInfo.UnitF & vbCrLf
                    Update_TXTbox(TXT_Up, tempStr)
                End If
            End If

            If Not DoGlobalSeedOk Then
                ' Build a coarse candidate set without heavy checks
                Dim Ngrid As Integer = 8
                ' Grid of 9 by 9 = 81 candidates, both range ends included.
                Dim StepXL As Double = (SL.AUTO_XLmax - SL.AUTO_XLmin) / Ngrid
                Dim StepXR As Double = (SL.AUTO_XRmax - SL.AUTO_XRmin) / Ngrid
                For i As Integer = 0 To Ngrid
                    For j As Integer = 0 To Ngrid
                        ' A failing candidate is skipped alone; the grid continues.
                        Try
                            Dim xL As Double = SL.AUTO_XLmin + StepXL * i
                            Dim xR As Double = SL.AUTO_XRmin + StepXR * j
                            Dim TestLine As New ModBorings.SurfaceLine()
                            If GenerateReasonableTrialCustomSurfacePassiveWedge(MyN, DS, xL, xR, TestLine, MinIterations, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3) _
               AndAlso SlopeSurfaceMeetsAngleLimitCriteria(TestLine, Xground, Zground, SL) Then
                                Dim sFS As Double = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, TestLine, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, UseReversals, EQKcf, Use_EQK, EQC_weight, P3)
                                If Not Double.IsNaN(sFS) AndAlso sFS > BestForce Then
                                    BestForce = sFS : CurrentForce = sFS : LastForce = sFS
                                    TestLine.Copy(TestLine, BestSolution)
                                    TestLine.Copy(TestLine, CurrentSolution)
                                    DoGlobalSeedOk = True
                                End If

                            End If
                        Catch ex As Exception
                        End Try
                    Next
                Next
                If DoGlobalSeedOk Then
                    tempStr = "Adaptive SA generated initial surface, Force = " & Math.Round(BestForce, 3) & DS.ProjectInfo.UnitF & vbCrLf
                    Update_TXTbox(TXT_Up, tempStr)
                Else
                    tempStr = "Stage " & MyN & ": Unable to generate valid initial surface. Aborting Adaptive SA calculations."
                    Update_TXTbox(TXT_Up, tempStr)
                    'in this event, bail; there is no point in doing the loops as no movement seems tenable with the angle criteria
                    Exit Sub
                End If
            End If

            ' Exploration runs even after a good custom seed, and replaces the seed only with a
            ' larger force.
            Dim ExplorationLines As New List(Of ModBorings.SurfaceLine)
            GenerateExplorationSurfacesForActiveForceAnalysis(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, MinIterations, ExplorationLines, SAspeed, Xground, Zground)

            For Each ExploratoryLine As ModBorings.SurfaceLine In ExplorationLines
                Try
                    If SlopeSurfaceMeetsAngleLimitCriteria(ExploratoryLine, Xground, Zground, SL) Then
                        Dim ExploreFS As Double = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, ExploratoryLine, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, UseReversals, EQKcf, Use_EQK, EQC_weight, P3)
                        If Not Double.IsNaN(ExploreFS) AndAlso ExploreFS > BestForce Then
                            BestForce = ExploreFS : CurrentForce = ExploreFS : LastForce = ExploreFS
                            ExploratoryLine.Copy(ExploratoryLine, BestSolution)
                            ExploratoryLine.Copy(ExploratoryLine, CurrentSolution)
                            tempStr = "Better exploration surface found, Force = " & Math.Round(BestForce, 3) & DS.ProjectInfo.UnitF & vbCrLf
                            Update_TXTbox(TXT_Up, tempStr)
                        End If

                    End If
                Catch ex As Exception
                End Try
            Next


            tempStr = "Stage " & MyN & ": Starting Adaptive SA optimization for maximum active force" & vbCrLf
            Update_TXTbox(TXT_Up, tempStr)

            ' Initialize adaptive step size control variables
            Dim StepScale As Double = BaseStepSize
            Dim CurrentTemperature As Double = BaseTemperature
            Dim SuccessRate As Double = 0.5  ' Track acceptance rate
            Dim TargetSuccessRate As Double = 0.5
            Dim RecentSuccessCount As Integer = 0
            Dim LastIterationCount As Integer = 0
            Dim IterationsSinceImprovement As Integer = 0
            Dim LastProgressTime As DateTime = Now()
            Dim ProgressInterval As Integer = 300  ' ms

            ' Main SA loop with adaptive parameters
            For MSPUloop As Integer = 1 To MaxLoop
                RecentSuccessCount = 0
                LastIterationCount = 0

                If MSPUloop > 1 Then
                    ' FORCE-GRADIENT CONTROL MECHANISM
                    ' Calculate current force gradient (absolute change between iterations)
                    LastForceDifference = Math.Abs(CurrentForce - LastForce)

                    ' Store in ring buffer (more efficient than shifting array)
                    ForceBuffer(ForceBufferIndex) = LastForceDifference
                    ForceBufferIndex = (ForceBufferIndex + 1) Mod 10

                    ' Calculate average gradient over recent iterations
                    Dim AvgGradient As Double = 0
                    For i As Integer = 0 To 9
                        AvgGradient += ForceBuffer(i)
                    Next
                    ' Divides by 10 even before ten loops have filled the buffer, so early
                    ' averages are pulled toward zero and the high-gradient branch fires more
                    ' readily.
                    AvgGradient /= 10

                    ' Base step size adjustment on force gradient
                    If LastForceDifference > AvgGradient * 2.0 Then
                        ' High gradient = far from optimum, reduce step size to search more carefully
                        CurrentBaseStepSize = Math.Max(CurrentBaseStepSize * 0.8, 0.3)
                        LowGradientCount = 0  ' Reset low gradient counter
                    ElseIf LastForceDifference < AvgGradient * 0.5 Then
                        ' Low gradient = close to optimum, increase step size
                        CurrentBaseStepSize = Math.Min(CurrentBaseStepSize * 1.2, 3.0)
                        LowGradientCount += 1  ' Increment low gradient counter
                    Else
                        ' Moderate gradient = we are exploring efficiently, make small change
                        CurrentBaseStepSize = CurrentBaseStepSize * 0.95 + 0.05
                    End If
                    'when LowGradientCount climbs to a high value, we have
                    'exhausted adjustments and we may need to do a plateau reset to see if we 
                    'can find a new opening 
                    If LowGradientCount > 15 Then
                        PlateauFactor = 2.0  'this is used to increase the amount of randomness in the iterations to hopefully knock us into a different area and break the plateau
                        LowGradientCount = 0
                        tempStr = "Stage " & MyN & ": Plateau detected, boosting exploration" & vbCrLf
                        Update_TXTbox(TXT_Up, tempStr)
                    Else
                        PlateauFactor = Math.Max(PlateauFactor * 0.9, 1.0)  'If we have not just reset the plateau, let the PlateauFactor be gradually reduced so that once we find a good spot we want to stay focused
                    End If

                End If

                ' Calculate current dimensions for this iteration
                Dim CurrentStepSizeX As Double = StepScale * PlateauFactor
                ' Calculate effective temperature
                Dim EffectiveTemp As Double = CurrentTemperature * PlateauFactor

                ' Calculate number of actual iterations to perform
                Dim NumSeeds As Integer = CInt(TempLoops * (0.5 + 0.5 / Math.Max(CurrentBaseStepSize, 0.5)))
                Dim CoinFlip As Double
                For HsPU As Integer = 1 To NumSeeds
                    Try
                        ' Copy current solution to proposal
                        CurrentSolution.Copy(CurrentSolution, TrialSolution)

                        Dim TPoint As Integer
                        Dim PointDegreesOfFreedom As Integer = TrialSolution.PT.GetUpperBound(0)
                        Dim IndexBegin As Integer = 0  'just let the exploration happen over the entire range
                        Dim IndexEnd As Integer = PointDegreesOfFreedom


                        ' Weight selection toward points with better success history
                        If (MSPUloop > 20 AndAlso Rnd() < 0.7) Then
                            'Select point with success-history influence
                            TPoint = SelectPointBasedOnSuccessRestricted(PositionSuccessCount, PositionTryCount, IndexBegin, IndexEnd)
                        Else
                            ' Random point selection with boundary preference
                            If Rnd() < 0.2 Then
                                'infrequently, try extreme correlations
                                If Rnd() < 0.5 Then TPoint = IndexBegin Else TPoint = IndexEnd
                            Else
                                ' Interior point only. For example, with an upper bound of 10,
                                ' CInt(Rnd*8) gives 0 to 8, so TPoint is 1 to 9; the end points
                                ' are picked only on the 20% branch above.
                                TPoint = CInt(Rnd() * (PointDegreesOfFreedom - 2)) + 1
                            End If
                        End If

                        'final check on the index 
                        TPoint = Math.Max(IndexBegin, Math.Min(IndexEnd, TPoint))

                        ' Track tries for this position
                        If TPoint <= PointDegreesOfFreedom Then PositionTryCount(TPoint) += 1
                        CoinFlip = Rnd()

                        Dim DeltaX As Double = CoinFlip
                        CoinFlip = Rnd()

                        Dim DeltaY As Double = CoinFlip

                        ' Calculate movement components
                        Dim gammaLineDX As Double = Math.Sign(DeltaX - 0.5) * CurrentStepSizeX * ((1 + 1 / CurrentStepSizeX) ^ (Math.Abs(2 * DeltaX - 1)) - 1)

                        Dim gammaLineDY As Double = Math.Sign(DeltaY - 0.5) * CurrentStepSizeX * ((1 + 1 / CurrentStepSizeX) ^ (Math.Abs(2 * DeltaY - 1)) - 1)

                        ' Floors this multiplier at 0.1 so late, small scales still move the
                        ' point.
                        Dim IterationProgressFraction As Double = Math.Max(0.1, CurrentStepSizeX)

                        ' Calculate movement distances with decreasing step size and exploration
                        Dim StepScaleCoeff As Double
                        ' Moves are cut to 30% after the first 40% of MaxLoop.
                        If MSPUloop < (MaxLoop * 0.4) Then
                            StepScaleCoeff = 1.0 ' Full-dimension exploration early on
                        Else
                            StepScaleCoeff = 0.3  ' Smaller moves later
                        End If
                        ' X moves scale with the wider of the left and right search ranges, and Y
                        ' moves with the ground elevation span.
                        Dim DX As Double = gammaLineDX * UsefulDomainX * StepScaleCoeff * IterationProgressFraction * CurrentBaseStepSize
                        Dim DY As Double = gammaLineDY * YrangeGround * StepScaleCoeff * IterationProgressFraction * CurrentBaseStepSize

                        ' Boost movement for successful strategy in plateaus
                        If LowGradientCount > 5 AndAlso Rnd() < 0.15 Then  'small chance of doubling step size: 15%
                            DX *= 2.0
                            DY *= 2.0
                        End If

                        Dim OriginalPoint As Dpoint = TrialSolution.PT(TPoint)
                        Dim hitBoundary As Boolean = False
                        ' Between 1 and 9 sub-moves per trial.
                        Dim LoopsPerIteration As Integer = CInt(Rnd() * 8) + 1
                        AUTO_MovePoints(TrialSolution, DS, MyN, TPoint, DX, DY, SL, FeasibleDirectionsX, FeasibleDirectionsY, LoopsPerIteration, hitBoundary, Xground, Zground, OriginalPoint, UseReversals, PTbase.Y, SlopeIsUpToLeft, PTbase.Y, P3)

                        ' Rejected geometry is skipped before LastIterationCount is counted, so it
                        ' does not lower SuccessRate.
                        If hitBoundary Then
                            Continue For
                        End If

                        'check the angle limit criteria
                        If Not SlopeSurfaceMeetsAngleLimitCriteria(TrialSolution, Xground, Zground, SL) Then
                            Continue For
                        End If

                        ' Evaluate solution
                        TrialForce = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, TrialSolution, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, UseReversals, EQKcf, Use_EQK, EQC_weight, P3)
                        LastIterationCount += 1
                        If Not Double.IsNaN(TrialForce) Then
                            ' Calculate delta 
                            Dim deltaE As Double = CurrentForce - TrialForce

                            ' Adaptive acceptance probability based on temperature and move quality
                            Dim AcceptMove As Boolean = False

                            ' Track if this move is an improvement
                            If TrialForce > CurrentForce Then
                                AcceptMove = True
                                ' Increment success counter for this position
                                If TPoint <= PointDegreesOfFreedom Then
                                    PositionSuccessCount(TPoint) += 1
                                End If
                            Else
                                ' Metropolis criterion with adaptive temperature
                                Dim Acceptance As Double = Math.Exp(-deltaE / EffectiveTemp)
                                If Rnd() < Acceptance Then
                                    AcceptMove = True
                                End If
                            End If

                            If AcceptMove Then
                                RecentSuccessCount += 1
                                LastForce = CurrentForce
                                CurrentForce = TrialForce
                                TrialSolution.Copy(TrialSolution, CurrentSolution)

                                ' Update best solution
                                If TrialForce > BestForce Then
                                    BestForce = TrialForce
                                    TrialSolution.Copy(TrialSolution, BestSolution)
                                    IterationsSinceImprovement = 0

                                    Copy(Me, SF)
                                    CopySlices(Me, SF)

                                    'this statement is needesd to fix a lag in 2d single processing
                                    SF.DR_Side = DR_Side

                                    tempStr = "Stage " & MyN & ": Adaptive SA Iter " & MSPUloop & " => Force = " & Math.Round(BestForce, 4) & DS.ProjectInfo.UnitF & " [Scale=" & Math.Round(CurrentBaseStepSize, 2) & ", Grad=" & Math.Round(LastForceDifference, 3) & "]" & vbCrLf
                                    Calc_Message = tempStr
                                    Update_TXTbox(TXT_Up, tempStr)

                                    If MyFRM IsNot Nothing Then
                                        'pass the new best surface to the form
                                        MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                        ' The form redraw is throttled by ProgressInterval; the
                                        ' surface itself is passed to the form on every
                                        ' improvement.
                                        If TimeFromStartExceedsLimit(LastProgressTime, ProgressInterval) Then MyFRM.Refresh()
                                    End If

                                End If
                            End If

                        End If


                    Catch ex As Exception
                    End Try
                Next HsPU

                ' Update adaptive parameters based on iteration results
                If LastIterationCount > 0 Then
                    ' If no trial was evaluated, SuccessRate keeps its value from the previous
                    ' loop.
                    SuccessRate = RecentSuccessCount / LastIterationCount
                End If

                ' Adjust temperature based on success rate
                If SuccessRate > 1.5 * TargetSuccessRate Then
                    CurrentTemperature *= 0.6
                ElseIf SuccessRate < 0.5 * TargetSuccessRate Then
                    ' Fewer than a quarter of evaluated trials were accepted, so heat up to let
                    ' more downhill moves through.
                    CurrentTemperature *= 1.8
                End If

                'this coefficient controls how fast any given iteration loop operates
                Dim StepperCoefficient As Double = TempDecay * (2.0 - CurrentBaseStepSize)

                ' With a positive TempDecay, StepperCoefficient turns negative once
                ' CurrentBaseStepSize exceeds 2, so StepScale then grows above BaseStepSize
                ' instead of decaying. For example, MSPUloop = 100 and MinIterations = 10 give an
                ' exponent factor of 100^0.1 = 1.585.
                StepScale = BaseStepSize * Math.Exp(-StepperCoefficient * (MSPUloop ^ (1.0 / MinIterations)))
                CurrentTemperature = Math.Max(CurrentTemperature * Math.Exp(-StepperCoefficient * (MSPUloop ^ (1.0 / MinIterations))), 0.000001)

                IterationsSinceImprovement += 1

                ' Check convergence based on gradient and step size
                If LastForceDifference < ToleranceScaled AndAlso MSPUloop > NoChangeThreshold AndAlso CurrentBaseStepSize < 0.5 Then
                    tempStr = "Stage " & MyN & ": Adaptive SA converged (low gradient) after " & MSPUloop & " iterations. Force = " & Math.Round(BestForce, 4) & DS.ProjectInfo.UnitF & vbCrLf
                    Update_TXTbox(TXT_Up, tempStr)
                    Exit For
                End If
            Next

            ' Finalize best solution
            If BestForce > -1000000.0# Then
                FX = BestForce

                If OptUseEQK Then
                    ' Re-evaluates the best surface with the earthquake option off; the seismic
                    ' part is the difference. For example, FX = 120 and FXnoEQ = 95 give FX_EQ =
                    ' 25.
                    FXnoEQ = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, BestSolution, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, False, UseReversals, EQKcf, Use_EQK, EQC_weight, P3)
                    FX_EQ = FX - FXnoEQ
                Else
                    FXnoEQ = FX
                    FX_EQ = 0.0
                End If
                ' The clamp comes after the split, so FXnoEQ and FX_EQ still reflect the unclamped
                ' force.
                If FX < 0.0 Then FX = 0.0
                ThrustIsCalculated = True

                ' Evaluate the best surface again so the state and slices copied below belong to it,
                ' not to the last trial, also when the best was found before the loop.
                EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, BestSolution, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, UseReversals, EQKcf, Use_EQK, EQC_weight, P3)
                Copy(Me, SF)
                CopySlices(Me, SF)
                SF.DR_Side = DR_Side


                tempStr = "Stage " & MyN & ": Adaptive SA Active Force Search completed!" & vbCrLf & "Final Force = " & Math.Round(FX, 4) & DS.ProjectInfo.UnitF & vbCrLf & "Final adaptive scale = " & Math.Round(CurrentBaseStepSize, 3) & vbCrLf
                Update_TXTbox(TXT_Up, tempStr)
                If MyFRM IsNot Nothing Then
                    MyFRM.Refresh()
                End If
            End If
        End Sub

    End Class

End Module    ' MOD_SlopeActivePassive
