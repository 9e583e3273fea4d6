Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Partial Module MODgraphs
#Region "Print plot of one data series"

    ''' <summary>
    ''' Prints the points at indexes 0 to nData, so Xval and Yval need at least nData + 1 elements.
    ''' Any exception ends the sub with only what was drawn up to then, and nothing is reported.
    ''' </summary>
    Public Sub PrintDataSeries(ByVal IsAuto As Boolean, ByVal Xo As Double, ByVal Yo As Double, ByVal MyWidth As Integer, ByVal MyHeight As Integer, ByRef MyD As DataSeriesSettings, ByRef MyG As GraphSetting, ByRef Xval() As Double, ByRef Yval() As Double, ByVal nData As Integer, ByRef ev As System.Drawing.Printing.PrintPageEventArgs)
        'NOTE this sub uses absolute coordinates refer from origin of the main form

        'this procedure is used to print ALL points in one series with x,y array
        'it uses lines to join the points
        'Xo, Yo: the point where the origin is, can be either Picture Box or Form
        'MyD: plot setting for a data series
        'MyG: plot setting for a graph frame
        'Xval, yval: x,y values to be plotted
        'nData: upper index of the values
        Dim gr As Graphics = ev.Graphics
        Dim i As Integer
        Dim XP As Integer
        Dim YP As Integer
        Dim XC As Integer
        Dim YC As Integer
        Dim Pd As Pen
        Dim Sx As Double = MyG.ScaleX
        Dim Sy As Double = MyG.ScaleY
        Dim m As Integer
        Dim n As Integer
        Dim Xmin As Double
        Dim Ymin As Double
        Dim Coord As String
        'define font used to write coordiantes
        Dim FontCoord As New Font("Arial", 8, FontStyle.Regular)
        Dim SBrushCoord As New SolidBrush(Color.Black)
        Try
            'get x scale based on width of the Picture Box
            If MyG.UseAutoScaleX = True Then
                ' Auto X scale keeps 40 units of the width free. For example, a width of 540 over
                ' Xmin 0 to Xmax 10 gives 50 units per X unit. Xmax equal to Xmin divides by zero
                ' and gives an infinite scale.
                Sx = (MyWidth - 40) / System.Math.Abs(MyG.Xmax - MyG.Xmin)
                ' Log X scale spreads the decades of the span over the width. For example, a span
                ' of 1000 is 3 decades, and a width of 340 gives (340-40)/3 = 100 units per
                ' decade. A span of 1 gives log 0, so the scale is infinite.
                If MyG.LogScaleX = True Then Sx = (MyWidth - 40) / Math.Log(System.Math.Abs(MyG.Xmax - MyG.Xmin), 10)
                ' MyG is ByRef, so the fitted scale is stored back for later calls that have auto
                ' scale turned off.
                MyG.ScaleX = Sx
            End If
            'get Y scale based on height of the picture box
            If MyG.UseAutoScaleY = True Then
                If MyG.ReverseY = True Then
                    ' Reversed Y keeps a positive scale but measures from Ymax with n = -1. Ymax
                    ' then sits at Yo, which is the top, and smaller values go down.
                    Sy = (MyHeight - 50) / System.Math.Abs(MyG.Ymax - MyG.Ymin)
                Else
                    ' Page Y grows downward, so the scale is negative and Yo is the bottom of the
                    ' plot area. For example, a height of 450 over Y 0 to 100 gives -4, so Y = 50
                    ' plots 200 units above Yo.
                    Sy = -(MyHeight - 50) / System.Math.Abs(MyG.Ymax - MyG.Ymin)
                End If
                MyG.ScaleY = Sy
            End If
            ' Reversed X measures from Xmax with m = -1, so the offset is (Xmax - x) * Sx. Xmax
            ' sits at Xo and Xmin at the far right.
            If MyG.ReverseX = False Then
                m = 1
                Xmin = MyG.Xmin
            Else
                m = -1
                Xmin = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                n = 1
                Ymin = MyG.Ymin
            Else
                n = -1
                Ymin = MyG.Ymax
            End If

            'plotting markers and lines is totally different for log scale and normal scale
            Pd = MyD.MyPen
            XC = CInt(Xo + (Xval(0) - Xmin) * m * Sx)
            If MyG.LogScaleX = True Then
                ' On a log X axis a point sits at log10((x - Xmin) * m), so every X value must
                ' lie beyond Xmin on the plotted side. A value equal to Xmin gives minus infinity, and CInt then
                ' throws. The Catch below ends the sub silently, so points after that one are not
                ' drawn.
                XC = CInt(Xo + Math.Log((Xval(0) - Xmin) * m, 10) * Sx)
            End If
            YC = CInt(Yo + (Yval(0) - Ymin) * n * Sy)
            If MyG.LogScaleX = False Then
                'draw lines and markers
                If MyD.MarkStyle = 0 Then
                    For i = 1 To nData
                        XP = CInt(Xo + (Xval(i) - Xmin) * m * Sx)
                        YP = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        gr.DrawLine(Pd, XC, YC, XP, YP)
                        XC = XP
                        YC = YP
                    Next i
                End If
                ' A MarkStyle below 0 draws neither lines nor markers. Only the labels are drawn.
                If MyD.MarkStyle > 0 Then
                    ' The loop marks only points 1 to nData, so point 0 is marked here before the
                    ' loop starts.
                    PrintMark(True, XC, YC, MyWidth, MyHeight, MyD, ev)
                    For i = 1 To nData
                        XP = CInt(Xo + (Xval(i) - Xmin) * m * Sx)
                        YP = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        gr.DrawLine(Pd, XC, YC, XP, YP)
                        PrintMark(True, XP, YP, MyWidth, MyHeight, MyD, ev)
                        XC = XP
                        YC = YP
                    Next i
                End If
                ' Labels are drawn in a separate pass after all lines, so the text lies on top of
                ' them. Each label starts 20 units left of and 15 units above its point, and
                ' values are rounded to 2 decimals. When both flags are False, no labels are
                ' drawn.
                If MyD.ShowXvalues = True And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        XC = CInt(Xo + (Xval(i) - Xmin) * m * Sx)
                        YC = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        Coord = "(" & Math.Round(Xval(i), 2) & "," & Math.Round(Yval(i), 2) & ")"
                        gr.DrawString(Coord, FontCoord, SBrushCoord, XC - 20, YC - 15)
                    Next
                ElseIf MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        XC = CInt(Xo + (Xval(i) - Xmin) * m * Sx)
                        YC = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        ' Assigning the Double to a String converts it with the current culture.
                        Coord = Math.Round(Yval(i), 2)
                        gr.DrawString(Coord, FontCoord, SBrushCoord, XC - 20, YC - 15)
                    Next
                ElseIf (MyD.ShowXvalues = True And MyD.ShowYvalues = False) Then
                    For i = 0 To nData
                        XC = CInt(Xo + (Xval(i) - Xmin) * m * Sx)
                        YC = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        Coord = Math.Round(Xval(i), 2).ToString
                        gr.DrawString(Coord, FontCoord, SBrushCoord, XC - 20, YC - 15)
                    Next
                End If
            Else
                If MyD.MarkStyle = 0 Then
                    For i = 1 To nData
                        XP = CInt(Xo + Math.Log((Xval(i) - Xmin) * m, 10) * Sx)
                        YP = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        gr.DrawLine(Pd, XC, YC, XP, YP)
                        XC = XP
                        YC = YP
                    Next i
                End If

                If MyD.MarkStyle > 0 Then
                    PrintMark(True, XC, YC, MyWidth, MyHeight, MyD, ev)
                    For i = 1 To nData
                        XP = CInt(Xo + Math.Log((Xval(i) - Xmin) * m, 10) * Sx)
                        YP = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        gr.DrawLine(Pd, XC, YC, XP, YP)
                        PrintMark(True, XP, YP, MyWidth, MyHeight, MyD, ev)
                        XC = XP
                        YC = YP
                    Next i
                End If
                If MyD.ShowXvalues = True And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        XC = CInt(Xo + Math.Log((Xval(i) - Xmin) * m, 10) * Sx)
                        YC = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        Coord = "(" & Math.Round(Xval(i), 2) & "," & Math.Round(Yval(i), 2) & ")"
                        gr.DrawString(Coord, FontCoord, SBrushCoord, XC - 20, YC - 15)
                    Next
                ElseIf MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        XC = CInt(Xo + Math.Log((Xval(i) - Xmin) * m, 10) * Sx)
                        YC = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        Coord = Math.Round(Yval(i), 2)
                        gr.DrawString(Coord, FontCoord, SBrushCoord, XC - 20, YC - 15)
                    Next
                ElseIf (MyD.ShowXvalues = True And MyD.ShowYvalues = False) Then
                    For i = 0 To nData
                        XC = CInt(Xo + Math.Log((Xval(i) - Xmin) * m, 10) * Sx)
                        YC = CInt(Yo + (Yval(i) - Ymin) * n * Sy)
                        Coord = Math.Round(Xval(i), 2).ToString
                        gr.DrawString(Coord, FontCoord, SBrushCoord, XC - 20, YC - 15)
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Draws one point with linear X only. A point outside Xmin..Xmax or Ymin..Ymax (bounds
    ''' included) is not drawn at all. Labels here round Y to 3 decimals.
    ''' </summary>
    Public Sub PrintMarkAtXY(ByRef target As System.Drawing.Printing.PrintPageEventArgs, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyD1 As DataSeriesSettings, ByRef MyG As GraphSetting, ByVal Xval As Double, ByVal Yval As Double, ByRef MyWidth As Integer, ByRef MyHeight As Integer)
        'NOTE this sub is to be used in wordreport so it uses coordinates relative to the picture box
        'this function is to print the mark at (Xval,Yval) in the graph which is locatedat (Xo,Yo)
        'parameters of a mark are determined in variable MyD1
        'size of the mark MySize/2
        'Style of the mark: MyStyle
        'Forecolor and backcolor
        Dim gr As Graphics = target.Graphics
        Dim msize As Integer = MyD1.MarkSize
        Dim mypen As New Pen(Color.Black)
        Dim SBrush As New SolidBrush(Color.Empty)
        SBrush.Color = MyD1.BackColor
        mypen.Width = 1
        mypen.DashStyle = Drawing2D.DashStyle.Solid
        mypen.Color = MyD1.ForeColor
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim Y2 As Integer
        Dim x3 As Integer
        Dim y3 As Integer
        '
        Dim mStyle As Integer = MyD1.MarkStyle
        Dim Coord As String
        'get x and y scale based on width and height of the Picture Box
        Dim sx As Double = MyG.ScaleX
        Dim sy As Double = MyG.ScaleY
        Dim m As Integer
        Dim n As Integer
        Dim Xmin As Double
        Dim Ymin As Double
        'define font used to write coordiantes
        Dim FontCoord As New Font("Arial", 8, FontStyle.Regular)
        Dim Xc As Integer
        Dim Yc As Integer
        If (Xval <= MyG.Xmax) And (Xval >= MyG.Xmin) And (Yval <= MyG.Ymax) And (Yval >= MyG.Ymin) Then
            'check if point to be plot is outside the frame --> no print
            Try
                If MyG.UseAutoScaleX = True Then
                    sx = (MyWidth - 40) / System.Math.Abs(MyG.Xmax - MyG.Xmin)
                    MyG.ScaleX = sx
                End If
                If MyG.UseAutoScaleY = True Then
                    If MyG.ReverseY = True Then
                        sy = (MyHeight - 50) / System.Math.Abs(MyG.Ymax - MyG.Ymin)
                    Else
                        sy = -(MyHeight - 50) / System.Math.Abs(MyG.Ymax - MyG.Ymin)
                    End If
                    MyG.ScaleY = sy
                End If
                If MyG.ReverseX = False Then
                    'MyG.Xmin is at left of the graph
                    m = 1
                    Xmin = MyG.Xmin
                Else
                    'MyG.Xmin is at right of the graph
                    m = -1
                    Xmin = MyG.Xmax
                End If
                If MyG.ReverseY = False Then
                    n = 1
                    Ymin = MyG.Ymin
                Else
                    n = -1
                    Ymin = MyG.Ymax
                End If

                'plotting marker at (Xval,Yval)
                '25-9-2013
                'use any dotted line
                mypen = MyD1.MyPen
                ' Xc and Yc are set only inside the Try. If an earlier step throws, the marker
                ' below is drawn with the values they had before.
                Xc = CInt(Xo + (Xval - Xmin) * m * sx)
                Yc = CInt(Yo + (Yval - Ymin) * n * sy)
                If MyD1.MarkStyle > 0 Then
                    DrawMark(gr, Xc, Yc, MyD1)
                End If
                'plot coordinate text
                If (MyD1.ShowXvalues = True) And (MyD1.ShowYvalues = True) Then
                    Xc = CInt(Xo + (Xval - Xmin) * m * sx)
                    Yc = CInt(Yo + (Yval - Ymin) * n * sy)
                    Coord = "(" & (Math.Round(Xval, 3)) & "," & (Math.Round(Yval, 3)) & ")"
                    gr.DrawString(Coord, FontCoord, Brushes.Black, Xc - 20, Yc - 15)
                ElseIf (MyD1.ShowXvalues = False) And (MyD1.ShowYvalues = True) Then 'hien thi yValue
                    Xc = CInt(Xo + (Xval - Xmin) * m * sx)
                    Yc = CInt(Yo + (Yval - Ymin) * n * sy)
                    Coord = (Math.Round(Yval, 3))
                    gr.DrawString(Coord, FontCoord, Brushes.Black, Xc - 20, Yc - 15)
                ElseIf (MyD1.ShowXvalues = True) And (MyD1.ShowYvalues = False) Then
                    Xc = CInt(Xo + (Xval - Xmin) * m * sx)
                    Yc = CInt(Yo + (Yval - Ymin) * n * sy)
                    Coord = (Math.Round(Xval, 2)).ToString
                    gr.DrawString(Coord, FontCoord, Brushes.Black, Xc - 20, Yc - 15)
                End If
            Catch ex As Exception

            End Try
            ' From here on the marker uses MyD1.MyPen, assigned above, rather than the 1 unit
            ' ForeColor pen.
            Select Case mStyle
                Case 0
                    Exit Sub
                Case 1 '+
                    X1 = CInt(Xc - (msize / 2))
                    Y1 = CInt(Yc - (msize / 2))
                    If MyD1.UseBackColor = True Then
                        gr.FillRectangle(SBrush, X1, Y1, msize, msize)
                    End If
                    X2 = CInt(Xc + (msize / 2))
                    Y2 = CInt(Yc + (msize / 2))
                    gr.DrawLine(mypen, Xc, Y1, Xc, Y2)
                    gr.DrawLine(mypen, X1, Yc, X2, Yc)
                Case 2 '/
                    X1 = CInt(Xc - (msize / 2))
                    Y1 = CInt(Yc - (msize / 2))
                    X2 = CInt(Xc + (msize / 2))
                    Y2 = CInt(Yc + (msize / 2))
                    If MyD1.UseBackColor = True Then
                        gr.FillRectangle(SBrush, X1, Y1, msize, msize)
                    End If
                    gr.DrawLine(mypen, X1, Y1, X2, Y2)
                    gr.DrawLine(mypen, X1, Y2, X2, Y1)
                Case 3 'square
                    X1 = CInt(Xc - (msize / 2))
                    Y1 = CInt(Yc - (msize / 2))
                    If MyD1.UseBackColor = True Then
                        gr.FillRectangle(SBrush, X1, Y1, msize, msize)
                    End If
                    gr.DrawRectangle(mypen, X1, Y1, msize, msize)
                Case 4
                    X1 = CInt(Xc - (msize / 2))
                    Y1 = CInt(Yc - (msize / 2))
                    If MyD1.UseBackColor = True Then
                        gr.FillEllipse(SBrush, X1, Y1, msize, msize)
                    End If
                    gr.DrawEllipse(mypen, X1, Y1, msize, msize)
                Case 5
                    Dim mypath As New GraphicsPath
                    X1 = Xc
                    Y1 = CInt(Yc - (msize / 2))
                    X2 = CInt(Xc - (msize / 2))
                    Y2 = CInt(Yc + (msize / 2))
                    Try
                        mypath.AddLine(X1, Y1, X2, Y2)
                        x3 = CInt(Xc + msize / 2)
                        y3 = CInt(Yc + msize / 2)
                        mypath.AddLine(X1, Y1, x3, y3)
                        mypath.AddLine(X2, Y2, x3, y3)
                        If MyD1.UseBackColor = True Then
                            gr.FillPath(SBrush, mypath)
                        End If
                        gr.DrawPath(mypen, mypath)
                    Catch ex As Exception
                        Coord = ex.ToString
                    End Try
                Case Else

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Xo and Yo are the centre of the marker in page units, already scaled. Style 0 and unknown
    ''' styles draw nothing.
    ''' </summary>
    Public Sub PrintMark(ByVal IsAuto As Boolean, ByVal Xo As Integer, ByVal Yo As Integer, ByVal MyWidth As Integer, ByVal MyHeight As Integer, ByRef MyD1 As DataSeriesSettings, ByRef ev As System.Drawing.Printing.PrintPageEventArgs)
        'this procedure is used to print the mark ate point pointed by Xo and Yo
        'which is absolute coordinates - refer to the origin of the parent
        'this sub is to be used to print the mark on the chart, NOT the one displayed in legend
        Dim myg As Graphics = ev.Graphics
        Dim msize As Integer = MyD1.MarkSize
        Dim mypen As New Pen(Color.Black)
        Dim SBrush As New SolidBrush(Color.Empty)
        SBrush.Color = MyD1.BackColor
        mypen.Width = 1
        mypen.DashStyle = Drawing2D.DashStyle.Solid
        mypen.Color = MyD1.ForeColor
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim Y2 As Integer
        '
        Dim mStyle As Integer = MyD1.MarkStyle
        Select Case mStyle
            Case 1 '+
                ' msize / 2 is a Double, and CInt rounds half to even. For example, msize 5 at Xo
                ' 100 gives X1 = 98 and X2 = 102, so the mark spans 4 units, not 5.
                X1 = CInt(Xo - (msize / 2))
                Y1 = CInt(Yo - (msize / 2))
                ' The fill is drawn before the outline so that the outline stays visible over it.
                If MyD1.UseBackColor = True Then
                    myg.FillRectangle(SBrush, X1, Y1, msize, msize)
                End If
                X2 = CInt(Xo + (msize / 2))
                Y2 = CInt(Yo + (msize / 2))
                myg.DrawLine(mypen, Xo, Y1, Xo, Y2)
                myg.DrawLine(mypen, X1, Yo, X2, Yo)
            Case 2 '/
                X1 = CInt(Xo - (msize / 2))
                Y1 = CInt(Yo - (msize / 2))
                X2 = CInt(Xo + (msize / 2))
                Y2 = CInt(Yo + (msize / 2))
                If MyD1.UseBackColor = True Then
                    myg.FillRectangle(SBrush, X1, Y1, msize, msize)
                End If
                myg.DrawLine(mypen, X1, Y1, X2, Y2)
                myg.DrawLine(mypen, X1, Y2, X2, Y1)
            Case 3 'square
                X1 = CInt(Xo - (msize / 2))
                Y1 = CInt(Yo - (msize / 2))
                If MyD1.UseBackColor = True Then
                    myg.FillRectangle(SBrush, X1, Y1, msize, msize)
                End If
                myg.DrawRectangle(mypen, X1, Y1, msize, msize)
            Case 4
                X1 = CInt(Xo - (msize / 2))
                Y1 = CInt(Yo - (msize / 2))
                If MyD1.UseBackColor = True Then
                    myg.FillEllipse(SBrush, X1, Y1, msize, msize)
                End If
                myg.DrawEllipse(mypen, X1, Y1, msize, msize)
            Case 5
                Dim mypath As New GraphicsPath
                ' Triangle with its apex msize/2 above the point and its base msize/2 below.
                X1 = Xo
                Y1 = CInt(Yo - (msize / 2))
                X2 = CInt(Xo - (msize / 2))
                Y2 = CInt(Yo + (msize / 2))
                mypath.AddLine(X1, Y1, X2, Y2)
                Dim x3, y3 As Integer
                x3 = CInt(Xo + (msize / 2))
                y3 = CInt(Yo + (msize / 2))
                mypath.AddLine(X1, Y1, x3, y3)
                mypath.AddLine(X2, Y2, x3, y3)
                If MyD1.UseBackColor = True Then
                    myg.FillPath(SBrush, mypath)
                End If
                myg.DrawPath(mypen, mypath)
                mypath.Dispose()
            Case Else

        End Select
        mypen.Dispose()
        SBrush.Dispose()
    End Sub

    ''' <summary>
    ''' With no Try, a Nothing title throws here. An empty MyD array gives a legend with no rows and
    ''' a height of 10.
    ''' </summary>
    Public Sub PrintLegend(ByVal IsAuto As Boolean, ByVal Xo As Integer, ByVal Yo As Integer, ByVal MyWidth As Integer, ByVal MyHeight As Integer, ByVal MyG As GraphSetting, ByVal MyD() As DataSeriesSettings, ByRef ev As System.Drawing.Printing.PrintPageEventArgs)
        'NOTE this sub uses abosolute coordinates of the origin of the parent form
        'the form can be a form or the pic box on the main form
        'since the pic box origin now is determined based on the parent origin
        Dim gr As Graphics = ev.Graphics
        Dim i As Integer
        Dim X0 As Integer
        Dim Y0 As Integer
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim mypen As New Pen(Color.Black)
        Dim sx As Double = MyG.ScaleX
        Dim sy As Double = MyG.ScaleY
        Dim Fontlegend As New Font("Arial", 8, FontStyle.Regular)
        Dim SBrush As New SolidBrush(Color.Black)
        Dim SBrushwhite As New SolidBrush(Color.White)
        Dim nseries As Integer = MyD.GetUpperBound(0)
        If IsAuto = True Then
            'nếu autoScale thì lấy scale phù hợp với kích thước Picture
            If MyG.UseAutoScaleX = True Then
                sx = (MyWidth - 40) / System.Math.Abs(MyG.Xmax - MyG.Xmin)
                MyG.ScaleX = sx
            End If
            If MyG.UseAutoScaleY = True Then
                If MyG.ReverseY = True Then
                    sy = (MyHeight - 50) / System.Math.Abs(MyG.Ymax - MyG.Ymin)
                Else
                    sy = -(MyHeight - 50) / System.Math.Abs(MyG.Ymax - MyG.Ymin)
                End If
                MyG.ScaleY = sy
            End If
        Else
            sx = MyG.ScaleX
            sy = MyG.ScaleY
        End If
        'first determine the width of the legend
        Dim W As Integer = 0
        For i = 0 To nseries
            ' Width is 10 units per title character plus 48. For example, a 12 character title
            ' gives a width of 168.
            W = System.Math.Max(W, CInt(MyD(i).Title.Length * 10 + 48))
        Next
        ' Rows are 15 units apart plus a margin of 10. For example, 3 series give a height of 55.
        Dim H As Integer = (nseries + 1) * 15 + 10
        Dim X2 As Integer
        ' LegendLocate 0 is top right and 3 is bottom right. Any other value leaves X0 and Y0 at
        ' 0, so the legend is drawn at the page origin.
        Select Case MyG.LegendLocate
            Case 0 'top right
                X0 = Xo + MyWidth - W - 50
                If MyG.ReverseY = True Then
                    Y0 = Yo + 60
                Else
                    ' Without ReverseY, Yo is the bottom of the plot, so the top of the plot is Yo
                    ' - MyHeight.
                    Y0 = Yo - MyHeight + 50 + 10
                End If
            Case 3 'bottom right
                X0 = Xo + MyWidth - W - 50
                If MyG.ReverseY = True Then
                    Y0 = Yo + MyHeight - 60 - H
                Else
                    Y0 = Yo - H - 60
                End If
            Case Else

        End Select
        mypen.Width = 2
        gr.FillRectangle(SBrushwhite, X0, Y0, W, H)
        gr.DrawRectangle(mypen, X0, Y0, W, H)
        X1 = X0 + 5
        Y1 = Y0 + 5
        X2 = X0 + 25
        For i = 0 To nseries
            ' Each row has a 20 unit sample line with the series marker at both ends and the title
            ' 10 units to its right.
            mypen = MyD(i).MyPen
            gr.DrawLine(MyD(i).MyPen, X1, Y1 + 5, X2, Y1 + 5)
            PrintMark(IsAuto, X1, Y1 + 5, MyWidth, MyHeight, MyD(i), ev)
            PrintMark(IsAuto, X2, Y1 + 5, MyWidth, MyHeight, MyD(i), ev)
            gr.DrawString(MyD(i).Title, Fontlegend, SBrush, X2 + 10, Y1)
            Y1 += 15
        Next i
    End Sub

    ''' <summary>
    ''' The legend is placed at MyX0 and MyY0 as given. Xo, Yo and MyG do not affect where it goes.
    ''' </summary>
    Public Sub DrawLegendAtXYP(ByRef target As System.Drawing.Printing.PrintPageEventArgs, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyD() As DataSeriesSettings, ByRef MyX0 As Integer, ByVal MyY0 As Integer, ByVal MyWidth As Integer, ByVal MyHeight As Integer)
        'note that use sX0 and sY0 along with MyWidth, MyHeight to draw the frame on screen
        'use Xo and Yo to translate Ax and Ay to coordinates of the target object which can be the Form or PictureBox
        'sometimes the same
        Dim gr As Graphics = target.Graphics
        Dim i As Integer
        Dim Ax As Integer
        Dim Ay As Integer
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim mypen As New Pen(Color.Black)
        'define font used to write coordiantes
        Dim Fontlegend As New Font("Arial", 8, FontStyle.Regular)
        Dim SBrush As New SolidBrush(Color.Black)
        Dim SBrushwhite As New SolidBrush(Color.White)
        Dim nseries As Integer = MyD.GetUpperBound(0)

        'first determine the width of the legend
        Dim W As Integer = 0
        For i = 0 To nseries
            ' This uses a narrower estimate than PrintLegend: 6 units per character plus 30, with
            ' a minimum of 60. For example, a 5 character title gives 60.
            W = System.Math.Max(W, CInt(MyD(i).Title.Length * 6 + 30))
        Next
        W = System.Math.Max(W, 60)
        Dim H As Integer = (nseries + 1) * 15 + 10
        '1-12-2013
        'X0, Y0 here are absolute coordinates based on the PARENT form/picture box!
        Ax = MyX0
        Ay = MyY0
        mypen.Width = 2
        gr.FillRectangle(SBrushwhite, Ax, Ay, W, H)
        gr.DrawRectangle(mypen, Ax, Ay, W, H)
        X1 = Ax + 5
        Y1 = Ay + 5
        X2 = Ax + 25
        For i = 0 To nseries
            mypen = MyD(i).MyPen
            gr.DrawLine(MyD(i).MyPen, X1, Y1 + 5, X2, Y1 + 5)
            PrintMark(False, X1, Y1 + 5, MyWidth, MyHeight, MyD(i), target)
            PrintMark(False, X2, Y1 + 5, MyWidth, MyHeight, MyD(i), target)
            gr.DrawString(MyD(i).Title, Fontlegend, SBrush, X2 + 10, Y1)
            Y1 += 15
        Next i
    End Sub
    ''' <summary>
    ''' Draws the axis line, its title, tick labels and ticks only when ReverseX is False. A
    ''' reversed X axis gets nothing. The X positions are always linear.
    ''' </summary>
    Public Sub DrawXAxisP(ByRef target As System.Drawing.Printing.PrintPageEventArgs, ByVal Xo As Double, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyWidth As Integer, ByVal MyHeight As Integer)
        'draw the X coordinate of the frame
        'Xo: X origin of the parent form/pic box  - in terms of the target object - assume parent origin is at (0,0)
        'Yo: Y origin of the parent form/pic box
        Dim gr As Graphics = target.Graphics
        Dim mypen As Pen
        Dim SX As Double = MyG.ScaleX
        Dim SY As Double = MyG.ScaleY
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim Y2 As Integer
        'define font used to write number for marking on x axis
        Dim FontMark As New Font("Arial", 12, FontStyle.Bold)
        Dim SBrush As New SolidBrush(Color.Black)
        'get x scale based on width of the Picture Box
        If MyG.UseAutoScaleX = True Then
            SX = (MyWidth - 40) / System.Math.Abs(MyG.Xmax - MyG.Xmin)
            MyG.ScaleX = SX
        End If
        'get Y scale based on height of the picture box
        If MyG.UseAutoScaleY = True Then
            If MyG.ReverseY = True Then
                SY = (MyHeight - 50) / System.Math.Abs(MyG.Ymax - MyG.Ymin)
            Else
                SY = -(MyHeight - 50) / System.Math.Abs(MyG.Ymax - MyG.Ymin)
            End If
            MyG.ScaleY = SY
        End If
        mypen = MyG.XaxisPen
        'drawing the X axis
        If MyG.ReverseX = False Then
            X1 = CInt(Xo) 'Xmin =0 always on the X axis
            Y1 = CInt(Yo) 'Ymin relative from Yo  - target's Yorigin
            ' With auto scale the axis length is MyWidth - 40, the same width the series plot
            ' uses.
            X2 = CInt(X1 + System.Math.Abs(MyG.Xmax - MyG.Xmin) * SX) 'note that when Xmin=0, X1=Xo
            Y2 = CInt(Yo)
            gr.DrawLine(mypen, X1, Y1, X2, Y2)
            ' The title is roughly centred by moving it back 3 units per character, and it sits 40
            ' units above the axis line.
            gr.DrawString(MyG.Xtitle, FontMark, SBrush, (X1 + X2) / 2 - MyG.Xtitle.Length * 3, Y1 - 40)
            'draw the ticks and the marking
            FontMark.Dispose()
            FontMark = New Font("Arial", 10, FontStyle.Regular)
            X1 = CInt(Xo)
            Y2 = CInt(Yo + MyG.TickSizeX)
            ' Minor ticks are half the length of major ticks. Both kinds point down from the axis
            ' because page Y grows downward.
            Dim Y3 As Integer = CInt(Yo + MyG.TickSizeX / 2) 'for minor ticks
            ' MajorGridX must be positive. A step of zero never ends the loop. A label is written
            ' when either major ticks or the major grid is on.
            For X As Double = MyG.Xmin To MyG.Xmax Step MyG.MajorGridX
                X1 = CInt(Xo + ((X - MyG.Xmin) * SX))
                If MyG.UseMajorTickX = True Then gr.DrawLine(mypen, X1, Y1, X1, Y2)
                If MyG.UseMajorTickX = True Or MyG.UseMajorGridX = True Then
                    Dim xString As String
                    xString = Math.Round(X, 2)
                    gr.DrawString(xString, FontMark, SBrush, X1 - 5, Y1 - 20)
                End If
                If MyG.UseMinorTickX = True And X < MyG.Xmax Then
                    ' Minor ticks run from one minor step past the major tick to one minor step
                    ' before the next major tick, so they never fall on a major position. For
                    ' example, major 10 and minor 2 give minor ticks at 2, 4, 6 and 8. No minor
                    ' ticks are drawn past Xmax.
                    For XMinor As Double = X + MyG.MinorGridX To Math.Min(X + MyG.MajorGridX - MyG.MinorGridX, MyG.Xmax) Step MyG.MinorGridX
                        X1 = CInt(Xo + ((XMinor - MyG.Xmin) * SX))
                        gr.DrawLine(mypen, X1, Y1, X1, Y3)
                    Next
                End If
            Next X
        End If
        FontMark.Dispose()
        SBrush.Dispose()
    End Sub
#End Region
End Module
