Option Explicit On
''' <summary>
''' Segment between (x1,y1,z1) and (x2,y2,z2). The onx, ony and onz flags mark axes along which both
''' ends share a coordinate.
''' </summary>
Public Class FEline3D
    'define a line segment on Cartesian 3D coordinate (y is up)
    Private x1 As Double
    Private y1 As Double
    Private x2 As Double
    Private y2 As Double
    Private z1 As Double
    Private z2 As Double
    Private onx As Boolean
    Private ony As Boolean
    Private onz As Boolean
    ''' <summary>
    ''' One tolerance serves three roles: the constant-coordinate check, the cross-product threshold
    ''' multiplied by the extent, and the 0..1 parameter bounds.
    ''' </summary>
    Private tol As Double = 0.00001
    Private maxXY As Double
    Private maxYZ As Double
    Private maxXZ As Double

    Sub New(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double)
        Me.x1 = x1
        Me.y1 = y1
        Me.z1 = z1
        Me.x2 = x2
        Me.y2 = y2
        Me.z2 = z2

        ' A difference below 1e-10 counts as a constant x. The cross-product tests that involve a
        ' constant axis are then skipped.
        If System.Math.Abs(x1 - x2) < 0.0000000001 Then  ' line from 1 to 2 is on the Y-Z (face YZ constant) ty (note plane YZ)
            Me.onx = True
        End If

        If System.Math.Abs(y1 - y2) < 0.0000000001 Then  ' line from 1 to 2 is on the X-Z (face XZ constant) ty (note plane ZX)
            Me.ony = True
        End If

        If System.Math.Abs(z1 - z2) < 0.0000000001 Then  ' line from 1 to 2 is on the X-Y (face Y constant)
            Me.onz = True
        End If

        ' These are the largest extents per pair of axes. A pair whose extent is zero has both
        ' flags set, so its tolerance threshold is never reached.
        Me.maxXY = Math.Max(System.Math.Abs(x2 - x1), System.Math.Abs(y2 - y1))
        Me.maxYZ = Math.Max(System.Math.Abs(z2 - z1), System.Math.Abs(y2 - y1))
        Me.maxXZ = Math.Max(System.Math.Abs(x2 - x1), System.Math.Abs(z2 - z1))


    End Sub


    Function getSegmentLength() As Double
        'given the that the segment is 3D line I just make it easier for myself and just use the pythagorian theorem in 3D

        getSegmentLength = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2 + (z2 - z1) ^ 2)

    End Function



    ''' <summary>
    ''' Tests whether a point lies on the infinite line, including points beyond the ends. For
    ''' example, on (0,0,0)-(2,2,0) the point (1,1,0) gives an xy cross product of 0 and passes. The
    ''' point (1,1.1,0) gives 0.2, which exceeds 1e-5*2, so it fails.
    ''' </summary>
    Public Function isInLine(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double) As Boolean
        'given the coordinates of a point it checks whether it falls on the current line (segment)
        '(xp, yp, zp) are the coordinates of the point
        'the line is defined by the coordinates of its starting (x1,y1,z1) and endpoint (x2,y2,z2)

        'assume that line is given by y=ax+bz+c (b mostly 0)
        'condition that lines is parallel to one of the Y-X, Y-Z, X-Z plane (face), check which and assume isinline there

        'condition to be in line is that it has equal ratios
        'see
        '1. http://stackoverflow.com/questions/11907947/how-to-check-if-a-point-lies-on-a-line-between-2-other-points/11911865#11911865
        'for more info refer to: http://en.wikipedia.org/wiki/Linear_interpolation



        If onx AndAlso System.Math.Abs(xp - x1) > tol Then  ' check onX.. to avoid division by 0
            'line  123 is on plane YX (no plane YZ)
            isInLine = False
        ElseIf ony AndAlso System.Math.Abs(yp - y1) > tol Then
            'line 123 is on the plane YX (if on plane XY then face in constant while if on plane YX then normal to z constant)
            isInLine = False
        ElseIf onz AndAlso System.Math.Abs(zp - z1) > tol Then
            'line 123 is on the plane ZY  (if on plane YX then normal to z constant and if on YZ then is o plane x=constant)
            isInLine = False
        ElseIf Not (onx) And Not (ony) AndAlso System.Math.Abs((xp - x1) * (y2 - y1) - (yp - y1) * (x2 - x1)) > (tol * maxXY) Then
            'line 123 decides on plane XY (normal to z when plane X-Y constant, face in Z when plane is X-Z.
            'best not to check the db value to 0 (given double floating point point may be slightly different)
            'However, I note that if I tolerate any distance when the total value
            'so perform (left_side/right_side -1) = small value (e.g E-08) (scalar value rather than distance value)
            ' I need to make db such that it tolerates dlt distance. This is the length of the line (segment)
            isInLine = False

        ElseIf Not (onx) And Not (onz) AndAlso System.Math.Abs((xp - x1) * (z2 - z1) - (zp - z1) * (x2 - x1)) > (tol * maxXZ) Then
            'line 123 is on plane XZ (normal to y when both x and z are not constant)
            isInLine = False

        ElseIf Not (onz) And Not (ony) AndAlso System.Math.Abs((zp - z1) * (y2 - y1) - (yp - y1) * (z2 - z1)) > (tol * maxYZ) Then
            'line 123 is on plane YZ (normal to x when both y and z are not constant)
            isInLine = False

        Else
            isInLine = True
        End If


    End Function


    ''' <summary>
    ''' The parameter is taken along the first axis that varies and is accepted in [-tol, 1+tol].
    ''' For example, on x 0..2, xp=1 gives 0.5. A zero-length segment sets all three flags, and the
    ''' function then returns False.
    ''' </summary>
    Function isInLineSegment(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double) As Boolean
        'Given the coordinates of a point and the line segment where this lies on, check whether it falls within the line segment (if it is done) not include points that lie to its extension. To test it, calculate ration and see whether it is between 0 and 1
        'ratio is defined as distance from starting point of line / total distance of line

        If Me.isInLine(xp, yp, zp) = True Then

            If (Me.onx = False) Then
                Dim telos As Double = (xp - x1) / (x2 - x1)
                If telos <= (1 + Me.tol) And telos >= (0 - Me.tol) Then
                    isInLineSegment = True
                Else
                    isInLineSegment = False
                End If

            ElseIf (Me.ony = False) Then
                Dim telos As Double = (yp - y1) / (y2 - y1)
                If telos <= (1 + Me.tol) And telos >= (0 - Me.tol) Then
                    isInLineSegment = True
                Else
                    isInLineSegment = False
                End If

            ElseIf (Me.onz = False) Then
                Dim telos As Double = (zp - z1) / (z2 - z1)
                If telos <= (1 + Me.tol) And telos >= (0 - Me.tol) Then
                    isInLineSegment = True
                Else
                    isInLineSegment = False
                End If
            End If
        Else
            isInLineSegment = False
        End If


    End Function

    ''' <summary>
    ''' lamda is not clamped, so the result can fall beyond either end. For example, segment
    ''' (0,0,0)-(2,0,0) and point (1,3,0) give lamda=0.5 and the point (1,0,0). A zero-length
    ''' segment gives NaN.
    ''' </summary>
    Public Function ProjectPointToLine(ByRef xp As Double, ByRef yp As Double, ByRef zp As Double) As Double()
        'given point (xp,yp,zp), calculate the perpendicular projection of the point on the line
        'X1 ,X2 would just be the coordinates of the points..V=X2-X1
        'The closest point is given as
        'X1 + ((XP- X1).V)/(V.V) *V

        '       search also on wiki for (linear algebra scalar product and projection)

        Dim Vector(2) As Double
        Dim VP(2) As Double

        Dim scalarproductV As Double = 0.0

        Vector = {x2 - x1, y2 - y1, z2 - z1}
        VP = {xp - x1, yp - y1, zp - z1}

        scalarproductV = LinearAlgebra3D.dotproduct3D(Vector, Vector)

        Dim lamda As Double = LinearAlgebra3D.dotproduct3D(VP, Vector) / scalarproductV

        ProjectPointToLine = {x1 + lamda * Vector(0), y1 + lamda * Vector(1), z1 + lamda * Vector(2)}

    End Function




End Class
