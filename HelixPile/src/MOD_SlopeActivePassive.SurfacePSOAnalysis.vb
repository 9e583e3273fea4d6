' Runs particle swarm searches over trial sliding surfaces to find the largest active horizontal
' force or the smallest passive horizontal force on a wall for one stage. Each public entry point
' first prepares the class's shared search state: the slope search SL with its step sizes and X
' limits, a stage-specific soil code, and the ground raster arrays. It then hands off to an
' Enhanced routine. That routine resets the swarm parameters and statistics, seeds a global best
' from an initial surface, then loops through evaluate, update-best and statistics steps, with
' periodic display, adaptation, convergence checks and diversity upkeep, and ends with local
' refinement and finalization into SF. Direction fields DR_Side and MyRS_Side and the
' best-tracking fields GlobalBestForce and GlobalBestSurface live on the class and are read across
' these calls, so the setup order matters.
Imports DeepEx

Partial Module MOD_SlopeActivePassive
    Partial Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface

        'parameters for out of plane deformation
        'new code for 3D critical angle option
        'new code to select between gravity of piles for PullOut Forces
        'new code to select between search algorithm for critical, active or passive surface
        ' Speed mode affects iteration count and optimization parameters

        ' Dedicated PSO parameter structure for earth pressure analysis

        ' Global best solution tracking for earth pressure PSO


        ' Evaluates the horizontal force for an active surface (NaN on failure)
        Private Function EvaluateActiveForce(MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring,
                                             ByRef MySoils As List(Of MODsoils.Soil), ByRef SL As MOD_SlopeStabl.SlopeSearch, ByRef surface As ModBorings.SurfaceLine, Windex As Integer, UserSoilCase1 As Integer,
                                             ByRef Xground() As Double, ByRef Zground() As Double, UseSlopeCodeB As Boolean, y3Dmin As Double, y3Dmax As Double, OptUseEQK As Boolean,
                                             OptForceUserEL_Left As Boolean, tanD As Double, OptSetWaterSideB As Boolean, Cred As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            ' Any exception raised while computing the force is turned into NaN, so one bad trial
            ' surface yields a non-number instead of ending the whole search.
            Try
                Dim RefPoint As MOD_SlopeStabl.SlopePoint = Nothing
                ' The second argument True selects the active case; the passive wrapper is
                ' identical except that it passes False here. The reference point is always
                ' Nothing and the offset is 0, so no reference point takes part in the force.
                Return CustomSurface_HorizontalForce(OptForceUserEL_Left, True, tanD, MyN, DS, tempUserCode, MyB, MySoils, SL, RefPoint, 0, Windex, UserSoilCase1, Xground, Zground, DS.UseCustomLineMode, surface,
                                                     UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0, 0, 0, OptSetWaterSideB, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, Cred, IncludeNailsInRes, P3)
            Catch ex As Exception
                ' NaN is the failure marker; any comparison with NaN is False.
                Return Double.NaN
            End Try
        End Function

        ' Evaluates the horizontal force for a passive surface (NaN on failure)
        Private Function EvaluatePassiveForce(MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring,
                                              ByRef MySoils As List(Of MODsoils.Soil), ByRef SL As MOD_SlopeStabl.SlopeSearch, ByRef surface As ModBorings.SurfaceLine, Windex As Integer, UserSoilCase1 As Integer,
                                              ByRef Xground() As Double, ByRef Zground() As Double, UseSlopeCodeB As Boolean, y3Dmin As Double, y3Dmax As Double, OptUseEQK As Boolean,
                                              OptForceUserEL_Left As Boolean, tanD As Double, OptSetWaterSideB As Boolean, Cred As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Try
                Dim RefPoint As MOD_SlopeStabl.SlopePoint = Nothing
                ' Same call as the active wrapper, but False in the second argument selects the
                ' passive case.
                Return CustomSurface_HorizontalForce(OptForceUserEL_Left, False, tanD, MyN, DS, tempUserCode, MyB, MySoils, SL, RefPoint, 0, Windex, UserSoilCase1, Xground, Zground, DS.UseCustomLineMode, surface,
                                                     UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0, 0, 0, OptSetWaterSideB, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, Cred, IncludeNailsInRes, P3)
            Catch ex As Exception
                ' NaN marks a surface whose passive force could not be computed.
                Return Double.NaN
            End Try
        End Function

        ''' <summary>
        ''' True only when strictly more than limitMs milliseconds of local wall-clock time have
        ''' passed; for example, 1500 ms elapsed with limitMs = 1000 returns True, and exactly 1000
        ''' ms returns False.
        ''' </summary>
        Private Function TimeFromStartExceedsLimit(startTime As DateTime, limitMs As Integer) As Boolean
            ' The wall clock (Now) is used, so changes to the system clock during a run shift the
            ' measured time.
            Return (Now - startTime).TotalMilliseconds > limitMs
        End Function

        ' Main PSO method for active force analysis - converted from AnalyzeCriticalSurfacePSOEnhanced
        Public Sub AnalyzeActiveSurfacePSO(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil),
                                           ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew,
                                           ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)

            ' Set search type descriptions and initialize variables
            TypeDescribe = "Particle Swarm Optimization for Active Force Search"
            ' The thrust flag and FX are cleared before the search so results from an earlier run
            ' do not carry over.
            ThrustIsCalculated = False
            FX = 0

            ' Reset and configure user soils - CRITICAL ADDITION
            Dim tempUserCode As New MOD_SoilCodes.General_SoilCode()
            ' The soil code is created fresh, reset, and then filled with the stage's user soil
            ' values, so each search starts from a known soil state.
            MOD_SoilCodes.Reset_SoilCode(tempUserCode)

            ' The current user soil case number is read once and passed both to the temp code
            ' lookup and to the Enhanced routine as UserSoilCase1.
            Dim UserSoilCase As Integer = DS.Return_CurrentUserSoilCode()
            DS.Return_TempUserCode(MyN, UserSoilCase, tempUserCode)

            ' Initialize slope parameters
            SL = DS.SlopeSR(0)
            ' The starting search step is the same in X and Y, because both take MyDXstart.
            SL.AUTO_DXi = MyDXstart
            SL.AUTO_DYi = MyDXstart
            SL.AUTO_nP = nPoints
            ' A positive DXslice can only make the slice width smaller, never larger; a zero or
            ' negative DXslice leaves SL.DX as it is.
            If DXslice > 0 Then
                SL.DX = Math.Min(SL.DX, DXslice)
            End If
            ' The automatic search gets a fixed cap of 1000 iterations, separate from the swarm's
            ' own iteration count.
            SL.AUTO_MaxIter = 1000

            'needed to set these new variables
            SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, SL, P3)

            ' The Y limits are copied into locals because the Enhanced routine takes them ByRef;
            ' any change it makes reaches these locals and not the YlimMIN and YlimMax fields.
            Dim tempYlimMin As Double = YlimMIN
            Dim tempYlimMax As Double = YlimMax

            'added new code to create the raster for the Actual Filled areas and the corresponding ground lines positions
            Dim Xground() As Double = Nothing
            Dim Zground() As Double = Nothing
            ' Xground and Zground start as Nothing and are passed ByRef, so this call must fill
            ' them before the swarm reads them.
            SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)

            'set limits depending by the direction of the earth pressure
            If DR_Side <= 0 Then
                'left side active (or passive) earth pressure
                SL.AUTO_XLmin = XlimitMIN
                SL.AUTO_XLmax = XlimitMAX
                ' For a zero or negative DR_Side the XL range spans XlimitMIN to XlimitMAX, while
                ' the XR range collapses to the single value PTbase.X, so that end of every trial
                ' surface is pinned at the base point.
                SL.AUTO_XRmax = PTbase.X
                SL.AUTO_XRmin = PTbase.X
            Else
                'right side active (or passive) earth pressure
                SL.AUTO_XLmax = PTbase.X
                SL.AUTO_XLmin = PTbase.X
                ' The mirrored case: the XL end is pinned at PTbase.X and the XR end ranges from
                ' XlimitMIN to XlimitMAX.
                SL.AUTO_XRmin = XlimitMIN
                SL.AUTO_XRmax = XlimitMAX
            End If

            'call main PSO routine for active force optimization
            AnalyzeActiveSurfacePSOEnhanced(MyN, DS, tempUserCode, MyB, MySoils, SF, TXT_Up, UserSoilCase, Xground, Zground, False, tempYlimMin, tempYlimMax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)

        End Sub

        ''' <summary>
        ''' Passive setup follows the active one step for step, but takes RS_Side and derives the
        ''' direction fields from it. It also switches on the automatic search with type 1 before
        ''' the hand-off.
        ''' </summary>
        Public Sub AnalyzePassiveSurfacePSO(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil),
                                            ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew,
                                            ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef RS_Side As Integer, ByRef OptUseEQK As Boolean, OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)

            ' Set search type descriptions and initialize variables
            TypeDescribe = "Particle Swarm Optimization for Passive Force Search"
            ' Clears the same result state as the active setup, so a passive run does not inherit
            ' thrust values.
            ThrustIsCalculated = False
            FX = 0

            ' Reset and configure user soils - CRITICAL ADDITION
            Dim tempUserCode As New MOD_SoilCodes.General_SoilCode()
            ' Builds a fresh stage soil code, as in the active setup.
            MOD_SoilCodes.Reset_SoilCode(tempUserCode)

            ' The user soil case is read from the design section and reused for the temp code and
            ' the Enhanced call.
            Dim UserSoilCase As Integer = DS.Return_CurrentUserSoilCode()
            DS.Return_TempUserCode(MyN, UserSoilCase, tempUserCode)

            'Push side is oriented as RESISTING FORCE then reversed to be assigned to the 3D class
            SL = DS.SlopeSR(0)
            ' Step sizes, point count, slice width and iteration cap are set exactly as in the
            ' active setup.
            SL.AUTO_DXi = MyDXstart
            SL.AUTO_DYi = MyDXstart
            SL.AUTO_nP = nPoints
            ' As in the active setup, DXslice only narrows SL.DX, and only when it is positive.
            If DXslice > 0 Then
                SL.DX = Math.Min(SL.DX, DXslice)
            End If
            ' The automatic search is capped at 1000 iterations.
            SL.AUTO_MaxIter = 1000

            'needed to set these new variables
            SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, SL, P3)

            ' These are local copies handed ByRef to the Enhanced routine, which keeps the YlimMIN
            ' and YlimMax fields unchanged.
            Dim tempYlimMin As Double = YlimMIN
            Dim tempYlimMax As Double = YlimMax

            'added new code to create the raster for the Actual Filled areas and the corresponding ground lines positions
            Dim Xground() As Double = Nothing
            Dim Zground() As Double = Nothing
            ' Fills the ground raster arrays ByRef before the search uses them.
            SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)

            'set limits depending by the direction of the earth pressure
            If RS_Side <= 0 Then
                'left side active (or passive) earth pressure
                SL.AUTO_XLmin = XlimitMIN
                SL.AUTO_XLmax = XlimitMAX
                ' The limits are chosen from RS_Side before DR_Side is reassigned below. A zero or
                ' negative RS_Side pins the XR end at PTbase.X.
                SL.AUTO_XRmax = PTbase.X
                SL.AUTO_XRmin = PTbase.X
            Else
                'right side active (or passive) earth pressure
                SL.AUTO_XLmax = PTbase.X
                SL.AUTO_XLmin = PTbase.X
                ' For a positive RS_Side, the XL end is pinned at the base point and the XR end
                ' ranges over XlimitMIN to XlimitMAX.
                SL.AUTO_XRmin = XlimitMIN
                SL.AUTO_XRmax = XlimitMAX
            End If
            ' Turns on the automatic surface search and sets the search type to 1 for the passive
            ' run.
            SL.AUTO_Use = True
            SL.Type = 1

            ' Set direction indicators in a way opposite to the standard code
            DR_Side = -RS_Side
            ' MyRS_Side is read later: a nonzero value makes the statistics start from the
            ' minimizing sentinel, and a positive value sets OptIsLeft in the Enhanced passive
            ' routine.
            MyRS_Side = RS_Side

            'call main PSO routine for passive force optimization
            AnalyzePassiveSurfacePSOEnhanced(MyN, DS, tempUserCode, MyB, MySoils, SF, TXT_Up, UserSoilCase, Xground, Zground, False, tempYlimMin, tempYlimMax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)

        End Sub


        ' Enhanced PSO method for active force analysis - converted from AnalyzeCriticalSurfacePSOEnhanced
        Public Sub AnalyzeActiveSurfacePSOEnhanced(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring,
                                                   ByRef MySoils As List(Of MODsoils.Soil), ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As TextBox,
                                                   ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double,
                                                   ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean,
                                                   ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)

            ' The start time is taken before any work, so ElapsedTime covers initialization, the
            ' main loop, refinement and finalization.
            Dim startTime As DateTime = Now
            Dim message As String

            ' Any exception in the whole search is reported in the text box and not rethrown. If
            ' that happens, finalization is skipped and SF is left as it was.
            Try
                ' Initialize PSO parameters
                InitializeEarthPressurePSOParameters()

                ' Update status
                message = "Stage " & MyN & ": Initializing PSO for Active Force Search (Maximization)"
                Update_TXTbox(TXT_Up, message)

                ' Find good initial surface for PSO
                Dim initialSurface As ModBorings.SurfaceLine = FindInitialActiveSurfaceForPSOEnhanced(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseCustomSurface, P3, TXT_Up)

                ' Set initial surface as global best if found
                If initialSurface IsNot Nothing Then
                    ' A new SurfaceLine receives a copy of the initial surface, so the global best
                    ' is not tied to the object returned by the finder.
                    GlobalBestSurface = New ModBorings.SurfaceLine()
                    initialSurface.Copy(initialSurface, GlobalBestSurface)
                    ' Here the left flag is DR_Side <= 0, tanD is 0, the water-side option is
                    ' True, and the reduction is 1 - RC_Side. This value replaces the sentinel set
                    ' by InitializeEarthPressurePSOParameters, which must therefore run first.
                    GlobalBestForce = EvaluateActiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, initialSurface, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, DR_Side <= 0, 0, True, 1 - RC_Side, P3)

                    message = "Initial surface found: Force = " & Math.Round(GlobalBestForce, 4) & DS.ProjectInfo.UnitF
                    Update_TXTbox(TXT_Up, message)
                End If

                ' Initialize swarm with active force maximization strategy
                If Not InitializeActiveForceSwarm(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, MyScratch, OptRecordScratch, P3, initialSurface) Then
                    ' When swarm initialization fails, the routine returns early, with no loop,
                    ' refinement or finalization.
                    message = "Stage " & MyN & ": PSO initialization failed. Aborting calculations."
                    Update_TXTbox(TXT_Up, message)
                    Return
                End If

                ' The particle count shown here comes from the parameters just set: 30 when
                ' SearchAlgorithm is 2, otherwise 20.
                message = "Stage " & MyN & ": PSO started with " & MyForcePSOParams.SwarmSize & " particles for maximum active force"
                Update_TXTbox(TXT_Up, message)

                ' Evaluate initial swarm
                EvaluateActiveForceSwarm(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, MyScratch, OptRecordScratch, P3)

                ' Update best solutions
                UpdateActiveForceBestSolutions()

                ' Calculate statistics
                CalculateActiveForcePSOStatistics()

                ' Main PSO loop
                For iteration As Integer = 1 To MyForcePSOParams.MaxIterations
                    ' The current iteration is stored in the shared statistics, where the
                    ' adaptive, convergence and diversity routines can read it.
                    MyForcePSOStats.CurrentIteration = iteration

                    ' Update velocities and positions (except first iteration)
                    If iteration > 1 Then
                        ' Iteration 1 does not move any particle; it re-evaluates the positions
                        ' set at initialization. Movement starts at iteration 2.
                        UpdateActiveForceSwarmVelocitiesAndPositionsConstrained(iteration, Xground, Zground, SL, DS, MyN, P3)
                    End If

                    ' Evaluate swarm particles
                    EvaluateActiveForceSwarm(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, MyScratch, OptRecordScratch, P3)

                    ' Update best solutions
                    UpdateActiveForceBestSolutions()

                    ' Calculate iteration statistics
                    CalculateActiveForcePSOStatistics()

                    ' Update form display periodically
                    If iteration Mod 5 = 0 Or iteration = 1 Then
                        ' Progress is reported on iteration 1 and on every fifth iteration. For
                        ' example, with 50 iterations that is iterations 1, 5, 10 and so on up to
                        ' 50.
                        message = "PSO Iter " & iteration & "/" & MyForcePSOParams.MaxIterations &
                             ", Best Force: " & Math.Round(MyForcePSOStats.GlobalBestForce, 4) & DS.ProjectInfo.UnitF &
                             ", Avg Force: " & Math.Round(MyForcePSOStats.AverageForce, 4) & DS.ProjectInfo.UnitF &
                             ", Valid: " & MyForcePSOStats.ValidParticles & "/" & MyForcePSOParams.SwarmSize

                        Update_TXTbox(TXT_Up, message)

                        ' Update display if available
                        If MyFRM IsNot Nothing Then
                            ' The form is redrawn only when one was supplied, so the search can
                            ' run with MyFRM set to Nothing.
                            DisplayBestActiveForceSolution(MyFRM)
                            MyFRM.Refresh()
                        End If
                    End If

                    ' Adapt parameters if enabled
                    If MyForcePSOParams.AdaptiveParameters Then
                        ' Parameters are adapted after evaluation and before the convergence test,
                        ' using the iteration number.
                        UpdateActiveForceAdaptiveParameters(iteration)
                    End If

                    ' Check convergence
                    If CheckActiveForceConvergence() Then
                        ' Convergence only ends the loop; refinement and finalization below still
                        ' run.
                        message = "PSO converged at iteration " & iteration
                        Update_TXTbox(TXT_Up, message)
                        Exit For
                    End If

                    ' Diversity maintenance
                    If iteration Mod 10 = 0 Then
                        ' Diversity upkeep runs on every tenth iteration that has not already
                        ' exited on convergence.
                        MaintainActiveForceSwarmDiversity(DS, MyN, tempUserCode, MyB, MySoils, P3)
                    End If

                Next

                ' Local refinement phase
                message = "Starting local refinement for active force optimization..."
                Update_TXTbox(TXT_Up, message)
                ' Local refinement starts from the state the swarm left behind, whether the loop
                ' converged or reached MaxIterations.
                LocalActiveForceRefinementSearch(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, MyScratch, OptRecordScratch, P3)

                ' Finalize results
                FinalizeActiveForcePSOResults(SF, MyN, DS, SL)

                ' Elapsed time is stored only on a normal finish; an early return or an exception
                ' leaves it as set at initialization.
                MyForcePSOStats.ElapsedTime = Now - startTime

                message = "PSO Active Force Search completed. Final Force: " & Math.Round(GlobalBestForce, 4) & DS.ProjectInfo.UnitF & ", Time: " & Math.Round(MyForcePSOStats.ElapsedTime.TotalSeconds, 1) & "s"
                Update_TXTbox(TXT_Up, message)

            Catch ex As Exception
                ' Only the exception message is reported; the search state stays as it was when
                ' the error occurred.
                message = "PSO Active Force Error: " & ex.Message
                Update_TXTbox(TXT_Up, message)
            End Try

        End Sub

        ' Enhanced PSO method for passive force analysis
        Public Sub AnalyzePassiveSurfacePSOEnhanced(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyB As MOD_BoringClass.Boring,
                                                    ByRef MySoils As List(Of MODsoils.Soil), ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As TextBox,
                                                    ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double,
                                                    ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean,
                                                    ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)

            ' Same timing and structure as the active routine, but with passive swarm helpers and
            ' passive force evaluation.
            Dim startTime As DateTime = Now
            Dim message As String

            Try
                ' Initialize PSO parameters
                InitializeEarthPressurePSOParameters()
                ' OptIsLeft is True only for a positive MyRS_Side. For example, MyRS_Side = 1
                ' gives True, while 0 or -1 gives False.
                Dim OptIsLeft As Boolean = False
                If MyRS_Side > 0 Then OptIsLeft = True

                ' Update status
                message = "Stage " & MyN & ": Initializing PSO for Passive Force Search (Minimization)"
                Update_TXTbox(TXT_Up, message)

                ' Find good initial surface for PSO
                Dim initialSurface As ModBorings.SurfaceLine = FindInitialPassiveSurfaceForPSOEnhanced(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseCustomSurface, MyRS_Side, P3, TXT_Up)

                ' Set initial surface as global best if found
                If initialSurface IsNot Nothing Then
                    GlobalBestSurface = New ModBorings.SurfaceLine()
                    initialSurface.Copy(initialSurface, GlobalBestSurface)
                    ' The passive initial force uses OptIsLeft as the left flag; the other fixed
                    ' arguments match the active case. This value overwrites the sentinel set just
                    ' above.
                    GlobalBestForce = EvaluatePassiveForce(MyN, DS, tempUserCode, MyB, MySoils, SL, initialSurface, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, OptIsLeft, 0, True, 1 - RC_Side, P3)

                    message = "Initial surface found: Force = " & Math.Round(GlobalBestForce, 4) & DS.ProjectInfo.UnitF
                    Update_TXTbox(TXT_Up, message)
                End If

                ' Initialize swarm with passive force minimization strategy
                If Not InitializePassiveForceSwarm(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, MyScratch, OptRecordScratch, P3, initialSurface) Then
                    message = "Stage " & MyN & ": PSO initialization failed. Aborting calculations."
                    Update_TXTbox(TXT_Up, message)
                    ' Failed swarm initialization returns without refinement or finalization; the
                    ' error path is the same as for the active search.
                    Return
                End If

                message = "Stage " & MyN & ": PSO started with " & MyForcePSOParams.SwarmSize & " particles for minimum passive force"
                Update_TXTbox(TXT_Up, message)

                ' Evaluate initial swarm
                EvaluatePassiveForceSwarm(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, MyScratch, OptRecordScratch, P3)

                ' Update best solutions
                UpdatePassiveForceBestSolutions()

                ' Calculate statistics
                CalculatePassiveForcePSOStatistics()

                ' Main PSO loop
                For iteration As Integer = 1 To MyForcePSOParams.MaxIterations
                    MyForcePSOStats.CurrentIteration = iteration

                    ' Update velocities and positions (except first iteration)
                    If iteration > 1 Then
                        ' Particles move only from iteration 2 onward; iteration 1 re-evaluates
                        ' the initialized swarm.
                        UpdatePassiveForceSwarmVelocitiesAndPositionsConstrained(iteration, Xground, Zground, SL, DS, MyN, P3)
                    End If

                    ' Evaluate swarm particles
                    EvaluatePassiveForceSwarm(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, MyScratch, OptRecordScratch, P3)

                    ' Update best solutions
                    UpdatePassiveForceBestSolutions()

                    ' Calculate iteration statistics
                    CalculatePassiveForcePSOStatistics()

                    ' Update form display periodically
                    If iteration Mod 5 = 0 Or iteration = 1 Then
                        message = "PSO Iter " & iteration & "/" & MyForcePSOParams.MaxIterations &
                             ", Best Force: " & Math.Round(MyForcePSOStats.GlobalBestForce, 4) & DS.ProjectInfo.UnitF &
                             ", Avg Force: " & Math.Round(MyForcePSOStats.AverageForce, 4) & DS.ProjectInfo.UnitF &
                             ", Valid: " & MyForcePSOStats.ValidParticles & "/" & MyForcePSOParams.SwarmSize

                        Update_TXTbox(TXT_Up, message)

                        ' Update display if available
                        If MyFRM IsNot Nothing Then
                            DisplayBestPassiveForceSolution(MyFRM)
                            MyFRM.Refresh()
                        End If
                    End If
                    ' Adapt parameters if enabled
                    If MyForcePSOParams.AdaptiveParameters Then
                        ' Passive adaptation runs on the same schedule as the active one: every
                        ' iteration, when enabled.
                        UpdatePassiveForceAdaptiveParameters(iteration)
                    End If

                    ' Check convergence
                    If CheckPassiveForceConvergence() Then
                        message = "PSO converged at iteration " & iteration
                        Update_TXTbox(TXT_Up, message)
                        Exit For
                    End If

                    ' Diversity maintenance
                    If iteration Mod 10 = 0 Then
                        ' Every tenth iteration, diversity is restored using the stage soil data.
                        MaintainPassiveForceSwarmDiversity(DS, MyN, tempUserCode, MyB, MySoils, P3)
                    End If

                Next

                ' Local refinement phase
                message = "Starting local refinement for passive force optimization..."
                Update_TXTbox(TXT_Up, message)
                ' Refinement runs after the loop, whether it converged or used all its iterations.
                LocalPassiveForceRefinementSearch(MyN, DS, tempUserCode, MyB, MySoils, SL, Windex, UserSoilCase1, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, MyScratch, OptRecordScratch, P3)

                ' Finalize results
                FinalizePassiveForcePSOResults(SF, MyN, DS, SL)

                ' Elapsed time is recorded only when the search finishes without an exception.
                MyForcePSOStats.ElapsedTime = Now - startTime

                message = "PSO Passive Force Search completed. Final Force: " & Math.Round(GlobalBestForce, 4) & DS.ProjectInfo.UnitF & ", Time: " & Math.Round(MyForcePSOStats.ElapsedTime.TotalSeconds, 1) & "s"
                Update_TXTbox(TXT_Up, message)

            Catch ex As Exception
                ' Errors are shown and swallowed, so callers cannot tell this outcome from success
                ' except by the message.
                message = "PSO Passive Force Error: " & ex.Message
                Update_TXTbox(TXT_Up, message)
            End Try

        End Sub

        ' Average horizontal scale of a surface relative to a reference surface (1 when not comparable)
        Private Function CalculateOptimalScale(ByRef targetSurface As ModBorings.SurfaceLine, ByRef referenceSurface As ModBorings.SurfaceLine) As Double
            ' Any exception, such as a malformed point array, gives the neutral scale 1 instead of
            ' an error.
            Try
                ' A missing surface on either side makes the surfaces not comparable, so the scale
                ' is 1.
                If targetSurface Is Nothing OrElse referenceSurface Is Nothing Then
                    Return 1
                End If

                ' Point counts are compared by upper bound; surfaces with different numbers of
                ' points get scale 1.
                Dim nTarget As Integer = targetSurface.PT.GetUpperBound(0)
                Dim nReference As Integer = referenceSurface.PT.GetUpperBound(0)
                If nTarget <> nReference Then
                    Return 1
                End If

                Dim sumRatio As Double = 0
                Dim nValid As Integer = 0
                ' Point 0 is the anchor for both surfaces; each later point contributes its X
                ' offset from that anchor. For example, reference X = 0, 2, 4 and target X = 1, 4,
                ' 7 give ratios 3/2 and 6/4, so the scale is 1.5.
                For i As Integer = 1 To nTarget
                    Dim refDX As Double = referenceSurface.PT(i).X - referenceSurface.PT(0).X
                    Dim targetDX As Double = targetSurface.PT(i).X - targetSurface.PT(0).X
                    ' Reference offsets within 0.001 of zero are skipped to avoid dividing by near
                    ' zero. Abs makes the ratio ignore direction.
                    If Math.Abs(refDX) > 0.001 Then
                        sumRatio += Math.Abs(targetDX / refDX)
                        nValid += 1
                    End If
                Next

                ' If every reference offset was skipped, no ratio exists and the scale falls back
                ' to 1.
                If nValid > 0 Then
                    Return sumRatio / nValid
                End If
                Return 1

            Catch ex As Exception
                Return 1
            End Try
        End Function

        ' Sets the PSO parameters and resets the statistics for earth pressure searches
        Private Sub InitializeEarthPressurePSOParameters()
            ' These values are reset at the start of every search, so earlier adaptive changes to
            ' inertia or coefficients do not carry into the next run.
            With MyForcePSOParams
                ' The swarm has 30 particles when SearchAlgorithm is 2 and 20 for any other value.
                .SwarmSize = If(SearchAlgorithm = 2, 30, 20)
                ' SASpeedMode 1 halves the iteration budget to 50; any other mode uses 100.
                .MaxIterations = If(SASpeedMode = 1, 50, 100)
                .InertiaWeight = 0.9
                .CognitiveCoeff = 2.0
                .SocialCoeff = 2.0
                .VelocityClamp = 0.5
                .ConvergenceThreshold = 0.001
                ' Adaptive updates are always on here, so the main loops call the adaptive
                ' routines every iteration.
                .AdaptiveParameters = True
                .ElitismCount = 3
                .ScaleParticleRatio = 0.3
                .ForceToleranceRatio = 0.002
            End With

            ' Passive searches minimize the force, active searches maximize it
            With MyForcePSOStats
                .CurrentIteration = 0
                ' The start value depends only on whether MyRS_Side is nonzero: nonzero starts at
                ' 10000000 so a smaller passive force replaces it, and zero starts at -10000000 so
                ' a larger active force replaces it.
                .GlobalBestForce = If(MyRS_Side <> 0, 10000000.0, -10000000.0)
                .AverageForce = 0
                .SwarmDiversity = 0
                .ConvergedParticles = 0
                .ValidParticles = 0
                .ElapsedTime = TimeSpan.Zero
                .ForceImprovement = 0
            End With

            ' The class-level best force mirrors the statistics start value until the initial
            ' surface or the swarm replaces it.
            GlobalBestForce = MyForcePSOStats.GlobalBestForce
            ' The best surface is cleared, so a search with no initial surface begins with no best
            ' surface until the swarm supplies one.
            GlobalBestSurface = Nothing
        End Sub

    End Class

End Module
