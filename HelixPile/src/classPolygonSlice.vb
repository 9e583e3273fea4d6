Imports System.Drawing.Drawing2D

''' <summary>
''' Section outline (polygons(1)) with islands (polygons(2) on) cut into strips of width spacing
''' parallel to the direction Incline (rad). Each strip is one sPolygonCl of slicedPolygons with the
''' net area and centroid of the strip (islands removed); the fibre analysis works on these.
''' Lists start at index 1; index 0 holds an empty polygon / unused node.
''' </summary>
Friend Class classPolygonSlice
    Public polygons As New List(Of sPolygonCl)
    Public slicedPolygons As New List(Of sPolygonCl)
    Public Incline As Double
    Public spacing As Double
    Public klish As Double

    Public Sub New()
        polygons.Add(New sPolygonCl)
        slicedPolygons.Add(New sPolygonCl)
    End Sub

    Public Sub New(ByVal X() As Double, ByVal Y() As Double, ByVal Incline As Double, ByVal spacing As Double, ByVal OptReSlice As Boolean)
        Me.New()
        Me.Incline = Incline
        Me.spacing = spacing
        polygons.Add(MakePolygon(X, Y))
        If OptReSlice Then Slice()
    End Sub

    Private Shared Function MakePolygon(ByVal X() As Double, ByVal Y() As Double) As sPolygonCl
        Dim P As New sPolygonCl
        P.vertex.Add(New sNodeCl With {.name = "0"})
        For i As Integer = 0 To Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
            P.vertex.Add(New sNodeCl With {.name = CStr(i + 1), .x = X(i), .y = Y(i)})
        Next
        P.calcArea()
        Return P
    End Function

    ''' <summary>Adds a hole; its area is taken off the strips that cross it.</summary>
    Public Sub addIsland(ByVal X() As Double, ByVal Y() As Double, ByVal OptReSlice As Boolean)
        polygons.Add(MakePolygon(X, Y))
        If OptReSlice Then Slice()
    End Sub

    ''' <summary>Node with the largest x and the largest y of the list (upper right bound).</summary>
    Public Function armax(ByVal V As List(Of sNodeCl)) As sNodeCl
        Dim R As New sNodeCl With {.x = Double.MinValue, .y = Double.MinValue}
        For i As Integer = If(V.Count > 1, 1, 0) To V.Count - 1
            R.x = Math.Max(R.x, V(i).x) : R.y = Math.Max(R.y, V(i).y)
        Next
        Return R
    End Function

    ''' <summary>Node with the smallest x and the smallest y of the list (lower left bound).</summary>
    Public Function armin(ByVal V As List(Of sNodeCl)) As sNodeCl
        Dim R As New sNodeCl With {.x = Double.MaxValue, .y = Double.MaxValue}
        For i As Integer = If(V.Count > 1, 1, 0) To V.Count - 1
            R.x = Math.Min(R.x, V(i).x) : R.y = Math.Min(R.y, V(i).y)
        Next
        Return R
    End Function

    ''' <summary>Distance of a point across the strips (normal to the Incline direction).</summary>
    Private Function Across(ByVal x As Double, ByVal y As Double) As Double
        Return -x * Math.Sin(Incline) + y * Math.Cos(Incline)
    End Function

    ''' <summary>Sutherland-Hodgman clip of the outline to the band v0 ≤ v ≤ v1.</summary>
    Private Function ClipBand(ByVal P As sPolygonCl, ByVal v0 As Double, ByVal v1 As Double) As sPolygonCl
        Dim pts As New List(Of sNodeCl)
        For i As Integer = 1 To P.vertex.Count - 1
            pts.Add(P.vertex(i))
        Next
        For side As Integer = 0 To 1
            Dim lim As Double = If(side = 0, v0, v1), sg As Double = If(side = 0, 1.0, -1.0)
            Dim outp As New List(Of sNodeCl)
            For i As Integer = 0 To pts.Count - 1
                Dim a = pts(i), b = pts((i + 1) Mod pts.Count)
                Dim da As Double = sg * (Across(a.x, a.y) - lim), db As Double = sg * (Across(b.x, b.y) - lim)
                If da >= 0 Then outp.Add(a)
                If (da >= 0) <> (db >= 0) Then
                    Dim t As Double = da / (da - db)
                    outp.Add(New sNodeCl With {.x = a.x + t * (b.x - a.x), .y = a.y + t * (b.y - a.y)})
                End If
            Next
            pts = outp
            If pts.Count = 0 Then Exit For
        Next
        Dim R As New sPolygonCl
        R.vertex.Add(New sNodeCl With {.name = "0"})
        R.vertex.AddRange(pts)
        If pts.Count >= 3 Then R.calcArea()
        Return R
    End Function

    ''' <summary>Cuts the section into strips; spacing ≤ 0 gives 100 strips over the depth.</summary>
    Public Sub Slice()
        slicedPolygons = New List(Of sPolygonCl) From {New sPolygonCl}
        If polygons.Count < 2 OrElse polygons(1).vertex.Count < 4 Then Return
        Dim vmin As Double = Double.MaxValue, vmax As Double = Double.MinValue
        For i As Integer = 1 To polygons(1).vertex.Count - 1
            Dim v As Double = Across(polygons(1).vertex(i).x, polygons(1).vertex(i).y)
            vmin = Math.Min(vmin, v) : vmax = Math.Max(vmax, v)
        Next
        Dim ds As Double = If(spacing > 0, spacing, (vmax - vmin) / 100)
        If ds <= 0 Then Return
        Dim v0 As Double = vmin
        While v0 < vmax - ds * 0.000001
            Dim v1 As Double = Math.Min(v0 + ds, vmax)
            Dim S As sPolygonCl = ClipBand(polygons(1), v0, v1)
            Dim A As Double = S.area, Mx As Double = S.area * S.centroid.x, My As Double = S.area * S.centroid.y
            For k As Integer = 2 To polygons.Count - 1
                Dim H As sPolygonCl = ClipBand(polygons(k), v0, v1)
                A -= H.area : Mx -= H.area * H.centroid.x : My -= H.area * H.centroid.y
            Next
            If A > 0 AndAlso S.area > 0 Then
                S.area = A
                S.centroid = New sNodeCl With {.x = Mx / A, .y = My / A}
                slicedPolygons.Add(S)
            End If
            v0 = v1
        End While
    End Sub

    ''' <summary>
    ''' Draws outline (filled with FillColor), holes and, with OptDrawSlices, the strips on a section
    ''' view (screen = Xo + (x - MyG.Left)·SCL, Yo + (MyG.Top - y)·SCL); the outline goes into GRPD.
    ''' </summary>
    Public Sub drawMe(ByRef g As Graphics, ByVal OptDrawSlices As Boolean, ByVal Xo As Integer, ByVal Yo As Integer, ByVal SCL As Double,
                      ByRef MyG As MODprojectInfo.ProjectInformation, ByRef GRPD As GraphicsPath, Optional ByVal FillColor As Color = Nothing)
        If FillColor = Nothing Then FillColor = Color.LightGray
        For k As Integer = 1 To polygons.Count - 1
            polygons(k).MyBackColor = If(k = 1, FillColor, Color.White)
            polygons(k).DrawSection(Pens.Black, g, Xo, Yo, SCL, MyG.Left, MyG.Top, If(k = 1, GRPD, Nothing))
        Next
        If OptDrawSlices Then
            For k As Integer = 1 To slicedPolygons.Count - 1
                slicedPolygons(k).MyBackColor = Color.Transparent
                slicedPolygons(k).DrawSection(Pens.Gray, g, Xo, Yo, SCL, MyG.Left, MyG.Top, Nothing)
            Next
        End If
    End Sub
End Class
