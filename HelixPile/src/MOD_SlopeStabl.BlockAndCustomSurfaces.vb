' Builds trial surfaces for the slope-stability search as parallel X/Y point arrays. There are
' four kinds: a block made of a straight base with inclined wedge faces at its ends; a user
' polyline kept only where it lies in the ground; a circular arc through two ground points,
' lowered below the ground profile; and lower circular arcs ending where the circle meets the
' ground. Each generator splits every straight or arc span into a rounded count of equal X steps
' near S.DX or SS.DX, with floors such as 2, 8 or nMIN. DR_Side sets the scan direction, which end
' is cut back, or which wedge angle goes on which end. Ground levels come from Y_SurfaceGeneral or
' from ground arrays passed in or loaded.
Option Strict Off
Option Explicit On

Partial Module MOD_SlopeStabl

    ''' <summary>
    ''' Fills xs/ys with a block surface: up from the left wedge's ground exit, along the base
    ''' P1–P2, then up the right wedge to the ground. Returns False only when neither end can carry
    ''' a wedge. Otherwise it returns True, and if no wedge line reaches the ground only the base is
    ''' written. XwedgeLB/XwedgeRB receive the final base end X values.
    ''' </summary>
    Public Function GenerateBlockSurface(ByRef MyN As Integer, ByRef xs() As Double,
                                      ByRef ys() As Double, ByRef narm() As Double,
                                      ByRef S As MOD_SlopeStabl.SlopeSearch,
                                      ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByVal DR_Side As Integer,
                                      ByRef Xground() As Double, ByRef Zground() As Double,
                                      ByRef DS As MOD_DesignSection.DesignSection,
                                      ByRef P1 As MODgraphs.Dpoint, ByRef P2 As MODgraphs.Dpoint,
                                      ByRef AngleAct As Double, ByRef AnglePas As Double,
                                      ByRef LeftWedgeExists As Boolean, ByRef RightWedgeExists As Boolean,
                                      ByRef XwedgeLB As Double, ByRef XwedgeRB As Double,
                                      ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean

        GenerateBlockSurface = False

        Dim LeftWedgeOK As Boolean = True
        Dim RightWedgeOK As Boolean = True
        LeftWedgeExists = False
        RightWedgeExists = False

        Dim xL0, YL0, XR0, YR0, AngleFristRad, AngleSecondRad, m As Double
        Dim AngleLeftRad, AngleRightRad As Double
        Dim XL, YL, XR, YR As Double
        ' Orders the two base points so that XL0 <= XR0, which everything after assumes.
        If P1.X <= P2.X Then
            XL0 = P1.X : YL0 = P1.Y
            XR0 = P2.X : YR0 = P2.Y
        Else
            XL0 = P2.X : YL0 = P2.Y
            XR0 = P1.X : YR0 = P1.Y
        End If
        Dim YsurfXL0, YsurfXR0 As Double
        ' Slope of the base line, used to test whether the base, extended from its left end, cuts
        ' the ground.
        m = (YR0 - YL0) / (XR0 - XL0)
        Dim IntersectionPointExists As Boolean
        Dim Xintr As Double
        Dim Yintr As Double
        IntersectionPointExists = Find_Line_SurfaceIntersection_Closest(XL0, YL0, m, Xintr, Yintr, Xground, Zground, True)
        If IntersectionPointExists Then
            YsurfXL0 = Y_SurfaceGeneral(MyN, XL0, DS, P3)
            YsurfXR0 = Y_SurfaceGeneral(MyN, XR0, DS, P3)
            ' Only a crossing strictly between the two base ends matters; a crossing at or beyond
            ' either end leaves both wedges enabled.
            If Xintr <= XL0 Or Xintr >= XR0 Then
            Else

                ' An end at or above the ground surface cannot start a wedge.
                If YL0 >= YsurfXL0 Then
                    LeftWedgeOK = False
                End If
                If YR0 >= YsurfXR0 Then
                    RightWedgeOK = False
                End If
                ' With both ends above ground both flags stay False and the function exits below.
                If Not LeftWedgeOK And Not RightWedgeOK Then
                Else

                    ' One end is moved onto the ground crossing and loses its wedge. With both
                    ' ends below ground, DR_Side <= 0 moves the left end and DR_Side > 0 the right
                    ' end. With one end above ground, that end is moved on either side.
                    If DR_Side <= 0 Then
                        If LeftWedgeOK And RightWedgeOK Then
                            XL0 = Xintr : YL0 = Yintr
                            LeftWedgeOK = False
                        ElseIf LeftWedgeOK And Not RightWedgeOK Then
                            RightWedgeOK = False
                            XR0 = Xintr : YR0 = Yintr
                        ElseIf Not LeftWedgeOK And RightWedgeOK Then
                            XL0 = Xintr : YL0 = Yintr
                            LeftWedgeOK = False
                        End If
                    Else
                        If LeftWedgeOK And RightWedgeOK Then
                            XR0 = Xintr : YR0 = Yintr
                            RightWedgeOK = False
                        ElseIf LeftWedgeOK And Not RightWedgeOK Then
                            RightWedgeOK = False
                            XR0 = Xintr : YR0 = Yintr
                        ElseIf Not LeftWedgeOK And RightWedgeOK Then
                            XL0 = Xintr : YL0 = Yintr
                            LeftWedgeOK = False
                        End If
                    End If
                End If
            End If
        End If
        ' Reports the base ends after any move onto the crossing.
        XwedgeLB = XL0 : XwedgeRB = XR0

        If LeftWedgeOK = False And RightWedgeOK = False Then
            Exit Function
        End If

        ' Angles arrive in degrees. DR_Side = -1 puts the active angle on the left and the passive
        ' on the right, DR_Side = 1 the reverse; an angle whose Include flag is off, or any other
        ' DR_Side, leaves the radian value at 0.
        If DR_Side = -1 Then
            If S.IncludeAct Then
                AngleLeftRad = Math.PI + AngleAct * Math.PI / 180
            End If
            If S.IncludePas Then
                AngleRightRad = 2 * Math.PI - AnglePas * Math.PI / 180
            End If

        End If
        If DR_Side = 1 Then
            If S.IncludePas Then
                AngleLeftRad = Math.PI + AnglePas * Math.PI / 180
            End If
            If S.IncludeAct Then
                AngleRightRad = 2 * Math.PI - AngleAct * Math.PI / 180
            End If
        End If
        Dim XsLeftSlope, YsLeftSlope As Double
        Dim XsRightSlope, YsRightSlope As Double
        If LeftWedgeOK Then
            ' tan(AngleLeftRad + pi/2) reduces to -cot(angle), so the face is tilted the given
            ' angle from vertical and rises to the left: 30 degrees gives slope -1.732, 45 gives
            ' -1.
            m = Math.Tan(AngleLeftRad + Math.PI / 2)
            LeftWedgeExists = Find_Line_SurfaceIntersection_Closest(XL0, YL0, m, XsLeftSlope, YsLeftSlope, Xground, Zground, True)
        End If
        If RightWedgeOK Then
            ' tan(AngleRightRad - 3pi/2) reduces to +cot(angle), so this face rises to the right,
            ' again at the angle from vertical: 30 degrees gives 1.732.
            m = Math.Tan(AngleRightRad - 3 * Math.PI / 2)
            RightWedgeExists = Find_Line_SurfaceIntersection_Closest(XR0, YR0, m, XsRightSlope, YsRightSlope, Xground, Zground, False)
        End If

        ' JEND0 is the index of the last point written; starting at -1 lets the base begin at
        ' index 0 when there is no left wedge.
        Dim JEND0 As Integer = -1
        Dim JEND1, JEND2 As Integer
        Dim NL0, nL1, nL2, i As Integer


        If LeftWedgeExists Then
            ' The left wedge gets at least 2 intervals. Points 0..NL0-1 run from the ground exit
            ' toward the base, whose own first point closes the wedge. Example: DX = 1,
            ' XsLeftSlope = 7, XL0 = 10 gives x = 7, 8, 9 at indices 0-2.
            NL0 = Math.Round((XL0 - XsLeftSlope) / S.DX)
            NL0 = Math.Max(NL0, 2)
            Dim dxL0 As Double = (XL0 - XsLeftSlope) / NL0
            ' ReDim without Preserve drops whatever arrays the caller passed in.
            ReDim xs(NL0)
            ReDim ys(NL0)
            m = (YR0 - YL0) / (XL0 - XsLeftSlope)
            For i = 0 To NL0 - 1
                xs(i) = XsLeftSlope + (XL0 - XsLeftSlope) * i / NL0
                ys(i) = YsLeftSlope + (YL0 - YsLeftSlope) * i / NL0

            Next i
            JEND0 = NL0 - 1
        End If
        ' Next free index: NL0 after a left wedge, 0 without one.
        JEND0 += 1
        ' Base intervals are the rounded span over DX but never fewer than nMIN; continuing the
        ' example, XR0 = 20 gives 10 intervals at indices 3..13.
        nL1 = Math.Round((XR0 - XL0) / S.DX)
        nL1 = Math.Round(Math.Max(nL1, S.nMIN))
        Dim dxL1 As Double = (XR0 - XL0) / nL1
        ' Preserve keeps the left wedge points already written in front of the base.
        ReDim Preserve xs(JEND0 + nL1)
        ReDim Preserve ys(JEND0 + nL1)
        xs(JEND0) = XL0
        ys(JEND0) = YL0
        ' Each pass advances JEND0 before writing, so after the loop and the final step JEND0 sits
        ' exactly on the base's right end.
        For i = 1 To nL1 - 1

            JEND0 += 1
            xs(JEND0) = XL0 + (XR0 - XL0) * i / nL1
            ys(JEND0) = YL0 + (YR0 - YL0) * i / nL1
        Next i
        JEND0 += 1
        xs(JEND0) = XR0
        ys(JEND0) = YR0

        If RightWedgeExists Then
            ' The right wedge, at least 2 intervals, starts after the shared XR0 point and ends on
            ' the ground exit; with XsRightSlope = 23 the example ends at index 16, 17 points in
            ' all.
            nL2 = Math.Round((XsRightSlope - XR0) / S.DX)
            nL2 = Math.Max(nL2, 2)
            Dim dxL2 As Double = (XsRightSlope - XR0) / nL2
            ReDim Preserve xs(JEND0 + nL2)
            ReDim Preserve ys(JEND0 + nL2)

            For i = 1 To nL2 - 1
                JEND0 += 1
                xs(JEND0) = XR0 + (XsRightSlope - XR0) * i / nL2
                ys(JEND0) = YR0 + (YsRightSlope - YR0) * i / nL2
            Next i
            JEND0 += 1
            xs(JEND0) = XsRightSlope
            ys(JEND0) = YsRightSlope
        End If
        GenerateBlockSurface = True
    End Function
    ''' <summary>
    ''' Rebuilds xs/ys from polyline CS. It keeps the run of points at or below the ground, prefixes
    ''' the stretch from where the leading segment enters the ground, and resamples each segment
    ''' near DX. It then cuts the tail where the line leaves the ground. xs and ys stay Nothing when
    ''' no point of CS is at or below the ground.
    ''' </summary>
    Public Sub GenerateCustomSurface(ByRef MyN As Integer, ByRef xs() As Double,
                                ByRef ys() As Double, ByRef Xground() As Double, ByRef Zground() As Double,
                                ByRef SS As MOD_SlopeStabl.SlopeSearch, ByRef DS As MOD_DesignSection.DesignSection,
                                ByRef CS As ModBorings.SurfaceLine, ByRef DR_Side As Integer)
        Dim i As Integer
        Dim UB As Integer = CS.PT.GetUpperBound(0)
        Dim FirstPoint As Integer = 0
        Dim endPoint As Integer = UB
        Dim stepPoint As Integer = 1
        ' DR_Side = 1 walks the points from last to first, so the run is found from the right.
        If DR_Side = 1 Then
            FirstPoint = UB
            endPoint = 0
            stepPoint = -1
        End If

        xs = Nothing
        ys = Nothing
        ' YsurfaceEGL holds ground elevation minus point elevation: zero or positive means in or
        ' on the ground, negative means above it.
        Dim YsurfaceEGL(UB) As Double
        For i = 0 To UB
            Call Find_VALatX(Xground, Zground, CS.PT(i).X, YsurfaceEGL(i), 0)
            YsurfaceEGL(i) -= CS.PT(i).Y
        Next i
        ' A last point within rounding above the ground (the value rounds to 0 at 6 decimals) is
        ' treated as on it, so it can start the run when walking from the right.
        If DR_Side = 1 Then
            If YsurfaceEGL(UB) < 0 Then
                If Math.Round(YsurfaceEGL(UB), 6) = 0 Then YsurfaceEGL(UB) = 0
            End If
        End If
        Dim IstartPointLast As Integer = -1
        Dim IendPointLast As Integer = -1

        ' First point, in walking order, at or below the ground.
        For i = FirstPoint To endPoint Step stepPoint
            If YsurfaceEGL(i) >= 0 Then
                IstartPointLast = i : Exit For
            End If
        Next
        ' Defaults to the walk's final index; otherwise it is the first later point that is above
        ' ground again.
        IendPointLast = endPoint
        For i = IstartPointLast + stepPoint To endPoint Step stepPoint
            If YsurfaceEGL(i) < 0 Then
                IendPointLast = i : Exit For
            End If
        Next i

        If IstartPointLast < 0 Or IendPointLast < 0 Then Exit Sub

        Dim LeftSlope As Double
        Dim XsurfIntersection, YsurfIntersection As Double
        Dim Upperdeck As Boolean
        Upperdeck = True
        ' A right-to-left walk leaves start above end, so the two are swapped into ascending
        ' order, and an above-ground start is stepped past. Example: UB = 5 with PT5..PT2 values
        ' -1, 2, 3, -0.5 gives start 4, end 2; after the swap 2..4, and start becomes 3.
        If IstartPointLast > IendPointLast Then
            Call SwapValues(IstartPointLast, IendPointLast)
            If YsurfaceEGL(IstartPointLast) < 0 Then IstartPointLast += 1
        End If

        Dim DX As Double = SS.DX
        Dim N As Integer
        Dim Inew As Integer
        Dim Inext As Integer = -1

        Inew = 0
        ' When a point precedes the run, the segment into the run is extended back along its own
        ' slope to the ground, and that crossing becomes point 0; vertical segments are passed
        ' over because their slope is undefined.
        If IstartPointLast > 0 Then
            i = IstartPointLast - 1
            If CS.PT(i + 1).X <> CS.PT(i).X Then
                LeftSlope = (CS.PT(i + 1).Y - CS.PT(i).Y) / (CS.PT(i + 1).X - CS.PT(i).X)
                If Find_Line_SurfaceIntersection(CS.PT(i).X, CS.PT(i).Y, LeftSlope, XsurfIntersection, YsurfIntersection, Xground, Zground, Upperdeck) Then
                    Inew = Inext + 1
                    ' N is the X span over DX, rounded on conversion to Integer and at least 1; a
                    ' span of 2 with DX 0.5 gives 4 intervals.
                    N = (CS.PT(i + 1).X - XsurfIntersection) / DX
                    N = Math.Max(N, 1)
                    Inext = Inew + N
                    ReDim Preserve xs(Inext)
                    ReDim Preserve ys(Inext)
                    ' The plain ReDim clears what was just sized, so this piece always starts from
                    ' index 0.
                    ReDim xs(Inext)
                    ReDim ys(Inext)
                    xs(0) = XsurfIntersection
                    ys(0) = YsurfIntersection
                    ' Inew is 0 here, so the fraction (j - Inew)/(Inext - Inew) is simply j/N.
                    For j As Integer = 1 To N - 1
                        xs(j) = XsurfIntersection + (CS.PT(i + 1).X - XsurfIntersection) * (j - Inew) / (Inext - Inew)
                        ys(j) = YsurfIntersection + (CS.PT(i + 1).Y - YsurfIntersection) * (j - Inew) / (Inext - Inew)
                    Next j
                    xs(Inext) = CS.PT(i + 1).X
                    ys(Inext) = CS.PT(i + 1).Y
                    Inew = Inext
                End If
            End If
        End If
        ' Each segment appends N points; neighbouring segments share the point at Inew, which is
        ' not written again. Segments with equal X are passed over, so a vertical step in CS adds
        ' no points of its own.
        For i = IstartPointLast To IendPointLast - 1
            If CS.PT(i).X <> CS.PT(i + 1).X Then
                If Inext = 0 Then Inew = Inext + 1
                N = (CS.PT(i + 1).X - CS.PT(i).X) / DX
                N = Math.Max(N, 1)
                Inext = Inew + N
                ReDim Preserve xs(Inext)
                ReDim Preserve ys(Inext)
                ' Only a first segment with no prefix writes its own start point.
                If Inew = 0 Then
                    xs(Inew) = CS.PT(i).X
                    ys(Inew) = CS.PT(i).Y
                End If
                For j As Integer = Inew + 1 To Inext - 1
                    xs(j) = CS.PT(i).X + (CS.PT(i + 1).X - CS.PT(i).X) * (j - Inew) / (Inext - Inew)
                    ys(j) = CS.PT(i).Y + (CS.PT(i + 1).Y - CS.PT(i).Y) * (j - Inew) / (Inext - Inew)
                Next j
                xs(Inext) = CS.PT(i + 1).X
                ys(Inext) = CS.PT(i + 1).Y
                Inew = Inext
            End If
        Next i
        ' If the run ended on an above-ground point, the last segment is extended along its slope
        ' to the ground. The arrays are cut at the first sample at or past that crossing in X, and
        ' that sample is replaced by the crossing.
        If YsurfaceEGL(IendPointLast) < 0 Then
            i = IendPointLast - 1
            If CS.PT(i + 1).X <> CS.PT(i).X Then
                LeftSlope = (CS.PT(i + 1).Y - CS.PT(i).Y) / (CS.PT(i + 1).X - CS.PT(i).X)
                If Find_Line_SurfaceIntersection(CS.PT(i).X, CS.PT(i).Y, LeftSlope, XsurfIntersection, YsurfIntersection, Xground, Zground, False) Then
                    ' Walks back from the last written index; if no pair of samples brackets the
                    ' crossing, nothing is cut.
                    For i = Inew To 1 Step -1
                        If xs(i) >= XsurfIntersection And xs(i - 1) < XsurfIntersection Then
                            ReDim Preserve xs(i)
                            ReDim Preserve ys(i)
                            xs(i) = XsurfIntersection
                            ys(i) = YsurfIntersection
                            Exit Sub
                        End If
                    Next i
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a circular arc between the ground points at XL and XR, sampled at nP equal intervals,
    ''' and lowers it where it meets or crosses the ground. It then passes the points through
    ''' TensionCrack_AdjustSurface and loads them into a new S. Any runtime error jumps to L6 and
    ''' returns False.
    ''' </summary>
    Public Function GenerateReasonableCustomSurface(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
    ByRef XL As Double, ByRef XR As Double, ByRef S As ModBorings.SurfaceLine, ByRef nP As Integer, ByRef DR_Side As Integer,
    ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
    ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef SLS As MOD_SlopeStabl.SlopeSearch,
    ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        On Error GoTo L6
        GenerateReasonableCustomSurface = False
        Dim transformMatrix As Single()()
        Dim Xt() As Double = Nothing, Zt() As Double = Nothing
        Dim xSurf(nP) As Double
        Dim ySurf(nP) As Double
        ' S is replaced by a new object, so the caller's instance is dropped.
        S = New ModBorings.SurfaceLine
        ' Xt/Zt receive the ground polyline used for the crossing tests below.
        S.SetGroundSurfaceArrayBottomWallPoints(MyN, DS, Xt, Zt, True)
        Dim Yval(nP) As Object
        Dim i, j As Integer
        Dim xC As Double
        Dim YC As Double
        Dim Rcenter As Double
        Dim dy As Double
        Dim ystatbasic As Double
        Dim Nrow As Integer
        Dim BaseDY As Double
        Dim Xstart As Double
        Dim XEnd As Double
        Dim Xint, Yint As Double
        Dim Decimals As Integer
        Decimals = 3
        ' Grid of nP intervals; the last X is set to XR directly so it matches exactly.
        Dim DX As Double = (XR - XL) / nP
        xSurf(0) = XL
        For i = 1 To nP - 1
            xSurf(i) = xSurf(0) + i * (XR - XL) / nP
        Next i
        xSurf(nP) = XR
        ' end set grid

        For i = 0 To nP ' set surface
            Yval(i) = Y_SurfaceGeneral(MyN, xSurf(i), DS, P3)
        Next i
        ' Both ends sit on the ground; only interior points follow the arc.
        ySurf(0) = Yval(0)
        ySurf(nP) = Yval(nP)
        ' The centre sits a quarter of the end height difference above the higher end, and xC
        ' solves equal distance to both ends. Example: XL = 0, XR = 10, ground 10 and 0 give YC =
        ' 12.5, xC = 250/20 = 12.5 and Rcenter = sqrt(162.5), about 12.75; the arc at x = 5 is
        ' about 2.19.
        YC = Math.Max(ySurf(0), ySurf(nP)) + 0.25 * Math.Abs(ySurf(0) - ySurf(nP))
        xC = (XR ^ 2 - 2 * YC * ySurf(nP) + ySurf(nP) ^ 2 - XL ^ 2 + 2 * YC * ySurf(0) - ySurf(0) ^ 2) / (2 * (XR - XL))
        Rcenter = Math.Sqrt((xC - XL) ^ 2 + (YC - ySurf(0)) ^ 2)
        BaseDY = Yval(nP) - Yval(0)
        ' Lower half of the circle, so the arc hangs below the centre.
        For i = 1 To nP - 1
            ySurf(i) = YC - Math.Sqrt(Rcenter ^ 2 - (xSurf(i) - xC) ^ 2)
        Next i

        ' BaseDY/nP is the downward step. BaseDY is at least 5, so the example's -10 becomes 5.
        BaseDY = Math.Max(5.0, BaseDY)
        For i = 1 To nP - 1
            ' An interior point at or above the ground is put one step below it. The loop stops at
            ' the first such point that lands below the project bottom, and later points keep
            ' their arc values.
            If ySurf(i) >= Yval(i) Then
                ySurf(i) = Yval(i) - BaseDY / nP
                If ySurf(i) >= DS.ProjectInfo.Bottom Then Continue For
                Exit For
            End If
        Next i

        ' While the segment from point i-1 to i crosses the ground anywhere other than at x(i),
        ' compared at 3 decimals, the left point is lowered one step; dropping below the project
        ' bottom ends all checking.
        For i = 2 To nP - 1 ' check if surface crosses EG
            Do While Path_Segment_Intersect_Array(Xt, Zt, xSurf(i - 1), ySurf(i - 1), xSurf(i), ySurf(i), Xint, Yint) AndAlso Math.Round(Xint, Decimals) <> Math.Round(xSurf(i), Decimals)
                ySurf(i - 1) -= BaseDY / nP
                If ySurf(i - 1) < DS.ProjectInfo.Bottom Then Exit For
            Loop
        Next

        ' The last segment is tested with its end lowered 0.01 so its end resting on the ground is
        ' not taken as a crossing. The point before the end is lowered until there is no crossing,
        ' the crossing lands on x(nP), or the point passes the bottom.
        i = nP
        Do
            If Not Path_Segment_Intersect_Array(Xt, Zt, xSurf(i - 1), ySurf(i - 1), xSurf(i), ySurf(i) - 0.01, Xint, Yint) OrElse Math.Round(Xint, Decimals) = Math.Round(xSurf(i), Decimals) Then Exit Do
            ySurf(i - 1) -= BaseDY / nP
        Loop Until ySurf(i - 1) < DS.ProjectInfo.Bottom

        TensionCrack_AdjustSurface(xSurf, ySurf, DS, tempUserCode, MyB, MyN, MySoils, SLS, DR_Side, DS.UseCustomLineMode,
                          False, P3)
        S.GenerateFromXYvalues(xSurf, ySurf, False, 0, 0)
        GenerateReasonableCustomSurface = True
L6:

    End Function
    ''' <summary>
    ''' Creates S, loads a ground array, then returns what GenerateReasonableCustomSurface gives for
    ''' the same arguments. That call makes its own new S, so the surface comes wholly from it. An
    ''' error before the call jumps to L0 and returns False.
    ''' </summary>
    Public Function GenerateReasonableCustomSurfaceNew(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection,
    ByRef XL As Double, ByRef XR As Double, ByRef S As ModBorings.SurfaceLine, ByRef nP As Integer, ByRef DR_Side As Integer,
    ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
    ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef SLS As MOD_SlopeStabl.SlopeSearch,
    ByRef p3 As MOD_3D_Project.Project3D_Deep) As Boolean
        On Error GoTo L0
        GenerateReasonableCustomSurfaceNew = False
        Dim transformMatrix As Single()()
        Dim Xt() As Double = Nothing, Zt() As Double = Nothing
        Dim xSurf(nP) As Double
        Dim ySurf(nP) As Double
        S = New ModBorings.SurfaceLine
        S.SetGroundSurfaceArray(MyN, DS, Xt, Zt, True)
        Dim Yval(nP) As Object
        Dim i, j As Integer
        Dim xC, YC, Rcenter, dy As Double
        Dim ystatbasic As Double
        Dim Xleft As Double = SLS.AUTO_XLmax
        Dim Xright As Double = SLS.AUTO_XRmin
        Dim side As Integer = DR_Side
        GenerateReasonableCustomSurfaceNew = GenerateReasonableCustomSurface(MyN, DS, XL, XR, S, nP, DR_Side,
    tempUserCode, MyB, MySoils, SLS,
    p3)
L0:

    End Function

    ''' <summary>
    ''' Fills xs/ys with the lower arc of circle (Xc, Yc, R) between a left and a right end and
    ''' zeroes narm. An end is the circle's horizontal extreme when the ground there is at or above
    ''' Yc, otherwise the ground crossing from SurfaceCircleInter for stage ST. Returns False when a
    ''' needed crossing is not found.
    ''' </summary>
    Public Function GenerateSimpleCircleSlip(ByRef MyN As Integer, ByRef xs() As Double,
     ByRef ys() As Double, ByRef narm() As Double,
     ByRef S As MOD_SlopeStabl.SlopeSearch, ByRef ST As MOD_StageClass.Stage,
     ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByVal DR_Side As Integer,
     ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        GenerateSimpleCircleSlip = False

        Dim MySearchText As String = " " & vbCrLf

        Dim XcTrial As Double = Xc - R
        Dim XcFinal As Double = Xc + R
        Dim thetaNEW1 As Double
        Dim thetaNEW2 As Double
        Dim Xleft0 As Double
        Dim YLeft0 As Double
        Dim Xrght0 As Double
        Dim YRght0 As Double
        Dim theta1 As Double
        Dim theta2 As Double
        Dim i As Integer
        Dim YsurfL As Double = Y_SurfaceGeneral(MyN, XcTrial, DS, P3)
        ' Yc at or below the ground at Xc - R means the circle's leftmost point is buried, so the
        ' arc starts there at angle pi.
        If Yc <= YsurfL Then
            thetaNEW1 = Math.PI : Xleft0 = XcTrial
            GenerateSimpleCircleSlip = True
        Else
            GenerateSimpleCircleSlip = SurfaceCircleInter(True, ST, Xc, Yc, R, Xleft0, YLeft0, thetaNEW1)
            If GenerateSimpleCircleSlip = False Then
                MySearchText = MySearchText & "Left intersection point not found" & vbCrLf
                Exit Function
            End If
        End If
        YsurfL = Y_SurfaceGeneral(MyN, XcFinal, DS, P3)
        If Yc <= YsurfL Then
            thetaNEW2 = 2 * Math.PI : Xrght0 = XcFinal
            GenerateSimpleCircleSlip = True
        Else
            ' The right crossing is sought with the False flag first, then with True.
            GenerateSimpleCircleSlip = SurfaceCircleInter(False, ST, Xc, Yc, R, Xrght0, YRght0, thetaNEW2)
            If GenerateSimpleCircleSlip = False Then
                GenerateSimpleCircleSlip = SurfaceCircleInter(True, ST, Xc, Yc, R, Xrght0, YRght0, thetaNEW2)
                If GenerateSimpleCircleSlip = False Then
                    MySearchText = MySearchText & "Right intersection point not found" & vbCrLf

                    Exit Function
                End If
            End If
        End If

        Dim NbeforeL, NbeforeR, Nchange As Integer
        ' At least 8 equal X steps between the two ends.
        Nchange = Math.Round(((Xrght0 - Xleft0) / S.DX))
        Nchange = Math.Max(Nchange, 8)
        Dim DX As Double = (Xrght0 - Xleft0) / Nchange
        ReDim xs(Nchange)
        ReDim ys(Nchange)

        xs(0) = Xleft0
        ' Math.Max(..., 0) keeps the root real when an X falls just outside the circle, giving y =
        ' Yc. Because X is built by repeated addition, the last X can miss Xrght0 by rounding.
        ys(0) = -Math.Sqrt(Math.Max(R ^ 2 - (xs(0) - Xc) ^ 2, 0)) + Yc
        For i = 1 To Nchange
            xs(i) = xs(i - 1) + DX
            ys(i) = -Math.Sqrt(Math.Max(R ^ 2 - (xs(i) - Xc) ^ 2, 0)) + Yc
        Next i
        Nchange = xs.GetUpperBound(0)
        ' narm is sized to match xs and filled with zeros.
        ReDim narm(Nchange)
        For i = 0 To Nchange
            narm(i) = 0
        Next i

    End Function
    ''' <summary>
    ''' Fills xs/ys with the lower arc of the circle between two ends found against the
    ''' Xground/Zground polyline, and zeroes narm. Candidate ends gather in Xelim/Yelim/Thetaelim:
    ''' the circle's left or right extreme when the ground there is above Yc, plus crossings of
    ''' ground segments with the lower half.
    ''' </summary>
    Public Function GenerateSimpleCircleSlip(ByRef MyN As Integer, ByRef xs() As Double, ByRef ys() As Double, ByRef narm() As Double,
                                       ByRef S As MOD_SlopeStabl.SlopeSearch,
                                       ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByVal DR_Side As Integer,
                                        ByRef Xground() As Double, ByRef Zground() As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        GenerateSimpleCircleSlip = False
        Dim XcTrial As Double = Xc - R
        Dim XcFinal As Double = Xc + R
        Dim thetaNEW1 As Double
        Dim thetaNEW2 As Double
        Dim Xleft0 As Double
        Dim YLeft0 As Double
        Dim Xrght0 As Double
        Dim YRght0 As Double
        Dim theta1 As Double
        Dim theta2 As Double
        ' maxnewPoints is the last used index of the candidate arrays: -1 means empty, and 1 means
        ' two ends are found.
        Dim maxnewPoints As Integer = -1
        Dim YsurfL As Double
        Dim r0, r1 As Integer
        Dim i0, i1, i2, i As Integer
        Dim IntersectionFound As Boolean
        Dim Xelim() As Double = Nothing, Yelim() As Double = Nothing, Thetaelim() As Double = Nothing
        Dim Xinterm() As Double = Nothing, Yinterm() As Double = Nothing, Thetainterm() As Double = Nothing
        Dim Thetamax, Thetamin As Double
        If DR_Side <= 0 Then
            YsurfL = Y_SurfaceGeneral(MyN, XcTrial, DS, P3)
            ' Ground above Yc at Xc - R makes the leftmost circle point, angle pi, the first
            ' candidate.
            If YsurfL > Yc Then
                maxnewPoints = 0
                ReDim Preserve Xelim(maxnewPoints)
                ReDim Preserve Yelim(maxnewPoints)
                ReDim Preserve Thetaelim(maxnewPoints)
                Xelim(maxnewPoints) = XcTrial : Yelim(maxnewPoints) = Yc : Thetaelim(maxnewPoints) = Math.PI
            End If

            For i = 0 To Xground.GetUpperBound(0) - 1   ' ------------ find left intersect,
                IntersectionFound = Circle_InterLine(Xground(i), Zground(i), Xground(i + 1), Zground(i + 1), Xc, Yc, R,
                                    Xinterm, Yinterm, Thetainterm, False)
                If IntersectionFound Then
                    ' A first crossing above the centre lies on the upper half and is dropped; if
                    ' that empties the list, the segment counts as not crossed.
                    If Yinterm(0) > Yc Then
                        Array_RemoveItem(Yinterm, 0)
                        Array_RemoveItem(Xinterm, 0)
                        Array_RemoveItem(Thetainterm, 0)
                        If Xinterm Is Nothing Then IntersectionFound = False
                    End If
                    If IntersectionFound Then
                        i1 = Xinterm.GetUpperBound(0)
                        i2 = maxnewPoints + 1
                        maxnewPoints = maxnewPoints + (i1 + 1)
                        ReDim Preserve Xelim(maxnewPoints)
                        ReDim Preserve Yelim(maxnewPoints)
                        ReDim Preserve Thetaelim(maxnewPoints)
                        For i0 = 0 To i1
                            Xelim(i2 + i0) = Xinterm(i0)
                            Yelim(i2 + i0) = Yinterm(i0)
                            Thetaelim(i2 + i0) = Thetainterm(i0)
                        Next i0
                        ' Stops once two candidates exist, e.g. the leftmost point plus one
                        ' crossing, or two crossings.
                        If maxnewPoints = 1 Then Exit For
                    End If
                End If
            Next i
            ' Without exactly two candidates, the rightmost circle point, angle 0, is added when
            ' the ground at Xc + R is above Yc.
            If maxnewPoints <> 1 Then
                YsurfL = Y_SurfaceGeneral(MyN, XcFinal, DS, P3)
                If YsurfL > Yc Then
                    maxnewPoints = maxnewPoints + 1
                    ReDim Preserve Xelim(maxnewPoints)
                    ReDim Preserve Yelim(maxnewPoints)
                    ReDim Preserve Thetaelim(maxnewPoints)
                    Xelim(maxnewPoints) = XcFinal : Yelim(maxnewPoints) = Yc : Thetaelim(maxnewPoints) = 0
                End If
            End If
            ' Thetamin and Thetamax hold the X of the first and last candidate.
            Thetamin = Xelim(0) : Thetamax = Xelim(Xelim.GetUpperBound(0))
        End If
        If DR_Side > 0 Then
            YsurfL = Y_SurfaceGeneral(MyN, XcTrial, DS, P3)
            If YsurfL > Yc Then
                maxnewPoints = 0
                ReDim Preserve Xelim(maxnewPoints)
                ReDim Preserve Yelim(maxnewPoints)
                ReDim Preserve Thetaelim(maxnewPoints)
                Xelim(maxnewPoints) = XcTrial : Yelim(maxnewPoints) = Yc : Thetaelim(maxnewPoints) = Math.PI
            End If

            ' DR_Side > 0 scans the ground segments from right to left.
            For i = Xground.GetUpperBound(0) - 1 To 0 Step -1
                IntersectionFound = Circle_InterLine(Xground(i), Zground(i), Xground(i + 1), Zground(i + 1), Xc, Yc, R,
                            Xinterm, Yinterm, Thetainterm, False)
                If IntersectionFound Then
                    If Yinterm(0) > Yc Then
                        Array_RemoveItem(Yinterm, 0) : Array_RemoveItem(Xinterm, 0) : Array_RemoveItem(Thetainterm, 0)
                        If Xinterm Is Nothing Then IntersectionFound = False
                    End If
                    If IntersectionFound Then
                        If Xelim IsNot Nothing Then
                            i1 = Xelim.GetUpperBound(0)
                            ' A crossing equal to the last stored point is a shared vertex found
                            ' again from the adjacent segment, so the segment is skipped.
                            If Xinterm(0) = Xelim(i1) And Yinterm(0) = Yelim(i1) Then Continue For
                        End If
                        i1 = Xinterm.GetUpperBound(0)
                        i2 = maxnewPoints + 1
                        maxnewPoints = maxnewPoints + (i1 + 1)
                        ReDim Preserve Xelim(maxnewPoints)
                        ReDim Preserve Yelim(maxnewPoints)
                        ReDim Preserve Thetaelim(maxnewPoints)
                        For i0 = 0 To i1
                            Xelim(i2 + i0) = Xinterm(i0)
                            Yelim(i2 + i0) = Yinterm(i0)
                            Thetaelim(i2 + i0) = Thetainterm(i0)
                        Next i0
                        If maxnewPoints = 1 Then Exit For
                    End If
                End If
            Next i
            If maxnewPoints <> 1 Then
                YsurfL = Y_SurfaceGeneral(MyN, XcFinal, DS, P3)
                If YsurfL > Yc Then
                    maxnewPoints = maxnewPoints + 1
                    ReDim Preserve Xelim(maxnewPoints)
                    ReDim Preserve Yelim(maxnewPoints)
                    ReDim Preserve Thetaelim(maxnewPoints)
                    Xelim(maxnewPoints) = XcFinal : Yelim(maxnewPoints) = Yc : Thetaelim(maxnewPoints) = 0
                End If
            End If
            Thetamin = Xelim(0) : Thetamax = Xelim(Xelim.GetUpperBound(0))
        End If
        ' A right-to-left scan stores the right end first; the swap restores left-to-right order
        ' in the X range and in the first two candidates.
        If DR_Side > 0 Then
            If Thetamin > Thetamax Then
                Call SwapValues(Thetamin, Thetamax)
                Call SwapValues(Yelim(0), Yelim(1))
                Call SwapValues(Xelim(0), Xelim(1))
            End If
        End If

        Dim NL0, nL1, nL2 As Integer
        ' Interval count is the X span over DX, at least 8 and at least nMIN.
        nL1 = Math.Round(((Thetamax - Thetamin) / S.DX))
        nL1 = Math.Max(nL1, 8)
        nL1 = Math.Round(Math.Max(nL1, S.nMIN))
        Dim dxL0 As Double = (Thetamax - Thetamin) / nL1
        ReDim xs(nL1)
        ReDim ys(nL1)
        xs(0) = Thetamin
        ys(0) = -Math.Sqrt(R ^ 2 - (xs(0) - Xc) ^ 2) + Yc ' arc
        ' An end X outside the circle but matching R at 3 decimals would take the root of a
        ' negative value, so its y is set to Yc.
        If Math.Abs(xs(0) - Xc) > R Then
            If Math.Round(Math.Abs(xs(0) - Xc), 3) = Math.Round(R, 3) Then
                ys(0) = Yc
            End If
        End If

        For i = 1 To nL1
            xs(i) = xs(i - 1) + dxL0
            ys(i) = -Math.Sqrt(R ^ 2 - (xs(i) - Xc) ^ 2) + Yc ' arc
        Next i

        If Math.Abs(xs(nL1) - Xc) > R Then
            If Math.Round(Math.Abs(xs(nL1) - Xc), 3) = Math.Round(R, 3) Then
                ys(nL1) = Yc
            End If
        End If
        nL1 = xs.GetUpperBound(0)
        ' The two ends are then overwritten with the stored candidates, so the surface starts and
        ' ends exactly on them whatever the sampling gave.
        ys(0) = Yelim(0)
        ys(nL1) = Yelim(1)
        xs(0) = Xelim(0)
        xs(nL1) = Xelim(1)
        ReDim narm(nL1)
        For i = 0 To nL1
            narm(i) = 0
        Next i
    End Function

End Module
