' Builds and runs a finite-element pile-group analysis for one footing at one stage, iST. Each
' pile's axial and bearing p-y curves are first scaled by its group reduction factors. Its lateral
' x and y factors are blended by the pile's plan angle, and the pile is then assembled into a
' PyPile with water table, soil layers, properties and loads. The stage's group factors are logged
' on every pile result. A Pilegroup is then built from the cap loads, slab outline, cap material
' and optional raft springs, and passed to RunPilegroupPY_DeepFEM together with the PyPiles.
' Slab-spring results are finally turned into base soil stresses.
Imports System.Drawing.Imaging
Imports System.Windows.Forms.DataVisualization.Charting
Imports Microsoft.Office.Interop

Partial Module MOD_PileSettlementAnalysis

    Partial Class PileAnalysisCalculator
        ''' <summary>
        ''' The per-pile collections (SP, HA, MyAxLoads, Pred, PRedAxial, PRedAxialBearing, Predxx,
        ''' Predyy) are read by the same index j as F.Piles, so each needs at least F.Piles.Count
        ''' entries; factor lists are read at iST.
        ''' </summary>
        Public Sub PerformPYAnalysisPilegroup(ByRef F As Footing, ByRef iST As Integer, ByRef LatAnalysisType As Integer, OptRecalcCap As Boolean, ByRef DS As DesignSection, ByRef SP As List(Of FootingPile), ByRef HA As List(Of Helical_Analysis_Settings), ByRef MyAxLoads As List(Of LoadGroup),
                                   ByRef MyLoadsTrap As List(Of TrapLoadGroup), ByRef Pred() As PYred, ByRef PRedAxial() As PYred, ByRef PRedAxialBearing() As PYred, ByRef Predxx() As PYred, ByRef Predyy() As PYred, ByRef PYraftC As PYresponse, ByRef MySoils As List(Of Soil), ByRef tempFTC As FootingSettlementCalculator, ByRef DQ As Double,
                                   ByRef OptUseBearingLimit As Boolean, ByRef LoadMethod As Integer, ByRef qExpCorrectionMethod As Integer, ByRef P3 As Project3D_Deep)

            Dim tempPyPiles As New List(Of PyPile)
            Dim mykm As Double = 0
            Dim myWGen As New General_SoilCode
            ' The code object is reset before Return_TempUserCode fills it; its S(0) factors and
            ' earthquake coefficients are read further down.
            Reset_SoilCode(myWGen)

            DS.Return_TempUserCode(iST, DS.Return_UserCodeIndex, myWGen)
            Dim xEQ, yEQ, zEQ As Double
            ' When all three earthquake coefficients are zero, the earthquake load step further
            ' down is skipped.
            xEQ = DS.Return_EQx(iST, myWGen)
            yEQ = DS.Return_EQy(iST, myWGen)
            zEQ = DS.Return_EQz(iST, myWGen)

            ' In automatic pile-raft mode the internal piles' free lengths are set before any
            ' per-pile springs are built, so the loop below sees them.
            If F.TreatAsPileRaft = True And F.PileRaftPileMethod = PileRaftPileMethod.Auto Then

                SetFreeLengthForInternalPilesAuto(iST, F, DS, MySoils, PRedAxial, P3)
            End If

            For j = 0 To F.Piles.Count - 1 'Loop all Piles

                AdjustPYfactorsForLatAnalysis(Pred(j).Pred, HA(j), iST, SP(j).MyPile.MyPile.GetLength())
                Dim x As Double = SP(j).MyPile.MyPile.X
                ' The boring is chosen at the X where the pile meets the stage's ground surface,
                ' not at the pile's stored X.
                Dim pileTopPoint As System.Drawing.Point = SP(j).MyPile.MyPile.PileSurfaceIntersect(iST, DS)
                x = pileTopPoint.X
                Dim MyB As Boring = DS.BoringAtX(x, iST, MySoils)

                Dim PileID As Integer = SP(j).MyPile.MyPile.Index
                ' Non-helical piles use entry 0 of HelicalAnchors when their properties are added
                ' later.
                If SP(j).MyPile.MyPile.IsHelical = False Then
                    PileID = 0
                End If
                ' Axial springs for the stage are set here, before the reduction factors below are
                ' applied to those stress points.
                SetPileAxialPYspringsForOpenSees(iST, MyAxLoads(j), DS, SP(j).MyPile.MyPile, HA(j), SP(j).MyPile.MyRes, True)

                ' In y-reduction mode the reciprocal goes into the second factor (a factor of 0.8
                ' gives 1.25); otherwise the factor itself goes into the first.
                If PRedAxial(j).IsYreduction Then
                    AdjustStressPointAxialPY(SP(j).MyPile.MyRes.StressPoints(iST), 1, 1 / PRedAxial(j).Pred(iST), 0)
                Else
                    AdjustStressPointAxialPY(SP(j).MyPile.MyRes.StressPoints(iST), PRedAxial(j).Pred(iST), 1, 0)
                End If

                ' Every helical plate gets the same bearing factor on both its compression and
                ' tension curves, with the same y-mode rule as the shaft.
                If SP(j).MyPile.MyRes.MyPlates IsNot Nothing Then

                    For k = 0 To SP(j).MyPile.MyRes.MyPlates.GetUpperBound(0) 'multiplate

                        If PRedAxialBearing(j).IsYreduction Then

                            AdjustPYresponseByFactors(SP(j).MyPile.MyRes.MyPlates(k).MyPY(iST), 1, 1 / PRedAxialBearing(j).Pred(iST), 0)
                            AdjustPYresponseByFactors(SP(j).MyPile.MyRes.MyPlates(k).MyPYtension(iST), 1, 1 / PRedAxialBearing(j).Pred(iST), 0)
                        Else
                            AdjustPYresponseByFactors(SP(j).MyPile.MyRes.MyPlates(k).MyPY(iST), PRedAxialBearing(j).Pred(iST), 1, 0)
                            AdjustPYresponseByFactors(SP(j).MyPile.MyRes.MyPlates(k).MyPYtension(iST), PRedAxialBearing(j).Pred(iST), 1, 0)

                        End If

                    Next
                End If

                ' The tip plate has only its compression curve scaled.
                If PRedAxialBearing(j).IsYreduction Then
                    AdjustPYresponseByFactors(SP(j).MyPile.MyRes.MyTipPlate.MyPY(iST), 1, 1 / PRedAxialBearing(j).Pred(iST), 0)
                Else
                    AdjustPYresponseByFactors(SP(j).MyPile.MyRes.MyTipPlate.MyPY(iST), PRedAxialBearing(j).Pred(iST), 1, 0)
                End If
                'Define PyPile Object
                'CALCULATE LATERAL STIFFNESS 
                Dim tempPyPile As New PyPile
                Dim HeAx As New LateralPileAnalysisAssumptions
                Dim HeAxY As New LateralPileAnalysisAssumptions
                ' The x and y directions each get their own copy of the pile's lateral
                ' assumptions, so their separate factor adjustments stay apart.
                HA(j).LateralAssume.Copy(HeAx)
                HA(j).LateralAssume.Copy(HeAxY)

                ' For a pile rotated in plan, the x and y factors are blended linearly every 90
                ' degrees and swap fully at 90 and 270. They return to the original at 0, 180 and
                ' 360. Angles above 360 match no branch and leave both lists empty.
                If SP(j).MyPile.AnglePlan <> 0 Then

                    Dim myPredXx As New List(Of Double)
                    Dim myPredyy As New List(Of Double)
                    Dim mystartAngle As Double = Math.Abs(SP(j).MyPile.AnglePlan)
                    If mystartAngle <= 90 Then
                        ' Example at 30 degrees with xx 0.6 and yy 0.9: the fraction is 1/3,
                        ' giving T1 = 0.6 + 0.1 = 0.7 and T2 = 0.9 - 0.1 = 0.8.
                        Dim FractionMidx As Double = mystartAngle / 90
                        For i = 0 To Predxx(j).Pred.Count - 1

                            Dim T1 As Double = Predxx(j).Pred(i) + FractionMidx * (Predyy(j).Pred(i) - Predxx(j).Pred(i))
                            Dim T2 As Double = Predyy(j).Pred(i) + FractionMidx * (Predxx(j).Pred(i) - Predyy(j).Pred(i))
                            myPredXx.Add(T1)
                            myPredyy.Add(T2)

                        Next
                    ElseIf mystartAngle <= 180 Then

                        ' Between 90 and 180 the blend starts from the swapped pair. At 135 the
                        ' fraction is 0.5, so both values sit midway between xx and yy.
                        Dim FractionMidx As Double = (mystartAngle - 90) / 90
                        For i = 0 To Predxx(j).Pred.Count - 1

                            Dim T1 As Double = Predyy(j).Pred(i) + FractionMidx * (Predxx(j).Pred(i) - Predyy(j).Pred(i))
                            Dim T2 As Double = Predxx(j).Pred(i) + FractionMidx * (Predyy(j).Pred(i) - Predxx(j).Pred(i))
                            myPredXx.Add(T1)
                            myPredyy.Add(T2)

                        Next
                    ElseIf mystartAngle <= 270 Then

                        ' Between 180 and 270 the same formula as the first quarter applies,
                        ' measured from 180.
                        Dim FractionMidx As Double = (mystartAngle - 180) / 90
                        For i = 0 To Predxx(j).Pred.Count - 1

                            Dim T1 As Double = Predxx(j).Pred(i) + FractionMidx * (Predyy(j).Pred(i) - Predxx(j).Pred(i))
                            Dim T2 As Double = Predyy(j).Pred(i) + FractionMidx * (Predxx(j).Pred(i) - Predyy(j).Pred(i))
                            myPredXx.Add(T1)
                            myPredyy.Add(T2)

                        Next
                    ElseIf mystartAngle <= 360 Then

                        ' Between 270 and 360 the swapped form is used again, measured from 270,
                        ' so 360 gives back the original xx and yy.
                        Dim FractionMidx As Double = (mystartAngle - 270) / 90
                        For i = 0 To Predxx(j).Pred.Count - 1

                            Dim T1 As Double = Predyy(j).Pred(i) + FractionMidx * (Predxx(j).Pred(i) - Predyy(j).Pred(i))
                            Dim T2 As Double = Predxx(j).Pred(i) + FractionMidx * (Predyy(j).Pred(i) - Predxx(j).Pred(i))
                            myPredXx.Add(T1)
                            myPredyy.Add(T2)

                        Next
                    End If
                    AdjustPYfactorsForLatAnalysisXY(myPredXx, HeAx, iST, SP(j).MyPile.MyPile.GetLength())
                    AdjustPYfactorsForLatAnalysisXY(myPredyy, HeAxY, iST, SP(j).MyPile.MyPile.GetLength())
                    tempPyPile.inputGeneral(HeAx, HeAxY, 0)
                Else
                    ' With no plan angle the stored x and y factor lists are used unchanged.
                    AdjustPYfactorsForLatAnalysisXY(Predxx(j).Pred, HeAx, iST, SP(j).MyPile.MyPile.GetLength())
                    AdjustPYfactorsForLatAnalysisXY(Predyy(j).Pred, HeAxY, iST, SP(j).MyPile.MyPile.GetLength())

                    tempPyPile.inputGeneral(HeAx, HeAxY, 0)

                End If

                'WATER
                Dim LayerIndex2 As Integer
                ' The water level is taken at the pile-top X, the same point used for the boring.
                Dim wTempAtZ As Double = Water_EL(iST, x, DS, LayerIndex2)
                tempPyPile.addWaterTable(wTempAtZ, DS.Water.g, DS.ProjectInfo)

                ' Boring layers are 1-based. Each layer runs from its own elevation to the next
                ' layer's elevation, and the last one extends to -100000 so it has no practical
                ' bottom.
                For i = 1 To MyB.Nlayers Step 1
                    Dim El1 As Single = CSng(MyB.EL(i))
                    Dim El2 As Single 'Bottom layer elev                

                    If i = MyB.Nlayers Then
                        El2 = -100000
                    Else
                        El2 = MyB.EL(i + 1)
                    End If

                    tempPyPile.addSoilLayer(MySoils(MyB.MyLayers(i).LayerIndx), El1, El2)

                Next

                ' Unless switched off, the Georgiadis correction is referenced to the top
                ' elevation of the boring, EL(1).
                If HA(j).LateralAssume.IgnoreGeorgiadisCorrect = False Then
                    tempPyPile.ImplementGeorgiadisCorrection(MyB.EL(1))
                End If

                'Pile Properties
                tempPyPile.addPileProperties(MOD_3D_Project.HelicalAnchors(PileID), SP(j).MyPile.MyPile, SP(j).MyPile.MyRes)

                'Dynamic Axial Loads
                tempPyPile.addPointDynamicLoads(MyAxLoads(j), iST)

                tempPyPile.addPrestress(F.Piles(j).MyPile.MyPile.IsPrestressed(iST), F.Piles(j).MyPile.MyPile.Prestress(iST), F.Piles(j).MyPile.MyPile.Lfree) 'Define Pile Prestress Load

                ' Trapezoidal loads are optional. A missing list, a shorter list or a Nothing
                ' entry simply skips this pile.
                If MyLoadsTrap IsNot Nothing AndAlso MyLoadsTrap.Count > j AndAlso MyLoadsTrap(j) IsNot Nothing Then
                    tempPyPile.addTrapezoidLoads(MyLoadsTrap(j), iST) 'Define Pile Trapezoidal Load
                End If
                tempPyPiles.Add(tempPyPile)
            Next

            ' One entry per stage is appended to each pile's group-factor record, so calling again
            ' for another stage adds another entry rather than replacing one.
            For p = 0 To F.Piles.Count - 1
                F.Piles(p).MyPile.MyRes.Px_Group.Pred.Add(Predxx(p).Pred(iST))
                F.Piles(p).MyPile.MyRes.Py_Group.Pred.Add(Predyy(p).Pred(iST))
                F.Piles(p).MyPile.MyRes.Pz_Group.Pred.Add(PRedAxial(p).Pred(iST))
                F.Piles(p).MyPile.MyRes.Pz_Bearing_Group.Pred.Add(PRedAxialBearing(p).Pred(iST))
            Next

            'Layers
            Dim myPilegroup As New Pilegroup
            'Piles
            Dim sXc, sYc As New List(Of Single)
            ' Pile plan coordinates for the group mesh come from F.Piles, in the same order as
            ' tempPyPiles.
            For i = 0 To F.Piles.Count - 1
                sXc.Add(F.Piles(i).MyPile.X)
                sYc.Add(F.Piles(i).MyPile.Y)
            Next
            Dim AreaCorrectionFactor As Double
            ' The cap modulus passed to DefineSlabandPiles is scaled by this factor. For MKS, FPS
            ' and Cm units it is 1 / ConvDX squared (a ConvDX of 100 gives 0.0001); every other
            ' unit system uses ConvE.
            If MOD_3D_Project.GeneralInfo.UnitSystem = UnitSystemType.MKS Or MOD_3D_Project.GeneralInfo.UnitSystem = UnitSystemType.FPS Or MOD_3D_Project.GeneralInfo.UnitSystem = UnitSystemType.Cm Then
                AreaCorrectionFactor = 1 / MOD_3D_Project.GeneralInfo.ConvDX ^ 2
            Else
                AreaCorrectionFactor = MOD_3D_Project.GeneralInfo.ConvE
            End If
            ' In optimization mode the footing loads are recalculated for all stages (-1) before
            ' they are passed to the cap.
            If F.LoadingMode = FootingLoadingMode.Optimization_Mode Then

                For Each Loadg As LoadGroup In F.MyLoads
                    Loadg.CalculateAllLoadsAllStages(DS, -1)
                Next
            End If
            Dim TotalResultantIntensityX, TotalResultantIntensityY, TotalResultantIntensityZ As Double
            ' The intensities start at 1 and are passed to GetPositiveLoadingDirections; the area
            ' and line load steps then read them.
            TotalResultantIntensityX = 1
            TotalResultantIntensityY = 1
            TotalResultantIntensityZ = 1
            F.GetPositiveLoadingDirections(iST, DS, TotalResultantIntensityZ, TotalResultantIntensityX, TotalResultantIntensityY)
            ' The point-load factor is the larger of two factors from S(0); when AASHTO
            ' definitions exist, the larger of the live and dead ValMax is used instead.
            Dim FS_LL As Double = Math.Max(myWGen.S(0).F_LV, myWGen.S(0).F_LP)
            If myWGen.HasAASHTOdefs Then
                FS_LL = Math.Max(myWGen.S(0).FS_LiveLoad.ValMax, myWGen.S(0).FS_DeadLoad.ValMax)
            End If
            PassPointLoadsToPileCapGroup(F, iST, myPilegroup, FS_LL)

            PassAreaLoadsToPileCapGroup(F, iST, myPilegroup, myWGen, DS, TotalResultantIntensityZ)
            PassLineLoadsToPileCapGroup(F, iST, myPilegroup, myWGen, TotalResultantIntensityX, TotalResultantIntensityY, TotalResultantIntensityZ)

            'Sidewall Loads
            F.RunTimeSidewallSprings.Clear()

            ' The uplift switch comes from the stage's wave settings and is only used when the
            ' footing has sidewalls.
            Dim IncludeUplift As Boolean = DS.Stages(iST).WaveSettings.FootingIncludeUplift
            If F.UseSideWalls = True Then
                PassSideWallLoadsToPileCapGroup(F, iST, DS, myPilegroup, IncludeUplift)
                PassSideWallSoilPointLoadsPileCapGroup(F, iST, myPilegroup)
                PassSideWallSoilspringsPileCapGroup(F, iST, P3.Soils, myPilegroup, DS.GetNumberOfStages)
            End If

            If xEQ <> 0 Or yEQ <> 0 Or zEQ <> 0 Then
                PassearthquakeLoadsToPileCapGroup(F, myPilegroup, xEQ, yEQ, zEQ)
            End If


            Dim myPTS As New List(Of MeshNode)
            Dim myX(), myY() As Double
            ' Mesh nodes are taken from the last outline point to the first, which reverses the
            ' order GeneratePathPTS returns.
            F.GeneratePathPTS(myX, myY, True, False)

            For i = 0 To myX.GetUpperBound(0)
                myPTS.Add(New MeshNode(0, myX(myX.GetUpperBound(0) - i), myY(myX.GetUpperBound(0) - i), 0))
            Next

            'Add slabSprings 
            For i = 0 To F.RestrainSlabSprings.Count - 1
                ' Restraint springs are added to the slab here and are also included in the spring
                ' list given to the analysis.
                myPilegroup.slab.Springs.Add(F.RestrainSlabSprings(i))
            Next

            Dim myGMSH As String = ModMain.GMSHdirectory
            Dim EConc As Double
            Dim vConc As Double
            Dim gRConce As Double
            ' Concrete properties are the default; a steel footing replaces all three with its
            ' steel material's values.
            EConc = MOD_3D_Project.Concrete(F.ConcMatIndex).E
            vConc = MOD_3D_Project.Concrete(F.ConcMatIndex).v
            gRConce = MOD_3D_Project.Concrete(F.ConcMatIndex).g

            If F.MaterialType = FootingMaterialType.Steel Then
                EConc = MOD_3D_Project.Steel(F.SteelMatIndex).E
                vConc = MOD_3D_Project.Steel(F.SteelMatIndex).v
                gRConce = MOD_3D_Project.Steel(F.SteelMatIndex).g
            End If

            'Slab, Piles and Beams
            myPilegroup.DefineSlabandPiles(myGMSH, myPTS, F.T, F.x, F.y, F.z, AreaCorrectionFactor * EConc, vConc, gRConce, tempPyPiles, sXc, sYc, F.IgnorePileCapWeight, F.RigidPerimeterConnection, F.THETA)

            myPilegroup.AddSlabPostProcessing(F, myPTS, iST)
            ' Dynamic post-processing is added on top of the static one only when the stage's
            ' lateral analysis type is Dynamic.
            If DS.Stages(iST).HelicalSettings.LateralAssume.AnalysisType = AnalysisTypeEnum.Dynamic Then
                myPilegroup.AddSlabPostProcessingdyn(F, myPTS, iST, DS.Stages(iST).HelicalSettings.LateralAssume.DYN_N)
            End If

            Dim dqRaftEvaluation As Double
            ' For a pile raft, method 0 uses one lateral stiffness mykm together with PYraftC, and
            ' method 1 builds raft properties at each point. Any other value adds neither, and
            ' mykm stays 0.
            If F.TreatAsPileRaft Then
                Select Case F.PileRaftSoilSpringMethod
                    Case 0
                        mykm = tempFTC.SetLateralK(F, iST, F.x, F.y, MySoils, DS)
                        myPilegroup.addraftproperties(PYraftC, F, mykm)
                    Case 1
                        ' A failure here is shown in a message box and then passed on to the caller.
                        Try
                            ' dqRaftEvaluation starts at zero here and is handed to the per-point
                            ' raft setup along with DQ and the bearing options.
                            myPilegroup.addraftpropertiesAtEachPT(tempFTC, F, MySoils, dqRaftEvaluation, DQ, DS, OptUseBearingLimit, LoadMethod, qExpCorrectionMethod, iST)
                        Catch ex As Exception
                            MsgBox(ex.ToString())
                            Throw
                        End Try

                End Select

            End If

            'Perform Analysis

            Dim myVB As String = ModMain.OpenSeesDIR
            ' The runtime sidewall springs come first in the list, followed by the restraint
            ' springs; the runtime list was cleared earlier in this run before the sidewall steps.
            Dim mySidewallSprings As New List(Of slabSpring)
            mySidewallSprings.AddRange(F.RunTimeSidewallSprings)
            mySidewallSprings.AddRange(F.RestrainSlabSprings)
            ' mykm is nonzero only when raft method 0 ran, and it goes to the solver together with
            ' PYraftC and the stage's lateral assumptions.
            myPilegroup.RunPilegroupPY_DeepFEM(F, DS, F.Piles, mySidewallSprings, F.TreatAsPileRaft, iST, DS.ProjectInfo, myWGen.S(0).F_RES, DS.Stages(iST).HelicalSettings.LateralAssume, PYraftC, mykm)

            'Calculate front and back earth pressure stress on footing base from the slab springs
            DeepCalculatorSimple.CalculateMobilizedSoilStressesFromSlabSpringsForFootingBase(F, iST)

        End Sub


    End Class

End Module
