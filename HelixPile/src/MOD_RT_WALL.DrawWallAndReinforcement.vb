' Renders the parts of a retaining wall onto a GDI+ Graphics surface: infill zones, drainage
' galleries, reinforcement bars, wall outline polylines, vertex marks with letter labels, and
' stepped lateral stress diagrams. Each routine maps model coordinates to pixels the same way:
' pixel x is Xo + (x - MyG.Xmin) * MyG.ScaleX, and pixel y is Yo + (MyG.Ymax - y) * MyG.ScaleY, so
' higher elevations plot higher on screen. The routines do not call one another and can be called
' in any order. Apart from their arguments, they read only the module-level flags Show_MinMax and
' ShowTransparentLevel.
Imports System.Math
Imports MathNet.Numerics

Partial Module MOD_RT_WALL
    ''' <summary>
    ''' Draws the infill zones configured for a retaining wall.
    ''' </summary>
    Public Sub Draw_RetainingWallInfillZones(ByRef g As System.Drawing.Graphics, _
                                            ByRef MyG As MODgraphs.GraphSetting, _
                                            ByVal Xo As Double, _
                                            ByVal Yo As Double, _
                                            ByVal R As RT_Wall, _
                                            ByRef OptionShowDim As Boolean, _
                                            ByRef yMIN As Double, _
                                            ByRef yMAX As Double, _
                                            ByRef MyN As Integer, _
                                            ByRef Xwall As Double, _
                                            ByRef Soils As List(Of MODsoils.Soil), _
                                            Optional DS As MOD_DesignSection.DesignSection = Nothing, _
                                            Optional Windex As Integer = Nothing)

        Dim j As Integer
        Dim iU As Integer
        ' This is an elevation, not an x position: it is the middle of the vertical plot range,
        ' and each zone polygon is cut horizontally at this level to find its left and right
        ' edges.
        Dim Xw As Double = 0.5 * (yMIN + yMAX)
        Dim TopY As Double = R.y(0)
        ' MaxTopY is the highest crest point and sets the top of every zone rectangle; TopY, the
        ' first wall point, is the reference handed to the zone's own elevation functions.
        Dim MaxTopY As Double = Mod_Math.Array_FindMax(R.y)
        Dim Dif As Double = Xwall
        ' With a cap, the zones are measured down from the underside of the cap rather than from
        ' its top.
        If R.UseCap Then MaxTopY -= R.h1_cap

        Dim ywRSX As Double
        ' Starts from the lower of the two stored water levels. This only happens when a design
        ' section is given; without DS, no water line is drawn.
        If DS IsNot Nothing Then ywRSX = Min(DS.Staging(Windex).S(MyN).Water.Z, DS.Staging(Windex).S(MyN).Water.Zexc)
        For Each MyZ As MOD_QuayWallOptions.InfillZone In R.InfillZones
            ' A zone that throws is abandoned silently, and the loop goes on with the next zone.
            Try
                j = MyZ.pts.Count - 1
                ' One extra slot is allocated so that the polygon can be closed by repeating its
                ' first point.
                Dim Xv(j + 1) As Double
                Dim Yv(j + 1) As Double
                For i As Integer = 0 To j
                    Xv(i) = MyZ.pts(i).X + Dif
                    Yv(i) = MyZ.pts(i).Y
                Next i
                ' The zone points are shifted right by the wall x offset, and the polygon is
                ' closed back to its first vertex.
                Xv(j + 1) = MyZ.pts(0).X + Dif
                Yv(j + 1) = MyZ.pts(0).Y

                Dim MyXval() As Double
                ' The y array is passed where x is expected, so the values returned are the x
                ' positions where the zone boundary crosses elevation Xw; they are then used as x
                ' in the pixel mapping.
                If Mod_Math.Inter_ClosedPath_MultiYatX(Yv, Xv, MyXval, Xw, True) = True Then
                    ' A crossing exactly at a vertex can be reported twice. Dropping one copy
                    ' keeps the following values in entry/exit pairs.
                    If MyXval(0) = MyXval(1) Then
                        iU = 0
                        Mod_Math.Array_RemoveItem(MyXval, iU)
                    End If


                    ' MyXval now holds pairs of entry and exit x values. An odd count would make
                    ' MyXval(i + 1) throw inside the loop below, and the Catch would then skip the
                    ' rest of this zone.
                    iU = MyXval.GetUpperBound(0)
                    Dim FillTop As Double = MyZ.ReturnFillTopElevation(MaxTopY, TopY)
                    Dim FIllBot As Double = MyZ.ReturnFillBotomElevation(TopY)
                    ' The top of the drawn rectangle is a fixed depth, EndToFromTop, below the
                    ' highest crest point.
                    Dim BaseELev As Double = MaxTopY - MyZ.EndToFromTop

                    ' The fill colour comes from the soil picked by MATindex, so that index must
                    ' be valid in Soils.
                    Dim MyPN As New System.Drawing.SolidBrush(Soils(MyZ.MATindex).Color)
                    Dim RECT, RectFill As New Rectangle
                    ' Each pair of crossings gives one rectangle. Example: crossings 3 and 5 with
                    ' Xo = 50, Xmin = -2 and ScaleX = 20 give pixel x 150 to 190.
                    For i As Integer = 0 To iU Step 2
                        Dim xP1 As Integer = Xo + (MyXval(i) - MyG.Xmin) * MyG.ScaleX
                        Dim xP2 As Integer = Xo + (MyXval(i + 1) - MyG.Xmin) * MyG.ScaleX
                        Dim yP1 As Integer = Yo + (MyG.Ymax - BaseELev) * MyG.ScaleY
                        Dim yp2 As Integer = Yo + (MyG.Ymax - FIllBot) * MyG.ScaleY
                        ' The crossings are not guaranteed to be sorted, and swapping them keeps
                        ' Width positive.
                        If xP1 > xP2 Then SwapValues(xP1, xP2)
                        RECT.X = xP1
                        RECT.Width = xP2 - xP1
                        RECT.Y = yP1
                        RECT.Height = Abs(yp2 - yP1)
                        g.FillRectangle(System.Drawing.Brushes.White, RECT)
                        ' The white rectangle spans BaseELev down to FIllBot. The soil colour is
                        ' painted over it only from FillTop down to FIllBot, and only when FillTop
                        ' lies inside that band.
                        If FillTop <= BaseELev And FillTop >= FIllBot Then
                            yP1 = Yo + (MyG.Ymax - FillTop) * MyG.ScaleY
                            RectFill.X = xP1
                            RectFill.Width = RECT.Width
                            RectFill.Y = yP1
                            RectFill.Height = Abs(yp2 - yP1)
                            g.FillRectangle(MyPN, RectFill)

                        End If

                        g.DrawRectangle(System.Drawing.Pens.Black, RECT)

                        ' The outline is drawn before the water line, so the blue line stays
                        ' visible on top of it.
                        If DS IsNot Nothing Then
                            If DS.Staging(Windex).S(MyN).Water.UseCustomSurface Then
                                ' With a custom water surface, the level is evaluated at the
                                ' midpoint of each rectangle, so each pair can show a different
                                ' water level.
                                ywRSX = Y_water(MyN, DS.Staging(Windex).S(MyN).Water, 0.5 * (MyXval(i) + MyXval(i + 1)), DS.Staging(Windex).MyWall.X)
                            End If
                            ' The water line is drawn only when the level lies inside the
                            ' rectangle. A level equal to FIllBot is left out, while a level equal
                            ' to BaseELev is kept.
                            If ywRSX <= BaseELev And ywRSX > FIllBot Then
                                Dim InterfY As Integer = Yo + (MyG.Ymax - ywRSX) * MyG.ScaleY
                                g.DrawLine(Pens.Blue, xP1, InterfY, xP2, InterfY)

                                Dim xMARK As Integer = 0.5 * (xP1 + xP2)
                                DrawWaterMark(g, xMARK, InterfY, True, ShowTransparentLevel)

                            End If
                        End If

                    Next
                    MyPN.Dispose()
                End If

            Catch ex As Exception

            End Try
        Next
    End Sub
    ''' <summary>
    ''' Draws the drainage galleries defined for the wall.
    ''' </summary>
    Public Sub Draw_RetainingDrainageGalleries(ByRef g As System.Drawing.Graphics, _
                                            ByRef MyG As MODgraphs.GraphSetting, _
                                            ByVal Xo As Integer, _
                                            ByVal Yo As Integer, _
                                            ByVal R As RT_Wall, _
                                            ByVal xWALL As Double)

        ' Each gallery is placed relative to the wall: G1.x is offset by xWALL, and G1.y is
        ' measured from the first wall point R.y(0).
        For Each G1 As DrainageGallery In R.Galleries
            ' The diameter is scaled separately on each axis, so the gallery appears as an ellipse
            ' when ScaleX and ScaleY differ.
            Dim wP As Integer = (2 * G1.r) * MyG.ScaleX
            Dim hP As Integer = (2 * G1.r) * MyG.ScaleY
            Dim xP As Integer = (xWALL + G1.x - MyG.Xmin) * MyG.ScaleX + Xo
            Dim yp As Integer = (MyG.Ymax - (R.y(0) + G1.y)) * MyG.ScaleY + Yo

            ' The rectangle is centred on the gallery point by moving back half its pixel width
            ' and height.
            Dim RTslot As Rectangle = Nothing
            RTslot.X = xP - wP / 2
            RTslot.Y = yp - hP / 2
            RTslot.Width = wP
            RTslot.Height = hP

            g.FillEllipse(Brushes.White, RTslot)
            Dim linePEN As New Pen(Color.White)
            linePEN.Width = 2

            ' Each xBase entry draws a 2-pixel white connector from the gallery centre to the
            ' wall's RefY2 limit at that x.
            For Each xBase As Double In G1.xBase
                Dim myX As Double = xWALL + xBase
                Dim RefY1, RefY2 As Double
                ' When no wall limits exist at that x, the connector is skipped.
                If Find_RT_Ylimits_AtX(R, myX, RefY1, RefY2) Then
                    Dim xP2 As Integer = Xo + (myX - MyG.Xmin) * MyG.ScaleX
                    Dim yp2 As Integer = Yo + (MyG.Ymax - RefY2) * MyG.ScaleY
                    g.DrawLine(linePEN, xP, yp, xP2, yp2)
                End If
            Next
            linePEN.Dispose()

        Next G1

    End Sub
    ''' <summary>
    ''' Draws reinforcement rebars along a specified line segment.
    ''' </summary>
    Public Sub Draw_Reinforcement(ByRef g As System.Drawing.Graphics, _
                                              ByRef MyG As MODgraphs.GraphSetting, _
                                              ByRef RB As Rebar, _
                                              ByRef X1 As Double, _
                                              ByRef X2 As Double, _
                                              ByRef Y1 As Double, _
                                              ByRef Y2 As Double, _
                                              ByVal Coff As Double, _
                                              ByVal Ext1 As Double, _
                                              ByVal Ext2 As Double, _
                                              ByVal Xo As Integer, _
                                              ByVal Yo As Integer, _
                                              ByRef MyU As Integer, _
                                              ByRef MyI As MODprojectInfo.ProjectInformation)

        ' All four length inputs share one conversion: Coff, the extensions and the bar diameter
        ' are divided by ConvFACT to bring them into the XY units. These parameters are ByVal, so
        ' the caller's values are left unchanged.
        Dim RLPEN As New Pen(Color.Black)
        Dim i As Integer
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim Mylen As Double

        Dim MyD As Double = RB.D
        Dim x1sx As Double
        Dim ConvFACT As Double
        ' Unit system 1 uses a factor of 12. Any system numbered 2 or higher takes its factor from
        ' the project information.
        Select Case MyU 'XY Units
            Case 1
                ConvFACT = 12
            Case Is >= 2
                ConvFACT = MyI.ConvLD
        End Select
        Coff = Coff * (1 / ConvFACT)
        Ext1 = Ext1 * (1 / ConvFACT)
        Ext2 = Ext2 * (1 / ConvFACT)
        ' MyD becomes the bar diameter in pixels and is used as the pen width.
        MyD *= MyG.ScaleY / ConvFACT

        ' Bars thinner than half a pixel are not drawn at all. Bars that are drawn are at least 1
        ' pixel wide.
        If MyD >= 0.5 Then
            RLPEN.Width = Max(1, MyD)

            ' The bar is first built lying flat along +x from (X1, Y1) with the segment's true
            ' length, then rotated into place, which makes the offsets work for any slope.
            Mylen = Sqrt((Y2 - Y1) ^ 2 + (X2 - X1) ^ 2)
            Dim MyX(1), MyY(1) As Double


            ' Ext1 extends the bar back past the start and Ext2 forward past the end, and Coff
            ' shifts it down by the cover. Example: length 5, Ext1 = Ext2 = 0.5 and Coff = 0.1
            ' give (X1 - 0.5, Y1 - 0.1) to (X1 + 5.5, Y1 - 0.1).
            MyX(0) = X1 - Ext1
            MyY(0) = Y1 - Coff
            MyX(1) = X1 + Mylen + Ext2
            MyY(1) = Y1 - Coff

            ' The rotation pivots on (X1, Y1). It uses the angle that FindAnglefromX returns for
            ' the segment, and a zero angle skips the call.
            Dim alpha As Double = FindAnglefromX(X2, Y2, X1, Y1)
            If alpha <> 0 Then
                Rotate_CoordinatesMult(MyX, MyY, X1, Y1, alpha)
            End If

            ' The bar is converted to pixels and drawn as a polyline, which here is a single
            ' segment between the two rotated ends.
            Dim xP(MyX.GetUpperBound(0)) As Integer
            Dim yp(MyX.GetUpperBound(0)) As Integer
            For i = 0 To MyX.GetUpperBound(0)
                xP(i) = Xo + ScaleX * (MyX(i) - MyG.Xmin)
                yp(i) = Yo + ScaleY * (MyG.Ymax - MyY(i))
            Next i
            For i = 1 To MyX.GetUpperBound(0)
                g.DrawLine(RLPEN, xP(i - 1), yp(i - 1), xP(i), yp(i))
            Next i
        End If

    End Sub
    ''' <summary>
    ''' Draws the bars of a shrinkage reinforcement line at their positions.
    ''' </summary>
    Public Sub Draw_ReinforcementNormal(ByRef g As System.Drawing.Graphics, _
                                              ByRef R1 As RT_ShrinkageRline, _
                                              ByRef MyG As MODgraphs.GraphSetting, _
                                              ByRef R As Rebar, _
                                              ByRef Xo As Integer, _
                                              ByRef Yo As Integer, _
                                              ByRef MyU As Integer)

        ' Each bar is drawn as a rebar symbol at its own position. The scale factor passed to
        ' Draw_Rebar is pixels per XY unit divided by ConvFACT.
        Dim RLPEN As New Pen(Color.Black)

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim Mylen As Double

        Dim MyD As Integer = R.D
        Dim ConvFACT, MydSx As Double
        ' Only unit systems 1 (factor 12) and 2 (factor 100) set a factor here.
        Select Case MyU 'XY Units
            Case 1
                ConvFACT = 12
            Case 2
                ConvFACT = 100
        End Select
        MydSx = ScaleX / ConvFACT

        Dim j As Integer
        Dim X1 As Integer
        Dim Y1 As Integer

        ' R1.X drives the loop, so R1.Y needs at least as many entries. If a bar fails, the bars
        ' already drawn stay on the surface and the rest are skipped.
        Try
            For j = 0 To R1.X.GetUpperBound(0)
                X1 = Xo + (R1.X(j) - MyG.Xmin) * ScaleX
                Y1 = Yo + (MyG.Ymax - R1.Y(j)) * ScaleY
                MOD_Concrete.Draw_Rebar(g, R, X1, Y1, MydSx, Color.Black)
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Draws a retaining wall line as a polyline.
    ''' </summary>
    Public Sub DrawRTline(ByRef g As System.Drawing.Graphics, _
                                              ByRef RL As MOD_RT_Line.RT_Line, _
                                              ByRef MyG As MODgraphs.GraphSetting, _
                                              ByVal Xo As Double, _
                                              ByVal Yo As Double, _
                                              ByRef MyPEN As System.Drawing.Pen)

        ' The polyline is drawn only when both coordinate arrays exist and have the same upper
        ' bound.
        If RL.xp Is Nothing = False AndAlso RL.yp Is Nothing = False Then
            Dim xP2, yp2 As Integer
            Dim j As Integer = RL.xp.GetUpperBound(0)
            If RL.yp.GetUpperBound(0) = j Then
                Dim xP1 As Integer = Xo + (RL.xp(0) - MyG.Xmin) * MyG.ScaleX
                Dim yp1 As Integer = Yo + (MyG.Ymax - RL.yp(0)) * MyG.ScaleY
                ' The loop runs to RL.np rather than to the array bound, so np must not exceed j.
                ' With np = 0, nothing is drawn.
                For i As Integer = 1 To RL.np
                    yp2 = Yo + (MyG.Ymax - RL.yp(i)) * MyG.ScaleY
                    xP2 = Xo + (RL.xp(i) - MyG.Xmin) * MyG.ScaleX
                    g.DrawLine(MyPEN, xP1, yp1, xP2, yp2)
                    ' The end of each segment becomes the start of the next, so each point is
                    ' converted to pixels once.
                    xP1 = xP2
                    yp1 = yp2
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the retaining wall vertices and labels.
    ''' </summary>
    Public Sub Draw_RT_WallPoints(ByRef g As System.Drawing.Graphics, _
                                ByRef R As MOD_RT_WALL.RT_Wall, _
                                ByRef MyG As MODgraphs.GraphSetting, _
                                ByVal Xo As Double, _
                                ByVal Yo As Double, _
                                ByVal ShowType As Integer)
        ' Nothing is drawn unless MyG.ReverseY is set. ShowType 0 draws both the vertex marks and
        ' the letters, 1 draws only the marks, and 2 draws only the letters.
        Dim RLPEN As New Pen(Color.Black)
        RLPEN.Width = 1
        Dim i As Integer
        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
        Dim RLSol As New SolidBrush(Color.Black)
        Dim RLSol1 As New SolidBrush(Color.Black)
        Dim Text1 As String

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY

        If MyG.ReverseY = True Then
            Dim j As Integer = R.RL.GetUpperBound(0)
            Dim MyNP As Integer
            For i = 0 To j
                MyNP = R.RL(i).np
                ' Every point 0..np of every wall line gets a mark.
                If ShowType = 0 Or ShowType = 1 Then
                    Dim xP1, yp1 As Integer
                    For ip = 0 To MyNP
                        xP1 = Xo + (R.RL(i).xp(ip) - MyG.Xmin) * ScaleX
                        yp1 = Yo + (MyG.Ymax - R.RL(i).yp(ip)) * ScaleY
                        Call DrawSimpleMark(g, xP1, yp1, 1, False, 5)
                    Next
                End If
            Next

            ' Wall vertices are labelled A, B, C and so on in order. The loop stops at j1 - 1, so
            ' the last entry of R.x gets no letter.
            If ShowType = 0 Or ShowType = 2 Then
                ' dorso 
                Dim j1 As Integer = R.x.GetUpperBound(0)
                Dim j2 As Integer = R.RL.GetUpperBound(0)
                Dim xP, yp, xt, yt As Integer
                Dim ARCRAD As Double = 5
                RLSol.Color = Color.Red
                For i = 0 To j1 - 1
                    xP = Xo + (R.x(i) - MyG.Xmin) * ScaleX
                    yp = Yo + (MyG.Ymax - R.y(i)) * ScaleY
                    Text1 = Chr(65 + i)
                    Dim p1 As Integer = i - 1
                    ' For the first vertex, the previous line wraps around to the last wall line.
                    ' This lets the label direction use the lines on both sides of each vertex.
                    If i = 0 Then p1 = j2
                    ' The label is pushed along the average of the two adjacent line angles: 5
                    ' pixels horizontally and 10 pixels vertically.
                    xt = xP + ARCRAD * Cos((R.RL(i).an(0) + R.RL(p1).an(0)) / 2)
                    yt = yp - 10 * Sin((R.RL(i).an(0) + R.RL(p1).an(0)) / 2)
                    g.DrawString(Text1, MyFont, RLSol, xt, yt)
                Next
            End If

        End If


    End Sub


    ''' <summary>
    ''' Draws lateral stresses on a retaining wall using arrows representing stress distribution.
    ''' </summary>
    Public Sub Draw_LateralStresses_RT_Wall(ByRef g As System.Drawing.Graphics, _
                                              ByVal MyN As Integer, _
                                              ByRef MyWW As MOD_WallResults.WallResults, _
                                              ByRef R As RT_Wall, _
                                              ByVal MyG As MODgraphs.GraphSetting, _
                                              ByVal SCLDraw As Double, _
                                              ByVal Xo As Double, _
                                              ByVal Yo As Double, _
                                              ByRef Winst As MOD_WallResults.WallInstance)

        ' For each wall line, a stepped stress diagram is drawn beside it. At each point, the
        ' profile jumps from the sxi value to the sxj value for load case MyN. Arrows carry the
        ' values at the start, after every tenth step, and at the end.
        Dim RLPEN As New Pen(Color.Black)
        RLPEN.Width = 1
        Dim i, j As Integer
        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
        Dim RLSol As New SolidBrush(Color.Black)
        Dim RLSol9 As New SolidBrush(Color.Black)
        Dim Text1 As String

        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        Dim ncont As Integer
        ' This sets how many stepped points pass between intermediate value arrows along a line.
        Dim MAXnum As Integer = 10
        ' Like the point labels, the diagram is drawn only for the ReverseY layout.
        If MyG.ReverseY = True Then
            Dim yDX1 As Integer
            Dim xP2 As Integer
            Dim yp2 As Integer
            Dim xDX2 As Integer

            Dim bT As Integer

            yp2 = Yo + (MyG.Ymax - Winst.Top) * ScaleY
            xP2 = Xo + (MyWW.RES.x - MyG.Xmin) * ScaleX
            bT = Yo + (MyG.Ymax - Winst.L) * ScaleY

            Dim xP1, yp1 As Integer
            Try
                xP1 = xP2
                yp1 = yp2
                For j = 0 To R.RL.GetUpperBound(0)
                    If R.RL(j).xDir Is Nothing = False Then
                        ' The sign of the first xDir entry chooses the branch. A line with xDir(0)
                        ' = 0 is skipped entirely.
                        If R.RL(j).xDir(0) > 0 Then
                            'only tail-->
                            i = 0
                            yp1 = Yo + (MyG.Ymax - R.RL(j).yp(i)) * ScaleY
                            ' The diagram sits at the line's pixel x minus |stress| * SCLDraw *
                            ' xDir. Example: pixel x 200, stress 20, SCLDraw 2 and xDir 1 give
                            ' 160. For the first point, the larger of sxi and sxj is used.
                            xP1 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(Max(R.RL(j).sxi(i, MyN), R.RL(j).sxj(i, MyN))) * SCLDraw * R.RL(j).xDir(i)
                            ncont = 0
                            ' The arrow runs horizontally from the diagram edge back to the wall
                            ' line. It is skipped when the stress rounds to zero pixels.
                            If R.RL(j).xDir(i) <> 0 Then
                                xDX2 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX
                                yDX1 = yp1
                                If xDX2 <> xP1 Then
                                    Draw_Arrow_FromTo(g, xP1, yp1, xDX2, yDX1, CStr(Math.Round(R.RL(j).sxi(i, MyN), 3)), False, Color.Black, MyFont, RLSol9)
                                End If

                                ' When Show_MinMax is on, the sxj value is written next to the
                                ' diagram. For xDir > 0 the text is shifted left by its own
                                ' measured width so that it ends at the diagram edge.
                                If Show_MinMax AndAlso Math.Round(R.RL(j).sxj(i, MyN), 3) <> 0 Then
                                    Text1 = CStr(Math.Round(R.RL(j).sxj(i, MyN), 3))
                                    Dim xSTR As Integer = xP1
                                    If R.RL(j).xDir(i) > 0 Then xSTR = xSTR - g.MeasureString(Text1, MyFont).Width - 1
                                    g.DrawString(Text1, MyFont, RLSol, xSTR, yp1)
                                End If
                            End If

                            ' Each point with a non-zero direction adds one step: a sloped line
                            ' from the previous end to the sxi offset, then a horizontal jump to
                            ' the sxj offset at the same height.
                            For i = 1 To R.RL(j).np
                                If R.RL(j).xDir(i) <> 0 Then
                                    ncont = ncont + 1
                                    yp2 = Yo + (MyG.Ymax - R.RL(j).yp(i)) * ScaleY
                                    ' The sxi offset is where the incoming sloped segment ends at
                                    ' this point.
                                    xP2 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.RL(j).sxi(i, MyN)) * SCLDraw * R.RL(j).xDir(i)
                                    g.DrawLine(RLPEN, xP1, yp1, xP2, yp2)
                                    ' xP1 keeps the sxj end of this step, so the next sloped
                                    ' segment starts from it.
                                    xP1 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.RL(j).sxj(i, MyN)) * SCLDraw * R.RL(j).xDir(i)
                                    g.DrawLine(RLPEN, xP2, yp2, xP1, yp2)
                                    yp1 = yp2
                                    ' After every MAXnum counted steps an arrow is drawn, so long
                                    ' lines stay readable without an arrow at every point. The
                                    ' counter then restarts.
                                    If ncont = MAXnum Then
                                        xDX2 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX
                                        yDX1 = yp1
                                        Draw_Arrow_FromTo(g, xP1, yp1, xDX2, yDX1, CStr(Math.Round(R.RL(j).sxj(i, MyN), 3)), False, Color.Black, MyFont, RLSol9)
                                        ncont = 0
                                    End If

                                End If
                            Next

                            ' The closing arrow and value are drawn at the last point np, starting
                            ' from the last sxj end.
                            i = R.RL(j).np
                            If R.RL(j).xDir(i) <> 0 Then
                                xDX2 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX
                                yDX1 = yp1
                                Draw_Arrow_FromTo(g, xP1, yp1, xDX2, yDX1, CStr(Math.Round(R.RL(j).sxj(i, MyN), 3)), False, Color.Black, MyFont, RLSol9)
                                If Show_MinMax AndAlso Math.Round(R.RL(j).sxj(i, MyN), 3) <> 0 Then
                                    Text1 = CStr(Math.Round(R.RL(j).sxj(i, MyN), 3))
                                    g.DrawString(Text1, MyFont, RLSol, xP1, yp1)
                                End If
                            End If

                        ElseIf R.RL(j).xDir(0) < 0 Then
                            ' In the negative-direction branch, the first point is offset using
                            ' sxj alone, and xDir < 0 places the diagram on the other side of the
                            ' line.
                            i = 0
                            yp1 = Yo + (MyG.Ymax - R.RL(j).yp(i)) * ScaleY
                            xP1 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.RL(j).sxj(i, MyN)) * SCLDraw * R.RL(j).xDir(i)
                            ncont = 0
                            If R.RL(j).xDir(i) <> 0 Then
                                xDX2 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX
                                yDX1 = yp1
                                Draw_Arrow_FromTo(g, xP1, yp1, xDX2, yDX1, CStr(Math.Round(R.RL(j).sxj(i, MyN), 3)), False, Color.Black, MyFont, RLSol9)
                                If Show_MinMax AndAlso Math.Round(R.RL(j).sxj(i, MyN), 3) <> 0 Then
                                    Text1 = CStr(Math.Round(R.RL(j).sxj(i, MyN), 3))
                                    g.DrawString(Text1, MyFont, RLSol, xP1, yp1)
                                End If
                            End If

                            For i = 1 To R.RL(j).np
                                If R.RL(j).xDir(i) <> 0 Then
                                    ncont = ncont + 1
                                    yp2 = Yo + (MyG.Ymax - R.RL(j).yp(i)) * ScaleY
                                    xP2 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.RL(j).sxi(i, MyN)) * SCLDraw * R.RL(j).xDir(i)
                                    g.DrawLine(RLPEN, xP1, yp1, xP2, yp2)
                                    xP1 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX - Math.Abs(R.RL(j).sxj(i, MyN)) * SCLDraw * R.RL(j).xDir(i)
                                    g.DrawLine(RLPEN, xP2, yp2, xP1, yp2)
                                    ' The next segment starts from the sxj end of the step.
                                    yp1 = yp2
                                    If ncont = MAXnum Then
                                        xDX2 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX
                                        yDX1 = yp1
                                        ' Here the intermediate arrows are labelled with sxi,
                                        ' whereas the positive branch labels them with sxj.
                                        Draw_Arrow_FromTo(g, xP1, yp1, xDX2, yDX1, CStr(Math.Round(R.RL(j).sxi(i, MyN), 3)), False, Color.Black, MyFont, RLSol9)
                                        ncont = 0

                                    End If
                                End If

                            Next
                            i = R.RL(j).np
                            If R.RL(j).xDir(i) <> 0 Then
                                xDX2 = Xo + (R.RL(j).xp(i) - MyG.Xmin) * ScaleX
                                yDX1 = yp1
                                ' The closing arrow starts at the last sxj end but is labelled
                                ' with the sxi value of the final point.
                                Draw_Arrow_FromTo(g, xP1, yp1, xDX2, yDX1, CStr(Math.Round(R.RL(j).sxi(i, MyN), 3)), False, Color.Black, MyFont, RLSol9)
                                If Show_MinMax AndAlso Math.Round(R.RL(j).sxi(i, MyN), 3) <> 0 Then
                                    Text1 = CStr(Math.Round(R.RL(j).sxi(i, MyN), 3))
                                    g.DrawString(Text1, MyFont, RLSol, xP1, yp1)
                                End If
                            End If

                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        ' Only the objects created in this routine are disposed. The Graphics object passed in
        ' remains with the caller.
        RLPEN.Dispose()
        MyFont.Dispose()
        RLSol.Dispose()
        RLSol9.Dispose()
    End Sub
End Module
