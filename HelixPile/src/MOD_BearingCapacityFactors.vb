''' <summary>
''' Computes the ultimate bearing capacity of a footing as the sum of three terms: one for cohesion,
''' one for overburden and one for unit weight. It works from friction angle, cohesion, unit weight,
''' overburden, plan size and depth. qU chooses one family of bearing, shape and depth factors by
''' the EQUATION code, multiplies each term by its three factors and adds the results. The Meyerhoff
''' and Hansen Nq and Nc, and the Hansen Ng, all route through Vesic_Nq and Vesic_Nc, so those two
''' set the base curves for every method. Nc_Footing_SKempton is a separate cohesive Nc capped at 9
''' that qU does not call, and every method is shared and holds no state.
''' </summary>
Module MOD_BearingCapacityFactors

    Public Class BearingCapacityFactors

        Sub New()

        End Sub

        ''' <summary>
        ''' Only the Vesic shape factors read these shape codes; the Meyerhoff and Hansen paths
        ''' ignore SHAPE.
        ''' </summary>
        Public Const Shape_Rect As Integer = 0
        Public Const Shape_CIRC As Integer = 1
        Public Const Shape_TRIANGLE As Integer = 2
        Public Const Shape_HEX As Integer = 3
        Public Const Shape_OCT As Integer = 4
        Public Const Shape_USER As Integer = 5
        ''' <summary>
        ''' qU's Select Case tests these codes. Any other value, such as 2, matches no case, so
        ''' every factor stays 1.0 and qU returns c + q + 0.5*g*B1.
        ''' </summary>
        Public Const EQUATION_MEYERHOFF As Integer = 3
        Public Const EQUATION_HANSEN As Integer = 1
        Public Const EQUATION_VESIC As Integer = 0

        ''' <summary>
        ''' On the Vesic path at zero friction, Nq is 1, Nc is 9 and Ng is 0, so the result reduces
        ''' to 9*c*Sc*Dc + q*Sq*Dq.
        ''' </summary>
        Public Shared Function qU(ByRef EQUATION As Integer, ByRef SHAPE As Integer,
                             ByRef PHIrad As Double, ByRef c As Double,
                             ByRef g As Double, ByRef q As Double,
                             ByRef B2 As Double, ByRef L2 As Double,
                             ByRef D As Double) As Double

            ' Orders the plan dimensions so that B1 is always the narrower side, whatever order
            ' the caller passes. The unit-weight term and the Vesic depth factors use this width.
            Dim B1 = Math.Min(B2, L2)
            Dim L1 = Math.Max(B2, L2)
            Dim Nc = 1.0 'dimensionless
            Dim Nq = 1.0 'dimensionless
            Dim Ng = 1.0 'dimensionless

            Dim Sc = 1.0 'factor for shape 
            Dim Sq = 1.0 'factor for shape 
            Dim Sg = 1.0 'factor for shape 

            Dim Dc = 1.0 'Depth factor
            Dim Dq = 1.0 'Depth factor
            Dim Dg = 1.0 'Depth factor


            ' The Meyerhoff shape and depth factors branch on degrees, while the N factors take
            ' radians.
            Dim PHIdeg As Double = PHIrad * 180 / Math.PI
            Dim Kp = 1.0 'Passive earth pressure coeff

            Select Case EQUATION
                Case EQUATION_MEYERHOFF

                    Nq = BearingCapacityFactors.Meyerhoff_Nq(PHIrad)
                    Nc = BearingCapacityFactors.Meyerhoff_Nc(PHIrad)
                    Ng = BearingCapacityFactors.Meyerhoff_Ng(PHIrad, Nq)
                    ' Kp comes from MODsoils and feeds every Meyerhoff shape and depth factor
                    ' below.
                    Kp = MODsoils.Rankine_Kp(PHIrad, True)

                    Sc = BearingCapacityFactors.Meyerhoff_Sc(Kp, B1, L1)
                    Sq = BearingCapacityFactors.Meyerhoff_Sq(PHIdeg, Kp, B1, L1)
                    Sg = BearingCapacityFactors.Meyerhoff_Sg(PHIdeg, Kp, B1, L1)

                    Dc = BearingCapacityFactors.Meyerhoff_Dc(Kp, B1, L1, D)
                    Dq = BearingCapacityFactors.Meyerhoff_dq(PHIdeg, Kp, B1, L1, D)
                    Dg = BearingCapacityFactors.Meyerhoff_Dg(PHIdeg, Kp, B1, L1, D)
                Case EQUATION_HANSEN

                    Nq = BearingCapacityFactors.Hansen_Nq(PHIrad)
                    Nc = BearingCapacityFactors.Hansen_Nc(PHIrad)
                    Ng = BearingCapacityFactors.Hansen_Ng(PHIrad)
                    ' Hansen reuses the Meyerhoff shape and depth factors, so only Ng differs
                    ' between these two paths.
                    Kp = MODsoils.Rankine_Kp(PHIrad, True)

                    Sc = BearingCapacityFactors.Meyerhoff_Sc(Kp, B1, L1)
                    Sq = BearingCapacityFactors.Meyerhoff_Sq(PHIdeg, Kp, B1, L1)
                    Sg = BearingCapacityFactors.Meyerhoff_Sg(PHIdeg, Kp, B1, L1)

                    Dc = BearingCapacityFactors.Meyerhoff_Dc(Kp, B1, L1, D)
                    Dq = BearingCapacityFactors.Meyerhoff_dq(PHIdeg, Kp, B1, L1, D)
                    Dg = BearingCapacityFactors.Meyerhoff_Dg(PHIdeg, Kp, B1, L1, D)

                Case EQUATION_VESIC

                    Nq = BearingCapacityFactors.Vesic_Nq(PHIrad)
                    Nc = BearingCapacityFactors.Vesic_Nc(PHIrad)
                    Ng = BearingCapacityFactors.Vesic_Ng(PHIrad)

                    ' The Vesic shape factors take Nq and Nc as inputs, so the N factors must be
                    ' computed first.
                    Sc = BearingCapacityFactors.Vesic_Sc(SHAPE, B1, L1, Nq, Nc, PHIrad)
                    Sq = BearingCapacityFactors.Vesic_Sq(SHAPE, B1, L1, Nq, Nc, PHIrad)
                    Sg = BearingCapacityFactors.Vesic_Sg(SHAPE, B1, L1, Nq, Nc, PHIrad)

                    ' Both depth factors divide by B1, so a zero width gives an infinite factor.
                    Dc = BearingCapacityFactors.Vesic_Dc(D, B1)
                    Dq = BearingCapacityFactors.Vesic_Dq(D, B1, PHIrad)
                    Dg = BearingCapacityFactors.Vesic_Dg()

            End Select


            'qU
            Return c * Nc * Sc * Dc + q * Nq * Sq * Dq + 0.5 * g * B1 * Ng * Sg * Dg

        End Function
        ''' <summary>
        ''' The Meyerhoff and Hansen Nq and Nc delegate to the Vesic forms, so changing Vesic_Nq or
        ''' Vesic_Nc changes all three methods.
        ''' </summary>
        Public Shared Function Meyerhoff_Nq(ByRef PHIrad As Double) As Double
            'Meyerhoff 1965 NCEER 1988
            'Canadian Geotechnical Journal Volume 2, Number 4, 1965 
            Return Vesic_Nq(PHIrad)
        End Function
        Public Shared Function Meyerhoff_Nc(ByRef PHIrad As Double) As Double
            Return Vesic_Nc(PHIrad)
        End Function
        ''' <summary>
        ''' Takes Nq from the caller instead of computing it, so qU must compute Nq before Ng.
        ''' </summary>
        Public Shared Function Meyerhoff_Ng(ByRef PHIrad As Double, ByRef Nq As Double) As Double
            ' At 30 degrees, Nq is about 18.40 and tan(42 degrees) is about 0.9004, so Ng is about
            ' 15.67. At zero friction Nq is 1, so Ng is 0.
            Return (Nq - 1) * Math.Tan(1.4 * PHIrad)
        End Function

        ''' <summary>
        ''' Cohesive Nc with depth and aspect corrections, capped at 9. For a 1 by 1 footing at
        ''' depth 1 that is not rectangular, Nc = 6*1.2*1.2 = 8.64; at depth 2 it would be 10.08 and
        ''' is cut to 9.
        ''' </summary>
        Public Shared Function Nc_Footing_SKempton(ByVal IsRect As Boolean, ByRef Df1 As Double, ByRef B1 As Double, ByRef L1 As Double) As Double

            Dim Nc As Double
            Dim B2 = Math.Min(B1, L1)
            Dim L2 = Math.Max(B1, L1)
            Dim D As Double = Df1
            ' A negative depth is treated as a surface footing.
            D = Math.Max(D, 0)

            'depth factor only for squares!
            If (D / B2 < 2.5) Then
                If IsRect Then
                    'RECT FOOTING
                    Nc = 5 * (1 + 0.2 * D / B2) * (1 + 0.2 * B2 / L2)
                Else
                    Nc = 6 * (1 + 0.2 * D / B2) * (1 + 0.2 * B2 / L2)
                End If
                Nc = Math.Min(Nc, 9)
            Else
                ' From 2.5 widths of depth onward, depth stops raising the factor. A rectangle
                ' gets 7.5*(1+0.2*B/L), so B/L 0.5 gives 8.25, and other footings get 9 directly.
                If (IsRect) Then
                    Nc = 7.5 * (1 + 0.2 * B2 / L2)
                    Nc = Math.Min(Nc, 9)
                Else
                    Nc = 9
                End If
            End If

            Return Nc

        End Function

        ''' <summary>
        ''' The order of B1 and L1 does not matter, because min and max are taken again here. With
        ''' Kp 3 on a square, Sc = 1.6.
        ''' </summary>
        Public Shared Function Meyerhoff_Sc(ByRef Kp As Double, ByRef B1 As Double, ByRef L1 As Double) As Double
            Dim B2 = Math.Min(L1, B1)
            Dim L2 = Math.Max(L1, B1)
            Return 1 + 0.2 * Kp * B2 / L2
        End Function
        ''' <summary>
        ''' Below 10 degrees the factor is 1. Otherwise, Kp 3 on a square gives Sq = 1.3.
        ''' Meyerhoff_Sg returns this same value.
        ''' </summary>
        Public Shared Function Meyerhoff_Sq(ByRef PHIdeg As Double, ByRef kP As Double, ByRef B1 As Double, ByRef L1 As Double) As Double
            If (PHIdeg < 10) Then
                Return 1
            Else
                Dim B2 = Math.Min(L1, B1)
                Dim L2 = Math.Max(L1, B1)
                Return 1 + 0.1 * kP * B2 / L2
            End If
        End Function
        Public Shared Function Meyerhoff_Sg(ByRef PHIdeg As Double, ByRef kP As Double, ByRef B1 As Double, ByRef L1 As Double) As Double
            Return Meyerhoff_Sq(PHIdeg, kP, B1, L1)
        End Function


        ''' <summary>
        ''' With Kp 3 and D equal to the narrower width, Dc = 1 + 0.2*1.732, about 1.346. Unlike Dg
        ''' and dq, this factor has no friction-angle cutoff.
        ''' </summary>
        Public Shared Function Meyerhoff_Dc(ByRef Kp As Double, ByRef B1 As Double, ByRef L1 As Double, ByRef D As Double) As Double
            Dim B2 = Math.Min(L1, B1)
            Dim L2 = Math.Max(L1, B1)
            Return 1 + 0.2 * Math.Sqrt(Kp) * D / B2
        End Function
        ''' <summary>
        ''' The increment is half that of Dc, and the factor is 1 below 10 degrees. Kp 3 with D/B of
        ''' 1 gives about 1.173. Meyerhoff_dq returns this same value.
        ''' </summary>
        Public Shared Function Meyerhoff_Dg(ByRef PHIdeg As Double, ByRef kP As Double, ByRef B1 As Double, ByRef L1 As Double, ByRef D As Double) As Double
            If (PHIdeg < 10) Then
                Return 1
            Else
                Dim B2 = Math.Min(L1, B1)
                Dim L2 = Math.Max(L1, B1)
                Return 1 + 0.1 * Math.Sqrt(kP) * D / B2
            End If
        End Function
        Public Shared Function Meyerhoff_dq(ByRef PHIdeg As Double, ByRef kP As Double, ByRef B1 As Double, ByRef L1 As Double, ByRef D As Double) As Double
            Return Meyerhoff_Dg(PHIdeg, kP, B1, L1, D)
        End Function


        Public Shared Function Hansen_Nq(ByRef PHIrad As Double) As Double
            Return Vesic_Nq(PHIrad)
        End Function
        Public Shared Function Hansen_Nc(ByRef PHIrad As Double) As Double
            Return Vesic_Nc(PHIrad)
        End Function
        ''' <summary>
        ''' At 30 degrees Nq is about 18.40, so Ng = 1.8*17.40*0.5774, about 18.08.
        ''' </summary>
        Public Shared Function Hansen_Ng(ByRef PHIrad As Double) As Double
            Dim Nq = Hansen_Nq(PHIrad)
            Return 1.8 * (Nq - 1) * Math.Tan(PHIrad)
        End Function


        ''' <summary>
        ''' At 30 degrees, e^(pi*0.5774) is about 6.133 and tan(60 degrees) squared is 3, so Nq is
        ''' about 18.40. At zero friction Nq is exactly 1.
        ''' </summary>
        Public Shared Function Vesic_Nq(ByRef PHIrad As Double) As Double
            'BEST THUS FAR 5/5/2011
            'Equation 1 Vesic
            'Bearing Capacity of Deep Foundations in Sand
            'BEST 5/5/2011
            Return (Math.E ^ (Math.PI * Math.Tan(PHIrad))) * Math.Tan(Math.PI / 4 + PHIrad / 2) ^ 2

        End Function
        ''' <summary>
        ''' The guard avoids dividing by tan(0); at zero friction Nc is fixed at 9. At 30 degrees Nc
        ''' = (18.40-1)/0.5774, about 30.14.
        ''' </summary>
        Public Shared Function Vesic_Nc(ByRef PHIrad As Double) As Double
            If (PHIrad <> 0) Then
                Return (Vesic_Nq(PHIrad) - 1) / Math.Tan(PHIrad)
            Else
                Return 9
            End If
        End Function
        ''' <summary>
        ''' Uses Nq + 1, so at 30 degrees Ng = 2*19.40*0.5774, about 22.40, which is above the
        ''' Hansen and Meyerhoff values. At zero friction Ng is 0.
        ''' </summary>
        Public Shared Function Vesic_Ng(ByRef PHIrad As Double) As Double
            Dim Nq = Vesic_Nq(PHIrad)
            Return 2 * (Nq + 1) * Math.Tan(PHIrad)
        End Function

        ''' <summary>
        ''' Only rectangle and circle change the factor; triangle, hex, octagon and user shapes keep
        ''' 1. At zero friction, where Nq is 1 and Nc is 9, a circle gives about 1.111.
        ''' </summary>
        Public Shared Function Vesic_Sc(ByRef SHAPE As Integer, ByRef B1 As Double, ByRef L1 As Double, ByRef Nq As Double, ByRef Nc As Double, ByRef PHIrad As Double) As Double
            Dim Sc = 1.0
            Dim B2 = Math.Min(B1, L1)
            Dim L2 = Math.Max(B1, L1)

            Select Case SHAPE
                Case Shape_Rect
                    Sc = 1 + (B2 / L2) * (Nq / Nc)
                Case Shape_CIRC
                    Sc = 1 + (Nq / Nc)
            End Select
            Return Sc
        End Function
        ''' <summary>
        ''' Covers the same shapes as Vesic_Sc. A circle at 30 degrees gives 1.577, and a rectangle
        ''' scales the tan term by its width-to-length ratio.
        ''' </summary>
        Public Shared Function Vesic_Sq(ByRef SHAPE As Integer, ByRef B1 As Double, ByRef L1 As Double, ByRef Nq As Double, ByRef Nc As Double, ByRef PHIrad As Double) As Double
            Dim Sq = 1.0
            Dim B2 = Math.Min(B1, L1)
            Dim L2 = Math.Max(B1, L1)

            Select Case SHAPE
                Case Shape_Rect
                    Sq = 1 + (B2 / L2) * (Math.Tan(PHIrad))
                Case Shape_CIRC
                    Sq = 1 + (Math.Tan(PHIrad))
            End Select
            Return Sq
        End Function
        ''' <summary>
        ''' Unlike Sc and Sq, triangle, hex and octagon share the circular value 0.6, and only the
        ''' user shape keeps 1. A square rectangle also gives 0.6, and a long strip approaches 1.
        ''' </summary>
        Public Shared Function Vesic_Sg(ByRef SHAPE As Integer, ByRef B1 As Double, ByRef L1 As Double, ByRef Nq As Double, ByRef Nc As Double, ByRef PHIrad As Double) As Double
            Dim Sg = 1.0
            Dim B2 = Math.Min(B1, L1)
            Dim L2 = Math.Max(B1, L1)

            Select Case SHAPE
                Case Shape_Rect
                    Sg = 1 - 0.4 * (B2 / L2)
                Case Shape_CIRC, Shape_HEX, Shape_OCT, Shape_TRIANGLE
                    Sg = 0.6
            End Select

            Return Sg

        End Function

        ''' <summary>
        ''' Grows linearly with depth over width, so D/B of 1 gives 1.4.
        ''' </summary>
        Public Shared Function Vesic_Dc(ByRef D As Double, ByRef B As Double) As Double
            'Depth correction factor, FoEn figure 4.5A 
            Return 1 + 0.4 * D / B
        End Function
        ''' <summary>
        ''' At 30 degrees the multiplier on D/B is 2*0.5774*0.25, about 0.289. At zero friction the
        ''' factor is 1 at any depth.
        ''' </summary>
        Public Shared Function Vesic_Dq(ByRef D As Double, ByRef B As Double, ByRef PHIrad As Double) As Double
            'Meyerhof 1963
            Return 1 + 2 * Math.Tan(PHIrad) * ((1 - Math.Sin(PHIrad)) ^ 2) * (D / B)
        End Function
        ''' <summary>
        ''' The unit-weight term gets no depth correction on the Vesic path.
        ''' </summary>
        Public Shared Function Vesic_Dg() As Double
            Return 1
        End Function

    End Class

End Module
