Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple
        ''' <summary>
        ''' Standard setup for the left soil springs.
        ''' </summary>
        ''' <param name="MyB">The soil profile.</param>
        ''' <param name="MyW">The wall (load) results.</param>
        ''' <param name="MySoils">The soils of this project.</param>
        ''' <param name="MyN">The stage index.</param>
        ''' <param name="DS">The design section.</param>
        Public Shared Sub Setup_LeftSoilSpringsStandardOneStage(ByRef MyB As Boring, ByRef MyW As WallResults, ByRef MySoils As List(Of Soil), ByRef MyN As Integer, ByRef DS As DesignSection)

            Dim I As Integer

            Dim n As Integer = MyB.Nlayers

            Dim iL As Integer = 1

            ' These start values are overwritten from the project info just below before any use.
            Dim conv_C As Double = 1000
            Dim conv_LD2 As Double = 12 * 12

            ' conv_C is the reciprocal of ConvC. For example, ConvC = 0.001 gives conv_C = 1000,
            ' so cohesion is multiplied and unit weights are divided by 1000.
            conv_C = 1 / DS.ProjectInfo.ConvC
            ' The length factor is squared for the stiffness conversion, e.g. ConvLD = 12 gives
            ' 144.
            conv_LD2 = DS.ProjectInfo.ConvLD ^ 2

            ' Layers are indexed from 1 to n. With n of 0 or less no case matches, and every
            ' spring record keeps its previous values.
            Select Case (n)
                Case 1
                    ' Only the single-layer path is wrapped. An exception shows the full exception
                    ' text in a message box and ends the loop at the failing node, leaving later
                    ' nodes unset. The multi-layer path lets exceptions reach the caller.
                    Try
                        For I = 0 To MyW.Nd
                            MyW.SpLI(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                            MyW.SpLJ(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx

                            MyW.SpLI(I).LayerIndex(MyN) = 1
                            MyW.SpLJ(I).LayerIndex(MyN) = 1
                            MyW.SpLJ(I).Fr(MyN) = RAD(MySoils(MyB.MyLayers(iL).LayerIndx).FR)
                            MyW.SpLJ(I).c(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).c * conv_C 'kPa
                            ' Only SoilType 1 can start undrained. Any other type is forced
                            ' drained, so stage option 2 below never switches it.
                            If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType <> 1 Then
                                MyW.SpLI(I).InitialUndrained(MyN) = False
                                MyW.SpLJ(I).InitialUndrained(MyN) = False
                            Else
                                MyW.SpLI(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).IsUndrained
                                MyW.SpLJ(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).IsUndrained
                            End If
                            MyW.SpLI(I).gT(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gt / conv_C
                            MyW.SpLI(I).gD(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gd / conv_C
                            ' e50 is divided by 100, so an input of 0.7 is stored as 0.007.
                            MyW.SpLI(I).e50(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).e50 / 100
                            ' Dividing by conv_C multiplies by ConvC, so k = kReese * ConvC *
                            ' ConvLD^2. With ConvC = 0.001 and ConvLD = 12, kReese = 1000 gives
                            ' 1000 / 1000 * 144 = 144.
                            MyW.SpLI(I).k(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).kReese / conv_C * conv_LD2
                            MyW.SpLI(I).OCR(0) = MyB.MyLayers(iL).OCR
                            MyW.SpLI(I).Ko(MyN) = MyB.MyLayers(iL).Ko

                            ' The I-side strength is copied from the J side set above. Both
                            ' records are then adjusted separately, so the overrides below must
                            ' stay after these copies or they would be overwritten.
                            MyW.SpLI(I).Fr(MyN) = MyW.SpLJ(I).Fr(MyN)
                            MyW.SpLI(I).c(MyN) = MyW.SpLJ(I).c(MyN)

                            MyW.SpLJ(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                            MyW.SpLJ(I).gT(MyN) = MyW.SpLI(I).gT(MyN)
                            MyW.SpLJ(I).gD(MyN) = MyW.SpLI(I).gD(MyN)
                            MyW.SpLJ(I).e50(MyN) = MyW.SpLI(I).e50(MyN)
                            MyW.SpLJ(I).k(MyN) = MyW.SpLI(I).k(MyN)
                            MyW.SpLJ(I).OCR(0) = MyB.MyLayers(iL).OCR
                            MyW.SpLJ(I).Ko(MyN) = MyW.SpLI(I).Ko(MyN)
                            MyW.SpLJ(I).Fr(MyN) = MyW.SpLI(I).Fr(MyN)

                            ' The same arrays are written by the right setup, so the later of the
                            ' two calls decides the stored ratio.
                            MyW.nPoissonI(I) = MySoils(MyB.MyLayers(iL).LayerIndx).v
                            MyW.nPoissonJ(I) = MySoils(MyB.MyLayers(iL).LayerIndx).v
                            MyW.SpLI(I).fDM7 = MySoils(MyB.MyLayers(iL).LayerIndx).f
                            MyW.SpLJ(I).fDM7 = MySoils(MyB.MyLayers(iL).LayerIndx).f
                            MyW.SpLI(I).Kx(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Kz
                            MyW.SpLJ(I).Kx(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Kz
                            ' For SoilType 1, the stage's UndrainedAnalysis chooses the strength.
                            ' 0 keeps the drained angle and cohesion, 1 replaces them with Fr = 0
                            ' and c = Su * conv_C, and 2 does so only where InitialUndrained is
                            ' set. Any other value leaves them drained.
                            If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType = 1 Then
                                Select Case (DS.Stages(MyN).UndrainedAnalysis)
                                    Case 0 'drained case
                                    Case 1
                                        MyW.SpLI(I).Fr(MyN) = 0
                                        MyW.SpLI(I).c(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Su * conv_C
                                    Case 2
                                        If MyW.SpLI(I).InitialUndrained(MyN) = True Then
                                            MyW.SpLI(I).Fr(MyN) = 0
                                            MyW.SpLI(I).c(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Su * conv_C
                                        End If
                                End Select
                            End If
                            ' The same choice is applied to the J record, using its own
                            ' InitialUndrained flag.
                            If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType = 1 Then
                                Select Case (DS.Stages(MyN).UndrainedAnalysis)
                                    Case 0 'drained case
                                    Case 1
                                        MyW.SpLJ(I).Fr(MyN) = 0
                                        MyW.SpLJ(I).c(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Su * conv_C
                                    Case 2
                                        If MyW.SpLJ(I).InitialUndrained(MyN) = True Then
                                            MyW.SpLJ(I).Fr(MyN) = 0
                                            MyW.SpLJ(I).c(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Su * conv_C
                                        End If
                                End Select
                            End If
                        Next
                    Catch ex As Exception
                        MsgBox(ex.ToString, , Reports.lstr(5281))
                    End Try

                Case > 1
                    ' Each side is filled in two passes, J then I. iL only moves forward across
                    ' the node loop, so the layer search relies on nodes running downward and on
                    ' layer EL values falling with index.
                    iL = 1
                    'left side Load and Stiffness diagrams J-side
                    For I = 0 To MyW.Nd
                        Do While iL + 1 <= n AndAlso MyW.RES.EL(I) <= MyB.MyLayers(iL + 1).EL
                            iL = iL + 1
                        Loop
                        ' The loop condition already stops at n; the clamp keeps iL within range
                        ' as a guard.
                        iL = Math.Min(iL, n)
                        ' Only SoilType 1 updates the J flag in this pass.
                        If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType = 1 Then MyW.SpLJ(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).IsUndrained
                        MyW.SpLJ(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                        MyW.SpLJ(I).LayerIndex(MyN) = iL
                        MyW.SpLJ(I).Fr(MyN) = RAD(MySoils(MyB.MyLayers(iL).LayerIndx).FR)
                        MyW.SpLJ(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                        MyW.SpLJ(I).gT(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gt / conv_C
                        MyW.SpLJ(I).gD(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gd / conv_C
                        MyW.SpLJ(I).e50(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).e50 / 100
                        MyW.SpLJ(I).k(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).kReese / conv_C * conv_LD2
                        MyW.SpLJ(I).OCR(0) = MyB.MyLayers(iL).OCR
                        MyW.SpLJ(I).Ko(MyN) = MyB.MyLayers(iL).Ko
                        MyW.SpLJ(I).fDM7 = MySoils(MyB.MyLayers(iL).LayerIndx).f
                        MyW.SpLJ(I).Kx(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Kz
                        MyW.nPoissonJ(I) = MySoils(MyB.MyLayers(iL).LayerIndx).v
                    Next

                    iL = 1
                    'Left side Load and Stiffness diagrams I-side
                    For I = 0 To MyW.Nd
                        ' Strict comparison: a node exactly at the next layer's EL stays in the
                        ' upper layer.
                        Do While iL + 1 <= n AndAlso MyW.RES.EL(I) < MyB.MyLayers(iL + 1).EL
                            iL = iL + 1
                        Loop
                        iL = Math.Min(iL, n)
                        MyW.SpLI(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                        MyW.SpLI(I).LayerIndex(MyN) = iL
                        MyW.SpLI(I).Fr(MyN) = RAD(MySoils(MyB.MyLayers(iL).LayerIndx).FR)
                        ' As in the single-layer path, any soil type other than 1 is marked
                        ' drained.
                        If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType <> 1 Then
                            MyW.SpLI(I).InitialUndrained(MyN) = False
                        Else
                            MyW.SpLI(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).IsUndrained
                        End If
                        MyW.SpLI(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                        MyW.SpLI(I).gT(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gt / conv_C
                        MyW.SpLI(I).gD(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gd / conv_C
                        MyW.SpLI(I).e50(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).e50 / 100
                        MyW.SpLI(I).k(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).kReese / conv_C * conv_LD2
                        MyW.SpLI(I).OCR(0) = MyB.MyLayers(iL).OCR
                        MyW.SpLI(I).Ko(MyN) = MyB.MyLayers(iL).Ko
                        MyW.SpLI(I).fDM7 = MySoils(MyB.MyLayers(iL).LayerIndx).f
                        MyW.SpLI(I).Kx(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Kz
                    Next
            End Select

        End Sub
        ''' <summary>
        ''' Mirrors the left setup for the SpRI and SpRJ records, with the same single-layer path
        ''' and the same two-pass layer search. Unlike the left setup, it writes no friction angle
        ''' or cohesion and applies no stage undrained override.
        ''' </summary>
        Public Shared Sub Setup_RightSoilSpringsStandardOneStage(ByRef MyB As Boring, ByRef MyW As WallResults, ByRef MySoils As List(Of Soil), ByRef MyN As Integer, ByRef DS As DesignSection)
            Dim I As Integer
            Dim n As Integer = MyB.Nlayers


            Dim conv_C As Double = 1000
            Dim conv_LD2 As Double = 12 * 12

            ' Same conversion factors as the left setup: unit weights are divided by conv_C, and
            ' stiffness is scaled by ConvC times ConvLD squared.
            conv_C = 1 / DS.ProjectInfo.ConvC
            conv_LD2 = DS.ProjectInfo.ConvLD ^ 2

            Dim iL As Integer = 1

            Select Case (n)
                Case 1
                    Try
                        For I = 0 To MyW.Nd
                            MyW.SpRI(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                            MyW.SpRJ(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx

                            MyW.SpRI(I).LayerIndex(MyN) = 1
                            MyW.SpRJ(I).LayerIndex(MyN) = 1

                            ' Non-type-1 soils are forced drained. Type-1 soils take the soil's
                            ' own IsUndrained flag.
                            If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType <> 1 Then
                                MyW.SpRI(I).InitialUndrained(MyN) = False
                                MyW.SpRJ(I).InitialUndrained(MyN) = False
                            Else
                                MyW.SpRI(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).IsUndrained
                                MyW.SpRJ(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).IsUndrained
                            End If
                            MyW.SpRI(I).gT(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gt / conv_C
                            MyW.SpRI(I).gD(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gd / conv_C
                            MyW.SpRI(I).e50(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).e50 / 100
                            MyW.SpRI(I).k(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).kReese / conv_C * conv_LD2
                            MyW.SpRI(I).OCR(0) = MyB.MyLayers(iL).OCR
                            MyW.SpRI(I).Ko(MyN) = MyB.MyLayers(iL).Ko

                            MyW.SpRJ(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                            MyW.SpRJ(I).gT(MyN) = MyW.SpRI(I).gT(MyN)
                            MyW.SpRJ(I).gD(MyN) = MyW.SpRI(I).gD(MyN)
                            MyW.SpRJ(I).e50(MyN) = MyW.SpRI(I).e50(MyN)
                            MyW.SpRJ(I).k(MyN) = MyW.SpRI(I).k(MyN)
                            MyW.SpRJ(I).OCR(0) = MyB.MyLayers(iL).OCR
                            MyW.SpRJ(I).Ko(MyN) = MyW.SpRI(I).Ko(MyN)

                            MyW.SpRI(I).Kx(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Kz
                            MyW.SpRJ(I).Kx(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Kz

                            MyW.SpRI(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx

                            ' These are the same Poisson arrays the left setup writes for the same
                            ' nodes, so the order of the two calls decides which side's soil stays
                            ' stored.
                            MyW.nPoissonI(I) = MySoils(MyB.MyLayers(iL).LayerIndx).v
                            MyW.nPoissonJ(I) = MySoils(MyB.MyLayers(iL).LayerIndx).v
                            MyW.SpRI(I).fDM7 = MySoils(MyB.MyLayers(iL).LayerIndx).f
                            MyW.SpRJ(I).fDM7 = MySoils(MyB.MyLayers(iL).LayerIndx).f
                        Next
                    Catch ex As Exception
                        MsgBox(ex.ToString, , Reports.lstr(5281))
                    End Try

                Case > 1
                    ' The J-side pass starts from the top layer and advances iL monotonically, as
                    ' on the left.
                    iL = 1
                    'Right Load and  Stiffness diagrams J-side
                    For I = 0 To MyW.Nd
                        ' The at-or-below test puts a boundary node in the lower layer on the J
                        ' side.
                        Do While iL + 1 <= n AndAlso MyW.RES.EL(I) <= MyB.MyLayers(iL + 1).EL
                            iL = iL + 1
                        Loop
                        iL = Math.Min(iL, n)
                        ' As on the left, only SoilType 1 changes the J undrained flag here.
                        If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType = 1 Then MyW.SpRJ(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).IsUndrained
                        MyW.SpRJ(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                        MyW.SpRJ(I).LayerIndex(MyN) = iL
                        MyW.SpRJ(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                        MyW.SpRJ(I).gT(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gt / conv_C
                        MyW.SpRJ(I).gD(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gd / conv_C
                        MyW.SpRJ(I).e50(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).e50 / 100
                        MyW.SpRJ(I).k(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).kReese / conv_C * conv_LD2
                        MyW.SpRJ(I).OCR(0) = MyB.MyLayers(iL).OCR
                        MyW.SpRJ(I).Ko(MyN) = MyB.MyLayers(iL).Ko

                        MyW.SpRJ(I).fDM7 = MySoils(MyB.MyLayers(iL).LayerIndx).f
                        MyW.SpRJ(I).Kx(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Kz
                        ' The right J pass writes nPoissonJ, replacing the value from any earlier
                        ' left setup.
                        MyW.nPoissonJ(I) = MySoils(MyB.MyLayers(iL).LayerIndx).v
                    Next

                    iL = 1
                    'Right Load and Stiffness diagrams I-side
                    For I = 0 To MyW.Nd
                        Do While iL + 1 <= n AndAlso MyW.RES.EL(I) < MyB.MyLayers(iL + 1).EL
                            iL = iL + 1
                        Loop
                        iL = Math.Min(iL, n)
                        MyW.SpRI(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                        MyW.SpRI(I).LayerIndex(MyN) = iL
                        If MySoils(MyB.MyLayers(iL).LayerIndx).SoilType <> 1 Then
                            MyW.SpRI(I).InitialUndrained(MyN) = False
                        Else
                            MyW.SpRI(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).IsUndrained
                        End If
                        MyW.SpRI(I).SoilIndex(MyN) = MyB.MyLayers(iL).LayerIndx
                        MyW.SpRI(I).gT(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gt / conv_C
                        MyW.SpRI(I).gD(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).gd / conv_C
                        MyW.SpRI(I).e50(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).e50 / 100
                        MyW.SpRI(I).k(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).kReese / conv_C * conv_LD2
                        MyW.SpRI(I).OCR(0) = MyB.MyLayers(iL).OCR
                        MyW.SpRI(I).Ko(MyN) = MyB.MyLayers(iL).Ko
                        MyW.SpRI(I).fDM7 = MySoils(MyB.MyLayers(iL).LayerIndx).f
                        MyW.SpRI(I).Kx(MyN) = MySoils(MyB.MyLayers(iL).LayerIndx).Kz
                        ' Unlike the left I-side pass, this one also writes nPoissonI.
                        MyW.nPoissonI(I) = MySoils(MyB.MyLayers(iL).LayerIndx).v
                    Next
            End Select

        End Sub

        ''' <summary>
        ''' Dispatches the stage's spring strength setup. UseCustomLineMode False calls the base
        ''' routine, and True calls the custom-line routine, which is the only one given P3. All
        ''' other arguments pass through ByRef, so either routine can replace the caller's
        ''' variables.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsOneStage(ByRef MyN As Integer, ByRef MyB As Boring,
                                                                        ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef Winst As WallInstance, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep)


            ' UseCustomLineMode and P3 are consumed here. Both routines receive MySoils and Soils
            ' as separate arguments.
            If UseCustomLineMode = False Then
                Call SetUp_SoilSpringStrengthsOneStage_BASE(MyN, MyB,
                                                                    MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, Windex, Winst, Soils)


            Else
                Call SetUp_SoilSpringStrengthsOneStage_CustomLine(MyN, MyB,
                                                                        MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, Windex, Winst, Soils, P3)


            End If

        End Sub
    End Class

End Module
