' Searches for the sliding surface with the lowest factor of safety (FS) for one stage using a
' genetic algorithm, then stores that surface and its results. Candidates come from a user start
' surface or from a grid of left and right end positions, plus pre-generated exploration surfaces.
' Each candidate is scored through AnalyzeSlopeStabilityCase, and the code reads the shared
' FSrotExists, FSrot and Slices right after each call as that call's outcome. Each generation
' keeps the three lowest-FS members and breeds the rest by tournament selection, crossover and
' point mutation through AUTO_MovePoints. After long stagnation it diversifies the population, and
' at the end it re-analyses the best surface so that soil nail forces and the copies into SF and
' DS match it.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports HelixPile.HelixFoundationSolver
Imports HelixPile.modGlobalConstants
Imports Microsoft.VisualBasic.ApplicationServices


Partial Module MOD_SlopeStabl


    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Results leave through SF, which receives this instance's state and slices each time a
        ''' new best is found and once more at the end, and through DS, where the stage is flagged
        ''' as calculated. Progress text goes to TXT_Up. MyFRM may be Nothing, and every use of it
        ''' is guarded. The method exits early, leaving SF untouched, when no starting surface can
        ''' be scored.
        ''' </summary>
        Public Sub AnalyzeSlopeStabilityGeneticEvolution(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP(,) As SlopePoint, ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)


            ' TypeDescribe is shared state outside this method and records which search produced
            ' the current result.
            TypeDescribe = "Constraint-Based Genetic Evolution Algorithm with Soft Layer Exploration"
            ' Passed to every BaseSliceChecksAreProper call, so all slice checks in this search
            ' use the same method flag.
            Dim UseFellenius As Boolean = True
            Dim msg As String
            Dim input_SF As New SurfaceLine
            ' Captured once from SL and then passed ByRef to every analysis call, so any updates
            ' those calls make carry from one evaluation to the next.
            Dim Prev_A_act As Double = SL.A_act
            Dim Prev_A_pas As Double = SL.A_pas
            Dim MidPT As New MODgraphs.Dpoint
            Dim OptRecordSlices As Boolean = False
            Dim SLPoint As New SlopePoint
            Dim ForceIteration As Double
            Dim OptFlag As Boolean

            ' Genetic Algorithm Parameters - 强化软层探索
            Dim PopulationSize As Integer = 35
            ' The Double result is converted to Integer under Option Strict Off. For example,
            ' AUTO_MaxIter = 150 gives Max(120, 180) = 180 generations, and AUTO_MaxIter = 50
            ' gives the floor of 120.
            Dim MaxGenerations As Integer = Math.Max(120, SL.AUTO_MaxIter * 1.2)  ' 增加到120代
            ' Members 0 to 2 of the sorted population pass unchanged into each new generation and
            ' are not re-evaluated. Their fitness entries stay valid because they keep the same
            ' indices.
            Dim NumElites As Integer = 3
            Dim CrossoverRate As Double = 0.8
            Dim MutationRate As Double = 0.2
            ' PerturbationScale and MutationRate change between generations (see the adaptive
            ' block in the main loop), so these are only the starting values.
            Dim PerturbationScale As Double = 1.0
            Dim AdaptivePerturbation As Boolean = True
            Dim MinTournamentSize As Integer = 3

            ' Both arrays have nine entries (indices 0 to 8). AUTO_SetDirectionVectors fills them
            ' once, and every AUTO_MovePoints call shares them.
            Dim pivmoveDir1(8), pivmoveDir2(8) As Integer
            AUTO_SetDirectionVectors(pivmoveDir1, pivmoveDir2)

            ' Soft layer specific parameters
            Dim ForceTolerance As Double = Math.Max(SL.ForceTolerance / 100.0, 0.001)

            ' Get default pivot points
            Dim tempMidPT As New MODgraphs.Dpoint
            ' The two pivot points are ordered so that tempMidPT always holds the smaller X and
            ' tempMidPT2 the larger, whichever way SL stores them. Both are then passed to every
            ' analysis call.
            tempMidPT.X = SL.BL_PT1.X
            tempMidPT.Y = SL.BL_PT1.Y

            Dim tempMidPT2 As New MODgraphs.Dpoint
            tempMidPT2.X = SL.BL_PT2.X
            tempMidPT2.Y = SL.BL_PT2.Y

            If SL.BL_PT2.X < SL.BL_PT1.X Then
                tempMidPT2.X = SL.BL_PT1.X
                tempMidPT2.Y = SL.BL_PT1.Y
                tempMidPT.X = SL.BL_PT2.X
                tempMidPT.Y = SL.BL_PT2.Y
            End If

            ' Initialize population arrays
            Dim pop(PopulationSize - 1) As SurfaceLine
            Dim newPop(PopulationSize - 1) As SurfaceLine
            Dim fitness(PopulationSize - 1) As Double

            ' Create a variable to store the best surface found
            Dim bestSurface As New SurfaceLine
            ' One million serves as the "no valid result" sentinel. Failed evaluations also get
            ' this fitness, so they sort to the end, and the final block runs only when something
            ' scored below it.
            Dim bestFS As Double = 1000000
            Dim bestEverSurface As New SurfaceLine
            Dim userStartSurfaceUsed As Boolean = False

            ' ========== Soft Layer Prioritized Initial Generation ==========

            ' First, try to use user-defined start surfaces with soft layer exploration
            If DS.Staging(0).S(MyN).UseSlopeAutoSearchStartSurface = True Then
                ' The function may return Nothing, which is checked before use. The user start
                ' surface is then accepted if it produces any FS at all, without being compared
                ' against anything.
                bestSurface = GenerateSlidingSurfaceFromInitialLine(DS.Staging(0).S(MyN).SlopeAutoSearchStart, DS, MyN, DR_Side)
                If bestSurface IsNot Nothing Then
                    ' Evaluate user start surface
                    AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, bestSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                    If FSrotExists = True Then
                        bestFS = FSrot
                        ' Copy is called as source.Copy(source, destination) throughout, so
                        ' bestEverSurface receives an independent copy rather than sharing
                        ' bestSurface's reference.
                        bestSurface.Copy(bestSurface, bestEverSurface)
                        userStartSurfaceUsed = True

                        msg = "Constraint-Based Genetic Evolution with Soft Layer Exploration using user-defined start surface, FS= " & Math.Round(bestFS, 3) & ControlChars.NewLine
                        Calc_Message = msg
                        Call Update_TXTbox(TXT_Up, msg)
                    End If
                End If
            End If

            ' If no user surface or user surface not good, generate soft layer prioritized surface
            If userStartSurfaceUsed = False Then
                ' Generate high-quality deep surface specifically for soft layers
                Dim searchGridSize As Integer = 5  ' 增加搜索密度

                ' The grid has searchGridSize + 1 = 6 positions per end, so 36 (left, right)
                ' pairs. xLeft runs from AUTO_XLmin up to AUTO_XLmax inclusive, and xRight runs
                ' from AUTO_XRmax toward AUTO_XRmin, because its step is (XRmin − XRmax) / 5.
                Dim xLeftStep As Double = (SL.AUTO_XLmax - SL.AUTO_XLmin) / searchGridSize
                Dim xRightStep As Double = (SL.AUTO_XRmin - SL.AUTO_XRmax) / searchGridSize

                For iIter As Integer = 0 To searchGridSize
                    For jIter As Integer = 0 To searchGridSize
                        Dim xLeft As Double = SL.AUTO_XLmin + xLeftStep * iIter
                        Dim xRight As Double = SL.AUTO_XRmax + xRightStep * jIter

                        Dim initialSurface As New SurfaceLine
                        ' The fallback generator runs only when the first one reports failure, for
                        ' the same end positions.
                        Dim tmSuccess As Boolean = GenerateReasonableCustomSurfaceNew(MyN, DS, xLeft, xRight, initialSurface, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3)

                        ' If new method fails, use original method
                        If Not tmSuccess Then
                            tmSuccess = GenerateReasonableCustomSurface(MyN, DS, xLeft, xRight, initialSurface, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3)
                        End If

                        If tmSuccess Then
                            ' Use slope-specific angle limit criteria instead of BaseSliceChecksAreProper
                            If SlopeSurfaceMeetsAngleLimitCriteria(initialSurface, Xground, Zground, SL) Then
                                AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, initialSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                                ' From here on, userStartSurfaceUsed just means "some surface was
                                ' scored". Unlike the later stages, acceptance here needs only
                                ' FSrotExists and a lower FS, not BaseSliceChecksAreProper.
                                If FSrotExists = True AndAlso FSrot < bestFS Then
                                    bestFS = FSrot
                                    initialSurface.Copy(initialSurface, bestEverSurface)
                                    userStartSurfaceUsed = True
                                End If
                            End If
                        End If
                    Next
                Next

                If userStartSurfaceUsed Then
                    msg = "Constraint-Based Genetic Evolution generated initial surface, FS= " & Math.Round(bestFS, 3) & ControlChars.NewLine
                    Calc_Message = msg
                    Call Update_TXTbox(TXT_Up, msg)
                Else
                    ' If initial surface generation fails, abort calculation
                    msg = "Stage " & MyN & ": Slope Stability => Unable to generate valid initial surface. Aborting calculations."
                    Calc_Message = msg
                    Call Update_TXTbox(TXT_Up, msg)
                    ' Leaving at this point skips all population work and leaves SF and the
                    ' stage's calculated flag as they were.
                    Exit Sub
                End If
            End If

            ' ========== Soft Layer Enhanced Population Initialization ==========
            Dim preGeneratedSoftLayerSurfaces As New List(Of SurfaceLine)
            Dim softLayerInitializationCount As Integer = 0

            ' Soft layer population pre-generation
            Try
                msg = "Stage " & MyN & ": Generating soft layer exploration surfaces for genetic population..." & ControlChars.NewLine
                Calc_Message = msg
                Call Update_TXTbox(TXT_Up, msg)

                ' Fills preGeneratedSoftLayerSurfaces. Any exception here or in the sorting below
                ' is caught by the outer handler, and the search continues with whatever the list
                ' holds at that point.
                GenerateEnhancedSoftLayerExplorationSurfaces(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, SL.AUTO_nP, preGeneratedSoftLayerSurfaces, Xground, Zground)

                If preGeneratedSoftLayerSurfaces.Count > 0 Then
                    msg = "Stage " & MyN & ": Found " & preGeneratedSoftLayerSurfaces.Count & " soft layer exploration surfaces for genetic seeding" & ControlChars.NewLine
                    Calc_Message = msg
                    Call Update_TXTbox(TXT_Up, msg)

                    ' Evaluate pre-generated surfaces and sort by quality
                    Dim evaluatedSoftSurfaces As New List(Of SurfaceLine)
                    Dim softSurfaceFS As New List(Of Double)

                    For Each softSurface As SurfaceLine In preGeneratedSoftLayerSurfaces
                        ' A failure on one surface is swallowed so that the remaining candidates
                        ' are still scored.
                        Try
                            ' Use slope-specific angle limit criteria instead of BaseSliceChecksAreProper
                            If SlopeSurfaceMeetsAngleLimitCriteria(softSurface, Xground, Zground, SL) Then
                                AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, softSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                                ' Seeds must pass both FSrotExists and BaseSliceChecksAreProper,
                                ' which is stricter than the grid search acceptance.
                                If FSrotExists = True AndAlso BaseSliceChecksAreProper(Slices, ForceTolerance, DS.ProjectInfo, UseFellenius) Then
                                    evaluatedSoftSurfaces.Add(softSurface)
                                    softSurfaceFS.Add(FSrot)

                                    ' Update global best if found
                                    If FSrot < bestFS Then
                                        bestFS = FSrot
                                        softSurface.Copy(softSurface, bestEverSurface)
                                        msg = "Stage " & MyN & ": Soft layer exploration found better surface, FS = " & Math.Round(bestFS, 4) & ControlChars.NewLine
                                        Calc_Message = msg
                                        Call Update_TXTbox(TXT_Up, msg)
                                    End If
                                End If
                            End If
                        Catch evalEx As Exception
                            ' Ignore individual surface evaluation failures
                        End Try
                    Next

                    ' Sort soft layer surfaces by fitness (best first)
                    If evaluatedSoftSurfaces.Count > 0 Then
                        ' An exchange sort runs over the two parallel lists, swapping a surface
                        ' and its FS together so their indices stay aligned. The result is
                        ' ascending FS, lowest first.
                        For iSort As Integer = 0 To evaluatedSoftSurfaces.Count - 2
                            For jSort As Integer = iSort + 1 To evaluatedSoftSurfaces.Count - 1
                                If softSurfaceFS(jSort) < softSurfaceFS(iSort) Then
                                    Dim tempSurf As SurfaceLine = evaluatedSoftSurfaces(iSort)
                                    evaluatedSoftSurfaces(iSort) = evaluatedSoftSurfaces(jSort)
                                    evaluatedSoftSurfaces(jSort) = tempSurf
                                    Dim tempFS As Double = softSurfaceFS(iSort)
                                    softSurfaceFS(iSort) = softSurfaceFS(jSort)
                                    softSurfaceFS(jSort) = tempFS
                                End If
                            Next
                        Next

                        ' Use top soft layer surfaces for initial population seeding
                        preGeneratedSoftLayerSurfaces.Clear()
                        For Each goodSoftSurface As SurfaceLine In evaluatedSoftSurfaces
                            preGeneratedSoftLayerSurfaces.Add(goodSoftSurface)
                        Next
                    End If
                End If
            Catch ex As Exception
                msg = "Stage " & MyN & ": Soft layer exploration failed, continuing with standard genetic evolution" & ControlChars.NewLine
                Calc_Message = msg
                Call Update_TXTbox(TXT_Up, msg)
            End Try

            ' Initialize population with best surface, soft layer surfaces, and varied others
            For i As Integer = 0 To PopulationSize - 1
                ' There are four seeding paths. Member 0 takes the best surface. Members 1 to 3
                ' take list entries 0 to 2 unchanged. Members from 4 onward take the entries
                ' again, starting at 0, with small perturbations. All remaining members are
                ' perturbed copies of the current best. With 2 list entries, for example, members
                ' 1 and 2 are unchanged copies, member 3 is a perturbed best, members 4 and 5
                ' reuse entries 0 and 1, and members 6 to 34 are perturbed bests.
                pop(i) = New SurfaceLine

                If i = 0 Then
                    ' First member is the best surface found so far
                    bestEverSurface.Copy(bestEverSurface, pop(i))
                    ' Member 0 reuses bestFS instead of being analysed again.
                    fitness(i) = bestFS
                ElseIf i <= NumElites AndAlso preGeneratedSoftLayerSurfaces.Count > i - 1 Then
                    ' High priority for soft layer exploration surfaces
                    preGeneratedSoftLayerSurfaces(i - 1).Copy(preGeneratedSoftLayerSurfaces(i - 1), pop(i))
                    softLayerInitializationCount += 1

                    ' Soft layer surfaces are inherently good starting points, evaluate them unchanged
                    AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, pop(i), UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                    ' When a seed beats bestFS, bestEverSurface is updated at once. Later members
                    ' that copy bestEverSurface in the final branch therefore start from the
                    ' improved surface.
                    If FSrotExists = True AndAlso BaseSliceChecksAreProper(Slices, ForceTolerance, DS.ProjectInfo, UseFellenius) Then
                        fitness(i) = FSrot
                        If fitness(i) < bestFS Then
                            bestFS = fitness(i)
                            pop(i).Copy(pop(i), bestEverSurface)
                        End If
                    Else
                        fitness(i) = 1000000
                    End If

                ElseIf i > NumElites AndAlso preGeneratedSoftLayerSurfaces.Count > 0 AndAlso (i - NumElites - 1) < preGeneratedSoftLayerSurfaces.Count Then
                    ' Additional members seeded with more soft layer surfaces
                    Dim softLayerSeedIndex As Integer = (i - NumElites - 1) Mod preGeneratedSoftLayerSurfaces.Count
                    preGeneratedSoftLayerSurfaces(softLayerSeedIndex).Copy(preGeneratedSoftLayerSurfaces(softLayerSeedIndex), pop(i))
                    softLayerInitializationCount += 1

                    ' Add minimal perturbation to soft layer surfaces for diversity
                    Dim nPts As Integer = pop(i).PT.GetUpperBound(0)
                    ' This uses about 10% of the point count plus one move. For example, with 10
                    ' as the upper bound, CInt(1.0) + 1 = 2 moves.
                    Dim nMoves As Integer = CInt(nPts * 0.1) + 1  ' Conservative perturbations for soft layer surfaces
                    For move As Integer = 1 To nMoves
                        ' Rnd is in [0, 1), and CInt rounds, so with upper bound 10 the value Rnd
                        ' × 8 rounds to 0 through 8, giving points 1 to 9. The first and last
                        ' points are never chosen.
                        Dim randPoint As Integer = CInt(Rnd() * (nPts - 2)) + 1
                        Dim curDeltaX As Double = AUTO_ReturnNormalDelta(PerturbationScale * 0.3)  ' Reduced perturbation
                        Dim curDeltaY As Double = AUTO_ReturnNormalDelta(PerturbationScale * 0.3)

                        Dim input_MidPoint As MODgraphs.Dpoint = pop(i).PT(randPoint)
                        Dim MoveAccepted As Boolean = False
                        ' Rnd × 8 rounds to 0 through 8, so the direction counter ranges from 1 to
                        ' 9.
                        Dim moveDirCounter As Integer = CInt(Rnd() * 8) + 1

                        AUTO_MovePoints(pop(i), DS, MyN, randPoint, curDeltaX, curDeltaY, SL, pivmoveDir1, pivmoveDir2, moveDirCounter, MoveAccepted, Xground, Zground, input_MidPoint, DS.ProjectInfo, P3)

                        If MoveAccepted Then
                            ' The point is written back only when AUTO_MovePoints accepts the
                            ' move. A rejected move leaves the surface as it was.
                            pop(i).PT(randPoint) = input_MidPoint
                        End If
                    Next

                    ' Calculate FS for soft layer surface
                    AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, pop(i), UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                    If FSrotExists = True AndAlso BaseSliceChecksAreProper(Slices, ForceTolerance, DS.ProjectInfo, UseFellenius) Then
                        fitness(i) = FSrot
                        If fitness(i) < bestFS Then
                            bestFS = fitness(i)
                            pop(i).Copy(pop(i), bestEverSurface)
                        End If
                    Else
                        fitness(i) = 1000000
                    End If

                Else
                    ' Create varied starting points from best surface for genetic diversity
                    bestEverSurface.Copy(bestEverSurface, pop(i))

                    ' Apply stronger perturbation for genetic diversity
                    Dim nPts As Integer = pop(i).PT.GetUpperBound(0)
                    ' Both the number of moves and the step size grow with the member's index, so
                    ' later members drift further from the best. With upper bound 10, member 4
                    ' gets CInt(3 × 0.114) + 1 = 1 move, and member 34 gets CInt(3 × 0.971) + 1 =
                    ' 4 moves.
                    Dim nMoves As Integer = CInt((nPts * 0.3) * (i / PopulationSize)) + 1

                    For move As Integer = 1 To nMoves
                        Dim randPoint As Integer = CInt(Rnd() * (nPts - 2)) + 1
                        Dim curDeltaX As Double = AUTO_ReturnNormalDelta(PerturbationScale * (i / PopulationSize))
                        Dim curDeltaY As Double = AUTO_ReturnNormalDelta(PerturbationScale * (i / PopulationSize))

                        Dim input_MidPoint As MODgraphs.Dpoint = pop(i).PT(randPoint)
                        Dim MoveAccepted As Boolean = False
                        Dim moveDirCounter As Integer = CInt(Rnd() * 8) + 1

                        AUTO_MovePoints(pop(i), DS, MyN, randPoint, curDeltaX, curDeltaY, SL, pivmoveDir1, pivmoveDir2, moveDirCounter, MoveAccepted, Xground, Zground, input_MidPoint, DS.ProjectInfo, P3)

                        If MoveAccepted Then
                            pop(i).PT(randPoint) = input_MidPoint
                        End If
                    Next

                    AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, pop(i), UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                    If FSrotExists = True AndAlso BaseSliceChecksAreProper(Slices, ForceTolerance, DS.ProjectInfo, UseFellenius) Then
                        fitness(i) = FSrot
                        If fitness(i) < bestFS Then
                            bestFS = fitness(i)
                            pop(i).Copy(pop(i), bestEverSurface)
                        End If
                    Else
                        fitness(i) = 1000000
                    End If
                End If
            Next

            ' The count includes both unchanged and perturbed seeds, so the same list entry can be
            ' counted twice.
            If softLayerInitializationCount > 0 Then
                msg = "Stage " & MyN & ": Seeded genetic population with " & softLayerInitializationCount & " soft layer exploration surfaces" & ControlChars.NewLine
                Calc_Message = msg
                Call Update_TXTbox(TXT_Up, msg)
            End If

            ' Sort population by fitness (lower FS is better)
            SortPopulationByFitness(pop, fitness)

            ' Track convergence for early stopping
            Dim bestRecentFitness As Integer = 0
            Dim lastBestFS As Double = bestFS
            Dim convergence As Integer = 0
            Const maxStagnation As Integer = 18  ' 增加停滞容忍
            Dim fitnessSaveIntervalMS As Integer = 400
            ' Marks the start time for throttling form refreshes during the run.
            Dim lastFitnessSaveTime As DateTime = Now

            ' Main genetic algorithm loop
            For generation As Integer = 1 To MaxGenerations
                ' Soft layer adaptive parameter adjustment
                If AdaptivePerturbation = True Then
                    ' After more than 10 generations without improvement, mutation is raised.
                    ' Example: 0.2 → 0.3 → 0.45 → capped at 0.5, and scale 1.0 → 1.2 → … → capped
                    ' at 5.0. Otherwise, if progress has been made, both are reduced by 10% down
                    ' to their floors of 0.05 and 0.2.
                    If bestRecentFitness > 10 Then
                        ' Increase mutation rate to escape soft layer local optima
                        MutationRate = Math.Min(MutationRate * 1.5, 0.5)
                        PerturbationScale = Math.Min(PerturbationScale * 1.2, 5.0)
                    ElseIf bestFS < lastBestFS Then
                        ' Gradually reduce when making progress
                        MutationRate = Math.Max(MutationRate * 0.9, 0.05)
                        PerturbationScale = Math.Max(PerturbationScale * 0.9, 0.2)
                    End If
                End If

                ' Soft layer problems often require more aggressive mutation
                If bestFS > 1.4 AndAlso bestRecentFitness > 10 Then
                    ' Increase perturbation for tough soft layer problems
                    PerturbationScale = Math.Min(PerturbationScale * 1.2, 6.0)
                ElseIf bestFS < 1.38 Then
                    ' Reduce perturbation when we're close to solution
                    PerturbationScale = Math.Max(PerturbationScale * 0.9, 0.5)
                End If

                ' Copy elite members directly to new population
                For ei As Integer = 0 To NumElites - 1
                    ' This relies on the preceding sort having put the three lowest-FS members at
                    ' indices 0 to 2.
                    pop(ei).Copy(pop(ei), newPop(ei))
                Next

                ' Create rest of population through selection, crossover and mutation
                For k As Integer = NumElites To PopulationSize - 1
                    ' Tournament selection for parents
                    Dim parent1Index As Integer = TournamentSelection(fitness, MinTournamentSize)
                    Dim parent2Index As Integer = TournamentSelection(fitness, MinTournamentSize)

                    ' Ensure different parents
                    While parent2Index = parent1Index
                        parent2Index = TournamentSelection(fitness, MinTournamentSize)
                    End While

                    ' A fresh object is created for each child, so the child never shares a
                    ' reference with a parent from pop.
                    newPop(k) = New SurfaceLine

                    ' Crossover (adjusted for soft layer characteristics)
                    If Rnd() < CrossoverRate Then
                        ' For soft layers, create averaged crossovers more readily
                        ' since surfaces in similar geological positions tend to be better
                        CrossoverSurfaces(pop(parent1Index), pop(parent2Index), newPop(k))
                    Else
                        ' Copy parent directly
                        pop(parent1Index).Copy(pop(parent1Index), newPop(k))
                    End If

                    ' Mutation (more conservative approach for soft layers)
                    Dim nPts As Integer = newPop(k).PT.GetUpperBound(0)
                    ' modifiedPoints rises only when a move is accepted. The forced mutation below
                    ' therefore runs only when every attempted move was rejected or no point was
                    ' chosen.
                    Dim modifiedPoints As Integer = 0

                    ' More conservative mutations for soft layer stability
                    For i As Integer = 1 To nPts - 1
                        ' Only interior points 1 to nPts − 1 can mutate, so the surface's end
                        ' points are kept. Each point mutates independently with probability
                        ' MutationRate.
                        If Rnd() < MutationRate Then
                            Dim curDeltaX As Double = AUTO_ReturnNormalDelta(PerturbationScale)
                            Dim curDeltaY As Double = AUTO_ReturnNormalDelta(PerturbationScale)

                            Dim input_MidPoint As MODgraphs.Dpoint = newPop(k).PT(i)
                            Dim MoveAccepted As Boolean = False
                            Dim moveDirCounter As Integer = CInt(Rnd() * 8) + 1

                            AUTO_MovePoints(newPop(k), DS, MyN, i, curDeltaX, curDeltaY, SL, pivmoveDir1, pivmoveDir2, moveDirCounter, MoveAccepted, Xground, Zground, input_MidPoint, DS.ProjectInfo, P3)

                            If MoveAccepted Then
                                modifiedPoints += 1
                                newPop(k).PT(i) = input_MidPoint
                            End If
                        End If
                    Next

                    ' Force mutation if no points were modified and mutation is needed
                    If modifiedPoints = 0 AndAlso Rnd() < MutationRate Then
                        Dim randPoint As Integer = CInt(Rnd() * (nPts - 2)) + 1
                        Dim curDeltaX As Double = AUTO_ReturnNormalDelta(PerturbationScale)
                        Dim curDeltaY As Double = AUTO_ReturnNormalDelta(PerturbationScale)

                        Dim input_MidPoint As MODgraphs.Dpoint = newPop(k).PT(randPoint)
                        Dim MoveAccepted As Boolean = False
                        Dim moveDirCounter As Integer = CInt(Rnd() * 8) + 1

                        AUTO_MovePoints(newPop(k), DS, MyN, randPoint, curDeltaX, curDeltaY, SL, pivmoveDir1, pivmoveDir2, moveDirCounter, MoveAccepted, Xground, Zground, input_MidPoint, DS.ProjectInfo, P3)

                        If MoveAccepted Then
                            newPop(k).PT(randPoint) = input_MidPoint
                        End If
                    End If

                    ' Slope-specific angle limit feasibility repair
                    If Not SlopeSurfaceMeetsAngleLimitCriteria(newPop(k), Xground, Zground, SL) Then
                        ' A child that fails the angle criteria is replaced by a copy of its first
                        ' parent. This must happen before the swap below, while pop still holds
                        ' the parents.
                        pop(parent1Index).Copy(pop(parent1Index), newPop(k))
                    End If
                Next

                ' Swap populations
                For i As Integer = 0 To PopulationSize - 1
                    ' Only references are swapped. The old generation's objects become newPop and
                    ' are overwritten next generation, either by the elite copies or by the New
                    ' for each child.
                    Dim temp As SurfaceLine = pop(i)
                    pop(i) = newPop(i)
                    newPop(i) = temp
                Next

                ' Evaluate fitness of new population using slope-specific criteria
                For i As Integer = 0 To PopulationSize - 1
                    ' Elites keep their previous fitness values, which are still aligned with
                    ' their indices after the swap.
                    If i >= NumElites Then  ' Skip elites
                        AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, pop(i), UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                        If FSrotExists = True AndAlso BaseSliceChecksAreProper(Slices, ForceTolerance, DS.ProjectInfo, UseFellenius) Then
                            fitness(i) = FSrot
                            If fitness(i) < bestFS Then
                                bestFS = fitness(i)
                                pop(i).Copy(pop(i), bestEverSurface)

                                bestRecentFitness = 0
                                ' The copies into SF follow immediately after the improving
                                ' analysis, before any other analysis call can change this
                                ' instance's state, so SF holds the state of the new best.
                                Call Copy(Me, SF)
                                Call CopySlices(Me, SF)
                                Call CopySoilNailForceToSoilNails(MyN, Me, DS)
                                SF.DR_Side = DR_Side
                                ' Marks the stage as having a stability result as soon as the
                                ' first improvement in the main loop is found.
                                DS.Staging(0).S(MyN).SlopeStabIsCalculated = True

                                msg = "Stage " & MyN & ": Soft Layer Enhanced Genetic Evolution Gen " & generation & " => FS = " & Math.Round(bestFS, 4) & ControlChars.NewLine
                                Calc_Message = msg
                                Call Update_TXTbox(TXT_Up, msg)
                                If MyFRM IsNot Nothing Then
                                    MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                    ' Surfaces are shown on every improvement, but the form is
                                    ' refreshed only when TimeFromStartExceedsLimit reports that
                                    ' 400 ms have passed since lastFitnessSaveTime.
                                    If TimeFromStartExceedsLimit(lastFitnessSaveTime, fitnessSaveIntervalMS) Then MyFRM.Refresh()
                                End If

                            End If
                        Else
                            fitness(i) = 1000000
                        End If
                    End If
                Next

                ' Sort population by fitness
                SortPopulationByFitness(pop, fitness)

                ' Check for convergence
                If Math.Abs(lastBestFS - bestFS) < 0.0001 Then
                    convergence += 1
                    ' Stopping early needs both 18 consecutive stagnant generations and more than
                    ' 25 generations since the last improvement. Otherwise the loop runs to
                    ' MaxGenerations.
                    If convergence >= maxStagnation AndAlso bestRecentFitness > 25 Then
                        ' Soft layer surfaces may require more generations to converge
                        msg = "Stage " & MyN & ": Soft Layer Enhanced Genetic Evolution converged after " & generation & " generations. FS = " & Math.Round(bestFS, 4) & ControlChars.NewLine
                        Calc_Message = msg
                        Call Update_TXTbox(TXT_Up, msg)
                        Exit For
                    End If
                Else
                    convergence = 0
                    lastBestFS = bestFS
                End If

                ' Soft layer stagnation handling with multiple strategies
                bestRecentFitness += 1
                ' Once the counter passes 20, diversification repeats every generation until one
                ' of its strategies or a normal generation finds a better FS, which resets the
                ' counter.
                If bestRecentFitness > 20 Then
                    msg = "Stage " & MyN & ": Soft Layer Enhanced Genetic Evolution diversifying population at generation " & generation & ControlChars.NewLine
                    Calc_Message = msg
                    Call Update_TXTbox(TXT_Up, msg)

                    ' Strategy 1: Extrapolate from best surface
                    Dim extrapolatedSurface As New SurfaceLine
                    ' pop(0) is the best current member after the sort. An extrapolated surface
                    ' that beats bestFS replaces it and its fitness directly.
                    If EnhancedExtrapolateSurface(bestEverSurface, pop(0), extrapolatedSurface, Xground, Zground) Then
                        If SlopeSurfaceMeetsAngleLimitCriteria(extrapolatedSurface, Xground, Zground, SL) Then
                            AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, extrapolatedSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                            If FSrotExists = True AndAlso BaseSliceChecksAreProper(Slices, ForceTolerance, DS.ProjectInfo, UseFellenius) AndAlso FSrot < bestFS Then
                                bestFS = FSrot
                                extrapolatedSurface.Copy(extrapolatedSurface, bestEverSurface)
                                extrapolatedSurface.Copy(extrapolatedSurface, pop(0))
                                fitness(0) = FSrot
                                bestRecentFitness = 0

                                Call Copy(Me, SF)
                                Call CopySlices(Me, SF)
                                Call CopySoilNailForceToSoilNails(MyN, Me, DS)
                                SF.DR_Side = DR_Side

                            End If
                        End If
                    End If

                    ' Strategy 2: Reinject soft layer exploration surfaces if available
                    If preGeneratedSoftLayerSurfaces.Count > 0 Then
                        ' Up to three list entries, taken best first, overwrite the last slots of
                        ' the population: 34, 33 and 32.
                        Dim injectionCount As Integer = Math.Min(3, preGeneratedSoftLayerSurfaces.Count)  ' Reduced injection
                        For iInject As Integer = 0 To injectionCount - 1
                            Dim injectionIndex As Integer = PopulationSize - 1 - iInject  ' Lower priority positions
                            preGeneratedSoftLayerSurfaces(iInject).Copy(preGeneratedSoftLayerSurfaces(iInject), pop(injectionIndex))

                            ' Add some perturbation to maintain diversity
                            Dim nPts As Integer = pop(injectionIndex).PT.GetUpperBound(0)
                            ' Each injected surface gets two small moves with a fixed 0.5 scale,
                            ' so injections differ from their list entries and from each other.
                            For perturbIter As Integer = 1 To 2  ' Reduced perturbations
                                Dim randPoint As Integer = CInt(Rnd() * (nPts - 2)) + 1
                                Dim curDeltaX As Double = AUTO_ReturnNormalDelta(0.5)
                                Dim curDeltaY As Double = AUTO_ReturnNormalDelta(0.5)

                                Dim input_MidPoint As MODgraphs.Dpoint = pop(injectionIndex).PT(randPoint)
                                Dim MoveAccepted As Boolean = False
                                Dim moveDirCounter As Integer = CInt(Rnd() * 8) + 1

                                AUTO_MovePoints(pop(injectionIndex), DS, MyN, randPoint, curDeltaX, curDeltaY, SL, pivmoveDir1, pivmoveDir2, moveDirCounter, MoveAccepted, Xground, Zground, input_MidPoint, DS.ProjectInfo, P3)

                                If MoveAccepted Then
                                    pop(injectionIndex).PT(randPoint) = input_MidPoint
                                End If
                            Next
                        Next

                        msg = "Stage " & MyN & ": Re-injected " & injectionCount & " soft layer exploration surfaces" & ControlChars.NewLine
                        Calc_Message = msg
                        Call Update_TXTbox(TXT_Up, msg)
                    End If

                    ' Strategy 3: Generate random new surfaces for genetic diversity
                    For i As Integer = NumElites To PopulationSize - 4  ' Reduced number
                        ' Generate random surface with different pivot positions
                        Dim randomXLmin As Double = SL.AUTO_XLmin + Rnd() * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                        Dim randomXRmax As Double = SL.AUTO_XRmax + Rnd() * (SL.AUTO_XRmin - SL.AUTO_XRmax)

                        Dim randomSurface As New SurfaceLine
                        Dim success As Boolean = GenerateReasonableCustomSurfaceNew(MyN, DS, randomXLmin, randomXRmax, randomSurface, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3)

                        ' If new method fails, use original method
                        If Not success Then
                            success = GenerateReasonableCustomSurface(MyN, DS, randomXLmin, randomXRmax, randomSurface, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3)
                        End If

                        If success AndAlso SlopeSurfaceMeetsAngleLimitCriteria(randomSurface, Xground, Zground, SL) Then
                            randomSurface.Copy(randomSurface, pop(i))

                            ' Enhanced: Ensure random surfaces also have deep points for soft layer
                            Dim softLayerElevation As Double = IdentifyPotentialWeakLayer(DS, MyB, MySoils, pop(i).PT(0).X, pop(i).PT(pop(i).PT.GetUpperBound(0)).X, MyN, P3)

                            Dim nSurfPts As Integer = pop(i).PT.GetUpperBound(0)
                            For ptIdx As Integer = 1 To nSurfPts - 1
                                ' Each interior point is pulled 20% of the way toward a target
                                ' offset, and normal noise of scale 1.5 is added. The sine term
                                ' deepens the middle: at normalizedX = 0.5, targetY = 1.3 × the
                                ' layer value. For example, with a layer value of 4, groundY = 10
                                ' and a point at Y = 5, deltaY = (10 − 5.2 − 5) × 0.2 = −0.04
                                ' before noise.
                                Dim normalizedX As Double = ptIdx / nSurfPts
                                Dim groundY As Double = InterpolateGroundElevation(pop(i).PT(ptIdx).X, Xground, Zground)
                                Dim targetY As Double = softLayerElevation * (1.0 + 0.3 * Math.Sin(Math.PI * normalizedX))
                                Dim deltaY As Double = (groundY - targetY - pop(i).PT(ptIdx).Y) * 0.2
                                Dim moveY As Double = deltaY + AUTO_ReturnNormalDelta(1.5)

                                Dim input_MidPoint As MODgraphs.Dpoint = pop(i).PT(ptIdx)
                                Dim MoveAccepted As Boolean = False
                                ' Here the direction counter is fixed by the point index and
                                ' cycles 1 to 8, instead of being drawn at random.
                                Dim moveDirCounter As Integer = (ptIdx Mod 8) + 1

                                ' Only the vertical component is moved; the X step is zero.
                                AUTO_MovePoints(pop(i), DS, MyN, ptIdx, 0.0, moveY, SL, pivmoveDir1, pivmoveDir2, moveDirCounter, MoveAccepted, Xground, Zground, input_MidPoint, DS.ProjectInfo, P3)

                                If MoveAccepted Then
                                    pop(i).PT(ptIdx) = input_MidPoint
                                End If
                            Next

                            ' Calculate fitness for random surface
                            AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, pop(i), UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                            If FSrotExists = True AndAlso BaseSliceChecksAreProper(Slices, ForceTolerance, DS.ProjectInfo, UseFellenius) Then
                                fitness(i) = FSrot
                                If fitness(i) < bestFS Then
                                    bestFS = fitness(i)
                                    pop(i).Copy(pop(i), bestEverSurface)
                                    bestRecentFitness = 0
                                    Call Copy(Me, SF)
                                    Call CopySlices(Me, SF)
                                    Call CopySoilNailForceToSoilNails(MyN, Me, DS)
                                    SF.DR_Side = DR_Side
                                End If
                            Else
                                fitness(i) = 1000000
                            End If
                        End If
                    Next

                    ' Re-sort population
                    SortPopulationByFitness(pop, fitness)
                End If
            Next

            ' ========== Soft Layer Post-Optimization Deep Exploration ==========
            If bestFS < 1000000 Then
                ' Copy best surface back for final evaluation
                bestEverSurface.Copy(bestEverSurface, bestSurface)

                ' Run final analysis on best surface
                AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, bestSurface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, OptFlag, MidPT, OptRecordSlices, True, MyScratch, OptRecordScratch, P3.WallSections, P3)

                'get the soil nail forces
                Call CallSoilNailMobilization(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPoint, ForceIteration, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempMidPT, tempMidPT2, Prev_A_act, Prev_A_pas, input_SF, UseSlopeCodeB, y3Dmin, y3Dmax, OptFlag, MidPT, OptRecordSlices, MyScratch, OptRecordScratch, P3)

                ' These copies are made after mobilisation, so SF and the soil nails in DS receive
                ' the final forces.
                Call Copy(Me, SF)
                Call CopySlices(Me, SF)
                Call CopySoilNailForceToSoilNails(MyN, Me, DS)
                SF.DR_Side = DR_Side
                DS.Staging(0).S(MyN).SlopeStabIsCalculated = True

                ' The final results are published into DS only here, after SF holds the best
                ' surface.
                Call SetSlopeStabilityResultsForDS(DS, MyN, SL, SF)


                ' The reported count is softLayerInitializationCount from seeding, which does not
                ' include the surfaces injected later.
                msg = "Stage " & MyN & ": Soft Layer Enhanced Genetic Evolution completed. Final FS = " & Math.Round(bestFS, 4) & " (Used " & softLayerInitializationCount & " soft layer surfaces)" & ControlChars.NewLine
                Calc_Message = msg
                Call Update_TXTbox(TXT_Up, msg)

                If MyFRM IsNot Nothing Then MyFRM.Refresh()
            End If

        End Sub

    End Class

End Module
