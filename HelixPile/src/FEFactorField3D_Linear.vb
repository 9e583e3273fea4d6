''' <summary>
''' Models a linear field f = a·x + b·y + c·z + d. The coefficients come directly from the caller,
''' from a plane fitted through three (x, y) samples, or from a gradient plus one known value.
''' getFactor then evaluates the field at any point.
''' </summary>
Public Class FEfactorField3D_Linear
    Inherits FEFactorField3D
    Public a, b, c, d As Double
    Sub New(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double)
        Me.a = a
        Me.b = b
        Me.c = c
        Me.d = d
    End Sub
    Sub New(ByRef v1() As Double, ByRef v2() As Double, ByRef v3() As Double, ByRef Fo() As Double)
        ' Only x and y of each point are used, so the fitted field is constant along z. Each row
        ' is [x, y, 1], so solving yields (a, b, d).
        Me.c = 0
        Dim mtx(2, 2), FF() As Double
        mtx(0, 0) = v1(0) : mtx(0, 1) = v1(1) : mtx(0, 2) = 1
        mtx(1, 0) = v2(0) : mtx(1, 1) = v2(1) : mtx(1, 2) = 1
        mtx(2, 0) = v3(0) : mtx(2, 1) = v3(1) : mtx(2, 2) = 1
        FF = LinearAlgebra3D.solve3x3(mtx, Fo)
        Me.a = FF(0)
        Me.b = FF(1)
        Me.d = FF(2)
    End Sub
    Sub New(ByRef dpx As Double, ByRef dpy As Double, ByRef dpz As Double, ByRef v() As Double, ByRef Fo As Double)
        a = dpx
        b = dpy
        c = dpz
        ' d makes the field equal Fo at v: gradient (1,0,0), v=(2,0,0), Fo=5 gives d=3.
        d = Fo - (a * v(0) + b * v(1) + c * v(2))
    End Sub
    Overrides Function getFactor(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Double
        Return a * x + b * y + c * z + d

    End Function

End Class
