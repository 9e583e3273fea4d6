''' <summary>Displacements and rotations of one recorded node of the bridge model at one time step.</summary>
Public Class Displacement
    Public ux As Double, uy As Double, uz As Double
    Public rx As Double, ry As Double, rz As Double
End Class
