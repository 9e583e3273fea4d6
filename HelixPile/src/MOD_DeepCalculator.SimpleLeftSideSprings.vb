Imports System.Math
Imports DeepEx.DeepExCalculator
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports CBIOS4NET

Imports MathNet.Numerics.Interpolation
Imports HelixPile.Reports
Imports MathNet.Numerics.LinearAlgebra.Factorization
Imports HelixPile.MOD_SoilSpringDeepEX
Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple
        ''' <summary>
        ''' Results go into MyW only; MyB.MyLayers is read from index 1 to Nlayers, wall nodes from
        ''' 0 to MyW.Nd, and MyN must be a valid stage index in MyST and in every per-stage spring
        ''' array. A layer count below 1 matches neither Case and leaves MyW untouched.
        ''' </summary>
        Public Shared Sub SetLeftSideSprings(ByRef MyB As MOD_BoringClass.Boring, ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyST As List(Of MOD_StageClass.Stage), ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef Soils As List(Of MODsoils.Soil), ByRef SUPROFS As List(Of MOD_SuProfile.SuProfile))

            Dim Nlayers = MyB.Nlayers
            Dim mInd = 1
            ' Dividing by this value multiplies by ConvC, so every c, Su, gt, gd and kReese below
            ' is scaled by ConvC; with ConvC = 10, a c of 5 becomes 50.
            Dim OrderOfMagnitude As Double = 1 / DS.ProjectInfo.ConvC
            ' Square of the length conversion, applied only to the Reese k values.
            Dim EIConv = DS.ProjectInfo.ConvLD ^ 2

            Dim hasSuProf = False
            Dim isUndrained As Boolean
            Dim isUndrainedJ As Boolean
            Dim isUndrainedI As Boolean
            ' Any Su profile tag on the design section enables the Su profile adjustment for
            ' undrained springs; with no tags it never runs.
            If DS.SuProfileTags.Count > 0 Then
                hasSuProf = True
            End If

            ' The layer count picks between one shared fill of both spring arrays and two separate
            ' layer searches.
            Select Case Nlayers
                Case 1
                    Try
                        For n = 0 To MyW.Nd
                            MyW.SpLI(n).SoilIndex(MyN) = MyB.MyLayers(mInd).LayerIndx
                            MyW.SpLJ(n).SoilIndex(MyN) = MyB.MyLayers(mInd).LayerIndx
                            MyW.SpLI(n).LayerIndex(MyN) = 1
                            MyW.SpLJ(n).LayerIndex(MyN) = 1

                            ' Only cohesive soils can start undrained; any other soil type is
                            ' marked drained whatever its IsUndrained flag says.
                            If MySoils(MyB.MyLayers(mInd).LayerIndx).SoilType <> SoilType.Cohesive Then
                                MyW.SpLI(n).InitialUndrained(MyN) = False
                                MyW.SpLJ(n).InitialUndrained(MyN) = False
                            Else
                                MyW.SpLI(n).InitialUndrained(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).IsUndrained
                                MyW.SpLJ(n).InitialUndrained(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).IsUndrained
                            End If

                            ' Partial factors default to 1 so that, when no code applies, the
                            ' divisions below leave the values unchanged.
                            Dim Fc = 1.0
                            Dim Fs = 1.0
                            Dim Ffr = 1.0
                            Dim Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).c / OrderOfMagnitude
                            Dim Fr As Double = 0.0

                            ' Design factors come from the stage's selected code case only when
                            ' the stage uses a soil code, the soil takes part in variation and a
                            ' single code is used; And evaluates all three conditions, unlike
                            ' AndAlso.
                            If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(mInd).LayerIndx).UseInVariation = True _
                            And MyST(MyN).UseMultipleCodes = False Then
                                Fs = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su ' 3.7.1.beta
                                Fc = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C  ' 3.7.1.beta
                                Ffr = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr ' // 3.7.1.beta
                                ' Friction is factored on its tangent and kept in radians: for FR
                                ' = 30 degrees and Ffr = 1.25, tan 30 = 0.577, divided gives
                                ' 0.462, and Atan gives about 0.433 rad (24.8 degrees). The angle
                                ' is read from the Soils list while the other properties come from
                                ' MySoils.
                                Fr = Atan(Tan(Soils(MyB.MyLayers(mInd).LayerIndx).FR * PI / 180) / Ffr)
                            ElseIf MySoils(MyB.MyLayers(mInd).LayerIndx).UseInVariation And MyST(MyN).UseMultipleCodes = True Then
                                Fs = UserSoilCode1.S(0).F_Su
                                Fc = UserSoilCode1.S(0).F_C
                                Ffr = UserSoilCode1.S(0).F_Fr
                                Fr = Atan(Tan(Soils(MyB.MyLayers(mInd).LayerIndx).FR * PI / 180) / Ffr)
                            Else
                                ' Unfactored path: the friction angle is only converted to
                                ' radians, and cohesion is recomputed the same way as in its
                                ' declaration.
                                Fr = (MySoils(MyB.MyLayers(mInd).LayerIndx).FR * PI / 180)
                                Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).c / OrderOfMagnitude
                            End If

                            If MySoils(MyB.MyLayers(mInd).LayerIndx).SoilType = SoilType.Cohesive Then
                                MyW.SpLI(n).SoilType(MyN) = SoilType.Cohesive
                                MyW.SpLJ(n).SoilType(MyN) = SoilType.Cohesive
                                ' UndrainedAnalysis selects how a cohesive layer gets its
                                ' strength: 0 keeps drained c divided by Fc, 1 forces undrained Su
                                ' with zero friction, 2 follows the soil's own IsUndrained flag,
                                ' and 3 uses Su with a friction angle from FRu. Any other value
                                ' leaves Fr and Cohez as set above, without Fc.
                                Select Case MyST(MyN).UndrainedAnalysis
                                    Case 0
                                        Cohez /= Fc
                                    Case 1
                                        Fr = 0
                                        Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).Su / (OrderOfMagnitude * Fs)
                                        ' Declared outside the loop and never cleared in this
                                        ' branch, so once set it stays True for the remaining
                                        ' nodes; with one layer every node gives the same result
                                        ' anyway.
                                        isUndrained = True
                                    Case 2
                                        If MySoils(MyB.MyLayers(mInd).LayerIndx).IsUndrained = True Then
                                            Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).Su / (OrderOfMagnitude * Fs)
                                            Fr = 0.0
                                            isUndrained = True
                                        Else
                                            Cohez /= Fc
                                        End If
                                    ' Case 3 factors both FRu and Su by Fs but does not set the
                                    ' undrained flag, so the Su profile adjustment is not applied
                                    ' to these springs.
                                    Case 3
                                        Fr = (Atan(Tan(Soils(MyB.MyLayers(mInd).LayerIndx).FRu * PI / 180) / Fs))
                                        Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).Su / (Fs * OrderOfMagnitude)
                                End Select
                            Else
                                ' Non-cohesive soils always take the drained cohesion divided by
                                ' Fc; with no code applied Fc stays 1.
                                Cohez /= Fc
                            End If
                            ' The converter is called after all factoring and before Fr and Cohez
                            ' are stored, with the node's left vertical stress for this stage, so
                            ' any change it makes to Fr or Cohez reaches the springs.
                            If MySoils(MyB.MyLayers(mInd).LayerIndx).SoilType = SoilType.Rock AndAlso MySoils(MyB.MyLayers(mInd).LayerIndx).RockStrengthModel > 0 Then
                                HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(mInd).LayerIndx), MyW.SvL(n, MyN), Fs, Fr, Cohez)
                            End If
                            MyW.SpLI(n).SoilIndex(MyN) = MyB.MyLayers(mInd).LayerIndx
                            MyW.SpLI(n).Fr(MyN) = Fr
                            MyW.SpLI(n).c(MyN) = Cohez

                            MyW.SpLJ(n).Fr(MyN) = Fr
                            MyW.SpLJ(n).c(MyN) = Cohez
                            MyW.SpLJ(n).Bond(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).BondConcreteWalls
                            MyW.SpLI(n).Bond(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).BondConcreteWalls

                            ' Unit weights are scaled by ConvC through OrderOfMagnitude in the
                            ' same way as cohesion.
                            MyW.SpLI(n).gT(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).gt / OrderOfMagnitude
                            MyW.SpLI(n).gD(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).gd / OrderOfMagnitude

                            ' e50 is divided by 100, so an input of 1 is stored as 0.01.
                            MyW.SpLI(n).e50(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).e50 / 100
                            ' Reese k is scaled by ConvC and ConvLD squared; with ConvC = 1 and
                            ' ConvLD = 12, a kReese of 2 becomes 288.
                            MyW.SpLI(n).k(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).kReese / OrderOfMagnitude * EIConv
                            ' OCR is written at index 0 rather than at the stage index MyN.
                            MyW.SpLI(n).OCR(0) = MyB.MyLayers(mInd).OCR
                            MyW.SpLI(n).Ko(MyN) = MyB.MyLayers(mInd).Ko


                            If hasSuProf = True Then
                                If isUndrained = True Then
                                    AdjustForSoilSpringSuProfiles(MyW.SpLI(n), MySoils(MyB.MyLayers(mInd).LayerIndx), MyB.MyLayers(mInd).LayerIndx, MyN, MyB, DS, MyW.RES.EL(n), SUPROFS, Fs)

                                End If
                            End If

                            MyW.SpLJ(n).SoilIndex(MyN) = MyB.MyLayers(mInd).LayerIndx
                            MyW.SpLJ(n).gT(MyN) = MyW.SpLI(n).gT(MyN)
                            MyW.SpLJ(n).gD(MyN) = MyW.SpLI(n).gD(MyN)
                            MyW.SpLJ(n).e50(MyN) = MyW.SpLI(n).e50(MyN)
                            MyW.SpLJ(n).k(MyN) = MyW.SpLI(n).k(MyN)
                            MyW.SpLJ(n).OCR(0) = MyB.MyLayers(mInd).OCR
                            MyW.SpLJ(n).Ko(MyN) = MyW.SpLI(n).Ko(MyN)
                            ' Poisson ratios have no stage index, so each stage call overwrites
                            ' them.
                            MyW.nPoissonI(n) = MySoils(MyB.MyLayers(mInd).LayerIndx).v
                            MyW.nPoissonJ(n) = MySoils(MyB.MyLayers(mInd).LayerIndx).v

                            ' fDM7 is one value per spring, not per stage.
                            MyW.SpLI(n).fDM7 = MySoils(MyB.MyLayers(mInd).LayerIndx).f
                            MyW.SpLJ(n).fDM7 = MySoils(MyB.MyLayers(mInd).LayerIndx).f
                            MyW.SpLI(n).Kx(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).Kz
                            MyW.SpLJ(n).Kx(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).Kz
                        Next

                    Catch ex As Exception

                        ' An exception stops the node loop, so later nodes stay unwritten; the
                        ' full text is shown with the caption from lstr(5281) and the routine then
                        ' returns normally.
                        Dim MSGstr = ex.ToString
                        Dim MType = MsgBoxStyle.OkOnly
                        Dim Extra = lstr(5281)
                        MsgBox(MSGstr, MType, Extra)

                    End Try

                Case Is > 1

                    mInd = 1

                    ' The J pass advances when the node elevation is at or below the next layer's
                    ' top: with layer 2 top at -5, a node at -5 is put in layer 2 and a node at -4
                    ' stays in layer 1.
                    For n = 0 To MyW.Nd
                        ' mInd only moves down, past every layer top the node lies below. The search
                        ' therefore expects node elevations in descending order, and it starts
                        ' again from layer 1 in each pass.
                        Do While mInd + 1 <= Nlayers AndAlso MyW.RES.EL(n) <= MyB.MyLayers(mInd + 1).EL
                            mInd = mInd + 1
                        Loop
                        ' Min keeps mInd at most Nlayers so MyLayers(mInd) stays within the boring
                        ' layers.
                        mInd = Min(mInd, Nlayers)
                        ' The J pass writes InitialUndrained only for cohesive layers; for other
                        ' soils the value already in SpLJ is left as it was.
                        If MySoils(MyB.MyLayers(mInd).LayerIndx).SoilType = SoilType.Cohesive Then
                            MyW.SpLJ(n).InitialUndrained(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).IsUndrained
                        End If
                        MyW.SpLJ(n).SoilIndex(MyN) = MyB.MyLayers(mInd).LayerIndx
                        MyW.SpLJ(n).LayerIndex(MyN) = mInd
                        ' Cleared at every node so that an undrained layer above does not switch
                        ' on the Su profile adjustment for drained nodes below.
                        isUndrainedJ = False
                        Dim Fc = 1.0
                        Dim Fs = 1.0
                        Dim Ffr = 1.0
                        Dim Fr As Double = 0.0

                        Dim Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).c / OrderOfMagnitude

                        ' The three-way factor choice and the UndrainedAnalysis cases below follow
                        ' the same rules as in the single-layer branch, applied to the layer found
                        ' for this node.
                        If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(mInd).LayerIndx).UseInVariation = True _
                                        And MyST(MyN).UseMultipleCodes = False Then

                            Fs = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su ' 3.7.1.beta
                            Fc = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C  ' 3.7.1.beta
                            Ffr = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr ' // 3.7.1.beta
                            Fr = Atan(Tan(Soils(MyB.MyLayers(mInd).LayerIndx).FR * PI / 180) / Ffr)
                        ElseIf MySoils(MyB.MyLayers(mInd).LayerIndx).UseInVariation And MyST(MyN).UseMultipleCodes = True Then

                            Fs = UserSoilCode1.S(0).F_Su
                            Fc = UserSoilCode1.S(0).F_C
                            Ffr = UserSoilCode1.S(0).F_Fr
                            Fr = Atan(Tan(Soils(MyB.MyLayers(mInd).LayerIndx).FR * PI / 180) / Ffr)
                        Else
                            Fr = (MySoils(MyB.MyLayers(mInd).LayerIndx).FR * PI / 180)
                            Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).c / OrderOfMagnitude

                        End If
                        If MySoils(MyB.MyLayers(mInd).LayerIndx).SoilType = SoilType.Cohesive Then
                            MyW.SpLJ(n).SoilType(MyN) = SoilType.Cohesive
                            Select Case MyST(MyN).UndrainedAnalysis
                                Case 0
                                    Cohez /= Fc
                                Case 1
                                    Fr = 0
                                    Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).Su / (Fs * OrderOfMagnitude)
                                    isUndrainedJ = True
                                Case 2
                                    If MySoils(MyB.MyLayers(mInd).LayerIndx).IsUndrained = True Then
                                        Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).Su / (Fs * OrderOfMagnitude)
                                        Fr = 0.0
                                        isUndrainedJ = True
                                    Else
                                        Cohez /= Fc
                                    End If
                                Case 3
                                    Fr = (Atan(Tan(Soils(MyB.MyLayers(mInd).LayerIndx).FRu * PI / 180) / Fs))
                                    Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).Su / (Fs * OrderOfMagnitude)

                            End Select
                        Else
                            Cohez /= Fc
                        End If
                        ' As in the single-layer branch, the Hoek-Brown step runs last, with SvL
                        ' at this node and stage.
                        If MySoils(MyB.MyLayers(mInd).LayerIndx).SoilType = SoilType.Rock AndAlso MySoils(MyB.MyLayers(mInd).LayerIndx).RockStrengthModel > 0 Then
                            HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(mInd).LayerIndx), MyW.SvL(n, MyN), Fs, Fr, Cohez)
                        End If
                        MyW.SpLJ(n).Fr(MyN) = Fr
                        MyW.SpLJ(n).c(MyN) = Cohez
                        MyW.SpLJ(n).Bond(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).BondConcreteWalls
                        MyW.SpLJ(n).SoilIndex(MyN) = MyB.MyLayers(mInd).LayerIndx
                        MyW.SpLJ(n).gT(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).gt / OrderOfMagnitude
                        MyW.SpLJ(n).gD(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).gd / OrderOfMagnitude

                        MyW.SpLJ(n).e50(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).e50 / 100
                        MyW.SpLJ(n).k(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).kReese / OrderOfMagnitude * EIConv
                        MyW.SpLJ(n).OCR(0) = MyB.MyLayers(mInd).OCR
                        MyW.SpLJ(n).Ko(MyN) = MyB.MyLayers(mInd).Ko

                        MyW.SpLJ(n).fDM7 = MySoils(MyB.MyLayers(mInd).LayerIndx).f
                        MyW.SpLJ(n).Kx(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).Kz

                        MyW.nPoissonJ(n) = MySoils(MyB.MyLayers(mInd).LayerIndx).v

                        ' Runs after all J fields are stored, so the adjustment sees the finished
                        ' spring.
                        If hasSuProf = True Then
                            If isUndrainedJ = True Then
                                AdjustForSoilSpringSuProfiles(MyW.SpLJ(n), MySoils(MyB.MyLayers(mInd).LayerIndx), MyB.MyLayers(mInd).LayerIndx, MyN, MyB, DS, MyW.RES.EL(n), SUPROFS, Fs)

                            End If
                        End If

                    Next


                    ' mInd restarts from layer 1 because the J pass left it at the deepest layer
                    ' reached.
                    mInd = 1

                    For n = 0 To MyW.Nd
                        Do While mInd + 1 <= Nlayers AndAlso MyW.RES.EL(n) < MyB.MyLayers(mInd + 1).EL
                            mInd = mInd + 1
                        Loop
                        mInd = Min(mInd, Nlayers)
                        MyW.SpLI(n).SoilIndex(MyN) = MyB.MyLayers(mInd).LayerIndx
                        MyW.SpLI(n).LayerIndex(MyN) = mInd
                        ' Reset per node for the same reason as isUndrainedJ.
                        isUndrainedI = False
                        If MySoils(MyB.MyLayers(mInd).LayerIndx).SoilType <> SoilType.Cohesive Then
                            MyW.SpLI(n).InitialUndrained(MyN) = False
                        Else
                            MyW.SpLI(n).InitialUndrained(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).IsUndrained
                        End If
                        ' Factors and Fr are declared again per node, so no factor carries over
                        ' from the previous node's layer.
                        Dim Fc = 1.0
                        Dim Fs = 1.0
                        Dim Ffr = 1.0
                        Dim Fr As Double = 0.0
                        Dim Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).c / OrderOfMagnitude

                        ' Same factor selection as the J pass, using the layer found by the strict
                        ' search.
                        If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(mInd).LayerIndx).UseInVariation = True _
                        And MyST(MyN).UseMultipleCodes = False Then

                            Fs = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su ' 3.7.1.beta
                            Fc = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C  ' 3.7.1.beta
                            Ffr = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr ' // 3.7.1.beta
                            Fr = Atan(Tan(Soils(MyB.MyLayers(mInd).LayerIndx).FR * PI / 180) / Ffr)

                        ElseIf MySoils(MyB.MyLayers(mInd).LayerIndx).UseInVariation And MyST(MyN).UseMultipleCodes = True Then
                            Fs = UserSoilCode1.S(0).F_Su
                            Fc = UserSoilCode1.S(0).F_C
                            Ffr = UserSoilCode1.S(0).F_Fr
                            Fr = Atan(Tan(Soils(MyB.MyLayers(mInd).LayerIndx).FR * PI / 180) / Ffr)

                        Else
                            Fr = (MySoils(MyB.MyLayers(mInd).LayerIndx).FR * PI / 180)

                            Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).c / OrderOfMagnitude

                        End If
                        If MySoils(MyB.MyLayers(mInd).LayerIndx).SoilType = SoilType.Cohesive Then
                            MyW.SpLI(n).SoilType(MyN) = SoilType.Cohesive
                            Select Case MyST(MyN).UndrainedAnalysis
                                Case 0
                                    Cohez /= Fc
                                Case 1
                                    Fr = 0
                                    Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).Su / (OrderOfMagnitude * Fs)
                                    isUndrainedI = True
                                Case 2
                                    If MySoils(MyB.MyLayers(mInd).LayerIndx).IsUndrained = True Then
                                        Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).Su / (OrderOfMagnitude * Fs)
                                        Fr = 0.0
                                        isUndrainedI = True
                                    Else
                                        Cohez /= Fc
                                    End If
                                ' Case 3 again leaves isUndrainedI False, so no Su profile
                                ' adjustment follows.
                                Case 3
                                    Fr = (Atan(Tan(Soils(MyB.MyLayers(mInd).LayerIndx).FRu * PI / 180) / Fs))
                                    Cohez = MySoils(MyB.MyLayers(mInd).LayerIndx).Su / (Fs * OrderOfMagnitude)
                            End Select
                        Else
                            Cohez /= Fc
                        End If
                        If MySoils(MyB.MyLayers(mInd).LayerIndx).SoilType = SoilType.Rock AndAlso MySoils(MyB.MyLayers(mInd).LayerIndx).RockStrengthModel > 0 Then
                            HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(mInd).LayerIndx), MyW.SvL(n, MyN), Fs, Fr, Cohez)
                        End If
                        MyW.SpLI(n).Fr(MyN) = Fr
                        MyW.SpLI(n).c(MyN) = Cohez
                        MyW.SpLI(n).Bond(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).BondConcreteWalls
                        MyW.SpLI(n).SoilIndex(MyN) = MyB.MyLayers(mInd).LayerIndx
                        MyW.SpLI(n).gT(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).gt / OrderOfMagnitude
                        MyW.SpLI(n).gD(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).gd / OrderOfMagnitude
                        ' e50, k, OCR and Ko use the same scaling as in the other branches:
                        ' e50/100, kReese times ConvC and ConvLD squared, and OCR at index 0.
                        MyW.SpLI(n).e50(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).e50 / 100
                        MyW.SpLI(n).k(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).kReese / OrderOfMagnitude * EIConv
                        MyW.SpLI(n).OCR(0) = MyB.MyLayers(mInd).OCR
                        MyW.SpLI(n).Ko(MyN) = MyB.MyLayers(mInd).Ko

                        MyW.SpLI(n).fDM7 = MySoils(MyB.MyLayers(mInd).LayerIndx).f
                        MyW.SpLI(n).Kx(MyN) = MySoils(MyB.MyLayers(mInd).LayerIndx).Kz

                        If hasSuProf = True Then
                            If isUndrainedI = True Then
                                AdjustForSoilSpringSuProfiles(MyW.SpLI(n), MySoils(MyB.MyLayers(mInd).LayerIndx), MyB.MyLayers(mInd).LayerIndx, MyN, MyB, DS, MyW.RES.EL(n), SUPROFS, Fs)

                            End If
                        End If

                    Next
            End Select

        End Sub

    End Class

End Module
