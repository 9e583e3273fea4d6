Imports System.Math
Imports HelixPile.MODgraphs

''' <summary>
''' A proper container for the main DEEP module
''' </summary>
Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple

#Region "Support loads calculations"


        ''' <summary>
        ''' Calculates the total Surcharge load at an x-z location on the wall (surface or downwards), without the possible surcharge static load, in kN/m2
        ''' </summary>
        ''' <param name="MyN">The index of the wall segment (when calculating the left or the right wall)</param>
        ''' <param name="x">The "x" coordinate of the point (the surface coordinate)</param>
        ''' <param name="z">The "z" coordinate of the point (depth)</param>
        ''' <param name="v">The Poisson coefficient in elasticity</param>
        ''' <param name="ST">The stage to calculate the results for</param>
        ''' <param name="MyW">The previous calculated wall results</param>
        ''' <param name="DS">The design section</param>
        ''' <param name="IncludeFieldSurchargesB">Include or not, the field surcharges in the calculation</param>
        ''' <param name="qPermCalculated">The calculated permanent surcharge load at the point.</param>
        ''' <remarks></remarks>
        Public Shared Function Calculate_SZ_StripLoads_AtPoint(ByRef MyN As Integer, ByRef S As List(Of MOD_StripSurcharges.Surcharge), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As MOD_StageClass.Stage, ByRef MyW As MOD_WallResults.WallResults, ByRef DS As MOD_DesignSection.DesignSection, ByRef qPermCalculated As Double, ByRef IncludeFieldSurchargesB As Boolean, ByRef sc As MOD_SoilCodes.SoilCodeCase, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            ' An empty list returns 0 and leaves qPermCalculated untouched.
            If S.Count = 0 Then Exit Function

            Dim SZ As Double               ' The Surcharge Sum result
            Dim P As Dpoint
            P.X = x
            P.Y = z

            SZ = 0
            Dim PsiG, PsiQ As Double


            Try
                If S.Count - 1 < 0 Then Exit Function
                For i = 0 To S.Count - 1 '{S: Surcharge In S}
                    ' Find ASG factors
                    Call MOD_SoilCodes.SetSoilCaseLoadFactors(S(i).Type, sc, PsiG, PsiQ, False, False)

                    ' Only surface field surcharges are dropped. Buried field surcharges are still
                    ' summed.
                    If IncludeFieldSurchargesB = False Then
                        If S(i).IsSurface And S(i).IsFieldSurcharge Then
                            Continue For
                        End If
                    End If
                    Dim sz_L As Double
                    If DS.UseRightWall = False Then
                        If S(i).IsActive(MyN) = True And S(i).IsOnWall = False Then
                            sz_L = SZ_StripLoad(S(i), MyN, P, v, S(i).IsSurface, ST, MyW, P3) 'Left and Right only here
                            ' Only PsiG scales each contribution, to both the total and the
                            ' permanent share.
                            SZ = SZ + sz_L * PsiG
                            If MOD_LoadTypes.LoadType.IsPermanent(S(i).Type) Then
                                ' qPermCalculated is only added to and never reset here, so the
                                ' caller must zero it first. It holds the permanent share already
                                ' multiplied by PsiG.
                                qPermCalculated = qPermCalculated + sz_L * PsiG
                            End If
                        End If
                    Else
                        If S(i).IsActive(MyN) = True And S(i).IsOnWall = False Then
                            ' A surcharge with WallIndex above 0 is evaluated with the stage
                            ' DS.Stages(MyN), indexed by the wall segment, instead of ST.
                            If S(i).WallIndex <= 0 Then
                                sz_L = SZ_StripLoad(S(i), MyN, P, v, S(i).IsSurface, ST, MyW, P3) 'Left and Right only here
                            Else
                                sz_L = SZ_StripLoad(S(i), MyN, P, v, S(i).IsSurface, DS.Stages(MyN), MyW, P3) 'Left and Right only here
                            End If
                            SZ = SZ + sz_L * PsiG
                            If MOD_LoadTypes.LoadType.IsPermanent(S(i).Type) Then
                                qPermCalculated = qPermCalculated + sz_L * PsiG
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
                Throw
            End Try


            Calculate_SZ_StripLoads_AtPoint = SZ
        End Function


        ''' <summary>
        ''' Calculates the "strip" Surcharge load at an x-z location on the wall (from surface downwards), without the possible surcharge static load, in kN/m2  (Using flat packed figures)
        ''' </summary>
        ''' <param name="MyS">The surcharge to calculate the results for</param>
        ''' <param name="MyN">The index of the wall segment (when calculating the left or the right wall)</param>
        ''' <param name="P">The calculation point (x-z local coordinates)</param>
        ''' <param name="v">The Poisson coefficient in elasticity</param>
        ''' <param name="IsSurface">Calculate for edge surface or for the actual surcharge?</param>
        ''' <param name="MyST">The project stage</param>
        ''' <param name="MyW">The previous calculated wall resutls</param>
        ''' <remarks></remarks>
        Public Shared Function SZ_StripLoad(ByRef MyS As MOD_StripSurcharges.Surcharge, ByVal MyN As Integer, ByVal P As Dpoint, ByVal v As Double, ByVal IsSurface As Boolean, ByRef MyST As MOD_StageClass.Stage, ByRef MyW As MOD_WallResults.WallResults, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            ' Each strip is cut into Dist equal segments, so a 5 m strip gives 0.1 m pieces and 50
            ' calls to DZ_StripLoad. A larger Dist costs proportionally more time.
            Dim Dist As Integer = 50 ' Distance on the wall between points that will be calculated (scale factor, for faster calculations we should put a larger value here) (rather 5 to 10 is normally enough)

            Dim x, z As Double
            Dim p1, p2, q1, q2 As Dpoint
            Dim dx, dy, extrax, extraz As Double
            Dim qx, qz, ysr As Double
            Dim SZ_Load As Double = 0

            dx = MyS.x(1) - MyS.x(0)
            dy = MyS.z(1, MyN) - MyS.z(0, MyN)
            Try

                ' Check for condition that we should proceed with the calculation
                If MyS.IsOnWall Then
                    ' Loads applied on the wall give 0 here, so they are not counted twice.
                    GoTo pn 'This surcharge is already calculated separately (on the wall)
                End If

                If MyS.IsSurface Then
                    ' Surcharge is at surface
                    extrax = dx / Dist

                    p1.X = MyS.x(0)
                    p1.Y = MyS.z(0, MyN)
                    q1.X = MyS.Qx(0, MyN)
                    q1.Y = MyS.Qz(0, MyN)
                    ' For accuracy if surcharge is centered one can start from the center???
                    If dx = 0 Then
                        SZ_Load = 0
                        GoTo pn
                    End If
                    Try
                        qx = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / dx
                    Catch ex As Exception
                        qx = 0
                    End Try

                    Try
                        qz = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / dx
                    Catch ex As Exception
                        qz = 0
                    End Try

                    ' A point lying exactly on the surface inside the strip takes the load
                    ' intensity directly. With Qz 10 to 20 kN/m2 over x 0 to 4, qz = 2.5 and P.X =
                    ' 2 gives 15 kN/m2.
                    If P.Y = MOD_SVE.Y_SurfaceNoWalls(MyN, P.X, MyST) And P.X >= p1.X And P.X <= MyS.x(1) Then
                        ' No need to integrate the constant part if the fixed surcharge.
                        SZ_Load = qz * (P.X - p1.X) + MyS.Qz(0, MyN)
                        GoTo pn
                    End If

                    For x = MyS.x(0) + extrax To MyS.x(1) Step extrax
                        p1.X = x - extrax
                        ' Segment ends follow the surface profile rather than the surcharge's
                        ' stored z, so sloped ground is integrated along its own shape.
                        p1.Y = MOD_SVE.Y_SurfaceNoWalls(MyN, x - extrax, MyST)

                        p2.X = x
                        p2.Y = MOD_SVE.Y_SurfaceNoWalls(MyN, x, MyST)

                        q2.X = MyS.Qx(0, MyN) + qx * (x - MyS.x(0))
                        q2.Y = MyS.Qz(0, MyN) + qz * (x - MyS.x(0))

                        SZ_Load = SZ_Load + DZ_StripLoad(q1, q2, p1, p2, P, v, IsSurface)

                        ' The end intensity of one segment becomes the start of the next,
                        ' beginning from Qx(0) and Qz(0).
                        q1 = q2
                    Next
                Else ' NOT IsSurface

                    If MyS.x(0) <> MyS.x(1) Then

                        extrax = dx / Dist

                        p1.X = MyS.x(0)
                        p1.Y = MyS.z(0, MyN)
                        q1.X = MyS.Qx(0, MyN)
                        q1.Y = MyS.Qz(0, MyN)

                        Try
                            extraz = (MyS.z(1, MyN) - MyS.z(0, MyN)) / dx
                        Catch ex As Exception
                            extraz = 0
                        End Try

                        Try
                            qx = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / dx
                        Catch ex As Exception
                            qx = 0
                        End Try

                        Try
                            qz = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / dx
                        Catch ex As Exception
                            qz = 0
                        End Try

                        If P.X >= p1.X And P.X <= MyS.x(1) Then
                            If P.Y = p1.Y + dy / dx * (P.X - p1.X) Then
                                ' No need to integrate the constant part of the fixed surcharge.
                                SZ_Load = qz * (P.X - p1.X) + MyS.Qz(0, MyN)
                                GoTo pn
                            End If
                        End If

                        ' Non - surface load
                        For x = MyS.x(0) + extrax To MyS.x(1) Step extrax
                            p2.X = x
                            ysr = MOD_SVE.Y_SurfaceNoWalls(MyN, x, MyST)
                            p2.Y = MyS.z(0, MyN) + extraz * (x - MyS.x(0))
                            ' A load-line point with Y above the surface elevation carries no
                            ' load. A point exactly on the surface is treated as a surface load,
                            ' otherwise as a buried one. The flag of the segment end point decides
                            ' for the whole segment. IsSurface is ByVal, so the caller's value is
                            ' unchanged.
                            If p2.Y > ysr Then
                                q2.X = 0
                                q2.Y = 0
                            Else
                                If p2.Y = ysr Then
                                    q2.X = MyS.Qx(0, MyN) + qx * (x - MyS.x(0))
                                    q2.Y = MyS.Qz(0, MyN) + qz * (x - MyS.x(0))
                                    IsSurface = True
                                Else
                                    q2.X = MyS.Qx(0, MyN) + qx * (x - MyS.x(0))
                                    q2.Y = MyS.Qz(0, MyN) + qz * (x - MyS.x(0))
                                    IsSurface = False
                                End If
                            End If
                            SZ_Load = SZ_Load + DZ_StripLoad(q1, q2, p1, p2, P, v, IsSurface)

                            p1 = p2
                            q1 = q2
                        Next
                    Else
                        ' A vertical strip of zero height contributes nothing.
                        If dy = 0 Then
                            SZ_Load = 0
                            GoTo pn
                        End If

                        ' For a vertical strip extrax is a depth step, and qx and qz are rates per
                        ' metre of depth.
                        extrax = dy / Dist

                        p1.X = MyS.x(0)
                        p1.Y = MyS.z(0, MyN)
                        q1.X = MyS.Qx(0, MyN)
                        q1.Y = MyS.Qz(0, MyN)

                        Try
                            qx = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / dy
                        Catch ex As Exception
                            qx = 0
                        End Try

                        Try
                            qz = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / dy
                        Catch ex As Exception
                            qz = 0
                        End Try

                        For k As Integer = 1 To Dist
                            z = MyS.z(0, MyN) + extrax * k
                            p2.X = p1.X
                            p2.Y = z

                            ysr = MOD_SVE.Y_SurfaceNoWalls(MyN, p2.X, MyST)

                            ' Only segments whose end lies at or below the surface level are
                            ' integrated. p1 and q1 still advance, so the next segment starts from
                            ' this depth.
                            If ysr >= p2.Y Then ' For point NOT on the surface

                                q2.X = MyS.Qx(0, MyN) + qx * (z - MyS.z(0, MyN))
                                q2.Y = MyS.Qz(0, MyN) + qz * (z - MyS.z(0, MyN))
                                SZ_Load = SZ_Load + DZ_StripLoad(q1, q2, p1, p2, P, v, IsSurface)
                            End If

                            p1 = p2
                            q1 = q2
                        Next
                    End If

                End If

pn:
            Catch ex As Exception
                SZ_Load = 0
            End Try

            SZ_StripLoad = SZ_Load

        End Function

        ''' <summary>
        ''' Calculates the Vertical (z-direction) stress at a point (x-z local coordinate) for a "strip" load (a square surcharge on the soil surface)
        ''' </summary>
        ''' <param name="q1">The Entry (start) point of the distributed load line in terms of loading</param>
        ''' <param name="q2">The exit (end) point of the distributed load in terms of loading</param>
        ''' <param name="p1">The Entry (start) point of the distributed load line in terms of X-Y coordinates</param>
        ''' <param name="p2">The exit (end) point of the distributed load in terms of X-Y coordinates</param>
        ''' <param name="P">Calculation point (X-Z local coordinates)</param>
        ''' <param name="v">The Poisson coefficient at the soil</param>
        ''' <param name="IsSurface">Is it a surface distributed load or not?</param>
        ''' <remarks></remarks>
        Public Shared Function DZ_StripLoad(ByVal q1 As Dpoint, ByVal q2 As Dpoint, ByVal p1 As Dpoint, ByVal p2 As Dpoint, ByVal P As Dpoint, ByVal v As Double, ByVal IsSurface As Boolean) As Double

            DZ_StripLoad = 0

            Try
                Dim qp, qs As Double                  'Average L.A. at the load & soil
                Dim xp, zp As Double                  'Center of force
                Dim dp As Double                      'Vertical Distance
                Dim dx As Double                      'Horizontal distance between P and load centre

                Dim dPX As Double                     'Difference in X
                Dim dPZ As Double                     'Difference in Z
                Dim Lp As Double                      'Length of loading segment


                dPX = p2.X - p1.X
                dPZ = p2.Y - p1.Y
                ' For a vertical strip dPX = 0, so Lp equals the depth step.
                Lp = Pow(dPX ^ 2 + dPZ ^ 2, 0.5)

                ' Resultants are average intensity times segment length: 10 and 20 kN/m2 over 0.1
                ' m give 1.5 kN/m.
                qp = ((q1.X + q2.X) * Lp) / 2
                qs = ((q1.Y + q2.Y) * Lp) / 2

                'center of force earth side

                'q1
                '|\ o zp
                '|___\_____________
                'q2   xp  ------< x_____
                '
                ''by integral when qp=qp
                '
                ' (kN/m)   (m)
                'qp * Lp* xp = m2*kN/m
                'qs * Lp* zp = m2*kN/m

                If qp = 0 Then xp = (p1.X + p2.X) / 2 Else xp = p1.X + q1.X * Lp / qp * dPX / 2 + (q2.X - q1.X) * Lp / qp * dPX / 3
                If qs = 0 Then zp = (p1.Y + p2.Y) / 2 Else zp = p1.Y + q1.Y * Lp / qs * dPZ / 2 + (q2.Y - q1.Y) * Lp / qs * dPZ / 3

                ' Only distance magnitudes are passed on, so which side of the load P lies on is
                ' not kept.
                dp = Abs(zp - P.Y)
                dx = Abs(P.X - xp)

                DZ_StripLoad = SZ_LineLoad(qp, qs, v, dp, dx, IsSurface)

            Catch ex As Exception
                ' A failing segment adds 0 to the strip sum.
                DZ_StripLoad = 0
            End Try

        End Function


        ''' <summary>
        ''' Calculates the Horizontal (x-direction) stress at a point (x-z local coordinate) for a horizontal stress as a line load
        ''' </summary>
        ''' <param name="MyPX">The horizontal line load</param>
        ''' <param name="MyPZ">The vertical line load</param>
        ''' <param name="v">The Poisson coefficient at the soil</param>
        ''' <param name="DZ">The DZ vertical distance between the calculation point and the Line load application</param>
        ''' <param name="DX">The DX horizontal distance between the calculation point and the Line load application</param>
        ''' <param name="IsSurface">Is it a surface distributed load or not?</param>
        ''' <remarks></remarks>
        Public Shared Function SH_LineLoad(ByVal MyPX As Double, ByVal MyPZ As Double, ByVal v As Double, ByVal DZ As Double, ByVal DX As Double, ByVal IsSurface As Boolean, ByRef d As Double, ByVal Hwall As Double, ByRef UseHwallEquationB As Boolean, ByRef OptEquationApproach As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim mu As Double
            Dim TempD1, TempD2, a1, a_1 As Double
            Dim M, N As Double
            Dim Sx As Double = 0
            ' Approach 1 forces the surface formula, 2 and 4 the wall-height charts, and 3 the
            ' below-ground routine, whatever IsSurface and UseHwallEquationB say. Any other value
            ' falls through to those two flags. IsSurface still picks the horizontal-load formula
            ' at bn2.
            Select Case OptEquationApproach
                Case 1 : GoTo BodyB
                Case 2 : GoTo bn
                Case 3 : GoTo BelS
                Case 4 : GoTo bn
            End Select

            If IsSurface = True Then
                If UseHwallEquationB = False Then

' Surface line load: for P = 10 kN/m and DX = DZ = 1, Sx = 20/(4π) ≈ 1.59 kPa.
BodyB:              TempD1 = Pow(DX ^ 2 + DZ ^ 2, 2)
                    Sx = 2 * MyPZ * DX ^ 2 * DZ / (PI * TempD1)
                Else

' Hwall is ByVal, so forcing it to 1 only avoids dividing by zero here. mu is the horizontal
' distance ratio in this branch and is reused as the Poisson term below. Example: P = 10 kN/m,
' Hwall = 5, DX = 1 and DZ = 2.5 give mu = 0.2 and h* = 0.5, so Sx = 0.203·2·0.5/0.41² ≈ 1.21 kPa.
bn:                 If Hwall <= 0 Then Hwall = 1
                    mu = Max(Abs(DX / Hwall), 0)          ' Solution for Hstar
                    Dim h_star_stress = Max(DZ / Hwall, 0)
                    If mu <= 0.4 Then      ' Figure 5.22 MacGregor
                        Sx = 0.203 * MyPZ / Hwall * h_star_stress / Pow(0.16 + h_star_stress ^ 2, 2)
                    Else                  'Figure 5.23 MacGregor
                        Sx = 1.28 * MyPZ / Hwall * (h_star_stress * mu ^ 2) / Pow(mu ^ 2 + h_star_stress ^ 2, 2)
                    End If
                End If

            Else       ' Not IsSurface && Belowground
                mu = (1 - v) / v
                TempD2 = Sqrt(DX ^ 2 + DZ ^ 2)
                a1 = DZ + d
                a_1 = Sqrt(DX ^ 2 + (d + a1) ^ 2)
                ' This is the buried line-load solution for a load at depth d, using the direct
                ' distance TempD2 and the mirror-image distance a_1. The factors reduce to
                ' 1/(2(1-v)) and (1-2v)/(4(1-v)); for v = 0.3 they are 0.714 and 0.143. v must not
                ' be 0 or 1, or mu divides by zero.
                M = (a1 - d) * DX ^ 2 / TempD2 ^ 4 + ((a1 + d) * (DX ^ 2 + 2 * d ^ 2) - 2 * d * DX ^ 2) / a_1 ^ 4 + 8 * d * a1 * (d + a1) * DX ^ 2 / a_1 ^ 6
                M = M * (mu + 1) / (2 * mu)
                N = (-(a1 - d) / TempD2 ^ 2 + (a1 + 3 * d) / a_1 ^ 2 + 4 * a1 * DX ^ 2 / a_1 ^ 4) * (mu - 1) / (4 * mu)
                Sx = MyPZ / PI * (M + N)
            End If
            GoTo bn2

BelS:       ' Line load below ground
            ' For DZ < 0 or DX = 0 the vertical part stays 0.
            If DZ >= 0 And DX > 0 Then
                Sx = SH_LineLoad_ChinaDB33_T1008_2014(MyPZ, v, DZ, DX, IsSurface, d, Hwall, 2)
            End If

bn2:
            ' The horizontal component is added on top of whichever vertical-load result was
            ' chosen above. At the surface, Px = 10 kN/m and DX = DZ = 1 add 1.59 kPa.
            If MyPX <> 0 Then
                ' Horizontal line load
                If IsSurface Then
                    TempD1 = Pow(DX ^ 2 + DZ ^ 2, 2)
                    Sx = Sx + 2 * MyPX * DX ^ 3 / (PI * TempD1)
                Else
                    ' a_1 is still zero when the vertical part skipped the buried-load block
                    ' (approaches 1 to 4), so the buried-load terms are built here before the
                    ' horizontal part uses them.
                    If a_1 = 0 Then
                        mu = (1 - v) / v
                        TempD2 = Sqrt(DX ^ 2 + DZ ^ 2)
                        a1 = DZ + d
                        a_1 = Sqrt(DX ^ 2 + (d + a1) ^ 2)
                    End If
                    If a_1 > 0 Then
                        M = DX ^ 2 / TempD2 ^ 4 + (DX ^ 2 + 8 * d * a1 + 6 * d ^ 2) / a_1 ^ 4 + 8 * d * a1 * (d + a1) ^ 2 / a_1 ^ 6
                        M = M * (mu + 1) / (2 * mu)
                        N = (1 / TempD2 ^ 2 + 3 / a_1 ^ 2 - 4 * a1 * (d + a1) / a_1 ^ 4) * (mu - 1) / (4 * mu)
                        Sx = Sx + MyPX * DX / PI * (M + N)
                    End If
                End If 'IsSurface
            End If

            SH_LineLoad = Sx

        End Function 'SX_LOADLINE


#End Region

    End Class
End Module
