''' <summary>
''' Models one four-node solid tetrahedron of a soil mesh. The constructor stores the four nodes and
''' caches their centroid and signed volume. The OpenSees routines write commands to file number 1,
''' which the caller must have opened. Vol builds the 4x4 coordinate matrix that det4 evaluates.
''' UpdateStresses adds the element's single stress state into node-indexed result arrays.
''' </summary>
Public Class FElinearTetrahedral3D
    Public N1 As FEnode3D
    Public N2 As FEnode3D
    Public N3 As FEnode3D
    Public N4 As FEnode3D
    Public wx As Double
    Public wy As Double
    Public wz As Double
    Public matId As Integer
    Public eleId As Integer
    Public xc, yc, zc As Double
    Public Kx As Double
    Public Ky As Double
    Public Kz As Double
    Public Volume As Double

    Public Active As Boolean()

    ''' <summary>
    ''' Each stress array is declared with one slot, index 0, which is the only slot UpdateStresses
    ''' reads.
    ''' </summary>
    Public Sxx(0) As Double
    Public Syy(0) As Double
    Public Szz(0) As Double
    Public Sxy(0) As Double
    Public Syz(0) As Double
    Public Szx(0) As Double

    Public Sub New(ByRef N1 As FEnode3D, ByRef N2 As FEnode3D, ByRef N3 As FEnode3D, ByRef N4 As FEnode3D)
        Me.N1 = N1
        Me.N2 = N2
        Me.N3 = N3
        Me.N4 = N4
        xc = (N1.x + N2.x + N3.x + N4.x) / 4.0
        yc = (N1.y + N2.y + N3.y + N4.y) / 4.0
        zc = (N1.z + N2.z + N3.z + N4.z) / 4.0
        ' Volume is cached here. Moving the nodes afterwards does not update it, although
        ' recordBodyloadOpensees recomputes Vol() itself.
        Volume = Vol()
    End Sub
    'Huvudstammen för Opensees

    'TCL
    'element tetrahedron <eleTag> <node1> <node2> <node3> <node4> <matTag> <bX> <bY> <bZ>
    Sub recordOpensees()
        ' Writes the element line in the TCL form shown above. It uses eleId, matId and wx, wy,
        ' wz, so these must be set before this is called.
        PrintLine(1, "element FourNodeTetrahedron " & eleId & " " & N1.id & " " & N2.id & " " & N3.id & " " & N4.id & " " & matId & " " & wx & " " & wy & " " & wz)
    End Sub

    Sub deleteOpensees()
        PrintLine(1, "remove element  " & eleId)
    End Sub



    Public Sub recordBodyloadOpensees()
        ' Lumps the total vertical body force Vol*wz equally onto the four nodes in z. For
        ' example, a volume of 1/6 with wz = -18 gives -0.75 per node.
        PrintLine(1, "load " & N1.id & " 0 0 " & Vol() * wz / 4)
        PrintLine(1, "load " & N2.id & " 0 0 " & Vol() * wz / 4)
        PrintLine(1, "load " & N3.id & " 0 0 " & Vol() * wz / 4)
        PrintLine(1, "load " & N4.id & " 0 0 " & Vol() * wz / 4)
    End Sub

    ''' <summary>
    ''' The result is the signed volume, a sixth of det [1 x y z]. Its sign depends on node
    ''' ordering. For example, nodes (0,0,0), (1,0,0), (0,1,0), (0,0,1) give a lower-triangular
    ''' matrix with determinant 1, so the volume is 1/6.
    ''' </summary>
    Function Vol()
        Dim Ae(,) As Double = {{1, N1.x, N1.y, N1.z},
                              {1, N2.x, N2.y, N2.z},
                              {1, N3.x, N3.y, N3.z},
                              {1, N4.x, N4.y, N4.z}}
        Return det4(Ae) / 6
    End Function

    ''' <summary>
    ''' Evaluates the 4x4 determinant as an explicit sum of cofactor products, with the sixteen
    ''' entries first copied into scalar locals.
    ''' </summary>
    Function det4(ByRef A(,) As Double)
        Dim a4 As Double = A(0, 0)
        Dim b4 As Double = A(1, 1)
        Dim c4 As Double = A(2, 2)
        Dim d4 As Double = A(0, 1)
        Dim e4 As Double = A(1, 0)
        Dim f4 As Double
        Dim g4 As Double
        Dim h4 As Double = A(0, 2)
        Dim i4 As Double = A(2, 0)
        f4 = A(1, 2)
        g4 = A(2, 1)
        Dim j4 As Double
        Dim k4 As Double
        Dim l4 As Double
        Dim m4 As Double
        Dim n4 As Double
        Dim o4 As Double
        Dim p4 As Double = A(3, 3)
        j4 = A(3, 0)
        k4 = A(3, 1)
        l4 = A(3, 2)
        m4 = A(0, 3)
        n4 = A(1, 3)
        o4 = A(2, 3)

        Return i4 * d4 * (f4 * p4 - l4 * n4) - c4 * d4 *
         (e4 * p4 - j4 * n4) + o4 * d4 * (e4 * l4 - j4 * f4) +
         a4 * b4 * (c4 * p4 - l4 * o4) + -(i4 * b4 * (h4 * p4 - l4 * m4)) +
         j4 * b4 * (h4 * o4 - c4 * m4) + -(a4 * g4 * (f4 * p4 - l4 * n4)) +
         h4 * g4 * (e4 * p4 - j4 * n4) + -(m4 * g4 * (e4 * l4 - j4 * f4)) +
         a4 * k4 * (f4 * o4 - c4 * n4) + -(e4 * k4 * (h4 * o4 - c4 * m4)) +
         i4 * k4 * (h4 * n4 - f4 * m4)
    End Function

    ''' <summary>
    ''' Returns the 3x3 determinant by cofactor expansion along the second column (d3, b3, g3).
    ''' </summary>
    Function det3(ByRef A(,) As Double)
        Dim a3 As Double = A(0, 0)
        Dim b3 As Double = A(1, 1)
        Dim c3 As Double = A(2, 2)
        Dim d3 As Double = A(0, 1)
        Dim e3 As Double = A(1, 0)
        Dim f3 As Double
        Dim g3 As Double
        Dim h3 As Double = A(0, 2)
        Dim i3 As Double = A(2, 0)
        f3 = A(1, 2)
        g3 = A(2, 1)

        Return -d3 * (e3 * c3 - i3 * f3) - g3 * (a3 * f3 - e3 * h3) + b3 * (a3 * c3 - i3 * h3)
    End Function

    Friend Sub UpdateStresses(ByRef SoilmeshResults As soilMediumResults3D, ByRef index() As Integer)

        ' Node ids are 1-based and the result arrays are 0-based, hence the -1. Each of the four
        ' nodes receives the element's full stress value, not a share of it.
        SoilmeshResults.sxx(N1.id - 1) += Sxx(0)
        SoilmeshResults.sxx(N2.id - 1) += Sxx(0)
        SoilmeshResults.sxx(N3.id - 1) += Sxx(0)
        SoilmeshResults.sxx(N4.id - 1) += Sxx(0)

        SoilmeshResults.syy(N1.id - 1) += Syy(0)
        SoilmeshResults.syy(N2.id - 1) += Syy(0)
        SoilmeshResults.syy(N3.id - 1) += Syy(0)
        SoilmeshResults.syy(N4.id - 1) += Syy(0)

        SoilmeshResults.szz(N1.id - 1) += Szz(0)
        SoilmeshResults.szz(N2.id - 1) += Szz(0)
        SoilmeshResults.szz(N3.id - 1) += Szz(0)
        SoilmeshResults.szz(N4.id - 1) += Szz(0)

        SoilmeshResults.txy(N1.id - 1) += Sxy(0)
        SoilmeshResults.txy(N2.id - 1) += Sxy(0)
        SoilmeshResults.txy(N3.id - 1) += Sxy(0)
        SoilmeshResults.txy(N4.id - 1) += Sxy(0)

        ' The Szx component is accumulated into txz.
        SoilmeshResults.txz(N1.id - 1) += Szx(0)
        SoilmeshResults.txz(N2.id - 1) += Szx(0)
        SoilmeshResults.txz(N3.id - 1) += Szx(0)
        SoilmeshResults.txz(N4.id - 1) += Szx(0)

        SoilmeshResults.tyz(N1.id - 1) += Syz(0)
        SoilmeshResults.tyz(N2.id - 1) += Syz(0)
        SoilmeshResults.tyz(N3.id - 1) += Syz(0)
        SoilmeshResults.tyz(N4.id - 1) += Syz(0)

        ' Counts the elements that contributed to each node, so that summed stresses can be
        ' related to the number of contributions.
        index(N1.id - 1) += 1
        index(N2.id - 1) += 1
        index(N3.id - 1) += 1
        index(N4.id - 1) += 1
    End Sub
End Class
