' Models a 3D anchor in a plan and turns its inputs into 3D points: a head connection (tunnel,
' slab, wall item, bracing line, node or wale segment), free and fixed lengths, plan and
' inclination angles, and per-stage activation flags. GetStartNode resolves the head point and
' GetEndNodes builds the midpoint and end point from it. GetStartEndNodes joins the two and caches
' the result in DrawNodes, and plan drawing, reactions, elevation resets, bracing-line loads and
' FEM tag lookups all reuse it. IsActive holds one flag per stage and is kept in step with the
' stage count by the add, insert, delete and resize routines; stage queries reuse its last entry
' for later stages. The class also reads and writes XML and a delimited text format, copies
' itself, runs checks through Support_New, fills summary tables and adds cost quantities.
Imports System.Xml

Module MOD_Anchors3D

    ''' <summary>
    ''' Removes item n and then, unless UpdateSupportInModel is False, calls
    ''' Project3D.UpdateSupportsInModel(False). An index outside the list raises inside the Try and
    ''' is dropped by the empty Catch, so the model update still runs.
    ''' </summary>
    Public Sub Delete_Anchor3D(ByRef A3D As List(Of Anchor3D), ByRef n As Integer, Optional UpdateSupportInModel As Boolean = True)
        Try
            A3D.RemoveAt(n)
        Catch ex As Exception

        End Try

        If UpdateSupportInModel = True Then
            Project3D.UpdateSupportsInModel(False)
        End If
    End Sub

    ''' <summary>
    ''' One anchor: its geometry inputs, how each end is connected, its stage activation, and the
    ''' Support object that receives its analysis results.
    ''' </summary>
    Public Class Anchor3D
        Public Name As String
        ''' <summary>
        ''' Holds one of the ConnectionType_ constants below, including 5 for a slab. GetStartNode
        ''' and the Use/ConnectTo predicates branch on this value.
        ''' </summary>
        Public ConnectedAtStartType As Integer '0: Not connected, 1: Connected to start Waler, 2  Connected at Start node, 3: connected at start BracingLine, 4: Connected at start Tunnel
        ''' <summary>
        ''' These constants are the only values the code compares the two connection-type fields
        ''' against. ReadXML and FromString still map older boolean flags onto 1, 2 and 3.
        ''' </summary>
        Public Const ConnectionType_NOT_DEFINED = 0
        Public Const ConnectionType_Wale = 1
        Public Const ConnectionType_NODE = 2
        Public Const ConnectionType_BracingLine = 3
        Public Const ConnectionType_Tunnel = 4
        Public Const ConnectionType_SLAB3D = 5
        ''' <summary>
        ''' Used as a node index when the start is not a wale. For wale starts it is compared with
        ''' the wale segment's start node index to decide which end Xoff1 is measured from.
        ''' </summary>
        Public N1 As Integer   'starting node
        Public WS_Index1 As Integer 'index of waler segment 1
        Public StartWalerTag As String
        Public StartConnectionItemTag As String
        ''' <summary>
        ''' Distance along the start wale segment, measured from the end selected by N1, at which
        ''' the head sits. The plan routines add iOFF times the support spacing to it.
        ''' </summary>
        Public Xoff1 As Double

        ''' <summary>
        ''' Same role as Xoff1 for an end on a second wale; N2 selects the end it is measured from.
        ''' </summary>
        Public Xoff2 As Double
        ''' <summary>
        ''' When True, GetEndNodes and MyAngle orient the anchor perpendicular to the wale or
        ''' bracing line, turned by angleB. When False, angleB is used as an absolute plan angle.
        ''' </summary>
        Public AutoAngle As Boolean
        Public AutoGEN As Boolean
        Public N2 As Integer
        ''' <summary>
        ''' Both lengths are measured along the anchor axis. GetEndNodes puts the midpoint at Lfree
        ''' and the end at Lfree+Lfix from the head.
        ''' </summary>
        Public Lfree As Double
        Public Lfix As Double
        ''' <summary>
        ''' Inclination in degrees below the horizontal. A value of 90 is handled as vertical in
        ''' GetEndNodes and in the slab branch of DrawPlan.
        ''' </summary>
        Public angleZ As Double
        ''' <summary>
        ''' Plan angle in degrees. With AutoAngle it is added to the perpendicular direction;
        ''' without it, it is the direction itself, measured from the X axis.
        ''' </summary>
        Public angleB As Double
        ''' <summary>
        ''' Index into the project's Tieback array, which supplies diameters, colors, areas and
        ''' materials for drawing, stiffness and cost.
        ''' </summary>
        Public TB_Index As Integer
        Public WS_Index2 As Integer 'index of waler segment 2
        Public EndWalerTag As String
        Public ConnectedAtEndType As Integer '0: Not connected, 1: Connected to end Waler, 2: Connected at another End node, 3: End node connected to Bracing line
        Public UserActive As Boolean
        ''' <summary>
        ''' One activation flag per stage. The array can be shorter than the project's stage count;
        ''' GetActiveState, ReturnIsActive and similar readers reuse the last entry for any later
        ''' stage.
        ''' </summary>
        Public IsActive() As Boolean
        ''' <summary>
        ''' Receives lengths, forces per stage, capacities and check ratios. PerformStructuralChecks
        ''' fills it, and drawing, summary tables and cost read it.
        ''' </summary>
        Public MySupport As Support
        ''' <summary>
        ''' Screen-space hit region. Each plan draw rebuilds it, either through DeterminePath or in
        ''' the slab-square branch of DrawPlan.
        ''' </summary>
        Public DetectPath As New DetectionPath(0, 0, 0, 0)

        'for connected to bracing lines
        Public ConnectBracingLineTagStart As String
        ''' <summary>
        ''' For tunnel and slab starts this node is the head itself. For bracing-line starts its X
        ''' is the distance along the line. For wall-item starts only its Z is used.
        ''' </summary>
        Public X_START As New NODE(False)
        Public ConnectBracingLineTagEND As String
        ''' <summary>
        ''' For a bracing-line end, X is the distance along that line and Z its elevation.
        ''' </summary>
        Public X_END As New NODE(False)
        Public Tag As String
        ''' <summary>
        ''' Cache of the points last produced by GetStartEndNodes (head, optional midpoint, end). It
        ''' is replaced and resized on every call.
        ''' </summary>
        Public DrawNodes(2) As Node3D

        'for attached to dxf item
        Public AttachToWallItem As Boolean
        Public AttachToWallItemTag As String
        Public AttachStartPlateTag As String = "-1"

        ''' <summary>
        ''' In timeline mode SupportIsActive looks only at this value, treating anything above zero
        ''' as active.
        ''' </summary>
        Public TimeLineActiveState As Integer = 0
        Public IsPrestressed As Boolean
        Public Prestress As Double
        ''' <summary>
        ''' Direction vector for tunnel starts. GetEndNodeFromDirectionVector multiplies it by a
        ''' length, so the points land at exactly that distance only if the vector has unit length.
        ''' </summary>
        Public DIR As New Node3D

        Public TUNNELTAG As String = ""
        Public TUNNEL_LINESEGTAG As String = ""
        Public TUNNEL_CALCITEM_TAG As String = "" 'tag of calcitem used to find the tag of the door opening
        Public TUNNEL_CALCITEM_INDEX As Integer = 0

        'in version 18.45
        Public InstallTolerance As Double = 1.0
        ''' <summary>
        ''' A non-empty list colors the anchor red, or its cone red, when the intersection display
        ''' options are on. InstallTolerance, above, is a percentage of the total length that sets
        ''' the cone width in DrawPlan.
        ''' </summary>
        Public IntersectedAnchorTAGS As New List(Of String)


        ''' <summary>
        ''' UseWale1 and the predicates that follow each compare one connection-type field with one
        ''' constant. They stand in for separate boolean flags, which ReadXML and WriteToXML still
        ''' carry.
        ''' </summary>
        Public Function UseWale1() As Boolean
            If ConnectedAtStartType = ConnectionType_Wale Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function UseWale2() As Boolean
            If ConnectedAtEndType = ConnectionType_Wale Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function UseNode2() As Boolean
            If ConnectedAtEndType = ConnectionType_NODE Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function ConnectToBracingLineStart() As Boolean
            If ConnectedAtStartType = ConnectionType_BracingLine Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function ConnectToBracingLineEND() As Boolean
            If Me.ConnectedAtEndType = ConnectionType_BracingLine Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Leaves IsActive as Nothing and Name and Tag unset. ReadXML, CopyTo and ReadXMLlist rely
        ''' on this constructor and fill the fields afterwards.
        ''' </summary>
        Public Sub New()
            For Each NODE In DrawNodes
                NODE = New Node3D
            Next
        End Sub

        ''' <summary>
        ''' Starts with a single stage flag (False) and blank name and tag. When OptionSetTag is
        ''' set, it takes the next number from the project's anchor counter, which SetTag advances
        ''' through ByRef.
        ''' </summary>
        Sub New(ByVal OptionSetTag As Boolean, ByRef P3 As Project3D_Deep)
            ReDim IsActive(0)
            Name = " "
            Tag = " "
            If OptionSetTag = True Then
                Me.SetTag(P3.CounterNextAnchor3D)
            End If

            For Each NODE In DrawNodes
                NODE = New Node3D
            Next
        End Sub
        ''' <summary>
        ''' Like the project overload, except that IsActive stays Nothing and the tag number comes
        ''' from the caller's own counter.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean, ByRef nextTag As Integer)

            Name = " "
            Tag = " "
            If OptionSetTag = True Then
                Me.SetTag(nextTag)
            End If

            For Each NODE In DrawNodes
                NODE = New Node3D
            Next
        End Sub
        ''' <summary>
        ''' Resizes IsActive to nSTMAX and copies the last existing flag into every new slot.
        ''' Example: flags {F,T} with nSTMAX 3 become {F,T,T,T}. A smaller nSTMAX truncates the
        ''' array. If the array was Nothing, all new flags stay False.
        ''' </summary>
        Public Sub AddStage(ByRef nSTMAX As Integer)
            Dim nst As Integer = -1

            If Not Me.IsActive Is Nothing Then
                nst = Me.IsActive.GetUpperBound(0)
            End If
            ' ReDim Preserve keeps the old flags, and the loop below then fills only the slots
            ' past the old upper bound.
            ReDim Preserve Me.IsActive(nSTMAX)

            If nst >= 0 Then
                For i = (nst + 1) To nSTMAX
                    Me.IsActive(i) = Me.IsActive(nst)
                Next
            End If

        End Sub
        ''' <summary>
        ''' Applies AddStage to every anchor; a Nothing list is ignored.
        ''' </summary>
        Public Shared Sub AddStage(ByRef nSTMAX As Integer, ByRef L As List(Of Anchor3D))
            If L Is Nothing = False Then
                For Each A3D In L
                    A3D.AddStage(nSTMAX)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Removes stage MyN through Array_RemoveItem. A single-flag array, or an index outside 0
        ''' to the upper bound, is left unchanged.
        ''' </summary>
        Public Sub DeleteStage(ByRef MyN As Integer)
            Dim MyUpperST As Integer = Me.IsActive.GetUpperBound(0)
            If MyUpperST = 0 Then Return
            If MyN < 0 Or MyN > MyUpperST Then Return

            Array_RemoveItem(Me.IsActive, MyN)

        End Sub
        ''' <summary>
        ''' Applies DeleteStage(MyN) to every anchor; a Nothing list is ignored.
        ''' </summary>
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef L As List(Of Anchor3D))

            If L Is Nothing = False Then
                For Each A3D In L
                    A3D.DeleteStage(MyN)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Applies InsertStage to every anchor; a Nothing list is ignored.
        ''' </summary>
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer, ByRef L As List(Of Anchor3D))

            If L Is Nothing = False Then
                For Each A3D In L
                    A3D.InsertStage(MyN, nSTMAX)
                Next
            End If
        End Sub
        ''' <summary>
        ''' First pads IsActive up to nSTMAX by repeating its last flag. Then it inserts a copy of
        ''' the flag at MyN at position MyN, so the new stage starts in the same state as the stage
        ''' it is inserted before.
        ''' </summary>
        Public Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer)
            Dim MyUpperST As Integer = Me.IsActive.GetUpperBound(0)
            If MyUpperST < nSTMAX Then
                For i = MyUpperST + 1 To nSTMAX
                    Me.AddStage(nSTMAX)
                Next
            End If

            Array_InsertPoint(Me.IsActive, Me.IsActive(MyN), MyN)


        End Sub
        ''' <summary>
        ''' Replaces IsActive with nST+1 flags, all False; old values are discarded.
        ''' </summary>
        Public Sub Resize(nST As Integer)
            ReDim Me.IsActive(nST)
        End Sub
        ''' <summary>
        ''' Resizes MySupport's stage and result arrays to nST. MySupport must already be set.
        ''' </summary>
        Public Sub ResetResults(nST As Integer, ByRef P3 As Project3D_Deep)
            Redim_Support_Nstages(Me.MySupport, nST, 0)

            REDIM_Support_Results(nST, Me.MySupport, False, P3.Slabs, P3.GeneralInfo)
        End Sub
        ''' <summary>
        ''' Tag is the prefix followed by the counter value, and the counter then increases by one.
        ''' Example: counter 7 gives "ANCH3DD_7" and leaves the counter at 8, so the next anchor
        ''' gets a different number.
        ''' </summary>
        Public Sub SetTag(ByRef NextTag As Integer)
            Me.Tag = "ANCH3DD_" & NextTag
            NextTag = NextTag + 1
        End Sub

        ''' <summary>
        ''' A Nothing array counts as active in every stage. Otherwise stages past the last entry
        ''' reuse it: with flags {F,T}, stage 5 reads index 1 and returns True.
        ''' </summary>
        Public Function GetActiveState(ByRef MyN As Integer) As Boolean

            If Me.IsActive Is Nothing Then
                Return True
            End If

            Dim MYNACT As Integer = Me.IsActive.GetUpperBound(0)
            MYNACT = Math.Min(MyN, MYNACT)

            Return Me.IsActive(MYNACT)
        End Function
        ''' <summary>
        ''' Scans stages 0 to nMAX through GetActiveState. Returns -1 when none is active.
        ''' </summary>
        Public Function GetFirstActiveStage(ByRef nMAX As Integer) As Integer

            For i = 0 To nMAX
                If Me.GetActiveState(i) = True Then
                    Return i

                End If
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Finds the first stage after activation in which the anchor is off again. Flags {F,T,T,F}
        ''' give 3. Returns -1 if the anchor is never active, or never switched off, within nMAX.
        ''' </summary>
        Public Function GetFirstDeactivatedStage(ByRef nMAX As Integer) As Integer

            Dim ist As Integer = Me.GetFirstActiveStage(nMAX)
            If ist < 0 Then Return -1
            For i = (ist) To nMAX
                If Me.GetActiveState(i) = False Then
                    Return i

                End If
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Extends IsActive to cover the larger of the two stages, repeating the old last flag,
        ''' then sets stages iST1 to iST2 to True. A Nothing array or a negative index raises inside
        ''' the Try blocks and is dropped by the empty Catch. If iST1 is greater than iST2, no flag
        ''' changes.
        ''' </summary>
        Public Sub SetActive(ByRef iST1 As Integer, ByRef iST2 As Integer)
            Try
                Dim MYNACT As Integer = Me.IsActive.GetUpperBound(0)

                If MYNACT < Math.Max(iST1, iST2) Then
                    Dim nst = Math.Max(iST1, iST2)
                    ReDim Preserve Me.IsActive(nst)
                    If MYNACT >= 0 Then
                        For Iact = MYNACT To nst
                            Me.IsActive(Iact) = Me.IsActive(MYNACT)
                        Next
                    End If
                End If
            Catch ex As Exception

            End Try

            ' The extension above guarantees that every index up to the larger stage exists before
            ' the flags are written.
            Try
                For iREMOVE = iST1 To iST2
                    Me.IsActive(iREMOVE) = True
                Next
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Mirror of SetActive: it extends the array the same way, then sets stages iST1 to iST2 to
        ''' False. Errors are dropped in the same way.
        ''' </summary>
        Public Sub SetInActive(ByRef iST1 As Integer, ByRef iST2 As Integer)

            Try
                Dim MYNACT As Integer = Me.IsActive.GetUpperBound(0)

                If MYNACT < Math.Max(iST1, iST2) Then
                    Dim nst = Math.Max(iST1, iST2)
                    ReDim Preserve Me.IsActive(nst)
                    If MYNACT >= 0 Then
                        For Iact = MYNACT To nst
                            Me.IsActive(Iact) = Me.IsActive(MYNACT)
                        Next
                    End If
                End If
            Catch ex As Exception

            End Try

            Try
                For iREMOVE = iST1 To iST2
                    Me.IsActive(iREMOVE) = False
                Next
            Catch ex As Exception

            End Try


        End Sub
        ''' <summary>
        ''' Resizes to nST and keeps existing flags. New slots are False, unlike RecheckStages and
        ''' AddStage, which copy the last flag.
        ''' </summary>
        Public Sub ResetStages(ByRef nST As Integer)
            ReDim Preserve Me.IsActive(nST)
        End Sub
        ''' <summary>
        ''' Only grows the array: when nST is past the upper bound, the new stages copy the last
        ''' flag. A smaller nST leaves the array as it is.
        ''' </summary>
        Public Sub RecheckStages(ByRef nST As Integer)
            Dim nUP As Integer = Me.IsActive.GetUpperBound(0)
            If nST > nUP Then
                ReDim Preserve Me.IsActive(nST)
                For i = nUP + 1 To nST
                    Me.IsActive(i) = Me.IsActive(nUP)
                Next
            End If

        End Sub
        ''' <summary>
        ''' This helper and the three after it write the same tunnel-related value onto every anchor
        ''' in the list. The list must not be Nothing.
        ''' </summary>
        Public Shared Sub SetTunnelTagsToList(ByRef v As List(Of Anchor3D), ByRef TUNNL_TAG As String)

            For Each ANCH In v
                ANCH.TUNNELTAG = TUNNL_TAG
            Next
        End Sub
        Public Shared Sub SetTunnelCaclItemTagsToList(ByRef v As List(Of Anchor3D), ByRef TUNNL_CALCTAG As String)

            For Each ANCH In v
                ANCH.TUNNEL_CALCITEM_TAG = TUNNL_CALCTAG
            Next
        End Sub
        Public Shared Sub SetTunnelLineSegTagsToList(ByRef v As List(Of Anchor3D), ByRef TUNNL_LINESEGTAG As String)

            For Each ANCH In v
                ANCH.TUNNEL_LINESEGTAG = TUNNL_LINESEGTAG
            Next
        End Sub
        Public Shared Sub SetTunnelCalcItemIndexToList(ByRef v As List(Of Anchor3D), ByRef TUNNL_CALCITMINDX As Integer)

            For Each ANCH In v
                ANCH.TUNNEL_CALCITEM_INDEX = TUNNL_CALCITMINDX
            Next
        End Sub
        ''' <summary>
        ''' Plan drawing from two given nodes. The head is moved from NN1 toward NN2 by Xoff1 plus
        ''' iOFF spacings. The anchor then runs perpendicular to NN1-NN2, turned by angleB, with its
        ''' lengths shortened by the cosine of the inclination.
        ''' </summary>
        Public Sub DrawPlan_Single(ByRef g As Graphics,
                            ByRef MyTB() As Tieback,
                            ByRef DS() As DesignSection, ByRef NN1 As NODE, ByRef NN2 As NODE,
                            ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting,
                            MyI As ProjectInformation, ByRef P3 As Project3D_Deep)


            Dim iWP As Integer
            Dim iDS As Integer
            Dim iSP As Integer
            Dim Angle As Double

            Dim x1, x2, x3 As Integer
            Dim y1, y2, y3 As Integer

            Dim PNTS() As Point

            Dim myPen As New Pen(Color.DimGray)
            Dim mybrush As New SolidBrush(Color.Black)

            ' Screen X is Xo + (x - XMIN) * sdx * scale. With ReverseX the reference becomes Xmax
            ' and sdx becomes -1, so world Xmax maps to Xo and larger X moves toward smaller
            ' screen X; Y works the same way.
            Dim SCLx As Double = MyG.ScaleX
            Dim SCLy As Double = MyG.ScaleY

            Dim XMIN As Double
            Dim YMIN As Double
            Dim sdx As Integer
            Dim sdy As Integer
            Dim s As Double

            Dim MyX(2) As Double
            Dim MyY(2) As Double

            'First find Xmin and Ymin
            If MyG.ReverseX = False Then
                sdx = 1
                XMIN = MyG.Xmin
            Else
                sdx = -1
                XMIN = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                sdy = 1
                YMIN = MyG.Ymin
            Else
                sdy = -1
                YMIN = MyG.Ymax
            End If

            MyX(0) = NN1.X
            MyY(0) = NN1.Y


            ' This angle points along the wale from the head node toward NN2. It is the direction
            ' in which the offset below is applied.
            Angle = FindAnglefromX(NN2.X, NN2.Y, MyX(0), MyY(0))
            iDS = WS(WS_Index1).SP_Index
            iWP = P3.WaleSegments(WS_Index1).WP_Index
            ' The design section used is the one of the wall perimeter that owns the wale segment;
            ' it replaces the value read from SP_Index just above.
            iDS = P3.WallPerimeters(iWP).DS_Index


            iSP = P3.WaleSegments(WS_Index1).SP_Index
            ' Only a Type 0 support in that design section supplies the spacing S. Otherwise iOFF
            ' has no effect and the offset is Xoff1 alone.
            If iSP >= 0 AndAlso DS(iDS).Supports(iSP).Type = 0 Then
                s = DS(iDS).Supports(iSP).S
            Else
                s = 0
            End If

            ' Offset example: Xoff1 2, iOFF 1 and S 3 move the head 5 units along the wale.
            MyX(0) += (Me.Xoff1 + iOFF * s) * Math.Cos(Angle)
            MyY(0) += (Me.Xoff1 + iOFF * s) * Math.Sin(Angle)


            Angle = FindAnglefromX(NN2.X, NN2.Y, NN1.X, NN1.Y)
            Angle += pi / 2                    'rotate vertical to the object
            Angle += Me.angleB * pi / 180    'add Beta angle

            iSP = P3.WaleSegments(WS_Index1).SP_Index
            iWP = P3.WaleSegments(WS_Index1).WP_Index
            iDS = P3.WallPerimeters(iWP).DS_Index
            ' The inclination comes from the Type 0 support when present, otherwise from angleZ.
            ' Its cosine projects the lengths onto plan: at 30 degrees with Lfree 10, the midpoint
            ' lies about 8.66 from the head.
            If iSP >= 0 AndAlso DS(iDS).Supports(iSP).Type = 0 Then
                s = DS(iDS).Supports(iSP).Angle
            Else
                s = Me.angleZ
            End If

            MyX(1) = MyX(0) + Math.Cos(s * pi / 180) * Me.Lfree * Math.Cos(Angle)
            MyY(1) = MyY(0) + Math.Cos(s * pi / 180) * Me.Lfree * Math.Sin(Angle)

            MyX(2) = MyX(0) + Math.Cos(s * pi / 180) * (Me.Lfree + Me.Lfix) * Math.Cos(Angle)
            MyY(2) = MyY(0) + Math.Cos(s * pi / 180) * (Me.Lfree + Me.Lfix) * Math.Sin(Angle)

            ' Conversion to screen pixels; assigning to Integer rounds to the nearest pixel.
            x1 = Xo + ((MyX(0) - XMIN) * sdx * SCLx)
            y1 = Yo + ((MyY(0) - YMIN) * sdy * SCLy)
            x2 = Xo + ((MyX(1) - XMIN) * sdx * SCLx)
            y2 = Yo + ((MyY(1) - YMIN) * sdy * SCLy)
            x3 = Xo + ((MyX(2) - XMIN) * sdx * SCLx)
            y3 = Yo + ((MyY(2) - YMIN) * sdy * SCLy)

            myPen.DashStyle = Drawing2D.DashStyle.Solid

            myPen.Color = Color.Black
            Dim INDX As Integer = Me.TB_Index ' TB_Index

            ' The fixed part is drawn only when the far end is not on a wale. A black line goes
            ' down first, then the fixed color on top.
            If Me.UseWale2 = False Then
                If MyI.UnitSystem = 1 Then
                    myPen.Width = Math.Min(MyTB(INDX).Dfix * SCLx / 12, 1)
                Else
                    myPen.Width = Math.Min(1, MyTB(INDX).Dfix * SCLx * MyI.ConvDX)
                End If

                g.DrawLine(myPen, x3, y3, x2, y2)
                myPen.Color = MyTB(INDX).FixColor
                ' The first width is at most 1 here because of Math.Min, so Math.Max(width - 2, 6)
                ' always gives 6 and the colored line covers the black one.
                myPen.Width = Math.Max(myPen.Width - 2, 6)

                g.DrawLine(myPen, x3, y3, x2, y2)
            End If
            ' The strand runs from the end back to the head at width 2 and is drawn last, over the
            ' fixed part.
            myPen.Width = 2
            myPen.Color = MyTB(INDX).StrandColor

            g.DrawLine(myPen, x3, y3, x1, y1)


            ' Rebuilds the hit region from the same screen points, so selection matches what was
            ' drawn.
            Me.DeterminePath(x1, y1, x2, y2, x3, y3, MyTB(Me.TB_Index), MyI, MyG.ScaleX)

        End Sub
        ''' <summary>
        ''' Forwards to DrawPlan with the project's own lists and zero offset. MyStage serves both
        ''' as the drawing stage and as the result stage MyN.
        ''' </summary>
        Public Sub DrawPlanQuick(ByRef g As Graphics,
                            ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef P3 As Project3D_Deep, ByRef MyDrawResults() As Boolean)


            Me.DrawPlan(g, P3.Tiebacks, P3.DesignSections, P3.NODES, 0, P3.WaleSegments, MyStage, Xo, Yo, MyG,
                      P3.GeneralInfo, MyStage, MyDrawResults, P3.WallPerimeters, P3)

        End Sub
        ''' <summary>
        ''' Main plan drawing. SetDrawPlanXY obtains head, midpoint and end through
        ''' GetStartEndNodes, which also refreshes DrawNodes. A vertical slab anchor is then drawn
        ''' as a filled square, and every other anchor as fixed and strand lines with an optional
        ''' tolerance cone. Ratio text is drawn last, when the scale allows it.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics,
                           ByRef MyTB() As Tieback,
                           ByRef DS() As DesignSection, ByRef NN As List(Of NODE),
                           ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting,
                            MyI As ProjectInformation, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)


            Dim iWP As Integer
            Dim iDS As Integer
            Dim iSP As Integer
            Dim Angle As Double

            Dim x1, x2, x3 As Integer
            Dim y1, y2, y3 As Integer

            Dim myPen As New Pen(Color.DimGray)
            Dim mybrush As New SolidBrush(Color.Black)

            Dim SCLx As Double = MyG.ScaleX
            Dim SCLy As Double = MyG.ScaleY

            Dim XMIN As Double
            Dim YMIN As Double
            Dim sdx As Integer
            Dim sdy As Integer
            Dim s As Double

            'First find Xmin and Ymin
            If MyG.ReverseX = False Then
                sdx = 1
                XMIN = MyG.Xmin
            Else
                sdx = -1
                XMIN = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                sdy = 1
                YMIN = MyG.Ymin
            Else
                sdy = -1
                YMIN = MyG.Ymax
            End If

            Dim THETArad As Double
            Dim MyX(2) As Double
            Dim MyY(2) As Double
            ' SetDrawPlanXY leaves THETArad unassigned, so the stress text below receives 0 for
            ' its angle.
            SetDrawPlanXY(MyX, MyY, NN, WS, DS, iOFF, THETArad, WP, P3)

            ' A working copy of the start type is used so that an inclined slab anchor can be
            ' drawn as a line without changing the stored type.
            Dim MyTempConnectionType As Integer = Me.ConnectedAtStartType
            'Include for inclined surfaces with no stratic bearing 08022022
            If MyTempConnectionType = Anchor3D.ConnectionType_SLAB3D Then

                ' Only an angleZ that rounds to 90.000 keeps the square; 89.9995 rounds to 90.000
                ' and also counts.
                If Not Math.Round(Me.angleZ, 3) = 90 Then
                    MyTempConnectionType = Anchor3D.ConnectionType_NOT_DEFINED

                End If
            End If

            If MyTempConnectionType = Anchor3D.ConnectionType_SLAB3D Then
                ' The square's side is the fixed diameter at screen scale, at least 2 pixels.
                ' Subtracting D/2 centers the square on the head.
                Dim D As Integer = Math.Max(MyTB(Me.TB_Index).Dfix * SCLx * MyI.ConvDX, 2)
                x1 = Xo + ((MyX(0) - XMIN) * sdx * SCLx) - D / 2
                y1 = Yo + ((MyY(0) - YMIN) * sdy * SCLy) - D / 2

                Dim MyPath As New Drawing2D.GraphicsPath
                Dim SquareRECT As New Rectangle()
                With SquareRECT
                    .X = x1
                    .Y = y1
                    .Width = D
                    .Height = D
                End With
                MyPath.AddRectangle(SquareRECT)

                ' The fill color is the geotechnical result color, overridden with red when
                ' intersections are shown and this anchor has any.
                myPen.Color = Me.ReturnGEOcolor(MyN, MyTB(Me.TB_Index), MyDrawResults, P3.Frame3DisCalculated)

                If ProjectPlanDraw.ShowIntersectingAnchors Then
                    If Me.IntersectedAnchorTAGS.Count > 0 Then
                        myPen.Color = Color.Red
                    End If
                End If

                Dim brush As New SolidBrush(myPen.Color)
                g.FillPath(brush, MyPath)

                g.DrawPath(Pens.Black, MyPath)

                If Me.DetectPath Is Nothing Then
                    Me.DetectPath = New DetectionPath(0, 0, 0, 0)
                End If

                ' The hit region becomes the square itself, so a click anywhere inside it selects
                ' the anchor.
                Me.DetectPath.GRP = New Drawing2D.GraphicsPath()
                Me.DetectPath.GRP.AddPath(MyPath, True)

            Else
                ' Line branch: all three points go to screen coordinates with the same axis
                ' mapping as above.
                x1 = Xo + ((MyX(0) - XMIN) * sdx * SCLx)
                y1 = Yo + ((MyY(0) - YMIN) * sdy * SCLy)
                x2 = Xo + ((MyX(1) - XMIN) * sdx * SCLx)
                y2 = Yo + ((MyY(1) - YMIN) * sdy * SCLy)
                x3 = Xo + ((MyX(2) - XMIN) * sdx * SCLx)
                y3 = Yo + ((MyY(2) - YMIN) * sdy * SCLy)


                ' Cone half-width at the end is InstallTolerance percent of the total length plus
                ' half the fixed diameter. Example: Lfree 8, Lfix 12 and tolerance 1 give 0.2,
                ' plus 0.075 when Dfix times ConvDX is 0.15. A result of zero or less draws no
                ' cone.
                If ProjectPlanDraw.ShowIntersectingAnchorCones Then
                    Dim D As Double = (Lfree + Lfix) * Me.InstallTolerance / 100
                    If D > 0 Then
                        'account for Phi
                        D = D + 0.5 * P3.Tiebacks(Me.TB_Index).Dfix * P3.GeneralInfo.ConvDX
                        ' The cone's base is perpendicular to the head-to-end plan line and
                        ' centered on the end point; the triangle closes back to the head.
                        Dim a As Double = FindAnglefromX(MyX(2), MyY(2), MyX(0), MyY(0))
                        a = a + pi / 2
                        Dim x13 As Integer = Xo + ((MyX(2) + D * Math.Cos(a) - XMIN) * sdx * SCLx)
                        Dim y13 As Integer = Yo + ((MyY(2) + D * Math.Sin(a) - YMIN) * sdy * SCLy)
                        Dim x23 As Integer = Xo + ((MyX(2) - D * Math.Cos(a) - XMIN) * sdx * SCLx)
                        Dim y23 As Integer = Yo + ((MyY(2) - D * Math.Sin(a) - YMIN) * sdy * SCLy)

                        Dim CONEPATH As New Drawing2D.GraphicsPath
                        CONEPATH.AddLine(x1, y1, x13, y13)
                        CONEPATH.AddLine(x13, y13, x23, y23)
                        CONEPATH.AddLine(x23, y23, x1, y1)
                        CONEPATH.CloseFigure()

                        ' Alpha 100 keeps the cone translucent, red when intersections are
                        ' recorded and green otherwise.
                        If Me.IntersectedAnchorTAGS.Count > 0 Then
                            Dim br1 As New SolidBrush(Color.FromArgb(100, Color.Red))
                            g.FillPath(br1, CONEPATH)
                        Else
                            Dim br1 As New SolidBrush(Color.FromArgb(100, Color.Green))
                            g.FillPath(br1, CONEPATH)
                        End If


                    End If

                End If

                myPen.DashStyle = Drawing2D.DashStyle.Solid

                myPen.Color = Color.Black
                Dim INDX As Integer = Me.TB_Index ' TB_Index

                ' Unlike DrawPlan_Single, the black line here is at least 1 pixel wide and grows
                ' with the fixed diameter at scale. The colored line on top uses Math.Max(width -
                ' 2, 6), so it is wider than 6 only when the first width exceeds 8.
                If Me.UseWale2 = False Then
                    If MyI.UnitSystem = 1 Then
                        myPen.Width = Math.Max(MyTB(INDX).Dfix * SCLx / 12, 1)
                    Else
                        myPen.Width = Math.Max(1, MyTB(INDX).Dfix * SCLx * MyI.ConvDX)
                    End If

                    g.DrawLine(myPen, x3, y3, x2, y2)


                    ' The color comes from ReturnGEOcolor and turns red for recorded intersections
                    ' when that display is on.
                    myPen.Color = ReturnGEOcolor(MyN, MyTB(INDX), MyDrawResults, P3.Frame3DisCalculated)

                    If ProjectPlanDraw.ShowIntersectingAnchors Then
                        If Me.IntersectedAnchorTAGS.Count > 0 Then
                            myPen.Color = Color.Red
                        End If
                    End If

                    myPen.Width = Math.Max(myPen.Width - 2, 6)
                    g.DrawLine(myPen, x3, y3, x2, y2)

                End If
                myPen.Width = 2
                ' The strand color can switch to the stress color when results are shown.
                myPen.Color = ReturnSTRcolor(MyN, MyTB(INDX), MyDrawResults, P3.Frame3DisCalculated)
                g.DrawLine(myPen, x3, y3, x1, y1)


                ' Rebuilds the hit region to match the line drawing.
                Me.DeterminePath(x1, y1, x2, y2, x3, y3, MyTB(Me.TB_Index), MyI, MyG.ScaleX)

            End If

            ' Ratio text is drawn only when the minimum font (3, or 10 in unit system 1) times
            ' ScaleX reaches 30. For example, ScaleX 10 passes in unit system 0, but ScaleX 9 does
            ' not.
            Dim MINIMUMFONT As Double = 3


            If MyI.UnitSystem = 1 Then MINIMUMFONT = 10
            If MINIMUMFONT * MyG.ScaleX >= 30 Then  'don't bother drawing string if font is too small
                DrawStressCheck(g, MyN, THETArad, x3, y3, MyDrawResults, P3.Frame3DisCalculated)
            End If

        End Sub
        ''' <summary>
        ''' Copies the points from GetStartEndNodes, with all nodes requested (head, midpoint, end),
        ''' into xd and yd. An empty result leaves both arrays untouched; the arrays must hold at
        ''' least three entries.
        ''' </summary>
        Public Sub SetDrawPlanXY(ByRef xd() As Double,
                              ByRef yd() As Double,
                              ByRef NN As List(Of NODE),
                              ByRef WS As List(Of WaleSegment), ByRef DS() As DesignSection, ByRef iOFF As Integer, ByRef THETArad As Double, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)


            Dim N As Integer
            ' The last argument True asks for all three nodes, so index 1 is the midpoint.
            Dim MyNodes2 As List(Of NODE) = GetStartEndNodes(DS, NN, iOFF, WS, WP, True, P3)

            For N = 0 To MyNodes2.Count - 1
                xd(N) = MyNodes2(N).X
                yd(N) = MyNodes2(N).Y
            Next

        End Sub

        ''' <summary>
        ''' Computes the head from the raw node list: node N1 for non-wale starts. Otherwise it uses
        ''' the wale end that matches N1, at the wale's Z, moved Xoff1 plus iOFF spacings toward the
        ''' segment's other end.
        ''' </summary>
        Function SetStartNode(ByRef NN As List(Of NODE),
                              ByRef WLS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef DS() As DesignSection, ByRef iOFF As Integer, ByRef P3 As Project3D_Deep) As NODE

            Dim START As New NODE(False)

            ' Any start type other than wale, including bracing lines and tunnels, uses N1
            ' directly here.
            If Me.UseWale1 = False Then  'use the same as the first support
                START.X = NN(Me.N1).X
                START.Y = NN(Me.N1).Y
                START.Z = NN(Me.N1).Z
                Return START
            End If

            'select first NODE based on the highest elevation of any segment point

            Dim index As Integer = WLS(WS_Index1).GetStartNodeIndex(WP) 'index of starting point
            Dim indexEnd As Integer = WLS(WS_Index1).GetEndNodeIndex(WP)
            Dim iWalerNode As Integer  'index of waler main point
            Dim iOtherNode As Integer  'index of the waler's other end
            ' If N1 matches neither end index, the segment's end node is treated as the reference
            ' end.
            If Me.N1 = index Then
                iWalerNode = index
                iOtherNode = indexEnd
            Else
                iWalerNode = indexEnd
                iOtherNode = index
            End If


            START.X = NN(iWalerNode).X
            START.Y = NN(iWalerNode).Y
            ' Elevation comes from the wale segment, not from the node.
            START.Z = WLS(WS_Index1).Z    'My SupportPlanItem with primary point N1 THE z elevation of the waler segment



            Dim Angle As Double = FindAnglefromX(NN(iOtherNode).X, NN(iOtherNode).Y, START.X, START.Y)
            Dim iDS As Integer = WLS(WS_Index1).SP_Index
            Dim iWP As Integer = P3.WaleSegments(WS_Index1).WP_Index
            iDS = P3.WallPerimeters(iWP).DS_Index


            Dim iSP As Integer = P3.WaleSegments(WS_Index1).SP_Index
            Dim s As Double
            If iSP >= 0 AndAlso DS(iDS).Supports(iSP).Type = 0 Then
                s = DS(iDS).Supports(iSP).S
            Else
                s = 0
            End If

            ' The offset is applied along the plan angle toward the other end, with the spacing
            ' taken only from a Type 0 support.
            START.X += (Me.Xoff1 + iOFF * s) * Math.Cos(Angle)
            START.Y += (Me.Xoff1 + iOFF * s) * Math.Sin(Angle)


            Return START
        End Function
        ''' <summary>
        ''' Draws a provisional anchor from the computed head to the world point (x2, y2). The
        ''' midpoint sits at 0.67 of the way, so the fixed part spans the last third. No hit region
        ''' is built.
        ''' </summary>
        Public Sub DrawPlan_TEMP(ByRef g As Graphics,
                            ByRef MyTB() As Tieback,
                            ByRef DS() As DesignSection, ByRef NN As List(Of NODE),
                            ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting,
                             MyI As ProjectInformation, ByRef x2 As Double, ByRef y2 As Double, ByRef P3 As Project3D_Deep)


            Dim iWP As Integer
            Dim iDS As Integer
            Dim iSP As Integer
            Dim Angle As Double

            Dim x1, x3 As Integer
            Dim y1, y3 As Integer

            Dim PNTS() As Point

            Dim myPen As New Pen(Color.DimGray)
            Dim mybrush As New SolidBrush(Color.Black)

            Dim SCLx As Double = MyG.ScaleX
            Dim SCLy As Double = MyG.ScaleY

            Dim XMIN As Double
            Dim YMIN As Double
            Dim sdx As Integer
            Dim sdy As Integer
            Dim s As Double

            Dim MyX(2) As Double
            Dim MyY(2) As Double

            'First find Xmin and Ymin
            If MyG.ReverseX = False Then
                sdx = 1
                XMIN = MyG.Xmin
            Else
                sdx = -1
                XMIN = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                sdy = 1
                YMIN = MyG.Ymin
            Else
                sdy = -1
                YMIN = MyG.Ymax
            End If

            Dim Ang As Double

            ' GetStartNode writes its plan angle into Ang, which is not used afterwards.
            Dim MyStart As NODE = GetStartNode(NN, WS, P3.WallPerimeters, Ang, DS, iOFF, P3)

            MyX(0) = MyStart.X
            MyY(0) = MyStart.Y

            MyX(2) = x2
            MyY(2) = y2
            ' Example: a head at (0,0) and a target at (9,0) put the midpoint at (6.03,0).
            MyX(1) = MyX(0) + (x2 - MyX(0)) * 0.67
            MyY(1) = MyY(0) + (y2 - MyY(0)) * 0.67


            x1 = Xo + ((MyX(0) - XMIN) * sdx * SCLx)
            y1 = Yo + ((MyY(0) - YMIN) * sdy * SCLy)
            Dim x2B As Integer = Xo + ((MyX(1) - XMIN) * sdx * SCLx)
            Dim Y2B As Integer = Yo + ((MyY(1) - YMIN) * sdy * SCLy)

            x3 = Xo + ((MyX(2) - XMIN) * sdx * SCLx)
            y3 = Yo + ((MyY(2) - YMIN) * sdy * SCLy)

            myPen.DashStyle = Drawing2D.DashStyle.Solid

            myPen.Color = Color.Black
            Dim INDX As Integer = Me.TB_Index ' TB_Index

            ' Imperial width uses Dfix*scale/12 and metric width uses Dfix*scale/100, each capped
            ' at 1 pixel before the 6-pixel colored line.
            If Me.UseWale2 = False Then
                If MyI.UnitSystem = 1 Then
                    myPen.Width = Math.Min(MyTB(INDX).Dfix * SCLx / 12, 1)
                Else
                    myPen.Width = Math.Min(1, MyTB(INDX).Dfix * SCLx / 100)
                End If

                g.DrawLine(myPen, x3, y3, x2B, Y2B)
                myPen.Color = MyTB(INDX).FixColor
                myPen.Width = Math.Max(myPen.Width - 2, 6)

                g.DrawLine(myPen, x3, y3, x2B, Y2B)
            End If
            myPen.Width = 2
            myPen.Color = MyTB(INDX).StrandColor

            g.DrawLine(myPen, x3, y3, x1, y1)


        End Sub
        ''' <summary>
        ''' Builds the hit region from two widened segments: head to midpoint, widened by the strand
        ''' diameter, and midpoint to end, widened by the fixed diameter. Each width is half the
        ''' diameter at scale, with a minimum of 2 pixels. Segments of zero length are skipped.
        ''' </summary>
        Public Sub DeterminePath(ByRef MyX1 As Integer, ByRef MyY1 As Integer, ByRef MyX2 As Integer, ByRef MyY2 As Integer, ByRef MyX3 As Integer, ByRef MyY3 As Integer, ByRef MyTB As Tieback, ByRef MyI As ProjectInformation, ByRef SCLx As Double)
            Dim pnts(7) As DevExpress.Utils.Drawing.Helpers.NativeMethods.POINT
            Dim D1, D2 As Double

            If Me.DetectPath Is Nothing Then
                Me.DetectPath = New DetectionPath(0, 0, 0, 0)
            End If

            'first line of path is the head of tieback
            D2 = 2
            ' Example: Dfix times ConvDX 0.2 at scale 50 gives a width of 5 pixels, while a tiny
            ' diameter still gives 2.
            D2 = Math.Max(D2, MyTB.Dfix * MyI.ConvDX * SCLx / 2)
            D1 = 2
            D1 = Math.Max(D1, MyTB.Dstrand * MyI.ConvDX * SCLx / 2)

            Me.DetectPath.GRP.Reset()

            Dim GRP1 As New System.Drawing.Drawing2D.GraphicsPath()

            Dim bpath1 As Boolean
            ' Widen turns the line into its outline at the given pen width, so hit tests match a
            ' band and not a thin line.
            If MyX1 <> MyX2 Or MyY1 <> MyY2 Then

                GRP1.AddLine(MyX1, MyY1, MyX2, MyY2)
                GRP1.Widen(New Pen(Color.Black, D1))
                Me.DetectPath.GRP.AddPath(GRP1, False)

                bpath1 = True

            End If


            ' bpath1 ends up True only when the first segment was added and the second was not.
            If MyX2 <> MyX3 Or MyY2 <> MyY3 Then

                Dim GRP2 As New System.Drawing.Drawing2D.GraphicsPath()

                GRP2.AddLine(MyX2, MyY2, MyX3, MyY3)
                GRP2.Widen(New Pen(Color.Black, D2))
                Me.DetectPath.GRP.AddPath(GRP2, True)

                bpath1 = False

            End If

            ' A 2x2 pixel square at the head is added unless only the first segment exists. GRP1
            ' is appended again with the square, so a first segment already in the region is added
            ' a second time.
            If bpath1 = False Then
                GRP1.AddRectangle(New Rectangle With {
                    .X = MyX1 - 1,
                    .Y = MyY1 - 1,
                    .Width = 2,
                    .Height = 2
                })
                Me.DetectPath.GRP.AddPath(GRP1, False)

            End If

        End Sub
        ''' <summary>
        ''' Distance of the attachment point from the wale segment's start node: Xoff when the
        ''' anchor's node is the start node, otherwise the segment length minus Xoff. Example: a 10
        ''' m segment with Xoff1 3 measured from the other end gives 7. OptStartPT True uses N1 and
        ''' Xoff1, False uses N2 and Xoff2. Any other case returns 0.
        ''' </summary>
        Public Function DistanceFromStartWaleNode(ByRef W As WaleSegment, OptStartPT As Boolean, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByRef OptConsiderWalerExtensions As Boolean) As Double

            Dim L As Double = W.ReturnLength(NN, NV, WP, WLS, False)
            Dim D As Double

            ' Without extensions, only the plain segment length is involved.
            If OptConsiderWalerExtensions = False Then
                If OptStartPT = True Then
                    If Me.UseWale1() = True Then
                        Dim ST_NODE_INDEX As Integer = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                        If Me.N1 = ST_NODE_INDEX Then
                            D = Me.Xoff1
                        Else
                            D = L - Me.Xoff1
                        End If
                    End If
                ElseIf Me.UseWale2 = True Then
                    Dim ST_NODE_INDEX As Integer = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                    If Me.N2 = ST_NODE_INDEX Then
                        D = Me.Xoff2
                    Else
                        D = L - Me.Xoff2
                    End If
                End If
            Else
                If OptStartPT = True Then
                    If Me.UseWale1() = True Then
                        Dim ST_NODE_INDEX As Integer = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                        If Me.N1 = ST_NODE_INDEX Then
                            D = Me.Xoff1

                            ' The segment's nodes are fetched twice, once with False and once with
                            ' True as the last argument. When the first nodes differ in plan,
                            ' their plan distance is added to D.
                            Dim NOD() As List(Of NODE) = {W.GetStartEndNodes(NN, NV, WP, WLS, False), W.GetStartEndNodes(NN, NV, WP, WLS, True)}
                            If NodesMatchPlan(NOD(0)(0), NOD(1)(0), True) = False Then
                                D = Node_DistancePlan(NOD(1)(0), NOD(0)(0)) + D
                            End If

                        Else
                            D = L - Me.Xoff1
                            Dim NOD() As List(Of NODE) = {W.GetStartEndNodes(NN, NV, WP, WLS, False), W.GetStartEndNodes(NN, NV, WP, WLS, True)}
                            If NodesMatchPlan(NOD(0)(1), NOD(1)(0), True) = False Then
                                D = Node_DistancePlan(NOD(1)(1), NOD(0)(1)) + D
                            End If

                        End If
                    End If
                ElseIf Me.UseWale2 = True Then
                    ' For the end wale both branches compare the second nodes of the two lists,
                    ' and both add the same gap.
                    Dim ST_NODE_INDEX As Integer = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                    Dim NOD() As List(Of NODE) = {W.GetStartEndNodes(NN, NV, WP, WLS, False), W.GetStartEndNodes(NN, NV, WP, WLS, True)}

                    If Me.N2 = ST_NODE_INDEX Then
                        D = Me.Xoff2
                        If NodesMatchPlan(NOD(0)(1), NOD(1)(1), True) = False Then
                            D = Node_DistancePlan(NOD(1)(1), NOD(0)(1)) + D
                        End If

                    Else
                        D = L - Me.Xoff2
                        If NodesMatchPlan(NOD(0)(1), NOD(1)(1), True) = False Then
                            D = Node_DistancePlan(NOD(1)(1), NOD(0)(1)) + D
                        End If
                    End If
                End If
            End If


            Return D
        End Function


        ''' <summary>
        ''' Draws the stage's axial force FxST as a leader from the head, with its length scaled by
        ''' ScaleLoad and a label rounded to RoundF with the force unit.
        ''' </summary>
        Public Sub Draw_Reaction(ByRef g As Graphics,
                             ByRef DS() As DesignSection, ByRef NN As List(Of NODE),
                            ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting,
                            MyI As ProjectInformation, ByRef ScaleLoad As Double, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)


            Dim myPen As New Pen(Color.DarkGreen, 2)
            Dim x, y As Integer

            Dim strR As String
            Dim ANGLE As Double

            Dim NODES As List(Of NODE) = GetStartEndNodes(DS, NN, iOFF, WS, WP, True, P3)
            ' The leader angle comes from the end and head points of the full node list.
            ANGLE = FindAnglefromX(NODES(2), NODES(0))

            ' Y uses Ymax minus Y directly, so this drawing does not follow the ReverseX and
            ' ReverseY settings used by DrawPlan.
            x = Xo + (NODES(0).X - MyG.Xmin) * MyG.ScaleX
            y = Yo + (MyG.Ymax - NODES(0).Y) * MyG.ScaleY
            ' The stage is clamped to the last IsActive index, so FxST must cover at least that
            ' many stages.
            Dim iST As Integer = Math.Min(MyStage, IsActive.GetUpperBound(0))

            Dim L As Double = Me.MySupport.FxST(iST) * ScaleLoad

            strR = Math.Round(Me.MySupport.FxST(iST), MyI.RoundF) & MyI.UnitF

            DrawLeaderTo(g, x, y, L, ANGLE, 10, 0, strR, myPen, ModMain.MyFontMedium, 0)

        End Sub
        ''' <summary>
        ''' Gets the head from GetStartNode and the midpoint and end from GetEndNodes. Returns
        ''' [head, mid, end], or [head, end] when OptionSetAllNodes is False. Returns an empty list
        ''' when GetEndNodes gives none. DrawNodes is replaced with copies of the returned points,
        ''' so every caller also refreshes the drawing cache.
        ''' </summary>
        Public Function GetStartEndNodes(ByRef DS() As DesignSection, ByRef NN As List(Of NODE), ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef OptionSetAllNodes As Boolean, ByRef P3 As Project3D_Deep) As List(Of NODE)

            'a(0) = source
            'a(1) = Tiebackhead

            Dim NodesList As New List(Of NODE)
            Dim THETArad As Double
            Dim L As Double
            Dim MyNode0 As NODE
            Dim N(2) As NODE
            N(0) = New NODE(False)
            N(1) = New NODE(False)
            N(2) = New NODE(False)

            Dim WaleExt As Double
            ' WaleExt receives the start plan angle and is passed on to GetEndNodes, which may
            ' overwrite it. L is never set, so the end offset on a second wale uses Xoff2 alone.
            N(0) = GetStartNode(NN, WS, WP, WaleExt, DS, iOFF, P3)
            Dim EndNodes As List(Of NODE) = Me.GetEndNodes(NN, WS, WP, WaleExt, DS, iOFF, L, N(0), P3)
            ' The empty list is returned as is, so callers such as SetDrawPlanXY and
            ' ResetElevations must check its count.
            If EndNodes.Count = 0 Then
                Return EndNodes
            End If

            N(1) = EndNodes(0)   'midpoint
            N(2) = EndNodes(1)   'endpoint
            NodesList.Add(N(0))
            If OptionSetAllNodes = True Then NodesList.Add(N(1))
            NodesList.Add(N(2))
            ' The cache is cleared and resized to the number of returned points, then filled with
            ' new Node3D copies; it does not share the NODE objects.
            DrawNodes = Nothing
            ReDim Preserve DrawNodes(NodesList.Count - 1)

            For i = 0 To NodesList.Count - 1
                DrawNodes(i) = New Node3D
                DrawNodes(i).X = NodesList(i).X
                DrawNodes(i).Y = NodesList(i).Y
                DrawNodes(i).Z = NodesList(i).Z
            Next
            Return NodesList


        End Function
        ''' <summary>
        ''' Resolves the head point in this order: a tunnel start returns a copy of X_START, and a
        ''' slab start returns X_START with Z taken from the slab. Other starts try a wall-item
        ''' attachment, then a bracing line, then a plain node N1, then the wale segment. THETArad
        ''' is set only on the wale path.
        ''' </summary>
        Public Function GetStartNode(ByRef NN As List(Of NODE), ByRef WS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef THETArad As Double, ByRef DS() As DesignSection, ByRef iOFF As Integer, ByRef P3 As Project3D_Deep) As NODE
            Dim START As New NODE(False)
            Dim indexStart As Integer
            Dim indexend As Integer
            Select Case Me.ConnectedAtStartType
                Case Anchor3D.ConnectionType_Tunnel
                    Return Me.X_START.Clone(False)
                Case Anchor3D.ConnectionType_SLAB3D
                    ' When the slab tag resolves, its center elevation is written into X_START
                    ' itself before the copy is returned; otherwise the stored Z is kept.
                    Dim MyTarget As MOD_Slabs3D.Slab3D = MOD_Slabs3D.Slab3D.ReturnFromTag(P3.Slabs3D, Me.StartConnectionItemTag)
                    If MyTarget Is Nothing = False Then
                        Me.X_START.Z = MyTarget.GetCenterElevation(P3.Surfaces3D, P3)
                    End If
                    Return Me.X_START.Clone(False)

                Case Else
                    ' A wall-item tag places the head on its wall segment, at the item's position
                    ' plus WallItemOffset, between the segment's start and end vertices. Z comes
                    ' from X_START, or for bracing-line starts from the line at that position. If
                    ' the item is not found, the code goes on to the next cases.
                    If Me.AttachToWallItemTag <> "" Then
                        Dim WIDX As Integer
                        Dim SEGIDX As Integer
                        Dim W As MitaRen.WallItemDx = P3.FindWallItemDXByTag(Me.AttachToWallItemTag, WP, WIDX, SEGIDX)
                        If W Is Nothing = False Then
                            Dim Xoff As Double = P3.WallItemOffset(W)
                            Dim X1 As Double = W.Transform.Position.X + Xoff
                            Dim N00 As NODE = WP(WIDX).SEGS(SEGIDX).GetStartVertexDX(NN, P3.NODES_VAR)
                            Dim N11 As NODE = WP(WIDX).SEGS(SEGIDX).GetEndVertexDX(NN, P3.NODES_VAR)
                            ' X1 is a distance along the segment; Find_NodeBetweenNodes turns it
                            ' into a point.
                            Find_NodeBetweenNodes(N00, N11, X1, START, False)
                            START.Z = Me.X_START.Z
                            If Me.ConnectToBracingLineStart = True Then
                                Dim BL3 As BracingLine3D = Me.GetBracingLineByTag(Me.ConnectBracingLineTagStart, WP)
                                If BL3 Is Nothing = False Then
                                    START.Z = BL3.GetElevationAtL(X1, False, False)
                                End If
                            End If
                            Return START

                        End If
                    End If
                    ' For bracing-line starts, X_START.X is a distance along the line that
                    ' FindRealNodeCoordinates converts to model coordinates. A missing line falls
                    ' through to the node and wale cases.
                    If Me.ConnectToBracingLineStart = True Then
                        Dim BL3 As BracingLine3D = Me.GetBracingLineByTag(Me.ConnectBracingLineTagStart, WP)
                        If BL3 Is Nothing = False Then
                            START = BL3.FindRealNodeCoordinates(Me.X_START.X, False)
                            Return START
                        End If
                    End If

                    ' Node starts, and any other non-wale start that reaches this point, copy node
                    ' N1.
                    If Me.UseWale1() = False Then  'use the same as the first support
                        indexStart = N1
                        START.X = NN(indexStart).X
                        START.Y = NN(indexStart).Y
                        START.Z = NN(indexStart).Z
                        Return START
                    End If
                    ' A negative wale index also falls back to node N1 instead of indexing the
                    ' wale list.
                    If WS_Index1 < 0 Then
                        indexStart = Me.N1
                        START.X = NN(indexStart).X
                        START.Y = NN(indexStart).Y
                        START.Z = NN(indexStart).Z
                        Return START

                    End If
                    'select first NODE based on the highest elevation of any segment point

                    Dim index As Integer = WS(WS_Index1).GetStartNodeIndex(WP) 'index of starting point
                    ' The segment's start and end points come from GetStartEndNodes; the node
                    ' indices only decide which of them is the reference end.
                    Dim indexEndNode As Integer = WS(WS_Index1).GetEndNodeIndex(WP)
                    Dim iWalerNode As Integer  'index of waler main point
                    Dim MySTART_and_ENDnodes As List(Of NODE) = WS(WS_Index1).GetStartEndNodes(NN, P3.NODES_VAR, WP, P3.WaleSegments, False)

                    ' A wale Z of -1 is replaced with the Z of the segment's first point, and the
                    ' change is stored on the wale segment in the shared list.
                    If WS(WS_Index1).Z = -1 And MySTART_and_ENDnodes(0).Z <> -1 Then
                        WS(WS_Index1).Z = MySTART_and_ENDnodes(0).Z
                    End If
                    Dim S_STAT_Index As Integer
                    Dim E_STAT_Index As Integer

                    ' The S_STAT and E_STAT indices select the reference end and the far end in
                    ' MySTART_and_ENDnodes, matching the N1 test.
                    If Me.N1 = index Then
                        indexStart = index
                        indexend = indexEndNode
                        S_STAT_Index = 0
                        E_STAT_Index = 1
                    Else
                        indexStart = indexEndNode
                        indexend = index
                        S_STAT_Index = 1
                        E_STAT_Index = 0
                    End If

                    START.X = MySTART_and_ENDnodes(S_STAT_Index).X
                    START.Y = MySTART_and_ENDnodes(S_STAT_Index).Y
                    START.Z = WS(WS_Index1).Z    'My SupportPlanItem with primary point N1 THE z elevation of the waler segment

                    '24032022 Normally the support is drawn at the distance Xoff from the waler ... should make so that the support is drawn at the distance Xoff from the start node

                    THETArad = FindAnglefromX(NN(indexend).X, NN(indexend).Y, START.X, START.Y)
                    ' The design section is taken from the owning wall perimeter; the value read
                    ' from SP_Index is overwritten.
                    Dim iDS As Integer = WS(WS_Index1).SP_Index
                    Dim iWP As Integer = WS(WS_Index1).WP_Index
                    iDS = WP(iWP).DS_Index

                    Dim iSP As Integer = WS(WS_Index1).SP_Index
                    Dim s As Double = 0
                    ' The spacing is read only when iSP is within the support list and that
                    ' support has Type 0; otherwise it stays 0.
                    If Not DS(iDS).Supports.Count - 1 < iSP Then
                        If iSP >= 0 AndAlso DS(iDS).Supports(iSP).Type = 0 Then
                            s = DS(iDS).Supports(iSP).S
                        Else
                            s = 0
                        End If

                    End If

                    ' The plan length of the segment is the denominator of the interpolation
                    ' below.
                    Dim normalDist As Double = Node_DistancePlan(MySTART_and_ENDnodes(0), MySTART_and_ENDnodes(1))

                    ' The head is interpolated from the reference end toward the far end by the
                    ' fraction (Xoff1 + iOFF*s) / plan length. Example: a 10 m segment with Xoff1
                    ' 2.5 and iOFF 0 lands 25% of the way along. Z is the wale's Z set above.
                    START.X = MySTART_and_ENDnodes(S_STAT_Index).X + (MySTART_and_ENDnodes(E_STAT_Index).X - MySTART_and_ENDnodes(S_STAT_Index).X) * (Me.Xoff1 + iOFF * s) / normalDist
                    START.Y = MySTART_and_ENDnodes(S_STAT_Index).Y + (MySTART_and_ENDnodes(E_STAT_Index).Y - MySTART_and_ENDnodes(S_STAT_Index).Y) * (Me.Xoff1 + iOFF * s) / normalDist

                    Return START
            End Select
        End Function

        ''' <summary>
        ''' Returns [midpoint, end]. For a node end, a bracing-line end places both points on the
        ''' line; otherwise the end is node N2 and the midpoint steps Lfix from it. For any other
        ''' end type, tunnels follow DIR. Auto-angle wale starts go perpendicular to the wale, or
        ''' onto a second wale at Xoff2, and auto-angle bracing-line starts go perpendicular to the
        ''' line. Everything else uses angleB as an absolute plan angle. Other auto-angle starts
        ''' keep two default nodes.
        ''' </summary>
        Public Function GetEndNodes(ByRef NN As List(Of NODE), ByRef WS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef THETArad As Double, ByRef DS() As DesignSection, ByRef iOFF As Integer, ByRef tempSP As Double, ByRef MyNode0 As NODE, ByRef P3 As Project3D_Deep) As List(Of NODE)

            Dim MyNodes As New List(Of NODE)
            Dim TempANgle As Double

            Dim D(2) As NODE
            For i As Integer = 0 To D.GetUpperBound(0)
                D(i) = New NODE(False)
            Next

            'select second NODE based on a segment point or assume inclination from start node

            'first, let's determine if instead it is connected to a Bracing Line
            If Me.UseNode2 = True Then
                ' A found bracing line gives a single point for both midpoint and end, and control
                ' jumps to the list assembly.
                If Me.ConnectToBracingLineEND = True Then
                    Dim BL3 As BracingLine3D = Me.GetBracingLineByTag(Me.ConnectBracingLineTagEND, WP)
                    If BL3 Is Nothing = False Then
                        D(2) = BL3.FindRealNodeCoordinates(Me.X_END.X, True)
                        D(1) = D(2).Clone(False)
                        GoTo SkipCalcs

                    End If
                End If
                ' For a node end, the end point is node N2 at its own elevation.
                If Me.UseWale2 = False Then  'use the same as the first support

                    TempANgle = Me.angleZ
                    Dim indexEND As Integer = Me.N2
                    D(2).X = NN(indexEND).X
                    D(2).Y = NN(indexEND).Y
                    D(2).Z = NN(indexEND).Z
                    ' The midpoint steps Lfix in plan (scaled by cos angleZ) along THETArad, and Z
                    ' is interpolated by Lfix over the 3D head-to-end length. Example: head Z 0,
                    ' end Z -10, length 20 and Lfix 5 give a midpoint Z of -7.5.
                    Dim myLength As Double = Node_Distance(MyNode0, D(2))
                    THETArad = FindAnglefromX(MyNode0.X, MyNode0.Y, D(2).X, D(2).Y)
                    D(1).X = D(2).X + Math.Cos(TempANgle * PI / 180) * Lfix * Math.Cos(THETArad)
                    D(1).Y = D(2).Y + Math.Cos(TempANgle * PI / 180) * Lfix * Math.Sin(THETArad)
                    D(1).Z = D(2).Z + (MyNode0.Z - D(2).Z) * Lfix / myLength

                Else
                    'PEREXOYME NA BREO akreo 
                    'dexetai and mporei na uparxei waler_index2 alla na min yparxei nodes giati kapoio sxedio olokliromeno pou apagkistrothike
                    Dim INDEX1 As Integer = WS(WS_Index2).GetStartNodeIndex(WP) 'index of starting point
                    ' Second-wale placement: the end goes to the wale end matching N1, at the
                    ' wale's Z, offset by Xoff2, and the midpoint is set equal to it.
                    Dim INDEX2 As Integer = WS(WS_Index2).GetEndNodeIndex(WP)
                    Dim MySTART_and_ENDnodes As List(Of NODE) = WS(WS_Index2).GetStartEndNodes(NN, P3.NODES_VAR, WP, P3.WaleSegments, False)

                    If D(1) Is Nothing = True Then
                        D(1) = New NODE(False)
                    End If

                    If D(2) Is Nothing = True Then
                        D(2) = New NODE(False)
                    End If

                    Dim iLastNodeIndex As Integer
                    Dim iNextNodeIndex As Integer

                    If Me.N1 = INDEX1 Then
                        iLastNodeIndex = INDEX1
                        iNextNodeIndex = INDEX2
                        D(2).X = MySTART_and_ENDnodes(0).X
                        D(2).Y = MySTART_and_ENDnodes(0).Y
                    Else
                        iLastNodeIndex = INDEX2
                        INDEX1 = INDEX1
                        D(2).X = MySTART_and_ENDnodes(1).X
                        D(2).Y = MySTART_and_ENDnodes(1).Y
                    End If

                    ' Both points take the second wale's elevation, so the anchor has no vertical
                    ' drop on this path.
                    D(2).Z = WS(WS_Index2).Z    'My SupportPlanItem with primary point N1 THE z elevation of the waler segment

                    THETArad = FindAnglefromX(NN(iNextNodeIndex).X, NN(Me.N1).Y, D(2).X, D(2).Y)

                    ' tempSP is the caller's value, which GetStartEndNodes leaves at 0, so this
                    ' offset is Xoff2 alone there.
                    D(2).X += (Me.Xoff2 + iOFF * tempSP) * Math.Cos(THETArad)
                    D(2).Y += (Me.Xoff2 + iOFF * tempSP) * Math.Sin(THETArad)

                    D(1).X = D(2).X
                    D(1).Y = D(2).Y
                    D(1).Z = WS(WS_Index2).Z

                End If

            Else
                '24032022 ...if angle is given assume direction is horizontal
                Select Case Me.ConnectedAtStartType
                    ' Tunnel starts place the midpoint at Lfree along DIR and the end at the full
                    ' length.
                    Case Anchor3D.ConnectionType_Tunnel
                        D(1) = New NODE(False)
                        D(1) = Me.GetEndNodeFromDirectionVector(Me.Lfree)
                        D(2) = New NODE(False)
                        D(2) = Me.GetEndNodeFromDirectionVector(-1)
                    Case Else

                        ' Auto-angle: the direction is perpendicular to the start wale or bracing
                        ' line, turned by angleB.
                        If Me.AutoAngle = True Then
                            If Me.UseWale1() = True Then
                                'SELECT SECOND NODE WITH FARTHEST XOFF!!!
                                Dim iNodeA As Integer
                                Dim iNodeB As Integer
                                If WS_Index1 >= 0 Then
                                    iNodeA = WS(WS_Index1).N1
                                    iNodeB = WS(WS_Index1).N2
                                End If


                                ' The angle between the wale's two nodes is turned 90 degrees and
                                ' then by angleB in radians.
                                THETArad = FindAnglefromX(NN(iNodeB).X, NN(iNodeB).Y, NN(iNodeA).X, NN(iNodeA).Y)
                                THETArad += PI / 2                    'rotate vertical to the object
                                THETArad += Me.angleB * PI / 180    'add Beta angle

                                Dim SP_Index As Integer
                                Dim WP_Index As Integer
                                Dim iDS As Integer


                                ' The inclination comes from a Type 0 support of the design
                                ' section when one exists, otherwise from angleZ. It is only set
                                ' when the end is not on a second wale.
                                WP_Index = WS(WS_Index1).WP_Index
                                If Me.UseWale2 = False Then
                                    'find iwp
                                    iDS = WP(WP_Index).DS_Index
                                    SP_Index = WS(WS_Index1).SP_Index
                                    If Not DS(iDS).Supports.Count - 1 < SP_Index Then
                                        If SP_Index >= 0 AndAlso DS(iDS).Supports(SP_Index).Type = 0 Then
                                            TempANgle = DS(iDS).Supports(SP_Index).Angle
                                        Else
                                            TempANgle = Me.angleZ
                                        End If
                                    Else
                                        TempANgle = Me.angleZ
                                    End If
                                End If
                                If D(1) Is Nothing = True Then
                                    D(1) = New NODE(False)
                                End If

                                If D(2) Is Nothing = True Then
                                    D(2) = New NODE(False)
                                End If

                                If Me.UseWale2 = False Then
                                    ' Along the axis, each length L moves L*cos(inclination) in
                                    ' plan along THETArad and drops L*sin(inclination). Example:
                                    ' 30 degrees, Lfree 10 and Lfix 6 put the midpoint 8.66 out
                                    ' and 5 down, and the end 13.86 out and 8 down.
                                    D(1).X = MyNode0.X + Math.Cos(TempANgle * PI / 180) * Lfree * Math.Cos(THETArad)
                                    D(1).Y = MyNode0.Y + Math.Cos(TempANgle * PI / 180) * Lfree * Math.Sin(THETArad)
                                    D(1).Z = MyNode0.Z - Math.Sin(TempANgle * PI / 180) * Lfree

                                    D(2).X = MyNode0.X + Math.Cos(TempANgle * PI / 180) * (Lfree + Lfix) * Math.Cos(THETArad)
                                    D(2).Y = MyNode0.Y + Math.Cos(TempANgle * PI / 180) * (Lfree + Lfix) * Math.Sin(THETArad)
                                    D(2).Z = MyNode0.Z - Math.Sin(TempANgle * PI / 180) * (Lfree + Lfix)
                                Else

                                    ' Anchor from one wale to another: both points sit on the
                                    ' second wale at Xoff2 from the end matched by N2, at that
                                    ' wale's Z.
                                    Dim MySTART_and_ENDnodes As List(Of NODE) = WS(WS_Index2).GetStartEndNodes(NN, P3.NODES_VAR, WP, P3.WaleSegments, False)

                                    If D(1) Is Nothing = True Then
                                        D(1) = New NODE(False)
                                    End If

                                    If D(2) Is Nothing = True Then
                                        D(2) = New NODE(False)
                                    End If

                                    Dim index_N1 As Integer = WS(WS_Index2).GetStartNodeIndex(WP) 'index of starting point
                                    Dim index_N2 As Integer
                                    index_N2 = WS(WS_Index2).GetEndNodeIndex(WP)


                                    ' SP_Index and WP_Index are reused here as node indices: the
                                    ' matched end and the opposite end of the second wale.
                                    If Me.N2 = index_N1 Then  'pay attention to order of nodes ... N2 corresponds to the second waler they dont match always the start and end nodes of the same waler !!!
                                        SP_Index = index_N1
                                        WP_Index = index_N2
                                        D(2).X = MySTART_and_ENDnodes(0).X
                                        D(2).Y = MySTART_and_ENDnodes(0).Y
                                    Else
                                        SP_Index = index_N2
                                        WP_Index = index_N1
                                        D(2).X = MySTART_and_ENDnodes(1).X
                                        D(2).Y = MySTART_and_ENDnodes(1).Y
                                    End If

                                    D(2).Z = WS(WS_Index2).Z    'My SupportPlanItem with primary point N1 THE z elevation of the waler segment
                                    THETArad = FindAnglefromX(NN(WP_Index).X, NN(WP_Index).Y, D(2).X, D(2).Y)


                                    D(2).X += (Me.Xoff2 + iOFF * tempSP) * Math.Cos(THETArad)
                                    D(2).Y += (Me.Xoff2 + iOFF * tempSP) * Math.Sin(THETArad)


                                    D(1).X = D(2).X
                                    D(1).Y = D(2).Y
                                    D(1).Z = WS(WS_Index2).Z

                                End If
                            ElseIf Me.ConnectToBracingLineStart Then

                                ' A bracing line that cannot be found returns the empty list,
                                ' which GetStartEndNodes passes on to its callers.
                                Dim BL1 As BracingLine3D = Me.GetBracingLineByTag(Me.ConnectBracingLineTagStart, WP)
                                If BL1 Is Nothing = True Then Return MyNodes

                                ' The direction is the bracing line's angle at its first point,
                                ' turned 90 degrees and then by angleB; the inclination is always
                                ' angleZ here.
                                THETArad = BL1.AngleFromX(0) + PI / 2
                                THETArad += Me.angleB * PI / 180    'add Beta angle

                                TempANgle = Me.angleZ

                                If D(1) Is Nothing = True Then
                                    D(1) = New NODE(False)
                                End If

                                If D(2) Is Nothing = True Then
                                    D(2) = New NODE(False)
                                End If

                                D(1).X = MyNode0.X + Math.Cos(TempANgle * PI / 180) * Lfree * Math.Cos(THETArad)
                                D(1).Y = MyNode0.Y + Math.Cos(TempANgle * PI / 180) * Lfree * Math.Sin(THETArad)
                                D(1).Z = MyNode0.Z - Math.Sin(TempANgle * PI / 180) * Lfree

                                D(2).X = MyNode0.X + Math.Cos(TempANgle * PI / 180) * (Lfree + Lfix) * Math.Cos(THETArad)
                                D(2).Y = MyNode0.Y + Math.Cos(TempANgle * PI / 180) * (Lfree + Lfix) * Math.Sin(THETArad)
                                D(2).Z = MyNode0.Z - Math.Sin(TempANgle * PI / 180) * (Lfree + Lfix)

                            End If
                        Else
                            ' Fixed direction: angleB is the plan angle from the X axis,
                            ' independent of any wale.
                            If D(1) Is Nothing = True Then
                                D(1) = New NODE(False)
                            End If

                            If D(2) Is Nothing = True Then
                                D(2) = New NODE(False)
                            End If

                            ' Same projection as the auto-angle case, using angleB directly for
                            ' the plan direction.
                            If Me.angleZ <> 90 Then
                                D(1).X = MyNode0.X + Math.Cos(Me.angleZ * PI / 180) * Lfree * Math.Cos(Me.angleB * PI / 180)
                                D(1).Y = MyNode0.Y + Math.Cos(Me.angleZ * PI / 180) * Lfree * Math.Sin(Me.angleB * PI / 180)
                                D(1).Z = MyNode0.Z - Math.Sin(Me.angleZ * PI / 180) * Lfree

                                D(2).X = MyNode0.X + Math.Cos(Me.angleZ * PI / 180) * (Lfree + Lfix) * Math.Cos(Me.angleB * PI / 180)
                                D(2).Y = MyNode0.Y + Math.Cos(Me.angleZ * PI / 180) * (Lfree + Lfix) * Math.Sin(Me.angleB * PI / 180)
                                D(2).Z = MyNode0.Z - Math.Sin(Me.angleZ * PI / 180) * (Lfree + Lfix)

                            Else

                                ' At exactly 90 degrees both points lie straight below the head,
                                ' at Lfree and at Lfree+Lfix.
                                D(1).X = MyNode0.X
                                D(1).Y = MyNode0.Y
                                D(1).Z = MyNode0.Z - Me.Lfree

                                D(2).X = MyNode0.X
                                D(2).Y = MyNode0.Y
                                D(2).Z = MyNode0.Z - Me.Lfree - Me.Lfix
                            End If


                        End If
                End Select
            End If
' The bracing-line end jumps here with the midpoint and end at the same position.
SkipCalcs:
            MyNodes.Add(D(1))
            MyNodes.Add(D(2))
            Return MyNodes

        End Function
        ''' <summary>
        ''' Point at distance L1 from X_START along DIR. A MyL of zero or less (default -1) means
        ''' the full Lfree+Lfix; tunnel starts call it with Lfree for the midpoint.
        ''' </summary>
        Public Function GetEndNodeFromDirectionVector(Optional ByVal MyL As Double = -1) As NODE

            Dim L1 As Double = Me.Lfree + Me.Lfix
            If MyL > 0 Then L1 = MyL
            Dim EndNode As New NODE(False)
            EndNode.X = Me.X_START.X + Me.DIR.X * L1
            EndNode.Y = Me.X_START.Y + Me.DIR.Y * L1
            EndNode.Z = Me.X_START.Z + (L1) * Me.DIR.Z

            Return EndNode
        End Function
        ''' <summary>
        ''' Refreshes X_START.Z of every anchor in the list from its computed head.
        ''' </summary>
        Public Shared Sub setallanchorElevations(ByRef l As List(Of Anchor3D), ByRef P3 As Project3D_Deep)
            For Each mT In l
                mT.SetStartEndElevations(P3)
            Next
        End Sub
        ''' <summary>
        ''' GetStartElev runs GetStartEndNodes with all-nodes False, so it also replaces DrawNodes
        ''' with two points.
        ''' </summary>
        Public Sub SetStartEndElevations(ByRef P3 As Project3D_Deep)
            Me.X_START.Z = Me.GetStartElev(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)

        End Sub
        ''' <summary>
        ''' Searches every perimeter, segment and bracing line and compares tags without regard to
        ''' case. Returns the first match or Nothing.
        ''' </summary>
        Function GetBracingLineByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter)) As BracingLine3D
            If WP.Count > 0 Then
                For i = 0 To WP.Count - 1
                    If WP(i).SEGS.Count > 0 Then
                        For j = 0 To WP(i).SEGS.Count - 1
                            If WP(i).SEGS(j).BracingLines.Count > 0 Then
                                For k = 0 To WP(i).SEGS(j).BracingLines.Count - 1
                                    If valTAG.ToUpper = WP(i).SEGS(j).BracingLines(k).Tag.ToUpper Then
                                        Return WP(i).SEGS(j).BracingLines(k)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Same search, but it returns the owning wall segment and reports its indices through iWP
        ''' and iSEG. Those stay at their incoming values when nothing matches; a Nothing tag
        ''' returns Nothing at once.
        ''' </summary>
        Function GetWallSegmentWhereBracingLineBelongs(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter), Optional ByRef iWP As Integer = -1, Optional ByRef iSEG As Integer = -1) As WallSegment
            If valTAG Is Nothing Then Return Nothing
            If WP.Count > 0 Then
                For i = 0 To WP.Count - 1
                    If WP(i).SEGS.Count > 0 Then
                        For j = 0 To WP(i).SEGS.Count - 1
                            If WP(i).SEGS(j).BracingLines.Count > 0 Then
                                For k = 0 To WP(i).SEGS(j).BracingLines.Count - 1
                                    If valTAG.ToUpper = WP(i).SEGS(j).BracingLines(k).Tag.ToUpper Then
                                        iWP = i
                                        iSEG = j
                                        Return WP(i).SEGS(j)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Stores the computed head Z in X_START and, for node-end anchors, the midpoint Z in
        ''' X_END. Returns False when no nodes could be built.
        ''' </summary>
        Function ResetElevations(ByRef p3 As Project3D_Deep) As Boolean

            Dim nodes As List(Of NODE) = Me.GetStartEndNodes(p3.DesignSections, p3.NODES, 0, p3.WaleSegments, p3.WallPerimeters, True, p3)
            If nodes Is Nothing Then Return False
            If nodes.Count = 0 Then Return False

            ' Index 1 of the full list is the midpoint, which for a bracing-line end equals the
            ' end point.
            Me.X_START.Z = nodes(0).Z
            If Me.UseNode2 = True Then
                Me.X_END.Z = nodes(1).Z
            End If
            Return True
        End Function
        ''' <summary>
        ''' Elevation at the stored distance X along the line; IsRelative is passed through to
        ''' GetElevationAtL unchanged.
        ''' </summary>
        Public Sub SetStartElevationFromBracingLine(ByRef B As BracingLine3D, Optional ByVal IsRelative As Boolean = True)
            Me.X_START.Z = B.GetElevationAtL(Me.X_START.X, IsRelative, False)

        End Sub
        Public Sub SetEndElevationFromBracingLine(ByRef B As BracingLine3D, Optional ByVal IsRelative As Boolean = True)
            Me.X_END.Z = B.GetElevationAtL(Me.X_END.X, IsRelative, False)

        End Sub
        ''' <summary>
        ''' This and the next setter copy the wale segment's Z; the wale index must be valid.
        ''' </summary>
        Public Sub SetStartElevationFromWaleSeg(ByRef P3 As Project3D_Deep)
            Me.X_START.Z = P3.WaleSegments(WS_Index1).Z
        End Sub
        Public Sub SetEndElevationFromWaleSeg(ByRef P3 As Project3D_Deep)
            Me.X_END.Z = P3.WaleSegments(WS_Index2).Z
        End Sub
        '##START################################################################################################### Export to XML Template 

        Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef L As List(Of Anchor3D))
            ' Writes one GENNAME element with an ID attribute and one Anchor3D child per anchor,
            ' with IDs counting from 0 in list order. ReadXMLlist reads back only children named
            ' Anchor3D.
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            Dim iCounter As Integer = -1
            For Each a In L
                iCounter += 1
                a.WriteToXML(wn, "Anchor3D", iCounter)
            Next

            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L is cleared first, so reading replaces the list. Each anchor is built with the
        ''' parameterless constructor and then filled by ReadXML.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of Anchor3D))
            L.Clear()
            Dim nodeName As String
            For Each nod As XmlNode In wn
                nodeName = nod.LocalName
                If nodeName = "Anchor3D" Then
                    Dim A As New Anchor3D
                    A.ReadXML(nod.ChildNodes)
                    L.Add(A)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Writes each field as a child element. Numbers and Booleans are turned into strings by
        ''' Visual Basic's implicit conversion, which follows the current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Name", Name)

            wn.WriteElementString("N1", N1)
            wn.WriteElementString("ConnectAtStartType", ConnectedAtStartType)
            wn.WriteElementString("ConnectAtEndType", ConnectedAtEndType)
            wn.WriteElementString("WS_Index1", WS_Index1)
            wn.WriteElementString("Xoff1", Xoff1)
            wn.WriteElementString("Xoff2", Xoff2)
            wn.WriteElementString("AutoAngle", AutoAngle)
            wn.WriteElementString("AutoGEN", AutoGEN)
            wn.WriteElementString("N2", N2)
            wn.WriteElementString("Lfree", Lfree)
            wn.WriteElementString("Lfix", Lfix)
            wn.WriteElementString("angleZ", angleZ)
            wn.WriteElementString("angleB", angleB)
            wn.WriteElementString("TB_Index", TB_Index)
            wn.WriteElementString("WS_Index2", WS_Index2)
            wn.WriteElementString("UserActive", UserActive)
            ' The stage flags, the Support, X_START, X_END, DrawNodes and DIR go through their own
            ' writer helpers. The Support and DIR are skipped when Nothing.
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "Array")
            If Me.MySupport Is Nothing = False Then
                Me.MySupport.WriteToXML(wn, "MySupport", "MySupport")
            End If
            ' The bracing-line flags are written from the predicates, so they always agree with
            ' the connection types; ReadXML turns them back into types.
            wn.WriteElementString("ConnectToBracingLineStart", ConnectToBracingLineStart)
            wn.WriteElementString("ConnectBracingLineTagStart", ConnectBracingLineTagStart)
            WriteNode3ToXML(wn, X_START, "X_START", "node3")
            wn.WriteElementString("ConnectToBracingLineEND", ConnectToBracingLineEND)
            wn.WriteElementString("ConnectBracingLineTagEND", ConnectBracingLineTagEND)
            WriteNode3ToXML(wn, X_END, "X_END", "node3")

            wn.WriteElementString("Tag", Tag)
            WriteNode3DarrayToXML(wn, DrawNodes, "DrawNodes", "array")

            wn.WriteElementString("AttachToWallItem", Me.AttachToWallItem)
            wn.WriteElementString("AttachToWallItemTag", Me.AttachToWallItemTag)
            wn.WriteElementString("AttachStartPlateTag", Me.AttachStartPlateTag)
            wn.WriteElementString("TimeLineActiveState", Me.TimeLineActiveState)
            wn.WriteElementString("StartWalerTag", Me.StartWalerTag)
            wn.WriteElementString("EndWalerTag", Me.EndWalerTag)

            wn.WriteElementString("IsPrestressed", Me.IsPrestressed)
            wn.WriteElementString("Prestress", Me.Prestress)

            wn.WriteElementString("TUNNELTAG", Me.TUNNELTAG)
            wn.WriteElementString("TUNNEL_LINESEGTAG", Me.TUNNEL_LINESEGTAG)
            wn.WriteElementString("TUNNEL_CALCITEM_TAG", Me.TUNNEL_CALCITEM_TAG)
            wn.WriteElementString("TUNNEL_CALCITEM_INDEX", Me.TUNNEL_CALCITEM_INDEX)


            If Me.DIR Is Nothing = False Then
                WriteNode3DToXML(wn, Me.DIR, "DIR", "Vector")
            End If

            wn.WriteElementString("StartConnectionItemTag", Me.StartConnectionItemTag)

            'in version 18.45
            wn.WriteElementString("InstallTolerance", Me.InstallTolerance)
            WriteStringListToXML(wn, "IntersectedAnchorTAGS", Me.IntersectedAnchorTAGS, "IntersectedAnchors")
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Elements are matched by local name. Unknown ones are ignored and missing ones keep their
        ''' current values. Text is converted with Visual Basic's implicit conversion under the
        ''' current culture.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            Dim bUseWale1 As Boolean
            Dim bUseNode2 As Boolean
            Dim bUseWale2 As Boolean
            Dim bConnectToBracingLineStart As Boolean
            Dim bConnectToBracingLineEND As Boolean

            Dim nodeName As String
            For Each nod As XmlNode In wn
                nodeName = nod.LocalName
                Select Case nodeName
                    Case "Name" : Me.Name = nod.InnerText
                    ' The connection types are read directly; the legacy flags collected below can
                    ' override them after the loop.
                    Case "ConnectAtStartType" : Me.ConnectedAtStartType = nod.InnerText
                    Case "ConnectAtEndType" : Me.ConnectedAtEndType = nod.InnerText
                    Case "UseWale1" : bUseWale1 = nod.InnerText
                    Case "N1" : Me.N1 = nod.InnerText
                    Case "WS_Index1" : Me.WS_Index1 = nod.InnerText
                    Case "Xoff1" : Me.Xoff1 = nod.InnerText
                    Case "Xoff2" : Me.Xoff2 = nod.InnerText
                    Case "AutoAngle" : Me.AutoAngle = nod.InnerText
                    Case "AutoGEN" : Me.AutoGEN = nod.InnerText
                    Case "UseNode2" : bUseNode2 = nod.InnerText
                    Case "N2" : Me.N2 = nod.InnerText
                    Case "Lfree" : Me.Lfree = nod.InnerText
                    Case "Lfix" : Me.Lfix = nod.InnerText
                    Case "angleZ" : Me.angleZ = nod.InnerText
                    Case "angleB" : Me.angleB = nod.InnerText
                    Case "TB_Index" : TB_Index = nod.InnerText
                    Case "WS_Index2" : WS_Index2 = nod.InnerText
                    Case "UseWale2" : bUseWale2 = nod.InnerText
                    Case "UserActive" : UserActive = nod.InnerText
                    ' The array helpers replace IsActive, DrawNodes and the string list with the
                    ' stored contents.
                    Case "IsActive" : ReadBooleanArrayFromXML(nod, IsActive)
                    Case "MySupport"
                        MySupport = New Support()
                        MySupport.ReadXML(nod.ChildNodes)
                    Case "ConnectToBracingLineStart" : bConnectToBracingLineStart = nod.InnerText
                    Case "ConnectBracingLineTagStart" : Me.ConnectBracingLineTagStart = nod.InnerText
                    Case "X_START" : ReadNodeFromXML(nod, Me.X_START)
                    Case "ConnectToBracingLineEND" : bConnectToBracingLineEND = nod.InnerText
                    Case "ConnectBracingLineTagEND" : Me.ConnectBracingLineTagEND = nod.InnerText
                    Case "X_END" : ReadNodeFromXML(nod, Me.X_END)
                    Case "Tag" : Me.Tag = nod.InnerText
                    Case "DrawNodes"
                        ReadNode3DarrayFromXML(nod, Me.DrawNodes)
                    Case "AttachToWallItem" : Me.AttachToWallItem = nod.InnerText
                    Case "AttachToWallItemTag" : Me.AttachToWallItemTag = nod.InnerText
                    Case "AttachStartPlateTag" : Me.AttachStartPlateTag = nod.InnerText
                    Case "TimeLineActiveState" : Me.TimeLineActiveState = nod.InnerText

                    Case "StartWalerTag" : Me.StartWalerTag = nod.InnerText
                    Case "EndWalerTag" : Me.EndWalerTag = nod.InnerText
                    Case "IsPrestressed" : Me.IsPrestressed = nod.InnerText
                    Case "Prestress" : Me.Prestress = nod.InnerText
                    Case "TUNNELTAG" : Me.TUNNELTAG = nod.InnerText
                    Case "TUNNEL_LINESEGTAG" : Me.TUNNEL_LINESEGTAG = nod.InnerText
                    Case "TUNNEL_CALCITEM_TAG" : Me.TUNNEL_CALCITEM_TAG = nod.InnerText
                    Case "TUNNEL_CALCITEM_INDEX" : Me.TUNNEL_CALCITEM_INDEX = nod.InnerText

                    Case "DIR" : ReadNode3DFromXML(nod, Me.DIR)
                    Case "StartConnectionItemTag" : Me.StartConnectionItemTag = nod.InnerText

                    'in version 18.45
                    Case "InstallTolerance" : Me.InstallTolerance = nod.InnerText
                    Case "IntersectedAnchorTAGS" : ReadStringListFromXML(nod, Me.IntersectedAnchorTAGS)

                End Select
            Next
            ' Flags are applied after the loop, in this order, so a bracing-line start flag beats
            ' a wale start flag. For the end, a bracing-line flag beats a node flag, which beats a
            ' wale flag.
            If bUseWale1 = True Then Me.ConnectedAtStartType = 1
            If bConnectToBracingLineStart = True Then Me.ConnectedAtStartType = 3
            If bUseWale2 = True Then Me.ConnectedAtEndType = 1
            If bUseNode2 = True Then Me.ConnectedAtEndType = 2
            If bConnectToBracingLineEND = True Then Me.ConnectedAtEndType = 3
        End Sub

        ''' <summary>
        ''' Parses the delimited text format from position n and advances n past each field. Early
        ''' fields end at DIVS, so n moves by length+1; later ones end at vbCrLf, so n moves by
        ''' length+2. Fields must appear in exactly this order. A missing delimiter makes IndexOf
        ''' return -1, and Substring then throws.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)

            Dim vbFirst As Integer
            Dim sNum As String
            Dim i As Integer
            Dim myhould As Integer
            Dim TempFlag As Boolean

            ' Each field repeats the same pattern: find the next delimiter, take the text, convert
            ' it by implicit conversion, then step past the delimiter.
            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.Name = sNum
            n += sNum.Length + 1

            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            TB_Index = sNum
            n += sNum.Length + 1

            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.angleB = sNum
            n += sNum.Length + 1

            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.angleZ = sNum
            n += sNum.Length + 1

            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.AutoAngle = sNum
            n += sNum.Length + 1

            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.AutoGEN = sNum
            n += sNum.Length + 1


            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.N1 = sNum
            n += sNum.Length + 1

            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.N2 = sNum
            n += sNum.Length + 1

            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.Lfix = sNum
            n += sNum.Length + 1
            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)

            Me.Lfree = sNum
            n += sNum.Length + 1

            ' Three flags follow. The first sets a node end, the second is read and then
            ' overwritten, and the third sets a wale end, so a True third flag wins over the
            ' first.
            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            TempFlag = sNum
            n += sNum.Length + 1
            If TempFlag = True Then Me.ConnectedAtEndType = Anchor3D.ConnectionType_NODE

            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            TempFlag = sNum
            n += sNum.Length + 1


            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            TempFlag = sNum
            n += sNum.Length + 1
            If TempFlag = True Then Me.ConnectedAtEndType = Anchor3D.ConnectionType_Wale

            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.WS_Index1 = sNum
            n += sNum.Length + 1


            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.WS_Index2 = sNum
            n += sNum.Length + 1


            vbFirst = e.IndexOf(DIVS, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.Xoff1 = sNum
            n += sNum.Length + 1

            ' From Xoff2 on, fields are separated by vbCrLf instead of DIVS.
            vbFirst = e.IndexOf(vbCrLf, n)
            sNum = e.Substring(n, vbFirst - n)
            Me.Xoff2 = sNum
            n += sNum.Length + 2
            vbFirst = e.IndexOf(vbCrLf, n)

            sNum = e.Substring(n, vbFirst - n)
            UserActive = sNum
            n += sNum.Length + 2

            ' An upper bound for the stage flags comes first, then one line per flag. Example: "2"
            ' followed by three lines fills IsActive(0..2). A negative bound gives a single False
            ' flag.
            vbFirst = e.IndexOf(vbCrLf, n)
            sNum = e.Substring(n, vbFirst - n)
            myhould = sNum
            n += sNum.Length + 2
            If myhould >= 0 Then
                ReDim IsActive(myhould)
                For i = 0 To myhould
                    vbFirst = e.IndexOf(vbCrLf, n)
                    sNum = e.Substring(n, vbFirst - n)
                    IsActive(i) = sNum
                    n += sNum.Length + 2
                Next
            Else
                ReDim IsActive(0)
            End If

            ' With MyVER of 17.13 or higher, the string carries bracing-line flags, tags and the
            ' X_START and X_END nodes, each read up to vbCr.
            If MyVER >= 17.13 Then

                Dim TEMP_PERPENDIC_TO_WS1_STR As Boolean = GetTextToCharNew(e, n, vbCr)
                'version 16.45
                Me.ConnectBracingLineTagStart = GetTextToCharNew(e, n, vbCr)

                D3_StringToNode(e, n, Me.X_START, DIVS)

                If TEMP_PERPENDIC_TO_WS1_STR = True Then Me.ConnectedAtStartType = Anchor3D.ConnectionType_BracingLine


                Dim TEMP_PERPENDIC_TO_WS2_STR As Boolean = GetTextToCharNew(e, n, vbCr)
                Me.ConnectBracingLineTagEND = GetTextToCharNew(e, n, vbCr)
                If TEMP_PERPENDIC_TO_WS2_STR = True Then Me.ConnectedAtEndType = Anchor3D.ConnectionType_BracingLine


                D3_StringToNode(e, n, Me.X_END, DIVS)


            End If

            ' Without a stored tag, a new one is taken from the project counter, which advances
            ' it.
            If MyVER >= 17.15 Then
                Me.Tag = GetTextToCharNew(e, n, vbCr)
            Else
                Me.SetTag(Project3D.CounterNextAnchor3D)

            End If

            ' A single dash stands for an empty wall-item tag. Older inputs clear both wall-item
            ' fields, and AttachStartPlateTag falls back to "-1".
            If MyVER >= 17.26 Then
                Me.AttachToWallItem = GetTextToCharNew(e, n, vbCr)
                Me.AttachToWallItemTag = GetTextToCharNew(e, n, vbCr)
                If Me.AttachToWallItemTag = "-" Then Me.AttachToWallItemTag = ""

            Else
                Me.AttachToWallItem = False
                Me.AttachToWallItemTag = ""

            End If
            If MyVER >= 18.16 Then
                Me.AttachStartPlateTag = GetTextToCharNew(e, n, vbCr)
            Else
                Me.AttachStartPlateTag = "-1"

            End If

            If Me.UseWale1 = True Then
                Me.ConnectedAtStartType = Anchor3D.ConnectionType_Wale
            End If

        End Sub
        ''' <summary>
        ''' Copies the fields into A2. IsActive is copied element by element into a resized array,
        ''' and the tag only when OptCopyTag is set. MySupport, DrawNodes and DetectPath are not
        ''' copied. IntersectedAnchorTAGS is appended to A2's list, so copying into an anchor that
        ''' already has tags adds to them.
        ''' </summary>
        Public Sub CopyTo(ByRef A2 As Anchor3D, ByVal OptCopyTag As Boolean)
            Dim i As Integer
            Dim iLast As Integer
            Try
                iLast = Me.IsActive.GetUpperBound(0)
            Catch ex As Exception
                iLast = -1
            End Try
            ' A blank tag on the source itself is replaced by a single space before any copy.
            If Me.Tag = "" Then
                Me.Tag = " "
            End If
            If OptCopyTag = True Then
                A2.Tag = Me.Tag
            End If

            ' A Nothing source array gives the copy a Nothing IsActive, which GetActiveState
            ' treats as always active.
            If iLast >= 0 Then
                ReDim Preserve A2.IsActive(iLast)
                For i = 0 To iLast
                    A2.IsActive(i) = Me.IsActive(i)
                Next
            Else
                Try
                    A2.IsActive = Nothing
                Catch ex As Exception

                End Try

            End If

            A2.Name = Me.Name

            A2.ConnectedAtStartType = Me.ConnectedAtStartType
            A2.ConnectedAtEndType = Me.ConnectedAtEndType
            A2.N1 = Me.N1
            A2.WS_Index1 = Me.WS_Index1
            A2.Xoff1 = Me.Xoff1
            A2.Xoff2 = Me.Xoff2
            A2.AutoAngle = Me.AutoAngle
            A2.AutoGEN = Me.AutoGEN
            A2.EndWalerTag = Me.EndWalerTag
            A2.StartWalerTag = Me.StartWalerTag
            A2.N2 = Me.N2
            A2.Lfree = Me.Lfree
            A2.Lfix = Me.Lfix
            A2.angleZ = Me.angleZ
            A2.angleB = Me.angleB
            A2.TB_Index = Me.TB_Index
            A2.WS_Index2 = Me.WS_Index2

            A2.ConnectBracingLineTagEND = Me.ConnectBracingLineTagEND
            A2.ConnectBracingLineTagStart = Me.ConnectBracingLineTagStart
            ' Node coordinates are copied into A2's existing nodes through Copy_Node3D, so A2 does
            ' not share X_START or X_END with the source.
            If Me.X_START Is Nothing = False Then Mod_Math.Copy_Node3D(Me.X_START, A2.X_START)
            If Me.X_END Is Nothing = False Then Mod_Math.Copy_Node3D(Me.X_END, A2.X_END)


            A2.AttachToWallItem = Me.AttachToWallItem
            A2.AttachToWallItemTag = Me.AttachToWallItemTag
            A2.AttachStartPlateTag = Me.AttachStartPlateTag
            A2.TimeLineActiveState = Me.TimeLineActiveState
            A2.IsPrestressed = Me.IsPrestressed
            A2.Prestress = Me.Prestress

            A2.TUNNELTAG = Me.TUNNELTAG
            A2.TUNNEL_LINESEGTAG = Me.TUNNEL_LINESEGTAG
            A2.TUNNEL_CALCITEM_TAG = Me.TUNNEL_CALCITEM_TAG
            A2.TUNNEL_CALCITEM_INDEX = Me.TUNNEL_CALCITEM_INDEX
            A2.DIR = Me.DIR.Clone()
            A2.StartConnectionItemTag = Me.StartConnectionItemTag


            'in version 18.45
            A2.InstallTolerance = Me.InstallTolerance
            ' The tags are added to A2's list rather than replacing it.
            If Me.IntersectedAnchorTAGS Is Nothing = False Then
                A2.IntersectedAnchorTAGS.AddRange(Me.IntersectedAnchorTAGS)
            End If

        End Sub
        ''' <summary>
        ''' Every clone keeps the original's tag, so tag lookups on a cloned list find the clones.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of Anchor3D)) As List(Of Anchor3D)
            Dim NL As New List(Of Anchor3D)
            For Each m In L
                Dim NewAn As New Anchor3D
                m.CopyTo(NewAn, True)
                NL.Add(NewAn)
            Next
            Return NL
        End Function
        ''' <summary>
        ''' Maps the start type to the tag of the item the head is on: empty, the start wale tag,
        ''' node N1's tag, the bracing line or its wall segment, the tunnel tag, or the start item
        ''' tag. Lookups that fail return an empty string.
        ''' </summary>
        Public Function returnStartItemTag(ByRef P3 As Project3D_Deep, Optional ByVal GetWallSegmentWherePossible As Boolean = False) As String
            Select Case Me.ConnectedAtStartType
                Case 0
                    Return ""
                Case 1
                    Return Me.StartWalerTag
                Case 2
                    Return P3.NODES(Me.N1).TAG
                Case 3
                    If GetWallSegmentWherePossible = True Then
                        Dim SEG As WallSegment = Me.GetWallSegmentWhereBracingLineBelongs(Me.ConnectBracingLineTagStart, P3.WallPerimeters)
                        If SEG Is Nothing = False Then
                            Return SEG.Tag
                        Else
                            Return ""
                        End If
                    Else
                        Dim L3 As BracingLine3D = Me.GetBracingLineByTag(Me.ConnectBracingLineTagStart, P3.WallPerimeters)
                        If L3 Is Nothing = False Then
                            Return L3.Tag
                        Else
                            Return ""
                        End If
                    End If

                Case 4
                    Return Me.TUNNELTAG
                Case 5
                    Return Me.StartConnectionItemTag
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Re-maps stored indices after a renumbering in which iOriginal(i) holds the old node
        ''' index now found at i. Returns True (deleted) when the start reference is not found. For
        ''' a node start, N1 becomes the new position. For a wale start, the old value found in
        ''' iWaleOriginal is stored in WS_Index1. End references are checked only for node-end
        ''' anchors.
        ''' </summary>
        Public Function Examine_Anchor3D(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iWallPerOriginal() As Integer, ByRef iWaleOriginal() As Integer) As Boolean

            Dim ISDELETED As Boolean = True
            Dim ECC As Integer
            Try
                ECC = NN.Count - 1
            Catch ex As Exception

            End Try

            Try
                ECC = NV.Count - 1
            Catch ex As Exception

            End Try

            ' Example: iOriginal {0,2,5} with N1 5 sets N1 to 2 and goes on to the end check.
            If Me.UseWale1 = False Then
                Try
                    For i = 0 To iOriginal.GetUpperBound(0)
                        If iOriginal(i) = Me.N1 Then
                            Me.N1 = i
                            ISDELETED = False
                            GoTo JumpNE
                        End If
                    Next
                    ISDELETED = True
                Catch ex As Exception
                    ISDELETED = True
                End Try
            Else
                ' The wale branch compares N1 with the old wale indices and stores the matching
                ' old value in WS_Index1.
                Try
                    For i = 0 To iWaleOriginal.GetUpperBound(0)
                        If iWaleOriginal(i) = Me.N1 Then
                            Me.WS_Index1 = iWaleOriginal(i)
                            ISDELETED = False
                            GoTo JumpNE
                        End If
                    Next
                    ISDELETED = True
                Catch ex As Exception
                    ISDELETED = True
                End Try
            End If
            ' Reached only when the start lookup failed; a found start jumps to JumpNE.
            Return ISDELETED

JumpNE:
            ' The end is examined only when the end type is a node; otherwise the start result
            ' stands.
            If Me.UseNode2 = True Then
                If Me.UseWale2 = False Then
                    Try
                        For i = 0 To iOriginal.GetUpperBound(0)
                            If iOriginal(i) = Me.N2 Then
                                Me.N2 = i
                                ISDELETED = False
                                ' Exit Try skips the ISDELETED = True after the loop, so a found
                                ' N2 keeps the result False.
                                Exit Try
                            End If
                        Next
                        ISDELETED = True
                    Catch ex As Exception
                        ISDELETED = True
                    End Try
                Else
                    Try
                        For i = 0 To iWaleOriginal.GetUpperBound(0)
                            If iWaleOriginal(i) = Me.N2 Then
                                Me.WS_Index2 = iWaleOriginal(i)
                                ISDELETED = False
                                Exit Try
                            End If
                        Next
                        ISDELETED = True
                    Catch ex As Exception
                        ISDELETED = True
                    End Try

                End If
            End If

            Return ISDELETED
        End Function
        ''' <summary>
        ''' Appends a copy of this anchor with a fresh project tag (CopyTo is told to keep it). The
        ''' copy is inactive before stage iST and active from iST to nST.
        ''' </summary>
        Public Sub Add_NewAnchor3D(ByRef S As List(Of Anchor3D), ByRef iST As Integer, nST As Integer, ByRef P3 As Project3D_Deep)

            Dim iNEW As Integer = -1
            S.Add(New Anchor3D(True, P3))
            iNEW = S.Count - 1
            Me.CopyTo(S(iNEW), False)

            ' The flags are replaced entirely, so the copy does not inherit this anchor's
            ' activation.
            ReDim S(iNEW).IsActive(nST)
            For j = iST To nST
                S(iNEW).IsActive(j) = True
            Next

            ' Named by 1-based list position: an anchor that becomes item 4 is called "Anchor 5".
            S(iNEW).Name = "Anchor " & iNEW + 1

        End Sub
        ''' <summary>
        ''' Sets Fx for each stage to the larger absolute value of FxST and FxEND; for example, FxST
        ''' -120 and FxEND 80 give 120. The loop follows IsActive's length, so MySupport's arrays
        ''' must be at least that long.
        ''' </summary>
        Public Sub Pass_Fx_AndMaxMinVals()
            'v17.14

            Dim nUP As Integer = Me.IsActive.GetUpperBound(0)

            For i = 0 To nUP
                Me.MySupport.Fx(i) = Math.Max(Math.Abs(Me.MySupport.FxST(i)), Math.Abs(Me.MySupport.FxEND(i)))
            Next

        End Sub
        ''' <summary>
        ''' Maximum of Fx, starting from 0, so all-negative forces give 0. Any error, such as a
        ''' Nothing array, jumps to L0 and returns the value reached so far.
        ''' </summary>
        Public Function Return_MaxFX() As Double
            'v17.14
            On Error GoTo L0
            Dim MAXST1 As Double
            Dim nUP As Integer = Me.MySupport.Fx.GetUpperBound(0)
            For i = 0 To nUP
                MAXST1 = Math.Max(MAXST1, Me.MySupport.Fx(i))
            Next
L0:
            Return MAXST1

        End Function
        ''' <summary>
        ''' Largest per-anchor maximum over the list; a Nothing or empty list gives 0.
        ''' </summary>
        Public Shared Function Return_MaxFX(ByRef S3 As List(Of Anchor3D)) As Double
            'v17.14
            Dim MAXWALERST1 As Double
            If S3 Is Nothing = False Then
                For i = 0 To S3.Count - 1
                    MAXWALERST1 = Math.Max(MAXWALERST1, S3(i).Return_MaxFX)
                Next
            End If

            Return MAXWALERST1
        End Function

        ''' <summary>
        ''' Plan angle of the start or end wale, chosen by IsStartB, from FindAnglefromX on its N2
        ''' and N1 nodes. With AutoAngle it turns by -90 degrees plus angleB; otherwise it is angleB
        ''' alone in radians. GetEndNodes turns the same wale angle by +90 degrees, so the two
        ''' directions differ by 180 degrees.
        ''' </summary>
        Public Function MyAngle(ByRef NN As List(Of NODE), ByRef WS As List(Of WaleSegment), ByRef IsStartB As Boolean) As Double
            'Version 14.0
            'Assume that line always starts from second node and goes upward!!!!!!


            Dim TargetIndex As Integer
            If IsStartB = True Then
                TargetIndex = Me.WS_Index1
            Else
                TargetIndex = Me.WS_Index2
            End If

            'first find the correct angle

            Dim MyTempAngle As Double
            MyTempAngle = FindAnglefromX(NN(WS(TargetIndex).N2).X, NN(WS(TargetIndex).N2).Y, NN(WS(TargetIndex).N1).X, NN(WS(TargetIndex).N1).Y)
            ' Without AutoAngle the wale angle computed above is discarded.
            If Me.AutoAngle = True Then
                'SELECT SECOND NODE WITH FARTHEST XOFF!!!
                MyTempAngle += -PI / 2                    'rotate vertical to the object
                MyTempAngle += Me.angleB * PI / 180    'add Beta angle
            Else
                MyTempAngle = Me.angleB * PI / 180    'add Beta angle
            End If

            Return MyTempAngle

        End Function
        ''' <summary>
        ''' Scales Lfix, Lfree, Xoff1 and Xoff2 by U.L, optionally rounds them to U.rL decimals, and
        ''' scales X_START and X_END. Angles and InstallTolerance, a percentage, are left as they
        ''' are.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Me.Lfix *= U.L
            Me.Lfree *= U.L
            Me.Xoff1 *= U.L
            Me.Xoff2 *= U.L

            If DoRound = True Then
                Me.Lfix = Math.Round(Me.Lfix, U.rL)
                Me.Lfree = Math.Round(Me.Lfree, U.rL)
                Me.Xoff1 = Math.Round(Me.Xoff1, U.rL)
                Me.Xoff2 = Math.Round(Me.Xoff2, U.rL)
            End If
            If Me.X_END Is Nothing = False Then
                Me.X_END.ModifyUnits(U.L, False)
            End If

            If Me.X_START Is Nothing = False Then
                Me.X_START.ModifyUnits(U.L, False)
            End If

        End Sub

        ''' <summary>
        ''' Finds the design section from the wall segment the anchor is on, found from the bracing
        ''' line tag or the start wale, and prefers the segment's custom section. It then runs the
        ''' per-stage check for every IsActive entry and stores the maxima with
        ''' SetMaxMinStressChecks.
        ''' </summary>
        Public Sub PerformStructuralChecks(ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)

            '19052022
            Dim SEG_INDEX As Integer
            Dim WP_INDEX As Integer
            Dim iTEMP As Integer

            ' A bracing-line start looks its segment up by tag; any other start relies on
            ' WS_Index1 being a valid wale index.
            If Me.ConnectToBracingLineStart = True Then
                WP_INDEX = Project3D_Utilities.BracingLineUtilities.GetWallPerimeterAndSegByTag(Me.ConnectBracingLineTagStart, SEG_INDEX, P3.WallPerimeters, iTEMP)
            Else
                WP_INDEX = P3.WaleSegments(Me.WS_Index1).WP_Index
                SEG_INDEX = P3.WaleSegments(Me.WS_Index1).WS_Index
            End If

            Dim iDS As Integer
            ' A segment with UseCustomDS uses its own design section index instead of the
            ' perimeter's.
            If P3.WallPerimeters(WP_INDEX).SEGS(SEG_INDEX).UseCustomDS = True Then
                iDS = P3.WallPerimeters(WP_INDEX).SEGS(SEG_INDEX).DSindex
            Else
                iDS = P3.WallPerimeters(WP_INDEX).DS_Index
            End If


            ' The design section's boring and the project soils are passed to every stage.
            Dim nST As Integer = Me.IsActive.GetUpperBound(0)
            For iST = 0 To nST
                PerformStructuralChecks(iST, MyIndex, P3.WallPerimeters, P3.WaleSegments, P3.DesignSections(iDS), P3.Borings(P3.DesignSections(iDS).BoringIndex), P3.Soils, P3)

            Next

            Me.SetMaxMinStressChecks()

        End Sub

        ''' <summary>
        ''' Copies the geometry into MySupport, chooses the resistance factors from the stage's
        ''' soil-code settings, and passes everything to Support_New.PerformTiebackChecks, which
        ''' writes the results back into MySupport.
        ''' </summary>
        Public Sub PerformStructuralChecks(ByRef MyN As Integer, ByRef MyIndex As Integer, ByRef WP As List(Of WallPerimeter), ByRef W3 As List(Of WaleSegment), ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep)


            Dim myWarning As String = " "
            Dim counDIM As String = " "
            Dim MyComment As String = ""
            Dim ds_PIle_index As Integer

            Dim SoilCode0 As General_SoilCode = New General_SoilCode
            Reset_SoilCode(SoilCode0)

            ' ds_PIle_index is never assigned, so the wall X always comes from staging 0.
            Me.MySupport.Lfix = Me.Lfix
            Me.MySupport.Lfree = Me.Lfree
            Me.MySupport.Angle = Me.angleZ
            Me.MySupport.X = DS.Staging(ds_PIle_index).MyWall.X

            If Me.ConnectToBracingLineStart = False Then
                Me.MySupport.Z = W3(Me.WS_Index1).Z
            Else
                Me.MySupport.Z = Me.X_START.Z
            End If


            Me.MySupport.WallIndexEnd = -1

            ' The stage is clamped to the design section's stage count.
            Dim iST As Integer = Math.Min(MyN, DS.GetNumberOfStages)

            Dim iP As Integer = DS.Return_CurrentUserSoilCode

            DS.Return_TempUserCode(iST, iP, SoilCode0)
            Dim FS_Temp = 1.0
            Dim GammaM_Temp As Double = 1.0

            Dim my_Gamma_B_tempR As Double = 1.0
            Dim my_Gamma_ST_tempR As Double = 1.0

            Dim FS_Live = MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex).FS_Live
            Dim FS_Dead = MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex).FS_Dead

            Dim Q_SKIN As Double = 1.0
            ' Q_SKIN takes the code's skin factor when the stage uses a soil code or multiple
            ' codes; otherwise it stays 1.
            If DS.Staging(0).S(iST).UseMultipleCodes = True Or DS.Staging(0).S(iST).SoilCode_Use = True Then
                Dim F_ANCH_T As Double = SoilCode0.S(0).F_ANCH_T
                Dim F_ANCH_P As Double = SoilCode0.S(0).F_ANCH_P
                Dim F_LV As Double = SoilCode0.S(0).F_LV
                Dim F_LP As Double = SoilCode0.S(0).F_LP
                Dim UseWallFS As Boolean = SoilCode0.S(0).UseWallFS
                Dim F_WALL As Double = SoilCode0.S(0).F_Wall
                Q_SKIN = SoilCode0.S(0).F_Qskin
            End If


            Try
                ' A selected soil code supplies GammaB and GammaST from pile resistance set 2 for
                ' the case's combination, and multiple codes override them with the first entries
                ' of the temporary code. Any lookup error leaves both factors at 1.
                If DS.Staging(0).S(iST).SoilCode_Use = True Then
                    my_Gamma_B_tempR = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(iST).SoilCode_Index).PileR(2).GammaB(MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(iST).SoilCode_Case).RcombPiles)
                    my_Gamma_ST_tempR = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(iST).SoilCode_Index).PileR(2).GammaST(MOD_SoilCodes.SoilCodes(DS.Staging(0).S(iST).SoilCode_Index).S(DS.Staging(0).S(iST).SoilCode_Case).RcombPiles)
                End If

                If DS.Staging(0).S(iST).UseMultipleCodes = True Then

                    my_Gamma_B_tempR = SoilCode0.PileR(2).GammaB(0)
                    my_Gamma_ST_tempR = SoilCode0.PileR(2).GammaST(0)
                End If
            Catch ex As Exception

            End Try

            ' GammaM_Temp stays 1.0 and the boolean argument is False for every stage.
            Dim MySupportNEW As New Support_New
            MySupportNEW.PerformTiebackChecks(Me.MySupport, MyIndex, iST, DS, Q_SKIN, SoilCode0, False, my_Gamma_B_tempR, my_Gamma_ST_tempR, GammaM_Temp, DS.Staging(0).MyWall, MySoils, MyB, DS.UseCustomLineMode, MyComment, myWarning, counDIM, P3)


        End Sub

        ''' <summary>
        ''' Maxima over all stages of the overall, STR and GEO ratio arrays. Each starts from 0, so
        ''' negative ratios give 0.
        ''' </summary>
        Public Sub SetMaxMinStressChecks()
            Dim SFg As Double
            Dim SFs As Double
            Dim SF As Double

            For i = 0 To IsActive.GetUpperBound(0)
                SFg = Math.Max(Me.MySupport.StressCheck(i), SFg)
                SFs = Math.Max(Me.MySupport.StressCheckSTR(i), SFs)
                SF = Math.Max(Me.MySupport.StressCheckGEO(i), SF)
            Next
            Me.MySupport.StressCheckMax = SFg
            Me.MySupport.StressCheckMaxSTR = SFs
            Me.MySupport.StressCheckMaxGEO = SF
        End Sub

        ''' <summary>
        ''' Returns the strand color, or, when MyDrawResults(25) is set and the frame is calculated,
        ''' the stress color for the clamped stage in mode 1; ReturnGEOcolor uses mode 2 and the
        ''' fixed color.
        ''' </summary>
        Function ReturnSTRcolor(ByRef MyN As Integer, ByRef TB As Tieback, ByRef MyDrawResults() As Boolean, ByRef Frame3DIsCalculated As Boolean) As Color

            Dim MyColor As Color = TB.StrandColor
            If MyDrawResults(25) = True And Frame3DIsCalculated = True Then
                Dim iST As Integer = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
                MyColor = DrawDeepEX2D.SupportStressColor(Me.MySupport, iST, 1, 0)

            End If

            Return MyColor
        End Function
        Function ReturnGEOcolor(ByRef MyN As Integer, ByRef TB As Tieback, ByRef MyDrawResults() As Boolean, ByRef Frame3DIsCalculated As Boolean) As Color
            Dim MyColor As Color = TB.FixColor
            If MyDrawResults(25) = True And Frame3DIsCalculated = True Then


                Dim iST As Integer = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
                MyColor = DrawDeepEX2D.SupportStressColor(Me.MySupport, iST, 2, 0)

            End If

            Return MyColor

        End Function
        ''' <summary>
        ''' Raises Fx for each stage to at least FxST and FxEND. The values are compared signed,
        ''' unlike Pass_Fx_AndMaxMinVals, which compares absolute values.
        ''' </summary>
        Public Sub PassMaxForces()
            For i = 0 To Me.IsActive.GetUpperBound(0)
                Me.MySupport.Fx(i) = Math.Max(Me.MySupport.Fx(i), Me.MySupport.FxST(i))
                Me.MySupport.Fx(i) = Math.Max(Me.MySupport.Fx(i), Me.MySupport.FxEND(i))

            Next
        End Sub

        ''' <summary>
        ''' Writes the stage's GEO and STR ratios at the end point, rotated by MyTheta. It draws
        ''' only when the frame is calculated, MyDrawResults(25) is set and Show_MinMax is on.
        ''' </summary>
        Private Sub DrawStressCheck(ByRef g As Graphics,
            ByRef MyN As Integer, ByRef MyTheta As Double,
            ByRef MyX3 As Integer, ByRef MyY3 As Integer, ByRef MyDrawResults() As Boolean, ByRef Frame3DisCalculated As Boolean)

            If Frame3DisCalculated = False Then Return
            If MyDrawResults(25) = False Then Return
            If Show_MinMax = False Then Return

            Dim MYSTR As String = Return_Stress_String(MyN, 0)

            RotateString(g, MYSTR, MyTheta, MyX3, MyY3, MyFontMedium)

        End Sub
        ''' <summary>
        ''' StressResultB picks the values: 0 for stage MyN, 1 for this anchor's maxima, 2 for the
        ''' global maxima. Any other value returns the bare labels; the two lines are joined by
        ''' vbCrLf.
        ''' </summary>
        Private Function Return_Stress_String(ByRef MyN As Integer, ByRef StressResultB As Integer) As String

            Dim MyString1 As String = "GEO= "
            Dim MyString2 As String = "STR= "
            Select Case StressResultB
                Case 0 'minima comparison
                    MyString1 &= Math.Round(Me.MySupport.StressCheckGEO(MyN), 3)
                    MyString2 &= Math.Round(Me.MySupport.StressCheckSTR(MyN), 3)

                Case 1 'Maxima of this tieback
                    MyString1 &= Math.Round(Me.MySupport.StressCheckMaxGEO, 3)
                    MyString2 &= Math.Round(Me.MySupport.StressCheckMaxSTR, 3)

                Case 2 'Global Minimum
                    MyString1 &= Math.Round(Me.MySupport.StressCheckMaxGEOGlobal, 3)
                    MyString2 &= Math.Round(Me.MySupport.StressCheckMaxSTRGlobal, 3)
            End Select

            Return MyString1 & vbCrLf & MyString2

        End Function
        ''' <summary>
        ''' Fills a table of seven columns (index 0 to 6) with one row per stage, after two header
        ''' rows when OptHeaderB is set. Example: three stages with headers give rows 0 to 4.
        ''' Inactive stages show a dash in every column except the stage name.
        ''' </summary>
        Public Sub GenerateSummaryTable(ByRef S As String(,), ByRef OptHeaderB As Boolean, ByRef MyI As ProjectInformation)
            Dim nST = Me.IsActive.GetUpperBound(0)
            Dim j As Integer
            Dim iup As Integer
            Dim c As Integer
            ' c is the header offset: 2 with headers, 0 without, so data row j is stage j - c.
            If OptHeaderB = True Then c = 2
            ReDim S(6, nST + c)
            If OptHeaderB = True Then
                j = 0
                S(0, j) = "Stage"
                S(1, j) = "Axial force"
                S(2, j) = "Cap. STR"
                S(3, j) = "Cap. GEO"
                S(4, j) = "RAT"
                S(5, j) = "RAT GEO"
                S(6, j) = "RAT STR"
                j = 1
                S(0, j) = "Name"
                S(1, j) = "(" & MyI.UnitF & ")"
                S(2, j) = "(" & MyI.UnitF & ")"
                S(3, j) = "(" & MyI.UnitF & ")"
                S(4, j) = "-"
                S(5, j) = "-"
                S(6, j) = "-"
            End If

            For i = 0 To nST
                j = i + c

                S(0, j) = "Stage " & i

                ' Forces and capacities are rounded to RoundF; ratios to three decimals.
                If Me.IsActive(i) = True Then
                    S(1, j) = Math.Round(Me.MySupport.Fx(i), MyI.RoundF)
                    S(2, j) = Math.Round(Me.MySupport.PallSTR(i), MyI.RoundF)
                    S(3, j) = Math.Round(Me.MySupport.PallGEO(i), MyI.RoundF)
                    S(4, j) = Math.Round(Me.MySupport.StressCheck(i), 3)
                    S(5, j) = Math.Round(Me.MySupport.StressCheckGEO(i), 3)
                    S(6, j) = Math.Round(Me.MySupport.StressCheckSTR(i), 3)

                Else
                    iup = S.GetUpperBound(0)
                    For jj = 1 To iup
                        S(jj, j) = "-"
                    Next
                End If

            Next


        End Sub
        ''' <summary>
        ''' Builds a per-anchor table with eight columns. With OptShowAll every anchor gets a row.
        ''' Otherwise a counting pass and then a filling pass keep only anchors whose start or end
        ''' wale Z lies within 0.5 of Zlowest. The force column shows the maximum of Fx.
        ''' </summary>
        Public Shared Sub GenerateSummaryTable(ByRef S As String(,), ByRef OptHeaderB As Boolean, ByRef STR3D As List(Of Anchor3D), ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef P3 As Project3D_Deep)
            Dim j As Integer
            Dim c As Integer
            If STR3D Is Nothing = False Then
                If OptShowAll = True Then
                    If OptHeaderB = True Then c = 2

                    Dim nUP As Integer = STR3D.Count - 1
                    ReDim S(7, nUP + c)
                    If OptHeaderB = True Then
                        j = 0
                        S(0, j) = "Anchor"
                        S(1, j) = "Free Length"
                        S(2, j) = "Fixed Length"
                        S(3, j) = "Section"
                        S(4, j) = "Axial force"
                        S(5, j) = "RAT"
                        S(6, j) = "RAT GEO"
                        S(7, j) = "RAT STR"
                        j = 1
                        S(0, j) = "Name"
                        S(1, j) = "(" & P3.GeneralInfo.UnitL & ")"
                        S(2, j) = "(" & P3.GeneralInfo.UnitL & ")"
                        S(3, j) = "Name"
                        S(4, j) = "(" & P3.GeneralInfo.UnitF & ")"
                        S(5, j) = "-"
                        S(6, j) = "-"
                        S(7, j) = "-"
                    End If

                    Dim TempForce As Double
                    For i = 0 To nUP
                        j = i + c
                        S(0, j) = STR3D(i).Name
                        S(1, j) = Math.Round(STR3D(i).MySupport.Lfree, 3)
                        S(2, j) = Math.Round(STR3D(i).MySupport.Lfix, 3)
                        S(3, j) = P3.Tiebacks(STR3D(i).TB_Index).Name
                        TempForce = Array_FindMax(STR3D(i).MySupport.Fx)
                        S(4, j) = Math.Round(TempForce, P3.GeneralInfo.RoundF)
                        S(5, j) = Math.Round(STR3D(i).MySupport.StressCheckMax, 3)
                        S(6, j) = Math.Round(STR3D(i).MySupport.StressCheckMaxGEO, 3)
                        S(7, j) = Math.Round(STR3D(i).MySupport.StressCheckMaxSTR, 3)


                    Next
                Else
                    ' Only wale-connected anchors can pass the elevation filter; bracing-line and
                    ' node anchors never get a row here.
                    Dim iCount As Integer = -1
                    Dim bIsvalid As Boolean
                    Dim DZlowest As Double = 0.5
                    For i = 0 To STR3D.Count - 1
                        bIsvalid = False
                        If STR3D(i).UseWale1 = True Then
                            If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WS_Index1).Z, Zlowest, DZlowest) = True Then
                                bIsvalid = True
                            End If
                        End If
                        If STR3D(i).UseWale2 = True Then
                            If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WS_Index2).Z, Zlowest, DZlowest) = True Then
                                bIsvalid = True
                            End If

                        End If
                        If bIsvalid = True Then
                            iCount += 1
                        End If
                    Next
                    ' The row upper bound is the last match index (-1 when there are none) plus
                    ' the header rows. Example: three matches with headers give 4, with rows 0-1
                    ' as headers and rows 2-4 as data.
                    If OptHeaderB = True Then c = 2
                    Dim iFinalCount As Integer = iCount + c

                    ReDim S(7, iFinalCount)
                    iCount = -1
                    If OptHeaderB = True Then
                        iCount = 0
                        S(0, iCount) = "Anchor"
                        S(1, iCount) = "Free Length"
                        S(2, iCount) = "Fixed Length"
                        S(3, iCount) = "Section"
                        S(4, iCount) = "Axial force"
                        S(5, iCount) = "RAT"
                        S(6, iCount) = "RAT GEO"
                        S(7, iCount) = "RAT STR"
                        iCount = 1
                        S(0, iCount) = "Name"
                        S(1, iCount) = "(" & P3.GeneralInfo.UnitL & ")"
                        S(2, iCount) = "(" & P3.GeneralInfo.UnitL & ")"
                        S(3, iCount) = "Name"
                        S(4, iCount) = "(" & P3.GeneralInfo.UnitF & ")"
                        S(5, iCount) = "-"
                        S(6, iCount) = "-"
                        S(7, iCount) = "-"
                    End If

                    Dim TempForce As Double
                    ' The second pass repeats the same test, so the rows written match the count.
                    For i = 0 To STR3D.Count - 1
                        bIsvalid = False
                        If STR3D(i).UseWale1 = True Then
                            If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WS_Index1).Z, Zlowest, DZlowest) = True Then
                                bIsvalid = True
                            End If
                        End If
                        If STR3D(i).UseWale2 = True Then
                            If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WS_Index2).Z, Zlowest, DZlowest) = True Then
                                bIsvalid = True
                            End If

                        End If
                        If bIsvalid = True Then

                            iCount += 1
                            S(0, iCount) = STR3D(i).Name
                            S(1, iCount) = Math.Round(STR3D(i).MySupport.Lfree, 3)
                            S(2, iCount) = Math.Round(STR3D(i).MySupport.Lfix, 3)
                            S(3, iCount) = P3.Tiebacks(STR3D(i).TB_Index).Name
                            TempForce = Array_FindMax(STR3D(i).MySupport.Fx)
                            S(4, iCount) = Math.Round(TempForce, P3.GeneralInfo.RoundF)
                            S(5, iCount) = Math.Round(STR3D(i).MySupport.StressCheckMax, 3)
                            S(6, iCount) = Math.Round(STR3D(i).MySupport.StressCheckMaxGEO, 3)
                            S(7, iCount) = Math.Round(STR3D(i).MySupport.StressCheckMaxSTR, 3)

                        End If

                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Adds this anchor's quantities to the stage totals: soil and rock length, steel weight,
        ''' grout volume and header count. When OptAddToCost is set it also adds installation,
        ''' material and header costs.
        ''' </summary>
        Public Sub Cost_AddQuantities(ByRef MyTB As Tieback, ByRef MyI As ProjectInformation,
                                      ByRef STC As StageCost, ByRef C As COST, ByRef B As Boring, ByRef OptAddToCost As Boolean, ByRef P3 As Project3D_Deep)



            ' The g_dens factor is 7.85, or 0.245 in imperial units; Sfg is 1000 in both.
            Dim g_dens As Double = 7.85
            Dim Sfg As Double = 1000
            If MyI.UnitSystem = UnitsImperial Then
                g_dens = 0.245
                Sfg = 1000
            End If

            Dim L_rock As Double
            Dim L_soil As Double

            Dim nHeaders As Integer = 1
            Dim bNOINJECTION As Boolean

            ' The rock length uses the start wale's Z as the head elevation, or 0 for any other
            ' start.
            Dim wnelev As Double = 0
            'correct
            If Me.UseWale1 = True Then
                wnelev = P3.WaleSegments(Me.WS_Index1).Z
            End If
            '170923
            L_rock = Calculate_TiebackRock_L(B, Me.Lfree, Me.Lfix, wnelev, Me.angleZ, P3.GeneralInfo, P3)
            ' The soil length is the total length minus the rock portion returned by
            ' Calculate_TiebackRock_L.
            L_soil = Me.Lfree + Me.Lfix - L_rock
            ' An anchor ending on a wale, or with WS_Index2 above 0, counts only its free length
            ' in soil, no grout or spacers, and two headers; its rock length is kept as computed.
            If Me.UseWale2 = True Or Me.WS_Index2 > 0 Then
                L_soil = Me.Lfree
                bNOINJECTION = True

                nHeaders = 2
            End If

            ' Steel weight is Afree*ConvDX^2 times the total length times g_dens. Fixed-length
            ' grout is the annulus Afix-Afree times Lfix, increased by grout_Over percent; a
            ' grout_Over of 10 multiplies it by 1.1.
            Dim TB_W_Steel_Free As Double = MyTB.Afree * MyI.ConvDX ^ 2 * (Me.Lfix + Me.Lfree) * g_dens
            Dim TB_W_Grout_Fix As Double = MyI.ConvDX ^ 2 * (MyTB.Afix - MyTB.Afree) * Me.Lfix * (1 + C.C_TB.grout_Over / 100)
            Dim V_SPACERS As Double = MyI.ConvDX ^ 2 * ((PI * (MyTB.Dfix ^ 2) / 4) - MyTB.Afree)

            If bNOINJECTION = True Then
                TB_W_Grout_Fix = 0
                V_SPACERS = 0
            End If
            ' The free length adds the spacer area pi*Dfix^2/4 - Afree per unit length, which is
            ' zero for anchors without injection.
            TB_W_Grout_Fix += V_SPACERS * Me.Lfree  'spacers in free length

            STC.Qtb_Lsoil += L_soil
            STC.Qtb_Lrock += L_rock

            STC.Qtb_Wsteel += TB_W_Steel_Free
            STC.Qtb_Vgrout += TB_W_Grout_Fix

            STC.Qtb_Nheader += nHeaders

            If OptAddToCost = True Then

                Dim m_Size As Double
                ' Size factor f*(Dfix/ST_D)^m. Example: f 1, Dfix twice ST_D and m 0.5 give about
                ' 1.41, applied to both the soil and rock installation costs.
                If C.C_TB.UseSizeFactors = True Then
                    m_Size = C.C_TB.f * (P3.Tiebacks(Me.TB_Index).Dfix / C.C_TB.ST_D) ^ C.C_TB.m
                Else
                    m_Size = 1.0
                End If

                ' The unit installation costs are picked by the cost setup's soil and rock types.
                Dim C_INSTALL_SOIL As Double = C.C_TB.SC(C.C_TB.S_Type)
                Dim C_INSTALL_Rock As Double = C.C_TB.RC(C.C_TB.R_Type)


                STC.CTB_INST_Rock += m_Size * C_INSTALL_Rock * L_rock
                STC.Ctb_INST_Soil += m_Size * C_INSTALL_SOIL * L_soil

                Dim FY_strand As Double = P3.Tiebacks(Me.TB_Index).Fy
                Dim C_strand_MAT As Double
                Dim pRoSTEEL As Double = 7860
                Dim TB_W As Double

                Dim ExtraRatio As Double = 1

                ' ExtraRatio scales the strand limits by the ratio of two UnitConvert E values
                ' outside imperial units, and is 1 in imperial units.
                If MyI.UnitSystem <> UnitsImperial Then
                    ExtraRatio = UnitConvert(0).E / UnitConvert(MyI.UnitSystem - 1).E

                End If

                ' Strand band from Fy against scaled limits 65, 90 and 175: band 0 up to 65, 1 up
                ' to 90, 2 up to 175, and 3 above.
                Dim STRAND_TYPE As Integer
                If FY_strand <= 65 * ExtraRatio Then STRAND_TYPE = 0
                If FY_strand > 65 * ExtraRatio And FY_strand <= 90 * ExtraRatio Then STRAND_TYPE = 1
                If FY_strand > 90 * ExtraRatio And FY_strand <= 175 * ExtraRatio Then STRAND_TYPE = 2
                If FY_strand > 175 * ExtraRatio Then STRAND_TYPE = 3

                C_strand_MAT = C.C_TB.Strand_MAT(STRAND_TYPE)

                ' TB_W starts at 0, so it equals the band's unit price times the steel weight. The
                ' steel cost then multiplies it by that price again and by Sfg.
                TB_W += C_strand_MAT * TB_W_Steel_Free

                STC.Ctb_MAT_Steel += TB_W * C_strand_MAT * Sfg
                STC.Ctb_MAT_Grout += TB_W_Grout_Fix * C.C_TB.grout_MAT
                STC.Ctb_INST_Grout += TB_W_Grout_Fix * C.C_TB.grout_INST


                ' The header cost counts one or two headers per anchor, as set above.
                If C.C_TB.Use_Header = True Then
                    STC.Ctb_MAT_Header += nHeaders * C.C_TB.Header
                End If


            End If

        End Sub

        ''' <summary>
        ''' After node NodeDelIndx1 is removed, N1 and N2 drop by one when they pointed past it.
        ''' Example: deleting node 3 turns 5 into 4 and leaves 2 unchanged. For wale connections the
        ''' shift applies only when the wale's IsVar1 matches IsVAR and the wale's own N1 or N2 lies
        ''' past the deleted node.
        ''' </summary>
        Public Sub ReadjustForDeletedNode(ByRef NodeDelIndx1 As Integer, ByRef IsVAR As Boolean, ByRef WL3 As List(Of WaleSegment))

            '30.5.2014 FOR POINTS
            If Me.UseWale1 = True Then
                If WL3(Me.WS_Index1).IsVar1 = IsVAR Then
                    If WL3(Me.WS_Index1).N1 > NodeDelIndx1 Then
                        Me.N1 -= 1
                    End If
                End If
            Else
                If Me.N1 > NodeDelIndx1 Then
                    Me.N1 -= 1
                End If
            End If


            If Me.UseWale2 = True Then
                If WL3(Me.WS_Index2).IsVar1 = IsVAR Then
                    If WL3(Me.WS_Index2).N2 > NodeDelIndx1 Then
                        Me.N2 -= 1
                    End If
                End If
            Else
                If Me.N2 > NodeDelIndx1 Then
                    Me.N2 -= 1
                End If
            End If

        End Sub
        ''' <summary>
        ''' Applies the single-anchor version to every anchor in A3. It is an instance method but
        ''' does not use Me.
        ''' </summary>
        Public Sub ReadjustForDeletedNode(ByRef NodeDelIndx1 As Integer, ByRef IsVAR As Boolean, ByRef WL3 As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D))
            If A3 Is Nothing = False Then
                For i = 0 To A3.Count - 1
                    A3(i).ReadjustForDeletedNode(NodeDelIndx1, IsVAR, WL3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Copies the wale segment's activation flags into IsActive through Array_Copy.
        ''' </summary>
        Public Sub ResetActivationsFromWaler(ByRef WP As WaleSegment)
            Array_Copy(WP.IsActive, Me.IsActive, -1)
        End Sub
        ''' <summary>
        ''' Creates nST+1 flags, False before Nact and True from Nact on. Example: nST 4 and Nact 2
        ''' give F,F,T,T,T. An Nact above nST leaves all flags False.
        ''' </summary>
        Public Sub ResetActivations(ByRef nST As Integer, ByRef Nact As Integer)
            ReDim Me.IsActive(nST)
            If Nact <= nST Then
                For i = Nact To nST
                    Me.IsActive(i) = True
                Next
            End If
        End Sub

        ''' <summary>
        ''' Clamps to the last flag. Unlike GetActiveState, it needs IsActive to exist.
        ''' </summary>
        Public Function ReturnIsActive(ByRef MyN As Integer) As Boolean
            Dim iST As Integer = Math.Min(Me.IsActive.GetUpperBound(0), MyN)
            Return Me.IsActive(iST)
        End Function
        ''' <summary>
        ''' Lists the indices of True flags. When ExtendToNstages is nonzero and the last flag is
        ''' True, the stages after the array up to Nstages are added as well. Example: flags {F,T}
        ''' with Nstages 3 give 1, 2, 3.
        ''' </summary>
        Public Function ReturnListOfActiveStages(Optional ByVal ExtendToNstages As Integer = 0, Optional ByVal Nstages As Integer = 0) As List(Of Integer)
            Dim L As New List(Of Integer)
            For i = 0 To Me.IsActive.GetUpperBound(0)
                If Me.IsActive(i) = True Then
                    L.Add(i)
                End If
            Next
            If ExtendToNstages <> 0 Then
                Dim nActive As Integer = Me.IsActive.GetUpperBound(0)
                If Me.IsActive(nActive) = True And Nstages > nActive Then
                    For i = nActive + 1 To Nstages
                        L.Add(i)
                    Next
                End If
            End If
            Return L
        End Function
        ''' <summary>
        ''' Load the anchor takes from its bracing line. Its tributary span runs from halfway to the
        ''' previous braced position (or 0) to halfway to the next one (or the line's X extent x2).
        ''' IntegrateLoad sums the load over that span, and the result is divided by
        ''' |cos(inclination) * cos(plan deviation)|.
        ''' </summary>
        Function AnchorsLoadOnBracingLine(ByRef MyN As Integer, ByRef A3 As List(Of Anchor3D), ByRef BL3 As BracingLine3D, ByRef NN As List(Of NODE), ByRef WP As List(Of WallPerimeter), ByRef WS As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef DS() As DesignSection, ByRef P3 As Project3D_Deep) As Double

            Dim x2 As Double = BL3.PT(BL3.PT.Count - 1).X - BL3.PT(0).X
            Dim xstart As Double = BL3.PT(0).X
            Dim L12, L22 As Double
            Dim X1 As Double
            Dim TRIB1, TRIB2 As Double

            'direct load
            If Me.X_START.X > x2 Then Return 0


            ' Anchors whose stored distance lies outside 0 to x2 take no load.
            If Me.X_START.X < 0 Then Return 0

            X1 = Me.X_START.X
            ' Example: a previous braced position at 2 and the anchor at 6 start the span at 4.
            ' With no previous position the span starts at 0.
            If Project3D_Utilities.BracingLineUtilities.BraceLineFindPreviousBracedPositionOnLine(MyN, Me.ConnectBracingLineTagStart, Me.X_START.X, WS, A3, S3, L12, xstart, False) = True Then
                TRIB1 = (L12 + Me.X_START.X) / 2
            Else
                TRIB1 = 0
            End If

            ' With no next braced position the span ends at x2, the full extent of the line.
            If Project3D_Utilities.BracingLineUtilities.BraceLineFindNextBracedPositionOnLine(MyN, Me.ConnectBracingLineTagStart, x2, Me.X_START.X, WS, A3, S3, L22, False) = True Then
                TRIB2 = (L22 + Me.X_START.X) / 2
            Else
                TRIB2 = x2
            End If

            ' The span limits are distances along the line, in the same measure as X_START.X.
            Dim load As Double = BL3.IntegrateLoad(DS, MyN, TRIB1, TRIB2)

            Dim THETAa = Mod_Math.RAD(Me.angleZ)
            Dim THETAleader = BL3.AngleFromX(0)
            Dim COSA As Double = 1.0
            Dim START_APO As Double

            Dim NODES As List(Of NODE) = GetStartEndNodes(DS, NN, 0, WS, WP, True, P3)
            ' The plan deviation compares the line's perpendicular with the anchor's direction
            ' taken from its end and head points.
            Dim START_APO_ANGLE = FindAnglefromX(NODES(2), NODES(0))
            'Find NODE at distance
            START_APO_ANGLE = THETAleader + PI / 2 - START_APO_ANGLE
            ' Example: a load of 100 with angleZ 20 and a plan cosine of 1 gives about 106.4. A
            ' deviation of exactly 90 degrees makes the divisor zero.
            Return load * (1 / (Math.Abs(Math.Cos(THETAa) * Math.Cos(START_APO_ANGLE))))

        End Function
        ''' <summary>
        ''' Head Z from GetStartEndNodes, which also refreshes DrawNodes. An empty node list makes
        ''' the index 0 throw.
        ''' </summary>
        Public Function GetStartElev(ByRef DS() As DesignSection, ByRef NN As List(Of NODE), ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef OptionSetAllNodes As Boolean, ByRef P3 As Project3D_Deep) As Double
            Return GetStartEndNodes(DS, NN, iOFF, WS, WP, OptionSetAllNodes, P3)(0).Z
        End Function

        ''' <summary>
        ''' Outside timeline mode, an anchor on a wale that is not user-activated follows the wale.
        ''' It uses the design-section support's flags when the wale is also not user-activated and
        ''' has a support index, and the wale's own flags otherwise. All other anchors use IsActive.
        ''' Stages are clamped to the last flag, and any exception returns False.
        ''' </summary>
        Public Function SupportIsActive(MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef DS() As DesignSection) As Boolean
            Try
                ' With a Nothing DS, the wale branch falls back to the anchor's own flags.
                If Project3D_Deep.Show_Anchors3D_TimeLine = False Then
                    If Me.UserActive = False And Me.UseWale1 = True Then
                        If DS Is Nothing = False Then
                            Dim iDS As Integer = WP(WL(Me.WS_Index1).WP_Index).DS_Index
                            Dim iSP As Integer = WL(Me.WS_Index1).SP_Index
                            If WL(Me.WS_Index1).UserActive = False And iSP >= 0 Then
                                Dim tmpN As Integer = Math.Min(MyN, DS(iDS).Supports(iSP).IsActive.GetUpperBound(0))
                                Return DS(iDS).Supports(iSP).IsActive(tmpN)
                            Else
                                Dim tmpN As Integer = Math.Min(MyN, WL(Me.WS_Index1).IsActive.GetUpperBound(0))
                                Return WL(Me.WS_Index1).IsActive(tmpN)

                            End If

                        Else
                            Dim [iN] As Integer = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
                            Return Me.IsActive([iN])
                        End If
                    Else
                        Dim [iN] As Integer = Math.Min(MyN, Me.IsActive.GetUpperBound(0))
                        Return Me.IsActive([iN])

                    End If
                Else
                    ' Timeline mode ignores the stage and every flag array.
                    If Me.TimeLineActiveState > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Catch ex As Exception

            End Try
            Return False

        End Function

        ''' <summary>
        ''' Exact, case-sensitive tag comparison; returns the first match or Nothing. The name
        ''' lookup below works the same way.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of Anchor3D), ByRef ValTag As String) As Anchor3D
            For Each S In ST3
                If S.Tag = ValTag Then
                    Return S
                End If
            Next

            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the zero-based position of the first matching tag, or -1.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef ST3 As List(Of Anchor3D), ByRef ValTag As String) As Integer
            Dim c As Integer = -1
            For Each S In ST3
                c += 1
                If S.Tag = ValTag Then

                    Return c
                End If
            Next

            Return -1
        End Function
        Public Shared Function ReturnFromName(ByRef ST3 As List(Of Anchor3D), ByRef ValName As String) As Anchor3D
            For Each S In ST3
                If S.Name = ValName Then
                    Return S
                End If
            Next

            Return Nothing
        End Function
        ''' <summary>
        ''' Keeps anchors whose stored head Z lies inside the inclusive range [MinEL, MaxEL].
        ''' X_START.Z must be current, for example after setallanchorElevations.
        ''' </summary>
        Public Shared Function ReturnListWithinElevationLimits(ByRef ST3 As List(Of Anchor3D), ByRef MaxEL As Double, ByRef MinEL As Double) As List(Of Anchor3D)
            Dim L As New List(Of Anchor3D)

            For i = 0 To ST3.Count - 1
                If MinEL <= ST3(i).X_START.Z And ST3(i).X_START.Z <= MaxEL Then
                    L.Add(ST3(i))

                End If
            Next

            Return L
        End Function

        ''' <summary>
        ''' Axial stiffness: Afree times the E of the tieback's rebar material times ConvFY. A
        ''' TB_Index past the array is clamped to the last tieback. No return type is declared, so
        ''' the result is typed Object.
        ''' </summary>
        Public Function GetEA(ByRef Tiebacks() As Tieback, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation)
            Dim myTIE As Integer = Math.Min(Me.TB_Index, Tiebacks.GetUpperBound(0))
            Dim myA As Double = Tiebacks(myTIE).Afree
            Dim myIndex1 As Integer = Tiebacks(myTIE).RebarMatIndex
            Dim myE As Double = RebarSteel(myIndex1).E
            Return Tiebacks(myTIE).Afree * myE * MyI.ConvFY

        End Function


        ''' <summary>
        ''' Only bracing-line starts are checked. An anchor is removed when its line no longer
        ''' exists, and a wall-item attachment whose item cannot be found is cleared.
        ''' </summary>
        Public Shared Sub RemoveAnchorsThatAreNotAttached(ByRef L As List(Of Anchor3D), ByRef P3 As Project3D_Deep)
            'version 18.005
            If L Is Nothing = False Then
                If L.Count = 0 Then Return
                Dim IOER As Integer
                ' The loop runs backward so that RemoveAt does not shift items not yet visited.
                For i = L.Count - 1 To 0 Step -1

                    If L(i).ConnectToBracingLineStart = True Then
                        Dim IWP As Integer
                        Dim ISEG As Integer
                        Dim BL3 As BracingLine3D = L(i).GetBracingLineByTag(L(i).ConnectBracingLineTagStart, P3.WallPerimeters)
                        If BL3 Is Nothing = True Then
                            L.RemoveAt(i)
                            Continue For
                        Else
                            'CHECK IF ATTACHED TO WALL ITEM IS STILL EXISTING ...
                            If L(i).AttachToWallItem = True Then
                                IOER = Project3D_Utilities.BracingLineUtilities.GetWallPerimeterAndSegByTag(L(i).AttachToWallItemTag, IWP, P3.WallPerimeters, ISEG)
                                ' When the tag resolves to a perimeter and segment but the item
                                ' lookup fails, only the flag is cleared. When the tag does not
                                ' resolve, both the flag and the tag are cleared.
                                If IOER >= 0 And IWP >= 0 Then
                                    Dim WI As MitaRen.WallItemDx = P3.GetWallItemByTag(L(i).AttachToWallItemTag, IOER, IWP)
                                    If WI Is Nothing = True Then

                                        L(i).AttachToWallItem = False
                                    End If
                                Else
                                    L(i).AttachToWallItem = False
                                    L(i).AttachToWallItemTag = ""
                                End If

                            End If

                            If L(i).GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, True, P3) Is Nothing = True Then
                                L.RemoveAt(i)
                                Continue For
                            End If

                        End If
                    End If
                Next

            End If
        End Sub

        ''' <summary>
        ''' True when the stored head Z is within DZ of Zlowest, as judged by VAL_IsWithinTolerance.
        ''' </summary>
        Public Function IsWithinElevation(ByRef Zlowest As Double, ByRef DZ As Double) As Boolean
            Return VAL_IsWithinTolerance(Me.X_START.Z, Zlowest, DZ)
        End Function

        ''' <summary>
        ''' Keeps anchors of the given start type that are active in stage MyN. Only the
        ''' bracing-line type is handled: for lines on WSEG, anchors whose head projects onto the
        ''' segment NodeS-NodeF are kept. Other types return an empty list. With
        ''' OnlyUniqueElevations, an anchor is skipped if its head Z is already in ELS, and ELS
        ''' collects each kept Z, so it can be shared across calls.
        ''' </summary>
        Public Shared Function ReturnListMatchingOnWallSegment(ByRef L As List(Of Anchor3D),
                                                               ByRef CONNECTION_TYPE_TO_MATCH As Integer,
                                                               ByRef TAG_TO_MATCH As String,
                                                               ByRef MyN As Integer,
                                                               ByRef WSEG As WallSegment,
                                                               ByRef NodeS As NODE, ByRef NodeF As NODE,
                                                               ByRef P3 As Project3D_Deep,
                                                               OnlyUniqueElevations As Boolean, ByRef ELS As List(Of Double)) As List(Of Anchor3D)


            'version 18.005
            Dim H As New List(Of Anchor3D)
            For Each A3D In L
                ' The activation test uses ReturnIsActive, so later stages reuse the last flag.
                If A3D.ConnectedAtStartType = CONNECTION_TYPE_TO_MATCH Then
                    'dont add anchors not activated in current stage
                    If A3D.ReturnIsActive(MyN) = False Then Continue For
                    Select Case CONNECTION_TYPE_TO_MATCH
                        Case Anchor3D.ConnectionType_BracingLine 'attached to BAR line
                            For Each BL In WSEG.BracingLines
                                If A3D.ConnectBracingLineTagStart = BL.Tag Then
                                    Dim TargetNode As New NODE(False)
                                    Dim ANodes As New List(Of NODE)
                                    ANodes = A3D.GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)
                                    ' ELS.Contains compares doubles exactly, so elevations that
                                    ' differ only by rounding count as distinct.
                                    If FindProjectionPointToLineSegment(NodeS, NodeF, ANodes(0), TargetNode) = True Then
                                        If OnlyUniqueElevations = True Then
                                            If ELS.Contains(ANodes(0).Z) = False Then
                                                H.Add(A3D)
                                                ELS.Add(ANodes(0).Z)
                                            End If

                                        Else
                                            H.Add(A3D)

                                        End If
                                    End If
                                End If
                            Next
                    End Select

                End If
            Next
            Return H
        End Function

        Public Sub GetTiebackEAgroutFEM3D(ByRef A As Double, ByRef E As Double, ByRef I As Double)
            Dim T As Tieback = Project3D.Tiebacks(Me.TB_Index)
            Dim nE = T.Efree / Project3D.Concrete(T.ConcMatIndex).E
            A = (Math.PI * T.Dfix ^ 2 / 4 - T.Afree + nE * T.Afree) * Project3D.GeneralInfo.ConvDX ^ 2
            ' In imperial units, or when UnitD is millimetres, E is divided by ConvDX^2; otherwise
            ' it is multiplied by ConvE. The steel version below applies the same rule.
            If Project3D.GeneralInfo.UnitSystem = UnitsImperial Or Project3D.GeneralInfo.UnitD = Project3D.GeneralInfo.UnitMM Then
                E = Project3D.Concrete(T.ConcMatIndex).E / Project3D.GeneralInfo.ConvDX ^ 2
            Else
                E = Project3D.Concrete(T.ConcMatIndex).E * Project3D.GeneralInfo.ConvE
            End If

            I = Math.PI * (T.Dfix * Project3D.GeneralInfo.ConvDX) ^ 4 / 64
        End Sub
        ''' <summary>
        ''' Steel-only stiffness: Afree converted by ConvDX^2 and the E of the tieback's rebar
        ''' material, both taken from the global Project3D.
        ''' </summary>
        Public Sub GetTiebackEAFEM3D(ByRef A As Double, ByRef E As Double)
            A = Project3D.Tiebacks(Me.TB_Index).Afree * (Project3D.GeneralInfo.ConvDX) ^ 2
            Dim indexE As Integer = Project3D.Tiebacks(Me.TB_Index).RebarMatIndex
            If Project3D.GeneralInfo.UnitSystem = UnitsImperial Or Project3D.GeneralInfo.UnitD = Project3D.GeneralInfo.UnitMM Then
                E = Project3D.RebarSteel(indexE).E / Project3D.GeneralInfo.ConvDX ^ 2
            Else
                E = Project3D.RebarSteel(indexE).E * Project3D.GeneralInfo.ConvE
            End If

        End Sub
        ''' <summary>
        ''' Like returnStartItemTag, except that node starts give an empty string. Bracing-line
        ''' starts on a segment with FEM_MODEL_APPROACH 1 may resolve to a pile tag such as
        ''' WP_0_SEG_2_PILE_5, found from the attached wall item or from the wall-item position that
        ''' matches the head in plan. Failed lookups fall back to the segment tag or the line tag.
        ''' </summary>
        Public Function getStartTagFEM(ByRef getWallSegmentWherePossible As Boolean, ByRef P3 As Project3D_Deep) As String
            Select Case Me.ConnectedAtStartType
                Case 0
                    Return ""
                Case 1
                    Return Me.StartWalerTag

                Case 2
                    Return ""
                Case 3
                    If getWallSegmentWherePossible = True Then
                        Dim iWP As Integer
                        Dim iSeg As Integer
                        Dim SEG As WallSegment = Me.GetWallSegmentWhereBracingLineBelongs(Me.ConnectBracingLineTagStart, Project3D.WallPerimeters, iWP, iSeg)
                        If SEG Is Nothing = False Then
                            ' Without an attached wall item, the pile index is the wall-item top
                            ' node that matches the head's plan position; with no match the
                            ' segment tag is returned.
                            If SEG.FEM_MODEL_APPROACH = 1 Then
                                Dim iWP1 As Integer
                                Dim iSeg1 As Integer
                                Dim iPile As Integer = -1
                                If Me.AttachToWallItem = True Then
                                    Dim SP As MitaRen.WallSegmentDx = P3.GetSegmentDxByTag(SEG.Tag)
                                    If SP Is Nothing = True Then GoTo L0
                                    Dim W As MitaRen.WallItemDx = P3.GetWallItemDXByTag(Me.AttachToWallItemTag, SEG, P3, iPile)
                                    If W Is Nothing = True Then GoTo L0
                                    ' The pile index comes from GetWallItemDXByTag through iPile.
                                    Return "WP_" & iWP & "_SEG_" & iSeg & "_PILE_" & iPile
                                Else
                                    Dim NODES As List(Of NODE) = SEG.GetWallItemPositionTop(P3, False, False)
                                    If NODES Is Nothing = False Then
                                        Dim IDX As Integer = Me.GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, True, P3)(0).FindMatchingPlanNodeIndex(NODES)

                                        If IDX >= 0 Then
                                            Return "WP_" & iWP & "_SEG_" & iSeg & "_PILE_" & IDX
                                        End If
                                    End If
                                End If

                            End If
L0:
                            Return SEG.Tag
                        Else
                            Return ""
                        End If
                    Else
                        Dim L3 As BracingLine3D = Me.GetBracingLineByTag(Me.ConnectBracingLineTagStart, Project3D.WallPerimeters)
                        If L3 Is Nothing = False Then
                            Dim iWP As Integer
                            Dim iSeg As Integer
                            Dim SEG As WallSegment = Me.GetWallSegmentWhereBracingLineBelongs(Me.ConnectBracingLineTagStart, Project3D.WallPerimeters, iWP, iSeg)
                            If SEG Is Nothing = False Then
                                If SEG.FEM_MODEL_APPROACH = 1 Then
                                    Dim iPile As Integer = -1
                                    If Me.AttachToWallItem = True Then
                                        Dim SP As MitaRen.WallSegmentDx = P3.GetSegmentDxByTag(SEG.Tag)
                                        If SP Is Nothing = True Then Return L3.Tag
                                        Dim W As MitaRen.WallItemDx = P3.GetWallItemDXByTag(Me.AttachToWallItemTag, SEG, P3, iPile)
                                        If W Is Nothing = True Then Return L3.Tag
                                        Return "WP_" & iWP & "_SEG_" & iSeg & "_PILE_" & iPile
                                    End If

                                End If
                            End If

                            Return L3.Tag
                        Else
                            Return ""
                        End If
                    End If

                Case 4
                    Return Me.TUNNELTAG
                Case 5
                    Return Me.StartConnectionItemTag
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' End-side counterpart: a wale end gives EndWalerTag, a bracing-line end gives the line or
        ''' its segment tag, and every other type gives an empty string.
        ''' </summary>
        Public Function getEndTagFEM(ByRef getWallSegmentWherePossible As Boolean) As String
            Select Case Me.ConnectedAtEndType
                Case 0
                    Return ""
                Case 1
                    Return Me.EndWalerTag
                Case 2
                    Return ""
                Case 3
                    If getWallSegmentWherePossible = True Then
                        Dim SEG As WallSegment = Me.GetWallSegmentWhereBracingLineBelongs(Me.ConnectBracingLineTagEND, Project3D.WallPerimeters)
                        If SEG Is Nothing = False Then
                            Return SEG.Tag
                        Else
                            Return ""
                        End If
                    Else
                        Dim L3 As BracingLine3D = Me.GetBracingLineByTag(Me.ConnectBracingLineTagEND, Project3D.WallPerimeters)
                        If L3 Is Nothing = False Then
                            Return L3.Tag
                        Else
                            Return ""
                        End If
                    End If

                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Applies only to anchors with no end connection. Lfree is changed so the free part
        ''' reaches elevation EL, and a final GetStartEndNodes call refreshes DrawNodes. A
        ''' horizontal anchor, whose head and end Z are equal to three decimals, is left unchanged.
        ''' </summary>
        Public Sub ExtendFreeLengthToElevation(ByRef EL As Double, ByRef P3 As Project3D_Deep)
            'assumes everything is in local coordinates!!!

            If Me.ConnectedAtEndType > 0 Then Return
            Dim NODES As List(Of NODE) = GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3)

            If NODES Is Nothing Then Return
            If NODES.Count <= 1 Then Return
            ' NODES holds [head, end] because all-nodes is False, so the comparisons use the end
            ' point and not the midpoint.
            If Math.Round(NODES(0).Z, 3) = Math.Round(NODES(1).Z, 3) Then Return
            ' Vertical anchor: when EL is below the head, Lfree becomes head Z minus EL; for
            ' example, head Z 10 and EL 4 give 6.
            If NodesMatchPlan(NODES(0), NODES(1), True) = True Then
                If EL < NODES(0).Z Then

                    Me.Lfree = NODES(0).Z - EL
                    GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, True, P3)

                End If
            Else
                ' Inclined anchor: the point at EL on the head-to-end line sets Lfree to its
                ' distance from the head, rounded to four decimals.
                Dim N0 As NODE = FindNodeAtElevationForLine(NODES(0), NODES(1), EL)
                Me.Lfree = Math.Round(Node_Distance(NODES(0), N0), 4)

                GetStartEndNodes(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, True, P3)
            End If
        End Sub

        ''' <summary>
        ''' Removes wale-start anchors whose wale index is negative, walking backward so removals do
        ''' not skip items.
        ''' </summary>
        Public Shared Sub RemoveDisconnectedAnchors(ByRef L As List(Of Anchor3D))
            If L Is Nothing Then Return
            For I = L.Count - 1 To 0 Step -1
                If L(I).ConnectedAtStartType = Anchor3D.ConnectionType_Wale AndAlso L(I).WS_Index1 < 0 Then
                    L.RemoveAt(I)
                End If
            Next
        End Sub
    End Class



End Module
