' Builds the finite-element wall pieces for each wall perimeter and the spring connections between
' them, and sizes the arrows used to draw loads. ImportExcavationWalls handles one perimeter at a
' time. It first adds every segment's slabs to the shared walls list, then links the elements
' within each segment, then links neighbouring segments. All linking goes through getComponent tag
' lookups, so every slab must already be in the model before any connection step runs. The
' lagging-panel routines and FEslabs3DhaveMatchingJoints decide which panels touch in plan and
' over a common elevation band before adding slab-to-slab springs.
Imports g3
Imports dx = netDxf
Imports HelixPile.TriangleNet
Imports HelixPile.TriangleNet.Geometry
Imports System.Security.Cryptography
Imports HelixPile.RootFindingWins

Partial Friend Class systematicFEMmodel3D





    ''' <summary>
    ''' Finds the largest load over the soil, water, wall and slab load holders, then derives the
    ''' arrow scale from the plan extent of the model box.
    ''' </summary>
    Public Sub calculateMaxLoadScale()

        ' Start far below any real load so the first getMaxLoad result always replaces it.
        Dim maxval As Double = -1000000000.0
        For i As Integer = 0 To Me.planeLoadsSoil.Count - 1
            maxval = Math.Max(maxval, planeLoadsSoil(i).getMaxLoad)
        Next
        For i As Integer = 0 To Me.LinearLoadsSoil.Count - 1
            maxval = Math.Max(maxval, LinearLoadsSoil(i).getMaxLoad)
        Next
        For i As Integer = 0 To Me.pointLoadsSoil.Count - 1
            maxval = Math.Max(maxval, pointLoadsSoil(i).getMaxLoad)
        Next
        For i As Integer = 0 To Me.soilSurfaceLoadsWater.Count - 1
            maxval = Math.Max(maxval, soilSurfaceLoadsWater(i).getMaxLoad)
        Next
        For i As Integer = 0 To Me.walls.Count - 1
            maxval = Math.Max(maxval, walls(i).GetMaxLoad)
        Next
        For i As Integer = 0 To Me.slabs.Count - 1
            maxval = Math.Max(maxval, slabs(i).GetMaxLoad)
        Next
        ' One fortieth of the larger box side; for a 100 x 60 box this gives 2.5.
        Dim maxlen As Double = Math.Max(Math.Abs(boxXi - boxXf), Math.Abs(boxYi - boxYf)) / 40.0
        ' A length of at least 0.5 divided by the peak load, so the largest load draws that long;
        ' with maxlen 2.5 and a peak of 50, LoadScale is 0.05 and ArrowTh is 0.625.
        Me.LoadScale = Math.Max(0.5, maxlen) / maxval
        Me.ArrowTh = Math.Max(0.5, maxlen) / 4.0

    End Sub

    ''' <summary>
    ''' For each wall perimeter, adds each segment's FE slabs to walls and runs the element and
    ''' segment connection passes. nodeID is passed ByRef to the import helpers.
    ''' </summary>
    Public Sub ImportExcavationWalls(ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef nodeID As Integer)

        'Import walls and slabs to be supported with FEM elementary slab
        '==================================================================
        For i As Integer = 0 To Me.project.WallPerimeters.Count - 1

            ' Collects the tags of slabs that join this perimeter's soil interface group; it is
            ' rebuilt for each perimeter.
            Dim interSoilTags As List(Of String) = New List(Of String)

            Dim myUsePerimeterCondition As Boolean = False
            Dim perimIntGrp As FEperimeter3D
            ' Sets the interface flag and perimIntGrp ByRef from the perimeter's options.
            calculateRinterfaceOptions(myUsePerimeterCondition, Me.project.WallPerimeters(i), perimIntGrp)
            ' The flag is set back to False right after the call, so the interface steps guarded
            ' by it below are not taken.
            myUsePerimeterCondition = False

            ' Running index of the segment within this perimeter, passed to the embedded-beam
            ' import.
            Dim wnum As Integer = 0
            For Each seg In project.WallPerimeters(i).SEGS
                Dim OptionContinuousWall As Boolean = Me.UseContinuousWallModelForWallSegment(seg, Me.project.WallPerimeters(i))
                ' Holds MaxNumberOfStages + 1 entries (VB upper bound), one per stage index from
                ' 0; UpdateActive_FEM fills in which stages the segment is active.
                Dim stageExcav() As Boolean = New Boolean(project.MaxNumberOfStages) {}
                seg.UpdateActive_FEM(stageExcav)
                'If wall connection type is different from none between two walls, then consider them one wall element
                If OptionContinuousWall Then

                    'Get wall section
                    Dim _plateProp As MOD_Walls.Plate3Dproperties = MOD_Walls.Plate3DpropertyGenerator.GeneratePlate3DfromWallSection(project.WallSections(seg.WallSectionIndex), project.GeneralInfo, project, "")

                    ' The whole segment becomes a single slab with the section's thickness, three
                    ' times the slab reference stiffness, the stage activity, a {0,0,1} direction
                    ' vector and the segment's local axes.
                    walls.Add(New FEslab3D(seg.Tag, seg.Get_Perimeter_FEM(i), _plateProp.d, _plateProp,
                                           3.0 * Me.project.FEM3D_modelproperties.cref_Slab,
                                           stageExcav, True, {0.0, 0.0, 1.0}, seg.Get_v1_v2_FEM()))

                    ' The surface mesh order is renumbered only when the project has 3D anchors.
                    If Me.project.Anchors3D.Count > 0 Then walls.Last().renumberSurfaceMeshOrder()

                    'Import area loads
                    ImportAreaLoadsToMainWallSegment(seg, walls(walls.Count - 1), Me.Nstages, tempUserCode, nodeID)
                    'Import holes
                    importHolesonWall(seg, walls.Last())

                    If myUsePerimeterCondition Then
                        walls.Last().Use_R_soil_interface("interGroup" & project.WallPerimeters(i).tag)
                        interSoilTags.Add(seg.tag)
                    End If

                    ' Single-section segments also get their per-element slabs added.
                    If seg.Items.useSingleSection Then
                        AddWallElement3DtoWallSegmentWalls(seg, i, Nstages, tempUserCode, nodeID, myUsePerimeterCondition, interSoilTags, "interGroup" & project.WallPerimeters(i).tag)

                    End If


                Else

                    'otherwise import excavation wall segment with embedded beams as needed
                    Dim initWalls As Integer = walls.Count - 1
                    ' Index of the excavation surface that matches this perimeter, used when
                    ' placing the embedded-beam wall.
                    Dim excIndex As Integer = project.FindMatchingExcavationSurfaceIndexForWallPerimeter(project.WallPerimeters(i))

                    'Import excavation walls and place load items and join them to WP as required
                    ImportExcavationWallSegmentWithEmbeddedBeams(seg, project.WallPerimeters(i), wnum, i, Me.project, Me.Nstages, excIndex, nodeID)

                    ' Slabs added by the import lie between the two counts; with 5 walls before
                    ' and 8 after, initWalls is 4, finalWalls is 7, and indices 5 to 7 are the new
                    ' ones.
                    Dim finalWalls As Integer = walls.Count - 1
                    If finalWalls > initWalls Then
                        If myUsePerimeterCondition Then
                            For k = initWalls + 1 To finalWalls
                                walls(k).Use_R_soil_interface("interGroup" & project.WallPerimeters(i).tag)
                                interSoilTags.Add(walls(k).tag)
                            Next
                        End If
                    End If

                End If
                ' Counts every segment, whichever branch it took.
                wnum += 1
            Next

            ' The group and the extra connections are added only after every segment of the
            ' perimeter exists, because the connection code looks slabs up by tag.
            If myUsePerimeterCondition Then interfacegroups.Add(New InterfaceGroupFE3D("interGroup" & project.WallPerimeters(i).tag, perimIntGrp, interSoilTags))
            AddWallAdditionalElementConnections(i)

            '4.Make connections between wall pairs
            '=========================================
            'Loop through wall segments in perimeter
            For w = 0 To Me.project.WallPerimeters(i).SEGS.Count - 1
                'Use proper model options
                If Me.UseContinuousWallModelForWallSegment(Me.project.WallPerimeters(i).SEGS(w), Me.project.WallPerimeters(i)) Then
                    ' Segment-to-segment links are made last, once both element and segment slabs
                    ' are in place.
                    addWallPerimeterConnections(i, w)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Adds springs from each wall element of a segment to the items named on its top and bottom
    ''' edges. Stiffness is rigid unless the element has a fixity type and the segment's start
    ''' fixity type selects a hinge.
    ''' </summary>
    Public Sub AddWallAdditionalElementConnections(ByRef i As Integer)
        '2nd CONNECTIONS
        Dim rotRigid As Double = 90000000.0
        Dim rotangHinge As Double = 5.0

        'TOP CONNECTION
        For w = 0 To Me.project.WallPerimeters(i).SEGS.Count - 1
            'Use proper model options
            If Me.UseContinuousWallModelForWallSegment(Me.project.WallPerimeters(i).SEGS(w), Me.project.WallPerimeters(i)) Then
                Dim wsegw As MOD_WallPerimeters.WallSegment = Me.project.WallPerimeters(i).SEGS(w)
                'At least there should be one connection
                'Loop Beam elements
                Dim CheckedBeamSlabConnections As List(Of String) = New List(Of String)
                ' A new checked-pairs list per segment means a pair is linked at most once within
                ' that segment.
                For Each ele As MOD_WallPerimeters.WallElement3D In (wsegw.SEGS)
                    Dim itag As String = ele.tag
                    Dim jTAG As String = ""
                    Dim rotCnt As Double = rotRigid
                    ' The element's own slab, looked up by its tag; every connection below is
                    ' added to it.
                    Dim sloaditem As FEslab3D = CType(getComponent(ele.tag), FEslab3D)
                    Dim sloadItem2 As FEslab3D
                    ' Type 0 makes no link. Type 1 only sets the tag. Type 2 also looks up the
                    ' target slab, which the test below needs.
                    Select Case ele.TOP_CONNECTION_TYPE
                        Case = 0
                        Case = 1 : jTAG = ele.TOP_CONNECTED_ITEM_TAG
                        Case = 2 : jTAG = ele.TOP_CONNECTED_ITEM_TAG
                            sloadItem2 = CType(getComponent(jTAG), FEslab3D)
                    End Select
                    ' A link is made only when a target tag was set and a target slab is in hand.
                    If jTAG <> "" And sloadItem2 IsNot Nothing Then
                        Dim key1 As String = itag & "+" & jTAG
                        Dim key2 As String = jTAG & "+" & itag

                        ' Storing both orders of the key makes A+B and B+A count as the same pair.
                        If CheckedBeamSlabConnections.Contains(key1) = False And CheckedBeamSlabConnections.Contains(key2) = False Then
                            CheckedBeamSlabConnections.Add(key1)
                            CheckedBeamSlabConnections.Add(key2)
                            ' Both top and bottom choose from the segment's start fixity type: 1
                            ' keeps the rigid value, 2 uses the hinge, and any other value leaves
                            ' it rigid.
                            If ele.ConnectionTopFixityType > 0 Then
                                Select Case wsegw.ConnectionStartFixityType()
                                    Case = 1
                                        rotCnt = rotRigid
                                    Case = 2
                                        rotCnt = rotangHinge
                                End Select

                            End If
                            ' Connection type 2 with three 9e7 translational springs and rotCnt on
                            ' all three rotations.
                            sloaditem.addSlabToSlabConnection(jTAG, 2, 90000000.0, 90000000.0, 90000000.0, rotCnt, rotCnt, rotCnt)
                        End If
                    End If


                    ' Reset before the bottom edge so the top edge's tag and stiffness do not
                    ' carry over.
                    jTAG = ""
                    rotCnt = rotRigid
                    Select Case ele.BOT_CONNECTION_TYPE
                        Case = 0
                        Case = 1 : jTAG = ele.BOT_CONNECTED_ITEM_TAG
                        Case = 2 : jTAG = ele.BOT_CONNECTED_ITEM_TAG
                            sloadItem2 = CType(getComponent(jTAG), FEslab3D)
                    End Select
                    If jTAG <> "" And sloadItem2 IsNot Nothing Then
                        Dim key1 As String = itag & "+" & jTAG
                        Dim key2 As String = jTAG & "+" & itag

                        If CheckedBeamSlabConnections.Contains(key1) = False And CheckedBeamSlabConnections.Contains(key2) = False Then
                            CheckedBeamSlabConnections.Add(key1)
                            CheckedBeamSlabConnections.Add(key2)
                            If ele.ConnectionBotFixityType > 0 Then
                                Select Case wsegw.ConnectionStartFixityType()
                                    Case = 1
                                        rotCnt = rotRigid
                                    Case = 2
                                        rotCnt = rotangHinge
                                End Select

                            End If
                            sloaditem.addSlabToSlabConnection(jTAG, 2, 90000000.0, 90000000.0, 90000000.0, rotCnt, rotCnt, rotCnt)
                        End If
                    End If


                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Links segment z's slab to the continuous-model segments returned for its end node N2.
    ''' Stiffness comes from the segment's start or end fixity settings.
    ''' </summary>
    Public Sub addWallPerimeterConnections(ByRef i As Integer, ByRef z As Integer)

        Dim rotRigid As Double = 90000000.0
        Dim rotangHinge As Double = 5.0

        Dim wsegw As MOD_WallPerimeters.WallSegment = Me.project.WallPerimeters(i).SEGS(z)

        Dim sloadItem As FEslab3D = CType(getComponent(wsegw.Tag), FEslab3D)

        ' Neighbour indices are read at the segment's end node N2 only.
        Dim wallInners As List(Of Integer) = project.WallPerimeters(i).ReturnWallSegmentsConnectedToNodeIndxList(wsegw.N2(), wsegw.IsVar2(), z)

        If wallInners IsNot Nothing AndAlso wallInners.Count > 0 Then
            ' Walking backwards keeps RemoveAt from shifting entries that are still to be checked.
            For j As Integer = wallInners.Count - 1 To 0 Step -1
                If Not Me.UseContinuousWallModelForWallSegment(project.WallPerimeters(i).SEGS(wallInners(j)), project.WallPerimeters(i)) Then
                    wallInners.RemoveAt(j)
                End If
            Next
        End If

        Dim w As MOD_Walls.Wall = project.ReturnWallSectionFromWallSegment(wsegw, i)

        If w IsNot Nothing Then
            ' The wall section's connection stiffness replaces the 9e7 default when a section is
            ' found.
            rotRigid = w.ReturnKrWallConnections(project.GeneralInfo)
        End If

        'If connection type of piles is rigid at wall support
        If wsegw.ConnectionEndFixityType = 0 And wsegw.ConnectionStartFixityType = 0 Then
            For Each ix As Integer In wallInners
                sloadItem.addSlabToSlabConnection(project.WallPerimeters(i).SEGS(ix).Tag, 2, 90000000.0, 90000000.0, 90000000.0, rotRigid, rotRigid, rotRigid)
                If wsegw.SEGS.Count > 0 Then
                    AddWallElementSideConnections(wsegw, project.WallPerimeters(i).SEGS(ix), rotRigid, i)
                End If
            Next ix
        Else
            For Each ix As Integer In wallInners
                Dim kr As Double = rotRigid
                Dim fix As MOD_WallPerimeters.FEM3D_WallConnection = Nothing
                Dim useFix As Boolean = False
                ' A neighbour sharing this segment's N1 takes the start fixity: 1 rigid, 2 hinge,
                ' 3 a copy of the neighbour's own start spring set.
                If project.WallPerimeters(i).SEGS(ix).N1 = wsegw.N1 Or project.WallPerimeters(i).SEGS(ix).N2 = wsegw.N1 Then
                    If wsegw.ConnectionStartFixityType > 0 Then
                        Select Case wsegw.ConnectionStartFixityType()
                            Case = 1
                                kr = rotRigid
                            Case = 2
                                kr = rotangHinge
                            Case = 3
                                fix = project.WallPerimeters(i).SEGS(ix).FEMConnectStart.clone
                                useFix = True
                        End Select
                    End If
                End If
                ' Checked after the start test, so a neighbour sharing both nodes ends up with the
                ' end-fixity choice.
                If project.WallPerimeters(i).SEGS(ix).N1 = wsegw.N2 Or project.WallPerimeters(i).SEGS(ix).N2 = wsegw.N2 Then
                    If wsegw.ConnectionEndFixityType > 0 Then
                        Select Case wsegw.ConnectionEndFixityType()
                            Case = 1
                                kr = rotRigid
                            Case = 2
                                kr = rotangHinge
                            Case = 3
                                fix = project.WallPerimeters(i).SEGS(ix).FEMConnectEND.clone
                                useFix = True
                        End Select
                    End If
                End If
                ' Scalar case: the same kr on all three rotations, and the element side links get
                ' kr too.
                If Not useFix Then
                    sloadItem.addSlabToSlabConnection(project.WallPerimeters(i).SEGS(ix).Tag, 2, 90000000.0, 90000000.0, 90000000.0, kr, kr, kr)
                    If wsegw.SEGS.Count > 0 Then
                        AddWallElementSideConnections(wsegw, project.WallPerimeters(i).SEGS(ix), kr, i)
                    End If
                Else
                    ' Spring-set case: all six stiffnesses come from the copied connection, which
                    ' is also passed to the element side links.
                    sloadItem.addSlabToSlabConnection(project.WallPerimeters(i).SEGS(ix).Tag, 2, fix.Kx, fix.Ky, fix.Kz, fix.KxROT, fix.kyROT, fix.KzROT)
                    If wsegw.SEGS.Count > 0 Then
                        AddWallElementSideConnections(wsegw, project.WallPerimeters(i).SEGS(ix), fix, i)
                    End If
                End If
            Next ix
        End If
    End Sub

    ''' <summary>
    ''' Returns False whatever segment and perimeter are passed, so every caller takes its
    ''' separate-segment path.
    ''' </summary>
    Public Function UseContinuousWallModelForWallSegment(ByRef SEG As MOD_WallPerimeters.WallSegment, ByRef WP As MOD_WallPerimeters.WallPerimeter) As Boolean
        Return False
    End Function


    ''' <summary>
    ''' Links this segment's lagging panels at its start node (or end node) to the panels or slab of
    ''' each neighbouring segment at that node.
    ''' </summary>
    Public Sub AddLaggingWallItemsConnection(ByRef SEG As MOD_WallPerimeters.WallSegment, ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef iSEG As Integer, ByRef LagPANELS As List(Of MOD_PairItemSelection.PairItemSelection), OptConnectStart As Boolean, ByRef iwp As Integer)
        Dim wallInners As List(Of Integer)
        If OptConnectStart Then
            wallInners = WP.ReturnWallSegmentsConnectedToNodeIndxList(SEG.N1(), SEG.IsVar1(), iSEG)
        Else
            wallInners = WP.ReturnWallSegmentsConnectedToNodeIndxList(SEG.N2(), SEG.IsVar2(), iSEG)
        End If

        'Go lagging elements connecting to start/end node of wallsegment

        If wallInners IsNot Nothing Then
            ' No neighbours means no links; if the neighbour list is Nothing, the whole body is
            ' skipped.
            If wallInners.Count = 0 Then Exit Sub
            Dim wallpile As List(Of FEgenericBeam3D) = ReturnGenerericListMatchingWallTag(Me.Wallpiles, SEG.Tag)

            ' Plan positions of the segment ends, used to pick the panels that reach the corner.
            Dim startnode As MOD_RC_Slab.Node3D = SEG.GetStartVertexNode3D(MOD_3D_Project.Project3D.NODES, MOD_3D_Project.Project3D.NODES_VAR)
            Dim endnode As MOD_RC_Slab.Node3D = SEG.GetEndVertexNode3D(MOD_3D_Project.Project3D.NODES, MOD_3D_Project.Project3D.NODES_VAR)
            Dim LaggingItems As List(Of FEslab3D)
            If OptConnectStart Then
                ' LagPANELS is indexed by segment; each entry holds the range of walls indices
                ' that are that segment's panels.
                LaggingItems = ListOfLaggingPanelsMatchingNodePlan(startnode, LagPANELS(iSEG))
            Else
                LaggingItems = ListOfLaggingPanelsMatchingNodePlan(endnode, LagPANELS(iSEG))
            End If
            Dim w As MOD_Walls.Wall = project.ReturnWallSectionFromWallSegment(SEG, iwp)

            ' Defaults used when no wall section is found. The section's stiffness replaces
            ' slabmodulus only; rotspring stays 900000 for the translational springs.
            Dim slabmodulus As Double = 900000.0
            Dim rotspring As Double = 900000.0
            If w IsNot Nothing Then
                slabmodulus = w.ReturnKrWallConnections(project.GeneralInfo)
            End If
            ' Rotational springs are 100 times the modulus, e.g. 9e7 with the default.
            Dim rotCNT As Double = slabmodulus * 100.0
            For Each ix As Integer In wallInners
                'find slab element in the SEG
                Dim WsegOTH As MOD_WallPerimeters.WallSegment = WP.SEGS(ix)

                ' A continuous neighbour has one slab, so each panel links straight to it.
                If Me.UseContinuousWallModelForWallSegment(WsegOTH, WP) Then
                    Dim sloadItem2 As FEslab3D = CType(getComponent(WsegOTH.Tag), FEslab3D)
                    For Each lagpan In (LaggingItems)
                        lagpan.addSlabToSlabConnection(sloadItem2.tag, 2, rotspring, rotspring, rotspring, rotCNT, rotCNT, rotCNT)
                    Next
                    Continue For
                End If

                Dim startnodeOTH As MOD_RC_Slab.Node3D = WsegOTH.GetStartVertexNode3D(MOD_3D_Project.Project3D.NODES, MOD_3D_Project.Project3D.NODES_VAR)
                Dim endnodeOTH As MOD_RC_Slab.Node3D = WsegOTH.GetEndVertexNode3D(MOD_3D_Project.Project3D.NODES, MOD_3D_Project.Project3D.NODES_VAR)
                Dim LaggingItems2 As List(Of FEslab3D)
                ' Connecting at this segment's start looks at the neighbour's end node, and the
                ' reverse.
                If OptConnectStart Then
                    LaggingItems2 = ListOfLaggingPanelsMatchingNodePlan(endnodeOTH, LagPANELS(ix))
                Else
                    LaggingItems2 = ListOfLaggingPanelsMatchingNodePlan(startnodeOTH, LagPANELS(ix))
                End If

                If LaggingItems2 IsNot Nothing Then
                    For Each lagpan In (LaggingItems)
                        For Each lagpan2 As FEslab3D In LaggingItems2
                            ' Only panel pairs that share at least two plan joints and overlap in
                            ' elevation are linked.
                            If FEslabs3DhaveMatchingJoints(lagpan, lagpan2, True) Then
                                lagpan.addSlabToSlabConnection(lagpan2.tag, 2, rotspring, rotspring, rotspring, rotCNT, rotCNT, rotCNT)
                            End If
                        Next
                    Next
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same as AddLaggingWallItemsConnection, but for the single neighbour iSEG2 only, and with
    ''' slabmodulus itself used for the rotational springs instead of 100 times it.
    ''' </summary>
    Public Sub AddLaggingWallItemsConnectionDirect(ByRef SEG As MOD_WallPerimeters.WallSegment, ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef iSEG As Integer, ByRef LagPANELS As List(Of MOD_PairItemSelection.PairItemSelection), OptConnectStart As Boolean, ByRef iSEG2 As Integer, ByRef iwp As Integer)

        Dim wallpile As List(Of FEgenericBeam3D) = ReturnGenerericListMatchingWallTag(Me.Wallpiles, SEG.Tag)

        Dim startnode As MOD_RC_Slab.Node3D = SEG.GetStartVertexNode3D(MOD_3D_Project.Project3D.NODES, MOD_3D_Project.Project3D.NODES_VAR)
        Dim endnode As MOD_RC_Slab.Node3D = SEG.GetEndVertexNode3D(MOD_3D_Project.Project3D.NODES, MOD_3D_Project.Project3D.NODES_VAR)
        Dim LaggingItems As List(Of FEslab3D)
        If OptConnectStart Then
            LaggingItems = ListOfLaggingPanelsMatchingNodePlan(startnode, LagPANELS(iSEG))
        Else
            LaggingItems = ListOfLaggingPanelsMatchingNodePlan(endnode, LagPANELS(iSEG))
        End If

        Dim w As MOD_Walls.Wall = project.ReturnWallSectionFromWallSegment(SEG, iwp)

        Dim slabmodulus As Double = 900000.0
        Dim rotspring As Double = 900000.0
        If w IsNot Nothing Then
            slabmodulus = w.ReturnKrWallConnections(project.GeneralInfo)
        End If

        ' The neighbour is given directly rather than looked up from the shared node.
        Dim ix As Integer = iSEG2
        Dim WsegOTH As MOD_WallPerimeters.WallSegment = WP.SEGS(ix)

        ' A continuous neighbour links each panel to its one slab and ends the method.
        If Me.UseContinuousWallModelForWallSegment(WsegOTH, WP) Then
            Dim sloadItem2 As FEslab3D = CType(getComponent(WsegOTH.Tag), FEslab3D)
            For Each lagpan In (LaggingItems)
                lagpan.addSlabToSlabConnection(sloadItem2.tag, 2, rotspring, rotspring, rotspring, slabmodulus, slabmodulus, slabmodulus)
            Next
            Exit Sub
        End If

        Dim startnodeOTH As MOD_RC_Slab.Node3D = WsegOTH.GetStartVertexNode3D(MOD_3D_Project.Project3D.NODES, MOD_3D_Project.Project3D.NODES_VAR)
        Dim endnodeOTH As MOD_RC_Slab.Node3D = WsegOTH.GetEndVertexNode3D(MOD_3D_Project.Project3D.NODES, MOD_3D_Project.Project3D.NODES_VAR)
        Dim LaggingItems2 As List(Of FEslab3D)
        If OptConnectStart Then
            LaggingItems2 = ListOfLaggingPanelsMatchingNodePlan(endnodeOTH, LagPANELS(iSEG2))
        Else
            LaggingItems2 = ListOfLaggingPanelsMatchingNodePlan(startnodeOTH, LagPANELS(iSEG2))
        End If

        If LaggingItems2 IsNot Nothing Then
            For Each lagpan In (LaggingItems)
                For Each lagpan2 As FEslab3D In LaggingItems2
                    If FEslabs3DhaveMatchingJoints(lagpan, lagpan2, True) Then
                        lagpan.addSlabToSlabConnection(lagpan2.tag, 2, rotspring, rotspring, rotspring, slabmodulus, slabmodulus, slabmodulus)
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns the walls in the inclusive index range Index1 to Index2 that have a vertex matching
    ''' N3 in plan. It returns Nothing when either index is negative, and an empty list when Index1
    ''' is greater than Index2.
    ''' </summary>
    Public Function ListOfLaggingPanelsMatchingNodePlan(ByRef N3 As MOD_RC_Slab.Node3D, ByRef LagPanels As MOD_PairItemSelection.PairItemSelection) As List(Of FEslab3D)

        If LagPanels.Index1 < 0 Then Return Nothing
        If LagPanels.Index2 < 0 Then Return Nothing
        Dim res As List(Of FEslab3D) = New List(Of FEslab3D)
        For i = LagPanels.Index1 To LagPanels.Index2
            ' Tests the panel's vertices from xp, yp and zp one by one.
            For ix = 0 To Me.walls(i).xp.GetUpperBound(0)
                Dim N2 As MOD_RC_Slab.Node3D = New MOD_RC_Slab.Node3D() With {.X = walls(i).xp(ix), .Y = walls(i).yp(ix), .Z = walls(i).zp(ix)}
                If NodesMatchPlan(N3, N2, True) Then
                    res.Add(walls(i))
                    ' Leaving after the first match adds each panel at most once.
                    Exit For
                End If
            Next
        Next
        Return res
    End Function

    ''' <summary>
    ''' Adds the connection from W1 to W2 only when they share joints over overlapping elevations.
    ''' </summary>
    Public Sub AddConnectionToOverlappingFESLABS(ByRef W1 As FEslab3D, ByRef W2 As FEslab3D, ByRef connectionType As Integer, ByRef kx As Double, ByRef ky As Double, ByRef kz As Double, ByRef krx As Double, ByRef kry As Double, ByRef krz As Double)
        If FEslabs3DhaveMatchingJoints(W1, W2, True) Then
            W1.addSlabToSlabConnection(W2.tag, connectionType, kx, ky, kz, krx, kry, krz)
        End If
    End Sub
    ''' <summary>
    ''' Tests whether two slabs touch along a shared edge. It pairs every vertex of W1 with every
    ''' vertex of W2 that matches in plan, then, if asked, requires the matched z ranges to overlap.
    ''' </summary>
    Public Function FEslabs3DhaveMatchingJoints(ByRef W1 As FEslab3D, ByRef W2 As FEslab3D, ByVal OptOnlyIfElevationsOverlap As Boolean) As Boolean
        Dim indexes1 As List(Of Integer) = New List(Of Integer)
        Dim indexes2 As List(Of Integer) = New List(Of Integer)
        ' Each matching pair is stored, so one vertex can appear more than once.
        For ix = 0 To W1.xp.GetUpperBound(0)
            For ix2 = 0 To W2.xp.GetUpperBound(0)
                Dim N1 As New MOD_RC_Slab.Node3D(W1.xp(ix), W1.yp(ix), W1.zp(ix))
                Dim N2 As New MOD_RC_Slab.Node3D(W2.xp(ix2), W2.yp(ix2), W2.zp(ix2))

                If NodesMatchPlan(N1, N2, True) Then
                    indexes1.Add(ix)
                    indexes2.Add(ix2)
                End If
            Next
        Next
        If OptOnlyIfElevationsOverlap Then
            ' Fewer than two matched pairs is only a point contact, not an edge.
            If indexes1.Count <= 1 Then Return False
            'Check that elevations overlap
            Dim maxz2 As Double = W2.zp(indexes2.Item(0))
            Dim minz2 As Double = W2.zp(indexes2.Item(0))
            For ix2 = 0 To indexes2.Count - 1
                maxz2 = Math.Max(maxz2, W2.zp(indexes2.Item(ix2)))
                minz2 = Math.Min(minz2, W2.zp(indexes2.Item(ix2)))
            Next

            Dim maxz1 As Double = W1.zp(indexes1.Item(0))
            Dim minz1 As Double = W1.zp(indexes1.Item(0))
            For ix2 = 0 To indexes1.Count - 1
                maxz1 = Math.Max(maxz1, W1.zp(indexes1.Item(ix2)))
                minz1 = Math.Min(minz1, W1.zp(indexes1.Item(ix2)))
            Next

            ' Accepts when one matched z range lies inside the other, or when an end of one lies
            ' strictly inside the other. With W1 from 0 to -5 and W2 from -3 to -8, minz1 = -5
            ' lies between -8 and -3, so the result is True. With W1 from 0 to -5 and W2 from -5
            ' to -10, which meet only at -5, every test fails and the result is False.
            If maxz2 <= maxz1 And minz2 >= minz1 Then
                Return True
            ElseIf maxz2 > maxz1 And minz2 < minz1 Then
                Return True
            ElseIf maxz1 < maxz2 And maxz1 > minz2 Then
                Return True
            ElseIf minz1 < maxz2 And minz1 > minz2 Then
                Return True
            ElseIf maxz2 < maxz1 And maxz2 > minz1 Then
                Return True
            ElseIf minz2 < maxz1 And minz2 > minz1 Then
                Return True
            Else
                Return False
            End If

        Else
            ' Without the elevation test, two or more matched pairs are enough.
            If indexes1.Count > 1 Then Return True
        End If
        Return False
    End Function

End Class
