Option Strict Off
Option Explicit On

Imports HelixPile.MOD_SlopeStabl
Imports System.Math
Imports HelixPile.ModMain
Imports HelixPile.MODsoils
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.ModBorings

Partial Module MOD_SlopeActivePassive

    Partial Class CriticalFailureSearch
        Inherits HelixPile.MOD_SlopeStabl.SlidingSurface

        Public Sub AnalyzePassiveSurfaceSimulatedAnnealingAdaptive(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox,
                                                                  ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)

            Dim RC_Side As Double ' Resistance acts on side opposite of DR side
            Dim SideIsRight, SideIsLeft As Boolean ' side flags passed to the surface routines
            Dim CalcOption As Boolean = True
            Dim OffsetValue As Double = 0.0#

            ' This local shadows the field and flips it for the force routines: a field value of 0
            ' gives 1, and 1 gives 0.
            RC_Side = 1 - Me.RC_Side
            Dim MyRS_Side As Integer = Me.MyRS_Side ' local copy of the resistance side
            ' Only one side flag becomes True; the other keeps its default False.
            If Me.MyRS_Side <= 0 Then ' Passive earth force  (driving force is usually on the right opposite of center)
                SideIsLeft = True

            Else ' Active earth force (driving force is usually on the left)
                SideIsRight = True
            End If

            ' Get Parameters from SlopeSearch object (instead of registry)
            Dim MaxIterations As Integer
            Dim ForceTolerance As Double
            Dim UseRandomFactor As Integer
            Dim SteepStep, ShallowStep As Integer
            Dim ShallowBank As Boolean

            ' The SA settings are read from SL, so SL must already be set, as both wrappers do
            ' before calling.
            Call GetSAParameters(MaxIterations, ForceTolerance, UseRandomFactor, SteepStep, ShallowStep, ShallowBank, SL)

            ' Determine search range based on slope geometry
            Dim MinSearchRange As Integer = Math.Max(3, SL.AUTO_nP - 1)  ' Minimum search range for large slopes

            ' Adaptive search parameters
            Dim SearchRange As Double = 3.0  ' Initial search range factor
            Dim SearchFactor As Double = 3.0  ' Initial scaling factor
            ' Used only as the minimum iteration count before the low-gradient exit.
            Dim TrialMultiplier As Integer = If(SASpeedMode = 1, 5, 8)  ' Quick analyses are less rigorous

            ' Convergence tolerances
            Dim FinalTolerance As Double = Math.Max(SL.ForceTolerance / 100.0, 0.001)  ' Target tolerance for convergence

            ' Calculate reasonable step sizes based on slope geometry
            Dim SlopeWidth As Double = SL.AUTO_XLmax - SL.AUTO_XLmin
            Dim OutsideSearchWidth As Double = Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin)
            Dim SlopeHeight As Double = Mod_Math.Array_FindMax(Zground) - Mod_Math.Array_FindMin(Zground)
            ' Horizontal steps scale by the wider of the two search ranges; for example, a left
            ' range of 12 and a right range of 0 give 12. SlopeHeight scales the vertical steps.
            Dim typicalDeltaN As Double = Math.Max(SlopeWidth, OutsideSearchWidth)

            ' Initialize direction vectors - track consistently successful movement directions
            Dim dirX(0 To 8) As Integer
            Dim dirY(0 To 8) As Integer
            AUTO_SetDirectionVectors(dirX, dirY)

            ' Initialize variables for all surfaces created during initialization
            Dim TSL As New SurfaceLine  ' best surface line
            Dim ASL As New SurfaceLine  ' active accepted surface
            Dim PSL As New SurfaceLine  ' temporary surface line
            ' 1000000 is the no-result sentinel. Start surfaces must beat it, and results are
            ' written back only when BestForce ends below it, so a force of 1000000 or more counts
            ' as no result.
            Dim BestForce As Double = 1000000.0#
            Dim CurrentForce As Double = 1000000.0#
            Dim PreviousForce As Double = 1000000.0#
            Dim ForceHistory(0 To 9) As Double  ' Track force history to detect plateaus
            Dim HistoryIndex As Integer = 0
            Dim AM_Line As String
            Dim AdaptiveScaleFactor As Double = 1.0#  ' Track adaptation to gradient
            Dim CurrentGradient As Double = 0.0#
            Dim plateauCounter As Integer = 0  ' Counter for detecting stuck optimization
            Dim plateauBreaker As Double = 1.0#  ' Factor to break out of plateaus

            Dim FP_MIN As SlopePoint = Nothing
            Dim i, j As Integer

            Dim counter As Integer
            Dim MovePoint As Integer
            Dim LastPT As Integer
            Dim MovePT As MODgraphs.Dpoint
            Dim XC, YC As Double
            Dim NewForce As Double
            Dim MoveScalingFactor As Double = 1.0#             ' Start with step 
            Dim moveRejected As Boolean

            ' Track successful points for smarter point selection
            Dim pointSuccessCount(0 To MinSearchRange) As Integer
            ' Both tracking arrays hold MinSearchRange + 1 entries, indexed by surface point.
            Dim pointAttemptCount(0 To MinSearchRange) As Integer
            Dim startIndex, EndIndex As Integer ' start and end indices of all point movements independent of failure direction


            AM_Line = "Stage " & MyN & ": Initializing Adaptive SA for Passive Force Search (Force-Gradient Control)" & vbNewLine
            Call Update_TXTbox(TXT_Up, AM_Line)

            ' --- Initial force from custom surface method ---
            ' Try to start from an existing custom surface solution when available
            ' The resulting surface is stored in ASL and used as the starting point for the SA search
            Dim initialSurfaceSet As Boolean = False
            If OptUseCustomSurface Then
                Dim IncludeEQK As Boolean = False
                Dim CustomForce As Double = CustomSurface_HorizontalForce(SideIsRight, IncludeEQK, OffsetValue, MyN, DS,
                   tempUserCode, MyB, MySoils, SL, FP_MIN, MoveScalingFactor, Windex, UserSoilCase1,
                   Xground, Zground, DS.UseCustomLineMode, DS.Staging(0).S(MyN).CustomSlopeSurface(0),
                   UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK,
                   False, False, 0.0#, 0.0#, 0.0#,
                   CalcOption, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Side, IncludeNailsInRes, P3)

                ' A NaN force falls through to the grid search. The custom surface is not checked
                ' against the angle limits.
                If Not Double.IsNaN(CustomForce) Then
                    BestForce = CustomForce
                    CurrentForce = CustomForce
                    PreviousForce = CustomForce
                    Call DS.Staging(0).S(MyN).CustomSlopeSurface(0).Copy(DS.Staging(0).S(MyN).CustomSlopeSurface(0), TSL)
                    Call DS.Staging(0).S(MyN).CustomSlopeSurface(0).Copy(DS.Staging(0).S(MyN).CustomSlopeSurface(0), ASL)
                    initialSurfaceSet = True
                    AM_Line = "Adaptive SA using custom surface, Force = " & Math.Round(BestForce, 3) & DS.ProjectInfo.UnitF & vbNewLine
                    Call Update_TXTbox(TXT_Up, AM_Line)
                End If
            End If

            ' --- Limited grid search for initial surface ---
            ' Create a limited yet well-distributed set of trial surfaces to establish a good starting point
            ' This ensures SA starts from a surface distributed across the search range
            If Not initialSurfaceSet Then
                Dim nInitialGrid As Integer = 8  ' Number of grid divisions
                Dim deltaX_grid As Double
                Dim deltaY_grid As Double
                ' The passive side spreads XL over the left range, and the active side spreads XR
                ' over the right range. XLmin 0 and XLmax 16 give steps of 2, so XL = 0, 2, ...
                ' 16. Only the loop index matching the side changes the trial (i for left, j for
                ' right), so each value is tried nine times.
                If MyRS_Side <= 0 Then
                    deltaX_grid = (SL.AUTO_XLmax - SL.AUTO_XLmin) / nInitialGrid
                    deltaY_grid = 0.0#
                Else
                    deltaX_grid = 0.0#
                    deltaY_grid = (SL.AUTO_XRmax - SL.AUTO_XRmin) / nInitialGrid
                End If


                Dim gridXL, gridXR As Double
                For i = 0 To nInitialGrid
                    For j = 0 To nInitialGrid
                        Try
                            If MyRS_Side <= 0 Then
                                gridXL = SL.AUTO_XLmin + deltaX_grid * i
                                gridXR = SL.AUTO_XRmax

                            Else
                                gridXL = SL.AUTO_XLmax
                                gridXR = SL.AUTO_XRmin + deltaY_grid * j
                            End If


                            Dim gridSurf As New SurfaceLine
                            If GenerateReasonableTrialCustomSurfacePassiveWedge(MyN, DS, gridXL, gridXR, gridSurf, MinSearchRange, MyRS_Side,
                                                                                tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3) Then
                                If SlopeSurfaceMeetsAngleLimitCriteria(gridSurf, Xground, Zground, SL) Then
                                    Dim gridForce As Double = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, gridSurf,
                                           Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK,
                                           SideIsRight, OffsetValue, CalcOption, RC_Side, P3)
                                    ' Only strictly lower valid forces replace the start, so the
                                    ' first valid grid surface must beat the sentinel.
                                    If Not Double.IsNaN(gridForce) AndAlso gridForce < BestForce Then
                                        BestForce = gridForce
                                        CurrentForce = gridForce
                                        PreviousForce = gridForce
                                        gridSurf.Copy(gridSurf, TSL)
                                        gridSurf.Copy(gridSurf, ASL)
                                        initialSurfaceSet = True
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' Silently skip failed grid points
                        End Try
                    Next
                Next


                If initialSurfaceSet Then
                    AM_Line = "Adaptive SA generated initial surface, Force = " & Math.Round(BestForce, 3) & DS.ProjectInfo.UnitF & vbNewLine
                    Call Update_TXTbox(TXT_Up, AM_Line)
                Else
                    ' With no start surface the routine leaves before FX, FXnoEQ, FX_EQ,
                    ' ThrustIsCalculated or SF are touched, so they keep whatever the caller set.
                    AM_Line = "Stage " & MyN & ": Unable to generate valid initial surface. Aborting Adaptive SA calculations."
                    Call Update_TXTbox(TXT_Up, AM_Line)
                    Exit Sub
                End If
            End If

            ' Initialize shared exploration surface collection
            Dim explorationSurfaces As New List(Of SurfaceLine)
            ' Exploration surfaces are scored even when a custom or grid start exists, and they
            ' may replace it.
            Call GenerateExplorationSurfacesForForceAnalysis(SL, DS, MyN, MyRS_Side,
                   tempUserCode, MyB, MySoils, P3, MinSearchRange, explorationSurfaces,
                   SteepStep, Xground, Zground)

            ' Evaluate exploration surfaces for initial best solution
            For Each expSurf As SurfaceLine In explorationSurfaces
                Try
                    If SlopeSurfaceMeetsAngleLimitCriteria(expSurf, Xground, Zground, SL) Then
                        Dim expForce As Double = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, expSurf,
                               Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK,
                               SideIsRight, OffsetValue, CalcOption, RC_Side, P3)

                        If Not Double.IsNaN(expForce) AndAlso expForce < BestForce Then
                            BestForce = expForce
                            CurrentForce = expForce
                            PreviousForce = expForce
                            expSurf.Copy(expSurf, TSL)
                            expSurf.Copy(expSurf, ASL)
                            AM_Line = "Better exploration surface found, Force = " & Math.Round(BestForce, 3) & DS.ProjectInfo.UnitF & vbNewLine
                            Call Update_TXTbox(TXT_Up, AM_Line)
                        End If
                    End If
                Catch ex As Exception
                    ' Silently skip failed exploration surfaces
                End Try
            Next

            AM_Line = "Stage " & MyN & ": Starting Adaptive SA optimization for minimum passive force" & vbNewLine
            Call Update_TXTbox(TXT_Up, AM_Line)

            ' Track optimization metrics
            Dim SearchFactorInitial As Double = SearchRange
            Dim lastAcceptanceRate As Double = 0.5
            Dim targetAcceptanceRate As Double = 0.5
            Dim movementAttempts As Integer = 0
            Dim acceptedMovements As Integer = 0
            Dim consecutiveSameDirection As Integer = 0

            ' Add timer for UI refresh throttling
            Dim lastRefreshTime As DateTime = Now
            Dim refreshInterval As Integer = 300 ' milliseconds between UI refreshes

            ' Main optimization loop
            For counter = 1 To MaxIterations
                ' Track movement attempts per iteration
                movementAttempts = 0
                acceptedMovements = 0

                ' Update adaptive behavior based on optimization progress
                If counter > 1 Then
                    ' Calculate gradient magnitude
                    CurrentGradient = Math.Abs(CurrentForce - PreviousForce)

                    ' Track force history for plateau detection
                    ForceHistory(HistoryIndex) = CurrentGradient
                    ' CurrentGradient is the size of the last accepted change, so an iteration
                    ' with no accepted move records the previous value again. The ten-slot buffer
                    ' starts at zero, which keeps the average low during the first nine
                    ' iterations.
                    HistoryIndex = (HistoryIndex + 1) Mod 10

                    ' Check if we're in a plateau
                    Dim avgHistory As Double = 0.0#
                    For i = 0 To 9
                        avgHistory += ForceHistory(i)
                    Next
                    avgHistory /= 10.0#

                    ' Calculate special factors to maintain good search behavior
                    If CurrentGradient > avgHistory * 2.0# Then
                        ' Big improvement - reduce movement size to fine-tune but maintain minimum step
                        AdaptiveScaleFactor = Math.Max(AdaptiveScaleFactor * 0.8, 0.3)
                        ' A large change resets the plateau count. These branches keep
                        ' AdaptiveScaleFactor within 0.3..3.0, and the middle branch moves it 5%
                        ' toward 1, e.g. from 3.0 to 2.9.
                        plateauCounter = 0
                    ElseIf CurrentGradient < avgHistory * 0.5 Then
                        ' Small improvement - increase movement size to explore more
                        AdaptiveScaleFactor = Math.Min(AdaptiveScaleFactor * 1.2, 3.0)
                        ' Only a large change or the plateau trigger resets this count; moderate
                        ' changes leave it unchanged.
                        plateauCounter = plateauCounter + 1
                    Else
                        ' Moderate improvement - steady control
                        AdaptiveScaleFactor = AdaptiveScaleFactor * 0.95 + 0.05
                    End If

                    ' Detect and react to plateaus (restricted improvement) with increased exploration
                    If plateauCounter > 15 Then
                        ' Significant exploration boost when stuck in plateau
                        plateauBreaker = 2.0#
                        ' The boost decays by 0.9 per iteration down to a floor of 1: 2, 1.8, 1.62
                        ' ... reaching 1 on the seventh iteration.
                        plateauCounter = 0
                        AM_Line = "Stage " & MyN & ": Plateau detected, boosting exploration" & vbNewLine
                        Call Update_TXTbox(TXT_Up, AM_Line)
                    Else
                        ' Gradually return to normal exploration level
                        plateauBreaker = Math.Max(plateauBreaker * 0.9, 1.0)
                    End If
                End If

                ' Apply plateau breaking to search parameters
                Dim effectiveSearchRange As Double = SearchRange * plateauBreaker
                ' A plateau boost doubles both the step range and the acceptance temperature.
                Dim effectiveSearchFactor As Double = SearchFactor * plateauBreaker

                ' Adaptive number of movements per temperature step
                Dim movementsPerTemp As Integer = CInt(UseRandomFactor * (0.5 + 0.5 / Math.Max(AdaptiveScaleFactor, 0.5)))

                ' Large steps mean fewer moves and small steps more. With UseRandomFactor 20,
                ' scale 1 gives 20 moves, scale 3 gives 13, and scale 0.3 (clamped to 0.5) gives
                ' 30. A UseRandomFactor of zero runs no moves.
                For j = 1 To movementsPerTemp
                    Try
                        ' Every trial starts from the accepted surface, so rejected trials never
                        ' build on each other.
                        Call ASL.Copy(ASL, PSL)

                        ' select a random point to move -----------------
                        EndIndex = PSL.PT.GetUpperBound(0)
                        ' The base end point is index 0 on the right side and the last index on
                        ' the left side. Both ranges below leave it out.
                        startIndex = If(MyRS_Side > 0, 1, 0)
                        Dim effectiveEnd As Integer = If(MyRS_Side <= 0, EndIndex - 1, EndIndex)

                        ' Use success history for more intelligent point selection
                        ' This creates a balance between exploration and focusing on successful directions
                        If counter > 20 AndAlso Rnd() < 0.7 Then
                            ' After initial exploration phase, increasingly focus on successful points
                            MovePoint = SelectPointBasedOnSuccessRestricted(pointSuccessCount, pointAttemptCount, startIndex, effectiveEnd)
                        Else
                            If Rnd() < 0.2 Then
                                ' Bias toward edges of the surface for better exploration
                                If Rnd() < 0.5 Then
                                    MovePoint = startIndex
                                Else
                                    MovePoint = effectiveEnd
                                End If
                            Else
                                If effectiveEnd > startIndex Then
                                    ' CInt rounds to nearest, so the two end indices get half the
                                    ' chance of interior ones. With start 0 and end 4, index 0
                                    ' comes only from draws below 0.5 and index 4 only from 3.5
                                    ' and above.
                                    MovePoint = CInt(Rnd() * (effectiveEnd - startIndex)) + startIndex
                                Else
                                    MovePoint = startIndex
                                End If
                            End If
                        End If

                        ' Ensure valid point selection
                        MovePoint = Math.Max(startIndex, Math.Min(effectiveEnd, MovePoint))

                        ' Track point attempt for success 
                        If MovePoint <= EndIndex Then
                            ' The attempt is counted before the move is tried, so skipped,
                            ' rejected and failed moves all lower the point's success rate.
                            pointAttemptCount(MovePoint) += 1
                        End If

                        ' calculate move direction and size for movement (DN, DR) ---------------
                        XC = Rnd()
                        YC = Rnd()
                        ' Maps a uniform draw u to a signed fraction in (-1, 1) that clusters near
                        ' zero when the range is small. For R = 3 and u = 0.75 this gives 3 *
                        ' ((4/3)^0.5 - 1) = 0.46. A draw of exactly 0.5 gives Sign 0, so there is
                        ' no move on that axis.
                        XC = Sign(XC - 0.5) * effectiveSearchRange * ((1 + 1 / effectiveSearchRange) ^ Abs(2 * XC - 1) - 1)
                        YC = Sign(YC - 0.5) * effectiveSearchRange * ((1 + 1 / effectiveSearchRange) ^ Abs(2 * YC - 1) - 1)

                        ' Set minimum search multiplier to avoid shrinking moves too much
                        Dim rangeDampening As Double = Math.Max(0.1, effectiveSearchRange)

                        ' Adaptive step size based on temperature
                        Dim tempScale As Double = If(counter < MaxIterations * 0.5, 1.0#, 0.4#)  ' Keep higher minimum step

                        ' Calculate actual step size with all factors
                        Dim xStep As Double = XC * typicalDeltaN * tempScale * rangeDampening * AdaptiveScaleFactor
                        Dim yStep As Double = YC * SlopeHeight * tempScale * rangeDampening * AdaptiveScaleFactor

                        ' If stuck in a plateau for a while, increase step size
                        If plateauCounter > 5 AndAlso Rnd() < 0.15 Then
                            ' Force large steps occasionally to escape plateaus
                            xStep *= 2.0
                            yStep *= 2.0
                        End If

                        ' Selected point to move
                        MovePT = PSL.PT(MovePoint)

                        moveRejected = False

                        ' Rnd() * 8 rounds to 0..8, so the multiplier runs 1..9, with 1 and 9 half
                        ' as likely as the rest.
                        Dim moveMultiplier As Integer = CInt(Rnd() * 8) + 1

                        ' the end point on the base side is not moved
                        If MyRS_Side <= 0 Then
                            LastPT = PSL.PT.GetUpperBound(0)
                            If MovePoint = LastPT Then Continue For
                        Else
                            If MovePoint = 0 Then Continue For
                        End If

                        Call AUTO_MovePointsFollowSurface(PSL, DS, MyN, MovePoint, xStep, yStep,
                                SL, dirX, dirY, moveMultiplier, moveRejected,
                                Xground, Zground, MovePT,
                                SideIsRight, PTbase.Y, SideIsLeft, PTbase.Y)

                        ' Both wrappers set the two base-side limits to PTbase.X, so this pins the
                        ' base end point horizontally whatever the move did.
                        If MyRS_Side <= 0 Then
                            LastPT = PSL.PT.GetUpperBound(0)
                            PSL.PT(LastPT).X = SL.AUTO_XRmax
                        Else
                            PSL.PT(0).X = SL.AUTO_XLmax
                        End If

                        ' confirm the base point stayed in position
                        If PSL.PT(0).Y <> PTbase.Y Then
                            movementAttempts = movementAttempts
                        End If


                        ' If valid surface, check its force
                        If Not moveRejected Then

                            ' Surfaces outside the angle limits are dropped without counting as
                            ' attempts, so they don't affect the acceptance rate.
                            If SlopeSurfaceMeetsAngleLimitCriteria(PSL, Xground, Zground, SL) Then

                                ' get the force with the PSL surface
                                NewForce = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, PSL,
                                             Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK,
                                             SideIsRight, OffsetValue, CalcOption, RC_Side, P3)
                                movementAttempts = movementAttempts + 1

                                If Not Double.IsNaN(NewForce) Then
                                    ' Acceptance criteria - pure Metropolis selection for force minimization
                                    Dim DF = NewForce - CurrentForce

                                    ' Determine if we should accept the move (lower force is better)
                                    Dim shouldAccept = False
                                    ' A worse surface passes with probability exp(-DF / T). DF = 2
                                    ' at T = 3 gives about 0.51, and a lower T makes uphill moves
                                    ' rarer.
                                    Dim acceptanceProbability As Double

                                    If NewForce < CurrentForce Then
                                        ' Improvements are always accepted
                                        shouldAccept = True

                                        ' Record successful move for this point
                                        If MovePoint <= EndIndex Then
                                            ' Success is credited only for strict improvements
                                            ' over the current force, not for accepted worse
                                            ' moves.
                                            pointSuccessCount(MovePoint) += 1
                                        End If
                                    Else
                                        ' For deteriorations, acceptance chance decreases with temperature
                                        acceptanceProbability = Exp(-DF / effectiveSearchFactor)
                                        ' Metropolis acceptance
                                        If Rnd() < acceptanceProbability Then
                                            shouldAccept = True
                                        End If
                                    End If

                                    ' Process the acceptance decision
                                    If shouldAccept Then
                                        acceptedMovements = acceptedMovements + 1

                                        ' PreviousForce changes only on acceptance, so the
                                        ' gradient compares the last two accepted forces.
                                        PreviousForce = CurrentForce
                                        CurrentForce = NewForce

                                        ' Replace active line with attempted line
                                        Call PSL.Copy(PSL, ASL)

                                        ' Update best surface if we found a new best
                                        If NewForce < BestForce Then
                                            BestForce = NewForce
                                            Call PSL.Copy(PSL, TSL)

                                            ' Track lack of improvement
                                            consecutiveSameDirection = 0

                                            ' Save the best-so-far surface
                                            Call Copy(Me, SF)
                                            ' SF is refreshed at each new best and again after the
                                            ' loop.
                                            Call CopySlices(Me, SF)
                                            SF.DR_Side = DR_Side

                                            AM_Line = "Stage " & MyN & ": Adaptive SA Iter " & counter & " => Force = " & Math.Round(BestForce, 4) & DS.ProjectInfo.UnitF & " [Scale=" & Math.Round(AdaptiveScaleFactor, 2) & ", Grad=" & Math.Round(CurrentGradient, 3) & "]" & vbNewLine
                                            Calc_Message = AM_Line
                                            Call Update_TXTbox(TXT_Up, AM_Line)

                                            ' Refresh visuals after every improvement to give feedback on progress
                                            If MyFRM IsNot Nothing Then
                                                MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                                ' The temporary surface is set on every new best,
                                                ' but the form repaint is throttled against
                                                ' lastRefreshTime with refreshInterval (300 ms).
                                                If TimeFromStartExceedsLimit(lastRefreshTime, refreshInterval) Then
                                                    MyFRM.Refresh()
                                                End If
                                            End If
                                        End If ' If NewForce < BestForce

                                    End If ' If shouldAccept Then

                                End If ' If Not Double.IsNaN(NewForce)

                            End If ' on MeetsLimit

                        End If  ' If Not moveRejected

                    Catch ex As Exception
                        ' Silently continue with next movement
                    End Try
                Next j

                ' Update acceptance tracking
                If movementAttempts > 0 Then
                    ' With no evaluated moves, the previous rate is kept. A rate under 0.25
                    ' multiplies the temperature by 1.8.
                    lastAcceptanceRate = CDbl(acceptedMovements) / CDbl(movementAttempts)
                End If

                ' Adaptive acceptance-based temperature control
                If lastAcceptanceRate > targetAcceptanceRate * 2.0 Then
                    ' Acceptance rate too high - reduce temperature, but not too quickly
                    SearchFactor *= 0.6
                ElseIf lastAcceptanceRate < targetAcceptanceRate * 0.5 Then
                    ' Acceptance rate too low - increase temperature more aggressively
                    SearchFactor *= 1.8 ' Much more aggressive temperature increase
                End If

                ' Apply standard cooling schedule with adaptive modification
                Dim standardCooling As Double = ForceTolerance * (2.0 - AdaptiveScaleFactor)
                SearchRange = SearchFactorInitial * Exp(-standardCooling * (counter ^ (1 / MinSearchRange)))

                ' SearchRange is recomputed from its start value each iteration, while
                ' SearchFactor compounds the same factor onto its previous value. The 1e-6 floor
                ' keeps the acceptance divisor positive.
                SearchFactor = Math.Max(SearchFactor * Exp(-standardCooling * (counter ^ (1 / MinSearchRange))), 0.000001)

                ' Count iterations since the last new best
                consecutiveSameDirection = consecutiveSameDirection + 1

                ' Check for convergence if the gradient is very small and we've made enough iterations
                If CurrentGradient < FinalTolerance AndAlso counter > TrialMultiplier AndAlso AdaptiveScaleFactor < 0.5 Then
                    ' Exit requires all three conditions. The gradient must be below
                    ' max(SL.ForceTolerance / 100, 0.001), e.g. 0.005 for a tolerance of 0.5. The
                    ' counter must be above 5 or 8, and the scale under 0.5. Otherwise all
                    ' MaxIterations run.
                    AM_Line = "Stage " & MyN & ": Adaptive SA converged (low gradient) after " & counter & " iterations. Force = " & Math.Round(BestForce, 4) & DS.ProjectInfo.UnitF & vbNewLine
                    Call Update_TXTbox(TXT_Up, AM_Line)
                    Exit For
                End If
            Next '(counter)


            ' Copy best surface to the class instance ------------------------------------------

            If BestForce < 1000000.0# Then

                ' TSL was copied from PSL only when a new BestForce was established
                FX = BestForce

                ' Calculate noEQ and EQ components if using seismic coefficient
                If OptUseEQK Then
                    ' The no-seismic force is evaluated on the same best surface rather than found
                    ' by a new search. FX_EQ is the plain difference, so its sign follows the two
                    ' evaluations.
                    FXnoEQ = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, TSL,
                           Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, False,
                           SideIsRight, OffsetValue, CalcOption, RC_Side, P3)
                    FX_EQ = FX - FXnoEQ
                Else
                    FXnoEQ = FX
                    FX_EQ = 0.0#
                End If

                ' Set only here, after FX, FXnoEQ and FX_EQ are all filled.
                ThrustIsCalculated = True

                'transfer all properties used in AnalysisCalcs
                ' Evaluate the best surface again so the slice state copied below belongs to TSL.
                Call EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, TSL,
                       Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK,
                       SideIsRight, OffsetValue, CalcOption, RC_Side, P3)
                Call Copy(Me, SF)
                Call CopySlices(Me, SF)
                SF.DR_Side = DR_Side

                AM_Line = "Stage " & MyN & ": Adaptive SA Passive Force Search completed!" & vbNewLine &
                    "Final Force = " & Math.Round(FX, 4) & DS.ProjectInfo.UnitF & vbNewLine &
                       "Final adaptive scale = " & Math.Round(AdaptiveScaleFactor, 3) & vbNewLine
                Call Update_TXTbox(TXT_Up, AM_Line)

                ' Final UI refresh
                If MyFRM IsNot Nothing Then
                    MyFRM.Refresh()
                End If
            End If ' If BestForce < 1000000


        End Sub

        ' Helper function for point selection based on success rate of previous movements
        ' with restricted select loop from min to maxPoint
        Private Function SelectPointBasedOnSuccessRestricted(ByVal pointSuccessCount() As Integer, ByVal pointAttemptCount() As Integer, ByVal minPoint As Integer, ByVal maxPoint As Integer) As Integer
            ' Picks the point with the best success rate plus up to 0.1 of noise; untried points
            ' score only the noise. Indices past either array are skipped, and minPoint is
            ' returned if none qualify.
            Dim bestScore As Double = -1.0#
            Dim bestPoint As Integer = minPoint

            For i As Integer = minPoint To maxPoint
                If i >= pointSuccessCount.Length OrElse i >= pointAttemptCount.Length Then
                    Continue For
                End If

                Dim successRate As Double = 0.0#
                If pointAttemptCount(i) > 0 Then
                    successRate = CDbl(pointSuccessCount(i)) / CDbl(pointAttemptCount(i))
                End If

                ' Add randomization to avoid getting stuck
                successRate += Rnd() * 0.1

                If successRate > bestScore Then
                    bestScore = successRate
                    bestPoint = i
                End If
            Next

            Return bestPoint
        End Function


        ' Helper function for point selection based on success rate of previous movements
        Private Function SelectPointBasedOnSuccess(ByRef successCount() As Integer, ByRef attemptCount() As Integer, ByVal nPoints As Integer) As Integer
            ' Create a weighted probability distribution based on success rate
            ' Successful points get higher selection probability

            Dim totalWeight As Double = 0.0#
            ' Roulette selection over 0..nPoints, so both arrays need nPoints + 1 entries. Points
            ' with more than 5 attempts weigh success rate + 0.1 (0.1 to 1.1), and the rest weigh
            ' 0.5. For example, 5 successes in 10 attempts weighs 0.6 against an untried point's
            ' 0.5.
            Dim pointWeights(0 To nPoints) As Double

            ' Calculate weights based on success rate
            For i As Integer = 0 To nPoints
                If attemptCount(i) > 5 Then
                    ' Have enough data to calculate meaningful success rate
                    Dim successRate As Double = CDbl(successCount(i)) / CDbl(attemptCount(i))
                    ' Add base weight to prevent zero probability
                    pointWeights(i) = successRate + 0.1
                Else
                    ' Not enough data, give default weight
                    pointWeights(i) = 0.5
                End If
                totalWeight += pointWeights(i)
            Next

            ' Select point based on weighted probability
            Dim Randx As Double = Rnd() * totalWeight
            Dim cumulativeWeight As Double = 0.0#

            For i As Integer = 0 To nPoints
                cumulativeWeight += pointWeights(i)
                ' Returns the first index whose cumulative weight reaches the draw. The random
                ' fallback covers a draw that rounding leaves above the total.
                If Randx <= cumulativeWeight Then
                    Return i
                End If
            Next

            ' Fallback
            Return CInt(Rnd() * nPoints)

        End Function

    Public Sub AnalyzeActiveSurfaceSimulatedAnnealing(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, OptUseCustomSurface As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)
        TypeDescribe = "Enhanced Simulated Annealing for Active Force Search"
        ' Cleared first so an aborted search leaves no thrust marked as calculated.
        ThrustIsCalculated = False
        FX = 0.0#

        Dim tempUserCode As New General_SoilCode
        Call Reset_SoilCode(tempUserCode)
        Dim ActiveSoilCode As Integer = DS.Return_CurrentUserSoilCode()
        Call DS.Return_TempUserCode(MyN, ActiveSoilCode, tempUserCode)


        SL = DS.SlopeSR(0)
        SL.AUTO_DXi = MyDXstart
        SL.AUTO_DYi = MyDXstart
        ' AUTO_nP sets the search's MinSearchRange to max(3, nPoints - 1). For example, nPoints 6
        ' gives 5 and tracking arrays of six entries.
        SL.AUTO_nP = nPoints
        ' DXslice can only narrow the slice width; zero or less leaves SL.DX unchanged.
        If DXslice > 0 Then
            SL.DX = Min(SL.DX, DXslice)
        End If
        SL.AUTO_MaxIter = 1000

        ' use 3D Radial Locations to set the Maximum Failure Surface Width in 3D
        Call SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, SL, P3)

        ' Set the ground arrays
        Dim localY3dMIN As Double = Me.YlimMIN
        Dim localY3dMAX As Double = Me.YlimMax
        Dim Xground() As Double
        Dim Zground() As Double
        Call SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)

        ' Set limits for left and right horizontal movement
        If DR_Side <= 0 Then
            ' driving side is left or downslope of createsurface
            SL.AUTO_XLmin = XlimitMIN 'on the driving side, surfaces move out to the point that the ActiveWedge height equals the height of the surface
            SL.AUTO_XLmax = XlimitMAX 'Do Not extend the driving side beyond the pile width adjusted toe location after final adjustment
            ' Both base-side limits collapse to PTbase.X so the base end stays fixed, while the
            ' driving side ranges from XlimitMIN to XlimitMAX. The side is picked from DR_Side.
            SL.AUTO_XRmax = PTbase.X
            SL.AUTO_XRmin = PTbase.X
        Else
            SL.AUTO_XLmax = PTbase.X
            SL.AUTO_XLmin = PTbase.X
            SL.AUTO_XRmin = XlimitMIN 'on the driving side, createSurface moves out to the point that the max height of ActiveWedge head equals the height of the surface
            SL.AUTO_XRmax = XlimitMAX 'Do Not extend pile top further right than the adjusted toe X location right of the pile or wall
        End If

        Call AnalyzeActiveSurfaceSimulatedAnnealingAdaptive(MyN, DS, tempUserCode, MyB, MySoils, SF, TXT_Up, ActiveSoilCode, Xground, Zground, False, localY3dMIN, localY3dMAX, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)
    End Sub

        Public Sub AnalyzePassiveSurfaceSimulatedAnnealing(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef RS_Side As Integer, ByRef OptUseEQK As Boolean, OptUseCustomSurface As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)
            ' CREATE SURFACES TO FIND THE MINIMUM DRIVING FORCE THAT WHICH STARTS ON A POINT PTbase AND ENDS ON THE CREATESURFACE

            TypeDescribe = "Enhanced Simulated Annealing for Passive Force Search"
            ' Cleared first so an aborted search leaves ThrustIsCalculated False and FX zero.
            ThrustIsCalculated = False
            FX = 0.0#

            Dim tempUserCode As New General_SoilCode
            Call Reset_SoilCode(tempUserCode)
            Dim ActiveSoilCode As Integer = DS.Return_CurrentUserSoilCode()
            Call DS.Return_TempUserCode(MyN, ActiveSoilCode, tempUserCode)

            SL = DS.SlopeSR(0)
            SL.AUTO_DXi = MyDXstart
            SL.AUTO_DYi = MyDXstart
            SL.AUTO_nP = nPoints
            If DXslice > 0 Then
                SL.DX = Min(SL.DX, DXslice)
            End If
            SL.AUTO_MaxIter = 1000

            ' use 3D Radial Locations to set the Maximum Failure Surface Width in 3D
            Call SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, SL, P3)

            ' Set the ground surface arrays
            Dim localY3dMin As Double = Me.YlimMIN
            Dim LocalY3dMAX As Double = Me.YlimMax
            Dim Xground() As Double
            Dim Zground() As Double
            Call SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)

            ' Set limits for left and right horizontal movement
            If RS_Side <= 0 Then
                SL.AUTO_XLmin = XlimitMIN 'on the driving side, createSurface moves out to the point that the max height of ActiveWedge head equals the height of the surface
                SL.AUTO_XLmax = XlimitMAX 'Do Not extend pile top further left than the adjusted toe X location left of the pile or wall
                ' Same pinning as the active case, but the side comes from RS_Side.
                SL.AUTO_XRmax = PTbase.X
                SL.AUTO_XRmin = PTbase.X
            Else
                SL.AUTO_XLmax = PTbase.X
                SL.AUTO_XLmin = PTbase.X
                SL.AUTO_XRmin = XlimitMIN 'on the driving side, createSurface moves out to the point that the ActiveWedge height equals the height of the surface
                SL.AUTO_XRmax = XlimitMAX 'Do Not extend the driving side beyond the pile width adjusted toe location after final adjustment
            End If

            SL.AUTO_Use = True

            ' the thrust surface is type 1
            SL.Type = 1

            ' the thrust is moved from the RS_side in opposition right to left
            DR_Side = -RS_Side
            ' The adaptive search reads Me.MyRS_Side to choose the side flags, the grid direction
            ' and the fixed end point, so it must be set before the call below. DR_Side gets the
            ' opposite sign.
            MyRS_Side = RS_Side
            Call AnalyzePassiveSurfaceSimulatedAnnealingAdaptive(MyN, DS, tempUserCode, MyB, MySoils, SF, TXT_Up, ActiveSoilCode, Xground, Zground, False, localY3dMin, LocalY3dMAX, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)

        End Sub
    End Class

End Module
