''' <summary>
''' Stores one numbered element joining two FEnode3D ends, together with six Double properties. The
''' constructor fills every field and takes Ixx before Iyy, which is the reverse of the order the
''' fields are declared in.
''' </summary>
Public Class FEbeam3D
    Public eleid As Integer
    Public nodei As FEnode3D
    Public nodej As FEnode3D
    Public A As Double
    Public E As Double
    Public G As Double
    Public Iyy As Double
    Public Ixx As Double
    Public J As Double

    Public Sub New(ByRef eleid As Integer, ByRef nodei As FEnode3D, ByRef nodej As FEnode3D, ByRef A As Double, ByRef E As Double, ByRef G As Double, ByRef Ixx As Double, ByRef Iyy As Double, ByRef J As Double)
        Me.eleid = eleid
        Me.nodei = nodei
        Me.nodej = nodej
        Me.A = A
        Me.E = E
        Me.G = G
        Me.Ixx = Ixx
        Me.Iyy = Iyy
        Me.J = J
    End Sub

End Class
