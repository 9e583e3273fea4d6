''' <summary>
''' Builds the lateral resistance-versus-displacement (p-y) curve of one soil layer from its
''' friction angle, cohesion and unit weight. inputSiltReese must run first: it stores the soil data
''' and precomputes the wedge coefficients and the initial stiffness Kpy, which every other method
''' reads. Pu gives the ultimate resistance at one depth as a frictional wedge term, scaled by a
''' depth factor and a slope factor, plus a cohesive term. Both recorder methods compute that
''' resistance at two fixed displacements and fit a power curve through them. MaterialRecorder
''' prints the points as a MultiLinear material line, and MaterialRecorderDeepFEM returns them as
''' mirrored arrays.
''' </summary>
Public Class siltReese
    Inherits Layer
    Dim phi As Single
    Dim a As Single
    Dim b As Single
    Dim Ka As Single
    ''' <summary>
    ''' At-rest earth pressure coefficient, used in C1, C4 and the cap inside A1.
    ''' </summary>
    Dim Ko As Single = 0.4
    Dim Kcoef As Single
    Dim cohesion As Single
    ''' <summary>
    ''' Depth coefficient in the cohesive term A2.
    ''' </summary>
    Dim J As Single = 0.5
    ''' <summary>
    ''' Wedge coefficients set once in inputSiltReese and reused at every depth through A1.
    ''' </summary>
    Dim C1 As Single, C2 As Single, C3 As Single, C4 As Single
    Dim Ast As Single
    Dim Bst As Single
    Dim Kc As Single, Kphi As Single
    ''' <summary>
    ''' Initial stiffness per unit depth; it sets the linear first segment of the recorded curves.
    ''' </summary>
    Dim Kpy As Single
    ''' <summary>
    ''' Set only from the friction angle and used only in the slope factor rr.
    ''' </summary>
    Dim Dr As Single
    Dim iscyclic As Boolean
    Public Overrides Sub inputSiltReese(gwater, startingDepth, endingDepth, angle, C, Vstress, specificWeight, cyclic, Optional k = 0)
        iscyclic = cyclic
        gw = gwater
        cohesion = C
        ' A zero friction angle becomes 0.1 degree, so every derived term below uses a small
        ' positive angle.
        If angle = 0 Then
            angle = 0.1
        End If
        stressZ = Vstress
        ' Below water the buoyant weight is used.
        If UnderWater = True Then
            gb = specificWeight - gw
        Else
            gb = specificWeight
        End If
        zi = startingDepth
        zf = endingDepth
        ' For example, 30 degrees gives 20 and 35 degrees gives 40.
        Dr = 4 * angle - 100

        ' Converts degrees to radians; b is the wedge angle of 45 degrees plus phi/2.
        phi = (angle * 2 * Math.PI / 360)
        a = phi / 2
        b = Math.PI / 4 + phi / 2
        Ka = Math.Tan(Math.PI / 4 - phi / 2) ^ 2
        ' When k is 0, stiffness comes from curve fits. For example, 35 degrees under water gives
        ' Kphi = 23457.5, and any angle below 29 degrees gets a fixed value. Zero cohesion makes
        ' the Kc fit negative, so it is floored at 0.1.
        If k = 0 Then
            If UnderWater = True Then
                Kphi = 1000 * (0.0763 * angle ^ 2 - 1.7052 * angle - 10.328)
                If angle < 29 Then
                    Kphi = 4389.5
                End If
            Else
                Kphi = 1000 * (0.1588 * angle ^ 2 - 4.5964 * angle + 5.0529)
                If angle < 29 Then
                    Kphi = 5308.1
                End If
            End If
            Kc = Math.Max(1000 * (-0.0018 * cohesion ^ 2 + 2.2466 * cohesion - 21.72), 0.1)
            Kpy = Kc + Kphi
        Else
            Kpy = k
        End If
        C1 = Ko * Math.Tan(phi) * Math.Sin(b) / Math.Tan(b - phi) / Math.Cos(a)
        C2 = Math.Tan(b) / Math.Tan(b - phi)
        C3 = Math.Tan(b) * Math.Tan(a)
        C4 = Ko * Math.Tan(b) * (Math.Tan(phi) * Math.Sin(b) - Math.Tan(a))
    End Sub
    ''' <summary>
    ''' Returns the ultimate resistance per unit length at depth zz for width D and slope angle
    ''' theta in degrees.
    ''' </summary>
    Public Overrides Function Pu(zz, D, theta)
        ' Depth below the reference is -z, and zt is the layer top. The effective vertical stress
        ' at z is stressZ + gb*(zt - z).
        Dim z As Single = zz - zo
        Dim zt As Single = zi - zo
        z = z + zgeor
        zt = zt + zgeor
        Dim rr As Double = 1
        ' The slope factor rr stays 1 on level ground. Otherwise the same earth-pressure
        ' expression is evaluated for a wall at theta+90 degrees (Nphie) and at 90 degrees (Nphi),
        ' and their ratio is reduced with Dr and sin(theta).
        If theta <> 0 Then
            Dim delta As Single = 0
            Dim phiw As Single = phi
            Dim angle0 As Single = theta
            theta = (theta + 90) * 2 * Math.PI / 360
            Dim Nphie As Single = ((Math.Sin(theta - phiw)) ^ 2) / (((Math.Sin(theta)) ^ 2) * (Math.Sin(theta + delta))) * 1 / ((1 - Math.Sqrt((Math.Sin(phiw + delta) * Math.Sin(phiw)) / (Math.Sin(theta + delta) * Math.Sin(theta)))) ^ 2)
            theta = Math.PI / 2
            Dim Nphi As Single = ((Math.Sin(theta - phiw)) ^ 2) / (((Math.Sin(theta)) ^ 2) * (Math.Sin(theta + delta))) * 1 / ((1 - Math.Sqrt((Math.Sin(phiw + delta) * Math.Sin(phiw)) / (Math.Sin(theta + delta) * Math.Sin(theta)))) ^ 2)
            ' For example, at 30 degrees Dr is 20, so the multiplier is 1.75. With theta = 10
            ' degrees this gives 1 - 1.75*0.1736 = 0.696 times the ratio, kept within 0.5 to 1.8.
            rr = Nphie / Nphi * (1 - (-0.05 * Dr + 2.75) * Math.Sin(angle0 * 2 * Math.PI / 360))
            rr = Math.Max(0.5, rr)
            rr = Math.Min(1.8, rr)
        End If
        ' Takes the smaller of the wedge resistance and the deep-flow resistance, both scaled by
        ' effective stress.
        Dim A1 = Math.Min((stressZ + gb * -(z - zt)) * ((C1 * -z + C2 * (D + (-z * C3)) + (-z * C4) - Ka * D)), (stressZ + gb * -(z - zt)) * (Ka * D * (Math.Tan(b) ^ 8 - 1) + Ko * D * Math.Tan(phi) * Math.Tan(b) ^ 4))
        Dim A2 As Double
        ' Cohesive resistance is capped at 9cD and reduced by 0.72 for cyclic loading.
        If iscyclic = True Then
            A2 = 0.72 * Math.Min(9 * cohesion * D, 3 * cohesion * D + (stressZ + gb * -(z - zt)) * D + J * -z * cohesion)
        Else
            A2 = Math.Min(9 * cohesion * D, 3 * cohesion * D + (stressZ + gb * -(z - zt)) * D + J * -z * cohesion)
        End If
        Dim A3 As Double
        ' Depth factor from depth/D. For example, at depth/D = 2 it is 1.4814 for static and
        ' 1.0563 for cyclic loading. Below 4 (cyclic) or 5 (static) diameters it is constant.
        If iscyclic = True Then
            If -z / D > 4 Then
                A3 = 0.9
            Else
                A3 = 0.0395 * (-z / D) ^ 3 - 0.3012 * (-z / D) ^ 2 + 0.6341 * (-z / D) + 0.6769
            End If
        Else
            If -z / D > 5 Then
                A3 = 0.88
            Else
                A3 = -0.005 * (-z / D) ^ 3 + 0.1403 * (-z / D) ^ 2 - 0.9946 * (-z / D) + 2.9494
            End If
        End If
        Return A3 * rr * A1 + A2
    End Function
    ''' <summary>
    ''' Writes one curve line to file number 1, which must already be open. Forces are scaled by
    ''' L*Pmult and displacements by Umult.
    ''' </summary>
    Public Overrides Sub MaterialRecorder(materialId, ByRef zz, D, L, theta, Optional ByVal Pmult = 1, Optional ByVal Umult = 1)
        Dim z As Single = zz - zo
        Dim zt As Single = zi - zo
        z = z + zgeor
        zt = zt + zgeor
        Dim rr As Single = 1
        If theta <> 0 Then
            Dim delta As Single = 0
            Dim phiw As Single = phi
            Dim angle0 As Single = theta
            theta = (theta + 90) * 2 * Math.PI / 360
            Dim Nphie As Single = ((Math.Sin(theta - phiw)) ^ 2) / (((Math.Sin(theta)) ^ 2) * (Math.Sin(theta + delta))) * 1 / ((1 - Math.Sqrt((Math.Sin(phiw + delta) * Math.Sin(phiw)) / (Math.Sin(theta + delta) * Math.Sin(theta)))) ^ 2)
            theta = Math.PI / 2
            Dim Nphi As Single = ((Math.Sin(theta - phiw)) ^ 2) / (((Math.Sin(theta)) ^ 2) * (Math.Sin(theta + delta))) * 1 / ((1 - Math.Sqrt((Math.Sin(phiw + delta) * Math.Sin(phiw)) / (Math.Sin(theta + delta) * Math.Sin(theta)))) ^ 2)
            rr = Nphie / Nphi * (1 - (-0.05 * Dr + 2.75) * Math.Sin(angle0 * 2 * Math.PI / 360))
            ' This method clamps rr to 0.5 to 2.
            rr = Math.Min(2, Math.Max(0.5, rr))
        End If

        ' Moves the ground surface slightly down, because y2000 below divides by -z.
        If z = 0 Then
            z = z - 0.001
        End If
        Dim A1 = Math.Min((stressZ + gb * -(z - zt)) * ((C1 * -z + C2 * (D + (-z * C3)) + (-z * C4) - Ka * D)), (stressZ + gb * -(z - zt)) * (Ka * D * (Math.Tan(b) ^ 8 - 1) + Ko * D * Math.Tan(phi) * Math.Tan(b) ^ 4))
        Dim A2 As Single
        If iscyclic = True Then
            A2 = 0.72 * Math.Min(9 * cohesion * D, 3 * cohesion * D + (stressZ + gb * -(z - zt)) * D + J * -z * cohesion)
        Else
            A2 = Math.Min(9 * cohesion * D, 3 * cohesion * D + (stressZ + gb * -(z - zt)) * D + J * -z * cohesion)
        End If
        Dim A3 As Single
        Dim A4 As Single
        ' A4 is the depth factor for the resistance at y100, the same way A3 sets it at y50.
        If iscyclic = True Then
            If -z / D > 4 Then
                A3 = 0.9
                A4 = 0.55
            Else
                A3 = 0.0395 * (-z / D) ^ 3 - 0.3012 * (-z / D) ^ 2 + 0.6341 * (-z / D) + 0.6769
                A4 = 0.0231 * (-z / D) ^ 3 - 0.2195 * (-z / D) ^ 2 + 0.516 * (-z / D) + 0.5194
            End If
        Else
            If -z / D > 5 Then
                A3 = 0.88
                A4 = 0.5
            Else
                A3 = -0.005 * (-z / D) ^ 3 + 0.1403 * (-z / D) ^ 2 - 0.9946 * (-z / D) + 2.9494
                A4 = -0.00021 * (-z / D) ^ 3 + 0.0709 * (-z / D) ^ 2 - 0.7025 * (-z / D) + 2.2311
            End If
        End If
        ' Fixed displacements from width. For D = 0.6 they are y0 = 0.045, y50 = 0.0225 and y100 =
        ' 0.01.
        Dim y0 As Double = 6 * D / 80
        Dim y50 As Double = 3 * D / 80
        Dim y100 As Double = D / 60

        Dim p0 As Double = A3 * rr * A1 + A2
        Dim p50 As Double = A4 * rr * A1 + A2
        ' Fits p = p100*y^(1/nn) through (y100, p50). The exponent comes from the secant slope gm
        ' between y100 and y50.
        Dim gm As Single = (p0 - p50) / (y50 - y100)
        Dim nn As Single = p50 / gm / y100
        Dim p100 As Single = p50 / y100 ^ (1 / nn)
        ' Finds where the linear stiffness Kpy*depth*y meets the power curve: solving Kpy*depth*y
        ' = p100*y^(1/nn) gives this exponent.
        Dim y2000 = (p100 / Kpy / -z) ^ (nn / (nn - 1))
        Dim p2000 = Kpy * -z * y2000
        ' Adds a midpoint on the power curve between that intersection and y100.
        Dim yu = (y2000 + y100) / 2
        Dim pyu = p100 * yu ^ (1 / nn)
        ' If the intersection lies beyond y100, the linear and curved segments are dropped. The
        ' curve starts at (y100, p50), rises to p0 at y50 and stays flat to y0.
        If y2000 > y100 Then
            PrintLine(1, "uniaxialMaterial MultiLinear " & materialId & " " & Umult * y100 & " " & L * Pmult * p50 & " " & Umult * y50 & " " & L * Pmult * p0 & " " & Umult * y0 & " " & L * Pmult * p0)
        Else
            PrintLine(1, "uniaxialMaterial MultiLinear " & materialId & " " & Umult * y2000 & " " & L * Pmult * p2000 & " " & Umult * yu & " " & L * Pmult * pyu & " " & Umult * y100 & " " & L * Pmult * p50 & " " & Umult * y50 & " " & L * Pmult * p0 & " " & Umult * y0 & " " & L * Pmult * p0)
        End If
    End Sub
    ''' <summary>
    ''' Builds the same backbone as arrays, symmetric about the origin. Pfem and Ufem are
    ''' reallocated each call.
    ''' </summary>
    Public Overrides Sub MaterialRecorderDeepFEM(ByRef Pfem(), ByRef Ufem(), materialId, ByRef zz, D, L, theta, Optional ByVal Pmult = 1, Optional ByVal Umult = 1)
        Dim z As Single = zz - zo
        Dim zt As Single = zi - zo
        z = z + zgeor
        zt = zt + zgeor
        Dim delta As Single
        Dim phiw As Single
        Dim rr As Single = 1
        If theta <> 0 Then
            delta = 0
            phiw = phi
            Dim angle0 As Single = theta
            theta = (theta + 90) * 2 * Math.PI / 360
            Dim Nphie As Single = ((Math.Sin(theta - phiw)) ^ 2) / (((Math.Sin(theta)) ^ 2) * (Math.Sin(theta + delta))) * 1 / ((1 - Math.Sqrt((Math.Sin(phiw + delta) * Math.Sin(phiw)) / (Math.Sin(theta + delta) * Math.Sin(theta)))) ^ 2)
            theta = Math.PI / 2
            Dim Nphi As Single = ((Math.Sin(theta - phiw)) ^ 2) / (((Math.Sin(theta)) ^ 2) * (Math.Sin(theta + delta))) * 1 / ((1 - Math.Sqrt((Math.Sin(phiw + delta) * Math.Sin(phiw)) / (Math.Sin(theta + delta) * Math.Sin(theta)))) ^ 2)
            rr = Nphie / Nphi * (1 - (-0.05 * Dr + 2.75) * Math.Sin(angle0 * 2 * Math.PI / 360))
            rr = Math.Max(0.5, rr)
            rr = Math.Min(1.8, rr)
        End If

        If z = 0 Then
            z = z - 0.001
        End If
        Dim A1 = Math.Min((stressZ + gb * -(z - zt)) * ((C1 * -z + C2 * (D + (-z * C3)) + (-z * C4) - Ka * D)), (stressZ + gb * -(z - zt)) * (Ka * D * (Math.Tan(b) ^ 8 - 1) + Ko * D * Math.Tan(phi) * Math.Tan(b) ^ 4))
        Dim A2 As Single
        If iscyclic = True Then
            A2 = 0.72 * Math.Min(9 * cohesion * D, 3 * cohesion * D + (stressZ + gb * -(z - zt)) * D + J * -z * cohesion)
        Else
            A2 = Math.Min(9 * cohesion * D, 3 * cohesion * D + (stressZ + gb * -(z - zt)) * D + J * -z * cohesion)
        End If
        Dim A3 As Single
        Dim A4 As Single
        If iscyclic = True Then
            If -z / D > 4 Then
                A3 = 0.9
                A4 = 0.55
            Else
                A3 = 0.0395 * (-z / D) ^ 3 - 0.3012 * (-z / D) ^ 2 + 0.6341 * (-z / D) + 0.6769
                A4 = 0.0231 * (-z / D) ^ 3 - 0.2195 * (-z / D) ^ 2 + 0.516 * (-z / D) + 0.5194
            End If
        Else
            If -z / D > 5 Then
                A3 = 0.88
                A4 = 0.5
            Else
                A3 = -0.005 * (-z / D) ^ 3 + 0.1403 * (-z / D) ^ 2 - 0.9946 * (-z / D) + 2.9494
                A4 = -0.00021 * (-z / D) ^ 3 + 0.0709 * (-z / D) ^ 2 - 0.7025 * (-z / D) + 2.2311
            End If
        End If
        ' In this method the stiffness is multiplied by phi in radians before the intersection is
        ' found.
        Dim KpyPhi As Single = Kpy * phi
        Dim y0 As Double = 6 * D / 80
        Dim y50 As Double = 3 * D / 80
        Dim y100 As Double = D / 60

        Dim p0 As Double = A3 * rr * A1 + A2
        Dim p50 As Double = A4 * rr * A1 + A2
        Dim gm As Single = (p0 - p50) / (y50 - y100)
        Dim nn As Single = p50 / gm / y100
        Dim p100 As Single = p50 / y100 ^ (1 / nn)
        Dim y2000 = (p100 / KpyPhi / -z) ^ (nn / (nn - 1))
        Dim p2000 = KpyPhi * -z * y2000
        Dim yu = (y2000 + y100) / 2
        Dim pyu = p100 * yu ^ (1 / nn)
        If y2000 > y100 Then
            ' There are seven points with the origin at index 3: indices 4 to 6 hold the positive
            ' branch.
            ReDim Ufem(6)
            ReDim Pfem(6)

            Ufem(3) = 0
            Pfem(3) = 0

            Ufem(4) = Umult * y100
            Pfem(4) = L * Pmult * p50

            Ufem(5) = Umult * y50
            Pfem(5) = L * Pmult * p0

            Ufem(6) = Umult * y0
            ' The last force is raised by a factor of 1.0001, so the final segment is not exactly
            ' flat.
            Pfem(6) = L * Pmult * p0 * 1.0001

            ' Fills the lower indices with the negated positive points in reverse order, so index
            ' i mirrors index 6 - i.
            For i = 0 To 2
                Ufem(i) = -Ufem(6 - i)
                Pfem(i) = -Pfem(6 - i)
            Next

        Else
            ' There are eleven points with the origin at index 5, including the linear
            ' intersection and the midpoint.
            ReDim Ufem(10)
            ReDim Pfem(10)

            Ufem(5) = 0
            Pfem(5) = 0

            Ufem(6) = Umult * y2000
            Pfem(6) = L * Pmult * p2000

            Ufem(7) = Umult * yu
            Pfem(7) = L * Pmult * pyu

            Ufem(8) = Umult * y100
            Pfem(8) = L * Pmult * p50

            Ufem(9) = Umult * y50
            Pfem(9) = L * Pmult * p0

            Ufem(10) = Umult * y0
            Pfem(10) = L * Pmult * p0 * 1.0001

            ' Mirrors the same way, with index i taking the negated values of index 10 - i.
            For i = 0 To 4
                Ufem(i) = -Ufem(10 - i)
                Pfem(i) = -Pfem(10 - i)
            Next
        End If
    End Sub
End Class
