' Computes the horizontal active thrust on a straight trial line that runs from the point (X0, Y)
' up to the ground surface at X1, by splitting the line into equal segments. At each node it looks
' up soil strength, the vertical stress from SVE, and pore pressures on the line and at the ground
' surface above it. Between nodes it averages these into loads and properties for each segment.
' Each segment's effective normal force comes from a vertical balance with Mohr–Coulomb shear
' resistance, and the horizontal parts of normal force minus shear are summed. The sum is
' returned; ByRef counters report how many segments carried positive normal force, and the clay
' option also returns constant-volume and peak sums through RX_cv and RX_pk.
Imports System.Linq.Expressions
Imports DevExpress.Utils.Commands
Imports System.Math

Partial Module MOD_NL

    ''' <summary>
    ''' X0 and X1 must differ, because both the wedge slope BETA and each segment angle divide by a
    ''' horizontal distance. MyDIR, MyDIRcv, MyDIRpk, RX_cv and RX_pk are outputs overwritten here.
    ''' DX is passed ByVal, so the refined spacing stays local to this function.
    ''' </summary>
    Public Function Rx_Active_NEW(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByRef DR_Side As Integer, ByVal Y As Double, ByVal X0 As Double, ByVal X1 As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal Pwater As Double, ByVal DX As Double, ByVal MyD As Double, ByRef MyDIR As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef DoNotAllowNegative As Boolean, ByRef UseClayRXB As Boolean, ByRef RX_cv As Double, ByRef RX_pk As Double, ByRef MyDIRcv As Integer, ByRef MyDIRpk As Integer, ByRef MyWi As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        Dim NREV = 2
        Dim BETA As Double
        Dim WW As Double

        Dim i, k As Integer
        Dim Xxalpha, Xxhalf, Xxp, XxB As Double()
        Dim YS, YW, GW, GWS, Wq As Double()
        Dim Ci, SUi, FRi, FRcvi, FRpeaki, DeltaCV As Double()

        Dim SL, SL2, Alpha, AlphaF, GWSF, Aw As Double()
        Dim T, E, E2, Ex, Yx, W, ZA, DY, Du As Double()
        Dim c, Phi, YU, Phicv, Phipk As Double()
        Dim XXC As Double()
        Dim TA As Double()
        Dim ZAt, Wa, Wat As Double
        Dim Ry As Double
        Dim DIP As Integer
        Dim RXT, RXB, RXBcv, RXBpk As Double
        Dim DINCxRx As Double

        Dim MyVerA As Double
        Dim My_EL_Temp As Double()
        Dim Result_Torso() As Double

        ' The segment count is the span divided by the requested spacing, rounded to even, with a
        ' floor of 5. DX is then recomputed with a sign so the nodes land exactly on X1. Example:
        ' span 10 with DX 4 gives Round(2.5)=2, which is raised to 5, so DX becomes 2. With DX 1.5
        ' it gives 7 segments of about 1.4286.
        NREV = Math.Round(Math.Abs(X1 - X0) / DX, 0)
        NREV = Math.Max(NREV, 5)
        DX = (X1 - X0) / NREV

        ReDim YS(NREV), YW(NREV), Xxalpha(NREV)
        ReDim Ci(NREV), SUi(NREV), FRi(NREV), FRcvi(NREV), FRpeaki(NREV), DeltaCV(NREV)
        ReDim GW(NREV), GWS(NREV), Result_Torso(NREV)
        ReDim Xxhalf(NREV), Wq(NREV), Xxp(NREV), XxB(NREV)

        ReDim SL(NREV - 1), SL2(NREV - 1), Alpha(NREV - 1), AlphaF(NREV - 1)
        ReDim XXC(NREV - 1), TA(NREV - 1), E(NREV - 1), E2(NREV - 1), Ex(NREV - 1), Yx(NREV - 1)
        ReDim GWSF(NREV - 1), Aw(NREV - 1), T(NREV - 1), W(NREV - 1), ZA(NREV - 1), DY(NREV - 1), Du(NREV - 1)
        ReDim c(NREV - 1), Phi(NREV - 1), YU(NREV - 1), Phicv(NREV - 1), Phipk(NREV - 1)
        ReDim My_EL_Temp(NREV)

        ' Cohesion values are divided by this factor. When MyU is 1 or more it is 1/ConvC;
        ' otherwise it stays at 1000.
        Dim MyUnitsConvFactor As Double = 1000.0

        Select Case MyU
            Case 1
                MyUnitsConvFactor = 1 / P3.GeneralInfo.ConvC
            Case Is >= 2
                MyUnitsConvFactor = 1 / P3.GeneralInfo.ConvC
        End Select

        ' The far end node sits on the ground surface at X1. Together with (X0, Y) it fixes the
        ' straight wedge line that all interior nodes follow.
        YS(NREV) = MOD_SVE.Y_Surface(MyN, X1, MyST, MyWi, P3)
        Xxalpha(NREV) = X1

        ' The soil at the surface node is sampled 0.1 below the surface elevation so that the
        ' lookup falls inside the ground rather than on the surface line. Friction angles are
        ' converted from degrees to radians for the Tan/Sin/Cos calls below.
        With SoilAt_XYZ(MyN, Xxalpha(NREV), YS(NREV) - 0.1, MyST, MyB, MyWi, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, 0)
            Ci(NREV) = .c / MyUnitsConvFactor  'GET PAR'S AT ENDS OF RECTANGULAR BOXES , GIVEN X AT EACH END ()
            If (.SoilType = 1) Then SUi(NREV) = 0 Else SUi(NREV) = 0

            FRi(NREV) = .FR * Math.PI / 180
            FRcvi(NREV) = .FRcv * Math.PI / 180
            FRpeaki(NREV) = .FRpeak * Math.PI / 180

            DeltaCV(NREV) = 0

            If (.SoilType = 1) Then
                DeltaCV(NREV) = -1
            End If
        End With

        My_EL_Temp(NREV) = MODwater.Water_EL(MyN, GWT, Xxalpha(NREV), MyW.RES.X, DS.Staging(0).S(MyN))

        Result_Torso(NREV) = MOD_SVE.SVE(P3.Slabs, MyN, Xxalpha(NREV), YS(NREV), My_EL_Temp(NREV), 0#, MyST, MyB, MyWi, False, MyU, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)

        ' Pore pressure queries are clamped to MyVerA, the outer X of the right surface when going
        ' right or of the left surface when going left. Nodes past that edge therefore reuse the
        ' water state at the edge.
        If (X1 >= X0) Then
            MyVerA = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            GW(NREV) = MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Min(Xxalpha(NREV), MyVerA), YS(NREV), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        Else
            MyVerA = MyST.SurfaceL(0).X
            GW(NREV) = MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Max(Xxalpha(NREV), MyVerA), YS(NREV), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        End If
        YW(NREV) = MOD_SVE.Y_Surface(MyN, Xxalpha(NREV), MyST, MyWi, P3)

        ' GWS is the pore pressure at the ground surface above a node, floored at zero so that
        ' suction never reduces the surface water load.
        If (X1 >= X0) Then
            GWS(NREV) = Math.Max(0, MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Min(MyVerA, Xxalpha(NREV)), YW(NREV), 0, MyU, DS.ProjectInfo, DS, MyW, P3))
        Else
            GWS(NREV) = Math.Max(0, MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Max(MyVerA, Xxalpha(NREV)), YW(NREV), 0, MyU, DS.ProjectInfo, DS, MyW, P3))
        End If

        ' The start node is the given point. Its soil and water values are filled before the loop
        ' because each loop pass pairs node i with node i-1.
        YS(0) = Y

        Xxalpha(0) = X0

        With SoilAt_XYZ(MyN, Xxalpha(0), YS(0), MyST, MyB, MyWi, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, 0)

            Ci(0) = .c / MyUnitsConvFactor  'GET PAR'S AT ENDS OF RECTANGULAR BOXES , GIVEN X AT EACH END ()
            If (.SoilType = 1) Then SUi(0) = 0 Else SUi(0) = 0

            ' Only soil type 1 keeps separate constant-volume and peak angles; for any other type
            ' both equal the ordinary friction angle, so the three sums later coincide for those
            ' nodes.
            FRi(0) = .FR * Math.PI / 180

            If (.SoilType = 1) Then
                FRcvi(0) = .FRcv * Math.PI / 180
                FRpeaki(0) = .FRpeak * Math.PI / 180
            Else
                FRcvi(0) = FRi(0)
                FRpeaki(0) = FRi(0)
            End If

            DeltaCV(NREV) = 0

            If (.SoilType = 1) Then
                DeltaCV(NREV) = -1
            End If
        End With

        My_EL_Temp(0) = MODwater.Water_EL(MyN, GWT, Xxalpha(0), MyW.RES.X, DS.Staging(0).S(MyN))

        Result_Torso(0) = MOD_SVE.SVE(P3.Slabs, MyN, Xxalpha(0), YS(0), My_EL_Temp(0), 0#, MyST, MyB, MyWi, False, MyU, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)

        GW(0) = MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Xxalpha(0), YS(0), 0, MyU, DS.ProjectInfo, DS, MyW, P3)

        ' BETA is the straight-line slope from the start point to the surface node. Interior node
        ' elevations are interpolated along it.
        BETA = (YS(NREV) - YS(0)) / (Xxalpha(NREV) - Xxalpha(0))
        YW(0) = MOD_SVE.Y_Surface(MyN, Xxalpha(0), MyST, MyWi, P3)
        GWS(0) = Math.Max(0, MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Xxalpha(0), YW(0), 0, MyU, DS.ProjectInfo, DS, MyW, P3))

        GWSF(0) = MODwater.Water_LineF(MyN, GWT, MyWi, MyST, Xxalpha(0), YS(0), Xxalpha(0), YW(0), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)

        ' Each pass fills node i, then builds segment k = i-1 from nodes k and i. The last segment
        ' is handled after the loop, because node NREV was filled up front.
        For i = 1 To NREV - 1
            k = i - 1
            Xxalpha(i) = Xxalpha(0) + DX * i
            YS(i) = YS(0) + (Xxalpha(i) - Xxalpha(0)) * BETA
            My_EL_Temp(i) = MODwater.Water_EL(MyN, GWT, Xxalpha(i), MyW.RES.X, DS.Staging(0).S(MyN))

            With SoilAt_XYZ(MyN, Xxalpha(i), YS(i), MyST, MyB, MyWi, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, 0)

                Ci(i) = .c / MyUnitsConvFactor  'GET PAR'S AT ENDS OF RECTANGULAR BOXES , GIVEN X AT EACH END ()
                If (.SoilType = 1) Then SUi(i) = 0 Else SUi(i) = 0

                FRi(i) = .FR * Math.PI / 180

                If (.SoilType = 1) Then
                    FRcvi(i) = .FRcv * Math.PI / 180
                    FRpeaki(i) = .FRpeak * Math.PI / 180
                Else
                    FRcvi(i) = FRi(i)
                    FRpeaki(i) = FRi(i)
                End If

                DeltaCV(i) = 0

                If (.SoilType = 1) Then
                    DeltaCV(i) = -1
                End If
            End With

            Result_Torso(i) = MOD_SVE.SVE(P3.Slabs, MyN, Xxalpha(i), YS(i), My_EL_Temp(i), 0#, MyST, MyB, MyWi, False, MyU, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)

            If (X1 >= X0) Then
                GW(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Min(Xxalpha(i), MyVerA), YS(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            Else
                GW(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Max(Xxalpha(i), MyVerA), YS(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            End If

            YW(i) = MOD_SVE.Y_Surface(MyN, Xxalpha(i), MyST, MyWi, P3)
            If (X1 >= X0) Then
                GWS(i) = Math.Max(0, MODwater.Water_U(MyN, GWT, Math.Min(Xxalpha(i), MyVerA), YW(i), MyW.RES.X, DS.ProjectInfo, DS))
            Else
                GWS(i) = Math.Max(0, MODwater.Water_U(MyN, GWT, Math.Max(Xxalpha(i), MyVerA), YW(i), MyW.RES.X, DS.ProjectInfo, DS))
            End If

            ' SL is the segment length along the wedge line. SL2 is the matching length along the
            ' ground surface, used for the surface water load.
            SL(k) = Math.Sqrt((Xxalpha(i) - Xxalpha(k)) ^ 2 + (YS(i) - YS(k)) ^ 2)
            SL2(k) = Math.Sqrt((Xxalpha(i) - Xxalpha(k)) ^ 2 + (YW(i) - YW(k)) ^ 2)

            WW = Xxalpha(i) - Xxalpha(k)
            ' These segment angles can be negative when the line runs toward smaller X; they are
            ' made absolute once all segments exist.
            Alpha(k) = Math.Atan((YS(i) - YS(k)) / WW)
            AlphaF(k) = Math.Atan((YW(i) - YW(k)) / WW)

            If X1 >= X0 Then
                GWSF(i) = MODwater.Water_LineF(MyN, GWT, MyWi, MyST, Math.Min(Xxalpha(i), MyVerA), YS(i), Math.Min(Xxalpha(i), MyVerA), YW(i), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
            Else
                GWSF(i) = MODwater.Water_LineF(MyN, GWT, MyWi, MyST, Math.Max(Xxalpha(i), MyVerA), YS(i), Math.Max(Xxalpha(i), MyVerA), YW(i), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
            End If

            Aw(k) = GWSF(i)
            ' T and W use the trapezoid rule: the average of the two end pressures times the
            ' length. T is the surface water load over SL2, and W is the pore water force on the
            ' wedge line over SL.
            T(k) = (GWS(i) + GWS(k)) * SL2(k) / 2
            Wat = Wat + T(k)

            W(k) = (GW(i) + GW(k)) * SL(k) / 2
            Wa = Wa + W(k)

            ' ZA is the vertical load on the segment: the average vertical stress from SVE times
            ' the horizontal width, so it does not depend on the direction of travel.
            ZA(k) = (Result_Torso(i) + Result_Torso(k) - 0 * GWS(i) - 0 * GWS(k)) * Math.Abs(Xxalpha(i) - Xxalpha(k)) / 2
            ZAt = ZAt + ZA(k)

            ' Strength properties of a segment are the mean of its two end nodes, in radians for
            ' angles and in converted units for cohesion.
            Phi(k) = (FRi(i) + FRi(k)) / 2
            c(k) = (Ci(i) + Ci(k)) / 2
            Phicv(k) = (FRcvi(i) + FRcvi(k)) / 2
            Phipk(k) = (FRpeaki(i) + FRpeaki(k)) / 2

            YU(k) = (SUi(i) + SUi(k)) / 2

        Next i

        'loop is done, this is the last point
        i = NREV
        ' The final segment k = NREV-1 repeats the loop's segment work, using the surface node
        ' filled before the loop.
        k = i - 1
        SL(k) = Math.Sqrt((Xxalpha(i) - Xxalpha(k)) ^ 2 + (YS(i) - YS(k)) ^ 2)
        SL2(k) = Math.Sqrt((Xxalpha(i) - Xxalpha(k)) ^ 2 + (YW(i) - YW(k)) ^ 2)

        If X1 >= X0 Then
            GWSF(k) = MODwater.Water_LineF(MyN, GWT, MyWi, MyST, Math.Min(Xxalpha(k), MyVerA), YS(k), Math.Min(Xxalpha(k), MyVerA), YW(k), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
        Else
            GWSF(k) = MODwater.Water_LineF(MyN, GWT, MyWi, MyST, Math.Max(Xxalpha(k), MyVerA), YS(k), Math.Max(Xxalpha(k), MyVerA), YW(k), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
        End If

        Aw(k) = 0
        If X1 >= X0 Then
            GW(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Min(Xxalpha(i), MyVerA), YS(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        Else
            GW(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWi, MyST, MySTF, Math.Max(Xxalpha(i), MyVerA), YS(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        End If

        My_EL_Temp(i) = MODwater.Water_EL(MyN, GWT, Xxalpha(i), MyWi.X, DS.Staging(0).S(MyN))

        T(k) = (GWS(i) + GWS(k)) * SL2(k) / 2
        Wat = Wat + T(k)

        W(k) = (GW(i) + GW(k)) * SL(k) / 2
        Wa = Wa + W(k)

        WW = Xxalpha(i) - Xxalpha(k)
        Alpha(k) = Math.Atan((YS(i) - YS(k)) / WW)
        AlphaF(k) = Math.Atan((YW(i) - YW(k)) / WW)

        ZA(k) = (Result_Torso(i) + Result_Torso(k) - 0 * GWS(i) - 0 * GWS(k)) * Math.Abs(Xxalpha(i) - Xxalpha(k)) / 2
        ZAt = ZAt + ZA(k)

        Phi(k) = (FRi(i) + FRi(k)) / 2
        c(k) = (Ci(i) + Ci(k)) / 2
        Phicv(k) = (FRcvi(i) + FRcvi(k)) / 2
        Phipk(k) = (FRpeaki(i) + FRpeaki(k)) / 2

        YU(k) = (SUi(i) + SUi(k)) / 2

        'Find horizontal component for the surfaces
        For i = 0 To NREV - 1
            ' Taking absolute angles makes the same force balance work for wedges going left or
            ' right.
            Alpha(i) = Math.Abs(Alpha(i))
        Next i

        ' The counters are reset here because they are ByRef; each one ends as the number of
        ' segments with a positive normal force in its pass.
        DIP = 1
        MyDIR = 0
        MyDIRcv = 0
        MyDIRpk = 0
        DINCxRx = 1#
        Ry = 0
        If Not UseClayRXB Then
            For i = 0 To NREV - 1
                ' RXT is the net vertical load on the segment: the vertical load and the surface
                ' water term, minus the vertical parts of the pore force and the cohesion, which
                ' act along the segment.
                RXT = Wq(i) + Du(i) + ZA(i) - W(i) * Math.Cos((Alpha(i))) + T(i) * Math.Abs(Math.Cos(AlphaF(i))) - DINCxRx * c(i) * SL(i) * Math.Sin(Alpha(i))
                ' The effective normal force N comes from the vertical balance N·(cos α + tan
                ' φ·sin α) = RXT, with shear resistance N·tan φ + c·SL along the segment.
                XXC(i) = RXT / (Math.Cos(Alpha(i)) + Math.Tan(Phi(i)) * Math.Sin(Alpha(i)))
                If XXC(i) > 0 Then
                    MyDIR += 1
                End If
                TA(i) = XXC(i) * Math.Tan((Phi(i))) + c(i) * SL(i)

                ' The horizontal thrust is N·sin α minus shear·cos α. Example with α=45°, φ=30°,
                ' c=0, RXT=100: N=89.66, TA=51.77, RXB=26.79, which equals 100·tan(15°).
                RXB = XXC(i) * Math.Sin((Alpha(i))) - TA(i) * Math.Cos((Alpha(i)))
                ' With DoNotAllowNegative set, a segment that would pull the wall contributes zero
                ' instead of reducing the total.
                If DoNotAllowNegative Then
                    RXB = Math.Max(RXB, 0.0)
                End If
                Ry = Ry + RXB
            Next i
            ' Without the clay option, the constant-volume and peak outputs equal the main sum.
            RX_cv = Ry
            RX_pk = Ry
        Else

            ' The clay option first repeats the main pass, so the returned value is the same as
            ' without it. It then runs two more passes that use YU in place of cohesion.
            For i = 0 To NREV - 1
                RXT = Wq(i) + Du(i) + ZA(i) - W(i) * Math.Cos((Alpha(i))) + T(i) * Math.Abs(Math.Cos(AlphaF(i))) - DINCxRx * c(i) * SL(i) * Math.Sin(Alpha(i))
                XXC(i) = RXT / (Math.Cos(Alpha(i)) + Math.Tan(Phi(i)) * Math.Sin(Alpha(i)))
                If XXC(i) > 0 Then
                    MyDIR += 1
                End If
                TA(i) = XXC(i) * Math.Tan((Phi(i))) + c(i) * SL(i)

                RXB = XXC(i) * Math.Sin((Alpha(i))) - TA(i) * Math.Cos((Alpha(i)))
                If DoNotAllowNegative Then
                    RXB = Math.Max(RXB, 0.0)
                End If
                Ry = Ry + RXB
            Next i

            ' This is the constant-volume pass: the same balance with the Phicv angles, counted in
            ' MyDIRcv and summed into RXBcv.
            For i = 0 To NREV - 1
                RXT = Wq(i) + Du(i) + ZA(i) - W(i) * Math.Cos((Alpha(i))) + T(i) * Math.Abs(Math.Cos(AlphaF(i))) - DINCxRx * YU(i) * SL(i) * Math.Sin(Alpha(i))
                XXC(i) = RXT / (Math.Cos(Alpha(i)) + Math.Tan(Phicv(i)) * Math.Sin(Alpha(i)))
                If XXC(i) > 0 Then
                    MyDIRcv += 1
                End If
                TA(i) = XXC(i) * Math.Tan((Phicv(i))) + YU(i) * SL(i)

                RXB = XXC(i) * Math.Sin((Alpha(i))) - TA(i) * Math.Cos((Alpha(i)))
                If DoNotAllowNegative Then
                    RXB = Math.Max(RXB, 0.0)
                End If
                RXBcv = RXBcv + RXB
            Next i

            ' This is the peak pass: the same balance with the Phipk angles, counted in MyDIRpk
            ' and summed into RXBpk.
            For i = 0 To NREV - 1
                RXT = Wq(i) + Du(i) + ZA(i) - W(i) * Math.Cos((Alpha(i))) + T(i) * Math.Abs(Math.Cos(AlphaF(i))) - DINCxRx * YU(i) * SL(i) * Math.Sin(Alpha(i))
                XXC(i) = RXT / (Math.Cos(Alpha(i)) + Math.Tan(Phipk(i)) * Math.Sin(Alpha(i)))
                If XXC(i) > 0 Then
                    MyDIRpk += 1
                End If
                TA(i) = XXC(i) * Math.Tan((Phipk(i))) + YU(i) * SL(i)

                RXB = XXC(i) * Math.Sin((Alpha(i))) - TA(i) * Math.Cos((Alpha(i)))
                If DoNotAllowNegative Then
                    RXB = Math.Max(RXB, 0.0)
                End If
                RXBpk = RXBpk + RXB
            Next i

            RX_cv = RXBcv
            RX_pk = RXBpk
        End If

        ' The returned value is always the main-angle sum Ry; the constant-volume and peak results
        ' are available only through the ByRef outputs.
        Return Ry
    End Function


End Module
