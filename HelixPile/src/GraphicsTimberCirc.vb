' Draws a circular timber cross-section of diameter D as a brown hatched disc at the origin, with
' a diameter dimension above it and the centroid mark.
Imports System.Drawing.Drawing2D

Public Class GraphicsTimberCirc
    Inherits Graphics2D
    Dim D As Single
    Dim pen As New Pen(Brushes.Black, 1)
    Dim pen2 As New Pen(Brushes.DimGray, 1)
    Sub New()
        MyBase.New()

    End Sub
    Public Sub inputDrawdata(diameter)
        D = diameter
    End Sub
    Public Overrides Sub draw()
        Dim SojD As Single = D
        ' The scale fits the circle to 70% of the smaller canvas side; for example, D=0.3 on a
        ' 400x300 canvas gives 700 pixels per unit.
        Dim ScaleFactor As Single = 0.7 * Math.Min(width, height) / SojD
        Dim hBrush1 As HatchBrush = New HatchBrush(HatchStyle.DarkUpwardDiagonal, Color.SandyBrown, Color.SaddleBrown)
        Me.drawFillCircle(Me.pen, hBrush1, D, ScaleFactor, 0, 0)
        hBrush1.Dispose()
        Dim delta As Single = (height / 2 / ScaleFactor - D / 2)
        Me.drawHorizontalDimensions(Me.pen, -D / 2, D / 2, (D / 2) + delta * 0.75, (D / 2) + delta * 0.75, Math.Round(D, 2) & DesignSections(0).MyInfo.UnitD, ScaleFactor, ScaleFactor)

        Me.drawCg(0, 0)
    End Sub

End Class
