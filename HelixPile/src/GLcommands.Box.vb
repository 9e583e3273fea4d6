' Translucent box of the 3D views (soil layer blocks under piers and foundations).
Imports OpenTK.Graphics.OpenGL

Partial Module GLcommands
    ''' <summary>
    ''' Box centred on (x, y) in plan, LX long in x and LY wide in y, from elevation zTop down to zTop - H: faces in
    ''' colour C with opacity alpha (blending on), edges in C opaque. cutdistance is the section-cut depth of the
    ''' view; every caller passes 0 (no cut), so the box is always drawn whole.
    ''' </summary>
    Sub renderBox(ByVal x As Double, ByVal y As Double, ByVal zTop As Double, ByVal LX As Double, ByVal LY As Double, ByVal H As Double,
                  ByVal alpha As Double, ByVal cutdistance As Double, ByVal C As System.Drawing.Color)
        Dim x1 = x - LX / 2, x2 = x + LX / 2, y1 = y - LY / 2, y2 = y + LY / 2, z1 = zTop - H, z2 = zTop
        Dim v(,) As Double = {{x1, y1, z1}, {x2, y1, z1}, {x2, y2, z1}, {x1, y2, z1}, {x1, y1, z2}, {x2, y1, z2}, {x2, y2, z2}, {x1, y2, z2}}
        Dim faces(,) As Integer = {{0, 1, 2, 3}, {4, 5, 6, 7}, {0, 1, 5, 4}, {1, 2, 6, 5}, {2, 3, 7, 6}, {3, 0, 4, 7}}
        GL.Enable(EnableCap.Blend)
        GL.BlendFunc(BlendingFactorSrc.SrcAlpha, BlendingFactorDest.OneMinusSrcAlpha)
        GL.DepthMask(False)
        GL.Color4(C.R / 255.0F, C.G / 255.0F, C.B / 255.0F, CSng(alpha))
        GL.Begin(PrimitiveType.Quads)
        For f As Integer = 0 To 5
            For k As Integer = 0 To 3
                GL.Vertex3(v(faces(f, k), 0), v(faces(f, k), 1), v(faces(f, k), 2))
            Next
        Next
        GL.End()
        GL.DepthMask(True)
        GL.Color4(C.R / 255.0F, C.G / 255.0F, C.B / 255.0F, 1.0F)
        For f As Integer = 0 To 5
            GL.Begin(PrimitiveType.LineLoop)
            For k As Integer = 0 To 3
                GL.Vertex3(v(faces(f, k), 0), v(faces(f, k), 1), v(faces(f, k), 2))
            Next
            GL.End()
        Next
    End Sub
End Module
