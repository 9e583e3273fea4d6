''' <summary>
''' Holds one clay layer's inputs and turns them into lateral resistance-displacement data at a
''' given elevation. inputStiffClayW must run first, since it stores every value the other methods
''' read. Pu and both recorders use the same capacity expression, the smaller of 11·Cu·D and a term
''' that grows with depth, scaled by an angle factor, while y50 gives the displacement scale
''' 2.5·E50·D. MaterialRecorder writes the curve as one text line to file 1, and
''' MaterialRecorderDeepFEM returns the same points in two arrays mirrored through the origin.
''' </summary>
Public Class StiffClayReeseW
    Inherits Layer
    Dim CuValue As Single
    Dim E50Value As Single
    Dim J As Single
    ''' <summary>
    ''' Chooses between the cyclic curve shape and the static one in both recorders.
    ''' </summary>
    Dim iscyclic As Boolean
    Public Overrides Sub inputStiffClayW(gwater, startingDepth, endingDepth, cu, Vstress, specificWeight, e50, cyclic)
        iscyclic = cyclic
        gw = gwater
        stressZ = Vstress
        If UnderWater Then
            gb = specificWeight - gw
        Else
            gb = specificWeight
        End If
        zi = startingDepth
        zf = endingDepth
        CuValue = cu
        E50Value = e50
        ' A zero or negative e50 is replaced by 0.01 so yc50 stays nonzero; the recorders divide
        ' by yc50 (y / yc50, 0.085 / yc50).
        If e50 <= 0 Then E50Value = 0.01
    End Sub
    Public Overrides Function Pu(zz, D, theta)
        Dim z As Single
        z = zz - zo
        Dim zi2 As Single = zi - zo
        z = z + zgeor
        ' The same offsets are added to both values, so zi2 - z always equals zi - zz; only the
        ' -2.83·Cu·z term sees the shifted z.
        zi2 = zi2 + zgeor

        Dim betafactor As Double = 1.0#
        If theta <> 0 Then
            ' Quadratic angle factor, e.g. theta = 10 gives 0.005 + 0.114 + 0.9887 = 1.1077 and
            ' theta = -10 gives 0.8797; unlike the recorders, it is not clamped here.
            betafactor = (0.00005 * theta ^ 2 + 0.0114 * theta + 0.9887)
        End If
        ' Example: Cu = 50, D = 1, gb = 10, stressZ = 0, z = -2, zi2 = 0 gives min(550, 100 + 20 +
        ' 283) = 403 before the angle factor.
        Pu = betafactor * Math.Min(11 * CuValue * D, 2 * CuValue * D + (gb * (-z + zi2) + stressZ) * D - 2.83 * CuValue * z)
    End Function
    Public Overrides Function y50(ByRef zz, D)
        Dim z As Single
        z = zz - zo
        Dim zi2 As Single = zi - zo
        ' Example: e50 = 0.01 and D = 0.5 give 0.0125.
        y50 = E50Value * D * 2.5
    End Function
    Public Overrides Sub MaterialRecorder(materialId, ByRef zz, D, L, a, Optional ByVal Pmult = 1, Optional ByVal Umult = 1)
        Dim z As Single
        z = zz - zo
        Dim zi2 As Single = zi - zo
        Dim betafactor As Single = 1
        z = z + zgeor
        zi2 = zi2 + zgeor

        If a <> 0 Then
            betafactor = (0.00005 * a ^ 2 + 0.0114 * a + 0.9887)
            ' The factor is kept within 0.5 to 1.8 here, so large angles cannot scale the capacity
            ' without limit.
            betafactor = Math.Max(0.5, betafactor)
            betafactor = Math.Min(1.8, betafactor)
        End If

        ' L multiplies the capacity only in the recorders, not in Pu.
        Dim Pres = L * betafactor * Math.Min(11 * CuValue * D, 2 * CuValue * D + (gb * (-z + zi2) + stressZ) * D - 2.83 * CuValue * z)
        Dim yc50 = E50Value * D * 2.5
        Dim Ar As Single
        ' Ar depends on the depth ratio -z/D: cyclic uses a quadratic capped at 0.3 beyond 1.5,
        ' static a cubic capped at 0.6 beyond 4; e.g. static at ratio 2 gives 0.048 - 0.2864 +
        ' 0.5786 + 0.2059 = 0.5461, cyclic at ratio 1 gives 0.2904.
        If iscyclic Then
            If -z / D > 1.5 Then
                Ar = 0.3
            Else
                Ar = -0.0563 * ((-z) / D) ^ 2 + 0.1502 * (-z / D) + 0.1965
            End If
        Else
            If -z / D > 4 Then
                Ar = 0.6
            Else
                Ar = 0.006 * ((-z) / D) ^ 3 - 0.0716 * ((-z) / D) ^ 2 + 0.2893 * ((-z) / D) + 0.2059
            End If
        End If
        ' At ratio 0 both polynomials fall below 0.23 (0.1965 and 0.2059), so this floor sets Ar
        ' there.
        Ar = Math.Max(Ar, 0.23)
        Dim y As Single
        Dim st As String = ""
        If iscyclic Then
            Dim uNorm As Single
            ' Resistance peaks at Ar·Pres where y = 0.45·uNorm; the six loop points sit at 0.1 to
            ' 0.6 of uNorm.
            uNorm = 4.1 * Ar * yc50
            For uj = 1 To 6
                y = 0.1 * uj * uNorm
                ' Example: at y = 0.1·uNorm the ratio is 0.778, raised to 2.5 gives 0.534, so P is
                ' about 0.467·Ar·Pres.
                st = st + " " & (Umult * y) & " " & (Pmult * (Ar * Pres * (1 - (Math.Abs((y - 0.45 * uNorm) / (0.45 * uNorm))) ^ (2.5))))
            Next
            ' Two tail points at 1.8 and 2·uNorm follow linear expressions that fall with
            ' displacement.
            y = 1.8 * uNorm
            st = st + " " & (Umult * y) & " " & (Pmult * (0.936 * Ar * Pres - 0.085 / yc50 * Pres * (y - 0.6 * uNorm)))
            y = 2 * uNorm
            st = st + " " & (Umult * y) & " " & (Pmult * (0.936 * Ar * Pres - 0.102 / yc50 * Pres * uNorm))
        Else
            ' Rising branch P = 0.5·Pres·sqrt(y/yc50) at 0.3, 0.7 and 1 times Ar·yc50; at Ar·yc50
            ' this is 0.5·Pres·sqrt(Ar).
            y = 0.3 * Ar * yc50
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (y / yc50) ^ 0.5))
            y = 0.7 * Ar * yc50
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (y / yc50) ^ 0.5))
            y = Ar * yc50
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (y / yc50) ^ 0.5))
            y = 2 * Ar * yc50
            ' From 2 to 6 times Ar·yc50 a power term of exponent 1.25 is subtracted from the
            ' rising branch.
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (y / yc50) ^ 0.5 - (0.055 * Pres * ((y - Ar * yc50) / Ar / yc50) ^ 1.25)))
            y = 4 * Ar * yc50
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (y / yc50) ^ 0.5 - (0.055 * Pres * ((y - Ar * yc50) / Ar / yc50) ^ 1.25)))
            y = 6 * Ar * yc50
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (y / yc50) ^ 0.5 - (0.055 * Pres * ((y - Ar * yc50) / Ar / yc50) ^ 1.25)))
            y = 10 * Ar * yc50
            ' From 10 to 18 times Ar·yc50 the curve follows a straight line with slope
            ' -0.0625·Pres/yc50 from its value at 6·Ar·yc50.
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (6 * Ar) ^ 0.5 - 0.411 * Pres - (0.0625 / yc50 * Pres) * (y - 6 * Ar * yc50)))
            y = 14 * Ar * yc50
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (6 * Ar) ^ 0.5 - 0.411 * Pres - (0.0625 / yc50 * Pres) * (y - 6 * Ar * yc50)))
            y = 18 * Ar * yc50
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (6 * Ar) ^ 0.5 - 0.411 * Pres - (0.0625 / yc50 * Pres) * (y - 6 * Ar * yc50)))
            y = 20 * Ar * yc50
            ' The last point uses a fixed expression in Ar and is scaled by 0.999.
            st = st + " " & (Umult * y) & " " & (Pmult * (0.5 * Pres * (6 * Ar) ^ 0.5 - 0.411 * Pres - 0.75 * Pres * Ar) * 0.999)
        End If

        ' st holds alternating displacement and load values, each preceded by a space, scaled by
        ' Umult and Pmult.
        PrintLine(1, "uniaxialMaterial MultiLinear " & materialId & " " & st)
    End Sub
    Public Overrides Sub MaterialRecorderDeepFEM(ByRef Pfem(), ByRef Ufem(), materialId, ByRef zz, D, L, a, Optional ByVal Pmult = 1, Optional ByVal Umult = 1)
        Dim z As Single
        z = zz - zo
        Dim zi2 As Single = zi - zo
        Dim betafactor As Single = 1
        z = z + zgeor
        zi2 = zi2 + zgeor

        If a <> 0 Then
            betafactor = (0.00005 * a ^ 2 + 0.0114 * a + 0.9887)
            betafactor = Math.Max(0.5, betafactor)
            betafactor = Math.Min(1.8, betafactor)
        End If

        Dim Pres = L * betafactor * Math.Min(11 * CuValue * D, 2 * CuValue * D + (gb * (-z + zi2) + stressZ) * D - 2.83 * CuValue * z)
        Dim yc50 = E50Value * D * 2.5
        Dim Ar As Single
        If iscyclic Then
            If -z / D > 1.5 Then
                Ar = 0.3
            Else
                Ar = -0.0563 * ((-z) / D) ^ 2 + 0.1502 * (-z / D) + 0.1965
            End If
        Else
            If -z / D > 4 Then
                Ar = 0.6
            Else
                Ar = 0.006 * ((-z) / D) ^ 3 - 0.0716 * ((-z) / D) ^ 2 + 0.2893 * ((-z) / D) + 0.2059
            End If
        End If
        Ar = Math.Max(Ar, 0.23)
        Dim y As Single
        If iscyclic Then
            ' Seventeen slots: index 8 is the origin, 9 to 16 hold the positive branch, 0 to 7 its
            ' mirror.
            ReDim Ufem(16)
            ReDim Pfem(16)

            Ufem(8) = 0
            Pfem(8) = 0

            Dim uNorm As Single
            uNorm = 4.1 * Ar * yc50
            For uj = 1 To 6
                y = 0.1 * uj * uNorm
                Ufem(8 + uj) = Umult * 0.1 * uj * uNorm
                Pfem(8 + uj) = Pmult * (Ar * Pres * (1 - (Math.Abs((y - 0.45 * uNorm) / (0.45 * uNorm))) ^ (2.5)))
            Next
            y = 1.8 * uNorm
            Ufem(8 + 7) = Umult * 1.8 * uNorm
            Pfem(8 + 7) = Pmult * (0.936 * Ar * Pres - 0.085 / yc50 * Pres * (y - 0.6 * uNorm))
            y = 2 * uNorm
            Ufem(8 + 8) = Umult * 2 * uNorm
            Pfem(8 + 8) = Pmult * (0.936 * Ar * Pres - 0.102 / yc50 * Pres * uNorm)

            ' Mirrors the positive branch so that Ufem(0) = -Ufem(16) and so on, giving a curve
            ' symmetric about the origin.
            For kj = 0 To 7
                Ufem(kj) = -Ufem(16 - kj)
                Pfem(kj) = -Pfem(16 - kj)
            Next
        Else

            ' Twenty-one slots: index 10 is the origin, 11 to 20 hold the same ten static points
            ' that MaterialRecorder writes.
            ReDim Ufem(20)
            ReDim Pfem(20)

            Ufem(10) = 0
            Pfem(10) = 0

            y = 0.3 * Ar * yc50
            Ufem(11) = Umult * y
            Pfem(11) = Pmult * (0.5 * Pres * (y / yc50) ^ 0.5)
            y = 0.7 * Ar * yc50
            Ufem(12) = Umult * y
            Pfem(12) = Pmult * (0.5 * Pres * (y / yc50) ^ 0.5)
            y = Ar * yc50
            Ufem(13) = Umult * y
            Pfem(13) = Pmult * (0.5 * Pres * (y / yc50) ^ 0.5)
            y = 2 * Ar * yc50
            Ufem(14) = Umult * y
            Pfem(14) = Pmult * (0.5 * Pres * (y / yc50) ^ 0.5 - (0.055 * Pres * ((y - Ar * yc50) / Ar / yc50) ^ 1.25))
            y = 4 * Ar * yc50
            Ufem(15) = Umult * y
            Pfem(15) = Pmult * (0.5 * Pres * (y / yc50) ^ 0.5 - (0.055 * Pres * ((y - Ar * yc50) / Ar / yc50) ^ 1.25))
            y = 6 * Ar * yc50
            Ufem(16) = Umult * y
            Pfem(16) = Pmult * (0.5 * Pres * (y / yc50) ^ 0.5 - (0.055 * Pres * ((y - Ar * yc50) / Ar / yc50) ^ 1.25))
            y = 10 * Ar * yc50
            Ufem(17) = Umult * y
            Pfem(17) = Pmult * (0.5 * Pres * (6 * Ar) ^ 0.5 - 0.411 * Pres - (0.0625 / yc50 * Pres) * (y - 6 * Ar * yc50))
            y = 14 * Ar * yc50
            Ufem(18) = Umult * y
            Pfem(18) = Pmult * (0.5 * Pres * (6 * Ar) ^ 0.5 - 0.411 * Pres - (0.0625 / yc50 * Pres) * (y - 6 * Ar * yc50))
            y = 18 * Ar * yc50
            Ufem(19) = Umult * y
            Pfem(19) = Pmult * (0.5 * Pres * (6 * Ar) ^ 0.5 - 0.411 * Pres - (0.0625 / yc50 * Pres) * (y - 6 * Ar * yc50))
            y = 20 * Ar * yc50
            Ufem(20) = Umult * y
            Pfem(20) = Pmult * (0.5 * Pres * (6 * Ar) ^ 0.5 - 0.411 * Pres - 0.75 * Pres * Ar) * 0.999
            ' Fills indices 0 to 9 with the negated points from 20 down to 11, so the arrays run
            ' from -Ufem(20) through zero to Ufem(20).
            For kj = 0 To 9
                Ufem(kj) = -Ufem(20 - kj)
                Pfem(kj) = -Pfem(20 - kj)
            Next
        End If
    End Sub
End Class
