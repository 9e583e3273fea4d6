' Holds one four-corner element of a plotted mesh with per-corner and per-sample result arrays,
' and turns those results into point queries and drawings. The constructor stores the corners and
' expands the bilinear mapping into a1..a4 and b1..b4. The GetValuesAtPoint functions invert that
' mapping to blend four stored values at any model point, and PointInQuad tests whether a point
' lies in the element. allocateStressesandRotate and extrapolateToNodes both rewrite the stress,
' shear and moment arrays in place, so running either one again transforms values that were
' already transformed. The Plot methods map the corners to screen pixels and either draw the
' outline or fill it with a color gradient built from the four array entries.
Imports System.Drawing.Drawing2D

Public Class PlotterQuad

    ''' <summary>
    ''' Corners in outline order i, j, k, l, each created with z set to 0. The shape weights, the
    ''' two triangles of PointInQuad and the plotted outline all depend on this order.
    ''' </summary>
    Public Nodei As MeshNode
    Public nodej As MeshNode
    Public nodek As MeshNode
    Public nodel As MeshNode

    ''' <summary>
    ''' Per-element results indexed 0 to 3. Before extrapolateToNodes, index k belongs to sample
    ''' point k of getxiso/getyiso. Afterwards it belongs to corner i, j, k or l.
    ''' </summary>
    Public S11g(3) As Double
    Public S22g(3) As Double
    Public S12g(3) As Double
    Public M11g(3) As Double
    Public M22g(3) As Double
    Public M12g(3) As Double
    Public Q1g(3) As Double
    Public Q2g(3) As Double
    ''' <summary>
    ''' Per-corner values indexed as i, j, k, l. They are neither extrapolated nor rotated, and the
    ''' plots and GetValuesAtPointDz read them as they are.
    ''' </summary>
    Public Dx(3) As Double
    Public Dy(3) As Double
    Public Dz(3) As Double
    ''' <summary>
    ''' Per-corner values read by PlotRec and GetValuesAtPointReaction, with the same corner
    ''' indexing as Dx.
    ''' </summary>
    Public Rec(3) As Double
    Public Rx(3) As Double
    Public Ry(3) As Double
    Public Rz(3) As Double
    'Coefficients for mapping quadrilateral to rectangular element.
    Public a1 As Double
    Public b1 As Double
    Public c1 As Double
    Public d1 As Double
    Public a2 As Double
    Public b2 As Double
    Public c2 As Double
    Public d2 As Double
    Public a3 As Double
    Public b3 As Double
    Public c3 As Double
    Public d3 As Double
    Public a4 As Double
    Public b4 As Double
    Public c4 As Double
    Public d4 As Double


    ''' <summary>
    ''' Builds the four corners and expands the shape functions so that x = a1 + a2·m + a3·n +
    ''' a4·m·n and y = b1 + b2·m + b3·n + b4·m·n, where m and n run from -1 to 1 across the element.
    ''' </summary>
    Public Sub New(ByVal idi, ByVal xi, ByVal yi, ByVal idj, ByVal xj, ByVal yj, ByVal idk, ByVal xk, ByVal yk, ByVal idl, ByVal xl, ByVal yl)
        Nodei = New MeshNode(idi, xi, yi, 0)
        nodej = New MeshNode(idj, xj, yj, 0)
        nodek = New MeshNode(idk, xk, yk, 0)
        nodel = New MeshNode(idl, xl, yl, 0)

        Dim x1 As Double = Nodei.x
        Dim x2 As Double = nodej.x
        Dim x3 As Double = nodek.x
        Dim x4 As Double = nodel.x
        Dim y1 As Double = Nodei.y
        Dim y2 As Double = nodej.y
        Dim y3 As Double = nodek.y
        Dim y4 As Double = nodel.y

        ' Example: corners (0,0), (2,0), (2,1), (0,1) give a1 = 1, a2 = 1, a3 = 0, a4 = 0 and b1 =
        ' 0.5, b2 = 0, b3 = 0.5, b4 = 0, so x = 1 + m and y = 0.5 + 0.5·n. a4 and b4 are zero for
        ' any parallelogram, which makes the quadratic in the GetValuesAtPoint functions collapse
        ' to a linear one.
        a1 = x1 / 4 + x2 / 4 + x3 / 4 + x4 / 4
        a2 = x2 / 4 - x1 / 4 + x3 / 4 - x4 / 4
        a3 = x3 / 4 - x2 / 4 - x1 / 4 + x4 / 4
        a4 = x1 / 4 - x2 / 4 + x3 / 4 - x4 / 4
        b1 = y1 / 4 + y2 / 4 + y3 / 4 + y4 / 4
        b2 = y2 / 4 - y1 / 4 + y3 / 4 - y4 / 4
        b3 = y3 / 4 - y2 / 4 - y1 / 4 + y4 / 4
        b4 = y1 / 4 - y2 / 4 + y3 / 4 - y4 / 4
    End Sub

    ''' <summary>
    ''' Runs the eight stress, shear and moment extrapolations; Dx, Dy, Dz, Rec, Rx, Ry and Rz are
    ''' left alone. Each array is overwritten in place, so a second call would extrapolate corner
    ''' values again.
    ''' </summary>
    Public Sub extrapolateToNodes() 'extrapolates gauss point values to the nodes

        extrapolateM11()
        extrapolateM22()
        extrapolateM12()
        extrapolateS11()
        extrapolateS22()
        extrapolateS12()
        extrapolateQ1()
        extrapolateQ2()
    End Sub

    ''' <summary>
    ''' The four old values are copied first because every new entry reads all four. Writing
    ''' straight into M11g would feed the new M11g(0) into the three rows after it.
    ''' </summary>
    Public Sub extrapolateM11()
        Dim Mo(3) As Double
        Mo(0) = M11g(0)
        Mo(1) = M11g(1)
        Mo(2) = M11g(2)
        Mo(3) = M11g(3)

        'From Hughes

        M11g(0) = 1.866025405 * Mo(0) - 0.5 * Mo(1) + 0.133974596 * Mo(2) - 0.5 * Mo(3)
        ' Each row weights its own index by 1.866025405, its two neighbours by -0.5 and the
        ' opposite index (k+2 mod 4) by 0.133974596. The weights sum to 1, so four equal inputs
        ' come out unchanged, and input (1, 0, 0, 0) becomes (1.866025405, -0.5, 0.133974596,
        ' -0.5).
        M11g(1) = -0.5 * Mo(0) + 1.866025405 * Mo(1) - 0.5 * Mo(2) + 0.133974596 * Mo(3)
        M11g(2) = 0.133974596 * Mo(0) - 0.5 * Mo(1) + 1.866025405 * Mo(2) - 0.5 * Mo(3)
        M11g(3) = -0.5 * Mo(0) + 0.133974596 * Mo(1) - 0.5 * Mo(2) + 1.866025405 * Mo(3)

    End Sub

    ''' <summary>
    ''' Same copy-then-weight step as extrapolateM11, applied to M12g.
    ''' </summary>
    Public Sub extrapolateM12()

        Dim Mo(3) As Double
        Mo(0) = M12g(0)
        Mo(1) = M12g(1)
        Mo(2) = M12g(2)
        Mo(3) = M12g(3)

        'From Hughes

        M12g(0) = 1.866025405 * Mo(0) - 0.5 * Mo(1) + 0.133974596 * Mo(2) - 0.5 * Mo(3)
        M12g(1) = -0.5 * Mo(0) + 1.866025405 * Mo(1) - 0.5 * Mo(2) + 0.133974596 * Mo(3)
        M12g(2) = 0.133974596 * Mo(0) - 0.5 * Mo(1) + 1.866025405 * Mo(2) - 0.5 * Mo(3)
        M12g(3) = -0.5 * Mo(0) + 0.133974596 * Mo(1) - 0.5 * Mo(2) + 1.866025405 * Mo(3)

    End Sub

    ''' <summary>
    ''' Same copy-then-weight step, applied to M22g.
    ''' </summary>
    Public Sub extrapolateM22()
        Dim Mo(3) As Double
        Mo(0) = M22g(0)
        Mo(1) = M22g(1)
        Mo(2) = M22g(2)
        Mo(3) = M22g(3)

        'From Hughes

        M22g(0) = 1.866025405 * Mo(0) - 0.5 * Mo(1) + 0.133974596 * Mo(2) - 0.5 * Mo(3)
        M22g(1) = -0.5 * Mo(0) + 1.866025405 * Mo(1) - 0.5 * Mo(2) + 0.133974596 * Mo(3)
        M22g(2) = 0.133974596 * Mo(0) - 0.5 * Mo(1) + 1.866025405 * Mo(2) - 0.5 * Mo(3)
        M22g(3) = -0.5 * Mo(0) + 0.133974596 * Mo(1) - 0.5 * Mo(2) + 1.866025405 * Mo(3)

    End Sub

    ''' <summary>
    ''' Same weights, applied to S11g; the local copy is needed for the same reason as in
    ''' extrapolateM11.
    ''' </summary>
    Public Sub extrapolateS11()
        Dim So(3) As Double
        So(0) = S11g(0)
        So(1) = S11g(1)
        So(2) = S11g(2)
        So(3) = S11g(3)

        'From Hughes

        S11g(0) = 1.866025405 * So(0) - 0.5 * So(1) + 0.133974596 * So(2) - 0.5 * So(3)
        S11g(1) = -0.5 * So(0) + 1.866025405 * So(1) - 0.5 * So(2) + 0.133974596 * So(3)
        S11g(2) = 0.133974596 * So(0) - 0.5 * So(1) + 1.866025405 * So(2) - 0.5 * So(3)
        S11g(3) = -0.5 * So(0) + 0.133974596 * So(1) - 0.5 * So(2) + 1.866025405 * So(3)

    End Sub
    ''' <summary>
    ''' Same weights, applied to S12g.
    ''' </summary>
    Public Sub extrapolateS12()
        Dim So(3) As Double
        So(0) = S12g(0)
        So(1) = S12g(1)
        So(2) = S12g(2)
        So(3) = S12g(3)

        'From Hughes

        S12g(0) = 1.866025405 * So(0) - 0.5 * So(1) + 0.133974596 * So(2) - 0.5 * So(3)
        S12g(1) = -0.5 * So(0) + 1.866025405 * So(1) - 0.5 * So(2) + 0.133974596 * So(3)
        S12g(2) = 0.133974596 * So(0) - 0.5 * So(1) + 1.866025405 * So(2) - 0.5 * So(3)
        S12g(3) = -0.5 * So(0) + 0.133974596 * So(1) - 0.5 * So(2) + 1.866025405 * So(3)

    End Sub
    ''' <summary>
    ''' Same weights, applied to S22g.
    ''' </summary>
    Public Sub extrapolateS22()
        Dim So(3) As Double
        So(0) = S22g(0)
        So(1) = S22g(1)
        So(2) = S22g(2)
        So(3) = S22g(3)

        'From Hughes

        S22g(0) = 1.866025405 * So(0) - 0.5 * So(1) + 0.133974596 * So(2) - 0.5 * So(3)
        S22g(1) = -0.5 * So(0) + 1.866025405 * So(1) - 0.5 * So(2) + 0.133974596 * So(3)
        S22g(2) = 0.133974596 * So(0) - 0.5 * So(1) + 1.866025405 * So(2) - 0.5 * So(3)
        S22g(3) = -0.5 * So(0) + 0.133974596 * So(1) - 0.5 * So(2) + 1.866025405 * So(3)

    End Sub

    ''' <summary>
    ''' Same weights, applied to Q1g.
    ''' </summary>
    Public Sub extrapolateQ1()
        Dim So(3) As Double
        So(0) = Q1g(0)
        So(1) = Q1g(1)
        So(2) = Q1g(2)
        So(3) = Q1g(3)

        'From Hughes

        Q1g(0) = 1.866025405 * So(0) - 0.5 * So(1) + 0.133974596 * So(2) - 0.5 * So(3)
        Q1g(1) = -0.5 * So(0) + 1.866025405 * So(1) - 0.5 * So(2) + 0.133974596 * So(3)
        Q1g(2) = 0.133974596 * So(0) - 0.5 * So(1) + 1.866025405 * So(2) - 0.5 * So(3)
        Q1g(3) = -0.5 * So(0) + 0.133974596 * So(1) - 0.5 * So(2) + 1.866025405 * So(3)

    End Sub
    ''' <summary>
    ''' Same weights, applied to Q2g.
    ''' </summary>
    Public Sub extrapolateQ2()
        Dim So(3) As Double
        So(0) = Q2g(0)
        So(1) = Q2g(1)
        So(2) = Q2g(2)
        So(3) = Q2g(3)

        'From Hughes

        Q2g(0) = 1.866025405 * So(0) - 0.5 * So(1) + 0.133974596 * So(2) - 0.5 * So(3)
        Q2g(1) = -0.5 * So(0) + 1.866025405 * So(1) - 0.5 * So(2) + 0.133974596 * So(3)
        Q2g(2) = 0.133974596 * So(0) - 0.5 * So(1) + 1.866025405 * So(2) - 0.5 * So(3)
        Q2g(3) = -0.5 * So(0) + 0.133974596 * So(1) - 0.5 * So(2) + 1.866025405 * So(3)

    End Sub

    ''' <summary>
    ''' Splits the element along diagonal i–k into triangles (i, j, k) and (i, l, k) and tests the
    ''' point with barycentric weights in each. The tests use &gt;= 0, so a point on an edge or a
    ''' corner counts as inside. The two triangles cover the element whenever that diagonal lies
    ''' inside it, as it does for any convex outline.
    ''' </summary>
    Public Function PointInQuad(ByVal vx, ByVal vy)
        Dim l1 As Double
        Dim l2 As Double
        Dim l3 As Double

        ' l1 and l2 are the weights of corners i and j in triangle (i, j, k), and l3 is the weight
        ' of k. All three are non-negative exactly when the point is inside the triangle or on its
        ' boundary. Example with i=(0,0), j=(2,0), k=(2,1) and point (1.5, 0.25): the denominator
        ' is 2, l1 = 0.25, l2 = 0.5 and l3 = 0.25.
        l1 = ((nodej.y - nodek.y) * (vx - nodek.x) + (nodek.x - nodej.x) * (vy - nodek.y)) / ((nodej.y - nodek.y) * (Nodei.x - nodek.x) + (nodek.x - nodej.x) * (Nodei.y - nodek.y))
        l2 = ((nodek.y - Nodei.y) * (vx - nodek.x) + (Nodei.x - nodek.x) * (vy - nodek.y)) / ((nodej.y - nodek.y) * (Nodei.x - nodek.x) + (nodek.x - nodej.x) * (Nodei.y - nodek.y))
        l3 = 1 - l1 - l2
        If l1 >= 0 And l2 >= 0 And l3 >= 0 Then
            PointInQuad = True
            Exit Function
        Else
            ' Second triangle (i, l, k): these are the formulas above with l in j's place, so l2
            ' is now the weight of corner l.
            l1 = ((nodel.y - nodek.y) * (vx - nodek.x) + (nodek.x - nodel.x) * (vy - nodek.y)) / ((nodel.y - nodek.y) * (Nodei.x - nodek.x) + (nodek.x - nodel.x) * (Nodei.y - nodek.y))
            l2 = ((nodek.y - Nodei.y) * (vx - nodek.x) + (Nodei.x - nodek.x) * (vy - nodek.y)) / ((nodel.y - nodek.y) * (Nodei.x - nodek.x) + (nodek.x - nodel.x) * (Nodei.y - nodek.y))
            l3 = 1 - l1 - l2
            If l1 >= 0 And l2 >= 0 And l3 >= 0 Then
                PointInQuad = True
            Else
                PointInQuad = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Inverts the bilinear mapping. Solving the x equation gives m = (x - a1 - a3·n)/(a2 + a4·n);
    ''' putting that into the y equation gives a·n² + b·n + c = 0 with the coefficients below. The
    ''' four weights are the shape functions of corners i, j, k, l at (m, n) and sum to 1, so
    ''' M11g(0..3) is read as the value at those corners.
    ''' </summary>
    Public Function GetValuesAtPointMxx(ByVal vx, ByVal vy)
        Dim a As Double = a4 * b3 - a3 * b4
        Dim b As Double = a4 * b1 - a1 * b4 + a2 * b3 - a3 * b2 + vx * b4 - vy * a4
        Dim c As Double = a2 * b1 - a1 * b2 + vx * b2 - vy * a2
        Dim d As Double
        Dim e As Double
        Dim f As Double

        ' Only the root with +Sqrt is taken. When a is zero the equation is linear in n.
        Dim n As Double = If(a = 0, -c / b, (-b + Math.Sqrt(b ^ 2 - 4 * a * c)) / (2 * a))
        ' Example on the (0,0)-(2,0)-(2,1)-(0,1) element at point (1.5, 0.75): a = 0, b = 0.5 and
        ' c = -0.25, so n = 0.5 and m = 0.5, and the weights are 0.0625, 0.1875, 0.5625 and
        ' 0.1875. If b² - 4ac is negative, Math.Sqrt returns NaN and so does the result.
        Dim m As Double = (vx - a1 - a3 * n) / (a2 + a4 * n)
        ' This l1 is the shape weight of corner i, not a triangle weight as in PointInQuad; d, e
        ' and f are the weights of corners j, k and l.
        Dim l1 As Double = (1 - m) * (1 - n) / 4
        d = (1 + m) * (1 - n) / 4
        e = (1 + m) * (1 + n) / 4
        f = (1 - m) * (1 + n) / 4
        GetValuesAtPointMxx = l1 * M11g(0) + d * M11g(1) + e * M11g(2) + f * M11g(3)
    End Function
    ''' <summary>
    ''' Same inversion and weights as GetValuesAtPointMxx, blending M22g instead.
    ''' </summary>
    Public Function GetValuesAtPointMyy(ByVal vx, ByVal vy)
        Dim a As Double = a4 * b3 - a3 * b4
        Dim b As Double = a4 * b1 - a1 * b4 + a2 * b3 - a3 * b2 + vx * b4 - vy * a4
        Dim c As Double = a2 * b1 - a1 * b2 + vx * b2 - vy * a2
        Dim d As Double
        Dim e As Double
        Dim f As Double

        Dim n As Double = If(a = 0, -c / b, (-b + Math.Sqrt(b ^ 2 - 4 * a * c)) / (2 * a))
        Dim m As Double = (vx - a1 - a3 * n) / (a2 + a4 * n)
        Dim l1 As Double = (1 - m) * (1 - n) / 4
        d = (1 + m) * (1 - n) / 4
        e = (1 + m) * (1 + n) / 4
        f = (1 - m) * (1 + n) / 4
        GetValuesAtPointMyy = l1 * M22g(0) + d * M22g(1) + e * M22g(2) + f * M22g(3)
    End Function
    ''' <summary>
    ''' Same inversion, blending Q1g.
    ''' </summary>
    Public Function GetValuesAtPointqx(ByVal vx, ByVal vy)
        Dim a As Double = a4 * b3 - a3 * b4
        Dim b As Double = a4 * b1 - a1 * b4 + a2 * b3 - a3 * b2 + vx * b4 - vy * a4
        Dim c As Double = a2 * b1 - a1 * b2 + vx * b2 - vy * a2
        Dim d As Double
        Dim e As Double
        Dim f As Double

        Dim n As Double = If(a = 0, -c / b, (-b + Math.Sqrt(b ^ 2 - 4 * a * c)) / (2 * a))
        Dim m As Double = (vx - a1 - a3 * n) / (a2 + a4 * n)
        Dim l1 As Double = (1 - m) * (1 - n) / 4
        d = (1 + m) * (1 - n) / 4
        e = (1 + m) * (1 + n) / 4
        f = (1 - m) * (1 + n) / 4
        GetValuesAtPointqx = l1 * Q1g(0) + d * Q1g(1) + e * Q1g(2) + f * Q1g(3)
    End Function
    ''' <summary>
    ''' Same inversion, blending Q2g.
    ''' </summary>
    Public Function GetValuesAtPointqy(ByVal vx, ByVal vy)
        Dim a As Double = a4 * b3 - a3 * b4
        Dim b As Double = a4 * b1 - a1 * b4 + a2 * b3 - a3 * b2 + vx * b4 - vy * a4
        Dim c As Double = a2 * b1 - a1 * b2 + vx * b2 - vy * a2
        Dim d As Double
        Dim e As Double
        Dim f As Double

        Dim n As Double = If(a = 0, -c / b, (-b + Math.Sqrt(b ^ 2 - 4 * a * c)) / (2 * a))
        Dim m As Double = (vx - a1 - a3 * n) / (a2 + a4 * n)
        Dim l1 As Double = (1 - m) * (1 - n) / 4
        d = (1 + m) * (1 - n) / 4
        e = (1 + m) * (1 + n) / 4
        f = (1 - m) * (1 + n) / 4
        GetValuesAtPointqy = l1 * Q2g(0) + d * Q2g(1) + e * Q2g(2) + f * Q2g(3)
    End Function

    ''' <summary>
    ''' Same inversion, blending Dz, which holds corner values without any extrapolation step.
    ''' </summary>
    Public Function GetValuesAtPointDz(ByVal vx, ByVal vy)
        Dim a As Double = a4 * b3 - a3 * b4
        Dim b As Double = a4 * b1 - a1 * b4 + a2 * b3 - a3 * b2 + vx * b4 - vy * a4
        Dim c As Double = a2 * b1 - a1 * b2 + vx * b2 - vy * a2
        Dim d As Double
        Dim e As Double
        Dim f As Double

        Dim n As Double = If(a = 0, -c / b, (-b + Math.Sqrt(b ^ 2 - 4 * a * c)) / (2 * a))
        Dim m As Double = (vx - a1 - a3 * n) / (a2 + a4 * n)
        Dim l1 As Double = (1 - m) * (1 - n) / 4
        d = (1 + m) * (1 - n) / 4
        e = (1 + m) * (1 + n) / 4
        f = (1 - m) * (1 + n) / 4
        GetValuesAtPointDz = l1 * Dz(0) + d * Dz(1) + e * Dz(2) + f * Dz(3)
    End Function

    ''' <summary>
    ''' Same inversion, blending the Rec corner values.
    ''' </summary>
    Public Function GetValuesAtPointReaction(ByVal vx, ByVal vy)
        Dim a As Double = a4 * b3 - a3 * b4
        Dim b As Double = a4 * b1 - a1 * b4 + a2 * b3 - a3 * b2 + vx * b4 - vy * a4
        Dim c As Double = a2 * b1 - a1 * b2 + vx * b2 - vy * a2
        Dim d As Double
        Dim e As Double
        Dim f As Double

        Dim n As Double = If(a = 0, -c / b, (-b + Math.Sqrt(b ^ 2 - 4 * a * c)) / (2 * a))
        Dim m As Double = (vx - a1 - a3 * n) / (a2 + a4 * n)
        Dim l1 As Double = (1 - m) * (1 - n) / 4
        d = (1 + m) * (1 - n) / 4
        e = (1 + m) * (1 + n) / 4
        f = (1 - m) * (1 + n) / 4
        GetValuesAtPointReaction = l1 * Rec(0) + d * Rec(1) + e * Rec(2) + f * Rec(3)
    End Function
    ''' <summary>
    ''' Returns the model x of sample point i by evaluating the four shape functions there; i must
    ''' be 0 to 3, or the array index throws IndexOutOfRangeException. Example on the
    ''' (0,0)-(2,0)-(2,1)-(0,1) element: point 0 has weights of about 0.622, 0.167, 0.045 and 0.167,
    ''' which give x ≈ 0.423.
    ''' </summary>
    Public Function getxiso(ByVal i)
        Dim eta(3) As Double

        ' The sample points run (-,-), (+,-), (+,+), (-,+) in local coordinates, the same order as
        ' the corners. This is why the extrapolation weights sample k most heavily for corner k.
        Dim xi() As Double = {-0.577350269, 0.577350269, 0.577350269, -0.577350269}
        eta(0) = -0.577350269
        eta(1) = -0.577350269
        eta(2) = 0.577350269
        eta(3) = 0.577350269
        Dim vxi As Double = xi(i)
        Dim veta As Double = eta(i)
        Dim l1 As Double = (1 - vxi) * (1 - veta) / 4
        Dim l2 As Double = (1 + vxi) * (1 - veta) / 4
        Dim l3 As Double = (1 + vxi) * (1 + veta) / 4
        Dim l4 As Double = (1 - vxi) * (1 + veta) / 4

        Return l1 * Nodei.x + l2 * nodej.x + l3 * nodek.x + l4 * nodel.x
    End Function

    ''' <summary>
    ''' Same evaluation for y. For sample point 0 of the example element, the weights above give y ≈
    ''' 0.211.
    ''' </summary>
    Public Function getyiso(ByVal i)
        Dim eta(3) As Double

        Dim xi() As Double = {-0.577350269, 0.577350269, 0.577350269, -0.577350269}
        eta(0) = -0.577350269
        eta(1) = -0.577350269
        eta(2) = 0.577350269
        eta(3) = 0.577350269
        Dim vxi As Double = xi(i)
        Dim veta As Double = eta(i)
        Dim l1 As Double = (1 - vxi) * (1 - veta) / 4
        Dim l2 As Double = (1 + vxi) * (1 - veta) / 4
        Dim l3 As Double = (1 + vxi) * (1 + veta) / 4
        Dim l4 As Double = (1 - vxi) * (1 + veta) / 4

        Return l1 * Nodei.y + l2 * nodej.y + l3 * nodek.y + l4 * nodel.y
    End Function

    ''' <summary>
    ''' Rotates the stresses, shears and moments at each of the four sample points by one angle and
    ''' writes the results back into the same arrays. The angle is taken from the axis running from
    ''' the midpoint of edge i–l to the midpoint of edge j–k, and calling the method twice rotates
    ''' twice.
    ''' </summary>
    Public Sub allocateStressesandRotate()
        Dim xi() As Double = {-0.577350269, 0.577350269, 0.577350269, -0.577350269}
        Dim eta() As Double = {-0.577350269, -0.577350269, 0.577350269, 0.577350269}

        ' cc and ss are twice that axis vector: (xj + xk) - (xi + xl), and the same for y.
        Dim cc As Double = nodek.x + nodej.x - nodel.x - Nodei.x
        Dim ss As Double = nodek.y + nodej.y - nodel.y - Nodei.y
        cc = cc / Math.Sqrt(cc ^ 2 + ss ^ 2)
        ' Dividing by a positive root keeps the sign of ss, and below rot uses only cc and that
        ' sign.
        ss = ss / Math.Sqrt(cc ^ 2 + ss ^ 2)
        ' The sign of ss makes the angle negative when the axis points below the x axis, so rot
        ' lies in (-pi, pi].
        Dim rot = If(ss < 0, -1, 1) * Math.Acos(cc)

        Dim xmo(2, 1) As Double
        xmo(1, 1) = cc
        xmo(2, 1) = ss

        ' Example: i=(0,0), j=(2,0), k=(2,1), l=(0,1) gives cc = 1, ss = 0 and rot = 0, the
        ' identity. i=(0,0), j=(0,2), k=(-1,2), l=(-1,0) gives cc = 0, ss = 1 and rot = π/2. Only
        ' indices 1 to 3 are filled, so row and column 0 stay zero.
        Dim rotMat(3, 3) As Double
        rotMat(1, 1) = Math.Cos(rot)
        rotMat(1, 2) = -Math.Sin(rot)
        rotMat(2, 1) = Math.Sin(rot)
        rotMat(2, 2) = Math.Cos(rot)
        rotMat(3, 3) = 1

        ' Each pass handles sample point k on its own, using the same rotMat for all four points.
        For k = 0 To 3

            ' s is declared inside the loop, so nothing from the previous point carries over.
            ' Cells (3, 1), (3, 2) and (3, 3) are never set and stay zero.
            Dim s(3, 3) As Double
            s(1, 1) = S11g(k)
            s(2, 2) = S22g(k)
            s(1, 2) = S12g(k)
            s(2, 1) = S12g(k)
            ' Shear values sit in the third column only and are read back from the same cells.
            s(1, 3) = Q1g(k)
            s(2, 3) = Q2g(k)
            Dim tmp
            Dim tmp2
            Dim tmp3
            Dim tmp4
            ' tmp3 is multiplyMatrix(multiplyMatrix(rotMat, s), TransposeMatrix(rotMat)) for the
            ' stress and shear set. It must be complete before s is overwritten with moments.
            tmp = (multiplyMatrix(rotMat, s))
            tmp2 = TransposeMatrix(rotMat)
            tmp3 = (multiplyMatrix(tmp, tmp2))
            ' The moments reuse s with the shear cells cleared, so the moment product carries no
            ' shear terms. tmp and tmp2 swap roles in the second product.
            s(1, 1) = M11g(k)
            s(2, 2) = M22g(k)
            s(1, 2) = M12g(k)
            s(2, 1) = M12g(k)
            s(1, 3) = 0
            s(2, 3) = 0
            tmp2 = (multiplyMatrix(rotMat, s))
            tmp = TransposeMatrix(rotMat)
            tmp4 = (multiplyMatrix(tmp2, tmp))

            ' Index k of every array is overwritten only after both products are done. S12g and
            ' M12g take the (1, 2) entry, and Q1g and Q2g take the third column.
            S11g(k) = tmp3(1, 1)
            S22g(k) = tmp3(2, 2)
            S12g(k) = tmp3(1, 2)
            Q1g(k) = tmp3(1, 3)
            Q2g(k) = tmp3(2, 3)
            M11g(k) = tmp4(1, 1)
            M22g(k) = tmp4(2, 2)
            M12g(k) = tmp4(1, 2)
        Next
    End Sub

    ''' <summary>
    ''' Draws the undeformed outline in black. Model x maps to Myxo + (x - Myg.Xmin)·Sclp and model
    ''' y to Myyo + (Myg.Ymax - y)·Sclp, flipping y because screen y grows downward. With Myxo =
    ''' Myyo = 10, Xmin = 0, Ymax = 1 and Sclp = 50, corner (2, 0) lands at pixel (110, 60); Point
    ''' fields are integers, so results are rounded to whole pixels.
    ''' </summary>
    Public Sub PlotOriginal(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g)

        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        ' AddLines joins the corners in order, and CloseFigure adds the edge from l back to i. The
        ' Using block disposes the path once it is drawn.
        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            g.DrawPath(Pens.Black, gp)
        End Using

    End Sub

    ''' <summary>
    ''' Uses the same mapping, but each corner first moves by scale times its Dx and Dy value; Dy is
    ''' subtracted inside the bracket because of the y flip. Example: scale 100 and Dx(1) = 0.01
    ''' shift corner j one model unit to the right, which is Sclp pixels.
    ''' </summary>
    Public Sub PlotDeformedMesh(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal scale)

        Dim tps(3) As Point

        tps(0).X = Myxo + (Nodei.x + scale * Dx(0) - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y - scale * Dy(0)) * Sclp
        tps(1).X = Myxo + (nodej.x + scale * Dx(1) - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y - scale * Dy(1)) * Sclp
        tps(2).X = Myxo + (nodek.x + scale * Dx(2) - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y - scale * Dy(2)) * Sclp
        tps(3).X = Myxo + (nodel.x + scale * Dx(3) - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y - scale * Dy(3)) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            g.DrawPath(Pens.SlateGray, gp)
        End Using

    End Sub

    ''' <summary>
    ''' Fills the undeformed outline with a gradient. Each corner takes Coloring.getColor of its Dx
    ''' value within dxmin..dxmax, and the centre takes the color of the four values' mean; corner
    ''' values 1, 2, 3 and 6 give a centre value of 3.
    ''' </summary>
    Public Sub PlotDx(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal dxmin, ByVal dxmax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            ' PathGradientBrush gives SurroundColors to the path points in order, so surc(0..3)
            ' must stay in corner order i, j, k, l. Any exception from the brush or the fill is
            ' caught and dropped, which leaves this element unfilled while the rest of the mesh
            ' still draws.
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(Dx(0), dxmin, dxmax, False)
                    surc(1) = Coloring.getColor(Dx(1), dxmin, dxmax, False)
                    surc(2) = Coloring.getColor(Dx(2), dxmin, dxmax, False)
                    surc(3) = Coloring.getColor(Dx(3), dxmin, dxmax, False)
                    br.CenterColor = Coloring.getColor((Dx(0) + Dx(1) + Dx(2) + Dx(3)) / 4, dxmin, dxmax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Same gradient fill as PlotDx, using Dy within dymin..dymax.
    ''' </summary>
    Public Sub PlotDy(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal dymin, ByVal dymax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(Dy(0), dymin, dymax, False)
                    surc(1) = Coloring.getColor(Dy(1), dymin, dymax, False)
                    surc(2) = Coloring.getColor(Dy(2), dymin, dymax, False)
                    surc(3) = Coloring.getColor(Dy(3), dymin, dymax, False)
                    br.CenterColor = Coloring.getColor((Dy(0) + Dy(1) + Dy(2) + Dy(3)) / 4, dymin, dymax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Same gradient fill, using Dz. This is the only plot that passes True as getColor's last
    ''' argument.
    ''' </summary>
    Public Sub PlotDz(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal dzmin, ByVal dzmax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(Dz(0), dzmin, dzmax, True)
                    surc(1) = Coloring.getColor(Dz(1), dzmin, dzmax, True)
                    surc(2) = Coloring.getColor(Dz(2), dzmin, dzmax, True)
                    surc(3) = Coloring.getColor(Dz(3), dzmin, dzmax, True)
                    br.CenterColor = Coloring.getColor((Dz(0) + Dz(1) + Dz(2) + Dz(3)) / 4, dzmin, dzmax, True)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Gradient fill that colors corner k with S11g(k), so by this point the array should hold
    ''' corner values from extrapolateToNodes.
    ''' </summary>
    Public Sub PlotS11(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal S11min, ByVal S11max)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(S11g(0), S11min, S11max, False)
                    surc(1) = Coloring.getColor(S11g(1), S11min, S11max, False)
                    surc(2) = Coloring.getColor(S11g(2), S11min, S11max, False)
                    surc(3) = Coloring.getColor(S11g(3), S11min, S11max, False)
                    br.CenterColor = Coloring.getColor((S11g(0) + S11g(1) + S11g(2) + S11g(3)) / 4, S11min, S11max, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub

    ''' <summary>
    ''' Same fill as PlotS11, using S22g within Smin..Smax.
    ''' </summary>
    Public Sub PlotS22(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal Smin, ByVal Smax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(S22g(0), Smin, Smax, False)
                    surc(1) = Coloring.getColor(S22g(1), Smin, Smax, False)
                    surc(2) = Coloring.getColor(S22g(2), Smin, Smax, False)
                    surc(3) = Coloring.getColor(S22g(3), Smin, Smax, False)
                    br.CenterColor = Coloring.getColor((S22g(0) + S22g(1) + S22g(2) + S22g(3)) / 4, Smin, Smax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Same fill, using S12g.
    ''' </summary>
    Public Sub PlotS12(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal Smin, ByVal Smax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(S12g(0), Smin, Smax, False)
                    surc(1) = Coloring.getColor(S12g(1), Smin, Smax, False)
                    surc(2) = Coloring.getColor(S12g(2), Smin, Smax, False)
                    surc(3) = Coloring.getColor(S12g(3), Smin, Smax, False)
                    br.CenterColor = Coloring.getColor((S12g(0) + S12g(1) + S12g(2) + S12g(3)) / 4, Smin, Smax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Same fill, using M11g as corner values.
    ''' </summary>
    Public Sub Plotm11(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal Smin, ByVal Smax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color

                    surc(0) = Coloring.getColor(M11g(0), Smin, Smax, False)
                    surc(1) = Coloring.getColor(M11g(1), Smin, Smax, False)
                    surc(2) = Coloring.getColor(M11g(2), Smin, Smax, False)
                    surc(3) = Coloring.getColor(M11g(3), Smin, Smax, False)
                    br.CenterColor = Coloring.getColor((M11g(0) + M11g(1) + M11g(2) + M11g(3)) / 4, Smin, Smax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Same fill, using M22g.
    ''' </summary>
    Public Sub Plotm22(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal Smin, ByVal Smax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(M22g(0), Smin, Smax, False)
                    surc(1) = Coloring.getColor(M22g(1), Smin, Smax, False)
                    surc(2) = Coloring.getColor(M22g(2), Smin, Smax, False)
                    surc(3) = Coloring.getColor(M22g(3), Smin, Smax, False)
                    br.CenterColor = Coloring.getColor((M22g(0) + M22g(1) + M22g(2) + M22g(3)) / 4, Smin, Smax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Same fill, using M12g.
    ''' </summary>
    Public Sub Plotm12(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal Smin, ByVal Smax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(M12g(0), Smin, Smax, False)
                    surc(1) = Coloring.getColor(M12g(1), Smin, Smax, False)
                    surc(2) = Coloring.getColor(M12g(2), Smin, Smax, False)
                    surc(3) = Coloring.getColor(M12g(3), Smin, Smax, False)
                    br.CenterColor = Coloring.getColor((M12g(0) + M12g(1) + M12g(2) + M12g(3)) / 4, Smin, Smax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Same fill, using Q1g.
    ''' </summary>
    Public Sub PlotQ1(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal Smin, ByVal Smax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(Q1g(0), Smin, Smax, False)
                    surc(1) = Coloring.getColor(Q1g(1), Smin, Smax, False)
                    surc(2) = Coloring.getColor(Q1g(2), Smin, Smax, False)
                    surc(3) = Coloring.getColor(Q1g(3), Smin, Smax, False)
                    br.CenterColor = Coloring.getColor((Q1g(0) + Q1g(1) + Q1g(2) + Q1g(3)) / 4, Smin, Smax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Same fill, using Q2g.
    ''' </summary>
    Public Sub PlotQ2(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal Smin, ByVal Smax)
        Dim tps(3) As Point
        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(Q2g(0), Smin, Smax, False)
                    surc(1) = Coloring.getColor(Q2g(1), Smin, Smax, False)
                    surc(2) = Coloring.getColor(Q2g(2), Smin, Smax, False)
                    surc(3) = Coloring.getColor(Q2g(3), Smin, Smax, False)
                    br.CenterColor = Coloring.getColor((Q2g(0) + Q2g(1) + Q2g(2) + Q2g(3)) / 4, Smin, Smax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
    ''' <summary>
    ''' Same fill, using the Rec corner values within recmin..recmax.
    ''' </summary>
    Public Sub PlotRec(ByVal Myxo, ByVal Myyo, ByVal Myg, ByVal Sclp, ByVal g, ByVal recmin, ByVal recmax)
        Dim tps(3) As Point

        tps(0).X = Myxo + (Nodei.x - Myg.Xmin) * Sclp
        tps(0).Y = Myyo + (Myg.Ymax - Nodei.y) * Sclp
        tps(1).X = Myxo + (nodej.x - Myg.Xmin) * Sclp
        tps(1).Y = Myyo + (Myg.Ymax - nodej.y) * Sclp
        tps(2).X = Myxo + (nodek.x - Myg.Xmin) * Sclp
        tps(2).Y = Myyo + (Myg.Ymax - nodek.y) * Sclp
        tps(3).X = Myxo + (nodel.x - Myg.Xmin) * Sclp
        tps(3).Y = Myyo + (Myg.Ymax - nodel.y) * Sclp

        Using gp As New GraphicsPath()
            gp.AddLines(tps)
            gp.CloseFigure()
            Try
                Using br As New PathGradientBrush(gp)
                    Dim surc(3) As Color
                    surc(0) = Coloring.getColor(Rec(0), recmin, recmax, False)
                    surc(1) = Coloring.getColor(Rec(1), recmin, recmax, False)
                    surc(2) = Coloring.getColor(Rec(2), recmin, recmax, False)
                    surc(3) = Coloring.getColor(Rec(3), recmin, recmax, False)
                    br.CenterColor = Coloring.getColor((Rec(0) + Rec(1) + Rec(2) + Rec(3)) / 4, recmin, recmax, False)
                    br.SurroundColors = surc
                    g.FillPath(br, gp)
                End Using
            Catch ex As Exception
            End Try
        End Using

    End Sub
End Class
