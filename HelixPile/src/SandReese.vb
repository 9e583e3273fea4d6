''' <summary>
''' Models a sand layer for laterally loaded piles. inputSandReese stores the layer's depths, unit
''' weight, friction angle, relative density, subgrade modulus and wedge coefficients, and must run
''' before the other methods, which read those fields. Pu, MaterialRecorder and
''' MaterialRecorderDeepFEM each turn a node depth into a depth below the layer top, a vertical
''' stress and a depth-to-diameter ratio. Each takes the smaller of a wedge and a flow resistance,
''' then scales it by a depth factor and, for a nonzero angle argument, by a clamped ratio of
''' earth-pressure coefficients. Pu returns that ultimate resistance. The two recorders build a
''' piecewise-linear p-y curve from it: one prints a uniaxialMaterial MultiLinear command to file 1,
''' the other returns symmetric force and displacement arrays.
''' </summary>
Public Class SandReese
    Inherits Layer

    Dim phi As Single ' friction angle in radians
    Dim a, b, Ka, Ko As Single ' Coulomb paramters
    Dim Ks As Single ' reaction modulus of soil
    'Parameters for Reese Graphs
    Dim C1, C2, C3, C4 As Single
    'Parameters for Matlock Graphs
    Dim Ast, Bst As Single
    Dim Dr As Single ' relative density of soil (%)
    Dim iscyclic As Boolean ' is it cyclic or not (static)

    Public Sub New()

        ' Ko is fixed here and never reset by inputSandReese; it enters C1, C4 and the flow term
        ' of every resistance.
        Ko = 0.4   ' coefficient of earth pressure at rest

    End Sub

    ' Input Soil for Reese model
    Public Overrides Sub inputSandReese(gwater As Object, startingDepth As Object, endingDepth As Object, angle As Object, Vstress As Object, specificWeight As Object, cyclic As Object, Optional k As Object = 0)

        ' cyclic selects the cyclic or static depth-factor cubics in every later method; stressZ
        ' is the vertical stress at the layer top, to which gb times the depth below the top is
        ' added.
        iscyclic = cyclic
        stressZ = CType(Vstress, Single)
        gw = CType(gwater, Single)

        ' When UnderWater is set, gw is subtracted from the unit weight, so later stresses use
        ' buoyant weight.
        If UnderWater Then
            gb = CType(specificWeight - gw, Single)
        Else : gb = CType(specificWeight, Single)
        End If

        ' Linear in the friction angle: 30 degrees gives 4*30-100 = 20. It only feeds the angle
        ' factor Betta through 2.75-0.05*Dr.
        Dr = (4 * angle - 100) '% relative density 

        zi = CType(startingDepth, Single) ' Depth to top of layer (m)
        zf = CType(endingDepth, Single)

        ' Example at 30 degrees: phi = 0.5236 rad, a = 0.2618, b = 1.0472 (60 degrees), and Ka =
        ' tan(30 degrees)^2, about 0.333.
        phi = angle * 2 * Math.PI / 360 '[rad]
        a = phi / 2
        b = Math.PI / 4 + phi / 2

        Ka = (Math.Tan(Math.PI / 4 - phi / 2)) ^ 2
        ' k = 0.0123 switches to built-in quartic fits in the friction angle, with a separate fit
        ' when UnderWater. Any other k, including the default 0, is used directly as Ks.
        If (k = 0.0123) Then
            If (UnderWater = True) Then
                Ks = -10.61 * angle ^ 4 + 1485.14 * angle ^ 3 - 77526.37 * angle ^ 2 + 1792098.14 * angle - 15484757.63
                ' Below 29 degrees the quartic is replaced by a fixed modulus.
                If angle < 29 Then
                    Ks = 3239.3
                End If
            Else
                Ks = -14.63883705 * angle ^ 4 + 2048.957093 * angle ^ 3 - 106866.6963 * angle ^ 2 + 2467826.316 * angle - 21307561.58
                If angle < 29 Then
                    Ks = 2753.2
                End If
            End If
        Else
            Ks = k
        End If

        ' Sand Reese
        C1 = Ko * Math.Tan(phi) * Math.Sin(b) / Math.Tan(b - phi) / Math.Cos(a)
        ' C1 above and C2 to C4 here form the wedge resistance used by all three resistance
        ' methods: (C1*h + C2*(D + h*C3) + h*C4 - Ka*D) times vertical stress, where h = -z.
        C2 = Math.Tan(b) / Math.Tan(b - phi)
        C3 = Math.Tan(b) * Math.Tan(a)
        C4 = Ko * Math.Tan(b) * (Math.Tan(phi) * Math.Sin(b) - Math.Tan(a))

    End Sub

    ' calculate Ultimate Resistance
    Public Overrides Function Pu(zz, D, theta)
        Dim z, d1 As Single
        Dim K2, K1, correlator, Betta As Single


        ' Depths are negative downward. z is the node depth from zo shifted by zgeor, and d1 is
        ' the layer top in the same frame, so -(z - d1) is the distance below the layer top and -z
        ' is the depth used in the D ratio.
        z = CType(zz - zo, Single) ' current depth from top of the layer
        d1 = zi - zo
        z = z + zgeor
        d1 = d1 + zgeor
        Betta = 1

        ' K1 and K2 are the same Coulomb-type coefficient with wall friction phi, evaluated at
        ' theta+90 degrees and at 90 degrees. Their ratio times (1 - (2.75 - 0.05*Dr)*sin(theta))
        ' gives Betta, clamped to 0.5..1.8; with theta = 0 Betta stays 1.
        If theta <> 0 Then
            Dim beta1 As Single
            Dim delta As Single = phi
            beta1 = 0
            Dim angle0 As Single = CType(theta, Single)

            theta = (theta + 90) * 2 * Math.PI / 360
            K1 = (Math.Sin(theta - delta) ^ 2) / ((Math.Sin(theta) ^ 2) * Math.Sin(theta + beta1)) * 1 / ((1 - Math.Sqrt(Math.Sin(delta + beta1) * Math.Sin(delta) / (Math.Sin(theta + beta1) * Math.Sin(theta)))) ^ 2)
            theta = Math.PI / 2
            K2 = (Math.Sin(theta - delta) ^ 2) / ((Math.Sin(theta) ^ 2) * Math.Sin(theta + beta1)) * 1 / ((1 - Math.Sqrt(Math.Sin(delta + beta1) * Math.Sin(delta) / (Math.Sin(theta + beta1) * Math.Sin(theta)))) ^ 2)
            Betta = K1 / K2 * ((1 - ((-0.05 * Dr + 2.75)) * Math.Sin((angle0 * 2 * Math.PI) / (360))))
            Betta = Math.Max(0.5, Betta)
            Betta = Math.Min(1.8, Betta)
        End If

        ' The depth factor is a cubic in -z/D, held constant beyond 4 diameters (cyclic) or 5
        ' (static). The cubics end close to those constants: static at 5 gives about 0.859 against
        ' 0.88, cyclic at 4 about 0.922 against 0.9. Static at the surface starts at 2.9494.
        If iscyclic = True Then
            If -z / D > 4 Then
                correlator = 0.9
            Else
                correlator = 0.0395 * (-z / D) ^ 3 - 0.3012 * (-z / D) ^ 2 + 0.6341 * (-z / D) + 0.6769
            End If
        Else
            If -z / D > 5 Then
                correlator = 0.88
            Else
                correlator = -0.005 * (-z / D) ^ 3 + 0.1403 * (-z / D) ^ 2 - 0.9946 * (-z / D) + 2.9494
            End If

        End If


        ' The smaller of the wedge term and the flow term (Ka*D*(tan^8 b - 1) + Ko*D*tan phi*tan^4
        ' b), both times the vertical stress, governs; the result keeps its sign, as no Abs is
        ' applied here.
        Pu = correlator * Math.Min(((stressZ + gb * (-(z - d1))) * (C1 * (-z) + C2 * (D + (-z * C3)) + (-z * C4) - Ka * D)), ((stressZ + gb * (-(z - d1))) * ((Ka * D) * ((System.Math.Tan(b)) ^ 8 - 1) + ((Ko * D * Math.Tan(phi)) * (System.Math.Tan(b)) ^ 4)))) * Betta

    End Function

    ' p-y curve of the Reese model written as a multilinear material
    Public Overrides Sub MaterialRecorder(materialId As Object, ByRef zz As Object, D As Object, L As Object, a As Object, Optional Pmult As Object = 1, Optional Umult As Object = 1)
        Dim z, d1, theta As Single
        Dim dq, qn, qo As Double
        Dim qmax As Double
        Dim Ku, KK As Single
        Dim chu, p3, ro As Double
        Dim Pult, Pm As Double
        Dim dq0 As Single

        Dim K2, delta As Single
        Dim Betta As Single
        Dim Pi, n1 As Single

        ' Same depth frame as Pu: negative downward, shifted by zgeor.
        z = CType(zz - zo, Single) ' current depth from top of the layer
        d1 = zi - zo

        z = z + zgeor
        d1 = d1 + zgeor


        theta = CType(a, Single)
        Betta = 1

        ' Same angle factor as Pu, but clamped to 0.5..2 here.
        If theta <> 0 Then
            Dim beta1 As Single = 0
            delta = phi
            theta = (theta + 90) * 2 * Math.PI / 360
            Dim K1 As Single
            K1 = (Math.Sin(theta - delta) ^ 2) / ((Math.Sin(theta) ^ 2) * Math.Sin(theta + beta1)) * 1 / ((1 - Math.Sqrt(Math.Sin(delta + beta1) * Math.Sin(delta) / (Math.Sin(theta + beta1) * Math.Sin(theta)))) ^ 2)
            theta = Math.PI / 2
            K2 = (Math.Sin(theta - delta) ^ 2) / ((Math.Sin(theta) ^ 2) * Math.Sin(theta + beta1)) * 1 / ((1 - Math.Sqrt(Math.Sin(delta + beta1) * Math.Sin(delta) / (Math.Sin(theta + beta1) * Math.Sin(theta)))) ^ 2)
            Betta = K1 / K2 * ((1 - ((-0.05 * Dr + 2.75)) * Math.Sin((a * 2 * Math.PI) / (360))))
            Betta = Math.Min(2, Math.Max(0.5, Betta))

        End If

        ' -z is a divisor in the intersection below, so a node at the frame origin is moved 0.001
        ' down to keep the initial stiffness nonzero.
        If z = 0 Then
            z = z - 0.001
        End If

        ' Magnitude of the governing wedge or flow resistance, before the depth factors and Betta.
        Dim Pumax As Object = Math.Abs(Math.Min(((stressZ + gb * (-(z - d1))) * ((C1 * (-z) + C2 * (D + (-z * C3)) + (-z * C4) - Ka * D))), ((stressZ + gb * (-(z - d1))) * ((Ka * D) * ((System.Math.Tan(b)) ^ 8 - 1) + ((Ko * D * Math.Tan(phi)) * (System.Math.Tan(b)) ^ 4)))))

        ' Ku scales the ultimate point and KK the point at D/60. Each has its own cubic in -z/D,
        ' fixed beyond 4 (cyclic) or 5 (static) diameters.
        If iscyclic = True Then

            If -z / D > 4 Then
                Ku = 0.9
                KK = 0.55
            Else
                Ku = 0.0395 * (-z / D) ^ 3 - 0.3012 * (-z / D) ^ 2 + 0.6341 * (-z / D) + 0.6769
                KK = 0.0231 * (-z / D) ^ 3 - 0.2195 * (-z / D) ^ 2 + 0.516 * (-z / D) + 0.5194
            End If
        Else
            If -z / D > 5 Then
                Ku = 0.88
                KK = 0.5
            Else
                Ku = -0.005 * (-z / D) ^ 3 + 0.1403 * (-z / D) ^ 2 - 0.9946 * (-z / D) + 2.9494
                KK = -0.00021 * (-z / D) ^ 3 + 0.0709 * (-z / D) ^ 2 - 0.7025 * (-z / D) + 2.2311
            End If
        End If

        ' Initial stiffness per unit depth, scaled by the same angle factor; the first segment is
        ' KsB * (-z) * y.
        Dim KsB As Single = Betta * Ks

        ' Displacement points: chu = D/60, ro = 3D/80, p3 = 6D/80. For D = 0.8 they are 0.0133,
        ' 0.03 and 0.06.
        p3 = 6 * D / 80
        ro = 3 * D / 80
        chu = D / 60

        Pult = Ku * Pumax * Betta
        Pm = KK * Pumax * Betta

        ' dq0 is the slope from (chu, Pm) to (ro, Pult). With n1 = Pm/(dq0*chu) and Pi =
        ' Pm/chu^(1/n1), the power curve Pi*y^(1/n1) passes through (chu, Pm) with that same
        ' slope. Example: Pm = 60, Pult = 100, D = 0.8 gives dq0 = 2400 and n1 = 1.875.
        dq0 = (Pult - Pm) / (ro - chu)
        n1 = Pm / dq0 / chu
        Pi = Pm / (chu ^ (1 / n1))

        ' qmax is where the initial line KsB * (-z) * y meets the power curve.
        qmax = ((Pi / KsB / (-z)) ^ (n1 / (n1 - 1)))
        ' qn is the force on the initial line at qmax; qo is halfway between qmax and chu, and dq
        ' is the power-curve force there, one interior point on the curve.
        qn = KsB * (-z) * qmax
        qo = (qmax + chu) / 2
        dq = Pi * (qo ^ (1 / n1))

        ' If the initial line meets the curve beyond chu, the curve part is dropped and three
        ' points start at (chu, Pm); otherwise five points start at the initial line's end. Forces
        ' take L and Pmult, displacements Umult, and the line goes to file number 1, which must
        ' already be open.
        If qmax > chu Then
            PrintLine(1, "uniaxialMaterial MultiLinear " & materialId & " " & Umult * chu & " " & L * Pmult * Pm & " " & Umult * ro & " " & L * Pmult * Pult & " " & Umult * p3 & " " & L * Pmult * Pult)
        Else
            PrintLine(1, "uniaxialMaterial MultiLinear " & materialId & " " & Umult * qmax & " " & L * Pmult * qn & " " & Umult * qo & " " & L * Pmult * dq & " " & Umult * chu & " " & L * Pmult * Pm & " " & Umult * ro & " " & L * Pmult * Pult & " " & Umult * p3 & " " & L * Pmult * Pult)
        End If


    End Sub

    ''' <summary>
    ''' Builds the same curve as MaterialRecorder but returns it through Pfem and Ufem, mirrored
    ''' about the origin and ordered from the largest negative to the largest positive displacement,
    ''' with Betta clamped to 0.5..1.8.
    ''' </summary>
    Public Overrides Sub MaterialRecorderDeepFEM(ByRef Pfem As Object(), ByRef Ufem As Object(), materialId As Object, ByRef zz As Object, D As Object, L As Object, a As Object, Optional Pmult As Object = 1, Optional Umult As Object = 1)
        Dim z, d1, theta As Single
        Dim dq, qn, qo As Double
        Dim qmax As Double
        Dim Ku, KK As Single
        Dim chu, p3, ro As Double
        Dim Pult, Pm As Double
        Dim dq0 As Single

        Dim K2, delta As Single
        Dim Betta As Single
        Dim Pi, n1 As Single

        z = CType(zz - zo, Single) ' current depth from top of the layer
        d1 = zi - zo

        z = z + zgeor
        d1 = d1 + zgeor


        theta = CType(a, Single)
        Betta = 1

        If theta <> 0 Then
            Dim beta1 As Single = 0
            delta = phi
            theta = (theta + 90) * 2 * Math.PI / 360
            Dim K1 As Single
            K1 = (Math.Sin(theta - delta) ^ 2) / ((Math.Sin(theta) ^ 2) * Math.Sin(theta + beta1)) * 1 / ((1 - Math.Sqrt(Math.Sin(delta + beta1) * Math.Sin(delta) / (Math.Sin(theta + beta1) * Math.Sin(theta)))) ^ 2)
            theta = Math.PI / 2
            K2 = (Math.Sin(theta - delta) ^ 2) / ((Math.Sin(theta) ^ 2) * Math.Sin(theta + beta1)) * 1 / ((1 - Math.Sqrt(Math.Sin(delta + beta1) * Math.Sin(delta) / (Math.Sin(theta + beta1) * Math.Sin(theta)))) ^ 2)
            Betta = K1 / K2 * ((1 - ((-0.05 * Dr + 2.75)) * Math.Sin((a * 2 * Math.PI) / (360))))
            Betta = Math.Max(0.5, Betta)
            Betta = Math.Min(1.8, Betta)

        End If

        ' As in MaterialRecorder, keeps -z nonzero for the intersection division.
        If z = 0 Then
            z = z - 0.001
        End If

        Dim Pumax As Object = Math.Abs(Math.Min(((stressZ + gb * (-(z - d1))) * ((C1 * (-z) + C2 * (D + (-z * C3)) + (-z * C4) - Ka * D))), ((stressZ + gb * (-(z - d1))) * ((Ka * D) * ((System.Math.Tan(b)) ^ 8 - 1) + ((Ko * D * Math.Tan(phi)) * (System.Math.Tan(b)) ^ 4)))))

        If iscyclic = True Then

            If -z / D > 4 Then
                Ku = 0.9
                KK = 0.55
            Else
                Ku = 0.0395 * (-z / D) ^ 3 - 0.3012 * (-z / D) ^ 2 + 0.6341 * (-z / D) + 0.6769
                KK = 0.0231 * (-z / D) ^ 3 - 0.2195 * (-z / D) ^ 2 + 0.516 * (-z / D) + 0.5194
            End If
        Else
            If -z / D > 5 Then
                Ku = 0.88
                KK = 0.5
            Else
                Ku = -0.005 * (-z / D) ^ 3 + 0.1403 * (-z / D) ^ 2 - 0.9946 * (-z / D) + 2.9494
                KK = -0.00021 * (-z / D) ^ 3 + 0.0709 * (-z / D) ^ 2 - 0.7025 * (-z / D) + 2.2311
            End If
        End If

        Dim KsB As Single = Betta * Ks

        p3 = 6 * D / 80
        ro = 3 * D / 80
        chu = D / 60

        Pult = Ku * Pumax * Betta
        Pm = KK * Pumax * Betta

        dq0 = (Pult - Pm) / (ro - chu)
        n1 = Pm / dq0 / chu
        Pi = Pm / (chu ^ (1 / n1))

        qmax = ((Pi / KsB / (-z)) ^ (n1 / (n1 - 1)))
        qn = KsB * (-z) * qmax
        qo = (qmax + chu) / 2
        dq = Pi * (qo ^ (1 / n1))

        ' Seven points when qmax exceeds chu, eleven otherwise. The outermost forces are 1.001
        ' times Pult, so the end segments keep a small positive slope instead of being flat.
        If qmax > chu Then
            Ufem = {-Umult * p3, -Umult * ro, -Umult * chu, 0, Umult * chu, Umult * ro, Umult * p3}
            Pfem = {(-L * 1.001 * Pmult) * Pult, (-L * Pmult) * Pult, (-L * Pmult) * Pm, 0, (L * Pmult) * Pm, (L * Pmult) * Pult, (L * 1.001 * Pmult) * Pult}
        Else
            Ufem = {-Umult * p3, -Umult * ro, -Umult * chu, -Umult * qo, -Umult * qmax, 0, Umult * qmax, Umult * qo, Umult * chu, Umult * ro, Umult * p3}
            Pfem = {(-1.001 * L * Pmult) * Pult, (-L * Pmult) * Pult, (-L * Pmult) * Pm, (-L * Pmult) * dq, (-L * Pmult) * qn, 0, (L * Pmult) * qn, (L * Pmult) * dq, (L * Pmult) * Pm, (L * Pmult) * Pult, (1.001 * L * Pmult) * Pult}
        End If

    End Sub

End Class
