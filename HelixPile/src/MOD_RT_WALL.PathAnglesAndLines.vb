' Builds the closed outline of a retaining wall as the coordinate arrays R.x/R.y, subdivides its
' edges into sampled lines in R.RL, and writes face angles by elevation into the BL/BR arrays of a
' WallResults. The outline comes either from a stack of segmental blocks (Set_RT_WallPath_Blocks)
' or from user points (Set_RT_WallPath_USER), and InsertCapToPath can splice a cap shape into it
' afterwards. Set_RT_Wall_Lines reads the finished outline, calls Sort_RT_Wall_Points and, for
' path walls, Set_RT_SegmentWallInclinationAngles. Set_RT_Wall_Angles picks the BASE or USER angle
' routine by R.useUserPTS. Both routines index R.x/R.y, so the outline must be built before lines
' or angles are computed.
Imports HelixPile.MOD_WallResults.WallInstance
Imports HelixPile.MOD_Walls.SEG

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Sums the block heights and the ConvDX-scaled block offsets, then places the stack with its
    ''' top-left origin at (W.X + offset, W.Top - total height). It turns the assembled points into
    ''' R.x/R.y, rotates them for an inclined wall, sets R.B and closes the outline.
    ''' </summary>
    Public Sub Set_RT_WallPath_Blocks(ByRef R As RT_Wall, ByRef W As MOD_WallResults.WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation)

        Dim Hwall As Double = 0
        Dim Lwall As Double = 0
        Dim offset As Double = 0

        Dim Xwall As Integer = R.Blocks.Count - 1
        Dim Top As Double
        Dim LeftX As Double
        Dim TmpBlock As MOD_SegmentalBlock.SegmentalBlock



        ' With no blocks, R.x, R.y and R.B are left unchanged.
        If R.Blocks.Count = 0 Then Exit Sub

        For Each TmpBlock In R.Blocks
            Hwall = Hwall + TmpBlock.h
            offset = offset + (TmpBlock.Offset * MyI.ConvDX)
        Next
        ' The first block's offset is taken back out, so only the blocks after it shift the left
        ' edge. Example: offsets 0.2, 0.1, 0.1 with ConvDX 1 give 0.4 - 0.2 = 0.2.
        offset = offset - (R.Blocks(0).Offset * MyI.ConvDX)


        Lwall = Hwall
        Top = W.Top - Lwall
        LeftX = W.X + offset

        Dim PTS As New List(Of MODgraphs.Dpoint)
        ' The point list and the block positions get the same LeftX, Top and start index.
        PTS = MOD_SegmentalBlock.SegmentalBlock.AssemblePointsFromStack(R.Blocks, LeftX, Top, 0, MyI, W.Top)
        'the 0 indicates start point 0 in the list!
        Call MOD_SegmentalBlock.SegmentalBlock.PositionBlockList(R.Blocks, LeftX, Top, 0, MyI)

        ''remove duplicate points 
        Call Mod_Math.PointListRemoveSequentialDuplicates(PTS)
        ' Xwall is recomputed after duplicates are removed, so the arrays match the reduced count.
        Xwall = PTS.Count - 1

        ReDim R.x(Xwall)
        ReDim R.y(Xwall)
        For i As Integer = 0 To Xwall
            R.x(i) = PTS.Item(i).X
            R.y(i) = PTS.Item(i).Y
        Next

        ' The outline and every block are rotated by the same BetaWall, converted with RAD, about
        ' the same pivot (W.X, W.Top).
        If W.WallIsInclined Then
            Call Mod_Math.Rotate_CoordinatesMult(R.x, R.y, W.X, W.Top, RAD(W.BetaWall))
            For Each b As MOD_SegmentalBlock.SegmentalBlock In R.Blocks
                Call b.RotateCoordinates(W.X, W.Top, RAD(W.BetaWall))
            Next

        End If

        ' R.B is the straight distance from the first point to the next-to-last point. It needs at
        ' least two points after de-duplication.
        R.B = Math.Sqrt((R.x(Xwall - 1) - R.x(0)) ^ 2 + (R.y(Xwall - 1) - R.y(0)) ^ 2)
        'round to 5 decimal point beacuse If the the number is too small it will be incorrectly assigned by the program as zero!
        R.B = Math.Round(R.B, 5)

        'close wall path
        If (R.x(Xwall) <> R.x(0)) And (R.y(Xwall) <> R.y(0)) Then
            ' A copy of point 0 is appended only when the last point differs from the first in
            ' both x and y. A last point that shares x or y with the first is left as it is.
            Xwall = Xwall + 1
            ReDim Preserve R.x(Xwall)
            ReDim Preserve R.y(Xwall)
            R.x(Xwall) = R.x(0)
            R.y(Xwall) = R.y(0)
        End If


    End Sub

    ''' <summary>
    ''' Lowers the top vertices and inserts cap points after the first top vertex. Example: Ymax 10,
    ''' h1_cap 1, h2_cap 0.5, R.x(0) 0, L1_cap 0.2, L2_cap 1 and no cope. This gives y2 = 9 and y1 =
    ''' 9.5, and the cap points are (0.2,9), (0.2,10), (1.2,10) and (1.2,9.5).
    ''' </summary>
    Public Sub InsertCapToPath(ByRef R As RT_Wall)


        Dim Plist As New List(Of MODgraphs.Dpoint)
        Dim Ymax As Double = Mod_Math.Array_FindMax(R.y)
        Dim y1 As Double = Ymax - R.h2_cap
        Dim y2 As Double = Ymax - R.h1_cap
        Dim Xmax As Double = R.x(0)
        Dim UB As Integer = R.x.GetUpperBound(0)
        Dim iVertStart = 0

        For i = 0 To UB
            ' Exact equality is used here. If no element equals Ymax, iVertStart stays 0.
            If R.y(i) = Ymax Then iVertStart = i : Exit For

        Next


        Dim pt As MODgraphs.Dpoint

        'create point list
        For i = 0 To UB
            pt = New MODgraphs.Dpoint
            pt.X = R.x(i)
            pt.Y = R.y(i)
            ' Later points at Ymax drop to Ymax - h2_cap and the first one to Ymax - h1_cap. The
            ' cap then spans between these two levels.
            If R.y(i) = Ymax And i > iVertStart Then pt.Y = y1
            If R.y(i) = Ymax And i = iVertStart Then pt.Y = y2
            Plist.Add(pt)
        Next

        Dim CAP As New List(Of MODgraphs.Dpoint)
        'create cap points list
        CAP.Add(New MODgraphs.Dpoint With {.X = Xmax + R.L1_cap, .Y = y2})
        CAP.Add(New MODgraphs.Dpoint With {.X = Xmax + R.L1_cap, .Y = Ymax})
        If R.CopeTop Then
            ' The cope cuts back from the far cap corner by Hcope / tan(AngleCope). Example: Hcope
            ' 0.3 at 45 degrees, with L1_cap + L2_cap = 1.2, gives the points (0.9, Ymax) and
            ' (1.2, Ymax - 0.3).
            Dim xx As Double = Xmax + R.L1_cap + R.L2_cap - (R.Hcope / Math.Tan(RAD(R.AngleCope)))
            CAP.Add(New MODgraphs.Dpoint With {.X = xx, .Y = Ymax})
            CAP.Add(New MODgraphs.Dpoint With {.X = Xmax + R.L1_cap + R.L2_cap, .Y = Ymax - R.Hcope})
        Else
            CAP.Add(New MODgraphs.Dpoint With {.X = Xmax + R.L1_cap + R.L2_cap, .Y = Ymax})
        End If

        CAP.Add(New MODgraphs.Dpoint With {.X = Xmax + R.L1_cap + R.L2_cap, .Y = y1})

        ' Iterating backwards lets RemoveAt drop a repeat without shifting entries that have not
        ' been checked yet. Zero lengths or heights produce such repeats.
        For i = CAP.Count - 1 To 1 Step -1
            If CAP(i).X = CAP(i - 1).X And CAP(i).Y = CAP(i - 1).Y Then CAP.RemoveAt(i)
        Next

        'add CAP.POINTS  to the main list
        For i = 0 To CAP.Count - 1
            ' Consecutive insert positions keep the cap points in their built order, directly
            ' after the first top vertex.
            Plist.Insert(iVertStart + 1 + i, CAP(i))
        Next

        'reconstruct the array data for x(i), y(i)
        UB = Plist.Count - 1
        ReDim R.x(UB)
        ReDim R.y(UB)
        For i = 0 To UB
            R.x(i) = Plist(i).X
            R.y(i) = Plist(i).Y
        Next


    End Sub
    ''' <summary>
    ''' Needs at least two user points. The height R.H is the maximum user y minus the minimum user
    ''' y; with UserHasKey, the first point's y is used instead of the minimum. Each point maps to
    ''' (W.X + ux, W.Top - (R.H - uy)). Example: with user y from 0 to 12 and W.Top 100, R.H is 12,
    ''' y 12 maps to 100 and y 0 maps to 88.
    ''' </summary>
    Public Sub Set_RT_WallPath_USER(ByRef R As RT_Wall, ByRef W As MOD_WallResults.WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation)

        If R.UserPT.Count <= 1 Then Exit Sub

        Dim i As Integer
        Dim Xwall As Integer = R.UserPT.Count - 1
        Dim HUP As Double = R.UserPT.Item(0).Y
        Dim ygrnd As Double = R.UserPT.Item(0).Y


        If R.UserHasKey = False Then
            For i = 0 To Xwall
                HUP = Math.Max(HUP, R.UserPT.Item(i).Y)
                ygrnd = Math.Min(ygrnd, R.UserPT.Item(i).Y)
            Next
        Else
            For i = 0 To Xwall
                HUP = Math.Max(HUP, R.UserPT.Item(i).Y)
            Next
        End If


        R.H = HUP - ygrnd
        ReDim R.x(Xwall)
        ReDim R.y(Xwall)

        ' The last slot is filled separately below, depending on whether the path is already
        ' closed.
        For i = 0 To Xwall - 1
            R.x(i) = W.X + R.UserPT.Item(i).X
            R.y(i) = W.Top - (R.H - R.UserPT.Item(i).Y)
        Next

        ' The test compares the transformed first point with the raw last user point. If they
        ' differ in x or y, the last user point is transformed into slot Xwall and a copy of point
        ' 0 is appended; otherwise slot Xwall takes point 0.
        If R.x(0) = R.UserPT.Item(Xwall).X = False Or R.y(0) = R.UserPT.Item(Xwall).Y = False Then
            i = Xwall
            R.x(i) = W.X + R.UserPT.Item(i).X
            R.y(i) = W.Top - (R.H - R.UserPT.Item(i).Y)
            Xwall = Xwall + 1
            ReDim Preserve R.x(Xwall)
            ReDim Preserve R.y(Xwall)
            R.x(Xwall) = R.x(0)
            R.y(Xwall) = R.y(0)
        Else
            R.x(Xwall) = R.x(0)
            R.y(Xwall) = R.y(0)
        End If

        ' The line sampling and base lines are built from the finished closed outline.
        Call Set_RT_Wall_Lines(R, W)
        Call Set_RT_WallBaseUserLines(R)

    End Sub
    ''' <summary>
    ''' User-point walls use the USER routine, which takes the instance and results in swapped
    ''' argument order.
    ''' </summary>
    Public Sub Set_RT_Wall_Angles(ByRef R As RT_Wall, ByRef W As MOD_WallResults.WallResults, ByRef Winst As WallInstance)

        If R.useUserPTS = True Then
            Call Set_RT_Wall_Angles_USER(R, Winst, W)

        Else
            Call Set_RT_Wall_Angles_BASE(R, W, Winst)

        End If

    End Sub


    ''' <summary>
    ''' IRT is the first vertex at the result top, compared at 4 decimals. Segments before IRT set
    ''' BL, and segments from IRT+1 up to the vertex at elevation Top - L set BR.
    ''' </summary>
    Public Sub Set_RT_Wall_Angles_BASE(ByRef R As RT_Wall, ByRef W As MOD_WallResults.WallResults, ByRef Winst As WallInstance)

        Dim i As Integer
        Dim IRT As Integer
        Dim bTopFound As Boolean = False

        For i = 0 To R.x.GetUpperBound(0)
            If Math.Round(R.y(i), 4) = Math.Round(W.RES.Top, 4) Then
                IRT = i
                bTopFound = True
                Exit For
            End If
        Next


        Dim y As Double
        Dim IRTB As Integer
        Dim ix As Integer
        If Winst.WallIsInclined = True Then
            If Not Winst.BetaWall = 0 Then

                ' This fallback runs only when no vertex matched the top. For positive BetaWall it
                ' takes the first vertex at or above the top. For negative BetaWall it compares
                ' against the line through (RES.X, RES.Top) with slope tan(BetaWall). IRT stays 0
                ' if nothing matches.
                If IRT = 0 AndAlso Not bTopFound Then

                    If Winst.BetaWall > 0 Then
                        For i = 0 To R.x.GetUpperBound(0)
                            If R.y(i) >= Math.Round(W.RES.Top, 4) Then
                                IRT = i
                                Exit For
                            End If
                        Next
                    Else
                        For i = 0 To R.x.GetUpperBound(0)
                            y = W.RES.Top + (R.x(i) - W.RES.X) * Math.Tan(RAD(Winst.BetaWall))
                            If R.y(i) >= Math.Round(y, 4) Then
                                IRT = i
                                Exit For
                            End If
                        Next

                    End If
                End If

            End If

        End If


        'Find iRTB
        IRTB = IRT + 1
        ' Defaults to the last vertex when no vertex after IRT lies at Top - L at 3 decimals.
        ix = R.x.GetUpperBound(0)
        For i = IRTB To R.x.GetUpperBound(0)
            If Math.Round(R.y(i), 3) = Math.Round(W.RES.Top - W.RES.L, 3) Then
                ix = i
                Exit For
            End If
        Next

        Dim y1 As Double
        Dim y2 As Double

        Dim ang As Double

        Dim iNode1 As Integer

        y1 = R.y(IRT)
        iNode1 = IRT
        ' Reads index IRT - 1, so IRT must be at least 1. The values are overwritten in the loop.
        y2 = R.y(iNode1 - 1)

        ' Each non-horizontal segment gets atan(dy/dx), or pi/2 (Asin(1)) when vertical. That
        ' angle is written to every BL entry whose elevation lies between y1 and y2, so only
        ' rising segments match. Later segments overwrite shared elevations. Example: (0,0) to
        ' (1,2) gives atan(2) = 1.107.
        For iNode1 = 0 To IRT - 1
            y1 = R.y(iNode1)
            y2 = R.y(iNode1 + 1)
            If y1 <> y2 Then
                ang = Math.Asin(1)
                If R.x(iNode1 + 1) <> R.x(iNode1) Then ang = Math.Atan((y2 - y1) / (R.x(iNode1 + 1) - R.x(iNode1)))
                For i = 0 To W.Nd
                    If W.RES.EL(i) <= y2 And W.RES.EL(i) >= y1 Then W.BL(i) = ang
                Next
            End If

        Next

        y1 = R.y(IRTB)
        iNode1 = IRTB
        y2 = R.y(iNode1 + 1)


        ' The slope sign is flipped and the elevation window runs from y2 up to y1, so descending
        ' segments match. Example: (5,10) to (6,8) gives atan(2) = 1.107.
        For iNode1 = IRTB To ix - 1
            y1 = R.y(iNode1)
            y2 = R.y(iNode1 + 1)
            If y1 <> y2 Then
                ang = Math.Asin(1)
                If R.x(iNode1 + 1) <> R.x(iNode1) Then ang = Math.Atan(-(y2 - y1) / (R.x(iNode1 + 1) - R.x(iNode1)))
                For i = 0 To W.Nd
                    If W.RES.EL(i) <= y1 And W.RES.EL(i) >= y2 Then W.BR(i) = ang
                Next
            End If



        Next

        If R.UseKey Then
            ' From the index Find_iAtEL returns for elevation Top - R.H down to Nd, both faces are
            ' forced vertical.
            Dim ipm As Integer = Find_iAtEL(W, W.RES.Top - R.H)

            For i = ipm To W.Nd
                W.BL(i) = 0.5 * Math.PI
                W.BR(i) = 0.5 * Math.PI

            Next
        End If

        ' For path walls, each negative BL entry is replaced. iBot is the first vertex at or above
        ' that elevation. A is a FindAnglefromX angle built from points iBot-1 and iBot with
        ' y(iBot+1). Scanning back from iBot-1, the first segment with a non-negative angle whose
        ' sine exceeds the absolute sine of A (at 4 decimals) sets BL to the angle from point j to
        ' point iBot.
        If R.Type = enmGoldenBar.RetainingWallAlongPath Then

            For i = 0 To W.BL.GetUpperBound(0)
                If W.BL(i) < 0 Then
                    Dim iBot As Integer = -1
                    Dim AngX As Double

                    For iBot = 0 To R.y.GetUpperBound(0) - 1
                        If R.y(iBot) >= W.RES.EL(i) Then
                            Exit For
                        End If
                    Next

                    ' iBot 0 leaves the entry negative. iBot 1 has no earlier segment to scan, so
                    ' A itself is used.
                    If iBot > 1 Then
                        Dim A As Double = FindAnglefromX(R.x(iBot), R.y(iBot + 1), R.x(iBot - 1), R.y(iBot - 1))
                        For j = iBot - 1 To 0 Step -1
                            AngX = FindAnglefromX(R.x(j + 1), R.y(j + 1), R.x(j), R.y(j))
                            If AngX >= 0 Then
                                If Math.Round(Math.Sin(AngX), 4) > Math.Round(Math.Abs(Math.Sin(A)), 4) Then
                                    Dim a0 As Double = FindAnglefromX(R.x(iBot), R.y(iBot), R.x(j), R.y(j))
                                    W.BL(i) = a0
                                    Exit For
                                End If
                            End If

                        Next
                    ElseIf iBot = 1 Then
                        Dim A As Double = FindAnglefromX(R.x(iBot), R.y(iBot + 1), R.x(iBot - 1), R.y(iBot - 1))
                        W.BL(i) = A
                    End If
                End If
            Next

            ' BL entries whose absolute tangent equals the absolute tangent of BetaWall (at 4
            ' decimals) are replaced with the steepest chord from point iW-1 to a later vertex up
            ' to the top-left point. A chord counts only if it does not cross any segment in
            ' between.
            If Winst.WallIsInclined = True Then
                If Not Winst.BetaWall = 0 Then
                    Dim iRTtopLeft As Integer = R.ReturnTopLeftWallPT(Winst)
                    Dim tanX As Double = Math.Round(Math.Abs(Math.Tan(RAD(Winst.BetaWall))), 4)
                    Dim AngX As Double
                    Dim iW As Integer
                    Dim iJ As Integer
                    Dim AngMax As Double
                    Dim AngA As Double = RAD(Winst.BetaWall)
                    Dim bCOM As Boolean
                    Dim bAngSet As Boolean


                    For i = W.BL.GetUpperBound(0) To 0 Step -1
                        AngX = Math.Round(Math.Abs(Math.Tan(W.BL(i))), 4)
                        If AngX = tanX Then
                            iW = R.FindRTPointFromLeft(W.RES.EL(i))
                            If iW < iRTtopLeft - 1 And iW > 0 Then
                                AngMax = AngA
                                ' When the segment ending at iW is not at the batter angle, the
                                ' chord start moves one vertex forward.
                                If Not Math.Round(FindAnglefromX(R.x(iW), R.y(iW), R.x(iW - 1), R.y(iW - 1)), 4) = Math.Round(AngA, 4) Then
                                    iW = iW + 1

                                End If
                                AngX = AngA
                                bAngSet = False
                                For iJ = iW + 1 To iRTtopLeft
                                    AngMax = FindAnglefromX(R.x(iJ), R.y(iJ), R.x(iW - 1), R.y(iW - 1))
                                    If AngMax > AngX Then
                                        bCOM = False
                                        For j = iW + 1 To iJ - 1
                                            If LineSegmentsIntersectLine1InMiddle(R.x(iJ), R.y(iJ), R.x(iW - 1), R.y(iW - 1), R.x(j - 1), R.y(j - 1), R.x(j), R.y(j), 5) Then
                                                bCOM = True
                                                Exit For
                                            End If
                                        Next
                                        If bCOM = False Then
                                            AngX = AngMax
                                            bAngSet = True
                                        End If
                                    End If

                                Next
                                If bAngSet = True Then W.BL(i) = AngX



                            End If

                        End If

                    Next

                    ' Removes single-entry spikes: a value differing from two equal neighbours is
                    ' replaced. The extra increment skips the next index.
                    For i = 2 To W.BL.GetUpperBound(0) - 2
                        If W.BL(i - 1) = W.BL(i + 1) And Not W.BL(i) = W.BL(i - 1) Then
                            W.BL(i) = W.BL(i - 1)
                            i = i + 1
                        End If

                    Next

                    ' Runs backwards down to index 5. A value differing from both of its unequal
                    ' neighbours takes its lower neighbour. Incrementing i under Step -1 makes the
                    ' next pass re-check the same index, which now equals its lower neighbour.
                    For i = W.BL.GetUpperBound(0) - 2 To 5 Step -1
                        If Not W.BL(i - 1) = W.BL(i + 1) AndAlso (Not W.BL(i) = W.BL(i - 1) And Not W.BL(i) = W.BL(i + 1)) Then
                            W.BL(i) = W.BL(i - 1)
                            i = i + 1
                        End If

                    Next


                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Works like the BASE routine, but IRT is the first vertex at or above W.Top at 3 decimals.
    ''' The BR pass starts at IRT itself rather than IRT + 1.
    ''' </summary>
    Public Sub Set_RT_Wall_Angles_USER(ByRef R As RT_Wall, ByRef W As MOD_WallResults.WallInstance, ByRef Wres As MOD_WallResults.WallResults)

        Dim i As Integer
        Dim IRT As Integer

        For i = 0 To R.x.GetUpperBound(0)
            If Math.Round(R.y(i), 3) >= Math.Round(W.Top, 3) Then
                IRT = i
                Exit For
            End If
        Next

        'find IRTB
        Dim IRTB As Integer = IRT
        Dim ix As Integer
        For i = IRTB To R.x.GetUpperBound(0)
            If Math.Round(R.y(i), 5) = Math.Round(W.Top - W.L, 5) Then
                ix = i
                Exit For
            End If
            ' This runs on each unmatched vertex, so without a match ix ends at the upper bound
            ' minus 1.
            ix = R.x.GetUpperBound(0) - 1
        Next


        Dim y1 As Double
        Dim y2 As Double

        Dim ang As Double

        Dim iNode1 As Integer

        y1 = R.y(IRT)
        iNode1 = IRT
        ' Reads index IRT - 1, so IRT must be at least 1.
        y2 = R.y(iNode1 - 1)

        For iNode1 = 0 To IRT - 1
            y1 = R.y(iNode1)
            y2 = R.y(iNode1 + 1)
            If y1 <> y2 Then
                ang = Math.Asin(1)
                If R.x(iNode1 + 1) <> R.x(iNode1) Then ang = Math.Atan((y2 - y1) / (R.x(iNode1 + 1) - R.x(iNode1)))
                For i = 0 To Wres.RES.EL.GetUpperBound(0)
                    If Wres.RES.EL(i) <= y2 And Wres.RES.EL(i) >= y1 Then Wres.BL(i) = ang
                Next
            End If

        Next

        y1 = R.y(IRTB)
        iNode1 = IRTB
        y2 = R.y(iNode1 + 1)


        For iNode1 = IRTB To ix - 1
            y1 = R.y(iNode1)
            y2 = R.y(iNode1 + 1)
            If y1 <> y2 Then
                ang = Math.Asin(1)
                If R.x(iNode1 + 1) <> R.x(iNode1) Then ang = Math.Atan(-(y2 - y1) / (R.x(iNode1 + 1) - R.x(iNode1)))
                For i = 0 To W.Nd
                    If Wres.RES.EL(i) <= y1 And Wres.RES.EL(i) >= y2 Then Wres.BR(i) = ang
                Next
            End If

        Next


    End Sub

    ''' <summary>
    ''' Fills every BL with pi/2 + beta and every BR with pi/2 - beta, both in radians, or pi/2 when
    ''' the wall is not inclined. Example: beta 10 degrees gives BL 1.745 and BR 1.396.
    ''' </summary>
    Public Sub Set_InclinedWallB(ByRef MyW As MOD_WallResults.WallResults, ByRef W As MOD_WallResults.WallInstance)

        Dim ABL As Double = Math.PI / 2
        Dim ABR As Double = Math.PI / 2
        Dim i As Integer
        If W.WallIsInclined = True Then
            ABL = ABL + W.BetaWall * Math.PI / 180
            ABR = ABR - W.BetaWall * Math.PI / 180

        End If

        For i = 0 To MyW.BL.GetUpperBound(0)
            MyW.BL(i) = ABL
            MyW.BR(i) = ABR

        Next

    End Sub
    ''' <summary>
    ''' Builds one sampled line per outline edge. Edge XN-1 wraps to point 0, which matches point XN
    ''' on a closed outline. Each line gets npts + 1 evenly spaced samples that include both ends,
    ''' with the edge angle, direction signs and bottom/key flags.
    ''' </summary>
    Public Sub Set_RT_Wall_Lines(ByRef R As RT_Wall, ByRef W As MOD_WallResults.WallInstance)

        Dim i As Integer
        Const UBsubLines As Integer = 5
        Dim XN As Integer = R.x.GetUpperBound(0)
        ReDim R.RL(XN - 1)

        Dim NBOT As Integer
        Dim IRT As Integer
        Dim h As Double
        Dim ix As Double
        Dim iy As Double
        Dim CurLen As Double
        Dim npts As Integer
        Dim j As Integer
        Dim xDIR As Integer
        Dim yDIR As Integer
        Dim bATBOT As Boolean
        Dim bKey As Boolean

        ' Zero defaults are written back: Nd becomes 100, and R.H becomes W.L, or 15 if W.L is
        ' also 0.
        If W.Nd = 0 Then W.Nd = 100
        If R.H = 0 Then R.H = W.L
        If R.H = 0 Then R.H = 15

        h = R.H / W.Nd

        'max element IE equal to 5 lines
        For i = 0 To XN - 1
            j = i + 1
            If i = XN - 1 Then j = 0

            CurLen = Math.Sqrt((R.x(j) - R.x(i)) ^ 2 + (R.y(j) - R.y(i)) ^ 2)
            ' Zero-length edges leave the RL(i) arrays as Nothing, and the later loops check for
            ' that.
            If CurLen <> 0 Then
                ' CInt rounds to nearest, with a floor of 5 subdivisions. Example: R.H 10 and Nd
                ' 100 give h 0.1, so a 2.04 edge gets 20 subdivisions and a 0.3 edge gets 5
                ' instead of 3.
                npts = CInt(CurLen / h)
                npts = Math.Max(UBsubLines, npts)
                ix = (R.x(j) - R.x(i)) / npts
                iy = (R.y(j) - R.y(i)) / npts
                R.RL(i).np = npts
                ReDim R.RL(i).xp(npts)
                ReDim R.RL(i).yp(npts)
                ReDim R.RL(i).xDir(npts)
                ReDim R.RL(i).yDir(npts)
                ReDim R.RL(i).an(npts)
                ReDim R.RL(i).xDir(npts)
                ReDim R.RL(i).yDir(npts)
                ReDim R.RL(i).IsAtBot(npts)
                ReDim R.RL(i).IsKey(npts)
                Dim A As Double = FindAnglefromX(R.x(j), R.y(j), R.x(i), R.y(i))
                Dim TempSin As Double
                TempSin = Math.Sin(A)
                ' xDIR is the sign of sin(A) and yDIR the sign of -cos(A), using exact zero
                ' comparisons. Vertical edges force yDIR to 0.
                If TempSin < 0 Then
                    xDIR = -1
                ElseIf TempSin = 0 Then
                    xDIR = 0
                ElseIf TempSin > 0 Then
                    xDIR = 1
                End If
                Dim TempCos As Double
                TempCos = -Math.Cos(A)
                If TempCos < 0 Then
                    yDIR = -1
                ElseIf TempCos = 0 Then
                    yDIR = 0
                ElseIf TempCos > 0 Then
                    yDIR = 1
                End If

                If R.x(j) = R.x(i) Then yDIR = 0

                bATBOT = False
                bKey = False
                ' An edge with both ends at or below the first vertex is at the bottom. It is a
                ' key edge when it is not horizontal.
                If R.y(i) <= R.y(0) And R.y(j) <= R.y(0) And CurLen > 0 Then
                    bATBOT = True
                    If Not R.y(i) = R.y(j) Then bKey = True

                End If


                Dim tmpZero As Double
                ' For user outlines, downward-facing edges are never bottom edges. With a user
                ' key, an edge with an end below the first vertex is a key edge when sloped and a
                ' bottom edge when horizontal.
                If R.useUserPTS Then
                    If yDIR < 0 Then bATBOT = False
                    If R.UserHasKey Then

                        tmpZero = R.y(0)
                        If R.y(i) < tmpZero Or R.y(j) < tmpZero Then
                            If Not R.y(i) = R.y(j) Then
                                bKey = True
                            Else
                                bATBOT = True
                            End If

                        End If
                    End If
                End If

                ' j no longer holds the edge's end index here; it is reused as the sample counter.
                For j = 0 To npts
                    R.RL(i).xp(j) = R.x(i) + ix * j
                    R.RL(i).yp(j) = R.y(i) + iy * j
                    R.RL(i).an(j) = A
                    R.RL(i).xDir(j) = xDIR
                    R.RL(i).yDir(j) = yDIR
                    R.RL(i).IsKey(j) = bKey
                    R.RL(i).IsAtBot(j) = bATBOT
                Next

            End If
        Next
        Call Sort_RT_Wall_Points(R)

        ' For path walls on an inclined wall, the last line is flagged as bottom and its xDir is
        ' zeroed.
        If R.Type = enmGoldenBar.RetainingWallAlongPath Then
            'set segment angles
            Call Set_RT_SegmentWallInclinationAngles(R, W)

            If W.WallIsInclined Then
                XN = R.RL.GetUpperBound(0)
                If R.RL(XN).IsAtBot IsNot Nothing Then
                    For i = 0 To R.RL(XN).IsAtBot.GetUpperBound(0)
                        R.RL(XN).IsAtBot(i) = True
                        R.RL(XN).xDir(i) = 0
                    Next
                End If
            End If

            ' Lines before the first one reaching W.Top (at 3 decimals) that run leftward and
            ' downward with yDir 1 get xDir zeroed. IRT stays 0 if no line reaches the top.
            For i = 0 To R.RL.GetUpperBound(0)
                NBOT = R.RL(i).np
                If Not R.RL(i).yp Is Nothing Then
                    If Math.Round(R.RL(i).yp(NBOT), 3) >= Math.Round(W.Top, 3) Or Math.Round(R.y(i), 3) >= Math.Round(W.Top, 3) Then
                        IRT = i
                        Exit For
                    End If

                    If R.RL(i).xp(0) > R.RL(i).xp(NBOT) Then
                        If R.RL(i).yp(0) > R.RL(i).yp(NBOT) And R.RL(i).yDir(0) = 1 Then
                            Call ArraySetVal(R.RL(i).xDir, 0)
                        End If
                    End If
                End If


            Next

            For i = IRT To R.RL.GetUpperBound(0) - 1

                If Not R.RL(i).IsAtBot Is Nothing Then
                    If R.RL(i).IsAtBot(0) = True Then

                        Exit For

                    Else
                        NBOT = R.RL(i).np
                        If R.RL(i).xp(0) > R.RL(i).xp(NBOT) Then
                            If R.RL(i).yp(0) < R.RL(i).yp(NBOT) And R.RL(i).yDir(0) = 1 Then
                                Call ArraySetVal(R.RL(i).xDir, 0)
                            End If
                        End If


                    End If
                End If


            Next

        End If

        ' When the rebar set count no longer matches the line count, the sets are resized. If the
        ' lines exceed the old sets by more than one, the new entries are cloned from the last old
        ' set. Example: 3 old sets and 7 lines clone set 2 into slots 3 to 6.
        If R.RebarSets IsNot Nothing Then
            If R.RebarSets.Count - 1 <> R.RL.GetUpperBound(0) Then
                NBOT = R.RebarSets.Count - 1
                XN = R.RL.GetUpperBound(0)
                R.ResizeReinforcementSet(XN, False)
                Dim A As Integer = Math.Min(NBOT, XN)

                If NBOT + 1 < XN Then
                    For i = NBOT + 1 To XN
                        ix = Math.Max(NBOT, 0)
                        R.RebarSets(i) = R.RebarSets(ix).clone
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' IRT is the first vertex at W.Top (at 4 decimals), with the last vertex excluded; without
    ''' one, nothing changes. For each start vertex i, ANgMX is the cosine of the angle to the next
    ''' vertex. The first later vertex j whose angle has a smaller cosine gives that angle to every
    ''' line from i to j-1 whose xDir is not 0.
    ''' </summary>
    Public Sub Set_RT_SegmentWallInclinationAngles(ByRef R As RT_Wall, ByRef W As MOD_WallResults.WallInstance)

        Dim IRT As Integer = -1
        Dim jj As Integer

        Dim ANgMX As Double
        Dim Ang As Double
        Dim i As Integer

        For i = 0 To R.x.GetUpperBound(0) - 1
            If Math.Round(R.y(i), 4) = Math.Round(W.Top, 4) Then IRT = i : Exit For
        Next

        If IRT < 0 Then Exit Sub

        For i = 0 To IRT - 2

            ' jj starts at 0 and is incremented before use, so it always equals i + 1.
            jj = jj + 1
            ANgMX = Math.Cos(FindAnglefromX(R.x(jj), R.y(jj), R.x(i), R.y(i)))

            For j = i + 2 To IRT - 1
                Ang = FindAnglefromX(R.x(j), R.y(j), R.x(i), R.y(i))
                If Math.Cos(Ang) < ANgMX Then
                    For k = i To j - 1
                        If R.RL(k).xDir(0) <> 0 Then ArraySetVal(R.RL(k).an, Ang)
                    Next

                    Exit For
                End If


            Next

        Next

    End Sub
    ''' <summary>
    ''' Horizontal lines are reordered to increase in x, and sloped lines so y falls from the first
    ''' sample to the last. Vertical lines are untouched. Only xp and yp are reversed; the other
    ''' per-sample arrays, as Set_RT_Wall_Lines fills them, repeat one value along a line.
    ''' </summary>
    Public Sub Sort_RT_Wall_Points(ByRef R As RT_Wall)

        Dim i As Integer
        Dim npts As Integer
        Dim xtemp() As Double
        Dim ytemp() As Double

        For i = 0 To R.RL.GetUpperBound(0)

            If Not R.RL(i).xp Is Nothing Then
                npts = R.RL(i).xp.GetUpperBound(0)
                If R.RL(i).yp(0) = R.RL(i).yp(npts) And Not R.RL(i).xp(0) = R.RL(i).xp(npts) Then
                    If R.RL(i).xp(0) > R.RL(i).xp(npts) Then
                        ReDim xtemp(npts)
                        ReDim ytemp(npts)
                        For j = 0 To npts
                            xtemp(j) = R.RL(i).xp(j)
                            ytemp(j) = R.RL(i).yp(j)
                        Next
                        For j = 0 To npts
                            R.RL(i).xp(j) = xtemp(npts - j)
                            R.RL(i).yp(j) = ytemp(npts - j)
                        Next
                    End If
                ElseIf Not R.RL(i).yp(0) = R.RL(i).yp(npts) And Not R.RL(i).xp(0) = R.RL(i).xp(npts) Then
                    If R.RL(i).yp(0) < R.RL(i).yp(npts) Then
                        ReDim xtemp(npts)
                        ReDim ytemp(npts)
                        For j = 0 To npts
                            xtemp(j) = R.RL(i).xp(j)
                            ytemp(j) = R.RL(i).yp(j)
                        Next
                        For j = 0 To npts
                            R.RL(i).xp(j) = xtemp(npts - j)
                            R.RL(i).yp(j) = ytemp(npts - j)
                        Next
                    End If

                End If

            End If


        Next

    End Sub

End Module
