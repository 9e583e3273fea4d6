Imports HelixPile.DcPile
Imports HelixPile.XSectionManager
Imports MathNet.Numerics
Imports MathNet.Numerics.Integration
Imports HelixPile.SectionsProcessing
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Fills every node's four springs from boring MyB for every stage, then sets the activity and
    ''' submersion flags. With one layer, all nodes take layer 1. With more layers, each node's
    ''' layer is found by walking down the layers as elevation drops. A boring with zero layers
    ''' matches neither Case, so it writes no soil values but still runs the flag pass.
    ''' </summary>
    Sub SetUp_SoilSpringStandardProp_BASE(ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As MOD_WallResults.WallInstance)
        Dim g_STi As Integer
        Dim I As Integer = 0
        Dim Nlayers As Integer
        Dim g As Integer = 1
        Nlayers = MyB.Nlayers
        Dim ubi As Integer
        Dim l As Integer
        Dim ubstage As Integer = MyST.Count - 1
        Dim g_stwaterleft As Double
        Dim g_stwaterleftcont As Double
        ' These starting values are always replaced by the project's conversion factors two lines
        ' below.
        Dim ConvCinv As Double = 1000
        Dim ConvLD2 As Double = 144
        ' Because ConvCinv is 1/ConvC, dividing by it multiplies by ConvC. With ConvC = 2 and
        ' ConvLD = 3, ConvCinv = 0.5, so a gt of 10 gives gT = 20, and a kReese of 1 gives k = 1 /
        ' 0.5 * 9 = 18.
        ConvCinv = 1 / DS.ProjectInfo.ConvC
        ConvLD2 = DS.ProjectInfo.ConvLD ^ 2

        ' MyB does not change between stages in this method, so every stage gets the same layer
        ' assignment, written into that stage's slot of each per-stage array.
        For iStage As Integer = 0 To MyST.Count - 1
            Select Case Nlayers
                Case 1
                    Try
                        ' Every node from 0 to Nd gets layer g = 1 on both sides, with LayerIndex
                        ' fixed at 1. SpLI is filled from the soil list, and the other three
                        ' springs copy its converted values, so SpLI must be written first.
                        For i = 0 To MyW.Nd
                            MyW.SpLI(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                            MyW.SpLJ(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                            MyW.SpRI(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                            MyW.SpRJ(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                            MyW.SpLI(i).LayerIndex(iStage) = 1
                            MyW.SpLJ(i).LayerIndex(iStage) = 1
                            MyW.SpRI(i).LayerIndex(iStage) = 1
                            MyW.SpRJ(i).LayerIndex(iStage) = 1
                            MyW.SpLI(i).gT(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).gt / ConvCinv
                            MyW.SpLI(i).gD(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).gd / ConvCinv
                            ' e50 is divided by 100, so an input of 2 is stored as 0.02.
                            MyW.SpLI(i).e50(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).e50 / 100
                            MyW.SpLI(i).k(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).kReese / ConvCinv * ConvLD2
                            MyW.SpLI(i).OCR(0) = MyB.MyLayers(g).OCR
                            MyW.SpLI(i).Ko(iStage) = MyB.MyLayers(g).Ko
                            MyW.SpLJ(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                            MyW.SpLJ(i).gT(iStage) = MyW.SpLI(i).gT(iStage)
                            MyW.SpLJ(i).gD(iStage) = MyW.SpLI(i).gD(iStage)
                            MyW.SpLJ(i).e50(iStage) = MyW.SpLI(i).e50(iStage)
                            MyW.SpLJ(i).k(iStage) = MyW.SpLI(i).k(iStage)
                            MyW.SpLJ(i).OCR(0) = MyB.MyLayers(g).OCR
                            MyW.SpLJ(i).Ko(iStage) = MyW.SpLI(i).Ko(iStage)
                            MyW.SpRJ(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                            MyW.SpRJ(i).gT(iStage) = MyW.SpLI(i).gT(iStage)
                            MyW.SpRJ(i).gD(iStage) = MyW.SpLI(i).gD(iStage)
                            MyW.SpRJ(i).e50(iStage) = MyW.SpLI(i).e50(iStage)
                            MyW.SpRJ(i).k(iStage) = MyW.SpLI(i).k(iStage)
                            MyW.SpRJ(i).OCR(0) = MyB.MyLayers(g).OCR
                            MyW.SpRJ(i).Ko(iStage) = MyW.SpLI(i).Ko(iStage)
                            ' The right springs take Kx from the soil's Kz, the same value the
                            ' left springs get below.
                            MyW.SpRI(i).Kx(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).Kz
                            MyW.SpRJ(i).Kx(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).Kz


                            MyW.SpRI(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                            MyW.SpRI(i).gT(iStage) = MyW.SpLI(i).gT(iStage)
                            MyW.SpRI(i).gD(iStage) = MyW.SpLI(i).gD(iStage)
                            MyW.SpRI(i).e50(iStage) = MyW.SpLI(i).e50(iStage)
                            MyW.SpRI(i).k(iStage) = MyW.SpLI(i).k(iStage)
                            MyW.SpRI(i).OCR(0) = MyB.MyLayers(g).OCR
                            MyW.SpRI(i).Ko(iStage) = MyW.SpLI(i).Ko(iStage)
                            MyW.nPoissonI(i) = MySoils(MyB.MyLayers(g).LayerIndx).v
                            MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(g).LayerIndx).v
                            MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(g).LayerIndx).f
                            MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(g).LayerIndx).f
                            MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(g).LayerIndx).f
                            MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(g).LayerIndx).f
                            MyW.SpLI(i).Kx(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).Kz
                            MyW.SpLJ(i).Kx(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).Kz
                        Next
                    Catch ex As Exception
                        ' An error in the single-layer fill is shown in a message box and the rest
                        ' of this stage's nodes are skipped. The stage loop then continues with
                        ' the next stage, and the flag pass still runs.
                        MsgBox(ex.ToString, , Reports.lstr(5281))
                    End Try


                Case > 1
                    ' g is reset so that each stage starts the J-spring walk at the top layer.
                    g = 1
                    '******** LEFT *************
                    '*************Links with LayerIndex************************
                    For i = 0 To MyW.Nd

                        ' g only ever moves down, past as many layers as a node needs, and never back
                        ' up. The walk therefore relies on EL(i) falling as i rises.
                        ' This loop fills the J springs on both sides. A node exactly on the
                        ' top of the next layer (<=) is placed in that lower layer.
                        Do While g + 1 <= Nlayers AndAlso MyW.RES.EL(i) <= MyB.MyLayers(g + 1).EL
                            g = g + 1
                        Loop
                        g = Math.Min(g, Nlayers)

                        ' For a non-clay layer, the J springs' InitialUndrained is not written
                        ' here, whereas the I-spring loop below sets it False.
                        If MySoils(MyB.MyLayers(g).LayerIndx).SoilType = MODsoils.SoilTypes.Clay Then
                            MyW.SpLJ(i).InitialUndrained(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).IsUndrained
                            MyW.SpRJ(i).InitialUndrained(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).IsUndrained

                        End If
                        MyW.SpLJ(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                        MyW.SpRJ(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                        ' LayerIndex stores the position g within the boring, while SoilIndex
                        ' stores that layer's index into MySoils.
                        MyW.SpLJ(i).LayerIndex(iStage) = g
                        MyW.SpRJ(i).LayerIndex(iStage) = g
                        MyW.SpLJ(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                        ' SpLJ is filled from the soil list first, and the SpRJ lines below copy
                        ' gT, gD, e50 and k from it, so this order must stay.
                        MyW.SpLJ(i).gT(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).gt / ConvCinv
                        MyW.SpLJ(i).gD(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).gd / ConvCinv
                        MyW.SpLJ(i).e50(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).e50 / 100
                        MyW.SpLJ(i).k(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).kReese / ConvCinv * ConvLD2
                        MyW.SpLJ(i).OCR(0) = MyB.MyLayers(g).OCR
                        MyW.SpLJ(i).Ko(iStage) = MyB.MyLayers(g).Ko
                        MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(g).LayerIndx).f
                        MyW.SpLJ(i).Kx(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).Kz

                        MyW.SpRJ(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                        MyW.SpRJ(i).gT(iStage) = MyW.SpLJ(i).gT(iStage)
                        MyW.SpRJ(i).gD(iStage) = MyW.SpLJ(i).gD(iStage)
                        MyW.SpRJ(i).e50(iStage) = MyW.SpLJ(i).e50(iStage)
                        MyW.SpRJ(i).k(iStage) = MyW.SpLJ(i).k(iStage)
                        MyW.SpRJ(i).OCR(0) = MyB.MyLayers(g).OCR
                        MyW.SpRJ(i).Ko(iStage) = MyB.MyLayers(g).Ko
                        MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(g).LayerIndx).v
                        MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(g).LayerIndx).f
                        MyW.SpRJ(i).Kx(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).Kz

                    Next

                    ' The I-spring walk restarts from layer 1 and runs over all nodes again,
                    ' independently of the J-spring walk.
                    g = 1
                    '******** RIGHT *************
                    '*************Links with LayerIndex************************
                    For i = 0 To MyW.Nd

                        Do While g + 1 <= Nlayers AndAlso MyW.RES.EL(i) < MyB.MyLayers(g + 1).EL
                            g = g + 1
                        Loop
                        g = Math.Min(g, Nlayers)

                        MyW.SpLI(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                        MyW.SpRI(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                        MyW.SpLI(i).LayerIndex(iStage) = g
                        MyW.SpRI(i).LayerIndex(iStage) = g

                        If MySoils(MyB.MyLayers(g).LayerIndx).SoilType = MODsoils.SoilTypes.Clay Then
                            MyW.SpLI(i).InitialUndrained(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).IsUndrained
                            MyW.SpRI(i).InitialUndrained(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).IsUndrained
                        Else
                            MyW.SpLI(i).InitialUndrained(iStage) = False
                            MyW.SpRI(i).InitialUndrained(iStage) = False

                        End If

                        MyW.SpLI(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                        ' SpLI is written before SpRI, which copies gT, gD, e50 and k from it.
                        MyW.SpLI(i).gT(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).gt / ConvCinv
                        MyW.SpLI(i).gD(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).gd / ConvCinv
                        MyW.SpLI(i).e50(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).e50 / 100
                        MyW.SpLI(i).k(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).kReese / ConvCinv * ConvLD2
                        MyW.SpLI(i).OCR(0) = MyB.MyLayers(g).OCR
                        MyW.SpLI(i).Ko(iStage) = MyB.MyLayers(g).Ko
                        MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(g).LayerIndx).f
                        MyW.SpLI(i).Kx(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).Kz
                        MyW.SpRI(i).SoilIndex(iStage) = MyB.MyLayers(g).LayerIndx
                        MyW.SpRI(i).gT(iStage) = MyW.SpLI(i).gT(iStage)
                        MyW.SpRI(i).gD(iStage) = MyW.SpLI(i).gD(iStage)
                        MyW.SpRI(i).e50(iStage) = MyW.SpLI(i).e50(iStage)
                        MyW.SpRI(i).k(iStage) = MyW.SpLI(i).k(iStage)
                        MyW.SpRI(i).OCR(0) = MyB.MyLayers(g).OCR
                        MyW.SpRI(i).Ko(iStage) = MyB.MyLayers(g).Ko
                        MyW.nPoissonI(i) = MySoils(MyB.MyLayers(g).LayerIndx).v
                        MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(g).LayerIndx).f
                        MyW.SpRI(i).Kx(iStage) = MySoils(MyB.MyLayers(g).LayerIndx).Kz


                    Next


            End Select
        Next

        '************ACTIVETRUTH*********************************
        For g_STi = 0 To ubstage
            ' ubi is the last index of the stage's left surface, and l stays 0. The left springs
            ' are therefore judged against the last left-surface point, and the right springs
            ' against the first right-surface point.
            ubi = MyST(g_STi).SurfaceL.GetUpperBound(0)
            l = 0
            ' Left submersion uses Water.Z and right submersion uses Water.Zexc. If the stage has
            ' a custom water surface, it is evaluated instead, at the wall's x for the left and at
            ' the first right-surface point's x for the right.
            g_stwaterleft = MyST(g_STi).Water.Z
            g_stwaterleftcont = MyST(g_STi).Water.Zexc

            If MyST(g_STi).Water.UseCustomSurface Then
                g_stwaterleft = MyST(g_STi).Water.CustomSurface.Y_Surface(MyW.RES.x)
                g_stwaterleftcont = MyST(g_STi).Water.CustomSurface.Y_Surface(MyST(g_STi).SurfaceR(0).X)
            End If
            '******** LEFT *************



            For i = 0 To MyW.Nd
                ' When CheckActivationsB is False, IsActive keeps whatever it held for this stage,
                ' and only submersion is rewritten.
                If CheckActivationsB Then
                    ' The three tests are exclusive. Below the surface both springs are active,
                    ' above it both are inactive, and a node exactly at the surface keeps only its
                    ' J spring active. For a surface at EL 100, nodes at 95, 100 and 105 give I/J
                    ' of on/on, off/on and off/off.
                    If MyW.RES.EL(i) < MyST(g_STi).SurfaceL(ubi).Y Then
                        MyW.SpLI(i).IsActive(g_STi) = True
                        MyW.SpLJ(i).IsActive(g_STi) = True
                    End If
                    If MyW.RES.EL(i) > MyST(g_STi).SurfaceL(ubi).Y Then
                        MyW.SpLI(i).IsActive(g_STi) = False
                        MyW.SpLJ(i).IsActive(g_STi) = False
                    End If
                    If MyW.RES.EL(i) = MyST(g_STi).SurfaceL(ubi).Y Then
                        MyW.SpLI(i).IsActive(g_STi) = False
                        MyW.SpLJ(i).IsActive(g_STi) = True
                    End If
                    ' The right side follows the same three-way rule, measured against the
                    ' elevation of the first right-surface point.
                    If MyW.RES.EL(i) < MyST(g_STi).SurfaceR(l).Y Then
                        MyW.SpRI(i).IsActive(g_STi) = True
                        MyW.SpRJ(i).IsActive(g_STi) = True
                    End If
                    If MyW.RES.EL(i) > MyST(g_STi).SurfaceR(l).Y Then
                        MyW.SpRI(i).IsActive(g_STi) = False
                        MyW.SpRJ(i).IsActive(g_STi) = False
                    End If
                    If MyW.RES.EL(i) = MyST(g_STi).SurfaceR(l).Y Then
                        MyW.SpRI(i).IsActive(g_STi) = False
                        MyW.SpRJ(i).IsActive(g_STi) = True
                    End If
                End If

                ' Submersion is cleared first and set only when the node is strictly below the
                ' water level, so a node exactly at the water level counts as not submerged.
                MyW.SpLI(i).IsSubmerged(g_STi) = False
                MyW.SpLJ(i).IsSubmerged(g_STi) = False
                If MyW.RES.EL(i) < g_stwaterleft Then
                    MyW.SpLI(i).IsSubmerged(g_STi) = True
                    MyW.SpLJ(i).IsSubmerged(g_STi) = True
                End If
                MyW.SpRI(i).IsSubmerged(g_STi) = False
                MyW.SpRJ(i).IsSubmerged(g_STi) = False
                If MyW.RES.EL(i) < g_stwaterleftcont Then
                    MyW.SpRI(i).IsSubmerged(g_STi) = True
                    MyW.SpRJ(i).IsSubmerged(g_STi) = True
                End If

            Next
            ' This call comes after all of this stage's flags are written, so nothing later in the
            ' stage loop overwrites what it sets. Any exception is discarded, and the next stage
            ' proceeds as normal.
            Try
                If DS.WallElements IsNot Nothing Then

                    ' The call is made on the first wall element and receives the stage, the wall
                    ' results, the whole element list, Windex, the wall instance and the staging
                    ' entry at Windex.
                    Call DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(g_STi, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If

            Catch ex As Exception
            End Try

        Next

    End Sub


    ''' <summary>
    ''' Uses the same flag pass as the base method, but the soil values come from a zone-adjusted
    ''' boring built per stage and per side, and the one-stage left and right setup routines write
    ''' them.
    ''' </summary>
    Sub SetUp_SoilSpringStandardProp_BASE_WithZones(ByRef MyB1 As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As MOD_WallResults.WallInstance)
        Dim g_STi As Integer
        Dim I As Integer = 0
        Dim l_last As Integer
        Dim l As Integer
        Dim ubstage As Integer = MyST.Count - 1
        Dim g_stwaterleft As Double
        Dim g_stwaterleftcont As Double
        ' B1 is the working boring: MyB1 serves as the source for CopyTo, and the zone adjustment
        ' is applied to B1.
        Dim B1 As New MOD_BoringClass.Boring(False, False)



        '************ACTIVETRUTH*********************************
        For iStage As Integer = 0 To MyST.Count - 1
            ' Recopying at every stage makes each zone adjustment start from MyB1 rather than from
            ' the previous stage's adjusted result.
            MyB1.CopyTo(B1, False, False)
            ' The left side is adjusted at the wall instance's x, Winst.X.
            MOD_SoilZone.SoilZone.AdjustBoringForZones(B1, iStage, Winst.X, MySoils, DS.SoilZones)

            Setup_LeftSoilSpringsStandardOneStage(B1, MyW, MySoils, iStage, DS)

        Next
        For iStage As Integer = 0 To MyST.Count - 1

            MyB1.CopyTo(B1, False, False)
            ' The right side is adjusted at each stage's first right-surface point.
            MOD_SoilZone.SoilZone.AdjustBoringForZones(B1, iStage, MyST(iStage).SurfaceR(0).X, MySoils, DS.SoilZones)

            Setup_RightSoilSpringsStandardOneStage(B1, MyW, MySoils, iStage, DS)

        Next


        For g_STi = 0 To ubstage
            ' l_last has the same role as ubi in the base method: the left side is tested at the
            ' last left-surface point and the right side at the first right-surface point.
            l_last = MyST(g_STi).SurfaceL.GetUpperBound(0)
            l = 0
            g_stwaterleft = MyST(g_STi).Water.Z
            g_stwaterleftcont = MyST(g_STi).Water.Zexc

            If MyST(g_STi).Water.UseCustomSurface Then
                g_stwaterleft = MyST(g_STi).Water.CustomSurface.Y_Surface(MyW.RES.x)
                g_stwaterleftcont = MyST(g_STi).Water.CustomSurface.Y_Surface(MyST(g_STi).SurfaceR(0).X)
            End If
            '******** LEFT *************

            For i = 0 To MyW.Nd
                ' The activation and submersion rules from here down match the base method
                ' exactly, including the node-on-surface case that keeps only the J spring active.
                If CheckActivationsB Then
                    If MyW.RES.EL(i) < MyST(g_STi).SurfaceL(l_last).Y Then
                        MyW.SpLI(i).IsActive(g_STi) = True
                        MyW.SpLJ(i).IsActive(g_STi) = True
                    End If
                    If MyW.RES.EL(i) > MyST(g_STi).SurfaceL(l_last).Y Then
                        MyW.SpLI(i).IsActive(g_STi) = False
                        MyW.SpLJ(i).IsActive(g_STi) = False
                    End If
                    If MyW.RES.EL(i) = MyST(g_STi).SurfaceL(l_last).Y Then
                        MyW.SpLI(i).IsActive(g_STi) = False
                        MyW.SpLJ(i).IsActive(g_STi) = True
                    End If
                    If MyW.RES.EL(i) < MyST(g_STi).SurfaceR(l).Y Then
                        MyW.SpRI(i).IsActive(g_STi) = True
                        MyW.SpRJ(i).IsActive(g_STi) = True
                    End If
                    If MyW.RES.EL(i) > MyST(g_STi).SurfaceR(l).Y Then
                        MyW.SpRI(i).IsActive(g_STi) = False
                        MyW.SpRJ(i).IsActive(g_STi) = False
                    End If
                    If MyW.RES.EL(i) = MyST(g_STi).SurfaceR(l).Y Then
                        MyW.SpRI(i).IsActive(g_STi) = False
                        MyW.SpRJ(i).IsActive(g_STi) = True
                    End If
                End If

                MyW.SpLI(i).IsSubmerged(g_STi) = False
                MyW.SpLJ(i).IsSubmerged(g_STi) = False
                If MyW.RES.EL(i) < g_stwaterleft Then
                    MyW.SpLI(i).IsSubmerged(g_STi) = True
                    MyW.SpLJ(i).IsSubmerged(g_STi) = True
                End If
                MyW.SpRI(i).IsSubmerged(g_STi) = False
                MyW.SpRJ(i).IsSubmerged(g_STi) = False
                If MyW.RES.EL(i) < g_stwaterleftcont Then
                    MyW.SpRI(i).IsSubmerged(g_STi) = True
                    MyW.SpRJ(i).IsSubmerged(g_STi) = True
                End If

            Next
            Try
                If DS.WallElements IsNot Nothing Then
                    ' As in the base method, any error from this call is swallowed and the stage
                    ' loop continues.
                    Call DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(g_STi, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If

            Catch ex As Exception
            End Try

        Next

    End Sub
    ''' <summary>
    ''' Layers come from layer lines turned into an equivalent boring for each stage, at the wall x
    ''' for the left side and at that stage's first right-surface point for the right side.
    ''' </summary>
    Sub SetUp_SoilSpringStandardPropCustomLayerLines(ByVal MyB1 As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim g_STi As Integer
        Dim l_last As Integer
        Dim l As Integer
        Dim I As Integer = 0
        Dim ubstage As Integer
        Dim g_stwaterleft As Double
        Dim g_stwaterleftcont As Double
        ' B2eq starts as a copy of MyB1 and is passed to every stage's call, so whatever one call
        ' leaves in it is what the next call starts from.
        Dim B2eq As New MOD_BoringClass.Boring(False, False)


        MyB1.CopyTo(B2eq, False, False)

        ubstage = MyST.Count - 1
        For iStage As Integer = 0 To MyST.Count - 1
            ' The left-side boring for each stage is built at the wall's x, MyW.RES.x. The left
            ' springs are filled from it at once, before the next stage rebuilds B2eq.
            Call DS.LayerLines(0).GenerateEquivalentBoringAtX(iStage, MyW.RES.x, DS, B2eq, MySoils, P3)


            Setup_LeftSoilSpringsStandardOneStage(B2eq, MyW, MySoils, iStage, DS)



        Next


        For iStage As Integer = 0 To MyST.Count - 1
            ' This overwrites B2eq, so all left-side stages must be filled first. It uses each
            ' stage's own right surface.
            Call DS.LayerLines(0).GenerateEquivalentBoringAtX(iStage, MyST(iStage).SurfaceR(0).X, DS, B2eq, MySoils, P3)

            Setup_RightSoilSpringsStandardOneStage(B2eq, MyW, MySoils, iStage, DS)

        Next

        '************ACTIVETRUTH*********************************
        For g_STi = 0 To ubstage
            ' This flag pass is the same as in the other two methods: activity against the
            ' surfaces, then submersion against the water levels.
            l_last = MyST(g_STi).SurfaceL.GetUpperBound(0)
            l = 0

            g_stwaterleft = MyST(g_STi).Water.Z
            g_stwaterleftcont = MyST(g_STi).Water.Zexc

            If MyST(g_STi).Water.UseCustomSurface Then
                ' The custom water surface is read at MyW.RES.x, the same x used to build the
                ' left-side equivalent boring above.
                g_stwaterleft = MyST(g_STi).Water.CustomSurface.Y_Surface(MyW.RES.x)
                g_stwaterleftcont = MyST(g_STi).Water.CustomSurface.Y_Surface(MyST(g_STi).SurfaceR(0).X)
            End If


            '******** LEFT *************
            For i = 0 To MyW.Nd
                If CheckActivationsB Then
                    If MyW.RES.EL(i) < MyST(g_STi).SurfaceL(l_last).Y Then
                        MyW.SpLI(i).IsActive(g_STi) = True
                        MyW.SpLJ(i).IsActive(g_STi) = True
                    End If
                    If MyW.RES.EL(i) > MyST(g_STi).SurfaceL(l_last).Y Then
                        MyW.SpLI(i).IsActive(g_STi) = False
                        MyW.SpLJ(i).IsActive(g_STi) = False
                    End If
                    If MyW.RES.EL(i) = MyST(g_STi).SurfaceL(l_last).Y Then
                        MyW.SpLI(i).IsActive(g_STi) = False
                        MyW.SpLJ(i).IsActive(g_STi) = True
                    End If
                    If MyW.RES.EL(i) < MyST(g_STi).SurfaceR(l).Y Then
                        MyW.SpRI(i).IsActive(g_STi) = True
                        MyW.SpRJ(i).IsActive(g_STi) = True
                    End If
                    If MyW.RES.EL(i) > MyST(g_STi).SurfaceR(l).Y Then
                        MyW.SpRI(i).IsActive(g_STi) = False
                        MyW.SpRJ(i).IsActive(g_STi) = False
                    End If
                    If MyW.RES.EL(i) = MyST(g_STi).SurfaceR(l).Y Then
                        MyW.SpRI(i).IsActive(g_STi) = False
                        MyW.SpRJ(i).IsActive(g_STi) = True
                    End If
                End If

                MyW.SpLI(i).IsSubmerged(g_STi) = False
                MyW.SpLJ(i).IsSubmerged(g_STi) = False
                If MyW.RES.EL(i) < g_stwaterleft Then
                    MyW.SpLI(i).IsSubmerged(g_STi) = True
                    MyW.SpLJ(i).IsSubmerged(g_STi) = True
                End If
                MyW.SpRI(i).IsSubmerged(g_STi) = False
                MyW.SpRJ(i).IsSubmerged(g_STi) = False
                If MyW.RES.EL(i) < g_stwaterleftcont Then
                    MyW.SpRI(i).IsSubmerged(g_STi) = True
                    MyW.SpRJ(i).IsSubmerged(g_STi) = True
                End If

            Next
            ' Errors from the deactivation call are discarded here too, so a failure there leaves
            ' this stage's surface-based flags as written.
            Try
                If DS.WallElements IsNot Nothing Then
                    Call DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(g_STi, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If

            Catch ex As Exception
            End Try

        Next

    End Sub

End Module
