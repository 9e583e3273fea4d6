' Draws the plan view of a steel waler connection for a report sheet, and keeps each connection's
' hit-test region so it can be picked on screen. DrawForReport lays the waler along the vertical
' axis of the graph and draws the strut or second waler that meets it at the connection's
' horizontal angle. It then moves and turns the connection geometry into that frame, after which
' DrawConnectionPlan paints stiffeners and welds and GenerateWeldNotes adds the weld labels.
' DrawConnectionPlan rebuilds the instance's DetectPath path and region as it draws, and
' DetectSteelConnections3D later tests those regions against a cursor point to set the selection
' flags. Stress colours appear only when a calculated result exists for the requested stage.
Imports System.Drawing.Drawing2D

Partial Module MOD_SteelConnectionInstance

#Region "Main Connection Class"

    Partial Public Class SteelConnectionDraw
        ''' <summary>
        ''' Builds the report plan in a local frame where the waler runs vertically through the
        ''' graph and members are laid out from the connection point. STRUT_TAG_TYPE 0 resolves
        ''' STRUT_TAG as a strut, and 1 resolves it as a second wale segment. An unresolved waler or
        ''' second wale segment draws nothing. An unresolved strut leaves only the main waler drawn,
        ''' because that waler is painted before the lookup.
        ''' </summary>
        Public Shared Sub DrawForReport(ByRef CI As SteelConnectionInstance,
          ByRef g As Graphics,
          ByRef MyG As GraphSetting,
          ByRef Xo As Integer,
          ByRef Yo As Integer,
          ByRef MyN As Integer,
          ByRef ShowStressChecks As Boolean,
          ByRef MyI As ProjectInformation,
          ByVal OptDrawBlackWhite As Boolean, ByRef P3 As Project3D_Deep)

            ' Set only by connection beam types 1 to 3; it stays False for type 0 and for the
            ' waler-to-waler case, so no connector sub-beam is drawn there.
            Dim optDrawSubBeam As Boolean

            'retrieve the related Waler for the connection.
            'This section may be modified in the future, in case we wish to apply this tool to connections on piles/diaphwalls as well 

            Dim WS As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)

            If WS Is Nothing Then Exit Sub

            ' Plan angle of the waler in radians; it is later used as PI/2 − th to turn the
            ' connection geometry into the frame where this waler is drawn vertically.
            Dim th As Double = WS.GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)

            Dim bm As WaleSection = P3.WaleSections(WS.WL_Index)

            'declare points for graph plotting
            Dim p03 As New NODE(False)
            Dim p04 As New NODE(False)

            ' By default the waler spans the full vertical extent of the graph, from Ymin to Ymax;
            ' the waler-to-waler case may shorten one of these ends.
            p03.Y = MyG.Ymin
            p04.Y = MyG.Ymax

            'initialize drawing scales
            Dim sX As Double = MyG.ScaleX
            ' Length conversion times the horizontal scale; it is passed to DrawPlan_Beam together
            ' with sX.
            Dim ConvX As Double = MyI.ConvDX * sX

            Dim rot As Double = 90

            ' Half the waler section depth in drawing units; the waler axis is placed at X =
            ' −offs, half its depth to the left of X = 0, where the connected members start.
            Dim offs As Double = 0.5 * P3.WaleSections(WS.WL_Index).BM.D * MyI.ConvDX

            'now find the end-start connection point
            Dim C As SteelConnectionInstance = CI.Clone(True)

            ' WBP2 is never moved and is the base point from which WBP1 and WBP_Strut3 are offset
            ' along the connection angle.
            Dim WBP2 As New NODE(False)
            Dim WBP_Strut3 As New NODE(False)

            ' Far end of the strut or second-waler stub that gets drawn.
            Dim ScPlate As New NODE(False)

            Select Case CI.STRUT_TAG_TYPE
                Case 0
                    p03.X = -offs
                    p04.X = -offs

                    Dim GRP01 As New GraphicsPath
                    DrawPlan_Beam(g, bm.BM, Xo, Yo, MyG, sX, ConvX, p03, p04, rot, 0, False, 0, 0, GRP01, Brushes.Transparent, True)

                    p03.X = 0
                    p04.X = 0

                    'draw the main strut with the start-end angles

                    Dim S3 As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, CI.STRUT_TAG)
                    If S3 Is Nothing Then Exit Sub
                    ' Strut width in plan; it is captured in StrutPlanL before wBs may be replaced
                    ' by the connector beam depth.
                    Dim wBs As Double = S3.PlanWidth(P3)

                    Dim WBP1 As New NODE(False)
                    ' The strut is drawn only as a stub twice as long as its plan width.
                    Dim StrutPlanL As Double = wBs * 2
                    ' Angle handed to DrawPlan_Beam for the strut stub: −AngHOR when the strut
                    ' bears on the waler, and reset to 0 when it lands on a connector sub-beam.
                    Dim AngleOfBeam3 As Double = -CI.AngHOR

                    Dim SubBeamL As Double
                    Dim BP1 As BearingPlate
                    Dim BP2 As BearingPlate

                    Select Case CI.ConnectionBeamType
                        Case 0 ' no beam
                            ' Without a connector beam, the plate is the one attached to whichever
                            ' strut end meets this waler. Tags of three characters or fewer count
                            ' as no plate and leave BP1 Nothing.
                            If CI.IsAtStartOfStrut(S3, P3.WaleSegments) Then

                                If S3.AttachedStartPlateTag.Length > 3 Then
                                    BP1 = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag)
                                End If

                            Else

                                If S3.AttachedEndPlateTag.Length > 3 Then
                                    BP1 = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag)
                                End If

                            End If

                            If BP1 IsNot Nothing Then

                                Dim GRP31 As New GraphicsPath
                                ' The plate is drawn at WBP_Strut3 turned by PI/2. WBP_Strut3 is
                                ' then pushed along X by the plate thickness, so the strut stub
                                ' starts at the plate's far face instead of overlapping it.
                                BP1.DrawPlan(g, WBP_Strut3, MyG, Xo, Yo, MyI, PI / 2, Color.Yellow, GRP31)


                                Dim dD As Double = BP1.t1 * MyI.ConvDX
                                WBP_Strut3.X += dD
                            End If

                        ' Types 1 and 2 use a stub of length Stub_L, while type 3 leaves SubBeamL
                        ' at 0 and adds a cover plate instead. In all three the connector depth
                        ' becomes wBs for the skew terms below.
                        Case 1, 2
                            optDrawSubBeam = True
                            SubBeamL = CI.Stub_L
                            AngleOfBeam3 = 0
                            wBs = CI.ConnectorBeam.D * MyI.ConvDX
                        Case 3
                            optDrawSubBeam = True
                            AngleOfBeam3 = 0
                            wBs = CI.ConnectorBeam.D * MyI.ConvDX
                    End Select

                    Dim SB2 As New SolidBrush(Color.Transparent)
                    Dim GRP2 As New GraphicsPath

                    If optDrawSubBeam Then
                        'plan of the first welded sub-beam.
                        'define the start side angle

                        Dim PlateOffs As Double = 0

                        ' Only type 3 looks up a cover plate, and its thickness t1 pushes the
                        ' strut start past it; BP2 stays Nothing for types 1 and 2.
                        If CI.ConnectionBeamType = 3 Then
                            BP2 = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, CI.CoverPlateTag)
                            If BP2 IsNot Nothing Then PlateOffs = BP2.t1
                        End If

                        'plan of the Strut 3 sub-beam connector


                        Dim posL As Double = (CI.Stub_C + SubBeamL) * Project3D.GeneralInfo.ConvDX + 0.5 * wBs * Math.Tan(Math.Abs(RAD(CI.AngHOR)))
                        Dim posX As Double


                        Select Case CI.ConnectionBeamType

                            Case 3, 1, 2
                                ' Strut start along the same direction: the same skew term, but
                                ' only Stub_C plus any cover-plate thickness. For type 3 with a
                                ' 0.02 plate and the numbers above, posL ≈ 0.158 and posX ≈ 0.178,
                                ' so the strut begins exactly one plate thickness beyond the plate
                                ' drawn at WBP1.
                                posX = (CI.Stub_C + PlateOffs) * Project3D.GeneralInfo.ConvDX + 0.5 * wBs * Math.Tan(Math.Abs(RAD(CI.AngHOR)))
                        End Select

                        ' Polar offsets from WBP2 along AngHOR (converted from degrees by RAD)
                        ' give the sub-beam end and the strut start.
                        WBP1.X = WBP2.X + posL * Math.Cos(RAD(CI.AngHOR))
                        WBP1.Y = WBP2.Y + posL * Math.Sin(RAD(CI.AngHOR))

                        WBP_Strut3.X = WBP2.X + posX * Math.Cos(RAD(CI.AngHOR))
                        WBP_Strut3.Y = WBP2.Y + posX * Math.Sin(RAD(CI.AngHOR))

                        Dim ConnectedBeamAngle As Double = CI.AngHOR


                        ' The sub-beam is drawn from WBP2 to WBP1 using C's connector beam
                        ' section, with −AngHOR passed as its start angle.
                        DrawPlan_Beam(g, C.ConnectorBeam, Xo, Yo, MyG, sX, ConvX, WBP2, WBP1, 90, 0, False, -ConnectedBeamAngle, 0, GRP2, SB2, False)

                        ' The cover plate is turned by PI/2 plus the connection angle, so it lies
                        ' across the sub-beam axis at its far end.
                        If BP2 IsNot Nothing Then
                            Dim GRP12 As New GraphicsPath
                            BP2.DrawPlan(g, WBP1, MyG, Xo, Yo, MyI, PI / 2 + RAD(CI.AngHOR), Color.Yellow, GRP12)
                        End If

                    End If

                    ' The stub end lies StrutPlanL further along the connection angle from
                    ' wherever the strut start ended up, which is the origin, past the bearing
                    ' plate, or past the sub-beam offset.
                    ScPlate.X = WBP_Strut3.X + StrutPlanL * Math.Cos(RAD(CI.AngHOR))
                    ScPlate.Y = WBP_Strut3.Y + StrutPlanL * Math.Sin(RAD(CI.AngHOR))

                    'draw the second strut (beam-like) connected with the first by the beam1

                    DrawPlan_Beam(g, P3.Struts(S3.SP_Index).BM, Xo, Yo, MyG, sX, ConvX, WBP_Strut3, ScPlate, 90, 0, False, AngleOfBeam3, 0, GRP2, SB2, False)

                    'draw the end-connector line (also visible on the plan view)

                    'find the walers and the respective sections on the starting-ending node
                    Dim CN As List(Of NODE) = S3.GetStartEndNodes(Nothing, P3.NODES, MyI, P3.WaleSegments, False, P3, False, False)
                    Dim CWALER As New NODE(False)

                    If CI.IsAtStartOfStrut(S3, P3.WaleSegments) Then
                        ' The pivot is the node of GetStartEndNodes for the strut end that meets
                        ' this waler: index 0 at the start, index 1 otherwise.
                        CWALER = CN(0).Clone(False)
                    Else

                        CWALER = CN(1).Clone(False)
                    End If

                    Dim StrutAngle As Double = PI / 2 - th
                    ' Translates the connection by −CWALER and rotates it by PI/2 − th with CWALER
                    ' as reference, bringing geometry laid out along the waler's angle th into
                    ' this drawing's frame.
                    C.TransposeAndRotate(-CWALER.X, -CWALER.Y, CWALER, StrutAngle)


                    ' Drawn active and without stress colours; this call also rebuilds
                    ' C.DetectPath.
                    DrawConnectionPlan(C, True, g, MyG, Xo, Yo, MyN, False, P3.Frame3DisCalculated)


                    ' Weld notes are generated from C after the rotation, so their positions match
                    ' the drawn connection.
                    Dim WW = GenerateWeldNotes(C, g, MyG, MyI, True)
                    For Each p In WW
                        p.Draw(g, MyG, Xo, Yo, Pens.Black)
                    Next

                ' Waler meeting waler: STRUT_TAG names the second wale segment, which is drawn as
                ' a short stub.
                Case 1

                    'find the waler of the strut

                    Dim PP As New NODE(False)
                    Dim WBL As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.STRUT_TAG)
                    If WBL Is Nothing Then Exit Sub
                    Dim AngleOfBeam1 As Double
                    Dim AngleOfBeam2 As Double
                    ' If the second segment starts where this one ends, the joint is at the top
                    ' (p04) end; otherwise it is at the bottom (p03). Only that end is trimmed and
                    ' given the angle AngHOR.
                    If WS.N2 = WBL.N1 Then
                        'the walers are adjacents
                        p04.Y = 0 + MyI.ConvDX * (P3.WaleSections(WBL.WL_Index).BM.D * Math.Cos(RAD(CI.AngHOR)) / 2.0# - 0.5 * P3.WaleSections(WS.WL_Index).BM.D * Math.Tan(RAD(CI.AngHOR)))
                        AngleOfBeam2 = CI.AngHOR
                    Else
                        p03.Y = 0 - MyI.ConvDX * (P3.WaleSections(WBL.WL_Index).BM.D * Math.Cos(RAD(CI.AngHOR)) / 2.0# + 0.5 * P3.WaleSections(WS.WL_Index).BM.D * Math.Tan(RAD(CI.AngHOR)))
                        AngleOfBeam1 = CI.AngHOR
                    End If


                    Dim RightSideBrush As New SolidBrush(Color.Transparent)

                    Dim WeldBeamAngle As Double = CI.AngHOR

                    'drawing preparation
                    p03.X = -offs
                    p04.X = -offs

                    Dim GRP01 As New GraphicsPath
                    DrawPlan_Beam(g, bm.BM, Xo, Yo, MyG, sX, ConvX, p03, p04, rot, 0, False, AngleOfBeam1, AngleOfBeam2, GRP01, Brushes.Transparent, True)

                    p03.X = 0
                    p04.X = 0

                    'draw connection segment line
                    Dim GRP3b As New GraphicsPath
                    ' The second waler stub is drawn twice its section depth long from WBP_Strut3,
                    ' along AngHOR.
                    Dim dPP As Double = P3.WaleSections(WBL.WL_Index).BM.D * MyI.ConvDX * 2.0#
                    ScPlate.X = WBP_Strut3.X + dPP * Math.Cos(RAD(CI.AngHOR))
                    ScPlate.Y = WBP_Strut3.Y + dPP * Math.Sin(RAD(CI.AngHOR))

                    DrawPlan_Beam(g, P3.WaleSections(WBL.WL_Index).BM, Xo, Yo, MyG, sX, ConvX, WBP_Strut3, ScPlate, rot, 0, False, -CI.AngHOR, 0, GRP3b, RightSideBrush, False)
                    Dim angEND As Double = PI / 2 - th
                    ' Here the pivot comes from WalerToWalerReferenceNode instead of strut end
                    ' nodes; the rotation is the same PI/2 − th.
                    PP = SteelConnectionGenerator.WalerToWalerReferenceNode(WS, WBL, C, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, Project3D.GeneralInfo, P3)
                    C.TransposeAndRotate(-PP.X, -PP.Y, PP, angEND)
                    DrawConnectionPlan(C, True, g, MyG, Xo, Yo, MyN, False, P3.Frame3DisCalculated)


                    Dim WW = GenerateWeldNotes(C, g, MyG, MyI, True)
                    For Each p In WW
                        p.Draw(g, MyG, Xo, Yo, Pens.Black)
                    Next

            End Select

        End Sub

        ''' <summary>
        ''' Builds labels for strut welds only; connector welds get none. Every label is placed
        ''' horizontally at Ymax/1.5, and its vertical position depends on the weld side. The limits
        ''' 0.8·Ymax and 0.8·Ymin are handed to SetFromWeldAndPath together with optLimitY.
        ''' </summary>
        Public Shared Function GenerateWeldNotes(ByRef c As SteelConnectionInstance,
                                                 ByRef g As Graphics,
                                                 ByRef MyG As GraphSetting,
                                                 ByRef MyI As ProjectInformation,
                                                 ByVal optLimitY As Boolean) As List(Of WeldNotation)

            Dim WN As New List(Of WeldNotation)

            'label offsets
            Dim dY1 As Double = MyG.Ymax / 1.5
            Dim dY2 As Double = MyG.Ymax / 2.5
            Dim dY3 As Double = MyG.Ymax / 3.5
            Dim LimitYmax As Double = 0.8 * MyG.Ymax
            Dim LimitYmin As Double = 0.8 * MyG.Ymin

            ' Side 10 labels go below the axis (−dY3) when AngHOR ≥ 0 and above it when the angle
            ' is negative.
            Dim sgn As Double = -1
            If c.AngHOR < 0 Then
                sgn = 1
            End If

            For Each W In c.StrutWelds
                Dim posY As Double = 0
                Dim posX As Double = dY1
                Dim optBothSides As Boolean = False

                ' Sides 1, 7 and 10 each pair with a partner side (11, 9 and 4); when the partner
                ' also carries a weld, the note is marked for both sides. Sides 11 and 12, and any
                ' side not listed, leave posY at 0 and get no note.
                Select Case W.SideIndex
                    Case 0
                        posY = dY1
                    Case 1
                        posY = dY3
                        If c.IncludesWeldOnSide(11) Then
                            optBothSides = True
                        End If
                    Case 7
                        posY = -dY3
                        If c.IncludesWeldOnSide(9) Then
                            optBothSides = True
                        End If
                    Case 10
                        posY = dY3 * sgn
                        If c.IncludesWeldOnSide(4) Then
                            optBothSides = True
                        End If
                    Case 11
                    Case 12
                End Select

                ' A posY of 0 is the marker for no label, so a side can never be labelled exactly
                ' on the axis.
                If posY <> 0 Then
                    WN.Add(WeldNotation.SetFromWeldAndPath(posX, posY, W, MyI, optLimitY, LimitYmax, LimitYmin, optBothSides))
                End If
            Next

            Return WN

        End Function

#Region "DRAWING 2D PLAN"

        ''' <summary>
        ''' Paints stiffeners, then welds, and rebuilds C.DetectPath from the pieces that can be
        ''' picked. Stress colours need ShowStressChecks, Frame3DisCalculated and a result for stage
        ''' MyN; otherwise RES stays Nothing and plain colours are used.
        ''' </summary>
        Public Shared Sub DrawConnectionPlan(ByRef C As SteelConnectionInstance,
                                              ByRef IsActive As Boolean,
              ByRef g As Graphics,
              ByRef MyG As GraphSetting,
              ByRef Xo As Integer,
              ByRef Yo As Integer,
              ByRef MyN As Integer,
              ByRef ShowStressChecks As Boolean,
                                             ByRef Frame3DisCalculated As Boolean)


            'prepare stress check colors for stage drawing

            Dim RES As SteelConnectionDeepResults
            Dim optShowStresChecks As Boolean = ShowStressChecks

            If Frame3DisCalculated And ShowStressChecks = True Then
                RES = SteelConnectionDeepResults.ReturnBasedOnStageNumber(C.RES, MyN)
            End If

            If RES Is Nothing Then optShowStresChecks = False

            'prepare path detection
            If C.ConnectionBeamType = 0 Then
                C.DetectPath.GRP = New GraphicsPath
            Else
                If C.DetectPath.GRP Is Nothing Then
                    C.DetectPath.GRP = New GraphicsPath
                Else
                    If C.DetectPath.GRP.PointCount > 12 Then
                        C.DetectPath.GRP = New GraphicsPath
                    End If
                End If
            End If

            ' The old region is released before a placeholder replaces it; the final region is
            ' built at the end from the finished path.
            If C.DetectPath.REG IsNot Nothing Then C.DetectPath.REG.Dispose()
            C.DetectPath.REG = New Region


            'draw stiffeners
            Dim FillColor As Color = Color.Yellow

            ' A single fill colour, taken from the stage's stiffener stress check, is used for all
            ' stiffeners.
            If optShowStresChecks Then
                FillColor = interpolatedColor(RES.RES.StiffStageSummary.StressCheck)
            End If

            ' Location type 1 stiffeners are drawn first and always inactive, with a grey dashed
            ' outline and no fill. They are not added to the detection path, so they cannot be
            ' picked; location type 0 is drawn over them with IsActive and does join the path.
            For Each S In C.Stiffeners
                If S.LocationType = 1 Then
                    Dim gg As New GraphicsPath
                    Call DrawStiffenerPlan(S, False, g, MyG, Xo, Yo, gg, FillColor)
                End If
            Next

            For Each S In C.Stiffeners
                If S.LocationType = 0 Then
                    Dim gg As New GraphicsPath
                    Call DrawStiffenerPlan(S, IsActive, g, MyG, Xo, Yo, gg, FillColor)
                    C.DetectPath.GRP.AddPath(gg, False)
                End If
            Next


            ' Weld shapes join the detection path only if the returned path has an upper point
            ' bound above 0, that is, at least two points.
            If C.StrutWelds.Count > 0 Or C.ConnectorWelds.Count > 0 Then
                Dim gg As New GraphicsPath
                Call DrawConnectionWelds(C, IsActive, g, MyG, Xo, Yo, gg, optShowStresChecks, RES)
                If gg IsNot Nothing Then
                    If gg.PathPoints IsNot Nothing Then
                        If gg.PathPoints.GetUpperBound(0) > 0 Then
                            C.DetectPath.GRP.AddPath(gg, False)
                        End If
                    End If
                End If
            End If


            ' Closing all figures before building the Region makes every sub-path an enclosed area
            ' for hit-testing.
            C.DetectPath.GRP.CloseAllFigures()
            Dim REG As New Region(C.DetectPath.GRP)
            C.DetectPath.REG.Dispose()
            C.DetectPath.REG = REG

        End Sub


        ''' <summary>
        ''' Outlines a stiffener polygon from C.Path in screen pixels and appends it to GRP. Paths
        ''' with fewer than three points are skipped and leave GRP unchanged. Active stiffeners are
        ''' filled and outlined in black; inactive ones get only a grey dashed outline.
        ''' </summary>
        Public Shared Sub DrawStiffenerPlan(ByRef C As SteelStiffener,
                                             ByRef IsActive As Boolean,
                                             ByRef g As Graphics,
                                             ByRef MyG As GraphSetting,
                                             ByRef Xo As Integer,
                                             ByRef Yo As Integer,
                                             ByRef GRP As GraphicsPath,
                                             ByRef FillColor As Color)


            Dim myPen As New Pen(Color.Black)
            Dim myBrush As New SolidBrush(FillColor)
            Dim PP As Integer = C.Path.Count - 1
            If C.Path.Count > 2 Then
                'draw contour
                Dim D(PP) As Point

                Dim I As Integer

                For I = 0 To PP
                    ' World to screen: X grows from Xmin, and Y is flipped from Ymax so that up in
                    ' the model is up on screen. For example, Xo 50, Xmin −1, ScaleX 100 and X 0.5
                    ' give 50 + 1.5 × 100 = 200.
                    D(I).X = CInt(Xo + (C.Path(I).X - MyG.Xmin) * MyG.ScaleX)
                    D(I).Y = CInt(Yo + (MyG.Ymax - C.Path(I).Y) * MyG.ScaleY)
                Next I

                GRP.AddLines(D)
                GRP.CloseFigure()
                If IsActive Then
                    g.FillPath(myBrush, GRP)
                Else
                    myPen.Color = Color.Gray
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
                End If

                g.DrawPath(myPen, GRP)
            End If
            ' Pen and brush are created per call and released here, whether or not anything was
            ' drawn.
            myPen.Dispose()
            myBrush.Dispose()
        End Sub

        ''' <summary>
        ''' Returns the indices of connections whose DetectPath contains (MyX, MyY), clearing
        ''' IsSelected on the connections examined and setting it on the hits. ChangeHasOccured is
        ''' only ever set to True, so the caller must reset it. It becomes True when any examined
        ''' flag differs from its value before the call.
        ''' </summary>
        Public Shared Function DetectSteelConnections3D(ByRef STR As List(Of SteelConnectionInstance), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean, ByRef OptShowAll As Boolean, ByRef MyN As Integer, ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep, OptExamineVisible As Boolean) As List(Of Integer)
            Dim k0 As Integer
            Dim SEL As New List(Of Integer)
            If STR Is Nothing Then Return SEL
            If STR.Count = 0 Then Return SEL
            Dim nA As Integer = STR.Count - 1
            ' With OptExamineVisible the loop runs over P3.SteelConnectionsVisible, and the
            ' returned values are indices into P3.SteelConnections, not positions in STR.
            If OptExamineVisible Then nA = P3.SteelConnectionsVisible.Count - 1
            If (nA < 0) Then Return SEL
            Dim OLDSEL(nA) As Boolean
            'OK, se si è verificato un doppio click in un punto:
            'detect object on top of the other
            If OptShowAll AndAlso Not OptExamineVisible Then
                'select all items
                For k0 = 0 To nA
                    ' Show-all mode: every connection is a candidate, regardless of stage or
                    ' level. A missing DetectPath is created first so its flag can be stored and
                    ' cleared.
                    If STR(k0).DetectPath Is Nothing Then STR(k0).DetectPath = New DetectionPath(0, 0, 0, 0)
                    OLDSEL(k0) = STR(k0).DetectPath.IsSelected
                    STR(k0).DetectPath.IsSelected = False
                Next
                For k0 = 0 To nA
                    ' A failure while testing one connection skips that connection without
                    ' stopping the loop.
                    Try

                        If STR(k0).DetectPath.IsDetectedOnlyGraphicsPath(MyX, MyY) Then
                            SEL.Add(k0)
                            STR(k0).DetectPath.IsSelected = True
                        End If

                    Catch ex As Exception

                    End Try
                Next
            Else

                If OptExamineVisible Then

                    nA = P3.SteelConnectionsVisible.Count - 1
                    ReDim OLDSEL(nA)
                    Dim index As Integer

                    For k0 = 0 To nA

                        ' Each visible index is used both to reach the connection and as the value
                        ' added to SEL.
                        index = P3.SteelConnectionsVisible(k0)

                        With P3.SteelConnections(index)


                            If .DetectPath Is Nothing Then
                                .DetectPath = New DetectionPath(0, 0, 0, 0)
                            End If

                            OLDSEL(k0) = .DetectPath.IsSelected
                            .DetectPath.IsSelected = False
                            If .DetectPath.IsDetectedOnlyGraphicsPath(MyX, MyY) Then
                                SEL.Add(index)
                                .DetectPath.IsSelected = True
                            End If

                            ' Change tracking is done inline because this branch returns before
                            ' the common comparison below, which indexes STR.
                            If Not OLDSEL(k0) = .DetectPath.IsSelected Then ChangeHasOccured = True
                        End With

                    Next

                    Return SEL

                Else

                    For k0 = 0 To nA
                        If STR(k0).DetectPath Is Nothing Then STR(k0).DetectPath = New DetectionPath(0, 0, 0, 0)
                        OLDSEL(k0) = STR(k0).DetectPath.IsSelected
                        STR(k0).DetectPath.IsSelected = False
                    Next

                    'in questa variante, solo gli elementi del livello attuale possono essere soggetti a detection
                    Dim ZLowest As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)

                    For k0 = 0 To nA
                        Try
                            ' Only connections whose waler is active at stage MyN and whose Z lies
                            ' within 0.5 of the lowest level are tested. An unresolved waler tag
                            ' throws on this call and is skipped by the Catch.
                            If WaleSegment.ReturnFromTag(P3.WaleSegments, STR(k0).WALER_TAG).IsActiveGeneral(MyN) Then
                                If VAL_IsWithinTolerance(STR(k0).Z, ZLowest, 0.5) = True Then
                                    If STR(k0).DetectPath.IsDetectedOnlyGraphicsPath(MyX, MyY) Then
                                        SEL.Add(k0)
                                        STR(k0).DetectPath.IsSelected = True
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            'continue for the next one
                        End Try

                    Next
                End If

            End If

            ' Stops at the first changed flag, since one difference is enough to report a change.
            For k0 = 0 To nA
                If Not OLDSEL(k0) = STR(k0).DetectPath.IsSelected Then
                    ChangeHasOccured = True
                    Exit For
                End If
            Next

            Return SEL

        End Function

#End Region

        ''' <summary>
        ''' Draws strut welds and connector welds into GRP, skipping any weld with fewer than three
        ''' path points. With ShowStressChecks, strut welds take one colour from the welds stress
        ''' ratio and connector welds one from the stub weld resistance check; otherwise both are
        ''' violet. RES must be set whenever ShowStressChecks is True, which DrawConnectionPlan
        ''' ensures through its own flag.
        ''' </summary>
        Public Shared Sub DrawConnectionWelds(ByRef C As SteelConnectionInstance,
                                                      ByRef IsActive As Boolean,
                                                      ByRef g As Graphics,
                                                      ByRef MyG As GraphSetting,
                                                      ByRef Xo As Integer,
                                                      ByRef Yo As Integer,
                                                      ByRef GRP As GraphicsPath,
                                                      ByRef ShowStressChecks As Boolean,
                                                      ByRef RES As SteelConnectionDeepResults)

            Dim resistanceColor As Color = Color.Violet
            Dim resistanceColorB As Color = Color.Violet

            If ShowStressChecks Then
                resistanceColor = interpolatedColor(RES.RES.WeldsStressRatio)

            End If

            For Each N In C.StrutWelds

                'draw the weld
                Dim gg As New GraphicsPath
                If N.Path.Count > 2 Then
                    Call DrawWeld(N, IsActive, g, MyG, Xo, Yo, gg, resistanceColor)
                    GRP.AddPath(gg, False)
                End If
            Next

            'draw the connector weld (only for SC = 1,2,3)

            For Each N In C.ConnectorWelds

                'draw the weld
                Dim gg As New GraphicsPath
                ' The connector colour is the same for every connector weld, even though it is
                ' recomputed on each pass.
                If ShowStressChecks Then
                    resistanceColorB = interpolatedColor(RES.RES.Stub_WeldResistanceStressCheck)
                End If
                If N.Path.Count > 2 Then
                    Call DrawWeld(N, IsActive, g, MyG, Xo, Yo, gg, resistanceColorB)
                    GRP.AddPath(gg, False)
                End If
            Next

        End Sub

    End Class
#End Region

End Module
