' Finds starting failure surfaces and builds the particle swarm for a particle-swarm search of
' active and passive wedge forces on a slope. The active search keeps the surface with the highest
' force, and the passive search keeps the one with the lowest. Each first tries the stored custom
' surface, then an 8-division grid of endpoint positions, then a batch of exploration surfaces.
' The winning surface can seed InitializeActiveForceSwarm, which copies it into particle 0 and
' scales it for the other scale particles. The remaining particles get random surfaces from
' GenerateRandomActiveSurface, which falls back to a simple surface when generation fails. The
' methods share MyForcePSOParams, the MyForceSwarm array, the ForcePSO_Random generator and
' SASpeedMode.
Imports DeepEx
Imports HelixPile.MOD_3D_Project
Imports HelixPile.ModBorings
Imports HelixPile.ModMain
Imports HelixPile.MODsoils
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_ScratchWriter
Imports HelixPile.MOD_SlopeActivePassive.CriticalFailureSearch
Imports HelixPile.MOD_SlopeStabl
Imports HelixPile.MOD_SlopeStabl.CriticalEPSearch
Imports HelixPile.MOD_SlopeStabl.Noncircular
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MODgraphs
Imports Newtonsoft.Json.Linq
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar

Partial Module MOD_SlopeActivePassive
#Region "'---PSO Class---'"
    Partial Public Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface

        ''' <summary>
        ''' Parameters named SL in the methods below shadow this field, so those methods read the
        ''' search bounds from the argument passed in, not from this field.
        ''' </summary>
        Public SL As SlopeSearch
        ''' <summary>
        ''' Every force evaluation here receives the complement 1 - RC_Side rather than this value
        ''' itself; for example, 0.25 is passed as 0.75.
        ''' </summary>
        Public RC_Side As Double
        ''' <summary>
        ''' Only SwarmSize and ScaleParticleRatio are read here; they set how many particles exist
        ''' and how many of them start as scaled copies of the seed.
        ''' </summary>
        Private MyForcePSOParams As ForcePSO_Parameters
        ''' <summary>
        ''' InitializeActiveForceSwarm rebuilds this array with ReDim, so particles left from an
        ''' earlier search are dropped when it runs.
        ''' </summary>
        Private MyForceSwarm() As ForcePSO_Particle

        'Finds the best (highest) active force on the slope
        Private Function FindInitialActiveSurfaceForPSOEnhanced(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                                        ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer,
                                                         ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef OptUseCustomSurface As Boolean,
                                                         ByRef P3 As Project3D_Deep, ByRef TXT_Up As System.Windows.Forms.TextBox) As SurfaceLine
            'Find an initial active surface for the PSO search
            'Tries multiple sources and picks the one with highest initial force
            Try
                ' Three stages share bestForce: the custom surface, else a coarse grid, then
                ' exploration surfaces that may replace the result only with a higher force. An
                ' exception escaping the stages returns Nothing, and so does finding no valid
                ' surface, so callers must handle a null seed.
                Dim bestInitialSurface As SurfaceLine = Nothing
                ' Sentinel low value: any non-NaN force above -1,000,000 beats it, so the first
                ' valid grid surface is always taken.
                Dim bestForce As Double = -1000000
                Dim foundValidSurface As Boolean = False

                'OPTION 1: Try to use existing custom surface if available
                If OptUseCustomSurface AndAlso DS.Staging(0).S(MyN).CustomSlopeSurface(0) IsNot Nothing Then
                    ' The custom surface is accepted for any non-NaN force, however small, and the
                    ' grid search is then skipped; only the exploration stage can still improve on
                    ' it.
                    Dim customForce As Double = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, DS.Staging(0).S(MyN).CustomSlopeSurface(0),
                                               Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax,
                                              False, DR_Side <= 0, 0, True, 1 - RC_Side, P3)

                    If Not Double.IsNaN(customForce) Then
                        bestInitialSurface = New SurfaceLine()
                        ' The custom surface is copied into a new object, so later improvements
                        ' overwrite this copy and leave the stored custom surface as it was.
                        DS.Staging(0).S(MyN).CustomSlopeSurface(0).Copy(DS.Staging(0).S(MyN).CustomSlopeSurface(0), bestInitialSurface)
                        bestForce = customForce
                        foundValidSurface = True

                        Dim msg As String = "PSO using custom surface, Force = " & Math.Round(bestForce, 3) & DS.ProjectInfo.UnitF
                        Update_TXTbox(TXT_Up, msg)

                    End If
                End If

                'OPTION 2: Grid search of automatic surfaces if custom didn't work
                If Not foundValidSurface Then
                    ' With 8 divisions each bound is visited at 9 positions from min to max
                    ' inclusive; for AUTO_XLmin 0 and AUTO_XLmax 40 the step is 5, giving XL = 0,
                    ' 5, 10, ..., 40.
                    Dim divisions As Integer = 8
                    ' At least 10 points are used: AUTO_nP of 6 gives 10, and AUTO_nP of 14 gives
                    ' 14.
                    Dim numPoints As Integer = Math.Max(10, SL.AUTO_nP)
                    Dim stepXL As Double
                    Dim stepXR As Double

                    ' Only one end moves. When DR_Side is zero or negative, the left end sweeps
                    ' and the right end stays at AUTO_XRmax; otherwise the right end sweeps and
                    ' the left end stays at AUTO_XLmax. The step for the fixed end is 0.
                    If DR_Side <= 0 Then
                        stepXL = (SL.AUTO_XLmax - SL.AUTO_XLmin) / divisions
                        stepXR = 0
                    Else
                        stepXL = 0
                        stepXR = (SL.AUTO_XRmax - SL.AUTO_XRmin) / divisions
                    End If

                    For iL As Integer = 0 To divisions
                        For iR As Integer = 0 To divisions
                            ' Each trial has its own Try, so a surface that throws during
                            ' generation or evaluation is skipped and the sweep carries on.
                            Try
                                Dim XL As Double
                                Dim XR As Double

                                If DR_Side <= 0 Then
                                    XL = SL.AUTO_XLmin + stepXL * iL
                                    XR = SL.AUTO_XRmax
                                Else
                                    XL = SL.AUTO_XLmax
                                    XR = SL.AUTO_XRmin + stepXR * iR
                                End If

                                ' A new SurfaceLine for each trial keeps a rejected or partly
                                ' built surface from carrying into the next trial.
                                Dim tempsurface1 As New SurfaceLine()

                                'Checks that it doesn't trace into the ground 
                                If GenerateReasonableTrialCustomSurfacePassiveWedge(MyN, DS, XL, XR, tempsurface1, numPoints, DR_Side,
                                        tempUserCode, MyB, MySoils, SL, False, P3) AndAlso SlopeSurfaceMeetsAngleLimitCriteria(tempsurface1, Xground, Zground, SL) Then
                                    ' A surface is evaluated only if it generated successfully and
                                    ' then passed the angle-limit check; AndAlso means the angle
                                    ' check never runs on a failed generation.
                                    Dim tempSurfaceForce As Double = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, tempsurface1, Windex, UserSoilCase1, Xground, Zground,
                                                                                UseSlopeCodeB, y3Dmin, y3Dmax, False, DR_Side <= 0, 0, True, 1 - RC_Side, P3)

                                    ' A NaN force is never taken as best. Strict greater-than
                                    ' keeps the earlier surface when two forces are equal.
                                    If Not Double.IsNaN(tempSurfaceForce) AndAlso tempSurfaceForce > bestForce Then
                                        bestForce = tempSurfaceForce
                                        ' The best-surface object is allocated once, and each
                                        ' later improvement overwrites it through Copy.
                                        If bestInitialSurface Is Nothing Then bestInitialSurface = New SurfaceLine()
                                        tempsurface1.Copy(tempsurface1, bestInitialSurface)
                                        foundValidSurface = True
                                    End If
                                End If

                            Catch
                            End Try
                        Next
                    Next
                    ' The message is written only when the grid produced a surface; if neither
                    ' stage did, the exploration stage is skipped and Nothing is returned.
                    If foundValidSurface Then
                        Dim msg As String = "PSO generated initial surface via grid search, Force = " & Math.Round(bestForce, 3) & DS.ProjectInfo.UnitF
                        Update_TXTbox(TXT_Up, msg)
                    End If
                End If

                'ADD EXPLORATION SURFACES TO PSO INITIAL SOLUTION
                If foundValidSurface Then
                    Dim explorationSurfaces As New List(Of SurfaceLine)
                    ' Speed mode 1 asks for 6 exploration surfaces; any other mode asks for 12.
                    Dim numExploration As Integer = If(SASpeedMode = 1, 6, 12) ' Fewer for speed mode
                    Dim numPoints As Integer = Math.Max(10, SL.AUTO_nP)

                    ' The generator fills explorationSurfaces, and each one is checked again
                    ' against the angle limits before its force is computed.
                    GenerateExplorationSurfacesForActiveForceAnalysis(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils,
                                                                P3, numPoints, explorationSurfaces, numExploration, Xground, Zground)

                    'Evaluate exploration surfaces and update if better
                    For Each testSrf In explorationSurfaces
                        Try
                            If SlopeSurfaceMeetsAngleLimitCriteria(testSrf, Xground, Zground, SL) Then
                                Dim testForce As Double = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, testSrf, Windex, UserSoilCase1, Xground, Zground,
                                                                            UseSlopeCodeB, y3Dmin, y3Dmax, False, DR_Side <= 0, 0, True, 1 - RC_Side, P3)

                                If Not Double.IsNaN(testForce) AndAlso testForce > bestForce Then
                                    bestForce = testForce
                                    ' bestInitialSurface is not null here, because this stage runs
                                    ' only after an earlier stage set foundValidSurface.
                                    testSrf.Copy(testSrf, bestInitialSurface)

                                    Dim Msg As String = "PSO found better exploration surface, Force = " & Math.Round(bestForce, 3) & DS.ProjectInfo.UnitF
                                    Update_TXTbox(TXT_Up, Msg)
                                End If
                            End If
                        Catch
                            'Skip invalid exploration surfaces
                        End Try
                    Next
                End If

                Return bestInitialSurface
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Works like the active search but minimises. The custom, grid and exploration stages keep
        ''' the lowest non-NaN passive force, and the side comes from RS_Side instead of DR_Side. It
        ''' returns Nothing if an exception escapes or if no stage yields a surface.
        ''' </summary>
        Private Function FindInitialPassiveSurfaceForPSOEnhanced(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                                ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer,
                                                 ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                                 ByRef OptUseCustomSurface As Boolean, ByRef RS_Side As Integer, ByRef P3 As Project3D_Deep,
                                                 ByRef TXT_Up As System.Windows.Forms.TextBox) As SurfaceLine
            'Find an initial passive surface for the PSO search
            'Tries multiple sources and picks the one with lowest initial force
            Try
                Dim bestInitialSurface As SurfaceLine = Nothing
                ' Sentinel high value: any non-NaN force below 1,000,000 replaces it, and a force
                ' at or above it is never accepted.
                Dim bestForce As Double = 1000000 'Start with a high value
                Dim foundValidSurface As Boolean = False
                ' An RS_Side above 0 evaluates the passive wedge on the right; zero or negative
                ' evaluates it on the left.
                Dim passiveOnRight As Boolean = False
                If RS_Side > 0 Then
                    passiveOnRight = True
                End If

                'OPTION 1: Try to use existing custom surface if available
                If OptUseCustomSurface AndAlso DS.Staging(0).S(MyN).CustomSlopeSurface(0) IsNot Nothing Then
                    Dim customForce As Double = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, DS.Staging(0).S(MyN).CustomSlopeSurface(0),
                                                                Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax,
                                                                False, passiveOnRight, 0, True, 1 - RC_Side, P3)

                    If Not Double.IsNaN(customForce) Then
                        bestInitialSurface = New SurfaceLine()
                        DS.Staging(0).S(MyN).CustomSlopeSurface(0).Copy(DS.Staging(0).S(MyN).CustomSlopeSurface(0), bestInitialSurface)
                        bestForce = customForce
                        foundValidSurface = True

                        Dim msg As String = "PSO using custom surface, Force = " & Math.Round(bestForce, 3) & DS.ProjectInfo.UnitF
                        Update_TXTbox(TXT_Up, msg)

                    End If
                End If


                'OPTION 2: Grid search of automatic surfaces if custom didn't work
                If Not foundValidSurface Then
                    Dim divisions As Integer = 8
                    ' Passive surfaces use one point fewer than AUTO_nP, with a minimum of 3:
                    ' AUTO_nP of 6 gives 5, and AUTO_nP of 2 gives 3.
                    Dim numPoints As Integer = Math.Max(3, SL.AUTO_nP - 1)
                    Dim stepXL As Double
                    Dim stepXR As Double

                    ' The same single-end sweep as the active search, keyed on RS_Side; for
                    ' AUTO_XRmin 60 and AUTO_XRmax 100 the right-side step is 5.
                    If RS_Side <= 0 Then
                        stepXL = (SL.AUTO_XLmax - SL.AUTO_XLmin) / divisions
                        stepXR = 0
                    Else
                        stepXL = 0
                        stepXR = (SL.AUTO_XRmax - SL.AUTO_XRmin) / divisions
                    End If

                    For iL As Integer = 0 To divisions
                        For iR As Integer = 0 To divisions
                            Try
                                Dim XL As Double
                                Dim XR As Double

                                If RS_Side <= 0 Then
                                    'Left Side Starters
                                    XL = SL.AUTO_XLmin + stepXL * iL
                                    XR = SL.AUTO_XRmax
                                Else
                                    XL = SL.AUTO_XLmax
                                    XR = SL.AUTO_XRmin + stepXR * iR
                                End If

                                'Create a basic passive surface
                                Dim testSurface As New SurfaceLine()

                                'Checks that it doesn't trace into the ground 
                                If GenerateReasonableTrialCustomSurfacePassiveWedge(MyN, DS, XL, XR, testSurface, numPoints, RS_Side,
                                        tempUserCode, MyB, MySoils, SL, False, P3) AndAlso SlopeSurfaceMeetsAngleLimitCriteria(testSurface, Xground, Zground, SL) Then

                                    ' Evaluation is reached only after generation and the angle
                                    ' check both succeed, so a failing surface never costs a force
                                    ' calculation.
                                    Dim tempSurfaceForce As Double = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, testSurface, Windex, UserSoilCase1, Xground, Zground,
                                                                        UseSlopeCodeB, y3Dmin, y3Dmax, False, passiveOnRight, 0, True, 1 - RC_Side, P3)
                                    'Find the smallest passive resultant force
                                    If Not Double.IsNaN(tempSurfaceForce) AndAlso tempSurfaceForce < bestForce Then
                                        bestForce = tempSurfaceForce
                                        If bestInitialSurface Is Nothing Then bestInitialSurface = New SurfaceLine()
                                        ' Strict less-than means that of two surfaces with equal
                                        ' force, the one found first in the sweep is kept.
                                        testSurface.Copy(testSurface, bestInitialSurface)
                                        foundValidSurface = True
                                    End If
                                End If

                            Catch
                            End Try
                        Next
                    Next
                    If foundValidSurface Then

                        Dim msg As String = "PSO generated initial surface via grid search, Force = " & Math.Round(bestForce, 3) & DS.ProjectInfo.UnitF
                        Update_TXTbox(TXT_Up, msg)
                    End If

                End If


                'ADD EXPLORATION SURFACES TO PSO INITIAL SOLUTION
                If foundValidSurface Then
                    Dim explorationSurfaces As New List(Of SurfaceLine)
                    Dim numExploration As Integer = If(SASpeedMode = 1, 6, 12) ' Fewer for speed mode
                    ' The exploration stage uses the same point count as the passive grid, so
                    ' exploration and grid surfaces have the same resolution.
                    Dim numPoints As Integer = Math.Max(3, SL.AUTO_nP - 1)

                    ' The passive stage uses GenerateExplorationSurfacesForForceAnalysis with
                    ' RS_Side, while the active stage uses the active-specific generator with
                    ' DR_Side.
                    GenerateExplorationSurfacesForForceAnalysis(SL, DS, MyN, RS_Side, tempUserCode, MyB, MySoils,
                                                                P3, numPoints, explorationSurfaces, numExploration, Xground, Zground)

                    'Evaluate exploration surfaces and update if better
                    For Each testSrf In explorationSurfaces
                        Try
                            If SlopeSurfaceMeetsAngleLimitCriteria(testSrf, Xground, Zground, SL) Then
                                Dim testForce As Double = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, testSrf, Windex, UserSoilCase1, Xground, Zground,
                                                                    UseSlopeCodeB, y3Dmin, y3Dmax, False, passiveOnRight, 0, True, 1 - RC_Side, P3)
                                'Find the smallest passive resultant force
                                If Not Double.IsNaN(testForce) AndAlso testForce < bestForce Then
                                    bestForce = testForce
                                    ' Overwrites the kept copy in place; this needs
                                    ' bestInitialSurface to be non-null, which holds because this
                                    ' stage runs only after foundValidSurface is set.
                                    testSrf.Copy(testSrf, bestInitialSurface)

                                    Dim Msg As String = "PSO found better exploration surface, Force = " & Math.Round(bestForce, 3) & DS.ProjectInfo.UnitF
                                    Update_TXTbox(TXT_Up, Msg)
                                End If
                            End If
                        Catch
                            'Skip invalid exploration surfaces
                        End Try
                    Next
                End If

                Return bestInitialSurface
            Catch
                Return Nothing
            End Try
        End Function

        'Sets up particles in the swarm
        Private Function InitializeActiveForceSwarm(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                                ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer,
                                                ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                                ByRef OptUseEQK As Boolean, ByRef MyScratch As ScratchWriter,
                                                ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef seedSurface As SurfaceLine) As Boolean
            'Initialize the swarm of particles for PSO
            Try
                'Create the swarm array
                ReDim MyForceSwarm(MyForcePSOParams.SwarmSize - 1)

                'Determine how many scale particles (use seed surface with scaling)
                Dim numScaleParticles As Integer = CInt(MyForcePSOParams.SwarmSize * MyForcePSOParams.ScaleParticleRatio)

                'Initialize each particle
                For i As Integer = 0 To MyForcePSOParams.SwarmSize - 1
                    'Initialize particle properties
                    MyForceSwarm(i) = New ForcePSO_Particle()
                    ' Each particle starts invalid, with both current and personal-best forces at
                    ' the same -1,000,000 sentinel used by the active search, so the first real
                    ' evaluation in a maximising search replaces them. Nothing in this method sets
                    ' IsValid to True.
                    MyForceSwarm(i).ParticleID = i
                    MyForceSwarm(i).IsValid = False
                    MyForceSwarm(i).CurrentForce = -1000000
                    MyForceSwarm(i).PersonalBestForce = -1000000
                    MyForceSwarm(i).StagnationCounter = 0
                    MyForceSwarm(i).EndpointConstraints = False

                    'Determine if this is a scale particle
                    MyForceSwarm(i).IsScaleParticle = (i < numScaleParticles)

                    'Generate initial surface
                    If i = 0 AndAlso seedSurface IsNot Nothing Then
                        'First particle gets the seed surface
                        MyForceSwarm(i).Surface = New SurfaceLine()
                        ' Scale particles occupy the lowest indices. SwarmSize 30 with ratio 0.2
                        ' gives CInt(6.0) = 6, so particles 0 to 5 are scale particles. CInt
                        ' rounds halves to even, so 2.5 becomes 2. With a seed and at least one
                        ' scale particle, particle 0 is both the exact seed copy and a scale
                        ' particle.
                        seedSurface.Copy(seedSurface, MyForceSwarm(i).Surface)
                    Else
                        'Generate random surface within constraints
                        MyForceSwarm(i).Surface = GenerateRandomActiveSurface(SL, Xground, Zground, MyForceSwarm(i).IsScaleParticle, seedSurface,
                                                                        DS, MyN, tempUserCode, MyB, MySoils, P3)
                    End If

                    'Initialize velocity
                    MyForceSwarm(i).Velocity = InitializeSurfaceVelocity(MyForceSwarm(i).Surface, SL)

                    'Set personal best to current surface initially
                    MyForceSwarm(i).PersonalBest = New SurfaceLine()
                    ' If no surface came back, PersonalBest stays an empty SurfaceLine rather than
                    ' Nothing.
                    If MyForceSwarm(i).Surface IsNot Nothing Then
                        MyForceSwarm(i).Surface.Copy(MyForceSwarm(i).Surface, MyForceSwarm(i).PersonalBest)
                    End If

                    'For scale particles, set scale parameters
                    If MyForceSwarm(i).IsScaleParticle AndAlso seedSurface IsNot Nothing Then
                        ' Each scale particle keeps its own copy of the seed as a reference,
                        ' separate from its Surface and from the seed object.
                        MyForceSwarm(i).BaseReferenceSurface = New SurfaceLine()
                        seedSurface.Copy(seedSurface, MyForceSwarm(i).BaseReferenceSurface)

                        ' The initial scale factor lies between 0.95 and 1.05; for example,
                        ' NextDouble 0.3 gives 0.98.
                        MyForceSwarm(i).CurrentScaleFactor = 0.95 + ForcePSO_Random.NextDouble() * 0.1 ' Slightly varied initial scale
                        ' ScaleDirection lies between -0.01 and 0.01; for example, NextDouble 0.75
                        ' gives 0.005.
                        MyForceSwarm(i).ScaleDirection = (ForcePSO_Random.NextDouble() - 0.5) * 0.02 ' Small random rotation
                    End If
                Next

                ' True means every slot was built. An exception returns False and leaves later
                ' slots of MyForceSwarm as Nothing.
                Return True
            Catch
                Return False
            End Try

        End Function
        ''' <summary>
        ''' A scale particle with a seed gets a scaled copy of the seed. Any other particle tries up
        ''' to 20 random endpoint placements and uses CreateFallbackActiveSurface if none passes
        ''' generation, the angle limit and the below-ground check. An exception also returns the
        ''' fallback.
        ''' </summary>
        Private Function GenerateRandomActiveSurface(ByRef SL As SlopeSearch, ByRef Xground() As Double, ByRef Zground() As Double,
                                             ByRef isScaleParticle As Boolean, ByRef seedSurface As SurfaceLine,
                                             ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode,
                                             ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep) As SurfaceLine
            'Generate valid random active surfaces within slope constraints
            Try
                Dim surface As New SurfaceLine()
                ' This matches the point count of the active grid search, so random particles have
                ' the same resolution as a grid-found seed.
                Dim numPoints As Integer = Math.Max(10, SL.AUTO_nP)

                If isScaleParticle AndAlso seedSurface IsNot Nothing Then
                    'Scale particle: use seed and apply controlled variation
                    seedSurface.Copy(seedSurface, surface)

                    'Apply small random scale factor (0.9 to 1.1) while respecting endpoint constraints
                    Dim scaleFactor As Double = 0.9 + ForcePSO_Random.NextDouble() * 0.2
                    ' The scale factor lies between 0.9 and 1.1, and NextDouble 0.5 gives exactly
                    ' 1.0. DR_Side chooses the pinned end, and the pinned end matches the end the
                    ' grid search holds fixed.
                    ApplyRandomScaleConstrained(surface, scaleFactor, DR_Side, SL)
                Else
                    'Random particle: generate new surface

                    'Generate valid surface using GenerateReasonableTrialCustomSurface
                    'Try up to 20 times to generate a valid surface
                    Dim attempts As Integer = 20
                    ' The same surface object is reused across attempts, and each attempt relies
                    ' on the generator overwriting it.
                    Dim surfaceGenerated As Boolean = False

                    For attempt As Integer = 1 To attempts
                        Try
                            Dim randomXL As Double
                            Dim randomXR As Double

                            If DR_Side <= 0 Then
                                ' Only the end that the grid search sweeps is randomised,
                                ' uniformly between its minimum and maximum; the other end stays
                                ' at its outer bound.
                                randomXL = SL.AUTO_XLmin + ForcePSO_Random.NextDouble() * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                                randomXR = SL.AUTO_XRmax
                            Else
                                randomXL = SL.AUTO_XLmax
                                randomXR = SL.AUTO_XRmin + ForcePSO_Random.NextDouble() * (SL.AUTO_XRmax - SL.AUTO_XRmin)
                            End If

                            ' Random active particles are built with
                            ' GenerateReasonableTrialCustomSurface, while the grid stage uses the
                            ' passive-wedge generator.
                            surfaceGenerated = GenerateReasonableTrialCustomSurface(MyN, DS, randomXL, randomXR, surface, numPoints, DR_Side,
                                tempUserCode, MyB, MySoils, SL, False, P3)

                            'Verify surface meets angle limit criteria (no steep cliffs)
                            If surfaceGenerated AndAlso SlopeSurfaceMeetsAngleLimitCriteria(surface, Xground, Zground, SL) Then
                                'Verify surface is below ground (search region is below the surface)
                                If IsSurfaceBelowGround(surface, Xground, Zground) Then

                                    ' Leaving here keeps surfaceGenerated True, and that is the
                                    ' only way the fallback is skipped.
                                    Exit For ' Valid surface generated
                                Else
                                    surfaceGenerated = False
                                End If
                            Else
                                surfaceGenerated = False
                            End If
                        Catch
                            surfaceGenerated = False
                        End Try
                    Next

                    'Fall back if no appropriate surface could be generated
                    If Not surfaceGenerated Then
                        ' Reached after 20 failed attempts; the partly overwritten surface is
                        ' discarded in favour of the fallback.
                        surface = CreateFallbackActiveSurface(SL, Xground, Zground, DR_Side, numPoints)
                    End If
                End If

                Return surface
            Catch
                ' The catch path builds the fallback with the same point count, so a particle
                ' still gets a surface instead of Nothing.
                Return CreateFallbackActiveSurface(SL, Xground, Zground, DR_Side, Math.Max(10, SL.AUTO_nP))
            End Try
        End Function
        ''' <summary>
        ''' Pins one endpoint and scales every other point about it by scaleFactor, moving each
        ''' point's offset from the pinned point. If the pinned point is (10, 5), a point at (20, 2)
        ''' with factor 1.1 moves to (21, 1.7). Afterwards the pinned end's X is set to its outer
        ''' search bound.
        ''' </summary>
        Private Sub ApplyRandomScaleConstrained(ByRef surface As SurfaceLine, ByRef scaleFactor As Double, ByRef sideConstraint As Integer, ByRef SL As SlopeSearch)
            'Apply random scaling to a surface while maintaining constraints
            Try
                If surface Is Nothing Then Exit Sub

                ' A surface with fewer than two points is left unchanged, since there is nothing
                ' to scale about the pinned point.
                Dim upperBound As Integer = surface.PT.GetUpperBound(0)
                If upperBound < 1 Then Exit Sub

                'Determine which endpoint to preserve
                Dim preserveIndex As Integer = If(sideConstraint > 0, 0, upperBound)
                ' A positive sideConstraint pins the first point; zero or negative pins the last.
                Dim refX As Double = surface.PT(preserveIndex).X
                Dim refY As Double = surface.PT(preserveIndex).Y

                'Apply scaling
                For i As Integer = 0 To upperBound
                    If i <> preserveIndex Then
                        Dim deltaX As Double = surface.PT(i).X - refX
                        Dim deltaY As Double = surface.PT(i).Y - refY

                        ' X and Y share one factor, so the segment angles stay the same while the
                        ' surface grows or shrinks about the pinned point.
                        surface.PT(i).X = refX + deltaX * scaleFactor
                        surface.PT(i).Y = refY + deltaY * scaleFactor
                    End If
                Next

                'Ensure constrained endpoint is at slope limit
                If sideConstraint > 0 Then
                    ' The loop never moves the pinned point, so this only changes its X when it
                    ' was not already at the bound; its Y is kept.
                    surface.PT(0).X = SL.AUTO_XLmax
                Else
                    surface.PT(upperBound).X = SL.AUTO_XRmax
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Passive counterpart of GenerateRandomActiveSurface. It uses RS_Side, the passive-wedge
        ''' generator, the passive point count and CreateFallbackPassiveSurface, with the same
        ''' 20-attempt rule and fallback on exception.
        ''' </summary>
        Private Function GenerateRandomPassiveSurface(ByRef SL As SlopeSearch, ByRef Xground() As Double, ByRef Zground() As Double,
                                             ByRef isScaleParticle As Boolean, ByRef seedSurface As SurfaceLine, ByRef RS_Side As Integer, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode,
                                             ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep) As SurfaceLine
            'Generate valid random passive surfces within slope constraints
            Try
                Dim surface As New SurfaceLine()
                ' Uses the same point count as the passive grid: AUTO_nP of 6 gives 5 points, with
                ' a minimum of 3.
                Dim numPoints As Integer = Math.Max(3, SL.AUTO_nP - 1)

                If isScaleParticle AndAlso seedSurface IsNot Nothing Then
                    'Scale particle: use seed and apply controlled variation
                    seedSurface.Copy(seedSurface, surface)

                    'Apply small random scale factor (0.9 to 1.1) while respecting endpoint constraints
                    Dim scaleFactor As Double = 0.9 + ForcePSO_Random.NextDouble() * 0.2
                    ' RS_Side chooses the pinned end, so the scaled copy keeps the end that the
                    ' passive search holds at its outer bound.
                    ApplyRandomScaleConstrained(surface, scaleFactor, RS_Side, SL)
                Else
                    'Random particle: generate new surface

                    'Generate valid surface using GenerateReasonableTrialCustomSurfacePassiveWedge
                    'Try up to 20 times to generate a valid surface
                    Dim attempts As Integer = 20
                    Dim surfaceGenerated As Boolean = False

                    For attempt As Integer = 1 To attempts
                        Try
                            Dim randomXL As Double
                            Dim randomXR As Double

                            If RS_Side <= 0 Then
                                randomXL = SL.AUTO_XLmin + ForcePSO_Random.NextDouble() * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                                randomXR = SL.AUTO_XRmax
                            Else
                                randomXL = SL.AUTO_XLmax
                                randomXR = SL.AUTO_XRmin + ForcePSO_Random.NextDouble() * (SL.AUTO_XRmax - SL.AUTO_XRmin)
                            End If

                            ' The random endpoint goes to the same generator that the passive grid
                            ' search uses, so random particles follow the same geometric rules as
                            ' grid surfaces.
                            surfaceGenerated = GenerateReasonableTrialCustomSurfacePassiveWedge(MyN, DS, randomXL, randomXR, surface, numPoints, RS_Side,
                                                                                   tempUserCode, MyB, MySoils, SL, False, P3)

                            'Verify surface meets angle limit criteria (no steep cliffs)
                            If surfaceGenerated AndAlso SlopeSurfaceMeetsAngleLimitCriteria(surface, Xground, Zground, SL) Then
                                'Verify surface is below ground (search region is below the surface)
                                If IsSurfaceBelowGround(surface, Xground, Zground) Then

                                    Exit For ' Valid surface generated
                                Else
                                    surfaceGenerated = False
                                End If
                            Else
                                surfaceGenerated = False
                            End If
                        Catch
                            surfaceGenerated = False
                        End Try
                    Next

                    'Fall back if no appropriate surface could be generated
                    If Not surfaceGenerated Then
                        ' Reached only when all 20 attempts fail or are rejected.
                        surface = CreateFallbackPassiveSurface(SL, Xground, Zground, RS_Side, numPoints)
                    End If
                End If

                Return surface
            Catch
                ' The point count is computed again here, because the local numPoints may not be
                ' set when the exception occurs.
                Return CreateFallbackPassiveSurface(SL, Xground, Zground, RS_Side, Math.Max(3, SL.AUTO_nP - 1))
            End Try
        End Function
        ''' <summary>
        ''' Each surface point is checked against the ground elevation interpolated at its X; a
        ''' point exactly at ground level passes.
        ''' </summary>
        Private Function IsSurfaceBelowGround(ByRef surface As SurfaceLine, ByRef Xground() As Double, ByRef Zground() As Double) As Boolean
            'Verify that all points of the surface are below or at ground level
            Try
                ' Missing inputs count as failure, so a null surface is never treated as below
                ' ground.
                If surface Is Nothing OrElse Xground Is Nothing OrElse Zground Is Nothing Then Return False

                For i As Integer = 0 To surface.PT.GetUpperBound(0)
                    Dim groundY As Double = InterpolateGroundElevation(surface.PT(i).X, Xground, Zground)
                    'Surface points should be at or below ground
                    If surface.PT(i).Y > groundY Then
                        ' The check stops at the first point above ground.
                        Return False
                    End If
                Next
                Return True
            Catch
                ' Any exception during interpolation is treated as a failed check.
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Builds a straight run of numPoints + 1 points from the swept side's outer bound to the
        ''' other side's outer bound. Each point sits 10 below ground and 2 deeper for each step. On
        ''' an exception it returns Nothing.
        ''' </summary>
        Private Function CreateFallbackPassiveSurface(ByRef SL As SlopeSearch, ByRef Xground() As Double, ByRef Zground() As Double,
                                              ByRef RS_Side As Integer, ByRef numPoints As Integer) As SurfaceLine
            'Create a basic fallback surface when advanced generation fails
            Try
                Dim surface As New SurfaceLine()
                ' ReDim to numPoints gives numPoints + 1 entries, indices 0 through numPoints.
                ReDim surface.PT(numPoints)

                For i As Integer = 0 To numPoints
                    surface.PT(i) = New Dpoint()

                    If RS_Side <= 0 Then
                        'Surface extends to the left
                        Dim xFrac As Double = i / CDbl(numPoints)
                        ' With AUTO_XLmin 0, AUTO_XRmax 40 and numPoints 4, the X values are 0,
                        ' 10, 20, 30 and 40.
                        surface.PT(i).X = SL.AUTO_XLmin + xFrac * (SL.AUTO_XRmax - SL.AUTO_XLmin)
                        ' The last X is snapped exactly to AUTO_XRmax, so rounding in xFrac cannot
                        ' leave the end short of the bound.
                        If i = numPoints Then surface.PT(i).X = SL.AUTO_XRmax
                    Else
                        'Surface extends to the right
                        Dim xFrac As Double = i / CDbl(numPoints)
                        ' The right-side case spans AUTO_XLmax to AUTO_XRmax; with 20, 40 and
                        ' numPoints 4 this gives 20, 25, 30, 35 and 40.
                        surface.PT(i).X = SL.AUTO_XLmax + xFrac * (SL.AUTO_XRmax - SL.AUTO_XLmax)
                        ' The first X is set exactly to AUTO_XLmax, matching the pinned end used
                        ' in ApplyRandomScaleConstrained.
                        If i = 0 Then surface.PT(i).X = SL.AUTO_XLmax
                    End If

                    'Get ground elevation and place surface below it
                    Dim groundY As Double = InterpolateGroundElevation(surface.PT(i).X, Xground, Zground)
                    ' For a point whose ground elevation is 50, index 0 goes to 40 and index 3 to
                    ' 34, so every point sits at least 10 below ground.
                    surface.PT(i).Y = groundY - 10 - i * 2 'Progressively deeper with stepping in
                Next

                Return surface
            Catch
                ' Unlike the random generators, this returns Nothing on failure, so a caller that
                ' falls back to it can still end up with a null surface.
                Return Nothing
            End Try
        End Function

    End Class
#End Region
End Module
