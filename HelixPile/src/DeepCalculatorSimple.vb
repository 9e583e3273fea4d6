' Computes lateral and vertical soil stresses from point loads and from rectangular footings, and
' adds the resulting lateral pressures to a wall's spring nodes. The point-load functions take a
' load position and an observation position and return one stress component. Loads on the surface
' use Boussinesq forms, loads below it use Mindlin forms, and two more empirical lateral forms are
' provided. IntegrateFootingLoad and IntegrateFootingLoad_SZ split a footing into a grid of equal
' point loads, choose a surface or buried solution from the footing's elevation against the ground
' surface, and sum the cells. Calculate_Footing_Sx_Wall calls Footing_Sx at each wall node, clamps
' signs by the side the footing is on, and accumulates the results into the wall's QpresI and
' QpresJ for one stage. Elevations are read as z increasing upward, so a load only acts on points
' at or below it.
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports HelixPile.MOD_DeepCalculator
Imports HelixPile.MOD_Footings
Imports HelixPile.MOD_Loads
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_SupportElements
Imports HelixPile.MOD_UserDefinedEnums
Imports HelixPile.MOD_Water
Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Lateral stress at (xC, yC, zC) from a vertical point load Py at (xL, yL, zL) on the
        ''' surface, resolved onto a direction set by THETArad. Both horizontal offsets are absolute
        ''' values, so the result does not depend on which side of the load the point lies. The
        ''' Catch returns 0 on an exception, but floating-point division does not throw, so a zero
        ''' distance yields Infinity or NaN instead.
        ''' </summary>
        Public Shared Function Point_Load_Boussinesq_Sx_3D(ByRef Py As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double
            Point_Load_Boussinesq_Sx_3D = 0
            Try
                'https://doi.org/10.1016/j.soildyn.2011.03.006
                'Erickson and Stain corrected equations with tension cracks 
                Dim ΔΑx, ΔΑy, ΔΑz, r, Θ, ΘB, Ax, Ay, σx, σy, C1, C2, C3, C4, C5, r1, r2, z2, CrackFactor As Double
                ΔΑx = Math.Abs(xC - xL)
                ΔΑy = Math.Abs(yL - yC)
                ΔΑz = (zL - zC)

                ' A point above the load elevation (zC > zL) gets 0.
                If ΔΑz < 0 Then
                    Exit Function
                End If

                ' r is the horizontal distance and r1 the straight-line distance; with r1 = 0
                ' (point on the load) the stress terms below divide by zero.
                r = System.Math.Sqrt(System.Math.Pow(ΔΑx, 2) + System.Math.Pow(ΔΑy, 2))
                r1 = Math.Sqrt(System.Math.Pow(r, 2) + System.Math.Pow(ΔΑz, 2))


                'same equations as corrected boussinesq
                σx = -Py * (-3 * r ^ 2 * ΔΑz / (r1 ^ 5) + (1 - 2 * v) / (r1 * (r1 + ΔΑz))) / (2 * Math.PI)
                σy = -Py * (1 - 2 * v) * (ΔΑz / r1 ^ 3 - 1 / (r1 * (r1 + ΔΑz))) / (2 * Math.PI)

                Θ = Math.Atan(ΔΑy / ΔΑx) - THETArad
                ΘB = -Θ + System.Math.PI / 2

                ' Θ is the plan bearing of the point from the load minus the wall angle, and
                ' cos(π/2 − Θ) equals sin Θ, so this is σx·cosΘ + σy·sinΘ. When ΔΑx = 0 and ΔΑy >
                ' 0, Atan(+Infinity) gives π/2; when both offsets are 0 the ratio is NaN and NaN
                ' is returned.
                Point_Load_Boussinesq_Sx_3D = σx * Math.Cos(Θ) + σy * Math.Cos(ΘB)
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Vertical stress from a vertical surface point load, 3Py·z³/(2π·R⁵). Example: Py = 10 at
        ''' a point 1 unit straight below the load gives 30/(2π) ≈ 4.77. v and THETArad do not enter
        ''' the result.
        ''' </summary>
        Public Shared Function Point_Load_Boussinesq_Sz_3D(ByRef Py As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByRef v As Double, ByRef THETArad As Double) As Double
            Point_Load_Boussinesq_Sz_3D = 0
            'https://doi.org/10.1016/j.soildyn.2011.03.006
            'Erickson and Stain corrected equations with tension cracks 
            Dim ΔΑx, ΔΑy, ΔΑz, r, r1, CrackFactor, σz As Double
            ΔΑx = Math.Abs(xC - xL)
            ΔΑy = Math.Abs(yL - yC)
            ΔΑz = (zL - zC)

            If ΔΑz < 0 Then Exit Function
            ' The squared square root cancels, so r is simply the 3D distance between load and
            ' point.
            r = System.Math.Sqrt(System.Math.Pow(System.Math.Sqrt(System.Math.Pow(ΔΑx, 2) + System.Math.Pow(ΔΑy, 2)), 2) + System.Math.Pow(ΔΑz, 2))
            ' r = 0 means the point is on the load; returning 0 avoids dividing by zero.
            If r = 0 Then Exit Function

            σz = 3 * Py * ΔΑz ^ 3 / (2 * Math.PI * r ^ 5)

            Point_Load_Boussinesq_Sz_3D = σz
        End Function

        ''' <summary>
        ''' Lateral stress from a vertical point load buried below a free surface at elevation zS.
        ''' ΔΑz_Cz is the load's depth below zS; ΔΑz adds twice that depth to the vertical offset
        ''' and ΔΑz1 removes it again, leaving zL − zC. Example: zS = 10, zL = 8, zC = 5 gives depth
        ''' 2, ΔΑz = 7, ΔΑz1 = 3, and ΔΑz − ΔΑz_Cz = 5, the point's depth below zS.
        ''' </summary>
        Public Shared Function Point_Load_Mindlin_Sx_3D(ByRef Py As Double, ByRef zS As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double
            Point_Load_Mindlin_Sx_3D = 0
            Try
                'https://doi.org/10.1016/j.soildyn.2011.03.006
                'Erickson and Stain corrected equations with tension cracks 
                Dim ΔΑx, ΔΑy, ΔΑz_L, ΔΑz, ΔΑz1, ΔΑz_Cz, r, r1, r_Mirror, CrackFactor, σx1, σy1 As Double
                ΔΑx = Math.Abs(xC - xL)
                ΔΑy = Math.Abs(yL - yC)
                ΔΑz_Cz = (zS - zL)
                ΔΑz = (zL - zC) + 2 * ΔΑz_Cz
                ΔΑz1 = ΔΑz - 2 * ΔΑz_Cz

                ' A load above the surface (zL > zS) returns 0; IntegrateFootingLoad does not send
                ' such footings here.
                If ΔΑz_Cz < 0 Then Exit Function
                ' ΔΑz < 0 only when zC is higher than zS + (zS − zL), so such points return 0.
                If ΔΑz < 0 Then Exit Function

                ' r_Mirror uses the plain offset ΔΑz1 and r1 the enlarged offset ΔΑz; both share
                ' the horizontal distance r.
                r = System.Math.Sqrt(System.Math.Pow(ΔΑx, 2) + System.Math.Pow(ΔΑy, 2))
                r1 = Math.Sqrt(System.Math.Pow(r, 2) + System.Math.Pow(ΔΑz, 2))
                r_Mirror = Math.Sqrt(System.Math.Pow(r, 2) + System.Math.Pow(ΔΑz1, 2))

                'crack  equations
                'For tension cracks equations are the same as corrected mindlin no tension cracks
                σx1 = -(Py / (8 * Math.PI * (1 - v))) * ((1 - 2 * v) * (ΔΑz - ΔΑz_Cz) / r_Mirror ^ 3 - 3 * ΔΑx ^ 2 * (ΔΑz - ΔΑz_Cz) / r_Mirror ^ 5 + (1 + 2 * v) * (3 * (ΔΑz - ΔΑz_Cz) - 4 * v * (ΔΑz + ΔΑz_Cz)) / r1 ^ 3 - (3 * (3 - 4 * v) * ΔΑx ^ 2 * (ΔΑz - ΔΑz_Cz) - 6 * ΔΑz_Cz * (ΔΑz + ΔΑz_Cz) * ((1 - 2 * v) * ΔΑz - 2 * v * ΔΑz_Cz)) / r1 ^ 5 - 30 * ΔΑz_Cz * ΔΑx ^ 2 * ΔΑz * (ΔΑz + ΔΑz_Cz) / r1 ^ 7 - 4 * (1 - v) * (1 - 2 * v) / (r1 * (r1 + ΔΑz + ΔΑz_Cz)) * (1 - ΔΑx ^ 2 / (r1 * (r1 + ΔΑz + ΔΑz_Cz)) - ΔΑx ^ 2 / r1 ^ 2))
                σy1 = -(Py / (8 * Math.PI * (1 - v))) * ((1 - 2 * v) * (ΔΑz - ΔΑz_Cz) / r_Mirror ^ 3 - 3 * ΔΑy ^ 2 * (ΔΑz - ΔΑz_Cz) / r_Mirror ^ 5 + (1 + 2 * v) * (3 * (ΔΑz - ΔΑz_Cz) - 4 * v * (ΔΑz + ΔΑz_Cz)) / r1 ^ 3 - (3 * (3 - 4 * v) * ΔΑy ^ 2 * (ΔΑz - ΔΑz_Cz) - 6 * ΔΑz_Cz * (ΔΑz + ΔΑz_Cz) * ((1 - 2 * v) * ΔΑz - 2 * v * ΔΑz_Cz)) / r1 ^ 5 - 30 * ΔΑz_Cz * ΔΑy ^ 2 * ΔΑz * (ΔΑz + ΔΑz_Cz) / r1 ^ 7 - 4 * (1 - v) * (1 - 2 * v) / (r1 * (r1 + ΔΑz + ΔΑz_Cz)) * (1 - ΔΑy ^ 2 / (r1 * (r1 + ΔΑz + ΔΑz_Cz)) - ΔΑy ^ 2 / r1 ^ 2))

                ' σx1 uses the x offset and σy1 the y offset, and they are combined through the
                ' wall angle. The leading factor divides by (1 - v), so v = 1 gives Infinity
                ' or NaN instead of an exception, and the Catch does not see it.
                Point_Load_Mindlin_Sx_3D = σx1 * Math.Cos(THETArad) + σy1 * Math.Sin(THETArad)
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Vertical stress from a buried vertical point load, with the same offset set-up and
        ''' guards as Point_Load_Mindlin_Sx_3D. A third distance, r_Mirror2, uses ΔΑz + ΔΑz_Cz,
        ''' which equals zL − zC plus three times the load depth. THETArad does not appear in the
        ''' formula.
        ''' </summary>
        Public Shared Function Point_Load_Mindlin_Sz_3D(ByRef Py As Double, ByRef zS As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double
            Point_Load_Mindlin_Sz_3D = 0
            Try
                'https://doi.org/10.1016/j.soildyn.2011.03.006
                'Erickson and Stain corrected equations with tension cracks 
                Dim ΔΑx, ΔΑy, ΔΑz_L, ΔΑz, ΔΑz1, ΔΑz_Cz, r, r1, r_Mirror1, r_Mirror2, CrackFactor, σz1 As Double
                ΔΑx = Math.Abs(xC - xL)
                ΔΑy = Math.Abs(yL - yC)
                ΔΑz_Cz = (zS - zL)
                ΔΑz = (zL - zC) + 2 * ΔΑz_Cz
                ΔΑz1 = ΔΑz - 2 * ΔΑz_Cz

                If ΔΑz_Cz < 0 Then Exit Function
                If ΔΑz < 0 Then Exit Function

                r = System.Math.Sqrt(System.Math.Pow(ΔΑx, 2) + System.Math.Pow(ΔΑy, 2))
                r1 = Math.Sqrt(System.Math.Pow(r, 2) + System.Math.Pow(ΔΑz, 2))
                r_Mirror1 = Math.Sqrt(System.Math.Pow(r, 2) + System.Math.Pow(ΔΑz1, 2))
                r_Mirror2 = Math.Sqrt(System.Math.Pow(r, 2) + System.Math.Pow((ΔΑz + ΔΑz_Cz), 2))

                'crack  equations
                'For tension cracks equations are the same as corrected mindlin no tension cracks
                σz1 = -(Py / (8 * Math.PI * (1 - v))) * (-(1 - 2 * v) * (ΔΑz - ΔΑz_Cz) / r_Mirror1 ^ 3 + (1 - 2 * v) * (ΔΑz - ΔΑz_Cz) / r_Mirror2 ^ 3 - 3 * (ΔΑz - ΔΑz_Cz) ^ 3 / r_Mirror1 ^ 5 - (3 * (3 - 4 * v) * ΔΑz * (ΔΑz + ΔΑz_Cz) ^ 2 - 3 * ΔΑz_Cz * (ΔΑz + ΔΑz_Cz) * (5 * ΔΑz - ΔΑz_Cz)) / r_Mirror2 ^ 5 - 30 * ΔΑz_Cz * ΔΑz * (ΔΑz + ΔΑz_Cz) ^ 3 / r_Mirror2 ^ 7)

                ' σz1 depends on the horizontal offsets only through r, so it is the same at every
                ' bearing around the load.
                Point_Load_Mindlin_Sz_3D = σz1
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Lateral stress from a horizontal point load Px acting along x at depth zS − zL. Both
        ''' components carry the factor Px·ΔΑx with ΔΑx absolute, so a point with ΔΑx = 0 gets 0 and
        ''' the sign does not change from one side of the load to the other.
        ''' </summary>
        Public Shared Function Point_Load_Mindlin_Sx_3D_HorLoad(ByRef Px As Double, ByRef zS As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double

            Point_Load_Mindlin_Sx_3D_HorLoad = 0
            Try
                'https://doi.org/10.1016/j.soildyn.2011.03.006
                'Erickson and Stain corrected equations with tension cracks 
                Dim ΔΑx, ΔΑy, ΔΑz_L, ΔΑz, ΔΑz1, ΔΑz_Cz, r, r1, r_Mirror, r_Mirror2, CrackFactor, σx1, σy1 As Double
                ΔΑx = Math.Abs(xC - xL)
                ΔΑy = Math.Abs(yL - yC)
                ΔΑz_Cz = (zS - zL)
                ΔΑz = (zL - zC) + 2 * ΔΑz_Cz
                ΔΑz1 = ΔΑz - 2 * ΔΑz_Cz

                If ΔΑz_Cz < 0 Then Exit Function
                If ΔΑz < 0 Then Exit Function

                r = System.Math.Sqrt(System.Math.Pow(ΔΑx, 2) + System.Math.Pow(ΔΑy, 2))
                r1 = Math.Sqrt(System.Math.Pow(r, 2) + System.Math.Pow(ΔΑz, 2))
                r_Mirror = Math.Sqrt(System.Math.Pow(r, 2) + System.Math.Pow(ΔΑz1, 2))
                ' r_Mirror2 is the distance for the offset ΔΑz + ΔΑz_Cz, as in the vertical
                ' Mindlin function.
                r_Mirror2 = Math.Sqrt(System.Math.Pow(r, 2) + System.Math.Pow((ΔΑz + ΔΑz_Cz), 2))

                σx1 = -(Px * ΔΑx / (8 * Math.PI * (1 - v))) * (-(1 - 2 * v) / r_Mirror ^ 3 - (1 - 2 * v) * (5 - 4 * v) / r_Mirror2 ^ 3 - 3 * ΔΑx ^ 2 / r_Mirror ^ 5 - 3 * (3 - 4 * v) * ΔΑx ^ 2 / r_Mirror2 ^ 5 - 4 * (1 - v) * (1 - 2 * v) / (r_Mirror2 * (r_Mirror2 + ΔΑz + ΔΑz_Cz) ^ 2) * (3 - ΔΑx ^ 2 * (3 * r_Mirror2 + ΔΑz + ΔΑz_Cz) / (r_Mirror2 ^ 2 * (r_Mirror2 + ΔΑz + ΔΑz_Cz))) + 6 * ΔΑz_Cz / r_Mirror2 ^ 5 * (3 * ΔΑz_Cz - (3 - 2 * v) * (ΔΑz + ΔΑz_Cz) + 5 * ΔΑx ^ 2 * ΔΑz / r_Mirror2 ^ 2))
                σy1 = -(Px * ΔΑx / (8 * Math.PI * (1 - v))) * ((1 - 2 * v) / r_Mirror ^ 3 + (1 - 2 * v) * (3 - 4 * v) / r_Mirror2 ^ 3 - 3 * ΔΑy ^ 2 / r_Mirror ^ 5 - 3 * (3 - 4 * v) * ΔΑy ^ 2 / r_Mirror2 ^ 5 - 4 * (1 - v) * (1 - 2 * v) / (r_Mirror2 * (r_Mirror2 + ΔΑz + ΔΑz_Cz) ^ 2) * (1 - ΔΑy ^ 2 * (3 * r_Mirror2 + ΔΑz + ΔΑz_Cz) / (r_Mirror2 ^ 2 * (r_Mirror2 + ΔΑz + ΔΑz_Cz))) + 6 * ΔΑz_Cz / r_Mirror2 ^ 5 * (ΔΑz_Cz - (1 - 2 * v) * (ΔΑz + ΔΑz_Cz) + 5 * ΔΑy ^ 2 * ΔΑz / r_Mirror2 ^ 2))
                ' A point on the load makes r_Mirror 0, and 0·(1/0) is NaN; such components become
                ' 0 here instead of reaching a sum.
                If System.Double.IsNaN(σx1) Then σx1 = 0
                If System.Double.IsNaN(σy1) Then σy1 = 0
                Point_Load_Mindlin_Sx_3D_HorLoad = σx1 * Math.Cos(THETArad) + σy1 * Math.Sin(THETArad)
            Catch ex As Exception

            End Try
        End Function
        ''' <summary>
        ''' Splits a horizontal load into its plan x and y parts and adds their stresses. The y part
        ''' reuses the x-direction function with x and y swapped for both load and point and the
        ''' angle turned by π/2, so one formula serves both axes.
        ''' </summary>
        Public Shared Function Point_Load_Mindlin_Sx_3D_HorLoadXY(ByRef Pplanx As Double, ByRef Pplany As Double, ByRef zS As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, v As Double, ByRef THETArad As Double) As Double
            Point_Load_Mindlin_Sx_3D_HorLoadXY = Point_Load_Mindlin_Sx_3D_HorLoad(Pplanx, zS, xL, yL, zL, xC, yC, zC, v, THETArad) +
                Point_Load_Mindlin_Sx_3D_HorLoad(Pplany, zS, yL, xL, zL, yC, xC, zC, v, THETArad + pi / 2)

        End Function

        ''' <summary>
        ''' Lateral stress at (X, Y, Z) from footing F at stage MyN, found by splitting the footing
        ''' into an nx by ny grid and summing point-load stresses from each cell centre. Each cell
        ''' carries F.P/(nx·ny), since Area = Bx·By/(nx·ny). Example: P = 100 on a 2 by 2 footing
        ''' with Dx = Dy = 0.5 and nMin ≤ 4 gives a 4 by 4 grid and 6.25 per cell.
        ''' </summary>
        Public Shared Function IntegrateFootingLoad(ByRef F As Footing, ByRef MyN As Double, ByRef ST As Stage, ByRef MyW As WallResults, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef v As Double, ByRef THETArad As Double, ByRef tempWarningMindlin As Boolean, ByRef P3 As Project3D_Deep) As Double


            'Discretize Footings
            Dim nx, ny As Integer, StratYRight, StratYLeft As Double
            ' Cell count is the larger of Bx/Dx and nMin, and at least 1; assigning to an Integer
            ' rounds it, so Bx = 3, Dx = 0.4 gives 7.5, which rounds to 8.
            nx = Math.Max(F.Bx / F.Dx, F.nMin)
            nx = Math.Max(nx, 1)
            ny = Math.Max(F.By / F.Dy, F.nMin)
            ny = Math.Max(ny, 1)
            Dim i, j As Integer, Sum_s1, dx, dy, Px, Pz, Area, RotX, RotY, CorrectedPressure As Double
            Const W = 9.8
            Dim tx, tY As Double
            dx = F.Bx / nx
            dy = F.By / ny
            Area = dx * dy

            Dim Py, s1 As Double
            ' The stage index is capped at the upper bound of F.IsActive, so a stage past that
            ' bound reads the entry at the bound.
            Dim MyNI As Double = Math.Min(CDbl(F.IsActive.GetUpperBound(0)), MyN)
            Py = F.P(MyNI) * Area / (F.Bx * F.By)

            Dim x_temp, y_temp As Double
            Dim TEMP_ArrayEntries(nx - 1, ny - 1), Z_temp As Double
            For i = 0 To nx - 1
                For j = 0 To ny - 1
                    ' Cell centres sit half a cell in from the footing edge, measured from the
                    ' footing centre (F.x, F.y).
                    x_temp = F.x - F.Bx / 2 + dx * i + 0.5 * dx
                    y_temp = F.y - F.By / 2 + dy * j + 0.5 * dy
                    ' Each centre is turned about the footing centre by the footing angle (degrees
                    ' to radians) plus THETArad; the rotation is skipped when the sum is exactly
                    ' 0.
                    If F.THETA * pi / 180 + THETArad <> 0 Then Rotate_Coordinates(x_temp, y_temp, F.x, F.y, F.THETA * pi / 180 + THETArad)
                    If F.IsSurface Then
                        Sum_s1 += Point_Load_Boussinesq_Sx_3D(Py, x_temp, y_temp, F.z, X, Y, Z, v, THETArad)
                    Else
                        ' Z_temp depends only on MyN, F.x and ST, not on the cell, so every cell
                        ' takes the same branch below.
                        Z_temp = Y_SurfaceNoWalls(MyN, F.x, ST)
                        If F.z > Z_temp Then
                            ' Sum_s1 is set, not added to, so a footing above Z_temp ends with 0.
                            Sum_s1 = 0
                        Else
                            ' Exact Double equality picks the surface solution; a footing even
                            ' slightly below Z_temp goes to the Mindlin branch.
                            If F.z = Z_temp Then
                                Sum_s1 += Point_Load_Boussinesq_Sx_3D(Py, x_temp, y_temp, F.z, X, Y, Z, v, THETArad)
                            End If
                            If F.z < Z_temp Then
                                ' Below the surface the Mindlin solution is used, with Z_temp as the
                                ' free surface. Each cell's value is also kept in TEMP_ArrayEntries.
                                TEMP_ArrayEntries(i, j) = Point_Load_Mindlin_Sx_3D(Py, Z_temp, x_temp, y_temp, F.z, X, Y, Z, v, THETArad)
                                Sum_s1 += TEMP_ArrayEntries(i, j)
                            End If
                        End If

                    End If
                Next j
            Next i
            ' One NaN cell makes the whole sum NaN; the test then fails and the function returns
            ' its default 0.
            If Sum_s1.ToString <> "NaN" Then IntegrateFootingLoad = Sum_s1

        End Function

        ''' <summary>
        ''' Vertical stress at (X, Y, Z) from footing F, using the same grid and per-cell load as
        ''' IntegrateFootingLoad. A point at exactly the footing's elevation skips the grid: it gets
        ''' the full contact pressure if it lies inside the footing outline, else 0.
        ''' </summary>
        Public Shared Function IntegrateFootingLoad_SZ(ByRef F As Footing, ByRef MyN As Double, ByRef ST As Stage, ByRef MyW As WallResults, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef v As Double, ByRef THETArad As Double, ByRef P3 As Project3D_Deep) As Double


            'Discretize Footings
            Dim nx, ny As Integer, StratYRight, StratYLeft As Double
            nx = Math.Max(F.Bx / F.Dx, F.nMin)
            nx = Math.Max(nx, 1)
            ny = Math.Max(F.By / F.Dy, F.nMin)
            ny = Math.Max(ny, 1)
            Dim i, j As Integer, Sum_sz, dx, dy, Px, Pz, Area, RotX, RotY, CorrectedPressure As Double
            Const W = 9.8
            Dim tx, tY As Double
            dx = F.Bx / nx
            dy = F.By / ny
            Area = dx * dy

            Dim Py As Double
            Dim MyNI As Double = Math.Min(CDbl(F.IsActive.GetUpperBound(0)), MyN)
            Py = F.P(MyNI) * Area / (F.Bx * F.By)
            If Z = F.z Then
                'if the depth of the point is same as the footing depth, then we check if the point is within the footing or not, if it is within the poiint, 
                'then it is oaded and we add it to the final answer, other wise there is no effect and we add no load
                Dim xCor(3), yCor(3) As Double
                ' The four corners run around the rectangle from (x − Bx/2, y − By/2), forming a
                ' closed path for the inside test.
                xCor(0) = F.x - F.Bx / 2
                yCor(0) = F.y - F.By / 2
                xCor(1) = xCor(0) + F.Bx
                yCor(1) = yCor(0)
                xCor(2) = xCor(1)
                yCor(2) = F.y + F.By / 2
                xCor(3) = xCor(0)
                yCor(3) = yCor(2)
                ' Only the footing angle rotates the outline here; THETArad is not added, unlike
                ' the cell rotation in the grid branch.
                If F.THETA <> 0 Then Rotate_CoordinatesMult(xCor, yCor, F.x, F.y, F.THETA * pi / 180)
                Dim yDum() As Double
                ' When the call succeeds, the first and last entries of yDum bound the outline at
                ' X, and Y between them counts as inside.
                If Inter_ClosedPath_MultiYatX(xCor, yCor, yDum, X, Y <> 0) Then
                    If Y <= Math.Max(yDum(0), yDum(yDum.GetUpperBound(0))) And Y >= Math.Min(yDum(0), yDum(yDum.GetUpperBound(0))) Then
                        ' Example: P = 120 on a 2 by 3 footing gives 20, whatever the grid size.
                        Sum_sz = F.P(MyNI) / (F.Bx * F.By) 'vertical pressure fully transfers wit  no load linear dispesion = 1:0
                    Else
                        Sum_sz = 0
                    End If
                Else
                    Sum_sz = 0
                End If
            Else

                Dim x_temp, y_temp, ZTEMP As Double
                For i = 0 To nx - 1
                    For j = 0 To ny - 1
                        x_temp = F.x - F.Bx / 2 + dx * i + 0.5 * dx
                        y_temp = F.y - F.By / 2 + dy * j + 0.5 * dy
                        If F.THETA * pi / 180 + THETArad <> 0 Then Rotate_Coordinates(x_temp, y_temp, F.x, F.y, F.THETA * pi / 180 + THETArad)
                        If F.IsSurface Then
                            Sum_sz += Point_Load_Boussinesq_Sz_3D(Py, x_temp, y_temp, F.z, X, Y, Z, v, THETArad)
                        Else
                            ' As in IntegrateFootingLoad, ZTEMP is the same for every cell.
                            ZTEMP = Y_SurfaceNoWalls(MyN, F.x, ST)
                            If F.z > ZTEMP Then
                                ' Reset to 0, so a footing above ZTEMP contributes nothing.
                                Sum_sz = 0
                            Else
                                If F.z = ZTEMP Then
                                    Sum_sz += Point_Load_Boussinesq_Sz_3D(Py, x_temp, y_temp, F.z, X, Y, Z, v, THETArad)
                                End If
                                If F.z < ZTEMP Then

                                    Sum_sz += Point_Load_Mindlin_Sz_3D(Py, ZTEMP, x_temp, y_temp, F.z, X, Y, Z, v, THETArad)

                                End If

                            End If

                        End If
                    Next j
                Next i
            End If
            ' A NaN sum is dropped and the default 0 returned.
            If Sum_sz.ToString <> "NaN" Then IntegrateFootingLoad_SZ = Sum_sz

        End Function

        ''' <summary>
        ''' Lateral stress from a point load with offsets divided by H: 3Py/(2πH²)·Ax²·Az/(Ax² + Ay²
        ''' + Az²)^2.5. Example: H = 1, Py = 2π/3, Ax = Az = 1, Ay = 0 gives 1/2^2.5 ≈ 0.177.
        ''' THETArad is not used.
        ''' </summary>
        Public Shared Function Point_Load_Sx_3D_DB33(ByRef Py As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByRef H As Double, ByRef THETArad As Double)


            'Py_L unit weight of layer? due to point load? P/H
            'xL, yL, zL location of Py_L
            'xC, yC, zC location of observation point C
            Dim Θ, ΔpΔY, xProjec, yProjec As Double
            Dim ΔΑx, ΔΑy, ΔΑz, Ax, Ay, Az, Px, Py_temp, Pz As Double
            ' Points above the load elevation are skipped.
            If zC > zL Then
                Exit Function
            End If
            ΔΑx = Math.Abs(xC - xL)
            ΔΑy = Math.Abs(yC - yL)
            ΔΑz = Math.Abs(zL - zC)
            ΔpΔY = 3 * Py / (2 * Math.PI * H ^ 2)
            Ax = ΔΑx / H
            Ay = ΔΑy / H
            Az = ΔΑz / H


            Point_Load_Sx_3D_DB33 = ΔpΔY * (Ax ^ 2 * Az / (Ax ^ 2 + Az ^ 2 + Ay ^ 2) ^ 2.5)
        End Function

        ''' <summary>
        ''' Empirical lateral stress from a point load scaled by H, with two branches on Ax = ΔΑx/H
        ''' and a cosine reduction for offset along y.
        ''' </summary>
        Public Shared Function Point_Load_Sx_3D_AREMA(ByRef Py As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByRef H As Double, ByRef THETArad As Double) As Double
            'https://doi.org/10.1016/j.soildyn.2011.03.006
            'Py_L unit weight of layer? due to point load? P/H
            'xL, yL, zL location of Py_L
            'xC, yC, zC location of observation point C
            Dim Θ, ΔpΔY, xProjec, yProjec As Double
            Dim ΔΑx, ΔΑy, ΔΑz, Ax, Ay, Az, Px, Py_temp, Pz As Double
            If zC > zL Then
                Exit Function
            End If
            ΔΑx = Math.Abs(xC - xL)
            ΔΑy = Math.Abs(yC - yL)
            ΔΑz = Math.Abs(zL - zC)


            Ax = ΔΑx / H
            Az = ΔΑz / H
            ' Ax > 0.4 uses the form depending on both Ax and Az; otherwise the 0.28 form, which
            ' depends only on Az. Example: Py = 100, H = 10, Ax = Az = 0.5 gives
            ' 1.77·1·0.0625/0.125 = 0.885.
            If Ax > 0.4 Then
                Point_Load_Sx_3D_AREMA = 1.77 * (Py / (H ^ 2)) * ((Ax ^ 2) * (Az ^ 2)) / (((Ax ^ 2 + Az ^ 2)) ^ 3)
            Else
                Point_Load_Sx_3D_AREMA = 0.28 * (Py / (H ^ 2)) * Az ^ 2 / (((0.16 + Az ^ 2)) ^ 3)
            End If


            Dim Tetta As Double = 0
            ' Tetta is the plan angle of the point from the x axis and stays 0 when ΔΑx = 0,
            ' making the factor 1. Example: ΔΑx = ΔΑy gives Tetta = π/4 and a factor cos²(1.1·π/4)
            ' ≈ 0.42.
            If ΔΑx > 0 Then Tetta = Math.Atan(ΔΑy / ΔΑx)
            Point_Load_Sx_3D_AREMA *= Math.Cos(1.1 * Tetta) * Math.Cos(1.1 * Tetta)

        End Function

        ''' <summary>
        ''' Adds the lateral pressure from footing F to every spring node of wall MyW for stage MyN.
        ''' nA records which side of the wall the footing is on and decides which sign of pressure
        ''' is kept. Without averaging, each node takes the value at the wall reference point; with
        ''' averaging, values are averaged over points spread across the support spacing.
        ''' </summary>
        Public Shared Sub Calculate_Footing_Sx_Wall(ByRef F As Footing, ByVal MyN As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef IgnoreSigns As Boolean, ByRef DS As DesignSection, ByVal MyLF As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            'F = Footing to be evaluated
            'MyN = Load combination being evaluated, it has been used before as current layer is being evaluated but now for future use we use current layer
            'ST = Stage being evaluated
            'MyW = Wall object
            'IgnoreSigns = Always set to false, used during flac calculations
            Dim QLI(MyW.Nd) As Double 'Load on wall Side I at each spring node
            ' QLI and QLJ hold the I-side and J-side pressure of each node, indexed 0 to Nd.
            Dim QLJ(MyW.Nd) As Double
            Dim ANGRad, temp_sx As Double
            Dim i, j, nPoints As Integer, nA, Qx1, Qx2, Y1, x1, y2 As Double, str As String
            'nA = dir of loading: X = +1 or -1)
            Dim Xm, AX As Double
            Dim temp_x() As Object, ANGRADX As Double, Qx_temp(), AY, AAZ As Double

            ' DS.AngleFromY is in degrees; ANGRadX is its radian value and sets the direction of
            ' the averaging line below.
            ANGRadX = DS.AngleFromY * pi / 180
            Dim HArtificialFootingWarning As Boolean

            ' Caps the stage index at the upper bound of F.IsActive, as in the integration
            ' functions.
            Dim tempA As Integer = Math.Min(F.IsActive.GetUpperBound(0), MyN) 'tempA so that we have a lower upper bound when needed
            Dim tempX, tempY As Double
            tempY = MyW.RES.y
            If F.AverageLoad(tempA) = False Then

                ' With an unrotated wall, the footing's x against the wall x decides the side: at
                ' or left of the wall gives nA = 1, right gives −1. A rotated wall compares the
                ' footing's transformed x instead.
                If MyW.RES.xAxisRAD = 0 Then
                    If F.x <= MyW.RES.x Then
                        nA = 1
                        tempX = MyW.RES.x
                    Else
                        nA = -1
                        tempX = MyW.RES.x
                    End If
                Else
                    Dim VvtmpX As New MitaRen.Vertex
                    If F.GetTransformedCoordinates(MyW.RES.x, MyW.y(), Deg(MyW.RES.xAxisRAD)).x <= MyW.RES.x Then
                        nA = 1
                        tempX = MyW.RES.x
                        tempY = MyW.RES.y
                    Else
                        nA = -1
                        tempX = MyW.RES.x
                        tempY = MyW.RES.y
                    End If
                End If
                For i = 0 To MyW.Nd
                    Qx1 = 0 : Qx2 = 0
                    Try
                        ' Qx1 is reset before the call and read after it; an exception leaves 0
                        ' for this node.
                        Footing_Sx(F, MyN, ST, tempX, tempY, MyW.RES.EL(i), Qx1, nA, MyW, MyW.nPoissonI(i), ANGRadX, MyLF, HArtificialFootingWarning, DS, P3)
                    Catch exI As Exception
                        Qx1 = 0
                    End Try
                    ' Unless IgnoreSigns is set, the nA = 1 side keeps only non-negative values
                    ' and the −1 side only non-positive ones; the other sign becomes 0.
                    If IgnoreSigns = False Then
                        If nA = 1 Then Qx1 = Math.Max(Qx1, 0)
                        If nA = -1 Then Qx1 = Math.Min(Qx1, 0)
                    End If
                    ' A negative footing load paired with a positive pressure gives 0, on either
                    ' side.
                    If F.P(tempA) < 0 And Qx1 > 0 Then
                        Qx1 = 0
                    End If
                    If MyW.nPoissonI(i) <> MyW.nPoissonJ(i) Then
                        Qx2 = 0
                        Try
                            Footing_Sx(F, MyN, ST, tempX, tempY, MyW.RES.EL(i), Qx2, nA, MyW, MyW.nPoissonJ(i), ANGRadX, MyLF, HArtificialFootingWarning, DS, P3)
                        Catch exJ As Exception
                            Qx2 = 0
                        End Try
                        If IgnoreSigns = False Then
                            If nA = 1 Then Qx2 = Math.Max(Qx2, 0)
                            If nA = -1 Then Qx2 = Math.Min(Qx2, 0)
                        End If
                        If F.P(tempA) < 0 And Qx2 > 0 Then
                            Qx2 = 0
                        End If
                    Else
                        Qx2 = Qx1
                    End If
                    QLI(i) = Qx1
                    QLJ(i) = Qx2
                Next
                QLI(0) = 0
                QLJ(MyW.Nd) = 0
            End If

            If F.AverageLoad(tempA) = True Then ' I assumed it is for Avg load
                If F.x <= MyW.RES.x Then
                    nA = 1
                    tempX = MyW.RES.x
                Else
                    nA = -1
                    tempX = MyW.RES.x
                End If

                Dim dSpacing, H() As Double
                dSpacing = MyW.S
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            Maximum Support Spacing: S= " & dSpacing)
                ' Spacing over F.Dyw plus one, at least F.nMin, rounded to an Integer; dz =
                ' S/nPoints then spaces nPoints + 1 points from −S/2 to +S/2. Example: S = 2, Dyw
                ' = 0.5 gives nPoints = 5, dz = 0.4 and offsets −1, −0.6, …, +1.
                nPoints = (dSpacing / F.Dyw) + 1
                nPoints = Math.Max(nPoints, F.nMin)
                ReDim H(nPoints), temp_x(nPoints), Qx_temp(nPoints)
                Dim dz As Double = dSpacing / nPoints
                For i = 0 To nPoints
                    ' The points lie on a line through (tempX, tempY) at angle ANGRadX + π/2.
                    H(i) = tempY + (-dSpacing / 2 + dz * i) * Sin(ANGRadX + pi / 2)  'H is in the same coordinates as Y
                    temp_x(i) = tempX + (-dSpacing / 2 + dz * i) * Cos(ANGRadX + pi / 2)
                Next i

                'now load the wall 
                For i = 0 To MyW.Nd
                    Qx1 = 0 : Qx2 = 0
                    For j = 0 To nPoints
                        Footing_Sx(F, MyN, ST, temp_x(j), H(j), MyW.RES.EL(i), Qx_temp(j), nA, MyW, MyW.nPoissonI(i), ANGRadX, MyLF, HArtificialFootingWarning, DS, P3)
                        If IgnoreSigns = False Then
                            If nA = 1 Then Qx_temp(j) = Math.Max(Qx_temp(j), 0)
                            If nA = -1 Then Qx_temp(j) = Math.Min(Qx_temp(j), 0)
                        End If
                        ' With IgnoreSigns set, this branch keeps the opposite sign: non-positive
                        ' for nA = 1, non-negative for −1.
                        If IgnoreSigns = True Then
                            If nA = 1 Then Qx_temp(j) = Math.Min(Qx_temp(j), 0)
                            If nA = -1 Then Qx_temp(j) = Math.Max(Qx_temp(j), 0)
                        End If
                        Qx2 = Qx2 + Qx_temp(j)
                    Next
                    ' Average over all nPoints + 1 points, both ends included.
                    QLI(i) = Qx2 / (nPoints + 1)
                    If MyW.nPoissonI(i) <> MyW.nPoissonJ(i) Then
                        QLI(i) = 0
                        Qx2 = 0
                        For j = 0 To nPoints
                            Footing_Sx(F, MyN, ST, temp_x(j), H(j), MyW.RES.EL(i), Qx_temp(j), nA, MyW, MyW.nPoissonJ(i), ANGRadX, MyLF, HArtificialFootingWarning, DS, P3)
                            If IgnoreSigns = False Then
                                If nA = 1 Then Qx_temp(j) = Math.Max(Qx_temp(j), 0)
                                If nA = -1 Then Qx_temp(j) = Math.Min(Qx_temp(j), 0)
                            End If
                            If IgnoreSigns = True Then
                                If nA = 1 Then Qx_temp(j) = Math.Min(Qx_temp(j), 0)
                                If nA = -1 Then Qx_temp(j) = Math.Max(Qx_temp(j), 0)
                            End If

                            Qx2 = Qx2 + Qx_temp(j)
                        Next
                        QLI(i) = Qx2 / (nPoints + 1)
                    End If
                    QLJ(i) = QLI(i)
                Next
                ' Side I of the first node and side J of the last node are zeroed in the averaged case.
                QLI(0) = 0
                QLJ(MyW.Nd) = 0
            End If
            Dim QLItemp As String
            ' Final pass for both branches: pressures on springs inactive at stage MyN are
            ' dropped, using the left springs when nA = 1 and the right ones when nA = −1, and NaN
            ' becomes 0.
            For i = 0 To MyW.Nd
                If nA = 1 Then
                    If MyW.SpLI(i).IsActive(MyN) = False Then QLI(i) = 0
                    If MyW.SpLJ(i).IsActive(MyN) = False Then QLJ(i) = 0
                End If
                If nA = -1 Then
                    If MyW.SpRI(i).IsActive(MyN) = False Then QLI(i) = 0
                    If MyW.SpRJ(i).IsActive(MyN) = False Then QLJ(i) = 0
                End If

                QLItemp = QLI(i).ToString
                If QLItemp = "NaN" Then QLI(i) = 0

                QLItemp = QLJ(i).ToString
                If QLItemp = "NaN" Then QLJ(i) = 0

                ' Added to rather than assigned, so values already stored for stage MyN are kept
                ' and this footing's share stacks on them.
                MyW.QpresI(i, MyN) += QLI(i)
                MyW.QpresJ(i, MyN) += QLJ(i)
            Next
            ' The flag starts False and is passed only to Footing_Sx, so a True value comes from
            ' those calls; the message is written once per footing, after all nodes, and only when
            ' a scratch writer is given.
            If HArtificialFootingWarning = True Then
                Dim W As String = "Warning: Footing " & F.Name & ", is below surface and Mindlin equation is used." & vbCrLf
                W &= "  load on wall is integrated by diving footing in smaller point loads. However, some of these loads" & vbCrLf
                W &= "  appear to be very close to the wall and Mindlins equation appears to produce unreasonable results." & vbCrLf
                W &= "  for this reason, DeepXcav has used an upper limit to the additional surcharge that is not initially included in the equation." & vbCrLf
                W &= "  Please closely review the results for any theoretical inconsistencies."
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(W)
            End If
        End Sub


    End Class

End Module
