' Prepares a pile group's per-pile analysis input for one stage, and sets up the stage surfaces of
' a 3D finite element model. PerformFEMAnalysisPilegroupold loops over the footing's piles. For
' each pile it finds the boring where the pile meets the ground, scales the axial and bearing
' spring curves by group reduction factors, and blends the x and y lateral factors by the pile's
' plan angle. It then fills a PyPile with water, soil layers, pile properties, loads and end
' coordinates. After the loop it records the stage factors in each pile's group results and
' gathers pile coordinates. PerformFEMAnalysisPilegroup creates a new systematicFEMmodel3D on DS
' with solver settings and one ground and one water surface per stage. The first routine reads
' F.Piles, SP, HA, MyAxLoads and the reduction arrays by one shared index, so they must list the
' piles in the same order.
Imports HelixPile.CBIOS4NET
Imports DeepEx.Utilities
Imports ZedGraph
Imports DeepEx
Imports MathNet.Numerics.OdeSolvers

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator
        Sub PerformFEMAnalysisPilegroupold(ByRef F As MOD_Footings.Footing, ByRef iST As Integer, ByRef LatAnalysisType As Integer, ByVal OptRecalcCap As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef SP As List(Of MOD_Footings.FootingPile), ByRef HA As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings), ByRef MyAxLoads As List(Of MOD_LoadGroup.LoadGroup), ByRef MyLoadsTrap As List(Of MOD_DesignSection.TrapLoadGroup), ByRef Pred() As PYred, ByRef PRedAxial() As PYred, ByRef PRedAxialBearing() As PYred, ByRef Predxx() As PYred, ByRef Predyy() As PYred, ByRef PYraftC As MOD_HelicalPileResults.PYresponse, ByRef MySoils As List(Of Soil), ByRef tempFTC As MOD_FootingSettlements.FootingSettlementCalculator, ByRef DQ As Double, ByRef OptUseBearingLimit As Boolean, ByRef LoadMethod As Integer, ByRef qExpCorrectionMethod As Integer)
            Dim MyPresults As List(Of List(Of ResultNodes)) = Nothing 'results clean
            'FOOTINGS
            Dim PyPiles As New List(Of PyPile)
            Dim Xpiles As List(Of Single)
            Dim Ypiles As List(Of Single)

            Dim N As Integer
            Dim i As Integer, j As Integer
            Dim MyFC As New General_SoilCode
            Dim TraslateSoilCodes As Boolean = False
            Call Reset_SoilCode(MyFC)

            Call DS.Return_TempUserCode(iST, DS.Return_UserCodeIndex, MyFC)
            Call DS.Return_EQx(iST, MyFC)
            Call DS.Return_EQy(iST, MyFC)
            Call DS.Return_EQz(iST, MyFC)
            Dim Bypile As Boolean = F.TreatAsPileRaft
            ' IsNotRedundant is set to True only for groups of two or more piles; a single pile
            ' keeps its current flag.
            If F.Piles.Count > 1 Then
                For i = 0 To F.Piles.Count - 1
                    F.Piles(i).MyPile.MyPile.IsNotRedundant = True
                Next
            End If
            'Evaluates stiffness of piles
            Dim X As Double
            Dim M As Integer
            Dim MyBor As MOD_BoringClass.Boring
            Dim intZiterationPile As Integer
            For i = 0 To F.Piles.Count - 1

                Call Me.AdjustPYfactorsForLatAnalysis(Pred(i).Pred, HA(i), iST, SP(i).MyPile.MyPile.GetLength)
                X = SP(i).MyPile.MyPile.X
                '13-10-2021, recodes to fit estimation of presumptive bearing pressures
                Dim EndPoint = SP(i).MyPile.MyPile.PileSurfaceIntersect(iST, DS)
                X = EndPoint.X
                MyBor = DS.BoringAtX(X, iST, MySoils)
                M = 0
                intZiterationPile = SP(i).MyPile.MyPile.Index
                If Not SP(i).MyPile.MyPile.IsHelical Then intZiterationPile = 0
                Call SetPileAxialPYspringsForOpenSees(iST, MyAxLoads(i), DS, SP(i).MyPile.MyPile, HA(i), SP(i).MyPile.MyRes, True)
                ' With IsYreduction the factor goes into the second argument as its reciprocal;
                ' otherwise it goes into the first argument and the second stays 1. For example,
                ' Pred 0.8 gives (1, 1.25, 0) in the first case and (0.8, 1, 0) in the second.
                If PRedAxial(i).IsYreduction Then
                    Call Me.AdjustStressPointAxialPY(SP(i).MyPile.MyRes.StressPoints(iST), 1, 1 / PRedAxial(i).Pred(iST), 0)
                Else
                    Call Me.AdjustStressPointAxialPY(SP(i).MyPile.MyRes.StressPoints(iST), PRedAxial(i).Pred(iST), 1, 0)
                End If
                '>>>add plating
                If Not SP(i).MyPile.MyRes.MyPlates Is Nothing Then
                    For j = 0 To SP(i).MyPile.MyRes.MyPlates.GetUpperBound(0)
                        If PRedAxialBearing(i).IsYreduction Then
                            Call Me.AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyPlates(j).MyPY(iST), 1, 1 / PRedAxialBearing(i).Pred(iST), 0)
                            Call Me.AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyPlates(j).MyPYtension(iST), 1, 1 / PRedAxialBearing(i).Pred(iST), 0)
                        Else
                            Call Me.AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyPlates(j).MyPY(iST), PRedAxialBearing(i).Pred(iST), 1, 0)
                            Call Me.AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyPlates(j).MyPYtension(iST), PRedAxialBearing(i).Pred(iST), 1, 0)
                        End If

                    Next
                End If
                If PRedAxialBearing(i).IsYreduction Then
                    Call Me.AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyTipPlate.MyPY(iST), 1, 1 / PRedAxialBearing(i).Pred(iST), 0)
                Else
                    Call Me.AdjustPYresponseByFactors(SP(i).MyPile.MyRes.MyTipPlate.MyPY(iST), PRedAxialBearing(i).Pred(iST), 1, 0)
                End If


                Dim MyPy As New PyPile
                Dim MyLatAssXY1 As New MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions
                Dim MyLatAssXY2 As New MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions
                '11-10-2021, recodes to fit estimation of presumptive bearing pressures
                HA(i).LateralAssume.Copy(MyLatAssXY1)
                HA(i).LateralAssume.Copy(MyLatAssXY2)
                If SP(i).MyPile.AnglePlan <> 0 Then
                    Dim MyPredxxtemp As New List(Of Double)
                    Dim MyPredyytemp As New List(Of Double)
                    ' The x and y factors are interpolated linearly over each 90 degree quarter,
                    ' so they swap at 90 and 270 and return to their own values at 0, 180 and 360.
                    ' With Predxx 0.6, Predyy 0.8 and an angle of 45, FactorPredAngle is 0.5 and
                    ' both factors become 0.7. At 90 the x factor is 0.8 and the y factor is 0.6.
                    Dim Anglepiletemp As Double = Math.Abs(SP(i).MyPile.AnglePlan)
                    Dim FactorPredAngle As Double
                    If Anglepiletemp <= 90 Then
                        FactorPredAngle = Anglepiletemp / 90
                        For j = 0 To Predxx(i).Pred.Count - 1
                            MyPredxxtemp.Add(Predxx(i).Pred(j) + FactorPredAngle * (Predyy(i).Pred(j) - Predxx(i).Pred(j)))
                            MyPredyytemp.Add(Predyy(i).Pred(j) + FactorPredAngle * (Predxx(i).Pred(j) - Predyy(i).Pred(j)))
                        Next
                    ElseIf Anglepiletemp <= 180 Then
                        FactorPredAngle = (Anglepiletemp - 90) / 90
                        For j = 0 To Predxx(i).Pred.Count - 1
                            MyPredxxtemp.Add(Predyy(i).Pred(j) + FactorPredAngle * (Predxx(i).Pred(j) - Predyy(i).Pred(j)))
                            MyPredyytemp.Add(Predxx(i).Pred(j) + FactorPredAngle * (Predyy(i).Pred(j) - Predxx(i).Pred(j)))
                        Next
                    ElseIf Anglepiletemp <= 270 Then
                        FactorPredAngle = (Anglepiletemp - 180) / 90
                        For j = 0 To Predxx(i).Pred.Count - 1
                            MyPredxxtemp.Add(Predxx(i).Pred(j) + FactorPredAngle * (Predyy(i).Pred(j) - Predxx(i).Pred(j)))
                            MyPredyytemp.Add(Predyy(i).Pred(j) + FactorPredAngle * (Predxx(i).Pred(j) - Predyy(i).Pred(j)))
                        Next
                    ElseIf Anglepiletemp <= 360 Then
                        FactorPredAngle = (Anglepiletemp - 270) / 90
                        For j = 0 To Predxx(i).Pred.Count - 1
                            MyPredxxtemp.Add(Predyy(i).Pred(j) + FactorPredAngle * (Predxx(i).Pred(j) - Predyy(i).Pred(j)))
                            MyPredyytemp.Add(Predxx(i).Pred(j) + FactorPredAngle * (Predyy(i).Pred(j) - Predxx(i).Pred(j)))
                        Next
                    End If
                    Call Me.AdjustPYfactorsForLatAnalysisXY(MyPredxxtemp, MyLatAssXY1, iST, SP(i).MyPile.MyPile.GetLength)
                    Call Me.AdjustPYfactorsForLatAnalysisXY(MyPredyytemp, MyLatAssXY2, iST, SP(i).MyPile.MyPile.GetLength)
                    ' The first assumptions object serves the x direction and the second the y
                    ' direction; the angled and straight branches both end in this same call.
                    MyPy.inputGeneral(MyLatAssXY1, MyLatAssXY2, 0)
                Else
                    Call Me.AdjustPYfactorsForLatAnalysisXY(Predxx(i).Pred, MyLatAssXY1, iST, SP(i).MyPile.MyPile.GetLength)
                    Call Me.AdjustPYfactorsForLatAnalysisXY(Predyy(i).Pred, MyLatAssXY2, iST, SP(i).MyPile.MyPile.GetLength)
                    MyPy.inputGeneral(MyLatAssXY1, MyLatAssXY2, 0)
                End If

                'Add water
                Dim MyWater As Double
                MyWater = MODwater.Water_EL(iST, X, DS)
                Call MyPy.addWaterTable(MyWater, DS.Water.g, DS.ProjectInfo)

                ' Boring layers are numbered from 1. Each layer runs from its own EL down to the
                ' next layer's EL, and the last layer runs down to -100000, which makes the base
                ' open-ended.
                For j = 1 To MyBor.Nlayers
                    Dim MyZ1 As Single = MyBor.EL(j)
                    Dim MyZ2 As Single
                    If j = MyBor.Nlayers() Then
                        MyZ2 = -100000
                    Else
                        MyZ2 = MyBor.EL(j + 1)
                    End If
                    Call MyPy.addSoilLayer(MySoils(MyBor.MyLayers(j).LayerIndx), MyZ1, MyZ2)
                Next
                ' The correction uses EL(1) of the boring, the ground elevation at the pile,
                ' unless the pile's lateral assumptions ask to ignore it.
                If Not HA(i).LateralAssume.IgnoreGeorgiadisCorrect Then MyPy.ImplementGeorgiadisCorrection(MyBor.EL(1))
                Call MyPy.addPileProperties(HelicalAnchors(intZiterationPile), SP(i).MyPile.MyPile, SP(i).MyPile.MyRes)
                Call MyPy.addPointLoads(MyAxLoads(i), iST)
                Call MyPy.addPointDynamicLoads(MyAxLoads(i), iST)
                Call MyPy.addPrestress(F.Piles(i).MyPile.MyPile.IsPrestressed(iST), F.Piles(i).MyPile.MyPile.Prestress(iST), F.Piles(i).MyPile.MyPile.Lfree)
                Call MyPy.addTrapezoidLoads(MyLoadsTrap(i), iST)

                ' The end point lies straight below the head, at Lf of the last Li entry below Z;
                ' Xf and Yf equal the head coordinates.
                MyPy.Xinit = SP(i).MyPile.MyPile.X
                MyPy.Yinit = SP(i).MyPile.MyPile.Y
                MyPy.Zinit = SP(i).MyPile.MyPile.Z
                MyPy.Xf = SP(i).MyPile.MyPile.X
                MyPy.Yf = SP(i).MyPile.MyPile.Y
                MyPy.Zf = SP(i).MyPile.MyPile.Z - SP(i).MyPile.MyPile.Li(SP(i).MyPile.MyPile.Li.Count - 1).Lf

                PyPiles.Add(MyPy)
            Next
            'gather pile results 
            For i = 0 To F.Piles.Count - 1
                With F.Piles(i)
                    .MyPile.MyRes.Px_Group.Pred.Add(Predxx(i).Pred(iST))
                    .MyPile.MyRes.Py_Group.Pred.Add(Predyy(i).Pred(iST))
                    .MyPile.MyRes.Pz_Group.Pred.Add(PRedAxial(i).Pred(iST))
                    .MyPile.MyRes.Pz_Bearing_Group.Pred.Add(PRedAxialBearing(i).Pred(iST))
                End With
            Next i
            'SOLICITATIONS or wedges over which will be applied 
            Xpiles = New List(Of Single)
            Ypiles = New List(Of Single)
            ' These coordinates come from F.Piles(i).MyPile, the footing pile entry, and not from
            ' the inner MyPile.MyPile used for PyPile above.
            For i = 0 To F.Piles.Count - 1
                Xpiles.Add(F.Piles(i).MyPile.X)
                Ypiles.Add(F.Piles(i).MyPile.Y)
            Next
            ' MaxVal is the larger of F_LV and F_LP in the first S entry. When AASHTO definitions
            ' exist, it is the larger of the live and dead load ValMax instead.
            Dim MaxVal As Double = Math.Max(MyFC.S(0).F_LV, MyFC.S(0).F_LP)
            If MyFC.HasAASHTOdefs Then MaxVal = Math.Max(MyFC.S(0).FS_LiveLoad.ValMax, MyFC.S(0).FS_DeadLoad.ValMax)

            ' In loading mode 1 every load group of the footing is recalculated for all stages,
            ' with -1 as the second argument.
            If F.LoadingMode = 1 Then 'AASHTO load combinations
                For Each LoadGroupItem As MOD_LoadGroup.LoadGroup In F.MyLoads
                    LoadGroupItem.CalculateAllLoadsAllStages(DS, -1)
                Next
            End If
        End Sub
        Sub PerformFEMAnalysisPilegroup(ByRef F As MOD_Footings.Footing, ByRef dsindex As Integer, ByRef Nstages As Integer, ByRef LatAnalysisType As Integer, ByVal OptRecalcCap As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef SP As List(Of MOD_Footings.FootingPile), ByRef MyAxLoads As List(Of MOD_LoadGroup.LoadGroup), ByRef MyLoadsTrap As List(Of MOD_DesignSection.TrapLoadGroup), ByRef Pred() As PYred, ByRef PRedAxial() As PYred, ByRef PRedAxialBearing() As PYred, ByRef Predxx() As PYred, ByRef Predyy() As PYred, ByRef PYraftC As MOD_HelicalPileResults.PYresponse, ByRef MySoils As List(Of Soil), ByRef tempFTC As MOD_FootingSettlements.FootingSettlementCalculator, ByRef DQ As Double, ByRef OptUseBearingLimit As Boolean, ByRef LoadMethod As Integer, ByRef qExpCorrectionMethod As Integer)
            Dim MyPresults As List(Of List(Of ResultNodes)) = Nothing 'results clean
            'FOOTINGS
            Dim Xpiles As List(Of Single)
            Dim Ypiles As List(Of Single)

            Dim N As Integer
            Dim i As Integer
            Dim TraslateSoilCodes As Boolean = False
            ' The array has Nstages + 1 entries, matching stages 0 through Nstages used by the
            ' loops below.
            Dim surfacestations(Nstages) As Boolean

            '############################################################################################################
            DS.systematicFEMmodel = New systematicFEMmodel3D(Project3D.DesignSections(0).Staging(0).Water.g * Project3D.GeneralInfo.ConvG, Nstages)
            DS.systematicFEMmodel.DSindex = dsindex
            DS.systematicFEMmodel.project = Project3D

            With Project3D
                ' Every stage is given the Krylov algorithm and a sub-step relative tolerance of
                ' 0.03.
                For index_ As Integer = 0 To DS.systematicFEMmodel.Stage_Properties.Count - 1
                    DS.systematicFEMmodel.Stage_Properties(index_).Algorithm = DS.systematicFEMmodel.Stage_Properties(index_).algorithm_krylov
                    DS.systematicFEMmodel.Stage_Properties(index_).FE_SubStepRelativeTolerance = 0.03
                Next
                ' One C-phi reduction result slot is kept per stage, indices 0 through Nstages.
                DS.systematicFEMmodel.CphiReductionResults = New Double(Nstages) {}
                ' The box takes Xmin, Ymin, Zmin, Xmax and Ymax; its top is set by the stage
                ' surfaces added next.
                DS.systematicFEMmodel.addBoxDimensions(.FEM3D_modelproperties.Xmin, .FEM3D_modelproperties.Ymin, .FEM3D_modelproperties.Zmin, .FEM3D_modelproperties.Xmax, .FEM3D_modelproperties.Ymax)
                ' Surfaces are appended in stage order, one per stage from 0 to Nstages, so a list
                ' position follows the stage number.
                For iiST As Integer = 0 To Nstages
                    Dim surface As New FEsurface3D
                    ' The ground is read from the boring at the box's mid X and applied as one
                    ' flat level over the whole box, whatever the Y extent.
                    Dim bor As MOD_BoringClass.Boring = DS.BoringAtX((.FEM3D_modelproperties.Xmin + .FEM3D_modelproperties.Xmax) / 2, iiST, MySoils)

                    ' The top is EL(1) of that boring and the base is Zmin of the model box.
                    surface.addHorizontalBaseSurface(.FEM3D_modelproperties.Xmin, .FEM3D_modelproperties.Xmax, .FEM3D_modelproperties.Ymin, .FEM3D_modelproperties.Ymax, .FEM3D_modelproperties.Zmin, bor.EL(1) 'elevation of the surface
                                                     )
                    DS.systematicFEMmodel.StageSurfaces.Add(surface)

                Next

            End With
            ' The model is marked as not dry, and the loop below supplies one water surface per
            ' stage.
            DS.systematicFEMmodel.DryAnalysis = False
            'REM ADD WATER SURFACE
            For iiST As Integer = 0 To Nstages
                Dim surface As New FEsurface3D
                ' The water level is taken at the box's mid X for each stage and laid as a flat
                ' surface from Zmin up to that elevation, matching the ground surfaces stage by
                ' stage.
                Dim watelev As Double = MODwater.Water_EL(iiST, (Project3D.FEM3D_modelproperties.Xmin + Project3D.FEM3D_modelproperties.Xmax) / 2, DS)
                surface.addHorizontalBaseSurface(Project3D.FEM3D_modelproperties.Xmin, Project3D.FEM3D_modelproperties.Xmax, Project3D.FEM3D_modelproperties.Ymin, Project3D.FEM3D_modelproperties.Ymax, Project3D.FEM3D_modelproperties.Zmin, watelev 'elevation of the surface
                                                 )
                DS.systematicFEMmodel.WaterSurfaces.Add(surface)
            Next


        End Sub

    End Class
End Module
