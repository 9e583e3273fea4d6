' Searches for the slip surface with the lowest rotational factor of safety (FSrot) using a
' particle swarm, followed by a local refinement pass. AnalyzeSlopeStabilityPSO_Enhanced drives
' the whole run in this order: it sets the swarm parameters, finds and evaluates an initial seed
' surface, builds the swarm with InitializePSOSwarm, iterates moves and evaluations, calls
' LocalRefinementSearch, and writes the result into SF. The stages share GlobalBestFS,
' GlobalBestSurface and GlobalBestSlidingSurface, and each stage lowers them in place.
' ApplyScaleTransformation is used both to build scale particles and to create the scaled
' candidates tested during refinement.
Imports System.Data.OleDb '----> In order to save (and get) data into MS Access
Imports System.Math
Imports TriangleNetsdx.IO
Imports TriangleNetsdx


Partial Module MOD_SlopeStabl
    Partial Public Class SlidingSurface

        ' === Particle Swarm Optimization Variables ===
        Private LocalRefinementSlidingSurface As SlidingSurface

        ' PSO working variables
        Private MyPSOSwarm() As PSO_Particle
        ''' <summary>
        ''' Run statistics. The main loop reads ValidParticles, GlobalBestFS and AverageFS from it
        ''' after each CalculatePSOStatistics call, and writes the elapsed time into it at the end.
        ''' </summary>
        Private MyPSOStats As PSO_Statistics
        ''' <summary>
        ''' Lowest FS found so far. It is first set from the evaluated seed surface and then lowered
        ''' by the swarm updates and by LocalRefinementSearch. A smaller value always means a more
        ''' critical surface.
        ''' </summary>
        Private GlobalBestFS As Double
        ''' <summary>
        ''' Shallow clone of the SlidingSurface that produced the best FS. Because MemberwiseClone
        ''' copies reference-type fields by reference, those fields are shared with the analysed
        ''' object.
        ''' </summary>
        Private GlobalBestSlidingSurface As SlidingSurface

#Region "PSO"
#Region "PSO dalis"
        ''' <summary>
        ''' Initializes PSO swarm with enhanced reference surface generation and intelligent seeding
        ''' </summary>
        ''' <param name="MyN">Analysis stage number</param>
        ''' <param name="DS">Design section data</param>
        ''' <param name="tempUserCode">User-defined soil code parameters</param>
        ''' <param name="DR_Side">Drawing side direction</param>
        ''' <param name="MyB">Boring data</param>
        ''' <param name="MySoils">Soil layers data</param>
        ''' <param name="SL">Slope search limits and control parameters</param>
        ''' <param name="Windex">Water level index</param>
        ''' <param name="UserSoilCase1">User-specified soil condition case</param>
        ''' <param name="UseCustomLineMode">Use custom line mode flag</param>
        ''' <param name="Xground">Ground surface X coordinates</param>
        ''' <param name="Zground">Ground surface Z coordinates</param>
        ''' <param name="UseSlopeCodeB">Use slope code B flag</param>
        ''' <param name="y3Dmin">Minimum 3D coordinate</param>
        ''' <param name="y3Dmax">Maximum 3D coordinate</param>
        ''' <param name="MyScratch">Debugging/logging scratch writer</param>
        ''' <param name="OptRecordScratch">Option to record scratch data</param>
        ''' <param name="P3">3D project data</param>
        ''' <param name="geneticSeed">Optional genetic algorithm seed surface (default: Nothing)</param>
        ''' <returns>True if initialization successful, False otherwise</returns>
        Private Function InitializePSOSwarm(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer,
ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double,
ByRef y3Dmax As Double, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep,
  Optional ByRef geneticSeed As SurfaceLine = Nothing) As Boolean

            Try
                ' MyPSOParams.SwarmSize must already be set by InitializePSOParameters, so the
                ' caller has to run that first. The array is sized to exactly SwarmSize particles,
                ' indexed from 0.
                ReDim MyPSOSwarm(MyPSOParams.SwarmSize - 1)

                Dim ValidInitialParticles As Integer = 0
                ' Chooses the reference-surface generator. Steep or vertical ground between
                ' AUTO_XLmin and AUTO_XRmax uses the exploration generator, and any other ground
                ' uses GenerateInitialSurfaces.
                Dim hasVerticalOrSteep As Boolean = HasVerticalOrSteepSurface(Xground, Zground, SL.AUTO_XLmin, SL.AUTO_XRmax, 75)
                ' Generate enhanced reference surfaces using proper limit constructor
                Dim referenceSurfaces As New List(Of SurfaceLine)
                If hasVerticalOrSteep = False Then
                    ' When the regular generator fails, initialization aborts and the caller exits
                    ' without running the swarm.
                    If GenerateInitialSurfaces(referenceSurfaces, MyN, DS, SL, DR_Side, tempUserCode, MyB, MySoils, P3, Xground, Zground) = False Then

                        Return False
                    End If

                Else
                    Dim bXmax As Integer = 10 ' 10% od intervalu = bXmin
                    GenerateExplorationSurfacesForSteepTerrain(SL, DS, MyN, DR_Side, tempUserCode, MyB, MySoils, P3, SL.AUTO_nP, referenceSurfaces, bXmax, Xground, Zground)

                End If
                ' Add genetic seed surface if provided
                If geneticSeed IsNot Nothing Then
                    ' Create a copy of the genetic seed surface
                    Dim seedCopy As New SurfaceLine()
                    ' Copy is called on an instance but takes the source and target explicitly, so
                    ' the seed object itself is not modified.
                    geneticSeed.Copy(geneticSeed, seedCopy)
                    ' Inserting the copy at index 0 makes the seed reference 0. Every particle
                    ' whose index gives i Mod Count = 0 therefore starts from the seed or from a
                    ' scaled version of it.
                    referenceSurfaces.Insert(0, seedCopy)  ' Add genetic seed as first reference surface
                End If

                ' SCALE-BASED SWARM ALLOCATION
                Dim scaleParticleCount As Integer = CInt(MyPSOParams.SwarmSize * 0.25)  ' 25% scale particles
                ' The last 25% of indices become scale particles and the rest are surface
                ' particles. For example, with SwarmSize 40 the split is CInt(10) = 10 scale
                ' particles at indices 30–39 and 30 surface particles at indices 0–29.
                Dim surfaceParticleCount As Integer = MyPSOParams.SwarmSize - scaleParticleCount

                ' Inside InitializePSOSwarm, main loop:
                For i As Integer = 0 To MyPSOParams.SwarmSize - 1
                    MyPSOSwarm(i) = New PSO_Particle()  ' Initialize new particle
                    MyPSOSwarm(i).ParticleID = i
                    ' A value of 1,000,000 acts as a "not evaluated" sentinel, so any real FS from
                    ' a valid evaluation will be lower.
                    MyPSOSwarm(i).PersonalBestFS = 1000000.0
                    MyPSOSwarm(i).CurrentFS = 1000000.0
                    MyPSOSwarm(i).IsValid = False
                    MyPSOSwarm(i).StagnationCounter = 0

                    ' *** CREATE AND INITIALIZE SlidingSurface ***
                    MyPSOSwarm(i).CurrentSlidingSurface = New SlidingSurface()
                    MyPSOSwarm(i).PersonalBestSlidingSurface = New SlidingSurface()

                    MyPSOSwarm(i).CurrentSlidingSurface.FSrotExists = False
                    MyPSOSwarm(i).PersonalBestSlidingSurface.FSrotExists = False

                    ' Scale particles are the tail of the array, so this test alone separates the
                    ' two particle kinds.
                    If i >= surfaceParticleCount Then
                        ' *** SCALE-BASED PARTICLE (full particle with all SlidingSurface data) ***
                        MyPSOSwarm(i).IsScaleParticle = True
                        Dim scaleIndex As Integer = i - surfaceParticleCount
                        ' Maps the scale particles onto 0..1. With 10 scale particles, i = 30
                        ' gives 0/9 = 0 and i = 39 gives 9/9 = 1.
                        Dim normalizedIndex As Double = CDbl(scaleIndex) / CDbl(scaleParticleCount - 1)
                        ' Spreads the factors evenly over 0.95–1.05. Following the example above,
                        ' i = 35 gives 5/9 ≈ 0.556 and a factor of about 1.0056.
                        MyPSOSwarm(i).CurrentScaleFactor = 0.95 + normalizedIndex * 0.1
                        MyPSOSwarm(i).ScaleDirection = (PSO_Random.NextDouble() - 0.5) * 0.02
                        ' Reference surfaces are handed out round-robin. For example, with 4
                        ' references, particles 30, 31 and 32 use references 2, 3 and 0.
                        Dim refIndex As Integer = i Mod referenceSurfaces.Count
                        MyPSOSwarm(i).BaseReferenceSurface = New SurfaceLine()
                        referenceSurfaces(refIndex).Copy(referenceSurfaces(refIndex), MyPSOSwarm(i).BaseReferenceSurface)
                        MyPSOSwarm(i).Surface = New SurfaceLine()
                        ' The particle keeps its untouched base surface, and its working Surface
                        ' is the base scaled about the anchored end point.
                        ApplyScaleTransformation(MyPSOSwarm(i).BaseReferenceSurface, MyPSOSwarm(i).Surface, MyPSOSwarm(i).CurrentScaleFactor, DR_Side, Xground, Zground)

                    Else
                        ' *** ORIGINAL PARTICLE INITIALIZATION ***
                        MyPSOSwarm(i).IsScaleParticle = False
                        MyPSOSwarm(i).CurrentScaleFactor = 1.0

                        ' *** SEED PARTICLE RESTRICTION CONTROL ***
                        Dim case1_IsGeneticSeed As Boolean = False
                        ' Without a seed surface, every surface particle uses this default
                        ' perturbation of 0.1 on its reference surface.
                        Dim case2_MicroPerturbation As Double = 0.1

                        ' Check if we have a genetic seed and this is a seed particle (first 3)
                        If geneticSeed IsNot Nothing Then
                            ' With a seed surface, particle 0 is the exact seed (perturbation 0).
                            ' Particles 1 and 2 are the seed perturbed by 0.05 and 0.08. Later
                            ' particles use 0.1, 0.15 or 0.2 depending on i Mod 3, for example 0.1
                            ' for i = 3 and 0.15 for i = 4.
                            Select Case i
                                Case 0  ' First seed particle - genetic seed only
                                    case1_IsGeneticSeed = True
                                    case2_MicroPerturbation = 0.0  ' No perturbation for pure genetic seed
                                Case 1  ' Second seed particle - genetic seed with very small perturbation
                                    case1_IsGeneticSeed = True
                                    case2_MicroPerturbation = 0.05 + (i - 1) * 0.03  ' Very small initial variations
                                Case 2  ' Third seed particle - genetic seed with small perturbation
                                    case1_IsGeneticSeed = True
                                    case2_MicroPerturbation = 0.05 + (i - 1) * 0.03  ' Very small initial variations
                                Case Else
                                    case1_IsGeneticSeed = False
                                    case2_MicroPerturbation = 0.1 + (i Mod 3) * 0.05  ' Varied perturbation for other particles
                            End Select
                        End If

                        ' Initialize surface - either from genetic seed or a reference surface
                        MyPSOSwarm(i).Surface = New SurfaceLine()

                        ' Only particles 0–2 copy the seed directly. Every other surface particle
                        ' copies a reference surface, and reference 0 may itself be the seed.
                        If case1_IsGeneticSeed Then
                            ' Use the genetic seed for first 3 particles
                            geneticSeed.Copy(geneticSeed, MyPSOSwarm(i).Surface)
                        Else
                            ' Use a reference surface for all other particles
                            Dim refIndex As Integer = i Mod referenceSurfaces.Count
                            ' Uses the same round-robin reference choice as the scale particles.
                            referenceSurfaces(refIndex).Copy(referenceSurfaces(refIndex), MyPSOSwarm(i).Surface)
                        End If

                        ' Apply perturbation if needed
                        If case2_MicroPerturbation > 0 Then
                            ' Skipped only for the unperturbed seed particle, which keeps the seed
                            ' geometry exactly.
                            ApplyMicroPerturbation(MyPSOSwarm(i).Surface, SL, Xground, Zground, case2_MicroPerturbation, DR_Side)
                        End If

                    End If

                    ' Common initialization for both types
                    InitializeParticleVelocity(MyPSOSwarm(i), SL)
                    ' The personal best starts as the initial position, so it exists even when the
                    ' first evaluation is not valid.
                    MyPSOSwarm(i).PersonalBest = New SurfaceLine()
                    MyPSOSwarm(i).Surface.Copy(MyPSOSwarm(i).Surface, MyPSOSwarm(i).PersonalBest)

                    ' Initialize search set (works for both types)
                    InitializeParticleSearchSet(MyPSOSwarm(i), MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex,
                                                        UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax)

                    ' Evaluate particle
                    EvaluateParticle(MyPSOSwarm(i), MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1,
                                   UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)

                    ' Only a valid evaluation replaces the 1,000,000 sentinel. Invalid particles
                    ' keep it and do not count toward the success threshold.
                    If MyPSOSwarm(i).IsValid Then
                        ValidInitialParticles += 1
                        MyPSOSwarm(i).PersonalBestFS = MyPSOSwarm(i).CurrentFS
                        ' A shallow clone, so the personal best keeps the evaluation's FS fields
                        ' even if CurrentSlidingSurface is replaced later.
                        MyPSOSwarm(i).PersonalBestSlidingSurface = DirectCast(MyPSOSwarm(i).CurrentSlidingSurface.MemberwiseClone(), SlidingSurface)
                    End If
                Next

                ' At least 10% of the swarm, and never fewer than one particle, must be valid. For
                ' example, SwarmSize 40 needs 4 valid particles, while SwarmSize 5 gives 5 \ 10 =
                ' 0 and so needs 1.
                Return ValidInitialParticles >= Math.Max(1, MyPSOParams.SwarmSize \ 10)

            Catch ex As Exception
                ' Any exception during setup is reported as a failed initialization, which makes
                ' the caller stop the run.
                Return False
            End Try
        End Function
        ''' <summary>
        ''' targetSurface is ByRef and is replaced by a new SurfaceLine, so the caller's variable
        ''' ends up pointing to the new scaled object.
        ''' </summary>
        Public Sub ApplyScaleTransformation(ByRef referenceSurface As SurfaceLine, ByRef targetSurface As SurfaceLine,
                                       ByRef scaleFactor As Double, ByRef DR_Side As Integer,
                                       ByRef xground() As Double, ByRef zground() As Double)

            ' If the reference has no points, the method returns and the target is left unchanged.
            If referenceSurface.PT Is Nothing Then Exit Sub

            ' ptCount is the upper bound, not the length, so the new array New Dpoint(ptCount) has
            ' the same number of points as the reference.
            Dim ptCount As Integer = referenceSurface.PT.GetUpperBound(0)
            targetSurface = New SurfaceLine()
            targetSurface.PT = New Dpoint(ptCount) {}

            ' Determine fixed point (first point for R-side, last point for L-side)
            Dim fixedIndex As Integer
            Dim fixedX As Double, fixedZ As Double

            ' DR_Side ≤ 0 anchors the first point and any positive value anchors the last point.
            ' The slip surface keeps one end fixed on that side while the rest grows or shrinks.
            If DR_Side <= 0 Then ' R-side (fine-tune from left boundary)
                fixedIndex = 0
                fixedX = referenceSurface.PT(0).X
                fixedZ = referenceSurface.PT(0).Y
            Else ' L-side (fine-tune from right boundary)
                fixedIndex = ptCount
                fixedX = referenceSurface.PT(ptCount).X
                fixedZ = referenceSurface.PT(ptCount).Y
            End If

            ' Apply scaling transformation
            For i As Integer = 0 To ptCount
                targetSurface.PT(i) = New Dpoint()

                ' The anchor is copied directly. This keeps it exact even with a scale factor of
                ' 1.0 and avoids rounding drift.
                If i = fixedIndex Then
                    ' Fixed point - no scaling applied
                    targetSurface.PT(i).X = referenceSurface.PT(i).X
                    targetSurface.PT(i).Y = referenceSurface.PT(i).Y
                Else
                    ' Scale other points relative to fixed point
                    Dim deltaX As Double = referenceSurface.PT(i).X - fixedX
                    Dim deltaZ As Double = referenceSurface.PT(i).Y - fixedZ

                    ' Every other point is scaled along its offset from the anchor. For example,
                    ' with the anchor at (10, 5), the point (20, 0) and a factor of 1.02, the
                    ' result is (10 + 10·1.02, 5 − 5·1.02) = (20.2, −0.1). Y holds the elevation.
                    targetSurface.PT(i).X = fixedX + deltaX * scaleFactor
                    targetSurface.PT(i).Y = fixedZ + deltaZ * scaleFactor
                End If
            Next

            ' Validate and repair the scaled surface
            ValidateAndRepairSurface(targetSurface, xground, zground, DR_Side)
        End Sub


        ''' <summary>
        ''' Enhanced PSO algorithm with genetic algorithm seeding for initial surface
        ''' </summary>
        ''' <param name="MyN">Analysis stage number</param>
        ''' <param name="DS">Design section parameters</param>
        ''' <param name="tempUserCode">User-defined soil code parameters</param>
        ''' <param name="DR_Side">Drawing side direction</param>
        ''' <param name="MyB">Boring data</param>
        ''' <param name="MySoils">Soil layers data</param>
        ''' <param name="SL">Slope search limits and control parameters</param>
        ''' <param name="Windex">Water level index</param>
        ''' <param name="SLP">Slope points array for analysis</param>
        ''' <param name="SF">Sliding surface object for results</param>
        ''' <param name="TXT_Up">Status update textbox</param>
        ''' <param name="UserSoilCase1">User-specified soil condition case</param>
        ''' <param name="UseCustomLineMode">Use custom line mode flag</param>
        ''' <param name="Xground">Ground surface X coordinates</param>
        ''' <param name="Zground">Ground surface Z coordinates</param>
        ''' <param name="UseSlopeCodeB">Use slope code B flag</param>
        ''' <param name="y3Dmin">Minimum 3D coordinate</param>
        ''' <param name="y3Dmax">Maximum 3D coordinate</param>
        ''' <param name="MyFRM">Main form reference</param>
        ''' <param name="MyScratch">Scratch writer for debugging/logging</param>
        ''' <param name="OptRecordScratch">Option to record scratch data</param>
        ''' <param name="P3">3D project data</param>
        Public Sub AnalyzeSlopeStabilityPSO_Enhanced(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef SLP(,) As SlopePoint, ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox,
ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double,
ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)
            ' Labels this SlidingSurface as the result of the swarm method.
            Me.TypeDescribe = "Particle Swarm Optimization"
            Dim StartTime As DateTime = Now
            ' Stores the side on the instance as well, so the methods that only read fields see
            ' the same side as the ByRef argument.
            Me.DR_Side = DR_Side

            Try
                ' Must run before InitializePSOSwarm, which sizes and splits the swarm from
                ' MyPSOParams.
                InitializePSOParameters(SL)

                Dim msg As String = "Stage " & MyN & ": Finding initial critical surface using genetic algorithm approach..."
                Update_TXTbox(TXT_Up, msg)

                ' Uses the same steepness test as InitializePSOSwarm, so the seed search and the
                ' reference generation treat the terrain the same way.
                Dim hasVerticalOrSteep As Boolean = HasVerticalOrSteepSurface(Xground, Zground, SL.AUTO_XLmin, SL.AUTO_XRmax, 75)
                ' PHASE 0: Find initial critical surface using genetic algorithm
                Dim initialSurface As SurfaceLine = FindInitialSlopeSurfaceFromLimits(MyN, DS, tempUserCode, DR_Side,
                                                                  MyB, MySoils, SL, Windex,
                                                                  UserSoilCase1, UseCustomLineMode, Xground, Zground,
                                                                  UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3, TXT_Up, hasVerticalOrSteep)

                ' Seed the PSO with the initial surface if found
                If initialSurface IsNot Nothing Then
                    ' GlobalBestSurface takes a copy of the seed before it is evaluated, and it
                    ' keeps that copy even if the evaluation below rejects the seed.
                    GlobalBestSurface = New SurfaceLine()
                    initialSurface.Copy(initialSurface, GlobalBestSurface)

                    Dim initialGASlidingSurface = New SlidingSurface()
                    Dim initialGASCP As New SlopePoint()
                    Dim Rot As Double = 0.0
                    Dim rCPxref As New Dpoint()
                    Dim rCPxrefOLD As New Dpoint()
                    ' The active and passive values come from SL and are passed ByRef to the
                    ' analysis, so local copies protect SL from changes.
                    Dim Ak0 As Double = SL.A_act
                    Dim Ap0 As Double = SL.A_pas
                    Dim Xauto1 As Boolean = False
                    Dim rCP1ref As New Dpoint()
                    Dim yCoords_UseSpecificFS As Boolean = False

                    ' EVALUATE THE INITIAL SURFACE TO GET ITS FS BEFORE PSO STARTS
                    If initialGASlidingSurface.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side,
                                                                MyB, MySoils, SL, initialGASCP, Rot, Windex,
                                                                UserSoilCase1, Xground, Zground, UseCustomLineMode,
                                                                rCPxref, rCPxrefOLD, Ak0, Ap0, initialSurface,
                                                                UseSlopeCodeB, y3Dmin, y3Dmax, 1.0R, Xauto1, rCP1ref,
                                                                yCoords_UseSpecificFS, True, MyScratch, OptRecordScratch, P3.WallSections, P3) >= 0 AndAlso initialGASlidingSurface.FSrotExists Then

                        ' Only a non-negative analysis result together with an existing FSrot
                        ' seeds GlobalBestFS. The swarm then has to beat this value.
                        GlobalBestFS = initialGASlidingSurface.FSrot
                        GlobalBestSlidingSurface = DirectCast(initialGASlidingSurface.MemberwiseClone(), SlidingSurface)
                        msg = "Genetic algorithm found critical surface: FS = " & Math.Round(GlobalBestFS, 4).ToString()
                        Update_TXTbox(TXT_Up, msg)
                    Else
                        ' A seed that fails the analysis is dropped, so InitializePSOSwarm
                        ' receives Nothing and builds the swarm only from the reference surfaces.
                        initialSurface = Nothing
                    End If
                End If

                ' Initialize PSO swarm with genetic algorithm seeding
                If Not InitializePSOSwarm(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex,
                       UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3, initialSurface) Then

                    ' Stops before any iteration, so SF is not finalized by this run.
                    msg = "Stage " & MyN & ": PSO initialization failed. Aborting calculations."
                    Update_TXTbox(TXT_Up, msg)
                    Exit Sub
                End If

                ' Reports the seed's FS only when a seed survived its evaluation.
                msg = "Stage " & MyN & ": PSO started with " & MyPSOParams.SwarmSize & " particles"
                If initialSurface IsNot Nothing Then
                    msg &= " (seeded with genetic FS: " & Math.Round(GlobalBestFS, 4).ToString() & ")"
                End If
                Update_TXTbox(TXT_Up, msg)

                ' Continue with the original PSO algorithm
                EvaluateSwarmParallel(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex,
                                    UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)

                ' Merges the evaluated positions into the personal and global bests before the
                ' first statistics, so the ValidParticles check below reflects this evaluation.
                UpdateBestSolutions()
                CalculatePSOStatistics()

                ' If no particle is valid after the first evaluation, the run exits here without
                ' refinement or finalization.
                If MyPSOStats.ValidParticles = 0 Then
                    msg = "Stage " & MyN & ": No valid particles found in initial evaluation."
                    Update_TXTbox(TXT_Up, msg)
                    Exit Sub
                End If
                ' MAIN PSO LOOP
                For iteration As Integer = 1 To MyPSOParams.MaxIterations
                    ' The statistics record the iteration number so that convergence and adaptive
                    ' updates can use it.
                    MyPSOStats.CurrentIteration = iteration

                    ' The first iteration evaluates the positions as they are, and movement starts
                    ' only from iteration 2.
                    If iteration > 1 Then
                        UpdateSwarmVelocitiesAndPositions(iteration, Xground, Zground, SL)
                    End If

                    ' Each move is followed by an evaluation and then by a best-solution and
                    ' statistics update. The convergence check relies on this order.
                    EvaluateSwarmParallel(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex,
                                        UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)

                    UpdateBestSolutions()
                    CalculatePSOStatistics()

                    ' Progress is reported at iteration 1 and then every 5 iterations, for example
                    ' at 1, 5, 10 and 15.
                    If iteration Mod 5 = 0 Or iteration = 1 Then
                        msg = "PSO Iter " & iteration & "/" & MyPSOParams.MaxIterations &
                      ", Best FS: " & Math.Round(MyPSOStats.GlobalBestFS, 4) &
                      ", Avg FS: " & Math.Round(MyPSOStats.AverageFS, 4) &
                      ", Valid: " & MyPSOStats.ValidParticles & "/" & MyPSOParams.SwarmSize
                        Update_TXTbox(TXT_Up, msg)

                        ' The form is optional. When it is Nothing, the run only writes text
                        ' updates.
                        If MyFRM IsNot Nothing Then
                            DisplayBestSolution(MyFRM)
                            MyFRM.Refresh()
                        End If
                    End If

                    ' Adaptive tuning runs once per iteration, after the statistics for that
                    ' iteration are ready.
                    If MyPSOParams.AdaptiveParameters Then
                        UpdateAdaptiveParameters(iteration)
                    End If

                    ' Exits the loop early, but the run still goes on to refinement and
                    ' finalization.
                    If CheckConvergence() Then
                        msg = "PSO converged at iteration " & iteration
                        Update_TXTbox(TXT_Up, msg)
                        Exit For
                    End If

                    ' Diversity is restored every 10th iteration, after the convergence check, so
                    ' a converged run skips it.
                    If iteration Mod 10 = 0 Then
                        MaintainSwarmDiversity()
                    End If
                Next

                ' NEW SOPHISTICATED LOCAL REFINEMENT SEARCH
                Dim PSOBestFS As Double = GlobalBestFS
                ' PSOBestFS is read before refinement, because LocalRefinementSearch lowers
                ' GlobalBestFS in place.
                msg = "Starting local refinement phase around best solution..."
                Update_TXTbox(TXT_Up, msg)

                ' Returns the lowest FS it reached. On an exception it returns the current
                ' GlobalBestFS.
                Dim RefinedFS As Double = LocalRefinementSearch(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex,
                                                              UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)

                ' Check if refinement improved the solution
                If RefinedFS < PSOBestFS Then
                    ' Positive by construction, since this branch runs only when refinement went
                    ' lower.
                    Dim refinementImprovement As Double = PSOBestFS - RefinedFS
                    msg = "Local refinement improved FS: " & Math.Round(PSOBestFS, 4).ToString() &
                 " to " & Math.Round(RefinedFS, 4).ToString() &
                 " (improvement: " & Math.Round(refinementImprovement, 4).ToString() & ")"
                    Update_TXTbox(TXT_Up, msg)
                Else
                    msg = "Local refinement completed. PSO result maintained: FS = " & Math.Round(PSOBestFS, 4).ToString()
                    Update_TXTbox(TXT_Up, msg)
                End If

                ' Writes the best solution into SF, after refinement, so any refined surface is
                ' what gets reported.
                FinalizePSOResults(SF, MyN, DS, SL)

                ' The elapsed time covers the whole run, from the seed search through
                ' finalization.
                MyPSOStats.ElapsedTime = Now - StartTime

                msg = "PSO + Local Refinement completed. Final FS: " & Math.Round(GlobalBestFS, 4) &
              ", Time: " & Math.Round(MyPSOStats.ElapsedTime.TotalSeconds, 1) & "s"
                Update_TXTbox(TXT_Up, msg)

            Catch ex As Exception
                ' Any exception ends the run with only a text message, and SF is not finalized.
                Dim msg As String = "PSO Error: " & ex.Message
                Update_TXTbox(TXT_Up, msg)
            End Try
        End Sub
        ''' <summary>
        ''' Enhanced local search for ultra-accurate FS around PSO's best solution
        ''' </summary>
        Private Function LocalRefinementSearch(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer,
ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double,
ByRef y3Dmax As Double, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep) As Double

            ' Tries up to 36 perturbed, 8 scaled and 10 combined candidates around
            ' GlobalBestSurface. It keeps each improvement at once, so later candidates start from
            ' the newest best.
            Try
                ' BestFS and GlobalBestFS stay equal throughout, because they are always updated
                ' together below.
                Dim BestFS As Double = GlobalBestFS
                ' Cleared so that afterwards it holds only a surface produced during this
                ' refinement.
                LocalRefinementSlidingSurface = Nothing
                Dim improvementCount As Integer = 0
                Dim totalTests As Integer = 0

                ' PHASE 1: Ultra-fine micro-perturbations around the best surface
                Dim microPerturbationLevels() As Double = {0.002, 0.005, 0.008, 0.012, 0.018, 0.025}
                ' Each of the 6 perturbation levels is tried 6 times, 36 candidates in all, from
                ' the smallest level (0.002) to the largest (0.025).
                Dim testsPerLevel As Integer = 6

                For Each perturbation As Double In microPerturbationLevels
                    For test As Integer = 1 To testsPerLevel
                        totalTests += 1

                        ' Create test surface with micro-perturbation
                        Dim testSurface As New SurfaceLine()
                        ' Copies the current best, which may already have changed within this
                        ' phase, so improvements compound.
                        GlobalBestSurface.Copy(GlobalBestSurface, testSurface)

                        ' Apply micro-perturbation
                        ApplyMicroPerturbation(testSurface, SL, Xground, Zground, perturbation, DR_Side)


                        ' The three geometry checks are chained with AndAlso, so the costly
                        ' stability analysis runs only for candidates that pass all of them.
                        If SlopeSurfaceMeetsAngleLimitCriteria(testSurface, Xground, Zground, SL) AndAlso
                       IsSurfaceGeometryReasonable(testSurface, DR_Side) AndAlso
                       PreAnalysisSliceValidation(testSurface) Then

                            ' Returns −1 when the analysis fails or FSrot is outside 0.5–10. The
                            ' test below then rejects it through testFS > 0.
                            Dim testFS As Double = EvaluateSingleSurface(testSurface, MyN, DS, tempUserCode, DR_Side,
                                                              MyB, MySoils, SL, Windex, UserSoilCase1,
                                                              UseCustomLineMode, Xground, Zground, UseSlopeCodeB,
                                                              y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)

                            ' Accepts only a strict improvement. An equal FS keeps the earlier
                            ' surface.
                            If testFS > 0 AndAlso testFS < BestFS Then
                                BestFS = testFS
                                improvementCount += 1
                                GlobalBestFS = BestFS
                                testSurface.Copy(testSurface, GlobalBestSurface)
                            End If
                        End If
                    Next
                Next

                ' PHASE 2: Small scale adjustments for fine-tuning geometry
                Dim scaleLevels() As Double = {0.96, 0.97, 0.98, 0.99, 1.01, 1.02, 1.03, 1.04}

                ' Tests 8 scale factors from 0.96 to 1.04, skipping 1.0, about the end anchored by
                ' DR_Side.
                For Each scaleFactor As Double In scaleLevels
                    totalTests += 1

                    ' Create scaled version of best surface
                    Dim scaledSurface As New SurfaceLine()
                    ' scaledSurface is replaced inside ApplyScaleTransformation because the target
                    ' is passed ByRef.
                    ApplyScaleTransformation(GlobalBestSurface, scaledSurface, scaleFactor, DR_Side, Xground, Zground)

                    ' Uses the same geometry filters as phase 1.
                    If SlopeSurfaceMeetsAngleLimitCriteria(scaledSurface, Xground, Zground, SL) AndAlso
                       IsSurfaceGeometryReasonable(scaledSurface, DR_Side) AndAlso
                       PreAnalysisSliceValidation(scaledSurface) Then

                        Dim scaledFS As Double = EvaluateSingleSurface(scaledSurface, MyN, DS, tempUserCode, DR_Side,
                                                                     MyB, MySoils, SL, Windex, UserSoilCase1,
                                                                     UseCustomLineMode, Xground, Zground, UseSlopeCodeB,
                                                                     y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)

                        ' Same strict-improvement rule as phase 1, so the scaled surface replaces
                        ' the best only when it is lower.
                        If scaledFS > 0 AndAlso scaledFS < BestFS Then
                            BestFS = scaledFS
                            improvementCount += 1
                            GlobalBestFS = BestFS
                            scaledSurface.Copy(scaledSurface, GlobalBestSurface)
                        End If
                    End If
                Next

                ' PHASE 3: Final micro-adjustment cycle (if we found improvements)
                If improvementCount > 0 Then
                    ' Runs only if phase 1 or phase 2 improved the result. Each round draws a new
                    ' random scale, so repeated runs can differ.
                    For finalRound As Integer = 1 To 10
                        totalTests += 1

                        ' One more scale + micro perturbation combo
                        Dim finalScale As Double = 0.98 + PSO_Random.NextDouble() * 0.04  ' 0.98-1.02
                        Dim finalSurface As New SurfaceLine()
                        ApplyScaleTransformation(GlobalBestSurface, finalSurface, finalScale, DR_Side, Xground, Zground)
                        ' Perturbs the already scaled surface, which combines both kinds of change
                        ' in one candidate.
                        ApplyMicroPerturbation(finalSurface, SL, Xground, Zground, 0.008, DR_Side)

                        If SlopeSurfaceMeetsAngleLimitCriteria(finalSurface, Xground, Zground, SL) AndAlso
                       IsSurfaceGeometryReasonable(finalSurface, DR_Side) AndAlso
                       PreAnalysisSliceValidation(finalSurface) Then

                            Dim finalFS As Double = EvaluateSingleSurface(finalSurface, MyN, DS, tempUserCode, DR_Side,
                                                                        MyB, MySoils, SL, Windex, UserSoilCase1,
                                                                        UseCustomLineMode, Xground, Zground, UseSlopeCodeB,
                                                                        y3Dmin, y3Dmax, MyScratch, OptRecordScratch, P3)

                            ' An improvement here also raises improvementCount, but the round
                            ' count stays fixed at 10.
                            If finalFS > 0 AndAlso finalFS < BestFS Then
                                BestFS = finalFS
                                improvementCount += 1
                                GlobalBestFS = BestFS
                                finalSurface.Copy(finalSurface, GlobalBestSurface)
                            End If
                        End If
                    Next
                End If

                ' Equals GlobalBestFS. When nothing improved, it is the FS the method started
                ' with.
                Return BestFS

            Catch ex As Exception
                ' After a failure, GlobalBestFS still holds every improvement made before the
                ' exception.
                Return GlobalBestFS
            End Try
        End Function

        ''' <summary>
        ''' Evaluates a single surface and returns its FS (for local search)
        ''' </summary>
        Private Function EvaluateSingleSurface(ByRef surface As SurfaceLine, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer,
ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double,
ByRef y3Dmax As Double, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep) As Double

            ' Builds a fresh analysis object and fresh working arguments on each call, so
            ' candidates do not share state.
            Try
                ' Returns FSrot for an accepted candidate and −1 for a rejected one. It also
                ' records the SlidingSurface when the result beats GlobalBestFS.
                Dim testSlidingSurface As New SlidingSurface()
                Dim testCP As New SlopePoint()
                Dim Rot As Double = 0.0
                Dim rCPxref As New Dpoint()
                Dim rCPxrefOLD As New Dpoint()
                ' Local copies of the active and passive values, because the analysis takes them
                ' ByRef.
                Dim Ak0 As Double = SL.A_act
                Dim Ap0 As Double = SL.A_pas
                Dim Xauto1 As Boolean = False
                Dim rCP1ref As New Dpoint()
                Dim yCoords_UseSpecificFS As Boolean = False
                ' Analyze stability for this surface
                If testSlidingSurface.AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, testCP, Rot,
                                                               Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, rCPxref, rCPxrefOLD, Ak0, Ap0,
                                                               surface, UseSlopeCodeB, y3Dmin, y3Dmax, 1.0, Xauto1, rCP1ref, yCoords_UseSpecificFS, True, MyScratch, OptRecordScratch, P3.WallSections, P3) >= 0 Then

                    ' Only FSrot values strictly between 0.5 and 10 are accepted. Any other value,
                    ' or a missing FSrot, falls through to −1.
                    If testSlidingSurface.FSrotExists AndAlso testSlidingSurface.FSrot > 0.5 AndAlso testSlidingSurface.FSrot < 10.0 Then

                        ' Update global best if this is better
                        If testSlidingSurface.FSrot < GlobalBestFS Then
                            ' The comparison uses GlobalBestFS as it was before this candidate.
                            ' The caller lowers GlobalBestFS only after this returns, and it uses
                            ' the same strict test, so the stored objects match the surface the
                            ' caller adopts.
                            LocalRefinementSlidingSurface = DirectCast(testSlidingSurface.MemberwiseClone(), SlidingSurface)
                            GlobalBestSlidingSurface = DirectCast(testSlidingSurface.MemberwiseClone(), SlidingSurface)
                        End If

                        ' An accepted FS is returned even when it is not an improvement, and the
                        ' caller decides whether to keep it.
                        Return testSlidingSurface.FSrot
                    End If
                End If

                ' −1 is the rejection value, and callers test it with FS > 0.
                Return -1.0
            Catch ex As Exception
                ' Exceptions are treated like a failed analysis, so one bad candidate does not
                ' stop the refinement loop.
                Return -1.0
            End Try
        End Function
#End Region
#End Region
    End Class

End Module
