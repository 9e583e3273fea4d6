' Draws analysis results onto a plan-view Graphics surface. Each model point is mapped to pixels
' through the GraphSetting's Xmin, Ymax and scales, with Y flipped so that north points up. Pile
' and spring reactions are split into plan components and drawn as labelled leader arrows via
' DrawLeaderFrom, or as an Fz text, depending on LAT_RES. Slab-strip moment or shear values go
' through Draw_Along_Points, which builds a filled diagram polygon beside the strip. Module-level
' settings (ShowPileDirection, ShowTransparentLevel/Model, MyFontMedium) change what every routine
' here draws.
Imports System.Drawing.Drawing2D

Partial Module MOD_DrawHelicalPileResults

    Partial Public Class DrawHelicalPileResults

        ''' <summary>
        ''' Draws the plan-view reaction for one pile from its first PYpileRES entry. LAT_RES
        ''' chooses the display: 1 resultant, 2 both components, 3 X only, 4 Y only, 5 VBOT-only
        ''' components, 6 axial text. Any other LAT_RES value draws nothing except the optional
        ''' pile-direction leader.
        ''' </summary>
        Public Shared Sub DrawShearsOnPlan(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As MOD_HelicalPileResults.StressPoint, ByRef MyG As MODgraphs.GraphSetting, Xo As Double, Yo As Double, ByRef F As MOD_Footings.FootingPile, ByRef LAT_RES As Integer, ByRef MyPEN As Pen, ByRef SCLLOAD As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef OptShowLocal As Boolean)
            Dim myX As Integer
            Dim myY As Integer
            Dim MyXcur As Double
            Dim MyYcur As Double
            Dim myAngX As Double
            Dim MyFx, MyFy As Double
            Dim MyAngLoadX, MyAngLoadY As Double
            Dim myAngLocal As Double
            Dim myDXnew, myDYnew As Double
            Dim MyVal As Double
            Dim MyAxialV As Double
            Dim Mytext As String
            Dim myAlpha As Double
            Dim MyPt As PointF
            Dim MyStringToDraw As String

            MyXcur = F.MyPile.MyPile.X
            MyYcur = F.MyPile.MyPile.Y
            ' AnglePlan is in degrees, and both the plan rotation myAngLocal and its
            ' quarter-turn-back companion myAngX are derived from it.
            myAngLocal = Mod_Math.RAD(F.MyPile.MyPile.AnglePlan)
            myAngX = myAngLocal - Math.PI / 2

            'global reactions
            MyFx = W.PYpileRES(0).VBOT_XX + W.PYpileRES(0).FReaction_XX
            ' FReaction_XX is added but FReaction_YY is subtracted. The two sign conventions
            ' differ, so changing either alters the drawn direction.
            MyFy = W.PYpileRES(0).VBOT_YY - W.PYpileRES(0).FReaction_YY
            ' Scales the lateral reaction by sin(pile Angle) and rotates it by the plan angle.
            ' Worked example: with AnglePlan 0 and Angle 90, myAngX is -pi/2, so myDXnew = Fx and
            ' myDYnew = Fy.
            myDXnew = MyFx * Math.Sin(Mod_Math.RAD(F.MyPile.MyPile.Angle)) * Math.Cos(myAngLocal) + MyFy * Math.Sin(Mod_Math.RAD(F.MyPile.MyPile.Angle)) * Math.Cos(myAngX)
            myDYnew = -MyFy * Math.Sin(Mod_Math.RAD(F.MyPile.MyPile.Angle)) * Math.Sin(myAngX) - MyFx * Math.Sin(Mod_Math.RAD(F.MyPile.MyPile.Angle)) * Math.Sin(myAngLocal)

            'result axial load
            If Not OptShowLocal Then
                ' In global mode the Fz label shows only the Paxial·sin(Angle) part. In local mode
                ' (Else branch) it shows Paxial unchanged.
                myAlpha = W.PYpileRES(0).Paxial * Math.Sin(Mod_Math.RAD(F.MyPile.MyPile.Angle))
                'Axial contribution
                MyAxialV = W.PYpileRES(0).Paxial * Math.Cos(Mod_Math.RAD(F.MyPile.MyPile.Angle))
                ' The horizontal share of the axial load, Paxial·cos(Angle), is pushed along the
                ' plan direction. It is skipped when zero, e.g. for a pile at Angle 90.
                If MyAxialV <> 0 Then
                    myDXnew = myDXnew + MyAxialV * Math.Cos(myAngLocal)
                    myDYnew = myDYnew - MyAxialV * Math.Sin(myAngLocal)
                End If
            Else
                myAlpha = W.PYpileRES(0).Paxial
            End If

            ' Converts model coordinates to pixels and assigns the result to Integer, so it is
            ' rounded to whole pixels. Y is measured down from MyG.Ymax because screen Y grows
            ' downward.
            myX = (Xo + (MyXcur - MyG.Xmin) * MyG.ScaleX)
            myY = (Yo + (MyG.Ymax - MyYcur) * MyG.ScaleY)

            Select Case LAT_RES

                Case 2 'LATERAL RESULT (Y-Y)
                    'global y
                    MyAngLoadY = 0
                    ' The horizontal arrow points at angle 0 for positive values and is turned by
                    ' pi for negative ones. The label always shows the absolute value.
                    If myDXnew < 0 Then MyAngLoadY = MyAngLoadY + Math.PI

                    MyVal = Math.Abs(myDXnew) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(myDXnew), MyI.RoundF) & MyI.UnitF
                    ' A zero component, or SCLLOAD of 0, gives zero length and no leader is drawn.
                    If MyVal > 0 Then
                        DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, MyPEN, MyFontMedium)
                    End If

                    MyAngLoadY = Math.PI / 2
                    ' The vertical arrow is pi/2 and flips by pi when myDYnew is positive. This is
                    ' the opposite test to the X arrow, matching the flipped screen Y axis.
                    If myDYnew > 0 Then MyAngLoadY = MyAngLoadY + Math.PI

                    MyVal = Math.Abs(myDYnew) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(myDYnew), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, MyPEN, MyFontMedium)

                Case 1
                    ' Y is negated before taking the angle so that the arrow direction follows
                    ' screen axes.
                    MyAngLoadX = FindAnglefromX(myDXnew, -myDYnew, 0, 0)
                    ' Worked example: components 3 and 4 give a label of 5 and a leader of
                    ' 5·SCLLOAD pixels. The text keeps the unscaled value.
                    MyVal = Math.Sqrt(myDXnew ^ 2 + myDYnew ^ 2)
                    Mytext = Math.Round(Math.Abs(MyVal), MyI.RoundF) & MyI.UnitF
                    MyVal = MyVal * SCLLOAD
                    If MyVal > 0 Then DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadX, 10, 0, Mytext, MyPEN, MyFontMedium)

                Case 3
                    'local X
                    MyAngLoadY = 0
                    If myDXnew < 0 Then MyAngLoadY = MyAngLoadY + Math.PI

                    MyVal = Math.Abs(myDXnew) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(myDXnew), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then
                        DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, MyPEN, MyFontMedium)
                    End If

                Case 4
                    'here in order to flip axis
                    MyAngLoadY = Math.PI / 2
                    If myDYnew > 0 Then MyAngLoadY = MyAngLoadY + Math.PI
                    MyVal = Math.Abs(myDYnew) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(myDYnew), MyI.RoundF) & MyI.UnitF

                    If MyVal > 0 Then
                        DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, MyPEN, MyFontMedium)
                    End If

                Case 5 'TETA X

                    ' Recomputes the components from VBOT only, times sin(Angle). This drops
                    ' FReaction and the axial contribution computed above, and the arrows are
                    ' aligned with the pile's plan axes.
                    myDXnew = W.PYpileRES(0).VBOT_XX * Math.Sin(Mod_Math.RAD(F.MyPile.MyPile.Angle))
                    myDYnew = W.PYpileRES(0).VBOT_YY * Math.Sin(Mod_Math.RAD(F.MyPile.MyPile.Angle))

                    MyAngLoadX = myAngLocal
                    If myDXnew < 0 Then MyAngLoadX = MyAngLoadX + Math.PI
                    MyVal = Math.Abs(myDXnew) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(myDXnew), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then
                        DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadX, 10, 0, Mytext, MyPEN, MyFontMedium)
                    End If

                    MyAngLoadX = myAngLocal + Math.PI / 2
                    If myDYnew > 0 Then MyAngLoadX = MyAngLoadX - Math.PI
                    MyVal = Math.Abs(myDYnew) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(myDYnew), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then
                        ' The transverse component is drawn in violet instead of MyPEN, so the two
                        ' local components can be told apart.
                        DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadX, 10, 0, Mytext, Pens.Violet, MyFontMedium)
                    End If

                Case 6 ' AXIAL
                    MyStringToDraw = "Fz=" & Math.Round(myAlpha, MyI.RoundF) & MyI.UnitF
                    ' The text starts 20 pixels left of and 8 pixels below the pile point. Unlike
                    ' the spring routine, the sign of Fz is kept.
                    MyPt.X = myX - 20
                    MyPt.Y = myY + 8
                    g.DrawString(MyStringToDraw, ModMain.MyFontMedium, Brushes.Black, MyPt)

            End Select


            ' Adds a dashed 30-pixel leader along the pile's plan angle, labelled with the rounded
            ' AnglePlan. The pen is created and disposed per call.
            If ShowPileDirection Then
                Dim MyPen1 As Pen = New Pen(Color.DarkCyan)
                MyPen1.DashStyle = Drawing2D.DashStyle.Dash
                DrawLeaderFrom(g, myX, myY, 30, myAngLocal, 10, 0, Math.Round(F.MyPile.MyPile.AnglePlan) & "x-x", MyPen1, MyFontMedium)
                MyPen1.Dispose()
            End If

        End Sub

        ''' <summary>
        ''' Same display logic as DrawShearsOnPlan, but for a support whose global Fx, Fy and Fz are
        ''' passed in directly. No inclination projection or axial contribution is applied.
        ''' </summary>
        Public Shared Sub DrawSpringReactionsOnPlan(ByRef g As Graphics, ByVal MyN As Integer, ByRef x As Double, ByRef y As Double, ByRef Fx As Double, ByRef Fy As Double, ByRef Fz As Double, ByRef MyG As MODgraphs.GraphSetting, Xo As Double, Yo As Double, ByRef LAT_RES As Integer, ByRef MyPEN As Pen, ByRef SCLLOAD As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim MyFx, MyFy, MyFz As Double
            Dim MyAngLoadX, MyAngLoadY As Double
            Dim MyVal As Double
            Dim Mytext As String
            Dim MyStringToDraw As String

            Dim Mom As Double
            Dim myX As Integer
            Dim myY As Integer


            ' Mom stays 0 throughout, so the "local" arrows of case 5 and the direction leader are
            ' drawn along global X.
            Mom = 0

            'global reactions
            MyFx = Fx
            MyFy = Fy
            MyFz = Fz


            myX = (Xo + (x - MyG.Xmin) * MyG.ScaleX)
            myY = (Yo + (MyG.Ymax - y) * MyG.ScaleY)

            Select Case LAT_RES

                Case 2 'LATERAL RESULT (Y-Y)
                    'global y
                    MyAngLoadY = 0
                    If MyFx < 0 Then MyAngLoadY = MyAngLoadY + Math.PI

                    MyVal = Math.Abs(MyFx) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(MyFx), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then
                        DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, MyPEN, MyFontMedium)
                    End If

                    MyAngLoadY = Math.PI / 2
                    ' The vertical arrow flips when Fy is positive, following the same screen-Y
                    ' convention as the pile routine.
                    If MyFy > 0 Then MyAngLoadY = MyAngLoadY + Math.PI

                    MyVal = Math.Abs(MyFy) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(MyFy), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, MyPEN, MyFontMedium)

                Case 1
                    ' Y is negated so the resultant's angle matches screen axes. Fx 3 and Fy 4
                    ' draw a leader labelled 5.
                    MyAngLoadX = FindAnglefromX(MyFx, -MyFy, 0, 0)
                    MyVal = Math.Sqrt(MyFx ^ 2 + MyFy ^ 2)
                    Mytext = Math.Round(Math.Abs(MyVal), MyI.RoundF) & MyI.UnitF
                    MyVal = MyVal * SCLLOAD
                    If MyVal > 0 Then DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadX, 10, 0, Mytext, MyPEN, MyFontMedium)

                Case 3
                    'local X
                    MyAngLoadY = 0
                    If MyFx < 0 Then MyAngLoadY = MyAngLoadY + Math.PI

                    MyVal = Math.Abs(MyFx) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(MyFx), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then
                        DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, MyPEN, MyFontMedium)
                    End If

                Case 4
                    'FORCE 
                    MyAngLoadY = Math.PI / 2
                    If MyFy > 0 Then MyAngLoadY = MyAngLoadY + Math.PI

                    MyVal = Math.Abs(MyFy) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(MyFy), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then
                        DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, MyPEN, MyFontMedium)
                    End If

                Case 5 'TETA X
                    ' Case 5 reuses the passed forces unchanged. With Mom at 0 it draws the same
                    ' arrows as case 2, except that the Y arrow direction test is inverted and the
                    ' arrow is violet.
                    MyFx = Fx
                    MyFy = Fy
                    'new angle
                    MyAngLoadY = Mom
                    If MyFx < 0 Then MyAngLoadY = MyAngLoadY + Math.PI
                    MyVal = Math.Abs(MyFx) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(MyFx), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, MyPEN, MyFontMedium)

                    MyAngLoadY = Mom + Math.PI / 2
                    If MyFy > 0 Then MyAngLoadY = MyAngLoadY - Math.PI
                    MyVal = Math.Abs(MyFy) * SCLLOAD
                    Mytext = Math.Round(Math.Abs(MyFy), MyI.RoundF) & MyI.UnitF
                    If MyVal > 0 Then
                        DrawLeaderFrom(g, myX, myY, MyVal, MyAngLoadY, 10, 0, Mytext, Pens.Violet, MyFontMedium)
                    End If

                Case 6 ' AXIAL
                    ' Fz is shown as an absolute value, so tension and compression read the same
                    ' here.
                    MyStringToDraw = "Fz=" & Math.Round(Math.Abs(MyFz), MyI.RoundF) & MyI.UnitF
                    Dim MyPt As PointF
                    MyPt.X = myX - 20
                    MyPt.Y = myY + 8
                    g.DrawString(MyStringToDraw, ModMain.MyFontMedium, Brushes.Black, MyPt)

            End Select

            If ShowPileDirection Then
                Dim MyPen1 As Pen = New Pen(Color.DarkCyan)
                MyPen1.DashStyle = Drawing2D.DashStyle.Dash

                ' With no rotation stored for springs, the direction leader always points along
                ' angle 0 and is labelled "0x-x".
                DrawLeaderFrom(g, myX, myY, 30, Mom, 10, 0, Math.Round(0) & "x-x", MyPen1, MyFontMedium)
                MyPen1.Dispose()
            End If

        End Sub

        Public Shared Sub Draw_SlabStripResultsMoment(ByRef g As Graphics, ByRef W As MOD_SlabStrip.SlabStripResults, MyG As MODgraphs.GraphSetting, SCLDraw As Double,
                ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, MyPen As Pen,
                ByRef Offset As Double, ByVal iR As Integer, ByVal MyUnit As String, ByRef OptTypeValSwitch As Boolean, ByRef Show_MinMaxB As Boolean)

            Dim i1 As Integer
            Dim N As Integer
            Dim VAL1() As Double
            Dim VAL2() As Double
            ' Any error, for example Mxx having fewer entries than x, jumps to L0 and nothing is
            ' drawn.
            On Error GoTo L0

            ' The station count comes from W.x, so Mxx must have at least as many entries.
            N = W.x.GetUpperBound(0)
            ReDim VAL1(N)
            ReDim VAL2(N)
            'Val Principal
            For i1 = 0 To N
                VAL1(i1) = W.Mxx(i1)
                VAL2(i1) = VAL1(i1)
            Next i1

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VAL1, VAL2, iR, MyUnit, OptTypeValSwitch, Show_MinMaxB)
L0:
        End Sub
        Public Shared Sub Draw_SlabStripResultsShear(ByRef g As Graphics, ByRef W As MOD_SlabStrip.SlabStripResults, MyG As MODgraphs.GraphSetting, SCLDraw As Double,
                    ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, MyPen As Pen,
                    ByRef Offset As Double, ByVal iR As Integer, ByVal MyUnit As String, ByRef OptTypeValSwitch As Boolean, ByRef Show_MinMaxB As Boolean)

            Dim i1 As Integer
            Dim N As Integer
            Dim VAL1() As Double
            Dim VAL2() As Double
            ' An error while copying, such as Vxx shorter than x, skips the drawing entirely.
            On Error GoTo L0

            N = W.x.GetUpperBound(0)
            ReDim VAL1(N)
            ReDim VAL2(N)
            'Val Principal
            For i1 = 0 To N
                VAL1(i1) = W.Vxx(i1)
                VAL2(i1) = VAL1(i1)
            Next i1


            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VAL1, VAL2, iR, MyUnit, OptTypeValSwitch, Show_MinMaxB)

L0:
        End Sub
        ''' <summary>
        ''' Draws a closed filled diagram along a straight strip. The polygon runs from the strip's
        ''' baseline out to the value curve at each station and back to the baseline. VALI and VALJ
        ''' are the values just before and after each station, so a step between them appears as a
        ''' vertical jump.
        ''' </summary>
        Public Shared Sub Draw_Along_Points(ByRef g As Graphics, ByRef W As MOD_SlabStrip.SlabStripResults, MyG As MODgraphs.GraphSetting, ByVal SCLDraw As Double,
                    ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As Pen,
                    ByRef Offset As Double, ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByVal MyUnit As String, ByRef OptTypeValSwitch As Boolean, ByRef Show_MinMaxB As Boolean)
            Dim MyFont As New Font("Arial", 8)
            Dim MyAttriFillA As Integer
            Dim i1 As Integer
            Dim N As Integer
            Dim x1 As Integer
            Dim y1 As Integer
            Dim x2 As Integer
            Dim y2 As Integer
            Dim x3 As Integer
            Dim y3 As Integer
            Dim Mybrush As New SolidBrush(Color.Black)
            Dim MyBrushNeg As Brush = New SolidBrush(Color.Black)
            Dim SCLX, SCLY As Double
            Dim MyAngLocal As Double
            Dim MygPath As Drawing2D.GraphicsPath

            SCLX = MyG.ScaleX
            SCLY = MyG.ScaleY
            MygPath = New Drawing2D.GraphicsPath

            Try
                ' N is taken from VALI, so W.x, W.y and VALJ must each have at least N+1 entries.
                ' A shorter array throws, and the catch below swallows the error.
                N = VALI.GetUpperBound(0)
                ' A single direction from the first to the last station is used for every point,
                ' so curved strips are offset as if straight. Adding pi/2 gives the perpendicular
                ' along which values are plotted.
                MyAngLocal = FindAnglefromX(W.x(N), W.y(N), W.x(0), W.y(0))
                MyAngLocal = MyAngLocal + Math.PI / 2
                'first value
                i1 = 0
                ' Offset is in model units and is scaled with ScaleX/ScaleY. Values below are
                ' scaled only by SCLDraw, so they are already in pixels.
                y1 = (Yo + (MyG.Ymax - W.y(i1)) * SCLY + Offset * Math.Sin(MyAngLocal) * SCLY)
                x1 = (Xo + (W.x(i1) - MyG.Xmin) * SCLX - Offset * Math.Cos(MyAngLocal) * SCLX)

                For i1 = 0 To N
                    ' Worked example: when MyAngLocal is pi/2 (sin 1, cos 0), a value of 10 with
                    ' SCLDraw 2 moves the point 20 pixels down the screen and not sideways.
                    y2 = (Yo + (MyG.Ymax - W.y(i1)) * SCLY + VALI(i1) * SCLDraw * Math.Sin(MyAngLocal) + Offset * Math.Sin(MyAngLocal) * SCLY)
                    x2 = (Xo + (W.x(i1) - MyG.Xmin) * SCLX - VALI(i1) * SCLDraw * Math.Cos(MyAngLocal) - Offset * Math.Cos(MyAngLocal) * SCLX)
                    MygPath.AddLine(x1, y1, x2, y2)

                    y3 = (Yo + (MyG.Ymax - W.y(i1)) * SCLY + VALJ(i1) * SCLDraw * Math.Sin(MyAngLocal) + Offset * Math.Sin(MyAngLocal) * SCLY)
                    x3 = (Xo + (W.x(i1) - MyG.Xmin) * SCLX - VALJ(i1) * SCLDraw * Math.Cos(MyAngLocal) - Offset * Math.Cos(MyAngLocal) * SCLX)
                    MygPath.AddLine(x2, y2, x3, y3)
                    x1 = x3
                    y1 = y3
                Next

                i1 = N
                y1 = (Yo + (MyG.Ymax - W.y(i1)) * SCLY + Offset * Math.Sin(MyAngLocal) * SCLY)
                x1 = (Xo + (W.x(i1) - MyG.Xmin) * SCLX - Offset * Math.Cos(MyAngLocal) * SCLX)
                ' Returns from the last value point to the last station's baseline. CloseFigure
                ' then joins back to the first baseline point, enclosing the area.
                MygPath.AddLine(x2, y2, x1, y1)
                MygPath.CloseFigure()
                ' Fill alpha is at least 25, so a lower transparency setting never makes the
                ' diagram invisible.
                MyAttriFillA = Math.Max(ShowTransparentLevel, 25)
                Mybrush.Color = ReturnColor(ShowTransparentModel, MyAttriFillA, MyFillBrush.Color)
                g.FillPath(Mybrush, MygPath)
                g.DrawPath(MyPen, MygPath)

            Catch ex As Exception
            End Try
            ' The path and brushes are disposed whether or not drawing failed, since the Try block
            ' catches everything.
            MygPath.Dispose()
            MyBrushNeg.Dispose()
            Mybrush.Dispose()
            MyFont.Dispose()

            ' Min/max labels are plotted even when the polygon drawing above failed. They use the
            ' same VALI/VALJ arrays and offset.
            If Show_MinMaxB Then PlotValuesLocalMaximaMin(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)

        End Sub

    End Class

End Module
