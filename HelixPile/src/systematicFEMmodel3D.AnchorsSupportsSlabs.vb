' Converts the project's anchors, support elements and 3D slabs into finite-element objects and
' appends them to the model's Tiebacks, Anchors, piles, slabs and arb_Volumes collections.
' ImportSupportElementGroups sends each support element, by type, to a tieback, strut or pile
' builder. Each builder copies the element's per-stage activation flags and adds spring
' connections to slabs or struts, partly through AddBeamFEconnectionToElement. ImportSlabs builds
' a shell at each slab's centre elevation and connects it to basement walls or wall segments whose
' vertical range contains that elevation. It then attaches loads and holes and, when requested, an
' extruded concrete volume. NodeID is passed by reference through this chain to
' FootingPileToFEMpile and the slab load helpers.
Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress.Utils

Partial Friend Class systematicFEMmodel3D


    ''' <summary>
    ''' For each project anchor, reads cable and grout data into the shared locals, then builds a
    ''' tieback when the anchor has no end tag, or otherwise a two-node anchor between its start and
    ''' end tags. The tieback branch reads L(0) to L(2), while the anchor branch reads only L(0) and
    ''' L(1).
    ''' </summary>
    Public Sub ImportAnchors()
        Dim Ea, EpA, LFree, LBond, f_cu As Double
        For Each anc As MOD_Anchors3D.Anchor3D In project.Anchors3D
            ' r scales f_cu into the three grout strength arguments below: r*f_cu twice and
            ' 2*r*f_cu once. For example, f_cu = 30 gives 7.5, 7.5 and 15.
            Dim r As Double = 0.25
            ' Both results come back through ByRef arguments, which this call takes in the order
            ' EpA, Ea.
            anc.GetTiebackEAFEM3D(EpA, Ea)
            anc.GetTiebackEAgroutFEM3D(LBond, LFree, f_cu)
            Dim L As List(Of MOD_NodeClass.NODE) = anc.GetStartEndNodes(project.DesignSections, project.NODES, 0, project.WaleSegments, project.WallPerimeters, True, project)
            ' An empty end tag means the anchor is not tied to a second structural item, so it is
            ' modelled as a tieback ending in soil.
            If anc.getEndTagFEM(True) = "" Then
                'contains only one free node
                Dim tmpFEtieback As FEtieback3D = New FEtieback3D(anc.Tag, anc.getStartTagFEM(True, project), L(0).X, L(0).Y, L(0).Z, Math.Round(L(1).X, 8), Math.Round(L(1).Y, 8), Math.Round(L(1).Z, 8), Math.Round(L(2).X, 8), Math.Round(L(2).Y, 8), Math.Round(L(2).Z, 8), anc.IsActive, New Gr3D_Circle(Project3D.Tiebacks(anc.TB_Index).Dfix * project.GeneralInfo.ConvDX, 0, Color.LightGray), Nstages)
                With tmpFEtieback
                    ' The second argument is derived from the free length: LFree / 2 / 1.15, so
                    ' LFree = 9.2 gives 4.0.
                    .ModifyGroutingProperties(LFree, LFree / 2 / 1.15, LBond, r * f_cu, r * f_cu, 2 * r * f_cu, 0.0#)
                    .ModifyCableProperties(Ea, EpA)
                    ' Prestress is added only when the anchor is flagged as prestressed; otherwise
                    ' the element has no initial load.
                    If anc.IsPrestressed Then .AddPrestressAtInstallation(anc.Prestress)
                End With
                Tiebacks.Add(tmpFEtieback)
            Else
                Dim tmpFEanchor As FEanchor3D = New FEanchor3D(anc.Tag, anc.getStartTagFEM(True, project), anc.getEndTagFEM(True), L(0).X, L(0).Y, L(0).Z, L(1).X, L(1).Y, L(1).Z, anc.IsActive)
                With tmpFEanchor
                    .modifyProperties(Ea, EpA)
                    If anc.IsPrestressed Then .AddPrestressAtInstallation(anc.Prestress)
                End With
                Anchors.Add(tmpFEanchor)
            End If
        Next
    End Sub
    ''' <summary>
    ''' The stage count is read once and shared by every element. NodeID is passed by reference so
    ''' that numbering carries across all groups.
    ''' </summary>
    Public Sub ImportSupportElementGroups(ByRef NodeID As Integer)
        Dim nst As Integer = project.MaxNumberOfStages()
        For Each SM As MOD_SupportElementGroup.SupportElementGroup In Me.project.SupportElementGroups
            For Each C As MOD_SupportElement.SupportElement In SM.Items
                ImportSupportElement(C, nst, NodeID)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Types other than the three cases listed fall through without creating any element.
    ''' </summary>
    Public Sub ImportSupportElement(ByRef o As MOD_SupportElement.SupportElement, ByRef nST As Integer, ByRef NodeID As Integer)
        Select Case o.Type
            Case MOD_SupportElement.SupportElementType.TiebackType
                ImportSupportElementTiebackType(o, nST)
            Case MOD_SupportElement.SupportElementType.StrutType
                ImportSupportElementStrutType(o, nST, NodeID)
            Case MOD_SupportElement.SupportElementType.pileType
                ImportSupportElementPileType(o, nST, NodeID)
        End Select
    End Sub
    ''' <summary>
    ''' Builds a tieback only when GetDrawNodesTieback returns exactly three nodes; any other count
    ''' adds nothing.
    ''' </summary>
    Public Sub ImportSupportElementTiebackType(ByRef o As MOD_SupportElement.SupportElement, ByRef nST As Integer)
        Dim DrawNodes As New List(Of MOD_NodeClass.NODE)
        DrawNodes = o.GetDrawNodesTieback
        Dim Ea, EpA, LFree, LBond, f_cu As Double
        If DrawNodes.Count = 3 Then
            Dim SttagCode As String = o.ConnectStartItemTag
            ' A start connection to the bottom of a base slab moves node 0 along the path towards
            ' node 2 until it reaches the slab's bottom elevation, so the tieback starts at the
            ' slab underside. Other connections, and non-base slabs, leave node 0 unchanged.
            If SttagCode <> "" Then
                Select Case o.ConnectionTypeStart
                    Case MOD_ENUMS.SupportConnection.supportToSlabBottom
                        Dim slab As MOD_Slabs3D.Slab3D = MOD_Slabs3D.Slab3D.ReturnFromTag(Project3D.Slabs3D, o.ConnectStartItemTag)
                        If slab IsNot Nothing Then
                            If slab.IsBaseSlab = True Then
                                DrawNodes(0).OffsetNodeAlongPathForElevation(DrawNodes(0), DrawNodes(2), slab.GetBottomElevation(project.Surfaces3D, project.DesignSections, project))
                            End If
                        End If
                End Select
            End If
            ' The array runs from 0 to nST inclusive, giving one flag for each stage.
            Dim ltbIsActive(nST) As Boolean
            For i As Integer = 0 To nST
                ltbIsActive(i) = o.IsActive(i)
            Next
            ' SectionIndex selects the tieback section whose Dfix sets the size of the display
            ' circle.
            Dim tmpFEtieback As FEtieback3D = New FEtieback3D(o.Tag, SttagCode, DrawNodes(0).X, DrawNodes(0).Y, DrawNodes(0).Z, Math.Round(DrawNodes(1).X, 8), Math.Round(DrawNodes(1).Y, 8), Math.Round(DrawNodes(1).Z, 8), Math.Round(DrawNodes(2).X, 8), Math.Round(DrawNodes(2).Y, 8), Math.Round(DrawNodes(2).Z, 8), ltbIsActive, New Gr3D_Circle(Project3D.Tiebacks(o.SectionIndex).Dfix * project.GeneralInfo.ConvDX, 0, Color.LightGray), Nstages)
            o.GetTiebackEAFEM3D(EpA, Ea)
            o.GetTiebackEAgroutFEM3D(LBond, LFree, f_cu)
            ' cfollowing = 1 leaves the bond length unchanged when it is passed to the grout
            ' properties.
            Dim cfollowing As Double = 1
            Dim r As Double = 0.25
            With tmpFEtieback
                .ModifyGroutingProperties(LFree, LFree / 2 / 1.15, cfollowing * LBond, r * f_cu, r * f_cu, 2 * r * f_cu, 0.0#)
                .ModifyCableProperties(Ea, EpA)
                ' The loop stops at the first active stage whether or not that stage is
                ' prestressed. Only that stage's ReturnPress value can therefore become the
                ' installation prestress.
                For i As Integer = 0 To nST
                    If o.IsActive(i) Then
                        If o.IsPrestressed(i) Then
                            .AddPrestressAtInstallation(CDbl(o.ReturnPress(i)))
                        End If
                        Exit For
                    End If
                Next
            End With
            Tiebacks.Add(tmpFEtieback)
        End If
    End Sub
    ''' <summary>
    ''' Converts the element's footing pile into an FE pile with the element's stage flags. Any slab
    ''' or connector springs are attached to its first segment before the pile is added to piles.
    ''' </summary>
    Public Sub ImportSupportElementPileType(ByRef o As MOD_SupportElement.SupportElement, ByRef nST As Integer, ByRef NodeID As Integer)
        Dim stNode As MOD_NodeClass.NODE = o.StartNode.Clone
        Dim enNode As MOD_NodeClass.NODE = o.EndNode.Clone
        Dim SttagCode As String = o.ConnectStartItemTag
        Dim p As MOD_Footings.FootingPile = o.MyPile
        Dim s_ActStatusString(nST) As Boolean
        For i As Integer = 0 To nST
            s_ActStatusString(i) = o.IsActive(i)
        Next
        Dim pile As FEpile3D = FootingPileToFEMpile(p, 0, "", s_ActStatusString, 0.0, NodeID, o.Tag)
        Select Case o.ConnectionTypeStart
            Case MOD_ENUMS.SupportConnection.supportToSlabBottom
                ' A slab-bottom start gets translational springs of 9e6 in all three directions.
                ' Its rotational springs are 0.5, or 9e5 when the pile is fixed, which makes the
                ' head nearly clamped.
                Dim kLin As Double = 9000000.0#
                Dim kRot As Double = 0.5
                If o.MyPile.PileIsFixed Then
                    kRot = 900000.0#
                End If
                pile.pileSegments(0).addBeamToSlabConnection(SttagCode, 2, kLin, kLin, kLin, kRot, kRot, kRot)
        End Select
        ' Every extra connector is applied to pileSegments(0) only.
        For Each j As MOD_SupportElement.ElementConnector In o.MyConnections
            AddBeamFEconnectionToElement(j, pile.pileSegments(0), project)
        Next
        piles.Add(pile)
    End Sub
    ''' <summary>
    ''' Builds a strut beam whose section properties come from a temporary Strut3DD set up with the
    ''' support's section index.
    ''' </summary>
    Public Sub ImportSupportElementStrutType(ByRef o As MOD_SupportElement.SupportElement, ByRef nST As Integer, ByRef NodeID As Integer)
        Dim stNode As MOD_NodeClass.NODE = o.StartNode.Clone
        Dim enNode As MOD_NodeClass.NODE = o.EndNode.Clone
        Dim SttagCode As String = o.ConnectStartItemTag
        Dim p As MOD_Footings.FootingPile = o.MyPile
        Dim s_ActStatusString(nST) As Boolean
        For i As Integer = 0 To nST
            s_ActStatusString(i) = o.IsActive(i)
        Next
        ' The Strut3DD serves only to compute properties. SetFEMProperties fills the ByRef locals
        ' declared on the next lines, which are then copied into the beam.
        Dim FEstrut As MOD_Struts3D.Strut3DD = New MOD_Struts3D.Strut3DD
        FEstrut.StrutSectionType = 0 'defines that the support item to be drawn has a predefined section
        FEstrut.SP_Index = o.MySupport.Index
        Mod_Math.Array_Copy(s_ActStatusString, FEstrut.IsActive, -1)
        Dim Area, Vy, Vz, d, Qactive, FckCube, Ey, E, Fy As Double
        FEstrut.SetFEMProperties(project, E, FckCube, Ey, Area, Vy, Vz, Qactive, d, Fy)
        Dim tmpFEbeam As FEgenericBeam3D = New FEgenericBeam3D(o.Tag, 0, stNode.X, stNode.Y, stNode.Z, enNode.X, enNode.Y, enNode.Z, s_ActStatusString, geStrutSectionTo3Dgraphics(FEstrut.StrutSectionType, FEstrut.SP_Index, d), False)
        tmpFEbeam.ModifyProperties(Area, Vy, E, Ey, FckCube, Vz, d, Qactive)
        ' The start and end are checked independently. Each end whose connection code is 103 or
        ' 120 gets a slab spring with 9e6 translational and 0.5 rotational stiffness, using
        ' ConnectStartItemTag or ConnectEndItemTag respectively.
        Select Case o.ConnectionTypeStart
            Case 103, 120
                Dim kLin As Double = 9000000.0#
                Dim kRot As Double = 0.5
                tmpFEbeam.addBeamToSlabConnection(SttagCode, 2, kLin, kLin, kLin, kRot, kRot, kRot)
        End Select
        Select Case o.ConnectionTypeEnd
            Case 103, 120
                Dim kLin As Double = 9000000.0#
                Dim kRot As Double = 0.5
                tmpFEbeam.addBeamToSlabConnection(o.ConnectEndItemTag, 2, kLin, kLin, kLin, kRot, kRot, kRot)
        End Select

        For Each j As MOD_SupportElement.ElementConnector In o.MyConnections
            AddBeamFEconnectionToElement(j, tmpFEbeam, project)
        Next
    End Sub
    ''' <summary>
    ''' Looks up the connected strut or slab by tag in P3 and adds a spring connection only if the
    ''' item is found. The X, Y and Z of the two returned nodes serve as the translational and
    ''' rotational stiffness triplets.
    ''' </summary>
    Public Sub AddBeamFEconnectionToElement(ByRef c As MOD_SupportElement.ElementConnector, ByRef bm As FEgenericBeam3D, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim ks As MOD_NodeClass.NODE = c.ReturnKxKyKz
        Dim kr As MOD_NodeClass.NODE = c.ReturnRotationKxKyKz
        Select Case c.ConnectedItemType
            Case MOD_ENUMS.SupportConnection.supportToStrutTop
                Dim p As MOD_Struts3D.Strut3DD = MOD_Struts3D.Strut3DD.ReturnFromTag(P3.Struts3D, c.ConnectionItemTag)
                If p IsNot Nothing Then bm.addBeamToBeamConnectionSprings(p.Tag, ks.X, ks.Y, ks.Z, kr.X, kr.Y, kr.Z)
            Case MOD_ENUMS.SupportConnection.supportToSlabBottom
                Dim slab As MOD_Slabs3D.Slab3D = MOD_Slabs3D.Slab3D.ReturnFromTag(P3.Slabs3D, c.ConnectionItemTag)
                If slab IsNot Nothing Then bm.addBeamToSlabConnection(slab.Tag, 2, ks.X, ks.Y, ks.Z, kr.X, kr.Y, kr.Z)
        End Select
    End Sub
    Public Function GetTiebackEA()
    End Function
    ''' <summary>
    ''' For each project slab, in index order k, builds the shell, its wall connections, loads,
    ''' holes and optional volume. The steps after the shell rely on slabs(slabs.Count - 1) being
    ''' the shell just added.
    ''' </summary>
    Public Sub ImportSlabs(ByRef nST As Integer, ByRef NodeID As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode)

        For k As Integer = 0 To project.Slabs3D.Count - 1
            Dim tmpSlab3d As MOD_Slabs3D.Slab3D = project.Slabs3D(k)
            ' Shell nodes lie on the slab's centre plane at Z_level, not at its top or bottom.
            Dim Z_level As Double = tmpSlab3d.GetCenterElevation(project.Surfaces3D, project)
            Dim Zsurface As Double = tmpSlab3d.GetBottomElevation(project.Surfaces3D, project.DesignSections, project)
            Dim nodes As New List(Of FEnode3D)
            Dim Zsurface_Top As Double = tmpSlab3d.GetTopElevation(project.Surfaces3D, project.DesignSections, project)
            ' nPts is the last index, not the count, so each array below has one entry per
            ' perimeter point.
            Dim nPts As Integer = project.Perimeters3D(tmpSlab3d.PER_Index).PTS.Count - 1
            Dim xTop(nPts) As Double
            Dim yTop(nPts) As Double
            Dim zTop(nPts) As Double
            Dim xBot(nPts) As Double
            Dim yBot(nPts) As Double
            Dim zBot(nPts) As Double
            For ip As Integer = 0 To nPts
                Dim pNode As MOD_RC_Slab.Node3D = project.ReturnNode3DfromPerimeterPointInfo(project.Perimeters3D(tmpSlab3d.PER_Index).PTS(ip), 0)
                Dim xN As Double = pNode.X
                Dim yN As Double = pNode.Y
                Dim zN As Double = Z_level
                nodes.Add(New FEnode3D(0, xN, yN, zN, 0))
                xTop(ip) = xN
                yTop(ip) = yN
                ' Top and bottom faces are offset by half the converted thickness. For example, H
                ' = 0.4, ConvDX = 1 and Z_level = -2 give a top of -1.8 and a bottom of -2.2.
                zTop(ip) = Z_level + project.Slabs(tmpSlab3d.SL_Index).H * project.GeneralInfo.ConvDX / 2
                xBot(ip) = xN
                yBot(ip) = yN
                zBot(ip) = Z_level - project.Slabs(tmpSlab3d.SL_Index).H * project.GeneralInfo.ConvDX / 2
            Next
            ' Takes the first wall perimeter that shares the slab's perimeter index. If none
            ' matches, the value stays -1 and every wall-segment and basement-wall connection
            ' below is skipped.
            Dim WallPerimTagInd As Integer = -1
            For i = 0 To project.WallPerimeters.Count - 1
                If project.WallPerimeters(i).PER_Index = tmpSlab3d.PER_Index Then
                    WallPerimTagInd = i
                    Exit For
                End If
            Next
            ' Stages beyond the slab's own flag array reuse its last entry. A slab with flags for
            ' stages 0 to 3 and a maximum of 5 stages copies stage 3 into stages 4 and 5.
            Dim IsActive(project.MaxNumberOfStages) As Boolean
            For i As Integer = 0 To project.MaxNumberOfStages()
                Dim p As Integer = Math.Min(i, tmpSlab3d.IsActive.GetUpperBound(0))
                IsActive(i) = tmpSlab3d.IsActive(p)
            Next
            Dim IsBase As Boolean = tmpSlab3d.IsBaseSlab
            Dim isSealed As Boolean = tmpSlab3d.SealAfterStage <> 0
            Dim t As Double = project.Slabs(tmpSlab3d.SL_Index).H * project.GeneralInfo.ConvDX
            Dim E As Double = project.Concrete(project.Slabs(tmpSlab3d.SL_Index).ConcMatIndex).E
            ' Unit system 1 divides E by ConvDX squared; any other system multiplies it by ConvE.
            If project.GeneralInfo.UnitSystem = 1 Then
                E = E / project.GeneralInfo.ConvDX ^ 2
            Else
                E = E * project.GeneralInfo.ConvE
            End If
            Dim v As Double = project.Concrete(project.Slabs(tmpSlab3d.SL_Index).ConcMatIndex).v
            Dim linspring As Double = 0.0
            ' The shell gets no linear edge spring and a rotational spring of three times the
            ' model's cref_Slab.
            Dim rotspring As Double = 3 * project.FEM3D_modelproperties.cref_Slab
            ' When the slab is also modelled as a volume, the shell's E drops to one thousandth.
            ' The extruded volume built at the end of this loop is tied to this shell.
            If tmpSlab3d.ModelAsVolumeElement Then E = E * 0.001
            slabs.Add(New FEslab3D(tmpSlab3d.Tag, nodes, t, E, v, linspring, rotspring, IsActive, tmpSlab3d.IsBaseSlab, New Double() {1, 0, 0}, New Double() {0, 1, 0}))

            ' FEmIndex is the index of the shell just added, which receives the edge connections
            ' below.
            Dim FEmIndex As Integer = slabs.Count - 1
            ' Rotational connector stiffness defaults to vstoppedDefault (1.0) and becomes 30000
            ' only for ConnectionType 1. Vertical stiffness is 9e7 unless VerticalConnection is 1,
            ' which gives 0.1.
            Dim EstoppedDefault As Double = 30000
            Dim vstoppedDefault As Double = 1.0
            Dim Estoppedliner As Double = 90000000.0
            Dim vstoppedliner As Double = 0.1
            Dim pIntList As New List(Of MOD_Perimeters3D.PerimeterPointInfo)
            For Each p As MOD_Perimeters3D.PerimeterPointInfo In project.Perimeters3D(tmpSlab3d.PER_Index).PTS
                pIntList.Add(p.clone)
            Next

            ' Closes the perimeter by repeating the first point when the last tag differs. Points
            ' A, B, C, D become A, B, C, D, A, so the loop below visits all four edges.
            If pIntList(0).NodeTAG <> pIntList(pIntList.Count - 1).NodeTAG Then
                pIntList.Add(pIntList(0).clone)
            End If
            For jj As Integer = 1 To pIntList.Count - 1
                Dim Node1, Node2 As Node3D
                Node1 = project.ReturnNode3DfromPerimeterPointInfo(pIntList(jj - 1), 0)
                Node2 = project.ReturnNode3DfromPerimeterPointInfo(pIntList(jj), 0)
                ' Wall segments are matched to the current edge in plan. The basement-wall list
                ' depends only on the slab tag, so it is the same for every edge.
                Dim S As List(Of MOD_WallPerimeters.WallSegment) = MOD_WallPerimeters.WallPerimeter.ListOfWallSegmentsWithMatchingNodesPlan(Node1, Node2, project)
                Dim ListBasementWalls As List(Of MOD_BasementWall.BasementWall) = MOD_BasementWall.BasementWall.ListOfBasementwallsConnectedToSlab(project.BasementWalls, tmpSlab3d.Tag)
                ' With no basement walls, ConnectionType 3 skips all connections. Otherwise the
                ' shell connects to the first segment whose range from Zstart to Zend contains
                ' Z_level. For example, a start vertex at Z = 0 with a base wall length of 8
                ' covers -8 to 0, so a slab at -3 connects.
                If ListBasementWalls.Count = 0 Then
                    If tmpSlab3d.ConnectionType <> 3 AndAlso S.Count > 0 Then     'check if the other wall ends exactly where the slab begins
                        For Each v1 As MOD_WallPerimeters.WallSegment In S
                            If WallPerimTagInd >= 0 Then
                                Dim Zend As Double = v1.GetStartVertexDX(project.NODES, project.NODES_VAR).Z
                                Dim Zstart As Double = Zend - v1.ReturnBaseWallLength(project.WallPerimeters(WallPerimTagInd), project.DesignSections)
                                Dim EstoppedConnector As Double = vstoppedDefault
                                If tmpSlab3d.ConnectionType = 1 Then
                                    EstoppedConnector = EstoppedDefault
                                End If
                                Dim VerticalConnnector As Double = Estoppedliner
                                If tmpSlab3d.VerticalConnection = 1 Then
                                    VerticalConnnector = vstoppedliner
                                End If
                                If Z_level <= Zend And Z_level >= Zstart Then
                                    slabs(FEmIndex).addSlabToSlabConnection(v1.Tag, 2, 90000000.0, 90000000.0, VerticalConnnector, EstoppedConnector, EstoppedConnector, EstoppedConnector)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Else
                    ' Basement walls are tried first, and the first one whose ZBASE to ZTOP range
                    ' contains Z_level is connected.
                    Dim IsFound As Boolean = False
                    If tmpSlab3d.ConnectionType <> 3 Then
                        For Each v1 As MOD_BasementWall.BasementWall In ListBasementWalls
                            If WallPerimTagInd >= 0 Then
                                Dim Zend As Double = v1.ZTOP
                                Dim Zstart As Double = v1.ZBASE
                                If Z_level <= Zend And Z_level >= Zstart Then
                                    Dim EstoppedConnector As Double = vstoppedDefault
                                    If tmpSlab3d.ConnectionType = 1 Then
                                        EstoppedConnector = EstoppedDefault
                                    End If
                                    Dim VerticalConnnector As Double = Estoppedliner
                                    If tmpSlab3d.VerticalConnection = 1 Then
                                        VerticalConnnector = vstoppedliner
                                    End If
                                    slabs(FEmIndex).addSlabToSlabConnection(v1.TAG, 2, 90000000.0, 90000000.0, VerticalConnnector, EstoppedConnector, EstoppedConnector, EstoppedConnector)
                                    IsFound = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    ' The wall-segment fallback runs when no basement wall was connected,
                    ' including when ConnectionType is 3. It adds a connection for every matching
                    ' segment rather than stopping at the first.
                    If Not IsFound AndAlso S.Count > 0 Then     'check if the other wall ends exactly where the slab begins
                        For Each v1 As MOD_WallPerimeters.WallSegment In S
                            If WallPerimTagInd >= 0 Then
                                Dim Zend As Double = v1.GetStartVertexDX(project.NODES, project.NODES_VAR).Z
                                Dim Zstart As Double = Zend - v1.ReturnBaseWallLength(project.WallPerimeters(WallPerimTagInd), project.DesignSections)
                                If Z_level <= Zend And Z_level >= Zstart Then
                                    Dim EstoppedConnector As Double = vstoppedDefault
                                    If tmpSlab3d.ConnectionType = 1 Then
                                        EstoppedConnector = EstoppedDefault
                                    End If
                                    Dim VerticalConnnector As Double = Estoppedliner
                                    If tmpSlab3d.VerticalConnection = 1 Then
                                        VerticalConnnector = vstoppedliner
                                    End If
                                    slabs(FEmIndex).addSlabToSlabConnection(v1.Tag, 2, 90000000.0, 90000000.0, VerticalConnnector, EstoppedConnector, EstoppedConnector, EstoppedConnector)
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            'check for area loads and handling in FE
            If Project3D.Slabs3D(k).MyAreaLoads.Count > 0 Then
                ' Loads are read from Project3D.Slabs3D using the same index k as the geometry and
                ' attached to the shell just created.
                For Each ld As MOD_WallLoad3D.WallAreaLoad3D In Project3D.Slabs3D(k).MyAreaLoads
                    AddFEslabAreaLoad3D(slabs(slabs.Count - 1), ld, Z_level, NodeID, tempUserCode, nST, Project3D.Slabs3D(k))
                Next
            End If
            If Project3D.Slabs3D(k).MyLinearLoads.Count > 0 Then
                For Each ld As MOD_LineLoading.LinearLoad In Project3D.Slabs3D(k).MyLinearLoads
                    AddFEslabLinearLoad3D(slabs(slabs.Count - 1), ld, Z_level, NodeID, tempUserCode, nST, Project3D.Slabs3D(k))
                Next
            End If

            If Project3D.Slabs3D(k).MyLoadGroups.Count > 0 Then
                For Each ld As MOD_LoadGroup.LoadGroup In Project3D.Slabs3D(k).MyLoadGroups
                    AddFEslabPointLoad3D(slabs(slabs.Count - 1), ld, Z_level, NodeID, tempUserCode, nST, Project3D.Slabs3D(k))
                Next
            End If

            ' Holes are applied to the shell only after its connections and loads are in place.
            importHolesonSlab(Project3D.Slabs3D(k), slabs(slabs.Count - 1), Z_level)

            If tmpSlab3d.ModelAsVolumeElement Then
                Dim SlabVolume As FEgenericExtrudedVolume3D
                ' The volume's tag is the slab tag prefixed with V3D_, and it uses the top and
                ' bottom outlines gathered earlier.
                Dim VolTag As String = "V3D_" & tmpSlab3d.Tag
                SlabVolume = New FEgenericExtrudedVolume3D(VolTag, xTop, yTop, zTop, xBot, yBot, zBot, IsActive, tmpSlab3d.IsBaseSlab)
                Dim GammaC As Double = project.Concrete(Project3D.Slabs(tmpSlab3d.SL_Index).ConcMatIndex).g
                With SlabVolume
                    ' The material index places concrete after the soil materials, as Soils.Count
                    ' - 1 plus ConcMatIndex. The body force acts straight down with a magnitude of
                    ' the concrete's g.
                    .modifyProperties(Project3D.Soils.Count - 1 + Project3D.Slabs(tmpSlab3d.SL_Index).ConcMatIndex, 2.2, New Double() {0.1, 0.1, 0.1}, New Double() {0, 0, -GammaC})
                End With
                ' slabs.Last is the shell from this iteration; it is tied to the volume with 9e7
                ' springs in all three directions.
                slabs.Last.addSlabToVolumeConnection(SlabVolume.tag, 1, 90000000.0, 90000000.0, 90000000.0)
                arb_Volumes.Add(SlabVolume)
            End If
        Next
    End Sub

End Class
