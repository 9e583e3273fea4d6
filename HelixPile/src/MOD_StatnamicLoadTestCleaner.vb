''' <summary>
''' Statnamic data cleaner module
''' Removes duplicate/invalid data points from statnamic force-displacement measurements
''' </summary>
Module MOD_StatnamicLoadTestCleaner

    ''' <summary>
    ''' Represents a single measurement point
    ''' </summary>
    Public Class StatnamicDataPoint
        Public Property Force As Double
        Public Property Displacement As Double

        Public Sub New(force As Double, displacement As Double)
            Me.Force = force
            Me.Displacement = displacement
        End Sub

        Public Overrides Function ToString() As String
            Return $"Force: {Force:F2}, Displacement: {Displacement:F6}"
        End Function
    End Class

    ''' <summary>
    ''' Main data cleaner class for statnamic measurements
    ''' </summary>
    Public Class StatnamicDataCleaner

        ''' <summary>
        ''' Cleans statnamic data by removing duplicate displacement measurements
        ''' </summary>
        ''' <param name="rawData">Input data list</param>
        ''' <param name="maxPointsPerDisplacement">Maximum points to keep per unique displacement</param>
        ''' <param name="forceTolerancePercent">Minimum force difference to consider as different (%)</param>
        ''' <param name="displacementTolerance">Tolerance for displacement matching</param>
        ''' <returns>Cleaned data list</returns>
        Public Shared Function CleanData(rawData As List(Of StatnamicDataPoint),
                                   Optional maxPointsPerDisplacement As Integer = 5,
                                   Optional forceTolerancePercent As Double = 2.0,
                                   Optional displacementTolerance As Double = 0.001,
                                   Optional maxReasonableDisplacement As Double = 100.0) As List(Of StatnamicDataPoint)

            If rawData Is Nothing OrElse rawData.Count = 0 Then
                Return New List(Of StatnamicDataPoint)()
            End If

            Console.WriteLine($"Starting cleanup with {rawData.Count} points")

            ' Step 1: Filter out obviously unreasonable displacement values
            Dim filteredData = rawData.Where(Function(p) Math.Abs(p.Displacement) <= maxReasonableDisplacement).ToList()

            If filteredData.Count < rawData.Count Then
                Console.WriteLine($"Filtered out {rawData.Count - filteredData.Count} points with unreasonable displacements (>{maxReasonableDisplacement})")
            End If

            ' Step 2: Group data by displacement
            Dim displacementGroups = GroupByDisplacement(filteredData, displacementTolerance)

            Console.WriteLine($"Found {displacementGroups.Count} displacement groups")

            ' Step 3: For each displacement group, keep only the most representative points
            Dim cleanedData As New List(Of StatnamicDataPoint)()

            For Each group In displacementGroups
                Dim displacement = group.Key
                Dim points = group.Value

                Console.WriteLine($"Processing displacement {displacement:F6} with {points.Count} points")

                Dim reducedPoints As List(Of StatnamicDataPoint)

                ' Groups within the limit keep every point, including near-equal forces; force
                ' thinning only runs on larger groups. A maxPointsPerDisplacement of 0 or less
                ' sends every group down to EvenSampling, which then returns nothing.
                If points.Count <= maxPointsPerDisplacement Then
                    ' Keep all points if within limit
                    reducedPoints = points
                Else
                    ' Reduce points using smart sampling
                    reducedPoints = ReducePointsInGroup(points, maxPointsPerDisplacement, forceTolerancePercent)
                End If

                cleanedData.AddRange(reducedPoints)
                Console.WriteLine($"Kept {reducedPoints.Count} points for displacement {displacement:F6}")
            Next

            ' Step 4: Sort by displacement
            cleanedData = cleanedData.OrderBy(Function(p) p.Displacement).ToList()

            ' rawData.Count is at least 1 here because of the early return, so the percentage
            ' never divides by zero.
            Console.WriteLine($"Cleanup complete: {rawData.Count} -> {cleanedData.Count} points ({cleanedData.Count / CDbl(rawData.Count) * 100:F1}% retained)")

            Return cleanedData
        End Function

        ''' <summary>
        ''' Analyzes data quality and identifies issues
        ''' </summary>
        Public Shared Sub AnalyzeDataQuality(data As List(Of StatnamicDataPoint))

            If data Is Nothing OrElse data.Count = 0 Then
                Console.WriteLine("No data to analyze")
                Return
            End If

            Console.WriteLine("=== DATA QUALITY ANALYSIS ===")

            ' Check displacement range
            Dim displacements = data.Select(Function(p) p.Displacement).ToList()
            Dim maxDisp = displacements.Max()
            Dim minDisp = displacements.Min()

            Console.WriteLine($"Displacement range: {minDisp:F3} to {maxDisp:F3}")

            ' Check for suspicious large displacements
            Dim largeDisplacements = data.Where(Function(p) Math.Abs(p.Displacement) > 50).ToList()

            If largeDisplacements.Count > 0 Then
                Console.WriteLine($"WARNING: {largeDisplacements.Count} points with displacement > 50mm detected")
                Console.WriteLine("These may be measurement errors:")
                For Each p In largeDisplacements.Take(5)
                    Console.WriteLine($"  Force: {p.Force:F0}, Displacement: {p.Displacement:F3}")
                Next
            End If

            ' Check for specific bad values (like the 1200 and 2400)
            Dim systematicErrors = data.Where(Function(p)
                                                  ' This matches magnitudes within 1 unit of 1200 or
                                                  ' 2400, whatever the sign.
                                                  Return Math.Abs(Math.Abs(p.Displacement) - 1200) < 1 OrElse
                                                         Math.Abs(Math.Abs(p.Displacement) - 2400) < 1
                                              End Function).ToList()

            If systematicErrors.Count > 0 Then
                Console.WriteLine($"WARNING: {systematicErrors.Count} points with systematic large displacements (~1200 or ~2400)")
                Console.WriteLine("These are likely instrumentation errors and should be filtered out")
            End If

            ' Check for zero displacement issues
            Dim nonZeroDisplacements = displacements.Where(Function(d) d <> 0).Select(Function(d) Math.Abs(d))
            Dim avgNonZeroDisp = If(nonZeroDisplacements.Any(), nonZeroDisplacements.Average(), 0)

            Console.WriteLine($"Average non-zero displacement magnitude: {avgNonZeroDisp:F3}")

            If avgNonZeroDisp > 100 Then
                Console.WriteLine("WARNING: Large average displacements suggest possible unit issues")
                Console.WriteLine("Consider if displacements should be in mm rather than current units")
            End If

            Console.WriteLine()
        End Sub

        ''' <summary>
        ''' Groups data points by displacement within tolerance
        ''' </summary>
        Private Shared Function GroupByDisplacement(data As List(Of StatnamicDataPoint),
                                              tolerance As Double) As Dictionary(Of Double, List(Of StatnamicDataPoint))

            Dim groups As New Dictionary(Of Double, List(Of StatnamicDataPoint))()

            For Each point In data
                Dim targetKey As Double = 0
                Dim foundGroup As Boolean = False

                ' Look for existing group within tolerance
                For Each existingKey In groups.Keys
                    ' First fit: a point joins the first existing key within tolerance, and the
                    ' key stays the displacement of the group's first point, so groups never merge
                    ' and results depend on input order. With tolerance 0.001, the points 0.0000,
                    ' 0.0008 and 0.0016 form two groups, because 0.0016 is 0.0016 from key 0.0000.
                    ' Each point scans every key, so cost grows with points times groups.
                    If Math.Abs(point.Displacement - existingKey) <= tolerance Then
                        targetKey = existingKey
                        foundGroup = True
                        Exit For
                    End If
                Next

                ' Create new group if not found
                If Not foundGroup Then
                    targetKey = point.Displacement
                    groups(targetKey) = New List(Of StatnamicDataPoint)()
                End If

                groups(targetKey).Add(point)
            Next

            Return groups
        End Function

        ''' <summary>
        ''' Reduces points in a displacement group using smart sampling
        ''' </summary>
        Private Shared Function ReducePointsInGroup(points As List(Of StatnamicDataPoint),
                                                  maxPoints As Integer,
                                                  forceTolerancePercent As Double) As List(Of StatnamicDataPoint)

            ' Step 1: Remove points with very similar forces
            Dim filteredPoints = RemoveSimilarForces(points, forceTolerancePercent)

            If filteredPoints.Count <= maxPoints Then
                Return filteredPoints
            End If

            ' Step 2: Try to keep statistical representatives: min, max, median + few others
            Dim representativePoints = KeepStatisticalRepresentatives(filteredPoints, maxPoints)

            If representativePoints.Count <= maxPoints Then
                Return representativePoints
            End If

            ' Step 3: If still too many, use even sampling
            Return EvenSampling(representativePoints, maxPoints)
        End Function

        ''' <summary>
        ''' Removes points with forces that are very similar
        ''' </summary>
        Private Shared Function RemoveSimilarForces(points As List(Of StatnamicDataPoint),
                                              tolerancePercent As Double) As List(Of StatnamicDataPoint)

            If points.Count <= 1 Then Return points

            Dim filtered As New List(Of StatnamicDataPoint)()

            ' Sort by force for easier processing
            Dim sortedPoints = points.OrderBy(Function(p) Math.Abs(p.Force)).ToList()

            ' Always keep the first point
            filtered.Add(sortedPoints(0))

            For i = 1 To sortedPoints.Count - 1
                Dim currentPoint = sortedPoints(i)
                Dim lastKept = filtered.Last()

                ' Calculate percentage difference in force
                Dim avgForce = (Math.Abs(currentPoint.Force) + Math.Abs(lastKept.Force)) / 2

                If avgForce > 0 Then
                    ' Keep point if force difference is significant
                    If Math.Abs(currentPoint.Force - lastKept.Force) / avgForce * 100 > tolerancePercent Then
                        filtered.Add(currentPoint)
                    End If
                ElseIf currentPoint.Force <> lastKept.Force Then
                    filtered.Add(currentPoint)
                End If
            Next

            Return filtered
        End Function

        ''' <summary>
        ''' Keeps statistical representatives (min, max, median, etc.)
        ''' </summary>
        Private Shared Function KeepStatisticalRepresentatives(points As List(Of StatnamicDataPoint),
                                                             maxPoints As Integer) As List(Of StatnamicDataPoint)

            If points.Count <= maxPoints Then Return points

            ' Sort by force
            Dim sortedPoints = points.OrderBy(Function(p) p.Force).ToList()

            Dim representatives As New List(Of StatnamicDataPoint)()

            ' Always keep min and max force points
            representatives.Add(sortedPoints.First())
            representatives.Add(sortedPoints.Last())

            ' If we have room, add median
            If maxPoints > 2 Then
                Dim medianIndex = sortedPoints.Count \ 2
                If Not representatives.Any(Function(p) p.Force = sortedPoints(medianIndex).Force) Then
                    representatives.Add(sortedPoints(medianIndex))
                End If
            End If

            ' If we have more room, add quartiles
            If maxPoints > 3 Then
                Dim q1Index = sortedPoints.Count \ 4
                ' Multiplication binds tighter than \, so this is (3 * Count) \ 4: with 10 points
                ' the index is 7, with q1 at 2 and the median at 5.
                Dim q3Index = 3 * sortedPoints.Count \ 4

                If Not representatives.Any(Function(p) p.Force = sortedPoints(q1Index).Force) Then
                    representatives.Add(sortedPoints(q1Index))
                End If

                If Not representatives.Any(Function(p) p.Force = sortedPoints(q3Index).Force) Then
                    representatives.Add(sortedPoints(q3Index))
                End If
            End If

            ' Fill remaining slots with well-distributed points
            While representatives.Count < maxPoints AndAlso representatives.Count < sortedPoints.Count
                ' With 10 points, maxPoints 6 and five representatives already chosen, the step is
                ' 10 / 2 = 5, so the search starts at index 5 and moves on, wrapping round, past
                ' points whose force is already kept. The loop stops once every force in the group
                ' is kept, so repeated forces may still leave fewer than maxPoints.
                Dim stepSize = sortedPoints.Count / (maxPoints - representatives.Count + 1)
                Dim candidateIndex = CInt(stepSize * (maxPoints - representatives.Count)) Mod sortedPoints.Count
                Dim attempts = 0
                While attempts < sortedPoints.Count AndAlso representatives.Any(Function(p) p.Force = sortedPoints(candidateIndex).Force)
                    candidateIndex = (candidateIndex + 1) Mod sortedPoints.Count
                    attempts += 1
                End While

                If candidateIndex >= sortedPoints.Count OrElse representatives.Any(Function(p) p.Force = sortedPoints(candidateIndex).Force) Then
                    Exit While
                End If

                representatives.Add(sortedPoints(candidateIndex))
            End While

            ' The list stays in insertion order (min, max, median, quartiles, fill), not force
            ' order, and EvenSampling later samples it in that order. StatnamicDataPoint does not
            ' override Equals, so Distinct removes only repeated references.
            Return representatives.Distinct().ToList()
        End Function

        ''' <summary>
        ''' Evenly samples points across the range
        ''' </summary>
        Private Shared Function EvenSampling(points As List(Of StatnamicDataPoint),
                                       maxPoints As Integer) As List(Of StatnamicDataPoint)

            If points.Count <= maxPoints Then Return points

            Dim stepSize = points.Count / maxPoints
            Dim sampled As New List(Of StatnamicDataPoint)()

            For i = 0 To maxPoints - 1
                ' CInt rounds half to even. With 7 points and maxPoints 5 the step is 1.4, giving
                ' indices 0, 1, 3, 4 and 6.
                Dim index = CInt(i * stepSize)
                If index < points.Count Then
                    sampled.Add(points(index))
                End If
            Next

            Return sampled
        End Function

        ''' <summary>
        ''' Reads statnamic data from TSV file
        ''' </summary>
        Public Shared Function ReadFromFile(filePath As String) As List(Of StatnamicDataPoint)

            Dim data As New List(Of StatnamicDataPoint)()

            Try
                Dim lines = System.IO.File.ReadAllLines(filePath)

                ' Skip header line
                For i = 1 To lines.Length - 1
                    Dim parts = lines(i).Split(vbTab)
                    If parts.Length >= 2 Then
                        Dim force As Double
                        Dim displacement As Double

                        ' TryParse uses the current culture, which matches WriteToFile only when
                        ' both run under the same culture.
                        If Double.TryParse(parts(0), force) AndAlso
                       Double.TryParse(parts(1), displacement) Then
                            data.Add(New StatnamicDataPoint(force, displacement))
                        End If
                    End If
                Next

            Catch ex As Exception
                Console.WriteLine($"Error reading file: {ex.Message}")
            End Try

            ' If reading the file fails, the error is only printed and an empty list comes back.
            Return data
        End Function

        ''' <summary>
        ''' Writes cleaned data to TSV file
        ''' </summary>
        Public Shared Sub WriteToFile(data As List(Of StatnamicDataPoint), filePath As String)

            Try
                ' The file is overwritten and the header written before data is read, so a failure
                ' part-way leaves a partial file.
                Using writer As New System.IO.StreamWriter(filePath)
                    writer.WriteLine("dbl_StatnamicForce" & vbTab & "dbl_StatnamicDisplacement")

                    For Each point In data
                        ' Default Double formatting on .NET Framework gives 15 significant digits,
                        ' so a value read back may differ in its last digits.
                        writer.WriteLine($"{point.Force}" & vbTab & $"{point.Displacement}")
                    Next
                End Using

                Console.WriteLine($"Data written to: {filePath}")

            Catch ex As Exception
                Console.WriteLine($"Error writing file: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Prints summary statistics of the data
        ''' </summary>
        Public Shared Sub PrintDataSummary(data As List(Of StatnamicDataPoint), title As String)
            ' data must not be Nothing; unlike AnalyzeDataQuality, this method has no guard.
            Console.WriteLine($"=== {title} ===")
            Console.WriteLine($"Total points: {data.Count}")

            If data.Count > 0 Then
                Dim forces = data.Select(Function(p) p.Force).ToList()
                Dim displacements = data.Select(Function(p) p.Displacement).ToList()

                Console.WriteLine($"Force range: {forces.Min():F2} to {forces.Max():F2}")
                Console.WriteLine($"Displacement range: {displacements.Min():F6} to {displacements.Max():F6}")
                ' This counts exact values, while the distribution below rounds to 6 decimals, so
                ' the two counts can differ.
                Console.WriteLine($"Unique displacements: {displacements.Distinct().Count()}")

                ' Show displacement distribution
                Dim grouped = data.GroupBy(Function(p) Math.Round(p.Displacement, 6)).
                              OrderBy(Function(g) g.Key)

                Console.WriteLine("Displacement distribution:")
                For Each group In grouped.Take(10) ' Show first 10
                    Console.WriteLine($"  {group.Key:F6}: {group.Count()} points")
                Next

                ' grouped is a lazy query, so each Count here reruns the grouping.
                If grouped.Count > 10 Then
                    Console.WriteLine($"  ... and {grouped.Count - 10} more displacement levels")
                End If
            End If

            Console.WriteLine()
        End Sub
    End Class

End Module
