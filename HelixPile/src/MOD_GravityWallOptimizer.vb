Module MOD_GravityWallOptimizer

    Public Class GravityWallOptimizer

        ''' <summary>
        ''' Optimizes the stage iW wall using, as the governing case, the design section with the
        ''' lower toe factor in rotation or passive resistance. Does nothing when iW is negative,
        ''' when the wall is not an RT wall, or when its type is not 14.
        ''' </summary>
        Public Shared Sub OptimizeGravityWall(ByRef DSindex As Integer, ByRef iW As Integer, ByRef P3 As Project3D_Deep)

            Dim ToeFSrot As Double       '[FS] rotation ratio on the segment under consideration
            Dim ToeFSpass As Double        '[FS] passive ratio o nthe segment under consideration

            Dim RT As RT_WALL

            Dim iDSparent As Integer

            If iW >= 0 Then

                iDSparent = GetMyDSparent(P3.DesignSections, DSindex)

                If P3.DesignSections(DSindex).Staging(iW).MyWall.UseRT_Wall Then


                    Dim iDS As Integer

                    iDS = DesignSection.ReturnCriticalDS_ToeFSrotation(P3.DesignSections, iDSparent, iW, ToeFSrot)
                    Dim iDSpass As Integer
                    iDSpass = DesignSection.ReturnCriticalDS_ToeFSpass(P3.DesignSections, iDSparent, iW, ToeFSpass)
                    Dim RbearinigF As Double
                    DesignSection.ReturnCriticalDS_ToeFSbearing(P3.DesignSections, iDSparent, iW, RbearinigF)

                    Dim iiDS As Integer
                    iiDS = iDS
                    ' On a tie the rotation-critical section is kept. The passive-critical section
                    ' wins only when its factor is strictly lower.
                    If ToeFSpass < ToeFSrot Then iiDS = iDSpass

                    ' The optimizer recalculates this clone rather than the listed section.
                    Dim DS1 As DesignSection = P3.DesignSections(iiDS).Clone(P3)

                    RT = DS1.Staging(iW).RT_Wal

                    If RT.Type <> 14 Then
                        Exit Sub
                    Else
                        ' iiDS, not DSindex, is passed on. The accepted widths are therefore
                        ' applied to the stages of the governing section.
                        BlockWallOptimizerRoutine(RT, DS1, iiDS, iW, P3)
                    End If
                Else
                    Exit Sub
                End If
            End If

        End Sub


        ''' <summary>
        ''' Builds width limits from the block heights and copes, runs the block-by-block search,
        ''' then asks the user whether to apply the widths. Widths are written to P3 only on Yes.
        ''' </summary>
        Public Shared Sub BlockWallOptimizerRoutine(ByRef rt As RT_WALL, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef iW As Integer, ByRef P3 As Project3D_Deep)

            Dim params As New BlockGravityWallOptimizer.BlockWallParameters()
            ' This is the floor width for every block before the cope allowance. It is in the same
            ' units as the cope widths after ConvDX.
            Dim blockWidthMinimum As Double = 3.0
            Dim blockMax As Double = 0.0



            ' Calculate max width as half of the total wall height
            For Each blk In rt.Blocks
                blockMax += blk.h
            Next
            ' Example: three blocks 2.5 high give a total of 7.5 and an upper limit of 3.75 before
            ' copes.
            blockMax *= 0.5

            For Each blk In rt.Blocks
                params.BlockHeights.Add(blk.h)

                ' Calculate max width based on copes
                Dim blockTotalOffset As Double = 0.0
                If blk.CopeBottomL.HasCope Then
                    blockTotalOffset = Math.Max(blockTotalOffset, blk.CopeBottomL.b1 * DS.ProjectInfo.ConvDX)
                End If
                If blk.CopeBottomR.HasCope Then
                    blockTotalOffset = Math.Max(blockTotalOffset, blk.CopeBottomR.b1 * DS.ProjectInfo.ConvDX)
                End If
                If blk.CopeTopL.HasCope Then
                    blockTotalOffset = Math.Max(blockTotalOffset, blk.CopeTopL.b1 * DS.ProjectInfo.ConvDX)
                End If
                If blk.CopeTopR.HasCope Then
                    blockTotalOffset = Math.Max(blockTotalOffset, blk.CopeTopR.b1 * DS.ProjectInfo.ConvDX)
                End If

                params.MinWidths.Add(blockWidthMinimum + blockTotalOffset)
                params.MaxWidths.Add(blockMax + blockTotalOffset)
            Next
            ' Starts at index 2. Each block from there up moves the limits of the block beneath it
            ' by minus its Offset.
            If rt.Blocks.Count > 2 Then
                For i As Integer = 2 To rt.Blocks.Count - 1
                    Dim blk As SegmentalBlock = rt.Blocks(i)
                    If blk.Offset <> 0 Or blk.OffsetTop <> 0 Then
                        params.MinWidths(i - 1) += -blk.Offset * DS.ProjectInfo.ConvDX
                        params.MaxWidths(i - 1) += -blk.Offset * DS.ProjectInfo.ConvDX
                    End If
                Next
            End If

            ' These override the class defaults, which are bearing 3.0 and 1.0 for the extreme
            ' checks.
            params.FSrot_min = 1.5
            params.FSpass_min = 1.5
            params.FSbear_min = 2
            params.FSrot_minExtreme = 1.05
            params.FSpass_minExtreme = 1.05
            params.FSbear_minExtreme = 1.05

            Dim optimizer As New BlockGravityWallOptimizer()
            ' Returns the last wall evaluated. When IsValid is False, the message below shows that
            ' wall's factors.
            Dim result = optimizer.OptimizeWallDK(params, P3, DS, iW, DSindex, 5)

            Dim msgTxt As String = ""
            If result.IsValid Then
                msgTxt = "Optimized segmental wall configuration:" & vbCrLf
                msgTxt &= "-----------------------------" & vbCrLf
                msgTxt &= "Total Area: " & result.TotalArea & vbCrLf
                If result.HasStandardCheck Then
                    msgTxt &= "FSrot: " & Math.Round(result.FSrot, 3) & " (min: " & params.FSrot_min & ")" & vbCrLf
                    msgTxt &= "FSpass: " & Math.Round(result.FSpass, 3) & " (min: " & params.FSpass_min & ")" & vbCrLf
                    msgTxt &= "FSbear: " & Math.Round(result.FSbear, 3) & " (min: " & params.FSbear_min & ")" & vbCrLf
                End If
                If result.HasExtremeCheck Then
                    msgTxt &= "FSrot.EQ: " & Math.Round(result.FSrotExtreme, 3) & " (min: " & params.FSrot_minExtreme & ")" & vbCrLf
                    msgTxt &= "FSpass.EQ: " & Math.Round(result.FSpassExtreme, 3) & " (min: " & params.FSpass_minExtreme & ")" & vbCrLf
                    msgTxt &= "FSbear.EQ: " & Math.Round(result.FSbearExtreme, 3) & " (min: " & params.FSbear_minExtreme & ")" & vbCrLf
                End If
                msgTxt &= vbCrLf
                msgTxt &= "Block Widths (bottom to top):" & vbCrLf
                msgTxt &= "Would you like to pass the new dimensions?" & vbCrLf

                For i As Integer = 0 To result.BlockWidths.Count - 1
                    msgTxt &= "Block " & (i + 1) & ": " & result.BlockWidths(i) & vbCrLf
                Next
                If MsgBox(msgTxt, MsgBoxStyle.YesNo, ModMain.MyProgName & ": Optimization results") = MsgBoxResult.Yes Then
                    Dim minto As Integer
                    minto = 0
                    ' The stored wall in P3.RT_WallSections is the one changed. The screen copy
                    ' and the DS copy are refreshed from it afterwards.
                    Dim RTWall As Integer = DS.Staging(iW).MyWall.MyRT_WallIndex
                    For i = 0 To P3.RT_WallSections(RTWall).Blocks.Count - 1
                        ' Moving Btop and b by the same amount keeps their stored difference.
                        ' result.BlockWidths must have at least as many entries as the stored wall
                        ' has blocks.
                        Dim DBtop As Double = result.BlockWidths(i) - P3.RT_WallSections(RTWall).Blocks(i).b
                        P3.RT_WallSections(RTWall).Blocks(i).Btop += DBtop
                        P3.RT_WallSections(RTWall).Blocks(i).b += DBtop
                    Next
                    'update path
                    Set_RT_WallPath(P3.RT_WallSections(RTWall), P3.DesignSections(DSindex).Staging(iW).MyWall, DS.ProjectInfo, P3)

                    'copy RT wall on screen
                    Copy_RT_Wall(P3.RT_WallSections(RTWall), P3.DesignSections(DSindex).Staging(iW).RT_Wal)

                    'update current DS wall too
                    Set_RT_WallPath(DS.Staging(iW).RT_Wal, P3.DesignSections(DSindex).Staging(iW).MyWall, DS.ProjectInfo, P3)

                    'RECHECK STAGES IN FULL mode to get the correct cutline elevation for the DS
                    Recheck_Stages(P3.DesignSections(DSindex).ProjectInfo, P3.DesignSections(DSindex), P3)
                    ' Order matters: the stages are rechecked first, then the stage items, and the
                    ' surfaces last.
                    Recheck_StagesAndItems(P3.DesignSections(DSindex), iW, P3)
                    P3.DesignSections(DSindex).RecheckSurfacesAndItems(P3)

                Else
                    ' On No, nothing is written back.
                    Exit Sub
                End If
            Else
                msgTxt = "Segmental wall optimizer did not find a solution:" & vbCrLf
                msgTxt &= "-----------------------------" & vbCrLf
                msgTxt &= "Total Area: " & result.TotalArea & vbCrLf
                If result.HasStandardCheck Then
                    msgTxt &= "FSrot: " & Math.Round(result.FSrot, 3) & " (min: " & params.FSrot_min & ")" & vbCrLf
                    msgTxt &= "FSpass: " & Math.Round(result.FSpass, 3) & " (min: " & params.FSpass_min & ")" & vbCrLf
                    msgTxt &= "FSbear: " & Math.Round(result.FSbear, 3) & " (min: " & params.FSbear_min & ")" & vbCrLf
                End If
                If result.HasExtremeCheck Then
                    msgTxt &= "FSrot.EQ: " & Math.Round(result.FSrotExtreme, 3) & " (min: " & params.FSrot_minExtreme & ")" & vbCrLf
                    msgTxt &= "FSpass.EQ: " & Math.Round(result.FSpassExtreme, 3) & " (min: " & params.FSpass_minExtreme & ")" & vbCrLf
                    msgTxt &= "FSbear.EQ: " & Math.Round(result.FSbearExtreme, 3) & " (min: " & params.FSbear_minExtreme & ")" & vbCrLf
                End If
                msgTxt &= vbCrLf
                msgTxt &= "Block Widths (bottom to top):" & vbCrLf
                For i As Integer = 0 To result.BlockWidths.Count - 1
                    msgTxt &= "Block " & (i + 1) & ": " & result.BlockWidths(i) & vbCrLf
                Next
                If MsgBox(msgTxt, MsgBoxStyle.OkOnly, ModMain.MyProgName & ": Summary") = MsgBoxResult.Ok Then
                    Exit Sub
                End If
            End If
        End Sub



    End Class


    Public Class BlockGravityWallOptimizer

        ' The BlockWallConfiguration class represents a single configuration of the wall.
        ' Each block width, rotation safety factor (FSr), sliding safety factor (FSpass), and the total cross-sectional area can be part of the solution.
        Public Class BlockWallConfiguration
            Public RT As RT_WALL
            Public Property BlockWidths As New List(Of Double)
            ' Standard design checks
            Public Property HasStandardCheck As Boolean
            Public Property FSrot As Double    '[FS] Minimum rotation ratio across all blocks and stages
            Public Property FSpass As Double   '[FS] Minimum passive ratio across all blocks and stages
            Public Property FSbear As Double   '[FS] Minimum bearing ratio across all blocks

            Public Property TotalArea As Double
            Public Property IsValid As Boolean

            ' Extreme design checks
            Public Property HasExtremeCheck As Boolean
            Public Property FSrotExtreme As Double    '[FS] Minimum rotation ratio across all blocks and stages
            Public Property FSpassExtreme As Double  '[FS] Minimum passive ratio across all blocks and stages
            Public Property FSbearExtreme As Double  '[FS] Minimum bearing ratio across all blocks

            Public Property BlockRes As List(Of BlockStageResults)
            Public Property BlockResEQ As List(Of BlockStageResults)
            ' Default constructor
            Sub New()

            End Sub

            ' Method to extract minimum safety factors from the block results
            Public Sub PassBlockResultsFromDS(ByRef DS As DesignSection, ByRef iW As Integer)
                ' Reset the individual block results lists
                BlockRes = New List(Of BlockStageResults)
                BlockResEQ = New List(Of BlockStageResults)

                ' Get number of stages
                Dim numStages As Integer = DS.GetNumberOfStages()

                For i As Integer = 0 To DS.Staging(iW).RT_Wal.MyBlockResults.GetUpperBound(0)
                    ' Standard results
                    Dim stdResult As New BlockStageResults()

                    'rotational safety factor for stability checks
                    stdResult.FSrot = DS.Staging(iW).RT_Wal.MyBlockResults(i).ReturnMinFSrot(DS.Staging(iW).S, False)

                    'sliding safety factor for stability checks
                    stdResult.FSslide = DS.Staging(iW).RT_Wal.MyBlockResults(i).ReturnMinFSslide(DS.Staging(iW).S, False)   '[FS]

                    ' Store results
                    BlockRes.Add(stdResult)

                    ' EQ results
                    Dim eqResult As New BlockStageResults()

                    'rotational safety factor for stability checks
                    eqResult.FSrot = DS.Staging(iW).RT_Wal.MyBlockResults(i).ReturnMinFSrot(DS.Staging(iW).S, True)

                    'sliding safety factor for stability checks
                    eqResult.FSslide = DS.Staging(iW).RT_Wal.MyBlockResults(i).ReturnMinFSslide(DS.Staging(iW).S, True)   '[FS]

                    ' Store results
                    BlockResEQ.Add(eqResult)
                Next

            End Sub
        End Class

        ' The BlockWallParameters class defines the constraints and parameters for optimization.
        Public Class BlockWallParameters
            Public RT As New RT_WALL
            Public Property BlockHeights As List(Of Double)
            Public Property MinWidths As List(Of Double)
            Public Property MaxWidths As List(Of Double)
            ' Standard design checks
            Public Property FSrot_min As Double = 1.5
            Public Property FSpass_min As Double = 1.5
            ''' <summary>
            ''' These are defaults; BlockWallOptimizerRoutine sets all six limits before use.
            ''' </summary>
            Public Property FSbear_min As Double = 3.0
            ' Extreme design checks
            Public Property FSrot_minExtreme As Double = 1.0
            Public Property FSpass_minExtreme As Double = 1.0
            Public Property FSbear_minExtreme As Double = 1.0
            ' Default constructor
            Sub New()
                BlockHeights = New List(Of Double)
                MinWidths = New List(Of Double)
                MaxWidths = New List(Of Double)
            End Sub
        End Class

        ' Method to calculate the total cross-sectional area and the safety factors of a configuration
        Private Function CalculateWall(ByVal params As BlockWallParameters, ByVal widths As List(Of Double),
                                       ByVal DS1 As DesignSection, ByVal P3 As Project3D_Deep,
                                       ByVal iW As Integer, ByRef DSindex As Integer, Optional ByVal iBlock As Integer = -1) As BlockWallConfiguration
            ' Every call clones the section, writes the trial widths into the stored wall and runs
            ' a full calculation. widths must hold one value per block, bottom to top.
            Dim result As New BlockWallConfiguration()
            result.BlockWidths = New List(Of Double)(widths)

            ' Calculate total cross-sectional area efficiently
            result.TotalArea = 0
            For i As Integer = 0 To params.BlockHeights.Count - 1
                ' Area is per unit wall length. Example: heights 2.0 and 2.0 with widths 4.0 and
                ' 3.0 give 14.0.
                result.TotalArea += params.BlockHeights(i) * widths(i) ' * 1.0 (wall length)
            Next

            Dim RT As RT_WALL = params.RT

            ' Trials run on a clone so the caller's DS is not recalculated. The stored RT wall in
            ' P3 is still shared.
            Dim DSclone As DesignSection = DS1.Clone(P3)
            Dim rtDS As RT_WALL = New RT_WALL

            ' RTsource is the stored wall in P3 itself, not a copy. The loop below writes each
            ' trial width into it so the calculation sees the trial. The Copy_RT_Wall at the end
            ' puts the saved rtDS back.
            Dim RTsource As RT_WALL = P3.RT_WallSections(DSclone.Staging(iW).MyWall.MyRT_WallIndex)


            ' rtDS holds the stored wall as it was before this trial. It supplies the Btop offsets
            ' below and the restore at the end.
            Copy_RT_Wall(P3.RT_WallSections(DSclone.Staging(iW).MyWall.MyRT_WallIndex), rtDS)
            For i As Integer = 0 To result.BlockWidths.Count - 1
                DSclone.Staging(iW).RT_Wal.Blocks(i).b = result.BlockWidths(i)
                ' Btop keeps the stored wall's difference between Btop and b. Example: stored b
                ' 5.0 and Btop 4.5 with a trial width of 6.0 give Btop 5.5.
                DSclone.Staging(iW).RT_Wal.Blocks(i).Btop = result.BlockWidths(i) + rtDS.Blocks(i).Btop - rtDS.Blocks(i).b

                RTsource.Blocks(i).b = DSclone.Staging(iW).RT_Wal.Blocks(i).b
                RTsource.Blocks(i).Btop = DSclone.Staging(iW).RT_Wal.Blocks(i).Btop
            Next

            Set_RT_WallPath(DSclone.Staging(iW).RT_Wal, DSclone.Staging(iW).MyWall, DSclone.ProjectInfo, P3)
            Recheck_Stages(DSclone.ProjectInfo, DSclone, P3)

            'CALCULATE 
            Dim iCalc As Integer
            iCalc = 0

            DeepCalculatorSimple.CalculateALLnew(P3, Nothing, DSclone, Nothing, Nothing, DSindex, Nothing, iCalc, Nothing, False, False, False)

            ' Initialize min value trackers
            result.HasStandardCheck = False
            ' 100 acts as "no stage seen". When HasStandardCheck stays False these values remain
            ' 100, and validity does not read them.
            result.FSrot = 100
            result.FSpass = 100
            result.FSbear = 100

            result.HasExtremeCheck = False
            result.FSrotExtreme = 100
            result.FSpassExtreme = 100
            result.FSbearExtreme = 100

            ' Extract individual block results from the design section
            result.PassBlockResultsFromDS(DSclone, iW)
            Dim numStages As Integer = DSclone.GetNumberOfStages()

            ' Calculate minimum safety factors across all blocks and stages
            numStages = DSclone.GetNumberOfStages()
            ' The upper bound is inclusive, so S must hold numStages + 1 entries.
            For st As Integer = 0 To numStages
                ' Only consider stages where wall is active
                If DSclone.Staging(iW).S(st).BaseWallIsActive Then

                    ' Calculate stage results if not use extreme
                    If Not DSclone.Staging(iW).S(st).EQ_Use Then
                        ' Calculate overall minimum safety factors
                        result.HasStandardCheck = True
                        result.FSrot = Math.Min(result.FSrot, DSclone.Staging(iW).S(st).ToeFSrot)
                        result.FSpass = Math.Min(result.FSpass, DSclone.Staging(iW).S(st).ToeFSpas)
                        result.FSbear = Math.Min(result.FSbear, DSclone.Staging(iW).S(st).FS_Bearing)
                    Else
                        ' Calculate overall minimum safety factors
                        result.HasExtremeCheck = True
                        result.FSrotExtreme = Math.Min(result.FSrotExtreme, DSclone.Staging(iW).S(st).ToeFSrot)
                        result.FSpassExtreme = Math.Min(result.FSpassExtreme, DSclone.Staging(iW).S(st).ToeFSpas)
                        result.FSbearExtreme = Math.Min(result.FSbearExtreme, DSclone.Staging(iW).S(st).FS_Bearing)

                    End If

                End If
            Next

            ' iBlock 0 and iBlock -1 both take this whole-wall branch. Only indices 1 and above
            ' use a single block's results.
            If iBlock <= 0 Then
                ' Validate results against requirements
                If result.HasStandardCheck Then
                    result.IsValid = result.FSrot >= params.FSrot_min AndAlso
                                result.FSpass >= params.FSpass_min AndAlso
                                result.FSbear >= params.FSbear_min

                Else
                    result.IsValid = True
                End If
                If result.HasExtremeCheck Then
                    If (result.FSrotExtreme >= params.FSrot_minExtreme AndAlso
                    result.FSpassExtreme >= params.FSpass_minExtreme AndAlso
                    result.FSbearExtreme >= params.FSbear_minExtreme) = False Then
                        result.IsValid = False
                    End If
                End If
            Else
                ' Validate results against requirements
                If result.HasStandardCheck Then
                    ' The single-block check reads only that block's rotation and sliding results.
                    ' Bearing is not tested on this branch.
                    result.IsValid = result.BlockRes(iBlock).FSrot >= params.FSrot_min AndAlso
                                result.BlockRes(iBlock).FSslide >= params.FSpass_min

                Else
                    result.IsValid = True
                End If
                If result.HasExtremeCheck Then
                    If (result.BlockResEQ(iBlock).FSrot >= params.FSrot_minExtreme AndAlso
                    result.BlockResEQ(iBlock).FSslide >= params.FSpass_minExtreme) = False Then
                        result.IsValid = False
                    End If
                End If

            End If

            'returns the original RT wall to the main structure
            Copy_RT_Wall(rtDS, RTsource)

            Return result

        End Function

        ' Method to check if a given configuration is valid
        Public Function IsConfigurationValid(params As BlockWallParameters, widths As List(Of Double), ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef iW As Integer, ByRef DSindex As Integer) As Boolean

            ' Check monotonic constraint
            For i As Integer = 1 To widths.Count - 1
                ' The range and order checks come first, so the expensive calculation runs only
                ' for candidates that pass them.
                If widths(i) < widths(i - 1) Then
                    Return False
                End If
            Next

            ' Check width constraints per block
            For i As Integer = 0 To widths.Count - 1
                If widths(i) < params.MinWidths(i) OrElse widths(i) > params.MaxWidths(i) Then
                    Return False
                End If
            Next

            ' Check safety factors through calculation
            Dim BlockSummary As BlockWallConfiguration = CalculateWall(params, widths, DS, P3, iW, DSindex)

            Return BlockSummary.IsValid

        End Function

        ' Optimize the wall configuration using a genetic algorithm
        Public Function OptimizeWall(params As BlockWallParameters, populationSize As Integer, generations As Integer, mutationRate As Double, ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef iW As Integer, ByRef DSindex As Integer, Optional earlyStopGenerations As Integer = 5) As BlockWallConfiguration
            Dim random As New Random()
            Dim population As New List(Of List(Of Double))
            Dim bestConfiguration As BlockWallConfiguration = Nothing
            Dim bestArea As Double = Double.MaxValue
            Dim increment As Double = 0.5
            Dim generationsWithoutImprovement As Integer = 0
            Dim previousBestArea As Double = Double.MaxValue

            ' Generate initial population
            ' Initialize population with valid random configurations
            For i As Integer = 0 To populationSize - 1
                Dim widths As New List(Of Double)

                ' Retries until every block gets a width. The limits must admit at least one grid
                ' sequence in which each width is at most the previous one, otherwise this loop
                ' never exits.
                Do
                    widths.Clear()
                    Dim lastWidth As Double = params.MaxWidths(0) ' Start with maximum width for first block

                    For j As Integer = 0 To params.BlockHeights.Count - 1
                        ' Ensure maximum width is at most the last block's width (monotonic constraint)
                        Dim minW As Double = params.MinWidths(j)
                        Dim maxW As Double = Math.Min(params.MaxWidths(j), lastWidth)

                        ' Skip if min > max (can't satisfy all constraints)
                        If minW > maxW Then
                            Exit For
                        End If

                        ' Generate valid width with proper increment
                        Dim minIncrement As Integer = CInt(Math.Ceiling(minW / increment))
                        ' This is the number of grid points in [minW, maxW]. Example: minW 3.2,
                        ' maxW 4.6 and step 0.5 give indices 7 to 9, a count of 3, and widths 3.5,
                        ' 4.0 and 4.5.
                        Dim maxIncrement As Integer = CInt(Math.Floor(maxW / increment)) - minIncrement + 1

                        ' Skip if no valid increments exist
                        If maxIncrement <= 0 Then
                            Exit For
                        End If

                        ' Select random valid increment
                        Dim validIncrement As Integer = random.Next(maxIncrement)
                        lastWidth = (minIncrement + validIncrement) * increment
                        widths.Add(lastWidth)
                    Next

                Loop While widths.Count <> params.BlockHeights.Count

                population.Add(widths)
            Next

            ' Evaluate initial population
            Dim fitnessResults As New List(Of BlockWallConfiguration)
            For Each individual In population
                fitnessResults.Add(CalculateWall(params, individual, DS, P3, iW, DSindex))
            Next

            ' Find initial best individual
            For Each result In fitnessResults
                If result.IsValid AndAlso result.TotalArea < bestArea Then
                    bestConfiguration = result
                    bestArea = result.TotalArea
                End If
            Next

            ' Main optimization loop
            For generation As Integer = 0 To generations - 1
                ' Early stopping check
                If generationsWithoutImprovement >= earlyStopGenerations Then
                    Exit For
                End If

                ' Create new population
                Dim newPopulation As New List(Of List(Of Double))
                Dim newFitnessResults As New List(Of BlockWallConfiguration)

                'Preserve the best individual (elitism)
                If bestConfiguration IsNot Nothing Then
                    ' The widths are copied, so later changes to offspring cannot alter the stored
                    ' best.
                    newPopulation.Add(New List(Of Double)(bestConfiguration.BlockWidths))
                End If

                ' Adaptive mutation based on generation
                Dim adaptiveMutationRate As Double = mutationRate * (1.0 - generation / generations)

                ' Create new individuals through selection, crossover, and mutation
                While newPopulation.Count < populationSize
                    ' Select parents using tournament selection
                    Dim parent1 As List(Of Double) = SelectParent(population, params, random, DS, P3, iW, DSindex)
                    Dim parent2 As List(Of Double) = SelectParent(population, params, random, DS, P3, iW, DSindex)

                    ' Crossover
                    Dim offspring As List(Of Double) = Crossover(parent1, parent2, random)

                    ' Mutation with adaptive rate
                    Mutate(offspring, params, adaptiveMutationRate, random, increment)

                    ' Enforce monotonic constraint
                    EnforceMonotonicConstraint(offspring)

                    ' Add to new population
                    newPopulation.Add(offspring)
                End While

                ' Evaluate new population
                For Each individual In newPopulation
                    newFitnessResults.Add(CalculateWall(params, individual, DS, P3, iW, DSindex))
                Next

                ' Find best individual in current generation
                previousBestArea = bestArea
                For Each result In newFitnessResults
                    If result.IsValid AndAlso result.TotalArea < bestArea Then
                        bestConfiguration = result
                        bestArea = result.TotalArea
                    End If
                Next

                ' Update early stopping counter
                If Math.Abs(previousBestArea - bestArea) < 0.0001 Then
                    generationsWithoutImprovement += 1
                Else
                    generationsWithoutImprovement = 0
                End If

                ' Update population for next generation
                population = newPopulation
                fitnessResults = newFitnessResults
            Next

            ' If no valid solution found, return the configuration with the smallest area
            If bestConfiguration Is Nothing Then
                ' VB lambdas cannot capture ByRef parameters, which is why these local copies
                ' exist.
                Dim paramsC As BlockWallParameters = params
                Dim DSc As DesignSection = DS
                Dim P3c As Project3D_Deep = P3
                Dim iWc As Integer = iW
                Dim DSindexC As Integer = DSindex
                ' Every member of the last population is calculated for the sort, and the chosen
                ' one is calculated once more.
                Return CalculateWall(params, population.OrderBy(Function(c) CalculateWall(paramsC, c, DSc, P3c, iWc, DSindexC).TotalArea).First(), DS, P3, iW, DSindex)
            End If

            ' Return the best configuration found
            Return bestConfiguration
        End Function

        ' Tournament selection for parent selection
        Private Function SelectParent(population As List(Of List(Of Double)), params As BlockWallParameters, random As Random, ByRef DS1 As DesignSection, ByRef P3 As Project3D_Deep, ByRef iW As Integer, ByRef DSindex As Integer) As List(Of Double)
            ' Tournament selection (select best from random sample)
            Dim tournamentSize As Integer = Math.Max(2, CInt(population.Count * 0.1))

            Dim tournamentCandidates As New List(Of List(Of Double))
            For i As Integer = 0 To tournamentSize - 1
                Dim index As Integer = random.Next(population.Count)
                tournamentCandidates.Add(population(index))
            Next

            ' Find best individual in tournament
            Dim paramsC As BlockWallParameters = params
            Dim DSc As DesignSection = DS1
            Dim P3c As Project3D_Deep = P3
            Dim iWc As Integer = iW
            Dim DSindexC As Integer = DSindex

            ' Candidates are ranked by area alone; validity is not considered. Each candidate
            ' costs a full section calculation.
            Return tournamentCandidates.OrderBy(Function(c) CalculateWall(paramsC, c, DSc, P3c, iWc, DSindexC).TotalArea).First()

        End Function

        ' Crossover function
        Private Function Crossover(parent1 As List(Of Double), parent2 As List(Of Double), random As Random) As List(Of Double)
            Dim offspring As New List(Of Double)
            ' A crossover point of 0 gives a copy of parent2, and the last element always comes
            ' from parent2. Both parents must have the same length.
            Dim crossoverPoint = random.Next(parent1.Count)

            For i As Integer = 0 To parent1.Count - 1
                If i < crossoverPoint Then
                    offspring.Add(parent1(i))
                Else
                    offspring.Add(parent2(i))
                End If
            Next

            Return offspring
        End Function

        ' Mutate function that adjusts block widths with proper increments
        Private Sub Mutate(widths As List(Of Double), params As BlockWallParameters, mutationRate As Double, random As Random, Optional increment As Double = 0.5)
            For i As Integer = 0 To widths.Count - 1
                If random.NextDouble() < mutationRate Then
                    ' Get valid range for this block considering constraints
                    Dim minW = params.MinWidths(i)
                    Dim maxW = params.MaxWidths(i)

                    ' Additional constraint: ensure monotonic property
                    If i > 0 Then
                        minW = Math.Max(minW, widths(i - 1)) ' Must be >= previous block
                    End If

                    If i < widths.Count - 1 Then
                        maxW = Math.Min(maxW, widths(i + 1)) ' Must be <= next block
                    End If

                    ' Skip if no valid range
                    If minW > maxW Then
                        Continue For
                    End If

                    ' Store current value to avoid duplicates
                    Dim currentValue = Math.Round(widths(i) / increment) * increment

                    ' Generate valid width with proper increment
                    Dim minIncrement As Integer = CInt(Math.Ceiling(minW / increment))
                    Dim maxIncrement As Integer = CInt(Math.Floor(maxW / increment)) - minIncrement + 1

                    ' Skip if no valid increments exist
                    If maxIncrement <= 0 Then
                        Continue For
                    End If

                    ' Select random valid increment different from current value
                    Dim validIncrement As Integer = random.Next(maxIncrement)
                    Dim newValue = (minIncrement + validIncrement) * increment

                    ' If we got the same value, try again (once)
                    If Math.Abs(newValue - currentValue) < 0.001 AndAlso maxIncrement > 1 Then
                        validIncrement = (validIncrement + 1) Mod maxIncrement
                        newValue = (minIncrement + validIncrement) * increment
                    End If

                    widths(i) = newValue
                End If
            Next
        End Sub

        ' Helper function to enforce the monotonic constraint (progressively thinner towards top)
        Private Sub EnforceMonotonicConstraint(widths As List(Of Double))
            ' Ensure each block is at least as wide as the block above it
            For i As Integer = widths.Count - 2 To 0 Step -1
                widths(i) = Math.Max(widths(i), widths(i + 1))
            Next
        End Sub


        ' Optimize the wall configuration block by block
        Public Function OptimizeWallDK(params As BlockWallParameters, ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef iW As Integer, ByRef DSindex As Integer, Optional earlyStopGenerations As Integer = 5) As BlockWallConfiguration
            Dim result As BlockWallConfiguration = Nothing

            ' Initialize variables
            Dim numBlocks As Integer = params.BlockHeights.Count - 1
            Dim increment As Double = 0.5 ' Standard increment size
            ' The grid step is 0.25 when UnitSystem is above 1, and 0.5 otherwise.
            If DS.ProjectInfo.UnitSystem > 1 Then
                increment = 0.25
            Else
                increment = 0.5

            End If

            'FIND IF WE HAVE EXISTING COPES OR SETBACKS
            Dim RTold As RT_WALL = P3.RT_WallSections(DS.Staging(iW).MyWall.MyRT_WallIndex)
            ' With existing offsets or copes, only the uniform grow or shrink below runs. Steps 2
            ' and 3 are skipped.
            Dim usedExisting As Boolean = RTold.HasOffsetsOrCopes


            Dim overallwall As BlockWallConfiguration
            ' STEP 1: Generate initial guess and check monotonic constraint

            ' Start with minimum widths
            Dim currentWidths As New List(Of Double)
            For i As Integer = 0 To numBlocks
                currentWidths.Add(params.MinWidths(i))
            Next

            '1. Run initial case 
            '1a. check for existing offsets or larger copes in the existing file.
            If Not usedExisting Then
                EnforceMonotonicConstraint(currentWidths)

                overallwall = CalculateWall(params, currentWidths, DS, P3, iW, DSindex, -1)
                'Check if valid
                If Not overallwall.IsValid Then
                    'Try to get a valid wall by checking each row to see if a wider upper block can fully support the wall

                    For i As Integer = numBlocks To 0 Step -1 'Start at the top block and work downwards
                        Dim testWidths As New List(Of Double)(currentWidths) 'List of current widths as used
                        'Step through with increment and check if this will fix it
                        For j As Integer = 0 To Convert.ToInt32((params.MaxWidths(i) - params.MinWidths(i)) / increment)

                            'each successive test width
                            testWidths(i) = params.MinWidths(i) + j * increment

                            ' This can also widen the blocks below i. A passing test may therefore
                            ' carry wider lower blocks into currentWidths.
                            EnforceMonotonicConstraint(testWidths)

                            'Check just in case the enforce monotonic didnt change it from what we currently have 
                            'and that it is not less than the min width
                            If testWidths(i) >= currentWidths(i) Then
                                ' This validates with iBlock = i, so only block i's own factors
                                ' are checked. The exception is i = 0, which is a whole-wall
                                ' check.
                                Dim tempWall As BlockWallConfiguration = CalculateWall(params, testWidths, DS, P3, iW, DSindex, i)

                                'Check if valid
                                If tempWall.IsValid Then
                                    'Use this as the wall going forward
                                    overallwall = tempWall

                                    'Update the current widths with this test width
                                    currentWidths = New List(Of Double)(testWidths)

                                    ' This leaves only the width scan. The outer loop continues
                                    ' with the next lower block, starting from the updated widths.
                                    Exit For
                                End If
                            End If
                        Next
                    Next
                End If
            Else
                '1b. if usedExisting then use the existing configuration as the starting point      



                'set the currentWidths equal to the current design to start
                currentWidths.Clear()
                For i As Integer = 0 To RTold.Blocks.Count - 1
                    ' This overwrites the caller's MinWidths with the existing b values. The
                    ' stored wall must not have more blocks than params has limits.
                    params.MinWidths(i) = RTold.Blocks(i).b

                    currentWidths.Add(RTold.Blocks(i).b)
                Next

                ' The loop runs 0 To 25, which makes 26 trials. Example: with a step of 0.5, every
                ' width is raised by 0.5, then 1.0, and so on up to 13.0.
                Dim fastCheckCount As Integer = 25
                Dim testWidths = New List(Of Double)(currentWidths)
                overallwall = CalculateWall(params, currentWidths, DS, P3, iW, DSindex, -1)

                ' Growth is uniform across all blocks and is applied before each trial. The
                ' unchanged widths are therefore not tested again here.
                If Not overallwall.IsValid Then
                    'if not valid then grow the wall out with a wider base block because we need at least some width
                    For i As Integer = 0 To fastCheckCount

                        ListAddVal(testWidths, increment) 'Add a constant to all elements in the list by amount b (Increment)

                        Dim tempWall As BlockWallConfiguration = CalculateWall(params, testWidths, DS, P3, iW, DSindex, -1)
                        'Check if valid
                        If tempWall.IsValid Then
                            'Use this as the wall going forward
                            overallwall = tempWall

                            'Update the current widths with this test width
                            currentWidths = New List(Of Double)(testWidths)

                            Exit For
                        End If

                    Next
                Else
                    'if it is valid then we need to shrink it over time 
                    For i As Integer = 0 To fastCheckCount
                        ListAddVal(testWidths, -increment) 'Add a constant to all elements in the list by amount b (Increment)
                        Dim currentWall As BlockWallConfiguration = CalculateWall(params, testWidths, DS, P3, iW, DSindex, -1)
                        'Check if valid
                        If currentWall.IsValid Then
                            'Use this as the wall going forward
                            overallwall = currentWall

                            'Update the current widths with this test width
                            currentWidths = New List(Of Double)(testWidths)
                        Else
                            Exit For
                        End If

                    Next
                End If


            End If

            'No valid wall could be found
            If Not overallwall.IsValid Then
                Return overallwall
            End If

            If Not usedExisting Then

                ' STEP 2: Optimize each block width individually, starting from the top
                'At this point everything is in valid mix of monotonic setbacks
                'Now expand the width at each segment starting at the top and progressing down
                For i As Integer = numBlocks To 0 Step -1
                    'Get the max upper block width 
                    Dim currentSuccessCounter As Integer = 0

                    'Calls another routine to carefully add increments to the width and figure out if it fixed it or not
                    'Return best total area config
                    Dim optimalWidth As Double = OptimizeBlockWidth(i, currentWidths, params, DS, P3, iW, DSindex, increment)

                    'Update the current step
                    currentWidths(i) = optimalWidth
                    ' This keeps every lower block at least as wide as the one just set, before
                    ' the recheck.
                    EnforceMonotonicConstraint(currentWidths)

                    'Recheck the overall wall
                    overallwall = CalculateWall(params, currentWidths, DS, P3, iW, DSindex, i)

                    If Not overallwall.IsValid Then
                        currentSuccessCounter += 1
                    End If

                Next

                ''  If the top and bottom block are fine we are done
                ''    If the top is fine but the bottom is not wide enough then Start at the second from the lowest block, 
                ''       and progressively increase that up until the bottom block is wide enough again and a fails test is hit again - 
                ''       record the total area which is the same as before because all the upper blocks are too skinny...just the bottom block width changed

                ' STEP 3: optimize the bottom block width to handle unknowns
                If overallwall.IsValid Then
                    ' The last pass of step 2 has i = 0, which is a whole-wall check. Step 3
                    ' therefore starts only from a wall that passes every check.
                    Dim optimalbaseWidth As Double = OptimizeBaseBlockWidth(currentWidths, params, DS, P3, iW, DSindex, increment)
                    'Update the current step
                    currentWidths(0) = optimalbaseWidth

                    ' This is a whole-wall recheck with iBlock -1, and its result is what the
                    ' caller reports.
                    overallwall = CalculateWall(params, currentWidths, DS, P3, iW, DSindex)

                End If

            End If


            Return overallwall

        End Function


        ' Optimizes a single block width
        Private Function OptimizeBlockWidth(blockIndex As Integer, currentWidths As List(Of Double), params As BlockWallParameters, DS As DesignSection, P3 As Project3D_Deep, iW As Integer, DSindex As Integer, dx As Double) As Double
            ' Returns the current width unless a grid width gives a valid whole wall with strictly
            ' smaller area. With the other widths fixed, a smaller area means a narrower block.
            ' When the current wall is valid, the result is never wider than the current width.
            Dim bestWidth As Double = currentWidths(blockIndex)
            Dim bestArea As Double = Double.MaxValue

            'Get Current trys
            Dim WallCurrent = CalculateWall(params, currentWidths, DS, P3, iW, DSindex)
            If WallCurrent.IsValid Then
                bestArea = WallCurrent.TotalArea
            End If

            ' Determine min and max width for this block (considering neighbour block constraints)
            Dim minWidth As Double = params.MinWidths(blockIndex)
            Dim maxWidth As Double = params.MaxWidths(blockIndex)

            ' Constraint: this block cant be wider than the previous block
            If blockIndex > 0 Then
                maxWidth = Math.Min(maxWidth, currentWidths(blockIndex - 1))
            End If
            'Constraint: this block must be at least as wide as the next block
            If blockIndex < currentWidths.Count - 1 Then
                minWidth = Math.Max(minWidth, currentWidths(blockIndex + 1))
            End If

            ' Loop through possible widths at resolution of dx
            Dim minIncrement As Integer = CInt(Math.Ceiling(minWidth / dx))
            ' These are the grid indices inside the bounds. Example: bounds 3.2 and 4.6 with dx
            ' 0.5 test 3.5, 4.0 and 4.5. If the bounds cross, the loop does not run.
            Dim maxIncrement As Integer = CInt(Math.Floor(maxWidth / dx))

            'Step through increments 
            For j As Integer = minIncrement To maxIncrement
                Dim testWidth As Double = j * dx

                ' Create test configuration
                Dim testWidths As New List(Of Double)(currentWidths)
                testWidths(blockIndex) = testWidth

                ' Evaluate this configuration
                Dim testResult As BlockWallConfiguration = CalculateWall(params, testWidths, DS, P3, iW, DSindex)

                If testResult.IsValid Then
                    ' If valid and better than current best, update
                    If testResult.TotalArea < bestArea Then
                        bestArea = testResult.TotalArea
                        bestWidth = testWidth

                    End If
                End If
            Next

            Return bestWidth
        End Function

        ' Optimizes the bottom block width to handle unknowns
        Private Function OptimizeBaseBlockWidth(currentWidths As List(Of Double), params As BlockWallParameters, DS As DesignSection, P3 As Project3D_Deep, iW As Integer, DSindex As Integer, dx As Double) As Double
            Dim baseBlockIndex As Integer = 0
            Dim bestWidth As Double = currentWidths(baseBlockIndex)
            Dim bestArea As Double = Double.MaxValue

            'Get Current trys
            Dim WallCurrent = CalculateWall(params, currentWidths, DS, P3, iW, DSindex)
            If WallCurrent.IsValid Then
                bestArea = WallCurrent.TotalArea
            End If

            ' Determine min and max width for the base block
            Dim minWidth As Double = params.MinWidths(baseBlockIndex)
            Dim maxWidth As Double = params.MaxWidths(baseBlockIndex)

            ' Constraint: base block must be at least as wide as the block above it
            If baseBlockIndex < currentWidths.Count - 1 Then
                'Make sure the lower one is not smaller width than the one just above it.
                minWidth = Math.Max(minWidth, currentWidths(baseBlockIndex + 1))
            End If

            'Start with a min FS structurally and foundation bearing and scope it up
            Dim minIncrement As Integer = CInt(Math.Ceiling(minWidth / dx))
            Dim maxIncrement As Integer = CInt(Math.Floor(maxWidth / dx))
            ' If no width passes the first loop, the second loop starts from the current base
            ' width.
            Dim bestWidth_OK As Double = bestWidth

            ' First loop: Check for FSbearing compliance
            For i As Integer = minIncrement To maxIncrement

                Dim testWidth As Double = i * dx

                ' Create test configuration
                Dim testWidths As New List(Of Double)(currentWidths)
                testWidths(baseBlockIndex) = testWidth

                ' Evaluate this configuration
                Dim testResult As BlockWallConfiguration = CalculateWall(params, testWidths, DS, P3, iW, DSindex)

                Dim isBearingOK As Boolean = True

                ' Check bearing factor of safety compliance
                If testResult.HasStandardCheck Then
                    ' Bearing compliance test
                    isBearingOK = isBearingOK AndAlso (testResult.FSbear >= params.FSbear_min)
                End If

                If testResult.HasExtremeCheck Then
                    ' Bearing compliance test
                    isBearingOK = isBearingOK AndAlso (testResult.FSbearExtreme >= params.FSbear_minExtreme)
                End If

                If isBearingOK AndAlso testResult.IsValid Then
                    ' This is the first grid width that passes both bearing and overall validity.
                    ' Every later width in the loop is wider.
                    bestWidth_OK = testWidth
                    Exit For
                End If
            Next

            ' Determine step size compatible with set increments
            Dim bestIncrement As Integer = CInt(Math.Ceiling(bestWidth_OK / dx))

            ' Second loop: minimize overall area from suitable bearing width to max width
            For i As Integer = bestIncrement To maxIncrement

                Dim testWidth As Double = i * dx

                ' Create new configuration for testing
                Dim testWidths As New List(Of Double)(currentWidths)
                testWidths(baseBlockIndex) = testWidth

                ' Evaluate this configuration
                Dim testResult As BlockWallConfiguration = CalculateWall(params, testWidths, DS, P3, iW, DSindex)

                ' Only a strictly smaller area replaces the current width. When the current wall
                ' is valid, the base therefore never grows here.
                If testResult.IsValid AndAlso testResult.TotalArea < bestArea Then
                    bestArea = testResult.TotalArea
                    bestWidth = testWidth
                End If
            Next

            Return bestWidth

        End Function


    End Class
End Module
