' Moves one vertex of a trial slip surface per call during an automatic slip surface search, and
' decides whether the moved surface can be kept. The AUTO_MovePoints variants scale a step by a
' direction pair from the Nx1/Ny1 tables that AUTO_SetDirectionVectors fills. They clamp the point
' against the search bounds and its neighbours, write it into S.PT, then validate the surface with
' CheckSurfaceIsReasonableSpecificPoint; a rejected move puts PTinit back and sets SKIP_MOVE.
' Nprevious is state shared with the caller: each call advances it, and it picks the direction.
' Companion routines seed and test step sizes, extrapolate a surface from two earlier ones, test
' ground crossings and walls, and add pile support shear to the slices.
Imports HelixPile.MOD_DesignSection

Partial Module MOD_SlopeStabl


#Region "Search Procedures"

    Partial Class SlidingSurface

#End Region

#Region "MovePoints"

        ''' <summary>
        ''' Variant whose end points take Y from MOD_SVE.Y_SurfaceGeneral, and whose interior points
        ''' are also floored at MyI.Bottom and rejected inside an active non-RT wall. DX1 and DY1
        ''' are ByVal, so the scaling below does not reach the caller; Nprevious, SKIP_MOVE and
        ''' S.PT(iP) are the outputs.
        ''' </summary>
        Public Sub AUTO_MovePoints(ByRef S As ModBorings.SurfaceLine, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer,
                                     ByRef iP As Integer, ByVal DX1 As Double, ByVal DY1 As Double, ByRef SL As SlopeSearch,
                                     ByRef Nx1() As Integer, ByRef Ny1() As Integer, ByRef Nprevious As Integer, ByRef SKIP_MOVE As Boolean,
                                     ByRef Xground() As Double, ByRef Yground() As Double, ByRef PTinit As MODgraphs.Dpoint, ByRef MyI As MODprojectInfo.ProjectInformation,
                                     ByRef P3 As HelixPile.MOD_3D_Project.Project3D_Deep)  ' concentric slip surfaces

            ' Nedge is the index of the last vertex, so case 0 and case Nedge below are the two
            ' ends of the surface.
            Dim Nedge As Integer = S.PT.GetUpperBound(0)
            ' P is a working copy, and S.PT(iP) keeps the old position until the compare after the
            ' Select writes P back.
            Dim P As MODgraphs.Dpoint = S.PT(iP), X2, X1 As Double
            SKIP_MOVE = False
            ' Smallest allowed X gap between an interior point and its neighbours: the surface
            ' span over three times the vertex count. Example: ends at X 0 and 60 with Nedge 4
            ' give 60 / 15 = 4. That is larger than the 60 / (5 * 4) = 3 spacing that
            ' CheckSurfaceIsReasonableSpecificPoint demands, so a clamped move stays clear of that
            ' test.
            Dim MinDistPoints As Double = (S.PT(Nedge).X - S.PT(0).X) / ((Nedge + 1) * 3)
            ' Each call advances the direction index. The cap at 8 keeps it inside the nine-entry
            ' tables, and once it reaches 8 later calls stay on entry 8 until the caller lowers
            ' it.
            Nprevious = Nprevious + 1
            Nprevious = Math.Min(Nprevious, 8)

            Select Case iP
                Case 0
                    ' Ends use only entries 7 or 8, which AUTO_SetDirectionVectors sets to (1,0)
                    ' and (-1,0), and DY1 is zeroed, so the left end only slides in X.
                    Nprevious = Math.Max(7, Nprevious)
                    DY1 = 0
                    DX1 = DX1 * Nx1(Nprevious)
                    ' The left end may not come closer to its neighbour than 35 percent of the
                    ' current gap. Example: ends at X 10 and 30 give X2 = 30 - 0.35 * 20 = 23.
                    X2 = S.PT(iP + 1).X - 0.35 * Math.Abs(S.PT(iP + 1).X - S.PT(iP).X)
                    AUTO_MovePoint(P, DX1, DY1)
                    P.X = Math.Min(P.X, SL.AUTO_XLmax)
                    P.X = Math.Max(P.X, SL.AUTO_XLmin)
                    ' Applied last, so the neighbour limit X2 wins over AUTO_XLmin when the two
                    ' conflict.
                    P.X = Math.Min(P.X, X2)
                    ' The end point is put back onto the profile from MOD_SVE.Y_SurfaceGeneral at
                    ' its new X, rather than keeping a moved Y.
                    P.Y = MOD_SVE.Y_SurfaceGeneral(MyN, P.X, DS, P3)
                Case Nedge
                    Nprevious = Math.Max(7, Nprevious)
                    DY1 = 0
                    DX1 = DX1 * Nx1(Nprevious)
                    AUTO_MovePoint(P, DX1, DY1)
                    P.X = Math.Min(P.X, SL.AUTO_XRmax)
                    P.X = Math.Max(P.X, SL.AUTO_XRmin)
                    ' Mirror of the left end: the right end stays at least 35 percent of the
                    ' current gap away from the previous point.
                    X1 = S.PT(iP - 1).X + 0.35 * Math.Abs(S.PT(iP).X - S.PT(iP - 1).X)
                    P.X = Math.Max(P.X, X1)
                    ' The range clamps are repeated after the neighbour limit, so AUTO_XRmin and
                    ' AUTO_XRmax win over X1 when they conflict.
                    P.X = Math.Min(P.X, SL.AUTO_XRmax)
                    P.X = Math.Max(P.X, SL.AUTO_XRmin)
                    P.Y = MOD_SVE.Y_SurfaceGeneral(MyN, P.X, DS, P3)
                Case Else
                    ' Interior points move in both X and Y with the direction pair selected by
                    ' Nprevious.
                    DX1 = DX1 * Nx1(Nprevious)
                    DY1 = DY1 * Ny1(Nprevious)
                    AUTO_MovePoint(P, DX1, DY1)
                    ' X1 and X2 keep the point at least the larger of 25 percent of the adjacent
                    ' gap and MinDistPoints away from each neighbour. Example: neighbours at 20
                    ' and 40, point at 30, MinDistPoints 4: X1 = max(22.5, 24) = 24 and X2 =
                    ' min(37.5, 36) = 36.
                    X1 = S.PT(iP - 1).X + 0.25 * Math.Abs(S.PT(iP).X - S.PT(iP - 1).X)
                    X1 = Math.Max(X1, S.PT(iP - 1).X + MinDistPoints)
                    X2 = S.PT(iP + 1).X - 0.25 * Math.Abs(S.PT(iP + 1).X - S.PT(iP).X)
                    X2 = Math.Min(X2, S.PT(iP + 1).X - MinDistPoints)
                    P.X = Math.Min(P.X, X2)
                    ' Max is taken after Min, so X1 prevails if the two bounds cross.
                    P.X = Math.Max(P.X, X1)
                    ' An interior point may not rise above the higher of its two neighbours, which
                    ' keeps local peaks out of the surface.
                    P.Y = Math.Min(P.Y, Math.Max(S.PT(iP - 1).Y, S.PT(iP + 1).Y))
                    ' MyI.Bottom is the lowest elevation allowed for an interior point.
                    P.Y = Math.Max(P.Y, MyI.Bottom)
                    ' A point that lands inside an active non-RT wall is abandoned at once: the
                    ' stored point goes back to PTinit before any validation runs.
                    If (PointFallsWithinWallNotRT(DS, P, MyN)) Then
                        S.PT(iP) = PTinit
                        SKIP_MOVE = True
                        Return
                    End If
            End Select

            ' Only a real change is written into the surface; an unchanged point is flagged with
            ' SKIP_MOVE.
            If (P.X <> S.PT(iP).X) Or (P.Y <> S.PT(iP).Y) Then
                S.PT(iP) = P
            Else
                SKIP_MOVE = True
            End If

            ' Validation runs on the whole surface with the new point in place, which is why
            ' S.PT(iP) is updated first; a failing surface gets PTinit back.
            If (CheckSurfaceIsReasonableSpecificPoint(S, Xground, Yground, iP, SL) = False) Then
                S.PT(iP) = PTinit
                SKIP_MOVE = True
                Return
            End If
            SKIP_MOVE = False

        End Sub

        ''' <summary>
        ''' Variant that can pin the end elevations to user values through
        ''' OptForceElevAtLeftEnd/Y_userL and OptForceElevAtRightEnd/Y_UserR, and that refuses end
        ''' points lying within an active wall. Unlike the first variant, interior points get no
        ''' MyI.Bottom floor and no wall test.
        ''' </summary>
        Public Sub AUTO_MovePoints(ByRef S As ModBorings.SurfaceLine, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer,
                                         ByRef iP As Integer, ByVal DX1 As Double, ByVal DY1 As Double, ByRef SL As SlopeSearch,
                                         ByRef Nx1() As Integer, ByRef Ny1() As Integer, ByRef Nprevious As Integer, ByRef SKIP_MOVE As Boolean,
                                         ByRef Xground() As Double, ByRef Yground() As Double, ByRef PTinit As MODgraphs.Dpoint,
                                         ByRef OptForceElevAtLeftEnd As Boolean, ByRef Y_userL As Double,
                                         ByRef OptForceElevAtRightEnd As Boolean, ByRef Y_UserR As Double,
                                         ByRef P3 As HelixPile.MOD_3D_Project.Project3D_Deep)  ' concentric slip surfaces

            Dim Nedge As Integer = S.PT.GetUpperBound(0)
            Dim P As MODgraphs.Dpoint = S.PT(iP), X2, X1 As Double, OptOnLine As Boolean
            SKIP_MOVE = False
            Dim MinDistPoints As Double = (S.PT(Nedge).X - S.PT(0).X) / ((Nedge + 1) * 3)
            Nprevious = Nprevious + 1
            Nprevious = Math.Min(Nprevious, 8)

            Select Case iP
                Case 0
                    Nprevious = Math.Max(7, Nprevious)
                    DY1 = 0
                    DX1 = DX1 * Nx1(Nprevious)
                    X2 = S.PT(iP + 1).X - 0.35 * Math.Abs(S.PT(iP + 1).X - S.PT(iP).X)
                    AUTO_MovePoint(P, DX1, DY1)
                    P.X = Math.Min(P.X, SL.AUTO_XLmax)
                    P.X = Math.Max(P.X, SL.AUTO_XLmin)
                    P.X = Math.Min(P.X, X2)
                    ' When forced, the left end keeps the user elevation whatever X it moves to.
                    If (OptForceElevAtLeftEnd) Then
                        P.Y = Y_userL
                    Else
                        P.Y = MOD_SVE.Y_SurfaceGeneral(MyN, P.X, DS, P3)
                    End If
                Case Nedge
                    Nprevious = Math.Max(7, Nprevious)
                    DY1 = 0
                    DX1 = DX1 * Nx1(Nprevious)
                    AUTO_MovePoint(P, DX1, DY1)
                    P.X = Math.Min(P.X, SL.AUTO_XRmax)
                    P.X = Math.Max(P.X, SL.AUTO_XRmin)
                    X1 = S.PT(iP - 1).X + 0.35 * Math.Abs(S.PT(iP).X - S.PT(iP - 1).X)
                    P.X = Math.Max(P.X, X1)
                    P.X = Math.Min(P.X, SL.AUTO_XRmax)
                    P.X = Math.Max(P.X, SL.AUTO_XRmin)
                    ' Same rule for the right end, with Y_UserR.
                    If (OptForceElevAtRightEnd) Then
                        P.Y = Y_UserR
                    Else
                        P.Y = MOD_SVE.Y_SurfaceGeneral(MyN, P.X, DS, P3)
                    End If

                Case Else
                    DX1 = DX1 * Nx1(Nprevious)
                    DY1 = DY1 * Ny1(Nprevious)
                    AUTO_MovePoint(P, DX1, DY1)
                    X1 = S.PT(iP - 1).X + 0.25 * Math.Abs(S.PT(iP).X - S.PT(iP - 1).X)
                    X1 = Math.Max(X1, S.PT(iP - 1).X + MinDistPoints)
                    X2 = S.PT(iP + 1).X - 0.25 * Math.Abs(S.PT(iP + 1).X - S.PT(iP).X)
                    X2 = Math.Min(X2, S.PT(iP + 1).X - MinDistPoints)
                    P.X = Math.Min(P.X, X2)
                    P.X = Math.Max(P.X, X1)
                    ' Interior points are capped at the higher neighbour Y, as in the first
                    ' variant, but with no lower floor.
                    P.Y = Math.Min(P.Y, Math.Max(S.PT(iP - 1).Y, S.PT(iP + 1).Y))
            End Select

            If (P.X <> S.PT(iP).X) Or (P.Y <> S.PT(iP).Y) Then
                S.PT(iP) = P
            Else
                SKIP_MOVE = True
            End If

            ' OptOnLine holds the surface check result. The next statement can still turn it False
            ' when the moved point is an end lying within an active wall, that is, when
            ' SurfacePointIsWithinActiveWall returns 0 or more.
            OptOnLine = CheckSurfaceIsReasonableSpecificPoint(S, Xground, Yground, iP, SL)

            'disallows toe or back point on active wall
            If (iP = 0 Or iP = Nedge) Then If (CriticalFailureSearch.SurfacePointIsWithinActiveWall(S.PT(iP).X, MyN, DS) >= 0) Then OptOnLine = False

            ' Any failure restores PTinit and reports SKIP_MOVE True.
            If (OptOnLine = False) Then
                S.PT(iP) = PTinit
                SKIP_MOVE = True
                Return
            End If
            SKIP_MOVE = False

        End Sub
        ''' <summary>
        ''' Variant whose end points slide along the ground polyline Xground/Yground by path length,
        ''' instead of moving in X and taking Y from a profile function. Interior points move
        ''' exactly as in the other variants.
        ''' </summary>
        Public Sub AUTO_MovePointsFollowSurface(ByRef S As ModBorings.SurfaceLine, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer,
                                             ByRef iP As Integer, ByVal DX1 As Double, ByVal DY1 As Double, ByRef SL As SlopeSearch,
                                             ByRef Nx1() As Integer, ByRef Ny1() As Integer, ByRef Nprevious As Integer, ByRef SKIP_MOVE As Boolean,
                                             ByRef Xground() As Double, ByRef Yground() As Double, ByRef PTinit As MODgraphs.Dpoint,
                                             ByRef OptForceElevAtLeftEnd As Boolean, ByRef Y_userL As Double,
                                             ByRef OptForceElevAtRightEnd As Boolean, ByRef Y_UserR As Double)  ' concentric slip surfaces

            Dim Nedge As Integer = S.PT.GetUpperBound(0)
            Dim P As MODgraphs.Dpoint = S.PT(iP), X2, X1 As Double
            SKIP_MOVE = False
            Dim MinDistPoints As Double = (S.PT(Nedge).X - S.PT(0).X) / ((Nedge + 1) * 3)
            Nprevious = Nprevious + 1
            Nprevious = Math.Min(Nprevious, 8)

            Select Case iP
                Case 0
                    Nprevious = Math.Max(7, Nprevious)
                    DY1 = 0
                    DX1 = DX1 * Nx1(Nprevious)
                    X2 = S.PT(iP + 1).X - 0.35 * Math.Abs(S.PT(iP + 1).X - S.PT(iP).X)
                    ' DX1 here is a distance along the ground polyline, not an X offset. If the
                    ' slide would leave the polyline, AUTO_MovePointAlongSurfaceLine returns False
                    ' and P stays where it was.
                    AUTO_MovePointAlongSurfaceLine(P, Xground, Yground, DX1)
                    ' An overshoot is corrected by a second slide by the X difference to the
                    ' violated limit. The upper limit combines AUTO_XLmax with the 35 percent
                    ' neighbour limit X2.
                    If (P.X > Math.Min(SL.AUTO_XLmax, X2)) Then
                        DX1 = Math.Min(SL.AUTO_XLmax, X2) - P.X
                        AUTO_MovePointAlongSurfaceLine(P, Xground, Yground, DX1)
                    ElseIf (P.X < SL.AUTO_XLmin) Then
                        DX1 = SL.AUTO_XLmin - P.X
                        AUTO_MovePointAlongSurfaceLine(P, Xground, Yground, DX1)
                    End If

                Case Nedge
                    Nprevious = Math.Max(7, Nprevious)
                    DY1 = 0
                    DX1 = DX1 * Nx1(Nprevious)
                    ' X1 is computed from the point's position before the slide, with the same 35
                    ' percent rule as the other variants.
                    X1 = S.PT(iP - 1).X + 0.35 * Math.Abs(S.PT(iP).X - S.PT(iP - 1).X)
                    AUTO_MovePointAlongSurfaceLine(P, Xground, Yground, DX1)
                    ' For the right end the lower limit combines AUTO_XRmin with X1, and the upper
                    ' limit is AUTO_XRmax alone.
                    If (P.X > SL.AUTO_XRmax) Then
                        DX1 = SL.AUTO_XRmax - P.X
                        AUTO_MovePointAlongSurfaceLine(P, Xground, Yground, DX1)
                    ElseIf (P.X < Math.Max(SL.AUTO_XRmin, X1)) Then
                        DX1 = Math.Max(SL.AUTO_XRmin, X1) - P.X
                        AUTO_MovePointAlongSurfaceLine(P, Xground, Yground, DX1)
                    End If

                Case Else
                    ' Interior points use plain X/Y moves and the same neighbour and height clamps
                    ' as AUTO_MovePoints.
                    DX1 = DX1 * Nx1(Nprevious)
                    DY1 = DY1 * Ny1(Nprevious)
                    AUTO_MovePoint(P, DX1, DY1)
                    X1 = S.PT(iP - 1).X + 0.25 * Math.Abs(S.PT(iP).X - S.PT(iP - 1).X)
                    X1 = Math.Max(X1, S.PT(iP - 1).X + MinDistPoints)
                    X2 = S.PT(iP + 1).X - 0.25 * Math.Abs(S.PT(iP + 1).X - S.PT(iP).X)
                    X2 = Math.Min(X2, S.PT(iP + 1).X - MinDistPoints)
                    P.X = Math.Min(P.X, X2)
                    P.X = Math.Max(P.X, X1)
                    P.Y = Math.Min(P.Y, Math.Max(S.PT(iP - 1).Y, S.PT(iP + 1).Y))
            End Select

            If (P.X <> S.PT(iP).X) Or (P.Y <> S.PT(iP).Y) Then
                S.PT(iP) = P
            Else
                SKIP_MOVE = True
            End If

            If (CheckSurfaceIsReasonableSpecificPoint(S, Xground, Yground, iP, SL) = False) Then
                S.PT(iP) = PTinit
                SKIP_MOVE = True
                Return
            End If
            SKIP_MOVE = False
        End Sub
        Public Sub AUTO_MovePoint(ByRef P As MODgraphs.Dpoint, ByRef DX1 As Double, ByRef DY1 As Double)
            P.X += DX1
            P.Y += DY1
        End Sub
        ''' <summary>
        ''' Moves P by DLmove measured along the polyline through (Xground, Yground), positive
        ''' toward later vertices. Returns False and leaves P unchanged when P is on no segment, or
        ''' when the target distance falls before the first vertex or past the last.
        ''' </summary>
        Public Function AUTO_MovePointAlongSurfaceLine(ByRef P As MODgraphs.Dpoint, ByRef Xground() As Double, ByRef Yground() As Double, ByRef DLmove As Double) As Boolean
            If (Xground.Length <> Xground.Length) Then
                Return False
            End If
            Dim sP As New CalnotoCad.sPolylineType, nSeg As Integer = 0
            For i = 0 To Xground.Length - 1
                sP.addVertex(New CalnotoCad.sVertexType(Xground(i), Yground(i), False))
            Next
            nSeg = -1
            Dim P2 As New CalnotoCad.sVertexType(P.X, P.Y, False), DsumCurr As Double = 0
            ' DseglArray holds each segment length and DsumTot the total polyline length; IMax is
            ' the last segment index, one less than the last vertex index.
            Dim IMax As Integer = Xground.Length - 2, DseglArray(IMax) As Double, DsumTot As Double = 0
            For i = 0 To IMax
                DseglArray(i) = sP.getSegmentFromIndex(i).length
                DsumTot += DseglArray(i)
            Next
            ' Walks the segments in order, adding full lengths until the first segment whose
            ' bounding rectangle contains P. There it adds only the part up to P, so DsumCurr
            ' becomes P's distance from the first vertex.
            For i = 0 To IMax
                Dim s As CalnotoCad.slineType = sP.getSegmentFromIndex(i)
                If (s.isPointInImpliedRectangle(P2)) Then
                    Dim dLocal As Double = s.getDistanceFractionFromPoint(P2, False)
                    If ((dLocal >= 0.0) <> 0) > 1 Then GoTo nextSeg
                    DsumCurr = DsumCurr + s.length * dLocal
                    nSeg = i
                    GoTo foundSeg
                Else
                    DsumCurr = DsumCurr + s.length
                End If
nextSeg:
            Next
foundSeg:
            If (nSeg = -1) Then Return False
            ' Worked example: ground vertices (0,0), (10,0), (10,5) give segment lengths 10 and 5,
            ' total 15. P at (4,0) gives DsumCurr 4, and DLmove 8 gives DTarget 12.
            Dim DTarget As Double = DsumCurr + DLmove
            If (DTarget < 0 Or DTarget > DsumTot) Then Return False
            Dim nCurr As Integer = 0, DsumLctr As Double = 0, dLocal1 As Double = 0
            ' Finds the first segment whose cumulative end reaches DTarget, leaving DsumLctr as
            ' the distance into that segment. In the example, segment 1 is chosen with DsumLctr =
            ' 12 - 10 = 2.
            For i = 0 To IMax
                DsumLctr = DTarget - dLocal1
                dLocal1 = dLocal1 + DseglArray(i)
                If (DTarget <= dLocal1) Then
                    nCurr = i
                    Exit For
                End If
            Next
            ' A zero-length segment cannot give a fraction, so P snaps to its first vertex instead
            ' of dividing by zero.
            If (DseglArray(nCurr) = 0) Then
                Dim PP = sP.getSegmentFromIndex(nCurr).vertex(0)
                P.X = PP.x : P.Y = PP.y
                Return True
            End If
            ' In the example the fraction is 2 / 5 = 0.4 along the segment from (10,0) to (10,5).
            Dim dFraction = DsumLctr / DseglArray(nCurr)
            Dim pOut As CalnotoCad.sVertexType = sP.getSegmentFromIndex(nCurr).getPointAtDistanceFraction(dFraction)
            P.X = pOut.x : P.Y = pOut.y
            Return True
        End Function

        ''' <summary>
        ''' Scales DX1 by a draw from MOD_Statistics.GetGausse with mean 0 and standard deviation
        ''' 0.15, passing -0.5 and 0.5 as its remaining arguments.
        ''' </summary>
        Public Function AUTO_ReturnNormalDelta(ByRef DX1 As Double) As Double
            Dim mean As Double = 0.0
            Dim sigma As Double = 0.15
            Return MOD_Statistics.GetGausse(mean, sigma, True, -0.5, 0.5) * DX1
        End Function

        ''' <summary>
        ''' Fills the nine direction pairs that Nprevious indexes: 0 is no move, 1 to 4 are the
        ''' diagonals, 5 and 6 are pure Y, and 7 and 8 are pure X. Both arrays need an upper bound
        ''' of at least 8.
        ''' </summary>
        Public Sub AUTO_SetDirectionVectors(ByRef NX1() As Integer, ByRef NY1() As Integer)
            Dim ix As Integer
            ix = 0 : NX1(ix) = 0 : NY1(ix) = 0
            ix = 1 : NX1(ix) = 1 : NY1(ix) = 1
            ix = 2 : NX1(ix) = -1 : NY1(ix) = -1
            ix = 3 : NX1(ix) = 1 : NY1(ix) = -1
            ix = 4 : NX1(ix) = -1 : NY1(ix) = 1
            ix = 5 : NX1(ix) = 0 : NY1(ix) = 1
            ix = 6 : NX1(ix) = 0 : NY1(ix) = -1
            ix = 7 : NX1(ix) = 1 : NY1(ix) = 0
            ix = 8 : NX1(ix) = -1 : NY1(ix) = 0
        End Sub
        ''' <summary>
        ''' Seeds every entry of both step arrays with the search's starting steps AUTO_DXi and
        ''' AUTO_DYi.
        ''' </summary>
        Public Sub AUTO_PassInitialDeltas(ByRef DX1() As Double, ByRef DY1() As Double, ByRef Sl As SlopeSearch)
            Dim ix As Integer
            For ix = 0 To DX1.GetUpperBound(0)
                DX1(ix) = Sl.AUTO_DXi
            Next
            For ix = 0 To DY1.GetUpperBound(0)
                DY1(ix) = Sl.AUTO_DYi
            Next
        End Sub
        ''' <summary>
        ''' Whole-surface check: vertex X values must rise strictly, and no ground segment may cross
        ''' the surface strictly between the surface's two end X values. The result is preset to
        ''' False, so each GoTo ExitFunction reports failure.
        ''' </summary>
        Public Function CheckSurfaceIsReasonable(ByRef S As ModBorings.SurfaceLine, ByRef Xground() As Double, ByRef Yground() As Double) As Boolean

            CheckSurfaceIsReasonable = False
            Dim i As Integer, iMin As Integer, iMax As Integer
            iMin = S.PT.GetUpperBound(0)
            For i = 1 To iMin
                If (S.PT(i - 1).X >= S.PT(i).X) Then GoTo ExitFunction
            Next i

            Dim PT1 As MODgraphs.Dpoint, P2 As MODgraphs.Dpoint, Xint() As MODgraphs.Dpoint
            PT1.X = Xground(0)
            PT1.Y = Yground(0)
            iMax = Xground.GetUpperBound(0)
            Dim Nedge As Integer = S.PT.GetUpperBound(0)
            For i = 1 To iMax
                Xint = Nothing
                P2.X = Xground(i)
                P2.Y = Yground(i)
                ' Only the first intersection, Xint(0), is tested for each ground segment; a
                ' crossing at or beyond an end X does not count.
                If (S.PathLineIntersections(PT1, P2, Xint, False)) Then
                    If (Xint(0).X > S.PT(0).X And Xint(0).X < S.PT(Nedge).X) Then GoTo ExitFunction
                End If
                PT1 = P2
            Next i
            CheckSurfaceIsReasonable = True
ExitFunction:
        End Function

        ''' <summary>
        ''' Local check after moving vertex iP. The point must keep strict X order and at least
        ''' DXmin from its neighbours, and interior points must meet the optional angle limits. The
        ''' ground may not cross the surface inside its ends, and no surface segment midpoint may
        ''' sit above the ground value found there.
        ''' </summary>
        Public Function CheckSurfaceIsReasonableSpecificPoint(ByRef S As ModBorings.SurfaceLine, ByRef Xground() As Double,
                                                              ByRef Yground() As Double, ByRef iP As Integer, ByRef SL As SlopeSearch) As Boolean

            CheckSurfaceIsReasonableSpecificPoint = False
            Dim iMin As Integer = S.PT.GetUpperBound(0)
            ' DXmin is the span over five times the segment count; with ends at 0 and 60 and 4
            ' segments it is 3.
            Dim DXmin As Double = Math.Abs(S.PT(iMin).X - S.PT(0).X) / (5 * iMin)

            Select Case iP
                Case 0
                    If (S.PT(iP).X >= S.PT(iP + 1).X) Then GoTo ExitFunction
                    If (Math.Abs(S.PT(iP + 1).X - S.PT(iP).X) < DXmin) Then GoTo ExitFunction
                Case iMin
                    If (S.PT(iP).X <= S.PT(iP - 1).X) Then GoTo ExitFunction
                    If (Math.Abs(S.PT(iP).X - S.PT(iP - 1).X) < DXmin) Then GoTo ExitFunction
                Case Else
                    If (S.PT(iP).X <= S.PT(iP - 1).X Or S.PT(iP).X >= S.PT(iP + 1).X) Then GoTo ExitFunction
                    If (Math.Abs(S.PT(iP).X - S.PT(iP - 1).X) < DXmin) Then GoTo ExitFunction
                    If (Math.Abs(S.PT(iP + 1).X - S.PT(iP).X) < DXmin) Then GoTo ExitFunction

                    If (SL.LimitNegativeAngle) Then
                        Dim NAL As Double = RAD(SL.NegAngLim)
                        ' PhiC is the angle FindAngle_From3Points returns for vertex iP and its
                        ' two neighbours; NegAngLim and PosAngLim are in degrees and converted
                        ' with RAD.
                        Dim PhiC As Double = FindAngle_From3Points(S.PT(iP), S.PT(iP + 1), S.PT(iP - 1))
                        If (Math.Sin(PhiC) < Math.Sin(NAL)) Then GoTo ExitFunction
                    End If

                    If (SL.LimitAngleSmall) Then
                        Dim PAL As Double = RAD(SL.PosAngLim)
                        Dim PhiC As Double = FindAngle_From3Points(S.PT(iP), S.PT(iP + 1), S.PT(iP - 1))
                        If (PhiC < PAL) Then GoTo ExitFunction
                    End If

            End Select

            If (SlidingSurfaceIntersectedByGround(S, Xground, Yground) = False) Then

                'second check because phreatic surface now has moved
                Dim Xrestrict As Double = 0, nassigned As Integer = 0
                ' For each surface segment, the ground value at the midpoint X is looked up, and
                ' the surface fails if its midpoint Y lies above that value. Segments where
                ' Find_VALatX finds no value are not tested. Example: a segment from (10,5) to
                ' (20,7) has midpoint (15,6), so a ground value of 5.5 there rejects it.
                For i = 1 To S.PT.GetUpperBound(0)
                    If (Find_VALatX(Xground, Yground, 0.5 * (S.PT(i - 1).X + S.PT(i).X), Xrestrict, nassigned)) Then
                        If (Xrestrict < 0.5 * (S.PT(i - 1).Y + S.PT(i).Y)) Then GoTo ExitFunction
                    End If
                Next i

                CheckSurfaceIsReasonableSpecificPoint = True
            End If
ExitFunction:

        End Function

        ''' <summary>
        ''' Shared overload. Both angle limits always apply, taken from NegAngLimit and PosAngLimit
        ''' instead of the SL switches. There is no midpoint test, only the ground-crossing test.
        ''' </summary>
        Public Shared Function CheckSurfaceIsReasonableSpecificPoint(ByRef S As ModBorings.SurfaceLine, ByRef Xground() As Double, ByRef Yground() As Double,
                                                                     ByRef iP As Integer, ByRef SL As SlopeSearch, ByRef NegAngLimit As Double, ByRef PosAngLimit As Double) As Boolean

            CheckSurfaceIsReasonableSpecificPoint = False
            Dim iMin As Integer = S.PT.GetUpperBound(0)
            Dim DXmin As Double = Math.Abs(S.PT(iMin).X - S.PT(0).X) / (5 * iMin)
            Dim PAL As Double
            Select Case iP
                Case 0
                    If (S.PT(iP).X >= S.PT(iP + 1).X) Then GoTo ExitFunction
                    If (Math.Abs(S.PT(iP + 1).X - S.PT(iP).X) < DXmin) Then GoTo ExitFunction
                Case iMin
                    If (S.PT(iP).X <= S.PT(iP - 1).X) Then GoTo ExitFunction
                    If (Math.Abs(S.PT(iP).X - S.PT(iP - 1).X) < DXmin) Then GoTo ExitFunction
                Case Else
                    If (S.PT(iP).X <= S.PT(iP - 1).X Or S.PT(iP).X >= S.PT(iP + 1).X) Then GoTo ExitFunction
                    If (Math.Abs(S.PT(iP).X - S.PT(iP - 1).X) < DXmin) Then GoTo ExitFunction
                    If (Math.Abs(S.PT(iP + 1).X - S.PT(iP).X) < DXmin) Then GoTo ExitFunction

                    Dim NAL As Double = RAD(NegAngLimit)
                    Dim PhiC As Double = FindAngle_From3Points(S.PT(iP), S.PT(iP + 1), S.PT(iP - 1))
                    If (Math.Sin(PhiC) < Math.Sin(NAL)) Then GoTo ExitFunction
                    PAL = RAD(PosAngLimit)
                    If (PhiC < PAL) Then GoTo ExitFunction
            End Select

            If (SlidingSurfaceIntersectedByGround(S, Xground, Yground) = False) Then CheckSurfaceIsReasonableSpecificPoint = True
ExitFunction:

        End Function

        ''' <summary>
        ''' Returns True when PT lies strictly between the left surface X and the first
        ''' right-surface X of a non-RT wall that is active at stage MyN, and also above that wall's
        ''' active bottom.
        ''' </summary>
        Public Function PointFallsWithinWallNotRT(ByRef DS As MOD_DesignSection.DesignSection, ByRef PT As MODgraphs.Dpoint, ByRef MyN As Integer) As Boolean
            For i = 0 To DS.GetNumberOfWalls
                If (Not DS.Staging(i).MyWall.UseRT_Wall AndAlso DS.Staging(i).S(MyN).AnyWallIsActive) Then
                    If (PT.X > DS.Staging(i).S(MyN).GetSurfaceELleftX And PT.X < DS.Staging(i).S(MyN).SurfaceR(0).X) Then
                        'and elevation adjust
                        If (PT.Y > DS.Staging(i).S(MyN).WallBottomActive) Then Return True
                    End If
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' True when a ground segment crosses the surface strictly between its end X values. X
        ''' values are rounded to 5 decimals first, so an intersection that rounds to an end X
        ''' counts as at the end and is ignored.
        ''' </summary>
        Public Shared Function SlidingSurfaceIntersectedByGround(ByRef S As ModBorings.SurfaceLine, ByRef Xground() As Double, ByRef Yground() As Double) As Boolean
            Dim PT1 As MODgraphs.Dpoint, P2 As MODgraphs.Dpoint, Xint() As MODgraphs.Dpoint
            Dim i As Integer, iMax As Integer
            PT1.X = Xground(0)
            PT1.Y = Yground(0)
            iMax = Xground.GetUpperBound(0)
            Dim Nedge As Integer = S.PT.GetUpperBound(0)
            For i = 1 To iMax
                Xint = Nothing
                P2.X = Xground(i)
                P2.Y = Yground(i)
                If (S.PathLineIntersections(PT1, P2, Xint, False)) Then
                    If ((Math.Round(Xint(0).X, 5) > Math.Round(S.PT(0).X, 5)) And (Math.Round(Xint(0).X, 5) < Math.Round(S.PT(Nedge).X, 5))) Then
                        Return True
                    End If
                End If
                PT1 = P2
            Next i
            Return False
        End Function

        ''' <summary>
        ''' Convergence test for the search steps: True only when every DXi, and every DYi except
        ''' the first and last, is at most DXC. The end points in the AUTO_MovePoints variants never
        ''' move in Y.
        ''' </summary>
        Public Function AUTO_DXiCheckTolerance(ByRef DXi() As Double, ByRef DYi() As Double, ByRef DXC As Double) As Boolean
            Dim i As Integer
            AUTO_DXiCheckTolerance = True

            For i = 0 To DXi.GetUpperBound(0)
                If (DXi(i) > DXC) Then
                    AUTO_DXiCheckTolerance = False
                    Exit Function
                End If
            Next
            For i = 1 To DYi.GetUpperBound(0) - 1
                If (DYi(i) > DXC) Then
                    AUTO_DXiCheckTolerance = False
                    Exit Function
                End If
            Next


        End Function

        ''' <summary>
        ''' Extrapolates a third surface one step beyond S1 to S2, point by point: each coordinate
        ''' is S2 + (S2 - S1). Example: X 10 in S1 and 12 in S2 gives 14. S2 must have at least as
        ''' many points as S1. Sresult changes only when the extrapolated surface passes
        ''' CheckSurfaceIsReasonable.
        ''' </summary>
        Public Function AUTO_ExtrapolateSurface(ByRef S1 As ModBorings.SurfaceLine, ByRef S2 As ModBorings.SurfaceLine, ByRef Sresult As ModBorings.SurfaceLine,
                                               ByRef Xground() As Double, ByRef Yground() As Double) As Boolean

            Dim i As Integer, Sextrap As New ModBorings.SurfaceLine
            ReDim Sextrap.PT(S1.PT.GetUpperBound(0))
            For i = 0 To S1.PT.GetUpperBound(0)
                Sextrap.PT(i).X = 2 * S2.PT(i).X - S1.PT(i).X
            Next
            For i = 0 To S1.PT.GetUpperBound(0)
                Sextrap.PT(i).Y = 2 * S2.PT(i).Y - S1.PT(i).Y
            Next

            AUTO_ExtrapolateSurface = CheckSurfaceIsReasonable(Sextrap, Xground, Yground)

            If (AUTO_ExtrapolateSurface) Then
                Sextrap.Copy(Sextrap, Sresult)
            End If
        End Function
        ''' <summary>
        ''' Adds the shear resistance of each element in SPL that is active at stage MyN and of Type
        ''' 4 to the slice where the surface cuts it. The counter i numbers only those elements, in
        ''' list order, and picks the matching entry of SupportElemShearProfiles, so that array must
        ''' match them in size and order.
        ''' </summary>
        Public Sub SetSupportElementResistances(ByRef SPL As List(Of MOD_SupportElement.SupportElement),
                                                ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                                ByRef DR_Side As Integer, ByRef S As MOD_SlopeStabl.SlidingSurface,
                                                ByRef SL As SlopeSearch, ByRef SLP As SlopePoint, ByRef MySoils As List(Of MODsoils.Soil),
                                                ByRef MyB As MOD_BoringClass.Boring, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                                ByVal OptUseMobilizedShear As Boolean)

            Dim i As Integer = -1
            For Each SP As MOD_SupportElement.SupportElement In SPL
                If (SP.IsActive(MyN) And SP.Type = 4) Then
                    i = i + 1
                    Dim iSlice As Integer = -1
                    Dim TSHEAR As Double = TshearSupportElementPile(SP, MyN, DS, DR_Side, S, SL, SLP, MySoils, MyB, tempUserCode,
                                                                    iSlice, SupportElemShearProfiles(i))
                    ' iSlice stays -1 when the element does not cut the surface, and then nothing
                    ' is added.
                    If (iSlice >= 0) Then
                        ' S_Angle is the element angle in radians, turned by a quarter turn.
                        Dim S_Angle As Double = RAD(SP.Angle) - Math.PI / 2
                        If (OptUseMobilizedShear) Then
                            ' DR_Side is tested as a Boolean here: any nonzero side multiplies the
                            ' shear by -DR_Side, so side 1 negates it and side -1 keeps it.
                            If (DR_Side) Then TSHEAR = TSHEAR * (-DR_Side)
                            ' Mobilized mode applies the shear as normal nail forces. The other
                            ' branch applies it through the moment-force routine, with zero for
                            ' its second and third arguments.
                            S.Slices(iSlice).Force_GenerateNormalNailForcesToSlices(TSHEAR, S_Angle, DR_Side)
                        Else
                            If (DR_Side) Then TSHEAR = TSHEAR * (-DR_Side)
                            S.Slices(iSlice).
                                Force_GenerateMomentsForcesToSlices(TSHEAR, 0, 0, S_Angle, DR_Side, False)
                        End If

                    End If
                End If
            Next

        End Sub


        ''' <summary>
        ''' Computes a pile's shear resistance, divided by SP.S, where the slip surface cuts the
        ''' element line from (x1, z1) to (x2, z2). A pushover run at the cut elevation gives shear
        ''' and moment capacities at the length from the top. The result is the smaller of the shear
        ''' capacity and the lateral force at the moment capacity. Returns 0, with iSlice at -1,
        ''' when there is no cut.
        ''' </summary>
        Public Function TshearSupportElementPileExact(ByRef SP As MOD_SupportElement.SupportElement, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
                                            ByRef DR_Side As Integer, ByRef S As MOD_SlopeStabl.SlidingSurface, ByRef SL As SlopeSearch, ByRef SLP As SlopePoint,
                                              ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring,
                                              ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef iSlice As Integer,
                                              ByRef P3 As HelixPile.MOD_3D_Project.Project3D_Deep)

            iSlice = -1
            Dim XINT As Double, ZGROUND As Double, TVALUE As Double = 0
            With S
                If (.IntersectsLine(XINT, ZGROUND, SP.x1, SP.z1(), SP.x2, SP.z2(), iSlice)) Then
                    Dim X As New MOD_HelicalPileResults.HelicalPileResults : Dim aSEC As New MOD_SupportElementCalculator.SupportElementCalculator
                    X = aSEC.PerformePilePushOverAllStagesAtLengthFromTop(DS, SP, MySoils, ZGROUND, MyN, P3, DR_Side)
                    ' lTen is the straight distance from the element top (x1, z1) to the cut.
                    ' Example: top (0,0) and cut at (3,-4) give 5.
                    Dim lTen As Double = Math.Sqrt((SP.x1 - XINT) ^ 2 + (SP.z1 - ZGROUND) ^ 2)
                    Dim Vcap As Double = X.GetVcapAtDepth(lTen, MyN), Mcap As Double = X.GetMcapAtDepth(lTen, MyN, DR_Side)
                    ' Moment values in the LateralPY table are made positive, so the lookup by
                    ' Mcap works on magnitudes; this changes X's table in place.
                    For ij = 0 To X.LateralPY(MyN).PY.GetUpperBound(0)
                        X.LateralPY(MyN).PY(ij).M = Math.Abs(X.LateralPY(MyN).PY(ij).M)
                    Next
                    Dim sinCap As Double = X.ReturnLateralFxAtMoment(X.LateralPY(MyN), Mcap)
                    TVALUE = Math.Min(Vcap, sinCap) / SP.S
                End If
            End With
            Return TVALUE
        End Function
    End Class


#End Region

End Module
