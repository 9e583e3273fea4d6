' Fills in per-stage soil spring properties for the four spring sets of one wall (SpLI, SpLJ,
' SpRI, SpRJ) at every node, then marks each spring active or submerged for each stage. The base
' routine walks the boring's layers against node elevations itself. The other three copy a boring,
' optionally rebuild it from layer lines and adjust it for soil zones, and hand each stage to the
' one-stage left and right setup routines. Every variant runs the property passes before the
' activation and water pass, so the flags are set on springs that already carry their soil data.
' Values live in arrays indexed by stage, shared through WallResults.
Imports HelixPile.cbios

Imports HelixPile.DeepEx2
Imports DeepExLinkCsharp
Imports HelixPile.ModBorings
Imports HelixPile.MODsoils
Imports HelixPile.MODwater

Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculatorSimple


        ''' <summary>
        ''' Takes the soil layer for each node straight from the boring, with no zones or layer
        ''' lines, and writes strength, stiffness and state values into all four spring sets for
        ''' every stage. It then sets activation from the stage surfaces and submersion from the
        ''' stage water levels, and lets the wall elements switch off springs above the current wall
        ''' top. Layers in MyB.MyLayers are read from index 1 upward.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStandardProp_BASE(ByRef MyB As Boring, ByRef MyW As WallResults,
                                                 ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance)

            Dim i As Integer
            Dim j As Integer
            Dim Lay As Integer
            Dim NSt As Integer
            Dim StW As Integer
            Dim MyWL, MyWR As Double
            Dim NL As Integer


            Lay = 1
            NL = MyB.Nlayers


            ' These starting values are overwritten from the project conversion factors just
            ' below.
            Dim LOF_Limit As Double = 1000
            Dim yR As Double = 144

            Dim a = DS.ProjectInfo.ConvC
            Dim b = DS.ProjectInfo.ConvLD
            ' Dividing by LOF_Limit multiplies by ConvC. With ConvC = 0.001 and ConvLD = 12,
            ' LOF_Limit = 1000 and yR = 144, so a unit weight of 120 becomes 0.12 and a kReese of
            ' 100 becomes 100 / 1000 * 144 = 14.4.
            LOF_Limit = (1 / a)

            yR = Math.Pow(b, 2)

            ' Soil properties are written once per stage. The layer a node falls in does not
            ' depend on the stage, so each stage gets the same values.
            For StW = 0 To MyST.Count - 1

                ' With no layers the GoTo lands on Jump, just before Next, and nothing is assigned
                ' for that stage.
                Select Case NL
                    Case 0
                        GoTo Jump
                    ' With one layer every node gets layer 1, so no elevation test is needed.
                    Case 1 'un solo materiale

                        Try
                            ' Nodes run from 0 to Nd inclusive, so each spring and Poisson array
                            ' needs Nd + 1 entries.
                            j = MyW.Nd
                            For i = 0 To j
                                MyW.SpLI(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                                MyW.SpLJ(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                                MyW.SpRI(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                                MyW.SpRJ(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                                MyW.SpLI(i).LayerIndex(StW) = 1
                                MyW.SpLJ(i).LayerIndex(StW) = 1
                                MyW.SpRI(i).LayerIndex(StW) = 1
                                MyW.SpRJ(i).LayerIndex(StW) = 1
                                MyW.SpLI(i).gT(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).gt / LOF_Limit
                                MyW.SpLI(i).gD(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).gd / LOF_Limit
                                ' e50 is stored divided by 100. A soil value of 2 becomes 0.02.
                                MyW.SpLI(i).e50(StW) = (MySoils(MyB.MyLayers(Lay).LayerIndx).e50) / 100
                                MyW.SpLI(i).k(StW) = (MySoils(MyB.MyLayers(Lay).LayerIndx).kReese / LOF_Limit) * yR
                                ' OCR goes into slot 0, not the stage slot, so every stage writes
                                ' the same entry.
                                MyW.SpLI(i).OCR(0) = MyB.MyLayers(Lay).OCR
                                MyW.SpLI(i).Ko(StW) = MyB.MyLayers(Lay).Ko

                                ' The other three sets copy from SpLI, so in the single-layer case
                                ' all four sides carry identical values.
                                MyW.SpLJ(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                                MyW.SpLJ(i).gT(StW) = MyW.SpLI(i).gT(StW)
                                MyW.SpLJ(i).gD(StW) = MyW.SpLI(i).gD(StW)
                                MyW.SpLJ(i).e50(StW) = MyW.SpLI(i).e50(StW)
                                MyW.SpLJ(i).k(StW) = MyW.SpLI(i).k(StW)
                                MyW.SpLJ(i).OCR(0) = MyB.MyLayers(Lay).OCR
                                MyW.SpLJ(i).Ko(StW) = MyW.SpLI(i).Ko(StW)

                                MyW.SpRJ(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                                MyW.SpRJ(i).gT(StW) = MyW.SpLI(i).gT(StW)
                                MyW.SpRJ(i).gD(StW) = MyW.SpLI(i).gD(StW)
                                MyW.SpRJ(i).e50(StW) = MyW.SpLI(i).e50(StW)
                                MyW.SpRJ(i).k(StW) = MyW.SpLI(i).k(StW)
                                MyW.SpRJ(i).OCR(0) = MyB.MyLayers(Lay).OCR
                                MyW.SpRJ(i).Ko(StW) = MyW.SpLI(i).Ko(StW)

                                ' Kx on the springs is taken from the soil's Kz field.
                                MyW.SpRI(i).Kx(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).Kz
                                MyW.SpRJ(i).Kx(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).Kz

                                MyW.SpRI(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                                MyW.SpRI(i).gT(StW) = MyW.SpLI(i).gT(StW)
                                MyW.SpRI(i).gD(StW) = MyW.SpLI(i).gD(StW)
                                MyW.SpRI(i).e50(StW) = MyW.SpLI(i).e50(StW)
                                MyW.SpRI(i).k(StW) = MyW.SpLI(i).k(StW)
                                MyW.SpRI(i).OCR(0) = MyB.MyLayers(Lay).OCR
                                MyW.SpRI(i).Ko(StW) = MyW.SpLI(i).Ko(StW)

                                MyW.nPoissonI(i) = MySoils(MyB.MyLayers(Lay).LayerIndx).v
                                MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(Lay).LayerIndx).v

                                ' fDM7 is not indexed by stage, so the last stage written is the
                                ' value that remains.
                                MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(Lay).LayerIndx).f
                                MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(Lay).LayerIndx).f
                                MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(Lay).LayerIndx).f
                                MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(Lay).LayerIndx).f

                                MyW.SpLI(i).Kx(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).Kz
                                MyW.SpLJ(i).Kx(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).Kz
                            Next

                        Catch ex As Exception
                            ' Any failure in the node loop shows the exception text in a message
                            ' box. The remaining nodes of that stage are skipped, and the next
                            ' stage still runs.
                            Dim str As String
                            str = ex.ToString
                            MsgBox(str, 0, lstr(5281))
                        End Try

                    Case Is > 1 'pluristrato
                        Lay = 1
                        j = MyW.Nd

                        ' The layer pointer only moves down, past every layer top the node lies
                        ' below. Nodes must therefore run from top to bottom, and layer tops must
                        ' fall as the index rises.
                        For i = 0 To j
                            ' The comparison is <=, so a J node exactly at the top of the next
                            ' layer moves into it. For example, if layer 2 starts at EL -5, a node
                            ' at -5 gets layer 2.
                            Do While Lay + 1 <= NL AndAlso MyW.RES.EL(i) <= MyB.MyLayers(Lay + 1).EL
                                Lay = Lay + 1
                            Loop
                            ' Lay cannot pass NL here, because the While test stops at NL.
                            Lay = Math.Min(Lay, NL)
                            NSt = MySoils(MyB.MyLayers(Lay).LayerIndx).SoilType
                            ' InitialUndrained on the J springs is written only for soil type 1.
                            ' For other soil types it keeps whatever it held before.
                            If NSt = 1 Then
                                MyW.SpLJ(i).InitialUndrained(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).IsUndrained
                                MyW.SpRJ(i).InitialUndrained(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).IsUndrained
                            End If
                            MyW.SpLJ(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                            MyW.SpRJ(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                            MyW.SpLJ(i).LayerIndex(StW) = Lay
                            MyW.SpRJ(i).LayerIndex(StW) = Lay
                            MyW.SpLJ(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                            MyW.SpLJ(i).gT(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).gt / LOF_Limit
                            MyW.SpLJ(i).gD(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).gd / LOF_Limit
                            MyW.SpLJ(i).e50(StW) = (MySoils(MyB.MyLayers(Lay).LayerIndx).e50) / 100
                            MyW.SpLJ(i).k(StW) = (MySoils(MyB.MyLayers(Lay).LayerIndx).kReese / LOF_Limit) * yR
                            MyW.SpLJ(i).OCR(0) = MyB.MyLayers(Lay).OCR
                            MyW.SpLJ(i).Ko(StW) = MyB.MyLayers(Lay).Ko
                            MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(Lay).LayerIndx).f
                            MyW.SpLJ(i).Kx(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).Kz

                            MyW.SpRJ(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                            MyW.SpRJ(i).gT(StW) = MyW.SpLJ(i).gT(StW)
                            MyW.SpRJ(i).gD(StW) = MyW.SpLJ(i).gD(StW)
                            MyW.SpRJ(i).e50(StW) = MyW.SpLJ(i).e50(StW)
                            MyW.SpRJ(i).k(StW) = MyW.SpLJ(i).k(StW)
                            MyW.SpRJ(i).OCR(0) = MyB.MyLayers(Lay).OCR
                            ' Ko is read from the layer again here, not copied from SpLJ, but it
                            ' is the same layer value.
                            MyW.SpRJ(i).Ko(StW) = MyB.MyLayers(Lay).Ko
                            MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(Lay).LayerIndx).v
                            MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(Lay).LayerIndx).f
                            MyW.SpRJ(i).Kx(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).Kz
                        Next

                        Lay = 1

                        j = MyW.Nd
                        For i = 0 To j
                            Do While Lay + 1 <= NL AndAlso MyW.RES.EL(i) < MyB.MyLayers(Lay + 1).EL
                                Lay = Lay + 1
                            Loop
                            Lay = Math.Min(Lay, NL)
                            MyW.SpLI(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                            MyW.SpRI(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                            MyW.SpLI(i).LayerIndex(StW) = Lay
                            MyW.SpRI(i).LayerIndex(StW) = Lay
                            NSt = MySoils(MyB.MyLayers(Lay).LayerIndx).SoilType
                            If NSt <> 1 Then
                                MyW.SpLI(i).InitialUndrained(StW) = False
                                MyW.SpRI(i).InitialUndrained(StW) = False
                            Else
                                MyW.SpLI(i).InitialUndrained(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).IsUndrained
                                MyW.SpRI(i).InitialUndrained(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).IsUndrained
                            End If

                            MyW.SpLI(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                            MyW.SpLI(i).gT(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).gt / LOF_Limit
                            MyW.SpLI(i).gD(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).gd / LOF_Limit
                            MyW.SpLI(i).e50(StW) = (MySoils(MyB.MyLayers(Lay).LayerIndx).e50) / 100
                            MyW.SpLI(i).k(StW) = (MySoils(MyB.MyLayers(Lay).LayerIndx).kReese / LOF_Limit) * yR
                            MyW.SpLI(i).OCR(0) = MyB.MyLayers(Lay).OCR
                            MyW.SpLI(i).Ko(StW) = MyB.MyLayers(Lay).Ko
                            MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(Lay).LayerIndx).f
                            MyW.SpLI(i).Kx(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).Kz

                            MyW.SpRI(i).SoilIndex(StW) = MyB.MyLayers(Lay).LayerIndx
                            MyW.SpRI(i).gT(StW) = MyW.SpLI(i).gT(StW)
                            MyW.SpRI(i).gD(StW) = MyW.SpLI(i).gD(StW)
                            MyW.SpRI(i).e50(StW) = MyW.SpLI(i).e50(StW)
                            MyW.SpRI(i).k(StW) = MyW.SpLI(i).k(StW)
                            MyW.SpRI(i).OCR(0) = MyB.MyLayers(Lay).OCR
                            MyW.SpRI(i).Ko(StW) = MyB.MyLayers(Lay).Ko
                            MyW.nPoissonI(i) = MySoils(MyB.MyLayers(Lay).LayerIndx).v
                            MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(Lay).LayerIndx).f
                            MyW.SpRI(i).Kx(StW) = MySoils(MyB.MyLayers(Lay).LayerIndx).Kz
                        Next

                End Select

' The label sits inside the stage loop, so the GoTo only skips to the next stage.
Jump:

            Next

            ' The second pass sets the per-stage activation and submersion flags. It relies on the
            ' property pass above having finished for all stages.
            Dim bcW, EcW As Integer
            Dim WL As Double

            For StW = 0 To MyST.Count - 1

                ' The left side is judged against the last point of SurfaceL, and the right side
                ' against the first point of SurfaceR (EcW = 0).
                bcW = MyST(StW).SurfaceL.GetUpperBound(0)
                EcW = 0

                ' Z gives the left water level and Zexc the right one. A custom water surface
                ' replaces both: the left level is taken at the wall x, and the right level at the
                ' x of the first SurfaceR point.
                WL = MyST(StW).Water.Z
                Dim WLR As Double = (MyST(StW).Water.Zexc)
                If MyST(StW).Water.UseCustomSurface = True Then
                    WL = MyST(StW).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    WLR = MyST(StW).Water.CustomSurface.Y_Surface(MyST(StW).SurfaceR(0).X)
                End If


                For Z = 0 To MyW.Nd

                    ' Activation is changed only when CheckActivationsB is True. Otherwise
                    ' IsActive keeps its earlier values and only submersion is updated.
                    If CheckActivationsB = True Then

                        ' A node below the surface has both springs on, and a node above it has
                        ' both off.
                        If MyW.RES.EL(Z) < MyST(StW).SurfaceL(bcW).Y Then
                            MyW.SpLI(Z).IsActive(StW) = True
                            MyW.SpLJ(Z).IsActive(StW) = True
                        End If
                        If MyW.RES.EL(Z) > MyST(StW).SurfaceL(bcW).Y Then
                            MyW.SpLI(Z).IsActive(StW) = False
                            MyW.SpLJ(Z).IsActive(StW) = False
                        End If
                        If MyW.RES.EL(Z) = MyST(StW).SurfaceL(bcW).Y Then
                            MyW.SpLI(Z).IsActive(StW) = False
                            MyW.SpLJ(Z).IsActive(StW) = True

                        End If
                        If MyW.RES.EL(Z) < MyST(StW).SurfaceR(EcW).Y Then
                            MyW.SpRI(Z).IsActive(StW) = True
                            MyW.SpRJ(Z).IsActive(StW) = True
                        End If
                        If MyW.RES.EL(Z) > MyST(StW).SurfaceR(EcW).Y Then
                            MyW.SpRI(Z).IsActive(StW) = False
                            MyW.SpRJ(Z).IsActive(StW) = False
                        End If
                        If MyW.RES.EL(Z) = MyST(StW).SurfaceR(EcW).Y Then
                            MyW.SpRI(Z).IsActive(StW) = False
                            MyW.SpRJ(Z).IsActive(StW) = True

                        End If
                    End If

                    ' Both flags are cleared first, so a stage never keeps an earlier True. A node
                    ' counts as submerged only when it lies strictly below the level: a node at
                    ' the water level is dry.
                    MyW.SpLI(Z).IsSubmerged(StW) = False
                    MyW.SpLJ(Z).IsSubmerged(StW) = False
                    If MyW.RES.EL(Z) < WL Then
                        MyW.SpLI(Z).IsSubmerged(StW) = True
                        MyW.SpLJ(Z).IsSubmerged(StW) = True
                    End If
                    MyW.SpRI(Z).IsSubmerged(StW) = False
                    MyW.SpRJ(Z).IsSubmerged(StW) = False
                    If MyW.RES.EL(Z) < WLR Then
                        MyW.SpRI(Z).IsSubmerged(StW) = True
                        MyW.SpRJ(Z).IsSubmerged(StW) = True
                    End If
                Next

                ' The wall-top deactivation runs after this stage's flags are set, so it has the
                ' final say on those springs. Any exception it throws is discarded, and the loop
                ' continues.
                Try
                    If DS.WallElements IsNot Nothing Then
                        ' The call is made through element 0 but is given the whole element list,
                        ' along with the staging for this wall index.
                        DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(StW, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                    End If
                Catch ex As Exception

                End Try

            Next

        End Sub

        ''' <summary>
        ''' This variant adjusts the boring for soil zones stage by stage, then uses the shared
        ''' one-stage routines for the left and right springs. Activation follows one general ground
        ''' surface for both sides. It has no wall-top deactivation step.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStandardProp_BASE_WithZones(ByRef MyB1 As Boring, ByRef MyW As WallResults,
                                                           ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer)

            Dim i As Integer
            Dim j As Integer

            Dim NSt As Integer
            Dim StW As Integer

            Dim MyWL, MyWR As Double

            ' Here NL is the last stage index, not a layer count.
            Dim NL As Integer = MyST.Count - 1

            Dim bcW, EcW, WL As Double

            Dim MyWE As MOD_WallElements.WallElement
            ' B is a scratch boring. MyB1 is copied into it at the start of every stage, so zone
            ' changes made for one stage never carry into the next.
            Dim B As New MOD_BoringClass.Boring(False, False)
            For StW = 0 To MyST.Count - 1
                MyB1.CopyTo(B, False, False)
                ' Zones are applied at the wall's x position for the current stage before the left
                ' springs are set up.
                MOD_SoilZone.SoilZone.AdjustBoringForZones(B, StW, MyW.RES.x, MySoils, DS.SoilZones)
                Setup_LeftSoilSpringsStandardOneStage(B, MyW, MySoils, StW, DS)
            Next

            ' The right pass repeats the copy and zone adjustment on its own rather than reusing
            ' the left pass's B, which by then holds the last stage's adjustments.
            For StW = 0 To MyST.Count - 1
                MyB1.CopyTo(B, False, False)
                MOD_SoilZone.SoilZone.AdjustBoringForZones(B, StW, MyW.RES.x, MySoils, DS.SoilZones)
                Setup_RightSoilSpringsStandardOneStage(B, MyW, MySoils, StW, DS)
            Next

            For StW = 0 To MyST.Count - 1
                bcW = MyST(StW).SurfaceL.GetUpperBound(0)

                WL = MyST(StW).Water.Z
                Dim WLR As Double = (MyST(StW).Water.Zexc)
                ' With a custom water surface, both the left and the right levels are taken at the
                ' wall x.
                If MyST(StW).Water.UseCustomSurface = True Then
                    WL = MyST(StW).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    WLR = MyST(StW).Water.CustomSurface.Y_Surface(MyW.RES.x)
                End If

                Dim YTL = MOD_SVE.Y_SurfaceGeneral(StW, MyW.RES.x, DS, Project3D)
                For Z = 0 To MyW.Nd

                    If CheckActivationsB = True Then

                        If MyW.RES.EL(Z) < YTL Then
                            MyW.SpLI(Z).IsActive(StW) = True
                            MyW.SpLJ(Z).IsActive(StW) = True
                        End If
                        If MyW.RES.EL(Z) > YTL Then
                            MyW.SpLI(Z).IsActive(StW) = False
                            MyW.SpLJ(Z).IsActive(StW) = False
                        End If
                        If MyW.RES.EL(Z) = YTL Then
                            MyW.SpLI(Z).IsActive(StW) = False
                            MyW.SpLJ(Z).IsActive(StW) = True

                        End If
                        If MyW.RES.EL(Z) < YTL Then
                            MyW.SpRI(Z).IsActive(StW) = True
                            MyW.SpRJ(Z).IsActive(StW) = True
                        End If
                        If MyW.RES.EL(Z) > YTL Then
                            MyW.SpRI(Z).IsActive(StW) = False
                            MyW.SpRJ(Z).IsActive(StW) = False
                        End If
                        If MyW.RES.EL(Z) = YTL Then
                            MyW.SpRI(Z).IsActive(StW) = False
                            MyW.SpRJ(Z).IsActive(StW) = True

                        End If
                    End If

                    ' Submersion is cleared, then set only strictly below each level, as in the
                    ' base routine.
                    MyW.SpLI(Z).IsSubmerged(StW) = False
                    MyW.SpLJ(Z).IsSubmerged(StW) = False
                    If MyW.RES.EL(Z) < WL Then
                        MyW.SpLI(Z).IsSubmerged(StW) = True
                        MyW.SpLJ(Z).IsSubmerged(StW) = True
                    End If
                    MyW.SpRI(Z).IsSubmerged(StW) = False
                    MyW.SpRJ(Z).IsSubmerged(StW) = False
                    If MyW.RES.EL(Z) < WLR Then
                        MyW.SpRI(Z).IsSubmerged(StW) = True
                        MyW.SpRJ(Z).IsSubmerged(StW) = True
                    End If
                Next

            Next
        End Sub

        ''' <summary>
        ''' This variant builds the boring from the project's layer lines at the wall x, then fills
        ''' in left and right springs per stage through the shared one-stage routines. Activation
        ''' and water flags follow the other variants, and no zone adjustment is made.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStandardPropCustomLayerLines(MyB1 As Boring, ByRef MyW As WallResults,
                                                                       ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)

            Dim i As Integer
            Dim j As Integer
            Dim Lay As Integer
            Dim NSt As Integer
            Dim StW As Integer
            Dim MyWL, MyWR As Double


            ' MyB1 is copied into B, and everything below reads and rebuilds the copy instead of
            ' MyB1.
            Dim B As New Boring(False, False)
            MyB1.CopyTo(B, False, False)
            Dim BL = B.Nlayers

            Dim NL As Integer = MyST.Count - 1

            ' The first layer line builds an equivalent boring at the wall x into B, and the left
            ' pass then uses that B for every stage.
            Dim MyLL = DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.RES.x, DS, B, MySoils, P3)


            Dim bcW, EcW, WL As Double

            Dim MyWE As MOD_WallElements.WallElement


            For StW = 0 To MyST.Count - 1


                Setup_LeftSoilSpringsStandardOneStage(B, MyW, MySoils, StW, DS)


            Next
            ' The equivalent boring is generated again into B before the right pass, and BL is
            ' re-read from the result.
            Dim MyLR = DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.RES.x, DS, B, MySoils, P3)
            BL = B.Nlayers
            For StW = 0 To MyST.Count - 1
                Setup_RightSoilSpringsStandardOneStage(B, MyW, MySoils, StW, DS)
            Next

            ' NL is the last stage index, so this loop covers the same stages as the two passes
            ' above.
            For StW = 0 To NL
                bcW = MyST(StW).SurfaceL.GetUpperBound(0)

                WL = MyST(StW).Water.Z

                Dim WLR As Double = (MyST(StW).Water.Zexc)
                If MyST(StW).Water.UseCustomSurface = True Then
                    WL = MyST(StW).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    WLR = MyST(StW).Water.CustomSurface.Y_Surface(MyW.RES.x)
                End If


                ' Y_SurfaceGeneral receives P3 here, where the zone variant above passes
                ' Project3D.
                Dim YTL = MOD_SVE.Y_SurfaceGeneral(StW, MyW.RES.x, DS, P3)

                For Z = 0 To MyW.Nd

                    If CheckActivationsB = True Then

                        If MyW.RES.EL(Z) < YTL Then
                            MyW.SpLI(Z).IsActive(StW) = True
                            MyW.SpLJ(Z).IsActive(StW) = True
                        End If
                        If MyW.RES.EL(Z) > YTL Then
                            MyW.SpLI(Z).IsActive(StW) = False
                            MyW.SpLJ(Z).IsActive(StW) = False
                        End If
                        If MyW.RES.EL(Z) = YTL Then
                            MyW.SpLI(Z).IsActive(StW) = False
                            MyW.SpLJ(Z).IsActive(StW) = True

                        End If
                        If MyW.RES.EL(Z) < YTL Then
                            MyW.SpRI(Z).IsActive(StW) = True
                            MyW.SpRJ(Z).IsActive(StW) = True
                        End If
                        If MyW.RES.EL(Z) > YTL Then
                            MyW.SpRI(Z).IsActive(StW) = False
                            MyW.SpRJ(Z).IsActive(StW) = False
                        End If
                        If MyW.RES.EL(Z) = YTL Then
                            MyW.SpRI(Z).IsActive(StW) = False
                            MyW.SpRJ(Z).IsActive(StW) = True

                        End If
                    End If

                    ' A node at the water level is not submerged, since only a strictly lower
                    ' elevation sets the flag.
                    MyW.SpLI(Z).IsSubmerged(StW) = False
                    MyW.SpLJ(Z).IsSubmerged(StW) = False
                    If MyW.RES.EL(Z) < WL Then
                        MyW.SpLI(Z).IsSubmerged(StW) = True
                        MyW.SpLJ(Z).IsSubmerged(StW) = True
                    End If
                    MyW.SpRI(Z).IsSubmerged(StW) = False
                    MyW.SpRJ(Z).IsSubmerged(StW) = False
                    If MyW.RES.EL(Z) < WLR Then
                        MyW.SpRI(Z).IsSubmerged(StW) = True
                        MyW.SpRJ(Z).IsSubmerged(StW) = True
                    End If
                Next

            Next
        End Sub


        ''' <summary>
        ''' Combines both approaches. The boring comes from the layer lines at the wall x and is
        ''' then adjusted for soil zones separately for each stage, once for the left pass and once
        ''' for the right.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStandardPropCustomLayerLines_WitZones(MyB1 As Boring, ByRef MyW As WallResults,
                                                                       ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)

            Dim i As Integer
            Dim j As Integer
            Dim Lay As Integer
            Dim NSt As Integer
            Dim StW As Integer
            Dim MyWL, MyWR As Double

            ' B is the per-stage working copy and BR holds the layer-line result. MyB1 is copied
            ' into B only once, and that copy is overwritten by BR in each stage.
            Dim B As New Boring(False, False)

            MyB1.CopyTo(B, False, False)
            Dim BL = B.Nlayers

            Dim NL As Integer = MyST.Count - 1

            Dim BR As New MOD_BoringClass.Boring(False, False)
            ' The layer lines write the equivalent boring into the new, empty BR, not into the
            ' copy of MyB1.
            Dim MyLL = DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.RES.x, DS, BR, MySoils, P3)


            Dim bcW, EcW, WL As Double

            Dim MyWE As MOD_WallElements.WallElement


            For StW = 0 To MyST.Count - 1
                ' Copying BR into B at the start of each stage means zone adjustments always start
                ' from the unmodified layer-line boring.
                BR.CopyTo(B, False, False)
                MOD_SoilZone.SoilZone.AdjustBoringForZones(B, StW, MyW.RES.x, MySoils, DS.SoilZones)
                Setup_LeftSoilSpringsStandardOneStage(B, MyW, MySoils, StW, DS)


            Next
            ' BR is generated again before the right pass, and each stage again copies and
            ' zone-adjusts it.
            Dim MyLR = DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.RES.x, DS, BR, MySoils, P3)
            For StW = 0 To MyST.Count - 1
                BR.CopyTo(B, False, False)
                MOD_SoilZone.SoilZone.AdjustBoringForZones(B, StW, MyW.RES.x, MySoils, DS.SoilZones)
                Setup_RightSoilSpringsStandardOneStage(B, MyW, MySoils, StW, DS)
            Next

            ' This is the same activation and submersion pass as in the other variants, with the
            ' surface and water levels taken at the wall x.
            For StW = 0 To NL
                bcW = MyST(StW).SurfaceL.GetUpperBound(0)

                WL = MyST(StW).Water.Z
                Dim WLR As Double = (MyST(StW).Water.Zexc)
                If MyST(StW).Water.UseCustomSurface = True Then
                    WL = MyST(StW).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    WLR = MyST(StW).Water.CustomSurface.Y_Surface(MyW.RES.x)
                End If

                ' As in the layer-line variant, the surface is evaluated with P3.
                Dim YTL = MOD_SVE.Y_SurfaceGeneral(StW, MyW.RES.x, DS, P3)

                For Z = 0 To MyW.Nd

                    If CheckActivationsB = True Then

                        If MyW.RES.EL(Z) < YTL Then
                            MyW.SpLI(Z).IsActive(StW) = True
                            MyW.SpLJ(Z).IsActive(StW) = True
                        End If
                        If MyW.RES.EL(Z) > YTL Then
                            MyW.SpLI(Z).IsActive(StW) = False
                            MyW.SpLJ(Z).IsActive(StW) = False
                        End If
                        If MyW.RES.EL(Z) = YTL Then
                            MyW.SpLI(Z).IsActive(StW) = False
                            MyW.SpLJ(Z).IsActive(StW) = True

                        End If
                        If MyW.RES.EL(Z) < YTL Then
                            MyW.SpRI(Z).IsActive(StW) = True
                            MyW.SpRJ(Z).IsActive(StW) = True
                        End If
                        If MyW.RES.EL(Z) > YTL Then
                            MyW.SpRI(Z).IsActive(StW) = False
                            MyW.SpRJ(Z).IsActive(StW) = False
                        End If
                        If MyW.RES.EL(Z) = YTL Then
                            MyW.SpRI(Z).IsActive(StW) = False
                            MyW.SpRJ(Z).IsActive(StW) = True

                        End If
                    End If

                    ' Flags are cleared each stage, and set only for nodes strictly below the left
                    ' or right water level.
                    MyW.SpLI(Z).IsSubmerged(StW) = False
                    MyW.SpLJ(Z).IsSubmerged(StW) = False
                    If MyW.RES.EL(Z) < WL Then
                        MyW.SpLI(Z).IsSubmerged(StW) = True
                        MyW.SpLJ(Z).IsSubmerged(StW) = True
                    End If
                    MyW.SpRI(Z).IsSubmerged(StW) = False
                    MyW.SpRJ(Z).IsSubmerged(StW) = False
                    If MyW.RES.EL(Z) < WLR Then
                        MyW.SpRI(Z).IsSubmerged(StW) = True
                        MyW.SpRJ(Z).IsSubmerged(StW) = True
                    End If
                Next

            Next
        End Sub


    End Class


End Module
