' Renders result diagrams for an RT wall onto a Graphics surface and computes the scale for them.
' The drawing routines walk the lines in R.RL and map each point (xp, yp) to pixels as
' Xo+(x−Xmin)·ScaleX and Yo+(Ymax−y)·ScaleY. They then shift the point by a result value times
' SCLDraw: sideways by uFlow, vertically by qy, or along angle BETA for min/max labels.
' Set_RT_Wall_ResultScale derives such a pixels-per-unit factor from the free space around the
' wall and the largest end values. B_RT_Wall derives an orientation angle in radians for one line
' from its end points and the wall outline.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Math
Imports System.Threading.Thread
Imports System.Drawing.Drawing2D
Imports DeepEx
Imports C_CLR_RT_ELEMENT
Imports FEM_BEAM_CLR





Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Draws column MyN of uFlow for every line of R as a stepped outline offset sideways from the
    ''' line, with arrows back to the line and optional value labels. The offset
    ''' Abs(uFlow)·SCLDraw·xDir is subtracted from screen X, so xDir alone picks the side. For
    ''' example, uFlow −2.5, SCLDraw 4 and xDir 1 put the point 10 px left of the line, and xDir −1
    ''' puts it 10 px right.
    ''' </summary>
    Public Sub Draw_FlowStresses_RT_Wall(ByRef g As Graphics, ByVal MyN As Integer,
                                         ByRef MyWW As WallResults,
                                         ByRef R As RT_Wall,
                                         ByVal MyG As GraphSetting, ByVal SCLDraw As Double,
                                         ByVal Xo As Double, Yo As Double,
                                         ByRef Winst As MOD_WallResults.WallInstance)



        ' The pen, font and brushes are created per call and disposed after the Try block, so they
        ' are released even when an exception stops the drawing.
        Dim MyPEN As Pen = New Pen(Color.Black)
        MyPEN.Width = 1

        Dim D, U, V, Z, i, j, c As Integer
        Dim MyFont As System.Drawing.Font = New System.Drawing.Font("Arial", 8, FontStyle.Regular)
        Dim MySolidBrush As SolidBrush = New SolidBrush(Color.Black)
        Dim MySolidBrushP As SolidBrush = New SolidBrush(Color.Black)
        Dim MyText As String


        '************************************************************ 
        Dim SCLx As Double = MyG.ScaleX
        Dim SCLy As Double = MyG.ScaleY

        ' NLN2 counts drawn points and resets after each intermediate arrow, so with MaxPlines 10
        ' an arrow appears at every tenth point whose direction is non-zero.
        Dim MaxPlines As Integer
        '************************************************************ 
        MaxPlines = 10

        ' Nothing is drawn unless ReverseY is True; with the mapping Yo+(Ymax−y)·SCLy, larger y
        ' lands higher on screen.
        If MyG.ReverseY = True Then


            ' These start values for c, D, Xp1 and Yp1 are replaced at Z = 0 of each line before
            ' anything is drawn with them.
            c = Yo + (MyG.Ymax - Winst.Top) * SCLy

            D = Xo + (MyWW.RES.x - MyG.Xmin) * SCLx

            Dim yBottom As Integer = Yo + (MyG.Ymax - Winst.L) * SCLy

            Try
                Const MyStep As Integer = 1

                Dim Xp1, Yp1 As Integer

                Xp1 = D
                Yp1 = c

                '*********************************************************************************
                For i = 0 To R.RL.GetUpperBound(0) Step MyStep

                    ' Lines without xDir are skipped, and a line whose first point has xDir 0
                    ' matches neither branch, so none of its points are drawn.
                    If R.RL(i).xDir IsNot Nothing Then

                        If R.RL(i).xDir(0) > 0 Then
                            '*********************************************************************************
                            Z = 0
                            ' Assigning these Double expressions to Integer variables rounds them
                            ' to whole pixels, ties to even, because Option Strict is off.
                            Yp1 = Yo + (MyG.Ymax - R.RL(i).yp(Z)) * SCLy
                            ' The first point of this branch is offset by Abs(uFlow), like every
                            ' later point and like the xDir(0) < 0 branch.
                            Xp1 = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx - (Abs(R.RL(i).uFlow(Z, MyN)) * SCLDraw * R.RL(i).xDir(Z))
                            '***************************************************************************
                            Dim NLN2 As Integer = 0
                            If R.RL(i).xDir(Z) <> 0 Then

                                D = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx

                                c = Yp1
                                ' The start arrow runs from the offset point back to the unshifted
                                ' line point on the same row; it is skipped when both round to the
                                ' same pixel, as with a zero uFlow.
                                If D <> Xp1 Then

                                    Draw_Arrow_FromTo(g, Xp1, Yp1, D, c, Round(R.RL(i).uFlow(Z, MyN), 3), False, Color.Black,
                                                      MyFont, MySolidBrushP)

                                End If

                                ' Labels show uFlow rounded to three decimals and are suppressed
                                ' when that rounds to 0; for xDir > 0 the text is moved left by
                                ' its measured width plus 1 px so it ends at the offset point,
                                ' outside the diagram.
                                If ModMain.Show_MinMax = True AndAlso Round(R.RL(i).uFlow(Z, MyN), 3) <> 0 Then
                                    MyText = Round(R.RL(i).uFlow(Z, MyN), 3)
                                    Dim Xx As Integer = Xp1
                                    If R.RL(i).xDir(Z) > 0 Then Xx = Xp1 - g.MeasureString(MyText, MyFont).Width - 1
                                    g.DrawString(MyText, MyFont, MySolidBrush, Xx, Yp1)
                                End If
                            End If 'If R.RL(i).xDir(z) <> 0 Then
                            '***************************************************************************
                            For Z = 1 To R.RL(i).np Step MyStep

                                ' Points with xDir 0 are passed over, so the outline joins the
                                ' previous drawn point straight to the next non-zero one, and they
                                ' do not count toward MaxPlines.
                                If R.RL(i).xDir(Z) <> 0 Then
                                    NLN2 = NLN2 + 1
                                    '*********************************************************************************
                                    V = Yo + (MyG.Ymax - R.RL(i).yp(Z)) * SCLy
                                    '*********************************************************************************
                                    U = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx - (Abs(R.RL(i).uFlow(Z, MyN)) * SCLDraw * R.RL(i).xDir(Z))
                                    '*********************************************************************************

                                    '*********************************************************************************
                                    g.DrawLine(MyPEN, Xp1, Yp1, U, V)

                                    j = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx - (Abs(R.RL(i).uFlow(Z, MyN)) * SCLDraw * R.RL(i).xDir(Z))
                                    g.DrawLine(MyPEN, U, V, j, V)
                                    ' The current offset point becomes the start of the next
                                    ' segment.
                                    Xp1 = j : Yp1 = V

                                    ' Every MaxPlines-th drawn point gets an arrow from its offset
                                    ' point back to the line, labelled with the rounded uFlow.
                                    If NLN2 = MaxPlines Then

                                        D = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx
                                        c = Yp1

                                        Draw_Arrow_FromTo(g, Xp1, Yp1, D, c, Round(R.RL(i).uFlow(Z, MyN), 3), False, Color.Black,
                                                          MyFont, MySolidBrushP)

                                        NLN2 = 0
                                    End If

                                End If 'If R.RL(i).xDir(z) <> 0 Then
                            Next Z
                            '***************************************************************************
                            'make last point ... if necessary
                            Z = R.RL(i).np
                            ' The loop already handled Z = np, so when its xDir is non-zero
                            ' Xp1/Yp1 hold that point's offset position and the closing arrow
                            ' starts there.
                            If R.RL(i).xDir(Z) <> 0 Then

                                D = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx
                                c = Yp1

                                Draw_Arrow_FromTo(g, Xp1, Yp1, D, c, Round(R.RL(i).uFlow(Z, MyN), 3), False, Color.Black,
                                                  MyFont, MySolidBrushP)

                                If ModMain.Show_MinMax = True AndAlso Round(R.RL(i).uFlow(Z, MyN), 3) <> 0 Then
                                    MyText = Round(R.RL(i).uFlow(Z, MyN), 3)

                                    ' Unlike the start label, the end label is placed at the
                                    ' offset point without shifting by text width.
                                    g.DrawString(MyText, MyFont, MySolidBrush, Xp1, Yp1)
                                End If
                            End If 'If R.RL(i).xDir(z) <> 0 Then
                            '***************************************************************************

                        ElseIf R.RL(i).xDir(0) < 0 Then
                            '*********************************************************************************
                            Z = 0
                            Yp1 = Yo + (MyG.Ymax - R.RL(i).yp(Z)) * SCLy
                            ' Placement matches the xDir(0) > 0 branch, but here the start arrow
                            ' is drawn even when the offset point and line point coincide, and
                            ' labels are never shifted by their width.
                            Xp1 = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx - (Abs(R.RL(i).uFlow(Z, MyN)) * SCLDraw * R.RL(i).xDir(Z))
                            '***************************************************************************
                            Dim NLN2 As Integer = 0
                            If R.RL(i).xDir(Z) <> 0 Then

                                D = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx

                                c = Yp1
                                Draw_Arrow_FromTo(g, Xp1, Yp1, D, c, Round(R.RL(i).uFlow(Z, MyN), 3), False, Color.Black,
                                                  MyFont, MySolidBrushP)
                                If ModMain.Show_MinMax = True AndAlso Round(R.RL(i).uFlow(Z, MyN), 3) <> 0 Then
                                    MyText = Round(R.RL(i).uFlow(Z, MyN), 3)

                                    g.DrawString(MyText, MyFont, MySolidBrush, Xp1, Yp1)
                                End If
                            End If 'If R.RL(i).xDir(z) <> 0 Then
                            '***************************************************************************
                            For Z = 1 To R.RL(i).np Step MyStep

                                If R.RL(i).xDir(Z) <> 0 Then
                                    NLN2 = NLN2 + 1
                                    V = Yo + (MyG.Ymax - R.RL(i).yp(Z)) * SCLy

                                    '*********************************************************************************
                                    U = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx - (Abs(R.RL(i).uFlow(Z, MyN)) * SCLDraw * R.RL(i).xDir(Z))
                                    '*********************************************************************************

                                    '*********************************************************************************
                                    g.DrawLine(MyPEN, Xp1, Yp1, U, V)

                                    j = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx - (Abs(R.RL(i).uFlow(Z, MyN)) * SCLDraw * R.RL(i).xDir(Z))
                                    g.DrawLine(MyPEN, U, V, j, V)
                                    ' Xp1 takes U here; U and j come from the same expression, so
                                    ' both branches continue from the same point.
                                    Xp1 = U : Yp1 = V


                                    If NLN2 = MaxPlines Then
                                        'make last point ... if necessary
                                        D = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx
                                        c = Yp1
                                        Draw_Arrow_FromTo(g, Xp1, Yp1, D, c, Round(R.RL(i).uFlow(Z, MyN), 3), False, Color.Black,
                                                          MyFont, MySolidBrushP)
                                        NLN2 = 0
                                    End If

                                End If 'If R.RL(i).xDir(z) <> 0 Then
                            Next Z
                            '***************************************************************************
                            'make last point ... if necessary
                            Z = R.RL(i).np
                            If R.RL(i).xDir(Z) <> 0 Then
                                D = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx
                                c = Yp1
                                Draw_Arrow_FromTo(g, Xp1, Yp1, D, c, Round(R.RL(i).uFlow(Z, MyN), 3), False, Color.Black,
                                                  MyFont, MySolidBrushP)
                                If ModMain.Show_MinMax = True AndAlso Round(R.RL(i).uFlow(Z, MyN), 3) <> 0 Then
                                    MyText = Round(R.RL(i).uFlow(Z, MyN), 3)

                                    g.DrawString(MyText, MyFont, MySolidBrush, Xp1, Yp1)
                                End If
                            End If 'If R.RL(i).xDir(z) <> 0 Then
                            '***************************************************************************


                        End If 'If R.RL(i).xDir(0) > 0 Then

                    End If 'If R.xDir Is Nothing = False Then

                Next i

            Catch ex As Exception

            End Try
        End If 'MyG.ReverseY = True 		
        MyPEN.Dispose()
        MyFont.Dispose()
        MySolidBrush.Dispose()
        MySolidBrushP.Dispose()
    End Sub
    ''' <summary>
    ''' Labels the most negative and most positive values in column MyN of val along line RL, and
    ''' optionally its first and last values. Each label is written rotated by BETA at a point
    ''' pushed away from the line by value·SCLdraw along that angle.
    ''' </summary>
    Public Sub Draw_MinMaxVals_RT_Line(ByRef g As Graphics, ByRef MyN As Integer,
                                       ByRef RL As RT_Line,
                                       ByRef val(,) As Double,
                                   ByRef MyG As GraphSetting, ByRef SCLdraw As Double, ByVal Xo As Double, Yo As Double,
                                       ByVal showStartEnd As Boolean,
                                       ByRef MyI As ProjectInformation, ByRef BETA As Double, ByRef MyUnitS As String)
        Try
            If RL.xp Is Nothing Then Exit Sub

            Dim Z, U, D, i, nh As Integer



            ' nh comes from xp, so val needs at least nh+1 rows; any index or other error is
            ' swallowed by the Catch and labelling ends silently.
            nh = RL.xp.GetUpperBound(0)


            ' Dmin and Dmax start at 0, so i_min is set only if some value is below zero and i_max
            ' only if one is above; strict comparisons keep the first index on ties. Values 0.5,
            ' −1.2, 3.0, 0.8 give i_min 1 and i_max 2; all-positive values leave i_min at −1, so
            ' there is no minimum label.
            Dim Dmin, Dmax As Double
            Dim i_min, i_max As Integer

            i_min = -1
            i_max = -1

            For i = 0 To nh


                If val(i, MyN) < Dmin Then
                    Dmin = val(i, MyN)
                    i_min = i
                End If

                If val(i, MyN) > Dmax Then
                    i_max = i
                    Dmax = val(i, MyN)
                End If
            Next i

            Dim MyBeta As Double = BETA

            If i_min >= 0 Then
                Z = i_min

                If Dmin <> 0 Then
                    ' The label point is the line point shifted by −Dmin·SCLdraw along (cos BETA,
                    ' sin BETA) in pixels. With Dmin −2, SCLdraw 5 and BETA 0 it lands 10 px right
                    ' of the line point; with BETA π/2 it lands 10 px lower on screen.
                    U = Yo + (MyG.Ymax - RL.yp(Z)) * MyG.ScaleY - ((Dmin * SCLdraw) * Sin(MyBeta))
                    D = Xo + (RL.xp(Z) - MyG.Xmin) * MyG.ScaleX - ((Dmin * SCLdraw) * Cos(MyBeta))


                    RotateString(g, Round(Dmin, MyI.RoundF) & MyUnitS,
                                     MyBeta, D, U, MyFontSmall)

                End If
            End If

            If i_max >= 0 Then
                If Dmax <> 0 Then
                    Z = i_max

                    ' Same placement as the minimum: a Dmax of 3 with SCLdraw 5 and BETA 0 puts
                    ' the label 15 px left of the line point.
                    U = Yo + (MyG.Ymax - RL.yp(Z)) * MyG.ScaleY - ((Dmax * SCLdraw) * Sin(MyBeta))
                    D = Xo + (RL.xp(Z) - MyG.Xmin) * MyG.ScaleX - ((Dmax * SCLdraw) * Cos(MyBeta))


                    RotateString(g, Round(Dmax, MyI.RoundF) & MyUnitS,
                                     MyBeta, D, U, MyFontSmall)

                End If
            End If
            '***********************************
            'start and end point
            '***********************************
            If showStartEnd = True Then
                ' The start label appears only when neither extreme is at index 0, so that point
                ' is never labelled twice.
                If (val(0, MyN) <> 0 AndAlso ((i_min <> 0) And (i_max <> 0))) Then
                    Z = 0

                    U = Yo + (MyG.Ymax - RL.yp(Z)) * MyG.ScaleY - ((val(0, MyN) * SCLdraw) * Sin(MyBeta))
                    D = Xo + (RL.xp(Z) - MyG.Xmin) * MyG.ScaleX - ((val(0, MyN) * SCLdraw) * Cos(MyBeta))

                    RotateString(g, Round(val(0, MyN), MyI.RoundF) & MyUnitS,
                                    MyBeta, D, U, MyFontSmall)

                End If
                ' The end label follows the same rule at index nh, skipped when that point is
                ' already an extreme or its value is 0.
                If val(nh, MyN) <> 0 AndAlso ((i_min <> nh) And (i_max <> nh)) Then
                    Z = nh

                    U = Yo + (MyG.Ymax - RL.yp(Z)) * MyG.ScaleY - ((val(Z, MyN) * SCLdraw) * Sin(MyBeta))
                    D = Xo + (RL.xp(Z) - MyG.Xmin) * MyG.ScaleX - ((val(Z, MyN) * SCLdraw) * Cos(MyBeta))

                    RotateString(g, Round(val(Z, MyN), MyI.RoundF) & MyUnitS,
                                    MyBeta, D, U, MyFontSmall)
                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Draws column MyN of qy along each line of R as a red polyline shifted vertically by
    ''' Abs(qy)·SCLDraw·yDir. The shift is added to screen Y, so yDir 1 moves points down and yDir
    ''' −1 up, whatever the sign of qy. Arrows join offset points back to the line at the start, at
    ''' every MaxPlines drawn points and at the end.
    ''' </summary>
    Public Sub Draw_VerticalQy_RT_Wall(ByRef g As Graphics, ByVal MyN As Integer,
                                       ByRef MyWW As WallResults,
                                       ByRef R As RT_Wall,
                                       ByVal MyG As GraphSetting, ByVal SCLDraw As Double,
                                       ByVal Xo As Double, Yo As Double,
                                       ByRef Winst As MOD_WallResults.WallInstance)


        ' Pen, font and brushes follow the same create-then-dispose pattern as the flow routine,
        ' in red, and drawing again requires ReverseY.
        Dim MyPEN As Pen = New Pen(Color.Red)
        MyPEN.Width = 1

        Dim D, U, V, Z, i, c As Integer
        Dim MyFont As System.Drawing.Font = New System.Drawing.Font("Arial", 8, FontStyle.Regular)
        Dim MySolidBrush As SolidBrush = New SolidBrush(Color.Red)
        Dim MySolidBrushP As SolidBrush = New SolidBrush(Color.Red)


        '************************************************************ 
        Dim SCLx As Double = MyG.ScaleX
        Dim SCLy As Double = MyG.ScaleY

        Dim MaxPlines As Integer
        '************************************************************ 
        MaxPlines = 10

        If MyG.ReverseY = True Then


            c = Yo + (MyG.Ymax - Winst.Top) * SCLy

            D = Xo + (MyWW.RES.x - MyG.Xmin) * SCLx

            Dim yBottom As Integer = Yo + (MyG.Ymax - Winst.L) * SCLy

            Try
                Const MyStep As Integer = 1

                Dim Xp1, Yp1 As Integer

                Xp1 = D
                Yp1 = c

                '*********************************************************************************
                For i = 0 To R.RL.GetUpperBound(0) Step MyStep

                    ' *********************************************************************************
                    'verticla line 
                    Z = 0
                    ' The first point is placed whatever its yDir; with yDir 0 the shift is zero,
                    ' so the polyline starts on the line itself and no start arrow is drawn.
                    Yp1 = Yo + (MyG.Ymax - R.RL(i).yp(Z)) * SCLy +
                        (Abs(R.RL(i).qy(Z, MyN)) * SCLDraw * R.RL(i).yDir(Z))
                    Xp1 = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx
                    '***************************************************************************
                    Dim NLN2 As Integer = 0
                    If R.RL(i).yDir(Z) <> 0 Then
                        ' The start arrow goes straight up or down from the offset point to the
                        ' unshifted line point in the same column, labelled with qy rounded to
                        ' three decimals.
                        D = Xp1 : c = Yo + (MyG.Ymax - R.RL(i).yp(Z)) * SCLy
                        Draw_Arrow_FromTo(g, Xp1, Yp1, D, c, Round(R.RL(i).qy(Z, MyN), 3), False, Color.Red,
                                          MyFont, MySolidBrushP)

                    End If 'If R.RL(i).yDir(z) <> 0 Then
                    '***************************************************************************
                    For Z = 1 To R.RL(i).np Step MyStep

                        If R.RL(i).yDir(Z) <> 0 Then
                            NLN2 = NLN2 + 1
                            '*********************************************************************************
                            V = Yo + (MyG.Ymax - R.RL(i).yp(Z)) * SCLy +
                                (Abs(R.RL(i).qy(Z, MyN)) * SCLDraw * R.RL(i).yDir(Z))
                            U = Xo + (R.RL(i).xp(Z) - MyG.Xmin) * SCLx
                            ' Consecutive offset points are joined by one straight segment, not
                            ' the stepped outline used for flow.
                            g.DrawLine(MyPEN, Xp1, Yp1, U, V)
                            Xp1 = U : Yp1 = V


                            If NLN2 = MaxPlines Then
                                'make last point ... if necessary
                                D = U
                                c = Yo + (MyG.Ymax - R.RL(i).yp(Z)) * SCLy
                                Draw_Arrow_FromTo(g, Xp1, Yp1, D, c, Round(R.RL(i).qy(Z, MyN), 3), False, Color.Red,
                                                  MyFont, MySolidBrushP)

                                NLN2 = 0
                            End If

                        End If 'If R.RL(i).yDir(z) <> 0 Then
                    Next Z
                    '***************************************************************************
                    'make last point ... if necessary
                    Z = R.RL(i).np
                    If R.RL(i).yDir(Z) <> 0 Then
                        ' D takes U, the X of the last point handled in the loop, which is point
                        ' np itself when its yDir is non-zero.
                        D = U
                        c = Yo + (MyG.Ymax - R.RL(i).yp(Z)) * SCLy
                        Draw_Arrow_FromTo(g, Xp1, Yp1, D, c, Round(R.RL(i).qy(Z, MyN), 3), False, Color.Red,
                                          MyFont, MySolidBrushP)

                    End If 'If R.RL(i).yDir(z) <> 0 Then
                    '***************************************************************************
                    '***************************************************************************

                Next i

            Catch ex As Exception

            End Try
        End If 'MyG.ReverseY = True
        MyPEN.Dispose()
        MyFont.Dispose()
        MySolidBrush.Dispose()
        MySolidBrushP.Dispose()
    End Sub

    ''' <summary>
    ''' Returns a pixels-per-unit factor that fits the largest result into half of the free space
    ''' around the wall, and passes the larger of the two maxima out through ValMax. Dim1 collects
    ''' sxi, sxj and optionally up and Abs(uWave); Dim2 collects sy when OptConsiderSV is set. Each
    ''' maximum is divided into its margin, and the smaller quotient is returned.
    ''' </summary>
    Public Function Set_RT_Wall_ResultScale(ByRef MyN As Integer,
                                            ByRef R As RT_Wall,
                                            ByRef ST As Stage,
                                            ByRef MyGS As GraphSetting,
                                            ByRef MyI As ProjectInformation,
                                            ByRef ValMax As Double,
                                            ByVal OptConsiderU As Boolean,
                                            ByVal OptConsiderSV As Boolean,
                                            ByVal OptConsiderWave As Boolean) As Double

        Dim K As Integer
        Dim ic, nh As Integer
        Dim Dim1, Dim2 As Double
        Dim ScaleX, ScaleY As Double
        ScaleX = MyGS.ScaleX
        ScaleY = MyGS.ScaleY
        Dim MarginX, MarginY As Double
        'minimum margin redine from graph settings
        Const MyMinimumMargin As Double = 0.5
        '**************************************  GET WALL BOUNDARIES ***************************
        'they do not change betwen RT walls but must be recalculated for other types
        Dim xR, xL, yT, yB As Double

        Try
            ic = R.RL.GetUpperBound(0)

            ' The wall box spans x(0) to x(0)+B horizontally and y(0) to y(0)+H vertically.
            xL = R.x(0)
            xR = R.x(0) + R.B
            yB = R.y(0)
            yT = yB + R.H




            '***********************************************
            'find max vales with NOT prescribed deflections
            '*********************************************** 
            For K = 0 To ic
                ' Only lines with xp, IsAtBot and IsKey all set are counted, and only their first
                ' and last points are read. Dim1 starts at 0 and takes signed maxima of sxi, sxj
                ' and up, so negative values never raise it; uWave enters as an absolute value.
                If R.RL(K).xp IsNot Nothing AndAlso R.RL(K).IsAtBot IsNot Nothing AndAlso R.RL(K).IsKey IsNot Nothing Then
                    nh = R.RL(K).xp.GetUpperBound(0)

                    Dim1 = Max(R.RL(K).sxi(0, MyN), Dim1)
                    Dim1 = Max(Dim1, R.RL(K).sxi(nh, MyN))
                    Dim1 = Max(R.RL(K).sxj(0, MyN), Dim1)
                    Dim1 = Max(Dim1, R.RL(K).sxj(nh, MyN))
                End If 'If R.RL(K).xp Is Nothing=false then
            Next 'K
            If OptConsiderSV = True Then
                '***********************************************
                'find max vales with NOT prescribed deflections
                '*********************************************** 
                For K = 0 To ic
                    If R.RL(K).xp IsNot Nothing AndAlso R.RL(K).IsAtBot IsNot Nothing AndAlso R.RL(K).IsKey IsNot Nothing Then
                        nh = R.RL(K).xp.GetUpperBound(0)
                        Dim2 = Max(R.RL(K).sy(0, MyN), Dim2)
                        Dim2 = Max(Dim2, R.RL(K).sy(nh, MyN))
                    End If 'If R.RL(K).xp Is Nothing=false then
                Next 'K
            End If
            If OptConsiderU = True Then
                '***********************************************
                'find max vales with NOT prescribed deflections
                '*********************************************** 
                For K = 0 To ic
                    If R.RL(K).xp IsNot Nothing AndAlso R.RL(K).IsAtBot IsNot Nothing AndAlso R.RL(K).IsKey IsNot Nothing Then
                        nh = R.RL(K).xp.GetUpperBound(0)
                        Dim1 = Max(R.RL(K).up(0, MyN), Dim1)
                        Dim1 = Max(Dim1, R.RL(K).up(nh, MyN))
                    End If 'If R.RL(K).xp Is Nothing=false then
                Next 'K
            End If
            If OptConsiderWave = True Then
                '***********************************************
                'find max vales with NOT prescribed deflections
                '*********************************************** 
                For K = 0 To ic
                    If R.RL(K).xp IsNot Nothing AndAlso R.RL(K).IsAtBot IsNot Nothing AndAlso R.RL(K).IsKey IsNot Nothing Then
                        nh = R.RL(K).xp.GetUpperBound(0)
                        Dim1 = Max(Abs(R.RL(K).uWave(0, MyN)), Dim1)
                        Dim1 = Max(Dim1, Abs(R.RL(K).uWave(nh, MyN)))
                    End If 'If R.RL(K).xp Is Nothing=false then
                Next 'K
            End If


            '*******************************************
            MarginX = xL - Max(ST.SurfaceL(0).X, MyI.Left)
            ' MarginX is the narrower of the left and right gaps between the wall and the outer
            ' limit. Each limit is the tighter of the stage surface end and the project bound.
            ' MarginY is the smaller of the top and bottom gaps, and both margins are converted to
            ' pixels and halved.
            MarginX = Min(MarginX, Min(ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X, MyI.Right) - xR)

            MarginX = MarginX * ScaleX * MyMinimumMargin

            '*******************************************
            MarginY = Min(MyI.Top - yT, yB - MyI.Bottom)
            MarginY = MarginY * ScaleY * MyMinimumMargin

            ' A zero maximum becomes 1 so the division is defined, and the pixel margin itself
            ' then becomes the factor.
            If Dim1 = 0 Then Dim1 = 1
            If Dim2 = 0 Then Dim2 = 1

            ' Example: gaps of 10 and 15 with ScaleX 8 give MarginX 40 px, and Dim1 of 4 makes
            ' that 10. Top and bottom gaps of 6 and 3 with ScaleY 8 give 12 px, and Dim2 of 1
            ' keeps 12, so 10 is returned.
            MarginX = MarginX / Dim1
            MarginY = MarginY / Dim2

            ' A zero vertical margin falls back to the horizontal one, so it cannot force the
            ' result to 0.
            If MarginY = 0 Then MarginY = MarginX

            ValMax = Max(Dim2, Dim1)

            Return Min(MarginX, MarginY)
        Catch ex As Exception
            ' Any exception, such as an out-of-range index, yields a factor of 1.
            Return 1
        End Try

    End Function
    ''' <summary>
    ''' Returns an angle in radians for line nL of R, from its end points and the wall limits found
    ''' at its midpoint; a line without xp gives 0.
    ''' </summary>
    Public Function B_RT_Wall(ByRef R As RT_Wall, ByVal nL As Integer) As Double

        '*********************************************
        Dim X_, _X, Y_, Y__, Beta As Double

        If R.RL(nL).xp Is Nothing = False Then
            Dim X, Y, Temp As Double
            '******************************************************************
            'assume dir is left: DOWN-UP, down=low X, UP=High X
            Dim nh = R.RL(nL).xp.GetUpperBound(0)
            Dim X1 As Double = R.RL(nL).xp(0)
            Dim X2 As Double = R.RL(nL).xp(nh)
            Dim Y1 As Double = R.RL(nL).yp(0)
            Dim Y2 As Double = R.RL(nL).yp(nh)

            X = (R.RL(nL).xp(0) + R.RL(nL).xp(nh)) / 2
            Y = (R.RL(nL).yp(0) + R.RL(nL).yp(nh)) / 2
            ' Y_ and Y__ are the wall limits in y at the midpoint X, and X_ and _X the limits in x
            ' at elevation Y; the cases below compare the midpoint with them for exact equality.
            Find_RT_Ylimits_AtX(R, X, Y_, Y__)
            Find_RT_Xlimits_AtEL(R, Y, X_, _X)
            If Y = Y_ And Y1 = Y2 Then Return PI / 2
            ' This case sets 3π/2 without returning, so later steps can still replace it.
            If Y = Y__ And Y1 = Y2 Then Beta = 3 * PI / 2
            If X1 = X2 Then
                If X = X_ Then
                    Return 0
                ElseIf X = _X Then
                    Return PI
                End If
            End If
            ' Swaps the end points so that Y1 ≤ Y2, making Y2 − Y1 non-negative in the arctangents
            ' below.
            If Y2 < Y1 Then
                Temp = X2
                Dim TempY As Double = Y2
                X2 = X1 : Y2 = Y1 : X1 = Temp : Y1 = TempY
            End If

            If X = X_ Then
                ' In a single-line If, every statement after Then belongs to it, so Return runs
                ' only when X2 < X1; otherwise Beta is kept and evaluation continues. For example,
                ' (1,0) to (0,2) gives Atan(−0.5) ≈ −0.464, and adding 2π returns ≈ 5.82.
                Beta = Atan((X2 - X1) / (Y2 - Y1)) : If X2 < X1 Then Beta += 2 * PI : Return Beta
            End If
            If X = _X Then
                ' Same structure: only when X2 < X1 is Beta mirrored to π − Beta and returned.
                Beta = Atan((X1 - X2) / (Y2 - Y1)) : If X2 < X1 Then Beta = PI - Beta : Return Beta
            End If
            'find beta on wall or segment
            If R.RL(nL).IsAtBot IsNot Nothing Then
                ' For a bottom line not marked as key, the ends are ordered by X and Beta is 3π/2
                ' plus the slope angle; a flat line from (0,0) to (2,0) gives 3π/2.
                If R.RL(nL).IsAtBot(0) And R.RL(nL).IsKey(0) = False Then
                    'beta is element angle or wall angle
                    If X2 < X1 Then
                        SwapValues(X2, X1) : SwapValues(Y2, Y1)
                    End If
                    Beta = (3 * PI / 2) + Atan((Y2 - Y1) / (X1 - X2))
                Else
                    'beta is between element wall

                    X1 = R.x(nL) : X2 = R.x(nL + 1) : Y1 = R.y(nL) : Y2 = R.y(nL + 1)
                    ' Otherwise the angle comes from wall vertices nL and nL+1, so R.x and R.y
                    ' must hold an entry at nL+1.
                    Beta = PI / 2 - FindAnglefromX(X2, Y2, X1, Y1)


                End If
            End If 'If R.RL(i).IsAtBot IsNot Nothing = True Then
        End If 'If R.RL(i).xp Is Nothing = False
        ' If IsAtBot is Nothing, Beta keeps whatever an earlier step set, or 0.
        Return Beta
    End Function


   
End Module
