' Computes a non-negative horizontal resistance R along one straight sliding surface that runs
' from (X0, Y) to PT, split into at least five slices. Each point on the line is sampled for soil,
' vertical effective stress, pore pressure on the surface and at the ground above it, and those
' point values are averaged into per-slice loads, lengths, angles, friction and cohesion. Each
' slice's base normal force comes from a vertical balance divided by cos α − tan φ sin α. Its
' horizontal component, plus the net water forces, is summed into R. Rock points under a
' Hoek-Brown model get friction and cohesion from the stress and are re-solved iteratively. MyDIR
' returns a tally of slices with positive versus negative normal force, or the codes -1 and 2.
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_HoekBrown
Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' R_Side is read as a sign (1 or -1) in the seismic, angle and clamping steps, and MyDIR is
    ''' written as an output; the result passes through the floor at Qe, so it is never negative.
    ''' </summary>
    Function Rx_Pass_PT(ByVal MyN As Integer,
                     ByRef MyW As WallResults,
                     ByRef GWT As GroundWaterStageData,
                     ByRef R_Side As Integer,
                     ByVal Y As Double,
                     ByVal X0 As Double,
                     ByVal PT As Dpoint,
                     ByRef MyST As Stage,
                     ByRef MySTF As Stage,
                     ByRef MyB As Boring,
                     ByVal Pwater As Double,
                     ByVal DX As Double,
                     ByVal MyD As Double,
                     ByRef MyDIR As Integer,
                     ByRef MySoils As List(Of Soil),
                     ByRef tempUserCode As General_SoilCode,
                     ByRef DS As DesignSection,
                     ByRef UseCustomLineMode As Boolean,
                     ByRef MyWinst As WallInstance,
                     ByRef P3 As Project3D_Deep) As Double

        '--------------------------------------------------------------------------------
        'Specific Computation Variables
        '--------------------------------------------------------------------------------
        Dim R As Double, Mtot As Double
        Dim VariableSoil As Boolean
        Dim Bx0 As Double, By0 As Double, CA0 As Double, Cat As Double
        Dim SigN As Double, Rx As Double, Rx0 As Double
        Dim N As Integer = 1
        Dim i As Integer
        Dim TanAlpha As Double
        Dim NPTS As Integer = 2

        ' A zero slice width skips the analysis entirely: R stays 0 and MyDIR is set to 2, a value
        ' distinct from the -1 of a rejected slice and from the tally used otherwise.
        If DX = 0 Then
            DX = 0.1
            R = 0
            MyDIR = 2
        Else
            Dim EQ_ax As Double = 0
            Dim EQ_kh As Double = 1
            ' EQ_kh scales every slice's vertical load by 1/(1+ay), e.g. ay = 0.25 gives 0.8;
            ' EQ_ax is multiplied by the side sign and floored at zero, so the horizontal seismic
            ' terms act only when ax and R_Side share a sign.
            If MyST.EQ_Use Then
                EQ_kh = 1 / (1 + MyST.EQ_ay)
                EQ_ax = Math.Max(MyST.EQ_ax * R_Side, 0)
            End If

            Dim Angle As Double, AAAX As Double, Fx As Double, CX0 As Double
            Dim Rz As Double, Cw As Double, Rz0 As Double, EffectivePressure_temp As Double

            'get number of DS slices 
            NPTS = Math.Round(Math.Abs(PT.X - X0) / DX, 0)
            ' The count is |PT.X − X0| / DX rounded half-to-even, with a minimum of 5; e.g. X0 =
            ' 10, PT.X = 7.7, DX = 0.5 gives 4.6 → 5, and DX is then recomputed with sign as −2.3
            ' / 5 = −0.46 so the steps land exactly on PT.
            NPTS = Math.Max(NPTS, 5)

            'adjust slice widths due to rounding
            DX = (PT.X - X0) / NPTS

            ' Point arrays run 0..NPTS (0 is the start at X0, NPTS is PT); slice arrays run
            ' 0..NPTS-1, slice k lying between points k and k+1.
            Dim Y2(NPTS), Y1(NPTS), C2(NPTS), C1(NPTS), FR0(NPTS), U_Slip(NPTS), CMP_U(NPTS), Asv(NPTS), Stot(NPTS), LoadsTot(NPTS), R_SVE(NPTS), AhPre0(NPTS) As Double
            Dim MYSOILS0(NPTS) As Soil, VariableSoilPt(NPTS) As Boolean
            Dim L_Slip(NPTS - 1), L_Surf(NPTS - 1), Alpha(NPTS - 1), Alpha_w(NPTS - 1) As Double
            Dim m0(NPTS - 1), a0(NPTS - 1), a_w(NPTS - 1), qbar0(NPTS - 1), qbar1(NPTS - 1), LineF(NPTS - 1) As Double
            ' TanDelAct holds each slice's mean friction angle in radians and TanDelPass its mean
            ' cohesion, not tangents; Math.Tan is applied where they are used.
            Dim L_TopW(NPTS - 1), F_topTot(NPTS - 1), Uw_Top(NPTS - 1), Uw_Slip(NPTS - 1), L_BottomU(NPTS - 1), F_bottomW(NPTS - 1), TotL_Btm(NPTS - 1), TanDelPass(NPTS - 1), TanDelAct(NPTS - 1) As Double
            Dim EQ_qbar0(NPTS) As Double

            Dim F_Scale As Double = 1000 ' Factor to convert from kN units to N units
            ' F_Scale is replaced by 1/ConvC, so dividing c by it multiplies each cohesion by
            ' ConvC.
            F_Scale = 1 / (DS.ProjectInfo.ConvC)
            Dim roundingDigits As Integer = DS.ProjectInfo.UnitSystem

            'end point of the sliding surface
            Y2(NPTS) = PT.Y
            C2(NPTS) = PT.X

            ' Angle is the inclination of the whole start-to-PT line and is passed to every soil
            ' lookup below.
            Angle = Math.Atan((Y - Y2(NPTS)) / (X0 - C2(NPTS)))
            ' The end soil is sampled 0.1 below PT.Y, whereas the start and interior points are
            ' sampled on the line itself.
            MYSOILS0(NPTS) = SoilAt_XYZ(MyN, C2(NPTS), Y2(NPTS) - 0.1, MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, Angle)
            C1(NPTS) = MYSOILS0(NPTS).c / F_Scale
            FR0(NPTS) = MYSOILS0(NPTS).FR * Math.PI / 180

            'calculate point water 
            EQ_qbar0(NPTS) = Water_EL(MyN, GWT, C2(NPTS), MyW.RES.x, DS.Staging(0).S(MyN))

            'calculate vertical effective stress at the point
            Asv(NPTS) = SVE(P3.Slabs, MyN, C2(NPTS), Y2(NPTS), EQ_qbar0(NPTS), 0, MyST, MyB, MyWinst, False,
                            roundingDigits, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

            'water pressure on the sliding surface
            If PT.X >= X0 Then
                ' CX0 is set only here and reused by the loop and the last segment, so this block
                ' must run first; pressures are then sampled at x clamped to CX0, with Min on the
                ' right side and Max on the left.
                CX0 = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
                U_Slip(NPTS) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Math.Min(C2(NPTS), CX0), Y2(NPTS), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3)
            Else
                CX0 = MyST.SurfaceL(0).X
                U_Slip(NPTS) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Math.Max(C2(NPTS), CX0), Y2(NPTS), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3)
            End If

            'ground surface elevation and water pressure at the surface
            Y1(NPTS) = Y_Surface(MyN, C2(NPTS), MyST, MyWinst, P3, False)
            If PT.X >= X0 Then
                ' Surface pressure is floored at zero, so a negative value never reduces the water
                ' force on the ground surface.
                CMP_U(NPTS) = Math.Max(0, Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Math.Min(C2(NPTS), CX0), Y1(NPTS), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3))
            Else
                CMP_U(NPTS) = Math.Max(0, Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Math.Max(C2(NPTS), CX0), Y1(NPTS), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3))
            End If

            'rock strength model
            If MYSOILS0(NPTS).SoilType = 5 AndAlso MYSOILS0(NPTS).RockStrengthModel > 0 Then
                ' VariableSoil routes the later force loop to the iterating branch; the Hoek-Brown
                ' converter receives the effective vertical stress Asv − U_Slip along with the
                ' point's friction and cohesion slots.
                VariableSoil = True
                VariableSoilPt(NPTS) = True
                HoekBrownConverter.SetFrictionAndCohesion(MYSOILS0(NPTS), Asv(NPTS) - U_Slip(NPTS), tempUserCode.S(0).F_Su, FR0(NPTS), C1(NPTS))
            End If

            'now get the coordinate data at the start of the sliding surface
            Y2(0) = Y
            C2(0) = X0
            ' The start point is sampled exactly at Y, and its pore pressure below is taken
            ' without the CX0 clamp.
            MYSOILS0(0) = SoilAt_XYZ(MyN, C2(0), Y2(0), MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, Angle)
            C1(0) = MYSOILS0(0).c / F_Scale
            FR0(0) = MYSOILS0(0).FR * Math.PI / 180
            EQ_qbar0(0) = Water_EL(MyN, GWT, C2(0), MyW.RES.x, DS.Staging(0).S(MyN))
            Asv(0) = SVE(P3.Slabs, MyN, C2(0), Y2(0), EQ_qbar0(0), 0, MyST, MyB, MyWinst, False,
                            roundingDigits, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
            U_Slip(0) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, C2(0), Y2(0), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3)

            ' TanAlpha is the slope from start to end; interior points are placed on it, so all
            ' slice bases share one angle apart from rounding.
            TanAlpha = (Y2(NPTS) - Y2(0)) / (C2(NPTS) - C2(0))

            Y1(0) = Y_Surface(MyN, C2(0), MyST, MyWinst, P3, False)
            CMP_U(0) = Math.Max(0, Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, C2(0), Y1(0), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3))
            ' L_TopW(0), the water line force on the start vertical, is the only line-force term
            ' that survives the telescoping in Fx.
            L_TopW(0) = Water_LineF(MyN, GWT, MyWinst, MyST, C2(0), Y2(0), C2(0), Y1(0), 1, roundingDigits, DS.ProjectInfo, DS, MyW, P3, MySTF)

            If MYSOILS0(0).SoilType = 5 AndAlso MYSOILS0(0).RockStrengthModel > 0 Then
                VariableSoil = True
                VariableSoilPt(0) = True
                HoekBrownConverter.SetFrictionAndCohesion(MYSOILS0(0), Asv(0) - U_Slip(0), tempUserCode.S(0).F_Su, FR0(0), C1(0))
            End If

            ' The loop fills interior points 1..NPTS-1 and slices 0..NPTS-2; the last slice needs
            ' point NPTS and is built after the loop.
            For i = 1 To NPTS - 1
                C2(i) = C2(0) + DX * i
                Y2(i) = Y2(0) + (C2(i) - C2(0)) * TanAlpha
                EQ_qbar0(i) = Water_EL(MyN, GWT, C2(i), MyW.RES.x, DS.Staging(0).S(MyN))
                MYSOILS0(i) = SoilAt_XYZ(MyN, C2(i), Y2(i), MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, Angle)
                C1(i) = MYSOILS0(i).c / F_Scale
                FR0(i) = MYSOILS0(i).FR * Math.PI / 180
                Asv(i) = SVE(P3.Slabs, MyN, C2(i), Y2(i), EQ_qbar0(i), 0, MyST, MyB, MyWinst, False,
                            roundingDigits, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

                If PT.X >= X0 Then
                    U_Slip(i) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Math.Min(C2(i), CX0), Y2(i), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3)
                Else
                    U_Slip(i) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Math.Max(C2(i), CX0), Y2(i), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3)
                End If
                If MYSOILS0(i).SoilType = 5 AndAlso MYSOILS0(i).RockStrengthModel > 0 Then
                    VariableSoil = True
                    VariableSoilPt(i) = True
                    HoekBrownConverter.SetFrictionAndCohesion(MYSOILS0(i), Asv(i) - U_Slip(i), tempUserCode.S(0).F_Su, FR0(i), C1(i))
                End If

                Y1(i) = Y_Surface(MyN, C2(i), MyST, MyWinst, P3, False)
                If PT.X >= X0 Then
                    ' Interior surface pressures use Water_U, while the two end points use
                    ' Water_UatXYZ.
                    CMP_U(i) = Math.Max(0, Water_U(MyN, GWT, Math.Min(C2(i), CX0), Y1(i), MyW.RES.x, DS.ProjectInfo, DS))
                Else
                    CMP_U(i) = Math.Max(0, Water_U(MyN, GWT, Math.Max(C2(i), CX0), Y1(i), MyW.RES.x, DS.ProjectInfo, DS))
                End If

                ' slice lengths along the sliding surface and the ground surface
                L_Slip(i - 1) = Math.Sqrt((C2(i) - C2(i - 1)) ^ 2 + (Y2(i) - Y2(i - 1)) ^ 2)
                L_Surf(i - 1) = Math.Sqrt((C2(i) - C2(i - 1)) ^ 2 + (Y1(i) - Y1(i - 1)) ^ 2)

                ' AAAX equals the signed DX, so Alpha is the base angle and Alpha_w the
                ' ground-surface angle of the slice, each measured from horizontal.
                AAAX = C2(i) - C2(i - 1)
                Alpha(i - 1) = Math.Atan((Y2(i) - Y2(i - 1)) / AAAX)
                Alpha_w(i - 1) = Math.Atan((Y1(i) - Y1(i - 1)) / AAAX)
                If PT.X >= X0 Then
                    L_TopW(i) = Water_LineF(MyN, GWT, MyWinst, MyST, Math.Min(C2(i), CX0), Y2(i), Math.Min(C2(i), CX0), Y1(i), 1, roundingDigits, DS.ProjectInfo, DS, MyW, P3, MySTF)
                Else
                    L_TopW(i) = Water_LineF(MyN, GWT, MyWinst, MyST, Math.Max(C2(i), CX0), Y2(i), Math.Max(C2(i), CX0), Y1(i), 1, roundingDigits, DS.ProjectInfo, DS, MyW, P3, MySTF)
                End If

                ' F_topTot(k) takes the line force at point k+1 while L_TopW(k) keeps point k, so
                ' their difference in Fx is the change across slice k.
                F_topTot(i - 1) = L_TopW(i)

                'water force on the ground surface
                Uw_Top(i - 1) = (CMP_U(i) + CMP_U(i - 1)) * L_Surf(i - 1) / 2
                ' Trapezoid rule: e.g. pressures 10 and 20 over a surface length of 0.5 give 7.5;
                ' CA0 accumulates the total surface water force.
                CA0 = CA0 + Uw_Top(i - 1)

                'water force on the sliding surface
                Uw_Slip(i - 1) = (U_Slip(i) + U_Slip(i - 1)) * L_Slip(i - 1) / 2
                By0 = By0 + Uw_Slip(i - 1)

                'vertical soil load on the slice base
                L_BottomU(i - 1) = (Asv(i) + Asv(i - 1) - 0 * CMP_U(i) - 0 * CMP_U(i - 1)) * Math.Abs(C2(i) - C2(i - 1)) / 2
                ' Vertical load is the trapezoid of Asv over the horizontal width; e.g. Asv 40 and
                ' 60 over 0.5 give 25, and EQ_kh 0.8 makes it 20.
                L_BottomU(i - 1) *= EQ_kh
                Bx0 = Bx0 + L_BottomU(i - 1)

                'average friction angle of the slice
                TanDelAct(i - 1) = (FR0(i) + FR0(i - 1)) / 2

                'average cohesion of the slice
                TanDelPass(i - 1) = (C1(i) + C1(i - 1)) / 2

            Next i

            ' The last slice repeats the loop body with i = NPTS, using the end-point values
            ' computed before the loop.
            i = NPTS 'For just the last segment add the end X,Y coordinates

            L_Slip(i - 1) = Math.Sqrt((C2(i) - C2(i - 1)) ^ 2 + (Y2(i) - Y2(i - 1)) ^ 2)
            L_Surf(i - 1) = Math.Sqrt((C2(i) - C2(i - 1)) ^ 2 + (Y1(i) - Y1(i - 1)) ^ 2)

            If PT.X >= X0 Then
                L_TopW(i - 1) = Water_LineF(MyN, GWT, MyWinst, MyST, Math.Min(C2(i - 1), CX0), Y2(i - 1), Math.Min(C2(i - 1), CX0), Y1(i - 1), 1, roundingDigits, DS.ProjectInfo, DS, MyW, P3, MySTF)
            Else
                L_TopW(i - 1) = Water_LineF(MyN, GWT, MyWinst, MyST, Math.Max(C2(i - 1), CX0), Y2(i - 1), Math.Max(C2(i - 1), CX0), Y1(i - 1), 1, roundingDigits, DS.ProjectInfo, DS, MyW, P3, MySTF)
            End If

            ' A zero here makes the line-force terms of all slices telescope: e.g. with three
            ' slices, (L1−L0) + (L2−L1) + (0−L2) = −L0.
            F_topTot(i - 1) = 0
            If PT.X >= X0 Then
                U_Slip(i) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Math.Min(C2(i), CX0), Y2(i), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3)
            Else
                U_Slip(i) = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Math.Max(C2(i), CX0), Y2(i), 0, roundingDigits, DS.ProjectInfo, DS, MyW, P3)
            End If

            EQ_qbar0(i) = Water_EL(MyN, GWT, C2(i), MyW.RES.x, DS.Staging(0).S(MyN))

            ' do the same as the loop above just for the end coordinates
            Uw_Top(i - 1) = (CMP_U(i) + CMP_U(i - 1)) * L_Surf(i - 1) / 2
            CA0 = CA0 + Uw_Top(i - 1)

            Uw_Slip(i - 1) = (U_Slip(i) + U_Slip(i - 1)) * L_Slip(i - 1) / 2
            By0 = By0 + Uw_Slip(i - 1)

            AAAX = C2(i) - C2(i - 1)
            Alpha(i - 1) = Math.Atan((Y2(i) - Y2(i - 1)) / AAAX)
            Alpha_w(i - 1) = Math.Atan((Y1(i) - Y1(i - 1)) / AAAX)
            L_BottomU(i - 1) = (Asv(i) + Asv(i - 1) - 0 * CMP_U(i) - 0 * CMP_U(i - 1)) * Math.Abs(C2(i) - C2(i - 1)) / 2
            L_BottomU(i - 1) *= EQ_kh
            Bx0 = Bx0 + L_BottomU(i - 1)

            TanDelAct(i - 1) = (FR0(i) + FR0(i - 1)) / 2
            TanDelPass(i - 1) = (C1(i) + C1(i - 1)) / 2

            ' On the -1 side the base angles are made positive, so their sines, and the
            ' slope-dependent terms below, keep the sign they have on the right side.
            If R_Side = -1 Then
                For i = 0 To NPTS - 1
                    Alpha(i) = Math.Abs(Alpha(i))
                Next
            End If

            ' MyDIR now becomes a tally: +1 for each slice with positive normal force, −1 for each
            ' negative one, and unchanged for exactly zero.
            MyDIR = 0
            Cw = 1

            If Not VariableSoil Then
                For i = 0 To NPTS - 1
                    ' A negative Rz rejects the whole surface with R = 0 and MyDIR = −1; e.g. α =
                    ' 60° and φ = 35° give 0.5 − 0.700·0.866 ≈ −0.106.
                    Rz = Math.Cos(Alpha(i)) - Math.Tan(TanDelAct(i)) * Math.Sin(Alpha(i))
                    If Rz < 0 Then
                        MyDIR = -1
                        R = 0
                        GoTo Qe
                    End If

                    ' SigN is the slice's vertical balance: soil load, minus slip-surface water,
                    ' plus ground-surface water, plus the vertical component of cohesion; dividing
                    ' by Rz gives the base normal force m0.
                    SigN = LoadsTot(i) + TotL_Btm(i) + L_BottomU(i) - Uw_Slip(i) * Math.Abs(Math.Cos(Alpha(i))) + Uw_Top(i) * Math.Abs(Math.Cos(Alpha_w(i))) + Cw * TanDelPass(i) * L_Slip(i) * Math.Sin(Alpha(i))
                    m0(i) = SigN / Rz

                    'seismic lateral load
                    m0(i) = m0(i) + L_BottomU(i) * EQ_ax * Math.Abs(Math.Sin(Alpha(i)))

                    ' Negative normal forces are counted against MyDIR and zeroed, so they add no
                    ' friction or horizontal thrust.
                    If m0(i) > 0 Then MyDIR = MyDIR + 1
                    If ((m0(i)) < 0) Then
                        m0(i) = 0
                        MyDIR = MyDIR - 1
                    End If

                    ' Shear is the friction on m0 plus cohesion times base length, reduced by the
                    ' horizontal seismic load resolved along the base.
                    a0(i) = m0(i) * Math.Tan(TanDelAct(i)) + TanDelPass(i) * L_Slip(i)
                    a0(i) -= L_BottomU(i) * EQ_ax * Math.Abs(Math.Cos(Alpha(i)))
                    Mtot = Mtot + m0(i)

                    ' Rx is the horizontal component of the slice's base normal and shear forces.
                    Rx = m0(i) * Math.Sin(Alpha(i)) + a0(i) * Math.Cos(Alpha(i))
                    ' Fx collects the horizontal water terms rounded to 8 decimals; Cat sums them
                    ' for all slices.
                    Fx = Math.Round(F_topTot(i) + Uw_Slip(i) * Math.Sin(Alpha(i)) - L_TopW(i) - Uw_Top(i) * Math.Sin(Alpha_w(i)) * R_Side, 8)
                    Cat = Cat + Fx
                    Rx = Rx + Fx
                    ' On side 1 a negative slice contribution is dropped; on side −1 its magnitude
                    ' is used.
                    If R_Side = 1 Then
                        Rx = Math.Max(Rx, 0)
                    ElseIf R_Side = -1 Then
                        Rx = Math.Abs(Rx)
                    End If
                    R = R + Rx
                Next

            Else

                'rock strength model - iterate on the normal stress
                For i = 0 To NPTS - 1
                    Rz = Math.Cos(Alpha(i)) - Math.Tan(TanDelAct(i)) * Math.Sin(Alpha(i))
                    If Rz < 0 Then
                        MyDIR = -1
                        R = 0
                        GoTo Qe
                    End If
                    ' Non-rock slices are handled exactly as in the non-iterating branch.
                    If Not VariableSoilPt(i) Then
                        SigN = LoadsTot(i) + TotL_Btm(i) + L_BottomU(i) - Uw_Slip(i) * Math.Abs(Math.Cos(Alpha(i))) + Uw_Top(i) * Math.Abs(Math.Cos(Alpha_w(i))) + Cw * TanDelPass(i) * L_Slip(i) * Math.Sin(Alpha(i))
                        m0(i) = SigN / Rz
                        m0(i) = m0(i) + L_BottomU(i) * EQ_ax * Math.Abs(Math.Sin(Alpha(i)))

                    Else
                        SigN = LoadsTot(i) + TotL_Btm(i) + L_BottomU(i) - Uw_Slip(i) * Math.Abs(Math.Cos(Alpha(i))) + Uw_Top(i) * Math.Abs(Math.Cos(Alpha_w(i))) + Cw * TanDelPass(i) * L_Slip(i) * Math.Sin(Alpha(i))
                        m0(i) = SigN / Rz
                        m0(i) = m0(i) + L_BottomU(i) * EQ_ax * Math.Abs(Math.Sin(Alpha(i)))

                        ' Iter is checked before it is incremented, so at most 12 Hoek-Brown
                        ' passes run for one slice.
                        Dim MaxIter As Integer = 10
                        Dim Iter As Integer = 0
                        Do
                            EffectivePressure_temp = m0(i)
                            ' m0 / L_Slip is the normal force per unit base length; TanDelAct(i)
                            ' and TanDelPass(i) go to the converter, and SigN and m0 are rebuilt
                            ' from them on each pass.
                            HoekBrownConverter.SetFrictionAndCohesion(MYSOILS0(i), m0(i) / L_Slip(i), tempUserCode.S(0).F_Su, TanDelAct(i), TanDelPass(i))

                            SigN = LoadsTot(i) + TotL_Btm(i) + L_BottomU(i) - Uw_Slip(i) * Math.Abs(Math.Cos(Alpha(i))) + Uw_Top(i) * Math.Abs(Math.Cos(Alpha_w(i))) + Cw * TanDelPass(i) * L_Slip(i) * Math.Sin(Alpha(i))
                            m0(i) = SigN / Rz
                            m0(i) = m0(i) + L_BottomU(i) * EQ_ax * Math.Abs(Math.Sin(Alpha(i)))
                            If Iter > MaxIter Then Exit Do
                            'within 5% tolerance, so stop iterations
                            If VAL_IsWithinTolerance(m0(i), EffectivePressure_temp, Math.Abs(0.05 * EffectivePressure_temp)) Then Exit Do
                            ' The loop also ends once a pass is within 5 % of the previous normal
                            ' force; a previous value of 0 gives a tolerance of 0.
                            Iter = Iter + 1
                        Loop

                    End If

                    If m0(i) > 0 Then MyDIR = MyDIR + 1
                    If ((m0(i)) < 0) Then
                        m0(i) = 0
                        MyDIR = MyDIR - 1
                    End If

                    a0(i) = m0(i) * Math.Tan(TanDelAct(i)) + TanDelPass(i) * L_Slip(i)
                    a0(i) -= L_BottomU(i) * EQ_ax * Math.Abs(Math.Cos(Alpha(i)))
                    Mtot = Mtot + m0(i)

                    Rx = m0(i) * Math.Sin(Alpha(i)) + a0(i) * Math.Cos(Alpha(i))
                    Fx = Math.Round(F_topTot(i) + Uw_Slip(i) * Math.Sin(Alpha(i)) - L_TopW(i) - Uw_Top(i) * Math.Sin(Alpha_w(i)) * R_Side, 8)
                    Cat = Cat + Fx
                    Rx = Rx + Fx
                    If R_Side = 1 Then
                        Rx = Math.Max(Rx, 0)
                    ElseIf R_Side = -1 Then
                        Rx = Math.Abs(Rx)
                    End If
                    R = R + Rx
                Next
            End If

            ' Rz0 and Rx0 treat the summed loads Bx0, CA0 and By0 as one block, using slice 0's
            ' angle and friction; R does not depend on them.
            Rz0 = (Bx0 + CA0 - By0 * Math.Cos(Alpha(0))) / (Math.Cos(Alpha(0)) - Math.Tan(TanDelAct(0)) * Math.Sin(Alpha(0)))
            Rx0 = Rz0 * Math.Tan(TanDelAct(0))
        End If

Qe:
        ' Both early exits arrive here with R = 0, and any remaining negative total is floored to
        ' 0.
        R = Math.Max(R, 0)
        Return R

    End Function
End Module
