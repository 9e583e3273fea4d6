' Builds the finite-element tunnel model along a polyline of points: each segment and section gets
' a closed ring of lining slabs, an excavation volume, stage-dependent soil loads (internal
' pressure and TBM face pressure) and imposed ground-loss displacements. The two entry routines
' differ mainly in where stage activity comes from: the first asks the line segment U, the second
' reads the stage properties stored on the section perimeters and cuts. Both collect rings in
' build order and link each ring to the next. They then push slabs, excavations and bolts into the
' model's lists. NodeIdCounter is passed by reference so node ids keep growing across rings and
' face loads, and the loss helpers size their stage arrays from the class-level Nstages.
Imports HelixPile.LinearAlgebra3D
Imports HelixPile.MOD_Tunnels
Imports HelixPile.MOD_UtilityLines
Imports HelixPile.MOD_Walls
Imports System.Math

Partial Friend Class systematicFEMmodel3D

#Region "STRUCTURE COMPONENTS"

    '   DECLARE CIVIL STRUCTURE COMPONENTS WITHIN THE SYSTEMATIC MODEL 



#End Region

#Region "TUNNEL GENERATION"

    ''' <summary>
    ''' Creates a sequence of TUNNEL ring lining slabs across n points
    ''' </summary>
    ''' <param name="MyItems">Tunnel items of line collection (p1 to p2)</param>
    Public Sub GenerateTunnelCircularSequenceCorrected(ByRef MyItems As List(Of ItemLinePoint), ByVal OptModelAsSlab As Boolean, ByVal nST As Integer, ByRef NodeIdCounter As Integer, ByRef U As MOD_UtilityLines.ItemLineSegment, ByRef OptUseCalcItemTags As Boolean)


        ' Rings and excavations are gathered locally and reach the model lists only after every
        ' ring has been built and linked.
        Dim VolExcs As New List(Of FEexcavationVolume3D)
        Dim liningnames As New List(Of String)
        Dim tiebacks As New List(Of FEtieback3D)
        Dim slabCollection As New List(Of FESlabCollection)
        ' ringPointIndex(k) holds the MyItems index of the start point of ring k, so the bolt pass
        ' can recover the two points each ring spans.
        Dim ringPointIndex As New List(Of Integer)
        ' Each point is paired with the next, so a list with fewer than two points builds no
        ' rings.
        For ii = 0 To MyItems.Count - 2
            Dim p1 As ItemLinePoint = MyItems(ii)
            Dim p2 As ItemLinePoint = MyItems(ii + 1)
            ' One ring per section at p1; p2.Sections is read with the same index, so p2 needs at
            ' least as many sections as p1.
            For i = 0 To p1.Sections.Count - 1
                ' Bounds 0..nST give nST+1 entries, one per stage.
                Dim isactivelining(nST) As Boolean
                For iSTEP = 0 To nST
                    isactivelining(iSTEP) = U.IsActiveGeneral(iSTEP, p1, p2)

                Next
                Dim secX As SectionForExtraction = p1.Sections(i)
                Dim secX2 As SectionForExtraction = p2.Sections(i)
                ' An empty section tag falls back to the project's first tunnel section, and that
                ' tag is written back onto p1.
                If p1.SECTION_TAG = "" Then
                    p1.SECTION_TAG = Me.project.TunnelSections(0).Tag
                End If
                Dim Tsec As TunnelSection = TunnelSection.ReturnBasedOnTag(p1.SECTION_TAG, Me.project.TunnelSections)
                Dim pin As Plate3Dproperties = Plate3DpropertyGenerator.GeneratePlate3DLiningSection(project.Linings(Tsec.LiningId_final))
                ' The final argument 3 is the perimeter point step: each slab spans three
                ' perimeter intervals.
                Dim liningSlabs As FESlabCollection = Me.AddCircularRing(p1, p2, secX, secX2, Tsec, pin, NodeIdCounter, isactivelining, 3)
                slabCollection.Add(liningSlabs)
                ringPointIndex.Add(ii)
                ' An excavation volume is made only when the section has exactly one cut; zero or
                ' several cuts give none.
                If secX.cuts.Count = 1 Then
                    Dim isactiveris(nST) As Boolean
                    For iSTEP = 0 To nST
                        isactiveris(iSTEP) = U.IsActiveGeneral(iSTEP, p1, p2)
                    Next
                    Dim ax As FEexcavationVolume3D = GetTunnelSoilExtractionVolume(secX.cuts(0).TAG, secX.outer, secX2.outer, isactiveris, 3)
                    VolExcs.Add(ax)
                End If
                ' In this routine all loads use p2's stage properties, and radial loss and
                ' pressure are added whether or not the section has a cut.
                Me.AddRadialSoilLoss(slabCollection.Last, p1, p2, p2.StageProperties, Tsec)
                Me.AddRadialSoilPressure(liningSlabs, p2.StageProperties, nST)
                ' Face pressure and face loss use the first cut of the section at p2, the end face
                ' of the segment.
                If secX2.cuts.Count > 0 Then
                    Dim ax2 = Me.AddSurchargeForTBMpressureAtFrontFace(secX2.cuts(0), p2, p2.StageProperties, nST, NodeIdCounter, secX2.cuts(0).TAG, 3)

                    Dim Fa As FEplaneloadSoil3D = ax2
                    ' The face load comes back Nothing when no stage has face pressure, and only a
                    ' real load is stored.
                    If Fa Is Nothing = False Then
                        Me.planeLoadsSoil.Add(Fa)
                    End If
                    Me.AddFaceSoilLoss(p1, p2, Tsec, p2.StageProperties, secX2.cuts(0), 3)
                End If

            Next
        Next
        ' Rings are linked in build order; with two sections per point the order is
        ' (seg0,sec0),(seg0,sec1),(seg1,sec0)…, so each ring is linked to whichever ring was built
        ' right after it.
        If slabCollection.Count > 1 Then
            For iii As Integer = 0 To slabCollection.Count - 2
                slabCollection(iii).AddConnectionsToNextRing(slabCollection(iii + 1))
            Next
        End If
        For Each asd In slabCollection
            Me.TunnelLinings.AddRange(asd.Items)
        Next
        Me.VolumeExcavations.AddRange(VolExcs)


        If U.Bolts.Count > 0 Then
            Dim itx As Integer = -1
            ' itx pairs each ring with the two points it was built between. Bolts use the outer
            ' perimeter of the first section at those points.
            For Each sld In slabCollection
                itx = itx + 1
                Dim p1 As ItemLinePoint = MyItems(ringPointIndex(itx))
                Dim p2 As ItemLinePoint = MyItems(ringPointIndex(itx) + 1)
                Dim tibacks = GetTiebacksFEAtSlabRing(U, sld, liningnames, p1.Sections.Item(0).outer, p2.Sections.Item(0).outer, p1.TAG, OptUseCalcItemTags)
                If tibacks Is Nothing = False Then
                    Me.Bolts.AddRange(tibacks)
                End If
            Next
        End If


    End Sub
#End Region

#Region "TUNNEL GENERATION FROM CALCULATION ITEMS"

    ''' <summary>
    ''' Same ring, excavation, load and bolt pipeline as the routine above, but stage activity is
    ''' read from the stage properties on the section's outer perimeter and on its cut rather than
    ''' from U.
    ''' </summary>
    Public Sub GenerateTunnelCircularSequenceCorrectedCalcItems(ByRef MyItems As List(Of ItemLinePoint), ByVal OptModelAsSlab As Boolean, ByVal nST As Integer, ByRef NodeIdCounter As Integer, ByRef U As MOD_UtilityLines.ItemLineSegment, ByRef OptUseCalcItemTags As Boolean)
        Dim VolExcs As New List(Of FEexcavationVolume3D)
        Dim liningnames As New List(Of String)
        Dim tiebacks As New List(Of FEtieback3D)
        Dim slabCollection As New List(Of FESlabCollection)
        Dim ringPointIndex As New List(Of Integer)
        For ii = 0 To MyItems.Count - 2
            Dim p1 As ItemLinePoint = MyItems(ii)
            Dim p2 As ItemLinePoint = MyItems(ii + 1)
            For i = 0 To p1.Sections.Count - 1
                Dim isactivelining(nST) As Boolean
                For iSTEP = 0 To nST
                    ' When no stage item comes back for a stage, that entry keeps the array
                    ' default False and the lining is inactive in that stage.
                    Dim CLcal As MOD_ItemStageProperties.ItemStageProperties = MOD_ItemStageProperties.ItemStageProperties.ReturnItemFromStageAndBeyondWithDefinedActiveState(p1.Sections.Item(i).outer.StageProperties, iSTEP)
                    If IsNothing(CLcal) = False Then
                        isactivelining(iSTEP) = CLcal.StageActiveState > 0
                    End If


                Next
                Dim secX As SectionForExtraction = p1.Sections(i)
                Dim secX2 As SectionForExtraction = p2.Sections(i)
                If p1.SECTION_TAG = "" Then
                    p1.SECTION_TAG = Me.project.TunnelSections(0).Tag
                End If
                Dim Tsec As TunnelSection = TunnelSection.ReturnBasedOnTag(p1.SECTION_TAG, Me.project.TunnelSections)
                Dim pin As Plate3Dproperties = Plate3DpropertyGenerator.GeneratePlate3DLiningSection(project.Linings(Tsec.LiningId_final))
                Dim liningSlabs As FESlabCollection = Me.AddCircularRing(p1, p2, secX, secX2, Tsec, pin, NodeIdCounter, isactivelining, 3)
                slabCollection.Add(liningSlabs)
                ringPointIndex.Add(ii)
                ' All loads here sit inside the single-cut branch and are driven by the cut's
                ' stage properties, so a section without exactly one cut gets a lining ring but no
                ' excavation or loads.
                If secX.cuts.Count = 1 Then
                    Dim isactiveris(nST) As Boolean
                    For iSTEP = 0 To nST
                        Dim CLcal As MOD_ItemStageProperties.ItemStageProperties = MOD_ItemStageProperties.ItemStageProperties.ReturnItemFromStageAndBeyondWithDefinedActiveState(secX.cuts(0).StageProperties, iSTEP)
                        If IsNothing(CLcal) = False Then
                            isactiveris(iSTEP) = CLcal.StageActiveState > 0
                        End If

                    Next
                    Dim ax As FEexcavationVolume3D = GetTunnelSoilExtractionVolume(secX.cuts(0).TAG, secX.outer, secX2.outer, isactiveris, 3)
                    VolExcs.Add(ax)
                    Me.AddRadialSoilLoss(slabCollection.Last, p1, p2, secX.cuts(0).StageProperties, Tsec)
                    Me.AddRadialSoilPressure(liningSlabs, secX.cuts(0).StageProperties, nST)
                    ' secX2.cuts(0) is read without a count check, so when p1's section has a cut,
                    ' p2's matching section must have one too.
                    Dim ax2 = Me.AddSurchargeForTBMpressureAtFrontFace(secX2.cuts(0), p2, secX.cuts(0).StageProperties, nST, NodeIdCounter, secX2.cuts(0).TAG, 3)

                    ' The face-pressure function declares no return type, so ax2 is an Object and
                    ' is converted here.
                    Dim Fa As FEplaneloadSoil3D = ax2
                    If Fa Is Nothing = False Then

                        Me.planeLoadsSoil.Add(Fa)
                    End If
                    Me.AddFaceSoilLoss(p1, p2, Tsec, secX.cuts(0).StageProperties, secX2.cuts(0), 3)




                End If


            Next
        Next
        If slabCollection.Count > 1 Then
            For iii As Integer = 0 To slabCollection.Count - 2
                slabCollection(iii).AddConnectionsToNextRing(slabCollection(iii + 1))
            Next
        End If
        For Each asd In slabCollection
            Me.TunnelLinings.AddRange(asd.Items)
        Next
        Me.VolumeExcavations.AddRange(VolExcs)


        If U.Bolts.Count > 0 Then
            Dim itx As Integer = -1
            For Each sld In slabCollection
                itx = itx + 1
                Dim p1 As ItemLinePoint = MyItems(ringPointIndex(itx))
                Dim p2 As ItemLinePoint = MyItems(ringPointIndex(itx) + 1)
                Dim tibacks = GetTiebacksFEAtSlabRing(U, sld, liningnames, p1.Sections.Item(0).outer, p2.Sections.Item(0).outer, p1.TAG, OptUseCalcItemTags)
                If tibacks Is Nothing = False Then
                    Me.Bolts.AddRange(tibacks)
                End If
            Next
        End If


    End Sub

#End Region

#Region "TUNNEL RING AND SOIL LOADS"

    ''' <summary>
    ''' Creates a closed TUNNEL ring of lining slabs between two points
    ''' </summary>
    Public Function AddCircularRing(ByRef p1 As ItemLinePoint, ByRef p2 As ItemLinePoint, ByRef s As SectionForExtraction, ByRef s2 As SectionForExtraction, ByRef tsec As TunnelSection, ByRef plateproperties As Plate3Dproperties, ByRef nodeidcounter As Integer, ByRef isactivelining() As Boolean, ByRef iSTEP As Integer) As FESlabCollection
        ' Splits the section perimeter into slabs of iSTEP point intervals and closes the ring
        ' with a last slab back to point 0.
        Dim LiningSlabs As New FESlabCollection

        ' Cylinder of radius tsec.r on the axis p1.N1 to p2.N1; every slab of the ring gets this
        ' surface through EnableModifiedGeometry.
        Dim surfx As New postConGeom_Cylinder(New FEline3D(p1.N1.x, p1.N1.y, p1.N1.z, p2.N1.x, p2.N1.y, p2.N1.z), tsec.r)

        Dim iix As Integer = 0
        ' Mesh refinement limit is three times the project's slab refinement value.
        Dim maxmeshrefinement As Double = 3 * project.FEM3D_modelproperties.cref_Slab
        Dim str As String
        ' Example with 12 points and step 3: the bound is 8, so i = 0, 3, 6 gives slabs 0-3, 3-6,
        ' 6-9; with 11 points the same slabs are made and point 10 is not a slab corner.
        For i = 0 To s.outer.PER.PT.Count - 1 - iSTEP Step iSTEP
            str = p1.TAG & "_" & CStr(i)
            Dim myslab As FEslab3D = Me.GetFEslabFromTunnelSectionPoints(s, s2, i, i + iSTEP, str, nodeidcounter, isactivelining, plateproperties, maxmeshrefinement)
            myslab.EnableModifiedGeometry(surfx)
            LiningSlabs.Items.Add(myslab)
            ' iix keeps the end index of the last slab so the closing slab starts there.
            iix = i + iSTEP


        Next

        ' The closing slab is tagged with the point count, which the loop tags (multiples of the
        ' step below the count) never use.
        str = p1.TAG & "_" & CStr(s.outer.PER.PT.Count)
        Dim lastslab = GetFEslabFromTunnelSectionPoints(s, s2, iix, 0, str, nodeidcounter, isactivelining, plateproperties, maxmeshrefinement)
        lastslab.EnableModifiedGeometry(surfx)
        LiningSlabs.Items.Add(lastslab)

        ' Called only after the closing slab is in Items, so the connections see the full ring.
        LiningSlabs.AddConnectionsFromStartToClose(True, 0, False)


        Return LiningSlabs


    End Function
    Public Sub AddRadialSoilPressure(ByRef FElinings As FESlabCollection, ByRef STG As List(Of MOD_ItemStageProperties.ItemStageProperties), ByRef nST As Integer)

        ' Only stages carrying internal pressure, limited to nST, are returned.
        Dim qqq As List(Of MOD_ItemStageProperties.ItemStageProperties) = MOD_ItemStageProperties.ItemStageProperties.ReturnListOfStagesWithInternalPressure(STG, nST)
        If qqq Is Nothing = False Then
            If qqq.Count <> 0 Then

                Dim isactivecontraction(nST) As Boolean
                Dim loadPressure As Double = 0
                Dim hasPressureStage As Boolean = False
                ' One pressure is used for every stage: the last qualifying item in list order
                ' wins, while each qualifying stage is flagged active; stages 2 at 50 and 5 at 80
                ' give 80 active in stages 2 and 5.
                For Each item In qqq
                    If item.MyN <= nST Then
                        loadPressure = item.InternalPressure
                        isactivecontraction(item.MyN) = True
                        hasPressureStage = True
                    End If
                Next
                If hasPressureStage Then

                    ' One plane load is requested per slab of the ring, and each result is added
                    ' to planeLoadsSoil.
                    For Each FEslab In FElinings.Items

                        Dim perimeterNodes As New List(Of FEnode3D)
                        For ic As Integer = 0 To FEslab.xp.GetUpperBound(0)
                            perimeterNodes.Add(New FEnode3D(0, FEslab.xp(ic), FEslab.yp(ic), FEslab.zp(ic), 0))
                        Next

                        Dim PLX As FEplaneloadSoil3D = Me.AddRadialSoilPressureAtSlab(FEslab, loadPressure, isactivecontraction)

                        Me.planeLoadsSoil.Add(PLX)

                    Next
                End If
            End If

        End If


    End Sub
    Public Function AddRadialSoilPressureAtSlab(ByRef Fe3 As FEslab3D, ByRef press As Double, ByRef IsActive() As Boolean) As FEplaneloadSoil3D


    End Function


    ''' <summary>
    ''' Creates the TBM face pressure load on the front face perimeter for the stages with face pressure
    ''' </summary>
    Public Function AddSurchargeForTBMpressureAtFrontFace(ByRef c As MOD_Tunnels.ExtractionPerimeter, ByRef p As MOD_UtilityLines.ItemLinePoint, ByRef STG As List(Of MOD_ItemStageProperties.ItemStageProperties), ByRef nST As Integer, ByRef nodeIDcounter As Integer, ByRef MyTAG As String, ByRef iSTEP As Integer)


        ' No stage with face pressure means no load, and Nothing is returned.
        Dim qqq As List(Of MOD_ItemStageProperties.ItemStageProperties) = MOD_ItemStageProperties.ItemStageProperties.ReturnListOfStagesWithFacePressure(STG, nST)
        If qqq Is Nothing Then Return Nothing
        If qqq.Count = 0 Then Return Nothing

        Dim isactivecontraction(nST) As Boolean
        Dim loadPressure As Double = 0
        Dim hasPressureStage As Boolean = False
        ' Same rule as for internal pressure: the last qualifying stage sets the single pressure
        ' and each qualifying stage is flagged active.
        For Each item In qqq
            If item.MyN <= nST Then
                loadPressure = item.facePressure
                isactivecontraction(item.MyN) = True
                hasPressureStage = True
            End If
        Next
        If hasPressureStage Then

            Dim perimeterNodes As New List(Of FEnode3D)
            ' Every iSTEP-th cut point becomes a node with a fresh id; the counter is ByRef, so
            ' the caller's ids advance too.
            For i = 0 To c.PER.PT.Count - 1 Step iSTEP
                nodeIDcounter = nodeIDcounter + 1
                perimeterNodes.Add(New FEnode3D(nodeIDcounter, c.PER.PT(i).X, c.PER.PT(i).Y, c.PER.PT(i).Z, 0))
            Next
            ' The face load uses a fixed refinement of 10, independent of the project slab
            ' refinement.
            Dim meshrefinmeent As Double = 10
            ' The load direction is the point's direction rotated a quarter turn in plan; rounding
            ' X and Y to six decimals sets components below 5e-7 to zero, and Z is left unrounded.
            Dim surnorma As New MOD_RC_Slab.Node3D With {.X = p.DIR.x, .Y = p.DIR.y, .Z = p.DIR.z}
            surnorma.RotatePlan(PI * 0.5)

            surnorma.X = Round(surnorma.X, 6)
            surnorma.Y = Round(surnorma.Y, 6)
            Dim Pl As FEplaneloadSoil3D = Me.AddSurchargeForOnPerimeter(perimeterNodes, surnorma, loadPressure, isactivecontraction, MyTAG, meshrefinmeent)

            Return Pl

        End If
        Return Nothing


    End Function

    Public Function AddSurchargeForOnPerimeter(ByRef PER As List(Of FEnode3D), ByRef DIR As MOD_RC_Slab.Node3D, ByRef press As Double, ByRef IsActive() As Boolean, ByRef MyTAG As String, ByRef MyMeshRefinement As Double) As FEplaneloadSoil3D
        ' Every face-pressure load is tagged with the TBMPFACE_ prefix plus the cut tag.
        Dim tag As String = "TBMPFACE_" & MyTAG
        ' NSTAGES is the upper bound, not the length, so the component arrays get NSTAGES+1
        ' entries matching IsActive.
        Dim NSTAGES As Integer = IsActive.GetUpperBound(0)
        Dim dimmm As Integer = NSTAGES


        Dim dsX(dimmm) As Double
        Dim dsY(dimmm) As Double
        Dim dsZ(dimmm) As Double

        ' The same vector is written for every stage and IsActive selects where it applies; press
        ' 100 with DIR (0, 1, 0.2) gives (0, 100, -20), the Z component being negated.
        For iSTEP = 0 To dimmm
            dsX(iSTEP) = press * DIR.X
            dsY(iSTEP) = press * DIR.Y
            dsZ(iSTEP) = -press * DIR.Z


        Next


        Return New FEplaneloadSoil3D(tag, PER, dsX, dsY, dsZ, IsActive, MyMeshRefinement, NSTAGES)


    End Function
    Public Sub AddRadialSoilLoss(ByRef Shellcollection As FESlabCollection, ByRef p1 As ItemLinePoint, ByRef p2 As ItemLinePoint, ByRef stageproperties As List(Of MOD_ItemStageProperties.ItemStageProperties), ByRef Tsec As MOD_Tunnels.TunnelSection)
        Dim actualStageLoss As List(Of MOD_ItemStageProperties.ItemStageProperties) = stageproperties
        If actualStageLoss Is Nothing = False Then
            If actualStageLoss.Count <> 0 Then
                'CREATE the abatement function
                Dim isactiveloss(Nstages) As Boolean
                ' These arrays are sized from the class field Nstages, not from the nST the
                ' callers use.
                Dim PercLoss(Nstages) As Double
                Dim PercLoss_start(Nstages) As Double
                Dim OptRingLoss As Boolean = False
                ' Items past Nstages or without UseVolumeLoss are skipped; percentages become
                ' fractions, so 1.5 becomes 0.015.
                For Each item In actualStageLoss
                    If item.MyN <= Nstages Then
                        If item.UseVolumeLoss Then
                            PercLoss(item.MyN) = item.VolumeLossPercent / 100.0
                            PercLoss_start(item.MyN) = item.VolumeLossPercent_start / 100.0
                            isactiveloss(item.MyN) = True
                            OptRingLoss = True
                        End If
                    End If
                Next

                'radial
                If Tsec.GenericSection.Areas.Count = 1 And OptRingLoss Then
                    ' Runs only for a section with exactly one area and at least one loss stage;
                    ' each slab's imposed displacement field is replaced, centred on the axis
                    ' p1.N1 to p2.N1.
                    For Each Fe3 In Shellcollection.Items
                        Fe3.ImposedDisplacementField = New FEimposedDispShell3D_CylinderCenterOriented(isactiveloss, New FEline3D(p1.N1.x, p1.N1.y, p1.N1.z, p2.N1.x, p2.N1.y, p2.N1.z))

                        ReDim Fe3.ImposedDisplacementField.FactorField(Nstages)

                        ' Plan components of the segment axis, used below to build a horizontal
                        ' offset perpendicular to it.
                        Dim dxyz As Double = p2.N1.x - p1.N1.x
                        Dim dyyz As Double = p2.N1.y - p1.N1.y
                        For iSTEP = 0 To Nstages
                            If isactiveloss(iSTEP) Then

                                ' Radial shrink of an equivalent circle: radius of area A minus
                                ' radius of A(1-loss); A = 9π (r = 3) with loss 0.01 gives 3 -
                                ' 2.98496 = 0.01504.
                                Dim Rabatement As Double = Sqrt(Tsec.GenericSection.Areas(0).calcArea / PI) - Sqrt(Tsec.GenericSection.Areas(0).calcArea * (1.0 - PercLoss(iSTEP)) / PI)
                                Dim Rabatement_start As Double = Sqrt(Tsec.GenericSection.Areas(0).calcArea / PI) - Sqrt(Tsec.GenericSection.Areas(0).calcArea * (1.0 - PercLoss_start(iSTEP)) / PI)
                                'THEN WE MUST fill in the linear factor field
                                Dim px1() As Double = {p2.N1.x, p2.N1.y, p2.N1.z}
                                ' px2 is p2 shifted by (-dy, dx, 0), at right angles to the axis
                                ' in plan; the points pair with the values, so p2 and px2 get the
                                ' loss radius and p1 gets the start radius.
                                Dim px2() As Double = {p2.N1.x - dyyz, p2.N1.y + dxyz, p2.N1.z}
                                Dim sy1() As Double = {p1.N1.x, p1.N1.y, p1.N1.z}
                                Dim zv2() As Double = {Rabatement, Rabatement, Rabatement_start}
                                Fe3.ImposedDisplacementField.FactorField(iSTEP) = New FEfactorField3D_Linear(px1, px2, sy1, zv2)


                                ' In each stage with volume loss the slab itself is switched off
                                ' while the displacement is imposed.
                                Fe3.isActive(iSTEP) = False
                            End If
                        Next
                    Next
                End If

            End If
        End If
    End Sub

    Public Sub AddFaceSoilLoss(ByRef p1 As ItemLinePoint, ByRef p2 As ItemLinePoint, ByRef Tsec As TunnelSection, ByRef stageproperties As List(Of MOD_ItemStageProperties.ItemStageProperties), ByRef c As MOD_Tunnels.ExtractionPerimeter, ByRef iSTEP As Integer)
        Dim actualStageLoss As List(Of MOD_ItemStageProperties.ItemStageProperties) = stageproperties
        If actualStageLoss Is Nothing = False Then
            If actualStageLoss.Count <> 0 Then
                'CREATE the abatement function
                Dim isactiveloss(Nstages) As Boolean

                Dim PercLoss(Nstages) As Double

                Dim OptRingLoss As Boolean = False
                ' Same stage filter as radial loss, but driven by UseFaceVolumeLoss and
                ' FaceVolumeLossPercent, and there is no start value.
                For Each item In actualStageLoss
                    If item.MyN <= Nstages Then
                        If item.UseFaceVolumeLoss Then
                            PercLoss(item.MyN) = item.FaceVolumeLossPercent / 100.0
                            isactiveloss(item.MyN) = True
                            OptRingLoss = True
                        End If
                    End If
                Next
                'create percentage, active state and apply to section plane perimeter
                If Tsec.GenericSection.Areas.Count = 1 And OptRingLoss Then
                    ' Face perimeter nodes take every iSTEP-th cut point and use id 0, so
                    ' NodeIdCounter is not advanced here.
                    Dim perimeterNodes As New List(Of FEnode3D)
                    For i = 0 To c.PER.PT.Count - 1 Step iSTEP
                        perimeterNodes.Add(New FEnode3D(0, c.PER.PT(i).X, c.PER.PT(i).Y, c.PER.PT(i).Z, 0))
                    Next

                    Dim ffd As New MOD_RC_Slab.Node3D
                    With ffd
                        .X = p2.DIR.x
                        .Y = p2.DIR.y
                        .Z = p2.DIR.z
                    End With
                    ' The displacement direction is built by norm3D from p1 - p2, pointing from
                    ' the end point back along the segment.
                    Dim Fe3 As New FEimposedDispShell3D_SingleDirection(isactiveloss, LinearAlgebra3D.norm3D(New Double() {p1.N1.x - p2.N1.x, p1.N1.y - p2.N1.y, p1.N1.z - p2.N1.z}))

                    ReDim Fe3.FactorField(Nstages)

                    ' The contraction is tagged faceContr plus p2's tag and shares isactiveloss
                    ' with its displacement field.
                    Dim facecontr As FEplaneContractionSoil3D = New FEplaneContractionSoil3D("faceContr" & p2.TAG, perimeterNodes, Fe3, isactiveloss, False)

                    For iStage = 0 To Nstages
                        If isactiveloss(iStage) Then

                            Dim perimeterdistance As Double = PercLoss(iStage)

                            ' Loss fraction times segment length; a 0.5% loss over 1.5 m gives
                            ' 0.0075.
                            Dim scalerr As Double = perimeterdistance * Sqrt(LinearAlgebra3D.dotproduct3D(New Double() {p1.N1.x - p2.N1.x, p1.N1.y - p2.N1.y, p1.N1.z - p2.N1.z}, New Double() {p1.N1.x - p2.N1.x, p1.N1.y - p2.N1.y, p1.N1.z - p2.N1.z}))

                            Fe3.FactorField(iStage) = New FEfactorField3D_Linear(0.0, 0.0, 0.0, scalerr)
                        End If
                    Next
                    ' The contraction is added only when the single-area and loss-stage condition
                    ' holds; otherwise nothing is stored.
                    Me.planeContractionSoil.Add(facecontr)
                End If
            End If
        End If
    End Sub

#End Region

End Class
