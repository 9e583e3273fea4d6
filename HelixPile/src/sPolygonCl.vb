Imports System.Drawing.Drawing2D

''' <summary>
''' Class form of the structure MOD_ConcreteDetailSection.sPolygon: a polygon of section nodes.
''' Lists built by classPolygonSlice keep an unused node at vertex(0); the outline is vertex(1) on.
''' </summary>
Friend Class sPolygonCl
    Public vertex As New List(Of sNodeCl)
    Public area As Double
    Public centroid As New sNodeCl
    Public MyBackColor As Color = Color.LightGray
    Public ResultS As MOD_ConcreteDetailSection.SliceResults

    ''' <summary>Outline nodes: from index 1 when index 0 holds the unused node.</summary>
    Private ReadOnly Property FirstVertex As Integer
        Get
            Return If(vertex.Count > 3 AndAlso vertex(0).name = "0", 1, 0)
        End Get
    End Property

    ''' <summary>Shoelace area and centroid; sets area and centroid and returns the area.</summary>
    Public Function calcArea() As Double
        Dim A As Double, Sx As Double, Sy As Double
        Dim i0 As Integer = FirstVertex, n As Integer = vertex.Count
        For i As Integer = i0 To n - 1
            Dim p = vertex(i), q = vertex(If(i = n - 1, i0, i + 1))
            Dim c As Double = p.x * q.y - q.x * p.y
            A += c : Sx += (p.x + q.x) * c : Sy += (p.y + q.y) * c
        Next
        A /= 2
        If A <> 0 Then centroid = New sNodeCl With {.x = Sx / (6 * A), .y = Sy / (6 * A)}
        area = Math.Abs(A)
        Return area
    End Function

    ''' <summary>Second moment of area about the centroidal axis at angle theta (rad) from x.</summary>
    Public Function calcI(ByVal theta As Double) As Double
        Dim A As Double, Ixx As Double, Iyy As Double, Ixy As Double
        Dim i0 As Integer = FirstVertex, n As Integer = vertex.Count
        For i As Integer = i0 To n - 1
            Dim p = vertex(i), q = vertex(If(i = n - 1, i0, i + 1))
            Dim c As Double = p.x * q.y - q.x * p.y
            A += c / 2
            Ixx += (p.y ^ 2 + p.y * q.y + q.y ^ 2) * c / 12
            Iyy += (p.x ^ 2 + p.x * q.x + q.x ^ 2) * c / 12
            Ixy += (p.x * q.y + 2 * p.x * p.y + 2 * q.x * q.y + q.x * p.y) * c / 24
        Next
        If A = 0 Then Return 0
        calcArea()
        Dim s As Double = Math.Sign(A)
        Ixx = s * Ixx - area * centroid.y ^ 2 : Iyy = s * Iyy - area * centroid.x ^ 2 : Ixy = s * Ixy - area * centroid.x * centroid.y
        Return Ixx * Math.Cos(theta) ^ 2 + Iyy * Math.Sin(theta) ^ 2 - 2 * Ixy * Math.Sin(theta) * Math.Cos(theta)
    End Function

    ''' <summary>Rotates every node about the origin by ang (rad, anticlockwise).</summary>
    Public Sub rotate(ByVal ang As Double)
        Dim c As Double = Math.Cos(ang), s As Double = Math.Sin(ang)
        For Each p As sNodeCl In vertex
            Dim x As Double = p.x
            p.x = x * c - p.y * s : p.y = x * s + p.y * c
        Next
    End Sub

    Private Function ScreenPoints(ByVal fx As Func(Of Double, Single), ByVal fy As Func(Of Double, Single)) As PointF()
        Dim pts As New List(Of PointF)
        For i As Integer = FirstVertex To vertex.Count - 1
            pts.Add(New PointF(fx(vertex(i).x), fy(vertex(i).y)))
        Next
        Return pts.ToArray()
    End Function

    Private Sub DrawPoints(ByRef P As Pen, ByRef g As Graphics, ByVal pts() As PointF, ByRef GRPD As GraphicsPath)
        If pts.Length < 3 Then Return
        Using B As New SolidBrush(MyBackColor)
            g.FillPolygon(B, pts)
        End Using
        g.DrawPolygon(P, pts)
        If GRPD IsNot Nothing Then GRPD.AddPolygon(pts)
    End Sub

    ''' <summary>Draws the polygon, scaled by ConvDX and placed at (Xref, Yref) of the plan graph MyG, at scale SCL.</summary>
    Public Sub sDrawPolygonCustomScale(ByVal P As Pen, ByRef g As Graphics, ByVal Xo As Integer, ByVal Yo As Integer, ByVal SCL As Double,
                                       ByRef MyG As GraphSetting, ByRef GRPD As GraphicsPath, ByVal Xref As Double, ByVal Yref As Double, ByVal ConvDX As Double)
        Dim xmin As Double = MyG.Xmin, ymax As Double = MyG.Ymax
        DrawPoints(P, g, ScreenPoints(Function(x) CSng(Xo + (Xref + x * ConvDX - xmin) * SCL), Function(y) CSng(Yo - (Yref + y * ConvDX - ymax) * SCL)), GRPD)
    End Sub

    ''' <summary>Draws the polygon scaled by ConvDX·SCL with its origin at screen point (X1, Y1).</summary>
    Public Sub sDrawPolygonCustomScaleAtReferencePoint(ByVal P As Pen, ByRef g As Graphics, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal SCL As Double,
                                                       ByRef GRPD As GraphicsPath, ByVal ConvDX As Double)
        DrawPoints(P, g, ScreenPoints(Function(x) CSng(X1 + x * ConvDX * SCL), Function(y) CSng(Y1 - y * ConvDX * SCL)), GRPD)
    End Sub

    ''' <summary>Draws the polygon on a section view: screen = Xo + (x - Left)·SCL, Yo + (Top - y)·SCL.</summary>
    Public Sub DrawSection(ByVal P As Pen, ByRef g As Graphics, ByVal Xo As Integer, ByVal Yo As Integer, ByVal SCL As Double, ByVal Left As Double, ByVal Top As Double, ByRef GRPD As GraphicsPath)
        DrawPoints(P, g, ScreenPoints(Function(x) CSng(Xo + (x - Left) * SCL), Function(y) CSng(Yo + (Top - y) * SCL)), GRPD)
    End Sub
End Class
