Imports System.Drawing.Drawing2D
Imports Microsoft.Office.Interop


Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        ' *****************************************************************
        '   IMPROVED SURFACE GENERATION FOR STEEP TERRAIN SEARCH
        '   Fixes for slope stability search on steep terrain (>75°)
        '   by generating well-spaced entry/exit points along steep surfaces
        ' *****************************************************************

        Public Function GenerateEntryExitPointsForSteepSurface(ByRef MyN As Integer,
                                                               ByRef DS As DesignSection,
                                                               ByRef SLS As SlopeSearch,
                                                               ByRef DR_Side As Integer,
                                                               ByRef P3 As Project3D_Deep,
                                                               ByRef Xground() As Double,
                                                               ByRef Zground() As Double,
                                                               ByRef nDX1 As Integer,
                                                               ByRef leftPoints As List(Of NODE),
                                                               ByRef rightPoints As List(Of NODE)) As Boolean
            ' Any exception returns False. The lists then keep whatever was generated before it.
            Try
                ' Clear lists
                leftPoints.Clear()
                rightPoints.Clear()

                ' Check if terrain has steep/vertical surfaces
                Dim leftHasVertical As Boolean = HasVerticalOrSteepSurface(Xground, Zground, SLS.AUTO_XLmin, SLS.AUTO_XLmax, 75)
                ' Each side is tested on its own against 75 degrees, so one side can use the steep
                ' sampler while the other uses even x spacing.
                Dim rightHasVertical As Boolean = HasVerticalOrSteepSurface(Xground, Zground, SLS.AUTO_XRmin, SLS.AUTO_XRmax, 75)

                ' Generate points along left boundary
                If leftHasVertical Then
                    GeneratePointsAlongSteepBoundary(Xground, Zground, SLS.AUTO_XLmin, SLS.AUTO_XLmax,
                                                     nDX1 + 1, leftPoints, MyN, DS, P3)
                Else
                    GeneratePointsAlongNormalBoundary(SLS.AUTO_XLmin, SLS.AUTO_XLmax,
                                                      nDX1 + 1, leftPoints, MyN, DS, P3)
                End If

                ' Generate points along right boundary
                If rightHasVertical Then
                    GeneratePointsAlongSteepBoundary(Xground, Zground, SLS.AUTO_XRmin, SLS.AUTO_XRmax,
                                                     nDX1 + 1, rightPoints, MyN, DS, P3)
                Else
                    GeneratePointsAlongNormalBoundary(SLS.AUTO_XRmin, SLS.AUTO_XRmax,
                                                      nDX1 + 1, rightPoints, MyN, DS, P3)
                End If

                ' Ensure we have the same number of points
                Dim minCount As Integer = Math.Min(leftPoints.Count, rightPoints.Count)
                ' Trimming keeps both lists the same length by dropping from the end. On a steep
                ' side the list is sorted highest first, so the lowest points go. On a normal side
                ' the points at the far end of the x range go.
                If leftPoints.Count > minCount Then leftPoints.RemoveRange(minCount, leftPoints.Count - minCount)
                If rightPoints.Count > minCount Then rightPoints.RemoveRange(minCount, rightPoints.Count - minCount)

                ' False when either side ended up empty.
                Return leftPoints.Count > 0 AndAlso rightPoints.Count > 0

            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Generates points along a steep boundary specifically for the exit/entry
        ''' search using surface line data. The process involves:
        ''' 1. Calibrating the search distance along a surface line by calculating its total length.
        ''' 2. Establishing a grid of potential positions along the surface based on calculated distance.
        ''' 3. Evaluating potential positions to ensure feasibility, adjusting by necessary offset.
        ''' 4. Compiling and filtering suitable candidates based on height or elevation thresholds.
        ''' 5. Generating and sorting final nodes to use for stability analysis, prioritized by elevation.
        ''' The overall goal is to identify an efficient sliding surface path for analysis.
        ''' </summary>
        Private Sub GeneratePointsAlongSteepBoundary(ByRef Xground() As Double, ByRef Zground() As Double,
                                                     xMin As Double, xMax As Double, numPoints As Integer,
                                                     ByRef points As List(Of NODE), MyN As Integer,
                                                     ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            points.Clear()

            ' new approach for generating entry/exit points along steep or vertical slopes


            ' Calculate reasonable minimum and maximum separation distances between points
            Dim minSeparation As Double = 3.0  ' Minimum 3 units (feet or meters)
            ' UnitSystem > 1 is treated as metric.
            If DS.ProjectInfo.UnitSystem > 1 Then minSeparation = 1.0  ' If units are metric



            ' *****************************************************************
            '   this first set of code does a first pass on the surface
            '   in order to calibrate the distance along the surface
            '   between the left and right segments

            ' Calculate the total surface length
            Dim totalLength As Double = CalculateSurfaceLength(Xground, Zground, xMin, xMax)
            ' When the measured length is under 1, the length falls back to at least 5 or the x
            ' span. Example: a range from 10 to 12 uses 5.
            If (totalLength < 1.0) Then totalLength = Math.Max(5.0, Math.Abs(xMax - xMin))


            ' ****************************************************
            '  now we generate a series of potential exit/entry points
            '  based on the calculated distance along the surface
            '
            '  we start with the xMin value and find the surface
            '  elevation
            '
            ' ****************************************************
            '
            ' Start at xMin
            Dim startPoint As Dpoint
            startPoint.X = xMin
            startPoint.Y = Y_SurfaceGeneral(MyN, xMin, DS, P3)

            ' Adjust start position to ensure reasonable spacing along the surface
            If Not AUTO_MovePointAlongSurfaceLine(startPoint, Xground, Zground, 0) Then
                startPoint.X = (xMin + xMax) / 2
                startPoint.Y = Y_SurfaceGeneral(MyN, startPoint.X, DS, P3)
            End If


            ' Create collection of candidate points - we'll sample more than needed
            ' then filter to ensure good spacing
            Dim candidatePoints As New List(Of Dpoint)
            ' Example: numPoints 6 gives 18 samples, and numPoints 4 gives 15.
            Dim sampleCount As Integer = Math.Max(numPoints * 3, 15)  ' Sample 3x requested points or at least 15

            For i As Integer = 0 To sampleCount - 1
                ' Calculate the proper distance along the surface line for this sample point
                Dim currentDistance As Double = totalLength * i / Math.Max(1, sampleCount - 1)

                ' Create new point at appropriate distance along surface line
                Dim candidatePoint As Dpoint
                ' Each candidate restarts from the start point, so currentDistance is measured
                ' from the start rather than from the previous candidate. Example: length 30 over
                ' 15 samples gives steps of about 2.14.
                candidatePoint.X = startPoint.X
                candidatePoint.Y = startPoint.Y
                If AUTO_MovePointAlongSurfaceLine(candidatePoint, Xground, Zground, currentDistance) Then
                    candidatePoints.Add(candidatePoint)
                Else
                    ' Fallback: use direct X-coordinate sampling if surface line movement fails
                    Dim xPosition As Double = xMin + (xMax - xMin) * i / Math.Max(1, sampleCount - 1)
                    Dim elevation As Double = Y_SurfaceGeneral(MyN, xPosition, DS, P3)

                    candidatePoint.X = xPosition
                    candidatePoint.Y = elevation
                    candidatePoints.Add(candidatePoint)
                End If
            Next


            If candidatePoints.Count > 0 Then

                ' STEP 2: Filter candidate points to ensure minimum separation
                Dim filteredPoints As New List(Of Dpoint)
                filteredPoints.Add(candidatePoints(0))  ' Always include the first point

                For i As Integer = 1 To candidatePoints.Count - 1
                    Dim lastPoint As Dpoint = filteredPoints(filteredPoints.Count - 1)
                    Dim currentPoint As Dpoint = candidatePoints(i)

                    ' Only add if the y-distance is greater than minimum separation
                    If Math.Abs(currentPoint.Y - lastPoint.Y) >= minSeparation Then
                        filteredPoints.Add(currentPoint)

                        ' If we've reached our requested number of points, stop
                        If filteredPoints.Count >= numPoints Then
                            Exit For
                        End If
                    End If
                Next
                ' *****************************************************
                '  CASE WE DID NO FIND THE PROPER NUMBER OF POINTS
                '  NEED TO PUT THEM IN CORRECT ORDER
                ' *****************************************************
                '
                '  
                If filteredPoints.Count < numPoints Then
                    ' ****************************************
                    '  CASE WE HAVE NOT FOUND ENOUGH POINTS
                    '  we return to the candidate points to see if
                    '  we can find more points to add to the list
                    ' ****************************************
                    '
                    ' nomenclature here:
                    '       TopPoint is the last point we found in our bracket
                    '       this will be the TOP of the list of Dpoints we use
                    '       to calculate our surfaces, and we will add more points
                    '       to this top portion of this list

                    '  STEP ONE WE FIND ALL OF THE CANDIDATES THAT CAN BE ADDED
                    '
                    Dim topPoint As Dpoint = filteredPoints(filteredPoints.Count - 1)

                    '  we first create a separate list that will be
                    '  just the points that can be added
                    Dim AdditionalCandidates As New List(Of Dpoint)

                    '  NOW WE RETURN TO SEEK THE CANIDATES THAT CAN BE ADDED
                    '  THESE WILL BE ANY POINTS THAT HAVE NOT BEEN USED YET
                    '
                    '
                    '  Find all points that are NOT already in filteredPoints
                    For i As Integer = 0 To candidatePoints.Count - 1
                        Dim currentPoint As Dpoint = candidatePoints(i)
                        ' A candidate counts as already used when both X and Y are within 0.01 of
                        ' a kept point.
                        Dim isWithinTolerance As Boolean = False ' This will be set to TRUE if we find the X and Y value nearby already in filteredpoints
                        '
                        '  FIRST STEP IS TO CHECK IF THIS POINT IS ALREADY IN FILTERED POINTS
                        '
                        For Each filteredPoint In filteredPoints
                            '
                            '  NOTE WE TEST TO SEE WITHIN A TOLERANCE OF  0.01
                            '
                            If Math.Abs(filteredPoint.X - currentPoint.X) < 0.01 And
                            Math.Abs(filteredPoint.Y - currentPoint.Y) < 0.01 Then
                                isWithinTolerance = True
                                Exit For
                            End If
                        Next
                        '
                        '  NOW WE USE THE ABOVE ISWITHINTOLERANCE TO SEE IF WE CAN ADD THIS CANDIDATE
                        '
                        '  if not within tolerance, add it to our list of potential additional candidates
                        If Not isWithinTolerance Then
                            AdditionalCandidates.Add(currentPoint)
                        End If
                    Next

                    ' ***************************************
                    '  create a safer comparison function that handles potential NaN values
                    ' ***************************************
                    '
                    ' Sort the candidates by their y value distance from topPoint
                    AdditionalCandidates.Sort(Function(a, b)
                                                  ' Fill-in points are ordered by vertical closeness
                                                  ' to the last kept point and ignore the minimum
                                                  ' separation. NaN or infinite distances become
                                                  ' Double.MaxValue, so the comparer stays consistent
                                                  ' and those points sort last.
                                                  Dim distA As Double = Math.Abs(a.Y - topPoint.Y)
                                                  Dim distB As Double = Math.Abs(b.Y - topPoint.Y)

                                                  ' handle potential NaN or Infinity values
                                                  If Double.IsNaN(distA) OrElse Double.IsInfinity(distA) Then distA = Double.MaxValue
                                                  ' Both sides must be mapped the same way, or Sort
                                                  ' can receive contradictory results.
                                                  If Double.IsNaN(distB) OrElse Double.IsInfinity(distB) Then distB = Double.MaxValue

                                                  ' now do the comparison
                                                  Return distA.CompareTo(distB)
                                              End Function)

                    ' *******************************************************
                    '  STEP 3 ADD MORE CANIDATES IF WE HAVE LESS THAN WHAT WE NEED
                    '  loop through candidates until we have enough points or run out of candidates
                    For i As Integer = 0 To Math.Min(numPoints - filteredPoints.Count - 1, AdditionalCandidates.Count - 1)
                        filteredPoints.Add(AdditionalCandidates(i))
                    Next

                End If


                '  STEP 4 CREATE FINAL POINTS TO GET ACTUAL SLIDING SURFACES
                ' Add filtered points as actual NODE objects for surface calculations
                ' ****************************************************
                For Each point In filteredPoints
                    ' Dpoint.Y becomes the node's Z.
                    Dim node As New NODE(False)
                    node.X = point.X
                    node.Z = point.Y
                    points.Add(node)
                Next

                ' Sort by height (highest to lowest)
                points.Sort(Function(n1, n2) n2.Z.CompareTo(n1.Z))

                ' Limit to requested number of points if necessary
                If points.Count > numPoints Then
                    Dim finalPoints As New List(Of NODE)
                    ' Picks evenly spaced indices from the height-sorted list. Example: 10 points
                    ' thinned to 4 gives step 3 and indices 0, 3, 6 and 9.
                    Dim step_ As Double = CDbl(points.Count - 1) / Math.Max(1, numPoints - 1)

                    For i As Integer = 0 To numPoints - 1
                        Dim index As Integer = CInt(i * step_)
                        ' The clamp keeps rounding from stepping past the last index.
                        index = Math.Max(0, Math.Min(index, points.Count - 1))
                        finalPoints.Add(points(index))
                    Next

                    points.Clear()
                    points.AddRange(finalPoints)
                End If
            End If

            ' If we still don't have points, create basic fallback point
            If points.Count = 0 Then
                ' At least one point is always returned, taken from the start point.
                Dim node As New NODE(False)
                node.X = startPoint.X
                node.Z = startPoint.Y
                points.Add(node)
            End If
        End Sub

        ' Simplified version of point generation as extra fail safe
        ' using a basic fallback approach
        ' if the more robust method fails
        ' this simple method places points at fixed x-coordinate
        ' intervals, if this approach
        ' does not follow the surface line well
        ' it will at least ensure the process has 
        ' some entry/exit points to work with
        Private Sub GeneratePointsAlongSteepBoundary_Basic(ByRef Xground() As Double, ByRef Zground() As Double,
                                                     xMin As Double, xMax As Double, numPoints As Integer,
                                                     ByRef points As List(Of NODE), MyN As Integer,
                                                     ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            points.Clear()

            ' Calculate reasonable minimum and maximum separation distances between points
            Dim minSeparation As Double = 3.0  ' Minimum 3 units (feet or meters)
            '
            '  NOTE WE SHOULD TRANSLATE THIS TO SI UNITS BUT THIS SUB IS NOT USED IN PRODUCTION
            '
            If DS.ProjectInfo.UnitSystem > 1 Then minSeparation = 1.0  ' If units are metric

            ' Calculate the total surface length
            Dim totalLength As Double = CalculateSurfaceLength(Xground, Zground, xMin, xMax)
            If (totalLength < 1.0) Then totalLength = Math.Max(5.0, Math.Abs(xMax - xMin))

            ' Start at xMin
            Dim startPoint As Dpoint
            startPoint.X = xMin
            startPoint.Y = Y_SurfaceGeneral(MyN, xMin, DS, P3)

            ' Adjust start position to ensure reasonable spacing along the surface
            If Not AUTO_MovePointAlongSurfaceLine(startPoint, Xground, Zground, 0) Then
                startPoint.X = (xMin + xMax) / 2
                startPoint.Y = Y_SurfaceGeneral(MyN, startPoint.X, DS, P3)
            End If

            ' try to create points at specified intervals along the surface
            For i As Integer = 0 To numPoints - 1
                ' No filtering here: exactly numPoints points, one per distance step, each either
                ' on the surface line or at even x spacing.
                Dim currentDistance As Double = totalLength * i / Math.Max(1, numPoints - 1)

                ' Create new point at appropriate distance along surface line
                Dim candidatePoint As Dpoint
                candidatePoint.X = startPoint.X
                candidatePoint.Y = startPoint.Y
                If AUTO_MovePointAlongSurfaceLine(candidatePoint, Xground, Zground, currentDistance) Then
                    Dim node As New NODE(False)
                    node.X = candidatePoint.X
                    node.Z = candidatePoint.Y
                    points.Add(node)
                Else
                    ' Fallback: use direct X-coordinate sampling if surface line movement fails
                    Dim xPosition As Double = xMin + (xMax - xMin) * i / Math.Max(1, numPoints - 1)
                    Dim elevation As Double = Y_SurfaceGeneral(MyN, xPosition, DS, P3)

                    Dim node As New NODE(False)
                    node.X = xPosition
                    node.Z = elevation
                    points.Add(node)
                End If
            Next

        End Sub


        ''' <summary>
        ''' Calculate the total length of the surface line between two X coordinates
        ''' </summary>
        Private Function CalculateSurfaceLength(ByRef Xground() As Double, ByRef Zground() As Double,
                                           xMin As Double, xMax As Double) As Double
            Dim totalLength As Double = 0.0

            ' Sum the lengths of the ground segments within the range
            For i As Integer = 1 To Xground.GetUpperBound(0)
                Dim x1 As Double = Xground(i - 1)
                Dim z1 As Double = Zground(i - 1)
                Dim x2 As Double = Xground(i)
                Dim z2 As Double = Zground(i)

                ' Check if this segment overlaps with our region of interest
                Dim segMinX As Double = Math.Min(x1, x2)
                Dim segMaxX As Double = Math.Max(x1, x2)

                If segMaxX >= xMin And segMinX <= xMax Then
                    ' Calculate segment length
                    Dim segmentLength As Double = Math.Sqrt((x2 - x1) ^ 2 + (z2 - z1) ^ 2)

                    ' Adjust if segment partially overlaps
                    If (segMinX >= xMin And segMaxX <= xMax) Then
                        ' Segment fully within range
                        totalLength += segmentLength
                    Else
                        ' Segment partially overlaps - calculate portion that's in range
                        Dim overlapLength As Double = Math.Abs(x2 - x1)
                        ' A straddling segment with almost no run adds nothing, which avoids
                        ' dividing by a near-zero run.
                        If (overlapLength > 0.001) Then
                            Dim overlapStart As Double = Math.Max(xMin, segMinX)
                            Dim overlapEnd As Double = Math.Min(xMax, segMaxX)
                            ' The in-range part is taken in proportion to x overlap. Example: a
                            ' segment from x 0 to 10 rising 10 has length 14.14, and a range of 5
                            ' to 20 adds half of it, 7.07.
                            Dim overlapFraction As Double = (overlapEnd - overlapStart) / overlapLength
                            totalLength += segmentLength * overlapFraction
                        End If
                    End If
                End If
            Next

            Return totalLength
        End Function

        ''' <summary>
        ''' Generates evenly spaced points along a normal (non-steep) boundary
        ''' </summary>
        Private Sub GeneratePointsAlongNormalBoundary(xMin As Double, xMax As Double, numPoints As Integer,
                                                 ByRef points As List(Of NODE), MyN As Integer,
                                                 ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            points.Clear()

            ' Create evenly spaced points along standard boundary
            For i As Integer = 0 To numPoints - 1
                ' Example: 0 to 20 with 5 points gives 0, 5, 10, 15 and 20. One point gives only
                ' xMin, and zero points gives none.
                Dim xPos As Double = xMin + (xMax - xMin) * i / Math.Max(1, numPoints - 1)
                Dim yPos As Double = Y_SurfaceGeneral(MyN, xPos, DS, P3)
                Dim node As New NODE(False)
                node.X = xPos
                node.Z = yPos
                points.Add(node)
            Next
        End Sub

        ''' <summary>
        ''' Finds the X coordinate with the steepest slope within the range
        ''' </summary>
        Private Function FindSteepestXCoordinate(ByRef Xground() As Double, ByRef Zground() As Double,
                                            xMin As Double, xMax As Double) As Double
            ' Default to middle if no clear steep point found
            Dim bestX As Double = (xMin + xMax) / 2
            Dim maxSlope As Double = 0.0

            ' Sample the slope at sample points along the surface
            For i As Integer = 1 To Xground.GetUpperBound(0)
                Dim x1 As Double = Xground(i - 1)
                Dim z1 As Double = Zground(i - 1)
                Dim x2 As Double = Xground(i)
                Dim z2 As Double = Zground(i)

                ' Check if this segment overlaps with our region of interest
                If Math.Min(x1, x2) <= xMax And Math.Max(x1, x2) >= xMin Then
                    Dim deltaX As Double = Math.Abs(x2 - x1)
                    Dim deltaZ As Double = Math.Abs(z2 - z1)

                    ' The first near-vertical segment found wins and ends the search. The middle
                    ' of the range is returned when no overlapping segment has a slope above 0.
                    If deltaX < 0.001 Then
                        ' Near vertical segment - this is the steepest point
                        bestX = x1
                        Exit For
                    Else
                        Dim slope As Double = deltaZ / deltaX
                        If slope > maxSlope Then
                            maxSlope = slope
                            bestX = (x1 + x2) / 2
                        End If
                    End If
                End If
            Next

            Return bestX
        End Function





#Region "GENERATE CUSTOM SURFACE FROM NODES"


        ''' <summary>
        ''' Enhanced version of GenerateReasonableCustomSurfaceFromNodes that better handles steep slopes
        ''' Enhanced to ensure sliding surfaces start from the terrain using consistent terrain awareness
        ''' Uses terrain steepness analysis for more adaptive surface generation
        ''' This version adjusts surface depth based on local terrain steepness
        ''' Less aggressive tension crack detection while still checking for Tension crack geometry
        ''' </summary>
        Public Function GenerateReasonableCustomSurfaceFromNodes(ByRef MyN As Integer,
                                                            ByRef DS As DesignSection,
                                                            ByRef leftNode As NODE,
                                                            ByRef rightNode As NODE,
                                                            ByRef S As ModBorings.SurfaceLine,
                                                            ByRef nP As Integer,
                                                            ByRef DR_Side As Integer,
                                                            ByRef tempUserCode As General_SoilCode,
                                                            ByRef MyB As Boring,
                                                            ByRef MySoils As List(Of Soil),
                                                            ByRef SLS As SlopeSearch,
                                                            ByRef P3 As Project3D_Deep,
                                                            ByRef Xground() As Double,
                                                            ByRef Zground() As Double,
                                                            Optional ForceBelowWalls As Boolean = True) As Boolean
            ' *****************************************************************
            '   THIS ROUTINE IS USED TO GENERATE A REASONABLE CUSTOM SURFACE FROM THE NODES LEFTNODE AND RIGHTNODE.
            '

            ' ********************************************************************************************************
            '   SLOPE POINTS ALGORITHM : STEP SIX
            '   THE  NOdes represent the actual left and right end of this section
            '   GENERATE SURFACE CONFORMING TO IMPORTANT POINTS WHILE AVOIDING EXISTING SURFACE POINTS BELOW GROUND
            ' ********************************************************************************************************
            '
            '
            ' *********************************************************************************************************

            On Error GoTo errHandler

            ' Any runtime error jumps to errHandler, prints the message and returns False. Walls
            ' are handled before the final ground pass. That pass only lowers points, so a point
            ' placed under a wall stays there unless the project bottom raises it.
            GenerateReasonableCustomSurfaceFromNodes = False

            ' Create arrays for surface points
            Dim surfaceX(nP) As Double
            Dim surfaceY(nP) As Double
            Dim i As Integer
            Dim minTotalDepth As Double = 5
            If P3.GeneralInfo.UnitSystem > 1 Then minTotalDepth = 1.5

            ' S is replaced before any work, so on failure the caller's previous line is already
            ' gone.
            S = New ModBorings.SurfaceLine()

            ' STEP 1: Set endpoints based on draw direction
            If DR_Side <= 0 Then
                surfaceX(0) = leftNode.X
                surfaceY(0) = leftNode.Z
                surfaceX(nP) = rightNode.X
                surfaceY(nP) = rightNode.Z
            Else
                surfaceX(0) = rightNode.X
                surfaceY(0) = rightNode.Z
                surfaceX(nP) = leftNode.X
                surfaceY(nP) = leftNode.Z
            End If

            ' STEP 2: Create evenly spaced X coordinates
            For i = 1 To nP - 1
                ' Example: x0 = 10, xnP = 50 and nP = 4 give 20, 30 and 40 at indices 1 to 3.
                surfaceX(i) = surfaceX(0) + i * (surfaceX(nP) - surfaceX(0)) / nP
            Next

            ' STEP 3: Calculate terrain-aware minimum depths at each point
            Dim minDepths(nP) As Double
            CalculateTerrainAwareDepths(surfaceX, minDepths, nP, MyN, DS, P3, Xground, Zground)

            ' Find maximum minimum depth for arc parameter calculation
            Dim maxMinDepth As Double = GetMaxValueForRange(minDepths, 1, nP - 1)

            ' STEP 4: Generate parameters for a circle arc with terrain awareness
            Dim yc As Double, xc As Double, r As Double
            ' If nP < 2 the interior range is empty and maxMinDepth is 10.
            GenerateAdaptiveCircularArcParameters(
        surfaceX(0), surfaceY(0),
        surfaceX(nP), surfaceY(nP),
        yc, xc, r, maxMinDepth)

            ' STEP 5: Calculate initial arc points with terrain awareness
            Dim attempts As Integer = 1
            Dim validSurface As Boolean

            ' At most three passes, with attempts 1, 2 and 3. Each retry lowers yc by
            ' minTotalDepth but keeps xc and r, so the same circle moves down. If the third pass
            ' still clamps points, the loop ends with those clamped values and the function
            ' carries on.
            Do
                validSurface = True

                ' Generate arc points with terrain-aware minimum depths
                For i = 1 To nP - 1
                    ' Calculate original arc point
                    surfaceY(i) = yc - Math.Sqrt(Math.Max(0, r ^ 2 - (surfaceX(i) - xc) ^ 2))

                    ' Check against terrain-aware minimum depth
                    Dim maxElevation As Double = Y_SurfaceGeneral(MyN, surfaceX(i), DS, P3) - minDepths(i)
                    ' The lower half of the circle is used. Math.Max(0, ...) keeps the root real
                    ' when x lies beyond the radius, which puts the point at yc. The point is then
                    ' held at least minDepths(i) under the ground from Y_SurfaceGeneral.
                    If surfaceY(i) > maxElevation Then
                        surfaceY(i) = maxElevation
                        validSurface = False
                    End If

                    ' Verify point is safely below ground using proximity-aware method
                    If Not IsPointBelowGroundSegments(surfaceX(i), surfaceY(i), Xground, Zground) Then
                        ' This is a second check against the raw ground segments, with a 1 unit
                        ' margin. The replacement elevation comes from the lowest ground within 5
                        ' units, so on a steep face the point can drop well below the ground right
                        ' above it.
                        surfaceY(i) = GetSafeElevationBelowGround(surfaceX(i), Xground, Zground, minDepths(i))
                        validSurface = False
                    End If
                Next

                ' STEP 6: Check for any ground intersections and fix them
                For i = 2 To nP - 1
                    ' This loop starts at 2, so the segment from index 0 to index 1 is never
                    ' tested. Index 0 is never moved here, and index nP is outside the loop too,
                    ' so both end nodes keep their positions.
                    If DoesSegmentIntersectGround(surfaceX(i - 1), surfaceY(i - 1), surfaceX(i), surfaceY(i), Xground, Zground) Then
                        ' Segment intersects ground - fix it
                        If i - 1 > 0 Then
                            ' Both ends go to the lower of their current and computed elevations,
                            ' so this step only moves points down and never changes x.
                            AdjustSegmentBelowGround(surfaceX(i - 1), surfaceY(i - 1), surfaceX(i), surfaceY(i), Xground, Zground, minDepths(i - 1), minDepths(i))
                        End If
                        validSurface = False
                    End If
                Next

                ' If we've found a completely valid surface, exit the loop
                If validSurface Then
                    Exit Do
                End If

                ' Lower the center point and try again
                yc = yc - minTotalDepth
                attempts += 1
            Loop While attempts <= 3

            ' STEP 7: If ForceBelowWalls is enabled, adjust surface for walls BEFORE adjusting to ground
            If ForceBelowWalls Then
                ' Adjust surface to be below walls at both ends
                AdjustSurfaceForBelowWallsPreserveBoundary(surfaceX, surfaceY, nP, MyN, DS)
            End If

            ' STEP 8: Final check and adjustment for intersections with ground segments
            ValidateAndFixGroundIntersectionsPreserveBoundary(surfaceX, surfaceY, nP, Xground, Zground, minDepths, DS.ProjectInfo.Bottom)

            ' STEP 9: Apply tension crack detection and adjustments to the surface
            TensionCrack_AdjustSurface(surfaceX, surfaceY, DS, tempUserCode, MyB, MyN, MySoils, SLS, DR_Side, DS.UseCustomLineMode, False, P3)

            ' STEP 10: Store the new S line

            S.GenerateFromXYvalues(surfaceX, surfaceY, False, 0, 0)
            GenerateReasonableCustomSurfaceFromNodes = True

            ' True is returned only when every step above has completed.
            Exit Function
errHandler:
            Debug.Print(Err.Description)

        End Function

        ''' <summary>
        ''' Gets the maximum value in a range of array elements
        ''' </summary>
        Private Function GetMaxValueForRange(ByRef values() As Double, startIndex As Integer, endIndex As Integer) As Double
            ' Returns 10 for an empty or out-of-bounds range, for example startIndex 1 and
            ' endIndex 0 when nP = 1.
            If startIndex > endIndex OrElse startIndex < 0 OrElse endIndex >= values.Length Then
                Return 10.0 ' Default if the range is invalid
            End If

            Dim maxVal As Double = values(startIndex)
            For i As Integer = startIndex + 1 To endIndex
                maxVal = Math.Max(maxVal, values(i))
            Next

            Return maxVal
        End Function


        ''' <summary>
        ''' Modified version of AdjustSurfaceForBelowWalls that preserves left and right boundary nodes
        ''' </summary>
        Private Sub AdjustSurfaceForBelowWallsPreserveBoundary(ByRef xs() As Double, ByRef ys() As Double,
                                                          nP As Integer, MyN As Integer, ByRef DS As DesignSection)
            Dim minDesiredDepth As Double = 2.0
            ' 2 units of clearance under the wall, or 0.5 when UnitSystem > 1.
            If DS.ProjectInfo.UnitSystem > 1 Then minDesiredDepth = 0.5

            ' Process each wall
            For i As Integer = 0 To DS.GetNumberOfWalls()
                ' Staging is read from index 0 through GetNumberOfWalls inclusive.
                If DS.Staging(i).S.Item(MyN).AnyWallIsActive Then
                    Dim WallX As Double = DS.Staging(i).MyWall.X
                    ' The wall span runs between MyWall.X and the first SurfaceR point. Min and
                    ' Max below make either order work.
                    Dim WallW As Double = DS.Staging(i).S.Item(MyN).SurfaceR(0).X
                    Dim TopOfsoil As Double = DS.Staging(i).S.Item(MyN).WallBottomActive

                    ' Define wall boundaries
                    Dim BoundX1 As Double = Math.Min(WallX, WallW)
                    Dim BoundX2 As Double = Math.Max(WallX, WallW)

                    ' Track wall center for better placement
                    Dim wallCenter As Double = (WallX + WallW) / 2

                    ' First pass: Adjust interior points (not left or right boundary nodes)
                    For s As Integer = 1 To nP - 1 ' Skip first point (left boundary node)
                        ' If this point is within or intersects with wall boundaries
                        If xs(s) >= BoundX1 And xs(s) <= BoundX2 Then
                            ' Only points above TopOfsoil inside the span are moved.
                            If ys(s) > TopOfsoil Then
                                ys(s) = TopOfsoil - minDesiredDepth

                                If DS.ProjectInfo.Bottom <> 0 Then
                                    ' Bottom = 0 means no bottom limit. The limit takes precedence
                                    ' over clearance: with TopOfsoil 20 and Bottom 19.5 the point
                                    ' ends at 20.5 rather than 18.
                                    ys(s) = Math.Max(ys(s), DS.ProjectInfo.Bottom + 1)
                                End If
                            End If
                        End If
                    Next

                    ' Second pass: After handling interior points, check if we need an additional 
                    ' point at exactly the wall center for better sliding surface placement
                    Dim middlePointIndex As Integer = FindClosestNonBoundaryPointToWallCenter(xs, nP, wallCenter)
                    ' FindClosest returns -1 when nP < 2, and this test rejects it. A point
                    ' already within 0.5 of the center is left alone.
                    If middlePointIndex > 0 AndAlso middlePointIndex < nP AndAlso
               Math.Abs(xs(middlePointIndex) - wallCenter) > 0.5 Then

                        ' This point isn't already a boundary node and is close to the wall center
                        ' Force it to the exact wall center for proper sliding surface
                        ' but only if this doesn't make it crossover with neighboring points
                        Dim canModifyPoint As Boolean = True

                        ' Check if moving to wall center would create crossover with neighbors
                        Dim dirSign As Double = If(xs(nP) >= xs(0), 1.0, -1.0)
                        If middlePointIndex > 1 AndAlso (wallCenter - xs(middlePointIndex - 1)) * dirSign <= 0 Then canModifyPoint = False
                        ' These checks follow the direction of xs along the index and keep the
                        ' moved point strictly between its neighbours.
                        If middlePointIndex < nP - 1 AndAlso (xs(middlePointIndex + 1) - wallCenter) * dirSign <= 0 Then canModifyPoint = False

                        ' Also make sure it doesn't cross the boundary nodes
                        If middlePointIndex = 1 AndAlso (wallCenter - xs(0)) * dirSign <= 0 Then canModifyPoint = False
                        If middlePointIndex = nP - 1 AndAlso (xs(nP) - wallCenter) * dirSign <= 0 Then canModifyPoint = False

                        If canModifyPoint Then
                            ' Set the middle point to the exact wall center
                            xs(middlePointIndex) = wallCenter
                            ' This is set whatever the previous elevation was, so a point that was
                            ' deeper is raised to this level.
                            ys(middlePointIndex) = TopOfsoil - minDesiredDepth

                            ' Check bottom limit
                            If DS.ProjectInfo.Bottom <> 0 Then
                                ys(middlePointIndex) = Math.Max(ys(middlePointIndex), DS.ProjectInfo.Bottom + 1)
                            End If
                        End If
                    End If

                    ' Still need to check if segments between points cross the wall
                    ' even if no points are directly inside the wall
                    For s As Integer = 2 To nP - 1
                        ' Check if the segment from s-1 to s crosses the wall boundaries but neither endpoint is inside
                        If DoesSegmentCrossWall(xs(s - 1), ys(s - 1), xs(s), ys(s), BoundX1, BoundX2, TopOfsoil) Then
                            ' The segment crosses the wall - adjust one or both points
                            If (s - 1 > 0 AndAlso xs(s - 1) >= BoundX1) And xs(s - 1) <= BoundX2 And ys(s - 1) > TopOfsoil Then
                                ys(s - 1) = TopOfsoil - minDesiredDepth

                                ' Check bottom limit
                                If DS.ProjectInfo.Bottom <> 0 Then
                                    ys(s - 1) = Math.Max(ys(s - 1), DS.ProjectInfo.Bottom + 1)
                                End If
                            End If

                            ' Only endpoints inside the span and above TopOfsoil are lowered. A
                            ' crossing segment with both ends outside the span is left as it is.
                            If xs(s) >= BoundX1 And xs(s) <= BoundX2 And ys(s) > TopOfsoil Then
                                ys(s) = TopOfsoil - minDesiredDepth

                                ' Check bottom limit
                                If DS.ProjectInfo.Bottom <> 0 Then
                                    ys(s) = Math.Max(ys(s), DS.ProjectInfo.Bottom + 1)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Find the index of the closest point that is not a boundary node (index 0 or nP)
        ''' to a specified X coordinate
        ''' </summary>
        Private Function FindClosestNonBoundaryPointToWallCenter(ByRef xs() As Double, nP As Integer, wallCenterX As Double) As Integer
            ' Ties keep the lower index. Returns -1 when there are no interior points.
            Dim closestIndex As Integer = -1
            Dim closestDistance As Double = Double.MaxValue

            ' Start at index 1 to skip the first boundary node
            ' End at nP-1 to skip the last boundary node
            For i As Integer = 1 To nP - 1
                Dim distance As Double = Math.Abs(xs(i) - wallCenterX)
                If distance < closestDistance Then
                    closestDistance = distance
                    closestIndex = i
                End If
            Next

            Return closestIndex
        End Function


        ''' <summary>
        ''' Modified version of AdjustSurfaceForBelowWallsPreserveBoundary that preserves left and right boundary nodes
        ''' </summary>
        Private Sub AdjustSurfaceForBelowWallsPreserveBoundary_SIMPLE(ByRef xs() As Double, ByRef ys() As Double,
                                                          nP As Integer, MyN As Integer, ByRef DS As DesignSection)
            ' Same as the version above but without the wall-center pass, and with 2 units of
            ' clearance in either unit system.
            Dim minDesiredDepth As Double = 2.0

            ' Process each wall
            For i As Integer = 0 To DS.GetNumberOfWalls()
                If DS.Staging(i).S.Item(MyN).AnyWallIsActive Then
                    Dim WallX As Double = DS.Staging(i).MyWall.X
                    Dim WallW As Double = DS.Staging(i).S.Item(MyN).SurfaceR(0).X
                    Dim TopOfsoil As Double = DS.Staging(i).S.Item(MyN).WallBottomActive

                    ' Define wall boundaries
                    Dim BoundX1 As Double = Math.Min(WallX, WallW)
                    Dim BoundX2 As Double = Math.Max(WallX, WallW)

                    ' First pass: Adjust interior points (not left or right boundary nodes)
                    For s As Integer = 1 To nP - 1 ' Skip first point (left boundary node)
                        ' If this point is within or intersects with wall boundaries
                        If xs(s) >= BoundX1 And xs(s) <= BoundX2 Then
                            If ys(s) > TopOfsoil Then
                                ys(s) = TopOfsoil - minDesiredDepth

                                If DS.ProjectInfo.Bottom <> 0 Then
                                    ys(s) = Math.Max(ys(s), DS.ProjectInfo.Bottom + 1)
                                End If
                            End If
                        End If
                    Next

                    ' Second pass: Still need to check if segments between points cross the wall
                    ' even if no points are directly inside the wall
                    For s As Integer = 2 To nP - 1
                        ' Check if the segment from s-1 to s crosses the wall boundaries but neither endpoint is inside
                        If DoesSegmentCrossWall(xs(s - 1), ys(s - 1), xs(s), ys(s), BoundX1, BoundX2, TopOfsoil) Then
                            ' The segment crosses the wall - adjust one or both points
                            If xs(s - 1) >= BoundX1 And xs(s - 1) <= BoundX2 And ys(s - 1) > TopOfsoil Then
                                ys(s - 1) = TopOfsoil - minDesiredDepth

                                If DS.ProjectInfo.Bottom <> 0 Then
                                    ys(s - 1) = Math.Max(ys(s - 1), DS.ProjectInfo.Bottom + 1)
                                End If
                            End If

                            If xs(s) >= BoundX1 And xs(s) <= BoundX2 And ys(s) > TopOfsoil Then
                                ys(s) = TopOfsoil - minDesiredDepth

                                If DS.ProjectInfo.Bottom <> 0 Then
                                    ys(s) = Math.Max(ys(s), DS.ProjectInfo.Bottom + 1)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Validates and fixes ground intersections for all segments
        ''' Modified to preserve left and right boundary nodes
        ''' </summary>
        Private Sub ValidateAndFixGroundIntersectionsPreserveBoundary(ByRef xs() As Double, ByRef ys() As Double,
                                                                 nP As Integer, ByRef Xground() As Double, ByRef Zground() As Double,
                                                                 ByRef minDepths() As Double, projectBottom As Double)
            ' Do a final check on all segments and fix any that intersect with ground
            ' but preserve the left and right boundary nodes
            For i As Integer = 1 To nP - 1 ' Skip the first point (left boundary node)
                ' Check if this point is below ground with sufficient depth
                Dim safeElevation As Double = GetSafeElevationBelowGround(xs(i), Xground, Zground, minDepths(i))

                ' Apply project bottom constraint
                If projectBottom <> 0 Then
                    ' Bottom = 0 means no limit. Math.Min only ever lowers ys, so when the bottom
                    ' limit lifts safeElevation above a point, that point stays where it is.
                    ' Indices 0 and nP are never changed.
                    safeElevation = Math.Max(safeElevation, projectBottom + 1)
                End If

                ' Ensure point is below the safe elevation
                ys(i) = Math.Min(ys(i), safeElevation)
            Next
        End Sub

        ''' <summary>
        ''' Calculates adaptive minimum depths based on terrain characteristics
        ''' Enhanced to consider multiple factors for optimal sliding surface placement
        ''' </summary>
        Private Sub CalculateTerrainAwareDepths(ByRef xs() As Double,
                                        ByRef minDepths() As Double,
                                        nP As Integer,
                                        MyN As Integer,
                                        ByRef DS As DesignSection,
                                        ByRef P3 As Project3D_Deep,
                                        ByRef Xground() As Double,
                                        ByRef Zground() As Double)

            ' Base minimum depth parameters
            Dim baseMinimumDepth As Double = 3.0

            ' Compute the minimum depth at each point
            For i As Integer = 0 To nP
                ' Get the current ground surface elevation
                Dim currentGroundY As Double = Y_SurfaceGeneral(MyN, xs(i), DS, P3)

                ' Normalize position along surface (0 at left, 1 at right)
                Dim normalizedPosition As Double = If(nP = 0, 0, i / CDbl(nP))

                ' Sinusoidal depth variation
                Dim positionDepthFactor As Double = 5.0 * Math.Sin(normalizedPosition * Math.PI)

                ' Terrain roughness factor
                Dim localTerrainSteepness As Double = CalculateLocalTerrainSteepness(xs(i), Xground, Zground)
                ' Steepness 1 adds 6 units and steepness 0.25 adds 3.
                Dim roughnessFactor As Double = Math.Sqrt(localTerrainSteepness) * 6.0

                ' Proximity to boundary nodes
                Dim boundaryProximityReduction As Double = CalculateBoundaryProximityReduction(i, nP, xs, Zground)

                ' Compute raw minimum depth
                Dim rawMinDepth As Double = baseMinimumDepth + positionDepthFactor + roughnessFactor

                ' Apply boundary proximity reduction
                minDepths(i) = rawMinDepth * boundaryProximityReduction

                ' Cap the maximum depth to prevent extremely deep arcs
                minDepths(i) = Math.Min(minDepths(i), 15.0)

                ' Ensure we don't go below terrain by calculating maximum safe depth
                If DS.ProjectInfo.Bottom <> 0 Then
                    ' Example: ground 12 and bottom 5 allow a depth of 6. When the ground is
                    ' within 1 unit of the bottom, depth 1 is set and the floor of 2 below then
                    ' raises it.
                    Dim terrainSafeDepth As Double = currentGroundY - DS.ProjectInfo.Bottom - 1.0
                    If terrainSafeDepth > 0 Then
                        ' The floor of 2 is applied last, so it overrides both the 15 cap and the
                        ' bottom limit. Example with nP = 10 and steepness 0.25: i = 5 gives (3 +
                        ' 5 + 3) × 1.0 = 11, and i = 0 gives (3 + 0 + 3) × 0.4 = 2.4. These
                        ' constants are the same in either unit system.
                        minDepths(i) = Math.Min(minDepths(i), terrainSafeDepth)
                    Else
                        minDepths(i) = 1.0
                    End If
                End If

                ' Ensure minimum depth is at least 2 units for stability
                minDepths(i) = Math.Max(minDepths(i), 2.0)
            Next
        End Sub

        ''' <summary>
        ''' Returns 1.0, meaning no reduction, when nP &lt;= 2.
        ''' </summary>
        Private Function CalculateBoundaryProximityReduction(index As Integer, nP As Integer, ByRef xs() As Double, ByRef Zground() As Double) As Double
            ' Calculate a factor (0.4 to 1.0) that reduces depth near boundary nodes
            ' This ensures arc profile matches terrain better at the boundaries
            If nP <= 2 Then Return 1.0

            ' Calculate distance from nearest boundary (0 to 1 scale, where 0 is at boundary)
            Dim distanceFromBoundary As Double
            ' Example with nP = 10: index 2 gives 0.4, so the factor is 0.4 + 0.24 = 0.64. Index 5
            ' gives 1.0. Indices 0 and nP give 0.4.
            If index <= nP / 2 Then
                distanceFromBoundary = (index * 2.0) / nP
            Else
                distanceFromBoundary = ((nP - index) * 2.0) / nP
            End If

            ' Scale from 0.4 to 1.0 based on distance (0.4 at boundary, 1.0 at center)
            Return 0.4 + (0.6 * distanceFromBoundary)
        End Function

        Private Function CalculateLocalTerrainSteepness(x As Double, ByRef Xground() As Double, ByRef Zground() As Double) As Double
            ' First check if we're in a region with known segments
            Dim maxNearbySlope As Double = 0
            ' A segment is near when its midpoint x is within 20 units. Any near segment with run
            ' <= 0.001 returns full steepness at once. Otherwise slope 1 maps to 0.5 and slope 2
            ' or more maps to 1. No near segments gives 0.
            Dim searchRadius As Double = 20.0 ' Look at terrain within a 20 unit radius

            ' Find segments near this point and calculate their slopes
            For i As Integer = 1 To Xground.GetUpperBound(0)
                Dim x1 As Double = Xground(i - 1)
                Dim z1 As Double = Zground(i - 1)
                Dim x2 As Double = Xground(i)
                Dim z2 As Double = Zground(i)

                ' If segment midpoint is within search radius
                Dim segmentMidX As Double = (x1 + x2) / 2
                If Math.Abs(segmentMidX - x) <= searchRadius Then
                    ' Calculate segment slope (as ratio of rise to run)
                    Dim deltaX As Double = Math.Abs(x2 - x1)
                    Dim deltaZ As Double = Math.Abs(z2 - z1)

                    If deltaX > 0.001 Then
                        Dim slope As Double = (deltaZ / deltaX)
                        maxNearbySlope = Math.Max(maxNearbySlope, slope)
                    Else
                        ' Vertical segment
                        Return 1.0 ' Maximum steepness
                    End If
                End If
            Next

            ' Return a normalized steepness value (0 to 1)
            ' Convert slope to a 0-1 scale (slopes beyond 2:1 are considered very steep)
            Return Math.Min(maxNearbySlope / 2.0, 1.0)
        End Function

        ''' <summary>
        ''' Generates circular arc parameters with terrain awareness
        ''' Enhanced to better position the arc within terrain constraints
        ''' </summary>
        Private Sub GenerateAdaptiveCircularArcParameters(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                                     ByRef yc As Double, ByRef xc As Double, ByRef r As Double,
                                                     maxMinDepth As Double)
            ' Calculate arc parameters with safety clearance proportional to max minimum depth
            Dim dx As Double = x2 - x1
            ' The center is set above the higher endpoint, and xc is solved so both endpoints lie
            ' at distance r. Example: (0,10) to (20,0) with maxMinDepth 10 gives clearance 0.5, yc
            ' = 10 + 5 + 10 = 25, xc = 800 / 40 = 20 and r = 25. Both endpoints check out: 20² +
            ' 15² = 0² + 25² = 625.
            Dim dy As Double = y2 - y1

            ' For vertical or near-vertical lines, use special handling
            If Math.Abs(dx) < 0.001 Then
                ' When the endpoints share an x, the center sits at that x, half the height
                ' difference plus maxMinDepth above the higher end.
                xc = (x1 + x2) / 2.0
                ' Use larger clearance for more arc depth based on max min depth
                yc = Math.Max(y1, y2) + Math.Abs(dy) * 0.5 + maxMinDepth
                ' The radius is measured to the first endpoint.
                r = Math.Sqrt((xc - x1) ^ 2 + (yc - y1) ^ 2)
                Exit Sub
            End If

            ' For normal lines, calculate with adaptive vertical clearance
            Dim clearanceFactor As Double = Math.Max(0.5, maxMinDepth / 20.0) ' Scale clearance with min depth

            ' Set center well above the higher of the endpoints based on adaptive clearance
            yc = Math.Max(y1, y2) + clearanceFactor * Math.Abs(dy) + maxMinDepth

            ' Calculate x-coordinate of center using perpendicular bisector method
            xc = (x2 ^ 2 - 2 * yc * y2 + y2 ^ 2 - x1 ^ 2 + 2 * yc * y1 - y1 ^ 2) / (2 * dx)

            ' Calculate radius
            r = Math.Sqrt((xc - x1) ^ 2 + (yc - y1) ^ 2)
        End Sub

        ''' <summary>
        ''' Checks if a point is definitively below ground with a proper safety margin
        ''' </summary>
        Private Function IsPointBelowGroundSegments(x As Double, y As Double, ByRef Xground() As Double, ByRef Zground() As Double) As Boolean
            ' Find if a point is definitively below ground
            ' This is more reliable than the ground surface function for segment intersections

            For i As Integer = 1 To Xground.GetUpperBound(0)
                Dim x1 As Double = Xground(i - 1)
                Dim z1 As Double = Zground(i - 1)
                Dim x2 As Double = Xground(i)
                Dim z2 As Double = Zground(i)

                ' If the point is within the x-range of this segment
                If x >= Math.Min(x1, x2) And x <= Math.Max(x1, x2) Then
                    ' Calculate the ground elevation at this x-coordinate
                    Dim groundY As Double
                    ' For a vertical segment the lower end is used as the ground.
                    If Math.Abs(x2 - x1) < 0.001 Then
                        ' Vertical segment - use the lower point
                        groundY = Math.Min(z1, z2)
                    Else
                        ' Interpolate ground elevation
                        Dim fraction As Double = (x - x1) / (x2 - x1)
                        groundY = z1 + fraction * (z2 - z1)
                    End If

                    ' Point is not below ground with safety margin
                    If y >= groundY - 1.0 Then  ' 1-unit safety margin
                        ' The point fails if any segment covering its x has ground less than 1
                        ' unit above it.
                        Return False
                    End If
                End If
            Next

            ' A point whose x no segment covers counts as below ground.
            Return True
        End Function

        ''' <summary>
        ''' Gets a safe elevation below ground for a specific point
        ''' </summary>
        Private Function GetSafeElevationBelowGround(x As Double, ByRef Xground() As Double, ByRef Zground() As Double, minDepth As Double) As Double
            ' Find the lowest ground elevation near this point and position below it with proper depth
            Dim maxGroundY As Double = Double.MaxValue

            ' Any ground segment within 5 units of x on either side counts. Outside a segment the
            ' elevation is clamped to its nearer end, so the lowest ground nearby wins. Example:
            ' with ground (0,10)-(4,10)-(6,40)-(20,42) and x = 9, the first segment is in reach
            ' and gives 10. With minDepth 3 the result is 7, though the ground at x = 9 is about
            ' 40.4.
            For i As Integer = 1 To Xground.GetUpperBound(0)
                Dim x1 As Double = Xground(i - 1)
                Dim z1 As Double = Zground(i - 1)
                Dim x2 As Double = Xground(i)
                Dim z2 As Double = Zground(i)

                ' If x is in the range of this segment (with some margin)
                If x >= Math.Min(x1, x2) - 5.0 And x <= Math.Max(x1, x2) + 5.0 Then
                    ' Calculate ground elevation at this x
                    Dim groundY As Double
                    If Math.Abs(x2 - x1) < 0.001 Then
                        ' Vertical segment - use the lower point
                        groundY = Math.Min(z1, z2)
                    Else
                        ' Interpolate ground elevation (with bounds check)
                        Dim fraction As Double = Math.Max(0, Math.Min(1, (x - x1) / (x2 - x1)))
                        groundY = z1 + fraction * (z2 - z1)
                    End If

                    ' Keep track of the lowest ground point
                    maxGroundY = Math.Min(maxGroundY, groundY)
                End If
            Next

            ' If no ground found, return 0
            If maxGroundY = Double.MaxValue Then
                ' With no ground segment in reach the reference elevation is 0, so the result is
                ' just -minDepth.
                maxGroundY = 0
            End If

            ' Return a point below ground with safety margin
            Return maxGroundY - minDepth
        End Function

        ''' <summary>
        ''' Checks if a line segment intersects with any ground segment
        ''' </summary>
        Private Function DoesSegmentIntersectGround(x1 As Double, y1 As Double,
                                             x2 As Double, y2 As Double,
                                             ByRef Xground() As Double, ByRef Zground() As Double) As Boolean
            ' Simplified check - just see if any point on the line segment is above ground

            ' First get segment bounds
            Dim minX As Double = Math.Min(x1, x2)
            Dim maxX As Double = Math.Max(x1, x2)
            Dim maxY As Double = Math.Max(y1, y2)

            For i As Integer = 1 To Xground.GetUpperBound(0)
                Dim gx1 As Double = Xground(i - 1)
                Dim gz1 As Double = Zground(i - 1)
                Dim gx2 As Double = Xground(i)
                Dim gz2 As Double = Zground(i)

                ' Check for x-range overlap
                Dim segMinX As Double = Math.Min(gx1, gx2)
                Dim segMaxX As Double = Math.Max(gx1, gx2)
                Dim segMinY As Double = Math.Min(gz1, gz2)

                ' This is a coarse test. It reports a hit when the segment's higher end comes
                ' within 2 units of the lower end of any ground segment that overlaps it in x, and
                ' it never interpolates the ground line. Example: a segment topping out at 95
                ' under a ground segment running from 100 to 80 counts as a hit, since 95 >= 78,
                ' even where it lies below the ground line.
                If maxX >= segMinX And minX <= segMaxX Then
                    ' Simplified check: if the segment's upper point reaches the ground segment's min point
                    ' and x-ranges overlap, there's an intersection
                    If maxY >= segMinY - 2.0 Then ' Use 2 units tolerance
                        Return True
                    End If
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Adjusts a segment to be below ground
        ''' </summary>
        Private Sub AdjustSegmentBelowGround(ByRef x1 As Double, ByRef y1 As Double,
                                        ByRef x2 As Double, ByRef y2 As Double,
                                        ByRef Xground() As Double, ByRef Zground() As Double,
                                        minDepth1 As Double, minDepth2 As Double)
            ' Calculate safe elevations for both points
            Dim safeY1 As Double = GetSafeElevationBelowGround(x1, Xground, Zground, minDepth1)
            ' Each end uses its own minimum depth.
            Dim safeY2 As Double = GetSafeElevationBelowGround(x2, Xground, Zground, minDepth2)

            ' Take the lowest to ensure both points are safely below ground
            y1 = Math.Min(y1, safeY1)
            ' Only lowers. x1 and x2 are never changed.
            y2 = Math.Min(y2, safeY2)
        End Sub


#End Region
    End Class

End Module
