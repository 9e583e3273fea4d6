' Two more DrawDimension forms: one that also records the dimension line in a GraphicsPath (for
' hit testing), and one that draws extension lines from the measured points with a given pen.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Partial Module MODgraphs
    ''' <summary>
    ''' The dimension line as the 10-argument form places it: (x1, y1)-(x2, y2) moved MyOffset
    ''' pixels to the left of the direction from point 2 to point 1.
    ''' </summary>
    Private Sub DimensionLineEnds(x1 As Double, y1 As Double, x2 As Double, y2 As Double, MyOffset As Integer, ByRef a As PointF, ByRef b As PointF)
        Dim t As Double = FindAnglefromX(x2, y2, x1, y1) + Math.PI / 2
        a = New PointF(CSng(x1 + MyOffset * Math.Cos(t)), CSng(y1 + MyOffset * Math.Sin(t)))
        b = New PointF(CSng(x2 + MyOffset * Math.Cos(t)), CSng(y2 + MyOffset * Math.Sin(t)))
    End Sub

    ''' <summary>
    ''' Draws the dimension and adds its dimension line to GRP, so a caller can widen the path
    ''' into a clickable strip.
    ''' </summary>
    Sub DrawDimension(ByRef g As Graphics, x1 As Double, y1 As Double, x2 As Double, y2 As Double, TickSize As Integer, MyOffset As Integer, MyText As String, MyColor As Color, ByRef MyFont As Drawing.Font, ByRef GRP As GraphicsPath)
        DrawDimension(g, x1, y1, x2, y2, TickSize, MyOffset, MyText, MyColor, MyFont)
        If GRP Is Nothing Then Return
        Dim a, b As PointF
        DimensionLineEnds(x1, y1, x2, y2, MyOffset, a, b)
        GRP.AddLine(a, b)
    End Sub

    ''' <summary>
    ''' Draws the dimension; with DrawExtensionLinesB the measured points are joined to the ends of
    ''' the offset dimension line with MyPen.
    ''' </summary>
    Sub DrawDimension(ByRef g As Graphics, x1 As Double, y1 As Double, x2 As Double, y2 As Double, TickSize As Integer, MyOffset As Integer, MyText As String, MyColor As Color, ByRef MyFont As Drawing.Font, MyPen As Pen, DrawExtensionLinesB As Boolean)
        DrawDimension(g, x1, y1, x2, y2, TickSize, MyOffset, MyText, MyColor, MyFont)
        If Not DrawExtensionLinesB Or MyPen Is Nothing Or MyOffset = 0 Then Return
        Dim a, b As PointF
        DimensionLineEnds(x1, y1, x2, y2, MyOffset, a, b)
        g.DrawLine(MyPen, CSng(x1), CSng(y1), a.X, a.Y)
        g.DrawLine(MyPen, CSng(x2), CSng(y2), b.X, b.Y)
    End Sub
End Module
