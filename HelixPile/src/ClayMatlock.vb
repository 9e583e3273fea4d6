''' <summary>
''' Models a clay layer as lateral soil springs along a pile. Values stored by inputClayMatlock feed
''' the other methods. The capacity pult is built from Cu, the effective unit weight gb, the
''' overburden stressZ and the point's depth within the layer, then scaled by an angle factor alpha.
''' The displacement y50 is 2.5·E50·D. MaterialRecorder writes the curve as one material line to
''' file number 1, MaterialRecorderDeepFEM returns it as mirrored displacement and force arrays, and
''' iscyclic chooses between a capped multilinear curve and the monotonic one.
''' </summary>
Public Class ClayMatlock
    Inherits Layer

    Private Cu, E50, J As Single
    Private iscyclic As Boolean

    Public Sub New()


    End Sub
    ''' <summary>
    ''' When UnderWater is true, gb becomes the buoyant weight specificWeight − gw. An E50 of zero
    ''' or less is replaced by 0.02, so missing input still gives a positive y50.
    ''' </summary>
    Public Overrides Sub inputClayMatlock(gwater, startingDepth, endingDepth, cu, Vstress, specificWeight, J, e50, cyclic)
        iscyclic = cyclic
        Me.gw = gwater
        Me.stressZ = Vstress
        If Me.UnderWater Then
            gb = specificWeight - gw
        Else
            gb = specificWeight
        End If
        Me.zi = startingDepth
        Me.zf = endingDepth
        Me.Cu = cu
        Me.J = J
        Me.E50 = e50
        If e50 <= 0 Then
            Me.E50 = 0.02
        End If
    End Sub

    Public Overrides Function Pu(zz, D, theta)
        Dim yy, xx As Single
        Dim alpha As Double = 1
        ' Both the point (xx) and the layer top (yy) are measured from zo and shifted by zgeor, so
        ' gb·(yy−xx) depends only on their separation.
        xx = zz - zo
        yy = zi - zo
        xx = xx + Me.zgeor
        yy = yy + Me.zgeor
        If theta <> 0 Then
            ' Angle factor: theta = 10 gives 0.005 + 0.114 + 0.9887 = 1.1077. Here it is clamped
            ' to 0.5–2.
            alpha = 0.00005 * theta ^ 2 + 0.0114 * theta + 0.9887
            alpha = Math.Min(2, Math.Max(0.5, alpha))
        End If

        ' The depth-dependent capacity is capped at 9·Cu·D.
        Return alpha * Math.Min(9 * Cu * D, Cu * D * (3 + gb * (-xx + yy) / Cu + stressZ / Cu - xx * J / D))
    End Function

    ''' <summary>
    ''' Depends only on E50 and D. For example, E50 = 0.02 and D = 0.4 give 0.02.
    ''' </summary>
    Public Overrides Function y50(ByRef zz, D)
        Dim yy, xx As Single

        xx = zz - zo
        yy = zi - zo

        Return E50 * D * 2.5
    End Function
    ''' <summary>
    ''' Writes with PrintLine to file number 1, which the caller must already have open. Unlike Pu,
    ''' alpha is capped at 1.8 here.
    ''' </summary>
    Public Overrides Sub MaterialRecorder(materialId As Object, ByRef zz As Object, D As Object, L As Object, theta As Object, Optional Pmult As Object = 1, Optional Umult As Object = 1)
        Dim yy, xx As Single
        Dim alpha As Single = 1
        Dim pult, y50 As Double
        Dim xXp As Single
        xx = zz - zo
        yy = zi - zo
        xx = xx + Me.zgeor
        yy = yy + Me.zgeor
        If theta <> 0 Then
            alpha = 0.00005 * theta ^ 2 + 0.0114 * theta + 0.9887
            alpha = Math.Max(0.5, alpha)
            alpha = Math.Min(1.8, alpha)
        End If

        If iscyclic Then
            pult = alpha * Math.Min(9 * Cu * D, Cu * D * (3 + gb * (-xx + yy) / Cu + stressZ / Cu - xx * J / D))
            ' With Cu = 0 the formula yields 0·∞ = NaN, so that case is set to zero capacity.
            If Double.IsNaN(pult) Then pult = 0
            y50 = E50 * D * 2.5
            Dim ss As String = ""
            ' Xfull is the depth where 3 + gb·x/Cu + J·x/D reaches 9 when stressZ is zero:
            ' x·(gb/Cu + J/D) = 6, which gives 6·Cu·D/(gb·D + Cu·J).
            Dim Xfull As Single = 6 * Cu * D / (gb * D + Cu * J)

            'print point 1

            xXp = 0.3 * y50
            ' Each point follows p = 0.5·pult·(y/y50)^(1/3). For example, 0.3·y50 gives about
            ' 0.335·pult and 3·y50 gives about 0.721·pult.
            ss = ss & " " & Umult * xXp & " " & L * Pmult * (0.5 * pult * (xXp / y50) ^ (1 / 3))
            xXp = 0.7 * y50
            ss = ss & " " & Umult * xXp & " " & L * Pmult * (0.5 * pult * (xXp / y50) ^ (1 / 3))
            'print point 2
            xXp = y50
            ss = ss & " " & Umult * xXp & " " & L * Pmult * (0.5 * pult * (xXp / y50) ^ (1 / 3))

            'print point 3
            xXp = 1.5 * y50
            ss = ss & " " & Umult * xXp & " " & L * Pmult * (0.5 * pult * (xXp / y50) ^ (1 / 3))
            'print point 4

            xXp = 2 * y50
            ss = ss & " " & Umult * xXp & " " & L * Pmult * (0.5 * pult * (xXp / y50) ^ (1 / 3))
            'print point 5

            xXp = 3 * y50
            ss = ss & " " & Umult * xXp & " " & L * Pmult * (0.5 * pult * (xXp / y50) ^ (1 / 3))
            ' Above Xfull (−xx < Xfull), the residual force scales with −xx/Xfull but is floored
            ' at 0.1·pult. At or below Xfull, it is a single point at 0.72·pult.
            If -xx < Xfull Then
                xXp = 15 * y50
                ss = ss & " " & Umult * xXp & " " & L * Pmult * Math.Max(0.72 * (-xx / Xfull) * pult, 0.1 * pult)

                xXp = 20 * y50
                ' The 1.00001 factors place this point slightly above the 15·y50 point, so the two
                ' are not equal.
                ss = ss & " " & Umult * xXp & " " & L * Pmult * Math.Max(0.72 * (-xx / Xfull) * pult * 1.00001, 0.100001 * pult)
            Else
                xXp = 15 * y50
                ss = ss & " " & Umult * xXp & " " & L * Pmult * (0.72 * pult * 1.00001)
            End If

            PrintLine(1, "uniaxialMaterial MultiLinear " & materialId & " " & ss)
        Else
            pult = alpha * Math.Min(9 * Cu * D, Cu * D * (3 + gb * (-xx + yy) / Cu + stressZ / Cu - xx * J / D))
            ' PySimple1 receives a tiny positive pult rather than zero.
            If Double.IsNaN(pult) Then pult = 0.00000001
            y50 = E50 * D * 2.5
            ' Arguments are material id, soil type 1, the scaled pult, the scaled y50, and a final
            ' drag value of 1.
            PrintLine(1, "uniaxialMaterial PySimple1 " & materialId & " 1 " & L * Pmult * pult & " " & Umult * y50 & " 1")
        End If
    End Sub
    ''' <summary>
    ''' ReDim replaces whatever arrays the caller passed. Index 8 (cyclic) or 10 (monotonic) is the
    ''' origin, and the negative half mirrors the positive half.
    ''' </summary>
    Public Overrides Sub MaterialRecorderDeepFEM(ByRef Pfem() As Object, ByRef Ufem() As Object, materialId As Object, ByRef zz As Object, D As Object, L As Object, theta As Object, Optional Pmult As Object = 1, Optional Umult As Object = 1)
        Dim yy, xx As Single
        Dim alpha As Single = 1
        Dim pult, y50 As Double
        xx = zz - zo
        yy = zi - zo
        xx = xx + Me.zgeor
        yy = yy + Me.zgeor
        If theta <> 0 Then
            alpha = 0.00005 * theta ^ 2 + 0.0114 * theta + 0.9887
            alpha = Math.Max(0.5, alpha)
            alpha = Math.Min(1.8, alpha)
        End If

        If iscyclic Then
            Dim xxn As Single
            ReDim Ufem(16)
            ReDim Pfem(16)
            Ufem(8) = 0
            Pfem(8) = 0
            'p-1, p-2, p-3, p-4 
            pult = alpha * Math.Min(9 * Cu * D, Cu * D * (3 + gb * (-xx + yy) / Cu + stressZ / Cu - xx * J / D))
            If Double.IsNaN(pult) Then pult = 0
            y50 = E50 * D * 2.5
            Dim Xfull As Single = 6 * Cu * D / (gb * D + Cu * J)
            xxn = 0.3 * y50
            Ufem(9) = Umult * xxn
            Pfem(9) = L * Pmult * (0.5 * pult * (xxn / y50) ^ (1 / 3))

            xxn = 0.7 * y50
            Ufem(10) = Umult * xxn
            Pfem(10) = L * Pmult * (0.5 * pult * (xxn / y50) ^ (1 / 3))

            xxn = y50
            Ufem(11) = Umult * xxn
            Pfem(11) = L * Pmult * (0.5 * pult * (xxn / y50) ^ (1 / 3))

            xxn = 1.5 * y50
            Ufem(12) = Umult * xxn
            Pfem(12) = L * Pmult * (0.5 * pult * (xxn / y50) ^ (1 / 3))

            xxn = 2 * y50
            Ufem(13) = Umult * xxn
            Pfem(13) = L * Pmult * (0.5 * pult * (xxn / y50) ^ (1 / 3))

            xxn = 3 * y50
            Ufem(14) = Umult * xxn
            Pfem(14) = L * Pmult * (0.5 * pult * (xxn / y50) ^ (1 / 3))

            If -xx < Xfull Then
                xxn = 15 * y50
                Ufem(15) = Umult * xxn
                Pfem(15) = L * Pmult * Math.Max(0.72 * (-xx / Xfull) * pult, 0.1 * pult)

                xxn = 20 * y50
                Ufem(16) = Umult * xxn
                Pfem(16) = L * Pmult * Math.Max(0.72 * (-xx / Xfull) * pult * 1.00001, 0.100001 * pult)
            Else
                xxn = 15 * y50
                Ufem(15) = Umult * xxn
                Pfem(15) = L * Pmult * (0.72 * pult * 1.00001)

                xxn = 20 * y50
                Ufem(16) = Umult * xxn
                Pfem(16) = L * Pmult * (0.72 * pult * 1.00001)
            End If

            ' Fills indices 0–7 with the negated values of 16 down to 9, so the curve is
            ' point-symmetric about the origin.
            For i = 0 To 7
                Ufem(i) = -Ufem(16 - i)
                Pfem(i) = -Pfem(16 - i)
            Next
        Else
            pult = alpha * Math.Min(9 * Cu * D, Cu * D * (3 + gb * (-xx + yy) / Cu + stressZ / Cu - xx * J / D))
            If Double.IsNaN(pult) Then pult = 0
            y50 = E50 * D * 2.5

            ReDim Ufem(20)
            ReDim Pfem(20)
            'p-1, p-2, p-3, p-4 
            Ufem(10) = 0
            Pfem(10) = 0


            Ufem(11) = Umult * 0.3 * y50
            Pfem(11) = L * Pmult * pult * (1 / 2) * (0.3 ^ (1 / 3))

            ' Points lie at 1–8 times y50. At i = 8, 8^(1/3) = 2, so p reaches exactly pult. The
            ' final point at 15·y50 then rises only to 1.0001·pult.
            For i = 1 To 8
                Ufem(11 + i) = Umult * i * y50
                Pfem(11 + i) = L * Pmult * pult * (1 / 2) * (i ^ (1 / 3))
            Next

            Ufem(20) = Umult * 15 * y50
            Pfem(20) = L * Pmult * pult * 1.0001

            ' Mirrors indices 20 down to 11 into 0–9 with both signs flipped.
            For i = 0 To 9
                Ufem(i) = -Ufem(20 - i)
                Pfem(i) = -Pfem(20 - i)
            Next
        End If

    End Sub
End Class
