Imports HelixPile.MOD_XmlResults
Imports System.IO
Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MODprojectInfo
Imports HelixPile.ModMain
Imports HelixPile.MOD_PyPile
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_SoilShear_T_vs_z
Imports HelixPile.MOD_SoilBearing_Q_vs_z
Imports HelixPile.MODsoils
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MODwater
Imports HelixPile.MODbooleanResults
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_3D_Project
Imports System.Math
Imports HelixPile.MOD_AutoDesign
Imports HelixPile.MOD_Loads
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.MOD_BracketPoints
Imports HelixPile.MOD_HorzPyResistance
Imports HelixPile.MOD_Math4R6
Imports HelixPile.MOD_LocalHeave
Imports HelixPile.MOD_SkinFriction
Imports HelixPile.MOD_SkirtShear
Imports HelixPile.MOD_Helical_Pile_Capacity
Imports HelixPile.MOD_HelicalPilePy
Imports HelixPile.MOD_DownDrag
Imports HelixPile.MODtrapLoad
Imports HelixPile.MOD_Structural.MOD_Struts
Imports HelixPile.MODbooleanAxialPile
Imports HelixPile.MOD_ScratchWriter
Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        ''' <summary>CORROSION LOSS of CAPACITY.</summary>
        Public Sub CalculateCapacityDueToCorrosion(ByRef MyN As Integer, ByRef H As Helical_Anchor, ByRef MyXL As MyXML_Result, ByRef RES As HelicalPileResults)

            Dim tPile As Double = H.Tp
            Dim dPile As Double = H.Dp


            MyXL.Add_SimpleText("Examine capacity loss due to corrosion")

            'Reduce pile area for corrosion
            'find change in plate thickness due to corrosion
            dPile = dPile - RES.TlossSteel(MyN) * 0.5
            MyXL.Add_SimpleEqual("Initial pile size D", "pile", Math.Round(H.Dp, Project3D.GeneralInfo.RoundDX), Project3D.GeneralInfo.UnitD)
            MyXL.Add_TwoParameterSubtract("D", "new", "D", "pile", "0.5 T", "loss.steel", Math.Round(dPile, Project3D.GeneralInfo.RoundDX), Project3D.GeneralInfo.UnitD & " effective pile size.")

            'effective pipe pile
            If H.SectionType = eSectionType.pipe Then

                ' For pipe sections the thickness is set to half the reduced diameter, so the
                ' section is treated as solid. tPile can then reach zero only if the diameter
                ' itself is used up.
                tPile = dPile / 2
            Else
                tPile = tPile - RES.TlossSteel(MyN)

                MyXL.Add_SimpleEqual("Initial pile section thickness T", "pile", Math.Round(H.Tp, Project3D.GeneralInfo.RoundDX), Project3D.GeneralInfo.UnitD)
                MyXL.Add_TwoParameterSubtract("T", "new", "T", "pile", "T", "loss.steel", Math.Round(tPile, Project3D.GeneralInfo.RoundDX), Project3D.GeneralInfo.UnitD & " effective pile thickness.")
            End If

            ' When corrosion consumes the whole section, both structural capacities become zero
            ' and the routine exits before the area ratio and capacity lines are written to the
            ' report.
            If tPile <= 0 Then
                RES.PultSTR(MyN) = 0
                RES.PallSTR(MyN) = 0

                Exit Sub
            End If


            Dim Afrac As Double
            Select Case H.SectionType
                Case eSectionType.pipe
                    ' Area ratio of two solid circles. For example, Dp = 2.0 and a loss of 0.1
                    ' give dPile = 1.95, so the ratio is (1.95 / 2.0)^2 = 0.951.
                    Afrac = (dPile / H.Dp) ^ 2
                    MyXL.Add_TwoParameterFractionExtended("RAT", "areas", "D", "new", "2", "D", "pile", "2", Math.Round(Afrac, 3), " approximate area ratio")
                Case eSectionType.tube
                    'just one tube...
                    Afrac = Max(PipeA(dPile, tPile, 6), 0) / H.A
                    MyXL.Add_TwoParameterFractionExtended("RAT", "areas", "A", "new", "", "A", "initial", "", Math.Round(Afrac, 3), " approximate area ratio")
                Case eSectionType.solid
                    ' Outer width squared minus inner width squared, where the inner width is
                    ' dPile - 2t. The result is clamped at zero so that a negative area never
                    ' scales the capacities.
                    Afrac = Max((dPile ^ 2 - (dPile - 2 * tPile) ^ 2), 0) / H.A
                    MyXL.Add_TwoParameterFractionExtended("RAT", "areas", "A", "new", "", "A", "initial", "", Math.Round(Afrac, 3), " approximate area ratio")
            End Select
            'recalculate capacities
            Dim tempP As Double = RES.PultSTR(MyN)
            Dim tempPall As Double = RES.PallSTR(MyN)
            ' Both the ultimate and the design capacity are scaled by the same area ratio.
            RES.PultSTR(MyN) *= Afrac
            RES.PallSTR(MyN) *= Afrac

            MyXL.Add_TwoParameterMultiply("P", "CAP.STR.ULT", "RAT", "areas", "P", "CAP.STR.ULT.NoCorrosion", Math.Round(RES.PultSTR(MyN), Project3D.GeneralInfo.RoundF), GeneralInfo.UnitF, Math.Round(Afrac, 3), Math.Round(tempP, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF)
            MyXL.Add_TwoParameterMultiply("P", "CAP.STR.DES", "RAT", "areas", "P", "CAP.STR.DES.NoCorrosion", Math.Round(RES.PallSTR(MyN), Project3D.GeneralInfo.RoundF), GeneralInfo.UnitF & " (design structural capacity)", Math.Round(Afrac, 3), Math.Round(tempPall, Project3D.GeneralInfo.RoundF) & GeneralInfo.UnitF)

        End Sub


        ''' <summary>Thickness Loss Corrosion Rate Based on ICC-AC358-building-code.</summary>
        Public Function ThicknessLoss_ICC_AC358(ByRef TYP As Integer, ByRef timeDes As Double, ByRef MyI As ProjectInformation) As Double


            'Based on ICC-AC358-building-code, Appendix E.
            'R = 25x^0.65 uCs 0 <= x <= 10 years
            'R = 40x^0.8 uCs x > 10 years
            'R = 40(x-16)^0.8 uCs x > 16 years
            'Thickness loss for carbon steel in uCs
            'x = time of exposure in years
            'R = thickness loss in uCs

            Dim Rate As Double

            ' TYP picks the formula: 0 = first 10 years, 1 = beyond 10 years, 2 = beyond 16 years.
            ' Any other value leaves Rate at 0. For example, TYP 0 with 10 years gives 25 *
            ' 10^0.65 = 111.7 before conversion.
            Select Case TYP
                Case 0
                    Rate = 25 * timeDes ^ 0.65
                Case 1
                    Rate = 40 * timeDes ^ 0.8
                Case 2
                    ' This case needs timeDes >= 16. Below that the base is negative, and raising
                    ' it to 0.8 gives NaN.
                    Rate = 40 * (timeDes - 16) ^ 0.8
            End Select

            'convert the thickness loss to the correct project units
            Rate = Rate * ConvertFactorThicknessLossToProperUnits(MyI)
            Return Rate

        End Function

        Public Function TimeFrom_ThicknessLoss_ICC_AC358(ByRef TYP As Integer, ByRef TH1 As Double, ByRef MyI As ProjectInformation) As Double
            Dim Rate As Double = TH1
            ' The loss is converted back to the table units before the ICC formula is inverted.
            Rate = Rate * (1 / ConvertFactorThicknessLossToProperUnits(MyI))

            Dim time As Double
            ' Each case inverts the matching case in ThicknessLoss_ICC_AC358, and case 2 adds the
            ' 16-year offset back. For example, 111.7 with TYP 0 returns about 10 years.
            Select Case TYP
                Case 0
                    time = (Rate / 25) ^ (1 / 0.65)
                Case 1
                    time = (Rate / 40) ^ (1 / 0.8)
                Case 2
                    time = (Rate / 40) ^ (1 / 0.8) + 16
            End Select
            Return time

        End Function

        Public Function TimeFrom_ThicknessLossGalvanizing_AASHTO(ByRef TH1 As Double, ByRef MyI As ProjectInformation) As Double

            'convert th1 to base units
            Dim Rate As Double = TH1
            Rate = Rate * (1 / ConvertFactorThicknessLossToProperUnits(MyI))

            Dim time As Double
            ' RateSwitch is the loss reached at the end of the first 2 years (0.15 * 2 = 0.3).
            ' Losses up to this point use the initial rate.
            Dim RateSwitch As Double = 0.15 * 2
            If Rate <= RateSwitch Then
                time = Rate / (0.15)
            Else
                ' A loss of 0.5 gives 2 + (0.5 - 0.3) / 0.04 = 7 years, which mirrors
                ' ThicknessLoss_AASHTO_Galvanizing.
                time = 2 + (Rate - RateSwitch) / 0.04
            End If

            Return time

        End Function

        Public Function TimeFrom_ThicknessLossSteel_AASHTO(ByRef TH1 As Double, ByRef MyI As ProjectInformation) As Double

            'convert th1 to base units
            Dim Rate As Double = TH1
            Rate = Rate * (1 / ConvertFactorThicknessLossToProperUnits(MyI))

            Return Rate / 0.12
        End Function

        Public Function ThicknessLoss_AASHTO_Galvanizing(ByRef timeDes As Double, ByRef MyI As ProjectInformation) As Double

            'From DRAFT AASHTO SUPERSTRUCTURES MATERIALS GUIDE SPECIFICATIONS
            'CG = 0.15 mm/yr for the initial 2 years
            '0.04 mm/yr after the initial 2 years
            Dim Rate As Double

            If timeDes <= 2 Then
                Rate = 0.15 * timeDes
            Else
                ' A full 2 years at the initial rate comes first, then 0.04 for each later year.
                ' For example, 7 years gives 0.3 + 5 * 0.04 = 0.5 before conversion.
                Rate = 2 * 0.15
                Rate += (timeDes - 2) * 0.04 'new rate of 0.04 for each year after.
            End If

            'now convert the corrosion rate from the input units to base units
            Rate = Rate * ConvertFactorThicknessLossToProperUnits(MyI)

            Return Rate

        End Function


        ''' <summary>Corrosion Rate from Bare Steel placed in Backfill. Based on AASHTO (AASHTO 4.6.6.8.1.2)</summary>
        Public Function ThicknessLoss_AASHTO_BareSteel(ByRef timeDes As Double, ByRef MyI As ProjectInformation) As Double
            'this function estimates the thickness loss due to corrosion for steel sections
            'they are buried in the native soil materials...

            Dim Rate As Double = 12 * timeDes
            Rate = Rate * ConvertFactorThicknessLossToProperUnits(MyI)
            Return Rate

        End Function

        ''' <summary>Convert representative corrosion rates to base units (inch or millimeters)</summary>
        Public Function ConvertFactorThicknessLossToProperUnits(ByRef MyI As ProjectInformation) As Double

            'the base units of the rate table UnitConvert(1) are in mm-yr .. so need to convert
            'into the project unit system
            Return 0.0001 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx

        End Function

        Public Function ThicknessLoss_AS_2159_2009(ByRef EXP_CLASS As Integer, ByRef timeDes As Double, ByRef MyI As ProjectInformation) As Double

            '0 - No Corrosion
            '1 - Mild
            '2 - Moderate
            '3 - High
            Dim exposRateA As Double
            ' Any EXP_CLASS outside 0 to 3 leaves the rate at 0, so no loss is reported.
            Select Case EXP_CLASS
                Case 0
                    exposRateA = 0.01
                Case 1
                    exposRateA = 0.02
                Case 2
                    exposRateA = 0.04
                Case 3
                    exposRateA = 0.1
            End Select
            ' Negative exposure times are clamped to zero. For example, class 2 over 50 years
            ' gives 0.04 * 50 = 2, and then 0.2 after the next step.
            exposRateA *= Max(timeDes, 0)

            exposRateA *= 0.1 'units of mm

            ' British projects keep the value as computed. Other unit systems are scaled by the
            ' convertor from UnitConvert(1).
            If MyI.UnitSystem <> eUnitSystem.usBritish Then
                'get new conversion factor
                Dim Rate As Double = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyI.UnitSystem - 1)).Dx
                exposRateA *= Rate

            End If
            Return exposRateA
        End Function

        ''' <summary>ADJUST PLATE GEOMETRY FOR CORROSION LOSS (CASE III)</summary>
        Public Function AdjustPlateSTR_ForCorrosionLoss(ByRef myN As Integer, ByRef H As HelicalPileResults, ByRef HPL As Helical_Plate) As Double

            Dim rat As Double = 1
            ' A loss of zero or less leaves the plate ratio at 1. For example, Th = 0.5 with a
            ' loss of 0.1 gives 0.8.
            If H.TlossSteel(myN) > 0 Then
                rat = (HPL.Th - H.TlossSteel(myN)) / HPL.Th
            End If
            ' A loss larger than the plate thickness would give a negative ratio, so it is clamped
            ' to zero.
            rat = Max(rat, 0)
            Return rat

        End Function

        ''' <summary>Perform basic lateral analysis of pile. This is typically wanted to analyze a preliminary design that is then used as the pass/fail criteria.</summary>
        Public Function PerformLateralAnalysisOneStageBasic(ByRef iST As Integer, ByRef LatAnalysisType As Integer, ByRef DS As DesignSection, ByRef FS_RES As Double, ByRef iNeutralZone As Integer, ByVal OptPassCriticalToRES As Boolean, ByRef P3 As Project3D_Deep, ByVal OptExamineFINS As Boolean) As Integer
            ' Only the first pile support of the design section is analysed. The downdrag and wave
            ' loads are passed as Nothing, and capacity is always recalculated.
            Return PerformLateralAnalysisOneStage(iST, LatAnalysisType, True, DS, DS.PileSupports(0).MyPile, DS.Stages(iST).HelicalSettings, DS.PileSupports(0).MyRes, DS.PileSupports(0).MyLoads, DS.PileSupports(0).myLoadsTrap, FS_RES, Nothing, iNeutralZone, OptPassCriticalToRES, Nothing, P3, OptExamineFINS)
        End Function

        ''' <summary>Perform basic lateral analysis of pile. This is typically wanted to analyze a preliminary design that is then used as the pass/fail criteria.</summary>
        Public Function PerformLateralAnalysisOneStage(ByRef iST As Integer, ByRef LatAnalysisType As Integer, ByVal OptRecalcCap As Boolean, ByRef DS As DesignSection, ByRef SP As Helical_Pile, ByRef HA As Helical_Analysis_Settings, ByRef RES As HelicalPileResults, ByRef MyAxLoads As LoadGroup, ByRef MyLoadsTrap As TrapLoadGroup, ByRef FS_RES As Double, ByRef MyDownDragLoads As TrapLoadGroup, ByRef iNeutralZone As Integer, ByVal OptPassCriticalToRES As Boolean, ByRef MyWaveTrapLoads As TrapLoadGroup, ByRef P3 As Project3D_Deep, ByVal OptExamineFINS As Boolean, Optional ByRef OverrideSide As Integer = 0) As Integer

            Dim CaneederrorStatus As Integer = 0


            Dim Xpt As Double = SP.X
            'distance from the hinge... xcoord
            Xpt = SP.PileSurfaceIntersect(iST, DS).X

            'FIRST: FIND THE CORRECT BORING FROM THE SUBJECT PILE...
            Dim bor As Boring = DS.BoringAtX(Xpt, iST, P3.Soils)

            Dim iAnchor As Integer = SP.Index
            ' Non-helical piles use anchor definition 0.
            If Not SP.IsHelical Then iAnchor = 0

            Dim i As Integer

            MyScratch.WriteMSG("a.Set axial PY springs for lateral analysis.")

            'setup the axial springs for the Pile........................
            SetPileAxialPYspringsForOpenSees(iST, MyAxLoads, DS, SP, HA, RES, OptExamineFINS)

            ' Downdrag changes the shaft springs that were just set, so this step has to follow
            ' SetPileAxialPYspringsForOpenSees.
            If MyDownDragLoads IsNot Nothing And iNeutralZone > 0 Then
                DownDragAnalysis.AdjustShaftSpringsForDownDrag(RES.StressPoints(iST), iNeutralZone)
            End If

            Dim f As New PyPile

            'LATERAL ANALYSIS:
            MyScratch.WriteMSG("b. Input general")

            f.inputGeneral(HA.LateralAssume, LatAnalysisType)

            Dim myDepth As Integer

            'establish the water table
            Dim mudline_EL As Double = Water_EL(iST, Xpt, DS, myDepth)
            MyScratch.WriteMSG("c. Add water table")
            f.addWaterTable(mudline_EL, DS.Water.g, DS.ProjectInfo)

            MyScratch.WriteMSG("d. Add soil layers")
            For i = 1 To bor.Nlayers
                Dim zTop As Single = bor.EL(i)
                Dim zBot As Single
                ' The lowest layer is given a bottom far below any expected pile tip, so every
                ' layer has a finite extent.
                If i = bor.Nlayers Then zBot = -100000 Else zBot = bor.EL(i + 1)
                f.addSoilLayer(P3.Soils(bor.myLayers(i).LayerIndx), zTop, zBot)
            Next

            If Not HA.LateralAssume.IgnoreGeorgiadisCorrect Then
                MyScratch.WriteMSG("d2. Add Georgiadis correction")
                ' The correction is keyed to the elevation of the top layer.
                f.ImplementGeorgiadisCorrection(bor.myLayers(1).EL)
            End If

            MyScratch.WriteMSG("e. Add pile properties")

            f.addPileProperties(HelicalAnchors(iAnchor), SP, RES)

            MyScratch.WriteMSG("f. Add point loads")
            f.addPointLoads(MyAxLoads, iST)
            f.addPointDynamicLoads(MyAxLoads, iST)
            'lateral prestress - not sure how to handle this at the moment
            f.addPrestress(SP.IsPrestressed(iST), SP.Prestress(iST), SP.Lfree)

            MyScratch.WriteMSG("g. Add trapezoidal loads")

            f.addTrapezoidLoads(MyLoadsTrap, iST)

            If MyDownDragLoads IsNot Nothing AndAlso MyDownDragLoads.myLoads IsNot Nothing Then
                MyScratch.WriteMSG("g.1 Add downdrag trapezoidal loads")

                f.addTrapezoidLoads(MyDownDragLoads, iST)

            End If

            If MyWaveTrapLoads IsNot Nothing AndAlso MyWaveTrapLoads.myLoads IsNot Nothing Then
                MyScratch.WriteMSG("g.2 Add wave trapezoidal loads")

                f.addTrapezoidLoads(MyWaveTrapLoads, iST)

            End If

            Dim OptExamineTipShort As Boolean = False
            ' Tip short-circuit checks are enabled only for helical piles whose cylinder-method
            ' capacity is below the sum of the individual plate capacities.
            If SP.IsHelical AndAlso RES.FXcylinderMethod_ULT(iST) < RES.FXindividualPlateTension_ULT(iST) Then OptExamineTipShort = True

            Dim dir1 As String = OpenSeesDIR

            ' For other model settings no lateral run happens here. The status stays 0 and
            ' PYlateralSprings keeps its previous value.
            If DS.ModelType = 0 Or DS.DaldaDexanalysisMode > 0 Then

                'FASTER SINGLE PROGRAM. - ALL IN ONE
                MyScratch.WriteMSG("h. Parse mesh")
                f.ParseMeshsingle3D(RES.StressPoints(iST), iST, RES.MyTipPlate, RES.MyPlates, OptExamineTipShort)

                MyScratch.WriteMSG("i. Directory for lateral file: " & dir1)
                MyScratch.WriteMSG("i. File: " & dir1 & "analysis.tcl")

                MyScratch.WriteMSG("j. Directory for reading results: " & dir1)
                CaneederrorStatus = f.Run3DFEMSinglePileAnalysis(SP, P3.GeneralInfo, RES.StressPoints(iST), RES.LateralPY(iST).PY, 0)
                If f.lateralinfo.AnalysisType = 1 Then
                    MyScratch.WriteMSG("i. Directory for lateral file: " & dir1)
                    MyScratch.WriteMSG("i. File: " & dir1 & "analysis.tcl")

                    MyScratch.WriteMSG("j. Directory for reading results: " & dir1)
                    ' With AnalysisType 1 a second run fills the YY curves. Its status replaces
                    ' the status from the first run.
                    CaneederrorStatus = f.Run3DFEMSinglePileAnalysis(SP, P3.GeneralInfo, RES.StressPoints(iST), RES.LateralPY_YY(iST).PY, 1)
                End If

                'setup the springs for the Pile........................
                RES.PYlateralSprings = f.getLateralPYsprings(SP, FS_RES)

            End If

            ' Combined stress-point results are rebuilt whether or not the lateral run took place.
            RES.SetCombinedStressPointResults()

            If OptRecalcCap Then
                MyScratch.WriteMSG("k. Recalculate structural capacity")
                'recalculate the structural capacity
                CalculateStructuralCapacityWithCodesStressPoints(iST, SP, DS, HelicalAnchors(), RES.StressPoints(iST), HA, RES, MyAxLoads, True, OptPassCriticalToRES, P3)
            End If

            Return CaneederrorStatus

        End Function


    End Class

End Module
