Option Strict Off
Option Explicit On

Partial Module MOD_SlopeStabl

    Partial Class SlidingSurface
        Public MexternalVerticalEndsDR As Double

        Public Zcrack As Double
        Public SoilNailMobFactor As Double
        ''' <summary>
        ''' Works on the slices of S, not on the instance it is called on. S.Slices must hold at
        ''' least one slice, since slice 0 is read for DR_Side before any loop. With
        ''' ShowOnlySelectedB set, slices whose DetectPath is not selected are skipped entirely, and
        ''' the remaining slices get value labels or numbered circles. DrawArrowsB chooses between
        ''' the leader-drawing loop, which returns early, and the loop that delegates to
        ''' DrawBaseStresses.
        ''' </summary>
        Public Sub Draw_SlipSlices(ByRef g As System.Drawing.Graphics, ByRef S As SlidingSurface, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double, _
                                         ByRef DrawArrowsB As Boolean, ByRef ShowNormalB As Boolean, ByRef ShowWaterB As Boolean, ByRef ShowShearB As Boolean, _
                                         ByRef ShowOnlySelectedB As Boolean, _
                                         ByRef ShowValB As Boolean, ByRef MyPen As System.Drawing.Pen, ByRef MyPen2 As System.Drawing.Pen)
            Dim i, UB As Integer
            UB = S.Slices.GetUpperBound(0)
            Dim X1, X2, X, Yb, Yt, YM, Ysurf, Xm As Integer
            Dim ZT1, ZT2, Zs1, Zs2, Zm, Xs1, Xs2, Xms, Zei, Zsigma As Integer
            Dim MyFont As New System.Drawing.Font("Arial", 7, System.Drawing.FontStyle.Regular)
            Dim MyBrush2 As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            Dim MyBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
            Dim ScX As Double = MyG.ScaleX
            Dim ScY As Double = MyG.ScaleY
            Dim TT, Factor As Double
            Dim tALPHA, txt As String
            Dim T, angle, Xt, YtOff, XC1, YC1, XC2, YC2 As Double
            Dim PX, PY, XLen, YLen, XLen2, YLen2 As Single
            Dim REVB, ReverseForceB As Boolean
            Dim MysizeF As System.Drawing.SizeF
            Factor = 0.25
            ' The shear direction of every slice follows the first slice's DR_Side; a value of -1
            ' turns each shear leader half a turn.
            Dim SliceDR_Side As Integer = S.Slices(0).DR_Side
            ' Factor converts force units to pixels and is shared by all slices so arrows are
            ' comparable. It is the smallest of 0.75 * L / tB and half of ZT2 - Zs2 over Wn,
            ' capped at 100, times ScY. Example: L = 2 and tB = 30 give 0.05; ZT2 - Zs2 = 5 and Wn
            ' = 100 give 0.025; with ScY = 20, Factor = 0.5, so the Wn leader is 50 pixels,
            ' exactly half that slice's 100-pixel height.
            If DrawArrowsB Then
                Dim MINFactor As Double
                MINFactor = 100
                For i = 0 To UB
                    If S.Slices(i).tB <> 0.0# Then
                        MINFactor = Math.Min(MINFactor, Math.Abs(0.75 * S.Slices(i).L / S.Slices(i).tB))
                    End If
                    If S.Slices(i).Wn > 0.0# Then
                        ' Comparing at three decimals skips slices whose ZT2 and Zs2 coincide,
                        ' which would otherwise pull the factor to zero.
                        If Math.Round(S.Slices(i).ZT2, 3) <> Math.Round(S.Slices(i).Zs2, 3) Then
                            MINFactor = Math.Min(MINFactor, Math.Abs(0.5 * (S.Slices(i).ZT2 - S.Slices(i).Zs2) / S.Slices(i).Wn))
                        End If
                    End If
                Next
                Factor = MINFactor * ScY
            Else
                ' Same minimum search for the DrawBaseStresses path, using tBase2 and Nsigma1 in
                ' place of tB and Wn.
                Dim MINFactor As Double
                MINFactor = 100
                For i = 0 To UB
                    If S.Slices(i).tBase2 <> 0.0# Then
                        MINFactor = Math.Min(MINFactor, Math.Abs(0.75 * S.Slices(i).L / S.Slices(i).tBase2))
                    End If
                    If S.Slices(i).Nsigma1 > 0.0# Then
                        If Math.Round(S.Slices(i).ZT2, 3) <> Math.Round(S.Slices(i).Zs2, 3) Then
                            MINFactor = Math.Min(MINFactor, Math.Abs(0.5 * (S.Slices(i).ZT2 - S.Slices(i).Zs2) / S.Slices(i).Nsigma1))
                        End If
                    End If
                Next
                ' A floor of 0.01 keeps one slice with a very large tBase2 or Nsigma1 from
                ' shrinking every arrow to nothing.
                If MINFactor < 0.01 Then MINFactor = 0.01
                Factor = MINFactor * ScY
            End If
            If DrawArrowsB Then
                For i = 0 To UB
                    If ShowOnlySelectedB Then
                        If Not S.Slices(i).DetectPath.IsSelected Then GoTo nextslice
                    End If
                    ZT1 = Yo + (MyG.Ymax - S.Slices(i).ZT1) * ScY
                    Zs1 = Yo + (MyG.Ymax - S.Slices(i).Zs1) * ScY
                    ZT2 = Yo + (MyG.Ymax - S.Slices(i).ZT2) * ScY
                    Zs2 = Yo + (MyG.Ymax - S.Slices(i).Zs2) * ScY
                    ' Yt is the pixel y halfway between Zs1 and Zs2, where the normal and water
                    ' leaders start and from which the shear leader is offset.
                    Yt = Yo + (MyG.Ymax - 0.5 * (S.Slices(i).Zs1 + S.Slices(i).Zs2)) * ScY
                    Xs1 = Xo + (S.Slices(i).Xs1 - MyG.Xmin) * ScX
                    Xs2 = Xo + (S.Slices(i).Xs2 - MyG.Xmin) * ScX
                    'Draw slice borders
                    g.DrawLine(MyPen, Xs1, Zs1, Xs1, ZT1)

                    Ym = (Zs1 + ZT1) / 2.0#
                    Xm = 0.5 * (Xs1 + Xs2)
                    ' Yb is the pixel height of the mean of the four corner elevations, roughly
                    ' the middle of the slice, where the Wn leader starts.
                    Yb = Yo + (MyG.Ymax - 0.25 * (S.Slices(i).ZT1 + S.Slices(i).Zs1 + S.Slices(i).Zs2 + S.Slices(i).ZT2)) * ScY
                    Dim Len As Integer
                    'DRAW WEIGHT
                    Try
                        ' Len is an Integer, so the pixel length is rounded; a small force times a
                        ' small Factor can round to 0.
                        Len = Factor * S.Slices(i).Wn
                        tALPHA = Math.Round(S.Slices(i).Wn, 1)
                        MODgraphs.DrawLeader(g, Xm, Yb, Len, Math.PI / 2, 5, 0.0#, tALPHA, System.Drawing.Pens.Red, ModMain.MyFontSmall)
                    Catch ex As Exception
                    End Try
                    'DRAW NORMAL FORCE ON BASE
                    Dim AngleN As Double
                    If ShowNormalB Then
                        Try
                            Len = Factor * S.Slices(i).N
                            tALPHA = Math.Round(S.Slices(i).N, 1)
                            ' The leader is turned a quarter turn from the base angle an, i.e.
                            ' perpendicular to the slice base.
                            AngleN = S.Slices(i).an - Math.PI / 2.0#
                            MODgraphs.DrawLeader(g, Xm, Yt, Len, AngleN, 5, 0.0#, tALPHA, System.Drawing.Pens.Red, ModMain.MyFontSmall)
                            ' angle holds the normal leader's pixel length and is passed to the
                            ' water leader. The water leader uses the same AngleN as the normal.
                            angle = Len
                        Catch ex As Exception
                        End Try
                    End If
                    'Draw Water Forces
                    If ShowWaterB Then
                        Try
                            Len = Factor * S.Slices(i).UbF
                            ' A force that rounds to zero pixels jumps to the label just inside
                            ' the Try, skipping the leader and its text.
                            If Len = 0 Then GoTo nowater
                            tALPHA = Math.Round(S.Slices(i).UbF, 1)
                            AngleN = S.Slices(i).an - Math.PI / 2.0#
                            ' Shifted 2 pixels right of the normal leader so the two leaders
                            ' sharing AngleN stay apart. When normals are hidden, angle has never
                            ' been assigned and is 0.
                            MODgraphs.DrawLeader(g, Xm + 2, Yt, Len, AngleN, 5, angle, tALPHA, System.Drawing.Pens.Blue, ModMain.MyFontSmall)
nowater:
                        Catch ex As Exception
                        End Try
                    End If
                    If ShowShearB Then
                        Try
                            Len = Factor * S.Slices(i).tB
                            If Len = 0 Then GoTo noforces
                            tALPHA = Math.Round(S.Slices(i).tB, 1)
                            AngleN = S.Slices(i).an
                            If SliceDR_Side = -1 Then
                                AngleN = AngleN + Math.PI
                            End If
                            ' The start point is moved half the leader length along AngleN, plus 5
                            ' pixels down in screen y, away from the origin of the normal and
                            ' water leaders.
                            Xt = Len * 0.5 * Math.Cos(AngleN)
                            YtOff = Len * 0.5 * Math.Sin(AngleN) + 5
                            MODgraphs.DrawLeader(g, Xm + Xt, Yt + YtOff, Len, AngleN, 5, 0.0#, tALPHA, System.Drawing.Pens.Black, ModMain.MyFontSmall)
noforces:
                        Catch ex As Exception
                        End Try
                    End If

                    'SLOPE INTERSLICE FORCES
                    If MOD_DrawDeepEX2D.Show_SlopeInterslice Then
                        ' The left-side force is drawn when EiL is positive or TL is nonzero. Its
                        ' direction is Atan(TL / EiL); when EiL is 0 and TL is not, the Double
                        ' division yields an infinity and Atan returns plus or minus a quarter
                        ' turn, so no exception is raised. Its length is Sqrt(EiL^2 + TL^2) times
                        ' Factor: EiL = 30 and TL = 40 give 50 and, with Factor 0.5, a 25-pixel
                        ' leader.
                        If S.Slices(i).EiL > 0.0# Or S.Slices(i).TL <> 0.0# Then
                            Zei = Yo + (MyG.Ymax - S.Slices(i).ZeiL) * ScY
                            AngleN = Math.Atan(S.Slices(i).TL / S.Slices(i).EiL)
                            T = Math.Sqrt(S.Slices(i).EiL ^ 2 + S.Slices(i).TL ^ 2)
                            txt = " "
                            ' Values are printed only in selected mode; otherwise a single space
                            ' is passed so the leader carries no number.
                            If ShowOnlySelectedB Then
                                txt = Math.Round(T, 1)
                            End If

                            Len = T * Factor
                            MODgraphs.DrawLeader(g, Xs1, Zei, Len, AngleN, 3, 0.0#, txt, System.Drawing.Pens.Black, ModMain.MyFontSmall)

                        End If
                        ' The right-side force is drawn from the right edge Xs2 in violet, with
                        ' half a turn added so it points opposite the left-side convention.
                        If S.Slices(i).EiR > 0.0# Or S.Slices(i).TR <> 0.0# Then
                            Zei = Yo + (MyG.Ymax - S.Slices(i).ZeiR) * ScY
                            AngleN = Math.Atan(S.Slices(i).TR / S.Slices(i).EiR) + Math.PI
                            T = Math.Sqrt(S.Slices(i).EiR ^ 2 + S.Slices(i).TR ^ 2)
                            txt = " "
                            If ShowOnlySelectedB Then
                                txt = Math.Round(T, 1)
                            End If

                            Len = T * Factor

                            MODgraphs.DrawLeader(g, Xs2, Zei, Len, AngleN, 3, 0.0#, txt, System.Drawing.Pens.Violet, ModMain.MyFontSmall)

                        End If
                    End If
nextslice:
                Next

                ' The arrow branch ends here, so it disposes its local font and brushes before
                ' leaving.
                MyFont.Dispose()
                MyBrush.Dispose()
                MyBrush2.Dispose()
                Exit Sub
            End If

            ' Non-arrow branch: same borders, then each slice draws its own base stresses with the
            ' shared Factor.
            For i = 0 To UB
                If ShowOnlySelectedB Then
                    If Not S.Slices(i).DetectPath.IsSelected Then GoTo nextslice2
                End If
                ZT1 = Yo + (MyG.Ymax - S.Slices(i).ZT1) * ScY
                Zs1 = Yo + (MyG.Ymax - S.Slices(i).Zs1) * ScY
                ZT2 = Yo + (MyG.Ymax - S.Slices(i).ZT2) * ScY
                Zs2 = Yo + (MyG.Ymax - S.Slices(i).Zs2) * ScY
                Yt = Yo + (MyG.Ymax - 0.5 * (S.Slices(i).Zs1 + S.Slices(i).Zs2)) * ScY
                Xs1 = Xo + (S.Slices(i).Xs1 - MyG.Xmin) * ScX
                Xs2 = Xo + (S.Slices(i).Xs2 - MyG.Xmin) * ScX
                'Draw slice borders
                g.DrawLine(MyPen, Xs1, Zs1, Xs1, ZT1)

                Ym = (Zs1 + ZT1) / 2.0#
                ' In selected mode each slice gets its index printed in a yellow circle at the
                ' slice middle; the diameter is the larger text dimension plus 2 pixels, so text
                ' measuring 10 by 12 pixels gives a 14-pixel circle centred on (X, Yb).
                If ShowOnlySelectedB Then
                    X = 0.5 * (Xs1 + Xs2)
                    Yb = Yo + (MyG.Ymax - 0.25 * (S.Slices(i).ZT1 + S.Slices(i).Zs1 + S.Slices(i).Zs2 + S.Slices(i).ZT2)) * ScY
                    MysizeF = g.MeasureString(i.ToString, MyFont, 15)
                    Dim MyD, MyR As Single
                    MyD = Math.Max(MysizeF.Width, MysizeF.Height) + 2
                    MyR = MyD / 2.0!
                    g.FillEllipse(System.Drawing.Brushes.Yellow, X - MyR, Yb - MyR, MyD, MyD)
                    g.DrawEllipse(MyPen2, X - MyR, Yb - MyR, MyD, MyD)
                    g.DrawString(i, MyFont, MyBrush, X - MysizeF.Width * 0.5, Yb - MysizeF.Height * 0.5)
                    ' REVB and ReverseForceB are only passed through to DrawBaseStresses. In
                    ' selected mode with water shown, both are True for every slice; otherwise
                    ' with water shown, only slice 0 gets REVB and only the last slice gets
                    ' ReverseForceB. With a single slice, i is both 0 and UB, so REVB ends False
                    ' and ReverseForceB True. Without water both keep their initial False.
                    If ShowWaterB Then
                        REVB = True
                        ReverseForceB = True
                    End If
                ElseIf ShowWaterB Then
                    REVB = False
                    ReverseForceB = False
                    If i = 0 Then REVB = True
                    If i = UB Then
                        REVB = False
                        ReverseForceB = True
                    End If
                End If

                S.Slices(i).DrawBaseStresses(g, Xo, Yo, MyG, ShowNormalB, ShowShearB, ShowWaterB, Factor, ShowValB, 25, ModMain.MyFontSmall, MyBrush, REVB, ReverseForceB)
nextslice2:
            Next
            MyFont.Dispose()
            MyBrush.Dispose()
            MyBrush2.Dispose()

        End Sub


        ''' <summary>
        ''' Convenience overload: draws with a 2-pixel red pen it creates and disposes.
        ''' </summary>
        Public Sub Draw_SlipSurface(ByRef g As System.Drawing.Graphics, ByRef s As SlidingSurface, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double)
            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Red)
            MyPen.Width = 2
            Draw_SlipSurface(g, s, MyG, Xo, Yo, MyPen)
            MyPen.Dispose()
        End Sub
        ''' <summary>
        ''' The outline is drawn only when MyG.ReverseY is True; otherwise only the soil-nail mass
        ''' line can appear. The path runs up the left end of slice 0 from Zs1 to ZT1, then along
        ''' the base through each slice's right corner at Zs2, then up the last slice's right edge
        ''' to its ZT2. Nothing is drawn if Slices is Nothing.
        ''' </summary>
        Public Sub Draw_SlipSurface(ByRef g As System.Drawing.Graphics, ByRef s As SlidingSurface, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByRef MYPEN As System.Drawing.Pen)
            Dim i, uB As Integer
            Dim X1, X2, Y1, Y2 As Integer
            If Not s.Slices Is Nothing Then
                uB = s.Slices.GetUpperBound(0)
                Dim MyFont3 As New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)

                Dim MyBrush As New System.Drawing.SolidBrush(System.Drawing.Color.Black)
                Dim MyBrush2 As New System.Drawing.SolidBrush(System.Drawing.Color.Black)

                Dim ZT1, ZT2, Zs1, Zs2 As Integer
                Dim Xs1, Xs2 As Integer
                Dim ScX As Double = MyG.ScaleX
                Dim ScY As Double = MyG.ScaleY

                If MyG.ReverseY Then
                    ZT1 = Yo + (MyG.Ymax - s.Slices(0).ZT1) * ScY
                    Xs2 = Xo + (s.Slices(0).Xs1 - MyG.Xmin) * ScX
                    Zs1 = Yo + (MyG.Ymax - s.Slices(0).Zs1) * ScY
                    Xs1 = Xo + (s.Slices(0).Xs1 - MyG.Xmin) * ScX
                    g.DrawLine(MYPEN, Xs1, Zs1, Xs2, ZT1)

                    For i = 0 To uB
                        ' ZT1 and Zs1 are reused here as the running end and start pixel y of the
                        ' base segments; each segment starts where the previous one ended.
                        ZT1 = Yo + (MyG.Ymax - s.Slices(i).Zs2) * ScY
                        Xs2 = Xo + (s.Slices(i).Xs2 - MyG.Xmin) * ScX
                        g.DrawLine(MYPEN, Xs1, Zs1, Xs2, ZT1) 'BASE
                        Xs1 = Xs2
                        Zs1 = ZT1
                    Next
                    Zs1 = Yo + (MyG.Ymax - s.Slices(uB).ZT2) * ScY
                    g.DrawLine(MYPEN, Xs1, Zs1, Xs1, ZT1)
                End If
                MyFont3.Dispose()
                MyBrush.Dispose()
                MyBrush2.Dispose()


                Try
                    ' The mass line, when present, is drawn dashed green over the outline; any
                    ' drawing error is swallowed.
                    If s.SoilNailMassLine Is Nothing Then Exit Sub
                    Dim MyC As New System.Drawing.Pen(Drawing.Color.Green)
                    MyC.DashStyle = Drawing2D.DashStyle.Dash
                    s.SoilNailMassLine.Draw(g, Xo, Yo, MyG, MyC)
                    MyC.Dispose()
                Catch ex As Exception
                End Try
            End If

        End Sub
        ''' <summary>
        ''' Colours each surface line by its Property1(0) value relative to the span of positive
        ''' values in the set; lines with Property1(0) of 0 or less are neither counted nor drawn.
        ''' Any runtime error jumps to L0, where the pen is disposed if it was created.
        ''' </summary>
        Public Sub Draw_SlipSurfaceIntermediateLines(ByRef g As System.Drawing.Graphics, ByRef S() As ModBorings.SurfaceLine, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double)
            Dim i, uB As Integer
            Dim X1, X2, Y1, Y2 As Integer
            Dim MAX As Double
            On Error GoTo L0
            If S Is Nothing Then Exit Sub
            uB = S.GetUpperBound(0)
            ' MIN starts at 100 and MAX at 0, so with no positive values MAX < MIN, and the
            ' widening below keeps the later division from hitting zero.
            Dim MIN As Double = 100

            For i = 0 To uB

                If S(i).Property1(0) > 0.0# Then
                    MIN = Math.Min(S(i).Property1(0), MIN)
                    MAX = Math.Max(S(i).Property1(0), MAX)
                End If

            Next
            If MAX < MIN Then
                MAX = MIN + 1
            ElseIf MAX = MIN Then
                MAX = MIN + 1
            End If
            ' The range is snapped outward to multiples of Q, at most 0.1, then widened to include
            ' 1 and 1.5. Example: values 2 and 5 give Q = 0.1, MIN about 1.9 and then 1, MAX about
            ' 5.1; a line at 2 gets A about 0.76 and one at 5 about 0.02.
            Dim Q As Double = 0.1
            Q = Math.Min(0.1, (MAX - MIN) / 6)
            MIN = Int(MIN / Q) * Q - Q
            MAX = Int(MAX / Q) * Q + Q

            MIN = Math.Min(MIN, 1)
            MAX = Math.Max(MAX, 1.5)
            If MAX = MIN Then
                MAX = MIN + 1
            End If
            Dim MyC As New System.Drawing.Pen(Drawing.Color.Red, 1)

            MyC.DashStyle = Drawing2D.DashStyle.Dash
            Dim Val, A As Double
            For i = 0 To uB
                If S(i).Property1(0) > 0.0# Then
                    ' A is 1 at the bottom of the range and falls to 0 at the top, so low and high
                    ' values sit at opposite ends of interpolatedColor's scale.
                    A = 1 - (S(i).Property1(0) - MIN) / (MAX - MIN)

                    MyC.Color = interpolatedColor(A)
                    S(i).Draw(g, Xo, Yo, MyG, MyC)
                End If
            Next
L0:
            ' MyC is Nothing when the error came before the pen was created, hence the check.
            If Not MyC Is Nothing Then MyC.Dispose()
        End Sub
        ''' <summary>
        ''' Tints the outline by FSrot: A = FSrot / 1.5 over a red, orange, yellow, green, blue
        ''' palette, with alpha 125 for half transparency. FSrot = 0.75 gives A = 0.5 and FSrot =
        ''' 1.5 gives 1; values above 1.5 pass A above 1. Drawing goes through Draw_SlipSurface, so
        ''' its ReverseY rule applies.
        ''' </summary>
        Public Sub Draw_SlipSurfaceMSE(ByRef g As System.Drawing.Graphics, ByRef s As SlidingSurface, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal Yo As Double)


            Dim MyColors(4) As System.Drawing.Color
            MyColors(0) = System.Drawing.Color.Red
            MyColors(1) = System.Drawing.Color.Orange
            MyColors(2) = System.Drawing.Color.Yellow
            MyColors(3) = System.Drawing.Color.Green
            MyColors(4) = System.Drawing.Color.Blue

            Dim A As Double
            A = s.FSrot / 1.5
            Dim MYPEN As New System.Drawing.Pen(System.Drawing.Color.FromArgb(125, interpolatedColor(A, MyColors)))
            Draw_SlipSurface(g, s, MyG, Xo, Yo, MYPEN)
            MYPEN.Dispose()

        End Sub
        ''' <summary>
        ''' Draws a vertical legend of coloured bands for values 0 to 1.5 in steps of 0.1, each
        ''' coloured with the same value / 1.5 mapping and palette as Draw_SlipSurfaceMSE, with a
        ''' title above and labels to the right.
        ''' </summary>
        Public Shared Sub DrawShadeMeasureWithInterColorUpperLimit1(ByRef g As System.Drawing.Graphics, ByRef MyX As Integer, ByRef MyY As Integer, ByRef MyW As Integer, ByRef MyH As Integer, ByRef myTitle As String, ByRef MyFont As System.Drawing.Font)

            Dim MyC As New System.Drawing.Pen(Drawing.Color.Black)
            Dim MyBrushRect As New System.Drawing.SolidBrush(System.Drawing.Color.Red)
            Dim MyBrushText As New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            Dim myText As String
            Dim i, XX1, YY1, XX2, YY2, MinX, MinY, MaxY, Total, NSTEPS, TextHeight, ExtraInterval, IncX, J, EachNinterval As Integer
            Dim VAL, vaL2, Vincrement, UpVAL As Double

            Dim UPPER As Double = 1.5 'Upper Limit
            VAL = 0

            vaL2 = Math.Min(UPPER, 1.5)
            Vincrement = 0.1

            ' 1.5 / 0.1 is stored in an Integer, giving 15 bands.
            NSTEPS = (vaL2 - VAL) / 0.1
            Dim MyColors(4) As System.Drawing.Color
            MyColors(0) = System.Drawing.Color.Red
            MyColors(1) = System.Drawing.Color.Orange
            MyColors(2) = System.Drawing.Color.Yellow
            MyColors(3) = System.Drawing.Color.Green
            MyColors(4) = System.Drawing.Color.Blue
            Try
                Total = NSTEPS
                MinX = MyX
                IncX = MinX + MyW + 5
                ' Band height is MyH / 15 rounded to whole pixels. Under 15 pixels, labels are
                ' spaced out: for MyH = 150 the height is 10, 15 / 10 = 1.5 rounds to 2, and every
                ' second band is labelled; Math.Min caps the spacing at 2.
                TextHeight = MyH / Total
                EachNinterval = 1
                If TextHeight < 15 Then
                    EachNinterval = Math.Min(2, 15 / TextHeight)
                End If
                ' Starting one below EachNinterval makes the first pass reach the label branch, so
                ' band 0 is always labelled.
                ExtraInterval = EachNinterval - 1
                For i = 0 To Total - 1
                    UpVAL = Math.Round(VAL + i * Vincrement, 2) / 1.5
                    ' The previous band's brush is disposed before a new semi-transparent one is
                    ' made.
                    MyBrushRect.Dispose()
                    MyBrushRect = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(125, interpolatedColor(UpVAL, MyColors)))
                    YY2 = MyY + TextHeight * i
                    g.FillRectangle(MyBrushRect, MinX, YY2, MyW, TextHeight)
                    g.DrawRectangle(MyC, MinX, YY2, MyW, TextHeight)
                    myText = Math.Round(VAL + i * Vincrement, 2)

                    ExtraInterval = ExtraInterval + 1
                    If ExtraInterval = EachNinterval Then
                        ' Text is raised 5 pixels so it sits roughly centred on the tick at the
                        ' band's top edge.
                        g.DrawString(myText, MyFont, MyBrushText, CInt(IncX), CInt(YY2 - 5))
                        g.DrawLine(MyC, MinX + MyW, YY2, MinX + MyW + 5, CInt(YY2))
                        ExtraInterval = 0
                    End If

                Next i
                ' With UPPER fixed at 1.5 the Else branch runs, labelling the bottom edge "<=1.5".
                If UPPER <= 1.4 Then
                    myText = Math.Round(vaL2, 2)
                Else
                    myText = "<=" & Math.Round(UPPER, 2)
                End If
                g.DrawString(myText, MyFont, MyBrushText, CInt(IncX), CInt(MyY + MyH - 5))
                g.DrawString(myTitle, MyFont, MyBrushText, CInt(MyX - 5), CInt(MyY - 20))
            Catch ex As Exception
            End Try
            MyBrushRect.Dispose()
            MyBrushText.Dispose()
            MyC.Dispose()

        End Sub
        Public Sub Draw_SlipSurfaceMSE_Box()
        End Sub

        ''' <summary>
        ''' Copies results into S2; since S2 is ByRef, a Nothing argument is replaced by a new
        ''' SlidingSurface that the caller receives.
        ''' </summary>
        Public Sub CopyTo(ByRef S2 As SlidingSurface)
            If S2 Is Nothing Then
                S2 = New SlidingSurface
            End If
            S2.YlimMIN = YlimMIN
            S2.YlimMax = YlimMax
            S2.FSrot = FSrot
            S2.FSrotExists = FSrotExists
            S2.FSx = FSx
            S2.Mexternal = Mexternal
            S2.MexternalLOADS = MexternalLOADS
            S2.MexternalEQK = MexternalEQK
            S2.MexternalWalls = MexternalWalls
            S2.MexternalSupports = MexternalSupports
            S2.MexternalVerticalEndsDR = MexternalVerticalEndsDR
            S2.MexternalVerticalEndsRES = MexternalVerticalEndsRES
            S2.SUM_DE = SUM_DE
            S2.R = R
            S2.Act_Angle = Act_Angle
            S2.Pas_Angle = Pas_Angle
            S2.BLK1 = BLK1
            S2.BLK2 = BLK2
            S2.Zcrack = Zcrack
            S2.TypeDescribe = TypeDescribe
            S2.OptionIncludeWaterOnSides = OptionIncludeWaterOnSides
            S2.OptionIncludeMomentsOnLoads = OptionIncludeMomentsOnLoads
            S2.OptionCalculateExternalMoments = OptionCalculateExternalMoments
            S2.SoilNailMobFactor = SoilNailMobFactor
            Dim i, UB As Integer
            ' The nail array count comes from NailForces alone; NailForcesMOB, NailIint, NailXint,
            ' NailZint, NailT and the five rows of NailTC are read up to the same index, so each
            ' must be at least that long. S2 receives freshly sized arrays, and elements are
            ' assigned one by one.
            Try
                UB = -1
                If Not NailForces Is Nothing Then
                    UB = NailForces.GetUpperBound(0)
                End If
            Catch ex As Exception
            End Try
            If UB >= 0 Then
                ReDim S2.NailForcesMOB(UB)
                ReDim S2.NailForces(UB)
                ReDim S2.NailIint(UB)
                ReDim S2.NailXint(UB)
                ReDim S2.NailZint(UB)
                ReDim S2.NailT(UB)
                ReDim S2.NailTC(4, UB)
                For i = 0 To UB
                    S2.NailForces(i) = NailForces(i)
                    S2.NailForcesMOB(i) = NailForcesMOB(i)
                    S2.NailIint(i) = NailIint(i)
                    S2.NailXint(i) = NailXint(i)
                    S2.NailZint(i) = NailZint(i)
                    S2.NailT(i) = NailT(i)
                    S2.NailTC(0, i) = NailTC(0, i)
                    S2.NailTC(1, i) = NailTC(1, i)
                    S2.NailTC(2, i) = NailTC(2, i)
                    S2.NailTC(3, i) = NailTC(3, i)
                    S2.NailTC(4, i) = NailTC(4, i)
                Next
            Else
                ' With no nail forces, S2's nail arrays are cleared rather than left holding data
                ' from an earlier copy.
                S2.NailForcesMOB = Nothing
                S2.NailForces = Nothing
                S2.NailIint = Nothing
                S2.NailXint = Nothing
                S2.NailZint = Nothing
                S2.NailT = Nothing
                S2.NailTC = Nothing
            End If
            ' The soil-resistance arrays follow the same pattern, sized from SoilRForces.
            Try
                UB = -1
                If Not SoilRForces Is Nothing Then
                    UB = SoilRForces.GetUpperBound(0)
                End If
            Catch ex As Exception
                UB = -1
            End Try
            If UB >= 0 Then
                ReDim S2.SoilRForces(UB)
                ReDim S2.SoilRIint(UB)
                ReDim S2.SoilRXint(UB)
                ReDim S2.SoilRZint(UB)
                For i = 0 To UB
                    S2.SoilRForces(i) = SoilRForces(i)
                    S2.SoilRIint(i) = SoilRIint(i)
                    S2.SoilRXint(i) = SoilRXint(i)
                    S2.SoilRZint(i) = SoilRZint(i)
                Next
            Else
                S2.SoilRForces = Nothing
                S2.SoilRIint = Nothing
                S2.SoilRXint = Nothing
                S2.SoilRZint = Nothing
            End If
            Try
                ' A missing source line leaves S2's SoilNailMassLine object in place but empties
                ' its PT; otherwise S2 gets a new SurfaceLine filled by Copy from this surface's
                ' line.
                If SoilNailMassLine Is Nothing Then
                    If Not S2.SoilNailMassLine Is Nothing Then
                        S2.SoilNailMassLine.PT = Nothing
                    End If
                Else
                    S2.SoilNailMassLine = New ModBorings.SurfaceLine
                    SoilNailMassLine.Copy(SoilNailMassLine, S2.SoilNailMassLine)
                End If
            Catch ex As Exception
            End Try
        End Sub

    End Class

End Module
