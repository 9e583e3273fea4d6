' Runs the full calculation of one design section and leaves all results on DS. First it prepares
' the section: linked-section copy, result resets, consistency checks, code transfer and module
' checks. Then it works through labelled passes. Code_Calc_Loop picks the next enabled user code,
' and Itteration_Loop runs one complete analysis: limit-equilibrium stages, nonlinear spring or
' finite element runs, capacities, envelopes, stability and settlements. Itteration_Loop repeats
' for toe-embedment optimization and for each statistical iteration. With several codes, composite
' envelopes are gathered across passes and written back at END_CODE_LOOP, and END_REDESIGN_LOOP
' runs the post-processing. Calculations read HOLD_SOILS1, a working copy of the project soils.
Partial Module MOD_DeepCalculator

    'Public class to organize and promote code calculation behind the scene
    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' P3, DS and the other ByRef arguments are changed in place. DSindex labels messages and
        ''' is removed from ToBeCalculatedDS at the end. CheckNonHelicalEnvelopes turns on
        ''' CalculateNonHelicalPileEnvelopes. AskOptimizationFailed decides whether a failed toe
        ''' search shows a message box. The module checks return through Exit Sub without reaching
        ''' Exit_Calculation_Routine, so on those paths DSindex stays in ToBeCalculatedDS.
        ''' </summary>
        Public Shared Sub CalculateALLnew(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef DS As MOD_DesignSection.DesignSection, ByRef TXT_Up As TextBox, ByRef TXT_Msg As TextBox, ByRef DSindex As Integer, ByRef PBAR As ProgressBar, ByRef PBARbase As Integer,
                               ByRef MyFRM As FormMainNew, ByVal CheckNonHelicalEnvelopes As Boolean, Optional ByVal AskOptimizationFailed As Boolean = True, Optional PerformSoilParameterCalibration As Boolean = False)

            ' Loop indices i, j, k, l and s are shared by many separate loops below, so each loop
            ' reassigns them from its own start value.
            Dim i, j As Integer, k As Integer, l As Integer, s As Integer, dum As String, dum2 As String

            Dim minustr, bltr As String, k1 As Integer
            Dim NFLOW As Boolean

            Dim ITTERATION As Integer

            Dim maxcode, l_code_num As Integer, ENVINDEX As Integer
            Dim ENVAUTO As Boolean, ENV_msg As String
            ' TEMPORARY_BORING is a copy of the section's boring, taken before any changes.
            ' Support-element capacities, the flow net, slope checks and tip resistances receive
            ' it, while the stage routines receive P3.Borings(DS.BoringIndex) directly.
            Dim TEMPORARY_BORING As MOD_BoringClass.Boring = New MOD_BoringClass.Boring(False, False)

            Dim FM_WARNING_MSG, ABT_WARNING_MSG, GRV_WARNING_MSG, QUAY_WARNING_MSG, MSER_WARNING_MSG As String
            Dim CHK_SE As Boolean
            Dim NoFM_run As Boolean, NoABT_run As Boolean, NoGRV_run As Boolean, NoQUAY_run As Boolean, NoExtrusion_run As Boolean, NoMSER As Boolean

            Dim OTHER_CODE_INCLUDED() As Integer, ZElement() As Integer
            Dim SupportCalcStep1(,), SupportCalcStep2(,), T(,), Shr(,), TBOLTS(,), CFS_P(,) As Double
            Dim WNAV(,), BMENV(,), SHRENV(,), DISPL(,), WNAV2(,), BMENV2(,), SHRENV2(,), DISPL2(,) As Double
            Dim SpringStrength(), SpringStrength2(), WNAVP(), BMENVp(), ABENV(), ABENVp(), WNAVP2(), BMENVp2(), ABENV2(), ABENVp2() As Double

            'Generates a temporary boring used for all calculations
            P3.Borings(DS.BoringIndex).CopyTo(TEMPORARY_BORING, False, False)
            ' The Auto_SoilKP_Caquot flag is cleared at the start of every section run, so no
            ' setting from a previous section carries over.
            Auto_SoilKP_Caquot = False

            ' Elevations are rounded here with argument 3, before any wall geometry, water or
            ' supports are built from them.
            DS.RoundDesignSectionElevations(3, P3)
            Wall.PerformGFRPconsistencyChecks(P3.WallSections)

            Dim TEMPORARY_DEEP_RED As MOD_Redesign.DEEP_Redesign

            ' Any exception raised while linking or examining dimensions is swallowed, and the
            ' calculation goes on with the section as it stands.
            Try
                If DS.LinkToDesignSection Then
                    ' Copying runs only when the link points at another section. A section linked
                    ' to its own index skips both the copy and
                    ' ExamineWallBottomAndModelDimensions.
                    If DS.LinkIndex <> DSindex Then
                        'Make sure that current DS and calculations are not performed on linked file and that the current DS should be calculated
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG("Design section " & DSindex & " Is linked To design section " & DS.LinkIndex & ". Copy dimensions And settings To currend DS (Not design approaches).")
                        End If
                        ' Loads are deleted during the copy unless the analysis type is kept
                        ' unlinked, so DeleteAllLoads is always the inverse of
                        ' DoNotLinkAnalysisType.
                        Dim DeleteAllLoads As Boolean = True
                        If DS.DoNotLinkAnalysisType Then DeleteAllLoads = False
                        P3.DesignSections(DS.LinkIndex).Copy_DesignSection(DS, True, True, True, True,
                        True, True, False, False, False, False, DS.DoNotLinkAnalysisType, DeleteAllLoads, True, P3)
                        ' The copy can change wall and model dimensions, so the wall bottom and
                        ' model extents are examined again afterwards.
                        DS.ExamineWallBottomAndModelDimensions(P3)
                    End If
                Else
                    DS.ExamineWallBottomAndModelDimensions(P3)
                End If
            Catch ex As Exception
            End Try

            '*------------------------------------------
            ' Call All Code Setting Transfer Routines to ensure proper coding of elements in design section
            '*-----------------------------------------
            DS.UnsatResults = New Collections.Generic.List(Of MOD_UnsaturatedAnalysisSettings.UnsaturatedResults)  'Make sure that no earlier results remain that have not been started

            ' Water settings are checked and flood elevations set before any stage uses water
            ' levels.
            DS.PassWaterUseCustomConsistencyChecks()
            DS.SetWaterElevationsForFloods()

            ' Settlement results from an earlier run are replaced with an empty list, so results
            ' from a previous calculation are not mixed into the new one.
            DS.FemSurfaceSettlementResults = New List(Of MOD_TunnelSettlementCalcs.TunnelSettlementResults2D)
            DS.SetGlobalXYcoordinatesForAllWalls(P3)    'Pass XY coordinates to each wall for 3D calculations if needed


            DS.ApplyOnlyLEM()

            DS.PassWallInstanceToResultsAllWalls(P3)

            DS.ResetOtherResults()

            'Proactively write FE commands to be all correct - change strut model to tie-back model for analysis
            DS.SupportElementConsistencyCheck()
            'Reset all MSE fs results
            DS.ResetMSEFS()

            ' Envelopes for non-helical piles are computed up front, only when the caller asks for
            ' them.
            If CheckNonHelicalEnvelopes Then CalculateNonHelicalPileEnvelopes(DS, P3)

            DeepCommandCenter.Apply_AASHTO17_GSBTW2_WallFriction(DS, True)

            ' Each No*_run flag becomes True when its Check routine returns True. The flags are
            ' only acted on after the preparation steps below, where each one shows a message and
            ' leaves the Sub.
            NoFM_run = False
            If DeepCalculator.CheckFM(DS) Then NoFM_run = True
            NoABT_run = False
            If DeepCalculator.CheckABT(DS) Then NoABT_run = True
            NoGRV_run = False
            If DeepCalculator.CheckGRV(DS) Then NoGRV_run = True
            NoQUAY_run = False
            If DeepCalculator.CheckQuayModule(DS) Then NoQUAY_run = True

            NoExtrusion_run = False
            If DeepCalculator.CheckEXTR(DS, P3) Then NoExtrusion_run = True
            NoMSER = False
            If DeepCalculator.CheckMSER(DS) Then NoMSER = True


            'CALCULATE ZERO STAGE FOR SAME SURFACE CONDITIONS

            If DS.ExamineSameSurfaceZeroStage(ENV_msg) Then
                ' ExamineSameSurfaceZeroStage fills ENV_msg. When it reports a problem, the
                ' section name is added between two localized strings, the box is shown unless
                ' messages are suppressed, and the jump still reaches the ToBeCalculatedDS
                ' removal.
                ENV_msg = ENV_msg & lstr(5260) & DS.Name & lstr(5261)
                If Not IgnoreCalcMessages Then MsgBox(ENV_msg, MsgBoxStyle.OkOnly, lstr(5262))
                GoTo Exit_Calculation_Routine
            End If

            '*------------------------------------------
            ' Error messages for missing modules
            '*------------------------------------------
            FM_WARNING_MSG = "Finite element analysis module not enabled. Please contact ZalreRel LLC to purchase module"
            ' These messages are used by the module checks further down, where each check is
            ' followed by Exit Sub.
            ABT_WARNING_MSG = "Pile abutment analysis module not enabled. Please contact ZalreRel LLC to purchase."
            GRV_WARNING_MSG = "Gravity wall analysis module not enabled. Please contact ZalreRel LLC to purchase."
            QUAY_WARNING_MSG = "HoloDeepEX module required to consider extruded structures from Google. Please contact ZalreRel LLC to purchase."
            MSER_WARNING_MSG = "MSE walls and reinforcements module not enabled. Please contact ZalreRel LLC to purchase module"


            'Set flag matrix to force lem to be calculated before FEM
            PAR_EnableLEMiRequired(DS)

            'Restores previously set concrete material parameters and themoisture adjustment factors
            PassAllConcreteMaterialParameters(P3.Concrete, P3.GeneralInfo)

            'Transfer activations of each walls and supports into the respective results
            DS.SetStageWallActivations()
            ' Intermediate slope surfaces from an earlier run are erased before stage activations
            ' and custom water surfaces are processed.
            EraseIntermediateSlopeSurfaces(DS)
            Pass_LininingBooleansOnModeL(DS)
            'Perform logic for custom water surface instances
            DS.ExamineCustomSurfaceWaterSettings(dum)

            'Perform wall element adjustment and transfer logic
            '-----------------------------------------------------
            WallElementsIntegrityCheck(DS, dum, P3)

            '*------------------------------------------
            ' Transfer Code settings to wall and pile elements
            '*------------------------------------------

            DS.ExamineCodeCompatibility()
            ' These code-transfer steps run before any stage is calculated, so that every wall and
            ' pile element carries the active code settings.
            DS.PassDeadmanImpactFactorsToBothWalls()
            ResetXMLcalcsForDS(DS)
            ActivePassiveAutoSearchResetCalc(DS)
            DS.PassRTwallTypeFromSections(P3)
            '*------------------------------------------
            ' End of Code transfer routines
            '*------------------------------------------

            DS.SetWaleSupportSpacingToOne()
            ' Soil zones and stone columns are discretized before wall elevations are built in
            ' Itteration_Loop, which reads them.
            DS.SetSoilZoneSettings()            'Assign any soil zones to interior walls of the model
            DS.SetStoneColumnSettings()         'Discretize stone columns
            SoilZone.FixMatchingPoints(DS.SoilZones)     'Add in logic for matched points


            ' Without walls, SetNoWallModel is applied and every wall becomes a placeholder 0.5
            ' long with 4 elements. That gives elements 0.125 long, so the stage routines still
            ' have a mesh to work on.
            If DS.DontUseWalls Then
                DeepCommandCenters.SetNoWallModel(DS, True, P3)
                For l = 0 To DS.GetNumberOfWalls
                    DS.Staging(l).MyWall.L = 0.5
                    DS.Staging(l).MyWall.Nd = 4
                Next
            End If


            ' Support results are sized here with False. After wall elevations exist, they are
            ' sized again at end_update_wall with True.
            REDIM_Support_Results(DS.GetNumberOfStages, DS.Supports, False, P3.Slabs, P3.GeneralInfo)
            CheckAnalysisStabilityWarning502() 'Sound warning in case of old active pressure codes in EC-7 US specific implementation

            ' A spring analysis with NL_ANALYSIS_TYPE 1 also switches on the conventional
            ' analysis, so both the limit-equilibrium stage loop and the spring steps run.
            If DS.UseSprings AndAlso DS.NL_ANALYSIS_TYPE = 1 Then DS.UseConventional = True

            '-----------------------------------------------------
            '   START LEM
            '-----------------------------------------------------
            bltr = vbTab
            ' bltr (one tab) and minustr (two tabs) are indentation prefixes handed to the
            ' reporting routines.
            minustr = vbTab & vbTab

            ' The section's STRmax is cleared, so values from earlier runs cannot carry into this
            ' one.
            DS.STRmax = 0.0#

            ' The module checks run in a fixed order. The first missing module shows its box and
            ' ends the Sub with nothing calculated and DSindex still pending.
            If NoFM_run Then
                MsgBox(FM_WARNING_MSG, MsgBoxStyle.OkOnly, MyProgName & ":  FEM Module not enabled")
                Exit Sub
            End If

            If NoABT_run Then
                MsgBox(ABT_WARNING_MSG, MsgBoxStyle.OkOnly, MyProgName & ":  Abutment Module not enabled")
                Exit Sub
            End If

            If NoGRV_run Then
                MsgBox(GRV_WARNING_MSG, MsgBoxStyle.OkOnly, MyProgName & ":  Gravity Wall Module not enabled")
                Exit Sub
            End If

            If NoQUAY_run Then
                MsgBox(GRV_WARNING_MSG, MsgBoxStyle.OkOnly, MyProgName & ":  Marine-Quay Wall Module note enabled")
                Exit Sub
            End If

            If NoExtrusion_run Then
                MsgBox(QUAY_WARNING_MSG, MsgBoxStyle.OkOnly, MyProgName & ":  HoloDeepEX Module note enabled")
                Exit Sub
            End If

            If NoMSER Then
                MsgBox(MSER_WARNING_MSG, MsgBoxStyle.OkOnly, MyProgName & ":  MSE-Walls and Quay Walls Module note enabled")
                Exit Sub
            End If


            ' l_code_num starts at 1 and is raised once toe optimization has run, which limits
            ' that optimization to the first pass of this call.
            maxcode = DS.GetNumberOfStages()
            l_code_num = 1
            ' The section's current redesign settings are kept in TEMPORARY_DEEP_RED, which is
            ' handed to PerformAutoDesignLEM.
            TEMPORARY_DEEP_RED = DS.DEEP_RED
            ' ENVINDEX counts statistical passes. ENVAUTO switches on once the counter reaches
            ' STAT_nITER, which turns off soil sampling and statistics recording.
            ENVINDEX = 0

            ENVAUTO = False
            ' Each wall's element count is stored before any pass. It is restored at the start of
            ' each statistical pass and before the next code pass in spring analyses, because
            ' those passes change Nd.
            Dim REFERENCE_BETA_RAKER As New List(Of Integer)

            ' MAX_S, the last stage index, is passed to every wall-capacity calculation. MAX_SUPP
            ' is the last support index used to size the support envelope arrays.
            Dim MAX_S As Integer = DS.GetNumberOfStages(), MAX_SUPP As Integer

            ' Pre-analysis warnings must appear only once, but Itteration_Loop can run many times.
            ' This flag makes PerformPreWarningTests run on the first pass only.
            Dim FIRST_PASS_Surch As Boolean = False



            ' CODENUMBER1 holds the user code index for the current pass and stays 0 when multiple
            ' codes are off. In that case TEMPSOILCODE1 keeps the reset values for every pass.
            Dim CODENUMBER1 As Integer = 0
            Dim TEMPSOILCODE1 As New General_SoilCode
            Reset_SoilCode(TEMPSOILCODE1)

            WallElementClassicalWarning(DS)

            'Pass multiple code settings into all stages
            PassZeroStageMultipleCodeSettingsToAllStages(DS)
            DS.PassToDS_WallSec_Mat(P3.Steel, P3.RebarSteel, P3.Concrete, P3)

            ' Error dialogs from the axisymmetric property check are suppressed when the program
            ' runs in silent mode.
            Dim ERROR_MESSAGE_TF As Boolean = True

            If RunInSilentMode Then ERROR_MESSAGE_TF = False    'No error messages to be sent when no alert system is enabled
            ' The whole analysis body runs only when CheckAxisymWallProp returns False or hoop
            ' action is ignored. Otherwise control falls straight to Exit_Calculation_Routine with
            ' no results.
            If Not DS.CheckAxisymWallProp(ERROR_MESSAGE_TF, P3) OrElse DS.IgnoreWallHoopAction Then

                ' Tiebacks are auto-sized only when a method is chosen (index 0 or above) and the
                ' section is not linked, because a linked section takes its supports from its
                ' source.
                If DS.AutoTiebackMethod >= 0 And Not DS.LinkToDesignSection Then
                    DS.AutoSizeTiebackSupports(P3.Soils, P3.Borings(DS.BoringIndex), DS.AutoTiebackMethod, DS.UseCustomLineMode, P3)
                End If

                'Store and move any multi-code data
                DS.PassUserCodeSelectionsToAllStages()


                '*---------------------------------
                'reDIM right wall design criteria for MSE wall
                '*---------------------------------
                If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
                    ' With a right wall, the required-wall arrays get one slot per wall index,
                    ' matching the per-wall DET_ReqWall loop at the end. Otherwise a single slot
                    ' is kept for wall 0.
                    Dim rwall_index As Integer = DS.GetNumberOfWalls
                    ReDim DS.ReqWall_IsDetermined(rwall_index)
                    ReDim DS.ReqWall(rwall_index)
                    DS.ReqWall_IsDetermined(rwall_index) = False
                    DS.ReqWall_IsDetermined(rwall_index) = False
                Else
                    ReDim DS.ReqWall_IsDetermined(0)
                    ReDim DS.ReqWall(0)
                    DS.ReqWall_IsDetermined(0) = False
                End If

                ' The clay limit on the boring's soils is applied only when soil springs are used.
                If DS.UseSprings Then PARATIE_CLAY_FcvFpeakLimit(P3.Borings(DS.BoringIndex), P3.Soils)

                Dim CHK_CODE As Integer = 0


                ' Any positive result from the version-limitation check stops the calculation
                ' before soils are copied. DSindex is still removed from the pending list.
                CHK_CODE = ExamineVersionLimitations(DS, TXT_Msg, P3)
                If CHK_CODE > 0 Then
                    GoTo Exit_Calculation_Routine  'exit if there are unsatisfied warnings
                End If

                'MAKE A COPY OF ALL THE SOILS IN THE ORIGINAL FILE SO IT CAN BE RESTORED LATER
                Dim HOLD_PRJI1 As ProjectInformation = DS.ProjectInfo
                Dim HOLD_SOILS1 As New Collections.Generic.List(Of MODsoils.Soil)

                ' One new Soil is created per project soil and filled with CopyTo, so
                ' HOLD_SOILS1(i) always lines up with P3.Soils(i). Statistical sampling and all
                ' stage calculations then work on this copy.
                For i = 0 To P3.Soils.Count - 1
                    HOLD_SOILS1.Add(New MODsoils.Soil(False))
                    P3.Soils(i).CopyTo(HOLD_SOILS1(i), False, False)
                Next

                'Transfer nail codes
                SoilNails_SetElementsAll(DS)
                SoilNailsFacing_ResetResults(DS)
                ' Nail facing capacities are calculated once here, before any pass, after nail
                ' element settings are transferred and facing results reset.
                SoilNailFacings_CalculateCapacities(DS, DSindex, P3)

                ' Statistics storage is sized for iterations 0 to STAT_nITER - 1. For example,
                ' STAT_nITER = 10 gives lastitter = 9.
                Dim lastitter As Integer = DS.STAT_nITER - 1

                For j = 0 To DS.GetNumberOfWalls
                    SetUP_AllStageStatistics(DS.Staging(j).S, lastitter, DS.Supports, DS.STAT_Use)
                    ' The element count stored here is the value restored at each statistical pass
                    ' and before each new code pass in spring analyses.
                    REFERENCE_BETA_RAKER.Add(DS.Staging(j).MyWall.Nd)
                Next
                ' CODENUMBER counts completed code passes and starts at -1, meaning none yet.
                ' FIRST_PASS turns on composite envelopes, and becomes True only when more than
                ' one code is enabled.
                Dim CODENUMBER As Integer = -1, CODE_LIST_TEMP As New Collections.Generic.List(Of Integer), FIRST_PASS As Boolean = False

                ' OTHER_CODE_INCLUDED has one entry per stage (0 to the last stage), and every
                ' entry starts at -1.
                ReDim OTHER_CODE_INCLUDED(DS.GetNumberOfStages)

                For j = 0 To OTHER_CODE_INCLUDED.GetUpperBound(0)
                    OTHER_CODE_INCLUDED(j) = -1
                Next

                CHK_CODE = 0
                ' Counts enabled codes and records their user code indices in order. For example,
                ' if MultCode entries 0 and 2 have UseCode set with UserCodeIndex 4 and 7, then
                ' CHK_CODE = 2, CODE_LIST_TEMP = {4, 7} and FIRST_PASS = True.
                If DS.Staging(0).S(0).UseMultipleCodes Then
                    'Finds the total number of enabled codes for current case
                    For j = 0 To DS.Staging(0).S(0).MultCode.Count - 1
                        If DS.Staging(0).S(0).MultCode(j).UseCode Then
                            CHK_CODE += 1
                            CODE_LIST_TEMP.Add(DS.Staging(0).S(0).MultCode(j).UserCodeIndex)
                        End If
                    Next
                    For j = (UserSoilCodes.Count - 1) To 0 Step -1 'make sure code is reset
                        DS.Staging(0).S(0).Mult_Codes(j)
                    Next
                    If CHK_CODE > 1 Then FIRST_PASS = True


                    'Update any dimension variable to add in all the additional code spaces
                    Try
                        ' The support envelope arrays are sized supports by stages.
                        ' Calculate_RsupportMaxMin fills them across code passes, and
                        ' Copy_EnvelopesToSupportReactions reads them at END_CODE_LOOP. Any sizing
                        ' error is swallowed.
                        MAX_SUPP = DS.Supports.Count - 1
                        ReDim Preserve SupportCalcStep1(MAX_SUPP, DS.GetNumberOfStages)
                        ReDim Preserve SupportCalcStep2(MAX_SUPP, DS.GetNumberOfStages)
                        ReDim Preserve T(MAX_SUPP, DS.GetNumberOfStages)
                        ReDim Preserve Shr(MAX_SUPP, DS.GetNumberOfStages)
                        ReDim Preserve TBOLTS(MAX_SUPP, DS.GetNumberOfStages)
                        ReDim Preserve CFS_P(MAX_SUPP, DS.GetNumberOfStages)
                    Catch ex As Exception

                    End Try
                End If

' Reached once before the first pass and again from the end of each finished code pass, to select
' the next code.
Code_Calc_Loop:


                'Start calculation by placing each code in order


                If DS.Staging(0).S(0).UseMultipleCodes Then
                    ' Takes the next code in CODE_LIST_TEMP after the CODENUMBER + 1 already run.
                    ' CODENUMBER1 holds the user code index, while CODENUMBER counts passes. When
                    ' no flag is set, control goes straight to END_REDESIGN_LOOP and no composite
                    ' envelopes are built.
                    For Each j In CODE_LIST_TEMP
                        ' A code is taken only if Mult_Codes reports it and its position in the
                        ' list is past the last one run. With {4, 7}, the first entry gives
                        ' CODENUMBER 0 and CODENUMBER1 4; the next return skips 4 (position 0 is
                        ' not above 0) and takes 7, giving CODENUMBER 1.
                        If DS.Staging(0).S(0).Mult_Codes(j) AndAlso CODE_LIST_TEMP.IndexOf(j) > CODENUMBER Then
                            ' The selected code's first set and consequence factors are cloned
                            ' into TEMPSOILCODE1, so this pass uses that code without writing into
                            ' UserSoilCodes.
                            TEMPSOILCODE1.S(0) = UserSoilCodes(j).S(0).Clone()
                            TEMPSOILCODE1.ConsequenceFactors = ConsequenceFactor.CloneList(UserSoilCodes(j).ConsequenceFactors)
                            CODENUMBER += 1
                            CODENUMBER1 = j
                            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    1.1.A. User defined code applied For this design section, number " & CODENUMBER1 & ", name: " & TEMPSOILCODE1.Name)
                            GoTo Itteration_Loop
                        End If
                    Next
                    ' Once no enabled code is left, the composite step is skipped and control goes
                    ' straight to the post-processing at END_REDESIGN_LOOP.
                    GoTo END_REDESIGN_LOOP
                End If

' Entered on the first pass, after each code selection, after toe optimization, and for every
' statistical iteration. Everything down to the statistics check is therefore recalculated each
' time.
Itteration_Loop:
                ' Rebuilt on every pass, so entries set during an earlier pass return to -1.
                ReDim OTHER_CODE_INCLUDED(DS.GetNumberOfStages)

                For j = 0 To OTHER_CODE_INCLUDED.GetUpperBound(0)
                    OTHER_CODE_INCLUDED(j) = -1
                Next

                Try
                    ' Every support is marked as not a pile at the start of each pass. Any error
                    ' while doing so is ignored.
                    For j = 0 To DS.Supports.Count - 1
                        DS.Supports(j).IsPile = False
                    Next
                Catch ex As Exception
                End Try

                ' Statistical passes, other than the automatic ones, sample the soils through
                ' SOIL_AllSoilsStatistical. Automatic passes instead copy the unchanged project
                ' soils into HOLD_SOILS1, so the final runs use the project soil values.
                If DS.STAT_Use And ENVAUTO = False Then SOIL_AllSoilsStatistical(P3.Soils, HOLD_SOILS1, 0)
                If ENVAUTO Then
                    For k = 0 To P3.Soils.Count - 1
                        P3.Soils(k).CopyTo(HOLD_SOILS1(k), False, False)
                    Next
                End If

                If DS.STAT_Use Then

                    ' Each statistical pass restores the stored element counts, because the spring
                    ' resizing below and the envelope trimming after STATISTICEND change Nd.
                    For j = 0 To DS.GetNumberOfWalls
                        DS.Staging(j).MyWall.Nd = REFERENCE_BETA_RAKER(j)
                    Next

                    Try
                        Calc_Message = "Statistical Analysis:" & vbCrLf
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG(Calc_Message)
                        ' The second message repeats the header with the current ENVINDEX
                        ' appended, so the box shows which statistical iteration is running.
                        Calc_Message = Calc_Message & "Iteration " & ENVINDEX
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG(Calc_Message)
                    Catch ex As Exception
                    End Try

                End If
                '*------------------------


                Dim MAX_DZ As Integer = 0, WALL_DZ_MIN As Double = DS.PARATIE_Mesh


                ' When wall 0 has no elements, it gets 100, and the target element length becomes
                ' L / 100. For example, L = 20 gives 0.2. Otherwise the target length is the
                ' section mesh size.
                If DS.Staging(0).MyWall.Nd <= 0 Then
                    DS.Staging(0).MyWall.Nd = 100
                    WALL_DZ_MIN = DS.Staging(0).MyWall.L / DS.Staging(0).MyWall.Nd
                End If

                If DS.UseSprings Then
                    For s = 0 To DS.GetNumberOfWalls
                        ' In spring analyses, every wall is remeshed to L divided by the target
                        ' length, rounded by CInt. For example, L = 15.3 with a mesh of 0.5 gives
                        ' 30.6, which rounds to 31 elements.
                        DS.Staging(s).MyWall.Nd = CInt(DS.Staging(s).MyWall.L / WALL_DZ_MIN)
                    Next
                End If

                'SAVE ANY WALL ELEMENTS FOR CONVENTIONAL ANALYSIS THAT INCLUDES ANY REINFORCED ELEMENTS
                ReDim ZElement(DS.GetNumberOfWalls)
                ' For conventional analyses without springs, each wall's element count is saved.
                ' After post-processing it is written back to walls that use UseRT_Wall.
                If DS.UseConventional And Not DS.UseSprings Then
                    For s = 0 To DS.GetNumberOfWalls
                        ZElement(s) = DS.Staging(s).MyWall.Nd
                    Next
                End If

                ' Wall elements are reset before elevations are rebuilt, because a previous pass
                ' may have changed them.
                If DS.UseConventional Then ResetWallElements(DS)

                For j = 0 To DS.GetNumberOfWalls()
                    ' Each wall's elevations are rebuilt and its result arrays resized to the
                    ' stage count, because Nd or embedment may have changed since the last pass.
                    ' The slave spacing is then cleared so it is rebuilt later.
                    SetUpWallElevationsNew(DS.Supports, DS.Staging(j), P3.Borings(DS.BoringIndex), DS, j, True, P3)
                    'Extend all elevations into the results in case nd has changed
                    RedimensionWallParameters(DS.Staging(j).Wres, DS.GetNumberOfStages, DS, True, j, j, DS.Staging(j).MyWall, P3)
                    DS.Staging(j).Wres.dxSlave = Nothing
                    Try
                        If Not DS.WallElements Is Nothing Then DS.WallElements(0).SetElevationsAllElements(DS, j)
                    Catch ex As Exception
                    End Try
                Next

                Try
                    Set_GroundWaterEL(DS.Staging(0).Water, 1, DS.Nstages, DS, 0)
                Catch ex As Exception
                    'MERELY TRYING TO ADJUST GROUND WATER IN CASE IT HAS CHANGED: THERE ARE OTHER LOGIC STEPS THAT HAVE ALREADY BEEN INCLUDED IN THE CALCULATIONS WHICH HAVE ALREADY BEEN CALCULATED CORRECTLY AND CHANGING THEM WILL ONLY GENERATE ERRORS.
                End Try

                If DS.UseConventional Then


                    'A few commands added to to run FEM preceeding LEM calculation
                    'Must only be a groundflow pressure calculation - otherwise it would conflict with
                    'other commands that include FEM

                    If Not DS.UseFE Then
                        ' When the finite element analysis is off, the first stage with water mode
                        ' 7 triggers one groundflow-only finite element run. Exit For stops it
                        ' from repeating for later stages with the same mode.
                        For k = 0 To DS.Staging(0).S.Count - 1
                            If DS.Staging(0).S(k).Water.Mode = 7 Then
                                DS.PerformFEMonlygroundflow(DSindex, DS, HOLD_SOILS1, MyScratch)
                                Exit For
                            End If
                        Next
                    End If

                    ' Water pressures and vertical stresses for every stage are built for wall 0
                    ' only. MAX_DZ starts at 0 for this call.
                    CalculateLEM_WaterPressuresAndVerticalStressesAllStages(DS.Staging(0).Wres, DS, DS.Staging(0).S, DS.Staging(0).Water, P3.Borings(DS.BoringIndex), HOLD_SOILS1, TEMPSOILCODE1, DS.UseCustomLineMode, MAX_DZ, HOLD_PRJI1, DS.Staging(0).MyWall, MyScratch, P3)
                End If

                'Perform calculation of soil springs
                SetUp_SoilSpringStrengthsDeepEX(P3.Borings(DS.BoringIndex), DS.Staging(0).Wres, DS.Staging(0).S, DS.Staging(0).Water, HOLD_SOILS1, TEMPSOILCODE1, DS, True, 0, DS.UseCustomLineMode, True, DS.Staging(0).MyWall, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)

                ' For UseRT_Wall walls, soil pressures are placed only in stages where the base
                ' wall is active.
                If DS.Staging(0).MyWall.UseRT_Wall Then
                    For k = 0 To DS.GetNumberOfStages()
                        If DS.Staging(0).S(k).BaseWallIsActive Then
                            Place_RT_Wal_SoilP(k, P3.Borings(DS.BoringIndex), DS.Staging(0).S(k), DS.Staging(0).MyWall, DS.Staging(0).RT_Wal, HOLD_SOILS1, TEMPSOILCODE1, DS.ProjectInfo.UnitSystem, DS, DS.UseCustomLineMode, P3)
                        End If
                    Next
                End If

                'Performs all the soil property change commands on the wall springs
                Try
                    ' With no soil-change commands the update is skipped. Only wall 0's springs
                    ' are changed here, and any error is ignored.
                    If DS.Soil_Changes.Count = 0 Then GoTo end_update_wall

                    If DS.Soil_Changes.Count - 1 >= 0 Then
                        Calc_Message = "Updating Wall 0 change soil property commands"
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    " & Calc_Message)
                        MODIFY_WALLsprings_Change(0, DS.Staging(0).Wres, DS.Soil_Changes, DS.Staging(0).S, DS.ProjectInfo.UnitSystem, HOLD_SOILS1, DS.ProjectInfo, P3.Soils)
                    End If

                Catch ex As Exception

                End Try
end_update_wall:

                ' Support results are sized again, now with True, after wall elevations exist.
                ' Support wall indices are then checked against the current number of walls.
                REDIM_Support_Results(DS.GetNumberOfStages, DS.Supports, True, P3.Slabs, P3.GeneralInfo)
                Check_Support_WallIndexes(DS.Supports, DS.GetNumberOfWalls)

                'Perform reset of LEM springs because they were lost in transition from REDIM_WALL_SIZE and CASE_REDIM
                SetUp_SoilSprings_AtRest(0, DS.Staging(0).Wres)
                ' The limit-equilibrium springs of wall 0 are rebuilt at rest and reset, because
                ' resizing the results above leaves them unset.
                Reset_SoilSprings(0, DS.Staging(0).Wres)
                ' Line loads and surcharges are assigned to walls before any stage is loaded,
                ' taking the right wall into account.
                LineLoad_WallIndexes(DS.LineLoads, DS, DS.UseRightWall)
                Surcharge_WallIndexes(DS.Surcharges, DS, DS.UseRightWall)

                Try
                    If Not P3.UniformAreaSurcharges Is Nothing Then P3.UniformAreaSurcharges(0).PlaceWallIndexes(P3.UniformAreaSurcharges, DS)
                Catch ex As Exception
                End Try

                '*----------------------------------
                'Perform tests and create message boxes for any warning calculations
                Try
                    ' Pre-analysis warnings run only on the first pass, whatever the number of
                    ' codes or iterations.
                    If Not FIRST_PASS_Surch Then
                        FIRST_PASS_Surch = True
                        PerformPreWarningTests(DS, MOD_Warnings.StandardWarnings, DSindex, True, P3)
                    End If
                Catch ex As Exception
                End Try

                ' Soil reinforcement elements receive the code of the current pass, identified by
                ' both TEMPSOILCODE1 and CODENUMBER1.
                SoilrEINF_SetElementsAll(DS, TEMPSOILCODE1, CODENUMBER1, P3)

                ' The global thrust mode and Ka/Kp methods are applied to the section before the
                ' stage calculations use them.
                ThrustMode_ApplySettingsToDS(DS, ThrustModeAuto, ThrustUserMode, Global_KaMethod, Global_KpMethod, False, 0)

                DS.SetInclinedWallAngles()

                'Code incorporates calls to other controls to analyze footings with piles below them.
                AnalyzeAllFootingsWithPiles(DS, DSindex, P3.Footings, HOLD_SOILS1, P3)

                ITTERATION = 0  'Initialize and deal with multiple stages - in the LEM calculations, the number of soik springs change from stage to stage.

                ' Runs the stages of wall 0 only; the other walls are analyzed after this loop. In
                ' a multi-code pass, each stage marks the current code as included: 0.0 for
                ' springs (checked first, so spring plus conventional also gets 0.0) or -1.0 for a
                ' purely conventional analysis.
                For s = 0 To DS.GetNumberOfStages
                    DS.Staging(0).Wres.RES.x = DS.MyWall(0).X

                    If DS.UseConventional Then

                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    2.1.A." & s & " CONVENTIONAL ANALYSIS FOR LEFT WALL (stage " & s & ") .", s, P3)

                        ' The flag is cleared before each stage is calculated. The nonlinear
                        ' summary later reports a stage as not converged whenever this flag is
                        ' still False.
                        DS.Staging(0).S(s).SpringIsCalculated = False

                        'CALCULATE LOADS AND SPRINGS
                        CalculateStage(s, DS.Staging(0).Wres, DS.Staging(0).S(s), DS.Supports, DS.Water(0, s), P3.Borings(DS.BoringIndex), HOLD_PRJI1, ITTERATION, HOLD_SOILS1, TEMPSOILCODE1, DS, TXT_Up, -1, DSindex, TXT_Msg, PBAR, PBARbase, DS.UseCustomLineMode, MyFRM, False, DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(0).MyWall, DS.GetWallSection(0, P3), MyScratch, P3)
                    End If

                    If DS.Staging(0).S(s).UseMultipleCodes Then
                        If DS.UseSprings Then
                            DS.Staging(0).S(s).Mult_CodesIsIncludedSet(CODENUMBER1, 0.0#)
                        ElseIf DS.UseConventional Then
                            DS.Staging(0).S(s).Mult_CodesIsIncludedSet(CODENUMBER1, -1.0#)
                        End If
                    End If
                Next

                Dim EL As Collections.Generic.List(Of Integer)
                ' The wall order from top to lowest elevation is passed to the impact-stress
                ' calculation between walls.
                EL = DS.WallListFromTopToLowEL()

                ' Walls 1 and up are analyzed one at a time after wall 0's stages, each with the
                ' same soils and code as this pass.
                For j = 1 To DS.GetNumberOfWalls
                    DS.Staging(j).Wres.RES.x = DS.MyWall(j).X
                    'Calculate response of wall j
                    AnalyzeLEMspecificWall(DS, j, HOLD_SOILS1, TEMPSOILCODE1, CODENUMBER1, DSindex, HOLD_PRJI1, TXT_Up, TXT_Msg, PBAR, PBARbase, MyFRM, MyScratch, P3)
                Next

                If DS.UseConventional Then

                    ' Impact stresses between walls are calculated only when the section has more
                    ' than one wall.
                    If DS.GetNumberOfWalls() > 0 Then


                        Try
                            CalculateImpactStresses(CODENUMBER1, DS.Supports, HOLD_SOILS1, HOLD_PRJI1, TEMPSOILCODE1, DS, TXT_Up,
                                              OTHER_CODE_INCLUDED, DSindex, TXT_Msg,
                                              PBAR, PBARbase, DS.UseCustomLineMode, minustr, MyFRM, True, DS.OptUseDistributionSurchargeApproachLEM, EL, MyScratch, P3)
                        Catch ex As Exception
                            'Provides a temporary pass to allow for implementation of mixed PA and newer LRFD codes in the same file.
                        End Try

                    End If

                    If DS.UseConventional Then

                        ' Final support reactions are placed over all stages before the
                        ' out-of-plane adjustment and the steel checks use them.
                        Place_SupportReactions_FINAL(DS.Supports, DS.GetNumberOfStages)

                        Dim STEEL_WARNING_MSG As Boolean = False

                        If DS.ShapeType = 3 Then    'Perform out of plane truss adjustments
                            Dim ASC As New Support_New
                            ASC.AdjustReactionForOutOfPlane(DS.Supports)

                            ' The steel support checks rerun only for conventional analyses
                            ' without springs, when there is an out-of-plane truss shape or a
                            ' right wall.
                            If Not DS.UseSprings Then STEEL_WARNING_MSG = True

                        End If

                        If DS.UseRightWall And Not DS.UseSprings Then
                            STEEL_WARNING_MSG = True
                        End If


                        If STEEL_WARNING_MSG Then
                            UpdateSupportChecks(DS, TXT_Up, 0, CODENUMBER1, TEMPSOILCODE1, DSindex, DS.UseCustomLineMode, dum, minustr, MyScratch, P3)
                        End If
                    End If

                    ' Deadman safety factors are examined for conventional analyses with a right
                    ' wall.
                    If DS.UseRightWall AndAlso DS.UseConventional Then
                        ExamineDeadManWallSafetyFactors(DS, True, P3.Borings(DS.BoringIndex), CODENUMBER1, 0, dum2, bltr, False, True, HOLD_SOILS1, P3)
                    End If

                    ' Toe and wall-capacity optimization are skipped in statistical runs, so
                    ' sampled soils never change the design.
                    If Not DS.STAT_Use AndAlso DS.UseConventional Then

                        'OPTIMIZE BASED ON WALL CAPACITY FS_rot

                        If DesignSectionUsesWallCapacityForFSrotLEM(DS) Then
                            ' Capacities are calculated from the last wall down to wall 0. Errors
                            ' are swallowed, and the rotation safety factor is recalculated
                            ' afterwards in any case.
                            Try
                                For j = DS.GetNumberOfWalls To 0 Step -1
                                    Calculate_DesignSectionWallCapacities(DS, TEMPSOILCODE1, MAX_S, j, TXT_Up, DSindex, CODENUMBER1, DS.UseCustomLineMode, DS.DoNotPerformStructuralDesign, P3.WallSections, False, MyScratch, P3)
                                Next
                            Catch ex As Exception
                            End Try
                            Recalculate_ToeFS_Rotation_LEM(DS)
                        End If


                        '2.2: FS_bot calculations
                        If DS.DEEP_RED.Use_Toe_FS And l_code_num < 2 And Not DS.UseSprings Then

                            ' The toe search for wall 0 starts its counter at 0. A second wall is
                            ' searched only with exactly two stagings and when that wall may
                            ' change its embedment.
                            ITTERATION = 0
                            Dim DDC As New DeepCalculationManager
                            Dim TOE_FOUND As Boolean = DDC.Optimize_ToeEmbedment(P3.Borings(DS.BoringIndex), DS.DEEP_RED, ITTERATION, HOLD_SOILS1, TEMPSOILCODE1, DS, TXT_Up, OTHER_CODE_INCLUDED(k1), DSindex, TXT_Msg, PBAR, PBARbase,
                            DS.UseCustomLineMode, MyFRM, OTHER_CODE_INCLUDED, HOLD_SOILS1, MyScratch, P3)

                            If DS.Staging.Count = 2 Then
                                If DS.SecondWallCanOptEmbed Then
                                    DDC.Optimize_ToeEmbedment(P3.Borings(DS.BoringIndex), DS.DEEP_RED, 1, HOLD_SOILS1, TEMPSOILCODE1, DS, TXT_Up, OTHER_CODE_INCLUDED(1), DSindex, TXT_Msg, PBAR, PBARbase,
                                                              DS.UseCustomLineMode, MyFRM, OTHER_CODE_INCLUDED, HOLD_SOILS1, MyScratch, P3)
                                End If
                            End If
                            ' After the first search, l_code_num is 2, so later passes and later
                            ' codes in this call take the Else branch and run the automatic
                            ' redesign instead.
                            l_code_num += 1

                            ' Whether an embedment is found or not, control returns to
                            ' Itteration_Loop. The section is recalculated once, with the new
                            ' embedment if one was found.
                            If TOE_FOUND Then
                                DS.SetStageWallActivations()    'Need to make sure that the second wall is also updated so it "knows" if to recalculate the wall or do it anymore
                                GoTo Itteration_Loop
                            Else
                                ' On failure, a beep and a status message are given. A box appears
                                ' only if messages are allowed, the caller asked for it, and the
                                ' program is not in silent mode.
                                Beep()
                                dum2 = "DeepEX failed to find required embedment within project coordinates" & vbCrLf
                                Update_TXTbox(TXT_Msg, dum2)

                                If Not IgnoreCalcMessages Then
                                    If AskOptimizationFailed Then
                                        If Not RunInSilentMode Then MsgBox(lstr(5263), MsgBoxStyle.OkOnly, lstr(5264))
                                    End If
                                End If

                                If Not MyScratch Is Nothing Then MyScratch.WriteMSG(dum2)

                                GoTo Itteration_Loop
                            End If

                        Else
                            'Performs tasks related to the Automated design approaches
                            If Not SkipRedesignRoutines Then PerformAutoDesignLEM(DS, TXT_Up, TEMPORARY_DEEP_RED, CODENUMBER1, TXT_Msg, MyScratch, P3)
                        End If

                    End If

                End If

                ' A single Try covers the nonlinear, finite element and capacity steps. Any
                ' exception skips the rest of them, including the wall capacities.
                Try
                    'Non-level ground warning for spring analysis is disabled
                    Show_SpringNONLEVEL = False

                    If DS.UseSprings Then
                        Dim NL_SUBFOLDER As Boolean = True
                        Dim NL_FILE As String = ParentDirectory & "TempFiles\" & PARATIE_DES & DSindex
                        If WriteTemporaryFilesInMyDocuments Then
                            NL_FILE = PARATIE_TemporaryDirectory & PARATIE_DES & DSindex
                            If NL_SUBFOLDER Then
                                NL_FILE = PARATIE_TemporaryDirectory & DSindex & "\" & PARATIE_DES & DSindex
                            End If
                        End If

                        Dim PBAR_NL As Integer = 0
                        If DS.UseConventional Then
                            PBAR_NL = (DS.GetNumberOfStages + 1) * (DS.GetNumberOfWalls + 1)
                        End If
                        PBAR_NL = PBARbase + PBAR_NL

                        Update_TXTbox(TXT_Msg, "Generate NL Model, Design Section: " & DSindex & ", " & DS.Name & vbCrLf)
                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Generate NL Model, Design Section: " & DSindex & ", " & DS.Name, s, P3)

                        ' For spring analyses, out-of-plane reactions are adjusted for shape type
                        ' 3, and thermal loads are passed to supports for all stages.
                        Dim SuppNL As New Support_New
                        If DS.ShapeType = 3 Then
                            SuppNL.AdjustReactionForOutOfPlane(DS.Supports)
                        End If
                        SuppNL.PassThermalLoadsToSupportsAllStages(DS.Supports, True, P3)

                        ' The summary lists every stage as converged or not, according to
                        ' SpringIsCalculated.
                        dum2 = "NL Analysis Summary" & vbCrLf
                        For s = 0 To DS.GetNumberOfStages
                            If Not DS.Staging(0).S(s).SpringIsCalculated Then
                                dum2 = dum2 & "NL Analysis, Stage Number " & s & " name: " & DS.Staging(0).S(s).Name & " did not converge - Results not available." & vbCrLf
                            Else
                                dum2 = dum2 & "NL Analysis, Stage Number " & s & ", name: " & DS.Staging(0).S(s).Name & " converged - Results available." & vbCrLf
                            End If
                        Next
                        Update_TXTbox(TXT_Msg, dum2)
                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    " & dum2)
                    End If

                    NFLOW = True   'Flow iteration needs to only run once. For finite element analysis, need multiple cycles of water flow and wall flow
                    ' The finite element analysis runs only when the section requests it and the
                    ' module is enabled. NFLOW is then False, and that value goes to every
                    ' capacity calculation below.
                    If DS.UseFE And Enable_FEM Then
                        NFLOW = False
                        DS.PerformFEM(DSindex, DS, HOLD_SOILS1, MyScratch)
                        Dim SuppNew As New Support_New
                        SuppNew.PassThermalLoadsToSupportsAllStages(DS.Supports, True, P3)
                    End If
                    If Enable_FEM Then
                        ' Support element results are amplified by factors only after a finite
                        ' element run that has support elements.
                        If DS.UseFE AndAlso DS.SupportElements.Count > 0 Then
                            AmplifySupportElementResultsDueToFactors(DS, True)
                        End If
                    End If

                    ResetSupportInactiveReactions(DS)
                    ' Net wall loads are recalculated from spring or finite element results.
                    ' Conventional-only analyses keep the loads produced by the stage loop.
                    If DS.UseFE Or DS.UseSprings Then CalculateNetLoadsOnAllWalls(DS)
                    'Perform calculation of all design capacities

                    For j = DS.GetNumberOfWalls() To 0 Step -1
                        ' Capacities are calculated from the last wall down to wall 0, using the
                        ' NFLOW value set above.
                        Calculate_DesignSectionWallCapacities(DS, TEMPSOILCODE1, MAX_S, j, TXT_Up, DSindex, CODENUMBER1, DS.UseCustomLineMode, DS.DoNotPerformStructuralDesign, P3.WallSections, NFLOW, MyScratch, P3)
                    Next
                Catch ex As Exception
                End Try

                Try
                    ' With no wale beams, the wale section is skipped. Otherwise the first wale
                    ' beam solves the whole list with the section's steel and concrete codes.
                    If DS.WaleBeams.Count = 0 Then GoTo END_WALE_SECTION
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    4.1.A. WALE BEAM RESULTS")

                    DS.WaleBeams(0).SolveWaleBeams(DS.WaleBeams, DS, P3.WaleSections, CODENUMBER1, DSindex, SteelCodes(DS.SteelCodeIndex), ConcreteCodes(DS.ConcCodeIndex), MyScratch, P3)

                Catch ex As Exception

                End Try
END_WALE_SECTION:

                'MODULE: SOILREINFORCEMENT
                Try
                    'Set results from in-soil tiebacks
                    CalculateSupportElementCapacities(DS, TEMPSOILCODE1, TEMPORARY_BORING, HOLD_SOILS1, DSindex, DS.UseCustomLineMode, False, dum, minustr, DS.UseFE, P3)
                Catch ex As Exception
                End Try


                Try
                    ' Unlike most steps, a failure here is reported in a message box, unless
                    ' calculation messages are suppressed.
                    Call HeelBlocks_Analyze(DS, HOLD_SOILS1, CODENUMBER1, P3)
                Catch ex As Exception
                    If Not IgnoreCalcMessages Then MsgBox(ex.ToString, MsgBoxStyle.OkOnly, lstr(5271))
                End Try

                ' Envelopes are built after capacities and supports are done, because the axial
                ' checks below read them.
                CalculateEnvelopes(DS, DSindex, True, True, MyScratch, P3)


                Try
                    ' The bond setting of the first pile setting decides the geotechnical axial
                    ' check, and that setting's routine then sets local envelopes.
                    CHK_SE = PileSettings(0).UseBonds

                    PileSettings(0).WallAxial_CalcGeoAxial(DS, PileSettings(0), HOLD_SOILS1, P3.Borings(DS.BoringIndex), CHK_SE, MyScratch, P3)
                    PileSettings(0).WallAxial_SetLocalRatEnvelopes(DS)
                Catch ex As Exception
                End Try


                ' Flow net, slope stability and MSE mobilization run after the wall results exist,
                ' using the copied boring and working soils.
                CalcWaterFlowNetFE(DS, CODENUMBER1, TEMPORARY_BORING, HOLD_SOILS1, MyScratch, P3)

                CalculateSlopeDS(DS, TXT_Up, HOLD_SOILS1, TEMPSOILCODE1, MyFRM, MyScratch, False, P3, TEMPORARY_BORING)

                SlidingSurface.AnalyzeSlopeStabilityMobilizationMSE_LEM(DS, TEMPORARY_BORING, HOLD_SOILS1, P3, TEMPSOILCODE1, CODENUMBER1)

                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(vbCrLf & bltr & "6.1.A Calculate all factors for Clough etc for all stages")
                End If

                dum = ""

                ' Clough factors and settlements are calculated for all stages. A combined
                ' left-right settlement is added only when a right wall exists.
                CalculateCloughAndSettlements(DS, TXT_Up, HOLD_SOILS1, TEMPSOILCODE1, bltr, minustr, DSindex, MyScratch, P3)


                'Calculate combined settlements for all stages
                If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
                    Calc_Message = "Calculate combined settlements between left and right walls for all stages." & vbCrLf
                    Update_TXTbox(TXT_Up, Calc_Message)
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    7.1.C Calculate combined settlements between left and right walls for all stages.")
                    Combine_Settlements_DS(DS, True)
                End If

                ' Stage statistics are stored at the current ENVINDEX for every wall. Automatic
                ' passes record none.
                If DS.STAT_Use And ENVAUTO = False Then

                    Calc_Message = "Determine stage statistics. Statistical analysis complete." & vbCrLf
                    Update_TXTbox(TXT_Up, Calc_Message)
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    8.1.A " & Calc_Message)

                    For k = 0 To DS.GetNumberOfWalls
                        CALC_StageStatistics(DS.Staging(k).S, DS.Staging(k).Wres, DS.Supports, ENVINDEX, DS.UseSprings, MyScratch, DS)
                    Next
                End If

                ' Non-statistical runs leave the loop here after a single pass.
                If Not DS.STAT_Use Then GoTo STATISTICEND

                ' With STAT_nITER = 3, passes at ENVINDEX 0, 1 and 2 sample soils and record
                ' statistics. Reaching 3 sets ENVAUTO and loops, the passes at 3 and 4 run
                ' automatically, and the step to 5 exceeds 4 and ends the loop.
                ENVINDEX += 1


                If ENVINDEX = DS.STAT_nITER Then
                    ENVAUTO = True  'THIS PART IS PURELY AUTOMATIC
                ElseIf ENVINDEX > DS.STAT_nITER + 1 Then
                    GoTo STATISTICEND
                End If

                GoTo Itteration_Loop

STATISTICEND:

                ' Confidence levels for each wall are derived from the stored iteration statistics
                ' at the section's confidence setting.
                If DS.STAT_Use Then
                    Calc_Message = "Calculating confidence levels for statistical analysis." & vbCrLf
                    Update_TXTbox(TXT_Up, Calc_Message)
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    8.1.B " & Calc_Message)

                    For k = 0 To DS.GetNumberOfWalls
                        CALC_ConfidenceLevels(DS.Staging(k).S, DS.Staging(k).Wres, DS.Supports, DS.STAT_Confidence, DS)
                    Next

                    For k = 0 To DS.GetNumberOfWalls
                        Try
                            ' The moment envelope arrays are trimmed to the smaller of Nd and the
                            ' moment array's upper bound, and Nd is set to match. For example, Nd
                            ' 120 with M up to 118 gives 118.
                            l = Math.Min(DS.Staging(k).MyWall.Nd, DS.Staging(k).Wres.RES.M.GetUpperBound(0))
                            ReDim Preserve DS.Staging(k).Wres.RES.MenvN(l)
                            ReDim Preserve DS.Staging(k).Wres.RES.MenvP(l)
                            DS.Staging(k).MyWall.Nd = l
                            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    8.1.C. Recalculate moment envelope for wall " & k)
                            Calculate_Menvelope(DS.Staging(k).Wres, DS, False, False, DS.Staging(k).S, DS.GetWallSection(k, P3), MyScratch, k, P3)
                        Catch ex As Exception

                        End Try
                    Next
                End If


                ' Composite envelopes are gathered only when multiple codes are on and more than
                ' one is enabled. The arrays declared at the top carry values from one code pass
                ' to the next.
                If DS.Staging(0).S(0).UseMultipleCodes And FIRST_PASS Then
                    Try
                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    9.1.A. Calculate composite results for left wall")
                        Calculate_CompositeWallEnvelopes(DS.Staging(0).Wres, WNAV, BMENV, SHRENV, SpringStrength, DISPL, False, WNAVP, BMENVp, ABENV, ABENVp, DS.Staging(0).S, DS, 0, DS.Staging(0).MyWall, P3)
                    Catch ex As Exception

                    End Try

                    If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
                        Try
                            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    9.1.B. Calculate composite results for right wall")
                            Calculate_CompositeWallEnvelopes(DS.Staging(1).Wres, WNAV2, BMENV2, SHRENV2, SpringStrength2, DISPL2, False, WNAVP2, BMENVp2, ABENV2, ABENVp2, DS.Staging(1).S, DS, 1, DS.Staging(1).MyWall, P3)
                        Catch ex As Exception

                        End Try
                    End If

                    Try
                        ' Support maximum and minimum values are folded into the step arrays sized
                        ' before Code_Calc_Loop.
                        Calculate_RsupportMaxMin(DS.Supports, DS.Staging(0).S, SupportCalcStep1, SupportCalcStep2, T, Shr, TBOLTS, CFS_P, DS.UseSprings)
                    Catch ex As Exception

                    End Try


                    ' After the last enabled code, control goes to END_CODE_LOOP. With two codes,
                    ' that happens once CODENUMBER reaches 1.
                    If CODENUMBER >= CODE_LIST_TEMP.Count - 1 Then GoTo END_CODE_LOOP

                    ' Before the next code in a spring analysis, element counts are restored,
                    ' because this pass remeshed the walls.
                    If DS.UseSprings Then
                        For j = 0 To DS.GetNumberOfWalls
                            DS.Staging(j).MyWall.Nd = REFERENCE_BETA_RAKER(j)
                        Next
                    End If

                    ' The working soils are refreshed from the project soils, so the next code
                    ' starts from the same values.
                    For k = 0 To P3.Soils.Count - 1
                        P3.Soils(k).CopyTo(HOLD_SOILS1(k), False, False)
                    Next


                    GoTo Code_Calc_Loop

                End If

                ' A single-code or single-pass run skips the composite write-back.
                GoTo END_REDESIGN_LOOP

END_CODE_LOOP:
                ' The composite results gathered over all codes replace each wall's results and
                ' stage safety factors. The right wall is included when present.
                If CODENUMBER = CODE_LIST_TEMP.Count - 1 Then

                    'Calculate the composite envelope results as appropriate

                    Try
                        Copy_Results_ToWall(DS.Staging(0).Wres, WNAV, SpringStrength, BMENV, SHRENV, DISPL, True, DS.Staging(0).S, True, DS, 0, DS.Staging(0).MyWall, P3)
                        Copy_Results_ToStageFS(DS.Staging(0).S, ABENVp, ABENV, WNAVP, BMENVp)

                        If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
                            Copy_Results_ToWall(DS.Staging(1).Wres, WNAV2, SpringStrength2, BMENV2, SHRENV2, DISPL2, True, DS.Staging(1).S, True, DS, 1, DS.Staging(1).MyWall, P3)
                            Copy_Results_ToStageFS(DS.Staging(1).S, ABENVp2, ABENV2, WNAVP2, BMENVp2)
                        End If

                        For j = 0 To DS.GetNumberOfWalls
                            Try
                                ' The same trim as after STATISTICEND: the envelope arrays and Nd
                                ' are cut to the moment array's upper bound before the final
                                ' envelope pass.
                                l = Math.Min(DS.Staging(j).MyWall.Nd, DS.Staging(j).Wres.RES.M.GetUpperBound(0))
                                ReDim Preserve DS.Staging(j).Wres.RES.MenvN(l)
                                ReDim Preserve DS.Staging(j).Wres.RES.MenvP(l)
                                DS.Staging(j).MyWall.Nd = l

                                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("   9.2.A Last calculation of wall moment envelope " & j)
                                Calculate_Menvelope(DS.Staging(j).Wres, DS, False, False, DS.Staging(j).S, DS.GetWallSection(j, P3), MyScratch, j, P3)
                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception

                    End Try

                    'We grab envelopes from each staging
                    Try
                        ' Support reactions take the gathered envelopes, and overall support
                        ' envelopes are then recalculated from them.
                        Copy_EnvelopesToSupportReactions(DS.Supports, DS.Staging(0).S, SupportCalcStep1, SupportCalcStep2, T, Shr, TBOLTS, CFS_P, DS)
                    Catch ex As Exception

                    End Try
                    'Calculate envelope overall reactions
                    Try
                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("   9.2.C Calculate support envelopes")
                        Calculate_RsupportEnvelopes(DS.Supports, DS, MyScratch)
                    Catch ex As Exception

                    End Try

                    Try
                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("   9.3.A Calculate soil nail envelopes")
                        ' Nail and reinforcement envelopes are built through the first element of
                        ' each list, and their initial global envelopes are set. Errors are
                        ' swallowed.
                        DS.SoilNails(0).Calculate_Envelopes(DS.SoilNails, DS, MyScratch)
                        DS.SoilNails(0).SetInitialGlobalEnvelopes(DS.SoilNails)
                    Catch ex As Exception

                    End Try
                    Try
                        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("   9.3.B Calculate soil reinforcement envelopes")
                        DS.SoilReinforcements(0).Calculate_Envelopes(DS.SoilReinforcements, DS, MyScratch)
                        DS.SoilReinforcements(0).SetInitialGlobalEnvelopes(DS.SoilReinforcements)
                    Catch ex As Exception

                    End Try

                    Try
                        NFLOW = True

                        ' Capacities are recalculated from the composite envelopes. NFLOW is False
                        ' for finite element sections, just as in the single pass.
                        If DS.UseFE Then NFLOW = False  'This will not cause an iteration which can result from modifying the water pressure

                        If DS.UseFE Or DS.UseSprings Then CalculateNetLoadsOnAllWalls(DS)

                        For j = DS.GetNumberOfWalls() To 0 Step -1
                            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    10.1.A. Calculate wall capacity for wall " & j)
                            Calculate_DesignSectionWallCapacities(DS, TEMPSOILCODE1, MAX_S, j, TXT_Up, DSindex, CODENUMBER1, DS.UseCustomLineMode, DS.DoNotPerformStructuralDesign, P3.WallSections, NFLOW, MyScratch, P3)
                        Next
                    Catch ex As Exception
                    End Try

                    'END OF MULTISTAGING ANALYSIS

                    Try
                        ' Wall element envelopes are set last, after composite results and
                        ' capacities are final.
                        DS.WallElements(0).SetEnvelopes(DS.WallElements, DS)
                    Catch ex As Exception

                    End Try

                End If

END_REDESIGN_LOOP:
                ' The section and the global state are marked calculated on every path that
                ' reaches here, with or without composite results.
                DS.IsCalculated = True
                IsCalculated = True


                'Routine will use buckling checks
                CalculateBucklingHoop_DesignSection(DS, MyScratch, P3)


                '*-----------------------------------------
                'Tracking of expenses associated with the project
                '*-----------------------------------------
                Try
                    ' A failure in expense tracking is shown, unless suppressed, and written to
                    ' the message box and the scratch log. Calculation continues.
                    GenerateExpenseTracking(ExpenseTrack, Expenses)
                Catch ex As Exception
                    ENV_msg = lstr(5272)
                    If Not IgnoreCalcMessages Then MsgBox(ex.ToString, MsgBoxStyle.OkOnly, lstr(5272))
                    ENV_msg &= vbCrLf
                    Update_TXTbox(TXT_Msg, ENV_msg)
                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG("        EXPENSE TRACKING CALCULATION ERROR")
                End Try


                Try
                    ' Costs are calculated with the final soils and code. Errors are ignored.
                    COST_PerformAllCalculationsForDesignSection(DS, TXT_Up, TXT_Msg, TEMPSOILCODE1, HOLD_SOILS1, MyScratch, P3)
                Catch ex As Exception

                End Try


                If DS.STAT_Use Then
                    Try
                        For j = 0 To DS.GetNumberOfWalls
                            ' For statistical runs, each wall's required wall is found from its
                            ' statistics and the automatic confidence setting. Its result is
                            ' stored in ReqWall_IsDetermined at that wall's index.
                            DS.ReqWall_IsDetermined(j) = DET_ReqWall(DS.Staging(j).Wres, DS.Staging(j).S, DS.ReqWall(j), DS.Supports, DS.DEEP_RED, DS.ProjectInfo, DS.STAT_AutoSTRconfidence, DS, CODENUMBER1, j, DS.GetWallSection(j, P3), DS.Staging(j).MyWall, MyScratch, P3)
                        Next
                    Catch ex As Exception
                    End Try
                End If


                Try
                    ' Post-analysis warnings are checked against the section's own warning list.
                    PerformPostAnalysisWarningChecks(DS, DS.MyWarnings, MOD_Warnings.StandardWarnings, DSindex, P3)
                Catch ex As Exception

                End Try

                Try   'Perform calculation of tip resistances when the soil springs approach has been used
                    ' Tip resistances are calculated only after spring analyses, for wall 0 with
                    ' the copied boring.
                    If DS.UseSprings Then DS.CalculateTipResistances(0, HOLD_SOILS1, TEMPORARY_BORING, P3)
                Catch ex As Exception
                End Try

                Try   'Perform calculation of footing with pile fs results
                    AnalyzeAllFootingsWithPilesForSOEimpact(DS, DSindex, P3.Footings, HOLD_SOILS1, P3)
                Catch ex As Exception
                End Try

                Try
                    ' The hydraulic fracture check runs only when its module is enabled.
                    If Enable_HDD Then DS.HydCalcSettings.CalculateForHYDfractureForAllLinesOnDS(DS, HOLD_SOILS1, P3, DSindex)
                Catch ex As Exception
                End Try

                Try
                    Examine_CalculationStateDesignSection(DS)
                Catch ex As Exception
                End Try

                Try
                    ' Walls that use UseRT_Wall get back the element count saved on the last pass,
                    ' but only for purely conventional analyses, which are the same cases that
                    ' saved ZElement.
                    If DS.UseConventional And Not DS.UseSprings And Not DS.UseFE Then  'Resets the wall elements in case there is any issue after calculation
                        For k = 0 To DS.GetNumberOfWalls
                            If DS.Staging(k).MyWall.UseRT_Wall = True Then
                                DS.Staging(k).MyWall.Nd = ZElement(k)
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try

            End If

Exit_Calculation_Routine:
            ' The section index leaves the pending list on every path that reaches this label,
            ' including the early jumps after failed checks.
            ToBeCalculatedDS.Remove(DSindex)

        End Sub
    End Class

End Module
