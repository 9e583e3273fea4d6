''' <summary>
''' Supplies a pressure value at any point in space and turns it into equivalent nodal forces on a
''' six-node triangular face whose area the caller computes. The base class returns zero pressure
''' and leaves Feq untouched. The constant field writes Po*area/3 into Feq(3) to Feq(5) only. The
''' linear field samples p = a*x + b*y + c*z + d at three interior points found from the six nodes,
''' then spreads each sample over all six entries. Feq needs at least six slots: indices 0 to 2 go
''' with the first three nodes and 3 to 5 with the last three.
''' </summary>
Public Class FEpressureField3D

    Public Overridable Function getP(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double


        Return 0.0#
    End Function
    Public Overridable Sub getEquivalentNodalForce(ByRef p1 As FEnode3D, ByRef p2 As FEnode3D, ByRef p3 As FEnode3D, ByRef p4 As FEnode3D, ByRef p5 As FEnode3D, ByRef p6 As FEnode3D, ByRef Feq() As Double, ByRef area As Double)


    End Sub
End Class

Public Class FEpressureField3D_Constant
    Inherits FEpressureField3D

    Private Po As Double

    Sub New(ByRef Po As Double)
        Me.Po = Po

    End Sub
    Public Overrides Function getP(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double
        Return Po
    End Function
    Public Overrides Sub getEquivalentNodalForce(ByRef p1 As FEnode3D, ByRef p2 As FEnode3D, ByRef p3 As FEnode3D, ByRef p4 As FEnode3D, ByRef p5 As FEnode3D, ByRef p6 As FEnode3D, ByRef Feq() As Double, ByRef area As Double)

        ' Feq(0) to Feq(2) are not written, so they keep whatever the caller left there. Example:
        ' Po = 10 and area = 3 put 10 into each of Feq(3), Feq(4) and Feq(5).
        Feq(3) = Po * area / 3.0#
        Feq(4) = Po * area / 3.0#
        Feq(5) = Po * area / 3.0#

    End Sub
End Class

Public Class FEpressureField3D_linear
    Inherits FEpressureField3D


    Dim a As Double
    Dim b As Double
    Dim c As Double
    Dim d As Double

    ''' <summary>
    ''' Row Nk gives node k's weight at each of the three sample points. The same rows both locate
    ''' the points in getEquivalentNodalForce and weight their pressures.
    ''' </summary>
    Dim N1() As Double = {-0.111111111, 0.222222222, -0.111111111}
    Dim N2() As Double = {-0.111111111, -0.111111111, 0.222222222}
    Dim N3() As Double = {0.222222222, -0.111111111, -0.111111111}
    Dim N4() As Double = {0.111111111, 0.444444444, 0.444444444}
    Dim N5() As Double = {0.444444444, 0.111111111, 0.444444444}
    Dim N6() As Double = {0.444444444, 0.444444444, 0.111111111}

    Dim p1() As Double = {0.166666667, 0.666666667}
    Dim p2() As Double = {0.166666667, 0.166666667}
    Dim p3() As Double = {0.666666667, 0.166666667}

    ''' <summary>
    ''' With only Po the gradient stays zero, so getP returns Po everywhere.
    ''' </summary>
    Sub New(ByRef Po As Double)

        d = Po


    End Sub

    Sub New(ByRef vo() As Double, ByRef Po As Double, ByRef DP() As Double)

        a = DP(0)
        b = DP(1)
        c = DP(2)
        ' d is chosen so the plane passes through vo with value Po. Example: vo = (1,0,0), Po = 5
        ' and DP = (2,0,0) give d = 3, so getP(1,0,0) = 5.
        d = Po - (a * vo(0) + b * vo(1) + c * vo(2))


    End Sub

    Sub New(ByRef v1() As Double, ByRef v2 As Double(), ByRef v3 As Double(), ByRef v4 As Double(), ByRef Pi As Double())


    End Sub
    Public Overrides Function getP(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double
        Return a * x + b * y + c * z + d
    End Function
    Public Overrides Sub getEquivalentNodalForce(ByRef p1 As FEnode3D, ByRef p2 As FEnode3D, ByRef p3 As FEnode3D, ByRef p4 As FEnode3D, ByRef p5 As FEnode3D, ByRef p6 As FEnode3D, ByRef Feq() As Double, ByRef area As Double)
        'p1,p2,p3,p4,p5,p5,p6 must be sorted counterclockwise

        Dim X(2) As Double
        Dim Y(2) As Double
        Dim Z(2) As Double

        Dim Per1 As Double
        Dim Per2, Per3 As Double
        ' Each sample point is the weighted sum of the six node positions, using column i of the N
        ' rows.
        For i As Integer = 0 To 2
            X(i) = N1(i) * p1.x + N2(i) * p2.x + N3(i) * p3.x + N4(i) * p4.x + N5(i) * p5.x + N6(i) * p6.x
            Y(i) = N1(i) * p1.y + N2(i) * p2.y + N3(i) * p3.y + N4(i) * p4.y + N5(i) * p5.y + N6(i) * p6.y
            Z(i) = N1(i) * p1.z + N2(i) * p2.z + N3(i) * p3.z + N4(i) * p4.z + N5(i) * p5.z + N6(i) * p6.z

        Next

        Per1 = getP(X(0), Y(0), Z(0))
        Per2 = getP(X(1), Y(1), Z(1))
        Per3 = getP(X(2), Y(2), Z(2))

        ' Each point is weighted area/3. For uniform P the N1 column sums to 0 and the N4 column to
        ' 1, so corners get 0 and midsides get P*area/3.
        Feq(0) = (Per1 * N1(0) + Per2 * N1(1) + Per3 * N1(2)) * area / 3.0#
        Feq(1) = (Per1 * N2(0) + Per2 * N2(1) + Per3 * N2(2)) * area / 3.0#
        Feq(2) = (Per1 * N3(0) + Per2 * N3(1) + Per3 * N3(2)) * area / 3.0#
        Feq(3) = (Per1 * N4(0) + Per2 * N4(1) + Per3 * N4(2)) * area / 3.0#
        Feq(4) = (Per1 * N5(0) + Per2 * N5(1) + Per3 * N5(2)) * area / 3.0#
        Feq(5) = (Per1 * N6(0) + Per2 * N6(1) + Per3 * N6(2)) * area / 3.0#

    End Sub

End Class
