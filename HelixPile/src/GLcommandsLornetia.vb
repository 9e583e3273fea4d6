Imports OpenTK
Imports OpenTK.Graphics.OpenGL

Module GLcommandsLornetia
    Public Sub graphSetupLornetia(GLcontrol1, camera, target)

        'Limpiar graficos
        GL.Clear(ClearBufferMask.ColorBufferBit)
        GL.Clear(ClearBufferMask.DepthBufferBit)

        'Define perspective
        Dim projectionMatrix As Matrix4 = Matrix4.CreatePerspectiveFieldOfView(1.04, 1.3333333333330000F, 1, 4000)
        'Define camera position
        Dim modelViewMatrix As Matrix4 = Matrix4.LookAt(camera.x, camera.y, camera.z,
                                                       target.x, target.y, target.z,
                                                       0, 0, 1)

        'Activar Matriz modifica en la Matriz de proyección
        GL.MatrixMode(MatrixMode.Projection)
        'Resetea la perspectiva
        GL.LoadIdentity()
        'Carga la matriz de proyeción y todas las ecuaciones de perspectiva
        GL.LoadMatrix(projectionMatrix)

        'Activar Matriz modifica en la de visualizacion
        GL.MatrixMode(MatrixMode.Modelview)
        'Resetea la ubicacion
        GL.LoadIdentity()
        'Regresa la matriz de vista a la del modelo
        GL.LoadMatrix(modelViewMatrix)

        GL.Viewport(0, 0, GLcontrol1.Width, GLcontrol1.Height)
        GL.Enable(EnableCap.DepthTest)
        GL.DepthFunc(DepthFunction.Less)


    End Sub
    Public Sub rotateGraphicsZLornetia(ByRef target, ByRef camera, angle)
        Dim radialvariation As New pointLornetia(0, 0, 0, 0)
        Dim radialdistance As Double = Math.Sqrt((target.x - camera.x) ^ 2 + (target.y - camera.y) ^ 2) '(radio de la camara, distancia en 3 dimensiones, en este caso solo 2
        ' Rotates the camera offset about the target in the XY plane, with degrees turned into
        ' radians. Height and distance are kept. Example: 90 degrees turns offset (10,0) into
        ' (0,10).
        radialvariation.x = Math.Cos(((angle / 360) * 2 * Math.PI)) * (camera.x - target.x) - Math.Sin(((angle / 360) * 2 * Math.PI)) * (camera.y - target.y)
        radialvariation.y = Math.Sin(((angle / 360) * 2 * Math.PI)) * (camera.x - target.x) + Math.Cos(((angle / 360) * 2 * Math.PI)) * (camera.y - target.y)
        camera.x = radialvariation.x + target.x
        camera.y = radialvariation.y + target.y


    End Sub
    Public Sub zoomInandOutLornetia(ByRef target, ByRef camera, zoom)
        Dim radialvariation As New pointLornetia(0, 0, 0, 0)

        ' Zoom scales the camera-to-target distance. 1 leaves it unchanged, 0.9 moves 10% closer,
        ' and above 1 moves away.
        camera.x = target.x - (zoom * (target.x - camera.x))
        camera.y = target.y - (zoom * (target.y - camera.y))
        camera.z = target.z - (zoom * (target.z - camera.z))
        'Version con un zoom fijo a la pantalla, zoom creciente con respecto a la camara
    End Sub
    Public Sub zoomInandOutMousePositionLornetia(ByRef target, ByRef camera, zoom, mouseX, mouseY)
        Dim radialvariation As New pointLornetia(0, 0, 0, 0)


        camera.x = target.x - (zoom * (target.x - camera.x))
        camera.y = target.y - (zoom * (target.y - camera.y))
        camera.z = target.z - (zoom * (target.z - camera.z))
        'Version con un zoom fijo a la pantalla, zoom creciente con respecto a la camara

    End Sub
    Public Sub moveXYZLornetia(ByRef camera As Object, ByRef target As Object, ByRef dx As Object, ByRef dy As Object)
        Dim L = target.x - camera.x
        Dim radialvariationx = target.y - camera.y
        Dim radialvariationy = target.z - camera.z
        ' Camera and target shift together, so the viewing direction does not change.
        target.z = target.z + dy
        camera.z = camera.z + dy
        Dim angle = 0.7
        ' Only the x moves divide by L; the y moves do not depend on it.
        If L <> 0 Then
            target.x -= (-radialvariationx) * angle / L * dx
            camera.x -= (-radialvariationx) * angle / L * dx
        End If
        target.y -= angle * dx
        camera.y -= angle * dx

    End Sub
    Public Sub printArrowToMouseLornetia(ByVal target, ByVal mousex, ByVal mousey, ByVal size, ByRef point)
        Dim projection As Matrix4
        Dim OpenTKview As Matrix4

        ' Reads the matrices back from the current GL state, so graphSetupLornetia must have run
        ' on this context first.
        GL.GetFloat(GetPName.ProjectionMatrix, projection)


        GL.GetFloat(GetPName.ModelviewMatrix, OpenTKview)

        Dim mouse As Vector2 = New Vector2(mousex, mousey)

        Dim u1 As Vector4 = UnProjectLornetia(projection, OpenTKview, size, mouse)

        point.x = u1.X
        point.y = u1.Y
        point.z = u1.Z


    End Sub
    Public Function UnProjectLornetia(ByRef projection As Matrix4, view As Matrix4, viewport As System.Drawing.Size, mouse As Vector2) As Vector4
        Dim vec As New Vector4

        ' Converts the pixel position to normalized device coordinates. Y is negated because
        ' screen Y grows downward. Example: width 800, mouse.X 400 gives 0, and mouse.Y 0 gives
        ' +1.
        vec.X = 2.0F * mouse.X / viewport.Width - 1
        vec.Y = -(2.0F * mouse.Y / viewport.Height - 1)
        ' Z 0 is mid-depth in clip space, so the result lies between the near and far planes, not
        ' on model geometry.
        vec.Z = 0
        vec.W = 1.0F

        Dim viewInv As Matrix4 = Matrix4.Invert(view)
        Dim projInv As Matrix4 = Matrix4.Invert(projection)

        ' The inverse projection runs before the inverse view (clip to eye, then eye to world).
        ' Swapping them gives a wrong point.
        Vector4.Transform(vec, projInv, vec)
        Vector4.Transform(vec, viewInv, vec)

        If vec.W > Single.Epsilon OrElse vec.W < Single.Epsilon Then
            vec.X /= vec.W
            vec.Y /= vec.W
            vec.Z /= vec.W
        End If

        Return vec
    End Function
End Module
