''' <summary>
''' Removes the parts of 2D line segments that lie inside axis-aligned rectangles and returns what
''' is left. CutLineFromHorizontalBlocks applies each rectangle in turn to every current piece
''' through CutLineFromHorizontalBlock, which yields zero, one or two pieces. Pieces are clones that
''' keep the source's direction, so the source segment stays unchanged.
''' </summary>
Module MOD_DXF_ELEVATION_TOOLS
    ''' <summary>
    ''' The cutting tests assume xLeft &lt;= xRight and yBOT &lt;= yTOP.
    ''' </summary>
    Public Class RectBlock2d
        Public xLeft As Double
        Public xRight As Double
        Public yTOP As Double
        Public yBOT As Double

        ''' <summary>
        ''' Nothing gives Nothing; an element that is not a RectBlock2d makes the cast throw.
        ''' </summary>
        Public Shared Function ConvertFromOBJ(ByRef OBJ As List(Of Object)) As List(Of RectBlock2d)
            If OBJ Is Nothing Then Return Nothing
            Dim R As New List(Of RectBlock2d)

            For i = 0 To OBJ.Count - 1
                R.Add(CType(OBJ(i), RectBlock2d))
            Next

            Return R
        End Function
    End Class

    Public Class Split2DLine
        Public x1 As Double
        Public y1 As Double
        Public x2 As Double
        Public y2 As Double

        Public Function CutLineFromHorizontalBlocks(ByRef R As List(Of RectBlock2d)) As List(Of Split2DLine)
            Dim OUT_LIST As New List(Of Split2DLine)
            OUT_LIST.Add(Me.Clone)

            If R Is Nothing Then Return OUT_LIST
            If R.Count = 0 Then Return OUT_LIST

            For i = 0 To R.Count - 1
' Removing or appending shifts indices past the For bound fixed on entry, so the scan restarts for
' the same rectangle; pieces already cut by R(i) come back as one piece.
RestartScan:
                For j = 0 To OUT_LIST.Count - 1
                    Dim X As New List(Of Split2DLine)
                    X = OUT_LIST(j).CutLineFromHorizontalBlock(R(i))
                    ' Zero pieces: the rectangle covers this piece, so it is dropped.
                    If X.Count = 0 Then
                        OUT_LIST.RemoveAt(j)
                        GoTo RestartScan
                    End If
                    If X.Count = 1 Then
                        OUT_LIST(j) = X(0).Clone
                    Else
                        OUT_LIST.RemoveAt(j)
                        OUT_LIST.AddRange(X)
                        GoTo RestartScan
                    End If
                Next
            Next
            Return OUT_LIST
        End Function

        Public Function Clone() As Split2DLine
            Dim OUT As New Split2DLine : OUT.x1 = Me.x1 : OUT.x2 = Me.x2 : OUT.y1 = Me.y1 : OUT.y2 = Me.y2 : Return OUT
        End Function

        ''' <summary>
        ''' Returns an unchanged clone when there is no overlap, an empty list when the segment is
        ''' covered, else one trimmed piece or two pieces around the rectangle.
        ''' </summary>
        Public Function CutLineFromHorizontalBlock(ByRef R As RectBlock2d) As List(Of Split2DLine)
            Dim OUT_LIST As New List(Of Split2DLine)
            OUT_LIST.Add(Me.Clone)

            '#PROVERKA INTERSEKTSII
            If x1 = x2 Then
                ' VERTIKALNAYA
                If Math.Min(x1, x2) <= R.xLeft Then Return OUT_LIST
                ' Vertical: kept whole unless strictly between the side edges and overlapping the
                ' height; merely touching top or bottom keeps it.
                If Math.Max(x1, x2) >= R.xRight Then Return OUT_LIST
                If Math.Max(y1, y2) <= R.yBOT Then Return OUT_LIST
                If Math.Min(y1, y2) >= R.yTOP Then Return OUT_LIST
                If Math.Max(y1, y2) <= R.yTOP And Math.Min(y1, y2) >= R.yBOT Then
                    OUT_LIST.RemoveAt(0)
                    Return OUT_LIST
                End If
            Else
                'GORIZONTALNAYA
                If Math.Min(x1, x2) > R.xRight Then Return OUT_LIST
                ' Non-vertical: kept whole unless it meets the x range with every y in yBOT to
                ' yTOP, edges included.
                If Math.Max(x1, x2) < R.xLeft Then Return OUT_LIST
                If Math.Max(y1, y2) > R.yTOP Then Return OUT_LIST
                If Math.Min(y1, y2) < R.yBOT Then Return OUT_LIST
                If Math.Min(x1, x2) >= R.xLeft And Math.Max(x1, x2) <= R.xRight Then
                    OUT_LIST.RemoveAt(0)
                    Return OUT_LIST
                End If
            End If

            ' '#STORONA y
            If y1 > y2 Then
                ' Spanning example: y1 = 10, y2 = 0, yTOP = 6, yBOT = 4 gives pieces 10 to 6 and 4
                ' to 0.
                If y1 > R.yTOP And y2 < R.yBOT Then
                    OUT_LIST(0).y2 = R.yTOP
                    OUT_LIST.Add(Me.Clone)
                    OUT_LIST(1).y1 = R.yBOT
                    OUT_LIST(1).y2 = y2
                    Return OUT_LIST
                ElseIf y1 <= R.yTOP And y1 > R.yBOT Then
                    ' Top end inside: keep the part below yBOT; otherwise the bottom end is inside
                    ' and the part above yTOP is kept.
                    OUT_LIST(0).y1 = R.yBOT
                Else
                    OUT_LIST(0).y2 = R.yTOP
                End If
            ElseIf y1 < y2 Then
                If y2 > R.yTOP And y1 < R.yBOT Then
                    OUT_LIST(0).y1 = R.yTOP
                    OUT_LIST.Add(Me.Clone)
                    OUT_LIST(1).y2 = R.yBOT
                    OUT_LIST(1).y1 = y1
                    Return OUT_LIST
                ElseIf y2 <= R.yTOP And y2 > R.yBOT Then
                    OUT_LIST(0).y2 = R.yBOT
                Else
                    OUT_LIST(0).y1 = R.yTOP
                End If
            Else
                ' Horizontal segments are handled the same way on x, with the piece nearer x1
                ' first.
                If x1 > x2 Then
                    If x1 > R.xRight And x2 < R.xLeft Then
                        OUT_LIST(0).x2 = R.xRight
                        OUT_LIST.Add(Me.Clone)
                        OUT_LIST(1).x1 = R.xLeft
                        OUT_LIST(1).x2 = x2
                        Return OUT_LIST
                    ElseIf x1 > R.xRight Then
                        OUT_LIST(0).x2 = R.xRight
                    Else
                        OUT_LIST(0).x1 = R.xLeft
                    End If
                ElseIf x1 < R.xLeft And x2 > R.xRight Then
                    OUT_LIST(0).x2 = R.xLeft
                    OUT_LIST.Add(Me.Clone)
                    OUT_LIST(1).x1 = R.xRight
                    OUT_LIST(1).x2 = x2
                    Return OUT_LIST
                ElseIf x1 < R.xLeft And x2 >= R.xLeft Then
                    OUT_LIST(0).x2 = R.xLeft
                Else
                    OUT_LIST(0).x1 = R.xRight
                End If
            End If

            Return OUT_LIST
        End Function

    End Class
End Module
