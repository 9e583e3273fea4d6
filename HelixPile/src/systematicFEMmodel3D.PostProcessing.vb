' Refreshes the 3D post-processing scene for one construction stage: the soil mesh, cut planes and
' lines, water, loads and every structural member. SoilFEMresults, SLabFEMresults and
' beamFEMresults act as selectors, and the value -1 means no result of that kind is shown. With no
' soil result, each active element is drawn in its zone or material colour. Otherwise one
' contoured object is built from nodal results. The getter functions turn the soil selector into a
' result list, a range and a reverse flag, and they share the 0–17 numbering with the contour
' builder. getScale sets the displacement exaggeration, and getColorBarVars supplies the legend
' range, checking soil first, then shell, then beam.
Imports DeepEx
Imports DeepEx.OpenTK
Imports OpenTK.Graphics.OpenGL

Imports iTextSharp.text.pdf
Imports System.Drawing.Printing
Imports System.Drawing
Imports DeepExMeshLibrary
Imports PLAXISconnectWCF

Imports iTextSharp.text
Imports DeepEx.Utilities

Imports DeepExMeshTetgen
Imports Newtonsoft.Json
Imports OpenTK.Mathematics

Partial Class systematicFEMmodel3D

    'Geometry and material parameters

    'Boundaries



    'Boundary Conditions
    'Results

    'extruded volumes


    'Post Processing
    'bodies

    Public Sub update3DFEMpost(ByRef stg As Integer)

        ' The scale is recomputed on every refresh from the current soil and shell displacements,
        ' and the same value is passed to soil and to all members, so they deform consistently.
        DeformScale = getScale()

        ' Both arrays are sized to soilElements and filled by Update3DFEMmesh_soilzones, so index
        ' i in them refers to soilElements(i).
        Dim ChangeColorElement(soilElements.Count - 1) As Boolean
        Dim zoneColor(soilElements.Count - 1) As System.Drawing.Color
        Update3DFEMmesh_soilzones(ChangeColorElement, zoneColor, stg)
        ' A value of -1 means no soil contour is selected, so elements are drawn as plain coloured
        ' solids.
        If SoilFEMresults = -1 Then
            ' The two lists are kept parallel: each render object added gets a matching zone flag.
            ' Only active elements are added, so list positions do not line up with soilElements
            ' indices.
            graphicObjects3dSoil_mesh.Clear()
            graphicObjects3dSoil_mesh_IsSoilZone.Clear()
            For i As Integer = 0 To soilElements.Count - 1
                If soilElements(i).Active(stg) = True Then

                    If ChangeColorElement(i) = True Then
                        graphicObjects3dSoil_mesh.Add(soilElements(i).renderObject(zoneColor(i), ShowDeform, DeformScale))
                        graphicObjects3dSoil_mesh_IsSoilZone.Add(True)
                    Else
                        ' The material colour is read at matId + 1, so matId 0 takes Soils(1).
                        graphicObjects3dSoil_mesh.Add(soilElements(i).renderObject(project.Soils(soilElements(i).matId + 1).Color, ShowDeform, DeformScale))
                        graphicObjects3dSoil_mesh_IsSoilZone.Add(False)
                    End If
                End If

            Next
        Else
            ' The contour path writes one combined object into graphicObjects3dSoil_post and
            ' leaves graphicObjects3dSoil_mesh untouched.
            update3DfemPostProcess_soil(stg)
        End If

        ' The plane cut uses material colours when no soil result is selected. Otherwise it is
        ' contoured with the same list, range and reverse flag as the main view, so the cut and
        ' the mesh colours match.
        If ShowPlaneGraphics = True And Not IsNothing(planeCutGraphics) Then
            If SoilFEMresults = -1 Then
                planeCutGraphics.updateGraphics(soilElements, stg)
            Else
                planeCutGraphics.updateGraphics(soilElements, stg, getCurrentsoilResultList(), getCurrentsoilResultVmin(), getCurrentsoilResultVmax(), getCurrentSoilresultReverse())
            End If

        End If
        If ShowLineGraphics = True And Not IsNothing(lineCutGraphics) Then
            ' The line cut is only refreshed when a soil result is selected. With -1 it keeps
            ' whatever it last drew.
            If SoilFEMresults <> -1 Then
                lineCutGraphics.updateGraphics(soilElements, stg, getCurrentsoilResultList(), getCurrentsoilResultVmin(), getCurrentsoilResultVmax(), getCurrentSoilresultReverse())
            End If

        End If



        ' Water surfaces are indexed by stage. The guard skips the update when stg is beyond the
        ' last surface, rather than indexing out of range.
        If WaterSurfaces.Count - 1 >= stg Then WaterSurfaces(stg).updateGraphics(Color.Aqua, 0)

        ' Plane loads and water surface loads both receive the stage, the arrow thickness and the
        ' load scale, and differ only in colour.
        For i As Integer = 0 To planeLoadsSoil.Count - 1
            planeLoadsSoil(i).updateGraphics(ArrowTh, LoadScale, stg, Color.Red)
        Next
        For i As Integer = 0 To soilSurfaceLoadsWater.Count - 1
            soilSurfaceLoadsWater(i).updateGraphics(ArrowTh, LoadScale, stg, Color.SkyBlue)
        Next

        For i As Integer = 0 To arb_Volumes.Count - 1

        Next

        ' Shell-type members (walls, slabs, tunnel linings) get the raw slab selector, the shell
        ' result coordinator and this model. They decide for themselves between mesh and result
        ' display.
        For i As Integer = 0 To walls.Count - 1
            walls(i).updateGraphics_Post(stg, project.FEM3D_modelproperties.extrudeView, SLabFEMresults, ShellResultsCoordinator, ShowDeform, DeformScale, Me)
        Next
        For i As Integer = 0 To walers.Count - 1
            ' Beam-type members switch on beamFEMresults: -1 draws the plain mesh, anything else
            ' draws the beam results with the shared deform settings.
            If beamFEMresults = -1 Then
                walers(i).updateGraphics_Mesh()
            Else
                walers(i).updateGraphics_Post(beamResults, beamFEMresults, ShowDeform, DeformScale)
            End If
        Next
        For i As Integer = 0 To struts.Count - 1
            If beamFEMresults = -1 Then
                struts(i).updateGraphics_Mesh()
            Else
                struts(i).updateGraphics_Post(beamResults, beamFEMresults, ShowDeform, DeformScale)
            End If
        Next

        For i As Integer = 0 To slabs.Count - 1
            slabs(i).updateGraphics_Post(stg, project.FEM3D_modelproperties.extrudeView, SLabFEMresults, ShellResultsCoordinator, ShowDeform, DeformScale, Me)
        Next
        For i As Integer = 0 To Anchors.Count - 1
            If beamFEMresults = -1 Then
                Anchors(i).updateGraphics_Mesh()
            Else
                ' Unlike the other beam-type members, anchors get no ShowDeform or DeformScale
                ' arguments here.
                Anchors(i).updateGraphics_Post(beamResults, beamFEMresults)
            End If

        Next
        For i As Integer = 0 To Tiebacks.Count - 1
            If beamFEMresults = -1 Then
                Tiebacks(i).updateGraphics_Mesh()
            Else
                Tiebacks(i).updateGraphics_Post(beamResults, beamFEMresults, ShowDeform, DeformScale)
            End If

        Next
        For i As Integer = 0 To Wallpiles.Count - 1
            If beamFEMresults = -1 Then
                Wallpiles(i).updateGraphics_Mesh()
            Else
                Wallpiles(i).updateGraphics_Post(beamResults, beamFEMresults, ShowDeform, DeformScale)
            End If

        Next
        For i As Integer = 0 To foundations.Count - 1
            ' Foundations and buildings get only the stage and this model, with no result
            ' selector.
            foundations(i).updateGraphics_Post(stg, Me)
        Next
        For i As Integer = 0 To piles.Count - 1
            If beamFEMresults = -1 Then
                piles(i).updateGraphics_Mesh()
            Else
                piles(i).updateGraphics_Post(beamResults, beamFEMresults, ShowDeform, DeformScale)
            End If

        Next

        For i As Integer = 0 To TunnelLinings.Count - 1
            TunnelLinings(i).updateGraphics_Post(stg, project.FEM3D_modelproperties.extrudeView, SLabFEMresults, ShellResultsCoordinator, ShowDeform, DeformScale, Me)
        Next
        For i As Integer = 0 To Bolts.Count - 1

            If beamFEMresults = -1 Then
                Bolts(i).updateGraphics_Mesh()
            Else
                Bolts(i).updateGraphics_Post(beamResults, beamFEMresults, ShowDeform, DeformScale)
            End If
        Next
        For i As Integer = 0 To buildings.Count - 1
            buildings(i).updateGraphics_Post(stg, Me)
        Next

    End Sub

    ''' <summary>
    ''' Repeats the plane-cut branch of update3DFEMpost by itself, so the cut can be redrawn without
    ''' rebuilding the soil mesh or the members.
    ''' </summary>
    Public Sub update3DFEMpost_onlyCutSection(ByRef stg As Integer)
        If ShowPlaneGraphics = True And Not IsNothing(planeCutGraphics) Then
            If SoilFEMresults = -1 Then
                planeCutGraphics.updateGraphics(soilElements, stg)
            Else
                planeCutGraphics.updateGraphics(soilElements, stg, getCurrentsoilResultList(), getCurrentsoilResultVmin(), getCurrentsoilResultVmax(), getCurrentSoilresultReverse())
            End If

        End If

    End Sub
    ''' <summary>
    ''' Repeats the line-cut branch of update3DFEMpost. It does nothing when no soil result is
    ''' selected.
    ''' </summary>
    Public Sub update3DFEMpost_onlyLineSection(ByRef stg As Integer)

        If ShowLineGraphics = True And Not IsNothing(lineCutGraphics) Then
            If SoilFEMresults <> -1 Then
                lineCutGraphics.updateGraphics(soilElements, stg, getCurrentsoilResultList(), getCurrentsoilResultVmin(), getCurrentsoilResultVmax(), getCurrentSoilresultReverse())
            End If

        End If

    End Sub

    ''' <summary>
    ''' Maps the slab result selector to the index used by ShellResultsCoordinator; for example, 4
    ''' becomes 6 and 6 becomes 3. Case 8, and any value outside 1–11, gives -1, which
    ''' getColorBarVars reads as no shell result.
    ''' </summary>
    Function DaldadexTodEEPEXslabresults(ByRef slabDaldadex As Integer) As Integer
        Select Case slabDaldadex
            Case 1
                Return 8
            Case 2
                Return 9
            Case 3
                Return 10
            Case 4
                Return 6
            Case 5
                Return 7
            Case 6
                Return 3
            Case 7
                Return 4

            Case 9
                Return 11
            Case 10
                Return 12
            Case 11
                Return 13

            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    ''' The numbering 0 to 17 must match getCurrentsoilResultVmax, getCurrentsoilResultVmin and the
    ''' Select in update3DfemPostProcess_soil.
    ''' </summary>
    Function getCurrentsoilResultList() As List(Of Double)
        ' For a selector outside 0–17, including -1, no case matches and the function returns
        ' Nothing. Callers only use it after checking SoilFEMresults <> -1.
        Select Case SoilFEMresults
            Case 0
                Return SoilResults.sxx
            Case 1
                Return SoilResults.syy
            Case 2
                Return SoilResults.szz
            Case 3
                Return SoilResults.txy
            Case 4
                Return SoilResults.txz
            Case 5
                Return SoilResults.tyz

            Case 6
                Return SoilResults.Dx

            Case 7
                Return SoilResults.Dy

            Case 8
                Return SoilResults.Dz

            Case 9
                Return SoilResults.Psteadystate
            Case 10
                Return SoilResults.Pexcess
            Case 11
                Return SoilResults.qabs
            Case 12
                Return SoilResults.qx
            Case 13
                Return SoilResults.qy
            Case 14
                Return SoilResults.Head
            Case 15
                ' The total displacement is built fresh on every call as a per-node magnitude,
                ' with its length taken from Dx. For example, Dx=3, Dy=0 and Dz=4 give 5.
                Dim total As New List(Of Double)
                For i As Integer = 0 To SoilResults.Dx.Count - 1
                    total.Add(Math.Sqrt(SoilResults.Dx(i) ^ 2 + SoilResults.Dy(i) ^ 2 + SoilResults.Dz(i) ^ 2))
                Next
                Return total
            Case 16
                Return SoilResults.failureRatio
            Case 17
                Return SoilResults.lodeAngle
        End Select


    End Function
    ''' <summary>
    ''' Cases 0–14 return stored extremes. Cases 15–17 pass the selector to getmaxValue. Any other
    ''' selector returns the Double default of 0.
    ''' </summary>
    Function getCurrentsoilResultVmax() As Double
        Select Case SoilFEMresults
            Case 0
                Return SoilResults.sxxmax

            Case 1
                Return SoilResults.syymax
            Case 2
                Return SoilResults.szzmax
            Case 3
                Return SoilResults.txymax
            Case 4
                Return SoilResults.txzmax
            Case 5
                Return SoilResults.tyzmax

            Case 6
                Return SoilResults.Dxmax

            Case 7
                Return SoilResults.Dymax

            Case 8
                Return SoilResults.Dzmax

            Case 9
                Return SoilResults.PsteadyMax
            Case 10
                Return SoilResults.PexcessMax
            Case 11
                Return SoilResults.qabsMax
            Case 12
                Return SoilResults.qxMax
            Case 13
                Return SoilResults.qyMax
            Case 14
                Return SoilResults.HeadMax
            Case 15, 16, 17
                Return SoilResults.getmaxValue(SoilFEMresults)
        End Select
    End Function
    ''' <summary>
    ''' Mirrors getCurrentsoilResultVmax case by case, so each selector gets a matching lower bound.
    ''' </summary>
    Function getCurrentsoilResultVmin() As Double
        Select Case SoilFEMresults
            Case 0
                Return SoilResults.sxxmin

            Case 1
                Return SoilResults.syymin
            Case 2
                Return SoilResults.szzmin
            Case 3
                Return SoilResults.txymin
            Case 4
                Return SoilResults.txzmin
            Case 5
                Return SoilResults.tyzmin

            Case 6
                Return SoilResults.Dxmin

            Case 7
                Return SoilResults.Dymin

            Case 8
                Return SoilResults.Dzmin

            Case 9
                Return SoilResults.PsteadyMin
            Case 10
                Return SoilResults.PexcessMin
            Case 11
                Return SoilResults.qabsMin
            Case 12
                Return SoilResults.qxMin
            Case 13
                Return SoilResults.qyMin
            Case 14
                Return SoilResults.HeadMin
            Case 15, 16, 17
                Return SoilResults.getminValue(SoilFEMresults)
        End Select
    End Function
    ''' <summary>
    ''' The normal stresses (0–2) always reverse the colour bar. Dz reverses when |Dzmax| &lt;=
    ''' |Dzmin|; for example, Dzmin=-0.04 and Dzmax=0.01 give True. The same rule appears in
    ''' update3DfemPostProcess_soil and getColorBarVars.
    ''' </summary>
    Function getCurrentSoilresultReverse() As Boolean
        Select Case SoilFEMresults
            Case 0
                Return True
            Case 1
                Return True
            Case 2
                Return True


            Case 8

                Dim inverse As Boolean = True
                If Math.Abs(SoilResults.Dzmax) > Math.Abs(SoilResults.Dzmin) Then inverse = False
                Return inverse
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Builds one GraphicsObjectInt for all active tetrahedra. Nodes become vertices and texture
    ''' coordinates, each element adds four triangles and six wire edges, and colour comes from a
    ''' colour-bar texture coordinate per node.
    ''' </summary>
    Public Sub update3DfemPostProcess_soil(ByRef stg As Integer)

        graphicObjects3dSoil_post.Clear()

        Dim gl_object As New GraphicsObjectInt
        gl_object.PlotGraphicsType = 1
        gl_object.renderingStyle = 1
        ' This lookup maps a node id to that node's position in soilNodes. It is sized by the last
        ' node's id plus one, so that node must carry the largest id.
        Dim indices As Integer() = New Integer(soilNodes(soilNodes.Count - 1).id) {}
        gl_object.vertices = New Single(3 * soilNodes.Count - 1) {}
        gl_object.Wirevertices = New Single(3 * soilNodes.Count - 1) {}
        gl_object.colors = New Single(3 * soilNodes.Count - 1) {}
        gl_object.texcoords = New Single(2 * soilNodes.Count - 1) {}

        ' deformFactor switches the displacement on (1) or off (0). For example, x=10, ux=0.02 and
        ' DeformScale=50 give a drawn x of 11.
        Dim deformFactor As Double = 0
        If ShowDeform = True Then deformFactor = 1
        Dim countV As Integer = 0
        For i As Integer = 0 To soilNodes.Count - 1
            gl_object.vertices(countV) = soilNodes(i).x + deformFactor * DeformScale * soilNodes(i).ux
            gl_object.vertices(countV + 1) = soilNodes(i).y + deformFactor * DeformScale * soilNodes(i).uy
            gl_object.vertices(countV + 2) = soilNodes(i).z + deformFactor * DeformScale * soilNodes(i).uz
            gl_object.Wirevertices(countV) = soilNodes(i).x + deformFactor * DeformScale * soilNodes(i).ux
            gl_object.Wirevertices(countV + 1) = soilNodes(i).y + deformFactor * DeformScale * soilNodes(i).uy
            gl_object.Wirevertices(countV + 2) = soilNodes(i).z + deformFactor * DeformScale * soilNodes(i).uz
            countV = countV + 3
            ' Records where node id sits in the vertex arrays, so element connectivity below can
            ' be written as vertex positions.
            indices(soilNodes(i).id) = i
        Next



        countV = 0
        Dim countTexture As Integer = 0

        Dim vmin As Double
        Dim vmax As Double
        ' Note the argument order: vmax comes before vmin. Both stay 0 if the selector is -1, but
        ' this method is only reached when a soil result is selected.
        If SoilFEMresults >= 0 Then getSoilResultsMinMax(vmax, vmin, SoilFEMresults)

        Dim col As System.Drawing.Color
        Dim scalarResult As Double
        For i As Integer = 0 To soilNodes.Count - 1

            ' In each case the vertex colour is set to white and the colour comes from the texture
            ' coordinate, the value's position between vmin and vmax. The last argument reverses
            ' the bar for the normal stresses.
            Select Case SoilFEMresults
                Case 0
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.sxx(i), vmin, vmax, True)
                Case 1
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.syy(i), vmin, vmax, True)
                Case 2
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.szz(i), vmin, vmax, True)
                Case 3
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.txy(i), vmin, vmax, False)
                Case 4
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.txz(i), vmin, vmax, False)
                Case 5
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.tyz(i), vmin, vmax, False)


                Case 6
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.Dx(i), vmin, vmax, False)

                Case 7
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.Dy(i), vmin, vmax, False)

                Case 8
                    Dim inverse As Boolean = True
                    ' Same reverse rule as getCurrentSoilresultReverse case 8, but applied to the
                    ' range from getSoilResultsMinMax.
                    If Math.Abs(vmax) > Math.Abs(vmin) Then inverse = False
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.Dz(i), vmin, vmax, inverse)

                Case 9
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.Psteadystate(i), vmin, vmax, False)
                Case 10
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.Pexcess(i), vmin, vmax, False)
                Case 11
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.qabs(i), vmin, vmax, False)
                Case 12
                    col = Coloring.getColor(SoilResults.qx(i), SoilResults.qxMin, SoilResults.qxMax, False)
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.qx(i), SoilResults.qxMin, SoilResults.qxMax, False)
                Case 13
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.qy(i), vmin, vmax, False)


                Case 14
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(SoilResults.Head(i), vmin, vmax, False)
                Case 15
                    col = Drawing.Color.White
                    scalarResult = Coloring.getColorBarPosition(Math.Sqrt(SoilResults.Dx(i) ^ 2 + SoilResults.Dy(i) ^ 2 + SoilResults.Dz(i) ^ 2), vmin, vmax, False)

                Case 16

                    col = Drawing.Color.White

                    scalarResult = Coloring.getColorBarPosition(SoilResults.failureRatio(i), vmin, vmax, False)

                Case 17

                    col = Drawing.Color.White

                    scalarResult = Coloring.getColorBarPosition(SoilResults.lodeAngle(i), vmin, vmax, False)


            End Select
            gl_object.colors(countV) = col.R / 255
            gl_object.colors(countV + 1) = col.G / 255
            gl_object.colors(countV + 2) = col.B / 255
            ' The coordinate is clamped to 0.01–0.99 so sampling stays inside the texture; 1.2
            ' becomes 0.99 and -0.3 becomes 0.01. The second coordinate is fixed at 1.
            gl_object.texcoords(countTexture) = Math.Min(Math.Max(scalarResult, 0.01), 0.99)
            gl_object.texcoords(countTexture + 1) = 1

            countV = countV + 3
            countTexture = countTexture + 2
        Next
        ' Active elements are counted first so the index arrays can be sized exactly. Each
        ' tetrahedron needs 12 entries, four triangles of three vertices, so 5 active elements
        ' give 60.
        Dim noEl As Integer = 0

        For i As Integer = 0 To soilElements.Count - 1
            If soilElements(i).Active(stg) Then noEl = noEl + 1
        Next
        gl_object.indices = New Integer(12 * noEl - 1) {}
        countV = 0
        For i As Integer = 0 To soilElements.Count - 1
            If soilElements(i).Active(stg) Then
                ' The four faces are N1-N2-N3, N1-N4-N2, N1-N4-N3 and N4-N2-N3. Node ids are
                ' translated through the lookup into vertex positions.
                gl_object.indices(countV) = indices(soilElements(i).N1.id)
                gl_object.indices(countV + 1) = indices(soilElements(i).N2.id)
                gl_object.indices(countV + 2) = indices(soilElements(i).N3.id)

                gl_object.indices(countV + 3) = indices(soilElements(i).N1.id)
                gl_object.indices(countV + 4) = indices(soilElements(i).N4.id)
                gl_object.indices(countV + 5) = indices(soilElements(i).N2.id)

                gl_object.indices(countV + 6) = indices(soilElements(i).N1.id)
                gl_object.indices(countV + 7) = indices(soilElements(i).N4.id)
                gl_object.indices(countV + 8) = indices(soilElements(i).N3.id)

                gl_object.indices(countV + 9) = indices(soilElements(i).N4.id)
                gl_object.indices(countV + 10) = indices(soilElements(i).N2.id)
                gl_object.indices(countV + 11) = indices(soilElements(i).N3.id)

                countV = countV + 12
            End If
        Next

        ' Wirecolors is allocated to the node count and left at zeros by this method.
        gl_object.Wirecolors = New Single(3 * soilNodes.Count - 1) {}
        gl_object.Wireindices = New Integer(12 * noEl - 1) {}
        countV = 0
        For i As Integer = 0 To soilElements.Count - 1
            If soilElements(i).Active(stg) Then
                ' Each element's six edges are written as vertex pairs: 1-2, 1-3, 1-4, 2-3, 2-4
                ' and 3-4. That is 12 entries per element, matching the array size.
                gl_object.Wireindices(countV) = indices(soilElements(i).N1.id)
                gl_object.Wireindices(countV + 1) = indices(soilElements(i).N2.id)
                gl_object.Wireindices(countV + 2) = indices(soilElements(i).N1.id)
                gl_object.Wireindices(countV + 3) = indices(soilElements(i).N3.id)
                gl_object.Wireindices(countV + 4) = indices(soilElements(i).N1.id)
                gl_object.Wireindices(countV + 5) = indices(soilElements(i).N4.id)
                gl_object.Wireindices(countV + 6) = indices(soilElements(i).N2.id)
                gl_object.Wireindices(countV + 7) = indices(soilElements(i).N3.id)
                gl_object.Wireindices(countV + 8) = indices(soilElements(i).N2.id)
                gl_object.Wireindices(countV + 9) = indices(soilElements(i).N4.id)
                gl_object.Wireindices(countV + 10) = indices(soilElements(i).N3.id)
                gl_object.Wireindices(countV + 11) = indices(soilElements(i).N4.id)
                countV = countV + 12
            End If
        Next

        ' This single object becomes the only entry in the list cleared at the start.
        graphicObjects3dSoil_post.Add(gl_object)

    End Sub
    ''' <summary>
    ''' The scale is set so the largest displacement is drawn at 5% of the largest box extent. lmax
    ''' is that extent, and dmax is the largest absolute displacement across soil and shell results.
    ''' For example, a 100 m box and dmax 0.05 give 100, so 0.05 is drawn as 5 m. A dmax of 0
    ''' returns 0, which avoids dividing by zero.
    ''' </summary>
    Function getScale()

        Dim lmax As Double = Math.Max(Math.Abs(boxZi - boxZf), Math.Max(Math.Abs(boxXi - boxXf), Math.Abs(boxYi - boxYf)))
        Dim dmax As Double = 0
        dmax = Math.Max(dmax, Math.Max(Math.Abs(SoilResults.Dxmin), Math.Abs(SoilResults.Dxmax)))
        dmax = Math.Max(dmax, Math.Max(Math.Abs(SoilResults.Dymin), Math.Abs(SoilResults.Dymax)))
        dmax = Math.Max(dmax, Math.Max(Math.Abs(SoilResults.Dzmin), Math.Abs(SoilResults.Dzmax)))

        dmax = Math.Max(dmax, Math.Max(Math.Abs(ShellResultsCoordinator.Dxmin), Math.Abs(ShellResultsCoordinator.Dxmax)))
        dmax = Math.Max(dmax, Math.Max(Math.Abs(ShellResultsCoordinator.Dymin), Math.Abs(ShellResultsCoordinator.Dymax)))
        dmax = Math.Max(dmax, Math.Max(Math.Abs(ShellResultsCoordinator.Dzmin), Math.Abs(ShellResultsCoordinator.Dzmax)))

        If dmax = 0 Then
            Return 0
        Else
            Return 0.05 * lmax / dmax
        End If
    End Function
    ''' <summary>
    ''' Fills the ByRef colour-bar outputs. If no soil, shell or beam result is selected, it sets
    ''' render False and exits at once. Soil is checked first, then shell, then beam. inverse is
    ''' only ever set True here, so otherwise it keeps the caller's value.
    ''' </summary>
    Public Sub getColorBarVars(ByRef stg As Integer, ByRef description As String, ByRef vmin As Double, ByRef vmax As Double, ByRef inverse As Boolean, ByRef render As Boolean)


        Dim slabclrResult As Integer = DaldadexTodEEPEXslabresults(SLabFEMresults)
        If SoilFEMresults = -1 And slabclrResult = -1 And beamFEMresults = -1 Then render = False : Exit Sub

        If SoilFEMresults > -1 Then

            If SoilFEMresults = 8 And Math.Abs(SoilResults.Dzmax) <= Math.Abs(SoilResults.Dzmin) Then inverse = True

            If SoilFEMresults = 0 Or SoilFEMresults = 1 Or SoilFEMresults = 2 Then
                inverse = True

            End If

            render = True
            vmax = SoilResults.getmaxValue(SoilFEMresults)
            vmin = SoilResults.getminValue(SoilFEMresults)
            ' When ViewMaxScalesAllStages is on, the stage range is widened with the all-stage
            ' extremes, but only if both are present. For example, a stage max of 10 and a global
            ' max of 15 give 15.
            If project.FEM3D_modelproperties.ViewMaxScalesAllStages = True Then
                Dim globalMaxValue = project.systematic3d.GlobalMaxMin.getmaxSoilValue(SoilFEMresults)
                Dim globalMinValue = project.systematic3d.GlobalMaxMin.getminSoilValue(SoilFEMresults)
                If Not IsNothing(globalMaxValue) And Not IsNothing(globalMinValue) Then
                    vmax = Math.Max(CDbl(globalMaxValue), vmax)
                    vmin = Math.Min(CDbl(globalMinValue), vmin)
                End If
            End If
            description = SoilResults.getDesctiption(SoilFEMresults, project)

        ElseIf slabclrResult > -1 Then 'Shell
            ' The shell branch uses the mapped index from DaldadexTodEEPEXslabresults, not
            ' SLabFEMresults itself.
            render = True

            vmax = ShellResultsCoordinator.getmaxValue(slabclrResult)
            vmin = ShellResultsCoordinator.getminValue(slabclrResult)

            If project.FEM3D_modelproperties.ViewMaxScalesAllStages = True Then
                Dim globalMaxValue = project.systematic3d.GlobalMaxMin.getmaxValueShell(slabclrResult)
                Dim globalMinValue = project.systematic3d.GlobalMaxMin.getminValueShell(slabclrResult)
                If Not IsNothing(globalMaxValue) And Not IsNothing(globalMinValue) Then
                    vmax = Math.Max(CDbl(globalMaxValue), vmax)
                    vmin = Math.Min(CDbl(globalMinValue), vmin)
                End If
            End If
            description = ShellResultsCoordinator.getDesctiption(slabclrResult, project)
        ElseIf beamFEMresults > -1 Then 'Beam
            render = True
            ' The beam range comes from the current beam results only and is not widened by
            ' ViewMaxScalesAllStages.
            vmax = beamResults.getmaxValue(beamFEMresults)
            vmin = beamResults.getminValue(beamFEMresults)

            description = beamResults.getDesctiption(beamFEMresults, project)
        End If
    End Sub

End Class
