''' <summary>
''' Computes elastic soil stresses at a point caused by point loads or uniformly loaded rectangles.
''' Every member is a stateless Shared function that takes coordinates and load values and returns
''' one stress component. The point-load functions work out horizontal offsets and vertical
''' separations from the load and point coordinates. They return 0 for geometry outside their range
''' and otherwise evaluate a closed-form expression. The rectangle functions call a corner solution
''' once per corner and add or subtract the four results according to where the point lies. No state
''' is shared, so calls may come in any order.
''' </summary>
Module MOD_ElasticitySurcharges


    Public Class ElasticityEquations

        ''' <summary>
        ''' Vertical stress under a point load Py, computed as 3·Py·C³/(2π·R⁵). C is the height of
        ''' the load above the point and R is the straight distance between them. Example: Py = 100
        ''' at (0,0,0) and a point at (0,0,−2) give C = 2 and R = 2, so the stress is
        ''' 3·100·8/(2π·32) ≈ 11.94.
        ''' </summary>
        Public Shared Function Point_Load_Boussinesq_Sz_3D(ByRef Py As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByRef v As Double, ByRef THETArad As Double) As Double
            Dim A As Double, B As Double, C As Double, R As Double
            Dim stressz As Double = 0
            'Angle theta in radian
            A = Math.Abs(xC - xL)
            ' Only squares of A and B are used later, so the sign of each horizontal offset does
            ' not matter here.
            B = Math.Abs(yL - yC)
            ' C is positive when zC is below zL, so z values increase upward.
            C = zL - zC
            'point must lie below the load
            If C < 0 Then Return 0
            'Radius of point from applied load
            R = Math.Sqrt((Math.Sqrt(A ^ 2 + B ^ 2)) ^ 2 + (C) ^ 2)
            ' R is 0 only when the point coincides with the load; returning 0 avoids dividing by
            ' zero.
            If R = 0 Then Return 0
            stressz = (3 * (Py) * (C) ^ 3) / (2 * Math.PI * (R) ^ 5)
            Return stressz
        End Function

        ''' <summary>
        ''' Vertical stress from a point load Py buried at depth E = zSur − zL below the surface
        ''' level zSur, with Poisson's ratio v. D = zL − zC is the drop from load to point and C = D
        ''' + 2E. The distances are G = √(F² + D²) and r2 = √(F² + (C + E)²). Example: zSur = 0, zL
        ''' = −1 and zC = −3 give E = 1, D = 2, C = 4, C − E = 3 and C + E = 5.
        ''' </summary>
        Public Shared Function Point_Load_Mindlin_Sz_3D(ByRef Py As Double, ByRef zSur As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double
            Dim A As Double, B As Double, C As Double, D As Double
            Dim E As Double
            Dim F As Double, G As Double
            Dim stresszM As Double = 0
            'Angle theta in radian
            Try

                A = Math.Abs(xC - xL)
                B = Math.Abs(yL - yC)
                E = zSur - zL        'depth of point load measured from the ground surface
                ' C − E equals D + E, which is the depth of the point below zSur.
                C = (zL - zC + 2 * E)
                D = (C - 2 * E)
                ' Exit Try leaves stresszM at 0, so a load above zSur, or a negative C, returns 0.
                If E < 0 Then Exit Try
                If C < 0 Then Exit Try

                F = Math.Sqrt(A ^ 2 + B ^ 2)

                '-------------below equation is from Poulos and Davis 1972
                G = Math.Sqrt(F ^ 2 + D ^ 2)
                Dim r2 = Math.Sqrt(F ^ 2 + (C + E) ^ 2)
                stresszM = -(Py / (8 * Math.PI * (1 - v))) * (-(1 - 2 * v) * (C - E) / (G) ^ 3 + ((1 - 2 * v) * (C - E) / (r2) ^ 3) - (3 * (C - E) ^ 3) / (G) ^ 5 - (3 * (3 - 4 * v) * C * (C + E) ^ 2 - 3 * E * (C + E) * (5 * C - E)) / (r2 ^ 5) - 30 * E * C * (C + E) ^ 3 / r2 ^ 7)

            Catch ex As Exception
            End Try
            ' Any exception is swallowed, and the only assignment is the last statement in the
            ' Try. The caller therefore receives either the full result or 0.
            Return stresszM
        End Function


        ''' <summary>
        ''' Uses the same geometry and the same two zero-returning guards as
        ''' Point_Load_Mindlin_Sz_3D. It builds separate x and y normal stresses and blends them by
        ''' THETArad.
        ''' </summary>
        Public Shared Function Point_Load_Mindlin_Sx_3D(ByRef Py As Double, ByRef zSur As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double
            Dim A As Double, B As Double, C As Double, D As Double
            Dim E As Double
            Dim F As Double, G As Double, H As Double
            Dim stresszM As Double = 0
            'Angle theta in radian
            Try
                A = Math.Abs(xC - xL)
                B = Math.Abs(yL - yC)
                E = zSur - zL        'depth of point load measured from the ground surface
                C = (zL - zC + 2 * E)
                D = (C - 2 * E)
                If E < 0 Then Exit Try
                If C < 0 Then Exit Try
                'Radius of point from applied load
                F = Math.Sqrt(A ^ 2 + B ^ 2)

                ' H takes the full C = D + 2E, whereas G takes only D, the direct load-to-point
                ' drop.
                H = Math.Sqrt(F ^ 2 + C ^ 2)
                G = Math.Sqrt(F ^ 2 + D ^ 2)
                '-----------------------------------------------------
                Dim stressxm = -(Py / (8 * Math.PI * (1 - v))) * ((1 - 2 * v) * (C - E) / Math.Pow(G, 3) - 3 * Math.Pow(A, 2) * (C - E) / Math.Pow(G, 5) + ((1 + 2 * v) * (3 * (C - E) - 4 * v * (C + E))) / Math.Pow(H, 3) - (3 * (3 - 4 * v) * Math.Pow(A, 2) * (C - E) - 6 * E * (C + E) * ((1 - 2 * v) * C - 2 * v * E)) / Math.Pow(H, 5) - 30 * E * Math.Pow(A, 2) * C * (C + E) / Math.Pow(H, 7) - 4 * (1 - v) * (1 - 2 * v) / (H * (H + C + E)) * (1 - Math.Pow(A, 2) / (H * (H + C + E)) - Math.Pow(A, 2) / Math.Pow(H, 2)))
                Dim stressym = -(Py / (8 * Math.PI * (1 - v))) * ((1 - 2 * v) * (C - E) / Math.Pow(G, 3) - 3 * Math.Pow(B, 2) * (C - E) / Math.Pow(G, 5) + ((1 + 2 * v) * (3 * (C - E) - 4 * v * (C + E))) / Math.Pow(H, 3) - (3 * (3 - 4 * v) * Math.Pow(B, 2) * (C - E) - 6 * E * (C + E) * ((1 - 2 * v) * C - 2 * v * E)) / Math.Pow(H, 5) - 30 * E * Math.Pow(B, 2) * C * (C + E) / Math.Pow(H, 7) - 4 * (1 - v) * (1 - 2 * v) / (H * (H + C + E)) * (1 - Math.Pow(B, 2) / (H * (H + C + E)) - Math.Pow(B, 2) / Math.Pow(H, 2)))
                ' The result is cos(THETArad)·x-stress + sin(THETArad)·y-stress. THETArad = 0
                ' returns the x stress alone and π/2 the y stress alone.
                stresszM = stressxm * Math.Cos(THETArad) + stressym * Math.Sin(THETArad)
            Catch ex As Exception

            End Try
            Return stresszM
        End Function

        ''' <summary>
        ''' Shear stress using the same E, C, D, G and r2 as Point_Load_Mindlin_Sz_3D, with the same
        ''' guards. The whole expression is scaled by B, so a point with yC = yL gives 0. Since B is
        ''' an absolute value, that factor is never negative.
        ''' </summary>
        Public Shared Function Point_Load_Mindlin_Tyz_3D(ByRef Py As Double, ByRef zSur As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double
            Dim A As Double, B As Double, C As Double, D As Double
            Dim E As Double
            Dim F As Double, G As Double
            Dim stressM As Double = 0
            'Angle theta in radian
            Try
                A = Math.Abs(xC - xL)
                B = Math.Abs(yL - yC)
                E = zSur - zL        'depth of point load measured from the ground surface
                C = (zL - zC + 2 * E)
                D = (C - 2 * E)
                If E < 0 Then Exit Try
                If C < 0 Then Exit Try

                'Radius of point from applied load
                F = Math.Sqrt(A ^ 2 + B ^ 2)


                G = Math.Sqrt(F ^ 2 + D ^ 2)
                Dim r2 = Math.Sqrt(F ^ 2 + (C + E) ^ 2)
                stressM = -(Py * B / (8 * Math.PI * (1 - v))) * (-(1 - 2 * v) / (G) ^ 3 + (1 - 2 * v) / (r2) ^ 2 - (3 * (C - E) ^ 2) / (G) ^ 5 - (3 * (3 - 4 * v) * C * (C + E) - 3 * E * (C + E)) / (r2) ^ 5 - (30 * E * C * (C + E) ^ 2) / (r2) ^ 7)
            Catch ex As Exception
            End Try
            Return stressM
        End Function

        ''' <summary>
        ''' Same bracketed expression as Point_Load_Mindlin_Tyz_3D, but scaled by A, the absolute x
        ''' offset. A point with xC = xL therefore returns 0.
        ''' </summary>
        Public Shared Function Point_Load_Mindlin_Tzx_3D(ByRef Py As Double, ByRef zSur As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double
            Dim A As Double, B As Double, C As Double, D As Double
            Dim E As Double
            Dim F As Double, G As Double
            Dim stressM As Double = 0
            'Angle theta in radian
            Try
                A = Math.Abs(xC - xL)
                B = Math.Abs(yL - yC)
                E = zSur - zL        'depth of point load measured from the ground surface
                C = (zL - zC + 2 * E)
                D = (C - 2 * E)
                If E < 0 Then Exit Try
                If C < 0 Then Exit Try

                'Radius of point from applied load
                F = Math.Sqrt(A ^ 2 + B ^ 2)


                G = Math.Sqrt(F ^ 2 + D ^ 2)
                Dim r2 = Math.Sqrt(F ^ 2 + (C + E) ^ 2)
                stressM = -(Py * A / (8 * Math.PI * (1 - v))) * (-(1 - 2 * v) / (G) ^ 3 + ((1 - 2 * v) / (r2) ^ 2) - (3 * (C - E) ^ 2) / (G) ^ 5 - (3 * (3 - 4 * v) * C * (C + E) - 3 * E * (C + E)) / (r2) ^ 5 - (30 * E * C * (C + E) ^ 2) / (r2) ^ 7)
            Catch ex As Exception
            End Try
            Return stressM
        End Function


        ''' <summary>
        ''' Shear scaled by the product A·B, so a point level with the load in either horizontal
        ''' direction returns 0. It uses the same guards and the same distances G and r2 as the
        ''' other shear functions.
        ''' </summary>
        Public Shared Function Point_Load_Mindlin_Txy_3D(ByRef Py As Double, ByRef zSur As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double
            Dim A As Double, B As Double, C As Double, D As Double
            Dim E As Double
            Dim F As Double, G As Double
            Dim stressM As Double = 0
            'Angle theta in radian
            Try
                A = Math.Abs(xC - xL)
                B = Math.Abs(yL - yC)
                E = zSur - zL        'depth of point load measured from the ground surface
                C = (zL - zC + 2 * E)
                D = (C - 2 * E)
                If E < 0 Then Exit Try
                If C < 0 Then Exit Try


                'Radius of point from applied load
                F = Math.Sqrt(A ^ 2 + B ^ 2)


                G = Math.Sqrt(F ^ 2 + D ^ 2)
                Dim r2 = Math.Sqrt(F ^ 2 + (C + E) ^ 2)
                stressM = -(Py * A * B / (8 * Math.PI * (1 - v))) * ((-3 * (C - E) / Math.Pow(G, 5)) - (3 * (3 - 4 * v) * (C - E)) / (Math.Pow(r2, 5)) + (4 * (1 - v) * (1 - 2 * v) * (1 / (r2 + C + E) + 1 / (r2))) / (Math.Pow(r2, 2) * (r2 + C + E)) - 30 * E * C * (C + E) / Math.Pow(r2, 7))
            Catch ex As Exception
            End Try

            Return stressM
        End Function

        ''' <summary>
        ''' Vertical stress at depth zDepth below one corner of a loaded Lx by By rectangle. The sum
        ''' of the Atan term and the correction term is multiplied by p/(2π). At zDepth = 0 with
        ''' both sides positive, Lx·By/0 becomes +Infinity, Atan gives π/2 and the correction is 0,
        ''' so the result is p/4.
        ''' </summary>
        Public Shared Function Rect_Load_Sz3D_Corner(ByRef p As Double, ByRef zDepth As Double, ByRef By As Double, ByRef Lx As Double) As Double

            'stress below the corner of a rectangle with sides Lx (x direction) and By (y direction)
            Dim R As Double = Math.Sqrt(Lx ^ 2 + zDepth ^ 2)
            Dim R2 As Double = Math.Sqrt(By ^ 2 + zDepth ^ 2)
            Dim R3 As Double = Math.Sqrt(Lx ^ 2 + By ^ 2 + zDepth ^ 2)
            ' Example: p = 100 with Lx = By = zDepth = 1 gives R = R2 = √2 and R3 = √3. Atan(1/√3)
            ' ≈ 0.5236 plus (1/√3)·(½ + ½) ≈ 0.5774 makes 1.1010, and ×100/(2π) the result is ≈
            ' 17.52.
            Rect_Load_Sz3D_Corner = p / (2 * Math.PI) * (Math.Atan((Lx * By) / (zDepth * R3)) + (Lx * By * zDepth / R3) * (1 / R ^ 2 + 1 / R2 ^ 2))
        End Function


        ''' <summary>
        ''' Corner x stress: the same Atan term minus Lx·By·zDepth/(R²·R3). Only R, built from Lx,
        ''' appears, so swapping Lx and By changes the result. Example with p = 100 and all sides 1:
        ''' (0.5236 − 1/(2√3))·100/(2π) ≈ 3.74.
        ''' </summary>
        Public Shared Function Rect_Load_Sx3D_Corner(ByRef p As Double, ByRef zDepth As Double, ByRef By As Double, ByRef Lx As Double) As Double
            Dim R As Double = Math.Sqrt(Lx ^ 2 + zDepth ^ 2)
            Dim R3 As Double = Math.Sqrt(Lx ^ 2 + By ^ 2 + zDepth ^ 2)
            Rect_Load_Sx3D_Corner = p / (2 * Math.PI) * (Math.Atan((Lx * By) / (zDepth * R3)) - ((Lx * By * zDepth) / (R ^ 2 * R3)))
        End Function

        ''' <summary>
        ''' Mirror of Rect_Load_Sx3D_Corner using R2, built from By. With equal sides it gives the
        ''' same value.
        ''' </summary>
        Public Shared Function Rect_Load_Sy3D_Corner(ByRef p As Double, ByRef zDepth As Double, ByRef By As Double, ByRef Lx As Double) As Double
            Dim R2 As Double = Math.Sqrt(By ^ 2 + zDepth ^ 2)
            Dim R3 As Double = Math.Sqrt(Lx ^ 2 + By ^ 2 + zDepth ^ 2)
            Rect_Load_Sy3D_Corner = p / (2 * Math.PI) * (Math.Atan((Lx * By) / (zDepth * R3)) - ((Lx * By * zDepth) / (R2 ^ 2 * R3)))
        End Function

        ''' <summary>
        ''' Vertical stress at (x, y, zDepth) from a uniform pressure p on a Bx by By rectangle
        ''' centred at (xCR, yCR). Each corner l defines a rectangle whose opposite corner is the
        ''' point. Its sides |x − A(l)| and |y − B(l)| go to the corner solution, and signed sums
        ''' cancel any area outside the load.
        ''' </summary>
        Public Shared Function Rect_Load_Sz3D(ByRef p As Double, ByRef zDepth As Double, ByRef Bx As Double, ByRef By As Double, ByRef xCR As Double, ByRef yCR As Double, ByRef x As Double, ByRef y As Double) As Double
            'Stress equations for rectangles by superposition of corner solutions. 3D
            Dim A(0 To 3) As Double 'x Values of Rectangle corners (1 to 4)
            Dim B(0 To 3) As Double 'y Values of Rectangle corners (1 to 4)
            ' Corner order is 0 top-left, 1 top-right, 2 bottom-right and 3 bottom-left, with
            ' "top" meaning larger y.
            A(0) = xCR - Bx / 2 : A(1) = xCR + Bx / 2 : A(2) = A(1) : A(3) = A(0)
            B(0) = yCR + By / 2 : B(1) = B(0) : B(2) = yCR - By / 2 : B(3) = B(2)
            'four corner rectangles are added or subtracted depending on where the point lies
            Dim A2(0 To 3) As Double
            Dim Bsign(0 To 3) As Double
            Dim IOI As Boolean
            For l = 0 To 3
                ' The y side goes into the By slot and the x side into the Lx slot, matching the
                ' corner function's argument order.
                A2(l) = Rect_Load_Sz3D_Corner(p, zDepth, Math.Abs(y - B(l)), Math.Abs(x - A(l)))
                Bsign(l) = 1
            Next
            IOI = True
            ' A point inside the load or on its edge keeps all four signs at +1, because the four
            ' corner rectangles tile the loaded area. Example: Bx = By = 2 centred at the origin,
            ' point (0,0), zDepth = 1 and p = 100 give four 1×1 corners, so 4·17.52 ≈ 70.1.
            If x >= A(0) And x <= A(1) AndAlso (y <= B(0) And y >= B(2)) Then IOI = False
            If IOI = True Then

                ' Point directly above or below the load's x span. The two rectangles reaching the
                ' far edge cover the load plus a strip, while the two near corners cover only that
                ' strip, so the near corners are subtracted.
                If x >= A(0) And x <= A(1) Then
                    If y > B(0) Then
                        Bsign(0) = -1
                        Bsign(1) = -1
                    Else ' y < B(2)
                        Bsign(2) = -1
                        Bsign(3) = -1
                    End If
                ElseIf x > A(1) Then
                    ' Diagonal case. The far-corner rectangle holds the load, two side strips and
                    ' their overlap. Subtracting the two adjacent corners removes the overlap
                    ' twice, and adding the near corner restores it once.
                    If y > B(0) Then
                        Bsign(0) = -1
                        Bsign(2) = -1
                    ElseIf y < B(2) Then
                        Bsign(1) = -1
                        Bsign(3) = -1
                    Else
                        ' Point to the right within the load's y range. The left-corner rectangles
                        ' span across the load and the right-corner ones cover only the gap.
                        ' Example: point (2,0) with the origin-centred 2×2 load gives 2·I(3,1) −
                        ' 2·I(1,1), where I(Lx,By) is the corner value.
                        Bsign(1) = -1
                        Bsign(2) = -1
                    End If
                Else ' such as x<a(0)
                    ' Mirror of the right-hand cases, with the left corners now nearer to the
                    ' point.
                    If y > B(0) Then
                        Bsign(1) = -1
                        Bsign(3) = -1
                    ElseIf y < B(2) Then
                        Bsign(0) = -1
                        Bsign(2) = -1
                    Else
                        Bsign(0) = -1
                        Bsign(3) = -1
                    End If

                End If

            End If
            ' Assigning the function name accumulates the signed total, which is returned on exit.
            Rect_Load_Sz3D = 0
            For l = 0 To 3
                Rect_Load_Sz3D = Rect_Load_Sz3D + A2(l) * Bsign(l)
            Next
        End Function

        ''' <summary>
        ''' Same corner superposition and sign rules as Rect_Load_Sz3D, but it uses the x-stress
        ''' corner solution.
        ''' </summary>
        Public Shared Function Rect_Load_Sx3D(ByRef p As Double, ByRef zDepth As Double, ByRef Bx As Double, ByRef By As Double, ByRef xCR As Double, ByRef yCR As Double, ByRef x As Double, ByRef y As Double, OptConsiderConfining As Boolean) As Double
            'Stress equations for rectangles by superposition of corner solutions. 3D
            Dim A(0 To 3) As Double 'x Values of Rectangle corners (1 to 4)
            Dim B(0 To 3) As Double 'y Values of Rectangle corners (1 to 4)
            A(0) = xCR - Bx / 2 : A(1) = xCR + Bx / 2 : A(2) = A(1) : A(3) = A(0)
            B(0) = yCR + By / 2 : B(1) = B(0) : B(2) = yCR - By / 2 : B(3) = B(2)
            'four corner rectangles are added or subtracted depending on where the point lies
            Dim A2(0 To 3) As Double
            Dim Bsign(0 To 3) As Double
            Dim IOI As Boolean
            For l = 0 To 3
                A2(l) = Rect_Load_Sx3D_Corner(p, zDepth, Math.Abs(y - B(l)), Math.Abs(x - A(l)))
                Bsign(l) = 1
            Next
            IOI = True
            If x >= A(0) And x <= A(1) AndAlso (y <= B(0) And y >= B(2)) Then IOI = False
            If IOI = True Then

                If x >= A(0) And x <= A(1) Then
                    If y > B(0) Then
                        Bsign(0) = -1
                        Bsign(1) = -1
                    Else ' y < B(2)
                        Bsign(2) = -1
                        Bsign(3) = -1
                    End If
                ElseIf x > A(1) Then
                    If y > B(0) Then
                        Bsign(0) = -1
                        Bsign(2) = -1
                    ElseIf y < B(2) Then
                        Bsign(1) = -1
                        Bsign(3) = -1
                    Else
                        Bsign(1) = -1
                        Bsign(2) = -1
                    End If
                Else ' such as x<a(0)
                    If y > B(0) Then
                        Bsign(1) = -1
                        Bsign(3) = -1
                    ElseIf y < B(2) Then
                        Bsign(0) = -1
                        Bsign(2) = -1
                    Else
                        Bsign(0) = -1
                        Bsign(3) = -1
                    End If

                End If
            End If
            Rect_Load_Sx3D = 0
            For l = 0 To 3
                Rect_Load_Sx3D = Rect_Load_Sx3D + A2(l) * Bsign(l)
            Next
            ' With OptConsiderConfining set, a point inside the loaded area or on its edge gets a
            ' quarter of the superposed value. Points outside are never reduced.
            If OptConsiderConfining And Not IOI Then
                Rect_Load_Sx3D = Rect_Load_Sx3D / 4
            End If
        End Function
        ''' <summary>
        ''' Same superposition as Rect_Load_Sz3D, but it uses the y-stress corner solution.
        ''' </summary>
        Public Shared Function Rect_Load_Sy3D(ByRef p As Double, ByRef zDepth As Double, ByRef Bx As Double, ByRef By As Double, ByRef xCR As Double, ByRef yCR As Double, ByRef x As Double, ByRef y As Double, OptConsiderConfining As Boolean) As Double
            'Stress equations for rectangles by superposition of corner solutions. 3D
            Dim A(0 To 3) As Double 'x Values of Rectangle corners (1 to 4)
            Dim B(0 To 3) As Double 'y Values of Rectangle corners (1 to 4)
            A(0) = xCR - Bx / 2 : A(1) = xCR + Bx / 2 : A(2) = A(1) : A(3) = A(0)
            B(0) = yCR + By / 2 : B(1) = B(0) : B(2) = yCR - By / 2 : B(3) = B(2)
            'four corner rectangles are added or subtracted depending on where the point lies
            Dim A2(0 To 3) As Double
            Dim Bsign(0 To 3) As Double
            Dim IOI As Boolean
            For l = 0 To 3
                A2(l) = Rect_Load_Sy3D_Corner(p, zDepth, Math.Abs(y - B(l)), Math.Abs(x - A(l)))
                Bsign(l) = 1
            Next
            IOI = True
            If x >= A(0) And x <= A(1) AndAlso (y <= B(0) And y >= B(2)) Then IOI = False
            If IOI = True Then

                If x >= A(0) And x <= A(1) Then
                    If y > B(0) Then
                        Bsign(0) = -1
                        Bsign(1) = -1
                    Else ' y < B(2)
                        Bsign(2) = -1
                        Bsign(3) = -1
                    End If
                ElseIf x > A(1) Then
                    If y > B(0) Then
                        Bsign(0) = -1
                        Bsign(2) = -1
                    ElseIf y < B(2) Then
                        Bsign(1) = -1
                        Bsign(3) = -1
                    Else
                        Bsign(1) = -1
                        Bsign(2) = -1
                    End If
                Else ' such as x<a(0)
                    If y > B(0) Then
                        Bsign(1) = -1
                        Bsign(3) = -1
                    ElseIf y < B(2) Then
                        Bsign(0) = -1
                        Bsign(2) = -1
                    Else
                        Bsign(0) = -1
                        Bsign(3) = -1
                    End If

                End If
            End If
            Rect_Load_Sy3D = 0
            For l = 0 To 3
                Rect_Load_Sy3D = Rect_Load_Sy3D + A2(l) * Bsign(l)
            Next
            ' The same quartering rule as Rect_Load_Sx3D applies to points inside the load or on
            ' its edge when OptConsiderConfining is set.
            If OptConsiderConfining And Not IOI Then
                Rect_Load_Sy3D = Rect_Load_Sy3D / 4
            End If
        End Function
    End Class
End Module
