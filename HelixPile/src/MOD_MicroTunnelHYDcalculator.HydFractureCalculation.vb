' Computes hydraulic-fracture results along utility alignments, either per design section or for
' the whole 3D project. Each alignment is first sampled into stationed result points, one set for
' each active stage. Then soil pressures and the allowable fluid pressure are found at every
' point, with the limit coming from a closed-form cavity pressure (Pmax) that depends on the
' friction angle. Drilling-fluid pressure, minimum drilling pressures, settlement and, when
' class-level modes switch them on, thrust, pipe weight and bending/combined stress are then
' added. Results are held per line in HYDfractureStageResultHolder objects, and MyItemIndex links
' each holder back to its source line. SetMaxValues is called again after every pass that adds
' values.
Imports HelixPile.MODsoils
Imports GMap.NET
Imports Newtonsoft.Json
Imports System.Drawing.Drawing2D
Imports System.Security.Claims
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports System.Security.Policy
Imports System.Drawing.Design
Imports MathNet.Numerics.Integration
Imports System.Reflection

Partial Module MOD_MicroTunnelHYDcalculator


    Partial Public Class MicroTunnelHydraulicFractureCalculator
        '----------------------------------
        '----------------------------------


        Public Function ReturnRPmaxFactor(ByRef SL As Soil) As Double
            ' RPmaxMode 0 reads the class-level chart factor for the soil type, and gravel (type
            ' 3) reuses the sand factor. Mode 1 uses the user value and any other mode gives 0.5.
            ' In mode 0 a soil type outside 0–5 leaves the inner Select with no Return, so the
            ' function yields the Double default of 0.
            Select Case RPmaxMode

                Case 0 'chart

                    Select Case SL.SoilType
                        Case 0 'sands
                            Return RpFactorSands
                        Case 1 'clays
                            Return RpFactorClays
                        Case 2 'Silts
                            Return RpFactorSilts
                        Case 3 'gravel
                            Return RpFactorSands
                        Case 4 'Intermediate
                            Return RpFactorIntermediateGEO
                        Case 5 'organic soils
                            Return 0.5  ' no data
                    End Select

                Case 1
                    Return RPfactorUser
                Case Else
                    Return 0.5
            End Select
        End Function

        Public Function PmaxFromEquation(ByRef SL As Soil, ByRef So As Double, ByRef MyI As ProjectInformation, ByRef G As Double, ByRef ConvertSoil As Boolean, ByRef Ro As Double, ByRef Rpmax As Double, ByRef u As Double, ByRef EQ_TYPE As Integer) As Double

            ' EQ_TYPE 0 uses only the cohesive form. EQ_TYPE 1 takes the largest of the cohesive
            ' form, the cohesion-free form and u+So+c, so the result is never below pore pressure
            ' plus So plus cohesion. Any other value falls through and returns 0.
            Select Case EQ_TYPE

                Case 0 'u+So*(1+sin(ff))+c*cos(ff)+c*cot(ff))*((ro/rpmax)^2+(So*sin(ff)+c*cos(ff))/G)^(-sin(ff)/(1+sin(ff)))

                    Return DelftEquation(SL, So, MyI, G, ConvertSoil, Ro, Rpmax, u)

                Case 1


                    Dim B As Double = DelftEquation(SL, So, MyI, G, ConvertSoil, Ro, Rpmax, u)
                    Dim B2 As Double = DelftEquationPmax2(SL, So, MyI, G, ConvertSoil, Ro, Rpmax, u)

                    ' Cohesion is scaled by ConvC here whether or not ConvertSoil is set. The two
                    ' equation calls scale it only when ConvertSoil is True.
                    Dim sr As Double = u + So + SL.c * MyI.ConvC

                    Dim pmax As Double = Math.Max(B, B2)

                    pmax = Math.Max(pmax, sr)

                    Return pmax


            End Select
        End Function
        '20231212 fix - noted on delft
        Public Function DelftEquation(ByRef SL As Soil, ByRef So As Double, ByRef MyI As ProjectInformation, ByRef G As Double, ByRef ConvertSoil As Boolean, ByRef Ro As Double, ByRef Rpmax As Double, ByRef u As Double) As Double

            Dim ff, c As Double

            ff = SL.FR
            c = SL.c

            ' With ConvertSoil the friction angle is taken as degrees and cohesion is put into
            ' working units. Without it, callers must pass radians and already converted cohesion.
            If ConvertSoil = True Then
                ff = RAD(ff)
                c *= MyI.ConvC
            End If

            ' Example with So=100, φ=30°, c=0: DEL1 = 100·1.5 = 150. Adding c·cotφ shifts stresses
            ' so that cohesive soil can be treated like a frictional one, and the shift is taken
            ' off again on the return line.
            Dim DEL1 As Double = So * (1 + Math.Sin(ff)) + c * Math.Cos(ff) + c * cot(ff)

            ' Rpmax and G must be nonzero. Example with Ro=0.5, Rpmax=5, G=10000: DEL2 = 0.01 +
            ' 50/10000 = 0.015.
            Dim DEL2 As Double = (Ro / Rpmax) ^ 2 + (So * Math.Sin(ff) + c * Math.Cos(ff)) / G

            ' For ff = 0 the expression below is the limit of the general form as ff tends to 0.
            If ff = 0 Then
                Return Math.Max(u + So + c - c * Math.Log(DEL2), 0)
            End If

            ' For φ=30° EXP = −0.5/1.5 = −1/3. Continuing the example, 0.015^(−1/3) ≈ 4.06, so
            ' pout ≈ 150·4.06 ≈ 608.
            Dim EXP As Double = -Math.Sin(ff) / (1 + Math.Sin(ff))

            Dim DEL3 As Double = DEL2 ^ EXP

            Dim pout As Double = DEL1 * DEL3

            ' Subtracting c·cotφ undoes the shift made in DEL1. Negative results are clamped to
            ' zero.
            Return Math.Max(u + pout - c * cot(ff), 0)

        End Function

        ''' <summary>
        ''' Same form as DelftEquation with cohesion left out of DEL1 and DEL2. Only the angle is
        ''' converted, and the φ=0 case needs no special branch because DEL2^0 is 1.
        ''' </summary>
        Public Function DelftEquationPmax2(ByRef SL As Soil, ByRef So As Double, ByRef MyI As ProjectInformation, ByRef G As Double, ByRef ConvertSoil As Boolean, ByRef Ro As Double, ByRef Rpmax As Double, ByRef u As Double) As Double

            Dim ff, c As Double

            ff = SL.FR
            c = SL.c

            If ConvertSoil = True Then
                ff = RAD(ff)
            End If

            Dim DEL1 As Double = So * (1 + Math.Sin(ff))

            Dim DEL2 As Double = (Ro / Rpmax) ^ 2 + (So * Math.Sin(ff)) / G

            Dim EXP As Double = -Math.Sin(ff) / (1 + Math.Sin(ff))

            Dim DEL3 As Double = DEL2 ^ EXP

            Dim pout As Double = DEL1 * DEL3

            Return Math.Max(u + pout, 0)

        End Function

        ''' <summary>
        ''' Samples the alignment every CalcStep and builds one stage result for the chosen stage,
        ''' or one for each active stage.
        ''' </summary>
        Public Function SetResultPointsForLine(ByRef p As SubwayAlignment, ByRef DS As DesignSection) As HYDfractureStageResultHolder

            p.SetStationXatPoints()

            Dim RS As HYDfractureStageResultHolder = New HYDfractureStageResultHolder

            Dim L As List(Of Node3D) = New List(Of Node3D)

            L = p.GenerateFullPathPointListWithElevations(0, CalcStep, True)

            Dim U As UtilitySection = UtilitySection.ReturnFromTag(Project3D.UtilitySections, p.UtilitySectionTag)

            If U IsNot Nothing Then
                p.DiameterDX = U.BM.D
            End If

            ' Ro is half the line diameter in working units. When a utility section is found, its
            ' beam diameter is used instead.
            Dim ROsection As Double = p.DiameterDX * 0.5 * DS.ProjectInfo.ConvDX
            Dim RpipeSec As Double = -1

            If U IsNot Nothing Then
                ROsection = U.BM.D * 0.5 * DS.ProjectInfo.ConvDX
            End If

            ' A drilling diameter turns Ro into the bore radius, and the pipe radius is kept
            ' separately. Example with D=0.3, drilling D=0.45, ConvDX=1: Ro=0.225, Rpipe=0.15.
            ' Without a drilling diameter Rpipe stays −1, so SetStageRes later sets Rpipe equal to
            ' Ro.
            If p.DiameterDXdrilling > 0 Then
                RpipeSec = ROsection
                ROsection = p.DiameterDXdrilling * 0.5 * DS.ProjectInfo.ConvDX
            End If

            ' A non-negative StageToPerform limits the work to that single stage, and only if it
            ' is active.
            If p.HYDsettings.StageToPerform >= 0 Then

                Dim RStage As HydFractureStageResults = New HydFractureStageResults
                Dim MyN As Integer = p.HYDsettings.StageToPerform

                If p.StageManager.IsActive(MyN) = True Then


                    RStage = SetStageRes(MyN, L, ROsection, RpipeSec)

                    RS.RES.Add(RStage)

                End If

            Else

                ' The upper bound is inclusive, so stage indices 0 through GetNumberOfStages() are
                ' all checked.
                For i = 0 To DS.GetNumberOfStages()

                    If p.StageManager.IsActive(i) = True Then

                        Dim RStage As HydFractureStageResults = New HydFractureStageResults

                        RStage = SetStageRes(i, L, ROsection, RpipeSec)

                        RS.RES.Add(RStage)

                    End If

                Next

            End If

            Return RS

        End Function

        ''' <summary>
        ''' Builds the result points for one stage from the sampled nodes. Stations are cumulative
        ''' plan distances, and the vertical angles come from adjacent points. An empty node list
        ''' returns Nothing instead of an empty result.
        ''' </summary>
        Public Function SetStageRes(ByRef MyN As Integer, ByRef L As List(Of Node3D), Optional ByVal Ro As Double = -1, Optional ByVal Rpipe As Double = -1) As HydFractureStageResults

            Dim RS As HydFractureStageResults = New HydFractureStageResults

            If L.Count = 0 Then
                Return Nothing
            End If

            Dim ChainA As List(Of Double) = New List(Of Double) From {0}

            For I = 1 To L.Count - 1

                ' Stations add up the plan length of each segment. Example with segments of 2.0
                ' and 1.5: stations 0, 2.0, 3.5.
                ChainA.Add(ChainA(I - 1) + Node_DistancePlan(L(I - 1), L(I)))

            Next


            RS.MyN = MyN

            Dim index As Integer = -1

            For Each P In L

                Dim RP As HYDfractureResultPoint = New HYDfractureResultPoint
                RP.PT = P.Clone

                index = index + 1

                RP.Station = ChainA(index)

                RS.PT.Add(RP)

            Next

            ' Ro is written to both radii first, so a missing pipe radius defaults to the bore
            ' radius. The Rpipe block below must run after this one to override it.
            If Ro > 0 Then

                For Each r As HYDfractureResultPoint In RS.PT

                    r.Ro = Ro
                    r.Rpipe = Ro

                Next

            End If

            If Rpipe > 0 Then

                For Each r As HYDfractureResultPoint In RS.PT

                    r.Rpipe = Rpipe

                Next

            End If

            ' The first point takes the angle of the first segment, and each later point takes the
            ' angle of the segment ending at it. A single point gets no angle.
            If L.Count > 1 Then

                Dim i As Integer = 0

                RS.PT(i).INST.AlphaVRAD = FindAngleFromXZ(RS.PT(0).PT, RS.PT(1).PT)

                For i = 1 To RS.PT.Count - 1

                    RS.PT(i).INST.AlphaVRAD = FindAngleFromXZ(RS.PT(i - 1).PT, RS.PT(i).PT)

                Next

            End If

            SetResTemperatures(RS)

            Return RS

        End Function

        ''' <summary>
        ''' Calculates soil-based hydraulic-fracture pressures at every point of one stage, then
        ''' sets the allowable fracture pressures for the whole stage.
        ''' </summary>
        Public Sub CalculateForHYDfractureStageResult(ByRef o As HydFractureStageResults, ByRef p As SubwayAlignment, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef MySoils As List(Of Soil))

            Dim S As List(Of Soil) = New List(Of Soil)
            Soil.CopyArray(MySoils, S, False, True)

            ' A negative stage index is clamped to 0 before it is used for soil codes and pressure
            ' lookups.
            o.MyN = Math.Max(o.MyN, 0)

            For Each pt As HYDfractureResultPoint In o.PT

                Dim SC As New General_SoilCode

                ' A fresh soil code is filled for every point, so values from one point do not
                ' carry over to the next.
                DS.Return_TempUserCode(o.MyN, SC)

                CalculateHYDpressureDelftOnDesignSection(pt.PT.X, pt.PT.Z, DS, o.MyN, pt.Ro, DS.ProjectInfo, S, P3, SC, pt)

            Next

            SetPallowFrac(o)

        End Sub

        'ok
        Public Sub CalculateForHYDfractureStageResultHolder(ByRef o As HYDfractureStageResultHolder, ByRef p As SubwayAlignment, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef MySoils As List(Of Soil))

            ' Fluid and minimum drilling pressures are only computed for the first active stage of
            ' the line. Settlement and maxima are computed for every stage.
            Dim FirstActiveStage As Integer = p.ReturnFirstActiveStage(DS.GetNumberOfStages())

            For Each R As HydFractureStageResults In o.RES

                CalculateForHYDfractureStageResult(R, p, DS, P3, MySoils)

                'set Gw
                If R.MyN = FirstActiveStage And FirstActiveStage >= 0 Then
                    ' The water unit weight comes from the section's first water entry, converted
                    ' with ConvG, so DS.Water must hold at least one entry.
                    CalculateDrillFluidPressure(R, p, DS.ProjectInfo, DS.Water(0).g * DS.ProjectInfo.ConvG)
                    CalculateMinDrillingPressures(R, DS.ProjectInfo, p)

                End If

                PerformSettlement2D(R, DS, MySoils, P3, p)


                R.SetMaxValues()
            Next

        End Sub

        '20231113 bug in thrust
        Public Sub CalculateForHYDfractureForAllLinesOnDS(ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef DS_Index As Integer)

            ' The result list is replaced before the early exits, so a section with no lines ends
            ' with an empty list instead of old results.
            DS.HydFractureRES = New List(Of HYDfractureStageResultHolder)

            If DS.HydFractureLines Is Nothing = True Then
                Exit Sub
            End If

            If DS.HydFractureLines.Count = 0 Then
                Exit Sub
            End If

            For i = 0 To DS.HydFractureLines.Count - 1

                Dim p As SubwayAlignment = DS.HydFractureLines(i)


                If p.HYDsettings.PerformHYDanalysis = True Then

                    Dim RP As HYDfractureStageResultHolder = New HYDfractureStageResultHolder
                    RP = SetResultPointsForLine(p, DS)

                    ' MyItemIndex stores the position in HydFractureLines. The later loops use it
                    ' to find the source line again, because lines without analysis are skipped
                    ' here.
                    RP.MyItemIndex = i
                    RP.ItemName = DS.HydFractureLines(i).Name

                    DS.HydFractureRES.Add(RP)

                End If

            Next

            ' FE results are attached after every holder is built and before the per-point
            ' calculation runs.
            If DS.UseFE = True Then
                SetFEM2D_HDDresults(DS.HydFractureRES, DS, DS_Index)
            End If

            For Each R As HYDfractureStageResultHolder In DS.HydFractureRES

                CalculateForHYDfractureStageResultHolder(R, DS.HydFractureLines(R.MyItemIndex), DS, P3, MySoils)

            Next

            'check if calculation of thrust
            If ThrustCalcMode > 0 Then
                Dim SL As List(Of Soil) = New List(Of Soil)
                Soil.CopyArray(MySoils, SL, False, True)
                Dim un As Integer = 0
                Dim TempUserCode As New General_SoilCode
                Reset_SoilCode(TempUserCode)

                For Each R As HYDfractureStageResultHolder In DS.HydFractureRES

                    Dim P As SubwayAlignment = DS.HydFractureLines(R.MyItemIndex)
                    Dim FirstActiveStage As Integer = P.ReturnFirstActiveStage(DS.GetNumberOfStages())

                    For Each ST As HydFractureStageResults In R.RES

                        CalculateThrustsForDS(DS, ST.MyN, SL, P3, ST, TempUserCode, un, P)
                        ' The push-pull start flag is the inverse of StartsFromMinX. Push-pull
                        ' thrust is only computed for the first active stage, while thrusts and
                        ' pipe weight are computed for every stage.
                        Dim FirstStart As Boolean = Not P.HYDsettings.StartsFromMinX

                        If PipeWeightMethod > 0 Then
                            SetPipeWeightAndUpliftsEtc(ST, P, P3)

                        End If

                        If ST.MyN = FirstActiveStage And FirstActiveStage >= 0 Then
                            CalculatePushPullThrust(ST, P3.GeneralInfo, FirstStart)
                        End If

                        ST.SetMaxValues()

                    Next
                Next

            End If

            ' Bending is always done. The FEM bending pass is added when the section uses FE, and
            ' combined stress follows, so it can draw on both.
            If InstallationStressCalculation > 0 Then

                For Each R As HYDfractureStageResultHolder In DS.HydFractureRES

                    Dim P As SubwayAlignment = DS.HydFractureLines(R.MyItemIndex)

                    For Each ST As HydFractureStageResults In R.RES

                        PerformBendingAnalysis(ST, P3.GeneralInfo, P3, P)
                        If DS.UseFE = True Then
                            PerformBendingAnalysis_FEM2D(ST, DS.ProjectInfo, P3, P)
                        End If

                        PerformCombinedStressAnalysis(ST, P3.GeneralInfo, P, P3, DS.GetNumberOfStages, False)
                        ST.SetMaxValues()

                    Next

                Next
            End If

        End Sub

        'ok
        Public Sub CalculateThrustsForDS(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef SL As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef o As HydFractureStageResults, ByRef tempUserCode As General_SoilCode, ByRef UndrainedMode As Integer, ByRef p As SubwayAlignment)

            ' Groundwater unit weight is taken from the first design section's first water entry,
            ' not from DS, and is passed on without ConvG scaling.
            Dim DS1 As DesignSection = P3.DesignSections(0)
            Dim Gw As Double = DS1.Water(0).g

            Dim B As SteelBeam = GetSteelBeamFromSubwayAlignment(p, P3)

            ' In mode 2, curve radii and pipe weight are set before the per-point side resistance.
            ' The caller may set pipe weight again when PipeWeightMethod > 0.
            If ThrustCalcMode = 2 Then
                SetCurveRadiusValues(o, P3.GeneralInfo, P3, p)
                SetPipeWeightAndUpliftsEtc(o, p, P3)

            End If

            ' For each point, the boring at its X and the vertical stress at its X and Z are
            ' found, and the ground elevation is recorded before side resistance is set. ELW is a
            ' local 0.
            For Each is_lastPt In o.PT

                Dim ELW As Double = 0.0#

                Dim B1 As MOD_BoringClass.Boring = DS.BoringAtX(is_lastPt.PT.X, MyN, SL, P3.Borings, P3, True)

                Dim SVE As Double = 0.0#
                DS.SVE_DS(MyN, is_lastPt.PT.X, is_lastPt.PT.Z, B1, True, SL, DS, False, tempUserCode, False, P3.Slabs, P3, SVE)

                is_lastPt.ELground = Y_SurfaceGeneral(MyN, is_lastPt.PT.X, DS, P3)
                SetResPointSideResETC(B1, is_lastPt.ELW, ELW, is_lastPt.Ro, P3.GeneralInfo, SL, Gw, UndrainedMode, is_lastPt, B)

            Next

        End Sub

        ''' <summary>
        ''' Marches from the entry end, starting at the head pressure and adding fluid hydrostatic
        ''' change segment by segment. Example with head 50 and gFluid 12: a point 2 units lower
        ''' than the previous one gets 50 + 2·12 = 74.
        ''' </summary>
        Public Sub CalculateDrillFluidPressure(ByRef o As HydFractureStageResults, ByRef p As SubwayAlignment, ByRef MyI As ProjectInformation, ByRef gw As Double)

            Dim iStart, iEnd As Integer
            Dim iStep As Integer = 1

            iStart = 1
            iEnd = o.PT.Count - 1

            ' When the entry is at the max-X end, the loop starts at the second-to-last point and
            ' walks down to index 0.
            If p.HYDsettings.StartsFromMinX = False Then
                iStart = o.PT.Count - 2
                iEnd = 0
                iStep = -1
            End If

            Dim Hpress As Double = p.HYDsettings.HeadPressure

            If MyI.UnitSystem = 1 Then
                ' In unit system 1 the head pressure is multiplied by 0.144 before use.
                Hpress *= 0.144
            End If

            Dim iFirst As Integer = 0

            If p.HYDsettings.StartsFromMinX = False Then
                iFirst = o.PT.Count - 1
            End If

            o.PT(iFirst).uFluid = Hpress

            Dim gFluid As Double = gw * FluidDensityFactor

            For i = iStart To iEnd Step iStep

                iFirst = i - iStep
                ' A drop in Z raises the fluid pressure and a rise lowers it. Each point depends
                ' on the one before it in march order, so the loop direction must match iStep.
                o.PT(i).uFluid = o.PT(iFirst).uFluid + (o.PT(iFirst).PT.Z - o.PT(i).PT.Z) * gFluid

            Next

        End Sub

        ''' <summary>
        ''' Project-level counterpart of the design-section run. It covers every utility line
        ''' flagged for analysis, using one copied soil list for all lines.
        ''' </summary>
        Public Sub CalculateForHYDfractureProject3D(ByRef P3 As Project3D_Deep)

            P3.HDD_FractureResults = New List(Of HYDfractureStageResultHolder)

            Dim itemcounter As Integer = -1
            Dim SL As List(Of Soil) = New List(Of Soil)
            Soil.CopyArray(P3.Soils, SL, False, True)

            For Each p As SubwayAlignment In P3.UtilityLines

                ' The counter runs for every line, including skipped ones, so MyItemIndex matches
                ' the position in P3.UtilityLines.
                itemcounter += 1

                If p.HYDsettings.PerformHYDanalysis = True Then

                    Dim RP As HYDfractureStageResultHolder = New HYDfractureStageResultHolder
                    RP = SetResultPointsForLineP3(p, P3)
                    If RP IsNot Nothing Then
                        RP.MyItemIndex = itemcounter
                        RP.ItemName = p.Name

                        P3.HDD_FractureResults.Add(RP)

                    End If

                End If

            Next

            For Each R As HYDfractureStageResultHolder In P3.HDD_FractureResults

                CalculateForHYDfractureStageResultHolderProject3D(R, P3.UtilityLines(R.MyItemIndex), P3, SL)

            Next

        End Sub

        'OK
        Public Function SetResultPointsForLineP3(ByRef p As SubwayAlignment, ByRef P3 As Project3D_Deep) As HYDfractureStageResultHolder

            p.SetStationXatPoints()

            Dim RS As HYDfractureStageResultHolder = New HYDfractureStageResultHolder

            Dim L As List(Of Node3D) = New List(Of Node3D)

            ' Unlike the design-section path, the full path is taken unsampled and then split here
            ' wherever a segment is longer than CalcStep.
            L = p.GenerateFullPathPointListWithElevations(0)

            'check if we need to break the line

            If L.Count > 1 Then

                ' Segments are walked from the end so that inserting nodes does not shift the
                ' indices still to be visited.
                For i = L.Count - 2 To 0 Step -1

                    Dim Dist As Double = Node_Distance(L(i), L(i + 1))

                    If Dist > CalcStep Then

                        Dim nbefore As Node3D = L(i).Clone
                        Dim nafter As Node3D = L(i + 1).Clone
                        ' Assigning a Double to an Integer rounds it. Example with Dist=2.5,
                        ' CalcStep=1: 3.5 rounds to 4, and nodes are inserted at 1.875, 1.25 and
                        ' 0.625. Because each insertion goes to i+1, they end up in ascending
                        ' order with 0.625 spacing.
                        Dim nC As Integer = Dist / CalcStep + 1

                        For ch = nC - 1 To 1 Step -1

                            Dim newN As Node3D = New Node3D
                            If Find_NodeBetweenNodes3DFull(nbefore, nafter, Dist * ch / nC, newN, True) = True Then
                                L.Insert(i + 1, newN)
                            End If

                        Next

                    End If

                Next

            End If

            Dim U As UtilitySection = UtilitySection.ReturnFromTag(P3.UtilitySections, p.UtilitySectionTag)

            If U IsNot Nothing Then
                p.DiameterDX = U.BM.D
            End If

            Dim ROsection As Double = p.DiameterDX * 0.5 * P3.GeneralInfo.ConvDX

            Dim RpipeSec As Double = -1

            If p.DiameterDXdrilling > 0 Then
                RpipeSec = ROsection
                ROsection = p.DiameterDXdrilling * 0.5 * P3.GeneralInfo.ConvDX
            End If

            If p.HYDsettings.StageToPerform >= 0 Then

                Dim RStage As HydFractureStageResults = New HydFractureStageResults
                Dim MyN As Integer = p.HYDsettings.StageToPerform

                If p.StageManager.IsActive(MyN) = True Then


                    RStage = SetStageRes(MyN, L, ROsection, RpipeSec)

                    RS.RES.Add(RStage)

                End If

            Else

                ' Stage bounds come from the project maximum, inclusive, instead of a design
                ' section's stage count.
                For i = 0 To P3.MaxNumberOfStages()

                    If p.StageManager.IsActive(i) = True Then

                        Dim RStage As HydFractureStageResults = New HydFractureStageResults

                        RStage = SetStageRes(i, L, ROsection, RpipeSec)

                        RS.RES.Add(RStage)

                    End If

                Next

            End If

            Return RS


        End Function
        'OK
        Public Sub CalculateForHYDfractureStageResultHolderProject3D(ByRef o As HYDfractureStageResultHolder, ByRef p As SubwayAlignment, ByRef P3 As Project3D_Deep, ByRef MySoils As List(Of Soil))

            ' Every stage gets fluid and minimum drilling pressures here, not only the first
            ' active one. Water unit weight comes from the first design section and is converted
            ' with ConvG.
            Dim DS1 As DesignSection = P3.DesignSections(0)
            Dim Gw As Double = DS1.Water(0).g * P3.GeneralInfo.ConvG

            For Each R As HydFractureStageResults In o.RES

                CalculateForHYDfractureStageResultP3(R, p, P3, MySoils)
                CalculateDrillFluidPressure(R, p, P3.GeneralInfo, Gw)
                CalculateMinDrillingPressures(R, P3.GeneralInfo, p)

                PerformSettlement3D(R, MySoils, P3, p)

                R.SetMaxValues()

            Next


        End Sub
    End Class

End Module
