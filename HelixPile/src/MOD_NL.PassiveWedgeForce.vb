' Finds the smallest passive wedge resistance for a point (MyX, MyZ) by trying trial wedge exit
' points along the ground surface on one side of the wall. The scan window is set from the depth
' below the surface, and the step is chosen so the window holds roughly 20 or more trials. Each
' trial calls Rx_Pass_NEW, which returns the total, CV and PK forces. The trial coordinates and
' forces are written into the caller's arrays. The scan keeps the running minima and the location
' of the critical wedge, and it stops early once the surface slope seen from the point becomes
' flat.
Imports HelixPile.MOD_WallResults

Partial Module MOD_NL
    Public Function PassiveWedgeForce_AtXZ(ByVal MyN As Integer, ByVal R_Side As Integer, ByRef GWT As MODwater.GroundWaterStageData, ByRef MyX As Double, ByRef MyZ As Double,
                                           ByRef MyW As WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByRef MyU As Integer,
                                           ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring,
                                           ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean,
                                           ByRef Xwedge() As Double, ByRef Zwedge() As Double, ByRef Fpass() As Double, ByRef Xcrit As Double, ByRef Zcrit As Double, ByRef UseClayPB As Boolean,
                                           ByRef FpassCV() As Double, ByRef FpassPK() As Double, ByRef FpassCVmin As Double, ByRef FpassPKmin As Double, ByRef MyWi As WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        Dim MyC As Integer = Nothing
        Dim R_Max As Integer = 0

        Dim R_Max_CV As Integer = Nothing
        Dim R_Max_PK As Integer = Nothing

        Dim R_min As Double = Nothing
        Dim R_min_CV As Double = Nothing
        Dim R_min_PK As Double = Nothing

        Dim Fp As Double = Nothing
        Dim X0 As Double = Nothing
        Dim GSX As Double = Nothing
        Dim GSZ As Double = Nothing
        Dim SVE As Double = Nothing
        Dim GammaT As Double = Nothing
        Dim FpassCV_temp As Double = Nothing
        Dim FpassPK_temp As Double = Nothing

        Dim theSoil As MODsoils.Soil = Nothing
        Dim GSZ_avg As Double = Nothing
        Dim GSX_avg As Double = Nothing


        Dim UniW As Double = Nothing
        Select Case MyU
            Case 1
                UniW = 1.0 / P3.GeneralInfo.ConvC
            Case Is >= 2
                UniW = 1.0 / P3.GeneralInfo.ConvC
        End Select

        ' The default window runs from 0.95 to 5 times the depth below the surface. When
        ' optimization is on, the stage's own multipliers replace these values.
        Dim FR_User_min As Double = 0.95
        Dim FR_User_max As Double = 5.0
        If MyST.WedgeSettings.UseWedgeOptimization Then
            FR_User_min = MyST.WedgeSettings.Wedge_PASmin
            FR_User_max = MyST.WedgeSettings.Wedge_PASmax
            ' The soil at the point is looked up only when optimization is on, because only the
            ' optimized window uses its friction angle. It stays Nothing otherwise.
            theSoil = SoilAt_XYZ_DS(MyN, MyX, MyZ, DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, False, False, P3.Slabs, P3, 0.0)
        End If

        Dim LeftWaterElev As Double = Nothing
        Dim RightWaterElev As Double = Nothing
        MyST.GetLeftRightWaterElev(LeftWaterElev, RightWaterElev, MyX)
        SVE = Y_SurfaceGeneral(MyN, MyX, DS, P3)
        MyC = -1

        If R_Side = 1 Then 'right side
            ' Example: with a surface 10 above MyZ and no optimization, the trial exits run from
            ' MyX+9.5 to MyX+50.
            GSX = FR_User_min * (SVE - MyZ)
            GSZ = FR_User_max * (SVE - MyZ)

            If MyST.WedgeSettings.UseWedgeOptimization Then
                ' The window is stretched by tan(45° + FR/2) with FR in radians, which is the
                ' passive wedge geometry ratio. For clay soils (SoilType 1) with UseClayPB set,
                ' the peak angle FRpeak is used in place of FR.
                GSX = (SVE - MyZ) * FR_User_min * Math.Tan(Math.PI / 4.0 + theSoil.FR / 2.0)
                GSZ = (SVE - MyZ) * FR_User_max * Math.Tan(Math.PI / 4.0 + theSoil.FR / 2.0)
                If UseClayPB = True Then
                    If theSoil.SoilType = 1 Then
                        GSX = (SVE - MyZ) * FR_User_min * Math.Tan(Math.PI / 4.0 + theSoil.FRpeak / 2.0)
                        GSZ = (SVE - MyZ) * FR_User_max * Math.Tan(Math.PI / 4.0 + theSoil.FRpeak / 2.0)
                    End If
                End If
            End If

            ' These large sentinels are returned unchanged when no trial qualifies.
            R_min = 1.0E+10
            R_min_CV = 1.0E+10
            R_min_PK = 1.0E+10

            Fp = 0.0

            ' The step is capped at 0.5 so a narrow window still gets about 20 trials. Example: a
            ' window of 9.5..50 has a span of 40.5, and 40.5/20 = 2.025, so the step is 0.5 and
            ' there are 82 trials. A zero span, as when the point lies on the surface, falls back
            ' to a step of 0.1.
            GammaT = 0.5
            GammaT = Math.Min(GammaT, Math.Abs(GSZ - GSX) / 20.0)
            If GammaT = 0.0 Then GammaT = 0.1

            ' This counting pass uses exactly the same bounds and step as the fill loop below, so
            ' the arrays can never be overrun. If the point lies above the surface, the window is
            ' reversed and the loop runs zero times. MyC then stays at -1, and ReDim leaves the
            ' arrays empty.
            MyC = -1
            For X0 = MyX + GSX To MyX + GSZ Step GammaT
                MyC = MyC + 1
            Next

            ReDim Xwedge(MyC)
            ReDim Zwedge(MyC)
            ReDim Fpass(MyC)
            ReDim FpassCV(MyC)
            ReDim FpassPK(MyC)

            MyC = -1
            For X0 = MyX + GSX To MyX + GSZ Step GammaT
                ' This is the rise of the surface at X0 above MyZ, divided by the horizontal
                ' distance from the point.
                GSZ_avg = (Y_Surface(MyN, X0, MyST, MyWi, P3, False) - MyZ) / (X0 - MyX)

                Fp = Rx_Pass_NEW(MyN, MyW, GWT, R_Side, MyZ, MyX, X0, MyST, MySTF, MyB, 0.0, GammaT, 0.0, R_Max, MyU,
                                 MySoils, tempUserCode, DS, UseCustomLineMode, UseClayPB, FpassCV_temp, FpassPK_temp, R_Max_CV, R_Max_PK, MyWi, P3)

                ' When the scan stops early, the array entries after this index keep their default
                ' value of 0.
                MyC = MyC + 1
                Xwedge(MyC) = X0
                Zwedge(MyC) = Y_Surface(MyN, X0, MyST, MyWi, P3, False)
                Fpass(MyC) = Fp
                FpassCV(MyC) = FpassCV_temp
                FpassPK(MyC) = FpassPK_temp

                ' A trial counts only if R_Max is above 1 after the call. R_Max is reset to 1
                ' after each accepted trial. The minimum is clamped at zero. Xcrit and Zcrit
                ' change only when a trial is accepted, so otherwise they keep the caller's
                ' values.
                If Fp < R_min And R_Max > 1 Then
                    R_min = Fp
                    R_min = Math.Max(R_min, 0.0)
                    R_Max = 1
                    Xcrit = X0
                    Zcrit = Zwedge(MyC)
                End If

                ' The CV and PK minima are tracked independently of the total. They use their own
                ' qualifier flags and do not move Xcrit or Zcrit.
                If FpassCV_temp < R_min_CV And R_Max_CV > 1 Then
                    R_min_CV = FpassCV_temp
                    R_min_CV = Math.Max(R_min_CV, 0.0)
                End If

                If FpassPK_temp < R_min_PK And R_Max_PK > 1 Then
                    R_min_PK = FpassPK_temp
                    R_min_PK = Math.Max(R_min_PK, 0.0)
                End If

                ' The scan stops once the surface, seen from the point, is flatter than a 0.25
                ' slope. It also stops on an infinite ratio, which comes from X0 equal to MyX.
                If GSZ_avg < 0.25 OrElse Double.IsInfinity(GSZ_avg) Then
                    GoTo ExitLoop
                End If
            Next
ExitLoop:
            ' These minima remain at 1e10 if no trial qualified.
            FpassCVmin = R_min_CV
            FpassPKmin = R_min_PK
            PassiveWedgeForce_AtXZ = R_min

        ElseIf R_Side = -1 Then 'left side
            ' This branch mirrors the right side. The offsets are negated, so the exits lie to the
            ' left of MyX and the loops count down.
            GSX = (-1) * FR_User_min * (SVE - MyZ)
            GSZ = (-1) * FR_User_max * (SVE - MyZ)

            If MyST.WedgeSettings.UseWedgeOptimization Then
                GSX = -(SVE - MyZ) * FR_User_min * Math.Tan(Math.PI / 4.0 + theSoil.FR / 2.0)
                GSZ = -(SVE - MyZ) * FR_User_max * Math.Tan(Math.PI / 4.0 + theSoil.FR / 2.0)
                If UseClayPB = True Then
                    If theSoil.SoilType = 1 Then
                        GSX = -(SVE - MyZ) * FR_User_min * Math.Tan(Math.PI / 4.0 + theSoil.FRpeak / 2.0)
                        GSZ = -(SVE - MyZ) * FR_User_max * Math.Tan(Math.PI / 4.0 + theSoil.FRpeak / 2.0)
                    End If
                End If
            End If

            R_min = 1.0E+10
            R_min_CV = 1.0E+10
            R_min_PK = 1.0E+10

            Fp = 0.0

            GammaT = 0.5
            GammaT = Math.Min(GammaT, Math.Abs(GSZ - GSX) / 20.0)
            If GammaT = 0.0 Then GammaT = 0.1

            MyC = -1
            ' The step is negative because GSX is above GSZ here. An inverted window again gives
            ' zero trials and empty arrays.
            For X0 = MyX + GSX To MyX + GSZ Step -GammaT
                MyC = MyC + 1
            Next

            ReDim Xwedge(MyC)
            ReDim Zwedge(MyC)
            ReDim Fpass(MyC)
            ReDim FpassCV(MyC)
            ReDim FpassPK(MyC)

            MyC = -1
            For X0 = MyX + GSX To MyX + GSZ Step -GammaT
                ' The distance is taken as MyX - X0 so that it stays positive on this side.
                GSX_avg = (Y_Surface(MyN, X0, MyST, MyWi, P3, False) - MyZ) / (MyX - X0)

                Fp = Rx_Pass_NEW(MyN, MyW, GWT, R_Side, MyZ, MyX, X0, MyST, MySTF, MyB, 0.0, GammaT, 0.0, R_Max, MyU,
                                 MySoils, tempUserCode, DS, UseCustomLineMode, UseClayPB, FpassCV_temp, FpassPK_temp, R_Max_CV, R_Max_PK, MyWi, P3)

                MyC = MyC + 1
                Xwedge(MyC) = X0
                Zwedge(MyC) = Y_Surface(MyN, X0, MyST, MyWi, P3, False)
                Fpass(MyC) = Fp
                FpassCV(MyC) = FpassCV_temp
                FpassPK(MyC) = FpassPK_temp

                If Fp < R_min And R_Max > 1 Then

                    R_min = Fp
                    R_min = Math.Max(R_min, 0.0)
                    R_Max = 1
                    Xcrit = X0
                    Zcrit = Zwedge(MyC)

                End If

                If FpassCV_temp < R_min_CV And R_Max_CV > 1 Then
                    R_min_CV = FpassCV_temp
                    R_min_CV = Math.Max(R_min_CV, 0.0)
                End If

                If FpassPK_temp < R_min_PK And R_Max_PK > 1 Then
                    R_min_PK = FpassPK_temp
                    R_min_PK = Math.Max(R_min_PK, 0.0)
                End If

                ' The flatness cutoff on this side is 0.2, not the 0.25 used on the right.
                If GSX_avg < 0.2 OrElse Double.IsInfinity(GSX_avg) Then
                    GoTo ExitLoop2
                End If
            Next
' The left-side results are handed out in the same way as the right side.
ExitLoop2:
            FpassCVmin = R_min_CV
            FpassPKmin = R_min_PK
            PassiveWedgeForce_AtXZ = R_min
        End If

    End Function
End Module
