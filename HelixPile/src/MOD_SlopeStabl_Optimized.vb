Option Explicit On

Imports DeepEx

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Apply micro-perturbation to a surface for local search in Auto 2 Refine mode
        ''' Adds small random variations to vertex positions while maintaining reasonable geometry
        ''' </summary>
        Public Sub ApplyMicroPerturbation(ByRef surface As ModBorings.SurfaceLine,
                                         ByRef SL As SlopeSearch,
                                         ByRef Xground As Double(),
                                         ByRef Zground As Double(),
                                         ByRef perturbationLevel As Double,
                                         Optional ByRef DR_Side As Integer = 0)

            ' A surface with no points is left unchanged.
            If surface.PT Is Nothing Then Exit Sub

            ' A new generator is created on each call, separate from PSO_Random.
            Dim RandGen As New Random(Guid.NewGuid().GetHashCode())
            Dim originalSurface As New ModBorings.SurfaceLine()
            ' This copy is taken before any change so the whole surface can be reverted if the
            ' final geometry check fails.
            surface.Copy(surface, originalSurface)

            Dim m As Integer = surface.PT.GetUpperBound(0)
            Dim baseSpacing As Double = SL.AUTO_DXi
            ' With no AUTO_DXi the base falls back to 0.5, so a level of 0.3 gives 0.15.
            Dim avgSpacing As Double = If(baseSpacing <> 0, baseSpacing * perturbationLevel, 0.5 * perturbationLevel)

            ' Calculate current spacings between adjacent points
            Dim currentSpacings(m) As Double
            ' Gaps come from the unperturbed surface and are not updated as points move; index i
            ' holds the gap from point i - 1 to point i, and index 0 stays unused.
            For i As Integer = 1 To m
                currentSpacings(i) = surface.PT(i).X - surface.PT(i - 1).X
            Next

            ' Apply perturbations to interior points while maintaining minimum spacing
            For i As Integer = 1 To m - 1
                ' Determine spacing factor based on curvature type
                Dim spacingFactor As Double = 1.0

                ' A DR_Side of zero, the optional default, is treated the same as a left-sided
                ' hook.
                If DR_Side <= 0 Then
                    ' Left-sided hook
                    If i > m / 2 Then
                        ' m / 2 is floating division. With m = 10, points 6 to 9 get 1.8, points 4
                        ' and 5 get 1.3, and points 1 to 3 keep 1.0, because the first test wins.
                        spacingFactor = 1.8  ' Wider spacing at the right end
                    ElseIf i >= m / 3 AndAlso i <= 2 * m / 3 Then
                        spacingFactor = 1.3  ' Slightly wider in the middle
                    End If
                Else
                    ' Right-sided hook
                    If i <= m / 2 Then
                        spacingFactor = 1.8  ' Wider spacing at the left end
                    ElseIf i >= m / 3 AndAlso i <= 2 * m / 3 Then
                        spacingFactor = 1.3  ' Slightly wider in the middle
                    End If
                End If

                ' Calculate maximum allowed perturbations
                Dim maxDeltaXPerturbation As Double = avgSpacing * spacingFactor * 0.08
                ' The Y allowance is about eleven times the X allowance. For example, with
                ' AUTO_DXi 2 and perturbationLevel 0.3, avgSpacing is 0.6; with factor 1.8 that
                ' gives an X range of 0.0864 and a Y range of 0.972, each centred on zero.
                Dim maxDeltaYPerturbation As Double = avgSpacing * spacingFactor * 0.9

                ' Generate random perturbations
                Dim deltaX As Double = (RandGen.NextDouble() - 0.5) * maxDeltaXPerturbation

                ' Apply X perturbation while checking spacing constraints
                Dim prevSpacing As Double = currentSpacings(i) + deltaX
                ' Inside this loop i never exceeds m - 1, so the fallback of 1.0 never applies and
                ' the next gap is always taken from the stored spacings.
                Dim nextSpacing As Double = If(i < m, currentSpacings(i + 1) - deltaX, 1.0)
                Dim deltaY As Double

                ' An X move is skipped unless both neighbouring gaps stay at least 1, but the Y
                ' move below is still applied. The end points 0 and m are never moved.
                If prevSpacing >= 1 AndAlso nextSpacing >= 1 Then
                    surface.PT(i).X += deltaX
                End If

                ' Apply Y perturbation
                deltaY = (RandGen.NextDouble() - 0.5) * maxDeltaYPerturbation
                ' Y is perturbed unconditionally. Any bad result is caught after repair, when the
                ' whole surface reverts to the copy taken before perturbation, not to the repaired
                ' one.
                surface.PT(i).Y += deltaY
            Next

            ' Final validation and repair
            ValidateAndRepairSurface(surface, Xground, Zground, DR_Side)

            ' Check final geometry
            If Not IsSurfaceGeometryReasonable(surface, DR_Side) Then
                ' If perturbation created bad geometry, revert to original
                originalSurface.Copy(originalSurface, surface)
            End If

        End Sub

        ''' <summary>
        ''' Pre-analysis validation to prevent SLICE module failures
        ''' </summary>
        Private Function PreAnalysisSliceValidation(ByRef surface As ModBorings.SurfaceLine) As Boolean
            ' Returns False for a surface with no points.
            If surface.PT Is Nothing Then Return False

            Dim m As Integer = surface.PT.GetUpperBound(0)

            ' Check minimum horizontal spacing to prevent tiny slices
            For i As Integer = 1 To m
                Dim deltaX As Double = surface.PT(i).X - surface.PT(i - 1).X
                ' A gap of zero or less also fails here, so points must run strictly left to
                ' right. IsSurfaceGeometryReasonable applies the stricter 0.75 minimum.
                If deltaX < 0.6 Then  ' Minimum 0.6m spacing for SLICE stability
                    Return False
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Check if surface geometry is reasonable for slope stability analysis
        ''' </summary>
        Private Function IsSurfaceGeometryReasonable(ByRef surface As ModBorings.SurfaceLine,
                                                   Optional ByRef DR_Side As Integer = 0) As Boolean
            If surface.PT Is Nothing Then Return False

            Dim m As Integer = surface.PT.GetUpperBound(0)
            ' At least three points are required.
            If m < 2 Then Return False

            For i As Integer = 1 To m
                Dim deltaX As Double = surface.PT(i).X - surface.PT(i - 1).X
                Dim deltaY As Double = surface.PT(i).Y - surface.PT(i - 1).Y

                ' Check minimum spacing for slice stability
                If deltaX < 0.75 Then Return False

                ' Check extreme steepness that would cause unrealistic forces
                If Math.Abs(deltaY) > deltaX * 8 Then Return False

                ' Check consistent angle direction
                If deltaX > 0 Then
                    ' The 0.75 spacing test already rejects every non-positive deltaX, so this
                    ' branch always runs and the division is never by zero. The 8:1 ratio test
                    ' caps the magnitude near 82.9 degrees, so the positive limits of 78 and 72
                    ' are the ones that bind.
                    Dim slopeAngle As Double = Math.Atan(deltaY / deltaX) * 180 / Math.PI

                    ' Angle limits based on hook direction
                    Dim maxPositiveAngle As Double = 78
                    Dim maxNegativeAngle As Double = -83

                    ' This is the same half split as the spacing factors in
                    ' ApplyMicroPerturbation. The steeper 72 degree cap applies to the right half
                    ' for a left hook and to the left half for a right hook.
                    If DR_Side <= 0 Then
                        ' Left-sided hook
                        If i > m / 2 Then maxPositiveAngle = 72
                    Else
                        ' Right-sided hook
                        If i <= m / 2 Then maxPositiveAngle = 72
                    End If

                    If slopeAngle > maxPositiveAngle OrElse slopeAngle < maxNegativeAngle Then
                        Return False
                    End If
                End If
            Next

            Return True
        End Function

        ''' <summary>
        ''' Initialize PSO algorithm parameters based on Auto SL settings
        ''' </summary>
        Private Sub InitializePSOParameters(ByRef SL As SlopeSearch)

            ' Initialize PSO parameters
            MyPSOParams.SwarmSize = Math.Max(20, Math.Min(50, SL.AUTO_MaxIter \ 8))
            ' SwarmSize uses integer division and is clamped to 20..50. AUTO_MaxIter 240 gives 30,
            ' 100 gives 20 and 800 gives 50.
            MyPSOParams.MaxIterations = SL.AUTO_MaxIter
            MyPSOParams.InertiaWeight = 0.7
            MyPSOParams.CognitiveCoeff = 2.5
            MyPSOParams.SocialCoeff = 1.5
            MyPSOParams.VelocityClamp = 3.0
            MyPSOParams.ConvergenceThreshold = 0.001
            MyPSOParams.AdaptiveParameters = True
            ' A swarm of 30 gives 3 elites, and 20 gives 2.
            MyPSOParams.ElitismCount = Math.Max(2, MyPSOParams.SwarmSize \ 10)

            PSO_Random = New Random()
            ' This large starting value is replaced by the first valid FS, since lower is better.
            ' FinalizePSOResults treats personal bests of 100000 or more as not evaluated.
            GlobalBestFS = 1000000
            PSO_ConvPreviousBestFS = 1000000
            PSO_ConvStagnationCounter = 0
            GlobalBestSurface = New ModBorings.SurfaceLine()
            GlobalBestSlidingSurface = New SlidingSurface()
            GlobalBestSlidingSurface.FSrotExists = False

        End Sub

        ''' <summary>
        ''' Initialize search set for parallel evaluation
        ''' </summary>
        Private Sub InitializeParticleSearchSet(ByRef particle As PSO_Particle,
                                              ByRef MyN As Integer,
                                              ByRef DS As MOD_DesignSection.DesignSection,
                                              ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                              ByRef DR_Side As Integer,
                                              ByRef MyB As MOD_BoringClass.Boring,
                                              ByRef MySoils As List(Of MODsoils.Soil),
                                              ByRef SL As SlopeSearch,
                                              ByRef Windex As Integer,
                                              ByRef UserSoilCase1 As Integer,
                                              ByRef UseCustomLineMode As Boolean,
                                              ByRef Xground() As Double,
                                              ByRef Zground() As Double,
                                              ByRef UseSlopeCodeB As Boolean,
                                              ByRef y3Dmin As Double,
                                              ByRef y3Dmax As Double)

            Try
                particle.SearchSet = New AutoSlopeSlidingSurfaceSet()
                particle.SearchSet.MyN = MyN
                particle.SearchSet.DR_Side = DR_Side
                particle.SearchSet.Windex = Windex
                particle.SearchSet.UserSoilCase1 = UserSoilCase1
                particle.SearchSet.UseSlopeCodeB = UseSlopeCodeB
                particle.SearchSet.y3Dmin = y3Dmin
                particle.SearchSet.y3Dmax = y3Dmax
                particle.SearchSet.Indx = particle.ParticleID
                particle.SearchSet.Calculated = False

                ' Clone critical objects
                particle.SearchSet.DS = DS.Clone(MOD_3D_Project.Project3D)
                particle.SearchSet.tempUserCode = tempUserCode
                particle.SearchSet.MyB = MyB
                particle.SearchSet.MySoils = New List(Of MODsoils.Soil)
                For Each soil In MySoils
                    particle.SearchSet.MySoils.Add(soil.Clone(False, False))
                Next
                particle.SearchSet.SL = SL

                ' Copy ground arrays
                If Xground IsNot Nothing Then
                    ' The new array has the same upper bound, and the copy decouples the
                    ' particle's ground profile from the caller's arrays.
                    particle.SearchSet.Xground = New Double(Xground.GetUpperBound(0)) {}
                    Array.Copy(Xground, particle.SearchSet.Xground, Xground.Length)
                End If
                If Zground IsNot Nothing Then
                    particle.SearchSet.Zground = New Double(Zground.GetUpperBound(0)) {}
                    Array.Copy(Zground, particle.SearchSet.Zground, Zground.Length)
                End If

                ' Set up surfaces
                particle.SearchSet.CustomSL1 = New ModBorings.SurfaceLine()
                particle.SearchSet.CustomSL2 = New ModBorings.SurfaceLine()
                ' Both custom lines start as copies of the particle's current surface.
                particle.Surface.Copy(particle.Surface, particle.SearchSet.CustomSL1)
                particle.Surface.Copy(particle.Surface, particle.SearchSet.CustomSL2)
                particle.SearchSet.SF = New SlidingSurface()
                particle.SearchSet.MySur = New SlidingSurface()
                particle.SearchSet.SLP = New SlopePoint(0, 0) {}
                particle.SearchSet.MyFRM = Nothing

            Catch ex As Exception
                ' On any failure the particle is marked invalid and left with no SearchSet.
                ' FinalizePSOResults checks SearchSet before use.
                particle.IsValid = False
                particle.SearchSet = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Generate initial surfaces for PSO swarm initialization
        ''' </summary>
        Private Function GenerateInitialSurfaces(ByRef surfaces As List(Of ModBorings.SurfaceLine),
                                               ByRef MyN As Integer,
                                               ByRef DS As MOD_DesignSection.DesignSection,
                                               ByRef SL As SlopeSearch,
                                               ByRef DR_Side As Integer,
                                               ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                               ByRef MyB As MOD_BoringClass.Boring,
                                               ByRef MySoils As List(Of MODsoils.Soil),
                                               ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                               ByRef Xground() As Double,
                                               ByRef Zground() As Double) As Boolean

            Try
                ' The caller's list is emptied first, so earlier contents are lost even if
                ' generation then fails.
                surfaces.Clear()

                ' ENHANCED: Use multiple strategies for initial surface generation
                ' Strategy 1: Mathematical grid (fast, ensures boundary coverage)
                ' Strategy 2: Perturbation of grid surfaces (creates diversity)

                Dim GridSize As Integer = Math.Min(20, MyPSOParams.SwarmSize)
                Dim TotalAttempts As Integer = GridSize * 3

                ' Calculate search bounds with safety margin
                Dim XLrange As Double = Math.Abs(SL.AUTO_XLmax - SL.AUTO_XLmin)
                Dim XRrange As Double = Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin)
                ' Bounds are widened by 10 percent of their range on each side. An XL range of
                ' 0..10 becomes -1..11.
                Dim XLmin_safe As Double = SL.AUTO_XLmin - 0.1 * XLrange
                Dim XLmax_safe As Double = SL.AUTO_XLmax + 0.1 * XLrange
                Dim XRmin_safe As Double = SL.AUTO_XRmin - 0.1 * XRrange
                Dim XRmax_safe As Double = SL.AUTO_XRmax + 0.1 * XRrange

                ' STRATEGY 1: Mathematical Grid (Guaranteed coverage)
                Dim GridAttempts As Integer = 0
                While surfaces.Count < GridSize AndAlso GridAttempts < TotalAttempts
                    ' Create systematic grid pattern with safety bounds
                    Dim gridProgress As Double = CDbl(GridAttempts) / TotalAttempts
                    ' XL sweeps upward while XR sweeps downward. Progress is attempts /
                    ' TotalAttempts and never reaches 1. With GridSize 20 and 60 attempts, attempt
                    ' 30 gives a progress of 0.5.
                    Dim tempXL As Double = XLmin_safe + gridProgress * (XLmax_safe - XLmin_safe)
                    Dim tempXR As Double = XRmax_safe - gridProgress * (XRmax_safe - XRmin_safe)

                    Dim candidateSurface As New ModBorings.SurfaceLine()

                    ' Generate with safety checks
                    If GenerateReasonableCustomSurfaceNew(MyN, DS, tempXL, tempXR, candidateSurface,
                                                        SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3) Then

                        ' More than three points are required, an upper bound of at least 3.
                        If candidateSurface.PT IsNot Nothing AndAlso candidateSurface.PT.GetUpperBound(0) > 2 Then
                            ' Enhanced validation
                            If SlopeSurfaceMeetsAngleLimitCriteria(candidateSurface, Xground, Zground, SL) Then
                                surfaces.Add(candidateSurface)
                            End If
                        End If
                    End If
                    GridAttempts += 1
                End While

                ' STRATEGY 2: Perturbation of grid surfaces (Add diversity)
                Dim PerturbAttempts As Integer = 0
                ' The target is min(GridSize + 10, SwarmSize). A swarm of 20 reaches it only if
                ' the grid fell short, while a swarm of 30 asks for up to 10 more. If the grid
                ' produced nothing, this loop only uses up its attempts.
                While surfaces.Count < Math.Min(GridSize + 10, MyPSOParams.SwarmSize) AndAlso PerturbAttempts < MyPSOParams.SwarmSize * 2
                    If surfaces.Count > 0 Then
                        ' Pick existing surfaces in turn and perturb them
                        Dim baseIndex As Integer = PerturbAttempts Mod surfaces.Count
                        Dim perturbedSurface As New ModBorings.SurfaceLine()
                        surfaces(baseIndex).Copy(surfaces(baseIndex), perturbedSurface)

                        ' Apply conservative perturbation
                        Dim tempPertLevel As Double = 0.1 + (PSO_Random.NextDouble() * 0.2)
                        PerturbSurface(perturbedSurface, SL, Xground, Zground, tempPertLevel)

                        ' Validate perturbed surface
                        If SlopeSurfaceMeetsAngleLimitCriteria(perturbedSurface, Xground, Zground, SL) Then
                            surfaces.Add(perturbedSurface)
                        End If
                    End If
                    PerturbAttempts += 1
                End While

                ' Success needs only one surface, even if fewer than SwarmSize were produced.
                Return surfaces.Count > 0

            Catch ex As Exception
                ' Any exception returns False and can leave the list partly filled.
                Return False
            End Try

        End Function

        ''' <summary>
        ''' PSO Algorithm Implementation - Velocity and Position Updates (Sequential)
        ''' Updates velocities and positions for all particles in the swarm
        ''' </summary>
        Private Sub UpdateSwarmVelocitiesAndPositions(ByRef iteration As Integer,
                                                       ByRef xground() As Double,
                                                       ByRef zground() As Double,
                                                       ByRef sl As SlopeSearch)

            ' Update velocities and positions sequentially
            For i As Integer = 0 To MyPSOParams.SwarmSize - 1
                ' Invalid particles are not moved at all this iteration.
                If MyPSOSwarm(i).IsValid Then
                    If MyPSOSwarm(i).IsScaleParticle Then
                        ' Special handling for scale particles
                        UpdateScaleParticle(MyPSOSwarm(i), iteration, xground, zground)
                    Else
                        ' Standard particle update
                        UpdateParticleVelocity(MyPSOSwarm(i), iteration)
                        UpdateParticlePosition(MyPSOSwarm(i), xground, zground, sl)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Strategic PSO Update for Scale Particles
        ''' Conservative global scaling within eight percent limits
        ''' </summary>
        Private Sub UpdateScaleParticle(ByRef particle As PSO_Particle,
                                        ByRef iteration As Integer,
                                        ByRef xground() As Double,
                                        ByRef zground() As Double)

            ' Scale velocity with a gentle cognitive pull toward the original geometry
            Dim scaleInertia = MyPSOParams.InertiaWeight * particle.ScaleDirection
            Dim targetScale = 1.0  ' Drift toward original geometry
            ' This pulls toward a scale of 1.0. With a coefficient of 2.5, a random value of 0.5
            ' and a scale of 1.04, it gives 2.5 * 0.5 * -0.04 * 0.1 = -0.005.
            Dim cognitiveScale = MyPSOParams.CognitiveCoeff * PSO_Random.NextDouble() * (targetScale - particle.CurrentScaleFactor) * 0.1
            Dim socialScale = 0.0

            ' Very gentle social influence toward best scale particles (smooth group integration)
            For i = 0 To MyPSOParams.SwarmSize - 1
                ' The first scale particle within 1 percent of the global best is used, for
                ' example FS below 1.212 when the best is 1.20. If that particle is this one, the
                ' social term is zero.
                If MyPSOSwarm(i).IsScaleParticle AndAlso MyPSOSwarm(i).CurrentFS < GlobalBestFS * 1.01 Then
                    socialScale = MyPSOParams.SocialCoeff * PSO_Random.NextDouble() * (MyPSOSwarm(i).CurrentScaleFactor - particle.CurrentScaleFactor) * 0.05
                    Exit For
                End If
            Next

            particle.ScaleDirection = scaleInertia + cognitiveScale + socialScale
            ' Limit the scale velocity to 1% per iteration
            If Math.Abs(particle.ScaleDirection) > 0.01 Then
                ' The step is clamped to plus or minus 0.01, so the 0.92..1.08 band takes at least
                ' 8 iterations to cross from 1.0.
                particle.ScaleDirection = Math.Sign(particle.ScaleDirection) * 0.01
            End If

            ' Update scale factor
            particle.CurrentScaleFactor += particle.ScaleDirection

            ' Keep the scale factor within 8% of the original geometry
            If particle.CurrentScaleFactor < 0.92 Then particle.CurrentScaleFactor = 0.92
            ' Scaling always starts from BaseReferenceSurface, so factors never compound. The
            ' DR_Side used here is this instance's field.
            If particle.CurrentScaleFactor > 1.08 Then particle.CurrentScaleFactor = 1.08

            ' Apply scaling transformation using BaseReferenceSurface - ALWAYS scale from original
            ApplyScaleTransformation(particle.BaseReferenceSurface, particle.Surface, particle.CurrentScaleFactor, DR_Side, xground, zground)

        End Sub

        ''' <summary>
        ''' Clamp velocity to maximum allowed value
        ''' </summary>
        Private Sub ClampVelocity(ByRef velocity As MODgraphs.Dpoint)

            Dim velocityMagnitude As Double = Math.Sqrt(velocity.X * velocity.X + velocity.Y * velocity.Y)
            If velocityMagnitude > MyPSOParams.VelocityClamp Then
                ' Direction is kept and only the length is cut. (3, 4) has length 5, and with a
                ' clamp of 3 it becomes (1.8, 2.4).
                Dim scaleFactor As Double = MyPSOParams.VelocityClamp / velocityMagnitude
                velocity.X *= scaleFactor
                velocity.Y *= scaleFactor
            End If

        End Sub

        ''' <summary>
        ''' Update particle position with strategic rejection handling (NO scale changes)
        ''' </summary>
        Private Sub UpdateParticlePosition(ByRef particle As PSO_Particle,
                                          ByRef xground() As Double,
                                          ByRef zground() As Double,
                                          ByRef SL As SlopeSearch)

            ' STRATEGIC REJECTION: Keep particles close to learning rather than random perturbation
            Dim originalSurface As New ModBorings.SurfaceLine()
            particle.Surface.Copy(particle.Surface, originalSurface)

            ' Update position normally
            Dim m As Integer = particle.Surface.PT.GetUpperBound(0)
            ' Every point, including the ends, moves by its velocity. The velocity must have at
            ' least as many points as the surface.
            For i As Integer = 0 To m
                particle.Surface.PT(i).X += particle.Velocity.PT(i).X
                particle.Surface.PT(i).Y += particle.Velocity.PT(i).Y
            Next

            ' Validate and repair the moved surface
            ValidateAndRepairSurface(particle.Surface, xground, zground, DR_Side)

            ' STRATEGIC REJECTION: Turn around slightly and approach more conservatively
            If Not SlopeSurfaceMeetsAngleLimitCriteria(particle.Surface, xground, zground, SL) Then
                ' Don't teleport - just return to the previous position
                originalSurface.Copy(originalSurface, particle.Surface)

                ' Make velocity much more conservative (approach learning more carefully)
                For i As Integer = 0 To m
                    ' A rejected move restores the pre-move surface and halves the velocity, so
                    ' repeated rejections shrink the steps geometrically: 2.0, then 1.0, then 0.5.
                    particle.Velocity.PT(i).X *= 0.5  ' Much more conservative for next iteration
                    particle.Velocity.PT(i).Y *= 0.5
                Next
            End If

        End Sub

        ''' <summary>
        ''' Evaluate swarm fitness in parallel
        ''' </summary>
        Private Sub EvaluateSwarmParallel(ByRef MyN As Integer,
                                         ByRef DS As MOD_DesignSection.DesignSection,
                                         ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                         ByRef DR_Side As Integer,
                                         ByRef MyB As MOD_BoringClass.Boring,
                                         ByRef MySoils As List(Of MODsoils.Soil),
                                         ByRef SL As SlopeSearch,
                                         ByRef Windex As Integer,
                                         ByRef UserSoilCase1 As Integer,
                                         ByRef UseCustomLineMode As Boolean,
                                         ByRef Xground() As Double,
                                         ByRef Zground() As Double,
                                         ByRef UseSlopeCodeB As Boolean,
                                         ByRef y3Dmin As Double,
                                         ByRef y3Dmax As Double,
                                         ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                         ByRef OptRecordScratch As Boolean,
                                         ByRef P3 As MOD_3D_Project.Project3D_Deep)

            ' PARALLEL EVALUATION: each particle has its own SearchSet for thread safety
            Parallel.For(0, MyPSOParams.SwarmSize,
                Sub(i As Integer)
                    ' Each index writes only its own swarm element, so iterations do not contend.
                    ' The range runs from 0 to SwarmSize - 1 because the upper bound is exclusive.
                    Try
                        Dim isValid As Boolean = False
                        If MyPSOSwarm(i).CurrentSlidingSurface IsNot Nothing AndAlso
                            MyPSOSwarm(i).CurrentSlidingSurface.FSrotExists Then
                            isValid = True
                        End If

                        ' Update particle validity
                        MyPSOSwarm(i).IsValid = isValid

                    Catch ex As Exception
                        MyPSOSwarm(i).IsValid = False
                    End Try
                End Sub)

        End Sub

#Region "PSO Algorithm Implementation"

        ''' <summary>
        ''' Update personal and global best solutions
        ''' </summary>
        Private Sub UpdateBestSolutions()

            For i As Integer = 0 To MyPSOParams.SwarmSize - 1

                ' Update personal best
                Dim isValid As Boolean = MyPSOSwarm(i).CurrentSlidingSurface IsNot Nothing AndAlso
                    MyPSOSwarm(i).CurrentSlidingSurface.FSrotExists
                ' Validity is recomputed from the sliding surface and overwrites any earlier
                ' IsValid value.
                MyPSOSwarm(i).IsValid = isValid

                If isValid Then
                    ' Only a strict improvement resets stagnation. An equal FS counts as a
                    ' stagnant step.
                    If MyPSOSwarm(i).CurrentFS < MyPSOSwarm(i).PersonalBestFS Then
                        MyPSOSwarm(i).PersonalBestFS = MyPSOSwarm(i).CurrentFS
                        MyPSOSwarm(i).Surface.Copy(MyPSOSwarm(i).Surface, MyPSOSwarm(i).PersonalBest)
                        ' MemberwiseClone is a shallow copy, so reference-type fields stay shared
                        ' with the current sliding surface.
                        MyPSOSwarm(i).PersonalBestSlidingSurface = DirectCast(MyPSOSwarm(i).CurrentSlidingSurface.MemberwiseClone(), SlidingSurface)
                        MyPSOSwarm(i).StagnationCounter = 0
                    Else
                        MyPSOSwarm(i).StagnationCounter += 1
                    End If

                    ' Update global best
                    If MyPSOSwarm(i).CurrentFS < GlobalBestFS Then
                        GlobalBestFS = MyPSOSwarm(i).CurrentFS
                        MyPSOSwarm(i).Surface.Copy(MyPSOSwarm(i).Surface, GlobalBestSurface)
                        GlobalBestSlidingSurface = DirectCast(MyPSOSwarm(i).CurrentSlidingSurface.MemberwiseClone(), SlidingSurface)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Calculate swarm statistics for adaptive parameter adjustment
        ''' </summary>
        Private Sub CalculatePSOStatistics()

            MyPSOStats.GlobalBestFS = GlobalBestFS
            MyPSOStats.ValidParticles = 0
            MyPSOStats.ConvergedParticles = 0

            Dim totalFS As Double = 0
            Dim validFSCount As Integer = 0

            For i As Integer = 0 To MyPSOParams.SwarmSize - 1

                Dim isValid As Boolean = (MyPSOSwarm(i).CurrentSlidingSurface IsNot Nothing AndAlso
                                        MyPSOSwarm(i).CurrentSlidingSurface.FSrotExists)

                If isValid Then
                    MyPSOStats.ValidParticles += 1
                    totalFS += MyPSOSwarm(i).CurrentFS
                    validFSCount += 1

                    ' Check convergence (stagnation)
                    If MyPSOSwarm(i).StagnationCounter > 10 Then
                        MyPSOStats.ConvergedParticles += 1
                    End If
                End If
            Next

            ' With no valid particle, the average falls back to the 1000000 sentinel.
            MyPSOStats.AverageFS = If(validFSCount > 0, totalFS / validFSCount, 1000000)
            ' Diversity relies on IsValid flags set earlier, not on the validity computed in this
            ' loop.
            MyPSOStats.SwarmDiversity = CalculateSwarmDiversity()

        End Sub

        ''' <summary>
        ''' Calculate swarm diversity for adaptive parameter adjustment
        ''' </summary>
        Private Function CalculateSwarmDiversity() As Double

            If MyPSOParams.SwarmSize < 2 Then Return 0.0

            Dim totalDistance As Double = 0
            Dim pairCount As Integer = 0

            ' Calculate average pairwise distance between surfaces
            For i As Integer = 0 To MyPSOParams.SwarmSize - 2
                For j As Integer = i + 1 To MyPSOParams.SwarmSize - 1
                    ' Cost grows with the square of the swarm size; a swarm of 50 compares 1225
                    ' pairs.
                    If MyPSOSwarm(i).IsValid And MyPSOSwarm(j).IsValid Then
                        Dim distance = CalculateSurfaceDistance(MyPSOSwarm(i).Surface, MyPSOSwarm(j).Surface)
                        totalDistance += distance
                        pairCount += 1
                    End If
                Next
            Next

            Return If(pairCount > 0, totalDistance / pairCount, 0.0)

        End Function

        ''' <summary>
        ''' Calculate distance between two surfaces
        ''' </summary>
        Private Function CalculateSurfaceDistance(ByRef surface1 As ModBorings.SurfaceLine,
                                                ByRef surface2 As ModBorings.SurfaceLine) As Double

            ' If either surface has no points, the distance is 0, the same as identical surfaces.
            If surface1.PT Is Nothing Or surface2.PT Is Nothing Then Return 0.0

            ' Points are compared by index up to the shorter surface. Upper bounds of 10 and 8
            ' compare points 0..8 and divide by 9.
            Dim minPoints As Integer = Math.Min(surface1.PT.GetUpperBound(0), surface2.PT.GetUpperBound(0))
            Dim totalDistance As Double = 0

            For i As Integer = 0 To minPoints
                Dim deltaX = surface1.PT(i).X - surface2.PT(i).X
                Dim deltaY = surface1.PT(i).Y - surface2.PT(i).Y
                totalDistance += Math.Sqrt(deltaX * deltaX + deltaY * deltaY)
            Next

            Return totalDistance / (minPoints + 1)

        End Function

        ''' <summary>
        ''' Update adaptive PSO parameters based on swarm performance and diversity
        ''' </summary>
        Private Sub UpdateAdaptiveParameters(ByRef iteration As Integer)

            ' MaxIterations must be positive. The phases meet without jumps: at 0.3 both give 0.7,
            ' 2.5 and 1.5, at 0.7 both give 0.5, 2.0 and 2.0, and the run ends at 0.4, 2.0 and
            ' 2.5.
            Dim normalizedIteration = CDbl(iteration) / MyPSOParams.MaxIterations

            ' Adaptive inertia weight (decrease over time)
            If normalizedIteration < 0.3 Then
                ' Exploration phase - high inertia
                MyPSOParams.InertiaWeight = 0.9 - 0.2 * (normalizedIteration / 0.3)
                MyPSOParams.CognitiveCoeff = 2.5
                MyPSOParams.SocialCoeff = 1.0 + 0.5 * (normalizedIteration / 0.3)
            ElseIf normalizedIteration < 0.7 Then
                ' Exploitation phase - medium inertia
                Dim progress = (normalizedIteration - 0.3) / 0.4
                MyPSOParams.InertiaWeight = 0.7 - 0.2 * progress
                MyPSOParams.CognitiveCoeff = 2.5 - 0.5 * progress
                MyPSOParams.SocialCoeff = 1.5 + 0.5 * progress
            Else
                ' Late stage - low inertia, high social coefficient
                Dim progress = (normalizedIteration - 0.7) / 0.3
                MyPSOParams.InertiaWeight = 0.5 - 0.1 * progress
                MyPSOParams.CognitiveCoeff = 2.0
                MyPSOParams.SocialCoeff = 2.0 + 0.5 * progress
            End If

            ' Adjust based on swarm diversity
            If MyPSOStats.SwarmDiversity < 0.05 Then
                ' Low diversity - increase exploration
                MyPSOParams.InertiaWeight = Math.Min(0.8, MyPSOParams.InertiaWeight + 0.1)
                ' Each low-diversity call raises the clamp by 0.5 up to 5.0. Only
                ' InitializePSOParameters sets it back to 3.0. The inertia cap of 0.8 can also
                ' lower an early 0.9.
                MyPSOParams.VelocityClamp = Math.Min(5.0, MyPSOParams.VelocityClamp + 0.5)
            ElseIf MyPSOStats.SwarmDiversity > 3.0 Then
                ' High diversity - increase exploitation
                MyPSOParams.SocialCoeff = Math.Min(3.0, MyPSOParams.SocialCoeff + 0.2)
            End If

        End Sub

        Private PSO_ConvPreviousBestFS As Double = 1000000
        Private PSO_ConvStagnationCounter As Integer = 0

        ''' <summary>
        ''' Check if PSO algorithm has converged
        ''' </summary>
        Private Function CheckConvergence() As Boolean

            ' These fields persist per instance across iterations, and InitializePSOParameters
            ' resets them for each search.

            ' Check global best improvement
            If Math.Abs(GlobalBestFS - PSO_ConvPreviousBestFS) < MyPSOParams.ConvergenceThreshold Then
                PSO_ConvStagnationCounter += 1
            Else
                PSO_ConvStagnationCounter = 0
                ' The reference value moves only on a change of at least ConvergenceThreshold.
                ' Slow drifts below it accumulate as stagnation.
                PSO_ConvPreviousBestFS = GlobalBestFS
            End If

            ' Convergence criteria
            Return (PSO_ConvStagnationCounter > 20 Or CDbl(MyPSOStats.ConvergedParticles) / MyPSOParams.SwarmSize > 0.8)

        End Function

        ''' <summary>
        ''' Maintain swarm diversity to prevent premature convergence
        ''' </summary>
        Private Sub MaintainSwarmDiversity()

            ' Find stagnant particles and re-initialize them
            Dim reinitializedCount As Integer = 0

            For i As Integer = 0 To MyPSOParams.SwarmSize - 1
                ' Particles 0 to 2 are counted here but never perturbed, whatever their FS.
                If MyPSOSwarm(i).StagnationCounter > 12 Then
                    reinitializedCount += 1

                    ' Perturb this particle's surface and reset its velocity
                    If i > 2 Then  ' Keep best particles
                        PerturbSurface(MyPSOSwarm(i).Surface, Nothing, Nothing, Nothing, 0.3)
                        InitializeParticleVelocity(MyPSOSwarm(i), Nothing)
                        MyPSOSwarm(i).StagnationCounter = 0
                    End If
                End If
            Next

            ' If too many particles are stagnant, add exploration
            If reinitializedCount > MyPSOParams.SwarmSize * 0.6 Then
                ' With a swarm of 30, more than 18 stagnant particles adds noise of up to plus or
                ' minus 0.25 per coordinate to particles 15..29. The bound is taken from
                ' Surface.PT but indexes Velocity.PT.
                Dim explorationCount = MyPSOParams.SwarmSize \ 2
                For i As Integer = explorationCount To MyPSOParams.SwarmSize - 1
                    ' Add small random perturbations to velocities for exploration
                    For j As Integer = 0 To MyPSOSwarm(i).Surface.PT.GetUpperBound(0)
                        MyPSOSwarm(i).Velocity.PT(j).X += (PSO_Random.NextDouble() - 0.5) * 0.5
                        MyPSOSwarm(i).Velocity.PT(j).Y += (PSO_Random.NextDouble() - 0.5) * 0.5
                    Next
                Next
            End If

        End Sub

#End Region

#Region "Enhanced PSO Integration and Cleanup"

        ''' <summary>
        ''' Finalize PSO results and apply to design section
        ''' </summary>
        Private Sub FinalizePSOResults(ByRef SF As SlidingSurface,
                                      ByRef MyN As Integer,
                                      ByRef DS As MOD_DesignSection.DesignSection,
                                      ByRef SL As SlopeSearch)

            ' The flag is cleared first, so if no path below succeeds the stage stays uncalculated
            ' and SF is left unchanged.
            DS.Stages(MyN).SlopeStabIsCalculated = False

            ' Use the best solution found by the PSO algorithm
            ' Try LocalRefinementSlidingSurface first (if refinement was performed)
            If LocalRefinementSlidingSurface IsNot Nothing AndAlso LocalRefinementSlidingSurface.FSrotExists Then

                ' The refinement result takes precedence over the swarm, but its FS is replaced by
                ' GlobalBestFS.
                LocalRefinementSlidingSurface.CopyTo(SF)
                LocalRefinementSlidingSurface.CopySlicesTo(SF)
                SF.FSrot = GlobalBestFS
                SF.FSrotExists = True

                DS.Stages(MyN).SlopeStabIsCalculated = True
                SetSlopeStabilityResultsForDS(DS, MyN, SL, SF)
                Exit Sub

            End If

            ' Fallback to PSO swarm search (if no refinement was performed)
            Dim bestIndex As Integer = -1

            ' Look for particle whose sliding surface matches the global best solution
            ' (Don't rely on .IsValid flag which can be set to False after accepting a solution)
            For i As Integer = 0 To MyPSOParams.SwarmSize - 1
                ' IsValid is not used here. Matching is by personal best within 0.0001, and the
                ' 100000 bound excludes particles still holding the large starting value.
                If MyPSOSwarm(i).CurrentSlidingSurface IsNot Nothing AndAlso
                   MyPSOSwarm(i).PersonalBestFS < 100000 AndAlso  ' Has been evaluated
                   Math.Abs(MyPSOSwarm(i).PersonalBestFS - GlobalBestFS) < 0.0001 Then  ' Matches global best
                    bestIndex = i
                    Exit For
                End If
            Next

            If bestIndex >= 0 AndAlso MyPSOSwarm(bestIndex).PersonalBestSlidingSurface IsNot Nothing Then

                ' Copy the best solution from that particle's personal best
                MyPSOSwarm(bestIndex).PersonalBestSlidingSurface.CopyTo(SF)
                MyPSOSwarm(bestIndex).PersonalBestSlidingSurface.CopySlicesTo(SF)
                SF.FSrot = GlobalBestFS
                SF.FSrotExists = True

                DS.Stages(MyN).SlopeStabIsCalculated = True
                SetSlopeStabilityResultsForDS(DS, MyN, SL, SF)

            ElseIf GlobalBestSlidingSurface IsNot Nothing AndAlso GlobalBestSlidingSurface.FSrotExists Then
                ' Use the global best sliding surface that was tracked during PSO iterations
                GlobalBestSlidingSurface.CopyTo(SF)
                SF.FSrot = GlobalBestFS
                SF.FSrotExists = True

                DS.Stages(MyN).SlopeStabIsCalculated = True
                SetSlopeStabilityResultsForDS(DS, MyN, SL, SF)

            End If

        End Sub

        ''' <summary>
        ''' Display the best found solution for user feedback
        ''' </summary>
        Private Sub DisplayBestSolution(ByRef MyFRM As FormMainNew)

            Try
                If MyFRM IsNot Nothing Then
                    ' Find the particle with the best solution
                    Dim BestParticle As PSO_Particle = Nothing
                    For i As Integer = 0 To MyPSOParams.SwarmSize - 1
                        ' This search requires IsValid and compares current FS, unlike
                        ' FinalizePSOResults, which uses personal bests.
                        If MyPSOSwarm(i).IsValid AndAlso Math.Abs(MyPSOSwarm(i).CurrentFS - GlobalBestFS) < 0.0001 Then
                            BestParticle = MyPSOSwarm(i)
                            Exit For
                        End If
                    Next

                    ' Display the best solution temporarily
                    If BestParticle.SearchSet IsNot Nothing AndAlso BestParticle.SearchSet.MySur IsNot Nothing AndAlso
                       BestParticle.SearchSet.MySur.FSrotExists Then

                        ' MySur is preferred, and SF is used only when MySur has no FS.
                        MyFRM.SetTemporarySurfaceForAutoIteration(BestParticle.SearchSet.MySur)
                    ElseIf BestParticle.SearchSet IsNot Nothing AndAlso BestParticle.SearchSet.SF IsNot Nothing AndAlso
                           BestParticle.SearchSet.SF.FSrotExists Then

                        MyFRM.SetTemporarySurfaceForAutoIteration(BestParticle.SearchSet.SF)
                    End If
                End If

            Catch ex As Exception
                ' Silently handle display errors
            End Try

        End Sub

        ''' <summary>
        ''' Check if a particle represents a valid slope stability solution
        ''' </summary>
        Public Function IsParticleValid(ByRef particle As PSO_Particle) As Boolean

            ' This is the same validity rule applied inline in EvaluateSwarmParallel,
            ' UpdateBestSolutions and CalculatePSOStatistics.
            Return (particle.CurrentSlidingSurface IsNot Nothing AndAlso
                   particle.CurrentSlidingSurface.FSrotExists)

        End Function

#End Region

    End Class

End Module
