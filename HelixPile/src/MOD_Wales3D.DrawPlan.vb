' Draws one wale segment in the 2D plan view onto a Graphics surface and records its outline in
' DetectPath.GRP for hit testing. WalerSectionType chooses among three branches. Type 1 splits a
' hydraulic waler into typed sub-segments and draws each in its own colour, followed by its
' joints. Type 0 trims the segment ends against the start and end walers it connects to, then
' draws either a beam or a concrete beam. Type 2 draws a timber section through the beam routine.
' A name label is then placed beside the segment when the zoom is high enough. Steel connections
' tagged with this wale are drawn last, in their own Try block, so a failure in the drawing block
' does not stop them.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MODgraphs
Imports HelixPile.MODprojectInfo

Partial Module MOD_Wales3D
    Partial Public Class WaleSegment
        ''' <summary>
        ''' NN1 and NN2 are the segment's plan endpoints. The beam branches draw trimmed copies of
        ''' them, while the angles, intersection lines, joints and label keep using NN1 and NN2
        ''' themselves. BETA is ByRef, so the timber branch's assignment of 90 is seen by the caller
        ''' after return. MyN is only passed through to DrawConnectionPlan.
        ''' </summary>
        Public Sub DrawPlan(ByVal OptDrawSteelConnection As Boolean, ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByRef WSG As System.Collections.Generic.List(Of MOD_Wales.WaleSection), ByRef NN1 As MOD_NodeClass.NODE, ByRef NN2 As MOD_NodeClass.NODE, ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double,
                              ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean,
                             ByRef OptDrawBlackWhite As Boolean, ByRef OptShowName As Boolean, ByRef HWSG As System.Collections.Generic.List(Of MOD_HydraulicWales.HydraulicWale),
                              ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional optShowSection As Boolean = False)

            Dim I As Integer
            ' Any exception in this block ends the rest of the segment and label drawing without
            ' being reported. The steel connection block after it still runs because it has its
            ' own Try.
            Try
                ' DetectPath is created empty on first use, so the Reset and AddPath calls below,
                ' and the DrawPlan_Beam calls that receive DetectPath.GRP, have a path object to
                ' write to.
                If DetectPath Is Nothing Then DetectPath = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
                I = WL_Index
                If Name = "B_3" Then
                    I = I
                End If

                ' Crimson is the default fill; black-and-white output switches it to white. This
                ' brush is used by the WSG Type 0 beam branch and is replaced in the timber
                ' branch.
                Dim beamColor As Color = Color.Crimson
                If OptDrawBlackWhite Then beamColor = Color.White
                Dim brush As New SolidBrush(beamColor)

                Select Case WalerSectionType
                    Case 1
                        ' The hydraulic sub-segment list is built from the project only while it
                        ' is empty, so later redraws reuse the cached list, and a changed layout
                        ' is picked up only after HYDsegs has been emptied.
                        If Me.HYDsegs.Count = 0 Then Me.HYDsegs = generateHydWaleSegList(P3)
                        ' The detection path is cleared before the pieces are added, so it holds
                        ' only the outlines from this draw and does not accumulate over redraws.
                        Me.DetectPath.GRP.Reset()
                        For Each sg In Me.HYDsegs
                            Dim grPath As New System.Drawing.Drawing2D.GraphicsPath
                            ' sg.Type selects the section and fill. 0 uses MainSection with the
                            ' hydraulic waler's own colour, 1 uses HYDout in red, 2 uses HYDinn in
                            ' yellow, 3 uses TRANS in orange, and any other value uses MainSection
                            ' in gray. Each piece is drawn between its own sg.NN1 and sg.NN2 with
                            ' zero end-cut angles.
                            Select Case sg.Type
                                Case 0
                                    Dim myBrush = New SolidBrush(P3.HydraulicWalers(I).MyColor)
                                    MOD_Draw2DPlan.DrawPlan_Beam(g, HWSG(I).MainSection, Xo, Yo, MyG, SCLP, SCL, sg.NN1, sg.NN2, BETA, C_Off, AutoC_off, 0, 0, grPath, myBrush, True)
                                    myBrush.Dispose()
                                Case 1
                                    Dim myBrush = New SolidBrush(Color.Red)
                                    MOD_Draw2DPlan.DrawPlan_Beam(g, HWSG(I).HYDout, Xo, Yo, MyG, SCLP, SCL, sg.NN1, sg.NN2, BETA, C_Off, AutoC_off, 0, 0, grPath, myBrush, True)
                                    myBrush.Dispose()
                                Case 2
                                    Dim myBrush = New SolidBrush(Color.Yellow)
                                    MOD_Draw2DPlan.DrawPlan_Beam(g, HWSG(I).HYDinn, Xo, Yo, MyG, SCLP, SCL, sg.NN1, sg.NN2, BETA, C_Off, AutoC_off, 0, 0, grPath, myBrush, True)
                                    myBrush.Dispose()
                                Case 3
                                    Dim myBrush = New SolidBrush(Color.Orange)
                                    MOD_Draw2DPlan.DrawPlan_Beam(g, HWSG(I).TRANS, Xo, Yo, MyG, SCLP, SCL, sg.NN1, sg.NN2, BETA, C_Off, AutoC_off, 0, 0, grPath, myBrush, True)
                                    myBrush.Dispose()
                                Case Else
                                    Dim myBrush = New SolidBrush(Color.Gray)
                                    MOD_Draw2DPlan.DrawPlan_Beam(g, HWSG(I).MainSection, Xo, Yo, MyG, SCLP, SCL, sg.NN1, sg.NN2, BETA, C_Off, AutoC_off, 0, 0, grPath, myBrush, True)
                                    myBrush.Dispose()
                            End Select
                            ' The outline drawn into grPath is appended to the detection path with
                            ' connect set to True before grPath is disposed, so hit testing covers
                            ' every sub-segment.
                            Me.DetectPath.GRP.AddPath(grPath, True)
                            grPath.Dispose()
                        Next
                        ' Joints are drawn from the full NN1 to NN2 line. The outline paths they
                        ' return are appended, so the detection path also covers the joints.
                        Dim grophs = drawJoints(g, HWSG(I), Xo, Yo, MyG, NN1, NN2, HWSG, P3.GeneralInfo)
                        For Each gRHP As System.Drawing.Drawing2D.GraphicsPath In grophs
                            Me.DetectPath.GRP.AddPath(gRHP, True)
                        Next
                    Case 0
                        ' The section's Type picks the routine. 0 trims the ends and draws section
                        ' BM with DrawPlan_Beam. 1 trims the ends with cap-beam width rules and
                        ' draws section SL with DrawPlan_ConcreteBeam.
                        Select Case WSG(WL_Index).Type
                            Case 0
                                'Waler is modelled as Beam
                                Dim ai As Double = 0
                                ' ai and aiEnd are the start and end cut angles. They stay 0
                                ' unless a connection case sets them, and they are turned from
                                ' radians to degrees before drawing.
                                Dim aiEnd As Double = 0
                                ' nw1 and nw2 are the endpoints that get trimmed. NN1 and NN2 stay
                                ' as given and still define the centreline used in every
                                ' intersection below.
                                Dim nw1 = NN1.Clone(False)
                                Dim nw2 = NN2.Clone(False)

                                'Cut the nodes to take into consideration the Starting and Ending Waler if any
                                If Me.StartWalerIndex > -1 AndAlso Me.ConnectionTypeToStartWaler > 0 Then
                                    'Get the starting waler
                                    Dim w As WaleSegment = Me.GetStartWaler(P3.WaleSegments, True)
                                    Dim strtEndNodes = New List(Of MOD_NodeClass.NODE)
                                    'Get the ending nodes of the waler
                                    strtEndNodes = w.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                                    ' alp is this segment's direction from the X axis and alp0 is
                                    ' the start waler's. ln is the start waler's plan width and
                                    ' lnE is taken from this segment's Return_MyPlanWidth; both
                                    ' are used to offset lines before intersecting or shifting.
                                    Dim alp As Double = FindAnglefromX(NN1, NN2)
                                    Dim alp0 As Double = FindAnglefromX(strtEndNodes(0), strtEndNodes(1))
                                    Dim ln As Double = w.Return_MyPlanWidth(WSG, P3.HydraulicWalers, w.WL_Index, P3, True)
                                    Dim lnE As Double = Me.Return_MyPlanWidth(WSG, P3.HydraulicWalers, w.WL_Index, P3, True)
                                    Dim ignoreStartWaleConnection As Boolean = False
                                    ' With a REtreat extension, the first path is taken only when
                                    ' NN2 matches the start waler's first node to three decimals.
                                    ' With any other extension type it is always taken, and the
                                    ' second-node path below is not reached.
                                    If ExtendWalerStartType = MOD_ENUMS.WaleExtensionType.REtreat Then
                                        If Math.Round(NN2.X, 3) = Math.Round(strtEndNodes(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(strtEndNodes(0).Y, 3) Then
                                            ignoreStartWaleConnection = True
                                        End If
                                    Else
                                        ignoreStartWaleConnection = True
                                    End If

                                    Select Case Me.ConnectionTypeToStartWaler
                                        Case 1
                                            Dim tmpStartNode As New MOD_NodeClass.NODE(False)
                                            If ignoreStartWaleConnection Then
                                                'if it is connected to the other waler the extension is ignored :)
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                tmpStartNode = strtEndNodes(0).OffsetNodeObj(ln, alp0 - Math.PI / 2, 0)
                                                ' Equal X at both ends marks a start waler that runs
                                                ' vertically in plan, where tan(alp0) gives no
                                                ' finite slope; this flag is passed to the
                                                ' intersection routine.
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                'Cut the starting node of the waler at the point where they intersect
                                                MOD_Math.LinesInfiniteIntersect(tmpStartNode.X, tmpStartNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw1.X, nw1.Y)
                                            Else
                                                Dim proceed As Boolean = True
                                                If Me.ConnectionTypeToStartWaler = 1 Then
                                                    ' When the start waler also abuts at its own end,
                                                    ' nw1 is shifted along this segment by
                                                    ' -0.5*lnE*tan(ai) instead, and proceed is cleared
                                                    ' so the intersection below is skipped.
                                                    If P3.WaleSegments(Me.StartWalerIndex).ConnectionTypeToEndWaler = 1 Then 'The Starting Waler is connected ABUTTING at its END
                                                        'The end of the waler should be abutting to the middle of the other waler
                                                        ai = alp + 3 * Math.PI / 2 - alp0
                                                        proceed = False
                                                        Dim offset As Double = -Math.Tan(ai) * lnE * 0.5
                                                        ' ai = alp + 3pi/2 - alp0. For parallel walers, alp
                                                        ' = alp0 = 0 gives ai = 3pi/2, |sin| = 1 and an
                                                        ' unbounded tangent, so ai and the offset drop to 0
                                                        ' and nw1 stays at NN1. For perpendicular walers,
                                                        ' alp = 0 and alp0 = pi/2 give ai = pi, whose
                                                        ' tangent is about 0, so the offset is also about 0.
                                                        If Math.Round(Math.Abs(Math.Sin(ai)), 3) = 1 Then
                                                            ai = 0
                                                            offset = 0
                                                        End If
                                                        nw1 = NN1.OffSetNodeObj(offset, alp, 0)
                                                    End If
                                                End If
                                                Dim SameNodeOrder As Boolean = False
                                                If proceed Then
                                                    'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                    tmpStartNode = strtEndNodes(1).OffsetNodeObj(ln, alp0 - Math.PI / 2, 0)
                                                    If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                    Dim tmpEndNode As MOD_NodeClass.NODE = nw1.Clone(False)
                                                    'Cut the starting node of the waler at the point where they intersect
                                                    If MOD_Math.LinesInfiniteIntersect(tmpStartNode.X, tmpStartNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), tmpEndNode.X, tmpEndNode.Y) Then
                                                        ' The intersection is accepted only if
                                                        ' LinesInfiniteIntersect returns True and the new
                                                        ' point lies within lnE of the current nw1, compared
                                                        ' at seven decimals. A farther point, such as one
                                                        ' from nearly parallel lines, is discarded.
                                                        If Math.Round(Node_DistancePlan(tmpEndNode, nw1), 7) <= Math.Round(lnE, 7) Then nw1 = tmpEndNode.Clone(False)
                                                    End If

                                                End If
                                            End If
                                        Case 2
                                            ' These two steps reduce to ai = (alp - alp0)/2, half
                                            ' the angle between the walers. Example: alp = 0 and
                                            ' alp0 = pi/2 give ai = -pi/4 and tan = -1, so Off =
                                            ' 0.5*lnE. With lnE = 0.3 the start moves 0.15 with
                                            ' angle alp, and ai becomes 45 degrees after
                                            ' conversion.
                                            ai = (alp + alp0) * 0.5 + 3 * Math.PI / 2
                                            ai = alp + 3 * Math.PI / 2 - ai
                                            Dim Off As Double = -Math.Tan(ai) * lnE * 0.5
                                            nw1 = NN1.OffSetNodeObj(Off, alp, 0)
                                        Case 3
                                            ' The shift is 0.5*lnE*sin(ai) with ai = alp - pi/2 -
                                            ' alp0. Parallel walers (alp = alp0 = 0) give ai =
                                            ' -pi/2 and Off = -0.5*lnE. Perpendicular ones (alp =
                                            ' 0, alp0 = pi/2) give ai = -pi and Off of about 0.
                                            ai = alp - Math.PI / 2 - alp0
                                            Dim Off As Double = Math.Sin(ai) * lnE * 0.5
                                            nw1 = NN1.OffSetNodeObj(Off, alp, 0)
                                    End Select
                                    ' The cut angle is converted from radians to degrees with its
                                    ' sign flipped before DrawPlan_Beam gets it. In the
                                    ' intersection paths of Case 1, ai is still 0 here.
                                    ai *= -180 / Math.PI
                                End If
                                'Cut the nodes to take into consideration the Starting and Ending Waler if any
                                If Me.EndWalerIndex > -1 AndAlso Me.ConnectionTypeToEndWaler > 0 Then
                                    'Get the ending waler
                                    Dim w As WaleSegment = Me.GetEndWaler(P3.WaleSegments, True)
                                    Dim strtEndNodes = New List(Of MOD_NodeClass.NODE)
                                    'Get the starting nodes of the waler
                                    strtEndNodes = w.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                                    ' The end side mirrors the start side. alp0 now belongs to the
                                    ' end waler and results go into nw2, while the intersection
                                    ' line still runs through NN1 along alp.
                                    Dim alp As Double = FindAnglefromX(NN1, NN2)
                                    Dim alp0 As Double = FindAnglefromX(strtEndNodes(0), strtEndNodes(1))
                                    Dim ln As Double = w.Return_MyPlanWidth(WSG, P3.HydraulicWalers, w.WL_Index, P3, True)
                                    Dim lnE As Double = Me.Return_MyPlanWidth(WSG, P3.HydraulicWalers, w.WL_Index, P3, True)
                                    Dim ignoreEndWaleConnection As Boolean = False
                                    ' Unlike the start side, no extension type is checked. The
                                    ' first path is used whenever NN2 matches the end waler's
                                    ' first node to three decimals.
                                    If Math.Round(NN2.X, 3) = Math.Round(strtEndNodes(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(strtEndNodes(0).Y, 3) Then ignoreEndWaleConnection = True

                                    Select Case Me.ConnectionTypeToEndWaler
                                        Case 1
                                            Dim tmpEndNode As New MOD_NodeClass.NODE(False)
                                            If ignoreEndWaleConnection Then
                                                'if it is connected to the other waler the extension is ignored :)
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                tmpEndNode = strtEndNodes(0).OffsetNodeObj(ln, alp0 - Math.PI / 2, 0)
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                'Cut the starting node of the waler at the point where they intersect
                                                MOD_Math.LinesInfiniteIntersect(tmpEndNode.X, tmpEndNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw2.X, nw2.Y)
                                                ' After the intersection, nw2 is pushed with angle
                                                ' alp by -0.5*lnE*tan(aiEnd). Parallel walers (alp =
                                                ' alp0) give aiEnd = 3pi/2 with |sin| = 1, so aiEnd
                                                ' and the offset are zeroed and nw2 keeps the
                                                ' intersection point.
                                                aiEnd = alp + 3 * Math.PI / 2 - alp0
                                                Dim offset As Double = -0.5 * lnE * Math.Tan(aiEnd)
                                                If Math.Round(Math.Abs(Math.Sin(aiEnd)), 3) = 1 Then
                                                    aiEnd = 0
                                                    offset = 0
                                                End If
                                                If offset <> 0 Then nw2 = nw2.OffSetNodeObj(offset, alp, 0)
                                            Else
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                tmpEndNode = strtEndNodes(1).OffsetNodeObj(ln, alp0 - Math.PI / 2, 0)
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                'Cut the starting node of the waler at the point where they intersect
                                                MOD_Math.LinesInfiniteIntersect(tmpEndNode.X, tmpEndNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw2.X, nw2.Y)
                                            End If
                                        Case 2
                                            ' As on the start side, this reduces to aiEnd = (alp -
                                            ' alp0)/2, but NN2 moves by -Off. Example: alp = 0,
                                            ' alp0 = pi/2 and lnE = 0.3 give tan(-pi/4) = -1 and
                                            ' Off = -0.15, so NN2 is offset by +0.15 with angle
                                            ' alp.
                                            aiEnd = (alp + Math.PI + alp0) * 0.5
                                            aiEnd = alp + Math.PI / 2 - aiEnd
                                            Dim Off As Double = 0.5 * lnE * Math.Tan(aiEnd)
                                            nw2 = NN2.OffSetNodeObj(-Off, alp, 0)
                                        Case 3
                                            ' This is the sin-based shift of the start side,
                                            ' applied negated at NN2. Parallel walers give aiEnd =
                                            ' -pi/2 and Off = -0.5*lnE, so NN2 is offset by
                                            ' +0.5*lnE.
                                            aiEnd = alp - Math.PI / 2 - alp0
                                            Dim Off As Double = 0.5 * lnE * Math.Sin(aiEnd)
                                            nw2 = NN2.OffSetNodeObj(-Off, alp, 0)
                                    End Select
                                    aiEnd *= -180 / Math.PI
                                End If

                                ' The beam is drawn between the trimmed nodes with both cut angles
                                ' in degrees, and its outline goes straight into DetectPath.GRP.
                                MOD_Draw2DPlan.DrawPlan_Beam(g, WSG(I).BM, Xo, Yo, MyG, SCLP, SCL, nw1, nw2, BETA, C_Off, AutoC_off, ai, aiEnd, DetectPath.GRP, brush, True)

                                'Joints
                                If MC_L.Count > 0 Then
                                    ' Moment joints are drawn only when MC_L has entries. They
                                    ' follow the untrimmed NN1 to NN2 line and use this segment's
                                    ' plan width with cap effect.
                                    Dim plnwdth As Double = Return_MyPlanWidth(WSG, HWSG, I, P3, True)
                                    DrawMomentJoints(g, NN1, NN2, MyG, MyI, Xo, Yo, C_Off, OptDrawBlackWhite, plnwdth)
                                End If
                            Case 1
                                Dim myConcreteBrush As SolidBrush
                                ' By default the concrete beam gets the caller's C_Off and
                                ' AutoC_off. A cap beam overrides both just below.
                                Dim AddOnCapL As Double = C_Off
                                Dim AutoC_off1 As Boolean = AutoC_off
                                myConcreteBrush = New SolidBrush(System.Drawing.Color.LightGray)
                                Dim thkIfcapBeamOrg As Double = 0.0
                                Dim Thk As Double
                                ' For a cap beam, the add-on length becomes half the timber wall
                                ' width, the auto offset is turned off, and the fill is light gray
                                ' at alpha 125 of 255, so shapes drawn earlier stay visible
                                ' beneath it.
                                If IsCapBeam Then
                                    ' If the wall lookup throws, thkIfcapBeamOrg stays at 0, and so
                                    ' does AddOnCapL.
                                    ReadWallWidth(P3, MyI, MOD_ENUMS.WallTypeClasses.TimberWall, thkIfcapBeamOrg)
                                    ' Example: a wall width of 0.4 gives AddOnCapL = 0.2, which
                                    ' replaces C_Off in the concrete draw call.
                                    AddOnCapL = thkIfcapBeamOrg / 2

                                    AutoC_off1 = False
                                    Dim mycolor As Color = Drawing.Color.FromArgb(125, Drawing.Color.LightGray)
                                    myConcreteBrush = New SolidBrush(mycolor)
                                End If

                                'Cut the nodes to take into consideration the Starting and Ending Waler if any
                                Dim ai As Double = 0
                                Dim aiEnd As Double = 0
                                Dim nw1 = NN1.Clone(False)
                                Dim nw2 = NN2.Clone(False)

                                If StartWalerIndex > -1 AndAlso ConnectionTypeToStartWaler > 0 Then
                                    'Get the starting waler
                                    Dim w As WaleSegment = GetStartWaler(P3.WaleSegments, True)
                                    Dim strtEndNodes = New List(Of MOD_NodeClass.NODE)
                                    'Get the ending nodes of the waler
                                    strtEndNodes = w.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                                    Dim alp As Double = FindAnglefromX(NN1, NN2)
                                    Dim alp0 As Double = FindAnglefromX(strtEndNodes(0), strtEndNodes(1))
                                    ' The concrete trimming uses widths without cap effect,
                                    ' combined with the connected waler's timber wall width Thk
                                    ' read just below.
                                    Dim ln As Double = w.Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, w.WL_Index, P3)
                                    Dim lnE As Double = Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, w.WL_Index, P3)
                                    Dim ignoreStartWaleConnection As Boolean = False
                                    If Math.Round(NN2.X, 3) = Math.Round(strtEndNodes(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(strtEndNodes(0).Y, 3) Then ignoreStartWaleConnection = True
                                    w.ReadWallWidth(P3, MyI, MOD_ENUMS.WallTypeClasses.TimberWall, Thk)
                                    Select Case Me.ConnectionTypeToStartWaler
                                        Case 1              'ABUTTING
                                            Dim tmpStartNode As New MOD_NodeClass.NODE(False)
                                            ' In the abutting case ln becomes a negative offset. A
                                            ' cap beam neighbour with ln = 0.6 and Thk = 0.2 gives
                                            ' ln = -0.2. A plain neighbour with ln = 0.6 gives
                                            ' -0.6.
                                            If w.IsCapBeam Then
                                                ln = -(ln - Thk) / 2
                                            Else
                                                ln = -ln
                                            End If
                                            If ignoreStartWaleConnection Then
                                                'if it is connected to the other waler the extension is ignored :)
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                tmpStartNode = strtEndNodes(0).OffsetNodeObj(ln, alp0 - Math.PI / 2, 0)
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                'Cut the starting node of the waler at the point where they intersect
                                                If Math.Abs(Math.Tan(alp) - Math.Tan(alp0)) < 0.1 Then
                                                    nw1.X = NN1.X
                                                    nw1.Y = NN1.Y
                                                Else
                                                    MOD_Math.LinesInfiniteIntersect(tmpStartNode.X, tmpStartNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw1.X, nw1.Y)
                                                End If

                                            Else
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                tmpStartNode = strtEndNodes(1).OffsetNodeObj(-ln, alp0 - Math.PI / 2, 0)
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                If Math.Abs(Math.Tan(alp) - Math.Tan(alp0)) < 0.1 Then
                                                    nw1.X = NN1.X
                                                    nw1.Y = NN1.Y
                                                Else
                                                    MOD_Math.LinesInfiniteIntersect(tmpStartNode.X, tmpStartNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw1.X, nw1.Y)
                                                End If
                                            End If
                                        Case 2              'AT 2/3 THK
                                            ' These two steps again reduce to ai = (alp - alp0)/2.
                                            ' The width is lnE minus half the neighbour's wall
                                            ' width for a cap beam neighbour, and -lnE otherwise,
                                            ' so the direction of the shift can differ between the
                                            ' two.
                                            ai = 0.5 * (alp + alp0) + 3 * Math.PI / 2
                                            ai = alp + 3 * Math.PI / 2 - ai
                                            If w.IsCapBeam Then
                                                lnE = lnE + (-Thk / 2)
                                            Else
                                                lnE = -lnE
                                            End If
                                            Dim offs As Double = 0.5 * lnE * Math.Tan(ai)
                                            nw1 = NN1.OffSetNodeObj(offs, alp, 0)
                                        Case 3             'CENTERLINE
                                            ' ln += -(ln - t)/2 leaves ln = (ln + t)/2, where t is
                                            ' this segment's own wall width, set only when it is a
                                            ' cap beam. Example: ln = 0.6 with t = 0 gives 0.3,
                                            ' half the neighbour width; t = 0.2 gives 0.4.
                                            ln += -(ln - thkIfcapBeamOrg) / 2
                                            Dim tmpStartNode As MOD_NodeClass.NODE
                                            If ignoreStartWaleConnection Then
                                                'if it is connected to the other waler the extension is ignored :)
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the center of this waler. Whenever you click on the tree the plan is being redrawn
                                                tmpStartNode = strtEndNodes(0).OffsetNodeObj(ln, alp0 - Math.PI / 2, 0)
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                'Cut the starting node of the waler at the point where they intersect
                                                MOD_Math.LinesInfiniteIntersect(tmpStartNode.X, tmpStartNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw1.X, nw1.Y)

                                            Else
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                tmpStartNode = strtEndNodes(1).OffsetNodeObj(-ln, alp0 - Math.PI / 2, 0)
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                MOD_Math.LinesInfiniteIntersect(tmpStartNode.X, tmpStartNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw1.X, nw1.Y)

                                            End If
                                    End Select
                                    ' This is the same degree conversion as the beam branch. Cases
                                    ' 1 and 3 leave ai at 0.
                                    ai *= -180 / Math.PI
                                End If

                                ' The end side repeats the start rules with the end waler and
                                ' writes into nw2. In Case 1 the width sign change happens only in
                                ' the first-node path, so the second-node path offsets by the
                                ' unmodified ln.
                                If EndWalerIndex > -1 AndAlso ConnectionTypeToEndWaler > 0 Then
                                    'Get the ending waler
                                    Dim w As WaleSegment = GetEndWaler(P3.WaleSegments, True)
                                    Dim strtEndNodes = New List(Of MOD_NodeClass.NODE)
                                    'Get the starting nodes of the waler
                                    strtEndNodes = w.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, True)
                                    Dim alp As Double = FindAnglefromX(NN1, NN2)
                                    Dim alp0 As Double = FindAnglefromX(strtEndNodes(0), strtEndNodes(1))
                                    Dim ln As Double = w.Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, w.WL_Index, P3)
                                    Dim lnE As Double = Return_MyPlanWidthNoCapEffect(WSG, P3.HydraulicWalers, w.WL_Index, P3)

                                    ' Thk is read as on the start side. If that throws, it keeps the
                                    ' value set on the start side, or 0.
                                    w.ReadWallWidth(P3, MyI, MOD_ENUMS.WallTypeClasses.TimberWall, Thk)
                                    Dim ignoreEndWaleConnection As Boolean = False
                                    If Math.Round(NN2.X, 3) = Math.Round(strtEndNodes(0).X, 3) And Math.Round(NN2.Y, 3) = Math.Round(strtEndNodes(0).Y, 3) Then ignoreEndWaleConnection = True
                                    Select Case Me.ConnectionTypeToEndWaler
                                        Case 1
                                            Dim tmpEndNode As MOD_NodeClass.NODE
                                            If ignoreEndWaleConnection Then
                                                'if it is connected to the other waler the extension is ignored :)
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                If w.IsCapBeam Then
                                                    ln = -(ln - Thk) / 2
                                                Else
                                                    ln = -ln
                                                End If
                                                tmpEndNode = strtEndNodes(0).OffsetNodeObj(-ln, alp0 - Math.PI / 2, 0)
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                'Cut the starting node of the waler at the point where they intersect
                                                If Math.Abs(Math.Tan(alp) - Math.Tan(alp0)) < 0.1 Then
                                                    nw2.X = NN2.X
                                                    nw2.Y = NN2.Y
                                                Else
                                                    MOD_Math.LinesInfiniteIntersect(tmpEndNode.X, tmpEndNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw2.X, nw2.Y)
                                                End If
                                            Else
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                tmpEndNode = strtEndNodes(1).OffsetNodeObj(ln, alp0 - Math.PI / 2, 0)
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                'Cut the starting node of the waler at the point where they intersect
                                                MOD_Math.LinesInfiniteIntersect(tmpEndNode.X, tmpEndNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw2.X, nw2.Y)
                                            End If
                                        Case 2
                                            aiEnd = (alp + Math.PI + alp0) * 0.5
                                            aiEnd = alp + Math.PI / 2 - aiEnd
                                            ' This mirrors the start-side Case 2 with aiEnd = (alp
                                            ' - alp0)/2, but the shift is applied at NN2 without
                                            ' negation.
                                            If w.IsCapBeam Then
                                                lnE = lnE + (-Thk / 2)
                                            Else
                                                lnE = -lnE
                                            End If
                                            Dim offs As Double = 0.5 * lnE * Math.Tan(aiEnd)
                                            nw2 = NN2.OffSetNodeObj(offs, alp, 0)
                                        Case 3
                                            Dim tmpEndNode As MOD_NodeClass.NODE
                                            ' The width becomes the same centreline value, (ln +
                                            ' t)/2, as on the start side. The first-node path
                                            ' offsets by -ln and the second-node path by +ln.
                                            ln += -(ln - thkIfcapBeamOrg) / 2
                                            If ignoreEndWaleConnection Then
                                                'if it is connected to the other waler the extension is ignored :)
                                                Dim SameNodeOrder As Boolean = False
                                                tmpEndNode = strtEndNodes(0).OffsetNodeObj(-ln, alp0 - Math.PI / 2, 0)
                                                'Moves the Ending Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                'Cut the starting node of the waler at the point where they intersect
                                                MOD_Math.LinesInfiniteIntersect(tmpEndNode.X, tmpEndNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw2.X, nw2.Y)
                                            Else
                                                Dim SameNodeOrder As Boolean = False
                                                'Moves the Starting Waler's  ending node at the STARTING POINT of this waler. Whenever you click on the tree the plan is being redrawn
                                                tmpEndNode = strtEndNodes(1).OffsetNodeObj(ln, alp0 - Math.PI / 2, 0)
                                                If strtEndNodes(0).X = strtEndNodes(1).X Then SameNodeOrder = True
                                                'Cut the starting node of the waler at the point where they intersect
                                                MOD_Math.LinesInfiniteIntersect(tmpEndNode.X, tmpEndNode.Y, Math.Tan(alp0), SameNodeOrder, NN1.X, NN1.Y, Math.Tan(alp), nw2.X, nw2.Y)
                                            End If
                                    End Select
                                    aiEnd *= -180 / Math.PI
                                End If
                                ' The concrete beam is drawn between the trimmed nodes with
                                ' AddOnCapL and AutoC_off1, so a cap beam ignores the caller's
                                ' offset settings. ai and aiEnd are already in degrees here.
                                MOD_Draw2DPlan.DrawPlan_ConcreteBeam(g, WSG(I).SL, Xo, Yo, MyG, SCLP, SCL, nw1, nw2, BETA, AddOnCapL, AutoC_off1, ai, aiEnd, DetectPath.GRP, myConcreteBrush)
                        End Select
                    Case 2
                        ' Timber walers go through the beam routine via a temporary SteelBeam
                        ' built from the timber section's depth D and width b, with Section set to
                        ' 2.
                        Dim mytmpSectionVal As New MOD_SteelBeams.SteelBeam
                        mytmpSectionVal.D = P3.TimberWalerSections(WL_Index).D
                        mytmpSectionVal.bf = P3.TimberWalerSections(WL_Index).b
                        mytmpSectionVal.Section = 2
                        ' BETA is ByRef, so setting it to 90 here also changes the caller's
                        ' variable for later segments.
                        BETA = 90
                        brush = New SolidBrush(Drawing.Color.BurlyWood)
                        MOD_Draw2DPlan.DrawPlan_Beam(g, mytmpSectionVal, Xo, Yo, MyG, SCLP, SCL, NN1, NN2, BETA, C_Off, AutoC_off, 0, 0, DetectPath.GRP, brush, True)

                        'Joints
                        If MC_L.Count > 0 Then
                            Dim plnwdth As Double = Return_MyPlanWidth(WSG, HWSG, I, P3, True)
                            DrawMomentJoints(g, NN1, NN2, MyG, MyI, Xo, Yo, C_Off, OptDrawBlackWhite, plnwdth)
                        End If
                End Select
                ' Labels appear only above a zoom threshold. znF is reduced by a fixed factor for
                ' unit systems numbered above US_SI. Example: ScaleX 4 passes in SI, but elsewhere
                ' it becomes about 1.14 and no label is drawn.
                Dim znF As Double = MyG.ScaleX
                If P3.GeneralInfo.UnitSystem > MODprojectInfo.UnitSystemType.US_SI Then
                    znF *= 0.2857142857142857
                End If

                If znF > 1.5 Then
                    If OptShowName Then
                        Dim Alp As Double = FindAnglefromX(NN1, NN2)
                        ' The midpoint is in model units. Assigning it to an Integer rounds it to
                        ' a whole number, and the screen conversion below rounds again.
                        Dim M As Integer = 0.5 * (NN1.X + NN2.X)
                        Dim N As Integer = 0.5 * (NN1.Y + NN2.Y)
                        Dim RR As Double = Node_DistancePlan(NN1, NN2) * MyG.ScaleX
                        ' The model-to-screen conversion shifts X by Xmin and measures Y down from
                        ' Ymax, because screen Y grows downward. Example: midpoint (15, 8), Xo =
                        ' 100, Yo = 50, Xmin = 0, Ymax = 20 and ScaleX = 5 give M = 175 and N =
                        ' 110.
                        M = Xo + (M - MyG.Xmin) * MyG.ScaleX
                        N = Yo + (MyG.Ymax - N) * MyG.ScaleX
                        Dim AlpS = Alp - Math.PI
                        Dim Sstr As String = Me.Name
                        ' lg moves the label off the centreline by the scaled plan width plus 0.65
                        ' of the text height. Adding lg*sin(alp) to X and lg*cos(alp) to Y moves
                        ' it perpendicular to the segment in screen coordinates.
                        Dim lg As Double = Return_MyPlanWidth(WSG, HWSG, I, P3, True) * MyG.ScaleX + 0.65 * g.MeasureString(Sstr, MyFontLarge, 100).ToSize.Height
                        M = M + lg * Math.Sin(Alp)
                        N = N + lg * Math.Cos(Alp)
                        ' The text angle is alp minus pi, converted to degrees with its sign
                        ' flipped to match the screen rotation.
                        AlpS *= -180 / Math.PI
                        If optShowSection Then Sstr = Sstr + ": " + GetSectionDescription(WSG, HWSG, P3.TimberWalerSections, P3.GeneralInfo)
                        ' The label is drawn only if the segment spans more than 50 pixels and the
                        ' text, including any section description, is narrower than 1.5 times that
                        ' span.
                        If g.MeasureString(Sstr, MyFontLarge).Width < RR * 1.5 And RR > 50 Then
                            RotateStringCentered(g, Sstr, AlpS, M, N, MyFontLarge, True)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
            ' This flag is read outside both Try blocks, so it is evaluated even when the drawing
            ' block failed. It is handed to every connection draw call below.
            Dim optUseSteelBeamSCDraw As Boolean = DrawMyResults(MOD_ENUMS.ResultsToDraw.WL_CONN_RESULTS)
            Try
                ' Connections are matched to this wale by Tag. An empty result skips the loop.
                Dim scList = MOD_SteelConnectionInstance.SteelConnectionInstance.ReturnListForWaleTag(P3.SteelConnections, Me.Tag)
                If Name = "A_3" Then I = I
                If scList.Count > 0 Then

                    For Each scn In scList
                        ' Only connections with STRUT_TAG_TYPE 0 are drawn here, each in plan with
                        ' the same origin and graph settings as the segment.
                        If scn.STRUT_TAG_TYPE = 0 Then

                            MOD_SteelConnectionInstance.SteelConnectionDraw.DrawConnectionPlan(scn, True, g, MyG, Xo, Yo, MyN,
                                                                                               optUseSteelBeamSCDraw, P3.Frame3DisCalculated)
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try
        End Sub

    End Class
End Module
