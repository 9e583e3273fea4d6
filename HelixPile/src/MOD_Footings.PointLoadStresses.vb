Imports System.Math
Imports System.Windows.Forms.DataVisualization.Charting
Imports HelixPile.MOD_StageClass

Imports DeepEx
Imports TriangleNet.Meshing.Iterators

Partial Module MOD_Footings

    Public Function Footing_Sz_AtCenter(ByRef F As Footing, ByRef MyN1 As Integer, ByRef Z1 As Double, ByRef SJG_05_2011_DEF As Boolean) As Double


        Dim MyN As Integer
        Dim PP As Double
        Dim dz As Double


        ' The stage index is clamped to the last IsActive entry, so any later stage reuses that
        ' stage's load. F.P must have at least as many entries as IsActive.
        MyN = Math.Min(MyN1, F.IsActive.GetUpperBound(0))
        ' dz is positive when the point lies below the pad base; points above the base get 0.
        dz = F.z - Z1
        If dz < 0 Then

            Footing_Sz_AtCenter = 0
            Exit Function

        ElseIf dz = 0 Then

            ' At base level the uniform contact pressure is returned without an influence factor.
            PP = F.P(MyN) / (F.Bx * F.By)

        Else

            Dim i As Integer
            Dim omega As Double, arctanhd As Double
            Dim boundb As Double, d As Double, b As Double
            Dim DenMi As Double, r1 As Double
            Dim termX As Double

            i = 1

            If SJG_05_2011_DEF = True Then

                d = F.By / F.Bx
                b = dz / F.Bx

                ' Example: Bx = By = 2 and dz = 2 give d = 1 and b = 1. Then omega = 0.3266,
                ' arctanhd = 0.2014, termX = 0.3361 and PP = 0.084 * P.
                omega = 2 * b * d * (1 + d ^ 2 + 8 * b ^ 2) / (Sqrt(1 + d ^ 2 + 4 * b ^ 2) * (1 + 4 * b ^ 2) * (d ^ 2 + 4 * b ^ 2))
                arctanhd = Atan(d / (2 * b * Sqrt(1 + d ^ 2 + 4 * b ^ 2)))
                termX = 2 / PI * (omega + arctanhd)

            Else

                boundb = 0

                d = F.By / dz
                b = F.Bx / dz
                r1 = b ^ 2 + d ^ 2 + 1
                DenMi = (b * d) ^ 2

                ' When (b*d)^2 exceeds r1, the denominator in the Atan below is negative and Atan
                ' falls below zero. Adding PI moves the angle onto the branch between PI/2 and PI
                ' that the closed form needs.
                If DenMi >= r1 Then
                    boundb = PI

                    i = 1

                End If

                ' Example: Bx = By = 2 and dz = 2 give b = d = 1, r1 = 3 and no PI shift. Then
                ' omega = 1.1547, the Atan term = PI/3 and termX = 0.1752.
                omega = 2 * b * d * Sqrt(r1) * (r1 + 1) / ((r1 + DenMi) * r1)
                arctanhd = Atan(2 * b * d * Sqrt(r1) / (r1 - i * DenMi)) + boundb
                termX = 1 / (4 * PI) * (omega + arctanhd)

            End If

            PP = termX * F.P(MyN) / (F.Bx * F.By)

        End If

        Footing_Sz_AtCenter = PP

    End Function

    Public Function Point_Load_Boussinesq_Sx_3D(ByRef Py As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByVal v As Double, ByRef THETArad As Double) As Double


        '****************************************************************************
        '    CALCULATE "Sx" VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC)
        '    FROM AN APPLIED *HORIZONTAL* POINT-LOAD IN THE x-DIR AS AT:
        '     (Gerrard C.M.-1982 Mathematics of Pile Engineering Chapter-2 (Telford)
        '                                and
        '     Garven,P.E. & Vallebona C.)
        '****************************************************************************
        'INPUTS:
        ':::::::
        'Py - Horizontal Point Load (in KN) IN x-direction   
        'xL, yL and zL - Coordinate X (m), Y (m) - Z (m) of Point Load (Pz)   
        'xC, yC and zC - Coordinate X (m), Y (m) - Z (m) of Point Cell (Calls)  
        'v - Poisson Ratio
        'THETArad - Orientation/angle of yp Plane from x-axis (in RADians)
        'OUTPUTS:
        ':::::::
        '- VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC) from HORIZONTAL Point-Load Py in x-direction

        Dim RadOut As Double
        Dim BigSigbar As Double
        Dim RoundR As Double
        Dim RoundR3D As Double
        Dim littlesigbar As Double
        Dim BETArad As Double
        Dim RoundZ As Double

        Try

            RadOut = Math.Abs(xC - xL)
            BigSigbar = Math.Abs(yL - yC)
            RoundZ = zL - zC

            ' Only cells at or below the load level get a value. Other cells, and any exception,
            ' leave the default of 0.
            If RoundZ >= 0 Then

                RoundR = Math.Sqrt(RadOut ^ 2 + BigSigbar ^ 2)
                RoundR3D = Math.Sqrt(RoundR ^ 2 + RoundZ ^ 2)
                ' With both plan offsets at 0 this is Atan(0/0), so a cell directly below the load
                ' gives NaN.
                BETArad = Math.Atan(BigSigbar / RadOut)

                littlesigbar = -Py * (-3 * RoundR ^ 2 * RoundZ / RoundR3D ^ 5 + (1 - 2 * v) / (RoundR3D * (RoundR3D + RoundZ))) / (2 * System.Math.PI)
                Dim bigsigbarTan As Double = -Py * (1 - 2 * v) * (RoundZ / RoundR3D ^ 3 - 1 / (RoundR3D * (RoundR3D + RoundZ))) / (2 * System.Math.PI)

                ' phi is the cell direction measured from the plane angle. Since psi = PI/2 - phi,
                ' the second term is the tangential stress times Sin(phi).
                Dim phi As Double = BETArad - THETArad
                Dim psi = (-phi + 0.5 * System.Math.PI)

                'Return Sigmaz
                Point_Load_Boussinesq_Sx_3D = littlesigbar * Math.Cos(phi) + bigsigbarTan * Math.Cos(psi)

            End If

        Catch ex As Exception

        End Try

    End Function

    Public Function Point_Load_Sx_3D_DB33(ByRef Py As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByRef H As Double, ByRef THETArad As Double)

        '****************************************************************************
        '    CALCULATE "Sx" VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC)
        '    FROM AN APPLIED *HORIZONTAL* POINT-LOAD IN THE x-DIR AS AT:
        '     (DB 3-3:CIRIA-R147: 1996 (Pg.73)
        '****************************************************************************
        'INPUTS:
        ':::::::
        'Py - Horizontal Point Load (in KN) IN x-direction   
        'xL, yL and zL - Coordinate X (m), Y (m) - Z (m) of Point Load (Pz)   
        'xC, yC and zC - Coordinate X (m), Y (m) - Z (m) of Point Cell (Calls)  
        'H = Buried Depth (in m) of Point Load below the Ground-Level (usually requires H >= 4.0*b (or so)
        'THETArad - Orientation/angle of yp Plane from x-axis (in RADians)
        'OUTPUTS:
        ':::::::
        '- VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC) from HORIZONTAL Point-Load Py in x-direction

        'Example: Py = 1000 (in kN/m) at xL,yL,zL = 0,0,-1 (in m)
        'H = 3 (in m) - Calc. at xC,yC,zC = 0,2,-1 (so Px = 2m from Pz (in m)
        'Sigma-x =  52.8 (kN/m2) - CIRIA DB 3-3 -1996 (Pg.74)

        Dim NormRadx As Double
        Dim NormRady As Double
        Dim NormRadz As Double
        Dim Radx As Double
        Dim Rady As Double
        Dim Radz As Double

        ' Cells above the load level return without a value.
        If zC > zL Then Exit Function

        Radx = Math.Abs(xC - xL)
        Rady = Math.Abs(yC - yL)
        Radz = Math.Abs(zL - zC)

        ' All offsets are scaled by H, so H must be non-zero. Example: Py = 1000, H = 2, Radx = 2,
        ' Rady = 0 and Radz = 2 give 119.37 * (1 / 5.657) = 21.1.
        NormRadx = Radx / H
        NormRady = Rady / H
        NormRadz = Radz / H

        Point_Load_Sx_3D_DB33 = 3 * Py / (2 * PI * H ^ 2) * (NormRadx ^ 2 * NormRadz / (NormRadx ^ 2 + NormRadz ^ 2 + NormRady ^ 2) ^ 2.5)


    End Function

    Public Function Point_Load_Sx_3D_AREMA(ByRef Py As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByRef H As Double, ByRef THETArad As Double) As Double

        '****************************************************************************
        '    CALCULATE "Sx" VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC)
        '    FROM AN APPLIED *HORIZONTAL* POINT-LOAD IN THE x-DIR AS AT:
        '     (AREMA 2013 PART-1-CHAPTER-8.2.4)
        '****************************************************************************
        'INPUTS:
        ':::::::
        'Py - Horizontal Point Load (in KN) IN x-direction   
        'xL, yL and zL - Coordinate X (m), Y (m) - Z (m) of Point Load (Pz)   
        'xC, yC and zC - Coordinate X (m), Y (m) - Z (m) of Point Cell (Calls)  
        'H = Buried Depth (in m) of Point Load below the Ground-Level (usually requires H >= 4.0*b (or so)
        'THETArad - Orientation/angle of yp Plane from x-axis (in RADians)
        'OUTPUTS:
        ':::::::
        '- VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC) from HORIZONTAL Point-Load Py in x-direction

        'Example: Py = 1000 (in kN/m) at xL,yL,zL = 0,0,-1 (in m)
        'H = 4 (in m) - Calc. at xC,yC,zC = 0,2,-1 (so Px = 2m from Pz (in m)
        'Sigma-x =  17.98 (kN/m2) - AREMA 2013 - Part 1 - Foundations and Wall Design - Chapt. 8.2.4

        Dim NormRadx As Double
        Dim NormRadz As Double
        Dim Radx As Double
        Dim Rady As Double
        Dim Radz As Double
        Dim theta As Double

        If zC > zL Then Exit Function

        Radx = Math.Abs(xC - xL)
        Rady = Math.Abs(yC - yL)
        Radz = Math.Abs(zL - zC)

        NormRadx = Radx / H
        NormRadz = Radz / H

        ' The form switches at a normalised x offset of 0.4. At that value the first form gives
        ' 0.2832*n^2/(0.16+n^2)^3 against 0.28*n^2/(0.16+n^2)^3 for the second, so the two nearly
        ' meet. Below 0.4 the x offset no longer enters. Example: Py = 1000, H = 4 and Radx = Radz
        ' = 2 give 55.31 before the spread factor.
        If NormRadx > 0.4 Then
            Point_Load_Sx_3D_AREMA = 1.77 * (Py / H ^ 2) * (NormRadx ^ 2 * NormRadz ^ 2) / (NormRadx ^ 2 + NormRadz ^ 2) ^ 3
        Else
            Point_Load_Sx_3D_AREMA = 0.28 * (Py / H ^ 2) * NormRadz ^ 2 / (0.16 + NormRadz ^ 2) ^ 3
        End If


        theta = 0
        ' With Radx = 0, theta stays 0, so a cell offset only in y gets no reduction. Example:
        ' theta = 45 degrees gives Cos(49.5 degrees)^2 = 0.422.
        If Radx > 0 Then
            theta = Math.Atan(Rady / Radx)
        End If
        Point_Load_Sx_3D_AREMA *= Cos(1.1 * theta) * Cos(1.1 * theta)

    End Function

    Public Function Point_Load_Boussinesq_Sz_3D(ByRef Py As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByRef v As Double, ByRef THETArad As Double) As Double


        '****************************************************************************
        '    CALCULATE "Sz" VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC)
        '    FROM AN APPLIED *HORIZONTAL* POINT-LOAD IN THE y-DIR AS AT:
        '     (Gerrard C.M.-1982 Mathematics of Pile Engineering Chapter-2 (Telford)
        '                            ()
        '     Garven,P.E. & Vallebona C.)
        '****************************************************************************
        'INPUTS:
        ':::::::
        'Py - Horizontal Point Load (in KN) IN y-direction   
        'xL, yL and zL - Coordinate X (m), Y (m) - Z (m) of Point Load (Pz)   
        'xC, yC and zC - Coordinate X (m), Y (m) - Z (m) of Point Cell (Calls)  
        'v - Poisson Ratio
        'THETArad - Orientation/angle of yp Plane from x-axis (in RADians)
        'OUTPUTS:
        ':::::::
        '- VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC) from HORIZONTAL Point-Load Py in y-direction

        Dim RadOut As Double
        Dim BigSigbar As Double
        Dim RoundR As Double
        Dim RoundZ As Double

        RadOut = System.Math.Abs(xC - xL)
        BigSigbar = Math.Abs(yL - yC)
        RoundZ = zL - zC

        Point_Load_Boussinesq_Sz_3D = 0

        If RoundZ >= 0 Then

            ' The nested square roots reduce to the straight 3D distance. Example: Py = 100
            ' directly above at depth 2 gives 3*100*8/(2*PI*32) = 11.94.
            RoundR = Sqrt(Sqrt(RadOut ^ 2 + BigSigbar ^ 2) ^ 2 + RoundZ ^ 2)

            ' The guard avoids dividing by zero when the cell coincides with the load.
            If RoundR <> 0 Then

                Point_Load_Boussinesq_Sz_3D = 3 * Py * RoundZ ^ 3 / ((2 * System.Math.PI) * RoundR ^ 5)

            End If

        End If

    End Function

    Public Function Point_Load_Mindlin_Sx_3D(ByRef Py As Double, ByRef zS As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByVal v As Double, ByRef THETArad As Double) As Double

        '****************************************************************************
        '    CALCULATE "Sx" VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC)
        '    FROM AN APPLIED *HORIZONTAL* POINT-LOAD IN THE x-DIR AS AT:
        '     (Gerrard C.M.-1982 Mathematics of Pile Engineering Chapter-7 (Telford)
        '                                and
        '     (Garven,P.E. & Vallebona C.)
        '****************************************************************************
        'INPUTS:
        ':::::::
        'Py - Horizontal Point Load (in KN) IN y-direction  
        'zS - Point where Ground-Level intersects the Point-Load Line (usu. = zO)
        'xL, yL and zL - Coordinate X (m), Y (m) - Z (m) of Point Load (yp)   
        'xC, yC and zC - Coordinate X (m), Y (m) - Z (m) of Point Cell (Calls)  
        'v - Poisson Ratio
        'THETArad - Orientation/angle of yp Plane from x-axis (in RADians)
        'OUTPUTS:
        ':::::::
        '- VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC) from VERTICAL Point-Load Pz

        Dim Radx As Double
        Dim Rady As Double
        Dim Radz As Double
        Dim rr1 As Double, rr2 As Double
        Dim z1 As Double, z2 As Double
        Dim ZZ As Double
        Dim BigSigxx As Double, BigSigyy As Double

        Point_Load_Mindlin_Sx_3D = 0
        Try

            Radx = Math.Abs(xC - xL)
            Rady = Math.Abs(yL - yC)
            ' Radz is the load's depth below ground, and z1 is the cell's depth below ground plus
            ' Radz. z2 equals zL - zC, so ZZ is the distance to the load and rr2 the distance to
            ' its mirror image above ground.
            Radz = zS - zL
            z1 = zL - zC + 2 * Radz
            z2 = z1 - 2 * Radz

            ' A load above ground level gives 0; so does a cell for which z1 is negative.
            If Radz < 0 Then Exit Function
            If z1 < 0 Then Exit Function

            rr1 = Math.Sqrt(Radx ^ 2 + Rady ^ 2)
            rr2 = Math.Sqrt(rr1 ^ 2 + z1 ^ 2)
            ZZ = Math.Sqrt(rr1 ^ 2 + z2 ^ 2)

            ' The prefactor divides by 1 - v, so v must stay below 1.
            BigSigxx = -Py / (8 * PI * (1 - v)) * _
                                                    ((1 - 2 * v) * (z1 - Radz) / ZZ ^ 3 - _
                                                    3 * Radx ^ 2 * (z1 - Radz) / ZZ ^ 5 + _
                                                    (1 + 2 * v) * (3 * (z1 - Radz) - 4 * v * (z1 + Radz)) / rr2 ^ 3 - _
                                                    (3 * (3 - 4 * v) * Radx ^ 2 * (z1 - Radz) - 6 * Radz * (z1 + Radz) * ((1 - 2 * v) * z1 - 2 * v * Radz)) / rr2 ^ 5 - _
                                                    30 * Radz * Radx ^ 2 * z1 * (z1 + Radz) / rr2 ^ 7 - _
                                                    4 * (1 - v) * (1 - 2 * v) / (rr2 * (rr2 + z1 + Radz)) * _
                                                    (1 - Radx ^ 2 / (rr2 * (rr2 + z1 + Radz)) - Radx ^ 2 / rr2 ^ 2))

            BigSigyy = -Py / (8 * PI * (1 - v)) * _
                                                    ((1 - 2 * v) * (z1 - Radz) / ZZ ^ 3 - _
                                                    3 * Rady ^ 2 * (z1 - Radz) / ZZ ^ 5 + _
                                                    (1 + 2 * v) * (3 * (z1 - Radz) - 4 * v * (z1 + Radz)) / rr2 ^ 3 - _
                                                    (3 * (3 - 4 * v) * Rady ^ 2 * (z1 - Radz) - 6 * Radz * (z1 + Radz) * ((1 - 2 * v) * z1 - 2 * v * Radz)) / rr2 ^ 5 - _
                                                    30 * Radz * Rady ^ 2 * z1 * (z1 + Radz) / rr2 ^ 7 - _
                                                    4 * (1 - v) * (1 - 2 * v) / (rr2 * (rr2 + z1 + Radz)) * _
                                                    (1 - Rady ^ 2 / (rr2 * (rr2 + z1 + Radz)) - Rady ^ 2 / rr2 ^ 2))

            ' BigSigxx and BigSigyy differ only in which plan offset is squared, and they are
            ' weighted by Cos and Sin of the plane angle.
            Point_Load_Mindlin_Sx_3D = (BigSigxx * Cos(THETArad)) + (BigSigyy * Sin(THETArad)) 'MASTER EQN for BigSigx!!!

        Catch ex As Exception

        End Try

    End Function
    Public Function Point_Load_Mindlin_Sz_3D(ByRef Py As Double, ByRef zS As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByVal v As Double, ByRef THETArad As Double) As Double


        '****************************************************************************
        '    CALCULATE "Sx" VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC)
        '    FROM AN APPLIED *HORIZONTAL* POINT-LOAD IN THE x-DIR AS AT:
        '     (Gerrard C.M.-1982 Mathematics of Pile Engineering Chapter-2 (Telford)
        '                                and
        '     Garven,P.E. & Vallebona C.)
        '****************************************************************************
        'INPUTS:
        ':::::::
        'Py - Horizontal Point Load (in KN) IN y-direction  
        'zS - Point where Ground-Level intersects the Point-Load Line (usu. = zO)
        'xL, yL and zL - Coordinate X (m), Y (m) - Z (m) of Point Load (yp)   
        'xC, yC and zC - Coordinate X (m), Y (m) - Z (m) of Point Cell (Calls)  
        'v - Poisson Ratio
        'THETArad - Orientation/angle of yp Plane from x-axis (in RADians)
        'OUTPUTS:
        ':::::::
        '- VERTICAL BOUSSINESQ STRESS AT POINT (xC,yC,zC) from VERTICAL Point-Load Pz

        Dim RadOut As Double
        Dim BigSigbar As Double
        Dim RoundZS As Double
        Dim littlesigbar As Double
        Dim RoundZ1 As Double
        Dim RoundZ2 As Double
        Dim RoundR0 As Double
        Dim RoundR1 As Double
        Dim RoundR2 As Double
        Dim RoundR3 As Double


        Point_Load_Mindlin_Sz_3D = 0

        Try

            RadOut = System.Math.Abs(xC - xL)
            BigSigbar = Math.Abs(yL - yC)
            ' As in Point_Load_Mindlin_Sx_3D, RoundR2 is the distance to the load and RoundR3 the
            ' distance to its mirror image above ground.
            RoundZS = zS - zL
            RoundZ1 = zL - zC + 2 * RoundZS
            RoundZ2 = RoundZ1 - 2 * RoundZS

            If RoundZS < 0 Then Exit Function
            If RoundZ1 < 0 Then Exit Function

            RoundR0 = Math.Sqrt(RadOut ^ 2 + BigSigbar ^ 2)
            RoundR1 = Math.Sqrt(RoundR0 ^ 2 + RoundZ1 ^ 2)
            RoundR2 = Math.Sqrt(RoundR0 ^ 2 + RoundZ2 ^ 2)
            RoundR3 = Math.Sqrt(RoundR0 ^ 2 + (RoundZ1 + RoundZS) ^ 2)

            ' The prefactor divides by 1 - v, so v = 1 is excluded.
            littlesigbar = -Py / (8 * PI * (1 - v)) * (-(1 - 2 * v) * (RoundZ1 - RoundZS) / RoundR2 ^ 3 + _
                                                                (1 - 2 * v) * (RoundZ1 - RoundZS) / RoundR3 ^ 3 - _
                                                                3 * (RoundZ1 - RoundZS) ^ 3 / RoundR2 ^ 5 - _
                                                                (3 * (3 - 4 * v) * RoundZ1 * (RoundZ1 + RoundZS) ^ 2 - 3 * RoundZS * (RoundZ1 + RoundZS) * (5 * RoundZ1 - RoundZS)) / RoundR3 ^ 5 - _
                                                                30 * RoundZS * RoundZ1 * (RoundZ1 + RoundZS) ^ 3 / RoundR3 ^ 7)

            Point_Load_Mindlin_Sz_3D = littlesigbar

        Catch ex As Exception

        End Try

    End Function

    Public Function Point_Load_Mindlin_Sx_3D_HorLoad(ByRef Px As Double, ByRef zS As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByVal v As Double, ByRef THETArad As Double) As Double

        '****************************************************************************
        '    CALCULATE "Sx" VERTICAL-STRESS (DUE TO X-DIR (12) POINT-LOAD) AT POINT (xC,yC,zC)
        '    FROM AN APPLIED *HORIZONTAL* POINT-LOAD IN THE X-DIR AS AT:
        '     (Gerrard C.M.-1982 Mathematics of Pile Engineering (Eq.7-16-Telford Pub)
        '                                and
        '     Garven,P.E. & Vallebona C.)
        '****************************************************************************
        '****************************************************************************
        'INPUTS:
        ':::::::
        'Px - Horizontal Point Load (in KN) in the x-direction
        'zS - Point where Ground-Level intersects the Point-Load Line (usu. = zO)
        'xL, yL and zL - Coordinate X (m), Y (m) - Z (m) of Point Load (yp)
        'xC, yC and zC - Coordinate X (m), Y (m) - Z (m) of Point Cell (Calls)
        'v - Poisson Ratio
        'THETArad - Orientation/angle of yp Plane from x-axis (in RADians)
        'OUTPUTS:
        ':::::::
        '- VERTICAL MINDLIN STRESS AT POINT (xC,yC,zC) from VERTICAL Point-Load Pz in z-direction

        Dim RadOut As Double
        Dim BigSigbar As Double
        Dim RoundZS As Double
        Dim RoundZ1 As Double
        Dim RoundZ2 As Double
        Dim RoundR0 As Double
        Dim RoundR1 As Double
        Dim RoundR2 As Double
        Dim RoundR3 As Double
        Dim SigZZa As Double, SigZZb As Double

        Point_Load_Mindlin_Sx_3D_HorLoad = 0

        Try

            RadOut = System.Math.Abs(xC - xL)
            BigSigbar = Math.Abs(yL - yC)
            RoundZS = zS - zL
            RoundZ1 = zL - zC + 2 * RoundZS
            RoundZ2 = RoundZ1 - 2 * RoundZS

            If RoundZS < 0 Then Exit Function
            If RoundZ1 < 0 Then Exit Function

            RoundR0 = Math.Sqrt(RadOut ^ 2 + BigSigbar ^ 2)
            RoundR1 = Math.Sqrt(RoundR0 ^ 2 + RoundZ1 ^ 2)
            RoundR2 = Math.Sqrt(RoundR0 ^ 2 + RoundZ2 ^ 2)
            RoundR3 = Math.Sqrt(RoundR0 ^ 2 + (RoundZ1 + RoundZS) ^ 2)

            ' The whole expression is scaled by RadOut, so a cell with no x offset gives 0 for
            ' SigZZa.
            SigZZa = (-Px * RadOut / (8 * PI * (1 - v))) * (-((1 - 2 * v) / (RoundR2 ^ 3)) - ((1 - 2 * v) * (5 - 4 * v) / RoundR3 ^ 3) - ((3 * RadOut ^ 2) / (RoundR2 ^ 5)) - (3 * (3 - 4 * v) * RadOut ^ 2 / (RoundR3 ^ 5)) - (4 * (1 - v) * (1 - 2 * v) / (RoundR3 * (RoundR3 + RoundZ1 + RoundZS) ^ 2)) * (3 - (RadOut ^ 2 * (3 * RoundR3 + RoundZ1 + RoundZS)) / (RoundR3 ^ 2 * (RoundR3 + RoundZ1 + RoundZS))) + 6 * RoundZS / RoundR3 ^ 5 * (3 * RoundZS - (3 - 2 * v) * (RoundZ1 + RoundZS) + 5 * RadOut ^ 2 * RoundZ1 / RoundR3 ^ 2))
            SigZZb = (-Px * RadOut / (8 * PI * (1 - v))) * ((1 - 2 * v) / (RoundR2 ^ 3) + (1 - 2 * v) * (3 - 4 * v) / RoundR3 ^ 3 - (3 * BigSigbar ^ 2) / (RoundR2 ^ 5) - (3 * (3 - 4 * v) * (BigSigbar ^ 2) / (RoundR3 ^ 5)) - (4 * (1 - v) * (1 - 2 * v) / (RoundR3 * (RoundR3 + RoundZ1 + RoundZS) ^ 2)) * (1 - (BigSigbar ^ 2 * (3 * RoundR3 + RoundZ1 + RoundZS)) / (RoundR3 ^ 2 * (RoundR3 + RoundZ1 + RoundZS))) + 6 * RoundZS / RoundR3 ^ 5 * (RoundZS - (1 - 2 * v) * (RoundZ1 + RoundZS) + 5 * (BigSigbar ^ 2) * RoundZ1 / RoundR3 ^ 2))

            ' NaN, for example when the cell coincides with the load, is dropped to 0. Infinite
            ' values are not filtered.
            If Double.IsNaN(SigZZa) Then SigZZa = 0.0#

            If Double.IsNaN(SigZZb) Then SigZZb = 0.0#

            Point_Load_Mindlin_Sx_3D_HorLoad = (SigZZa * Cos(THETArad)) + (SigZZb * Sin(THETArad))

        Catch ex As Exception

        End Try

    End Function
    Public Function Point_Load_Mindlin_Sx_3D_HorLoadXY(ByRef Pplanx As Double, ByRef Pplany As Double, ByRef zS As Double, ByRef xL As Double, ByRef yL As Double, ByRef zL As Double, ByRef xC As Double, ByRef yC As Double, ByRef zC As Double, ByVal v As Double, ByRef THETArad As Double) As Double

        ' The y component reuses the x solution with x and y swapped and the angle turned by 90
        ' degrees. Its Cos and Sin weights therefore become -Sin and Cos of THETArad.
        Point_Load_Mindlin_Sx_3D_HorLoadXY = Point_Load_Mindlin_Sx_3D_HorLoad(Pplanx, zS, xL, yL, zL, xC, yC, zC, v, THETArad) + Point_Load_Mindlin_Sx_3D_HorLoad(Pplany, zS, yL, xL, zL, yC, xC, zC, v, THETArad + 90 * Math.PI / 180)
    End Function
    Public Function IntegrateFootingLoad(ByRef F As Footing, ByRef MyN As Double, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef v As Double, ByRef THETArad As Double, ByRef tempWarningMindlin As Boolean, ByRef P3 As Project3D_Deep) As Double


        Dim nx As Integer
        Dim ny As Integer
        Dim sumP As Double
        Dim ix As Integer
        Dim iy As Integer
        Dim x1 As Double
        Dim y1 As Double
        Dim dXc As Double
        Dim dYc As Double
        Dim dXYc As Double
        Dim Pc As Double
        Dim zground As Double
        Dim Pxyz(,) As Double

        ' Assigning the Double ratio to an Integer rounds to nearest, with halves going to even:
        ' Bx/Dx = 2.5 gives 2 cells and 3.5 gives 4. A Dx of 0 makes the ratio infinite, and the
        ' conversion to Integer throws.
        nx = Math.Max(F.Bx / F.Dx, F.nMin)
        ' At least one cell per side keeps the grid non-empty and dXc finite.
        nx = System.Math.Max(nx, 1)
        ny = Math.Max(F.By / F.Dy, F.nMin)
        ny = System.Math.Max(ny, 1)

        dXc = F.Bx / nx
        dYc = F.By / ny
        dXYc = dXc * dYc

        ' Each cell carries an equal share of the pad load. Example: P = 400, Bx = By = 2 and nx =
        ' ny = 4 give 0.25 m2 cells and Pc = 25; the 16 cells sum back to 400.
        Pc = F.P(Math.Min(F.IsActive.GetUpperBound(0), MyN)) * dXYc / (F.Bx * F.By)    'Installed Load

        ReDim Pxyz(nx - 1, ny - 1)

        For ix = 0 To nx - 1
            For iy = 0 To ny - 1

                ' Cell centres sit half a cell in from the pad edge and are rotated about the pad
                ' centre afterwards.
                x1 = F.x - F.Bx / 2 + dXc * ix + 0.5 * dXc
                y1 = F.y - F.By / 2 + dYc * iy + 0.5 * dYc

                ' The pad angle is in degrees and is converted before adding THETArad, which is
                ' already in radians.
                If F.THETA * PI / 180 + THETArad <> 0 Then
                    Rotate_Coordinates(x1, y1, F.x, F.y, F.THETA * PI / 180 + THETArad)
                End If

                If F.IsSurface = True Then

                    sumP = sumP + Point_Load_Boussinesq_Sx_3D(Pc, x1, y1, F.z, X, Y, Z, v, THETArad)

                Else

                    zground = Y_Surface(MyN, F.x, ST, MyW, P3, False)
                    If F.z > zground Then

                        ' Ground level is sampled once, at the pad centre, so this branch is taken
                        ' for every cell alike. A pad whose base is above ground therefore always
                        ' returns 0.
                        sumP = 0.0#

                    ElseIf F.z = zground Then

                        sumP = sumP + Point_Load_Boussinesq_Sx_3D(Pc, x1, y1, F.z, X, Y, Z, v, THETArad)

                    ElseIf F.z < zground Then

                        Pxyz(ix, iy) = Point_Load_Mindlin_Sx_3D(Pc, zground, x1, y1, F.z, X, Y, Z, v, THETArad)
                        sumP = sumP + Pxyz(ix, iy)


                    End If

                End If
            Next
        Next

        ' A NaN sum leaves the result at its default of 0. A cell directly above the stress point
        ' is one source of NaN.
        If sumP.ToString <> "NaN" Then IntegrateFootingLoad = sumP

    End Function
    Public Function IntegrateFootingLoad_SZ(ByRef F As Footing, ByRef MyN As Double, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef v As Double, ByRef THETArad As Double, ByRef P3 As Project3D_Deep) As Double


        Dim nx As Integer
        Dim ny As Integer
        Dim sumP As Double
        Dim ix As Integer
        Dim iy As Integer
        Dim x1 As Double
        Dim y1 As Double
        Dim dXc As Double
        Dim dYc As Double
        Dim dXYc As Double
        Dim Pc As Double
        Dim zground As Double

        Dim PxyBor() As Double, RxyBor() As Double, RxyBor1() As Double

        nx = Math.Max(F.Bx / F.Dx, F.nMin)
        nx = System.Math.Max(nx, 1)
        ny = Math.Max(F.By / F.Dy, F.nMin)
        ny = System.Math.Max(ny, 1)

        dXc = F.Bx / nx
        dYc = F.By / ny
        dXYc = dXc * dYc

        ' Unlike IntegrateFootingLoad, MyN is not clamped here, so it must index F.P directly.
        Pc = F.P(MyN) * dXYc / (F.Bx * F.By)    'Installed Load


        ' At the pad's own level the grid sum cannot be used, because Point_Load_Boussinesq_Sz_3D
        ' returns 0 for every cell at zero depth. So the uniform contact pressure is applied
        ' inside the rotated footprint and 0 outside it.
        If Z = F.z Then

            ' Corners are listed in order around the pad so they form a closed outline before
            ' rotation.
            ReDim RxyBor(3), RxyBor1(3)
            RxyBor(0) = F.x - F.Bx / 2 : RxyBor1(0) = F.y - F.By / 2
            RxyBor(1) = RxyBor(0) + F.Bx : RxyBor1(1) = RxyBor1(0)
            RxyBor(2) = RxyBor(1) : RxyBor1(2) = F.y + F.By / 2
            RxyBor(3) = RxyBor(0) : RxyBor1(3) = RxyBor1(2)

            If F.THETA <> 0 Then Call Rotate_CoordinatesMult(RxyBor, RxyBor1, F.x, F.y, F.THETA * PI / 180)

            'Find Pxy at X (Add a Tolerance):
            If Mod_Math.Inter_ClosedPath_MultiYatX(RxyBor, RxyBor1, PxyBor, X, Not (Y = 0)) = True Then

                ' The point counts as inside when Y lies between the first and last crossings of
                ' the outline at X.
                If Y <= Math.Max(PxyBor(0), PxyBor(PxyBor.GetUpperBound(0))) And Y >= Math.Min(PxyBor(0), PxyBor(PxyBor.GetUpperBound(0))) Then
                    ' This is the same contact pressure Footing_Sz_AtCenter returns at dz = 0.
                    sumP = F.P(MyN) / (F.Bx * F.By)
                Else
                    sumP = 0
                End If
            Else
                sumP = 0
            End If

        Else

            '4/4/18 NEW:
            'SUM THE Z-DIR GRND STRESS DUE TO POINT LOAD INTEGRATION (Uniform Distributed Precalc'd Points):

            For ix = 0 To nx - 1
                For iy = 0 To ny - 1

                    x1 = F.x - F.Bx / 2 + dXc * ix + 0.5 * dXc
                    y1 = F.y - F.By / 2 + dYc * iy + 0.5 * dYc

                    If F.THETA * PI / 180 + THETArad <> 0 Then
                        Rotate_Coordinates(x1, y1, F.x, F.y, F.THETA * PI / 180 + THETArad)
                    End If

                    '4/4/18 NEW:
                    'Use (NO COMPLICATION!) - Normal Boussinessq (Works all the way THROUGH GND SURFACE INTO 3D VOLUME!):
                    'This is an IMPORTANT FEATURE of Footings!!

                    If F.IsSurface = True Then
                        sumP = sumP + Point_Load_Boussinesq_Sz_3D(Pc, x1, y1, F.z, X, Y, Z, v, THETArad)

                    Else

                        zground = Y_Surface(MyN, F.x, ST, MyW, P3, False)
                        If F.z > zground Then

                            ' Ground level is taken at the pad centre, so every cell takes this
                            ' branch and a pad above ground returns 0.
                            sumP = 0.0#

                        ElseIf F.z = zground Then

                            sumP = sumP + Point_Load_Boussinesq_Sz_3D(Pc, x1, y1, F.z, X, Y, Z, v, THETArad)

                        ElseIf F.z < zground Then

                            ' A buried pad uses the Mindlin solution, with the ground level at the
                            ' pad centre as the free surface.
                            sumP = sumP + Point_Load_Mindlin_Sz_3D(Pc, zground, x1, y1, F.z, X, Y, Z, v, THETArad)

                        End If

                    End If

                Next
            Next

        End If

        If sumP.ToString <> "NaN" Then IntegrateFootingLoad_SZ = sumP

    End Function
    Public Function IntegrateFootingLoad_SZ3D(ByRef F As Footing, ByRef MyN As Double, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef v As Double, ByRef THETArad As Double, ByRef P3 As Project3D_Deep) As Double


        Dim nx As Integer
        Dim ny As Integer
        Dim sumP As Double
        Dim ix As Integer
        Dim iy As Integer
        Dim x1 As Double
        Dim y1 As Double
        Dim dXc As Double
        Dim dYc As Double
        Dim dXYc As Double
        Dim Pc As Double

        Dim PxyBor() As Double, RxyBor() As Double, RxyBor1() As Double

        nx = Math.Max(F.Bx / F.Dx, F.nMin)
        nx = System.Math.Max(nx, 1)
        ny = Math.Max(F.By / F.Dy, F.nMin)
        ny = System.Math.Max(ny, 1)

        dXc = F.Bx / nx
        dYc = F.By / ny
        dXYc = dXc * dYc

        Pc = F.P(MyN) * dXYc / (F.Bx * F.By)    'Installed Load


        ' At the pad's own level the grid sum would be 0 for every cell, so the footprint test and
        ' the uniform contact pressure are used instead.
        If Z = F.z Then

            ReDim RxyBor(3), RxyBor1(3)
            RxyBor(0) = F.x - F.Bx / 2 : RxyBor1(0) = F.y - F.By / 2
            RxyBor(1) = RxyBor(0) + F.Bx : RxyBor1(1) = RxyBor1(0)
            RxyBor(2) = RxyBor(1) : RxyBor1(2) = F.y + F.By / 2
            RxyBor(3) = RxyBor(0) : RxyBor1(3) = RxyBor1(2)

            If F.THETA <> 0 Then Call Rotate_CoordinatesMult(RxyBor, RxyBor1, F.x, F.y, F.THETA * PI / 180)

            'Find Pxy at X (Add a Tolerance):
            If Mod_Math.Inter_ClosedPath_MultiYatX(RxyBor, RxyBor1, PxyBor, X, Not (Y = 0)) = True Then

                If Y <= Math.Max(PxyBor(0), PxyBor(PxyBor.GetUpperBound(0))) And Y >= Math.Min(PxyBor(0), PxyBor(PxyBor.GetUpperBound(0))) Then
                    sumP = F.P(MyN) / (F.Bx * F.By)
                Else
                    sumP = 0
                End If
            Else
                sumP = 0
            End If

        Else

            '4/4/18 NEW:
            'SUM THE Z-DIR GRND STRESS DUE TO POINT LOAD INTEGRATION (Uniform Distributed Precalc'd Points):

            For ix = 0 To nx - 1
                For iy = 0 To ny - 1

                    x1 = F.x - F.Bx / 2 + dXc * ix + 0.5 * dXc
                    y1 = F.y - F.By / 2 + dYc * iy + 0.5 * dYc

                    If F.THETA * PI / 180 + THETArad <> 0 Then
                        Rotate_Coordinates(x1, y1, F.x, F.y, F.THETA * PI / 180 + THETArad)
                    End If

                    ' There is no ground check here: every cell uses the half-space Boussinesq
                    ' form whether the pad is buried or not.
                    sumP = sumP + Point_Load_Boussinesq_Sz_3D(Pc, x1, y1, F.z, X, Y, Z, v, THETArad)
                Next
            Next

        End If

        If sumP.ToString <> "NaN" Then IntegrateFootingLoad_SZ3D = sumP

    End Function
    Public Function Calculate_SZ_Footing_AtPoint(ByRef MyN As Integer, ByRef FT As Footing, ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Double

        Dim Sigmaz_Footing As Double
        Dim TotalSigmaz As Double
        Dim xL As Double, xR As Double

        Calculate_SZ_Footing_AtPoint = 0

        If FT IsNot Nothing Then

            Try

                ' IsActive is indexed unclamped; an index out of range is caught and gives 0.
                If FT.IsActive(MyN) = True Then

                    If DS.UseRightWall = False Then

                        ' xL shifts MyW.X by the pad's y offset from the wall times the sine of
                        ' the section angle. xR adds the wall width projected by the cosine.
                        xL = MyW.X + (FT.y - MyW.Y) * Math.Sin(DS.AngleFromY * Math.PI / 180)
                        xR = MyW.X + MyW.W * Math.Cos(DS.AngleFromY * Math.PI / 180)

                        ' And binds tighter than OrElse, so there are three groups, each requiring
                        ' the pad base to be above the wall toe (Top - L). The pad is left out
                        ' when it lies in the band xL..xR, when it is left of xL with the point at
                        ' or past MyW.X + MyW.W, or when it is right of xR with the point at or
                        ' before MyW.X.
                        If Not (FT.x >= xL And FT.x <= xR AndAlso FT.z > MyW.Top - MyW.L OrElse FT.x <= xL And x >= MyW.X + MyW.W AndAlso FT.z > MyW.Top - MyW.L OrElse FT.x >= xR And x <= MyW.X AndAlso FT.z > MyW.Top - MyW.L) Then

                            Call Footing_Sz(FT, MyN, ST, x, y, z, Sigmaz_Footing, MyW, v, 0, P3)
                            TotalSigmaz = TotalSigmaz + Sigmaz_Footing

                        End If

                    Else 'Staged Wall


                        ' At least two staging entries are needed; with fewer, the exception is
                        ' caught and the result stays 0.
                        xL = DS.Staging(0).MyWall.X + (FT.y - DS.Staging(0).MyWall.Y) * Math.Sin(DS.AngleFromY * Math.PI / 180)
                        xR = DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W * Math.Cos(DS.AngleFromY * Math.PI / 180)
                        Dim xL1 As Double = DS.Staging(1).MyWall.X + (FT.y - DS.Staging(0).MyWall.Y) * Math.Sin(DS.AngleFromY * Math.PI / 180)
                        Dim xR1 As Double = DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W * Math.Cos(DS.AngleFromY * Math.PI / 180)

                        ' Beyond the single-wall cases, this adds the second wall's band, and a
                        ' pad in the gap between the walls when the point lies outside that gap.
                        If Not (FT.x >= xL And FT.x <= xR AndAlso FT.z > DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L OrElse FT.x >= xL1 And FT.x <= xR1 AndAlso FT.z > DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L OrElse FT.x <= xL And x >= DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W AndAlso FT.z > DS.Staging(0).MyWall.Top - MyW.L OrElse FT.x >= xR1 And x <= DS.Staging(1).MyWall.X AndAlso FT.z > DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L OrElse FT.x > xR And FT.x < xL1 AndAlso (x < xL OrElse x > xL1)) Then

                            Call Footing_Sz(FT, MyN, ST, x, y, z, Sigmaz_Footing, MyW, v, 0, P3)
                            TotalSigmaz = TotalSigmaz + Sigmaz_Footing

                        End If

                    End If

                End If

            Catch ex As Exception

            End Try

        End If

        Calculate_SZ_Footing_AtPoint = TotalSigmaz

    End Function
    Public Sub Find_Ylimits_Footings(ByRef MyN As Integer, ByRef MyW As WallInstance, ByRef SP As List(Of Support), ByRef F1 As List(Of Footing), ByRef y1 As Double, ByRef y2 As Double, ByRef SL As SlopeSearch)

        Dim u As Double
        Dim ymin As Double
        Dim ymax As Double
        Dim SoilPresent As Boolean = False

        ' Any L3D_Type other than 0 to 3 leaves both limits at 0.
        If SL.L3D_Type = 0 Then

            ymin = MyW.Y - MyW.S / 2
            ymax = MyW.Y + MyW.S / 2

        ElseIf SL.L3D_Type = 1 Then

            ' Type 1 starts from the wall centre line, so the strip always includes MyW.Y.
            ' Example: MyW.Y = 0 and one active pad at y = 3 with By = 2 give limits 0 and 4.
            ymin = MyW.Y
            ymax = MyW.Y

            Try

                For u = 0 To F1.Count - 1

                    If F1(u).IsActive(MyN) = True Then

                        ymin = Math.Min(ymin, F1(u).y - F1(u).By / 2)
                        ymax = Math.Max(ymax, F1(u).y + F1(u).By / 2)
                        SoilPresent = True

                    End If

                Next

                If SoilPresent = False Then

                    ymin = MyW.Y - MyW.S / 2
                    ymax = MyW.Y + MyW.S / 2

                End If

            Catch ex As Exception

                ymin = MyW.Y - MyW.S / 2
                ymax = MyW.Y + MyW.S / 2

            End Try

        ElseIf SL.L3D_Type = 2 Then
            Dim SWater As Double

            SWater = MyW.S
            ymin = MyW.Y - MyW.S / 2
            ymax = MyW.Y + MyW.S / 2

            Try

                ' An empty support list jumps to the Catch, which keeps the default width MyW.S.
                If SP.Count - 1 < 0 Then Throw New Exception

                For u = 0 To SP.Count - 1

                    If SP(u).IsActive(MyN) = True Then

                        ' The strip is never narrower than MyW.S.
                        SWater = Math.Max(SWater, SP(u).S)
                        SoilPresent = True

                    End If

                Next

                ymin = MyW.Y - SWater / 2
                ymax = MyW.Y + SWater / 2

            Catch ex As Exception

                ymin = MyW.Y - MyW.S / 2
                ymax = MyW.Y + MyW.S / 2

            End Try

        ElseIf SL.L3D_Type = 3 Then

            ' Min and Max make the order of the two offsets irrelevant.
            ymin = MyW.Y + Math.Min(SL.L3D_Ymin, SL.L3D_Yplus)
            ymax = MyW.Y + Math.Max(SL.L3D_Yplus, SL.L3D_Ymin)

        End If

        y1 = ymin
        y2 = ymax

    End Sub



End Module
