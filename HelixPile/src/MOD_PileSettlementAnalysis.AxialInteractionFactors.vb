' Works out, for each pile of a footing, a group factor that reduces its axial or tip capacity
' because of its neighbours, for every construction stage. A stage list is built by picking one
' method per footing: overlap of influence circles, a user value, or a Poulos-Davis sum. The stage
' is checked against F.IsActive, then the pile is compared pairwise with every other pile in
' F.Piles. Around this sit shear-capacity wrappers that set up an RCsolver, helpers that combine
' DX/DY and moment results, and routines that fold shell results into one set of extremes.
Imports RenveVo
Imports RenveVo.GlobalMembers
Imports RenveVoLink
Imports RenveVoLink.GlobalMembers

Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Sets up a fresh RCsolver for the concrete code and fetches the section from NH through
        ''' late binding, so NH must expose getConcreteSection at run time. The section is adjusted
        ''' before the solver runs. A code that is neither ACI nor EC2 leaves CodeSelected at 0, the
        ''' same value EC2 uses. StrainBased, MPL and UseLRFD are passed at their defaults (False,
        ''' 0, False). The result is untyped, so callers receive whatever the solver returns.
        ''' </summary>
        Public Function CalcShearCap(ByRef NH As Object, ByRef CC As ConcreteCode, ByRef MyL As BeamLoad, ByRef MyXML As MyXML_Result, ByRef OptIncludeAxial As Boolean, ByRef MyI As ProjectInformation, ByRef OptRecalcMPLmpls As Boolean, ByRef MPLwithoutConcrete As Double, ByRef MPLwithConcrete As Double, ByRef IsSLS As Boolean, ByRef UsedGFRP As Boolean)
            Dim MyRC As New RCsolver

            Dim concINDX As Integer

            concINDX = CC.Index

            Dim CodeSelected As Integer

            If CC.IsACI Then
                CodeSelected = 2
            ElseIf CC.IsEC2 Then
                CodeSelected = 0
            End If

            MyRC.Code_Selected = CodeSelected
            MyRC.CurrentConcreteCode = concINDX

            Dim MPL As Double
            Dim StrainBased As Boolean
            Dim UseLRFD As Boolean
            Dim C As Integer = 0

            Dim TempConcrete = New ConcreteSection(C)

            TempConcrete = NH.getConcreteSection
            ' UsedGFRP is only ever raised here, never cleared, so the caller must reset it before
            ' each call.
            If TempConcrete.HasSteelBeams = False And TempConcrete.UseGFRP Then UsedGFRP = True

            TempConcrete.SetReinforcementLayerAreas
            ' The material factor depends on IsSLS and goes to the solver alongside the section.
            Dim phimat As Double = GFRP_DesignCode.Return_PHI_MAT(IsSLS, True)

            ' A section with no external casing and PrestressType 0 is flagged as a drilled pile.
            ' The flag is only set, never cleared, so a section already flagged stays flagged.
            If TempConcrete.HasExternalCasing = False AndAlso TempConcrete.PrestressType = 0 Then
                TempConcrete.IsDrilledPile = True
            End If
            ' Layer areas are set again after the drilled-pile flag may have changed, just before
            ' the solver reads the section.
            TempConcrete.SetReinforcementLayerAreas
            CalcShearCap = MyRC.ConcreteSection_ShearCapacity(TempConcrete, CC, MyXML, MyL, OptIncludeAxial, StrainBased, MPL, UseLRFD, MyI, False, phimat, MPLwithConcrete, MPLwithoutConcrete)

        End Function
        ''' <summary>
        ''' Same steps as CalcShearCap, but on a section the caller passes in. That section is
        ''' changed in place: its layer areas are reset and IsDrilledPile may be switched on.
        ''' </summary>
        Public Function CalcShearCapConcreteSection(ByRef MyC As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyL As BeamLoad, ByRef MyXML As MyXML_Result, ByRef OptIncludeAxial As Boolean, ByRef MyI As ProjectInformation, ByRef OptRecalcMPLmpls As Boolean, ByRef MPLwithoutConcrete As Double, ByRef MPLwithConcrete As Double, ByRef IsSLS As Boolean, ByRef UsedGFRP As Boolean)
            Dim MyRC As New RCsolver

            Dim concINDX As Integer

            concINDX = CC.Index

            Dim CodeSelected As Integer

            If CC.IsACI Then
                CodeSelected = 2
            ElseIf CC.IsEC2 Then
                CodeSelected = 0
            End If

            MyRC.Code_Selected = CodeSelected
            MyRC.CurrentConcreteCode = concINDX

            Dim MPL As Double
            Dim StrainBased As Boolean
            Dim UseLRFD As Boolean
            If MyC.HasSteelBeams = False And MyC.UseGFRP Then UsedGFRP = True
            MyC.SetReinforcementLayerAreas
            Dim phimat As Double = GFRP_DesignCode.Return_PHI_MAT(IsSLS, True)

            If MyC.HasExternalCasing = False AndAlso MyC.PrestressType = 0 Then
                MyC.IsDrilledPile = True
            End If
            MyC.SetReinforcementLayerAreas
            CalcShearCapConcreteSection = MyRC.ConcreteSection_ShearCapacity(MyC, CC, MyXML, MyL, OptIncludeAxial, StrainBased, MPL, UseLRFD, MyI, False, phimat, MPLwithConcrete, MPLwithoutConcrete)

        End Function
        ''' <summary>
        ''' Applies the combined lateral-displacement step to the results of each pile in the list.
        ''' </summary>
        Public Sub SetPileCombinedDXallStages(ByRef PL As List(Of FootingPile))
            For Each P As FootingPile In PL
                Call SetPileCombinedDXallStages(P.MyPile.MyRes)
            Next
        End Sub

        ''' <summary>
        ''' A result with no StressPoints array is left unchanged.
        ''' </summary>
        Public Sub SetPileCombinedDXallStages(ByRef R As HelicalPileResults)
            If R.StressPoints Is Nothing = False Then
                For I = 0 To R.StressPoints.GetUpperBound(0)
                    Call SetCombinedDX(R.StressPoints(I))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Overwrites DxMax at each stage with the plan resultant of DX and DY. For example, DX 3
        ''' and DY 4 give 5, so the sign of each component is lost.
        ''' </summary>
        Public Sub SetCombinedDX(ByRef S As StressPoint)
            If S.PYpileRES Is Nothing = False Then
                For iSt = 0 To S.PYpileRES.GetUpperBound(0)
                    S.PYpileRES(iSt).DxMax = Math.Sqrt(Math.Pow(S.PYpileRES(iSt).DY, 2) + Math.Pow(S.PYpileRES(iSt).DX, 2))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Each pile's own results object does the combining.
        ''' </summary>
        Public Sub SetCombinedMomentsAllStages(ByRef PL As List(Of FootingPile))
            For Each P As FootingPile In PL
                P.MyPile.MyRes.SetCombinedStressPointResults()
            Next
        End Sub
        ''' <summary>
        ''' Returns nStages + 1 factors, one for each stage 0..nStages inclusive. A footing mode not
        ''' matched below leaves a factor of 1 for that stage. CustomPY repeats the same user value
        ''' at every stage.
        ''' </summary>
        Public Function GenerateAxialInteractionListForFootingPilesAllStages(ByRef F As Footing, ByRef nStages As Integer, ByRef MyI As ProjectInformation, ByRef iPile As Integer, ByRef DS As DesignSection, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep) As List(Of Double)
            GenerateAxialInteractionListForFootingPilesAllStages = New List(Of Double)
            For k = 0 To nStages
                Dim PYint As Double = 1
                Select Case F.VerticalGroupMode
                    Case VerticalGroupInteractionMode__1.LiteratureFormula
                        PYint = GenerateAxialInteractionFactorForFootingPilesAtStage(F, k, iPile, MyI, P3)
                    Case VerticalGroupInteractionMode__1.CustomPY
                        PYint = F.Piles(iPile).UserPY.PZ
                    Case VerticalGroupInteractionMode__1.POULOS
                        PYint = GenerateAxialInteractionFactorForFootingPilesAtStagePoulos(F, k, iPile, MyI, DS, Soils, P3)
                End Select
                GenerateAxialInteractionListForFootingPilesAllStages.Add(PYint)
            Next

        End Function

        ''' <summary>
        ''' Tip-based factor for one pile at stage MyN1. A stage beyond the end of IsActive reads
        ''' the last entry. An inactive stage gives 1, meaning no reduction.
        ''' </summary>
        Public Function GenerateAxialInteractionFactorForFootingPilesAtStageBearing(ByRef F As Footing, ByRef MyN1 As Integer, ByRef iPile As Integer, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double

            Dim Nstages = Math.Min(F.IsActive.GetUpperBound(0), MyN1)
            If F.IsActive(Nstages) = False Then
                Return 1
            End If


            Return CalculateAxialInteractionEffectBetweenPileAndPileListBearing(F.Piles(iPile), F.Piles, iPile, MyI, P3)

        End Function
        ''' <summary>
        ''' Starts at 1 and subtracts the loss (1 - f) from each other pile; iPignore skips the pile
        ''' itself. For example, neighbours with f = 0.9 and 0.85 give 1 - 0.1 - 0.15 = 0.75. The
        ''' result is floored at 0.2, and a group of one gives 1. The neighbour is the first
        ''' argument to the pairwise call, so the area ratio there is measured on P2's circle.
        ''' </summary>
        Public Function CalculateAxialInteractionEffectBetweenPileAndPileListBearing(ByRef P2 As FootingPile, ByRef P1 As List(Of FootingPile), ByRef iPignore As Integer, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double

            Dim Pozz As Double = 1
            If P1.Count <= 1 Then Return Pozz
            Dim f As Double
            For k = 0 To P1.Count - 1
                If k <> iPignore Then
                    f = CalculateAxialInteractionEffectBetweenTwoPiles_PileBearing(P1(k), P2, MyI, P3)
                    Pozz = Pozz - (1 - f)
                End If
            Next
            Pozz = Math.Max(Pozz, 0.2)
            Return Pozz


        End Function
        ''' <summary>
        ''' Same stage check as the bearing variant, but it compares the pile objects by shaft
        ''' diameter at plan head positions.
        ''' </summary>
        Public Function GenerateAxialInteractionFactorForFootingPilesAtStage(ByRef F As Footing, ByRef MyN1 As Integer, ByRef iPile As Integer, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double

            Dim Nstages = Math.Min(F.IsActive.GetUpperBound(0), MyN1)
            If F.IsActive(Nstages) = False Then
                Return 1
            End If


            Return CalculateAxialInteractionEffectBetweenPileAndPileList(F.Piles(iPile).MyPile.MyPile, F.Piles, iPile, MyI, P3)

        End Function

        ''' <summary>
        ''' The IsActive check uses the clamped stage, but the unclamped MyN1 is what gets passed on
        ''' as the stage for soil lookup.
        ''' </summary>
        Public Function GenerateAxialInteractionFactorForFootingPilesAtStagePoulos(ByRef F As Footing, ByRef MyN1 As Integer, ByRef iPile As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep) As Double

            Dim Nstages = Math.Min(F.IsActive.GetUpperBound(0), MyN1)
            If F.IsActive(Nstages) = False Then
                Return 1
            End If

            Return CalculateAxialInteractionEffectBetweenPileAndPileListPOULOS(MyN1, F.Piles(iPile).MyPile.MyPile, F.Piles, iPile, MyI, DS, Soils, P3)

        End Function
        ''' <summary>
        ''' No stage check here. It returns one factor per pile, in list order, each against all the
        ''' others.
        ''' </summary>
        Public Function GenerateAxialInteractionFactorsForFootingPiles(ByRef P As List(Of FootingPile), ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As List(Of Double)
            Dim Vect As New List(Of Double)
            For k = 0 To P.Count - 1
                Vect.Add(CalculateAxialInteractionEffectBetweenPileAndPileList(P(k).MyPile.MyPile, P, k, MyI, P3))
            Next
            Return Vect

        End Function
        ''' <summary>
        ''' Same accumulation and 0.2 floor as the bearing list, but using the shaft-based pairwise
        ''' factor.
        ''' </summary>
        Public Function CalculateAxialInteractionEffectBetweenPileAndPileList(ByRef P2 As Helical_Pile, ByRef P1 As List(Of FootingPile), ByRef iPignore As Integer, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double

            Dim Pozz As Double = 1
            If P1.Count <= 1 Then Return Pozz
            Dim f As Double
            For k = 0 To P1.Count - 1
                If k <> iPignore Then
                    f = CalculateAxialInteractionEffectBetweenTwoPiles(P1(k).MyPile.MyPile, P2, MyI, P3)
                    Pozz = Pozz - (1 - f)
                End If
            Next
            Pozz = Math.Max(Pozz, 0.2)
            Return Pozz

        End Function
        ''' <summary>
        ''' Sums PoulosDavis interaction values from every other pile, then returns 1 / (1 + sum),
        ''' floored at 0.01. For example, two neighbours at 0.3 each give 1 / 1.6 = 0.625. A group
        ''' of one returns 1.
        ''' </summary>
        Public Function CalculateAxialInteractionEffectBetweenPileAndPileListPOULOS(ByRef ist As Integer, ByRef P2 As Helical_Pile, ByRef P1 As List(Of FootingPile), ByRef iPignore As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep) As Double
            Dim Pozz As Double = 1
            If P1.Count <= 1 Then Return Pozz
            Dim PD As PoulosDavis = New PoulosDavis()
            Pozz = 0
            For i = 0 To P1.Count - 1
                If i <> iPignore Then
                    ' L_D uses the neighbour's length (Lfree + Lfix) over its diameter at segment
                    ' 0. S_D is the plan distance between head positions over that same diameter,
                    ' so a spacing of 3 with diameter 0.5 gives 6.
                    Dim Ls As Double = P1(i).MyPile.MyPile.Lfree + P1(i).MyPile.MyPile.Lfix
                    Dim L_D As Double = Ls / P1(i).MyPile.MyPile.GetDiameterBasic(0, MyI, P3.HelicalAnchors, P3.NonHelicalSections)
                    Dim S_D As Double = Math.Sqrt((P2.X - P1(i).MyPile.MyPile.X) ^ 2 + (P2.Y - P1(i).MyPile.MyPile.Y) ^ 2) / P1(i).MyPile.MyPile.GetDiameterBasic(0, MyI, P3.HelicalAnchors, P3.NonHelicalSections)
                    ' Dividing this later by the subject length gives a ratio of at least 1.
                    Dim LambdaStar As Double = Math.Max(P2.Z - MyI.Bottom, P2.Lfix + P2.Lfree)
                    Dim X = P2.X
                    ' Soil is read from the boring where the subject pile meets the surface at
                    ' stage ist. The layer averaging below depends only on P2, so it gives the
                    ' same values for each neighbour.
                    Dim soil_Z = P2.PileSurfaceIntersect(ist, DS)
                    X = soil_Z.X
                    Dim B = DS.BoringAtX(X, ist, Soils)
                    Dim N_layers = B.Nlayers
                    Dim Esum As Double = 0, Eav As Double = 0, Mu_av As Double = 0
                    ' Layers are indexed from 1, and EL(j + 1) is the bottom of layer j.
                    For j = 1 To N_layers
                        Dim weight As Double = 0
                        Dim Peff As Double = P2.Lfree + P2.Lfix
                        Dim ztop As Single, zbottom As Single
                        If j = B.Nlayers Then
                            ztop = B.EL(j)
                            ' The last layer is treated as running down to -100000, so it always
                            ' reaches past the tip.
                            zbottom = -100000
                        Else
                            ztop = B.EL(j)
                            zbottom = B.EL(j + 1)
                        End If
                        ' Weight is the share of the embedded length Peff that lies in the layer,
                        ' measured between head P2.Z and tip P2.Z - Peff. For example, with Z 0,
                        ' Peff 10 and a layer from -4 to -12: (-4 - (-10)) / 10 = 0.6.
                        If ztop <= P2.Z And zbottom >= P2.Z - Peff Then
                            weight = (ztop - zbottom) / Peff
                        ElseIf ztop <= P2.Z And zbottom < P2.Z - Peff Then
                            weight = (ztop - (P2.Z - Peff)) / Peff
                        ElseIf ztop > P2.Z And zbottom >= P2.Z - Peff Then
                            weight = (P2.Z - zbottom) / Peff
                        ElseIf ztop > P2.Z And zbottom < P2.Z - Peff Then
                            weight = 1
                        End If
                        ' Layers wholly above the head or below the tip produce negative weights
                        ' here, which are clamped to zero.
                        weight = Math.Max(weight, 0)

                        ' When the layers cover the whole embedded length, the weights add up to
                        ' 1, so Mu_av and Esum become length-weighted averages of v and E.
                        Mu_av += weight * Soils(B.MyLayers(j).LayerIndx).v
                        Esum += weight * Soils(B.MyLayers(j).LayerIndx).E
                        ' Eav takes the E of the layer that contains the tip elevation.
                        If ztop >= P2.Z - Peff And zbottom < P2.Z - Peff Then
                            Eav = Soils(B.MyLayers(j).LayerIndx).E
                        End If
                    Next
                    Dim IEN As Double
                    ' IEN is the unit factor applied to the pile modulus. For the three listed
                    ' unit systems it is 1 / ConvDX squared; otherwise it is ConvE.
                    If P3.GeneralInfo.UnitSystem = unitSystem__1.English_ksi Or P3.GeneralInfo.UnitSystem = unitSystem__1.Metric_tons_meters_ Or P3.GeneralInfo.UnitSystem = unitSystem__1.tf_m_ Then IEN = 1 / Math.Pow(P3.GeneralInfo.ConvDX, 2) Else IEN = P3.GeneralInfo.ConvE
                    Dim Ep As Double
                    ' Ep is the pile-to-soil stiffness ratio. Non-helical piles take their modulus
                    ' from the external material of segment 0. A material outside the three cases
                    ' leaves Ep at 0.
                    If P2.IsHelical Then
                        Ep = IEN * Steel(0).E / Esum
                    Else
                        Select Case P3.NonHelicalSections(P2.Li(0).NonHelicalIndex).getExternalMaterial()
                            Case NH_Materials.steel__1
                                Ep = IEN * P3.Steel(0).E / Esum
                            Case NH_Materials.concrete__2
                                Ep = IEN * P3.Concrete(0).E / Esum
                            Case NH_Materials.timber__3
                                Ep = IEN * P3.Timber(0).E / Esum
                        End Select
                    End If
                    ' The last argument is the ratio of tip modulus to average modulus. Its
                    ' denominator is floored at 1 so that an Esum of zero cannot divide by zero.
                    Pozz += PD.getInteraction(L_D, S_D, Ep, LambdaStar / (P2.Lfix + P2.Lfree), Mu_av, Eav / Math.Max(1.0, Esum))
                End If
            Next
            Pozz += 1
            Pozz = 1 / Pozz
            Pozz = Math.Max(Pozz, 0.01)
            Return Pozz

        End Function
        ''' <summary>
        ''' Each pile gets an influence circle six times its segment-0 diameter, centred at its plan
        ''' head position. No overlap returns 1. Otherwise the factor is 1 + 0.1162 ln(share of P2's
        ''' circle left uncovered). For example, half covered gives 1 - 0.0805 = 0.919. Full cover
        ''' makes the ratio 0, the log is negative infinity, and the callers' 0.2 floor then
        ''' applies.
        ''' </summary>
        Public Function CalculateAxialInteractionEffectBetweenTwoPiles(ByRef P1 As Helical_Pile, ByRef P2 As Helical_Pile, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double

            Dim Dia1 As Double = P1.GetDiameterBasic(0, MyI, P3.HelicalAnchors, P3.NonHelicalSections) * 6
            Dim Dia2 As Double = P2.GetDiameterBasic(0, MyI, P3.HelicalAnchors, P3.NonHelicalSections) * 6
            Dim AreaLap As Double = Area_InteresectionCircles(Dia1, Dia2, P1.X, P1.Y, P2.X, P2.Y)

            If AreaLap = 0 Then
                Return 1
            End If

            'INTERACTION FACTOR BOUSSINESQ......

            Dim A_withinx = Math.PI * 0.25 * (Dia2 ^ 2)

            Dim area_ratio = (A_withinx - AreaLap) / A_withinx
            Return (0.1162 * Math.Log(area_ratio)) + 1

        End Function
        ''' <summary>
        ''' Tip-based version of the pairwise factor. Non-helical piles use the diameter of their
        ''' last segment, helical piles use segment 0, and each is scaled by 6. For a belled
        ''' caisson, BelledDiam replaces that value and is not scaled.
        ''' </summary>
        Public Function CalculateAxialInteractionEffectBetweenTwoPiles_PileBearing(ByRef P1 As FootingPile, ByRef P2 As FootingPile, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
            Dim iLast As Integer = 0
            If P1.MyPile.IsHelical = False Then iLast = P1.MyPile.MyPile.Li.Count - 1
            Dim Dia1 As Double = P1.MyPile.MyPile.GetDiameterBasic(iLast, MyI, P3.HelicalAnchors, P3.NonHelicalSections) * 6
            If P1.MyPile.IsHelical = False AndAlso P1.MyPile.MyPile.UseBelledCaisson Then
                Dia1 = P1.MyPile.MyPile.BelledDiam
            End If
            iLast = 0
            If P2.MyPile.IsHelical = False Then iLast = P2.MyPile.MyPile.Li.Count - 1
            Dim Dia2 As Double = P2.MyPile.MyPile.GetDiameterBasic(iLast, MyI, P3.HelicalAnchors, P3.NonHelicalSections) * 6
            If P2.MyPile.IsHelical = False AndAlso P2.MyPile.MyPile.UseBelledCaisson Then
                Dia2 = P2.MyPile.MyPile.BelledDiam
            End If
            Dim P1X As Double = P1.MyPile.MyPile.X
            Dim P1Y As Double = P1.MyPile.MyPile.Y
            ' An Angle of 90 is left at the head position. Otherwise the circle centre moves to
            ' the tip plan position: GetLength times Cos of the angle, set opposite the AnglePlan
            ' direction. For example, a length of 10 at 60 moves the centre 5.
            If P1.MyPile.MyPile.Angle <> 90 Then 'sloped...
                Dim DY1 = -P1.MyPile.MyPile.GetLength * Math.Cos(RAD(P1.MyPile.MyPile.Angle))
                P1X += DY1 * Math.Cos(RAD(P1.MyPile.MyPile.AnglePlan))
                P1Y += DY1 * Math.Sin(RAD(P1.MyPile.MyPile.AnglePlan))
            End If

            Dim P2X As Double = P2.MyPile.MyPile.X
            Dim P2Y As Double = P2.MyPile.MyPile.Y
            If P2.MyPile.MyPile.Angle <> 90 Then 'sloped...
                Dim DY2 = -P2.MyPile.MyPile.GetLength * Math.Cos(RAD(P2.MyPile.MyPile.Angle))
                P2X += DY2 * Math.Cos(RAD(P2.MyPile.MyPile.AnglePlan))
                P2Y += DY2 * Math.Sin(RAD(P2.MyPile.MyPile.AnglePlan))
            End If

            Dim AreaLap As Double = Area_InteresectionCircles(Dia1, Dia2, P1X, P1Y, P2X, P2Y)

            If AreaLap = 0 Then
                Return 1
            End If

            'INTERACTION FACTOR BOUSSINESQ......

            Dim A_withinx = Math.PI * 0.25 * (Dia2 ^ 2)

            Dim area_ratio = (A_withinx - AreaLap) / A_withinx
            Return (0.1162 * Math.Log(area_ratio)) + 1

        End Function
        ''' <summary>
        ''' Same stage loop and mode choice as the axial list, except that the literature mode uses
        ''' the tip-based pairwise factor.
        ''' </summary>
        Public Function GenerateBearingInteractionListForFootingPilesAllStages(ByRef F As Footing, ByRef nStages As Integer, ByRef MyI As ProjectInformation, ByRef iPile As Integer, ByRef DS As DesignSection, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep) As List(Of Double)
            GenerateBearingInteractionListForFootingPilesAllStages = New List(Of Double)
            For k = 0 To nStages
                Dim PYint As Double = 1
                Select Case F.VerticalGroupMode
                    Case VerticalGroupInteractionMode__1.LiteratureFormula
                        PYint = GenerateAxialInteractionFactorForFootingPilesAtStageBearing(F, k, iPile, MyI, P3)
                    Case VerticalGroupInteractionMode__1.CustomPY
                        PYint = F.Piles(iPile).UserPY.PZ
                    Case VerticalGroupInteractionMode__1.POULOS
                        PYint = GenerateAxialInteractionFactorForFootingPilesAtStagePoulos(F, k, iPile, MyI, DS, Soils, P3)
                End Select
                GenerateBearingInteractionListForFootingPilesAllStages.Add(PYint)
            Next

        End Function
        ''' <summary>
        ''' Stage check as above, then the list factor built from bearing diameters.
        ''' </summary>
        Public Function GenerateBearinglInteractionFactorForFootingPilesAtStage(ByRef F As Footing, ByRef MyN1 As Integer, ByRef iPile As Integer, ByRef MyI As ProjectInformation) As Double

            Dim Nstages = Math.Min(F.IsActive.GetUpperBound(0), MyN1)
            If F.IsActive(Nstages) = False Then
                Return 1
            End If

            Return CalculateBearingInteractionEffectBetweenPileAndPileList(F.Piles(iPile).MyPile.MyPile, F.Piles, iPile, MyI)
        End Function
        ''' <summary>
        ''' Same 1 - Σ(1 - f) accumulation and 0.2 floor, using bearing-diameter circles.
        ''' </summary>
        Public Function CalculateBearingInteractionEffectBetweenPileAndPileList(ByRef P2 As Helical_Pile, ByRef P1 As List(Of FootingPile), ByRef iPignore As Integer, ByRef MyI As ProjectInformation) As Double

            Dim Pozz As Double = 1
            If P1.Count <= 1 Then Return Pozz
            Dim f As Double
            For k = 0 To P1.Count - 1
                If k <> iPignore Then
                    f = CalculateBearingInteractionEffectBetweenTwoPiles(P1(k).MyPile.MyPile, P2, MyI)
                    Pozz = Pozz - (1 - f)
                End If
            Next
            Pozz = Math.Max(Pozz, 0.2)
            Return Pozz

        End Function
        ''' <summary>
        ''' Influence circles are six times the bearing diameter of segment 0, at plan head
        ''' positions. The log-area rule is the same as for shaft circles.
        ''' </summary>
        Public Function CalculateBearingInteractionEffectBetweenTwoPiles(ByRef P1 As Helical_Pile, ByRef P2 As Helical_Pile, ByRef MyI As ProjectInformation) As Double

            Dim Dia1 As Double = P1.GetBearingDiameterBasic(0, MyI) * 6
            Dim Dia2 As Double = P2.GetBearingDiameterBasic(0, MyI) * 6
            Dim AreaLap As Double = Area_InteresectionCircles(Dia1, Dia2, P1.X, P1.Y, P2.X, P2.Y)

            If AreaLap = 0 Then
                Return 1
            End If

            'INTERACTION FACTOR BOUSSINESQ......

            Dim A_withinx = Math.PI * 0.25 * (Dia2 ^ 2)

            Dim area_ratio = (A_withinx - AreaLap) / A_withinx
            Return (0.1162 * Math.Log(area_ratio)) + 1

        End Function
        ''' <summary>
        ''' Replaces the caller's P with a new object, then folds every mesh result into its
        ''' extremes. The starting values of that new object take part in every Max and Min. Recmax
        ''' and Recmin feed rMax and rMin.
        ''' </summary>
        Public Sub SetCriticalSummaryResults(ByRef P As PileCapCriticalResults, ByRef RL As List(Of PileCapMeshResults))
            P = New PileCapCriticalResults
            For Each R In RL
                P.Dmax = Math.Max(P.Dmax, R.Dmax)
                P.Dxmax = Math.Max(P.Dxmax, R.Dxmax)
                P.Dxmin = Math.Min(P.Dxmin, R.Dxmin)
                P.Dymax = Math.Max(P.Dymax, R.Dymax)
                P.Dymin = Math.Min(P.Dymin, R.Dymin)
                P.Dzmax = Math.Max(P.Dzmax, R.Dzmax)
                P.Dzmin = Math.Min(P.Dzmin, R.Dzmin)
                P.m11max = Math.Max(P.m11max, R.m11max)
                P.m11min = Math.Min(P.m11min, R.m11min)
                P.m22max = Math.Max(P.m22max, R.m22max)
                P.m22min = Math.Min(P.m22min, R.m22min)
                P.s11max = Math.Max(P.s11max, R.s11max)
                P.s11min = Math.Min(P.s11min, R.s11min)
                P.s22max = Math.Max(P.s22max, R.s22max)
                P.s22min = Math.Min(P.s22min, R.s22min)
                P.q1max = Math.Max(P.q1max, R.q1max)
                P.q1min = Math.Min(P.q1min, R.q1min)
                P.q2max = Math.Max(P.q2max, R.q2max)
                P.q2min = Math.Min(P.q2min, R.q2min)
                P.rMax = Math.Max(P.rMax, R.Recmax)
                P.rMin = Math.Min(P.rMin, R.Recmin)
            Next
        End Sub

        ''' <summary>
        ''' Same folding over the footing's ShellCoords. rMax and rMin keep their starting values.
        ''' </summary>
        Public Sub SetCriticalSummaryResults(ByRef P As PileCapCriticalResults, ByRef F As Footing)
            P = New PileCapCriticalResults
            For Each R In F.ShellCoords
                P.Dmax = Math.Max(P.Dmax, R.Dmax)
                P.Dxmax = Math.Max(P.Dxmax, R.Dxmax)
                P.Dxmin = Math.Min(P.Dxmin, R.Dxmin)
                P.Dymax = Math.Max(P.Dymax, R.Dymax)
                P.Dymin = Math.Min(P.Dymin, R.Dymin)
                P.Dzmax = Math.Max(P.Dzmax, R.Dzmax)
                P.Dzmin = Math.Min(P.Dzmin, R.Dzmin)
                P.m11max = Math.Max(P.m11max, R.m11max)
                P.m11min = Math.Min(P.m11min, R.m11min)
                P.m22max = Math.Max(P.m22max, R.m22max)
                P.m22min = Math.Min(P.m22min, R.m22min)
                P.s11max = Math.Max(P.s11max, R.s11max)
                P.s11min = Math.Min(P.s11min, R.s11min)
                P.s22max = Math.Max(P.s22max, R.s22max)
                P.s22min = Math.Min(P.s22min, R.s22min)
                P.q1max = Math.Max(P.q1max, R.q1max)
                P.q1min = Math.Min(P.q1min, R.q1min)
                P.q2max = Math.Max(P.q2max, R.q2max)
                P.q2min = Math.Min(P.q2min, R.q2min)

            Next
        End Sub

        ''' <summary>
        ''' A single coordinator is compared once against a new object, so each field becomes the
        ''' Max or Min of the coordinator value and the new object's starting value.
        ''' </summary>
        Public Sub SetCriticalSummaryResults(ByRef P As PileCapCriticalResults, ByRef Systematic As systematicFEMmodel3D)
            P = New PileCapCriticalResults
            With Systematic.ShellResultsCoordinator
                P.Dmax = Math.Max(P.Dmax, .Dmax)
                P.Dxmax = Math.Max(P.Dxmax, .Dxmax)
                P.Dxmin = Math.Min(P.Dxmin, .Dxmin)
                P.Dymax = Math.Max(P.Dymax, .Dymax)
                P.Dymin = Math.Min(P.Dymin, .Dymin)
                P.Dzmax = Math.Max(P.Dzmax, .Dzmax)
                P.Dzmin = Math.Min(P.Dzmin, .Dzmin)
                P.m11max = Math.Max(P.m11max, .m11max)
                P.m11min = Math.Min(P.m11min, .m11min)
                P.m22max = Math.Max(P.m22max, .m22max)
                P.m22min = Math.Min(P.m22min, .m22min)
                P.s11max = Math.Max(P.s11max, .s11max)
                P.s11min = Math.Min(P.s11min, .s11min)
                P.s22max = Math.Max(P.s22max, .s22max)
                P.s22min = Math.Min(P.s22min, .s22min)
                P.q1max = Math.Max(P.q1max, .q1max)
                P.q1min = Math.Min(P.q1min, .q1min)
                P.q2max = Math.Max(P.q2max, .q2max)
                P.q2min = Math.Min(P.q2min, .q2min)
            End With
        End Sub

    End Class
End Module
