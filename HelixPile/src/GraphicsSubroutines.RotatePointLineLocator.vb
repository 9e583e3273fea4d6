' Rotates a 3D point in place about a centre by up to three angles in radians, overwriting the
' caller's coordinates through ByRef.
Partial Module GraphicsSubroutines

    ''' <summary>
    ''' Shifts the point so the centre is the origin, rotates about z, then x, then y, skipping any
    ''' zero angle, and shifts back. Example: (2,1,0) about (1,1,0) with thetaz = pi/2 gives
    ''' (1,0,0), then (0,1,0), then (1,2,0).
    ''' </summary>
    Public Sub rotatePoint(ByRef x, ByRef y, ByRef z, ByVal xc, ByVal yc, ByVal zc, Optional ByVal thetax = 0, Optional ByVal thetay = 0, Optional ByVal thetaz = 0)
        x -= xc
        y -= yc
        z -= zc
        Dim newx As Double
        Dim newy As Double
        Dim newz As Double
        If thetaz <> 0 Then
            newx = x * Math.Cos(thetaz) - y * Math.Sin(thetaz)
            newy = x * Math.Sin(thetaz) + y * Math.Cos(thetaz)
            x = newx
            y = newy
        End If
        If thetax <> 0 Then
            newy = y * Math.Cos(thetax) - z * Math.Sin(thetax)
            newz = y * Math.Sin(thetax) + z * Math.Cos(thetax)
            z = newz
            y = newy
        End If
        If thetay <> 0 Then
            newz = z * Math.Cos(thetay) - x * Math.Sin(thetay)
            newx = z * Math.Sin(thetay) + x * Math.Cos(thetay)
            x = newx
            z = newz
        End If
        x += xc
        y += yc
        z += zc

    End Sub
End Module

Public Class LineLocator3Dgraphics

    Private xs As Integer
    Private ys As Integer
    Private xf As Integer
    Private yf As Integer

    Public Sub New()

    End Sub

    Public Sub generatePoints(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double,
                              ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double)


    End Sub

End Class
