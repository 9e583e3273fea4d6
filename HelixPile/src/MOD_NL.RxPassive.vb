' Computes a resisting force summed along a straight trial line that runs from a start point (X0,
' Y) to the ground surface at X1, split into at least five equal segments. At each point it
' samples soil strength, a vertical stress from MOD_SVE.SVE and water pressures, both on the line
' and on the surface above it. Each segment then gets lengths, inclinations, trapezoidal water and
' stress resultants and averaged strength. A per-segment force balance gives a normal force and a
' shear resistance, and their resolved component plus a water-force difference is summed into a
' result that is never negative. With UseClayRXB the balance runs three times, with the soil's
' own, FRcv-based and FRpeak-based angles, and the last two totals come back through RX_cv and
' RX_pk.
Partial Module MOD_NL

    Public Function Rx_Pass_NEW(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef GWT As GroundWaterStageData, ByRef R_Side As Integer, Y As Double, X0 As Double, X1 As Double, ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyB As Boring, ByVal Pwater As Double, ByVal DX As Double, ByVal MyD As Double, ByRef MyDIR As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseClayRXB As Boolean, ByRef RX_cv As Double, ByRef RX_pk As Double, ByRef MyDIRcv As Integer, ByRef MyDIRpk As Integer, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep) As Double

        Dim TEMPcount As Integer = 1
        Dim i As Integer
        Dim Beta, Rx, Ry As Double
        Dim Ea_cv, Sum_Ea, Sum_T0, Sum_T1, Sum_H, Rx_M_R_Sum, Rxcv_e, Rxpk As Double
        Dim MySoil As Soil
        ' N is recomputed in the Else branch before any array is sized from it.
        Dim N As Integer = 2

        ' A zero step skips the whole calculation: the function returns 0 with MyDIR = 2, and
        ' RX_cv and RX_pk keep the caller's values. DX is ByVal, so the 0.1 only changes the local
        ' copy.
        If DX = 0 Then
            DX = 0.1
            Rx = 0
            MyDIR = 2
        Else
            Dim EQ_sfx As Double = 1
            Dim EQ_dfx As Double = 0

            ' With EQ_ay = 0.2, EQ_sfx = 1/1.2 ≈ 0.833 scales every H___ down. EQ_dfx is positive
            ' only when EQ_ax * R_Side > 0, so a positive EQ_ax on R_Side = -1 adds no seismic
            ' terms.
            If MyST.EQ_Use Then
                EQ_sfx = 1 / (1 + MyST.EQ_ay)
                EQ_dfx = Math.Max(MyST.EQ_ax * R_Side, 0)
            End If

            ' This is the designated number of segments:
            N = CInt(Math.Round(Math.Abs(X1 - X0) / DX, 0))

            ' Math.Round rounds halves to even, so 2.5 becomes 2. A span of 3 with DX 0.5 gives N
            ' = 6, while a span of 1 gives 2, which is raised to 5.
            N = Math.Max(N, 5)

            ' DX keeps the sign of X1 - X0, so when X1 < X0 the points step leftward and every
            ' segment width temp1 is negative.
            DX = (X1 - X0) / N ' This labels actual segment legnth

            ' Point arrays run 0..N and segment arrays 0..N-1. Segment k lies between points k and
            ' k+1.
            Dim Y_p(N), Y_s(N), X(N), Cohesion(N), Cohesion_cv(N), tanF(N), tanF_cv(N), tanF_pk(N), ClayFlag(N), ef_VE_TOC(N), ef_VE_BOT(N), VE(N), X_al(N), W_al(N), Y_al(N), Alpha_a(N) As Double

            Dim L(N - 1), L_(N - 1), Alpha_Al(N - 1), Alpha_R(N - 1) As Double
            Dim temp1, cLim As Double
            Dim Ea_cv_x2(N - 1), Rx_cv_x1(N - 1), Rx_pk_x1(N - 1), Rx_sa_x1(N - 1), DWMR(N - 1), R_a(N - 1), ConvEF(N - 1), ConvEF_R(N - 1), T1(N - 1), T0(N - 1), H___(N - 1), H__(N - 1), T1_X(N - 1), Cohesion_a(N - 1), tanF_a(N - 1), Cohesion_cv_a(N - 1), tanF_cv_a(N - 1), tanF_pk_a(N - 1) As Double
            Dim TOC_inc(N) As Double

            Dim cssp As Double
            Dim ww_ As Double = 1000
            Dim MyINC As Integer
            Dim Mc, Rxx As Double

            ' Both cases give the same factor. A MyU of 0 or below leaves ww_ at 1000.
            Select Case MyU
                Case 1
                    ww_ = 1 / P3.GeneralInfo.ConvC ' kN/Cm3 to kN/m3
                Case Is >= 2
                    ww_ = 1 / P3.GeneralInfo.ConvC ' kN/Cm3 to kN/m3
            End Select

            ' The end point lies on the surface at X1. Soil is sampled 0.1 below it so that a
            ' layer under the surface is found rather than the boundary itself.
            Y_p(N) = Y_Surface(MyN, X1, MyST, MyWi, P3, False)
            X(N) = X1

            MySoil = SoilAt_XYZ(MyN, X(N), Y_p(N) - 0.1, MyST, MyB, MyWi, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, 0)
            Cohesion(N) = MySoil.c / ww_
            tanF(N) = MySoil.FR * Math.PI / 180

            TOC_inc(N) = Water_EL(MyN, GWT, X(N), MyW.RES.x, DS.Staging(0).S(MyN))

            VE(N) = MOD_SVE.SVE( _
                P3.Slabs, MyN, X(N), Y_p(N), Y_p(N), 0, _
                MyST, MyB, MyWi, False, MyU, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)

            ' cssp is the last right-surface X when moving right, or the first left-surface X when
            ' moving left. Water queries use Math.Min/Math.Max so they never pass that point.
            If (X1 >= X0) Then
                cssp = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X

                ef_VE_TOC(N) = Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Min(X(N), cssp), Y_p(N), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            Else
                cssp = MyST.SurfaceL(0).X

                ef_VE_TOC(N) = Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Max(X(N), cssp), Y_p(N), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            End If

            Y_s(N) = Y_Surface(MyN, X(N), MyST, MyWi, P3, False)

            If (X1 >= X0) Then
                ef_VE_BOT(N) = Math.Max(0, _
                    Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, _
                        Math.Min(X(N), cssp), Y_s(N), 0, _
                        MyU, DS.ProjectInfo, DS, MyW, P3))
            Else
                ef_VE_BOT(N) = Math.Max(0, _
                    Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, _
                        Math.Max(X(N), cssp), Y_s(N), 0, _
                        MyU, DS.ProjectInfo, DS, MyW, P3))
            End If

            ' The start point is the caller's (X0, Y). Unlike the end point, it is not snapped to
            ' the surface.
            Y_p(0) = Y
            X(0) = X0

            MySoil = SoilAt_XYZ(MyN, X(0), Y_p(0), MyST, MyB, MyWi, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, 0)
            Cohesion(0) = MySoil.c / ww_
            tanF(0) = MySoil.FR * Math.PI / 180

            ' Edit next for friction angle
            If MySoil.SoilType = 1 Then
                Cohesion_cv(0) = 0
                tanF_cv(0) = MySoil.FRcv * Math.PI / 180
                tanF_pk(0) = MySoil.FRpeak * Math.PI / 180
            Else
                Cohesion_cv(0) = 0
                tanF_cv(0) = tanF(0)
                tanF_pk(0) = tanF(0)
            End If
            ClayFlag(N) = 0
            If (MySoil.SoilType = 1) Then ClayFlag(N) = -1

            TOC_inc(0) = Water_EL(MyN, GWT, X(0), MyW.RES.x, DS.Staging(0).S(MyN))

            VE(0) = MOD_SVE.SVE( _
                P3.Slabs, MyN, X(0), Y_p(0), TOC_inc(0), 0, _
                MyST, MyB, MyWi, False, MyU, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)

            ef_VE_TOC(0) = Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, X(0), Y_p(0), 0, MyU, DS.ProjectInfo, DS, MyW, P3)

            ' Beta is the slope of the straight trial line. With start (0, -4), end (4, 0) and N =
            ' 5, Beta = 1, X(1) = 0.8 and Y_p(1) = -3.2.
            Beta = (Y_p(N) - Y_p(0)) / (X(N) - X(0))

            Y_s(0) = Y_Surface(MyN, X(0), MyST, MyWi, P3, False)

            ef_VE_BOT(0) = Math.Max(0, _
                Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, _
                    X(0), Y_s(0), 0, _
                    MyU, DS.ProjectInfo, DS, MyW, P3))

            ' Water_LineF is evaluated between the line point and the surface point at the same X.
            ' These values feed cLim as differences between the two ends of each segment.
            ConvEF(0) = Water_LineF(MyN, GWT, MyWi, MyST, X(0), Y_p(0), X(0), Y_s(0), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)

            ' Calculate Lengths and Angles
            For i = 1 To N - 1
                MyINC = i - 1

                X(i) = X(0) + DX * i

                Y_p(i) = Y_p(0) + (X(i) - X(0)) * Beta

                TOC_inc(i) = Water_EL(MyN, GWT, X(i), MyW.RES.x, DS.Staging(0).S(MyN))

                MySoil = SoilAt_XYZ(MyN, X(i), Y_p(i), MyST, MyB, MyWi, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                Cohesion(i) = MySoil.c / ww_
                tanF(i) = MySoil.FR * Math.PI / 180
                If MySoil.SoilType = 1 Then
                    Cohesion_cv(i) = 0
                    tanF_cv(i) = MySoil.FRcv * Math.PI / 180
                    tanF_pk(i) = MySoil.FRpeak * Math.PI / 180
                Else
                    Cohesion_cv(i) = 0
                    tanF_cv(i) = tanF(i)
                    tanF_pk(i) = tanF(i)
                End If
                ClayFlag(i) = 0
                If (MySoil.SoilType = 1) Then ClayFlag(i) = -1

                VE(i) = MOD_SVE.SVE( _
                    P3.Slabs, MyN, X(i), Y_p(i), TOC_inc(i), 0, _
                    MyST, MyB, MyWi, False, MyU, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)

                If (X1 >= X0) Then
                    ef_VE_TOC(i) = Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Min(X(i), cssp), Y_p(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
                Else
                    ef_VE_TOC(i) = Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Max(X(i), cssp), Y_p(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
                End If

                Y_s(i) = Y_Surface(MyN, X(i), MyST, MyWi, P3, False)

                If (X1 >= X0) Then
                    ' Negative pore pressures at the surface are clipped to zero so they cannot
                    ' reduce T1.
                    ef_VE_BOT(i) = Math.Max(0, MODwater.Water_U(MyN, GWT, Math.Min(X(i), cssp), Y_s(i), MyW.RES.x,
                                                  DS.ProjectInfo, DS))
                Else
                    ef_VE_BOT(i) = Math.Max(0, MODwater.Water_U(MyN, GWT, Math.Max(X(i), cssp), Y_s(i), MyW.RES.x,
                                                  DS.ProjectInfo, DS))
                End If

                ' L is the segment length along the trial line and L_ is the length along the
                ' ground surface over the same X interval.
                L(MyINC) = Math.Sqrt((X(i) - X(i - 1)) ^ 2 + (Y_p(i) - Y_p(i - 1)) ^ 2)
                L_(MyINC) = Math.Sqrt((X(i) - X(i - 1)) ^ 2 + (Y_s(i) - Y_s(i - 1)) ^ 2)

                temp1 = X(i) - X(i - 1)
                ' Inclinations come from rise over signed width. If X1 equals X0 while DX is
                ' nonzero, the width becomes zero and Double division yields infinity or NaN
                ' rather than an exception.
                Alpha_Al(MyINC) = Math.Atan((Y_p(i) - Y_p(i - 1)) / temp1)
                Alpha_R(MyINC) = Math.Atan((Y_s(i) - Y_s(i - 1)) / temp1)

                If (X1 >= X0) Then
                    ConvEF(i) = Water_LineF(MyN, GWT, MyWi, MyST, Math.Min(X(i), cssp), Y_p(i), Math.Min(X(i), cssp), Y_s(i), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
                Else
                    ConvEF(i) = Water_LineF(MyN, GWT, MyWi, MyST, Math.Max(X(i), cssp), Y_p(i), Math.Max(X(i), cssp), Y_s(i), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
                End If

                ' ConvEF_R(k) holds Water_LineF at the right end of segment k, and ConvEF(k) holds
                ' it at the left end.
                ConvEF_R(MyINC) = ConvEF(i)

                ' T1 and T0 are trapezoidal resultants: pressures 10 and 20 over L_ = 0.5 give T1
                ' = 7.5.
                T1(MyINC) = (ef_VE_BOT(i) + ef_VE_BOT(i - 1)) * L_(MyINC) / 2
                Sum_T1 = Sum_T1 + T1(i - 1)

                T0(MyINC) = (ef_VE_TOC(i) + ef_VE_TOC(i - 1)) * L(MyINC) / 2
                Sum_T0 = Sum_T0 + T0(i - 1)

                ' The ef_VE_BOT terms are multiplied by zero, so H___ is the trapezoid of VE alone
                ' over the horizontal width, reduced by EQ_sfx.
                H___(MyINC) = (VE(i) + VE(MyINC) - 0 * ef_VE_BOT(i) - 0 * ef_VE_BOT(i - 1)) * Math.Abs(X(i) - X(i - 1)) / 2
                H___(MyINC) *= EQ_sfx
                Sum_H = Sum_H + H___(i - 1)

                ' Strength values are the mean of the two end points. tanF holds angles in
                ' radians, and Math.Tan later turns them into friction coefficients.
                tanF_a(MyINC) = (tanF(i) + tanF(i - 1)) / 2
                Cohesion_a(MyINC) = (Cohesion(i) + Cohesion(i - 1)) / 2

                tanF_cv_a(MyINC) = (tanF_cv(i) + tanF_cv(MyINC)) / 2
                tanF_pk_a(MyINC) = (tanF_pk(i) + tanF_pk(MyINC)) / 2
                Cohesion_cv_a(MyINC) = (Cohesion_cv(i) + Cohesion_cv(MyINC)) / 2
            Next

            ' The last segment repeats the loop body with i = N.
            i = N
            MyINC = i - 1

            L(MyINC) = Math.Sqrt((X(i) - X(i - 1)) ^ 2 + (Y_p(i) - Y_p(i - 1)) ^ 2)
            L_(MyINC) = Math.Sqrt((X(i) - X(i - 1)) ^ 2 + (Y_s(i) - Y_s(i - 1)) ^ 2)

            If (X1 >= X0) Then
                ConvEF(MyINC) = Water_LineF(MyN, GWT, MyWi, MyST, Math.Min(X(i - 1), cssp), Y_p(i - 1), Math.Min(X(i - 1), cssp), Y_s(i - 1), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
            Else
                ConvEF(MyINC) = Water_LineF(MyN, GWT, MyWi, MyST, Math.Max(X(i - 1), cssp), Y_p(i - 1), Math.Max(X(i - 1), cssp), Y_s(i - 1), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
            End If

            ' Zero here makes cLim for the last segment use only the left-end Water_LineF value.
            ConvEF_R(MyINC) = 0

            If (X1 >= X0) Then
                ef_VE_TOC(i) = Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Min(X(i), cssp), Y_p(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            Else
                ef_VE_TOC(i) = Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Max(X(i), cssp), Y_p(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            End If

            TOC_inc(i) = Water_EL(MyN, GWT, X(i), MyWi.X, DS.Staging(0).S(MyN))

            T1(MyINC) = (ef_VE_BOT(i) + ef_VE_BOT(MyINC)) * L_(MyINC) / 2
            Sum_T1 = Sum_T1 + T1(MyINC)

            T0(MyINC) = (ef_VE_TOC(i) + ef_VE_TOC(MyINC)) * L(MyINC) / 2
            Sum_T0 = Sum_T0 + T0(MyINC)

            temp1 = X(i) - X(MyINC)

            Alpha_Al(MyINC) = Math.Atan((Y_p(i) - Y_p(MyINC)) / temp1)
            Alpha_R(MyINC) = Math.Atan((Y_s(i) - Y_s(MyINC)) / temp1)

            H___(MyINC) = (VE(i) + VE(MyINC) - 0 * ef_VE_BOT(i) - 0 * ef_VE_BOT(MyINC)) * Math.Abs(X(i) - X(MyINC)) / 2
            H___(MyINC) *= EQ_sfx
            Sum_H = Sum_H + H___(MyINC)

            tanF_a(MyINC) = (tanF(i) + tanF(MyINC)) / 2
            Cohesion_a(MyINC) = (Cohesion(i) + Cohesion(MyINC)) / 2

            tanF_cv_a(MyINC) = (tanF_cv(i) + tanF_cv(MyINC)) / 2
            tanF_pk_a(MyINC) = (tanF_pk(i) + tanF_pk(MyINC)) / 2
            Cohesion_cv_a(MyINC) = (Cohesion_cv(i) + Cohesion_cv(MyINC)) / 2

            ' On R_Side = -1 every line inclination is taken as positive before the force balance.
            If R_Side = -1 Then
                For i = 0 To N - 1
                    Alpha_Al(i) = Math.Abs(Alpha_Al(i))
                Next
            End If

            ' Each counter adds 1 for a segment with positive normal force and subtracts 1 for a
            ' clipped negative one. Three positive segments and two clipped ones give 1.
            MyDIR = 0
            MyDIRcv = 0
            MyDIRpk = 0

            If UseClayRXB = False Then

                Mc = 1
                For i = 0 To N - 1
                    ' Rxx equals cos(α+φ)/cos φ, so it turns negative once α + φ passes 90°. At α
                    ' = 60° and φ = 30°, 0.5 - 0.577*0.866 ≈ 0.
                    Rxx = Math.Cos(Alpha_Al(i)) - Math.Tan(tanF_a(i)) * Math.Sin(Alpha_Al(i))

                    If (Rxx < 0) Then
                        MyDIR = -1
                        Rx = 0
                        ' The plain branch stops at the first such segment and returns 0 with
                        ' MyDIR = -1.
                        GoTo NoMoreLoop
                    Else
                        ' Ea_cv collects the vertical driving terms of the segment: stress
                        ' resultant, surface water and line water projected by the inclination,
                        ' and the cohesion share.
                        Ea_cv = W_al(i) +
                            T1_X(i) + H___(i) - T0(i) * Math.Abs(Math.Cos(Alpha_Al(i))) +
                            T1(i) * Math.Abs(Math.Cos(Alpha_R(i))) + Mc * Cohesion_a(i) * L(i) *
                            Math.Sin(Alpha_Al(i))

                        ' Dividing by Rxx gives the normal force. The seismic term then adds H___
                        ' * EQ_dfx resolved on the line's inclination.
                        Ea_cv_x2(i) = Ea_cv / Rxx
                        Ea_cv_x2(i) += H___(i) * EQ_dfx * Math.Abs(Math.Sin(Alpha_Al(i)))
                        If Ea_cv_x2(i) > 0 Then MyDIR += 1
                        If Ea_cv_x2(i) < 0 Then
                            Ea_cv_x2(i) = 0
                            MyDIR -= 1
                        End If

                        ' Shear resistance is normal force times tan φ plus cohesion times length,
                        ' minus the horizontal seismic share.
                        Rx_cv_x1(i) = Ea_cv_x2(i) * Math.Tan(tanF_a(i)) + Cohesion_a(i) * L(i)
                        Rx_cv_x1(i) -= H___(i) * EQ_dfx * Math.Abs(Math.Cos(Alpha_Al(i)))

                        Sum_Ea += Ea_cv_x2(i)

                        ' Example: α = 0, normal 8 and tan φ 0.577 give Ry = 4.62 before cLim.
                        Ry = Ea_cv_x2(i) * Math.Sin(Alpha_Al(i)) + Rx_cv_x1(i) * Math.Cos(Alpha_Al(i))

                        ' cLim adds the Water_LineF change across the segment plus the vertical
                        ' parts of T0 and T1. The sign of the T1 part follows R_Side.
                        cLim = ConvEF_R(i) + T0(i) * Math.Sin(Alpha_Al(i)) - ConvEF(i) -
                               T1(i) * Math.Sin(Alpha_R(i)) * R_Side
                        Rx_M_R_Sum += cLim

                        Ry += cLim

                        ' On R_Side = 1 a negative segment contributes nothing, and on R_Side = -1
                        ' its magnitude counts. Any other R_Side adds Ry unchanged.
                        If R_Side = 1 Then
                            Ry = Math.Max(Ry, 0)
                        ElseIf R_Side = -1 Then
                            Ry = Math.Abs(Ry)
                        End If
                        Rx += Ry
                    End If
                Next
            Else

                Mc = 1
                For i = 0 To N - 1
                    Rxx = Math.Cos(Alpha_Al(i)) - Math.Tan(tanF_a(i)) * Math.Sin(Alpha_Al(i))

                    ' Unlike the plain branch, the loop continues after a negative Rxx. Rx
                    ' restarts at 0 and MyDIR at -1, so only the segments from there on count.
                    If (Rxx < 0) Then
                        MyDIR = -1
                        Rx = 0
                    End If

                    Ea_cv = W_al(i) +
                            T1_X(i) + H___(i) - T0(i) * Math.Abs(Math.Cos(Alpha_Al(i))) +
                            T1(i) * Math.Abs(Math.Cos(Alpha_R(i))) + Mc * Cohesion_a(i) * L(i) *
                            Math.Sin(Alpha_Al(i))

                    Ea_cv_x2(i) = Ea_cv / Rxx
                    Ea_cv_x2(i) += H___(i) * EQ_dfx * Math.Abs(Math.Sin(Alpha_Al(i)))
                    If Ea_cv_x2(i) > 0 Then MyDIR += 1
                    If Ea_cv_x2(i) < 0 Then
                        Ea_cv_x2(i) = 0
                        MyDIR -= 1
                    End If

                    Rx_cv_x1(i) = Ea_cv_x2(i) * Math.Tan(tanF_a(i)) + Cohesion_a(i) * L(i)
                    Rx_cv_x1(i) -= H___(i) * EQ_dfx * Math.Abs(Math.Cos(Alpha_Al(i)))

                    Sum_Ea += Ea_cv_x2(i)

                    Ry = Ea_cv_x2(i) * Math.Sin(Alpha_Al(i)) + Rx_cv_x1(i) * Math.Cos(Alpha_Al(i))

                    cLim = ConvEF_R(i) + T0(i) * Math.Sin(Alpha_Al(i)) - ConvEF(i) -
                           T1(i) * Math.Sin(Alpha_R(i)) * R_Side

                    Rx_M_R_Sum += cLim
                    Ry += cLim

                    If R_Side = 1 Then
                        Ry = Math.Max(Ry, 0)
                    ElseIf R_Side = -1 Then
                        Ry = Math.Abs(Ry)
                    End If
                    Rx += Ry
                Next

                ' These are provisional values that the two later passes replace.
                RX_cv = Rx
                RX_pk = Rx

                ' This pass repeats the balance with FRcv-based angles and Cohesion_cv_a, which is
                ' always zero. It reuses and overwrites Ea_cv_x2 and Rx_cv_x1.
                For i = 0 To N - 1
                    Rxx = Math.Cos(Alpha_Al(i)) - Math.Tan(tanF_cv_a(i)) * Math.Sin(Alpha_Al(i))

                    If (Rxx < 0) Then
                        MyDIRcv = -1
                        Rxcv_e = 0
                    End If

                    Ea_cv = W_al(i) +
                        T1_X(i) + H___(i) - T0(i) * Math.Abs(Math.Cos(Alpha_Al(i))) +
                        T1(i) * Math.Abs(Math.Cos(Alpha_R(i))) + Mc * Cohesion_cv_a(i) * L(i) *
                        Math.Sin(Alpha_Al(i))

                    Ea_cv_x2(i) = Ea_cv / Rxx
                    Ea_cv_x2(i) += H___(i) * EQ_dfx * Math.Abs(Math.Sin(Alpha_Al(i)))
                    If Ea_cv_x2(i) > 0 Then MyDIRcv += 1
                    If Ea_cv_x2(i) < 0 Then
                        Ea_cv_x2(i) = 0
                        MyDIRcv -= 1
                    End If

                    Rx_cv_x1(i) = Ea_cv_x2(i) * Math.Tan(tanF_cv_a(i)) + Cohesion_cv_a(i) * L(i)
                    Rx_cv_x1(i) -= H___(i) * EQ_dfx * Math.Abs(Math.Cos(Alpha_Al(i)))

                    Sum_Ea += Ea_cv_x2(i)

                    Ry = Ea_cv_x2(i) * Math.Sin(Alpha_Al(i)) + Rx_cv_x1(i) * Math.Cos(Alpha_Al(i))

                    cLim = ConvEF_R(i) + T0(i) * Math.Sin(Alpha_Al(i)) - ConvEF(i) -
                           T1(i) * Math.Sin(Alpha_R(i)) * R_Side

                    Rx_M_R_Sum += cLim

                    Ry += cLim

                    If R_Side = 1 Then
                        Ry = Math.Max(Ry, 0)
                    ElseIf R_Side = -1 Then
                        Ry = Math.Abs(Ry)
                    End If
                    Rxcv_e += Ry
                Next

                RX_cv = Rxcv_e

                ' The peak pass also uses Cohesion_cv_a, so it is cohesionless as well.
                For i = 0 To N - 1
                    Rxx = Math.Cos(Alpha_Al(i)) - Math.Tan(tanF_pk_a(i)) * Math.Sin(Alpha_Al(i))

                    If (Rxx < 0) Then
                        MyDIRpk = -1
                        Rxpk = 0
                    End If

                    Ea_cv = W_al(i) +
                        T1_X(i) + H___(i) - T0(i) * Math.Abs(Math.Cos(Alpha_Al(i))) +
                        T1(i) * Math.Abs(Math.Cos(Alpha_R(i))) + Mc * Cohesion_cv_a(i) * L(i) *
                        Math.Sin(Alpha_Al(i))

                    Ea_cv_x2(i) = Ea_cv / Rxx
                    Ea_cv_x2(i) += H___(i) * EQ_dfx * Math.Abs(Math.Sin(Alpha_Al(i)))
                    If Ea_cv_x2(i) > 0 Then MyDIRpk += 1
                    If Ea_cv_x2(i) < 0 Then
                        Ea_cv_x2(i) = 0
                        MyDIRpk -= 1
                    End If

                    Rx_cv_x1(i) = Ea_cv_x2(i) * Math.Tan(tanF_pk_a(i)) + Cohesion_cv_a(i) * L(i)
                    Rx_cv_x1(i) -= H___(i) * EQ_dfx * Math.Abs(Math.Cos(Alpha_Al(i)))

                    Sum_Ea += Ea_cv_x2(i)

                    Ry = Ea_cv_x2(i) * Math.Sin(Alpha_Al(i)) + Rx_cv_x1(i) * Math.Cos(Alpha_Al(i))

                    cLim = ConvEF_R(i) + T0(i) * Math.Sin(Alpha_Al(i)) - ConvEF(i) -
                           T1(i) * Math.Sin(Alpha_R(i)) * R_Side

                    Rx_M_R_Sum += cLim

                    Ry += cLim

                    If R_Side = 1 Then
                        Ry = Math.Max(Ry, 0)
                    ElseIf R_Side = -1 Then
                        Ry = Math.Abs(Ry)
                    End If
                    Rxpk += Ry
                Next

                RX_cv = Rxcv_e
                RX_pk = Rxpk
            End If ' Use CLAY BL Logic check
        End If

NoMoreLoop:
        ' The returned value is never negative. RX_cv and RX_pk are not clamped here.
        Rx = Math.Max(Rx, 0)
        Rx_Pass_NEW = Rx

    End Function

End Module
