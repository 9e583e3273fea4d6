' Draws numeric labels for a slab strip's result diagram onto a GDI+ Graphics surface. Each label
' sits at its node, pushed perpendicular to the strip by the scaled value plus a fixed offset.
' PlotValuesLocalMaximaMin reads node coordinates from W and two per-node value arrays, VALI and
' VALJ. OptTypeValSwitch chooses between two modes: labelling the interior peaks of |VALI| plus
' the two ends, or labelling the ends and every node where VALI and VALJ differ. The graph
' settings supply the world-to-pixel scales and the window origin.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Imports HelixPile.GeometRy
Imports HelixPile.General_Functions
Imports HelixPile.Enumerations
Imports MATH = System.Math


Partial Module MOD_DrawHelicalPileResults
    Partial Public Class DrawHelicalPileResults


        ''' <summary>
        ''' W.x, VALI and VALJ must each have at least as many entries as W.y. Any index or drawing
        ''' error is caught by the empty Catch, which silently stops labelling at that point.
        ''' </summary>
        Overloads Shared Sub PlotValuesLocalMaximaMin(ByRef g As Graphics, ByRef W As SlabStripResults, _
                                            ByVal MyG As MODgraphs.GraphSetting, ByVal SCLDraw As Double, _
                                            ByVal Xo As Double, ByVal Yo As Double, _
                                            ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, _
                                            ByRef Offset As Double, _
                                            ByRef VALI() As Double, ByRef VALJ() As Double, _
                                            ByVal iR As Integer, ByRef MyUnit As String, _
                                            ByRef OptTypeValSwitch As Boolean)

            Dim Xp, Yp, Xq, Yq As Double
            Dim iC As Integer
            Dim X1, X2 As Double
            Dim xMax As Double
            Dim xMin As Double
            Dim MyLabel As String

            Dim II As Integer
            Dim JJ As Integer
            Dim XX As Integer
            Dim YY As Integer

            Dim iSgV As Boolean

            Dim angle As Double

            Dim ScaleY As Double
            Dim ScaleX As Double

            ScaleX = MyG.ScaleX
            ScaleY = MyG.ScaleY

            Try

                ' JJ is the index of the last node, so nodes run from 0 to JJ.
                JJ = W.y.GetUpperBound(0)

                ' Turning the end-to-start direction by a quarter turn gives the perpendicular
                ' along which every label is pushed away from the strip.
                angle = FindAnglefromX(W.x(JJ), W.y(JJ), W.x(0), W.y(0))
                angle = angle + MATH.PI / 2

                If OptTypeValSwitch = False Then

                    For iC = 1 To JJ - 1


                        ' A node is labelled only if its |VALI| is strictly larger than both
                        ' neighbours', so a flat plateau gets no label. At node 1 it must also
                        ' beat |VALJ(0)|. For example, with VALI = 1, 5, 2 and VALJ(0) = 6, node 1
                        ' is skipped and the start label below shows 6 instead.
                        If (MATH.Abs(VALI(iC)) > MATH.Abs(VALI(iC - 1))) And (MATH.Abs(VALI(iC)) > MATH.Abs(VALI(iC + 1))) AndAlso (iC <> 1 Or (MATH.Abs(VALI(iC)) > MATH.Abs(VALJ(iC - 1)))) Then


                            ' World y is measured down from MyG.Ymax, so larger y draws higher on
                            ' screen. The value is scaled by SCLDraw only, while Offset uses the
                            ' axis scale. Example with Sin(angle) = 1, Yo = 20, Ymax = 10, y = 4,
                            ' ScaleY = 5, value 3, SCLDraw 2, Offset 1: 20 + 30 + 6 + 5 = 61.
                            ' Assigning to the Integer rounds the pixel position.
                            YY = Yo + (MyG.Ymax - W.y(iC)) * ScaleY + VALI(iC) * SCLDraw * MATH.Sin(angle) + Offset * MATH.Sin(angle) * ScaleY
                            XX = Xo + (W.x(iC) - MyG.Xmin) * ScaleX - VALI(iC) * SCLDraw * MATH.Cos(angle) - Offset * MATH.Cos(angle) * ScaleX

                            ' Math.Round with iR decimals rounds halves to even, so 0.125 with iR
                            ' = 2 shows as 0.12.
                            MyLabel = MATH.Round(VALI(iC), iR) & MyUnit

                            g.DrawString(MyLabel, ModMain.MyFontSmall, Brushes.Black, XX, YY)

                        End If


                    Next

                    If iSgV = False Then

                        iC = 0
                        YY = Yo + (MyG.Ymax - W.y(iC)) * ScaleY + VALJ(iC) * SCLDraw * MATH.Sin(angle) + Offset * MATH.Sin(angle) * ScaleY
                        XX = Xo + (W.x(iC) - MyG.Xmin) * ScaleX - VALJ(iC) * SCLDraw * MATH.Cos(angle) - Offset * MATH.Cos(angle) * ScaleX

                        ' The start label is drawn only if VALJ(0) is non-zero and at least as
                        ' large in size as VALI(1). This pairs with the node 1 test above, so only
                        ' one of those two nodes is labelled.
                        If VALJ(iC) <> 0 And MATH.Abs(VALJ(0)) >= MATH.Abs(VALI(1)) Then
                            MyLabel = MATH.Round(VALJ(iC), iR) & MyUnit
                            g.DrawString(MyLabel, ModMain.MyFontSmall, Brushes.Black, XX, YY)
                        End If


                        iC = JJ
                        YY = Yo + (MyG.Ymax - W.y(iC)) * ScaleY + VALI(iC) * SCLDraw * MATH.Sin(angle) + Offset * MATH.Sin(angle) * ScaleY
                        XX = Xo + (W.x(iC) - MyG.Xmin) * ScaleX - VALI(iC) * SCLDraw * MATH.Cos(angle) - Offset * MATH.Cos(angle) * ScaleX
                        ' A zero end value is left unlabelled.
                        If VALI(iC) <> 0 Then
                            MyLabel = MATH.Round(VALI(iC), iR) & MyUnit
                            g.DrawString(MyLabel, ModMain.MyFontSmall, Brushes.Black, XX, YY)
                        End If

                    Else

                        If VALI(0) <> 0 Then
                            iC = 0
                            YY = Yo + (MyG.Ymax - W.y(iC)) * ScaleY + VALJ(iC) * SCLDraw * MATH.Sin(angle) + Offset * MATH.Sin(angle) * ScaleY
                            XX = Xo + (W.x(iC) - MyG.Xmin) * ScaleX - VALJ(iC) * SCLDraw * MATH.Cos(angle) - Offset * MATH.Cos(angle) * ScaleX
                            MyLabel = MATH.Round(VALJ(iC), iR) & MyUnit
                            g.DrawString(MyLabel, ModMain.MyFontSmall, Brushes.Black, XX, YY)
                        End If

                        iC = JJ
                        YY = Yo + (MyG.Ymax - W.y(iC)) * ScaleY + VALJ(iC) * SCLDraw * MATH.Sin(angle) + Offset * MATH.Sin(angle) * ScaleY
                        XX = Xo + (W.x(iC) - MyG.Xmin) * ScaleX - VALJ(iC) * SCLDraw * MATH.Cos(angle) - Offset * MATH.Cos(angle) * ScaleX
                        If VALJ(iC) <> 0 Then
                            MyLabel = MATH.Round(VALJ(iC), iR) & MyUnit
                            g.DrawString(MyLabel, ModMain.MyFontSmall, Brushes.Black, XX, YY)
                        End If

                    End If

                Else

                    ''''first node 
                    iC = 0
                    ' In this mode the first node is always labelled with VALJ, even when it is
                    ' zero.
                    YY = Yo + (MyG.Ymax - W.y(iC)) * ScaleY + VALJ(iC) * SCLDraw * MATH.Sin(angle) + Offset * MATH.Sin(angle) * ScaleY
                    XX = Xo + (W.x(iC) - MyG.Xmin) * ScaleX - VALJ(iC) * SCLDraw * MATH.Cos(angle) - Offset * MATH.Cos(angle) * ScaleX
                    MyLabel = MATH.Round(VALJ(iC), iR) & MyUnit
                    g.DrawString(MyLabel, ModMain.MyFontSmall, Brushes.Black, XX, YY)


                    For iC = 1 To JJ - 1

                        ' Exact comparison of doubles: a node gets both values drawn only where
                        ' the two arrays disagree. Both labels are placed along the same
                        ' perpendicular, each at its own distance.
                        If VALI(iC) <> VALJ(iC) Then
                            YY = Yo + (MyG.Ymax - W.y(iC)) * ScaleY + VALI(iC) * SCLDraw * MATH.Sin(angle) + Offset * MATH.Sin(angle) * ScaleY
                            XX = Xo + (W.x(iC) - MyG.Xmin) * ScaleX - VALI(iC) * SCLDraw * MATH.Cos(angle) - Offset * MATH.Cos(angle) * ScaleX
                            MyLabel = MATH.Round(VALI(iC), iR) & MyUnit
                            g.DrawString(MyLabel, ModMain.MyFontSmall, Brushes.Black, XX, YY)

                            YY = Yo + (MyG.Ymax - W.y(iC)) * ScaleY + VALJ(iC) * SCLDraw * MATH.Sin(angle) + Offset * MATH.Sin(angle) * ScaleY
                            XX = Xo + (W.x(iC) - MyG.Xmin) * ScaleX - VALJ(iC) * SCLDraw * MATH.Cos(angle) - Offset * MATH.Cos(angle) * ScaleX
                            MyLabel = MATH.Round(VALJ(iC), iR) & MyUnit
                            g.DrawString(MyLabel, ModMain.MyFontSmall, Brushes.Black, XX, YY)
                        End If

                    Next

                    ' The last node is always labelled with VALI, including zero.
                    iC = JJ
                    YY = Yo + (MyG.Ymax - W.y(iC)) * ScaleY + VALI(iC) * SCLDraw * MATH.Sin(angle) + Offset * MATH.Sin(angle) * ScaleY
                    XX = Xo + (W.x(iC) - MyG.Xmin) * ScaleX - VALI(iC) * SCLDraw * MATH.Cos(angle) - Offset * MATH.Cos(angle) * ScaleX
                    MyLabel = MATH.Round(VALI(iC), iR) & MyUnit
                    g.DrawString(MyLabel, ModMain.MyFontSmall, Brushes.Black, XX, YY)

                End If

            Catch ex As Exception

            End Try

        End Sub


    End Class
End Module
