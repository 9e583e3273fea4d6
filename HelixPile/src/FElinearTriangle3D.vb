Imports System.IO

''' <summary>
''' Three-node flat shell triangle (membrane + plate) of the 3D model: slabs, helix plates and the
''' surface meshes. Stress resultants S, M, Q come per element at the four integration points
''' (index 0..3) and allocateStressesandRotate turns them into corner values (index 0..2).
''' </summary>
Public Class FElinearTriangle3D
    Public N1 As FEnode3D
    Public N2 As FEnode3D
    Public N3 As FEnode3D
    Public eleId As Integer
    Public matId As Integer
    Public xc, yc, zc As Double
    Public area As Double
    Public mass As Double
    Public normal() As Double = {0, 0, 1}
    Public Active As Boolean()

    Public S11g(3) As Double, S22g(3) As Double, S12g(3) As Double
    Public M11g(3) As Double, M22g(3) As Double, M12g(3) As Double
    Public Q1g(3) As Double, Q2g(3) As Double

    Public Sub New(ByRef N1 As FEnode3D, ByRef N2 As FEnode3D, ByRef N3 As FEnode3D)
        Me.N1 = N1 : Me.N2 = N2 : Me.N3 = N3
        xc = (N1.x + N2.x + N3.x) / 3.0 : yc = (N1.y + N2.y + N3.y) / 3.0 : zc = (N1.z + N2.z + N3.z) / 3.0
        Dim n() As Double = LinearAlgebra3D.crossproduct3D({N2.x - N1.x, N2.y - N1.y, N2.z - N1.z}, {N3.x - N1.x, N3.y - N1.y, N3.z - N1.z})
        area = Math.Sqrt(LinearAlgebra3D.dotproduct3D(n, n)) / 2
        normal = LinearAlgebra3D.norm3D(n)
    End Sub

    ''' <summary>Orders the corners so that the element normal points along dir3.</summary>
    Public Sub New(ByRef N1 As FEnode3D, ByRef N2 As FEnode3D, ByRef N3 As FEnode3D, ByVal dir3() As Double)
        Me.New(N1, N2, N3)
        If LinearAlgebra3D.dotproduct3D(normal, dir3) < 0 Then
            Me.N2 = N3 : Me.N3 = N2
            normal = {-normal(0), -normal(1), -normal(2)}
        End If
    End Sub

    ''' <summary>
    ''' Area coordinates (m1, m2, m3) of the point projected on the element plane; True when all are
    ''' within [0, 1].
    ''' </summary>
    Public Function PointInTriangle(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByRef m1 As Double, ByRef m2 As Double, ByRef m3 As Double) As Boolean
        Dim e1() As Double = {N2.x - N1.x, N2.y - N1.y, N2.z - N1.z}, e2() As Double = {N3.x - N1.x, N3.y - N1.y, N3.z - N1.z}
        Dim p() As Double = {x - N1.x, y - N1.y, z - N1.z}
        Dim d11 = LinearAlgebra3D.dotproduct3D(e1, e1), d12 = LinearAlgebra3D.dotproduct3D(e1, e2), d22 = LinearAlgebra3D.dotproduct3D(e2, e2)
        Dim dp1 = LinearAlgebra3D.dotproduct3D(p, e1), dp2 = LinearAlgebra3D.dotproduct3D(p, e2)
        Dim den As Double = d11 * d22 - d12 * d12
        If den = 0 Then Return False
        m2 = (d22 * dp1 - d12 * dp2) / den
        m3 = (d11 * dp2 - d12 * dp1) / den
        m1 = 1 - m2 - m3
        Const tol As Double = -0.000000001
        Return m1 >= tol AndAlso m2 >= tol AndAlso m3 >= tol
    End Function

    ''' <summary>Plan (x, y) version of PointInTriangle.</summary>
    Public Function PointInTriangle(ByVal x As Double, ByVal y As Double, ByRef m1 As Double, ByRef m2 As Double, ByRef m3 As Double) As Boolean
        Dim den As Double = (N2.y - N3.y) * (N1.x - N3.x) + (N3.x - N2.x) * (N1.y - N3.y)
        If den = 0 Then Return False
        m1 = ((N2.y - N3.y) * (x - N3.x) + (N3.x - N2.x) * (y - N3.y)) / den
        m2 = ((N3.y - N1.y) * (x - N3.x) + (N1.x - N3.x) * (y - N3.y)) / den
        m3 = 1 - m1 - m2
        Const tol As Double = -0.000000001
        Return m1 >= tol AndAlso m2 >= tol AndAlso m3 >= tol
    End Function

    ''' <summary>Element line of the solver input: isotropic shell E, thickness h, Poisson v, local axes dir1/dir2.</summary>
    Public Sub record(ByRef outputfile As StreamWriter, ByVal E As Double, ByVal h As Double, ByVal v As Double, ByVal dir1() As Double, ByVal dir2() As Double)
        outputfile.WriteLine("ShellTriangle3D " & eleId & " " & N1.id & " " & N2.id & " " & N3.id & " " & E & " " & v & " " & h & " " & mass & " " &
                             dir1(0) & " " & dir1(1) & " " & dir1(2) & " " & dir2(0) & " " & dir2(1) & " " & dir2(2))
    End Sub

    ''' <summary>Orthotropic shell: section areas A1, A2, A12, A13, A23 and inertias I1, I2, I12 per unit width.</summary>
    Public Sub recordOtho(ByRef outputfile As StreamWriter, ByVal E As Double, ByVal A1 As Double, ByVal A2 As Double, ByVal A12 As Double, ByVal A13 As Double, ByVal A23 As Double,
                          ByVal v As Double, ByVal v12 As Double, ByVal I1 As Double, ByVal I2 As Double, ByVal I12 As Double, ByVal dir1() As Double, ByVal dir2() As Double)
        outputfile.WriteLine("ShellTriangleOrtho3D " & eleId & " " & N1.id & " " & N2.id & " " & N3.id & " " & E & " " & A1 & " " & A2 & " " & A12 & " " & A13 & " " & A23 & " " &
                             v & " " & v12 & " " & I1 & " " & I2 & " " & I12 & " " & mass & " " & dir1(0) & " " & dir1(1) & " " & dir1(2) & " " & dir2(0) & " " & dir2(1) & " " & dir2(2))
    End Sub

    ''' <summary>Uniform load per unit area (forces and moments) lumped in thirds on the corners.</summary>
    Public Sub recordAreaLoad(ByRef outputfile As StreamWriter, ByVal qx As Double, ByVal qy As Double, ByVal qz As Double, ByVal mx As Double, ByVal my As Double, ByVal mz As Double)
        Dim a As Double = area / 3.0
        For Each n As FEnode3D In {N1, N2, N3}
            outputfile.WriteLine("pointload " & n.id & " " & qx * a & " " & qy * a & " " & qz * a & " " & mx * a & " " & my * a & " " & mz * a)
        Next
    End Sub

    Public Sub recordAreaLoadOpensees(ByRef outputfile As StreamWriter, ByVal qx As Double, ByVal qy As Double, ByVal qz As Double, ByVal mx As Double, ByVal my As Double, ByVal mz As Double)
        Dim a As Double = area / 3.0
        For Each n As FEnode3D In {N1, N2, N3}
            outputfile.WriteLine("load " & n.id & " " & qx * a & " " & qy * a & " " & qz * a & " " & mx * a & " " & my * a & " " & mz * a)
        Next
    End Sub

    ''' <summary>OpenSees elastic plate section (tag = eleId) and ShellDKGT element.</summary>
    Public Sub recordOpensees(ByRef outputfile As StreamWriter, ByVal E As Double, ByVal v As Double, ByVal h As Double)
        outputfile.WriteLine("section ElasticMembranePlateSection " & eleId & " " & E & " " & v & " " & h & " " & mass)
        outputfile.WriteLine("element ShellDKGT " & eleId & " " & N1.id & " " & N2.id & " " & N3.id & " " & eleId)
    End Sub

    ''' <summary>As recordOpensees, to file number 1.</summary>
    Public Sub recordOpensees(ByVal E As Double, ByVal v As Double, ByVal h As Double)
        PrintLine(1, "section ElasticMembranePlateSection " & eleId & " " & E & " " & v & " " & h & " " & mass)
        PrintLine(1, "element ShellDKGT " & eleId & " " & N1.id & " " & N2.id & " " & N3.id & " " & eleId)
    End Sub

    ''' <summary>
    ''' Least-squares linear fit of the four integration-point values (ShellDKGT points at area
    ''' coordinates (1/3,1/3), (0.6,0.2), (0.2,0.6), (0.2,0.2)) evaluated at the corners, then
    ''' rotation of the tensors from the element axes (x along N1-N2) to the reference axes (global X
    ''' projected on the plane, or global Y for planes normal to X).
    ''' </summary>
    Public Sub allocateStressesandRotate()
        Dim L(,) As Double = {{1 / 3, 1 / 3, 1 / 3}, {0.6, 0.2, 0.2}, {0.2, 0.6, 0.2}, {0.2, 0.2, 0.6}}
        Dim AtA(2, 2) As Double
        For k As Integer = 0 To 3
            For i As Integer = 0 To 2
                For j As Integer = 0 To 2
                    AtA(i, j) += L(k, i) * L(k, j)
                Next
            Next
        Next
        Dim fit = Function(g() As Double) As Double()
                      Dim b(2) As Double
                      For k As Integer = 0 To 3
                          For i As Integer = 0 To 2
                              b(i) += L(k, i) * g(k)
                          Next
                      Next
                      Dim r() As Double = LinearAlgebra3D.solve3x3(AtA, b)
                      Return {r(0), r(1), r(2), g(0)}
                  End Function
        S11g = fit(S11g) : S22g = fit(S22g) : S12g = fit(S12g)
        M11g = fit(M11g) : M22g = fit(M22g) : M12g = fit(M12g)
        Q1g = fit(Q1g) : Q2g = fit(Q2g)
        Dim e1() As Double = LinearAlgebra3D.norm3D({N2.x - N1.x, N2.y - N1.y, N2.z - N1.z})
        Dim e2() As Double = LinearAlgebra3D.crossproduct3D(normal, e1)
        Dim g1() As Double = If(Math.Abs(normal(0)) > 0.99, New Double() {0, 1, 0}, New Double() {1, 0, 0})
        Dim gp As Double = LinearAlgebra3D.dotproduct3D(g1, normal)
        g1 = LinearAlgebra3D.norm3D({g1(0) - gp * normal(0), g1(1) - gp * normal(1), g1(2) - gp * normal(2)})
        Dim c As Double = LinearAlgebra3D.dotproduct3D(e1, g1), s As Double = LinearAlgebra3D.dotproduct3D(e2, g1)
        For i As Integer = 0 To 3
            RotateTensor(S11g(i), S22g(i), S12g(i), c, s)
            RotateTensor(M11g(i), M22g(i), M12g(i), c, s)
            Dim q1 As Double = Q1g(i)
            Q1g(i) = c * q1 + s * Q2g(i) : Q2g(i) = -s * q1 + c * Q2g(i)
        Next
    End Sub

    Private Shared Sub RotateTensor(ByRef a11 As Double, ByRef a22 As Double, ByRef a12 As Double, ByVal c As Double, ByVal s As Double)
        Dim b11 As Double = a11 * c * c + a22 * s * s + 2 * a12 * s * c
        Dim b22 As Double = a11 * s * s + a22 * c * c - 2 * a12 * s * c
        Dim b12 As Double = (a22 - a11) * s * c + a12 * (c * c - s * s)
        a11 = b11 : a22 = b22 : a12 = b12
    End Sub
End Class
