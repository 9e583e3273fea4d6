Partial Module MODwater
    ''' <summary>Flow stencil of node (iX, jY) next to a retaining wall. The stencil works from the
    ''' nodes' own coordinates, so the standard cases (0 to 8) serve the wall's grid as well.</summary>
    Public Sub Set_StandardGWTboundary_RT_Wall(ByRef R As RT_Wall, ByRef Pw(,) As GroundWaterPoint, ByVal iX As Integer, ByVal jY As Integer, ByVal MyCase As Integer)
        Set_StandardGWTboundary(Pw, iX, jY, MyCase)
    End Sub
End Module
