' Draws result diagrams along a pile polyline on a GDI+ Graphics surface. Each station's value is
' plotted away from an offset axis line; the region between the axis and the value curve is filled
' with a translucent colour and outlined, and selected values are written as text labels. The two
' Draw_Pile_ entry points copy one StressPoint array into paired I/J arrays and pass them to
' Draw_Along_Points. Draw_Along_Points builds a GraphicsPath and then calls
' PlotValuesLocalMaximaMin for the labels; the _Perp pair does the same but shifts values
' horizontally only. Every routine maps model X/Z to pixels with the GraphSetting scales, Xmin and
' Ymax plus the origin Xo/Yo, and reads shared state such as DrawResultsSettings,
' ShowTransparentLevel and ShowTransparentModel. Errors are swallowed, so bad input leaves a
' diagram partly or wholly undrawn with no exception reaching the caller.
Imports System.Drawing.Drawing2D
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MODgraphs

Partial Module MOD_DrawHelicalPileResults

    Partial Public Class DrawHelicalPileResults

#Region "DrawShear_Moment_Axial_G_DraKc"

        'draw results shear force
        Public Shared Sub Draw_Pile_SideShear(ByRef g As System.Drawing.Graphics,
                                              ByVal MyN As Integer,
                                              ByRef W As MOD_HelicalPileResults.StressPoint,
                                              ByVal MyG As GraphSetting, ByVal SCLDraw As Double,
                                              ByVal Xo As Double, ByVal Yo As Double,
                                              ByRef MyFillBrush As SolidBrush,
                                              ByRef Offset As Double)

            ' Any error raised in this sub jumps to err_ and the sub simply returns. That covers
            ' copying the array, indexing DrawResultsSettings, or reading the project rounding and
            ' unit. Errors during the drawing itself are caught inside Draw_Along_Points.
            On Error GoTo err_

            Dim n, i, j As Integer

            ' VALI and VALJ get n+1 entries (0..n), one per station. Both get the same value, so
            ' each station is a single point on the curve rather than a step. Example: tf_shaft
            ' with upper bound 4 gives five stations.
            n = W.tf_shaft.GetUpperBound(0)
            Dim VALI(n) As Double
            Dim VALJ(n) As Double
            For i = 0 To n
                VALI(i) = W.tf_shaft(i)
                VALJ(i) = W.tf_shaft(i)
            Next

            ' This overload has no OptFill, so the diagram is closed against the offset axis and
            ' filled. OptTypeValSwitch False selects peak-only labels and Show_MinMaxB True asks
            ' for them. RoundF becomes the number of decimals in each label and UnitS the text
            ' appended to it.
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush,
                              DrawResultsSettings(44).MyPen,
                              Offset, VALI, VALJ,
                              MOD_3D_Project.GeneralInfo().RoundF, Project3D.GeneralInfo.UnitS, False, True)

err_:
        End Sub

        'draw results Su or c
        Public Shared Sub Draw_Pile_SuOrC(ByRef g As System.Drawing.Graphics,
                                              ByVal MyN As Integer,
                                              ByRef W As MOD_HelicalPileResults.StressPoint,
                                              ByVal MyG As GraphSetting, ByVal SCLDraw As Double,
                                              ByVal Xo As Double, ByVal Yo As Double,
                                              ByRef MyFillBrush As SolidBrush,
                                              ByRef Offset As Double)

            ' Any error raised here, including one while copying W.c, jumps to err_ and the sub
            ' returns without drawing.
            On Error GoTo err_

            Dim n, i, j As Integer

            ' The array size comes from W.tf_shaft while the values come from W.c. W.c therefore
            ' needs at least as many entries; with fewer, the index error sends control to err_
            ' and nothing is drawn.
            n = W.tf_shaft.GetUpperBound(0)
            Dim VALI(n) As Double
            Dim VALJ(n) As Double
            For i = 0 To n
                VALI(i) = W.c(i)
                VALJ(i) = W.c(i)
            Next

            ' Same call as the side-shear diagram apart from the pen taken from
            ' DrawResultsSettings slot 48.
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush,
                              DrawResultsSettings(48).MyPen,
                              Offset, VALI, VALJ,
                              MOD_3D_Project.GeneralInfo().RoundF, Project3D.GeneralInfo.UnitS, False, True)

err_:
        End Sub

#End Region

#Region "Draw_Graph_Array_Value_of_Point"

        'draw a set of value (point I and J are the same value)
        Public Shared Sub Draw_Along_Points(ByRef g As System.Drawing.Graphics,
                                             ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As GraphSetting,
                                             ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double,
                                             ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double,
                                             ByRef VALI() As Double, ByRef VALJ() As Double,
                                             ByVal iR As Integer, ByVal MyUnit As String,
                                             ByRef OptTypeValSwitch As Boolean, ByRef Show_MinMaxB As Boolean)

            Dim TeMyFont As System.Drawing.Font = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
            Dim TeMyBrush As SolidBrush = New SolidBrush(Color.Black)
            Dim TeMyBrush2 As SolidBrush = New SolidBrush(Color.Black)

            ' Screen coordinates are Integer, so each Double expression assigned to them is
            ' rounded to a whole pixel on assignment, with halves going to the even neighbour.
            Dim i, zj, xj, n As Integer, Zi As Integer, Xi As Integer, ZjI As Integer, XjI As Integer

            Dim MyScalex As Double = MyG.ScaleX
            Dim MyScaley As Double = MyG.ScaleY
            Dim Path As New GraphicsPath()

            Try
                ' n comes from VALI, so W.X and W.Z must have at least n+1 entries, or the
                ' exception is caught below and nothing is drawn.
                n = VALI.GetUpperBound(0)
                ' The angle is taken from the last station to the first, so one direction serves
                ' the whole pile. Adding π/2 turns it a quarter turn. Every value and the Offset
                ' are then pushed along (−cos, +sin) of that angle in screen space.
                Dim MyAngleZSkew As Double = FindAnglefromX(W.X(n), W.Z(n), W.X(0), W.Z(0))
                MyAngleZSkew += Math.PI / 2

                i = 0
                ' Start on the baseline at station 0, i.e. the pile point shifted by Offset only.
                ' Screen y is Yo + (Ymax − Z)·ScaleY, so larger Z plots higher; screen x is Xo +
                ' (X − Xmin)·ScaleX. Offset is in model units and scaled by ScaleX/ScaleY, whereas
                ' value·SCLDraw is added directly as pixels. Example: Yo=20, Ymax=10, Z=4,
                ' ScaleY=5, Offset=0 gives ZjI = 20 + 6·5 = 50.
                ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - Offset * Math.Cos(MyAngleZSkew) * MyScalex


                ' Each station adds two segments: from the previous end to the VALI point, then on
                ' to the VALJ point. When VALI(i) equals VALJ(i) the second segment has zero
                ' length; otherwise it draws a jump at that station. Example: with the angle at π
                ' (cos −1, sin 0), VALI=3 and SCLDraw=4 move the point 12 pixels to the right.
                For i = 0 To n
                    zj = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALI(i) * SCLDraw * Math.Sin(MyAngleZSkew) + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                    xj = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw * Math.Cos(MyAngleZSkew) - Offset * Math.Cos(MyAngleZSkew) * MyScalex
                    Path.AddLine(XjI, ZjI, xj, zj)
                    Zi = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALJ(i) * SCLDraw * Math.Sin(MyAngleZSkew) + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                    Xi = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw * Math.Cos(MyAngleZSkew) - Offset * Math.Cos(MyAngleZSkew) * MyScalex
                    Path.AddLine(xj, zj, Xi, Zi)
                    XjI = Xi
                    ZjI = Zi
                Next
                ' Return from the last values to station n on the baseline. GraphicsPath joins the
                ' previous end (the VALJ point) to this segment's start (the VALI point) with a
                ' connecting line, so a step at the last station is still closed.
                i = n
                ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - Offset * Math.Cos(MyAngleZSkew) * MyScalex
                Path.AddLine(xj, zj, XjI, ZjI)

                ' Closing adds the segment from station n's baseline back to station 0's baseline.
                ' The result is one polygon bounded by the offset axis and the value curve, which
                ' FillPath needs.
                Path.CloseFigure()

                ' The level passed to ReturnColor is at least 25, whatever ShowTransparentLevel
                ' holds. ReturnColor combines it with ShowTransparentModel and the caller's fill
                ' colour to give the fill colour.
                Dim TrValueAv As Integer = Math.Max(ShowTransparentLevel, 25)
                TeMyBrush.Color = ReturnColor(ShowTransparentModel, TrValueAv, MyFillBrush.Color)

                ' Fill first, then outline, so the pen line stays on top of the translucent fill.
                g.FillPath(TeMyBrush, Path)
                g.DrawPath(MyPen, Path)

            Catch ex As Exception

            End Try

            ' Disposal sits after the Try, and the Catch swallows every exception, so it runs
            ' whether or not drawing failed. MyPen and MyFillBrush belong to the caller and are
            ' left alone.
            Path.Dispose()
            TeMyBrush2.Dispose()
            TeMyBrush.Dispose()
            TeMyFont.Dispose()

            ' Labels are drawn after disposal and after the diagram, so they sit above the fill.
            ' The label routine takes its station count from W.Z, not from VALI.
            If Show_MinMaxB = True Then
                PlotValuesLocalMaximaMin(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)
            End If

        End Sub

        'draw a set of value (point I and J are the same value) Perp
        Public Shared Sub Draw_Along_Points_Perp(ByRef g As System.Drawing.Graphics,
                                             ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As GraphSetting,
                                             ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double,
                                             ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double,
                                             ByRef VALI() As Double, ByRef VALJ() As Double,
                                             ByVal iR As Integer, ByVal MyUnit As String,
                                             ByRef OptTypeValSwitch As Boolean, ByRef Show_MinMaxB As Boolean)

            Dim TeMyFont As System.Drawing.Font = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
            Dim TeMyBrush As SolidBrush = New SolidBrush(Color.Black)
            Dim TeMyBrush2 As SolidBrush = New SolidBrush(Color.Black)

            Dim i, zj, xj, n As Integer, Zi As Integer, Xi As Integer, ZjI As Integer, XjI As Integer

            Dim MyScalex As Double = MyG.ScaleX
            Dim MyScaley As Double = MyG.ScaleY
            Dim Path As New GraphicsPath()

            Try
                ' n comes from VALI, so W.X and W.Z need at least n+1 entries, or the swallowed
                ' exception leaves nothing drawn.
                n = VALI.GetUpperBound(0)
                ' Same whole-pile angle as Draw_Along_Points, but here only the Offset follows it.
                Dim MyAngleZSkew As Double = FindAnglefromX(W.X(n), W.Z(n), W.X(0), W.Z(0))
                MyAngleZSkew += Math.PI / 2

                i = 0
                ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - Offset * Math.Cos(MyAngleZSkew) * MyScalex


                For i = 0 To n
                    ' Here the value moves the point only along screen x: positive values shift it
                    ' value·SCLDraw pixels to the left. Screen y stays on the station's baseline,
                    ' so zj and Zi are equal and the diagram lies horizontally whatever the pile's
                    ' inclination. Example: Xo=10, X=5, Xmin=0, ScaleX=2, VALI=3, SCLDraw=4,
                    ' Offset=0 gives xj = 10 + 10 − 12 = 8.
                    zj = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                    xj = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew)
                    Path.AddLine(XjI, ZjI, xj, zj)
                    Zi = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                    Xi = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew)
                    Path.AddLine(xj, zj, Xi, Zi)
                    XjI = Xi
                    ZjI = Zi
                Next
                i = n
                ' Close back to the baseline at station n, as in Draw_Along_Points, so the filled
                ' area runs from the offset axis to the horizontal values.
                ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - Offset * Math.Cos(MyAngleZSkew) * MyScalex
                Path.AddLine(xj, zj, XjI, ZjI)

                Path.CloseFigure()

                ' Same fill rule: the level is at least 25, then combined with
                ' ShowTransparentModel and the caller's colour by ReturnColor.
                Dim TrValueAv As Integer = Math.Max(ShowTransparentLevel, 25)
                TeMyBrush.Color = ReturnColor(ShowTransparentModel, TrValueAv, MyFillBrush.Color)

                g.FillPath(TeMyBrush, Path)
                g.DrawPath(MyPen, Path)

            Catch ex As Exception

            End Try

            ' Runs whether or not drawing failed, since the Catch swallows every exception.
            Path.Dispose()
            TeMyBrush2.Dispose()
            TeMyBrush.Dispose()
            TeMyFont.Dispose()

            If Show_MinMaxB = True Then
                ' The matching _Perp label routine places its text with the same horizontal-only
                ' shift, so the labels land on this curve.
                PlotValuesLocalMaximaMin_Perp(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)
            End If

        End Sub

        'draw a set of value (point I and J are the same value,  OptFill is used for plotting values guts/delta and refirge only at the tip)
        Public Shared Sub Draw_Along_Points(ByRef g As System.Drawing.Graphics,
                                             ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As GraphSetting,
                                             ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double,
                                             ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double,
                                             ByRef VALI() As Double, ByRef VALJ() As Double,
                                             ByVal iR As Integer, ByVal MyUnit As String,
                                             ByRef OptTypeValSwitch As Boolean, ByRef Show_MinMaxB As Boolean,
                                             ByVal OptFill As Boolean)

            Dim TeMyFont As System.Drawing.Font = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)
            Dim TeMyBrush As SolidBrush = New SolidBrush(Color.Black)
            Dim TeMyBrush2 As SolidBrush = New SolidBrush(Color.Black)

            Dim i, zj, xj, n As Integer, Zi As Integer, Xi As Integer, ZjI As Integer, XjI As Integer

            Dim MyScalex As Double = MyG.ScaleX
            Dim MyScaley As Double = MyG.ScaleY
            Dim Path As New GraphicsPath()

            Try
                ' n comes from VALI; W.X and W.Z need at least n+1 entries.
                n = VALI.GetUpperBound(0)
                Dim MyAngleZSkew As Double = FindAnglefromX(W.X(n), W.Z(n), W.X(0), W.Z(0))
                MyAngleZSkew += Math.PI / 2

                ' With OptFill the path starts on the baseline at station 0, as in the filled
                ' overload. Without it, the path starts on the VALI point of station 1, so the
                ' first segment runs from station 1 to station 0's value point before the loop
                ' walks forward. That branch reads index 1, so fewer than two stations throws, and
                ' the swallowed exception leaves nothing drawn.
                If OptFill = True Then
                    i = 0
                    ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                    XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - Offset * Math.Cos(MyAngleZSkew) * MyScalex
                Else
                    i = 1
                    ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALI(i) * SCLDraw * Math.Sin(MyAngleZSkew) + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                    XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw * Math.Cos(MyAngleZSkew) - Offset * Math.Cos(MyAngleZSkew) * MyScalex
                End If

                For i = 0 To n
                    zj = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALI(i) * SCLDraw * Math.Sin(MyAngleZSkew) + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                    xj = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw * Math.Cos(MyAngleZSkew) - Offset * Math.Cos(MyAngleZSkew) * MyScalex
                    Path.AddLine(XjI, ZjI, xj, zj)
                    Zi = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALJ(i) * SCLDraw * Math.Sin(MyAngleZSkew) + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                    Xi = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw * Math.Cos(MyAngleZSkew) - Offset * Math.Cos(MyAngleZSkew) * MyScalex
                    Path.AddLine(xj, zj, Xi, Zi)
                    XjI = Xi
                    ZjI = Zi
                Next

                ' Only the filled form returns to the baseline and closes. The unfilled form stays
                ' an open polyline through the value points.
                If OptFill = True Then
                    i = n
                    ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew) * MyScaley
                    XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - Offset * Math.Cos(MyAngleZSkew) * MyScalex
                    Path.AddLine(xj, zj, XjI, ZjI)
                End If

                If OptFill = True Then Path.CloseFigure()
                If OptFill = True Then
                    ' Fill level is at least 25 and coloured by ReturnColor from
                    ' ShowTransparentModel and the caller's brush colour.
                    Dim TrValueAv As Integer = Math.Max(ShowTransparentLevel, 25)
                    TeMyBrush.Color = ReturnColor(ShowTransparentModel, TrValueAv, MyFillBrush.Color)
                    g.FillPath(TeMyBrush, Path)
                End If
                ' The outline is drawn in both modes; without OptFill it is the only output.
                g.DrawPath(MyPen, Path)

            Catch ex As Exception

            End Try

            ' Runs after success or a swallowed exception alike; the caller's pen and brush are
            ' not disposed.
            Path.Dispose()
            TeMyBrush2.Dispose()
            TeMyBrush.Dispose()
            TeMyFont.Dispose()

            ' Labels come from the non-perp routine, whose positions follow the same rotated
            ' normal as this curve.
            If Show_MinMaxB = True Then
                PlotValuesLocalMaximaMin(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)
            End If

        End Sub

        'plot max min values and local maxima in VAL (Point i will have Value I while point j will have VALJ. usually point i and j have the same value except for diaphragm... just use valI)
        Public Overloads Shared Sub PlotValuesLocalMaximaMin(ByRef g As System.Drawing.Graphics, ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As GraphSetting,
                                                   ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double,
                                             ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double,
                                             ByRef VALI() As Double, ByRef VALJ() As Double,
                                             ByVal iR As Integer, ByRef MyUnit As String, ByRef OptTypeValSwitch As Boolean)
            'VAL(0 to N)   i=0 j=N all values of interest for a segment of pile
            'Point i will have Value I while point j will have VALJ. usually point i and j have the same value except for diaphragm... just use valI

            Dim i, zj, xj, n As Integer, Zi As Integer, Xi As Integer, ZjI As Integer, XjI As Integer

            Dim MyScalex As Double = MyG.ScaleX
            Dim MyScaley As Double = MyG.ScaleY

            Dim TxtU As String, OptNv2 As Boolean

            Try
                ' n comes from W.Z, so VALI and VALJ need at least n+1 entries. Fewer raises an
                ' index error that the Catch swallows, dropping every label not yet drawn.
                n = W.Z.GetUpperBound(0)
                ' Same whole-pile angle as the curve, so each label lands on the plotted value
                ' point.
                Dim MyAngleZSkew2 As Double = FindAnglefromX(W.X(n), W.Z(n), W.X(0), W.Z(0))
                MyAngleZSkew2 += Math.PI / 2 ' without skew

                'plot both I and J type values
                If OptTypeValSwitch = False Then 'only show peack
                    ' An interior station gets a label only when |VALI(i)| is strictly larger than
                    ' both neighbours' |VALI|. At i=1 it must also exceed |VALJ(0)|, the value the
                    ' curve shows at station 0. Example: VALI = {0, 5, 3, 7, 2} with VALJ(0)=0
                    ' labels 5 and 7; a plateau such as {1, 4, 4, 1} labels neither 4.
                    For i = 1 To n - 1
                        If (Math.Abs(VALI(i)) > Math.Abs(VALI(i - 1)) And Math.Abs(VALI(i)) > Math.Abs(VALI(i + 1))) AndAlso (i <> 1 Or Math.Abs(VALI(i)) > Math.Abs(VALJ(i - 1))) Then
                            ' The label's top-left corner is placed at the value point, using the
                            ' same mapping as Draw_Along_Points, so the text starts at the tip of
                            ' the peak.
                            ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALI(i) * SCLDraw * Math.Sin(MyAngleZSkew2) + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                            XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw * Math.Cos(MyAngleZSkew2) - Offset * Math.Cos(MyAngleZSkew2) * MyScalex
                            'write value
                            TxtU = Math.Round(VALI(i), iR) & MyUnit
                            ' Math.Round keeps iR decimals and rounds halves to even by default
                            ' (with iR=0, 2.5 shows as 2). The number is then joined to MyUnit as
                            ' text.
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                    Next

                    If OptNv2 = False Then
                        ' Station 0 gets VALJ(0) only when it is nonzero and at least as large in
                        ' size as |VALI(1)|. VB's And evaluates both sides, so VALI(1) is always
                        ' read and a single-station array throws here.
                        i = 0
                        ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALJ(i) * SCLDraw * Math.Sin(MyAngleZSkew2) + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                        XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw * Math.Cos(MyAngleZSkew2) - Offset * Math.Cos(MyAngleZSkew2) * MyScalex
                        If VALJ(i) <> 0 And Math.Abs(VALJ(0)) >= Math.Abs(VALI(1)) Then
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                        ' The far end gets VALJ(n) whenever it is nonzero, with no comparison
                        ' against station n−1.
                        i = n
                        ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALJ(i) * SCLDraw * Math.Sin(MyAngleZSkew2) + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                        XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw * Math.Cos(MyAngleZSkew2) - Offset * Math.Cos(MyAngleZSkew2) * MyScalex
                        If VALJ(i) <> 0 Then
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                    Else
                        ' This branch labels station 0 when VALI(0) is nonzero, yet places and
                        ' prints VALJ(0), and skips the neighbour comparison.
                        If VALI(0) <> 0 Then
                            i = 0
                            ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALJ(i) * SCLDraw * Math.Sin(MyAngleZSkew2) + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                            XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw * Math.Cos(MyAngleZSkew2) - Offset * Math.Cos(MyAngleZSkew2) * MyScalex
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                        ' Far end as above: VALJ(n) is labelled whenever nonzero.
                        i = n
                        ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALJ(i) * SCLDraw * Math.Sin(MyAngleZSkew2) + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                        XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw * Math.Cos(MyAngleZSkew2) - Offset * Math.Cos(MyAngleZSkew2) * MyScalex
                        If VALJ(i) <> 0 Then
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                    End If

                Else    'show both type

                    ' In this mode both ends are always labelled, even at zero: VALJ at station 0
                    ' and VALI at station n.
                    i = 0
                    ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALJ(i) * SCLDraw * Math.Sin(MyAngleZSkew2) + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                    XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw * Math.Cos(MyAngleZSkew2) - Offset * Math.Cos(MyAngleZSkew2) * MyScalex
                    'write value
                    TxtU = Math.Round(VALJ(i), iR) & MyUnit
                    g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)

                    For i = 1 To n - 1
                        If VALI(i) <> VALJ(i) Then
                            ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALI(i) * SCLDraw * Math.Sin(MyAngleZSkew2) + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                            XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw * Math.Cos(MyAngleZSkew2) - Offset * Math.Cos(MyAngleZSkew2) * MyScalex
                            'write value
                            TxtU = Math.Round(VALI(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                            ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALJ(i) * SCLDraw * Math.Sin(MyAngleZSkew2) + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                            XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw * Math.Cos(MyAngleZSkew2) - Offset * Math.Cos(MyAngleZSkew2) * MyScalex
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                    Next
                    ' The last station uses VALI(n), the first value of that station rather than
                    ' its J value.
                    i = n
                    ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + VALI(i) * SCLDraw * Math.Sin(MyAngleZSkew2) + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                    XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw * Math.Cos(MyAngleZSkew2) - Offset * Math.Cos(MyAngleZSkew2) * MyScalex
                    'write value
                    TxtU = Math.Round(VALI(i), iR) & MyUnit
                    g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)

                End If

            Catch ex As Exception

            End Try
        End Sub

        'plot max min values and local maxima in VAL (Point i will have Value I while point j will have VALJ. usually point i and j have the same value except for diaphragm... just use valI)
        Public Shared Sub PlotValuesLocalMaximaMin_Perp(ByRef g As System.Drawing.Graphics, ByRef W As MOD_HelicalPileResults.StressPoint, ByVal MyG As GraphSetting,
                                                   ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double,
                                             ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen, ByRef Offset As Double,
                                             ByRef VALI() As Double, ByRef VALJ() As Double,
                                             ByVal iR As Integer, ByRef MyUnit As String, ByRef OptTypeValSwitch As Boolean)
            'VAL(0 to N)   i=0 j=N all values of interest for a segment of pile
            'Point i will have Value I while point j will have VALJ. usually point i and j have the same value except for diaphragm... just use valI

            Dim i, zj, xj, n As Integer, Zi As Integer, Xi As Integer, ZjI As Integer, XjI As Integer

            Dim MyScalex As Double = MyG.ScaleX
            Dim MyScaley As Double = MyG.ScaleY

            Dim TxtU As String, OptNv2 As Boolean

            Try
                ' n comes from W.Z, so VALI and VALJ need at least n+1 entries; an index error is
                ' swallowed and stops further labels.
                n = W.Z.GetUpperBound(0)
                ' The angle only shifts labels by Offset here; values move labels along screen x
                ' alone, matching Draw_Along_Points_Perp.
                Dim MyAngleZSkew2 As Double = FindAnglefromX(W.X(n), W.Z(n), W.X(0), W.Z(0))
                MyAngleZSkew2 += Math.PI / 2 ' without skew

                'plot both I and J type values
                If OptTypeValSwitch = False Then
                    For i = 1 To n - 1
                        ' Same peak test as PlotValuesLocalMaximaMin: strictly larger |VALI| than
                        ' both neighbours, and at i=1 also larger than |VALJ(0)|.
                        If (Math.Abs(VALI(i)) > Math.Abs(VALI(i - 1)) And Math.Abs(VALI(i)) > Math.Abs(VALI(i + 1))) AndAlso (i <> 1 Or Math.Abs(VALI(i)) > Math.Abs(VALJ(i - 1))) Then
                            ' The label stays on the station's baseline height and moves left by
                            ' value·SCLDraw pixels, the same point the perp curve passes through.
                            ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                            XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew2)
                            'write value
                            TxtU = Math.Round(VALI(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                    Next

                    If OptNv2 = False Then
                        ' Station 0 is labelled when VALJ(0) is nonzero and not smaller in size
                        ' than |VALI(1)|. Both And operands are evaluated, so index 1 must exist.
                        i = 0
                        ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                        XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew2)
                        If VALJ(i) <> 0 And Math.Abs(VALJ(0)) >= Math.Abs(VALI(1)) Then
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                        ' The far end is labelled with VALJ(n) whenever it is nonzero.
                        i = n
                        ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                        XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew2)
                        If VALJ(i) <> 0 Then
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                    Else
                        ' This branch labels station 0 with VALJ(0) when VALI(0) is nonzero, with
                        ' no neighbour comparison.
                        If VALI(0) <> 0 Then
                            i = 0
                            ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                            XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew2)
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                        i = n
                        ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                        XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew2)
                        If VALJ(i) <> 0 Then
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                    End If
                Else    'show both type

                    ' Both ends are always labelled, VALJ at station 0 and VALI at station n.
                    ' Interior stations get labels only where VALI and VALJ differ.
                    i = 0
                    ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                    XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew2)
                    'write value
                    TxtU = Math.Round(VALJ(i), iR) & MyUnit
                    g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)

                    For i = 1 To n - 1
                        ' A step gets two labels at the same height, each shifted horizontally by
                        ' its own value.
                        If VALI(i) <> VALJ(i) Then
                            ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                            XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew2)
                            'write value
                            TxtU = Math.Round(VALI(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                            ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                            XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALJ(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew2)
                            'write value
                            TxtU = Math.Round(VALJ(i), iR) & MyUnit
                            g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)
                        End If
                    Next
                    ' The last station uses VALI(n), placed on the baseline height and shifted
                    ' left by VALI(n)·SCLDraw pixels.
                    i = n
                    ZjI = Yo + (MyG.Ymax - W.Z(i)) * MyScaley + Offset * Math.Sin(MyAngleZSkew2) * MyScaley
                    XjI = Xo + (W.X(i) - MyG.Xmin) * MyScalex - VALI(i) * SCLDraw - Offset * MyScalex * Math.Cos(MyAngleZSkew2)
                    'write value
                    TxtU = Math.Round(VALI(i), iR) & MyUnit
                    g.DrawString(TxtU, ModMain.MyFontSmall, Brushes.Black, XjI, ZjI)

                End If

            Catch ex As Exception

            End Try
        End Sub


#End Region

    End Class


End Module
