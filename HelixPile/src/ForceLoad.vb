''' <summary>
''' Plain data holder: five load components, an x/y/z position and an integer excitation id.
''' </summary>
Friend Class ForceLoad
    Public Px, Py, Pz, Myy, Mxx As Double
    Public x, z, y As Double
    Public excitationid As Integer
End Class
