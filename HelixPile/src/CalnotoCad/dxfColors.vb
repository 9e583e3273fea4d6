' AutoCAD Colour Index (ACI) to screen colour, for layers and entities read from drawings.
Namespace CalnotoCad
    Module dxfColors
        ''' <summary>1-9 are the named colours, 10-249 run in 24 hues of 15 degrees with five shades
        ''' (even index full, odd index pale), 250-255 are greys; 0, 256 and others give white.</summary>
        Public Function getDXFcolor(ByVal aci As Integer) As System.Drawing.Color
            Dim basic() As Integer = {&HFFFFFF, &HFF0000, &HFFFF00, &HFF00, &HFFFF, &HFF, &HFF00FF, &HFFFFFF, &H808080, &HC0C0C0}
            If aci >= 1 AndAlso aci <= 9 Then Return System.Drawing.Color.FromArgb(255, System.Drawing.Color.FromArgb(basic(aci)))
            If aci >= 250 AndAlso aci <= 255 Then
                Dim gr As Integer = 51 + (aci - 250) * 41
                Return System.Drawing.Color.FromArgb(gr, gr, gr)
            End If
            If aci < 10 OrElse aci > 249 Then Return System.Drawing.Color.White
            Dim hue As Double = (aci \ 10 - 1) * 15.0, shade As Integer = (aci Mod 10) \ 2
            Dim v As Double = {1.0, 0.8, 0.6, 0.5, 0.3}(shade)
            Dim s As Double = If(aci Mod 2 = 0, 1.0, 0.5)
            Dim c As Double = v * s, h As Double = hue / 60.0
            Dim x As Double = c * (1 - Math.Abs(h Mod 2 - 1)), m As Double = v - c
            Dim r, gg, b As Double
            Select Case CInt(Math.Floor(h))
                Case 0 : r = c : gg = x
                Case 1 : r = x : gg = c
                Case 2 : gg = c : b = x
                Case 3 : gg = x : b = c
                Case 4 : r = x : b = c
                Case Else : r = c : b = x
            End Select
            Return System.Drawing.Color.FromArgb(CInt((r + m) * 255), CInt((gg + m) * 255), CInt((b + m) * 255))
        End Function
    End Module
End Namespace
