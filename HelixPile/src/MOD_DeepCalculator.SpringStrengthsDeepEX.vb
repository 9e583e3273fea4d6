' Builds the per-stage soil spring properties for one wall, either from a borehole or from custom
' layer lines, and then refines them in a fixed order. The entry method picks one builder by mode:
' borehole or layer lines, with or without soil zones, or a gravity-wall variant. It then assigns
' soil types, applies SPT and CPT records, optionally updates clay strengths, adjusts unsaturated
' stages and rechecks activation. Both builders shown here follow the same order. They first fill
' the left and right springs for each stage, then set each node's active and submerged flags for
' that stage against the ground surfaces and water levels. Last, they deactivate springs above the
' current wall top.
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_SuProfile
Imports MathNet.Numerics.Optimization
Imports MathNet.Numerics.Statistics
Imports Newtonsoft.Json.Serialization
Imports OpenTK.Audio

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple


#Region "SoilSpringStrengths"

        ''' <summary> Populates the soil spring strengths of a wall for each stage, from the borehole or from the custom layer lines.
        ''' <para>Also sets the soil spring soil types, applies SPT and CPT records and adjusts springs for unsaturated behavior.</para>
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsDeepEX(ByRef MyB As MOD_BoringClass.Boring, _
                                                                    ByRef MyW As WallResults, _
                                                                    ByRef MyST As List(Of Stage), _
                                                                    ByVal MyGWT As MODwater.GroundWater, _
                                                                    ByRef MySoils As List(Of ModSoils.Soil), _
                                                                    ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, _
                                                                    ByRef DS As DesignSection, _
                                                                    ByRef CheckActivationsB As Boolean, _
                                                                    ByRef Windex As Integer, _
                                                                    ByRef UseCustomLineMode As Boolean, _
                                                                    ByRef OptCheckSuSVE_LEM As Boolean, _
                                                                    ByVal MyWinst As WallInstance, _
                                                                    ByRef MyScratch As ScratchWriter, _
                                                                    ByRef Borings As List(Of Boring), _
                                                                    ByRef Soils As List(Of ModSoils.Soil), _
                                                                    ByRef SPT_Records As List(Of SPT_Record), _
                                                                    ByRef CPTlogs As List(Of CPTlog), _
                                                                    ByRef P3 As Project3D_Deep)


            ' The custom-line flag decides only where layer geometry comes from. The
            ' post-processing after the If block runs the same way for both sources.
            If UseCustomLineMode = False Then

                ' MyScratch is optional; when it is Nothing, no progress message is written and
                ' the calculation still runs.
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("10.1.A: Soil spring strengths for wall " & Windex & " defined from borehole " & MyB.Name)

                ' DS.SoilZones is read through Count, so it must be a created list even when no
                ' zones are defined. An empty list selects the plain borehole builder.
                If DS.SoilZones.Count = 0 Then

                    SetUp_SoilSpringStrengths_BASE(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3.SuProfiles)
                Else
                    SetUp_SoilSpringStrengths_BASE_WithSoilZones(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3.SuProfiles)
                End If

            Else

                ' The message reports the wall x coordinate because in this mode the layers are
                ' sampled at that x rather than taken from the named borehole.
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("10.1.B: Soil spring strengths for wall " & Windex & " defined from custom layer lines at wall coordinates" & MyW.RES.x)

                ' A wall flagged UseRT_Wall always takes the gravity-wall builder, whether or not
                ' soil zones exist. That builder also receives the staging entry's RT_Wal for this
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


            ' Soil types are assigned after strengths exist, using the last stage index MyST.Count
            ' - 1.
            Call SetUp_SoilSpringSoilTypes(MyW, MySoils, MyST.Count - 1)

            ' The SPT pass runs before the CPT pass, so any spring value both passes write ends up
            ' with the CPT result.
            SetUp_SoilSpringStrengthsSPT_DS(MyW, DS.Soil_Equation, True, DS.ProjectInfo, DS, UserSoilCode1, SPT_Records)
            ' The CPT pass also receives MySoils and the full boring list, which the SPT pass does
            ' not.
            SetUp_SoilSpringStrengthsCPT_DS(MyW, DS.Soil_Equation, False, DS.ProjectInfo, DS, UserSoilCode1, CPTlogs, MySoils, Borings)

            ' The optional Su update starts from stage 0 and runs before the unsaturated
            ' adjustment, so that adjustment sees the updated clay strengths.
            If OptCheckSuSVE_LEM Then SetUp_SuSVE_ClayStrengthsAllStages(0, MyW, MySoils, MyST, UserSoilCode1, DS.UpdateSuAtEveryStage, DS.ProjectInfo)

            ' The upper bound is inclusive and indexes MyST directly, so MyST must hold at least
            ' GetNumberOfStages() + 1 stages.
            For iSt = 0 To DS.GetNumberOfStages()

                ' Only stages whose unsaturated analysis mode is above zero are adjusted; stages
                ' with mode 0 keep their saturated springs.
                If MyST(iSt).UnsatSettings.AnalysisMode > 0 Then
                    ' The cohesion factor comes from the stage and the active soil code. It is
                    ' recomputed for each stage, because each stage carries its own unsaturated
                    ' settings.
                    Dim ReturnFs As Double = MyST(iSt).ReturnFScohesion(UserSoilCode1)

                    ' Each call covers a single stage index iSt. The adjustments therefore build
                    ' up stage by stage on the same wall results.
                    AdjustSoilSpringStrengthsForUnsaturatedBehavior(iSt, DS, MyST, MyW, MySoils, ReturnFs, P3)
                End If

            Next

            ' The activation recheck is the final step, so it sees the springs after the SPT, CPT,
            ' Su and unsaturated changes.
            RecheckSoilSpringAct(MyW, MyST)
        End Sub

#Region "BaseMethod"

        ''' <summary>
        ''' Borehole-based builder. The same boring supplies both sides for every stage, so layering
        ''' does not vary with x.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengths_BASE(ByVal MyB As Boring, _
                                                                    ByRef MyW As WallResults, _
                                                                    ByRef MyST As List(Of Stage), _
                                                                    ByRef MyGWT As MODwater.GroundWater, _
                                                                    ByRef MySoils As List(Of ModSoils.Soil), _
                                                                    ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, _
                                                                    ByRef DS As DesignSection, _
                                                                    ByRef CheckActivationsB As Boolean, _
                                                                    ByRef Windex As Integer, _
                                                                    ByRef Winst As WallInstance, _
                                                                    ByRef Soils As List(Of ModSoils.Soil), _
                                                                    ByRef SUPROFS As List(Of SuProfile))

            Dim Nsoils As Integer = MyB.Nlayers()
            Dim inull As String = Nothing
            Dim dnull As Double = Nothing
            Dim i As Integer, ii As Integer


            ' Nst is the last stage index; every stage loop below runs from 0 to Nst inclusive.
            Dim Nst As Integer = MyST.Count - 1
            Dim si As Integer, ssi As Integer


            Dim conv1 As Double = 1.0 / DS.ProjectInfo.ConvC
            Dim convLD2 As Double = DS.ProjectInfo.ConvLD ^ 2.0

            '**********************************************************************************************************************************
            'initialize all springs
            '**********************************************************************************************************************************
            For si = 0 To Nst

                ' Left and right springs for a stage are filled from the same boring and the same
                ' Su profiles before any activation flags are touched.
                Call SetLeftSideSprings(MyB, si, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)
                Call SetRightSideSprings(MyB, si, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)

            Next

            'change spring properties as the wall and water table changes in time
            For si = 0 To Nst
                ' Left-side activity is judged against the last point of the stage's left surface,
                ' and right-side activity against the first point of the right surface (nSr = 0).
                Dim nSl As Integer = MyST(si).SurfaceL.GetUpperBound(0)
                Dim nSr As Integer = 0
                ' Z is the water level used for the left springs and Zexc the level used for the
                ' right springs.
                Dim zGWT As Double = MyST(si).Water.Z
                Dim zGWTexc As Double = MyST(si).Water.Zexc

                ' A custom water surface overrides both flat levels. It is sampled at the wall x
                ' for the left side and at the first right-surface point x for the right side.
                If MyST(si).Water.UseCustomSurface Then
                    zGWT = MyST(si).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    zGWTexc = MyST(si).Water.CustomSurface.Y_Surface(MyST(si).SurfaceR(0).X)
                End If

                For iip = 0 To MyW.Nd
                    ' When CheckActivationsB is False, the active flags set by the side-spring
                    ' routines are kept as they are; only the submerged flags are recomputed.
                    If CheckActivationsB Then
                        If MyW.RES.EL(iip) < MyST(si).SurfaceL(nSl).Y Then
                            MyW.SpLI(iip).IsActive(si) = True
                            MyW.SpLJ(iip).IsActive(si) = True
                        End If
                        If MyW.RES.EL(iip) > MyST(si).SurfaceL(nSl).Y Then
                            MyW.SpLI(iip).IsActive(si) = False
                            MyW.SpLJ(iip).IsActive(si) = False
                        End If


                        'deactivate springs closest to wall if they are active
                        If MyW.RES.EL(iip) = MyST(si).SurfaceL(nSl).Y Then
                            MyW.SpLI(iip).IsActive(si) = False
                            MyW.SpLJ(iip).IsActive(si) = True
                        End If


                        ' The right side applies the same three-way rule against the first
                        ' right-surface point.
                        If MyW.RES.EL(iip) < MyST(si).SurfaceR(nSr).Y Then
                            MyW.SpRI(iip).IsActive(si) = True
                            MyW.SpRJ(iip).IsActive(si) = True
                        End If
                        If MyW.RES.EL(iip) > MyST(si).SurfaceR(nSr).Y Then
                            MyW.SpRI(iip).IsActive(si) = False
                            MyW.SpRJ(iip).IsActive(si) = False
                        End If
                        If MyW.RES.EL(iip) = MyST(si).SurfaceR(nSr).Y Then
                            MyW.SpRI(iip).IsActive(si) = False
                            MyW.SpRJ(iip).IsActive(si) = True
                        End If
                    End If

                    ' The submerged flags are cleared first, so each stage is judged only against
                    ' its own water level.
                    MyW.SpLI(iip).IsSubmerged(si) = False
                    MyW.SpLJ(iip).IsSubmerged(si) = False
                    ' The comparison is strict: a node exactly at the water level stays
                    ' unsubmerged.
                    If MyW.RES.EL(iip) < zGWT Then
                        MyW.SpLI(iip).IsSubmerged(si) = True
                        MyW.SpLJ(iip).IsSubmerged(si) = True
                    End If

                    MyW.SpRI(iip).IsSubmerged(si) = False
                    MyW.SpRJ(iip).IsSubmerged(si) = False
                    ' Right springs use the excavation-side level, so the two sides of one node
                    ' can differ. For example, with water at 5 on the left and 2 on the right, a
                    ' node at 3 is submerged only on the left.
                    If MyW.RES.EL(iip) < zGWTexc Then
                        MyW.SpRI(iip).IsSubmerged(si) = True
                        MyW.SpRJ(iip).IsSubmerged(si) = True
                    End If
                Next

                'deactivate all springs above the wall top during construction sequence
                Try
                    ' This step runs after the activation pass, so within the stage its result is
                    ' not overwritten by the surface tests above.
                    If Not DS.WallElements Is Nothing Then
                        ' The call goes through the first wall element but receives the whole
                        ' element list, the wall index, the instance and the staging entry. Any
                        ' exception it raises is swallowed by the empty Catch, leaving the flags
                        ' from the surface tests for that stage.
                        DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(si, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                    End If
                Catch ex As Exception

                End Try

            Next


        End Sub

        ''' <summary> Sets up the soil spring strengths from equivalent boreholes generated from the custom layer lines at the wall and at the excavation side.</summary>
        Public Shared Sub SetUp_SoilSpringStrengthsCustomLayerLines(ByVal MyB1 As Boring, _
                                                                    ByRef MyW As WallResults, _
                                                                    ByRef MyST As List(Of Stage), _
                                                                    ByRef MyGWT As MODwater.GroundWater, _
                                                                    ByRef MySoils As List(Of ModSoils.Soil), _
                                                                    ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, _
                                                                    ByRef DS As DesignSection, _
                                                                    ByRef CheckActivationsB As Boolean, _
                                                                    ByRef Windex As Integer, _
                                                                    ByRef Winst As WallInstance, _
                                                                    ByRef Soils As List(Of ModSoils.Soil), _
                                                                    ByRef P3 As Project3D_Deep)


            ' Equivalent borings are generated into this copy, so the caller's boring MyB1 is not
            ' passed to the layer-line generator.
            Dim MyB As New Boring(False, False)
            MyB1.CopyTo(MyB, False, False)

            Dim Nsoils As Integer = MyB.Nlayers()
            Dim inull As String = Nothing
            Dim dnull As Double = Nothing
            Dim i As Integer, ii As Integer
            Dim si As Integer, ssi As Integer

            ' Nst is the last stage index, used inclusively in all three stage loops.
            Dim Nst As Integer = MyST.Count - 1

            Dim conv1 As Double = 1.0 / DS.ProjectInfo.ConvC
            Dim convLD2 As Double = DS.ProjectInfo.ConvLD ^ 2.0

            '**********************************************************************************************************************************
            'initialize all springs
            '**********************************************************************************************************************************
            For si = 0 To Nst

                ' Left springs must be set while MyB still holds the boring generated at the wall
                ' x for this stage. It is rebuilt for the excavation side right after.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(si, MyW.RES.x, DS, MyB, MySoils, P3)
                ' The Su profiles come from the 3D project rather than from a separate argument,
                ' as they do in the borehole builder.
                Call SetLeftSideSprings(MyB, si, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)

            Next

            ' MyB is rebuilt for each stage at that stage's first right-surface point.
            For si = 0 To Nst
                DS.LayerLines(0).GenerateEquivalentBoringAtX(si, MyST(si).SurfaceR(0).X, DS, MyB, MySoils, P3)

                ' Right springs for stage si take their layering from the excavation-side boring
                ' generated just above. The layering can therefore differ from the left side
                ' whenever the layer lines slope.
                Call SetRightSideSprings(MyB, si, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)

            Next

            'change spring properties as the wall and water table changes in time
            For si = 0 To Nst
                ' From here on the method repeats the borehole builder's activation and
                ' submergence rules exactly; only the layering used for the springs differs.
                Dim nSl As Integer = MyST(si).SurfaceL.GetUpperBound(0)
                Dim nSr As Integer = 0
                Dim zGWT As Double = MyST(si).Water.Z
                Dim zGWTexc As Double = MyST(si).Water.Zexc

                ' The custom water surface is sampled at the same two x positions used to generate
                ' the left and right equivalent borings.
                If MyST(si).Water.UseCustomSurface Then
                    zGWT = MyST(si).Water.CustomSurface.Y_Surface(MyW.RES.x)
                    zGWTexc = MyST(si).Water.CustomSurface.Y_Surface(MyST(si).SurfaceR(0).X)
                End If


                For iip = 0 To MyW.Nd
                    ' When CheckActivationsB is False, the activity set during spring
                    ' initialization stands for every node and stage.
                    If CheckActivationsB Then
                        If MyW.RES.EL(iip) < MyST(si).SurfaceL(nSl).Y Then
                            MyW.SpLI(iip).IsActive(si) = True
                            MyW.SpLJ(iip).IsActive(si) = True
                        End If
                        If MyW.RES.EL(iip) > MyST(si).SurfaceL(nSl).Y Then
                            MyW.SpLI(iip).IsActive(si) = False
                            MyW.SpLJ(iip).IsActive(si) = False
                        End If


                        'deactivate springs closest to wall if they are active
                        If MyW.RES.EL(iip) = MyST(si).SurfaceL(nSl).Y Then
                            MyW.SpLI(iip).IsActive(si) = False
                            MyW.SpLJ(iip).IsActive(si) = True
                        End If


                        If MyW.RES.EL(iip) < MyST(si).SurfaceR(nSr).Y Then
                            MyW.SpRI(iip).IsActive(si) = True
                            MyW.SpRJ(iip).IsActive(si) = True
                        End If
                        If MyW.RES.EL(iip) > MyST(si).SurfaceR(nSr).Y Then
                            MyW.SpRI(iip).IsActive(si) = False
                            MyW.SpRJ(iip).IsActive(si) = False
                        End If
                        If MyW.RES.EL(iip) = MyST(si).SurfaceR(nSr).Y Then
                            MyW.SpRI(iip).IsActive(si) = False
                            MyW.SpRJ(iip).IsActive(si) = True
                        End If
                    End If

                    ' Submergence is recomputed for each stage from scratch, so a water level that
                    ' drops in a later stage clears the flag.
                    MyW.SpLI(iip).IsSubmerged(si) = False
                    MyW.SpLJ(iip).IsSubmerged(si) = False
                    If MyW.RES.EL(iip) < zGWT Then
                        MyW.SpLI(iip).IsSubmerged(si) = True
                        MyW.SpLJ(iip).IsSubmerged(si) = True
                    End If

                    MyW.SpRI(iip).IsSubmerged(si) = False
                    MyW.SpRJ(iip).IsSubmerged(si) = False
                    If MyW.RES.EL(iip) < zGWTexc Then
                        MyW.SpRI(iip).IsSubmerged(si) = True
                        MyW.SpRJ(iip).IsSubmerged(si) = True
                    End If
                Next

                'deactivate all springs above the wall top during construction sequence
                Try
                    ' The wall-top deactivation runs last in each stage, after activation and
                    ' submergence, and any failure inside it is ignored, as in the borehole
                    ' builder.
                    If Not DS.WallElements Is Nothing Then
                        DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(si, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                    End If
                Catch ex As Exception

                End Try

            Next


        End Sub

#End Region

#End Region

    End Class
End Module
