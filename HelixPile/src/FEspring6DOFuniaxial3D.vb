''' <summary>
''' Stores a two-node spring whose six degrees of freedom each refer to a uniaxial material by id,
''' and writes it as one input-file line. uniaxialmats must hold at least six entries because record
''' reads indices 0 to 5. The array reference is stored, not copied.
''' </summary>
Public Class FEspring6DOFuniaxial3D
    Public eleid As Integer
    Public nodei As FEnode3D
    Public nodej As FEnode3D
    Public uniaxialmats() As Integer
    Public dir1(2) As Double
    Public dir2(2) As Double
    Public dir3(2) As Double
    Sub New(ByRef eleid As Integer, ByRef nodei As FEnode3D, ByRef nodej As FEnode3D, ByRef uniaxialmats() As Integer)
        Me.eleid = eleid
        Me.nodei = nodei
        Me.nodej = nodej
        Me.uniaxialmats = uniaxialmats

    End Sub
    Sub record(ByRef outputfile As System.IO.StreamWriter)
        outputfile.WriteLine("UniaxialSpring6Dofs3D " & nodei.id & " " & nodej.id & " " & uniaxialmats(0) & " " & uniaxialmats(1) & " " & uniaxialmats(2) & " " & uniaxialmats(3) & " " & uniaxialmats(4) & " " & uniaxialmats(5))
    End Sub

End Class
