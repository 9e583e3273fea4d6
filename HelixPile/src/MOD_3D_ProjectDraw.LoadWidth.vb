' Default plan width (in plan units) of the largest drawn wale load, as MaxLoadX uses it.
Partial Module MOD_3D_ProjectDraw
    Public Const Width_PointLoadWidth As Double = 3
End Module
