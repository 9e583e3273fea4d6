' Computes the lateral resistance of a sand layer along a pile from its friction angle.
' inputSandAPI stores the layer's water, depth, stress and weight data and derives K, C1, C2, C3
' and Dr, so it must run before any other member reads them. Pu, y50 and the recorder methods
' evaluate one capacity expression at a requested depth: the smaller of a shallow term and a deep
' term, times the vertical stress there. Pu and the recorders also scale that capacity by a factor
' built from the angle a. The recorders turn capacity and displacement into a PySimple1 line or
' paired resistance and displacement arrays.
Imports MathNet.Numerics.Integration
Imports MathNet.Numerics.RootFinding

Public Class SandAPI
    Inherits Layer
    Dim angle, K, C1, C2, C3, Dr As Single
    ''' <summary>
    ''' Selects the flat 0.9 cyclic multiplier over the depth-dependent static one in Pu and both
    ''' recorders; y50 ignores it.
    ''' </summary>
    Dim iscyclic As Boolean

    Public Overrides Sub inputSandAPI(gwater, startingDepth, endingDepth, angle, Vstress, specificWeight, cyclic, Optional Ksub = 0)
        iscyclic = cyclic
        gw = gwater
        stressZ = Vstress                               'Vertical stress(taken into account up to the middle of the pile)
        If UnderWater Then
            ' Subtracting gw when UnderWater gives the weight that later multiplies each depth
            ' step added to stressZ.
            gb = specificWeight - gw                    'effective specific weigthof soil
        Else
            gb = specificWeight                         'effective specific weigthof soil
        End If
        zi = startingDepth
        zf = endingDepth
        Me.angle = angle                            'angle of internal friction of soil°
        ' Example: angle 35 gives Dr = 4*35 - 100 = 40, so the inclination term 2.75 - 0.05*Dr
        ' used below becomes 0.75.
        Dr = 4 * angle - 100
        ' Only a negative Ksub selects the angle polynomials; zero, which is the default, or a
        ' positive value is taken directly as K.
        If Ksub < 0 Then
            If UnderWater Then
                K = -10.61 * angle ^ 4 + 1485.14 * angle ^ 3 - 77526.37 * angle ^ 2 + 1792098.14 * angle - 15484757.63 ' on average sub sand
                ' Below 29 degrees the polynomial is replaced by a fixed value; the dry branch
                ' does the same with its own constant.
                If angle < 29 Then K = 3239.3
            Else
                K = -14.63883705 * angle ^ 4 + 2048.957093 * angle ^ 3 - 106866.6963 * angle ^ 2 + 2467826.316 * angle - 21307561.58
                If angle < 29 Then K = 2753.2
            End If
        Else
            K = Ksub
        End If
        ' At angle 35 these give C1 about 3.04, C2 about 3.49 and C3 about 53.6.
        C1 = 0.0075 * angle ^ 2 - 0.26 * angle + 2.951
        C2 = 0.0029 * angle ^ 2 - 0.0314 * angle + 1.039
        C3 = 0.627 * Math.Exp(0.1271 * angle)
    End Sub


    Public Overrides Function Pu(zz, D, a)
        Dim zo1, z1 As Single
        Dim Dilation, Kp As Single
        Dim dKaK0 As Double
        Dim PuValue As Object

        ' Points below zo come out negative, so -zo1 acts as the depth H in the formulas and zo1 -
        ' z1 as the offset from the layer start, both shifted by zgeor.
        zo1 = zz - Me.zo
        z1 = zi - Me.zo
        zo1 += Me.zgeor
        z1 += Me.zgeor
        Dim aRad As Double = a
        dKaK0 = 1
        ' With a = 0 the factor stays 1; otherwise one expression is evaluated at a+90 degrees and
        ' at 90 degrees, and their ratio is multiplied by 1 - (2.75 - 0.05*Dr)*sin(a).
        If aRad <> 0 Then
            Dilation = 0              'Dilation angle

            aRad = (aRad + 90) * 2 * Math.PI / 360
            Kp = angle * 2 * Math.PI / 360

            Dim topOnlyRatio As Single = ((Math.Sin(aRad - Kp)) ^ 2 / ((Math.Sin(aRad)) ^ 2 * Math.Sin(aRad + Dilation)) * 1 / (1 - Math.Sqrt(Math.Sin(Kp + Dilation) * Math.Sin(Kp) / (Math.Sin(aRad + Dilation) * Math.Sin(aRad)))) ^ 2)

            aRad = 1.5707963267948966
            Dim totalBERatio As Single = ((Math.Sin(aRad - Kp)) ^ 2 / ((Math.Sin(aRad)) ^ 2 * Math.Sin(aRad + Dilation)) * 1 / (1 - Math.Sqrt(Math.Sin(Kp + Dilation) * Math.Sin(Kp) / (Math.Sin(aRad + Dilation) * Math.Sin(aRad)))) ^ 2)
            dKaK0 = topOnlyRatio / totalBERatio * (1 - (-0.05 * Dr + 2.75) * Math.Sin(a * 2 * Math.PI / 360))
        End If

        ' Pu clamps the factor to 0.5..2, while the recorders clamp to 0.5..1.8 and only when a is
        ' nonzero.
        dKaK0 = Math.Min(2, Math.Max(0.5, dKaK0))


        ' Both branches take the smaller of (C1*H + C2*D)*sigma and C3*D*sigma, with sigma =
        ' stressZ + gb*(z1 - zo1). Static uses max(0.9, 3 - 0.8*H/D): H=1, D=1 gives 2.2, while
        ' H=2, D=0.5 gives 0.9.
        If iscyclic = True Then
            PuValue = dKaK0 * 0.9 * Math.Min((C1 * -zo1 + C2 * D) * (stressZ + gb * -(zo1 - z1)), C3 * D * (stressZ + gb * -(zo1 - z1))) 'For cyclic Pu
        Else
            PuValue = dKaK0 * Math.Max(0.9, 3 - 0.8 * -zo1 / D) * Math.Min((C1 * -zo1 + C2 * D) * (stressZ + gb * -(zo1 - z1)), C3 * D * (stressZ + gb * -(zo1 - z1))) 'For 2 vertical bolts
        End If

        Return PuValue

    End Function


    ''' <summary>
    ''' Unlike Pu, this adds no zgeor shift, applies no angle factor and always uses the static
    ''' multiplier, returning 0.549*Plim/(K*H).
    ''' </summary>
    Public Overrides Function y50(ByRef zz, D)
        Dim zo1, z1, Plim As Single

        zo1 = zz - Me.zo
        z1 = zi - Me.zo

        ' Zero depth is nudged to -0.001 so the final division by -zo1 stays finite.
        If zo1 = 0 Then zo1 -= 0.001

        Plim = Math.Max(0.9, 3 - 0.8 * -zo1 / D) * Math.Min((C1 * -zo1 + C2 * D) * (stressZ + gb * -(zo1 - z1)), C3 * D * (stressZ + gb * -(zo1 - z1)))

        Return 0.549 * Plim / K / -zo1
    End Function
    Public Overrides Sub MaterialRecorder(materialId, ByRef zz, D, L, a, Optional Pmult = 1, Optional Umult = 1)
        Dim zo1, z1, beta, dKaK0, Dilation, Kp As Single
        zo1 = zz - Me.zo
        z1 = zi - Me.zo
        beta = a
        dKaK0 = 1

        zo1 += Me.zgeor
        z1 += Me.zgeor

        If beta <> 0 Then
            Dilation = 0              'Dilation angle
            beta = (beta + 90) * 2 * Math.PI / 360
            Kp = angle * 2 * Math.PI / 360

            Dim topOnlyRatio As Single = ((Math.Sin(beta - Kp)) ^ 2 / ((Math.Sin(beta)) ^ 2 * Math.Sin(beta + Dilation)) * 1 / (1 - Math.Sqrt(Math.Sin(Kp + Dilation) * Math.Sin(Kp) / (Math.Sin(beta + Dilation) * Math.Sin(beta)))) ^ 2)

            beta = 1.5707963267948966
            Dim totalBERatio As Single = ((Math.Sin(beta - Kp)) ^ 2 / ((Math.Sin(beta)) ^ 2 * Math.Sin(beta + Dilation)) * 1 / (1 - Math.Sqrt(Math.Sin(Kp + Dilation) * Math.Sin(Kp) / (Math.Sin(beta + Dilation) * Math.Sin(beta)))) ^ 2)
            dKaK0 = topOnlyRatio / totalBERatio * (1 - (-0.05 * Dr + 2.75) * Math.Sin(a * 2 * Math.PI / 360))
            dKaK0 = Math.Max(0.5, dKaK0)
            dKaK0 = Math.Min(1.8, dKaK0)
        End If

        If zo1 = 0 Then zo1 -= 0.001

        If iscyclic = True Then
            Dim Ptemp As Single = dKaK0 * 0.9 * Math.Min((C1 * -zo1 + C2 * D) * (stressZ + gb * -(zo1 - z1)), C3 * D * (stressZ + gb * -(zo1 - z1)))
            ' A NaN capacity becomes a tiny positive value here, whereas the FEM variant uses 0.
            If Single.IsNaN(Ptemp) Then Ptemp = 0.0000001
            ' Dividing by dKaK0*K cancels the angle factor carried in Ptemp, leaving 0.549 times
            ' the unscaled capacity over K times depth.
            Dim Utemp As Double = 0.549 * Ptemp / (dKaK0 * K) / (-zo1)
            ' PrintLine writes to file number 1, which the caller must already have opened;
            ' capacity is scaled by L and Pmult, displacement by Umult.
            PrintLine(1, "uniaxialMaterial PySimple1 " & materialId & " 2 " & L * Pmult * Ptemp & " " & Umult * Utemp & " 1") 'For 2 vertical bolts
        Else
            Dim Ptemp As Single = dKaK0 * Math.Max(0.9, 3 - 0.8 * -zo1 / D) * Math.Min((C1 * -zo1 + C2 * D) * (stressZ + gb * -(zo1 - z1)), C3 * D * (stressZ + gb * -(zo1 - z1)))
            If Single.IsNaN(Ptemp) Then Ptemp = 0.0000001
            Dim Utemp As Double = 0.549 * Ptemp / (dKaK0 * K) / (-zo1)
            PrintLine(1, "uniaxialMaterial PySimple1 " & materialId & " 2 " & L * Pmult * Ptemp & " " & Umult * Utemp & " 1") 'For 2 vertical bolts
        End If

    End Sub
    ''' <summary>
    ''' Computes the same capacity and displacement as MaterialRecorder but returns them through
    ''' Pfem and Ufem instead of writing a line; both branches differ only in the cyclic or static
    ''' multiplier.
    ''' </summary>
    Public Overrides Sub MaterialRecorderDeepFEM(ByRef Pfem() As Object, ByRef Ufem() As Object, materialId As Object, ByRef zz As Object, D As Object, L As Object, a As Object, Optional Pmult As Object = 1, Optional Umult As Object = 1)
        Dim zo1, z1, beta, dKaK0, Dilation, Kp As Single
        zo1 = zz - Me.zo
        z1 = zi - Me.zo
        beta = a
        dKaK0 = 1

        zo1 += Me.zgeor
        z1 += Me.zgeor

        If beta <> 0 Then
            Dilation = 0              'Dilation angle
            beta = (beta + 90) * 2 * Math.PI / 360
            Kp = angle * 2 * Math.PI / 360

            Dim topOnlyRatio As Single = ((Math.Sin(beta - Kp)) ^ 2 / ((Math.Sin(beta)) ^ 2 * Math.Sin(beta + Dilation)) * 1 / (1 - Math.Sqrt(Math.Sin(Kp + Dilation) * Math.Sin(Kp) / (Math.Sin(beta + Dilation) * Math.Sin(beta)))) ^ 2)

            beta = 1.5707963267948966
            Dim totalBERatio As Single = ((Math.Sin(beta - Kp)) ^ 2 / ((Math.Sin(beta)) ^ 2 * Math.Sin(beta + Dilation)) * 1 / (1 - Math.Sqrt(Math.Sin(Kp + Dilation) * Math.Sin(Kp) / (Math.Sin(beta + Dilation) * Math.Sin(beta)))) ^ 2)
            dKaK0 = topOnlyRatio / totalBERatio * (1 - (-0.05 * Dr + 2.75) * Math.Sin(a * 2 * Math.PI / 360))
            dKaK0 = Math.Max(0.5, dKaK0)
            dKaK0 = Math.Min(1.8, dKaK0)
        End If

        If zo1 = 0 Then zo1 -= 0.001

        If iscyclic = True Then

            Dim Ptemp As Single = dKaK0 * 0.9 * Math.Min((C1 * -zo1 + C2 * D) * (stressZ + gb * -(zo1 - z1)), C3 * D * (stressZ + gb * -(zo1 - z1)))
            If Single.IsNaN(Ptemp) Then Ptemp = 0
            Dim Utemp As Double = 0.549 * Ptemp / (dKaK0 * K) / (-zo1)
            Dim Udef = Umult * Utemp
            Dim Pdef = L * Pmult * Ptemp

            ' Ufem holds 21 displacements as multiples of Udef from -20 to 20, symmetric about the
            ' middle element; Pfem pairs with it by index, so plus or minus Udef maps to plus or
            ' minus 0.499*Pdef and the curve saturates at Pdef.
            Ufem = {-20 * Udef, -6 * Udef, -5 * Udef, -4 * Udef, -3 * Udef, -2.5 * Udef, -2 * Udef, -1.5 * Udef, -Udef, -Udef / 2, 0, Udef / 2, Udef, 1.5 * Udef, 2 * Udef, 2.5 * Udef, 3 * Udef, 4 * Udef, 5 * Udef, 6 * Udef, 20 * Udef}
            Pfem = {-1 * Pdef, -0.997 * Pdef, -0.991 * Pdef, -0.975 * Pdef, -0.928 * Pdef, -0.879 * Pdef, -0.799 * Pdef, -0.676 * Pdef, -0.499 * Pdef, -0.2678 * Pdef, 0, 0.2678 * Pdef, 0.499 * Pdef, 0.676 * Pdef, 0.799 * Pdef, 0.879 * Pdef, 0.928 * Pdef, 0.975 * Pdef, 0.991 * Pdef, 0.997 * Pdef, 1 * Pdef}
        Else
            Dim Ptemp As Single = dKaK0 * Math.Max(0.9, 3 - 0.8 * -zo1 / D) * Math.Min((C1 * -zo1 + C2 * D) * (stressZ + gb * -(zo1 - z1)), C3 * D * (stressZ + gb * -(zo1 - z1)))
            If Single.IsNaN(Ptemp) Then Ptemp = 0
            Dim Utemp As Double = 0.549 * Ptemp / (dKaK0 * K) / (-zo1)
            Dim Udef = Umult * Utemp
            Dim Pdef = L * Pmult * Ptemp

            Ufem = {-20 * Udef, -6 * Udef, -5 * Udef, -4 * Udef, -3 * Udef, -2.5 * Udef, -2 * Udef, -1.5 * Udef, -Udef, -Udef / 2, 0, Udef / 2, Udef, 1.5 * Udef, 2 * Udef, 2.5 * Udef, 3 * Udef, 4 * Udef, 5 * Udef, 6 * Udef, 20 * Udef}
            Pfem = {-1 * Pdef, -0.997 * Pdef, -0.991 * Pdef, -0.975 * Pdef, -0.928 * Pdef, -0.879 * Pdef, -0.799 * Pdef, -0.676 * Pdef, -0.499 * Pdef, -0.2678 * Pdef, 0, 0.2678 * Pdef, 0.499 * Pdef, 0.676 * Pdef, 0.799 * Pdef, 0.879 * Pdef, 0.928 * Pdef, 0.975 * Pdef, 0.991 * Pdef, 0.997 * Pdef, 1 * Pdef}
        End If
    End Sub
End Class
