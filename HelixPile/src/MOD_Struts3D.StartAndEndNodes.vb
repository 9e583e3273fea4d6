' Places the two end nodes of a 3D strut in plan and elevation, and draws zigzag flange bracing
' for a strut in plan. SetStartAndEndNodes chooses a placement rule from GENERALTYPE. The rules
' are: ends on wales moved along and across the wale; a user-set length and angles; points on
' other struts, found by calling the same method on those struts; a projection onto a wall
' segment; or points from wall items and wall segments supplied by
' GetNodeFromGeneralConnectionType. Afterwards it may pull both ends inward by the depth of
' matching steel wale connectors. DrawPlan_FlangeBraces only draws and does not use the node
' routines.
Option Explicit On
Imports MitaRen
Imports HelixPile.MOD_EnumerationsDeepEx
Imports OpenTK.Input

Partial Module MOD_Struts3D


    Partial Public Class Strut3DD



        ''' <summary>
        ''' Draws a zigzag in screen space beside two plan lines, A (NN1A to NN2A) and B (NN1B to
        ''' NN2B). Points are stepped evenly along one line, and each point is joined to a point
        ''' offset sideways by HWidth. That offset point is also joined to the previous point on the
        ''' line. Xo and Yo are the pixel origin and MyG maps model coordinates to pixels.
        ''' </summary>
        Public Sub DrawPlan_FlangeBraces(ByRef g As Graphics, ByRef NN1A As NODE, ByRef NN1B As NODE,
                                         ByRef NN2A As NODE, ByRef NN2B As NODE, ByRef MyG As GraphSetting,
                                         ByRef S3 As Strut, ByRef SCLP As Double, ByRef Xo As Integer, ByRef Yo As Integer,
                                         ByRef MyI As ProjectInformation)

            ' S3.Lb is the target spacing between brace points along a line.
            Dim S As Double = S3.Lb

            Dim nbracesA As Integer
            Dim nbracesB As Integer
            Dim nbraces As Integer

            Dim DAa As Double
            Dim DAb As Double
            Dim DCa As Double
            Dim DCb As Double

            Dim xa As Integer
            Dim ya As Integer
            Dim xb As Integer
            Dim yb As Integer

            Dim LA As Double = MOD_Math.Node_Distance(NN1A, NN2A)
            Dim LB As Double = MOD_Math.Node_Distance(NN1B, NN2B)

            ' A zero-length line gives no direction to step along, so nothing is drawn.
            If (LA <= 0 Or LB <= 0) Then
                Exit Sub
            End If

            ' The interval count rounds the length up past the spacing: LA = 10 and S = 3 give
            ' Int(3.33) + 1 = 4, so the actual steps are 2.5, shorter than S.
            nbracesA = Int(LA / S) + 1
            nbracesB = Int(LB / S) + 1
            ' Both step pairs below use this single count, so whichever line is drawn ends exactly
            ' at its far node after nbraces steps.
            nbraces = Math.Max(nbracesA, nbracesB)
            S = Math.Min(LA / nbracesA, LB / nbracesB)
            Dim LineSize As Double = 1.0#

            ' Pen width grows with the plan scale but is never thinner than one pixel; UnitSystem
            ' 1 uses a heavier factor (0.4) than the other systems (0.25).
            If MyI.UnitSystem = 1 Then
                LineSize = Math.Max(LineSize, 0.4 * SCLP)
            Else
                LineSize = Math.Max(LineSize, 0.25 * SCLP)
            End If

            ' Sideways offset of the zigzag: Hspace scaled by SCLP, like the pen width.
            Dim HWidth As Double = S3.Hspace * SCLP

            '''''''''''''''''''''''''''''''''''''''''''''
            Dim xp As Integer
            Dim yp As Integer
            Dim xr As Integer
            Dim yr As Integer
            ''''''''''''''''''''''''''''''''''''''''''''

            Dim THETA1 As Double = FindAnglefromX(NN1A, NN2A)


            Dim MPen As New Pen(Color.DarkRed, LineSize)

            ' Per-step model offsets along each line; the line A steps are used when A is not
            ' longer than B, and the line B steps otherwise.
            DAa = (NN2A.X - NN1A.X) / nbraces
            DAb = (NN2A.Y - NN1A.Y) / nbraces
            DCa = (NN2B.X - NN1B.X) / nbraces
            DCb = (NN2B.Y - NN1B.Y) / nbraces


            ' Turning the direction of line A by a right angle gives the sideways direction of the
            ' zigzag; the B branch applies it with the opposite sign.
            THETA1 += (Math.PI / 2)


            ' Only one line is walked: line A when it is not longer than B, otherwise line B. The
            ' loop runs nbraces + 1 times so that both end nodes are included.
            If LA <= LB Then
                For i As Integer = 0 To nbraces
                    ' Model to screen: X is shifted by Xmin, and Y is flipped against Ymax because
                    ' screen Y grows downward; both use ScaleX before the pixel origin is added.
                    xa = Xo + (NN1A.X + DAa * i - MyG.Xmin) * MyG.ScaleX
                    ya = Yo + (MyG.Ymax - (NN1A.Y + DAb * i)) * MyG.ScaleX

                    xp = xa + HWidth * Math.Cos(THETA1)                                    'as centerline now each *2
                    ' Screen Y is inverted, so the sine term is subtracted to offset along THETA1
                    ' in model terms.
                    yp = ya - HWidth * Math.Sin(THETA1)

                    g.DrawLine(MPen, xa, ya, xp, yp)
                    ' From the second point on, the offset point is joined to the previous line
                    ' point (xr, yr), forming the diagonal of each bay.
                    If i > 0 Then
                        g.DrawLine(MPen, xp, yp, xr, yr)
                    End If
                    ' Remember this line point for the diagonal drawn in the next iteration.
                    xr = xa
                    yr = ya

                Next

            Else
                For i As Integer = 0 To nbraces
                    xa = Xo + (NN1B.X + DCa * i - MyG.Xmin) * MyG.ScaleX
                    ya = Yo + (MyG.Ymax - (NN1B.Y + DCb * i)) * MyG.ScaleX

                    ' Offsets to the opposite side from the A branch, again with the sine sign
                    ' flipped for screen Y.
                    xp = xa - HWidth * Math.Cos(THETA1)                                    'as centerline now each *2
                    yp = ya + HWidth * Math.Sin(THETA1)

                    g.DrawLine(MPen, xa, ya, xp, yp)
                    If i > 0 Then
                        g.DrawLine(MPen, xp, yp, xr, yr)
                    End If
                    xr = xa
                    yr = ya

                Next

            End If


            MPen.Dispose()

        End Sub

        ''' <summary>
        ''' Computes the strut's start node NN1 and end node NN2 from the class's own placement
        ''' fields (GENERALTYPE, N1, N2, wale indices, offsets, connection tags). It also returns
        ''' the perpendicular angles THETA1w and THETA2w used to push each end sideways. Types that
        ''' attach to other struts call this method on the referenced strut, with connectors off, to
        ''' get that strut's line. ConnectorFoundStart and ConnectorFoundEnd are only ever set to
        ''' True here, so callers must start them as False.
        ''' </summary>
        Public Sub SetStartAndEndNodes(ByRef NN1 As NODE, ByRef NN2 As NODE,
                                       ByRef NN As List(Of NODE),
                                       ByRef THETA1w As Double, ByRef THETA2w As Double,
                                       ByRef WP As List(Of WallPerimeter),
                                       ByRef WLS As List(Of WaleSegment),
                                       ByVal OptConsiderWaleConnectors As Boolean,
                                       ByRef P3 As Project3D_Deep,
                                       Optional ByRef ConnectorFoundStart As Boolean = False,
                                       Optional ByRef ConnectorFoundEnd As Boolean = False)


            ' Sideways offsets across the start and end hosts. They stay 0 when no branch sets
            ' them, and then the final sideways shift leaves the node in place.
            Dim WAw1 As Double
            Dim WAw2 As Double
            ' Wale end nodes, reordered so that N1w1 and N1w2 are the wale ends that match the
            ' strut's own nodes.
            Dim N1w1 As NODE = New NODE(False)
            Dim N2w1 As NODE = New NODE(False)
            Dim N1w2 As NODE = New NODE(False)
            Dim N2w2 As NODE = New NODE(False)

            ' Both outputs start as copies of the base nodes, so later edits do not touch the
            ' entries in NN; a negative N2 leaves NN2 as it was passed in.
            NN1 = NN(N1).Clone
            If N2 >= 0 Then NN2 = NN(N2).Clone

            Dim dz As Double
            Dim COS As Double
            Dim SIN As Double
            Dim WAw1_Perimeter_Index As Integer

            ' Case 4 clears this flag so that its wall-projected end is not shortened by
            ' connectors.
            Dim StrutHasBeenModified As Boolean = True
            Select Case GENERALTYPE

                ' Types 0 to 2 share the start-at-wale logic; how the end is placed depends on the
                ' inner Select.
                Case 0, 1, 2  ' Hospace has been already added when generating the strut in the CreateWalerStrutsAtStart Method

                    Dim WIN1 As Integer   'Index of Start Node along wale
                    Dim WIN2 As Integer   'Index of End Node along wale 
                    Dim TOT_OFFSET1 As Double = 0.0#
                    Dim TOT_OFFSET2 As Double = 0.0#

                    ' Offsets along the wale are used only when that end sits on a wale; otherwise
                    ' they stay 0.
                    If (UseWaleN1 = True) Then
                        TOT_OFFSET1 = OFFset1
                    End If

                    If (UseWaleN2 = True) Then
                        TOT_OFFSET2 = OFFset2
                    End If

                    If (UseWaleN1 = True) Then

                        ' Wale start and end node indices, compared with the strut's N1 to decide
                        ' the wale's orientation.
                        WIN1 = WLS(WL1_Index).GetStartNodeIndex(WP)
                        WIN2 = WLS(WL1_Index).GetEndNodeIndex(WP)

                        THETA1w = WLS(WL1_Index).GetHorizontalAngleRAD(NN, P3.NODES_VAR, WP, False)   ' Return a value subject to a Y angle rotated 90deg clockwise 
                        ' THETA1w becomes the sideways direction used further down to push NN1
                        ' across the wale by WAw1.
                        THETA1w = THETA1w - Math.PI / 2.0

                        Dim TNODES As List(Of NODE) = WLS(WL1_Index).GetStartEndNodes(NN, P3.NODES_VAR, WP, P3.WaleSegments, False)

                        ' If the strut starts at the wale's own start node the wale order is kept;
                        ' otherwise it is swapped, so the offset is measured from the end that
                        ' matches N1 toward the other end.
                        If N1 = WIN1 Then
                            N1w1 = TNODES(0).Clone
                            N2w1 = TNODES(1).Clone
                        Else
                            N1w1 = TNODES(1).Clone
                            N2w1 = TNODES(0).Clone
                        End If

                        ' Plan width of the wale; the cap beam branch below may replace it with an
                        ' offset measured from the wall.
                        WAw1 = WLS(WL1_Index).Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, WLS(WL1_Index).WL_Index, P3, True)

                        ' For a cap beam the shift is half the beam width minus half the wall
                        ' thickness, e.g. W = 0.6 and a plan width of 1.0 give -0.3 + 0.5 = 0.2. A
                        ' diaphragm wall uses its first Tf scaled by ConvDX instead. With no
                        ' matching segment or wall, the earlier value stays.
                        If (WLS(WL1_Index).IsCapBeam = True) Then
                            Dim WPX As WallPerimeter = P3.WallPerimeters(WLS(WL1_Index).WP_Index)
                            Dim tn1, tn2 As Integer
                            tn1 = WLS(WL1_Index).N1
                            tn2 = WLS(WL1_Index).N2
                            Dim MSX As Integer = WPX.ReturnWallSegIndexMatchingNodes(tn1, tn2)
                            If MSX >= 0 Then

                                Dim Wx As Wall = P3.ReturnWallSectionFromWallSegment(P3.WallPerimeters(WLS(WL1_Index).WP_Index).SEGS(MSX), WLS(WL1_Index).WP_Index)

                                If Wx IsNot Nothing Then
                                    If Wx.WallTypeClassIndex = WALLTYPES.DIAPHRAGM_WALL Then
                                        WAw1 = (-Wx.Diaphragm(0).Tf * P3.GeneralInfo.ConvDX / 2.0) + (WAw1 / 2)
                                    Else
                                        WAw1 = WLS(WL1_Index).Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, WLS(WL1_Index).WL_Index, P3, False)
                                        WAw1 = (-Wx.W / 2.0) + (WAw1 / 2)
                                    End If
                                End If

                            End If
                        End If

                        ' Unit vector along the wale from the matching end; NN1 slides TOT_OFFSET1
                        ' along it. For example, a wale from (0,0) to (4,3) with an offset of 2
                        ' puts NN1 at (1.6, 1.2).
                        dz = Math.Sqrt((N2w1.X - N1w1.X) ^ 2.0 + (N2w1.Y - N1w1.Y) ^ 2.0)
                        COS = (N2w1.X - N1w1.X) / dz
                        SIN = (N2w1.Y - N1w1.Y) / dz
                        '-------------------
                        NN1.X = N1w1.X + TOT_OFFSET1 * COS
                        NN1.Y = N1w1.Y + TOT_OFFSET1 * SIN
                        ' Elevation comes from the wale, not from the base node.
                        NN1.Z = WLS(WL1_Index).Z

                        ' Kept for the type 1 support lookup; it stays 0 when the start is not on
                        ' a wale.
                        WAw1_Perimeter_Index = WLS(WL1_Index).WP_Index
                    End If

                    Select Case GENERALTYPE
                        ' End on a second wale: the same steps as for the start, but using
                        ' WL2_Index, the strut's N2 and TOT_OFFSET2.
                        Case 0   'is a wale strut
                            If (UseWaleN2 = True) Then
                                WIN1 = WLS(WL2_Index).GetStartNodeIndex(WP)
                                WIN2 = WLS(WL2_Index).GetEndNodeIndex(WP)

                                THETA2w = WLS(WL2_Index).GetHorizontalAngleRAD(NN, P3.NODES_VAR, WP, False)  ' Return a value subject to a Y angle rotated 90deg clockwise 
                                THETA2w = THETA2w - Math.PI / 2.0

                                Dim TNODES As List(Of NODE) = WLS(WL2_Index).GetStartEndNodes(NN, P3.NODES_VAR, WP, P3.WaleSegments, False)

                                If N2 = WIN1 Then
                                    N1w2 = TNODES(0).Clone
                                    N2w2 = TNODES(1).Clone
                                Else
                                    N1w2 = TNODES(1).Clone
                                    N2w2 = TNODES(0).Clone
                                End If

                                WAw2 = WLS(WL2_Index).Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, WLS(WL2_Index).WL_Index, P3, True)

                                If (WLS(WL2_Index).IsCapBeam = True) Then
                                    Dim WPX As WallPerimeter = P3.WallPerimeters(WLS(WL2_Index).WP_Index)
                                    Dim tn1, tn2 As Integer
                                    tn1 = WLS(WL2_Index).N1
                                    tn2 = WLS(WL2_Index).N2
                                    Dim MSX As Integer = WPX.ReturnWallSegIndexMatchingNodes(tn1, tn2)
                                    If MSX >= 0 Then

                                        Dim Wx As Wall = P3.ReturnWallSectionFromWallSegment(P3.WallPerimeters(WLS(WL2_Index).WP_Index).SEGS(MSX), WLS(WL2_Index).WP_Index)

                                        If Wx IsNot Nothing Then
                                            If Wx.WallTypeClassIndex = WALLTYPES.DIAPHRAGM_WALL Then
                                                WAw2 = (-Wx.Diaphragm(0).Tf * P3.GeneralInfo.ConvDX / 2.0) + (WAw2 / 2)
                                            Else
                                                WAw2 = WLS(WL2_Index).Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, WLS(WL2_Index).WL_Index, P3, False)
                                                WAw2 = (-Wx.W / 2.0) + (WAw2 / 2)
                                            End If
                                        End If

                                    End If
                                End If

                                dz = Math.Sqrt((N2w2.X - N1w2.X) ^ 2.0 + (N2w2.Y - N1w2.Y) ^ 2.0)
                                COS = (N2w2.X - N1w2.X) / dz
                                SIN = (N2w2.Y - N1w2.Y) / dz
                                '-------------------
                                NN2.X = N1w2.X + TOT_OFFSET2 * COS
                                NN2.Y = N1w2.Y + TOT_OFFSET2 * SIN
                                NN2.Z = WLS(WL2_Index).Z

                            End If

                        Case 1 ' it is the User Defined General Type
                            Dim LL As Double
                            ' Free length comes from the support linked to the start wale's design
                            ' section. Luser is used when there is no support or when UseCustomL
                            ' is set, and any failure during the lookup yields 0.
                            If Not UseCustomL Then
                                Try
                                    Dim SupportIndex As Integer = WLS(WL1_Index).SP_Index
                                    If SupportIndex >= 0 Then
                                        LL = P3.DesignSections(WP(WAw1_Perimeter_Index).DS_Index).Supports(SupportIndex).Lfree
                                    Else
                                        LL = Luser
                                    End If
                                Catch ex As Exception
                                    LL = 0.0#
                                End Try
                            Else
                                LL = Luser
                            End If

                            ' AngleZ and AngleXY are stored in degrees; the horizontal direction
                            ' is the wale's perpendicular, turned further by AngleXY.
                            Dim AngZRad As Double = AngleZ * Math.PI / 180.0
                            Dim AngXYRad As Double = AngleXY * Math.PI / 180.0
                            Dim AngHorRad As Double = WLS(WL1_Index).GetHorizontalAngleRAD(NN, P3.NODES_VAR, WP, False) - Math.PI / 2.0 + AngXYRad
                            ' NN2 is projected from NN1 before NN1 is pushed off the wale below,
                            ' and WAw2 stays 0 here, so the later end shift leaves NN2 where it
                            ' is.
                            NN2 = Return_NodeFromPolarRotation(NN1, LL, AngHorRad, AngZRad, True)

                        Case 2     'Is connected by ConnectWalessegment
                            If Not (Me.EndConnectionItemTag = Me.Tag) Then      'otherwise it is being called by the GETHorizAngle method
                                ' Finds the strut that this end attaches to; if none matches, NN2
                                ' keeps its cloned base position.
                                Dim SX As Strut3DD = ReturnFromTag(P3.Struts3D, Me.EndConnectionItemTag)
                                If (SX IsNot Nothing) Then


                                    Dim N1SX As NODE = New NODE(False)
                                    Dim N2SX As NODE = New NODE(False)

                                    ' Recursive call on the other strut with connectors off, so
                                    ' its unshortened line is used; passing Nothing for the angle
                                    ' outputs discards them.
                                    SX.SetStartAndEndNodes(N1SX, N2SX, NN, Nothing, Nothing, WP, WLS, False, P3, False, False)

                                    ' Uses half of this strut's own width, applied later on
                                    ' whichever side of the host strut is nearer NN1.
                                    WAw2 = (PlanWidth(P3) / 2.0#)
                                    Dim LLX As Double = Node_DistancePlan(N1SX, N2SX)
                                    ' Point along the host strut at OFFset2 from its start, or
                                    ' from its end when OffsetFromEnd is set; the ratio uses the
                                    ' plan length but also interpolates Z. E.g. LLX = 10 and
                                    ' OFFset2 = 2 give a fraction of 0.2 from the start, or 0.8
                                    ' when measured from the end.
                                    If OffsetFromEnd = True Then
                                        NN2.X = (N1SX.X + ((LLX - OFFset2) / LLX) * (N2SX.X - N1SX.X))
                                        NN2.Y = (N1SX.Y + ((LLX - OFFset2) / LLX) * (N2SX.Y - N1SX.Y))
                                        NN2.Z = (N1SX.Z + ((LLX - OFFset2) / LLX) * (N2SX.Z - N1SX.Z))
                                        THETA2w = FindAnglefromX(N1SX, N2SX)
                                    Else
                                        NN2.X = (N1SX.X + (OFFset2 / LLX) * (N2SX.X - N1SX.X))
                                        NN2.Y = (N1SX.Y + (OFFset2 / LLX) * (N2SX.Y - N1SX.Y))
                                        NN2.Z = (N1SX.Z + (OFFset2 / LLX) * (N2SX.Z - N1SX.Z))
                                        THETA2w = FindAnglefromX(N1SX, N2SX)
                                    End If

                                End If

                            End If


                    End Select


                    ' Pushes the start across its wale by WAw1 along THETA1w, after the offset
                    ' along the wale has been applied.
                    NN1.X += WAw1 * Math.Cos(THETA1w)
                    NN1.Y += WAw1 * Math.Sin(THETA1w)

                    ' For a strut-hosted end, both sides of the host are tried and the one closer
                    ' in plan to the already shifted NN1 wins; ties go to SXA.
                    If GENERALTYPE = 2 Then

                        Dim SXA As NODE = New NODE(False)
                        Dim SXB As NODE = New NODE(False)
                        Dim D1 As Double
                        Dim D2 As Double

                        Dim TTT As Double = FindAnglefromX(NN1, NN2)
                        ' THETA2w held the host strut's direction; a quarter turn makes it the
                        ' host's normal.
                        THETA2w -= Math.PI / 2.0

                        SXA.X = NN2.X + WAw2 * Math.Cos(THETA2w)
                        SXA.Y = NN2.Y + WAw2 * Math.Sin(THETA2w)

                        SXB.X = NN2.X - WAw2 * Math.Cos(THETA2w)
                        SXB.Y = NN2.Y - WAw2 * Math.Sin(THETA2w)

                        D1 = Node_DistancePlan(SXA, NN1)
                        D2 = Node_DistancePlan(NN1, SXB)

                        If D1 <= D2 Then
                            NN2.X = SXA.X
                            NN2.Y = SXA.Y
                        Else
                            NN2.X = SXB.X
                            NN2.Y = SXB.Y
                        End If

                    Else
                        ' Wale end (type 0) or type 1, where WAw2 is 0 unless a wale branch has
                        ' set it.
                        NN2.X += WAw2 * Math.Cos(THETA2w)
                        NN2.Y += WAw2 * Math.Sin(THETA2w)
                    End If


                ' Start and end are each placed on a host strut, as for the type 2 end, but the
                ' side is fixed by the measuring direction instead of a nearest-side test.
                Case 3  'The strut is connected both at start and end to an existing connected strut
                    If Not (Me.StartConnectionItemTag = Me.Tag) Then      'otherwise it is being called by the GETHorizAngle method
                        Dim SX As Strut3DD = ReturnFromTag(P3.Struts3D, Me.StartConnectionItemTag)
                        If (SX IsNot Nothing) Then


                            Dim N1SX As NODE = New NODE(False)
                            Dim N2SX As NODE = New NODE(False)

                            SX.SetStartAndEndNodes(N1SX, N2SX, NN, Nothing, Nothing, WP, WLS, False, P3, False, False)

                            ' Here half of the host strut's width is used, not this strut's.
                            WAw1 = (SX.PlanWidth(P3) / 2.0#)
                            Dim LLX As Double = Node_DistancePlan(N1SX, N2SX)
                            ' The sign of the normal flips with the measuring direction: measured
                            ' from the end, the start goes to -90 degrees of the host direction,
                            ' and measured from the start, to +90. The end below uses the opposite
                            ' signs.
                            If OffsetStartFromEnd = True Then
                                NN1.X = (N1SX.X + ((LLX - OFFset1) / LLX) * (N2SX.X - N1SX.X))
                                NN1.Y = (N1SX.Y + ((LLX - OFFset1) / LLX) * (N2SX.Y - N1SX.Y))
                                NN1.Z = (N1SX.Z + ((LLX - OFFset1) / LLX) * (N2SX.Z - N1SX.Z))
                                THETA1w = FindAnglefromX(N1SX, N2SX) - Math.PI / 2.0
                            Else
                                NN1.X = (N1SX.X + (OFFset1 / LLX) * (N2SX.X - N1SX.X))
                                NN1.Y = (N1SX.Y + (OFFset1 / LLX) * (N2SX.Y - N1SX.Y))
                                NN1.Z = (N1SX.Z + (OFFset1 / LLX) * (N2SX.Z - N1SX.Z))
                                THETA1w = FindAnglefromX(N1SX, N2SX) + Math.PI / 2.0
                            End If

                            NN1.X += WAw1 * Math.Cos(THETA1w)
                            NN1.Y += WAw1 * Math.Sin(THETA1w)

                        End If
                    End If

                    If Not (Me.EndConnectionItemTag = Me.Tag) Then      'otherwise it is being called by the GETHorizAngle method
                        Dim SX As Strut3DD = ReturnFromTag(P3.Struts3D, Me.EndConnectionItemTag)
                        If (SX IsNot Nothing) Then


                            Dim N1SX As NODE = New NODE(False)
                            Dim N2SX As NODE = New NODE(False)

                            SX.SetStartAndEndNodes(N1SX, N2SX, NN, Nothing, Nothing, WP, WLS, False, P3, False, False)

                            WAw2 = (SX.PlanWidth(P3) / 2.0#)
                            Dim LLX As Double = Node_DistancePlan(N1SX, N2SX)
                            If OffsetFromEnd = True Then
                                NN2.X = (N1SX.X + ((LLX - OFFset2) / LLX) * (N2SX.X - N1SX.X))
                                NN2.Y = (N1SX.Y + ((LLX - OFFset2) / LLX) * (N2SX.Y - N1SX.Y))
                                NN2.Z = (N1SX.Z + ((LLX - OFFset2) / LLX) * (N2SX.Z - N1SX.Z))
                                THETA2w = FindAnglefromX(N1SX, N2SX) + Math.PI / 2.0
                            Else
                                NN2.X = (N1SX.X + (OFFset2 / LLX) * (N2SX.X - N1SX.X))
                                NN2.Y = (N1SX.Y + (OFFset2 / LLX) * (N2SX.Y - N1SX.Y))
                                NN2.Z = (N1SX.Z + (OFFset2 / LLX) * (N2SX.Z - N1SX.Z))
                                THETA2w = FindAnglefromX(N1SX, N2SX) - Math.PI / 2.0
                            End If

                            NN2.X += WAw2 * Math.Cos(THETA2w)
                            NN2.Y += WAw2 * Math.Sin(THETA2w)

                        End If
                    End If

                ' Brace from a wale to its own wall segment: the start lies along the wale and the
                ' end on the wall line. The angle outputs are set to zero.
                Case 4

                    StrutHasBeenModified = False

                    Dim TNODES As List(Of NODE) = WLS(WL1_Index).GetStartEndNodes(NN, P3.NODES_VAR, WP, WLS, True)
                    THETA1w = 0.0
                    THETA2w = 0.0

                    ' Direction of the wale in plan. It is used to slide NN1 and, turned by a
                    ' right angle, as the fallback direction toward the wall.
                    Dim INCLINE As Double = FindAnglefromX(TNODES(0), TNODES(1))

                    ' OFFset1 is measured forward from the wale start, or back from the wale end
                    ' when OffsetStartFromEnd is set.
                    If Me.OffsetStartFromEnd = False Then
                        NN1.X = TNODES(0).X + Me.OFFset1 * Math.Cos(INCLINE)
                        NN1.Y = TNODES(0).Y + Me.OFFset1 * Math.Sin(INCLINE)
                    Else
                        NN1.X = TNODES(1).X - Me.OFFset1 * Math.Cos(INCLINE)
                        NN1.Y = TNODES(1).Y - Me.OFFset1 * Math.Sin(INCLINE)
                    End If

                    NN1.Z = WLS(WL1_Index).Z

                    ' Wall segment behind the wale, found through the wale's perimeter and segment
                    ' indices.
                    Dim WSX As WallSegment = WP(WLS(WL1_Index).WP_Index).SEGS(WLS(WL1_Index).WS_Index)
                    Dim N_EndS As NODE = WSX.GetStartVertexDX(NN, P3.NODES_VAR)
                    Dim N_EndE As NODE = WSX.GetEndVertexDX(NN, P3.NODES_VAR)
                    Dim N_BRACE As NODE = New NODE(False)

                    NN2.Z = NN1.Z  'the start wale and W1 are on the same plane

                    ' When NN1 projects onto the wall segment, NN2 is that foot point. Otherwise
                    ' NN2 sits OffsetFromWall away from NN1, a quarter turn counter-clockwise from
                    ' the wale direction.
                    If FindProjectionPointToLine(N_EndS, N_EndE, NN1, N_BRACE) = True Then
                        NN2.X = N_BRACE.X
                        NN2.Y = N_BRACE.Y
                    Else
                        Dim ALFAX As Double = WLS(WL1_Index).OffsetFromWall
                        INCLINE += Math.PI / 2.0
                        NN2.X = NN1.X + ALFAX * Math.Cos(INCLINE)
                        NN2.Y = NN1.Y + ALFAX * Math.Sin(INCLINE)
                    End If

                ' Each end is built independently from its own connection item type and tag; the
                ' flag selects z1 and OFFset1 or z2 and OFFset2.
                Case 5
                    NN1 = GetNodeFromGeneralConnectionType(ConnectStartItemType, StartConnectionItemTag, P3, True)
                    NN2 = GetNodeFromGeneralConnectionType(ConnectEndItemType, EndConnectionItemTag, P3, False)

            End Select


            ' Connector shortening runs only for types other than 4, and only when the caller asks
            ' for it.
            If StrutHasBeenModified = True Then

                If OptConsiderWaleConnectors Then
                    ' Connectors recorded against this strut's tag; an empty list skips all
                    ' adjustment.
                    Dim CONNECTORS As List(Of SteelConnectionInstance) = SteelConnectionInstance.ReturnListForStrutTag(P3.SteelConnections, Me.Tag)
                    If CONNECTORS.Count > 0 Then
                        ' The strut direction is taken once, before either end moves, so both ends
                        ' shift along the same line.
                        Dim Theta As Double = FindAnglefromX(NN1, NN2)
                        Dim BeamWidth As Double = PlanWidth(P3)
                        Dim IndexWaleConnectorNode1 As Integer = -1
                        Dim IndexWaleConnectorNode2 As Integer = -1

                        ' Start connectors are matched only for wale-based starts outside type 5,
                        ' and end connectors only for type 0 wale struts; the first connector
                        ' whose waler tag matches is used.
                        If Not (GENERALTYPE = 5) Then
                            If UseWaleN1 = True Then
                                For i As Integer = 0 To CONNECTORS.Count - 1
                                    If WLS(WL1_Index).Tag = CONNECTORS(i).WALER_TAG Then
                                        IndexWaleConnectorNode1 = i
                                        Exit For
                                    End If
                                Next
                            End If
                        End If


                        If GENERALTYPE = 0 And UseWaleN2 = True Then  'is a wale strut   
                            For i As Integer = 0 To CONNECTORS.Count - 1
                                If WLS(WL2_Index).Tag = CONNECTORS(i).WALER_TAG Then
                                    IndexWaleConnectorNode2 = i
                                    Exit For
                                End If
                            Next
                        End If

                        If IndexWaleConnectorNode1 >= 0 Then
                            ' A beam type of 0 or less leaves the node and the found flag
                            ' unchanged.
                            If CONNECTORS(IndexWaleConnectorNode1).ConnectionBeamType > 0 Then
                                ConnectorFoundStart = True
                                Dim PlateThickness As Double = 0.0#
                                ' Cover plate connectors add the plate's thickness t1 when the
                                ' plate tag resolves.
                                If CONNECTORS(IndexWaleConnectorNode1).ConnectionBeamType = CBBeamTypes.BEAM3_COVERPLATE Then
                                    Dim BP As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, CONNECTORS(IndexWaleConnectorNode1).CoverPlateTag)
                                    If BP IsNot Nothing Then
                                        PlateThickness = BP.t1
                                    End If
                                End If
                                ' Pull-back distance: the stub length plus the plate thickness,
                                ' converted by ConvDX, plus half the beam width times tan of the
                                ' horizontal angle. E.g. Stub_C 0.2, no plate, ConvDX 1, width 0.4
                                ' and AngHOR 45 give 0.2 + 0.2 = 0.4.
                                Dim LX As Double = (CONNECTORS(IndexWaleConnectorNode1).Stub_C + PlateThickness) * P3.GeneralInfo.ConvDX + 0.5 * BeamWidth * Math.Tan(Math.Abs(RAD(CONNECTORS(IndexWaleConnectorNode1).AngHOR)))
                                ' The start moves forward along the strut, toward NN2.
                                NN1.X += LX * Math.Cos(Theta)
                                NN1.Y += LX * Math.Sin(Theta)
                            End If
                        End If


                        If IndexWaleConnectorNode2 >= 0 Then
                            If CONNECTORS(IndexWaleConnectorNode2).ConnectionBeamType > 0 Then
                                ConnectorFoundEnd = True
                                Dim PlateThickness As Double = 0.0#
                                If CONNECTORS(IndexWaleConnectorNode2).ConnectionBeamType = CBBeamTypes.BEAM3_COVERPLATE Then
                                    Dim BP As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, CONNECTORS(IndexWaleConnectorNode2).CoverPlateTag)
                                    If BP IsNot Nothing Then
                                        PlateThickness = BP.t1
                                    End If
                                End If
                                Dim LX As Double = (CONNECTORS(IndexWaleConnectorNode2).Stub_C + PlateThickness) * P3.GeneralInfo.ConvDX + 0.5 * BeamWidth * Math.Tan(Math.Abs(RAD(CONNECTORS(IndexWaleConnectorNode2).AngHOR)))
                                ' The end moves backward toward NN1, so the strut is shortened at
                                ' both connected ends.
                                NN2.X += -LX * Math.Cos(Theta)
                                NN2.Y += -LX * Math.Sin(Theta)
                            End If
                        End If

                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Returns a node for one end of a type 5 strut, taken from a wall item or a wall segment
        ''' named by ItemTag. IsStart chooses z1 and OFFset1 rather than z2 and OFFset2. Wall items
        ''' with no match, CONNECT_DEFAULT and other types return a freshly constructed node.
        ''' </summary>
        Public Function GetNodeFromGeneralConnectionType(ByRef ConnectItemType As Integer,
                                           ByRef ItemTag As String,
                                           ByRef P3 As Project3D_Deep, ByRef IsStart As Boolean) As NODE

            Dim RET As NODE = New NODE(False)
            Select Case ConnectItemType
                Case CONNECT_WALLITEM
                    Dim PIS As List(Of PairItemSelection) = New List(Of PairItemSelection)
                    ' Fills PIS with perimeter and segment indices in step with the returned
                    ' items; only the first pair is used.
                    Dim WIX As List(Of WallItemDx) = P3.GetWallItemsByTag(ItemTag, PIS)
                    If WIX IsNot Nothing AndAlso WIX.Count > 0 Then  'just one Wall item for a given strut is to be selected
                        Dim PIX As PairItemSelection = PIS(0)
                        Dim WIXX As WallItemDx = WIX(0)
                        Dim WSX As WallSegment = P3.WallPerimeters(PIX.Index1).SEGS(PIX.Index2)
                        Dim VVX As Vertex = WSX.GetWallItemDXRelativePosition(WIXX, False)   'in this routine the Section Width is already considered
                        Dim OFST As Double = 0.0#
                        '================OFFSET FROM PERIMETER CENTERLINE =========================>>>
                        OFST = VVX.x
                        ' OFST starts as the item's position along the segment, then half the
                        ' section width W is added when the section tag resolves; e.g. x = 2.0 and
                        ' W = 0.5 give 2.25.
                        Dim WX As Wall = Wall.ReturnFromTag(P3.WallSections, WIXX.SectionTag)
                        If WX IsNot Nothing Then OFST += WX.W / 2.0#
                        '============================================================>>>

                        'Now use OFST to translate the start projected node of the wall segment
                        Dim N3x0 As Node3D = WSX.GetStartVertexNode3D(P3.NODES, P3.NODES_VAR)
                        Dim N3x1 As Node3D = WSX.GetEndVertexNode3D(P3.NODES, P3.NODES_VAR)
                        ' The node is the segment's start vertex, slid OFST along the segment in
                        ' plan.
                        Dim AnglePlan As Double = FindAnglefromX(N3x0, N3x1)

                        RET.X = N3x0.X + OFST * Math.Cos(AnglePlan)
                        RET.Y = N3x0.Y + OFST * Math.Sin(AnglePlan)
                        If IsStart = True Then
                            RET.Z = Me.z1
                        Else
                            RET.Z = Me.z2
                        End If
                    End If

                ' End placed on a wall segment at OFFset1 or OFFset2 from its start vertex.
                Case CONNECT_WALLSEGMENT
                    Dim WSX As WallSegment = P3.GetWallSegmentByTag(ItemTag, -1)
                    Dim N3x0 As Node3D = WSX.GetStartVertexNode3D(P3.NODES, P3.NODES_VAR)
                    Dim N3x1 As Node3D = WSX.GetEndVertexNode3D(P3.NODES, P3.NODES_VAR)
                    Dim AnglePlan As Double = FindAnglefromX(N3x0, N3x1)
                    ' For a segment whose start and end share the same X, cosine and sine are
                    ' rounded to five places, so the tiny floating-point remainder of cos(90
                    ' degrees) does not move X off the segment.
                    If N3x0.X = N3x1.X Then
                        If IsStart = True Then
                            RET.Z = Me.z1
                            RET.X = N3x0.X + Me.OFFset1 * Math.Round(Math.Cos(AnglePlan), 5)
                            RET.Y = N3x0.Y + Me.OFFset1 * Math.Round(Math.Sin(AnglePlan), 5)
                        Else
                            RET.Z = Me.z2
                            RET.X = N3x0.X + Me.OFFset2 * Math.Round(Math.Cos(AnglePlan), 5)
                            RET.Y = N3x0.Y + Me.OFFset2 * Math.Round(Math.Sin(AnglePlan), 5)
                        End If
                    Else
                        If IsStart = True Then
                            RET.Z = Me.z1
                            RET.X = N3x0.X + Me.OFFset1 * Math.Cos(AnglePlan)
                            RET.Y = N3x0.Y + Me.OFFset1 * Math.Sin(AnglePlan)
                        Else
                            RET.Z = Me.z2
                            RET.X = N3x0.X + Me.OFFset2 * Math.Cos(AnglePlan)
                            RET.Y = N3x0.Y + Me.OFFset2 * Math.Sin(AnglePlan)
                        End If
                    End If

                ' No placement rule applies, so the blank node is returned.
                Case CONNECT_DEFAULT
            End Select

            Return RET

        End Function

    End Class


End Module
