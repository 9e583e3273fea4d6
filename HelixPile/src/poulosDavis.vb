''' <summary>
''' Each coefficient array is one fitted curve, named by the chart node it belongs to, for example
''' L10K100 for L/d = 10 and K = 100. Four-term arrays feed the double-exponential functions, and
''' three-term arrays feed the power-law Fe functions. Parameters and returns are untyped, so values
''' are passed as Object and converted when the arithmetic runs.
''' </summary>
Public Class poulosDavis

    'L l为桩长，d为桩径，K为地基土模量随深度增长系数，单位kN/m4
    Dim L10K10() As Double = New Double() {0.5462, -0.7024, 0.2243, -0.1071}
    ''' <summary>
    ''' These twelve arrays are read only by the FL functions below. getaFL blends them by L/d
    ''' across the nodes 10, 20, 50 and 100, and each FL function blends by K across 10, 100 and
    ''' 1000. Editing one array therefore moves every result whose L/d and K fall next to that node.
    ''' </summary>
    Dim L10K100() As Double = New Double() {0.4834, -0.549, 0.3518, -0.08861}
    Dim L10K1000() As Double = New Double() {0.6392, -0.4081, 0.3218, -0.06772}
    Dim L20K10() As Double = New Double() {0.5893, -0.5022, 0.1847, -0.07026}
    Dim L20K100() As Double = New Double() {0.3757, -0.3364, 0.2462, -0.04425}
    Dim L20K1000() As Double = New Double() {0.4282, -0.5831, 0.5001, -0.05374}
    Dim L50K10() As Double = New Double() {0.5875, -0.2805, 0.1639, -0.03721}
    Dim L50K100() As Double = New Double() {0.3505, -0.4974, 0.3443, -0.05676}
    Dim L50K1000() As Double = New Double() {0.3362, -0.4653, 0.438, -0.04249}
    Dim L100K10() As Double = New Double() {0.5668, -0.4613, 0.3832, -0.07175}
    Dim L100K100() As Double = New Double() {0.3559, -0.436, 0.3558, -0.05756}
    Dim L100K1000() As Double = New Double() {0.2063, -0.4043, 0.3877, -0.03839}
    'L l为桩长，d为桩径，K为地基土模量随深度增长系数，单位kN/m4,Young‘s Modulus
    Dim eL25K10() As Double = New Double() {0.5632, -0.3212, 0.04884, -0.05069}
    ''' <summary>
    ''' These nine arrays feed the ae branch through getae. Its L/d nodes are 25, 50 and 100, not
    ''' the 10, 20, 50 and 100 used for aFL, so an L/d of 10 or 20 reads the 25 curves unchanged.
    ''' </summary>
    Dim eL25K100() As Double = New Double() {0.3679, -0.2369, 0.02441, -0.02748}
    Dim eL25K1000() As Double = New Double() {0.05378, -0.2614, 0.03192, -0.06513}
    Dim eL50K10() As Double = New Double() {0.631, -0.2346, 0.1096, -0.006809}
    Dim eL50K100() As Double = New Double() {0.3792, -0.2316, 0.1835, -0.04192}
    Dim eL50K1000() As Double = New Double() {0.08786, -0.4887, 0.1408, -0.05647}
    Dim eL100K10() As Double = New Double() {0.6136, -0.301, 0.2209, -0.03562}
    Dim eL100K100() As Double = New Double() {0.3577, -0.277, 0.275, -0.05955}
    Dim eL100K1000() As Double = New Double() {0.06053, -0.6569, 0.3306, -0.0715}
    ''' <summary>
    ''' The Ndp arrays are keyed by h_L alone, not by L/d or K. FNdp blends them across the nodes
    ''' 1.2, 1.5, 2.5 and 5.
    ''' </summary>
    Dim Ndp5() As Double = New Double() {0.08345, -1.367, 0.9568, -0.01886}
    Dim Ndp2_5() As Double = New Double() {4.69, -0.04921, -3.714, -0.05328}
    Dim Ndp1_5() As Double = New Double() {0.1648, -0.6844, 0.8233, -0.07276}
    Dim Ndp1_2() As Double = New Double() {0.3631, -0.4899, 0.4659, -0.08843}

    'L l为桩长，d为桩径，K为地基土模量随深度增长系数，单位kN/m4,FfactorofSafety
    Dim feL10K10() As Double = New Double() {-1.16, -0.347, 1.137}
    ''' <summary>
    ''' Each array here is {a, b, c} for a * x ^ b + c, where b is negative, so x must stay
    ''' positive.
    ''' </summary>
    Dim feL10K100() As Double = New Double() {-1.24, -0.2026, 1.246}
    Dim feL10K1000() As Double = New Double() {-1.312, -0.1333, 1.38}
    ''' <summary>
    ''' The K = 10 rows for L/d 20, 50 and 100 have exponents below -1.4, so they settle close to c
    ''' early. For example, feL20K10 at a ratio of 10 gives -0.9644 * 0.0193 + 0.9711, about 0.953.
    ''' </summary>
    Dim feL20K10() As Double = New Double() {-0.9644, -1.715, 0.9711}
    Dim feL20K100() As Double = New Double() {-1.539, -0.2408, 1.478}
    Dim feL20K1000() As Double = New Double() {-1.339, -0.2477, 1.29}
    Dim feL50K10() As Double = New Double() {-0.9985, -1.471, 0.9866}
    Dim feL50K100() As Double = New Double() {-1.316, -0.317, 1.262}
    Dim feL50K1000() As Double = New Double() {-1.385, -0.24, 1.323}
    Dim feL100K10() As Double = New Double() {-0.8638, -1.759, 0.956}
    Dim feL100K100() As Double = New Double() {-1.063, -0.5315, 1.04}
    Dim feL100K1000() As Double = New Double() {-1.3, -0.2562, 1.235}
    '影响因子，FfactorofNon-homogeneous Soils；S_D为桩身入土深度与桩径之比；L_D为桩身长度与桩径之比；K为地基土模量随深度增长系数
    Function getInteraction(L_D, S_D, K, h_L, vs, Eb_Es)
        ' Declaring these as Double converts the Object results of the helper functions on
        ' assignment. The parameters are ByVal by default, so clamping S_D and Eb_Es below does
        ' not change the caller's variables.
        Dim aFL, ae, Ndp, Fe, Fvs As Double
        Dim Kb As Double
        ' Spacing beyond 20 diameters returns zero interaction before any curve is evaluated, so
        ' the upper bound of the clamp below never acts and only spacings under 1 are changed.
        If S_D > 20 Then
            ' This early exit returns an Integer zero inside the Object result, while the normal
            ' path returns a Double.
            Return 0
        End If
        S_D = Math.Min(20, Math.Max(S_D, 1))
        ' The ratio is raised to at least 1 because the Fe curves raise it to a negative power, so
        ' zero or negative values must not reach them. At a ratio of exactly 1 every power term
        ' equals 1, so Fe is a + c, for example -1.16 + 1.137 = -0.023, which clamps to 0.
        Eb_Es = Math.Min(1000, Math.Max(Eb_Es, 1))
        ' aFL and ae both read the clamped spacing. L_D and K are passed on unclamped, so values
        ' outside the chart nodes fall onto the end curves inside the helper functions.
        aFL = getaFL(S_D, L_D, K)
        ae = getae(S_D, L_D, K)
        ' Fe is evaluated from the clamped modulus ratio, not from the spacing. getFe holds it to
        ' 0..1, which keeps aLambda between aFL and ae.
        Fe = getFe(Eb_Es, L_D, K)

        ' Linear mix of the two alphas: Fe = 0 gives aFL, Fe = 1 gives ae. For example, aFL = 0.4,
        ' ae = 0.2 and Fe = 0.25 give 0.4 - 0.25 * 0.2 = 0.35.
        Dim aLambda As Double = aFL - Fe * (aFL - ae)
        ' Fvs also uses the clamped spacing, so a spacing under 1 is evaluated at 1.
        Fvs = FNvs(S_D, vs)

        ' Ndp depends only on the spacing and h_L; L_D and K do not enter it.
        Ndp = FNdp(S_D, h_L)
        ' Fixed multiplier, applied the same way whatever the inputs.
        Kb = 0.9

        ' With S_D = 1, h_L at most 1.2 and vs at most 0.15, Ndp is about 0.649 and Fvs about
        ' 1.012. With aLambda = 0.35, the result is 0.649 * 1.012 * 0.9 * 0.35, about 0.207.
        Return Ndp * Fvs * Kb * aLambda
    End Function

    'Fvs, modification factor for L / d > 20 piles
    Function FNvs(ByVal s_d, ByVal vs)
        ' Values up to 0.15 use the 0.15 curve, and values in (0.15, 0.35] blend linearly toward
        ' the 0.35 curve. Values above 0.35 reach the final Else and return 1, which leaves the
        ' product in getInteraction unscaled.
        If vs <= 0.15 Then
            Return FNVS0_15(s_d)
        ElseIf vs <= 0.35 And vs > 0.15 Then
            ' The two weights always sum to 1. For vs = 0.2, k1 = 1 - 0.05 / 0.2 = 0.75 and k2 = 1
            ' - 0.15 / 0.2 = 0.25, so the result is three quarters of the 0.15 curve.
            Dim k1 As Double = 1 - (vs - 0.15) / (0.35 - 0.15)
            Dim k2 As Double = 1 - (0.35 - vs) / (0.35 - 0.15)
            Return k1 * FNVS0_15(s_d) + k2 * FNVS0_35(s_d)
        ElseIf vs <= 0.35 And False Then
            Dim k1 As Double = 1 - (vs - 0.35) / (0.5 - 0.35)
            Dim k2 As Double = 1 - (0.5 - vs) / (0.5 - 0.35)
            Return k1 * FNVS0_35(s_d) + k2 * 1
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' The first coefficient of the 0.15 curve is zero, so that curve reduces to its second
    ''' exponential term. At S_D = 1 it is 1.008 * e^0.004382, about 1.012.
    ''' </summary>
    Dim NVS0_15() As Double = New Double() {0.0, -28.76, 1.008, 0.004382}
    ''' <summary>
    ''' The first term has a positive exponent, so it grows with spacing and pulls the curve down
    ''' slightly. At S_D = 1 the curve is about -0.002 + 1.007 = 1.005, and at S_D = 20 it is about
    ''' -0.088 + 1.291 = 1.202.
    ''' </summary>
    Dim NVS0_35() As Double = New Double() {-0.001755, 0.1959, 0.9939, 0.01306}
    'NVS0_15
    Function FNVS0_15(ByVal S_d)
        ' Because the first coefficient is zero, only the second term counts. At the largest
        ' clamped spacing, 20, this gives 1.008 * e^0.0876, about 1.100.
        Return (NVS0_15(0) * Math.Exp(NVS0_15(1) * S_d) + NVS0_15(2) * Math.Exp(NVS0_15(3) * S_d))
    End Function
    'NVS0_35
    Function FNVS0_35(ByVal S_d)
        Return (NVS0_35(0) * Math.Exp(NVS0_35(1) * S_d) + NVS0_35(2) * Math.Exp(NVS0_35(3) * S_d))
    End Function
    'Ndp，d_l为有效桩长比。
    Function FNdp(ByVal s_d, ByVal h_L)
        ' h_L is not clamped: anything at or below 1.2 uses the 1.2 curve, and anything above 5
        ' uses the 5 curve. Inside a segment the weights sum to 1. For example, h_L = 2 gives k1 =
        ' 1 - 0.5 / 1 = 0.5 and k2 = 0.5.
        If h_L <= 1.2 Then
            Return FNdp1_2(s_d)
        ElseIf h_L <= 1.5 And h_L > 1.2 Then
            Dim k1 As Double = 1 - (h_L - 1.2) / (1.5 - 1.2)
            Dim k2 As Double = 1 - (1.5 - h_L) / (1.5 - 1.2)
            Return k1 * FNdp1_2(s_d) + k2 * FNdp1_5(s_d)
        ElseIf h_L <= 2.5 And h_L > 1.5 Then
            Dim k1 As Double = 1 - (h_L - 1.5) / (2.5 - 1.5)
            Dim k2 As Double = 1 - (2.5 - h_L) / (2.5 - 1.5)
            Return k1 * FNdp1_5(s_d) + k2 * FNdp2_5(s_d)
        ElseIf h_L <= 5 And h_L > 2.5 Then
            Dim k1 As Double = 1 - (h_L - 2.5) / (5 - 2.5)
            Dim k2 As Double = 1 - (5 - h_L) / (5 - 2.5)
            Return k1 * FNdp2_5(s_d) + k2 * FNdp5(s_d)
        Else
            Return FNdp5(s_d)
        End If
    End Function
    'Ndp5
    Function FNdp5(ByVal S_d)
        ' At S_D = 1 this is 0.08345 * 0.255 + 0.9568 * 0.981, about 0.021 + 0.939 = 0.960. The
        ' nearly flat second term dominates.
        Return (Ndp5(0) * Math.Exp(Ndp5(1) * S_d) + Ndp5(2) * Math.Exp(Ndp5(3) * S_d))
    End Function
    'Ndp2_5
    Function FNdp2_5(ByVal S_d)
        ' The two terms have large coefficients of opposite sign that nearly cancel, so small
        ' edits to this table move the result a lot. At S_D = 1: 4.69 * e^-0.04921 - 3.714 *
        ' e^-0.05328 is about 4.465 - 3.521 = 0.944.
        Return (Ndp2_5(0) * Math.Exp(Ndp2_5(1) * S_d) + Ndp2_5(2) * Math.Exp(Ndp2_5(3) * S_d))
    End Function
    'Ndp1_5
    Function FNdp1_5(ByVal S_d)
        Return (Ndp1_5(0) * Math.Exp(Ndp1_5(1) * S_d) + Ndp1_5(2) * Math.Exp(Ndp1_5(3) * S_d))
    End Function
    'Ndp1_2
    Function FNdp1_2(ByVal S_d)
        ' At S_D = 1 this is 0.3631 * e^-0.4899 + 0.4659 * e^-0.08843, about 0.2225 + 0.4265 =
        ' 0.649.
        Return (Ndp1_2(0) * Math.Exp(Ndp1_2(1) * S_d) + Ndp1_2(2) * Math.Exp(Ndp1_2(3) * S_d))
    End Function
    'aFL,L为桩头长，d为桩径，K为地基土模量随深度增长系数
    Function getaFL(ByVal S_D, ByVal L_D, ByVal k)
        ' Each segment is (lower, upper], and at the upper node k2 becomes 1. The curve therefore
        ' meets the next segment exactly and stays continuous. For example, L_D = 30 gives k1 = 1
        ' - 10 / 30, about 0.667, and k2 = 1 - 20 / 30, about 0.333, so the result is two thirds
        ' FL20 plus one third FL50.
        If L_D <= 10 Then
            Return FL10(S_D, k)
        ElseIf L_D <= 20 And L_D > 10 Then
            Dim k1 As Double = 1 - (L_D - 10) / (20 - 10)
            Dim k2 As Double = 1 - (20 - L_D) / (20 - 10)
            Return k1 * FL10(S_D, k) + k2 * FL20(S_D, k)
        ElseIf L_D <= 50 And L_D > 20 Then
            Dim k1 As Double = 1 - (L_D - 20) / (50 - 20)
            Dim k2 As Double = 1 - (50 - L_D) / (50 - 20)
            Return k1 * FL20(S_D, k) + k2 * FL50(S_D, k)
        ElseIf L_D <= 100 And L_D > 50 Then
            Dim k1 As Double = 1 - (L_D - 50) / (100 - 50)
            Dim k2 As Double = 1 - (100 - L_D) / (100 - 50)
            Return k1 * FL50(S_D, k) + k2 * FL100(S_D, k)
        Else
            Return FL100(S_D, k)
        End If
    End Function

    'L/d=10
    Function FL10(ByVal s_d, ByVal K)
        ' A K at or below 10, including zero or negative values, uses the K = 10 curve, and a K
        ' above 1000 uses the K = 1000 curve. For K = 550, k1 = 1 - 450 / 900 = 0.5 and k2 = 1 -
        ' 450 / 900 = 0.5. Each call evaluates at most two of the three curves.
        If K <= 10 Then
            Return FL10K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * FL10K10(s_d) + k2 * FL10K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * FL10K100(s_d) + k2 * FL10K1000(s_d)
        Else
            Return FL10K1000(s_d)
        End If
    End Function
    'L/d=20
    Function FL20(ByVal s_d, ByVal K)
        ' This is the same K blend and end handling as FL10, applied to the L/d = 20 curves.
        If K <= 10 Then
            Return FL20K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * FL20K10(s_d) + k2 * FL20K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * FL20K100(s_d) + k2 * FL20K1000(s_d)
        Else
            Return FL20K1000(s_d)
        End If
    End Function
    'L/d=50
    Function FL50(ByVal s_d, ByVal K)
        ' This is the same K blend as FL10, applied to the L/d = 50 curves, so K = 55 averages
        ' FL50K10 and FL50K100 equally.
        If K <= 10 Then
            Return FL50K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * FL50K10(s_d) + k2 * FL50K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * FL50K100(s_d) + k2 * FL50K1000(s_d)
        Else
            Return FL50K1000(s_d)
        End If
    End Function
    'L/d=100
    Function FL100(ByVal s_d, ByVal K)
        ' This is the same K blend as FL10, applied to the L/d = 100 curves, which getaFL also
        ' uses for any L_D above 100.
        If K <= 10 Then
            Return FL100K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * FL100K10(s_d) + k2 * FL100K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * FL100K100(s_d) + k2 * FL100K1000(s_d)
        Else
            Return FL100K1000(s_d)
        End If
    End Function

    'L/d=10,K=10
    Function FL10K10(ByVal S_d)
        ' Every curve in the exponential family has the form a * e^(b * S_d) + c * e^(d * S_d),
        ' with the coefficient array laid out as {a, b, c, d}.
        Return (L10K10(0) * Math.Exp(L10K10(1) * S_d) + L10K10(2) * Math.Exp(L10K10(3) * S_d))
    End Function
    'L/d=10,K=100
    Function FL10K100(ByVal S_d)
        ' This curve follows the {a, b, c, d} layout. At S_D = 1 its terms are roughly 0.483 *
        ' 0.577 and 0.352 * 0.915.
        Return (L10K100(0) * Math.Exp(L10K100(1) * S_d) + L10K100(2) * Math.Exp(L10K100(3) * S_d))
    End Function
    'L/d=10,K=1000
    Function FL10K1000(ByVal S_d)
        Return (L10K1000(0) * Math.Exp(L10K1000(1) * S_d) + L10K1000(2) * Math.Exp(L10K1000(3) * S_d))
    End Function
    'L/d=20,K=10
    Function FL20K10(ByVal S_d)
        Return (L20K10(0) * Math.Exp(L20K10(1) * S_d) + L20K10(2) * Math.Exp(L20K10(3) * S_d))
    End Function
    'L/d=20,K=100
    Function FL20K100(ByVal S_d)
        Return (L20K100(0) * Math.Exp(L20K100(1) * S_d) + L20K100(2) * Math.Exp(L20K100(3) * S_d))
    End Function
    'L/d=20,K=1000
    Function FL20K1000(ByVal S_d)
        Return (L20K1000(0) * Math.Exp(L20K1000(1) * S_d) + L20K1000(2) * Math.Exp(L20K1000(3) * S_d))
    End Function
    'L/d=50,K=10
    Function FL50K10(ByVal S_d)
        Return (L50K10(0) * Math.Exp(L50K10(1) * S_d) + L50K10(2) * Math.Exp(L50K10(3) * S_d))
    End Function
    'L/d=50,K=100
    Function FL50K100(ByVal S_d)
        Return (L50K100(0) * Math.Exp(L50K100(1) * S_d) + L50K100(2) * Math.Exp(L50K100(3) * S_d))
    End Function
    'L/d=50,K=1000
    Function FL50K1000(ByVal S_d)
        Return (L50K1000(0) * Math.Exp(L50K1000(1) * S_d) + L50K1000(2) * Math.Exp(L50K1000(3) * S_d))
    End Function
    'L/d=100,K=10
    Function FL100K10(ByVal S_d)
        Return (L100K10(0) * Math.Exp(L100K10(1) * S_d) + L100K10(2) * Math.Exp(L100K10(3) * S_d))
    End Function
    'L/d=100,K=100
    Function FL100K100(ByVal S_d)
        Return (L100K100(0) * Math.Exp(L100K100(1) * S_d) + L100K100(2) * Math.Exp(L100K100(3) * S_d))
    End Function
    'L/d=100,K=1000
    Function FL100K1000(ByVal S_d)
        ' At S_D = 1 this gives 0.2063 * 0.6675 + 0.3877 * 0.9623, about 0.138 + 0.373 = 0.511.
        Return (L100K1000(0) * Math.Exp(L100K1000(1) * S_d) + L100K1000(2) * Math.Exp(L100K1000(3) * S_d))
    End Function
    'ae
    Function getae(ByVal S_D, ByVal L_D, ByVal k)
        ' This is the same interpolation pattern as getaFL, but over the L/d nodes 25, 50 and 100.
        ' For example, L_D = 40 gives k1 = 1 - 15 / 25 = 0.4 and k2 = 0.6 toward the 50 curves.
        If L_D <= 25 Then
            Return geteL25(S_D, k)
        ElseIf L_D <= 50 And L_D > 25 Then
            Dim k1 As Double = 1 - (L_D - 25) / (50 - 25)
            Dim k2 As Double = 1 - (50 - L_D) / (50 - 25)
            Return k1 * geteL25(S_D, k) + k2 * geteL50(S_D, k)
        ElseIf L_D <= 100 And L_D > 50 Then
            Dim k1 As Double = 1 - (L_D - 50) / (100 - 50)
            Dim k2 As Double = 1 - (100 - L_D) / (100 - 50)
            Return k1 * geteL50(S_D, k) + k2 * geteL100(S_D, k)
        Else
            Return geteL100(S_D, k)
        End If
    End Function

    'L/d=25
    Function geteL25(ByVal s_d, ByVal K)
        ' This K blend matches FL10, with nodes 10, 100 and 1000, and falls onto the end curves
        ' outside that range.
        If K <= 10 Then
            Return geteL25K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * geteL25K10(s_d) + k2 * geteL25K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * geteL25K100(s_d) + k2 * geteL25K1000(s_d)
        Else
            Return geteL25K1000(s_d)
        End If
    End Function
    'L/d=50
    Function geteL50(ByVal s_d, ByVal K)
        ' This is the same K blend as geteL25, applied to the L/d = 50 curves.
        If K <= 10 Then
            Return geteL50K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * geteL50K10(s_d) + k2 * geteL50K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * geteL50K100(s_d) + k2 * geteL50K1000(s_d)
        Else
            Return geteL50K1000(s_d)
        End If
    End Function
    'L/d=100
    Function geteL100(ByVal s_d, ByVal K)
        ' This is the same K blend as geteL25, applied to the L/d = 100 curves, which getae also
        ' uses above L_D = 100.
        If K <= 10 Then
            Return geteL100K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * geteL100K10(s_d) + k2 * geteL100K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * geteL100K100(s_d) + k2 * geteL100K1000(s_d)
        Else
            Return geteL100K1000(s_d)
        End If
    End Function

    'eL/d=25,K=10
    Function geteL25K10(ByVal S_d)
        ' At S_D = 1 this gives 0.5632 * 0.7253 + 0.04884 * 0.9506, about 0.409 + 0.046 = 0.455.
        Return (eL25K10(0) * Math.Exp(eL25K10(1) * S_d) + eL25K10(2) * Math.Exp(eL25K10(3) * S_d))
    End Function
    'eL/d=25,K=100
    Function geteL25K100(ByVal S_d)
        Return (eL25K100(0) * Math.Exp(eL25K100(1) * S_d) + eL25K100(2) * Math.Exp(eL25K100(3) * S_d))
    End Function
    'eL/d=25,K=1000
    Function geteL25K1000(ByVal S_d)
        ' Both coefficients are small, so this stiff-soil curve stays low. At S_D = 1 it is about
        ' 0.0414 + 0.0299 = 0.071.
        Return (eL25K1000(0) * Math.Exp(eL25K1000(1) * S_d) + eL25K1000(2) * Math.Exp(eL25K1000(3) * S_d))
    End Function
    'L/d=50,K=10
    Function geteL50K10(ByVal S_d)
        Return (eL50K10(0) * Math.Exp(eL50K10(1) * S_d) + eL50K10(2) * Math.Exp(eL50K10(3) * S_d))
    End Function
    'L/d=50,K=100
    Function geteL50K100(ByVal S_d)
        Return (eL50K100(0) * Math.Exp(eL50K100(1) * S_d) + eL50K100(2) * Math.Exp(eL50K100(3) * S_d))
    End Function
    'L/d=50,K=1000
    Function geteL50K1000(ByVal S_d)
        Return (eL50K1000(0) * Math.Exp(eL50K1000(1) * S_d) + eL50K1000(2) * Math.Exp(eL50K1000(3) * S_d))
    End Function
    'L/d=100,K=10
    Function geteL100K10(ByVal S_d)
        Return (eL100K10(0) * Math.Exp(eL100K10(1) * S_d) + eL100K10(2) * Math.Exp(eL100K10(3) * S_d))
    End Function
    'L/d=100,K=100
    Function geteL100K100(ByVal S_d)
        Return (eL100K100(0) * Math.Exp(eL100K100(1) * S_d) + eL100K100(2) * Math.Exp(eL100K100(3) * S_d))
    End Function
    'L/d=100,K=1000
    Function geteL100K1000(ByVal S_d)
        Return (eL100K1000(0) * Math.Exp(eL100K1000(1) * S_d) + eL100K1000(2) * Math.Exp(eL100K1000(3) * S_d))
    End Function
    'Fe
    Function getFe(ByVal ES_EB, ByVal L_D, ByVal k)
        ' The first argument is the modulus ratio; the parameter name differs from the one
        ' getInteraction uses. The L/d nodes and weights match getaFL. The final clamp to 0..1 is
        ' what lets getInteraction treat Fe as a mixing fraction.
        Dim fe As Double
        If L_D <= 10 Then
            fe = FfeL10(ES_EB, k)
        ElseIf L_D <= 20 And L_D > 10 Then
            Dim k1 As Double = 1 - (L_D - 10) / (20 - 10)
            Dim k2 As Double = 1 - (20 - L_D) / (20 - 10)
            fe = k1 * FfeL10(ES_EB, k) + k2 * FfeL20(ES_EB, k)
        ElseIf L_D <= 50 And L_D > 20 Then
            Dim k1 As Double = 1 - (L_D - 20) / (50 - 20)
            Dim k2 As Double = 1 - (50 - L_D) / (50 - 20)
            fe = k1 * FfeL20(ES_EB, k) + k2 * FfeL50(ES_EB, k)
        ElseIf L_D <= 100 And L_D > 50 Then
            Dim k1 As Double = 1 - (L_D - 50) / (100 - 50)
            Dim k2 As Double = 1 - (100 - L_D) / (100 - 50)
            fe = k1 * FfeL50(ES_EB, k) + k2 * FfeL100(ES_EB, k)
        Else
            fe = FfeL100(ES_EB, k)
        End If
        Return Math.Max(0, (Math.Min(1, fe)))
    End Function

    'L/d=10
    Function FfeL10(ByVal s_d, ByVal K)
        ' The s_d parameter receives the modulus ratio passed from getFe, not a spacing. The K
        ' blend is the same as in FL10.
        If K <= 10 Then
            Return FfeL10K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * FfeL10K10(s_d) + k2 * FfeL10K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * FfeL10K100(s_d) + k2 * FfeL10K1000(s_d)
        Else
            Return FfeL10K1000(s_d)
        End If
    End Function
    'L/d=20
    Function FfeL20(ByVal s_d, ByVal K)
        ' This is the same K blend as FfeL10, applied to the L/d = 20 power-law curves.
        If K <= 10 Then
            Return FfeL20K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * FfeL20K10(s_d) + k2 * FfeL20K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * FfeL20K100(s_d) + k2 * FfeL20K1000(s_d)
        Else
            Return FfeL20K1000(s_d)
        End If
    End Function
    'L/d=50
    Function FfeL50(ByVal s_d, ByVal K)
        ' This is the same K blend as FfeL10, applied to the L/d = 50 power-law curves.
        If K <= 10 Then
            Return FfeL50K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * FfeL50K10(s_d) + k2 * FfeL50K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * FfeL50K100(s_d) + k2 * FfeL50K1000(s_d)
        Else
            Return FfeL50K1000(s_d)
        End If
    End Function
    'L/d=100
    Function FfeL100(ByVal s_d, ByVal K)
        ' This is the same K blend as FfeL10, applied to the L/d = 100 power-law curves.
        If K <= 10 Then
            Return FfeL100K10(s_d)
        ElseIf K <= 100 And K > 10 Then
            Dim k1 As Double = 1 - (K - 10) / (100 - 10)
            Dim k2 As Double = 1 - (100 - K) / (100 - 10)
            Return k1 * FfeL100K10(s_d) + k2 * FfeL100K100(s_d)
        ElseIf K <= 1000 And K > 100 Then
            Dim k1 As Double = 1 - (K - 100) / (1000 - 100)
            Dim k2 As Double = 1 - (1000 - K) / (1000 - 100)
            Return k1 * FfeL100K100(s_d) + k2 * FfeL100K1000(s_d)
        Else
            Return FfeL100K1000(s_d)
        End If
    End Function

    'L/d=10,K=10
    Function FfeL10K10(ByVal S_d)
        ' Power-law fit a * x ^ b + c with coefficients {a, b, c}. Each result is held to 0..1
        ' before any blending, so a fit that dips below zero at low ratios gives 0.
        Return Math.Min(1, Math.Max(0, (feL10K10(0) * S_d ^ feL10K10(1) + feL10K10(2))))
    End Function
    'L/d=10,K=100
    Function FfeL10K100(ByVal S_d)
        ' At a ratio of 1 this gives -1.24 + 1.246 = 0.006, so unlike the K = 10 curve it stays
        ' just above zero.
        Return Math.Min(1, Math.Max(0, (feL10K100(0) * S_d ^ feL10K100(1) + feL10K100(2))))
    End Function
    'L/d=10,K=1000
    Function FfeL10K1000(ByVal S_d)
        Return Math.Min(1, Math.Max(0, (feL10K1000(0) * S_d ^ feL10K1000(1) + feL10K1000(2))))
    End Function
    'L/d=20,K=10
    Function FfeL20K10(ByVal S_d)
        Return Math.Min(1, Math.Max(0, (feL20K10(0) * S_d ^ feL20K10(1) + feL20K10(2))))
    End Function
    'L/d=20,K=100
    Function FfeL20K100(ByVal S_d)
        Return Math.Min(1, Math.Max(0, (feL20K100(0) * S_d ^ feL20K100(1) + feL20K100(2))))
    End Function
    'L/d=20,K=1000
    Function FfeL20K1000(ByVal S_d)
        Return Math.Min(1, Math.Max(0, (feL20K1000(0) * S_d ^ feL20K1000(1) + feL20K1000(2))))
    End Function
    'L/d=50,K=10
    Function FfeL50K10(ByVal S_d)
        Return Math.Min(1, Math.Max(0, (feL50K10(0) * S_d ^ feL50K10(1) + feL50K10(2))))
    End Function
    'L/d=50,K=100
    Function FfeL50K100(ByVal S_d)
        Return Math.Min(1, Math.Max(0, (feL50K100(0) * S_d ^ feL50K100(1) + feL50K100(2))))
    End Function
    'L/d=50,K=1000
    Function FfeL50K1000(ByVal S_d)
        Return Math.Min(1, Math.Max(0, (feL50K1000(0) * S_d ^ feL50K1000(1) + feL50K1000(2))))
    End Function
    'L/d=100,K=10
    Function FfeL100K10(ByVal S_d)
        ' At a ratio of 1 this gives -0.8638 + 0.956, about 0.092, and the steep exponent brings
        ' it close to 0.956 by a ratio of 10.
        Return Math.Min(1, Math.Max(0, (feL100K10(0) * S_d ^ feL100K10(1) + feL100K10(2))))
    End Function
    'L/d=100,K=100
    Function FfeL100K100(ByVal S_d)
        Return Math.Min(1, Math.Max(0, (feL100K100(0) * S_d ^ feL100K100(1) + feL100K100(2))))
    End Function
    'L/d=100,K=1000
    Function FfeL100K1000(ByVal S_d)
        ' At the largest ratio of 1000, 1000 ^ -0.2562 is about 0.170. The sum -1.3 * 0.170 +
        ' 1.235 comes to about 1.014, so the upper clamp returns 1.
        Return Math.Min(1, Math.Max(0, (feL100K1000(0) * S_d ^ feL100K1000(1) + feL100K1000(2))))
    End Function
End Class
