' Searches for a critical failure surface with a particle swarm: each particle holds a polyline
' surface, a per-point velocity and a personal best, and the swarm keeps a global best, with the
' active search keeping the highest force and the passive search the lowest. Particles, search
' settings, the random source, the global best and the statistics live in class fields shared by
' the methods here. Evaluation must run before the best-solution update, because that update reads
' IsValid and CurrentForce. The best update must run before particles move, because moves pull
' toward PersonalBest and GlobalBestSurface. Most particles move one point at a time, while scale
' particles resize a reference surface.
Option Explicit On
Option Strict Off
Imports HelixPile.MOD_SlopeStabl
Imports System.Drawing.Drawing2D
Imports HelixPile.ModBorings
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports DevExpress.Utils.Filtering.Internal
Imports HelixPile.MOD_ActivePassive


Partial Module MOD_SlopeActivePassive

    Partial Public Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface

        '---------------------------------------------------------------------------------------------------------------
        ' PASSIVE FORCE ANALYSIS MODULE 
        '---------------------------------------------------------------------------------------------------------------



        Private Function CreateFallbackActiveSurface(ByRef SL As SlopeSearch, ByRef Xground As Double(), ByRef Zground As Double(),
                                                     ByRef DR_Side As Integer, ByRef numPoints As Integer) As SurfaceLine
            ' Builds a straight trial surface of numPoints + 1 points spread evenly in X, each set
            ' below the ground by 5 plus 1 per point index. Example: numPoints = 4, AUTO_XLmin =
            ' 0, AUTO_XRmax = 40 and DR_Side <= 0 give X = 0, 10, 20, 30, 40 and Y = ground minus
            ' 5, 6, 7, 8 and 9. Any exception returns Nothing, so callers must check for it.
            Try
                Dim FallbackSurface As New SurfaceLine()
                ReDim FallbackSurface.PT(numPoints)

                ' Simple straight line approach for fallback
                For i As Integer = 0 To numPoints
                    FallbackSurface.PT(i) = New MODgraphs.Dpoint()

                    ' Set X coordinate
                    If DR_Side <= 0 Then
                        ' When numPoints is 0, i / 0.0 is NaN for the single point, but the
                        ' end-point assignment in either branch replaces it, giving a one-point
                        ' surface.
                        Dim XParam As Double = i / CDbl(numPoints)
                        FallbackSurface.PT(i).X = SL.AUTO_XLmin + XParam * (SL.AUTO_XRmax - SL.AUTO_XLmin)

                        ' Ensure the end point is exact
                        If i = numPoints Then
                            ' XParam times the span can land a rounding error away from the bound,
                            ' so the last point is set to AUTO_XRmax directly.
                            FallbackSurface.PT(i).X = SL.AUTO_XRmax
                        End If
                    Else
                        Dim XParam As Double = i / CDbl(numPoints)
                        ' For a positive DR_Side the span starts at AUTO_XLmax instead of
                        ' AUTO_XLmin, still ending on AUTO_XRmax.
                        FallbackSurface.PT(i).X = SL.AUTO_XLmax + XParam * (SL.AUTO_XRmax - SL.AUTO_XLmax)

                        ' Ensure the start point is exact
                        If i = 0 Then
                            FallbackSurface.PT(i).X = SL.AUTO_XLmax
                        End If
                    End If

                    ' Depth is taken from the interpolated ground, so points past either end of
                    ' the profile hang below the nearest end elevation.
                    Dim groundY As Double = InterpolateGroundElevation(FallbackSurface.PT(i).X, Xground, Zground)


                    FallbackSurface.PT(i).Y = groundY - 5 - (i * 1)
                Next

                Return FallbackSurface

            Catch ex As Exception

                Return Nothing
            End Try
        End Function


        Private Function InitializePassiveForceSwarm(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                                    ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring,
                                                    ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch,
                                                    ByRef Windex As Integer, ByRef UserSoilCase1 As Integer,
                                                    ByRef Xground As Double(), ByRef Zground As Double(),
                                                    ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                                    ByRef OptUseEQK As Boolean, ByRef MyScratch As ScratchWriter,
                                                    ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef seedSurface As SurfaceLine) As Boolean
            ' Builds SwarmSize particles, all starting invalid with a force of 1000000, so the
            ' minimizing passive update accepts any valid force below that as a first personal
            ' best. Returns True once every particle is set up and False on any exception, in
            ' which case the swarm may be only partly initialized.
            Try

                ' ReDim without Preserve discards any previous swarm and gives exactly SwarmSize
                ' entries, indices 0 to SwarmSize - 1.
                ReDim MyForceSwarm(MyForcePSOParams.SwarmSize - 1)

                ' The first NumScaleParticles indices become scale particles. CInt rounds halves
                ' to even: SwarmSize 30 with ratio 0.2 gives 6 (particles 0 to 5), while 25 with
                ' ratio 0.1 gives 2.5, which rounds to 2.
                Dim NumScaleParticles As Integer = CInt(MyForcePSOParams.SwarmSize * MyForcePSOParams.ScaleParticleRatio)

                For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                    MyForceSwarm(i) = New ForcePSO_Particle()
                    MyForceSwarm(i).ParticleID = i
                    MyForceSwarm(i).IsValid = False
                    MyForceSwarm(i).CurrentForce = 1000000 ' Start with bad value
                    MyForceSwarm(i).PersonalBestForce = 1000000
                    MyForceSwarm(i).StagnationCounter = 0

                    MyForceSwarm(i).EndpointConstraints = True

                    ' Determine if this should be a scale particle
                    MyForceSwarm(i).IsScaleParticle = (i < NumScaleParticles)

                    ' With a seed, particle 0 starts on the seed surface, so the starting swarm
                    ' includes it; particle 0 is also a scale particle whenever NumScaleParticles
                    ' is at least 1.
                    If i = 0 AndAlso seedSurface IsNot Nothing Then
                        MyForceSwarm(i).Surface = New SurfaceLine()
                        seedSurface.Copy(seedSurface, MyForceSwarm(i).Surface)
                    Else


                        ' The other particles get generated passive surfaces; the scale flag, the
                        ' seed and the class field MyRS_Side are passed to the generator.
                        MyForceSwarm(i).Surface = GenerateRandomPassiveSurface(SL, Xground, Zground,
                                                                        MyForceSwarm(i).IsScaleParticle,
                                                                        seedSurface, MyRS_Side, DS, MyN, tempUserCode, MyB, MySoils, P3)
                    End If

                    ' Velocity gets the same number of points as the surface, or Nothing when the
                    ' surface is Nothing; the normal movement routine returns early in either
                    ' case.
                    MyForceSwarm(i).Velocity = InitializeSurfaceVelocity(MyForceSwarm(i).Surface, SL)
                    MyForceSwarm(i).PersonalBest = New SurfaceLine()
                    ' PersonalBest starts as a copy of the starting surface, so the cognitive pull
                    ' is zero until the surface moves or a better force replaces the best.
                    If MyForceSwarm(i).Surface IsNot Nothing Then
                        MyForceSwarm(i).Surface.Copy(MyForceSwarm(i).Surface, MyForceSwarm(i).PersonalBest)
                    End If

                    ' Initialize scale-specific properties for scale particles
                    If MyForceSwarm(i).IsScaleParticle Then
                        ' Scale particles get a base reference and scale state only when a seed
                        ' exists; UpdateScaleParticlePositionConstrained returns at once while
                        ' BaseReferenceSurface is Nothing, leaving such a particle where it
                        ' started.
                        If seedSurface IsNot Nothing Then
                            MyForceSwarm(i).BaseReferenceSurface = New SurfaceLine()
                            seedSurface.Copy(seedSurface, MyForceSwarm(i).BaseReferenceSurface)

                            ' Random initial scale factor between 0.95 and 1.05
                            MyForceSwarm(i).CurrentScaleFactor = 0.95 + (ForcePSO_Random.NextDouble() * 0.1)
                            ' CurrentScaleFactor is uniform in [0.95, 1.05) and ScaleDirection in
                            ' [-0.01, 0.01), both inside the later limits of [0.8, 1.2] and plus
                            ' or minus 0.02.
                            MyForceSwarm(i).ScaleDirection = (ForcePSO_Random.NextDouble() - 0.5) * 0.02 ' Small random direction
                        End If
                    End If
                Next

                Return True

            Catch ex As Exception

                Return False
            End Try
        End Function

        Private Function InitializeSurfaceVelocity(ByRef surface As SurfaceLine, ByRef SL As SlopeSearch) As SurfaceLine
            ' Each point gets X and Y components uniform in [-0.05, 0.05), so the largest starting
            ' magnitude is about 0.071; these values only seed the inertia term and the
            ' velocity-weighted point choice. Returns Nothing for a Nothing surface or any
            ' failure, including a surface whose PT array is Nothing.
            Try
                If surface Is Nothing Then Return Nothing

                Dim velocity As New SurfaceLine()
                Dim upperBound As Integer = surface.PT.GetUpperBound(0)
                ReDim velocity.PT(upperBound)

                For j As Integer = 0 To upperBound
                    velocity.PT(j) = New MODgraphs.Dpoint()
                    velocity.PT(j).X = (ForcePSO_Random.NextDouble() - 0.5) * 0.1 ' Small random velocity
                    velocity.PT(j).Y = (ForcePSO_Random.NextDouble() - 0.5) * 0.1
                Next

                Return velocity

            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Private Function InterpolateGroundElevation(ByRef x As Double, ByRef Xground As Double(), ByRef Zground As Double()) As Double
            ' Linear interpolation on the first profile segment whose ends bracket x, which relies
            ' on Xground being ascending. Example: Xground {0, 10, 20}, Zground {100, 90, 95} and
            ' x = 15 pick segment 1 with t = 0.5, giving 92.5. At a shared node the earlier
            ' segment matches with t = 1, which gives the same value the later one would.
            Try
                ' Missing or empty profiles give 0, as does any exception caught below, such as
                ' reading Zground past its end when it is shorter than Xground.
                If Xground Is Nothing OrElse Zground Is Nothing OrElse Xground.Length = 0 Then Return 0

                For i As Integer = 0 To Xground.Length - 2
                    If x >= Xground(i) AndAlso x <= Xground(i + 1) Then
                        ' If two consecutive X values are equal and x equals them, t is 0 / 0 and
                        ' the returned elevation is NaN.
                        Dim t As Double = (x - Xground(i)) / (Xground(i + 1) - Xground(i))
                        Return Zground(i) + t * (Zground(i + 1) - Zground(i))
                    End If
                Next

                ' An x outside the profile takes the nearest end elevation instead of
                ' extrapolating; with a one-point profile the loop never runs and that single
                ' elevation comes back.
                If x < Xground(0) Then Return Zground(0)
                Return Zground(Zground.Length - 1)

            Catch ex As Exception
                Return 0
            End Try
        End Function
        Private Sub ApplyRandomScale(ByRef surface As SurfaceLine, ByRef scaleFactor As Double)
            ' Scales every point about the first point by the same factor in X and Y, so the first
            ' point stays put and the shape is kept. Example: PT(0) = (10, 50), PT(2) = (30, 40)
            ' and factor 1.1 move PT(2) to (32, 39). Surfaces with fewer than two points are left
            ' alone, and an exception part way leaves earlier points scaled and later ones not.
            Try
                If surface Is Nothing Then Return

                Dim upperBound As Integer = surface.PT.GetUpperBound(0)
                If upperBound < 1 Then Return

                Dim centerX As Double = surface.PT(0).X
                Dim centerY As Double = surface.PT(0).Y

                For i As Integer = 0 To upperBound
                    Dim deltaX As Double = surface.PT(i).X - centerX
                    Dim deltaY As Double = surface.PT(i).Y - centerY

                    ' Scale from surface start point (not ground level)
                    surface.PT(i).X = centerX + deltaX * scaleFactor
                    surface.PT(i).Y = centerY + deltaY * scaleFactor ' Scale both X and Y

                Next
            Catch ex As Exception

            End Try
        End Sub

        Private Sub EvaluateActiveForceSwarm(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                            ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring,
                                            ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch,
                                            ByRef Windex As Integer, ByRef UserSoilCase1 As Integer,
                                            ByRef Xground As Double(), ByRef Zground As Double(),
                                            ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                            ByRef OptUseEQK As Boolean, ByRef MyScratch As ScratchWriter,
                                            ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)
            ' Scores every particle with the active-force analysis. Only surfaces that exist and
            ' pass the angle-limit check are analysed; the rest, and any that throw, are marked
            ' invalid with -1000000, the worst value for a search that keeps the highest force.
            ' The class field DR_Side sets the side flag passed to the analysis.
            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                Try


                    If MyForceSwarm(i).Surface IsNot Nothing AndAlso
                           SlopeSurfaceMeetsAngleLimitCriteria(MyForceSwarm(i).Surface, Xground, Zground, SL) Then

                        ' Call the FORCE-BASED analysis

                        MyForceSwarm(i).CurrentForce = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL,
                                                                          MyForceSwarm(i).Surface, Windex, UserSoilCase1,
                                                                          Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax,
                                                                          OptUseEQK, DR_Side <= 0, 0, True, 1.0 - RC_Side, P3)

                        ' Any result that is not NaN counts as valid, infinities included; the
                        ' best update and the statistics skip invalid particles.
                        MyForceSwarm(i).IsValid = Not Double.IsNaN(MyForceSwarm(i).CurrentForce)
                    Else
                        MyForceSwarm(i).IsValid = False
                        MyForceSwarm(i).CurrentForce = -1000000 ' Very bad force value
                    End If

                Catch ex As Exception
                    MyForceSwarm(i).IsValid = False
                    MyForceSwarm(i).CurrentForce = -1000000
                End Try
            Next
        End Sub


        Private Sub EvaluatePassiveForceSwarm(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                            ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring,
                                            ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch,
                                            ByRef Windex As Integer, ByRef UserSoilCase1 As Integer,
                                            ByRef Xground As Double(), ByRef Zground As Double(),
                                            ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                            ByRef OptUseEQK As Boolean, ByRef MyScratch As ScratchWriter,
                                            ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)

            ' This local Boolean hides the class field DR_Side within this method; it is True when
            ' MyRS_Side is positive and is the side flag passed to the passive analysis.
            Dim DR_Side As Boolean = False
            If MyRS_Side > 0 Then DR_Side = True

            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                Try
                    If MyForceSwarm(i).Surface IsNot Nothing AndAlso
                           SlopeSurfaceMeetsAngleLimitCriteria(MyForceSwarm(i).Surface, Xground, Zground, SL) Then

                        ' Call the FORCE-BASED analysis

                        MyForceSwarm(i).CurrentForce = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL,
                                                                          MyForceSwarm(i).Surface, Windex, UserSoilCase1,
                                                                          Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax,
                                                                          OptUseEQK, DR_Side, 0, True, 1.0 - RC_Side, P3)

                        MyForceSwarm(i).IsValid = Not Double.IsNaN(MyForceSwarm(i).CurrentForce)
                    Else
                        MyForceSwarm(i).IsValid = False
                        ' Invalid particles get 1000000, the worst value for the minimizing
                        ' passive search.
                        MyForceSwarm(i).CurrentForce = 1000000 ' Very bad force value
                    End If

                Catch ex As Exception
                    MyForceSwarm(i).IsValid = False
                    MyForceSwarm(i).CurrentForce = 1000000
                End Try
            Next
        End Sub
        Private Sub UpdateActiveForceBestSolutions()
            ' Update personal and global bests for ACTIVE FORCE (higher is better)

            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1

                ' The personal best is replaced only by a valid, strictly higher force, which
                ' resets StagnationCounter to 0; every other outcome, including invalid
                ' evaluations and equal forces, adds one to it.
                If MyForceSwarm(i).IsValid AndAlso MyForceSwarm(i).CurrentForce > MyForceSwarm(i).PersonalBestForce Then

                    ' Update personal best for ACTIVE FORCE
                    MyForceSwarm(i).PersonalBestForce = MyForceSwarm(i).CurrentForce
                    MyForceSwarm(i).Surface.Copy(MyForceSwarm(i).Surface, MyForceSwarm(i).PersonalBest)
                    MyForceSwarm(i).StagnationCounter = 0

                Else
                    MyForceSwarm(i).StagnationCounter += 1
                End If


                ' The global test is separate from the personal one, so a particle can raise its
                ' own best without touching GlobalBestSurface. GlobalBestSurface is created on
                ' first use, and later improvements are copied into that same object.
                If MyForceSwarm(i).IsValid AndAlso MyForceSwarm(i).CurrentForce > GlobalBestForce Then

                    ' Update global best for ACTIVE FORCE
                    GlobalBestForce = MyForceSwarm(i).CurrentForce

                    If GlobalBestSurface Is Nothing Then
                        GlobalBestSurface = New SurfaceLine()
                    End If
                    MyForceSwarm(i).Surface.Copy(MyForceSwarm(i).Surface, GlobalBestSurface)

                End If
            Next
        End Sub
        ''' <summary>
        ''' Mirrors the active update with the comparisons reversed, so lower forces win for both
        ''' personal and global bests; stagnation counting works the same way.
        ''' </summary>
        Private Sub UpdatePassiveForceBestSolutions()


            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1


                If MyForceSwarm(i).IsValid AndAlso MyForceSwarm(i).CurrentForce < MyForceSwarm(i).PersonalBestForce Then


                    MyForceSwarm(i).PersonalBestForce = MyForceSwarm(i).CurrentForce
                    MyForceSwarm(i).Surface.Copy(MyForceSwarm(i).Surface, MyForceSwarm(i).PersonalBest)
                    MyForceSwarm(i).StagnationCounter = 0

                Else
                    MyForceSwarm(i).StagnationCounter += 1
                End If


                If MyForceSwarm(i).IsValid AndAlso MyForceSwarm(i).CurrentForce < GlobalBestForce Then


                    GlobalBestForce = MyForceSwarm(i).CurrentForce

                    If GlobalBestSurface Is Nothing Then
                        GlobalBestSurface = New SurfaceLine()
                    End If
                    MyForceSwarm(i).Surface.Copy(MyForceSwarm(i).Surface, GlobalBestSurface)

                End If
            Next
        End Sub


        ''' <summary>
        ''' Summarizes the swarm after evaluation: counts valid particles, averages their current
        ''' forces, counts as converged those with StagnationCounter above 10 (eleven or more
        ''' updates in a row without personal improvement) and measures spread. The average is 0
        ''' when no particle is valid.
        ''' </summary>
        Private Sub CalculateActiveForcePSOStatistics()

            MyForcePSOStats.GlobalBestForce = GlobalBestForce
            MyForcePSOStats.ValidParticles = 0
            MyForcePSOStats.ConvergedParticles = 0

            ' Calculate average force
            Dim sumForce As Double = 0
            Dim validCount As Integer = 0

            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                If MyForceSwarm(i).IsValid Then
                    MyForcePSOStats.ValidParticles += 1
                    sumForce += MyForceSwarm(i).CurrentForce
                    validCount += 1


                    If MyForceSwarm(i).StagnationCounter > 10 Then
                        MyForcePSOStats.ConvergedParticles += 1
                    End If
                End If
            Next

            If validCount > 0 Then
                MyForcePSOStats.AverageForce = sumForce / validCount
            Else
                MyForcePSOStats.AverageForce = 0
            End If


            MyForcePSOStats.SwarmDiversity = CalculateSwarmDiversity()
        End Sub


        ''' <summary>
        ''' Same computation as the active statistics; the search direction does not change any of
        ''' these figures.
        ''' </summary>
        Private Sub CalculatePassiveForcePSOStatistics()

            MyForcePSOStats.GlobalBestForce = GlobalBestForce
            MyForcePSOStats.ValidParticles = 0
            MyForcePSOStats.ConvergedParticles = 0


            Dim sumForce As Double = 0
            Dim validCount As Integer = 0

            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                If MyForceSwarm(i).IsValid Then
                    MyForcePSOStats.ValidParticles += 1
                    sumForce += MyForceSwarm(i).CurrentForce
                    validCount += 1


                    If MyForceSwarm(i).StagnationCounter > 10 Then
                        MyForcePSOStats.ConvergedParticles += 1
                    End If
                End If
            Next

            If validCount > 0 Then
                MyForcePSOStats.AverageForce = sumForce / validCount
            Else
                MyForcePSOStats.AverageForce = 0
            End If


            MyForcePSOStats.SwarmDiversity = CalculateSwarmDiversity()
        End Sub

        ''' <summary>
        ''' Mean distance over every unordered pair of valid particles. A swarm of 30 has 435 pairs,
        ''' so the cost grows with the square of SwarmSize. Returns 0 when fewer than two particles
        ''' are valid.
        ''' </summary>
        Private Function CalculateSwarmDiversity() As Double
            If MyForcePSOParams.SwarmSize < 2 Then Return 0.0

            Dim totalDistance As Double = 0.0
            Dim pairCount As Integer = 0


            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 2
                For j As Integer = i + 1 To MyForcePSOParams.SwarmSize - 1
                    If MyForceSwarm(i).IsValid AndAlso MyForceSwarm(j).IsValid Then

                        ' Each pair whose point counts differ adds 1000, so a mix of surface sizes
                        ' can dominate the mean.
                        Dim distance As Double = CalculateSurfaceDistance(MyForceSwarm(i).Surface, MyForceSwarm(j).Surface)
                        totalDistance += distance
                        pairCount += 1
                    End If
                Next
            Next

            If pairCount > 0 Then
                Return totalDistance / pairCount
            Else
                Return 0.0
            End If
        End Function

        ''' <summary>
        ''' Average Euclidean gap between points at matching indices. Example: two three-point
        ''' surfaces whose points are each offset by (3, 4) give 5. Differing point counts return a
        ''' flat 1000, and a Nothing surface returns 0.
        ''' </summary>
        Private Function CalculateSurfaceDistance(ByRef surface1 As SurfaceLine, ByRef surface2 As SurfaceLine) As Double
            If surface1 Is Nothing OrElse surface2 Is Nothing Then Return 0.0

            Dim upperBound1 As Integer = surface1.PT.GetUpperBound(0)
            Dim upperBound2 As Integer = surface2.PT.GetUpperBound(0)

            If upperBound1 <> upperBound2 Then Return 1000.0 ' Large distance for different structures

            Dim totalDistance As Double = 0.0


            For i As Integer = 0 To upperBound1
                Dim deltaX As Double = surface1.PT(i).X - surface2.PT(i).X
                Dim deltaY As Double = surface1.PT(i).Y - surface2.PT(i).Y
                totalDistance += Math.Sqrt(deltaX * deltaX + deltaY * deltaY)
            Next

            ' Dividing by the point count makes this a per-point gap rather than a total that
            ' grows with surface length.
            Return totalDistance / (upperBound1 + 1)
        End Function

        Private Sub UpdateActiveForceSwarmVelocitiesAndPositionsConstrained(ByRef iteration As Integer, ByRef Xground As Double(), ByRef Zground As Double(),
                                                                           ByRef SL As SlopeSearch, ByRef DS As MOD_DesignSection.DesignSection,
                                                                           ByRef MyN As Integer, ByRef P3 As Project3D_Deep)


            ' Inertia falls linearly from InertiaWeight at iteration 0 toward 0 at MaxIterations;
            ' the / operator always divides in floating point, so the ratio is not truncated.
            ' Example: InertiaWeight 0.9 and MaxIterations 100 give 0.45 at iteration 50 and 0.36
            ' at iteration 60, which the floor below raises to 0.4.
            Dim dynamicInertia As Double = MyForcePSOParams.InertiaWeight * (1.0 - (iteration / MyForcePSOParams.MaxIterations))

            ' Keep inertia weight in reasonable bounds
            dynamicInertia = Math.Max(dynamicInertia, 0.4) ' Higher minimum for better exploration


            ' Nine-entry direction tables, filled once per call and shared by every normal
            ' particle's move.
            Dim N1x(8) As Integer, N1y(8) As Integer
            AUTO_SetDirectionVectors(N1x, N1y)

            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                If MyForceSwarm(i).Surface Is Nothing Then Continue For

                ' In the active search the class field DR_Side is the side constraint for every
                ' particle.
                If MyForceSwarm(i).IsScaleParticle Then
                    ' Handle scale particles with endpoint constraints
                    UpdateScaleParticlePositionConstrained(MyForceSwarm(i), dynamicInertia, Xground, Zground, SL, DS, MyN, P3, DR_Side)
                Else
                    ' Handle normal particles with endpoint constraints
                    UpdateNormalParticlePositionConstrained(MyForceSwarm(i), dynamicInertia, Xground, Zground, SL, DS, MyN, P3, DR_Side, N1x, N1y)
                End If
            Next
        End Sub
        Private Sub UpdatePassiveForceSwarmVelocitiesAndPositionsConstrained(ByRef iteration As Integer, ByRef Xground As Double(), ByRef Zground As Double(),
                                                                           ByRef SL As SlopeSearch, ByRef DS As MOD_DesignSection.DesignSection,
                                                                           ByRef MyN As Integer, ByRef P3 As Project3D_Deep)


            ' Same inertia schedule as the active version.
            Dim dynamicInertia As Double = MyForcePSOParams.InertiaWeight * (1.0 - (iteration / MyForcePSOParams.MaxIterations))

            ' Keep inertia weight in reasonable bounds
            dynamicInertia = Math.Max(dynamicInertia, 0.4) ' Higher minimum for better exploration


            Dim N1x(8) As Integer, N1y(8) As Integer
            AUTO_SetDirectionVectors(N1x, N1y)

            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                If MyForceSwarm(i).Surface Is Nothing Then Continue For

                ' Here the class field MyRS_Side, not DR_Side, is passed as the side constraint.
                If MyForceSwarm(i).IsScaleParticle Then
                    ' Handle scale particles with endpoint constraints
                    UpdateScaleParticlePositionConstrained(MyForceSwarm(i), dynamicInertia, Xground, Zground, SL, DS, MyN, P3, MyRS_Side)
                Else
                    ' Handle normal particles with endpoint constraints
                    UpdateNormalParticlePositionConstrained(MyForceSwarm(i), dynamicInertia, Xground, Zground, SL, DS, MyN, P3, MyRS_Side, N1x, N1y)
                End If
            Next
        End Sub
        Private Sub UpdateNormalParticlePositionConstrained(ByRef particle As ForcePSO_Particle, ByRef inertia As Double,
                                                            ByRef Xground As Double(), ByRef Zground As Double(),
                                                            ByRef SL As SlopeSearch, ByRef DS As MOD_DesignSection.DesignSection,
                                                            ByRef MyN As Integer, ByRef P3 As Project3D_Deep,
                                                            ByRef sideConstraint As Integer, ByRef Nx1 As Integer(),
                                                            ByRef Ny1 As Integer())


            ' Tries to move up to two points of one particle per call. sideConstraint decides
            ' which end is left out of the movable range and sets the direction flags given to the
            ' mover. The class fields MyRS_Side and DR_Side decide which mover runs and which
            ' end's X is set again afterwards.
            If particle.Surface Is Nothing Or particle.Velocity Is Nothing Then Return

            Dim MySurface As SurfaceLine = particle.Surface
            Dim upperBound As Integer = MySurface.PT.GetUpperBound(0)


            Dim minMovableIndex As Integer = 0
            Dim maxMovableIndex As Integer = upperBound


            ' One end is held: index 0 for a positive side, the last index otherwise. Example:
            ' upperBound 10 with sideConstraint 1 allows indices 1 to 10; with 0 it allows 0 to 9.
            If sideConstraint > 0 Then
                minMovableIndex = 1 ' Keep the left-most point (index 0) fixed
            End If


            If sideConstraint <= 0 Then
                maxMovableIndex = upperBound - 1 ' Keep the right-most point fixed
            End If


            ' Integer division: upperBound 20 gives 6 attempts, and any upperBound below 12 gives
            ' the minimum of 3. Failed attempts use up this budget without counting toward the two
            ' moves.
            Dim maxPointsToMove As Integer = Math.Max(3, upperBound \ 3) ' Number of move attempts
            Dim pointsMovedCount As Integer = 0


            For update As Integer = 1 To maxPointsToMove
                If pointsMovedCount >= 2 Then Exit For ' Stop after two successful moves


                Dim pointX As Integer
                If ForcePSO_Random.NextDouble() < 0.7 Then
                    ' 70% chance: Select point based on velocity magnitude (higher velocity = higher chance to move)
                    pointX = SelectPointByVelocityMagnitude(particle, minMovableIndex, maxMovableIndex)
                Else
                    ' 30% chance: Random selection for exploration
                    If maxMovableIndex > minMovableIndex Then
                        ' Random.Next excludes its upper bound, so the + 1 makes maxMovableIndex
                        ' itself reachable.
                        pointX = minMovableIndex + ForcePSO_Random.Next(0, maxMovableIndex - minMovableIndex + 1)
                    Else
                        pointX = minMovableIndex
                    End If
                End If


                ' Keeps the chosen index inside the movable range whichever selection path
                ' produced it.
                pointX = Math.Max(minMovableIndex, Math.Min(maxMovableIndex, pointX))


                Dim vnX As Double = 0.0
                Dim vnY As Double = 0.0


                ' The same r1 and r2 weight both the X and Y pulls, so each pull moves the point
                ' straight toward its target point rather than scaling the two axes separately.
                Dim r1 As Double = ForcePSO_Random.NextDouble()
                Dim r2 As Double = ForcePSO_Random.NextDouble()


                ' COGNITIVE PULL (toward particle's personal best)
                If (particle.PersonalBest IsNot Nothing) AndAlso (pointX <= particle.PersonalBest.PT.GetUpperBound(0)) Then
                    ' Each pull applies only if the best surface has a point at this index, so a
                    ' best with fewer points adds nothing past its end.
                    vnX = vnX + MyForcePSOParams.CognitiveCoeff * r1 * (particle.PersonalBest.PT(pointX).X - particle.Surface.PT(pointX).X)
                End If


                ' SOCIAL PULL (toward swarm's global best)
                If (GlobalBestSurface IsNot Nothing) AndAlso (pointX <= GlobalBestSurface.PT.GetUpperBound(0)) Then
                    vnX = vnX + MyForcePSOParams.SocialCoeff * r2 * (GlobalBestSurface.PT(pointX).X - particle.Surface.PT(pointX).X)
                End If

                ' COGNITIVE PULL (toward particle's personal best)
                If (particle.PersonalBest IsNot Nothing) AndAlso (pointX <= particle.PersonalBest.PT.GetUpperBound(0)) Then
                    vnY = vnY + MyForcePSOParams.CognitiveCoeff * r1 * (particle.PersonalBest.PT(pointX).Y - particle.Surface.PT(pointX).Y)
                End If


                ' SOCIAL PULL (toward swarm's global best)
                If (GlobalBestSurface IsNot Nothing) AndAlso (pointX <= GlobalBestSurface.PT.GetUpperBound(0)) Then
                    vnY = vnY + MyForcePSOParams.SocialCoeff * r2 * (GlobalBestSurface.PT(pointX).Y - particle.Surface.PT(pointX).Y)
                End If
                ' CALCULATE NEW VELOCITY FOR THIS POINT
                ' Simple PSO velocity equation: v_new = inertia * v_old + cognitive_pull + social_pull
                vnX = inertia * particle.Velocity.PT(pointX).X + vnX
                vnY = inertia * particle.Velocity.PT(pointX).Y + vnY

                ' Apply velocity limit
                Dim maxVelocity As Double = MyForcePSOParams.VelocityClamp
                vnX = Math.Max(-maxVelocity, Math.Min(maxVelocity, vnX))
                vnY = Math.Max(-maxVelocity, Math.Min(maxVelocity, vnY))


                ' ATTEMPT TO MOVE THE POINT
                Dim SavedSurface As New SurfaceLine
                ' Snapshot taken before the move so a rejected or failed move can be undone by
                ' copying it back.
                particle.Surface.Copy(particle.Surface, SavedSurface)
                Dim Guess As New MODgraphs.Dpoint
                ' Guess keeps the point's position before the move; it is handed to the mover, and
                ' the stored velocity is later measured from it.
                Guess.X = particle.Surface.PT(pointX).X
                Guess.Y = particle.Surface.PT(pointX).Y
                ' Both flags derive from sideConstraint and are always opposite: a positive side
                ' gives MyAskLR True and RKKD False.
                Dim MyAskLR As Boolean = (sideConstraint > 0)
                Dim RKKD As Boolean = (sideConstraint <= 0)


                Dim bPinSoilSurface As Boolean = False
                ' Random.Next(1, 9) yields 1 to 8.
                Dim Case1indexStart As Integer = ForcePSO_Random.Next(1, 9)

                Try
                    ' Call the existing sophisticated movement function
                    If MyRS_Side <> 0 Then
                        AUTO_MovePointsFollowSurface(particle.Surface, DS, MyN, pointX, vnX, vnY,
                                  SL, Nx1, Ny1, Case1indexStart, bPinSoilSurface, Xground, Zground,
                                  Guess, MyAskLR, PTbase.Y, RKKD, PTbase.Y)

                        'Here we have a constraint on the last point
                        If MyRS_Side <= 0 Then    'Let the failure surface go up the natural slope line
                            ' Only the X of the held end is set again, to AUTO_XRmax for the last
                            ' point or AUTO_XLmax for the first; its Y stays as the mover left it.
                            Dim pointCOUNT2 As Integer = particle.Surface.PT.GetUpperBound(0)
                            particle.Surface.PT(pointCOUNT2).X = SL.AUTO_XRmax
                        Else
                            particle.Surface.PT(0).X = SL.AUTO_XLmax
                        End If
                    Else
                        AUTO_MovePoints(particle.Surface, DS, MyN, pointX, vnX, vnY,
                                  SL, Nx1, Ny1, Case1indexStart, bPinSoilSurface, Xground, Zground,
                                  Guess, MyAskLR, PTbase.Y, RKKD, PTbase.Y, P3)

                        'Here we have a constraint on the last point            
                        If DR_Side <= 0 Then    'Let the failure surface go up the natural slope line
                            ' In the zero-side branch the class field DR_Side, not MyRS_Side,
                            ' chooses which end's X is set again.
                            Dim pointCOUNT2 As Integer = particle.Surface.PT.GetUpperBound(0)
                            particle.Surface.PT(pointCOUNT2).X = SL.AUTO_XRmax
                        Else
                            particle.Surface.PT(0).X = SL.AUTO_XLmax
                        End If
                    End If


                    ' A move is kept only if bPinSoilSurface is still False after the call and the
                    ' whole surface passes the angle-limit check; otherwise the snapshot is
                    ' restored.
                    If Not bPinSoilSurface Then
                        ' Check slope angle limits
                        If SlopeSurfaceMeetsAngleLimitCriteria(particle.Surface, Xground, Zground, SL) Then
                            ' Movement valid - UPDATE VELOCITY to reflect actual movement
                            particle.Velocity.PT(pointX).X = particle.Surface.PT(pointX).X - Guess.X
                            particle.Velocity.PT(pointX).Y = particle.Surface.PT(pointX).Y - Guess.Y
                            pointsMovedCount += 1
                        Else
                            ' Restore on constraint
                            SavedSurface.Copy(SavedSurface, particle.Surface)
                            Continue For ' Skip to next point
                        End If
                    Else
                        ' Movement blocked - restore position
                        SavedSurface.Copy(SavedSurface, particle.Surface)
                        Continue For ' Skip to next point
                    End If

                Catch ex As Exception
                    ' Error - restore and continue
                    SavedSurface.Copy(SavedSurface, particle.Surface)
                    Continue For
                End Try
            Next
        End Sub
        Private Function SelectPointByVelocityMagnitude(ByRef particle As ForcePSO_Particle, ByVal minPoint As Integer, ByVal maxPoint As Integer) As Integer
            ' Picks the movable point with the largest velocity magnitude after adding noise in
            ' [0, 0.1) to each. Starting velocities are at most about 0.071 in magnitude, so early
            ' on the noise can outweigh them and the choice is close to random. Indices past the
            ' end of the velocity array are skipped, leaving minPoint if none qualify; an
            ' exception falls back to a uniform pick.
            Try
                Dim maxVelocity As Double = 0.0
                Dim selectedPoint As Integer = minPoint

                ' Find the point with highest velocity magnitude
                For i As Integer = minPoint To maxPoint
                    If i <= particle.Velocity.PT.GetUpperBound(0) Then
                        Dim velocityMagnitude As Double = Math.Sqrt(particle.Velocity.PT(i).X ^ 2 + particle.Velocity.PT(i).Y ^ 2)

                        ' Add some randomization to avoid getting stuck on the same point
                        velocityMagnitude += ForcePSO_Random.NextDouble() * 0.1

                        If velocityMagnitude > maxVelocity Then
                            maxVelocity = velocityMagnitude
                            selectedPoint = i
                        End If
                    End If
                Next

                Return selectedPoint

            Catch ex As Exception
                ' If anything fails, return random selection
                If maxPoint > minPoint Then
                    Return minPoint + ForcePSO_Random.Next(0, maxPoint - minPoint + 1)
                Else
                    Return minPoint
                End If
            End Try
        End Function
        Private Sub UpdateScaleParticlePositionConstrained(ByRef particle As ForcePSO_Particle, ByRef inertia As Double,
                                                         ByRef Xground As Double(), ByRef Zground As Double(),
                                                         ByRef SL As SlopeSearch, ByRef DS As MOD_DesignSection.DesignSection,
                                                         ByRef MyN As Integer, ByRef P3 As Project3D_Deep,
                                                         ByVal MySide As Integer)

            ' Moves a scale particle by changing a single scale factor instead of individual
            ' points, and leaves Velocity untouched. The new surface is rebuilt from
            ' BaseReferenceSurface each call, so the factor is absolute and does not compound on
            ' the current shape. Particles without a base reference stay unchanged.
            If particle.BaseReferenceSurface Is Nothing Then Return

            ' Calculate scale velocity using cognitive and social components
            Dim r1 As Double = ForcePSO_Random.NextDouble()
            Dim r2 As Double = ForcePSO_Random.NextDouble()

            ' Determine optimal scale factor based on best positions
            Dim optimalScalePersonal As Double = 1.0

            ' Calculate optimal scale factors from personal and global best surfaces
            If particle.PersonalBest IsNot Nothing Then
                ' CalculateOptimalScale gives a target scale for the personal best and for the
                ' global best, each measured against this particle's own base reference; either
                ' target stays 1.0 when its best surface is Nothing.
                optimalScalePersonal = CalculateOptimalScale(particle.PersonalBest, particle.BaseReferenceSurface)
            End If

            Dim optimalScaleGlobal As Double = 1.0
            If GlobalBestSurface IsNot Nothing Then
                optimalScaleGlobal = CalculateOptimalScale(GlobalBestSurface, particle.BaseReferenceSurface)
            End If

            ' Calculate scale adjustment based on PSO forces
            Dim cognitiveScale As Double = MyForcePSOParams.CognitiveCoeff * r1 * (optimalScalePersonal - particle.CurrentScaleFactor)
            ' Both pulls are damped by 0.01 before joining ScaleDirection, which is limited to
            ' plus or minus 0.02 per call, and the factor is kept in [0.8, 1.2]. Example: inertia
            ' 0.5, ScaleDirection 0.01, factor 1.0, targets 1.1 and 0.9, both coefficients 2 and
            ' r1 = r2 = 0.5 give pulls of 0.1 and -0.1, a direction of 0.005 and a new factor of
            ' 1.005.
            Dim socialScale As Double = MyForcePSOParams.SocialCoeff * r2 * (optimalScaleGlobal - particle.CurrentScaleFactor)

            ' Update scale direction with inertia
            particle.ScaleDirection = inertia * particle.ScaleDirection + cognitiveScale * 0.01 + socialScale * 0.01

            ' Limit scale direction magnitude
            particle.ScaleDirection = Math.Max(-0.02, Math.Min(0.02, particle.ScaleDirection))

            ' Update current scale factor
            particle.CurrentScaleFactor += particle.ScaleDirection

            ' Keep scale factor within reasonable bounds
            particle.CurrentScaleFactor = Math.Max(0.8, Math.Min(1.2, particle.CurrentScaleFactor))

            ' Apply the new scale factor to get new surface
            ApplyScaleTransformationConstrained(particle.BaseReferenceSurface, particle.Surface, particle.CurrentScaleFactor,
                                               MySide, Xground, Zground, SL)

        End Sub

    End Class

End Module
