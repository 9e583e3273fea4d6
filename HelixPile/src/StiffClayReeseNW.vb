''' <summary>
''' Builds lateral soil resistance curves for a stiff clay layer. inputStiffClayNW must run first,
''' since it stores the layer state that the other members read. Pu and y50 give the ultimate
''' resistance and the reference displacement at a depth. MaterialRecorder and
''' MaterialRecorderDeepFEM both build a curve from those two values scaled by length, angle and
''' multipliers. The first writes the curve as one uniaxialMaterial MultiLinear line to file number
''' 1, and the second fills caller arrays that mirror the curve about the origin.
''' </summary>
Public Class StiffClayReeseNW
    Inherits Layer

    ''' <summary>
    ''' iscyclic chooses the curve: zero gives the static curve and any other value gives the cyclic
    ''' one. Nt is only used as Log(Nt), so the default of 1 adds no cyclic displacement.
    ''' </summary>
    Private CuValue, E50Value, J, iscyclic As Single
    Private Nt As Single

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Sub inputStiffClayNW(ByVal gwater As Object, ByVal startingDepth As Object, ByVal endingDepth As Object, ByVal cu As Object, ByVal Vstress As Object, ByVal specificWeight As Object, ByVal J As Object, ByVal e50 As Object, ByVal cyclic As Object, Optional ByVal N As Object = 1)
        Nt = N
        iscyclic = cyclic
        gw = gwater
        stressZ = Vstress
        ' gw becomes the water unit weight, so a layer under water uses its buoyant unit weight.
        If UnderWater Then
            gb = specificWeight - gw
        Else
            gb = specificWeight
        End If
        zi = startingDepth
        zf = endingDepth
        CuValue = cu
        E50Value = e50
        ' A zero or negative e50 is raised to 0.01 so that uRez is never zero, because later steps
        ' divide by it.
        If e50 <= 0 Then E50Value = 0.01
        Me.J = J
    End Sub
    Public Overrides Function Pu(zz As Object, ByVal D As Object, ByVal theta As Object)
        Dim zzz As Single
        Dim rez As Single
        Dim mult As Double
        mult = 1
        zzz = zz - zo
        rez = zi - zo
        zzz = zzz + zgeor
        ' This angle factor is not clamped here, unlike in the recorders. With theta = 10 it is
        ' 0.005 + 0.114 + 0.9887 = 1.1077.
        If theta <> 0 Then mult = 0.00005 * theta ^ 2 + 0.0114 * theta + 0.9887
        ' The value is the smaller of a 9·cu·D cap and a resistance that grows as zzz becomes more
        ' negative. The overburden term stressZ and the offset rez are left out, unlike in the
        ' recorders.
        Return mult * Math.Min(9 * CuValue * D, 1 * CuValue * D * (3 + gb * (-zzz) / CuValue - zzz * J / D))
    End Function
    Public Overrides Function y50(ByRef zz As Object, ByVal D As Object)
        Dim zzz As Single
        Dim rez As Single

        zzz = zz - zo
        rez = zi - zo
        ' This does not depend on depth: E50 = 0.01 and D = 0.5 give 0.0125.
        Return E50Value * D * 2.5
    End Function
    Public Overrides Sub MaterialRecorder(materialId As Object, ByRef zz As Object, ByVal D As Object, ByVal L As Object, ByVal a As Object, Optional Pmult As Object = 1, Optional Umult As Object = 1)
        Dim zzz As Single
        Dim rez As Single
        Dim mult, uBak As Single
        mult = 1
        zzz = zz - zo
        rez = zi - zo
        zzz = zzz + zgeor
        rez = rez + zgeor
        If a <> 0 Then
            mult = (0.00005 * a ^ 2 + 0.0114 * a + 0.9887)
            mult = Math.Max(0.5, mult)
            ' The angle factor is kept within 0.5 to 1.8.
            mult = Math.Min(1.8, mult)
        End If
        Dim Prez, uRez As Object
        ' The depth is taken relative to the layer top (-zzz + rez) plus stressZ/cu, and the
        ' result is scaled by the tributary length L.
        Prez = L * mult * Math.Min(9 * CuValue * D, 1 * CuValue * D * (3 + gb * (-zzz + rez) / CuValue + stressZ / CuValue - zzz * J / D))
        uRez = E50Value * D * 2.5

        Dim buf As String = ""
        If iscyclic = 0 Then
            For i = 1 To 38
                ' p = 0.5·Prez·(y/uRez)^0.25. For example, i = 1 gives y = 0.2·uRez and p ≈
                ' 0.334·Prez. The curve reaches Prez at 16·uRez.
                buf = buf & " " & Umult * (i * 0.2 * uRez) & " " & Pmult * (0.5 * Prez * (((i * 0.2 * (uRez)) / uRez) ^ 0.25))
            Next
            For i = 4 To 8
                buf = buf & " " & Umult * (i * 2 * uRez) & " " & Pmult * (0.5 * Prez * (((i * 2 * (uRez)) / uRez) ^ 0.25))
            Next
            ' The last point at 18·uRez holds p at Prez.
            buf = buf & " " & Umult * (18 * uRez) & " " & Pmult * Prez
        Else
            For i = 1 To 8
                ' uBak equals 9.6·(p/Prez)^4, so at i = 8 it is 9.6, the same value used for the
                ' final point.
                uBak = 9.6 * (0.5 * (((i * 2 * uRez) / uRez) ^ 0.25)) ^ 4
                buf = buf & " " & Umult * ((i * 2 * uRez) + (uRez * uBak * Math.Log(Nt))) & " " & Pmult * (0.5 * Prez * (((i * 2 * (uRez)) / uRez) ^ 0.25))
            Next
            uBak = 9.6

            buf = buf & " " & Umult * ((18 * uRez) + (uRez * uBak * Math.Log(Nt))) & " " & Pmult * Prez
        End If
        ' File number 1 must already be open for output.
        PrintLine(1, "uniaxialMaterial MultiLinear " & materialId & " " & buf)

    End Sub
    Public Overrides Sub MaterialRecorderDeepFEM(ByRef Pfem As Object(), ByRef Ufem As Object(), materialId As Object, ByRef zz As Object, D As Object, L As Object, a As Object, Optional Pmult As Object = 1, Optional Umult As Object = 1)
        Dim zzz As Single
        Dim rez As Single
        Dim mult, uBak As Single
        mult = 1
        zzz = zz - zo
        rez = zi - zo
        zzz = zzz + zgeor
        rez = rez + zgeor
        If a <> 0 Then
            mult = (0.00005 * a ^ 2 + 0.0114 * a + 0.9887)
            mult = Math.Max(0.5, mult)
            mult = Math.Min(1.8, mult)
        End If
        Dim Prez, uRez As Object
        Prez = L * mult * Math.Min(9 * CuValue * D, 1 * CuValue * D * (3 + gb * (-zzz + rez) / CuValue + stressZ / CuValue - zzz * J / D))
        uRez = E50Value * D * 2.5

        If iscyclic <> 0 Then
            ' The 19 entries have the origin at index 9 and the nine cyclic points at 10 to 18.
            ReDim Ufem(2 * 9)
            ReDim Pfem(2 * 9)
            Ufem(9) = 0
            Pfem(9) = 0
            For i = 1 To 8
                uBak = 9.6 * (0.5 * (((i * 2 * uRez) / uRez) ^ 0.25)) ^ 4
                Ufem(9 + i) = Umult * ((i * 2 * uRez) + (uRez * uBak * Math.Log(Nt)))
                Pfem(9 + i) = Pmult * (0.5 * Prez * (((i * 2 * (uRez)) / uRez) ^ 0.25))
            Next
            uBak = 9.6
            Ufem(9 + 9) = Umult * ((18 * uRez) + (uRez * uBak * Math.Log(Nt)))
            Pfem(9 + 9) = Pmult * Prez

            For i = 0 To 8
                ' Indices 0 to 8 hold the negated mirror of the positive branch.
                Ufem(i) = -Ufem(2 * 9 - i)
                Pfem(i) = -Pfem(2 * 9 - i)
            Next
        Else
            ' The 89 entries have the origin at index 44 and the 44 static points at 45 to 88,
            ' followed by their mirror at 0 to 43.
            ReDim Ufem(88)
            ReDim Pfem(88)
            Ufem(44) = 0
            Pfem(44) = 0
            For i = 1 To 38
                Ufem(44 + i) = Umult * (i * 0.2 * uRez)
                Pfem(44 + i) = Pmult * (0.5 * Prez * (((i * 0.2 * (uRez)) / uRez) ^ 0.25))
            Next
            For i = 4 To 8
                Ufem(83 + i - 4) = Umult * (i * 2 * uRez)
                Pfem(83 + i - 4) = Pmult * (0.5 * Prez * (((i * 2 * (uRez)) / uRez) ^ 0.25))
            Next
            Ufem(88) = Umult * (18 * uRez)
            Pfem(88) = Pmult * Prez

            For i = 0 To 43
                Ufem(i) = -Ufem(88 - i)
                Pfem(i) = -Pfem(88 - i)
            Next
        End If

    End Sub


End Class
