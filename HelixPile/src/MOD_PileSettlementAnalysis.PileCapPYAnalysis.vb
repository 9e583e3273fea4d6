Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator

        Public Sub PerformPYAnalysisPilegroupLORNETIA(ByRef F As MOD_Footings.Footing, ByRef filename As String, ByRef iST As Integer,
                                              ByRef bentid As HelixPile.NodeLORNETIA, ByRef LatAnalysisType As Integer,
                                              OptRecalcCap As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef SP As List(Of MOD_Footings.FootingPile),
                                              ByRef HA As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings), ByRef MyAxLoads As List(Of MOD_LoadGroup.LoadGroup),
                                                   ByRef MyLoadsTrap As List(Of MOD_DesignSection.TrapLoadGroup),
                                              ByRef Pred() As MOD_PYred.PYred, ByRef PRedAxial() As MOD_PYred.PYred,
                                                   ByRef PRedAxialBearing() As MOD_PYred.PYred,
                                          ByRef Predxx() As MOD_PYred.PYred, ByRef Predyy() As MOD_PYred.PYred, ByRef PYraftC As MOD_HelicalPileResults.PYresponse,
                                              ByRef MySoils As List(Of MODsoils.Soil), ByRef tempFTC As MOD_FootingSettlements.FootingSettlementCalculator,
                                              ByRef DQ As Double, ByRef OptUseBearingLimit As Boolean, ByRef LoadMethod As Integer, ByRef qExpCorrectionMethod As Integer, ByRef foundationid As Integer, ByRef NodeIndex As Integer, ByRef ElementIndex As Integer, ByRef sectionIndex As Integer, ByRef materialIndex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            'Perform Py Analysis for a pile Cap Foundation
            Dim Mypilepy As New List(Of MOD_PyPile.PyPile)
            ' With only one pile the redundancy flag is left unchanged.
            If F.Piles.Count > 1 Then
                For i As Integer = 0 To F.Piles.Count - 1
                    F.Piles(i).MyPile.MyPile.IsNotRedundant = True
                Next
            End If

            Dim FCod As New MOD_SoilCodes.General_SoilCode
            Call MOD_SoilCodes.Reset_SoilCode(FCod)

            ' FCod must be filled for this stage before the earthquake factors and the vertical
            ' load factors further down are read from it.
            DS.Return_TempUserCode(iST, DS.Return_UserCodeIndex, FCod) 'Applies the temporary seismic conditions for settlement 
            Dim EQX As Double = DS.Return_EQx(iST, FCod)
            Dim EQy As Double = DS.Return_EQy(iST, FCod)
            Dim EQz As Double = DS.Return_EQz(iST, FCod)


            If F.TreatAsPileRaft = True Then
                'Internal Piles
                'Automatically set free length for help in conservatism
                SetFreeLengthForInternalPilesAuto(iST, F, DS, MySoils, PRedAxial, P3)
            End If

            For i As Integer = 0 To F.Piles.Count - 1
                ' Pred, PRedAxial, PRedAxialBearing, Predxx, Predyy, HA, SP, MyAxLoads and
                ' MyLoadsTrap are indexed by the same i as F.Piles, so they must be in the same
                ' order and at least as long.
                Call AdjustPYfactorsForLatAnalysis(Pred(i).Pred, HA(i), iST, SP(i).MyPile.MyPile.GetLength)
                Dim X As Double = SP(i).MyPile.MyPile.X
                ' Boring, water table and later lookups use the pile's surface intersection for
                ' this stage, not its stored X.
                Dim CenterPoint As Point = SP(i).MyPile.MyPile.PileSurfaceIntersect(iST, DS)
                X = CenterPoint.X
                Dim FB As MOD_BoringClass.Boring = DS.BoringAtX(X, iST, MySoils) 'return what boring I want to analyze (Boring 1,2,etc..)
                Dim LornetiaID As Integer = SP(i).MyPile.MyPile.Index
                If SP(i).MyPile.MyPile.IsHelical = False Then
                    ' Non-helical piles all take anchor entry 0 from HelicalAnchors.
                    LornetiaID = 0
                End If
                Call SetPileAxialPYspringsForOpenSees(iST, MyAxLoads(i), DS, SP(i).MyPile.MyPile, HA(i), SP(i).MyPile.MyRes, True)
                If PRedAxial(i).IsYreduction = True Then
                    ' With Y reduction the first factor stays 1 and the second is 1/Pred.
                    ' Otherwise the first factor is Pred and the second is 1. Example: Pred 0.8
                    ' gives either a factor of 0.8 on the first argument or 1.25 on the second.
                    AdjustStressPointAxialPY(SP(i).MyPile.MyRes.StressPoints(iST), 1, 1 / PRedAxial(i).Pred(iST), 0)
                Else
                    AdjustStressPointAxialPY(SP(i).MyPile.MyRes.StressPoints(iST), PRedAxial(i).Pred(iST), 1, 0)
                End If


                If SP(i).MyPile.MyRes.MyPlates Is Nothing = False Then 'only applicable for HPS piles
                    'Axial Bearing Response
                    For iPlate As Integer = 0 To SP(i).MyPile.MyRes.MyPlates.GetUpperBound(0)
                        If PRedAxialBearing(i).IsYreduction = True Then
                            ' Compression and tension curves of each plate get the same bearing
                            ' reduction.
                            AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyPlates(iPlate).MyPY(iST), 1, 1 / PRedAxialBearing(i).Pred(iST), 0)
                            AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyPlates(iPlate).MyPYtension(iST), 1, 1 / PRedAxialBearing(i).Pred(iST), 0)
                        Else
                            AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyPlates(iPlate).MyPY(iST), PRedAxialBearing(i).Pred(iST), 1, 0)
                            AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyPlates(iPlate).MyPYtension(iST), PRedAxialBearing(i).Pred(iST), 1, 0)
                        End If
                    Next
                End If
                If PRedAxialBearing(i).IsYreduction = True Then
                    ' The tip plate is adjusted for every pile, including piles with no plates.
                    AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyTipPlate.MyPY(iST), 1, 1 / PRedAxialBearing(i).Pred(iST), 0)
                Else
                    AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyTipPlate.MyPY(iST), PRedAxialBearing(i).Pred(iST), 1, 0)
                End If
                'Combine All piles into a raft to do the analysis
                '--------------------------------------------------
                'start by creating pypile objects
                Dim thisPile As New MOD_PyPile.PyPile
                'Prepair soildata
                Dim FPYAsumeX As New MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions
                Dim FPYAsumeY As New MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions
                ' X and Y each get their own assumption object, so the two directions can receive
                ' different factors.
                HA(i).LateralAssume.Copy(FPYAsumeX)
                HA(i).LateralAssume.Copy(FPYAsumeY)
                If SP(i).MyPile.AnglePlan <> 0 Then 'if the angle is not zero then create py modulli for every angle
                    Dim tanSoilX As New List(Of Double)
                    Dim tanSoilY As New List(Of Double)
                    Dim angleF As Double = Math.Abs(SP(i).MyPile.AnglePlan)
                    If angleF <= 90 Then
                        'IF THE ANGLE OF ALIGNMENT IS BETWEEN 0 AND 90 THEN INTERPOLATE THE MODULLI USING COSINE LAW
                        Dim farctionX As Double = angleF / 90
                        For j As Integer = 0 To Predxx(i).Pred.Count - 1
                            ' The blend is linear in angle, not cosine. At 0 degrees X keeps
                            ' Predxx; at 90 the two directions swap. Example: angle 30 gives
                            ' fraction 1/3, so with Predxx 0.9 and Predyy 0.6, X becomes 0.8 and Y
                            ' becomes 0.7.
                            tanSoilX.Add(Predxx(i).Pred(j) + farctionX * (Predyy(i).Pred(j) - Predxx(i).Pred(j)))
                            tanSoilY.Add(Predyy(i).Pred(j) + farctionX * (Predxx(i).Pred(j) - Predyy(i).Pred(j)))
                        Next
                    ElseIf angleF <= 180 Then
                        'IF THE ANGLE OF ALIGNMENT IS BETWEEN 90 AND 180 THEN INTERPOLATE THE MODULLI USING COSINE LAW
                        Dim farctionX As Double = (angleF - 90) / 90
                        For j As Integer = 0 To Predxx(i).Pred.Count - 1
                            ' From 90 to 180 the factors start swapped and blend back, so at 180 X
                            ' again equals Predxx. If the absolute angle is above 360, no branch
                            ' runs and both lists stay empty.
                            tanSoilX.Add(Predyy(i).Pred(j) + farctionX * (Predxx(i).Pred(j) - Predyy(i).Pred(j)))
                            tanSoilY.Add(Predxx(i).Pred(j) + farctionX * (Predyy(i).Pred(j) - Predxx(i).Pred(j)))
                        Next
                    ElseIf angleF <= 270 Then
                        'IF THE ANGLE OF ALIGNMENT IS BETWEEN 180 AND 270 THEN INTERPOLATE THE MODULLI USING COSINE LAW
                        Dim farctionX As Double = (angleF - 180) / 90
                        For j As Integer = 0 To Predxx(i).Pred.Count - 1
                            tanSoilX.Add(Predxx(i).Pred(j) + farctionX * (Predyy(i).Pred(j) - Predxx(i).Pred(j)))
                            tanSoilY.Add(Predyy(i).Pred(j) + farctionX * (Predxx(i).Pred(j) - Predyy(i).Pred(j)))
                        Next

                    ElseIf angleF <= 360 Then
                        'IF THE ANGLE OF ALIGNMENT IS BETWEEN 270 AND 360 THEN INTERPOLATE THE MODULLI USING COSINE LAW
                        Dim farctionX As Double = (angleF - 270) / 90
                        For j As Integer = 0 To Predxx(i).Pred.Count - 1
                                tanSoilX.Add(Predyy(i).Pred(j) + farctionX * (Predxx(i).Pred(j) - Predyy(i).Pred(j)))
                                tanSoilY.Add(Predxx(i).Pred(j) + farctionX * (Predyy(i).Pred(j) - Predxx(i).Pred(j)))
                            Next
                    End If
                    AdjustPYfactorsForLatAnalysisXY(tanSoilX, FPYAsumeX, iST, SP(i).MyPile.MyPile.GetLength)
                    AdjustPYfactorsForLatAnalysisXY(tanSoilY, FPYAsumeY, iST, SP(i).MyPile.MyPile.GetLength)

                    thisPile.inputGeneral(FPYAsumeX, FPYAsumeY, LatAnalysisType)
                Else

                    AdjustPYfactorsForLatAnalysisXY(Predxx(i).Pred, FPYAsumeX, iST, SP(i).MyPile.MyPile.GetLength)
                    AdjustPYfactorsForLatAnalysisXY(Predyy(i).Pred, FPYAsumeY, iST, SP(i).MyPile.MyPile.GetLength)

                    thisPile.inputGeneral(FPYAsumeX, FPYAsumeY, LatAnalysisType)
                End If

                'Apply water data to py model
                Dim nea As Integer
                Dim Wa As Double
                Wa = MODwater.Water_EL(iST, X, DS, nea)
                thisPile.addWaterTable(Wa, DS.Water.g, DS.ProjectInfo)

                'Add Soil Layers
                For jl As Integer = 1 To FB.Nlayers
                    ' Layers are 1-based, and EL(jl + 1) is the bottom of layer jl.
                    Dim eli As Single = FB.EL(jl) 'aele
                    Dim eli1 As Single
                    If jl = FB.Nlayers Then
                        ' The deepest layer has no lower boundary, so it is extended to -100000 to
                        ' cover any pile tip.
                        eli1 = -100000
                    Else
                        eli1 = FB.EL(jl + 1)
                    End If
                    thisPile.addSoilLayer(MySoils(FB.MyLayers(jl).LayerIndx), eli, eli1)
                Next jl

                If HA(i).LateralAssume.IgnoreGeorgiadisCorrect = False Then
                    'Implement the py correction for Georgiadis
                    thisPile.ImplementGeorgiadisCorrection(FB.EL(1))
                End If

                'now add properties
                thisPile.addPileProperties(MOD_3D_Project.HelicalAnchors(LornetiaID), SP(i).MyPile.MyPile, SP(i).MyPile.MyRes)

                'second add loads
                thisPile.addPointLoads(MyAxLoads(i), iST)

                thisPile.addPointDynamicLoads(MyAxLoads(i), iST)

                ' Prestress is read through F.Piles(i) while the other pile data comes from SP(i),
                ' which assumes both lists share pile order.
                thisPile.addPrestress(F.Piles(i).MyPile.MyPile.IsPrestressed(iST), F.Piles(i).MyPile.MyPile.Prestress(iST), F.Piles(i).MyPile.MyPile.Lfree)
                'third add trapezoidal loads
                thisPile.addTrapezoidLoads(MyLoadsTrap(i), iST)

                Mypilepy.Add(thisPile)

            Next
            'Fill SP with all passive model type
            For i As Integer = 0 To F.Piles.Count - 1
                ' This appends the current stage's factors rather than writing at index iST. The
                ' list position therefore follows the order of calls for each stage.
                SP(i).MyPile.MyRes.Px_Group.Pred.Add(Predxx(i).Pred(iST))
                SP(i).MyPile.MyRes.Py_Group.Pred.Add(Predyy(i).Pred(iST))
                SP(i).MyPile.MyRes.Pz_Group.Pred.Add(PRedAxial(i).Pred(iST))
                SP(i).MyPile.MyRes.Pz_Bearing_Group.Pred.Add(PRedAxialBearing(i).Pred(iST))
            Next

            'Pass all py piles to the raft
            F.pilegroupAnalysis = New MOD_PyPileGroup.Pilegroup 'define new pile group
            'define X and Y arrays
            Dim PX As New List(Of Single)
            Dim PY As New List(Of Single)
            For i As Integer = 0 To F.Piles.Count - 1
                ' Pile positions are in the cap's local frame, which matches the slab path points
                ' and F.THETA passed below.
                PX.Add(F.Piles(i).localX)
                PY.Add(F.Piles(i).localY)
            Next

            'Define slab module of elasticity
            Dim E_ As Double
            If MOD_3D_Project.GeneralInfo.UnitSystem = ENUM_UnitSystem.UNITS_CM_Kg Or MOD_3D_Project.GeneralInfo.UnitSystem = ENUM_UnitSystem.UNITS_Nm_KN Or MOD_3D_Project.GeneralInfo.UnitSystem = ENUM_UnitSystem.UNITS_MicroSec_Newton Then
                ' Example: ConvDX = 100 gives E_ = 0.0001, applied to the slab modulus.
                E_ = 1 / (MOD_3D_Project.GeneralInfo.ConvDX ^ 2) 'multiply modulus of elasticity by this number to convert to consistant 
            Else
                E_ = MOD_3D_Project.GeneralInfo.ConvE
            End If

            'Define Max Vert Load
            Dim VertLoad1 As Double = Math.Max(FCod.S(0).F_LV, FCod.S(0).F_LP)
            If FCod.HasAASHTOdefs Then
                VertLoad1 = Math.Max(FCod.S(0).FS_LiveLoad.ValMax, FCod.S(0).FS_DeadLoad.ValMax)
            End If
            If F.LoadingMode = MOD_Footings.FoundationLoadMode.PIER_LOADS Then
                ' Pier loads are recalculated for all stages before any point loads are passed to
                ' the group.
                For Each tmpLoadGroup In F.MyLoads
                    tmpLoadGroup.CalculateAllLoadsAllStages(DS, -1)
                Next
            End If

            'Define loading Direction
            Dim POSX As Double = 1 'LoadingDirection is positive
            Dim POSY As Double = 1 'LoadingDirection is positive
            Dim POSZ As Double = 1
            ' This overwrites the default +1 signs. The results set the sign of the area and line
            ' loads.
            F.GetPositiveLoadingDirections(iST, DS, POSZ, POSX, POSY) 'get the direction
            Call PassPointLoadsToPileCapGroup(F, iST, F.pilegroupAnalysis, VertLoad1)
            Call PassAreaLoadsToPileCapGroup(F, iST, F.pilegroupAnalysis, FCod, DS, POSZ) 'apply vertical load
            Call PassLineLoadsToPileCapGroup(F, iST, F.pilegroupAnalysis, FCod, POSX, POSY, POSZ)

            'if side walls are present then calculate them here
            If F.UseSideWalls = True Then
                PassSideWallLoadsToPileCapGroup(F, iST, DS, F.pilegroupAnalysis, DS.Stages(iST).WaveSettings.FootingIncludeUplift)
            End If

            'if earth quake then calculate them here
            If EQX <> 0 Or EQy <> 0 Or EQz <> 0 Then
                Call PassearthquakeLoadsToPileCapGroup(F, F.pilegroupAnalysis, EQX, EQy, EQz)
            End If

            'Define Raft Loads From Soil Strata
            ' 1. Creating slab mesh
            Dim CX2 As Double() = Nothing : Dim CY2 As Double() = Nothing
            Call F.GeneratePathPTS(CX2, CY2, True, False)
            Dim slabxy As New List(Of MeshNode)
            For i As Integer = 0 To CX2.GetUpperBound(0)
                ' Path points are added in reverse order with z = 0, which reverses their winding
                ' before meshing.
                slabxy.Add(New MeshNode(0, CX2(CX2.GetUpperBound(0) - i), CY2(CX2.GetUpperBound(0) - i), 0))
            Next
            Dim gmshdir As String = GMSHdirectory
            ' Concrete properties are read even for steel caps, so ConcMatIndex must be a valid
            ' index in either case.
            Dim slabE As Double = MOD_3D_Project.Concrete(F.ConcMatIndex).E
            Dim slabu As Double = MOD_3D_Project.Concrete(F.ConcMatIndex).v
            Dim slabg As Double = MOD_3D_Project.Concrete(F.ConcMatIndex).g
            If F.MaterialType = ENUM_Materialtype.Steel Then
                slabE = MOD_3D_Project.Steel(F.SteelMatIndex).E
                slabu = MOD_3D_Project.Steel(F.SteelMatIndex).v
                slabg = MOD_3D_Project.Steel(F.SteelMatIndex).g
            End If
            'Call sub to create and mesh slab
            F.pilegroupAnalysis.DefineSlabandPiles(gmshdir, slabxy, F.T, F.x, F.y, F.z, E_ * slabE, slabu, slabg, Mypilepy, PX, PY, F.IgnorePileCapWeight, F.RigidPerimeterConnection, F.THETA)
            F.pilegroupAnalysis.AddSlabPostProcessing(F, slabxy, iST)
            If F.TreatAsPileRaft = True Then
                ' Any method other than 0 or 1 adds no raft soil springs.
                Select Case F.PileRaftSoilSpringMethod
                    Case 0
                        'Spring constant method
                        Dim ktx As Double = tempFTC.SetLateralK(F, iST, F.x, F.y, MySoils, DS)
                        F.pilegroupAnalysis.addraftproperties(PYraftC, F, ktx)
                    Case 1
                        Dim dummy As Double
                        'Value Method
                        Try
                            F.pilegroupAnalysis.addraftpropertiesAtEachPT(tempFTC, F, MySoils, dummy, DQ, DS, OptUseBearingLimit, LoadMethod, qExpCorrectionMethod, iST)
                        Catch ex As Exception
                            MsgBox(ex.ToString)
                        End Try
                End Select
            End If
            'add restraining springs#
            For iR As Integer = 0 To F.RestrainSlabSprings.Count - 1
                ' Restraint springs are added after any raft springs.
                F.pilegroupAnalysis.slab.Springs.Add(F.RestrainSlabSprings(iR))
            Next

            'Call Open sees subroutine
            Dim OpenSeesFolder As String = ModMain.OpenSeesDIR
            ' The index counters are passed ByRef, so numbering continues when several foundations
            ' are written in turn.
            Call F.pilegroupAnalysis.CreateTclModelLORNETIA(F, foundationid, OpenSeesFolder, filename, SP, iST, bentid, F.CapMeshResults(iST), F.TreatAsPileRaft, FCod.S(0).F_RES, NodeIndex, ElementIndex, sectionIndex, materialIndex)

        End Sub

        ''' <summary>
        ''' Generates a list of lateral pile interaction factors for each stage based on the provided footing and pile configurations.
        ''' </summary>
        ''' <param name="F">A reference to the footing object containing pile configurations.</param>
        ''' <param name="nStages">the number of stages in the analysis.</param>
        ''' <param name="iPile">The index of the pile for which the interaction factors are being generated.</param>
        ''' <param name="RATIO_D">the diameter ratio used for interaction calculations.</param>
        ''' <param name="RED_SIDE">the pile spacing reduction factor for side piles.</param>
        ''' <param name="RED_FRONT">the pile spacing reduction factor for front piles.</param>
        ''' <param name="RED_BACK">The pile spacing reduction factor for back piles.</param>
        ''' <param name="MyI"> An object containing project-specific information.</param>
        ''' <param name="P3">an object containing 3D project data, including soil conditions and pile configurations.</param>
        ''' <returns>A list of interaction factors (Double values)</returns>
        Public Function GenerateLateralInteractionListForPilesAllStages(ByRef F As MOD_Footings.Footing, ByRef nStages As Integer, ByRef iPile As Integer, ByRef RATIO_D As Double, ByRef RED_SIDE As Double, ByRef RED_FRONT As Double, ByRef RED_BACK As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of Double)
            'Purpose:  To calculate Py modification factor to account for group interaction when subject to lateral loads
            'This is applicable to a foundation with multiple piles
            Dim tmpFList As New List(Of Double)
            ' The loop runs from 0 to nStages inclusive, so the list holds nStages + 1 factors.
            For iStage As Integer = 0 To nStages
                Dim aF As Double = 1
                ' Free-head independent piles always get a factor of 1, meaning no group
                ' reduction.
                If F.LateralGroupMode <> PileGroupBehaviorMode.FREE_HEAD_INDEPENDENT Then
                    aF = GenerateLateralInteractionFactorForPilesAtStage(F, iStage, iPile, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, MyI, P3)
                End If
                tmpFList.Add(aF)
            Next
            Return tmpFList
        End Function


        ''' <summary>
        ''' Returns the lateral group factor for one pile at one stage, based on the direction of
        ''' the footing load.
        ''' </summary>
        Public Function GenerateLateralInteractionFactorForPilesAtStage(ByRef F As MOD_Footings.Footing, ByRef MyN1 As Integer, ByRef iPile As Integer, ByRef RATIO_D As Double, ByRef RED_SIDE As Double, ByRef RED_FRONT As Double, ByRef RED_BACK As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

            Dim nST As Integer = MyN1
            ' Stages past the end of IsActive use the last entry.
            nST = Math.Min(nST, F.IsActive.GetUpperBound(0))
            ' Inactive foundations get a factor of 1.
            If F.IsActive(nST) = False Then Return 1
            Dim LX As Double = F.GetLoadX(nST, False)
            Dim LY As Double = F.GetLoadY(nST, False)
            ' With no lateral load, the direction defaults to +X so an angle can still be found.
            If LX = 0 And LY = 0 Then LX = 1
            Dim MyFanglex As Double
            Dim FANGLECAPX As Double = 0.0
            Dim FanglecapY As Double = 0.0
            MyFanglex = FindAnglefromX(LX, LY, FANGLECAPX, FanglecapY)

            Dim FINT As New MOD_FootingCalculator.FootingCalculator  'use this call to get list of piles

            Return FINT.CalculateInteractionEffectBetweenPileAndPileList(F.Piles(iPile).MyPile.MyPile, F.Piles, iPile, MyFanglex, RATIO_D, RED_SIDE, RED_FRONT, RED_BACK, MyI, P3)
        End Function

    End Class

End Module
