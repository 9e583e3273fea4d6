' Builds the pile's analysis model from project data. It turns a non-helical concrete section into
' material and fiber-section entries, and turns stage load groups into point, dynamic and
' trapezoidal loads. It also picks a p-y soil model for a layer, adds pile outlines and refinement
' fields to a planar mesh, and writes pile-to-soil connection commands to file number 1. Material
' ids come from the size of the materials list, and each new section points back at the materials
' added just before it, so those additions must stay together and in order. Connection writing
' needs file 1 already open, and it shares the node, element and transformation counters with the
' caller through ByRef.
Imports System.Numerics
Imports MathNet.Numerics
Imports Microsoft.Office.Interop
Imports moduleRC
Partial Module MOD_PyPile
    Partial Class PyPile
        ''' <summary>
        ''' Adds one rebar steel material and two identical Popovic concrete materials, then one
        ''' circular concrete section that refers to them by id. Each id is 100000 plus the list
        ''' count after the add. For example, starting from an empty list the steel gets 100001 and
        ''' the concretes get 100002 and 100003.
        ''' </summary>
        Public Sub ConcreteOctaSectionNH(ByVal pile As Object, id As Object)
            Dim convI2 As Double
            Dim convI4 As Double
            Dim convL As Double
            Dim convE As Double

            ' Lengths scale by ConvDX. The torsion constant J uses the fourth power and Along uses
            ' the square, so Along is scaled as an area.
            convI4 = GeneralInfo().ConvDX ^ 4
            convI2 = GeneralInfo().ConvDX ^ 2
            convL = GeneralInfo().ConvDX
            ' For unit systems 1, 3 and 5, the stress factor is the inverse square of the length
            ' factor. Other systems use the stored ConvE.
            If GeneralInfo().UnitSystem = 1 Or GeneralInfo().UnitSystem = 5 Or GeneralInfo().UnitSystem = 3 Then
                convE = 1 / (GeneralInfo().ConvDX ^ 2)
            Else
                convE = GeneralInfo().ConvE
            End If

            ' Strengths use the same factor as the moduli.
            Dim convS As Double = convE
            Dim D As Single
            Dim concreteid As Integer
            Dim rebarid As Integer
            Dim coverc As Single
            Dim coverh As Single
            Dim Nlong As Single
            D = NonHelicalSections(id).D
            concreteid = NonHelicalSections(id).ConcreteId
            rebarid = NonHelicalSections(id).SteelRebarId
            coverc = NonHelicalSections(id).Along
            coverh = NonHelicalSections(id).hc
            Nlong = NonHelicalSections(id).Nlong
            materials.Add(New steel01)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputsteel(RebarSteel(rebarid).Fc * convS, RebarSteel(rebarid).E * convE)
            '' Plates array 1 steel, 2 concrete, 3 concrete

            '''input concrete circular material must be fiber section
            materials.Add(New concPopovic)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputconcrete(Concrete(concreteid).Fc * convS, 0.002, Concrete(concreteid).E * convE)
            materials.Add(New concPopovic)
            materials(materials.Count - 1).id = 100000 + materials.Count
            materials(materials.Count - 1).inputconcrete(Concrete(concreteid).Fc * convS, 0.002, Concrete(concreteid).E * convE)
            PileSections.Add(New concreteCirc)
            ' Materials are passed newest first: the second concrete, then the first concrete,
            ' then the steel. Any material added between the three adds above and this call would
            ' shift these indexes.
            PileSections(PileSections.Count - 1).inputConcreteCircular(materials(materials.Count - 1).id, materials(materials.Count - 2).id, materials(materials.Count - 3).id, D * convL, coverh * convL, Nlong, coverc * convI2, Concrete(concreteid).E * convE)


            ' Each positioned beam gets its own steel01 material and is attached to the section
            ' just created. Types 0, 1 and 2 call the I-beam, pipe and hollow-section inputs. The
            ' hollow section receives D for both outer dimensions. Any other type still adds a
            ' material but attaches no shape.
            If NonHelicalSections(id).hasSteelBeams Then
                ' PositionedBeams is indexed from zero, so the loop runs from 1 to count and reads
                ' k - 1.
                For k = 1 To NonHelicalSections(id).PositionedBeams.count
                    Dim BM As SteelBeam = NonHelicalSections(id).PositionedBeams(k - 1).BM
                    materials.Add(New steel01)
                    materials(materials.Count - 1).id = 100000 + materials.Count
                    materials(materials.Count - 1).inputsteel(BM.Fy * convS, BM.E * convE)

                    If BM.Type = 0 Then
                        PileSections(PileSections.Count - 1).InputIbeam(materials(materials.Count - 1).id, BM.bf * convL, BM.D * convL, BM.tw * convL, BM.tf * convL, BM.E * convE, BM.J * convI4)
                    ElseIf BM.Type = 1 Then
                        PileSections(PileSections.Count - 1).InputPipe(materials(materials.Count - 1).id, BM.D * convL, BM.tP * convL, BM.E * convE)
                    ElseIf BM.Type = 2 Then
                        PileSections(PileSections.Count - 1).InputHS(materials(materials.Count - 1).id, BM.D * convL, BM.D * convL, BM.tP * convL, BM.E * convE)
                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Appends one point load for the stage at the group's X, Y, Z position. For each
        ''' horizontal direction it starts from the max total and switches to the min total when the
        ''' min's magnitude exceeds the max. For example, Xmax = 10 and Xmin = -15 give Px = -15.
        ''' </summary>
        Public Sub addPointLoads(ByRef loads As LoadGroup, stage As Integer)
            PointLoads.Add(New ForceLoad)
            Dim Px As Double
            Dim Py As Double
            Px = loads.TotalLoadXmax(stage)
            If Math.Abs(loads.TotalLoadXmin(stage)) > Px Then
                Px = loads.TotalLoadXmin(stage)
            End If
            Py = loads.TotalLoadYmax(stage)
            If Math.Abs(loads.TotalLoadYmin(stage)) > Py Then
                Py = loads.TotalLoadYmin(stage)
            End If
            PointLoads(PointLoads.Count - 1).Px = Px
            PointLoads(PointLoads.Count - 1).Py = Py
            ' Vertical compression and both moments change sign. The moment about x goes into Myy
            ' and the moment about y into Mxx.
            PointLoads(PointLoads.Count - 1).Pz = -loads.TotalLoadZcomp(stage)
            PointLoads(PointLoads.Count - 1).Myy = -loads.TotalLoadMx(stage)
            PointLoads(PointLoads.Count - 1).Mxx = -loads.TotalLoadMy(stage)
            PointLoads(PointLoads.Count - 1).x = loads.X
            PointLoads(PointLoads.Count - 1).z = loads.Z
            PointLoads(PointLoads.Count - 1).y = loads.Y
        End Sub
        ''' <summary>
        ''' Only copies the three values into the instance fields. Nothing is written back to the
        ''' ByRef arguments.
        ''' </summary>
        Public Sub addPrestress(ByRef isprestressed As Boolean, ByRef prestressForce As Double, ByRef LPrestress As Double)
            Me.isprestressed = isprestressed
            Me.prestressforce = prestressForce
            Me.lprestress = LPrestress
        End Sub
        ''' <summary>
        ''' Adds one ForceLoad per load in the group flagged as a dynamic excitation, carrying its
        ''' excitation multiplier id. A group whose MyLoads is Nothing adds nothing.
        ''' </summary>
        Public Sub addPointDynamicLoads(ByRef loads As LoadGroup, stage As Integer)

            If Not IsNothing(loads.MyLoads) Then
                For i = 0 To loads.MyLoads.Count - 1
                    If loads.MyLoads(i).isDynamicExcitation Then
                        PointDynamicLoads.Add(New ForceLoad)
                        PointDynamicLoads.Last.excitationid = loads.MyLoads(i).excitationMultiplierId
                        PointDynamicLoads.Last.Px = loads.MyLoads(i).FX(stage)
                        PointDynamicLoads.Last.Py = loads.MyLoads(i).FY(stage)
                        ' Uses the same sign and axis mapping as addPointLoads: Pz and both
                        ' moments are negated, and the x and y moments go into Myy and Mxx.
                        PointDynamicLoads.Last.Pz = -loads.MyLoads(i).FZ(stage)
                        PointDynamicLoads.Last.Myy = -loads.MyLoads(i).Mx(stage)
                        PointDynamicLoads.Last.Mxx = -loads.MyLoads(i).My(stage)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Loads that are the same in all stages always read combination index 0. Other loads are
        ''' added only if active in istage, and then read that stage's values. Zero-length loads,
        ''' where the start equals the end, are skipped.
        ''' </summary>
        Public Sub addTrapezoidLoads(ByRef loads As TrapLoadGroup, ByRef istage As Integer)
            If Not (loads Is Nothing) Then
                For i = 0 To loads.myLoads.Count - 1
                    If loads.myLoads(i).IsSameAllStages Then
                        If Not loads.Combinations(i).Li(0) = loads.Combinations(i).Lf(0) Then
                            ' The constructor order is x start and end, z start and end, start and
                            ' end positions, then y start and end.
                            TrapezoidalLoads.Add(New trapezoidload(loads.Combinations(i).Qxs(0), loads.Combinations(i).Qxf(0), loads.Combinations(i).Qzs(0), loads.Combinations(i).Qzf(0), loads.Combinations(i).Li(0), loads.Combinations(i).Lf(0), loads.Combinations(i).Qys(0), loads.Combinations(i).Qyf(0)))
                        End If
                    Else
                        If loads.myLoads(i).IsActive(istage) Then
                            If Not loads.Combinations(i).Li(istage) = loads.Combinations(i).Lf(istage) Then
                                TrapezoidalLoads.Add(New trapezoidload(loads.Combinations(i).Qxs(istage), loads.Combinations(i).Qxf(istage), loads.Combinations(i).Qzs(istage), loads.Combinations(i).Qzf(istage), loads.Combinations(i).Li(istage), loads.Combinations(i).Lf(istage), loads.Combinations(i).Qys(istage), loads.Combinations(i).Qyf(istage)))
                            End If
                        End If
                    End If

                Next
            End If
        End Sub
        Public Sub addmesh()

        End Sub
        ''' <summary>
        ''' Runs the pile-group parser for a single pile. The four counts it fills are kept only in
        ''' locals and discarded.
        ''' </summary>
        Public Sub ParseMeshsingle3D(ByRef Mesh As StressPoint, ist As Integer, ByRef TipPlate As HelicPlateResults, ByRef Plates() As HelicPlateResults, ByRef UseCylinderModeB As Boolean)
            Dim M2 As Integer
            Dim M3 As Integer
            Dim NTestPoints As Integer
            Dim NInteractionPointsKbolt As Integer
            ParseMeshPilegroup(M2, M3, NTestPoints, NInteractionPointsKbolt, Mesh, ist, TipPlate, Plates, UseCylinderModeB)
        End Sub
        ''' <summary>
        ''' Returns a new p-y model object chosen by PYmodel: 0 SandAPI, 1 SandReese, 2 siltReese, 3
        ''' StiffClayReeseNW, 4 StiffClayReeseW, 5 weakRockReese, 6 ClayMatlock. Any other code
        ''' returns Nothing. Every model is marked not under water and gets zo = Depth0.
        ''' </summary>
        Function getSPTlayer(ByRef StressVtotal As Single, soil As Soil, z As Single)
            ''define soil to be used
            getSPTlayer = Nothing
            Dim convP As Double
            convP = GeneralInfo().ConvC
            Dim convG As Double
            convG = GeneralInfo().ConvG
            Dim convR As Double
            convR = GeneralInfo().ConvFSUB
            Select Case soil.PYmodel
                Case 0
                    Dim m1 As SandAPI = New SandAPI
                    m1.UnderWater = False
                    ' The two depths passed are z + Depth0 and z - 0.5|z| + Depth0. For example, z
                    ' = 4 and Depth0 = 1 give 5 and 3. Undrained strength and cohesion scale by
                    ' ConvC, unit weight by ConvG, and kReese by ConvFSUB. FR is passed unscaled.
                    m1.inputSandAPI(gw, z + Depth0, z - (0.5 * Math.Abs(z)) + Depth0, soil.FR, StressVtotal, soil.gt * convG, lateralinfo.IsCyclicLoading, soil.kReese * convR)
                    m1.zo = Depth0
                    getSPTlayer = m1
                Case 6
                    Dim m2 As ClayMatlock = New ClayMatlock
                    m2.UnderWater = False
                    m2.inputClayMatlock(gw, z + Depth0, z - (0.5 * Math.Abs(z)) + Depth0, soil.Su * convP, StressVtotal, soil.gt * convG, 0.5, soil.e50, lateralinfo.IsCyclicLoading)
                    m2.zo = Depth0
                    getSPTlayer = m2
                Case 1
                    Dim m3 As SandReese = New SandReese
                    m3.UnderWater = False
                    m3.inputSandReese(gw, z + Depth0, z - (0.5 * Math.Abs(z)) + Depth0, soil.FR, StressVtotal, soil.gt * convG, lateralinfo.IsCyclicLoading, soil.kReese * convR)
                    m3.zo = Depth0
                    getSPTlayer = m3
                Case 2
                    Dim m4 As siltReese = New siltReese
                    m4.UnderWater = False
                    m4.inputSiltReese(gw, z + Depth0, z - (0.5 * Math.Abs(z)) + Depth0, soil.FR, soil.c * convP, StressVtotal, soil.gt * convG, lateralinfo.IsCyclicLoading, soil.kReese * convR)
                    m4.zo = Depth0
                    getSPTlayer = m4
                Case 5
                    Dim m5 As weakRockReese = New weakRockReese
                    m5.UnderWater = False
                    ' Rock strength and modulus are passed without unit conversion. The last two
                    ' arguments are fixed at 0 and 0.0005.
                    m5.inputweakRockReese(gw, z + Depth0, z - (0.5 * Math.Abs(z)) + Depth0, soil.RockQu, StressVtotal, soil.gt * convG, soil.E, 0, 0.0005)
                    m5.zo = Depth0
                    getSPTlayer = m5
                Case 4
                    Dim m6 As StiffClayReeseW = New StiffClayReeseW
                    m6.UnderWater = False
                    m6.inputStiffClayW(gw, z + Depth0, z - (0.5 * Math.Abs(z)) + Depth0, soil.Su * convP, StressVtotal, soil.gt * convG, soil.e50, lateralinfo.IsCyclicLoading)
                    m6.zo = Depth0
                    getSPTlayer = m6
                Case 3
                    Dim m7 As StiffClayReeseNW = New StiffClayReeseNW
                    m7.UnderWater = False
                    m7.inputStiffClayNW(gw, z + Depth0, z - (0.5 * Math.Abs(z)) + Depth0, soil.Su * convP, StressVtotal, soil.gt * convG, 0.5, soil.e50, lateralinfo.IsCyclicLoading, lateralinfo.NoCycles)
                    m7.zo = Depth0
                    getSPTlayer = m7
            End Select
        End Function
        ''' <summary>
        ''' Empties the node, restraint, element and p-y element lists so the mesh can be rebuilt
        ''' from nothing.
        ''' </summary>
        Sub clearMesh()
            PileNodes.Clear()
            restrictedNodes.Clear()
            PileElements.Clear()
            PYElements.Clear()
        End Sub
        ''' <summary>
        ''' Tests against the top circle, whose radius is half the diameter of the first Li segment,
        ''' centred at Xinit, Yinit. The -0.0001 tolerance counts points just outside as inside. For
        ''' example, with radius 0.5 and distance 0.50005, rp is -0.00005 and the result is True.
        ''' </summary>
        Function WithinPerimeterTop(ByRef xp As Double, ByRef yp As Double)
            Dim rp As Double
            rp = NonHelicalSections(Li.Item(0).NonHelicalIndex).getD * GeneralInfo().ConvDX / 2 - Math.Sqrt((xp - Xinit) ^ 2 + (yp - Yinit) ^ 2)
            If rp < -0.0001 Then
                WithinPerimeterTop = False
            Else
                WithinPerimeterTop = True
            End If

        End Function
        ''' <summary>
        ''' Returns 13 points at 30 degree steps on the first segment's circle at z = 0. The point
        ''' for i = 12 repeats the point for i = 0, closing the ring.
        ''' </summary>
        Function getPerimeterSegments() As List(Of meshNodePY)
            getPerimeterSegments = New List(Of meshNodePY)
            Dim rp As Double
            rp = NonHelicalSections(Li.Item(0).NonHelicalIndex).getD * GeneralInfo().ConvDX / 2
            For i = 0 To 12
                getPerimeterSegments.Add(New meshNodePY(0, Xinit + rp * Math.Cos(i / 12 * 2 * Math.PI), Yinit + rp * Math.Sin(i / 12 * 2 * Math.PI), 0))
            Next
        End Function
        ''' <summary>
        ''' For each distinct radius among the Li segments, adds a centre node, four quadrant points
        ''' and four quarter arcs through them. The target size is min(lm, Dr/2). For example, D =
        ''' 0.6 and lm = 1 give Dr = 0.3 and a size of 0.15.
        ''' </summary>
        Sub AddSectionMesh(ByRef mesh As meshGMSH, ByRef xc As Double, ByRef yc As Double, ByRef lm As Double)
            Dim distancesadded As New List(Of Double)
            For i = 0 To Li.Count - 1
                Dim Dr As Double = NonHelicalSections(Li(i).NonHelicalIndex).getD * GeneralInfo().ConvDX / 2
                Dim processradi As Boolean = False
                For l = 0 To distancesadded.Count - 1
                    ' Radii are compared exactly, so segments with equal diameters share one set
                    ' of arcs.
                    If distancesadded(l) = Dr Then processradi = True
                Next
                If Not processradi Then
                    Dim llr As Double = Math.Min(lm, Dr / 2)
                    Dim npintl As Double = mesh.CheckIfExistingElseNewPoint(xc, yc, llr, True)
                    Dim np1 As Double = mesh.CheckIfExistingElseNewPoint(xc + Dr, yc, llr, True)
                    Dim np2 As Double = mesh.CheckIfExistingElseNewPoint(xc, yc - Dr, llr, True)
                    Dim np3 As Double = mesh.CheckIfExistingElseNewPoint(xc - Dr, yc, llr, True)
                    Dim np4 As Double = mesh.CheckIfExistingElseNewPoint(xc, yc + Dr, llr, True)

                    ' The centre is registered as a standalone node and is also the middle point
                    ' of every arc, so each arc is a circle quarter around it.
                    mesh.addSoleNode(npintl)
                    mesh.arcsegments.Add(New meshArcSegment(mesh.points(np1), mesh.points(npintl), mesh.points(np2)))
                    mesh.arcsegments.Add(New meshArcSegment(mesh.points(np2), mesh.points(npintl), mesh.points(np3)))
                    mesh.arcsegments.Add(New meshArcSegment(mesh.points(np3), mesh.points(npintl), mesh.points(np4)))
                    mesh.arcsegments.Add(New meshArcSegment(mesh.points(np4), mesh.points(npintl), mesh.points(np1)))
                    distancesadded.Add(Dr)
                End If
            Next
        End Sub
        ''' <summary>
        ''' For each Li segment, gathers the active arcs whose both ends lie on that segment's
        ''' circle and adds an edge field that grades size from llr near the pile to lm farther out.
        ''' For example, Dr = 0.3 and lm = 1 give llr = 0.15, distnear = 0.3 and distfar = 1.
        ''' </summary>
        Sub addMeshField(ByRef mesh As meshGMSH, ByRef xc As Double, ByRef yc As Double, ByRef lm As Double, Optional ByRef minmeshPile As Double = 0)
            For i = 0 To Li.Count - 1
                Dim ls As List(Of Integer) = New List(Of Integer)
                Dim Dr As Double = NonHelicalSections(Li(i).NonHelicalIndex).getD * GeneralInfo().ConvDX / 2
                Dim llr As Double = Math.Min(lm, Dr / 2)
                For l = 0 To mesh.arcsegments.Count - 1
                    If mesh.arcsegments(l).Active Then
                        ' Compares squared distances, with a tolerance of 0.0001 on r² rather than
                        ' on r.
                        If Math.Abs((mesh.arcsegments(l).n1.x - xc) ^ 2 + (mesh.arcsegments(l).n1.y - yc) ^ 2 - (Dr) ^ 2) <= 0.0001 Then
                            If Math.Abs((mesh.arcsegments(l).n3.x - xc) ^ 2 + (mesh.arcsegments(l).n3.y - yc) ^ 2 - (Dr) ^ 2) <= 0.0001 Then
                                ls.Add(mesh.arcsegments(l).id)
                            End If
                        End If
                    End If
                Next
                Dim distnear As Double = Math.Min(2 * llr, 0.5 * lm)
                Dim distfar As Double = lm
                mesh.meshEdgeFields.Add(New MeshFieldedge(mesh.meshEdgeFields.Count + 1, ls, llr, lm, distnear, distfar))
                ' minmeshPile only ever decreases. The caller must pass a positive starting value;
                ' with the default of 0 it stays 0.
                minmeshPile = Math.Min(minmeshPile, 4 * llr)
            Next


        End Sub
        Sub pointInPile(ByRef x As Double, ByRef y As Double, ByRef z As Double)
        End Sub
        ''' <summary>
        ''' A numeric perimeter is treated as a radius. The point is on it when its distance to the
        ''' centre is within 0.0001 of that radius. A non-numeric perimeter returns Nothing, which
        ''' an If statement reads as False.
        ''' </summary>
        Function pointInPilePerimeter(ByRef perimeter As Object, ByRef x As Double, ByRef y As Double, ByRef xc As Double, ByRef yc As Double)
            pointInPilePerimeter = Nothing
            If IsNumeric(perimeter) Then
                Dim r2 As Double = (x - xc) ^ 2 + (y - yc) ^ 2
                Dim R22 As Double = CDbl(perimeter)
                If Math.Abs(Math.Sqrt((x - xc) ^ 2 + (y - yc) ^ 2) - perimeter) < 0.0001 Then
                    pointInPilePerimeter = True
                Else
                    pointInPilePerimeter = False
                End If
            End If
        End Function
        ''' <summary>
        ''' Includes points inside or on the circle by comparing squared distance with the squared
        ''' radius, using a 1e-8 tolerance.
        ''' </summary>
        Function pointWithinPilePerimeter(ByRef perimeter As Object, ByRef x As Double, ByRef y As Double, ByRef xc As Double, ByRef yc As Double)
            pointWithinPilePerimeter = Nothing
            If IsNumeric(perimeter) Then
                Dim r2 As Double = (x - xc) ^ 2 + (y - yc) ^ 2
                Dim R22 As Double = CDbl(perimeter)
                If (r2 - (perimeter ^ 2) < 0.00000001) Then
                    pointWithinPilePerimeter = True
                Else
                    pointWithinPilePerimeter = False
                End If
            End If
        End Function

        ''' <summary>
        ''' Each pile node records its point load and each pile element its trapezoidal load, in
        ''' list order.
        ''' </summary>
        Sub recordPileLoads()
            For n = 1 To PileNodes.Count
                PileNodes(n - 1).recordPointLoad3D()
            Next
            For e As Integer = 1 To PileElements.Count
                PileElements(e - 1).recordtrapezoidalLoad3D()
            Next
        End Sub

        ''' <summary>
        ''' The counters are ByRef, so numbering carries on from earlier writes to the same file and
        ''' continues in later ones.
        ''' </summary>
        Sub recordConnectionFEMsoil(ByRef soilnodes As List(Of NodeLORNETIA), ByRef nodeid As Integer, ByRef eleid As Integer, ByRef geotrid As Integer, ByRef matrid As Integer, ByRef FrictionInterface As Boolean)
            ''follow the midas Gen suggestions of modelling
            If FrictionInterface Then
                Call interfaceFEMsoilConnection(soilnodes, nodeid, eleid, geotrid, matrid)
            Else
                Call fixedFEMsoilConnection(soilnodes, nodeid, eleid, geotrid, matrid)
            End If
        End Sub

        Sub fixedFEMsoilConnection(ByRef soilnodes As List(Of NodeLORNETIA), ByRef nodeid As Integer, ByRef eleid As Integer, ByRef geotrid As Integer, ByRef matrid As Integer)
            ' Each call adds a new linear transformation with vector 0 0 1 and uses it for every
            ' link written in this call.
            geotrid = geotrid + 1
            PrintLine(1, "geomTransf Linear " & geotrid & " 0 0 1") 'resisting lateral load in the y direction 0 0 1

            PrintLine(1, "#Nodes Connection Pile with soil Medium (3d perimeter pile)")
            For n = 0 To PileNodes.Count - 1
                ' getPerimeterAtZ returns an array of perimeter values. Every entry is tested
                ' against every soil node at the same elevation, rounded to 4 decimals.
                Dim perimeterpile = getPerimeterAtZ(PileNodes(n).z)
                For j = 0 To perimeterpile.getupperbound(0)
                    For p = 0 To soilnodes.Count - 1
                        If Math.Round(soilnodes(p).z, 4) = Math.Round(PileNodes(n).z, 4) Then
                            If pointInPilePerimeter(perimeterpile(j), soilnodes(p).x, soilnodes(p).y, PileNodes(n).x, PileNodes(n).y) Then
                                nodeid = nodeid + 1
                                PrintLine(1, "node " & nodeid & " " & soilnodes(p).x & " " & soilnodes(p).y & " " & soilnodes(p).z)
                                eleid = eleid + 1
                                ' The link is an elasticBeamColumn from the pile node to a new
                                ' node at the soil node's position. In argument order it has A =
                                ' 1, E = 1000000, G = 600000 and J, Iy, Iz = 1.
                                PrintLine(1, "element elasticBeamColumn " & eleid & " " & PileNodes(n).id & " " & nodeid & " 1 1000000 600000 1 1 1 " & geotrid)
                                ' The new node follows the soil node in translations 1 to 3 only,
                                ' leaving its rotations to the link element.
                                PrintLine(1, "equalDOF " & soilnodes(p).id & " " & nodeid & "  1 2 3;") 'connect to the perimeter soil node just created Relaxed node
                            End If
                        End If
                    Next
                Next
            Next
        End Sub
    End Class
End Module
