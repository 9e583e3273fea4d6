' Builds a shell-element model of a pile-cap slab and writes it as OpenSees Tcl commands to file
' number 1, which the caller must already have open. The mesh is either a regular grid through the
' pile coordinates (createSlab) or a perimeter meshed by gmsh.exe (createSlabArbitraryShape).
' Either way it fills slabnodes and slabElements. Loads, springs and optional raft soil springs
' are collected first; raft springs must be built while slab node ids still run 1..N. ModelTCL
' then shifts every id by the caller's offsets, and LoadTCL, MassTCL and the recorders use those
' shifted ids. calculateAreas supplies the tributary nodal areas shared by raft springs,
' self-weight, area loads and mass.
Imports System.IO
Imports MathNet.Numerics
Class PilegroupSlab
    ''' <summary>
    ''' lx and ly are the full side lengths of the rectangular slab, which createSlab centres on the
    ''' origin (edges at -lx/2 and +lx/2).
    ''' </summary>
    Public lx, ly, zc As Double
    Public Perimeter As New List(Of MeshNode)
    ''' <summary>
    ''' z is the node elevation for gmsh meshes; h enters mass as nodeArea*h*rho and weight as
    ''' nodeArea*h*g, while E and v go only into the section command.
    ''' </summary>
    Public x, y, z, h, E, v, g, rho As Double
    ''' <summary>
    ''' Stored rounded to 3 decimals. GMSHextractMeshInput pairs xpile(i) with ypile(i) as one pile
    ''' position, while createSlab uses each list only as a set of grid lines.
    ''' </summary>
    Public xpile As New List(Of Double), ypile As New List(Of Double) 'for symmetric slab values increase in +x,+y direction
    ''' <summary>
    ''' Indexed in step with xpile/ypile when RigidPerimeterConnection adds each pile's perimeter
    ''' segments to the gmsh input.
    ''' </summary>
    Public Pypiles As New List(Of PyPile)
    ''' <summary>
    ''' Node ids start at 1 in creation order and element corners refer to those ids; ModelTCL later
    ''' shifts both by the same offset.
    ''' </summary>
    Public slabnodes As New List(Of meshNodePY), slabElements As New List(Of ShellMit)
    ''' <summary>
    ''' When True, line loads and area-load outlines are not embedded in the gmsh mesh, and line
    ''' loads are written through recordLoadMeshless.
    ''' </summary>
    Public meshlessLoads As Boolean = False
    Public slabLineLoads As New List(Of SlabLineLoad), slabpointloadS As New List(Of SlabPointLoad), slabArealoadS As New List(Of SlabAreaLoad)
    ''' <summary>
    ''' With the default True, LoadTCL writes no self-weight loads.
    ''' </summary>
    Public IgnorePileCapWeight As Boolean = True, RigidPerimeterConnection As Boolean
    ''' <summary>
    ''' Set by both raft-building methods; raft nodes, springs and recorders are written only when
    ''' this is True and FEMslab is False.
    ''' </summary>
    Public pyraft As PYresponse, treatasraft As Boolean
    ''' <summary>
    ''' raftfixedNodes holds one fully fixed copy per slab node, and raftElements holds one
    ''' zero-length spring per slab node joining the node to its copy.
    ''' </summary>
    Public includeraftLatRes As Boolean, FEMslab As Boolean = False, raftfixedNodes As New List(Of meshNodePY), raftElements As New List(Of meshElement)
    ''' <summary>
    ''' FixNodeSpring is created in ModelTCL as a single fixed node at the origin that every slab
    ''' spring connects to.
    ''' </summary>
    Public Springs As New List(Of slabSpring), FixNodeSpring As meshNodePY
    Public includeEarthquakeExcitation As Boolean = False 'MOD20250107
    ''' <summary>
    ''' Acceleration factors that LoadTCL multiplies with each node's weight nodeArea*h*g when
    ''' includeEarthquakeExcitation is set.
    ''' </summary>
    Public ax, ay, az As Double
    Sub New()

    End Sub
    ''' <summary>
    ''' Parameters are late-bound, so xpile and ypile only need Count and indexing; each value is
    ''' rounded to 3 decimals, e.g. 1.23456 is stored as 1.235.
    ''' </summary>
    Sub New(ByVal h, ByVal E, ByVal v, ByVal LX, ByVal LY, ByVal xpile, ByVal ypile)
        Me.lx = LX
        Me.ly = LY
        Me.h = h
        Me.E = E
        Me.v = v
        For i = 0 To xpile.count - 1
            Me.xpile.Add(xpile(i))
            Me.xpile(Me.xpile.Count - 1) = Math.Round(Me.xpile(Me.xpile.Count - 1), 3)
        Next
        For i = 0 To ypile.count - 1
            Me.ypile.Add(ypile(i))
            Me.ypile(Me.ypile.count - 1) = Math.Round(Me.ypile(Me.ypile.Count - 1), 3)
        Next
    End Sub
    ''' <summary>
    ''' Pile lists are cleared and rebuilt with 3-decimal rounding, while perimeter and Pypiles are
    ''' stored as the objects passed in.
    ''' </summary>
    Public Sub modify(ByVal h, ByVal E, ByVal v, ByVal g, ByVal rho, ByVal perimeter, ByVal xpile, ByVal ypile, ByVal Pypiles, ByVal IgnorePileCapWeight, ByVal RigidPerimeterConnection)
        Me.lx = lx
        Me.ly = ly
        Me.h = h
        Me.E = E
        Me.v = v
        Me.g = g
        Me.rho = rho
        Me.Perimeter = perimeter
        Me.xpile.Clear()
        Me.ypile.Clear()
        For i = 0 To xpile.count - 1
            Me.xpile.Add(xpile(i))
            Me.xpile(Me.xpile.Count - 1) = Math.Round(Me.xpile(Me.xpile.Count - 1), 3)
        Next
        For i = 0 To ypile.count - 1
            Me.ypile.Add(ypile(i))
            Me.ypile(Me.ypile.Count - 1) = Math.Round(Me.ypile(Me.ypile.Count - 1), 3)
        Next
        Me.Pypiles = Pypiles
        Me.IgnorePileCapWeight = IgnorePileCapWeight
        Me.RigidPerimeterConnection = RigidPerimeterConnection

    End Sub
    ''' <summary>
    ''' isdyn routes the load to LoadTCLdyn instead of LoadTCL, where excid+1 becomes the
    ''' time-series tag of its pattern.
    ''' </summary>
    Public Sub addSlabLoad(ByVal forcetype, ByVal q1, ByVal q2, ByVal x1, ByVal y1, ByVal x2, ByVal y2, ByVal isdyn, ByVal excid)
        Me.slabLineLoads.Add(New SlabLineLoad(forcetype, q1, q2, x1, y1, x2, y2, isdyn, excid))
    End Sub
    Public Sub addSlabPointLoad(ByVal Px, ByVal Py, ByVal N, ByVal Mx, ByVal My, ByVal T, ByVal xc, ByVal yc, ByVal isdyn, ByVal excid)
        Me.slabpointloadS.Add(New SlabPointLoad(Px, Py, N, Mx, My, T, xc, yc, isdyn, excid))
    End Sub
    ''' <summary>
    ''' On gmsh meshes a node is forced at (xc, yc) so the spring has a node to attach to.
    ''' </summary>
    Public Sub addSlabSpring(ByVal Kx As Double, ByVal Ky As Double, ByVal Kz As Double, ByVal xc As Double, ByVal yc As Double)
        Me.Springs.Add(New slabSpring(Kx, Ky, Kz, xc, yc))
    End Sub
    ''' <summary>
    ''' Without a polygon the load is meant for the whole area through its fullarea flag.
    ''' </summary>
    Public Sub addSAreaLoad(ByVal q, ByVal fullarea)
        Me.slabArealoadS.Add(New SlabAreaLoad(q, fullarea))
    End Sub
    ''' <summary>
    ''' PTs is the load outline; unless meshlessLoads is set, its edges, including the closing edge
    ''' from last to first, become gmsh segments.
    ''' </summary>
    Public Sub addSAreaLoad(ByVal q As Object, ByVal fullarea As Object, ByVal PTs() As Dpoint)
        Me.slabArealoadS.Add(New SlabAreaLoad(q, fullarea, PTs))
    End Sub
    ''' <summary>
    ''' Fills P and U with Count+1 values: the curve reversed and negated, with displacements scaled
    ''' by ConvDX, then one extra point (0.0001, 100). For P={10,20}, y={0.01,0.02}:
    ''' P={-20,-10,0.0001}, U={-0.02*ConvDX,-0.01*ConvDX,100}.
    ''' </summary>
    Public Sub createSpringWithNoTension(ByRef P() As Double, ByRef U() As Double, ByVal pyraftComp As PYresponse)
        ' ReDim to Count gives indices 0..Count, leaving room for the appended last point.
        ReDim P(pyraftComp.P.Count)
        ReDim U(pyraftComp.P.Count)
        For i = 0 To pyraftComp.P.Count - 1
            P(i) = -pyraftComp.P(pyraftComp.P.Count - 1 - i)
            U(i) = -pyraftComp.y(pyraftComp.P.Count - 1 - i) * project3D.GeneralInfo.ConvDX
        Next
        P(pyraftComp.P.Count) = 0.0001
        U(pyraftComp.P.Count) = 100
    End Sub
    ''' <summary>
    ''' Must run after mesh creation and before ModelTCL, because raft element ends are written as
    ''' i+1 and i+N+1, assuming slab ids are still 1..N. Each node gets its area-scaled copy of
    ''' pyraftComp. klat is only read.
    ''' </summary>
    Public Sub addraftproperties(ByVal pyraftComp As PYresponse, ByVal F As Footing, ByRef klat As Double)
        Dim nodeAreas As List(Of Double), totarea As Double
        treatasraft = True
        includeraftLatRes = F.PileRaftLateralResMethod <> FooPileRaftResMethod.NoResist
        raftfixedNodes.Clear()
        For i = 0 To slabnodes.Count - 1
            ' Copy k gets id k+N, which is the Nodej of raft element k.
            raftfixedNodes.Add(slabnodes(i).copy)
            raftfixedNodes(i).id = i + slabnodes.Count + 1
        Next
        ' The sum of the nodal areas is the whole slab area, since every element passes a quarter
        ' of its area to each of its corners.
        nodeAreas = calculateAreas()
        For i = 0 To nodeAreas.Count - 1
            totarea += nodeAreas(i)
        Next
        raftElements.Clear()
        ' NoResist uses one material per node, tag i+1, so ModelTCL advances matid by N.
        If F.PileRaftLateralResMethod = FooPileRaftResMethod.NoResist Then
            For i = 0 To slabnodes.Count - 1
                raftElements.Add(New meshElement)
                raftElements(i).id = slabElements.Count + 1 + i
                raftElements(i).Nodei = i + 1
                raftElements(i).Nodej = i + slabnodes.Count + 1
                raftElements(i).matId = i + 1

                Dim PyRes As New PYresponse, Nyres As New PYresponse
                PyRes.P = New Double(pyraftComp.P.GetUpperBound(0)) {}
                PyRes.y = New Double(pyraftComp.y.GetUpperBound(0)) {}
                Nyres.P = New Double(pyraftComp.P.GetUpperBound(0)) {}
                Nyres.y = New Double(pyraftComp.y.GetUpperBound(0)) {}
                ' Pressure times tributary area gives nodal force; e.g. pressure 50 on a 0.5 node
                ' area gives 25 at the same displacement.
                For z = 0 To pyraftComp.P.GetUpperBound(0)
                    PyRes.P(z) = pyraftComp.P(z) * nodeAreas(i)
                    PyRes.y(z) = pyraftComp.y(z)
                Next
                For z = 0 To pyraftComp.P.GetUpperBound(0)
                    ' The second curve mirrors the first and scales both axes by -0.0001: P=50,
                    ' area 0.5, y=0.01 gives -0.0025 at -0.000001.
                    Nyres.P(z) = -0.0001 * pyraftComp.P(z) * nodeAreas(i)
                    Nyres.y(z) = -0.0001 * pyraftComp.y(z)
                Next
                ' Both curves go to the element with project3D.GeneralInfo.ConvDX as the
                ' displacement factor.
                CopyPYresponseAndMultY(PyRes, raftElements(i).PYresponsep, project3D.GeneralInfo.ConvDX)
                CopyPYresponseAndMultY(Nyres, raftElements(i).PYresponsen, project3D.GeneralInfo.ConvDX)

            Next
        ElseIf F.PileRaftLateralResMethod = FooPileRaftResMethod.IgnoreRadialFriction Then
            ' Lateral resistance is split between nodes by area share; since the shares sum to 1,
            ' the total lateral stiffness is klat*Math.Sqrt(4*totarea/3.14).
            For i = 0 To slabnodes.Count - 1
                raftElements.Add(New meshElement)
                raftElements(i).id = slabElements.Count + 1 + i
                raftElements(i).Nodei = i + 1
                raftElements(i).Nodej = i + slabnodes.Count + 1

                'Chanded Kx as -> Klat * Area /Sqrt(Area)
                '[Klat/m] * [Area m2] /sqrt(Area m2)
                raftElements(i).Klater = (klat * nodeAreas(i)) / totarea * Math.Sqrt(4 * totarea / 3.14)

                ' Three material tags per node, 3i+1..3i+3, match the 3*N advance of matid in
                ' ModelTCL.
                raftElements(i).matId = 3 * i + 1
                raftElements(i).matidLat1 = 3 * i + 2
                raftElements(i).matidLat2 = 3 * i + 3

                Dim PyRes As New PYresponse, Nyres As New PYresponse
                PyRes.P = New Double(pyraftComp.P.GetUpperBound(0)) {}
                PyRes.y = New Double(pyraftComp.y.GetUpperBound(0)) {}
                Nyres.P = New Double(pyraftComp.P.GetUpperBound(0)) {}
                Nyres.y = New Double(pyraftComp.y.GetUpperBound(0)) {}
                For z = 0 To pyraftComp.P.GetUpperBound(0)
                    PyRes.P(z) = pyraftComp.P(z) * nodeAreas(i)
                    PyRes.y(z) = pyraftComp.y(z)
                Next
                For z = 0 To pyraftComp.P.GetUpperBound(0)
                    Nyres.P(z) = -0.0001 * pyraftComp.P(z) * nodeAreas(i)
                    Nyres.y(z) = -0.0001 * pyraftComp.y(z)
                Next
                CopyPYresponseAndMultY(PyRes, raftElements(i).PYresponsep, project3D.GeneralInfo.ConvDX)
                CopyPYresponseAndMultY(Nyres, raftElements(i).PYresponsen, project3D.GeneralInfo.ConvDX)
            Next

        End If
    End Sub
    ''' <summary>
    ''' Same raft layout as addraftproperties, but each node's curve comes from
    ''' tempFTC.SetPQresponse at that node's x,y. Only one material tag per node is set, and
    ''' includeraftLatRes keeps whatever value it already had.
    ''' </summary>
    Public Sub addraftpropertiesFullPYanalysis(ByRef tempFTC As FootingSettlementCalculator, ByRef F As Footing, ByRef MySoils As List(Of Soil), ByRef Qfinal As Double, ByRef DQ As Double, ByRef DS As DesignSection, ByRef OptUseBearingLimit As Boolean, ByRef LoadMethod As Integer, ByVal qExpCorrectionMethod As Integer, ByRef MyN As Integer)
        Dim nodeAreas As List(Of Double), totarea As Double
        Dim limNo As Integer
        treatasraft = True
        raftfixedNodes.Clear()
        For i = 0 To slabnodes.Count - 1
            raftfixedNodes.Add(slabnodes(i).copy)
            raftfixedNodes(i).id = i + slabnodes.Count + 1
        Next
        nodeAreas = calculateAreas()
        raftElements.Clear()
        limNo = 5 'setting of how many nodes to skip
        For i = 0 To slabnodes.Count - 1
            'Find pressure anf displacement relation for specific location based on PileSlabResMethod
            Dim PyRes As PYresponse
            ' Each call runs a settlement calculation for one node, so the cost grows with the
            ' node count.
            PyRes = tempFTC.SetPQresponse(F, MyN, slabnodes(i).x, slabnodes(i).y, MySoils, Qfinal, DQ, DS, True, LoadMethod, qExpCorrectionMethod, limNo)

            raftElements.Add(New meshElement)
            raftElements(i).id = slabElements.Count + 1 + i
            raftElements(i).Nodei = i + 1
            raftElements(i).Nodej = i + slabnodes.Count + 1
            raftElements(i).matId = i + 1

            Dim PyEleResp As New PYresponse, Nyres As New PYresponse
            PyEleResp.P = New Double(PyRes.P.GetUpperBound(0)) {}
            PyEleResp.y = New Double(PyRes.y.GetUpperBound(0)) {}
            Nyres.P = New Double(PyRes.P.GetUpperBound(0)) {}
            Nyres.y = New Double(PyRes.y.GetUpperBound(0)) {}
            For z = 0 To PyRes.P.GetUpperBound(0)
                ' The node's pressure curve is turned into a force curve with its own tributary
                ' area, exactly as in addraftproperties.
                PyEleResp.P(z) = PyRes.P(z) * nodeAreas(i)
                PyEleResp.y(z) = PyRes.y(z)
            Next
            For z = 0 To PyRes.P.GetUpperBound(0)
                Nyres.P(z) = -0.0001 * PyRes.P(z) * nodeAreas(i)
                Nyres.y(z) = -0.0001 * PyRes.y(z)
            Next
            CopyPYresponseAndMultY(PyEleResp, raftElements(i).PYresponsep, project3D.GeneralInfo.ConvDX)
            CopyPYresponseAndMultY(Nyres, raftElements(i).PYresponsen, project3D.GeneralInfo.ConvDX)

        Next


    End Sub

    ''' <summary>
    ''' Returns one tributary area per slab node. Each quad's area comes from the shoelace sum over
    ''' its four corners and a quarter goes to each corner. For the counterclockwise unit square
    ''' (0,0),(1,0),(1,1),(0,1) only the third term is nonzero, so the area is 1 and each corner
    ''' gets 0.25; clockwise corners would give negative shares.
    ''' </summary>
    Public Function calculateAreas()
        Dim x1, x2, x3, x4, y1, y2, y3, y4, vel As Double
        ' Ids are mapped to list indices by subtracting the first node's id, so the ids must be
        ' consecutive and follow list order, before or after the ModelTCL shift.
        Dim startnod As Integer = slabnodes(0).id - 1
        Dim nodeAreas As New List(Of Double)
        For i = 0 To slabnodes.Count - 1
            nodeAreas.Add(0)
        Next

        For i = 0 To slabElements.Count - 1
            x1 = slabnodes(slabElements(i).Node1 - 1 - startnod).x
            x2 = slabnodes(slabElements(i).node2 - 1 - startnod).x
            x3 = slabnodes(slabElements(i).node3 - 1 - startnod).x
            x4 = slabnodes(slabElements(i).node4 - 1 - startnod).x
            y1 = slabnodes(slabElements(i).Node1 - 1 - startnod).y
            y2 = slabnodes(slabElements(i).node2 - 1 - startnod).y
            y3 = slabnodes(slabElements(i).node3 - 1 - startnod).y
            y4 = slabnodes(slabElements(i).node4 - 1 - startnod).y

            vel = (x1 - x2) * (y1 + y2) / 2 + (x2 - x3) * (y2 + y3) / 2 + (x3 - x4) * (y3 + y4) / 2 +
                 (x4 - x1) * (y4 + y1) / 2
            nodeAreas(slabElements(i).Node1 - 1 - startnod) += vel / 4
            nodeAreas(slabElements(i).node2 - 1 - startnod) += vel / 4
            nodeAreas(slabElements(i).node3 - 1 - startnod) += vel / 4
            nodeAreas(slabElements(i).node4 - 1 - startnod) += vel / 4

        Next

        calculateAreas = nodeAreas
    End Function
    ''' <summary>
    ''' Same tributary-area split, but only over elements whose corner-average centroid lies inside
    ''' area load ind; nodes of other elements keep 0. ind is only read.
    ''' </summary>
    Public Function calculateAreasInRegion(ByRef ind As Integer)
        Dim x1, x2, x3, x4, y1, y2, y3, y4, vel As Double
        Dim startnod As Integer = slabnodes(0).id - 1
        Dim nodeAreas As New List(Of Double)
        For i = 0 To slabnodes.Count - 1
            nodeAreas.Add(0)
        Next

        For i = 0 To slabElements.Count - 1
            x1 = slabnodes(slabElements(i).Node1 - 1 - startnod).x
            x2 = slabnodes(slabElements(i).node2 - 1 - startnod).x
            x3 = slabnodes(slabElements(i).node3 - 1 - startnod).x
            x4 = slabnodes(slabElements(i).node4 - 1 - startnod).x
            y1 = slabnodes(slabElements(i).Node1 - 1 - startnod).y
            y2 = slabnodes(slabElements(i).node2 - 1 - startnod).y
            y3 = slabnodes(slabElements(i).node3 - 1 - startnod).y
            y4 = slabnodes(slabElements(i).node4 - 1 - startnod).y

            If slabArealoadS(ind).isInArea((x1 + x2 + x3 + x4) / 4, (y1 + y2 + y3 + y4) / 4) = True Then

                vel = (x1 - x2) * (y1 + y2) / 2 + (x2 - x3) * (y2 + y3) / 2 + (x3 - x4) * (y3 + y4) / 2 +
                     (x4 - x1) * (y4 + y1) / 2
                nodeAreas(slabElements(i).Node1 - 1 - startnod) += vel / 4
                nodeAreas(slabElements(i).node2 - 1 - startnod) += vel / 4
                nodeAreas(slabElements(i).node3 - 1 - startnod) += vel / 4
                nodeAreas(slabElements(i).node4 - 1 - startnod) += vel / 4
            End If

        Next

        calculateAreasInRegion = nodeAreas
    End Function
    ''' <summary>
    ''' Grid lines in each direction are the two slab edges plus every distinct pile coordinate,
    ''' sorted, with a midpoint added in every gap, so each bay has two elements. lx=4, xpile {-1,1}
    ''' gives lines {-2,-1,1,2} and nodes {-2,-1.5,-1,0,1,1.5,2}.
    ''' </summary>
    Public Sub createSlab()
        Dim meshid As Integer = 1, nodid As Integer = 1
        Dim xvel, yvel As New List(Of Double)
        xvel.Add(-lx / 2) : yvel.Add(-ly / 2)
        For k = 0 To Me.xpile.Count - 1
            addInList(Me.xpile(k), xvel)
        Next
        For k = 0 To Me.ypile.Count - 1
            addInList(Me.ypile(k), yvel)
        Next
        xvel.Add(lx / 2) : yvel.Add(ly / 2)
        SortDimension(xvel) : SortDimension(yvel)


        'Create node and and mesh locations
        Dim xn, yn As New List(Of Double)
        For k = 0 To xvel.Count - 2
            xn.Add(xvel(k)) : xn.Add((xvel(k) + xvel((k + 1))) / 2)
        Next
        xn.Add(xvel(xvel.Count - 1))
        For k = 0 To yvel.Count - 2
            yn.Add(yvel(k)) : yn.Add((yvel(k) + yvel((k + 1))) / 2)
        Next
        yn.Add(yvel(yvel.Count - 1))

        'Create slab nodes
        For i = 0 To yn.Count - 1
            For j = 0 To xn.Count - 1
                Dim node As New meshNodePY
                With node
                    .id = nodid
                    .x = xn(j)
                    .y = yn(i)
                    .z = 0
                    slabnodes.Add(node)
                    nodid += 1
                End With
            Next
        Next

        'Create slab elements
        Dim deltanod As Integer = xn.Count
        ' Corners are listed counterclockwise, which keeps the calculateAreas shares positive;
        ' with 7 nodes per row, the first element uses 1, 2, 9, 8.
        For k = 0 To yn.Count - 2
            For j = 0 To xn.Count - 2
                slabElements.Add(New ShellMit(meshid, k * deltanod + j + 1, k * deltanod + j + 2, (k + 1) * deltanod + j + 2, (k + 1) * deltanod + j + 1, 1))
                meshid += 1
            Next
        Next

    End Sub
    ''' <summary>
    ''' Writes MeshInput.geo, runs gmsh until a quad-only mesh is produced, reads MeshOutput.msh
    ''' back, and then copies points and quads. Each quad's corner numbers are used as node ids as
    ''' they stand, so they must count meshpoints from 1 in list order.
    ''' </summary>
    Public Sub createSlabArbitraryShape(ByVal meshdir, ByVal ispushover)
        Dim mesh As meshGMSH, meshid As Integer = 1, nodid As Integer = 1
        mesh = GMSHextractMeshInput(meshdir, ispushover)
        GMSHgenerateMesh(mesh, meshdir)
        mesh.readAndAdjustOutput(meshdir)

        'Create slab nodes
        For i = 0 To mesh.meshpoints.Count - 1
            Dim node As New meshNodePY
            With node
                .id = nodid
                .x = mesh.meshpoints(i).x
                .y = mesh.meshpoints(i).y
                .z = z
                slabnodes.Add(node)
                nodid += 1
            End With
        Next
        'Create slab elements
        For k = 0 To mesh.meshQuads.Count - 1
            slabElements.Add(New ShellMit(meshid, mesh.meshQuads(k).node1, mesh.meshQuads(k).node2, mesh.meshQuads(k).node3, mesh.meshQuads(k).node4, 1))
            ' Shape functions are computed from the node list right away, so the nodes must all
            ' exist before any element is added.
            slabElements.Last.getShapefunctions(slabnodes)
            meshid += 1
        Next

    End Sub
    ''' <summary>
    ''' Builds the gmsh geometry. Fixed nodes go at piles, springs, point loads and, for pushover,
    ''' the origin; segments go along rigid pile perimeters, line loads and area-load outlines. The
    ''' result is written to MeshInput.geo. The target size d is the shorter side over 15, or a
    ''' quarter of the shorter side for shapes more than 8 times as long as they are wide.
    ''' </summary>
    Public Function GMSHextractMeshInput(ByRef meshDir As String, ByRef Pushover As Boolean)
        Dim meshGeoFile As String = meshDir + "\MeshInput.geo"
        Dim xmin, ymin, xmax, ymax, dx, dy, d As Double, mesh As meshGMSH, slsr As Integer

        ' The min/max values start at zero, so the box always contains the origin.
        For slsr = 0 To Perimeter.Count - 1
            xmin = Math.Min(xmin, Perimeter(slsr).x)
            xmax = Math.Max(xmax, Perimeter(slsr).x)
            ymin = Math.Min(ymin, Perimeter(slsr).y)
            ymax = Math.Max(ymax, Perimeter(slsr).y)
        Next
        dx = Math.Max(xmax - xmin, ymax - ymin)
        dy = Math.Min(xmax - xmin, ymax - ymin)
        d = Math.Min(xmax - xmin, ymax - ymin) / 15
        ' Example: a 40 by 4 footprint gives d=4/15≈0.27, but since 4*8<40, d becomes max(0.27,
        ' 1)=1.
        If dy * 8 < dx Then
            d = Math.Max(d, dy / 4)
        End If

        '>>>>PyPiles with rigid perimetr connection>>>>>
        Dim pid As Integer
        ' The mesh domain box extends half the footprint span beyond each side.
        mesh = New meshGMSH(xmin - 0.5 * (xmax - xmin), ymin - 0.5 * (ymax - ymin), xmax + 0.5 * (xmax - xmin), ymax + 0.5 * (ymax - ymin), d, d, Perimeter)
        Using writer As New StreamWriter(meshGeoFile)
            For slsr = 0 To xpile.count - 1
                Dim pointcount1 As Integer = mesh.points.Count
                ' A point is new only if the point count grew; only then is it registered as a
                ' sole node, so it is not registered twice.
                pid = mesh.CheckIfExistingElseNewPoint(xpile(slsr), ypile(slsr), d, True)
                If pointcount1 < mesh.points.Count Then
                    mesh.addSoleNode(pid)
                End If
            Next
            If RigidPerimeterConnection Then
                'Add perimeter segments
                For slsr = 0 To Pypiles.Count - 1
                    ' Perimeter segment coordinates are offsets from the pile centre, so the pile
                    ' position is added to both ends.
                    Dim PYperimetersegments As List(Of meshNodePY) = Pypiles(slsr).getPerimeterSegments
                    For z = 0 To PYperimetersegments.Count - 2
                        Dim n1 As Integer = mesh.CheckIfExistingElseNewPoint(xpile(slsr) + PYperimetersegments(z).x, ypile(slsr) + PYperimetersegments(z).y, d, True)
                        Dim n2 As Integer = mesh.CheckIfExistingElseNewPoint(xpile(slsr) + PYperimetersegments(z + 1).x, ypile(slsr) + PYperimetersegments(z + 1).y, d, True)
                        mesh.addsegment(New MeshSegment(mesh.points(n1), mesh.points(n2)))
                    Next
                Next
            End If

            For slsr = 0 To Springs.Count - 1
                Dim pointcount1 As Integer = mesh.points.Count
                pid = mesh.CheckIfExistingElseNewPoint(Springs(slsr).xc, Springs(slsr).yc, d, True)
                If pointcount1 < mesh.points.Count Then
                    mesh.addSoleNode(pid)
                End If
            Next

            For slsr = 0 To slabpointloadS.Count - 1
                Dim pointcount1 As Integer = mesh.points.Count
                pid = mesh.CheckIfExistingElseNewPoint(slabpointloadS(slsr).xc, slabpointloadS(slsr).yc, d, True)
                If pointcount1 < mesh.points.Count Then
                    mesh.addSoleNode(pid)
                End If
            Next
            If meshlessLoads = False Then
                For i = 0 To slabLineLoads.Count - 1
                    Dim n1 As Integer = mesh.CheckIfExistingElseNewPoint(slabLineLoads(i).x1, slabLineLoads(i).y1, d, True)
                    Dim n2 As Integer = mesh.CheckIfExistingElseNewPoint(slabLineLoads(i).x2, slabLineLoads(i).y2, d, True)
                    mesh.addsegment(New MeshSegment(mesh.points(n1), mesh.points(n2)))
                Next
                For k = 0 To slabArealoadS.Count - 1
                    If slabArealoadS(k).applyOnWholeArea = False Then
                        Dim n1, n2 As Integer, slsr1 As Integer
                        slsr1 = slabArealoadS(k).PT.GetUpperBound(0)
                        For z = 0 To slabArealoadS(k).PT.GetUpperBound(0) - 1
                            n1 = mesh.CheckIfExistingElseNewPoint(slabArealoadS(k).PT(z).X, slabArealoadS(k).PT(z).Y, d, True)
                            n2 = mesh.CheckIfExistingElseNewPoint(slabArealoadS(k).PT(z + 1).X, slabArealoadS(k).PT(z + 1).Y, d, True)
                            mesh.addsegment(New MeshSegment(mesh.points(n1), mesh.points(n2)))
                        Next
                        ' Closing edge from the last outline point back to the first, so the
                        ' outline forms a closed loop.
                        n1 = mesh.CheckIfExistingElseNewPoint(slabArealoadS(k).PT(slsr1).X, slabArealoadS(k).PT(slsr1).Y, d, True)
                        n2 = mesh.CheckIfExistingElseNewPoint(slabArealoadS(k).PT(0).X, slabArealoadS(k).PT(0).Y, d, True)

                        mesh.addsegment(New MeshSegment(mesh.points(n1), mesh.points(n2)))
                    End If
                Next
                If Pushover Then
                    Dim pointcount1 As Integer = mesh.points.Count
                    pid = mesh.CheckIfExistingElseNewPoint(0, 0, d, True)
                    If pointcount1 < mesh.points.Count Then
                        mesh.addSoleNode(pid)
                    End If
                End If
            End If

            ' Degenerate entities are removed and sole nodes adjusted before output, after all
            ' points and segments have been added.
            mesh.EliminateDegenerates()
            mesh.adjustSoleNodes()

            mesh.outMesh(writer)
        End Using
        GMSHextractMeshInput = mesh
    End Function
    ''' <summary>
    ''' Tries gmsh up to 20 times. If gmsh fails, the geometry is rewritten with sizes scaled by
    ''' 0.8; if the mesh still has triangles, by 0.95. A failure on pass 10, or triangles on pass
    ''' 20, shows a message and returns.
    ''' </summary>
    Public Sub GMSHgenerateMesh(ByRef mesh As meshGMSH, ByRef meshDir As String)
        Dim i, ExitCode As Integer
        For i = 1 To 20
            ExitCode = rungmsh(meshDir)
            If ExitCode = 0 AndAlso CheckIfTriangle(meshDir) = False Then Exit For

            If ExitCode <> 0 Then
                Dim meshGeoFile As String = meshDir + "\MeshInput.geo"
                If i = 10 Then MsgBox("mesh failed to run") : Exit Sub
                Using writer As New StreamWriter(meshGeoFile)
                    mesh.outMeshFinerMesh(writer, 0.8)
                End Using
            ElseIf CheckIfTriangle(meshDir) Then
                Dim meshGeoFile As String = meshDir + "\MeshInput.geo"
                If i = 20 Then MsgBox("mesh failed to run") : Exit Sub
                Using writer As New StreamWriter(meshGeoFile)
                    mesh.outMeshFinerMesh(writer, 0.95)
                End Using
            End If
        Next
    End Sub
    ''' <summary>
    ''' Collects the ids of active segments with both ends on one perimeter edge, including the
    ''' closing edge from last to first, into one edge field sized by lmesh and lsoil.
    ''' </summary>
    Public Sub addMeshField(ByVal mesh As meshGMSH, ByVal lmesh As Double, ByVal lsoil As Double)
        Dim ids As New List(Of Integer), lseg As Integer
        For slsr = 0 To Perimeter.Count - 2
            For lseg = 0 To mesh.segments.Count - 1
                If mesh.segments(lseg).Active = True AndAlso mesh.NodeInSegment(mesh.segments(lseg).n1.x, mesh.segments(lseg).n1.y, Perimeter(slsr).x, Perimeter(slsr).y, Perimeter(slsr + 1).x, Perimeter(slsr + 1).y) = True AndAlso mesh.NodeInSegment(mesh.segments(lseg).n2.x, mesh.segments(lseg).n2.y, Perimeter(slsr).x, Perimeter(slsr).y, Perimeter(slsr + 1).x, Perimeter(slsr + 1).y) = True Then
                    ids.Add(mesh.segments(lseg).id)
                End If
            Next
        Next

        For lseg = 0 To mesh.segments.Count - 1
            If mesh.segments(lseg).Active = True AndAlso mesh.NodeInSegment(mesh.segments(lseg).n1.x, mesh.segments(lseg).n1.y, Perimeter.Last.x, Perimeter.Last.y, Perimeter(0).x, Perimeter(0).y) = True AndAlso mesh.NodeInSegment(mesh.segments(lseg).n2.x, mesh.segments(lseg).n2.y, Perimeter.Last.x, Perimeter.Last.y, Perimeter(0).x, Perimeter(0).y) = True Then
                ids.Add(mesh.segments(lseg).id)
            End If
        Next

        mesh.meshEdgeFields.Add(New MeshFieldedge(mesh.meshEdgeFields.Count + 1, ids, lmesh, lsoil, lmesh, lsoil))

    End Sub
    ''' <summary>
    ''' Runs gmsh.exe from meshDir to mesh MeshInput.geo in 2D into MeshOutput.msh, blocks until it
    ''' exits and returns the exit code.
    ''' </summary>
    Public Function rungmsh(ByRef meshDir As String)
        Dim myProcess As Process = System.Diagnostics.Process.Start(New ProcessStartInfo With {.FileName = meshDir + "\gmsh.exe", .Arguments = "MeshInput.geo -2 -o MeshOutput.msh -2", .WorkingDirectory = meshDir, .WindowStyle = ProcessWindowStyle.Normal})
        myProcess.WaitForExit()
        rungmsh = myProcess.ExitCode
        myProcess.Dispose()
    End Function
    ''' <summary>
    ''' Reads MeshOutput.msh. After the $Elements line, the first line with 8 or 9 tokens decides:
    ''' element type 2 (gmsh triangle) gives True and type 3 (quad) gives False. If no such line is
    ''' found, it returns False.
    ''' </summary>
    Public Function CheckIfTriangle(ByVal meshdir)
        Dim Istriangle As Boolean = False
        Dim meshoutput_file As String
        meshoutput_file = meshdir + "\MeshOutput.msh"
        Dim sr As StreamReader = New StreamReader(meshoutput_file)
        Dim inEle As Boolean = True, strArr() As String
        Do While sr.EndOfStream <> True
            strArr = sr.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If inEle = True And strArr.GetUpperBound(0) = 3 Then
            ElseIf inEle = False And (strArr.GetUpperBound(0) = 7 Or strArr.GetUpperBound(0) = 8) Then
                If strArr(1) = 2 Then
                    Istriangle = True : Exit Do
                ElseIf strArr(1) = 3 Then
                    Istriangle = False : Exit Do
                End If
            End If
            ' The flag is cleared only after this header line, so element-type checks apply only
            ' to lines after it.
            If strArr(0) = "$Elements" Then inEle = False
        Loop
        sr.Close()
        CheckIfTriangle = Istriangle
    End Function
    ''' <summary>
    ''' Sorts the list ascending in place: values and their positions are sorted together, then the
    ''' list is refilled from a saved copy in sorted index order.
    ''' </summary>
    Public Sub SortDimension(ByVal value)
        Dim id(value.Count - 1) As Double, index(value.count - 1) As Integer, loc As New List(Of Double), i As Integer, k As Integer
        For i = 0 To value.Count - 1
            id(i) = value(i)
            index(i) = i
        Next
        qsort(id, index, 0, value.count - 1)

        For i = 0 To value.Count - 1
            loc.Add(value(i))
        Next

        value.Clear()
        For i = 0 To loc.Count - 1
            k = index(i)
            value.add(loc(k))
        Next
    End Sub
    ''' <summary>
    ''' Recursive quicksort on a, with id moved in step so the original positions of the sorted
    ''' values are kept.
    ''' </summary>
    Public Sub qsort(ByRef a() As Double, ByRef id() As Integer, ByVal l As Integer, ByVal r As Integer)
        If (r > l) Then
            Dim i As Integer = partition(a, id, l, r)
            qsort(a, id, l, (i - 1))
            qsort(a, id, (i + 1), r)
        End If
    End Sub
    ''' <summary>
    ''' Uses a(r) as pivot, moves smaller values left of i and places the pivot at i, which is
    ''' returned; values equal to the pivot stay on its right.
    ''' </summary>
    Public Function partition(ByRef a() As Double, ByRef id() As Integer, ByVal l As Integer, ByVal r As Integer)
        Dim i As Integer = l, j As Integer, v As Double = a(r), t As Double, idt As Integer, idv As Integer = id(r)
        For j = l To r - 1
            If a(j) < v Then
                t = a(j)
                a(j) = a(i)
                a(i) = t
                idt = id(j)
                id(j) = id(i)
                id(i) = idt
                i += 1
            End If

        Next
        a(r) = a(i)
        a(i) = v
        id(r) = id(i)
        id(i) = idv
        partition = i
    End Function
    ''' <summary>
    ''' Values equal to 7 decimals count as duplicates, so 1.00000001 is not added beside 1.
    ''' </summary>
    Public Sub addInList(ByVal v, ByVal vlist)
        Dim i As Integer
        For i = 0 To vlist.count - 1
            If Math.Round(vlist(i), 7) = Math.Round(v, 7) Then Exit Sub
        Next
        vlist.Add(v)
    End Sub

    ''' <summary>
    ''' Shifts ids in place by the caller's counters, so it must run once per model. After the slab,
    ''' nodeid has grown by N; raft copies then take ids offset+N+1..offset+2N and raft elements
    ''' follow the slab elements. matid grows by N, or 3N with lateral resistance. The spring node
    ''' takes the next node id.
    ''' </summary>
    Public Sub ModelTCL(ByRef matid, ByRef eleid, ByRef nodeid, ByRef sectionid)
        Dim i As Integer

        PrintLine(1, "section ElasticMembranePlateSection " + CStr(sectionid + 1) + " " + CStr(E) + " " + CStr(v) + " " + CStr(h))
        For i = 0 To slabnodes.Count - 1
            ' Each node is shifted before it is recorded, so the Tcl output uses the final ids.
            slabnodes(i).id += nodeid
            slabnodes(i).recordNode3D()
        Next
        For i = 0 To slabElements.Count - 1
            slabElements(i).eletag += eleid
            slabElements(i).matTag = sectionid + 1
            slabElements(i).Node1 += nodeid
            slabElements(i).node2 += nodeid
            slabElements(i).node3 += nodeid
            slabElements(i).node4 += nodeid
            slabElements(i).record()
        Next
        ' Mass is written right after the slab nodes, using calculateAreas, which still works
        ' after the shift.
        MassTCL()
        sectionid += 1
        eleid += slabElements.Count
        nodeid += slabnodes.Count
        If treatasraft And FEMslab = False Then
            For i = 0 To raftfixedNodes.Count - 1
                ' Raft copies held N+i+1 and nodeid now includes N, so the copy id becomes
                ' offset+N+i+1.
                raftfixedNodes(i).id = raftfixedNodes(i).id + nodeid - slabnodes.Count
                raftfixedNodes(i).recordNode3D()
            Next
            For i = 0 To raftfixedNodes.Count - 1
                raftfixedNodes(i).recordfixity3D(1, 1, 1, 1, 1, 1)
            Next
            For i = 0 To slabnodes.Count - 1
                raftElements(i).matId += matid
                raftElements(i).recordUniaxialMaterials()
                If includeraftLatRes = True Then
                    raftElements(i).matidLat1 += matid
                    raftElements(i).matidLat2 += matid
                    raftElements(i).recordLateral()
                End If
            Next
            For i = 0 To slabnodes.Count - 1
                ' Element ends and ids are shifted by the same offsets as the slab, so Nodei is
                ' slab node i and Nodej is its fixed copy.
                raftElements(i).id = raftElements(i).id + eleid - slabElements.Count
                raftElements(i).Nodei = raftElements(i).Nodei + nodeid - slabnodes.Count
                raftElements(i).Nodej = raftElements(i).Nodej + nodeid - slabnodes.Count
                If includeraftLatRes = True Then
                    raftElements(i).recordZeroElement123(raftElements(i).matidLat1, raftElements(i).matidLat2, raftElements(i).matId)
                Else
                    raftElements(i).recordZeroElement(raftElements(i).matId, 3, 0, 0)
                End If

            Next
            eleid += slabnodes.Count : nodeid += slabnodes.Count
            If includeraftLatRes = True Then
                matid += 3 * slabnodes.Count
            Else
                matid += slabnodes.Count
            End If
        End If
        If Springs.Count > 0 Then
            PrintLine(1, "#Additional spring elements")
            ' A single fixed node at the origin serves as the ground end for every spring.
            FixNodeSpring = New meshNodePY(nodeid + 1, 0, 0, 0)
            nodeid += 1
            FixNodeSpring.recordNode3D()
            FixNodeSpring.recordfixity3D(1, 1, 1, 1, 1, 1)
            For i = 0 To Springs.Count - 1
                Springs(i).record(slabnodes, eleid, matid, FixNodeSpring.id)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes static loads only: line and point loads through their own writers, then self-weight
    ''' and area loads per node. Area loads are -nodeArea*qz, using the full area or the in-region
    ''' area for nodes inside the polygon. For example, node area 0.25 with qz 10 gives -2.5.
    ''' </summary>
    Public Sub LoadTCL()
        Dim i As Integer
        For i = 0 To slabLineLoads.Count - 1
            If slabLineLoads(i).isdynamic = False Then
                If meshlessLoads = True Then
                    slabLineLoads(i).recordLoadMeshless(slabnodes, slabElements)
                Else
                    slabLineLoads(i).recordLoad(slabnodes)
                End If
            End If
        Next
        For i = 0 To slabpointloadS.Count - 1
            If slabpointloadS(i).isdynamic = False Then
                slabpointloadS(i).recordLoad(slabnodes)
            End If
        Next
        Dim nodeAreas As List(Of Double) = calculateAreas()
        If IgnorePileCapWeight = False Then
            For i = 0 To slabnodes.Count - 1
                ' Self-weight per node is -nodeArea*h*g in the third direction.
                PrintLine(1, "load " + CStr(slabnodes(i).id) + " " + CStr(0) + " " + CStr(0) + " " + CStr(-nodeAreas(i) * h * g) + " " + CStr(0) + " " + CStr(0) + " " + CStr(0))
            Next
        End If
        Dim zz As Integer
        'slabArealoadS
        For zz = 0 To slabArealoadS.Count - 1
            Dim nodeAreasInRegion As List(Of Double) = calculateAreasInRegion(zz)
            For i = 0 To slabnodes.Count - 1
                If slabArealoadS(zz).applyOnWholeArea Then
                    PrintLine(1, "load " + CStr(slabnodes(i).id) + " " + CStr(0) + " " + CStr(0) + " " + CStr(-nodeAreas(i) * slabArealoadS(zz).qz) + " " + CStr(0) + " " + CStr(0) + " " + CStr(0))
                ElseIf slabArealoadS(zz).isInArea(slabnodes(i).x, slabnodes(i).y) Then
                    PrintLine(1, "load " + CStr(slabnodes(i).id) + " " + CStr(0) + " " + CStr(0) + " " + CStr(-nodeAreasInRegion(i) * slabArealoadS(zz).qz) + " " + CStr(0) + " " + CStr(0) + " " + CStr(0))
                End If
            Next
        Next
        ' Inertia loads are nodal weight nodeArea*h*g times ax, ay and az, written with positive
        ' sign.
        If includeEarthquakeExcitation Then 'MOD20250107
            For i = 0 To slabnodes.Count - 1
                PrintLine(1, "load " + CStr(slabnodes(i).id) + " " + CStr(nodeAreas(i) * h * g * ax) + " " + CStr(nodeAreas(i) * h * g * ay) + " " + CStr(nodeAreas(i) * h * g * az) + " 0 0 0")
            Next
        End If
    End Sub
    ''' <summary>
    ''' Each node gets translational mass nodeArea*h*rho in all three directions and none in
    ''' rotation; area 0.25, h 0.5, rho 2.5 gives 0.3125.
    ''' </summary>
    Public Sub MassTCL()
        Dim i As Integer
        Dim nodeAreas As List(Of Double) = calculateAreas()
        For i = 0 To slabnodes.Count - 1
            PrintLine(1, "mass " + CStr(slabnodes(i).id) + " " + CStr(nodeAreas(i) * h * rho) + " " + CStr(nodeAreas(i) * h * rho) + " " + CStr(nodeAreas(i) * h * rho) + " " + CStr(0) + " " + CStr(0) + " " + CStr(0))
        Next
    End Sub

    ''' <summary>
    ''' Each dynamic point and line load gets its own Plain pattern, with tags counting up from
    ''' loadpatternid (ByVal, so the count stays local) and time series excitationid+1.
    ''' </summary>
    Public Sub LoadTCLdyn(ByVal loadpatternid)
        Dim i As Integer
        For i = 0 To slabpointloadS.Count - 1
            If slabpointloadS(i).isdynamic = True Then
                PrintLine(1, "pattern Plain " + CStr(loadpatternid) + " " + CStr(slabpointloadS(i).excitationid + 1) + " {")
                slabpointloadS(i).recordLoad(slabnodes)
                PrintLine(1, "}")
                loadpatternid += 1
            End If
        Next
        For i = 0 To slabLineLoads.Count - 1
            If slabLineLoads(i).isdynamic = True Then
                PrintLine(1, "pattern Plain " + CStr(loadpatternid) + " " + CStr(slabLineLoads(i).excitationid + 1) + " {")
                If meshlessLoads = True Then
                    slabLineLoads(i).recordLoadMeshless(slabnodes, slabElements)
                Else
                    slabLineLoads(i).recordLoad(slabnodes)
                End If
                PrintLine(1, "}")
                loadpatternid += 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' The Tcl loops run over contiguous id ranges from first to last node and element, so ids must
    ''' be consecutive, as ModelTCL keeps them.
    ''' </summary>
    Public Sub RecordTCL(Optional foundationID As String = "")
        Dim i As Integer

        PrintLine(1, "set Disp  [ open " + Chr(34) + "dispSlab" + foundationID + ".txt" + Chr(34) + " w+]")
        PrintLine(1, "for {set i " + CStr(slabnodes(0).id) + "} {$i < " + CStr(slabnodes(slabnodes.Count - 1).id + 1) + "} {incr i} {")
        PrintLine(1, "puts $Disp [nodeDisp $i]")
        PrintLine(1, "}")
        PrintLine(1, "close $Disp")

        PrintLine(1, "set stressSlab  [ open " + Chr(34) + "stressSlab" + foundationID + ".txt" + Chr(34) + " w+]")
        PrintLine(1, "for {set i " + CStr(slabElements(0).eletag) + "} {$i < " + CStr(slabElements(slabElements.Count - 1).eletag + 1) + "} {incr i} {")
        PrintLine(1, "puts $stressSlab [eleResponse $i  stresses]")
        PrintLine(1, "}")
        PrintLine(1, "close $stressSlab")
        If treatasraft And FEMslab = False Then
            PrintLine(1, "set stressSlabraft  [ open " + Chr(34) + "raftstressSlab" + foundationID + ".txt" + Chr(34) + " w+]")
            PrintLine(1, "for {set i " + CStr(raftElements(0).id) + "} {$i < " + CStr(raftElements(raftElements.Count - 1).id + 1) + "} {incr i} {")
            PrintLine(1, "puts $stressSlabraft [eleResponse $i  localForces]")
            PrintLine(1, "}")
            PrintLine(1, "close $stressSlabraft")
        End If

        ' Spring forces are listed by each spring's ELid, which is set when the spring is
        ' recorded; this file name does not take foundationID.
        PrintLine(1, "set stressCapsprings  [ open " + Chr(34) + "stressCapsprings.txt" + Chr(34) + " w+]")
        For i = 0 To Springs.Count - 1
            PrintLine(1, "puts $stressCapsprings [eleResponse " + CStr(Springs(i).ELid) + "  localForces]")
        Next
        PrintLine(1, "close $stressCapsprings")
    End Sub
    ''' <summary>
    ''' Same recorders as RecordTCL, with $tid left for Tcl to expand, so the script must define tid
    ''' before this runs.
    ''' </summary>
    Public Sub RecordTCLdyn(Optional foundationID As String = "")
        Dim i As Integer

        PrintLine(1, "set Disp  [ open " + Chr(34) + "dispSlab" + foundationID + "dyn$tid.txt" + Chr(34) + " w+]")
        PrintLine(1, "for {set i " + CStr(slabnodes(0).id) + "} {$i < " + CStr(slabnodes(slabnodes.Count - 1).id + 1) + "} {incr i} {")
        PrintLine(1, "puts $Disp [nodeDisp $i]")
        PrintLine(1, "}")
        PrintLine(1, "close $Disp")

        PrintLine(1, "set stressSlab  [ open " + Chr(34) + "stressSlab" + foundationID + "dyn$tid.txt" + Chr(34) + " w+]")
        PrintLine(1, "for {set i " + CStr(slabElements(0).eletag) + "} {$i < " + CStr(slabElements(slabElements.Count - 1).eletag + 1) + "} {incr i} {")
        PrintLine(1, "puts $stressSlab [eleResponse $i  stresses]")
        PrintLine(1, "}")
        PrintLine(1, "close $stressSlab")
        If treatasraft And FEMslab = False Then
            PrintLine(1, "set stressSlabraft  [ open " + Chr(34) + "raftstressSlab" + foundationID + "dyn$tid.txt" + Chr(34) + " w+]")
            PrintLine(1, "for {set i " + CStr(raftElements(0).id) + "} {$i < " + CStr(raftElements(raftElements.Count - 1).id + 1) + "} {incr i} {")
            PrintLine(1, "puts $stressSlabraft [eleResponse $i  localForces]")
            PrintLine(1, "}")
            PrintLine(1, "close $stressSlabraft")
        End If

    End Sub

    ''' <summary>
    ''' Writes one line per slab node holding its eigenvector for the given mode.
    ''' </summary>
    Public Sub RecordTCLeigenmode(ByRef eigenmode As Integer, Optional foundationID As String = "")
        Dim i As Integer
        PrintLine(1, "set eigen" + CStr(eigenmode) + "Slab  [ open " + Chr(34) + "eigen" + CStr(eigenmode) + "Slab" + foundationID + ".txt" + Chr(34) + " w+]")
        PrintLine(1, "for {set i " + CStr(slabnodes(0).id) + "} {$i < " + CStr(slabnodes(slabnodes.Count - 1).id + 1) + "} {incr i} {")
        PrintLine(1, "puts $eigen" + CStr(eigenmode) + "Slab" + "    [ nodeEigenvector  $i " + CStr(eigenmode) + " ]")
        PrintLine(1, "}")
        PrintLine(1, "close $eigen" + CStr(eigenmode) + "Slab ")
    End Sub
    ''' <summary>
    ''' Switches the builder to 3 dof and links each slab node to the first soil node within 1e-06
    ''' in x, y and z. A new node at the same point is tied to the slab node by equalDOF in 1 2 3
    ''' and joined to the soil node by a zeroLength element. The builder then returns to 6 dof.
    ''' </summary>
    Public Sub recordConnectionFEMsoil(ByRef soilnodes As List(Of NodeLORNETIA), ByRef nodeid As Integer, ByRef eleid As Integer, ByRef matid As Integer)
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 3")
        matid += 1
        PrintLine(1, "uniaxialMaterial Elastic " + CStr(matid) + " 100000000")
        PrintLine(1, "#Nodes Connection Slab with soil Medium")
        For i = 0 To slabnodes.Count - 1
            For j = 0 To soilnodes.Count - 1
                If Math.Abs(slabnodes(i).x - soilnodes(j).x) < 1.0E-06 AndAlso _
                   Math.Abs(slabnodes(i).y - soilnodes(j).y) < 1.0E-06 AndAlso _
                   Math.Abs(slabnodes(i).z - soilnodes(j).z) < 1.0E-06 Then
                    nodeid += 1
                    PrintLine(1, "node " + CStr(nodeid) + " " + CStr(slabnodes(i).x) + " " + CStr(slabnodes(i).y) + " " + CStr(slabnodes(i).z))
                    PrintLine(1, "equalDOF " + CStr(slabnodes(i).id) + " " + CStr(nodeid) + "  1 2 3;")
                    eleid += 1
                    PrintLine(1, "element zeroLength " + CStr(eleid) + " " + CStr(nodeid) + " " + CStr(soilnodes(j).id) + " -mat " + CStr(matid) + " " + CStr(matid) + " " + CStr(matid) + " -dir 1 2 3")
                    Exit For
                End If
            Next
        Next
        PrintLine(1, "model BasicBuilder -ndm 3 -ndf 6")
    End Sub
    ''' <summary>
    ''' Matches coordinates rounded to 3 decimals and returns the first matching node's id, or shows
    ''' a message and returns -1.
    ''' </summary>
    Public Function getNode(ByVal x, ByVal y)
        Dim i As Integer
        For i = 0 To slabnodes.Count - 1
            If Math.Round(slabnodes(i).x, 3) = Math.Round(x, 3) And Math.Round(slabnodes(i).y, 3) = Math.Round(y, 3) Then
                getNode = slabnodes(i).id
                Exit Function
            End If
        Next
        MsgBox("node not found (pilgroup slab)!!!") : getNode = -1
    End Function
    ''' <summary>
    ''' Same 3-decimal match as getNode, but returns the node object itself.
    ''' </summary>
    Public Function getNodeActual(ByVal x, ByVal y)
        Dim i As Integer
        For i = 0 To slabnodes.Count - 1
            If Math.Round(slabnodes(i).x, 3) = Math.Round(x, 3) And Math.Round(slabnodes(i).y, 3) = Math.Round(y, 3) Then
                getNodeActual = slabnodes(i)
                Exit Function
            End If
        Next
        MsgBox("node not found (pilgroup slab)!!!") : getNodeActual = -1
    End Function
End Class
