' Draws one wall element's per-stage results onto a GDI+ Graphics surface and builds the text
' lines that define and stage its beam. The force diagrams (shear envelope, axial force, hoop)
' pack values into arrays and pass them to the shared Draw_NewSinglePointGraph or
' Draw_NewDoublePointGraph routines. The three ratio bars (moment, combined, shear) instead paint
' one colored rectangle per span between consecutive EL entries, using interpolatedColor. Stage
' index MyN picks the column of each two-dimensional result array and, through WallProperty(MyN),
' the section. Seven of the nine drawing methods draw only when MyG.ReverseY is set.
' AddParatieBeam compares IsActive for stage MyN with stage MyN - 1.
Partial Module MOD_WallElements
    Partial Public Class WallElement
        ''' <summary>
        ''' Draws the positive and the negative shear envelope as two point series on the same axes.
        ''' Both are scaled by the S of the stage's section and given VultL and VultR. Graph setting
        ''' 9 serves both calls, with its UseLine flag switched off while they run.
        ''' </summary>
        Sub Draw_ShearEnvelopeGlobal(ByRef g As Graphics, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef ShowMaxMinB As Boolean, ByRef DS As DesignSection, ByRef WSEC() As Wall, ByRef MyN As Integer, ByRef MyI As ProjectInformation)

            Dim i As Integer
            Dim j As Integer
            Dim myUN As String

            Dim MyPen As New System.Drawing.Pen(Drawing.Color.DarkBlue)
            MyPen.Width = 2.0!
            Dim MySolidBrush As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrushNeg As New System.Drawing.SolidBrush(Color.Black)
            Dim LineSpace As Integer = 1

            Dim TMP_UseLine As Boolean

            Try
                ' UseLine is saved before it is changed and restored after the Try block. Because
                ' the Catch swallows any exception, the shared setting 9 gets back its previous
                ' value even when a drawing call fails.
                TMP_UseLine = DrawResultsSettings(9).UseLine
                DrawResultsSettings(9).UseLine = False

                ' S is taken from the section that WallProperty assigns to stage MyN, so a section
                ' change between stages changes the scale.
                Dim S As Double = WSEC(MyWW.WallProperty(MyN)).S

                ' The arrays hold two slots per element, one for each end. An upper bound of 4 in
                ' VI gives IDcount = 9, that is indices 0 to 9 for five elements.
                Dim IDcount As Integer = (((MyWW.VI.GetUpperBound(0) * 2) + 1) * 1)
                ' A one-column two-dimensional array is the value layout the graph routine takes.
                Dim PP(IDcount, 0) As Double
                Dim EEL(IDcount) As Double
                Dim cc As Integer = 0

                ' The unit label is force over length built from the project units: UnitF "F" and
                ' UnitL "L" give "F/L".
                myUN = MyI.UnitF & "/" & MyI.UnitL

                '' DOUBLE POINTS
                Dim DOUBLEPOINT As Boolean = False
                ' When the design section uses springs, the graph is told to draw paired points.
                If DS.UseSprings Then DOUBLEPOINT = True

                For j = 0 To MyWW.VJenvGlobalP.GetUpperBound(0)
                    ' Element j fills slots 2j and 2j+1 with its I-end and J-end values, both at
                    ' EL(j). For j = 3 these are slots 6 and 7, so each element shows as two
                    ' points at one elevation.
                    cc = (j * 2)
                    PP(cc, 0) = MyWW.VIenvGlobalP(j)
                    PP(cc + 1, 0) = MyWW.VJenvGlobalP(j)
                    EEL(cc) = MyWW.EL(j)
                    EEL(cc + 1) = MyWW.EL(j)

                Next

                ' The positive pass uses MySolidBrush and places the graph from the element's X
                ' together with Xo and Yo.
                Call Draw_NewSinglePointGraph(g, 0, PP, EEL, S, MyG, DrawResultsSettings(9), SCLDraw, MyWW.X, Xo, Yo, ShowMaxMinB, myUN, 1, MySolidBrush, False, MyGS, LineSpace, MyWW.VultL, MyWW.VultR, MyFont, DOUBLEPOINT)

                ' The negative pass overwrites only PP. EEL keeps the elevations written in the
                ' positive pass, so the P and N arrays must index elements the same way.
                For j = 0 To MyWW.VJenvGlobalN.GetUpperBound(0)
                    cc = (j * 2)
                    PP(cc, 0) = MyWW.VIenvGlobalN(j)
                    PP(cc + 1, 0) = MyWW.VJenvGlobalN(j)

                Next

                Call Draw_NewSinglePointGraph(g, 0, PP, EEL, S, MyG, DrawResultsSettings(9), SCLDraw, MyWW.X, Xo, Yo, ShowMaxMinB, myUN, 1, MySolidBrushNeg, False, MyGS, LineSpace, MyWW.VultL, MyWW.VultR, MyFont, DOUBLEPOINT)


            Catch ex As Exception

            End Try

            DrawResultsSettings(9).UseLine = TMP_UseLine

            MyPen.Dispose()
            MySolidBrush.Dispose()
            MySolidBrushNeg.Dispose()

        End Sub
        ''' <summary>
        ''' Draws axial force P for stage MyN along the wall as a single-point graph. It uses graph
        ''' setting 28, the fill brush of setting 8 and the section S of that stage. Nothing is
        ''' drawn unless MyG.ReverseY is set.
        ''' </summary>
        Sub Draw_AxialForce(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef WallSections() As Wall, ByRef MyI As ProjectInformation)

            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
            MyPen.Width = 2.0!
            Dim MyErrorPen As New System.Drawing.Pen(Drawing.Color.Black)
            Dim GNpath As New System.Drawing.Drawing2D.GraphicsPath
            Dim MySolidBrush As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrushNeg As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrush2 As New System.Drawing.SolidBrush(Color.Blue)
            Dim W, LINE1, LINE2, LINE4, i As Integer
            Dim NegRatio, ratio, RX, y0, y1, rY1, rY0 As Double
            Dim MaxRatios As Double
            Dim MyYmax, MyYrepMin As Double
            Dim MyStingerIndex As Integer = -9999
            Dim myUN As String

            Dim S As Double = WallSections(MyWW.WallProperty(MyN)).S
            Dim LineSpace As Integer = 1

            If MyG.ReverseY Then

                '' CREATE A NEW DIAGRAM

                If ModMain.Show_MinMax Then
                    MyYmax = MyWW.PmaxST(MyN)
                    MyYrepMin = MyWW.PminST(MyN)

                    For i = 0 To MyWW.EL.GetUpperBound(0)

                        Dim PP As Double = MyWW.P(i, MyN)

                        Dim PPP As Double = MyWW.P(i, MyN)


                    Next

                End If

                myUN = MyI.UnitF & "/" & MyI.UnitL

                '' CREATE A LIST OF DOUBLES

                i = MyWW.P.GetUpperBound(0)
                ' LMPOS has one row per first-dimension entry of P and a single column, matching
                ' the graph routine's layout.
                Dim LMPOS(i, 0) As Double

                For i = 0 To MyWW.P.GetUpperBound(0)



                    ' Column MyN of P is copied for the chosen stage. The divisor of 1.0 leaves
                    ' the values unscaled.
                    LMPOS(i, 0) = MyWW.P(i, MyN) / 1.0#

                Next

                ' ModMain.Show_MinMax decides whether the graph marks extremes. CustomType also
                ' comes from setting 28.
                Call Draw_NewSinglePointGraph(g, 0, LMPOS, MyWW.EL, S, MyG, DrawResultsSettings(28), SCLDraw, MyWW.X, Xo, Yo, ModMain.Show_MinMax, myUN, DrawResultsSettings(28).CustomType, DrawResultsSettings(8).MyFillBrush, False, MyGS, LineSpace, MyFont)

            End If

            MyPen.Dispose()
            MyErrorPen.Dispose()
            GNpath.Dispose()
            MySolidBrush.Dispose()
            MySolidBrushNeg.Dispose()
            MySolidBrush2.Dispose()

        End Sub
        ''' <summary>
        ''' Draws hoop values from this instance's own fields (HoopI, HoopJ, EL, X), not from a
        ''' passed element, as a graph with two values per element using setting 35. When min/max
        ''' display is on, it then labels the most negative and most positive value.
        ''' </summary>
        Sub Draw_Hoop(ByRef g As Graphics, ByVal MyN As Integer, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyST As Stage, ByRef WallSections() As Wall, ByRef MyI As ProjectInformation)


            Dim MyPen As New System.Drawing.Pen(Drawing.Color.DarkBlue)
            MyPen.Width = 2.0!
            Dim MySolidBrush As New System.Drawing.SolidBrush(Color.Black)
            Dim i, j, k As Integer
            Dim MySolidBrush2 As New System.Drawing.SolidBrush(Color.Black)

            Dim MyYmax, MyYmin As Double
            Dim SCLY As Double = MyG.ScaleY
            Dim myUN, myLabel As String
            Dim aa, bb As Integer
            Dim multiplier As Double

            '''''''''''' CREATE A NEW DIAGRAM
            Dim LineSpace As Integer = 1

            ' The section, and so S, comes from this instance's WallProperty for stage MyN.
            Dim S As Double = WallSections(WallProperty(MyN)).S

            i = VI.GetUpperBound(0)
            myUN = MyI.UnitF & "/" & MyI.UnitL

            ' HoopI and HoopJ give the two end values per element, and MyN tells the routine which
            ' column to read. The graph's own extreme marking is passed False; the extremes are
            ' labelled below instead.
            Call Draw_NewDoublePointGraph(g, MyN, HoopI, HoopJ, EL, S, MyG, DrawResultsSettings(35), SCLDraw, X, Xo, Yo, False, myUN, DrawResultsSettings(35).CustomType, DrawResultsSettings(35).MyFillBrush, False, MyGS, LineSpace, MyFont)

            If ModMain.Show_MinMax Then
                '''''''''''''''Text MAXMIN

                Dim pNMIN, pNIndex, pPMIN, pPIndex, multI As Double

                For I = 0 To HoopI.GetUpperBound(0)
                    If HoopI(I, MyN) < pNMIN Then
                        pNMIN = HoopI(I, MyN)
                        pNIndex = EL(I)
                    End If
                    If HoopI(I, MyN) > pPMIN Then
                        pPMIN = HoopI(I, MyN)
                        pPIndex = EL(I)
                    End If


                    If HoopJ(I, MyN) < pNMIN Then
                        pNMIN = HoopJ(I, MyN)
                        pNIndex = EL(I)
                    End If
                    If HoopJ(I, MyN) > pPMIN Then
                        pPMIN = HoopJ(I, MyN)
                        pPIndex = EL(I)
                    End If
                Next

                '' NEGATIVE VALUES

                j = Yo + ((MyG.Ymax - pNIndex) * SCLY)
                ' Assigning to the Integer variables i and j rounds the pixel position. x is
                ' CustomLocation.X plus the value times SCLDraw, so negative values sit left of
                ' that origin.
                i = MyGS.CustomLocation.X + (pNMIN * SCLDraw)

                ' A minimum still at zero means no negative value was found, so no label is drawn.
                If pNMIN < 0.0# Then
                    ' The value is rounded to LineSpace decimals (here 1): -12.34 shows as -12.3
                    ' followed by the unit.
                    myLabel = Math.Round(pNMIN, LineSpace) & " " & myUN
                    ' The measured width places the label wholly left of the point. With width 60
                    ' and point x 200, the label starts at 200 - 5 - 60 = 135 and ends 5 px short
                    ' of the point; the -7 lifts it by 7 px.
                    Dim TW As SizeF = g.MeasureString(myLabel, MyFont)
                    multiplier = TW.Width
                    g.DrawString(myLabel, MyFont, MySolidBrush2, i - 5 - multiplier, j - 7)
                End If

                j = Yo + ((MyG.Ymax - pPIndex) * SCLY)
                i = MyGS.CustomLocation.X + (pPMIN * SCLDraw)

                ' A positive label needs no measuring; it starts 5 px right of the point.
                If pPMIN > 0.0# Then
                    myLabel = Math.Round(pPMIN, LineSpace) & " " & myUN
                    multiplier = 5.0#
                    g.DrawString(myLabel, MyFont, MySolidBrush2, i + multiplier, j - 7)
                End If

            End If

            MyPen.Dispose()
            MySolidBrush.Dispose()
            MySolidBrush2.Dispose()

        End Sub
        ''' <summary>
        ''' Paints a vertical color bar as wide as the stage's section W, with one rectangle per
        ''' span between EL(i-1) and EL(i), colored by the I-end moment ratio. When min/max display
        ''' is on, it writes the largest J-end ratio beside the bar.
        ''' </summary>
        Sub Draw_MomentRatio(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFont As Font, ByRef WallSections() As Wall)

            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
            MyPen.Width = 2.0!
            Dim MySolidBrush As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrushNeg As New System.Drawing.SolidBrush(Color.Black)
            Dim W, LINE1, LINE2, LINE4, i As Integer
            Dim NegRatio, ratio, RX, y0, y1, rY0 As Double
            Dim MaxRatios As Double
            Dim MyYmax, MyYrepMin As Double
            Dim MyStingerIndex As Integer = -9999

            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY

            Dim MomentI, MomentZ As Double

            Dim MomentJ As Double

            Dim Rx1, Rx2, Ry1, Ry2 As Integer


            Dim MyRect As Rectangle

            Dim myUN As String

            Dim MySolidBrush3 As New System.Drawing.SolidBrush(Color.Blue)

            ' These are the defaults for the label: if no J-end ratio exceeds zero, 0 is written
            ' at the level of Top.
            Dim MAXRATIO_Y As Double = MyWW.Top
            Dim MAXRATIO As Double = 0.0#

            Dim MYCOLORRATIO As Double

            Dim W1 As Double = WallSections(MyWW.WallProperty(MyN)).W

            If MyG.ReverseY Then

                Dim MyBrush As Brush

                Dim GP As New System.Drawing.Drawing2D.GraphicsPath

                ' The bar's left edge comes from the element's X relative to MyG.Xmin. Rx2 is its
                ' right edge, where the label is placed.
                Rx1 = Xo + ((MyWW.X - MyG.Xmin) * SCLX)

                Rx2 = Rx1 + (W1 * SCLX)

                ' Ry1 holds the pixel row of the previous elevation, starting at EL(0). The loop
                ' therefore starts at i = 1, and each pass covers one span.
                Ry1 = Yo + ((MyG.Ymax - MyWW.EL(0)) * SCLY)

                ' The bar is at least one pixel wide, however thin the section.
                LINE4 = Math.Max(W1 * SCLX, 1.0#)

                For i = 1 To MyWW.EL.GetUpperBound(0)

                    Dim DrawY1 As Integer
                    Dim L As Integer
                    DrawY1 = Yo + ((MyG.Ymax - MyWW.EL(i)) * SCLY)
                    ' Each span is at least 3 px high, so short spans stay visible. Ry1 = 100 and
                    ' DrawY1 = 140 give L = 40 and a 41 px rectangle from row 100; the extra pixel
                    ' overlaps the next span.
                    L = Math.Max(Math.Abs(Ry1 - DrawY1), 3)

                    Try
                        ' Each end moment is divided by MultR when it is zero or negative and by
                        ' MultL when positive, and the absolute value is taken. For example, MI =
                        ' -30 with MultR = 60 gives 0.5.
                        If MyWW.MI(i, MyN) <= 0.0# Then
                            MomentI = Math.Abs(MyWW.MI(i, MyN) / MyWW.MultR(i, MyN))
                        Else
                            MomentI = Math.Abs(MyWW.MI(i, MyN) / MyWW.MultL(i, MyN))
                        End If

                        If MyWW.MJ(i, MyN) <= 0.0# Then
                            MomentJ = Math.Abs(MyWW.MJ(i, MyN) / MyWW.MultR(i, MyN))
                            MomentZ = MomentJ
                        Else
                            MomentJ = Math.Abs(MyWW.MJ(i, MyN) / MyWW.MultL(i, MyN))
                            MomentZ = MomentJ
                        End If



                        ' Only the J-end ratio feeds the maximum label, while the fill color comes
                        ' from the I-end ratio.
                        If ModMain.Show_MinMax Then
                            If MomentJ > MAXRATIO Then
                                MAXRATIO_Y = MyWW.EL(i)
                                MAXRATIO = MomentJ
                            End If
                        End If

                        ' Rounding to one decimal makes the color change in steps of 0.1: 0.46 and
                        ' 0.54 both give 0.5.
                        MYCOLORRATIO = Math.Round(MomentI, 1)
                        MySolidBrush3.Color = interpolatedColor(MYCOLORRATIO)

                    Catch ex As Exception

                        ' Any exception while reading the arrays or getting the color paints that
                        ' span red, and drawing carries on with the next span.
                        MySolidBrush3.Color = Color.Red
                    End Try

                    ' The rectangle starts at the previous row and extends downward. It covers the
                    ' span when EL(i) maps to a lower row, which under this mapping means EL(i) is
                    ' smaller than EL(i-1).
                    g.FillRectangle(MySolidBrush3, Rx1, Ry1, LINE4, L + 1)

                    ' The current row becomes the top of the next span.
                    Ry1 = DrawY1

                Next

                '' TEXT
                If ModMain.Show_MinMax Then

                    ' The label sits 5 px above the row of the maximum and 5 px right of the bar,
                    ' and the value is rounded to three decimals.
                    Ry2 = Yo + ((MyG.Ymax - MAXRATIO_Y) * SCLY) - 5.0#

                    g.DrawString(Math.Round(MAXRATIO, 3), MyFont, MySolidBrush, Rx2 + 5.0#, Ry2)

                End If


                GP.Dispose()
            End If

            MyPen.Dispose()
            MySolidBrush.Dispose()
            MySolidBrushNeg.Dispose()
            MySolidBrush3.Dispose()

        End Sub
        ''' <summary>
        ''' Draws the same bar as Draw_MomentRatio, but each span's color comes from StressCheck for
        ''' stage MyN. The maximum label also scans StressCheck.
        ''' </summary>
        Sub Draw_CombinedRatio(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFont As Font, ByRef WallSections() As Wall)

            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
            MyPen.Width = 2.0!
            Dim MySolidBrush As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrushNeg As New System.Drawing.SolidBrush(Color.Black)
            Dim W, LINE1, LINE2, LINE4, i As Integer
            Dim NegRatio, ratio, RX, y0, y1, rY0 As Double
            Dim MaxRatios As Double
            Dim MyYmax, MyYrepMin As Double
            Dim MyStingerIndex As Integer = -9999

            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY

            Dim MomentI, MomentZ As Double

            Dim MomentJ As Double

            Dim Rx1, Rx2, Ry1, Ry2 As Integer

            Dim MyRect As Rectangle

            Dim MySolidBrush3 As New System.Drawing.SolidBrush(Color.Blue)

            Dim W1 As Double = WallSections(MyWW.WallProperty(MyN)).W
            Dim MYCOLORRATIO As Double

            If MyG.ReverseY Then

                Dim MyBrush As Brush

                Dim GP As New System.Drawing.Drawing2D.GraphicsPath

                Rx1 = Xo + ((MyWW.X - MyG.Xmin) * SCLX)

                Rx2 = Rx1 + (W1 * SCLX)

                Ry1 = Yo + ((MyG.Ymax - MyWW.EL(0)) * SCLY)

                LINE4 = Math.Max(W1 * SCLX, 1.0#)

                For i = 1 To MyWW.EL.GetUpperBound(0)

                    Dim DrawY1 As Integer
                    Dim L As Integer
                    DrawY1 = Yo + ((MyG.Ymax - MyWW.EL(i)) * SCLY)
                    L = Math.Max(Math.Abs(Ry1 - DrawY1), 3)

                    Try

                        ' Span i, between EL(i-1) and EL(i), takes its color from entry i.
                        MYCOLORRATIO = Math.Round(MyWW.StressCheck(i, MyN), 1)
                        MySolidBrush3.Color = interpolatedColor(MYCOLORRATIO)
                    Catch ex As Exception

                        MySolidBrush3.Color = Color.Red
                    End Try

                    g.FillRectangle(MySolidBrush3, Rx1, Ry1, LINE4, L + 1)

                    Ry1 = DrawY1

                Next

                '' TEXT
                If ModMain.Show_MinMax Then
                    Dim MAXRATIO_Y As Double = MyWW.Top
                    Dim MAXRATIO As Double = 0.0#

                    ' The search for the maximum starts at index 0, so the first entry can set the
                    ' label even though it colors no span.
                    For i = 0 To MyWW.EL.GetUpperBound(0)

                        If MyWW.StressCheck(i, MyN) > MAXRATIO Then
                            MAXRATIO_Y = MyWW.EL(i)
                            MAXRATIO = MyWW.StressCheck(i, MyN)
                        End If

                    Next

                    ' The label is placed 5 px above the row of the maximum and to the right of
                    ' the bar.
                    Ry2 = Yo + ((MyG.Ymax - MAXRATIO_Y) * SCLY) - 5.0#

                    g.DrawString(Math.Round(MAXRATIO, 3), MyFont, MySolidBrush, Rx2 + 5.0#, Ry2)

                End If


                GP.Dispose()
            End If

            MyPen.Dispose()
            MySolidBrush.Dispose()
            MySolidBrushNeg.Dispose()
            MySolidBrush3.Dispose()

        End Sub
        ''' <summary>
        ''' Draws the same bar again, driven by StressCheckV for stage MyN, both for the span colors
        ''' and for the maximum label.
        ''' </summary>
        Sub Draw_ShearRatio(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFont As Font, ByRef WallSections() As Wall)

            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
            MyPen.Width = 2.0!
            Dim MySolidBrush As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrushNeg As New System.Drawing.SolidBrush(Color.Black)
            Dim W, LINE1, LINE2, LINE4, i As Integer
            Dim NegRatio, ratio, RX, y0, y1, rY0 As Double
            Dim MyStingerIndex As Integer = -9999

            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY

            Dim MomentI, MomentZ As Double

            Dim MomentJ As Double

            Dim Rx1, Rx2, Ry1, Ry2 As Integer
            Dim MyRect As Rectangle
            Dim MySolidBrush3 As New System.Drawing.SolidBrush(Color.Blue)

            Dim W1 As Double = WallSections(MyWW.WallProperty(MyN)).W

            Dim MYCOLORRATIO As Double

            If MyG.ReverseY Then

                Dim MyBrush As Brush


                Dim GP As New System.Drawing.Drawing2D.GraphicsPath


                Rx1 = Xo + ((MyWW.X - MyG.Xmin) * SCLX)
                Rx2 = Rx1 + (W1 * SCLX)
                Ry1 = Yo + ((MyG.Ymax - MyWW.EL(0)) * SCLY)

                LINE4 = Math.Max(W1 * SCLX, 1.0#)

                Dim MyRatio As Double

                ' As in the other bars, span i is colored from entry i. Values are rounded to one
                ' decimal before interpolatedColor.
                For i = 1 To MyWW.EL.GetUpperBound(0)

                    Dim DrawY1 As Integer
                    Dim L As Integer
                    DrawY1 = Yo + ((MyG.Ymax - MyWW.EL(i)) * SCLY)
                    L = Math.Max(Math.Abs(Ry1 - DrawY1), 3)


                    Try

                        '' CALCULATE RATIO
                        MyRatio = Math.Round(MyWW.StressCheckV(i, MyN), 1)

                        MySolidBrush3.Color = interpolatedColor(MyRatio)

                    Catch ex As Exception

                        MySolidBrush3.Color = Color.Red
                    End Try

                    g.FillRectangle(MySolidBrush3, Rx1, Ry1, LINE4, L + 1)

                    Ry1 = DrawY1


                Next

                '' TEXT
                If ModMain.Show_MinMax Then
                    Dim MAXRATIO_Y As Double = MyWW.Top
                    Dim MAXRATIO As Double = 0.0#

                    For i = 0 To MyWW.EL.GetUpperBound(0)

                        ' Only values above zero can replace the starting maximum of 0 at Top.
                        If MyWW.StressCheckV(i, MyN) > MAXRATIO Then
                            MAXRATIO_Y = MyWW.EL(i)
                            MAXRATIO = MyWW.StressCheckV(i, MyN)
                        End If

                    Next

                    Ry2 = Yo + ((MyG.Ymax - MAXRATIO_Y) * SCLY) - 5.0#

                    g.DrawString(Math.Round(MAXRATIO, 3), MyFont, MySolidBrush, Rx2 + 5.0#, Ry2)

                End If


                GP.Dispose()
            End If

            MyPen.Dispose()
            MySolidBrush.Dispose()
            MySolidBrushNeg.Dispose()
            MySolidBrush3.Dispose()

        End Sub
        ''' <summary>
        ''' Draws StressCheck for stage MyN as a single-point graph with setting 30. The scale is
        ''' 1.0 rather than a section value, and the unit is a blank, so labels show bare ratios.
        ''' </summary>
        Sub Draw_WallCombinedRatioDiagram(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font)

            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
            MyPen.Width = 2.0!
            Dim MyErrorPen As New System.Drawing.Pen(Drawing.Color.Black)
            Dim GNpath As New System.Drawing.Drawing2D.GraphicsPath
            Dim MySolidBrush As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrushNeg As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrush2 As New System.Drawing.SolidBrush(Color.Blue)
            Dim W, LINE1, LINE2, LINE4, i, j, cc As Integer
            Dim IDcount As Integer
            Dim NegRatio, ratio, RX, y0, y1, rY1, rY0 As Double
            Dim MaxRatios As Double
            Dim MyYmax, MyYrepMin As Double
            Dim MyStingerIndex As Integer = -9999
            Dim myUN As String

            ' LineSpace is 3 here against 1 in the force diagrams, and it is passed on to the
            ' graph routine.
            Dim LineSpace As Integer = 3
            If MyG.ReverseY Then

                '' CREATE A NEW DIAGRAM

                If ModMain.Show_MinMax Then

                    For i = 0 To MyWW.EL.GetUpperBound(0)

                        Dim PP As Double = MyWW.StressCheck(i, MyN)

                        Dim PPP As Double = MyWW.StressCheck(i, MyN)


                    Next

                End If
                myUN = " "
                '' CREATE A LIST OF DOUBLES

                i = MyWW.StressCheck.GetUpperBound(0)
                Dim LMPOS(i, 0) As Double

                For i = 0 To MyWW.P.GetUpperBound(0)
                    ' Column MyN of StressCheck is copied into column 0 of LMPOS.
                    LMPOS(i, 0) = MyWW.StressCheck(i, MyN)
                Next

                ' CustomType still comes from setting 28 and the fill brush from setting 8, the
                ' same as in the axial force diagram.
                Call Draw_NewSinglePointGraph(g, 0, LMPOS, MyWW.EL, 1.0#, MyG, DrawResultsSettings(30), SCLDraw, MyWW.X, Xo, Yo, ModMain.Show_MinMax, myUN, DrawResultsSettings(28).CustomType, DrawResultsSettings(8).MyFillBrush, False, MyGS, LineSpace, MyFont)

            End If

            MyPen.Dispose()
            MyErrorPen.Dispose()
            GNpath.Dispose()
            MySolidBrush.Dispose()
            MySolidBrushNeg.Dispose()
            MySolidBrush2.Dispose()

        End Sub
        ''' <summary>
        ''' Draws the single-point ratio graph of StressCheckV for stage MyN with setting 32, a
        ''' scale of 1.0 and a blank unit.
        ''' </summary>
        Sub Draw_WallShearRatioDiagram(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font)

            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
            MyPen.Width = 2.0!
            Dim MyErrorPen As New System.Drawing.Pen(Drawing.Color.Black)
            Dim GNpath As New System.Drawing.Drawing2D.GraphicsPath
            Dim MySolidBrush As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrushNeg As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrush2 As New System.Drawing.SolidBrush(Color.Blue)
            Dim W, LINE1, LINE2, LINE4, i, j, cc As Integer
            Dim IDcount As Integer
            Dim NegRatio, ratio, RX, y0, y1, rY1, rY0 As Double
            Dim MaxRatios As Double
            Dim MyYmax, MyYrepMin As Double
            Dim MyStingerIndex As Integer = -9999
            Dim myUN As String

            Dim LineSpace As Integer = 3
            If MyG.ReverseY Then

                '' CREATE A NEW DIAGRAM

                If ModMain.Show_MinMax Then

                    For i = 0 To MyWW.StressCheckV.GetUpperBound(0)

                        Dim PP As Double = MyWW.StressCheckV(i, MyN)

                        Dim PPP As Double = MyWW.StressCheckV(i, MyN)


                    Next

                End If
                myUN = " "
                '' CREATE A LIST OF DOUBLES

                i = MyWW.StressCheckV.GetUpperBound(0)
                Dim LMPOS(i, 0) As Double

                ' Each row copies column MyN of StressCheckV.
                For i = 0 To MyWW.StressCheckV.GetUpperBound(0)
                    LMPOS(i, 0) = MyWW.StressCheckV(i, MyN)
                Next

                Call Draw_NewSinglePointGraph(g, 0, LMPOS, MyWW.EL, 1.0#, MyG, DrawResultsSettings(32), SCLDraw, MyWW.X, Xo, Yo, ModMain.Show_MinMax, myUN, DrawResultsSettings(28).CustomType, DrawResultsSettings(8).MyFillBrush, False, MyGS, LineSpace, MyFont)

            End If

            MyPen.Dispose()
            MyErrorPen.Dispose()
            GNpath.Dispose()
            MySolidBrush.Dispose()
            MySolidBrushNeg.Dispose()
            MySolidBrush2.Dispose()

        End Sub

        ''' <summary>
        ''' Draws the single-point ratio graph of StressCheckM for stage MyN with setting 31, a
        ''' scale of 1.0 and a blank unit.
        ''' </summary>
        Sub Draw_WallMomentRatioDiagram(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font)

            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)
            MyPen.Width = 2.0!
            Dim MyErrorPen As New System.Drawing.Pen(Drawing.Color.Black)
            Dim GNpath As New System.Drawing.Drawing2D.GraphicsPath
            Dim MySolidBrush As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrushNeg As New System.Drawing.SolidBrush(Color.Black)
            Dim MySolidBrush2 As New System.Drawing.SolidBrush(Color.Blue)
            Dim W, LINE1, LINE2, LINE4, i, j, cc As Integer
            Dim IDcount As Integer
            Dim NegRatio, ratio, RX, y0, y1, rY1, rY0 As Double
            Dim MaxRatios As Double
            Dim MyYmax, MyYrepMin As Double
            Dim MyStingerIndex As Integer = -9999
            Dim myUN As String

            Dim LineSpace As Integer = 3
            If MyG.ReverseY Then

                '' CREATE A NEW DIAGRAM

                If ModMain.Show_MinMax Then

                    For i = 0 To MyWW.EL.GetUpperBound(0)

                        Dim PP As Double = MyWW.StressCheckM(i, MyN)

                        Dim PPP As Double = MyWW.StressCheckM(i, MyN)


                    Next

                End If
                myUN = " "
                '' CREATE A LIST OF DOUBLES

                i = MyWW.StressCheckM.GetUpperBound(0)
                Dim LMPOS(i, 0) As Double

                For i = 0 To MyWW.EL.GetUpperBound(0)
                    ' Column MyN of StressCheckM goes into column 0, one row per EL entry.
                    LMPOS(i, 0) = MyWW.StressCheckM(i, MyN)
                Next

                Call Draw_NewSinglePointGraph(g, 0, LMPOS, MyWW.EL, 1.0#, MyG, DrawResultsSettings(31), SCLDraw, MyWW.X, Xo, Yo, ModMain.Show_MinMax, myUN, DrawResultsSettings(28).CustomType, DrawResultsSettings(8).MyFillBrush, False, MyGS, LineSpace, MyFont)

            End If

            MyPen.Dispose()
            MyErrorPen.Dispose()
            GNpath.Dispose()
            MySolidBrush.Dispose()
            MySolidBrushNeg.Dispose()
            MySolidBrush2.Dispose()

        End Sub

        ''' <summary>
        ''' Builds the beam text for this element at stage iST. The thickness comes from
        ''' PAR_GEN_WALL_TH on the stage's section, the material is matST, and the restraint codes
        ''' come from the four FIX_ flags; PAR_GEN_BEAM then formats the line. THcalculated returns
        ''' the thickness actually used.
        ''' </summary>
        Public Function GenerateParatieBeam(ByRef MyBeamName As String, ByRef Wnames() As String, ByRef MyWSEC() As Wall, ByRef Estandard As Double, ByRef matST As String, ByRef MyI As ProjectInformation, ByRef tempScalcWall As String, ByRef tempSpace1 As String, ByRef iST As Integer, ByRef THcalculated As Double, ByVal ShapeType As Integer, ByRef Wi As WallInstance, ByRef P3 As Project3D_Deep, ByVal IgnoreHoopAction As Boolean) As String

            Dim ip As Integer = WallProperty(iST)
            Dim TH As Double
            TH = PAR_GEN_WALL_TH(MyWSEC(ip), Estandard, MyI.UnitSystem, MyI, tempScalcWall, tempSpace1, False, ShapeType, Wi, P3, IgnoreHoopAction)

            Dim tempMatName As String = matST
            ' For WallType 6, the thickness from PAR_GEN_WALL_TH is replaced by the first user
            ' beam's t. The material name becomes "USER_" plus its UserMatIndex plus "_U", so
            ' index 2 gives "USER_2_U".
            If MyWSEC(ip).WallType = 6 Then
                TH = MyWSEC(ip).UserBeams(0).t
                tempMatName = "USER_" & MyWSEC(ip).UserBeams(0).UserMatIndex & "_U"
            End If
            THcalculated = TH
            Dim REST1, REST2, REST3, REST4 As String

            REST1 = "0"
            REST2 = "0"
            REST3 = "0"
            REST4 = "0"

            ' Each code is "1" when its degree of freedom is not fixed and "0" when it is fixed.
            If Not FIX_ROT_bot Then REST4 = "1"
            If Not FIX_ROT_top Then REST2 = "1"

            If Not FIX_TR_bot Then REST3 = "1"
            If Not FIX_TR_top Then REST1 = "1"

            ' Each pair lists translation, then rotation: RR1 for the top and RR2 for the bottom.
            ' A fixed bottom translation with a free bottom rotation gives RR2 = "01".
            Dim RR1 As String = REST1 & REST2
            Dim RR2 As String = REST3 & REST4

            ' The bottom pair RR2 is passed before the top pair RR1. Bottom, Top, IsSlave and the
            ' name at WallIndex in Wnames are passed with them.
            Dim PBM As String = PAR_GEN_BEAM(MyBeamName, Wnames(WallIndex), Bottom, Top, tempMatName, TH, RR2, RR1, IsSlave)

            GenerateParatieBeam = PBM

        End Function
        ''' <summary>
        ''' Returns an ADD or REMOVE line for stage MyN only when the element's activity changes.
        ''' For IsActive False, True, True, False over stages 0 to 3, the results are "", ADD, "",
        ''' REMOVE.
        ''' </summary>
        Public Function AddParatieBeam(ByRef MyName As String, ByRef MyN As Integer, ByRef tempSpace As String) As String
            Dim tmpS As String = ""

            ' Stage 0 has no earlier stage to compare with, so it gives ADD when active and an
            ' empty string otherwise.
            If MyN = 0 Then
                If IsActive(MyN) Then tmpS = tempSpace & "ADD " & MyName & vbNewLine
            Else
                ' When the activity matches the previous stage, nothing is emitted. Otherwise the
                ' new state picks ADD or REMOVE, each prefixed by tempSpace and ended with a new
                ' line.
                If Not IsActive(MyN) = IsActive(MyN - 1) Then
                    If IsActive(MyN) Then tmpS = tempSpace & "ADD " & MyName & vbNewLine Else tmpS = tempSpace & "REMOVE " & MyName & vbNewLine
                End If
            End If

            AddParatieBeam = If(tmpS = "", "", tmpS)

        End Function


    End Class

End Module
