' Builds mouse-detectable "tracks" around curves drawn on a graph. Data values and depths are
' turned into pixel coordinates. A thin closed outline is traced around the resulting polyline,
' down one edge and back up the other. Each point's centre pixel, value and depth are stored in
' the TrackVal, TrackY, Xpixel and Ypixel arrays. One of the SetFrom methods must run before
' Return_IndexAtPixelY or Return_IndexAtPixelXY, because those read the arrays, which stay Nothing
' until a SetFrom call sizes them. Both lookups return an index into these arrays, or -1.
Imports System.Drawing.Drawing2D
Module MOD_TrackGraph

    Public Class TrackGraph
        Public Name As String
        ''' <summary>
        ''' Created empty in the constructor. The non-rotated SetFrom methods replace its GRP
        ''' outline, while the rotated overloads write into a path the caller passes in.
        ''' </summary>
        Public MyDetect As DetectionPath
        Public IsActive As Boolean
        Public InitStateDetect As Boolean

        Public TrackVal() As Double         'Holds the track value There is no forcing plot information(Y Coordinate) for tracking value this will provide that.
        Public TrackY() As Double           'Holds the forcing value from the graph (Y coordinate) 
        Public Ypixel() As Integer          'Holds the Y pixel of the track on the graph
        Public Xpixel() As Integer          'Holds the X pixel of the track on the graph

        Sub New(ByRef MyName As String)
            Name = MyName
            MyDetect = New DetectionPath(0, 0, 0, 0)
        End Sub
        ''' <summary>
        ''' Clears the detection outline and appends GRP without joining it to earlier figures.
        ''' CloseFigure then joins the last point back to the first, sealing the band traced by the
        ''' SetFrom methods.
        ''' </summary>
        Public Sub ResetFromGraphicsPath(ByRef GRP As GraphicsPath, ByRef MyWidth As Integer)
            MyDetect.GRP.Reset()
            MyDetect.GRP.AddPath(GRP, False)
            MyDetect.GRP.CloseFigure()
        End Sub
        ''' <summary>
        ''' Plots column MyN of VAL, divided by DIV, against the depths in Yval. It builds a band
        ''' 2*TW pixels wide around that curve and records each point's centre pixel for later hit
        ''' tests.
        ''' </summary>
        Public Sub SetFromGraph(ByRef VAL(,) As Double, ByRef DIV As Double, ByRef Yval As Double(), ByRef MyN As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Xplot As Double, ByRef MyG As GraphSetting, ByRef MyGS As GraphSetting, ByRef SCLx As Double, ByRef SCLy As Double, ByRef SCLdraw As Double)
            Dim MyGRP = New GraphicsPath()
            Dim x0 As Integer
            Dim x1 As Integer
            Dim Y0 As Integer
            Dim Y1 As Integer

            ' Pixel column of the graph's zero line, unless the setting supplies a custom one. For
            ' example, Xo=40, Xplot=0, Xmin=-20 and SCLx=8 give 40+160=200.
            Dim X0Plot As Integer = Xo + (Xplot - MyG.Xmin) * SCLx
            If MyGS.CustomLocateZeroX Then X0Plot = MyGS.CustomLocation.X
            MyGRP.Reset()

            ' Half-width of the detection band in pixels.
            Dim TW As Integer = 3
            ' Any exception ends the method silently, for example when VAL has fewer rows than
            ' Yval. The arrays may then be part filled and the detection outline keeps its
            ' previous shape, because ResetFromGraphicsPath is never reached.
            Try
                Dim mUBound As Integer = Yval.GetUpperBound(0)
                ReDim TrackVal(mUBound)
                ReDim TrackY(mUBound)
                ReDim Ypixel(mUBound)
                ReDim Xpixel(mUBound)
                x0 = X0Plot
                Y0 = Y0
                Dim j As Integer = 0
                ' Depth to pixel row: Ymax maps to Yo and rows grow as Yval falls. For example,
                ' Yo=50, Ymax=0, Yval=-10 and SCLy=4 give 90. The Double results are rounded when
                ' stored in Integer variables.
                Y0 = Yo + (MyG.Ymax - Yval(j)) * SCLy
                ' Left edge of the band. For example, X0Plot=200, VAL=30, DIV=10 and SCLdraw=5
                ' give a centre of 215, a left edge of 212 and a right edge of 218.
                x0 = X0Plot + (VAL(j, MyN) / DIV) * SCLdraw - TW
                Xpixel(j) = x0 + TW
                Ypixel(j) = Y0
                For j = 1 To mUBound
                    Y1 = Yo + (MyG.Ymax - Yval(j)) * SCLy
                    x1 = X0Plot + (VAL(j, MyN) / DIV) * SCLdraw - TW
                    Ypixel(j) = Y1
                    Xpixel(j) = x1 + TW
                    MyGRP.AddLine(x0, Y0, x1, Y1)
                    x0 = x1 : Y0 = Y1
                Next j
                ' Return pass up the right edge. Its first segment joins the last left-edge point
                ' to the last right-edge point, so the outline turns around at the bottom.
                For j = mUBound To 0 Step -1
                    Y1 = Yo + (MyG.Ymax - Yval(j)) * SCLy
                    x1 = X0Plot + (VAL(j, MyN) / DIV) * SCLdraw + TW
                    MyGRP.AddLine(x0, Y0, x1, Y1)
                    x0 = x1 : Y0 = Y1
                Next j
                ' TrackVal keeps the divided value and TrackY keeps the raw depth, index for index
                ' with the pixel arrays.
                For j = 0 To Yval.GetUpperBound(0)
                    TrackY(j) = Yval(j)
                    TrackVal(j) = VAL(j, MyN) / DIV
                Next j
                ResetFromGraphicsPath(MyGRP, 2)
            Catch ex As Exception

            End Try
            ' Safe to release here because AddPath has already copied the figures into the
            ' detection path.
            MyGRP.Dispose()
        End Sub
        ''' <summary>
        ''' Same trace as the overload above, reading a one-dimensional VAL instead of one column of
        ''' a two-dimensional array.
        ''' </summary>
        Public Sub SetFromGraph(ByRef VAL() As Double, ByRef DIV As Double, ByRef Yval As Double(), ByRef Xo As Integer, ByRef Yo As Integer, ByRef Xplot As Double, ByRef MyG As GraphSetting, ByRef MyGS As GraphSetting, ByRef SCLx As Double, ByRef SCLy As Double, ByRef SCLdraw As Double)
            Dim MyGRP = New GraphicsPath()
            Dim x0 As Integer
            Dim x1 As Integer
            Dim Y0 As Integer
            Dim Y1 As Integer

            Dim X0Plot As Integer = Xo + (Xplot - MyG.Xmin) * SCLx
            If MyGS.CustomLocateZeroX Then X0Plot = MyGS.CustomLocation.X
            MyGRP.Reset()

            Dim TW As Integer = 3
            Try
                Dim mUBound As Integer = Yval.GetUpperBound(0)
                ReDim TrackVal(mUBound)
                ReDim TrackY(mUBound)
                ReDim Ypixel(mUBound)
                ReDim Xpixel(mUBound)
                x0 = X0Plot
                Y0 = Y0
                Dim j As Integer = 0
                Y0 = Yo + (MyG.Ymax - Yval(j)) * SCLy
                x0 = X0Plot + (VAL(j) / DIV) * SCLdraw - TW
                Xpixel(j) = x0 + TW
                Ypixel(j) = Y0
                For j = 1 To mUBound
                    Y1 = Yo + (MyG.Ymax - Yval(j)) * SCLy
                    x1 = X0Plot + (VAL(j) / DIV) * SCLdraw - TW
                    Ypixel(j) = Y1
                    Xpixel(j) = x1 + TW
                    MyGRP.AddLine(x0, Y0, x1, Y1)
                    x0 = x1 : Y0 = Y1
                Next j
                For j = mUBound To 0 Step -1
                    Y1 = Yo + (MyG.Ymax - Yval(j)) * SCLy
                    x1 = X0Plot + (VAL(j) / DIV) * SCLdraw + TW
                    MyGRP.AddLine(x0, Y0, x1, Y1)
                    x0 = x1 : Y0 = Y1
                Next j
                For j = 0 To Yval.GetUpperBound(0)
                    TrackY(j) = Yval(j)
                    TrackVal(j) = VAL(j) / DIV
                Next j
                ResetFromGraphicsPath(MyGRP, 2)
            Catch ex As Exception

            End Try
            MyGRP.Dispose()
        End Sub
        ''' <summary>
        ''' Builds a stepped trace from the I-end and J-end values at each depth. The two series are
        ''' interleaved into one column and each depth is repeated, so the curve jumps from VALI to
        ''' VALJ at the same row.
        ''' </summary>
        Public Sub SetFromDoubleGraph(ByRef VALI(,) As Double, ByRef VALJ(,) As Double, ByRef DIV As Double, ByRef YVAL() As Double, ByRef MyN As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Xplot As Double, ByRef MyG As GraphSetting, ByRef MyGS As GraphSetting, ByRef SCLx As Double, ByRef SCLy As Double, ByRef SCLdraw As Double)
            Dim PInew(,) As Double
            Dim YC() As Double
            Dim Yn As Integer = YVAL.GetUpperBound(0)
            Dim IMAX As Integer = 2 * (Yn) + 1

            ' With Yn=2 there are 6 slots (0..5): slot 2i holds VALI(i) and slot 2i+1 holds
            ' VALJ(i). A track index k found later therefore belongs to input i = k \ 2.
            ReDim PInew(IMAX, 0)
            ReDim YC(IMAX)
            Dim J As Integer
            For i As Integer = 0 To Yn
                J = i * 2
                PInew(J, 0) = VALI(i, MyN)
                PInew(J + 1, 0) = VALJ(i, MyN)
                YC(J) = YVAL(i)
                YC(J + 1) = YVAL(i)

            Next i
            ' Column 0 is the only column of PInew.
            SetFromGraph(PInew, DIV, YC, 0, Xo, Yo, Xplot, MyG, MyGS, SCLx, SCLy, SCLdraw)
        End Sub
        Public Sub SetFromDoubleGraph(ByRef VALI() As Double, ByRef VALJ() As Double, ByRef DIV As Double, ByRef YVAL() As Double, ByRef MyN As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Xplot As Double, ByRef MyG As GraphSetting, ByRef MyGS As GraphSetting, ByRef SCLx As Double, ByRef SCLy As Double, ByRef SCLdraw As Double)
            Dim PInew(,) As Double
            Dim YC() As Double
            Dim Yn As Integer = YVAL.GetUpperBound(0)
            Dim IMAX As Integer = 2 * (Yn) + 1

            ReDim PInew(IMAX, 0)
            ReDim YC(IMAX)
            Dim J As Integer
            For i As Integer = 0 To Yn
                J = i * 2
                PInew(J, 0) = VALI(i)
                PInew(J + 1, 0) = VALJ(i)
                YC(J) = YVAL(i)
                YC(J + 1) = YVAL(i)

            Next i
            SetFromGraph(PInew, DIV, YC, 0, Xo, Yo, Xplot, MyG, MyGS, SCLx, SCLy, SCLdraw)
        End Sub

        ''' <summary>
        ''' Draws I-end and J-end values along the straight line from the first to the last (x1, z1)
        ''' point, pushed out at right angles to that line. Unlike the other overloads, it writes
        ''' the band into grp rather than into MyDetect.
        ''' </summary>
        Public Sub SetFromRotatedGraph(ByRef grp As GraphicsPath, ByRef x1() As Double, ByRef z1() As Double, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef Offset As Double, ByRef TrackWidth As Integer, ByRef VALI() As Double, ByRef VALJ() As Double)
            Dim MyFont = New System.Drawing.Font("Arial", 8, FontStyle.Regular)
            Dim XI As Integer
            Dim xj As Integer
            Dim yI As Integer
            Dim yj As Integer
            Dim xtmp As Integer
            Dim ytmp As Integer
            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            grp.Reset()
            Try
                Dim UB As Integer = VALI.GetUpperBound(0)

                ' Two slots per input, the I-end then the J-end: after the loop, the last slot
                ' holds the J-end value of the last point.
                Dim bMax As Integer = 2 * UB + 1
                ' bMax+1 = 2*(UB+1) slots, the I-end then the J-end for each input point.
                ReDim TrackVal(bMax)
                ReDim TrackY(bMax)
                ReDim Ypixel(bMax)
                ReDim Xpixel(bMax)

                ' FindAnglefromX gives the direction between the end points. Adding a quarter turn
                ' makes values and Offset displace points perpendicular to the member.
                Dim mAngle As Double = FindAnglefromX(x1(UB), z1(UB), x1(0), z1(0))
                mAngle += Math.PI / 2.0
                ' Shifts one side of the band by +Tw and the other by -Tw. The pixel arrays
                ' subtract the shift so they record the centre line.
                Dim TwY As Double = TrackWidth * Math.Sin(mAngle)
                Dim TwX As Double = TrackWidth * Math.Cos(mAngle)
                Dim i As Integer = 0
                Dim j As Integer
                'First point
                yI = Yo + (MyG.Ymax - z1(i)) * SCLY + Offset * Math.Sin(mAngle) * SCLY + TwY
                ' Start of the outline: the baseline point at the first input, moved by Offset
                ' with no value added.
                XI = Xo + (x1(i) - MyG.Xmin) * SCLX - Offset * Math.Cos(mAngle) * SCLX - TwX
                TrackVal(i) = VALI(i)
                Xpixel(i) = XI + TwX
                Ypixel(i) = yI - TwY
                ' j starts at 0, and each pass fills slot j with the I-end and slot j+1 with the
                ' J-end. Each pass draws from the previous J-end to this I-end, then on to this
                ' J-end.
                For i = 0 To UB
                    yj = Yo + (MyG.Ymax - z1(i)) * SCLY + (VALI(i) * SCLDraw) * Math.Sin(mAngle) + Offset * Math.Sin(mAngle) * SCLY + TwY
                    xj = Xo + (x1(i) - MyG.Xmin) * SCLX - (VALI(i) * SCLDraw) * Math.Cos(mAngle) - Offset * Math.Cos(mAngle) * SCLX - TwX

                    TrackVal(j) = VALI(i)
                    TrackY(j) = z1(i)
                    Xpixel(j) = xj + TwX
                    Ypixel(j) = yj - TwY
                    grp.AddLine(XI, yI, xj, yj)
                    ytmp = Yo + (MyG.Ymax - z1(i)) * SCLY + (VALJ(i) * SCLDraw) * Math.Sin(mAngle) + Offset * Math.Sin(mAngle) * SCLY + TwY
                    xtmp = Xo + (x1(i) - MyG.Xmin) * SCLX - (VALJ(i) * SCLDraw) * Math.Cos(mAngle) - Offset * Math.Cos(mAngle) * SCLX - TwX
                    grp.AddLine(xj, yj, xtmp, ytmp)
                    j += 1
                    TrackVal(j) = VALJ(i)
                    TrackY(j) = z1(i)
                    Xpixel(j) = xtmp + TwX
                    Ypixel(j) = ytmp - TwY
                    j += 1
                    XI = xtmp : yI = ytmp
                Next i
                i = UB
                ' Baseline point at the last input. The segment after this closes the forward side
                ' of the band back onto the baseline.
                yI = Yo + (MyG.Ymax - z1(i)) * SCLY + Offset * Math.Sin(mAngle) * SCLY + TwY
                XI = Xo + (x1(i) - MyG.Xmin) * SCLX - Offset * Math.Cos(mAngle) * SCLX - TwX

                grp.AddLine(xtmp, ytmp, XI, yI)
                ' Return pass on the opposite side of the band, using -TwY and +TwX, visiting
                ' J-end then I-end for each input from last to first.
                For i = UB To 0 Step -1
                    yj = Yo + (MyG.Ymax - z1(i)) * SCLY + (VALJ(i) * SCLDraw) * Math.Sin(mAngle) + Offset * Math.Sin(mAngle) * SCLY - TwY
                    xj = Xo + (x1(i) - MyG.Xmin) * SCLX - (VALJ(i) * SCLDraw) * Math.Cos(mAngle) - Offset * Math.Cos(mAngle) * SCLX + TwX
                    grp.AddLine(XI, yI, xj, yj)
                    ytmp = Yo + (MyG.Ymax - z1(i)) * SCLY + (VALI(i) * SCLDraw) * Math.Sin(mAngle) + Offset * Math.Sin(mAngle) * SCLY - TwY
                    xtmp = Xo + (x1(i) - MyG.Xmin) * SCLX - (VALI(i) * SCLDraw) * Math.Cos(mAngle) - Offset * Math.Cos(mAngle) * SCLX + TwX
                    grp.AddLine(xj, yj, xtmp, ytmp)
                    XI = xtmp : yI = ytmp
                Next i
                ' Joins the final I-end back to the first baseline point.
                grp.CloseFigure()
                i = UB
            Catch ex As Exception
            End Try
            MyFont.Dispose()
        End Sub
        ''' <summary>
        ''' Single-series version: one slot per input point, with the same forward and return passes
        ''' around a rotated baseline.
        ''' </summary>
        Public Sub SetFromRotatedGraph(ByRef grp As GraphicsPath, ByRef x1() As Double, ByRef z1() As Double, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef Offset As Double, ByRef TrackWidth As Integer, ByRef VAL() As Double)
            Dim XI As Integer
            Dim xj As Integer
            Dim yI As Integer
            Dim yj As Integer
            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Try
                grp.Reset()
                Dim bMax As Integer = VAL.GetUpperBound(0)

                ReDim TrackVal(bMax)
                ReDim TrackY(bMax)
                ReDim Ypixel(bMax)
                ReDim Xpixel(bMax)
                Dim mAngle As Double = FindAnglefromX(x1(bMax), z1(bMax), x1(0), z1(0))
                mAngle += Math.PI / 2.0
                Dim TwY As Double = TrackWidth * Math.Sin(mAngle)
                Dim TwX As Double = TrackWidth * Math.Cos(mAngle)
                Dim i As Integer = 0
                yI = Yo + (MyG.Ymax - z1(i)) * SCLY + Offset * Math.Sin(mAngle) * SCLY + TwY
                XI = Xo + (x1(i) - MyG.Xmin) * SCLX - Offset * Math.Cos(mAngle) * SCLX - TwX

                TrackVal(i) = VAL(i)
                TrackY(i) = z1(i)
                Xpixel(i) = XI + TwX
                Ypixel(i) = yI - TwY
                ' Starts at 1 because slot 0 was filled from the baseline point at the first
                ' input.
                For i = 1 To bMax
                    yj = Yo + (MyG.Ymax - z1(i)) * SCLY + (VAL(i) * SCLDraw) * Math.Sin(mAngle) + Offset * Math.Sin(mAngle) * SCLY + TwY
                    xj = Xo + (x1(i) - MyG.Xmin) * SCLX - (VAL(i) * SCLDraw) * Math.Cos(mAngle) - Offset * Math.Cos(mAngle) * SCLX - TwX
                    TrackVal(i) = VAL(i)
                    TrackY(i) = z1(i)
                    Xpixel(i) = xj + TwX
                    Ypixel(i) = yj - TwY
                    grp.AddLine(XI, yI, xj, yj)
                    XI = xj : yI = yj
                Next i
                i = bMax
                yI = Yo + (MyG.Ymax - z1(i)) * SCLY + Offset * Math.Sin(mAngle) * SCLY + TwY
                XI = Xo + (x1(i) - MyG.Xmin) * SCLX - Offset * Math.Cos(mAngle) * SCLX - TwX
                grp.AddLine(xj, yj, XI, yI)
                For i = bMax To 0 Step -1
                    yj = Yo + (MyG.Ymax - z1(i)) * SCLY + (VAL(i) * SCLDraw) * Math.Sin(mAngle) + Offset * Math.Sin(mAngle) * SCLY - TwY
                    xj = Xo + (x1(i) - MyG.Xmin) * SCLX - (VAL(i) * SCLDraw) * Math.Cos(mAngle) - Offset * Math.Cos(mAngle) * SCLX + TwX
                    grp.AddLine(XI, yI, xj, yj)
                    XI = xj : yI = yj
                Next i
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Assumes Ypixel rises from index 0 to the end, as in the non-rotated traces when SCLy is
        ''' positive and depths fall down the list. Returns -1 outside the first and last rows. An
        ''' exact row returns that index, and a row between two points returns the later one. For
        ''' example, with rows {10, 20, 30}, MyY=25 returns 2 and MyY=20 returns 1.
        ''' </summary>
        Public Function Return_IndexAtPixelY(ByRef MyY As Integer) As Integer
            Dim ReturnIndex As Integer = -1
            If MyY >= Ypixel(0) Then
                Dim UB As Integer = Ypixel.GetUpperBound(0)
                If MyY <= Ypixel(UB) Then

                    For i As Integer = 0 To UB
                        If MyY = Ypixel(i) Then
                            ReturnIndex = i
                            Exit For
                        ElseIf MyY > Ypixel(i) And MyY < Ypixel(Math.Min(i + 1, UB)) Then
                            ReturnIndex = i + 1
                            Exit For
                        End If
                    Next i
                End If
            End If
            Return ReturnIndex
        End Function
        ''' <summary>
        ''' Returns the first stored point whose centre lies within TrackWidth pixels in
        ''' straight-line distance, scanning from index 0. Otherwise it returns -1.
        ''' </summary>
        Public Function Return_IndexAtPixelXY(ByRef MyX As Integer, ByRef MyY As Integer, ByRef TrackWidth As Integer) As Integer
            Dim ReturnIndex As Integer = -1
            For i As Integer = 0 To Ypixel.GetUpperBound(0)
                Dim MyDist As Double = Math.Sqrt((MyX - Xpixel(i)) ^ 2 + (MyY - Ypixel(i)) ^ 2)
                ' For example, a point at (100, 50) and a click at (103, 54) are 5 pixels apart,
                ' so a TrackWidth of 5 or more matches.
                If MyDist <= TrackWidth Then
                    Return i
                End If
            Next
            Dim LastDist As Double = 2000
            Dim LastIndex As Integer = -1
            For i As Integer = 0 To Ypixel.GetUpperBound(0) - 1
                Dim MyDist As Double = Math.Sqrt((MyX - Xpixel(i)) ^ 2 + (MyY - Ypixel(i)) ^ 2)

                If MyDist <= LastDist Then
                    LastIndex = i
                End If

            Next
            Return ReturnIndex
        End Function

    End Class

End Module
