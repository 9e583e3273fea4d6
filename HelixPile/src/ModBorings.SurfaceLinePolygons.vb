' Turns layered soil boundary lines into closed polygons and paints them, each clipped so it stays
' at or below the ground surface profile of a construction stage. DrawRegionsFromLayers drives the
' flow. It reads the ground profile through SetGroundSurfaceArray, then builds each layer polygon
' with one of the Generate routines. Each of those turns SurfaceLine points into X/Y arrays with
' PassToTwoPointArray, optionally adds x positions, clips the arrays against the ground profile in
' RemoveFromPolygonCutLine, and closes them with JointTwoLinesToPolygon. FillRegion then maps the
' result to pixels and fills it. All arrays are passed ByRef and resized in place, so every step
' rewrites the arrays the next step reads.
Imports HelixPile.MODgraphs
Imports MathNet.Numerics.Distributions
Imports ZedGraph

Partial Module ModBorings

    Partial Class SurfaceLine

        ''' <summary>
        ''' Builds a band outline from a line and its offset copy. The X and Y of NN are split into
        ''' arrays for Offset_Path, which fills Xoff/Yoff. NVF then gets the original points in
        ''' order followed by the offset points in reverse, so the outline runs out along one edge
        ''' and back along the other.
        ''' </summary>
        Public Sub Offset_PathXYandJoin(ByRef NN() As Dpoint, ByRef NVF() As Dpoint, ByRef OffSetXYplane As Double, ByVal OpenPathB As Boolean) 'SurfaceLine

            'NN = SurfaceLine being offseted passed inside (1,2)
            'NVF = resulting modifed SurfaceLine (3,4)
            Try

                Dim MyN2 As Integer

                Dim Xo() As Double, Yo() As Double
                Dim Xoff() As Double, Yoff() As Double

                Dim n As Object, MyN1 As Object
                MyN1 = NN.GetUpperBound(0)
                ReDim Xo(MyN1), Yo(MyN1)
                ReDim Xoff(MyN1), Yoff(MyN1)

                For n = 0 To MyN1
                    Xo(n) = NN(n).X
                    Yo(n) = NN(n).Y
                Next n

                ' Xoff and Yoff are sized to match NN before this call, so the offset path is
                ' expected to keep the same number of points.
                Offset_Path(Xo, Yo, Xoff, Yoff, OffSetXYplane, OpenPathB)

                'inserting final offsetted line in form of reversed order reversed order array
                ReDim Preserve NVF(MyN1 * 2 + 1)
                ' NVF now holds 2*(MyN1+1) entries. For a 3-point NN (MyN1=2), slots 0..2 take
                ' NN(0..2) and slots 3..5 take offset points 2,1,0. The first point is not
                ' repeated at the end.
                For n = 0 To MyN1
                    NVF(n).X = NN(n).X
                    NVF(n).Y = NN(n).Y
                Next n
                MyN2 = MyN1
                For n = MyN1 To 0 Step -1
                    MyN2 += 1
                    NVF(MyN2).X = Xoff(n)
                    NVF(MyN2).Y = Yoff(n)
                Next n

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Clips the path XP/YP against the cut polyline Xcut/Ycut in four passes. First it inserts
        ''' crossing points, then it drops repeated vertices, then it adds cut vertices that lie
        ''' under the path, and finally it lowers any path vertex above the cut line onto it. XP and
        ''' YP are resized in place, so the caller's arrays change length.
        ''' </summary>
        Public Sub RemoveFromPolygonCutLine(ByRef Xcut() As Double, ByRef Ycut() As Double,
                                               ByRef XP() As Double, ByRef YP() As Double) ' SurfaceLine

            'XP() = passed inside as the point collection to be improved (1,2)
            'XP() = resulting improved point collection (3,4)

            Dim MyM As Integer
            Dim mymax As Integer = Xcut.GetUpperBound(0)
            Dim n, n1, n2, n3 As Integer
            Dim MyStart As Integer
            Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
            Dim xi As Double, yi As Double, xj As Double, yj As Double
            Dim Xinter As Double, Yinter As Double
            ' Pass 1 walks each cut segment and adds to the path every point where that segment
            ' meets a path segment.
            For n = 0 To mymax - 1
                x1 = Xcut(n)
                y1 = Ycut(n)
                x2 = Xcut(n + 1) : y2 = Ycut(n + 1)
                ' Endpoints are swapped so that x1 <= x2, which the overlap test and the endpoint
                ' exclusions below rely on.
                If x1 > x2 Then
                    x2 = x1 : y2 = y1
                    x1 = Xcut(n + 1) : y1 = Ycut(n + 1)
                End If
                MyStart = 0
LoopN:

                ' MyM is re-read after every jump to LoopN because each insertion grows the path
                ' by one.
                MyM = XP.GetUpperBound(0)
                For n1 = MyStart To MyM - 1
                    ' Vertical cut segments (x1 = x2) add no points in this pass.
                    If x1 <> x2 Then
                        xi = XP(n1)
                        yi = YP(n1)
                        xj = XP(n1 + 1)
                        yj = YP(n1 + 1)
                        ' When both segments are horizontal at the same elevation, no crossing
                        ' point exists. Only the cut segment's right end is added, and only if it
                        ' lies strictly inside the path segment.
                        If y2 = y1 And yi = yj And y2 = yi Then 'Overlapping
                            If x2 < xj And x2 > xi Then

                                ' Insertion shifts entries n1+1..old end up by one slot. The new
                                ' point then sits at n1+1, between the two ends of the segment
                                ' that was hit.
                                MyM += 1
                                ReDim Preserve XP(MyM), YP(MyM)
                                For n3 = MyM To n1 + 1 Step -1
                                    XP(n3) = XP(n3 - 1)
                                    YP(n3) = YP(n3 - 1)
                                Next n3
                                XP(n1 + 1) = x2
                                YP(n1 + 1) = y1
                                ' Scanning restarts at n1+2, so the piece from the new point to
                                ' the old xj is not tested again and the same point is not found
                                ' twice. Example: with MyM=3 and a hit on segment 1, the new point
                                ' lands at index 2 and scanning resumes at segment 3-4.
                                MyStart = n1 + 2
                                GoTo LoopN
                            End If
                        Else
                            If LineSegmentsIntesect(xi, yi, xj, yj, x1, y1, x2, y2, Xinter, Yinter) Then
                                ' Crossings that fall on either cut endpoint, compared to 3
                                ' decimals, are skipped. Those cut vertices are handled in pass 3
                                ' instead.
                                If Math.Round(Xinter, 3) <> Math.Round(x1, 3) Then
                                    If Math.Round(Xinter, 3) <> Math.Round(x2, 3) Then

                                        MyM += 1
                                        ReDim Preserve XP(MyM), YP(MyM)
                                        For n3 = MyM To n1 + 1 Step -1
                                            XP(n3) = XP(n3 - 1)
                                            YP(n3) = YP(n3 - 1)
                                        Next n3
                                        XP(n1 + 1) = Xinter
                                        YP(n1 + 1) = Yinter
                                        MyStart = n1 + 2
                                        GoTo LoopN
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next n1
            Next n

            ' FIRST REMOVING THE REPEATED VERTICES IN THE REGION
LoopX:
            ' Pass 2 compares every pair of vertices rounded to 3 decimals. When two match, the
            ' later index n1 is removed and the whole scan starts again, until no pair matches.
            ' Vertex 0 is never the one removed because n1 starts at 1.
            MyM = XP.GetUpperBound(0)
            For n = 0 To MyM
                For n1 = 1 To MyM
                    If n1 <> n Then
                        If Math.Round(XP(n), 3) = Math.Round(XP(n1), 3) And Math.Round(YP(n), 3) = Math.Round(YP(n1), 3) Then
                            If n1 < MyM Then
                                For n2 = n1 To MyM - 1
                                    XP(n2) = XP(n2 + 1)
                                    YP(n2) = YP(n2 + 1)
                                Next n2
                            End If
                            ' Removing one slot shrinks both arrays together, so XP and YP keep
                            ' the same length.
                            ReDim Preserve XP(MyM - 1)
                            ReDim Preserve YP(MyM - 1)
                            GoTo LoopX
                        End If
                    End If
                Next n1
            Next n

            Dim Ye As Double
            ' Pass 3 puts each cut vertex into the path where it falls strictly between a path
            ' segment's ends and below that segment, so the clipped path can follow the cut
            ' polyline's bends.
            For n = 0 To mymax
                x1 = Xcut(n) : y1 = Ycut(n)
                MyM = XP.GetUpperBound(0)
                For n2 = 0 To MyM - 1
                    xi = XP(n2) : yi = YP(n2) : xj = XP(n2 + 1) : yj = YP(n2 + 1)
                    ' The strict test only matches segments whose x increases from xi to xj, and
                    ' it skips cut vertices that sit exactly on a path vertex's x.
                    If x1 > xi And x1 < xj Then

                        'projecting on line XP
                        Ye = Find_VALinBetweenX(x1, xi, yi, xj, yj)

                        ' The cut vertex is added only if Ye, the value Find_VALinBetweenX gives
                        ' for x1 on the path segment, is above the cut vertex. That means the cut
                        ' line dips below the path at that x.
                        If Ye > y1 Then
                            MyM += 1
                            ReDim Preserve XP(MyM), YP(MyM)
                            For n1 = MyM To n2 + 1 Step -1
                                XP(n1) = XP(n1 - 1)
                                YP(n1) = YP(n1 - 1)
                            Next n1

                            XP(n2 + 1) = x1 : YP(n2 + 1) = y1

                        End If
                    End If
                Next n2
            Next n


            'Checking if the segmenet should e swapped for the next test
            For n = 0 To mymax - 1

                ' Pass 4 reuses the same left-to-right ordering of each cut segment as pass 1.
                x1 = Xcut(n) : y1 = Ycut(n)
                x2 = Xcut(n + 1) : y2 = Ycut(n + 1)
                If x1 > x2 Then
                    x2 = x1 : y2 = y1
                    x1 = Xcut(n + 1) : y1 = Ycut(n + 1)
                End If
                ' Vertical cut segments are skipped here too, since Find_VALinBetweenX would be
                ' asked for a value between two equal x.
                If x1 <> x2 Then

                    MyM = XP.GetUpperBound(0)
                    For n2 = 0 To MyM
                        xi = XP(n2) : yi = YP(n2)
                        ' The range is inclusive, so path vertices that share an x with a cut
                        ' vertex are also clamped.
                        If x1 <= xi And xi <= x2 Then
                            Ye = Find_VALinBetweenX(xi, x1, y1, x2, y2)
                            ' Only vertices above the cut line move, and only vertically, onto it.
                            ' After this pass the path at these x lies at or below the cut
                            ' polyline.
                            If yi > Ye Then
                                YP(n2) = Ye
                            End If
                        End If
                    Next n2

                End If
            Next n

        End Sub
        ''' <summary>
        ''' Copies the X and Y of every point in SL.PT into two new arrays of the same bounds. Any
        ''' previous contents of XP and YP are discarded by the ReDim.
        ''' </summary>
        Public Sub PassToTwoPointArray(ByRef SL As SurfaceLine, ByRef XP() As Double, ByRef YP() As Double)

            Dim MyM As Integer
            Dim n As Integer

            MyM = SL.PT.GetUpperBound(0)
            ReDim XP(MyM), YP(MyM)
            For n = 0 To MyM
                XP(n) = SL.PT(n).X
                YP(n) = SL.PT(n).Y
            Next n
        End Sub
        ''' <summary>
        ''' Joins two open paths into one closed ring: path 1 forward, then path 2 backward, then a
        ''' copy of the first point.
        ''' </summary>
        Public Sub JointTwoLinesToPolygon(ByRef XP1() As Double, ByRef YP1() As Double, ByRef XP2() As Double, ByRef YP2() As Double,
                                              ByRef XP() As Double, ByRef YP() As Double)
            Dim MyM1 As Integer
            Dim MyM2 As Integer
            Dim MyM As Integer
            Dim n As Integer
            Dim n3 As Integer

            'line 1
            MyM1 = XP1.GetUpperBound(0)

            'line 2 in reversed order
            MyM2 = XP2.GetUpperBound(0)

            'inserting line 1 normal order
            MyM = MyM1 + 1 + MyM2 + 1
            ReDim XP(MyM), YP(MyM)
            For n = 0 To MyM1
                XP(n) = XP1(n)
                YP(n) = YP1(n)
            Next n

            'inserting line 2 in the reverse order MyM2 --> 0
            n3 = MyM1
            For n = MyM2 To 0 Step -1
                n3 += 1
                XP(n3) = XP2(n)
                YP(n3) = YP2(n)
            Next n

            'closing the polygon
            XP(MyM) = XP(0)
            YP(MyM) = YP(0)

        End Sub

        ''' <summary>
        ''' Makes the region between two layer lines. Both are converted to arrays, given the extra
        ''' x points, clipped to the surface Xs/Ys, and then joined top-forward and bottom-reversed.
        ''' </summary>
        Public Sub GenerateRegionPolygon(ByRef ToplIne As SurfaceLine, ByRef BotLine As SurfaceLine, ByRef Xs() As Double, ByRef Ys() As Double,
                                             ByRef XP() As Double, ByRef YP() As Double, ByRef Xinsert() As Double)

            ' THIS IS FOR GROUND SURFACE

            Dim XPt() As Double, YPt() As Double
            Dim XPb() As Double, YPb() As Double
            Dim n As Integer

            'passing top line to array
            PassToTwoPointArray(ToplIne, XPt, YPt)

            'passing bottom line to array
            PassToTwoPointArray(BotLine, XPb, YPb)

            ' INSERTING DESIGN POINTS (CONTACTS TO WALLS AND GROUND SURFACE)
            If Xinsert IsNot Nothing Then
                ' Insertion is done before clipping, so the added points are also clamped to the
                ' surface in RemoveFromPolygonCutLine.
                For n = 0 To Xinsert.GetUpperBound(0)
                    Path_Insert_Xintersect(XPt, YPt, Xinsert(n))
                    Path_Insert_Xintersect(XPb, YPb, Xinsert(n))
                Next n
            End If

            'REMOVING ALL THE PART OF THE THIS LAYER TOP SOIL LINE INSIDE THE PILE
            RemoveFromPolygonCutLine(Xs, Ys, XPt, YPt)

            'REMOVING ALL THE PART OF THE THIS LAYER BOTTOM SOIL LINE INSIDE THE PILE
            RemoveFromPolygonCutLine(Xs, Ys, XPb, YPb)

            'joinng the two path to form a polygon
            JointTwoLinesToPolygon(XPt, YPt, XPb, YPb, XP, YP)

        End Sub
        ''' <summary>
        ''' Like GenerateRegionPolygon, but the lower boundary is a flat line at BotEL instead of a
        ''' second SurfaceLine.
        ''' </summary>
        Public Sub GenerateRegionPolygonOneLineWithEL(ByRef ToplIne As SurfaceLine, ByRef BotEL As Double, ByRef Xs() As Double, ByRef Ys() As Double,
                                             ByRef XP() As Double, ByRef YP() As Double, ByRef Xinsert() As Double)

            ' THIS IS FOR GROUND SURFACE

            Dim XPt() As Double, YPt() As Double
            ' The bottom line has two points, enough for a straight horizontal edge that
            ' RemoveFromPolygonCutLine can still cut.
            Dim XPb(1) As Double, YPb(1) As Double
            Dim n As Integer, Mymax As Integer

            'passing top line to array
            PassToTwoPointArray(ToplIne, XPt, YPt)


            ' INSERTING DESIGN POINTS (CONTACTS TO WALLS AND GROUND SURFACE)
            If Xinsert IsNot Nothing Then
                For n = 0 To Xinsert.GetUpperBound(0)
                    Path_Insert_Xintersect(XPt, YPt, Xinsert(n))
                Next n
            End If

            'define bottom line
            Mymax = XPt.GetUpperBound(0)
            ' The flat bottom spans the top line's first and last x, read after the insertions, so
            ' both boundaries cover the same horizontal extent.
            XPb(0) = XPt(0)
            YPb(0) = BotEL
            XPb(1) = XPt(Mymax)
            YPb(1) = BotEL

            'REMOVING ALL THE PART OF THE THIS LAYER TOP SOIL LINE INSIDE THE PILE
            RemoveFromPolygonCutLine(Xs, Ys, XPt, YPt)

            'REMOVING ALL THE PART OF THE THIS LAYER BOTTOM SOIL LINE INSIDE THE PILE
            RemoveFromPolygonCutLine(Xs, Ys, XPb, YPb)

            'joining the two path to form a polygon
            JointTwoLinesToPolygon(XPt, YPt, XPb, YPb, XP, YP)

        End Sub

        ''' <summary>
        ''' Closes the surface profile Xs/Ys down to ELbot. It appends three points: straight down
        ''' from the last point, across to the first point's x, and back to the first point.
        ''' </summary>
        Public Sub GeneratePolygonAndBottomEL(ByRef Xs() As Double, ByRef Ys() As Double, ByRef XP() As Double, ByRef YP() As Double, ByRef ELbot As Double)
            Dim MyM As Integer
            Dim n As Integer
            MyM = Xs.GetUpperBound(0)

            ' Example: a 3-point profile (MyM=2) gets slots 0..2 copied, 3 = (X2, ELbot), 4 = (X0,
            ' ELbot), and 5 = (X0, Y0) to close the ring.
            ReDim XP(MyM + 3), YP(MyM + 3)
            For n = 0 To MyM
                XP(n) = Xs(n)
                YP(n) = Ys(n)
            Next n
            XP(MyM + 1) = XP(MyM)
            YP(MyM + 1) = ELbot
            XP(MyM + 2) = XP(0)
            YP(MyM + 2) = ELbot
            XP(MyM + 3) = XP(0)
            YP(MyM + 3) = YP(0)

        End Sub

        ''' <summary>
        ''' Makes the top region. The surface Xs/Ys itself is the upper edge and is used unclipped,
        ''' while the lower SurfaceLine is clipped against it before joining.
        ''' </summary>
        Public Sub GeneratePolygonSurfaceAndBotSurfaceLine(ByRef Xs() As Double, ByRef Ys() As Double, ByRef BotLine As SurfaceLine, ByRef XP() As Double, ByRef YP() As Double, ByRef Xinsert() As Double)


            Dim XPb() As Double, YPb() As Double
            Dim n As Integer

            'passing bottom line to array
            PassToTwoPointArray(BotLine, XPb, YPb)

            ' INSERTING DESIGN POINTS (CONTACTS TO WALLS AND GROUND SURFACE)
            If Xinsert IsNot Nothing Then
                For n = 0 To Xinsert.GetUpperBound(0)
                    Path_Insert_Xintersect(XPb, YPb, Xinsert(n))
                Next n
            End If

            'REMOVING ALL THE PART OF THE THIS LAYER BOTTOM SOIL LINE INSIDE THE PILE
            RemoveFromPolygonCutLine(Xs, Ys, XPb, YPb)

            'joinng the two path to form a polygon
            JointTwoLinesToPolygon(Xs, Ys, XPb, YPb, XP, YP)

        End Sub

        Public Sub DrawRegionsFromLayers(ByRef g As Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DS As DesignSection,
                                         ByRef MySoils As List(Of Soil), ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer)

            Dim XgLeft() As Double, YgLeft() As Double
            Dim XP() As Double, YP() As Double
            Dim my1 As Integer
            Dim i As Integer
            Dim MyLayer As Integer
            Dim MyBrush As New SolidBrush(Color.Orange)
            Dim ELbot As Double
            ' All regions that reach the bottom, the single-layer case and the last layer, close
            ' at this elevation.
            ELbot = DS.ProjectInfo.Bottom

            Dim dummyXintersec() As Double

            ' Called with False, so the profile has no far-extended end points and its x range is
            ' that of the stage surface.
            SetGroundSurfaceArray(MyN, DS, XgLeft, YgLeft, False)
            my1 = DS.LayerLines.Count - 1

            ' With a single layer line, the whole area below the ground surface down to ELbot is
            ' one soil region.
            If my1 = 0 Then 'one surface line and one layer only
                GeneratePolygonAndBottomEL(XgLeft, YgLeft, XP, YP, ELbot)
                MyLayer = DS.LayerLines(0).ReturnMyIndex(DS.LayerLines(0), MyN)
                MyBrush.Color = MySoils(MyLayer).Color
                ' Transparency replaces only the alpha channel with TranLevel. Color.FromArgb
                ' requires 0..255 for it.
                If ShowTransparentB Then
                    MyBrush.Color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
                End If
                FillRegion(g, MyBrush, XP, YP, MyG, Xo, Zo)
                MyBrush.Dispose()
                Exit Sub
            End If

            'first layer line is normal
            GeneratePolygonSurfaceAndBotSurfaceLine(XgLeft, YgLeft, DS.LayerLines(1), XP, YP, dummyXintersec)

            MyLayer = DS.LayerLines(0).ReturnMyIndex(DS.LayerLines(0), MyN)
            MyBrush.Color = MySoils(MyLayer).Color
            If ShowTransparentB Then
                MyBrush.Color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
            End If

            FillRegion(g, MyBrush, XP, YP, MyG, Xo, Zo)

            If my1 > 1 Then
                'in between lines are normal
                For i = 1 To my1 - 1
                    ' dummyXintersec is never assigned, so it is Nothing and no extra x points are
                    ' inserted.
                    GenerateRegionPolygon(DS.LayerLines(i), DS.LayerLines(i + 1), XgLeft, YgLeft, XP, YP, dummyXintersec)

                    ' The soil index comes from line i at stage MyN, which is the upper boundary
                    ' of this region.
                    MyLayer = DS.LayerLines(0).ReturnMyIndex(DS.LayerLines(i), MyN)
                    MyBrush.Color = MySoils(MyLayer).Color
                    If ShowTransparentB Then
                        MyBrush.Color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
                    End If

                    FillRegion(g, MyBrush, XP, YP, MyG, Xo, Zo)

                Next i
            End If

            'last line degene to el bott
            GenerateRegionPolygonOneLineWithEL(DS.LayerLines(my1), ELbot, XgLeft, YgLeft, XP, YP, dummyXintersec)

            ' The last region takes the soil of the last layer line and extends it to the project
            ' bottom.
            MyLayer = DS.LayerLines(0).ReturnMyIndex(DS.LayerLines(my1), MyN)
            MyBrush.Color = MySoils(MyLayer).Color
            If ShowTransparentB Then
                MyBrush.Color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
            End If

            FillRegion(g, MyBrush, XP, YP, MyG, Xo, Zo)
            MyBrush.Dispose()

        End Sub
        ''' <summary>
        ''' Converts world coordinates to pixels and fills the ring. Y is flipped through MyG.Ymax,
        ''' so higher elevations appear higher on screen.
        ''' </summary>
        Public Sub FillRegion(ByRef g As Graphics, ByRef MyBrush As System.Drawing.Brush, ByRef XP() As Double, ByRef YP() As Double,
                                        ByRef MyG As GraphSetting, ByRef Xo As Double, ByRef Yo As Double)

            Dim Myn1 As Integer = XP.GetUpperBound(0)
            Dim n As Integer
            ' Example: Xo=50, Xmin=0, ScaleX=10 and XP(0)=2.5 give x1=75. Yo=30, Ymax=20,
            ' ScaleY=10 and YP(0)=15 give y1=80. Each result is converted to Integer.
            Dim x1 As Integer = Xo + (XP(0) - MyG.Xmin) * MyG.ScaleX
            Dim y1 As Integer = Yo + (MyG.Ymax - YP(0)) * MyG.ScaleY
            Dim x2 As Integer, y2 As Integer

            Dim gp As New System.Drawing.Drawing2D.GraphicsPath
            ' Each vertex is joined to the one before it, so the path follows the array order
            ' built by JointTwoLinesToPolygon or GeneratePolygonAndBottomEL.
            For n = 1 To Myn1
                x2 = Xo + (XP(n) - MyG.Xmin) * MyG.ScaleX
                y2 = Yo + (MyG.Ymax - YP(n)) * MyG.ScaleY
                gp.AddLine(x1, y1, x2, y2)
                x1 = x2
                y1 = y2
            Next n
            ' CloseFigure joins the last vertex to the first, which has no visible effect when the
            ' ring already ends on its first point.
            gp.CloseFigure()
            g.FillPath(MyBrush, gp)
            gp.Dispose()

        End Sub
        ''' <summary>
        ''' Copies stage MyN's SurfaceL into Xg/Zg. When OptionIncludeBeyondLimits is True, it adds
        ''' one flat point far to the left and one far to the right. The result is returned only
        ''' through Xg and Zg, since the function value is never assigned.
        ''' </summary>
        Public Function SetGroundSurfaceArray(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Xg() As Double, ByRef Zg() As Double, ByRef OptionIncludeBeyondLimits As Boolean)

            Dim n As Integer, MyM As Integer
            Dim ExtraPoint As Integer

            Dim Mymax As Integer = DS.Stages(MyN).SurfaceL.GetUpperBound(0)
            ' ExtraPoint shifts the copied points up by one slot to make room for the far-left
            ' point at index 0.
            If OptionIncludeBeyondLimits = True Then ExtraPoint = 1

            ReDim Xg(Mymax + ExtraPoint), Zg(Mymax + ExtraPoint)

            If OptionIncludeBeyondLimits = True Then
                ' The far points lie 50 project widths outside the limits. With Left=0 and
                ' Right=20 they fall at x=-1000 and x=1020, each at the elevation of the nearest
                ' end point.
                Xg(0) = DS.ProjectInfo.Left - 50 * (DS.ProjectInfo.Right - DS.ProjectInfo.Left)
                Zg(0) = DS.Stages(MyN).SurfaceL(0).Y
            End If

            For n = ExtraPoint To Mymax + ExtraPoint
                Xg(n) = DS.Stages(MyN).SurfaceL(n - ExtraPoint).X
                Zg(n) = DS.Stages(MyN).SurfaceL(n - ExtraPoint).Y
            Next n

            MyM = Mymax + ExtraPoint

            If OptionIncludeBeyondLimits = True Then
                'adding beyond right limit
                MyM += 1
                ' The far-right point is added after the copy, at the elevation of the last
                ' surface point.
                ReDim Preserve Xg(MyM), Zg(MyM)
                Xg(MyM) = DS.ProjectInfo.Right + 50 * (DS.ProjectInfo.Right - DS.ProjectInfo.Left)
                Zg(MyM) = Zg(MyM - 1)
            End If

        End Function
        ''' <summary>
        ''' Builds one ground profile across the wall or walls. It takes Staging(0)'s left surface,
        ''' then Staging(0)'s right surface, and, if DS.UseRightWall, Staging(1)'s right surface.
        ''' Where a wall's base is active and its bottom lies below the neighbouring surface points,
        ''' it adds points at the wall bottom elevation, so the profile steps down to the wall
        ''' bottom and back up.
        ''' </summary>
        Public Function SetGroundSurfaceArrayBottomWallPoints(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Xg() As Double, ByRef Zg() As Double, ByRef OptionIncludeBeyondLimits As Boolean)

            Dim n As Integer, MyM As Integer, MyM1 As Integer
            Dim ExtraPoint As Integer

            Dim MyMaxL As Integer = DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)
            Dim MyMaxR As Integer = DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
            If OptionIncludeBeyondLimits = True Then ExtraPoint = 1

            ' Only the left side fits at first, and the array is grown with ReDim Preserve as each
            ' later group is appended.
            ReDim Xg(MyMaxL + ExtraPoint), Zg(MyMaxL + ExtraPoint) ' nota there are more points bigger array

            If OptionIncludeBeyondLimits = True Then
                Xg(0) = DS.ProjectInfo.Left - 50 * (DS.ProjectInfo.Right - DS.ProjectInfo.Left)
                Zg(0) = DS.Staging(0).S(MyN).SurfaceL(0).Y
            End If

            For n = ExtraPoint To MyMaxL + ExtraPoint
                Xg(n) = DS.Staging(0).S(MyN).SurfaceL(n - ExtraPoint).X
                Zg(n) = DS.Staging(0).S(MyN).SurfaceL(n - ExtraPoint).Y
            Next n

            MyM = MyMaxL + ExtraPoint
            'inserting wall points to form left wall bottom

            If DS.Staging(0).MyWall.UseRT_Wall = False And DS.Staging(0).S(MyN).BaseWallIsActive Then
                ' The step down is added only if the wall bottom lies below the last left surface
                ' point. It goes at the wall's X.
                If DS.Staging(0).S(MyN).WallBottomActive < Zg(MyM) Then
                    'inser by replacig
                    MyM += 1
                    ReDim Preserve Xg(MyM)
                    ReDim Preserve Zg(MyM)
                    Xg(MyM) = DS.Staging(0).MyWall.X 'parete base 
                    Zg(MyM) = DS.Staging(0).S(MyN).WallBottomActive
                End If
                ' The matching point at the first right surface x is added only if the wall bottom
                ' lies below that point too, so the profile runs along the wall bottom before
                ' rising.
                If DS.Staging(0).S(MyN).WallBottomActive < DS.Staging(0).S(MyN).SurfaceR(0).Y Then
                    MyM += 1
                    ReDim Preserve Xg(MyM)
                    ReDim Preserve Zg(MyM)
                    Xg(MyM) = DS.Staging(0).S(MyN).SurfaceR(0).X
                    Zg(MyM) = DS.Staging(0).S(MyN).WallBottomActive
                End If
            End If

            'inserting right side point

            ExtraPoint = MyM + 1

            ' ExtraPoint now marks where the right surface points begin, just after any wall
            ' bottom points.
            MyM = MyM + 1 + MyMaxR
            ReDim Preserve Xg(MyM), Zg(MyM)

            For n = 0 To MyMaxR
                MyM1 = ExtraPoint + n
                Xg(MyM1) = DS.Staging(0).S(MyN).SurfaceR(n).X
                Zg(MyM1) = DS.Staging(0).S(MyN).SurfaceR(n).Y
            Next n

            'if I use fixed wall
            If DS.UseRightWall Then
                ' The second wall repeats the same pattern against Staging(0)'s last right point
                ' and Staging(1)'s first right point.
                Dim MyMaxR2 As Integer = DS.Staging(1).S(MyN).SurfaceR.GetUpperBound(0)
                If DS.Staging(1).MyWall.UseRT_Wall = False And DS.Staging(1).S(MyN).BaseWallIsActive Then
                    If DS.Staging(1).S(MyN).WallBottomActive < DS.Staging(0).S(MyN).SurfaceR(MyMaxR).Y Then
                        'walltop is lesser thatn last point of bottom surface
                        'inser by replacig
                        MyM += 1
                        ReDim Preserve Xg(MyM)
                        ReDim Preserve Zg(MyM)
                        ' This wall bottom point reuses the x of the last appended right surface
                        ' point, so the drop is vertical.
                        Xg(MyM) = Xg(MyM - 1)
                        Zg(MyM) = DS.Staging(1).S(MyN).WallBottomActive
                    End If
                    If DS.Staging(1).S(MyN).WallBottomActive < DS.Staging(1).S(MyN).SurfaceR(0).Y Then
                        'insert extreme point that is this first jp
                        MyM += 1
                        ReDim Preserve Xg(MyM)
                        ReDim Preserve Zg(MyM)
                        Xg(MyM) = DS.Staging(1).S(MyN).SurfaceR(0).X
                        Zg(MyM) = DS.Staging(1).S(MyN).WallBottomActive
                    End If
                End If

                'inserting right side point

                ExtraPoint = MyM + 1

                MyM = MyM + 1 + MyMaxR2
                ReDim Preserve Xg(MyM), Zg(MyM)

                For n = 0 To MyMaxR2
                    MyM1 = ExtraPoint + n
                    Xg(MyM1) = DS.Staging(1).S(MyN).SurfaceR(n).X
                    Zg(MyM1) = DS.Staging(1).S(MyN).SurfaceR(n).Y
                Next n
            End If


            ' The far-right point follows whichever surface was appended last and keeps its
            ' elevation.
            If OptionIncludeBeyondLimits = True Then
                'adding beyond right limit
                MyM += 1
                ReDim Preserve Xg(MyM), Zg(MyM)
                Xg(MyM) = DS.ProjectInfo.Right + 50 * (DS.ProjectInfo.Right - DS.ProjectInfo.Left)
                Zg(MyM) = Zg(MyM - 1)

            End If

        End Function
    End Class

End Module
