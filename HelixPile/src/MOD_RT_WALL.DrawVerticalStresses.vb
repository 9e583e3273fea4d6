' Draws diagrams of values along wall lines onto a GDI+ Graphics surface, and only when the graph
' setting's ReverseY is set. Each routine maps world points to pixels as x = Xo + (x −
' Xmin)·ScaleX and y = Yo + (Ymax − y)·ScaleY, so a larger world y lands higher on screen. It then
' moves each node by value·SCLDraw to get the diagram outline. Successive offset points are joined
' by lines, and arrows from the outline back to the axis are drawn at the start node, at every
' tenth counted node and at the end node. Draw_VerticalStresses_RT_Wall loops over all lines of a
' wall and creates and disposes its own pen, font and brushes; the two RT_Line routines draw one
' line with a caller-supplied pen, font, brushes and value array. Any exception while drawing is
' caught and dropped, which leaves whatever was already drawn.
Imports HelixPile.MOD_WallResults
Imports HelixPile.MODprojectInfo

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Draws column MyN of every line in R.RL in one of two styles. Lines whose first node is
    ''' IsAtBot are offset by st along the line's angle. The others are offset vertically by |sy|,
    ''' with yDir choosing the side. MyWW and Winst only supply starting pixel values.
    ''' </summary>
    Public Sub Draw_VerticalStresses_RT_Wall(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As MOD_WallResults.WallResults, ByRef R As RT_Wall, ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef Winst As WallInstance)
        Dim Myp As New System.Drawing.Pen(System.Drawing.Color.Black)
        Myp.Width = 1
        Dim myPen As Pen = Myp
        Dim px2 As Integer, py2 As Integer
        Dim myFont As New System.Drawing.Font("Arial", 8, FontStyle.Regular)
        Dim myBrush As New System.Drawing.SolidBrush(Color.Black)
        Dim myBrushF As New System.Drawing.SolidBrush(Color.Black)
        Dim MyText$
        Dim ScaleX#, ScaleY#
        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY
        Dim c As Integer, A As Integer
        Dim Beta#
        Dim MaxC As Integer = 10
        ' ALFA holds one angle per line, taken from B_RT_Wall and indexed like R.RL. It is later
        ' passed to Math.Sin and Math.Cos, which read it in radians.
        Dim ALFA(R.RL.GetUpperBound(0)) As Double
        For i = 0 To R.RL.GetUpperBound(0)
            ALFA(i) = B_RT_Wall(R, i)
        Next
        Dim cx As Integer
        Dim cy As Integer
        Dim xk As Integer
        Dim yk As Integer
        ' Nothing is drawn unless ReverseY is set, but the pen, font and brushes are still
        ' disposed at the end.
        If MyG.ReverseY Then
            ' Starting pixel values from the result x and the instance top and L; cx and cy are
            ' reassigned at node 0 of each line before any segment uses them.
            py2 = CInt(Yo + (MyG.Ymax - Winst.Top) * ScaleY)
            px2 = CInt(Xo + (MyWW.RES.x - MyG.Xmin) * ScaleX)
            yk = CInt(Yo + (MyG.Ymax - Winst.L) * ScaleY)
            Try
                'stresses
                cx = px2
                cy = py2

                For i = 0 To R.RL.GetUpperBound(0)
                    ' Lines lacking xp, IsKey or IsAtBot are skipped; IsKey is only tested for
                    ' Nothing here.
                    If R.RL(i).xp IsNot Nothing AndAlso R.RL(i).IsKey IsNot Nothing AndAlso R.RL(i).IsAtBot IsNot Nothing Then
                        ' Disegno dei segnali e delle frecce direzionali
                        Dim p As Integer
                        ' The first node's IsAtBot flag picks the style for the whole line, not
                        ' node by node.
                        If R.RL(i).IsAtBot(0) Then
                            ' Nodo iniziale: posiziona segnale perpendicolare all'asse del muro
                            A = 0
                            Beta = ALFA(i) ' Angolo di inclinazione
                            ' The tip is the axis pixel moved back by L along Beta. Example: st =
                            ' 2 and SCLDraw = 5 give L = 10; with Beta = 0 the tip sits 10 px left
                            ' of the axis at the same height, and with Beta = π/2 it sits 10 px
                            ' above it. A negative st puts the tip on the opposite side.
                            Dim L As Double = R.RL(i).st(A, MyN) * SCLDraw
                            cy = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY - L * Math.Sin(Beta))
                            cx = CInt(Xo + (R.RL(i).xp(A) - MyG.Xmin) * ScaleX - L * Math.Cos(Beta))
                            ' Freccia perpendicolare all'asse del muro
                            xk = CInt(Xo + (R.RL(i).xp(A) - MyG.Xmin) * ScaleX)
                            ' The label is st rounded to three decimals, written at the axis x and
                            ' the tip y. A value that rounds to 0, such as 0.0004, gets no label.
                            ' For yDir = -1 the text is raised 10 px.
                            If Math.Round(R.RL(i).st(A, MyN), 3) <> 0 And Show_MinMax Then
                                MyText = Math.Round(R.RL(i).st(A, MyN), 3)
                                Dim yyy As Integer = cy
                                If R.RL(i).yDir(A) = -1 Then yyy = yyy - 10
                                g.DrawString(MyText, myFont, myBrush, xk, yyy)
                            End If


                            ' p counts nodes since the last arrow. With MaxC = 10 an arrow goes
                            ' back to the axis every tenth node, so np = 25 gives arrows at nodes
                            ' 0, 10, 20 and 25.
                            p = 0

                            yk = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY)
                            ' Arrow from the tip to the axis point at node 0, carrying the rounded
                            ' value.
                            Draw_Arrow_FromTo(g, cx, cy, xk, yk, Math.Round(R.RL(i).st(A, MyN), 3), False, Color.Black, myFont, myBrushF)
                            ' Disegno dei punti intermedi
                            For A = 1 To R.RL(i).np
                                L = R.RL(i).st(A, MyN) * SCLDraw

                                p += 1
                                py2 = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY - L * Math.Sin(Beta))
                                px2 = CInt(Xo + (R.RL(i).xp(A) - MyG.Xmin) * ScaleX - L * Math.Cos(Beta))
                                ' Each segment joins the previous tip to this one, so cx and cy
                                ' must carry the last tip forward in node order.
                                g.DrawLine(myPen, cx, cy, px2, py2)
                                cx = px2
                                cy = py2
                                If p = MaxC Then
                                    xk = CInt(Xo + (R.RL(i).xp(A) - MyG.Xmin) * ScaleX)
                                    yk = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY)
                                    Draw_Arrow_FromTo(g, cx, cy, xk, yk, Math.Round(R.RL(i).st(A, MyN), 3), False, Color.Black, myFont, myBrushF)
                                    p = 0
                                End If
                            Next
                            ' Nodo finale: posiziona segnale perpendicolare all'asse del muro
                            A = R.RL(i).np
                            ' End node: the arrow starts at cx, cy, which after the loop is the
                            ' tip of node np. When np is a multiple of 10, the loop has already
                            ' drawn an arrow at this same node.
                            xk = CInt(Xo + (R.RL(i).xp(A) - MyG.Xmin) * ScaleX)
                            yk = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY)
                            Draw_Arrow_FromTo(g, cx, cy, xk, yk, Math.Round(R.RL(i).st(A, MyN), 3), False, Color.Black, myFont, myBrushF)
                            If Math.Round(R.RL(i).st(A, MyN), 3) <> 0 And Show_MinMax Then
                                MyText = Math.Round(R.RL(i).st(A, MyN), 3)
                                Dim yyy As Integer = cy
                                If R.RL(i).yDir(A) = -1 Then yyy = yyy - 10
                                g.DrawString(MyText, myFont, myBrush, xk, yyy)
                            End If
                        Else

                            ' Nodo iniziale: posiziona segnale perpendicolare all'asse del muro
                            A = 0
                            ' Vertical-only offset: the tip is |sy|·SCLDraw pixels from the axis,
                            ' moved down on screen for yDir = 1 and up for yDir = -1. The sign of
                            ' sy does not change the position. Example: sy = -4, SCLDraw = 3 and
                            ' yDir = -1 give a tip 12 px above the axis.
                            cy = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY + Math.Abs(R.RL(i).sy(A, MyN)) * SCLDraw * R.RL(i).yDir(A))
                            cx = CInt(Xo + (R.RL(i).xp(A) - MyG.Xmin) * ScaleX)
                            ' Freccia perpendicolare all'asse del muro
                            p = 0
                            ' A node with yDir = 0 gets no arrow and no label.
                            If R.RL(i).yDir(A) <> 0 Then
                                xk = cx
                                yk = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY)

                                Draw_Arrow_FromTo(g, cx, cy, xk, yk, Math.Round(R.RL(i).sy(A, MyN), 3), False, Color.Black, myFont, myBrushF)
                                If Math.Round(R.RL(i).sy(A, MyN), 3) <> 0 And Show_MinMax Then
                                    MyText = Math.Round(R.RL(i).sy(A, MyN), 3)
                                    Dim yyy As Integer = cy
                                    If R.RL(i).yDir(A) = -1 Then yyy = yyy - 10
                                    g.DrawString(MyText, myFont, myBrush, xk, yyy)
                                End If
                            End If

                            ' Disegno dei punti intermedi
                            For A = 1 To R.RL(i).np

                                ' Nodes with yDir = 0 add no segment and are not counted in p. The
                                ' next drawn segment joins the last drawn tip straight to the next
                                ' one.
                                If R.RL(i).yDir(A) <> 0 Then
                                    p += 1

                                    py2 = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY + Math.Abs(R.RL(i).sy(A, MyN)) * SCLDraw * R.RL(i).yDir(A))
                                    px2 = CInt(Xo + (R.RL(i).xp(A) - MyG.Xmin) * ScaleX)
                                    g.DrawLine(myPen, cx, cy, px2, py2)
                                    cx = px2
                                    cy = py2
                                    If p = MaxC Then
                                        xk = px2
                                        yk = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY)

                                        Draw_Arrow_FromTo(g, cx, cy, xk, yk, Math.Round(R.RL(i).sy(A, MyN), 3), False, Color.Black, myFont, myBrushF)
                                        p = 0
                                    End If
                                End If
                            Next
                            ' Nodo finale: posiziona segnale perpendicolare all'asse del muro
                            A = R.RL(i).np
                            If R.RL(i).yDir(A) <> 0 Then
                                ' px2 is the x of the last node drawn in the loop, which is node
                                ' np itself whenever its yDir is not 0.
                                xk = px2
                                yk = CInt(Yo + (MyG.Ymax - R.RL(i).yp(A)) * ScaleY)
                                Draw_Arrow_FromTo(g, cx, cy, xk, yk, Math.Round(R.RL(i).sy(A, MyN), 3), False, Color.Black, myFont, myBrushF)
                                If Math.Round(R.RL(i).sy(A, MyN), 3) <> 0 And Show_MinMax Then
                                    MyText = Math.Round(R.RL(i).sy(A, MyN), 3)
                                    Dim yyy As Integer = cy
                                    If R.RL(i).yDir(A) = -1 Then yyy = yyy - 10
                                    g.DrawString(MyText, myFont, myBrush, xk, yyy)
                                End If

                            End If
                        End If

                    End If

                Next
            Catch ex As Exception
            End Try
        End If
        ' Disposal sits after the Try block, so the objects created above are released even when
        ' drawing threw.
        Myp.Dispose()
        myFont.Dispose()
        myBrush.Dispose()
        myBrushF.Dispose()

    End Sub
    ''' <summary>
    ''' Same two styles as the wall routine, for a single line. Values come from val(A, MyN) and
    ''' BETA is the offset angle. The pen, font and brushes belong to the caller and are not
    ''' disposed here. ShowAbsValues changes only the label text, not the geometry.
    ''' </summary>
    Public Sub Draw_VerticalParameter_RT_Line(ByRef g As Graphics, ByVal MyN As Integer, ByRef RL As RT_Line, ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, _
                                    ByVal Yo As Double, ByRef BETA As Double, ByRef MyPen As Pen, ByRef MyFont As Font, _
                                    ByRef MyBrush As SolidBrush, ByRef MyBrushF As SolidBrush, ByRef val(,) As Double, Optional ByVal ShowAbsValues As Boolean = False)
        'BETA=0 = perpendicolare all'asse 
        'BETA=90 = parallele all'asse
        Dim px1 As Integer, px2 As Integer, py2 As Integer, py1 As Integer
        Dim xk As Integer, yk As Integer
        Dim MyText$
        Dim ScaleX#, ScaleY#
        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY
        Dim c As Integer, A As Integer
        Dim Angle#
        Dim MaxC As Integer = 10
        ' Angle is read in radians by Math.Sin and Math.Cos.
        Angle = BETA
        If MyG.ReverseY Then
            Try
                'stresses
                If RL.xp IsNot Nothing AndAlso RL.IsKey IsNot Nothing AndAlso RL.IsAtBot IsNot Nothing Then
                    ' Arrows take the pen's color so they match the outline.
                    Dim MyCol = MyPen.Color
                    ' Disegno dei segnali e delle frecce direzionali

                    If RL.IsAtBot(0) Then
                        ' Nodo iniziale: posiziona segnale perpendicolare all'asse del muro
                        A = 0
                        ' L keeps the sign of val, so negative values put the tip on the opposite
                        ' side of the axis from positive ones.
                        Dim L As Double = val(A, MyN) * SCLDraw
                        py1 = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY - L * Math.Sin(Angle))
                        px1 = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX - L * Math.Cos(Angle))
                        ' Freccia perpendicolare all'asse del muro
                        xk = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX)
                        If Math.Round(val(A, MyN), 3) <> 0 And Show_MinMax Then
                            ' With ShowAbsValues, -1.23456 is shown as 1.235; without it, as
                            ' -1.235.
                            If ShowAbsValues = True Then
                                MyText = Math.Round(Math.Abs(val(A, MyN)), 3)
                            Else
                                MyText = Math.Round(val(A, MyN), 3)
                            End If

                            Dim yyy As Integer = py1
                            If RL.yDir(A) = -1 Then yyy = yyy - 10
                            g.DrawString(MyText, MyFont, MyBrush, xk, yyy)
                        End If


                        ' c restarts for each call, so arrow spacing always counts from node 0 of
                        ' this line.
                        c = 0
                        yk = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY)
                        Draw_Arrow_FromTo(g, px1, py1, xk, yk, Math.Round(val(A, MyN), 3), False, MyCol, MyFont, MyBrushF)
                        ' Disegno dei punti intermedi
                        For A = 1 To RL.np
                            L = val(A, MyN) * SCLDraw
                            c += 1

                            py2 = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY - L * Math.Sin(Angle))
                            px2 = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX - L * Math.Cos(Angle))
                            g.DrawLine(MyPen, px1, py1, px2, py2)
                            px1 = px2
                            py1 = py2
                            If c = MaxC Then
                                xk = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX)
                                yk = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY)
                                Draw_Arrow_FromTo(g, px1, py1, xk, yk, Math.Round(val(A, MyN), 3), False, MyCol, MyFont, MyBrushF)
                                c = 0
                            End If
                        Next
                        ' Nodo finale: posiziona segnale perpendicolare all'asse del muro
                        A = RL.np
                        xk = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX)
                        yk = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY)
                        Draw_Arrow_FromTo(g, px1, py1, xk, yk, Math.Round(val(A, MyN), 3), False, MyCol, MyFont, MyBrushF)
                        If Math.Round(val(A, MyN), 3) <> 0 And Show_MinMax Then
                            If ShowAbsValues = True Then
                                MyText = Math.Round(Math.Abs(val(A, MyN)), 3)
                            Else
                                MyText = Math.Round(val(A, MyN), 3)
                            End If

                            Dim yyy As Integer = py1
                            If RL.yDir(A) = -1 Then yyy = yyy - 10
                            g.DrawString(MyText, MyFont, MyBrush, xk, yyy)
                        End If
                    Else

                        ' Nodo iniziale: posiziona segnale perpendicolare all'asse del muro
                        A = 0
                        ' Vertical-only style: |val| sets the distance and yDir the side. The
                        ' label can therefore show a sign that the tip position does not reflect.
                        py1 = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY + Math.Abs(val(A, MyN)) * SCLDraw * RL.yDir(A))
                        px1 = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX)
                        ' Freccia perpendicolare all'asse del muro
                        c = 0
                        If RL.yDir(A) <> 0 Then
                            xk = px1
                            yk = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY)
                            Draw_Arrow_FromTo(g, px1, py1, xk, yk, Math.Round(val(A, MyN), 3), False, MyCol, MyFont, MyBrushF)
                            If Math.Round(val(A, MyN), 3) <> 0 And Show_MinMax Then
                                If ShowAbsValues = True Then
                                    MyText = Math.Round(Math.Abs(val(A, MyN)), 3)
                                Else
                                    MyText = Math.Round(val(A, MyN), 3)
                                End If

                                Dim yyy As Integer = py1
                                If RL.yDir(A) = -1 Then yyy = yyy - 10
                                g.DrawString(MyText, MyFont, MyBrush, xk, yyy)
                            End If
                        End If

                        ' Disegno dei punti intermedi
                        For A = 1 To RL.np
                            ' Nodes with yDir = 0 are left out of the outline and out of the count
                            ' c.
                            If RL.yDir(A) <> 0 Then
                                c += 1
                                py2 = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY + Math.Abs(val(A, MyN)) * SCLDraw * RL.yDir(A))
                                px2 = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX)
                                g.DrawLine(MyPen, px1, py1, px2, py2)
                                px1 = px2
                                py1 = py2
                                If c = MaxC Then
                                    xk = px2
                                    yk = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY)
                                    Draw_Arrow_FromTo(g, px1, py1, xk, yk, Math.Round(val(A, MyN), 3), False, MyCol, MyFont, MyBrushF)
                                    c = 0
                                End If
                            End If
                        Next
                        ' Nodo finale: posiziona segnale perpendicolare all'asse del muro
                        A = RL.np
                        If RL.yDir(A) <> 0 Then
                            ' xk comes from px2, the x of the last drawn node, which is node np's
                            ' own x because its yDir is not 0 here.
                            xk = px2
                            yk = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY)
                            Draw_Arrow_FromTo(g, px1, py1, xk, yk, Math.Round(val(A, MyN), 3), False, MyCol, MyFont, MyBrushF)
                            If Math.Round(val(A, MyN), 3) <> 0 And Show_MinMax Then
                                If ShowAbsValues = True Then
                                    MyText = Math.Round(Math.Abs(val(A, MyN)), 3)
                                Else
                                    MyText = Math.Round(val(A, MyN), 3)
                                End If
                                Dim yyy As Integer = py1
                                If RL.yDir(A) = -1 Then yyy = yyy - 10
                                g.DrawString(MyText, MyFont, MyBrush, xk, yyy)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Draws one line's diagram, always in the angled style, moving each node by val·SCLDraw along
    ''' BETA. It draws arrows but no labels; values are written by Draw_MinMaxVals_RT_Line
    ''' afterwards. Only xp is checked for Nothing.
    ''' </summary>
    Public Sub Draw_NormalParameter_RT_Line(ByRef g As Graphics, ByVal MyN As Integer, ByRef RL As RT_Line, ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, _
                                ByVal Yo As Double, ByRef BETA As Double, ByRef MyPen As Pen, ByRef MyFont As Font, _
                                ByRef MyBrush As SolidBrush, ByRef MyBrushF As SolidBrush, ByRef val(,) As Double, ByRef MyI As ProjectInformation, Optional ByVal ShowAbsValues As Boolean = False)
        'BETA=0 = perpendicolare all'asse 
        'BETA=90 = parallele all'asse
        Dim px1 As Integer, px2 As Integer, py2 As Integer, py1 As Integer
        Dim ScaleX#, ScaleY#
        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY
        Dim c As Integer, A As Integer
        Dim Angle#
        Dim MaxC As Integer = 10
        Dim i As Integer
        ' i stays 0, so ALFA has a single element equal to BETA, and Angle below is BETA itself.
        Dim ALFA(i) As Double
        For A = 0 To i
            ALFA(A) = BETA
        Next
        ' reversedColor holds the pen's ARGB value unchanged, so arrows share the outline's color.
        Dim reversedColor As Color = Color.FromArgb(MyPen.Color.ToArgb())

        If MyG.ReverseY Then
            Try
                'stresses
                px2 = px1
                py2 = py1
                If RL.xp Is Nothing = False Then

                    A = 0
                    Angle = ALFA(i) ' Angolo di inclinazione
                    Dim L As Double = val(A, MyN) * SCLDraw
                    ' At node 0 the tip goes into px2, py2 and the axis point into px1, py1. The
                    ' pairs swap roles compared with the other routines, but each arrow still runs
                    ' from tip to axis.
                    py2 = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY - L * Math.Sin(Angle))
                    px2 = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX - L * Math.Cos(Angle))
                    ' Freccia perpendicolare all'asse del muro
                    c = 0
                    py1 = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY)
                    px1 = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX)
                    Draw_Arrow_FromTo(g, px2, py2, px1, py1, Math.Round(val(A, MyN), 3), False, reversedColor, MyFont, MyBrushF)

                    ' Disegno dei punti intermedi
                    For A = 1 To RL.np
                        L = val(A, MyN) * SCLDraw
                        c += 1
                        ' The new tip goes into px1, py1 and is then copied to px2, py2 so the
                        ' next segment starts there. px1, py1 are reused as the axis point only
                        ' when an arrow is due.
                        py1 = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY - L * Math.Sin(Angle))
                        px1 = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX - L * Math.Cos(Angle))
                        g.DrawLine(MyPen, px2, py2, px1, py1)
                        py2 = py1
                        px2 = px1
                        If c = MaxC Then
                            px1 = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX)
                            py1 = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY)
                            Draw_Arrow_FromTo(g, px2, py2, px1, py1, Math.Round(val(A, MyN), 3), False, reversedColor, MyFont, MyBrushF)
                            c = 0
                        End If
                    Next
                    ' Nodo finale: posiziona segnale perpendicolare all'asse del muro
                    A = RL.np
                    ' End node: the arrow runs from the tip of node np to its axis point, so node
                    ' np gets a second arrow when np is a multiple of 10.
                    px1 = CInt(Xo + (RL.xp(A) - MyG.Xmin) * ScaleX)
                    py1 = CInt(Yo + (MyG.Ymax - RL.yp(A)) * ScaleY)
                    Draw_Arrow_FromTo(g, px2, py2, px1, py1, Math.Round(val(A, MyN), 3), False, reversedColor, MyFont, MyBrushF)
                End If
            Catch ex As Exception

            End Try
            ' The min/max labels have their own Try after the outline's. An exception in the
            ' outline does not stop them, and one in the labels leaves the outline already drawn.
            If Show_MinMax Then
                Try
                    ' Passes the same line, values, column, scale and angle, so the labels line up
                    ' with the outline just drawn.
                    Call MOD_RT_Wall.Draw_MinMaxVals_RT_Line(g, MyN, RL, val, MyG, SCLDraw, Xo, Yo, True, MyI, BETA, MyI.UnitFy)

                Catch ex As Exception
                End Try
            End If
        End If

    End Sub


End Module
