Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Works in three passes over the stages: left properties, then right properties, then
    ''' activation and submergence flags. MyST(n) indexes the stages and also selects slot n of
    ''' every per-stage spring array. An empty stage list makes all three loops do nothing.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsCustomLayerLines_WithSoilZones(ByVal MyB1 As Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance, ByRef Soils As List(Of MODsoils.Soil), ByRef P3 As Project3D_Deep)

        Dim MyB As New Boring(False, False)

        Dim MyB0 As New Boring(False, False)


        Dim r As Integer
        Dim n As Integer
        Dim nStages As Integer

        Dim nL As Integer
        Dim UI As Integer
        Dim DI As Integer
        Dim GWT As Double
        Dim GWT_P As Double

        Dim ElevationSystemY As Double
        Dim ElevationSystemY2 As Double

        Dim CONVC As Double
        Dim CONVL As Double
        Dim CONVLD As Double


        MyB1.CopyTo(MyB)
        MyB.Nlayers()

        ' Stages run from 0 to Count-1, and the same index is used as the stage slot in every
        ' spring array.
        nStages = MyST.Count - 1

        CONVC = 1 / DS.ProjectInfo.ConvC
        CONVLD = DS.ProjectInfo.ConvLD ^ 2

        'Bring it to ELEVATION = 0 CORRESPONDIGN TO THE TOP OF THE WALL AND THEN APPLY EACH ONE OF THE CUSTOM LAYER LINES:
        For n = 0 To nStages 'LEFT SIDE SPRINGS
            ' The left boring is generated at the wall's x, MyW.RES.x, and written into MyB0 so it
            ' can be reused as a clean source below.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(n, MyW.RES.x, DS, MyB0, MySoils, P3)
            'ADJUST LAYERS TO ZERO ELEVATION (FOR ALL LAYERS)

            'ADJUST LAYERS TO ELEVATIONS REFERRED TO TOP OF WALL (THERE IS NO CUSTOM TOPOGRAPHY ON LEFT SIDE):

            MyB0.CopyTo(MyB)
            ' MyB was refilled from MyB0 just before this call, so zone edits made for an earlier
            ' stage never build up. Zones are applied at Winst.X, while the boring was generated
            ' at MyW.RES.x.
            SoilZone.AdjustBoringForZones(MyB, n, Winst.X, MySoils, DS.SoilZones)
            Call SetLeftSideSprings(MyB, n, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
        Next
        'RIGHT SIDE SPRINGS
        For n = 0 To nStages
            ' The right boring for the stage is built at the first point of that stage's right
            ' surface, not at the wall's x.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(n, MyST(n).SurfaceR(0).X, DS, MyB0, MySoils, P3)
            ' The copy resets MyB from the freshly generated boring, the same as on the left side.
            MyB0.CopyTo(MyB)
            ' Right-side zones are applied at the first point of this stage's right surface, the
            ' same x the right boring was built at.
            SoilZone.AdjustBoringForZones(MyB, n, MyST(n).SurfaceR(0).X, MySoils, DS.SoilZones)
            Call SetRightSideSprings(MyB, n, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
        Next

        'Activate / Disactivate springs
        For n = 0 To nStages
            ' On the left, the level is read at the last point of the stage's left surface (UR).
            ' On the right, DR = 0 reads the first point of the right surface.
            Dim UR = MyST(n).SurfaceL.GetUpperBound(0)
            Dim DR = 0

            'Computation is done on final surfaces as initial conditions..... no changes of surfaces for this!
            'Define water conditions...

            GWT = MyST(n).Water.Z
            ' By default the left springs use the stage's Water.Z, and the right springs use
            ' Water.Zexc.
            GWT_P = MyST(n).Water.Zexc

            If MyST(n).Water.UseCustomSurface Then
                ' With a custom water surface, each side samples it instead: the left side at the
                ' wall's x, and the right side at the x of the right surface's first point.
                GWT = MyST(n).Water.CustomSurface.Y_Surface(MyW.RES.x)
                GWT_P = MyST(n).Water.CustomSurface.Y_Surface(MyST(n).SurfaceR(0).X)
            End If

            ' Each node r has four springs: SpLI, SpLJ, SpRI and SpRJ. All four get flags for
            ' stage n only.
            For r = 0 To MyW.Nd
                ' When CheckActivationsB is False, the activation flags keep their earlier values,
                ' but submergence is still recomputed below.
                If CheckActivationsB = True Then
                    'Activate springs
                    If MyW.RES.EL(r) < MyST(n).SurfaceL(UR).Y Then
                        ' A node strictly below the left surface keeps both of its springs active.
                        ' For example, with the surface at Y = -3, a node at EL = -4 turns both
                        ' on.
                        MyW.SpLI(r).IsActive(n) = True
                        MyW.SpLJ(r).IsActive(n) = True
                    End If
                    'Disactivate springs
                    If MyW.RES.EL(r) > MyST(n).SurfaceL(UR).Y Then
                        MyW.SpLI(r).IsActive(n) = False
                        ' A node above the surface has no soil at its level, so both of its
                        ' springs are switched off.
                        MyW.SpLJ(r).IsActive(n) = False
                    End If
                    'Activate boundary spring
                    If MyW.RES.EL(r) = MyST(n).SurfaceL(UR).Y Then
                        ' A node exactly at surface level keeps only its J spring. This comparison
                        ' is an exact Double equality, so it applies only when the elevations
                        ' match bit for bit.
                        MyW.SpLI(r).IsActive(n) = False
                        MyW.SpLJ(r).IsActive(n) = True
                    End If
                    'RIGHT
                    If MyW.RES.EL(r) < MyST(n).SurfaceR(DR).Y Then
                        ' The right side uses the same three-way test against the right surface's
                        ' first point.
                        MyW.SpRI(r).IsActive(n) = True
                        MyW.SpRJ(r).IsActive(n) = True
                    End If
                    If MyW.RES.EL(r) > MyST(n).SurfaceR(DR).Y Then
                        MyW.SpRI(r).IsActive(n) = False
                        MyW.SpRJ(r).IsActive(n) = False
                    End If
                    If MyW.RES.EL(r) = MyST(n).SurfaceR(DR).Y Then
                        MyW.SpRI(r).IsActive(n) = False
                        MyW.SpRJ(r).IsActive(n) = True
                    End If
                End If
                'If submerged LEFT
                MyW.SpLI(r).IsSubmerged(n) = False
                ' Both flags are cleared first, so a node that was submerged in an earlier pass is
                ' reset when the water level drops.
                MyW.SpLJ(r).IsSubmerged(n) = False
                ' A node counts as submerged only when it lies strictly below the water level. A
                ' node exactly at GWT stays dry.
                If MyW.RES.EL(r) < GWT Then
                    MyW.SpLI(r).IsSubmerged(n) = True
                    MyW.SpLJ(r).IsSubmerged(n) = True
                End If
                'If submerged RIGHT
                MyW.SpRI(r).IsSubmerged(n) = False
                MyW.SpRJ(r).IsSubmerged(n) = False
                ' Right springs test against GWT_P, which may differ from the left level.
                If MyW.RES.EL(r) < GWT_P Then
                    MyW.SpRI(r).IsSubmerged(n) = True
                    MyW.SpRJ(r).IsSubmerged(n) = True
                End If

            Next

            'Släng ut alla pålarna som skär sig med markytan. Denna stage och alla efterföljande
            Try
                ' This runs after the activation flags are set, so any springs it switches off
                ' stay off for stage n. Any exception it raises is caught, and the stage loop goes
                ' on.
                If DS.WallElements IsNot Nothing Then
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(n, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try


        Next
    End Sub
    Public Sub SetLeftSideSprings(ByRef MyB As Boring, ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyST As List(Of Stage), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef Soils As List(Of MODsoils.Soil), ByRef SUPROFS As List(Of SuProfile))
        '
        'THIS SUBROUTINE DERIVES  STATIC STRENGTHS FOR EACH STAGE ON SOIL SPRINGS FOR A LEFT SIDE
        '
        Dim i As Integer
        Dim ns As Integer
        Dim nL As Integer
        Dim UI As Integer
        Dim DI As Integer
        Dim SoilTypeAtInterface As Integer
        Dim SoilIndexAtInterface As Integer
        Dim II As Integer
        Dim ElevationSystemY As Double
        Dim CASEF As Integer
        Dim CASEA As Integer
        Dim CASEC As Integer

        Dim CONVC As Double
        Dim CONVL As Double
        Dim CONVLD As Double
        Dim Fr As Double
        Dim c As Double
        Dim Fc As Double
        Dim FcCU As Double
        Dim FrCU As Double

        Dim FsuCU As Double
        Dim FrCOS As Double
        Dim FsuCOS As Double
        Dim FcCOS As Double
        Dim AdjustBondCU As Boolean = False
        Dim AdjustBondCUJ As Boolean = False
        Dim AdjustBondCUI As Boolean = False


        Dim SuCheck As Boolean = False


        ' Select Case below has only the cases 1 and >1. A boring with no layers writes nothing,
        ' and the springs keep the values they had for this stage.
        nL = MyB.Nlayers
        ' Layers are 1-based, so MyLayers(1) is the top layer.
        ns = 1
        ' CONVC is the reciprocal of ConvC, so dividing by CONVC multiplies by ConvC.
        CONVC = 1 / DS.ProjectInfo.ConvC

        ' CONVLD is ConvLD squared. It scales the kReese stiffness below.
        CONVLD = DS.ProjectInfo.ConvLD ^ 2
        ' Su profile adjustment can happen only when the design section has at least one Su
        ' profile tag.
        If DS.SuProfileTags.Count > 0 Then SuCheck = True

        Select Case nL
            Case 1 'ONE SOIL LAYER
                Try
                    For i = 0 To MyW.Nd    'LOOP OVER ALL SOIL SPRINGS
                        MyW.SpLI(i).SoilIndex(MyN) = MyB.MyLayers(ns).LayerIndx
                        MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(ns).LayerIndx
                        MyW.SpLI(i).LayerIndex(MyN) = 1
                        MyW.SpLJ(i).LayerIndex(MyN) = 1
                        ' The initial undrained state comes from the soil only for SoilType 1.
                        ' Every other soil type is treated as drained.
                        If MySoils(MyB.MyLayers(ns).LayerIndx).SoilType = 1 Then
                            MyW.SpLI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).IsUndrained
                            MyW.SpLJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).IsUndrained
                        Else
                            MyW.SpLI(i).InitialUndrained(MyN) = False
                            MyW.SpLJ(i).InitialUndrained(MyN) = False
                        End If

                        ' The factors are reset to 1 for each node, so in the unfactored branch
                        ' the later divisions by Fc leave c unchanged.
                        Fc = 1
                        FsuCU = 1

                        FrCU = 1

                        c = MySoils(MyB.MyLayers(ns).LayerIndx).c / (CONVC)
                        FcCU = 1

                        ' The stage's own soil code applies only when the stage enables it, the
                        ' soil takes part in variation, and the stage is not using multiple codes.
                        ' The factor set is SoilCodes(SoilCode_Index).S(SoilCode_Case).
                        If MyST(MyN).SoilCode_Use And MySoils(MyB.MyLayers(ns).LayerIndx).UseInVariation And MyST(MyN).UseMultipleCodes = False Then '07-03-2018
                            CASEF = MyST(MyN).SoilCode_Index
                            CASEA = MyST(MyN).SoilCode_Case
                            FsuCU = SoilCodes(CASEF).S(CASEA).F_Su
                            Fc = SoilCodes(CASEF).S(CASEA).F_C
                            FrCU = SoilCodes(CASEF).S(CASEA).F_Fr
                            ' Friction is reduced on its tangent, and Atan already returns
                            ' radians. For example, a 30° friction angle with F_Fr = 1.25 gives
                            ' tan 30° = 0.5774, divided by 1.25 is 0.4619, so Fr ≈ 0.4327 rad
                            ' (24.8°).
                            FrCOS = Math.Atan(Math.Tan(Soils(MyB.MyLayers(ns).LayerIndx).FR * Math.PI / 180) / FrCU)
                            Fr = FrCOS


                        ElseIf MySoils(MyB.MyLayers(ns).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                            FsuCU = UserSoilCode1.S(0).F_Su
                            Fc = UserSoilCode1.S(0).F_C
                            FrCU = UserSoilCode1.S(0).F_Fr
                            FrCOS = Math.Atan(Math.Tan(Soils(MyB.MyLayers(ns).LayerIndx).FR * Math.PI / 180) / FrCU)
                            Fr = FrCOS

                        Else

                            ' Without a code, friction is only converted from degrees to radians,
                            ' and all factors stay at 1.
                            Fr = MySoils(MyB.MyLayers(ns).LayerIndx).FR * Math.PI / 180
                            c = MySoils(MyB.MyLayers(ns).LayerIndx).c / (CONVC)
                        End If


                        If MySoils(MyB.MyLayers(ns).LayerIndx).SoilType = 1 Then
                            MyW.SpLI(i).SoilType(MyN) = 1
                            MyW.SpLJ(i).SoilType(MyN) = 1


                            ' Only SoilType 1 uses the stage's undrained mode. Any mode value
                            ' other than 0 to 3 leaves c unfactored, at c·ConvC.
                            Select Case MyST(MyN).UndrainedAnalysis
                                Case 0 'TOTAL STRESSES
                                    c = c / (Fc)
                                Case 1 'TOTAL STRESSES - SUM OF PHI = 0
                                    Fr = 0
                                    ' Mode 1 treats the soil as purely cohesive: friction is 0,
                                    ' and cohesion becomes Su·ConvC reduced by F_Su. The flag
                                    ' allows a Su profile to refine the result later.
                                    c = MySoils(MyB.MyLayers(ns).LayerIndx).Su / (CONVC * FsuCU)
                                    AdjustBondCU = True
                                Case 2 'TOTAL STRESSES - CHECK IF PHI = 0
                                    ' Mode 2 switches to the Su form only for soils flagged
                                    ' IsUndrained. All other soils keep drained cohesion reduced
                                    ' by F_C.
                                    If MySoils(MyB.MyLayers(ns).LayerIndx).IsUndrained Then
                                        c = MySoils(MyB.MyLayers(ns).LayerIndx).Su / (CONVC * FsuCU)
                                        Fr = 0
                                        AdjustBondCU = True
                                    Else
                                        c = c / (Fc)
                                    End If
                                Case 3 'UNDRAINED (WITH REDUCED PHI)
                                    ' Mode 3 reduces the undrained friction FRu by F_Su rather
                                    ' than F_Fr, and it does not set the Su profile flag.
                                    Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(ns).LayerIndx).FRu * Math.PI / 180) / FsuCU)
                                    'CHECK IF OTHER CASES (A, C, D, E)
                                    c = MySoils(MyB.MyLayers(ns).LayerIndx).Su / (FsuCU * CONVC)
                            End Select
                        Else

                            c = c / (Fc)
                        End If
                        If MySoils(MyB.MyLayers(ns).LayerIndx).SoilType = 5 Then 'If Rock
                            If MySoils(MyB.MyLayers(ns).LayerIndx).RockStrengthModel > 0 Then
                                ' For rock with a strength model, Fr and c are passed with this
                                ' node's SvL value for the stage. Whatever values they hold after
                                ' the call are what the springs store.
                                HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(ns).LayerIndx), MyW.SvL(i, MyN), FsuCU, Fr, c)
                            End If

                        End If
                        MyW.SpLI(i).SoilIndex(MyN) = MyB.MyLayers(ns).LayerIndx
                        MyW.SpLI(i).Fr(MyN) = Fr
                        MyW.SpLI(i).c(MyN) = c

                        MyW.SpLJ(i).Fr(MyN) = Fr
                        MyW.SpLJ(i).c(MyN) = c
                        MyW.SpLJ(i).Bond(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).BondConcreteWalls
                        MyW.SpLI(i).Bond(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).BondConcreteWalls

                        ' Unit weights are stored divided by CONVC, which means scaled by ConvC.
                        MyW.SpLI(i).gT(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).gt / (CONVC)
                        MyW.SpLI(i).gD(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).gd / (CONVC)


                        ' e50 is stored divided by 100.
                        MyW.SpLI(i).e50(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).e50 / 100
                        ' k is kReese scaled by ConvC·ConvLD². For example, ConvC = 2 and ConvLD =
                        ' 3 turn 10 into 10·2·9 = 180.
                        MyW.SpLI(i).k(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).kReese / (CONVC) * CONVLD
                        ' OCR is written to slot 0, not to the stage slot, so each stage
                        ' overwrites the same entry.
                        MyW.SpLI(i).OCR(0) = MyB.MyLayers(ns).OCR
                        MyW.SpLI(i).Ko(MyN) = MyB.MyLayers(ns).Ko

                        If SuCheck = True Then
                            If AdjustBondCU = True Then
                                Call AdjustForSoilSpringSuProfiles(MyW.SpLI(i), MySoils(MyB.MyLayers(ns).LayerIndx), MyB.MyLayers(ns).LayerIndx, MyN, MyB, DS, MyW.RES.EL(i), SUPROFS, FsuCU)
                            End If

                        End If


                        MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(ns).LayerIndx
                        MyW.SpLJ(i).gT(MyN) = MyW.SpLI(i).gT(MyN)
                        MyW.SpLJ(i).gD(MyN) = MyW.SpLI(i).gD(MyN)
                        MyW.SpLJ(i).e50(MyN) = MyW.SpLI(i).e50(MyN)
                        MyW.SpLJ(i).k(MyN) = MyW.SpLI(i).k(MyN)
                        MyW.SpLJ(i).OCR(0) = MyB.MyLayers(ns).OCR
                        MyW.SpLJ(i).Ko(MyN) = MyW.SpLI(i).Ko(MyN)
                        'THESE VARIABLES LATER ON HAVE BEEN ADDED FOR DESIGN CHECKS

                        MyW.nPoissonI(i) = MySoils(MyB.MyLayers(ns).LayerIndx).v
                        MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(ns).LayerIndx).v

                        MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(ns).LayerIndx).f
                        MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(ns).LayerIndx).f
                        MyW.SpLI(i).Kx(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).Kz
                        MyW.SpLJ(i).Kx(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).Kz

                    Next
                Catch ex As Exception
                    ' A failure on any node stops the rest of this stage's single-layer fill and
                    ' shows the exception text in a message box.
                    MsgBox(ex.ToString, , lstr(5281))
                End Try
            Case Is > 1
                'MORE THAN ONE SOIL LAYER
                ns = 1
                ' Layers are 1-based and are walked top-down, with ns only moving forward, past
                ' every layer top the spring lies below. This assumes both the layers and the
                ' nodes run from high to low elevation.
                For i = 0 To MyW.Nd  'LOOP OVER ALL (LEFT) SOIL SPRINGS
                    ' The J pass uses <=, so a node exactly at a layer top belongs to the lower
                    ' layer. For example, with layer 2 starting at EL = -5, a node at -5 moves ns
                    ' to 2 here.
                    Do While ns + 1 <= nL AndAlso MyW.RES.EL(i) <= MyB.MyLayers(ns + 1).EL
                        ns = ns + 1
                    Loop
                    ' This keeps ns within the layer count, so MyLayers(ns) is always a valid
                    ' index.
                    ns = Math.Min(ns, nL)
                    ' Here InitialUndrained is set only for SoilType 1 soils. Other soils keep
                    ' whatever value the J spring already held.
                    If MySoils(MyB.MyLayers(ns).LayerIndx).SoilType = 1 Then MyW.SpLJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).IsUndrained
                    MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(ns).LayerIndx
                    MyW.SpLJ(i).LayerIndex(MyN) = ns
                    ' The flag is reset for each node, so one undrained node does not trigger Su
                    ' adjustment for the nodes after it.
                    AdjustBondCUJ = False

                    Fc = 1
                    FsuCU = 1

                    FrCU = 1

                    c = MySoils(MyB.MyLayers(ns).LayerIndx).c / (CONVC)
                    FcCU = 1

                    ' Factor selection and the undrained modes match the single-layer path, but
                    ' use the layer found for this node.
                    If MyST(MyN).SoilCode_Use And MySoils(MyB.MyLayers(ns).LayerIndx).UseInVariation And MyST(MyN).UseMultipleCodes = False Then '07-03-2018
                        CASEF = MyST(MyN).SoilCode_Index
                        CASEA = MyST(MyN).SoilCode_Case
                        FsuCU = SoilCodes(CASEF).S(CASEA).F_Su
                        Fc = SoilCodes(CASEF).S(CASEA).F_C
                        FrCU = SoilCodes(CASEF).S(CASEA).F_Fr
                        FrCOS = Math.Atan(Math.Tan(Soils(MyB.MyLayers(ns).LayerIndx).FR * Math.PI / 180) / FrCU)
                        Fr = FrCOS


                    ElseIf MySoils(MyB.MyLayers(ns).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                        FsuCU = UserSoilCode1.S(0).F_Su
                        Fc = UserSoilCode1.S(0).F_C
                        FrCU = UserSoilCode1.S(0).F_Fr
                        FrCOS = Math.Atan(Math.Tan(Soils(MyB.MyLayers(ns).LayerIndx).FR * Math.PI / 180) / FrCU)
                        Fr = FrCOS

                    Else

                        Fr = MySoils(MyB.MyLayers(ns).LayerIndx).FR * Math.PI / 180
                        c = MySoils(MyB.MyLayers(ns).LayerIndx).c / (CONVC)
                    End If


                    If MySoils(MyB.MyLayers(ns).LayerIndx).SoilType = 1 Then
                        MyW.SpLJ(i).SoilType(MyN) = 1

                        Select Case MyST(MyN).UndrainedAnalysis
                            Case 0 'TOTAL STRESSES
                                c = c / (Fc)
                            Case 1 'TOTAL STRESSES - SUM OF PHI = 0
                                Fr = 0
                                c = MySoils(MyB.MyLayers(ns).LayerIndx).Su / (FsuCU * CONVC)
                                AdjustBondCUJ = True
                            Case 2 'TOTAL STRESSES - CHECK IF PHI = 0
                                If MySoils(MyB.MyLayers(ns).LayerIndx).IsUndrained Then
                                    c = MySoils(MyB.MyLayers(ns).LayerIndx).Su / (FsuCU * CONVC)
                                    Fr = 0
                                    AdjustBondCUJ = True
                                Else
                                    c = c / (Fc)
                                End If
                            Case 3 'UNDRAINED (WITH REDUCED PHI)
                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(ns).LayerIndx).FRu * Math.PI / 180) / FsuCU)

                                'CHECK IF OTHER CASES (A, C, D, E)
                                c = MySoils(MyB.MyLayers(ns).LayerIndx).Su / (FsuCU * CONVC)
                        End Select
                    Else

                        c = c / (Fc)
                    End If
                    If MySoils(MyB.MyLayers(ns).LayerIndx).SoilType = 5 Then 'If Rock
                        If MySoils(MyB.MyLayers(ns).LayerIndx).RockStrengthModel > 0 Then
                            HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(ns).LayerIndx), MyW.SvL(i, MyN), FsuCU, Fr, c)
                        End If
                    End If
                    MyW.SpLJ(i).Fr(MyN) = Fr
                    MyW.SpLJ(i).c(MyN) = c
                    MyW.SpLJ(i).Bond(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).BondConcreteWalls
                    MyW.SpLJ(i).SoilIndex(MyN) = MyB.MyLayers(ns).LayerIndx
                    MyW.SpLJ(i).gT(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).gt / (CONVC)
                    MyW.SpLJ(i).gD(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).gd / (CONVC)
                    MyW.SpLJ(i).e50(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).e50 / 100
                    MyW.SpLJ(i).k(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).kReese / (CONVC) * CONVLD
                    MyW.SpLJ(i).OCR(0) = MyB.MyLayers(ns).OCR
                    MyW.SpLJ(i).Ko(MyN) = MyB.MyLayers(ns).Ko
                    MyW.SpLJ(i).fDM7 = MySoils(MyB.MyLayers(ns).LayerIndx).f
                    MyW.SpLJ(i).Kx(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).Kz
                    MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(ns).LayerIndx).v
                    If SuCheck = True Then
                        If AdjustBondCUJ = True Then
                            ' This adjusts the J spring after all of its other values are set, so
                            ' any changes the routine makes are the last written.
                            Call AdjustForSoilSpringSuProfiles(MyW.SpLJ(i), MySoils(MyB.MyLayers(ns).LayerIndx), MyB.MyLayers(ns).LayerIndx, MyN, MyB, DS, MyW.RES.EL(i), SUPROFS, FsuCU)
                        End If

                    End If
                Next
                ns = 1

                For i = 0 To MyW.Nd  'LOOP OVER ALL (LEFT) SOIL SPRINGS
                    'LAYER ASSIGNMENT BEGIN
                    Do While ns + 1 <= nL AndAlso MyW.RES.EL(i) < MyB.MyLayers(ns + 1).EL
                        ns = ns + 1
                    Loop
                    ns = Math.Min(ns, nL)
                    MyW.SpLI(i).SoilIndex(MyN) = MyB.MyLayers(ns).LayerIndx
                    MyW.SpLI(i).LayerIndex(MyN) = ns
                    AdjustBondCUI = False
                    'COMPUTE PARAMETERS FOR POINT SPRING i
                    If MySoils(MyB.MyLayers(ns).LayerIndx).SoilType = 1 Then
                        ' Unlike the J pass, non-SoilType-1 soils are explicitly marked as not
                        ' undrained here.
                        MyW.SpLI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).IsUndrained
                    Else
                        MyW.SpLI(i).InitialUndrained(MyN) = False
                    End If
                    Fc = 1
                    FsuCU = 1

                    FrCU = 1

                    c = MySoils(MyB.MyLayers(ns).LayerIndx).c / (CONVC)
                    FcCU = 1

                    If MyST(MyN).SoilCode_Use And MySoils(MyB.MyLayers(ns).LayerIndx).UseInVariation And MyST(MyN).UseMultipleCodes = False Then '07-03-2018
                        CASEF = MyST(MyN).SoilCode_Index
                        CASEA = MyST(MyN).SoilCode_Case
                        FsuCU = SoilCodes(CASEF).S(CASEA).F_Su
                        Fc = SoilCodes(CASEF).S(CASEA).F_C
                        FrCU = SoilCodes(CASEF).S(CASEA).F_Fr
                        FrCOS = Math.Atan(Math.Tan(Soils(MyB.MyLayers(ns).LayerIndx).FR * Math.PI / 180) / FrCU)
                        Fr = FrCOS


                    ElseIf MySoils(MyB.MyLayers(ns).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                        FsuCU = UserSoilCode1.S(0).F_Su
                        Fc = UserSoilCode1.S(0).F_C
                        FrCU = UserSoilCode1.S(0).F_Fr
                        FrCOS = Math.Atan(Math.Tan(Soils(MyB.MyLayers(ns).LayerIndx).FR * Math.PI / 180) / FrCU)
                        Fr = FrCOS

                    Else

                        Fr = MySoils(MyB.MyLayers(ns).LayerIndx).FR * Math.PI / 180
                        c = MySoils(MyB.MyLayers(ns).LayerIndx).c / (CONVC)
                    End If


                    If MySoils(MyB.MyLayers(ns).LayerIndx).SoilType = 1 Then
                        MyW.SpLI(i).SoilType(MyN) = 1
                        Select Case MyST(MyN).UndrainedAnalysis
                            Case 0 'TOTAL STRESSES
                                c = c / (Fc)
                            Case 1 'TOTAL STRESSES - SUM OF PHI = 0
                                Fr = 0
                                c = MySoils(MyB.MyLayers(ns).LayerIndx).Su / (CONVC * FsuCU)
                                AdjustBondCUI = True
                            Case 2 'TOTAL STRESSES - CHECK IF PHI = 0
                                If MySoils(MyB.MyLayers(ns).LayerIndx).IsUndrained Then
                                    c = MySoils(MyB.MyLayers(ns).LayerIndx).Su / (CONVC * FsuCU)
                                    Fr = 0
                                    AdjustBondCUI = True
                                Else
                                    c = c / (Fc)
                                End If
                            Case 3 'UNDRAINED (WITH REDUCED PHI)
                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(ns).LayerIndx).FRu * Math.PI / 180) / FsuCU)
                                'CHECK IF OTHER CASES (A, C, D, E)
                                c = MySoils(MyB.MyLayers(ns).LayerIndx).Su / (FsuCU * CONVC)
                        End Select
                    Else

                        c = c / (Fc)
                    End If

                    If MySoils(MyB.MyLayers(ns).LayerIndx).SoilType = 5 Then 'If Rock
                        If MySoils(MyB.MyLayers(ns).LayerIndx).RockStrengthModel > 0 Then
                            ' The rock conversion uses the same stage and node inputs as for the J
                            ' spring, but it gets this spring's own layer.
                            HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(ns).LayerIndx), MyW.SvL(i, MyN), FsuCU, Fr, c)
                        End If
                    End If
                    MyW.SpLI(i).Fr(MyN) = Fr
                    MyW.SpLI(i).c(MyN) = c
                    MyW.SpLI(i).Bond(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).BondConcreteWalls
                    MyW.SpLI(i).SoilIndex(MyN) = MyB.MyLayers(ns).LayerIndx
                    MyW.SpLI(i).gT(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).gt / (CONVC)
                    MyW.SpLI(i).gD(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).gd / (CONVC)
                    MyW.SpLI(i).e50(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).e50 / 100
                    MyW.SpLI(i).k(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).kReese / (CONVC) * CONVLD
                    MyW.SpLI(i).OCR(0) = MyB.MyLayers(ns).OCR
                    MyW.SpLI(i).Ko(MyN) = MyB.MyLayers(ns).Ko
                    MyW.SpLI(i).fDM7 = MySoils(MyB.MyLayers(ns).LayerIndx).f
                    MyW.SpLI(i).Kx(MyN) = MySoils(MyB.MyLayers(ns).LayerIndx).Kz

                    If SuCheck = True Then
                        If AdjustBondCUI = True Then
                            ' This runs only when this node's own layer took the Su path in mode 1
                            ' or 2, because AdjustBondCUI is reset for each node.
                            Call AdjustForSoilSpringSuProfiles(MyW.SpLI(i), MySoils(MyB.MyLayers(ns).LayerIndx), MyB.MyLayers(ns).LayerIndx, MyN, MyB, DS, MyW.RES.EL(i), SUPROFS, FsuCU)
                        End If

                    End If

                Next
        End Select

    End Sub

End Module
