Partial Module MOD_Walls
    ''' <summary>
    ''' The width of a soldier pile that takes the active pressure: the beam's flange width (its
    ''' diameter when it has no flange) in length units (ConvDX), at most the spacing S.
    ''' </summary>
    Public Function SoldierPileSact(ByRef W As Wall, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        Dim b As Double = If(W.Beam.bf > 0, W.Beam.bf, W.Beam.D) * MyI.ConvDX
        If W.S > 0 Then b = Math.Min(b, W.S)
        Return b
    End Function

    ''' <summary>
    ''' Sizes a soldier pile wall to its (new) beam: width W from the beam depth, the active width
    ''' Kr times SoldierPileSact and the passive width Kt times the active one, both at most S.
    ''' Kr and Kt are the ratios Sact / SoldierPileSact and Spass / Sact the wall had before.
    ''' </summary>
    Public Sub AutoDimSoldierPileWall(ByRef W As Wall, ByRef MyI As MODprojectInfo.ProjectInformation, ByVal Kt As Double, ByVal Kr As Double)
        W.W = W.Beam.D * MyI.ConvDX
        W.Sact = Kr * SoldierPileSact(W, MyI)
        W.Spass = Kt * W.Sact
        If W.S > 0 Then
            W.Sact = Math.Min(W.Sact, W.S)
            W.Spass = Math.Min(W.Spass, W.S)
        End If
    End Sub
End Module
