' Unbraced lengths of a wall at its critical points, for the redesign of steel walls.
Partial Module MOD_Walls
    ''' <summary>
    ''' Strong axis unbraced lengths (WallUnbracedLengthTemporary.Lux, by the wall's type) at node iL of stage nL and node
    ''' iR of stage nR of wall Windex; 0 where none is found (callers then take 1).
    ''' </summary>
    Public Sub DetermineUnbracedLengthsAtWallElevation(ByRef DS As DesignSection, ByVal Windex As Integer, ByVal nL As Integer, ByVal nR As Integer,
                                                       ByVal iL As Integer, ByVal iR As Integer, ByRef LuL As Double, ByRef LuR As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        LuL = WallLuxAt(DS, Windex, nL, iL, P3)
        LuR = WallLuxAt(DS, Windex, nR, iR, P3)
    End Sub

    Private Function WallLuxAt(ByRef DS As DesignSection, ByVal Windex As Integer, ByVal n As Integer, ByVal i As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        Try
            Dim U As New WallUnbracedLengthTemporary, Wsec As Wall = DS.GetWallSection(Windex, P3)
            U.SetFromWallType(DS.Staging(Windex).Wres.RES, DS.Supports, Windex, n, DS.Staging(Windex).S(n), Wsec)
            If U.Lux IsNot Nothing AndAlso i >= 0 AndAlso i <= U.Lux.GetUpperBound(0) Then Return U.Lux(i)
        Catch ex As Exception
        End Try
        Return 0
    End Function
End Module
