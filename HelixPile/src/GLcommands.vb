' Sets up fixed-function OpenGL state for a camera that looks from a camera point at a target
' point. It moves that camera around the target by rotation and zoom, projects 3D points to screen
' pixels, draws textured and colour-graded quads, and loads bitmaps into textures. Camera, target
' and up vector are late-bound objects read through .x, .y and .z, and the rotate and zoom subs
' change them in place. The textures array is shared state: loadtexture() fills slot 0, and the
' draw subs sample it. A setup sub is expected to run before drawing.
Imports System.Drawing.Imaging
Imports OpenTK
Imports OpenTK.Graphics
Imports OpenTK.Graphics.OpenGL

Module GLcommands
    ''' <summary>
    ''' Two texture names are created by GL.GenTextures in loadtexture(), but only index 0 is filled
    ''' and bound.
    ''' </summary>
    Public textures(1) As Integer

    'basic 4 initialization functions
    'set Graph
    Sub graphSetup(GLcontrol1 As Object, camera As Object, target As Object, upvector As Object, Optional clear As Object = True, Optional antialiasing As Object = False)
        If clear Then
            GL.Clear(ClearBufferMask.ColorBufferBit)
            GL.Clear(ClearBufferMask.DepthBufferBit)
        End If
        ' The field of view is 1.04 radians, the near plane is 1 and the far plane is 6000, so
        ' geometry more than 6000 units away is clipped. Convert3Dto2D uses the same numbers, so
        ' its pixel positions match what this sets up.
        Dim projection2 As Matrix4 = Matrix4.CreatePerspectiveFieldOfView(1.04, GLcontrol1.Width / GLcontrol1.Height, 1, 6000)
        Dim modelview2 As Matrix4 = Matrix4.LookAt(camera.x, camera.y, camera.z, target.x, target.y, target.z, upvector.x, upvector.y, upvector.z)


        ' The perspective goes on the Projection stack and the look-at goes on the Modelview
        ' stack. The mode is left at Modelview, so later transforms by callers act in model space.
        GL.MatrixMode(MatrixMode.Projection)
        GL.LoadIdentity()
        GL.LoadMatrix(projection2)
        GL.MatrixMode(MatrixMode.Modelview)
        GL.LoadIdentity()
        GL.LoadMatrix(modelview2)

        GL.Viewport(0, 0, GLcontrol1.Width, GLcontrol1.Height)
        GL.Enable(EnableCap.DepthTest)
        GL.DepthFunc(DepthFunction.Less)
        GL.ShadeModel(ShadingModel.Smooth)

        ' A w of 0 makes each light directional. Light0 gives 0.6 diffuse from +x+z, Light2 gives
        ' 0.2 diffuse from -x+z, and Light1 adds only 0.2 ambient.
        Dim mcolor As Single = 0.6
        GL.Light(LightName.Light0, LightParameter.Position, New Color4(500, 0, 500, 0))
        GL.Light(LightName.Light0, LightParameter.Diffuse, New Color4(mcolor, mcolor, mcolor, mcolor))
        Dim mcolor2 As Single = 0.2
        GL.Light(LightName.Light2, LightParameter.Position, New Color4(-500, 0, 500, 0))
        GL.Light(LightName.Light2, LightParameter.Diffuse, New Color4(mcolor2, mcolor2, mcolor2, mcolor2))
        Dim mcolor3 As Single = 0.2
        GL.Light(LightName.Light1, LightParameter.Position, New Color4(10, 10, 10, 0))
        GL.Light(LightName.Light1, LightParameter.Ambient, New Color4(mcolor3, mcolor3, mcolor3, mcolor3))

        GL.Enable(EnableCap.Lighting)
        GL.Enable(EnableCap.Light0)
        GL.Enable(EnableCap.Light1)
        GL.Enable(EnableCap.Light2)

        ' With ColorMaterial on, each GL.Color call sets the ambient and diffuse colour of both
        ' faces. Normalize keeps lighting right when the modelview matrix scales normals.
        GL.ColorMaterial(MaterialFace.FrontAndBack, ColorMaterialParameter.AmbientAndDiffuse)
        GL.Enable(EnableCap.ColorMaterial)
        GL.Enable(EnableCap.Normalize)
        GL.Clear(ClearBufferMask.AccumBufferBit)
        GL.Enable(EnableCap.Multisample)
        GL.Hint(HintTarget.MultisampleFilterHintNv, HintMode.Nicest)

        ' Blending mixes source by alpha and destination by 1-alpha, so an alpha of 0.25 gives 25%
        ' new colour and 75% old. The depth test stays on.
        GL.Enable(EnableCap.Blend)
        GL.BlendFunc(BlendingFactorSrc.SrcAlpha, BlendingFactorDest.OneMinusSrcAlpha)

    End Sub

    'set Graph
    Sub graphSetupWithLight(GLcontrol1 As Object, camera As Object, target As Object, upvector As Object, Optional clear As Object = True, Optional antialiasing As Object = False)
        ' Does the same job as graphSetup, but with a fixed 4/3 aspect instead of the control's
        ' shape. It uses one white diffuse light from direction (80,80,80), colour material on
        ' front faces only, and no accumulation clear or multisample hint.
        If clear Then
            GL.Clear(ClearBufferMask.ColorBufferBit)
            GL.Clear(ClearBufferMask.DepthBufferBit)
        End If
        Dim projection2 As Matrix4 = Matrix4.CreatePerspectiveFieldOfView(1.04, 4 / 3, 1, 6000)
        Dim modelview2 As Matrix4 = Matrix4.LookAt(camera.x, camera.y, camera.z, target.x, target.y, target.z, upvector.x, upvector.y, upvector.z)


        GL.MatrixMode(MatrixMode.Projection)
        GL.LoadIdentity()
        GL.LoadMatrix(projection2)
        GL.MatrixMode(MatrixMode.Modelview)
        GL.LoadIdentity()
        GL.LoadMatrix(modelview2)

        GL.Viewport(0, 0, GLcontrol1.Width, GLcontrol1.Height)
        GL.Enable(EnableCap.DepthTest)
        GL.DepthFunc(DepthFunction.Less)
        GL.ShadeModel(ShadingModel.Smooth)

        GL.Light(LightName.Light0, LightParameter.Position, New Color4(80, 80, 80, 0))
        GL.Light(LightName.Light0, LightParameter.Diffuse, New Color4(1, 1, 1, 1))

        GL.Enable(EnableCap.Lighting)
        GL.Enable(EnableCap.Light0)

        GL.ColorMaterial(MaterialFace.Front, ColorMaterialParameter.AmbientAndDiffuse)
        GL.Enable(EnableCap.ColorMaterial)
        GL.Enable(EnableCap.Normalize)
        GL.Enable(EnableCap.Multisample)
        GL.Enable(EnableCap.Blend)
        GL.BlendFunc(BlendingFactorSrc.SrcAlpha, BlendingFactorDest.OneMinusSrcAlpha)


    End Sub


    'rotate GRAPHICS
    Sub rotateGraphicsLocalX(ByRef target As Object, ByRef camera As Object, angle As Object, ByRef localanglesign As Object, ByRef upvector As Object)
        ' Turns the offset from target to camera by -w1 about z so it lies on +x, tilts it by
        ' angle degrees in the x-z plane, then turns it back by w1. For example, with camera
        ' (10,0,0), target 0, angle 90 and sign 1, w1 is 0 and the camera moves to about
        ' (0,0,-10). The angle is passed by value, but localanglesign is ByRef, so its toggles
        ' carry over to later calls.
        angle = angle * localanglesign
        Dim pp As New point3d(0, 0, 0, 0)
        pp.x = camera.x - target.x
        pp.y = camera.y - target.y
        pp.z = camera.z - target.z
        Dim pp2 As New point3d(0, 0, 0, 0)
        Dim w1 As Double = Math.Atan2(pp.y, pp.x)
        pp2.x = pp.x * Math.Cos(w1) + pp.y * Math.Sin(w1)
        pp2.y = pp.x * (-Math.Sin(w1)) + pp.y * Math.Cos(w1)
        pp.x = pp2.x
        pp.y = pp2.y

        Dim w2 As Double = angle / 360 * 2 * Math.PI
        pp2.x = pp.x * Math.Cos(w2) + pp.z * Math.Sin(w2)
        pp2.z = pp.x * (-Math.Sin(w2)) + pp.z * Math.Cos(w2)
        pp.x = pp2.x
        pp.z = pp2.z
        pp2.x = pp.x * Math.Cos(-w1) + pp.y * Math.Sin(-w1)
        pp2.y = pp.x * (-Math.Sin(-w1)) + pp.y * Math.Cos(-w1)


        pp.x = pp2.x
        pp.y = pp2.y
        ' These checks compare the signs of the new and old absolute camera x and y. Only when
        ' both change, which the comment below ties to moving into another quarter, are the drag
        ' sign and upvector.z negated. Math.Sign(0) is 0, so landing on an axis also counts as a
        ' change.
        If Math.Sign(pp.x + target.x) <> Math.Sign(camera.x) Then
            If Math.Sign(pp.y + target.y) <> Math.Sign(camera.y) Then
                localanglesign = -localanglesign
                upvector.z = -upvector.z
                'since it will need to move to another quarter
            End If
        End If

        camera.x = pp.x + target.x
        camera.y = pp.y + target.y
        camera.z = pp.z + target.z

    End Sub
    ''' <summary>
    ''' Rotates the camera about the vertical line through the target by angle degrees,
    ''' counterclockwise seen from +z. Height and horizontal distance stay the same. For example,
    ''' camera (10,0,5) with target 0 and angle 90 gives (0,10,5).
    ''' </summary>
    Sub rotateGraphicsZ(ByRef target As Object, ByRef camera As Object, angle As Object)
        Dim pp As New point3d(0, 0, 0, 0)
        Dim w As Double = Math.Sqrt((target.x - camera.x) ^ 2 + (target.y - camera.y) ^ 2)
        pp.x = Math.Cos(angle / 360 * 2 * Math.PI) * (camera.x - target.x) - Math.Sin(angle / 360 * 2 * Math.PI) * (camera.y - target.y)
        pp.y = Math.Sin(angle / 360 * 2 * Math.PI) * (camera.x - target.x) + Math.Cos(angle / 360 * 2 * Math.PI) * (camera.y - target.y)
        camera.x = pp.x + target.x
        camera.y = pp.y + target.y
    End Sub

    ''' <summary>
    ''' Scales the offset from target to camera by zoom. With target 0, camera (0,0,100) and zoom
    ''' 0.9, the camera moves to (0,0,90). A zoom of 0 puts the camera on the target, and a negative
    ''' zoom mirrors it through the target.
    ''' </summary>
    Sub zoomInandOut(ByRef target As Object, ByRef camera As Object, zoom As Object)
        Dim pp As New point3d(0, 0, 0, 0)
        camera.x = target.x - zoom * (target.x - camera.x)
        camera.y = target.y - zoom * (target.y - camera.y)
        camera.z = target.z - zoom * (target.z - camera.z)
    End Sub

    Sub moveXYZ(ByRef camera As point3d, ByRef target As point3d, ByRef dx As Double, ByRef dy As Double)

    End Sub

    ''' <summary>
    ''' leftright is (-dy,dx,0), the horizontal perpendicular of the view direction d. updown is d ×
    ''' leftright, scaled to the length of d's horizontal part. For camera (0,-10,0) and target 0, d
    ''' is (0,10,0), leftright is (-10,0,0), the raw updown is (0,0,100) and w is 0.1, giving
    ''' (0,0,10). Looking straight along z makes both lengths 0, so w is 0/0.
    ''' </summary>
    Sub calculateMovingVectors(ByRef camera As point3d, ByRef target As point3d, ByRef leftright As point3d, ByRef updown As point3d)
        Dim movedirection(2) As Double
        movedirection(0) = target.x - camera.x
        movedirection(1) = target.y - camera.y
        movedirection(2) = target.z - camera.z

        'vy product 
        leftright.x = -1 * (movedirection(1))    ' x*sinA + y*sinB[A=0, B=90]
        leftright.y = 1 * (movedirection(0))  'x*sinB - y*sinA[A=0, B=90]
        leftright.z = 0

        updown.x = (movedirection(1) * leftright.z - movedirection(2) * leftright.y)
        updown.y = (movedirection(2) * leftright.x - movedirection(0) * leftright.z)
        updown.z = (movedirection(0) * leftright.y - movedirection(1) * leftright.x)

        Dim w As Double = Math.Sqrt((movedirection(1)) ^ 2 + (movedirection(0)) ^ 2) /
            Math.Sqrt(updown.x ^ 2 + updown.y ^ 2 + updown.z ^ 2)
        updown.x = w * updown.x
        updown.y = w * updown.y
        updown.z = w * updown.z

    End Sub

    'sub ends
#Enable Warning BC42105 ' Function does not return a value on all code paths
#Enable Warning BC42105 ' Function does not return a value on all code paths
#Enable Warning BC42105 ' Function does not return a value on all code paths
#Enable Warning BC42105 ' Function does not return a value on all code paths
#Enable Warning BC42105 ' Function does not return a value on all code paths




    ''' <summary>
    ''' Projects a world point with the same perspective as graphSetup, taking +z as up, then
    ''' divides by W and maps the result to pixels with the origin at bottom-left. A point on the
    ''' target lands at (Width/2, Height/2). Z and W are returned unchanged.
    ''' </summary>
    Function Convert3Dto2D(ByRef x, ByRef y, ByRef z, ByRef glcontrol1, camera, target)
        Dim v = New Vector4(x, y, z, 1)
        Dim modelview As Matrix4 = Matrix4.Identity
        Dim projection As Matrix4 = Matrix4.Identity
        modelview = Matrix4.LookAt(camera.x, camera.y, camera.z, target.x, target.y, target.z, 0, 0, 1)
        projection = Matrix4.CreatePerspectiveFieldOfView(1.04, glcontrol1.Width / glcontrol1.Height, 1, 6000)

        v = Vector4.Transform(v, modelview)
        v = Vector4.Transform(v, projection)

        v.X /= v.W
        v.Y /= v.W

        v.X = (v.X + 1) * glcontrol1.Width / 2
        v.Y = (v.Y + 1) * glcontrol1.Height / 2

        Return v
    End Function
    ''' <summary>
    ''' Does the same projection, but the pixels are relative to the centre of the control, so the
    ''' target maps to (0,0). Assigning the Single results to Integer rounds them to the nearest
    ''' whole number, with ties going to the even one.
    ''' </summary>
    Function Convert3Dto2Dnew(ByRef x, ByRef y, ByRef z, ByRef glcontrol1, camera, target) As Integer()
        Dim w As Double = Math.Sqrt((camera.x - target.x) ^ 2 + (camera.y - target.y) ^ 2 + (camera.z - target.z) ^ 2)
        Dim modelview As Matrix4 = Matrix4.Identity
        Dim projection As Matrix4 = Matrix4.Identity
        modelview = Matrix4.LookAt(camera.x, camera.y, camera.z, target.x, target.y, target.z, 0, 0, 1)
        projection = Matrix4.CreatePerspectiveFieldOfView(1.04, glcontrol1.Width / glcontrol1.Height, 1, 6000)


        Dim v As New Vector4(x, y, z, 1)
        v = Vector4.Transform(v, modelview)
        v = Vector4.Transform(v, projection)
        v.X /= v.W
        v.Y /= v.W
        v.X = v.X * glcontrol1.Width / 2
        v.Y = v.Y * glcontrol1.Height / 2

        Return {v.X, v.Y}

    End Function


    ''' <summary>
    ''' Draws one quad in the x-z plane at y=yc, textured with slice i (0 to 9) of whatever texture
    ''' is bound. The slice runs from xposi(i)/386 to xposf(i)/386 in s. The quad is Height tall in
    ''' z and scaled in width by the slice's span over 62. For i=0, s goes from about 0.0026 to
    ''' 0.107, and the width is about 0.649*Height.
    ''' </summary>
    Sub printnumberchar(i, xc, yc, zc, Height)
        GL.Begin(BeginMode.Quads)

        Dim xposi() As Double = {1, 41.2464455, 65.02843602, 103.4454976, 143.6919431,
        185.7677725, 226.014218, 266.2606635, 306.507109, 346.7535545}
        Dim xposf() As Double = {41.2464455, 65.02843602, 103.4454976, 143.6919431, 185.7677725,
        226.014218, 266.2606635, 306.507109, 346.7535545, 385}
        'top left
        GL.TexCoord2(xposi(i) / 386, 1)
        GL.Vertex3(xc, yc, zc)
        'bottom left
        GL.TexCoord2(xposf(i) / 386, 1)
        GL.Vertex3(xc + Height * (xposf(i) - xposi(i)) / 62, yc, zc)
        ' bottom right
        GL.TexCoord2(xposf(i) / 386, 0)
        GL.Vertex3(xc + Height * (xposf(i) - xposi(i)) / 62, yc, zc + Height)

        'top right
        GL.TexCoord2(xposi(i) / 386, 0)
        GL.Vertex3(xc, yc, zc + Height)
        GL.End()

    End Sub

    ''' <summary>
    ''' Binds textures(0) and stretches the whole image over the rectangle (xo,yo)-(xo+w,yo+h) at
    ''' z=0. Bitmap row 0 becomes t=0, so the image's top row lands at yo+h.
    ''' </summary>
    Sub printSinglequadTexture(xo, yo, w, h)
        GL.BindTexture(TextureTarget.Texture2D, textures(0))
        GL.Begin(BeginMode.Quads)

        GL.TexCoord2(0, 1)
        GL.Vertex3(xo, yo, 0)
        GL.TexCoord2(1, 1)
        GL.Vertex3(xo + w, yo, 0)
        GL.TexCoord2(1, 0)
        GL.Vertex3(xo + w, yo + h, 0)
        GL.TexCoord2(0, 0)
        GL.Vertex3(xo, yo + h, 0)

        GL.End()

    End Sub


    Sub loadtexture()

        ' Slot 0 is left bound for printnumberchar, which binds nothing itself.
        GL.GenTextures(textures.Length, textures) 'This generates textures.Length textures for us to use

        loadtexture(textures(0), "C:\Users\devuser\Documents\projects\HelixPile\32 Graphics3Dpilegroups\graphics3D\textures\font1_0.png")

        GL.BindTexture(TextureTarget.Texture2D, textures(0))
    End Sub

    Sub loadtexture(ByVal textureId As Integer, ByVal filename As String)
        ' GDI+ takes the path as it is (Mono's path remapping does not reach it), so the
        ' backslashes become the system's separator.
        Dim bitmap As Bitmap = New Bitmap(filename.Replace("\"c, IO.Path.DirectorySeparatorChar))
        ' Without a current OpenGL context (the GLControl stand-in has none) there is nothing to
        ' load the texture into, and a GL call would end the process.
        If OpenTK.Graphics.GraphicsContext.CurrentContext Is Nothing Then bitmap.Dispose() : Exit Sub

        ' Format32bppArgb stores the bytes as B,G,R,A in memory, which is why the upload says
        ' Bgra.
        Dim data As BitmapData = bitmap.LockBits(New System.Drawing.Rectangle(0, 0, bitmap.Width, bitmap.Height),
            ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        GL.BindTexture(TextureTarget.Texture2D, textureId)
        GL.PixelStore(PixelStoreParameter.UnpackAlignment, 1)
        GL.TexImage2D(TextureTarget.Texture2D, 0, PixelInternalFormat.Rgba, bitmap.Width, bitmap.Height, 0,
            OpenTK.Graphics.OpenGL.PixelFormat.Bgra, PixelType.UnsignedByte, data.Scan0)

        bitmap.UnlockBits(data)
        bitmap.Dispose()

        ' OpenGL's default minifying filter needs mipmaps, and none are made here. Without Linear
        ' the texture would be incomplete. These settings act on textureId because it is still
        ' bound.
        GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMinFilter, All.Linear)
        GL.TexParameter(TextureTarget.Texture2D, TextureParameterName.TextureMagFilter, All.Linear)
    End Sub
    ''' <summary>
    ''' Uploads only the first pixel row (bitmap.Width texels from Scan0) as a 1D texture. The path
    ''' is used as given, and there is no context check.
    ''' </summary>
    Public Sub LoadTexture1d(ByVal textureId As Integer, ByVal filename As String)
        Dim bitmap As Bitmap = New Bitmap(filename)
        Dim data As BitmapData = bitmap.LockBits(New System.Drawing.Rectangle(0, 0, bitmap.Width, bitmap.Height),
           ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        GL.BindTexture(TextureTarget.Texture1D, textureId)

        GL.TexParameter(TextureTarget.Texture1D, TextureParameterName.TextureMinFilter, All.Linear)
        GL.TexParameter(TextureTarget.Texture1D, TextureParameterName.TextureMagFilter, All.Linear)

        GL.TexImage1D(TextureTarget.Texture1D _
            , 0 _
            , PixelInternalFormat.Rgba _
            , bitmap.Width _
            , 0 _
            , OpenTK.Graphics.OpenGL.PixelFormat.Bgra _
            , PixelType.UnsignedByte _
            , data.Scan0)

        bitmap.UnlockBits(data)
        bitmap.Dispose()
    End Sub

    ''' <summary>
    ''' Draws one 40 by 20 quad, offset 0.05*w from (xo,yo) on both axes, shading from red on the
    ''' left edge to green on the right. With w=200, it spans (xo+10,yo+10) to (xo+50,yo+30).
    ''' </summary>
    Sub loadColorbar(xo, yo, w, h, description, minValue, MaxValue)
        GL.Begin(BeginMode.Quads)
        Dim dh As Double = 40 ' increasingHeight
        GL.Begin(BeginMode.Quads)

        GL.Color3(1, 0, 0)
        GL.Vertex3(xo + 0.05 * w, yo + 0.05 * w, 0)

        GL.Color3(0, 1, 0)
        GL.Vertex3(xo + 0.05 * w + dh, yo + 0.05 * w, 0)

        GL.Color3(0, 1, 0)
        GL.Vertex3(xo + 0.05 * w + dh, yo + 0.05 * w + dh / 2, 0)

        GL.Color3(1, 0, 0)
        GL.Vertex3(xo + 0.05 * w, yo + 0.05 * w + dh / 2, 0)

        GL.End()

        Dim textlist As New List(Of text3D)
    End Sub


End Module
