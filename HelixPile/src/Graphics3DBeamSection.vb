''' <summary>
''' Base for beam cross-section drawers. Its createGraphics and createGraphicsColor return 0 here,
''' and Gr3D_rectangular overrides them to build a GraphicsObjectInt.
''' </summary>
Public Class Graphics3DbeamSection
    Public colorS As Color
    Public Overridable Function createGraphics(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double)
        Return 0
    End Function
    Public Overridable Function createGraphicsColor(ByRef color1 As Color, ByRef color2 As Color, ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double)
        Return 0
    End Function
End Class
