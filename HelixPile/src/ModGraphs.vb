' Helpers that copy point lists and arrays, save and restore series display settings as text, and
' turn graph ranges into pixel scales for GDI+ drawing. SetDrawingScales or SetDrawingScaleActual
' fills ScaleX and ScaleY on a GraphSetting. Both DrawDataSeries overloads read those scales back
' to map data values to device coordinates. The settings text is one field per line, so
' DataSerriesSettingsToString and DataSerriesSettingsFromString must keep the same field order. A
' DataSeriesSettings restored from text also carries the pen, colours, mark and label flags that
' DrawDataSeries uses.
Imports System.Drawing.Drawing2D
Imports MathNet.Numerics.Integration
Imports MathNet.Numerics
Imports TopoMarkMapProjections.NationalGrids
Imports OpenTK.Graphics.OpenGL

Partial Module MODgraphs

#Region "DLG"

    '***************************************************************************
    '****************************** DLG ****************************************
    '***************************************************************************

    Public Sub DpointListCopyToArray(ByRef L As List(Of Dpoint), ByRef A() As Dpoint)
        Dim i As Integer
        Dim n As Integer
        ' A Nothing list gives a Nothing array. An empty list falls through with n = -1, so ReDim
        ' A(-1) leaves A as a zero-length array rather than Nothing.
        If (L Is Nothing) Then A = Nothing : Exit Sub
        If L.Count = 0 Then A = Nothing
        n = L.Count - 1
        ReDim A(n)
        For i = 0 To n
            ' Each element is a fresh Dpoint holding only X and Y, so the array shares no point
            ' objects with the list.
            A(i) = New Dpoint With {.X = L.Item(i).X, .Y = L.Item(i).Y}
        Next i
    End Sub

    ''' <summary>
    ''' Returns a new list of new Dpoint objects with the same X and Y values, keeping the order; a
    ''' Nothing input returns Nothing, and an empty input returns an empty list.
    ''' </summary>
    Public Function DpointListCopy(ByRef L As List(Of Dpoint)) As List(Of Dpoint)
        Dim i As Integer
        Dim P As New List(Of Dpoint)
        If (L Is Nothing) Then Return Nothing
        For i = 0 To L.Count - 1
            P.Add(New Dpoint With {.X = L(i).X, .Y = L(i).Y})
        Next i
        Return P
    End Function

    ''' <summary>
    ''' Appends copies of the array's points to the list passed in, so any points already in L stay
    ''' in front of them. A Nothing array sets L to Nothing, and a zero-length array replaces L with
    ''' a new empty list.
    ''' </summary>
    Public Sub DpointArrayCopyToList(ByRef A() As Dpoint, ByRef L As List(Of Dpoint))
        Dim i As Integer
        If (A Is Nothing) Then L = Nothing : Exit Sub
        If A.GetUpperBound(0) < 0 Then L = New List(Of Dpoint) : Exit Sub
        For i = 0 To A.GetUpperBound(0)
            ' Only X and Y are copied into each new Dpoint.
            L.Add(New Dpoint With {.X = A(i).X, .Y = A(i).Y})
        Next
    End Sub

#End Region

#Region "Zedgraph / wight zedgraph data series auxiliary"

    ''' <summary>
    ''' Writes the data series settings to text, one value per line
    ''' </summary>
    Public Function DataSerriesSettingsToString(ByRef D As DataSeriesSettings) As Object
        Dim S As String
        ' An empty title is replaced by a single space, on the caller's settings object too, so
        ' every title line written has at least one character.
        If D.Title = "" Then D.Title = " "
        If D.ShortTitle = "" Then D.ShortTitle = " "
        ' S starts as Nothing, which VB concatenation treats as an empty string. Each field is
        ' followed by vbCrLf, giving 17 lines in a fixed order that DataSerriesSettingsFromString
        ' reads back one by one.
        S = S & D.Title & vbCrLf
        S = S & D.ShortTitle & vbCrLf
        ' Booleans are written through VB string conversion as True or False, which CBool can read
        ' back.
        S = S & D.AutoLine & vbCrLf
        S = S & D.UseLine & vbCrLf
        ' Colours are stored as signed ARGB integers, so alpha is kept; only the pen's colour and
        ' width are saved, not its other properties.
        S = S & D.MyPen.Color.ToArgb() & vbCrLf
        S = S & D.MyPen.Width & vbCrLf
        S = S & D.MarkStyle & vbCrLf
        S = S & D.MarkSize & vbCrLf
        S = S & D.ForeColor.ToArgb() & vbCrLf
        S = S & D.BackColor.ToArgb() & vbCrLf
        S = S & D.nData & vbCrLf
        S = S & D.ShowXvalues & vbCrLf
        S = S & D.ShowYvalues & vbCrLf
        S = S & D.FillSeries & vbCrLf
        S = S & D.CustomType & vbCrLf
        S = S & D.ShowArrows & vbCrLf
        S = S & D.ArrowsPointOut & vbCrLf
        Return S
    End Function

    ''' <summary>
    ''' Reads the data series settings from text, starting at position n
    ''' </summary>
    Public Function DataSerriesSettingsFromString(ByRef e As String, ByRef D As DataSeriesSettings, ByRef C As String, ByRef n As Integer) As Object
        Dim MarkText As String
        Dim ArgbColor As Integer
        ' Every field is taken up to the next carriage return with the same position variable n,
        ' in exactly the order the writer produced them. A missing or non-numeric field makes the
        ' CInt, CSng or CBool conversion throw.
        D.Title = ModMain.GetTextToCharNew(e, n, ControlChars.Cr)
        D.ShortTitle = ModMain.GetTextToCharNew(e, n, ControlChars.Cr)
        D.AutoLine = CBool(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        D.UseLine = CBool(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        ArgbColor = CInt(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        ' A new Pen is built from the stored ARGB colour, and its width is set from the next line.
        D.MyPen = New Pen(Color.FromArgb(ArgbColor))
        D.MyPen.Width = CSng(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        MarkText = ModMain.GetTextToCharNew(e, n, ControlChars.Cr)
        D.MarkStyle = CInt(MarkText)
        D.MarkSize = CInt(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        ArgbColor = CInt(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        D.ForeColor = Color.FromArgb(ArgbColor)
        ArgbColor = CInt(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        D.BackColor = Color.FromArgb(ArgbColor)
        D.nData = CInt(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        D.ShowXvalues = CBool(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        D.ShowYvalues = CBool(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        D.FillSeries = CBool(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        ' The fill brush is not stored in the text; it is rebuilt here as a solid brush of the
        ' restored BackColor.
        D.MyFillBrush = New SolidBrush(D.BackColor)
        D.CustomType = CInt(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        D.ShowArrows = CBool(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
        D.ArrowsPointOut = CBool(ModMain.GetTextToCharNew(e, n, ControlChars.Cr))
    End Function

    ''' <summary>
    ''' Sets the drawing scales of the graph for the given drawing room
    ''' </summary>
    Public Sub SetDrawingScales(ByRef MyG As GraphSetting, ByRef MyWidth As Integer, ByRef MyHeight As Integer, Optional ByRef XspL As Integer = 0, Optional ByRef Ysp As Integer = 0)
        Dim LogoX0 As Double
        ' LogoX0 stays 0 unless Xmin is at least 10, so a log X axis with a smaller Xmin is
        ' measured from log10 = 0. With Xmin 100 it is 2.
        If MyG.Xmin >= 10 Then LogoX0 = Math.Log(MyG.Xmin, 10)
        If MyG.UseAutoScale = True Then
            Try
                ' Auto scale is pixels available divided by the data range. For example, width
                ' 500, XspL 100, Xmin 0 and Xmax 40 give 400 / 40 = 10 pixels per unit. The
                ' following UseAutoScaleX and UseAutoScaleY blocks can overwrite these values.
                MyG.ScaleX = (MyWidth - XspL) / Math.Abs(MyG.Xmax - MyG.Xmin)
                MyG.ScaleY = (MyHeight - Ysp) / Math.Abs(MyG.Ymax - MyG.Ymin)
            Catch ex As Exception
            End Try
        End If
        If MyG.UseAutoScaleX = True Then
            MyG.ScaleX = (MyWidth - XspL) / Math.Abs(MyG.Xmax - MyG.Xmin)
            ' On a log axis the scale is pixels per decade. For example, Xmin 100, Xmax 10000 and
            ' 400 free pixels give 400 / (4 - 2) = 200.
            If MyG.LogScaleX = True Then MyG.ScaleX = (MyWidth - XspL) / (Math.Log(MyG.Xmax, 10) - LogoX0)
        End If
        If MyG.UseAutoScaleY = True Then
            If MyG.ReverseY = True Then
                ' Screen Y grows downward, so the Y scale is negative unless the axis is reversed.
                ' With ReverseY, larger data values therefore appear lower on the screen.
                MyG.ScaleY = (MyHeight - Ysp) / Math.Abs(MyG.Ymax - MyG.Ymin)
            Else
                MyG.ScaleY = -(MyHeight - Ysp) / Math.Abs(MyG.Ymax - MyG.Ymin)
            End If
        End If
        ' Equal scales make one data unit the same length on both axes. The smaller magnitude is
        ' used for both, and each scale keeps its own sign.
        If MyG.LogScaleX = False AndAlso MyG.SameScales = True Then
            If Math.Abs(MyG.ScaleX) > Math.Abs(MyG.ScaleY) Then
                ' For example, ScaleX 10 and ScaleY -4 give ScaleX = 10 / 10 * 4 = 4, while ScaleY
                ' stays -4.
                MyG.ScaleX = MyG.ScaleX / Math.Abs(MyG.ScaleX) * Math.Abs(MyG.ScaleY)
            Else
                MyG.ScaleY = MyG.ScaleY / Math.Abs(MyG.ScaleY) * Math.Abs(MyG.ScaleX)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the drawing scales of the graph to a real scale of the device
    ''' </summary>
    Public Sub SetDrawingScaleActual(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef ScaleTo As Double)
        ' DPI times 12 is the number of device pixels spanning twelve inches. With DpiX 96 this is
        ' 1152.
        Dim PixX As Integer = CInt(g.DpiX * 12)
        Dim PixY As Integer = CInt(g.DpiY * 12)
        ' ScaleTo divides that length, so 1152 pixels and ScaleTo 100 give 11.52 pixels per data
        ' unit.
        Dim Sx As Double = PixX / ScaleTo
        Dim Sy As Double = PixY / ScaleTo
        ' For UnitSystem values above 1 both scales are divided by ft_m.
        If MyI.UnitSystem > 1 Then
            Sx = Sx / ft_m
            Sy = Sy / ft_m
        End If
        MyG.ScaleX = Sx
        ' As in SetDrawingScales, Y is negative for the normal upward axis and positive when
        ' ReverseY is set.
        If MyG.ReverseY = False Then MyG.ScaleY = -Sy Else MyG.ScaleY = Sy
    End Sub

    ''' <summary>
    ''' Draws line,following its selection and data
    ''' </summary>
    ''' <param name="g">Graphics tool that renders the drawing</param>
    ''' <param name="Xo">Initial point - Offset in X directions</param>
    ''' <param name="Yo">Initial point - Offset in Y direction</param>
    ''' <param name="MyD">Data Series settings</param>
    ''' <param name="MyG">Graph settings</param>
    ''' <param name="Xval">Array with values in X direction</param>
    ''' <param name="Yval">Array with values in Y direction</param>
    ''' <param name="nData1">Number of Data to draw (if negative then all)</param>
    Public Sub DrawDataSeries(ByRef g As Graphics,
                              Xo As Double, Yo As Double,
                              ByRef MyD As DataSeriesSettings,
                              ByRef MyG As GraphSetting,
                              ByRef Xval() As Double,
                              ByRef Yval() As Double,
                              nData1 As Integer,
                              ByRef MyFont As Font)
        Dim i, Xi, Yi, Xa, Ya As Integer
        Dim MyPen As Pen
        Dim Sx As Double = MyG.ScaleX
        Dim Sy As Double = MyG.ScaleY
        Dim Si, Ri As Integer
        Dim Mi, Mj As Double
        Dim t As String
        Dim ArialBrushMy As Brush = Brushes.Black
        Dim LogoX0 As Double
        Dim nData As Integer = nData1
        ' nData is used as the last index drawn, not as a count. A negative value takes the upper
        ' bound of Xval, so every point is drawn. Both arrays must hold at least nData + 1 values.
        If nData < 0 Then nData = Xval.GetUpperBound(0)
        ' LogoX0 is computed the same way as in SetDrawingScales, so log positions agree with the
        ' log scale set there.
        If MyG.Xmin >= 10 Then LogoX0 = Math.Log(MyG.Xmin, 10)
        ' Any exception raised while drawing, such as an index past the end of the arrays, is
        ' caught at the end of this Sub and stops the drawing without notice.
        Try 'Limit the room of drawing

            ' A reversed axis measures from its maximum with sign -1, so the maximum lands at the
            ' offset and the values run the other way.
            If MyG.ReverseX = False Then Si = 1 : Mj = MyG.Xmin : Else : Si = -1 : Mj = MyG.Xmax
            If MyG.ReverseY = False Then Ri = 1 : Mi = MyG.Ymin : Else : Ri = -1 : Mi = MyG.Ymax

            MyPen = MyD.MyPen
            ' Screen X = Xo + (x - Mj) * Si * Sx. For example, Xo 50, Xmin 0, Sx 10 and x 3 give
            ' 50 + 3 * 10 = 80.
            Xi = CInt(Xo + (Xval(0) - Mj) * Si * Sx)
            ' On a log axis the first point uses log10(x) - LogoX0 instead, so x must be positive
            ' to give a finite position.
            If MyG.LogScaleX = True Then Xi = CInt(Xo + (Math.Log(Xval(0), 10) - LogoX0) * Si * Sx)
            ' With Ymin 0, Sy -4 and y 5, the point lands at Yo - 20, which is above the offset.
            Yi = CInt(Yo + (Yval(0) - Mi) * Ri * Sy)
            If MyG.LogScaleX = False Then
                'Case of line Drawing
                If MyD.MarkStyle = 0 Then
                    ' Each segment runs from the previous screen point to the next, and the end
                    ' point is carried forward. A single point (nData 0) draws no line.
                    For i = 1 To nData
                        Xa = CInt(Xo + (Xval(i) - Mj) * Si * Sx)
                        Ya = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                        g.DrawLine(MyPen, Xi, Yi, Xa, Ya)
                        Xi = Xa : Yi = Ya
                    Next i
                End If
                'Case of line Drawing+ Mark
                If MyD.MarkStyle > 0 Then
                    ' Marks are drawn at every vertex, including the first, over the line segment
                    ' that ends there. A negative MarkStyle matches neither branch, so neither
                    ' line nor marks are drawn, but labels still can be.
                    DrawMark(g, Xi, Yi, MyD)
                    For i = 1 To nData
                        Xa = CInt(Xo + (Xval(i) - Mj) * Si * Sx)
                        Ya = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                        g.DrawLine(MyPen, Xi, Yi, Xa, Ya)
                        DrawMark(g, Xa, Ya, MyD)
                        Xi = Xa : Yi = Ya
                    Next i
                End If

                ' Value labels are rounded to two decimals and placed 20 pixels left of and 15
                ' pixels above each point. When neither Show flag is set, no labels are drawn.
                If MyD.ShowXvalues = True And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        Xi = CInt(Xo + (Xval(i) - Mj) * Si * Sx)
                        Yi = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                        ' The pair label reads (x,y) and shows the raw data values, not the screen
                        ' coordinates.
                        t = "(" & Math.Round(Xval(i), 2) & "," & Math.Round(Yval(i), 2) & ")"
                        g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                    Next i
                Else
                    If MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                        For i = 0 To nData
                            Xi = CInt(Xo + (Xval(i) - Mj) * Si * Sx)
                            Yi = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                            t = Math.Round(Yval(i), 2)
                            g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                        Next i
                    End If
                    If MyD.ShowXvalues = True And MyD.ShowYvalues = False Then
                        For i = 0 To nData
                            Xi = CInt(Xo + (Xval(i) - Mj) * Si * Sx)
                            Yi = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                            t = Math.Round(Xval(i), 2).ToString
                            g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                        Next i
                    End If
                End If
                Exit Sub

            Else
                'Case of line Drawing
                If MyD.MarkStyle = 0 Then
                    For i = 1 To nData
                        ' The log branch repeats the linear drawing, with only X passed through
                        ' log10 before scaling; Y stays linear.
                        Xa = CInt(Xo + (Math.Log(Xval(i), 10) - LogoX0) * Si * Sx)
                        Ya = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                        g.DrawLine(MyPen, Xi, Yi, Xa, Ya)
                        Xi = Xa : Yi = Ya
                    Next i
                End If
                'Case of line Drawing+ Mark
                If MyD.MarkStyle > 0 Then
                    DrawMark(g, Xi, Yi, MyD)
                    For i = 1 To nData
                        Xa = CInt(Xo + (Math.Log(Xval(i), 10) - LogoX0) * Si * Sx)
                        Ya = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                        g.DrawLine(MyPen, Xi, Yi, Xa, Ya)
                        DrawMark(g, Xa, Ya, MyD)
                        Xi = Xa : Yi = Ya
                    Next i
                End If

                If MyD.ShowXvalues = True And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        ' Labels on a log axis are placed at the logarithmic position but show the
                        ' original x value.
                        Xi = CInt(Xo + (Math.Log(Xval(i), 10) - LogoX0) * Si * Sx)
                        Yi = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                        t = "(" & Math.Round(Xval(i), 2) & "," & Math.Round(Yval(i), 2) & ")"
                        g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                    Next i
                Else
                    If MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                        For i = 0 To nData
                            Xi = CInt(Xo + (Math.Log(Xval(i), 10) - LogoX0) * Si * Sx)
                            Yi = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                            t = Math.Round(Yval(i), 2)
                            g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                        Next i
                    End If
                    If MyD.ShowXvalues = True And MyD.ShowYvalues = False Then
                        For i = 0 To nData
                            Xi = CInt(Xo + (Math.Log(Xval(i), 10) - LogoX0) * Si * Sx)
                            Yi = CInt(Yo + (Yval(i) - Mi) * Ri * Sy)
                            t = Math.Round(Xval(i), 2).ToString()
                            g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                        Next i
                    End If
                End If
                Exit Sub
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Draws line,following its selection and data
    ''' </summary>
    ''' <param name="g">Graphics tool that renders the drawing</param>
    ''' <param name="Xo">Initial point - Offset in X directions</param>
    ''' <param name="Yo">Initial point - Offset in Y direction</param>
    ''' <param name="MyD">Data Series settings</param>
    ''' <param name="MyG">Graph settings</param>
    ''' <param name="PT">Array with Points for the session</param>
    ''' <param name="nData1">Number of Data to draw (if negative then all)</param>
    Public Sub DrawDataSeries(ByRef g As Graphics,
                              Xo As Double, Yo As Double,
                              ByRef MyD As DataSeriesSettings,
                              ByRef MyG As GraphSetting,
                              ByRef PT() As Dpoint,
                              nData1 As Integer,
                              ByRef MyFont As Font)
        Dim i, Xi, Yi, Xa, Ya As Integer
        Dim MyPen As Pen
        Dim Sx As Double = MyG.ScaleX
        Dim Sy As Double = MyG.ScaleY
        Dim Si, Ri As Integer
        Dim Mi, Mj As Double
        Dim t As String
        Dim ArialBrushMy As Brush = Brushes.Black
        Dim LogoX0 As Double
        Dim nData As Integer = nData1
        ' This overload works like the array pair version but reads X and Y from one Dpoint array.
        ' A negative nData draws up to its upper bound, and any exception again ends the drawing
        ' silently.
        If nData < 0 Then nData = PT.GetUpperBound(0)
        If MyG.Xmin >= 10 Then LogoX0 = Math.Log(MyG.Xmin, 10)
        Try 'Limit the room of drawing

            If MyG.ReverseX = False Then Si = 1 : Mj = MyG.Xmin : Else : Si = -1 : Mj = MyG.Xmax
            If MyG.ReverseY = False Then Ri = 1 : Mi = MyG.Ymin : Else : Ri = -1 : Mi = MyG.Ymax

            MyPen = MyD.MyPen
            ' Screen X and Y use the same mapping as the Xval and Yval overload: offset plus
            ' distance from Mj or Mi, times the direction sign and the scale.
            Xi = CInt(Xo + (PT(0).X - Mj) * Si * Sx)
            If MyG.LogScaleX = True Then Xi = CInt(Xo + (Math.Log(PT(0).X, 10) - LogoX0) * Si * Sx)
            Yi = CInt(Yo + (PT(0).Y - Mi) * Ri * Sy)
            If MyG.LogScaleX = False Then
                'Case of line Drawing
                If MyD.MarkStyle = 0 Then
                    For i = 1 To nData
                        Xa = CInt(Xo + (PT(i).X - Mj) * Si * Sx)
                        Ya = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                        g.DrawLine(MyPen, Xi, Yi, Xa, Ya)
                        Xi = Xa : Yi = Ya
                    Next i
                End If
                'Case of line Drawing+ Mark
                If MyD.MarkStyle > 0 Then
                    ' With MarkStyle above 0 the first mark is drawn before the loop, so every
                    ' point, including point 0, gets a mark.
                    DrawMark(g, Xi, Yi, MyD)
                    For i = 1 To nData
                        Xa = CInt(Xo + (PT(i).X - Mj) * Si * Sx)
                        Ya = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                        g.DrawLine(MyPen, Xi, Yi, Xa, Ya)
                        DrawMark(g, Xa, Ya, MyD)
                        Xi = Xa : Yi = Ya
                    Next i
                End If

                ' Label placement and two-decimal rounding match the other overload: 20 pixels
                ' left and 15 pixels above each point.
                If MyD.ShowXvalues = True And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        Xi = CInt(Xo + (PT(i).X - Mj) * Si * Sx)
                        Yi = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                        t = "(" & Math.Round(PT(i).X, 2) & "," & Math.Round(PT(i).Y, 2) & ")"
                        g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                    Next i
                Else
                    If MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                        For i = 0 To nData
                            Xi = CInt(Xo + (PT(i).X - Mj) * Si * Sx)
                            Yi = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                            t = Math.Round(PT(i).Y, 2)
                            g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                        Next i
                    End If
                    If MyD.ShowXvalues = True And MyD.ShowYvalues = False Then
                        For i = 0 To nData
                            Xi = CInt(Xo + (PT(i).X - Mj) * Si * Sx)
                            Yi = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                            t = Math.Round(PT(i).X, 2).ToString()
                            g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                        Next i
                    End If
                End If
                Exit Sub

            Else
                'Case of line Drawing
                If MyD.MarkStyle = 0 Then
                    For i = 1 To nData
                        ' Log X positions use log10(PT(i).X) - LogoX0, so each PT(i).X must be
                        ' positive for a finite coordinate.
                        Xa = CInt(Xo + (Math.Log(PT(i).X, 10) - LogoX0) * Si * Sx)
                        Ya = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                        g.DrawLine(MyPen, Xi, Yi, Xa, Ya)
                        Xi = Xa : Yi = Ya
                    Next i
                End If
                'Case of line Drawing+ Mark
                If MyD.MarkStyle > 0 Then
                    DrawMark(g, Xi, Yi, MyD)
                    For i = 1 To nData
                        Xa = CInt(Xo + (Math.Log(PT(i).X, 10) - LogoX0) * Si * Sx)
                        Ya = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                        g.DrawLine(MyPen, Xi, Yi, Xa, Ya)
                        DrawMark(g, Xa, Ya, MyD)
                        Xi = Xa : Yi = Ya
                    Next i
                End If

                ' In the log branch labels still print the unscaled X and Y values of each point.
                If MyD.ShowXvalues = True And MyD.ShowYvalues = True Then
                    For i = 0 To nData
                        Xi = CInt(Xo + (Math.Log(PT(i).X, 10) - LogoX0) * Si * Sx)
                        Yi = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                        t = "(" & Math.Round(PT(i).X, 2) & "," & Math.Round(PT(i).Y, 2) & ")"
                        g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                    Next i
                Else
                    If MyD.ShowXvalues = False And MyD.ShowYvalues = True Then
                        For i = 0 To nData
                            Xi = CInt(Xo + (Math.Log(PT(i).X, 10) - LogoX0) * Si * Sx)
                            Yi = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                            t = Math.Round(PT(i).Y, 2)
                            g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                        Next i
                    End If
                    If MyD.ShowXvalues = True And MyD.ShowYvalues = False Then
                        For i = 0 To nData
                            ' Only the X label is printed here, at the point's logarithmic screen
                            ' position.
                            Xi = CInt(Xo + (Math.Log(PT(i).X, 10) - LogoX0) * Si * Sx)
                            Yi = CInt(Yo + (PT(i).Y - Mi) * Ri * Sy)
                            t = Math.Round(PT(i).X, 2).ToString()
                            g.DrawString(t, MyFont, ArialBrushMy, Xi - 20, Yi - 15)
                        Next i
                    End If
                End If
                Exit Sub
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region


End Module
