Partial Module MODgraphs
    ''' <summary>
    ''' Text centred horizontally on x with its top at y, over a box filled with BackBrush (none
    ''' when Nothing) padded 3 px around it.
    ''' </summary>
    Public Sub DrawCenterTextAt(ByRef g As Graphics, ByVal s As String, ByVal f As Font, ByVal TextBrush As Brush, ByVal x As Single, ByVal y As Single, Optional ByVal BackBrush As Brush = Nothing)
        Dim sz As SizeF = g.MeasureString(s, f)
        Dim x0 As Single = x - sz.Width / 2
        If BackBrush IsNot Nothing Then g.FillRectangle(BackBrush, x0 - 3, y - 3, sz.Width + 6, sz.Height + 6)
        g.DrawString(s, f, TextBrush, x0, y)
    End Sub

    ''' <summary>The system series colour of index, lightened halfway to white (for filled areas such as soil layers).</summary>
    Public Function GetAdjustedSystemColor(ByVal index As Integer) As Color
        Dim c As Color = ModMain.GetSystemColor(index)
        Return Color.FromArgb(c.A, (c.R + 255) \ 2, (c.G + 255) \ 2, (c.B + 255) \ 2)
    End Function
End Module
