''' <summary>OpenSees ElasticMembranePlateSection of the foundation plate (E, Poisson v, thickness h, density rho).</summary>
Public Class PlateElasticSection
    Public tag As Integer
    Public E As Double, v As Double, h As Double, rho As Double

    Public Sub New(ByVal tag As Integer, ByVal E As Double, ByVal v As Double, ByVal h As Double, ByVal rho As Double)
        Me.tag = tag : Me.E = E : Me.v = v : Me.h = h : Me.rho = rho
    End Sub

    ''' <summary>Writes the section to file number 1.</summary>
    Public Sub record()
        PrintLine(1, "section ElasticMembranePlateSection " & tag & " " & E & " " & v & " " & h & " " & rho)
    End Sub
End Class
