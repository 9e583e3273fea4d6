Partial Module MOD_SlopeActivePassive

    Partial Public Class ActivePassivePressureCalculator


        ''' <summary>
        ''' Apply layer-aware linear interpolations across layer boundaries within a single layer
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="currentside"></param>
        ''' <param name="MyW"></param>
        ''' <param name="layerTop"></param>
        ''' <param name="LayerBottom"></param>
        Private Sub ApplyLinearInterpolationsInLayerSimplified(ByRef MyN As Integer,
                                                               ByRef MyW As WallResults, ByRef currentside As Integer, ByRef layerTop As Integer, ByRef LayerBottom As Integer)

            ' When no spring with R above zero is found, these defaults stay at the layer ends.
            ' The check below then tells a fully inactive layer apart from one whose end springs
            ' are active.
            Dim iTopActive As Integer = layerTop
            Dim iBottomActive As Integer = LayerBottom

            If currentside <= 0 Then
                For i = layerTop To LayerBottom
                    If MyW.SpLJ(i).R(MyN) > 0 Then
                        iTopActive = i
                        Exit For
                    End If
                Next i

                For i = LayerBottom To layerTop Step -1
                    If MyW.SpLI(i).R(MyN) > 0 Then
                        iBottomActive = i
                        Exit For
                    End If
                Next i

            Else


                For i = layerTop To LayerBottom
                    If MyW.SpRJ(i).R(MyN) > 0 Then
                        iTopActive = i
                        Exit For
                    End If
                Next i

                For i = LayerBottom To layerTop Step -1
                    If MyW.SpRI(i).R(MyN) > 0 Then
                        iBottomActive = i
                        Exit For
                    End If
                Next i


            End If

            'check if the entire layer is inactive 
            If iTopActive = layerTop And iBottomActive = LayerBottom Then
                Dim ISACTIVELyr As Boolean = False
                For i = layerTop To LayerBottom

                    If currentside <= 0 Then
                        If MyW.SpLJ(i).R(MyN) > 0 Or MyW.SpLI(i).R(MyN) > 0 Then
                            ISACTIVELyr = True
                            Exit For
                        End If
                    Else
                        If MyW.SpRJ(i).R(MyN) > 0 Or MyW.SpRI(i).R(MyN) > 0 Then
                            ISACTIVELyr = True
                            Exit For
                        End If
                    End If
                Next i

                If ISACTIVELyr = False Then

                    'exit here if the entire layer is inactive 
                    Exit Sub
                End If

            End If

            ' Collect unique spring locations ONLY WITHIN THIS LAYER with their pressure values
            Dim CL2 As New List(Of Double)
            Dim PL2 As New List(Of Double)

            ' Add the topmost spring of this layer
            If currentside <= 0 Then
                PL2.Add(MyW.SpLJ(iTopActive).Sa(MyN))
                CL2.Add(MyW.RES.EL(iTopActive))

                ' Add only NEW springs within this layer (skip duplicates)
                For i = iTopActive + 1 To iBottomActive - 1
                    If MyW.SpLI(i).Sa(MyN) <> MyW.SpLJ(i).Sa(MyN) Then
                        CL2.Add(MyW.RES.EL(i))
                        PL2.Add(0.5 * (MyW.SpLI(i).Sa(MyN) + MyW.SpLJ(i).Sa(MyN)))
                    End If
                Next i

                ' Add the bottommost spring of this layer
                PL2.Add(MyW.SpLI(iBottomActive).Sa(MyN))
                CL2.Add(MyW.RES.EL(iBottomActive))

                ' Now interpolate for ALL springs within this layer
                For i = iTopActive To iBottomActive
                    Dim targetElevation As Double = MyW.RES.EL(i)
                    Dim interpolatedPressure As Double = InterpolateFromControlPoints(targetElevation, CL2, PL2)

                    ' Handle top spring
                    If i = iTopActive Then
                        MyW.SpLJ(i).R(MyN) = interpolatedPressure
                        MyW.SpLJ(i).Sa(MyN) = interpolatedPressure
                    ElseIf i = iBottomActive Then
                        MyW.SpLI(i).R(MyN) = interpolatedPressure
                        MyW.SpLI(i).Sa(MyN) = interpolatedPressure
                    Else
                        ' Interior springs (shared nodes)
                        MyW.SpLI(i).R(MyN) = interpolatedPressure
                        MyW.SpLJ(i).R(MyN) = interpolatedPressure
                        MyW.SpLI(i).Sa(MyN) = interpolatedPressure
                        MyW.SpLJ(i).Sa(MyN) = interpolatedPressure
                    End If
                Next i

            Else

                ' Add the topmost spring of this layer
                PL2.Add(MyW.SpRJ(iTopActive).Sa(MyN))
                CL2.Add(MyW.RES.EL(iTopActive))

                ' Add only NEW springs within this layer (skip duplicates)
                For i = iTopActive + 1 To iBottomActive - 1
                    If MyW.SpRI(i).Sa(MyN) <> MyW.SpRJ(i).Sa(MyN) Then
                        CL2.Add(MyW.RES.EL(i))
                        PL2.Add(0.5 * (MyW.SpRI(i).Sa(MyN) + MyW.SpRJ(i).Sa(MyN)))
                    End If
                Next i

                ' Add the bottommost spring of this layer
                PL2.Add(MyW.SpRI(iBottomActive).Sa(MyN))
                CL2.Add(MyW.RES.EL(iBottomActive))

                ' Now interpolate for ALL springs within this layer
                For i = iTopActive To iBottomActive
                    Dim targetElevation As Double = MyW.RES.EL(i)
                    Dim interpolatedPressure As Double = InterpolateFromControlPoints(targetElevation, CL2, PL2)

                    ' Handle top spring
                    If i = iTopActive Then
                        MyW.SpRJ(i).R(MyN) = interpolatedPressure
                        MyW.SpRJ(i).Sa(MyN) = interpolatedPressure
                    ElseIf i = iBottomActive Then
                        MyW.SpRI(i).R(MyN) = interpolatedPressure
                        MyW.SpRI(i).Sa(MyN) = interpolatedPressure
                    Else
                        ' Interior springs (shared nodes)
                        MyW.SpRI(i).R(MyN) = interpolatedPressure
                        MyW.SpRJ(i).R(MyN) = interpolatedPressure
                        MyW.SpRI(i).Sa(MyN) = interpolatedPressure
                        MyW.SpRJ(i).Sa(MyN) = interpolatedPressure
                    End If
                Next i

            End If


        End Sub


        ''' <summary>
        ''' Enhanced control point interpolation with better geometry handling
        ''' </summary>
        Private Function InterpolateFromControlPoints(ByRef targetElevation As Double,
                                         ByRef elevations As List(Of Double),
                                         ByRef pressures As List(Of Double)) As Double

            ' No points give 0, and a single point gives its pressure at every elevation.
            If elevations.Count = 0 Then Return 0
            If elevations.Count = 1 Then Return pressures(0)

            ' Find interpolation points
            For i = 0 To elevations.Count - 2
                Dim elev1 = elevations(i)
                Dim elev2 = elevations(i + 1)
                Dim press1 = pressures(i)
                Dim press2 = pressures(i + 1)

                ' The bracket test accepts either order, so the list may run up or down. The first
                ' matching segment wins, so a target on a shared point uses the earlier segment.
                ' Example: elevations 10 and 8 with pressures 20 and 40 give 25 at 9.5.
                If (targetElevation <= elev1 And targetElevation >= elev2) Or
                       (targetElevation >= elev1 And targetElevation <= elev2) Then

                    ' Segments shorter than 0.001 return the mean of their ends instead of
                    ' dividing by a near-zero span.
                    If Math.Abs(elev1 - elev2) < 0.001 Then
                        ' Avoid division by zero - return average pressure
                        Return (press1 + press2) / 2
                    End If
                    Dim factor = (targetElevation - elev1) / (elev2 - elev1)
                    Return press1 + factor * (press2 - press1)
                End If
            Next

            ' Handle case where target is outside the range
            If targetElevation > elevations(0) Then

                ' Outside the range the nearest end value is held. This assumes element 0 is the
                ' highest elevation, as the callers add points top-down.
                Return pressures(0)
            Else
                Return pressures(elevations.Count - 1)
            End If

        End Function

        ''' <summary>
        ''' Enhanced pressure adjustment with broad-mapping linear interpolation approach
        ''' </summary>
        ''' 
        Private Sub AdjustPressuresOnWallEnhancedSingleLayer(ByRef MyN As Integer,
                                              ByRef MyW As WallResults, ByRef iTOP As Integer, ByRef MySide As Integer, ByRef IsActiveB As Boolean)


            Dim iBottom = MyW.RES.EL.GetUpperBound(0)

            ' An upper bound below 2 means fewer than three nodes, which is too few for the
            ' three-node smoothing stencils.
            If iBottom < 2 Then
                Exit Sub
            End If

            Dim sidesToProcess() As Integer
            ' Side 0 smooths the left side and then the right, each with its own starting thrust.
            If MySide = 0 Then
                sidesToProcess = {-1, 1}
            Else
                sidesToProcess = {MySide}
            End If

            ' A negative top index is clamped to the first node.
            Dim topNode As Integer = Math.Max(0, iTOP)
            Dim bottomNode As Integer = iBottom

            For i = 0 To sidesToProcess.Length - 1

                Dim currentside As Integer = sidesToProcess(i)

                Call ApplyFinalIterativeSmoothing(MyN, MyW, currentside, topNode, bottomNode, IsActiveB)
            Next

        End Sub


        ''' <summary>
        ''' Smooths one side, then rescales to the starting thrust whenever a pass moves it by more
        ''' than 2%.
        ''' </summary>
        Private Sub ApplyFinalIterativeSmoothing(ByRef MyN As Integer,
                                                ByRef MyW As WallResults,
                                                ByRef currentSide As Integer,
                                                ByRef topNode As Integer,
                                                ByRef bottomNode As Integer,
                                                ByRef IsActiveB As Boolean)

            ' Calculate the current wall thrust
            Dim wallThrust As Double = CalculateWallThrust(MyN, MyW, currentSide, topNode, bottomNode)

            ' Prepare all critical elevations for MyCFS layer boundary smoothing
            Dim criticalElevations() As Double = GetAllMyCFSCriticalElevations()

            ' Iteratively smooth until force stabilizes or max iterations reached
            Dim maxIterations As Integer = 3  ' Fewer iterations needed with refined strengths
            ' The loop exits only when the thrust change is at or under 2% and the oscillation
            ' measure has dropped at least 15% from its value before the first pass. Otherwise all
            ' three passes run.
            Dim stabilityThreshold As Double = 0.02  ' 2% change threshold
            Dim oscillationReductionTarget As Double = 0.15  ' Target 15% reduction in oscillation

            ' Calculate initial oscillation level
            Dim initialOscillation As Double = MeasureOscillationLevel(MyW, currentSide, topNode, bottomNode, MyN)

            For iteration As Integer = 1 To maxIterations
                ' Apply layer-aware smoothing with MyCFS boundary preservation
                ApplyMyCFSLayerAwareSmoothing(MyN, MyW, currentSide, topNode, bottomNode,
                                             IsActiveB, iteration, criticalElevations)

                ' Measure new wall thrust
                Dim newWallThrust As Double = CalculateWallThrust(MyN, MyW, currentSide, topNode, bottomNode)

                ' Calculate thrust change percentage
                Dim thrustChange As Double = Math.Abs(newWallThrust - wallThrust) / wallThrust

                ' The change is always measured against the thrust from before the first pass, not
                ' the previous pass, so any rescale pulls back to the same total instead of
                ' letting drift build up. It is taken before the rescale, so the exit test below
                ' sees the unscaled change.
                If thrustChange > stabilityThreshold Then
                    ' Apply gentle renormalization
                    Dim scalingFactor As Double = wallThrust / newWallThrust
                    ' Multiplies R and Sp on both halves of every node by the ratio of starting to
                    ' current thrust, which returns the trapezoidal thrust to its starting value.
                    Call ApplyThrustScaling(MyN, MyW, currentSide, topNode, bottomNode, scalingFactor)
                End If

                ' Check for convergence: force stability AND sufficient oscillation reduction
                Dim finalOscillation As Double = MeasureOscillationLevel(MyW, currentSide, topNode, bottomNode, MyN)
                ' The measure divides each deviation by its local average, so the uniform rescale
                ' just above leaves it unchanged and only the smoothing moves it. Example: an
                ' initial level of 0.20 and a final level of 0.16 give a reduction of 0.20, which
                ' meets the 0.15 target.
                Dim oscillationReduction As Double = (initialOscillation - finalOscillation) / initialOscillation


                If thrustChange <= stabilityThreshold And
                           oscillationReduction >= oscillationReductionTarget Then
                    ' Both criteria met - stop iterating
                    Exit For
                End If

            Next

        End Sub

        ''' <summary>
        ''' Get all critical elevations from MyCFS for boundary preservation
        ''' </summary>
        Private Function GetAllMyCFSCriticalElevations() As Double()
            ' Returns the base Y of every search, sorted ascending. An empty MyCFS gives an empty
            ' array.
            Dim upperBound = MyCFS.GetUpperBound(0)
            Dim elevationList As New List(Of Double)

            For i = 0 To upperBound
                elevationList.Add(MyCFS(i).PTbase.Y)
            Next

            elevationList.Sort()
            Return elevationList.ToArray

        End Function

        ''' <summary>
        ''' Apply layer-aware smoothing that preserves MyCFS critical boundaries
        ''' </summary>
        Private Sub ApplyMyCFSLayerAwareSmoothing(ByRef MyN As Integer,
                                                 ByRef MyW As WallResults,
                                                 ByRef currentSide As Integer,
                                                 ByRef topNode As Integer,
                                                 ByRef bottomNode As Integer,
                                                 ByRef IsActiveB As Boolean,
                                                 ByRef iteration As Integer,
                                                 ByRef criticalElevations() As Double)

            ' Identify all soil index ranges within the adjustment zone
            Dim soilIndexRanges As New List(Of Integer()) ' Each entry: [startIndex, endIndex]
            IdentifySoilIndexRanges(MyN, MyW, currentSide, topNode, bottomNode, soilIndexRanges)

            ' Apply layer-aware smoothing for each soil index range
            ' Use stronger smoothing in early iterations, gentler in later iterations
            Dim baseSmoothingStrength As Double
            ' Strength falls with each pass and is lower when IsActiveB is set. A strength of 0.4
            ' moves a node 40% of the way to its neighbour average.
            Select Case iteration
                Case 1
                    baseSmoothingStrength = If(IsActiveB, 0.3, 0.4)  ' Conservative strength
                Case 2
                    baseSmoothingStrength = If(IsActiveB, 0.2, 0.3)  ' Gentler strength
                Case Else
                    baseSmoothingStrength = If(IsActiveB, 0.1, 0.2)  ' Gentlest strength
            End Select

            For Each rangeItem In soilIndexRanges
                Dim startIdx As Integer = rangeItem(0)
                Dim endIdx As Integer = rangeItem(1)

                ' Only smooth if the layer has enough nodes
                If endIdx - startIdx >= 2 Then
                    ' At least three nodes are needed because the neighbour blend uses both
                    ' neighbours of each interior node.
                    ApplyLayerAwareMyCFSSmoothing(MyN, MyW, currentSide, startIdx, endIdx,
                                                     baseSmoothingStrength, criticalElevations)
                End If
            Next

        End Sub

        Private Sub ApplyLayerAwareMyCFSSmoothing(ByRef MyN As Integer,
                                                 ByRef MyW As WallResults,
                                                 ByRef currentSide As Integer,
                                                 ByRef startIdx As Integer,
                                                 ByRef endIdx As Integer,
                                                 ByRef smoothingIntensity As Double,
                                                 ByRef criticalElevations() As Double)

            ' Create working arrays for pressure values and soil indices
            Dim nodeCount As Integer = endIdx - startIdx + 1
            Dim originalPressures(nodeCount - 1) As Double
            Dim smoothedPressures(nodeCount - 1) As Double
            Dim soilIndices(nodeCount - 1) As Integer    ' Soil property indices

            ' Extract pressure and property data
            For i = startIdx To endIdx
                Dim arrayIndex As Integer = i - startIdx

                ' Get soil index for current node
                Select Case currentSide
                    Case -1
                        soilIndices(arrayIndex) = MyW.SpLI(i).SoilIndex(MyN)
                    Case 1
                        soilIndices(arrayIndex) = MyW.SpRI(i).SoilIndex(MyN)
                End Select

                Select Case currentSide
                    Case -1
                        If i = startIdx Then
                            originalPressures(arrayIndex) = MyW.SpLJ(i).R(MyN)
                        ElseIf i = endIdx Then
                            originalPressures(arrayIndex) = MyW.SpLI(i).R(MyN)
                        Else
                            originalPressures(arrayIndex) = (MyW.SpLI(i).R(MyN) + MyW.SpLJ(i).R(MyN)) / 2  'middle point
                        End If

                    Case 1
                        If i = startIdx Then
                            originalPressures(arrayIndex) = MyW.SpRJ(i).R(MyN)
                        ElseIf i = endIdx Then
                            originalPressures(arrayIndex) = MyW.SpRI(i).R(MyN)
                        Else
                            originalPressures(arrayIndex) = (MyW.SpRI(i).R(MyN) + MyW.SpRJ(i).R(MyN)) / 2  'middle point
                        End If
                End Select

            Next

            ' The copy leaves the ends, and nodes next to a soil change, at their starting values,
            ' since Step 1 skips them.
            Array.Copy(originalPressures, smoothedPressures, nodeCount)

            ' Step 1: Blend each node toward the average of its neighbours, only within the same soil
            For i = 1 To nodeCount - 2
                If soilIndices(i - 1) = soilIndices(i) AndAlso soilIndices(i) = soilIndices(i + 1) Then
                    ' Reads only originalPressures, so every node blends with unsmoothed
                    ' neighbours and the result does not depend on loop order. Example: intensity
                    ' 0.4 and a pressure of 10 between 20 and 30 give 0.6×10 + 0.4×25 = 16.
                    smoothedPressures(i) = (1 - smoothingIntensity) * originalPressures(i) + smoothingIntensity * 0.5 * (originalPressures(i - 1) + originalPressures(i + 1))
                End If
            Next

            ' Failure zone limits with a 0.5 m margin around the critical elevations
            Dim broadenedFailureZoneTop As Double = criticalElevations(criticalElevations.Length - 1) + 0.5
            Dim broadenedFailureZoneBottom As Double = criticalElevations(0) - 0.5

            ' Step 2: Limit the pressures against the node below (process from bottom up)
            For i = nodeCount - 2 To 0 Step -1
                ' Runs bottom-up, so each node is compared with the node below after that node has
                ' already been limited. Inside the failure zone the cap cascades upward: 100 below
                ' gives at most 99.8, then 99.6004, and so on.
                Dim globalNodeIndex As Integer = startIdx + i
                Dim currentElevation As Double = MyW.RES.EL(globalNodeIndex)
                Dim isInFailureZone As Boolean = currentElevation <= broadenedFailureZoneTop And currentElevation >= broadenedFailureZoneBottom
                Dim isSameSoil As Boolean = soilIndices(i) = soilIndices(i + 1)

                If isInFailureZone And isSameSoil Then
                    ' Within the failure zone the pressure may not exceed the node below
                    If smoothedPressures(i) > smoothedPressures(i + 1) Then
                        smoothedPressures(i) = smoothedPressures(i + 1) * 0.998
                    End If
                ElseIf isInFailureZone And Not isSameSoil Then
                    ' Keep the step at a soil boundary
                ElseIf Not isInFailureZone And isSameSoil Then
                    ' Outside the failure zone only large steps are reduced
                    If smoothedPressures(i) > smoothedPressures(i + 1) * 1.25 Then
                        ' Only steps above 1.25 times the node below are touched, and they move
                        ' only 20% of the way toward 1.15 times it. Example: 140 over 100 gives
                        ' 0.2×115 + 0.8×140 = 135.
                        Dim targetPressure As Double = smoothedPressures(i + 1) * 1.15
                        Dim blendFactor As Double = 0.2
                        smoothedPressures(i) = blendFactor * targetPressure + (1 - blendFactor) * smoothedPressures(i)
                    End If
                End If
            Next

            ' Step 3: Final vertical stress bounds application
            For i As Integer = 0 To nodeCount - 1
                Dim globalNodeIndex As Integer = startIdx + i
                Dim currentElevation As Double = MyW.RES.EL(globalNodeIndex)

                Dim minPressure As Double
                Select Case currentSide
                    Case -1
                        minPressure = MyW.SvL(globalNodeIndex, MyN)
                    Case 1
                        minPressure = MyW.SvR(globalNodeIndex, MyN)
                End Select

                Dim boundPressure As Double

                ' Apply enhanced bounds based on failure zone
                If currentElevation <= broadenedFailureZoneTop And currentElevation >= broadenedFailureZoneBottom Then
                    ' This is a floor, not a cap. Math.Max can raise a pressure, and because it
                    ' runs after Step 2 it may undo the downward limit set there. Example: a
                    ' vertical stress of 40 gives 3.5×40 + 120 = 260 inside the zone and 2×40 + 60
                    ' = 140 outside.
                    boundPressure = 3.5 * minPressure + 120
                Else
                    boundPressure = 2 * minPressure + 60
                End If

                ' IMPORTANT: Wall shouldn't get weaker during iterations - only stronger!
                smoothedPressures(i) = Math.Max(smoothedPressures(i), boundPressure)

            Next

            ' Apply smoothed pressures back to springs
            For i = startIdx To endIdx

                Dim smoothedPressure As Double = smoothedPressures(i - startIdx)


                Select Case currentSide
                    Case -1
                        ' Apply smoothed pressures back to left springs
                        MyW.SpLI(i).R(MyN) = smoothedPressure
                        MyW.SpLJ(i).R(MyN) = smoothedPressure
                        MyW.SpLI(i).Sp(MyN) = smoothedPressure
                        MyW.SpLJ(i).Sp(MyN) = smoothedPressure
                    Case 1
                        MyW.SpRI(i).R(MyN) = smoothedPressure
                        MyW.SpRJ(i).R(MyN) = smoothedPressure
                        MyW.SpRI(i).Sp(MyN) = smoothedPressure
                        MyW.SpRJ(i).Sp(MyN) = smoothedPressure
                End Select


            Next


        End Sub


        ''' <summary>
        ''' Calculate total wall thrust for convergence monitoring
        ''' </summary>
        Private Function CalculateWallThrust(ByRef MyN As Integer,
                           ByRef MyW As WallResults,
                           ByRef currentSide As Integer,
                           ByRef topNode As Integer,
                           ByRef bottomNode As Integer) As Double

            Dim totalThrust As Double = 0.0

            For i = topNode To bottomNode - 1
                Dim heightDiff = MyW.RES.EL(i) - MyW.RES.EL(i + 1)
                Dim pressure1 As Double, pressure2 As Double

                Select Case currentSide
                    Case -1
                        pressure1 = MyW.SpLI(i).R(MyN)
                        pressure2 = MyW.SpLI(i + 1).R(MyN)
                    Case 1
                        pressure1 = MyW.SpRI(i).R(MyN)
                        pressure2 = MyW.SpRI(i + 1).R(MyN)
                End Select

                Dim avgPressure = 0.5 * (pressure1 + pressure2)
                totalThrust += avgPressure * heightDiff
            Next

            Return totalThrust

        End Function

        ''' <summary>
        ''' Apply gentle thrust scaling for fine renormalization
        ''' </summary>
        Private Sub ApplyThrustScaling(ByRef MyN As Integer,
                                 ByRef MyW As WallResults,
                                 ByRef currentSide As Integer,
                                 ByRef topNode As Integer,
                                 ByRef bottomNode As Integer,
                                 ByRef scalingFactor As Double)

            ' Sa is left untouched, and the loop includes bottomNode, one node more than the
            ' thrust sum spans.
            For i = topNode To bottomNode
                Select Case currentSide
                    Case -1
                        MyW.SpLI(i).R(MyN) *= scalingFactor
                        MyW.SpLJ(i).R(MyN) *= scalingFactor
                        MyW.SpLI(i).Sp(MyN) *= scalingFactor
                        MyW.SpLJ(i).Sp(MyN) *= scalingFactor
                    Case 1
                        MyW.SpRI(i).R(MyN) *= scalingFactor
                        MyW.SpRJ(i).R(MyN) *= scalingFactor
                        MyW.SpRI(i).Sp(MyN) *= scalingFactor
                        MyW.SpRJ(i).Sp(MyN) *= scalingFactor
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Measure oscillation level in pressure profile for convergence monitoring
        ''' </summary>
        Private Function MeasureOscillationLevel(ByRef MyW As WallResults,
                                                ByRef currentSide As Integer,
                                                ByRef topNode As Integer,
                                                ByRef bottomNode As Integer,
                                                ByRef MyN As Integer) As Double
            Dim totalOscillation As Double = 0.0
            Dim nodeCount As Integer = 0

            ' Only strict peaks and valleys add to the sum, but every interior node counts in the
            ' divisor, so the result is an average over all of them. Example: 10, 20, 10 adds |20
            ' − 10| / 10 = 1.
            For i = topNode + 1 To bottomNode - 1
                Dim pressure1 As Double, pressure2 As Double, pressure3 As Double
                Select Case currentSide
                    Case -1
                        pressure1 = MyW.SpLI(i - 1).R(MyN) ' Using SpLI assuming it holds pressures for left wall
                        pressure2 = MyW.SpLI(i).R(MyN)
                        pressure3 = MyW.SpLI(i + 1).R(MyN)
                    Case 1
                        pressure1 = MyW.SpRI(i - 1).R(MyN)
                        pressure2 = MyW.SpRI(i).R(MyN)
                        pressure3 = MyW.SpRI(i + 1).R(MyN)
                End Select

                ' Measure oscillation as deviation from local trend
                If (pressure2 > pressure1 And pressure2 > pressure3) Or
                   (pressure2 < pressure1 And pressure2 < pressure3) Then
                    Dim localAvg = (pressure1 + pressure3) / 2
                    If localAvg > 0 Then  ' Avoid division by zero
                        totalOscillation += Math.Abs(pressure2 - localAvg) / localAvg
                    End If
                End If
                nodeCount += 1
            Next

            Return If(nodeCount > 0, totalOscillation / nodeCount, 0.0)
        End Function

        ''' <summary>
        ''' Identify soil index ranges for layer-aware MyCFS boundary preservation
        ''' </summary>
        Private Sub IdentifySoilIndexRanges(ByRef MyN As Integer,
                                           ByRef MyW As WallResults,
                                           ByRef currentSide As Integer,
                                           ByRef topNode As Integer,
                                           ByRef bottomNode As Integer,
                                           ByRef ranges As List(Of Integer()))

            ' Start from bottom and work up
            Dim currentSoilIndex As Integer
            ' Walks up from bottomNode and closes a range each time the soil index changes. Ranges
            ' come out bottom-first and share no node. For indices A, A, B, B, B at nodes 0 to 4,
            ' the result is {2, 4} then {0, 1}.
            Dim currentBottom As Integer = bottomNode

            ' Get bottom soil index
            Select Case currentSide
                Case -1
                    currentSoilIndex = MyW.SpLI(bottomNode).SoilIndex(MyN)
                Case 1
                    currentSoilIndex = MyW.SpRI(bottomNode).SoilIndex(MyN)
            End Select

            ' Trace upward to find layer boundaries
            For i = bottomNode - 1 To topNode Step -1
                Dim nodeSoilIndex As Integer
                Select Case currentSide
                    Case -1
                        nodeSoilIndex = MyW.SpLI(i).SoilIndex(MyN)
                    Case 1
                        nodeSoilIndex = MyW.SpRI(i).SoilIndex(MyN)
                End Select

                ' If soil index changed, we found a layer boundary
                If nodeSoilIndex <> currentSoilIndex Then
                    ' Add the completed layer range
                    ranges.Add({i + 1, currentBottom})
                    ' Start new layer tracking
                    currentBottom = i
                    currentSoilIndex = nodeSoilIndex
                End If
            Next

            ' Add the top-most layer range
            ranges.Add({topNode, currentBottom})

        End Sub

        ''' <summary>
        ''' Apply polynomial trendline smoothing with strategic exponential weighting
        ''' </summary>
        Private Sub ApplyPolynomialTrendline(ByRef MyN As Integer,
                                            ByRef MyW As WallResults,
                                            ByRef currentSide As Integer,
                                            ByRef startIdx As Integer,
                                            ByRef endIdx As Integer,
                                            ByRef IsActiveB As Boolean)

            ' Extract data for this soil layer
            Dim nodeCount As Integer = endIdx - startIdx + 1
            Dim elevations(nodeCount - 1) As Double
            Dim originalPressures(nodeCount - 1) As Double
            Dim smoothedPressures(nodeCount - 1) As Double
            Dim physicalBounds(nodeCount - 1) As Double
            Dim soilIndices(nodeCount - 1) As Integer
            Dim VerticalPressure(nodeCount - 1) As Double

            ' Populate arrays (avoid Try statements for performance)
            For i = startIdx To endIdx
                Dim arrayIndex As Integer = i - startIdx
                elevations(arrayIndex) = MyW.RES.EL(i)

                ' Get soil index for current side
                Select Case currentSide
                    Case -1
                        soilIndices(arrayIndex) = MyW.SpLI(i).SoilIndex(MyN)
                        VerticalPressure(arrayIndex) = MyW.SvL(i, MyN)
                        If i = startIdx Then
                            originalPressures(arrayIndex) = MyW.SpLJ(i).R(MyN) 'include dewatering forces
                        ElseIf i = endIdx Then
                            originalPressures(arrayIndex) = MyW.SpLI(i).R(MyN)
                        Else
                            originalPressures(arrayIndex) = 0.5 * (MyW.SpLI(i).R(MyN) + MyW.SpLJ(i).R(MyN))
                        End If
                    Case 1
                        soilIndices(arrayIndex) = MyW.SpRI(i).SoilIndex(MyN)
                        VerticalPressure(arrayIndex) = MyW.SvR(i, MyN)
                        If i = startIdx Then
                            originalPressures(arrayIndex) = MyW.SpRJ(i).R(MyN)
                        ElseIf i = endIdx Then
                            originalPressures(arrayIndex) = MyW.SpRI(i).R(MyN)
                        Else
                            originalPressures(arrayIndex) = 0.5 * (MyW.SpRI(i).R(MyN) + MyW.SpRJ(i).R(MyN))
                        End If
                End Select
            Next

            ' Calculate physical bounds for this layer
            'Setting bonds for each unique layer

            For i = 0 To nodeCount - 1

                ' The lower limit is 3 times the vertical stress plus 112, and the upper limit is
                ' 8 times it plus 208. The bound is twice the starting pressure, kept between
                ' them. Example: stress 50 and pressure 200 give max(262, min(608, 400)) = 400.
                Dim physicalBoundUP As Double = 3 * VerticalPressure(i) + 160 * 0.7


                Dim physicalBoundLO As Double = 8 * VerticalPressure(i) + 160 * 1.3

                physicalBounds(i) = Math.Max(physicalBoundUP, Math.Min(physicalBoundLO, originalPressures(i) * 2)) 'let the max pressure set the taper,'force the wall to be at least as big as the top 

            Next

            ' Apply smoothing with physical bounds AND soil discontinuity protection
            ApplyMonotonicSmoothingWithinLayer(originalPressures, smoothedPressures, physicalBounds, soilIndices)


            ' Blend weighting between the original and the smoothed pressures
            Dim weightingExponent As Double
            If IsActiveB Then
                weightingExponent = 0.5
            Else
                weightingExponent = 0.3
            End If

            ' Apply final blending and bounds enforcement
            For i = startIdx To endIdx
                Dim pressureWeighted As Double = originalPressures(i - startIdx)
                Dim presssureAtThrustDepth As Double = smoothedPressures(i - startIdx)

                ' The weight is the share kept from the starting pressure: 0.5 with IsActiveB and
                ' 0.3 without. Example: start 100, smoothed 80 and weight 0.3 give 86. The result
                ' is then held between 0 and the bound.
                Dim finalPressure As Double = weightingExponent * pressureWeighted + (1.0 - weightingExponent) * presssureAtThrustDepth

                'enforce boundns
                finalPressure = Math.Max(0, Math.Min(finalPressure, physicalBounds(i - startIdx)))

                ' Apply back to springs
                Select Case currentSide
                    Case -1
                        MyW.SpLI(i).R(MyN) = finalPressure
                        MyW.SpLJ(i).R(MyN) = finalPressure
                        MyW.SpLI(i).Sp(MyN) = finalPressure
                        MyW.SpLJ(i).Sp(MyN) = finalPressure
                    Case 1
                        MyW.SpRI(i).R(MyN) = finalPressure
                        MyW.SpRJ(i).R(MyN) = finalPressure
                        MyW.SpRI(i).Sp(MyN) = finalPressure
                        MyW.SpRJ(i).Sp(MyN) = finalPressure
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Apply smoothing with physical bounds within a single soil layer (enhanced with montonic tapering between layers) 
        ''' </summary>
        Private Sub ApplyMonotonicSmoothingWithinLayer(ByRef originalPressures() As Double,
                                                    ByRef smoothedPressures() As Double,
                                                    ByRef physicalBounds() As Double,
                                                    ByRef soilIndices() As Integer)

            ' Apply smoothing with physical bounds
            Dim nodeCount As Integer = originalPressures.Length
            ' smoothedPressures must already hold at least as many entries as originalPressures.
            Array.Copy(originalPressures, smoothedPressures, nodeCount)

            ' Step 1: Apply smoothing to create smooth curve
            For i = 1 To nodeCount - 2
                ' Check if this node and its neighbors are all within the same soil layer
                If soilIndices(i - 1) = soilIndices(i) AndAlso soilIndices(i) = soilIndices(i + 1) Then
                    ' Safe to smooth - all three nodes are in same soil layer
                    Dim smoothed As Double = 0.25 * smoothedPressures(i - 1) +
                                            0.5 * smoothedPressures(i) +
                                            0.25 * smoothedPressures(i + 1)
                    ' Unlike the neighbour blend in ApplyLayerAwareMyCFSSmoothing, this reads
                    ' smoothedPressures in place, so node i-1 is already smoothed when node i is
                    ' computed. Example: 10, 20, 40 gives 0.25×10 + 0.5×20 + 0.25×40 = 22.5 for
                    ' the middle node.
                    smoothedPressures(i) = smoothed
                End If
                ' If soil boundary is crossed, leave the node unchanged (no smoothing)
            Next

            ' Step 2: Ensure current pressures do not exceed downslope pressures (process from bottom up)
            For i = nodeCount - 2 To 0 Step -1
                ' Check if current node and next (downslope) node are in same soil layer
                If soilIndices(i) = soilIndices(i + 1) Then
                    ' Safe to enforce decreasing pressure
                    If smoothedPressures(i) > smoothedPressures(i + 1) Then
                        ' Processed bottom-up, so each cap uses the already capped node below.
                        ' After this step, pressure within one soil falls by at least 2% per node
                        ' going up.
                        Dim decreasingTarget As Double = 0.98 ' Reduce current to slightly less than downslope
                        smoothedPressures(i) = smoothedPressures(i + 1) * decreasingTarget
                    End If
                End If
            Next

            ' Step 3: Fix inconsistent curvature within same soil layer
            For i = 1 To nodeCount - 2
                ' Check if this node and its neighbors are all within the same soil layer
                If soilIndices(i - 1) = soilIndices(i) AndAlso soilIndices(i) = soilIndices(i + 1) Then
                    ' Check if current node forms a peak or valley
                    Dim isPeak As Boolean = smoothedPressures(i) > smoothedPressures(i - 1) AndAlso
                                           smoothedPressures(i) > smoothedPressures(i + 1)
                    Dim isValley As Boolean = smoothedPressures(i) < smoothedPressures(i - 1) AndAlso
                                             smoothedPressures(i) < smoothedPressures(i + 1)

                    ' Runs top-down in place, so a node changed here is used as the upper
                    ' neighbour of the next.
                    If isPeak OrElse isValley Then
                        ' Cap the extreme to neighbor average
                        smoothedPressures(i) = (smoothedPressures(i - 1) + smoothedPressures(i + 1)) * 0.5
                    End If
                End If
                ' Skip this node if it has different soil indexes from neighbors
            Next

            ' Step 4: Final bounds enforcement - no node exceeds its physical bound and none is negative
            For i = 0 To nodeCount - 1
                ' Negative values become 0, and values above the bound become the bound.
                smoothedPressures(i) = Math.Max(0.0, Math.Min(smoothedPressures(i), physicalBounds(i)))
            Next

        End Sub

        ''' <summary>
        ''' IsCalculated is reset on entry and set only after the last step, so an early exit for a
        ''' wall of no height leaves it False.
        ''' </summary>
        Public Sub AnalyzeWallThrustsPassive(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef RS_SIDE As Integer,
                                             ByRef ST As Stage, ByRef DS As DesignSection, ByRef MyB As Boring,
                                             ByRef MySoils As List(Of Soil), ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew,
                                             ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean,
                                             ByRef OptUseEQK As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)

            ' Identify the top and bottom of each wall.


            Me.IsCalculated = False

            ' Handle surface elevation differently based on RS_SIDE
            Dim Surf_EL As Double 'Identifies beginning of calculation for the wall top CLevel

            If RS_SIDE <= 0 Then

                ' The left side takes the last SurfaceL point and the right side the first
                ' SurfaceR point. On the right, that point's X also replaces the wall X.
                Surf_EL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y

            Else

                Surf_EL = ST.SurfaceR(0).Y

            End If

            Dim iWallTopActive As Integer = Find_iAtEL(MyW, ST.WallTopActive)
            Dim iWallBottomActive As Integer = Find_iAtEL(MyW, ST.WallBottomActive)
            ' Indices grow downward, so the Max below keeps the lower of wall top and ground
            ' surface, matching TopActiveEL.
            Dim iSurf_EL As Integer = Find_iAtEL(MyW, Surf_EL)

            ' Choose the more restrictive of the two top indices
            iWallTopActive = Math.Max(iWallTopActive, iSurf_EL)

            ' Is there no wall in this height?
            If (MyW.RES.EL(iWallTopActive) - MyW.RES.EL(iWallBottomActive)) <= 0 Then
                ' Exits when the active wall has no height.
                Exit Sub
            End If

            ' Create a boring to analyze.
            Dim MyDSseg As New Boring(True, False)

            Dim XWall As Double = MyW.RES.x

            If RS_SIDE > 0 Then

                XWall = ST.SurfaceR(0).X

            End If

            ' Dimension a boring, which could come from custom line
            ' mode or a dedicated boring.
            If DS.UseCustomLineMode Then

                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, XWall, DS, MyDSseg, MySoils, P3)

            Else

                MyB.CopyTo(MyDSseg, False, False)

            End If

            ' It is possible that one or both end of the wall is
            ' not in a soil layer(do those soils not exist?).
            ' In that case, the wall span above or below can be specified.
            ' Need to set up an active soil layer.
            ' Add layers for the active and passive zones.
            Dim TopActiveEL As Double = Math.Min(ST.WallTopActive, Surf_EL)
            Dim LayerElevations() As Double = Nothing
            Call SplitLayerElevationsInActiveWall(TopActiveEL, ST.WallBottomActive, LayerElevations, MyDSseg, True)

            'Make sure none of the layers are equal to or within 0.05 m of the DZ 

            CheckElevationSpacings(LayerElevations, DZ, TopActiveEL)

            'Maximum depth of the failure planes

            ResetSearchSurfaces(LayerElevations, TopActiveEL, RS_SIDE, XWall, DS.ProjectInfo)

            'Get Maximum SVE
            If Is3D Then
                Me.SVEmaxLIM3D = MaxLimitingSVE3D_Passive(MyW, ST, MyN)
            End If

            Call AnalyzeCriticalSurfacesPassive(MyN, DS, MyDSseg, MySoils, TXT_Up, MyFRM, OptAllowTensionCrack, OptRefreshForm, RS_SIDE, OptUseEQK, P3, Windex)

            '########################################################################################################################
            '---set the lateral earth pressures and calculate the lateral forces

            Call AdjustPassiveWedgeForceForLowerForce(MyN, MyW, iWallTopActive)

            ' Writes Rankine Sa and R on every active spring at MyN for the chosen side, replacing
            ' the values already held there.
            Call SetUpLateralSoilPressuresPassive(MyN, MyW, RS_SIDE, ST)

            'Make sure the springs are not less than the Vertical push
            Call AdjustPressuresOnWall(MyN, MyW, iWallTopActive, RS_SIDE, False)


            ' The switch is read from ST.PassiveCFS, not from this instance's SmoothingMethod
            ' field. The enhanced pass runs after the basic adjustment.
            If ST.PassiveCFS.SmoothingMethod > 0 Then

                Call AdjustPressuresOnWallEnhanced(MyN, MyW, iWallTopActive, RS_SIDE, False, P3, DS, Windex)

            End If

            ' This has been completed.
            Me.IsCalculated = True

        End Sub

        ''' <summary>
        ''' set ranking spring presures
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MyW"></param>
        ''' <param name="MySIDE"></param>
        ''' <param name="ST"></param>
        ''' <remarks></remarks>
        Private Sub SetUpLateralSoilPressuresPassive(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySIDE As Integer, ByRef ST As Stage)

            Dim iWallTopActive As Integer = Find_iAtEL(MyW, ST.WallTopActive)
            Dim iWallBottomActive As Integer = Find_iAtEL(MyW, ST.WallBottomActive)

            ' Add the soil property.
            ' Change 10/12/2011 to include Rankine(RK)

            Select Case MySIDE
                ' Only sides -1 and 1 are handled, so any other side leaves the springs unchanged.
                ' Both halves of a node use that node's vertical stress.
                Case -1
                    For i = 0 To MyW.RES.EL.GetUpperBound(0)

                        SetSpringKpRankine(MyW.SpLI(i), MyN, MyW.SvL(i, MyN))
                        SetSpringKpRankine(MyW.SpLJ(i), MyN, MyW.SvL(i, MyN))

                    Next

                Case 1
                    For i = 0 To MyW.RES.EL.GetUpperBound(0)
                        SetSpringKpRankine(MyW.SpRI(i), MyN, MyW.SvR(i, MyN))
                        SetSpringKpRankine(MyW.SpRJ(i), MyN, MyW.SvR(i, MyN))
                    Next

            End Select

        End Sub


        ''' <summary>
        ''' Set the Rankine passive pressure on an active spring
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetSpringKpRankine(ByRef SP As SoilSpring, ByRef MyN As Integer, ByRef MySVE As Double)

            ' Inactive springs keep their values. Passive pressure is Kp times vertical stress
            ' plus 2c√Kp, floored at 0. Example: Kp 3, stress 50 and c 10 give 150 + 20×1.732 ≈
            ' 184.6.
            If SP.IsActive(MyN) Then

                Dim Kp As Double = Rankine_Kp(SP.Fr(MyN), True)
                SP.Sa(MyN) = Kp * MySVE + 2 * SP.c(MyN) * Math.Sqrt(Kp)
                SP.Sa(MyN) = Math.Max(SP.Sa(MyN), 0)
                SP.R(MyN) = SP.Sa(MyN)

            End If

        End Sub

    End Class

End Module
