' Trims the two plan end points of a wale segment where it meets the walers joined to its start
' and end, and returns the angle used at each cut. The method branches first on the section type:
' UCSteelH steel, concrete or timber. It then branches on the connection type (1, 2 or 3) at each
' end. For each joined end it reads the other waler's end nodes, the angles of both members from
' X, and their plan widths. It then either intersects this segment's line with a line offset
' parallel to the other waler, or slides the end along its own direction by a width-times-tangent
' or sine amount. Results build up in clones and are copied into NN1 and NN2 only when
' OptPassDrawBackToN1N2 is set. ReadWallWidth supplies the wall widths used for the cap-beam
' adjustments.
Imports STRUCTLIBCONCRETE_NET.CONCRETE
Imports DEEPWALLSTEEL
Imports System.Math
Imports HelixPile.MOD_Walls
Imports HydraulicWalesDEEP.MOD_HW
Imports MOD_NodeClass
Imports System.Windows.Forms
Imports HelixPile.MOD_3D_DeepWrapper
Imports HelixPile.MOD_HydraulicWales
Imports Clipper2Lib
Imports HelixPile.MOD_Cables

Partial Module MOD_Wales3D
    Partial Public Class WaleSegment

        ''' <summary>
        ''' Sets T to the width of the wall under this segment: the library section's W when the
        ''' segment is not linked to the design section (the first diaphragm's Tf times ConvDX
        ''' for a section of class ThinClass), otherwise the linked design-section wall's W. If a
        ''' lookup throws, T keeps the value it held at that point.
        ''' </summary>
        Private Sub ReadWallWidth(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyI As MODprojectInfo.ProjectInformation, ByVal ThinClass As Integer, ByRef T As Double)
            ' WP_Index and WS_Index are fields of the instance the method runs on, so calling it
            ' on another waler (as Waler.ReadWallWidth below) reads that waler's wall, not this
            ' segment's.
            Try
                If P3.WallPerimeters(WP_Index).SEGS(WS_Index).DoNotLinkToDesignSection Then
                    ' The library wall is picked by the perimeter segment's WallSectionIndex; T
                    ' gets W first so a thin section that throws while reading its diaphragm still
                    ' returns W.
                    Dim WL As MOD_Walls.Wall = P3.WallSections(P3.WallPerimeters(WP_Index).SEGS(WS_Index).WallSectionIndex)
                    T = WL.W
                    If WL.WallTypeClassIndex = ThinClass Then T = WL.Diaphragm(0).Tf * MyI.ConvDX
                Else
                    ' DSindex picks the design section and WallIndex the staging entry inside it
                    ' whose wall supplies W.
                    Dim DSI As Integer = P3.WallPerimeters(WP_Index).SEGS(WS_Index).DSindex
                    Dim WI As Integer = P3.WallPerimeters(WP_Index).SEGS(WS_Index).WallIndex
                    T = P3.DesignSections(DSI).Staging(WI).MyWall.W()
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' ByRef outputs: THETA_RAD_START and THETA_RAD_END always, NN1 and NN2 only when
        ''' OptPassDrawBackToN1N2 is True; WSG, HydraulicWalers and P3 are read for widths and the
        ''' joined walers' geometry.
        ''' </summary>
        Public Sub SetStartEndAngles(ByRef WSG As List(Of MOD_Wales.WaleSection), ByRef NN1 As MOD_NodeClass.NODE, ByRef NN2 As MOD_NodeClass.NODE, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef HWSG As List(Of MOD_HydraulicWales.HydraulicWale), ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef THETA_RAD_START As Double, ByRef THETA_RAD_END As Double, ByVal OptPassDrawBackToN1N2 As Boolean)
            Dim ThePlanWidth As Double
            Dim ThePlanWidth2 As Double
            Dim THETA_RADstart As Double
            Dim THETA_RADEND As Double
            Dim NR As Double
            ' Outputs are zeroed first and only reassigned at the end of the UCSteelH and concrete
            ' branches, so any other type, or an exception before those assignments, returns both
            ' angles as zero.
            THETA_RAD_START = 0.0R : THETA_RAD_END = 0.0R
            Dim BOOLNN1START As Boolean
            Dim BOOLNN2END As Boolean

            ' Both aligner angles are recomputed for each end: ThetaALIGNER is this segment's
            ' direction NN1 to NN2, ThetaALIGNER2 the joined waler's own first-to-second-node
            ' direction.
            Dim ThetaALIGNER As Double ' start waler
            Dim ThetaALIGNER2 As Double 'end walerr
            Dim LINEEndX1 As Boolean
            Dim LINEEndX2 As Boolean
            Dim INTERSECTNODE As NODE
            Dim BOOLSTARTERNN1 As Boolean
            Dim BOOLENDERNN2 As Boolean
            Dim INTERSECT As Boolean = False

            Try
                ' WalerSectionType 0 is steel, 1 concrete and 2 timber; any other value falls
                ' through with nothing changed.
                Select Case Me.WalerSectionType
                    Case 0
                        ' Only UCSteelH has a case below, so other steel wale types keep their
                        ' nodes and get zero angles.
                        Dim MyWale As Integer : MyWale = WSG(Me.WL_Index).Type

                        Select Case MyWale

                            Case TeklaSuperToWaleType.UCSteelH
                                Dim Waler As WaleSegment
                                'check with start walers
                                Dim WaleStartWithW As List(Of NODE)
                                'start waler
                                '-------------------------------start--------------------------------------------------------------------------
                                THETA_RADstart = 0.0R
                                THETA_RADEND = 0.0R
                                ' Work on clones so every offset and intersection is measured from
                                ' the untouched NN1 and NN2 until the optional write-back.
                                Dim N1A = NN1.Clone(False) : Dim N2A = NN2.Clone(False)
                                ' A negative StartWalerIndex means no waler is joined at the
                                ' start; connection type 0 also means no trimming there.
                                If StartWalerIndex >= 0 Then
                                    If ConnectionTypeToStartWaler > 0 Then 'deep  meld
                                        Waler = GetStartWaler(P3.WaleSegments, True)
                                        WaleStartWithW = New List(Of NODE)
                                        WaleStartWithW = Waler.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)

                                        ThetaALIGNER = FindAnglefromX(NN1, NN2)
                                        ThetaALIGNER2 = FindAnglefromX(WaleStartWithW(0), WaleStartWithW(1))

                                        ' ThePlanWidth is the joined waler's width and
                                        ' ThePlanWidth2 this segment's; both calls pass the joined
                                        ' waler's WL_Index.
                                        ThePlanWidth = Waler.Return_MyPlanWidth(WSG, P3.HydraulicWalers, Waler.WL_Index, P3, True)
                                        ThePlanWidth2 = Me.Return_MyPlanWidth(WSG, P3.HydraulicWalers, Waler.WL_Index, P3, True)


                                        ' With ExtendWalerStartType 0 the first branch is taken
                                        ' only when this segment's NN2 equals, to 3 decimals, the
                                        ' joined waler's first node; any other
                                        ' ExtendWalerStartType always takes it.
                                        If ExtendWalerStartType = 0 Then
                                            If Math.Round(NN2.X, 3) = Math.Round(WaleStartWithW(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(WaleStartWithW(0).Y, 3) Then
                                                BOOLSTARTERNN1 = True

                                            End If
                                        Else
                                            BOOLSTARTERNN1 = True
                                        End If


                                        Select Case ConnectionTypeToStartWaler
                                            Case 1 '. deep cap beam                       
                                                INTERSECTNODE = New NODE(False)
                                                If BOOLSTARTERNN1 Then
                                                    LINEEndX2 = False
                                                    ' The joined waler's first node is offset by
                                                    ' ThePlanWidth at right angles to that waler, giving
                                                    ' a line along its face. Intersecting that line with
                                                    ' this segment's line through NN1 puts the new start
                                                    ' point in N1A. LINEEndX2 marks a joined waler with
                                                    ' equal X at both nodes, whose slope tangent is
                                                    ' unusable.
                                                    INTERSECTNODE = OffSetNodeObj(WaleStartWithW(0), ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)
                                                    If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                                    LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N1A.X, N1A.Y)

                                                Else

                                                    LINEEndX1 = True
                                                    If ConnectionTypeToStartWaler = 1 Then
                                                        'check if oposite angles conceted

                                                        If P3.WaleSegments(StartWalerIndex).ConnectionTypeToEndWaler = 1 Then
                                                            ' Used when the joined waler's own end connection is
                                                            ' also type 1: θ = ThetaALIGNER + 3π/2 −
                                                            ' ThetaALIGNER2. Example: ThetaALIGNER 0 and
                                                            ' ThetaALIGNER2 π/4 give θ = 5π/4, tan 1, so a 0.4
                                                            ' wide segment slides by −0.2.
                                                            THETA_RADstart = ThetaALIGNER + (Math.PI / 2.0R * 3.0R) - ThetaALIGNER2
                                                            ' LINEEndX1 False means this slide replaces the
                                                            ' intersection step below.
                                                            LINEEndX1 = False
                                                            Dim MyPlanWidthStart As Double = (-0.5R * ThePlanWidth2 * Math.Tan(THETA_RADstart))
                                                            ' At |sin θ| = 1 the tangent is unbounded, so angle
                                                            ' and shift drop to zero. This happens when both
                                                            ' angles are equal: θ = 3π/2.
                                                            If Math.Round(Math.Abs(Math.Sin(THETA_RADstart)), 3) = 1.0R Then
                                                                THETA_RADstart = 0.0R
                                                                MyPlanWidthStart = 0.0R
                                                            End If
                                                            N1A = OffSetNodeObj(NN1, MyPlanWidthStart, ThetaALIGNER, 0.0R)
                                                        End If
                                                    End If
                                                    Dim INTERSECTED As Boolean = False
                                                    If LINEEndX1 Then
                                                        'shift outwards
                                                        INTERSECTNODE = OffSetNodeObj(WaleStartWithW(1), ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)

                                                        ' INTERSECTED here only flags a joined waler with
                                                        ' equal X at both nodes; it is passed as the
                                                        ' vertical-line flag.
                                                        If WaleStartWithW(0).X = WaleStartWithW(1).X Then INTERSECTED = True
                                                        Dim INTERIMNODE As NODE = N1A.Clone(False)
                                                        If LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), INTERSECTED, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), INTERIMNODE.X, INTERIMNODE.Y) Then
                                                            ' The intersection is kept only when it lies within
                                                            ' this segment's plan width of the current start.
                                                            ' Near-parallel lines can meet far away, and such a
                                                            ' point would stretch the wale.
                                                            If Node_DistancePlan(INTERIMNODE, N1A) <= ThePlanWidth2 Then
                                                                N1A = INTERIMNODE.Clone(False)
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            Case 2 'deep slab
                                                ' The two steps reduce to θ = (ThetaALIGNER −
                                                ' ThetaALIGNER2)/2. Example: 0 and π/2 give θ = −π/4
                                                ' and tan −1, so a 0.6 wide segment moves NN1 by
                                                ' +0.3 along its own angle.
                                                THETA_RADstart = 0.5 * (ThetaALIGNER + ThetaALIGNER2) + (Math.PI / 2.0R * 3.0R)
                                                THETA_RADstart = ThetaALIGNER + (Math.PI / 2.0R * 3.0R) - THETA_RADstart
                                                Dim MyPlanWidthStart As Double = (-0.5R * ThePlanWidth2 * Math.Tan(THETA_RADstart))
                                                N1A = OffSetNodeObj(NN1, MyPlanWidthStart, ThetaALIGNER, 0.0R)

                                            Case 3 'proce3d plan width from T as opposite to N2
                                                'offset inwards
                                                THETA_RADstart = ThetaALIGNER - (Math.PI / 2.0R) - ThetaALIGNER2
                                                Dim OFst As Double = (0.5R * ThePlanWidth2 * Math.Sin(THETA_RADstart))
                                                N1A = OffSetNodeObj(NN1, OFst, ThetaALIGNER, 0.0R)
                                        End Select


                                    End If
                                End If

                                '------------end-start------------


                                '-------------------------------end-------------------------------------------------------------------------
                                If EndWalerIndex >= 0 Then


                                    ' The end side repeats the start logic against the waler at
                                    ' EndWalerIndex, writing into N2A. The list name
                                    ' WaleStartWithW is reused for that waler's nodes.
                                    If ConnectionTypeToEndWaler > 0 Then 'deep  meld  Then
                                        Waler = GetEndWaler(P3.WaleSegments, True)
                                        WaleStartWithW = New List(Of NODE)
                                        WaleStartWithW = Waler.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)

                                        ThetaALIGNER = FindAnglefromX(NN1, NN2)
                                        ThetaALIGNER2 = FindAnglefromX(WaleStartWithW(0), WaleStartWithW(1))

                                        ThePlanWidth = Waler.Return_MyPlanWidth(WSG, P3.HydraulicWalers, Waler.WL_Index, P3, True)
                                        ThePlanWidth2 = Me.Return_MyPlanWidth(WSG, P3.HydraulicWalers, Waler.WL_Index, P3, True)
                                        ' No ExtendWalerStartType test here: the first branch
                                        ' needs NN2 to match the joined waler's first node to 3
                                        ' decimals.
                                        If Math.Round(NN2.X, 3) = Math.Round(WaleStartWithW(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(WaleStartWithW(0).Y, 3) Then
                                            BOOLENDERNN2 = True
                                        End If

                                        'check with end walers
                                        Select Case ConnectionTypeToEndWaler
                                            Case 1 '. deep cap beam  
                                                'FIND LEFT OR RIGHT OF T
                                                INTERSECTNODE = New NODE(False)
                                                If BOOLENDERNN2 Then
                                                    LINEEndX2 = False
                                                    INTERSECTNODE = OffSetNodeObj(WaleStartWithW(0), ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)
                                                    If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                                    ' The intersected line is still this segment's line
                                                    ' through NN1; only its cut point, written to N2A,
                                                    ' changes.
                                                    LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N2A.X, N2A.Y)

                                                    ' Same angle as the mutual start case. After the
                                                    ' intersection, N2A slides by −0.5·ThePlanWidth2·tan
                                                    ' θ, skipped when the near-vertical guard zeroed it.
                                                    THETA_RADEND = ThetaALIGNER + (Math.PI / 2.0R * 3.0R) - ThetaALIGNER2

                                                    Dim MyPlanWidthStart As Double = (-0.5R * ThePlanWidth2 * Math.Tan(THETA_RADEND))
                                                    If Math.Round(Math.Abs(Math.Sin(THETA_RADEND)), 3) = 1.0R Then
                                                        THETA_RADEND = 0.0R
                                                        MyPlanWidthStart = 0.0R
                                                    End If
                                                    If Not MyPlanWidthStart = 0.0R Then
                                                        N2A = OffSetNodeObj(N2A, MyPlanWidthStart, ThetaALIGNER, 0.0R)
                                                    End If

                                                Else

                                                    LINEEndX2 = False

                                                    'shift outwards
                                                    INTERSECTNODE = OffSetNodeObj(WaleStartWithW(1), ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)

                                                    If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                                    ' Here the joined waler's second node anchors the
                                                    ' face line and the intersection is taken with no
                                                    ' distance check, unlike the start side.
                                                    LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N2A.X, N2A.Y)

                                                End If
                                            Case 2 'deep slab
                                                'EXTEND OR CONTRACT WALER BY HALf CAPBEAMWIDTH
                                                THETA_RADEND = ((ThetaALIGNER + Math.PI + ThetaALIGNER2) * 0.5)
                                                THETA_RADEND = ThetaALIGNER + (Math.PI / 2.0R) - THETA_RADEND
                                                Dim MyPlanWidthEnd As Double = (0.5R * ThePlanWidth2 * Math.Tan(THETA_RADEND))
                                                N2A = OffSetNodeObj(NN2, -MyPlanWidthEnd, ThetaALIGNER, 0.0R)
                                            Case 3 'proce3d plan width from T as opposite to N2
                                                ' Same angle as start case 3, but the offset is
                                                ' negated so the end moves the opposite way along
                                                ' the segment.
                                                THETA_RADEND = ThetaALIGNER - (Math.PI / 2.0R) - ThetaALIGNER2
                                                Dim OFST As Double = (0.5R * ThePlanWidth2 * Math.Sin(THETA_RADEND))
                                                N2A = OffSetNodeObj(NN2, -OFST, ThetaALIGNER, 0.0R)
                                        End Select
                                    End If
                                End If

                                '-----------------end--------------------------------------------------------------------------
                                THETA_RAD_START = (THETA_RADstart)
                                THETA_RAD_END = (THETA_RADEND)
                                ' This is where the trimmed end points are written back to the
                                ' caller's nodes for steel wales.
                                If OptPassDrawBackToN1N2 Then
                                    ' NN1 and NN2 are replaced by copies, so the caller's node
                                    ' objects are swapped rather than edited.
                                    NN1 = N1A.Clone(False)
                                    NN2 = N2A.Clone(False)
                                End If

                        End Select

                    Case 1
                        'concrete wales
                        Dim Waler As WaleSegment
                        Dim WaleStartWithW As List(Of NODE)

                        ' EXTRA stays zero unless this segment is a cap beam; it is only read by
                        ' the case 3 width below.
                        Dim EXTRA As Double = 0.0R
                        If Me.IsCapBeam Then
                            ' A failed lookup inside ReadWallWidth leaves EXTRA at zero.
                            ReadWallWidth(P3, MyI, HelixPile.WallCat.DiaphragmWallSection, EXTRA)
                        End If
                        THETA_RADstart = 0.0R : THETA_RADEND = 0.0R
                        Dim N1A = NN1.Clone(False) : Dim N2A = NN2.Clone(False)
                        If StartWalerIndex >= 0 Then
                            If ConnectionTypeToStartWaler > 0 Then ' deep beam - shift outwards
                                Waler = GetStartWaler(P3.WaleSegments, True)
                                WaleStartWithW = New List(Of NODE)
                                WaleStartWithW = Waler.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                                ThetaALIGNER = FindAnglefromX(NN1, NN2)
                                ThetaALIGNER2 = FindAnglefromX(WaleStartWithW(0), WaleStartWithW(1))
                                ' Concrete widths come from the NoCapEffect variant; the cap-beam
                                ' width is handled separately through NR and EXTRA.
                                ThePlanWidth = Waler.Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, Waler.WL_Index, P3)
                                ThePlanWidth2 = Me.Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, Waler.WL_Index, P3)

                                ' BOOLNN1START is set only when this segment's NN2 matches the
                                ' joined waler's first node to 3 decimals.
                                If Math.Round(NN2.X, 3) = Math.Round(WaleStartWithW(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(WaleStartWithW(0).Y, 3) Then
                                    'start x is start pt
                                    BOOLNN1START = True
                                End If

                                'get cap beam diameterv
                                Waler.ReadWallWidth(P3, MyI, HelixPile.WallCat.DiaphragmWallSection, NR)

                                ' Concrete cases anchor the face line the same way as steel, but
                                ' the offset widths are rebuilt from the cap-beam and wall widths.
                                Select Case ConnectionTypeToStartWaler

                                    Case 1 '. deep cap beam                       
                                        INTERSECTNODE = New NODE(False)
                                        If Waler.IsCapBeam Then
                                            ' For a cap-beam waler the offset is minus half of
                                            ' (its width minus its wall width). Example: width 1.2
                                            ' and wall 0.6 give −0.3; a plain waler uses minus its
                                            ' full width.
                                            ThePlanWidth = -(ThePlanWidth - NR) / 2.0R
                                        Else
                                            ThePlanWidth = -(ThePlanWidth)
                                        End If
                                        If BOOLNN1START Then
                                            LINEEndX2 = False
                                            INTERSECTNODE = OffSetNodeObj(WaleStartWithW(0), ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)
                                            If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                            ' When the two slope tangents differ by less than 0.1
                                            ' the lines are treated as parallel and the start
                                            ' stays at NN1. Angles π apart have equal tangents, so
                                            ' opposite-running collinear members also land here.
                                            If Math.Abs(Math.Tan(ThetaALIGNER) - Math.Tan(ThetaALIGNER2)) < 0.1 Then
                                                N1A.X = NN1.X : N1A.Y = NN1.Y
                                            Else
                                                LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N1A.X, N1A.Y)
                                            End If
                                        Else
                                            LINEEndX2 = False
                                            'shift outwards
                                            INTERSECTNODE = OffSetNodeObj(WaleStartWithW(1), -ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)
                                            If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                            If Math.Abs(Math.Tan(ThetaALIGNER) - Math.Tan(ThetaALIGNER2)) < 0.1 Then
                                                N1A.X = NN1.X : N1A.Y = NN1.Y
                                            Else
                                                LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N1A.X, N1A.Y)
                                            End If
                                        End If
                                    Case 2 'deep slab
                                        ' As for steel, the angle reduces to (ThetaALIGNER −
                                        ' ThetaALIGNER2)/2.
                                        THETA_RADstart = 0.5 * (ThetaALIGNER + ThetaALIGNER2) + (Math.PI / 2.0R * 3.0R)
                                        THETA_RADstart = ThetaALIGNER + (Math.PI / 2.0R * 3.0R) - THETA_RADstart
                                        If Waler.IsCapBeam Then
                                            ' A cap-beam waler uses this segment's width less half
                                            ' the wall width. Example: 0.8 and 0.6 give 0.5, and
                                            ' with θ = −π/4 the start moves −0.25. A plain waler
                                            ' uses minus this segment's width.
                                            ThePlanWidth2 = ThePlanWidth2 + (-NR / 2.0R)
                                        Else
                                            ThePlanWidth2 = -(ThePlanWidth2)
                                        End If
                                        Dim MyPlanWidthStart As Double = (0.5R * ThePlanWidth2 * Math.Tan(THETA_RADstart))
                                        N1A = OffSetNodeObj(NN1, MyPlanWidthStart, ThetaALIGNER, 0.0R)

                                    Case 3 'proce3d plan width from T as opposite to N2
                                        'remove half plan width
                                        ThePlanWidth = ThePlanWidth + ((-(ThePlanWidth - EXTRA) / 2.0R))
                                        If BOOLNN1START Then
                                            LINEEndX2 = False
                                            ' No parallel guard in case 3: both branches always
                                            ' call LinesInfiniteIntersect.
                                            INTERSECTNODE = OffSetNodeObj(WaleStartWithW(0), ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)
                                            If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                            LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N1A.X, N1A.Y)
                                        Else
                                            LINEEndX2 = False
                                            ' The sign is negated against the first-node branch so
                                            ' the face line falls on the opposite side of the
                                            ' joined waler.
                                            INTERSECTNODE = OffSetNodeObj(WaleStartWithW(1), -ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)
                                            If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                            LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N1A.X, N1A.Y)
                                        End If
                                End Select
                            End If
                        End If

                        ' The end side mirrors the start, writing into N2A. NR is re-read for the
                        ' end waler.
                        If EndWalerIndex >= 0 Then
                            If ConnectionTypeToEndWaler > 0 Then 'deep  meld
                                Waler = GetEndWaler(P3.WaleSegments, True)
                                WaleStartWithW = New List(Of NODE)
                                WaleStartWithW = Waler.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                                ThetaALIGNER = FindAnglefromX(NN1, NN2)
                                ThetaALIGNER2 = FindAnglefromX(WaleStartWithW(0), WaleStartWithW(1))
                                ThePlanWidth = Waler.Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, Waler.WL_Index, P3)
                                ThePlanWidth2 = Me.Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, Waler.WL_Index, P3)
                                'get cap beam diameterv
                                ' Same lookup as the start side. A failure keeps the value NR had
                                ' from the start join.
                                Waler.ReadWallWidth(P3, MyI, HelixPile.WallCat.DiaphragmWallSection, NR)


                                'check with end walers
                                If Math.Round(NN2.X, 3) = Math.Round(WaleStartWithW(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(WaleStartWithW(0).Y, 3) Then
                                    'start x is start pt
                                    BOOLNN2END = True
                                End If

                                Select Case ConnectionTypeToEndWaler
                                    Case 1 '. deep cap beam  
                                        'FIND LEFT OR RIGHT OF T
                                        If BOOLNN2END Then
                                            LINEEndX2 = False
                                            If Waler.IsCapBeam Then
                                                ' Same width rule as the start, but it is applied
                                                ' with −ThePlanWidth below. The end-side face line
                                                ' therefore sits opposite to the start-side one for
                                                ' the same joined waler.
                                                ThePlanWidth = -(ThePlanWidth - NR) / 2.0R
                                            Else
                                                ThePlanWidth = -(ThePlanWidth)
                                            End If
                                            INTERSECTNODE = OffSetNodeObj(WaleStartWithW(0), -(ThePlanWidth), ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)

                                            If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                            ' The near-parallel guard resets N2A to NN2 when the
                                            ' slope tangents differ by less than 0.1.
                                            If Math.Abs(Math.Tan(ThetaALIGNER) - Math.Tan(ThetaALIGNER2)) < 0.1 Then
                                                N2A.X = NN2.X : N2A.Y = NN2.Y
                                            Else
                                                LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N2A.X, N2A.Y)
                                            End If
                                        Else
                                            LINEEndX2 = False

                                            'shift outwards
                                            If Waler.IsCapBeam Then
                                                ' In this branch only a cap-beam waler is adjusted,
                                                ' to +(width − NR)/2; a plain waler keeps its full
                                                ' positive width and there is no parallel guard.
                                                ThePlanWidth = (ThePlanWidth - NR) / 2.0R
                                            End If
                                            INTERSECTNODE = OffSetNodeObj(WaleStartWithW(1), ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)

                                            If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                            LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N2A.X, N2A.Y)

                                        End If
                                    Case 2 'deep slab
                                        'EXTEND OR CONTRACT WALER BY HALf CAPBEAMWIDTH
                                        THETA_RADEND = ((ThetaALIGNER + Math.PI + ThetaALIGNER2) * 0.5)
                                        THETA_RADEND = ThetaALIGNER + (Math.PI / 2.0R) - THETA_RADEND
                                        If Waler.IsCapBeam Then
                                            ThePlanWidth2 = ThePlanWidth2 + (-NR / 2.0R)
                                        Else
                                            ThePlanWidth2 = -(ThePlanWidth2)
                                        End If
                                        Dim MyPlanWidthEnd As Double = (0.5R * ThePlanWidth2 * Math.Tan(THETA_RADEND))
                                        N2A = OffSetNodeObj(NN2, MyPlanWidthEnd, ThetaALIGNER, 0.0R)
                                    Case 3 'proce3d plan width from T as opposite to N2
                                        ' Same (width + EXTRA)/2 as the start case 3. The offset
                                        ' signs in the two branches are the reverse of the start
                                        ' side's.
                                        ThePlanWidth = ThePlanWidth + ((-(ThePlanWidth - EXTRA) / 2.0R))
                                        If BOOLNN2END Then
                                            LINEEndX2 = False
                                            INTERSECTNODE = OffSetNodeObj(WaleStartWithW(0), -ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)
                                            If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                            LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N2A.X, N2A.Y)
                                        Else
                                            LINEEndX2 = False
                                            INTERSECTNODE = OffSetNodeObj(WaleStartWithW(1), ThePlanWidth, ThetaALIGNER2 - (Math.PI / 2.0R), 0.0R)
                                            If WaleStartWithW(0).X = WaleStartWithW(1).X Then LINEEndX2 = True
                                            LinesInfiniteIntersect(INTERSECTNODE.X, INTERSECTNODE.Y, Math.Tan(ThetaALIGNER2), LINEEndX2, NN1.X, NN1.Y, Math.Tan(ThetaALIGNER), N2A.X, N2A.Y)
                                        End If
                                End Select
                            End If
                        End If
                        ' The concrete branch returns its angles and optional trimmed nodes
                        ' exactly as the steel branch does.
                        THETA_RAD_START = (THETA_RADstart)
                        THETA_RAD_END = (THETA_RADEND)
                        If OptPassDrawBackToN1N2 Then
                            NN1 = N1A.Clone(False)
                            NN2 = N2A.Clone(False)
                        End If

                        Exit Select
                        '--------------------------------------------end end---------------------------------------------------

                    Case 2
                        'timber wales
                        Dim TimberBeam As MOD_SteelBeams.SteelBeam = Nothing
                        ' Only this local beam's depth, flange width and section text are set from
                        ' the timber section at WL_Index; the angles and nodes keep the values set
                        ' at the top.
                        TimberBeam.D = P3.TimberWalerSections(WL_Index).D
                        TimberBeam.bf = P3.TimberWalerSections(WL_Index).b
                        TimberBeam.Section = CStr(2)

                End Select


                ' Leaving here skips the empty Catch. Any exception, such as a bad index into WSG,
                ' the wale or node lists, or the design sections, is swallowed and the caller gets
                ' whatever outputs were set before it.
                Exit Sub

                '-----------------------------------------end end---------------------------------------------------
            Catch ex As Exception
            End Try

        End Sub

    End Class


End Module
