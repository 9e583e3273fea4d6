' Holds a road plan geometry and separate deck and ground vertical geometries as private state.
Imports DeepeXBim.DxRebarOptimizer


Public Class OptimizeBridge

    Private Plangeometryroad As SplineArcLength
    Private DeckVerticalGeometry As VerticalGeometry
    Private groundVerticalGeometry As VerticalGeometry
    Public Sub New()

    End Sub
    Friend Sub GirderBridge()

    End Sub
End Class
