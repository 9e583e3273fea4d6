''' <summary>Straight line a·x + b·y + c = 0 (a² + b² = 1) through two points, with offsets, projections and intersections.</summary>
Public Class lineFirstdegree
    Public a As Double, b As Double, c As Double

    Public Sub New(ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double)
        Dim L As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        If L = 0 Then L = 1
        a = -(y2 - y1) / L : b = (x2 - x1) / L
        c = -(a * x1 + b * y1)
    End Sub

    Private Sub New(ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal dummy As Boolean)
        Me.a = a : Me.b = b : Me.c = c
    End Sub

    ''' <summary>
    ''' The two edges of a band of the given thickness whose centre line lies offset from this line
    ''' along its left normal (a, b): lin1 at offset − thickness/2, lin2 at offset + thickness/2.
    ''' </summary>
    Public Sub getParallelLines(ByVal thickness As Double, ByRef lin1 As lineFirstdegree, ByRef lin2 As lineFirstdegree, Optional ByVal offset As Double = 0)
        lin1 = New lineFirstdegree(a, b, c - (offset - thickness / 2), True)
        lin2 = New lineFirstdegree(a, b, c - (offset + thickness / 2), True)
    End Sub

    ''' <summary>Foot (xo, yo) of the perpendicular from (x, y) onto the line.</summary>
    Public Sub pointInLineVertical(ByVal x As Double, ByVal y As Double, ByRef xo As Double, ByRef yo As Double)
        Dim d As Double = a * x + b * y + c
        xo = x - d * a : yo = y - d * b
    End Sub

    ''' <summary>Intersection with another line; (x, y) is left unchanged for parallel lines.</summary>
    Public Sub getIntersection(ByVal other As lineFirstdegree, ByRef x As Double, ByRef y As Double)
        Dim det As Double = a * other.b - other.a * b
        If Math.Abs(det) < 0.000000000001 Then Return
        x = (b * other.c - other.b * c) / det
        y = (other.a * c - a * other.c) / det
    End Sub
End Class
