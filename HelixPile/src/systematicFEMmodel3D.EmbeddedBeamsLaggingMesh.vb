' Turns the project's wall, lagging and area-load definitions into 3D finite-element objects, and
' prepares the Gmsh mesh of the model box. Walls become FEgenericBeam3D elements. Lagging between
' two pile tops becomes FEslab3D plates, whose stage activation comes from a non-increasing
' per-stage list of ground elevations at each pile, built by
' GetSurfaceElevationAtEdgePointStageList. Wall area loads become per-stage pressure components on
' a slab, spread over its whole perimeter or over a polygon projected onto the wall segment.
' GenerateMesh runs the Gmsh pipeline in a fixed order: geometry input, .geo file, mesher run,
' mesh read-back, then connection compatibility meshing.
Imports HelixPile.Mod_Math
Imports System.Math
Imports HelixPile.Mod_NL
Imports HelixPile.Mod_RC_Slab
Imports HelixPile.ModMain

Partial Class systematicFEMmodel3D
#Region "ModelBox"
#End Region


    ''' <summary>
    ''' Builds one beam element from NTOP to NF for wall w. The wall thickness from PAR_GEN_WALL_TH
    ''' gives the bending inertias and WP, and the default material gives the modulus. The wall type
    ''' chooses the drawing section: an I-beam for CIPP diaphragm walls whose steel beam fills the
    ''' wall width, otherwise a circle of the wall width. If w.WallType matches none of the listed
    ''' cases, SECT stays Nothing and is still passed to the element.
    ''' </summary>
    Public Function WallSectionToEmbeddedBeamElement(ByRef w As Wall, ByRef NTOP As NODE, ByRef NF As NODE, ByRef P3 As Project3D_Deep, ByRef MyI As ProjectInformation, ByRef THETA_MAIN As Double, OptUseKingPiles As Boolean, ByRef IsActiveB() As Boolean, ByRef MyItemTag As String) As FEgenericBeam3D

        Dim myTAG As String = MyItemTag
        If MyItemTag <> "" Then myTAG = MyItemTag

        Dim W_WCH As Double = w.W
        Dim W_TH As Double
        Dim W_mat As Double
        Dim W_MatName As String
        Dim W_Name As String

        Dim MSG As String = ""
        Dim WP As Double = 0.0#


        ' W_mat is not assigned anywhere else before use in this method, so the modulus used for E
        ' and for the shear modulus comes from this call.
        WINPARA_SetDefaultWallMaterial(w, 0, W_MatName, W_mat, P3.Concrete, P3.Steel, 0, P3.Timber, P3.RebarSteel)

        W_TH = PAR_GEN_WALL_TH(w, W_mat, MyI.UnitSystem, MyI, MSG, W_Name, OptUseKingPiles, 0, Nothing, P3, False)
        WP = W_TH * 2.0#
        Dim W_E As Double = P3.Concrete(w.ConcMatIndex).E

        ' In feet-pounds units the modulus is multiplied by 144, the number of square inches in a
        ' square foot, turning a per-square-inch value into a per-square-foot one; other unit
        ' systems use the project's ConvE factor.
        If MyI.UnitSystem = UnitSystemEnum.Imperial_FeetPounds Then
            W_mat *= 144.0#
            W_E *= 144.0#
        Else
            W_mat *= MyI.ConvE
            W_E *= MyI.ConvE
        End If

        ' Inertia of a rectangular strip, t³/12 per unit width, times the spacing w.S; for example
        ' t = 0.6 and S = 2 give 0.216 / 12 · 2 = 0.036. Both axes use the same value.
        Dim W_Ix As Double = (W_TH ^ 3 / 12) * w.S
        Dim W_Iy As Double = W_Ix
        Dim W_poissonR As Double = 0.15

        Dim SC_temp As System.Drawing.Color
        Dim SECT As Object
        Select Case w.WallType
            Case WALL_TYPE.CIPP_DIAPHRAGM_WALL
                ' Only the steel-beam variant of the CIPP diaphragm wall can be drawn as an
                ' I-beam.
                If WallTypeClasses(w.WallTypeClassIndex).UsesSteelBeam Then
                    Dim BD As Double = 0.0#
                    Dim BBf As Double = 0.0#
                    Select Case w.Beam.Type
                        Case BEAM_TYPE.W_SHAPE, BEAM_TYPE.TS_SHAPE, BEAM_TYPE.channel
                            BD = w.Beam.D
                            BBf = w.Beam.bf
                            If w.UseDoubleChannel Then BBf += w.ChannelOffset
                        Case BEAM_TYPE.custom
                            BD = w.Beam.D
                            BBf = w.Beam.bf
                            If w.UseDoubleChannel Then BBf += w.ChannelOffset
                    End Select

                    ' The beam's diagonal √(D² + bf²), converted with ConvDX, is compared with the
                    ' wall width at 4 decimals. For example D = 12 and bf = 9 give 15, so with
                    ' ConvDX = 1 a width of 15 or less selects the I-beam drawing, and anything
                    ' wider keeps the circle.
                    If Round(Sqrt((BD ^ 2) + (BBf ^ 2)) * MyI.ConvDX, 4) >= Round(W_WCH, 4) Then

                        W_WCH = BBf * MyI.ConvDX
                        Dim BBf_3D As Double = (w.Beam.bf) * MyI.ConvDX
                        Dim BD_3D As Double = (w.Beam.D) * MyI.ConvDX
                        Dim btf_3D As Double = (w.Beam.tf) * MyI.ConvDX
                        Dim btw_3D As Double = (w.Beam.tw) * MyI.ConvDX
                        SC_temp = System.Drawing.Color.Crimson
                        SECT = New Gr3D_Ibeam(BBf_3D, BD_3D, btf_3D, btw_3D, THETA_MAIN, SC_temp)
                    Else
                        Dim La As Double = 0.0#
                        SC_temp = System.Drawing.Color.LightGray
                        SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
                    End If
                Else
                    Dim La As Double = 0
                    SC_temp = System.Drawing.Color.LightGray
                    SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
                End If
            Case WALL_TYPE.RECTANGULAR_SECTION
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.ROUND_SECTION
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.STEEL_SHEET_PILE_WALL
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.SOIL_MIX_WALL
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.contiguousBoredPile
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.secantPile
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.diaphragmWall
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.soldierPileLaggingWall
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.gravityWall
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.externalFEMel
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)
            Case WALL_TYPE.externalFEMplate
                Dim La As Double = 0
                SC_temp = System.Drawing.Color.LightGray
                SECT = New Gr3D_Circle(W_WCH, La, SC_temp)

        End Select


        ' Shear modulus from the modulus and Poisson's ratio 0.15: G = E / (2(1 + ν)); for example
        ' E = 30000 gives 30000 / 2.3 ≈ 13043.
        Dim U_temp As Double
        U_temp = W_mat / (2.0# * (1.0# + W_poissonR))
        ' Ap is the root-sum-square of the two inertias; because Iy equals Ix here, it works out
        ' to Ix·√2.
        Dim Ap As Double = Sqrt((W_Ix ^ 2) + (W_Iy ^ 2))
        ' Plan coordinates are rounded to 6 decimals while elevations are passed unrounded;
        ' IsActiveB carries the element's stage activation.
        Dim res As New FEgenericBeam3D(myTAG, 1, Round(NTOP.X, 6), Round(NTOP.Y, 6), NTOP.Z, Round(NF.X, 6), Round(NF.Y, 6), NF.Z, IsActiveB, SECT, True)
        res.ModifyProperties(W_mat, U_temp, WP, W_Ix, W_Iy, Ap, THETA_MAIN, 0.0#)
        Return res
    End Function

    ''' <summary>
    ''' Returns the user elevation stored for stage MyN, clamping the stage to the last entry of
    ''' Zuser; for example, three entries and MyN = 5 read Zuser(2). When s.userZ is false the
    ''' result is the Double default 0.
    ''' </summary>
    Public Shared Function GetSurfaceElevationAtEdgePoint(ByRef s As Surface3D, ByRef N As NODE, ByRef MyN As Integer) As Double

        Dim res As Double
        If (s.userZ) Then
            Dim IndexST As Integer = Min(s.Zuser.GetUpperBound(0), MyN)
            res = s.Zuser(IndexST)

        End If
        Return res
    End Function

    ''' <summary>
    ''' Returns one ground elevation per stage 0..Nst, which is Nst + 1 values at the edge point;
    ''' stages whose surface is inactive report the wall top NTOP_WALL.Z instead.
    ''' </summary>
    Public Shared Function GetSurfaceElevationAtEdgePointStageList(ByRef S As Surface3D, ByRef N As NODE, ByRef Nst As Integer, ByRef NTOP_WALL As NODE, OptSortForLaggingLogic As Boolean) As List(Of Double)
        Dim Nst_MAX As Integer = S.IsActive.GetUpperBound(0)
        Dim res As New List(Of Double)
        Dim IndexST As Integer
        For i As Integer = 0 To Nst
            ' Stages past the end of S.IsActive reuse its last flag, and the elevation lookup
            ' clamps its own index the same way.
            IndexST = Min(i, Nst_MAX)
            If (S.IsActive(IndexST)) Then

                res.Add(GetSurfaceElevationAtEdgePoint(S, N, i))
            Else
                res.Add(NTOP_WALL.Z)
            End If
        Next

        ' With the lagging option each value is capped at the wall top and then replaced by the
        ' running minimum of all earlier stages, so the list never rises from one stage to the
        ' next: [5, 3, 4, 2] with a top of 10 becomes [5, 3, 3, 2]. The lagging generator relies
        ' on this, since a drop between stages is what creates a panel.
        If OptSortForLaggingLogic Then
            List_FindMIN(res)

            For i = 0 To res.Count - 1
                res(i) = Min(res(i), NTOP_WALL.Z)
            Next

            For i = 0 To res.Count - 1

                Dim y As Double = res(i)
                For j = 0 To i
                    y = Min(Min(res(j), NTOP_WALL.Z), y)
                Next
                res(i) = Min(res(i), y)
            Next

        End If
        Return res
    End Function


    ''' <summary>
    ''' Creates one lagging plate for each stage where the ground at either beam top drops below its
    ''' previous-stage value, spanning the strip between the old and new elevations. For example,
    ''' zTOP_1 = [10, 7, 7, 4] and zTOP_2 = [10, 7, 6, 4] give a quad from 10 to 7 for stage 1, a
    ''' triangle at beam 2 from 7 to 6 for stage 2, and a quad from 7/6 down to 4 for stage 3. When
    ''' no elevation drops, it returns an empty list.
    ''' </summary>
    Public Function GenerateLaggingPlateElementsBetweenBeams(ByRef S As Surface3D, ByRef nST As Integer, ByRef NT1 As NODE, ByRef NT2 As NODE, ByRef BMTAG1 As String, ByRef BMTAG2 As String, LAG_PROP As Plate3Dproperties, iNODES As Integer, LAG_BASE_TAG As String) As List(Of FEslab3D)
        Dim zTOP_1 As List(Of Double) = GetSurfaceElevationAtEdgePointStageList(S, NT1, nST, NT1, True)
        Dim zTOP_2 As List(Of Double) = GetSurfaceElevationAtEdgePointStageList(S, NT2, nST, NT2, True)
        ' With nST = 0 there is only one elevation, so no drop can be found.
        If zTOP_1.Count <= 1 Then
            Return Nothing 'there is no ground surface to be modeled
        End If

        Dim maxL As Double = Sqrt((NT2.X - NT1.X) ^ 2 + (NT2.Y - NT1.Y) ^ 2 + (NT2.Z - NT1.Z) ^ 2)

        ' Mesh reference size for the plates is three times the model's cref_Slab.
        Dim Ref As Double = 3 * project.FEM3D_modelproperties.cref_Slab


        Dim res As New List(Of FEslab3D)
        Dim La_TAGCount As Integer = 0
        Dim Sequence As Boolean() = Enumerable.Repeat(False, nST + 1).ToArray
        For i = 1 To zTOP_1.Count - 1
            If (zTOP_1(i) < zTOP_1(i - 1) Or zTOP_2(i) < zTOP_2(i - 1)) Then 'end condition

                Dim PT As New List(Of FEnode3D)
                ' iNODES is passed by value, so numbering continues from the caller's value but
                ' the caller's counter is not advanced by these nodes.
                iNODES += 1
                ' Nodes go around the panel: both upper corners at the previous stage's elevation,
                ' then beam 2 and beam 1 at the new elevation. A corner whose side did not drop is
                ' omitted, leaving a triangle.
                PT.Add(New FEnode3D(iNODES, NT1.X, NT1.Y, zTOP_1(i - 1), 0))
                iNODES += 1
                PT.Add(New FEnode3D(iNODES, NT2.X, NT2.Y, zTOP_2(i - 1), 0))
                If zTOP_2(i) < zTOP_2(i - 1) Then
                    iNODES += 1
                    PT.Add(New FEnode3D(iNODES, NT2.X, NT2.Y, zTOP_2(i), 0))
                End If
                If zTOP_1(i) < zTOP_1(i - 1) Then
                    iNODES += 1
                    PT.Add(New FEnode3D(iNODES, NT1.X, NT1.Y, zTOP_1(i), 0))
                End If

                La_TAGCount += 1

                ' The panel is active from the stage that uncovers it through the last stage; for
                ' example nST = 3 and i = 2 give [False, False, True, True].
                Sequence = Enumerable.Repeat(False, nST + 1).ToArray

                Dim Stgindex As Integer
                For Stgindex = i To nST
                    Sequence(Stgindex) = True
                Next


                ' Tags are LAG_BASE_TAG_1, LAG_BASE_TAG_2 and so on, in creation order.
                Dim TAG As String = LAG_BASE_TAG & "_" & La_TAGCount
                ' The last two arrays set the plate orientation: the vertical, and the horizontal
                ' direction from NT1 to NT2 divided by the top-to-top distance maxL.
                res.Add(New FEslab3D(TAG, PT, LAG_PROP.d, LAG_PROP, Ref, Sequence, True, {0.0, 0, 1}, {(NT2.X - NT1.X) / maxL, (NT2.Y - NT1.Y) / maxL, 0}))

            End If
        Next
        Return res
    End Function


    ''' <summary>
    ''' Builds a single lagging plate with corners NT1, NT2, NB2, NB1, an order that walks around
    ''' the quadrilateral instead of crossing it. iNODES is passed by reference and advances by
    ''' four, and activation comes from the caller's IsActive.
    ''' </summary>
    Public Function GenerateLaggingPlateElementsBetweenBeamsTopToBottom(ByRef nST As Integer, ByRef NT1 As NODE, ByRef NT2 As NODE, NB1 As NODE, NB2 As NODE, ByRef BMTAG1 As String, ByRef BMTAG2 As String, LAG_PROP As Plate3Dproperties, ByRef iNODES As Integer, LAG_TAG As String, ByRef IsActive() As Boolean) As FEslab3D
        Dim maxL As Double = Sqrt((NT2.X - NT1.X) ^ 2 + (NT2.Y - NT1.Y) ^ 2 + (NT2.Z - NT1.Z) ^ 2)

        Dim Ref As Double = 3 * project.FEM3D_modelproperties.cref_Slab


        Dim PT As New List(Of FEnode3D)
        iNODES += 1
        PT.Add(New FEnode3D(iNODES, NT1.X, NT1.Y, NT1.Z, 0))
        iNODES += 1
        PT.Add(New FEnode3D(iNODES, NT2.X, NT2.Y, NT2.Z, 0))
        iNODES += 1
        PT.Add(New FEnode3D(iNODES, NB2.X, NB2.Y, NB2.Z, 0))
        iNODES += 1
        PT.Add(New FEnode3D(iNODES, NB1.X, NB1.Y, NB1.Z, 0))
        Return New FEslab3D(LAG_TAG, PT, LAG_PROP.d, LAG_PROP, Ref, IsActive, True, {0.0, 0, 1}, {(NT2.X - NT1.X) / maxL, (NT2.Y - NT1.Y) / maxL, 0})

    End Function

    ''' <summary>
    ''' Ties lagging plate L to beam o with rotational springs of 900000 on all three axes. The
    ''' translational stiffness is 0.1, except for round-section walls, which take 90000000.
    ''' </summary>
    Public Sub LaggingToPileAddConnections(ByRef o As FEgenericBeam3D, ByRef L As FEslab3D, ByRef MyW As Wall)
        Dim Krot As Double = 90000000.0#
        Dim TranslK As Double = 0.1#
        Dim RotK = 900000.0#
        If MyW.WallType = WALL_TYPE.ROUND_SECTION Then
            TranslK = Krot
        End If
        o.addBeamToSlabConnection(L.tag, 2, RotK, RotK, RotK, TranslK, TranslK, TranslK)

    End Sub
    ''' <summary>
    ''' Appends a copy of n's coordinates as a new FE node whose id is the incremented counter, so
    ''' consecutive calls give consecutive ids.
    ''' </summary>
    Public Sub AddNodeToPerimeterFE(ByRef per As List(Of FEnode3D), ByRef n As Node3D, ByRef NodeIdCounter As Integer, Optional ByRef nDOF As Integer = 0)

        NodeIdCounter += 1
        per.Add(New FEnode3D(NodeIdCounter, n.X, n.Y, n.Z, nDOF))

    End Sub

    Public Sub ImportTrains()

    End Sub

    ''' <summary>
    ''' Moves every node of p to elevation z and renumbers them consecutively from NODEID + 1. The
    ''' nodes in the list are changed in place, and NODEID ends at the last id used.
    ''' </summary>
    Sub SetFEPerimeterELandNodeID(ByRef p As List(Of FEnode3D), ByRef NODEID As Integer, ByRef z As Double)
        For Each n As FEnode3D In p
            n.z = z
            NODEID += 1
            n.id = NODEID
        Next

    End Sub

    ''' <summary>
    ''' The wall normal is computed once and shared by all loads of the segment; a load for which
    ''' the conversion returns Nothing is not added to SLB.
    ''' </summary>
    Public Sub ImportAreaLoadsToMainWallSegment(ByRef wseg As WallSegment, ByRef SLB As FEslab3D, ByRef NST As Integer, ByRef tempUserCode As General_SoilCode, ByRef nodeID As Integer)
        'this subroutine imports area load to the AFE slab, it should be activated only when the load is absolutely vertical
        Dim swNormalVector As Node3D = wseg.GetNormalVector(project.NODES, project.NODES_VAR)
        For Each L As WallAreaLoad3D In wseg.MyAreaLoads
            Dim current3dload As FEslabAreaload3D = Me.ConvertRenveVo_WallAreaLoadTo3D(L, swNormalVector, SLB, NST, tempUserCode, wseg, nodeID)
            If current3dload IsNot Nothing Then SLB.arealoads.Add(current3dload)
        Next

    End Sub
    ''' <summary>
    ''' Converts one wall area load into per-stage components on SLB; inactive stages keep a
    ''' pressure of 0 and a False flag.
    ''' </summary>
    Public Function ConvertRenveVo_WallAreaLoadTo3D(ByRef L As WallAreaLoad3D, ByRef WallNormalVector As Node3D, ByRef SLB As FEslab3D, ByRef nST As Integer, ByRef tempUserCode As General_SoilCode, ByRef wSEG As WallSegment, ByRef nodeID As Integer) As FEslabAreaload3D
        'this subroutine imports area load to the AFE slab, it should be activated only when the load is absolutely vertical
        Dim act(nST) As Boolean
        Dim PP(nST) As Double
        For i = 0 To nST
            act(i) = L.Load.IsActive(i)
            If act(i) Then
                PP(i) = L.Load.ReturnDesignPressure(i, tempUserCode, 1)
            End If
        Next
        Dim pA(nST) As Double
        Dim pL(nST) As Double
        Dim pZ(nST) As Double
        Dim UserDistr(nST) As Double
        'NormalLoading
        For i = 0 To nST
            ' A normal load acts along the wall normal, and any other load along its own vector;
            ' for example pressure 20 with normal (0.6, 0.8, 0) gives pA = 12, pL = 16, pZ = 0.
            ' Only the vertical component is rounded, to 4 decimals.
            If (L.Load.LoadIsNormal) Then
                pA(i) = PP(i) * WallNormalVector.X
                pL(i) = PP(i) * WallNormalVector.Y
                pZ(i) = Math.Round(PP(i) * WallNormalVector.Z, 4)
            Else
                pA(i) = PP(i) * L.Load.LoadVector.X
                pL(i) = PP(i) * L.Load.LoadVector.Y
                pZ(i) = Math.Round(PP(i) * L.Load.LoadVector.Z, 4)
            End If


        Next


        Dim res As FEslabAreaload3D
        If (L.Load.IsFullAreaLoad) Then
            ' A full-area load uses the slab's own perimeter and mesh triangles; UserDistr stays
            ' all zeros and is passed for all three user distributions.
            res = New FEslabAreaload3D(SLB.getPerimeter, pA, pL, pZ, UserDistr, UserDistr, UserDistr, act, SLB.meshTriangles, SLB.MeshRefinement)

        Else
            Dim perim As New List(Of FEnode3D)
            perim = Me.ReturnAreaLoadProjectionNodesToWallSegment(wSEG, L, nodeID)
            ' A partial load needs at least three projected points to enclose an area; otherwise
            ' Nothing is returned.
            If perim.Count > 2 Then
                res = New FEslabAreaload3D(perim, pA, pL, pZ, UserDistr, UserDistr, UserDistr, act, SLB.MeshRefinement)

            Else

                res = Nothing
            End If

        End If
        Return res
    End Function

    ''' <summary>
    ''' Maps the load outline, given in wall coordinates (X along the segment from its start vertex,
    ''' Y as elevation), to 3D nodes. Each point starts at the start vertex's plan position at
    ''' height per.Y and is offset by per.X along the segment's angle from FindAnglefromX. nodeID
    ''' advances once per outline point.
    ''' </summary>
    Public Function ReturnAreaLoadProjectionNodesToWallSegment(ByRef wSEG As WallSegment, ByRef L As WallAreaLoad3D, ByRef nodeID As Integer) As List(Of FEnode3D)
        Dim res As New List(Of FEnode3D)

        Dim N1, N2 As NODE
        N1 = wSEG.GetStartVertexDX(project.NODES, project.NODES_VAR)
        N2 = wSEG.GetEndVertexDX(project.NODES, project.NODES_VAR)
        Dim beta As Double = FindAnglefromX(N1, N2)

        For Each per As Dpoint In L.Load.Perim.PT
            nodeID += 1
            Dim o As New Node3D()
            Dim N As New Node3D()
            o.X = N1.X
            o.Y = N1.Y
            o.Z = per.Y
            N = o.OffsetNode(per.X, beta, 0.0)
            Dim newNode As New FEnode3D(nodeID, N.X, N.Y, N.Z, 0)
            res.Add(newNode)

        Next
        Return res

    End Function

    ''' <summary>
    ''' Searches the model's collections in a fixed order and returns the first item with the given
    ''' tag, so a tag repeated in two collections resolves to the earlier one. Tiebacks,
    ''' foundations, piles, bolts and buildings return their matching sub-component. When nothing
    ''' matches, it shows a message box and returns 0 instead of Nothing, so callers must check the
    ''' type.
    ''' </summary>
    Friend Function getComponent(ByRef tag As String) As Object
        For i As Integer = 0 To arb_Volumes.Count - 1
            If arb_Volumes(i).tag = tag Then Return arb_Volumes(i)
        Next
        For i As Integer = 0 To soilzones.Count - 1
            If soilzones(i).Tag = tag Then Return soilzones(i)
        Next
        For i As Integer = 0 To walls.Count - 1
            If walls(i).tag = tag Then Return walls(i)
        Next
        For i As Integer = 0 To walers.Count - 1
            If walers(i).tag = tag Then Return walers(i)
        Next
        For i As Integer = 0 To struts.Count - 1
            If struts(i).tag = tag Then Return struts(i)
        Next
        For i As Integer = 0 To slabs.Count - 1
            If slabs(i).tag = tag Then Return slabs(i)
        Next
        For i As Integer = 0 To Anchors.Count - 1
            If Anchors(i).Tag = tag Then Return Anchors(i)
        Next
        For i As Integer = 0 To Tiebacks.Count - 1
            If Tiebacks(i).hasTag(tag) Then Return Tiebacks(i).getComponent(tag)
        Next
        For i As Integer = 0 To Wallpiles.Count - 1
            If Wallpiles(i).tag = tag Then Return Wallpiles(i)
        Next
        For i As Integer = 0 To foundations.Count - 1
            If foundations(i).hasTag(tag) Then Return foundations(i).getComponent(tag)
        Next
        For i As Integer = 0 To piles.Count - 1
            If piles(i).hasTag(tag) Then Return piles(i).getComponent(tag)
        Next
        For i As Integer = 0 To TunnelLinings.Count - 1
            If TunnelLinings(i).tag = tag Then Return TunnelLinings(i)
        Next
        For i As Integer = 0 To Bolts.Count - 1
            If Bolts(i).hasTag(tag) Then Return Bolts(i).getComponent(tag)
        Next
        For i As Integer = 0 To buildings.Count - 1
            If buildings(i).hasTag(tag) Then Return buildings(i).getComponent(tag)
        Next
        MsgBox("object with tag:" & tag & " not found", MsgBoxStyle.OkOnly)
        Return 0
    End Function

    ''' <summary>
    ''' Vertical stress at (x, y, z) for stage stg, summed over soil layers and reduced by water
    ''' pressure unless DryAnalysis. Example: one layer from 0 to -10 with gt = 20, ground at 0, z =
    ''' -4 and ConvG = 1 gives 80; water at -1 with Gw = 10 removes 30, returning 50.
    ''' </summary>
    Public Function getSvAtLocation(ByRef stg As Integer, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Object
        Dim sv As Double
        Dim zSurface As Double = StageSurfaces(stg).SurfaceElevationAtHorPoint(x, y, z)
        ' Starting value meaning no layer found; zTopSoil tracks the highest layer top at this
        ' plan point.
        Dim zTopSoil As Double = -10000000.0#
        Dim zTop, zBottom As Double
        For i As Integer = 0 To soilLayers.Count - 1
            soilLayers(i).getTopBottomForXY(x, y, zTop, zBottom)
            zTopSoil = Max(zTop, zTopSoil)
            ' A layer counts only if it has thickness, its bottom lies below the ground surface,
            ' and z is below its effective top (the lower of its top and the ground). It
            ' contributes its full height down to its bottom when z is below it, otherwise only
            ' the part above z.
            If zTop <> zBottom AndAlso zSurface > zBottom AndAlso z < Min(zTop, zSurface) Then
                If z < zBottom Then
                    sv += (Min(zTop, zSurface) - zBottom) * project.Soils(soilLayers(i).matid + 1).gt * project.GeneralInfo.ConvG
                Else
                    sv += (Min(zTop, zSurface) - z) * project.Soils(soilLayers(i).matid + 1).gt * project.GeneralInfo.ConvG
                End If
            End If
        Next
        If Not DryAnalysis Then
            Dim zWater As Double = WaterSurfaces(stg).SurfaceElevationAtHorPoint(x, y, z)
            If zWater - z > 0 Then
                ' When the water table is above the highest soil top, only the water column below
                ' that top is subtracted. Water at or below the soil top, or no soil found,
                ' subtracts the full head above z.
                If zWater <= zTopSoil Or zTopSoil = -10000000.0# Then
                    sv -= (zWater - z) * Gw
                Else
                    sv -= (zTopSoil - z) * Gw
                End If
            End If
        End If
        Return sv
    End Function

    ''' <summary>
    ''' The steps run in this order: geometry is collected, written to MeshInput.geo in
    ''' GMSH3Ddirectory, meshed there by Gmsh, read back, and only then patched for connection
    ''' compatibility.
    ''' </summary>
    Public Sub GenerateMesh()
        createMeshinput()
        If IgnoreSoil Then
            Mesh3D.IgnoreBox = True
        End If
        Mesh3D.outMesh(GMSH3Ddirectory & "\MeshInput.geo")
        ' meshorder is set after the .geo file is written, so it reaches the mesher run and the
        ' read-back but not the contents of that file.
        Mesh3D.meshorder = 2
        Mesh3D.rungmsh3D(GMSH3Ddirectory)
        Mesh3D.ReadMesh(GMSH3Ddirectory)
        additionalmeshforconnectionCompatibility()
    End Sub

    ''' <summary>
    ''' Replaces Mesh3D with a new box spanning the model extents up to the highest top from
    ''' calculateTop. Every surface, layer, excavation, load, volume, structure, train track and
    ''' building then adds its geometry to that box in the listed order.
    ''' </summary>
    Public Sub createMeshinput()
        Dim zTop As Double = CDbl(calculateTop())
        Mesh3D = New Gmsh3D(boxXi, boxYi, boxZi, boxXf, boxYf, zTop, project)
        For i As Integer = 0 To StageSurfaces.Count - 1
            StageSurfaces(i).AddMesh(Mesh3D)
        Next
        For i As Integer = 0 To soilLayers.Count - 1
            soilLayers(i).AddMesh(Mesh3D)
        Next
        For i As Integer = 0 To VolumeExcavations.Count - 1
            VolumeExcavations(i).AddMesh(Mesh3D)
        Next
        For i As Integer = 0 To planeLoadsSoil.Count - 1
            planeLoadsSoil(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To LinearLoadsSoil.Count - 1
            LinearLoadsSoil(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To pointLoadsSoil.Count - 1
            pointLoadsSoil(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To soilzones.Count - 1
            soilzones(i).volume.AddMesh(Mesh3D)
        Next
        For i As Integer = 0 To arb_Volumes.Count - 1
            arb_Volumes(i).AddMesh(Mesh3D)
        Next
        For i As Integer = 0 To walls.Count - 1
            walls(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To walers.Count - 1
            walers(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To struts.Count - 1
            struts(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To slabs.Count - 1
            slabs(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To Anchors.Count - 1
            Anchors(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To Tiebacks.Count - 1
            Tiebacks(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To Wallpiles.Count - 1
            Wallpiles(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To foundations.Count - 1
            foundations(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To piles.Count - 1
            piles(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To TunnelLinings.Count - 1
            TunnelLinings(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To Bolts.Count - 1
            Bolts(i).addMesh(Mesh3D)
        Next
        For i As Integer = 0 To TrainTracks.Count - 1
            TrainTracks(i).AddMesh(Mesh3D)
        Next
        For i As Integer = 0 To buildings.Count - 1
            buildings(i).addMesh(Mesh3D)
        Next
    End Sub

    ''' <summary>
    ''' Highest elevation among stage surfaces, soil zones, arbitrary volumes, train tracks,
    ''' foundations and buildings; soil layers and walls are not consulted. With all of these empty
    ''' it returns the starting value -10000000, boxed as Object, which createMeshinput converts
    ''' back with CDbl.
    ''' </summary>
    Public Function calculateTop() As Object
        Dim top As Double = -10000000.0#
        For i As Integer = 0 To StageSurfaces.Count - 1
            top = Max(top, CDbl(StageSurfaces(i).calculateTop()))
        Next
        For i As Integer = 0 To soilzones.Count - 1
            top = Max(top, soilzones(i).volume.calculateTop())
        Next
        For i As Integer = 0 To arb_Volumes.Count - 1
            top = Max(top, arb_Volumes(i).calculateTop())
        Next
        For i As Integer = 0 To TrainTracks.Count - 1
            top = Max(top, TrainTracks(i).calculateTop())
        Next
        For i As Integer = 0 To foundations.Count - 1
            top = Max(top, CDbl(foundations(i).calculateTop()))
        Next
        For i As Integer = 0 To buildings.Count - 1
            top = Max(top, buildings(i).calculatetop())
        Next
        Return top
    End Function

End Class
