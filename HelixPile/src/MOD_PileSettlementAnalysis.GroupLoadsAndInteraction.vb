' Builds and applies the pile-group data for a pile cap or footing analysed as a slab on piles. It
' makes per-pile lateral (XX/YY) and axial/bearing interaction reduction lists for every stage,
' and moves footing loads, earthquake accelerations and side-wall soil loads and springs onto the
' cap's slab model. It splits each pile's mobilized axial force into compression and tension per
' stage, then runs the structural checks per pile and stage. Stage lists run from 0 to the stage
' count inclusive. Stage indices passed in are clamped to the last entry of the footing's IsActive
' array. The axial split and the checks read StressPoints(stage).PYpileRES(0).Paxial, so a pile
' analysis must already have filled those stress points.
Imports System.Math
Imports TriangleNet.Meshing
Imports ZedGraph
Imports HelixPile.ModDeepSoilStructureInteraction.BackgroundSoilStructureInteraction
Imports HelixPile.ModDeepSoilStructureInteraction.Earth_Pressure_Modeling
Imports HelixPile.MOD_3D_Project
Imports HelixPile.CorrelationEngine
Imports HelixPile.ModDeepSoilStructureInteraction
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports DeepEx

Partial Module MOD_PileSettlementAnalysis



    Partial Public Class PileAnalysisCalculator


        ''' <summary>
        ''' PRED, PRED_XX and PRED_YY are filled by index but never resized here, so the caller must
        ''' size them to at least F.Piles.Count. Every list produced holds nStages + 1 values. PRED
        ''' always gets the general group factors, whatever the lateral mode.
        ''' </summary>
        Public Sub CalculatePXPYlateralInteractionFactors(ByRef F As Footing, ByRef PRED_XX() As PYred, ByRef PRED_YY() As PYred, ByRef PRED() As PYred, ByRef nStages As Integer, ByRef RATIO_D As Double, ByRef RED_SIDE As Double, ByRef RED_FRONT As Double, ByRef RED_BACK As Double, ByRef DS As DesignSection)
            For M = 0 To F.Piles.Count - 1
                PRED(M) = New PYred
                PRED(M).Pred = GenerateLateralInteractionListForPilesAllStages(F, nStages, M, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, DS.ProjectInfo, Project3D)
            Next


            ' A LateralGroupMode other than -1, 0, 1 or 2 leaves PRED_XX and PRED_YY untouched.
            Select Case F.LateralGroupMode

                Case -1 'no group interaction
                    For M = 0 To F.Piles.Count - 1
                        PRED_XX(M) = New PYred
                        PRED_YY(M) = New PYred
                        PRED_XX(M).Pred = ReturnListOfValues(nStages, 1)
                        PRED_YY(M).Pred = ReturnListOfValues(nStages, 1)
                    Next
                    Return
                Case 0
                    For M = 0 To F.Piles.Count - 1
                        PRED_XX(M) = New PYred
                        PRED_YY(M) = New PYred
                        ' Angle 0 gives the reduction for loading along X and PI/2 for loading
                        ' along Y. Mode 0 then overwrites these from PRED wherever the footing
                        ' carries a horizontal load.
                        PRED_XX(M).Pred = GenerateLateralInteractionListForPilesAllStagesSpecifiedAngle(F, nStages, M, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, DS.ProjectInfo, 0)
                        PRED_YY(M).Pred = GenerateLateralInteractionListForPilesAllStagesSpecifiedAngle(F, nStages, M, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, DS.ProjectInfo, PI / 2)
                    Next
                    'calculate lateral interaction based on true angle of cap
                    AdjustPileCapXXYYinteractionForTrueAngle(F, PRED, PRED_XX, PRED_YY)
                    Return

                ' Same per-direction factors as mode 0, but with no true-angle correction
                ' afterwards; control simply leaves the Select.
                Case 2
                    For M = 0 To F.Piles.Count - 1
                        PRED_XX(M) = New PYred
                        PRED_YY(M) = New PYred
                        PRED_XX(M).Pred = GenerateLateralInteractionListForPilesAllStagesSpecifiedAngle(F, nStages, M, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, DS.ProjectInfo, 0)
                        PRED_YY(M).Pred = GenerateLateralInteractionListForPilesAllStagesSpecifiedAngle(F, nStages, M, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, DS.ProjectInfo, PI / 2)
                    Next
                ' The user's PX and PY factors are repeated unchanged for every stage.
                Case 1 'constant p-y interaction
                    For M = 0 To F.Piles.Count - 1
                        PRED_XX(M) = New PYred
                        PRED_YY(M) = New PYred
                        PRED_XX(M).Pred = ReturnListOfValues(nStages, F.Piles(M).UserPY.PX)
                        PRED_YY(M).Pred = ReturnListOfValues(nStages, F.Piles(M).UserPY.PY)
                    Next
                    Return
            End Select

        End Sub

        ''' <summary>
        ''' The ReDim calls replace the caller's arrays because they are passed ByRef, so any
        ''' earlier contents are discarded. IsYreduction is set only for VerticalGroupMode 2; other
        ''' modes keep the PYred default.
        ''' </summary>
        Public Sub CalculatePZaxialInteractiorFactors(ByRef F As Footing, ByRef PredAxl() As PYred, ByRef PredAxlBearing() As PYred, ByRef nStages As Integer, ByRef DS As DesignSection, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep)
            ReDim PredAxl(F.Piles.Count - 1)
            ReDim PredAxlBearing(F.Piles.Count - 1)
            For M = 0 To F.Piles.Count - 1
                PredAxl(M) = New PYred
                PredAxl(M).Pred = GenerateAxialInteractionListForFootingPilesAllStages(F, nStages, DS.ProjectInfo, M, DS, Soils, P3)
                PredAxlBearing(M) = New PYred
                PredAxlBearing(M).Pred = GenerateBearingInteractionListForFootingPilesAllStages(F, nStages, DS.ProjectInfo, M, DS, Soils, P3)

                Select Case F.VerticalGroupMode
                    Case 2
                        PredAxl(M).IsYreduction = True
                        PredAxlBearing(M).IsYreduction = True
                End Select
            Next
        End Sub

        Public Sub PassPointLoadsToPileCapGroup(ByRef F As Footing, ByRef iST As Integer, ByRef P As Pilegroup, ByRef FS_LL As Double)

            ' Mode 0 applies footing resultants at the slab origin, mode 1 applies each load group
            ' at its own position, and mode 2 applies both for equilibrium analysis. Vertical
            ' values are negated before they reach the slab.
            Select Case F.LoadingMode

                Case 0

                    ' Only this mode scales by FS_LL. The moments are handed to addSlabPointLoad
                    ' in My, Mx order, as in mode 1.
                    Dim Fx As Double = F.Vx(iST) * FS_LL
                    Dim Fy As Double = F.Vy(iST) * FS_LL
                    Dim Fz As Double = -F.P(iST) * FS_LL
                    Dim Mx As Double = F.Mx(iST) * FS_LL
                    Dim My As Double = F.Myy(iST) * FS_LL
                    Dim Mz As Double = F.Torsion(iST) * FS_LL
                    P.slab.addSlabPointLoad(Fx, Fy, Fz, My, Mx, Mz, 0, 0, False, 0)
                Case Is = 1

                    Dim my As Double
                    Dim mx As Double
                    Dim mz As Double = 0

                    Dim fz As Double
                    Dim fx As Double
                    Dim fy As Double
                    ' Each group's critical axial and horizontal values and total moments are
                    ' applied unfactored at the group's X, Y. Torsion stays 0 for every load in
                    ' this mode.
                    For j = 0 To F.MyLoads.Count - 1

                        fz = -F.MyLoads(j).ReturnCriticalLoadAxial(iST)
                        fy = F.MyLoads(j).ReturnCriticalLoadHorizontalyy(iST)
                        fx = F.MyLoads(j).ReturnCriticalLoadHorizontalxx(iST)
                        mx = F.MyLoads(j).TotalLoadMx(iST)
                        my = F.MyLoads(j).TotalLoadMy(iST)

                        P.slab.addSlabPointLoad(fx, fy, fz, my, mx, mz, F.MyLoads(j).X, F.MyLoads(j).Y, False, 0)

                        ' Only sub-loads flagged as dynamic excitation are added again as separate
                        ' point loads, carrying their flag and multiplier id.
                        For jj = 0 To F.MyLoads(j).MyLoads.Count - 1
                            If F.MyLoads(j).MyLoads(jj).isDynamicExcitation = True Then
                                fx = F.MyLoads(j).MyLoads(jj).FX(iST)
                                fy = F.MyLoads(j).MyLoads(jj).FY(iST)
                                fz = -F.MyLoads(j).MyLoads(jj).FZ(iST)
                                mx = F.MyLoads(j).MyLoads(jj).Mx(iST)
                                my = F.MyLoads(j).MyLoads(jj).My(iST)

                                P.slab.addSlabPointLoad(fx, fy, fz, my, mx, mz, F.MyLoads(j).X, F.MyLoads(j).Y, F.MyLoads(j).MyLoads(jj).isDynamicExcitation, F.MyLoads(j).MyLoads(jj).excitationMultiplierId)
                            End If
                        Next

                    Next

                Case Is = 2

                    'FOR EQUILIBRIUM ANALYSIS

                    Dim fx As Double
                    Dim fy As Double
                    Dim fz As Double
                    Dim mx As Double
                    Dim my As Double
                    Dim mz As Double

                    ' The unfactored resultant, torsion included, goes in at the origin. Here the
                    ' moments are passed Mx before My.
                    fx = F.Vx(iST)
                    fy = F.Vy(iST)
                    fz = -F.P(iST)
                    mx = F.Mx(iST)
                    my = F.Myy(iST)
                    mz = F.Torsion(iST)

                    P.slab.addSlabPointLoad(fx, fy, fz, mx, my, mz, 0, 0, False, 0)
                    ' Torsion is cleared so that only the resultant carries it. Every sub-load,
                    ' dynamic or not, is then added at its group's position.
                    mz = 0
                    For j = 0 To F.MyLoads.Count - 1
                        For jj = 0 To F.MyLoads(j).MyLoads.Count - 1
                            fx = F.MyLoads(j).MyLoads(jj).FX(iST)
                            fy = F.MyLoads(j).MyLoads(jj).FY(iST)
                            fz = -F.MyLoads(j).MyLoads(jj).FZ(iST)
                            mx = F.MyLoads(j).MyLoads(jj).Mx(iST)
                            my = F.MyLoads(j).MyLoads(jj).My(iST)

                            P.slab.addSlabPointLoad(fx, fy, fz, mx, my, mz, F.MyLoads(j).X, F.MyLoads(j).Y, F.MyLoads(j).MyLoads(jj).isDynamicExcitation, F.MyLoads(j).MyLoads(jj).excitationMultiplierId)
                        Next
                    Next
            End Select

        End Sub

        ''' <summary>
        ''' P is late-bound, so slab and its members are resolved at run time and a missing member
        ''' fails only when called. F is not read.
        ''' </summary>
        Public Sub PassearthquakeLoadsToPileCapGroup(F As Footing, ByRef P As Object, ax As Double, ay As Double, az As Double)
            P.slab.includeEarthquakeExcitation = True
            P.slab.ax = ax
            P.slab.ay = ay
            P.slab.az = az
        End Sub

        Public Sub PassSideWallSoilPointLoadsPileCapGroup(ByRef F As Footing, ByRef iST1 As Integer, ByRef P As Object)
            Dim springs As New List(Of SlabPointLoad)
            Dim iST As Integer

            ' Clamping keeps the stage inside the footing's stage arrays; for example iST1 = 7
            ' with an IsActive upper bound of 5 uses stage 5.
            iST = Min(iST1, F.IsActive.GetUpperBound(0))

            springs = DeepCalculatorSimple.GenerateSoilSlabSpringAtRestPointLoadFooting(iST, F)
            ' A null or empty result leaves the slab's point loads unchanged.
            If springs Is Nothing OrElse springs.Count = 0 Then Exit Sub


            P.slab.slabpointloadS.AddRange(springs)


        End Sub

        Public Sub PassSideWallSoilspringsPileCapGroup(ByRef F As Footing, ByRef IST1 As Integer, ByRef SL As List(Of Soil), ByRef P As Object, ByRef nST As Integer)
            Dim iST As Integer

            ' Same clamping as for the side-wall point loads.
            iST = Min(IST1, F.IsActive.GetUpperBound(0))
            Dim springs As New List(Of slabSpring)
            springs = DeepCalculatorSimple.GenerateSoilSlabSpringForFootingSideWalls(iST, F, SL, nST)
            If springs Is Nothing OrElse springs.Count = 0 Then Exit Sub
            ' The springs go both into the footing's run-time side-wall list and into the slab's
            ' spring list.
            F.RunTimeSidewallSprings.AddRange(springs)
            P.slab.Springs.AddRange(springs)

        End Sub

        Public Sub PlaceAxialLoadFromMobilizedAxial(ByRef F As Footing)
            For Each p In F.Piles
                PlaceAxialLoadFromMobilizedAxial(p.MyPile.MyRes)
            Next
        End Sub

        ''' <summary>
        ''' Fx and FxTension are resized to the number of stages while keeping existing values.
        ''' </summary>
        Public Sub PlaceAxialLoadFromMobilizedAxial(ByRef RES As HelicalPileResults)
            ReDim Preserve RES.Fx(RES.IsActive.GetUpperBound(0))
            ReDim Preserve RES.FxTension(RES.IsActive.GetUpperBound(0))

            For istages = 0 To RES.IsActive.GetUpperBound(0)
                ' Zero counts as compression. For example, Paxial = -50 gives Fx = 0 and FxTension
                ' = -50, so tension is stored with its negative sign.
                If RES.StressPoints(istages).PYpileRES(0).Paxial >= 0 Then
                    RES.Fx(istages) = RES.StressPoints(istages).PYpileRES(0).Paxial
                    RES.FxTension(istages) = 0
                Else
                    RES.Fx(istages) = 0
                    RES.FxTension(istages) = RES.StressPoints(istages).PYpileRES(0).Paxial
                End If
            Next

        End Sub

        ''' <summary>
        ''' The list holds nST + 1 copies of val; for example nST = 3 gives four entries.
        ''' </summary>
        Public Function ReturnListOfValues(ByRef nST As Integer, ByRef val As Double) As List(Of Double)
            Dim out As New List(Of Double)

            For i = 0 To nST
                out.Add(val)
            Next

            Return out
        End Function

        Public Function GenerateLateralInteractionListForPilesAllStagesSpecifiedAngle(ByRef F As Footing, ByRef nStages As Integer, ByRef iPile As Integer, ByRef RATIO_D As Double, ByRef RED_SIDE As Double, ByRef RED_FRONT As Double, ByRef RED_BACK As Double, ByRef MyI As ProjectInformation, ByRef AngleRAD As Double) As List(Of Double)

            Dim out As New List(Of Double)
            Dim A As Double

            ' The loop is inclusive, giving one factor per stage from 0 to nStages.
            For i = 0 To nStages
                A = GenerateLateralInteractionFactorForPilesAtStageSpecifiedAngle(F, i, iPile, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, MyI, AngleRAD)
                out.Add(A)
            Next

            Return out
        End Function

        Public Function GenerateLateralInteractionFactorForPilesAtStageSpecifiedAngle(ByRef F As Footing, ByRef MyN1 As Integer, ByRef iPile As Integer, ByRef RATIO_D As Double, ByRef RED_SIDE As Double, ByRef RED_FRONT As Double, ByRef RED_BACK As Double, ByRef MyI As ProjectInformation, ByRef AngleRAD As Double) As Double

            Dim i As Integer = MyN1

            ' A stage past the footing's last stage uses that last stage. An inactive stage
            ' returns 1, meaning no reduction.
            i = Min(i, F.IsActive.GetUpperBound(0))
            If F.IsActive(i) = False Then Return 1

            Dim Mycalc As New FootingCalculator
            ' A new FootingCalculator is created on every call, so no state carries over between
            ' stages or piles.
            Return Mycalc.CalculateInteractionEffectBetweenPileAndPileList(F.Piles(iPile).MyPile.MyPile, F.Piles, iPile, AngleRAD, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, MyI, MOD_3D_Project.Project3D)

        End Function

        ''' <summary>
        ''' Every PRred(p).Pred list is indexed by stage into arrays sized from F.IsActive, so those
        ''' lists must not be longer than IsActive. Inactive stages keep tmag = 0 and are skipped.
        ''' </summary>
        Public Sub AdjustPileCapXXYYinteractionForTrueAngle(ByRef F As Footing, ByRef PRred() As PYred, ByRef PRred_XX() As PYred, ByRef PRred_YY() As PYred)

            Dim Angle(F.IsActive.GetUpperBound(0)) As Double
            Dim tmag(F.IsActive.GetUpperBound(0)) As Double
            For M = 0 To F.IsActive.GetUpperBound(0)
                If F.IsActive(M) Then
                    Dim fx As Double = F.GetLoadX(M, False)
                    Dim Fy As Double = F.GetLoadY(M, False)
                    tmag(M) = Math.Sqrt(fx ^ 2 + Fy ^ 2)
                    ' With no horizontal load the direction is set to +X so FindAnglefromX gets a
                    ' defined vector. tmag = 0 then keeps the per-direction factors already
                    ' computed for that stage.
                    If fx = 0 And Fy = 0 Then
                        fx = 1
                        tmag(M) = 0
                    End If
                    ' Cos and Sin below use this angle as radians.
                    Angle(M) = FindAnglefromX(fx, Fy, 0, 0)
                End If

            Next
            If PRred IsNot Nothing Then
                For p = 0 To PRred.GetUpperBound(0)
                    For M = 0 To PRred(p).Pred.Count - 1
                        If tmag(M) > 0 Then
                            Dim Pmajor As Double = PRred(p).Pred(M) * Math.Cos(Angle(M))
                            Dim pminor As Double = PRred(p).Pred(M) * Math.Sin(Angle(M))
                            ' Each result is floored at 0.1. For example, Pred = 0.8 at 30 degrees
                            ' gives XX = 0.8 × 0.866 ≈ 0.69 and YY = 0.8 × 0.5 = 0.4. At 0 degrees
                            ' YY would be 0 and becomes 0.1.
                            PRred_XX(p).Pred(M) = Math.Max(Math.Abs(Pmajor), 0.1)
                            PRred_YY(p).Pred(M) = Math.Max(Math.Abs(pminor), 0.1)
                        End If
                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Stages run from 0 to DS.GetNumberOfStages inclusive. For each pile, the mobilized axial
        ''' force is turned into a one-load LoadGroup, and structural capacity is checked per stage.
        ''' Ratios and critical stages are then passed back into the pile's results.
        ''' </summary>
        Public Sub CalculatePileCapsAndChecksAllStages(ByRef F As Footing, ByRef DS As DesignSection, ByRef UseProfiles As Boolean, OptPassCriticalToRES As Boolean, ByRef p3 As Project3D_Deep)

            Dim Mycalc As New PileAnalysisCalculator

            Dim iSTmax As Integer = DS.GetNumberOfStages
            Dim Msections As Integer = NonHelicalSections.Count
            Dim J As Integer = 1

            ' NonHelicalSections is indexed from 0 through J - 1. Section types 3 and 4 are
            ' parametrized with the design section's concrete code before any pile check.
            While J <= Msections
                If NonHelicalSections(J - 1).SectionType = 3 Or NonHelicalSections(J - 1).SectionType = 4 Then
                    NonHelicalSections(J - 1).ParametrizationConcreteDetailedSection(DS.ConcCodeIndex)
                End If
                J = J + 1
            End While


            For jj = 0 To F.Piles.Count - 1

                Dim M As New LoadGroup
                Dim LA_SETTS As List(Of Helical_Analysis_Settings) = SetPileGroupHelicalAssumptionsListForFTpile(F.Piles(jj), F, DS, UseProfiles)
                M.AddLoad(iSTmax)
                M.ResizeResults(DS)


                For ISTAGES = 0 To iSTmax
                    ' The axial force comes from the first P-y stress point of each stage,
                    ' positive in compression.
                    M.MyLoads(0).VAL(ISTAGES).FZ = F.Piles(jj).MyPile.MyRes.StressPoints(ISTAGES).PYpileRES(0).Paxial
                    If M.MyLoads(0).FZ(ISTAGES) >= 0 Then
                        'compression
                        F.Piles(jj).MyPile.MyRes.Fx(ISTAGES) = M.MyLoads(0).FZ(ISTAGES)
                        M.TotalLoadZcomp(ISTAGES) = M.MyLoads(0).FZ(ISTAGES)
                    Else
                        'tension and by now its opposite sign then from Paxial(+ in compression, - in tension)
                        F.Piles(jj).MyPile.MyRes.Fx(ISTAGES) = 0
                        F.Piles(jj).MyPile.MyRes.FxTension(ISTAGES) = M.MyLoads(0).FZ(ISTAGES)
                        M.TotalLoadZtension(ISTAGES) = M.MyLoads(0).FZ(ISTAGES)
                    End If
                Next

                ' When stage 0 does not use the soil code, the group's load totals are recomputed
                ' across all stages before the checks.
                If DS.Stages(0).SoilCode_Use = False Then
                    M.CalculateAllLoadsAllStages(DS, -1)
                End If

                For ISTAGES = 0 To iSTmax

                    ' StressCheckSTR is cleared first so the capacity routine starts from zero for
                    ' this stage.
                    F.Piles(jj).MyPile.MyRes.StressCheckSTR(ISTAGES) = 0 'reset

                    Call Mycalc.CalculateStructuralCapacityWithCodesStressPoints(ISTAGES, F.Piles(jj).MyPile.MyPile, DS, MOD_3D_Project.HelicalAnchors, F.Piles(jj).MyPile.MyRes.StressPoints(ISTAGES), LA_SETTS(ISTAGES), F.Piles(jj).MyPile.MyRes, M, False, OptPassCriticalToRES, p3)

                    ' This test runs after the capacity calculation, so SetAxialStructuralCapacity
                    ' is called only when that calculation left the tension capacity at 0.
                    If F.Piles(jj).MyPile.MyRes.PallSTRtension(ISTAGES) = 0 Then
                        Call SetAxialStructuralCapacity(DS, F.Piles(jj).MyPile.MyPile, LA_SETTS(ISTAGES), ISTAGES, MOD_3D_Project.HelicalAnchors, F.Piles(jj).MyPile.MyRes.MyXML(ISTAGES), F.Piles(jj).MyPile.MyRes, p3)
                    End If

                    F.Piles(jj).MyPile.MyRes.DetermineCriticalStructuralCheck(ISTAGES)
                Next

                ' Ratios, stress ratios and critical loads are found only after every stage has
                ' been checked, because they span all stages.
                Mycalc.CalculateRatiosAndPassLoads(M, F.Piles(jj).MyPile.MyRes.MyXML, DS, True, F.Piles(jj).MyPile.MyPile, F.Piles(jj).MyPile.MyRes, LA_SETTS, F.Piles(jj).MyPile.myLoadsTrap)

                Mycalc.SetStressRatios_PYresponseList(DS, F.Piles(jj).MyPile.MyRes, M)
                F.Piles(jj).MyPile.MyRes.DetermineCriticalLoadsAndStages()
            Next

        End Sub

        Public Sub Set3DgraphCapResults(ByRef F As Footing)
            For Each p In F.Piles
                For i = 0 To p.MyPile.MyRes.StressPoints.GetUpperBound(0)
                    ' Each stress point of every pile is interpolated for the 3D capacity graph
                    ' using the fixed argument 40.
                    PyPile.InterpolateStresspointfor3Dcapacities(40, p.MyPile.MyRes.StressPoints(i))
                Next
            Next
        End Sub

        Public Function LateralAnalysisToBePerformed(ByRef MyAxLoads As LoadGroup) As Boolean

            ' The result is True if any stage has a nonzero minimum or maximum total X load. Any
            ' run-time error, such as unallocated arrays, jumps to L0 and returns False.
            On Error GoTo L0
            For ISTAGES = 0 To MyAxLoads.TotalLoadXmax.GetUpperBound(0)
                If MyAxLoads.TotalLoadXmin(ISTAGES) <> 0 Or MyAxLoads.TotalLoadXmax(ISTAGES) <> 0 Then Return True
            Next


L0:             Return False
        End Function

        Public Function LateralAnalysisToBePerformed(ByRef MyN As Integer, ByRef MyAxLoads As LoadGroup) As Boolean

            On Error GoTo L0
            ' MyN is clamped to the last stage. The loop repeats the test on that single stage, so
            ' the result depends only on stage i, and errors return False.
            Dim i As Integer = Min(MyAxLoads.TotalLoadXmax.GetUpperBound(0), MyN)
            For ISTAGES = 0 To MyAxLoads.TotalLoadXmax.GetUpperBound(0)
                If MyAxLoads.TotalLoadXmin(i) <> 0 Or MyAxLoads.TotalLoadXmax(i) <> 0 Then Return True
            Next


L0:             Return False
        End Function

        Public Function PushOverLateralAnalysisToBePerformed(ByRef HA As Helical_Analysis_Settings) As Boolean
            ' The result is True only when the lateral assumption's AnalysisType is 1. An error,
            ' such as a missing LateralAssume, returns False.
            On Error GoTo L0
            If HA.LateralAssume.AnalysisType = 1 Then
                Return True
            End If

L0:             Return False

        End Function


    End Class


End Module
