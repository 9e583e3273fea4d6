' Computes the vertical load that a linearly varying strip surcharge adds between x = xs1 and x =
' xs2, and widens an out-of-plane Y range to cover point or vehicle loads. Qy_StripLoad clips the
' strip either to that x interval (surface loads, measured along the ground via MOD_SVE.Y_Surface)
' or to the band between the line (xs1,ys1)-(xs2,ys2) and the line (xs1,yt1)-(xs2,yt2) (buried
' loads). It then integrates the trapezoidal intensity over the clipped length and multiplies by
' LF. Both Find_Ylimits routines pick Ymin/Ymax by SL.L3D_Type and only widen the y1/y2 passed in,
' so calls for several load kinds can share the same pair.
Option Strict Off
Option Explicit On

Imports HelixPile.MOD_WallResults
Imports clipper2lib

Partial Module MOD_SlopeStabl


    ''' <summary>
    ''' The result is already multiplied by LF. In several branches q1Z and q2Z are overwritten with
    ''' the clipped end intensities, so callers see them changed. A load inactive at stage MyN
    ''' returns 0.
    ''' </summary>
    Public Function Qy_StripLoad(ByRef MyN As Integer, ByRef SUR As MOD_StripSurcharges.Surcharge, ByRef xs1 As Double, ByRef ys1 As Double, ByRef xs2 As Double, ByRef ys2 As Double,
                                   ByRef yt1 As Double, ByRef yt2 As Double, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef q1Z As Double, ByRef q2Z As Double, ByRef LF As Double,
                                   ByRef P3 As Project3D_Deep) As Double

        ' Every path that finds no overlap leaves this 0, which still passes through
        ' ApplyLoadFactor.
        Qy_StripLoad = 0

        If SUR.IsActive(MyN) Then

            Dim i As Integer
            Dim xs1Q As Double
            Dim xs2Q As Double
            Dim mS As Double
            Dim mL As Double
            Dim yw1 As Double
            Dim yw2 As Double
            Dim ys1Q As Double
            Dim ys2Q As Double
            Dim A As Double
            Dim Left1 As Double
            Dim Right1 As Double
            Dim l1 As Double
            Dim CrossOrder As Double = -1
            Dim Xa(1) As Double
            Dim ya(1) As Double
            Dim Qs(1) As Double
            Dim Ps(1) As Double

            If SUR.IsSurface Then
                ' Both the first and the second condition describe a surface strip lying wholly
                ' left or wholly right of the interval, so nothing is added.
                If SUR.x(0) < xs1 And SUR.x(1) <= Math.Min(xs1, xs2) Then

                ElseIf SUR.x(0) >= Math.Max(xs2, xs1) And SUR.x(1) > xs2 Then
                Else

                    ' Intensity slope per unit x, reused by every clipping case below to
                    ' interpolate intensity at a clipped end.
                    mS = (SUR.Qz(1, MyN) - SUR.Qz(0, MyN)) / (SUR.x(1) - SUR.x(0))
                    mL = (SUR.z(1, MyN) - SUR.z(0, MyN)) / (SUR.x(1) - SUR.x(0))

                    If SUR.x(0) < SUR.x(1) Then 'Xst < XEn

                        ' The strip runs left to right and covers the whole interval. Example: x
                        ' 0..10 with Qz 10..20 and interval 2..4 gives mS = 1, q1Z = 12 and q2Z =
                        ' 14.
                        If SUR.x(0) < xs1 And SUR.x(1) > xs2 Then
                            xs1Q = xs1
                            q1Z = SUR.Qz(0, MyN) + mS * (xs1 - SUR.x(0))
                            xs2Q = xs2
                            q2Z = SUR.Qz(0, MyN) + mS * (xs2Q - SUR.x(0))
                            GoTo SurfaceLength
                        End If

                    ElseIf SUR.x(1) < xs1 And SUR.x(0) > xs2 Then
                        ' Same full-cover case for a strip stored right to left. Interpolation
                        ' still starts from x(0), so the negative x offset and mS keep the values
                        ' correct.
                        xs1Q = xs1
                        q1Z = SUR.Qz(0, MyN) + mS * (xs1 - SUR.x(0))
                        xs2Q = xs2
                        q2Z = SUR.Qz(0, MyN) + mS * (xs2Q - SUR.x(0))
                        GoTo SurfaceLength
                    End If

                    ' The start lies inside the interval. The end is kept if it is also inside,
                    ' otherwise it is cut at whichever bound it passes.
                    If SUR.x(0) >= xs1 And SUR.x(0) <= xs2 Then
                        xs1Q = SUR.x(0)
                        q1Z = SUR.Qz(0, MyN)
                        If SUR.x(1) >= xs1 And SUR.x(1) <= xs2 Then
                            xs2Q = SUR.x(1)
                            q2Z = SUR.Qz(1, MyN)
                            GoTo SurfaceLength
                        ElseIf SUR.x(1) > xs2 Then
                            xs2Q = xs2
                            q2Z = q1Z + mS * (xs2Q - xs1Q)
                            GoTo SurfaceLength
                        ElseIf SUR.x(1) < xs1 Then
                            xs2Q = xs1
                            q2Z = q1Z + mS * (xs2Q - xs1Q)
                            GoTo SurfaceLength
                        End If
                    End If

                    ' Only the end lies inside, so the start is cut at the bound it lies beyond
                    ' and its intensity is extrapolated back from q2Z.
                    If SUR.x(1) >= xs1 And SUR.x(1) <= xs2 Then
                        xs2Q = SUR.x(1)
                        q2Z = SUR.Qz(1, MyN)
                        If SUR.x(0) > xs2 Then
                            xs1Q = xs2
                            q1Z = q2Z + mS * (xs1Q - xs2Q)
                            GoTo SurfaceLength
                        ElseIf SUR.x(0) < xs1 Then
                            xs1Q = xs1
                            q1Z = q2Z + mS * (xs1Q - xs2Q)
                            GoTo SurfaceLength
                        End If
                    End If

                    ' Reached only when no clipping case matched, so the load stays 0.
                    GoTo ApplyLoadFactor

SurfaceLength:
                    ' The length is taken along the ground surface between the clipped x values.
                    ' Example: clipped ends 2 and 4 with the surface rising 2 give l1 = sqrt(8) ≈
                    ' 2.83, and with intensities 12 and 14 the load is 13 × 2.83 ≈ 36.8.
                    ys1Q = MOD_SVE.Y_Surface(MyN, xs1Q, ST, MyW, P3, False)
                    ys2Q = MOD_SVE.Y_Surface(MyN, xs2Q, ST, MyW, P3, False)
                    l1 = Math.Sqrt((xs1Q - xs2Q) ^ 2.0# + (ys1Q - ys2Q) ^ 2.0#)
                    Qy_StripLoad = (q1Z + q2Z) * l1 / 2

                End If


            ElseIf SUR.IsSurface = False Then


                'Set Xst & Yst
                yw1 = (yt2 - yt1) / (xs2 - xs1)
                ' yw1 and yw2 are the slopes of the yt line and the ys line, used to find the band
                ' heights at any x.
                yw2 = (ys2 - ys1) / (xs2 - xs1)

                ' A vertical strip varies its intensity with z rather than x, so mS is taken per
                ' unit z here.
                If SUR.x(0) = SUR.x(1) Then

                    mS = (SUR.Qz(1, MyN) - SUR.Qz(0, MyN)) / (SUR.z(1, MyN) - SUR.z(0, MyN))

                    If xs1 <= SUR.x(0) And SUR.x(0) <= xs2 Then

                        ' ys1Q is the yt-line height and ys2Q the ys-line height at the strip's x;
                        ' the band between them is what can carry load.
                        ys1Q = yt1 + yw1 * (SUR.x(0) - xs1)
                        ys2Q = ys1 + yw2 * (SUR.x(0) - xs1)

                        ' The strip lies wholly above or wholly below the band, so it adds
                        ' nothing.
                        If SUR.z(0, MyN) >= ys1Q And SUR.z(1, MyN) >= ys1Q Then
                            Qy_StripLoad = 0
                        ElseIf SUR.z(0, MyN) <= ys2Q And SUR.z(1, MyN) <= ys2Q Then
                            Qy_StripLoad = 0
                        ElseIf ys2Q <= SUR.z(0, MyN) And SUR.z(0, MyN) <= ys1Q Then
                            If ys2Q <= SUR.z(1, MyN) And SUR.z(1, MyN) <= ys1Q Then
                                ' Both ends lie inside the band, so the full trapezoid over the
                                ' strip's height counts.
                                Qy_StripLoad = Math.Abs(SUR.z(0, MyN) - SUR.z(1, MyN)) * (SUR.Qz(0, MyN) + SUR.Qz(1, MyN)) / 2
                            ElseIf SUR.z(1, MyN) > ys1Q Then
                                ' The second end passes the upper line, so the strip is cut there
                                ' and the intensity is interpolated at the cut.
                                q2Z = mS * (ys1Q - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                Qy_StripLoad = (q2Z + SUR.Qz(0, MyN)) * Math.Abs((ys1Q - SUR.z(0, MyN))) / 2
                            ElseIf SUR.z(1, MyN) < ys2Q Then
                                q2Z = mS * (ys2Q - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                Qy_StripLoad = (q2Z + SUR.Qz(0, MyN)) * Math.Abs((ys2Q - SUR.z(0, MyN))) / 2
                            End If
                        Else

                            ' The first end is outside the band, so the strip is cut at the
                            ' boundary that end lies beyond and kept up to the second end,
                            ' which is itself cut to the band.
                            l1 = Math.Max(ys2Q, Math.Min(ys1Q, SUR.z(1, MyN)))
                            ' l1 is reused as the clipped z of the second end. Example: band 2..8
                            ' with z(0) = 10 and z(1) = 5 gives l1 = 5, so the load is the average
                            ' of the intensities at z = 8 and z = 5, multiplied by 3.
                            q2Z = mS * (l1 - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                            If SUR.z(0, MyN) > ys1Q Then
                                q1Z = mS * (ys1Q - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                Qy_StripLoad = (q1Z + q2Z) * Math.Abs((ys1Q - l1)) / 2
                            ElseIf SUR.z(0, MyN) < ys2Q Then
                                q1Z = mS * (ys2Q - SUR.z(0, MyN)) + SUR.Qz(0, MyN)
                                Qy_StripLoad = (q1Z + q2Z) * Math.Abs((ys2Q - l1)) / 2
                            End If

                        End If

                        ' A vertical strip inside the interval finishes here; one outside it
                        ' continues into the general test below.
                        GoTo ApplyLoadFactor

                    End If

                End If

                ' General case: up to two points where the strip lies inside the band are
                ' collected in Xa/ya. CrossOrder is -1 for none, 0 for one and 1 for two.
                mS = (SUR.Qz(1, MyN) - SUR.Qz(0, MyN)) / (SUR.x(1) - SUR.x(0))
                mL = (SUR.z(1, MyN) - SUR.z(0, MyN)) / (SUR.x(1) - SUR.x(0))
                ' Band heights at the strip's first end, used to test whether that end itself lies
                ' inside the band.
                ys1Q = yt1 + yw1 * (SUR.x(0) - xs1)
                ys2Q = ys1 + yw2 * (SUR.x(0) - xs1)

                If xs1 <= SUR.x(0) And SUR.x(0) <= xs2 Then

                    If SUR.z(0, MyN) <= ys1Q And SUR.z(0, MyN) >= ys2Q Then
                        CrossOrder += 1
                        Xa(CrossOrder) = SUR.x(0)
                        ya(CrossOrder) = SUR.z(0, MyN)
                        ' Ends are tested before side crossings, so an end inside the band is
                        ' always used in preference to a crossing point.
                        If CrossOrder = 1 Then GoTo ResultCalculation
                    End If

                End If

                ys1Q = yt1 + yw1 * (SUR.x(1) - xs1)
                ys2Q = ys1 + yw2 * (SUR.x(1) - xs1)

                If xs1 <= SUR.x(1) And SUR.x(1) <= xs2 Then

                    If SUR.z(1, MyN) <= ys1Q And SUR.z(1, MyN) >= ys2Q Then
                        CrossOrder += 1
                        Xa(CrossOrder) = SUR.x(1)
                        ya(CrossOrder) = SUR.z(1, MyN)
                        If CrossOrder = 1 Then GoTo ResultCalculation
                    End If

                End If


                'Check Left line
                If Mod_Math.LineSegmentsIntesect(xs1, ys1, xs1, yt1, SUR.x(0), SUR.z(0, MyN), SUR.x(1), SUR.z(1, MyN), Left1, Right1) Then
                    ' Left1 and Right1 come back as the x and z of the crossing with the vertical
                    ' side at xs1.
                    CrossOrder += 1
                    Xa(CrossOrder) = Left1
                    ya(CrossOrder) = Right1
                    If CrossOrder = 1 Then GoTo ResultCalculation
                End If

                'Check Right line
                If Mod_Math.LineSegmentsIntesect(xs2, ys2, xs2, yt2, SUR.x(0), SUR.z(0, MyN), SUR.x(1), SUR.z(1, MyN), Left1, Right1) Then
                    ' Crossing with the vertical side at xs2.
                    CrossOrder += 1
                    Xa(CrossOrder) = Left1
                    ya(CrossOrder) = Right1
                    If CrossOrder = 1 Then GoTo ResultCalculation
                End If

                ' Crossing with the ys line.
                If Mod_Math.LineSegmentsIntesect(xs1, ys1, xs2, ys2, SUR.x(0), SUR.z(0, MyN), SUR.x(1), SUR.z(1, MyN), Left1, Right1) Then
                    CrossOrder += 1
                    Xa(CrossOrder) = Left1
                    ya(CrossOrder) = Right1
                    If CrossOrder = 1 Then GoTo ResultCalculation
                End If

                ' Crossing with the yt line.
                If Mod_Math.LineSegmentsIntesect(xs1, yt1, xs2, yt2, SUR.x(0), SUR.z(0, MyN), SUR.x(1), SUR.z(1, MyN), Left1, Right1) Then
                    CrossOrder += 1
                    Xa(CrossOrder) = Left1
                    ya(CrossOrder) = Right1
                    If CrossOrder = 1 Then GoTo ResultCalculation
                End If
                ' Fewer than two points were found, so no length of the strip is inside the band.
                Qy_StripLoad = 0
                GoTo ApplyLoadFactor

ResultCalculation:
                'Calculate weight value
                If CrossOrder = 1 Then

                    ' Intensity is interpolated in x from the strip start and the length is taken
                    ' along the strip. Example: Qz(0) = 10 at x = 0 with mS = 2 and points at x =
                    ' 1 and x = 3 on a level strip give 12 and 16, so l1 = 2 and the load is 28.
                    Qs(0) = SUR.Qz(0, MyN) + mS * (Xa(0) - SUR.x(0))
                    Qs(1) = SUR.Qz(0, MyN) + mS * (Xa(1) - SUR.x(0))
                    l1 = Math.Sqrt((Xa(1) - Xa(0)) ^ 2.0# + (ya(1) - ya(0)) ^ 2.0#)
                    Qy_StripLoad = l1 * (Qs(0) + Qs(1)) / 2

                End If


            End If

        End If

ApplyLoadFactor:
        ' Every path ends here, so LF scales every nonzero result exactly once.
        Qy_StripLoad = Qy_StripLoad * LF

    End Function


    ''' <summary>
    ''' The limits come from SL.L3D_Type: 0 uses the wall width S centred on MyW.Y; 1 spans the Y of
    ''' active point loads plus MyW.Y; 2 uses the widest of the wall and its active supports; 3 uses
    ''' fixed offsets from MyW.Y. Errors and empty inputs fall back to the wall width.
    ''' </summary>
    Public Sub Find_Ylimits_PointLoads(ByRef MyN1 As Integer, ByRef MyW As WallInstance, ByRef SP As List(Of Support), ByRef F1() As PointLoad,
                                        ByRef y1 As Double, ByRef y2 As Double, ByRef SL As SlopeSearch)

        Dim i, j As Double
        Dim Yt, Yt2 As Double
        Dim S As Double
        Dim Ymin As Double
        Dim Ymax As Double
        Dim CheckS As Boolean = False
        Dim MyN As Double

        'Set Limits ==================================================================
        If SL.L3D_Type = 0 Then
            Ymin = MyW.Y - MyW.S() / 2
            Ymax = MyW.Y + MyW.S() / 2
        ElseIf SL.L3D_Type = 1 Then
            Ymin = MyW.Y
            Ymax = MyW.Y
            Try
                For i = 0 To F1.GetUpperBound(0)
                    MyN = MyN1
                    ' The stage index is clamped to the load's own IsActive range, so a load with
                    ' fewer stages uses its last stored state. Example: MyN1 = 5 with an upper
                    ' bound of 3 reads stage 3.
                    MyN = Math.Min(MyN, F1(i).IsActive.GetUpperBound(0))
                    If F1(i).IsActive(MyN) Then
                        Ymin = Math.Min(Ymin, F1(i).Y)
                        Ymax = Math.Max(Ymax, F1(i).Y)
                        CheckS = True
                    End If
                Next
                ' No active point load means the wall width is used instead of the bare point
                ' MyW.Y.
                If CheckS = False Then
                    Ymin = MyW.Y - MyW.S() / 2
                    Ymax = MyW.Y + MyW.S() / 2
                End If
            Catch ex As Exception
                ' Any failure, such as F1 being Nothing or an index out of range, falls back to
                ' the wall width.
                Ymin = MyW.Y - MyW.S() / 2
                Ymax = MyW.Y + MyW.S() / 2
            End Try
        ElseIf SL.L3D_Type = 2 Then
            S = MyW.S
            Ymin = MyW.Y - MyW.S() / 2
            Ymax = MyW.Y + MyW.S() / 2
            Try
                Dim c As Double = SP.Count - 1
                MyN = MyN1
                ' An empty support list is forced into the catch so it gets the wall-width
                ' fallback. S starts at the wall's S, so the width can only grow.
                If c < 0 Then Throw New System.Exception
                For i = 0 To c
                    If SP(i).IsActive(MyN) Then
                        S = Math.Max(S, SP(i).S)
                        CheckS = True
                    End If
                Next
                Ymin = MyW.Y - S / 2
                Ymax = MyW.Y + S / 2
            Catch ex As Exception
                Ymin = MyW.Y - MyW.S() / 2
                Ymax = MyW.Y + MyW.S() / 2
            End Try
        ElseIf SL.L3D_Type = 3 Then
            ' Min and Max order the two offsets, so they may be given in either order or with
            ' either sign.
            Ymin = MyW.Y + Math.Min(SL.L3D_Ymin, SL.L3D_Yplus)
            Ymax = MyW.Y + Math.Max(SL.L3D_Yplus, SL.L3D_Ymin)
        End If
        ' The caller's y1/y2 are only ever widened, never narrowed.
        y1 = Math.Min(y1, Ymin)
        y2 = Math.Max(y2, Ymax)
        'End of setting limits =======================================================

    End Sub

    ''' <summary>
    ''' Same scheme as for point loads, except that type 1 spans both stored y values of every axle
    ''' of each active vehicle. MyN is used directly here, without clamping to each vehicle's range.
    ''' </summary>
    Public Sub Find_Ylimits_VehicleLoads(ByRef MyN As Integer, ByRef MyW As WallInstance, ByRef SP As List(Of Support), ByRef F1() As Vehicle,
                                           ByRef y1 As Double, ByRef y2 As Double, ByRef SL As SlopeSearch)


        Dim i, j, ii As Double
        Dim Yt, Yt2 As Double
        Dim S As Double
        Dim Ymin As Double
        Dim Ymax As Double
        Dim CheckS As Boolean = False

        'Set Limits ==================================================================
        If SL.L3D_Type = 0 Then

            Ymin = MyW.Y - MyW.S() / 2
            Ymax = MyW.Y + MyW.S() / 2

        ElseIf SL.L3D_Type = 1 Then
            Ymin = MyW.Y
            Ymax = MyW.Y
            Try
                For i = 0 To F1.GetUpperBound(0)
                    If F1(i).IsActive(MyN) Then
                        For ii = 0 To F1(i).AxleOffset.GetUpperBound(0)
                            Ymin = Math.Min(Ymin, F1(i).yA(ii, 0, MyN))
                            Ymax = Math.Max(Ymax, F1(i).yA(ii, 0, MyN))
                            Ymin = Math.Min(Ymin, F1(i).yA(ii, 1, MyN))
                            Ymax = Math.Max(Ymax, F1(i).yA(ii, 1, MyN))
                            CheckS = True
                        Next
                    End If
                Next
                If CheckS = False Then
                    Ymin = MyW.Y - MyW.S() / 2
                    Ymax = MyW.Y + MyW.S() / 2
                End If
            Catch ex As Exception
                Ymin = MyW.Y - MyW.S() / 2
                Ymax = MyW.Y + MyW.S() / 2
            End Try
        ElseIf SL.L3D_Type = 2 Then
            S = MyW.S
            Ymin = MyW.Y - MyW.S() / 2
            Ymax = MyW.Y + MyW.S() / 2
            Try

                Dim counter As Double = SP.Count - 1
                ' An empty support list triggers the wall-width fallback in the catch.
                If counter < 0 Then Throw New System.Exception
                For i = 0 To counter
                    If SP(i).IsActive(MyN) Then
                        S = Math.Max(S, SP(i).S)
                        CheckS = True
                    End If
                Next
                Ymin = MyW.Y - S / 2
                Ymax = MyW.Y + S / 2

            Catch ex As Exception
                Ymin = MyW.Y - MyW.S() / 2
                Ymax = MyW.Y + MyW.S() / 2
            End Try

        ElseIf SL.L3D_Type = 3 Then
            Ymin = MyW.Y + Math.Min(SL.L3D_Ymin, SL.L3D_Yplus)
            Ymax = MyW.Y + Math.Max(SL.L3D_Yplus, SL.L3D_Ymin)
        End If
        ' As for point loads, the range passed in is only widened.
        y1 = Math.Min(y1, Ymin)
        y2 = Math.Max(y2, Ymax)
        'End of setting limits =======================================================

    End Sub


End Module
