' Turns a project's footing piles and tunnel alignments into 3D finite-element objects for the
' model held by this class. Each footing pile becomes a chain of generic beam segments joined end
' to end by stiff springs. The chain is wrapped in an FEpile3D and then tied to the footing slab,
' and section descriptors are mapped to cross-section graphics scaled by the project's ConvDX.
' Tunnel import walks every utility network and then every line segment, choosing one of two
' generators from the shape type of the segment's first section. The circular sequence builds
' lining rings of slabs between consecutive alignment points, along with per-stage activity flags,
' TBM pressure loads, excavation volumes and bolts, and appends them to the class's shared
' collections. NodeID and NodeIdCounter are passed ByRef through these calls, so node numbering
' continues across everything generated.
Imports MathNet.Numerics.LinearAlgebra
Imports MOD_3D_Project
Imports MOD_Tunnels

Partial Friend Class systematicFEMmodel3D


    '___________________________________________________________________________________________________________________________________EXCAVATION VOLUMES FROM TUNNELING


    ''' <summary>
    ''' CONVERTS A FOOTING PILE TO A FE PILE
    ''' </summary>
    Public Function FootingPileToFEMpile(ByRef p As FootingPile, ByRef iP As Integer, ByRef FT_TAG As String, ByRef IsActiveB() As Boolean, ByRef FOOT_THETA_DEG As Double, ByRef NodeID As Integer, Optional ByRef MyItemTag As String = "") As FEpile3D
        ' The default tag combines the footing tag with the pile's index, so FT_TAG "F1" and iP 2
        ' give "FTPILE_F1_2"; a non-empty MyItemTag replaces it entirely.
        Dim FTTAG As String = "FTPILE_" & FT_TAG & "_" & CStr(iP)
        If MyItemTag <> "" Then
            FTTAG = MyItemTag
        End If

        p.MyPile.Lfree()
        p.MyPile.Lfix()

        ' Holds one beam per pile segment; the segments are later chained by springs in list
        ' order, so the list order decides which segments get connected.
        Dim PartialList As New List(Of FEgenericBeam3D)
        'START DISCRETIZATION OF FOOTING TO PILE CONTINUOUS SEGMENTS
        Dim var As List(Of FEbeamEuler3D) = ListOfPileElements(p, iP, FT_TAG, IsActiveB, FOOT_THETA_DEG, NodeID)

        ' Builds one beam per element in var. Segment ii's end points come from the pile's segment
        ' table Li(ii), whose start length Li and end length Lf are turned into coordinates along
        ' the pile inclined by FOOT_THETA_DEG, so var and Li must have matching counts.
        For ii As Integer = 0 To var.Count - 1
            'X_START
            Dim N1 As NODE = p.GetNodePositionAtLength(FOOT_THETA_DEG, CSng(p.MyPile.MyPile.Li(ii).Li))
            Dim N2 As NODE = p.GetNodePositionAtLength(FOOT_THETA_DEG, CSng(p.MyPile.MyPile.Li(ii).Lf))
            'TO GO BACK TO PILE CONTINUOUS SEGMENTS
            Dim MyGraphicSectionOriginal As Graphics3DbeamSection = getPileGraphicOjbject(project.NonHelicalSections(p.MyPile.MyPile.Li(ii).NonHelicalIndex), Color.IndianRed)
            Dim ModifiedBeamGraphic As Graphics3DbeamSection = MyGraphicSectionOriginal
            ' Segment names append "sec" and the index, giving for example "FTPILE_F1_2sec0"; the
            ' spring step below refers to beams by these tags, so they must stay unique within the
            ' pile.
            Dim newName As String = FTTAG & "sec" & CStr(ii)
            PartialList.Add(New FEgenericBeam3D(newName, 1, N1.X, N1.Y, N1.Z, N2.X, N2.Y, N2.Z, IsActiveB, ModifiedBeamGraphic, True))
            ' Stiffness values are copied from the matching element of var, except E, which is
            ' taken from var's first element for every segment; the last two arguments are passed
            ' as zero.
            PartialList(PartialList.Count - 1).ModifyProperties(var.Item(0).E, var.Item(ii).G, var.Item(ii).A, var.Item(ii).Iy, var.Item(ii).Iz, var.Item(ii).J, 0, 0)
        Next


        ' Joins each beam to the next with springs of 9000000 in all six components, so N beams
        ' get N-1 connections and a single-segment pile gets none.
        For jjj As Integer = 0 To PartialList.Count - 2
            PartialList.Item(jjj).addBeamToBeamConnectionSprings(PartialList(jjj + 1).tag, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0, 9000000.0)
        Next
        ' The pile object keeps FTTAG, the stage flags and the ordered segment list.
        Return New FEpile3D(FTTAG, IsActiveB, PartialList)

    End Function
    ''' <summary>
    ''' Picks a cross-section graphic from SectionType and scales every size by ConvDX. Codes 0, 2
    ''' and 4 give circles of diameter getD, code 1 gives a rectangle, and code 3 branches again on
    ''' the steel beam type. Any code not listed leaves the local unassigned, so the function
    ''' returns Nothing.
    ''' </summary>
    Public Function getPileGraphicOjbject(ByRef NonHelicalSection As Object, ByRef MyColor As Color) As Graphics3DbeamSection

        Dim SteelType As Object = NonHelicalSection.SectionType

        Dim ModifiedBeamGraphic As Graphics3DbeamSection
        ' Non-steel sections ignore MyColor and use fixed colours; only the steel branch draws
        ' with the caller's colour.
        If SteelType = 0 Then 'Concrete_solid

            Dim MyD As Double = NonHelicalSection.getD * project.GeneralInfo.ConvDX
            Dim Rotation As Double = 0
            ModifiedBeamGraphic = New Gr3D_Circle(MyD, Rotation, Color.LightGray)

        ElseIf SteelType = 2 Then 'Hollow pile
            Dim MyD As Double = NonHelicalSection.getD * project.GeneralInfo.ConvDX
            Dim Rotation As Double = 0
            ModifiedBeamGraphic = New Gr3D_Circle(MyD, Rotation, Color.LightGray)

        ElseIf SteelType = 1 Then 'square
            ' Square sections use getD as the width and getDside as the depth.
            Dim Mybf As Double = NonHelicalSection.getD * project.GeneralInfo.ConvDX
            Dim MyD As Double = NonHelicalSection.getDside * project.GeneralInfo.ConvDX
            Dim Rotation As Double = 0
            ModifiedBeamGraphic = New Gr3D_rectangular(Mybf, MyD, Rotation, Color.LightGray)
        ElseIf SteelType = 4 Then 'Encased pile
            Dim MyD As Double = NonHelicalSection.getD * project.GeneralInfo.ConvDX
            Dim Rotation As Double = 0
            ModifiedBeamGraphic = New Gr3D_Circle(MyD, Rotation, Color.SandyBrown)

        ElseIf SteelType = 3 Then 'steel
            Dim CurrentSteelBeam As SteelBeam = NonHelicalSection.getSteelbeam
            Dim SteelBeamType As Object = NonHelicalSection.getSteelBeamType
            If SteelBeamType = 1 Then 'tubular
                Dim Mybf As Double = CurrentSteelBeam.D * project.GeneralInfo.ConvDX
                Dim Rotation As Double = 0
                ModifiedBeamGraphic = New Gr3D_Circle(Mybf, Rotation, MyColor)
            ElseIf SteelBeamType = 0 Then 'downward y

                Dim Mybf As Double = CurrentSteelBeam.bf * project.GeneralInfo.ConvDX
                Dim MyD As Double = CurrentSteelBeam.D * project.GeneralInfo.ConvDX
                Dim Myt As Double = CurrentSteelBeam.tf * project.GeneralInfo.ConvDX
                Dim Myb As Double = CurrentSteelBeam.tw * project.GeneralInfo.ConvDX
                ' The stored rotation is in degrees and is converted to radians, so 90 gives
                ' 90/360*2π = π/2 ≈ 1.5708; circular shapes keep zero rotation.
                Dim Rotation As Double = CurrentSteelBeam.Rotation / 360 * 2 * Math.PI
                ModifiedBeamGraphic = New Gr3D_Ibeam(Mybf, MyD, Myt, Myb, Rotation, MyColor)

            ElseIf SteelBeamType = 2 Then 'box
                Dim Mybf As Double = CurrentSteelBeam.bf * project.GeneralInfo.ConvDX
                Dim MyD As Double = CurrentSteelBeam.D * project.GeneralInfo.ConvDX
                Dim Rotation As Double = CurrentSteelBeam.Rotation / 360 * 2 * Math.PI
                ModifiedBeamGraphic = New Gr3D_rectangular(Mybf, MyD, Rotation, MyColor)

            ElseIf SteelBeamType = 3 Then 'rectbox
                Dim Mybf As Double = CurrentSteelBeam.bf * project.GeneralInfo.ConvDX
                Dim MyD As Double = CurrentSteelBeam.D * project.GeneralInfo.ConvDX
                Dim Rotation As Double = CurrentSteelBeam.Rotation / 360 * 2 * Math.PI
                ModifiedBeamGraphic = New Gr3D_rectangular(Mybf, MyD, Rotation, MyColor)

            ElseIf SteelBeamType = 4 Then 'I downward
                Dim Mybf As Double = CurrentSteelBeam.bf * project.GeneralInfo.ConvDX
                Dim MyD As Double = CurrentSteelBeam.D * project.GeneralInfo.ConvDX
                Dim Myt As Double = CurrentSteelBeam.tf * project.GeneralInfo.ConvDX
                Dim Myb As Double = CurrentSteelBeam.tw * project.GeneralInfo.ConvDX
                Dim Rotation As Double = CurrentSteelBeam.Rotation / 360 * 2 * Math.PI
                ModifiedBeamGraphic = New Gr3D_Ibeam(Mybf, MyD, Myt, Myb, Rotation, MyColor)

            ElseIf SteelBeamType = 5 Then 'circular
                Dim Mybf As Double = CurrentSteelBeam.D * project.GeneralInfo.ConvDX
                Dim Rotation As Double = 0
                ModifiedBeamGraphic = New Gr3D_Circle(Mybf, Rotation, MyColor)

            ElseIf SteelBeamType = 6 Then 'Rect
                Dim Mybf As Double = CurrentSteelBeam.bf * project.GeneralInfo.ConvDX
                Dim MyD As Double = CurrentSteelBeam.D * project.GeneralInfo.ConvDX
                Dim Rotation As Double = CurrentSteelBeam.Rotation / 360 * 2 * Math.PI
                ModifiedBeamGraphic = New Gr3D_rectangular(Mybf, MyD, Rotation, MyColor)


            ElseIf SteelBeamType = 7 Then 'upward y
                Dim Mybf As Double = CurrentSteelBeam.bf * project.GeneralInfo.ConvDX
                Dim MyD As Double = CurrentSteelBeam.D * project.GeneralInfo.ConvDX
                Dim Myt As Double = CurrentSteelBeam.tf * project.GeneralInfo.ConvDX
                Dim Myb As Double = CurrentSteelBeam.tw * project.GeneralInfo.ConvDX
                Dim Rotation As Double = CurrentSteelBeam.Rotation / 360 * 2 * Math.PI
                ModifiedBeamGraphic = New Gr3D_Ibeam(Mybf, MyD, Myt, Myb, Rotation, MyColor)

            ElseIf SteelBeamType = 8 Then 'I upward


                Dim Mybf As Double = CurrentSteelBeam.bf * project.GeneralInfo.ConvDX
                Dim MyD As Double = CurrentSteelBeam.D * project.GeneralInfo.ConvDX
                Dim Myt As Double = CurrentSteelBeam.tf * project.GeneralInfo.ConvDX
                Dim Myb As Double = CurrentSteelBeam.tw * project.GeneralInfo.ConvDX
                Dim Rotation As Double = CurrentSteelBeam.Rotation / 360 * 2 * Math.PI
                ModifiedBeamGraphic = New Gr3D_Ibeam(Mybf, MyD, Myt, Myb, Rotation, MyColor)

            End If
        End If

        Return ModifiedBeamGraphic
    End Function
    ''' <summary>
    ''' Returns a new list with no elements added in this body; its count decides how many segments
    ''' FootingPileToFEMpile builds.
    ''' </summary>
    Public Function ListOfPileElements(ByRef p As FootingPile, ByRef iP As Integer, ByRef FT_TAG As String, ByRef IsActiveB() As Boolean, ByRef FOOT_THETA_DEG As Double, ByRef NodeID As Integer) As List(Of FEbeamEuler3D)

        Dim var As New List(Of FEbeamEuler3D)

        Return var
    End Function
    ''' <summary>
    ''' Maps a concrete section's typology to a graphic, scaling by the ConvDX of the
    ''' ProjectInformation passed in rather than the class's project. Rectangular sections and bored
    ''' piles become rectangles; the other listed types become circles of diameter H.
    ''' </summary>
    Public Function FoundationPileSectionGraphic(ByRef sec As Object, ByRef MyI As ProjectInformation) As Object
        Dim CS As ConcreteSection = sec.getConcreteSection
        Dim CSSteelID As Integer = CS.Type
        Select Case CSSteelID
            Case ConcreteSectionTypology.Rectangular
                Dim MyBf As Double = CS.Bf * MyI.ConvDX
                Dim MyD As Double = CS.H * MyI.ConvDX
                Dim Myt As Double = 0
                Dim Myb As Double = 0
                Dim Rotation As Double = 0
                Return New Gr3D_rectangular(MyBf, MyD, Rotation, Color.LightGray)
            Case ConcreteSectionTypology.Circular
                Dim D1 As Double = CS.H * MyI.ConvDX
                Dim Rotation As Double = 0
                Return New Gr3D_Circle(D1, Rotation, Color.LightGray)
            Case ConcreteSectionTypology.DiaphragmWall
                Dim D1 As Double = CS.H * MyI.ConvDX
                Dim Rotation As Double = 0
                Return New Gr3D_Circle(D1, Rotation, Color.LightGray)
            Case ConcreteSectionTypology.Stripwall
                Dim D1 As Double = CS.H * MyI.ConvDX
                Dim Rotation As Double = 0
                Return New Gr3D_Circle(D1, Rotation, Color.LightGray)
            Case ConcreteSectionTypology.UserDefined
                ' User-defined sections draw as a circle of diameter H when the steel contains
                ' concrete. Otherwise the first beam in SteelBMS sets the shape, with an H circle
                ' as the fallback when that list is empty.
                If CS.SteelSecHasConc Then
                    Dim D1 As Double = CS.H * MyI.ConvDX
                    Dim Rotation As Double = 0
                    Return New Gr3D_Circle(D1, Rotation, Color.LightGray)
                Else
                    If CS.SteelBMS.Count > 0 Then
                        Return getStrutSteelBeam(CS.SteelBMS(0).BM, Color.IndianRed)
                    Else

                        Dim D1 As Double = CS.H * MyI.ConvDX
                        Dim Rotation As Double = 0
                        Return New Gr3D_Circle(D1, Rotation, Color.LightGray)

                    End If
                End If
            ' Hollow piles use SaddleBrown circles, which sets them apart from the LightGray solid
            ' circular sections.
            Case ConcreteSectionTypology.HollowPile
                Dim D1 As Double = CS.H * MyI.ConvDX
                Dim Rotation As Double = 0
                Return New Gr3D_Circle(D1, Rotation, Color.SaddleBrown)
            ' Bored piles are drawn as Bf by H rectangles rather than circles.
            Case ConcreteSectionTypology.BoredPile
                Dim MyD As Double = CS.Bf * MyI.ConvDX
                Dim MyB As Double = CS.H * MyI.ConvDX
                Dim Myt As Double = 0
                Dim MyTw As Double = 0
                Dim Rotation As Double = 0
                Return New Gr3D_rectangular(MyD, MyB, Rotation, Color.LightGray)
            Case Else
                ' Unknown typologies clamp H to at least 0.001 before scaling, so a zero or
                ' negative height still draws a visible circle; H = 0 with ConvDX = 1000 gives a
                ' diameter of 1.
                Dim D1 As Double = Math.Max(CS.H, 0.001) * MyI.ConvDX
                Dim Rotation As Double = 0
                Return New Gr3D_Circle(D1, Rotation, Color.SaddleBrown)
        End Select
    End Function
    ''' <summary>
    ''' ADDS THE PILES OF A FOOTING TO A FEFOUNDATION
    ''' </summary>
    ''' <param name="F">FOOTING DESCRIPTOR</param>
    ''' <param name="v">FEFOUNDATION</param>
    Public Sub AddPilesToFEfoundation(ByRef F As Footing, ByRef v As FEfoundation3D, ByRef IsActive() As Boolean, ByRef NodeID As Integer)


        ' The counter starts at -1 and is raised before use, so the first pile gets index 0,
        ' matching the default tag suffix.
        Dim iFP As Integer = -1
        For Each P As FootingPile In F.Piles
            iFP = iFP + 1

            Dim myX As FEpile3D = FootingPileToFEMpile(P, iFP, F.TAG, IsActive, F.THETA, NodeID, "")
            ' Piles whose conversion returns Nothing are skipped, but the index still advances, so
            ' tags keep each pile's position in F.Piles.
            If myX IsNot Nothing Then
                v.AddPile(myX)
            End If
        Next

        ' The slab connection only runs when at least one pile was added to the foundation.
        If v.piles.Count > 0 Then
            ' The first three spring arguments all get 9000000. Free-headed piles get 0.5 for the
            ' next two and 90000 for the last, while fixed piles use 900000 for all three.
            Dim InitialKs As Double = 9000000
            Dim FixKs As Double = 0.5
            Dim FixKr As Double = 90000
            If F.PilesAreFixed = True Then
                FixKs = 900000
                FixKr = FixKs
            End If
            v.ConnectAllPilesToSlab(InitialKs, InitialKs, InitialKs, FixKs, FixKs, FixKr)
        End If
    End Sub

    '___BASIC GEOMETRY OPERATIONS____________________________________________________________________________
    Public Function GenerateFEnodePerimeters(ByRef x() As Double, ByRef y() As Double, ByRef z As Double, ByRef NODEID As Integer) As List(Of FEnode3D)
        ' Creates one node per x entry at the common height z, raising NODEID before each node.
        ' With NODEID 10 and three points, the ids are 11, 12 and 13, and NODEID is left at 13. y
        ' needs at least as many entries as x, and an empty x returns an empty list with NODEID
        ' unchanged.
        Dim MS As New List(Of FEnode3D)
        For i As Integer = 0 To x.GetUpperBound(0)
            NODEID = NODEID + 1
            MS.Add(New FEnode3D(NODEID, x(i), y(i), z, 0))
        Next
        Return MS
    End Function
    '___________________________________________________________________________________________________________________________________EXCAVATION VOLUMES FROM TUNNELING

    Public Sub ImportTunnels3D(ByRef nST As Integer, ByRef NodeIdCounter As Integer)

        ' Processes every utility network's segments in turn; the node counter carries over, so
        ' numbering continues from one network to the next.
        For Each U In project.UtilityNetworks
            ImportTunnel3D(U, nST, NodeIdCounter)

        Next

    End Sub
    Public Sub ImportTunnel3D(ByRef U As UtilityNetwork, ByRef nST As Integer, ByRef NodeIdCounter As Integer)


        For Each I In U.Items
            ImportTunnel3D_Segment(I, nST, NodeIdCounter)

        Next

    End Sub
    Public Sub ImportTunnel3D_Segment(ByRef U As ItemLineSegment, ByRef nST As Integer, ByRef NodeIdCounter As Integer)
        ' Calculated items are used whenever the segment has any, otherwise its plain items are
        ' used; the final argument passed on tells the generator which of the two it received.
        Dim UseCalcItems As Boolean = True
        Dim OptModelAsSlab As Boolean = True
        If UseCalcItems AndAlso U.CalcItems.Count = 0 Then
            UseCalcItems = False
        End If

        If UseCalcItems And U.CalcItems.Count > 0 Then
            ' The shape type always comes from the first entry of U.Items, even on the
            ' calculated-items path, so Items must be non-empty. Type 0 selects the circular
            ' generator, and any other value selects the centre-line generator.
            Dim ShapeType As Integer = TunnelSection.ReturnBasedOnTag(U.Items(0).SECTION_TAG, project.TunnelSections).SHAPE_TYPE
            If ShapeType = 0 Then
                GenerateTunnelCircularSequenceCorrectedCalcItems(U.CalcItems, OptModelAsSlab, nST, NodeIdCounter, U, True)
            Else
                GenerateTunnelAtCenterLinesNATM(U.CalcItems, OptModelAsSlab, nST, NodeIdCounter, U, True)
            End If
        Else
            Dim ShapeType As Integer = TunnelSection.ReturnBasedOnTag(U.Items(0).SECTION_TAG, project.TunnelSections).SHAPE_TYPE
            If ShapeType = 0 Then
                GenerateTunnelCircularSequenceCorrected(U.Items, OptModelAsSlab, nST, NodeIdCounter, U, False)
            Else
                GenerateTunnelAtCenterLinesNATM(U.Items, OptModelAsSlab, nST, NodeIdCounter, U, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' For each consecutive pair of alignment points and each section index, builds a ring of
    ''' lining slabs around the tunnel with its TBM loads and excavation volume. It then links the
    ''' rings, adds bolts and appends everything to the shared model lists. ItemP2 must have at
    ''' least as many sections as ItemP1.
    ''' </summary>
    Public Sub GenerateTunnelCircularSequence(ByRef MyItems As List(Of ItemLinePoint), ByVal OptModelAsSlab As Boolean, ByVal nST As Integer, ByRef NodeIdCounter As Integer, ByRef U As ItemLineSegment, ByRef OptUseCalcItemTags As Boolean)
        Dim NewVolumes As New List(Of FEexcavationVolume3D)
        Dim BoltTags As New List(Of String)
        Dim Rings As New List(Of FESlabCollection)

        For ie As Integer = 0 To MyItems.Count - 2
            Dim ItemP1 As ItemLinePoint = MyItems(ie)
            Dim ItemP2 As ItemLinePoint = MyItems(ie + 1)
            For iSec As Integer = 0 To ItemP1.Sections.Count - 1
                Dim SecA As SectionForExtraction = ItemP1.Sections(iSec)
                Dim SecB As SectionForExtraction = ItemP2.Sections(iSec)
                ' Holds activity flags for stages 0 to nST inclusive (nST+1 entries), defaulting
                ' to False. The outer perimeter's own stage condition wins. Next comes the first
                ' point's stage properties, looked up from that stage onward. If that list is
                ' empty, the stage is active unless the segment lists it as inactive or the outer
                ' perimeter has stage properties without a condition for it. With no point stage
                ' properties at all, the stage is active.
                Dim StageActive(nST) As Boolean
                For n As Integer = 0 To nST
                    Dim StageProp As ItemStageProperties = SecA.outer.ReturnItemStageCondition(n)
                    If StageProp IsNot Nothing Then
                        ' Only state 1 marks a stage active; any other state leaves the default
                        ' False.
                        If StageProp.StageActiveState = 1 Then
                            StageActive(n) = True
                        End If
                    ElseIf ItemP1.StageProperties IsNot Nothing Then
                        If ItemP1.StageProperties.Count > 0 Then
                            StageProp = ItemStageProperties.ReturnItemFromStageAndBeyond(ItemP1.StageProperties, n)
                            If StageProp IsNot Nothing Then
                                If StageProp.StageActiveState = 1 Then
                                    StageActive(n) = True
                                End If
                            Else
                                StageActive(n) = False
                            End If
                        Else
                            StageActive(n) = True
                            If U.ListOfInactiveStages IsNot Nothing AndAlso U.ListOfInactiveStages.Contains(n) Then
                                StageActive(n) = False
                            End If
                            If SecA.outer IsNot Nothing Then
                                Dim OuterProp As ItemStageProperties = SecA.outer.ReturnItemStageCondition(n)
                                If OuterProp IsNot Nothing Then
                                    StageActive(n) = OuterProp.ReturnIsActiveState(False)
                                ElseIf SecA.outer.StageProperties.Count > 0 Then
                                    StageActive(n) = False
                                End If
                            End If
                        End If
                    Else
                        StageActive(n) = True
                    End If
                Next

                ' The shared test lists are cleared for each section, so after the method they
                ' hold only the slab midpoints of the last section that was modelled.
                testx.Clear()
                testy.Clear()
                testz.Clear()

                ' Slabs are modelled only when the section has at most one cut and slab modelling
                ' is requested; otherwise this section adds no ring, load or volume.
                If SecA.Cuts.Count <= 1 And OptModelAsSlab Then
                    Dim TS As TunnelSection = TunnelSection.ReturnBasedOnTag(ItemP1.SECTION_TAG, project.TunnelSections)
                    Dim CenterLine As New FEline3D(ItemP1.N1.x, ItemP1.N1.y, ItemP1.N1.z, ItemP2.N1.x, ItemP2.N1.y, ItemP2.N1.z)
                    ' The slabs are bent onto a cylinder of the section radius around the straight
                    ' line joining the two points' N1 positions.
                    Dim Cyl As New postConGeom_Cylinder(CenterLine, TS.r)
                    Dim Lining As LiningSection = project.Linings(TS.LiningId_final)
                    Dim PlateProps As Plate3Dproperties = Plate3DpropertyGenerator.GeneratePlate3DLiningSection(Lining)
                    ' The slab reference value is three times the model's cref_Slab.
                    Dim CrefSlab As Double = 3 * project.FEM3D_modelproperties.cref_Slab
                    Dim Ring As New FESlabCollection
                    ' Every third perimeter point becomes a slab corner. With 12 points the loop
                    ' runs for ip 0, 3 and 6, giving slabs 0-3, 3-6 and 6-9; LastIndex ends at 9
                    ' and the closing slab spans 9 back to 0. With nStep points or fewer, the loop
                    ' is skipped and the closing slab runs from 0 to 0.
                    Dim nStep As Integer = 3
                    Dim LastIndex As Integer = 0

                    For ip As Integer = 0 To SecA.outer.PER.PT.Count - 1 - nStep Step nStep
                        Dim ipNext As Integer = ip + nStep
                        Dim SlabTag As String = ItemP1.TAG & "_" & CStr(ip)
                        Dim Slab As FEslab3D = GetFEslabFromTunnelSectionPoints(SecA, SecB, ip, ipNext, SlabTag, NodeIdCounter, StageActive, PlateProps, CrefSlab)
                        Slab.EnableModifiedGeometry(Cyl)
                        ' Records the midpoint of the slab's first two perimeter corners in the
                        ' shared test lists.
                        testx.Add((Slab.getPerimeter()(0).x + Slab.getPerimeter()(1).x) / 2)
                        testy.Add((Slab.getPerimeter()(0).y + Slab.getPerimeter()(1).y) / 2)
                        testz.Add((Slab.getPerimeter()(0).z + Slab.getPerimeter()(1).z) / 2)
                        Ring.Items.Add(Slab)
                        ' Each slab gets its TBM pressure surcharge from the first point's stage
                        ' properties.
                        AddSurchargeForTBMpressureAtSlabForCutPerimeter(Slab, ItemP1.StageProperties, nST, NodeIdCounter)
                        LastIndex = ip + nStep
                    Next

                    ' The closing slab is tagged with the perimeter point count, such as "_12".
                    ' This cannot clash with the loop tags, which are all at most the count minus
                    ' nStep minus one.
                    Dim ClosingSlab As FEslab3D = GetFEslabFromTunnelSectionPoints(SecA, SecB, LastIndex, 0, ItemP1.TAG & "_" & CStr(SecA.outer.PER.PT.Count), NodeIdCounter, StageActive, PlateProps, CrefSlab)
                    ClosingSlab.EnableModifiedGeometry(Cyl)
                    Ring.Items.Add(ClosingSlab)
                    ' Connections are requested only after the closing slab is in Ring.Items, so
                    ' it takes part in them.
                    Ring.AddConnectionsFromStartToClose(True, 0, False)
                    AddSurchargeForTBMpressureAtSlabForCutPerimeter(ClosingSlab, ItemP1.StageProperties, nST, NodeIdCounter)
                    Rings.Add(Ring)

                    ' The front-face pressure uses the first cut of the end section SecB and the
                    ' end point ItemP2, but the start point's stage properties; it is added only
                    ' when a load is returned.
                    Dim FrontLoad As FEplaneloadSoil3D = AddSurchargeForTBMpressureAtFrontFace(SecB.Cuts(0), ItemP2, ItemP1.StageProperties, nST, NodeIdCounter, SecB.Cuts(0).TAG, nStep)
                    If FrontLoad IsNot Nothing Then
                        planeLoadsSoil.Add(FrontLoad)
                    End If

                    ' An excavation volume needs exactly one cut. Each stage uses the cut's own
                    ' condition and falls back to the lining's flag for that stage when the cut
                    ' has none.
                    If SecA.Cuts.Count = 1 Then
                        Dim CutActive(nST) As Boolean
                        For ist As Integer = 0 To nST
                            Dim CutProp As ItemStageProperties = SecA.Cuts(0).ReturnItemStageCondition(ist)
                            If CutProp IsNot Nothing Then
                                CutActive(ist) = CutProp.ReturnIsActiveState(True)
                            Else
                                CutActive(ist) = StageActive(ist)
                            End If
                        Next
                        Dim Vol As FEexcavationVolume3D
                        ' nStep is fixed at 3 here, so the overload taking the step is the one
                        ' called, matching the slab spacing.
                        If nStep = 1 Then
                            Vol = GetTunnelSoilExtractionVolume(SecA.Cuts(0).TAG, SecA.outer, SecB.outer, CutActive)
                        Else
                            Vol = GetTunnelSoilExtractionVolume(SecA.Cuts(0).TAG, SecA.outer, SecB.outer, CutActive, nStep)
                        End If
                        NewVolumes.Add(Vol)
                    End If
                End If
            Next
        Next

        ' Rings are linked pairwise in creation order; a single ring gets no ring-to-ring links.
        If Rings.Count > 1 Then
            For ir As Integer = 0 To Rings.Count - 2
                Rings(ir).AddConnectionsToNextRing(Rings(ir + 1))
            Next
        End If

        ' All ring slabs are added to the shared TunnelLinings list.
        For Each R As FESlabCollection In Rings
            TunnelLinings.AddRange(R.Items)
        Next

        ' Ring iR is paired with points iR and iR+1 and their first section's outer perimeter.
        ' This lines up only when each consecutive point pair produced exactly one ring. BoltTags
        ' is shared across all rings.
        If U.Bolts.Count > 0 Then
            Dim iR As Integer = -1
            For Each BRing As FESlabCollection In Rings
                iR = iR + 1
                Dim P1 As ItemLinePoint = MyItems(iR)
                Dim P2 As ItemLinePoint = MyItems(iR + 1)
                Dim RingBolts As List(Of FEtieback3D) = GetTiebacksFEAtSlabRing(U, BRing, BoltTags, P1.Sections(0).outer, P2.Sections(0).outer, P1.TAG, OptUseCalcItemTags)
                If RingBolts IsNot Nothing Then
                    Bolts.AddRange(RingBolts)
                End If
            Next
        End If

        ' Excavation volumes are appended last, after the linings and bolts.
        VolumeExcavations.AddRange(NewVolumes)
    End Sub
End Class
