' Turns the project's wall segments, basement walls and walers into finite-element slabs and beams
' on the shared walls and walers lists, together with their holes, per-stage activity and spring
' connections. Wall-element slabs get their tags fixed when they are created, and the later
' connection steps find slabs only through those tags via getComponent, so slabs must exist before
' their side connections are added. Basement walls are built in one pass and linked in a second
' pass. Each waler becomes a beam that is tied to its wall slab or to the wall piles, shifted off
' the wall and linked to neighbouring walers, with per-call TAG_CONNECTED lists so each pair is
' joined once.
Partial Class systematicFEMmodel3D

    ''' <summary>
    ''' Adds one FEslabHole3D to wallFE for each cut whose global outline has more than two points;
    ''' shorter outlines are skipped without notice.
    ''' </summary>
    Sub importHolesonWall(ByRef wallsegment As MOD_WallPerimeters.WallSegment, ByRef wallFE As FEslab3D)


        Dim X() As Double, Y() As Double, Z() As Double


        For i As Integer = 0 To wallsegment.Cuts.Count - 1


            ' The cut outline is converted to model coordinates, so hole vertices line up with the
            ' slab nodes, which are also in global coordinates.
            Dim cut_global As List(Of MOD_RC_Slab.Node3D) = wallsegment.GenerateGlobalCutCoordinates(wallsegment.Cuts(i), project)
            If cut_global.Count > 2 Then

                'assign stage activity for holes
                Dim status(Nstages) As Boolean
                ' status has Nstages+1 entries (indices 0 to Nstages); a stage with no stage
                ' condition for the cut keeps the default False, so the hole is inactive there.
                For istage As Integer = 0 To Nstages
                    Dim cutex As MOD_ItemStageProperties.ItemStageProperties = wallsegment.Cuts(i).outer.ReturnItemStageCondition(istage)
                    If cutex IsNot Nothing Then
                        status(istage) = cutex.ReturnIsActiveState(False)
                    End If
                Next

                ' ReDim allocates new arrays for every cut, so the arrays passed to an earlier
                ' hole are not reused. They are sized from the outer perimeter point count and
                ' filled index by index from cut_global.
                ReDim X(wallsegment.Cuts(i).outer.PER.PT.Count - 1)
                ReDim Y(wallsegment.Cuts(i).outer.PER.PT.Count - 1)
                ReDim Z(wallsegment.Cuts(i).outer.PER.PT.Count - 1)

                For j As Integer = 0 To wallsegment.Cuts(i).outer.PER.PT.Count - 1
                    X(j) = cut_global(j).X
                    Y(j) = cut_global(j).Y
                    Z(j) = cut_global(j).Z
                Next

                wallFE.SlabHoles.Add(New FEslabHole3D(X, Y, Z, status))


            End If
        Next

    End Sub


    ''' <summary>
    ''' Builds the soil-interface outline from a wall perimeter. Perimeters with one or two segments
    ''' set useRinterface False and leave feperimeter unchanged. A perimeter with no segments passes
    ''' both checks and ends with empty coordinate arrays and useRinterface True.
    ''' </summary>
    Sub calculateRinterfaceOptions(ByRef useRinterface As Boolean, ByRef wallperimeter As MOD_WallPerimeters.WallPerimeter, ByRef feperimeter As FEperimeter3D)

        If wallperimeter.SEGS.Count = 1 Then
            useRinterface = False
            Exit Sub
        ElseIf wallperimeter.SEGS.Count = 2 Then
            useRinterface = False
            Exit Sub
        End If

        Dim X() As Double, Y() As Double, Z() As Double

        ReDim X(wallperimeter.SEGS.Count - 1)
        ReDim Y(wallperimeter.SEGS.Count - 1)
        ReDim Z(wallperimeter.SEGS.Count - 1)

        ' The outline takes one vertex per segment, the segment's start vertex, in segment order;
        ' for example, a four-segment perimeter gives a four-vertex FEperimeter3D.
        For iWS As Integer = 0 To wallperimeter.SEGS.Count - 1

            Dim topnode As MOD_NodeClass.NODE = wallperimeter.SEGS(iWS).GetStartVertexDX(project.NODES, project.NODES_VAR, True, project)
            X(iWS) = topnode.X
            Y(iWS) = topnode.Y
            Z(iWS) = topnode.Z
        Next

        feperimeter = New FEperimeter3D(X, Y, Z)
        useRinterface = True



    End Sub

    ''' <summary>
    ''' Creates one rectangular slab on walls for each WallElement3D of the segment. Each slab spans
    ''' the segment's plan line from start vertex to end vertex, between the element's Top and
    ''' Bottom elevations. It also registers interface tags and imports area loads for each new
    ''' slab.
    ''' </summary>
    Sub AddWallElement3DtoWallSegmentWalls(ByRef wseg As MOD_WallPerimeters.WallSegment, ByRef iWP As Integer, ByRef nST As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef nodeID As Integer, ByRef useRinterface As Boolean, ByRef slabtags As List(Of String), ByRef interfacegroupName As String)
        'groupname is the vertex label


        If wseg.SEGS Is Nothing Then Exit Sub
        If wseg.SEGS.Count = 0 Then Exit Sub


        ' TOPnode and BOTnode are the plan start and end vertices of the segment, not a top and a
        ' bottom; only their X and Y (plus Z for DL) are used.
        Dim TOPnode As MOD_NodeClass.NODE = wseg.GetStartVertexDX(project.NODES, project.NODES_VAR, True, project)
        Dim BOTnode As MOD_NodeClass.NODE = wseg.GetEndVertexDX(project.NODES, project.NODES_VAR, True)

        Dim DL As Double = Math.Sqrt((BOTnode.X - TOPnode.X) ^ 2 + (BOTnode.Y - TOPnode.Y) ^ 2 + (BOTnode.Z - TOPnode.Z) ^ 2)
        ' The mesh size passed to each slab is three times the slab reference size from the model
        ' properties.
        Dim dC As Double = 3 * project.FEM3D_modelproperties.cref_Slab

        For Each wseg_el As MOD_WallPerimeters.WallElement3D In wseg.SEGS 'loop elements that are not in Loc
            'Do Structure


            Dim iWallSection As Integer = wseg.WallSectionIndex


            ' An element can override the segment's section by tag; an unknown tag returns a
            ' negative index and falls back to the segment's main section.
            If wseg_el.UseMainWallSection = False Then

                iWallSection = MOD_Walls.Wall.ReturnIndexFromTag(project.WallSections, wseg_el.WallSectionTag)
                If iWallSection < 0 Then iWallSection = wseg.WallSectionIndex

            End If


            Dim w_section As MOD_Walls.Plate3Dproperties = MOD_Walls.Plate3DpropertyGenerator.GeneratePlate3DfromWallSection(project.WallSections(iWallSection), project.GeneralInfo, project, "")
            ' One activity flag per stage 0..nST, taken from the element's own stage manager
            ' rather than from the segment.
            Dim status(nST) As Boolean
            For i As Integer = 0 To nST
                status(i) = wseg_el.StageManager.IsActive(i)
            Next

            Dim SemiSlabNodes As New List(Of FEnode3D)

            ' Corner order is start-top, end-top, end-bottom, start-bottom, using the element's
            ' Top and Bottom as Z rather than the vertex elevations.
            SemiSlabNodes.Add(New FEnode3D(0, TOPnode.X, TOPnode.Y, wseg_el.Top, 0))
            SemiSlabNodes.Add(New FEnode3D(0, BOTnode.X, BOTnode.Y, wseg_el.Top, 0))
            SemiSlabNodes.Add(New FEnode3D(0, BOTnode.X, BOTnode.Y, wseg_el.Bottom, 0))
            SemiSlabNodes.Add(New FEnode3D(0, TOPnode.X, TOPnode.Y, wseg_el.Bottom, 0))


            ' An untagged element gets a generated tag, written back onto the element, so later
            ' tag lookups (side connections, waler connections) find this slab.
            If wseg_el.Tag = "" Then wseg_el.Tag = MOD_WallPerimeters.WallElement3D.GetNextTag()

            walls.Add(New FEslab3D(wseg_el.Tag, SemiSlabNodes, w_section.d, w_section, dC, status, True, {0, 0, 1}, {(BOTnode.X - TOPnode.X) / DL, (BOTnode.Y - TOPnode.Y) / DL, 0}))

            ' Only with an interface is the slab bound to interfacegroupName and its tag collected
            ' in the caller's slabtags list.
            If useRinterface = True Then

                System.Linq.Enumerable.Last(walls).Use_R_soil_interface(interfacegroupName)
                slabtags.Add(wseg_el.Tag)

            End If
            ' Last(walls) and walls(walls.Count - 1) both refer to the slab just added in this
            ' iteration; area loads use Nstages, not nST.
            System.Linq.Enumerable.Last(walls).renumberSurfaceMeshOrder()
            ImportAreaLoadsToMainWallSegment(wseg, walls(walls.Count - 1), Nstages, tempUserCode, nodeID)

        Next

    End Sub


    ''' <summary>
    ''' Links each element slab of seg1 side to side with the overlapping element slabs of seg2, or
    ''' with seg2's own slab. Translational springs are fixed at 90000000 and all three rotational
    ''' springs use kRval.
    ''' </summary>
    Sub AddWallElementSideConnections(ByRef seg1 As MOD_WallPerimeters.WallSegment, ByRef seg2 As MOD_WallPerimeters.WallSegment, ByRef kRval As Double, ByRef iWP As Integer) 'overload using constant
        'fix Side to Side conncetionsof wall  segments

        For Each wseg_el As MOD_WallPerimeters.WallElement3D In seg1.SEGS

            ' Indices into seg2.SEGS of elements that overlap this element.
            Dim wseg_el_side As List(Of Integer) = wseg_el.ListOfOverlapItems(seg2.SEGS)
            Dim TOPS As Double = seg2.GetTopElevationStart(project, iWP)
            Dim BOTS As Double = seg2.GetBottomElevationStart(project, iWP)

            ' -1 is added as a marker meaning "connect to seg2 itself" when this element overlaps
            ' seg2's start elevation range; it is resolved to seg2.Tag below.
            If wseg_el.ElementsOverlapSides(TOPS, BOTS) Then wseg_el_side.Add(-1)

            ' If no slab exists yet for this element's tag, the element gets no connections.
            Dim Slab1 As FEslab3D = getComponent(wseg_el.Tag)

            If wseg_el_side.Count > 0 AndAlso Slab1 IsNot Nothing Then
                For Each scon As Integer In wseg_el_side
                    Dim Tag2 As String = ""
                    If scon < 0 Then
                        Tag2 = seg2.Tag
                    Else
                        Tag2 = seg2.SEGS(scon).Tag
                    End If

                    ' Empty tags are skipped, as are tags with no built slab; Slab2 is fetched
                    ' only to confirm the target exists, and the connection itself is made by
                    ' Tag2.
                    If Tag2 <> "" Then

                        Dim Slab2 As FEslab3D = getComponent(Tag2)

                        If Slab2 IsNot Nothing Then

                            Slab1.addSlabToSlabConnection(Tag2, 2, 90000000, 90000000, 90000000, kRval, kRval, kRval) 'Side to Side conncetionsof wall  segments

                        End If

                    End If

                Next
            End If


        Next


    End Sub

    ''' <summary>
    ''' Same pairing and marker logic as the constant overload, but all six spring stiffnesses come
    ''' from the user-defined connection UserFix.
    ''' </summary>
    Sub AddWallElementSideConnections(ByRef seg1 As MOD_WallPerimeters.WallSegment, ByRef seg2 As MOD_WallPerimeters.WallSegment, ByRef UserFix As MOD_WallPerimeters.FEM3D_WallConnection, ByRef iWP As Integer)


        For Each wseg_el As MOD_WallPerimeters.WallElement3D In seg1.SEGS

            Dim wseg_el_side As List(Of Integer) = wseg_el.ListOfOverlapItems(seg2.SEGS)
            Dim TOPS As Double = seg2.GetTopElevationStart(project, iWP)
            Dim BOTS As Double = seg2.GetBottomElevationStart(project, iWP)

            If wseg_el.ElementsOverlapSides(TOPS, BOTS) Then wseg_el_side.Add(-1)

            Dim Slab1 As FEslab3D = getComponent(wseg_el.Tag)

            If wseg_el_side.Count > 0 AndAlso Slab1 IsNot Nothing Then
                For Each scon As Integer In wseg_el_side
                    Dim Tag2 As String = ""
                    If scon < 0 Then
                        Tag2 = seg2.Tag
                    Else
                        Tag2 = seg2.SEGS(scon).Tag
                    End If

                    If Tag2 <> "" Then

                        Dim Slab2 As FEslab3D = getComponent(Tag2)

                        If Slab2 IsNot Nothing Then

                            ' Translational Kx/Ky/Kz and rotational KxROT/kyROT/KzROT are passed
                            ' in that order, matching the constant overload's argument positions.
                            Slab1.addSlabToSlabConnection(Tag2, 2, UserFix.Kx, UserFix.Ky, UserFix.Kz, UserFix.KxROT, UserFix.kyROT, UserFix.KzROT) 'Side to Side conncetionsof wall  segments

                        End If

                    End If

                Next
            End If


        Next


    End Sub


    ''' <summary>
    ''' Builds basement walls in two passes. Walls with ConnectionTypeGeneral 0 become free-standing
    ''' slabs; all other walls go to ImportBasementWallConnectedToSlabs. Edge connections are added
    ''' only after every free wall is on the walls list.
    ''' </summary>
    Sub ImportBasementWalls(ByRef NodeID As Integer)

        If project.BasementWalls Is Nothing Then Exit Sub
        If project.BasementWalls.Count = 0 Then Exit Sub

        ' Shared by every edge of every free wall, so a wall pair joined from one side is not
        ' joined again from the other.
        Dim TAG_CONNECTED As New List(Of String)
        ' BASEMENTWallList (index into walls) and BASEMENTWallItems (source wall) are filled
        ' together, so equal positions describe the same wall.
        Dim BASEMENTWallList As New List(Of Integer)
        Dim BASEMENTWallItems As New List(Of MOD_BasementWall.BasementWall)

        For Each BW As MOD_BasementWall.BasementWall In project.BasementWalls

            If BW.ConnectionTypeGeneral = 0 Then

                Dim NodesBase As New List(Of FEnode3D)
                ' Corners run N1 base, N1 top, N2 top, N2 base, spanning ZBASE to ZTOP.
                NodesBase.Add(New FEnode3D(0, BW.N1.X, BW.N1.Y, BW.ZBASE, 0))
                NodesBase.Add(New FEnode3D(0, BW.N1.X, BW.N1.Y, BW.ZTOP, 0))
                NodesBase.Add(New FEnode3D(0, BW.N2.X, BW.N2.Y, BW.ZTOP, 0))
                NodesBase.Add(New FEnode3D(0, BW.N2.X, BW.N2.Y, BW.ZBASE, 0))

                ' Activity has MaxNumberOfStages+1 entries, one per stage index from 0.
                Dim IsActivestage(project.MaxNumberOfStages) As Boolean
                For K As Integer = 0 To project.MaxNumberOfStages
                    IsActivestage(K) = BW.IsActive(K)
                Next

                ' Thickness comes from the wall, and the material is always the first concrete in
                ' project.Concrete.
                Dim bmpj As MOD_Walls.Plate3Dproperties = MOD_Walls.Plate3DpropertyGenerator.GeneratePlateFromThicknessAndMaterial(BW.THICK, project.Concrete(0), project.GeneralInfo)
                ' The plan length normalises the N1-to-N2 direction used as the slab's horizontal
                ' axis; N1=(0,0) and N2=(0,5) give DL 5 and the axis (0,1,0).
                Dim DL As Double = Mod_Math.Node_DistancePlan(BW.N1, BW.N2)
                Dim dC As Double = 3 * project.FEM3D_modelproperties.cref_Slab
                walls.Add(New FEslab3D(BW.TAG, NodesBase, bmpj.d, bmpj, dC, IsActivestage, False, {0, 0, 1}, {(BW.N2.X - BW.N1.X) / DL, (BW.N2.Y - BW.N1.Y) / DL, 0}))
                BASEMENTWallList.Add(walls.Count - 1)
                BASEMENTWallItems.Add(BW)
            Else
                'connections to the interior slabs are modeled in interior slabs, do not model anything here
                ImportBasementWallConnectedToSlabs(BW, Nstages, NodeID)
            End If

        Next

        For iBW As Integer = 0 To BASEMENTWallList.Count - 1 'only free walls here...

            Dim BW As MOD_BasementWall.BasementWall = BASEMENTWallItems(iBW)
            Dim BW_FE As FEslab3D = walls(BASEMENTWallList(iBW))

            ' Bottom, start, top and end connectors are tried in that order; each one may add at
            ' most one connection.
            BasementWallAddConnection(BW_FE, TAG_CONNECTED, BW.ConnectionBot)
            BasementWallAddConnection(BW_FE, TAG_CONNECTED, BW.ConnectionStart)
            BasementWallAddConnection(BW_FE, TAG_CONNECTED, BW.ConnectionTop)
            BasementWallAddConnection(BW_FE, TAG_CONNECTED, BW.ConnectionEnd)


        Next

    End Sub

    ''' <summary>
    ''' Adds one connection from walli to the basement wall named by Connection. It uses type 0,
    ''' translational springs of 90000000 and rotational springs of 300000, and only when the pair
    ''' is not yet in TAG_CONNECTED.
    ''' </summary>
    Sub BasementWallAddConnection(ByRef walli As FEslab3D, ByRef TAG_CONNECTED As List(Of String), ByRef Connection As MOD_ITEM3D_CONNECTOR.Item3D_Connector)

        Dim kRot As Double = 300000
        ' Any exception while resolving or connecting is swallowed, so a bad connector adds
        ' nothing and raises no error.
        Try
            Dim temp1 As MOD_BasementWall.BasementWall = Connection.ReturnConnectedItem(project)
            If temp1 IsNot Nothing Then
                ' Both orderings of the pair are stored, joined with "x", so a later call with the
                ' two tags swapped matches and adds nothing.
                Dim tag_ii As String = Connection.ConnectionItemTag & "x" & temp1.TAG
                Dim tag_jj As String = temp1.TAG & "x" & Connection.ConnectionItemTag
                If TAG_CONNECTED.Contains(tag_ii) = False And TAG_CONNECTED.Contains(tag_jj) = False Then
                    TAG_CONNECTED.Add(tag_ii)
                    TAG_CONNECTED.Add(tag_jj)
                    walli.addSlabToSlabConnection(temp1.TAG, 0, 90000000, 90000000, 90000000, kRot, kRot, kRot)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds one beam per wale segment and adds its properties and mesh refinement. It then
    ''' connects the beam to the wall, offsets it from the wall line and joins it to neighbouring
    ''' walers at start and end.
    ''' </summary>
    Sub ImportWalers()

        MOD_Wales3D.WaleSegment.CheckConnectionsToOtherWalers(project.WaleSegments)


        Dim TAG_CONNECTED As New List(Of String)


        Dim walerMarkerIndex As Integer = 0
        For iw As Integer = 0 To project.WaleSegments.Count - 1
            For jjj As Integer = 0 To project.WaleSegments(iw).WP_Index - 1
                walerMarkerIndex += project.WallPerimeters(project.WaleSegments(iw).WP_Index).SEGS.Count
            Next
            walerMarkerIndex += project.WaleSegments(iw).WS_Index


            Dim SL As List(Of MOD_NodeClass.NODE) = New List(Of MOD_NodeClass.NODE)
            ' SL(0) and SL(1) are the waler's start and end nodes; all geometry below comes from
            ' these two points.
            SL = project.WaleSegments(iw).GetStartEndNodes(project.NODES, project.NODES_VAR, project.WallPerimeters, project.WaleSegments, True)

            Dim ANG As Double = Mod_Math.FindAnglefromX(SL(0), SL(1))

            ' ISA has MaxNumberOfStages+1 entries; stages past the waler's own IsActive bound stay
            ' False.
            Dim ISA(project.MaxNumberOfStages) As Boolean

            For j As Integer = 0 To project.WaleSegments(iw).IsActive.GetUpperBound(0)
                ISA(j) = project.WaleSegments(iw).IsActive(j)
            Next

            walers.Add(New FEgenericBeam3D(project.WaleSegments(iw).Tag, 1, SL(0).X, SL(0).Y, SL(0).Z, SL(1).X, SL(1).Y, SL(1).Z, ISA, getWalerSectionTo3Dgraphics(project.WaleSegments(iw).WL_Index), False))

            Dim EAx As Double, EI As Double, GA As Double, Area As Double, Itt As Double, ILL As Double, iRR As Double, m_ne As Double, gammaWWW As Double
            ' SetFEMProperties fills the section values through its ByRef arguments, which are
            ' then applied to the new beam.
            project.WaleSegments(iw).SetFEMProperties(project, Area, Itt, ILL, EI, GA, iRR, gammaWWW, EAx, m_ne)


            walers(walers.Count - 1).ModifyProperties(EI, GA, Area, Itt, ILL, iRR, Math.PI / 2, gammaWWW)
            'gammaWWW (the specific weight) is important as it affects strength calculations...

            Dim DXX As Double = 3000000 '3.0 MN copyed from 2D settings...
            ' Rotational springs to the wall are 1 about the first two axes and 1000 about the
            ' third.
            Dim KROT1 As Double = 1
            Dim KROT2 As Double = 1000
            ' Rotating by -π/2 turns the waler's direction angle into the direction normal to it
            ' in plan.
            ANG = ANG - Math.PI / 2


            ' The 3,000,000 spring is split between the X and Y directions along the normal, with
            ' a floor of 0.5. For a waler along X, ANG becomes -π/2, so KLX is 0.5 and KLY is
            ' 3,000,000.
            Dim KLX As Double = Math.Max(Math.Abs((DXX) * Math.Cos(ANG)), 0.5)
            Dim KLY As Double = Math.Max(Math.Abs((DXX) * Math.Sin(ANG)), 0.5)

            ' For user-defined sections of Type 1, the directional split is replaced by the full
            ' DXX in both X and Y.
            If project.WaleSegments(iw).WalerSectionType = MOD_Wales3D.WalerSectionTypes.USER_DEFINED Then

                If project.WaleSections(project.WaleSegments(iw).WL_Index).Type = 1 Then
                    KLX = DXX
                    KLY = DXX
                End If

            End If

            'check for wallperimeters

            If project.WaleSegments(iw).OffsetFromWallType = 0 Then

                ' With offset type 0, a continuous wall model connects the waler to a wall slab;
                ' otherwise it is sprung to each wall pile of that segment.
                If UseContinuousWallModelForWallSegment(project.WallPerimeters(project.WaleSegments(iw).WP_Index).SEGS(project.WaleSegments(iw).WS_Index), project.WallPerimeters(project.WaleSegments(iw).WP_Index)) Then

                    'connect with wallelement3d at maximum coincidense
                    Dim tagA As String = project.WallPerimeters(project.WaleSegments(iw).WP_Index).SEGS(project.WaleSegments(iw).WS_Index).Tag
                    ' The target defaults to the segment's own slab tag; if the segment has
                    ' elements, the first element found at the waler's Z is used instead, unless
                    ' the lookup returns -1 or nothing.
                    If project.WallPerimeters(project.WaleSegments(iw).WP_Index).SEGS(project.WaleSegments(iw).WS_Index).SEGS.Count > 0 = True Then

                        Dim SEGLIST As List(Of Integer) = project.WallPerimeters(project.WaleSegments(iw).WP_Index).SEGS(project.WaleSegments(iw).WS_Index).ListOfItemsAtElevation(project.WaleSegments(iw).Z, project, project.WaleSegments(iw).WP_Index)
                        If SEGLIST.Count > 0 Then
                            If SEGLIST.Item(0) <> -1 Then
                                tagA = project.WallPerimeters(project.WaleSegments(iw).WP_Index).SEGS(project.WaleSegments(iw).WS_Index).SEGS(SEGLIST(0)).Tag
                            End If
                        End If

                    End If

                    walers(walers.Count - 1).addBeamToSlabConnection(tagA, 2, KLX, KLY, DXX, KROT1, KROT1, KROT2)

                Else 'discrete

                    ' Pile beams are matched by WallSegmentTag; when none match, or Wallpiles is
                    ' empty or Nothing, the waler gets no wall springs.
                    Dim WAL3Dpiles As List(Of FEgenericBeam3D) = ReturnGenerericListMatchingWallTag(Wallpiles, project.WallPerimeters(project.WaleSegments(iw).WP_Index).SEGS(project.WaleSegments(iw).WS_Index).Tag)
                    If WAL3Dpiles IsNot Nothing Then

                        For Each pli As FEgenericBeam3D In WAL3Dpiles
                            walers(walers.Count - 1).addBeamToBeamConnectionSprings(pli.tag, KLX, KLY, DXX, KROT1, KROT1, KROT2)
                        Next

                    End If
                End If

            End If


            ' The beam mesh refinement is three times the reference size in the kN_m unit system
            ' and one times it otherwise.
            If MOD_3D_Project.Project3D.GeneralInfo.UnitSystem = UnitForceMoment.kN_m Then
                walers(walers.Count - 1).addMeshRefinement(project.FEM3D_modelproperties.cref_Beam * 3)
            Else
                walers(walers.Count - 1).addMeshRefinement(project.FEM3D_modelproperties.cref_Beam * 1)
            End If


            'FIX BEAM-SLAB INTERACTION


            Dim OFFSET As Double = 0.2 + getWalerDepth(project.WaleSegments(iw).WL_Index) / 2
            ' Non-cap walers sit 0.2 plus half the waler depth off the line; cap beams stay on the
            ' line.
            If project.WaleSegments(iw).IsCapBeam = True Then
                OFFSET = 0
            End If

            ' (ARX, ARY) is the waler direction turned 90° clockwise in plan; a waler from (0,0)
            ' to (10,0) gives (0,-10), DL 10, and an offset of (0, -OFFSET, 0).
            Dim ARX As Double = SL(1).Y - SL(0).Y
            Dim ARY As Double = -(SL(1).X - SL(0).X)
            Dim ARZ As Double = 0

            Dim DL = Math.Sqrt(ARX ^ 2 + ARY ^ 2 + ARZ ^ 2)
            ' The same offset vector is applied at both beam ends, so the beam shifts parallel to
            ' itself.
            walers(walers.Count - 1).ModifyOffset(ARX * OFFSET / DL, ARY * OFFSET / DL, ARZ * OFFSET / DL, ARX * OFFSET / DL, ARY * OFFSET / DL, ARZ * OFFSET / DL)


            'FIX BEAM-BEAM INTERACTION

            Dim constC As Double = 9 * 10 ^ 7
            ' Each end joins either the waler named by an explicit extension tag or a neighbour
            ' found by index, never both.
            Dim tagCon1 As String = ""
            Dim tagCon2 As String = ""

            If project.WaleSegments(iw).HasExtensionStart(project.WaleSegments) = True Then


                tagCon1 = project.WaleSegments(iw).Tag & "&" & project.WaleSegments(iw).ExtendStartToWalerTag
                tagCon2 = project.WaleSegments(iw).ExtendStartToWalerTag & "&" & project.WaleSegments(iw).Tag

                ' Pair keys are stored in both orders with "&", so the neighbour's own pass skips
                ' the same joint.
                If TAG_CONNECTED.Contains(tagCon1) = False And TAG_CONNECTED.Contains(tagCon2) = False Then
                    TAG_CONNECTED.Add(tagCon1)
                    TAG_CONNECTED.Add(tagCon2)
                    ' Translational springs are 9×10^7; rotational springs are 1 unless the end is
                    ' marked fixed, then 100000.
                    Dim KFIX As Double = 1
                    If project.WaleSegments(iw).ConnectionStartIsFixed = True Then
                        KFIX = 100000
                    End If

                    walers(walers.Count - 1).addBeamToBeamConnectionSprings(project.WaleSegments(iw).ExtendStartToWalerTag, constC, constC, constC, KFIX, KFIX, KFIX)
                End If

            Else
                ' A negative index means no neighbouring waler at the start, so no joint is added.
                Dim IX As Integer = project.WaleSegments(iw).GetStartWalerIndex(project.WaleSegments, False)
                If IX >= 0 Then
                    tagCon1 = project.WaleSegments(iw).Tag & "&" & project.WaleSegments(IX).Tag
                    tagCon2 = project.WaleSegments(IX).Tag & "&" & project.WaleSegments(iw).Tag

                    If TAG_CONNECTED.Contains(tagCon1) = False And TAG_CONNECTED.Contains(tagCon2) = False Then
                        TAG_CONNECTED.Add(tagCon1)
                        TAG_CONNECTED.Add(tagCon2)

                        Dim KFIX As Double = 1
                        If project.WaleSegments(iw).ConnectionStartIsFixed = True Then
                            KFIX = 100000
                        End If

                        walers(walers.Count - 1).addBeamToBeamConnectionSprings(project.WaleSegments(IX).Tag, constC, constC, constC, KFIX, KFIX, KFIX)
                    End If
                End If
            End If


            ' The end joint repeats the start logic using the end extension tag, GetEndWalerIndex
            ' and ConnectionEndIsFixed.
            If project.WaleSegments(iw).HasExtensionEnd(project.WaleSegments) = True Then

                tagCon1 = project.WaleSegments(iw).Tag & "&" & project.WaleSegments(iw).ExtendEndToWalerTag
                tagCon2 = project.WaleSegments(iw).ExtendEndToWalerTag & "&" & project.WaleSegments(iw).Tag

                If TAG_CONNECTED.Contains(tagCon1) = False And TAG_CONNECTED.Contains(tagCon2) = False Then
                    TAG_CONNECTED.Add(tagCon1)
                    TAG_CONNECTED.Add(tagCon2)

                    Dim KFIX As Double = 1
                    If project.WaleSegments(iw).ConnectionEndIsFixed = True Then
                        KFIX = 100000
                    End If

                    walers(walers.Count - 1).addBeamToBeamConnectionSprings(project.WaleSegments(iw).ExtendEndToWalerTag, constC, constC, constC, KFIX, KFIX, KFIX)
                End If

            Else
                Dim IX As Integer = project.WaleSegments(iw).GetEndWalerIndex(project.WaleSegments, False)
                If IX >= 0 Then
                    tagCon1 = project.WaleSegments(iw).Tag & "&" & project.WaleSegments(IX).Tag
                    tagCon2 = project.WaleSegments(IX).Tag & "&" & project.WaleSegments(iw).Tag

                    If TAG_CONNECTED.Contains(tagCon1) = False And TAG_CONNECTED.Contains(tagCon2) = False Then
                        TAG_CONNECTED.Add(tagCon1)
                        TAG_CONNECTED.Add(tagCon2)

                        Dim KFIX As Double = 1
                        If project.WaleSegments(iw).ConnectionEndIsFixed = True Then
                            KFIX = 100000
                        End If

                        walers(walers.Count - 1).addBeamToBeamConnectionSprings(project.WaleSegments(IX).Tag, constC, constC, constC, KFIX, KFIX, KFIX)
                    End If
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing or empty input list, and otherwise a new list, possibly empty,
    ''' of the beams whose WallSegmentTag equals TAG_TO_MATCH exactly (case-sensitive).
    ''' </summary>
    Function ReturnGenerericListMatchingWallTag(ByRef L As List(Of FEgenericBeam3D), ByVal TAG_TO_MATCH As String) As List(Of FEgenericBeam3D)

        If L Is Nothing Then Return Nothing
        If L.Count = 0 Then Return Nothing

        Dim temp As New List(Of FEgenericBeam3D)
        For Each d As FEgenericBeam3D In L
            If d.WallSegmentTag = TAG_TO_MATCH Then temp.Add(d)
        Next

        Return temp

    End Function


    ''' <summary>
    ''' The body is empty, so a call adds nothing to walls, walers or any other list.
    ''' </summary>
    Sub ImportStruts()
    End Sub

End Class
