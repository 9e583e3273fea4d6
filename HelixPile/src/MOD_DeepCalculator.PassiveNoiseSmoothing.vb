Partial Module MOD_DeepCalculator

#Region "Passive Pressure - Adaptive Layer-Based Smoothing"

    ' Sub #1: Adaptive Layer-Based Smoothing function
    Private Sub ApplyRollingAveragePassiveSprings(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef centerIndex As Integer, ByRef windowSize As Integer)
        ' Apply weighted rolling average centered at given index
        Dim halfWindow As Integer = windowSize \ 2
        ' The window is not clipped: the caller must keep centerIndex - halfWindow at 0 or more
        ' and centerIndex + halfWindow at Nd or less.
        Dim startIdx As Integer = centerIndex - halfWindow
        Dim endIdx As Integer = centerIndex + halfWindow
        Dim totalWeight As Double = 0
        Dim weightedSum As Double = 0

        For i = startIdx To endIdx
            ' Linear weighting (closer to center = more weight)
            Dim distanceFromCenter As Double = Math.Abs(i - centerIndex)
            ' For windowSize 5, halfWindow is 2 and the weights are 1, 2/3 and 1/3. An even size 4
            ' also gives halfWindow 2 and averages five nodes. The edge weight is never zero.
            Dim weight As Double = 1.0 - (distanceFromCenter / (halfWindow + 1))

            Dim pressure As Double
            If R_SIDE = 1 Then
                pressure = MyW.SpRJ(i).Sp(MyN)
            Else
                pressure = MyW.SpLJ(i).Sp(MyN)
            End If

            weightedSum += pressure * weight
            totalWeight += weight
        Next

        ' The center weight is 1, so totalWeight is at least 1.
        Dim smoothedPressure As Double = weightedSum / totalWeight

        ' Apply smoothed pressure
        If R_SIDE = 1 Then
            MyW.SpRJ(centerIndex).Sp(MyN) = smoothedPressure
        Else
            MyW.SpLJ(centerIndex).Sp(MyN) = smoothedPressure
        End If
    End Sub

    ' Sub #2: Passive Pressure - with Adaptive Layer-Based Smoothing
    Public Sub PassiveP_AdaptiveLayerSmoothing(ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef MyW As WallResults)
        ' Adaptive layer-based smoothing to preserve layer boundaries
        ' while smoothing noise within layers

        Dim n As Integer = MyW.Nd()
        ' iStart is the first node whose J-spring pressure is positive. Nodes above it are never
        ' changed by any step.
        Dim iStart As Integer = -1

        ' Find passive zone start
        For i As Integer = 0 To n
            If R_SIDE = 1 AndAlso MyW.SpRJ(i).Sp(MyN) > 0 Then
                iStart = i
                Exit For
            ElseIf R_SIDE <> 1 AndAlso MyW.SpLJ(i).Sp(MyN) > 0 Then
                iStart = i
                Exit For
            End If
        Next

        If iStart = -1 Then Exit Sub

        ' Step 1: Apply layer-based smoothing
        ApplyLayerBasedSmoothing(MyW, MyN, R_SIDE, iStart)

        ' Step 2: Apply special smoothing at layer boundaries
        ApplyBoundarySmoothing(MyW, MyN, R_SIDE, iStart)

        ' Step 3: Apply final light smoothing for cleanup
        ApplyFinalPolish(MyW, MyN, R_SIDE, iStart)

        ' Step 4: Remove any remaining oscillations
        ApplyOscillationRemoval(MyW, MyN, R_SIDE, iStart)

        ' Copy J springs to I springs
        For i As Integer = iStart To n
            If R_SIDE = 1 Then
                If MyW.SpRI(i).SoilIndex(MyN) = MyW.SpRJ(i).SoilIndex(MyN) Then
                    MyW.SpRI(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN)
                Else
                    AdjustJsoilSpringPassivePressureFromI(MyW.SpRI(i), MyN, MyW.SpRJ(i), 1, 1)
                End If
            Else
                If MyW.SpLI(i).SoilIndex(MyN) = MyW.SpLJ(i).SoilIndex(MyN) Then
                    MyW.SpLI(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN)
                Else
                    AdjustJsoilSpringPassivePressureFromI(MyW.SpLI(i), MyN, MyW.SpLJ(i), 1, 1)
                End If
            End If
        Next
    End Sub

    ' Sub #3: Apply layer-based smoothing - with Adaptive Layer-Based Smoothing
    Private Sub ApplyLayerBasedSmoothing(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef iStart As Integer)
        Dim n As Integer = MyW.Nd()

        ' Identify layer boundaries and smooth within each layer
        Dim i As Integer = iStart

        ' Layers are runs of consecutive nodes with the same J-spring soil index. layerEnd is
        ' never below i, so each pass advances.
        While i <= n
            ' Find the extent of current layer
            Dim currentSoilIndex As Integer
            If R_SIDE = 1 Then
                currentSoilIndex = MyW.SpRJ(i).SoilIndex(MyN)
            Else
                currentSoilIndex = MyW.SpLJ(i).SoilIndex(MyN)
            End If

            Dim layerStart As Integer = i
            Dim layerEnd As Integer = i

            ' Find end of current layer
            For j As Integer = i + 1 To n
                Dim checkSoilIndex As Integer
                If R_SIDE = 1 Then
                    checkSoilIndex = MyW.SpRJ(j).SoilIndex(MyN)
                Else
                    checkSoilIndex = MyW.SpLJ(j).SoilIndex(MyN)
                End If

                If checkSoilIndex <> currentSoilIndex Then
                    Exit For
                End If
                layerEnd = j
            Next

            Dim layerSize As Integer = layerEnd - layerStart + 1

            ' Determine smoothing strength based on layer size
            Dim windowSize As Integer
            If layerSize <= 10 Then
                ' The window can be even: a layer of 8 nodes gives Int(4.8) = 4, which is
                ' half-width 2. Layers of 20 and 40 nodes give windows of 10 and 16.
                windowSize = System.Math.Max(3, Int(layerSize * 0.6))  ' For very thin layers
            ElseIf layerSize <= 25 Then
                windowSize = System.Math.Max(5, Int(layerSize * 0.5))  ' For moderate layers
            Else
                windowSize = System.Math.Max(7, Int(layerSize * 0.4))  ' For thick layers
            End If

            ' Apply smoothing within this layer
            SmoothWithinLayer(MyW, MyN, R_SIDE, layerStart, layerEnd, windowSize)

            ' Move to next layer
            i = layerEnd + 1
        End While
    End Sub

    ' Sub #4: Smooth within layer - with Adaptive Layer-Based Smoothing
    Private Sub SmoothWithinLayer(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef layerStart As Integer, ByRef layerEnd As Integer, ByRef windowSize As Integer)
        ' Apply smoothing within a single layer

        ' Apply rolling average, clipped at the layer boundaries
        For i As Integer = layerStart + windowSize \ 2 To layerEnd - windowSize \ 2
            ' Only nodes at least windowSize \ 2 from both layer ends are changed. Layers of one
            ' or two nodes, and the edge nodes of every layer, keep their values. The center
            ' weight is 1, so totalWeight is never zero.
            Dim totalWeight As Double = 0
            Dim weightedSum As Double = 0

            ' Apply distance-weighted smoothing
            For j As Integer = System.Math.Max(layerStart, i - windowSize \ 2) To System.Math.Min(layerEnd, i + windowSize \ 2)
                Dim distance As Double = Math.Abs(j - i)
                ' Sigma is (windowSize \ 2) / 3 in floating point. Window 7 gives sigma 1 and
                ' weights 1, 0.61, 0.14 and 0.01 at distances 0 to 3. Window 4 gives sigma 0.67,
                ' so the outer pair barely counts.
                Dim weight As Double = Math.Exp(-(distance * distance) / (2 * ((windowSize \ 2) / 3) ^ 2)) ' Gaussian-like weighting

                Dim pressure As Double
                If R_SIDE = 1 Then
                    pressure = MyW.SpRJ(j).Sp(MyN)
                Else
                    pressure = MyW.SpLJ(j).Sp(MyN)
                End If

                weightedSum += pressure * weight
                totalWeight += weight
            Next

            Dim smoothedPressure As Double = weightedSum / totalWeight

            If R_SIDE = 1 Then
                ' The result is written in place, so the next node's window already reads this
                ' smoothed value; smoothing into a separate buffer would give different results.
                MyW.SpRJ(i).Sp(MyN) = smoothedPressure
            Else
                MyW.SpLJ(i).Sp(MyN) = smoothedPressure
            End If
        Next
    End Sub

    ' Sub #5: Apply special smoothing at layer boundaries - with Adaptive Layer-Based Smoothing
    Private Sub ApplyBoundarySmoothing(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef iStart As Integer)
        Dim n As Integer = MyW.Nd()
        Dim boundaryWindowSize As Integer = 5 ' Smaller window for boundaries

        ' Identify and smooth layer boundaries
        For i As Integer = iStart + 1 To n - 1
            Dim currentSoilIndex As Integer
            Dim prevSoilIndex As Integer
            Dim nextSoilIndex As Integer

            If R_SIDE = 1 Then
                currentSoilIndex = MyW.SpRJ(i).SoilIndex(MyN)
                prevSoilIndex = MyW.SpRJ(i - 1).SoilIndex(MyN)
                nextSoilIndex = MyW.SpRJ(i + 1).SoilIndex(MyN)
            Else
                currentSoilIndex = MyW.SpLJ(i).SoilIndex(MyN)
                prevSoilIndex = MyW.SpLJ(i - 1).SoilIndex(MyN)
                nextSoilIndex = MyW.SpLJ(i + 1).SoilIndex(MyN)
            End If

            ' If this is a boundary point
            If currentSoilIndex <> prevSoilIndex Or currentSoilIndex <> nextSoilIndex Then
                ' Apply gentle smoothing with narrow window
                Dim halfWindow As Integer = boundaryWindowSize \ 2
                ' Unlike the within-layer pass, this window deliberately spans both layers,
                ' clamped to iStart..n and at most 5 nodes.
                Dim start As Integer = System.Math.Max(iStart, i - halfWindow)
                Dim [end] As Integer = System.Math.Min(n, i + halfWindow)

                Dim sum As Double = 0
                Dim count As Integer = 0

                For j As Integer = start To [end]
                    Dim pressure As Double
                    If R_SIDE = 1 Then
                        pressure = MyW.SpRJ(j).Sp(MyN)
                    Else
                        pressure = MyW.SpLJ(j).Sp(MyN)
                    End If

                    sum += pressure
                    count += 1
                Next

                Dim average As Double = sum / count

                ' Apply mild smoothing - blend original with average
                If R_SIDE = 1 Then
                    Dim original As Double = MyW.SpRJ(i).Sp(MyN)
                    ' The result keeps 70% of the original: original 10 and window average 20 give
                    ' 13.
                    MyW.SpRJ(i).Sp(MyN) = original * 0.7 + average * 0.3
                Else
                    Dim original As Double = MyW.SpLJ(i).Sp(MyN)
                    MyW.SpLJ(i).Sp(MyN) = original * 0.7 + average * 0.3
                End If
            End If
        Next
    End Sub

    ' Sub #6: Final polishing pass - with Adaptive Layer-Based Smoothing
    Private Sub ApplyFinalPolish(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef iStart As Integer)
        Dim n As Integer = MyW.Nd()
        ' Only i - 1 to i + 1 are read, yet the loop keeps 3 nodes clear of each end of the range.
        Dim polishWindow As Integer = 3

        ' Light final smoothing for any remaining irregularities
        For i As Integer = iStart + polishWindow To n - polishWindow
            Dim sum As Double = 0

            For j As Integer = -1 To 1
                If R_SIDE = 1 Then
                    sum += MyW.SpRJ(i + j).Sp(MyN)
                Else
                    sum += MyW.SpLJ(i + j).Sp(MyN)
                End If
            Next

            Dim average As Double = sum / 3

            ' Apply very mild smoothing
            If R_SIDE = 1 Then
                Dim original As Double = MyW.SpRJ(i).Sp(MyN)
                ' The result keeps 90% of the original: original 10 with a three-node mean of 11
                ' gives 10.1.
                MyW.SpRJ(i).Sp(MyN) = original * 0.9 + average * 0.1
            Else
                Dim original As Double = MyW.SpLJ(i).Sp(MyN)
                MyW.SpLJ(i).Sp(MyN) = original * 0.9 + average * 0.1
            End If
        Next
    End Sub

    ' Sub #7: Remove any remaining oscillations - with Adaptive Layer-Based Smoothing
    Private Sub ApplyOscillationRemoval(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef iStart As Integer)
        Dim n As Integer = MyW.Nd()
        Dim noiseThreshold As Double = 1.5 ' Pressure jump threshold
        Dim windowSize As Integer = 15 ' Window for oscillation detection

        ' Nodes within 15 of either end of the range are never tested.
        For i As Integer = iStart + windowSize To n - windowSize
            ' Check for oscillation pattern (alternating high-low values)
            Dim p0, p1, p2, p3, p4 As Double

            If R_SIDE = 1 Then
                If i >= 2 And i <= n - 2 Then
                    p0 = MyW.SpRJ(i - 2).Sp(MyN)
                    p1 = MyW.SpRJ(i - 1).Sp(MyN)
                    p2 = MyW.SpRJ(i).Sp(MyN)
                    p3 = MyW.SpRJ(i + 1).Sp(MyN)
                    p4 = MyW.SpRJ(i + 2).Sp(MyN)
                Else
                    Continue For
                End If
            Else
                If i >= 2 And i <= n - 2 Then
                    p0 = MyW.SpLJ(i - 2).Sp(MyN)
                    p1 = MyW.SpLJ(i - 1).Sp(MyN)
                    p2 = MyW.SpLJ(i).Sp(MyN)
                    p3 = MyW.SpLJ(i + 1).Sp(MyN)
                    p4 = MyW.SpLJ(i + 2).Sp(MyN)
                Else
                    Continue For
                End If
            End If

            ' Check for abnormal spike
            Dim neighborAvg As Double = (p1 + p3) / 2
            Dim isSpike As Boolean = False

            ' Only upward spikes count here. With neighbours 4 and 6, p2 is a spike above 7.5.
            ' Neighbour pairs averaging 0.1 or less are never flagged by this test.
            If neighborAvg > 0.1 AndAlso p2 > neighborAvg * noiseThreshold Then isSpike = True

            If Not isSpike Then
                ' Check for local noise pattern (rapid alternating values)
                Dim diff1 As Double = Math.Abs(p2 - p1)
                Dim diff2 As Double = Math.Abs(p3 - p2)
                Dim localAvg As Double = (p0 + p1 + p2 + p3 + p4) / 5

                ' This test also catches dips: with a five-node mean of 10, a step above 3 to
                ' either neighbour flags the node.
                If localAvg > 0.1 And (diff1 > localAvg * 0.3 Or diff2 > localAvg * 0.3) Then
                    isSpike = True
                End If
            End If

            If isSpike Then
                ' Apply local smoothing only at this point
                Dim halfWindow As Integer = windowSize \ 2
                Dim start As Integer = System.Math.Max(iStart, i - halfWindow)
                Dim [end] As Integer = System.Math.Min(n, i + halfWindow)

                Dim weightedSum As Double = 0
                Dim totalWeight As Double = 0

                For j As Integer = start To [end]
                    ' Only nodes sharing the soil index of node i contribute, so a replaced value
                    ' never mixes layers. Node i itself always qualifies, with weight 1.
                    If (R_SIDE = 1 AndAlso MyW.SpRJ(j).SoilIndex(MyN) = MyW.SpRJ(i).SoilIndex(MyN)) OrElse
                       (R_SIDE <> 1 AndAlso MyW.SpLJ(j).SoilIndex(MyN) = MyW.SpLJ(i).SoilIndex(MyN)) Then

                        Dim distance As Double = Math.Abs(j - i)
                        ' halfWindow / 2 is floating-point division: sigma 3.5, and a node 7 away
                        ' still weighs e^-2, about 0.14.
                        Dim weight As Double = Math.Exp(-(distance * distance) / (2 * (halfWindow / 2) ^ 2)) ' Gaussian weighting

                        Dim pressure As Double
                        If R_SIDE = 1 Then
                            pressure = MyW.SpRJ(j).Sp(MyN)
                        Else
                            pressure = MyW.SpLJ(j).Sp(MyN)
                        End If

                        weightedSum += pressure * weight
                        totalWeight += weight
                    End If
                Next

                If totalWeight > 0 Then
                    Dim smoothedValue As Double = weightedSum / totalWeight

                    If R_SIDE = 1 Then
                        ' Replaced in place, so later nodes' spike tests read this value as p1 or
                        ' p0.
                        MyW.SpRJ(i).Sp(MyN) = smoothedValue
                    Else
                        MyW.SpLJ(i).Sp(MyN) = smoothedValue
                    End If
                End If
            End If
        Next
    End Sub

#End Region

#Region "Passive Pressure - Bottom-Up Noise Detection and Localized Fitting"

    ' Helper structure for active zones
    Private Structure ActiveZone
        ''' <summary>
        ''' StartNode to EndNode is an inclusive range of node indices with StartNode at or below
        ''' EndNode, all of one soil index. NoiseLevel is the coefficient of variation from
        ''' CalculateZoneNoise.
        ''' </summary>
        Public StartNode As Integer
        Public EndNode As Integer
        Public SoilIndex As Integer
        Public NoiseLevel As Double    ' Measure of noisiness in this zone
    End Structure

    ' Sub #1: Main Passive Pressure Sub - With the new Bottom-Up Noise Detection and Localized Fitting algorithm
    Public Sub PassiveP_BottomUpNoiseFitting(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer)
        ' This function implements a bottom-up noise detection and localized fitting method
        ' - Bottom-up processing to maintain soil layer boundaries
        ' - Active zone identification for localized processing
        ' - Noise detection and differentiated treatment
        ' - Local regression fitting per segment

        Dim n As Integer = MyW.Nd()
        Dim iStart As Integer = -1

        ' Find passive zone start
        For i As Integer = 0 To MyW.Nd()
            If R_SIDE = 1 AndAlso MyW.SpRJ(i).Sp(MyN) > 0 Then
                iStart = i
                Exit For
            ElseIf R_SIDE <> 1 AndAlso MyW.SpLJ(i).Sp(MyN) > 0 Then
                iStart = i
                Exit For
            End If
        Next

        If iStart < 0 Then Exit Sub

        ' Define parameters for smoothing
        Dim minSegmentSize As Integer = 10      ' Minimum segment size for local regression
        Dim maxSegments As Integer = 5          ' Maximum segments to divide within a zone

        ' Identify and process active zones
        Dim activeZones As ActiveZone()
        ' IdentifyActiveZones allocates the array, so activeZones needs no size here.
        IdentifyActiveZones(MyW, MyN, R_SIDE, iStart, activeZones)

        ' Process each active zone with appropriate segmentation
        For i As Integer = 0 To UBound(activeZones)
            ProcessActiveZone(MyW, MyN, R_SIDE, activeZones(i), minSegmentSize, maxSegments)
        Next

        ' Copy J springs to I springs
        For i As Integer = iStart To n
            If R_SIDE = 1 Then
                If MyW.SpRI(i).SoilIndex(MyN) = MyW.SpRJ(i).SoilIndex(MyN) Then
                    MyW.SpRI(i).Sp(MyN) = MyW.SpRJ(i).Sp(MyN)
                Else
                    AdjustJsoilSpringPassivePressureFromI(MyW.SpRI(i), MyN, MyW.SpRJ(i), 1, 1)
                End If
            Else
                If MyW.SpLI(i).SoilIndex(MyN) = MyW.SpLJ(i).SoilIndex(MyN) Then
                    MyW.SpLI(i).Sp(MyN) = MyW.SpLJ(i).Sp(MyN)
                Else
                    AdjustJsoilSpringPassivePressureFromI(MyW.SpLI(i), MyN, MyW.SpLJ(i), 1, 1)
                End If
            End If
        Next
    End Sub

    ' Sub #2: Identify active zones (regions where the springs are active)
    Private Sub IdentifyActiveZones(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef iStart As Integer, ByRef activeZones As ActiveZone())
        ' A zone is a maximal run of consecutive active nodes with one soil index. Active nodes 20
        ' to 40, with soil 2 on 20..30 and soil 3 on 31..40, give zones 20-30 and 31-40.
        Dim n As Integer = MyW.Nd()
        Dim zones As New List(Of ActiveZone)

        ' Scan from the last node back to the start to identify Active zones
        Dim currentZoneStart As Integer = -1
        Dim currentSoilIndex As Integer = -1

        For i As Integer = n To iStart Step -1
            Dim isActive As Boolean
            Dim soilIndex As Integer

            If R_SIDE = 1 Then
                isActive = MyW.SpRJ(i).IsActive(MyN)
                soilIndex = MyW.SpRJ(i).SoilIndex(MyN)
            Else
                isActive = MyW.SpLJ(i).IsActive(MyN)
                soilIndex = MyW.SpLJ(i).SoilIndex(MyN)
            End If

            ' Start of a new Active zone or change in soil type
            If isActive Then
                If currentZoneStart = -1 Or soilIndex <> currentSoilIndex Then
                    ' End previous zone if it exists
                    If currentZoneStart <> -1 Then
                        Dim zone As New ActiveZone()
                        ' The scan runs downward, so the run just left began at i + 1.
                        zone.StartNode = i + 1
                        zone.EndNode = currentZoneStart
                        zone.SoilIndex = currentSoilIndex
                        zone.NoiseLevel = CalculateZoneNoise(MyW, MyN, R_SIDE, zone.StartNode, zone.EndNode)
                        zones.Add(zone)
                    End If

                    ' Start new zone
                    currentZoneStart = i
                    currentSoilIndex = soilIndex
                End If
            ElseIf currentZoneStart <> -1 Then
                ' End of Active zone
                Dim zone As New ActiveZone()
                zone.StartNode = i + 1
                zone.EndNode = currentZoneStart
                zone.SoilIndex = currentSoilIndex
                zone.NoiseLevel = CalculateZoneNoise(MyW, MyN, R_SIDE, zone.StartNode, zone.EndNode)
                zones.Add(zone)
                currentZoneStart = -1
            End If
        Next

        ' Add final zone if needed
        If currentZoneStart <> -1 Then
            Dim zone As New ActiveZone()
            zone.StartNode = iStart
            zone.EndNode = currentZoneStart
            zone.SoilIndex = currentSoilIndex
            zone.NoiseLevel = CalculateZoneNoise(MyW, MyN, R_SIDE, zone.StartNode, zone.EndNode)
            zones.Add(zone)
        End If

        ' Set activeZones
        ReDim activeZones(zones.Count - 1)
        For i As Integer = 0 To zones.Count - 1
            ' Zones are collected from the last node upward, so filling from the back leaves
            ' activeZones in ascending StartNode order. With no zones, ReDim to -1 yields an empty
            ' array and the caller's loop does nothing.
            activeZones(zones.Count - 1 - i) = zones(i)
        Next
    End Sub

    ' Sub #3: Calculate noise level in a zone using coefficient of variation
    Private Function CalculateZoneNoise(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef startNode As Integer, ByRef endNode As Integer) As Double
        Dim sum As Double = 0
        Dim sumSq As Double = 0
        Dim count As Integer = 0

        For i As Integer = startNode To endNode
            Dim pressure As Double
            If R_SIDE = 1 Then
                pressure = MyW.SpRJ(i).Sp(MyN)
            Else
                pressure = MyW.SpLJ(i).Sp(MyN)
            End If

            sum += pressure
            sumSq += pressure * pressure
            count += 1
        Next

        ' Calculate coefficient of variation as a noise measure
        If count > 1 And sum > 0 Then
            Dim mean As Double = sum / count
            ' Sample variance (divided by count - 1). Pressures 8, 10, 12 give (308 - 300) / 2 =
            ' 4, a standard deviation of 2 and a coefficient of variation of 0.2.
            Dim variance As Double = (sumSq - (sum * sum) / count) / (count - 1)
            Dim stdDev As Double = Math.Sqrt(variance)

            Return stdDev / mean ' Coefficient of variation (higher = more noise)
        End If

        ' A single node, or a zone whose pressures sum to zero or less, counts as noise-free.
        Return 0
    End Function

    ' Sub #4: Process an active zone with appropriate segmentation
    Private Sub ProcessActiveZone(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef zone As ActiveZone, ByRef minSegmentSize As Integer, ByRef maxSegments As Integer)
        ' Calculate zone length
        Dim zoneLength As Integer = zone.EndNode - zone.StartNode + 1
        ' Zones shorter than minSegmentSize are left unfitted.
        If zoneLength < minSegmentSize Then Exit Sub ' Too small to process meaningfully

        ' Determine number of segments based on zone length and noise level
        Dim numSegments As Integer = Math.Min(maxSegments, Math.Max(1, zoneLength \ minSegmentSize))

        ' Adjust number of segments based on noise level
        If zone.NoiseLevel > 0.5 Then numSegments = Math.Min(maxSegments, numSegments + 1)

        ' Divide zone into segments
        Dim segmentSize As Integer = zoneLength \ numSegments

        ' Process each segment
        For i As Integer = 0 To numSegments - 1
            Dim segStart As Integer = zone.StartNode + i * segmentSize
            ' The last segment takes the remainder: 37 nodes in 4 segments of 9 end with one of
            ' 10.
            Dim segEnd As Integer = If(i = numSegments - 1, zone.EndNode, segStart + segmentSize - 1)

            ' Fit segment with appropriate method
            FitSegment(MyW, MyN, R_SIDE, segStart, segEnd)
        Next
    End Sub

    ' Sub #5: Apply appropriate fitting method to a segment
    Private Sub FitSegment(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef segStart As Integer, ByRef segEnd As Integer)
        Dim segLength As Integer = segEnd - segStart + 1
        ' Segments under 3 nodes keep their values. The noise bump can make segments shorter than
        ' minSegmentSize: a 10-node zone with NoiseLevel above 0.5 is split into two 5-node
        ' segments, both fitted linearly.
        If segLength < 3 Then Exit Sub ' Too small for meaningful fit

        ' Collect elevation and pressure data for the segment
        Dim elevations(segLength - 1) As Double
        Dim pressures(segLength - 1) As Double

        For i As Integer = 0 To segLength - 1
            elevations(i) = MyW.RES.EL(segStart + i)

            If R_SIDE = 1 Then
                pressures(i) = MyW.SpRJ(segStart + i).Sp(MyN)
            Else
                pressures(i) = MyW.SpLJ(segStart + i).Sp(MyN)
            End If
        Next

        ' For small segments, use linear regression
        If segLength < 6 Then
            ApplyLinearFit(MyW, MyN, R_SIDE, segStart, segEnd, elevations, pressures)
        Else
            ' For larger segments, use linear fit with slight adjustment
            ApplyQuadraticFit(MyW, MyN, R_SIDE, segStart, segEnd, elevations, pressures)
        End If
    End Sub

    ' Sub #6: Apply linear regression fit to segment
    Private Sub ApplyLinearFit(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef segStart As Integer, ByRef segEnd As Integer, ByRef elevations As Double(), ByRef pressures As Double())
        ' This is a least-squares slope taken about the medians instead of the means, with the
        ' line passing through (median elevation, median pressure). For EL 0..4 and pressures 1,
        ' 2, 9, 4, 5, the medians are 2 and 4, the slope is 10 / 10 = 1 and the intercept is 2.
        ' The node holding 9 is set to 4.
        Dim n As Integer = UBound(elevations) + 1

        ' Calculate robust regression line using median-based approach
        ' Find median pressure and elevation to resist outliers
        Dim sortedPressures As Double() = CType(pressures.Clone(), Double())
        Dim sortedElevations As Double() = CType(elevations.Clone(), Double())
        Array.Sort(sortedPressures)
        Array.Sort(sortedElevations)
        Dim medianPressure As Double = GetMedian(sortedPressures)
        Dim medianElevation As Double = GetMedian(sortedElevations)

        ' Calculate slope about the medians
        Dim slopeSum As Double = 0
        Dim slopeWeightSum As Double = 0

        For i As Integer = 0 To n - 1
            slopeSum += (elevations(i) - medianElevation) * (pressures(i) - medianPressure)
            slopeWeightSum += (elevations(i) - medianElevation) * (elevations(i) - medianElevation)
        Next

        Dim slope As Double = 0
        ' When elevations barely vary, slope stays 0 and the whole segment is set flat at the
        ' median pressure.
        If Math.Abs(slopeWeightSum) > 0.001 Then
            slope = slopeSum / slopeWeightSum
        End If

        Dim intercept As Double = medianPressure - slope * medianElevation

        ' Apply fitted values
        For i As Integer = segStart To segEnd
            Dim fittedValue As Double = slope * MyW.RES.EL(i) + intercept
            ' Ensure non-negative results
            fittedValue = Math.Max(0, fittedValue)

            If R_SIDE = 1 Then
                MyW.SpRJ(i).Sp(MyN) = fittedValue
            Else
                MyW.SpLJ(i).Sp(MyN) = fittedValue
            End If
        Next
    End Sub

    ' Sub #7: Apply linear fit with a slight adjustment for larger segments
    Private Sub ApplyQuadraticFit(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef R_SIDE As Integer, ByRef segStart As Integer, ByRef segEnd As Integer, ByRef elevations As Double(), ByRef pressures As Double())
        ' First apply linear fit to get a baseline
        ApplyLinearFit(MyW, MyN, R_SIDE, segStart, segEnd, elevations, pressures)

        ' Then raise the middle of the segment slightly with a sine-shaped adjustment
        Dim segLength As Integer = segEnd - segStart + 1

        For i As Integer = segStart To segEnd
            ' Calculate position in segment (0-1)
            Dim pos As Double = (i - segStart) / segLength

            ' Sine-shaped adjustment, largest at mid-segment
            Dim adjustment As Double = 0.05 * Math.Sin(pos * Math.PI)  ' Max 5% adjustment

            ' Apply adjustment
            If R_SIDE = 1 Then
                Dim currentValue = MyW.SpRJ(i).Sp(MyN)
                MyW.SpRJ(i).Sp(MyN) = Math.Max(0, currentValue * (1 + adjustment))
            Else
                Dim currentValue = MyW.SpLJ(i).Sp(MyN)
                MyW.SpLJ(i).Sp(MyN) = Math.Max(0, currentValue * (1 + adjustment))
            End If
        Next
    End Sub

    ' Sub #8: Get median value from sorted array
    Private Function GetMedian(ByRef sortedArray As Double()) As Double
        ' sortedArray must be sorted and non-empty. An even count averages the middle pair: 1, 3,
        ' 5, 7 gives 4.
        Dim size As Integer = UBound(sortedArray) + 1
        If size Mod 2 = 1 Then
            Return sortedArray(size \ 2)
        Else
            Return (sortedArray(size \ 2 - 1) + sortedArray(size \ 2)) / 2
        End If
    End Function

#End Region

End Module
