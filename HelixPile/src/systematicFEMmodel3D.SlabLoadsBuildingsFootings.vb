' Converts project items into finite element objects for the 3D model: slab cut-outs become slab
' holes, area, line and point load groups become per-stage slab loads, basement walls become plate
' elements tied to the slabs they touch, and footings become slab-based foundations with piles.
' The load builders share one pattern: per-stage arrays sized to the stage count, a sign
' multiplier, an activity mask gated by slab activity, and a single direction slot filled while
' every other slot gets a shared zero array. NodeID is passed by reference as a running counter,
' so every FE node these methods create consumes the next number. Separate helpers turn wale,
' strut, timber and concrete sections into 3D graphics profiles.
Option Strict Off
Imports DeepExCloud
Imports System.Drawing
Imports MathNet.Numerics.LinearAlgebra
Imports MOD_KL
Imports ZedGraph
Imports System.Windows.Forms.DataVisualization.Charting
Imports CBIOS4NET._4_Models
Imports System.Text.Json
Imports System.text
Imports Clipper2Lib
Imports GeoLib2D
Partial Class systematicFEMmodel3D

    ''' <summary>
    ''' Adds one FEslabHole3D to wallFE for each cut on Slab, with the cut's outer outline flattened
    ''' to the slab elevation zslab.
    ''' </summary>
    Public Sub importHolesonSlab(ByRef Slab As Slab3D, ByRef wallFE As FEslab3D, ByRef zslab As Double)

        Dim Xslab() As Double
        Dim Yslab() As Double
        Dim Zcut() As Double

        For i As Integer = 0 To Slab.Cuts.Count - 1

            ' wallCoord is the cut's own perimeter list, not a copy, so the loop below overwrites
            ' the cut's stored points with copies at zslab.
            Dim wallCoord As List(Of Node3D) = Slab.Cuts(i).outer.PER.PT

            For j As Integer = 0 To wallCoord.Count - 1

                wallCoord(j) = New Node3D(wallCoord(j).X, wallCoord(j).Y, zslab)

            Next

            ' Stages with no stage property stay False, so the hole counts as inactive there.
            Dim wallInitialPhases(Nstages) As Boolean

            For j As Integer = 0 To Nstages
                Dim MyProperty As ItemStageProperties = Slab.Cuts(i).outer.ReturnItemStageCondition(j)
                If Not MyProperty Is Nothing Then
                    wallInitialPhases(j) = MyProperty.ReturnIsActiveState(False)
                End If

            Next

            ' Arrays are resized for each cut, so each hole gets its own coordinate arrays sized
            ' to its own perimeter.
            ReDim Xslab(Slab.Cuts(i).outer.PER.PT.Count - 1)
            ReDim Yslab(Slab.Cuts(i).outer.PER.PT.Count - 1)
            ReDim Zcut(Slab.Cuts(i).outer.PER.PT.Count - 1)

            For j As Integer = 0 To Slab.Cuts(i).outer.PER.PT.Count - 1

                Xslab(j) = wallCoord(j).X
                Yslab(j) = wallCoord(j).Y
                Zcut(j) = wallCoord(j).Z

            Next


            wallFE.SlabHoles.Add(New FEslabHole3D(Xslab, Yslab, Zcut, wallInitialPhases))


        Next

    End Sub

    ''' <summary>
    ''' Builds one slab area load from q for stages 0..nST and adds it to slb, either over the whole
    ''' slab or over the load's own polygon.
    ''' </summary>
    Public Sub AddFEslabAreaLoad3D(ByRef slb As FEslab3D, ByRef q As WallAreaLoad3D, ByRef ELslab As Double, ByRef NodeID As Integer, ByRef tempUserCode As General_SoilCode, ByRef nST As Integer, ByRef MySLAB As Slab3D)

        Dim qload(nST) As Double
        Dim zero(nST) As Double

        Dim multiplier As Double = 1
        ' Loads in the X direction have their sign flipped before they are stored.
        If q.Load.Direction = GlobalDirections.ax_X Then multiplier = -1


        For i As Integer = 0 To nST
            Dim phasefactor As Double = 1
            ' The stage index is clamped to the upper bound of slb.isActive before MySLAB.IsActive
            ' is read, so later stages reuse the last slab flag; with nST = 5 and a bound of 3,
            ' stages 4 and 5 both read index 3.
            Dim iSLBPhase As Integer = Math.Min(i, slb.isActive.GetUpperBound(0))
            If q.Load.IsActive(i) And MySLAB.IsActive(iSLBPhase) Then
                ' Stages where the load or the slab is inactive keep a zero load.
                qload(i) = phasefactor * multiplier * q.Load.ReturnDesignPressure(i, tempUserCode, 1)
            End If

        Next

        ' The mask uses the same rule as the load values, so a stage is active only when both the
        ' load and the slab are active.
        Dim IsActive(nST) As Boolean

        For i As Integer = 0 To nST
            Dim iSLBPhase As Integer = Math.Min(i, slb.isActive.GetUpperBound(0))
            If q.Load.IsActive(i) And MySLAB.IsActive(iSLBPhase) Then
                IsActive(i) = True
            End If
        Next

        ' A full-area load reuses the slab perimeter and its mesh triangles; the constructor's
        ' force slots are not in X,Y,Z order here, since ax_Y fills the first slot, ax_Z the
        ' second and ax_X the third.
        If q.Load.IsFullAreaLoad Then
            Select Case q.Load.Direction

                Case GlobalDirections.ax_X
                    slb.arealoads.Add(New FEslabAreaload3D(slb.getPerimeter(), zero, zero, qload, zero, zero, zero, IsActive, slb.meshTriangles, 100))

                Case GlobalDirections.ax_Y
                    slb.arealoads.Add(New FEslabAreaload3D(slb.getPerimeter(), qload, zero, zero, zero, zero, zero, IsActive, slb.meshTriangles, 100))

                Case GlobalDirections.ax_Z
                    slb.arealoads.Add(New FEslabAreaload3D(slb.getPerimeter(), zero, qload, zero, zero, zero, zero, IsActive, slb.meshTriangles, 100))

            End Select
        Else
            ' Each vertex of the load polygon becomes a new FE node at elevation ELslab; with
            ' NodeID = 100 and four vertices, the nodes get 101..104 and NodeID is left at 104.
            Dim MyPerimeter As New List(Of FEnode3D)
            For Each p As Dpoint In q.Load.Perim.PT
                NodeID = NodeID + 1
                MyPerimeter.Add(New FEnode3D(NodeID, p.X, p.Y, ELslab, 0))
            Next


            Select Case q.Load.Direction
                Case GlobalDirections.ax_X
                    slb.arealoads.Add(New FEslabAreaload3D(MyPerimeter, zero, zero, qload, zero, zero, zero, IsActive, 100))

                Case GlobalDirections.ax_Y
                    slb.arealoads.Add(New FEslabAreaload3D(MyPerimeter, qload, zero, zero, zero, zero, zero, IsActive, 100))

                Case GlobalDirections.ax_Z
                    slb.arealoads.Add(New FEslabAreaload3D(MyPerimeter, zero, qload, zero, zero, zero, zero, IsActive, 100))

            End Select

        End If


    End Sub
    ''' <summary>
    ''' Turns a two-point line load into one FEslabLineLoad3D on slb, with both ends placed at the
    ''' slab elevation zslab.
    ''' </summary>
    Public Sub AddFEslabLinearLoad3D(ByRef slb As FEslab3D, ByRef q As LinearLoad, ByRef zslab As Double, ByRef NodeID As Integer, ByRef tempUserCode As General_SoilCode, ByRef nST As Integer, ByRef MySLAB As Slab3D)

        Dim qload(nST) As Double
        Dim zero(nST) As Double

        Dim multiplier As Double = 1

        ' Only the Z-compression and negative-X force types are negated; every other type keeps
        ' the sign of q1.
        If q.ForceType = loadDirectionType.Ax_varZcomp Or q.ForceType = loadDirectionType.Ax_varXneg Then
            multiplier = -1
        End If

        For i As Integer = 0 To Nstages
            qload(i) = multiplier * q.Load(i).q1
        Next

        Dim IsActive(nST) As Boolean

        ' A stage is active only when both the line load and the slab are active, with the slab
        ' index clamped as in the area-load method.
        For i As Integer = 0 To nST
            Dim iSLBPhase As Integer = Math.Min(i, slb.isActive.GetUpperBound(0))
            If q.IsActive(i) And MySLAB.IsActive(iSLBPhase) Then
                IsActive(i) = True
            End If
        Next

        'add line load to FE method
        If q.ForceType = loadDirectionType.Ax_varX Then

            slb.AddLineLoad(New FEslabLineLoad3D(q.x1, q.y1, zslab, q.x2, q.y2, zslab, qload, zero, zero, zero, zero, zero, IsActive, 100))

        ElseIf q.ForceType = loadDirectionType.Ax_varY Then

            slb.AddLineLoad(New FEslabLineLoad3D(q.x1, q.y1, zslab, q.x2, q.y2, zslab, zero, qload, zero, zero, zero, zero, IsActive, 100))

        ElseIf q.ForceType = loadDirectionType.Ax_varZcomp Then

            slb.AddLineLoad(New FEslabLineLoad3D(q.x1, q.y1, zslab, q.x2, q.y2, zslab, zero, zero, qload, zero, zero, zero, IsActive, 100))

        ElseIf q.ForceType = loadDirectionType.Ax_varXneg Then

            slb.AddLineLoad(New FEslabLineLoad3D(q.x1, q.y1, zslab, q.x2, q.y2, zslab, zero, zero, zero, qload, zero, zero, IsActive, 100))

        ElseIf q.ForceType = loadDirectionType.Ax_varYneg Then

            slb.AddLineLoad(New FEslabLineLoad3D(q.x1, q.y1, zslab, q.x2, q.y2, zslab, zero, zero, zero, zero, qload, zero, IsActive, 100))

        ElseIf q.ForceType = loadDirectionType.Ax_varZneg Then

            slb.AddLineLoad(New FEslabLineLoad3D(q.x1, q.y1, zslab, q.x2, q.y2, zslab, zero, zero, zero, zero, zero, qload, IsActive, 100))

        End If

    End Sub

    ''' <summary>
    ''' Reduces a load group to one FE point load at (p.X, p.Y, zslab) carrying three forces and
    ''' three moments per stage.
    ''' </summary>
    Public Sub AddFEslabPointLoad3D(ByRef slb As FEslab3D, ByRef p As LoadGroup, ByRef zslab As Double, ByRef NodeID As Integer, ByRef tempUserCode As General_SoilCode, ByRef nST As Integer, ByRef MySLAB As Slab3D)

        Dim Nload(nST) As Double
        Dim Vxload(nST) As Double
        Dim Vyload(nST) As Double
        Dim My(nST) As Double
        Dim Mx(nST) As Double
        Dim Mz(nST) As Double
        ' Recomputes the group's per-stage totals against the first design section, so the Total*
        ' arrays read below are current for stages 0..nST.
        p.CalculateAllLoadsAllStages(Project3D.DesignSections(0), nST)


        For i As Integer = 0 To nST


            ' Keeps whichever envelope value has the larger magnitude, with ties going to the
            ' minimum; with max 3 and min -5 the result is -5.
            If Math.Abs(p.TotalLoadXmax(i)) > Math.Abs(p.TotalLoadXmin(i)) Then
                Vxload(i) = p.TotalLoadXmax(i)
            Else
                Vxload(i) = p.TotalLoadXmin(i)
            End If

            If Math.Abs(p.TotalLoadYmax(i)) > Math.Abs(p.TotalLoadYmin(i)) Then
                Vyload(i) = p.TotalLoadYmax(i)
            Else
                Vyload(i) = p.TotalLoadYmin(i)
            End If


            ' The vertical force is stored with its sign flipped from the compression total.
            If Math.Abs(p.TotalLoadZcomp(i)) > Math.Abs(p.TotalLoadZcomp(i)) Then
                Nload(i) = -p.TotalLoadZcomp(i)
            Else
                Nload(i) = -p.TotalLoadZcomp(i)
            End If

            ' My is negated while Mx and Mz keep their sign.
            My(i) = -p.TotalLoadMy(i)
            Mx(i) = p.TotalLoadMx(i)
            Mz(i) = p.TotalLoadMz(i)

        Next

        ' Unlike the area and line loads, this mask follows only the slab's activity, with the
        ' same clamped index.
        Dim IsActive(nST) As Boolean
        For i As Integer = 0 To nST
            Dim iSLBPhase As Integer = Math.Min(i, slb.isActive.GetUpperBound(0))
            If MySLAB.IsActive(iSLBPhase) Then
                IsActive(i) = True
            End If
        Next

        ' Constructor order is Vx, Vy, N, My, Mx, Mz, so the arrays must be passed in this order.
        slb.AddPointLoad(New FEpointload3D(p.X, p.Y, zslab, Vxload, Vyload, Nload, My, Mx, Mz, IsActive))


    End Sub

    ''' <summary>
    ''' Adds a basement wall as an FEslab3D plate to walls, then links it to the slabs named in its
    ''' bottom and top connections.
    ''' </summary>
    Public Sub ImportBasementWallConnectedToSlabs(ByRef b As BasementWall, ByRef nST As Integer, ByRef NodeID As Integer)

        Dim NodeCoordIn3D As List(Of Node3D) = b.GetFEMnodes(project)
        Dim NodesFE As New List(Of FEnode3D)

        Dim Xslb(NodeCoordIn3D.Count - 1) As Double
        Dim Yslb(NodeCoordIn3D.Count - 1) As Double
        Dim Zslb(NodeCoordIn3D.Count - 1) As Double
        Dim Xslab_inplane_NodeCoord(NodeCoordIn3D.Count - 1) As Double
        Dim Yslab_inplane_NodeCoord(NodeCoordIn3D.Count - 1) As Double
        Dim Zslab_inplane_NodeCoord(NodeCoordIn3D.Count - 1) As Double

        ' Slab E is converted to the model's units: divided by ConvDX squared for the EU system,
        ' otherwise multiplied by ConvE.
        Dim EconcreteKpa As Double = project.Concrete(b.ConcMatIndex).E
        If project.GeneralInfo.UnitSystem = UnitSystemType.EU Then
            EconcreteKpa = EconcreteKpa / (project.GeneralInfo.ConvDX ^ 2)
        Else
            EconcreteKpa = EconcreteKpa * project.GeneralInfo.ConvE
        End If

        Dim mynu As Double = project.Concrete(b.ConcMatIndex).v
        ' The plate mid-thickness value is three times the model's reference slab size.
        Dim ThicknessPlateMid As Double = 3.0 * project.FEM3D_modelproperties.cref_Slab

        Dim wallP(nST) As Boolean
        For I As Integer = 0 To nST
            wallP(I) = b.IsActive(I)
        Next

        'add nodes 
        NodeID = NodeID + 1
        Dim Distance3D As Double = Node_DistancePlan(b.N1, b.N2)

        For J As Integer = 0 To NodeCoordIn3D.Count - 1

            If J > 0 Then NodeID = NodeID + 1
            NodesFE.Add(New FEnode3D(NodeID, NodeCoordIn3D(J).X, NodeCoordIn3D(J).Y, NodeCoordIn3D(J).Z, 0))

        Next

        Dim currentProperty As Plate3Dproperties = Plate3DpropertyGenerator.GeneratePlateFromThicknessAndMaterial(b.THICK, project.Concrete(b.ConcMatIndex), project.GeneralInfo)
        ' The plate axes are global Z and the unit plan direction from N1 to N2, found by dividing
        ' the plan offsets by their plan distance; when N1 and N2 coincide in plan, that distance
        ' is zero and the components are not finite.
        walls.Add(New FEslab3D(b.TAG, NodesFE, b.THICK, currentProperty, ThicknessPlateMid, wallP, False, {0, 0, 1}, {(b.N2.X - b.N1.X) / Distance3D, (b.N2.Y - b.N1.Y) / Distance3D, 0}))

        ' The index of the wall just added, so the connections below attach to this wall.
        Dim wallID As Integer = walls.Count - 1
        Dim EL As Double
        Dim Er As Double

        EL = 9.0E+7 : Er = 9.0E+7

        ' Bottom and top connections are checked on their own, so a wall whose ends both name the
        ' same slab gets two connections to it; tags that resolve to no slab are skipped.
        If b.ConnectionBot.ConnectionItemType = ConnectionTypeDeepEX.Connection_to_SLAB Then

            Dim rightSlab As Slab3D = Slab3D.ReturnFromTag(project.Slabs3D, b.ConnectionBot.ConnectionItemTag)
            If Not rightSlab Is Nothing Then
                walls(wallID).addSlabToSlabConnection(rightSlab.Tag, Basis.local_y, 9.0E+7, 9.0E+7, EL, Er, Er, Er)
            End If
        End If

        If b.ConnectionTop.ConnectionItemType = ConnectionTypeDeepEX.Connection_to_SLAB Then

            Dim rightSlab As Slab3D = Slab3D.ReturnFromTag(project.Slabs3D, b.ConnectionTop.ConnectionItemTag)
            If Not rightSlab Is Nothing Then
                walls(wallID).addSlabToSlabConnection(rightSlab.Tag, Basis.local_y, 9.0E+7, 9.0E+7, EL, Er, Er, Er)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds the drawing profile for a wale section; angles in degrees become radians plus a
    ''' quarter turn, so a rotation of 90 gives π.
    ''' </summary>
    Public Function getWalerSectionTo3Dgraphics(ByRef waleIndex As Integer) As Graphics3DbeamSection
        If project.WaleSections(waleIndex).Type = WallGroupType.Section_beam Then
            'it is a steel section
            Dim angle0 As Double = (project.WaleSections(waleIndex).BM.Rotation / 360) * 2 * Math.PI
            If project.WaleSections(waleIndex).BM.Type = steelProfileType.plateI Then

                ' I-beam flange width, depth, flange thickness and web thickness are each scaled
                ' by ConvDX.
                Return New Gr3D_Ibeam(project.WaleSections(waleIndex).BM.bf * project.GeneralInfo.ConvDX, project.WaleSections(waleIndex).BM.D * project.GeneralInfo.ConvDX, project.WaleSections(waleIndex).BM.tf * project.GeneralInfo.ConvDX, project.WaleSections(waleIndex).BM.tw * project.GeneralInfo.ConvDX, Math.PI / 2 + angle0, Color.IndianRed)

            ElseIf project.WaleSections(waleIndex).BM.Type = steelProfileType.Beam_Rectangular Then

                Return New Gr3D_rectangular(project.WaleSections(waleIndex).BM.bf * project.GeneralInfo.ConvDX, project.WaleSections(waleIndex).BM.D * project.GeneralInfo.ConvDX, Math.PI / 2 + angle0, Color.IndianRed)

            ElseIf project.WaleSections(waleIndex).BM.Type = steelProfileType.ANCHOR_BAR Then
                Return New Gr3D_rectangular(project.WaleSections(waleIndex).BM.bf * project.GeneralInfo.ConvDX, project.WaleSections(waleIndex).BM.D * project.GeneralInfo.ConvDX, Math.PI / 2 + angle0, Color.IndianRed)

            End If
        ElseIf project.WaleSections(waleIndex).Type = WallGroupType.Supported_Slab Then

            If project.WaleSections(waleIndex).SL.Type = SlabType.ConcreteSoil Then

                Return New Gr3D_rectangular(project.WaleSections(waleIndex).SL.Bf * project.GeneralInfo.ConvDX, project.WaleSections(waleIndex).SL.H * project.GeneralInfo.ConvDX, Math.PI / 2, Color.LightGray)

            End If

        End If
        ' Steel profiles other than the three handled above, non-soil slabs and other group types
        ' all fall through to a 1 x 1 green box.
        Return New Gr3D_rectangular(1.0, 1.0, 0, Color.Green)
    End Function
    ''' <summary>
    ''' Returns the wale depth in model units: D for plate I-beams and for any other steel profile,
    ''' bf for rectangular beams and anchor bars, and H for supported slabs.
    ''' </summary>
    Public Function getWalerDepth(ByRef waleIndex As Integer) As Double
        If project.WaleSections(waleIndex).Type = WallGroupType.Section_beam Then
            'it is a steel section
            If project.WaleSections(waleIndex).BM.Type = steelProfileType.plateI Then
                Return project.WaleSections(waleIndex).BM.D * project.GeneralInfo.ConvDX

            ElseIf project.WaleSections(waleIndex).BM.Type = steelProfileType.Beam_Rectangular Then

                Return project.WaleSections(waleIndex).BM.bf * project.GeneralInfo.ConvDX
            ElseIf project.WaleSections(waleIndex).BM.Type = steelProfileType.ANCHOR_BAR Then

                Return project.WaleSections(waleIndex).BM.bf * project.GeneralInfo.ConvDX
            Else

                Return project.WaleSections(waleIndex).BM.D * project.GeneralInfo.ConvDX

            End If
        ElseIf project.WaleSections(waleIndex).Type = WallGroupType.Supported_Slab Then

            ' For any other group type no Return runs, so the function yields the Double default
            ' of 0.
            Return project.WaleSections(waleIndex).SL.H * project.GeneralInfo.ConvDX

        End If

    End Function

    ''' <summary>
    ''' SectionType picks the source list: 0 for struts, 1 for the main section of hydraulic struts,
    ''' 2 for timber sections and 3 for slabs; angle is used only for the green fallback box.
    ''' </summary>
    Public Function geStrutSectionTo3Dgraphics(ByRef SectionType As Integer, ByRef StrutIndex As Integer, ByRef angle As Double) As Graphics3DbeamSection

        Select Case SectionType

            Case 0 'section beam

                Return getStrutSteelBeam(project.Struts(StrutIndex).BM, Color.IndianRed)

            Case 1
                Return getStrutSteelBeam(project.HydraulicStruts(StrutIndex).MainStrutSection.BM, project.HydraulicStruts(StrutIndex).MainStrutSection.MyColor)

            Case 2
                'it is a timber section
                Return GetTimberSectionGraphics(Project3D.TimberStrutSections(StrutIndex), Color.SaddleBrown)
            Case 3
                'strut is a slab (slabs3D functionalities)
                Return GetConcreteSectionGraphics(Project3D.Slabs(StrutIndex), Color.LightGray)

            Case Else
                Dim BM As New Gr3D_rectangular(1.0, 1.0, angle, Color.Green)
                Return BM

        End Select

    End Function
    ''' <summary>
    ''' Maps a steel profile to a drawing shape with its rotation converted from degrees to radians;
    ''' a profile type not listed here yields Nothing.
    ''' </summary>
    Public Function getStrutSteelBeam(ByRef BM As SteelBeam, ByRef MyColor As Color) As Graphics3DbeamSection

        If BM.Type = steelProfileType.plateI Then
            Return New Gr3D_Ibeam(BM.bf * project.GeneralInfo.ConvDX, BM.D * project.GeneralInfo.ConvDX, BM.tf * project.GeneralInfo.ConvDX, BM.tw * project.GeneralInfo.ConvDX, (BM.Rotation / 360) * 2 * Math.PI, MyColor)

        ElseIf BM.Type = steelProfileType.Beam_Rectangular Then
            Return New Gr3D_rectangular(BM.bf * project.GeneralInfo.ConvDX, BM.D * project.GeneralInfo.ConvDX, (BM.Rotation / 360) * 2 * Math.PI, MyColor)
        ElseIf BM.Type = steelProfileType.PipeLarsen Or BM.Type = steelProfileType.LarsenPILE Or BM.Type = steelProfileType.RolledI Then
            ' These three profile types are drawn as a circle of diameter D with no rotation.
            Return New Gr3D_Circle(BM.D * project.GeneralInfo.ConvDX, 0, MyColor)
        ElseIf BM.Type = steelProfileType.ANCHOR_BAR Then
            Return New Gr3D_rectangular(BM.bf * project.GeneralInfo.ConvDX, BM.D * project.GeneralInfo.ConvDX, (BM.Rotation / 360) * 2 * Math.PI, MyColor)

        ElseIf BM.Type = steelProfileType.RectangularTube Then
            Return New Gr3D_rectangular(BM.bf * project.GeneralInfo.ConvDX, BM.D * project.GeneralInfo.ConvDX, (BM.Rotation / 360) * 2 * Math.PI, MyColor)
        End If
    End Function

    ''' <summary>
    ''' Rectangular timber passes D first and b second; any other section type is drawn as a circle
    ''' of diameter D.
    ''' </summary>
    Public Function GetTimberSectionGraphics(ByRef o As TimberSection, ByRef MyColor As Color) As Graphics3DbeamSection

        If o.SectionType = SectionTypeWood.RECTANGULAR Then
            Return New Gr3D_rectangular(o.D * project.GeneralInfo.ConvDX, o.b * project.GeneralInfo.ConvDX, 0, MyColor)
        Else
            Return New Gr3D_Circle(o.D * project.GeneralInfo.ConvDX, 0, MyColor)
        End If

    End Function
    ''' <summary>
    ''' Every type code gives the same light-gray rectangle, with H first, Bf second and no
    ''' rotation.
    ''' </summary>
    Public Function GetConcreteSectionGraphics(ByRef o As ConcreteSection, ByRef MyColor As Color) As Graphics3DbeamSection
        Select Case o.Type
            Case 0
                Return New Gr3D_rectangular(o.H * project.GeneralInfo.ConvDX, o.Bf * project.GeneralInfo.ConvDX, 0, Color.LightGray)
            Case 1
                Return New Gr3D_rectangular(o.H * project.GeneralInfo.ConvDX, o.Bf * project.GeneralInfo.ConvDX, 0, Color.LightGray)
            Case Else
                Return New Gr3D_rectangular(o.H * project.GeneralInfo.ConvDX, o.Bf * project.GeneralInfo.ConvDX, 0, Color.LightGray)
        End Select

    End Function
    Public Sub ImportBuildings()



    End Sub

    Public Sub ImportBuildingsDK(ByRef nodeID As Integer)

    End Sub

    Public Function ImportBuildingDeepEX(ByRef B As Building, ByRef ID As String, ByRef nodeID As Integer) As FEbuilding3D

    End Function

    ''' <summary>
    ''' Adds each extruded structure that lies inside the model's XY box; ID advances for every
    ''' structure, including skipped ones, so names keep the project index, and the third structure
    ''' is EXSTR_2 even when the first is outside.
    ''' </summary>
    Public Sub ImportExtrudedStructuresDK(ByRef nodeID As Integer)

        Dim ID As Integer = -1

        For Each B As ExtrudedStructure In project.ExtrudedStructures
            ID = ID + 1
            If B.IsWithinBoxLimits(project.FEM3D_modelproperties.Xmin, project.FEM3D_modelproperties.Xmax, project.FEM3D_modelproperties.Ymin, project.FEM3D_modelproperties.Ymax) Then
                buildings.Add(ImportExtrudedStructureDeepEX(B, "EXSTR_" & ID, nodeID))
            End If
        Next

    End Sub

    Public Function ImportExtrudedStructureDeepEX(ByRef B As ExtrudedStructure, ByRef ID As String, ByRef nodeID As Integer) As FEbuilding3D

    End Function


    ''' <summary>
    ''' Imports each footing under the name ID_BASE_index; a footing that returns Nothing is not
    ''' added but still uses up its index.
    ''' </summary>
    Public Sub ImportFootings3D(ByRef FL As List(Of Footing), ByRef ID_BASE As String, ByRef nodeID As Integer)

        Dim ID_ As Integer = -1

        For Each F As Footing In FL
            ID_ = ID_ + 1
            Dim FT As FEfoundation3D = ImportFooting3DDeepEX(F, ID_BASE & "_" & ID_, nodeID)
            If Not FT Is Nothing Then
                foundations.Add(FT)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Builds one footing as a slab foundation carrying per-stage pressure loads, then adds its
    ''' piles.
    ''' </summary>
    Public Function ImportFooting3DDeepEX(ByRef F As Footing, ByRef ID As String, ByRef nodeID As Integer) As FEfoundation3D

        'prepare the loading conditions

        Dim Nst As Integer = project.MaxNumberOfStages()

        Dim iSTAGE(Nst) As Boolean
        Dim Nload(Nst) As Double
        Dim Vxload(Nst) As Double
        Dim Vyload(Nst) As Double
        Dim zero(Nst) As Double

        Dim Awal As Double = F.Area
        ' The footing's stage arrays are read with a clamped index, and forces are divided by the
        ' footing area to give pressures; P = 200 on an area of 4 gives 50.
        For k As Integer = 0 To Nst
            Dim j As Integer = Math.Min(k, F.IsActive.GetUpperBound(0))
            iSTAGE(k) = F.IsActive(j)
            Vxload(k) = F.Vx(j) / Awal
            Vyload(k) = F.Vy(j) / Awal
            Nload(k) = F.P(j) / Awal
        Next

        Dim XC() As Double
        Dim YC() As Double
        F.GenerateCoordinatePath(XC, YC)

        'generate the FE stack model
        Dim foundationSLB As FEslab3D

        Dim F_temp As New List(Of FEnode3D)
        F_temp = GenerateFEnodePerimeters(XC, YC, F.z, nodeID)

        ' E and Poisson's ratio come from the first concrete of Project3D rather than from the
        ' footing, with the same unit conversion as for basement walls.
        Dim modE As Double = Project3D.Concrete(0).E

        If project.GeneralInfo.UnitSystem = UnitSystemType.EU Then
            modE = modE / (project.GeneralInfo.ConvDX ^ 2)
        Else
            modE = modE * project.GeneralInfo.ConvE
        End If


        foundationSLB = New FEslab3D(ID & "_" & "FTSLB", F_temp, F.T, modE, Project3D.Concrete(0).v, 0, 5, iSTAGE, True, {1, 0, 0}, {0, 1, 0})
        ' Each active stage adds its own area load whose activity flag is set only at that stage,
        ' while the full per-stage force arrays are passed each time; with stages 1 and 3 active,
        ' two loads are added.
        For i As Integer = 0 To Nstages
            Dim pl(Nstages) As Boolean
            pl(i) = True
            If iSTAGE(i) Then
                foundationSLB.arealoads.Add(New FEslabAreaload3D(foundationSLB.getPerimeter(), Vxload, Vyload, Nload, zero, zero, zero, pl, foundationSLB.meshTriangles, 100))
            End If

        Next


        ' The foundation wraps the slab, and the piles are then added using the same stage mask
        ' and node counter.
        Dim myFT As New FEfoundation3D(ID, foundationSLB, False)
        AddPilesToFEfoundation(F, myFT, iSTAGE, nodeID)


        'with the pile position build the foundation

        Return myFT


    End Function
End Class
