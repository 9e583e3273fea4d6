''' <summary>
''' Stores a two-node spring with separate translational stiffnesses Kx, Ky and Kz, and writes it as
''' one input-file line listing the node ids followed by the three stiffnesses.
''' </summary>
Public Class FEspring3DOFelastic3D
    Public eleid As Integer
    Public nodei As FEnode3D
    Public nodej As FEnode3D
    Public Kx As Double
    Public Ky As Double
    Public Kz As Double
    Sub New(ByRef eleid As Integer, ByRef nodei As FEnode3D, ByRef nodej As FEnode3D, ByRef Kx As Double, ByRef Ky As Double, ByRef Kz As Double)
        Me.eleid = eleid
        Me.nodei = nodei
        Me.nodej = nodej
        Me.Kx = Kx
        Me.Ky = Ky
        Me.Kz = Kz
    End Sub
    Sub record(ByRef outputfile As System.IO.StreamWriter)
        outputfile.WriteLine("ElasticSpring3Dofs3D " & nodei.id & " " & nodej.id & " " & Kx & " " & Ky & " " & Kz)
    End Sub

End Class
