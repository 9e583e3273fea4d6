Public Class FEplane3D ' plane equation is, Ax + By + Cz + D=0
    Public a As Double
    Public b As Double
    Public c As Double
    Public d As Double
    Public norm(2) As Double 'normalised components

    Sub New()
    End Sub

    ''' <summary>
    ''' The coefficients are the cross product (B-A)x(C-A), and d puts A on the plane. For example,
    ''' A=(0,0,0), B=(1,0,0) and C=(0,1,0) give a=0, b=0, c=1, d=0.
    ''' </summary>
    Sub New(ByRef Ax As Double, ByRef Ay As Double, ByRef Az As Double, ByRef Bx As Double, ByRef By As Double, ByRef Bz As Double, ByRef Cx As Double, ByRef Cy As Double, ByRef Cz As Double)
        'solution derived after substience elimination
        Me.a = (By - Ay) * (Cz - Az) - (Cy - Ay) * (Bz - Az)
        Me.b = (Bz - Az) * (Cx - Ax) - (Cz - Az) * (Bx - Ax)
        Me.c = (Bx - Ax) * (Cy - Ay) - (Cx - Ax) * (By - Ay)
        Me.d = -(Me.a * Ax + Me.b * Ay + Me.c * Az)
        ' Scaling by the largest absolute coefficient makes that coefficient +/-1, so the fixed
        ' tolerances below compare scaled residuals. For example, (2,0,4,-8) becomes
        ' (0.25,0,0.5,-1). Collinear points give all zeros, and this division then gives NaN.
        Dim absmaxval As Double = Math.Max(Math.Max(System.Math.Abs(a), System.Math.Abs(b)), Math.Max(System.Math.Abs(c), System.Math.Abs(d)))

        a /= absmaxval
        b /= absmaxval
        c /= absmaxval
        d /= absmaxval
        Dim lenght As Double = Math.Sqrt((a ^ 2) + (b ^ 2) + (c ^ 2))

        norm(0) = Me.a / lenght
        norm(1) = Me.b / lenght
        norm(2) = Me.c / lenght

    End Sub


    ''' <summary>
    ''' The 1e-5 test is on the scaled residual, not on a true distance.
    ''' </summary>
    Function IsInPlane(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Boolean
        'solution derived after substience elimination
        If (System.Math.Abs(a * x + b * y + z * c + d) <= 0.00001) Then  'changed 23/3/2015
            IsInPlane = True
        Else
            IsInPlane = False
        End If
    End Function
    ''' <summary>
    ''' Which side is 1 and which is 2 follows the order of the three points: swapping B and C
    ''' exchanges them.
    ''' </summary>
    Function SideOfPlane(ByRef x As Double, ByRef y As Double, ByRef z As Double) As Integer
        'solution derived after substitution elimination
        'returns 0 if point is on plane
        'returns 1 if point is on o left o plane in regard to the normal of plane
        '            e.g. if normal points upwards, the on the left of the normal there are smaller height values
        'returns 2 if point is on the right of a plane
        Dim ans As Double = (a * x + b * y + z * c + d)
        If (System.Math.Abs(ans) <= 0.00001) Then  'changed 23/3/2015
            SideOfPlane = 0
        ElseIf (ans < 0) Then
            SideOfPlane = 1
        ElseIf (ans > 0) Then
            SideOfPlane = 2
        End If
    End Function


    ''' <summary>
    ''' When c = 0 the message is shown, and the Double division still returns Infinity or NaN
    ''' instead of throwing.
    ''' </summary>
    Public Function getZ(ByRef x As Double, ByRef y As Double) As Double
        If c = 0 Then
            MsgBox("returned elevation on vertical plane! ")
        End If
        getZ = (-d - a * x - b * y) / c

    End Function
    ''' <summary>
    ''' Both planes are scaled the same way, so the same plane built from other points matches here.
    ''' The second branch accepts a reversed normal.
    ''' </summary>
    Public Overloads Function SamePlane(ByRef plane2 As FEplane3D) As Boolean
        Dim tol As Double = 0.0000001
        If System.Math.Abs(Me.a - plane2.a) <= tol AndAlso System.Math.Abs(Me.b - plane2.b) <= tol AndAlso System.Math.Abs(Me.c - plane2.c) <= tol AndAlso System.Math.Abs(Me.d - plane2.d) <= tol Then
            'same plane
            SamePlane = True
        ElseIf System.Math.Abs(Me.a + plane2.a) <= tol AndAlso System.Math.Abs(Me.b + plane2.b) <= tol AndAlso System.Math.Abs(Me.c + plane2.c) <= tol AndAlso System.Math.Abs(Me.d + plane2.d) <= tol Then
            'same but flip
            SamePlane = True
        Else
            Return False
        End If

    End Function
End Class
