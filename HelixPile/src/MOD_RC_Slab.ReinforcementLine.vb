' Drawing of one slab bar on the slab view of Slab_RC.DrawSideView_Slab.
Imports HelixPile.MODprojectInfo

Partial Module MOD_RC_Slab

    ''' <summary>
    ''' Draws the path of bar SR on the slab view, at its plan place: plan X and Y map to pixels
    ''' as the slab outline does (Xo + (X - MyG.Left) * SCL, Yo + (MyG.Top - Y) * SCL). The bar
    ''' height Z is drawn as a pixel offset Z * scale * ZSign, along screen x when OptZalongX
    ''' (bars running in y) and along screen y when OptZalongY (bars running in x), so the bends of
    ''' the bar show in elevation; ZSign -1 draws a higher Z up or to the left. ShiftX and ShiftY
    ''' move the whole drawing by pixels, which keeps the groups apart. With OptShowText the
    ''' description is written at the middle of the bar, beside its line (turned for bars drawn
    ''' upright).
    ''' </summary>
    Public Sub DrawSlabReinforcementLine(ByRef g As Graphics, ByRef SR As Slab_Reinforcement, ByVal Xo As Integer, ByVal Yo As Integer,
                                         ByRef MyG As ProjectInformation, ByVal SCL As Double, ByVal scale As Double,
                                         ByVal ShiftX As Integer, ByVal ShiftY As Integer, ByVal ZSign As Integer, ByRef pen As Pen,
                                         ByVal OptShowText As Boolean, ByVal OptZalongX As Boolean, ByVal OptZalongY As Boolean, ByVal DescriptionText As String)
        If SR Is Nothing OrElse SR.Points Is Nothing OrElse SR.Points.Length = 0 Then Exit Sub
        Dim n As Integer = SR.Points.GetUpperBound(0)
        Dim P(n) As PointF
        For i As Integer = 0 To n
            Dim dZ As Double = SR.Points(i).Z * scale * ZSign
            P(i).X = CSng(Xo + (SR.Points(i).X - MyG.Left) * SCL + ShiftX + If(OptZalongX, dZ, 0))
            P(i).Y = CSng(Yo + (MyG.Top - SR.Points(i).Y) * SCL + ShiftY + If(OptZalongY, dZ, 0))
        Next
        If n > 0 Then g.DrawLines(pen, P) Else g.DrawEllipse(pen, P(0).X - 2, P(0).Y - 2, 4, 4)
        If Not OptShowText OrElse String.IsNullOrEmpty(DescriptionText) Then Exit Sub
        Dim m As PointF = If(n > 0, New PointF((P(0).X + P(n).X) / 2, (P(0).Y + P(n).Y) / 2), P(0))
        Using F As New Font("Arial", 8), B As New SolidBrush(pen.Color)
            Dim sz As SizeF = g.MeasureString(DescriptionText, F)
            If OptZalongX Then
                ' An upright bar gets an upright label to its right.
                Using SF As New StringFormat(StringFormatFlags.DirectionVertical)
                    g.DrawString(DescriptionText, F, B, m.X + 2, m.Y - sz.Width / 2, SF)
                End Using
            Else
                g.DrawString(DescriptionText, F, B, m.X - sz.Width / 2, m.Y - sz.Height - 2)
            End If
        End Using
    End Sub

End Module
