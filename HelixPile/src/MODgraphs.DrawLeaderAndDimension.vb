' Draws annotations with GDI+ onto a Graphics supplied by the caller: x-value labels along a data
' series, a legend box, dimension lines with end ticks and a label, and arrowed leaders with text.
' The dimension and leader routines turn their inputs into integer pixel points, draw the strokes,
' then choose a text corner from the slope and direction of the line. The dimension overload that
' takes nodes maps model coordinates to pixels and hands off to the pixel overload. The path
' variant of the leader also appends its strokes to a GraphicsPath owned by the caller. The
' series, dimension and leader routines wrap their drawing in Try blocks with empty Catch clauses,
' so a failure leaves a partial drawing rather than raising.
Imports System.Drawing.Drawing2D

Partial Module MODgraphs


    'Draw Series
    Sub DrawDataSeries_ChangeVals(ByRef g As Graphics, Xo As Double, Yo As Double, ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting, ByRef Xval() As Double, ByRef Yval() As Double, nData As Integer, RoundDD As Integer, ByRef MyFont As Drawing.Font)

        ' Labels the x values of a series. Both ends of each horizontal run (neighbouring points
        ' with equal Y and different X) get their rounded X. The largest positive X, the most
        ' negative X and the last point get labels of their own. Xval and Yval are read from index
        ' 0 through nData inclusive, so each needs at least nData + 1 entries; an index error in
        ' the loops is caught by the outer Catch and ends all further labelling.
        Dim i As Integer, j As Integer, k As Integer, ia As Integer, ja As Integer
        Dim xx As Double
        Dim yy As Double
        Dim SCLx As Double = MyG.ScaleX
        Dim SCLy As Double = MyG.ScaleY
        Dim xleft As Integer
        Dim xright As Integer
        Dim yleft As Integer
        Dim yright As Integer
        Dim MyTextX As String, MyTextX2 As String
        Dim MySB As New SolidBrush(Color.Black)
        Dim BackExtend As Double

        Dim xleft0 As Double
        Dim xright0 As Double
        Dim xmin0 As Double
        Dim ymax As Double
        Dim imax As Double
        Dim imin As Double
        Dim nmaxS As Integer
        Dim nminS As Integer

        Try

            ' ia and ja are +1 or -1, so one formula serves both axis directions: the pixel is the
            ' origin plus the value's distance from the starting edge, times the sign, times the
            ' scale. With ReverseX the distance is measured from Xmax, so larger X moves toward
            ' smaller pixel X.
            If MyG.ReverseX = False Then
                ia = 1
                xleft0 = MyG.Xmin
            Else
                ia = -1
                xleft0 = MyG.Xmax
            End If

            ' The same holds for Y: unreversed, Y is measured from Ymin and grows with pixel Y;
            ' reversed, it is measured from Ymax.
            If MyG.ReverseY = False Then
                ja = 1
                ymax = MyG.Ymin
            Else
                ja = -1
                ymax = MyG.Ymax
            End If


            xleft = Xo + (Xval(0) - xleft0) * ia * SCLx
            yleft = Yo + (Yval(0) - ymax) * ja * SCLy

            ' Finds the indexes of the largest and smallest X. Both trackers start at zero, so
            ' imax is set only when some X is above zero and imin only when some X is below zero.
            ' Otherwise they stay zero, and the tests on xright0 and xmin0 later skip those
            ' labels. On ties the first index wins because the comparisons are strict.
            For k = 0 To nData
                If Xval(k) > xright0 Then
                    imax = k
                    xright0 = Xval(k)
                End If
                If Xval(k) < xmin0 Then
                    imin = k
                    xmin0 = Xval(k)
                End If
            Next k

            ' k stops at nData - 1 because each step compares point k with point k + 1.
            For k = 0 To nData - 1

                ' The extreme indexes are skipped here because they get their own blocks below. A
                ' horizontal run that reaches one of them from the left still labels it through
                ' the k + 1 side.
                If Not k = imax And Not k = imin Then

                    ' A run counts as horizontal only when both ends share Y exactly. Zero-length
                    ' runs are excluded, so a repeated point is not labelled twice at the same
                    ' spot.
                    If Yval(k) = Yval(k + 1) And Not Xval(k) = Xval(k + 1) Then

                        ' The label is X rounded to RoundDD decimals. Its start moves left by six
                        ' pixels per character when X is zero or negative, and ten pixels right
                        ' when X is positive. For example, -2.5 with RoundDD 1 is a four-character
                        ' string and gives a 24-pixel shift to the left.
                        MyTextX = CStr(Math.Round(Xval(k), RoundDD))


                        If Xval(k) <= 0.0 Then
                            BackExtend = -MyTextX.Length * 6
                        ElseIf Xval(k) > 0.0 Then
                            BackExtend = 10
                        End If

                        ' The pixel coordinates are Integer, so the Double expression is rounded
                        ' on assignment.
                        xleft = Xo + (Xval(k) - xleft0) * ia * SCLx + BackExtend
                        yleft = Yo + (Yval(k) - ymax) * ja * SCLy - 14
                        g.DrawString(MyTextX, MyFont, MySB, xleft, yleft)

                        MyTextX2 = CStr(Math.Round(Xval(k + 1), RoundDD))

                        If Xval(k + 1) <= 0.0 Then
                            BackExtend = -MyTextX2.Length * 6
                        ElseIf Xval(k + 1) > 0.0 Then
                            BackExtend = 10
                        End If

                        xright = Xo + (Xval(k + 1) - xleft0) * ia * SCLx + BackExtend
                        ' The right end is labelled 3 pixels below its row, while the left end's
                        ' label sits 14 pixels above. The two labels of one run therefore fall on
                        ' opposite sides of the line.
                        yright = Yo + (Yval(k + 1) - ymax) * ja * SCLy + 3
                        g.DrawString(MyTextX2, MyFont, MySB, xright, yright)


                    End If

                End If

                ' The largest X is labelled above its point. The test on xright0 skips this label
                ' when no X was positive.
                If k = imax And Not xright0 = 0 Then

                    MyTextX = CStr(Math.Round(Xval(k), RoundDD))

                    If Xval(k) <= 0.0 Then
                        BackExtend = -MyTextX.Length * 6
                    ElseIf Xval(k) > 0.0 Then
                        BackExtend = 10
                    End If

                    xleft = Xo + (Xval(k) - xleft0) * ia * SCLx + BackExtend
                    yleft = Yo + (Yval(k) - ymax) * ja * SCLy - 14
                    g.DrawString(MyTextX, MyFont, MySB, xleft, yleft)

                End If

                ' The most negative X is labelled the same way, but its leftward shift uses four
                ' pixels per character instead of six, so the label sits closer to the point.
                If k = imin And Not xmin0 = 0 Then

                    MyTextX = CStr(Math.Round(Xval(k), RoundDD))

                    If Xval(k) <= 0.0 Then
                        BackExtend = -MyTextX.Length * 4
                    ElseIf Xval(k) > 0.0 Then
                        BackExtend = 10
                    End If

                    xleft = Xo + (Xval(k) - xleft0) * ia * SCLx + BackExtend
                    yleft = Yo + (Yval(k) - ymax) * ja * SCLy - 14
                    g.DrawString(MyTextX, MyFont, MySB, xleft, yleft)

                End If

            Next k

            ' The last point, index nData, is labelled here because the segment loop never visits
            ' it as k. Its own Try keeps a failure here from reaching the outer handler, and the
            ' brush is disposed after both handlers either way.
            Try
                k = nData

                MyTextX = CStr(Math.Round(Xval(k), RoundDD))

                If Xval(k) <= 0.0 Then
                    BackExtend = -MyTextX.Length * 6
                ElseIf Xval(k) > 0.0 Then
                    BackExtend = 10
                End If

                xleft = Xo + (Xval(k) - xleft0) * ia * SCLx + BackExtend
                yleft = Yo + (Yval(k) - ymax) * ja * SCLy - 14
                g.DrawString(MyTextX, MyFont, MySB, xleft, yleft)

            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try
        MySB.Dispose()


    End Sub

    'Draw Legend at XY
    Sub DrawLegendAtXY_Custom(ByRef g As Graphics, Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByRef MyD() As DataSeriesSettings, MyX0 As Integer, MyY0 As Integer, ByRef IncludeB() As Boolean, ByRef UseShortDescriptionB As Boolean, ByRef AllignToRight As Boolean, ByRef AllignToBottom As Boolean, ByRef MyFont As Drawing.Font)

        'Legend Box


        Dim i As Integer

        ' Draws a legend box with one row for each series whose IncludeB entry is set. The box has
        ' a white background sized to the widest title. Each row shows a sample of the series line
        ' with marks at both ends, followed by its title or short title. IncludeB needs an entry
        ' for every index of MyD.
        Dim MyPenl As New Pen(Color.Black) 'Line for legend entry
        Dim MyBrushl As New SolidBrush(Color.Black) ' letters for legend entry
        Dim MyBrushf As New SolidBrush(Color.White) ' background for legend entry
        ' upBound is the last index of MyD, so both passes visit every series.
        Dim upBound As Integer = MyD.GetUpperBound(0)

        Dim nLegend As Integer
        Dim LegendRowH As Integer
        Dim LegendColH As Integer
        Dim xcorner As Integer
        Dim ycorner As Integer
        Dim sx As Integer, sy As Integer, tx As Integer, ty As Integer 'used for filled box
        Dim ix As Integer, iy As Integer, jx As Integer
        Dim RectSz As SizeF
        LegendColH = 0
        ' The first pass measures each included title to size the box. Each row needs 40 pixels
        ' beyond its text for the 20-pixel line sample and the gaps around it. For example, titles
        ' 80 and 120 pixels wide give a column width of 160.
        For k = 0 To upBound

            If IncludeB(k) Then
                If Not UseShortDescriptionB Then
                    RectSz = g.MeasureString(MyD(k).Title, MyFont)
                Else
                    RectSz = g.MeasureString(MyD(k).ShortTitle, MyFont)
                End If

                LegendColH = Math.Max(LegendColH, RectSz.Width + 40)
                nLegend += 1
            End If

        Next

        ' The box is at least 60 pixels wide. Its height uses the last measured title height for
        ' every row, plus 2 pixels between rows and 4 pixels of margin: two rows of 15-pixel text
        ' give 2 * 17 + 4 = 38. With nothing included the box is 4 pixels high.
        LegendColH = Math.Max(LegendColH, 60)
        LegendRowH = nLegend * (RectSz.Height + 2) + 4


        ' AllignToRight treats the given x as the box's right edge, and AllignToBottom treats the
        ' given y as its bottom edge. In each case the corner is moved back by the box's own size.
        If AllignToRight Then
            MyX0 -= LegendColH
        End If
        If AllignToBottom Then
            MyY0 -= LegendRowH
        End If

        xcorner = MyX0
        ycorner = MyY0
        MyPenl.Width = 2
        ' The white fill is drawn before any row so the rows paint over it. The locally created
        ' brush and pen are disposed here. The same variables then hold each series' own pen and
        ' fill brush, which belong to the series and are not disposed by this routine.
        g.FillRectangle(MyBrushf, xcorner, ycorner, LegendColH, LegendRowH)
        MyBrushf.Dispose()
        MyPenl.Dispose()


        ' Each row's line sample spans from 5 to 25 pixels inside the box, and its title starts 10
        ' pixels further right at jx + 10. The first row starts 5 pixels below the top edge.
        ix = xcorner + 5 ' left of data
        iy = ycorner + 5 ' above data
        jx = xcorner + 25 ' right of data

        For k = 0 To upBound

            If IncludeB(k) Then
                MyPenl = MyD(k).MyPen
                ' A series that fills gets a 10-pixel-high block of its fill brush behind the line
                ' sample. The sample line runs through the middle of that block at iy + 5.
                If MyD(k).FillSeries Then
                    MyBrushf = MyD(k).MyFillBrush
                    g.FillRectangle(MyBrushf, ix, iy, jx - ix, 10)
                End If

                g.DrawLine(MyD(k).MyPen, ix, iy + 5, jx, iy + 5)
                DrawMark(g, ix, iy + 5, MyD(k))
                DrawMark(g, jx, iy + 5, MyD(k))

                If Not UseShortDescriptionB Then
                    g.DrawString(MyD(k).Title, MyFont, MyBrushl, jx + 10, iy)
                Else
                    g.DrawString(MyD(k).ShortTitle, MyFont, MyBrushl, jx + 10, iy)
                End If

                ' Rows advance by the same text height plus 2 that was used to size the box, so
                ' the rows match the height reserved for them.
                iy += RectSz.Height + 2
            End If

        Next
        MyBrushl.Dispose()

    End Sub


    ''' <summary>
    ''' Converts two model nodes to pixels and draws the dimension between them. x is measured from
    ''' MyG.Left, and y from MyG.Top with its sign flipped so that model up becomes screen up; both
    ''' are scaled by SCL and added to the origin Xo, Yo. For example, with Left 0, Top 10, SCL 5
    ''' and origin (20, 20), a node at (2, 4) maps to (30, 50).
    ''' </summary>
    Sub DrawDimension(ByRef g As Graphics, P1 As sNodeCl, P2 As sNodeCl, TickSize As Integer, MyOffset As Integer, MyText As String, MyColor As Color, ByRef MyFont As Drawing.Font, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef MyG As MODprojectInfo.ProjectInformation)
        DrawDimension(g, Xo + (P1.x - MyG.Left) * SCL, Yo + (MyG.Top - P1.y) * SCL, Xo + (P2.x - MyG.Left) * SCL, Yo + (MyG.Top - P2.y) * SCL, TickSize, MyOffset, MyText, MyColor, MyFont)
    End Sub

    ''' <summary>
    ''' Draws a dimension in pixel space. The line runs parallel to the segment from (x1, y1) to
    ''' (x2, y2), pushed sideways by MyOffset. Each end gets a cross tick and two slanted strokes,
    ''' and MyText is placed beside the middle of the line. Each tick part reaches half of TickSize
    ''' from the line. Any exception, whether from FindAnglefromX or from text layout, is swallowed,
    ''' and the pen is still disposed.
    ''' </summary>
    Sub DrawDimension(ByRef g As Graphics, x1 As Double, y1 As Double, x2 As Double, y2 As Double, TickSize As Integer, MyOffset As Integer, MyText As String, MyColor As Color, ByRef MyFont As Drawing.Font)

        'set these now - depending on direction something will be added or subtracted
        'Tick in pixels
        ' Set up pens
        Dim MyPen2 As New Pen(Color.Black)
        MyPen2.Width = 1 'default
        MyPen2.Color = MyColor
        MyPen2.DashStyle = Drawing2D.DashStyle.Solid

        'Main Line
        Dim xa As Double
        Dim ya As Double
        Dim xb As Double
        Dim yb As Double

        Dim xbol As Double
        Dim ybol As Double
        Dim xTick1 As Double
        Dim yTick1 As Double
        Dim xTick2 As Double
        Dim yTick2 As Double
        Dim xTick2End As Double
        Dim yTick2End As Double
        Dim MyTick As Double
        Dim THETA1 As Double
        Dim xLeftTick As Double
        Dim yLeftTick As Double
        Dim xRightTick As Double
        Dim yRightTick As Double
        Dim xTickbottomL As Double
        Dim yTickbottomL As Double
        Dim xTickbottomR As Double
        Dim yTickbottomR As Double

        Dim p1p As New Point
        Dim p2p As New Point
        Dim pLefttop As New Point
        Dim pRightTop As New Point
        Dim pLeftbottom As New Point
        Dim pRightBottom As New Point

        'endvalues
        Dim BSX As Double
        Dim BSY As Double
        Dim BSLX As Double
        Dim BSLY As Double
        Dim BSRX As Double
        Dim BSRY As Double

        Try
            ' MyTick is half the tick size. THETA1 serves below as the direction of the measured
            ' line, and adding π/2 (1.5707963267948966) to it gives the perpendicular along which
            ' the offset and the ticks are laid.
            MyTick = TickSize / 2
            THETA1 = FindAnglefromX(x2, y2, x1, y1)

            'find xa, ya, xb, yb - offset from x1, x2, y1, y2
            'find xa1, ya1 etc - ticks at end
            'find textposition

            xa = x1 + (MyOffset) * Math.Cos(1.5707963267948966 + THETA1)
            ya = y1 + (MyOffset) * Math.Sin(1.5707963267948966 + THETA1)

            xb = x2 + (MyOffset) * Math.Cos(1.5707963267948966 + THETA1)
            yb = y2 + (MyOffset) * Math.Sin(1.5707963267948966 + THETA1)

            ' At the first end, xTick1 and xLeftTick lie half a tick on either side of the end,
            ' along the perpendicular. xbol and xTickbottomL are those two points moved half a
            ' tick further along THETA1, and they are the outer ends of the slanted strokes.
            xTick1 = xa + (MyTick) * Math.Cos(1.5707963267948966 + THETA1)
            yTick1 = ya + (MyTick) * Math.Sin(1.5707963267948966 + THETA1)
            xbol = xTick1 + (MyTick) * Math.Cos(THETA1)
            ybol = yTick1 + (MyTick) * Math.Sin(THETA1)

            xLeftTick = xa - (MyTick) * Math.Cos(1.5707963267948966 + THETA1)
            yLeftTick = ya - (MyTick) * Math.Sin(1.5707963267948966 + THETA1)
            xTickbottomL = xLeftTick + (MyTick) * Math.Cos(THETA1)
            yTickbottomL = yLeftTick + (MyTick) * Math.Sin(THETA1)

            ' The second end mirrors the first, except that its slanted-stroke points move half a
            ' tick against THETA1 rather than along it. The strokes at the two ends therefore lean
            ' in opposite directions.
            xTick2 = xb + (MyTick) * Math.Cos(1.5707963267948966 + THETA1)
            yTick2 = yb + (MyTick) * Math.Sin(1.5707963267948966 + THETA1)
            xRightTick = xb - (MyTick) * Math.Cos(1.5707963267948966 + THETA1)
            yRightTick = yb - (MyTick) * Math.Sin(1.5707963267948966 + THETA1)
            xTick2End = xTick2 - (MyTick) * Math.Cos(THETA1)
            yTick2End = yTick2 - (MyTick) * Math.Sin(THETA1)
            xTickbottomR = xRightTick - (MyTick) * Math.Cos(THETA1)
            yTickbottomR = yRightTick - (MyTick) * Math.Sin(THETA1)

            ' GDI+ draws these lines between integer Points, so every coordinate is rounded with
            ' CInt. Each end is drawn as lines fanning out from its offset end point.
            p1p.X = CInt(xa)
            p1p.Y = CInt(ya)
            p2p.X = CInt(xb)
            p2p.Y = CInt(yb)
            pLefttop.X = CInt(xTick1)
            pLefttop.Y = CInt(yTick1)
            pRightTop.X = CInt(xbol)
            pRightTop.Y = CInt(ybol)
            pLeftbottom.X = CInt(xLeftTick)
            pLeftbottom.Y = CInt(yLeftTick)
            pRightBottom.X = CInt(xTickbottomL)
            pRightBottom.Y = CInt(yTickbottomL)

            g.DrawLine(MyPen2, p1p, p2p)
            g.DrawLine(MyPen2, p1p, pLefttop)
            g.DrawLine(MyPen2, p1p, pLeftbottom)
            g.DrawLine(MyPen2, p1p, pRightTop)
            g.DrawLine(MyPen2, p1p, pRightBottom)

            ' The same Point variables are reused for the second end. Only four strokes are drawn
            ' there, since the main line already reaches it.
            p1p.X = CInt(xb)
            p1p.Y = CInt(yb)
            p2p.X = CInt(xTick2)
            p2p.Y = CInt(yTick2)
            pLefttop.X = CInt(xRightTick)
            pLefttop.Y = CInt(yRightTick)
            pRightTop.X = CInt(xTick2End)
            pRightTop.Y = CInt(yTick2End)
            pLeftbottom.X = CInt(xTickbottomR)
            pLeftbottom.Y = CInt(yTickbottomR)

            g.DrawLine(MyPen2, p1p, p2p)
            g.DrawLine(MyPen2, p1p, pLefttop)
            g.DrawLine(MyPen2, p1p, pRightTop)
            g.DrawLine(MyPen2, p1p, pLeftbottom)


            Dim LetterSz As Integer = MyFont.Size
            Dim TextWidth As Double
            Dim TextHeight As Double

            Dim AngletoX As Double
            Dim AngletoY As Double ' defines orientation of leader

            Dim xbl As Double
            Dim ybl As Double

            Dim ptbl As New PointF
            Dim ptbr As New PointF

            Dim ptDx As Double
            Dim ptDy As Double

            ' TextWidth first holds half the measured width; only the vertical case below replaces
            ' it with the full width. The label is anchored on ptDx, ptDy, the midpoint of the
            ' offset line.
            TextWidth = g.MeasureString(MyText, MyFont).Width * 0.5

            TextHeight = g.MeasureString(MyText, MyFont).Height


            'Changes based on slope seperately
            ptDx = (xa + xb) / 2
            ptDy = (ya + yb) / 2

            Dim xTick3 As Double
            Dim yTick4 As Double


            ' For a vertical dimension with MyOffset zero or positive, the label's right edge sits
            ' half a tick left of the line. Otherwise its left edge sits half a tick right of the
            ' line. In both cases the label is centred vertically on the midpoint.
            If x1 = x2 And Not y1 = y2 Then

                TextWidth = g.MeasureString(MyText, MyFont).Width

                'should be right of new bottom ticks

                If MyOffset >= 0 Then
                    xbl = ptDx - TextWidth - (TickSize / 2.0)
                    ybl = ptDy - TextHeight / 2.0

                    xTick3 = ptDx - (TickSize / 2.0)
                    yTick4 = ptDy + TextHeight / 2.0

                Else
                    xbl = ptDx + (TickSize / 2.0)
                    ybl = ptDy - TextHeight / 2.0

                    xTick3 = ptDx + (TickSize / 2.0) + TextWidth
                    yTick4 = ptDy + TextHeight / 2.0
                End If


            ElseIf Not x2 = x1 And Not y1 = y2 Then

                AngletoX = (y2 - y1) / (x2 - x1)

                If AngletoX > 0 Then

                    If xa > x1 Then 'Arrow is above

                        xbl = ptDx + (TickSize / 2.0)
                        ybl = ptDy - (TickSize / 2.0) - TextHeight
                        xTick3 = xbl + TextWidth
                        yTick4 = ybl + TextHeight

                    ElseIf xa < x1 Then

                        xbl = ptDx - (TickSize / 2.0) - TextWidth 'Does not adjust for pointy part at far end
                        ybl = ptDy + (TickSize / 2.0)
                        xTick3 = xbl + TextWidth
                        yTick4 = ybl + TextHeight

                    End If


                ElseIf AngletoX < 0 Then

                    If xa > x1 Then 'Arrow is above

                        xbl = ptDx + (TickSize / 2.0)

                        ybl = ptDy + (TickSize / 2.0)
                        xTick3 = xbl + TextWidth
                        yTick4 = ybl + TextHeight

                    ElseIf xa < x1 Then

                        xbl = ptDx - TickSize - TextWidth 'Does not adjust for pointy part at far end
                        ybl = ptDy - (TickSize / 2.0) - TextHeight
                        xTick3 = xbl + TextWidth
                        yTick4 = ybl + TextHeight

                    End If

                End If


            End If

            ' The horizontal case is tested on its own, so it also handles two coincident points.
            ' The label goes one full tick below the line when MyOffset is zero or positive, and
            ' one tick above it otherwise. It starts a quarter of the text width left of the
            ' midpoint, because TextWidth holds half the width here.
            If y1 = y2 Then 'horizontal
                If MyOffset >= 0 Then
                    xbl = ptDx - TextWidth / 2.0
                    ybl = ptDy + TickSize

                    xTick3 = xbl + TextWidth
                    yTick4 = ybl + TextHeight
                Else
                    xbl = ptDx - TextWidth / 2.0
                    ybl = ptDy - TickSize - TextHeight

                    xTick3 = xbl + TextWidth
                    yTick4 = ybl + TextHeight
                End If

            End If

            ptbl.X = CSng(xbl)
            ptbl.Y = CSng(ybl)

            ptbr.X = CSng(xTick3)
            ptbr.Y = CSng(yTick4)
            ' A gradient between two equal colours paints the text in MyColor; its end points are
            ' the label corners computed above.
            Dim MyDimensionBrush As New Drawing2D.LinearGradientBrush(ptbl, ptbr, MyColor, MyColor)

            g.DrawString(MyText, MyFont, MyDimensionBrush, New RectangleF(CSng(xbl), CSng(ybl), xTick3, yTick4))
            MyDimensionBrush.Dispose()
            MyPen2.Width = 1
            MyPen2.Color = Color.Black

        Catch ex As Exception

        End Try
        ' The pen is disposed after the Try, so it is released even when drawing fails.
        MyPen2.Dispose()


    End Sub

    ''' <summary>
    ''' Draws an arrow whose tip sits MyOffset back from (x1, y1), against direction THETA1 applied
    ''' in pixel coordinates. The shaft runs MyLength further back, and MyText is written at its
    ''' free end. The head strokes angle back from the tip, so the arrow points along THETA1. Any
    ''' exception is swallowed.
    ''' </summary>
    Sub DrawLeader(ByRef g As Graphics, x1 As Double, y1 As Double, MyLength As Double, THETA1 As Double, MyTick As Double, MyOffset As Double, MyText As String, MyPen As Pen, ByRef MyFont As Drawing.Font)

        'Main Line
        Dim xa As Double
        Dim ya As Double
        Dim xb As Double
        Dim yb As Double

        Dim xbol As Double
        Dim ybol As Double
        Dim xTick1 As Double
        Dim yTick1 As Double
        Dim xTick2 As Double
        Dim yTick2 As Double


        Dim xLeftTick As Double
        Dim yLeftTick As Double
        Dim xRightTick As Double
        Dim yRightTick As Double
        Dim xTickbottomL As Double
        Dim yTickbottomL As Double
        Dim xTickbottomR As Double
        Dim yTickbottomR As Double

        Dim p1p As New Point
        Dim p2p As New Point
        Dim pLefttop As New Point
        Dim pRightTop As New Point
        Dim pLeftbottom As New Point
        Dim pRightBottom As New Point

        Dim MyRecta As New PointF
        Dim MyRectb As New PointF
        Dim xTick3 As Double
        Dim yTick4 As Double
        Dim MyTick2 As Double

        ' MyTick2, half the tick, is how far each head stroke reaches sideways and how far it
        ' reaches back.
        MyTick2 = MyTick / 2.0

        'endvalues
        Dim BSX As Double
        Dim BSY As Double
        Dim BSLX As Double
        Dim BSLY As Double
        Dim BSRX As Double
        Dim BSRY As Double

        Try
            'offset from x1, y1
            xa = x1 - MyOffset * Math.Cos(THETA1)
            ya = y1 - MyOffset * Math.Sin(THETA1)

            ' cos(π/2 - θ) and sin(π/2 - θ) equal sin θ and cos θ, so these points lie half a tick
            ' on either side of the tip, across the shaft. Moving them half a tick back along
            ' THETA1 gives the ends of the two head strokes. For example, θ 0, tip (95, 50) and
            ' MyTick 8 give stroke ends (91, 46) and (91, 54).
            xLeftTick = xa + (MyTick2) * Math.Cos(1.5707963267948966 - THETA1)
            yLeftTick = ya - (MyTick2) * Math.Sin(1.5707963267948966 - THETA1)
            xTickbottomL = xa - (MyTick2) * Math.Cos(1.5707963267948966 - THETA1)
            yTickbottomL = ya + (MyTick2) * Math.Sin(1.5707963267948966 - THETA1)

            xRightTick = xLeftTick - (MyTick2) * Math.Cos(THETA1)
            yRightTick = yLeftTick - (MyTick2) * Math.Sin(THETA1)
            xTickbottomR = xTickbottomL - (MyTick2) * Math.Cos(THETA1)
            yTickbottomR = yTickbottomL - (MyTick2) * Math.Sin(THETA1)


            'calc x2, y2
            xb = xa - (MyLength) * Math.Cos(THETA1)
            yb = ya - (MyLength) * Math.Sin(THETA1)


            p1p.X = CInt(xa)
            p1p.Y = CInt(ya)

            pLefttop.X = CInt(xLeftTick)
            pLefttop.Y = CInt(yLeftTick)
            pLeftbottom.X = CInt(xTickbottomL)
            pLeftbottom.Y = CInt(yTickbottomL)

            pRightTop.X = CInt(xRightTick)
            pRightTop.Y = CInt(yRightTick)
            pRightBottom.X = CInt(xTickbottomR)
            pRightBottom.Y = CInt(yTickbottomR)

            p2p.X = CInt(xb)
            p2p.Y = CInt(yb)

            ' Only the two slanted head strokes and the shaft are drawn.
            g.DrawLine(MyPen, p1p, pRightTop)
            g.DrawLine(MyPen, p1p, pRightBottom)
            g.DrawLine(MyPen, p1p, p2p)


            Dim TextWidth As Double
            Dim TextHeight As Double

            Dim AngletoX As Double
            Dim AngletoY As Double ' defines orientation of leader

            Dim xbl As Double
            Dim ybl As Double

            Dim xtr As Double
            Dim ytr As Double
            ' TextWidth holds half the measured width, so TextWidth * 2 below is the full width
            ' and TextWidth / 2 is a quarter of it.
            TextWidth = g.MeasureString(MyText, MyFont).Width * 0.5
            TextHeight = g.MeasureString(MyText, MyFont).Height

            'Changes based on slope seperately
            If Not xa = xb Then

                AngletoX = (ya - yb) / (xa - xb)

                If AngletoX < 1 And AngletoX > -1 Then
                    If xa > xb Then ' leader to right to move leftwards

                        xbl = xb - MyTick / 2 - TextWidth * 2
                        ybl = yb - TextHeight / 2
                        xtr = xb + TextWidth
                        ytr = yb + TextHeight * 2

                    Else

                        xbl = xb + MyTick / 2
                        ybl = yb - TextHeight / 2
                        xtr = xb + TextWidth
                        ytr = yb + TextHeight * 2

                    End If

                End If

                ' Steeper shafts put the label above the free end, with its left edge a quarter of
                ' the text width to the left of it.
                If Math.Abs(AngletoX) >= 1 Then

                    If ya >= yb Then

                        'left
                        xbl = xb - TextWidth / 2
                        ybl = yb - MyTick2 - TextHeight
                        xtr = xbl + TextWidth
                        ytr = yTick4 + TextHeight * 2

                    Else

                        xbl = xb - TextWidth / 2
                        ybl = yb - MyTick2 - TextHeight
                        xtr = xbl + TextWidth 'includes TextWidth/2 on right side but out at end leaving room to right
                        ytr = yTick4 + TextHeight * 2

                    End If

                End If

            End If

            ' When the two ends agree in x to two decimals, this block overrides the placement
            ' above. The label goes above the free end when that end is higher on screen than the
            ' tip or level with it, and half a tick below it otherwise. An exactly vertical shaft
            ' skips the slope block, where no slope can be formed, and is placed only here.
            If Math.Round(xa, 2) = Math.Round(xb, 2) Then

                If ya >= yb Then

                    'left
                    xbl = xb - TextWidth / 2
                    ybl = yb - MyTick2 - TextHeight
                    xtr = xbl + TextWidth 'includes TextWidth/2 on right side but out at end leaving room to right
                    ytr = yTick4 + TextHeight * 2


                Else

                    xbl = xb - TextWidth / 2
                    ybl = yb + MyTick2
                    xtr = xbl + TextWidth 'includes TextWidth/2 on right side but out at end leaving room to right
                    ytr = yTick4 + TextHeight * 2
                End If

            End If


            MyRecta.X = CSng(xbl)
            MyRecta.Y = CSng(ybl)
            MyRectb.X = CSng(xtr)
            MyRectb.Y = CSng(ytr)
            ' Both gradient colours are the same, so the text is painted in the pen's colour.
            Dim MyDimensionBrush As New Drawing2D.LinearGradientBrush(MyRecta, MyRectb, MyPen.Color, MyPen.Color)

            g.DrawString(MyText, MyFont, MyDimensionBrush, New RectangleF(CSng(xbl), CSng(ybl), CSng(xtr), CSng(ytr)))
            MyDimensionBrush.Dispose()


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Draws the same leader as the previous overload, with one addition. When TurnToPositiveB is
    ''' set and MyLength is negative, the length becomes positive and THETA1 is turned by π. The
    ''' MyOffset gap is then taken on the other side of (x1, y1), and the head strokes fall on the
    ''' shaft's side instead of beyond the tip. Only shafts with a slope within ±0.1 get the
    ''' beside-the-end label.
    ''' </summary>
    Sub DrawLeader(ByRef g As Graphics, x1 As Double, y1 As Double, MyLength As Double, THETA1 As Double, MyTick As Double, MyOffset As Double, MyText As String, MyPen As Pen, ByRef MyFont As Drawing.Font, ByRef TurnToPositiveB As Boolean)

        'Main Line
        Dim xa As Double
        Dim ya As Double
        Dim xb As Double
        Dim yb As Double

        Dim xbol As Double
        Dim ybol As Double
        Dim xTick1 As Double
        Dim yTick1 As Double
        Dim xTick2 As Double
        Dim yTick2 As Double


        Dim xLeftTick As Double
        Dim yLeftTick As Double
        Dim xRightTick As Double
        Dim yRightTick As Double
        Dim xTickbottomL As Double
        Dim yTickbottomL As Double
        Dim xTickbottomR As Double
        Dim yTickbottomR As Double

        Dim p1p As New Point
        Dim p2p As New Point
        Dim pLefttop As New Point
        Dim pRightTop As New Point
        Dim pLeftbottom As New Point
        Dim pRightBottom As New Point

        Dim MyRecta As New PointF
        Dim MyRectb As New PointF
        Dim xTick3 As Double
        Dim yTick4 As Double
        Dim MyTick2 As Double

        MyTick2 = MyTick / 2.0

        ' MyLength and THETA1 are passed by value, so the turn affects only this call;
        ' TurnToPositiveB is read but never written.
        If TurnToPositiveB AndAlso MyLength < 0 Then
            MyLength = Math.Abs(MyLength)
            THETA1 += Math.PI
        End If

        'endvalues
        Dim BSX As Double
        Dim BSY As Double
        Dim BSLX As Double
        Dim BSLY As Double
        Dim BSRX As Double
        Dim BSRY As Double

        Try
            'offset from x1, y1
            xa = x1 - MyOffset * Math.Cos(THETA1)
            ya = y1 - MyOffset * Math.Sin(THETA1)

            xLeftTick = xa + (MyTick2) * Math.Cos(1.5707963267948966 - THETA1)
            yLeftTick = ya - (MyTick2) * Math.Sin(1.5707963267948966 - THETA1)
            xTickbottomL = xa - (MyTick2) * Math.Cos(1.5707963267948966 - THETA1)
            yTickbottomL = ya + (MyTick2) * Math.Sin(1.5707963267948966 - THETA1)

            xRightTick = xLeftTick - (MyTick2) * Math.Cos(THETA1)
            yRightTick = yLeftTick - (MyTick2) * Math.Sin(THETA1)
            xTickbottomR = xTickbottomL - (MyTick2) * Math.Cos(THETA1)
            yTickbottomR = yTickbottomL - (MyTick2) * Math.Sin(THETA1)


            'calc x2, y2
            xb = xa - (MyLength) * Math.Cos(THETA1)
            yb = ya - (MyLength) * Math.Sin(THETA1)


            p1p.X = CInt(xa)
            p1p.Y = CInt(ya)

            pLefttop.X = CInt(xLeftTick)
            pLefttop.Y = CInt(yLeftTick)
            pLeftbottom.X = CInt(xTickbottomL)
            pLeftbottom.Y = CInt(yTickbottomL)

            pRightTop.X = CInt(xRightTick)
            pRightTop.Y = CInt(yRightTick)
            pRightBottom.X = CInt(xTickbottomR)
            pRightBottom.Y = CInt(yTickbottomR)

            p2p.X = CInt(xb)
            p2p.Y = CInt(yb)

            g.DrawLine(MyPen, p1p, pRightTop)
            g.DrawLine(MyPen, p1p, pRightBottom)
            g.DrawLine(MyPen, p1p, p2p)


            Dim TextWidth As Double
            Dim TextHeight As Double

            Dim AngletoX As Double
            Dim AngletoY As Double ' defines orientation of leader

            Dim xbl As Double
            Dim ybl As Double

            Dim xtr As Double
            Dim ytr As Double
            TextWidth = g.MeasureString(MyText, MyFont).Width * 0.5
            TextHeight = g.MeasureString(MyText, MyFont).Height

            'Changes based on slope seperately
            If Not xa = xb Then

                AngletoX = (ya - yb) / (xa - xb)

                ' Here a slope within ±0.1 puts the label beside the free end, one full tick to
                ' the right when the tip is to its left. Anything steeper goes above the free end.
                ' A slope of 0.5, for example, is labelled beside the end by the other overload
                ' but above it here.
                If AngletoX < 0.1 And AngletoX > -0.1 Then
                    If xa > xb Then ' leader to right to move leftwards

                        xbl = xb - MyTick / 2 - TextWidth * 2
                        ybl = yb - TextHeight / 2
                        xtr = xb + TextWidth
                        ytr = yb + TextHeight * 2

                    Else

                        xbl = xb + MyTick
                        ybl = yb - TextHeight / 2
                        xtr = xb + TextWidth
                        ytr = yb + TextHeight * 2

                    End If

                End If

                If Math.Abs(AngletoX) >= 0.1 Then

                    If ya >= yb Then

                        'left
                        xbl = xb - TextWidth / 2
                        ybl = yb - MyTick2 - TextHeight
                        xtr = xbl + TextWidth
                        ytr = yTick4 + TextHeight * 2

                    Else

                        xbl = xb - TextWidth / 2
                        ybl = yb - MyTick2 - TextHeight
                        xtr = xbl + TextWidth 'includes TextWidth/2 on right side but out at end leaving room to right
                        ytr = yTick4 + TextHeight * 2

                    End If

                End If

            End If

            ' As in the other overload, a shaft that is vertical to two decimals gets its label
            ' above or below the free end.
            If Math.Round(xa, 2) = Math.Round(xb, 2) Then

                If ya >= yb Then

                    'left
                    xbl = xb - TextWidth / 2
                    ybl = yb - MyTick2 - TextHeight
                    xtr = xbl + TextWidth 'includes TextWidth/2 on right side but out at end leaving room to right
                    ytr = yTick4 + TextHeight * 2


                Else

                    xbl = xb - TextWidth / 2
                    ybl = yb + MyTick2
                    xtr = xbl + TextWidth 'includes TextWidth/2 on right side but out at end leaving room to right
                    ytr = yTick4 + TextHeight * 2
                End If

            End If


            MyRecta.X = CSng(xbl)
            MyRecta.Y = CSng(ybl)
            MyRectb.X = CSng(xtr)
            MyRectb.Y = CSng(ytr)
            Dim MyDimensionBrush As New Drawing2D.LinearGradientBrush(MyRecta, MyRectb, MyPen.Color, MyPen.Color)


            g.DrawString(MyText, MyFont, MyDimensionBrush, New RectangleF(CSng(xbl), CSng(ybl), CSng(xtr), CSng(ytr)))


        Catch ex As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Draws an outward arrow from the centre point (xC, yC). Its tail b lies MyOffset from the
    ''' centre along THETA1, and its tip a lies MyLength further on. y is subtracted, so THETA1
    ''' counts anticlockwise on screen. Each stroke is both drawn on g and added to GRP, which
    ''' belongs to the caller.
    ''' </summary>
    Sub DrawLeaderFrom_AddToPath(ByRef g As Graphics, xC As Double, yC As Double, MyLength As Double, THETA1 As Double, MyTick As Double, MyOffset As Double, MyText As String, MyPen As Pen, ByRef MyFont As Drawing.Font, ByRef BackExtend As Double, ByRef GRP As Drawing2D.GraphicsPath)

        'enter x and y that you want to start
        'length should be positive

        'Main Line
        Dim xa As Double
        Dim ya As Double
        Dim xb As Double
        Dim yb As Double


        Dim xbol As Double
        Dim ybol As Double
        Dim xTick1 As Double
        Dim yTick1 As Double
        Dim xTick2 As Double
        Dim yTick2 As Double


        Dim xLeftTick As Double
        Dim yLeftTick As Double
        Dim xRightTick As Double
        Dim yRightTick As Double
        Dim xTickbottomL As Double
        Dim yTickbottomL As Double
        Dim xTickbottomR As Double
        Dim yTickbottomR As Double

        Dim p1p As New Point
        Dim p2p As New Point
        Dim pLefttop As New Point
        Dim pRightTop As New Point
        Dim pLeftbottom As New Point
        Dim pRightBottom As New Point

        Dim MyRecta As New PointF
        Dim MyRectb As New PointF
        Dim xTick3 As Double
        Dim yTick4 As Double
        Dim MyTick2 As Double
        Dim BackPoint As Point
        MyTick2 = MyTick / 2.0

        'endvalues
        Dim BSX As Double
        Dim BSY As Double
        Dim BSLX As Double
        Dim BSLY As Double
        Dim BSRX As Double
        Dim BSRY As Double

        Try
            'offset from xc, yc
            xb = xC + MyOffset * Math.Cos(THETA1)
            yb = yC - MyOffset * Math.Sin(THETA1)

            xa = xb + MyLength * Math.Cos(THETA1)
            ya = yb - MyLength * Math.Sin(THETA1)

            ' π/2 + π/4 is 135 degrees, so the head strokes leave the tip at ±135 degrees from
            ' THETA1, angling back toward the shaft, each half of MyTick long. With MyTick 10 in
            ' the example they end near (131.5, 96.5) and (131.5, 103.5), which round to (131, 96)
            ' and (131, 104).
            xLeftTick = xa + MyTick2 * Math.Cos(THETA1 + 1.5707963267948966 + 0.7853981633974483)
            yLeftTick = ya - MyTick2 * Math.Sin(THETA1 + 1.5707963267948966 + 0.7853981633974483)
            xTickbottomL = xa + MyTick2 * Math.Cos(THETA1 - 1.5707963267948966 - 0.7853981633974483)
            yTickbottomL = ya - MyTick2 * Math.Sin(THETA1 - 1.5707963267948966 - 0.7853981633974483)

            p1p.X = CInt(xa)
            p1p.Y = CInt(ya)

            pLefttop.X = CInt(xLeftTick)
            pLefttop.Y = CInt(yLeftTick)
            pRightTop.X = CInt(xTickbottomL)
            pRightTop.Y = CInt(yTickbottomL)

            p2p.X = CInt(xb)
            p2p.Y = CInt(yb)

            g.DrawLine(MyPen, p1p, pLefttop)
            g.DrawLine(MyPen, p1p, pRightTop)
            g.DrawLine(MyPen, p1p, p2p)

            ' GraphicsPath.AddLine joins each new line to the end of the previous segment in the
            ' current figure. GRP therefore also holds connecting segments from each stroke's far
            ' end back to the tip, and from wherever the caller's open figure ended. These
            ' connectors go only into GRP and are not drawn on g.
            GRP.AddLine(p1p, pLefttop)
            GRP.AddLine(p1p, pRightTop)
            GRP.AddLine(p1p, p2p)

            ' A non-zero BackExtend continues the line from the tail back toward and past the
            ' centre: in the example, 20 pixels take it from (105, 100) to (85, 100). A negative
            ' value runs it back over the shaft toward the tip instead.
            If Not BackExtend = 0 Then

                BackPoint.X = CInt(xb - BackExtend * Math.Cos(THETA1))
                BackPoint.Y = CInt(yb + BackExtend * Math.Sin(THETA1))
                g.DrawLine(MyPen, p2p, BackPoint)
                GRP.AddLine(p2p, BackPoint)

            End If


            Dim TextWidth As Double
            Dim TextHeight As Double

            Dim AngletoX As Double
            Dim AngletoY As Double ' defines orientation of leader

            Dim xbl As Double
            Dim ybl As Double

            Dim xtr As Double
            Dim ytr As Double
            ' TextWidth holds half the measured width, as in DrawLeader.
            TextWidth = g.MeasureString(MyText, MyFont).Width * 0.5
            TextHeight = g.MeasureString(MyText, MyFont).Height

            ' The label logic below matches DrawLeader's and reads xa, ya and xb, yb as SwapValues
            ' leaves them.
            SwapValues(xa, xb)
            SwapValues(ya, yb)


            'Changes based on slope seperately
            If Not xa = xb Then

                AngletoX = (ya - yb) / (xa - xb)

                ' Slopes between -1 and 1 place the label beside the end held in xb, yb, centred
                ' on it vertically. Steeper slopes put the label above that end, with its left
                ' edge a quarter of the text width to the left.
                If AngletoX < 1 And AngletoX > -1 Then
                    If xa > xb Then ' leader to right to move leftwards

                        xbl = xb - MyTick2 - TextWidth * 2
                        ybl = yb - TextHeight / 2
                        xtr = xb + TextWidth
                        ytr = yb + TextHeight * 2

                    Else

                        xbl = xb + MyTick2
                        ybl = yb - TextHeight / 2
                        xtr = xb + TextWidth
                        ytr = yb + TextHeight * 2

                    End If

                End If

                If Math.Abs(AngletoX) >= 1.0 Then

                    If ya >= yb Then

                        'left
                        xbl = xb - TextWidth / 2
                        ybl = yb - MyTick2 - TextHeight
                        xtr = xbl + TextWidth
                        ytr = yTickbottomR + TextHeight * 2

                    Else

                        xbl = xb - TextWidth / 2
                        ybl = yb - MyTick2 - TextHeight
                        xtr = xbl + TextWidth 'includes TextWidth/2 on right side but out at end leaving room to right
                        ytr = yTickbottomR + TextHeight * 2

                    End If

                End If

            End If

            ' When the ends agree in x to two decimals, the label goes above or below the end held
            ' in xb, yb, depending on which end is higher on screen, as in DrawLeader.
            If Math.Round(xa, 2) = Math.Round(xb, 2) Then

                If ya >= yb Then

                    'left
                    xbl = xb - TextWidth / 2
                    ybl = yb - MyTick2 - TextHeight
                    xtr = xbl + TextWidth 'includes TextWidth/2 on right side but out at end leaving room to right
                    ytr = yTickbottomR + TextHeight * 2


                Else

                    xbl = xb - TextWidth / 2
                    ybl = yb + MyTick2
                    xtr = xbl + TextWidth 'includes TextWidth/2 on right side but out at end leaving room to right
                    ytr = yTickbottomR + TextHeight * 2
                End If

            End If


            MyRecta.X = CSng(xbl)
            MyRecta.Y = CSng(ybl)
            MyRectb.X = CSng(xtr)
            MyRectb.Y = CSng(ytr)
            Dim MyDimensionBrush As New Drawing2D.LinearGradientBrush(MyRecta, MyRectb, MyPen.Color, MyPen.Color)

            g.DrawString(MyText, MyFont, MyDimensionBrush, New RectangleF(CSng(xbl), CSng(ybl), CSng(xtr), CSng(ytr)))


        Catch ex As Exception

        End Try


    End Sub

End Module
