' Writes the text input files of a 3D finite element run into a given folder: element and
' interface records, time-history multipliers, groundwater conditions per stage, and the stage
' sequence with solver settings. Each writer opens its own file under dir with a StreamWriter,
' replacing any earlier file, and passes the open writer to the record methods of the model's
' objects. recordFlowStages and recordStages both write an initial stage 0 followed by stages 1 to
' Nstages+1, where stage k+1 is built from stage properties at index k, so the two files number
' stages the same way. recordflowstage picks dry, hydrostatic or steady-state output for each
' stage. The steady-state branch fills a code array for every node with ApplyOpenFlow and
' ApplyOpenFlowBoundary before writing it out.
Imports System.IO


Partial Class systematicFEMmodel3D



    Public Sub recordElements(dir As String)
        ' A backslash is appended here, so dir should be given without a trailing separator.
        Dim path As String = dir + "\elements.txt"
        ' The StreamWriter creates or replaces the file, and Using closes and flushes it even if a
        ' record call throws.
        Using outputfile As StreamWriter = New StreamWriter(path)
            outputfile.WriteLine("//*// soil Elements ")
            For i = 0 To soilElements.Count - 1
                soilElements(i).record(outputfile)
            Next
            For i = 0 To interfacegroups.Count - 1
                interfacegroups(i).record(outputfile)
            Next
            For i = 0 To arb_Volumes.Count - 1
                outputfile.WriteLine("//*// Arbitrary Volume Element " + arb_Volumes(i).tag)
                arb_Volumes(i).record(outputfile)
            Next
            For i = 0 To walls.Count - 1
                outputfile.WriteLine("//*// Wall Elements " + walls(i).tag)
                walls(i).record(outputfile)
            Next
            For i = 0 To walers.Count - 1
                outputfile.WriteLine("//*// Waler Elements " + walers(i).tag)
                walers(i).record(outputfile)
            Next
            For i = 0 To struts.Count - 1
                outputfile.WriteLine("//*// Strut Elements " + struts(i).tag)
                struts(i).record(outputfile)
            Next
            For i = 0 To slabs.Count - 1
                outputfile.WriteLine("//*// Slab Elements " + slabs(i).tag)
                slabs(i).record(outputfile)
            Next
            For i = 0 To Tiebacks.Count - 1
                outputfile.WriteLine("//*// Tiebacks Elements " + Tiebacks(i).Tag)
                Tiebacks(i).record(outputfile)
            Next
            For i = 0 To Wallpiles.Count - 1
                outputfile.WriteLine("//*// wallpile Elements " + Wallpiles(i).tag)
                Wallpiles(i).record(outputfile)
            Next
            For i = 0 To foundations.Count - 1
                outputfile.WriteLine("//*// Foundation Elements " + foundations(i).tag)
                foundations(i).record(outputfile)
            Next
            For i = 0 To piles.Count - 1
                outputfile.WriteLine("//*// pile Elements " + piles(i).tag)
                piles(i).record(outputfile)
            Next
            For i = 0 To TunnelLinings.Count - 1
                outputfile.WriteLine("//*// TunnelLinings Elements " + TunnelLinings(i).tag)
                TunnelLinings(i).record(outputfile)
            Next
            For i = 0 To Bolts.Count - 1
                outputfile.WriteLine("//*// Bolt Elements " + Bolts(i).Tag)
                Bolts(i).record(outputfile)
            Next
            ' Train tracks write no header line of their own, unlike the other groups.
            For i = 0 To TrainTracks.Count - 1
                TrainTracks(i).record(outputfile)
            Next
            For i = 0 To buildings.Count - 1
                outputfile.WriteLine("//*// Building Elements " + buildings(i).tag)
                buildings(i).record(outputfile)
            Next
            'start interfaces
            For i = 0 To arb_Volumes.Count - 1
                outputfile.WriteLine("//*// Arbitrary Volume inteface elements " + arb_Volumes(i).tag)
                arb_Volumes(i).recordInterfaces(outputfile)
            Next
            For i = 0 To walls.Count - 1
                outputfile.WriteLine("//*// Excavation wall interface Elements " + walls(i).tag)
                walls(i).recordInterfaces(outputfile)
            Next
            For i = 0 To walers.Count - 1
                outputfile.WriteLine("//*// Excavation walers interface Elements " + walers(i).tag)
                walers(i).recordInterfaces(outputfile)
            Next
            For i = 0 To struts.Count - 1
                outputfile.WriteLine("//*// Excavation struts interface Elements " + struts(i).tag)
                struts(i).recordInterfaces(outputfile)
            Next
            For i = 0 To slabs.Count - 1
                outputfile.WriteLine("//*// Excavation slabs interface Elements " + slabs(i).tag)
                slabs(i).recordInterfaces(outputfile)
            Next
            ' Anchors are written only in this interface pass; the element pass above has no
            ' anchor block.
            For i = 0 To Anchors.Count - 1
                outputfile.WriteLine("//*// Excavation anchor interface Elements " + Anchors(i).Tag)
                Anchors(i).recordInterfaces(outputfile)
            Next
            For i = 0 To Tiebacks.Count - 1
                outputfile.WriteLine("//*// Excavation tiebacks interface Elements " + Tiebacks(i).Tag)
                Tiebacks(i).recordInterfaces(outputfile)
            Next
            For i = 0 To Wallpiles.Count - 1
                outputfile.WriteLine("//*// pile interface Elements " + Wallpiles(i).tag)
                Wallpiles(i).recordInterfaces(outputfile)
            Next
            For i = 0 To foundations.Count - 1
                outputfile.WriteLine("//*// foundation interface Elements " + foundations(i).tag)
                foundations(i).recordInterfaces(outputfile)
            Next
            For i = 0 To piles.Count - 1
                outputfile.WriteLine("//*// pile interface Elements " + piles(i).tag)
                piles(i).recordInterfaces(outputfile)
            Next
            For i = 0 To TunnelLinings.Count - 1
                outputfile.WriteLine("//*// TunnelLinings interface Elements " + TunnelLinings(i).tag)
                TunnelLinings(i).recordInterfaces(outputfile)
            Next
            For i = 0 To Bolts.Count - 1
                outputfile.WriteLine("//*// bolt interface Elements " + Bolts(i).Tag)
                Bolts(i).recordInterfaces(outputfile)
            Next
            For i = 0 To buildings.Count - 1
                outputfile.WriteLine("//*// building interface Elements " + buildings(i).tag)
                buildings(i).recordInterfaces(outputfile)
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Writes an index file that lists three files per time-history multiplier, then writes those
    ''' files in a timehistories subfolder. For N multipliers the index holds N TH lines, then N
    ''' THdisp lines, then N THvel lines. For example, 2 multipliers give TH0, TH1, THdisp0,
    ''' THdisp1, THvel0, THvel1. With no multipliers the index is empty and no data files are
    ''' written, but the folder is still created.
    ''' </summary>
    Public Sub recordTimeHistories(dir As String)
        Dim path As String = dir + "\timehistories.txt"

        Using outputfile As StreamWriter = New StreamWriter(path)
            For i = 0 To project.TimeHistoryMultipliers.Count - 1
                ' Entries use forward-slash paths under /timehistories/ and must name the same
                ' files that the loops below write through backslash paths.
                outputfile.WriteLine("timehistory /timehistories/TH" & i & ".txt")
            Next
            For i = 0 To project.TimeHistoryMultipliers.Count - 1
                outputfile.WriteLine("timehistory /timehistories/THdisp" & i & ".txt")
            Next
            For i = 0 To project.TimeHistoryMultipliers.Count - 1
                outputfile.WriteLine("timehistory /timehistories/THvel" & i & ".txt")
            Next
        End Using
        ' The folder must exist before the per-multiplier writers open their files; the index
        ' above is written to dir itself and does not need it.
        If Not Directory.Exists(dir + "\timehistories") Then
            Directory.CreateDirectory(dir + "\timehistories")
        End If

        For i = 0 To project.TimeHistoryMultipliers.Count - 1
            path = dir + "\timehistories\TH" & i & ".txt"
            Using outputfile As StreamWriter = New StreamWriter(path)
                ' Each multiplier gets its file name, its index and an open writer, and that
                ' writer is closed after each file.
                project.TimeHistoryMultipliers(i).recordTH("TH" & i & ".txt", i, outputfile)
            End Using
        Next
        For i = 0 To project.TimeHistoryMultipliers.Count - 1
            path = dir + "\timehistories\THdisp" & i & ".txt"
            Using outputfile As StreamWriter = New StreamWriter(path)
                project.TimeHistoryMultipliers(i).recordTHdisp("THdisp" & i & ".txt", i, outputfile)
            End Using
        Next
        For i = 0 To project.TimeHistoryMultipliers.Count - 1
            path = dir + "\timehistories\THvel" & i & ".txt"
            Using outputfile As StreamWriter = New StreamWriter(path)
                project.TimeHistoryMultipliers(i).recordTHvel("THvel" & i & ".txt", i, outputfile)
            End Using
        Next
    End Sub


    ''' <summary>
    ''' Writes flowstages.txt: the water unit weight, then stage 0, then stages 1 to Nstages+1.
    ''' Stages 0 and 1 are both built from index 0, and stage k+1 from index k.
    ''' FEM3d_stageproperties, WaterSurfaces and StageSurfaces therefore need Nstages+1 entries.
    ''' </summary>
    Public Sub recordFlowStages(dir As String)
        Dim path As String = dir + "\flowstages.txt"
        Using outputfile As StreamWriter = New StreamWriter(path)
            ' Unit weight of water is the first design section's water g times the general
            ' conversion factor. The same product sets hydrostatic pressures and the steady-state
            ' header.
            outputfile.WriteLine("waterRo*g " & project.DesignSections(0).Staging(0).Water.g * project.GeneralInfo.ConvG)
            outputfile.WriteLine("stage " & 0)
            recordflowstage(dir, 0, outputfile)
            For i = 0 To Nstages
                outputfile.WriteLine("stage " & i + 1)
                recordflowstage(dir, i, outputfile)
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Writes stages 0 to Nstages, with stage i built from index i, so there is no doubled first
    ''' stage. The water unit weight comes from the Rho_x_g field instead of the project settings.
    ''' </summary>
    Public Sub recordFlowStagesNOGF_local(dir As String)
        Dim path As String = dir + "\flowstages.txt"
        Using outputfile As StreamWriter = New StreamWriter(path)
            outputfile.WriteLine("waterRo*g " & Rho_x_g)
            For i = 0 To Nstages
                outputfile.WriteLine("stage " & i)
                recordflowstage(dir, i, outputfile)
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Picks the groundwater form of one stage. The global dry flag overrides everything.
    ''' WaterAnalysis 0 writes hydrostatic pore pressures, and 1 writes a steady-state flow set-up.
    ''' The ByRef arguments are only passed on, never changed.
    ''' </summary>
    Public Sub recordflowstage(ByRef dir As String, ByRef stg As Integer, ByRef outputfile As StreamWriter)

        If DryAnalysis = True Then
            outputfile.WriteLine("Dry")
            Exit Sub
        End If
        If project.FEM3d_stageproperties(stg).WaterAnalysis = 0 Then
            'apply hydrostatic loading
            recordflowstageHydrostatic(dir, stg, outputfile)
            Exit Sub
        End If
        If project.FEM3d_stageproperties(stg).WaterAnalysis = 1 Then
            'steady state
            recordflowstageSteadyConfined(dir, stg, outputfile)
            Exit Sub
        End If
        ' Reached for any WaterAnalysis value other than 0 or 1.
        outputfile.WriteLine("Dry")
        Exit Sub

    End Sub

    ''' <summary>
    ''' Writes an imposed pore pressure at four integration points of every soil element active in
    ''' the stage; inactive elements get no line. The pressure is the depth below the water surface
    ''' times the water unit weight, clamped at zero above the surface.
    ''' </summary>
    Public Sub recordflowstageHydrostatic(ByRef dir As String, ByRef stg As Integer, ByRef outputfile As StreamWriter)

        outputfile.WriteLine("ImposedPressureField")
        Dim WaterPress(0 To 3), X, Y, Z As Double
        For i = 0 To soilElements.Count - 1
            If soilElements(i).Active(stg) Then
                ' Resets the four pressures for each element, though the loop overwrites all four
                ' anyway.
                ReDim WaterPress(0 To 3)
                Dim j As Integer = 0
                ' The test sits at the end of the loop, so the body runs for j = 0, 1, 2 and 3.
                Do
                    soilElements(i).getXYZgp(j, X, Y, Z)
                    Dim wsuf As Double = WaterSurfaces(stg).SurfaceElevationAtHorPoint(X, Y, Z)

                    ' Example: a surface at 10, a point at Z = 7 and a unit weight of 9.81 give
                    ' (10 - 7) * 9.81 = 29.43. A point at Z = 12 gives -19.62, which is clamped to
                    ' 0.
                    WaterPress(j) = Math.Max(0, (wsuf - Z) * project.DesignSections(0).Staging(0).Water.g * project.GeneralInfo.ConvG)
                    j += 1
                Loop While j <= 3
                outputfile.WriteLine("ImposePressureEle" & " " & soilElements(i).eleId & " " & WaterPress(0) & " " & WaterPress(1) & " " & WaterPress(2) & " " & WaterPress(3))
            End If

        Next
    End Sub


    ''' <summary>
    ''' Builds a code for each node in a steady-state flow solve: 0 leaves the node out, 1 makes it
    ''' a free head unknown, and 2 fixes its total head to ImposedHead. Later steps overwrite
    ''' earlier ones, so their order sets precedence: surface heads, then lateral faces, then the
    ''' bottom face, then wall contacts. The parameters are typed Object and bound at run time, so
    ''' outputfile must expose WriteLine and stg must convert to an integer index.
    ''' </summary>
    Public Sub recordflowstageSteadyConfined(dir As Object, stg As Object, outputfile As Object)
        outputfile.WriteLine("SteadyStateFlow")
        outputfile.WriteLine("waterRo*g " & project.DesignSections(0).Staging(0).Water.g * project.GeneralInfo.ConvG)

        ' The arrays span all Nodes but are filled through soilNodes indices and written against
        ' Nodes(j), so soilNodes(j) must be the node at Nodes(j). Nodes past soilNodes stay 0
        ' unless a wall contact id marks them.
        Dim NodeList(0 To Nodes.Count - 1) As Integer
        Dim ImposedHead(0 To Nodes.Count - 1) As Double
        For j = 0 To soilNodes.Count - 1
            If soilNodes(j).Active(stg) Then NodeList(j) = 1
        Next
        For j = 0 To soilNodes.Count - 1
            ' Heads are fixed here for nodes at or above the water table, or on the stage surface
            ' below it; other active soil nodes keep code 1.
            If soilNodes(j).Active(stg) Then ApplyOpenFlow(soilNodes(j), stg, NodeList(j), ImposedHead(j))
        Next
        'apply boundary head
        For j = 0 To soilNodes.Count - 1

            If soilNodes(j).Active(stg) Then

                ' Faces are matched by exact equality with the box limits. The ElseIf chain tests
                ' Xmin, Xmax, Ymin, then Ymax, so a node on a vertical edge, such as x = boxXi and
                ' y = boxYi, follows only the Xmin setting. Setting 0 fixes the head, and 1 frees
                ' the node even if ApplyOpenFlow fixed it. Any other value keeps the earlier code.
                If (soilNodes(j).x = boxXi) Then
                    If project.FEM3d_stageproperties(stg).FlowBoundary_Xmin = 0 Then
                        ApplyOpenFlowBoundary(soilNodes(j), stg, NodeList(j), ImposedHead(j))
                    ElseIf project.FEM3d_stageproperties(stg).FlowBoundary_Xmin = 1 Then
                        NodeList(j) = 1
                    End If
                ElseIf (soilNodes(j).x = boxXf) Then
                    If project.FEM3d_stageproperties(stg).FlowBoundary_Xmax = 0 Then
                        ApplyOpenFlowBoundary(soilNodes(j), stg, NodeList(j), ImposedHead(j))
                    ElseIf project.FEM3d_stageproperties(stg).FlowBoundary_Xmax = 1 Then
                        NodeList(j) = 1
                    End If
                ElseIf (soilNodes(j).y = boxYi) Then
                    If project.FEM3d_stageproperties(stg).FlowBoundary_Ymin = 0 Then
                        ApplyOpenFlowBoundary(soilNodes(j), stg, NodeList(j), ImposedHead(j))
                    ElseIf project.FEM3d_stageproperties(stg).FlowBoundary_Ymin = 1 Then
                        NodeList(j) = 1
                    End If
                ElseIf (soilNodes(j).y = boxYf) Then
                    If project.FEM3d_stageproperties(stg).FlowBoundary_Ymax = 0 Then
                        ApplyOpenFlowBoundary(soilNodes(j), stg, NodeList(j), ImposedHead(j))
                    ElseIf project.FEM3d_stageproperties(stg).FlowBoundary_Ymax = 1 Then
                        NodeList(j) = 1
                    End If
                End If

            End If
        Next
        ' The bottom face has its own loop after the lateral faces, so the Zmin setting decides
        ' last on bottom edges and corners.
        For j = 0 To soilNodes.Count - 1

            If soilNodes(j).Active(stg) Then
                If soilNodes(j).z = boxZi Then
                    If project.FEM3d_stageproperties(stg).FlowBoundary_Zmin = 0 Then
                        ApplyOpenFlowBoundary(soilNodes(j), stg, NodeList(j), ImposedHead(j))
                    ElseIf project.FEM3d_stageproperties(stg).FlowBoundary_Zmin = 1 Then
                        NodeList(j) = 1
                    End If
                End If
            End If
        Next
        ' Contact nodes on both sides of an active wall are reset to free if they lie on the stage
        ' surface and not above the water table. This overrides any head ApplyOpenFlow fixed for
        ' them. Node ids are one-based, hence id - 1 as the array index.
        For j = 0 To walls.Count - 1
            If walls(j).isActive(stg) Then
                For i = 0 To walls(j).ConnectionSoil.ContactN1.Count - 1
                    If walls(j).ConnectionSoil.ContactN1(i).Active(stg) Then
                        With walls(j).ConnectionSoil.ContactN1(i)
                            If Not WaterSurfaces(stg).pointaboveSurface(.x, .y, .z) Then
                                If StageSurfaces(stg).pointOnSurface(.x, .y, .z) Then
                                    NodeList(walls(j).ConnectionSoil.ContactN1(i).id - 1) = 1
                                End If
                            End If
                        End With
                    End If
                Next
                For i = 0 To walls(j).ConnectionSoil.ContactN2.Count - 1
                    If walls(j).ConnectionSoil.ContactN2(i).Active(stg) Then
                        With walls(j).ConnectionSoil.ContactN2(i)
                            If Not WaterSurfaces(stg).pointaboveSurface(.x, .y, .z) Then
                                If StageSurfaces(stg).pointOnSurface(.x, .y, .z) Then
                                    NodeList(walls(j).ConnectionSoil.ContactN2(i).id - 1) = 1
                                End If
                            End If
                        End With
                    End If
                Next
            End If
        Next
        ' Inactive soil elements are dropped from the flow mesh; active ones need no line.
        For j = 0 To soilElements.Count - 1
            If Not soilElements(j).Active(stg) Then
                outputfile.WriteLine("EleDeactivate " & soilElements(j).eleId)
            End If

        Next
        ' Nodes with code 1 write nothing and stay free unknowns.
        For j = 0 To Nodes.Count - 1
            If NodeList(j) = 0 Then
                outputfile.WriteLine("NodeDeactivate " & Nodes(j).id)
            ElseIf NodeList(j) = 2 Then
                outputfile.WriteLine("ImposedHead " & Nodes(j).id & " " & ImposedHead(j))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Always gives the node code 2. When the node has virtual coordinates, they are used for the
    ''' water-table test and the surface elevation. Above the table the head is the node's real z,
    ''' which gives zero pressure. Below it the head is the water-surface elevation: a surface at 5
    ''' and a node at z = -10 give head 5, a pressure head of 15.
    ''' </summary>
    Public Sub ApplyOpenFlowBoundary(ByRef node As FEnode3D, ByRef stg As Integer, ByRef nodelist As Integer, ByRef ImposedH As Double)
        Dim x As Double = node.x
        Dim y As Double = node.y
        Dim z As Double = node.z
        If node.hasVirtualCoord Then
            x = node.xv
            y = node.yv
            z = node.zv
        End If
        If WaterSurfaces(stg).pointaboveSurface(x, y, z) Then
            nodelist = 2
            ImposedH = node.z
        Else
            nodelist = 2
            ImposedH = WaterSurfaces(stg).SurfaceElevationAtHorPoint(x, y, z)
        End If


    End Sub
    ''' <summary>
    ''' Fixes the head only for nodes at or above the water table (head = z) or on the stage surface
    ''' below it (head = water-surface elevation). Any other node keeps its arguments unchanged.
    ''' </summary>
    Public Sub ApplyOpenFlow(ByRef node As FEnode3D, ByRef stg As Integer, ByRef nodelist As Integer, ByRef ImposedH As Double)
        If WaterSurfaces(stg).pointAboveOrOnSurface(node.x, node.y, node.z) Then
            nodelist = 2
            ImposedH = node.z
        ElseIf StageSurfaces(stg).pointOnSurface(node.x, node.y, node.z) Then
            nodelist = 2
            ImposedH = WaterSurfaces(stg).SurfaceElevationAtHorPoint(node.x, node.y, node.z)
        End If

    End Sub
    ''' <summary>
    ''' Writes stages.txt: stage 0 with fixed tolerances and the index-0 settings, optional K0
    ''' initial stresses, then stages 1 to Nstages+1 built from index i. Each later stage may get an
    ''' analysis-type line before its contents. The last argument to recordStage is True only for
    ''' stage 0.
    ''' </summary>
    Public Sub recordStages(dir As String)
        Dim path As String = dir + "\stages.txt"
        Using outputfile As StreamWriter = New StreamWriter(path)
            ' Numbers joined with & are formatted with the current culture, so the decimal
            ' separator follows the machine's locale. Stage 0 fixes substep tolerance 0.03 and
            ' substep distance 0.1. Later stages take those from their properties, but tol stays
            ' 0.03 for every stage.
            outputfile.WriteLine("stage " & 0 & " tol " & 0.03 & " substeptol " & 0.03 & " substepdist " & 0.1 & " algorithm " & project.FEM3d_stageproperties(0).Algorithm & " usecomb " & project.FEM3d_stageproperties(0).combineAlgos & " substepMethod " & project.FEM3d_stageproperties(0).substepMethod & " maxit " & project.FEM3d_stageproperties(0).max_iterations & " desmin " & project.FEM3d_stageproperties(0).desired_min_it & " desmax " & project.FEM3d_stageproperties(0).desired_max_it & " overRelax " & project.FEM3d_stageproperties(0).over_relaxation)
            ' K0 stresses go after the stage 0 header and before its contents.
            If project.FEM3D_modelproperties.FEMenableK0Conditions = True Then
                imposeK0stressState(outputfile)
            End If
            recordStage(0, outputfile, True)
            For i = 0 To Nstages
                outputfile.WriteLine("stage " & i + 1 & " tol " & 0.03 & " substeptol " & project.FEM3d_stageproperties(i).FE_SubStepRelativeTolerance & " substepdist " & project.FEM3d_stageproperties(i).FE_InitialSubStepIncrement & " algorithm " & project.FEM3d_stageproperties(i).Algorithm & " usecomb " & project.FEM3d_stageproperties(i).combineAlgos & " substepMethod " & project.FEM3d_stageproperties(i).substepMethod & " maxit " & project.FEM3d_stageproperties(i).max_iterations & " desmin " & project.FEM3d_stageproperties(i).desired_min_it & " desmax " & project.FEM3d_stageproperties(i).desired_max_it & " overRelax " & project.FEM3d_stageproperties(i).over_relaxation)
                ' AnalysisType 1, 2 and 3 add a consolidation, strength-reduction or dynamic line;
                ' any other value adds nothing.
                If project.FEM3d_stageproperties(i).AnalysisType = 1 Then
                    ' Consolidation always uses 30 equal steps, so a duration of 60 gives dt = 2
                    ' and a zero duration gives dt = 0.
                    Dim NSteps As Integer = 30
                    Dim dt As Double = project.FEM3d_stageproperties(i).Cons_Duration / NSteps
                    outputfile.WriteLine("Consolidation " & NSteps & " " & dt)
                    ' Consolidation boundaries follow the step line and come before the stage
                    ' contents.
                    recordConsolidationboundaries(i, outputfile)
                ElseIf project.FEM3d_stageproperties(i).AnalysisType = 2 Then
                    outputfile.WriteLine("StrengthReduction")
                ElseIf project.FEM3d_stageproperties(i).AnalysisType = 3 Then
                    outputfile.WriteLine("Dynamic " & project.FEM3d_stageproperties(i).dynaN & " " & project.FEM3d_stageproperties(i).dynaDt)
                End If
                recordStage(i, outputfile, False)
            Next
        End Using

    End Sub


End Class
