' Fills the soil spring properties of a gravity wall at every wall node, for every stage, on both
' faces of the wall. Four passes run in order over the nodes: left J, left I, right J and right I.
' Each pass finds a probe point just outside the X limits that Find_RT_Xlimits_AtEL gives for R at
' the node's elevation. It builds an equivalent boring there from the first layer lines of the
' design section, finds the layer, and stores factored friction and cohesion, unit weights, e50,
' subgrade modulus, Ko, Kx and OCR. A last loop over the stages sets which springs are active and
' which are submerged, then lets the wall elements switch off springs above the current wall top.
' MyW, TempBoring and BaseBoring carry state from pass to pass, so the order of the passes
' matters.
Imports DeepEx


Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple


        ''' <summary>
        ''' MyW needs SpLJ, SpLI, SpRJ and SpRI entries for nodes 0 to MyW.Nd, each with a slot for
        ''' every stage from 0 to MyST.Count - 1. MySoils and Soils are both read with the same soil
        ''' index j, so the two lists must line up entry for entry. Every stage needs at least one
        ''' left and one right surface point.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsCustomLayerLines_GravityWall(ByVal MyB1 As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, _
         ByRef MySoils As List(Of MODsoils.Soil),
         ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode,
         ByRef DS As MOD_DesignSection.DesignSection,
         ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef R As MOD_RT_WALL.RT_Wall, ByRef Winst As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim AutoDefineUndrainedBehavior As Boolean



            Dim LI As Integer
            Dim i As Integer
            Dim j As Integer = 1
            Dim NLayers As Integer = MySoils.Count - 1
            Dim iLayerIndex As Integer, iLayerIndexest As Integer
            Dim iSurfL As Integer, iSurfR As Integer

            ' Despite its name, this is the last stage index, and every stage loop below runs up
            ' to it.
            Dim LeftLayers As Integer = MyST.Count - 1
            Dim TempBoring As MOD_BoringClass.Boring
            Dim BaseBoring As MOD_BoringClass.Boring


            ' BaseBoring is a new object filled from MyB1. The left J pass reads its layer 1 as
            ' fallback soil before the loop at 261 overwrites it, so that pass must stay ahead of
            ' the loop.
            BaseBoring = New MOD_BoringClass.Boring(False, False)
            Dim myBoring As MOD_BoringClass.Boring = MyB1
            Call myBoring.CopyTo(BaseBoring, False, False)


            Dim SoilCFactor As Double = 1.0
            Dim SoilSuFactor As Double = 1.0
            Dim SoilFrFactor As Double = 1.0
            Dim F As Double
            Dim k As Double, Cohesion As Double
            Dim ConvCohesion As Double = 1000
            Dim ConvSubgradeMod As Double = 144
            ' Dividing by ConvCohesion is the same as multiplying by ConvC. Cohesion, Su and both
            ' unit weights all go through this factor.
            ConvCohesion = 1 / DS.ProjectInfo.ConvC ' from tsf to kips/in2
            ' Only the spring stiffness k uses this. It becomes kReese * ConvC * ConvLD^2.
            ConvSubgradeMod = DS.ProjectInfo.ConvLD ^ 2 ' from tsf per ft to kips/in3
            Dim EL As Double
            j = 1
            'Trial Left Wall

            TempBoring = New MOD_BoringClass.Boring(False, False)
            Dim i2 As Integer


            Dim X As Double, X1 As Double, X2 As Double

            ' X1 is found again at each node's elevation, so a wall face that is sloped or stepped
            ' gives each node its own probe point.
            For LI = 0 To MyW.Nd

                Call Find_RT_Xlimits_AtEL(R, MyW.RES.EL(LI), X1, X2)
                ' Moving 0.01 left of the left limit puts the probe just outside the wall. The
                ' right passes add 0.01 to X2 for the same reason.
                X1 = X1 - 0.01
                If (LI >= 11) Then
                    LI = LI
                End If

                For i = 0 To LeftLayers

                    ' The boring and layer index are found for each stage, from that stage's
                    ' layer lines and ground.
                    Call DS.LayerLines(0).GenerateEquivalentBoringAtX(i, X1, DS, TempBoring, MySoils, P3)
                    ' The code treats a negative result as no layer found at this point for this
                    ' stage.
                    iLayerIndex = LayerAt_XYZ(X1, X1, MyW.RES.EL(LI), MyST(i), TempBoring, Winst, DS, False, MySoils, P3)
                    iLayerIndexest = iLayerIndex
                    ' In this pass, a failed lookup takes its soil from BaseBoring layer 1, the
                    ' boring filled from MyB1. LayerIndex and Ko still come from TempBoring layer
                    ' 1, so soil and Ko can come from different borings.
                    If iLayerIndex < 0 Then
                        j = BaseBoring.MyLayers(1).LayerIndx
                        iLayerIndexest = 1
                    Else
                        j = TempBoring.MyLayers(iLayerIndexest).LayerIndx
                    End If

                    ' InitialUndrained is written only for soil. For rock, this pass leaves the
                    ' slot as it was.
                    If (MySoils(j).SoilType = MODsoils.SoilAndRockType.Soil) Then
                        MyW.SpLJ(LI).InitialUndrained(i) = MySoils(j).IsUndrained
                    End If
                    MyW.SpLJ(LI).SoilIndex(i) = j
                    MyW.SpLJ(LI).LayerIndex(i) = iLayerIndexest

                    ' Resetting the factors for each stage stops a stage without a soil code from
                    ' picking up the factors of the stage before it.
                    SoilCFactor = 1
                    SoilSuFactor = 1
                    SoilFrFactor = 1
                    Cohesion = MySoils(j).c / ConvCohesion
                    ' The factors come from the global SoilCodes table at the stage's code index
                    ' and case, or from UserSoilCode1 case 0 when the stage uses multiple codes.
                    ' Otherwise they stay at 1. The friction factor divides the tangent of the
                    ' angle: FR 30 with F_Fr 1.25 gives atan(0.577 / 1.25) = atan(0.462), about
                    ' 0.433 rad or 24.8 degrees. The factored angle is read from Soils(j).
                    If (MyST(i).SoilCode_Use And (MySoils(j).UseInVariation) And (MyST(i).UseMultipleCodes = False)) Then
                        SoilSuFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_Su
                        SoilCFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_C
                        SoilFrFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_Fr
                        k = Math.Atan(Math.Tan(Soils(j).FR * Math.PI / 180) / SoilFrFactor)
                    ElseIf ((MySoils(j).UseInVariation) And (MyST(i).UseMultipleCodes)) Then
                        SoilSuFactor = UserSoilCode1.S(0).F_Su
                        SoilCFactor = UserSoilCode1.S(0).F_C
                        SoilFrFactor = UserSoilCode1.S(0).F_Fr
                        k = Math.Atan(Math.Tan(Soils(j).FR * Math.PI / 180) / SoilFrFactor)

                    Else
                        ' With no code, the angle is only converted to radians, so 30 degrees
                        ' becomes about 0.524.
                        k = MySoils(j).FR * Math.PI / 180
                        Cohesion = MySoils(j).c / ConvCohesion

                    End If

                    If (MySoils(j).SoilType = MODsoils.SoilAndRockType.Soil) Then
                        MyW.SpLJ(LI).SoilType(i) = MODsoils.SoilAndRockType.Soil

                        ' Only soil layers go through the undrained method. For Undrained_Vars,
                        ' drained soils keep the friction set above; cohesion takes the C factor.
                        Select Case MyST(i).UndrainedAnalysis
                            ' Alpha keeps the friction set above and divides the drained cohesion
                            ' c by the C factor.
                            Case DeepEx.UndrainedAnalysisMethod.Alpha


                                Cohesion = (Cohesion / SoilCFactor)

                            ' Phi_Equals_Zero takes strength from Su alone and ignores the C
                            ' factor. For example, Su 2.0 with F_Su 1.25 gives 1.6 before unit
                            ' conversion.
                            Case DeepEx.UndrainedAnalysisMethod.Phi_Equals_Zero
                                k = 0

                                Cohesion = (MySoils(j).Su / (SoilSuFactor * ConvCohesion))

                            Case DeepEx.UndrainedAnalysisMethod.Undrained_Vars
                                ' The soil's own IsUndrained flag chooses between the Su branch
                                ' and the drained branch.
                                If (MySoils(j).IsUndrained) Then
                                    Cohesion = MySoils(j).Su / (SoilSuFactor * ConvCohesion)
                                    k = 0
                                Else
                                    Cohesion = (Cohesion / SoilCFactor)
                                End If

                            ' This method takes its angle from FRu and divides the angle's tangent
                            ' by the Su factor, not by the friction factor. An undrained method
                            ' not listed here leaves k and the undivided cohesion as set above.
                            Case DeepEx.UndrainedAnalysisMethod.Drained_PLUS_Undrained_Vars
                                k = Math.Atan(Math.Tan(Soils(j).FRu * Math.PI / 180) / SoilSuFactor)
                                Cohesion = MySoils(j).Su / (SoilSuFactor * ConvCohesion)
                        End Select


                    Else
                        ' For rock and other non-soil layers, the C factor applies whatever the
                        ' undrained method is. SoilType(i) is not written for these layers.
                        Cohesion = (Cohesion / SoilCFactor)
                    End If
                    ' Fr is stored in radians, whichever branch set it.
                    MyW.SpLJ(LI).Fr(i) = k
                    MyW.SpLJ(LI).c(i) = Cohesion
                    MyW.SpLJ(LI).SoilIndex(i) = j
                    MyW.SpLJ(LI).gT(i) = MySoils(j).gt / ConvCohesion
                    MyW.SpLJ(LI).gD(i) = MySoils(j).gd / ConvCohesion
                    ' e50 is divided by 100, so 1 becomes 0.01.
                    MyW.SpLJ(LI).e50(i) = MySoils(j).e50 / 100.0
                    MyW.SpLJ(LI).k(i) = MySoils(j).kReese / ConvCohesion * ConvSubgradeMod
                    ' Ko is taken from the boring layer, not from the soil record. Two layers that
                    ' share a soil can therefore carry different Ko values.
                    MyW.SpLJ(LI).Ko(i) = TempBoring.MyLayers(iLayerIndexest).Ko
                    MyW.SpLJ(LI).Kx(i) = MySoils(j).Kz
                Next i

                ' OCR uses the boring's own elevation lookup, separate from LayerAt_XYZ. It fills
                ' only slot 0, from stage 0's boring, so OCR is the same for all stages. A failed
                ' lookup falls back to layer 1.
                Call DS.LayerLines(0).GenerateEquivalentBoringAtX(0, X1, DS, TempBoring, MySoils, P3)
                ' The stage loop has finished, so i is reused here as a layer index. This must
                ' stay after that loop.
                i = TempBoring.LayerIndexAtEL(MyW.RES.EL(LI))
                If i < 0 Then i = 1
                MyW.SpLJ(LI).OCR(0) = TempBoring.MyLayers(i).OCR
                ' j still holds the soil of the last stage at this node. fDM7 and nPoissonJ
                ' therefore come from that soil, not from the layer used for OCR.
                MyW.SpLJ(LI).fDM7 = MySoils(j).f
                MyW.nPoissonJ(LI) = MySoils(j).v
            Next LI

            'Trial Left Wall

            j = 1


            For LI = 0 To MyW.Nd

                Call Find_RT_Xlimits_AtEL(R, MyW.RES.EL(LI), X1, X2)
                X1 = X1 - 0.01

                For i = 0 To LeftLayers
                    Call DS.LayerLines(0).GenerateEquivalentBoringAtX(i, X1, DS, TempBoring, MySoils, P3)
                    iLayerIndex = LayerAt_XYZ(X1, X1, MyW.RES.EL(LI), MyST(i), TempBoring, Winst, DS, False, Soils, P3)
                    iLayerIndexest = iLayerIndex
                    ' A failed lookup is forced to layer 1, so Ko and the soil index both come
                    ' from TempBoring layer 1.
                    If iLayerIndexest < 0 Then iLayerIndexest = 1
                    j = TempBoring.MyLayers(iLayerIndexest).LayerIndx

                    MyW.SpLI(LI).SoilIndex(i) = j
                    MyW.SpLI(LI).LayerIndex(i) = iLayerIndexest
                    ' Rock gets InitialUndrained False written explicitly here.
                    If MySoils(j).SoilType <> MODsoils.SoilAndRockType.Soil Then
                        MyW.SpLI(LI).InitialUndrained(i) = False
                    Else
                        MyW.SpLI(LI).InitialUndrained(i) = MySoils(j).IsUndrained
                    End If

                    SoilCFactor = 1
                    SoilSuFactor = 1
                    SoilFrFactor = 1
                    Cohesion = MySoils(j).c / ConvCohesion



                    ' This factoring is the same as in the other three passes. A change to one
                    ' should be made in all four.
                    If (MyST(i).SoilCode_Use And (MySoils(j).UseInVariation) And (MyST(i).UseMultipleCodes = False)) Then
                        SoilSuFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_Su
                        SoilCFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_C
                        SoilFrFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_Fr
                        k = Math.Atan(Math.Tan(Soils(j).FR * Math.PI / 180) / SoilFrFactor)
                    ElseIf ((MySoils(j).UseInVariation) And (MyST(i).UseMultipleCodes)) Then
                        SoilSuFactor = UserSoilCode1.S(0).F_Su
                        SoilCFactor = UserSoilCode1.S(0).F_C
                        SoilFrFactor = UserSoilCode1.S(0).F_Fr
                        k = Math.Atan(Math.Tan(Soils(j).FR * Math.PI / 180) / SoilFrFactor)
                    Else
                        k = MySoils(j).FR * Math.PI / 180
                        Cohesion = MySoils(j).c / ConvCohesion
                    End If
                    If (MySoils(j).SoilType = MODsoils.SoilAndRockType.Soil) Then
                        MyW.SpLI(LI).SoilType(i) = MODsoils.SoilAndRockType.Soil
                        Select Case MyST(i).UndrainedAnalysis
                            Case DeepEx.UndrainedAnalysisMethod.Alpha


                                Cohesion = (Cohesion / SoilCFactor)


                            Case DeepEx.UndrainedAnalysisMethod.Phi_Equals_Zero
                                k = 0

                                Cohesion = (MySoils(j).Su / (ConvCohesion * SoilSuFactor))

                            Case DeepEx.UndrainedAnalysisMethod.Undrained_Vars
                                If (MySoils(j).IsUndrained) Then
                                    Cohesion = (MySoils(j).Su / (ConvCohesion * SoilSuFactor))
                                    k = 0
                                Else
                                    Cohesion = (Cohesion / SoilCFactor)
                                End If
                            Case DeepEx.UndrainedAnalysisMethod.Drained_PLUS_Undrained_Vars
                                k = Math.Atan(Math.Tan(Soils(j).FRu * Math.PI / 180) / SoilSuFactor)
                                Cohesion = (MySoils(j).Su / (SoilSuFactor * ConvCohesion))

                        End Select
                    Else
                        Cohesion = Cohesion / SoilCFactor
                    End If

                    MyW.SpLI(LI).Fr(i) = k
                    MyW.SpLI(LI).c(i) = Cohesion
                    MyW.SpLI(LI).SoilIndex(i) = j
                    MyW.SpLI(LI).gT(i) = MySoils(j).gt / ConvCohesion
                    MyW.SpLI(LI).gD(i) = MySoils(j).gd / ConvCohesion
                    MyW.SpLI(LI).e50(i) = MySoils(j).e50 / 100.0
                    MyW.SpLI(LI).k(i) = MySoils(j).kReese / ConvCohesion * ConvSubgradeMod
                    MyW.SpLI(LI).Ko(i) = TempBoring.MyLayers(iLayerIndexest).Ko
                    MyW.SpLI(LI).Kx(i) = MySoils(j).Kz
                Next i
                ' As in the left J pass, only OCR slot 0 is filled. This pass writes no Poisson
                ' value.
                Call DS.LayerLines(0).GenerateEquivalentBoringAtX(0, X1, DS, TempBoring, MySoils, P3)

                i = TempBoring.LayerIndexAtEL(MyW.RES.EL(LI))
                If i < 0 Then i = 1
                MyW.SpLI(LI).OCR(0) = TempBoring.MyLayers(i).OCR
                MyW.SpLI(LI).fDM7 = MySoils(j).f
                'end trial left
            Next LI

            ' BaseBoring is regenerated at the first right surface point of each stage, so the
            ' right-side passes fall back to right-side soil. The left passes used the boring
            ' taken from MyB1. Only its layer 1 soil is read, so it is kept per stage.
            Dim RightFallbackSoil(LeftLayers) As Integer
            ' The array has one slot per stage, 0 to LeftLayers. Each slot stores the MySoils
            ' index of layer 1 at that stage's first right surface point.
            For i = 0 To LeftLayers
                Call DS.LayerLines(0).GenerateEquivalentBoringAtX(i, MyST(i).SurfaceR(0).X, DS, BaseBoring, MySoils, P3)
                RightFallbackSoil(i) = BaseBoring.MyLayers(1).LayerIndx
            Next

            'Trial right wall

            j = 1


            ' The right J pass works like the left J pass, but its probe sits at the right limit
            ' plus 0.01 and it writes SpRJ.
            For LI = 0 To MyW.Nd

                ' Both limit outputs go into X2, so only the value left there at the end is used.
                Call Find_RT_Xlimits_AtEL(R, MyW.RES.EL(LI), X2, X2)
                X2 = X2 + 0.01

                For i = 0 To LeftLayers
                    Call DS.LayerLines(0).GenerateEquivalentBoringAtX(i, X2, DS, TempBoring, MySoils, P3)
                    iLayerIndex = LayerAt_XYZ(X2, X2, MyW.RES.EL(LI), MyST(i), TempBoring, Winst, DS, False, Soils, P3)
                    iLayerIndexest = iLayerIndex
                    If (iLayerIndexest < 0) Then iLayerIndexest = 1

                    ' The soil is chosen from the raw lookup result. A failed lookup uses the
                    ' right fallback soil, while Ko and LayerIndex still use TempBoring layer 1.
                    If iLayerIndex < 0 Then
                        j = RightFallbackSoil(i)
                    Else
                        j = TempBoring.MyLayers(iLayerIndexest).LayerIndx
                    End If
                    ' This also covers a boring layer that reports a negative soil index, which
                    ' would otherwise be used to index MySoils.
                    If j < 0 Then j = RightFallbackSoil(i)
                    If (MySoils(j).SoilType = MODsoils.SoilAndRockType.Soil) Then
                        MyW.SpRJ(LI).InitialUndrained(i) = MySoils(j).IsUndrained
                    End If
                    MyW.SpRJ(LI).SoilIndex(i) = j
                    MyW.SpRJ(LI).LayerIndex(i) = iLayerIndexest
                    SoilCFactor = 1
                    SoilSuFactor = 1
                    SoilFrFactor = 1
                    Cohesion = MySoils(j).c / ConvCohesion



                    ' The friction and cohesion rules match the left passes. Only the sides and
                    ' targets differ.
                    If (MyST(i).SoilCode_Use And (MySoils(j).UseInVariation) And (MyST(i).UseMultipleCodes = False)) Then
                        SoilSuFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_Su
                        SoilCFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_C
                        SoilFrFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_Fr
                        k = Math.Atan(Math.Tan(Soils(j).FR * Math.PI / 180) / SoilFrFactor)
                    ElseIf ((MySoils(j).UseInVariation) And (MyST(i).UseMultipleCodes)) Then
                        SoilSuFactor = UserSoilCode1.S(0).F_Su
                        SoilCFactor = UserSoilCode1.S(0).F_C
                        SoilFrFactor = UserSoilCode1.S(0).F_Fr
                        k = Math.Atan(Math.Tan(Soils(j).FR * Math.PI / 180) / SoilFrFactor)

                    Else
                        k = MySoils(j).FR * Math.PI / 180
                        Cohesion = MySoils(j).c / ConvCohesion
                    End If

                    If (MySoils(j).SoilType = MODsoils.SoilAndRockType.Soil) Then
                        MyW.SpRJ(LI).SoilType(i) = MODsoils.SoilAndRockType.Soil
                        Select Case MyST(i).UndrainedAnalysis
                            Case DeepEx.UndrainedAnalysisMethod.Alpha


                                Cohesion = (Cohesion / SoilCFactor)


                            Case DeepEx.UndrainedAnalysisMethod.Phi_Equals_Zero
                                k = 0
                                Cohesion = MySoils(j).Su / (SoilSuFactor * ConvCohesion)

                            Case DeepEx.UndrainedAnalysisMethod.Undrained_Vars
                                If (MySoils(j).IsUndrained) Then
                                    Cohesion = MySoils(j).Su / (SoilSuFactor * ConvCohesion)
                                    k = 0
                                Else
                                    Cohesion = (Cohesion / SoilCFactor)
                                End If
                            Case DeepEx.UndrainedAnalysisMethod.Drained_PLUS_Undrained_Vars
                                k = Math.Atan(Math.Tan(Soils(j).FRu * Math.PI / 180) / SoilSuFactor)
                                Cohesion = (MySoils(j).Su / (SoilSuFactor * ConvCohesion))
                        End Select
                    Else
                        Cohesion = (Cohesion / SoilCFactor)
                    End If
                    MyW.SpRJ(LI).Fr(i) = k
                    MyW.SpRJ(LI).c(i) = Cohesion
                    MyW.SpRJ(LI).SoilIndex(i) = j
                    MyW.SpRJ(LI).gT(i) = MySoils(j).gt / ConvCohesion
                    MyW.SpRJ(LI).gD(i) = MySoils(j).gd / ConvCohesion
                    MyW.SpRJ(LI).e50(i) = MySoils(j).e50 / 100.0
                    MyW.SpRJ(LI).k(i) = MySoils(j).kReese / ConvCohesion * ConvSubgradeMod
                    MyW.SpRJ(LI).Ko(i) = TempBoring.MyLayers(iLayerIndexest).Ko
                    MyW.SpRJ(LI).Kx(i) = MySoils(j).Kz
                Next i
                Call DS.LayerLines(0).GenerateEquivalentBoringAtX(0, X2, DS, TempBoring, MySoils, P3)
                i = TempBoring.LayerIndexAtEL(MyW.RES.EL(LI))
                If (i < 0) Then i = 1
                MyW.SpRJ(LI).OCR(0) = TempBoring.MyLayers(i).OCR
                MyW.SpRJ(LI).fDM7 = MySoils(j).f
                ' This replaces the nPoissonJ value written by the left J pass. The final value
                ' comes from the right side's last-stage soil.
                MyW.nPoissonJ(LI) = MySoils(j).v
            Next LI

            'Trial right wall

            j = 1
            For LI = 0 To MyW.Nd
                Call Find_RT_Xlimits_AtEL(R, MyW.RES.EL(LI), X2, X2)
                X2 = X2 + 0.01

                For i = 0 To LeftLayers
                    Call DS.LayerLines(0).GenerateEquivalentBoringAtX(i, X2, DS, TempBoring, MySoils, P3)
                    iLayerIndex = LayerAt_XYZ(X2, X2, MyW.RES.EL(LI), MyST(i), TempBoring, Winst, DS, False, Soils, P3)
                    iLayerIndexest = iLayerIndex
                    If iLayerIndexest < 0 Then iLayerIndexest = 1

                    If iLayerIndex < 0 Then
                        j = RightFallbackSoil(i)
                    Else
                        j = TempBoring.MyLayers(iLayerIndexest).LayerIndx
                    End If
                    MyW.SpRI(LI).SoilIndex(i) = j
                    MyW.SpRI(LI).LayerIndex(i) = iLayerIndexest
                    If MySoils(j).SoilType <> MODsoils.SoilAndRockType.Soil Then
                        MyW.SpRI(LI).InitialUndrained(i) = False
                    Else
                        MyW.SpRI(LI).InitialUndrained(i) = MySoils(j).IsUndrained
                    End If
                    SoilCFactor = 1
                    SoilSuFactor = 1
                    SoilFrFactor = 1
                    Cohesion = MySoils(j).c / ConvCohesion


                    If (MyST(i).SoilCode_Use And (MySoils(j).UseInVariation) And (MyST(i).UseMultipleCodes = False)) Then
                        SoilSuFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_Su
                        SoilCFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_C
                        SoilFrFactor = MOD_SoilCodes.SoilCodes(MyST(i).SoilCode_Index).S(MyST(i).SoilCode_Case).F_Fr
                        k = Math.Atan(Math.Tan(Soils(j).FR * Math.PI / 180) / SoilFrFactor)
                    ElseIf ((MySoils(j).UseInVariation) And (MyST(i).UseMultipleCodes)) Then
                        SoilSuFactor = UserSoilCode1.S(0).F_Su
                        SoilCFactor = UserSoilCode1.S(0).F_C
                        SoilFrFactor = UserSoilCode1.S(0).F_Fr
                        k = Math.Atan(Math.Tan(Soils(j).FR * Math.PI / 180) / SoilFrFactor)
                    Else
                        k = MySoils(j).FR * Math.PI / 180
                        Cohesion = MySoils(j).c / ConvCohesion

                    End If
                    If (MySoils(j).SoilType = MODsoils.SoilAndRockType.Soil) Then
                        ' This stores MySoils(j).SoilType, which in this branch is always Soil.
                        MyW.SpRI(LI).SoilType(i) = MySoils(j).SoilType
                        Select Case MyST(i).UndrainedAnalysis
                            Case DeepEx.UndrainedAnalysisMethod.Alpha


                                Cohesion = (Cohesion / SoilCFactor)


                            Case DeepEx.UndrainedAnalysisMethod.Phi_Equals_Zero
                                k = 0
                                Cohesion = MySoils(j).Su / (ConvCohesion * SoilSuFactor)

                            Case DeepEx.UndrainedAnalysisMethod.Undrained_Vars
                                If (MySoils(j).IsUndrained) Then
                                    Cohesion = MySoils(j).Su / (ConvCohesion * SoilSuFactor)
                                    k = 0
                                Else
                                    Cohesion = (Cohesion / SoilCFactor)
                                End If
                            Case DeepEx.UndrainedAnalysisMethod.Drained_PLUS_Undrained_Vars
                                k = Math.Atan(Math.Tan(Soils(j).FRu * Math.PI / 180) / SoilSuFactor)

                                Cohesion = (MySoils(j).Su / (SoilSuFactor * ConvCohesion))
                        End Select
                    Else
                        Cohesion = Cohesion / SoilCFactor
                    End If

                    MyW.SpRI(LI).Fr(i) = k
                    MyW.SpRI(LI).c(i) = Cohesion
                    MyW.SpRI(LI).SoilIndex(i) = j
                    MyW.SpRI(LI).gT(i) = MySoils(j).gt / ConvCohesion
                    MyW.SpRI(LI).gD(i) = MySoils(j).gd / ConvCohesion
                    MyW.SpRI(LI).e50(i) = MySoils(j).e50 / 100.0
                    MyW.SpRI(LI).k(i) = MySoils(j).kReese / ConvCohesion * ConvSubgradeMod

                    MyW.SpRI(LI).Ko(i) = TempBoring.MyLayers(iLayerIndexest).Ko
                    MyW.SpRI(LI).Kx(i) = MySoils(j).Kz
                Next i
                Call DS.LayerLines(0).GenerateEquivalentBoringAtX(0, X2, DS, TempBoring, MySoils, P3)
                i = TempBoring.LayerIndexAtEL(MyW.RES.EL(LI))
                If (i < 0) Then i = 1
                MyW.SpRI(LI).OCR(0) = TempBoring.MyLayers(i).OCR
                MyW.SpRI(LI).fDM7 = MySoils(j).f
                ' This is the only place nPoissonI is written.
                MyW.nPoissonI(LI) = MySoils(j).v
            Next LI

            'BETWEEN STRUCTS
            For i = 0 To LeftLayers

                ' Left activation is tested against the last point of the stage's left surface,
                ' and right activation against its first right point.
                iSurfL = MyST(i).SurfaceL.GetUpperBound(0)
                iSurfR = 0


                Dim WL As Double, WR As Double
                ' The left water level comes from Water.Z and the right from Water.Zexc.
                WL = MyST(i).Water.Z
                WR = MyST(i).Water.Zexc

                ' A custom water surface replaces both levels. It is read at MyW.RES.x for the
                ' left and at the first right surface X for the right.
                If MyST(i).Water.UseCustomSurface Then WL = MyST(i).Water.CustomSurface.Y_Surface(MyW.RES.x)
                If MyST(i).Water.UseCustomSurface Then WR = MyST(i).Water.CustomSurface.Y_Surface(MyST(i).SurfaceR(0).X)

                For LI = 0 To MyW.Nd

                    If CheckActivationsB Then
                        If MyW.RES.EL(LI) < MyST(i).SurfaceL(iSurfL).Y Then

                            MyW.SpLI(LI).IsActive(i) = True

                            MyW.SpLJ(LI).IsActive(i) = True

                        End If
                        If MyW.RES.EL(LI) > MyST(i).SurfaceL(iSurfL).Y Then

                            MyW.SpLI(LI).IsActive(i) = False

                            MyW.SpLJ(LI).IsActive(i) = False

                        End If
                        ' A node exactly at the surface gets only its J spring.
                        If MyW.RES.EL(LI) = MyST(i).SurfaceL(iSurfL).Y Then

                            MyW.SpLI(LI).IsActive(i) = False

                            MyW.SpLJ(LI).IsActive(i) = True

                        End If

                        If MyW.RES.EL(LI) < MyST(i).SurfaceR(iSurfR).Y Then

                            MyW.SpRI(LI).IsActive(i) = True

                            MyW.SpRJ(LI).IsActive(i) = True

                        End If
                        If MyW.RES.EL(LI) > MyST(i).SurfaceR(iSurfR).Y Then

                            MyW.SpRI(LI).IsActive(i) = False

                            MyW.SpRJ(LI).IsActive(i) = False

                        End If
                        If MyW.RES.EL(LI) = MyST(i).SurfaceR(iSurfR).Y Then

                            MyW.SpRI(LI).IsActive(i) = False

                            MyW.SpRJ(LI).IsActive(i) = True


                        End If
                    End If


                    'Now handle submersion
                    MyW.SpLI(LI).IsSubmerged(i) = False
                    ' Submersion is cleared first and then set only for nodes strictly below the
                    ' water. With WL 5, a node at 5 stays dry.
                    MyW.SpLJ(LI).IsSubmerged(i) = False

                    If MyW.RES.EL(LI) < WL Then
                        MyW.SpLI(LI).IsSubmerged(i) = True
                        MyW.SpLJ(LI).IsSubmerged(i) = True
                    End If


                    MyW.SpRI(LI).IsSubmerged(i) = False
                    MyW.SpRJ(LI).IsSubmerged(i) = False


                    ' The right side uses WR in the same way, with the same strict comparison.
                    If MyW.RES.EL(LI) < WR Then
                        MyW.SpRI(LI).IsSubmerged(i) = True
                        MyW.SpRJ(LI).IsSubmerged(i) = True
                    End If

                Next LI

                ' This runs after the flags are set for the stage, so it can switch springs off.
                ' Any exception is swallowed, and the stage keeps the flags set above.
                Try
                    If DS.WallElements IsNot Nothing Then
                        ' Windex selects the staging entry passed to the wall elements for this
                        ' stage.
                        DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(i, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))

                    End If
                Catch ex As Exception

                End Try

            Next i

        End Sub



    End Class

End Module
