' Draws a steel I-section in cross-section, optionally inside a grout disc with a ring of
' longitudinal bars and an external casing. inputDrawdata copies the geometry, converts the bar
' area to a diameter and takes the largest overall size for scaling, so it must run before draw.
' draw paints nothing unless all four plate dimensions are positive. StrongAxis chooses between
' horizontal flanges and a layout rotated by 90°.
Imports MOD_ConcreteSections
Public Class GraphicsSteelI
    Inherits Graphics2D

    Public SteelIdI As Integer


    Public Hw As Single
    Public tw As Single
    Public tf As Single
    Public bf As Single
    Public StrongAxis As Boolean

    Public HasGrouting As Boolean
    Public D As Single
    Public hc As Single

    Public hasReinforcement As Boolean
    Public Nlong As Single
    Public Dlong As Single
    Public Nbundle As Single

    Public externalcasing As Boolean = False
    Public tfex As Single
    Public Dex As Single

    Private maxDiameter As Single

    Dim pen As New Drawing.Pen(Drawing.Brushes.Black, 1)
    Dim pen2 As New Drawing.Pen(Drawing.Brushes.DimGray, 1)
    Sub inputDrawdata(Hw, tw, bf, tf, strongaxis, hasgrouting, D, hc, hasreinforcement, nlong, along, nbundle, externalcasing, tfex, dex)
        Me.Hw = Hw
        Me.tw = tw
        Me.bf = bf
        Me.tf = tf
        Me.StrongAxis = strongaxis
        Me.HasGrouting = hasgrouting
        ' D and hc are stored only when grouted. Otherwise they keep their earlier values, zero on
        ' a new instance, and D still enters maxDiameter.
        If hasgrouting Then
            Me.D = D
            Me.hc = hc
        End If
        Me.hasReinforcement = hasreinforcement
        If hasreinforcement Then
            Me.Nlong = nlong
            ' The bar diameter comes from its area, √(4A/π). An area of 314.16 gives 20.
            Me.Dlong = Math.Sqrt(4 * along / Math.PI)
        End If
        Me.Nbundle = nbundle
        Me.externalcasing = externalcasing
        If externalcasing Then
            Me.tfex = tfex
            Me.Dex = dex
        End If

        ' The largest of the grout diameter, the overall steel depth Hw+2tf, the casing diameter
        ' and the flange width. It sets the scale and must be positive for a finite one.
        maxDiameter = Math.Max(Me.D, Math.Max(Me.Hw + 2 * Me.tf, Math.Max(Me.Dex, Me.bf)))


    End Sub

    Overrides Sub draw()
        Dim Scale As Single

        Scale = 0.7 * Math.Min(width, height) / maxDiameter

        If Hw > 0 And bf > 0 And tf > 0 And tw > 0 Then
            'draw reinforced Concrete
            If HasGrouting Then
                If D > 0 Then drawFillCircle(pen, Brushes.LightGray, D, Scale, 0, 0)
            End If
            'draw longitudinal bars
            If Not hc = 0 And hasReinforcement Then
                drawCircle(pen2, D - hc + Dlong, Scale, 0, 0)
                Dim x, y, theta As Single
                For i = 1 To Nlong
                    theta = Math.PI * 2 * (i - 1) / Nlong
                    x = (D - hc) / 2 * Math.Sin(theta)
                    y = (D - hc) / 2 * Math.Cos(theta)
                    drawFillCircle(pen, Drawing.Brushes.Black, Dlong, Scale, x, y)
                Next
            End If

            If externalcasing And Dex > 0 Then
                drawfillPipe(pen, Drawing.Brushes.Gray, Dex, tfex, Scale, 0, 0)
            End If

            If StrongAxis Then
                ' The flanges are centred at ±(Hw/2 + tf/2), so their inner faces meet the ends of
                ' the web of height Hw.
                drawFillRectangular(pen, Brushes.Gray, Me.bf, Me.tf, Scale, Scale, 0, -(Me.Hw / 2 + Me.tf / 2))
                drawFillRectangular(pen, Brushes.Gray, Me.bf, Me.tf, Scale, Scale, 0, (Me.Hw / 2 + Me.tf / 2))
                drawFillRectangularNB(pen, Brushes.Gray, Me.tw, Me.Hw, Scale, Scale, 0, 0)
                ' The web's two long edges are drawn as separate lines after its fill.
                drawline(pen, -Me.tw / 2, -Me.tw / 2, -Me.Hw / 2, Me.Hw / 2, Scale, Scale)
                drawline(pen, Me.tw / 2, Me.tw / 2, -Me.Hw / 2, Me.Hw / 2, Scale, Scale)

            Else
                ' The same shapes as the strong-axis case with x and y swapped, turning the
                ' section by 90°.
                drawFillRectangular(pen, Brushes.Gray, Me.tf, Me.bf, Scale, Scale, -(Me.Hw / 2 + Me.tf / 2), 0)
                drawFillRectangular(pen, Brushes.Gray, Me.tf, Me.bf, Scale, Scale, (Me.Hw / 2 + Me.tf / 2), 0)
                drawFillRectangularNB(pen, Brushes.Gray, Me.Hw, Me.tw, Scale, Scale, 0, 0)
                drawline(pen, -Me.Hw / 2, Me.Hw / 2, -Me.tw / 2, -Me.tw / 2, Scale, Scale)
                drawline(pen, -Me.Hw / 2, Me.Hw / 2, Me.tw / 2, Me.tw / 2, Scale, Scale)
            End If

            'draw baricentric axis
            drawCg(0, 0)
        End If

    End Sub


End Class
