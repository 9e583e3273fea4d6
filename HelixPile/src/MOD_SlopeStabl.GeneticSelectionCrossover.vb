Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Sorts the population and fitness arrays based on fitness values
        ''' </summary>
        Private Sub SortPopulationByFitness(ByRef Population() As ModBorings.SurfaceLine, ByRef Fitness() As Double)
            ' Sorts in ascending order, so index 0 ends with the lowest fitness. Fitness must have
            ' at least as many entries as Population, matched by index. The strict > keeps equal
            ' values in their original order.
            Dim n As Integer = Population.Length

            ' Simple bubble sort for each array based on fitness values
            For i As Integer = 0 To n - 2
                For j As Integer = 0 To n - 2 - i
                    If Fitness(j) > Fitness(j + 1) Then
                        ' Swap fitness values
                        Dim tempFitness As Double = Fitness(j)
                        Fitness(j) = Fitness(j + 1)
                        Fitness(j + 1) = tempFitness

                        ' Swap surfaces
                        Dim tempSurface As ModBorings.SurfaceLine = Population(j)
                        Population(j) = Population(j + 1)
                        Population(j + 1) = tempSurface
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Performs tournament selection to choose a parent
        ''' </summary>
        Private Function TournamentSelection(ByRef Fitness() As Double, ByVal tournamentSize As Integer) As Integer
            ' CInt rounds to nearest, so picks fall in 0 to Length - 1, and Fitness must not be
            ' empty. Lower fitness wins, matching the ascending order of SortPopulationByFitness.
            Dim selectedIndex As Integer = CInt(Rnd() * (Fitness.Length - 1))
            Dim bestFitness As Double = Fitness(selectedIndex)

            ' A tournamentSize of 1 or less returns the first random pick unchanged.
            For i As Integer = 1 To tournamentSize - 1
                Dim candidateIndex As Integer = CInt(Rnd() * (Fitness.Length - 1))
                If Fitness(candidateIndex) < bestFitness Then
                    selectedIndex = candidateIndex
                    bestFitness = Fitness(candidateIndex)
                End If
            Next

            Return selectedIndex
        End Function

        ''' <summary>
        ''' Performs crossover between two parent surfaces to create a child
        ''' </summary>
        Private Sub CrossoverSurfaces(ByRef parent1 As ModBorings.SurfaceLine, ByRef parent2 As ModBorings.SurfaceLine, ByRef child As ModBorings.SurfaceLine)
            ' parent2 must have at least n + 1 points. The child's end points come only from
            ' parent1.
            Dim n As Integer = parent1.PT.GetUpperBound(0)

            ReDim child.PT(n)

            ' End points are the same for all surfaces
            child.PT(0) = parent1.PT(0)
            child.PT(n) = parent1.PT(n)

            ' Choose crossover method
            Dim crossoverMethod As Integer = CInt(Int(Rnd() * 3))

            ' Int(Rnd() * 3) gives 0, 1 or 2 with equal chance because Rnd is below 1.
            Select Case crossoverMethod
                Case 0
                    ' Single crossover point
                    Dim crossoverPoint As Integer = CInt(Rnd() * (n - 2)) + 1

                    ' crossoverPoint runs from 1 to n - 1. At n - 1, every interior point comes
                    ' from parent1.
                    For i As Integer = 1 To n - 1
                        If i <= crossoverPoint Then
                            child.PT(i) = parent1.PT(i)
                        Else
                            child.PT(i) = parent2.PT(i)
                        End If
                    Next

                Case 1
                    ' Uniform crossover (randomly select each gene from either parent)
                    For i As Integer = 1 To n - 1
                        If Rnd() < 0.5 Then
                            child.PT(i) = parent1.PT(i)
                        Else
                            child.PT(i) = parent2.PT(i)
                        End If
                    Next

                Case 2
                    ' Blend crossover (weighted average of parents)
                    For i As Integer = 1 To n - 1
                        ' Each point draws its own alpha, so a point's X and Y share one weight
                        ' but neighbouring points do not.
                        Dim alpha As Double = Rnd()

                        ' Average elevation
                        child.PT(i).Y = alpha * parent1.PT(i).Y + (1 - alpha) * parent2.PT(i).Y

                        ' Normalized X position (maintaining overall distribution)
                        Dim normX1 As Double = (parent1.PT(i).X - parent1.PT(0).X) / (parent1.PT(n).X - parent1.PT(0).X)
                        Dim normX2 As Double = (parent2.PT(i).X - parent2.PT(0).X) / (parent2.PT(n).X - parent2.PT(0).X)
                        ' X is blended as a fraction of each parent's span and mapped onto the
                        ' child's span. For example, alpha 0.25 with fractions 0.4 and 0.6 gives
                        ' 0.25 * 0.4 + 0.75 * 0.6 = 0.55.
                        Dim normX As Double = alpha * normX1 + (1 - alpha) * normX2

                        child.PT(i).X = child.PT(0).X + normX * (child.PT(n).X - child.PT(0).X)
                    Next
            End Select

            ' Ensure X values are strictly increasing
            For i As Integer = 1 To n
                ' The loop runs to n, so PT(n) can move too. For example, span 20 with n = 10
                ' gives a step of 1.0, while span 1 gives 0.05, which is raised to the 0.1 floor.
                If child.PT(i).X <= child.PT(i - 1).X Then
                    Dim minDistance As Double = 0.1
                    Dim adjustedDistance As Double = Math.Max((child.PT(n).X - child.PT(0).X) / (n * 2), minDistance)
                    child.PT(i).X = child.PT(i - 1).X + adjustedDistance
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks a surface and adjusts it if necessary to prevent common issues
        ''' </summary>
        Private Sub CheckAndAdjustSurface(ByRef surface As ModBorings.SurfaceLine, ByRef Xground() As Double, ByRef Yground() As Double)
            Dim n As Integer = surface.PT.GetUpperBound(0)

            ' Check for the right side discrepancy issue - endpoint may be too close to start points
            Dim totalWidth As Double = surface.PT(n).X - surface.PT(0).X
            Dim meanSpacing As Double = totalWidth / n

            ' For the first few points, ensure they aren't too close together
            Dim minInitialSpacing As Double = Math.Max(0.1, meanSpacing * 0.25)
            ' For example, width 20 with n = 10 gives mean spacing 2 and a minimum of 0.5. A
            ' crowded point 2 moves to its neighbour + 0.5 + 0.05.
            For i As Integer = 1 To Math.Min(3, n)
                If surface.PT(i).X - surface.PT(i - 1).X < minInitialSpacing Then
                    ' Push this point further along the X-axis
                    surface.PT(i).X = surface.PT(i - 1).X + minInitialSpacing + (i * 0.05 * minInitialSpacing)
                End If
            Next

            ' Check for reversed X-coordinates (ensuring strict monotonicity)
            For i As Integer = 1 To n
                If surface.PT(i).X <= surface.PT(i - 1).X OrElse (surface.PT(i).X - surface.PT(i - 1).X) < minInitialSpacing Then
                    ' Fix the X position
                    Dim adjustmentFactor As Double = 1.0 + (i / n) * 0.5  ' Gradually increase adjustment toward the right side
                    ' The factor grows from just above 1 to 1.5 at i = n, so with spacing 0.5 the
                    ' last step becomes 0.75. Pushing a point right can crowd the next one, so
                    ' shifts can carry on up to PT(n).
                    Dim newSpacing As Double = minInitialSpacing * adjustmentFactor
                    surface.PT(i).X = surface.PT(i - 1).X + newSpacing
                End If
            Next

            ' Ensure the last point has significant separation from the first point on the horizontal axis
            If surface.PT(n).X - surface.PT(0).X < totalWidth * 0.9 Then
                ' Last point too close to first point, recalculate X positions
                Dim leftX As Double = surface.PT(0).X
                ' Spreads interior points evenly over the width measured before the spacing
                ' passes. PT(0) and PT(n) stay where they are.
                For i As Integer = 1 To n - 1
                    Dim xFactor As Double = CDbl(i) / n
                    surface.PT(i).X = leftX + totalWidth * xFactor
                Next
            End If

            ' Check elevations for every point
            For i As Integer = 0 To n
                ' Ground elevation is 0 when either ground array is missing or empty, so the depth
                ' limits then refer to elevation 0.
                Dim groundY As Double = InterpolateGroundElevation(surface.PT(i).X, Xground, Yground)

                ' Ensure current point is at least 0.5 meter below ground
                Dim minDepth As Double = 0.5
                ' Keeps each point between 0.5 and 100 below ground. The angle passes below move Y
                ' again and do not repeat this check.
                If surface.PT(i).Y >= groundY - minDepth Then
                    surface.PT(i).Y = groundY - minDepth
                End If

                ' Also ensure not too deep below ground
                Dim maxDepth As Double = 100.0
                If surface.PT(i).Y < groundY - maxDepth Then
                    surface.PT(i).Y = groundY - maxDepth
                End If
            Next

            ' Special check for unrealistic angle jumps in the middle of the surface
            For i As Integer = 1 To n - 1
                ' 0.4π radians is 72 degrees. A point with a larger turn moves halfway toward the
                ' straight line between its neighbours, and the moved point feeds the prevAngle of
                ' the next iteration.
                Dim prevAngle As Double = Math.Atan2(surface.PT(i).Y - surface.PT(i - 1).Y, surface.PT(i).X - surface.PT(i - 1).X)
                Dim nextAngle As Double = Math.Atan2(surface.PT(i + 1).Y - surface.PT(i).Y, surface.PT(i + 1).X - surface.PT(i).X)

                ' Angle difference (absolute value)
                Dim angleDiff As Double = Math.Abs(prevAngle - nextAngle)

                ' If angle change is extreme (greater than ~72 degrees), adjust the point
                If angleDiff > Math.PI * 0.4 Then  ' Approximately 72 degrees
                    ' Calculate average angle for smoother transition
                    Dim smoothY As Double = surface.PT(i - 1).Y + (surface.PT(i).X - surface.PT(i - 1).X) / (surface.PT(i + 1).X - surface.PT(i - 1).X) * (surface.PT(i + 1).Y - surface.PT(i - 1).Y)
                    ' Blend the smooth Y with current Y
                    surface.PT(i).Y = (surface.PT(i).Y + smoothY) / 2
                End If
            Next

            ' Final check for validity - ensure no extreme segment angles
            For i As Integer = 1 To n
                ' Segments steeper than 72 degrees get a run of at least twice minInitialSpacing
                ' and 70 percent of their rise. For example, dx 0.1, dy -2 and spacing 0.5 give dx
                ' 1.0 and dy -1.4. Moving PT(i) also changes the next segment checked.
                Dim dx As Double = surface.PT(i).X - surface.PT(i - 1).X
                Dim dy As Double = surface.PT(i).Y - surface.PT(i - 1).Y
                Dim angle As Double = Math.Atan2(dy, dx)

                ' Check for excessive angles (steeper than ~72 degrees)
                If Math.Abs(angle) > Math.PI * 0.4 Then  ' ~72 degrees
                    ' Reduce the angle by moving the point
                    surface.PT(i).X = surface.PT(i - 1).X + Math.Max(dx, minInitialSpacing * 2)
                    surface.PT(i).Y = surface.PT(i - 1).Y + dy * 0.7  ' Reduce Y difference
                End If
            Next
        End Sub

        ''' <summary>
        ''' Interpolates ground elevation at a specific X coordinate
        ''' </summary>
        Private Function InterpolateGroundElevation(ByVal x As Double, ByRef Xground() As Double, ByRef Yground() As Double) As Double
            ' Handle edge cases
            If Xground Is Nothing OrElse Yground Is Nothing OrElse Xground.Length = 0 OrElse Yground.Length = 0 Then
                Return 0
            End If

            ' Xground must be ascending, and Yground must be as long as Xground. Outside the
            ' ground line the nearest end elevation is returned, with no extrapolation.
            If x <= Xground(0) Then Return Yground(0)
            If x >= Xground(Xground.Length - 1) Then Return Yground(Yground.Length - 1)

            ' Linear interpolation
            For i As Integer = 0 To Xground.Length - 2
                If x >= Xground(i) AndAlso x <= Xground(i + 1) Then
                    Dim factor As Double = (x - Xground(i)) / (Xground(i + 1) - Xground(i))
                    Return Yground(i) + factor * (Yground(i + 1) - Yground(i))
                End If
            Next

            ' Fallback
            Return Yground(0)
        End Function

        ''' <summary>
        ''' Performs more careful and robust extrapolation of a surface from previous data
        ''' </summary>
        Public Function EnhancedExtrapolateSurface(ByRef S1 As ModBorings.SurfaceLine, ByRef S2 As ModBorings.SurfaceLine, ByRef Sresult As ModBorings.SurfaceLine, ByRef Xground() As Double, ByRef Yground() As Double) As Boolean
            ' S2 must have at least n + 1 points. Each point is pushed past S2 along the S1-to-S2
            ' step: result = S2 + factor * (S2 - S1).
            Dim n As Integer = S1.PT.GetUpperBound(0)

            ReDim Sresult.PT(n)

            ' Calculate differences between S1 and S2 with a position-dependent factor
            For i As Integer = 0 To n
                ' Calculate deltas between corresponding points in the two surfaces
                Dim deltaX As Double = S2.PT(i).X - S1.PT(i).X
                Dim deltaY As Double = S2.PT(i).Y - S1.PT(i).Y

                ' Calculate a position-dependent weight factor
                Dim factor As Double = 1.0

                ' Use smaller deltas near the ends
                If i = 0 OrElse i = n Then
                    ' Halve the deltas at the end points
                    factor = 0.5
                ElseIf i = 1 OrElse i = n - 1 Then
                    ' Slightly reduce near the ends for smoother transition
                    factor = 0.75
                Else
                    ' Larger factor for middle points, peaking at the center
                    Dim posRatio As Double = CDbl(i) / CDbl(n)
                    ' With n = 10, i = 5 gives 1.5 and i = 2 gives about 1.29. End points use 0.5
                    ' and their neighbours 0.75.
                    factor = 1.0 + 0.5 * Math.Sin(Math.PI * posRatio)
                End If

                ' Apply the deltas with the position-dependent factor
                Sresult.PT(i).X = S2.PT(i).X + deltaX * factor
                Sresult.PT(i).Y = S2.PT(i).Y + deltaY * factor
            Next

            ' Apply additional checks and adjust the surface if needed
            CheckAndAdjustSurface(Sresult, Xground, Yground)
            ' Adjustment happens first, so the check sees the corrected shape. Sresult keeps the
            ' adjusted points even when False is returned.
            Return CheckSurfaceIsReasonable(Sresult, Xground, Yground)
        End Function

        ''' <summary>
        ''' Generates a normally distributed random value using Box-Muller transform
        ''' </summary>
        Public Function EnhancedNormalDelta(ByVal mean As Double, ByVal stdDev As Double) As Double
            ' Box-Muller transform for generating normally distributed random numbers
            Dim u1 As Double = 1.0 - Rnd()  ' Avoid log(0)
            ' 1 - Rnd() lies in (0, 1], so Math.Log always gets a positive argument. Only the sine
            ' half of the Box-Muller pair is used, and each call draws two new numbers.
            Dim u2 As Double = Rnd()
            Dim standardNormal As Double = Math.Sqrt(-2.0 * Math.Log(u1)) * Math.Sin(2.0 * Math.PI * u2)

            ' Scale and shift to get desired mean and standard deviation
            Return mean + stdDev * standardNormal
        End Function

        ''' <summary>
        ''' Generates an initial sliding surface with a more focused approach for difficult site conditions
        ''' </summary>
        Public Function GenerateAdvancedInitialSurface(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByVal xLeft As Double, ByVal xRight As Double, ByRef resultSurface As ModBorings.SurfaceLine, ByVal nPoints As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef SL As MOD_SlopeStabl.SlopeSearch, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef xground() As Double, ByRef zground() As Double) As Boolean
            ' Allocate the surface points
            ReDim resultSurface.PT(nPoints)

            ' Set endpoints
            resultSurface.PT(0).X = xLeft
            resultSurface.PT(nPoints).X = xRight

            ' Get y coordinates at endpoints from the ground surface
            Dim yLeft As Double = Y_SurfaceGeneral(MyN, xLeft, DS, P3)
            Dim yRight As Double = Y_SurfaceGeneral(MyN, xRight, DS, P3)

            ' Ensure endpoints are slightly below ground
            resultSurface.PT(0).Y = yLeft - 0.1
            resultSurface.PT(nPoints).Y = yRight - 0.1

            ' Find potential weak layer position - do this more thoroughly for better initialization
            Dim weakLayerDepth As Double = IdentifyPotentialWeakLayer(DS, MyB, MySoils, xLeft, xRight, MyN, P3)

            ' Generate intermediate points with improved spacing and distribution
            For i As Integer = 1 To nPoints - 1
                Dim t As Double = CDbl(i) / CDbl(nPoints)

                ' Use smooth sine-based distribution for natural surface shape
                Dim smoothDistribution As Double = 0.5 * (1 - Math.Cos(Math.PI * t))
                ' Cosine spacing packs points near both ends. With nPoints = 10, t = 0.1 gives
                ' 0.024 of the width and t = 0.5 gives 0.5.
                resultSurface.PT(i).X = xLeft + (xRight - xLeft) * smoothDistribution

                ' Get ground Y coordinate at this X position
                Dim groundY As Double = Y_SurfaceGeneral(MyN, resultSurface.PT(i).X, DS, P3)

                ' Calculate the depth with better transition between regions
                ' and improved handling of the middle portion as the likely shear zone
                Dim depthFactor As Double

                ' Use a sine distribution that peaks at the center for most typical cases
                depthFactor = Math.Sin(Math.PI * t)

                ' Calculate the final elevation - ensure it's below ground
                Dim depth As Double = weakLayerDepth * 1.5 * depthFactor
                ' Depth peaks at 1.5 times weakLayerDepth in the middle and falls toward zero at
                ' the ends. For example, weakLayerDepth 10 gives 15 at the centre.
                resultSurface.PT(i).Y = groundY - depth
            Next

            ' Adding some random variation to create diversity in the initial population
            RandomizePoints(resultSurface, 0.1)

            ' Ensure endpoints remain correct
            resultSurface.PT(0).Y = yLeft
            ' These lines replace the end Y values set 0.1 below ground earlier, so the endpoints
            ' sit exactly on the ground. ValidateSurface compares only interior points with the
            ' ground, so this passes.
            resultSurface.PT(nPoints).Y = yRight

            ' Validate the surface
            Return ValidateSurface(resultSurface, DS, SL, MyN, P3, xground, zground)
        End Function

        ''' <summary>
        ''' Identifies the most likely weak layer depth based on soil properties and stratigraphy
        ''' </summary>
        Private Function IdentifyPotentialWeakLayer(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByVal xLeft As Double, ByVal xRight As Double, ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            ' Initialize with a reasonable value
            Dim defaultDepth As Double = 15.0
            Try
                ' Get relevant slope dimensions
                Dim xMid As Double = (xLeft + xRight) / 2
                Dim yTopMid As Double = Y_SurfaceGeneral(MyN, xMid, DS, P3)

                ' Find the weakest soil layer in the vicinity
                Dim weakestLayerStrength As Double = Double.MaxValue
                Dim weakLayerDepth As Double = defaultDepth

                ' Check soil properties across the vertical profile
                ' Position conversion
                Dim conv As Double = 3

                ' The step and the top offset are 3 when UnitSystem is 1 or less, and 1 otherwise.
                If DS.ProjectInfo.UnitSystem > 1 Then conv = 1

                ' The search starts three steps below the ground at the midpoint and steps down to
                ' DS.ProjectInfo.Bottom. If the start is already below Bottom, the loop does not
                ' run and 15 is returned.
                Dim searchTopY As Double = yTopMid - 3 * conv
                ' Search from top to bottom for the weakest soil
                For yTest As Double = searchTopY To DS.ProjectInfo.Bottom Step -conv
                    Dim sv As Double = 0
                    Dim soilStrength As Double = EstimateSoilStrength(DS, MyB, MySoils, (xLeft + xRight) / 2, yTest, MyN, P3, sv)

                    ' The strict < keeps the shallowest of equal minimum strengths. Depth is
                    ' measured from the ground at the midpoint.
                    If soilStrength < weakestLayerStrength Then
                        weakestLayerStrength = soilStrength
                        weakLayerDepth = yTopMid - yTest
                    End If
                Next

                Return weakLayerDepth
            Catch ex As Exception
                ' In case of any errors, return the default value
                Return defaultDepth
            End Try
        End Function
        Private Function EstimateSoilStrength(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByVal x As Double, ByVal elevation As Double, ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef mysv As Double) As Double
            ' Default to a high strength value
            Dim defaultStrength As Double = 10000.0

            Try
                ' Calculate depth below surface
                Dim depth As Double = Y_SurfaceGeneral(MyN, x, DS, P3) - elevation
                Dim mySoil As MODsoils.Soil = SoilAt_XYZ_DS(MyN, x, elevation, DS, MyB, MySoils, SoilCodes(0), True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                ' Simple estimate of soil strength as c + σ'*tan(φ)
                ' Using average overburden pressure at that depth
                Dim sv As Double = SVE_QUICK(MyN, x, elevation, MyB, MySoils, DS, False, SoilCodes(0), P3)
                ' Math.Tan takes radians, so mySoil.FR is used as an angle in radians. The
                ' estimate is sv * tan(FR) + c * ConvC.
                Dim strength As Double = sv * Math.Tan(mySoil.FR) + mySoil.c * DS.ProjectInfo.ConvC

                ' Add a bias for the typical weak layer depth region
                ' This makes the algorithm focus more on the problem areas
                mysv = sv
                ' Between depths 10 and 15, exclusive, the estimate is halved, which pulls the
                ' weakest pick into that band.
                If depth > 10.0 AndAlso depth < 15.0 Then
                    strength *= 0.5  ' Make the strength value lower (weaker) in this typical weak layer region
                End If

                Return strength
            Catch ex As Exception
                ' When an exception occurs, mysv keeps its earlier value. The high default keeps
                ' failed points from being chosen as weakest unless every point fails.
                Return defaultStrength
            End Try
        End Function

        ''' <summary>
        ''' Adds random variation to the points of a surface
        ''' </summary>
        Private Sub RandomizePoints(ByRef surface As ModBorings.SurfaceLine, ByVal maxVariation As Double)
            ' End points are left alone. Two neighbours can move up to 2 * maxVariation relative
            ' to each other, so closely spaced points near the ends can swap order, and
            ' ValidateSurface then rejects the surface.
            For i As Integer = 1 To surface.PT.GetUpperBound(0) - 1
                surface.PT(i).X += (Rnd() * 2 - 1) * maxVariation
                surface.PT(i).Y += (Rnd() * 2 - 1) * maxVariation
            Next
        End Sub

        ''' <summary>
        ''' Validates that a surface is reasonable and within the ground
        ''' </summary>
        Private Function ValidateSurface(ByRef surface As ModBorings.SurfaceLine, ByRef DS As MOD_DesignSection.DesignSection, ByRef SL As MOD_SlopeStabl.SlopeSearch, ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Xground() As Double, ByRef Zground() As Double) As Boolean
            Dim n As Integer = surface.PT.GetUpperBound(0)

            ' Check X values are strictly increasing
            For i As Integer = 1 To n
                ' This check runs first so that X always increases. Every segment angle from Atan2
                ' below then lies between -90 and 90 degrees, and a turn can never reach 180.
                If surface.PT(i).X <= surface.PT(i - 1).X Then
                    Return False
                End If
            Next

            ' Check all vertices are below ground
            For i As Integer = 1 To n - 1
                Dim groundY As Double = Y_SurfaceGeneral(MyN, surface.PT(i).X, DS, P3)
                If surface.PT(i).Y >= groundY Then
                    Return False
                End If
            Next

            ' Check minimum depth constraint
            For i As Integer = 1 To n - 1
                If (Y_SurfaceGeneral(MyN, surface.PT(i).X, DS, P3) - surface.PT(i).Y) < 0.5 Then
                    Return False
                End If
            Next

            ' Check segment angle constraints if needed
            If SL.AngleConstraintsEnabled Then
                For i As Integer = 1 To n
                    Dim dx As Double = surface.PT(i).X - surface.PT(i - 1).X
                    Dim dy As Double = surface.PT(i).Y - surface.PT(i - 1).Y
                    ' MinAngle and MaxAngle are compared in degrees. Negative angles are segments
                    ' that descend as X increases.
                    Dim angle As Double = Math.Atan2(dy, dx) * 180 / Math.PI

                    If angle < SL.MinAngle OrElse angle > SL.MaxAngle Then
                        Return False
                    End If
                Next
            End If

            ' Check for any unusual angle changes (sudden jumps in direction)
            For i As Integer = 1 To n - 1
                ' This rejects turns over 90 degrees, a wider limit than the 72 degrees at which
                ' CheckAndAdjustSurface smooths.
                Dim prevAngle As Double = Math.Atan2(surface.PT(i).Y - surface.PT(i - 1).Y, surface.PT(i).X - surface.PT(i - 1).X)
                Dim nextAngle As Double = Math.Atan2(surface.PT(i + 1).Y - surface.PT(i).Y, surface.PT(i + 1).X - surface.PT(i).X)

                ' Angle difference in radians (0 to 2π)
                Dim angleDiff As Double = Math.Abs(prevAngle - nextAngle)

                ' If more than 90 degrees (π/2 radians), it's a suspicious sharp turn
                If angleDiff > Math.PI / 2 Then
                    Return False
                End If
            Next

            ' Check if sliding surface is intersected by the ground surface
            If SlidingSurfaceIntersectedByGround(surface, Xground, Zground) Then
                Return False
            End If

            ' Surface is valid
            Return True
        End Function
    End Class

End Module
