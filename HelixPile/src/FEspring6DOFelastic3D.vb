''' <summary>
''' Holds an elastic link between two nodes with three translational and three rotational
''' stiffnesses, and writes it to an output file as one ElasticSpring6Dofs3D line.
''' </summary>
Public Class FEspring6DOFelastic3D
    Public eleid As Integer
    Public nodei As FEnode3D
    Public nodej As FEnode3D
    Public Kx As Double
    Public Ky As Double
    Public Kz As Double
    Public Krx As Double
    Public Kry As Double
    Public Krz As Double
    ''' <summary>
    ''' Each argument is copied into its matching field and only read, so the ByRef parameters leave
    ''' the caller's variables unchanged.
    ''' </summary>
    Sub New(ByRef eleid As Integer, ByRef nodei As FEnode3D, ByRef nodej As FEnode3D, ByRef Kx As Double, ByRef Ky As Double, ByRef Kz As Double, ByRef Krx As Double, ByRef Kry As Double, ByRef Krz As Double)
        Me.eleid = eleid
        Me.nodei = nodei
        Me.nodej = nodej
        Me.Kx = Kx
        Me.Ky = Ky
        Me.Kz = Kz
        Me.Krx = Krx
        Me.Kry = Kry
        Me.Krz = Krz
    End Sub
    ''' <summary>
    ''' The doubles are joined using the current culture's format, so the decimal separator follows
    ''' the thread culture.
    ''' </summary>
    Sub record(ByRef outputfile As System.IO.StreamWriter)
        ' The line is the two node ids, then three translational and three rotational stiffnesses
        ' in that order.
        outputfile.WriteLine("ElasticSpring6Dofs3D " & nodei.id & " " & nodej.id & " " & Kx & " " & Ky & " " & Kz & " " & Krx & " " & Kry & " " & Krz)
    End Sub

End Class
