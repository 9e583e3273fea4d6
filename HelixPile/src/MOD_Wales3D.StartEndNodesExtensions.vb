' Works out where a wale segment starts and ends in plan, and how it relates to neighbouring wales
' and to the wall segments beside it. The endpoints come from one of three sources: the vertices
' of a wall segment, entries in the NN or NV node lists, or positions along a connected bracing
' line. GetStartEndNodes can then move those endpoints in several ways: by extending toward a
' tagged wale, by snapping onto neighbouring wales that are offset from the wall, and by shifting
' sideways for plan thickness and wall offset. GetStartEndNodesNoOffsetFromConnectedWalers does
' the same work without the snapping step, so two neighbouring wales do not keep adjusting each
' other. Other helpers resolve the start and end walers with or without extensions, compare plan
' nodes, and add line loads from adjacent wall segments into the waler results.
Option Strict Off
Option Explicit On
Imports DevExpress.XtraRichEdit.Commands
Imports System.Math
Imports DevExpress.Charts.Model
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting.Native.Lines

Partial Module MOD_Wales3D


    Partial Public Class WaleSegment




        ''' <summary>
        ''' Produces a two-node list, start then end, at elevation Me.Z. The steps run in a fixed
        ''' order: extensions first, then snapping onto offset neighbours, then the plan-thickness
        ''' shift, and last the wall offset, which applies to both the wall branch and the
        ''' bracing-line branch. Each step reads the nodes as the previous step left them.
        ''' </summary>
        Public Function GetStartEndNodes(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ConsiderExtensions As Boolean, OffsetForPlanThickness As Boolean, ByRef P3 As Project3D_Deep) As List(Of NODE)

            Dim NODS As New List(Of NODE)
            Dim A As NODE
            Dim b As NODE = Nothing
            Dim SI As Integer
            Dim EX1 As Node3D
            Dim EX2 As Node3D
            Dim EI As Integer = Nothing
            Dim Lists As List(Of NODE)
            Dim L1 As NODE
            Dim L2 As NODE
            Dim Lists2 As List(Of NODE)
            Dim L3 As NODE
            Dim L4 As NODE
            Dim N_0 As NODE


            If Not Me.ConnectToBracingLine Then
                If Me.UseWallSegment Then

                    ' When the wale lies along a wall segment, its endpoints are that segment's
                    ' start and end vertices on perimeter WP_Index.
                    A = WP(Me.WP_Index).SEGS(Me.WS_Index).GetStartVertexDX(NN, NV)
                    b = WP(Me.WP_Index).SEGS(Me.WS_Index).GetEndVertexDX(NN, NV)
                Else

                    ' N1 and N2 index into NV when the matching IsVar flag is set, and into NN
                    ' otherwise. For an NV entry only X and Y are copied, because Z is assigned
                    ' just below anyway.
                    If Me.IsVar1 Then
                        A = New NODE(False)
                        A.X = NV(Me.N1).X
                        A.Y = NV(Me.N1).Y
                    Else
                        A = NN(Me.N1).Clone(False)
                    End If

                    If Me.IsVar2 Then
                        b = New NODE(False)
                        b.X = NV(Me.N2).X
                        b.Y = NV(Me.N2).Y
                    Else
                        b = NN(Me.N2).Clone(False)
                    End If
                End If
                ' Elevation always comes from the wale itself, whatever Z the source vertex
                ' carried.
                A.Z = Me.Z
                b.Z = Me.Z

                If ConsiderExtensions Then


                    '-----------------------------------------
                    If Me.ExtendWalerStartType > 0 Then
                        ' The start extension casts a ray from A in the direction from b to A,
                        ' that is, backwards past the start, and moves A onto the tagged wale if
                        ' the ray hits it. If there is no hit, A stays where it is.
                        EX1 = Me.ExtensionToWaler(A, b, Me.ExtendWalerStartType, Me.ExtendStartToWalerTag, WLS, WP, False, NN, NV)
                        If EX1 IsNot Nothing Then
                            A.X = EX1.X
                            A.Y = EX1.Y
                        End If
                    End If
                    If Me.ExtendWalerEndType > 0 Then
                        ' The end extension runs after the start extension, so its ray starts from
                        ' the possibly moved A. It points from A toward b, and where it hits the
                        ' tagged wale becomes the new b. Moving A along the same line leaves the
                        ' direction unchanged.
                        EX2 = Me.ExtensionToWaler(A, b, Me.ExtendWalerEndType, Me.ExtendEndToWalerTag, WLS, WP, True, NN, NV)
                        If EX2 IsNot Nothing Then
                            b.X = EX2.X
                            b.Y = EX2.Y
                        End If
                    End If
                End If

                '-----------------------------------------
                SI = Me.StartWalerIndex
                ' When WLS is Nothing, snapping onto connected wales is skipped entirely.
                ' GetHorizontalAngleRAD relies on this.
                If WLS IsNot Nothing Then

                    If SI >= 0 AndAlso WLS(SI).OffsetFromWallType > 0 Then
                        ' The neighbour's line is taken from the no-offset variant, which still
                        ' applies that neighbour's own wall offset. It does not snap back onto
                        ' this wale, so the two wales cannot recurse into each other.
                        Lists = WLS(SI).GetStartEndNodesNoOffsetFromConnectedWalers(NN, NV, WP, WLS, True)
                        N_0 = New NODE(False)
                        L1 = Lists(0)
                        L2 = Lists(1)
                        ' Intersects the infinite lines through the neighbour's nodes and through
                        ' A and b. A moves to the crossing point only when an intersection is
                        ' reported, which leaves parallel lines unchanged.
                        If LinesInfiniteIntersectWithNodeDef(L1, L2, A, b, N_0) Then
                            A.X = N_0.X
                            A.Y = N_0.Y
                        End If
                    End If
                    ' The end is handled the same way as the start, using the wale at
                    ' EndWalerIndex, and the result replaces b.
                    EI = Me.EndWalerIndex
                    If EI >= 0 AndAlso WLS(EI).OffsetFromWallType > 0 Then
                        Lists2 = WLS(EI).GetStartEndNodesNoOffsetFromConnectedWalers(NN, NV, WP, WLS, True)
                        N_0 = New NODE(False)
                        L3 = Lists2(0)
                        L4 = Lists2(1)
                        If LinesInfiniteIntersectWithNodeDef(L3, L4, A, b, N_0) Then
                            b.X = N_0.X
                            b.Y = N_0.Y
                        End If
                    End If


                End If


                If OffsetForPlanThickness Then
                    ' The shift angle is the segment direction in degrees minus 90. For A at (0,0)
                    ' and b at (10,0) the direction is 0, so both nodes move half the plan width
                    ' along -90 degrees, which keeps the line parallel to the original.
                    Dim ang As Double = FindAnglefromX(A, b)
                    ang = DEG(ang) - 90
                    Dim Offst As Double = Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, WL_Index, P3, True) / 2
                    Dim zet As Double = 0
                    OffSetNode(A, Offst, ang, zet)
                    zet = 0
                    OffSetNode(b, Offst, ang, zet)
                End If
                NODS.Add(A)
                NODS.Add(b)
            Else
                ' A bracing-line wale takes its endpoints at the X_START.X and X_END.X positions
                ' along the line that carries ConnectedBracingLineTag. Extensions, snapping and
                ' the thickness shift do not apply to it. If no line is found, the list stays
                ' empty.
                Dim BR As BracingLine3D = GetBracingLineByTag(ConnectedBracingLineTag, WP)
                If BR IsNot Nothing Then
                    A = BR.FindRealNodeCoordinates(Me.X_START.X, False)
                    b = BR.FindRealNodeCoordinates(Me.X_END.X, False)
                    NODS.Add(A)
                    NODS.Add(b)
                End If


            End If
            ' The wall offset needs both a positive OffsetFromWallType and a positive
            ' OffsetFromWall. It moves both nodes by OffsetFromWall along the segment angle minus
            ' PI/2 radians, which is the same side as the thickness shift.
            If Me.OffsetFromWallType > 0 And Me.OffsetFromWall > 0 Then
                Dim Ang As Double = FindAnglefromX(NODS(0), NODS(1))
                Dim Ang2 As Double = Ang - PI / 2
                OffSetNodeRAD(NODS(0), Me.OffsetFromWall, Ang2, 0)
                OffSetNodeRAD(NODS(1), Me.OffsetFromWall, Ang2, 0)
            End If
            Return NODS
        End Function

        ''' <summary>
        ''' Returns the start and end 3D NODE of the wale segment on the given wall perimeter
        ''' </summary>
        Public Function GetStartEndNodesAtWallPerimeter(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As WallPerimeter) As List(Of NODE)

            ' Looks up only inside the single perimeter it is given, not a list. It applies no
            ' extensions, snapping or offsets, so it returns the raw endpoints at elevation Me.Z.
            Dim NODS As New List(Of NODE)
            Dim A As NODE
            Dim b As NODE

            ' Both nodes are created up front so that the NV branch can write X and Y directly
            ' into them. The NN and wall-segment branches replace them.
            A = New NODE(False)
            b = New NODE(False)
            If Not Me.ConnectToBracingLine Then
                If Me.UseWallSegment Then
                    A = WP.SEGS(Me.WS_Index).GetStartVertexDX(NN, NV)
                    b = WP.SEGS(Me.WS_Index).GetEndVertexDX(NN, NV)
                Else
                    If Me.IsVar1 Then
                        A.X = NV(Me.N1).X
                        A.Y = NV(Me.N1).Y
                    Else
                        A = NN(Me.N1).Clone(False)
                    End If
                    If Me.IsVar2 Then
                        b.X = NV(Me.N2).X
                        b.Y = NV(Me.N2).Y
                    Else
                        b = NN(Me.N2).Clone(False)
                    End If
                End If
                A.Z = Me.Z
                b.Z = Me.Z
                NODS.Add(A)
                NODS.Add(b)
            Else
                ' The bracing line is searched on this one perimeter only, unlike
                ' GetBracingLineByTag, which takes the whole list.
                Dim BR As BracingLine3D = GetBracingLineByTagOnWallPerimeter(ConnectedBracingLineTag, WP)
                If BR IsNot Nothing Then
                    A = BR.FindRealNodeCoordinates(Me.X_START.X, False)
                    b = BR.FindRealNodeCoordinates(Me.X_END.X, False)
                    NODS.Add(A)
                    NODS.Add(b)
                End If
            End If

            Return NODS
        End Function

        ''' <summary>
        ''' Returns the start and end 3D NODE of the wale segment, without adjusting them to connected wales that are offset from the wall
        ''' </summary>
        Public Function GetStartEndNodesNoOffsetFromConnectedWalers(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ConsiderExtensions As Boolean) As List(Of NODE)

            ' Matches GetStartEndNodes except that it never snaps onto connected offset wales and
            ' never applies the plan-thickness shift. It still applies extensions, when asked, and
            ' this wale's own wall offset.
            Dim NODS As New List(Of NODE)
            Dim A As NODE
            Dim b As NODE


            If Not Me.ConnectToBracingLine Then

                If Me.UseWallSegment Then
                    ' The wall vertices are cloned, so setting Z and applying extensions below
                    ' does not write back into whatever object the wall segment returned.
                    A = WP(Me.WP_Index).SEGS(Me.WS_Index).GetStartVertexDX(NN, NV).Clone(False)
                    b = WP(Me.WP_Index).SEGS(Me.WS_Index).GetEndVertexDX(NN, NV).Clone(False)
                Else

                    A = New NODE(False)
                    b = New NODE(False)
                    If Me.IsVar1 Then
                        A.X = NV(Me.N1).X
                        A.Y = NV(Me.N1).Y
                    Else
                        A = NN(Me.N1).Clone(False)
                    End If
                    If Me.IsVar2 Then
                        b.X = NV(Me.N2).X
                        b.Y = NV(Me.N2).Y
                    Else
                        b = NN(Me.N2).Clone(False)
                    End If
                End If
                A.Z = Me.Z
                b.Z = Me.Z

                ' Uses the same start-then-end extension order as GetStartEndNodes, so the end ray
                ' starts from the possibly moved A.
                If ConsiderExtensions Then

                    If Me.ExtendWalerStartType > 0 Then
                        Dim EX1 As Node3D = Me.ExtensionToWaler(A, b, Me.ExtendWalerStartType, Me.ExtendStartToWalerTag, WLS, WP, False, NN, NV)
                        If EX1 IsNot Nothing Then
                            A.X = EX1.X
                            A.Y = EX1.Y
                        End If
                    End If
                    If Me.ExtendWalerEndType > 0 Then
                        Dim Ex2 As Node3D = Me.ExtensionToWaler(A, b, Me.ExtendWalerEndType, Me.ExtendEndToWalerTag, WLS, WP, True, NN, NV)
                        If Ex2 IsNot Nothing Then
                            b.X = Ex2.X
                            b.Y = Ex2.Y
                        End If
                    End If

                End If

                NODS.Add(A)
                NODS.Add(b)

            Else
                Dim BR As BracingLine3D = GetBracingLineByTag(ConnectedBracingLineTag, WP)
                If BR IsNot Nothing Then
                    A = BR.FindRealNodeCoordinates(Me.X_START.X, False)
                    b = BR.FindRealNodeCoordinates(Me.X_END.X, False)
                    NODS.Add(A)
                    NODS.Add(b)
                End If
            End If
            If Me.OffsetFromWallType > 0 And Me.OffsetFromWall > 0 Then
                Dim Ang As Double = FindAnglefromX(NODS(0), NODS(1))
                Dim Ang2 As Double = Ang - PI / 2
                OffSetNodeRAD(NODS(0), Me.OffsetFromWall, Ang2, 0)
                OffSetNodeRAD(NODS(1), Me.OffsetFromWall, Ang2, 0)
            End If
            Return NODS
        End Function


        ''' <summary>
        ''' Returns the result of the extension to Wale or Wall segment, if no extension aplies then it returns nothing
        ''' </summary>
        ''' <param name="nn1">Start Node for wale or wall segment</param>
        ''' <param name="nn2">End Node for wale or wall segment</param>
        ''' <param name="ExtType">The type of extension, 0 = none</param>
        ''' <param name="WLtagToMatch">Tag id of waler </param>
        ''' <param name="WLS">Wale segments to search</param>
        ''' <param name="WP">Wall perimeter to search</param>
        ''' <param name="LookFromNN1toNN2">Indicates to look from Nn1 => NN2 othewise it looks opposite</param>
        ''' <returns>Returns the resulting Node</returns>
        '''<remarks>Not tested</remarks>
        Public Function ExtensionToWaler(ByRef nn1 As NODE, ByRef nn2 As NODE, ByRef ExtType As Integer, ByRef WLtagToMatch As String, ByRef WLS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef LookFromNN1toNN2 As Boolean, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Node3D
            ' Returns Nothing in four cases: no extension type, no wale with the tag, fewer than
            ' two target nodes, or a ray that misses the target wale.
            If ExtType = 0 Then Return Nothing
            Dim WL As WaleSegment = ReturnFromTag(WLS, WLtagToMatch)
            If WL Is Nothing Then Return Nothing

            ' The target wale's endpoints are computed with its own extensions considered, so an
            ' extension can land on a wale that has itself been extended.
            Dim NODS As List(Of NODE) = WL.GetStartEndNodes(NN, NV, WP, WLS, True)
            If NODS Is Nothing Then Return Nothing
            If NODS.Count < 2 Then Return Nothing
            Dim Fi As Double
            ' The ray always starts at nn1; only its direction flips. For nn1 (0,0) and nn2 (5,0),
            ' passing True aims along +X and passing False aims along -X.
            If LookFromNN1toNN2 Then
                Fi = FindAnglefromX(nn1, nn2)
            Else
                Fi = FindAnglefromX(nn2, nn1)
            End If
            Dim N3 As New NODE(False)
            ' The hit point is written into N3 and returned as a new Node3D that keeps N3's Z.
            If VectorLineSegmentIntersect(nn1, Fi, NODS(0), NODS(1), N3, True) = False Then Return Nothing
            Return New Node3D With {.X = N3.X, .Y = N3.Y, .Z = N3.Z}
        End Function

        ''' <summary>
        ''' Uses the plain StartWalerIndex when there is no extension type or when extensions are
        ''' ignored. Otherwise it prefers the wale that carries ExtendStartToWalerTag and falls back
        ''' to the index when no wale has that tag. A negative index gives Nothing.
        ''' </summary>
        Public Function GetStartWaler(ByRef WLS As List(Of WaleSegment), OptConsiderExtensions As Boolean) As WaleSegment
            If Me.ExtendWalerStartType = 0 Then
                If Me.StartWalerIndex < 0 Then Return Nothing
                Return WLS(Me.StartWalerIndex)
            End If
            If OptConsiderExtensions = False Then
                If Me.StartWalerIndex >= 0 Then
                    Return WLS(Me.StartWalerIndex)
                Else
                    Return Nothing
                End If
            End If
            Dim EX As WaleSegment = ReturnFromTag(WLS, Me.ExtendStartToWalerTag)
            If EX IsNot Nothing Then Return EX
            If Me.StartWalerIndex >= 0 Then
                Return WLS(Me.StartWalerIndex)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Mirrors GetStartWaler for the end, using EndWalerIndex and ExtendEndToWalerTag.
        ''' </summary>
        Public Function GetEndWaler(ByRef WLS As List(Of WaleSegment), OptConsiderExtensions As Boolean) As WaleSegment
            If Me.ExtendWalerEndType = 0 Then
                If Me.EndWalerIndex < 0 Then Return Nothing
                Return WLS(Me.EndWalerIndex)
            End If
            If OptConsiderExtensions = False Then
                If Me.EndWalerIndex >= 0 Then
                    Return WLS(Me.EndWalerIndex)
                Else
                    Return Nothing
                End If
            End If
            Dim EX As WaleSegment = ReturnFromTag(WLS, Me.ExtendEndToWalerTag)
            If EX IsNot Nothing Then Return EX
            If Me.EndWalerIndex >= 0 Then
                Return WLS(Me.EndWalerIndex)
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Unlike GetStartWaler, when extensions are considered this returns the tag lookup result
        ''' without falling back to StartWalerIndex.
        ''' </summary>
        Public Function GetStartWalerIndex(ByRef WLS As List(Of WaleSegment), OptConsiderExtensions As Boolean) As Integer
            If Me.ExtendWalerStartType = 0 Then
                Return Me.StartWalerIndex
            End If
            If OptConsiderExtensions = False Then
                Return Me.StartWalerIndex
            Else
                ' Whatever ReturnIndexFromTag gives for a missing tag is passed straight through.
                ' HasExtensions treats any negative value as no extension.
                Return ReturnIndexFromTag(WLS, Me.ExtendStartToWalerTag)
            End If
        End Function
        Public Function GetEndWalerIndex(ByRef WLS As List(Of WaleSegment), OptConsiderExtensions As Boolean) As Integer
            If Me.ExtendWalerEndType = 0 Then
                Return Me.EndWalerIndex
            End If
            If OptConsiderExtensions = False Then
                Return Me.EndWalerIndex
            Else
                Return ReturnIndexFromTag(WLS, Me.ExtendEndToWalerTag)
            End If
        End Function

        ''' <summary>
        ''' Reports an extension only when the extension-resolved index is valid and differs from
        ''' the plain index. For StartWalerIndex 2 with a tag resolving to 5 this is True, but a tag
        ''' resolving to 2 gives False. With ExtendWalerStartType 0 the plain index is returned, so
        ''' that end never counts.
        ''' </summary>
        Public Function HasExtensions(ByRef WLS As List(Of WaleSegment)) As Boolean
            Dim indx As Integer = Me.GetStartWalerIndex(WLS, True)
            If indx >= 0 And indx <> Me.StartWalerIndex Then Return True
            indx = Me.GetEndWalerIndex(WLS, True)
            If indx >= 0 And indx <> Me.EndWalerIndex Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Same test as HasExtensions, start end only.
        ''' </summary>
        Public Function HasExtensionStart(ByRef WLS As List(Of WaleSegment)) As Boolean
            Dim indx As Integer = Me.GetStartWalerIndex(WLS, True)
            If indx >= 0 And indx <> Me.StartWalerIndex Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Same test as HasExtensions, end only.
        ''' </summary>
        Public Function HasExtensionEnd(ByRef WLS As List(Of WaleSegment)) As Boolean

            Dim indx As Integer = Me.GetEndWalerIndex(WLS, True)
            If indx >= 0 And indx <> Me.EndWalerIndex Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Measures the wale direction without extensions and with no WLS, so connected-wale
        ''' snapping is skipped as well.
        ''' </summary>
        Public Function GetHorizontalAngleRAD(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), Optional IsFromEnd As Boolean = False) As Double
            Dim NODS As New List(Of NODE)
            NODS = Me.GetStartEndNodes(NN, NV, WP, Nothing, False)
            Dim Ang As Double = FindAnglefromX(NODS(0), NODS(1))
            ' Adding PI reverses the direction when measured from the end. For an angle of 1.5 PI
            ' this gives 2.5 PI, and the wrap below brings it back to 0.5 PI. Only a single 2 PI
            ' is ever subtracted.
            If IsFromEnd Then Ang += PI
            If Ang > 2 * PI Then Ang += -2 * PI
            Return Ang
        End Function

        ''' <summary>
        ''' The IsVar flags are compared as well as the indices, because the same index names
        ''' different nodes in NN and NV. A wale whose N1 and N2 are swapped does not match.
        ''' </summary>
        Public Function WalesMatchPlanNodes(ByRef W2 As WaleSegment) As Boolean

            If Me.IsVar1 <> W2.IsVar1 Then Return False
            If Me.N1 <> W2.N1 Then Return False

            If Me.IsVar2 <> W2.IsVar2 Then Return False
            If Me.N2 <> W2.N2 Then Return False

            Return True
        End Function

        ''' <summary>
        ''' For a bracing-line wale, N1 is not used as the start node; the start node index comes
        ''' from the given wall segment instead.
        ''' </summary>
        Public Function GetStartNodeIndex(ByRef WSEG As WallSegment) As Integer
            Dim Ni As Integer
            Ni = Me.N1
            If Me.ConnectToBracingLine Then Ni = WSEG.N1

            Return Ni
        End Function

        ''' <summary>
        ''' Resolves the wall segment from this wale's own WP_Index and WS_Index.
        ''' </summary>
        Public Function GetStartNodeIndex(ByRef WP As List(Of WallPerimeter)) As Integer
            Return Me.GetStartNodeIndex(WP(Me.WP_Index).SEGS(Me.WS_Index))
        End Function

        ''' <summary>
        ''' Same rule as GetStartNodeIndex, using N2 for the end.
        ''' </summary>
        Public Function GetEndNodeIndex(ByRef WSEG As WallSegment) As Integer
            Dim Ni As Integer
            Ni = Me.N2
            If Me.ConnectToBracingLine Then Ni = WSEG.N2

            Return Ni
        End Function

        Public Function GetEndNodeIndex(ByRef WP As List(Of WallPerimeter)) As Integer
            Return Me.GetEndNodeIndex(WP(Me.WP_Index).SEGS(Me.WS_Index))
        End Function


        ''' <summary>
        ''' Returns False when no node at that length can be found between the endpoints. On success
        ''' the node is copied into Nval, which serves as the output.
        ''' </summary>
        Public Function GetNodeAtLengthFromStart(ByRef LfromStart As Double, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef WP As List(Of WallPerimeter), ByRef Nval As NODE, ByRef WLS As List(Of WaleSegment), ByRef OptConsiderWalerExt As Boolean) As Boolean
            Dim N3 As NODE

            Dim NDS As New List(Of NODE)
            NDS = GetStartEndNodes(NN, NV, WP, WLS, OptConsiderWalerExt)
            ' The length is measured from the start node, and the endpoints include extensions
            ' only when OptConsiderWalerExt is True.
            If Find_NodeBetweenNodes(NDS(0), NDS(1), LfromStart, N3, True) = False Then Return False
            Copy_Node3D(N3, Nval)
            Return True
        End Function


#Region "Comparing Walers "
        ''' <summary>
        ''' True when either end of this wale sits on W2's start node.
        ''' </summary>
        Public Function WalesMatchW2PlanNodesOnStart(ByRef W2 As WaleSegment) As Boolean

            If Me.IsVar1 = W2.IsVar1 AndAlso Me.N1 = W2.N1 Then Return True
            If Me.IsVar2 = W2.IsVar1 AndAlso Me.N2 = W2.N1 Then Return True
            Return False
        End Function


        ''' <summary>
        ''' Compare the plan nodes of the wale N2 to the start  W1 (me), (==>  N2   *W1 (Me)----> )
        ''' </summary>
        ''' <param name="W2"></param>
        ''' <returns></returns>
        Public Function WalesMatchW2PlanNodesOnEnd(ByRef W2 As WaleSegment) As Boolean

            ' True when either end of this wale sits on W2's end node.
            If Me.IsVar1 = W2.IsVar2 AndAlso Me.N1 = W2.N2 Then Return True
            If Me.IsVar2 = W2.IsVar2 AndAlso Me.N2 = W2.N2 Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Compare the plan nodes of the wale N2 to the start  W1 (me), (==>  N2   *W1 (Me)----> )
        ''' </summary>
        ''' <param name="W2"></param>
        ''' <returns></returns>
        Public Function ConnectedWaleNextEndLookAtStart(ByRef W2 As WaleSegment) As Boolean
            ' Gives the same result as WalesMatchW2PlanNodesOnEnd.
            If Me.WalesMatchW2PlanNodesOnEnd(W2) Then Return True
            Return False
        End Function

        ''' <summary>
        ''' These four tests each compare exactly one end of this wale with exactly one end of W2,
        ''' including the IsVar flag.
        ''' </summary>
        Public Function WaleStartMatchesW2PlanNodesOnEnd(ByRef W2 As WaleSegment) As Boolean

            If Me.IsVar1 = W2.IsVar2 AndAlso Me.N1 = W2.N2 Then Return True
            Return False
        End Function
        Public Function WaleStartMatchesW2PlanNodesOnStart(ByRef W2 As WaleSegment) As Boolean

            If Me.IsVar1 = W2.IsVar1 AndAlso Me.N1 = W2.N1 Then Return True
            Return False
        End Function

        Public Function WaleEndMatchesW2PlanNodesOnEnd(ByRef W2 As WaleSegment) As Boolean

            If Me.IsVar2 = W2.IsVar2 AndAlso Me.N2 = W2.N2 Then Return True
            Return False
        End Function
        Public Function WaleEndMatchesW2PlanNodesOnStart(ByRef W2 As WaleSegment) As Boolean

            If Me.IsVar2 = W2.IsVar1 AndAlso Me.N2 = W2.N1 Then Return True
            Return False
        End Function
#End Region

        ''' <summary>
        ''' A StartWalerIndex or EndWalerIndex of -3 marks an end that should pick up load from
        ''' adjacent wall segments. The two ends are checked separately, so a wale with both ends
        ''' marked gets two passes.
        ''' </summary>
        Public Sub CalculateLineLoadsDueToAdjacentWallSegments(ByRef MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), Optional Istart1 As Integer = -1, Optional Iend2 As Integer = -1)
            If Me.StartWalerIndex = -3 Then
                ' The start pass looks around node N1; MyN is passed through as the index into
                ' MyWaler.RES.
                Me.CalculateLineLoadDueToAdjWallSegments(MyN, Me.N1, WP, NN, NV, Istart1, Iend2)
            End If
            If Me.EndWalerIndex = -3 Then
                Me.CalculateLineLoadDueToAdjWallSegments(MyN, Me.N2, WP, NN, NV, Istart1, Iend2)
            End If
        End Sub

        ''' <summary>
        ''' Walks every perimeter and, at each one, every wall segment connected to the plan node
        ''' nodeEND1, adding each segment's share of load into this wale's results.
        ''' </summary>
        Private Sub CalculateLineLoadDueToAdjWallSegments(ByRef MyN1 As Integer, ByRef nodeEND1 As Integer, ByRef WP As List(Of WallPerimeter), ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), Optional Istart1 As Integer = -1, Optional Iend2 As Integer = -1)

            For w As Integer = 0 To WP.Count - 1
                Dim P As WallPerimeter = WP(w)
                ' The stage index is capped at the last IsActive entry. For an upper bound of 3
                ' and MyN1 equal to 5, entry 3 decides whether the perimeter is active.
                Dim II As Integer = Min(MyN1, P.IsActive.GetUpperBound(0))
                If P.IsActive(II) = False Then Continue For 'dont consider the Inactive Wall perimeters

                Dim listINT2 As New List(Of Integer)
                listINT2 = P.GenerateListOfConnectedWallSegments(nodeEND1)
                If listINT2.Count <= 0 Then Continue For
                For k As Integer = 0 To listINT2.Count - 1
                    ' The segment at WS_Index on the wale's own perimeter is skipped, so the
                    ' wale's own segment adds no load.
                    If w <> Me.WP_Index OrElse listINT2(k) <> Me.WS_Index Then
                        ' The segment at WS_Index on this wale's own perimeter is skipped, so the
                        ' wale's own segment adds no load. A segment with the same index on
                        ' another perimeter is still counted.
                        Me.CalculateLineLoadDueToAdjWallSegment(MyN1, nodeEND1, WP, P.SEGS(listINT2(k)), NN, NV, Istart1, Iend2)
                    End If
                Next
            Next


        End Sub

        ''' <summary>
        ''' Chooses the result station that receives the load. The start uses Istart1 when it is
        ''' given and 0 otherwise. The end uses Iend2 when it is given and otherwise the last index
        ''' of wj.
        ''' </summary>
        Private Sub CalculateLineLoadDueToAdjWallSegment(ByRef MyN As Integer, ByRef nodeEND1 As Integer, ByRef WP As List(Of WallPerimeter), ByRef SEG1 As WallSegment, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), Optional Istart1 As Integer = -1, Optional Iend2 As Integer = -1)
            Dim ii As Integer = 0
            If Istart1 > -1 Then ii = Istart1
            ' A node equal to N2 is treated as the end, and this check overrides the start choice
            ' made above.
            If Me.N2 = nodeEND1 Then
                If Iend2 < 0 Then
                    ii = Me.MyWaler.RES(MyN).wj.GetUpperBound(0)
                Else
                    ii = Iend2
                End If
            End If

            ' The load is added to what is already in QL, so repeated calls for several adjacent
            ' segments add up.
            Me.MyWaler.RES(MyN).QL(ii) += Me.CalculateLineLoadDueToAdjWallSeg(MyN, WP, SEG1, NN, NV, ii)
        End Sub

        Public Function CalculateLineLoadDueToAdjWallSeg(ByRef MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef SEG1 As WallSegment, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef i1 As Integer) As Double
            ' Takes the larger of the wi and wj values at the station as the line load intensity.
            Dim q As Double = Max(Me.MyWaler.RES(MyN).wj(i1), Me.MyWaler.RES(MyN).wi(i1))

            ' Half of the adjacent segment's load goes to this end. For a plan length of 4 and q
            ' of 10 this gives F1 = 20.
            Dim F1 As Double = SEG1.ReturnSegmentPlanLength(NN, NV) * q / 2 'kN

            Dim D1 As Double = Me.GetHorizontalAngleRAD(NN, NV, WP, False)
            ' Only the component along this wale's direction is kept. A collinear adjacent segment
            ' passes all 20, while one at 90 degrees passes 0, because the absolute cosine is 0.
            Dim D2 As Double = Math.Abs(Math.Cos(SEG1.GetAngleFromXrad(NN, NV) - D1))
            Return F1 * D2
        End Function

    End Class

End Module
