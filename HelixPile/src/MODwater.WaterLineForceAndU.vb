' Computes pore water pressure at a point for a construction stage and integrates it along a
' straight line by the trapezoidal rule, giving the water force on that line and, in some
' overloads, the elevation where that force acts. Each Water_LineF variant samples its matching
' Water_UatXYZ overload at evenly spaced points from (X1,Y1) to (X2,Y2), so the pressure rules
' live only in Water_UatXYZ. Water_UatXYZ checks pore pressure lines first, then falls back to
' hydrostatic head, custom surfaces, flow nets or custom profiles, depending on the stage's water
' mode. Water_between_two_points splits a vertical interval at the ground and the water table,
' uses closed-form triangles and trapezoids above ground, and uses numerical integration below it.
' Most failures are caught and turned into a result of 0.
Partial Module MODwater

    ''' <summary>
    ''' Wall-aware line integral: each point is evaluated with the wall, wall results and 3D section
    ''' data, so mode-dependent rules such as the wall-side split and flow nets apply. Each pressure
    ''' is computed once, giving Ndiv+1 evaluations in total.
    ''' </summary>
    Public Function Water_LineF(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyW As WallInstance, ByRef MyST As Stage, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal DX As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS1 As DesignSection, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep, ByRef MySTF As Stage) As Double
        Dim Ndiv As Integer
        Dim I As Integer
        Dim DL As Double = System.Math.Sqrt(Math.Pow(X1 - X2, 2) + Math.Pow(Y1 - Y2, 2))
        Dim Udis As Double = 0
        Try
            ' The segment count rounds up from length/step, so segments never exceed DX by much.
            ' For example, DL = 2 and DX = 0.5 give CInt(5) = 5 segments of 0.4. If DX = 0, the
            ' division gives infinity or NaN, CInt throws, and the Catch returns 0.
            Ndiv = CInt(DL / DX + 1)
            If Ndiv = 0 Then I = I
            Dim DSEG As Double = DL / Ndiv
            Dim MSLOP As Double
            Dim DX1, DY1, UAT1, UAT2, YEND, XEND As Double
            'begin
            Dim XP As Double = X1
            Dim YP As Double = Y1
            ' The start-point pressure seeds the first trapezoid. After that, each end pressure is
            ' carried forward as the next start pressure.
            UAT1 = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, XP, YP, 0, MyU, MyI, DS1, Wres, P3)
            'step through the points
            If X1 = X2 And Y1 <> Y2 Then
                'vertical line
                DX1 = Y2 - Y1
                'the x remains the same
                XEND = XP
                ' DSEG takes the sign of the direction, so the loop can walk downward as well as
                ' upward. The integral uses Abs(DSEG), so the force is positive either way.
                DSEG = DSEG * (Y2 - Y1) / System.Math.Abs(Y2 - Y1)
                For I = 1 To Ndiv
                    'calculate the next point
                    YEND = YP + DSEG
                    UAT2 = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, XEND, YEND, 0, MyU, MyI, DS1, Wres, P3)
                    'calculate the integral and add
                    Udis += (UAT2 + UAT1) * System.Math.Abs(DSEG) / 2
                    'assign the next point to be the start
                    YP = YEND
                    ' Carrying the end value forward avoids a second call at the same point.
                    UAT1 = UAT2
                Next I
            ElseIf Y1 = Y2 And X1 <> X2 Then
                'horizontal
                DX1 = X2 - X1
                YEND = YP
                DSEG = DSEG
                For I = 1 To Ndiv
                    ' X advances incrementally from XP by an equal step, while Y stays fixed at
                    ' Y1.
                    XEND = XP + DX1 / Ndiv
                    UAT2 = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, XEND, YEND, 0, MyU, MyI, DS1, Wres, P3)
                    ' DSEG is already the positive horizontal step length here, since DL equals
                    ' |X2-X1|.
                    Udis += (UAT2 + UAT1) * DSEG / 2
                    XP = XEND
                    UAT1 = UAT2
                Next I
            ElseIf X1 <> X2 And Y1 <> Y2 Then
                MSLOP = (Y2 - Y1) / (X2 - X1)
                DX1 = X2 - X1
                For I = 1 To Ndiv
                    ' On the sloped branch, points are recomputed from X1 rather than accumulated,
                    ' so rounding drift does not pile up. DSEG is the true segment length along
                    ' the slope.
                    XEND = X1 + I * DX1 / Ndiv
                    YEND = Y1 + MSLOP * (XEND - X1)
                    UAT2 = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, XEND, YEND, 0, MyU, MyI, DS1, Wres, P3)
                    ' Trapezoid area is the mean of the two end pressures times the segment
                    ' length. For example, pressures 10 and 14 over 0.4 add 4.8.
                    Udis += (UAT2 + UAT1) * DSEG / 2
                    XP = XEND
                    YP = YEND
                    UAT1 = UAT2
                Next I
            Else
                ' A zero-length line (both endpoints equal) carries no force.
                Udis = 0
            End If
        Catch ex As Exception
            ' Any exception thrown during sampling discards the partial sum and yields 0.
            Udis = 0
        End Try
        Return Udis

    End Function
    ''' <summary>
    ''' Same stepping as the wall-aware overload, but it calls the simpler Water_UatXYZ, which works
    ''' only from the stage's groundwater data and the design section. MyST is passed as both stage
    ''' arguments.
    ''' </summary>
    Public Function Water_LineF(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyST As Stage, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal DX As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS1 As DesignSection) As Double
        Dim Ndiv As Integer
        Dim I As Integer
        Dim DL As Double = System.Math.Sqrt(Math.Pow(X1 - X2, 2) + Math.Pow(Y1 - Y2, 2))
        Dim Udis As Double = 0
        Try
            Ndiv = CInt(DL / DX + 1)
            If Ndiv = 0 Then I = I
            Dim DSEG As Double = DL / Ndiv
            Dim MSLOP As Double
            Dim DX1, DY1, UAT1, UAT2, YEND, XEND As Double
            'begin
            Dim XP As Double = X1
            Dim YP As Double = Y1
            ' Only X and Y matter to the called overload. The Z argument of 0 is not read there.
            UAT1 = Water_UatXYZ(MyN, GWT, MyST, MyST, XP, YP, 0, MyU, MyI, DS1)
            'step through the points
            If X1 = X2 And Y1 <> Y2 Then
                'vertical line
                DX1 = Y2 - Y1
                'the x remains the same
                XEND = XP
                DSEG = DSEG * (Y2 - Y1) / System.Math.Abs(Y2 - Y1)
                For I = 1 To Ndiv
                    'calculate the next point
                    YEND = YP + DSEG
                    UAT2 = Water_UatXYZ(MyN, GWT, MyST, MyST, XEND, YEND, 0, MyU, MyI, DS1)
                    'calculate the integral and add
                    Udis += (UAT2 + UAT1) * System.Math.Abs(DSEG) / 2
                    'assign the next point to be the start
                    YP = YEND
                    UAT1 = UAT2
                Next I
            ElseIf Y1 = Y2 And X1 <> X2 Then
                'horizontal
                DX1 = X2 - X1
                YEND = YP
                DSEG = DSEG
                For I = 1 To Ndiv
                    XEND = XP + DX1 / Ndiv
                    UAT2 = Water_UatXYZ(MyN, GWT, MyST, MyST, XEND, YEND, 0, MyU, MyI, DS1)
                    Udis += (UAT2 + UAT1) * DSEG / 2
                    XP = XEND
                    UAT1 = UAT2
                Next I
            ElseIf X1 <> X2 And Y1 <> Y2 Then
                MSLOP = (Y2 - Y1) / (X2 - X1)
                DX1 = X2 - X1
                For I = 1 To Ndiv
                    XEND = X1 + I * DX1 / Ndiv
                    YEND = Y1 + MSLOP * (XEND - X1)
                    UAT2 = Water_UatXYZ(MyN, GWT, MyST, MyST, XEND, YEND, 0, MyU, MyI, DS1)
                    Udis += (UAT2 + UAT1) * DSEG / 2
                    XP = XEND
                    YP = YEND
                    UAT1 = UAT2
                Next I
            Else
                Udis = 0
            End If
        Catch ex As Exception
            Udis = 0
        End Try
        Return Udis

    End Function
    ''' <summary>
    ''' Convenience form for a vertical line at X1 from Y1 to Y2. It takes the groundwater data,
    ''' stage and unit system for stage MyN from DS itself.
    ''' </summary>
    Public Function Water_LineF(ByVal MyN As Integer, ByVal X1 As Double, ByVal Y1 As Double, ByVal Y2 As Double, ByVal DX As Double, ByRef DS As DesignSection, ByRef MyI As ProjectInformation) As Double
        Return Water_LineF(MyN, DS.Stages(MyN).Water, DS.Stages(MyN), X1, Y1, X1, Y2, DX, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS)
    End Function
    ''' <summary>
    ''' Vertical-line form that first finds which wall's staging contains X1. Pressures are then
    ''' evaluated against that wall's stage and results.
    ''' </summary>
    Public Function Water_LineF(ByVal MyN As Integer, ByVal X1 As Double, ByVal Y1 As Double, ByVal Y2 As Double, ByVal DX As Double, ByRef DS As DesignSection, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double
        Dim WallIndex As Integer = DS.GetWallIndexAtX(X1)
        ' The flow-net and custom-profile stage (MySTF) always comes from staging 0, while the
        ' water levels come from the wall found at X1.
        Return Water_LineF(MyN, DS.Staging(WallIndex).S(MyN).Water, DS.Staging(WallIndex).MyWall, DS.Staging(WallIndex).S(MyN), X1, Y1, X1, Y2, DX, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, DS.Staging(WallIndex).Wres, P3, DS.Staging(0).S(MyN))
    End Function
    ''' <summary>
    ''' Pressure at (X, Y) for one stage, with Y as the elevation; Z is not read. Later rules
    ''' overwrite earlier ones: hydrostatic first, then the custom surface, then the mode 4 profile.
    ''' </summary>
    Public Function Water_UatXYZ(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyST As Stage, ByRef MySTF As Stage, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection) As Double
        Dim UU As Double
        Dim UA, UW As Double
        Dim I As Integer
        Try
            ' Pore pressure lines take precedence and return immediately. If that lookup throws,
            ' the code falls through to the hydrostatic rules.
            If GWT.UsePorePressureLines Then
                UA = DS.PorePressureLines(0).ReturnWaterUAtXZ(MyN, X, Y, DS, DS.PorePressureLines, 0)
                Return UA
            End If
        Catch ex As Exception

        End Try
        ' UW divides the result to convert units. Unit system 1 uses 1000, any system above 1 uses
        ' 1/ConvG, and 0 or negative values keep the default of 1000.
        UW = 1000
        Select Case MyU
            Case 1
                UW = 1000        'kPa
            Case Is > 1
                UW = 1 / MyI.ConvG
        End Select
        ' Hydrostatic pressure is head below the water level times DS.Water.g / UW, and it is
        ' clamped to 0 above the water. For example, water level 10, Y = 6 and unit system 1 give
        ' 4 × g / 1000.
        UA = Math.Max(GWT.Z - Y, 0) * DS.Water.g / UW
        Try
            ' A custom water surface replaces the flat level with its height at X. The same clamp
            ' and unit factor apply.
            If GWT.UseCustomSurface Then
                UA = GWT.CustomSurface.Y_Surface(X)
                UA = Math.Max(UA - Y, 0) * DS.Water.g / UW
            End If
        Catch ex As Exception

        End Try

        ' In mode 4, a pressure profile with at least two points overrides everything above, using
        ' elevation Y only.
        If GWT.Mode = 4 Then
            If MyST.UPRESSL IsNot Nothing Then
                If MyST.UPRESSL.PT.Count > 1 Then
                    UA = MyST.UPRESSL.ReturnPressureAtElevation(Y)
                End If
            End If
        End If

        Return UA
    End Function
    ''' <summary>
    ''' Same rules as the overload above, but every input is read from DS.Stages(MyN). The third
    ''' coordinate (Z) is the elevation, and Y is not read.
    ''' </summary>
    Public Function Water_UatXYZ(ByVal MyN As Integer, ByRef DS As DesignSection, ByVal X As Double, ByVal Z As Double, ByVal Y As Double, ByRef MyI As ProjectInformation) As Double
        Dim UU As Double
        Dim UA, UW As Double
        Dim I As Integer
        Try
            If DS.Stages(MyN).Water.UsePorePressureLines Then
                UA = DS.PorePressureLines(0).ReturnWaterUAtXZ(MyN, X, Z, DS, DS.PorePressureLines, 0)
                Return UA
            End If
        Catch ex As Exception

        End Try
        UW = 1000
        Select Case DS.ProjectInfo.UnitSystem
            Case 1
                UW = 1000        'kPa
            Case Is > 1
                UW = 1 / MyI.ConvG
        End Select
        ' Uses the project's unit system directly instead of a passed-in code. For example, water
        ' level Z_w = 3 and Z = 1 give 2 × g / UW.
        UA = Math.Max(DS.Stages(MyN).Water.Z - Z, 0) * DS.Water.g / UW

        Try
            If DS.Stages(MyN).Water.UseCustomSurface Then
                UA = DS.Stages(MyN).Water.CustomSurface.Y_Surface(X)
                UA = Math.Max(UA - Z, 0) * DS.Water.g / UW
            End If
        Catch ex As Exception

        End Try

        If DS.Stages(MyN).Water.Mode = 4 Then
            If DS.Stages(MyN).UPRESSL IsNot Nothing Then
                If DS.Stages(MyN).UPRESSL.PT.Count > 1 Then
                    UA = DS.Stages(MyN).UPRESSL.ReturnPressureAtElevation(Z)
                End If
            End If
        End If

        Return UA
    End Function
    ''' <summary>
    ''' Wall-aware pressure at (X, Y), dispatched on the stage's water mode. The unit weight comes
    ''' from DS.Staging(0), and Z is not read.
    ''' </summary>
    Public Function Water_UatXYZ(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyW As WallInstance, ByRef MyST As Stage, ByRef MySTF As Stage, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double
        Dim UU As Double
        Dim UA, UW As Double
        Dim I As Integer
        ' The pore-pressure-line lookup runs only when the list exists and has entries. Otherwise,
        ' or on an exception, the mode rules below decide.
        If MyST.Water.UsePorePressureLines Then
            Try
                If DS.PorePressureLines IsNot Nothing Then
                    If DS.PorePressureLines.Count > 0 Then
                        UA = DS.PorePressureLines(0).ReturnWaterUAtXZ(MyN, X, Y, DS, DS.PorePressureLines, 0)
                        Return UA
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        UW = 1000
        Select Case MyU
            Case 1
                UW = 1000        'kPa
            Case Is > 1
                UW = 1 / MyI.ConvG
        End Select
        ' The wall's right face is the wall X plus its section width from the 3D data. Points at
        ' or beyond it count as the excavation side.
        Dim Xwall As Double = MyW.X + P3.WallSections(MyW.MyWallIndex).GetSectionWidth
        ' Modes 1 and 2 share identical logic. The excavation side uses Zexc and the retained side
        ' uses Z.
        Select Case MyST.Water.Mode
            Case 1
                ' For example, with Xwall = 5.3, the point X = 5.3 already uses the excavation
                ' level Zexc.
                If X >= Xwall Then
                    UU = Math.Max(MyST.Water.Zexc - Y, 0) * DS.Staging(0).Water.g / UW
                Else
                    UU = Math.Max(MyST.Water.Z - Y, 0) * DS.Staging(0).Water.g / UW
                End If
                Try
                    If MyST.Water.UseCustomSurface Then
                        UU = MyST.Water.CustomSurface.Y_Surface(X)
                        UU = Math.Max(UU - Y, 0) * DS.Staging(0).Water.g / UW
                    End If
                Catch ex As Exception

                End Try
            Case 2
                If X >= Xwall Then
                    UU = Math.Max(MyST.Water.Zexc - Y, 0) * DS.Staging(0).Water.g / UW
                Else
                    UU = Math.Max(MyST.Water.Z - Y, 0) * DS.Staging(0).Water.g / UW
                End If
                Try
                    If MyST.Water.UseCustomSurface Then
                        UU = MyST.Water.CustomSurface.Y_Surface(X)
                        UU = Math.Max(UU - Y, 0) * DS.Staging(0).Water.g / UW
                    End If
                Catch ex As Exception

                End Try
            ' Modes 3 and 8 read pore pressure from MySTF's flow net, which must already be
            ' calculated. Otherwise they return 0, and a failing lookup also gives 0.
            Case 3, 8
                If MySTF.FlowNetIsCalculated Then
                    Try
                        UU = U_FlowNetXYZ(MyN, MySTF.Pwp, MyW, GWT, X, Y, MyU, MyI, DS.Staging(0).Water)
                    Catch ex As Exception
                        UU = 0
                    End Try
                Else
                    UU = 0
                End If
            ' In mode 7, UU is never assigned and stays at its default of 0. Modes not listed here
            ' also return 0.
            Case 7
                If MySTF.FlowNetIsCalculated Then

                End If
            ' Mode 4 interpolates the custom pressure definition held in the wall results for
            ' MySTF. An error gives 0.
            Case 4
                Try
                    UU = Water_Custom_UatXZ(MyN, Wres, MySTF, X, Y)
                Catch ex As Exception
                    UU = 0
                End Try

        End Select
        UA = UU
        Return UA
    End Function
    ''' <summary>
    ''' Variant that takes a wall object R in place of 3D data. The wall face is a fixed 0.1 right
    ''' of the wall X, and it can be adjusted by an elevation search on R.
    ''' </summary>
    Public Function Water_UatXYZ(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyW As WallInstance, ByRef MyST As Stage, ByRef MySTF As Stage, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef Wres As WallResults, ByRef R As RT_Wall) As Double
        Dim UU As Double
        Dim UA, UW As Double
        Dim I As Integer
        If MyST.Water.UsePorePressureLines Then
            Try
                ' A missing pore-pressure-line list permanently switches the stage's flag off, so
                ' later calls skip this branch. A thrown lookup also jumps to the mode rules.
                If DS.PorePressureLines Is Nothing Then
                    MyST.Water.UsePorePressureLines = False
                    GoTo L99
                End If
                UA = DS.PorePressureLines(0).ReturnWaterUAtXZ(MyN, X, Y, DS, DS.PorePressureLines, 0)
            Catch ex As Exception
                GoTo L99
            End Try
            Return UA
        End If
L99:
        UW = 1000
        Select Case MyU
            Case 1
                UW = 1000        'kPa
            Case Is > 1
                UW = 1 / MyI.ConvG
        End Select
        ' Xwall is both the default face position and a ByRef output of the limit search below. It
        ' is restored when X lies between the returned limits.
        Dim Xwall As Double = MyW.X + 0.1
        Dim XRT, ELsearc As Double
        Select Case MyST.Water.Mode
            Case 1
                'go fing left and right at elevation
                If Find_RT_Xlimits_AtEL(R, Y, XRT, Xwall) Then
                    If X > XRT And X < Xwall Then
                        Xwall = MyW.X + 0.1
                    End If
                End If
                ' After the search, the same Zexc/Z split is used as in the 3D overload.
                If X >= Xwall Then
                    UU = Math.Max(MyST.Water.Zexc - Y, 0) * DS.Staging(0).Water.g / UW
                Else
                    UU = Math.Max(MyST.Water.Z - Y, 0) * DS.Staging(0).Water.g / UW

                End If
                Try
                    If MyST.Water.UseCustomSurface Then
                        UU = MyST.Water.CustomSurface.Y_Surface(X)
                        UU = Math.Max(UU - Y, 0) * DS.Staging(0).Water.g / UW
                    End If
                Catch ex As Exception

                End Try
            Case 2
                'go fing left and right at elevation
                If Find_RT_Xlimits_AtEL(R, Y, XRT, Xwall) Then
                    If X > XRT And X < Xwall Then
                        Xwall = MyW.X + 0.1
                    End If
                End If
                If X >= Xwall Then
                    UU = Math.Max(MyST.Water.Zexc - Y, 0) * DS.Staging(0).Water.g / UW
                Else
                    UU = Math.Max(MyST.Water.Z - Y, 0) * DS.Staging(0).Water.g / UW
                End If
                Try
                    If MyST.Water.UseCustomSurface Then
                        UU = MyST.Water.CustomSurface.Y_Surface(X)
                        UU = Math.Max(UU - Y, 0) * DS.Staging(0).Water.g / UW
                    End If
                Catch ex As Exception

                End Try
            ' Only mode 3 uses the flow net here, while modes 8 and 7 fall through to 0.
            Case 3
                If MySTF.FlowNetIsCalculated Then
                    Try
                        UU = U_FlowNetXYZ(MyN, MySTF.Pwp, MyW, GWT, X, Y, MyU, MyI, DS.Staging(0).Water)
                    Catch ex As Exception
                        UU = 0
                    End Try
                Else
                    UU = 0
                End If
            Case 4
                Try
                    UU = Water_Custom_UatXZ(MyN, Wres, MySTF, X, Y)
                Catch ex As Exception
                    UU = 0
                End Try

        End Select
        UA = UU
        Return UA
    End Function
    ''' <summary>
    ''' Horizontal water force per unit width on the vertical interval yb..yt at xs, with the force
    ''' elevation returned in F_Elev. The ground and water table at xs decide how each part is
    ''' computed.
    ''' </summary>
    Public Function Water_between_two_points(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef xs As Double, ByVal yb As Double, ByVal yt As Double, ByRef F_Elev As Double) As Double
        Dim i As Integer = 0
        Dim Yground As Double = Y_SurfaceGeneral(MyN, xs, DS)
        Dim ZWT As Double = Water_EL(MyN, xs, DS, i)
        ' Conv2 turns head into pressure with the project conversion, unlike the UW division used
        ' in Water_UatXYZ.
        Dim Conv2 As Double = DS.Water.g * DS.ProjectInfo.ConvG
        Dim Us1 As Double = 0, Us2 As Double, Us3 As Double, Force1 As Double, Force2 As Double, Force3 As Double, Est As Double, Est2 As Double
        ' Endpoints are swapped so that yt is never below yb.
        If yt < yb Then
            Dim Tmp As Double = yt
            yt = yb
            yb = Tmp
        End If
        ' An interval entirely above the water table has no water force, and F_Elev is left
        ' unchanged.
        If yb > ZWT Then
            Return 0
        End If
        ' The interval crosses the water table, so only yb..ZWT carries pressure.
        If yt > ZWT Then
            ' Free water (the base is at or above ground) forms a triangle. For example, ZWT = 5
            ' and yb = 2 give a base pressure of 3·Conv2, a force of 4.5·Conv2 and F_Elev = 3.
            If yb >= Yground Then
                Force1 = (ZWT - yb) * Conv2
                F_Elev = yb + ((ZWT - yb) / 3)
                Us1 = Force1 * (ZWT - yb) / 2
            ElseIf Yground > ZWT Then
                ' With ground above the water table, the whole wet part is in soil, so it is
                ' integrated numerically in 0.1 steps.
                Us1 = Water_LineF_and_F_Elevation(MyN, xs, yb, ZWT, 0.1, DS, DS.ProjectInfo, F_Elev)
            Else
                ' Water stands above ground: there is a closed-form triangle from ground to ZWT
                ' plus an integral from yb to ground. The two elevations are combined as a
                ' force-weighted average.
                Force1 = (ZWT - Yground) * Conv2 * (ZWT - Yground) / 2
                Est = Yground + ((ZWT - Yground) / 3)
                Us2 = Water_LineF_and_F_Elevation(MyN, xs, yb, Yground, 0.1, DS, DS.ProjectInfo, Est2)
                ' The weighted average would divide by zero, so a zero total force returns 0 with
                ' F_Elev = 0.
                If (Force1 + Us2) <> 0 Then
                    F_Elev = ((Est * Force1) + (Est2 * Us2)) / (Force1 + Us2)
                    Us1 = Force1 + Us2
                Else
                    Us1 = 0
                    F_Elev = 0
                End If
            End If
        Else
            ' The whole interval is below the water table.
            If yb >= Yground Then
                'trapazoid
                Force1 = (ZWT - yt) * Conv2
                ' For example, with ZWT = 10, yt = 6 and yb = 2, pressures are 4·Conv2 and 8·Conv2
                ' and the force is 24·Conv2. The trapezoid centroid gives F_Elev.
                Force2 = (ZWT - yb) * Conv2
                Us1 = (Force1 + Force2) * (yt - yb) / 2
                Find_Centroid_TrapezoidVals(xs, yt, xs, Force1, yb, Force2, xs, F_Elev)
            ElseIf Yground > ZWT Then
                ' Ground above the water table means the whole interval is in soil and is
                ' integrated in 0.1 steps.
                Us1 = Water_LineF_and_F_Elevation(MyN, xs, yb, yt, 0.1, DS, DS.ProjectInfo, F_Elev)
            Else
                ' Ground lies inside the interval. A free-water trapezoid from ground up to yt is
                ' combined with the soil integral from yb to ground.
                Dim Fyt = (ZWT - yt) * Conv2
                Dim Fyb = (ZWT - Yground) * Conv2
                Force1 = (Fyt + Fyb) * (yt - Yground) / 2
                Find_Centroid_TrapezoidVals(xs, yt, xs, Fyt, Yground, Fyb, xs, Est)
                Us2 = Water_LineF_and_F_Elevation(MyN, xs, yb, Yground, 0.1, DS, DS.ProjectInfo, Est2)
                ' Same zero-force guard as the crossing case.
                If (Force1 + Us2) <> 0 Then
                    F_Elev = ((Est * Force1) + (Est2 * Us2)) / (Force1 + Us2)
                    Us1 = Force1 + Us2
                Else
                    Us1 = 0
                    F_Elev = 0
                End If
            End If
        End If
        Return Us1
    End Function
    ''' <summary>
    ''' Same trapezoidal integration as the simple Water_LineF, but it also returns F_Elev. F_Elev
    ''' is taken from a trapezoid built on only the start and end pressures, so any curvature in
    ''' between does not affect it.
    ''' </summary>
    Public Function Water_LineF_and_F_Elevation(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyST As Stage, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal DX As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS1 As DesignSection, ByRef F_Elev As Double) As Double
        Dim Ndiv As Integer
        Dim I As Integer
        Dim DL As Double = System.Math.Sqrt(Math.Pow(X1 - X2, 2) + Math.Pow(Y1 - Y2, 2))
        Dim Udis As Double = 0
        Try
            Ndiv = CInt(DL / DX + 1)
            If Ndiv = 0 Then I = I
            Dim DSEG As Double = DL / Ndiv
            Dim MSLOP As Double
            Dim DX1, DY1, UAT1, UAT2, UAT3, YEND, XEND As Double
            'begin
            Dim XP As Double = X1
            Dim YP As Double = Y1
            ' UAT1 keeps the start pressure for the centroid, while UAT2 and UAT3 carry the
            ' running pair.
            UAT1 = Water_UatXYZ(MyN, GWT, MyST, MyST, XP, YP, 0, MyU, MyI, DS1)
            ' UAT2 starts equal to UAT1, so the first segment begins at the start point.
            UAT2 = UAT1
            'step through the points
            If X1 = X2 And Y1 <> Y2 Then
                'vertical line
                DX1 = Y2 - Y1
                'the x remains the same
                XEND = XP
                DSEG = DSEG * (Y2 - Y1) / System.Math.Abs(Y2 - Y1)
                For I = 1 To Ndiv
                    'calculate the next point
                    YEND = YP + DSEG
                    UAT3 = Water_UatXYZ(MyN, GWT, MyST, MyST, XEND, YEND, 0, MyU, MyI, DS1)
                    'calculate the integral and add
                    Udis += (UAT3 + UAT2) * System.Math.Abs(DSEG) / 2
                    'assign the next point to be the start
                    YP = YEND
                    UAT2 = UAT3
                Next I
            ElseIf Y1 = Y2 And X1 <> X2 Then
                'horizontal
                DX1 = X2 - X1
                YEND = YP
                DSEG = DSEG
                For I = 1 To Ndiv
                    XEND = XP + DX1 / Ndiv
                    UAT3 = Water_UatXYZ(MyN, GWT, MyST, MyST, XEND, YEND, 0, MyU, MyI, DS1)
                    Udis += (UAT3 + UAT2) * DSEG / 2
                    XP = XEND
                    UAT2 = UAT3
                Next I
            ElseIf X1 <> X2 And Y1 <> Y2 Then
                MSLOP = (Y2 - Y1) / (X2 - X1)
                DX1 = X2 - X1
                For I = 1 To Ndiv
                    XEND = X1 + I * DX1 / Ndiv
                    YEND = Y1 + MSLOP * (XEND - X1)
                    UAT3 = Water_UatXYZ(MyN, GWT, MyST, MyST, XEND, YEND, 0, MyU, MyI, DS1)
                    Udis += (UAT3 + UAT2) * DSEG / 2
                    XP = XEND
                    YP = YEND
                    UAT2 = UAT3
                Next I
            Else
                Udis = 0
            End If
            ' The centroid runs after every branch. For a zero-length line, UAT3 keeps its default
            ' of 0.
            Find_Centroid_TrapezoidVals(X1, Y1, X2, UAT1, Y2, UAT3, X1, F_Elev)
        Catch ex As Exception
            ' On an exception, the force is 0, and F_Elev keeps whatever value it had before the
            ' failure.
            Udis = 0
        End Try
        Return Udis

    End Function
    ''' <summary>
    ''' Vertical-line convenience form at X1 from Y1 to Y2. It reads stage MyN's water data from DS
    ''' and passes the unit system through.
    ''' </summary>
    Public Function Water_LineF_and_F_Elevation(ByVal MyN As Integer, ByVal X1 As Double, ByVal Y1 As Double, ByVal Y2 As Double, ByVal DX As Double, ByRef DS As DesignSection, ByRef MyI As ProjectInformation, ByRef F_Elev As Double) As Double
        Return Water_LineF_and_F_Elevation(MyN, DS.Stages(MyN).Water, DS.Stages(MyN), X1, Y1, X1, Y2, DX, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, F_Elev)
    End Function

End Module
