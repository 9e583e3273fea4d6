' Geometry helpers for the wider module: polygon area and centroid from shoelace sums over vertex
' lists or arrays, perimeter, area-weighted averages, parallel-axis inertia, the properties of two
' overlapping circles, rotation and translation of point sets, triangle normals, mapping a value
' to a colour, and polar offsets of nodes. The centroid routines divide sums over the same vertex
' pairs by six times a signed area, so that area's sign must match the vertex order. Every
' rotation overload measures each point's distance from the centre, advances the angle from
' FindAnglefromX by THETArad, and rebuilds the point at that distance. Most routines change their
' ByRef arguments in place, while OffSetNodeObj and the OffSetNode3D variants return new nodes.
Imports HelixPile.MOD_Counters
Imports MathNet.Numerics.LinearAlgebra.Factorization
Imports MathNet.Numerics.LinearAlgebra.Solvers
Imports HelixPile.Mod_TextGraph
Imports HelixPile.MODgraphs
Imports OpenTK.Graphics.ES11

Partial Module Mod_Math

    ''' <summary>
    ''' Signed shoelace area in the XY plane. Counterclockwise vertices give a positive result. For
    ''' the unit square (0,0),(1,0),(1,1),(0,1), SXY=2 and SYX=0, so the area is 1, or -1 if the
    ''' order is reversed.
    ''' </summary>
    Function Region_Area(ByRef pt As List(Of Node3D), ByRef UseABS As Boolean) As Double
        Dim SXY As Double
        Dim SYX As Double
        Dim J As Integer
        ' An empty list makes J equal -1, and pt(-1) then throws. A single point gives 0 because
        ' its closing terms cancel.
        J = pt.Count - 1
        For I As Integer = 0 To J - 1
            SXY += pt(I).X * pt(I + 1).Y
            SYX += pt(I + 1).X * pt(I).Y
        Next
        ' This closing edge runs from the last vertex back to the first, so the list must not
        ' repeat the first point. If it does, this edge has zero length and adds nothing.
        SXY += pt(J).X * pt(0).Y
        SYX += pt(0).X * pt(J).Y
        ' With UseABS the result is a magnitude that no longer shows the winding. The centroid
        ' routines ask for the signed value.
        If UseABS Then
            Region_Area = Math.Abs(SXY - SYX) * 0.5
        Else
            Region_Area = (SXY - SYX) * 0.5
        End If
    End Function
    ''' <summary>
    ''' Same shoelace sum as Region_Area, but Z takes the place of Y, so it measures the polygon's
    ''' projection onto the XZ plane.
    ''' </summary>
    Function Region_AreaXZ(ByRef pt As List(Of Node3D), ByRef UseABS As Boolean) As Double
        Dim SXY As Double
        Dim SYX As Double
        Dim J As Integer
        J = pt.Count - 1
        For I As Integer = 0 To J - 1
            SXY += pt(I).X * pt(I + 1).Z
            SYX += pt(I + 1).X * pt(I).Z
        Next
        SXY += pt(J).X * pt(0).Z
        SYX += pt(0).X * pt(J).Z
        If UseABS Then
            Region_AreaXZ = Math.Abs(SXY - SYX) * 0.5
        Else
            Region_AreaXZ = (SXY - SYX) * 0.5
        End If
    End Function
    ''' <summary>
    ''' X and Y must have the same upper bound. The sums sumXA and sumYa equal 6·A times the
    ''' centroid coordinates, which is why they are divided by 6*A below.
    ''' </summary>
    Sub Region_Area_Centroid(ByRef X() As Double, ByRef Y() As Double, ByRef A As Double, ByRef Xc As Double, ByRef Yc As Double)
        '*************************************************************************************
        'CALCULATE THE CENTROID LOCATION (Xc,Yc) of A GENERAL PERIMETER (X,Y) with area A
        'where X & Y 1-D of the same size

        'the general expression are:
        'a=Signed A of each subtringle
        'sum(a)=A
        'XC=(1/6A)*Sum(a*(Xi+Xi+1))
        'YC=(1/6A)*Sum(a*(Yi+Yi+1))
        Dim I As Integer, J As Integer
        Dim xa As Double, An As Double, sumXA As Double, sumYa As Double
        Dim R As Integer
        Dim MinY As Double 'find the min Y to comple the centroid cording direction

        ' R is the last index. The loop handles edges 0..R-1, and the statements after it add the
        ' closing edge from R to 0.
        R = X.GetUpperBound(0)

        ' MinY collects the lowest Y over all vertices, with the last vertex added after the loop.
        ' It is the reference for the direction test.
        MinY = Y(0)
        For I = 0 To R - 1
            J = I + 1
            xa = X(I) * Y(J) - X(J) * Y(I)
            sumXA += (X(I) + X(J)) * xa
            sumYa += (Y(I) + Y(J)) * xa
            MinY = Math.Min(MinY, Y(I))
        Next I

        ' Closing edge, which makes the polygon implicitly closed.
        I = R : J = 0
        xa = X(I) * Y(J) - X(J) * Y(I)
        sumXA += xa * (X(I) + X(J))
        sumYa += xa * (Y(I) + Y(J))
        MinY = Math.Min(MinY, Y(I))

        ' Xc and Yc are left as passed in when A is zero. The caller supplies A, so its sign
        ' must follow the same vertex order as X and Y.
        If A <> 0 Then
            'test direction using Math.round A end analyze four digits with the minY
            Dim dir As Double = 1
            ' If the quotient lands below the lowest vertex, the sign of A did not match the
            ' vertex order, so both coordinates are negated. Unit square counterclockwise with
            ' A=-1 gives sumYa=3, 3/(-6)=-0.5<0, so dir=-1 and Yc=0.5. The flip only fires when
            ' the quotient falls below MinY. Rounding both sides to four digits keeps a centroid
            ' lying on the lowest edge from being flipped by rounding noise.
            If Math.Round(sumYa / (6 * A), 4) < Math.Round(MinY, 4) Then dir = -1

            Xc = dir * (sumXA / (6 * A))
            Yc = dir * (sumYa / (6 * A))
        End If

    End Sub
    ''' <summary>
    ''' The vertex list is treated as closed without repeating the first point. It returns the
    ''' unsigned area, and it writes Xc and Yc only when the area is non-zero.
    ''' </summary>
    Function Region_Area_Centroid(ByRef PT As List(Of Dpoint), ByRef Xc As Double, ByRef Yc As Double) As Double
        '***************************************************************************************
        'From Torres 1987 page 62
        'CALCULATE THE AREA AND THE CENTROID LOCATION (Xc,Yc) OF A GENERAL PERIMETER (X,Y)
        'will use region area with ABS
        Dim I As Integer, J As Integer
        Dim xa As Double, An As Double, sumXA As Double, sumYa As Double
        Dim R As Integer
        Dim MinY As Double
        ' A comes from the same points and is kept signed, so its sign already matches the vertex
        ' order and the direction test normally leaves dir at 1.
        Dim A As Double = Region_Area(PT, False)


        R = PT.Count - 1
        MinY = PT(0).Y
        'sum(a)=A
        For I = 0 To R - 1
            J = I + 1
            xa = PT(I).X * PT(J).Y - PT(J).X * PT(I).Y
            sumXA += (PT(I).X + PT(J).X) * xa
            sumYa += (PT(I).Y + PT(J).Y) * xa
            MinY = Math.Min(MinY, PT(I).Y)
        Next I

        I = R : J = 0
        xa = PT(I).X * PT(J).Y - PT(J).X * PT(I).Y
        sumXA += xa * (PT(I).X + PT(J).X)
        sumYa += xa * (PT(I).Y + PT(J).Y)
        MinY = Math.Min(MinY, PT(I).Y)
        If A <> 0 Then
            'test direction using Math.round A end analyze four digits with the minY
            Dim dir As Double = 1
            ' Unit square worked through: sumXA=3, sumYa=3 and A=1 give Xc=Yc=0.5.
            If Math.Round(sumYa / (6 * A), 4) < Math.Round(MinY, 4) Then dir = -1

            Xc = dir * (sumXA / (6 * A))
            Yc = dir * (sumYa / (6 * A))
        End If
        ' The magnitude is returned even though A stays signed for the division above.
        Region_Area_Centroid = Math.Abs(A)

    End Function
    ''' <summary>
    ''' Identical to the Dpoint overload, but over NODE vertices.
    ''' </summary>
    Function Region_Area_Centroid(ByRef PT As List(Of NODE), ByRef Xc As Double, ByRef Yc As Double) As Double
        '***************************************************************************************
        'From Torres 1987 page 62
        'CALCULATE THE AREA AND THE CENTROID LOCATION (Xc,Yc) OF A GENERAL PERIMETER (X,Y)
        'will use region area with ABS
        Dim I As Integer, J As Integer
        Dim xa As Double, An As Double, sumXA As Double, sumYa As Double
        Dim R As Integer
        Dim MinY As Double
        Dim A As Double = Region_Area(PT, False)


        R = PT.Count - 1
        MinY = PT(0).Y
        'sum(a)=A
        For I = 0 To R - 1
            J = I + 1
            xa = PT(I).X * PT(J).Y - PT(J).X * PT(I).Y
            sumXA += (PT(I).X + PT(J).X) * xa
            sumYa += (PT(I).Y + PT(J).Y) * xa
            MinY = Math.Min(MinY, PT(I).Y)
        Next I

        I = R : J = 0
        xa = PT(I).X * PT(J).Y - PT(J).X * PT(I).Y
        sumXA += xa * (PT(I).X + PT(J).X)
        sumYa += xa * (PT(I).Y + PT(J).Y)
        MinY = Math.Min(MinY, PT(I).Y)
        If A <> 0 Then
            'test direction using Math.round A end analyze four digits with the minY
            Dim dir As Double = 1
            If Math.Round(sumYa / (6 * A), 4) < Math.Round(MinY, 4) Then dir = -1

            Xc = dir * (sumXA / (6 * A))
            Yc = dir * (sumYa / (6 * A))
        End If
        Region_Area_Centroid = Math.Abs(A)

    End Function
    ''' <summary>
    ''' The XZ counterpart of Region_Area_Centroid. Yc receives the Z coordinate of the centroid,
    ''' and MinY tracks the lowest Z.
    ''' </summary>
    Function Region_Area_Centroid_XZ(ByRef PT As List(Of Node3D), ByRef Xc As Double, ByRef Yc As Double) As Double
        '***************************************************************************************
        'From Torres 1987 page 62
        'CALCULATE THE AREA AND THE CENTROID LOCATION (Xc,Yc) OF A GENERAL PERIMETER (X,Y)
        'will use region area with ABS
        Dim I As Integer, J As Integer
        Dim xa As Double, An As Double, sumXA As Double, sumYa As Double
        Dim R As Integer
        Dim MinY As Double
        ' Signed XZ area, so its sign agrees with the X·Z cross terms summed below.
        Dim A As Double = Region_AreaXZ(PT, False)


        R = PT.Count - 1
        MinY = PT(0).Z
        'sum(a)=A
        For I = 0 To R - 1
            J = I + 1
            xa = PT(I).X * PT(J).Z - PT(J).X * PT(I).Z
            sumXA += (PT(I).X + PT(J).X) * xa
            sumYa += (PT(I).Z + PT(J).Z) * xa
            MinY = Math.Min(MinY, PT(I).Z)
        Next I

        I = R : J = 0
        xa = PT(I).X * PT(J).Z - PT(J).X * PT(I).Z
        sumXA += xa * (PT(I).X + PT(J).X)
        sumYa += xa * (PT(I).Z + PT(J).Z)
        MinY = Math.Min(MinY, PT(I).Z)
        If A <> 0 Then
            'test direction using Math.round A end analyze four digits with the minY
            Dim dir As Double = 1
            If Math.Round(sumYa / (6 * A), 4) < Math.Round(MinY, 4) Then dir = -1

            Xc = dir * (sumXA / (6 * A))
            Yc = dir * (sumYa / (6 * A))
        End If
        Region_Area_Centroid_XZ = Math.Abs(A)

    End Function
    ''' <summary>
    ''' Sums the straight segment lengths from point 0 to point J, adding J→0 when IsClosedEnd is
    ''' set. Any exception, such as Y being shorter than X, is swallowed and the function returns 0.
    ''' </summary>
    Function Region_Perimeter(ByRef X() As Double, ByRef Y() As Double, ByRef IsClosedEnd As Boolean) As Double
        'covered for P(0)=P(n)
        Dim I As Integer, J As Integer
        Dim P As Double, DP As Double
        Try
            J = X.GetUpperBound(0)
            For I = 1 To J
                DP += Math.Sqrt((X(I) - X(I - 1)) ^ 2 + (Y(I) - Y(I - 1)) ^ 2)
            Next I
            ' If the last point already repeats the first, this closing segment has length zero,
            ' so either convention gives the same perimeter.
            If IsClosedEnd Then
                DP += Math.Sqrt((X(J) - X(0)) ^ 2 + (Y(J) - Y(0)) ^ 2)
            End If
            Region_Perimeter = DP
        Catch ex As Exception
        End Try
    End Function
    Function Region_Perimeter(ByRef X() As Double, ByRef Y() As Double, ByRef IsClosedEnd As Boolean, ByRef UseB() As Boolean) As Double
        'covered for P(0)=P(n)
        Dim I As Integer, J As Integer
        Dim P As Double, DP As Double
        Try
            J = X.GetUpperBound(0)
            For I = 1 To J
                If UseB(I - 1) = True Then
                    DP += Math.Sqrt((X(I) - X(I - 1)) ^ 2 + (Y(I) - Y(I - 1)) ^ 2)
                End If
            Next I
            ' The closing segment does not consult UseB and is always counted when IsClosedEnd is
            ' set.
            If IsClosedEnd Then
                DP += Math.Sqrt((X(J) - X(0)) ^ 2 + (Y(J) - Y(0)) ^ 2)
            End If
            Region_Perimeter = DP
        Catch ex As Exception
        End Try
    End Function
    'STS Average
    Function AverageXA(ByRef A() As Double, ByRef X() As Double, ByRef AVE As Double) As Boolean
        'STATION AVERAGE
        Dim mAVE As Double
        Dim SumX As Double
        Dim SumA As Double
        ' Weighted mean Σ(A·X)/ΣA. For A={1,3} and X={2,6} it gives 20/4=5. An exception leaves
        ' the return value False. A zero weight sum does not throw for Double, so AVE becomes NaN
        ' or infinite and True is still returned.
        Try
            For I As Integer = 0 To A.GetUpperBound(0)
                SumX += A(I) * X(I)
                SumA += A(I)
            Next
            mAVE = SumX / SumA
            'if average of X (for heights) is needed use mF(i) as multiplier to X(I)
            AVE = mAVE
            Return True
        Catch ex As Exception
        End Try


    End Function
    ''' <summary>
    ''' Sums mF·A·X over all entries. mF must be at least as long as A.
    ''' </summary>
    Function AverageXA(ByRef A() As Double, ByRef X() As Double, ByRef AVE As Double, ByRef mF() As Double) As Boolean
        'STATION AVERAGE
        Dim mAVE As Double
        Dim SumX As Double
        Dim SumA As Double
        Try
            For I As Integer = 0 To A.GetUpperBound(0)
                SumX += mF(I) * A(I) * X(I)
            Next
            ' The divisor is the entry count, not the sum of A. For A={1,3}, X={2,6} and mF={1,1}
            ' it gives 20/2=10. An empty array gives 0/0, which is NaN.
            mAVE = SumX / (A.GetUpperBound(0) + 1)
            'if average of X (for heights) is needed use mF(i) as multiplier to X(I)
            AVE = mAVE
            Return True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Transfer-term inertia Σ A·(X−Xc)². Each part's inertia about its own centroid is not
    ''' included. For A={2,2}, X={0,4} and Xc=2 the result is 16. An exception makes it return 0.
    ''' </summary>
    Function MomentInertia_Agroup(ByRef A() As Double, ByRef X() As Double, ByRef Xc As Double) As Double
        'XC it the centroid of A  about the estructural axis
        'A(I) is the area of subdivistion I
        'X(I) is the distance location of area A(i) respect to XX
        Dim I As Integer
        Dim SumIy As Double
        Try
            For I = 0 To A.GetUpperBound(0)
                SumIy += A(I) * (X(I) - Xc) ^ 2
            Next
            MomentInertia_Agroup = SumIy
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Same sum with each term scaled by mF(I), which must be at least as long as A.
    ''' </summary>
    Function MomentInertia_Agroup(ByRef A() As Double, ByRef X() As Double, ByRef Xc As Double, ByRef mF() As Double) As Double
        'XC it the centroid of A  about the estructural axis
        'A(I) is the area of subdivistion I
        'X(I) is the distance location of area A(i) respect to XX
        Dim I As Integer
        Dim SumIy As Double
        Try
            For I = 0 To A.GetUpperBound(0)
                SumIy += mF(I) * A(I) * (X(I) - Xc) ^ 2
            Next
            MomentInertia_Agroup = SumIy
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' D is the circle diameter and S the centre spacing. Aeq, Sxx and Ixx are outputs, and Ixx's
    ''' incoming value is overwritten in both branches.
    ''' </summary>
    Sub SecantCirclesProperties(ByRef D As Double, ByRef S As Double, ByRef Aeq As Double, ByRef Sxx As Double, ByRef Ixx As Double)
        Dim A As Double, Iy As Double
        Dim r As Double = D / 2
        ' With D <= S the two circles are taken as separate. Area and inertia are twice those of
        ' one circle, and Sxx is returned as 2·πD³/32.
        If D <= S Then
            A = 2 * Math.PI * D ^ 2 / 4
            Iy = 2 * Math.PI * D ^ 3 / 32
            Ixx = 2 * Math.PI * D ^ 4 / 64
        Else
            A = 2 * Math.PI * D ^ 2 / 4
            Iy = 2 * Math.PI * D ^ 3 / 32
            Ixx = 2 * Math.PI * D ^ 4 / 64


            'circular segment
            Dim phi, Ms As Double, Jy As Double

            ' In this branch D > S, so S*0.5/r is below 1 and Acos is defined for a non-negative
            ' S. Example: D=2, S=1 gives r=1, phi≈1.047, Ms≈1.047, A≈6.283-2.094≈4.189 and
            ' Jy≈0.154.
            phi = Math.Acos(S * 0.5 / r)


            ' Ms=phi·r² and Jy come from the half-angle phi. Twice each is removed from the
            ' two-circle totals, once per circle.
            Ms = phi * r ^ 2
            Jy = 1 / 4 * r ^ 4 * (phi - 1 / 2 * Math.Sin(2 * phi))
            'calculation
            A = A - 2 * Ms
            Ixx = Ixx - 2 * Jy
            ' In the overlap branch Sxx becomes the reduced Ixx divided by r. For D=2 and S=1, Ixx
            ' = π − 2·0.154 ≈ 2.834, so Sxx ≈ 2.834 too.
            Iy = Ixx / r
        End If
        Aeq = A
        Sxx = Iy
        Ixx = Ixx

    End Sub

    ''' <summary>
    ''' Rotates one point about (Xc,Yc) by THETArad, writing back through X and Y. There is no early
    ''' exit for a zero angle, so coordinates still pass through Cos and Sin.
    ''' </summary>
    Sub Rotate_Coordinates(ByRef X As Double, ByRef Y As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double)

        Dim A As Double = Math.Sqrt((X - Xc) ^ 2 + (Y - Yc) ^ 2)
        ' A point on the centre has no defined angle, so it is left where it is.
        If A > 0 Then
            Dim mTheta As Double = FindAnglefromX(X, Y, Xc, Yc)
            mTheta += THETArad
            X = Xc + A * Math.Cos(mTheta)
            Y = Yc + A * Math.Sin(mTheta)
        End If
    End Sub
    ''' <summary>
    ''' Skips the work entirely when the angle is zero, so unrotated points keep their exact values.
    ''' </summary>
    Sub Rotate_Coordinates(ByRef N As Dpoint, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double)
        'THETARAD as counterc
        If THETArad <> 0 Then
            Dim A As Double = Math.Sqrt((N.X - Xc) ^ 2 + (N.Y - Yc) ^ 2)
            If A > 0 Then
                Dim mTheta As Double = FindAnglefromX(N.X, N.Y, Xc, Yc)
                mTheta += THETArad
                N.X = Xc + A * Math.Cos(mTheta)
                N.Y = Yc + A * Math.Sin(mTheta)
            End If
        End If
    End Sub
    Sub Rotate_Coordinates(ByRef N As NODE, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double)
        'THETARAD as counterc
        Dim A As Double = Math.Sqrt((N.X - Xc) ^ 2 + (N.Y - Yc) ^ 2)
        If A > 0 Then
            Dim mTheta As Double = FindAnglefromX(N.X, N.Y, Xc, Yc)
            mTheta += THETArad
            N.X = Xc + A * Math.Cos(mTheta)
            N.Y = Yc + A * Math.Sin(mTheta)
        End If
    End Sub
    Sub Rotate_Coordinates(ByRef N As Node3D, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double)
        Dim A As Double = Math.Sqrt((N.X - Xc) ^ 2 + (N.Y - Yc) ^ 2)
        If A > 0 Then
            Dim mTheta As Double = FindAnglefromX(N.X, N.Y, Xc, Yc)
            mTheta += THETArad
            N.X = Xc + A * Math.Cos(mTheta)
            N.Y = Yc + A * Math.Sin(mTheta)
        End If

    End Sub
    ''' <summary>
    ''' A Nothing list is ignored. Each element is passed ByRef through the list indexer, so VB
    ''' copies it out and writes the result back.
    ''' </summary>
    Sub Rotate_Coordinates(ByRef N As List(Of Dpoint), ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double)
        If N Is Nothing Then Exit Sub
        For I = 0 To N.Count - 1
            Rotate_Coordinates(N(I), Xc, Yc, THETArad)
        Next
    End Sub
    Sub Rotate_CoordinatesMult(ByRef X() As Double, ByRef Y() As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double)
        ' A zero angle returns at once, so coordinates are not rebuilt through Cos and Sin and
        ' cannot drift by rounding.
        If THETArad = 0 Then Exit Sub

        Dim d, th0 As Double
        ' Y must be at least as long as X. Points at the centre are skipped, as in
        ' Rotate_Coordinates.
        For I = 0 To X.GetUpperBound(0)
            d = Math.Sqrt((X(I) - Xc) ^ 2 + (Y(I) - Yc) ^ 2)
            If d > 0 Then
                th0 = FindAnglefromX(X(I), Y(I), Xc, Yc)
                th0 += THETArad
                X(I) = Xc + d * Math.Cos(th0)
                Y(I) = Yc + d * Math.Sin(th0)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same per-point rotation, with fields written directly on each list element.
    ''' </summary>
    Sub Rotate_CoordinatesMult(ByRef N As List(Of Node3D), ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double)
        If THETArad = 0 Then Exit Sub

        Dim d, th0 As Double
        For I = 0 To N.Count - 1
            d = Math.Sqrt((N(I).X - Xc) ^ 2 + (N(I).Y - Yc) ^ 2)
            If d > 0 Then
                th0 = FindAnglefromX(N(I).X, N(I).Y, Xc, Yc)
                th0 += THETArad
                N(I).X = Xc + d * Math.Cos(th0)
                N(I).Y = Yc + d * Math.Sin(th0)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Array version: each element's X and Y are rebuilt in place.
    ''' </summary>
    Sub Rotate_CoordinatesMult(ByRef N() As Dpoint, ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double)
        If THETArad = 0 Then Exit Sub

        Dim d, th0 As Double
        For I = 0 To N.Count - 1
            d = Math.Sqrt((N(I).X - Xc) ^ 2 + (N(I).Y - Yc) ^ 2)
            If d > 0 Then
                th0 = FindAnglefromX(N(I).X, N(I).Y, Xc, Yc)
                th0 += THETArad
                N(I).X = Xc + d * Math.Cos(th0)
                N(I).Y = Yc + d * Math.Sin(th0)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Delegates each node to the single-NODE Rotate_Coordinates after the zero-angle check.
    ''' </summary>
    Sub Rotate_CoordinatesMult(ByRef N As List(Of NODE), ByRef Xc As Double, ByRef Yc As Double, ByRef THETArad As Double)
        If THETArad = 0 Then Exit Sub

        For I = 0 To N.Count - 1
            Rotate_Coordinates(N(I), Xc, Yc, THETArad)
        Next
    End Sub
    Sub Move_Coordinates(ByRef X() As Double, ByRef Y() As Double, ByRef DX As Double, ByRef DY As Double)
        ' If Y is shorter than X, the exception is swallowed after the earlier points have already
        ' moved, so the arrays end up partly shifted.
        Try
            For I = 0 To X.GetUpperBound(0)
                X(I) += DX : Y(I) += DY
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shifts only X and Y. Z stays untouched in every Move_Coordinates overload.
    ''' </summary>
    Sub Move_Coordinates(ByRef v As List(Of Node3D), ByRef DX As Double, ByRef DY As Double)
        For Each n In v
            n.X += DX : n.Y += DY
        Next
    End Sub
    ''' <summary>
    ''' Each node goes through MoveNode, which shifts X and Y.
    ''' </summary>
    Sub Move_Coordinates(ByRef v As List(Of NODE), ByRef DX As Double, ByRef DY As Double)
        For Each n In v
            MoveNode(n, DX, DY)
        Next n

    End Sub
    Sub Move_Coordinates(ByRef v As List(Of Dpoint), ByRef DX As Double, ByRef DY As Double)
        If v.Count = 0 Then Exit Sub
        For I = 0 To v.Count - 1
            ' Each element is replaced by a new Dpoint holding only the shifted X and Y. Any other
            ' member of Dpoint gets its default value.
            v(I) = New Dpoint With {.X = v(I).X + DX, .Y = v(I).Y + DY}
        Next
    End Sub
    Sub Move_Coordinates(ByRef v() As Dpoint, ByRef DX As Double, ByRef DY As Double)
        If v.Count = 0 Then Exit Sub
        For I = 0 To v.Count - 1
            v(I) = New Dpoint With {.X = v(I).X + DX, .Y = v(I).Y + DY}
        Next
    End Sub
    ''' <summary>
    ''' Unit normal of the triangle v(0),v(1),v(2), using the edges v0−v1 and v1−v2. For
    ''' (1,0,0),(0,0,0),(0,1,0) the cross product is (0,0,−1). Swapping two vertices flips the
    ''' normal. The array must hold at least three nodes.
    ''' </summary>
    Function CalculateNormalFromTriangle(ByRef v() As NODE) As NODE
        Dim aa As New NODE(False)
        Dim bb As New NODE(False)
        aa.X = v(0).X - v(1).X
        aa.Y = v(0).Y - v(1).Y
        aa.Z = v(0).Z - v(1).Z

        bb.X = v(1).X - v(2).X
        bb.Y = v(1).Y - v(2).Y
        bb.Z = v(1).Z - v(2).Z

        'ab = aa x bb
        Dim abTest As New NODE(False)
        abTest.X = aa.Y * bb.Z - aa.Z * bb.Y
        abTest.Y = aa.Z * bb.X - aa.X * bb.Z
        abTest.Z = aa.X * bb.Y - aa.Y * bb.X
        Dim D As Double = Math.Sqrt(abTest.X ^ 2 + abTest.Y ^ 2 + abTest.Z ^ 2)
        ' Collinear or coincident vertices give a zero-length cross product, which is returned as
        ' (0,0,0) rather than divided by zero.
        If D > 0 Then
            abTest.X = abTest.X / D
            abTest.Y = abTest.Y / D
            abTest.Z = abTest.Z / D
        End If
        CalculateNormalFromTriangle = abTest
    End Function
    ''' <summary>
    ''' Same normal as the array overload, taking the three vertices separately.
    ''' </summary>
    Function CalculateNormalFromTriangle(ByRef n0 As NODE, ByRef n1 As NODE, ByRef n2 As NODE) As NODE
        Dim aa As New NODE(False)
        Dim bb As New NODE(False)
        aa.X = n0.X - n1.X
        aa.Y = n0.Y - n1.Y
        aa.Z = n0.Z - n1.Z

        bb.X = n1.X - n2.X
        bb.Y = n1.Y - n2.Y
        bb.Z = n1.Z - n2.Z

        'ab = aa x bb
        Dim abTest As New NODE(False)
        abTest.X = aa.Y * bb.Z - aa.Z * bb.Y
        abTest.Y = aa.Z * bb.X - aa.X * bb.Z
        abTest.Z = aa.X * bb.Y - aa.Y * bb.X
        Dim D As Double = Math.Sqrt(abTest.X ^ 2 + abTest.Y ^ 2 + abTest.Z ^ 2)
        If D > 0 Then
            abTest.X = abTest.X / D
            abTest.Y = abTest.Y / D
            abTest.Z = abTest.Z / D
        End If
        CalculateNormalFromTriangle = abTest
    End Function
    ''' <summary>
    ''' Shifts a node in the XY plane. MoveNodeZ does the same along Z.
    ''' </summary>
    Sub MoveNode(ByRef n As NODE, ByRef dx As Double, ByRef dy As Double)
        n.X += dx : n.Y += dy
    End Sub
    Sub MoveNodeZ(ByRef n As NODE, ByRef dz As Double)
        n.Z += dz
    End Sub
    Sub MoveNode(ByRef n As NODE_VAR, ByRef dx As Double, ByRef dy As Double)
        n.X += dx : n.Y += dy
    End Sub
    ''' <summary>
    ''' Maps VAL onto a colour between (R1,G1,B1) at VAL1 and (R2,G2,B2) at VAL2. With Range3B set,
    ''' the ends become pure blue and pure red, and the interior is pushed toward blue, green or red
    ''' by bands.
    ''' </summary>
    Function RangeColor_VAL(ByRef VAL As Double, ByRef VAL1 As Double, ByRef VAL2 As Double,
                            ByRef R1 As Integer, ByRef G1 As Integer, ByVal B1 As Integer,
                            ByRef R2 As Integer, ByRef G2 As Integer, ByRef B2 As Integer, ByRef Range3B As Boolean) As Color

        Dim ran As Double
        Dim r, g, B As Integer
        Const MAX_C As Double = 255
        Const MIN_C As Double = 0


        ' The end colours are chosen before any division. Equal VAL1 and VAL2 therefore never
        ' reach the interpolation, because every VAL satisfies one of these two tests.
        If VAL <= VAL1 Then
            If Range3B = False Then
                RangeColor_VAL = Color.FromArgb(255, R1, G1, B1)
            Else
                RangeColor_VAL = Color.FromArgb(255, MIN_C, MIN_C, MAX_C)
            End If
        ElseIf VAL >= VAL2 Then
            If Range3B = False Then
                RangeColor_VAL = Color.FromArgb(255, R2, G2, B2)
            Else
                RangeColor_VAL = Color.FromArgb(255, MAX_C, MIN_C, MIN_C)
            End If
        Else
            Try
                '  Рассчитываем относительное расстояние между двумя точками и
                '  интерполируем его на основе диапазона цветов
                ran = (VAL - VAL1) / (VAL2 - VAL1)
                ' The Double results are rounded into Integers. From (0,0,255) to (255,0,0) with
                ' ran=0.5, r and B are 127.5 and become 128.
                r = R1 + ran * (R2 - R1)
                g = G1 + ran * (G2 - G1)
                B = B1 + ran * (B2 - B1)

                ' Bands: ran up to 0.33 forces blue to 255, up to 0.7 forces green, and above that
                ' forces red. The other channels are damped. In the example above the middle band
                ' gives (32,255,64).
                If Range3B = True Then  'trik color 255 0 0 0 255 0 0 0 255 blue red green
                    If ran <= 0.33 Then
                        g = g * 0.5 : r = r * 0.25 : B = MAX_C
                    ElseIf ran > 0.33 And ran <= 0.7 Then
                        g = MAX_C : r = r * 0.25 : B = B * 0.5
                    Else
                        r = MAX_C : B = B * 0.5 : g = g * 0.25
                    End If
                End If

            Catch ex As Exception
                ' A NaN VAL fails both end tests and makes the Integer conversion throw, so it
                ' falls back to the start colour.
                r = R1 : B = B1 : g = G1
            End Try

            ' Clamps each channel to 0..255 before Color.FromArgb, because interpolated values can
            ' leave the byte range when the end colours are outside it.
            r = Math.Min(r, 255)
            B = Math.Min(B, 255)
            g = Math.Min(g, 255)

            r = Math.Max(r, 0)
            B = Math.Max(B, 0)
            g = Math.Max(g, 0)

            RangeColor_VAL = Color.FromArgb(255, r, g, B)
        End If
    End Function
    ''' <summary>
    ''' Moves N1 in place by a distance OFFset in the direction given by the XY heading AlphaXYRAD
    ''' and the elevation AzRAD above the XY plane, both in radians. The displacement length always
    ''' equals OFFset. Az=0 keeps Z unchanged.
    ''' </summary>
    Sub OffSetNodeRAD(ByRef N1 As NODE, ByRef OFFset As Double, ByRef AlphaXYRAD As Double, ByRef AzRAD As Double)
        Dim ha As Double = OFFset * Math.Cos(AzRAD)
        N1.X += ha * Math.Cos(AlphaXYRAD)
        N1.Y += ha * Math.Sin(AlphaXYRAD)
        N1.Z += OFFset * Math.Sin(AzRAD)
    End Sub
    Sub OffSetNodeRAD(ByRef N1 As Node3D, ByRef OFFset As Double, ByRef AlphaXYRAD As Double, ByRef AzRAD As Double)
        Dim ha As Double = OFFset * Math.Cos(AzRAD)
        N1.X += ha * Math.Cos(AlphaXYRAD)
        N1.Y += ha * Math.Sin(AlphaXYRAD)
        N1.Z += OFFset * Math.Sin(AzRAD)
    End Sub

    ''' <summary>
    ''' Degree version of OffSetNodeRAD. The result goes to N1 through ByRef, and nothing is
    ''' assigned to the function's return value. For OFFset=10, AlphaXY=90 and Az=30, Y rises by
    ''' about 8.660 and Z by 5.
    ''' </summary>
    Function OffSetNode(ByRef N1 As NODE, ByRef OFFset As Double, ByRef AlphaXY As Double, ByRef Az As Double)
        'AZ reference from XY plane, counterc possitive
        Dim ha As Double = OFFset * Math.Cos(Az * Math.PI / 180)
        N1.X += ha * Math.Cos(AlphaXY * Math.PI / 180)
        N1.Y += ha * Math.Sin(AlphaXY * Math.PI / 180)
        N1.Z += OFFset * Math.Sin(Az * Math.PI / 180)
    End Function
    ''' <summary>
    ''' Returns a new Node3D offset from (x,y,z), with both angles in degrees.
    ''' </summary>
    Function OffSetNode(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef OFFset As Double, ByRef AlphaXY As Double, ByRef Az As Double) As Node3D
        'AZ reference from XY plane, counterc possitive
        Dim ha As Double = OFFset * Math.Cos(Az * Math.PI / 180)
        Dim nn As New Node3D
        nn.X = x + ha * Math.Cos(AlphaXY * Math.PI / 180)
        nn.Y = y + ha * Math.Sin(AlphaXY * Math.PI / 180)
        nn.Z = z + OFFset * Math.Sin(Az * Math.PI / 180)
        Return nn

    End Function
    ''' <summary>
    ''' Extension method returning a new NODE, leaving N1 unchanged.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension> Function OffSetNodeObj(ByRef N1 As NODE, ByRef OFFset As Double, ByRef AlphaXY As Double, ByRef Az As Double) As NODE
        'AZ reference from XY plane, counterc possitive
        Dim ha As Double = OFFset * Math.Cos(Az * Math.PI / 180)
        Dim n2 As New NODE(False)
        ' AlphaXY reaches Cos and Sin without the degree conversion applied to Az, so the heading
        ' is read in radians here.
        n2.X = N1.X + ha * Math.Cos(AlphaXY)
        n2.Y = N1.Y + ha * Math.Sin(AlphaXY)
        n2.Z = N1.Z + OFFset * Math.Sin(Az * Math.PI / 180)
        Return n2

    End Function
    ''' <summary>
    ''' Returns a new node. Both AlphaXY and Az are in degrees.
    ''' </summary>
    Function OffSetNode3D(ByRef N1 As Node3D, ByRef OFFset As Double, ByRef AlphaXY As Double, ByRef Az As Double) As Node3D
        'AZ reference from XY plane, counterc possitive
        Dim ha As Double = OFFset * Math.Cos(Az * Math.PI / 180)
        Dim n2 As New Node3D
        n2.X = N1.X + ha * Math.Cos(AlphaXY * Math.PI / 180)
        n2.Y = N1.Y + ha * Math.Sin(AlphaXY * Math.PI / 180)
        n2.Z = N1.Z + OFFset * Math.Sin(Az * Math.PI / 180)
        Return n2

    End Function
    ''' <summary>
    ''' The heading AlphaXYrad is in radians, while Az is still converted from degrees.
    ''' </summary>
    Function OffSetNode3DRad(ByRef N1 As Node3D, ByRef OFFset As Double, ByRef AlphaXYrad As Double, ByRef Az As Double) As Node3D
        'AZ reference from XY plane, counterc possitive
        Dim ha As Double = OFFset * Math.Cos(Az * Math.PI / 180)
        Dim n2 As New Node3D
        n2.X = N1.X + ha * Math.Cos(AlphaXYrad)
        n2.Y = N1.Y + ha * Math.Sin(AlphaXYrad)
        n2.Z = N1.Z + OFFset * Math.Sin(Az * Math.PI / 180)
        Return n2

    End Function

End Module
