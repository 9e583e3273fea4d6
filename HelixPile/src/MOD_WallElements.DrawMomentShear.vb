' Draws one wall element's bending-moment and shear results onto a GDI+ surface: the moment
' diagram, an optional utilization colour bar, capacity curves with min/max labels, and
' positive/negative envelopes. Each method turns an elevation into a pixel y as Yo + (MyG.Ymax -
' elevation) * ScaleY. The zero axis sits at Xo + (X - MyG.Xmin) * ScaleX, unless
' MyGS.CustomLocateZeroX supplies a fixed pixel x. Result values are divided by a section property
' of WallSections(WallProperty(MyN)) and then multiplied by SCLDraw to get a pixel offset. Most
' diagram curves are handed to Draw_NewDoublePointGraph or Draw_NewSinglePointGraph using
' DrawResultsSettings entry 8 (moment) or 9 (shear), while capacity curves and labels are drawn
' here. Every method creates and disposes its own pens, brushes and paths.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization.Charting
Partial Module MOD_WallElements
    Partial Class WallElement




        ''' <summary>
        ''' Draws nothing unless MyG.ReverseY is True. It reads this element's MI, MJ, MultL, MultR
        ''' and EL at column MyN, and draws in this order: utilization bar, moment diagram, then
        ''' capacity curves and labels on top.
        ''' </summary>
        Public Sub Draw_Moment(ByRef g As Graphics, ByVal MyN As Integer, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef ShowStressC As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef WallSections() As Wall, ByRef MyI As ProjectInformation)

            Dim MyResultC_Pen As New Pen(Color.Black)
            MyResultC_Pen.Width = 2.0F


            Dim K As Integer
            Dim I As Integer
            Dim X1 As Integer, Y1 As Integer
            Dim X2 As Integer, Y2 As Integer
            Dim X1R As Integer, Y1R As Integer
            Dim Y1L As Integer, X1L As Integer
            Dim X2R As Integer, X2L As Integer
            Dim MmaxPX As Integer
            Dim MmaxPTX As Integer
            Dim S As Single

            Dim MyTextBrush As New SolidBrush(Color.Black)
            Dim RedBrush As New SolidBrush(Color.Black)

            Dim sx As Double, sy As Double


            sx = MyG.ScaleX
            sy = MyG.ScaleY

            Dim imax As Integer, iMin As Integer
            Dim Mmin As Double, Mmax As Double

            Dim StringX As String
            Dim BlueBrush As New SolidBrush(Color.Blue)
            Dim StringTemp As String

            Dim S1 As Double
            ' S1 (section W) sets the pixel width of the utilization bar; S2 (section S) divides
            ' every plotted moment and capacity value.
            S1 = WallSections(WallProperty(MyN)).W
            Dim S2 As Double
            S2 = WallSections(WallProperty(MyN)).S
            Dim Mscale As Double

            Dim MyTFaceW As Integer
            MyTFaceW = 1


            If MyG.ReverseY = True Then

                If Show_MinMax Then
                    Mmax = 0.0#
                    Mmin = 0.0#
                    imax = 0
                    iMin = 0
                    ' Starts both extremes at zero, so a diagram of a single sign leaves the other
                    ' extreme at 0 with index 0. iMin receives the index of the maximum and imax
                    ' that of the minimum.
                    For K = 0 To MI.GetUpperBound(0)

                        If MI(K, MyN) > Mmax Then
                            Mmax = MI(K, MyN)
                            iMin = K
                        End If

                        If MI(K, MyN) < Mmin Then
                            Mmin = MI(K, MyN)
                            imax = K
                        End If

                        If MJ(K, MyN) > Mmax Then
                            Mmax = MJ(K, MyN)
                            iMin = K
                        End If

                        If MJ(K, MyN) < Mmin Then
                            Mmin = MJ(K, MyN)
                            imax = K
                        End If

                    Next
                End If


                Dim MyPath As New GraphicsPath
                '''''''''NEW STYLE LATEST VERSION 181
                If ShowStressC = True Then

                    ' The bar's left edge is the element's own axis; CustomLocateZeroX is not
                    ' applied here.
                    X1 = Xo + ((X - MyG.Xmin) * sx)
                    MmaxPX = X1
                    X1L = MmaxPX
                    X1R = X1L + (S1 * sx)

                    Y1 = Yo + ((MyG.Ymax - EL(0)) * sy)
                    Dim MWide As Integer
                    MWide = S1 * sx

                    ' S1 * sx can round below one pixel for thin sections, so the bar is kept at
                    ' least 1 px wide.
                    If MWide < 1 Then
                        MWide = 1
                    End If

                    ' Starts at K = 1 so that each rectangle spans node K-1 to node K. The height
                    ' is at least 3 px, which keeps short segments visible and also gives height 3
                    ' when Y2 lies above Y1.
                    For K = 1 To MI.GetUpperBound(0)
                        Y2 = Yo + ((MyG.Ymax - EL(K)) * sy)
                        Dim H As Integer
                        H = Math.Max(Y2 - Y1, 3)

                        Try
                            ' Compares the I-end moment with the capacity on its side: zero or
                            ' negative against MultR, positive against MultL. For example, MI =
                            ' -40 and MultR = 80 give Mscale 0.5 for interpolatedColor. A zero
                            ' capacity yields an infinite Double rather than an exception.
                            If MI(K, MyN) <= 0.0# Then

                                Mscale = MI(K, MyN) / MultR(K, MyN)
                                Mscale = Math.Abs(Mscale)

                            Else

                                Mscale = MI(K, MyN) / MultL(K, MyN)
                                Mscale = Math.Abs(Mscale)


                            End If

                            BlueBrush.Color = interpolatedColor(Mscale)

                        Catch ex As Exception
                            ' Any exception from the lookup or the colour mapping marks that
                            ' segment red instead of aborting the bar.
                            BlueBrush.Color = Color.Red
                        End Try


                        g.FillRectangle(BlueBrush, X1L, Y1, MWide, H)

                        Y1 = Y2
                    Next
                End If


                Dim MyStrU As String
                MyStrU = MyI.UnitM & "/" & MyI.UnitL

                ' Builds single-column copies with one row per node, holding the negated I-end and
                ' J-end moments, so the graph routine is called with column index 0.
                Dim zeroes(MI.GetUpperBound(0), 0) As Double, MI_Temp(MI.GetUpperBound(0), 0) As Double
                For K = 0 To MI.GetUpperBound(0)
                    zeroes(K, 0) = -MI(K, MyN)
                    MI_Temp(K, 0) = -MJ(K, MyN)
                Next


                ' Draws the diagram with moment settings entry 8; S2 is passed as the divisor and
                ' Show_MinMax decides whether that routine labels extremes.
                Draw_NewDoublePointGraph(g, 0, zeroes, MI_Temp, EL, S2, MyG, DrawResultsSettings(8), SCLDraw, X, Xo, Yo, Show_MinMax, MyStrU, DrawResultsSettings(8).CustomType,
                                     DrawResultsSettings(8).MyFillBrush, False, MyGS, MyTFaceW, MyFont)


                'FROM now on I just need the moment capacity part but I want to keep the max and min observed stres; so I need to capture them before I delete them
                Y1 = Yo + ((MyG.Ymax - Top) * sy)
                X1 = (Xo + ((X - MyG.Xmin) * sx))

                Y1L = Y1
                Y1R = Y1
                Y2 = Yo + ((MyG.Ymax - L) * sy)

                S = S1 * sx
                S = (L / 12) * sy


                S = (S1 * sx)
                S = Math.Max(5, S)

                If Show_CapacityM Then

                    If Show_MinMax Then
                        Mmax = 1000000000.0#
                        Mmin = 1000000000.0#
                        imax = 0
                        iMin = 0
                        ' Starting from 1e9, finds the smallest right capacity (into Mmax, iMin)
                        ' and the smallest left capacity (into Mmin, imax), overwriting the moment
                        ' extremes found above. A capacity above 1e9 is never picked, so its index
                        ' stays 0.
                        For K = 0 To MI.GetUpperBound(0)
                            If MultR(K, MyN) < Mmax Then
                                Mmax = MultR(K, MyN)
                                iMin = K
                            End If

                            If MultL(K, MyN) < Mmin Then
                                Mmin = MultL(K, MyN)
                                imax = K
                            End If

                        Next
                    End If

                    'Moment Capacity
                    MyResultC_Pen.Color = Color.Red
                    ' The capacity curves straddle this axis x: left capacity is drawn to the left
                    ' and right capacity to the right.
                    MmaxPTX = X1

                    'India Requirement: When Earth Is Behind The Wall; It Is Always On The Left Hand Side
                    If MyGS.CustomLocateZeroX Then
                        MmaxPTX = MyGS.CustomLocation.X
                    End If
                    MmaxPX = MmaxPTX

                    ' For example, MultL(0) = 50, S2 = 2 and SCLDraw = 3 put the first left point
                    ' 75 px left of the axis.
                    X1L = (MmaxPTX - ((MultL(0, MyN) / S2) * SCLDraw))


                    X1R = (MmaxPTX + ((MultR(0, MyN) / S2) * SCLDraw))

                    Try
                        ' The first pass draws from the Top elevation down to EL(0) at a fixed x,
                        ' giving a vertical lead-in. An exception ends the curves at that segment
                        ' without any message.
                        For K = 0 To MI.GetUpperBound(0)

                            Y2 = Yo + ((MyG.Ymax - EL(K)) * sy)

                            MmaxPTX = (MmaxPX - ((MultL(K, MyN) / S2) * SCLDraw))
                            X2L = MmaxPTX

                            X2 = MmaxPX + ((MultR(K, MyN) / S2) * SCLDraw)
                            X2R = X2
                            g.DrawLine(MyResultC_Pen, X1L, Y1, X2L, Y2)
                            g.DrawLine(MyResultC_Pen, X1R, Y1, X2R, Y2)
                            Y1 = Y2
                            X1L = X2L
                            X1R = X2R
                        Next
                    Catch ex As Exception

                    End Try

                    If Show_MinMax Then

                        X1 = Xo + ((X - MyG.Xmin) * sx)

                        'India Requirement: When Earth Is Behind The Wall; It Is Always On The Left Hand Side
                        If MyGS.CustomLocateZeroX Then
                            X1 = MyGS.CustomLocation.X
                        End If

                        StringTemp = MyI.UnitM & "/" & MyI.UnitL


                        RedBrush.Color = Color.Red

                        ' Only positive minima are labelled. The label for the smallest right
                        ' capacity starts 10 px right of its curve point, and at the top node
                        ' (index 0) it is lifted 5 px.
                        If Mmax > 0.0 Then
                            Y1 = Yo + ((MyG.Ymax - EL(iMin)) * sy)
                            If iMin = 0 Then Y1 = Y1 - 5
                            ' Subtracting a negated offset places this point on the right-hand
                            ' capacity curve, at X1 + Mmax / S2 * SCLDraw.
                            X2 = (X1 - ((-Mmax / S2) * SCLDraw))
                            g.DrawString(Math.Round(Mmax / S2, 1) & " " & StringTemp, MyFont, RedBrush, X2 + 10, Y1 - 7)
                        End If


                        If Mmin > 0.0 Then
                            Y1 = Yo + ((MyG.Ymax - EL(imax)) * sy)
                            If imax = 0 Then Y1 = Y1 - 5

                            StringX = Math.Round(Mmin / S2, 1) & " " & StringTemp
                            ' Measures the text with a 100-unit layout width so the label can end
                            ' 5 px left of the left capacity curve.
                            Dim sizeF As SizeF = g.MeasureString(StringX, MyFont, 100)
                            Dim size As Size = sizeF.ToSize()
                            S = CSng(size.Width)
                            X2 = (X1 - ((Mmin / S2) * SCLDraw)) - S - 5
                            g.DrawString(StringX, MyFont, RedBrush, X2, Y1 - 7)
                        End If


                    End If

                End If

                MyPath.Dispose()
            End If
            ' Disposed only here, so an unhandled exception above would skip disposal; the
            ' capacity loop itself swallows its own exceptions.
            MyResultC_Pen.Dispose()
            MyTextBrush.Dispose()
            RedBrush.Dispose()
            BlueBrush.Dispose()
        End Sub
        ''' <summary>
        ''' Draws the negative (MenvN) and positive (MenvP) moment envelopes as two closed polygons
        ''' hanging off the axis, then labels MmaxN and MmaxP at their node elevations.
        ''' </summary>
        Public Sub Draw_MomentEnvelope(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal SCLDraw As Double,
                                       ByVal Xo As Double, ByVal Yo As Double, ByVal doFILL As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef WSEC() As Wall, ByRef MyI As ProjectInformation)

            Dim MyStress_PenN As New Pen(Color.DarkGreen)
            Dim MyResultC_Pen As New Pen(Color.Black)
            MyStress_PenN.Width = 2.0F

            Dim GreenBrush As New SolidBrush(Color.LightGreen)
            Dim botE As Integer

            Dim TRANS_GREEN As New System.Drawing.SolidBrush(Color.FromArgb(120, 120, 255, 120))
            Dim RedBrush As New System.Drawing.SolidBrush(Color.Black)

            Dim sx As Double, sy As Double
            Dim Nmax As Double
            Dim S1 As Double
            Dim S2 As Double
            Dim S As Integer

            sx = MyG.ScaleX
            sy = MyG.ScaleY

            Dim StringN As String
            Dim TextSize As SizeF


            Dim Mscale As Single

            Dim K As Integer
            Dim YL As Integer
            Dim X1 As Integer
            Dim Y1 As Integer
            Dim X2 As Integer
            Dim Y2 As Integer


            Dim MyTFaceW As Integer

            Dim mySingleP As Boolean
            mySingleP = True


            mySingleP = False

            Dim myPath = New GraphicsPath
            Dim myPromaxPath = New GraphicsPath


            'X is the Location coordinare
            Try
                MyTFaceW = 1
                Dim LastI As Integer

                LastI = MyWW.MI.GetUpperBound(0)


                Nmax = 0.0#
                ' In this method S1 is the section's S and divides the envelope values; S2 is W
                ' and only feeds the unused width.
                S1 = WSEC(MyWW.WallProperty(MyN)).S
                S2 = WSEC(MyWW.WallProperty(MyN)).W


                Y1 = Yo + ((MyG.Ymax - MyWW.Top) * sy)

                'India Requirement: When Earth Is Behind The Wall; It Is Always On The Left Hand Side
                If MyGS.CustomLocateZeroX = False Then
                    X1 = (Xo + ((MyWW.X - MyG.Xmin) * sx))
                Else
                    X1 = MyGS.CustomLocation.X
                End If

                YL = Yo + ((MyG.Ymax - MyWW.L) * sy)

                S = (S2 * sx)
                YL = MyWW.L * sy
                S = Math.Max(5, S)

                'Moving
                botE = X1


                ' Starts at the axis at the Top elevation, moves each node left by MenvN(K) / S1 *
                ' SCLDraw (negative values go right), then returns horizontally to the axis at the
                ' last node before closing the figure.
                For K = 0 To LastI
                    Y2 = Yo + ((MyG.Ymax - MyWW.EL(K)) * sy)
                    X2 = X1 - ((MyWW.MenvN(K) / S1) * SCLDraw)

                    myPath.AddLine(botE, Y1, X2, Y2)
                    botE = X2
                    Y1 = Y2
                Next
                myPath.AddLine(botE, Y1, X1, Y1)
                myPath.CloseFigure()

                Y1 = Yo + ((MyG.Ymax - MyWW.Top) * sy)


                YL = Yo + ((MyG.Ymax - MyWW.L) * sy)

                S = (S2 * sx)
                YL = MyWW.L * sy
                S = Math.Max(5, S)

                botE = X1

                For K = 0 To LastI
                    Y2 = Yo + ((MyG.Ymax - MyWW.EL(K)) * sy)
                    X2 = X1 - ((MyWW.MenvP(K) / S1) * SCLDraw)

                    myPromaxPath.AddLine(botE, Y1, X2, Y2)
                    botE = X2
                    Y1 = Y2
                Next
                myPromaxPath.AddLine(botE, Y1, X1, Y1)
                myPromaxPath.CloseFigure()

                ' The fill is green at alpha 120, so where the two envelopes overlap both stay
                ' visible; otherwise only dark green outlines are drawn.
                If doFILL = True Then
                    g.FillPath(TRANS_GREEN, myPath)
                    g.FillPath(TRANS_GREEN, myPromaxPath)
                Else
                    g.DrawPath(MyStress_PenN, myPath)
                    g.DrawPath(MyStress_PenN, myPromaxPath)

                End If

                ' Rounded to two decimals, with the unit appended without a space.
                StringN = Math.Round((MyWW.MmaxN / S1), 2)

                StringN = StringN & MyI.UnitM & "/" & MyI.UnitL

                ' If measuring fails, a message box appears and TextSize keeps its zero default,
                ' so the label is placed as if it had no width.
                Try
                    TextSize = g.MeasureString(StringN, MyFont)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
                Y2 = Yo + ((MyG.Ymax - MyWW.EL(MyWW.iMaxN)) * sy)
                ' Right-aligns the MmaxN label so it ends at X1 + MmaxN / S1 * SCLDraw, at the
                ' elevation of node iMaxN.
                X2 = X1 + ((MyWW.MmaxN / S1) * SCLDraw) - TextSize.Width
                g.DrawString(StringN, MyFont, RedBrush, X2, Y2)

                StringN = Math.Round((MyWW.MmaxP / S1), 2)

                StringN = StringN & MyI.UnitM & "/" & MyI.UnitL
                Y2 = Yo + ((MyG.Ymax - MyWW.EL(MyWW.iMaxP)) * sy)
                ' The MmaxP label starts 5 px right of X1 + MmaxP / S1 * SCLDraw, at node iMaxP.
                X2 = X1 + ((MyWW.MmaxP / S1) * SCLDraw) + 5.0#
                g.DrawString(StringN, MyFont, RedBrush, X2, Y2)


            Catch ex As Exception

            End Try

            MyStress_PenN.Dispose()
            MyResultC_Pen.Dispose()
            GreenBrush.Dispose()
            TRANS_GREEN.Dispose()
            RedBrush.Dispose()
            myPath.Dispose()
            myPromaxPath.Dispose()
        End Sub
        ''' <summary>
        ''' Plots the global positive and negative moment envelopes as two single-series graphs,
        ''' using moment settings entry 8 with its line mode forced off.
        ''' </summary>
        Public Sub Draw_MomentEnvelopeGlobal(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal SCLDraw As Double,
                                       ByVal Xo As Double, ByVal Yo As Double, ByVal doFILL As Boolean, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef WSEC() As Wall, ByRef MyI As ProjectInformation)


            'June 2024
            Dim mySingleP As Boolean
            mySingleP = True

            Dim S2 As Double

            Dim K As Integer

            Dim MytfaceW As Integer
            MytfaceW = 1

            Dim stringmmtype As String
            Dim UseLineBAckup As Boolean
            Try
                S2 = WSEC(MyWW.WallProperty(MyN)).S

                ' UseLine is shared settings state. It is restored after the Try, so the caller's
                ' value survives even when drawing throws.
                UseLineBAckup = DrawResultsSettings(8).UseLine

                DrawResultsSettings(8).UseLine = False

                stringmmtype = MyI.UnitM & "/" & MyI.UnitL

                ' The array is sized from MenvPglobal, while the fill loop runs over MI's bounds.
                Dim zeroes(MyWW.MenvPglobal.GetUpperBound(0), 0) As Double
                For K = 0 To MyWW.MI.GetUpperBound(0)
                    zeroes(K, 0) = -MyWW.MenvPglobal(K)
                Next

                ' The extremes-label flag is fixed to True here, regardless of Show_MinMax.
                Draw_NewSinglePointGraph(g, 0, zeroes, MyWW.EL, S2, MyG, DrawResultsSettings(8), SCLDraw, MyWW.X, Xo, Yo, True, stringmmtype, 1,
            DrawResultsSettings(8).MyFillBrush, False, MyGS, MytfaceW, MyFont)

                ' Reuses the same array for the negated negative envelope; rows beyond
                ' MenvNglobal's bound keep the positive values.
                For K = 0 To MyWW.MenvNglobal.GetUpperBound(0)
                    zeroes(K, 0) = -MyWW.MenvNglobal(K)
                Next

                Draw_NewSinglePointGraph(g, 0, zeroes, MyWW.EL, S2, MyG, DrawResultsSettings(8), SCLDraw, MyWW.X, Xo, Yo, True, stringmmtype, 1,
            DrawResultsSettings(8).MyFillBrush, False, MyGS, MytfaceW, MyFont)

            Catch ex As Exception

            End Try

            DrawResultsSettings(8).UseLine = UseLineBAckup

        End Sub

        ''' <summary>
        ''' Draws the shear diagram from VI and VJ at column MyN, then optionally the left and right
        ''' shear capacity curves and their smallest-value labels. Unlike Draw_Moment, it is not
        ''' gated by ReverseY.
        ''' </summary>
        Public Sub Draw_Shear(ByRef g As Graphics, ByVal MyN As Integer, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting, ByRef MyFont As Font, ByRef MyST As Stage, ByRef DS As DesignSection, ByRef WallSections() As Wall)

            Dim MyResultV_Pen = New Pen(Color.DarkBlue)
            MyResultV_Pen.Width = 2.0


            Dim K As Integer
            Dim I As Integer
            Dim X1 As Integer, Y1 As Integer
            Dim X2 As Integer, Y2 As Integer
            Dim XaxisTop As Integer
            Dim X1R As Integer, Y1R As Integer
            Dim Y1L As Integer, X1L As Integer
            Dim X2R As Integer, X2L As Integer

            Dim S As Single

            Dim MyTextBrush As New SolidBrush(Color.Black)
            Dim RedBrush As New SolidBrush(Color.Black)

            Dim sx As Double, sy As Double
            sx = MyG.ScaleX
            sy = MyG.ScaleY

            Dim iMaxR As Integer, iMaxL As Integer
            Dim Cmax As Double, CminL As Double

            Dim V1 As Double

            Dim StringV As String

            Dim skip As Integer = 1

            Dim BB As Double
            ' BB (section S) divides all shear and capacity values before SCLDraw scaling.
            BB = WallSections(WallProperty(MyN)).S


            Dim ns As Integer
            ns = VI.GetUpperBound(0)

            Dim GraphVUnits As String
            GraphVUnits = DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL

            Dim DrawSprings As Boolean

            DrawSprings = DS.UseSprings


            ' Passes the full VI/VJ arrays with column MyN, unnegated, using shear settings entry
            ' 9 and force-per-length units.
            Draw_NewDoublePointGraph(g, MyN, VI, VJ, EL, BB, MyG, DrawResultsSettings(9), SCLDraw, X, Xo, Yo, Show_MinMax, GraphVUnits,
                                     DrawResultsSettings(9).CustomType, DrawResultsSettings(9).MyFillBrush, False, MyGS, skip, MyFont)


            If Show_CapacityV Then


                If Show_MinMax Then
                    ' Finds the smallest right (Cmax, iMaxR) and left (CminL, iMaxL) shear
                    ' capacity. Values above 1e9 leave the index at 0.
                    Cmax = 1000000000.0#
                    CminL = 1000000000.0#
                    iMaxR = 0
                    iMaxL = 0
                    For K = 0 To ns
                        If VultR(K, MyN) < Cmax Then
                            Cmax = VultR(K, MyN)
                            iMaxR = K
                        End If
                        If VultL(K, MyN) < CminL Then
                            CminL = VultL(K, MyN)
                            iMaxL = K
                        End If

                    Next

                End If

                'Shear Capacity
                MyResultV_Pen.Color = Color.DarkRed
                X1 = Xo + ((X - MyG.Xmin) * sx)


                If MyGS.CustomLocateZeroX Then
                    X1 = MyGS.CustomLocation.X
                End If

                XaxisTop = X1
                Y1 = Yo + ((MyG.Ymax - Top) * sy)

                ' Seeds the previous-point x values so the first pass draws a vertical lead-in
                ' from Top down to EL(0).
                X1L = X1 - ((VultL(0, MyN) / BB) * SCLDraw)
                X1R = X1 + ((VultR(0, MyN) / BB) * SCLDraw)


                Try
                    For K = 0 To ns
                        Y2 = Yo + ((MyG.Ymax - EL(K)) * sy)

                        ' X1 is reused as the new left point; the axis stays in XaxisTop.
                        X1 = XaxisTop - ((VultL(K, MyN) / BB) * SCLDraw)
                        X2L = X1


                        X2 = XaxisTop + ((VultR(K, MyN) / BB) * SCLDraw)
                        X2R = X2
                        g.DrawLine(MyResultV_Pen, X1L, Y1, X1, Y2)
                        g.DrawLine(MyResultV_Pen, X1R, Y1, X2R, Y2)
                        Y1 = Y2
                        X1L = X2L
                        X1R = X2R
                    Next
                Catch ex As Exception

                End Try

                If Show_MinMax Then
                    X1 = Xo + ((X - MyG.Xmin) * sx)

                    If MyGS.CustomLocateZeroX Then
                        X1 = MyGS.CustomLocation.X
                    End If

                    StringV = DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL

                    RedBrush.Color = Color.Red
                    If Cmax > 0.0 Then


                        Y1 = Yo + ((MyG.Ymax - EL(iMaxR)) * sy)
                        ' At the top node, shear labels are moved down 7 px, whereas moment labels
                        ' are moved up.
                        If iMaxR = 0 Then Y1 = Y1 + 7

                        X2 = (X1 - ((-Cmax / BB) * SCLDraw))
                        g.DrawString(Math.Round(Cmax / BB, 1) & " " & StringV, MyFont, RedBrush, X2 + 5, Y1 - 7)
                    End If


                    If CminL > 0.0 Then


                        Y1 = Yo + ((MyG.Ymax - EL(iMaxL)) * sy)
                        If iMaxL = 0 Then Y1 = Y1 + 7

                        ' StringV already holds the units, so the value is prepended; the measured
                        ' width then right-aligns the label 5 px left of the left capacity curve.
                        StringV = Math.Round(CminL / BB, 1) & " " & StringV
                        Dim sizeF As SizeF = g.MeasureString(StringV, MyFont, 100)
                        Dim size As Size = sizeF.ToSize()
                        S = CSng(size.Width)
                        X2 = (X1 - ((CminL / BB) * SCLDraw)) - S - 5
                        g.DrawString(StringV, MyFont, RedBrush, X2, Y1 - 7)
                    End If
                End If
            End If

            MyResultV_Pen.Dispose()
            MyTextBrush.Dispose()
            RedBrush.Dispose()
        End Sub
        ''' <summary>
        ''' Plots the positive and negative shear envelopes as two single-series graphs, each node
        ''' carrying both its I-end and J-end value, using shear settings entry 9 with line mode
        ''' forced off.
        ''' </summary>
        Public Sub Draw_ShearEnvelope(ByRef g As Graphics, ByRef MyWW As WallElement, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyGS As GraphSetting,
        ByRef MyFont As Font, ByRef ShowMaxMinB As Boolean, ByRef MyST As Stage, ByRef WSEC() As Wall, ByRef MyN As Integer, ByRef DS As DesignSection)
            'April 2025


            Dim MyStress_PenP = New Pen(Color.DarkBlue)
            MyStress_PenP.Width = 2.0


            Dim BlueBrush As New SolidBrush(Color.Black)
            Dim RedBrush As New SolidBrush(Color.Black)

            Dim K As Integer
            Dim I As Integer


            Dim S2 As Double


            Dim StringV As String


            Dim UseLineBAckup As Boolean
            Dim MscaleSingle As Integer
            MscaleSingle = 1

            Dim DrawLine As Boolean

            Dim skip As Integer = 1
            Try
                S2 = WSEC(MyWW.WallProperty(MyN)).S


                UseLineBAckup = DrawResultsSettings(9).UseLine
                ' Restored after the Try, so the shared setting comes back even if a graph call
                ' throws.
                DrawResultsSettings(9).UseLine = False


                Dim NN As Integer
                ' Two rows per node: with an upper bound of n, NN = 2n + 1 gives indices 0 to 2n +
                ' 1, which fits exactly.
                NN = (MyWW.VI.GetUpperBound(0) * 2) + 1

                Dim zeroes(NN, 0) As Double
                Dim ELS(NN) As Double
                Dim II As Integer

                StringV = DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL

                ' Interleaves the I-end and J-end values at the same elevation, so shear can jump
                ' at a node. For example, K = 1 fills rows 2 and 3 with VIenvP(1) and VJenvP(1),
                ' both at EL(1).
                For K = 0 To MyWW.VJenvP.GetUpperBound(0)

                    II = K * 2
                    zeroes(II, 0) = MyWW.VIenvP(K)
                    zeroes(II + 1, 0) = MyWW.VJenvP(K)
                    ELS(II) = MyWW.EL(K)
                    ELS(II + 1) = MyWW.EL(K)
                Next

                DrawLine = False
                ' Line drawing follows DS.UseSprings and is passed to both graph calls together
                ' with the element's VultL and VultR.
                If DS.UseSprings = True Then
                    DrawLine = True
                End If

                Draw_NewSinglePointGraph(g, 0, zeroes, ELS, S2, MyG, DrawResultsSettings(9), SCLDraw, MyWW.X, Xo, Yo, ShowMaxMinB, StringV, 1, DrawResultsSettings(9).MyFillBrush, False, MyGS, skip,
                    MyWW.VultL, MyWW.VultR, MyFont, DrawLine)

                ' Reuses ELS and overwrites every row of zeroes, since both envelopes share the
                ' node count taken from VJenvP.
                For K = 0 To MyWW.VJenvP.GetUpperBound(0)
                    II = K * 2
                    zeroes(II, 0) = MyWW.VIenvN(K)
                    zeroes(II + 1, 0) = MyWW.VJenvN(K)
                Next

                Draw_NewSinglePointGraph(g, 0, zeroes, ELS, S2, MyG, DrawResultsSettings(9), SCLDraw, MyWW.X, Xo, Yo, ShowMaxMinB, StringV, 1, DrawResultsSettings(9).MyFillBrush, False, MyGS, skip,
                    MyWW.VultL, MyWW.VultR, MyFont, DrawLine)

            Catch ex As Exception

            End Try

            DrawResultsSettings(9).UseLine = UseLineBAckup

            MyStress_PenP.Dispose()
            BlueBrush.Dispose()
            RedBrush.Dispose()
        End Sub


    End Class

End Module
