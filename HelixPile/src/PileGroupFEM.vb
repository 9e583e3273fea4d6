' Builds, runs and reads back a three-dimensional finite-element model of piles in layered soil,
' either under a slab or as single piles without one. The Define methods store the piles, the slab
' and its rotated pile coordinates, and the soil, and they set the plan box and base elevation of
' the soil block. GenerateMesh or GenerateMeshSingle then has gmsh mesh the plan, builds a
' vertical grid with a 1D gmsh run, and copies the plan mesh at every level to form brick
' elements. recordTclModel or recordTclModelSingle writes an OpenSees tcl script through file
' number 1, runs it, and parses the text output into result objects. The mesh must exist before a
' script is written, and the soil is written after the slab and piles so that soil node and
' element tags continue from the counters the earlier builders leave behind.
Imports System.IO
Class PileGroupFEM
    ''' <summary>
    ''' Piles of the model, matched by list position to xc/yc and to the slab's xpile/ypile.
    ''' GMSHextractMeshInput and recordTclModel both walk these lists with the same index, so the
    ''' orders have to agree.
    ''' </summary>
    Public Pypiles As New List(Of MOD_PyPile.PyPile)
    Public slab As New PilegroupSlab
    ''' <summary>
    ''' Pile head coordinates in the slab's frame. recordTclModel looks up the slab node at (xc(i),
    ''' yc(i)) to tie pile i to the slab.
    ''' </summary>
    Public xc, yc As New List(Of Single)
    ''' <summary>
    ''' Slab rotation in radians, converted from the degree value given to DefineSlabandPiles.
    ''' </summary>
    Public slabangle As Double
    Public boring As Boring = New Boring(False)
    ''' <summary>
    ''' XL, XR, YB and YT bound the soil block in plan. They form the outer rectangle passed to gmsh
    ''' and also the planes that recordSoilTCL fixes against horizontal movement.
    ''' </summary>
    Public XL As Double
    Public XR As Double
    Public YB As Double
    Public YT As Double
    ''' <summary>
    ''' Elevation of the base of the soil block. defineZvector adds it as a level of the vertical
    ''' grid, and recordSoilTCL fixes all three translations there.
    ''' </summary>
    Public bottomZ As Double
    Public soils As List(Of Soil)

    ' Meshing data 
    ' new data
    Public soilNodes As New List(Of NodeLORNETIA)
    ''' <summary>
    ''' Eight-node soil bricks, one per plan quad in each gap between two neighbouring levels.
    ''' recordSoilTCL shifts their tags and node ids in place.
    ''' </summary>
    Public soilbricks As New List(Of Brick)
    Public fixities As New List(Of fixityFEM)
    Public equalDOF As New List(Of equalDOF)
    Public boundaryelements As New List(Of boundaryelement)
    Public ndMaterials As New List(Of ndElastic)
    Public sections As New List(Of PlateElasticSection)
    Public Mass(), Damping() As Double
    Private colorR As New List(Of Double)
    Private colorG As New List(Of Double)
    Private colorB As New List(Of Double)
    Public colorenabler As Boolean = False
    ''' <summary>
    ''' Multiplies every target element size computed in this class, so larger values give a coarser
    ''' mesh. With 1.5, the 1D soil size becomes (zmax - zmin) / 4 * 1.5.
    ''' </summary>
    Public meshrefinement As Double = 1.5

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the slab and its piles. Pile coordinates are rotated into the slab frame, the slab's
    ''' properties and mass input are set, and the piles are appended to Pypiles.
    ''' </summary>
    Public Sub DefineSlabandPiles(ByVal meshdir As String, ByVal perimeter As List(Of MeshNodeGMSH), ByVal h As Double, ByVal E As Double, ByVal v As Double, ByVal g As Double, piles As List(Of MOD_PyPile.PyPile), xc As List(Of Single), yc As List(Of Single), IgnorePileCapWeight As Boolean, xslab As Double, yslab As Double, zslab As Double, Optional slabAngle As Double = 0)



        ' Converts degrees to radians. For example, 90 becomes 2 * pi * 90 / 360 = pi / 2.
        Me.slabangle = 2 * Math.PI * slabAngle / 360.0#
        If slabAngle <> 0 Then
            Me.xc.Clear()
            Me.yc.Clear()
            For i = 0 To xc.Count - 1
                ' Standard plane rotation of each pile point by slabangle, rounded to three
                ' decimals. For a 90 degree rotation, the point (2, 0) becomes (0, 2).
                Me.xc.Add(Math.Round(xc(i) * Math.Cos(Me.slabangle) - yc(i) * Math.Sin(Me.slabangle), 3))
                Me.yc.Add(Math.Round(xc(i) * Math.Sin(Me.slabangle) + yc(i) * Math.Cos(Me.slabangle), 3))
            Next i
        Else
            ' With no rotation the caller's lists become these fields by reference, so any later
            ' change to either list is seen through both.
            Me.xc = xc
            Me.yc = yc
        End If


        ' Gravitational acceleration in the project's units: 9.81, or 32.1768 when UnitSystem is
        ' 1. The slab's g is divided by it and scaled by ConvG before it is handed on.
        Dim Cg As Double = 9.81
        If Project3D.GeneralInfo.UnitSystem = 1 Then Cg = 32.1768

        ' The slab receives Pypiles in its current state, before the loop below appends the piles
        ' of this call.
        Me.slab.modify(h, E, v, g, Project3D.GeneralInfo.ConvG * g / Cg, perimeter, Me.xc, Me.yc, Pypiles, IgnorePileCapWeight, False)
        Me.slab.x = xslab
        Me.slab.y = yslab
        Me.slab.z = zslab


        ' Each call appends to the list, so calling this method twice leaves every pile in the
        ' list twice.
        For i = 0 To piles.Count - 1
            Pypiles.Add(piles(i))
        Next
    End Sub
    ''' <summary>
    ''' Sets the soil data and the extent of the soil block for a pile group. The plan box grows to
    ''' at least the project's own bounds, and the base takes the lower of the estimated depth and
    ''' the project bottom.
    ''' </summary>
    Public Sub defineSoilMedium(ByVal boring As Boring, ByVal projectinfo As ProjectInformation, ByVal soils As List(Of Soil), ByRef Ftemp As Footing)
        Me.boring = boring
        Me.soils = soils
        ' Fills XL, XR, YB and YT from the footing outline. The lines below can only widen them.
        generateHorizontalLength(Ftemp, XL, XR, YB, YT)
        XL = Math.Min(XL, projectinfo.Left)
        XR = Math.Max(XR, projectinfo.Right)
        YB = Math.Min(YB, projectinfo.Left)
        YT = Math.Max(YT, projectinfo.Right)
        ' Picks the deeper of the two candidates. Example: an estimate of -24 and a project bottom
        ' of -30 give bottomZ = -30.
        bottomZ = Math.Min(generateVerticalDepth(Ftemp), Math.Round(projectinfo.Bottom, 2))

    End Sub
    ''' <summary>
    ''' Computes the plan box of the soil block from the footing outline. The box is centred on the
    ''' outline's bounding box, and on each axis its half-width is 1.5 times the outline's full
    ''' extent.
    ''' </summary>
    Public Sub generateHorizontalLength(ByRef Ftemp As Footing, ByRef XL As Double, ByRef XR As Double, ByRef YL As Double, ByRef YR As Double)
        Dim XCmin, XCmax, YCmin, YCmax As Double
        Dim LX, LY, XC, YC As Double
        Dim xpath As Double()
        Dim ypath As Double()
        Ftemp.GeneratePathPTS(xpath, ypath, True, False)
        XCmin = xpath(0) : XCmax = xpath(0) : YCmin = ypath(0) : YCmax = ypath(0)
        For i = 0 To xpath.GetUpperBound(0)
            ' The accumulators start at the first point, so the footprint box covers only the outline.
            XCmin = Math.Min(XCmin, xpath(i))
            YCmin = Math.Min(YCmin, ypath(i))
            XCmax = Math.Max(XCmax, xpath(i))
            YCmax = Math.Max(YCmax, ypath(i))
        Next
        ' Example: an outline spanning x from 0 to 4 gives LX = 6 and XC = 2, so the bounds come
        ' out as XL = -4 and XR = 8.
        LX = (XCmax - XCmin) * 1.5
        LY = (YCmax - YCmin) * 1.5
        XC = (XCmax + XCmin) / 2.0#
        YC = (YCmax + YCmin) / 2.0#

        ' The three branches below assign identical values. Whichever branch runs, the box is the
        ' centre plus or minus LX and LY, rounded to two decimals.
        If 0.5 <= LX / LY <= 2 Then
            XL = Math.Round(XC - LX, 2)
            XR = Math.Round(XC + LX, 2)
            YL = Math.Round(YC - LY, 2)
            YR = Math.Round(YC + LY, 2)
            Exit Sub
        End If
        If LX > 2 * LY Then
            XL = Math.Round(XC - LX, 2)
            XR = Math.Round(XC + LX, 2)
            YL = Math.Round(YC - LY, 2)
            YR = Math.Round(YC + LY, 2)
            Exit Sub
        End If
        If LY > 2 * LX Then
            XL = Math.Round(XC - LX, 2)
            XR = Math.Round(XC + LX, 2)
            YL = Math.Round(YC - LY, 2)
            YR = Math.Round(YC + LY, 2)
        End If


    End Sub
    ''' <summary>
    ''' Estimates how deep the soil block must reach. For each pile it takes a tip elevation lowered
    ''' by 0.6 times the tip's depth below zg. It also takes the boring bottom lowered by 20 % of
    ''' the boring's thickness, and the result is the lowest of all these, rounded to two decimals.
    ''' </summary>
    Public Function generateVerticalDepth(ByRef Ftemp As Footing)
        Dim LowestL As Double = 1000000000
        Dim zg As Double
        zg = Ftemp.zg
        For i = 0 To Ftemp.Piles.Count - 1
            Dim Lpile As Double

            ' Pile head elevation minus the Lf of the pile's last segment.
            Lpile = Ftemp.Piles(i).MyPile.MyPile.Z - Ftemp.Piles(i).MyPile.MyPile.Li(Ftemp.Piles(i).MyPile.MyPile.Li.Count - 1).Lf
            ' Example: zg = 0 and Lpile = -10 give -10 - 0.6 * 10 = -16.
            LowestL = Math.Min(LowestL, Lpile - (zg - Lpile) * 0.6)

        Next
        ' Example: boring elevations running from 0 down to -20 give -20 - 0.2 * 20 = -24.
        ' Together with the pile case above, the result is min(-16, -24) = -24.
        LowestL = Math.Min(LowestL, boring.EL(boring.Nlayers()) - 0.2 * (boring.EL(0) - boring.EL(boring.Nlayers())))
        Return Math.Round(LowestL, 2)
    End Function
    ''' <summary>
    ''' Adds one pile for the single-pile model, which has no slab. Its own Xinit/Yinit place it in
    ''' the mesh.
    ''' </summary>
    Public Sub DefineSinglePile(ByVal pile As MOD_PyPile.PyPile)
        Pypiles.Add(pile)



    End Sub
    ''' <summary>
    ''' Sets the soil data and the soil block for a single pile. The plan bounds come straight from
    ''' the project information, and the base is the lower of the project bottom and the boring
    ''' bottom lowered by 20 % of the boring's thickness.
    ''' </summary>
    Public Sub defineSoilMediumSinglePile(ByVal boring As Boring, ByVal projectinfo As ProjectInformation, ByVal soils As List(Of Soil))
        Me.boring = boring
        Me.soils = soils
        XL = projectinfo.Left
        XR = projectinfo.Right
        YB = projectinfo.Left
        YT = projectinfo.Right
        bottomZ = Math.Round(projectinfo.Bottom, 2)
        bottomZ = Math.Min(bottomZ, Math.Round(boring.EL(boring.Nlayers()) - 0.2 * (boring.EL(0) - boring.EL(boring.Nlayers())), 2))
    End Sub
    ''' <summary>
    ''' Meshes the slab plane with gmsh and copies the plan points and quads into the slab. It then
    ''' builds the vertical grid and extrudes the plan soil mesh into bricks.
    ''' </summary>
    Public Sub GenerateMesh(meshdir)
        'mesh slab
        Dim mesh As meshGMSH = createMesh(meshdir)

        Dim elemID As Integer = 1
        Dim Nodeid As Integer = 1
        ' set the nodes of the slab 
        For i = 0 To mesh.meshpoints.Count - 1
            ' Slab nodes are numbered 1, 2, 3 and so on, in gmsh point order, and all of them sit
            ' at the slab elevation.
            Dim NodeslabTemp As New meshNodePY
            NodeslabTemp.id = Nodeid
            NodeslabTemp.x = mesh.meshpoints(i).x
            NodeslabTemp.y = mesh.meshpoints(i).y
            NodeslabTemp.z = slab.z
            slab.slabnodes.Add(NodeslabTemp)
            Nodeid = Nodeid + 1
        Next
        'Set the quad elements of the slab 
        For i = 0 To mesh.meshQuads.Count - 1
            ' The quad's node numbers refer to these 1-based ids. getShapefunctions is given the
            ' slab's node list, which is why the nodes are filled first.
            slab.slabElements.Add(New ShellMit(elemID, mesh.meshQuads(i).node1, mesh.meshQuads(i).node2, mesh.meshQuads(i).node3, mesh.meshQuads(i).node4, 1))
            slab.slabElements.Last.getShapefunctions(slab.slabnodes)
            elemID = elemID + 1
        Next
        'Generate 3d mesh
        Dim zvector As List(Of Double) = defineZvector()

        ' Uses the soil part of the same gmsh run, so the slab and the soil share the points in
        ' plan.
        create3DsoilFEM(zvector, mesh.meshpointsSoil, mesh.meshQuadsSoil)


    End Sub
    ''' <summary>
    ''' Single-pile counterpart of GenerateMesh: it builds only the soil mesh and its extrusion,
    ''' with no slab elements.
    ''' </summary>
    Public Sub GenerateMeshSingle(meshdir)
        'mesh soil
        Dim mesh As meshGMSH = createMeshSingle(meshdir)
        Dim zvector As List(Of Double) = defineZvector()
        create3DsoilFEM(zvector, mesh.meshpointsSoil, mesh.meshQuadsSoil)

    End Sub
    ''' <summary>
    ''' Writes the 1D geometry, runs gmsh on it and returns the node elevations that gmsh produced.
    ''' </summary>
    Public Function createMesh1D(ByVal meshdir As String, ByVal zvector As List(Of Double))
        GMSHextractMeshInput1D(meshdir, zvector)
        Dim l As Integer = rungmsh1D(meshdir)
        Return readAndAdjustOutput1D(meshdir)

    End Function
    ''' <summary>
    ''' Reads the node elevations from MeshOutput1D.msh. Lines with exactly four tokens that appear
    ''' before the $Elements header are taken as nodes, and reading stops at that header.
    ''' </summary>
    Public Function readAndAdjustOutput1D(ByVal meshdir)
        Dim zvector As New List(Of Double)
        Dim filepath As String = meshdir + "\MeshOutput1D.msh"
        Dim inputfile As StreamReader = New StreamReader(filepath)
        ' from begining here 
        While Not inputfile.EndOfStream
            Dim line As String = inputfile.ReadLine
            Dim words As String() = line.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            ' The point was written as (0, z, 0), so the elevation is the second coordinate, which
            ' is token 2 after the node id. It is rounded to four decimals.
            If words.GetUpperBound(0) = 3 Then
                Dim z As Double = words(2)
                zvector.Add(Math.Round(z, 4))
            End If
            If words(0) = "$Elements" Then
                Exit While
            End If
        End While
        inputfile.Close()
        Return zvector
    End Function
    ''' <summary>
    ''' Writes MeshInput1D.geo as points along a vertical line, one point per level in zvector. Each
    ''' point gets a target element size, and consecutive points are joined by lines.
    ''' </summary>
    Public Sub GMSHextractMeshInput1D(ByRef meshDir As String, ByRef zvector As List(Of Double))
        Dim filepath As String = meshDir + "\MeshInput1D.geo"
        Dim zmin, zmax As Double
        For i = 0 To zvector.Count - 1
            zmin = Math.Min(zmin, zvector(i))
            zmax = Math.Max(zmax, zvector(i))
        Next
        ' Base element size, a quarter of the range of levels times meshrefinement.
        Dim h As Double = (zmax - zmin) / 4.0# * meshrefinement
        Dim harray As New List(Of Double)
        For i = 0 To zvector.Count - 1
            harray.Add(h)
        Next
        For i = 0 To Pypiles.Count - 1
            For j = 0 To zvector.Count - 1
                If Math.Round(zvector(j), 4) >= Math.Round(Pypiles(i).Zf, 4) And Math.Round(zvector(j), 4) <= Math.Round(Pypiles(i).Zinit, 4) Then
                    ' Within a pile's span the size is interpolated linearly: it is length/20*r at
                    ' Zinit and length/6*r at Zf. Example: Zinit = 0, Zf = -12 and r = 1.5 give
                    ' 0.9 at the top and 3 at Zf, and at z = -6 the size is 0.9 + 2.1 * 0.5 =
                    ' 1.95. Where piles overlap, the smallest size wins.
                    Dim hpileTip As Double = (Pypiles(i).Zinit - Pypiles(i).Zf) / 20 * meshrefinement
                    Dim hpileTop As Double = (Pypiles(i).Zinit - Pypiles(i).Zf) / 6 * meshrefinement
                    harray(j) = Math.Min(harray(j), hpileTip + (hpileTop - hpileTip) * (zvector(j) - Pypiles(i).Zinit) / (Pypiles(i).Zf - Pypiles(i).Zinit))
                End If
            Next
        Next
        Using writer As New StreamWriter(filepath)
            For i = 0 To zvector.Count - 1
                ' The gmsh syntax is Point(n) = {x, y, z, size}. Levels go in the y slot, and the
                ' fourth value is the target element size at that point.
                writer.WriteLine("Point(" & i + 1 & ") = {" & 0 & ", " & zvector(i) & ", " & 0 & ", " & harray(i) & "};")
            Next
            For i = 0 To zvector.Count - 2
                ' Chains point n to point n+1, so gmsh meshes every gap between neighbouring
                ' levels.
                writer.WriteLine("Line(" & i + 1 & ") = {" & i + 1 & ", " & i + 2 & "};")
            Next
        End Using
    End Sub
    ''' <summary>
    ''' Writes the slab and soil geometry, runs gmsh (trying other algorithms on failure), then
    ''' reads the output back into the returned mesh object.
    ''' </summary>
    Public Function createMesh(ByVal meshdir)
        Dim meshsizes As meshGMSH = GMSHextractMeshInput(meshdir)
        Call GMSHgenerateMesh(meshsizes, meshdir)
        meshsizes.readAndAdjustOutput(meshdir)
        Return meshsizes
    End Function
    ''' <summary>
    ''' Builds the plan geometry and writes it to MeshInput.geo. The order is pile sections, then
    ''' spring and point-load nodes, then line-load and area-load edges, then cleanup, then size
    ''' fields for the piles and the slab.
    ''' </summary>
    Public Function GMSHextractMeshInput(ByRef meshDir As String)
        Dim filepath As String = meshDir + "\MeshInput.geo"
        Dim Xmin, Ymin, Xmax, Ymax As Double
        For i = 0 To Me.slab.Perimeter.Count - 1
            Xmin = Math.Min(Xmin, Me.slab.Perimeter(i).x)
            Xmax = Math.Max(Xmax, Me.slab.Perimeter(i).x)
            Ymin = Math.Min(Ymin, Me.slab.Perimeter(i).y)
            Ymax = Math.Max(Ymax, Me.slab.Perimeter(i).y)
        Next
        Dim L1, L2 As Double
        L1 = Math.Max(Xmax - Xmin, Ymax - Ymin)
        L2 = Math.Min(Xmax - Xmin, Ymax - Ymin)
        ' Example: a 40 by 4 slab with r = 1.5 gives hpile = 4 / 8 * 1.5 = 0.75. Because 4 * 8 =
        ' 32 is less than 40, the line below raises it to 4 / 4 = 1.
        Dim hpile As Double = Math.Min(Xmax - Xmin, Ymax - Ymin) / 8 * meshrefinement
        ' The soil size is the shorter side of the soil box divided by 15, times meshrefinement.
        Dim hsoil As Double = Math.Min(XR - XL, YT - YB) / 15 * meshrefinement
        If (L2 * 8) < L1 Then hpile = Math.Max(hpile, L2 / 4.0#)
        Dim mesh As New meshGMSH(XL, YB, XR, YT, hsoil, hpile, Me.slab.Perimeter)
        Using writer As New StreamWriter(filepath)

            ' Pile i is placed at the slab's xpile(i), ypile(i), which is why Pypiles and the
            ' slab's pile coordinates must share the same order.
            For i = 0 To Me.Pypiles.Count - 1
                Dim x As Double = Me.slab.xpile(i)
                Dim y As Double = Me.slab.ypile(i)
                Me.Pypiles(i).AddSectionMesh(mesh, x, y, hpile)
            Next

            For i = 0 To Me.slab.Springs.Count - 1
                ' A point counts as new only if CheckIfExistingElseNewPoint added one. Only then
                ' is it registered as a sole node, so a spring that falls on an existing point is
                ' not registered a second time.
                Dim oldpoints As Integer = mesh.points.Count
                Dim nodeidx As Integer = mesh.CheckIfExistingElseNewPoint(Me.slab.Springs(i).xc, Me.slab.Springs(i).yc, hpile, True)
                If oldpoints < mesh.points.Count Then mesh.addSoleNode(nodeidx)
            Next
            For i = 0 To Me.slab.slabpointloadS.Count - 1
                Dim oldpoints As Integer = mesh.points.Count
                Dim nodeidx As Integer = mesh.CheckIfExistingElseNewPoint(Me.slab.slabpointloadS(i).xc, Me.slab.slabpointloadS(i).yc, hpile, True)
                If oldpoints < mesh.points.Count Then mesh.addSoleNode(nodeidx)
            Next
            ' When loads are meshless, the edges of line loads and area loads are not written into
            ' the geometry.
            If Not Me.slab.meshlessLoads Then
                For i = 0 To Me.slab.slabLineLoads.Count - 1
                    Dim indexa As Integer = mesh.CheckIfExistingElseNewPoint(Me.slab.slabLineLoads(i).x1, Me.slab.slabLineLoads(i).y1, hpile, True)
                    Dim indexb As Integer = mesh.CheckIfExistingElseNewPoint(Me.slab.slabLineLoads(i).x2, Me.slab.slabLineLoads(i).y2, hpile, True)
                    mesh.addsegment(New MeshSegment(mesh.points(indexa), mesh.points(indexb)))
                Next
                For iii = 0 To Me.slab.slabArealoadS.Count - 1
                    If Not Me.slab.slabArealoadS(iii).applyOnWholeArea Then
                        Dim indexa As Integer
                        Dim indexb As Integer
                        ' Upper bound of the polygon's points. The inner loop joins each point to
                        ' the next one, and the segment after the loop closes the polygon from the
                        ' last point back to the first.
                        Dim N As Integer = Me.slab.slabArealoadS(iii).PT.GetUpperBound(0)
                        For ii = 0 To Me.slab.slabArealoadS(iii).PT.GetUpperBound(0) - 1
                            indexa = mesh.CheckIfExistingElseNewPoint(Me.slab.slabArealoadS(iii).PT(ii).X, Me.slab.slabArealoadS(iii).PT(ii).Y, hpile, True)
                            indexb = mesh.CheckIfExistingElseNewPoint(Me.slab.slabArealoadS(iii).PT(ii + 1).X, Me.slab.slabArealoadS(iii).PT(ii + 1).Y, hpile, True)
                            mesh.addsegment(New MeshSegment(mesh.points(indexa), mesh.points(indexb)))
                        Next ii
                        indexa = mesh.CheckIfExistingElseNewPoint(Me.slab.slabArealoadS(iii).PT(N).X, Me.slab.slabArealoadS(iii).PT(N).Y, hpile, True)
                        indexb = mesh.CheckIfExistingElseNewPoint(Me.slab.slabArealoadS(iii).PT(0).X, Me.slab.slabArealoadS(iii).PT(0).Y, hpile, True)
                        mesh.addsegment(New MeshSegment(mesh.points(indexa), mesh.points(indexb)))
                    End If
                Next iii
            End If


            ' Cleanup runs after every point and segment has been added and before any size field
            ' is set.
            mesh.EliminateDegenerates()
            mesh.adjustSoleNodes()
            ' Mid section of the piles
            Dim hTipPile As Double = hpile
            For i = 0 To Me.Pypiles.Count - 1
                Dim x As Double = Me.slab.xpile(i)
                Dim y As Double = Me.slab.ypile(i)
                Me.Pypiles(i).addMeshField(mesh, x, y, hsoil, hTipPile)
            Next
            ' Pile fields use hpile at the tip. The slab field uses a quarter of hpile, with hsoil
            ' as the coarse size.
            Me.slab.addMeshField(mesh, hTipPile / 4.0#, hsoil)
            ' Nothing is written to the file until this call, even though the writer has been open
            ' for the whole method.
            mesh.outMesh(writer)
        End Using
        Return mesh
    End Function
    ''' <summary>
    ''' Runs gmsh on the geometry from the extract step. If gmsh fails, or produces triangles, the
    ''' method overwrites MeshInput.geo and tries again.
    ''' </summary>
    Public Sub GMSHgenerateMesh(ByRef mesh As meshGMSH, ByRef meshDir As String)
        Dim filepath As String = meshDir + "\MeshInput.geo"
        ' A mesh is accepted only if gmsh exits with 0 and its first surface element is not a
        ' triangle. MeshOutput.msh is read only after a zero exit code.
        If Not (CInt(rungmsh(meshDir)) = 0 AndAlso CheckIfTriangle(meshDir) = False) Then
            Dim ifineMesh As Integer = 1
            ' Rewrites the geometry with gmsh's mesh algorithms 1 to 9. After the last failure only a message
            ' is shown, and the last written files stay in place.
            Do
                Using writer As New StreamWriter(filepath)
                    mesh.outMeshFinerMeshFEM(writer, 1, -1, ifineMesh)
                End Using
                If CInt(rungmsh(meshDir)) = 0 AndAlso CheckIfTriangle(meshDir) = False Then Exit Sub
                ifineMesh = ifineMesh + 1

            Loop While ifineMesh <= 9
            MsgBox("mesh discritization failed.")
        End If
    End Sub

    ''' <summary>
    ''' Single-pile counterpart of createMesh, built on the pile-only geometry.
    ''' </summary>
    Public Function createMeshSingle(ByVal meshdir)
        Dim meshsizes As meshGMSH = GMSHextractMeshInputSingle(meshdir)
        Call GMSHgenerateMesh(meshsizes, meshdir)
        meshsizes.readAndAdjustOutputSingle(meshdir)
        Return meshsizes
    End Function
    ''' <summary>
    ''' Writes a soil-only plan geometry with each pile's section at its Xinit/Yinit. The soil size
    ''' is the shorter side of the soil box divided by 20, times meshrefinement, and the same size
    ''' is used around the piles.
    ''' </summary>
    Public Function GMSHextractMeshInputSingle(ByRef meshDir As String)
        Dim filepath As String = meshDir + "\MeshInput.geo"
        ' Example: a 30 by 20 soil box with r = 1.5 gives 20 / 20 * 1.5 = 1.5.
        Dim hsoil As Double = Math.Min(XR - XL, YT - YB) / 20 * meshrefinement
        Dim mesh As New meshGMSH(XL, YB, XR, YT, hsoil)
        Using writer As New StreamWriter(filepath)
            For i = 0 To Me.Pypiles.Count - 1

                Dim x As Double = Me.Pypiles(i).Xinit
                Dim y As Double = Me.Pypiles(i).Yinit
                Me.Pypiles(i).AddSectionMesh(mesh, x, y, hsoil)
            Next
            mesh.EliminateDegenerates()
            mesh.adjustSoleNodes()
            For i = 0 To Me.Pypiles.Count - 1

                Dim x As Double = Me.Pypiles(i).Xinit
                Dim y As Double = Me.Pypiles(i).Yinit
                ' A tip size of 0 is passed here, where the group version passes hpile.
                Me.Pypiles(i).addMeshField(mesh, x, y, hsoil, 0)
            Next
            mesh.outMesh(writer)
        End Using
        Return mesh
    End Function

    ''' <summary>
    ''' Starts the gmsh.exe stored in meshDir, with meshDir as the working directory so the relative
    ''' file names resolve there. It blocks until gmsh exits and returns gmsh's exit code.
    ''' </summary>
    Public Function rungmsh(ByRef meshDir As String)
        ' Shell gmsh with wait 
        Dim p As Process = Process.Start(New ProcessStartInfo() With
      {
        .FileName = meshDir + "\gmsh.exe",
        .Arguments = "MeshInput.geo -2 -o MeshOutput.msh -2",
        .WorkingDirectory = meshDir,
        .WindowStyle = ProcessWindowStyle.Normal
      })
        ' Blocking here guarantees that MeshOutput.msh is complete before any caller reads it.
        p.WaitForExit()
        Dim exitCode As Integer = p.ExitCode
        p.Dispose()
        Return exitCode

    End Function

    ''' <summary>
    ''' Same as rungmsh, but the -1 flag meshes only the lines of MeshInput1D.geo, into
    ''' MeshOutput1D.msh.
    ''' </summary>
    Public Function rungmsh1D(ByRef meshDir As String)
        ' Shell gmsh with wait 
        Dim p As Process = Process.Start(New ProcessStartInfo() With
      {
        .FileName = meshDir + "\gmsh.exe",
        .Arguments = "MeshInput1D.geo -1 -o MeshOutput1D.msh -2",
        .WorkingDirectory = meshDir,
        .WindowStyle = ProcessWindowStyle.Normal
      })
        p.WaitForExit()
        Dim exitCode As Integer = p.ExitCode
        p.Dispose()
        Return exitCode

    End Function

    ''' <summary>
    ''' Reports whether gmsh produced triangles. The first element line after $Elements decides:
    ''' type 2, a triangle, returns True, and type 3, a quadrangle, returns False. If neither type
    ''' is found the result is False.
    ''' </summary>
    Public Function CheckIfTriangle(ByVal meshdir)
        Dim found As Boolean = False
        Dim filepath As String = meshdir + "\MeshOutput.msh"
        Dim inputfile As StreamReader = New StreamReader(filepath)
        ' from begining here 
        Dim ipoint As Boolean = True
        While Not inputfile.EndOfStream
            Dim line As String = inputfile.ReadLine
            Dim words As String() = line.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            ' Node lines before $Elements are skipped. After it, only lines with 8 or 9 tokens are
            ' treated as elements, and their second token is the gmsh element type.
            If ipoint And words.GetUpperBound(0) = 3 Then
                'points 
            ElseIf Not ipoint And (words.GetUpperBound(0) = 7 Or words.GetUpperBound(0) = 8) Then
                ' elements
                If words(1) = 2 Then
                    found = True
                    Exit While
                ElseIf words(1) = 3 Then
                    found = False
                    Exit While
                End If
            End If
            ' The flag switches on the $Elements header line itself, so element parsing starts on
            ' the line after it.
            If words(0) = "$Elements" Then
                ipoint = False
            End If
        End While
        inputfile.Close()

        Return found
    End Function

    ''' <summary>
    ''' Recursive quicksort of a(l..r) in ascending order. id is moved in step with a, so afterwards
    ''' id(k) holds the original tag of the k-th smallest value.
    ''' </summary>
    Public Sub qsort(ByRef a() As Double, ByRef id() As Integer, ByVal l As Integer, ByVal r As Integer)
        If r > l Then
            Dim p As Integer = CInt(partition(a, id, l, r))
            qsort(a, id, l, p - 1)
            qsort(a, id, p + 1, r)
        End If
    End Sub
    ''' <summary>
    ''' Lomuto partition with a(r) as the pivot. Example: a = {3, 1, 2} gives pivot 2; only the 1 is
    ''' smaller, so it is swapped to position 0, and the pivot then moves to position 1, leaving {1,
    ''' 2, 3}. The method returns 1.
    ''' </summary>
    Public Function partition(ByRef a() As Double, ByRef id() As Integer, ByVal l As Integer, ByVal r As Integer)
        ' lomuto partition
        Dim i As Integer
        Dim p As Integer = l
        Dim pivot As Double = a(r)
        Dim pivotid As Integer = id(r)
        For i = l To r - 1
            If a(i) < pivot Then
                Dim temp As Double = a(i)
                a(i) = a(p)
                a(p) = temp
                Dim temp1 As Integer = id(i)
                id(i) = id(p)
                id(p) = temp1
                p = p + 1
            End If
        Next
        ' Puts the pivot at p, the first position not holding a smaller value, and moves the value
        ' that was at p to the pivot's old slot r.
        a(r) = a(p)
        a(p) = pivot
        id(r) = id(p)
        id(p) = pivotid
        Return p
    End Function

    ''' <summary>
    ''' Extrudes the plan soil mesh. Each plan point is copied at every level, and each plan quad
    ''' becomes a brick between each pair of neighbouring levels. Each brick gets the material tag
    ''' and body force of the layer at its mid-height.
    ''' </summary>
    Public Sub create3DsoilFEM(zvector As List(Of Double), meshpointsSoil As List(Of MeshNode), meshquadssoil As List(Of MeshQuad))
        For k = 0 To zvector.Count - 1
            For i = 0 To meshpointsSoil.Count - 1
                ' Node id = plan id + k * plan point count. Example: with 100 plan points numbered
                ' 1 to 100, level k = 2 gets ids 201 to 300.
                soilNodes.Add(New NodeLORNETIA(meshpointsSoil(i).id + (k * meshpointsSoil.Count), meshpointsSoil(i).x, meshpointsSoil(i).y, zvector(k), 0, 0, 0, 0))
            Next
        Next
        Dim ele As Integer = 1
        For j = 0 To zvector.Count - 2
            ' The id offsets of the upper and lower level. Because levels are sorted from top to
            ' bottom, brick nodes 1 to 4 sit on level j and nodes 5 to 8 sit on the level below
            ' it.
            Dim n1 As Integer = j * meshpointsSoil.Count
            Dim n2 As Integer = (j + 1) * meshpointsSoil.Count
            For i = 0 To meshquadssoil.Count - 1
                ' The layer is chosen at the midpoint of the two levels. Since layer boundaries
                ' are themselves levels, a brick never straddles two layers.
                soilbricks.Add(New Brick(ele, meshquadssoil(i).node1 + n1, meshquadssoil(i).node2 + n1, meshquadssoil(i).node3 + n1, meshquadssoil(i).node4 + n1, meshquadssoil(i).node1 + n2, meshquadssoil(i).node2 + n2, meshquadssoil(i).node3 + n2, meshquadssoil(i).node4 + n2, getSoilTag((zvector(j) + zvector(j + 1)) / 2.0#), 1.0#))
                ' A downward body force equal to the layer's gt times ConvG.
                soilbricks.Last.Bz = -soils(boring.MyLayers(getSoilTag((zvector(j) + zvector(j + 1)) / 2.0#)).LayerIndx).gt * GeneralInfo().ConvG
                soilbricks.Last.addNodeCords(soilNodes)
                ele = ele + 1
            Next
        Next


    End Sub

    ''' <summary>
    ''' Returns the index i of the layer whose elevation EL(i) is at or above depth and whose next
    ''' elevation EL(i+1) is at or below it, starting from i = 1. The same index serves as the soil
    ''' material tag in recordSoilTCL.
    ''' </summary>
    Public Function getSoilTag(ByVal depth As Double)
        For i = 1 To boring.MyLayers.Count - 2
            If Math.Round(depth, 6) <= Math.Round(boring.MyLayers.Item(i).EL, 6) And Math.Round(depth, 6) >= Math.Round(boring.MyLayers.Item(i + 1).EL, 6) Then
                Return i
            End If
        Next
        ' Example with elevations {_, 0, -5, -12}: depth -5 returns 1, because the upper layer
        ' wins at a shared boundary. Depth -8 returns 2, and depth -15 falls through to here and
        ' returns 3.
        If Math.Round(depth, 6) <= Math.Round(boring.MyLayers.Item(boring.MyLayers.Count - 1).EL, 6) Then
            Return boring.MyLayers.Count - 1
        Else
            MsgBox("soil layer not found!!!", MsgBoxStyle.Critical)
        End If
        ' Depths above the first layer's top show the message and still fall back to layer 1.
        Return 1
    End Function

    ''' <summary>
    ''' Builds the vertical grid. The fixed levels are the layer elevations, each pile tip, pile
    ''' tops below the first layer elevation, and bottomZ, with duplicates dropped. Sorted from top
    ''' to bottom, these go to gmsh as fixed points, and the refined levels come back sorted the
    ''' same way.
    ''' </summary>
    Public Function defineZvector()
        Dim Zvector As New List(Of Double)
        For i = 1 To boring.Nlayers()
            Zvector.Add(boring.EL(i))
        Next
        ' Reference elevation for the pile-top check below: EL(1), the first value added.
        Dim zst As Double = Zvector(0)
        For i = 0 To Pypiles.Count - 1
            Dim zinit As Double = Pypiles(i).Zinit
            Dim zf As Double = Pypiles(i).Zf
            If Not alreadyExists(Zvector, zf) Then Zvector.Add(zf)
            ' A pile top at or above EL(1) adds no level.
            If Math.Round(zinit, 4) < Math.Round(zst, 4) And Not alreadyExists(Zvector, zinit) Then Zvector.Add(zinit)
        Next
        If Not alreadyExists(Zvector, bottomZ) Then Zvector.Add(bottomZ)
        SortByHeight(Zvector)
        ' Each call reruns gmsh in GMSHdirectory. preparePilemesh also calls this method, once for
        ' each pile it prepares.
        Dim meshoutput As List(Of Double) = createMesh1D(GMSHdirectory, Zvector)
        SortByHeight(meshoutput)
        Return meshoutput


    End Function
    ''' <summary>
    ''' Stable insertion sort into descending order, so the highest elevation comes first. Example:
    ''' {-5, 0, -2} becomes {0, -2, -5}.
    ''' </summary>
    Public Sub SortByHeight(ByRef Zlist As List(Of Double))
        Dim a, b As Integer
        Dim x As Double
        For a = 1 To Zlist.Count - 1
            x = Zlist.Item(a)
            b = a - 1
            Do While b >= 0
                ' Comparing negated values makes the shift stop as soon as the earlier entry is
                ' greater than or equal to x, which gives the descending order.
                If -Zlist.Item(b) <= -x Then
                    Exit Do
                Else
                    Zlist.Item(b + 1) = Zlist.Item(b)
                End If
                b = b - 1
            Loop
            Zlist.Item(b + 1) = x
        Next
    End Sub
    ''' <summary>
    ''' Treats values within 1e-6 of each other as the same level, so levels that differ only by
    ''' round-off are not added twice.
    ''' </summary>
    Public Function alreadyExists(ByVal Zlist As List(Of Double), ByVal zo As Double) As Boolean
        For i = 0 To Zlist.Count - 1
            If Math.Abs(Zlist(i) - zo) < 0.000001 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes and runs the pile-group tcl script. Its stages run in this order: slab, piles and
    ''' their ties to the slab, soil, gravity stages, soil connections, slab loads, static analysis,
    ''' optional pushover, and recorders. The slab, pile and soil results are parsed only when both
    ''' exit-code checks return 0.
    ''' </summary>
    Public Sub recordTclModel(ByVal tclSaveDir As String, ByVal tclfileName As String, ByRef ppiles As List(Of MOD_Footings.FootingPile), ByRef ist As Integer, ByRef meshresults As MOD_PileCapResults.PileCapMeshResults, ByRef soilresults As MOD_PileCapResults.SoilmeshResults, ByRef OptTreatAsRaft As Boolean, ByRef FS_RES As Double, ByRef latoptions As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions)
        Dim fileName As String = tclSaveDir + tclfileName + ".tcl"
        Dim ExitCode As Integer
        Try
            ' Releases file number 1 in case an earlier run left it open, since every PrintLine(1,
            ' ...) in this class writes to that number.
            FileClose(1)
        Catch ex As Exception

        End Try

        FileOpen(1, fileName, OpenMode.Output)
        ' Three dimensions with six DOFs per node, for the slab shells and the pile beams.
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")
        PrintLine(1, "uniaxialMaterial Elastic 10000001 0.0001")

        PrintLine(1, "puts ""Create slab tcl model""")
        ' Tag counters start at 0. recordSoilTCL shows how they are used: the soil tags are offset
        ' by them and the counters are then advanced.
        Dim matid, eleid, nodeid, sectionid As Integer
        slab.ModelTCL(matid, eleid, nodeid, sectionid)
        Dim loadpattern As Integer = 0
        For i = 0 To Pypiles.Count - 1
            loadpattern = i + 1
            Dim treatasraft As Boolean = False
            Dim stressp As MOD_HelicalPileResults.StressPoint = preparePilemesh(ppiles(i).MyPile.MyRes.StressPoints(ist))
            Pypiles(i).ParseMeshPilegroupFEM(nodeid, matid, eleid, sectionid, stressp, ist, ppiles(i).MyPile.MyRes.MyTipPlate, ppiles(i).MyPile.MyRes.MyPlates, treatasraft)
            Dim nodetag As Object = Pypiles(i).ModelTclPilegroupFEM(ppiles(i).MyPile.MyPile, matid, sectionid, loadpattern, FS_RES)
            ' Ties the slab node at the pile head to the pile's head node. DOFs 1 to 3 are
            ' translations, and 4 and 5 are added only when the head is fixed against rotation.
            ' DOF 6, rotation about z, is never tied.
            If Pypiles(i).lateralinfo.HeadIsFixedForRotation Then
                PrintLine(1, "equalDOF " & slab.getNode(xc(i), yc(i)) & "  " & nodetag & " 1 2 3 4 5")
            Else
                PrintLine(1, "equalDOF " & slab.getNode(xc(i), yc(i)) & "  " & nodetag & " 1 2 3")
            End If
        Next


        PrintLine(1, "puts ""Create soil tcl model""")
        ' Soil tags come after all slab and pile tags because nodeid and eleid have already been
        ' advanced.
        recordSoilTCL(matid, eleid, nodeid, sectionid)

        PrintLine(1, "puts "" run initial stress analysis""")
        ' Gravity stages have to run before the connection elements and loads, so the
        ' displacements recorded at this point serve as the baseline that analysisResultsSoilFEM
        ' subtracts.
        recordInitialStressAnalysis()
        ' finalize piles 
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")
        If slab.treatasraft Then slab.recordConnectionFEMsoil(soilNodes, nodeid, eleid, matid)
        For i = 0 To Pypiles.Count - 1

            Pypiles(i).recordConnectionFEMsoil(soilNodes, nodeid, eleid, loadpattern, matid, False)
        Next

        PrintLine(1, "puts ""add 3d loads""")

        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")
        ' Load pattern 1 with a linear time series.
        PrintLine(1, "pattern" & vbTab & "Plain 1 Linear {")
        slab.LoadTCL()
        PrintLine(1, "}")


        PrintLine(1, "puts ""run stage analysis""")
        ' Tolerances and the pushover displacement list come from the first stage of the first
        ' design section. Only AnalysisType and PushoverDOF are taken from the latoptions
        ' argument.
        Dim latoptionsst As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions = DesignSections(0).Stages(0).HelicalSettings.LateralAssume
        OpenSeesOperator.recordStaticANalysisFullFEM(latoptionsst.UseCustomTolerance, latoptionsst.CustomTolerancePercent, 1)

        ' Pushover is driven at the slab node at (0, 0).
        If latoptions.AnalysisType = 1 Then
            Dim pushoverNode As meshNodePY
            pushoverNode = slab.getNodeActual(0, 0)
            pushoverNode.recordDispRecorder(1)
            ' Writes the target displacements, one per line, each multiplied by ConvDX.
            FileOpen(2, tclSaveDir & "disphist.out", OpenMode.Output)
            For i = 1 To latoptionsst.DX.GetUpperBound(0) + 1
                PrintLine(2, latoptionsst.DX(i - 1) * GeneralInfo().ConvDX)
            Next
            FileClose(2)
            ' DOF numbers in OpenSees start at 1, hence PushoverDOF + 1.
            OpenSeesOperator.recordPushoverANalysisPilegroup(pushoverNode.id, latoptions.PushoverDOF + 1, latoptionsst.DX.GetUpperBound(0) + 1, latoptions.PushoverDOF, latoptionsst.UseCustomTolerance, latoptionsst.CustomTolerancePercent)
            meshresults.pushoverDOF = latoptions.PushoverDOF
        End If


        PrintLine(1, "puts ""add recorders""")

        slab.RecordTCL("")

        For i = 0 To Pypiles.Count - 1
            Pypiles(i).RecordersTclPileroupFEM(i)
        Next


        'record soils 
        recordTCLsoilmedium()
        FileClose(1)
        ' Runs the script and fills ExitCode. getExitCode is consulted only when that first code
        ' is 0, and results are parsed only if both are 0.
        OpenSeesOperator.RunTcl(tclSaveDir, tclfileName, ExitCode)

        If ExitCode = 0 Then OpenSeesOperator.getExitCode(tclSaveDir, ExitCode)
        'post processing
        If ExitCode = 0 Then
            analysisResultsPilegroupSLab(meshresults, tclSaveDir, OptTreatAsRaft, latoptions.AnalysisType = 1)
            For i = 0 To Pypiles.Count - 1
                Dim stressp As MOD_HelicalPileResults.StressPoint = preparePilemesh(ppiles(i).MyPile.MyRes.StressPoints(ist))
                Pypiles(i).analysisResultsPilegroupFEM(i, stressp, ppiles(i).MyPile.MyRes.StressPoints(ist), tclSaveDir, ppiles(i).MyPile.MyRes.LateralPY(ist).PY)
            Next
            analysisResultsSoilFEM(soilresults, tclSaveDir, OptTreatAsRaft, latoptions.AnalysisType = 1)
        End If


    End Sub
    ''' <summary>
    ''' Single-pile counterpart of recordTclModel. There is no slab and the pile heads are not tied
    ''' to anything. latAnalysisType chooses between a static run under the piles' own loads (0) and
    ''' a pushover of the first pile (1).
    ''' </summary>
    Public Sub recordTclModelSingle(ByVal tclSaveDir As String, ByVal tclfileName As String, ByRef ppiles As List(Of MOD_Footings.FootingPile), ByRef ist As Integer, ByRef soilresults As MOD_PileCapResults.SoilmeshResults, ByRef FS_RES As Double, ByRef latoptions As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions, ByRef latAnalysisType As Integer)
        Dim fileName As String = tclSaveDir + tclfileName + ".tcl"
        Dim ExitCode As Integer
        Try
            FileClose(1)
        Catch ex As Exception

        End Try

        FileOpen(1, fileName, OpenMode.Output)
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")
        PrintLine(1, "uniaxialMaterial Elastic 10000001 0.0001")
        Dim matid, eleid, nodeid, sectionid As Integer
        Dim loadpattern As Integer = 0
        ' Pile tags are numbered from 0 here, since no slab is written first.
        For i = 0 To Pypiles.Count - 1
            loadpattern = i + 1
            Dim treatasraft As Boolean = False
            Dim stressp As MOD_HelicalPileResults.StressPoint = preparePilemesh(ppiles(i).MyPile.MyRes.StressPoints(ist))
            Pypiles(i).ParseMeshPilegroupFEM(nodeid, matid, eleid, sectionid, stressp, ist, ppiles(i).MyPile.MyRes.MyTipPlate, ppiles(i).MyPile.MyRes.MyPlates, treatasraft)
            Pypiles(i).ModelTclPilegroupFEM(ppiles(i).MyPile.MyPile, matid, sectionid, loadpattern, FS_RES)

        Next


        PrintLine(1, "puts ""Create soil tcl model""")
        recordSoilTCL(matid, eleid, nodeid, sectionid)

        PrintLine(1, "puts "" run initial stress analysis""")
        recordInitialStressAnalysis()
        ' finalize piles 
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")
        For i = 0 To Pypiles.Count - 1
            Pypiles(i).recordConnectionFEMsoil(soilNodes, nodeid, eleid, loadpattern, matid, False)
        Next

        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")
        PrintLine(1, "puts ""run stage analysis""")
        Dim latoptionsst As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions = DesignSections(0).Stages(0).HelicalSettings.LateralAssume

        ' Type 0 puts all pile loads into pattern 1. Type 1 hands the analysis to the first pile's
        ' pushover routine, and any other value writes no analysis commands here.
        If latAnalysisType = 0 Then
            PrintLine(1, "puts ""add 3d loads""")
            PrintLine(1, "pattern" & vbTab & "Plain 1 Linear {")
            For i = 0 To Pypiles.Count - 1
                Pypiles(i).recordPileLoads()
            Next 'pile loads 
            PrintLine(1, "}")

            OpenSeesOperator.recordStaticANalysisFullFEM(latoptionsst.UseCustomTolerance, latoptionsst.CustomTolerancePercent, 1)
        ElseIf latAnalysisType = 1 Then
            Pypiles(0).Pushover3DFEMsingle(tclSaveDir, latoptionsst.PushoverDOF)
        End If

        PrintLine(1, "puts ""add recorders""")

        For i = 0 To Pypiles.Count - 1
            Pypiles(i).RecordersTclPileroupFEM(i)
        Next


        'record soils 
        recordTCLsoilmedium()
        FileClose(1)
        OpenSeesOperator.RunTcl(tclSaveDir, tclfileName, ExitCode)
        If ExitCode = 0 Then OpenSeesOperator.getExitCode(tclSaveDir, ExitCode)
        'post processing
        If ExitCode = 0 Then
            ' The pushover results of the first pile are read before the per-pile result files.
            If latAnalysisType = 1 Then Pypiles(0).GetResultspushover3DfemSingle(tclSaveDir, ppiles(0).MyPile.MyRes.LateralPY(ist).PY, latoptionsst.PushoverDOF)
            For i = 0 To Pypiles.Count - 1
                Dim stressp As MOD_HelicalPileResults.StressPoint = preparePilemesh(ppiles(i).MyPile.MyRes.StressPoints(ist))
                Pypiles(i).analysisResultsPilegroupFEM(i, stressp, ppiles(i).MyPile.MyRes.StressPoints(ist), tclSaveDir, ppiles(i).MyPile.MyRes.LateralPY(ist).PY)
            Next
            analysisResultsSoilFEM(soilresults, tclSaveDir, False, latoptions.AnalysisType = 1)
        End If


    End Sub


    ''' <summary>
    ''' Writes the soil part of the model: one material per layer, the nodes and bricks with tags
    ''' shifted by the incoming counters, and the fixed boundary planes. The counters then move past
    ''' the soil. Because the ids are shifted in place, this method must run only once per mesh.
    ''' </summary>
    Public Sub recordSoilTCL(ByRef matid As Integer, ByRef eleid As Integer, ByRef nodeid As Integer, ByRef sectionid As Integer)
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 3")

        PrintLine(1, "## Soil Materials##")

        ' The material tag is the layer index i, which matches the tags that getSoilTag gives the
        ' bricks.
        For i = 1 To boring.MyLayers.Count - 1
            If soils(boring.MyLayers(i).LayerIndx).Model = 0 Then
                'Material: DruckerPrager  
                'nDMaterial DruckerPrager $matTag $K $G $sigmaY $rho $rhoFluid $Kf $frictionAngle $peakShearStrain $refPressure $pressureDependCoeff $PTAng $cohesion
                Dim nu As Double = soils(boring.MyLayers(i).LayerIndx).v
                Dim E As Double = soils(boring.MyLayers(i).LayerIndx).E
                ' Elastic bulk and shear moduli from E and nu. Example: E = 30000 and nu = 0.3
                ' give K = 30000 / 3 / 0.4 = 25000 and G = 30000 / 2 / 1.3 ≈ 11538.5.
                Dim K As Double = E / 3 / (1 - 2 * nu)
                Dim G As Double = E / 2 / (1 + nu)
                Dim c As Double = soils(boring.MyLayers(i).LayerIndx).c
                Dim frictionAngle As Double = soils(boring.MyLayers(i).LayerIndx).FR / 360 * 2 * Math.PI
                ' Degrees to radians of the larger of min(10, FR) and FRpeak - FRcv. Example: FR =
                ' 30, FRpeak = 36 and FRcv = 30 give max(10, 6) = 10°, about 0.1745 rad.
                Dim frictionAngleM As Double = Math.Max(Math.Min(10, soils(boring.MyLayers(i).LayerIndx).FR), soils(boring.MyLayers(i).LayerIndx).FRpeak - soils(boring.MyLayers(i).LayerIndx).FRcv) / 360 * 2 * Math.PI

                Dim pressureDependCoeff As Double = 1


                Dim sigmai As Double
                Dim sigmam As Double
                Dim sigmaf As Double
                ' With no friction, only a strength of 2c is written, and the two friction terms
                ' are zero.
                If frictionAngle = 0 Then
                    sigmai = c * 2
                    sigmam = 0
                    sigmaf = 0
                Else
                    ' Example: c = 10 and a friction angle of 30° give sigmai = 60 * 0.866 / 1.414
                    ' / 2.5 ≈ 14.70 and sigmam = 2.828 * 0.5 / 1.732 / 2.5 ≈ 0.327.
                    sigmai = 6 * c * Math.Cos(frictionAngle) / Math.Sqrt(2) / (3 - pressureDependCoeff * Math.Sin(frictionAngle))
                    sigmam = 2 * Math.Sqrt(2) * Math.Sin(frictionAngle) / Math.Sqrt(3) / (3 - pressureDependCoeff * Math.Sin(frictionAngle))
                    sigmaf = 2 * Math.Sqrt(2) * Math.Sin(frictionAngleM) / Math.Sqrt(3) / (3 - pressureDependCoeff * Math.Sin(frictionAngleM))
                End If
                ' Writes K and G, then the three derived values, then seven zeros.
                PrintLine(1, "nDMaterial DruckerPrager " & i & " " & K & " " & G & " " & sigmai & " " & sigmam & " " & sigmaf & " 0 0 0 0 0 0 0")
            ElseIf soils(boring.MyLayers(i).LayerIndx).Model = 1 Or soils(boring.MyLayers(i).LayerIndx).Model = 2 Then
                ' nDMaterial PressureIndependMultiYield  $matTag  $numberOfNestedSurfaces $density $refShearModul \
                '        $refBulkModul $frictionAng <$peakShearStra=0.1> <$refPress=Opa> <$pressDependCoe=0.0>  <$numberOfYieldSurfs=20>  <$strainLimit=0.0>

                ' nDMaterial PressureDependMultiYield  $matTag  $numberOfNestedSurfaces $density $refShearModul \
                '        $refBulkModul $frictionAng <$peakShearStra=0.1> <$refPress=Opa> <$pressDependCoe=0.0>  <$PTAng=27.0>  <$contrac=0.6> <$dilat1=0.8>  <$dilat2=0.98>\
                '           <$liquefac1=1.0>  <$liquefac2=0.0>  <$liquefac3=0.015>  <$numberOfYieldSurfs=20>  <$noFirstLoading=0>  <$cohesi=0.1>
                'factor 2 in shear modulous
                Dim G0 As Double = soils(boring.MyLayers(i).LayerIndx).E * 2
                Dim nu As Double = soils(boring.MyLayers(i).LayerIndx).v
                ' Same formulas as above, with G0 = 2E in place of E. Example: E = 30000 and nu =
                ' 0.3 give G0 = 60000, K = 50000 and G ≈ 23077.
                Dim K As Double = G0 / 3 / (1 - 2 * nu)
                Dim G As Double = G0 / 2 / (1 + nu)
                Dim c As Double = soils(boring.MyLayers(i).LayerIndx).c
                Dim frictionAngle As Double = soils(boring.MyLayers(i).LayerIndx).FR / 360 * 2 * Math.PI
                Dim frictionAngleM As Double = Math.Max(Math.Min(10, soils(boring.MyLayers(i).LayerIndx).FR), soils(boring.MyLayers(i).LayerIndx).FRpeak - soils(boring.MyLayers(i).LayerIndx).FRcv) / 360
                Dim Pref As Double = soils(boring.MyLayers(i).LayerIndx).Pref
                Dim Pressuredepend As Double = soils(boring.MyLayers(i).LayerIndx).m

                ' Zero friction uses the pressure-independent model, with c written in the
                ' friction-angle slot.
                If frictionAngle = 0 Then
                    PrintLine(1, "nDMaterial PressureIndependMultiYield " & i & " 3 0  " & G & " " & K & " " & c & " 0.1 ")
                ElseIf soils(boring.MyLayers(i).LayerIndx).SoilType = 1 And soils(boring.MyLayers(i).LayerIndx).IsUndrained Then
                    PrintLine(1, "nDMaterial PressureIndependMultiYield " & i & " 3 0  " & G & " " & K & " " & soils(boring.MyLayers(i).LayerIndx).Su & " 0.1 ")
                Else
                    Dim peakShear, contrac, dilat1, dilat2 As Double
                    peakShear = 0.07
                    contrac = 0.4
                    dilat1 = 2
                    ' Three nested surfaces and density 0, then G, K, FR in degrees, a peak shear
                    ' strain of 0.1, Pref, the exponent m and a phase-transformation angle of 27,
                    ' followed by the fixed constants.
                    PrintLine(1, "nDMaterial PressureDependMultiYield " & i & " 3 0  " & G & " " & K & " " & soils(boring.MyLayers(i).LayerIndx).FR & " 0.1 " & Pref & " " & Pressuredepend & "  27 " & peakShear & " " & contrac & " " & dilat1 & " 0 0 0 20 0.6 0.9 0.02 0.7 101 " & c)
                End If
            ElseIf soils(boring.MyLayers(i).LayerIndx).Model = 3 Then
                ' Linear elastic material with density 0. Models other than 0 to 3 write no
                ' material.
                PrintLine(1, "nDMaterial ElasticIsotropic " & i & " " & soils(boring.MyLayers(i).LayerIndx).E & " " & soils(boring.MyLayers(i).LayerIndx).v & " " & 0)
            End If

        Next

        PrintLine(1, "## Soil medium nodes##")
        ' Shifts each id past the slab and pile nodes. Example: nodeid = 500 turns soil node 1
        ' into 501.
        For i = 0 To soilNodes.Count - 1
            soilNodes(i).id = soilNodes(i).id + nodeid
            soilNodes(i).record()
        Next

        PrintLine(1, "## Soil medium elements##")

        ' Element tags move by eleid and all eight node references by nodeid, matching the node
        ' shift above.
        For i = 0 To soilbricks.Count - 1

            soilbricks(i).eletag = soilbricks(i).eletag + eleid
            soilbricks(i).Node1 = soilbricks(i).Node1 + nodeid
            soilbricks(i).node2 = soilbricks(i).node2 + nodeid
            soilbricks(i).node3 = soilbricks(i).node3 + nodeid
            soilbricks(i).node4 = soilbricks(i).node4 + nodeid
            soilbricks(i).node5 = soilbricks(i).node5 + nodeid
            soilbricks(i).node6 = soilbricks(i).node6 + nodeid
            soilbricks(i).node7 = soilbricks(i).node7 + nodeid
            soilbricks(i).node8 = soilbricks(i).node8 + nodeid
            soilbricks(i).record()
        Next
        PrintLine(1, "## Soil medium boundaries##")
        ' The base is fixed in x, y and z. The x-planes fix only x and the y-planes fix only y, so
        ' the sides can still settle vertically.
        PrintLine(1, "fixZ " & bottomZ & " 1 1 1 0 0 0")
        PrintLine(1, "fixX " & XL & " 1 0 0 0 0 0")
        PrintLine(1, "fixX " & XR & " 1 0 0 0 0 0")
        PrintLine(1, "fixY " & YT & " 0 1 0 0 0 0")
        PrintLine(1, "fixY " & YB & " 0 1 0 0 0 0")

        ' Advances the counters past the soil, which assumes soil tags run consecutively from 1.
        eleid = eleid + soilbricks.Count
        nodeid = nodeid + soilNodes.Count

    End Sub
    ''' <summary>
    ''' Runs the two gravity stages. Multi-yield materials (models 1 and 2) are first set to stage 0
    ''' and analysed, then set to stage 1 and analysed again. The soil node displacements are
    ''' written afterwards as the baseline file.
    ''' </summary>
    Public Sub recordInitialStressAnalysis(Optional ByVal foundationID As String = "")
        PrintLine(1, "# turn On initial state analysis feature")
        For i = 1 To boring.MyLayers.Count - 1
            If soils(boring.MyLayers(i).LayerIndx).Model = 1 Or soils(boring.MyLayers(i).LayerIndx).Model = 2 Then
                ' Material tag i matches the per-layer tags written by recordSoilTCL.
                PrintLine(1, "updateMaterialStage -material " & i & " -stage 0")
            End If
        Next

        Dim latoptions As MOD_HelicalPileAnalysisSettings.LateralPileAnalysisAssumptions = DesignSections(0).Stages(0).HelicalSettings.LateralAssume
        OpenSeesOperator.recordStaticANalysisFullFEM(latoptions.UseCustomTolerance, latoptions.CustomTolerancePercent, 1)
        For i = 1 To boring.MyLayers.Count - 1
            If soils(boring.MyLayers(i).LayerIndx).Model = 1 Or soils(boring.MyLayers(i).LayerIndx).Model = 2 Then
                PrintLine(1, "updateMaterialStage -material " & i & " -stage 1")
            End If
        Next
        OpenSeesOperator.recordStaticANalysisFullFEM(latoptions.UseCustomTolerance, latoptions.CustomTolerancePercent, 1)


        PrintLine(1, "set Disp  [ open ""dispSoilFEMinit" & foundationID & ".txt"" w+]")
        ' Loops over every tag from the first soil node to the last, which relies on the soil ids
        ' being consecutive.
        PrintLine(1, "for {set i " & soilNodes(0).id & "} {$i < " & soilNodes(soilNodes.Count - 1).id + 1 & "} {incr i} {")
        PrintLine(1, "puts $Disp [nodeDisp $i]")
        PrintLine(1, "}")
        PrintLine(1, "close $Disp")

    End Sub

    ''' <summary>
    ''' Writes the final soil node displacements and the stresses of every brick. Both loops assume
    ''' consecutive tags from the first entry to the last.
    ''' </summary>
    Public Sub recordTCLsoilmedium(Optional ByVal foundationID As String = "")
        PrintLine(1, "set Disp  [ open ""dispSoilFEM" & foundationID & ".txt"" w+]")
        PrintLine(1, "for {set i " & soilNodes(0).id & "} {$i < " & soilNodes(soilNodes.Count - 1).id + 1 & "} {incr i} {")
        PrintLine(1, "puts $Disp [nodeDisp $i]")
        PrintLine(1, "}")
        PrintLine(1, "close $Disp")
        PrintLine(1, "set stress  [ open ""stressSoilFEM" & foundationID & ".txt"" w+]")
        PrintLine(1, "for {set i " & soilbricks(0).eletag & "} {$i < " & soilbricks(soilbricks.Count - 1).eletag + 1 & "} {incr i} {")
        PrintLine(1, "puts $stress [eleResponse $i  stresses]")
        PrintLine(1, "}")
        PrintLine(1, "close $stress")
    End Sub


    ''' <summary>
    ''' Loads the soil results. The displacements are the final values minus the gravity baseline,
    ''' scaled by ConvLD, and they are then spread over the elements. Each brick's stresses are
    ''' read, smoothed and bounded.
    ''' </summary>
    Public Sub analysisResultsSoilFEM(ByRef meshresults As MOD_PileCapResults.SoilmeshResults, tclSaveDir As String, ByRef OptTreatAsRaft As Boolean, ByRef ispushover As Boolean, Optional ByRef foundationid As String = "")
        meshresults.Dx.Clear()
        meshresults.Dy.Clear()
        meshresults.Dz.Clear()
        Dim fDEBUG As Boolean = debugLateralAnalysis
        ' Waits for OpenSees to finish writing the file before it is read.
        WaitFileToOpen(tclSaveDir + "dispSoilFEM" + foundationid + ".txt", 0.1, 1.5)
        WaitIfFileExists(tclSaveDir + "dispSoilFEM" + foundationid + ".txt", 0.1, 1.5)
        Dim inputfile As StreamReader = New StreamReader(tclSaveDir + "dispSoilFEM" + foundationid + ".txt")
        Dim lineNO As Integer = 0
        While Not inputfile.EndOfStream
            ' Each line holds the x, y and z displacement of one node, in the order the tcl loop
            ' wrote them.
            Dim words As String() = inputfile.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
            meshresults.Dx.Add(words(0) * GeneralInfo().ConvLD)
            meshresults.Dy.Add(words(1) * GeneralInfo().ConvLD)
            meshresults.Dz.Add(words(2) * GeneralInfo().ConvLD)
            lineNO = lineNO + 1
        End While
        inputfile.Dispose()
        ' now read the initial 
        WaitFileToOpen(tclSaveDir + "dispSoilFEMinit" + foundationid + ".txt", 0.1, 1.5)
        WaitIfFileExists(tclSaveDir + "dispSoilFEMinit" + foundationid + ".txt", 0.1, 1.5)
        inputfile = New StreamReader(tclSaveDir + "dispSoilFEMinit" + foundationid + ".txt")
        lineNO = 0
        While Not inputfile.EndOfStream
            Dim words As String() = inputfile.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
            ' Subtracts the baseline line by line, so the result is the displacement caused by
            ' loading alone. Example: a final value of -0.012 and a baseline of -0.010 give
            ' -0.002, times ConvLD. Both files must list the same nodes in the same order.
            meshresults.Dx(lineNO) = meshresults.Dx(lineNO) - words(0) * GeneralInfo().ConvLD
            meshresults.Dy(lineNO) = meshresults.Dy(lineNO) - words(1) * GeneralInfo().ConvLD
            meshresults.Dz(lineNO) = meshresults.Dz(lineNO) - words(2) * GeneralInfo().ConvLD
            lineNO = lineNO + 1
        End While
        inputfile.Dispose()
        meshresults.DuInElements()
        meshresults.getDuMinMax()

        WaitFileToOpen(tclSaveDir + "stressSoilFEM" + foundationid + ".txt", 0.1, 1.5)
        WaitIfFileExists(tclSaveDir + "stressSoilFEM" + foundationid + ".txt", 0.1, 1.5)
        inputfile = New StreamReader(tclSaveDir + "stressSoilFEM" + foundationid + ".txt")
        lineNO = 0
        While Not inputfile.EndOfStream
            Dim words As String() = inputfile.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
            ' Each line holds 48 values for one brick: eight points with six components each, in
            ' the order xx, yy, zz, xy, yz, zx.
            For j = 0 To 7
                meshresults.soilbricks(lineNO).Sxx(j) = words(6 * j)
                meshresults.soilbricks(lineNO).Syy(j) = words(6 * j + 1)
                meshresults.soilbricks(lineNO).Szz(j) = words(6 * j + 2)
                meshresults.soilbricks(lineNO).Sxy(j) = words(6 * j + 3)
                meshresults.soilbricks(lineNO).Syz(j) = words(6 * j + 4)
                meshresults.soilbricks(lineNO).Szx(j) = words(6 * j + 5)
            Next j
            lineNO = lineNO + 1
        End While
        inputfile.Dispose()
        meshresults.SmoothingStresses()
        meshresults.getStressMinMax()

        ' Outside debug mode the final displacement and stress files are deleted after reading.
        If Not fDEBUG Then
            My.Computer.FileSystem.DeleteFile(tclSaveDir + "dispSoilFEM" + foundationid + ".txt")
            My.Computer.FileSystem.DeleteFile(tclSaveDir + "stressSoilFEM" + foundationid + ".txt")
        End If
    End Sub
    ''' <summary>
    ''' Builds the pile's result points. It keeps the vertical grid levels between the pile's top
    ''' and bottom, adds the top itself if it lies above the highest grid level, and places each
    ''' point on the straight line between the first and last given points.
    ''' </summary>
    Public Function preparePilemesh(ByVal stressP As MOD_HelicalPileResults.StressPoint)
        Dim zgrid As List(Of Double) = defineZvector()
        Dim sp As New MOD_HelicalPileResults.StressPoint
        Dim pilerefinement As Integer = 10
        Dim ztop As Double = stressP.Z(0)
        Dim zbot As Double = stressP.Z.Last
        Dim zpile As New List(Of Double)
        ' Grid levels are sorted from the top down, so zgrid(0) is the highest level.
        If Math.Round(ztop, 4) > Math.Round(zgrid(0), 4) Then zpile.Add(ztop)
        For i = 0 To zgrid.Count - 1
            If Math.Round(zgrid(i), 4) <= Math.Round(ztop, 4) And Math.Round(zgrid(i), 4) >= Math.Round(zbot, 4) Then zpile.Add(zgrid(i))
        Next
        sp.X = New Double(zpile.Count - 1) {}
        sp.Y = New Double(zpile.Count - 1) {}
        sp.Z = New Double(zpile.Count - 1) {}
        sp.PYpileRES = New MOD_HelicalPileResults.PYpileResult(zpile.Count - 1) {}
        For i = 0 To zpile.Count - 1
            ' Linear interpolation along the pile. Example: ztop = 0, zbot = -10, a first X of 1
            ' and a last X of 3 give, at z = -5, X = (-5 / 10) * (1 - 3) + 1 = 2.
            sp.X(i) = ((zpile(i) - ztop) / (ztop - zbot)) * (stressP.X(0) - stressP.X.Last) + stressP.X(0)
            sp.Y(i) = ((zpile(i) - ztop) / (ztop - zbot)) * (stressP.Y(0) - stressP.Y.Last) + stressP.Y(0)
            sp.Z(i) = zpile(i)
        Next
        Return sp
    End Function
    ''' <summary>
    ''' Loads the slab results. Each line of displacements holds three translations scaled by ConvLD
    ''' and three rotations left unscaled. Each line of stresses holds the stress resultants of one
    ''' quad, which are then rotated, smoothed and bounded. In pushover mode the pushover output is
    ''' read as well.
    ''' </summary>
    Public Sub analysisResultsPilegroupSLab(ByRef meshresults As MOD_PileCapResults.PileCapMeshResults, tclSaveDir As String, ByRef OptTreatAsRaft As Boolean, ByRef ispushover As Boolean, Optional ByRef foundationid As String = "")
        Dim fDEBUG As Boolean = debugLateralAnalysis
        ' read dispslab
        WaitFileToOpen(tclSaveDir + "dispSlab" + foundationid + ".txt", 0.1, 1.5)
        WaitIfFileExists(tclSaveDir + "dispSlab" + foundationid + ".txt", 0.1, 1.5)
        Dim inputfile As StreamReader = New StreamReader(tclSaveDir + "dispSlab" + foundationid + ".txt")
        Dim lineNO As Integer = 0
        While Not inputfile.EndOfStream
            Dim words As String() = inputfile.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
            meshresults.Dx.Add(words(0) * GeneralInfo().ConvLD)
            meshresults.Dy.Add(words(1) * GeneralInfo().ConvLD)
            meshresults.Dz.Add(words(2) * GeneralInfo().ConvLD)
            ' Rotations are stored without unit conversion.
            meshresults.Rx.Add(words(3))
            meshresults.Ry.Add(words(4))
            meshresults.Rz.Add(words(5))
            lineNO = lineNO + 1
        End While
        inputfile.Dispose()


        ' processing of the results is performed on the slab itself
        meshresults.DuInElements()
        meshresults.getDuMinMax()
        Dim Addedmass As List(Of Double)
        If OptTreatAsRaft Then Addedmass = slab.calculateAreas()
        WaitFileToOpen(tclSaveDir + "stressSlab" + foundationid + ".txt", 0.1, 1.5)
        WaitIfFileExists(tclSaveDir + "stressSlab" + foundationid + ".txt", 0.1, 1.5)
        inputfile = New StreamReader(tclSaveDir + "stressSlab" + foundationid + ".txt")
        lineNO = 0
        While Not inputfile.EndOfStream
            Dim words As String() = inputfile.ReadLine.Split(New String() {" ", "   "}, StringSplitOptions.RemoveEmptyEntries)
            ' Each line holds 32 values for one quad: four points, each giving S11, S22, S12, M11,
            ' M22, M12, Q1 and Q2, in that order.
            meshresults.SlabQuads(lineNO).S11g(0) = words(0)
            meshresults.SlabQuads(lineNO).S22g(0) = words(1)
            meshresults.SlabQuads(lineNO).S12g(0) = words(2)
            meshresults.SlabQuads(lineNO).M11g(0) = words(3)
            meshresults.SlabQuads(lineNO).M22g(0) = words(4)
            meshresults.SlabQuads(lineNO).M12g(0) = words(5)
            meshresults.SlabQuads(lineNO).Q1g(0) = words(6)
            meshresults.SlabQuads(lineNO).Q2g(0) = words(7)

            meshresults.SlabQuads(lineNO).S11g(1) = words(8)
            meshresults.SlabQuads(lineNO).S22g(1) = words(9)
            meshresults.SlabQuads(lineNO).S12g(1) = words(10)
            meshresults.SlabQuads(lineNO).M11g(1) = words(11)
            meshresults.SlabQuads(lineNO).M22g(1) = words(12)
            meshresults.SlabQuads(lineNO).M12g(1) = words(13)
            meshresults.SlabQuads(lineNO).Q1g(1) = words(14)
            meshresults.SlabQuads(lineNO).Q2g(1) = words(15)

            meshresults.SlabQuads(lineNO).S11g(2) = words(16)
            meshresults.SlabQuads(lineNO).S22g(2) = words(17)
            meshresults.SlabQuads(lineNO).S12g(2) = words(18)
            meshresults.SlabQuads(lineNO).M11g(2) = words(19)
            meshresults.SlabQuads(lineNO).M22g(2) = words(20)
            meshresults.SlabQuads(lineNO).M12g(2) = words(21)
            meshresults.SlabQuads(lineNO).Q1g(2) = words(22)
            meshresults.SlabQuads(lineNO).Q2g(2) = words(23)

            meshresults.SlabQuads(lineNO).S11g(3) = words(24)
            meshresults.SlabQuads(lineNO).S22g(3) = words(25)
            meshresults.SlabQuads(lineNO).S12g(3) = words(26)
            meshresults.SlabQuads(lineNO).M11g(3) = words(27)
            meshresults.SlabQuads(lineNO).M22g(3) = words(28)
            meshresults.SlabQuads(lineNO).M12g(3) = words(29)
            meshresults.SlabQuads(lineNO).Q1g(3) = words(30)
            meshresults.SlabQuads(lineNO).Q2g(3) = words(31)

            ' Called only after all four points of the quad have been filled.
            meshresults.SlabQuads(lineNO).allocateStressesandRotate()


            lineNO = lineNO + 1
        End While
        inputfile.Dispose()
        meshresults.SmoothingStresses()
        meshresults.getStressMinMax()
        If Not fDEBUG Then
            My.Computer.FileSystem.DeleteFile(tclSaveDir + "dispSlab" + foundationid + ".txt")
            My.Computer.FileSystem.DeleteFile(tclSaveDir + "stressSlab" + foundationid + ".txt")
        End If
        ' Pushover output is parsed and, outside debug mode, deleted.
        If ispushover Then
            MyScratch.WriteMSG("j.1 Read Pushover results: " + tclSaveDir + "PushOver.out")
            WaitFileToOpen(tclSaveDir + "PushOverOut.out", 0.1, 1.5)
            WaitIfFileExists(tclSaveDir + "PushOverOut.out", 0.1, 1.5)
            OpenSeesOperator.getPushoverFYpilegroup(tclSaveDir, meshresults, 0)
            If Not fDEBUG Then
                My.Computer.FileSystem.DeleteFile(tclSaveDir + "PushoverOut.out")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Copies the slab mesh into the plot results of stage iST. Nodes are numbered from 1 with z =
    ''' 0, the perimeter points are appended as clones, and each shell becomes a plotting quad with
    ''' its corner coordinates. GenerateMesh must have run first.
    ''' </summary>
    Public Sub AddSlabPostProcessing(ByVal F As Footing, ByVal Perimeter As List(Of MeshNodeGMSH), ByVal iST As Integer)
        F.CapMeshResults(iST).SlabNodes.Clear()
        For i = 0 To slab.slabnodes.Count - 1
            F.CapMeshResults(iST).SlabNodes.Add(New MeshNode(i + 1, slab.slabnodes(i).x, slab.slabnodes(i).y, 0))
        Next
        For i = 0 To Perimeter.Count - 1
            F.CapMeshResults(iST).perimeterNodes.Add(Perimeter(i).clone)
        Next

        F.CapMeshResults(iST).SlabQuads.Clear()
        For i = 0 To slab.slabElements.Count - 1
            Dim x1, y1, x2, y2, x3, y3, x4, y4 As Double
            ' Element node numbers are 1-based, while list positions start at 0, hence the -1.
            x1 = F.CapMeshResults(iST).SlabNodes(slab.slabElements(i).Node1 - 1).x : y1 = F.CapMeshResults(iST).SlabNodes(slab.slabElements(i).Node1 - 1).y
            x2 = F.CapMeshResults(iST).SlabNodes(slab.slabElements(i).node2 - 1).x : y2 = F.CapMeshResults(iST).SlabNodes(slab.slabElements(i).node2 - 1).y
            x3 = F.CapMeshResults(iST).SlabNodes(slab.slabElements(i).node3 - 1).x : y3 = F.CapMeshResults(iST).SlabNodes(slab.slabElements(i).node3 - 1).y
            x4 = F.CapMeshResults(iST).SlabNodes(slab.slabElements(i).node4 - 1).x : y4 = F.CapMeshResults(iST).SlabNodes(slab.slabElements(i).node4 - 1).y
            Dim N1, N2, N3, N4 As Integer
            N1 = slab.slabElements(i).Node1
            N2 = slab.slabElements(i).node2
            N3 = slab.slabElements(i).node3
            N4 = slab.slabElements(i).node4
            F.CapMeshResults(iST).SlabQuads.Add(New PlotterQuad(N1, x1, y1, N2, x2, y2, N3, x3, y3, N4, x4, y4))
        Next
    End Sub

    ''' <summary>
    ''' The results hold these lists by reference rather than as copies, so they see any later
    ''' changes, such as the tag shifts made by recordSoilTCL.
    ''' </summary>
    Public Sub AddSoilPostProcessing(ByRef soilmeshresults As List(Of MOD_PileCapResults.SoilmeshResults), ByVal iST As Integer)
        soilmeshresults(iST).soilNodes = soilNodes
        soilmeshresults(iST).soilbricks = soilbricks
    End Sub

    ''' <summary>
    ''' Colours the soil nodes by material. Every node starts at (0.8, 0.4, 0.2). When there is more
    ''' than one material tag, each brick scales its eight nodes by (max - tag + 1) / max, and a
    ''' node shared by several bricks keeps the darkest value.
    ''' </summary>
    Public Sub InputMOdifiedColors()
        'this is a somewhat complicated function concerning a renumbering of the node list at the current project, followed by the assignment of colors, using the global node lists .
        Dim index(soilNodes(soilNodes.Count - 1).id) As Integer
        Dim matmaterials As Integer
        colorenabler = False
        colorR.Clear()
        colorG.Clear()
        colorB.Clear()
        ' first put the nodes 
        For i As Integer = 0 To NODES.Count - 1
            index(soilNodes(i).id) = i
            colorR.Add(0.8)
            colorG.Add(0.4)
            colorB.Add(0.2)
        Next
        For i As Integer = 0 To soilbricks.Count - 1
            matmaterials = Math.Max(matmaterials, soilbricks(i).matTag)
        Next
        ' With at most one material tag, every node keeps the default colour and colorenabler
        ' stays False.
        If matmaterials <= 1 Then Return
        colorenabler = True
        For i As Integer = 0 To soilbricks.Count - 1
            Dim nodes As Integer() = {index(soilbricks(i).Node1), index(soilbricks(i).node2), index(soilbricks(i).node3), index(soilbricks(i).node4), index(soilbricks(i).node5), index(soilbricks(i).node6), index(soilbricks(i).node7), index(soilbricks(i).node8)}
            Dim nd As Integer
            For j As Integer = 0 To 7
                nd = nodes(j)
                ' Example: with a maximum tag of 4, a tag-4 brick gives a factor of 1/4 and R =
                ' 0.2, while a tag-1 brick gives a factor of 1 and leaves R at 0.8. Higher tags
                ' are therefore darker.
                If colorR(nd) > 0.8 * (matmaterials - soilbricks(i).matTag + 1) / matmaterials Then
                    colorR(nd) = 0.8 * (matmaterials - soilbricks(i).matTag + 1) / matmaterials
                    colorG(nd) = 0.4 * (matmaterials - soilbricks(i).matTag + 1) / matmaterials
                    colorB(nd) = 0.2 * (matmaterials - soilbricks(i).matTag + 1) / matmaterials
                End If
            Next
        Next
    End Sub
    Public Sub record(ByVal url, ByVal name)

    End Sub


End Class
