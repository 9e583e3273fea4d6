Option Strict Off
Option Explicit On

Imports System.Math
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports GMap.NET.MapProviders
Imports DeepEx
Imports ReadWriteCsvFile
Imports CBIOS4NET
Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports MathNet.Numerics.Distributions
Imports MathNet.Numerics.Interpolation
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Must run for every stage before the stage solution reads the spring data. All left-side
    ''' stages are filled first, then all right-side stages. Because both fillers write the shared
    ''' nPoissonI and nPoissonJ arrays, those arrays end up holding the right-side values of the
    ''' last stage.
    ''' </summary>
    Public Sub SetUp_SoilSpringStandardPropCustomLayerLines_WitZones(ByVal MyB1 As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        'Updates 8/18/22 Crit Y for individual stages , pass on P3 in the case any layers have a soil with fiber parameters defined
        Dim s1 As MOD_BoringClass.Boring = New MOD_BoringClass.Boring(False, False)
        ' s1 is the working boring handed to the fillers. It is refilled from iBor inside both
        ' stage loops, so this first copy is replaced before any filler reads it.
        Call MyB1.CopyTo(s1)

        Dim Nlayers As Integer
        Nlayers = s1.Nlayers()

        Dim i, j As Integer
        Dim sc As Integer
        Dim ws As Double
        Dim wsx As Double
        Dim sGSl, sGSr As Integer, czerol As Integer
        'Now set surface layers for the wall nodes , left and right
        sc = MyST.Count - 1
        ' iBor receives the equivalent boring built by GenerateEquivalentBoringAtX for the current
        ' stage and X. The same object is reused for every stage and for both sides.
        Dim iBor As MOD_BoringClass.Boring = New MOD_BoringClass.Boring(False, False)
        ' The equivalent boring at the wall X is built from the first layer line for each stage.
        ' The stage loop then applies the per-stage zone changes.
        For i = 0 To MyST.Count - 1

            DS.LayerLines(0).GenerateEquivalentBoringAtX(i, MyW.RES.X, DS, iBor, MySoils, P3)
            ' s1 is refilled from iBor at the start of every stage, and only s1 goes to
            ' AdjustBoringForZones. This gives each stage its own unadjusted boring as input.
            iBor.CopyTo(s1)
            Call MOD_SoilZone.SoilZone.AdjustBoringForZones(s1, i, MyW.RES.X, MySoils, DS.SoilZones)
            ' MyN is the stage index i, so each stage writes its own slot in the per-stage spring
            ' arrays.
            Call Setup_LeftSoilSpringsStandardOneStage(s1, MyW, MySoils, i, DS)

        Next i
        ' The right side uses the X of each stage's first right surface point.
        For i = 0 To MyST.Count - 1

            ' The same layer line is sampled at a different X for each stage, because the right
            ' surface can change between stages.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(i, MyST(i).SurfaceR(0).X, DS, iBor, MySoils, P3)
            iBor.CopyTo(s1)
            ' The zones are applied at the same right-side X, so zone geometry and the boring stay
            ' consistent for that side.
            Call MOD_SoilZone.SoilZone.AdjustBoringForZones(s1, i, MyST(i).SurfaceR(0).X, MySoils, DS.SoilZones)
            Call Setup_RightSoilSpringsStandardOneStage(s1, MyW, MySoils, i, DS)


        Next i

        'now determine if WallNodes are above the ground line in both right and left springs
        For j = 0 To sc
            ' The left ground level is read from the last point of SurfaceL, and the right one
            ' from the first point of SurfaceR. Those are the surface points assumed to be nearest
            ' the wall.
            sGSl = MyST(j).SurfaceL.GetUpperBound(0)
            sGSr = 0

            ' Z is the water level used on the left side and Zexc the one used on the right side.
            ws = MyST(j).Water.Z
            wsx = MyST(j).Water.Zexc

            ' With a custom water surface, the level is sampled at the same X values used to build
            ' each side's boring.
            If MyST(j).Water.UseCustomSurface Then
                ws = MyST(j).Water.CustomSurface.Y_Surface(MyW.RES.X)
                wsx = MyST(j).Water.CustomSurface.Y_Surface(MyST(j).SurfaceR(0).X)
            End If

            ' Nd is the last node index, so the loop covers nodes 0 to Nd inclusive.
            For i = 0 To MyW.Nd
                'Updated 5/23/2023
                'Correct Activation determination
                If CheckActivationsB Then
                    ' A node below the left ground line gets both springs active, and a node above
                    ' it gets both inactive. For example, with ground at Y 10, a node at EL 9 has
                    ' SpLI and SpLJ active, while one at EL 11 has both off. When
                    ' CheckActivationsB is False, the IsActive flags keep whatever values they
                    ' already held.
                    If MyW.RES.EL(i) < MyST(j).SurfaceL(sGSl).Y Then
                        MyW.SpLI(i).IsActive(j) = True
                        MyW.SpLJ(i).IsActive(j) = True
                    End If
                    If MyW.RES.EL(i) > MyST(j).SurfaceL(sGSl).Y Then
                        MyW.SpLI(i).IsActive(j) = False
                        MyW.SpLJ(i).IsActive(j) = False
                    End If
                    If MyW.RES.EL(i) = MyST(j).SurfaceL(sGSl).Y Then
                        MyW.SpLI(i).IsActive(j) = False
                        MyW.SpLJ(i).IsActive(j) = True
                    End If

                    ' The right side uses the same three comparisons, against the right ground
                    ' level.
                    If MyW.RES.EL(i) < MyST(j).SurfaceR(sGSr).Y Then
                        MyW.SpRI(i).IsActive(j) = True
                        MyW.SpRJ(i).IsActive(j) = True
                    End If
                    If MyW.RES.EL(i) > MyST(j).SurfaceR(sGSr).Y Then
                        MyW.SpRI(i).IsActive(j) = False
                        MyW.SpRJ(i).IsActive(j) = False
                    End If
                    ' At EL equal to the right ground Y, only SpRJ is active, as on the left side.
                    If MyW.RES.EL(i) = MyST(j).SurfaceR(sGSr).Y Then
                        MyW.SpRI(i).IsActive(j) = False
                        MyW.SpRJ(i).IsActive(j) = True
                    End If
                End If
                ' The submerged flags are cleared first, so a node that is no longer under water
                ' in this stage does not keep a True value from an earlier call. The test is
                ' strict: a node exactly at the water level counts as not submerged.
                MyW.SpLI(i).IsSubmerged(j) = False
                MyW.SpLJ(i).IsSubmerged(j) = False
                If MyW.RES.EL(i) < ws Then
                    MyW.SpLI(i).IsSubmerged(j) = True
                    MyW.SpLJ(i).IsSubmerged(j) = True
                End If

                ' The right springs use the right-side level wsx, which can differ from the left
                ' level ws.
                MyW.SpRI(i).IsSubmerged(j) = False
                MyW.SpRJ(i).IsSubmerged(j) = False
                If MyW.RES.EL(i) < wsx Then
                    MyW.SpRI(i).IsSubmerged(j) = True
                    MyW.SpRJ(i).IsSubmerged(j) = True
                End If
            Next i

            ' Any exception from the wall-top step is swallowed. If it fails, the activation and
            ' submersion flags set above still stand, and the loop goes on to the next stage.
            Try
                'turn off springs above the wall top for precast anchored, cast in place, shored, cantilever, and embedded walls
                If Not DS.WallElements Is Nothing Then
                    ' Runs after the activation flags are set, so its deactivation overrides them
                    ' for nodes above the current wall top in stage j.
                    Call DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(j, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try
        Next j

    End Sub

    Public Sub Setup_LeftSoilSpringsStandardOneStage(ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection)

        Dim i As Integer
        Dim j As Integer
        Dim l As Integer
        l = MyB.Nlayers
        j = 1
        ' The starting values 1000 and 144 are always overwritten from ProjectInfo below.
        Dim convC As Double = 1000.0, convL As Double = 144.0

        ' convC holds the reciprocal of ConvC, so dividing by convC below multiplies by ConvC.
        ' convL is the square of ConvLD. For example, with ConvC 2 and ConvLD 12, kReese 5 becomes
        ' 5 * 2 * 144 = 1440.
        convC = 1.0 / DS.ProjectInfo.ConvC
        convL = ((DS.ProjectInfo.ConvLD) ^ 2)

        Select Case l
            Case 1
                ' Errors in the single-layer case are shown in a message box and not rethrown, so
                ' stage setup continues with whatever was already written.
                Try


                    For i = 0 To MyW.Nd


                        'left spring soil props
                        MyW.SpLI(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                        MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx

                        MyW.SpLI(i).LayerIndex(MyN) = 1
                        MyW.SpLJ(i).LayerIndex(MyN) = 1

                        ' The InitialUndrained flag copies the soil's IsUndrained setting only for
                        ' the Undrained behavior type. Every other type forces it to False.
                        If MySoils(MyB.MyLayers(j).LayerIndx).SoilType <> MODsoils.SoilBehaviorType.Undrained Then
                            MyW.SpLI(i).InitialUndrained(MyN) = False
                            MyW.SpLJ(i).InitialUndrained(MyN) = False
                        Else
                            MyW.SpLI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).IsUndrained
                            MyW.SpLJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).IsUndrained
                        End If

                        ' gt and gd are scaled by ConvC, and e50 is divided by 100, so a stored 2
                        ' becomes 0.02.
                        MyW.SpLI(i).gT(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gt / convC
                        MyW.SpLI(i).gD(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gd / convC
                        MyW.SpLI(i).e50(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).e50 / 100.0
                        MyW.SpLI(i).k(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).kReese / convC * convL
                        MyW.SpLI(i).OCR(0) = MyB.MyLayers(j).OCR
                        MyW.SpLI(i).Ko(MyN) = MyB.MyLayers(j).Ko
                        MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                        MyW.SpLJ(i).gT(MyN) = MyW.SpLI(i).gT(MyN)
                        MyW.SpLJ(i).gD(MyN) = MyW.SpLI(i).gD(MyN)
                        MyW.SpLJ(i).e50(MyN) = MyW.SpLI(i).e50(MyN)
                        MyW.SpLJ(i).k(MyN) = MyW.SpLI(i).k(MyN)
                        MyW.SpLJ(i).OCR(0) = MyB.MyLayers(j).OCR
                        MyW.SpLJ(i).Ko(MyN) = MyW.SpLI(i).Ko(MyN)
                        ' Both Poisson entries of the node take the single layer's v value.
                        MyW.nPoissonI(i) = MySoils(MyB.MyLayers(j).LayerIndx).v
                        MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(j).LayerIndx).v
                        MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(j).LayerIndx).f
                        MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(j).LayerIndx).f
                        MyW.SpLI(i).Kx(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).Kz
                        MyW.SpLJ(i).Kx(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).Kz

                    Next i

                Catch ex As Exception
                    MsgBox(ex.ToString, 0, lstr(5281))
                End Try
            Case Is > 1

                ' The cursor is never reset inside the node loop, so it only moves forward. This
                ' relies on node elevations falling with i and on layer tops falling with layer
                ' index.
                j = 1

                For i = 0 To MyW.Nd
                    ' The J pass uses <=, so a node exactly at the top of the next layer already
                    ' belongs to that lower layer. For example, with layer 2's top at EL 5, a node
                    ' at EL 5 gets layer 2.
                    Do While j + 1 <= l AndAlso MyW.RES.EL(i) <= MyB.MyLayers(j + 1).EL
                        j = j + 1
                    Loop

                    ' The loop condition already keeps j at or below l. The Min only guards the
                    ' indexing that follows.
                    j = Min(j, l)
                    'we calculate left nodes on the assumption that stresses close to the ground line are being computed
                    'left spring soil props
                    If MySoils(MyB.MyLayers(j).LayerIndx).SoilType = MODsoils.SoilBehaviorType.Undrained Then
                        'added 6/20/11
                        MyW.SpLJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).IsUndrained
                    End If
                    MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                    MyW.SpLJ(i).LayerIndex(MyN) = j
                    MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                    ' Uses the same unit conversions as the single-layer case: gt and gd scaled by
                    ' ConvC, e50 divided by 100, and kReese scaled by ConvC and by ConvLD squared.
                    MyW.SpLJ(i).gT(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gt / convC
                    MyW.SpLJ(i).gD(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gd / convC
                    MyW.SpLJ(i).e50(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).e50 / 100.0
                    MyW.SpLJ(i).k(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).kReese / convC * convL
                    MyW.SpLJ(i).OCR(0) = MyB.MyLayers(j).OCR
                    MyW.SpLJ(i).Ko(MyN) = MyB.MyLayers(j).Ko
                    MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(j).LayerIndx).f
                    MyW.SpLJ(i).Kx(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).Kz
                    MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(j).LayerIndx).v

                Next i
                'Now for I Nodes
                j = 1
                For i = 0 To MyW.Nd

                    Do While j + 1 <= l AndAlso MyW.RES.EL(i) < MyB.MyLayers(j + 1).EL
                        j = j + 1
                    Loop
                    j = Min(j, l)

                    MyW.SpLI(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                    MyW.SpLI(i).LayerIndex(MyN) = j

                    If MySoils(MyB.MyLayers(j).LayerIndx).SoilType <> MODsoils.SoilBehaviorType.Undrained Then
                        MyW.SpLI(i).InitialUndrained(MyN) = False
                    Else
                        MyW.SpLI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).IsUndrained
                    End If
                    MyW.SpLI(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                    MyW.SpLI(i).gT(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gt / convC
                    MyW.SpLI(i).gD(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gd / convC
                    MyW.SpLI(i).e50(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).e50 / 100.0
                    MyW.SpLI(i).k(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).kReese / convC * convL
                    MyW.SpLI(i).OCR(0) = MyB.MyLayers(j).OCR
                    MyW.SpLI(i).Ko(MyN) = MyB.MyLayers(j).Ko
                    MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(j).LayerIndx).f
                    MyW.SpLI(i).Kx(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).Kz
                Next i
        End Select

    End Sub
    ''' <summary>
    ''' Mirrors the left filler for the right springs SpRI and SpRJ, using a boring built at the
    ''' right-side X. It has the same layer cursor rules, unit conversions and zero-layer behavior.
    ''' </summary>
    Public Sub Setup_RightSoilSpringsStandardOneStage(ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection)

        Dim i As Integer
        Dim j As Integer, l As Integer
        l = MyB.Nlayers
        Dim convC As Double = 1000.0, convL As Double = 144.0

        ' convC and convL come from the same ProjectInfo factors as on the left side, so
        ' right-side k and unit weights share the left's scaling.
        convC = 1.0 / DS.ProjectInfo.ConvC
        convL = ((DS.ProjectInfo.ConvLD) ^ 2)
        j = 1
        Select Case l
            Case 1
                Try

                    For i = 0 To MyW.Nd
                        'right spring soil props
                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                        MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx

                        MyW.SpRI(i).LayerIndex(MyN) = 1
                        MyW.SpRJ(i).LayerIndex(MyN) = 1

                        ' As on the left, InitialUndrained copies IsUndrained only for the
                        ' Undrained behavior type, and is False otherwise.
                        If MySoils(MyB.MyLayers(j).LayerIndx).SoilType <> MODsoils.SoilBehaviorType.Undrained Then
                            MyW.SpRI(i).InitialUndrained(MyN) = False
                            MyW.SpRJ(i).InitialUndrained(MyN) = False
                        Else
                            MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).IsUndrained
                            MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).IsUndrained
                        End If

                        MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gt / convC
                        MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gd / convC
                        MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).e50 / 100.0
                        MyW.SpRI(i).k(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).kReese / convC * convL
                        MyW.SpRI(i).OCR(0) = MyB.MyLayers(j).OCR
                        MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(j).Ko
                        MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                        MyW.SpRJ(i).gT(MyN) = MyW.SpRI(i).gT(MyN)
                        MyW.SpRJ(i).gD(MyN) = MyW.SpRI(i).gD(MyN)
                        MyW.SpRJ(i).e50(MyN) = MyW.SpRI(i).e50(MyN)
                        MyW.SpRJ(i).k(MyN) = MyW.SpRI(i).k(MyN)
                        MyW.SpRJ(i).OCR(0) = MyB.MyLayers(j).OCR
                        MyW.SpRJ(i).Ko(MyN) = MyW.SpRI(i).Ko(MyN)
                        MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).Kz
                        MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).Kz
                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                        ' These writes go to the node arrays shared with the left side, and they
                        ' replace the values the left filler stored.
                        MyW.nPoissonI(i) = MySoils(MyB.MyLayers(j).LayerIndx).v
                        MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(j).LayerIndx).v
                        MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(j).LayerIndx).f
                        MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(j).LayerIndx).f

                    Next i

                Catch ex As Exception
                    MsgBox(ex.ToString, 0, lstr(5281))
                End Try
            Case Is > 1
                j = 1

                For i = 0 To MyW.Nd
                    ' The forward-only cursor again relies on nodes ordered from top down and
                    ' layer tops falling with index.
                    Do While j + 1 <= l AndAlso MyW.RES.EL(i) <= MyB.MyLayers(j + 1).EL
                        j = j + 1
                    Loop

                    j = Min(j, l)
                    'right spring soil props
                    If MySoils(MyB.MyLayers(j).LayerIndx).SoilType = MODsoils.SoilBehaviorType.Undrained Then
                        'added 6/20/11
                        MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).IsUndrained
                    End If
                    MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                    MyW.SpRJ(i).LayerIndex(MyN) = j
                    MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                    MyW.SpRJ(i).gT(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gt / convC
                    MyW.SpRJ(i).gD(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gd / convC
                    MyW.SpRJ(i).e50(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).e50 / 100.0
                    MyW.SpRJ(i).k(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).kReese / convC * convL
                    MyW.SpRJ(i).OCR(0) = MyB.MyLayers(j).OCR
                    MyW.SpRJ(i).Ko(MyN) = MyB.MyLayers(j).Ko
                    MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(j).LayerIndx).f
                    MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).Kz
                    ' Overwrites the nPoissonJ entry the left filler set for this node.
                    MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(j).LayerIndx).v

                Next i
                'Now for RI Nodes
                j = 1
                For i = 0 To MyW.Nd

                    Do While j + 1 <= l AndAlso MyW.RES.EL(i) < MyB.MyLayers(j + 1).EL
                        j = j + 1
                    Loop
                    j = Min(j, l)

                    MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                    MyW.SpRI(i).LayerIndex(MyN) = j

                    If MySoils(MyB.MyLayers(j).LayerIndx).SoilType <> MODsoils.SoilBehaviorType.Undrained Then
                        MyW.SpRI(i).InitialUndrained(MyN) = False
                    Else
                        MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).IsUndrained
                    End If
                    MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(j).LayerIndx
                    MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gt / convC
                    MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).gd / convC
                    MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).e50 / 100.0
                    MyW.SpRI(i).k(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).kReese / convC * convL
                    MyW.SpRI(i).OCR(0) = MyB.MyLayers(j).OCR
                    MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(j).Ko
                    MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(j).LayerIndx).f
                    MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(j).LayerIndx).Kz
                    ' Overwrites the nPoissonI entry written by the left filler.
                    MyW.nPoissonI(i) = MySoils(MyB.MyLayers(j).LayerIndx).v
                Next i
        End Select

    End Sub

    Public Sub AdjustSoilSpringStrengthsForUnsaturatedBehavior(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil), ByRef LF_C As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)

    End Sub
#Region "VerticalStress"
    ''' <summary>
    ''' Chooses one of three paths for stage MyN. Without custom lines and without zones, the base
    ''' routine uses MyB as it is. Otherwise, separate left and right borings are prepared at the
    ''' wall X and at the first right surface X, adjusted for zones, and passed to the one-sided
    ''' routines. Note that MyW here is a WallInstance and MyWres the WallResults, and the calls
    ''' pass them in that order.
    ''' </summary>
    Public Sub Calculate_VerticalStresses_Soil(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallInstance, ByRef MyB As MOD_BoringClass.Boring, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWater, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyWres As MOD_WallResults.WallResults, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        'Updated 12/31/2017 to support interbedded layers
        If UseCustomLineMode = False Then
            ' With no soil zones, one boring serves both sides, and the one-sided routines are
            ' skipped.
            If DS.SoilZones.Count = 0 Then
                Calculate_VerticalStresses_Soil_BASE(MyN, MyWres, MyB, MyST, MyGWT, MyU, MySoils, MyI, DS, Windex, UseCustomLineMode, tempUserCode, IncludeSlabsB, MyXML, MyW, P3)
                Exit Sub
            Else
                ' Each side gets its own Boring object to adjust, so the zone change applied at
                ' one X does not alter the boring used at the other.
                Dim tempB As MOD_BoringClass.Boring = New MOD_BoringClass.Boring(False, False)
                Dim tempB2 As MOD_BoringClass.Boring = New MOD_BoringClass.Boring(False, False)
                Call MyB.CopyTo(tempB)
                Call MyB.CopyTo(tempB2)
                MOD_SoilZone.SoilZone.AdjustBoringForZones(tempB, MyN, MyW.X, MySoils, DS.SoilZones)
                ' The right side is adjusted at the stage's first right surface point, matching
                ' the X used for the right springs in the setup routine.
                MOD_SoilZone.SoilZone.AdjustBoringForZones(tempB2, MyN, MyST.SurfaceR(0).X, MySoils, DS.SoilZones)
                Call Calculate_VerticalStresses_SoilLeftSide(MyN, MyWres, tempB, MyST, MyGWT, MyU, MySoils, MyI, DS, Windex, UseCustomLineMode, tempUserCode, IncludeSlabsB, MyXML, MyW, P3)
                Call Calculate_VerticalStresses_SoilRightSide(MyN, MyWres, tempB2, MyST, MyGWT, MyU, MySoils, MyI, DS, Windex, UseCustomLineMode, tempUserCode, IncludeSlabsB, MyXML, MyW, P3)
            End If
        Else
            'Updated 5/1/2022
            If MyW.UseRT_Wall AndAlso DS.LayerLines.Count - 1 > 0 Then
                ' For this wall option, with two or more layer lines, vertical stresses come
                ' entirely from the RT wall routine, and the one-sided routines below are not
                ' called.
                Call MOD_RT_WALL.RT_Wall_RecalSVE_BaseCustomLine(DS.Staging(Windex).RT_Wal, MyWres, MySoils, MyN, MyST, DS, Windex, MyW, P3)
                Exit Sub
            End If

            ' Here the borings are generated from the layer lines at each X, not taken from MyB,
            ' so the MyB passed in plays no part on this path.
            Dim tempB1 As MOD_BoringClass.Boring = New MOD_BoringClass.Boring(False, False)
            Dim tempB2 As MOD_BoringClass.Boring = New MOD_BoringClass.Boring(False, False)
            ' A new SurfaceLine object is used only to call GenerateEquivalentBoringAtX. It
            ' receives DS, so the layer data it works from comes through DS.
            Dim tempLine As ModBorings.SurfaceLine = New ModBorings.SurfaceLine
            Call tempLine.GenerateEquivalentBoringAtX(MyN, MyW.X, DS, tempB1, MySoils, P3)
            Call tempLine.GenerateEquivalentBoringAtX(MyN, MyST.SurfaceR(0).X, DS, tempB2, MySoils, P3)

            ' Zones are applied after the equivalent borings are built, as in the setup routine,
            ' so the stress calculation sees the same zone-adjusted layers as the springs.
            MOD_SoilZone.SoilZone.AdjustBoringForZones(tempB1, MyN, MyW.X, MySoils, DS.SoilZones)
            MOD_SoilZone.SoilZone.AdjustBoringForZones(tempB2, MyN, MyST.SurfaceR(0).X, MySoils, DS.SoilZones)

            ' The left side always runs before the right side for the same stage and the same
            ' MyWres.
            Call Calculate_VerticalStresses_SoilLeftSide(MyN, MyWres, tempB1, MyST, MyGWT, MyU, MySoils, MyI, DS, Windex, UseCustomLineMode, tempUserCode, IncludeSlabsB, MyXML, MyW, P3)
            Call Calculate_VerticalStresses_SoilRightSide(MyN, MyWres, tempB2, MyST, MyGWT, MyU, MySoils, MyI, DS, Windex, UseCustomLineMode, tempUserCode, IncludeSlabsB, MyXML, MyW, P3)
        End If
    End Sub

#End Region
End Module
