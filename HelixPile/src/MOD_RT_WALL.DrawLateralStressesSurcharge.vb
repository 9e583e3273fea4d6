' Draws lateral stress and lateral surcharge diagrams along the lines of an RT_Wall onto a GDI+
' Graphics surface. Each point is mapped to pixels as Xo + (x - Xmin)·SCLX and Yo + (Ymax -
' y)·SCLY. It is then shifted sideways by the value's magnitude times SCLDRAW, in the direction
' given by xDir. The shifted points are joined into a polyline, and labelled arrows back to the
' line are drawn at the first point, after every tenth drawn point, and at the last point.
' Draw_LateralStresses_RTline handles one line's sxi/sxj values with drawing objects from the
' caller, while Draw_LateralSurcharge_RT_Wall walks every line for its qx values and owns its own
' pen, font and brushes.
Imports System.Math
Imports System.Drawing
Imports STDAFX.Constants
Partial Module MOD_RT_WALL


    ''' <summary>
    ''' Plots the sxi/sxj values of result column MyN for one RT_Line, and draws nothing when xDir
    ''' is Nothing or xDir(0) is zero. The sign of xDir(0) picks a branch, and arrays are read at
    ''' indices 0 to np inclusive. The ByRef pen, font and brushes are used here but neither created
    ''' nor disposed.
    ''' </summary>
    Public Sub Draw_LateralStresses_RTline(ByRef RL As RT_Line, ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef SCLX As Double, ByRef SCLY As Double, ByRef SCLDRAW As Double, ByRef MyPen As Pen, ByRef MyFont As Font, ByRef MyBrush As Brush, ByRef MyBrushF As Brush, ByRef Xo As Integer, ByRef Yo As Integer)

        Dim k, X1, Y1, X2, Y2, X3 As Integer
        Dim T As String
        ' After every MaxNumLine counted points an intermediate arrow is drawn; e.g. np = 25 with
        ' every xDir nonzero gives arrows at k = 0, 10, 20 and 25.
        Dim MaxNumLine As Integer = 10
        'BOTH SIDES
        If RL.xDir IsNot Nothing Then


            'BOTH SIDES
            If RL.xDir(0) > 0 Then 'ACTIVE SIDE 

                '_____FIRST POINT
                k = 0
                ' Screen Y grows downward, so a higher yp gives a smaller Y1; e.g. Yo = 10, Ymax =
                ' 5, yp = 2, SCLY = 20 gives 10 + 3·20 = 70.
                Y1 = CInt(Yo + (MyG.Ymax - RL.yp(k)) * SCLY)
                ' The first offset uses sxi, the value shown by its arrow.
                X1 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX - Abs(RL.sxi(k, MyN)) * SCLDRAW * RL.xDir(k))

                Dim CountbyLine As Integer = 0
                ' xDir(k) is used as a Boolean, so any nonzero direction counts as active and a
                ' zero entry skips that point entirely.
                If RL.xDir(k) Then


                    ' The arrow runs horizontally from the shifted point to the unshifted line;
                    ' e.g. Xo = 50, xp = 2, Xmin = 0, SCLX = 20 gives X2 = 90, and sxi = 3,
                    ' SCLDRAW = 5, xDir = 1 gives X1 = 75, a 15-pixel arrow labelled 3.
                    X2 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX)
                    Y2 = Y1
                    ' Skips the arrow when the offset rounds to zero pixels, which would give a
                    ' zero-length arrow.
                    If X2 <> X1 Then
                        Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(RL.sxi(k, MyN), 3), False, Color.Black, MyFont, MyBrushF)

                    End If

                    ' The rounded Double is converted to Boolean, so the text label appears only
                    ' when the value is nonzero to three decimals.
                    If Show_MinMax AndAlso Math.Round(RL.sxi(k, MyN), 3) Then
                        T = Math.Round(RL.sxi(k, MyN), 3)
                        g.DrawString(T, MyFont, MyBrush, X1, Y1)
                    End If
                End If
                For k = 1 To RL.np
                    If RL.xDir(k) Then
                        CountbyLine = CountbyLine + 1
                        Y2 = CInt(Yo + (MyG.Ymax - RL.yp(k)) * SCLY)
                        ' The polyline reaches each point at its sxj offset; the next line adds a
                        ' horizontal tick at the same height out to the sxi offset, showing the
                        ' jump between the two values there.
                        X2 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX - Abs(RL.sxj(k, MyN)) * SCLDRAW * RL.xDir(k))
                        g.DrawLine(MyPen, X1, Y1, X2, Y2)
                        X3 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX - Abs(RL.sxi(k, MyN)) * SCLDRAW * RL.xDir(k))
                        g.DrawLine(MyPen, X2, Y2, X3, Y2)
                        ' The next segment starts from the sxj end (X2), not from X3.
                        X1 = X2
                        Y1 = Y2
                        ' The intermediate arrow starts at the current polyline end and is
                        ' labelled with sxj.
                        If CountbyLine = MaxNumLine Then
                            X2 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX)
                            Y2 = Y1
                            Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(RL.sxj(k, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                            CountbyLine = 0
                        End If
                    End If

                Next k

                ' After the For loop k equals np + 1, so it is reset to the last valid index
                ' before the closing arrow.
                k = RL.np

                If RL.xDir(k) Then
                    X2 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX)
                    ' Y1 still holds the height of the last point that passed the xDir test, which
                    ' is point np whenever this block runs.
                    Y2 = Y1
                    Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(RL.sxj(k, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                    If Show_MinMax AndAlso Math.Round(RL.sxj(k, MyN), 3) Then
                        T = Math.Round(RL.sxj(k, MyN), 3)
                        g.DrawString(T, MyFont, MyBrush, X1, Y1)
                    End If
                End If


            ElseIf RL.xDir(0) < 0 Then 'ACTIVE SIDE 


                '_____FIRST POINT
                k = 0
                Y1 = CInt(Yo + (MyG.Ymax - RL.yp(k)) * SCLY)
                ' This mirrors the positive branch with sxi and sxj swapped: the first point and
                ' intermediate arrows use sxj, each loop point is reached at sxi and ticks to sxj,
                ' and the closing arrow uses sxi. Here the first arrow is drawn even when its
                ' length is zero pixels.
                X1 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX - Abs(RL.sxj(k, MyN)) * SCLDRAW * RL.xDir(k))

                Dim CountbyLine As Integer = 0
                If RL.xDir(k) Then


                    X2 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX)
                    Y2 = Y1
                    Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(RL.sxj(k, MyN), 3), False, Color.Black, MyFont, MyBrushF)


                    If Show_MinMax AndAlso Math.Round(RL.sxj(k, MyN), 3) Then
                        T = Math.Round(RL.sxj(k, MyN), 3)
                        g.DrawString(T, MyFont, MyBrush, X1, Y1)
                    End If
                End If
                For k = 1 To RL.np
                    If RL.xDir(k) Then
                        CountbyLine = CountbyLine + 1
                        Y2 = CInt(Yo + (MyG.Ymax - RL.yp(k)) * SCLY)
                        X2 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX - Abs(RL.sxi(k, MyN)) * SCLDRAW * RL.xDir(k))
                        g.DrawLine(MyPen, X1, Y1, X2, Y2)
                        X3 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX - Abs(RL.sxj(k, MyN)) * SCLDRAW * RL.xDir(k))
                        g.DrawLine(MyPen, X2, Y2, X3, Y2)
                        X1 = X2
                        Y1 = Y2
                        If CountbyLine = MaxNumLine Then
                            X2 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX)
                            Y2 = Y1
                            Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(RL.sxi(k, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                            CountbyLine = 0
                        End If


                    End If

                Next k

                k = RL.np

                If RL.xDir(k) Then
                    X2 = CInt(Xo + (RL.xp(k) - MyG.Xmin) * SCLX)
                    Y2 = Y1
                    Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(RL.sxi(k, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                    If Show_MinMax AndAlso Math.Round(RL.sxi(k, MyN), 3) Then
                        T = Math.Round(RL.sxi(k, MyN), 3)
                        g.DrawString(T, MyFont, MyBrush, X1, Y1)
                    End If
                End If

            End If

        End If
    End Sub
    ''' <summary>
    ''' Draws the qx values of result column MyN for every RT_Line in R.RL in red. Each point has a
    ''' single value, so there is no horizontal step tick, and lines whose xDir(0) is zero are
    ''' skipped.
    ''' </summary>
    Public Sub Draw_LateralSurcharge_RT_Wall(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByRef R As RT_Wall, MyG As GraphSetting, SCLDraw As Double, Xo As Double, Yo As Double)

        Dim i As Integer
        Dim k As Integer
        ' The pen, font and brushes are created here and released in the Finally block, so they
        ' are freed on every exit path.
        Dim Mypen As New Pen(Color.Red)
        Mypen.Width = 1
        Dim CountbyLine As Integer
        Dim X1, Y1, X2, Y2, X3, Y3 As Integer
        Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
        Dim MyBrush As New SolidBrush(Color.Black) 'BRUSH FOR FONT DRAWSTRING
        Dim MyBrushF As New SolidBrush(Color.Black) 'BRUSH FOR FILL & FONT ARROW
        Dim T As String

        ' The scales come from MyG here, whereas the single-line routine takes them as arguments.
        Dim SCLX As Double = MyG.ScaleX
        Dim SCLY As Double = MyG.ScaleY
        Dim MaxNumLine As Integer = 10
        'CENTER OF THE PILE
        Y3 = CInt(Yo + (MyG.Ymax - MyWW.RES.Top) * SCLY)
        X3 = CInt(Xo + (MyWW.RES.x - MyG.Xmin) * SCLX)
        Dim YS As Integer = CInt(Yo + (MyG.Ymax - MyWW.RES.L) * SCLY)
        ' Any exception while drawing ends the loop at the current line. The empty Catch discards
        ' it, and lines already drawn stay on g.
        Try
            X1 = X3
            Y1 = Y3
            For i = 0 To R.RL.GetUpperBound(0)
                If R.RL(i).xDir(0) > 0 Then 'ACTIVE SIDE 

                    '_____FIRST POINT
                    k = 0
                    Y1 = CInt(Yo + (MyG.Ymax - R.RL(i).yp(k)) * SCLY)
                    X1 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX - Abs(R.RL(i).qx(k, MyN)) * SCLDraw * R.RL(i).xDir(k))

                    CountbyLine = 0
                    If R.RL(i).xDir(k) Then

                        X2 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX)
                        Y2 = Y1
                        Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(R.RL(i).qx(k, MyN), 3), False, Color.Red, MyFont, MyBrushF)


                        ' The label test uses the unrounded qx, so a value such as 0.0001 still
                        ' gets a label, which reads 0.
                        If Show_MinMax AndAlso R.RL(i).qx(k, MyN) <> 0 Then
                            T = Math.Round(R.RL(i).qx(k, MyN), 3)
                            g.DrawString(T, MyFont, MyBrush, X1, Y1)
                        End If
                    End If


                    For k = 1 To R.RL(i).np
                        If R.RL(i).xDir(k) Then
                            CountbyLine = CountbyLine + 1
                            Y2 = CInt(Yo + (MyG.Ymax - R.RL(i).yp(k)) * SCLY)
                            ' Each point's offset uses the same qx as its arrow, and the segment
                            ' joins the previous shifted point directly.
                            X2 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX - Abs(R.RL(i).qx(k, MyN)) * SCLDraw * R.RL(i).xDir(k))
                            g.DrawLine(Mypen, X1, Y1, X2, Y2)
                            X1 = X2
                            Y1 = Y2
                            If CountbyLine = MaxNumLine Then
                                X2 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX)
                                Y2 = Y1
                                Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(R.RL(i).qx(k, MyN), 3), False, Color.Red, MyFont, MyBrushF)
                                CountbyLine = 0
                            End If
                        End If
                    Next k

                    ' After the For loop k equals np + 1, so it is reset to np before the closing
                    ' arrow.
                    k = R.RL(i).np


                    If R.RL(i).xDir(k) Then
                        X2 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX)
                        Y2 = Y1
                        Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(R.RL(i).qx(k, MyN), 3), False, Color.Red, MyFont, MyBrushF)
                        If Show_MinMax AndAlso R.RL(i).qx(k, MyN) <> 0 Then
                            T = Math.Round(R.RL(i).qx(k, MyN), 3)
                            g.DrawString(T, MyFont, MyBrush, X1, Y1)
                        End If
                    End If


                ElseIf R.RL(i).xDir(0) < 0 Then 'ACTIVE SIDE 

                    '_____FIRST POINT
                    k = 0
                    Y1 = CInt(Yo + (MyG.Ymax - R.RL(i).yp(k)) * SCLY)
                    ' This computes exactly as the positive branch does; the sign of xDir alone
                    ' moves the offset to the other side of the line.
                    X1 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX - Abs(R.RL(i).qx(k, MyN)) * SCLDraw * R.RL(i).xDir(k))

                    CountbyLine = 0
                    If R.RL(i).xDir(k) Then

                        X2 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX)
                        Y2 = Y1
                        Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(R.RL(i).qx(k, MyN), 3), False, Color.Red, MyFont, MyBrushF)


                        If Show_MinMax AndAlso R.RL(i).qx(k, MyN) <> 0 Then
                            T = Math.Round(R.RL(i).qx(k, MyN), 3)
                            g.DrawString(T, MyFont, MyBrush, X1, Y1)
                        End If
                    End If

                    For k = 1 To R.RL(i).np
                        If R.RL(i).xDir(k) Then
                            CountbyLine = CountbyLine + 1
                            Y2 = CInt(Yo + (MyG.Ymax - R.RL(i).yp(k)) * SCLY)
                            X2 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX - Abs(R.RL(i).qx(k, MyN)) * SCLDraw * R.RL(i).xDir(k))
                            g.DrawLine(Mypen, X1, Y1, X2, Y2)
                            X1 = X2
                            Y1 = Y2
                            If CountbyLine = MaxNumLine Then
                                X2 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX)
                                Y2 = Y1
                                Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(R.RL(i).qx(k, MyN), 3), False, Color.Red, MyFont, MyBrushF)
                                CountbyLine = 0
                            End If
                        End If
                    Next k

                    k = R.RL(i).np

                    If R.RL(i).xDir(k) Then
                        X2 = CInt(Xo + (R.RL(i).xp(k) - MyG.Xmin) * SCLX)
                        Y2 = Y1
                        Draw_Arrow_FromTo(g, X1, Y1, X2, Y2, Math.Round(R.RL(i).qx(k, MyN), 3), False, Color.Red, MyFont, MyBrushF)
                        If Show_MinMax AndAlso R.RL(i).qx(k, MyN) <> 0 Then
                            T = Math.Round(R.RL(i).qx(k, MyN), 3)
                            g.DrawString(T, MyFont, MyBrush, X1, Y1)
                        End If
                    End If


                End If

            Next i


        Catch ex As Exception
        Finally
            Mypen.Dispose()
            MyFont.Dispose()
            MyBrush.Dispose()
            MyBrushF.Dispose()
        End Try
    End Sub


End Module
