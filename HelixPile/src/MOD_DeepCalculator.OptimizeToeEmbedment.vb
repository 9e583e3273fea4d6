' Finds the stage with the lowest toe factor of safety and, for walls without supports, deepens
' the toe in steps until that stage reaches the cantilever target FS. Each step rebuilds the wall,
' water and soil springs and reruns the stage. Walls with supports go to a separate routine. The
' remaining routines run per-stage support element capacity checks and apply driving earth factors
' to support element results. They also analyse piles in 3D support element groups, splitting
' groups of more than ten piles into parallel tasks of ten, each task with its own calculator and
' soil copy.
Option Strict Off
Option Explicit On

Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculatorSimple

#Region "toe Opt"
        ''' <summary>
        ''' The stage with the lowest toe FS drives the optimization, and ImpactFromWindex is
        ''' indexed by that stage number. The boring comes from P3.Borings(DS.BoringIndex), the
        ''' redesign settings from DS.DEEP_RED and the soils from tempsoils. The routine returns
        ''' True only when the chosen routine reaches the target FS.
        ''' </summary>
        Public Shared Function Optimize_ToeEmbedment(ByRef MyB As Boring, ByRef MyR As DEEP_Redesign, ByVal Windex As Integer, _
                                                   ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef TXT_Up As TextBox, _
                        ByVal ImpactIndex As Integer, ByRef DSindex As Integer, ByRef TXT_MSG As TextBox, ByRef PBAR As ProgressBar, ByRef PBARbase As Integer, _
                                                   ByRef UseCustomLineMode As Boolean, ByRef MyFRM As FormMainNew, ByRef ImpactFromWindex() As Integer, ByRef tempsoils As List(Of Soil), ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean
            Dim MyI As ProjectInformation = DS.ProjectInfo
            ' Ties go to the later stage, because StageCriticalToeFS compares with <=.
            Dim CriticalToe As Integer = StageCriticalToeFS(DS, Windex)
            Dim tempToeFS As Double = DS.Staging(Windex).S(CriticalToe).ToeFS
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Use a Toe FS= " & tempToeFS)

            ' Without a supports list the no-supports routine is used.
            If DS.Supports Is Nothing Then Return Optimize_ToeEmbedment_NoSupports(CriticalToe, DS.Staging(Windex).Wres, DS.Staging(Windex).S, DS.Staging(Windex).Water, P3.Borings(DS.BoringIndex), _
                    DS.DEEP_RED, MyI, Windex, tempsoils, tempUserCode, DS, TXT_Up, ImpactFromWindex(CriticalToe), _
                                   DSindex, DS.UseCustomLineMode, TXT_MSG, PBAR, PBARbase, MyFRM, MyScratch, P3)

            Return Optimize_ToeEmbedment_withSupports(CriticalToe, DS.Staging(Windex).Wres, DS.Staging(Windex).S, DS.Staging(Windex).Water, P3.Borings(DS.BoringIndex), DS.Supports, _
                DS.DEEP_RED, MyI, Windex, tempsoils, tempUserCode, DS, TXT_Up, ImpactFromWindex(CriticalToe), _
                 DSindex, TXT_MSG, PBAR, PBARbase, DS.UseCustomLineMode, MyFRM, MyScratch, P3)
        End Function

        ''' <summary>
        ''' Lowers the wall bottom of stage MyN step by step and reruns the stage analysis until its
        ''' ToeFS reaches MyR.Toe_FS_Cantilever. It returns False if the iteration cap, the project
        ''' bottom margin or a wall rebuild failure ends the loop first. Only on success is the new
        ''' length written to the stage wall.
        ''' </summary>
        Private Shared Function Optimize_ToeEmbedment_NoSupports(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As List(Of Stage), ByRef GWT As GroundWater, ByRef MyB As Boring, _
                                        ByRef MyR As DEEP_Redesign, ByVal MyI As ProjectInformation, _
            ByVal Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, _
                        ByRef TXT_Up As TextBox, ByVal ImpactFromWindex1 As Integer, ByVal DSindex As Integer, ByRef UseCustomLineMode As Boolean, _
                                                        ByRef TXT_MSG As TextBox, ByRef PBAR As ProgressBar, ByRef PBARBASE As Integer, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean

            Dim Iter As Double
            Dim Bot As Double
            Dim Tstep As Double
            ' Iterations forced by the axial and hydraulic checks through GoTo again count toward
            ' this cap too.
            Dim TmaxIterations As Integer = 100
            Optimize_ToeEmbedment_NoSupports = False 'initialy issues flag as FAIL

            ' Tin is the smallest clearance kept above the project bottom: 5 in unit systems 0 and
            ' 1, and 1 in the others.
            Dim Tin As Double = 5.0#
            If MyI.UnitSystem >= 2 Then Tin = 1

            Dim iStage As Integer = 0

            Tstep = MyR.Toe_DL

            ' Runs once before the loop, so ST(MyN).ToeFS and ReqToe describe the current wall and
            ' can set the starting bottom.
            Conventional_Method(MyN, MyW, ST(MyN), DS.Supports, ST(MyN).Water, MyB, MyI, _
                     Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1, _
                                        DSindex, iStage, Nothing, UseCustomLineMode, ST(MyN).MyXML, MyFRM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)

            ' If the wall already passes with FS >= 1, the search starts at the required toe below
            ' the excavation level. Otherwise it starts at the excavation level. Example:
            ' excavation EL 90 and ReqToe 12 give Bot 78.
            If ST(MyN).ToeFS >= 1 Then
                Bot = MyW.RES.EL(MyW.RES.iExc(MyN)) - ST(MyN).ReqToe
            Else
                Bot = MyW.RES.EL(MyW.RES.iExc(MyN))
            End If

            ' LowLimit is both the minimum step and the grid that wall lengths are floored to.
            ' HighLimit is the smallest accepted hydraulic FS.
            Dim LowLimit As Double = 0.5
            Dim HighLimit As Double = 1.5
            If DS.ProjectInfo.UnitSystem > 1 Then
                LowLimit = 0.25 'metric
            End If
            If Tstep < LowLimit Then Tstep = LowLimit


            ' Forcing ToeFS to 1.0 makes the loop run whenever the target is above 1. If the
            ' target is 1 or less, the loop is skipped and the function returns False.
            ST(MyN).ToeFS = 1.0#
            Do While ST(MyN).ToeFS < MyR.Toe_FS_Cantilever
' GoTo again jumps here and skips the loop test, so a failed axial or hydraulic check adds depth
' even when the toe FS already meets the target.
again:
                Iter = Iter + 1
                If Iter > TmaxIterations Then Exit Do

                ' The length is floored to a multiple of LowLimit and the bottom is recomputed
                ' from it. Example: Top 100, Bot 77.5, step 0.7 gives Bot 76.8 and L 23.2.
                ' Int(46.4)*0.5 gives 23.0, so Bot becomes 77.0 and the real step is 0.5.
                Bot = Math.Round(Bot - Tstep, 2)

                MyW.RES.L = Math.Round(MyW.RES.Top - Bot, 3)

                MyW.RES.L = Math.Round(Int(MyW.RES.L / LowLimit) * LowLimit, 3)

                Bot = MyW.RES.Top - MyW.RES.L

                ' WallBottomActive is set before the bound check, so an exit below still leaves
                ' this deeper value on the stage.
                ST(MyN).WallBottomActive = Bot

                ' Going below the project bottom plus Tin ends the search with a False result.
                If Bot < MyI.Bottom + Tin Then
                    Exit Do
                End If

                'reconstitute the wall
                Try
                    ' If the wall elevations cannot be rebuilt for the new length, the search ends
                    ' with a False result.
                    SetUpWallElevationsNew(DS.Supports, DS.Staging(Windex), MyB, DS, Windex, True, P3)
                Catch ex As Exception
                    Exit Do
                End Try


                'redimension the wall arrays
                RedimensionWallParameters(MyW, ST.Count - 1, DS, False, -1, Windex, DS.Staging(Windex).MyWall, P3)


                Try
                    ' Errors while setting groundwater elevations are ignored, and the iteration
                    ' carries on.
                    Set_GroundWaterEL(DS.Staging(0).Water, 1, DS.GetNumberOfStages, DS, 0)
                Catch ex As Exception
                End Try


                'determine water pressures
                CalculateLEM_WaterPressuresAndVerticalStresses(MyN, MyW, DS, ST(MyN), GWT, MyB,
                                       MySoils, tempUserCode, UseCustomLineMode, Windex, MyI, DS.Staging(Windex).MyWall, MyScratch, P3)

                'set up springs
                SetUp_SoilSpringStrengths(MyB, MyW, ST, GWT,
                      MySoils, tempUserCode, DS, True, Windex, UseCustomLineMode, True, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)

                ' The springs are reset to at-rest before each stage run, so results from the
                ' previous length do not carry over.
                SetUp_SoilSprings_AtRest(0, MyW)
                Reset_SoilSprings(0, MyW)

                ' The message shows the length and FS from the previous pass. On the first pass
                ' the FS is the forced 1.0.
                Calc_Message = "Optimizing toe embedment for Stage " & MyN & vbCrLf
                Calc_Message += "Previous Iteration " & Iter - 1.0# & ", Wall bottom EL= " & Math.Round(MyW.RES.Top - MyW.RES.L, 3) & ", FS= " & Math.Round(ST(MyN).ToeFS, 3) & vbCrLf
                Calc_Message += "Performing iteration " & Iter

                'set the wall under consideration
                Dim iPBARBASE As Integer = PBARBASE

                CalculateStage(MyN, MyW, ST(MyN), DS.Supports, DS.Staging(Windex).S(MyN).Water, MyB, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1, _
                               DSindex, TXT_MSG, PBAR, PBARBASE, UseCustomLineMode, MyFRM, False, DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)

                PBARBASE = iPBARBASE
                ' With the axial geotechnical check on, a pile compression ratio above 1 forces
                ' another deepening step whatever the toe FS is.
                If ST(MyN).Use_FS_AxialGeotech_ForOpt Then
                    MyW.SetMaxMinAxialForces(MyN)
                    Call PileSettings(0).WallAxialGeotechCapacityCalcs(MyN, DS, Windex, ST(MyN).DR_Side, PileSettings(0), MyB, MySoils, PileSettings(0).UseBonds, MyScratch, P3)
                    If MyW.RAT_PileComp(MyN) > 1.0# Then GoTo again
                End If


                ' The hydraulic check applies only when FShyd was actually computed, and a value
                ' below 1.5 forces another step.
                If ST(MyN).USE_FS_HYD_ForOpt Then
                    If ST(MyN).FShydIsCalculated Then
                        If ST(MyN).FShyd < HighLimit Then GoTo again

                    End If

                End If


                If ST(MyN).ToeFS >= MyR.Toe_FS_Cantilever Then
                    Optimize_ToeEmbedment_NoSupports = True
                    DS.Staging(Windex).MyWall.L = MyW.RES.L
                    Exit Do
                End If

            Loop

        End Function

        Public Shared Function StageCriticalToeFS(ByRef DS As DesignSection, ByRef Windex As Integer) As Integer
            Return StageCriticalToeFS(DS.Staging(Windex).S)
        End Function

        ''' <summary>
        ''' Returns the index of the smallest ToeFS, taking the last one on ties and 0 for an empty
        ''' list. Example: ToeFS values 1.4, 1.2, 1.2 give index 2.
        ''' </summary>
        Public Shared Function StageCriticalToeFS(ByRef ST As List(Of Stage)) As Integer
            Dim MinFS As Double = 1000000000.0#
            Dim CriticalStage As Integer = 0
            Dim i As Integer

            For i = 0 To ST.Count - 1
                If ST(i).ToeFS <= MinFS Then
                    CriticalStage = i
                    MinFS = ST(i).ToeFS
                End If
            Next

            Return CriticalStage

        End Function

        Public Shared Sub ResetSupportElementResults(ByRef DS As DesignSection, ByRef OptPreserve As Boolean, ByRef P3 As Project3D_Deep)
            'initializes Support Element results throughout stage construction and/or the duration selected

            Dim nS As Integer = DS.GetNumberOfStages
            ' Passes the stage count and the preserve flag to each support element of the section.
            For Each ST In DS.SupportElements
                ST.ResetResults(nS, OptPreserve, P3)
            Next

        End Sub

        ''' <summary>
        ''' Runs the single-stage overload for each stage index from 0 through GetNumberOfStages
        ''' inclusive, so deep foundations are calculated on the index 0 call.
        ''' </summary>
        Public Shared Sub CalculateSupportElementCapacities(ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, _
                ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByVal DSindex As Integer, _
                                ByVal UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, _
                                    ByRef MySpaceS As String, ByRef OPTfromFEM As Boolean, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim NS As Integer = DS.GetNumberOfStages

            For i = 0 To NS
                Call CalculateSupportElementCapacities(DS, tempUserCode, MyB, MySoils, DSindex, UseCustomLineMode, UseSlopeCodeB, tempECHO, MySpaceS, i, OPTfromFEM, P3)
            Next


        End Sub


        ''' <summary>
        ''' Each support element's host wall is found from its start tag, and wall 0 is used when no
        ''' host is found. Deep foundations are calculated for all stages in one call on stage 0.
        ''' Other supports are redesigned for stage MyN, and their running stress-check maxima are
        ''' updated.
        ''' </summary>
        Public Shared Sub CalculateSupportElementCapacities(ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, _
               ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByVal DSindex As Integer, _
                               ByVal UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyN As Integer, ByRef OPTfromFEM As Boolean, ByRef P3 As Project3D_Deep)


            For Each SE In DS.SupportElements
                Dim WallHost As WallInstance
                Dim HostSupport As Support = DS.TagManager.ReturnSupportFromTag(DS, SE.ConnectStartItemTag)


                ' WallIndexEnd is set to -1 on every call, whatever host wall is found.
                SE.MySupport.WallIndexEnd = -1
                If HostSupport IsNot Nothing Then
                    WallHost = DS.Staging(HostSupport.WallIndex).MyWall
                    SE.MySupport.WallIndex = HostSupport.WallIndex
                Else
                    WallHost = DS.Staging(0).MyWall
                    SE.MySupport.WallIndex = 0
                End If


                'all capacity calculations here

                If SE.Type = Support_Type.DeepFoundation Then
                    If MyN = 0 Then
                        Dim tempCalcs As New SupportElementCalculator
                        Call tempCalcs.CalculatePileCapacityAllStages(DS, SE, MySoils, 0, OPTfromFEM, P3, False, False)
                    End If


                Else
                    Call UpdateSingleSupportDesign(SE.MySupport, MyN, WallHost, MyB, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, DSindex, UseCustomLineMode, UseSlopeCodeB, tempECHO, MySpaceS, P3, OPTfromFEM)

                    ' These maxima only grow across calls, because each takes the larger of the
                    ' stored value and this stage's check.
                    SE.MySupport.StressCheckMax = Math.Max(SE.MySupport.StressCheckMax, SE.MySupport.StressCheck(MyN))
                    SE.MySupport.StressCheckMaxGEO = Math.Max(SE.MySupport.StressCheckMaxGEO, SE.MySupport.StressCheckGEO(MyN))
                    SE.MySupport.StressCheckMaxSTR = Math.Max(SE.MySupport.StressCheckMaxSTR, SE.MySupport.StressCheckSTR(MyN))
                End If

            Next
        End Sub

        ''' <summary>
        ''' Returns early when there are no groups or no piles in them. Otherwise it prepares
        ''' concrete sections and plastic moments on one shared calculator. It then analyses each
        ''' group, in parallel chunks when the group has more than ten piles.
        ''' </summary>
        Public Shared Sub SupportElementGroupsPerformCapFEM3D(ByRef P3 As Project3D_Deep)


            If P3.SupportElementGroups Is Nothing OrElse P3.SupportElementGroups.Count = 0 Then Exit Sub
            If Not P3.HasPilesInSupportElementGroups Then Exit Sub

            Dim PAC As New PileAnalysisCalculator
            PAC.OptpasFromFEM3DEEPEX = True


            ' Sections of type 3 or 4 are set up with design section 0's concrete code before
            ' their plastic moments are computed.
            For i = 1 To P3.NonHelicalSections.Count
                If P3.NonHelicalSections(i - 1).SectionType = 3 Or P3.NonHelicalSections(i - 1).SectionType = 4 Then
                    P3.NonHelicalSections(i - 1).ParametrizationConcreteDetailedSection(P3.DesignSections(0).ConcCodeIndex)
                End If
            Next

            PAC.SetMPlsForNonHelicalSections(P3.DesignSections(0), P3)


            'copy soils to retain any custom values uper the UI
            Dim tsoils As List(Of Soil)
            ' This soil copy is used by the sequential path. Parallel tasks make their own copies
            ' from Project3D.Soils.
            Soil.CopyArray(P3.Soils, tsoils, False, True)

            ' MultiTask stays False, so group size alone decides whether a group runs in parallel.
            Dim MultiTask As Boolean = False

            For Each GP In P3.SupportElementGroups
                If GP.GetNumberOfPiles > 10 Or MultiTask Then
                    SupportElementGroupPerformPileCAPFEM3D(P3, GP, PAC, tsoils, True)
                Else
                    SupportElementGroupPerformPileCAPFEM3D(P3, GP, PAC, tsoils, False)
                End If
            Next


        End Sub

        ''' <summary>
        ''' The calculator's plastic moment arrays are taken into local arrays before branching. The
        ''' tasks receive these arrays instead of the shared calculator.
        ''' </summary>
        Public Shared Sub SupportElementGroupPerformPileCAPFEM3D(ByRef P3 As Project3D_Deep, ByRef g As MOD_SupportElementGroup.SupportElementGroup, ByRef C As PileAnalysisCalculator, ByRef MySoils As List(Of Soil), ByVal UseMultiTask As Boolean)

            Dim MyMplsNoConc() As Double = Nothing
            Dim MyMplsWconc() As Double = Nothing

            Array_Copy(C.MPLwithoutConcrete, MyMplsNoConc)
            Array_Copy(C.MPLwithConc, MyMplsWconc)

            If Not UseMultiTask Then
                Call SupportElementListPilePerformPileCAPFEM3D(P3, g.Items, C, MySoils)
                Exit Sub
            End If


            ' Example: 23 items give NU 22 and chunks 0-9, 10-19 and 20-22, so there are three
            ' tasks.
            Dim INCREMENT As Integer = 10 'number of piles included in each task

            Dim tasks As New List(Of Task)()
            Dim NU As Integer = g.Items.Count - 1


            For n1 = 0 To NU Step INCREMENT
                ' L is declared inside the loop, so each lambda captures its own chunk list.
                Dim L As New List(Of SupportElement)
                Dim u As Integer
                For u = n1 To Math.Min(n1 + INCREMENT - 1, NU)
                    L.Add(g.Items(u))
                Next
                tasks.Add(System.Threading.Tasks.Task.Run(
                      Sub()

                          SupportElementListPilePerformPileCAPFEM3D(L, MyMplsNoConc, MyMplsWconc)

                      End Sub))
            Next
            ' The method blocks until every chunk finishes. A task exception comes out of WaitAll
            ' as an AggregateException.
            System.Threading.Tasks.Task.WaitAll(tasks.ToArray)


        End Sub


        ''' <summary>
        ''' Install method 0 is analysed with the profile for method 1. The lateral head fixity
        ''' follows the pile. Settlement analysis is always requested, and the boring is found at
        ''' the pile's X and Y.
        ''' </summary>
        Public Shared Sub SupportElementListPilePerformPileCAPFEM3D(ByRef P3 As Project3D_Deep, ByRef L As List(Of SupportElement), ByRef C As PileAnalysisCalculator, ByRef MySoils As List(Of Soil))


            For Each SE In L
                If SE.Type = Support_Type.DeepFoundation Then
                    Dim Mytype As Integer = SE.MyPile.MyPile.MyPile.PileInstallMethod
                    If SE.MyPile.MyPile.MyPile.PileInstallMethod = 0 Then Mytype = 1
                    ' The returned profile object is changed in place before the analysis.
                    Dim MyProf As PileAnalysisProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(Mytype, PileAnalysisProfiles, P3.GeneralInfo)
                    MyProf.H.LateralAssume.AnalysisType = -1
                    MyProf.H.LateralAssume.HeadIsFixedForRotation = SE.MyPile.PileIsFixed
                    MyProf.H.LateralAssume.SetDefaultDX(P3.GeneralInfo)
                    MyProf.H.PerformSettlementAnalysis = True
                    Dim tempB As Boring = P3.GetBoringAtFEM3D(SE.MyPile.MyPile.X, SE.MyPile.MyPile.Y, 0)
                    Call C.AnalyzeDeepEX(P3, MySoils, P3.DesignSections(0), SE.MyPile.MyPile.MyPile, MyProf.H, SE.MyRes, tempB, Nothing, Nothing, True, False, Nothing)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Each task makes its own soil copy and its own calculator loaded with the given plastic
        ''' moment arrays. It reads the project through Project3D instead of a P3 argument.
        ''' </summary>
        Public Shared Sub SupportElementListPilePerformPileCAPFEM3D(ByRef L As List(Of SupportElement), ByRef MplNoConc() As Double, ByRef MplsCONC() As Double)

            ' An exception ends this chunk and is rethrown. The remaining piles in the chunk
            ' are left unanalysed, and WaitAll passes the error on to the caller.
            Try

                Dim MySoils As List(Of Soil)
                Soil.CopyArray(Project3D.Soils, MySoils, False, True)

                Dim PAC As New PileAnalysisCalculator
                Array_Copy(MplsCONC, PAC.MPLwithConc)
                Array_Copy(MplNoConc, PAC.MPLwithoutConcrete)
                PAC.OptpasFromFEM3DEEPEX = True
                For Each SE In L
                    If SE.Type = Support_Type.DeepFoundation Then
                        Dim Mytype As Integer = SE.MyPile.MyPile.MyPile.PileInstallMethod
                        If SE.MyPile.MyPile.MyPile.PileInstallMethod = 0 Then Mytype = 1
                        Dim MyProf As PileAnalysisProfile = PileAnalysisProfile.ReturnApplicableAnalysisProfile(Mytype, PileAnalysisProfiles, Project3D.GeneralInfo)
                        MyProf.H.LateralAssume.AnalysisType = -1
                        MyProf.H.LateralAssume.HeadIsFixedForRotation = SE.MyPile.PileIsFixed
                        MyProf.H.LateralAssume.SetDefaultDX(Project3D.GeneralInfo)
                        MyProf.H.PerformSettlementAnalysis = True
                        Dim tempB As Boring = Project3D.GetBoringAtFEM3D(SE.MyPile.MyPile.X, SE.MyPile.MyPile.Y, 0)
                        Call PAC.AnalyzeDeepEX(Project3D, MySoils, Project3D.DesignSections(0), SE.MyPile.MyPile.MyPile, MyProf.H, SE.MyRes, tempB, Nothing, Nothing, True, False, Nothing)
                    End If
                Next

            Catch ex As Exception
                Dim limegator As Integer = 1
                limegator = limegator + 1
                Throw


            End Try

        End Sub

        ''' <summary>
        ''' The user soil code index is looked up once and used for every support element.
        ''' </summary>
        Public Shared Sub AmplifySupportElementResultsDueToFactors(ByRef DS As DesignSection, ByVal UseStandardFactorB As Boolean)

            Dim UserSoilCodeIndex As Integer = DS.Return_CurrentUserSoilCode

            For Each SE In DS.SupportElements
                AmplifySupportElementResultsDueToFactors(DS, UserSoilCodeIndex, UseStandardFactorB, SE)
            Next

        End Sub

        ''' <summary>
        ''' For each stage from 0 through GetNumberOfStages where the element is active, it reads
        ''' F_DriveEarth from the stage's soil code. It passes that factor to the element only when
        ''' standard factors are on and the factor differs from 1. Example: 1.35 is passed, while
        ''' 1.0 or a disabled flag leaves the results unchanged.
        ''' </summary>
        Public Shared Sub AmplifySupportElementResultsDueToFactors(ByRef DS As DesignSection, ByRef UserSoilCodeIndex1 As Integer, ByVal UseStandardFactorB As Boolean, ByRef T As SupportElement)

            Dim F_DriveEarth As Double
            Dim tSoilCode As General_SoilCode
            For L = 0 To DS.GetNumberOfStages
                If T.IsActive(L) Then
                    ' A new soil code object is made for each stage before Return_TempUserCode
                    ' fills it.
                    tSoilCode = New General_SoilCode
                    Call DS.Return_TempUserCode(L, UserSoilCodeIndex1, tSoilCode)
                    F_DriveEarth = 1.0#
                    If UseStandardFactorB = True Then
                        F_DriveEarth = tSoilCode.S(0).F_DriveEarth
                    End If
                    If UseStandardFactorB = True And F_DriveEarth <> 1.0# Then
                        Call T.AmplifyMomentShearAxialResults(L, F_DriveEarth)
                    End If
                End If
            Next

        End Sub

#End Region


    End Class 'end of DeepCalculatorSimple



End Module
