Imports System.Math

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        Private SurfaceValidationMap As Dictionary(Of SurfaceLine, Boolean)
        Private MyPSOParams As PSO_Parameters
        Private GlobalBestSurface As SurfaceLine ' Global best surface among all particles
        Private PSO_Random As Random

        Public Shared Sub ForceExplorationOfBoundaries(ByRef TrialSurface As SurfaceLine, ByRef SL As SlopeSearch, iteration As Integer, maxIterations As Integer)
            ' Rnd uses the global Visual Basic generator, so these pushes do not follow
            ' PSO_Random's seed. An exception keeps any change already made.
            Try
                ' Force first and last points to explore different X-position ranges
                ' Increase this behavior in the later stages of search
                Dim lastPointIndex As Integer = TrialSurface.PT.GetUpperBound(0)

                ' In later iterations (beyond 60% of max), force more extreme positions
                If iteration > maxIterations * 0.6 Then
                    ' For the last segment of search, explicitly try extreme positions
                    If Rnd() < 0.15 Then ' 15% chance in late iterations
                        ' Push first point to extreme position
                        Dim currentFS As Double
                        ' This holds the first point's X, not a safety factor.
                        currentFS = TrialSurface.PT(0).X

                        ' Calculate extreme bounds for first point
                        Dim firstPointLeftDistance As Double = SL.AUTO_XLmax - currentFS
                        ' The point moves toward the farther of AUTO_XLmin and AUTO_XLmax by a
                        ' random amount up to 30% of that distance, so it stays between its
                        ' current X and that bound. Example: bounds 0 and 10 with X = 2 give a
                        ' distance of 8 to the max, so the new X falls between 2 and 4.4.
                        Dim firstPointRightDistance As Double = currentFS - SL.AUTO_XLmin

                        ' Force to either extreme, but preference to far positions
                        If firstPointLeftDistance > firstPointRightDistance Then
                            ' Push toward max X - but not fully to the edge
                            TrialSurface.PT(0).X = currentFS + (firstPointLeftDistance * 0.3 * Rnd())
                        Else
                            ' Push toward min X - but not fully to the edge
                            TrialSurface.PT(0).X = currentFS - (firstPointRightDistance * 0.3 * Rnd())
                        End If
                    End If

                    ' Similarly for last point
                    If Rnd() < 0.15 Then ' 15% chance in late iterations
                        ' Push last point to extreme position
                        ' Use the last point's current X position
                        Dim currentlastX As Double
                        currentlastX = TrialSurface.PT(lastPointIndex).X

                        ' Calculate extreme bounds for last point
                        Dim lastPointLeftDistance As Double = Abs(SL.AUTO_XRmax - currentlastX)
                        ' Right-side bounds may be stored in either order, so these distances use
                        ' Abs, and the step below uses Sign so the point heads toward the chosen
                        ' bound whatever the order.
                        Dim lastPointRightDistance As Double = Abs(currentlastX - SL.AUTO_XRmin)

                        ' Force to either extreme, but preference to far positions
                        If lastPointLeftDistance > lastPointRightDistance Then
                            ' Push toward max X (or min, depending on right-side bound convention)
                            TrialSurface.PT(lastPointIndex).X = currentlastX + (Sign(SL.AUTO_XRmax - currentlastX) * (lastPointLeftDistance * 0.3 * Rnd()))
                        Else
                            ' Push toward min X (or max, depending on right-side bound convention)
                            TrialSurface.PT(lastPointIndex).X = currentlastX + (Sign(SL.AUTO_XRmin - currentlastX) * (lastPointRightDistance * 0.3 * Rnd()))
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Determines if both ends of the best surface lie close to their X boundaries
        ''' </summary>
        ''' <param name="BestSurface">The current best surface</param>
        ''' <param name="SL">Slope search parameters with X range</param>
        ''' <returns>True if both ends are within 20% of a boundary, False otherwise</returns>
        Public Shared Function IsSearchTrappedNearBoundaries(ByRef BestSurface As SurfaceLine, ByRef SL As SlopeSearch) As Boolean
            Try
                Dim lastPointIndex As Integer = BestSurface.PT.GetUpperBound(0)
                Dim firstX As Double = BestSurface.PT(0).X
                Dim lastX As Double = BestSurface.PT(lastPointIndex).X

                ' Define threshold for how close to boundary counts as "near"
                ' E.g., within 20% of the range from either boundary
                Dim leftRange As Double = SL.AUTO_XLmax - SL.AUTO_XLmin
                Dim rightRange As Double = Abs(SL.AUTO_XRmax - SL.AUTO_XRmin)

                ' Calculate distance from each boundary (normalized 0-1)
                Dim leftProximity As Double = Math.Min(firstX - SL.AUTO_XLmin, SL.AUTO_XLmax - firstX) / leftRange
                ' Proximity is the distance to the nearer bound divided by the range: 0 at a bound
                ' and 0.5 at the middle. Example: range 0 to 10 with X = 1.5 gives 0.15, which
                ' counts as near. An X outside the range gives a negative value and also counts as
                ' near. A zero range gives NaN, which fails the test.
                Dim rightProximity As Double = Math.Min(Abs(lastX - SL.AUTO_XRmin), Abs(SL.AUTO_XRmax - lastX)) / rightRange

                ' Consider "trapped" if BOTH ends are within 20% of their nearest boundary
                If leftProximity < 0.2 AndAlso rightProximity < 0.2 Then
                    Return True  ' Both ends near boundaries
                Else
                    Return False ' At least one end away from its boundary
                End If
            Catch ex As Exception
                ' Any exception, such as a missing PT array, reports the search as not trapped.
                Return False
            End Try
        End Function

        Public Shared Sub GenerateExplorationSurfacesAcrossFullRange(ByRef SL As SlopeSearch, ByRef DS As DesignSection, MyN As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, NumVertices As Integer, ByRef explorationSurfaces As List(Of SurfaceLine), numSurfaces As Integer, ExpandedSearch As Boolean, ByRef xgr() As Double, ByRef ygr() As Double)

            ' Enhanced method to explicitly create surfaces with extreme X positions
            Try
                ' Clear previous surfaces
                explorationSurfaces.Clear()


                ' Part 1: Create surfaces that cover the full range
                For i As Integer = 0 To numSurfaces - 1
                    Try
                        ' Calculate position percentages going from min to max
                        Dim posPercent As Double = i / (numSurfaces - 1)
                        ' The left end sweeps from its min to its max while the right end sweeps
                        ' from max to min. Before jitter, the first surface pairs AUTO_XLmin with
                        ' AUTO_XRmax and the last pairs AUTO_XLmax with AUTO_XRmin. Example: with
                        ' 5 surfaces, i = 1 gives 0.25 for the left and 0.75 for the right.
                        Dim rightPercent As Double = (numSurfaces - 1 - i) / (numSurfaces - 1)

                        ' Create reasonable left and right values that explicitly cover the ranges
                        Dim leftXValue As Double = SL.AUTO_XLmin + posPercent * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                        Dim rightXValue As Double = SL.AUTO_XRmin + rightPercent * (SL.AUTO_XRmax - SL.AUTO_XRmin)

                        ' Add some randomness while maintaining general position
                        Dim leftDelta As Double = (Rnd() - 0.5) * (SL.AUTO_XLmax - SL.AUTO_XLmin) * 0.1
                        ' Jitter is up to ±5% of each range and is clamped afterwards, so an end
                        ' sitting at a bound can only move inward.
                        Dim rightDelta As Double = (Rnd() - 0.5) * (SL.AUTO_XRmax - SL.AUTO_XRmin) * 0.1

                        leftXValue += leftDelta
                        rightXValue += rightDelta

                        ' Enforce boundaries
                        leftXValue = Math.Max(SL.AUTO_XLmin, Math.Min(SL.AUTO_XLmax, leftXValue))
                        ' Min and Max of the two right bounds are used because they may be stored
                        ' in either order.
                        rightXValue = Math.Max(Math.Min(SL.AUTO_XRmin, SL.AUTO_XRmax), Math.Min(Math.Max(SL.AUTO_XRmin, SL.AUTO_XRmax), rightXValue))

                        ' Create a single surface with this configuration
                        Dim explorationSurface As New SurfaceLine()

                        ' The newer generator is tried first and the older one only if it fails. A
                        ' surface that fails both, or throws, is dropped, so the list can end up
                        ' shorter than numSurfaces.
                        Dim isValid As Boolean = GenerateReasonableCustomSurfaceNew(MyN, DS, leftXValue, rightXValue, explorationSurface, NumVertices, DR_Side, tempUserCode, MyB, MySoils, SL, P3)

                        If Not isValid Then
                            isValid = GenerateReasonableCustomSurface(MyN, DS, leftXValue, rightXValue, explorationSurface, NumVertices, DR_Side, tempUserCode, MyB, MySoils, SL, P3)
                        End If

                        If isValid Then
                            explorationSurfaces.Add(explorationSurface)
                        End If

                    Catch ex As Exception
                    End Try
                Next


            Catch ex As Exception
            End Try

            If ExpandedSearch Then
                ' This call runs outside the Try, so its exceptions reach the caller; its surfaces
                ' are appended after the range sweep.
                GenerateEnhancedSoftLayerExplorationSurfaces(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, NumVertices, explorationSurfaces, xgr, ygr)
            End If
        End Sub

        Public Shared Function GetMaxGroundElevation(ByRef Xground() As Double, ByRef Zground() As Double) As Double
            Dim zMax As Double = Double.MinValue

            ' Zground must have at least as many entries as Xground. An empty array returns
            ' Double.MinValue.
            For i As Integer = 0 To Xground.GetUpperBound(0)
                If (Zground(i) > zMax) Then zMax = Zground(i)
            Next

            Return zMax
        End Function

        Private Function GetMinGroundElevation(ByRef Xground() As Double, ByRef Zground() As Double) As Double
            Dim zMin As Double = Double.MaxValue

            ' An empty array returns Double.MaxValue.
            For i As Integer = 0 To Xground.GetUpperBound(0)
                If (Zground(i) < zMin) Then zMin = Zground(i)
            Next

            Return zMin
        End Function


        ''' <summary>
        ''' Generates sliding surfaces that connect entry and exit points
        ''' for slope stability analysis on steep terrain
        ''' </summary>
        ''' <param name="SL">Slope search parameters with X range</param>
        ''' <param name="DS">Design section</param>
        ''' <param name="MyN">Index passed on to the surface generators</param>
        ''' <param name="DR_Side">Side of the slope</param>
        ''' <param name="tempUserCode">Soil code</param>
        ''' <param name="MyB">Boring</param>
        ''' <param name="MySoils">Soil properties</param>
        ''' <param name="NumVertices">Number of vertices of each surface</param>
        ''' <param name="explorationSurfaces">List receiving the generated surfaces</param>
        ''' <param name="numSurfaces">The number of desired surfaces to be generated</param>
        Public Shared Sub GenerateExplorationSurfacesForSteepTerrain(ByRef SL As SlopeSearch, ByRef DS As DesignSection, MyN As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, NumVertices As Integer, ByRef explorationSurfaces As List(Of SurfaceLine), numSurfaces As Integer, ByRef xgr() As Double, ByRef ygr() As Double)

            ' Every failure is swallowed, and the caller sees only fewer surfaces. Unlike the
            ' full-range method, the list is not cleared first, so new surfaces are appended.
            Try
                ' Create lists to store entry and exit points (we need more points than actual surfaces)
                Dim entryPoints As New List(Of NODE)()
                Dim exitPoints As New List(Of NODE)()
                ' At least 10 candidate points are requested even when fewer surfaces are wanted,
                ' giving the index patterns more to choose from.
                Dim pointsCount As Integer = Math.Max(numSurfaces, 10) ' Get at least 10 potential points

                ' Generate entry and exit points based on terrain and constraints
                Dim tempSurfaceObj As New SlidingSurface()
                ' The point and surface generators are instance methods, so a throwaway
                ' SlidingSurface is used to call them from this Shared method.
                Dim pointsGenerated As Boolean = tempSurfaceObj.GenerateEntryExitPointsForSteepSurface(MyN, DS, SL, DR_Side, P3, xgr, ygr, pointsCount, entryPoints, exitPoints)

                If pointsGenerated Then

                    ' Create surfaces using different entry-exit combinations
                    Dim surfacesCreated As Integer = 0
                    ' This allows up to three attempts per requested surface; the loop stops early
                    ' once numSurfaces surfaces have passed.
                    Dim maxAttempts As Integer = numSurfaces * 3 ' Allow some failed attempts

                    For attempt As Integer = 0 To maxAttempts - 1

                        ' Don't try to create more than requested
                        If (surfacesCreated >= numSurfaces) Then Exit For

                        Try
                            ' Select entry and exit points using different strategies
                            ' This gives a good mixture of combinations across the available points
                            Dim entryIndex As Integer
                            Dim exitIndex As Integer

                            ' Use different strategies based on attempt number to ensure varied surfaces
                            Select Case (attempt Mod 5)
                                Case 0 ' Sequential-ish pattern
                                    ' Example: attempt 10 with 10 points and 30 attempts picks
                                    ' index 100 \ 30 = 3.
                                    entryIndex = (attempt * entryPoints.Count) \ maxAttempts
                                    exitIndex = (attempt * exitPoints.Count) \ maxAttempts
                                Case 1 ' Reverse sequence
                                    entryIndex = entryPoints.Count - 1 - ((attempt * entryPoints.Count) \ maxAttempts)
                                    exitIndex = exitPoints.Count - 1 - ((attempt * exitPoints.Count) \ maxAttempts)
                                Case 2 ' Alternate pattern
                                    ' This case runs only for attempts 2, 7, 12 and so on, so the
                                    ' parity alternates between runs. attempt \ 2 can exceed the
                                    ' list length, and the clamp below absorbs that.
                                    entryIndex = If((attempt Mod 2 = 0), attempt \ 2, entryPoints.Count - 1 - (attempt \ 2))
                                    exitIndex = If((attempt Mod 2 = 1), attempt \ 2, exitPoints.Count - 1 - (attempt \ 2))
                                Case 3 ' Stepped pattern
                                    entryIndex = ((attempt \ 3) * 2) Mod entryPoints.Count
                                    exitIndex = ((attempt \ 3) * 2) Mod exitPoints.Count
                                Case 4 ' Random pattern
                                    ' CInt rounds to nearest, so the first and last indices come
                                    ' up about half as often as the others.
                                    entryIndex = CInt(Rnd() * (entryPoints.Count - 1))
                                    exitIndex = CInt(Rnd() * (exitPoints.Count - 1))
                            End Select

                            ' Ensure indices are within bounds
                            entryIndex = Math.Max(0, Math.Min(entryIndex, entryPoints.Count - 1))
                            exitIndex = Math.Max(0, Math.Min(exitIndex, exitPoints.Count - 1))

                            ' Create new surface using SPECIALIZED function
                            Dim newSurface As New SurfaceLine()

                            ' Call specialized steep surface generator
                            If tempSurfaceObj.GenerateReasonableCustomSurfaceFromNodes(MyN, DS,
                                                                              entryPoints(entryIndex),
                                                                              exitPoints(exitIndex),
                                                                              newSurface, NumVertices,
                                                                              DR_Side, tempUserCode,
                                                                              MyB, MySoils, SL, P3, xgr, ygr, True) Then


                                ' Verify the surface meets slope angle criteria
                                If SlopeSurfaceMeetsAngleLimitCriteria(newSurface, xgr, ygr, SL) Then
                                    explorationSurfaces.Add(newSurface)
                                    surfacesCreated += 1
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If

            Catch ex As Exception
            End Try

        End Sub

        Private Sub SetSurfaceValidity(ByRef surface As SurfaceLine, ByRef isValid As Boolean)
            If surface IsNot Nothing Then
                ' Add alone would throw on an existing key, so an existing entry is overwritten
                ' instead.
                If SurfaceValidationMap.ContainsKey(surface) Then
                    SurfaceValidationMap(surface) = isValid
                Else
                    SurfaceValidationMap.Add(surface, isValid)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Updates a particle's velocity according to PSO dynamics
        ''' </summary>
        ''' <param name="particle">Particle to update</param>
        ''' <param name="iteration">Current iteration number</param>
        Private Sub UpdateParticleVelocity(ByRef particle As PSO_Particle, ByRef iteration As Integer)

            ' Get the surface's length for array indexing
            Dim n As Integer = particle.Surface.PT.GetUpperBound(0)

            ' Initialize global best if needed (done in Initialize as well, but for safety)
            If GlobalBestSurface Is Nothing OrElse GlobalBestSurface.PT Is Nothing Then
                ' With no global best yet, the particle's own personal best object becomes the
                ' global best. SurfaceLine is a reference type, so both names point to the same
                ' surface.
                If particle.PersonalBest IsNot Nothing AndAlso particle.PersonalBest.PT IsNot Nothing Then
                    ' Use the first particle's best as the initial global best
                    GlobalBestSurface = particle.PersonalBest
                Else
                    ' Can't optimize PSO when personal best is missing
                    Exit Sub
                End If
            End If

            ' Make sure global best surface has the correct dimensions
            If GlobalBestSurface.PT.GetUpperBound(0) <> n Then
                ' On a vertex-count mismatch the global best is rebuilt from this particle's
                ' current points. That makes the social term zero for this update and changes the
                ' global best every later particle sees.
                GlobalBestSurface = New SurfaceLine()
                GlobalBestSurface.PT = New Dpoint(n) {}
                For i As Integer = 0 To n
                    GlobalBestSurface.PT(i) = particle.Surface.PT(i)
                Next
            End If

            ' Update velocity for each node in the surface
            For i As Integer = 0 To n
                ' PSO velocity update formula:
                ' v = w*v + c1*r1*(pBest - current) + c2*r2*(gBest - current)
                ' where:
                ' w = inertia weight
                ' c1 = cognitive coefficient
                ' c2 = social coefficient
                ' r1, r2 = random values [0,1]
                ' pBest = personal best
                ' gBest = global best

                ' X coordinate velocity update
                Dim inertiaX As Double = MyPSOParams.InertiaWeight * particle.Velocity.PT(i).X
                ' PersonalBest.PT must have at least n + 1 points; only the global best's size is
                ' checked.
                Dim cognitiveX As Double = MyPSOParams.CognitiveCoeff * PSO_Random.NextDouble() * (particle.PersonalBest.PT(i).X - particle.Surface.PT(i).X)
                Dim socialX As Double = MyPSOParams.SocialCoeff * PSO_Random.NextDouble() * (GlobalBestSurface.PT(i).X - particle.Surface.PT(i).X)
                ' Example: w = 0.7, v = 1, c1 = 1.5, r1 = 0.4, pBest - current = 2, c2 = 1.5, r2 =
                ' 0.5 and gBest - current = -1 give 0.7 + 1.2 - 0.75 = 1.15.
                particle.Velocity.PT(i).X = inertiaX + cognitiveX + socialX

                ' Y coordinate velocity update (except for end points which should stay at 0)
                If (i > 0 And i < n) Then
                    Dim inertiaY As Double = MyPSOParams.InertiaWeight * particle.Velocity.PT(i).Y
                    Dim cognitiveY As Double = MyPSOParams.CognitiveCoeff * PSO_Random.NextDouble() * (particle.PersonalBest.PT(i).Y - particle.Surface.PT(i).Y)
                    Dim socialY As Double = MyPSOParams.SocialCoeff * PSO_Random.NextDouble() * (GlobalBestSurface.PT(i).Y - particle.Surface.PT(i).Y)
                    particle.Velocity.PT(i).Y = inertiaY + cognitiveY + socialY
                Else
                    ' End points should have 0 Y velocity as they'll be fixed to ground
                    particle.Velocity.PT(i).Y = 0
                End If

                ' Clamp velocity to stay within bounds
                ClampVelocity(particle.Velocity.PT(i))
            Next
        End Sub

        ''' <summary>
        ''' Applies random small disturbances to the surface to increase exploration
        ''' </summary>
        ''' <param name="Surface">Surface to perturb</param>
        ''' <param name="SL">Slope search parameters with X range</param>
        Private Sub PerturbSurface(ByRef surface As SurfaceLine, ByRef SL As SlopeSearch, ByRef Xground() As Double, ByRef Zground() As Double, ByRef perturbationFactor As Double)
            If surface.PT Is Nothing Then
                Exit Sub
            End If

            ' Make a backup in case the perturbation makes the surface unstable
            Dim originalSurface As New SurfaceLine()
            ' The backup is taken before any change, so a failed angle check restores the incoming
            ' surface and discards the repair as well.
            surface.Copy(surface, originalSurface)

            ' Get surface dimensions
            Dim n As Integer = surface.PT.GetUpperBound(0)

            ' Determine appropriate perturbation scale based on X range size
            Dim perturbationScale As Double = 1.0

            If (SL.AUTO_DXi <> 0) Then
                ' Each interior coordinate moves by up to a quarter of this scale either way.
                ' Example: AUTO_DXi = 2 and a factor of 0.5 give a scale of 1 and offsets within
                ' ±0.25.
                perturbationScale = SL.AUTO_DXi * perturbationFactor
            Else
                perturbationScale = 1.0 * perturbationFactor
            End If

            ' Apply small random perturbations to interior points
            For i As Integer = 1 To n - 1
                Dim perturbX As Double = (PSO_Random.NextDouble() - 0.5) * perturbationScale * 0.5
                Dim perturbY As Double = (PSO_Random.NextDouble() - 0.5) * perturbationScale * 0.5

                surface.PT(i).X += perturbX
                surface.PT(i).Y += perturbY
            Next

            ' Validate and repair the surface
            ValidateAndRepairSurface(surface, Xground, Zground, DR_Side)

            ' Verify stability by checking angles
            If (Xground IsNot Nothing AndAlso Zground IsNot Nothing) AndAlso Not SlopeSurfaceMeetsAngleLimitCriteria(surface, Xground, Zground, SL) Then
                ' Perturbed surface fails the angle limits, revert
                originalSurface.Copy(originalSurface, surface)
            End If
        End Sub

        ''' <summary>
        ''' Initializes velocity vector for a new particle
        ''' </summary>
        ''' <param name="particle">Particle to initialize velocity for</param>
        ''' <param name="SL">Slope search parameters</param>
        Private Sub InitializeParticleVelocity(ByRef particle As PSO_Particle, ByRef SL As SlopeSearch)
            ' Create velocity surface with same dimensions
            particle.Velocity = New SurfaceLine()
            Dim n As Integer = particle.Surface.PT.GetUpperBound(0)
            particle.Velocity.PT = New Dpoint(n) {}

            ' Initialize with small random velocities based on X range
            Dim velocityScale As Double = 0.5 ' Default velocity scale
            If SL.AUTO_DXi <> 0 Then
                ' Starting velocities are uniform within ±half this scale in each coordinate.
                velocityScale = SL.AUTO_DXi
            End If

            For i As Integer = 0 To n
                particle.Velocity.PT(i) = New Dpoint()
                particle.Velocity.PT(i).X = (PSO_Random.NextDouble() - 0.5) * velocityScale
                particle.Velocity.PT(i).Y = (PSO_Random.NextDouble() - 0.5) * velocityScale

                ' End points have no Y velocity since they're fixed
                If i = 0 Or i = n Then
                    particle.Velocity.PT(i).Y = 0
                End If
            Next
        End Sub

        ''' <summary>
        ''' Evaluates a particle's surface and stores the result if successful
        ''' </summary>
        ''' <param name="particle">The particle to evaluate</param>
        Private Sub EvaluateParticle(ByRef particle As PSO_Particle,
                       ByRef MyN As Integer,
                       ByRef DS As DesignSection,
                       ByRef tempUserCode As General_SoilCode,
                       ByRef DR_Side As Integer,
                       ByRef MyB As Boring,
                       ByRef MySoils As List(Of Soil),
                       ByRef SL As SlopeSearch,
                       ByRef Windex As Integer,
                       ByRef UserSoilCase1 As Integer,
                       ByRef UseCustomLineMode As Boolean,
                       ByRef Xground() As Double,
                       ByRef Zground() As Double,
                       ByRef UseSlopeCodeB As Boolean,
                       ByRef y3Dmin As Double,
                       ByRef y3Dmax As Double,
                       ByRef MyScratch As ScratchWriter,
                       ByRef OptRecordScratch As Boolean,
                       ByRef P3 As Project3D_Deep)

            Try
                particle.IsValid = False
                ' This value stays on every failure path below, so an unscored particle always
                ' reads as stable.
                particle.CurrentFS = 1000000 ' Default to high safety factor (stable)

                ' Early validation - Check if surface meets slope angle criteria before analysis
                If particle.Surface IsNot Nothing AndAlso particle.Surface.PT IsNot Nothing AndAlso
           SlopeSurfaceMeetsAngleLimitCriteria(particle.Surface, Xground, Zground, SL) Then

                    ' Create a temporary surface object for analysis
                    Dim tempAntiSurface As New SlidingSurface()

                    ' Extra variables needed for AnalyzeSlopeStabilityCase call
                    Dim tempSP As New SlopePoint
                    ' These analysis outputs are locals and are discarded; only FSrot and the
                    ' surface copies are kept.
                    Dim tempFactor As Double = 0.0
                    Dim tempPgrnd As New Dpoint()
                    Dim tempCutBack As New Dpoint()
                    Dim tempAcative As Double = SL.A_act
                    Dim tempAPassive As Double = SL.A_pas
                    Dim CalcONLYonLL_ As Boolean = False
                    Dim PGE35 As New Dpoint()
                    Dim SeismicAdded_ As Boolean = False
                    Dim UserLAyeringPu_ As Double = 1.0
                    Dim DDeepTipOnlyAnalysis As Boolean = True

                    ' Evaluate the particle's slope stability
                    Dim returnValue As Integer = tempAntiSurface.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, tempSP, tempFactor, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempPgrnd, tempCutBack, tempAcative, tempAPassive, particle.Surface, UseSlopeCodeB, y3Dmin, y3Dmax, UserLAyeringPu_, CalcONLYonLL_, PGE35, SeismicAdded_, DDeepTipOnlyAnalysis, MyScratch, OptRecordScratch, P3.WallSections, P3)

                    ' Check if the analysis completed successfully and we have a valid FS
                    If returnValue >= 0 AndAlso tempAntiSurface.FSrotExists AndAlso
               tempAntiSurface.FSrot > 0.5 AndAlso tempAntiSurface.FSrot < 10 Then

                        particle.CurrentFS = tempAntiSurface.FSrot
                        particle.IsValid = True

                        ' Store a clone of the analyzed surface
                        particle.CurrentSlidingSurface = CType(tempAntiSurface.MemberwiseClone(), SlidingSurface)

                        ' Also update the original SearchSet's SlidingSurface
                        If particle.SearchSet IsNot Nothing Then
                            tempAntiSurface.CopyTo(particle.SearchSet.MySur)
                            ' Also copy the slices with their complete force information
                            tempAntiSurface.CopySlicesTo(particle.SearchSet.MySur)

                            ' This is a second, separate shallow clone. SF and
                            ' CurrentSlidingSurface are different objects that share the same
                            ' inner data.
                            particle.SearchSet.SF = CType(tempAntiSurface.MemberwiseClone(), SlidingSurface)
                            particle.SearchSet.Calculated = True
                        End If

                        ' Returning here skips the invalid reset that follows.
                        Return
                    End If
                End If

                ' Invalid surface (didn't meet angle criteria or analysis failed)
                particle.IsValid = False
                particle.CurrentFS = 1000000 ' Indicate stable (no failure possible)

                ' If the particle's surface didn't meet criteria, don't use it
                If particle.CurrentSlidingSurface Is Nothing Then
                    particle.CurrentSlidingSurface = New SlidingSurface()
                End If
                particle.CurrentSlidingSurface.FSrotExists = False

            Catch ex As Exception
                ' General error handling
                particle.IsValid = False
                particle.CurrentFS = 1000000
                If particle.CurrentSlidingSurface Is Nothing Then
                    particle.CurrentSlidingSurface = New SlidingSurface()
                End If
                particle.CurrentSlidingSurface.FSrotExists = False
            End Try
        End Sub


        ''' <summary>
        ''' Validates and repairs a surface to ensure it meets all constraints
        ''' </summary>
        ''' <param name="surface">Surface to validate and repair</param>
        Public Sub ValidateAndRepairSurface(ByRef surface As SurfaceLine, ByRef Xground() As Double, ByRef zGround() As Double, Optional ByRef DR_Side As Integer = 0)
            ' This method checks and repairs a surface to ensure it meets minimum constraints
            ' 1. Check minimum slice width
            ' 2. Widen narrow slices
            ' 3. Ensure endpoints stay on ground
            ' 4. Apply smoothing where needed

            If surface.PT Is Nothing Then
                Exit Sub
            End If

            ' Get surface properties
            Dim n As Integer = surface.PT.GetUpperBound(0)

            ' 1. Enforce minimum slice width
            Dim minSliceWidth As Double = 1.2
            ' Widths are enforced left to right, so pushing one point right carries every later
            ' point with it and can lengthen the surface. Example: X = 0, 0.5, 1.0 becomes 0, 1.2,
            ' 2.4.
            For i As Integer = 1 To n
                If surface.PT(i).X - surface.PT(i - 1).X < minSliceWidth Then
                    ' Adjust X coordinate to maintain minimum width
                    surface.PT(i).X = surface.PT(i - 1).X + minSliceWidth
                End If
            Next

            ' 2. Widen narrow slices where the next slice leaves room
            For iteration As Integer = 1 To 2 ' Multiple passes for more thorough repair

                Dim adjustX As Double

                For i As Integer = 1 To n - 1
                    ' Check if slice is too narrow
                    Dim prevSliceWidth As Double = surface.PT(i).X - surface.PT(i - 1).X
                    ' Look at the width of the next slice
                    Dim nextSliceWidth As Double = surface.PT(i + 1).X - surface.PT(i).X
                    If prevSliceWidth < 1.0 AndAlso i < n - 1 Then
                        ' Only shift the point if the next slice has room
                        If nextSliceWidth > 1.5 Then
                            adjustX = Math.Min(0.5, nextSliceWidth - 1.0)
                            surface.PT(i).X += adjustX
                        Else
                            ' If next slice is already narrow, use minimum width for previous
                            surface.PT(i).X = surface.PT(i - 1).X + 1.0
                        End If
                    End If

                Next
            Next

            ' Re-apply minimum slice width constraint (the adjustment might have made it narrower)
            For i As Integer = 1 To n
                If surface.PT(i).X - surface.PT(i - 1).X < 0.9 Then
                    surface.PT(i).X = surface.PT(i - 1).X + 0.9
                End If
            Next

            ' 3. Ensure endpoints stay on ground
            Dim groundY As Double
            ' Only one end is placed on the ground: the last point when DR_Side <= 0, the first
            ' otherwise. If Find_VALatX returns False, that end's Y is left unchanged.
            If DR_Side <= 0 Then

                ' For full surfaces, make sure right end is on the ground
                groundY = 0
                If Find_VALatX(Xground, zGround, surface.PT(n).X, groundY, 0) Then
                    surface.PT(n).Y = groundY
                End If
            Else
                ' For dr_side surfaces, first point needs to be on the ground
                groundY = 0
                If Find_VALatX(Xground, zGround, surface.PT(0).X, groundY, 0) Then
                    surface.PT(0).Y = groundY
                End If
            End If

            ' 4. Apply moderate smoothing where slope angle changes are very abrupt
            For i As Integer = 1 To n
                Dim prevSlope As Double = (surface.PT(i).X - surface.PT(i - 1).X)
                Dim currentSlope As Double = (surface.PT(i).Y - surface.PT(i - 1).Y)

                ' Only smooth significant horizontal distance cases; the end placed on the ground stays there
                If prevSlope > 0 AndAlso Not (DR_Side <= 0 AndAlso i = n) Then
                    ' Angles are measured from horizontal and are positive when the surface rises
                    ' left to right. Example: dx = 2 and dy = 10 give about 78.7 degrees, which is
                    ' above 75, so dy becomes 2 × tan 75 ≈ 7.46.
                    Dim angleRad As Double = Math.Atan(currentSlope / prevSlope)
                    Dim angleDeg As Double = angleRad * 180 / Math.PI

                    ' Angle limits
                    Dim maxAngle As Double = 75.0
                    Dim minAngle As Double = -82.0
                    ' Use a stricter upper limit on the critical half of the surface
                    If DR_Side <= 0 Then
                        ' Right half is critical here
                        If i > n / 2 Then
                            maxAngle = 70.0
                        End If
                    Else
                        ' Left half is critical here
                        If i <= n / 2 Then
                            maxAngle = 70.0
                        End If
                    End If

                    ' Apply transition smoothing only for truly excessive slopes
                    If angleDeg > maxAngle Then
                        Dim uprightTan As Double = Math.Tan(maxAngle * Math.PI / 180)
                        Dim siteX As Double = prevSlope * uprightTan


                        ' Set new position to create acceptable slope
                        surface.PT(i).Y = surface.PT(i - 1).Y + siteX

                    ElseIf angleDeg < minAngle Then
                        ' Set new position to create acceptable slope
                        Dim uprightTan As Double = Math.Tan(minAngle * Math.PI / 180)
                        Dim siteX As Double = prevSlope * uprightTan

                        ' Set new position to create acceptable slope
                        surface.PT(i).Y = surface.PT(i - 1).Y + siteX
                    End If
                End If
            Next

            ' 5. Final validation check - ensure no slices are too narrow
            ValidateSliceWidths(surface)

            ' 6. Smooth any remaining transitions
            SmoothSurfaceTransitions(surface, DR_Side)
        End Sub

        ''' <summary>
        ''' Validates and repairs slice widths only (no angle changes)
        ''' </summary>
        ''' <param name="surface">Surface to validate and repair</param>
        Private Sub ValidateSliceWidths(ByRef surface As SurfaceLine)
            If surface.PT Is Nothing Then
                Exit Sub
            End If

            Dim n As Integer = surface.PT.GetUpperBound(0)

            ' Minimum slice width
            Dim minWidth As Double = 0.8

            For i As Integer = 1 To n
                Dim sliceWidth As Double = surface.PT(i).X - surface.PT(i - 1).X

                If sliceWidth < minWidth Then
                    ' Adjust this point's X
                    If i = n Then
                        ' If last point, just move it further right
                        surface.PT(i).X = surface.PT(i - 1).X + minWidth
                    Else
                        ' Check if there's room to adjust this point
                        If (surface.PT(i + 1).X - surface.PT(i).X > 1.5) Then
                            ' There's room to move this point right
                            Dim adjustment As Double = minWidth - sliceWidth
                            ' Only 70% of the shortfall is applied, so the slice can stay below
                            ' 0.8. Example: a width of 0.5 needs 0.3 but moves 0.21 and ends at
                            ' 0.71. The pass below only fixes widths under 0.7, so this slice
                            ' stays as it is.
                            surface.PT(i).X += adjustment * 0.7  ' Move 70% of the needed amount
                        Else
                            ' Not enough room, set minimum width
                            surface.PT(i).X = surface.PT(i - 1).X + minWidth
                        End If
                    End If
                End If
            Next

            ' Double-check that we've fixed all narrow slices
            For i As Integer = 1 To n
                If surface.PT(i).X - surface.PT(i - 1).X < 0.7 Then
                    ' If still too small, very aggressive fix
                    surface.PT(i).X = surface.PT(i - 1).X + 0.9  ' Use slightly larger than minimum
                End If
            Next
        End Sub

        ''' <summary>
        ''' Applies gentle smoothing where the slope changes abruptly
        ''' </summary>
        ''' <param name="surface">Surface to smooth</param>
        Private Sub SmoothSurfaceTransitions(ByRef surface As SurfaceLine, Optional ByRef DR_Side As Integer = 0)
            ' This gentler smoothing approach applies minimal adjustments
            ' to ensure smooth transitions without distorting the overall shape

            If surface.PT Is Nothing Then
                Exit Sub
            End If

            Dim n As Integer = surface.PT.GetUpperBound(0)

            ' Only consider smoothing if the surface has enough points
            If n < 3 Then
                ' Surfaces with fewer than four points are left unsmoothed.
                Exit Sub
            End If

            ' Check each internal point (not the first or last)
            For i As Integer = 1 To n - 1
                ' Skip first and last points
                If i = 0 Or i = n Then
                    Continue For
                End If

                ' Calculate vectors from previous/next to current point
                Dim dx1 As Double = surface.PT(i).X - surface.PT(i - 1).X
                Dim dy1 As Double = surface.PT(i).Y - surface.PT(i - 1).Y

                Dim dx2 As Double = surface.PT(i + 1).X - surface.PT(i).X
                Dim dy2 As Double = surface.PT(i + 1).Y - surface.PT(i).Y

                ' Only analyze if we have reasonable segment lengths
                Dim slope1 As Double = If(dx1 > 0, dy1 / dx1, 0)
                Dim slope2 As Double = If(dx2 > 0, dy2 / dx2, 0)

                ' Check if there's a very sharp change
                ' Thresholds differ based on slope direction
                Dim needsSmoothing As Boolean = False
                If DR_Side <= 0 Then

                    ' Right half is more critical here
                    If i >= n / 2 Then
                        ' These thresholds compare tangents, not angles. For example, a difference
                        ' of 2 is a flat segment followed by one rising at about 63 degrees.
                        needsSmoothing = Math.Abs(slope1 - slope2) > 2.0
                    Else
                        needsSmoothing = Math.Abs(slope1 - slope2) > 4.0
                    End If
                Else
                    ' Left half is more critical here
                    If i <= n / 2 Then
                        needsSmoothing = Math.Abs(slope1 - slope2) > 2.0
                    Else
                        needsSmoothing = Math.Abs(slope1 - slope2) > 4.0
                    End If
                End If

                ' Apply very gentle smoothing only when really needed
                If needsSmoothing Then
                    ' Make only small adjustments that preserve the original shape
                    Dim newY As Double = (surface.PT(i - 1).Y + surface.PT(i + 1).Y) / 2.0
                    ' Only adjust 20% toward the interpolated position
                    surface.PT(i).Y = 0.8 * surface.PT(i).Y + 0.2 * newY
                End If
            Next
        End Sub

    End Class


End Module
