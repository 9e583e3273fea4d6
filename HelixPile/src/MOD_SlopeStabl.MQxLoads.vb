' Works out how external loads act on a trial sliding surface. Vehicle wheels and uniform area
' surcharges are spread onto slices as a vertical surcharge, QsurY, per unit transverse width.
' Line loads, strip surcharges, footings, point loads, vehicles and area surcharges are turned
' into moments about a slope point SLP. MQX_Loads totals the line-load and strip moments, and
' MQx_Vehicle reuses MQx_PointLoad for each wheel. Several methods clamp the stage index to the
' last IsActive entry. A seismic moment from slice weights and a sum of support resisting moments
' are also provided.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Math
Imports System.Collections.Generic
Imports OpenTK
Imports System.Linq

Partial Module MOD_SlopeStabl
Partial Public Class SlidingSurface
#Region "Loads"

    ''' <summary>
    ''' Adds each wheel's share of the vehicle's axle loads to the QsurY of the slice holding that
    ''' wheel. Each axle has a left wheel (index 0) and a right wheel (index 1), each taking half
    ''' the axle load. The share is divided by |Ymax - yMin| to give a load per unit width. Example:
    ''' axle 100, LF 1.5, band 10 gives 0.5*100*1.5/10 = 7.5 per wheel.
    ''' </summary>
    Public Sub Qy_Vehicle(ByRef MyN1 As Integer, ByRef L As Vehicle, ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef LF As Double, ByRef yMin As Double, ByRef Ymax As Double, ByRef P3 As Project3D_Deep)
        Dim aa As Integer
        Dim bb As Integer
        Dim MyN As Integer
        Dim ZS As Double
        '==================================================================================================
        MyN = Min(MyN1, L.IsActive.GetUpperBound(0))
        If Not L.IsActive(MyN) Then Exit Sub
        '==================================================================================================
        With L
            For i = 0 To .AxleOffset.GetUpperBound(0)


                bb = S.Slices.GetUpperBound(0)
                '==================================================================================================
                'LEFT AXLE
                '==================================================================================================
                If .yA(i, 0, MyN) >= yMin And .yA(i, 0, MyN) <= Ymax Then


                    For aa = 0 To bb
                        ' Slice intervals are half-open, [Xs1, Xs2). A wheel exactly on a shared
                        ' slice edge therefore matches only the right-hand slice.
                        If .xA(i, 0, MyN) >= S.Slices(aa).Xs1 And .xA(i, 0, MyN) < S.Slices(aa).Xs2 Then
                            Dim ground_Z_at_X As Double = MOD_SVE.Y_SurfaceGeneral(MyN, .xA(i, 0, MyN), DS, P3)

                            ' Interpolates the sliding-surface elevation linearly between (Xs1,
                            ' Zs1) and (Xs2, Zs2), using DX as the slice width. Example: Zs1 = 2,
                            ' Zs2 = 4, DX = 2, wheel 0.5 past Xs1 gives ZS = 2.5.
                            ZS = (S.Slices(aa).Zs2 - S.Slices(aa).Zs1) / S.Slices(aa).DX * (.xA(i, 0, MyN) - S.Slices(aa).Xs1) + S.Slices(aa).Zs1
                            ' The wheel is loaded only when it sits at or below the ground and at
                            ' or above the sliding surface. Exit For then stops the search after
                            ' the first slice that takes the load.
                            If ground_Z_at_X >= .zA(i, 0, MyN) And .zA(i, 0, MyN) >= ZS Then
                                S.Slices(aa).QsurY += 0.5 * .AxleLoad(i) * LF / Math.Abs(Ymax - yMin)
                                'found axle load
                                Exit For
                            End If
                        End If
                    Next
                End If
                '==================================================================================================
                'RIGHT AXLE
                '==================================================================================================
                If .yA(i, 1, MyN) >= yMin And .yA(i, 1, MyN) <= Ymax Then 'transverse check on wheel

                    For aa = 0 To bb
                        ' Same slice search and depth test as the left wheel, using wheel index 1.
                        If .xA(i, 1, MyN) >= S.Slices(aa).Xs1 And .xA(i, 1, MyN) < S.Slices(aa).Xs2 Then
                            Dim ground_Z_at_X As Double = MOD_SVE.Y_SurfaceGeneral(MyN, .xA(i, 1, MyN), DS, P3)


                            ZS = (S.Slices(aa).Zs2 - S.Slices(aa).Zs1) / S.Slices(aa).DX * (.xA(i, 1, MyN) - S.Slices(aa).Xs1) + S.Slices(aa).Zs1
                            If ground_Z_at_X >= .zA(i, 1, MyN) And .zA(i, 1, MyN) >= ZS Then


                                S.Slices(aa).QsurY += 0.5 * .AxleLoad(i) * LF / Math.Abs(Ymax - yMin)
                                'found axle load
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next


        End With
    End Sub

    ''' <summary>
    ''' Adds to each slice the surcharge on the part of the polygon (L.X, L.Y) found for that
    ''' slice's strip and the band [yMin, Ymax]. The area is scaled by the factored pressure per
    ''' unit width.
    ''' </summary>
    Public Sub Qy_UniformAreaSurcharge(ByRef MyN1 As Integer, ByRef L As UniformAreaSurcharge, ByRef S As SlidingSurface, ByRef LF As Double, ByRef yMin As Double, ByRef Ymax As Double)
        Dim aa As Integer

        '==================================================================================================
        Dim MyN As Integer = Min(MyN1, L.IsActive.GetUpperBound(0))
        If Not L.IsActive(MyN) Then Exit Sub
        '==================================================================================================
        Dim ZC As Double
        Dim ZT As Double
        Dim Pload As Double
        ' These x extremes of the polygon let slices lying fully outside it be skipped cheaply.
        Dim MMX As Double = Mod_Math.Array_FindMax(L.X)
        Dim MinX As Double = Mod_Math.Array_FindMin(L.X)
        Dim bb As Integer = S.Slices.GetUpperBound(0)
        Dim W As Double
        ' Factored pressure per unit transverse width. Example: qZ = 20, LF = 1.3, band 5 gives
        ' 5.2.
        Pload = L.qZ(MyN) * LF / Math.Abs(Ymax - yMin)

        For aa = 0 To bb
            ' A slice must lie wholly within [MinX, MMX]. Slices that stick out past either end
            ' get no surcharge here.
            If S.Slices(aa).Xs1 < MinX Then Continue For
            If S.Slices(aa).Xs2 > MMX Then Continue For



            Dim X0 As Double = S.Slices(aa).Xs1
            Dim X1 As Double = S.Slices(aa).Xs2
            ' ZT is the mean of the slice's Zs1 and Zs2. ZC is the mean of its ZT1 and ZT2.
            ZT = (S.Slices(aa).Zs1 + S.Slices(aa).Zs2) * 0.5
            ZC = (S.Slices(aa).ZT1 + S.Slices(aa).ZT2) * 0.5

            ' The load level must lie between ZT and ZC, both ends included, or the slice is
            ' skipped.
            If L.Z(MyN) > ZC Then Continue For
            If L.Z(MyN) < ZT Then Continue For
            ' The slice's right edge goes in before its left edge, and Ymax before yMin. The
            ' returned area times Pload is added to the slice.
            W = Mod_Math.Path_Area_WithinBoundaries(L.X, L.Y, S.Slices(aa).Xs2, S.Slices(aa).Xs1, Ymax, yMin) * Pload

            S.Slices(aa).QsurY += W

        Next

    End Sub

    ''' <summary>
    ''' Sums the moments of active line loads and strip surcharges for stage MyN about SLP. Each
    ''' load gets its own factor from the matching LoadFactorSlope call, and its moment is
    ''' multiplied by -DR_Side. DR_Side is not a parameter here. Any exception inside a loop ends
    ''' that loop but keeps what was already added to Mq.
    ''' </summary>
    Public Function MQX_Loads(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef S As SlidingSurface, ByRef SLP As SlopePoint, ByRef UseSoilCode As Boolean, ByRef SoilCase1 As Integer, ByRef UseStandardFactor As Boolean, ByRef StandardFactor As Double, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef P3 As Project3D_Deep) As Double
        Dim Mq As Double = 0
        Dim M1 As Double
        Dim i As Integer
        Dim LF As Double
        Dim Msg As String

        '==================================================================================================
        'LINE LOADS
        '==================================================================================================
        If DS.LineLoads.Count > 0 Then
            Try
                For i = 0 To DS.LineLoads.Count - 1
                    ' Unlike the later methods, MyN is used here as passed, with no clamping.
                    If DS.LineLoads(i).IsActive(MyN) Then
                        LF = LoadFactorSlope_LineLoad(MyN, DS.LineLoads(i), i, DS, UseSoilCode, tempUserCode, SoilCase1, Msg, DR_Side, UseStandardFactor, StandardFactor, SLP.X, SLP.Y)
                        ' MQx_LineLoad applies LF itself, so M1 is already factored.
                        M1 = MQx_LineLoad(MyN, DS.LineLoads(i), S, SLP, DS, LF, P3)
                        Mq += -DR_Side * M1
                    End If
                Next
            Catch ex As Exception
            End Try
        End If

        '==================================================================================================
        'STRIP SURCHARGES
        '==================================================================================================
        If DS.Surcharges.Count <> 0 Then
            Try
                For i = 0 To DS.Surcharges.Count - 1
                    If DS.Surcharges(i).IsActive(MyN) Then
                        LF = LoadFactorSlope_StripSurcharge(MyN, DS.Surcharges(i), i, UseSoilCode, DS, tempUserCode, SoilCase1, Msg, DR_Side, UseStandardFactor, StandardFactor, SLP.X, SLP.Y)
                        M1 = MQx_StripLoad(MyN, DS.Surcharges(i), S, SLP, DS, LF, P3)
                        Mq += -DR_Side * M1
                    End If
                Next
            Catch ex As Exception
            End Try
        End If

        Return Mq
    End Function

    ''' <summary>
    ''' Returns Px*Arm*LF, where Arm is the vertical distance SLP.Y - Z. Arm stays 0 when the load
    ''' is inactive, outside the slices' x range, above the ground, or at or below the sliding
    ''' surface. Wall loads always get the arm, with no x-range check.
    ''' </summary>
    Public Function MQx_LineLoad(ByRef MyN As Integer, ByRef L As MOD_LineLoads.LineLoad, ByRef S As SlidingSurface, ByVal SLP As SlopePoint, ByRef DS As DesignSection, ByRef LF As Double, ByRef P3 As Project3D_Deep) As Double
        Dim aa As Integer
        Dim bb As Integer
        Dim ZG As Double
        Dim ZS As Double
        Dim Arm As Double = 0

        If L.IsActive(MyN) Then
            If Not L.IsOnWall Then
                bb = S.Slices.GetUpperBound(0)
                ' Assumes slices are ordered by x, so the first Xs1 and the last Xs2 bound the
                ' whole surface.
                If L.X >= S.Slices(0).Xs1 And L.X <= S.Slices(bb).Xs2 Then
                    If L.IsSurface Then
                        ' Surface line loads skip the ground and sliding-surface checks.
                        Arm = SLP.Y - L.Z(MyN)
                    Else
                        ZG = MOD_SVE.Y_SurfaceGeneral(MyN, L.X, DS, P3)
                        If L.Z(MyN) > ZG Then
                            'load above the ground
                            Arm = 0
                        Else
                            For aa = 0 To bb
                                ' Both ends are inclusive here, so a load on a shared edge goes to
                                ' the left-hand slice.
                                If L.X >= S.Slices(aa).Xs1 And L.X <= S.Slices(aa).Xs2 Then
                                    ZS = S.Slices(aa).Zs1 + (L.X - S.Slices(aa).Xs1) * (S.Slices(aa).Zs2 - S.Slices(aa).Zs1) / S.Slices(aa).DX
                                    ' Only a load strictly above the interpolated sliding surface
                                    ' lies inside the sliding mass and gets an arm.
                                    If L.Z(MyN) > ZS Then
                                        Arm = SLP.Y - L.Z(MyN)
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            Else
                Arm = SLP.Y - L.Z(MyN)
            End If
        End If

        Return L.Px(MyN) * Arm * LF
    End Function

    ''' <summary>
    ''' Returns the factored moment of a horizontal strip surcharge about SLP, in one of three
    ''' cases. A wall strip is taken as a single trapezoid resultant. A ground-surface strip and a
    ''' buried strip are each cut into Nseg segments. Any exception makes the result 0.
    ''' </summary>
    Public Function MQx_StripLoad(ByRef MyN As Integer, ByRef S As MOD_StripSurcharges.Surcharge, ByRef SF As SlidingSurface, ByRef SLP As SlopePoint, ByRef DS As DesignSection, ByRef LF As Double, ByRef P3 As Project3D_Deep) As Double
        Dim Dc As Double
        Dim ZB As Double
        Dim Xc As Double
        Dim Zc As Double
        Dim Z2 As Double
        Dim q2 As Double
        Dim aa As Integer
        Dim bb As Integer
        Dim Fres As Double
        Dim ZG As Double
        Dim Arm As Double
        Dim Mq As Double = 0
        ' Number of segments the surface and buried strips are cut into.
        Dim Nseg As Integer = 40
        Dim dX As Double
        Dim X1 As Double
        Dim Z1 As Double
        Dim X2 As Double
        Dim q1 As Double
        Dim dq As Double
        Dim Lseg As Double
        Dim dZ As Double
        Dim Fseg As Double
        Dim Found As Boolean

        bb = SF.Slices.GetUpperBound(0)
        Try
            If S.IsActive(MyN) Then
                If S.IsOnWall Then
                    '==================================================================================================
                    'LOAD ON WALL
                    '==================================================================================================
                    Fres = (S.Qx(0, MyN) + S.Qx(1, MyN)) * Math.Abs(S.z(1, MyN) - S.z(0, MyN)) / 2
                    ' A zero resultant leaves Mq at 0 and jumps to the return.
                    If Fres = 0 Then Exit Try

                    ' The call always gets a positive height with the upper end's intensity first.
                    ' Zc is then measured down from the upper elevation by Dc.
                    If S.z(1, MyN) <= S.z(0, MyN) Then
                        Dc = Mod_Math.TrapezoidRight_Center(S.z(0, MyN) - S.z(1, MyN), S.Qx(0, MyN), S.Qx(1, MyN))
                        Zc = S.z(0, MyN) - Dc
                    Else
                        Dc = Mod_Math.TrapezoidRight_Center(S.z(1, MyN) - S.z(0, MyN), S.Qx(1, MyN), S.Qx(0, MyN))
                        Zc = S.z(1, MyN) - Dc
                    End If
                    ' Wall strips take this arm with no x-range or depth check.
                    Mq = Fres * (SLP.Y - Zc)

                ElseIf S.IsSurface Then
                    '==================================================================================================
                    'LOAD ON THE GROUND SURFACE
                    '==================================================================================================
                    dX = (S.x(1) - S.x(0)) / Nseg
                    ' Intensity varies linearly along x. Segment ends after the first take the
                    ' ground elevation at X2, while the first segment starts at the strip's own
                    ' z(0). Example: x from 0 to 8 with Qx 10 to 30 gives dX = 0.2 and q rising by
                    ' 0.5 per segment.
                    X1 = S.x(0)
                    Z1 = S.z(0, MyN)
                    q1 = S.Qx(0, MyN)
                    dq = S.Qx(1, MyN) - S.Qx(0, MyN)
                    ' A surface strip with equal end x values adds no moment.
                    If S.x(1) <> S.x(0) Then
                        dq = dq / (S.x(1) - S.x(0))
                        For aa = 0 To Nseg - 1
                            X2 = X1 + dX
                            q2 = q1 + dq * dX
                            Z2 = MOD_SVE.Y_SurfaceGeneral(MyN, X2, DS, P3)
                            ' The force uses the inclined segment length, so q acts per unit
                            ' length along the ground.
                            Lseg = Math.Sqrt(dX ^ 2 + (Z2 - Z1) ^ 2)
                            Fseg = (q1 + q2) * Lseg / 2
                            Found = Mod_Math.Find_Centroid_TrapezoidVals(X1, Z1, X2, q1, Z2, q2, Xc, Zc)
                            ' A segment counts when its centroid is found and its x lies within
                            ' the slices' extent. Surface strips have no depth test.
                            If Found AndAlso (Xc >= SF.Slices(0).Xs1 And Xc <= SF.Slices(bb).Xs2) Then
                                Arm = SLP.Y - Zc
                                Mq += Arm * Fseg
                            End If
                            ' Each segment's end values become the next segment's start values.
                            X1 = X2
                            Z1 = Z2
                            q1 = q2
                        Next
                    End If

                Else
                    '==================================================================================================
                    'LOAD BELOW THE GROUND SURFACE
                    '==================================================================================================
                    dX = (S.x(1) - S.x(0)) / Nseg
                    ' A buried strip runs in a straight line from (x(0), z(0)) to (x(1), z(1)), so
                    ' each segment's elevation steps by a fixed dZ.
                    dZ = (S.z(1, MyN) - S.z(0, MyN)) / Nseg
                    X1 = S.x(0)
                    Z1 = S.z(0, MyN)
                    q1 = S.Qx(0, MyN)
                    If S.x(1) <> S.x(0) Then
                        dq = S.Qx(1, MyN) - S.Qx(0, MyN)
                        dq = dq / (S.x(1) - S.x(0))
                        For aa = 0 To Nseg - 1
                            X2 = X1 + dX
                            q2 = q1 + dq * dX
                            Z2 = Z1 + dZ
                            Lseg = Math.Sqrt(dX ^ 2 + (Z2 - Z1) ^ 2)
                            Fseg = (q1 + q2) * Lseg / 2
                            Found = Mod_Math.Find_Centroid_TrapezoidVals(X1, Z1, X2, q1, Z2, q2, Xc, Zc)
                            If Xc >= SF.Slices(0).Xs1 And Xc <= SF.Slices(bb).Xs2 Then
                                ZG = MOD_SVE.Y_SurfaceGeneral(MyN, Xc, DS, P3)
                                ' Y_SlidingSurfaceBase returns success and sets ZB. Because And
                                ' evaluates both operands, ZB is set even when Found is false. The
                                ' centroid must lie between the sliding base and the ground.
                                If (Y_SlidingSurfaceBase(SF, Xc, ZB) And Found) AndAlso (Zc <= ZG And Zc >= ZB) Then
                                    Arm = SLP.Y - Zc
                                    Mq += Arm * Fseg
                                End If
                            End If
                            X1 = X2
                            Z1 = Z2
                            q1 = q2
                        Next
                    Else
                        'vertical strip
                        dZ = (S.z(1, MyN) - S.z(0, MyN)) / Nseg
                        ' A vertical strip has Lseg = |dZ| and an intensity that steps per segment
                        ' rather than per unit x. Example: z from 0 to -4 with Qx 10 to 30 gives
                        ' dZ = -0.1 and q rising by 0.5 per segment.
                        X1 = S.x(0)
                        X2 = X1
                        Z1 = S.z(0, MyN)
                        q1 = S.Qx(0, MyN)
                        Lseg = Math.Abs(dZ)
                        dq = (S.Qx(1, MyN) - S.Qx(0, MyN)) / Nseg
                        For aa = 0 To Nseg - 1
                            Z2 = Z1 + dZ
                            q2 = q1 + dq
                            Fseg = (q1 + q2) * Lseg / 2
                            Found = Mod_Math.Find_Centroid_TrapezoidVals(X1, Z1, X2, q1, Z2, q2, Xc, Zc)
                            If Xc >= SF.Slices(0).Xs1 And Xc <= SF.Slices(bb).Xs2 Then
                                ZG = MOD_SVE.Y_SurfaceGeneral(MyN, Xc, DS, P3)
                                If (Y_SlidingSurfaceBase(SF, Xc, ZB) And Found) AndAlso (Zc <= ZG And Zc >= ZB) Then
                                    Arm = SLP.Y - Zc
                                    Mq += Arm * Fseg
                                End If
                            End If
                            Z1 = Z2
                            q1 = q2
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure throws away the partial sum, so the method returns 0.
            Mq = 0
        End Try

        Return Mq * LF
    End Function

    ''' <summary>
    ''' Returns P*Arm*LF/Width, a moment per unit width over the band YlimMIN to YlimMax. The
    ''' footing must lie in that band and inside the slices' x range. Its z value is not staged.
    ''' Example: P 200, arm 3, LF 1, width 10 gives 60.
    ''' </summary>
    Public Function MQx_Footing(ByRef MyN1 As Integer, ByRef L As MOD_Footings.Footing, ByRef S As SlidingSurface, ByVal SLP As SlopePoint, ByRef DS As DesignSection, ByRef LF As Double, ByRef P3 As Project3D_Deep) As Double
        Dim aa As Integer
        Dim bb As Integer
        Dim MyN As Integer
        Dim ZG As Double
        Dim ZS As Double
        Dim Arm As Double = 0
        MyN = Min(MyN1, L.IsActive.GetUpperBound(0))
        Dim Width As Double

        If L.IsActive(MyN) Then
            ' The width comes from the shared YlimMax and YlimMIN limits, not from a yMin and Ymax
            ' passed in.
            Width = YlimMax - YlimMIN
            bb = S.Slices.GetUpperBound(0)
            If (L.y >= YlimMIN And L.y <= YlimMax) AndAlso (L.x >= S.Slices(0).Xs1 And L.x <= S.Slices(bb).Xs2) Then
                If L.IsSurface Then
                    Arm = SLP.Y - L.z
                Else
                    ZG = MOD_SVE.Y_SurfaceGeneral(MyN, L.x, DS, P3)
                    ' A footing above the ground gets no arm. A buried one gets an arm only when
                    ' it lies strictly above the sliding surface.
                    If L.z > ZG Then
                        'footing above the ground
                        Arm = 0
                    Else
                        For aa = 0 To bb
                            If L.x >= S.Slices(aa).Xs1 And L.x <= S.Slices(aa).Xs2 Then
                                ZS = S.Slices(aa).Zs1 + (L.x - S.Slices(aa).Xs1) * (S.Slices(aa).Zs2 - S.Slices(aa).Zs1) / S.Slices(aa).DX
                                If L.z > ZS Then
                                    Arm = SLP.Y - L.z
                                End If
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        Return L.P(MyN) * Arm * LF / Width
    End Function

    ''' <summary>
    ''' Works like MQx_Footing but uses the staged Z and Pz. There is no surface shortcut, so the
    ''' ground and sliding-surface tests always apply.
    ''' </summary>
    Public Function MQx_PointLoad(ByRef MyN1 As Integer, ByRef L As MOD_PointLoads.PointLoad, ByRef S As SlidingSurface, ByVal SLP As SlopePoint, ByRef DS As DesignSection, ByRef LF As Double, ByRef P3 As Project3D_Deep) As Double
        Dim aa As Integer
        Dim bb As Integer
        Dim MyN As Integer
        Dim ZG As Double
        Dim ZS As Double
        Dim Arm As Double = 0
        MyN = Min(MyN1, L.IsActive.GetUpperBound(0))
        Dim Width As Double

        If L.IsActive(MyN) Then
            Width = YlimMax - YlimMIN
            bb = S.Slices.GetUpperBound(0)
            If (L.Y >= YlimMIN And L.Y <= YlimMax) AndAlso (L.X >= S.Slices(0).Xs1 And L.X <= S.Slices(bb).Xs2) Then
                ZG = MOD_SVE.Y_SurfaceGeneral(MyN, L.X, DS, P3)
                If L.Z(MyN) > ZG Then
                    'load above the ground
                    Arm = 0
                Else
                    For aa = 0 To bb
                        If L.X >= S.Slices(aa).Xs1 And L.X <= S.Slices(aa).Xs2 Then
                            ZS = S.Slices(aa).Zs1 + (L.X - S.Slices(aa).Xs1) * (S.Slices(aa).Zs2 - S.Slices(aa).Zs1) / S.Slices(aa).DX
                            If L.Z(MyN) > ZS Then
                                Arm = SLP.Y - L.Z(MyN)
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Return L.Pz(MyN) * Arm * LF / Width
    End Function

    ''' <summary>
    ''' Sums the point-load moments of every wheel, each carrying half its axle load. One temporary
    ''' PointLoad is reused for all wheels by overwriting its position and load. The band and depth
    ''' tests in MQx_PointLoad decide which wheels count.
    ''' </summary>
    Public Function MQx_Vehicle(ByRef MyN1 As Integer, ByRef U As Vehicle, ByRef S As SlidingSurface, ByVal SLP As SlopePoint, ByRef DS As DesignSection, ByRef LF As Double, ByRef P3 As Project3D_Deep) As Double
        Dim aa As Integer
        Dim MyN As Integer = Min(MyN1, U.IsActive.GetUpperBound(0))
        Dim Mq As Double

        If U.IsActive(MyN) Then
            Dim PL As New MOD_PointLoads.PointLoad(MyN, "TEMP")
            Dim M1 As Double
            For aa = 0 To U.AxleOffset.GetUpperBound(0)
                'LEFT AXLE
                PL.X = U.xA(aa, 0, MyN)
                PL.Y = U.yA(aa, 0, MyN)
                PL.Z(MyN) = U.zA(aa, 0, MyN)
                PL.Pz(MyN) = U.AxleLoad(aa) * 0.5
                ' Set only once. The right-wheel call and later axles rely on it staying True.
                PL.IsActive(MyN) = True
                M1 = MQx_PointLoad(MyN, PL, S, SLP, DS, LF, P3)
                Mq += M1
                'RIGHT AXLE
                PL.X = U.xA(aa, 1, MyN)
                PL.Y = U.yA(aa, 1, MyN)
                PL.Z(MyN) = U.zA(aa, 1, MyN)
                PL.Pz(MyN) = U.AxleLoad(aa) * 0.5
                M1 = MQx_PointLoad(MyN, PL, S, SLP, DS, LF, P3)
                Mq += M1
            Next
        End If

        Return Mq
    End Function

    ''' <summary>
    ''' Returns a moment per unit width: Area*qZ*LF*(SLP.X - Xc)/Width. The lever arm is horizontal
    ''' because the load is vertical. Area and the centroid Xc come back for the whole slice range
    ''' and the band YlimMIN to YlimMax. Example: area 12, qZ 10, LF 1, arm 6, width 6 gives 120. No
    ''' depth test is made.
    ''' </summary>
    Public Function MQx_UniformAreaSurcharge(ByRef MyN1 As Integer, ByRef L As UniformAreaSurcharge, ByRef S As SlidingSurface, ByVal SLP As SlopePoint, ByRef DS As DesignSection, ByRef LF As Double) As Double
        Dim MyN As Integer = Min(MyN1, L.IsActive.GetUpperBound(0))
        Dim Mq As Double
        Dim bb As Integer
        Dim Area As Double
        Dim Xc As Double
        Dim Yc As Double

        If L.IsActive(MyN) Then
            bb = S.Slices.GetUpperBound(0)
            Try
                Dim Width As Double = Math.Abs(YlimMax - YlimMIN)
                Area = Mod_Math.Path_Area_WithinBoundaries(L.X, L.Y, S.Slices(bb).Xs2, S.Slices(0).Xs1, YlimMax, YlimMIN, Xc, Yc)
                ' A zero or negative area, or an exception, leaves Mq at its default of 0.
                If Area > 0 Then
                    Mq = Area * L.qZ(MyN) * LF * (SLP.X - Xc) / Width
                End If
            Catch ex As Exception
            End Try
        End If

        Return Mq
    End Function

    ''' <summary>
    ''' Total vertical surcharge over this surface's own slices. A Nothing slice array or an empty
    ''' one (upper bound -1) gives 0.
    ''' </summary>
    Public Function GetTotalQyLoad() As Double
        Dim Qtot As Double
        If Slices Is Nothing Then
            GetTotalQyLoad = 0
        ElseIf Slices.GetUpperBound(0) < 0 Then
            GetTotalQyLoad = 0
        Else
            For i As Integer = 0 To Slices.GetUpperBound(0)
                Qtot += Slices(i).QsurY
            Next
            GetTotalQyLoad = Qtot
        End If
    End Function


#End Region
#Region "seismic"
    ''' <summary>
    ''' Sums Wn*Ax*(ZC - Zcw) over all slices, so each slice's arm is measured from its Zcw up to
    ''' ZC. Example: Wn 50, Ax 0.1, ZC 10, Zcw 6 gives 20.
    ''' </summary>
    Public Function M_seismic_AX(ByRef S As SlidingSurface, ByRef ZC As Double, ByRef OptionReturnABS As Boolean, ByRef DR_Side As Integer) As Double
        Dim i As Integer

        M_seismic_AX = 0

        For i = 0 To S.Slices.GetUpperBound(0)
            M_seismic_AX = M_seismic_AX + S.Slices(i).Wn * S.Slices(i).Ax * (ZC - S.Slices(i).Zcw)
        Next i
        ' A negative total is made positive only when OptionReturnABS is set and DR_Side is 1.
        ' Every other case keeps its sign.
        If OptionReturnABS = True Then
            If DR_Side = 1 And M_seismic_AX < 0 Then M_seismic_AX = Math.Abs(M_seismic_AX)
        End If
    End Function
#End Region
#Region "Supports"
    ''' <summary>
    ''' With no As clause the function returns Object. It adds up Mresist_Support for each active
    ''' support, passing the project's unit system from DS.ProjectInfo.
    ''' </summary>
    Public Function Mresist_Supports(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef S As SlidingSurface, ByRef SL As SlopeSearch, ByRef SLP As SlopePoint, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As Boring, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyR As Double, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep, Optional IncludeSoilReinf As Boolean = True)
        'returns the resistive moment of all present supports
        Dim i As Integer

        Mresist_Supports = 0
        Dim MS As Double
        ' An exception stops the loop. Supports already added stay in the returned total.
        Try

            For i = 0 To DS.Supports.Count - 1
                MS = 0
                If DS.Supports(i).IsActive(MyN) Then
                    MS = Mresist_Support(DS.Supports(i), S, SL, MyN, MyB, SLP, DR_Side, MyR, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, P3, IncludeSoilReinf)
                    Mresist_Supports = Mresist_Supports + MS
                End If
            Next

        Catch ex As Exception
        End Try


    End Function

#End Region
End Class



End Module
