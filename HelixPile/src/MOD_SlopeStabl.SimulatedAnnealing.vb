' Searches for the sliding surface with the lowest factor of safety for one stage, using a global
' annealing phase followed by a local random refinement phase. The starting surface comes from one
' of three sources: the user's start line, entry and exit nodes when the ground is steep, or a 7
' by 7 grid of left and right endpoints. A batch of exploration surfaces may then lower that
' start. Each candidate is scored by calling AnalyzeSlopeStabilityCase and then reading FSrot and
' FSrotExists, so every score must be read right after the analysis of its own surface. Two tracks
' are kept throughout: BackupMinSurface with backupMinForce is the current annealing state, and
' BestSurfaceSoFar with minForce is the lowest FS seen so far. At the end the best surface is
' analyzed once more, so that this instance, SF and the stage results in DS all describe it.
Option Strict Off
Option Explicit On
Imports HelixPile.Mod_SoilCodes
Imports HelixPile.MOD_Pmt
Imports HelixPile.MOD_Excavation
Imports HelixPile.MOD_SectionEditorClass
Imports HelixPile.mod_MatHardening
Imports HelixPile.MOD_ReactCurve
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_BoringClass
Imports HelixPile.ModBorings
Imports HelixPile.MOD_SlopeStabl


Partial Module MOD_SlopeStabl
    Partial Public Class SlidingSurface
        ''' <summary>
        ''' Results leave through SF, through the stage entry DS.Staging(0).S(MyN), through this
        ''' instance and through the Calc_Message and TXT_Up log. If no starting surface can be
        ''' built, the method exits early and leaves SF and DS untouched.
        ''' </summary>
        Sub AnalyzeSlopeStabilitySimulatedAnnealing(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP(,) As SlopePoint, ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)
            ' Enhanced Simulated Annealing for slope stability analysis - Safe Endpoint Movement Implementation
            Dim auxFlag As Boolean
            ' auxValue and auxFlag are passed to every analysis call, but this method never reads
            ' them itself.
            Dim auxValue As Double
            ' TypeDescribe is set before any analysis runs, so it already holds this label while
            ' the search is in progress.
            TypeDescribe = "Enhanced Hybrid Simulated Annealing Algorithm (VFSA + LMC) - Safe Endpoint Movement"

            ' BackupCalculation goes to BaseSliceChecksAreProper at both acceptance gates, the
            ' annealing one and the refinement one.
            Dim BackupCalculation As Boolean = True
            Dim txt As String
            Dim tempSL As New SurfaceLine
            ' SL.A_act and SL.A_pas are captured once here, and this same pair is handed unchanged
            ' to every AnalyzeSlopeStabilityCase call in the search.
            Dim originalXLmin As Double = SL.A_act
            Dim originalXLmax As Double = SL.A_pas

            ' These 3D holders, together with SLP3D and the two bounding points below, are created
            ' once and then shared by every analysis call in the method.
            Dim Y3D As New Dpoint
            Y3D = New Dpoint
            Dim Has3Dsurface As Boolean = False
            Dim SLP3D As New SlopePoint
            SLP3D = New SlopePoint
            Dim dpoint3D_XY As New Dpoint
            dpoint3D_XY = New Dpoint
            Dim dpoint3D_UV As New Dpoint

            ' Search parameters
            Dim maxIterVFSA As Integer = CInt(Math.Max(150, SL.AUTO_MaxIter * 1.5))
            ' The search uses at least 10 points per surface. For example, SL.AUTO_nP = 6 gives 10
            ' and SL.AUTO_nP = 15 gives 15. The same count also sets the annealing sub-iteration
            ' count and the exponent in the cooling formula.
            Dim nPoints As Integer = Math.Max(10, SL.AUTO_nP)
            ' coolingFactor enters exp(-coolingFactor * iter^(1/nPoints)) at the end of each
            ' annealing iteration. With 8 and nPoints = 10, iteration 1 gives exp(-8) ≈ 0.00034
            ' and iteration 100 gives exp(-8 * 1.585) ≈ 3.1e-6, so nearly all of the cooling
            ' happens after the first pass.
            Dim coolingFactor As Double = 8
            Dim baseTemperature As Double = 1
            Dim baseStepSize As Double = 1
            ' The tolerance is converted from a percent and floored at 0.001. For example,
            ' ForceTolerance = 5 gives 0.05, while ForceTolerance = 0.05 would give 0.0005 and is
            ' lifted to 0.001.
            Dim tolerancePercent As Double = Math.Max(SL.ForceTolerance / 100, 0.001)
            ' The refinement phase runs for at least 500 iterations unless one of its own stop
            ' rules ends it sooner. SL.nIter only counts when it is larger than 500.
            Dim maxLMCIter As Integer = Math.Max(SL.nIter, 500)
            ' The two nine-entry direction tables are filled once by AUTO_SetDirectionVectors and
            ' then passed to every point-move call in both phases.
            Dim Xplus(8) As Integer
            Dim Yplus(8) As Integer
            AUTO_SetDirectionVectors(Xplus, Yplus)

            ' BestSurfaceSoFar holds the lowest-FS surface found at any point. BackupMinSurface
            ' holds the current annealing state, which can be worse than the best once uphill
            ' moves are accepted. tempSurface is the scratch copy that each trial move edits.
            Dim BestSurfaceSoFar As New SurfaceLine
            Dim BackupMinSurface As New SurfaceLine
            Dim tempSurface As New SurfaceLine
            ' 1000000 serves as the "nothing found yet" marker. The final block only runs when
            ' minForce has dropped below it.
            Dim minForce As Double = 1000000
            Dim backupMinForce As Double = 1000000

            ' Set dpoint3D_XY properties to be similar to Dpoint
            dpoint3D_XY.X = SL.BL_PT1.X
            dpoint3D_XY.Y = SL.BL_PT1.Y
            dpoint3D_UV.X = SL.BL_PT2.X
            dpoint3D_UV.Y = SL.BL_PT2.Y

            ' After this swap dpoint3D_XY always holds the bounding point with the smaller X and
            ' dpoint3D_UV the one with the larger X, whatever order SL stores them in.
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                ' Swap the points if BL_PT2.X is less than BL_PT1.X
                dpoint3D_UV.X = SL.BL_PT1.X
                dpoint3D_UV.Y = SL.BL_PT1.Y
                dpoint3D_XY.X = SL.BL_PT2.X
                dpoint3D_XY.Y = SL.BL_PT2.Y
            End If

            ' Randomize with no argument seeds Rnd from the system timer, so two runs on the same
            ' model can end on different surfaces.
            Randomize()
            txt = "Stage " & MyN & ": Initializing Enhanced Hybrid Simulated Annealing Algorithm (Safe Endpoint Movement)" & vbCrLf
            Calc_Message = txt : Update_TXTbox(TXT_Up, txt)

            ' Initialize global minimum tracking variables
            Dim bestSurfaceFound As Boolean = False
            ' This flag picks three things: the initialization path, the exploration generator,
            ' and the move routine used during annealing. The refinement and diversification steps
            ' use AUTO_MovePoints whatever the flag says.
            Dim hasVerticalSurface As Boolean = HasVerticalOrSteepSurface(Xground, Zground, SL.AUTO_XLmin, SL.AUTO_XRmax, 75)

            ' When the stage has its own start line, that surface is used as the start without any
            ' comparison, because minForce still holds the marker value. Any exception is
            ' swallowed, and the other initializers then run because bestSurfaceFound stays False.
            If DS.Staging(0).S(MyN).UseSlopeAutoSearchStartSurface Then
                Try
                    Dim customSurface = GenerateSlidingSurfaceFromInitialLine(DS.Staging(0).S(MyN).SlopeAutoSearchStart, DS, MyN, DR_Side)
                    If customSurface IsNot Nothing Then
                        AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, customSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                        ' If the analysis produces no FS, the user surface is dropped and the NODE
                        ' or grid path runs instead.
                        If FSrotExists Then
                            minForce = FSrot
                            backupMinForce = FSrot
                            customSurface.Copy(customSurface, BestSurfaceSoFar)
                            customSurface.Copy(customSurface, BackupMinSurface)
                            bestSurfaceFound = True
                            txt = "Enhanced SA using user-defined start surface, FS = " & Math.Round(minForce, 3) & " (endpoints will be safely optimized)" & vbCrLf
                            Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                        End If
                    End If
                Catch ex As Exception
                    ' User surface failed, continue with other initialization methods
                End Try
            End If

            ' The NODE path only runs on steep ground when no user start surface was accepted. It
            ' tries entry/exit node pairs rather than evenly spaced endpoints.
            If hasVerticalSurface AndAlso Not bestSurfaceFound Then
                txt = "Stage " & MyN & ": Steep surface detected, using NODE-based initialization" & vbCrLf
                Calc_Message = txt : Update_TXTbox(TXT_Up, txt)

                Try
                    Dim localEntryPoints As New List(Of NODE)
                    Dim localExitPoints As New List(Of NODE)
                    Dim pointDivisions As Integer = 8  ' Number of divisions on each side

                    ' When node generation returns False, both lists go unused and the grid search
                    ' below takes over.
                    If GenerateEntryExitPointsForSteepSurface(MyN, DS, SL, DR_Side, P3, Xground, Zground, pointDivisions, localEntryPoints, localExitPoints) Then
                        ' The number of pairs tried is capped at 20. For example, 9 entries times
                        ' 9 exits gives 81 pairs, of which only the first 20 in row order are
                        ' tried: all 9 exits for entries 0 and 1, then 2 exits for entry 2.
                        Dim nodeTestCount As Integer = Math.Min(20, localEntryPoints.Count * localExitPoints.Count)
                        Dim nodeTested As Integer = 0

                        For i As Integer = 0 To localEntryPoints.Count - 1
                            For j As Integer = 0 To localExitPoints.Count - 1
                                ' Exit For here only leaves the inner exit loop, so the outer loop
                                ' needs its own check of the counter.
                                If nodeTested >= nodeTestCount Then Exit For
                                nodeTested += 1

                                Try
                                    Dim nodeBasedSurface As New SurfaceLine
                                    If GenerateReasonableCustomSurfaceFromNodes(MyN, DS, localEntryPoints(i), localExitPoints(j), nodeBasedSurface, nPoints, DR_Side, tempUserCode, MyB, MySoils, SL, P3, Xground, Zground, True) Then
                                        If SlopeSurfaceMeetsAngleLimitCriteria(nodeBasedSurface, Xground, Zground, SL) Then
                                            AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, nodeBasedSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                                            If FSrotExists AndAlso FSrot < minForce Then
                                                minForce = FSrot
                                                backupMinForce = FSrot
                                                nodeBasedSurface.Copy(nodeBasedSurface, BestSurfaceSoFar)
                                                nodeBasedSurface.Copy(nodeBasedSurface, BackupMinSurface)
                                                bestSurfaceFound = True
                                                txt = "NODE-based surface found: Left(" & i & "), Right(" & j & "), FS = " & Math.Round(minForce, 3) & vbCrLf
                                                Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                                            End If
                                        End If
                                    End If
                                Catch nodeEx As Exception
                                    ' Continue with next combination
                                End Try
                            Next
                            ' This is the same cap check, repeated so that the entry loop also
                            ' stops once 20 pairs have been tried.
                            If nodeTested >= nodeTestCount Then Exit For
                        Next
                    End If

                    ' Leaving bestSurfaceFound False is what lets the grid search below run as a
                    ' fallback.
                    If Not bestSurfaceFound Then
                        txt = "Stage " & MyN & ": NODE-based initialization failed, falling back to standard grid search" & vbCrLf
                        Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                    End If

                Catch nodeInitEx As Exception
                    txt = "Stage " & MyN & ": Error in NODE-based initialization: " & nodeInitEx.Message & ", falling back to standard grid search" & vbCrLf
                    Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                End Try
            End If

            ' The grid search tries 7 left positions by 7 right positions, 49 pairs in all,
            ' keeping the lowest FS. If none of them yields a valid FS, the method aborts.
            If Not bestSurfaceFound Then
                Dim nDivisionX As Integer = 6
                ' The step can be negative for the right side if AUTO_XRmax < AUTO_XRmin. For
                ' example, XLmin 0 and XLmax 12 give left endpoints 0, 2, …, 12, and XRmin 30 and
                ' XRmax 18 give right endpoints 30, 28, …, 18.
                Dim defX_inc = (SL.AUTO_XLmax - SL.AUTO_XLmin) / nDivisionX
                Dim defX_dec = (SL.AUTO_XRmax - SL.AUTO_XRmin) / nDivisionX
                ' Try to generate at least one valid surface
                For i = 0 To nDivisionX
                    For j = 0 To nDivisionX
                        Try
                            Dim sectionXL = SL.AUTO_XLmin + defX_inc * i
                            Dim sectionXR = SL.AUTO_XRmin + defX_dec * j
                            Dim ng1 As New SurfaceLine
                            ' GenerateReasonableCustomSurfaceNew is tried first; the older
                            ' generator is used only if it returns False, and both fill ng1.
                            Dim SurfaceCreated = Mod_SlopeStabl.GenerateReasonableCustomSurfaceNew(MyN, DS, sectionXL, sectionXR, ng1, nPoints, DR_Side, tempUserCode, MyB, MySoils, SL, P3)
                            If Not SurfaceCreated Then SurfaceCreated = Mod_SlopeStabl.GenerateReasonableCustomSurface(MyN, DS, sectionXL, sectionXR, ng1, nPoints, DR_Side, tempUserCode, MyB, MySoils, SL, P3)
                            ' Surfaces that fail the angle limits are never analyzed, which saves
                            ' an analysis call.
                            If SurfaceCreated AndAlso SlopeSurfaceMeetsAngleLimitCriteria(ng1, Xground, Zground, SL) Then
                                AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, ng1, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                                ' Unlike the annealing and refinement phases, initialization only
                                ' needs FSrotExists and does not run the base-slice checks.
                                If FSrotExists AndAlso FSrot < minForce Then
                                    minForce = FSrot
                                    backupMinForce = FSrot
                                    ng1.Copy(ng1, BestSurfaceSoFar)
                                    ng1.Copy(ng1, BackupMinSurface)
                                    bestSurfaceFound = True
                                End If
                            End If
                        Catch ex As Exception
                            ' Continue with next combination
                        End Try
                    Next
                Next

                If bestSurfaceFound Then
                    txt = "Enhanced SA generated initial surface, FS = " & Math.Round(minForce, 3) & vbCrLf
                    Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                Else
                    txt = "Stage " & MyN & ": Unable to generate valid initial surface. Aborting SA calculations."
                    Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                    ' With no valid start there is no state to anneal from, so SF, DS and this
                    ' instance are left as they were on entry.
                    Exit Sub
                End If
            End If

            ' Generate comprehensive exploration surfaces across full search range
            Dim explorationSurfaces As New List(Of SurfaceLine)

            ' Exploration always runs, even after a user or NODE start, and any exploration
            ' surface with a lower FS replaces the start. The 8 is passed through as a count to
            ' the generator.
            If Not hasVerticalSurface Then
                ' Use enhanced method for non-vertical surfaces
                GenerateExplorationSurfacesAcrossFullRange(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, nPoints, explorationSurfaces, 8, SL.UseSoftLayerExploration, Xground, Zground)
            Else
                ' Use steep terrain method for vertical surfaces
                GenerateExplorationSurfacesForSteepTerrain(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, nPoints, explorationSurfaces, 8, Xground, Zground)
            End If

            ' Evaluate exploration surfaces to find good starting points
            For Each explorationSurface In explorationSurfaces
                Try
                    If SlopeSurfaceMeetsAngleLimitCriteria(explorationSurface, Xground, Zground, SL) Then
                        AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, explorationSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                        ' Here too only FSrotExists is required. Both tracks are updated together,
                        ' so annealing starts from the best exploration result.
                        If FSrotExists AndAlso FSrot < minForce Then
                            minForce = FSrot
                            backupMinForce = FSrot
                            explorationSurface.Copy(explorationSurface, BestSurfaceSoFar)
                            explorationSurface.Copy(explorationSurface, BackupMinSurface)

                            ' Show improvement information
                            txt = "Better exploration surface found, FS = " & Math.Round(minForce, 3) & " (XL=" & Math.Round(explorationSurface.PT(0).X, 1) & ", XR=" & Math.Round(explorationSurface.PT(explorationSurface.PT.GetUpperBound(0)).X, 1) & ")" & vbCrLf
                            Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next

            ' ===========================================
            ' STAGE 2: ENHANCED VFSA OPTIMIZATION
            ' Global search with improved adaptive step sizes and temperature
            ' ===========================================
            txt = "Stage " & MyN & ": Starting Enhanced VFSA optimization phase (with safe endpoint movement)" & vbCrLf
            Calc_Message = txt : Update_TXTbox(TXT_Up, txt)

            ' Initialize VFSA parameters
            Dim initialTemperature As Double = baseTemperature
            ' Two separate temperatures are in use. initialTemperature shapes how long a move is,
            ' while tempStepSize is the divisor in the uphill acceptance probability exp(-ΔFS /
            ' tempStepSize).
            Dim tempStepSize As Double = baseStepSize
            ' The acceptance rate keeps its last value during any outer iteration that evaluates
            ' nothing, so the step adaptation then repeats the previous decision.
            Dim acceptance_rate As Double = 0.5
            Dim target_acceptance As Double = 0.5

            ' consecutiveNoImprovement counts outer iterations since the last new global minimum.
            ' consecutiveSuccesses counts the moves accepted within one outer iteration.
            ' evaluationCount counts the analyses run in that same iteration.
            Dim consecutiveNoImprovement As Integer = 0
            Dim consecutiveSuccesses As Integer = 0
            Dim evaluationCount As Integer = 0

            ' This holds the last five values of minForce, with the newest in entry 0. It is used
            ' to detect a plateau.
            Dim recentFSHistory(4) As Double
            Dim convergenceThreshold As Double = 0.0001

            ' Initialize recent history with current best
            For i = 0 To 4
                ' Seeding every entry with the starting FS means the history cannot show
                ' convergence before five real iterations have filled it; the iterVFSA > 5 test
                ' below enforces this as well.
                recentFSHistory(i) = minForce
            Next

            ' The start time and the limit are used only to decide whether the form is refreshed;
            ' they never stop the search.
            Dim vfsaStartTime = Now
            Dim vfsaTimeout As Integer = 300

            ' VFSA iterations
            For iterVFSA = 1 To maxIterVFSA
                ' Both per-iteration counters restart here, so the acceptance rate below reflects
                ' only this outer iteration.
                consecutiveSuccesses = 0
                evaluationCount = 0

                ' The number of trial moves per outer iteration is max(50, 5 × nPoints). For
                ' example, nPoints = 10 gives 50 and nPoints = 20 gives 100.
                For subIterVFSA = 1 To Math.Max(50, nPoints * 5)  ' Better scaled sub-iterations
                    Try
                        ' Every trial starts from a fresh copy of the current state. A rejected or
                        ' failed move is therefore dropped simply by not copying tempSurface back.
                        BackupMinSurface.Copy(BackupMinSurface, tempSurface)
                        ' The upper bound is read from the copy on every trial, so it follows any
                        ' change in point count that the current state carries.
                        Dim endPTidx As Integer = tempSurface.PT.GetUpperBound(0)

                        ' Point selection strategy that allows boundary point movement
                        Dim idxPoint As Integer
                        ' Roughly 15% of trials move an endpoint and the rest move an interior
                        ' point. Only endpoint trials get the half-size step and the range checks
                        ' after the move.
                        Dim isMovingEndpoint As Boolean = False

                        ' Occasionally move an endpoint, otherwise an intermediate point
                        If Rnd() < 0.15 Then
                            ' Select boundary point (either left or right endpoint) with equal probability
                            If Rnd() < 0.5 Then
                                ' An endpoint trial picks the left or right end with equal odds.
                                idxPoint = 0  ' Left endpoint
                            Else
                                ' endPTidx is the last index, so this selects the right-hand end
                                ' of the surface.
                                idxPoint = endPTidx  ' Right endpoint
                            End If
                            isMovingEndpoint = True
                        Else
                            ' Randomly select an intermediate point
                            idxPoint = CInt(Rnd() * (endPTidx - 2)) + 1
                        End If

                        ' Generate improved stepping based on temperature with better scaling
                        Dim randF As Double = Rnd()
                        Dim randY As Double = Rnd()

                        ' Enhanced step generation with improved temperature cooling schedule
                        Dim incxtemp As Double = Math.Sign(randF - 0.5) * initialTemperature * ((1 + 1 / initialTemperature) ^ (Math.Abs(2 * randF - 1)) - 1)
                        ' Each step fraction is sign(r − 0.5) × T × ((1 + 1/T)^|2r − 1| − 1), and
                        ' its size never exceeds 1. With T = 1 and r = 0.75 it gives 2^0.5 − 1 ≈
                        ' 0.414. With T ≈ 0.00034 and the same r it gives about 0.018, so a cold
                        ' schedule keeps most steps tiny while still allowing rare long ones.
                        Dim incytemp As Double = Math.Sign(randY - 0.5) * initialTemperature * ((1 + 1 / initialTemperature) ^ (Math.Abs(2 * randY - 1)) - 1)

                        ' Scale steps based on range and make them more adaptive and context-aware
                        Dim xRange As Double = SL.AUTO_XLmax - SL.AUTO_XLmin
                        ' The right-side range takes an absolute value, so it works whichever way
                        ' round XRmin and XRmax are stored. The left-side range does not take one.
                        Dim xRight As Double = Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin)
                        ' The vertical step is scaled by the ground relief, meaning the highest
                        ' ground elevation minus the lowest.
                        Dim yRange As Double = GetMaxGroundElevation(Xground, Zground) - GetMinGroundElevation(Xground, Zground)

                        ' Equivalent step calculation for all point types
                        Dim equivalentStep As Double
                        ' movingPT is read before the move, so the directional override below
                        ' works from the point's old X.
                        Dim movingPT As Dpoint = tempSurface.PT(idxPoint)

                        ' Determine point position type
                        Dim isLeftPart As Boolean = (idxPoint <= endPTidx * 0.3) Or (idxPoint = 0)
                        ' These flags split the point indices by position. With endPTidx = 10,
                        ' indices 0–3 count as left, 7–10 as right, and 4–6 as neither; the
                        ' neither group gets the larger of the two horizontal ranges.
                        Dim isRightPart As Boolean = (idxPoint >= endPTidx * 0.7) Or (idxPoint = endPTidx)

                        ' Enhanced step scaling based on point position/type and iteration progress
                        Dim tempFactor As Double = Math.Max(0.1, initialTemperature)
                        ' Steps are larger for the first 40% of iterations. For example, with
                        ' maxIterVFSA = 150, iterations 1–59 use 0.8 and later ones use 0.3.
                        Dim iterationFactor As Double = If(iterVFSA < maxIterVFSA * 0.4, 0.8, 0.3)  ' Larger steps early, smaller later

                        ' Determine base step size based on point type and temperature
                        If isLeftPart Then
                            ' A left-part point takes its horizontal scale from the width of the
                            ' left endpoint window.
                            equivalentStep = xRange
                        ElseIf isRightPart Then
                            equivalentStep = xRight
                        Else
                            equivalentStep = Math.Max(xRange, xRight)  ' Intermediate points
                        End If

                        ' Step size multiplier based on point type
                        Dim stepMultiplier As Double = 1.0
                        ' Endpoint trials halve both step components, which keeps them closer to
                        ' their allowed windows.
                        If isMovingEndpoint Then
                            stepMultiplier = 0.5  ' Smaller moves for boundary points
                        End If

                        ' Common movement factor
                        Dim dxiVFSA As Double = incxtemp * equivalentStep * iterationFactor * tempFactor * stepMultiplier
                        ' The step is fraction × range × iteration factor × temperature factor ×
                        ' multiplier. For example, 0.414 × 10 × 0.8 × 1 × 1 ≈ 3.31 on the first
                        ' pass, or 1.66 for an endpoint. Once T falls below 0.1, the temperature
                        ' factor stays at 0.1.
                        Dim dyiVFSA As Double = incytemp * yRange * iterationFactor * tempFactor * stepMultiplier

                        ' About 8% of interior trials are stretched to 4 times in X and 3 times in
                        ' Y, which lets the search jump out of a narrow basin.
                        If Rnd() < 0.08 AndAlso Not isMovingEndpoint Then
                            ' Standard large move for intermediate points
                            dxiVFSA *= 4.0
                            dyiVFSA *= 3.0
                        End If

                        ' In about 5% of trials the X direction is overridden to point toward a
                        ' window edge, and for endpoints the size drops to 30%. Interior points in
                        ' the middle band are not redirected by this step.
                        If Rnd() < 0.05 Then
                            ' For boundary points, special handling without breaking constraints
                            If idxPoint = 0 Then
                                ' Left endpoint - stay within left constraint
                                If Rnd() < 0.5 Then
                                    ' Move toward left constraint
                                    dxiVFSA = Math.Abs(dxiVFSA) * 0.3 * Math.Sign(SL.AUTO_XLmax - movingPT.X)
                                Else
                                    ' Move toward left limit
                                    dxiVFSA = Math.Abs(dxiVFSA) * 0.3 * Math.Sign(SL.AUTO_XLmin - movingPT.X)
                                End If
                            ElseIf idxPoint = endPTidx Then
                                ' Right endpoint - stay within right constraint
                                If Rnd() < 0.5 Then
                                    ' Move toward right constraint
                                    dxiVFSA = Math.Abs(dxiVFSA) * 0.3 * Math.Sign(SL.AUTO_XRmax - movingPT.X)
                                Else
                                    ' Move toward right minimum
                                    dxiVFSA = Math.Abs(dxiVFSA) * 0.3 * Math.Sign(SL.AUTO_XRmin - movingPT.X)
                                End If
                            Else
                                ' Intermediate points can move more freely
                                If isLeftPart AndAlso Rnd() < 0.5 Then
                                    ' Move in point's favor direction - toward left limit
                                    dxiVFSA = Math.Abs(dxiVFSA) * Math.Sign(SL.AUTO_XLmax - movingPT.X)
                                ElseIf isRightPart AndAlso Rnd() < 0.5 Then
                                    ' Move in point's favor direction - toward right limit
                                    dxiVFSA = Math.Abs(dxiVFSA) * Math.Sign(SL.AUTO_XRmin - movingPT.X)
                                End If
                            End If
                        End If

                        ' Record previous position before movement
                        Dim previousPosition As Dpoint = tempSurface.PT(idxPoint)

                        ' Movement result flag
                        Dim movementFailed As Boolean = False

                        ' Generate random search multiplier but don't force movement
                        Dim searchMultiplier As Integer = CInt(Rnd() * 8) + 1

                        ' Any exception while moving or checking the point is caught below: the
                        ' old position is restored and the next trial begins.
                        Try
                            ' Use the enhanced AUTO_MovePoints method with safety features
                            If Not hasVerticalSurface Then
                                ' On non-steep ground AUTO_MovePoints performs the move, using the
                                ' direction tables and a random search multiplier from 1 to 9. It
                                ' reports failure through movementFailed.
                                AUTO_MovePoints(tempSurface, DS, MyN, idxPoint, dxiVFSA, dyiVFSA, SL, _
                                  Xplus, Yplus, searchMultiplier, movementFailed, Xground, Zground, _
                                  previousPosition, DS.ProjectInfo, P3)
                            Else
                                ' On steep ground the follow-surface mover is used instead, with
                                ' fixed False/0 arguments and without the project info or P3.
                                AUTO_MovePointsFollowSurface(tempSurface, DS, MyN, idxPoint, dxiVFSA, dyiVFSA, SL, _
                         Xplus, Yplus, searchMultiplier, movementFailed, Xground, Zground, _
                         previousPosition, False, 0, False, 0)
                            End If

                            ' If movement failed, restore original point and skip
                            If movementFailed Then
                                ' Continue For here jumps to the next sub-iteration, so the failed
                                ' trial is never analyzed.
                                tempSurface.PT(idxPoint) = previousPosition
                                Continue For
                            End If

                            ' Constraint checking for boundary points
                            If isMovingEndpoint Then
                                ' For left endpoint, enforce boundary constraint
                                If idxPoint = 0 Then
                                    ' The left endpoint must land within [AUTO_XLmin, AUTO_XLmax];
                                    ' otherwise the trial is dropped.
                                    If tempSurface.PT(0).X < SL.AUTO_XLmin Or tempSurface.PT(0).X > SL.AUTO_XLmax Then
                                        tempSurface.PT(idxPoint) = previousPosition
                                        Continue For
                                    End If

                                    ' Also check if left endpoint doesn't cross right point
                                    If endPTidx > 1 AndAlso tempSurface.PT(0).X >= tempSurface.PT(1).X Then
                                        ' The left endpoint must also stay strictly left of point
                                        ' 1, which stops the surface folding back on itself.
                                        tempSurface.PT(idxPoint) = previousPosition
                                        Continue For
                                    End If
                                ElseIf idxPoint = endPTidx Then
                                    ' For right endpoint, enforce boundary constraint
                                    Dim validXRMin As Double = Math.Min(SL.AUTO_XRmin, SL.AUTO_XRmax)
                                    Dim validXRMax As Double = Math.Max(SL.AUTO_XRmin, SL.AUTO_XRmax)

                                    ' If the right endpoint moves outside the right window, the
                                    ' trial is discarded the same way as the left one.
                                    If tempSurface.PT(endPTidx).X < validXRMin Or tempSurface.PT(endPTidx).X > validXRMax Then
                                        tempSurface.PT(idxPoint) = previousPosition
                                        Continue For
                                    End If

                                    ' Also check if right endpoint doesn't cross left point
                                    If endPTidx > 1 AndAlso tempSurface.PT(endPTidx).X <= tempSurface.PT(endPTidx - 1).X Then
                                        ' This is the mirror of the left check: the right endpoint
                                        ' must stay strictly right of its neighbour.
                                        tempSurface.PT(idxPoint) = previousPosition
                                        Continue For
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' Restore original point position on error
                            tempSurface.PT(idxPoint) = previousPosition
                            ' Continue For moves on to the next sub-iteration, so a failed move is
                            ' never analyzed.
                            Continue For
                        End Try

                        ' Check if modified surface meets angle limit criteria
                        If SlopeSurfaceMeetsAngleLimitCriteria(tempSurface, Xground, Zground, SL) Then
                            ' Analyze slope stability for the modified surface
                            AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, tempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                            ' Only analyses that pass the angle gate count toward evaluationCount,
                            ' which is the denominator of the acceptance rate.
                            evaluationCount += 1

                            ' Check if the surface is valid and update metrics
                            If FSrotExists AndAlso BaseSliceChecksAreProper(Slices, tolerancePercent, DS.ProjectInfo, BackupCalculation) Then
                                ' Get the newly computed Factor of Safety value
                                Dim newFS As Double = FSrot

                                ' Calculate probability of acceptance using Simulated Annealing method
                                Dim deltaER As Double = newFS - backupMinForce
                                ' A surface is only considered for acceptance if it also passes
                                ' the base-slice checks at tolerancePercent.
                                Dim acceptSurface As Boolean = False

                                ' Accept better solutions or make probabilistic acceptance for worse ones
                                If deltaER <= 0 Then
                                    acceptSurface = True  ' Better solution - always accept
                                Else
                                    ' An uphill move is accepted with probability exp(-ΔFS /
                                    ' tempStepSize). For example, ΔFS = 0.01 with tempStepSize =
                                    ' 0.01 gives e^-1 ≈ 0.37, but with tempStepSize ≈ 0.00034 it
                                    ' gives about e^-30, which is effectively never.
                                    Dim probabilityOfAcceptance As Double = Math.Exp(-(deltaER) / tempStepSize)
                                    If Rnd() < probabilityOfAcceptance Then
                                        acceptSurface = True  ' Allow some worse solutions to avoid local minima
                                    End If
                                End If

                                ' Update best solution if criteria are met
                                If acceptSurface Then
                                    ' Downhill and accepted uphill moves both add to
                                    ' consecutiveSuccesses, which feeds the acceptance rate.
                                    consecutiveSuccesses += 1
                                    ' The current state moves to the accepted surface even if it
                                    ' is worse, which is what lets annealing climb out of a local
                                    ' minimum.
                                    backupMinForce = newFS
                                    tempSurface.Copy(tempSurface, BackupMinSurface)

                                    ' Check if we found a new global minimum
                                    If newFS < minForce Then
                                        ' Only a new global minimum updates BestSurfaceSoFar,
                                        ' publishes results and resets the stagnation counter.
                                        minForce = newFS
                                        tempSurface.Copy(tempSurface, BestSurfaceSoFar)
                                        ' This counter is reset here and after each
                                        ' diversification, and nowhere else.
                                        consecutiveNoImprovement = 0

                                        ' Update the SlidingSurface object with current results
                                        Copy(Me, SF)
                                        ' Copying straight after the analysis of the improving
                                        ' surface keeps SF's state and slices in step with
                                        ' BestSurfaceSoFar.
                                        CopySlices(Me, SF)
                                        CopySoilNailForceToSoilNails(MyN, Me, DS)
                                        SF.DR_Side = DR_Side
                                        ' The stage is marked as calculated as soon as an improved
                                        ' result has been published, before the search finishes.
                                        DS.Staging(0).S(MyN).SlopeStabIsCalculated = True

                                        ' Report on improvement with endpoint information
                                        Dim endpointInfo As String = ""
                                        ' The endpoint index is read again from the accepted
                                        ' surface, for the report only.
                                        Dim endPtIndex As Integer = tempSurface.PT.GetUpperBound(0)
                                        If isMovingEndpoint Then
                                            If idxPoint = 0 Then
                                                endpointInfo = " [LEFT ENDPOINT]"
                                            ElseIf idxPoint = endPtIndex Then
                                                endpointInfo = " [RIGHT ENDPOINT]"
                                            End If
                                        End If

                                        txt = "Stage " & MyN & ": VFSA Iter " & iterVFSA & " => FS = " & Math.Round(minForce, 4) & endpointInfo & " [XL=" & Math.Round(tempSurface.PT(0).X, 1) & "/" & Math.Round(SL.AUTO_XLmin, 1) & "-" & Math.Round(SL.AUTO_XLmax, 1) & ", XR=" & Math.Round(tempSurface.PT(endPtIndex).X, 1) & "/" & Math.Round(SL.AUTO_XRmin, 1) & "-" & Math.Round(SL.AUTO_XRmax, 1) & "]" & vbCrLf
                                        Calc_Message = txt : Update_TXTbox(TXT_Up, txt)

                                        ' Update visualization
                                        If MyFRM IsNot Nothing Then
                                            ' The form gets this instance after every new global
                                            ' minimum so it can show the current trial surface.
                                            MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                            ' The redraw only happens once the time since
                                            ' vfsaStartTime exceeds vfsaTimeout.
                                            If TimeFromStartExceedsLimit(vfsaStartTime, vfsaTimeout) Then
                                                MyFRM.Refresh()
                                            End If
                                        End If
                                    End If  ' newFS < minforce
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        ' Error in this iteration, continue to next
                    End Try
                Next

                ' Apply boundary trapping prevention every 10 iterations
                If iterVFSA Mod 10 = 0 Then
                    ' Every 10th outer iteration, the search checks whether the best surface sits
                    ' against the window limits; if so, it tries one forced reshaping of the
                    ' current state.
                    If IsSearchTrappedNearBoundaries(BestSurfaceSoFar, SL) Then
                        Try
                            txt = "Stage " & MyN & ": Detected boundary trapping at iteration " & iterVFSA & ", forcing exploration" & vbCrLf
                            Calc_Message = txt : Update_TXTbox(TXT_Up, txt)

                            ' Create a temporary surface for testing
                            BackupMinSurface.Copy(BackupMinSurface, tempSurface)

                            ' The forced reshaping gets the iteration and the maximum, so it can
                            ' depend on how far the search has progressed.
                            SlidingSurface.ForceExplorationOfBoundaries(tempSurface, SL, iterVFSA, maxIterVFSA)

                            If SlopeSurfaceMeetsAngleLimitCriteria(tempSurface, Xground, Zground, SL) Then
                                ' Verify if this new surface is better
                                AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, tempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                                ' This check, like the other fallback moves, requires only
                                ' FSrotExists, not the base-slice checks.
                                If FSrotExists AndAlso FSrot < backupMinForce Then
                                    backupMinForce = FSrot
                                    tempSurface.Copy(tempSurface, BackupMinSurface)

                                    ' Also update global min if needed
                                    If FSrot < minForce Then
                                        ' A trapped-search surface can also become the new global
                                        ' best, although this path neither publishes to SF nor
                                        ' resets the stagnation counter.
                                        minForce = FSrot
                                        tempSurface.Copy(tempSurface, BestSurfaceSoFar)
                                    End If

                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If

                ' Update acceptance rate
                If evaluationCount > 0 Then
                    ' Next comes step adaptation. A rate ≥ 1.0, meaning every evaluation was
                    ' accepted, halves tempStepSize, and a rate below 0.25 doubles it. After that,
                    ' both temperatures are cooled by exp(-8 × iter^(1/nPoints)), and tempStepSize
                    ' is floored at 1e-6.
                    acceptance_rate = consecutiveSuccesses / evaluationCount
                End If

                ' Adaptive step size adjustment based on acceptance rate vs target
                If acceptance_rate >= 2 * target_acceptance Then
                    ' Too many accepted moves: take smaller steps
                    tempStepSize *= 0.5
                ElseIf acceptance_rate < 0.5 * target_acceptance Then
                    ' Too few accepted moves: take larger steps
                    tempStepSize *= 2.0
                End If

                ' Cool down the temperature schedule (non-linear cooling)
                initialTemperature = baseTemperature * Math.Exp(-coolingFactor * (iterVFSA ^ (1 / nPoints)))

                ' Cool the step size more gradually
                tempStepSize = Math.Max(tempStepSize * Math.Exp(-coolingFactor * (iterVFSA ^ (1 / nPoints))), 0.000001)

                ' Update recent history for convergence check
                For i = recentFSHistory.Length - 1 To 1 Step -1
                    ' The history is shifted from the back so that no entry is overwritten before
                    ' it has been moved.
                    recentFSHistory(i) = recentFSHistory(i - 1)
                Next
                ' The newest entry is the global best, not the current state, so the convergence
                ' test only watches minForce.
                recentFSHistory(0) = minForce

                ' Check for convergence across recent iterations
                Dim hasConverged As Boolean = True
                ' Convergence means all four older entries lie within 0.0001 of the newest one,
                ' for example 1.23450 against 1.23458.
                For i = 1 To recentFSHistory.Length - 1
                    If Math.Abs(recentFSHistory(0) - recentFSHistory(i)) > convergenceThreshold Then
                        hasConverged = False
                        Exit For
                    End If
                Next

                ' Check for convergence and update message
                If hasConverged AndAlso iterVFSA > recentFSHistory.Length Then
                    ' Convergence reached
                    txt = "Stage " & MyN & ": VFSA converged after " & iterVFSA & " iterations. FS = " & Math.Round(minForce, 4) & vbCrLf
                    Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                    ' Exit For leaves the outer annealing loop, and control goes straight to the
                    ' refinement phase.
                    Exit For
                End If

                ' Diversification - reset some points if stuck
                consecutiveNoImprovement += 1
                ' Diversification starts after 26 outer iterations in a row without a new global
                ' minimum. It restarts from a random surface about 40% of the time and otherwise
                ' perturbs the best surface.
                If consecutiveNoImprovement > 25 Then
                    Try
                        txt = "Stage " & MyN & ": VFSA diversifying search at iteration " & iterVFSA & vbCrLf
                        Calc_Message = txt : Update_TXTbox(TXT_Up, txt)

                        ' Option to restart from a random point occasionally
                        If Rnd() < 0.4 Then
                            ' Calculate new potential XL and XR values
                            Dim newPotentialXL As Double = SL.AUTO_XLmin + Rnd() * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                            ' The right endpoint is drawn across the right window in the same way
                            ' as the left one is drawn across the left window.
                            Dim newPotentialXR As Double = SL.AUTO_XRmin + Rnd() * (SL.AUTO_XRmax - SL.AUTO_XRmin)

                            ' Make sure XL < XR
                            If newPotentialXL > newPotentialXR Then
                                ' The swap guarantees XL ≤ XR before a surface is built between
                                ' them.
                                Dim temp As Double = newPotentialXL
                                newPotentialXL = newPotentialXR
                                newPotentialXR = temp
                            End If

                            ' Try to generate a new reasonable surface
                            Try
                                Dim newSurface2 As New SurfaceLine
                                ' Only the New generator is tried here; if it fails, the current
                                ' state is left unchanged.
                                If Mod_SlopeStabl.GenerateReasonableCustomSurfaceNew(MyN, DS, newPotentialXL, newPotentialXR, newSurface2, nPoints, DR_Side, tempUserCode, MyB, MySoils, SL, P3) Then
                                    If SlopeSurfaceMeetsAngleLimitCriteria(newSurface2, Xground, Zground, SL) Then
                                        ' The new surface becomes the current state before it is
                                        ' analyzed, so it replaces the state even if its FS turns
                                        ' out worse.
                                        newSurface2.Copy(newSurface2, BackupMinSurface)

                                        AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, newSurface2, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                                        If FSrotExists Then
                                            ' Only the current-state FS is updated here; the
                                            ' global best is not touched by a random restart.
                                            backupMinForce = FSrot
                                        End If
                                    End If
                                End If

                            Catch ex As Exception
                            End Try
                        Else
                            ' Create a more focused perturbation strategy
                            BestSurfaceSoFar.Copy(BestSurfaceSoFar, BackupMinSurface)
                            ' The perturbation branch restarts from the best surface.
                            ' backupMinForce is set to minForce and not recomputed after the
                            ' points move.
                            backupMinForce = minForce

                            Dim endPTidx As Integer = BackupMinSurface.PT.GetUpperBound(0)
                            Dim maxX_range As Double = SL.AUTO_XLmax - SL.AUTO_XLmin
                            ' Despite its name, this holds the width of the right-side window; the
                            ' larger of the two horizontal ranges sets the X scale.
                            Dim maxY_range As Double = Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin)
                            Dim maxYg_range As Double = GetMaxGroundElevation(Xground, Zground) - GetMinGroundElevation(Xground, Zground)

                            For i = 0 To endPTidx
                                If Rnd() < 0.5 Then
                                    ' Generate smaller random perturbation appropriate to point position
                                    Dim dxPerturb As Double = AUTO_ReturnNormalDelta(3.0) * Math.Max(maxX_range, maxY_range) * 0.3
                                    ' Each point moves with a 50% chance. The offset is
                                    ' AUTO_ReturnNormalDelta(3.0) times 30% of the horizontal or
                                    ' vertical range.
                                    Dim dyPerturb As Double = AUTO_ReturnNormalDelta(3.0) * maxYg_range * 0.3

                                    ' Adjust based on point type
                                    If i = 0 Or i = endPTidx Then
                                        ' Endpoints move at half size, as in the annealing trials.
                                        dxPerturb *= 0.5
                                        dyPerturb *= 0.5                                        ' Extra care for endpoints
                                    End If


                                    ' Try move the point with enhanced safety checks
                                    ' Store the previous point for fallback
                                    Dim previousPt As Dpoint = BackupMinSurface.PT(i)
                                    Dim moveFailed As Boolean = False

                                    ' A fresh random multiplier from 1 to 9 is drawn for each
                                    ' perturbed point.
                                    Dim searchMultiplier As Integer = CInt(Rnd() * 8) + 1
                                    Try
                                        ' Use the enhanced AUTO_MovePoints method with safety features
                                        AUTO_MovePoints(BackupMinSurface, DS, MyN, i, dxPerturb, dyPerturb, SL, _
                                      Xplus, Yplus, searchMultiplier, moveFailed, Xground, Zground, _
                                      previousPt, DS.ProjectInfo, P3)

                                        ' If movement failed, restore original point and continue
                                        If moveFailed Then
                                            ' A failed move puts the point back, so the rest of
                                            ' the perturbation still takes effect.
                                            BackupMinSurface.PT(i) = previousPt
                                        End If
                                    Catch ex As Exception
                                        ' Restore original point
                                        BackupMinSurface.PT(i) = previousPt
                                    End Try
                                End If
                            Next
                        End If

                        ' Resetting the counter means the next diversification cannot come sooner
                        ' than 26 more iterations.
                        consecutiveNoImprovement = 0

                    Catch ex As Exception
                    End Try
                End If
            Next

            ' ===========================================
            ' STAGE 3: ENHANCED LMC REFINEMENT
            ' Local search with better termination criteria 
            ' ===========================================
            txt = "Stage " & MyN & ": Starting Enhanced LMC refinement phase (with safe endpoint movement)" & vbCrLf
            Calc_Message = txt : Update_TXTbox(TXT_Up, txt)

            ' Refinement starts from the global best, not from wherever annealing last stood.
            BestSurfaceSoFar.Copy(BestSurfaceSoFar, BackupMinSurface)
            ' Refinement is pure descent: a move is only kept if it lowers backupMinForce.
            backupMinForce = minForce

            ' LMC parameters
            Dim initial_LMC_Step_Size As Double = 2.0
            ' lastImprovementIter only moves forward on a new global minimum, and it drives all
            ' three stopping and jump rules below.
            Dim LMC_Iteration As Integer = 0
            Dim lastImprovementIter As Integer = 0
            ' Refinement stops once 300 iterations pass without a new global minimum.
            Dim lmcSearchTimeout As Integer = 300

            ' Calculate adaptive movement scale factors based on surface dimensions
            Dim maxX_range_lmc As Double = SL.AUTO_XLmax - SL.AUTO_XLmin
            ' As in diversification, the right-window width is what takes part in the horizontal
            ' scale.
            Dim maxY_range_lmc As Double = Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin)
            Dim maxYg_range_lmc As Double = GetMaxGroundElevation(Xground, Zground) - GetMinGroundElevation(Xground, Zground)

            ' Adjust factors to ensure movement is proportional to the geometry size
            Dim neighborhood_factor_x As Double = Math.Max(maxX_range_lmc, maxY_range_lmc) * 0.05  ' 5% of horizontal dimensions
            ' The neighbourhood is 5% of the larger horizontal window and of the ground relief.
            ' For example, windows of 12 and relief of 8 give 0.6 and 0.4.
            Dim neighborhood_factor_y As Double = maxYg_range_lmc * 0.05  ' 5% of vertical dimensions

            ' Enhanced LMC iterations with improved search strategy
            While LMC_Iteration < maxLMCIter AndAlso LMC_Iteration - lastImprovementIter < lmcSearchTimeout
                ' The loop ends at maxLMCIter, after 300 iterations without a global improvement,
                ' or through the early exit below.
                LMC_Iteration = LMC_Iteration + 1

                Try
                    ' The bound is read from the current state each pass, so the sweep covers
                    ' every point of it.
                    Dim endPTidx As Integer = BackupMinSurface.PT.GetUpperBound(0)
                    ' Any local improvement during this sweep sets the flag, and the flag drives
                    ' the step-size growth or shrinkage after the sweep.
                    Dim Found_Improvement As Boolean = False

                    ' Try moving each point to find local improvements
                    For movingPT = 0 To endPTidx
                        Try
                            ' Number of micro-perturbations to try per point - adaptive based on progress
                            Dim microIterations = Math.Max(3, 8 - LMC_Iteration \ 100)  ' Fewer iterations as search progresses

                            ' The number of tries per point is max(3, 8 − iteration \ 100), using
                            ' integer division. Iterations 1–99 get 8 tries, iteration 350 gets 5,
                            ' and iteration 500 onward gets 3.
                            For microIter = 1 To microIterations
                                ' Create a new test surface
                                BackupMinSurface.Copy(BackupMinSurface, tempSurface)

                                ' Generate random movement direction with better point-type consideration
                                Dim rnd_factor_x As Double = (Rnd() - 0.5) * 2.0  ' Range from -1 to 1
                                ' Both factors are uniform in [−1, 1), so every direction is
                                ' equally likely.
                                Dim rnd_factor_y As Double = (Rnd() - 0.5) * 2.0  ' Range from -1 to 1

                                ' Adjust movement based on point type
                                Dim lmc_move_factor As Double = 1.0
                                ' Endpoints move at 70%; there is no separate endpoint trial rate
                                ' here, since every point gets its turn in the sweep.
                                If movingPT = 0 Or movingPT = endPTidx Then
                                    ' Endpoints move more conservatively but can still move significantly
                                    lmc_move_factor = 0.7
                                End If

                                ' Calculate actual movement based on scaling factors and dimensions
                                Dim dxiLMC As Double = rnd_factor_x * initial_LMC_Step_Size * neighborhood_factor_x * lmc_move_factor
                                ' The step is factor × step size × neighbourhood × point factor.
                                ' For example, 0.5 × 2 × 0.6 × 0.7 = 0.42 in X for an endpoint.
                                Dim dyiLMC As Double = rnd_factor_y * initial_LMC_Step_Size * neighborhood_factor_y * lmc_move_factor

                                ' Generate random search multiplier (1 to 9)
                                Dim searchMultiplier As Integer = CInt(Rnd() * 8) + 1
                                ' Attempt to move the point
                                Dim previousPosition As Dpoint = tempSurface.PT(movingPT)
                                ' The flag is reset for each try so that one failed move cannot
                                ' carry over to the next.
                                Dim movementFailed As Boolean = False

                                Try
                                    ' Use the enhanced AUTO_MovePoints method with safety features
                                    AUTO_MovePoints(tempSurface, DS, MyN, movingPT, dxiLMC, dyiLMC, SL, _
                                      Xplus, Yplus, searchMultiplier, movementFailed, Xground, Zground, _
                                      previousPosition, DS.ProjectInfo, P3)

                                    ' If movement failed, continue with next perturbation
                                    If movementFailed Then
                                        ' Continue For moves to the next try for the same point;
                                        ' tempSurface is copied again from the current state at
                                        ' the start of that try.
                                        Continue For
                                    End If

                                    ' These are the same endpoint window and no-crossing rules as
                                    ' in the annealing phase, but here they apply on every
                                    ' endpoint move.
                                    If movingPT = 0 Or movingPT = endPTidx Then
                                        If movingPT = 0 Then
                                            ' For left endpoint, enforce boundary constraint
                                            If tempSurface.PT(0).X < SL.AUTO_XLmin Or tempSurface.PT(0).X > SL.AUTO_XLmax Then
                                                Continue For
                                            End If

                                            ' Also check if left endpoint doesn't cross right point
                                            If endPTidx > 1 AndAlso tempSurface.PT(0).X >= tempSurface.PT(1).X Then
                                                Continue For
                                            End If
                                        ElseIf movingPT = endPTidx Then
                                            ' For right endpoint, enforce boundary constraint
                                            Dim validXRMin As Double = Math.Min(SL.AUTO_XRmin, SL.AUTO_XRmax)
                                            ' The true minimum and maximum are taken again so the
                                            ' check works whichever way round the right window is
                                            ' stored.
                                            Dim validXRMax As Double = Math.Max(SL.AUTO_XRmin, SL.AUTO_XRmax)

                                            ' If the right endpoint falls outside its window, the
                                            ' try is dropped.
                                            If tempSurface.PT(endPTidx).X < validXRMin Or tempSurface.PT(endPTidx).X > validXRMax Then
                                                Continue For
                                            End If

                                            ' Also check if right endpoint doesn't cross left point
                                            If endPTidx > 1 AndAlso tempSurface.PT(endPTidx).X <= tempSurface.PT(endPTidx - 1).X Then
                                                ' A right endpoint at or left of its neighbour would
                                                ' fold the surface back on itself, so the try is
                                                ' dropped.
                                                Continue For
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' Continue with next perturbation
                                    Continue For
                                End Try

                                ' The angle gate and the analysis get their own Try, so that an
                                ' analysis exception only loses this one try.
                                Try
                                    ' Check if modified surface meets angle limit criteria
                                    If SlopeSurfaceMeetsAngleLimitCriteria(tempSurface, Xground, Zground, SL) Then
                                        ' Analyze slope stability
                                        AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, tempSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                                        ' If the factor of safety exists and the slices pass the base slice test, update the surface and its metrics
                                        If FSrotExists AndAlso BaseSliceChecksAreProper(Slices, tolerancePercent, DS.ProjectInfo, BackupCalculation) Then
                                            ' The FS is read straight after the analysis of
                                            ' tempSurface, before any other call can change it.
                                            Dim newFS As Double = FSrot
                                            ' --- ACCEPTANCE CHECK ---
                                            If newFS < backupMinForce Then
                                                ' A lower FS becomes the new current state. The
                                                ' search then moves on to the next point, so each
                                                ' point takes at most one improvement per sweep.
                                                backupMinForce = newFS
                                                tempSurface.Copy(tempSurface, BackupMinSurface)
                                                Found_Improvement = True

                                                ' Update global minimum if needed
                                                If newFS < minForce Then
                                                    ' Only a new global minimum resets the stagnation
                                                    ' clock and publishes to SF.
                                                    minForce = newFS
                                                    tempSurface.Copy(tempSurface, BestSurfaceSoFar)

                                                    ' Reset stagnation reference when global min is updated
                                                    lastImprovementIter = LMC_Iteration

                                                    ' Update the sliding surface object with current results
                                                    Copy(Me, SF)
                                                    ' As in annealing, the copy is made straight after
                                                    ' the improving analysis so that SF's slices match
                                                    ' it.
                                                    CopySlices(Me, SF)
                                                    CopySoilNailForceToSoilNails(MyN, Me, DS)
                                                    SF.DR_Side = DR_Side

                                                    ' Progress is only logged on iterations that are
                                                    ' multiples of 25, which keeps the log short.
                                                    If LMC_Iteration Mod 25 = 0 Then
                                                        Dim endpointInfo As String = ""
                                                        If movingPT = 0 Then
                                                            endpointInfo = " [LEFT ENDPOINT]"
                                                        ElseIf movingPT = endPTidx Then
                                                            endpointInfo = " [RIGHT ENDPOINT]"
                                                        End If

                                                        txt = "Stage " & MyN & ": LMC Iter " & LMC_Iteration & " => FS = " & Math.Round(minForce, 4) & endpointInfo & vbCrLf
                                                        Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                                                    End If
                                                End If

                                                ' Exit For only ends the tries for this point; the
                                                ' sweep goes on to the next point.
                                                Exit For  ' Exit the microIter loop as we found improvement
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            Next

                        Catch ex As Exception
                            ' Error in this point's perturbation, continue with next point
                        End Try
                    Next

                    ' Check for improvement and update step size
                    If Found_Improvement Then
                        ' Increase step size (but limit the upper bound)
                        initial_LMC_Step_Size = Math.Min(initial_LMC_Step_Size * 1.25, 5.0)
                    Else
                        ' Decrease step size for refinement, but enforce lower bound
                        initial_LMC_Step_Size = Math.Max(initial_LMC_Step_Size * 0.85, 0.05)
                    End If

                    ' Periodically try bigger jumps if stuck
                    If LMC_Iteration - lastImprovementIter > 50 AndAlso LMC_Iteration Mod 75 = 0 Then
                        ' Occasional larger perturbation to escape local minima
                        initial_LMC_Step_Size = 2.0  ' Reset to initial step size
                        ' Before this, the step grows by 1.25 up to 5 after a sweep with any local
                        ' improvement and otherwise shrinks by 0.85 down to 0.05. Every 75th
                        ' iteration, if more than 50 have passed since the last global
                        ' improvement, the step resets to 2.0, and with a 20% chance a random
                        ' surface is tried as well.
                        If Rnd() < 0.2 Then  ' 20% chance for larger jump
                            Try
                                ' Create a new random but reasonable surface for exploration
                                Dim potentialXL As Double = SL.AUTO_XLmin + Rnd() * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                                ' The random right endpoint is drawn across the right window.
                                Dim potentialXR As Double = SL.AUTO_XRmin + Rnd() * (SL.AUTO_XRmax - SL.AUTO_XRmin)
                                Dim jumpSurface As New SurfaceLine
                                ' A jump surface that fails generation or the angle gate is simply
                                ' dropped, and the current state is kept.
                                If Mod_SlopeStabl.GenerateReasonableCustomSurfaceNew(MyN, DS, potentialXL, potentialXR, jumpSurface, nPoints, DR_Side, tempUserCode, MyB, MySoils, SL, P3) Then
                                    If SlopeSurfaceMeetsAngleLimitCriteria(jumpSurface, Xground, Zground, SL) Then
                                        ' Analyze the new surface
                                        AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, jumpSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                                        ' Update tracking variables if this is better
                                        If FSrotExists AndAlso FSrot < backupMinForce Then
                                            ' A jump is kept only if it lowers the current state's
                                            ' FS, which keeps refinement a descent.
                                            backupMinForce = FSrot
                                            jumpSurface.Copy(jumpSurface, BackupMinSurface)

                                            ' Also update global min if needed
                                            If FSrot < minForce Then
                                                minForce = FSrot
                                                jumpSurface.Copy(jumpSurface, BestSurfaceSoFar)
                                                ' A jump that beats the global best resets the
                                                ' stagnation clock, although it is not published to
                                                ' SF here.
                                                lastImprovementIter = LMC_Iteration
                                            End If

                                        End If
                                    End If

                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                    ' Add an early termination condition for LMC when step size gets very small
                    If initial_LMC_Step_Size < 0.1 AndAlso LMC_Iteration - lastImprovementIter > 100 Then
                        ' From a step of 2.0, it takes 19 sweeps in a row without local
                        ' improvement to fall below 0.1 (2 × 0.85^19 ≈ 0.091). More than 100
                        ' iterations must also have passed since the last global improvement.
                        txt = "Stage " & MyN & ": LMC converged after " & LMC_Iteration & " iterations" & vbCrLf
                        Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                        Exit While
                    End If

                Catch ex As Exception
                End Try
            End While

            ' Apply final results to the objects
            If minForce < 1000000 Then
                ' Results are only applied if some surface ever beat the marker value.
                Try
                    ' The best surface is copied into tempSL so that the final analysis does not
                    ' work on BestSurfaceSoFar itself.
                    BestSurfaceSoFar.Copy(BestSurfaceSoFar, tempSL)
                    ' The re-analysis is needed because this instance holds results of the last
                    ' surface analyzed, which may not be the best one.
                    AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, tempSL, UseSlopeCodeB, y3Dmin, y3Dmax, 1, auxFlag, Y3D, Has3Dsurface, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                    ' Soil-nail mobilization runs on the same final surface before the results are
                    ' copied into SF.
                    CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP3D, auxValue, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, dpoint3D_XY, dpoint3D_UV, originalXLmin, originalXLmax, tempSL, UseSlopeCodeB, y3Dmin, y3Dmax, auxFlag, Y3D, Has3Dsurface, MyScratch, OptRecordScratch, P3)
                    ' Update with final minimum values
                    Copy(Me, SF)
                    CopySlices(Me, SF)
                    CopySoilNailForceToSoilNails(MyN, Me, DS)
                    SF.DR_Side = DR_Side
                    ' The stage is marked as calculated again, since the final pass may be the
                    ' first publication of this best surface.
                    DS.Staging(0).S(MyN).SlopeStabIsCalculated = True

                    ' Set slope stability results for DS
                    SetSlopeStabilityResultsForDS(DS, MyN, SL, SF)

                    ' Report final results with endpoint information
                    Dim endPTidx As Integer = BestSurfaceSoFar.PT.GetUpperBound(0)

                    ' The report shows each final endpoint next to its allowed window, so a result
                    ' pressed against a limit is easy to spot.
                    txt = "Stage " & MyN & ": Enhanced Hybrid Simulated Annealing completed successfully!" & vbCrLf & _
                          "Final FS = " & Math.Round(minForce, 4) & " (Enhanced VFSA + LMC optimization with safe endpoint movement)" & vbCrLf & _
                          "Final surface: " & _
                          "XL=" & Math.Round(BestSurfaceSoFar.PT(0).X, 2) & " [" & Math.Round(SL.AUTO_XLmin, 2) & " to " & Math.Round(SL.AUTO_XLmax, 2) & "]" & _
                          ", " & _
                          "XR=" & Math.Round(BestSurfaceSoFar.PT(endPTidx).X, 2) & " [" & Math.Round(SL.AUTO_XRmin, 2) & " to " & Math.Round(SL.AUTO_XRmax, 2) & "]" & vbCrLf
                    Calc_Message = txt : Update_TXTbox(TXT_Up, txt)

                    ' The form is redrawn once at the end, whatever the time limit.
                    If MyFRM IsNot Nothing Then
                        MyFRM.Refresh()
                    End If
                Catch ex As Exception
                    ' An exception in the final pass is logged, and anything published to SF
                    ' earlier in the search is left as it is.
                    txt = "Stage " & MyN & ": Error in final analysis: " & ex.Message & vbCrLf
                    Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
                End Try
            Else
                ' This branch is reached only when no candidate ever produced a factor of safety
                ' below the marker value.
                txt = "Stage " & MyN & ": Enhanced Hybrid Simulated Annealing failed to find valid solution." & vbCrLf
                Calc_Message = txt : Update_TXTbox(TXT_Up, txt)
            End If
        End Sub

    End Class

End Module
