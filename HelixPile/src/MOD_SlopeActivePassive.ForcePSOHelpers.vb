' Helpers for particle swarm searches over trial sliding surfaces next to a wall, plus the set-up
' that turns a wall into a list of search elevations. In the swarm, active searches keep the
' largest force found and passive searches the smallest; ±1,000,000 marks a particle or result
' with no valid force. State shared through the class (GlobalBestForce, GlobalBestSurface,
' MyForceSwarm, MyForcePSOParams, MyForcePSOStats) links the steps: a convergence check writes
' ForceImprovement, the adaptive update reads it, and the local refinement re-evaluates the best
' surface before finalizing copies it out. The pressure calculator builds a descending elevation
' list from the wall top or grade down to the wall bottom, creates one CriticalFailureSearch per
' elevation, analyzes them and optionally sets wall pressures.
Option Strict Off
Option Explicit On
Imports HelixPile.MODgraphs
Imports HelixPile.MODmath
Imports HelixPile.MODmaterials
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODsoils

Partial Module MOD_SlopeActivePassive

    Partial Public Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface


#Region "Scale Transformation - Force PSO (Fmin)"

        ' Force-based PSO for finding minimum force

        ' Enhanced global best tracking for Force PSO

#Region "Force PSO Helper Functions"

        ''' <summary>
        ''' Builds targetSurface as a copy of baseSurface scaled about the endpoint on the wall
        ''' side. It then pins the opposite endpoint's X to the search limit and runs
        ''' ValidateAndRepairSurface against the ground profile. The Catch path falls back to a
        ''' plain copy of the base.
        ''' </summary>
        Private Sub ApplyScaleTransformationConstrained(ByRef baseSurface As ModBorings.SurfaceLine,
                                                       ByRef targetSurface As ModBorings.SurfaceLine,
                                                       ByRef scaleFactor As Double,
                                                       ByRef sideConstraint As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef SL As MOD_SlopeStabl.SlopeSearch)

            Try
                ' A missing base leaves targetSurface as it was.
                If baseSurface Is Nothing Then Exit Sub

                ' Scale transformation
                Dim nn As Integer = baseSurface.PT.GetUpperBound(0)

                ' Initialize target surface with same structure
                targetSurface.PT = New MODgraphs.Dpoint(nn) {}

                ' Copy base surface structure
                For i As Integer = 0 To nn
                    ' New Dpoint objects give the target its own points, so scaling below does not
                    ' move the base surface's points.
                    targetSurface.PT(i) = New MODgraphs.Dpoint()
                    targetSurface.PT(i).X = baseSurface.PT(i).X
                    targetSurface.PT(i).Y = baseSurface.PT(i).Y
                Next

                ' Determine anchor point based on wall side (keep wall point fixed)
                Dim anchorIndex As Integer
                ' Positive sideConstraint anchors index 0; zero or negative anchors the last index
                ' nn.
                If sideConstraint > 0 Then
                    ' Passive: wall on left side, anchor at left (wall) point
                    anchorIndex = 0
                Else
                    ' Active: wall on right side, anchor at right (wall) point
                    anchorIndex = nn
                End If

                ' Get anchor coordinates (these stay fixed)
                Dim anchorX As Double = targetSurface.PT(anchorIndex).X
                ' Captured before the loop, so the anchor stays put while every other point scales
                ' about it.
                Dim anchorY As Double = targetSurface.PT(anchorIndex).Y

                ' Apply scale transformation to all points except anchor
                For i As Integer = 0 To nn
                    If i <> anchorIndex Then
                        ' Calculate displacement from anchor
                        Dim deltaX As Double = targetSurface.PT(i).X - anchorX
                        Dim deltaY As Double = targetSurface.PT(i).Y - anchorY

                        ' Apply scale factor to displacement
                        targetSurface.PT(i).X = anchorX + deltaX * scaleFactor
                        ' Example: anchor (0, 10), point (4, 6), scaleFactor 1.5 gives delta (4,
                        ' −4) scaled to (6, −6), so the new point is (6, 4). A factor of 1
                        ' reproduces the base, and 0 collapses every point onto the anchor.
                        targetSurface.PT(i).Y = anchorY + deltaY * scaleFactor
                    End If
                Next

                ' Endpoint constraints
                If sideConstraint > 0 Then
                    ' Passive failure: left endpoint must be on ground surface
                    targetSurface.PT(0).X = SL.AUTO_XLmax
                Else
                    ' Active failure: right endpoint must be on ground surface
                    targetSurface.PT(nn).X = SL.AUTO_XRmax
                End If

                ' Validate surface integrity (bounds checking)
                ValidateAndRepairSurface(targetSurface, Xground, Zground, 0)

            Catch ex As Exception
                ' Fallback to base surface on error
                If baseSurface IsNot Nothing AndAlso targetSurface IsNot Nothing Then
                    ' Copy(a, b) writes a into b, the same direction used elsewhere in this file,
                    ' so the target ends up equal to the unscaled base.
                    baseSurface.Copy(baseSurface, targetSurface)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies endpoint constraints for passive scaling after PSO movement
        ''' </summary>
        Private Sub ApplyPassiveEndpointConstraints(ByRef surface As ModBorings.SurfaceLine, ByRef SL As MOD_SlopeStabl.SlopeSearch)
            ' Only X is forced, so the endpoint keeps whatever Y the swarm movement gave it. The
            ' limits match those used by ApplyScaleTransformationConstrained.
            If surface IsNot Nothing Then
                Dim nn As Integer = surface.PT.GetUpperBound(0)

                ' The side comes from the class member MyRS_Side, not from a parameter: zero or
                ' negative pins the right end to AUTO_XRmax, positive pins the left end to
                ' AUTO_XLmax.
                If MyRS_Side <= 0 Then
                    ' Ensure right endpoint is on ground surface
                    surface.PT(nn).X = SL.AUTO_XRmax
                Else
                    ' Ensure left endpoint is on ground surface
                    surface.PT(0).X = SL.AUTO_XLmax
                End If
            End If
        End Sub

#End Region



#End Region

#Region "PSO Helper Functions For Force Minimization (Fmin)"

        ''' <summary>
        ''' Active search maximizes force, so improvement is the new best minus the previous best.
        ''' Convergence needs a small improvement plus either low diversity or most particles
        ''' converged.
        ''' </summary>
        Private Function CheckActiveForceConvergence() As Boolean
            ' A Static local keeps its value between calls on the same instance, including later
            ' searches. The −1,000,000 start makes the first call's improvement huge, so the first
            ' check never converges.
            Static LastBestScale As Double = -1000000
            Dim scaleImprovement As Double = GlobalBestForce - LastBestScale
            LastBestScale = GlobalBestForce

            ' Update statistics
            MyForcePSOStats.ForceImprovement = scaleImprovement

            ' Convergence criteria
            Dim improvementConverged As Boolean = Math.Abs(scaleImprovement) < MyForcePSOParams.ConvergenceThreshold
            ' Example: last best 250.0, new best 250.4, threshold 0.5 gives an improvement of 0.4,
            ' which meets the first test. It then still needs diversity below 0.01 or enough
            ' converged particles.
            Dim diversityConverged As Boolean = MyForcePSOStats.SwarmDiversity < 0.01
            ' With SwarmSize 30 the limit is 24, so 25 or more converged particles are required.
            Dim particleConverged As Boolean = MyForcePSOStats.ConvergedParticles > MyForcePSOParams.SwarmSize * 0.8

            ' Non-short-circuit And and Or evaluate every flag. The result is the same as with
            ' AndAlso and OrElse.
            Return improvementConverged And (diversityConverged Or particleConverged)
        End Function

        ''' <summary>
        ''' Mirror of the active check for a minimizing search: improvement is previous best minus
        ''' new best, so a drop in force counts as positive. The +1,000,000 start again blocks
        ''' convergence on the first call.
        ''' </summary>
        Private Function CheckPassiveForceConvergence() As Boolean
            Static LastBestScale As Double = 1000000
            Dim scaleImprovement As Double = LastBestScale - GlobalBestForce
            LastBestScale = GlobalBestForce

            ' Update statistics
            MyForcePSOStats.ForceImprovement = scaleImprovement

            ' Convergence criteria
            Dim improvementConverged As Boolean = Math.Abs(scaleImprovement) < MyForcePSOParams.ConvergenceThreshold
            Dim diversityConverged As Boolean = MyForcePSOStats.SwarmDiversity < 0.01
            Dim particleConverged As Boolean = MyForcePSOStats.ConvergedParticles > MyForcePSOParams.SwarmSize * 0.8

            Return improvementConverged And (diversityConverged Or particleConverged)
        End Function

        ''' <summary>
        ''' Reads ForceImprovement written by CheckActiveForceConvergence, so that check must run
        ''' first in each iteration. Improvements below one tenth of the threshold, including
        ''' negative ones, raise inertia and velocity clamp. Larger ones raise both acceleration
        ''' coefficients.
        ''' </summary>
        Private Sub UpdateActiveForceAdaptiveParameters(ByRef iteration As Integer)
            ' Adaptive parameter control based on convergence progress
            If MyForcePSOStats.ForceImprovement < MyForcePSOParams.ConvergenceThreshold / 10 Then
                ' Fine-tuning phase
                MyForcePSOParams.InertiaWeight = Math.Min(0.9, MyForcePSOParams.InertiaWeight * 1.1)
                ' Each cap holds repeated growth. For example, inertia 0.7 becomes 0.77, then
                ' 0.847, then stays at 0.9.
                MyForcePSOParams.VelocityClamp = Math.Min(1.0, MyForcePSOParams.VelocityClamp * 1.05)
            Else
                ' Exploration phase
                MyForcePSOParams.CognitiveCoeff = Math.Min(2.5, MyForcePSOParams.CognitiveCoeff * 1.02)
                MyForcePSOParams.SocialCoeff = Math.Min(2.5, MyForcePSOParams.SocialCoeff * 1.02)
            End If
        End Sub

        ''' <summary>
        ''' Same rules as the active version, fed by CheckPassiveForceConvergence's
        ''' ForceImprovement.
        ''' </summary>
        Private Sub UpdatePassiveForceAdaptiveParameters(ByRef iteration As Integer)
            ' Adaptive parameter control based on convergence progress
            If MyForcePSOStats.ForceImprovement < MyForcePSOParams.ConvergenceThreshold / 10 Then
                ' Fine-tuning phase
                MyForcePSOParams.InertiaWeight = Math.Min(0.9, MyForcePSOParams.InertiaWeight * 1.1)
                MyForcePSOParams.VelocityClamp = Math.Min(1.0, MyForcePSOParams.VelocityClamp * 1.05)
            Else
                ' Exploration phase
                MyForcePSOParams.CognitiveCoeff = Math.Min(2.5, MyForcePSOParams.CognitiveCoeff * 1.02)
                MyForcePSOParams.SocialCoeff = Math.Min(2.5, MyForcePSOParams.SocialCoeff * 1.02)
            End If
        End Sub

        ''' <summary>
        ''' Reseeds particles whose StagnationCounter has passed 15, but only the first half of them
        ''' in index order. The rest keep moving and may be reseeded on a later call.
        ''' </summary>
        Private Sub MaintainActiveForceSwarmDiversity(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer,
                                            ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring,
                                            ByRef MySoils As List(Of Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Collect stagnant particles
            Dim stagnantParticles As New List(Of Integer)

            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                ' Counters must reach 16 to qualify; the counter itself is maintained outside
                ' these helpers.
                If MyForceSwarm(i).StagnationCounter > 15 Then
                    stagnantParticles.Add(i)
                End If
            Next

            ' Re-initialize stagnant particles
            For Each i In stagnantParticles
                ' Count / 2 is floating division. With 5 stagnant particles the limit is 2.5, so
                ' list positions 0, 1 and 2 (three particles) are reseeded. The list holds
                ' distinct indices, so IndexOf returns each particle's own position.
                If stagnantParticles.IndexOf(i) < stagnantParticles.Count / 2 Then  ' Limit re-initialization
                    ReinitializeParticle(MyForceSwarm(i), False, DS, MyN, tempUserCode, MyB, MySoils, P3)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Passive counterpart: identical selection, with reseeding done in passive mode.
        ''' </summary>
        Private Sub MaintainPassiveForceSwarmDiversity(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer,
                                            ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring,
                                            ByRef MySoils As List(Of Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Collect stagnant particles
            Dim stagnantParticles As New List(Of Integer)

            For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                If MyForceSwarm(i).StagnationCounter > 15 Then
                    stagnantParticles.Add(i)
                End If
            Next

            ' Re-initialize stagnant particles
            For Each i In stagnantParticles
                If stagnantParticles.IndexOf(i) < stagnantParticles.Count / 2 Then  ' Limit re-initialization
                    ReinitializeParticle(MyForceSwarm(i), True, DS, MyN, tempUserCode, MyB, MySoils, P3)
                End If
            Next
        End Sub



        ''' <summary>
        ''' Gives a particle a fresh random surface and velocity, and makes that surface its
        ''' personal best. The forces are set to the side's sentinel, so any real evaluation
        ''' replaces them. The global best surface is passed to the generators along with the side
        ''' flags.
        ''' </summary>
        Private Sub ReinitializeParticle(ByRef particle As ForcePSO_Particle, ByRef isPassive As Boolean, ByRef DS As MOD_DesignSection.DesignSection,
                               ByRef MyN As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                               ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Reset particle with a new random surface
            particle.StagnationCounter = 0
            ' Marked invalid until the caller evaluates the new surface.
            particle.IsValid = False

            If isPassive Then
                ' The passive search minimizes, so +1,000,000 is worse than any real force; the
                ' active branch uses −1,000,000 for its maximizing search.
                particle.CurrentForce = 1000000
                particle.PersonalBestForce = 1000000
                particle.Surface = GenerateRandomPassiveSurface(SL, Nothing, Nothing, particle.IsScaleParticle, GlobalBestSurface, MyRS_Side, DS, MyN, tempUserCode, MyB, MySoils, P3)
                particle.Velocity = InitializeSurfaceVelocity(particle.Surface, SL)
            Else
                particle.CurrentForce = -1000000
                particle.PersonalBestForce = -1000000
                particle.Surface = GenerateRandomActiveSurface(SL, Nothing, Nothing, particle.IsScaleParticle, GlobalBestSurface, DS, MyN, tempUserCode, MyB, MySoils, P3)
                particle.Velocity = InitializeSurfaceVelocity(particle.Surface, SL)
            End If

            ' Copies the new surface into PersonalBest, replacing the old personal best, which no
            ' longer matches this particle.
            particle.Surface.Copy(particle.Surface, particle.PersonalBest)
        End Sub

        ''' <summary>
        ''' Hands the whole search object to the form for the temporary display. Nothing is drawn
        ''' until a global best surface exists.
        ''' </summary>
        Private Sub DisplayBestActiveForceSolution(ByRef MyFRM As FormMainNew)
            ' Real-time visualization of best solution
            If MyFRM IsNot Nothing AndAlso GlobalBestSurface IsNot Nothing Then
                ' Set temporary surface for display
                MyFRM.SetTemporarySurfaceForAutoIteration(Me)
            End If
        End Sub

        Private Sub DisplayBestPassiveForceSolution(ByRef MyFRM As FormMainNew)
            ' Real-time visualization of best solution
            If MyFRM IsNot Nothing AndAlso GlobalBestSurface IsNot Nothing Then
                ' Set temporary surface for display
                MyFRM.SetTemporarySurfaceForAutoIteration(Me)
            End If
        End Sub


        ''' <summary>
        ''' Runs only if a real force beat the −1,000,000 sentinel. It stores the force as FX, flags
        ''' the thrust as calculated and copies this surface into SF. Otherwise SF is left
        ''' untouched.
        ''' </summary>
        Private Sub FinalizeActiveForcePSOResults(ByRef SF As MOD_SlopeStabl.SlidingSurface,
                                     ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef SL As MOD_SlopeStabl.SlopeSearch)
            ' Transfer best result to the final search surface
            If GlobalBestForce > -1000000 Then  ' Valid solution found
                ' The state in Me comes from the last evaluation, which the refinement search
                ' performs on the global best surface.
                FX = GlobalBestForce
                ThrustIsCalculated = True
                Copy(Me, SF)
            End If
        End Sub

        ''' <summary>
        ''' Passive counterpart, accepting any force below +1,000,000. Besides the surface it also
        ''' copies the slice data and DR_Side into SF.
        ''' </summary>
        Private Sub FinalizePassiveForcePSOResults(ByRef SF As MOD_SlopeStabl.SlidingSurface,
                                         ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef SL As MOD_SlopeStabl.SlopeSearch)
            ' Transfer best result to the final search surface
            If GlobalBestForce < 1000000 Then  ' Valid solution found
                FX = GlobalBestForce
                ThrustIsCalculated = True
                Copy(Me, SF)
                ' The re-evaluation at the end of LocalPassiveForceRefinementSearch makes these
                ' slices belong to the global best surface.
                CopySlices(Me, SF)
                SF.DR_Side = Me.DR_Side
            End If
        End Sub

        ''' <summary>
        ''' Makes 20 trials around the global best surface: four perturbation sizes times five
        ''' attempts. Each trial starts from a fresh copy of the current best. A trial is evaluated
        ''' only if it passes the angle-limit check, and it replaces the global best when its force
        ''' is higher. Returns the best force found, which is never below the starting
        ''' GlobalBestForce.
        ''' </summary>
        Private Function LocalActiveForceRefinementSearch(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                   ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring,
                                   ByRef MySoils As List(Of Soil), ByRef SL As MOD_SlopeStabl.SlopeSearch,
                                   ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double,
                                   ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef OptUseEQK As Boolean,
                                   ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            ' Local refinement using micro-perturbations around the best solution
            Dim bestRefinedForce As Double = GlobalBestForce
            Dim improvementsFound As Integer = 0

            ' Try small variations around current best
            Dim perturbationFactors() As Double = {0.002, 0.005, 0.008, 0.012}

            ' Smaller factors run first, so later and larger perturbations start from any
            ' improvement already found.
            For Each factor In perturbationFactors
                For attempts As Integer = 1 To 5
                    Dim testSurface As New ModBorings.SurfaceLine
                    ' Copied inside the loop, so each trial perturbs the latest global best rather
                    ' than the previous trial.
                    GlobalBestSurface.Copy(GlobalBestSurface, testSurface)

                    ' Apply small perturbation
                    ApplyMicroPerturbation(testSurface, SL, Xground, Zground, factor, DR_Side)

                    ' Surfaces failing the angle limits are skipped without being evaluated.
                    If MOD_SlopeStabl.SlidingSurface.SlopeSurfaceMeetsAngleLimitCriteria(testSurface, Xground, Zground, SL) Then
                        Dim testForce As Double = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, testSurface,
                                  Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK,
                                  DR_Side <= 0, 0.0, True, (1 - RC_Side), P3)

                        ' Strict greater-than: a tie keeps the existing best surface.
                        If testForce > bestRefinedForce Then
                            ' Local improvement found
                            bestRefinedForce = testForce
                            improvementsFound += 1
                            GlobalBestForce = bestRefinedForce
                            testSurface.Copy(testSurface, GlobalBestSurface)  ' Update global best
                        End If
                    End If
                Next
            Next

            ' Evaluate the best surface again so the state the finalize step copies to SF belongs
            ' to it, not to the last trial.
            EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, GlobalBestSurface,
                      Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK,
                      DR_Side <= 0, 0.0, True, (1 - RC_Side), P3)

            Return bestRefinedForce
        End Function

        ''' <summary>
        ''' Passive mirror of the active refinement: same 20 perturbed trials, but a trial is kept
        ''' when its force is lower. The returned force is never above the starting GlobalBestForce.
        ''' </summary>
        Private Function LocalPassiveForceRefinementSearch(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                           ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring,
                                           ByRef MySoils As List(Of Soil), ByRef SL As MOD_SlopeStabl.SlopeSearch,
                                           ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double,
                                           ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef OptUseEQK As Boolean,
                                           ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            ' Local refinement using micro-perturbations around the best solution
            Dim bestRefinedForce As Double = GlobalBestForce
            Dim improvementsFound As Integer = 0
            ' The passive side flag comes from MyRS_Side, while the active refinement derives its
            ' flag from DR_Side.
            Dim DR_SideB As Boolean = False
            If MyRS_Side > 0 Then DR_SideB = True

            ' Try small variations around current best
            Dim perturbationFactors() As Double = {0.002, 0.005, 0.008, 0.012}

            For Each factor In perturbationFactors
                For attempts As Integer = 1 To 5
                    Dim testSurface As New ModBorings.SurfaceLine
                    GlobalBestSurface.Copy(GlobalBestSurface, testSurface)

                    ' Apply small perturbation
                    ApplyMicroPerturbation(testSurface, SL, Xground, Zground, factor, MyRS_Side)

                    If MOD_SlopeStabl.SlidingSurface.SlopeSurfaceMeetsAngleLimitCriteria(testSurface, Xground, Zground, SL) Then
                        Dim testForce As Double = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, testSurface,
                                  Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK,
                                  DR_SideB, 0.0, True, (1 - RC_Side), P3)

                        ' Strict less-than, so equal forces do not replace the current best.
                        If testForce < bestRefinedForce Then
                            ' Local improvement found
                            bestRefinedForce = testForce
                            improvementsFound += 1
                            GlobalBestForce = bestRefinedForce
                            testSurface.Copy(testSurface, GlobalBestSurface)  ' Update global best
                        End If
                    End If
                Next
            Next

            ' Evaluate the best surface again so the state and slices the finalize step copies to
            ' SF belong to it, not to the last trial.
            EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, GlobalBestSurface,
                      Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK,
                      DR_SideB, 0.0, True, (1 - RC_Side), P3)

            Return bestRefinedForce
        End Function

#End Region

        ''' <summary>
        ''' Tuning values read and adjusted by the helpers above.
        ''' </summary>
        Public Structure ForcePSO_Parameters
            ''' <summary>
            ''' Particle indices run from 0 to SwarmSize − 1; 80% of this value is the
            ''' converged-particle threshold.
            ''' </summary>
            Public SwarmSize As Integer
            Public MaxIterations As Integer
            ''' <summary>
            ''' Raised during fine tuning by a factor of 1.1, capped at 0.9.
            ''' </summary>
            Public InertiaWeight As Double
            ''' <summary>
            ''' CognitiveCoeff and SocialCoeff grow by 2% per exploration step, each capped at 2.5.
            ''' </summary>
            Public CognitiveCoeff As Double
            Public SocialCoeff As Double
            ''' <summary>
            ''' Raised during fine tuning by a factor of 1.05, capped at 1.0.
            ''' </summary>
            Public VelocityClamp As Double
            ''' <summary>
            ''' Used directly as the convergence limit on the best-force change, and at one tenth to
            ''' choose between fine tuning and exploration.
            ''' </summary>
            Public ConvergenceThreshold As Double
            Public AdaptiveParameters As Boolean
            Public ElitismCount As Integer
            Public ScaleParticleRatio As Double
            Public ForceToleranceRatio As Double
        End Structure

        ''' <summary>
        ''' State of one swarm member; its forces use the ±1,000,000 sentinels until evaluated.
        ''' </summary>
        Public Structure ForcePSO_Particle
            Public Surface As ModBorings.SurfaceLine
            Public Velocity As ModBorings.SurfaceLine
            Public PersonalBest As ModBorings.SurfaceLine
            Public PersonalBestForce As Double
            Public CurrentForce As Double
            Public IsValid As Boolean
            Public ParticleID As Integer
            ''' <summary>
            ''' Above 15 the particle becomes a candidate for reseeding; reseeding resets it to 0.
            ''' </summary>
            Public StagnationCounter As Integer
            ''' <summary>
            ''' Passed to the random surface generators when the particle is reseeded.
            ''' </summary>
            Public IsScaleParticle As Boolean
            Public CurrentScaleFactor As Double
            Public ScaleDirection As Double
            Public BaseReferenceSurface As ModBorings.SurfaceLine
            Public EndpointConstraints As Boolean
        End Structure

        ''' <summary>
        ''' Per-run figures shared between the convergence checks and the adaptive update.
        ''' </summary>
        Public Structure ForcePSO_Statistics
            Public CurrentIteration As Integer
            Public GlobalBestForce As Double
            Public AverageForce As Double
            ''' <summary>
            ''' Values below 0.01 count as a converged swarm.
            ''' </summary>
            Public SwarmDiversity As Double
            Public ConvergedParticles As Integer
            Public ValidParticles As Integer
            Public ElapsedTime As TimeSpan
            ''' <summary>
            ''' Written by the convergence checks and read by the adaptive parameter updates.
            ''' </summary>
            Public ForceImprovement As Double
        End Structure

    End Class

    Partial Public Class ActivePassivePressureCalculator
        ''' <summary>
        ''' nDIV and nP are set by every constructor and by Reset, but are not used in the code
        ''' shown.
        ''' </summary>
        Public nDIV As Integer
        ''' <summary>
        ''' Largest allowed gap between consecutive search elevations, passed to
        ''' CheckElevationSpacings. It is 5 by default and 2 when UnitSystem &gt; 1.
        ''' </summary>
        Public DZ As Double
        Public nP As Integer
        Public DXtol As Double
        Public DXstart As Double
        Public mMin As Double
        Public mMax As Double
        ''' <summary>
        ''' One search per elevation in the wall's elevation list, rebuilt by ResetSearchSurfaces on
        ''' each analysis.
        ''' </summary>
        Public MyCFS() As CriticalFailureSearch
        Public IsCalculated As Boolean

        Public Is3D As Boolean
        Public Width3D As Double
        Public RC_Side As Double 'ratio of driving width on right (active) side; 1-RC_Side = ratio of driving width on left (passive) side
        Public UseLimitSVE3D As Boolean
        Public UseHwall3D As Boolean
        Public Limit3DHP As Double
        Public SVEmaxLIM3D As Double

        '' Smoothing Method
        Public IncludeNailsInRes As Boolean
        ''' <summary>
        ''' Selects between the equal and exponential constants below; StepIncrement 1.25 goes with
        ''' this setting.
        ''' </summary>
        Public InitialIncrementType As Integer = 1
        Public Const InitialIncrement_Equal As Integer = 0
        Public Const InitialIncrement_Exponential As Integer = 1
        Public StepIncrement As Double = 1.25
        Public SearchAlgorithm As Integer
        Public SmoothingMethod As Integer = 1


        ''' <summary>
        ''' Sets only the search defaults; the 3D fields keep their language defaults (False and 0).
        ''' </summary>
        Public Sub New()
            nDIV = 2
            DZ = 5
            nP = 4
            DXstart = 1.0
            DXtol = 0.1
            mMin = 0.25
            mMax = 4.0
            SearchAlgorithm = 0
        End Sub
        ''' <summary>
        ''' Same defaults as the parameterless constructor, with tighter spacing and tolerance when
        ''' UnitSystem &gt; 1, then the 3D settings from Reset3D.
        ''' </summary>
        Public Sub New(ByRef MyI As ProjectInformation)
            nDIV = 2
            DZ = 5
            nP = 4
            DXstart = 1.0
            DXtol = 0.1
            mMin = 0.25
            mMax = 4.0
            If MyI.UnitSystem > 1 Then
                DZ = 2
                DXstart = 0.5
                DXtol = 0.05
            End If
            Reset3D(MyI)
        End Sub

        ''' <summary>
        ''' Variant with a passive flag that narrows the m range to 0.9–5. It does not call Reset3D,
        ''' so the 3D fields stay at their defaults.
        ''' </summary>
        Public Sub New(ByRef MyI As ProjectInformation, ByVal IsPassiveB As Boolean)
            nDIV = 2
            DZ = 5
            nP = 4
            DXstart = 1.0
            DXtol = 0.1
            mMin = 0.25
            mMax = 4.0
            If MyI.UnitSystem > 1 Then
                DZ = 2
                DXstart = 0.5
                DXtol = 0.05
            End If
            If IsPassiveB = True Then
                'search for maximum m-value
                mMin = 0.9
                mMax = 5
            End If
        End Sub
        ''' <summary>
        ''' Restores the search and 3D defaults and drops any earlier searches. UseLimitSVE3D is not
        ''' touched here, while Reset3D sets it to True.
        ''' </summary>
        Public Sub Reset(ByRef MyI As ProjectInformation)
            nDIV = 2
            DZ = 5
            nP = 4
            DXstart = 1.0
            DXtol = 0.1
            mMin = 0.25
            mMax = 4.0
            Is3D = False
            Width3D = 100.0
            RC_Side = 0.33
            UseHwall3D = False
            Limit3DHP = 0.5
            SearchAlgorithm = 0
            If MyI.UnitSystem > 1 Then
                DZ = 2
                DXstart = 0.5
                DXtol = 0.05
                Width3D = 50
            End If
            ' Clears the results, so MyCFS is Nothing until the next analysis rebuilds it.
            MyCFS = Nothing

        End Sub
        ''' <summary>
        ''' 3D defaults only: 3D off, width 100 (50 when UnitSystem &gt; 1), RC_Side 0.33, height
        ''' limit 0.5.
        ''' </summary>
        Public Sub Reset3D(ByRef MyI As ProjectInformation)
            Is3D = False
            Width3D = 100.0
            RC_Side = 0.33
            UseHwall3D = False
            UseLimitSVE3D = True
            Limit3DHP = 0.5
            If MyI.UnitSystem > 1 Then
                Width3D = 50
            End If
        End Sub

        ''' <summary>
        ''' Pipeline: find the grade and wall indexes, build a boring at the wall, make a descending
        ''' elevation list split at layers, spaced by DZ and including the groundwater level, create
        ''' one search per elevation and analyze them. When OptSetWallPressures is True it then
        ''' converts the results into wall pressures. IsCalculated becomes True only when the wall
        ''' has positive height between its top and bottom indexes.
        ''' </summary>
        Public Sub AnalyzeWallThrustsActive(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef DR_SIDE As Integer,
                                            ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of Soil),
                                            ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef OptSetWallPressures As Boolean,
                                            ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)
            '       gets active pressures from analysis of critical failure search
            '       sets wall pressures if OptSetWallPressures = True
            Dim nWALL1 As Integer
            Dim nWALL2 As Integer
            Dim i0 As Integer
            Dim ELgradE As Double

            Me.IsCalculated = False
            ' The grade is taken at the wall end of the ground surface: the last point of the left
            ' surface, or the first point of the right surface when DR_SIDE > 0.
            If DR_SIDE <= 0 Then
                ELgradE = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y 'grade elev for active wall
            Else
                ELgradE = ST.SurfaceR(0).Y
            End If
            'Get indexes to wall elevations
            nWALL1 = Find_iAtEL(MyW, ST.WallTopActive)
            nWALL2 = Find_iAtEL(MyW, ST.WallBottomActive)
            ' All three indexes are looked up in MyW.RES.EL by elevation.
            i0 = Find_iAtEL(MyW, ELgradE)
            ' The larger index is kept, matching ELtop below, which takes the lower of wall top
            ' and grade.
            nWALL1 = Math.Max(nWALL1, i0)
            'set active wall top at grade if grade is higher
            If nWALL1 < 0 Then
                ' When the wall-top lookup gave a negative index and the grade is at or above the
                ' wall top, the results start at index 0.
                If ELgradE >= ST.WallTopActive Then
                    nWALL1 = 0
                    i0 = 0
                End If
            End If

            'check for wall
            If MyW.RES.EL(nWALL1) - MyW.RES.EL(nWALL2) > 0 Then
                'create new boring
                Dim myActiveWallB As New MOD_BoringClass.Boring(False, False)
                Dim ELwall As Double
                ' X for the groundwater level and the wall boring: the wall results' X, or the
                ' first right-surface point when DR_SIDE > 0.
                Dim myX As Double = MyW.RES.X
                If DR_SIDE > 0 Then myX = ST.SurfaceR(0).X
                ' Groundwater elevation at myX for the first stage, later inserted into the
                ' elevation list.
                Dim GWT As Double = MODwater.Water_EL(MyN, myX, DS, , DS.Staging(0).S(MyN))
                Dim ELact As Double
                Dim ELtop As Double
                Dim ELbot As Double
                Dim EL() As Double
                Dim IGWT As Integer
                Dim SPLIT As Boolean

                'get active wall boring as modified project boring
                If DS.UseCustomLineMode = True Then
                    ' In custom line mode the boring is generated from the layer lines at myX;
                    ' otherwise the project boring is copied, so later changes do not alter MyB.
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, myX, DS, myActiveWallB, MySoils, P3)
                Else
                    MyB.CopyTo(myActiveWallB, False, False)
                End If
                ' The search starts at the lower of the wall top and the grade.
                ELtop = Math.Min(ST.WallTopActive, ELgradE)
                ELbot = ST.WallBottomActive
                'get wall layer elevations and add to myActiveWallB
                SPLIT = True
                ' SPLIT = True adds a midpoint above each layer interface and above the bottom.
                Call SplitLayerElevationsInActiveWall(ELtop, ELbot, EL, myActiveWallB, SPLIT)
                ' Then every gap larger than DZ is filled with extra elevations.
                Call CheckElevationSpacings(EL, DZ, ELtop)
                ' The groundwater level goes in last, between elevations, unless it lies outside
                ' the wall or matches an existing one.
                Call InsertGWTpointEL(EL, GWT, ELtop, ELbot)

                ' One CriticalFailureSearch is created per final elevation.
                Call ResetSearchSurfaces(EL, ELtop, DR_SIDE, myX, DS.ProjectInfo)
                ' The 3D limiting stress is needed before the critical surfaces are analyzed.
                If Is3D = True Then SVEmaxLIM3D = MaxLimitingSVE3D(MyW, ST, MyN)
                Call AnalyzeCriticalSurfaces(MyN, DS, myActiveWallB, MySoils, TXT_Up, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, MyScratch, OptRecordScratch, P3, Windex)
                If OptSetWallPressures = True Then
                    '   set up soil pressures
                    Call SetUpLateralSoilPressuresActive(MyN, MyW, DR_SIDE, ST)
                    '   adjust pressures for active wall length
                    Call AdjustPressuresOnWallActiveSearch(MyN, MyW, nWALL1, DR_SIDE, True, ST, DS)
                    ' Extra smoothing runs only when the stage's active search has a nonzero
                    ' SmoothingMethod, and always after the basic pressures are set.
                    If ST.ActiveCFS.SmoothingMethod > 0 Then Call AdjustPressuresOnWallEnhancedActive(MyN, MyW, nWALL1, DR_SIDE, ST, P3, DS, Windex)
                End If
                Me.IsCalculated = True
            End If

        End Sub

        ''' <summary>
        ''' Builds EL() from scratch with the layer interfaces strictly between TopEL and BotEL, in
        ''' the boring's layer order, always ending with BotEL. TopEL itself is not included.
        ''' Example with TopEL 20, BotEL 0, interfaces at 12 and 5 and midpoints on: EL = {16, 12,
        ''' 8.5, 5, 2.5, 0}.
        ''' </summary>
        Private Sub SplitLayerElevationsInActiveWall(ByRef TopEL As Double, ByRef BotEL As Double, ByRef EL() As Double, ByRef MyB As MOD_BoringClass.Boring, ByRef OptInsertMiddlePTS As Boolean)
            'split TopEL to BotEL with points at MyB layer interfaces
            'puts into EL()
            Dim i As Integer
            Dim ELtemp As Double = TopEL
            ' EL is cleared first, so ReDim Preserve grows it from empty.
            EL = Nothing
            Dim nEL As Integer
            nEL = -1
            ' Strict comparisons skip interfaces lying exactly at TopEL or BotEL.
            For i = 1 To MyB.Nlayers
                If MyB.MyLayers(i).EL < TopEL And MyB.MyLayers(i).EL > BotEL Then
                    If OptInsertMiddlePTS = False Then
                        nEL = nEL + 1
                        ReDim Preserve EL(nEL)
                        EL(nEL) = MyB.MyLayers(i).EL
                    Else
                        nEL = nEL + 2
                        ReDim Preserve EL(nEL)
                        ' The midpoint lies between this interface and the previous kept elevation
                        ' (TopEL for the first), so each layer gets a point inside it.
                        EL(nEL - 1) = MyB.MyLayers(i).EL + (ELtemp - MyB.MyLayers(i).EL) / 2.0
                        EL(nEL) = MyB.MyLayers(i).EL
                        ELtemp = MyB.MyLayers(i).EL
                    End If
                End If
            Next 'i
            ' The bottom elevation is always added, so EL has at least one entry, or two with
            ' midpoints.
            If OptInsertMiddlePTS = False Then
                nEL = nEL + 1
                ReDim Preserve EL(nEL)
                EL(nEL) = BotEL
            Else
                nEL = nEL + 2
                ReDim Preserve EL(nEL)
                EL(nEL - 1) = BotEL + (ELtemp - BotEL) / 2.0
                EL(nEL) = BotEL
            End If

        End Sub

        ''' <summary>
        ''' Inserts points so no gap exceeds DZmax, including the gap from Eltop down to EL(0). A
        ''' forward pass works against the bound found at the start. A backward pass over the
        ''' updated array then covers pairs shifted by earlier insertions.
        ''' </summary>
        Private Sub CheckElevationSpacings(ByRef EL() As Double, ByRef DZmax As Double, ByVal Eltop As Double)
            'sets search surface elevations and inserts points in EL() if necessary
            Dim i0 As Integer
            Dim i As Integer
            Dim ELi As Double

            i0 = EL.GetUpperBound(0)
            i0 = EL.GetUpperBound(0)

            ' Math.Max keeps the loop running for i = 0 even when EL has a single entry, so the
            ' Eltop gap is still checked.
            For i = 0 To Math.Max(i0 - 1, 0)
                If i = 0 Then
                    ELi = Eltop
                    If ELi - EL(i) > DZmax Then Call InsertPointsEL(EL, ELi, DZmax, i)
                Else
                    ELi = EL(i)
                    If EL(i) - EL(i + 1) > DZmax Then Call InsertPointsEL(EL, ELi, DZmax, i + 1)
                End If
            Next i
            ' The bound is re-read because insertions in the forward pass lengthened the array.
            i0 = EL.GetUpperBound(0)
            If i0 > 0 Then
                ' Walking downward means inserting at index i only shifts entries already checked,
                ' so no pair is skipped.
                For i = i0 To 1 Step -1
                    ELi = EL(i - 1)
                    If ELi - EL(i) > DZmax Then Call InsertPointsEL(EL, ELi, DZmax, i)
                Next i
            End If

        End Sub

        ''' <summary>
        ''' Splits the gap from EL(iIns) up to TopEL into equal steps no larger than DZZ and inserts
        ''' the interior points at index iIns. Example: TopEL 20, EL(iIns) 8, DZZ 5: 12 / 5 = 2.4
        ''' rounds to 2 with a step of 6, which is too big, so nPTS becomes 3 with a step of 4,
        ''' adding 16 and 12.
        ''' </summary>
        Private Sub InsertPointsEL(ByRef EL() As Double, ByRef TopEL As Double, ByRef DZZ As Double, ByRef iIns As Integer)
            'add points at DZ intervals starting at EL(i1) going up to TopEL
            Dim nPTS As Integer
            Dim ELtemp As Double
            Dim ELad As Double
            Dim i As Integer

            ' With Option Strict Off the quotient is rounded to an Integer. Callers invoke this
            ' only for gaps larger than DZZ, so nPTS is at least 1 and the division below is
            ' defined.
            nPTS = (TopEL - EL(iIns)) / DZZ
            ELtemp = (TopEL - EL(iIns)) / nPTS
            ' Rounding down can leave a step above DZZ, so one more division is added.
            If ELtemp > DZZ Then
                nPTS = nPTS + 1
                ELtemp = (TopEL - EL(iIns)) / nPTS
            End If
            ' Only interior points are inserted; both ends of the gap already exist.
            For i = nPTS - 1 To 1 Step -1
                ELad = TopEL - i * ELtemp
                Call Array_InsertPoint(EL, ELad, iIns)
            Next i

        End Sub

        ''' <summary>
        ''' Adds the groundwater elevation to the descending EL() list so a search starts there.
        ''' </summary>
        Private Sub InsertGWTpointEL(ByRef EL() As Double, ByRef Elgwt As Double, ByRef ELtop As Double, ByRef ELbot As Double)
            Dim i0 As Integer
            Dim i As Integer

            ' Levels at or above the top, or at or below the bottom, add nothing.
            If Elgwt >= ELtop OrElse Elgwt <= ELbot Then Exit Sub

            i0 = EL.GetUpperBound(0)

            For i = 0 To i0
                ' An existing entry equal to three decimals counts as a match, so no duplicate is
                ' added.
                If Math.Round(Elgwt, 3) = Math.Round(EL(i), 3) Then Exit Sub
                ' Inserts at the first entry below the groundwater level, keeping the order.
                ' Example: EL {16, 12, 8.5, 5}, groundwater 10 goes in at index 2.
                If Elgwt > EL(i) Then
                    Call Array_InsertPoint(EL, Elgwt, i)
                    Exit Sub
                End If
            Next i

        End Sub

        ''' <summary>
        ''' Replaces MyCFS with one new search per elevation in EL(), each configured by
        ''' SetCriticalSearchSettings with its own elevation and the shared top, side, X and project
        ''' info.
        ''' </summary>
        Private Sub ResetSearchSurfaces(ByRef EL() As Double, ByRef ELtop As Double, ByRef My_Side As Integer, ByRef MyX As Double, ByRef MyI As ProjectInformation)
            '   MyCFS for max M wall thrust at each layer and active wall elev from EL() array
            Dim i0 As Integer
            Dim i As Integer

            i0 = EL.GetUpperBound(0)
            ' ReDim without Preserve discards any earlier searches.
            ReDim MyCFS(i0)
            For i = 0 To i0
                MyCFS(i) = New CriticalFailureSearch
                SetCriticalSearchSettings(MyCFS(i), EL(i), ELtop, My_Side, MyX, MyI)
            Next

        End Sub

    End Class


End Module
