' Builds this finite-element model from the project data: ground and water surfaces for each
' stage, soil layers and soil zones, soil surcharges, structural elements and point loads on
' pile-group slabs. Both import routines run the same fixed sequence. They reset the per-stage
' flags, run the project's stage consistency check and store the model box, then build the stage
' surfaces, then import loads, soil and elements, and finish with calculateMaxLoadScale. The box
' bounds set by addBoxDimensions are shared state that the surface and layer builders read, so
' they are set before either runs. Each surface is built in three steps: lay a base surface, add
' the active excavation and backfill perimeters, then generate its mesh.
Partial Friend Class systematicFEMmodel3D

    '3D FEM added load
    Friend Sub addPilegroupPointLoads(ByRef F As HelixPile.Footing, ByRef ist As Integer, ByRef FS_LL As Double, ByRef pilegroup As FEfoundation3D)

        ' Selects on LoadingMode. Mode 0 adds the footing resultant scaled by FS_LL. Mode 1 adds
        ' one load for each entry of F.MyLoads, plus one more for each of its dynamic-excitation
        ' sub-loads. Mode 2 adds the unscaled resultant plus one load for every sub-load. Any
        ' other value adds nothing.
        Select Case F.LoadingMode

            Case 0 'general
                ' Each array has indices 0 to Nstages, but only index ist is filled and flagged,
                ' so the point load acts only in stage ist and is zero in every other stage.
                Dim Px(Nstages), Py(Nstages), Pz(Nstages), Mx(Nstages), My(Nstages), Mz(Nstages) As Double
                Dim Pflag(Nstages) As Boolean
                Px(ist) = F.Vx(ist) * FS_LL
                Py(ist) = F.Vy(ist) * FS_LL
                ' The vertical load is negated and scaled, so P = 100 with FS_LL = 1.5 gives Pz =
                ' -150.
                Pz(ist) = -F.P(ist) * FS_LL
                Mx(ist) = F.Mx(ist) * FS_LL
                My(ist) = F.Myy(ist) * FS_LL
                Mz(ist) = F.Torsion(ist) * FS_LL
                Pflag(ist) = True
                Dim xx(ist) As Double
                Dim yy(ist) As Double

                ' The point sits at the footing position plus its xg/yg offset. Rounding to 8
                ' decimals drops floating noise, so 2.0000000001 becomes 2.
                Dim xp As Double = Math.Round(F.x + F.xg, 8)
                Dim yp As Double = Math.Round(F.y + F.yg, 8)
                'get foundationSlab? add to foundationSlab
                pilegroup.slab.AddPointLoad(New FEpointload3D(xp, yp, pilegroup.slab.zc, Px, Py, Pz, My, Mx, Mz, Pflag))

            Case 1

                ' Mode 1 does not scale by FS_LL and leaves Mz at zero. Each entry's own local X,Y
                ' is converted through F.SetCoordinatesX1Y1toGlobal before rounding.
                For i = 0 To F.MyLoads.Count - 1

                    Dim Px(Nstages), Py(Nstages), Pz(Nstages), Mx(Nstages), My(Nstages), Mz(Nstages) As Double
                    Dim Pflag(Nstages) As Boolean
                    Pflag(ist) = True
                    Dim xx(ist) As Double
                    Dim yy(ist) As Double
                    ' Uses the entry's critical axial and horizontal loads for stage ist, with the
                    ' axial value negated as in mode 0.
                    Pz(ist) = -F.MyLoads(i).ReturnCriticalLoadAxial(ist)
                    Py(ist) = F.MyLoads(i).ReturnCriticalLoadHorizontalyy(ist)
                    Px(ist) = F.MyLoads(i).ReturnCriticalLoadHorizontalxx(ist)

                    Mx(ist) = F.MyLoads(i).TotalLoadMx(ist)
                    My(ist) = F.MyLoads(i).TotalLoadMy(ist)
                    Dim xp As Double = F.MyLoads(i).X
                    Dim yp As Double = F.MyLoads(i).Y
                    F.SetCoordinatesX1Y1toGlobal(xp, yp)
                    xp = Math.Round(xp, 8)
                    yp = Math.Round(yp, 8)
                    'get foundationSlab? add to foundationSlab
                    pilegroup.slab.AddPointLoad(New FEpointload3D(xp, yp, pilegroup.slab.zc, Px, Py, Pz, My, Mx, Mz, Pflag))

                    ' Only sub-loads flagged isDynamicExcitation are added here. Each one gets
                    ' freshly allocated force and moment arrays with only stage ist set. Mz and
                    ' Pflag are not reallocated, so they are the arrays built for the parent
                    ' entry.
                    For j As Integer = 0 To F.MyLoads(i).MyLoads.Count - 1
                        If F.MyLoads(i).MyLoads(j).isDynamicExcitation Then
                            Px = New Double(Nstages) {}
                            Py = New Double(Nstages) {}
                            Pz = New Double(Nstages) {}
                            Mx = New Double(Nstages) {}
                            My = New Double(Nstages) {}
                            Px(ist) = F.MyLoads(i).MyLoads(j).FX(ist)
                            Py(ist) = F.MyLoads(i).MyLoads(j).FY(ist)
                            Pz(ist) = -F.MyLoads(i).MyLoads(j).FZ(ist)
                            Mx(ist) = F.MyLoads(i).MyLoads(j).Mx(ist)
                            My(ist) = F.MyLoads(i).MyLoads(j).My(ist)
                            ' The dynamic load is placed at the same rounded global point as its
                            ' parent entry's load.
                            pilegroup.slab.AddPointLoad(New FEpointload3D(xp, yp, pilegroup.slab.zc, Px, Py, Pz, My, Mx, Mz, Pflag))
                        End If
                    Next
                Next

            ' Mode 2 first adds the footing resultant, unscaled, at the footing position. It then
            ' adds every sub-load of every MyLoads entry, dynamic or not, at that entry's
            ' converted position.
            Case 2 'single footings only
                Dim Px(Nstages), Py(Nstages), Pz(Nstages), Mx(Nstages), My(Nstages), Mz(Nstages) As Double
                Dim Pflag(Nstages) As Boolean
                Pflag(ist) = True
                Dim xx(ist) As Double
                Dim yy(ist) As Double
                Px(ist) = F.Vx(ist)
                Py(ist) = F.Vy(ist)
                Pz(ist) = -F.P(ist)
                Mx(ist) = F.Mx(ist)
                My(ist) = F.Myy(ist)
                Mz(ist) = F.Torsion(ist)
                Dim xp As Double = Math.Round(F.x + F.xg, 8)
                Dim yp As Double = Math.Round(F.y + F.yg, 8)
                ' Every FEpointload3D in this routine is built with the argument order Px, Py, Pz,
                ' My, Mx, Mz, Pflag, so My comes before Mx.
                pilegroup.slab.AddPointLoad(New FEpointload3D(xp, yp, pilegroup.slab.zc, Px, Py, Pz, My, Mx, Mz, Pflag))

                For j As Integer = 0 To F.MyLoads.Count - 1
                    For k As Integer = 0 To F.MyLoads(j).MyLoads.Count - 1
                        Px(ist) = F.MyLoads(j).MyLoads(k).FX(ist)
                        Py(ist) = F.MyLoads(j).MyLoads(k).FY(ist)
                        Pz(ist) = -F.MyLoads(j).MyLoads(k).FZ(ist)
                        Mx(ist) = F.MyLoads(j).MyLoads(k).Mx(ist)
                        My(ist) = F.MyLoads(j).MyLoads(k).My(ist)
                        Dim xp1 As Double = F.MyLoads(j).X
                        Dim yp1 As Double = F.MyLoads(j).Y
                        F.SetCoordinatesX1Y1toGlobal(xp1, yp1)
                        xp1 = Math.Round(xp1, 8)
                        yp1 = Math.Round(yp1, 8)
                        pilegroup.slab.AddPointLoad(New FEpointload3D(xp1, yp1, pilegroup.slab.zc, Px, Py, Pz, My, Mx, Mz, Pflag))
                    Next
                Next

        End Select

    End Sub


    ''' <summary>
    ''' Full import. The two optional flags are passed only to the stage consistency check.
    ''' </summary>
    Public Sub ImportModelinSystematicFEM(Optional OptAskSurfaceChangeB As Boolean = False, Optional OptCheckInitialSurface As Boolean = False)

        ' Nstages is the highest stage index, so IsCalculated gets Nstages + 1 entries. Setting
        ' each one to False marks every stage as not yet calculated.
        Nstages = project.MaxNumberOfStages()
        ReDim IsCalculated(project.MaxNumberOfStages)
        For stg As Integer = 0 To project.MaxNumberOfStages
            IsCalculated(stg) = False
        Next
        ' Runs before any stage geometry, water or soil data is read, so the imports below see the
        ' data as the check leaves it.
        project.PerformStageConsistencyCheck3DFEM(OptAskSurfaceChangeB, OptCheckInitialSurface)
        ReDim CphiReductionResults(Nstages)
        ' The box must be stored before addStageSurface and InputHorizontalLayers run, because
        ' both read boxXi, boxYi, boxZi, boxXf and boxYf. Only the bottom elevation Zmin is
        ' stored.
        addBoxDimensions(project.FEM3D_modelproperties.Xmin, project.FEM3D_modelproperties.Ymin, project.FEM3D_modelproperties.Zmin, project.FEM3D_modelproperties.Xmax, project.FEM3D_modelproperties.Ymax)
        ' Appends one surface for each stage 0 to MaxNumberOfStages; StageSurfaces is not cleared
        ' here.
        For stg As Integer = 0 To project.MaxNumberOfStages
            StageSurfaces.Add(addStageSurface(stg))
        Next
        ' Gw is the water unit weight of the first staging of the first design section, multiplied
        ' by project.GeneralInfo.ConvG.
        Gw = project.DesignSections(0).Staging(0).Water.g * project.GeneralInfo.ConvG
        ' CheckIfDryAnalysis only ever sets DryAnalysis to True. If water exists, DryAnalysis
        ' keeps the value it already had.
        CheckIfDryAnalysis()
        If DryAnalysis = False Then
            For stg As Integer = 0 To project.MaxNumberOfStages
                WaterSurfaces.Add(addStageWaterSurface(stg))
            Next
        End If
        Import3DsoilLoad(Nstages)
        'import soil layer information
        If project.SoilStratigraphy3DFEM.StratigraphyType = 0 Or project.Borings.Count = 2 Then
            ' Reached for stratigraphy type 0, or whenever there are exactly two borings whatever
            ' the type. Type 2 also uses the single boring at BoringIndex, and type 1 uses the
            ' multi-boring volumes.
            InputHorizontalLayers(project.Borings(project.SoilStratigraphy3DFEM.BoringIndex))
        ElseIf project.SoilStratigraphy3DFEM.StratigraphyType = 2 Then
            InputHorizontalLayers(project.Borings(project.SoilStratigraphy3DFEM.BoringIndex))
        ElseIf project.SoilStratigraphy3DFEM.StratigraphyType = 1 Then
            InputMultiBoringLayers()
        End If

        'import soil zones
        ImportSoilZones3D(MOD_3D_Project.Project3D.SoilZones3D, Nstages)
        ' ist is passed ByRef to each importer that takes it, so any value one importer leaves is
        ' seen by the importers after it.
        Dim ist As Integer = -1
        project.WallResultsFEM3D_STR.Clear()
        'delete all? walls and create new ones
        Dim dummysoilcode As New MOD_SoilCodes.General_SoilCode
        ' One reset General_SoilCode is shared by the excavation-wall importer and the slab
        ' importer.
        Reset_SoilCode(dummysoilcode)
        ImportExcavationWalls(dummysoilcode, ist)
        ' Wall results are regenerated from MOD_3D_Project.Project3D after the walls are imported.
        ' The list was cleared just before, so results from an earlier import do not accumulate.
        project.WallResultsFEM3D_STR.AddRange(HelixPile.WallPerimeterResultGenerator.GenerateFromProject3D(MOD_3D_Project.Project3D, True))
        ImportWalers()
        ImportSlabs(Nstages, ist, dummysoilcode)
        ImportBasementWalls(ist)
        ImportStruts()
        ImportAnchors()
        ImportBuildingsDK(ist)
        ImportExtrudedStructuresDK(ist)
        ImportFootings3D(MOD_3D_Project.Project3D.Footings, "FTN", ist)
        ImportTrains()
        ImportTunnels3D(Nstages, ist)
        ImportSupportElementGroups(ist)
        ' Runs after every element and load import; Import3DsoilLoad also calls it on its own.
        calculateMaxLoadScale()
    End Sub
    ''' <summary>
    ''' Update variant of the full import. It reuses the caller's old stage and water surface lists
    ''' when their size still matches the stage count. It passes False for both consistency-check
    ''' flags, reads soil zones from project.SoilZones3D, imports struts before slabs and also calls
    ''' ImportBuildings.
    ''' </summary>
    Public Sub ImportModelinSystematicFEM_update(ByRef StageSurfacesOld As List(Of FEsurface3D), ByRef WaterSurfacesOld As List(Of FEsurface3D))

        Nstages = project.MaxNumberOfStages()
        ReDim IsCalculated(project.MaxNumberOfStages)
        For stg As Integer = 0 To project.MaxNumberOfStages
            IsCalculated(stg) = False
        Next
        project.PerformStageConsistencyCheck3DFEM(False, False)
        ReDim CphiReductionResults(Nstages)
        addBoxDimensions(project.FEM3D_modelproperties.Xmin, project.FEM3D_modelproperties.Ymin, project.FEM3D_modelproperties.Zmin, project.FEM3D_modelproperties.Xmax, project.FEM3D_modelproperties.Ymax)
        ' Surfaces exist for stages 0 to MaxNumberOfStages. With stages 0 to 3, an old list of 4
        ' surfaces is reused and any other size triggers a rebuild, which appends to
        ' StageSurfaces.
        If StageSurfacesOld.Count - 1 = project.MaxNumberOfStages Then
            ' List is a reference type, so after this assignment the model and the caller hold the
            ' same list object.
            StageSurfaces = StageSurfacesOld
        Else
            For stg As Integer = 0 To project.MaxNumberOfStages
                StageSurfaces.Add(addStageSurface(stg))
            Next
        End If
        Gw = project.DesignSections(0).Staging(0).Water.g * project.GeneralInfo.ConvG
        CheckIfDryAnalysis()
        If DryAnalysis = False Then
            ' Same size test as for the stage surfaces, applied only when the analysis is not dry.
            If WaterSurfacesOld.Count - 1 = project.MaxNumberOfStages Then
                WaterSurfaces = WaterSurfacesOld
            Else
                For stg As Integer = 0 To project.MaxNumberOfStages
                    WaterSurfaces.Add(addStageWaterSurface(stg))
                Next
            End If
        End If
        Import3DsoilLoad(Nstages)
        'import soil layer information
        If project.SoilStratigraphy3DFEM.StratigraphyType = 0 Or project.Borings.Count = 2 Then
            InputHorizontalLayers(project.Borings(project.SoilStratigraphy3DFEM.BoringIndex))
        ElseIf project.SoilStratigraphy3DFEM.StratigraphyType = 2 Then
            InputHorizontalLayers(project.Borings(project.SoilStratigraphy3DFEM.BoringIndex))
        ElseIf project.SoilStratigraphy3DFEM.StratigraphyType = 1 Then
            InputMultiBoringLayers()
        End If

        'import soil zones
        ImportSoilZones3D(project.SoilZones3D, Nstages)
        project.WallResultsFEM3D_STR.Clear()
        Dim ist As Integer = -1
        'delete all? walls and create new ones
        Dim dummysoilcode As New MOD_SoilCodes.General_SoilCode
        Reset_SoilCode(dummysoilcode)
        ImportExcavationWalls(dummysoilcode, ist)
        project.WallResultsFEM3D_STR.AddRange(HelixPile.WallPerimeterResultGenerator.GenerateFromProject3D(MOD_3D_Project.Project3D, True))
        ImportWalers()
        ImportStruts()
        ImportSlabs(Nstages, ist, dummysoilcode)
        ImportBasementWalls(ist)
        ImportAnchors()
        ImportBuildings()
        ImportBuildingsDK(ist)
        ImportExtrudedStructuresDK(ist)
        ImportFootings3D(MOD_3D_Project.Project3D.Footings, "FTN", ist)
        ImportTrains()
        ImportTunnels3D(Nstages, ist)
        ImportSupportElementGroups(ist)
        calculateMaxLoadScale()
    End Sub

    ''' <summary>
    ''' Stores the box's lower corner and its upper x and y. The ByRef arguments are only read,
    ''' never modified.
    ''' </summary>
    Public Sub addBoxDimensions(ByRef xi As Double, ByRef yi As Double, ByRef zi As Double, ByRef xf As Double, ByRef yf As Double)
        boxXi = xi
        boxYi = yi
        boxZi = zi
        boxXf = xf
        boxYf = yf
    End Sub
    ''' <summary>
    ''' The base surface goes in first and the excavation and backfill perimeters are added onto it.
    ''' The location mesh is generated last, once every piece is in place.
    ''' </summary>
    Public Function addStageSurface(ByRef stg As Integer) As FEsurface3D
        Dim NewSurf As New FEsurface3D
        DefineStageBaseSurface(stg, NewSurf)
        DefineStageExcavationsBackfills(stg, NewSurf)
        NewSurf.generateLocationMesh()
        Return NewSurf
    End Function
    ''' <summary>
    ''' If no surface has Type 0, newsurf is left empty. Otherwise the order of precedence is: the
    ''' stage topography for this stage; then the surface's own topographic points; then a flat
    ''' surface at Zuser.
    ''' </summary>
    Public Sub DefineStageBaseSurface(ByRef stg As Integer, ByRef newsurf As FEsurface3D)

        Dim baseSurf As Surface3D
        'locate base surface
        For i = 0 To project.Surfaces3D.Count - 1
            If project.Surfaces3D(i).Type = 0 Then
                baseSurf = project.Surfaces3D(i)
                ' Stops at the first Type 0 surface, so any later Type 0 surfaces are ignored.
                GoTo DefFound
            End If
        Next
DefFound:

        If baseSurf IsNot Nothing Then

            'its topography 3D
            Dim sg As TopoStageCollection = baseSurf.ReturnStageTopoForStage(stg)

            ' Once a stage topography exists for stg, it alone decides the result. Its points
            ' inside the box are used, and if it has no points the routine returns without adding
            ' anything.
            If Not IsNothing(sg) Then

                If sg.HasPoints Then
                    ' Only points inside the box's plan perimeter are kept. boxZi is passed as the
                    ' bottom of the surface.
                    Dim topoPointsWithinBox As List(Of MOD_RC_Slab.Node3D) = sg.TopoPointsWithinBoxPerimeter(boxXi, boxYi, boxXf, boxYf)
                    newsurf.addTopoPointsSurface(boxXi, boxXf, boxYi, boxYf, boxZi, topoPointsWithinBox, baseSurf)
                End If

                Exit Sub
            End If

            If Not IsNothing(baseSurf.TopoPoints) Then
                If baseSurf.TopoPoints.Points.Count > 0 Then
                    Dim topoPointsWithinBox As List(Of MOD_RC_Slab.Node3D) = baseSurf.TopoPointsWithinBoxPerimeter(boxXi, boxYi, boxXf, boxYf)
                    newsurf.addTopoPointsSurface(boxXi, boxXf, boxYi, boxYf, boxZi, topoPointsWithinBox, baseSurf)
                    Exit Sub
                Else
                    ' Clamps the stage to the last Zuser entry, so Zuser with bounds 0 to 2 and
                    ' stg = 4 uses Zuser(2).
                    Dim nearest As Integer = Math.Min(baseSurf.Zuser.GetUpperBound(0), stg)
                    newsurf.addHorizontalBaseSurface(boxXi, boxXf, boxYi, boxYf, boxZi, baseSurf.Zuser(nearest))
                    Exit Sub
                End If

            Else

                Dim nearest As Integer = Math.Min(baseSurf.Zuser.GetUpperBound(0), stg)
                newsurf.addHorizontalBaseSurface(boxXi, boxXf, boxYi, boxYf, boxZi, baseSurf.Zuser(nearest))

            End If

        End If

    End Sub
    ''' <summary>
    ''' Collects every Type 1 surface that is active at this stage, then adds the collected
    ''' perimeters to newsurf in Surfaces3D order.
    ''' </summary>
    Public Sub DefineStageExcavationsBackfills(ByRef stg1 As Integer, ByRef newsurf As FEsurface3D)
        'define all surface perimeters from backfill/excavations and declare them as interfaced
        'based on indexes
        Dim EPerimList As New List(Of FEextrudedPerimeter3D)
        For ib As Integer = 0 To project.Surfaces3D.Count - 1
            If project.Surfaces3D(ib).Type = 1 Then
                ' Clamps the stage to the IsActive range, so IsActive with bounds 0 to 2 and stage
                ' 5 uses stage 2. That clamped index is also what addExcavationDKclass receives.
                Dim ist As Integer = Math.Min(stg1, project.Surfaces3D(ib).IsActive.GetUpperBound(0))
                If project.Surfaces3D(ib).IsActive(ist) = True Then
                    Dim Eperim1 As New FEextrudedPerimeter3D
                    Eperim1.addExcavationDKclass(project, project.Surfaces3D(ib), newsurf, ist)
                    EPerimList.Add(Eperim1)
                End If
            End If
        Next

        'ok now we have all the possible interfaced surfaces for this stage
        For i As Integer = 0 To EPerimList.Count - 1
            newsurf.addExcSurface(EPerimList(i))
        Next

    End Sub
    ''' <summary>
    ''' When water surfaces exist, forces the first one to Type 0. That makes it the base water
    ''' surface that DefineStageBaseWaterSurface finds.
    ''' </summary>
    Public Sub CheckIfDryAnalysis()
        If IsNothing(project.Water3D) Then
            DryAnalysis = True
        Else
            If project.Water3D.Count = 0 Then
                DryAnalysis = True
            Else
                ' This changes the project's own water data, not a copy held by the model.
                project.Water3D(0).Type = 0
            End If
        End If
    End Sub
    Public Function addStageWaterSurface(ByRef stg As Integer) As FEsurface3D
        Dim NewSurf As New FEsurface3D
        DefineStageBaseWaterSurface(stg, NewSurf)
        DefineStageExcavationsBackfillswater(stg, NewSurf)
        NewSurf.generateLocationMesh()
        Return NewSurf
    End Function
    ''' <summary>
    ''' Uses the first Type 0 water surface. If it is active at the clamped stage, its level for
    ''' that stage is used; otherwise its level for stage 0 is used.
    ''' </summary>
    Public Sub DefineStageBaseWaterSurface(ByRef stg As Integer, ByRef newsurf As FEsurface3D)

        Dim baseSurf As Surface3D
        'locate base surface
        For i = 0 To project.Water3D.Count - 1
            If project.Water3D(i).Type = 0 Then
                baseSurf = project.Water3D(i)
                GoTo DefFound
            End If
        Next
DefFound:
        If Not IsNothing(baseSurf) Then
            If Not IsNothing(baseSurf.Zuser) Then
                ' With Zuser bounds 0 to 1 and stg = 3, nearest is 1. If the surface is inactive
                ' at index 1, the level falls back to Zuser(0). The same clamped index is used to
                ' read IsActive.
                Dim nearest As Integer = Math.Min(stg, baseSurf.Zuser.GetUpperBound(0))
                If baseSurf.IsActive(nearest) = True Then
                    newsurf.addHorizontalBaseSurface(boxXi, boxXf, boxYi, boxYf, boxZi, baseSurf.Zuser(nearest))
                Else
                    newsurf.addHorizontalBaseSurface(boxXi, boxXf, boxYi, boxYf, boxZi, baseSurf.Zuser(0))
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Works like DefineStageExcavationsBackfills on the water surfaces, treating both Type 1 and
    ''' Type 2 as perimeters.
    ''' </summary>
    Public Sub DefineStageExcavationsBackfillswater(ByRef stg1 As Integer, ByRef newsurf As FEsurface3D)
        'define all surface perimeters from backfill/excavations and declare them as interfaced
        'based on indexes
        Dim EPerimList As New List(Of FEextrudedPerimeter3D)
        For ib As Integer = 0 To project.Water3D.Count - 1
            If project.Water3D(ib).Type = 1 Or project.Water3D(ib).Type = 2 Then
                Dim ist As Integer = Math.Min(stg1, project.Water3D(ib).IsActive.GetUpperBound(0))
                If project.Water3D(ib).IsActive(ist) = True Then
                    Dim Eperim1 As New FEextrudedPerimeter3D
                    Eperim1.addExcavationDKclass(project, project.Water3D(ib), newsurf, ist)
                    EPerimList.Add(Eperim1)
                End If
            End If
        Next

        'ok now we have all the possible interfaced surfaces for this stage
        For i As Integer = 0 To EPerimList.Count - 1
            newsurf.addExcSurface(EPerimList(i))
        Next

    End Sub
    ''' <summary>
    ''' Builds one full-box layer per boring layer, numbered from 1. The first layer's top comes
    ''' from calculateTop. Each other layer's top is EL(i), and each bottom is EL(i + 1) except for
    ''' the last layer, whose bottom is boxZi.
    ''' </summary>
    Public Sub InputHorizontalLayers(ByRef myboring As Boring)

        For i As Integer = 1 To myboring.Nlayers

            Dim newlayer As FEboxvolume3D
            Dim topelev As Double
            If i = 1 Then
                topelev = calculateTop()
            Else
                topelev = myboring.EL(i)
            End If
            ' With 3 layers, EL(2) = -5, EL(3) = -12 and boxZi = -30, the layers span
            ' calculateTop() to -5, then -5 to -12, then -12 to -30.
            If i = myboring.Nlayers Then
                newlayer = New FEboxvolume3D(boxXi, boxYi, boxZi, boxXf, boxYf, topelev)
            Else
                newlayer = New FEboxvolume3D(boxXi, boxYi, myboring.EL(i + 1), boxXf, boxYf, topelev)
            End If
            ' matid is LayerIndx - 1, so layer index 1 gives material 0.
            newlayer.matid = myboring.MyLayers(i).LayerIndx - 1
            newlayer.Ko = myboring.MyLayers(i).Ko
            soilLayers.Add(newlayer)
        Next

    End Sub
    ''' <summary>
    ''' The geological model's volumes are appended as they are, with no clipping to the box.
    ''' </summary>
    Public Sub InputMultiBoringLayers()

        For Each vl As FEvolume3D In project.SoilStratigraphy3DFEM.GEOmodel.Volumes
            soilLayers.Add(vl)
        Next

    End Sub
    ''' <summary>
    ''' Zones with fewer than three points are skipped. For each active stage where a soil index is
    ''' found, a volume is built and cat and embedIdx record that stage. The volume kept is the one
    ''' from the last such stage. For example, a zone active at stages 1 and 3 gets cat(1) and
    ''' cat(3) set and uses the stage 3 volume.
    ''' </summary>
    Public Sub ImportSoilZones3D(ByRef L As List(Of SoilZone3D), ByRef nST As Integer)

        For Each sz As SoilZone3D In L
            If Not IsNothing(sz.PT) Then
                If sz.PT.Count > 2 Then 'not to be imported a line or point
                    Dim NewSoilZ As FEgenericExtrudedVolume3D = Nothing
                    Dim cat(nST) As Boolean
                    Dim embedIdx(nST) As Integer
                    For ist As Integer = 0 To sz.IsActive.Count - 1
                        If sz.IsActive(ist) Then
                            Dim matidx(nST) As Integer
                            Dim Zmid(nST) As Double
                            Dim activestate(nST) As Boolean
                            Dim hasSoilIndex As Boolean = False
                            For k As Integer = 0 To nST
                                activestate(k) = sz.GetActiveState(k)
                                ' hasSoilIndex becomes True when this lookup returns a
                                ' non-negative index.
                                matidx(k) = sz.GetSoilIndexAtStage(ist, Zmid(ist))
                                If matidx(k) >= 0 Then
                                    hasSoilIndex = True
                                End If
                            Next
                            Dim ztest As Double = 1.0
                            ' The material assigned to the volume and stored in embedIdx comes
                            ' from this lookup with ztest = 1.0.
                            Dim idx As Integer = sz.GetSoilIndexAtStage(ist, ztest)

                            If hasSoilIndex Then
                                Dim xi() As Double
                                Dim yi() As Double
                                Dim xj() As Double
                                Dim yj() As Double
                                Dim zi() As Double
                                Dim zj() As Double
                                sz.SetExportCoordinates(xi, yi, zi, xj, yj, zj)

                                NewSoilZ = New FEgenericExtrudedVolume3D(sz.TAG, xi, yi, zi, xj, yj, zj, activestate, True)
                                NewSoilZ.matid = idx

                                cat(ist) = True
                                embedIdx(ist) = idx
                            End If

                        End If
                    Next
                    ' A zone enters soilzones only if at least one stage produced a volume.
                    If Not IsNothing(NewSoilZ) Then
                        soilzones.Add(New FEsoilzoneVolume3D(NewSoilZ.tag, NewSoilZ, cat, embedIdx))
                    End If
                End If

            End If

        Next
    End Sub

    ''' <summary>
    ''' Converts the project's area surcharges, line loads and point-load groups into soil loads,
    ''' each added only when its project list exists.
    ''' </summary>
    Public Sub Import3DsoilLoad(ByRef nST As Integer)
        If IsNothing(project.UniformAreaSurcharges) = False Then
            For i As Integer = 0 To project.UniformAreaSurcharges.Count - 1

                Dim LoadNodes As New List(Of FEnode3D)
                For k As Integer = 0 To project.UniformAreaSurcharges(i).X.Count - 1
                    ' All polygon nodes are placed at the first Z value, so each surcharge is a
                    ' horizontal plane.
                    LoadNodes.Add(New FEnode3D(0, project.UniformAreaSurcharges(i).X(k), project.UniformAreaSurcharges(i).Y(k), project.UniformAreaSurcharges(i).Z(0), 0))
                Next
                Dim lasttime As Integer = project.UniformAreaSurcharges(i).qZ.GetUpperBound(0)
                ' Names follow the current list size, so with two loads already present the new
                ' one is Pload2. The x and y components are zero arrays sized to qZ.
                planeLoadsSoil.Add(New FEplaneloadSoil3D("Pload" & planeLoadsSoil.Count, LoadNodes, New Double(lasttime) {}, New Double(lasttime) {}, project.UniformAreaSurcharges(i).qZ, project.UniformAreaSurcharges(i).IsActive, 10, nST))
            Next
        End If

        If IsNothing(project.LinearLoads3D) = False Then

            For Each q As LinearLoad In project.LinearLoads3D
                Import3DLinearsoilLoad(nST, q)
            Next

        End If

        'Surcharge Point Loads in KN/m2
        If IsNothing(project.PointLoadGroups) = False Then
            For Each p As LoadGroup In project.PointLoadGroups
                Import3DpointsoilLoad(nST, p)
            Next
        End If

        calculateMaxLoadScale()
    End Sub
    ''' <summary>
    ''' Only force types 0, 1 and 2 create a load, and the value goes into the x, y or z slot
    ''' according to the type. Types 0 and 4 flip the sign, so type 0 with q1 = 5 gives a z load of
    ''' -5. The other two components stay at zero.
    ''' </summary>
    Public Sub Import3DLinearsoilLoad(ByRef nST As Integer, ByRef q As LinearLoad)
        Dim Lnx(nST), Lnq(nST) As Double
        Dim coe As Double = 1.0
        If q.ForceType = 0 Or q.ForceType = 4 Then
            coe = -1.0
        End If
        For i = 0 To Nstages
            Lnx(i) = coe * q.Load(i).q1
        Next

        Dim isactive(nST) As Boolean
        For i = 0 To nST
            ' isactive mirrors q.IsActive for stages 0 to nST.
            If q.IsActive(i) Then
                isactive(i) = True
            End If
        Next
        If q.ForceType = 1 Then 'on qx
            linearLoadsSoil.Add(New FElinearloadSoil3D(q.x1, q.y1, q.z1, q.x2, q.y2, q.z2, Lnx, Lnq, Lnq, isactive, 100))
        ElseIf q.ForceType = 2 Then 'on qy
            linearLoadsSoil.Add(New FElinearloadSoil3D(q.x1, q.y1, q.z1, q.x2, q.y2, q.z2, Lnq, Lnx, Lnq, isactive, 100))
        ElseIf q.ForceType = 0 Then 'on qz
            linearLoadsSoil.Add(New FElinearloadSoil3D(q.x1, q.y1, q.z1, q.x2, q.y2, q.z2, Lnq, Lnq, Lnx, isactive, 100))
        End If

    End Sub
    ''' <summary>
    ''' Computes all stage loads for the first design section, then keeps one value per stage for
    ''' each axis.
    ''' </summary>
    Public Sub Import3DpointsoilLoad(ByRef nST As Integer, ByRef p As LoadGroup)
        Dim Pnx(nST), Pny(nST), Pnz(nST) As Double
        p.CalculateAllLoadsAllStages(MOD_3D_Project.Project3D.DesignSections(0), nST)
        For i = 0 To nST
            ' For x and y, keeps whichever extreme has the larger magnitude, and a tie goes to the
            ' minimum. For example, Xmax = 3 and Xmin = -5 gives -5.
            If Math.Abs(p.TotalLoadXmax(i)) > Math.Abs(p.TotalLoadXmin(i)) Then
                Pnx(i) = p.TotalLoadXmax(i)
            Else
                Pnx(i) = p.TotalLoadXmin(i)
            End If
            If Math.Abs(p.TotalLoadYmax(i)) > Math.Abs(p.TotalLoadYmin(i)) Then
                Pny(i) = p.TotalLoadYmax(i)
            Else
                Pny(i) = p.TotalLoadYmin(i)
            End If
            ' Both branches give the same result, so Pnz is always the negated compression: 20
            ' becomes -20.
            If Math.Abs(p.TotalLoadZcomp(i)) > Math.Abs(p.TotalLoadZcomp(i)) Then
                Pnz(i) = -p.TotalLoadZcomp(i)
            Else
                Pnz(i) = -p.TotalLoadZcomp(i)
            End If

        Next
        Dim isactive(nST) As Boolean
        For i = 0 To nST
            ' The load counts as active at a stage when any of its three components is non-zero
            ' there.
            If Not Pnx(i) = 0 Or Not Pny(i) = 0 Or Not Pnz(i) = 0 Then
                isactive(i) = True
            End If
        Next
        pointLoadsSoil.Add(New FEpointloadSoil3D(p.X, p.Y, p.Z, Pnx, Pny, Pnz, isactive))
    End Sub
End Class
