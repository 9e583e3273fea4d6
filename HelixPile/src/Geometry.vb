''' <summary>
''' Rotates a 3D point in place about a centre point. It shifts the point so the centre is at the
''' origin, rotates about z, then x, then y, and shifts it back. Rotations do not commute, so
''' changing that order changes the result.
''' </summary>
Module Geometry


    ''' <summary>
    ''' The rotated coordinates come back through the ByRef x, y and z. The angles are in radians,
    ''' as Math.Sin and Math.Cos expect.
    ''' </summary>
    Public Sub rotatePointLORNETIA(ByRef x As Object, ByRef y As Object, ByRef z As Object, xc As Object, yc As Object, zc As Object, thetax As Object, thetay As Object, thetaz As Object)


        x = x - xc
        y = y - yc
        z = z - zc


        ' Rotated coordinates pass through Double, so they keep double precision.
        Dim newx, newy, newz As Double

        ' Each axis step is skipped when its angle is zero. For example, (1,0,0) with thetaz = π/2
        ' gives newx = 0 and newy = 1.
        If thetaz <> 0 Then
            newx = (x * Math.Cos(thetaz) - y * Math.Sin(thetaz))
            newy = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)

            x = newx
            y = newy
        End If

        If thetax <> 0 Then
            newy = (y * Math.Cos(thetax) - z * Math.Sin(thetax))
            newz = y * Math.Sin(thetax) + z * Math.Cos(thetax)


            z = newz
            y = newy
        End If


        If thetay <> 0 Then
            newz = (z * Math.Cos(thetay) - x * Math.Sin(thetay))
            newx = z * Math.Sin(thetay) + x * Math.Cos(thetay)

            x = newx
            z = newz

        End If

        x = x + xc
        y = y + yc
        z = z + zc


    End Sub
End Module
