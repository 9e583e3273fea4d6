''' <summary>
''' Holds a two-node axial element with an area and a modulus, and writes it as one input-file line.
''' The axial force pair N is the only element result it stores. getValue supplies values for
''' plotting, and MNQplot draws them offset along the reversed n2 axis.
''' </summary>
Public Class FEcable3D
    Public eleid As Integer
    Public nodei As FEnode3D
    Public nodej As FEnode3D
    Public A As Double
    Public E As Double
    Public N() As Double = {0.0, 0.0}
    Sub New(ByRef eleid As Integer, ByRef nodei As FEnode3D, ByRef nodej As FEnode3D, ByRef A As Double, ByRef E As Double)
        Me.eleid = eleid
        Me.nodei = nodei
        Me.nodej = nodej
        Me.A = A
        Me.E = E
    End Sub
    Sub record(ByRef outputfile As System.IO.StreamWriter)

        outputfile.WriteLine("Cable3D " & nodei.id & " " & nodej.id & " " & E & " " & A)

    End Sub
    ''' <summary>
    ''' Code 0 returns the axial end forces, and codes 1 to 5 return zeros because the element
    ''' stores no shear, torsion or moment. Codes 6 to 11 return the nodal displacements and
    ''' rotations, and other codes leave v1 and v2 unchanged.
    ''' </summary>
    Sub getValue(ByRef v1 As Double, ByRef v2 As Double, ByRef resIndex As Integer)
        If resIndex = 0 Then
            v1 = N(0)
            v2 = N(1)
        ElseIf resIndex = 1 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 2 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 3 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 4 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 5 Then
            v1 = 0
            v2 = 0
        ElseIf resIndex = 6 Then
            v1 = nodei.ux
            v2 = nodej.ux
        ElseIf resIndex = 7 Then
            v1 = nodei.uy
            v2 = nodej.uy
        ElseIf resIndex = 8 Then
            v1 = nodei.uz
            v2 = nodej.uz
        ElseIf resIndex = 9 Then
            v1 = nodei.rx
            v2 = nodej.rx
        ElseIf resIndex = 10 Then
            v1 = nodei.ry
            v2 = nodej.ry
        ElseIf resIndex = 11 Then
            v1 = nodei.rz
            v2 = nodej.rz


        End If
    End Sub
    Function MNQplot(ByRef v1 As Double, ByRef v2 As Double, ByVal off1() As Double, ByVal off2() As Double, ByRef scale As Double, ByRef resIndex As Integer, ByRef n1() As Double, ByRef n2() As Double, ByRef n3() As Double, ByRef color1 As Color, ByRef color2 As Color) As GraphicsObjectInt
        Dim vres As New GraphicsObjectInt
        Dim p1() As Double = {nodei.x + off1(0), nodei.y + off1(1), nodei.z + off1(2)}
        Dim p2() As Double = {nodej.x + off2(0), nodej.y + off2(1), nodej.z + off2(2)}
        ' The diagram is drawn along -n2, the side opposite to where the beam draws codes that use
        ' n2.
        Dim ncablez() As Double = {-n2(0), -n2(1), -n2(2)}

        Dim dp1() As Double = {nodei.x + off1(0) + v1 * scale * ncablez(0), nodei.y + off1(1) + v1 * scale * ncablez(1), nodei.z + off1(2) + v1 * scale * ncablez(2)}
        Dim dp2() As Double = {nodej.x + off2(0) + v2 * scale * ncablez(0), nodej.y + off2(1) + v2 * scale * ncablez(1), nodej.z + off2(2) + v2 * scale * ncablez(2)}


        ' The zero crossing is located as in the beam: v1=2 and v2=-2 put it at the midpoint, and
        ' two zeros take the plain branch.
        If Math.Sign(v1) = Math.Sign(v2) Then
            vres.CreateMNQ(p1, p2, dp1, dp2, color1, color2)
        Else
            Dim r = Math.Abs(v1) / (Math.Abs(v1) + Math.Abs(v2))
            Dim cp = {p1(0) + r * (p2(0) - p1(0)), p1(1) + r * (p2(1) - p1(1)), p1(2) + r * (p2(2) - p1(2))}
            vres.CreateMNQCross(p1, p2, cp, dp1, dp2, color1, color2)
        End If

        Return vres

    End Function
End Class
