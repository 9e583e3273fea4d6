Partial Module GraphicsSubroutines
    Private HollowSquareDrawer As SteelVarSec

    ''' <summary>
    ''' 3D hollow square section (width B, wall th) at (xc, yc, zc): the SteelVarSec drawing
    ''' (DrawSection3Dhs), which depends only on its arguments.
    ''' </summary>
    Public Function DrawSection3Dhsquare(ByVal B, ByVal th, ByVal xc, ByVal yc, ByVal zc, ByVal vertexId, ByVal connectWithPrevious, ByVal thetax, ByVal thetay, ByVal thetaz, ByVal wireOffset, Optional ByVal color = 0)
        If HollowSquareDrawer Is Nothing Then HollowSquareDrawer = New SteelVarSec("HS")
        Return HollowSquareDrawer.DrawSection3Dhs(B, th, xc, yc, zc, vertexId, connectWithPrevious, thetax, thetay, thetaz, wireOffset, color)
    End Function
End Module
