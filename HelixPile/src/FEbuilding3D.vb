''' <summary>
''' Groups one building's columns, beams, walls, slabs and foundations, and forwards each meshing,
''' model-construction, output, result-import and graphics step to every component in its lists.
''' Node and element counters are passed by reference through constructModel and
''' ConstructInterfaces, so each component continues the numbering left by the one before it, and
''' the list order decides which ids each component gets. Tag lookups search the lists in a fixed
''' order and stop at the first match. For foundations, lookups go through each foundation's own
''' hasTag and getComponent rather than its tag field. The post-processing graphics methods consult
''' per-stage activity flags and a shared beam-result setting on systematicFEMmodel3D.
''' </summary>
Public Class FEbuilding3D
    Public tag As String
    ''' <summary>
    ''' Per-stage activity flags for the building; the constructor stores the caller's array
    ''' reference, so later changes to its elements are seen here.
    ''' </summary>
    Public isActive As Boolean()

    Public columns As New List(Of FEgenericBeam3D)
    Public beams As New List(Of FEgenericBeam3D)
    Public walls As New List(Of FEslab3D)
    Public slabs As New List(Of FEslab3D)
    Public foundations As New List(Of FEfoundation3D)

    Public Sub New(ByRef tag As String, ByRef isActive() As Boolean)
        Me.tag = tag
        Me.isActive = isActive
    End Sub

    ''' <summary>
    ''' The add methods append without checking for duplicate tags; lookups later return the first
    ''' match, so a repeated tag hides later entries.
    ''' </summary>
    Public Sub addColumn(ByRef column As FEgenericBeam3D)
        columns.Add(column)
    End Sub

    Public Sub addBeams(ByRef beam As FEgenericBeam3D)
        beams.Add(beam)
    End Sub

    Public Sub addSlabs(ByRef slab As FEslab3D)
        slabs.Add(slab)
    End Sub

    Public Sub addWall(ByRef slab As FEslab3D)
        walls.Add(slab)
    End Sub

    Public Sub addFoundation(ByRef foundation As FEfoundation3D)
        foundations.Add(foundation)
    End Sub

    ''' <summary>
    ''' Returns the top computed by the first foundation only, since the loop body returns on its
    ''' first pass; with no foundations the loop is skipped and the function ends without Return,
    ''' giving the Double default 0.
    ''' </summary>
    Public Function calculatetop() As Double
        For i = 0 To foundations.Count - 1
            Return foundations(i).calculateTop()
        Next
    End Function


    ''' <summary>
    ''' Visits each unordered pair once because j starts after i: with three beams the pairs are
    ''' (0,1), (0,2) and (1,2). Springs are attached to beam i, keyed by beam j's tag, when beam j's
    ''' start point, or failing that its end point, lies on beam i's edges; ElseIf limits it to one
    ''' spring set per pair even when both ends match. Only beam j's endpoints are tested against
    ''' beam i.
    ''' </summary>
    Public Sub AddBeamToBeamConnections()
        For i = 0 To beams.Count - 1
            For j = i + 1 To beams.Count - 1
                If beams(i).PointOnEdges(beams(j).xs, beams(j).ys, beams(j).zs) Then
                    ' The same value 9000000.0 is passed for all six spring arguments, here and in
                    ' the other three calls.
                    beams(i).addBeamToBeamConnectionSprings(beams(j).tag, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0)
                ElseIf beams(i).PointOnEdges(beams(j).xf, beams(j).yf, beams(j).zf) Then
                    beams(i).addBeamToBeamConnectionSprings(beams(j).tag, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0)
                End If
            Next
        Next i

    End Sub

    ''' <summary>
    ''' Tests every column against every beam with no pair skipping, since the two lists are
    ''' distinct, attaching springs to the column keyed by the beam's tag when the beam's start or,
    ''' failing that, end point lies on the column's edges.
    ''' </summary>
    Public Sub AddBeamToColumnConnections()
        For i = 0 To columns.Count - 1
            For j = 0 To beams.Count - 1
                If columns(i).PointOnEdges(beams(j).xs, beams(j).ys, beams(j).zs) Then
                    columns(i).addBeamToBeamConnectionSprings(beams(j).tag, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0)
                ElseIf columns(i).PointOnEdges(beams(j).xf, beams(j).yf, beams(j).zf) Then
                    columns(i).addBeamToBeamConnectionSprings(beams(j).tag, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0)
                End If
            Next j
        Next

    End Sub

    ''' <summary>
    ''' Search order is the building's own tag, then columns, beams, walls, slabs, and finally
    ''' foundations through their own hasTag; returns False when nothing matches.
    ''' </summary>
    Public Function hasTag(ByRef tag As String) As Boolean
        If Me.tag = tag Then
            Return True
        End If
        For i = 0 To columns.Count - 1
            If columns(i).tag = tag Then
                Return True
            End If
        Next
        For i = 0 To beams.Count - 1
            If beams(i).tag = tag Then
                Return True
            End If
        Next
        For i = 0 To walls.Count - 1
            If walls(i).tag = tag Then
                Return True
            End If
        Next
        For i = 0 To slabs.Count - 1
            If slabs(i).tag = tag Then
                Return True
            End If
        Next

        For i = 0 To foundations.Count - 1
            If foundations(i).hasTag(tag) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Has no declared return type, so it returns Object: the first component whose tag matches, in
    ''' the same list order as hasTag, or the integer 0 when none does. Unlike hasTag, the
    ''' building's own tag is not matched, so it also gives 0; callers must check for 0 before
    ''' casting.
    ''' </summary>
    Public Function getComponent(ByRef tag As String)
        For i = 0 To columns.Count - 1
            If columns(i).tag = tag Then
                Return columns(i)
            End If
        Next
        For i = 0 To beams.Count - 1
            If beams(i).tag = tag Then
                Return beams(i)
            End If
        Next
        For i = 0 To walls.Count - 1
            If walls(i).tag = tag Then
                Return walls(i)
            End If
        Next
        For i = 0 To slabs.Count - 1
            If slabs(i).tag = tag Then
                Return slabs(i)
            End If
        Next

        ' A foundation is selected by hasTag, and the returned object is whatever that
        ' foundation's getComponent yields for the tag.
        For i = 0 To foundations.Count - 1
            If foundations(i).hasTag(tag) Then
                Return foundations(i).getComponent(tag)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Searches slabs only; walls share the FEslab3D type but are not searched. Returns Nothing,
    ''' not 0, when no slab matches.
    ''' </summary>
    Public Function getSlab3DFromTAG(ByRef TAG_TO_MATCH As String) As FEslab3D
        For Each Slab In Me.slabs
            If Slab.tag = TAG_TO_MATCH Then
                Return Slab
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Hands the same mesh object to every component, in column, beam, wall, slab, foundation
    ''' order.
    ''' </summary>
    Friend Sub addMesh(ByRef mesh3d As Gmsh3D)

        For i = 0 To columns.Count - 1
            columns(i).addMesh(mesh3d)
        Next i

        For i = 0 To beams.Count - 1
            beams(i).addMesh(mesh3d)
        Next i


        For i = 0 To walls.Count - 1
            walls(i).addMesh(mesh3d)
        Next i


        For i = 0 To slabs.Count - 1
            slabs(i).addMesh(mesh3d)
        Next i

        For i = 0 To foundations.Count - 1
            foundations(i).addMesh(mesh3d)
        Next i
    End Sub
    ''' <summary>
    ''' Nodes, NodeId and EleId are passed by reference to each component in turn, so each continues
    ''' the shared node list and id counters left by the previous one; reordering these loops
    ''' changes which ids each component receives. geotol goes unchanged to all.
    ''' </summary>
    Public Sub constructModel(ByRef mesh3D As Gmsh3D, ByRef Nodes As List(Of FEnode3D), ByRef NodeId As Integer, ByRef EleId As Integer, ByRef geotol As Double)
        For i = 0 To columns.Count - 1
            columns(i).ConstructModel(mesh3D, Nodes, NodeId, EleId, geotol)
        Next
        For i = 0 To beams.Count - 1
            beams(i).ConstructModel(mesh3D, Nodes, NodeId, EleId, geotol)
        Next

        For i = 0 To walls.Count - 1
            walls(i).ConstructModel(mesh3D, Nodes, NodeId, EleId, geotol)
        Next

        For i = 0 To slabs.Count - 1
            slabs(i).ConstructModel(mesh3D, Nodes, NodeId, EleId, geotol)
        Next

        ''''This must absolutely be done at the component level!

        For i = 0 To foundations.Count - 1
            foundations(i).ConstructModel(mesh3D, Nodes, NodeId, EleId, geotol)
        Next


    End Sub
    ''' <summary>
    ''' eleid is shared by reference across all components, so element ids keep counting on through
    ''' columns, beams, walls, slabs and foundations in that order.
    ''' </summary>
    Friend Sub ConstructInterfaces(ByRef System As systematicFEMmodel3D, ByRef eleid As Integer)

        ''' CONTACT/DECOUPLE INTERFACE
        For i = 0 To columns.Count - 1
            columns(i).ConstructInterfaces(System, eleid)
        Next

        For i = 0 To beams.Count - 1
            beams(i).ConstructInterfaces(System, eleid)
        Next


        For i = 0 To walls.Count - 1
            walls(i).ConstructInterfaces(System, eleid)
        Next


        For i = 0 To slabs.Count - 1
            slabs(i).ConstructInterfaces(System, eleid)
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).ConstructInterfaces(System, eleid)
        Next

    End Sub
    ''' <summary>
    ''' Only walls, slabs and foundations take part; columns and beams are not asked to locate a
    ''' soil interface.
    ''' </summary>
    Friend Sub locateSoilInterface(ByRef system As systematicFEMmodel3D)


        For i = 0 To walls.Count - 1
            walls(i).locateSoilInterface(system)
        Next


        For i = 0 To slabs.Count - 1
            slabs(i).locateSoilInterface(system)
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).locateSoilInterface(system)
        Next


    End Sub

    ''' <summary>
    ''' Only walls, slabs and foundations receive the stage count; columns and beams are not called.
    ''' </summary>
    Public Sub defineActivity(ByRef nstages As Integer)
        For i = 0 To walls.Count - 1
            walls(i).defineActivity(nstages)
        Next
        For i = 0 To slabs.Count - 1
            slabs(i).defineActivity(nstages)
        Next
        For i = 0 To foundations.Count - 1
            foundations(i).defineActivity(nstages)
        Next
    End Sub

    Public Sub record(ByRef outputfile As System.IO.StreamWriter)
        For i = 0 To columns.Count - 1
            outputfile.WriteLine("//*// Building Column " & columns(i).tag)
            columns(i).record(outputfile)
        Next i
        For i = 0 To beams.Count - 1
            outputfile.WriteLine("//*// Building beam " & beams(i).tag)
            beams(i).record(outputfile)
        Next i


        For i = 0 To walls.Count - 1
            walls(i).record(outputfile)
        Next i

        For i = 0 To slabs.Count - 1
            outputfile.WriteLine("//*// Building slab " & slabs(i).tag)
            slabs(i).record(outputfile)
        Next i
        For i = 0 To foundations.Count - 1
            outputfile.WriteLine("//*// Building foundations " & foundations(i).tag)

            foundations(i).record(outputfile)

        Next i
    End Sub

    ''' <summary>
    ''' Writes interface data for the lists in the same order as record, with no header lines.
    ''' </summary>
    Friend Sub recordInterfaces(ByRef outputfile As System.IO.StreamWriter)
        For i = 0 To columns.Count - 1
            columns(i).recordInterfaces(outputfile)
        Next

        For i = 0 To beams.Count - 1
            beams(i).recordInterfaces(outputfile)
        Next


        For i = 0 To walls.Count - 1
            walls(i).recordInterfaces(outputfile)
        Next


        For i = 0 To slabs.Count - 1
            slabs(i).recordInterfaces(outputfile)
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).recordInterfaces(outputfile)
        Next
    End Sub

    ''' <summary>
    ''' stg and disablestruct are passed unchanged to every component, in the same list order as
    ''' record.
    ''' </summary>
    Public Sub recordStage(ByRef outputfile As System.IO.StreamWriter, ByRef stg As Integer, ByRef disablestruct As Boolean)
        For i = 0 To columns.Count - 1
            columns(i).recordStage(outputfile, stg, disablestruct)
        Next i

        For i = 0 To beams.Count - 1
            beams(i).recordStage(outputfile, stg, disablestruct)
        Next i


        For i = 0 To walls.Count - 1
            walls(i).recordStage(outputfile, stg, disablestruct)
        Next i

        For i = 0 To slabs.Count - 1
            slabs(i).recordStage(outputfile, stg, disablestruct)
        Next i

        For i = 0 To foundations.Count - 1
            foundations(i).recordStage(outputfile, stg, disablestruct)
        Next i


    End Sub

    ''' <summary>
    ''' The same stress array and stage number go to every component.
    ''' </summary>
    Public Sub Import(ByRef stresses(,) As Double, ByRef stg As Integer)
        For i = 0 To columns.Count - 1
            columns(i).Import(stresses, stg)
        Next i

        For i = 0 To beams.Count - 1
            beams(i).Import(stresses, stg)
        Next i


        For i = 0 To walls.Count - 1
            walls(i).Import(stresses, stg)
        Next i


        For i = 0 To slabs.Count - 1
            slabs(i).Import(stresses, stg)
        Next i

        For i = 0 To foundations.Count - 1
            foundations(i).Import(stresses, stg)
        Next i
    End Sub

    ''' <summary>
    ''' Overload without a stress array; each component is called with the stage alone.
    ''' </summary>
    Public Sub Import(ByRef stg As Integer)
        For i = 0 To columns.Count - 1
            columns(i).Import(stg)
        Next i

        For i = 0 To beams.Count - 1
            beams(i).Import(stg)
        Next i


        For i = 0 To walls.Count - 1
            walls(i).Import(stg)
        Next i


        For i = 0 To slabs.Count - 1
            slabs(i).Import(stg)
        Next i

        For i = 0 To foundations.Count - 1
            foundations(i).Import(stg)
        Next i
    End Sub

    ''' <summary>
    ''' The same results object goes to each column and beam, and to each foundation through its
    ''' adjustMinMaxbeams; walls and slabs are handled by adjustMinMaxShells.
    ''' </summary>
    Public Sub adjustMinMaxbeams(ByRef beamResults As EulerBeamResults3D)
        For i = 0 To columns.Count - 1
            columns(i).adjustMinMax(beamResults)
        Next
        For i = 0 To beams.Count - 1
            beams(i).adjustMinMax(beamResults)
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).adjustMinMaxbeams(beamResults)
        Next i

    End Sub

    Public Sub adjustMinMaxShells(ByVal shellResultsCoordinator As shellResultsCoordinator)

        For i = 0 To walls.Count - 1
            walls(i).adjustMinMax(shellResultsCoordinator)
        Next
        For i = 0 To slabs.Count - 1
            slabs(i).adjustMinMax(shellResultsCoordinator)
        Next
        For i = 0 To foundations.Count - 1
            foundations(i).adjustMinMaxShells(shellResultsCoordinator)
        Next i

    End Sub

    Public Sub updateGraphics_Pre()
        For i = 0 To columns.Count - 1
            columns(i).updateGraphics_Pre()
        Next

        For i = 0 To beams.Count - 1
            beams(i).updateGraphics_Pre()
        Next

        For i = 0 To walls.Count - 1
            walls(i).updateGraphics_Pre()
        Next


        For i = 0 To slabs.Count - 1
            slabs(i).updateGraphics_Pre()
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).updateGraphics_Pre()
        Next
    End Sub

    ''' <summary>
    ''' Draws walls and slabs before columns, beams and foundations, an order different from
    ''' updateGraphics_Pre.
    ''' </summary>
    Public Sub renderGraphics_Pre()


        For i = 0 To walls.Count - 1
            walls(i).renderGraphics_Pre()
        Next

        For i = 0 To slabs.Count - 1
            slabs(i).renderGraphics_Pre()
        Next

        ''' Inactive components should be handeled automatically

        For i = 0 To columns.Count - 1
            columns(i).renderGraphics_Pre()
        Next

        For i = 0 To beams.Count - 1
            beams(i).renderGraphics_Pre()
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).renderGraphics_Pre()
        Next
    End Sub

    ''' <summary>
    ''' stg and extrudeView reach only walls, slabs and foundations; columns and beams rebuild their
    ''' mesh graphics without them.
    ''' </summary>
    Public Sub updateGraphics_Mesh(ByRef stg As Integer, ByRef extrudeView As Boolean)
        For i = 0 To columns.Count - 1
            columns(i).updateGraphics_Mesh()
        Next
        For i = 0 To beams.Count - 1
            beams(i).updateGraphics_Mesh()
        Next

        For i = 0 To walls.Count - 1
            walls(i).updateGraphics_Mesh(stg, extrudeView)
        Next

        For i = 0 To slabs.Count - 1
            slabs(i).updateGraphics_Mesh(stg, extrudeView)
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).updateGraphics_Mesh(stg, extrudeView)
        Next
    End Sub

    Public Sub renderGraphics_Mesh()
        For i = 0 To walls.Count - 1
            walls(i).renderGraphics_Mesh()
        Next
        For i = 0 To slabs.Count - 1
            slabs(i).renderGraphics_Mesh()
        Next


        ''' Inactive components should be handeled Automatically

        For i = 0 To columns.Count - 1
            columns(i).renderGraphics_Mesh()
        Next
        For i = 0 To beams.Count - 1
            beams(i).renderGraphics_Mesh()
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).renderGraphics_Mesh()
        Next

    End Sub
    ''' <summary>
    ''' Columns, beams, walls and slabs are skipped when inactive at stg; foundations are always
    ''' called and given stg and the system. When the shared beamFEMresults setting is -1, active
    ''' columns and beams fall back to plain mesh graphics instead of result graphics.
    ''' </summary>
    Friend Sub updateGraphics_Post(ByRef stg As Integer, ByRef system As systematicFEMmodel3D)

        For i = 0 To columns.Count - 1
            If columns(i).isActive(stg) Then
                If systematicFEMmodel3D.beamFEMresults = -1 Then
                    columns(i).updateGraphics_Mesh()
                Else
                    columns(i).updateGraphics_Post(system.beamResults, systematicFEMmodel3D.beamFEMresults, system.ShowDeform, system.DeformScale)
                End If
            End If
        Next
        For i = 0 To beams.Count - 1
            If beams(i).isActive(stg) Then
                If systematicFEMmodel3D.beamFEMresults = -1 Then
                    beams(i).updateGraphics_Mesh()
                Else
                    beams(i).updateGraphics_Post(system.beamResults, systematicFEMmodel3D.beamFEMresults, system.ShowDeform, system.DeformScale)
                End If
            End If

        Next

        For i = 0 To walls.Count - 1
            If walls(i).isActive(stg) Then
                ' Deformation display and scale come from the system, while the extrude flag is
                ' read from the project's model properties.
                walls(i).updateGraphics_Post(stg, system.project.FEM3D_modelproperties.extrudeView, SLabFEMresults, system.ShellResultsCoordinator, system.ShowDeform, system.DeformScale, system)
            End If

        Next

        For i = 0 To slabs.Count - 1
            If slabs(i).isActive(stg) Then
                slabs(i).updateGraphics_Post(stg, system.project.FEM3D_modelproperties.extrudeView, SLabFEMresults, system.ShellResultsCoordinator, system.ShowDeform, system.DeformScale, system)
            End If
        Next
        For i = 0 To foundations.Count - 1
            foundations(i).updateGraphics_Post(stg, system)
        Next
    End Sub

    ''' <summary>
    ''' Mirrors updateGraphics_Post with the same activity check and the same -1 fallback to mesh
    ''' rendering for columns and beams, so the two methods need to stay consistent; walls and slabs
    ''' are drawn first here.
    ''' </summary>
    Friend Sub renderGraphics_Post(ByRef stg As Integer, ByRef system As systematicFEMmodel3D)


        For i = 0 To walls.Count - 1
            If walls(i).isActive(stg) Then
                walls(i).renderGraphics_Post()
            End If
        Next


        For i = 0 To slabs.Count - 1
            If slabs(i).isActive(stg) Then
                slabs(i).renderGraphics_Post()
            End If
        Next

        For i = 0 To columns.Count - 1
            If columns(i).isActive(stg) Then
                If systematicFEMmodel3D.beamFEMresults = -1 Then
                    columns(i).renderGraphics_Mesh()
                Else
                    columns(i).renderGraphics_Post()
                End If

            End If
        Next
        For i = 0 To beams.Count - 1
            If beams(i).isActive(stg) Then
                If systematicFEMmodel3D.beamFEMresults = -1 Then
                    beams(i).renderGraphics_Mesh()
                Else
                    beams(i).renderGraphics_Post()
                End If
            End If
        Next

        For i = 0 To foundations.Count - 1
            foundations(i).renderGraphics_Post(stg, system)
        Next
    End Sub


End Class
