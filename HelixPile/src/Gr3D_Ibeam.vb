''' <summary>
''' I (H) section drawn between two end points as three prisms: two flanges bf × tf at ±(D − tf)/2
''' and the web tw × (D − 2tf). angle (rad) turns the section about the member axis.
''' </summary>
Public Class Gr3D_Ibeam
    Inherits Graphics3DbeamSection
    Dim bf, D, tf, tw, angle As Double

    Sub New(ByRef bf As Double, ByRef D As Double, ByRef tf As Double, ByRef tw As Double, ByRef angle As Double, ByRef colorS As Color)
        Me.bf = bf : Me.D = D : Me.tf = tf : Me.tw = tw : Me.angle = angle
        Me.colorS = colorS
    End Sub

    Public Overrides Function createGraphics(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double)
        Return createGraphicsColor(colorS, colorS, x1, y1, z1, x2, y2, z2)
    End Function

    Public Overrides Function createGraphicsColor(ByRef color1 As Color, ByRef color2 As Color, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double)
        Dim plate As New Gr3D_rectangular(bf, tf, angle, colorS)
        Dim lcx(2), lcy(2), lcz(2) As Double
        plate.calcLocalCoordinates(lcx, lcy, lcz, x1, y1, z1, x2, y2, z2)
        Dim e As Double = (D - tf) / 2
        Dim G As GraphicsObjectInt = Nothing
        For Each sg As Integer In {-1, 1}
            ' Offset of the flange centre: section point (0, sg·e) turned by angle, in global axes.
            Dim ox As Double = sg * e * (-Math.Sin(angle) * lcx(0) + Math.Cos(angle) * lcy(0))
            Dim oy As Double = sg * e * (-Math.Sin(angle) * lcx(1) + Math.Cos(angle) * lcy(1))
            Dim oz As Double = sg * e * (-Math.Sin(angle) * lcx(2) + Math.Cos(angle) * lcy(2))
            G = Merge(G, plate.FunDrawRecNew(bf, tf, color1, color2, x1 + ox, y1 + oy, z1 + oz, x2 + ox, y2 + oy, z2 + oz, 0))
        Next
        Return Merge(G, plate.FunDrawRecNew(tw, Math.Max(D - 2 * tf, 0), color1, color2, x1, y1, z1, x2, y2, z2, 0))
    End Function

    ''' <summary>Joins two graphics objects; the indices of B are moved past the vertices of A.</summary>
    Private Shared Function Merge(ByVal A As GraphicsObjectInt, ByVal B As GraphicsObjectInt) As GraphicsObjectInt
        If A Is Nothing Then Return B
        Dim nv As Integer = A.vertices.Length \ 3, nw As Integer = A.Wirevertices.Length \ 3
        Dim R As New GraphicsObjectInt With {.renderingStyle = A.renderingStyle,
            .vertices = A.vertices.Concat(B.vertices).ToArray(), .colors = A.colors.Concat(B.colors).ToArray(),
            .normals = A.normals.Concat(B.normals).ToArray(), .Wirevertices = A.Wirevertices.Concat(B.Wirevertices).ToArray(),
            .Wirecolors = A.Wirecolors.Concat(B.Wirecolors).ToArray(),
            .indices = A.indices.Concat(B.indices.Select(Function(i) i + nv)).ToArray(),
            .Wireindices = A.Wireindices.Concat(B.Wireindices.Select(Function(i) i + nw)).ToArray()}
        Return R
    End Function
End Class
