Imports HelixPile.MOD_Helical
Imports HelixPile.MOD_PileStrFactors
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_ConcreteCode
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_TimberDesign
Imports HelixPile.MOD_Soils
Imports HelixPile.MOD_Materials


Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' returns ultimate structural capacity for axial compression given a non helical section [Modified To include timber piles]
        ''' </summary>
        ''' <param name="SP"></param>
        ''' <param name="NH"></param>
        ''' <param name="LoadType">1 for axial comp, 0 for axial tens, -1 for lateral loading</param>
        ''' <param name="P3"></param>
        ''' <param name="C"></param>
        ''' <param name="S"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AxialCapacityUltStructuralCodes(ByRef SP As Helical_Pile, ByRef NH As Object, ByRef LoadType As Integer, _
                                                        ByRef P3 As Project3D_Deep, ByRef C As ConcreteCode, ByRef S As Steel_Code, ByRef MyI As ProjectInformation,
                                                        ByRef TD As TimberDesignCode, ByRef OptUseFS As Boolean, ByRef FS As Double, Optional isnonprismatic As Boolean = False, Optional previoussectionid As Integer = Nothing, Optional percentage As Single = Nothing) As Double

            'analytically calculating structural capacity
            Dim MyRes As Double
            ' Section type 3 is handled as a steel section and type 4 as timber; any other value
            ' falls through to the concrete calculation.
            If NH.SectionType = 3 Then
                Dim SB As SteelBeam = NH.getSteelSection()
                ' Steel yield capacity is A times Fy times Ra, scaled by ConvFY; for example A =
                ' 0.01, Fy = 350 and Ra = 0.9 give 3.15 times ConvFY.
                MyRes = SB.A * SB.Fy * S.Ra * MyI.ConvFY

                ' Concrete infill is added only for steel type 0, and only for compression or
                ' tension; lateral loading (-1) keeps the bare steel value.
                If SB.Type = 0 And LoadType >= 0 Then
                    'steel beam filled with concrete
                    Dim CSEC As New ConcreteSection(1)
                    CSEC = NH.getConcreteSection
                    If CSEC.SteelSecHasConc = True Then
                        Dim OutConcArea, InConcArea, TotConcArea, FEc, FEs, FEy, Fc As Double

                        OutConcArea = CSEC.SteelSection_ExternalConcreteArea
                        InConcArea = CSEC.SteelSection_InternalConcreteArea
                        TotConcArea = OutConcArea + InConcArea

                        ' Design strengths come back through the FEc and FEs arguments, and only
                        ' FEc enters the infill term below.
                        C.ReturnDesignFyFc(CSEC.Fc, FEc, CSEC.Fy, FEs, False, ConcreteCode.SteelConcreteComponent.RebSteel)

                        ' Both the external and internal concrete areas count toward the infill
                        ' contribution.
                        MyRes += TotConcArea * FEc * MyI.ConvFY

                    End If

                End If

                ' The factor is applied only when the steel code is not in service mode. FS must
                ' be nonzero, because 1/0 in Double arithmetic gives infinity.
                If OptUseFS = True Then
                    If S.IsService = False Then
                        MyRes *= (1 / FS)
                    End If
                End If

            ElseIf NH.SectionType = 4 Then 'Timber Pile Capacity
                Dim Fc As Single = NH.getD(percentage, previoussectionid, isnonprismatic)
                Dim FEy As Single = NH.getAbearing(SP.PileTipIsPlugged(), percentage, previoussectionid, isnonprismatic)
                Dim TimberID As Integer = NH.TimberId
                Dim Lb As Single = 0 'can specify an unbraced length fo TIMBER PILES IN BUCKLING.....

                Dim CalcMP As New TimberPileSTRdesign
                Dim BeamLoad As New BeamLoad
                Dim BM As New Beam_Check
                Dim MyR As New MyXML_Result
                CalcMP.Analyze(MyR, Fc, FEy, Lb, BeamLoad, BM, MyI, MOD_3D_Project.Project3D.Timber(TimberID), TD, Fc, 0, Lb, True, False, False)
                ' Analyze writes its result into BM, so Pa is read only after the call and from
                ' the same instance that was passed in.
                MyRes = BM.Pa
                If OptUseFS = True Then
                    ' Timber checks the service flag of the timber code, not of the steel code.
                    If TD.IsService = False Then
                        MyRes *= (1 / FS)
                    End If
                End If

            Else
                'revert to Concrete Capacity using ACI or AS3600
                Dim CSEC As New ConcreteSection(1)
                CSEC = NH.getConcreteSection
                MyRes = AxialCapacityUltCSECWithPileSTRcode(SP, LoadType, C, S, MyI, CSEC, P3)
                ' Unlike the steel and timber branches, this branch does no service-mode check, so
                ' FS applies whenever OptUseFS is set.
                If OptUseFS = True Then
                    MyRes *= (1 / FS)
                End If

            End If

            'result assigned
            Return MyRes
        End Function
        ''' <summary>
        ''' returns ultimate structural capacity for Concrete section given a pile object [Modified to accept partial result calculation]
        ''' </summary>
        ''' <param name="SP"></param>
        ''' <param name="CSEC"></param>
        ''' <param name="LoadType">1 for axial comp, 0 for axial tension, -1 for lateral loading </param>
        ''' <param name="P3"></param>
        ''' <param name="C"></param>
        ''' <param name="S"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AxialCapacityUltCSECWithPileSTRcode(ByRef SP As Helical_Pile, ByRef LoadType As Integer,
                                                            ByRef C As ConcreteCode, ByRef S As Steel_Code, ByRef MyI As ProjectInformation,
                                                            ByRef CSEC As ConcreteSection, ByRef P3 As Project3D_Deep) As Double

            ' MyRes starts at zero, so every contribution below accumulates onto it.
            Dim MyRes As Double
            Dim PhiCFc, FEy, FEs As Double
            Dim Ast, Ac, Acore As Double
            Dim As3600_2018 As Boolean = False

            Ast = CSEC.ReturnTotalLongBarArea
            Ac = CSEC.ReturnNetConcreteArea(Ast, P3)
            If C.IsAS3600_2018() = True Then
                ' For AS3600-2018 the flag is set only for compression or tension, and it changes
                ' how ReturnDesignFyFc returns its design strengths.
                If LoadType >= 0 Then
                    As3600_2018 = True
                End If
            End If
            'give concrete cover area
            C.ReturnDesignFyFc(CSEC.Fc, PhiCFc, CSEC.Fy, FEs, False, ConcreteCode.SteelConcreteComponent.RebSteel, As3600_2018)
            ' A U S T R A L I A N    S T A N D A R D
            If C.IsAS3600_2018() Then
                ' Alpha1 scales the design concrete strength for every load type, including
                ' lateral.
                Dim Alfa1 = MOD_RCsolver_Calculations.RCsolver.AS3600_2018_ReturnAlpha1(CSEC.Fc, MyI)
                PhiCFc = PhiCFc * Alfa1
            End If
            '===========================================================================================================

            'returns ultimate concrete capacity
            If LoadType >= 0 Then
                Acore = CSEC.H ^ 2
                If CSEC.Type = ConcreteSection.Section_Type_Circular Then
                    Acore = Math.PI / 4 * CSEC.H ^ 2
                End If

                If SP.PileInstallMethod <> 0 Then
                    MyRes += PhiCFc * Ac * MyI.ConvFY
                Else
                    MyRes += PhiCFc * Ac * MyI.ConvFY
                End If
            End If

            'Contributions from other materials (steel): For now is possible to assign more than 1 section!
            Dim I As Integer, FEsSB, Asb As Double
            ' AndAlso keeps SteelBMS from being read when HasSteelBeams is False.
            If CSEC.HasSteelBeams = True AndAlso CSEC.SteelBMS.Count > 0 Then

                For I = 0 To CSEC.SteelBMS.Count - 1


                    ' Internal and external steel members both add Fy times Ra times A; for
                    ' example Fy = 250, Ra = 0.9 and A = 0.005 give 1.125 times ConvFY.
                    If CSEC.SteelBMS(I).IsInternal = False Then
                        FEsSB = CSEC.SteelBMS(I).BM.Fy * S.Ra
                        Asb = CSEC.SteelBMS(I).BM.A
                        MyRes += FEsSB * Asb * MyI.ConvFY
                    Else
                        FEy = CSEC.SteelBMS(I).BM.Fy * S.Ra
                        Asb = CSEC.SteelBMS(I).BM.A
                        MyRes += FEy * Asb * MyI.ConvFY
                    End If
                Next
            End If

            'contribution from reinforcent area
            If Ast > 0 Then
                Acore = CSEC.H ^ 2
                ' Reinforcement is added for every load type once any bar area exists.
                MyRes += FEs * Ast * MyI.ConvFY
            End If

            'prestressing forces [tension or compression]... always should be treated as action!
            'Instead use capacity of the Strand Tendon and Include a withdraw factor! so it can be checked for ultimate limite state too!
            If CSEC.PrestressType > 0 Then
                Dim TotalPrestressForce As Double = CSEC.returnTotalprestressForce

                ' For compression or tension the total prestress force is subtracted from
                ' capacity; other load types add strand tension capacity instead.
                If LoadType >= 0 Then
                    'substracting prestress force....

                    'KEEP THE TENSION ON THE FORCE RESULTANT INSTEAD OF VERIFYING CASE BY CASE...
                    MyRes -= TotalPrestressForce
                ElseIf SP.Type = 2 Then 'tension check

                    'adding Force on strands in tension...
                    If C.UsesGamma = False Then
                        ' Strand capacity is multiplied by Ft when the code does not use gamma
                        ' factors, and divided by gSteel when it does.
                        MyRes += CSEC.ReturnTotalprestressTensionCap() * C.Ft
                    Else
                        MyRes += CSEC.ReturnTotalprestressTensionCap() / C.gSteel
                    End If

                Else
                    'even in Tension, prestress hardens the concrete, thus reduces the capacity

                    If C.UsesGamma = False Then
                        'adding Force on strands in tension...
                        MyRes += CSEC.ReturnTotalprestressTensionCap() * C.Ft

                    Else
                        'adding Force on strands in tension...
                        MyRes += CSEC.ReturnTotalprestressTensionCap() / C.gSteel
                    End If
                    'Substracting prestress force....
                    MyRes -= TotalPrestressForce

                End If

            End If

            Return MyRes
        End Function


        'ORIGINAL CODE, following code is more complex but way more compatible with prestressing and others....
        Public Function AxialCapacityWithPileSTRcode_NH(ByRef SP As Helical_Pile, ByRef MyN As Integer, ByRef LoadType As Integer,
                                                        ByRef C As PileResistanceSTR,
                                                        ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result,
                                                        ByRef OptCalcOnStressPoints As Boolean, ByRef RES As HelicalPileResults,
                                                        ByRef HA As Helical_Analysis_Settings, ByRef P3 As Project3D_Deep) As Double
            ' This list gets one capacity per pile section, and the smallest one is returned.
            Dim N_Pmax As New List(Of Double)

            'loops each non helical section of the pile
            Dim Li, Lf As Double
            Dim I As Integer
            ' SP.Li is zero-based, so the loop counts from 1 and indexes with I - 1.
            For I = 1 To SP.Li.Count
                MyXML.Add_SimpleText("Allowable structural capacity for section " & I)
                MyXML.Add_SimpleText("Starting from Li=" & Math.Round(SP.Li(I - 1).Li, 3) & MyI.UnitL & " to Lf= " & Math.Round(SP.Li(I - 1).Lf, 3) & MyI.UnitL)

                ' The range is shrunk by 0.001 at each end so node lookup stays inside this
                ' section rather than on a boundary shared with its neighbours. For example, 2 to
                ' 5 becomes 2.001 to 4.999. A section shorter than 0.002 ends up with Li greater
                ' than Lf.
                Li = SP.Li(I - 1).Li + 0.001
                Lf = SP.Li(I - 1).Lf - 0.001

                'identifies the nonhelical sections
                If MOD_3D_Project.NonHelicalSections(SP.Li(I - 1).NonHelicalIndex).SectionType = 3 Then

                    Dim MyCSEC As ConcreteSection = MOD_3D_Project.NonHelicalSections(SP.Li(I - 1).NonHelicalIndex).getConcreteSection()
                    If MyCSEC.SteelSecHasConc Then
                        Dim C_concreteConfined As Boolean = False
                        Dim IndexI, IndexF As Integer
                        GetNodeIndexes(IndexI, IndexF, RES.StressPoints(MyN), Li, Lf)

                        Dim Apile, Acore As Double
                        Apile = MyCSEC.SteelSection_ExternalConcreteArea
                        Acore = MyCSEC.SteelSection_InternalConcreteArea
                        ' Rock confinement is judged only from the stress points between the two
                        ' node indexes.
                        C_concreteConfined = IsConfinedInRock(RES.StressPoints(MyN), IndexI, IndexF)
                        N_Pmax.Add(AxialCapacityWithPileSTRcodeSteel(SP, LoadType, C, MyI, MOD_3D_Project.NonHelicalSections(SP.Li(I - 1).NonHelicalIndex).getSteelSection, MOD_3D_Project.NonHelicalSections(SP.Li(I - 1).NonHelicalIndex).isInternal, MyXML, Acore, Apile, MyCSEC.Fc, C_concreteConfined))

                    Else
                        ' A steel section without concrete infill is checked without the area and
                        ' strength arguments.
                        N_Pmax.Add(AxialCapacityWithPileSTRcodeSteel(SP, LoadType, C, MyI, MOD_3D_Project.NonHelicalSections(SP.Li(I - 1).NonHelicalIndex).getSteelSection, MOD_3D_Project.NonHelicalSections(SP.Li(I - 1).NonHelicalIndex).isInternal, MyXML))

                    End If

                Else
                    Dim C_concreteConfined As Boolean = False
                    Dim IndexI, IndexF As Integer
                    GetNodeIndexes(IndexI, IndexF, RES.StressPoints(MyN), Li, Lf)
                    C_concreteConfined = IsConfinedInRock(RES.StressPoints(MyN), IndexI, IndexF)
                    ' Every non-steel section, timber included, goes through the concrete/timber
                    ' routine.
                    N_Pmax.Add(AxialCapacityWithPileSTRcodeConcTimb(P3, HA, SP, LoadType, C, MyI, MOD_3D_Project.NonHelicalSections(SP.Li(I - 1).NonHelicalIndex).getConcreteSection, MyXML, C_concreteConfined, 0))

                End If

            Next



            'only if advanced/custom analysis option is flagged, these section performs those calculations on top of stress nodes
            'it calculates the effective stress in the structural section but verifies bearing against top element strains.
            'overrides previous defined pmax
            If OptCalcOnStressPoints = True Then
                ' This can replace the per-section capacities computed above.
                CalculatePcapOnStressPoints(RES.StressPoints(MyN), N_Pmax, LoadType, C, MyI, MyXML, SP, HA, P3)
            End If

            'getting the minimum capacity against yielding or Buckling

            Dim MyRes As Double
            ' At least one entry is needed here; an empty list throws.
            MyRes = N_Pmax(0)
            For I = 2 To N_Pmax.Count
                MyRes = Math.Min(MyRes, N_Pmax(I - 1))
            Next
            Return MyRes

        End Function

    End Class


End Module
