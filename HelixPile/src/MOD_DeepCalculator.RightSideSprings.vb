' Fills the right-side spring records SpRI and SpRJ of a WallResults, one entry per wall node i
' and stage MyN, with friction, cohesion, unit weights, stiffness and related values taken from
' the boring layer each node lies in, and it feeds SPT and CPT records into per-stage spring
' strength routines. SetRightSideSprings picks a layer for each node, factors strength by the
' stage's soil code or a user code, switches clays to Su according to UndrainedAnalysis, and hands
' rock layers to a Hoek-Brown converter. The SPT and CPT entry points clamp the chosen log index
' to the list length and write it back to DS. They then loop stages 0 through GetNumberOfStages,
' passing either the shared user code or a per-stage code from Return_TempUserCode.
' SetUp_SoilSpringStrengthsSPT then works only on the springs that are active in the given stage.
Imports HelixPile.MOD_WallBaseClass
Imports System.Windows.Forms.DataVisualization.Charting
Imports HelixPile.MOD_SoilSpringDeepEX
Imports DeepExCloud
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_ImportCPT
Imports It = HelixPile.MOD_ULSbaseClass.MOD_IntegratorType
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_StageClass
Imports HelixPile.MODsoils
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_Soil_Equations
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_SPT
Imports HelixPile.MOD_SuProfile
Imports DeepExLinkCsharp.MOD_SOE

Partial Module MOD_DeepCalculator

#Region "Sets up springs"

#Region "Reservoir test setups"
    ''' <summary>
    ''' Writes stage MyN's right-side spring values for every node 0 to MyW.Nd. With one layer, SpRI
    ''' and SpRJ get identical values in a single pass. With several layers, SpRJ is filled in one
    ''' pass and SpRI in a second. The two passes differ only in how a node lying exactly on a layer
    ''' top is assigned, so the two sides can get different soils at a boundary. When Nlayers is 0
    ''' or negative, neither case matches and nothing is written.
    ''' </summary>
    Public Sub SetRightSideSprings(ByRef MyB As Boring,
                                   ByRef MyN As Integer,
                                   ByRef MyW As WallResults,
                                   ByRef MySoils As List(Of Soil),
                                   ByRef MyST As List(Of Stage),
                                   ByRef UserSoilCode1 As General_SoilCode,
                                   ByRef DS As DesignSection,
                                   ByRef Soils As List(Of Soil),
                                   ByRef SUPROFS As List(Of SuProfile))
        Dim Nsp As Integer = MyB.Nlayers
        Dim LayerCounter1 As Integer = 1, i As Integer
        Dim fCu, fCoh, CurrentNPHI, fKpC, CurrentCoh As Double
        Dim DrainedUsingSuProfile, UndrainedUsingSuProfile As Boolean
        Dim DrainedUsingSuProfileJ As Boolean
        ' Dividing by LA multiplies by ConvC. With ConvC = 2, LA = 0.5, so c = 10 is stored as 20.
        ' LD is ConvLD squared and only scales the kReese stiffness.
        Dim LA As Double = 1.0 / DS.ProjectInfo.ConvC
        Dim LD As Double = (DS.ProjectInfo.ConvLD) ^ 2

        ' Su profile adjustment is possible only when the design section carries Su profile tags.
        ' Otherwise this flag keeps its default False and AdjustForSoilSpringSuProfiles is never
        ' called.
        If DS.SuProfileTags.Count > 0 Then
            UndrainedUsingSuProfile = True
        End If

        Select Case Nsp
            Case 1

                ' Any exception in the single-layer loop is shown in a message box titled
                ' lstr(5281), and the nodes after the failing one keep their previous values. The
                ' multi-layer branch has no such handler.
                Try
                    For i = 0 To MyW.Nd
                        ' With one layer, LayerCounter1 stays 1, so every node takes MyLayers(1)
                        ' and LayerIndex is fixed at 1.
                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(LayerCounter1).LayerIndx
                        MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(LayerCounter1).LayerIndx
                        MyW.SpRI(i).LayerIndex(MyN) = 1
                        MyW.SpRJ(i).LayerIndex(MyN) = 1

                        ' InitialUndrained copies the soil's IsUndrained flag only for clays
                        ' (SoilType 1). Every other soil type starts drained.
                        If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).SoilType = 1 Then
                            MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).IsUndrained
                            MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).IsUndrained
                        Else
                            MyW.SpRI(i).InitialUndrained(MyN) = False
                            MyW.SpRJ(i).InitialUndrained(MyN) = False
                        End If

                        ' The factors are reset to 1 for each node, so when no soil code applies
                        ' the later divisions by fCoh leave the values unchanged.
                        fCu = 1.0
                        fKpC = 1.0
                        fCoh = 1.0
                        CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).c / LA

                        ' The first branch applies when the stage uses one soil code and the soil
                        ' takes part in variation: it takes factors from the chosen code case. The
                        ' second branch applies with multiple codes, using case 0 of
                        ' UserSoilCode1. Friction is factored on its tangent. For example, FR =
                        ' 30° and fKpC = 1.25 give tan 30° / 1.25 = 0.462, which is about 24.8°
                        ' (0.433 rad). The factored branches read FR from Soils, while the
                        ' unfactored branch reads MySoils.
                        If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = False Then
                            fCu = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                            fCoh = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                            fKpC = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                            CurrentNPHI = Math.Atan(Math.Tan(Soils(MyB.MyLayers(LayerCounter1).LayerIndx).FR * Math.PI / 180) / fKpC)
                        ElseIf MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                            fCu = UserSoilCode1.S(0).F_Su
                            fCoh = UserSoilCode1.S(0).F_C
                            fKpC = UserSoilCode1.S(0).F_Fr
                            CurrentNPHI = Math.Atan(Math.Tan(Soils(MyB.MyLayers(LayerCounter1).LayerIndx).FR * Math.PI / 180) / fKpC)
                        Else
                            ' Friction is stored in radians throughout. Here fCoh stays 1, so
                            ' cohesion remains c / LA.
                            CurrentNPHI = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).FR * Math.PI / 180
                            CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).c / LA
                        End If

                        If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).SoilType = 1 Then

                            MyW.SpRI(i).SoilType(MyN) = 1
                            MyW.SpRJ(i).SoilType(MyN) = 1

                            ' Only clays (SoilType 1) go through this switch. Case 0 factors the
                            ' drained cohesion, cases 1 and 3 use Su for every clay, and case 2
                            ' uses Su only for layers flagged IsUndrained and factors the drained
                            ' cohesion of the others. For any other value the cohesion stays c / LA
                            ' without fCoh.
                            Select Case MyST(MyN).UndrainedAnalysis
                                Case 0
                                    CurrentCoh = CurrentCoh / fCoh

                                ' Su becomes the cohesion and friction is set to zero. For
                                ' example, Su = 50, LA = 0.5 and fCu = 1.25 give 50 / 0.625 = 80.
                                Case 1
                                    CurrentNPHI = 0
                                    CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Su / (LA * fCu)
                                    ' Only cases 1 and 2 raise this flag, so a case 3 clay never
                                    ' reaches the Su profile adjustment below.
                                    DrainedUsingSuProfile = True

                                Case 2
                                    If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).IsUndrained = True Then
                                        CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Su / (LA * fCu)
                                        CurrentNPHI = 0
                                        DrainedUsingSuProfile = True
                                    Else
                                        CurrentCoh = CurrentCoh / fCoh
                                    End If

                                Case 3
                                    ' Friction comes from FRu rather than FR and is factored by
                                    ' fCu, not fKpC, while cohesion still comes from Su.
                                    CurrentNPHI = Math.Atan(Math.Tan(Soils(MyB.MyLayers(LayerCounter1).LayerIndx).FRu * Math.PI / 180) / fCu)
                                    CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Su / (fCu * LA)
                            End Select

                        Else
                            ' Non-clay soils always have their cohesion divided by fCoh, whichever
                            ' code branch was taken.
                            CurrentCoh = CurrentCoh / fCoh
                        End If

                        ' This runs after all factoring, with rock layers (SoilType 5) whose
                        ' RockStrengthModel is above 0. It receives the node's stage vertical
                        ' stress SvR(i, MyN) and fCu, and whatever CurrentNPHI and CurrentCoh hold
                        ' afterwards is what gets stored.
                        If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).SoilType = 5 Then
                            If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).RockStrengthModel > 0 Then
                                MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(LayerCounter1).LayerIndx), MyW.SvR(i, MyN), fCu, CurrentNPHI, CurrentCoh)
                            End If
                        End If

                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(LayerCounter1).LayerIndx
                        ' SpRJ's friction and cohesion are written here, before any Su profile
                        ' adjustment, and are not copied again later.
                        MyW.SpRJ(i).Fr(MyN) = CurrentNPHI
                        MyW.SpRJ(i).c(MyN) = CurrentCoh
                        MyW.SpRI(i).Fr(MyN) = CurrentNPHI
                        MyW.SpRI(i).c(MyN) = CurrentCoh
                        MyW.SpRI(i).Bond(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).BondConcreteWalls
                        MyW.SpRJ(i).Bond(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).BondConcreteWalls
                        MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).gt / LA
                        MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).gd / LA
                        ' e50 is stored as a hundredth of the input, so 1 becomes 0.01.
                        MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).e50 / 100
                        ' Stiffness is kReese times ConvC times ConvLD squared. With ConvC = 2 and
                        ' ConvLD = 3, kReese = 5 becomes 5 / 0.5 * 9 = 90.
                        MyW.SpRI(i).k(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).kReese / LA * LD
                        ' OCR is written to slot 0 whatever the stage, so the last stage set up
                        ' leaves its value there.
                        MyW.SpRI(i).OCR(0) = MyB.MyLayers(LayerCounter1).OCR
                        MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(LayerCounter1).Ko
                        ' Only SpRI is adjusted in this branch. The copies to SpRJ below cover gT,
                        ' gD, e50, k and Ko, so SpRJ picks up any change to those, but its Fr and
                        ' c keep the values written above.
                        If UndrainedUsingSuProfile = True Then
                            If DrainedUsingSuProfile = True Then
                                AdjustForSoilSpringSuProfiles(MyW.SpRI(i), MySoils(MyB.MyLayers(LayerCounter1).LayerIndx),
                                                              MyB.MyLayers(LayerCounter1).LayerIndx, MyN, MyB, DS,
                                                              MyW.RES.EL(i), SUPROFS, fCu)
                            End If
                        End If
                        MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(LayerCounter1).LayerIndx
                        MyW.SpRJ(i).gT(MyN) = MyW.SpRI(i).gT(MyN)
                        MyW.SpRJ(i).gD(MyN) = MyW.SpRI(i).gD(MyN)
                        MyW.SpRJ(i).e50(MyN) = MyW.SpRI(i).e50(MyN)
                        MyW.SpRJ(i).k(MyN) = MyW.SpRI(i).k(MyN)
                        MyW.SpRJ(i).OCR(0) = MyB.MyLayers(LayerCounter1).OCR
                        MyW.SpRJ(i).Ko(MyN) = MyW.SpRI(i).Ko(MyN)

                        MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Kz
                        MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Kz

                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(LayerCounter1).LayerIndx
                        ' Poisson's ratio is kept per node on WallResults rather than per stage,
                        ' so each stage call overwrites it.
                        MyW.nPoissonI(i) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).v
                        MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).v

                        MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).f
                        MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).f

                    Next i
                Catch ex As Exception
                    MsgBox(ex.ToString, , lstr(5281))
                End Try
            Case Is > 1
                LayerCounter1 = 1
                ' MyLayers is 1-based and walked from the top. The pointer moves down past every
                ' layer top the node lies below and never moves back, so this relies on RES.EL
                ' falling as i grows.
                For i = 0 To MyW.Nd
                    ' The <= test moves a node lying exactly on a layer top into the lower layer.
                    ' For example, if layer 2's top is EL -5, a node at -5 gets layer 2 for SpRJ.
                    Do While LayerCounter1 + 1 <= Nsp AndAlso MyW.RES.EL(i) <= MyB.MyLayers(LayerCounter1 + 1).EL
                        LayerCounter1 = LayerCounter1 + 1
                    Loop
                    ' The loop condition already stops at Nsp; the clamp keeps the index within
                    ' 1..Nsp in any case.
                    LayerCounter1 = Math.Min(LayerCounter1, Nsp)

                    ' In this pass InitialUndrained is set only for clays. Non-clay nodes keep
                    ' whatever SpRJ held before, unlike the SpRI pass, which writes False for
                    ' them.
                    If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).SoilType = 1 Then
                        MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).IsUndrained
                    End If

                    MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(LayerCounter1).LayerIndx
                    MyW.SpRJ(i).LayerIndex(MyN) = LayerCounter1
                    ' The flag is reset per node, so a Su clay higher up cannot pull a lower
                    ' drained or non-clay node into the Su profile adjustment.
                    DrainedUsingSuProfileJ = False

                    fCu = 1.0
                    fKpC = 1.0
                    fCoh = 1.0
                    CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).c / LA

                    If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = False Then
                        fCu = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                        fCoh = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                        fKpC = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                        CurrentNPHI = Math.Atan(Math.Tan(Soils(MyB.MyLayers(LayerCounter1).LayerIndx).FR * Math.PI / 180) / fKpC)
                    ElseIf MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                        fCu = UserSoilCode1.S(0).F_Su
                        fCoh = UserSoilCode1.S(0).F_C
                        fKpC = UserSoilCode1.S(0).F_Fr
                        CurrentNPHI = Math.Atan(Math.Tan(Soils(MyB.MyLayers(LayerCounter1).LayerIndx).FR * Math.PI / 180) / fKpC)
                    Else
                        CurrentNPHI = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).FR * Math.PI / 180
                        CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).c / LA
                    End If
                    If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).SoilType = 1 Then
                        MyW.SpRJ(i).SoilType(MyN) = 1
                        Select Case MyST(MyN).UndrainedAnalysis
                            Case 0
                                CurrentCoh = CurrentCoh / fCoh

                            Case 1
                                CurrentNPHI = 0
                                ' This is the same Su scaling as in the single-layer branch; fCu *
                                ' LA and LA * fCu are equal.
                                CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Su / (fCu * LA)
                                DrainedUsingSuProfileJ = True

                            Case 2
                                If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).IsUndrained = True Then
                                    CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Su / (fCu * LA)
                                    CurrentNPHI = 0
                                    DrainedUsingSuProfileJ = True
                                Else
                                    CurrentCoh = CurrentCoh / fCoh
                                End If

                            Case 3
                                CurrentNPHI = Math.Atan(Math.Tan(Soils(MyB.MyLayers(LayerCounter1).LayerIndx).FRu * Math.PI / 180) / fCu)
                                CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Su / (fCu * LA)
                        End Select

                    Else
                        CurrentCoh = CurrentCoh / fCoh
                    End If

                    If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).SoilType = 5 Then
                        If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).RockStrengthModel > 0 Then
                            MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(LayerCounter1).LayerIndx), MyW.SvR(i, MyN), fCu, CurrentNPHI, CurrentCoh)
                        End If
                    End If

                    ' This pass writes only SpRJ and nPoissonJ. SpRI and nPoissonI are filled by
                    ' the second pass.
                    MyW.SpRJ(i).Fr(MyN) = CurrentNPHI
                    MyW.SpRJ(i).c(MyN) = CurrentCoh
                    MyW.SpRJ(i).Bond(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).BondConcreteWalls
                    MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(LayerCounter1).LayerIndx
                    MyW.SpRJ(i).gT(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).gt / LA
                    MyW.SpRJ(i).gD(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).gd / LA
                    MyW.SpRJ(i).e50(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).e50 / 100
                    MyW.SpRJ(i).k(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).kReese / LA * LD
                    MyW.SpRJ(i).OCR(0) = MyB.MyLayers(LayerCounter1).OCR
                    MyW.SpRJ(i).Ko(MyN) = MyB.MyLayers(LayerCounter1).Ko

                    MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).f
                    MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Kz
                    MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).v
                    ' The adjustment runs after every SpRJ value for the node is set, so it sees
                    ' this node's final friction, cohesion and unit weights.
                    If UndrainedUsingSuProfile = True Then
                        If DrainedUsingSuProfileJ = True Then
                            AdjustForSoilSpringSuProfiles(MyW.SpRJ(i),
                                                          MySoils(MyB.MyLayers(LayerCounter1).LayerIndx),
                                                          MyB.MyLayers(LayerCounter1).LayerIndx,
                                                          MyN, MyB, DS, MyW.RES.EL(i), SUPROFS, fCu)
                        End If
                    End If
                Next i
                ' The pointer restarts at the top for the SpRI pass.
                LayerCounter1 = 1
                For i = 0 To MyW.Nd
                    ' The strict < keeps a node lying exactly on a layer top in the upper layer.
                    ' Using the example above, the node at -5 stays in layer 1 for SpRI while SpRJ
                    ' has layer 2.
                    Do While LayerCounter1 + 1 <= Nsp AndAlso MyW.RES.EL(i) < MyB.MyLayers(LayerCounter1 + 1).EL
                        LayerCounter1 = LayerCounter1 + 1
                    Loop

                    LayerCounter1 = Math.Min(LayerCounter1, Nsp)

                    MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(LayerCounter1).LayerIndx
                    MyW.SpRI(i).LayerIndex(MyN) = LayerCounter1
                    ' The flag is reset per node for the same reason as DrainedUsingSuProfileJ in
                    ' the first pass.
                    DrainedUsingSuProfile = False
                    If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).SoilType = 1 Then
                        MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).IsUndrained
                    Else
                        ' Here non-clays are explicitly marked drained, so SpRI never keeps a
                        ' stale undrained flag from an earlier call.
                        MyW.SpRI(i).InitialUndrained(MyN) = False
                    End If

                    fCu = 1.0
                    fKpC = 1.0
                    fCoh = 1.0
                    CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).c / LA

                    If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = False Then
                        fCu = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                        fCoh = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                        fKpC = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                        CurrentNPHI = Math.Atan(Math.Tan(Soils(MyB.MyLayers(LayerCounter1).LayerIndx).FR * Math.PI / 180) / fKpC)
                    ElseIf MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                        fCu = UserSoilCode1.S(0).F_Su
                        fCoh = UserSoilCode1.S(0).F_C
                        fKpC = UserSoilCode1.S(0).F_Fr
                        CurrentNPHI = Math.Atan(Math.Tan(Soils(MyB.MyLayers(LayerCounter1).LayerIndx).FR * Math.PI / 180) / fKpC)
                    Else
                        CurrentNPHI = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).FR * Math.PI / 180
                        CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).c / LA
                    End If

                    If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).SoilType = 1 Then
                        MyW.SpRI(i).SoilType(MyN) = 1
                        Select Case MyST(MyN).UndrainedAnalysis
                            Case 0
                                CurrentCoh = CurrentCoh / fCoh

                            Case 1
                                CurrentNPHI = 0
                                CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Su / (LA * fCu)
                                DrainedUsingSuProfile = True

                            Case 2
                                If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).IsUndrained = True Then
                                    CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Su / (LA * fCu)
                                    CurrentNPHI = 0
                                    DrainedUsingSuProfile = True
                                Else
                                    CurrentCoh = CurrentCoh / fCoh
                                End If

                            Case 3
                                CurrentNPHI = Math.Atan(Math.Tan(Soils(MyB.MyLayers(LayerCounter1).LayerIndx).FRu * Math.PI / 180) / fCu)
                                CurrentCoh = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Su / (fCu * LA)
                        End Select

                    Else
                        CurrentCoh = CurrentCoh / fCoh
                    End If

                    If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).SoilType = 5 Then
                        If MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).RockStrengthModel > 0 Then
                            MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(LayerCounter1).LayerIndx), MyW.SvR(i, MyN), fCu, CurrentNPHI, CurrentCoh)
                        End If
                    End If

                    MyW.SpRI(i).Fr(MyN) = CurrentNPHI
                    MyW.SpRI(i).c(MyN) = CurrentCoh
                    MyW.SpRI(i).Bond(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).BondConcreteWalls
                    MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(LayerCounter1).LayerIndx
                    MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).gt / LA
                    MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).gd / LA
                    MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).e50 / 100
                    MyW.SpRI(i).k(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).kReese / LA * LD
                    MyW.SpRI(i).OCR(0) = MyB.MyLayers(LayerCounter1).OCR
                    MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(LayerCounter1).Ko
                    MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).f
                    MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).Kz
                    MyW.nPoissonI(i) = MySoils(MyB.MyLayers(LayerCounter1).LayerIndx).v
                    ' The Su profile adjustment applies to SpRI only after all of its values are
                    ' written, mirroring the SpRJ pass.
                    If UndrainedUsingSuProfile = True Then
                        If DrainedUsingSuProfile = True Then
                            AdjustForSoilSpringSuProfiles(MyW.SpRI(i),
                                                          MySoils(MyB.MyLayers(LayerCounter1).LayerIndx),
                                                          MyB.MyLayers(LayerCounter1).LayerIndx, MyN,
                                                          MyB, DS, MyW.RES.EL(i), SUPROFS, fCu)
                        End If
                    End If
                Next i
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' This overload accepts a list of SPT records. It exits without changes when there is no list,
    ''' no records, a negative index or no equations. An index past the end is clamped to the last
    ''' record and written back to DS, so with 3 records an SPTindex of 7 becomes 2.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsSPT_DS(ByRef MyW As WallResults,
                                               ByRef SL_EQ As Soil_Equations,
                                               ByRef IsRad As Boolean,
                                               ByRef MyI As ProjectInformation,
                                               ByRef DS As DesignSection,
                                               ByRef UserSoilCode1 As General_SoilCode,
                                               ByRef MySPT As List(Of SPT_Record))

        If MySPT Is Nothing OrElse MySPT.Count = 0 OrElse DS.SPTindex < 0 OrElse SL_EQ Is Nothing Then Exit Sub
        DS.SPTindex = Math.Min(DS.SPTindex, MySPT.Count - 1)
        SetUp_SoilSpringStrengthsSPT_DS(MyW, SL_EQ, IsRad, MyI, DS, UserSoilCode1, MySPT(DS.SPTindex))

    End Sub


    ''' <summary>
    ''' The first stage's UseMultipleCodes setting decides for every stage. When it is set, all
    ''' stages share UserSoilCode1. Otherwise one General_SoilCode is refilled by
    ''' Return_TempUserCode for each stage N before use. The stage loop is inclusive of
    ''' GetNumberOfStages.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsSPT_DS(ByRef MyW As WallResults,
                                               ByRef SL_EQ As Soil_Equations,
                                               ByRef IsRad As Boolean,
                                               ByRef MyI As ProjectInformation,
                                               ByRef DS As DesignSection,
                                               ByRef UserSoilCode1 As General_SoilCode,
                                               ByRef MySPT As SPT_Record)

        Dim tempUserCode As New General_SoilCode(0)

        If DS.Staging(0).S(0).UseMultipleCodes = True Then
            For N As Integer = 0 To DS.GetNumberOfStages
                SetUp_SoilSpringStrengthsSPT(MyW, MySPT, SL_EQ, IsRad, MyI, UserSoilCode1, N)
            Next
        Else
            For N As Integer = 0 To DS.GetNumberOfStages
                DS.Return_TempUserCode(N, 0, tempUserCode)
                SetUp_SoilSpringStrengthsSPT(MyW, MySPT, SL_EQ, IsRad, MyI, tempUserCode, N)
            Next
        End If
    End Sub

    ''' <summary>
    ''' This method takes the whole CPT list along with the borings and soils, unlike the SPT path,
    ''' which picks a single record here.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsCPT_DS(ByRef MyW As WallResults,
                                               ByRef SL_EQ As Soil_Equations,
                                               ByRef IsRad As Boolean,
                                               ByRef MyI As ProjectInformation,
                                               ByRef DS As DesignSection,
                                               ByRef UserSoilCode1 As General_SoilCode,
                                               ByRef MyCPT As List(Of CPTlog),
                                               ByRef MySoils As List(Of Soil),
                                               ByRef Borings As List(Of Boring))

        ' Returns when there are no logs, no index is chosen, there are no equations, or
        ' CPT_AnalysisMode is 0. Mode 0 switches CPT springs off.
        If MyCPT Is Nothing OrElse MyCPT.Count = 0 OrElse DS.CPTindex < 0 OrElse SL_EQ Is Nothing OrElse
           SL_EQ.CPT_AnalysisMode = 0 Then Exit Sub

        ' The clamped index is written back to DS, and the list itself is passed on, so the
        ' downstream routine reads the selected log through DS.CPTindex.
        DS.CPTindex = Math.Min(DS.CPTindex, MyCPT.Count - 1)

        SetUp_SoilSpringStrengthsCPT_DS2(MyW, SL_EQ, IsRad, MyI, DS, UserSoilCode1, MyCPT, MySoils, Borings)

    End Sub


    ''' <summary>
    ''' The code choice works as in the SPT version: Staging(0).S(0).UseMultipleCodes selects either
    ''' the shared UserSoilCode1 or a per-stage temporary code. Each call also receives stage N's
    ''' record DS.Staging(0).S(N).
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsCPT_DS2(ByRef MyW As WallResults,
                                                ByRef SL_EQ As Soil_Equations,
                                                ByRef IsRad As Boolean,
                                                ByRef MyI As ProjectInformation,
                                                ByRef DS As DesignSection,
                                                ByRef UserSoilCode1 As General_SoilCode,
                                                ByRef MyCPT As List(Of CPTlog),
                                                ByRef MySoils As List(Of Soil),
                                                ByRef Borings As List(Of Boring))

        Dim tempUserCode As New General_SoilCode(0)

        If DS.Staging(0).S(0).UseMultipleCodes = True Then
            For N As Integer = 0 To DS.GetNumberOfStages
                Setup_SoilSpringStrengthsCPT(MyW, SL_EQ, IsRad, MyI, DS, UserSoilCode1, MyCPT, N, MySoils, DS.Staging(0).S(N), Borings)
            Next
        Else
            For N As Integer = 0 To DS.GetNumberOfStages
                DS.Return_TempUserCode(N, 0, tempUserCode)
                Setup_SoilSpringStrengthsCPT(MyW, SL_EQ, IsRad, MyI, DS, tempUserCode, MyCPT, N, MySoils, DS.Staging(0).S(N), Borings)
            Next
        End If
    End Sub


#Region "Setup Springs"

    ''' <summary>
    ''' This visits every node up to the upper bound of RES.EL and updates each of the four spring
    ''' records only if it is active in stage MyN. Left springs receive vertical stresses from SvL
    ''' and right springs from SvR. Each call is passed both column 0 and the stage column MyN of
    ''' that stress array.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsSPT(ByRef MyW As WallResults,
                                            ByRef MySPT As SPT_Record,
                                            ByRef SL_EQ As Soil_Equations,
                                            ByRef IsRad As Boolean,
                                            ByRef MyI As ProjectInformation,
                                            ByRef tempUserCode As General_SoilCode,
                                            ByRef MyN As Integer)
        Dim i As Integer
        For i = 0 To MyW.RES.EL.GetUpperBound(0)
            If MyW.SpLI(i).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthSPT(MyW.RES.EL(i), MyW.SpLI(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvL(i, 0), IsRad, MyI, MyW.SvL(i, MyN))
            End If
            If MyW.SpLJ(i).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthSPT(MyW.RES.EL(i), MyW.SpLJ(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvL(i, 0), IsRad, MyI, MyW.SvL(i, MyN))
            End If
            If MyW.SpRI(i).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthSPT(MyW.RES.EL(i), MyW.SpRI(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvR(i, 0), IsRad, MyI, MyW.SvR(i, MyN))
            End If
            If MyW.SpRJ(i).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthSPT(MyW.RES.EL(i), MyW.SpRJ(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvR(i, 0), IsRad, MyI, MyW.SvR(i, MyN))
            End If
        Next

    End Sub

#End Region


#End Region


End Module
