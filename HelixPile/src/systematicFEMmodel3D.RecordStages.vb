' Writes the text input that describes each analysis stage and the model's boundary constraints.
' recordStagesNOGF_local writes one block per stage to stages.txt: a solver-settings line, an
' analysis-type line, and for consolidation the pore-pressure boundaries from
' recordConsolidationboundaries. It then writes the stage body through recordStage, which emits
' lines in a fixed order: drainage, soil deactivations, interfaces, loads, structures, body
' weights, soil zones. The per-stage Active flags of nodes and elements decide what is switched
' off. exportConstraints separately writes the fixed degrees of freedom on the faces of the model
' box to constraints.txt.
Imports C2 = Clipper2Lib
Imports MathNet.Numerics.LinearAlgebra
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Partial Class systematicFEMmodel3D


    ''' <summary>
    ''' Overwrites stages.txt in dir. Stage_Properties must hold at least Nstages + 1 entries,
    ''' because the loop index runs from 0 to Nstages inclusive.
    ''' </summary>
    Public Sub recordStagesNOGF_local(dir As String)
        Dim fn As String = dir & "\stages.txt"
        Using outputFile As New IO.StreamWriter(fn)
            For i = 0 To Nstages
                ' The "tol" value is written as the constant 0.03 for every stage; the other
                ' settings are copied from that stage's properties.
                outputFile.WriteLine("stage " & i & " tol " & 0.03 & " substeptol " & Stage_Properties(i).FE_SubStepRelativeTolerance & " substepdist " & Stage_Properties(i).FE_InitialSubStepIncrement & " algorithm " & Stage_Properties(i).Algorithm & " usecomb " & Stage_Properties(i).combineAlgos & " substepMethod " & Stage_Properties(i).substepMethod & " maxit " & Stage_Properties(i).max_iterations & " desmin " & Stage_Properties(i).desired_min_it & " desmax " & Stage_Properties(i).desired_max_it & " overRelax " & Stage_Properties(i).over_relaxation)
                If Stage_Properties(i).AnalysisType = 1 Then
                    ' Consolidation stages are always split into 30 time steps. For example,
                    ' Cons_Duration = 60 gives dt = 60 / 30 = 2.
                    Dim Nc As Integer = 30
                    Dim dt As Double = Stage_Properties(i).Cons_Duration / Nc
                    outputFile.WriteLine("Consolidation" & " " & Nc & " " & dt)
                    ' The pressure boundary lines must follow the Consolidation line directly,
                    ' before the general stage records.
                    recordConsolidationboundaries(i, outputFile)
                ElseIf Stage_Properties(i).AnalysisType = 2 Then
                    outputFile.WriteLine("StrengthReduction")
                ElseIf Stage_Properties(i).AnalysisType = 3 Then
                    outputFile.WriteLine("Dynamic " & Stage_Properties(i).dynaN & " " & Stage_Properties(i).dynaDt)
                End If
                ' False is passed as DisableStruct here, so the structure records that receive it
                ' see structures as not disabled.
                recordStage(i, outputFile, False)
            Next

        End Using

    End Sub
    ''' <summary>
    ''' Writes an initial stress line for each soil element active in stage 0, using vertical stress
    ''' from getSvAtLocation at each of the element's 4 Gauss points. The horizontal stresses are Ko
    ''' times the vertical stress.
    ''' </summary>
    Public Sub imposeK0stressState(outputfile As IO.StreamWriter)
        Dim k0(3) As Double
        Dim ss(3) As Double
        Dim sk As String
        Dim gp As Integer
        Dim x As Double
        Dim y As Double
        Dim z As Double
        For i = 0 To soilElements.Count - 1
            If soilElements(i).Active(0) Then 'assuming no changes in soil properties
                For gp = 0 To 3
                    soilElements(i).getXYZgp(gp, x, y, z)
                    ' The sign is flipped. If getSvAtLocation returns 100 and Ko = 0.5, then ss =
                    ' -100 and k0 = -50.
                    ss(gp) = -getSvAtLocation(0, x, y, z)
                    k0(gp) = soilElements(i).Ko * ss(gp)
                Next
                sk = ""
                For j = 0 To 3
                    ' Each Gauss point contributes six values: the two horizontal normals, then
                    ' the vertical normal, then three zero shear terms. With the numbers above
                    ' this gives "-50 -50 -100 0 0 0".
                    sk = sk & k0(j) & " " & k0(j) & " " & ss(j) & " " & 0 & " " & 0 & " " & 0 & " "
                Next
                outputfile.WriteLine("ImposedStressState3D " & soilElements(i).eleId & " " & sk)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the pore-pressure boundary conditions for one stage. The ElseIf order sets the
    ''' precedence, so only the first test a node matches decides its line. A node on xmin whose
    ''' Xmin flag is nonzero gets no line, even if it also lies on another face or the free surface.
    ''' </summary>
    Public Sub recordConsolidationboundaries(stg As Integer, ByRef outputFile As IO.StreamWriter)
        For j = 0 To Nodes.Count - 1
            ' Nodes with 6 degrees of freedom are removed from the consolidation problem whatever
            ' their position or active state.
            If Nodes(j).Ndof = 6 Then
                outputFile.WriteLine("NodeDeactivateCons " & Nodes(j).id)
            ElseIf Not Nodes(j).Active(stg) Then
                outputFile.WriteLine("NodeDeactivateCons " & Nodes(j).id)
            ElseIf Nodes(j).x = boxXi Then      'xmin
                If project.FEM3d_stageproperties(stg).FlowBoundary_Xmin = 0 Then
                    outputFile.WriteLine("ImposedPressure " & Nodes(j).id & " " & 0)
                End If
            ElseIf Nodes(j).x = boxXf Then      'xmax
                If project.FEM3d_stageproperties(stg).FlowBoundary_Xmax = 0 Then
                    outputFile.WriteLine("ImposedPressure " & Nodes(j).id & " " & 0)
                End If

            ElseIf Nodes(j).y = boxYi Then      'ymin
                If project.FEM3d_stageproperties(stg).FlowBoundary_Ymin = 0 Then
                    outputFile.WriteLine("ImposedPressure " & Nodes(j).id & " " & 0)
                End If
            ElseIf Nodes(j).y = boxYf Then  'ymax
                If project.FEM3d_stageproperties(stg).FlowBoundary_Ymax = 0 Then
                    outputFile.WriteLine("ImposedPressure " & Nodes(j).id & " " & 0)
                End If

            ElseIf Nodes(j).z = boxZi Then      'zmin
                If project.FEM3d_stageproperties(stg).FlowBoundary_Zmin = 0 Then
                    outputFile.WriteLine("ImposedPressure " & Nodes(j).id & " " & 0)
                End If

            ElseIf StageSurfaces(stg).pointOnSurface(Nodes(j).x, Nodes(j).y, Nodes(j).z) Then  'free surface boundary
                outputFile.WriteLine("ImposedPressure " & Nodes(j).id & " " & 0)
            End If

        Next

    End Sub
    Public Sub recordDrainage(stg, outputFile)
        ' Soil index 0 is skipped; every other soil flagged undrained writes its index.
        For i = 1 To project.Soils.Count - 1
            If project.Soils(i).IsUndrained Then
                outputFile.WriteLine("undrained " & i)
            End If
        Next
    End Sub
    Public Sub recordStage(stg As Integer, outputFile As IO.StreamWriter, ByRef DisableStruct As Boolean)
        'initial element properties
        'assuming nothing is Active Now (can be deactivated near structures as a stage change)

        recordDrainage(stg, outputFile)
        outputFile.WriteLine("//*// Soil Nodes/Elements Deactivation ") 'asuming no changes in soil properties 
        For i = 0 To soilNodes.Count - 1
            ' A node or element is written only when it is inactive in this stage; active items
            ' produce no line.
            If Not soilNodes(i).Active(stg) Then  'deactivate nodes
                outputFile.WriteLine("NodeDeactivate " & soilNodes(i).id)
            End If
        Next
        For i = 0 To soilElements.Count - 1
            If Not soilElements(i).Active(stg) Then  'deactivate element
                outputFile.WriteLine("EleDeactivate " & soilElements(i).eleId)
            End If
        Next 'records interface groups
        For i = 0 To interfacegroups.Count - 1
            outputFile.WriteLine("//*// Interface group " & interfacegroups(i).tag)
            interfacegroups(i).recordStage(Me, outputFile, stg, DisableStruct)
        Next
        For i = 0 To planeLoadsSoil.Count - 1
            outputFile.WriteLine("//*// Soil Plane Loads " & planeLoadsSoil(i).tag)
            planeLoadsSoil(i).record(outputFile, stg, DisableStruct)
        Next
        For i = 0 To planeContractionSoil.Count - 1
            outputFile.WriteLine("//*// Soil Plane Contractions " & planeContractionSoil(i).tag)
            planeContractionSoil(i).record(outputFile, stg, DisableStruct)
        Next

        For i = 0 To LinearLoadsSoil.Count - 1
            outputFile.WriteLine("//*// Soil linear Loads " & i)
            LinearLoadsSoil(i).record(outputFile, stg, DisableStruct)
        Next
        For i = 0 To pointLoadsSoil.Count - 1
            outputFile.WriteLine("//*// Soil point Loads " & i)
            pointLoadsSoil(i).record(outputFile, stg, DisableStruct)
        Next
        'water Pressures
        outputFile.WriteLine("//*// Water Pressure surface Loads ") 'asuming no changes in loads
        For i = 0 To soilSurfaceLoadsWater.Count - 1
            soilSurfaceLoadsWater(i).record(outputFile, stg, False)
        Next

        For i = 0 To arb_Volumes.Count - 1
            outputFile.WriteLine("//*// Arbitrary Volume Element " & arb_Volumes(i).tag) 'in case of Changes this will change for stage1+
            arb_Volumes(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To walls.Count - 1
            outputFile.WriteLine("//*// Excavation Wall " & walls(i).tag) 'in case of Changes this will change for stage1+
            walls(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To walers.Count - 1
            outputFile.WriteLine("//*// Excavation Waler " & walers(i).tag) 'in case of Changes this will change for stage1+
            walers(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To struts.Count - 1
            outputFile.WriteLine("//*// Excavation strut " & struts(i).tag) 'in case of Changes this will change for stage1+
            struts(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To slabs.Count - 1
            outputFile.WriteLine("//*// Excavation slab " & slabs(i).tag) 'in case of Changes this will change for stage1+
            slabs(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To Anchors.Count - 1
            outputFile.WriteLine("//*// Excavation tieback " & Anchors(i).Tag) 'in case of Changes this will change for stage1+
            Anchors(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To Tiebacks.Count - 1
            outputFile.WriteLine("//*// Excavation tieback " & Tiebacks(i).Tag) 'in case of Changes this will change for stage1+
            Tiebacks(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To Wallpiles.Count - 1
            outputFile.WriteLine("//*// wallpile " & Wallpiles(i).tag) 'in case of Changes this will change for stage1+
            Wallpiles(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To foundations.Count - 1
            outputFile.WriteLine("//*// foundation " & foundations(i).tag) 'in case of Changes this will change for stage1+
            foundations(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To piles.Count - 1
            outputFile.WriteLine("//*// pile " & piles(i).tag) 'in case of Changes this will change for stage1+
            piles(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To TunnelLinings.Count - 1
            outputFile.WriteLine("//*// Tunnel Linings " & TunnelLinings(i).tag) 'in case of Changes this will change for stage1+
            TunnelLinings(i).recordStage(outputFile, stg, DisableStruct)
        Next
        For i = 0 To Bolts.Count - 1
            outputFile.WriteLine("//*// Excavation bolt " & Bolts(i).Tag) 'in case of Changes this will change for stage1+
            Bolts(i).recordStage(outputFile, stg, DisableStruct)
        Next
        ' Train tracks are written without a preceding header line.
        For i = 0 To TrainTracks.Count - 1
            TrainTracks(i).recordStage(outputFile, stg, DisableStruct)
        Next


        For i = 0 To buildings.Count - 1
            outputFile.WriteLine("//*// Building " & buildings(i).tag) 'in case of Changes this will change for stage1+
            buildings(i).recordStage(outputFile, stg, DisableStruct)
        Next
        '' buildings are recorded as simple shells with a defined stiffness (variable with depth within a single soil mass)

        'soil zone definition
        Dim NotlatestSoilZoneElementTag(soilElements.Count - 1) As Boolean
        ' Both arrays hold one slot per soil element and are filled by Update3DFEMmesh_soilzones
        ' for this stage before the body weights are written.
        Dim latestSoilZoneElementTag(soilElements.Count - 1) As Integer
        Update3DFEMmesh_soilzones(NotlatestSoilZoneElementTag, latestSoilZoneElementTag, stg) 'updateSoilZoneElementtag
        outputFile.WriteLine("//*// Soil medium Body Weight") 'in case of Changes this will change for stage1+
        For i = 0 To soilElements.Count - 1
            If soilElements(i).Active(stg) = True Then
                ' Flagged elements get an explicit downward body load from the soil index stored
                ' for them. For example, gt = 20 and ConvG = 1 give {0, 0, -20}. Other active
                ' elements write their default body load.
                If NotlatestSoilZoneElementTag(i) Then
                    soilElements(i).recordBodyLoad(outputFile, New Double() {0, 0, -project.Soils(latestSoilZoneElementTag(i)).gt * project.GeneralInfo.ConvG})
                Else
                    soilElements(i).recordBodyLoad(outputFile)
                End If
            End If
        Next

        outputFile.WriteLine("//*// Soil zones") 'in case of Changes this will change for stage1+
        For i = 0 To soilzones.Count - 1
            soilzones(i).recordStage(outputFile, stg, DisableStruct)
        Next
    End Sub
    ''' <summary>
    ''' Overwrites constraints.txt with lines of the form "id fx fy fz", where 1 marks a fixed
    ''' direction. Only soil nodes with 3 degrees of freedom that lie on a side or bottom face of
    ''' the box are written.
    ''' </summary>
    Public Sub exportConstraints(dir)
        Dim fn As String = dir & "\constraints.txt"
        Using outputFile As New IO.StreamWriter(fn)
            For j = 0 To soilNodes.Count - 1
                If soilNodes(j).Ndof = 3 Then
                    ' Nodes on both an x face and a y face are vertical edge nodes: x and y are
                    ' fixed, and z is fixed too at the bottom.
                    If soilNodes(j).x = boxXi Or soilNodes(j).x = boxXf Then
                        If soilNodes(j).y = boxYi Or soilNodes(j).y = boxYf Then
                            If soilNodes(j).z = boxZi Then
                                outputFile.WriteLine(soilNodes(j).id & " " & 1 & " " & 1 & " " & 1)
                            Else
                                outputFile.WriteLine(soilNodes(j).id & " " & 1 & " " & 1 & " " & 0)
                            End If

                        ElseIf soilNodes(j).z = boxZi Then      'zmin
                            outputFile.WriteLine(soilNodes(j).id & " " & 1 & " " & 1 & " " & 1)
                        Else
                            ' A node on an x face alone, above the bottom, is restrained only
                            ' normal to that face, for example "id 1 0 0".
                            outputFile.WriteLine(soilNodes(j).id & " " & 1 & " " & 0 & " " & 0)
                        End If
                    ElseIf soilNodes(j).y = boxYi Or soilNodes(j).y = boxYf Then
                        If soilNodes(j).z = boxZi Then      'zmin
                            outputFile.WriteLine(soilNodes(j).id & " " & 1 & " " & 1 & " " & 1)
                        Else
                            outputFile.WriteLine(soilNodes(j).id & " " & 0 & " " & 1 & " " & 0)
                        End If
                    ElseIf soilNodes(j).z = boxZi Then      'zmin
                        ' Bottom nodes are fully fixed. Nodes inside the box, and nodes on the
                        ' top, write no line.
                        outputFile.WriteLine(soilNodes(j).id & " " & 1 & " " & 1 & " " & 1)
                    End If
                End If
            Next
        End Using
    End Sub
End Class
