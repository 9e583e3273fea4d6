Imports HelixPile.MOD_WallResults
Imports System.Numerics
Imports HelixPile.MODgraphs

Partial Module MOD_RT_WALL
    ''' <summary>
    ''' Draws the surcharge diagram for back entry MyN, but only when the graph has ReverseY
    ''' set; otherwise nothing is drawn. xp, yp, xDir and qx must each hold np + 1 entries,
    ''' indexed 0 to np.
    ''' </summary>
    Public Sub Draw_SurchargeStresses_RT_Wall_Back(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallResults, ByRef R As RT_Wall,
                                ByRef MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef Winst As WallInstance)
        Dim iP As Integer
        Dim MyPen As New Pen(Color.Red)
        MyPen.Width = 1
        Dim x1 As Integer
        Dim x2 As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim yR As Integer
        Dim xR As Integer
        Dim yL As Integer
        Dim xL As Integer
        Dim MyFontText As Font = New Font("Arial", 8, FontStyle.Regular)
        Dim solidBrush As New SolidBrush(Color.Black)
        Dim solidBlackBrush As New SolidBrush(Color.Black)
        Dim stringaloadingx As String


        ' SCLX and SCLY scale model coordinates to pixels, while SCLDraw separately scales
        ' load magnitudes into pixel offsets from the wall.
        Dim SCLX As Double = MyG.ScaleX
        Dim SCLY As Double = MyG.ScaleY
        Dim cnt As Integer
        ' An arrow goes on every tenth drawn point so dense diagrams stay readable. Points
        ' with xDir = 0 do not advance the count. With 35 drawn points, arrows fall on points
        ' 10, 20 and 30, plus the first and last.
        Dim MAXCOUNT As Integer = 10

        If MyG.ReverseY = True Then
            yR = Yo + (MyG.Ymax - Winst.Top) * SCLY
            xR = Xo + (MyWW.RES.X - MyG.Xmin) * SCLX
            yL = Yo + (MyG.Ymax - Winst.L) * SCLY
            ' Any exception here, such as an index past the arrays or an Integer overflow, is
            ' swallowed. Whatever was already drawn on g stays, and nothing after the failing
            ' step is drawn.
            Try
                'INIZIALIZZO AL PRIMO PUNTO
                iP = 0
                ' Screen y is flipped from model y. For example, Yo = 50, Ymax = 10, yp = 4
                ' and SCLY = 20 give 50 + 6 * 20 = 170. The Double result is rounded into an
                ' Integer, so a value beyond Integer range throws.
                y1 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(iP)) * SCLY
                x1 = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX
                iP = R.MyResults.BackRT(MyN).np
                'traccio le dime
                yR = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(iP)) * SCLY
                xR = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX

                Dim MyPenGR As New Pen(Color.LightGray, 1)
                MyPenGR.DashStyle = Drawing2D.DashStyle.Dash
                ' Dashed grey reference line from the first to the last point along the wall
                ' back; the load diagram is drawn offset from it.
                g.DrawLine(MyPenGR, x1, y1, xR, yR)
                MyPenGR.Dispose()
                x1 = xR
                y1 = yR

                ' Only the sign of the first point's xDir chooses the branch. When it is 0,
                ' the dashed reference line is all that is drawn.
                If R.MyResults.BackRT(MyN).xDir(0) > 0 Then

                    ' for vale negativo sottrai
                    'allora x2 diventerà x1 - (negativo) 
                    'e sarà più a destra di x1
                    'ed io posizione la freccia del carico più a destra
                    'x2>x1 and x2 val<0

                    'INIZIALIZZO AL PRIMO PUNTO
                    iP = 0
                    y1 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(iP)) * SCLY
                    ' The offset |qx| * SCLDraw * xDir is subtracted from the wall x, so xDir
                    ' > 0 puts the diagram to the left and xDir < 0 to the right. For example,
                    ' qx = -12.5, SCLDraw = 2 and xDir = 1 place the point 25 pixels left of
                    ' the wall point.
                    x1 = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX - Math.Abs(R.MyResults.BackRT(MyN).qx(iP, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(iP)
                    'DEVE ESSERE RIFERITO AL PRIMO DELLA SPEZZATA !!!!!!!!!!!!!!!!!
                    'if ANCHE PER GLI ARROW
                    cnt = 0
                    'DEVE ESSERE RIFERITO AL PRIMO DELLA SPEZZATA !!!!!!!!!!!!!!!!!

                    If R.MyResults.BackRT(MyN).xDir(iP) <> 0 Then
                        'traccio la freccia
                        xR = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX
                        yR = y1
                        ' The arrow runs horizontally from the offset diagram point back to
                        ' the wall point at the same height. It is labelled with qx rounded to
                        ' 3 decimals.
                        Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3), False, Color.Red, MyFontText, solidBlackBrush)
                        xL = x1
                        yL = y1
                        If Show_MinMax = True Then
                            ' The label at the first point shows qx, as the arrow above
                            ' does.
                            stringaloadingx = Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3)
                            g.DrawString(stringaloadingx, MyFontText, solidBrush, xL, yL)
                        End If
                    End If
                    'CICLO DA 1 A (ip-1)
                    For iP = 1 To R.MyResults.BackRT(MyN).np
                        'CONTROLLO DA 0 A NR-1
                        'uno in meno perché l'ultimo è l'apice, il pen chiude già dagli endline al piede
                        If R.MyResults.BackRT(MyN).xDir(iP) <> 0 Then
                            ' Points with xDir = 0 are skipped, so the next drawn segment
                            ' joins straight across from the last drawn point.
                            cnt += 1
                            'LINEA HORIZONTALE PEDICE
                            y2 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(iP)) * SCLY
                            x2 = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX - Math.Abs(R.MyResults.BackRT(MyN).qx(iP, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(iP)
                            'IL MAXIMUM SETTA LA LUNGHEZZA APPARENTE
                            g.DrawLine(MyPen, x1, y1, x2, y2)
                            'LINEA VERTICALE
                            xR = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX - Math.Abs(R.MyResults.BackRT(MyN).qx(iP, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(iP)
                            g.DrawLine(MyPen, x2, y2, xR, y2)
                            'MEMORIZZO L'ULTIMO PUNTO TRACCIATO
                            x1 = x2
                            y1 = y2
                            'AGGIUNGO LA FRECCIA DEL CARICO?
                            If cnt = MAXCOUNT Then

                                xR = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX
                                yR = y1
                                Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3), False, Color.Red, MyFontText, solidBlackBrush)
                                xL = x1
                                yL = y1
                                'RESETTO IL COUNTER
                                cnt = 0
                            End If
                        End If
                    Next
                    'CONTROLLO SETTO NR
                    iP = R.MyResults.BackRT(MyN).np
                    ' Closes the diagram with an arrow at point np. If np was also a tenth
                    ' counted point, a second arrow lands on the same spot.
                    If R.MyResults.BackRT(MyN).xDir(iP) <> 0 Then
                        xR = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX
                        yR = y1
                        Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3), False, Color.Red, MyFontText, solidBlackBrush)
                        xL = x1
                        yL = y1
                        If Show_MinMax = True Then
                            stringaloadingx = Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3)
                            g.DrawString(stringaloadingx, MyFontText, solidBrush, xL, yL)
                        End If
                    End If
                ElseIf R.MyResults.BackRT(MyN).xDir(0) < 0 Then

                    ' Mirror of the branch above. With xDir < 0 the offset is effectively
                    ' added, placing the diagram to the right of the wall.
                    iP = 0
                    y1 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(iP)) * SCLY
                    x1 = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX - Math.Abs(R.MyResults.BackRT(MyN).qx(iP, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(iP)
                    cnt = 0
                    If R.MyResults.BackRT(MyN).xDir(iP) <> 0 Then
                        xR = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX
                        yR = y1
                        Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3), False, Color.Red, MyFontText, solidBlackBrush)
                        xL = x1
                        yL = y1
                        If Show_MinMax = True Then
                            stringaloadingx = Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3)
                            g.DrawString(stringaloadingx, MyFontText, solidBrush, xL, yL)
                        End If
                    End If
                    'CICLO DA 1 A (ip-1)
                    For iP = 1 To R.MyResults.BackRT(MyN).np
                        'CONTROLLO DA 0 A NR-1
                        'uno in meno perché l'ultimo è l'apice, il pen chiude già dagli endline al piede
                        If R.MyResults.BackRT(MyN).xDir(iP) <> 0 Then
                            cnt += 1
                            'LINEA HORIZONTALE PEDICE
                            y2 = Yo + (MyG.Ymax - R.MyResults.BackRT(MyN).yp(iP)) * SCLY
                            x2 = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX - Math.Abs(R.MyResults.BackRT(MyN).qx(iP, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(iP)
                            'IL MAXIMUM SETTA LA LUNGHEZZA APPARENTE
                            g.DrawLine(MyPen, x1, y1, x2, y2)
                            'LINEA VERTICALE
                            xR = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX - Math.Abs(R.MyResults.BackRT(MyN).qx(iP, 0)) * SCLDraw * R.MyResults.BackRT(MyN).xDir(iP)
                            g.DrawLine(MyPen, x2, y2, xR, y2)
                            'MEMORIZZO L'ULTIMO PUNTO TRACCIATO
                            x1 = x2
                            y1 = y2
                            'AGGIUNGO LA FRECCIA DEL CARICO?
                            If cnt = MAXCOUNT Then
                                xR = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX
                                yR = y1
                                Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3), False, Color.Red, MyFontText, solidBlackBrush)
                                xL = x1
                                yL = y1
                                'RESETTO IL COUNTER
                                cnt = 0
                            End If
                        End If
                    Next
                    'CONTROLLO SETTO NR
                    iP = R.MyResults.BackRT(MyN).np
                    If R.MyResults.BackRT(MyN).xDir(iP) <> 0 Then
                        xR = Xo + (R.MyResults.BackRT(MyN).xp(iP) - MyG.Xmin) * SCLX
                        yR = y1
                        Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3), False, Color.Black, MyFontText, solidBlackBrush)
                        xL = x1
                        yL = y1
                        If Show_MinMax = True Then
                            stringaloadingx = Math.Round(R.MyResults.BackRT(MyN).qx(iP, 0), 3)
                            g.DrawString(stringaloadingx, MyFontText, solidBrush, xL, yL)
                        End If
                    End If
                End If


            Catch ex As Exception
            End Try

        End If
        MyPen.Dispose()
        MyFontText.Dispose()
        solidBrush.Dispose()
        solidBlackBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Draws one soil layer's horizontal stress as a stepped line beside RL. Column MyN of vali
    ''' and valj supplies the values, and rows 0 to RL.np must match xp, yp and xDir. There is
    ''' no exception handling here, so a bad index or an overflow reaches the caller.
    ''' </summary>
    Public Sub Draw_HorizontalValStresses_RTline(ByRef RL As RT_Line, ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting,
                          ByRef SCLX As Double, ByRef SCLY As Double, ByRef SCLDRAW As Double, ByRef MyPen As Pen, ByRef MyFont As Font,
                          ByRef MyBrush As Brush, ByRef MyBrushF As Brush, ByRef Xo As Integer, ByRef Yo As Integer, ByRef vali(,) As Double, ByRef valj(,) As Double)
        Dim x1 As Integer
        Dim x2 As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim yR As Integer
        Dim xR As Integer
        Dim yL As Integer
        Dim xL As Integer
        Dim iP As Integer
        Dim stringaloadingx As String
        Dim MAXCOUNT As Integer = 10
        Dim Counter As Integer
        ' A line with no xDir array draws nothing.
        If RL.xDir Is Nothing Then Exit Sub
        If RL.xDir(0) > 0 Then

            ' for vale negativo sottrai
            'allora x2 diventerà x1 - (negativo) 
            'e sarà più a destra di x1
            'ed io posizione la freccia del carico più a destra
            'x2>x1 and x2 val<0

            'INIZIALIZZO AL PRIMO PUNTO
            iP = 0
            y1 = Yo + (MyG.Ymax - RL.yp(iP)) * SCLY
            ' The first offset uses vali, the value shown by its arrow and label.
            x1 = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX -
                                        Math.Abs(vali(iP, MyN)) * SCLDRAW * RL.xDir(iP)
            'DEVE ESSERE RIFERITO AL PRIMO DELLA SPEZZATA !!!!!!!!!!!!!!!!!
            'if ANCHE PER GLI ARROW
            Counter = 0
            'DEVE ESSERE RIFERITO AL PRIMO DELLA SPEZZATA !!!!!!!!!!!!!!!!!

            If RL.xDir(iP) <> 0 Then
                'traccio la freccia
                xR = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX
                yR = y1
                ' When the start value gives no offset, xR equals x1, and the zero-length
                ' arrow is skipped.
                If Not xR = x1 Then Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(vali(iP, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                xL = x1
                yL = y1
                If Show_MinMax = True Then
                    ' Labels are hidden when the value rounds to 0 at 3 decimals, so unloaded
                    ' ends stay unlabelled.
                    If Not Math.Round(vali(iP, MyN), 3) = 0 Then
                        stringaloadingx = Math.Round(vali(iP, MyN), 3)
                        g.DrawString(stringaloadingx, MyFont, MyBrush, xL, yL)
                    End If
                End If
            End If
            'CICLO DA 1 A (ip-1)
            For iP = 1 To RL.np
                'CONTROLLO DA 0 A NR-1
                'uno in meno perché l'ultimo è l'apice, il pen chiude già dagli endline al piede
                If RL.xDir(iP) <> 0 Then
                    Counter += 1
                    'LINEA HORIZONTALE PEDICE
                    y2 = Yo + (MyG.Ymax - RL.yp(iP)) * SCLY
                    ' Each point carries two values at the same depth. The sloping line ends
                    ' at the vali offset, and the horizontal line that follows steps to the
                    ' valj offset, showing a jump at that depth.
                    x2 = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX - Math.Abs(vali(iP, MyN)) * SCLDRAW * RL.xDir(iP)
                    'IL MAXIMUM SETTA LA LUNGHEZZA APPARENTE
                    g.DrawLine(MyPen, x1, y1, x2, y2)
                    'LINEA VERTICALE
                    xR = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX - Math.Abs(valj(iP, MyN)) * SCLDRAW * RL.xDir(iP)
                    g.DrawLine(MyPen, x2, y2, xR, y2)
                    'MEMORIZZO L'ULTIMO PUNTO TRACCIATO
                    x1 = xR
                    y1 = y2
                    'AGGIUNGO LA FRECCIA DEL CARICO?
                    If Counter = MAXCOUNT Then
                        xR = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX
                        yR = y1
                        Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(valj(iP, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                        xL = x1
                        yL = y1
                        'RESETTO IL COUNTER
                        Counter = 0
                    End If
                End If
            Next
            'CONTROLLO SETTO NR
            iP = RL.np
            If RL.xDir(iP) <> 0 Then
                xR = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX
                yR = y1
                Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(valj(iP, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                xL = x1
                yL = y1
                If Show_MinMax = True Then
                    If Not Math.Round(valj(iP, MyN), 3) = 0 Then
                        stringaloadingx = Math.Round(valj(iP, MyN), 3)
                        g.DrawString(stringaloadingx, MyFont, MyBrush, xL, yL)
                    End If
                End If
            End If
        ElseIf RL.xDir(0) < 0 Then
            'INIZIALIZZO AL PRIMO PUNTO
            iP = 0
            ' For a negative direction, valj is used at the first point and vali at the
            ' periodic and final arrows, the reverse of the positive branch.
            y1 = Yo + (MyG.Ymax - RL.yp(iP)) * SCLY
            x1 = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX - Math.Abs(valj(iP, MyN)) * SCLDRAW * RL.xDir(iP)
            'DEVE ESSERE RIFERITO AL PRIMO DELLA SPEZZATA !!!!!!!!!!!!!!!!!
            'if ANCHE PER GLI ARROW
            Counter = 0
            'DEVE ESSERE RIFERITO AL PRIMO DELLA SPEZZATA !!!!!!!!!!!!!!!!!
            If RL.xDir(iP) <> 0 Then
                'traccio la freccia
                xR = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX
                yR = y1
                Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(valj(iP, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                xL = x1
                yL = y1
                If Show_MinMax = True Then
                    If Not Math.Round(valj(iP, MyN), 3) = 0 Then
                        stringaloadingx = Math.Round(valj(iP, MyN), 3)
                        g.DrawString(stringaloadingx, MyFont, MyBrush, xL, yL)
                    End If
                End If
            End If
            'CICLO DA 1 A (ip-1)
            For iP = 1 To RL.np
                'CONTROLLO DA 0 A NR-1
                'uno in meno perché l'ultimo è l'apice, il pen chiude già dagli endline al piede
                If RL.xDir(iP) <> 0 Then
                    Counter += 1
                    'LINEA HORIZONTALE PEDICE
                    y2 = Yo + (MyG.Ymax - RL.yp(iP)) * SCLY
                    x2 = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX - Math.Abs(vali(iP, MyN)) * SCLDRAW * RL.xDir(iP)
                    'IL MAXIMUM SETTA LA LUNGHEZZA APPARENTE
                    g.DrawLine(MyPen, x1, y1, x2, y2)
                    'LINEA VERTICALE
                    xR = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX - Math.Abs(valj(iP, MyN)) * SCLDRAW * RL.xDir(iP)
                    g.DrawLine(MyPen, x2, y2, xR, y2)

                    'MEMORIZZO L'ULTIMO PUNTO TRACCIATO
                    x1 = x2
                    y1 = y2
                    'AGGIUNGO LA FRECCIA DEL CARICO?
                    If Counter = MAXCOUNT Then
                        xR = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX
                        yR = y1
                        Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(vali(iP, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                        xL = x1
                        yL = y1
                        'RESETTO IL COUNTER
                        Counter = 0
                    End If
                End If
            Next
            'CONTROLLO SETTO NR
            iP = RL.np
            If RL.xDir(iP) <> 0 Then
                xR = Xo + (RL.xp(iP) - MyG.Xmin) * SCLX
                yR = y1

                Draw_Arrow_FromTo(g, x1, y1, xR, yR, Math.Round(vali(iP, MyN), 3), False, Color.Black, MyFont, MyBrushF)
                xL = x1
                yL = y1
                If Show_MinMax = True Then
                    If Not Math.Round(vali(iP, MyN), 3) = 0 Then
                        stringaloadingx = Math.Round(vali(iP, MyN), 3)
                        g.DrawString(stringaloadingx, MyFont, MyBrush, xL, yL)
                    End If
                End If
            End If
        End If
    End Sub
End Module
