''' <summary>
''' Holds a rotational spring between two nodes and writes it as text commands. inputProperties
''' stores node numbers zero-based (node 5 becomes 4), and both writers add 1 back. record writes a
''' GroundforceHinge2D line only when nonlinearMomentRelease is set, while recordstage always writes
''' an equalDof line for DOF 2.
''' </summary>
Public Class springRelease2D
    Public ni As Integer
    Public nj As Integer
    Public Krot As Double 'spring stiffness(positive symbol of countclockwise, 1 DOF, includes both end release of 2 nodes)
    Public nonlinearMomentRelease As Boolean = False
    Public Sub inputProperties(ByRef nodes, ni, nj, krot, Inelasticrelease)
        Me.ni = ni - 1
        Me.nj = nj - 1
        Me.Krot = krot
        Me.nonlinearMomentRelease = Inelasticrelease
    End Sub
    Public Sub record(ByRef outputfile)
        If nonlinearMomentRelease Then
            outputfile.WriteLine("GroundforceHinge2D " & ni + 1 & " " & nj + 1 & " " & Krot & " -1")
        End If

    End Sub
    Public Sub recordstage(outputfile)
        outputfile.WriteLine("equalDof  " & ni + 1 & " " & nj + 1 & " 2")
    End Sub
End Class
