''' <summary>OpenSees nDMaterial ElasticIsotropic of a soil layer (E, Poisson v, density rho).</summary>
Public Class ndElastic
    Public tag As Integer
    Public E As Double, v As Double, rho As Double

    Public Sub New(ByVal tag As Integer, ByVal E As Double, ByVal v As Double, ByVal rho As Double)
        Me.tag = tag : Me.E = E : Me.v = v : Me.rho = rho
    End Sub

    ''' <summary>Writes the material to file number 1.</summary>
    Public Sub record()
        PrintLine(1, "nDMaterial ElasticIsotropic " & tag & " " & E & " " & v & " " & rho)
    End Sub
End Class
