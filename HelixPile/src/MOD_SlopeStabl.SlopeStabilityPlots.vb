' Draws slope-stability results with GDI+ onto a caller's Graphics: a colour-banded map of the
' FSrot values over a grid of SlopePoints, the grid nodes with their values, the slices of one
' SlopeSurface with scaled force leaders, and a single point's value. Draw_SlopePointsFSShades
' chooses the band levels and colours, then hands each grid cell's corner polygon to
' Draw_GridShadeFS once per band; that routine cuts the polygon down to the part lying inside the
' band and fills it. Each routine maps model to pixel coordinates the same way: x = Xo + (x -
' xg0)·dxg·ScaleX and y = Yo + (Ymax - y)·ScaleY, so larger model Y appears higher on screen.
' Draw_SlipSlices uses Xmin directly and does not apply ReverseX. The routines share no state; the
' only value taken from outside them is MyFontSmall, in Draw_SlipSlices.
Imports DeepExCloud
Imports DeepEx2
Imports OpenTK.Graphics.OpenGL
Imports HelixPile.FootingType
Imports Word = Microsoft.Office.Interop.Word
Partial Module MOD_SlopeStabl
#Region "Slope Stability Plots"
    ''' <summary>
    ''' Shades the grid Pw by FSrot. It first fixes a band width and range, then walks every cell
    ''' between neighbouring nodes. It only reads FSrot where FSrotExists is set.
    ''' </summary>
    Sub Draw_SlopePointsFSShades(ByRef g As System.Drawing.Graphics, ByRef myW As WallInstance, ByRef Pw(,) As SlopePoint, ByRef MyG As GraphSetting, MyI As ProjectInformation, Xo As Integer, Yo As Integer, ByRef DS As DesignSection)

        '------preliminary calcs
        Dim Ly As Single = 0
        Dim nx As Integer, ny As Integer
        Dim ix As Integer, iy As Integer
        Dim IV1 As Double, IV2 As Double
        ' nx and ny are upper bounds, so the grid has nx+1 by ny+1 nodes.
        nx = Pw.GetUpperBound(0)
        ny = Pw.GetUpperBound(1)
        Dim dI As Double = 0.1
        Dim ndI As Double = 10
        Ly = myW.L / myW.Nd
        Dim UOUT As UnitSystemEnum = DS.MyInfo.UnitSystem
        Dim PR_Max As Double = -10000000000.0
        Dim PR_Min As Double = 10000000000.0
        ' Finds the smallest and largest existing FSrot over every node; these set the band range.
        For ix = 0 To nx
            For iy = 0 To ny
                If (Pw(ix, iy).FSrotExists = True) Then
                    If (Pw(ix, iy).FSrot > PR_Max) Then
                        PR_Max = Pw(ix, iy).FSrot
                    End If
                    If (Pw(ix, iy).FSrot < PR_Min) Then
                        PR_Min = Pw(ix, iy).FSrot
                    End If
                End If
            Next
        Next
        ' The band width is 0.1 unless the spread is small; a spread of 0.3 gives 0.3/6 = 0.05.
        dI = System.Math.Min(dI, (PR_Max - PR_Min) / 6)
        ' Snaps the range outward to whole bands plus one spare band each side. For min 1.25, max
        ' 1.95 and dI 0.1: Int(12.5)·0.1 - 0.1 = 1.1 and Int(19.5)·0.1 + 0.1 = 2.0.
        PR_Min = Int(PR_Min / dI) * dI - dI
        PR_Max = Int(PR_Max / dI) * dI + dI
        ' Widens the range so it always spans at least 1.0 to 1.5; in the example above it becomes
        ' 1.0 to 2.0.
        PR_Min = System.Math.Min(PR_Min, 1)
        PR_Max = System.Math.Max(PR_Max, 1.5)
        Dim it As Integer
        it = 0
        ' Counts the band steps from PR_Min to PR_Max. The count decides how many bands each cell
        ' is cut into.
        For itl = PR_Min To PR_Max Step dI
            it = it + 1
        Next
        ' With many bands, ndI shrinks to 255/(it+1), so the last band (i = it) gets colNum = 255
        ' and colour argument 0.
        If (ndI * it > 255) Then
            ndI = 255 / (it + 1)
        End If
        Dim ixf(3) As Integer, iyf(3) As Integer
        Dim ip As Integer = 5
        Dim xp() As Double, yp() As Double, Val() As Double
        Dim iz1 As Double, iz2 As Double, colNum As Double
        Dim cColor As Color

        Dim jmax As Integer
        Dim val1 As Double = 1
        Dim pwrmax As Double = 5
        Dim pwrmin As Double = 5
        Dim zmin1 As Double, zmax1 As Double
        For iy = 0 To ny - 1
            For ix = 0 To nx - 1
                If (Pw(ix, iy).FSrotExists) Then
                    pwrmin = System.Math.Min(pwrmin, Pw(ix, iy).FSrot)
                    val1 = System.Math.Max(val1, Pw(ix, iy).FSrot)
                End If
            Next
        Next
        '----set mima
        If (val1 < pwrmin) Then
            val1 = pwrmin + 1
        ElseIf (val1 = pwrmin) Then
            val1 = pwrmin + 1
        End If
        val1 = System.Math.Max(val1, 1.5)
        pwrmin = System.Math.Min(pwrmin, 1)
        ' Cells stop at nx-1 and ny-1 because each cell also reads the node at ix+1 and iy+1.
        For iy = 0 To ny - 1
            For ix = 0 To nx - 1
                jmax = -1
                ' Corners are listed in order around the cell, (ix,iy), (ix,iy+1), (ix+1,iy+1),
                ' (ix+1,iy), so consecutive entries are cell edges.
                ixf(0) = ix : iyf(0) = iy
                ixf(1) = ix : iyf(1) = iy + 1
                ixf(2) = ix + 1 : iyf(2) = iy + 1
                ixf(3) = ix + 1 : iyf(3) = iy
                For i = 0 To 3
                    If (Pw(ixf(i), iyf(i)).FSrotExists) Then
                        jmax = jmax + 1
                        ' The corner arrays are rebuilt per cell; jmax restarts at -1, so each
                        ' cell holds only its own existing corners.
                        ReDim Preserve xp(jmax), yp(jmax), Val(jmax)
                        xp(jmax) = Pw(ixf(i), iyf(i)).X
                        yp(jmax) = Pw(ixf(i), iyf(i)).Y
                        Val(jmax) = Pw(ixf(i), iyf(i)).FSrot
                    End If
                Next
                ' At least three existing corners are needed. A cell with one missing node is
                ' shaded as a triangle, and a cell with two or more missing is skipped.
                If (jmax >= 2) Then
                    ' Each band is clipped and filled separately. Band i covers PR_Min + i·dI to
                    ' PR_Min + (i+1)·dI, and its colour index rises by ndI per band.
                    For i = 0 To it
                        iz1 = PR_Min + i * dI
                        iz2 = iz1 + dI
                        colNum = ndI * (1 + i)
                        cColor = interpolatedColor(CInt(255 - colNum) / 255)
                        Draw_GridShadeFS(g, iz1, iz2, xp, yp, Val, Xo, Yo, MyG, cColor)
                    Next
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Fills the part of polygon (xp, yp) where the corner values Val lie between IV1 and IV2. It
    ''' walks each edge and keeps the pieces inside the band, so the kept points form the clipped
    ''' polygon in boundary order.
    ''' </summary>
    Sub Draw_GridShadeFS(ByRef g As Graphics, ByRef IV1 As Double, ByRef IV2 As Double, ByRef xp() As Double, ByRef yp() As Double, ByRef Val() As Double, Xo As Integer, yo As Integer, ByRef MyG As GraphSetting, ByRef MyColor As System.Drawing.Color)
        Dim izMin As Double, izMax As Double
        Dim n As Integer = xp.GetUpperBound(0)
        Dim x1 As Double, x2 As Double, y1 As Double, y2 As Double, z1 As Double, z2 As Double
        ' Each edge adds at most two points, so n+1 edges need at most 2n+2 slots.
        Dim xpL(n * 2 + 1) As Double, ypL(n * 2 + 1) As Double, valL(n * 2 + 1) As Double
        izMin = System.Math.Min(IV1, IV2)
        izMax = System.Math.Max(IV1, IV2)
        Dim i As Integer, j As Integer
        ' Inc is the index of the last stored point; -1 means none yet.
        Dim Inc As Integer = -1
        Dim zmin As Double = Val(0), zmax As Double = Val(1)
        Dim gPath As System.Drawing.Drawing2D.GraphicsPath
        Dim Hbrush As SolidBrush
        Dim mx As Double, my As Double
        Dim dxg As Integer
        Dim xg0 As Double
        Dim xGr0 As Integer, yGr0 As Integer, xGr1 As Integer, yGr1 As Integer
        ' Handles edges i to i+1; the closing edge from the last vertex back to vertex 0 is
        ' handled after the loop.
        For i = 0 To n - 1
            j = i + 1
            z1 = Val(i) : z2 = Val(j)
            ' Edges lying wholly below IV1 or wholly above IV2 add nothing.
            If z1 >= IV1 Or z2 >= IV1 Then
                If z1 <= IV2 Or z2 <= IV2 Then
                    ' Both ends are inside the band, so both vertices are kept unchanged.
                    If izMin <= z1 And z1 <= izMax And z2 >= izMin And z2 <= izMax Then
                        xpL(Inc + 1) = xp(i) : ypL(Inc + 1) = yp(i)
                        xpL(Inc + 2) = xp(j) : ypL(Inc + 2) = yp(j)
                        Inc = Inc + 2
                    ElseIf (z1 <= IV1 And z2 >= IV1 And z2 <= IV2) Then
                        Mod_Math.Find_InterValPoint(IV1, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 1), ypL(Inc + 1))
                        xpL(Inc + 2) = xp(j) : ypL(Inc + 2) = yp(j)
                        Inc = Inc + 2
                    ElseIf (z1 <= IV1 And z2 >= IV2) Then
                        Mod_Math.Find_InterValPoint(IV1, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 1), ypL(Inc + 1))
                        Mod_Math.Find_InterValPoint(IV2, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 2), ypL(Inc + 2))
                        Inc = Inc + 2
                    ElseIf z1 > IV2 And z2 <= IV1 Then
                        Mod_Math.Find_InterValPoint(IV2, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 1), ypL(Inc + 1))
                        Mod_Math.Find_InterValPoint(IV1, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 2), ypL(Inc + 2))
                        Inc = Inc + 2
                    ElseIf z1 >= IV1 And z1 <= IV2 And z2 < IV1 Then
                        xpL(Inc + 1) = xp(i) : ypL(Inc + 1) = yp(i)
                        Mod_Math.Find_InterValPoint(IV1, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 2), ypL(Inc + 2))
                        Inc = Inc + 2
                    ElseIf z1 >= IV1 And z1 <= IV2 And z2 > IV2 Then
                        xpL(Inc + 1) = xp(i) : ypL(Inc + 1) = yp(i)
                        Mod_Math.Find_InterValPoint(IV2, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 2), ypL(Inc + 2))
                        Inc = Inc + 2
                    ElseIf z1 > IV2 And z2 >= IV1 And z2 <= IV2 Then
                        Mod_Math.Find_InterValPoint(IV2, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 1), ypL(Inc + 1))
                        xpL(Inc + 2) = xp(j) : ypL(Inc + 2) = yp(j)
                        Inc = Inc + 2
                    End If

                End If
            End If
        Next
        ' The closing edge uses the same cases, but its outer tests are strict. An edge whose ends
        ' only touch IV1 or IV2 adds nothing here.
        i = n : j = 0
        z1 = Val(i) : z2 = Val(j)
        If z1 > IV1 Or z2 > IV1 Then
            If z1 < IV2 Or z2 < IV2 Then
                If izMin <= z1 And z1 <= izMax And z2 >= izMin And z2 <= izMax Then
                    xpL(Inc + 1) = xp(i) : ypL(Inc + 1) = yp(i)
                    xpL(Inc + 2) = xp(j) : ypL(Inc + 2) = yp(j)
                    Inc = Inc + 2
                ElseIf (z1 <= IV1 And z2 >= IV1 And z2 <= IV2) Then
                    Mod_Math.Find_InterValPoint(IV1, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 1), ypL(Inc + 1))
                    xpL(Inc + 2) = xp(j) : ypL(Inc + 2) = yp(j)
                    Inc = Inc + 2
                ElseIf (z1 <= IV1 And z2 >= IV2) Then
                    Mod_Math.Find_InterValPoint(IV1, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 1), ypL(Inc + 1))
                    Mod_Math.Find_InterValPoint(IV2, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 2), ypL(Inc + 2))
                    Inc = Inc + 2
                ElseIf z1 > IV2 And z2 <= IV1 Then
                    Mod_Math.Find_InterValPoint(IV2, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 1), ypL(Inc + 1))
                    Mod_Math.Find_InterValPoint(IV1, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 2), ypL(Inc + 2))
                    Inc = Inc + 2
                ElseIf z1 >= IV1 And z1 <= IV2 And z2 < IV1 Then
                    xpL(Inc + 1) = xp(i) : ypL(Inc + 1) = yp(i)
                    Mod_Math.Find_InterValPoint(IV1, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 2), ypL(Inc + 2))
                    Inc = Inc + 2
                ElseIf z1 >= IV1 And z1 <= IV2 And z2 > IV2 Then
                    xpL(Inc + 1) = xp(i) : ypL(Inc + 1) = yp(i)
                    Mod_Math.Find_InterValPoint(IV2, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 2), ypL(Inc + 2))
                    Inc = Inc + 2
                ElseIf z1 > IV2 And z2 >= IV1 And z2 <= IV2 Then
                    Mod_Math.Find_InterValPoint(IV2, xp(i), yp(i), Val(i), xp(j), yp(j), Val(j), xpL(Inc + 1), ypL(Inc + 1))
                    xpL(Inc + 2) = xp(j) : ypL(Inc + 2) = yp(j)
                    Inc = Inc + 2
                End If

            End If
        End If

        ' At least two points are needed to form a shape.
        If Inc <= 0 Then Exit Sub
        Dim MyPen As New System.Drawing.Pen(Color.Orange)
        MyPen.Width = 1
        mx = MyG.ScaleX
        my = MyG.ScaleY
        ' With ReverseX, x is measured from Xmax and negated, so the plot runs right to left.
        If (MyG.ReverseX = False) Then
            dxg = 1
            xg0 = MyG.Xmin
        Else
            dxg = -1
            xg0 = MyG.Xmax
        End If
        If (MyG.ReverseY) Then
        End If

        gPath = New System.Drawing.Drawing2D.GraphicsPath
        MyPen.Color = Color.Pink

        If Inc >= 1 Then
            ' The path joins the kept points in order, then closes from the last back to the
            ' first. The result is filled with the band colour.
            xGr0 = Xo + (xpL(0) - xg0) * dxg * mx
            yGr0 = yo + (MyG.Ymax - ypL(0)) * my
            For i = 1 To Inc
                xGr1 = Xo + (xpL(i) - xg0) * dxg * mx
                yGr1 = yo + (MyG.Ymax - ypL(i)) * my
                gPath.AddLine(xGr0, yGr0, xGr1, yGr1)
                xGr0 = xGr1 : yGr0 = yGr1
            Next
            xGr0 = Xo + (xpL(Inc) - xg0) * dxg * mx
            yGr0 = yo + (MyG.Ymax - ypL(Inc)) * my
            xGr1 = Xo + (xpL(0) - xg0) * dxg * mx
            yGr1 = yo + (MyG.Ymax - ypL(0)) * my
            gPath.AddLine(xGr0, yGr0, xGr1, yGr1)
            Hbrush = New SolidBrush(MyColor)
            g.FillPath(Hbrush, gPath)
        End If
    End Sub

    ''' <summary>
    ''' Marks every node of Pw and prints its FSrot. When the nodes are too close on screen, it
    ''' prints only the four corner values.
    ''' </summary>
    Sub Draw_SlopeFSGrid(ByRef g As System.Drawing.Graphics, ByRef Pw(,) As SlopePoint, ByRef MyG As GraphSetting, MyI As ProjectInformation, Xo As Integer, Yo As Integer)
        Dim ix As Integer, iy As Integer, xm As Integer, ym As Integer
        Dim MyPen As New System.Drawing.Pen(Color.OrangeRed)
        Dim MyText As New System.Drawing.SolidBrush(Color.Black)
        Dim sx As Double = MyG.ScaleX
        Dim sy As Double = MyG.ScaleY
        Dim dxg As Integer
        Dim xg0 As Double
        Dim xGr0 As Single, yGr0 As Single
        Dim myFont As Font = New Font("Arial", 6, FontStyle.Regular)
        If MyG.ReverseX = False Then
            dxg = 1
            xg0 = MyG.Xmin
        Else
            dxg = -1
            xg0 = MyG.Xmax
        End If
        If (MyG.ReverseY) Then
        End If
        MyPen.Width = 1.0
        Dim nx As Integer = Pw.GetUpperBound(0)
        Dim ny As Integer = Pw.GetUpperBound(1)
        ' Reading Pw(1,0) needs at least two columns. A column spacing of 15 pixels or less, such
        ' as 1.0 model units at ScaleX 12, switches to corner labels only.
        If nx > 0 Then
            If Math.Abs((Pw(0, 0).X - Pw(1, 0).X) * sx) <= 15 Then
                ix = 0 : iy = 0
                ' The corner labels are offset outward from each corner so they sit beside the
                ' grid rather than on it.
                xm = Xo + (Pw(ix, iy).X - xg0) * dxg * sx : ym = Yo + (MyG.Ymax - Pw(ix, iy).Y) * sy
                xGr0 = xm - 20
                yGr0 = ym - 10
                g.DrawString(Math.Round(Pw(ix, iy).FSrot, 2), myFont, MyText, xGr0, yGr0)

                ix = nx : iy = 0
                xm = Xo + (Pw(ix, iy).X - xg0) * dxg * sx : ym = Yo + (MyG.Ymax - Pw(ix, iy).Y) * sy
                xGr0 = xm + 15
                yGr0 = ym - 10
                g.DrawString(Math.Round(Pw(ix, iy).FSrot, 2), myFont, MyText, xGr0, yGr0)

                ix = nx : iy = ny
                xm = Xo + (Pw(ix, iy).X - xg0) * dxg * sx : ym = Yo + (MyG.Ymax - Pw(ix, iy).Y) * sy
                xGr0 = xm + 15
                yGr0 = ym + 10
                g.DrawString(Math.Round(Pw(ix, iy).FSrot, 2), myFont, MyText, xGr0, yGr0)

                ix = 0 : iy = ny
                xm = Xo + (Pw(ix, iy).X - xg0) * dxg * sx : ym = Yo + (MyG.Ymax - Pw(ix, iy).Y) * sy
                xGr0 = xm - 25
                yGr0 = ym - 10
                g.DrawString(Math.Round(Pw(ix, iy).FSrot, 2), myFont, MyText, xGr0, yGr0)
                Exit Sub
            End If
        End If
        ' Dense mode has already returned, so every node gets a 4-pixel cross: red with a
        ' two-decimal label where FSrot exists, and gray with no label otherwise.
        For ix = 0 To nx
            For iy = 0 To ny
                xm = Xo + (Pw(ix, iy).X - xg0) * dxg * sx : ym = Yo + (MyG.Ymax - Pw(ix, iy).Y) * sy
                If Pw(ix, iy).FSrotExists = True Then
                    MyPen.Color = Color.Red
                Else
                    MyPen.Color = Color.Gray
                End If
                g.DrawLine(MyPen, xm - 2, ym - 2, xm + 2, ym + 2)
                g.DrawLine(MyPen, xm - 2, ym + 2, xm + 2, ym - 2)
                If Pw(ix, iy).FSrotExists = True Then
                    xGr0 = xm + 2 : yGr0 = ym + 2
                    g.DrawString(Math.Round(Pw(ix, iy).FSrot, 2), myFont, MyText, xGr0, yGr0)
                Else
                    MyPen.Color = Color.Gray
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Draws the left boundary of each slice and leaders for the slice forces Wn, Nr, UbF and Tr.
    ''' Every leader length is force times one common pixels-per-force factor.
    ''' </summary>
    Sub Draw_SlipSlices(ByRef g As Graphics, ByRef S As SlopeSurface, ByRef MyG As GraphSetting, Xo As Double, Yo As Double)
        Dim nL As Integer
        Dim i As Integer, Scale As Integer
        Dim MyPen As New Pen(Color.Black)
        Dim sx As Double, sy As Double
        sx = MyG.ScaleX : sy = MyG.ScaleY
        MyPen.Width = 2
        ' nL is the upper bound of xs, so slices run from 0 to nL-1, and slice i spans xs(i) to
        ' xs(i+1).
        nL = S.xs.GetUpperBound(0)
        Dim MyFontP As System.Drawing.Font = New Font("Arial", 7, FontStyle.Regular)
        Dim bBlack As New SolidBrush(Color.Black)
        Dim bRed As New SolidBrush(Color.Black)
        Dim x1 As Integer, x2 As Integer, y1 As Integer, y2 As Integer, y3 As Integer, y4 As Integer
        Dim xm As Integer, ym As Integer, xp As Integer, yp As Integer
        Dim Label As String, xt As Integer, yt As Integer, yt1 As Integer, ixP As Integer, yt2 As Integer
        Dim ixP1 As Integer
        Dim dyF As Double, SA As Double
        Dim Fx As Double, Fy As Double

        Dim ixD As Integer = -1
        Dim minAreaFactor As Double = 0.25
        Dim stackY1 As Integer, stackY2 As Double
        'find smallest stacking force
        Dim maxForceLength As Double = 100
        ' Picks the largest force-to-length factor, starting at 100, that keeps each stacking
        ' leader within 0.75·Ln/|Tr| and each weight leader within half its slice height.
        For i = 0 To nL - 1
            If (S.Tr(i) <> 0) Then

                maxForceLength = System.Math.Min(maxForceLength, System.Math.Abs(0.75 * S.Ln(i) / S.Tr(i)))
            End If


            If (S.Wn(i) > 0 AndAlso S.ytL(i) <> S.ys(i)) Then
                ' For example, Wn = 50 with ytL - ys = 4 gives 0.5·4/50 = 0.04. That slice's
                ' weight leader is then 2 model units long, half its height.
                maxForceLength = System.Math.Min(maxForceLength, System.Math.Abs(0.5 * (S.ytL(i) - S.ys(i)) / S.Wn(i)))
            End If
        Next
        ' Converts the factor to pixels per force unit using the vertical scale.
        minAreaFactor = maxForceLength * sy

        ' Slices are drawn only when ReverseY is set; otherwise only the factor is computed.
        If MyG.ReverseY Then
            ' ixD records whether the base rises (+1) or falls (-1) in model y from the first
            ' slice to the second. It later flips the stacking leaders.
            If (S.ys(1) < S.ys(0)) Then
                ixD = -1
            Else
                ixD = 1
            End If

            For i = 0 To nL - 1
                yt1 = Yo + (MyG.Ymax - S.ytL(i)) * sy
                yt2 = Yo + (MyG.Ymax - S.ys(i)) * sy
                yp = Yo + (MyG.Ymax - S.ytR(i)) * sy
                stackY1 = Yo + (MyG.Ymax - S.ys(i + 1)) * sy
                y2 = Yo + (MyG.Ymax - 0.5 * (S.ys(i) + S.ys(i + 1))) * sy

                x1 = Xo + (S.xs(i) - MyG.Xmin) * sx
                x2 = Xo + (S.xs(i + 1) - MyG.Xmin) * sx
                ' A vertical line from the base to the top at xs(i) marks the slice's left side.
                g.DrawLine(MyPen, x1, yt2, x1, yt1)
                ym = (yt2 + yt1) / 2
                xm = 0.5 * (x1 + x2)
                ' The weight leader starts at the screen height of the mean of the four slice
                ' heights, near the middle of the slice.
                yt = Yo + (MyG.Ymax - 0.25 * (S.ytL(i) + S.ys(i) + S.ys(i + 1) + S.ytR(i))) * sy
                '----weights'
                Try
                    ' Scale is an Integer, so the pixel length is rounded. A force whose length
                    ' rounds to 0 is skipped for shear and stacking.
                    Scale = minAreaFactor * S.Wn(i)
                    Label = Math.Round(S.Wn(i), 1)
                    DrawLeader(g, xm, yt, Scale, Math.PI / 2, 5, 0, Label, Pens.Red, MyFontSmall)
                Catch ex As Exception
                End Try
                '----base normal
                Try
                    Scale = minAreaFactor * S.Nr(i)
                    Label = (Math.Round(S.Nr(i), 1))
                    ' The normal leader is drawn at the base midpoint at an(i) - π/2. The shear
                    ' leader reuses this angle, and it receives the normal's length through ixP1.
                    SA = S.an(i) - Math.PI / 2
                    DrawLeader(g, xm, y2, Scale, SA, 5, 0, Label, Pens.Red, MyFontSmall)
                    ixP1 = Scale
                Catch ex As Exception
                End Try
                '---- shear
                Try
                    Scale = (minAreaFactor * S.UbF(i))
                    If (Scale <> 0) Then
                        Label = Math.Round(S.UbF(i), 1)
                        DrawLeader(g, xm + 2, y2, Scale, SA, 5, ixP1, Label, Pens.Blue, MyFontSmall)
                    End If
                Catch ex As Exception
                End Try
                '---- stacking
                Try
                    Scale = (minAreaFactor * S.Tr(i))
                    If (Scale <> 0) Then
                        ' Stacking leaders follow the base angle an(i), turned by π when the base
                        ' falls. The start point is shifted by half the leader vector plus 5
                        ' pixels so the leader sits around the base midpoint.
                        SA = S.an(i)
                        If (ixD = -1) Then
                            SA += Math.PI
                        End If
                        Label = Math.Round(S.Tr(i), 1)
                        Fx = Scale * 0.5 * Math.Cos(SA)
                        Fy = Scale * 0.5 * Math.Sin(SA) + 5
                        DrawLeader(g, xm + Fx, y2 + Fy, Scale, SA, 5, 0, Label, Pens.Black, MyFontSmall)
                    End If
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Marks one SlopePoint with an 8-pixel cross. The cross is red with a bold "FS=" label to
    ''' three decimals when FSrot exists, and gray with no label otherwise.
    ''' </summary>
    Sub Draw_SlopePointFS(ByRef g As Graphics, ByRef Pw As SlopePoint, ByRef MyG As GraphSetting, MyI As ProjectInformation, Xo As Integer, Yo As Integer)
        Dim ixm As Integer, iym As Integer
        Dim MyPen As New Pen(Color.Black)
        Dim myBrush As New SolidBrush(Color.Black)
        Dim myFont As New Font("Arial", 9, FontStyle.Bold)
        Dim sx As Double = MyG.ScaleX
        Dim sy As Double = MyG.ScaleY
        Dim dxg As Integer
        Dim xg0 As Double
        Dim xGr0 As Single, yGr0 As Single
        If MyG.ReverseX = False Then
            dxg = 1
            xg0 = MyG.Xmin
        Else
            dxg = -1
            xg0 = MyG.Xmax
        End If
        If (MyG.ReverseY) Then

        End If
        MyPen.Width = 1.0
        ' Uses the same mapping as the grid routines, so the marker lands on the matching node of
        ' a grid drawn with the same GraphSetting.
        ixm = Xo + (Pw.X - xg0) * dxg * sx : iym = Yo + (MyG.Ymax - Pw.Y) * sy
        If Pw.FSrotExists = True Then
            MyPen.Color = Color.Red
            g.DrawLine(MyPen, ixm - 4, iym - 4, ixm + 4, iym + 4)
            g.DrawLine(MyPen, ixm - 4, iym + 4, ixm + 4, iym - 4)
            xGr0 = ixm + 2
            yGr0 = iym - 10
            g.DrawString("FS= " & Math.Round(Pw.FSrot, 3), myFont, myBrush, xGr0, yGr0)
        Else
            MyPen.Color = Color.Gray
            g.DrawLine(MyPen, ixm - 4, iym - 4, ixm + 4, iym + 4)
            g.DrawLine(MyPen, ixm - 4, iym + 4, ixm + 4, iym - 4)
        End If

    End Sub
#End Region
End Module
