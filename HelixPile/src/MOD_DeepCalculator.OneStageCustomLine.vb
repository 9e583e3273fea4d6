Imports DeepEx

Imports DeepEx.Utilities
Imports DeepEx.UI
Imports DeepEx.Api
Imports DeepEx.DB
Imports DeepEx.Extensions
Imports DeepEx.UI.Results
Imports DeepEx.UI.TriangMesh
Imports DeepEx.Plotting
Imports HelixPile.Triangle.NET
Imports DeepEx.Kernel
Imports DeepEx.Kernel.Eurocodes

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple


        ''' <summary>
        ''' Setup the soil spring strengths vector for the current stage
        ''' Legacy mode, with Custom Line as separator for Soil Columns.
        ''' </summary>
        ''' <param name="MyN">Number of current wall element (used to assign spring strengths in mode FocusNewCol == True)</param>
        ''' <param name="MyB">Current BORING</param>
        ''' <param name="MyW">Calculation model of the current STAGE</param>
        ''' <param name="MyST">Current STAGE with the set of conditions to be imposed</param>
        ''' <param name="MyGWT">Current Ground Surface</param>
        ''' <remarks></remarks>
        Public Shared Sub SetUp_SoilSpringStrengthsOneStage_CustomLine(ByRef MyN As Integer,
                                                           ByRef MyB As MOD_BoringClass.Boring,
                                                           ByRef MyW As MOD_WallResults.WallResults,
                                                           ByRef MyST As MOD_StageClass.Stage,
                                                           ByRef MyGWT As MODwater.GroundWaterStageData,
                                                           ByRef MySoils As List(Of MODsoils.Soil),
                                                           ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode,
                                                           ByRef DS As MOD_DesignSection.DesignSection,
                                                           ByRef Windex As Integer,
                                                           ByRef Winst As MOD_WallResults.WallInstance,
                                                           ByRef Soils As List(Of MODsoils.Soil),
                                                           ByRef P3 As MOD_3D_Project.Project3D_Deep
                                                           )

            'CONVERSION FACTOR FROM MAYNE ET AL AND BOWLES'S GUIDELINES (cons/cour to cour/mm) 
            'GMT-KN/MM^2-M^2
            'GGT-LB/IN^2-IN^2

            Dim i As Integer  'counter for wall elements
            ' One-based index into MyB.MyLayers. The single-layer case always reads layer 1, and
            ' each multi-layer walk resets it to 1 before starting from the top.
            Dim SelectedLayer As Integer = 1 'selected layer index
            ' Placeholder only: the layer count is read again once the equivalent boring has been
            ' generated, and that later value drives the Select Case.
            Dim NL As Integer = MyB.Nlayers 'nr of layers

            ' Slot in each spring's Fr and c arrays. It starts equal to MyN, so the strength
            ' values go into the same slot as the element's other properties. It is reassigned
            ' before the activity and submersion flags are written.
            Dim index As Integer = MyN 'counter for soil springs

            ' Factors default to 1 so that the later divisions leave values unchanged when no soil
            ' code applies. They are reset for every element so that a previous element's factors
            ' never carry over.
            Dim Fs_C As Double = 1.0#  'spring safety factor C
            Dim Fs_Su As Double = 1.0#  'spring safety factor Su  =1 presuppongo che siano già considerati coi fattori parziali
            Dim Fs_Fr As Double = 1.0#  'spring safety factor Fr
            ' Friction angle in radians, after any reduction by a partial factor.
            Dim Fr As Double  'spring Residual friction
            ' Cohesion in project units, divided by Fs_C or replaced by the Su-based value before
            ' it is stored.
            Dim C As Double  'spring cohesion

            ' The starting value is replaced a few lines below. Dividing by ConvC there amounts to
            ' multiplying by the project's ConvC factor.
            Dim ConvC As Double = 1000.0# '1/CONVC =MN/m2 to KN/cm^2
            Dim ConvLD As Double = 144 ' POUND/INCH^2 KSI !!!!!!!!!!!!!!!!!!!!!!!!!!!!

            ' Worked example: a project ConvC of 0.001 gives ConvC = 1000, so a soil cohesion c =
            ' 25 is stored as 25 / 1000 = 0.025.
            ConvC = 1 / DS.ProjectInfo.ConvC

            ' The project factor is squared. A project ConvLD of 12 gives 144, the same as the
            ' placeholder value.
            ConvLD = Math.Pow(DS.ProjectInfo.ConvLD, 2.0#) 'lbs/in^2 to ConvD/ConvC



            'In mode Focus New Column: 
            'le rigidezze delle molle, l'angolo d'attrito ridotto e la coesione ridotta
            'dipendono soltanto dallo strato di terreno più "RAPPRESENTATIVO"
            ' Definire la Sezione di terreno medio (Virtual Boring.)
            With DS
                ' Rebuilds the boring MyB at the wall's x position. Every layer lookup below reads
                ' MyB.MyLayers, so this call must come before the layer loops.
                .LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x, DS, MyB, MySoils, P3)

            End With

            ' Read again so the case choice and the clamp use the layer count of the generated
            ' boring.
            NL = MyB.Nlayers 'LAYCONT

            Select Case NL

                Case 1
                    ' If any element throws, the remaining elements of this side are skipped and a
                    ' message box with the lstr(5281) title is shown. Execution then continues
                    ' with the right side.
                    Try
                        ' Runs from 0 to Nd inclusive, so the spring arrays and nPoisson arrays
                        ' need index Nd.
                        For i = 0 To MyW.Nd

                            Fs_C = 1.0
                            Fs_Su = 1.0
                            Fs_Fr = 1.0
                            ' Unfactored cohesion in project units. The branches below may keep
                            ' it, divide it by Fs_C, or replace it with an Su-based value.
                            C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC

                            ' Single-code branch: it applies only when the stage uses a soil code,
                            ' the soil takes part in variation, and multiple codes are off.
                            If MyST.SoilCode_Use = True And MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = False Then
                                ' Picks the factor set from the global SoilCodes table by the
                                ' stage's code index and case.
                                Fs_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                                Fs_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                                Fs_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr

                                ' Friction is reduced on its tangent. Example: FR = 30° and Fs_Fr
                                ' = 1.25 give tan 30° = 0.577, divided by 1.25 = 0.462, atan =
                                ' 24.8° (0.433 rad).
                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                            ElseIf MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                                ' With multiple codes, the factors always come from case 0 of
                                ' UserSoilCode1, and SoilCode_Use is not checked.
                                Fs_Su = UserSoilCode1.S(0).F_Su
                                Fs_C = UserSoilCode1.S(0).F_C
                                Fs_Fr = UserSoilCode1.S(0).F_Fr

                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                            Else
                                ' No factor applies here: friction is only converted from degrees
                                ' to radians, and all three factors stay at 1.
                                Fr = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#
                                C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC
                            End If

                            ' Non-cohesive soils always start with InitialUndrained = 0. Cohesive
                            ' soils copy the soil's IsUndrained flag.
                            If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType <> 1 Then
                                MyW.SpLI(i).InitialUndrained(MyN) = 0
                                MyW.SpLJ(i).InitialUndrained(MyN) = 0
                            Else
                                MyW.SpLI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained
                                MyW.SpLJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained
                            End If

                            ' Only cohesive soils (SoilType 1) write SoilType. For other soils,
                            ' the value already held at SoilType(MyN) stays as it is.
                            If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType = 1 Then '***************COEZIONE ********************
                                MyW.SpLI(i).SoilType(MyN) = 1
                                MyW.SpLJ(i).SoilType(MyN) = 1

                                ' The stage's undrained mode decides how the strength of a
                                ' cohesive layer is derived.
                                Select Case MyST.UndrainedAnalysis
                                    Case UndrainedTypes.cohesionAndFrictionAngle
                                        ' Keeps the friction angle and reduces the drained
                                        ' cohesion by its factor.
                                        C = C / Fs_C
                                    Case UndrainedTypes.onlyCohesion
                                        ' Pure Su strength. Example: Su = 50, ConvC = 1000, Fs_Su
                                        ' = 1.4 give C = 50 / 1400 = 0.0357, with zero friction.
                                        Fr = 0.0#
                                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                    ' Fr and C stay as set by the factor branch above, and no Fs_C
                                    ' division is applied in this mode.
                                    Case UndrainedTypes.allUndrained
                                        'go to drained parameters
                                    Case UndrainedTypes.cohesionIfUndrained
                                        ' Only undrained soils switch to Su strength. Otherwise Fr
                                        ' and C stay as set by the factor branch.
                                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained = True Then 'CALCOLA se condizione è "UNDRAINED
                                            C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                            Fr = 0.0#
                                        End If
                                    Case UndrainedTypes.usingSuFRu
                                        ' Friction is taken from the soil's FRu value and reduced
                                        ' with Fs_Su, using the same atan(tan / F) form. Cohesion
                                        ' comes from Su.
                                        Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FRu * Math.PI / 180.0#) / Fs_Su)
                                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                End Select
                            Else
                                ' Non-cohesive soils divide c by Fs_C, which is 1 when no code
                                ' applies.
                                C = C / Fs_C
                            End If

                            MyW.SpLI(i).SoilIndex(MyN) = MyB.MyLayers(SelectedLayer).LayerIndx
                            MyW.SpLI(i).Fr(index) = Fr
                            MyW.SpLI(i).c(index) = C
                            MyW.SpLJ(i).Fr(index) = Fr
                            MyW.SpLJ(i).c(index) = C

                            ' Unit weights are scaled by the same ConvC as cohesion.
                            MyW.SpLI(i).gT(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gt / ConvC
                            MyW.SpLI(i).gD(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gd / ConvC
                            ' Divided by 100, so a stored e50 of 2 becomes 0.02.
                            MyW.SpLI(i).e50(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).e50 / 100.0#
                            ' Equals kReese × project ConvC × project ConvLD². Example: kReese =
                            ' 100, project ConvC = 0.001, project ConvLD = 12 give 100 × 0.001 ×
                            ' 144 = 14.4.
                            MyW.SpLI(i).k(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).kReese / ConvC * ConvLD
                            ' OCR is always written at slot 0, whatever MyN is. Ko comes from the
                            ' boring layer, not from the soil.
                            MyW.SpLI(i).OCR(0) = MyB.MyLayers(SelectedLayer).OCR
                            MyW.SpLI(i).Ko(MyN) = MyB.MyLayers(SelectedLayer).Ko

                            MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(SelectedLayer).LayerIndx
                            MyW.SpLJ(i).gT(MyN) = MyW.SpLI(i).gT(MyN)
                            MyW.SpLJ(i).gD(MyN) = MyW.SpLI(i).gD(MyN)
                            MyW.SpLJ(i).e50(MyN) = MyW.SpLI(i).e50(MyN)
                            MyW.SpLJ(i).k(MyN) = MyW.SpLI(i).k(MyN)
                            MyW.SpLJ(i).OCR(0) = MyB.MyLayers(SelectedLayer).OCR
                            MyW.SpLJ(i).Ko(MyN) = MyW.SpLI(i).Ko(MyN)

                            ' The Poisson ratio is stored per element only, with no stage slot.
                            MyW.nPoissonI(i) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).v
                            MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).v

                            ' fDM7 is a single value per spring and is overwritten on every call.
                            MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).f
                            MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).f

                            MyW.SpLI(i).Kx(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Kx
                            MyW.SpLJ(i).Kx(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Kx

                        Next

                    Catch ex As Exception
                        ' The message box title comes from localized string 5281.
                        MsgBox(ex.ToString(), , lstr(5281))
                    End Try


                Case Is > 1
                    ' Starts the walk at the top layer.
                    SelectedLayer = 1

                    For i = 0 To MyW.Nd
                        'STRATO semplice
                        If (SelectedLayer + 1 <= NL) Then
                            If (MyW.RES.EL(i) < MyB.MyLayers(SelectedLayer).EL And MyW.RES.EL(i) > MyB.MyLayers(SelectedLayer + 1).EL) Then SelectedLayer = SelectedLayer
                            ' Moves down at most one layer per element, so elements must be
                            ' ordered from the top downward. The <= test puts an element lying
                            ' exactly on the next layer's top into the lower layer for the J
                            ' springs. Example: layer tops 0, -4, -9 put EL 0 in layer 1, EL -4 in
                            ' layer 2 and EL -6 in layer 2.
                            If (MyW.RES.EL(i) <= MyB.MyLayers(SelectedLayer + 1).EL) Then SelectedLayer = SelectedLayer + 1
                        End If

                        ' Keeps the index within the layer count.
                        SelectedLayer = Math.Min(SelectedLayer, NL)

                        ' Per-element reset, as in the single-layer loop.
                        Fs_C = 1.0
                        Fs_Su = 1.0
                        Fs_Fr = 1.0
                        ' Unfactored cohesion for the layer found by the walk.
                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC

                        ' Same three-way factor choice as in the single-layer case, here for the
                        ' layer at this element.
                        If MyST.SoilCode_Use = True And MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = False Then

                            Fs_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                            Fs_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                            Fs_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr

                            ' Tangent reduction of friction by Fs_Fr.
                            Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                        ElseIf MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                            ' Multiple codes always use case 0 of UserSoilCode1.
                            Fs_Su = UserSoilCode1.S(0).F_Su
                            Fs_C = UserSoilCode1.S(0).F_C
                            Fs_Fr = UserSoilCode1.S(0).F_Fr

                            Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                        Else
                            ' Unreduced friction in radians when no factor applies.
                            Fr = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#
                            C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC
                        End If

                        'SEZIONE PASSIVA
                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType <> 1 Then
                            MyW.SpLJ(i).InitialUndrained(MyN) = 0
                        Else
                            MyW.SpLJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained
                        End If

                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType = 1 Then '***************COEZIONE ********************
                            ' Only the J spring is marked cohesive here.
                            MyW.SpLJ(i).SoilType(MyN) = 1
                            Select Case MyST.UndrainedAnalysis
                                Case UndrainedTypes.cohesionAndFrictionAngle
                                    ' Drained cohesion reduced, friction kept.
                                    C = C / Fs_C
                                Case UndrainedTypes.onlyCohesion
                                    ' Strength from Su alone, with zero friction.
                                    Fr = 0.0#
                                    C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (Fs_Su * ConvC)
                                ' Fr and C are left as set by the factor branch.
                                Case UndrainedTypes.allUndrained
                                    'goto drained parameters
                                Case UndrainedTypes.cohesionIfUndrained
                                    If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained = True Then 'CALCOLA se condizione è "UNDRAINED
                                        ' The Su strength is applied only to undrained soils.
                                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (Fs_Su * ConvC)
                                        Fr = 0.0#
                                    End If
                                Case UndrainedTypes.usingSuFRu
                                    ' FRu-based friction reduced by Fs_Su, plus Su cohesion.
                                    Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FRu * Math.PI / 180.0#) / Fs_Su)
                                    C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (Fs_Su * ConvC)
                            End Select
                        Else
                            ' Non-cohesive layer: c divided by Fs_C.
                            C = C / Fs_C
                        End If

                        MyW.SpLJ(i).Fr(index) = Fr
                        MyW.SpLJ(i).c(index) = C
                        MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(SelectedLayer).LayerIndx
                        MyW.SpLJ(i).gT(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gt / ConvC
                        MyW.SpLJ(i).gD(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gd / ConvC
                        MyW.SpLJ(i).e50(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).e50 / 100.0#
                        ' Same stiffness conversion as in the single-layer case: kReese × project
                        ' ConvC × project ConvLD².
                        MyW.SpLJ(i).k(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).kReese / ConvC * ConvLD
                        MyW.SpLJ(i).OCR(0) = MyB.MyLayers(SelectedLayer).OCR
                        MyW.SpLJ(i).Ko(MyN) = MyB.MyLayers(SelectedLayer).Ko
                        MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).f
                        MyW.SpLJ(i).Kx(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Kx
                        ' Only the J-side Poisson ratio is set in this walk.
                        MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).v
                    Next

                    ' Restarts at the top layer for the I-spring walk.
                    SelectedLayer = 1

                    For i = 0 To MyW.Nd
                        'STRATO semplice
                        If (SelectedLayer + 1 <= NL) Then
                            If (MyW.RES.EL(i) < MyB.MyLayers(SelectedLayer).EL And MyW.RES.EL(i) >= MyB.MyLayers(SelectedLayer + 1).EL) Then SelectedLayer = SelectedLayer
                            If (MyW.RES.EL(i) < MyB.MyLayers(SelectedLayer + 1).EL) Then SelectedLayer = SelectedLayer + 1
                        End If

                        ' Keeps the index within the layer count.
                        SelectedLayer = Math.Min(SelectedLayer, NL)

                        Fs_C = 1.0
                        Fs_Su = 1.0
                        Fs_Fr = 1.0

                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC

                        ' Same factor choice as the J walk, applied to the layer chosen by this
                        ' walk's boundary rule.
                        If MyST.SoilCode_Use = True And MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = False Then
                            Fs_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                            Fs_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                            Fs_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr

                            Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                        ElseIf MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                            Fs_Su = UserSoilCode1.S(0).F_Su
                            Fs_C = UserSoilCode1.S(0).F_C
                            Fs_Fr = UserSoilCode1.S(0).F_Fr

                            Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                        Else
                            ' No factor: friction only converted to radians.
                            Fr = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#
                            C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC
                        End If


                        'SEZIONE ATTIVA
                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType <> 1 Then
                            MyW.SpLI(i).InitialUndrained(MyN) = 0
                        Else
                            MyW.SpLI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained
                        End If

                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType = 1 Then '***************COEZIONE ********************
                            MyW.SpLI(i).SoilType(MyN) = 1
                            Select Case MyST.UndrainedAnalysis
                                Case UndrainedTypes.cohesionAndFrictionAngle
                                    C = C / Fs_C
                                Case UndrainedTypes.onlyCohesion
                                    Fr = 0.0#
                                    ' Su strength divided by ConvC and Fs_Su, with zero friction.
                                    C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                Case UndrainedTypes.allUndrained
                                    'goto drained parameters
                                Case UndrainedTypes.cohesionIfUndrained
                                    ' Su strength only when the soil is flagged undrained.
                                    If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained = True Then 'CALCOLA se condizione è "UNDRAINED
                                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                        Fr = 0.0#
                                    End If
                                Case UndrainedTypes.usingSuFRu
                                    ' FRu friction and Su cohesion, both using Fs_Su.
                                    Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FRu * Math.PI / 180.0#) / Fs_Su)
                                    C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                            End Select
                        Else
                            ' Non-cohesive layer: c divided by Fs_C.
                            C = C / Fs_C
                        End If

                        MyW.SpLI(i).Fr(index) = Fr
                        MyW.SpLI(i).c(index) = C
                        MyW.SpLI(i).SoilIndex(MyN) = MyB.MyLayers(SelectedLayer).LayerIndx
                        MyW.SpLI(i).gT(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gt / ConvC
                        MyW.SpLI(i).gD(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gd / ConvC
                        MyW.SpLI(i).e50(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).e50 / 100.0#
                        MyW.SpLI(i).k(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).kReese / ConvC * ConvLD
                        MyW.SpLI(i).OCR(0) = MyB.MyLayers(SelectedLayer).OCR
                        MyW.SpLI(i).Ko(MyN) = MyB.MyLayers(SelectedLayer).Ko
                        MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).f
                        MyW.SpLI(i).Kx(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Kx
                        MyW.nPoissonI(i) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).v

                    Next

            End Select

            'create boring at x!!!!!!!!
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.RES.x, DS, MyB, MySoils, P3)

            ' The layer count is read again after the second generation call, which has the same
            ' arguments.
            NL = MyB.Nlayers 'LAYCONT


            '************************************    RIGHT SIDE ****************************************************
            '************************************    RIGHT SIDE ****************************************************
            '************************************    RIGHT SIDE ****************************************************
            Select Case NL

                ' The right side mirrors the left: the same cases and walks write SpRI and SpRJ
                ' instead of SpLI and SpLJ.
                Case 1
                    ' An exception skips the remaining right-side elements and shows the same
                    ' message box.
                    Try
                        For i = 0 To MyW.Nd

                            ' Per-element factor reset for the right side.
                            Fs_C = 1.0
                            Fs_Su = 1.0
                            Fs_Fr = 1.0
                            C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC

                            ' Same single-code condition as on the left side.
                            If MyST.SoilCode_Use = True And MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = False Then
                                Fs_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                                Fs_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                                Fs_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr

                                ' Tangent reduction of the friction angle.
                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                            ElseIf MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                                ' Multiple codes use case 0 of UserSoilCode1.
                                Fs_Su = UserSoilCode1.S(0).F_Su
                                Fs_C = UserSoilCode1.S(0).F_C
                                Fs_Fr = UserSoilCode1.S(0).F_Fr

                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                            Else
                                ' Unfactored friction in radians.
                                Fr = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#
                                C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC
                            End If


                            ' Non-cohesive soils give 0 for both right springs.
                            If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType <> 1 Then
                                MyW.SpRI(i).InitialUndrained(MyN) = 0
                                MyW.SpRJ(i).InitialUndrained(MyN) = 0
                            Else
                                MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained
                                MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained
                            End If

                            ' The cohesive mode choice repeats the left-side logic for the right
                            ' springs.
                            If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType = 1 Then '***************COEZIONE ********************
                                MyW.SpRI(i).SoilType(MyN) = 1
                                MyW.SpRJ(i).SoilType(MyN) = 1
                                Select Case MyST.UndrainedAnalysis
                                    Case UndrainedTypes.cohesionAndFrictionAngle
                                        C = C / Fs_C
                                    Case UndrainedTypes.onlyCohesion
                                        Fr = 0.0#
                                        ' Su strength with zero friction.
                                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                    Case UndrainedTypes.allUndrained
                                        'goto drained parameters
                                    Case UndrainedTypes.cohesionIfUndrained
                                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained = True Then 'CALCOLA se condizione è "UNDRAINED
                                            C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                            Fr = 0.0#
                                        End If
                                    Case UndrainedTypes.usingSuFRu
                                        Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FRu * Math.PI / 180.0#) / Fs_Su)
                                        ' Su cohesion paired with the FRu friction.
                                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                End Select
                            Else
                                ' Non-cohesive: c divided by Fs_C.
                                C = C / Fs_C
                            End If

                            ' Both right springs share one Fr and c at slot index.
                            MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(SelectedLayer).LayerIndx
                            MyW.SpRI(i).Fr(index) = Fr
                            MyW.SpRI(i).c(index) = C

                            MyW.SpRJ(i).Fr(index) = Fr
                            MyW.SpRJ(i).c(index) = C

                            ' Weights, e50 and stiffness are converted as on the left side.
                            MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gt / ConvC
                            MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gd / ConvC
                            MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).e50 / 100.0#
                            MyW.SpRI(i).k(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).kReese / ConvC * ConvLD
                            MyW.SpRI(i).OCR(0) = MyB.MyLayers(SelectedLayer).OCR
                            MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(SelectedLayer).Ko

                            MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(SelectedLayer).LayerIndx
                            MyW.SpRJ(i).gT(MyN) = MyW.SpLI(i).gT(MyN)
                            MyW.SpRJ(i).gD(MyN) = MyW.SpLI(i).gD(MyN)
                            MyW.SpRJ(i).e50(MyN) = MyW.SpLI(i).e50(MyN)
                            MyW.SpRJ(i).k(MyN) = MyW.SpLI(i).k(MyN)
                            MyW.SpRJ(i).OCR(0) = MyB.MyLayers(SelectedLayer).OCR
                            MyW.SpRJ(i).Ko(MyN) = MyW.SpLI(i).Ko(MyN)


                            ' nPoissonI and nPoissonJ have no side, so these writes replace the
                            ' values the left side stored for the same element.
                            MyW.nPoissonI(i) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).v
                            MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).v

                            ' fDM7 is written from the layer's soil.
                            MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).f
                            MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).f

                            MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Kx
                            MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Kx

                        Next

                    Catch ex As Exception
                        ' The message box title comes from localized string 5281.
                        MsgBox(ex.ToString(), , lstr(5281))

                    End Try

                ' Right-side multi-layer case: the first walk fills SpRJ, the second fills SpRI.
                Case Is > 1
                    SelectedLayer = 1

                    For i = 0 To MyW.Nd

                        If (SelectedLayer + 1 <= NL) Then
                            If (MyW.RES.EL(i) < MyB.MyLayers(SelectedLayer).EL And MyW.RES.EL(i) > MyB.MyLayers(SelectedLayer + 1).EL) Then SelectedLayer = SelectedLayer
                            ' The <= test places an element lying on an interface into the lower
                            ' layer for SpRJ.
                            If (MyW.RES.EL(i) <= MyB.MyLayers(SelectedLayer + 1).EL) Then SelectedLayer = SelectedLayer + 1
                        End If

                        ' Clamp to the layer count.
                        SelectedLayer = Math.Min(SelectedLayer, NL)

                        Fs_C = 1.0
                        Fs_Su = 1.0
                        Fs_Fr = 1.0
                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC


                        ' Factor source chosen as on the left side.
                        If MyST.SoilCode_Use = True And MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = False Then
                            Fs_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                            Fs_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                            Fs_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr

                            Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                        ElseIf MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                            Fs_Su = UserSoilCode1.S(0).F_Su
                            Fs_C = UserSoilCode1.S(0).F_C
                            Fs_Fr = UserSoilCode1.S(0).F_Fr

                            Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                        Else
                            Fr = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#
                            C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC
                        End If

                        'SEZIONE PASSIVA
                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType <> 1 Then
                            ' Initial undrained flag for SpRJ only.
                            MyW.SpRJ(i).InitialUndrained(MyN) = 0
                        Else
                            MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained
                        End If

                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType = 1 Then '***************COEZIONE ********************
                            ' SpRJ is marked cohesive.
                            MyW.SpRJ(i).SoilType(MyN) = 1
                            Select Case MyST.UndrainedAnalysis
                                Case UndrainedTypes.cohesionAndFrictionAngle
                                    C = C / Fs_C
                                Case UndrainedTypes.onlyCohesion
                                    Fr = 0.0#
                                    ' Su strength divided by Fs_Su and ConvC.
                                    C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (Fs_Su * ConvC)
                                Case UndrainedTypes.allUndrained
                                    'goto drained parameters
                                Case UndrainedTypes.cohesionIfUndrained
                                    If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained = True Then 'CALCOLA se condizione è "UNDRAINED
                                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (Fs_Su * ConvC)
                                        Fr = 0.0#
                                    End If
                                Case UndrainedTypes.usingSuFRu
                                    Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FRu * Math.PI / 180.0#) / Fs_Su)
                                    ' FRu friction and Su cohesion.
                                    C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                            End Select
                        Else
                            ' Non-cohesive: c divided by Fs_C.
                            C = C / Fs_C
                        End If

                        ' SpRJ strength at slot index.
                        MyW.SpRJ(i).Fr(index) = Fr
                        MyW.SpRJ(i).c(index) = C
                        MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(SelectedLayer).LayerIndx
                        MyW.SpRJ(i).gT(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gt / ConvC
                        MyW.SpRJ(i).gD(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gd / ConvC
                        MyW.SpRJ(i).e50(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).e50 / 100.0#
                        ' Stiffness: kReese × project ConvC × ConvLD².
                        MyW.SpRJ(i).k(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).kReese / ConvC * ConvLD
                        ' OCR at slot 0, as on every other spring.
                        MyW.SpRJ(i).OCR(0) = MyB.MyLayers(SelectedLayer).OCR

                        MyW.SpRJ(i).Ko(MyN) = MyB.MyLayers(SelectedLayer).Ko

                        MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).f
                        ' Kx copied from the soil.
                        MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Kx

                    Next

                    ' Restart at the top layer for the SpRI walk.
                    SelectedLayer = 1

                    For i = 0 To MyW.Nd

                        If (SelectedLayer + 1 <= NL) Then
                            If (MyW.RES.EL(i) < MyB.MyLayers(SelectedLayer).EL And MyW.RES.EL(i) >= MyB.MyLayers(SelectedLayer + 1).EL) Then SelectedLayer = SelectedLayer
                            ' The strict < test keeps an element lying on an interface in the
                            ' upper layer for SpRI.
                            If (MyW.RES.EL(i) < MyB.MyLayers(SelectedLayer + 1).EL) Then SelectedLayer = SelectedLayer + 1
                        End If

                        ' Clamp to the layer count.
                        SelectedLayer = Math.Min(SelectedLayer, NL)


                        Fs_C = 1.0
                        Fs_Su = 1.0
                        Fs_Fr = 1.0

                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC

                        ' Factor source for the SpRI layer.
                        If MyST.SoilCode_Use = True And MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = False Then
                            Fs_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                            Fs_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                            Fs_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr

                            Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                        ElseIf MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                            Fs_Su = UserSoilCode1.S(0).F_Su
                            Fs_C = UserSoilCode1.S(0).F_C
                            Fs_Fr = UserSoilCode1.S(0).F_Fr

                            Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#) / Fs_Fr)
                        Else
                            Fr = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).FR * Math.PI / 180.0#
                            C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).c / ConvC
                        End If

                        'SEZIONE ATTIVA
                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType <> 1 Then
                            ' Initial undrained flag for SpRI only.
                            MyW.SpRI(i).InitialUndrained(MyN) = 0
                        Else
                            MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained
                        End If

                        If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).SoilType = 1 Then '***************COEZIONE ********************
                            ' SpRI is marked cohesive.
                            MyW.SpRI(i).SoilType(MyN) = 1
                            Select Case MyST.UndrainedAnalysis
                                Case UndrainedTypes.cohesionAndFrictionAngle
                                    C = C / Fs_C
                                Case UndrainedTypes.onlyCohesion
                                    Fr = 0.0#
                                    ' Su strength with zero friction.
                                    C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                Case UndrainedTypes.allUndrained
                                    'goto drained parameters
                                Case UndrainedTypes.cohesionIfUndrained
                                    If MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).IsUndrained = True Then 'CALCOLA se condizione è "UNDRAINED
                                        C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                                        Fr = 0.0#
                                    End If
                                Case UndrainedTypes.usingSuFRu
                                    ' FRu friction reduced by Fs_Su.
                                    Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(SelectedLayer).LayerIndx).FRu * Math.PI / 180.0#) / Fs_Su)
                                    C = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Su / (ConvC * Fs_Su)
                            End Select
                        Else
                            ' Non-cohesive: c divided by Fs_C.
                            C = C / Fs_C
                        End If

                        ' SpRI strength at slot index, other values at MyN.
                        MyW.SpRI(i).Fr(index) = Fr
                        MyW.SpRI(i).c(index) = C
                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(SelectedLayer).LayerIndx
                        MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gt / ConvC
                        MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).gd / ConvC
                        MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).e50 / 100.0#
                        MyW.SpRI(i).k(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).kReese / ConvC * ConvLD
                        MyW.SpRI(i).OCR(0) = MyB.MyLayers(SelectedLayer).OCR
                        MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(SelectedLayer).Ko

                        MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).f
                        ' Kx for SpRI. The walk ends here.
                        MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(SelectedLayer).LayerIndx).Kx

                    Next

            End Select

            ' Ground surface elevation at the wall's x, used for the activity flags below.
            Dim MyZSurface As Double
            ' Water level compared with the left springs.
            Dim MyZWT As Double
            ' Water level compared with the right springs.
            Dim MyZWT_EXC As Double

            Try


                ' Activity and submersion flags go to the last position of DS.Soil_Changes. If
                ' that list cannot be read, the exception is swallowed and index keeps the value
                ' MyN.
                index = DS.Soil_Changes.Count - 1
            Catch ex As Exception

            End Try

            'get water elevation at wall running point:
            MyZWT = MyST.Water.Z
            ' The excavation-side level starts from Zexc.
            MyZWT_EXC = MyST.Water.Zexc
            ' A custom water surface replaces both levels with the same value, evaluated at the
            ' wall's x.
            If MyST.Water.UseCustomSurface Then
                MyZWT = MyST.Water.CustomSurface.Y_Surface(MyW.RES.x)
                MyZWT_EXC = MyST.Water.CustomSurface.Y_Surface(MyW.RES.x)
            End If

            'get surface elevation at wall running point:
            MyZSurface = MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x, MyST)

            ' Sets the per-element flags for both sides against the single surface elevation.
            For i = 0 To MyW.Nd
                'LEFT SIDE
                If MyW.RES.EL(i) < MyZSurface Then
                    ' Below the surface, both springs are active.
                    MyW.SpLI(i).IsActive(index) = True
                    MyW.SpLJ(i).IsActive(index) = True
                End If

                If MyW.RES.EL(i) > MyZSurface Then
                    ' Above the surface, both springs are off.
                    MyW.SpLI(i).IsActive(index) = False
                    MyW.SpLJ(i).IsActive(index) = False
                End If

                If MyW.RES.EL(i) = MyZSurface Then
                    MyW.SpLI(i).IsActive(index) = False
                    MyW.SpLJ(i).IsActive(index) = True
                End If

                'RIGHT SIDE
                If MyW.RES.EL(i) < MyZSurface Then
                    ' The right side uses the same surface elevation as the left side.
                    MyW.SpRI(i).IsActive(index) = True
                    MyW.SpRJ(i).IsActive(index) = True
                End If

                If MyW.RES.EL(i) > MyZSurface Then
                    MyW.SpRI(i).IsActive(index) = False
                    MyW.SpRJ(i).IsActive(index) = False
                End If
                If MyW.RES.EL(i) = MyZSurface Then
                    MyW.SpRI(i).IsActive(index) = False
                    MyW.SpRJ(i).IsActive(index) = True
                End If


                'BURIED CONDITION SET   WET SIDE ESSENTIAL TO DEFINE SPRINGS STRENGTH!!!!!!!!!

                'LEFT SPRINGS--------------------------------------------

                MyW.SpLI(i).IsSubmerged(index) = False
                ' Flags are cleared first so only the current water level sets them at this slot.
                MyW.SpLJ(i).IsSubmerged(index) = False

                ' The strict < test means a left element lying exactly at MyZWT is not submerged.
                If (MyW.RES.EL(i) < MyZWT) Then
                    MyW.SpLI(i).IsSubmerged(index) = True
                    MyW.SpLJ(i).IsSubmerged(index) = True
                End If

                'RIGHT SPRINGS----------------------------------------------------

                MyW.SpRI(i).IsSubmerged(index) = False
                ' Right springs are cleared first, then tested against the excavation-side level.
                MyW.SpRJ(i).IsSubmerged(index) = False

                ' Example: with MyZWT_EXC = -3, an element at -3 stays dry and one at -3.5 is
                ' submerged.
                If (MyW.RES.EL(i) < MyZWT_EXC) Then
                    MyW.SpRI(i).IsSubmerged(index) = True
                    MyW.SpRJ(i).IsSubmerged(index) = True
                End If

            Next i

        End Sub

    End Class

End Module
