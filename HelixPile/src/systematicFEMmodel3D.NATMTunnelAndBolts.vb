' Builds the 3D finite-element pieces of a sequentially excavated tunnel and its rock bolts from
' consecutive pairs of tunnel centre-line points. For each pair, each qualifying section's lining
' becomes a strip of quadrilateral slab panels spanning the two cross-sections. SDR or single-cut
' sections also yield soil excavation volumes, and each piece carries a per-stage activity array.
' The panels of one pair form a ring collection, neighbouring rings are connected, and all panels
' are appended to TunnelLinings. Bolts are then matched to rings by tag, attached to a ring panel
' and added to Bolts as tiebacks, and the excavation volumes go to VolumeExcavations last.
Option Strict Off
Imports HelixPile.MOD_Anchors3D
Imports HelixPile.MOD_UtilityLines
Imports HelixPile.MOD_ItemStageProperties
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_Walls

Partial Friend Class systematicFEMmodel3D

    ''' <summary>
    ''' Generates panels only if MyItems holds at least two points. myR2 needs at least as many
    ''' Sections as myR1, because S2 is read by the same index i. NodeIdCounter is passed by
    ''' reference down to the panel builders, so all panels draw node ids from one running counter.
    ''' OptUseCalcItemTags switches both the fallback stage activity and the tag used to match bolts
    ''' to rings.
    ''' </summary>
    Sub GenerateTunnelAtCenterLinesNATM(ByRef MyItems As List(Of ItemLinePoint), ByVal OptModelAsSlab As Boolean, ByVal nST As Integer, ByRef NodeIdCounter As Integer, ByRef U As ItemLineSegment, ByRef OptUseCalcItemTags As Boolean)

        Dim mySlabRings As New List(Of FESlabCollection)
        ' Runs parallel to mySlabRings and records which MyItems index each stored ring came from.
        ' Rings without panels are skipped, so list positions alone would drift from MyItems.
        Dim mySlabRingIndices As New List(Of Integer)
        Dim myExcavations As New List(Of FEexcavationVolume3D)
        ' Shared by every ring's bolt pass, so each bolt tag is turned into a tieback at most
        ' once.
        Dim MyAddedItems As New List(Of String)
        Dim MyTIEBACKs As New List(Of FEtieback3D)
        ' Walks the consecutive pairs (0,1), (1,2) and so on, so four points give three rings.
        For iRING = 0 To MyItems.Count - 2

            Dim myR1 As ItemLinePoint = MyItems(iRING)
            Dim myR2 As ItemLinePoint = MyItems(iRING + 1)
            Dim mySlabCollection As New FESlabCollection
            For i = 0 To myR1.Sections.Count - 1

                Dim S1 As MOD_Tunnels.SectionForExtraction = myR1.Sections(i)
                Dim S2 As MOD_Tunnels.SectionForExtraction = myR2.Sections(i)

                ' Holds one flag per stage 0..nST, so nST = 3 gives four entries, all starting
                ' False.
                Dim MyActiveSectionA(nST) As Boolean
                For iST = 0 To nST
                    Dim MyActiveSectionA_ST As ItemStageProperties = S1.outer.ReturnItemStageCondition(iST)
                    If MyActiveSectionA_ST IsNot Nothing Then
                        ' State 0 activates only SDR sections, state 1 activates any type, and any
                        ' other state leaves the stage inactive.
                        Select Case MyActiveSectionA_ST.StageActiveState
                            Case 0
                                If S1.Type = MOD_Tunnels.SectionForExtraction.SectionEnum.SDR Then
                                    MyActiveSectionA(iST) = True
                                End If
                            Case 1
                                MyActiveSectionA(iST) = True
                        End Select
                    Else
                        ' Without a stage condition, the ring point's own activity is used, unless
                        ' calculated-item tags are in use, in which case the stage stays off.
                        If OptUseCalcItemTags = False Then
                            MyActiveSectionA(iST) = myR1.IsActive(iST)
                        Else
                            MyActiveSectionA(iST) = False
                        End If
                    End If
                Next
                ' VB And evaluates both sides. Panels and excavations are produced only when
                ' modelling as slab and the section has at most one cut.
                If S1.Cuts.Count <= 1 And OptModelAsSlab Then
                    If S1.Type = MOD_Tunnels.SectionForExtraction.SectionEnum.Downhole Or S1.Type = MOD_Tunnels.SectionForExtraction.SectionEnum.TBM_main Then
                        ' The lining defaults to the final lining of the tunnel section matched by
                        ' tag. A non-negative section lining index overrides it, clamped to the
                        ' last lining, so index 7 with 5 linings uses lining 4.
                        Dim LININGSECTIONID_WALL As Integer = MOD_Tunnels.TunnelSection.ReturnBasedOnTag(myR1.SECTION_TAG, project.TunnelSections).LiningId_final
                        If S1.LiningSectionIndex >= 0 Then
                            LININGSECTIONID_WALL = Math.Min(S1.LiningSectionIndex, project.Linings.Count - 1)
                        End If
                        Dim smallS As LiningSection = project.Linings(LININGSECTIONID_WALL)
                        Dim PlateP As Plate3Dproperties = MOD_Walls.Plate3DpropertyGenerator.GeneratePlate3DLiningSection(smallS)
                        Dim MyMeshRefinement As Double = 3 * project.FEM3D_modelproperties.cref_Slab
                        ' Remembers where this section's panels start inside the ring collection,
                        ' so the connections below cover only them.
                        Dim myFESlabIndex = mySlabCollection.Items.Count
                        If S1.LiningCenterLine Is Nothing Then
                            ' Makes one panel per perimeter segment: a perimeter of 10 points
                            ' gives panels _0 to _8, each between points PT and PT+1 of both
                            ' cross-sections.
                            For PT = 0 To S1.outer.PER.PT.Count - 2
                                Dim i1, i2 As Integer
                                i1 = PT
                                i2 = PT + 1
                                Dim myTAG As String = myR1.TAG & "_" & PT
                                Dim FEslab As FEslab3D = GetFEslabFromTunnelSectionPoints(S1, S2, i1, i2, myTAG, NodeIdCounter, MyActiveSectionA, PlateP, MyMeshRefinement)
                                mySlabCollection.Items.Add(FEslab)
                            Next
                            ' While this flag is False, the segment from the last point back to
                            ' the first gets no panel, so the lining is an open strip.
                            Dim CLOSE_SECTION As Boolean = False
                            If CLOSE_SECTION = True Then
                                Dim i1, i2 As Integer
                                i1 = S1.outer.PER.PT.Count - 1
                                i2 = 0
                                Dim myTAG As String = myR1.TAG & "_" & S1.outer.PER.PT.Count
                                Dim FEslab As FEslab3D = GetFEslabFromTunnelSectionPoints(S1, S2, i1, i2, myTAG, NodeIdCounter, MyActiveSectionA, PlateP, MyMeshRefinement)
                                mySlabCollection.Items.Add(FEslab)
                            End If
                            ' Links the panels added from myFESlabIndex onwards and passes whether
                            ' the strip is closed.
                            mySlabCollection.AddConnectionsFromStartToClose(CLOSE_SECTION, myFESlabIndex, True)
                        Else
                            ' Builds the same panel strip, but on the lining centre line instead
                            ' of the outer excavation perimeter.
                            For PT = 0 To S1.LiningCenterLine.PT.Count - 2
                                Dim i1, i2 As Integer
                                i1 = PT
                                i2 = PT + 1
                                Dim myTAG As String = myR1.TAG & "_" & PT
                                Dim FEslab As FEslab3D = GetFEslabFromTunnelSectionCenterLinePoints(S1, S2, i1, i2, myTAG, NodeIdCounter, MyActiveSectionA, PlateP, MyMeshRefinement)
                                mySlabCollection.Items.Add(FEslab)
                            Next
                            Dim CLOSE_SECTION As Boolean = False
                            If CLOSE_SECTION = True Then
                                Dim i1, i2 As Integer
                                i1 = S1.outer.PER.PT.Count - 1
                                i2 = 0
                                Dim myTAG As String = myR1.TAG & "_" & S1.outer.PER.PT.Count
                                Dim FEslab As FEslab3D = GetFEslabFromTunnelSectionCenterLinePoints(S1, S2, i1, i2, myTAG, NodeIdCounter, MyActiveSectionA, PlateP, MyMeshRefinement)
                                mySlabCollection.Items.Add(FEslab)
                            End If
                            mySlabCollection.AddConnectionsFromStartToClose(CLOSE_SECTION, myFESlabIndex, True)
                        End If

                    End If
                    ' SDR sections remove soil between the two outer perimeters. A stage condition
                    ' on the outer perimeter decides directly; otherwise the lining activity
                    ' computed above is reused.
                    If S1.Type = MOD_Tunnels.SectionForExtraction.SectionEnum.SDR Then
                        Dim MyActiveSectionA2(nST) As Boolean
                        For iST = 0 To nST
                            Dim MyActiveSectionA_ST As ItemStageProperties = S1.outer.ReturnItemStageCondition(iST)
                            If MyActiveSectionA_ST IsNot Nothing Then
                                MyActiveSectionA2(iST) = MyActiveSectionA_ST.ReturnIsActiveState(True)
                            Else
                                MyActiveSectionA2(iST) = MyActiveSectionA(iST)
                            End If
                        Next
                        Dim myExcavation As FEexcavationVolume3D = GetTunnelSoilExtractionVolume(S1.outer.TAG, S1.outer, S2.outer, MyActiveSectionA2)
                        myExcavations.Add(myExcavation)
                    ElseIf S1.Cuts.Count = 1 Then
                        Dim MyActiveSectionB(nST) As Boolean
                        For iST = 0 To nST
                            Dim MyActiveSectionA_ST As ItemStageProperties = S1.Cuts(0).ReturnItemStageCondition(iST)
                            If MyActiveSectionA_ST IsNot Nothing Then
                                MyActiveSectionB(iST) = MyActiveSectionA_ST.ReturnIsActiveState(True)
                            End If
                        Next
                        Dim myExcavationCLOSURE As FEexcavationVolume3D = GetTunnelSoilExtractionVolume(S1.Cuts(0).TAG, S1.Cuts(0), S2.Cuts(0), MyActiveSectionB)
                        myExcavations.Add(myExcavationCLOSURE)
                    End If

                End If
            Next
            ' Rings with no panels are not stored, so ring k of mySlabRings may stem from a later
            ' MyItems pair.
            If mySlabCollection.Items.Count > 0 Then
                mySlabRings.Add(mySlabCollection)
                mySlabRingIndices.Add(iRING)
            End If
        Next
        ' Joins each stored ring to the next stored one, which may skip over pairs that produced
        ' no panels.
        If mySlabRings.Count > 1 Then
            For iRING = 0 To mySlabRings.Count - 2
                Dim R1 As FESlabCollection = mySlabRings(iRING)
                R1.AddConnectionsToNextRing(mySlabRings(iRING + 1))
            Next
        End If
        For Each r In mySlabRings
            TunnelLinings.AddRange(r.Items)
        Next
        If U.Bolts.Count > 0 Then
            ' Tiebacks/Bolts
            Dim iRING As Integer = -1
            For Each r As FESlabCollection In mySlabRings
                iRING = iRING + 1
                ' mySlabRingIndices maps the stored ring back to its pair of points. Only the
                ' first section's outer perimeter of each point is used to place bolts.
                Dim R1 As ItemLinePoint = MyItems(mySlabRingIndices(iRING))
                Dim R2 As ItemLinePoint = MyItems(mySlabRingIndices(iRING) + 1)
                Dim TIEBACKS As List(Of FEtieback3D) = GetTiebacksFEAtSlabRing(U, r, MyAddedItems, R1.Sections(0).outer, R2.Sections(0).outer, R1.TAG, OptUseCalcItemTags)
                If TIEBACKS IsNot Nothing Then Bolts.AddRange(TIEBACKS)
            Next
        End If
        ' Excavations are appended after linings and bolts, in the order their sections were
        ' visited.
        VolumeExcavations.AddRange(myExcavations)

    End Sub
    ''' <summary>
    ''' Builds one quadrilateral panel from segment i1–i2 of the outer perimeter at two
    ''' cross-sections. Nodes go in the order s(i1), s2(i1), s2(i2), s(i2), so the outline runs
    ''' along the tunnel on one edge and back on the other. i1 and i2 must be valid point indices of
    ''' both perimeters.
    ''' </summary>
    Function GetFEslabFromTunnelSectionPoints(ByRef s As MOD_Tunnels.SectionForExtraction, ByRef s2 As MOD_Tunnels.SectionForExtraction, ByRef i1 As Integer, ByRef i2 As Integer, ByRef myTAG As String, ByRef NodeIdCounter As Integer, ByRef IsActive() As Boolean, ByRef plateproperties As Plate3Dproperties, ByRef meshRefinement As Double) As FEslab3D

        Dim plT As New List(Of FEnode3D)
        With s.outer.PER
            AddNodeToPerimeterFE(plT, .PT(i1), NodeIdCounter, 0)
            AddNodeToPerimeterFE(plT, s2.outer.PER.PT(i1), NodeIdCounter, 0)

            AddNodeToPerimeterFE(plT, s2.outer.PER.PT(i2), NodeIdCounter, 0)
            AddNodeToPerimeterFE(plT, .PT(i2), NodeIdCounter, 0)

            Dim L_PT1_PT2 As Double = Mod_Math.Node_Distance(.PT(i1), .PT(i2))
        End With

        ' Get Local System Orientation
        '---------------------------------------------------------------------------
        ' slab tunnel of the front lining panel
        Dim MP1 As New Node3D
        Dim MP2 As New Node3D
        With s.outer.PER
            MP1 = Mod_Math.FindMidPoint(.PT(i1), .PT(i2))
        End With
        With s2.outer.PER
            MP2 = Mod_Math.FindMidPoint(.PT(i1), .PT(i2))
        End With
        ' The main local axis points along the tunnel, from the segment midpoint at s to the
        ' segment midpoint at s2.
        Dim UnitVector_MainAxis As Node3D = Mod_Math.FindUnitVector(MP1, MP2)
        ' slab dimension in the direction normal to the main axis

        Dim BaseP1 As New Node3D
        Dim BaseP2 As New Node3D

        With s.outer.PER
            BaseP1 = Mod_Math.FindMidPoint(.PT(i1), s2.outer.PER.PT(i1))
            BaseP2 = Mod_Math.FindMidPoint(.PT(i2), s2.outer.PER.PT(i2))
        End With

        ' The second axis runs around the perimeter, from the midpoint of the i1 longitudinal edge
        ' to the midpoint of the i2 edge.
        Dim UnitVector_NormalToMainAxis As Node3D = Mod_Math.FindUnitVector(BaseP1, BaseP2)
        Dim L_MP1_MP2 As Double = Mod_Math.Node_Distance(MP1, MP2)


        ' lsub is the longitudinal edge length (node 0 to node 1), and lInc is the circumferential
        ' edge at s2 (node 1 to node 2).
        Dim lsub As Double = Math.Sqrt((plT(0).x - plT(1).x) ^ 2 + (plT(0).y - plT(1).y) ^ 2 + (plT(0).z - plT(1).z) ^ 2)
        Dim lInc = Math.Sqrt((plT(1).x - plT(2).x) ^ 2 + (plT(1).y - plT(2).y) ^ 2 + (plT(1).z - plT(2).z) ^ 2)
        ' Element size scales with the shorter edge: edges of 2.0 and 0.5 with cref_Slab 0.4 give
        ' a density of 0.4 × 0.5 = 0.2.
        Dim MyMeshDensity As Double = 1.0 * project.FEM3D_modelproperties.cref_Slab * Math.Min(lsub, lInc)

        ' Thickness comes from the plate properties. The axes are passed as plain X,Y,Z arrays,
        ' circumferential first and longitudinal second.
        Return New FEslab3D(myTAG, plT, plateproperties.d, plateproperties, MyMeshDensity, IsActive, True, New Double() {UnitVector_NormalToMainAxis.X, UnitVector_NormalToMainAxis.Y, UnitVector_NormalToMainAxis.Z}, New Double() {UnitVector_MainAxis.X, UnitVector_MainAxis.Y, UnitVector_MainAxis.Z})

    End Function

    ''' <summary>
    ''' Uses the same panel construction as the outer-perimeter version, but on the lining
    ''' centre-line points of both sections, so both need LiningCenterLine set.
    ''' </summary>
    Function GetFEslabFromTunnelSectionCenterLinePoints(ByRef s As MOD_Tunnels.SectionForExtraction, ByRef s2 As MOD_Tunnels.SectionForExtraction, ByRef i1 As Integer, ByRef i2 As Integer, ByRef myTAG As String, ByRef NodeIdCounter As Integer, ByRef IsActive() As Boolean, ByRef plateproperties As Plate3Dproperties, ByRef meshRefinement As Double) As FEslab3D

        Dim plT As New List(Of FEnode3D)
        With s.LiningCenterLine.PT
            AddNodeToPerimeterFE(plT, .Item(i1), NodeIdCounter, 0)
            AddNodeToPerimeterFE(plT, s2.LiningCenterLine.PT(i1), NodeIdCounter, 0)
            AddNodeToPerimeterFE(plT, s2.LiningCenterLine.PT(i2), NodeIdCounter, 0)
            AddNodeToPerimeterFE(plT, .Item(i2), NodeIdCounter, 0)
            Dim L_PT1_PT2 As Double = Mod_Math.Node_Distance(.Item(i1), .Item(i2))
        End With

        ' Get Local System Orientation
        '---------------------------------------------------------------------------
        ' slab tunnel of the front lining panel
        Dim MP1 As New Node3D
        Dim MP2 As New Node3D
        With s.LiningCenterLine.PT
            MP1 = Mod_Math.FindMidPoint(.Item(i1), .Item(i2))
        End With
        With s2.LiningCenterLine.PT
            MP2 = Mod_Math.FindMidPoint(.Item(i1), .Item(i2))
        End With
        Dim UnitVector_MainAxis As Node3D = Mod_Math.FindUnitVector(MP1, MP2)
        ' slab dimension in the direction normal to the main axis

        Dim BaseP1 As New Node3D
        Dim BaseP2 As New Node3D

        With s.LiningCenterLine.PT
            BaseP1 = Mod_Math.FindMidPoint(.Item(i1), s2.LiningCenterLine.PT(i1))
            BaseP2 = Mod_Math.FindMidPoint(.Item(i2), s2.LiningCenterLine.PT(i2))
        End With

        Dim UnitVector_NormalToMainAxis As Node3D = Mod_Math.FindUnitVector(BaseP1, BaseP2)
        Dim L_MP1_MP2 As Double = Mod_Math.Node_Distance(MP1, MP2)


        Dim lsub As Double = Math.Sqrt((plT(0).x - plT(1).x) ^ 2 + (plT(0).y - plT(1).y) ^ 2 + (plT(0).z - plT(1).z) ^ 2)
        Dim lInc = Math.Sqrt((plT(1).x - plT(2).x) ^ 2 + (plT(1).y - plT(2).y) ^ 2 + (plT(1).z - plT(2).z) ^ 2)
        ' Uses twice the factor of the outer-perimeter panels: edges of 2.0 and 0.5 with cref_Slab
        ' 0.4 give 0.4 here.
        Dim MyMeshDensity As Double = 2.0 * project.FEM3D_modelproperties.cref_Slab * Math.Min(lsub, lInc)

        Return New FEslab3D(myTAG, plT, plateproperties.d, plateproperties, MyMeshDensity, IsActive, True, New Double() {UnitVector_NormalToMainAxis.X, UnitVector_NormalToMainAxis.Y, UnitVector_NormalToMainAxis.Z}, New Double() {UnitVector_MainAxis.X, UnitVector_MainAxis.Y, UnitVector_MainAxis.Z})

    End Function

    ''' <summary>
    ''' Turns both perimeters into point arrays and wraps them as one excavation volume between
    ''' them, active per IsActiveB, with material id 0.
    ''' </summary>
    Function GetTunnelSoilExtractionVolume(ByRef MyTAG As String, ByRef s As MOD_Tunnels.ExtractionPerimeter, ByRef s2 As MOD_Tunnels.ExtractionPerimeter, ByRef IsActiveB() As Boolean) As FEexcavationVolume3D
        Dim xp As Double()
        Dim yp As Double()
        Dim zp As Double()
        s.GeneratePointArrays(xp, yp, zp)

        Dim xp1 As Double()
        Dim yp1 As Double()
        Dim zp1 As Double()
        s2.GeneratePointArrays(xp1, yp1, zp1)
        Return New FEexcavationVolume3D(MyTAG, xp, yp, zp, xp1, yp1, zp1, IsActiveB, True) With {.matid = 0}

    End Function
    ''' <summary>
    ''' Step 1 gives the same volume as the plain overload; any other step is forwarded to
    ''' GeneratePointArrays for both perimeters.
    ''' </summary>
    Function GetTunnelSoilExtractionVolume(ByRef MyTAG As String, ByRef s As MOD_Tunnels.ExtractionPerimeter, ByRef s2 As MOD_Tunnels.ExtractionPerimeter, ByRef IsActiveB() As Boolean, ByRef iSTEP As Integer) As FEexcavationVolume3D
        If iSTEP = 1 Then
            Return GetTunnelSoilExtractionVolume(MyTAG, s, s2, IsActiveB)
        Else
            Dim xp As Double()
            Dim yp As Double()
            Dim zp As Double()
            s.GeneratePointArrays(xp, yp, zp, iSTEP)
            Dim xp1 As Double()
            Dim yp1 As Double()
            Dim zp1 As Double()
            s2.GeneratePointArrays(xp1, yp1, zp1, iSTEP)
            Return New FEexcavationVolume3D(MyTAG, xp, yp, zp, xp1, yp1, zp1, IsActiveB, True) With {.matid = 0}
        End If
    End Function

    ''' <summary>
    ''' Creates a tieback for every bolt of u whose source tag equals ItemTagToMatch and whose tag
    ''' is not yet in iBOLTadded, then records that tag so later rings skip it. Each bolt is
    ''' attached to a panel of rt chosen from the point of perimeter s nearest the bolt start. Panel
    ''' k of rt is taken as the panel built between perimeter points k and k+1.
    ''' </summary>
    Function GetTiebacksFEAtSlabRing(ByRef u As ItemLineSegment, ByRef rt As FESlabCollection, ByRef iBOLTadded As List(Of String), ByRef s As MOD_Tunnels.ExtractionPerimeter, ByRef s2 As MOD_Tunnels.ExtractionPerimeter, ByVal ItemTagToMatch As String, ByVal UseCalcItems As Boolean) As List(Of FEtieback3D)
        Dim perimeterNODES As New List(Of Node3D)
        perimeterNODES.Add(s.PER.PT(s.PER.iXMin).Clone)
        perimeterNODES.Add(s2.PER.PT(s2.PER.iXMin).Clone)
        perimeterNODES.Add(s2.PER.PT(s2.PER.iXMax).Clone)
        perimeterNODES.Add(s.PER.PT(s.PER.iXMax).Clone)

        Dim NewTiebacks As New List(Of FEtieback3D)

        For iB = 0 To u.Bolts.Count - 1
            Dim B As MOD_Anchors3D.Anchor3D = u.Bolts(iB)

            Dim MyTieBackB As FEtieback3D
            Dim sourceItemTag As String = B.TUNNEL_LINESEGTAG

            ' With calculated items, the bolt is matched by its calc-item tag instead of its
            ' line-segment tag.
            If UseCalcItems = True Then sourceItemTag = B.TUNNEL_CALCITEM_TAG

            If sourceItemTag = ItemTagToMatch AndAlso Not iBOLTadded.Contains(B.Tag) Then
                ' Find Closest Points on perimeter
                ' start
                Dim closestStart As Node3D = B.X_START.ToNode3D
                Dim N As Integer = s.PER.PT.Count - 1
                Dim clostestStartIndex As Integer = s.PER.FindClosestPointIndex(closestStart)
                ' The neighbours of the nearest point wrap around: with N = 9, index 0 gets n1 = 9
                ' and index 9 gets n2 = 0.
                Dim n1 As Integer = clostestStartIndex - 1
                Dim n2 As Integer = clostestStartIndex + 1
                If n1 < 0 Then n1 = N
                If n2 > N Then n2 = 0

                ' Select the closest start point that allows perpendicularity
                Dim Dist1 As Double = Mod_Math.Node_Distance(s.PER.PT(n1), closestStart)
                Dim Dist2 As Double = Mod_Math.Node_Distance(s.PER.PT(n2), closestStart)
                Dim ClosestStartPoint As New Node3D
                Dim stabbingSlabTag As String = ""
                ' efficient attachment to Slab
                If (Dist1 < Dist2 AndAlso clostestStartIndex > 0) OrElse clostestStartIndex = N Then
                    stabbingSlabTag = rt.Items(n1).tag
                    ClosestStartPoint = GetTiebackIntersectionToFEMtunnelRingItem(B, rt.Items(n1))
                Else
                    stabbingSlabTag = rt.Items(clostestStartIndex).tag
                    ClosestStartPoint = GetTiebackIntersectionToFEMtunnelRingItem(B, rt.Items(clostestStartIndex))
                End If

                ' The slab tag ties the tieback to the panel it connects to.
                MyTieBackB = GetTiebackFromTunnelBolt(B, stabbingSlabTag, ClosestStartPoint)
                NewTiebacks.Add(MyTieBackB)
                iBOLTadded.Add(B.Tag)
            End If

        Next
        Return NewTiebacks
    End Function
    ''' <summary>
    ''' Rebuilds a slab's polygon vertices as Node3D points, one per entry of xp, reading yp and zp
    ''' at the same indices.
    ''' </summary>
    Function GetPerimeterNodesFromFEslab(ByRef o As FEslab3D) As List(Of Node3D)

        Dim myActuals As New List(Of Node3D)
        For I = 0 To o.xp.GetUpperBound(0)
            myActuals.Add(New Node3D With {.X = o.xp(I), .Y = o.yp(I), .Z = o.zp(I)})
        Next
        Return myActuals

    End Function

    Function GetTiebackIntersectionToFEMtunnelRingItem(ByRef b As MOD_Anchors3D.Anchor3D, ByRef o As FEslab3D) As Node3D


    End Function

    ''' <summary>
    ''' Builds a tieback through three points: start, a point at the free length along start→end (at
    ''' least 0.25), and end. An override start replaces only the first point, and only after the
    ''' free-length point has been placed, so that point still follows the anchor's own start.
    ''' </summary>
    Function GetTiebackFromTunnelBolt(ByRef o As MOD_Anchors3D.Anchor3D, ByRef ConnectionTag As String, Optional OverrideStartNode As Node3D = Nothing) As Object

        Dim startEndNodes As List(Of NODE) = o.GetStartEndNodes(project.DesignSections, project.NODES, 0, project.WaleSegments, project.WallPerimeters, False, project)
        Dim FemTooX As New NODE(False)
        Dim node3DFEm As New Node3D
        Mod_Math.Find_NodeBetweenNodes3DFull(startEndNodes(0).ToNode3D, startEndNodes(1).ToNode3D, Math.Max(o.Lfree, 0.25), node3DFEm, False)
        ' Inserting at index 1 gives the order start, free-length point, end that the constructor
        ' reads.
        startEndNodes.Insert(1, New NODE(False) With {.X = node3DFEm.X, .Y = node3DFEm.Y, .Z = node3DFEm.Z})
        If OverrideStartNode IsNot Nothing Then startEndNodes(0) = OverrideStartNode.ToNode

        ' The second and third points are rounded to 8 decimals, but the start is not. The
        ' cross-section is a square whose side is Dfix scaled by ConvDX.
        Dim myTieback = New FEtieback3D(o.Tag, ConnectionTag,
    startEndNodes(0).X, startEndNodes(0).Y, startEndNodes(0).Z,
    Math.Round(startEndNodes(1).X, 8), Math.Round(startEndNodes(1).Y, 8), Math.Round(startEndNodes(1).Z, 8),
    Math.Round(startEndNodes(2).X, 8), Math.Round(startEndNodes(2).Y, 8), Math.Round(startEndNodes(2).Z, 8),
    o.IsActive,
        New Gr3D_rectangular(project.Tiebacks(o.TB_Index).Dfix * project.GeneralInfo.ConvDX, project.Tiebacks(o.TB_Index).Dfix * project.GeneralInfo.ConvDX, 0.000, Color.Green), Nstages)

        Dim qconc As Double = 1.0
        Dim qgrout As Double = 0.25
        Dim mCABLE As Double
        Dim ECABLE As Double
        o.GetTiebackEAFEM3D(mCABLE, ECABLE)
        Dim MCompression As Double
        Dim qrebar As Double
        Dim qstell As Double
        o.GetTiebackEAgroutFEM3D(qrebar, MCompression, qstell)
        ' Grout inputs come from the anchor scaled by fixed factors. With MCompression 100 and
        ' qstell 8, the second value is 100/2/1.15 ≈ 43.5 and the steel-based terms are 2, 2 and
        ' 4.
        myTieback.ModifyGroutingProperties(MCompression, MCompression / 2.0 / 1.15, qconc * qrebar, qgrout * qstell, qgrout * qstell, 2 * qgrout * qstell, 0.00)
        myTieback.ModifyCableProperties(ECABLE, mCABLE)
        ' Prestress is applied at installation only for prestressed anchors.
        If o.IsPrestressed Then myTieback.AddPrestressAtInstallation(o.Prestress)
        Return myTieback

    End Function

    ''' <summary>
    ''' Adds an internal-pressure plane load on a slab for the stages within 0..nST that carry
    ''' internal pressure. Only one pressure value is kept, from the last qualifying stage in the
    ''' returned list. For example, stages 2 (150) and 3 (200) with nST = 3 both become active with
    ''' 200, while stage 5 is ignored.
    ''' </summary>
    Sub AddSurchargeForTBMpressureAtSlabForCutPerimeter(ByRef Fe3 As FEslab3D, ByRef STG As List(Of ItemStageProperties), ByRef nST As Integer, ByRef nodeIDcounter As Integer)
        Dim myStagesWITH_INTERNAL_PRESSURE As List(Of ItemStageProperties) = ItemStageProperties.ReturnListOfStagesWithInternalPressure(STG, nST)
        If myStagesWITH_INTERNAL_PRESSURE Is Nothing OrElse myStagesWITH_INTERNAL_PRESSURE.Count = 0 Then Exit Sub
        Dim myStageStatus(nST) As Boolean
        Dim pressureSP As Double = 0.0
        Dim HasPressure As Boolean
        For Each S In myStagesWITH_INTERNAL_PRESSURE
            If S.MyN <= nST Then
                pressureSP = S.InternalPressure
                myStageStatus(S.MyN) = True
                HasPressure = True
            End If
        Next
        If HasPressure = False Then Exit Sub

        Dim myNODESLoadsurface As New List(Of FEnode3D)
        ' Takes one new node id per slab vertex, so the shared counter advances by the vertex
        ' count before the load is built.
        For I = 0 To Fe3.xp.GetUpperBound(0)
            nodeIDcounter = nodeIDcounter + 1
            myNODESLoadsurface.Add(New FEnode3D(nodeIDcounter, Fe3.xp(I), Fe3.yp(I), Fe3.zp(I), 0))
        Next
        Dim myPlaneLoad As FEplaneloadSoil3D = AddSurchargeForTBMpressureAtSlab(Fe3, pressureSP, myStageStatus, nodeIDcounter)
        planeLoadsSoil.Add(myPlaneLoad)

    End Sub

    Function AddSurchargeForTBMpressureAtSlab(ByRef Fe3 As FEslab3D, ByRef press As Double, ByRef IsActive() As Boolean, ByRef nodeIDcounter As Integer) As FEplaneloadSoil3D


    End Function

    Sub ImportExcavationWallSegmentWithEmbeddedBeams(ByRef WSEG As MOD_WallPerimeters.WallSegment, ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef iSEG As Integer, ByRef iWP As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef nST As Integer, ByRef iSUR As Integer, ByRef iNODES As Integer)


    End Sub

End Class
