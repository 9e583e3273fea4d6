Imports System.Math
Imports HelixPile.MOD_SoilSpringDeepEX

Partial Module MOD_DeepCalculator


#Region "Active Pressure Calculations"

    ''' <summary>
    ''' Returns the summed horizontal force. MyDIR is reset and comes back as the count of slices
    ''' whose normal force is positive. DR_Side signs the surface-water term in each slice balance,
    ''' and X1 &lt; X0 moves the surface clamping to the left surface.
    ''' </summary>
    Public Function Rx_Active(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByRef DR_Side As Integer,
                                ByVal Y As Double, ByVal X0 As Double, ByVal X1 As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal Pwater As Double,
                                  ByVal DX As Double, ByVal MyD As Double, ByRef MyDIR As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                  ByRef DS As MOD_DesignSection.DesignSection,
                                  ByRef UseCustomLineMode As Boolean, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        Dim MyHB As Boolean = False
        Dim Sum_AreaQ As Double
        Dim Sum_AreaU As Double
        Dim Sum_ZZS As Double
        Dim i As Integer           'counter
        Dim SlopeM As Double
        Dim N As Integer = 2       'N intervals
        Dim Lx As Double
        Dim tempANGLEF As Double
        Dim Surface_EndX As Double
        Dim Soil_Resultant As Double
        Dim Soil_patch As Double
        Dim retDIFF As Double
        Dim Rock_PreviousNormal As Double
        Dim Rock_NormalStress As Double
        Dim intSlip As Integer
        Dim intDirt As Integer
        Dim CtoBC As Double
        Dim active_pool_horizontal_sum As Double

        ' Splits the span into about |X1 - X0| / DX intervals with a floor of five, then resets DX
        ' to the signed spacing. For example, X0 = 0, X1 = -3 and DX = 1 give 3, raised to 5, so
        ' DX = -0.6. Math.Round uses banker's rounding, so 6.5 becomes 6.
        N = CInt(Math.Round((Math.Abs(X1 - X0) / DX), 0))
        N = Math.Max(N, 5)
        DX = (X1 - X0) / N

        Dim X(0 To N) As Double
        X(0) = X0
        X(N) = X1

        For i = 1 To N - 1
            X(i) = X(0) + DX * i
        Next i

        'add the points of the surfaces
        InsertXSurfacePointsInArray(X, MyST.SurfaceL)
        InsertXSurfacePointsInArray(X, MyST.SurfaceR)
        ' N is read again from the array after the surface insertions. Every per-point array below
        ' is sized from it, and per-slice arrays run to N - 1.
        N = X.GetUpperBound(0)

        Dim Y_Surface(0 To N) As Double
        Dim Y_Centroid(0 To N) As Double
        Dim Soil_Cohesion(0 To N) As Double
        Dim Soil_Friction(0 To N) As Double
        Dim Soil_Uplift(0 To N) As Double
        Dim Soil_ActiveState(0 To N) As Double
        Dim Soil_SVE(0 To N) As Double
        Dim Active_Wedge_Nq(0 To N) As Double
        Dim MYSOIL(0 To N) As MODsoils.Soil
        Dim Lside(0 To N - 1) As Double
        Dim Lcenter(0 To N - 1) As Double
        Dim Angle_PSI(0 To N - 1) As Double
        Dim Angle_BETA(0 To N - 1) As Double
        Dim Soil_Normal(0 To N - 1) As Double
        Dim Soil_Shear(0 To N - 1) As Double
        Dim ZZW(0 To N - 1) As Double
        Dim ZZW2(0 To N - 1) As Double
        Dim ZZS(0 To N - 1) As Double
        Dim AreaU(0 To N - 1) As Double
        Dim AreaQ(0 To N - 1) As Double
        Dim AreaX(0 To N - 1) As Double
        Dim Avg_Cohesion(0 To N - 1) As Double
        Dim Avg_Angle_Friction(0 To N - 1) As Double
        Dim Soil_Surcharge(0 To N) As Double
        Dim Transitional_S As Double = 1000
        Dim IsRock(0 To N) As Boolean

        ' Each soil cohesion is divided by this value, which means it is multiplied by the
        ' project's ConvC, before it enters any force balance.
        Transitional_S = 1 / DS.ProjectInfo.ConvC


        'find soil at side "I"
        Y_Surface(N) = MOD_SVE.Y_Surface(MyN, X1, MyST, MyWinst, P3, False)
        X(N) = X1
        ' Angle of the straight slip line from (X0, Y) to the ground point at X1. It is only
        ' passed on to the soil lookups.
        tempANGLEF = Atan((Y - Y_Surface(N)) / (X0 - X(N)))
        ' At X1 the soil is sampled 0.1 below the ground elevation rather than at it.
        MYSOIL(N) = ModMain.SoilAt_XYZ(MyN, X(N), Y_Surface(N) - 0.1, MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, tempANGLEF)
        Soil_Cohesion(N) = MYSOIL(N).c / Transitional_S
        Soil_Friction(N) = MYSOIL(N).FR * PI / 180
        Soil_Surcharge(N) = MODwater.Water_EL(MyN, GWT, X(N), MyW.RES.X, DS.Staging(0).S(MyN))
        Soil_SVE(N) = MOD_SVE.SVE(P3.Slabs, MyN, X(N), Y_Surface(N), Soil_Surcharge(N), 0, MyST, MyB, MyWinst, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

        'find uplift at the wall
        If X1 >= X0 Then
            ' Surface_EndX is the outer end of the ground surface on the side the wedge runs
            ' toward. Pore-pressure and water-line queries clamp X to it, so points beyond the
            ' last surface vertex are read at that vertex.
            Surface_EndX = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            Soil_Uplift(N) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(X(N), Surface_EndX), Y_Surface(N), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        Else
            Surface_EndX = MyST.SurfaceL(0).X
            Soil_Uplift(N) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(X(N), Surface_EndX), Y_Surface(N), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        End If

        'find mobilization at top of vertical back load
        If MYSOIL(N).SoilType = 5 Then
            ' Rock with a strength model gets its friction and cohesion from effective vertical
            ' stress (SVE minus uplift) instead of its fixed values. MyHB then switches the solve
            ' below to the iterative branch.
            If MYSOIL(N).RockStrengthModel > 0 Then
                MyHB = True
                IsRock(N) = True
                Call MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MYSOIL(N), Soil_SVE(N) - Soil_Uplift(N), tempUserCode.S(0).F_Su, Soil_Friction(N), Soil_Cohesion(N))
            End If
        End If

        ' Y_Centroid holds the ground surface elevation at each X, while Y_Surface holds the slip
        ' line. At X1 both come from the same call with the same arguments, so the two meet there.
        Y_Centroid(N) = MOD_SVE.Y_Surface(MyN, X(N), MyST, MyWinst, P3, False)

        If X1 >= X0 Then
            ' Soil_ActiveState is the water pressure at the ground surface, floored at zero. It is
            ' later integrated along the surface into ZZS.
            Soil_ActiveState(N) = Max(0, MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(Surface_EndX, X(N)), Y_Centroid(N), 0, MyU, DS.ProjectInfo, DS, MyW, P3))
        Else
            Soil_ActiveState(N) = Max(0, MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(Surface_EndX, X(N)), Y_Centroid(N), 0, MyU, DS.ProjectInfo, DS, MyW, P3))
        End If


        'the J side
        '-------------------------------------------
        Y_Surface(0) = Y
        X(0) = X0

        'find soil at side "J"
        MYSOIL(0) = ModMain.SoilAt_XYZ(MyN, X(0), Y_Surface(0), MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, tempANGLEF)
        Soil_Cohesion(0) = MYSOIL(0).c / Transitional_S
        Soil_Friction(0) = MYSOIL(0).FR * PI / 180

        Soil_Surcharge(0) = MODwater.Water_EL(MyN, GWT, X(0), MyW.RES.X, DS.Staging(0).S(MyN))
        Soil_SVE(0) = MOD_SVE.SVE(P3.Slabs, MyN, X(0), Y_Surface(0), Soil_Surcharge(0), 0, MyST, MyB, MyWinst, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
        Soil_Uplift(0) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, X(0), Y_Surface(0), 0, MyU, DS.ProjectInfo, DS, MyW, P3)

        ' Slope of the slip line. Interior points are placed on it by linear interpolation from
        ' the two end points.
        SlopeM = (Y_Surface(N) - Y_Surface(0)) / (X(N) - X(0))

        'find uplift at theoretical excavation
        Y_Centroid(0) = MOD_SVE.Y_Surface(MyN, X(0), MyST, MyWinst, P3, False)
        Soil_ActiveState(0) = Max(0, MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, X(0), Y_Centroid(0), 0, MyU, DS.ProjectInfo, DS, MyW, P3))

        'find resultant water force
        ZZW(0) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, X(0), Y_Surface(0), X(0), Y_Centroid(0), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)

        'find mobilization at top of vertical back load
        If MYSOIL(0).SoilType = 5 Then
            If MYSOIL(0).RockStrengthModel > 0 Then
                MyHB = True
                IsRock(0) = True
                Call MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MYSOIL(0), Soil_SVE(0) - Soil_Uplift(0), tempUserCode.S(0).F_Su, Soil_Friction(0), Soil_Cohesion(0))
            End If
        End If


        'So find ACTIVE earth pressure...ActEA
        'Start loop for each interval of the slice
        For i = 1 To N - 1
            'find points
            Y_Surface(i) = Y_Surface(0) + (X(i) - X(0)) * SlopeM

            Soil_Surcharge(i) = MODwater.Water_EL(MyN, GWT, X(i), MyW.RES.X, DS.Staging(0).S(MyN))

            'find soil at side
            MYSOIL(i) = ModMain.SoilAt_XYZ(MyN, X(i), Y_Surface(i), MyST, MyB, MyWinst, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, tempANGLEF)
            Soil_Cohesion(i) = MYSOIL(i).c / Transitional_S
            Soil_Friction(i) = MYSOIL(i).FR * PI / 180

            Soil_SVE(i) = MOD_SVE.SVE(P3.Slabs, MyN, X(i), Y_Surface(i), Soil_Surcharge(i), 0, MyST, MyB, MyWinst, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

            'find uplift
            If X1 >= X0 Then
                Soil_Uplift(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(X(i), Surface_EndX), Y_Surface(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            Else
                Soil_Uplift(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(X(i), Surface_EndX), Y_Surface(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
            End If

            Y_Centroid(i) = MOD_SVE.Y_Surface(MyN, X(i), MyST, MyWinst, P3, False)

            If X1 >= X0 Then
                Soil_ActiveState(i) = Max(0, MODwater.Water_U(MyN, GWT, Min(X(i), Surface_EndX), Y_Centroid(i), MyW.RES.X, DS.ProjectInfo, DS))
            Else
                Soil_ActiveState(i) = Max(0, MODwater.Water_U(MyN, GWT, Max(X(i), Surface_EndX), Y_Centroid(i), MyW.RES.X, DS.ProjectInfo, DS))
            End If

            'Rock HyperBolic Soil Revisions
            If MYSOIL(i).SoilType = 5 Then
                If MYSOIL(i).RockStrengthModel > 0 Then
                    MyHB = True
                    IsRock(i) = True
                    Call MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MYSOIL(i), Soil_SVE(i) - Soil_Uplift(i), tempUserCode.S(0).F_Su, Soil_Friction(i), Soil_Cohesion(i))
                End If
            End If

            'find wedge parameters (lengths, area, etc
            Lside(i - 1) = Sqrt((X(i) - X(i - 1)) ^ 2 + (Y_Surface(i) - Y_Surface(i - 1)) ^ 2)
            Lcenter(i - 1) = Sqrt((X(i) - X(i - 1)) ^ 2 + (Y_Centroid(i) - Y_Centroid(i - 1)) ^ 2)

            Lx = X(i) - X(i - 1)

            Angle_PSI(i - 1) = Atan((Y_Surface(i) - Y_Surface(i - 1)) / Lx)

            Angle_BETA(i - 1) = Atan((Y_Centroid(i) - Y_Centroid(i - 1)) / Lx)

            'find resultant water
            If X1 >= X0 Then
                ZZW(i) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, Min(X(i), Surface_EndX), Y_Surface(i), Min(X(i), Surface_EndX), Y_Centroid(i), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
            Else
                ZZW(i) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, Max(X(i), Surface_EndX), Y_Surface(i), Max(X(i), Surface_EndX), Y_Centroid(i), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
            End If

            ' ZZW2(i - 1) is the water force at the right boundary of slice i - 1. That boundary
            ' is the left side of slice i, so each shared boundary enters both neighbouring
            ' slices.
            ZZW2(i - 1) = ZZW(i)

            ' Each slice uses the trapezoid rule: ZZS integrates surface water pressure over the
            ' surface length, AreaU integrates uplift over the slip-segment length, and AreaQ
            ' integrates vertical stress over the horizontal width. For example, SVE values of 10
            ' and 20 over a width of 2 give AreaQ = 30.
            ZZS(i - 1) = (Soil_ActiveState(i) + Soil_ActiveState(i - 1)) * Lcenter(i - 1) / 2

            Sum_ZZS = Sum_ZZS + ZZS(i - 1)

            AreaU(i - 1) = (Soil_Uplift(i) + Soil_Uplift(i - 1)) * Lside(i - 1) / 2

            Sum_AreaU = Sum_AreaU + AreaU(i - 1)

            AreaQ(i - 1) = (Soil_SVE(i) + Soil_SVE(i - 1) - 0 * Soil_ActiveState(i) - 0 * Soil_ActiveState(i - 1)) * Abs(X(i) - X(i - 1)) / 2

            Sum_AreaQ = Sum_AreaQ + AreaQ(i - 1)

            ' Slice strength is the mean of its two end points, so a layer change affects the
            ' slice that straddles it by half.
            Avg_Angle_Friction(i - 1) = (Soil_Friction(i) + Soil_Friction(i - 1)) / 2
            Avg_Cohesion(i - 1) = (Soil_Cohesion(i) + Soil_Cohesion(i - 1)) / 2
        Next i


        'for J side
        i = N

        ' The last slice is closed outside the loop because point N was set up earlier. Its
        ' right-side water force ZZW2 is set to zero because the vertical at X1 has no height.
        Lside(i - 1) = Sqrt((X(i) - X(i - 1)) ^ 2 + (Y_Surface(i) - Y_Surface(i - 1)) ^ 2)
        Lcenter(i - 1) = Sqrt((X(i) - X(i - 1)) ^ 2 + (Y_Centroid(i) - Y_Centroid(i - 1)) ^ 2)

        'find resultant water
        If X1 >= X0 Then
            ' Left-side water force of the last slice, evaluated at X(N - 1) with the same
            ' clamping used inside the loop.
            ZZW(i - 1) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, Min(X(i - 1), Surface_EndX), Y_Surface(i - 1), Min(X(i - 1), Surface_EndX), Y_Centroid(i - 1), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
        Else
            ZZW(i - 1) = MODwater.Water_LineF(MyN, GWT, MyWinst, MyST, Max(X(i - 1), Surface_EndX), Y_Surface(i - 1), Max(X(i - 1), Surface_EndX), Y_Centroid(i - 1), 1, MyU, DS.ProjectInfo, DS, MyW, P3, MySTF)
        End If

        ZZW2(i - 1) = 0

        If X1 >= X0 Then
            Soil_Uplift(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Min(X(i), Surface_EndX), Y_Surface(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        Else
            Soil_Uplift(i) = MODwater.Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, Max(X(i), Surface_EndX), Y_Surface(i), 0, MyU, DS.ProjectInfo, DS, MyW, P3)
        End If
        Soil_Surcharge(i) = MODwater.Water_EL(MyN, GWT, X(i), MyW.RES.X, DS.Staging(0).S(MyN))

        ZZS(i - 1) = (Soil_ActiveState(i) + Soil_ActiveState(i - 1)) * Lcenter(i - 1) / 2
        Sum_ZZS = Sum_ZZS + ZZS(i - 1)
        AreaU(i - 1) = (Soil_Uplift(i) + Soil_Uplift(i - 1)) * Lside(i - 1) / 2
        Sum_AreaU = Sum_AreaU + AreaU(i - 1)

        Lx = X(i) - X(i - 1)

        Angle_PSI(i - 1) = Atan((Y_Surface(i) - Y_Surface(i - 1)) / Lx)

        Angle_BETA(i - 1) = Atan((Y_Centroid(i) - Y_Centroid(i - 1)) / Lx)


        AreaQ(i - 1) = (Soil_SVE(i) + Soil_SVE(i - 1) - 0 * Soil_ActiveState(i) - 0 * Soil_ActiveState(i - 1)) * Abs(X(i) - X(i - 1)) / 2
        Sum_AreaQ = Sum_AreaQ + AreaQ(i - 1)

        Avg_Angle_Friction(i - 1) = (Soil_Friction(i) + Soil_Friction(i - 1)) / 2
        Avg_Cohesion(i - 1) = (Soil_Cohesion(i) + Soil_Cohesion(i - 1)) / 2

        'convert angle
        For i = 0 To N - 1
            ' Only the size of the slip-segment inclination is used from here on, so slices
            ' dipping either way are treated alike. Angle_BETA keeps its sign for the DR_Side
            ' water term.
            Angle_PSI(i) = Abs(Angle_PSI(i))
        Next i

        'INITIALIZE LOOP
        MyDIR = 0
        ' Fixed factor of 1 on the cohesion term of every slice resultant.
        CtoBC = 1
        active_pool_horizontal_sum = 0

        If MyHB = False Then
            'loop through each point
            For i = 0 To N - 1
                'find soil resultant
                Soil_Resultant = Active_Wedge_Nq(i) + AreaX(i) + AreaQ(i) _
                             - AreaU(i) * Cos(Angle_PSI(i)) _
                             + ZZS(i) * Abs(Cos(Angle_BETA(i))) _
                             - CtoBC * Avg_Cohesion(i) * Lside(i) * Sin(Angle_PSI(i))

                ' Normal force from vertical equilibrium with full friction and cohesion
                ' mobilised: N = R / (cos psi + tan phi sin psi). For psi = 60 degrees, phi = 30
                ' degrees, no cohesion and R = 100, the denominator is 0.5 + 0.577 * 0.866 = 1.0,
                ' so N = 100.
                Soil_Normal(i) = Soil_Resultant / (Cos(Angle_PSI(i)) + Tan(Avg_Angle_Friction(i)) * Sin(Angle_PSI(i)))

                If Soil_Normal(i) > 0 Then
                    MyDIR += 1
                End If
                ' Continuing the example, shear is 100 * 0.577 = 57.7 and the horizontal push is
                ' 100 * 0.866 - 57.7 * 0.5 = 57.7. When psi equals phi with no cohesion, the two
                ' terms cancel to zero.
                Soil_Shear(i) = Soil_Normal(i) * Tan(Avg_Angle_Friction(i)) + Avg_Cohesion(i) * Lside(i)

                Soil_patch = Soil_Normal(i) * Sin(Angle_PSI(i)) - Soil_Shear(i) * Cos(Angle_PSI(i))

                ' Water correction: the right-side line force minus the left-side one, plus the
                ' horizontal part of the uplift on the slip segment, less the horizontal part of
                ' the surface water load signed by DR_Side.
                retDIFF = ZZW2(i) + AreaU(i) * Sin(Angle_PSI(i)) - ZZW(i) - ZZS(i) * Sin(Angle_BETA(i)) * DR_Side

                Soil_patch = Soil_patch + retDIFF
                ' Slices that resist rather than push are floored at zero, so they never reduce
                ' the thrust from other slices.
                Soil_patch = Max(Soil_patch, 0)

                active_pool_horizontal_sum = active_pool_horizontal_sum + Soil_patch
            Next i
        Else

            ' Hoek-Brown branch. Non-rock slices use the direct solve near the bottom of the loop,
            ' while rock slices iterate friction and cohesion against their own normal stress.
            For i = 0 To N - 1
                'find soil resultant
                If IsRock(i) = True Then
                    Soil_Resultant = Active_Wedge_Nq(i) + AreaX(i) + AreaQ(i) _
                                 - AreaU(i) * Cos(Angle_PSI(i)) _
                                 + ZZS(i) * Abs(Cos(Angle_BETA(i))) _
                                 - CtoBC * Avg_Cohesion(i) * Lside(i) * Sin(Angle_PSI(i))

                    Soil_Normal(i) = Soil_Resultant / (Cos(Angle_PSI(i)) + Tan(Avg_Angle_Friction(i)) * Sin(Angle_PSI(i)))

                    'HERE WE NEED TO CHANGE THE FRICTION IF THIS INTERVAL (i) is rock

                    'start counter
                    intSlip = 10
                    ' The loop stops when the new normal is within 5% of the previous one, or when
                    ' intDirt exceeds intSlip, which allows at most 12 passes. Either exit jumps
                    ' to stopHere, so the direct solve is skipped.
                    intDirt = 0
                    Do
                        Rock_PreviousNormal = Soil_Normal(i)
                        ' Normal stress is the slice normal force spread over the slip-segment
                        ' length. Friction and cohesion are then derived again from that stress
                        ' before the normal is recomputed.
                        Rock_NormalStress = Soil_Normal(i) / Lside(i)

                        'find the friction at this normal.
                        MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MYSOIL(i), Rock_NormalStress, tempUserCode.S(0).F_Su, Avg_Angle_Friction(i), Avg_Cohesion(i))

                        'find new normal with this friction and cohesion.
                        Soil_Resultant = Active_Wedge_Nq(i) + AreaX(i) + AreaQ(i) _
                                  - AreaU(i) * Cos(Angle_PSI(i)) _
                                  + ZZS(i) * Abs(Cos(Angle_BETA(i))) _
                                  - CtoBC * Avg_Cohesion(i) * Lside(i) * Sin(Angle_PSI(i))

                        Soil_Normal(i) = Soil_Resultant / (Cos(Angle_PSI(i)) + Tan(Avg_Angle_Friction(i)) * Sin(Angle_PSI(i)))

                        If intDirt > intSlip Then GoTo stopHere

                        If Mod_Math.VAL_IsWithinTolerance(Soil_Normal(i), Rock_PreviousNormal, Abs(0.05 * Rock_PreviousNormal)) Then
                            GoTo stopHere
                        End If
                        intDirt += 1
                    Loop

                End If

                ' Only non-rock slices reach this, because every rock slice leaves its iteration
                ' through GoTo stopHere.
                Soil_Resultant = Active_Wedge_Nq(i) + AreaX(i) + AreaQ(i) _
                             - AreaU(i) * Cos(Angle_PSI(i)) _
                             + ZZS(i) * Abs(Cos(Angle_BETA(i))) _
                             - CtoBC * Avg_Cohesion(i) * Lside(i) * Sin(Angle_PSI(i))

                Soil_Normal(i) = Soil_Resultant / (Cos(Angle_PSI(i)) + Tan(Avg_Angle_Friction(i)) * Sin(Angle_PSI(i)))

stopHere:

                ' MyDIR counts the slices in both branches whose normal force is positive.
                If Soil_Normal(i) > 0 Then
                    MyDIR += 1
                End If
                Soil_Shear(i) = Soil_Normal(i) * Tan(Avg_Angle_Friction(i)) + Avg_Cohesion(i) * Lside(i)

                Soil_patch = Soil_Normal(i) * Sin(Angle_PSI(i)) - Soil_Shear(i) * Cos(Angle_PSI(i))

                retDIFF = ZZW2(i) + AreaU(i) * Sin(Angle_PSI(i)) - ZZW(i) - ZZS(i) * Sin(Angle_BETA(i)) * DR_Side

                Soil_patch = Soil_patch + retDIFF

                Soil_patch = Max(Soil_patch, 0)

                active_pool_horizontal_sum = active_pool_horizontal_sum + Soil_patch
            Next i
        End If

        Rx_Active = active_pool_horizontal_sum

    End Function

#End Region

#Region "Ortho Calculations and Pressures"

    ''' <summary>
    ''' Adds each surface vertex X to the grid through Mod_Math.InsertXpointInArray, so slice
    ''' boundaries fall on surface breaks. Nothing happens if either array is Nothing. X is passed
    ''' ByRef, and Rx_Active reads its upper bound again afterwards.
    ''' </summary>
    Public Sub InsertXSurfacePointsInArray(ByRef X() As Double, ByRef SUR() As MODgraphs.Dpoint)
        If X Is Nothing = False AndAlso SUR IsNot Nothing Then
            Dim i As Integer
            For i = 0 To SUR.GetUpperBound(0)
                Call Mod_Math.InsertXpointInArray(X, SUR(i).X)
            Next
        End If
    End Sub


    'this was added to give an adjustment to the ActiveWedgePressureDeltaForce in case it was exceeding the actual project resultand sum.
    Public Sub ActiveWedgePressureDeltaForceAdjust(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef DR_SIDE As Integer, ByRef spoi() As Double, ByRef spoj() As Double, ByRef tempKPI() As Double, ByRef tempKPJ() As Double, ByRef tempSVE() As Double, ByRef Rps() As Double)

        Dim i As Integer
        Dim intN As Integer
        Dim tRps As Double
        Dim tEL As Double
        Dim LatPTEST As Double

        ' DR_SIDE = -1 writes the left springs (SpLI/SpLJ), and any other value writes the right
        ' springs. Both branches run the same steps.
        If DR_SIDE = -1 Then
            MyW.SpLI(0).Sa(MyN) = spoi(0)
            MyW.SpLJ(0).Sa(MyN) = spoj(0)

            intN = MyW.Nd

            For i = 1 To intN
                ' Rps is cumulative by node, so its step gives the resultant added over segment i.
                ' Negative steps count as zero, and then spoi(i) and spoj(i) keep their incoming
                ' values but are still written back.
                tRps = Max(Rps(i) - Rps(i - 1), 0)

                If tRps > 0 Then
                    tEL = MyW.RES.EL(i - 1) - MyW.RES.EL(i)
                    ' The bottom pressure is chosen so the trapezoid starting from spoj(i - 1) at
                    ' the top has area tRps over height tEL. For example, tRps = 30, tEL = 2 and
                    ' spoj(i - 1) = 10 give spoi(i) = 30 - 10 = 20, and (10 + 20) / 2 * 2 = 30.
                    spoi(i) = Max(tRps * 2 / tEL - spoj(i - 1), 0)

                    If MyW.SpLI(i).SoilIndex(MyN) = MyW.SpLJ(i).SoilIndex(MyN) Then
                        spoj(i) = spoi(i)
                    Else
                        ' This inverts p = K * s - 2 * c * sqrt(K). The J result is floored at
                        ' zero.
                        LatPTEST = (spoi(i) + 2 * MyW.SpLI(i).c(MyN) * Sqrt(tempKPI(i))) / tempKPI(i)
                        spoj(i) = Max(tempKPJ(i) * LatPTEST - 2 * MyW.SpLJ(i).c(MyN) * Sqrt(tempKPJ(i)), 0)
                    End If
                End If

                MyW.SpLI(i).Sa(MyN) = spoi(i)
                MyW.SpLJ(i).Sa(MyN) = spoj(i)
            Next

        Else
            MyW.SpRI(0).Sa(MyN) = spoi(0)
            MyW.SpRJ(0).Sa(MyN) = spoj(0)

            intN = MyW.Nd

            ' Same steps as the left-side branch, applied to the right springs.
            For i = 1 To intN
                tRps = Max(Rps(i) - Rps(i - 1), 0)

                If tRps > 0 Then
                    tEL = MyW.RES.EL(i - 1) - MyW.RES.EL(i)
                    spoi(i) = Max(tRps * 2 / tEL - spoj(i - 1), 0)

                    If MyW.SpRI(i).SoilIndex(MyN) = MyW.SpRJ(i).SoilIndex(MyN) Then
                        spoj(i) = spoi(i)
                    Else
                        LatPTEST = (spoi(i) + 2 * MyW.SpRI(i).c(MyN) * Sqrt(tempKPI(i))) / tempKPI(i)
                        spoj(i) = Max(tempKPJ(i) * LatPTEST - 2 * MyW.SpRJ(i).c(MyN) * Sqrt(tempKPJ(i)), 0)
                    End If
                End If

                MyW.SpRI(i).Sa(MyN) = spoi(i)
                MyW.SpRJ(i).Sa(MyN) = spoj(i)
            Next
        End If
    End Sub

    Public Sub AdjustJsoilSpringActivePressureFromI(ByRef SPI As SoilSpring,
                                             ByRef MyN As Integer, ByRef SPJ As SoilSpring, ByRef KPI As Double, ByRef KPJ As Double)

        Dim tLatPTEST As Double
        If SPI.SoilIndex(MyN) = SPJ.SoilIndex(MyN) Then
            SPJ.Sa(MyN) = SPI.Sa(MyN)
        Else
            tLatPTEST = (SPI.Sa(MyN) + 2 * SPI.c(MyN) * Sqrt(KPI)) / KPI
            SPJ.Sa(MyN) = Max(KPJ * tLatPTEST - 2 * SPJ.c(MyN) * Sqrt(KPJ), 0)
        End If
    End Sub

    ''' <summary>
    ''' Passive counterpart of the active routine. It inverts p = K * s + 2 * c * sqrt(K) with I's
    ''' values and reapplies it with J's, floored at zero. For example, Sp = 30, KPI = 3 and c = 0
    ''' give s = 10, and KPJ = 2 with c = 1 gives 20 + 2 * 1.414 = 22.83.
    ''' </summary>
    Public Sub AdjustJsoilSpringPassivePressureFromI(ByRef SPI As SoilSpring,
                                                   ByRef MyN As Integer, ByRef SPJ As SoilSpring, ByRef KPI As Double, ByRef KPJ As Double)

        Dim tLatPTEST As Double
        If SPI.SoilIndex(MyN) = SPJ.SoilIndex(MyN) Then
            SPJ.Sp(MyN) = SPI.Sp(MyN)
        Else
            tLatPTEST = (SPI.Sp(MyN) - 2 * SPI.c(MyN) * Sqrt(KPI)) / KPI
            SPJ.Sp(MyN) = Max(KPJ * tLatPTEST + 2 * SPJ.c(MyN) * Sqrt(KPJ), 0)
        End If

    End Sub
#End Region
End Module
