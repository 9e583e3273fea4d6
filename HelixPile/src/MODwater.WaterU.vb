' Hydrostatic pore pressure at a point, from the side water level that Water_EL gives.
Partial Module MODwater
    ''' <summary>Pore pressure at (X, Y): (water level - Y) * DS.Water.g, zero above the water,
    ''' in the project's pressure units (as Water_UatXYZ converts them). Xwall picks the side:
    ''' X at or left of it reads GWT.Z, right of it GWT.Zexc, unless a custom or transient surface applies.</summary>
    Public Function Water_U(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double, ByVal Y As Double, ByVal Xwall As Double,
                            ByRef MyI As ProjectInformation, ByRef DS As DesignSection) As Double
        Dim ST As Stage = Nothing
        Try
            ST = DS.Stages(MyN)
        Catch ex As Exception
        End Try
        Dim UW As Double = If(MyI.UnitSystem > 1, 1 / MyI.ConvG, 1000)
        Return Math.Max(Water_EL(MyN, GWT, X, Xwall, ST) - Y, 0) * DS.Water.g / UW
    End Function
End Module
