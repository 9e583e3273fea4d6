Partial Module MOD_DeepCalculator
    Partial Class DeepCalculatorSimple
        ''' <summary>
        ''' The scratch message carries the wall index and the boring name or wall x, which lets a
        ''' log show which strata source fed each wall.
        ''' </summary>
        Shared Sub SetUp_SoilSpringStrengths(ByRef MyB As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef OptCheckSuSVE_LEM As Boolean, ByVal MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef Borings As List(Of Boring), ByRef Soils As List(Of Soil), ByRef SPT_Records As List(Of SPT_Record), ByRef CPTlogs As List(Of CPTlog), ByRef P3 As Project3D_Deep)

            If UseCustomLineMode = False Then
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.1.A: Soil spring strengths for wall " & Windex & " defined from borehole " & MyB.Name)
                If DS.SoilZones.Count = 0 Then
                    SetUp_SoilSpringStrengths_BASE(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3.SuProfiles)
                Else
                    SetUp_SoilSpringStrengths_BASE_WithSoilZones(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3.SuProfiles)
                End If
            Else
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.1.B: Soil spring strengths for wall " & Windex & " defined from custom layer lines at wall coordinates" & MyW.RES.x)
                ' The gravity-wall builder is reached only in custom-line mode with UseRT_Wall
                ' set, and it ignores soil zones. It receives the staging record's RT_Wal for this
                ' wall index.
                If MyWinst.UseRT_Wall = False Then
                    If DS.SoilZones.Count = 0 Then
                        SetUp_SoilSpringStrengthsCustomLayerLines(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3)
                    Else
                        SetUp_SoilSpringStrengthsCustomLayerLines_WithSoilZones(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3)
                    End If
                Else
                    SetUp_SoilSpringStrengthsCustomLayerLines_GravityWall(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, DS.Staging(Windex).RT_Wal, MyWinst, Soils, P3)
                End If
            End If

            ' MyST.Count - 1 is the index of the last stage, so soil types are set using the full
            ' stage range after every builder has filled the springs.
            SetUp_SoilSpringSoilTypes(MyW, MySoils, MyST.Count - 1)

            ' SPT and CPT strength setting both run after the builder, and both take the same soil
            ' equation and project info from DS. The SPT call receives True as its third argument
            ' and the CPT call receives False.
            SetUp_SoilSpringStrengthsSPT_DS(MyW, DS.Soil_Equation, True, DS.ProjectInfo, DS, UserSoilCode1, SPT_Records)
            SetUp_SoilSpringStrengthsCPT_DS(MyW, DS.Soil_Equation, False, DS.ProjectInfo, DS, UserSoilCode1, CPTlogs, MySoils, Borings)

            ' The clay strength update runs only when OptCheckSuSVE_LEM is set. It starts from
            ' stage 0 and passes DS.UpdateSuAtEveryStage along. It runs after the SPT and CPT
            ' steps, so it works on springs those steps have already touched.
            If OptCheckSuSVE_LEM Then SetUp_SuSVE_ClayStrengthsAllStages(0, MyW, MySoils, MyST, UserSoilCode1, DS.UpdateSuAtEveryStage, DS.ProjectInfo)

            ' The loop goes to DS.GetNumberOfStages and indexes MyST with each value. Only stages
            ' whose unsaturated analysis mode is above zero are changed, and each uses the
            ' cohesion factor of that stage for the user soil code. For example, with modes 0, 2,
            ' 0 across three stages, only stage 1 gets the suction adjustment.
            For Stage = 0 To DS.GetNumberOfStages
                If MyST(Stage).UnsatSettings.AnalysisMode > 0 Then
                    Dim FScohesion = MyST(Stage).ReturnFScohesion(UserSoilCode1)
                    'soil suction
                    AdjustSoilSpringStrengthsForUnsaturatedBehavior(Stage, DS, MyST, MyW, MySoils, FScohesion, P3)
                End If
            Next

            ' The activation recheck is the last step, after strengths, soil types and any suction
            ' changes are in place.
            RecheckSoilSpringAct(MyW, MyST)

        End Sub
        ''' <summary>
        ''' This overload follows the same path without a wall instance. It has no gravity-wall
        ''' branch, so custom-line mode always goes to a layer-line builder. It also has no
        ''' unsaturated suction loop, so only the steps shown below run after the builder.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengths(ByRef MyB As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef OptCheckSuSVE_LEM As Boolean, ByRef MyScratch As ScratchWriter, ByRef Borings As List(Of Boring), ByRef Soils As List(Of Soil), ByRef SPT_Records As List(Of SPT_Record), ByRef CPTlogs As List(Of CPTlog), ByRef P3 As Project3D_Deep)

            If UseCustomLineMode = False Then
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.1.A: Soil spring strengths for wall " & Windex & " defined from borehole " & MyB.Name)
                If DS.SoilZones.Count = 0 Then
                    SetUp_SoilSpringStrengths_BASE(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, Soils, P3.SuProfiles)
                Else
                    SetUp_SoilSpringStrengths_BASE_WithSoilZones(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, Soils, P3.SuProfiles)
                End If
            Else
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.1.B: Soil spring strengths for wall " & Windex & " defined from custom layer lines at wall coordinates" & MyW.RES.x)
                If DS.SoilZones.Count = 0 Then
                    SetUp_SoilSpringStrengthsCustomLayerLines(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, Soils, P3)
                Else
                    SetUp_SoilSpringStrengthsCustomLayerLines_WithSoilZones(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, Soils, P3)
                End If
            End If

            SetUp_SoilSpringSoilTypes(MyW, MySoils, MyST.Count - 1)

            SetUp_SoilSpringStrengthsSPT_DS(MyW, DS.Soil_Equation, True, DS.ProjectInfo, DS, UserSoilCode1, SPT_Records)
            SetUp_SoilSpringStrengthsCPT_DS(MyW, DS.Soil_Equation, False, DS.ProjectInfo, DS, UserSoilCode1, CPTlogs, MySoils, Borings)

            If OptCheckSuSVE_LEM Then SetUp_SuSVE_ClayStrengthsAllStages(0, MyW, MySoils, MyST, UserSoilCode1, DS.UpdateSuAtEveryStage, DS.ProjectInfo)

            ' As in the other overload, the activation recheck comes after every strength step.
            RecheckSoilSpringAct(MyW, MyST)

        End Sub
        ''' <summary>
        ''' This builder uses the boring as passed, with no copy or zone adjustment. The same strata
        ''' feed both sides in every stage. The springs are filled first, and activation and
        ''' submersion flags are then set per stage and node.
        ''' </summary>
        Shared Sub SetUp_SoilSpringStrengths_BASE(ByVal MyB As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Soils As List(Of Soil), ByRef SUPROFS As List(Of SuProfile))

            MyB.Nlayers()

            Dim L As Integer = 0
            Dim N As Integer = MyST.Count - 1
            Dim N1 As Integer
            Dim Convstress = 1 / DS.ProjectInfo.ConvC
            Dim ConvL2 = DS.ProjectInfo.ConvLD ^ 2
            Dim Yw_Left As Double
            Dim Yw_Right As Double

            ' Every stage index from 0 to the last gets its left springs and then its right
            ' springs from the same boring.
            For Stage = 0 To N
                'Left Springs
                SetLeftSideSprings(MyB, Stage, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)

                'Right Springs
                SetRightSideSprings(MyB, Stage, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)
            Next

            'Check if springs are under surface line
            For Stage = 0 To N
                N1 = MyST(Stage).SurfaceL.GetUpperBound(0)
                ' By default the left side takes its water level from Water.Z and the right side
                ' from Water.Zexc. A custom water surface replaces both with its single elevation
                ' at the wall's x, so the two sides then share one level.
                Yw_Left = MyST(Stage).Water.Z
                Yw_Right = MyST(Stage).Water.Zexc
                If MyST(Stage).Water.UseCustomSurface = True Then
                    Yw_Left = MyST(Stage).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    Yw_Right = MyST(Stage).Water.CustomSurface.Y_Surface(MyW.RES.x)
                End If
                ' This call passes Project3D, not a P3 argument, as the layer-line builders do.
                Dim Y_surf = Y_SurfaceGeneral(Stage, MyW.RES.x, DS, Project3D)
                For I = 0 To MyW.Nd
                    If CheckActivationsB = True Then
                        If MyW.RES.EL(I) < Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = True
                            MyW.SpLJ(I).IsActive(Stage) = True
                        End If
                        If MyW.RES.EL(I) > Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = False
                            MyW.SpLJ(I).IsActive(Stage) = False
                        End If
                        If MyW.RES.EL(I) = Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = False
                            MyW.SpLJ(I).IsActive(Stage) = True 'Interface point
                        End If

                        If MyW.RES.EL(I) < Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = True
                            MyW.SpRJ(I).IsActive(Stage) = True
                        End If
                        If MyW.RES.EL(I) > Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = False
                            MyW.SpRJ(I).IsActive(Stage) = False
                        End If
                        If MyW.RES.EL(I) = Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = False
                            MyW.SpRJ(I).IsActive(Stage) = True
                        End If
                    End If

                    ' The submersion flags are cleared before the test, so a node whose elevation
                    ' equals the water level ends up not submerged. With water at 4.0, a node at
                    ' 4.0 stays dry and a node at 3.9 is marked submerged.
                    MyW.SpLI(I).IsSubmerged(Stage) = False
                    MyW.SpLJ(I).IsSubmerged(Stage) = False

                    If MyW.RES.EL(I) < Yw_Left Then
                        MyW.SpLI(I).IsSubmerged(Stage) = True
                        MyW.SpLJ(I).IsSubmerged(Stage) = True
                    End If

                    'Check if springs are in the water
                    MyW.SpRI(I).IsSubmerged(Stage) = False
                    MyW.SpRJ(I).IsSubmerged(Stage) = False
                    ' The right side is tested against its own level, so with Z = 6.0 and Zexc =
                    ' 2.0 a node at 4.0 is submerged on the left but not on the right.
                    If MyW.RES.EL(I) < Yw_Right Then
                        MyW.SpRI(I).IsSubmerged(Stage) = True
                        MyW.SpRJ(I).IsSubmerged(Stage) = True
                    End If
                Next
            Next


        End Sub
        ''' <summary>
        ''' This builder strata-fills the springs from layer lines evaluated at the wall's x rather
        ''' than from the borehole. It then applies the same surface and water flagging as the
        ''' borehole builder.
        ''' </summary>
        Shared Sub SetUp_SoilSpringStrengthsCustomLayerLines(ByVal MyB1 As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep)

            ' The incoming boring is copied into a local Boring, so the layer-line generation
            ' below writes into that copy and not into MyB1.
            Dim MyB As New Boring(False, False)
            MyB1.CopyTo(MyB, False, False)
            MyB.Nlayers()

            Dim L As Integer = 0
            Dim N As Integer = MyST.Count - 1
            Dim N1 As Integer
            Dim N2 As Integer
            Dim Convstress = 1 / DS.ProjectInfo.ConvC
            Dim ConvL2 = DS.ProjectInfo.ConvLD ^ 2
            Dim Yw_Left As Double
            Dim Yw_Right As Double

            ' The equivalent boring is generated once, for stage index 0 at MyW.RES.x, and the
            ' same strata then serve every stage on both sides.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.RES.x, DS, MyB, MySoils, P3)
            MyB.Nlayers()

            For Stage = 0 To N
                'Left Springs
                SetLeftSideSprings(MyB, Stage, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
            Next

            ' The left springs are filled for all stages before any right springs are filled, with
            ' Nlayers called on the boring between the two passes.
            MyB.Nlayers()

            For Stage = 0 To N
                'Right Springs
                SetRightSideSprings(MyB, Stage, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
            Next

            'Check if springs are under surface line
            For Stage = 0 To N
                N1 = MyST(Stage).SurfaceL.GetUpperBound(0)
                Yw_Left = MyST(Stage).Water.Z
                Yw_Right = MyST(Stage).Water.Zexc
                If MyST(Stage).Water.UseCustomSurface = True Then
                    Yw_Left = MyST(Stage).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    Yw_Right = MyST(Stage).Water.CustomSurface.Y_Surface(MyW.RES.x)
                End If
                ' The surface elevation here comes from P3, the project passed to this builder,
                ' for each stage at the wall's x.
                Dim Y_surf = Y_SurfaceGeneral(Stage, MyW.RES.x, DS, P3)
                For I = 0 To MyW.Nd
                    ' The rules match the borehole builder: nodes below the surface are active,
                    ' nodes above it are inactive, and a node exactly at the surface keeps only
                    ' its J spring active.
                    If CheckActivationsB = True Then
                        If MyW.RES.EL(I) < Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = True
                            MyW.SpLJ(I).IsActive(Stage) = True
                        End If
                        If MyW.RES.EL(I) > Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = False
                            MyW.SpLJ(I).IsActive(Stage) = False
                        End If
                        If MyW.RES.EL(I) = Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = False
                            MyW.SpLJ(I).IsActive(Stage) = True 'Interface point
                        End If

                        If MyW.RES.EL(I) < Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = True
                            MyW.SpRJ(I).IsActive(Stage) = True
                        End If
                        If MyW.RES.EL(I) > Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = False
                            MyW.SpRJ(I).IsActive(Stage) = False
                        End If
                        If MyW.RES.EL(I) = Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = False
                            MyW.SpRJ(I).IsActive(Stage) = True
                        End If
                    End If

                    ' Left and right submersion are reset and then tested separately against
                    ' Yw_Left and Yw_Right, so each side follows its own water level.
                    MyW.SpLI(I).IsSubmerged(Stage) = False
                    MyW.SpLJ(I).IsSubmerged(Stage) = False

                    If MyW.RES.EL(I) < Yw_Left Then
                        MyW.SpLI(I).IsSubmerged(Stage) = True
                        MyW.SpLJ(I).IsSubmerged(Stage) = True
                    End If

                    'Check if springs are in the water
                    MyW.SpRI(I).IsSubmerged(Stage) = False
                    MyW.SpRJ(I).IsSubmerged(Stage) = False
                    If MyW.RES.EL(I) < Yw_Right Then
                        MyW.SpRI(I).IsSubmerged(Stage) = True
                        MyW.SpRJ(I).IsSubmerged(Stage) = True
                    End If
                Next
            Next


        End Sub
        ''' <summary>
        ''' This builder takes the borehole strata and, for each stage, resets a working copy from
        ''' MyB1 and adjusts it for the soil zones at the wall's x. Zone changes can therefore
        ''' differ between stages without building on one another.
        ''' </summary>
        Shared Sub SetUp_SoilSpringStrengths_BASE_WithSoilZones(ByVal MyB1 As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Soils As List(Of Soil), ByRef SUPROFS As List(Of SuProfile))

            Dim L As Integer = 0
            Dim N As Integer = MyST.Count - 1
            Dim N1 As Integer
            Dim N2 As Integer
            Dim Convstress = 1 / DS.ProjectInfo.ConvC
            Dim ConvL2 = DS.ProjectInfo.ConvLD ^ 2
            Dim Yw_Left As Double
            Dim Yw_Right As Double

            Dim MyB As New Boring(False, False)
            'Adjust borings
            MyB1.CopyTo(MyB, False, False)
            Call SoilZone.AdjustBoringForZones(MyB, 0, MyW.RES.x, MySoils, DS.SoilZones)

            For Stage = 0 To N
                ' Copying MyB1 afresh at the start of each stage keeps one stage's zone adjustment
                ' out of the next. Without it, stage 2 would start from strata already altered for
                ' stage 1.
                MyB1.CopyTo(MyB, False, False)
                Call SoilZone.AdjustBoringForZones(MyB, Stage, MyW.RES.x, MySoils, DS.SoilZones)
                MyB.Nlayers()
                'Left Springs
                SetLeftSideSprings(MyB, Stage, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)
                'Right Springs
                SetRightSideSprings(MyB, Stage, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)
            Next

            'Check if springs are under surface line
            For Stage = 0 To N
                N1 = MyST(Stage).SurfaceL.GetUpperBound(0)
                Yw_Left = MyST(Stage).Water.Z
                Yw_Right = MyST(Stage).Water.Zexc
                If MyST(Stage).Water.UseCustomSurface = True Then
                    Yw_Left = MyST(Stage).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    Yw_Right = MyST(Stage).Water.CustomSurface.Y_Surface(MyW.RES.x)
                End If
                ' The surface is evaluated at the wall's x for each stage, and CheckActivationsB
                ' then decides whether activation is rewritten.
                Dim Y_surf = Y_SurfaceGeneral(Stage, MyW.RES.x, DS, Project3D)
                For I = 0 To MyW.Nd
                    ' The activation rules are the same as in the other builders, including the
                    ' interface case where only the J spring stays active.
                    If CheckActivationsB = True Then
                        If MyW.RES.EL(I) < Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = True
                            MyW.SpLJ(I).IsActive(Stage) = True
                        End If
                        If MyW.RES.EL(I) > Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = False
                            MyW.SpLJ(I).IsActive(Stage) = False
                        End If
                        If MyW.RES.EL(I) = Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = False
                            MyW.SpLJ(I).IsActive(Stage) = True 'Interface point
                        End If

                        If MyW.RES.EL(I) < Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = True
                            MyW.SpRJ(I).IsActive(Stage) = True
                        End If
                        If MyW.RES.EL(I) > Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = False
                            MyW.SpRJ(I).IsActive(Stage) = False
                        End If
                        If MyW.RES.EL(I) = Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = False
                            MyW.SpRJ(I).IsActive(Stage) = True
                        End If
                    End If

                    ' The submersion rules are the same as elsewhere: strictly below the level
                    ' counts as submerged, and being at the level does not.
                    MyW.SpLI(I).IsSubmerged(Stage) = False
                    MyW.SpLJ(I).IsSubmerged(Stage) = False

                    If MyW.RES.EL(I) < Yw_Left Then
                        MyW.SpLI(I).IsSubmerged(Stage) = True
                        MyW.SpLJ(I).IsSubmerged(Stage) = True
                    End If

                    'Check if springs are in the water
                    MyW.SpRI(I).IsSubmerged(Stage) = False
                    MyW.SpRJ(I).IsSubmerged(Stage) = False
                    If MyW.RES.EL(I) < Yw_Right Then
                        MyW.SpRI(I).IsSubmerged(Stage) = True
                        MyW.SpRJ(I).IsSubmerged(Stage) = True
                    End If
                Next
            Next


        End Sub
        ''' <summary>
        ''' This builder combines layer lines with soil zones. MyB2 holds the boring generated at
        ''' the wall's x. Each stage copies it into MyB and applies that stage's zone adjustment
        ''' before filling springs, so MyB2 stays unadjusted as the per-stage starting point.
        ''' </summary>
        Shared Sub SetUp_SoilSpringStrengthsCustomLayerLines_WithSoilZones(ByVal MyB1 As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep)

            Dim MyB As New Boring(False, False)
            Dim MyB2 As New Boring(False, False)
            MyB1.CopyTo(MyB, False, False)

            MyB.Nlayers()

            Dim L, N, N1, N2 As Integer
            L = 0
            N = MyST.Count - 1

            Dim Convstress = 1 / DS.ProjectInfo.ConvC
            Dim ConvL2 = DS.ProjectInfo.ConvLD ^ 2
            Dim Yw_Left As Double
            Dim Yw_Right As Double

            ' The left pass uses the boring generated here from the first layer line at stage
            ' index 0.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.RES.x, DS, MyB2, MySoils, P3)

            For Stage = 0 To N
                ' Resetting MyB from MyB2 before each zone adjustment stops adjustments from
                ' piling up across stages.
                MyB2.CopyTo(MyB, False, False)
                SoilZone.AdjustBoringForZones(MyB, Stage, MyW.RES.x, MySoils, DS.SoilZones)
                'Left Springs
                SetLeftSideSprings(MyB, Stage, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
            Next

            ' The equivalent boring is generated again into MyB2 before the right pass starts. The
            ' right pass then repeats the same per-stage copy and zone adjustment.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.RES.x, DS, MyB2, MySoils, P3)

            For Stage = 0 To N
                MyB2.CopyTo(MyB, False, False)
                SoilZone.AdjustBoringForZones(MyB, Stage, MyW.RES.x, MySoils, DS.SoilZones)
                'Right Springs
                SetRightSideSprings(MyB, Stage, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
            Next

            'Check if springs are under surface line
            For Stage = 0 To N
                N1 = MyST(Stage).SurfaceL.GetUpperBound(0)
                Yw_Left = MyST(Stage).Water.Z
                Yw_Right = MyST(Stage).Water.Zexc
                If MyST(Stage).Water.UseCustomSurface = True Then
                    Yw_Left = MyST(Stage).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    Yw_Right = MyST(Stage).Water.CustomSurface.Y_Surface(MyW.RES.x)
                End If
                ' From here the surface and water flagging matches the other layer-line builder,
                ' using P3 for the surface elevation.
                Dim Y_surf = Y_SurfaceGeneral(Stage, MyW.RES.x, DS, P3)
                For I = 0 To MyW.Nd
                    ' Activation follows the same three-way rule. For example, with the surface at
                    ' 5.0, a node at 5.0 has SpRI inactive and SpRJ active.
                    If CheckActivationsB = True Then
                        If MyW.RES.EL(I) < Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = True
                            MyW.SpLJ(I).IsActive(Stage) = True
                        End If
                        If MyW.RES.EL(I) > Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = False
                            MyW.SpLJ(I).IsActive(Stage) = False
                        End If
                        If MyW.RES.EL(I) = Y_surf Then
                            MyW.SpLI(I).IsActive(Stage) = False
                            MyW.SpLJ(I).IsActive(Stage) = True 'Interface point
                        End If

                        If MyW.RES.EL(I) < Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = True
                            MyW.SpRJ(I).IsActive(Stage) = True
                        End If
                        If MyW.RES.EL(I) > Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = False
                            MyW.SpRJ(I).IsActive(Stage) = False
                        End If
                        If MyW.RES.EL(I) = Y_surf Then
                            MyW.SpRI(I).IsActive(Stage) = False
                            MyW.SpRJ(I).IsActive(Stage) = True
                        End If
                    End If

                    MyW.SpLI(I).IsSubmerged(Stage) = False
                    MyW.SpLJ(I).IsSubmerged(Stage) = False

                    ' Each side is again tested strictly against its own water level after the
                    ' flags are cleared.
                    If MyW.RES.EL(I) < Yw_Left Then
                        MyW.SpLI(I).IsSubmerged(Stage) = True
                        MyW.SpLJ(I).IsSubmerged(Stage) = True
                    End If

                    'Check if springs are in the water
                    MyW.SpRI(I).IsSubmerged(Stage) = False
                    MyW.SpRJ(I).IsSubmerged(Stage) = False
                    If MyW.RES.EL(I) < Yw_Right Then
                        MyW.SpRI(I).IsSubmerged(Stage) = True
                        MyW.SpRJ(I).IsSubmerged(Stage) = True
                    End If
                Next
            Next


        End Sub
    End Class
End Module
