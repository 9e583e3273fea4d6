''' <summary>
''' Plain holder for one point location and a single three-component force, with no stages, mesh or
''' output logic.
''' </summary>
Public Class FEpointload3DOF3D
    Public x, y, z As Double 'coordinates
    Public Px, Py, Pz As Double
    Public Sub New(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef px As Double, ByRef py As Double, ByRef pz As Double)
        Me.x = x
        Me.y = y
        Me.z = z
        Me.Px = px
        Me.Py = py
        Me.Pz = pz
    End Sub

End Class
