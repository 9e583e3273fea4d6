' Builds a closed polygon from parallel x and y coordinate arrays. It then either tests a point
' against that polygon or cuts it with the line through two points and keeps one piece. WhichSide
' gives the side test that chooses which cut piece is kept.
Namespace CalnotoCad
Module extMath
    Public Function calcCroppedPolygon(ByRef xp() As Double, ByRef yp() As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As List(Of Double())
        Dim poly As New sPolylineType
        ' Coordinates are paired only up to the shorter array, so a surplus x or y value is
        ' ignored.
        For i = 0 To Math.Min(xp.Length - 1, yp.Length - 1)
            poly.addVertex(New sVertexType(xp(i), yp(i)))
        Next
        poly.closed = True
        Dim line As New slineType
        line.setFromPoints(New sVertexType(x1, y1), New sVertexType(x2, y2))
        Dim parts As New List(Of sPolylineType)
        parts = poly.splitByLine(line)
        For Each part As sPolylineType In parts
            ' Each piece is classified by where the average of its vertices falls; the first piece
            ' whose average is on the -1 side is returned and later pieces are not checked.
            Dim pAVGV As sVertexType = part.calcVertexAverage
            If WhichSide(pAVGV.x, pAVGV.y, x1, y1, x2, y2) = -1 Then
                ' side to keep
                Dim xp2(part.vertex.Count - 1) As Double
                Dim yp2(part.vertex.Count - 1) As Double
                For i = 0 To part.vertex.Count - 1
                    xp2(i) = part.vertex(i).x
                    yp2(i) = part.vertex(i).y
                Next
                Dim arr As New List(Of Double())
                arr.Add(xp2)
                arr.Add(yp2)
                Return arr
            End If
        Next
        ' Reached when no piece's vertex average is on the -1 side, so callers must handle
        ' Nothing.
        Return Nothing
    End Function
    Public Function checkPointInPolygon(ByRef xp() As Double, ByRef yp() As Double, ByVal x As Double, ByVal y As Double) As Boolean
        Dim poly As New sPolylineType
        For i = 0 To Math.Min(xp.Length - 1, yp.Length - 1)
            poly.addVertex(New sVertexType(xp(i), yp(i)))
        Next
        poly.closed = True
        Return poly.containsVertex(New sVertexType(x, y))
    End Function
    Friend Function WhichSide(ByVal xp As Double, ByVal yp As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Integer
        ' f is the cross product of (x2-x1, y2-y1) with (xp-x1, yp-y1): for P1=(0,0), P2=(1,0) and
        ' point (0,1), f = 1*1 - 0*0 = 1, so a point left of the direction P1 to P2 (y up) returns
        ' -1, and only a point exactly on the line returns 0.
        Dim f As Double = (yp - y1) * (x2 - x1) - (y2 - y1) * (xp - x1)
        If f > 0 Then
            Return -1
        ElseIf f = 0 Then
            Return 0
        Else
            Return 1
        End If
    End Function
End Module
End Namespace
