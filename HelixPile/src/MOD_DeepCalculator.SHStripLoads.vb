' Sums the effect of strip surcharges at one point by cutting each strip into short segments,
' reducing each segment to a resultant line load at its load centroid, and handing that to
' SH_LineLoad. Calculate_SH_StripLoads_AtPoint loops over the surcharges and applies load factors.
' SH_StripLoad and SH_StripLoad_ForceTreatAsSurfaceLoad do the cutting and linear load
' interpolation. DH_StripLoad turns one trapezoidal segment into a line load with a signed result.
' Every level catches exceptions and falls back to zero for the failing part.
Imports DeepExCloud

Imports System.Math
Imports MathNet.Numerics.Interpolation

Partial Module MOD_DeepCalculator

#Region "STRIP LOADS"

    ''' <summary>
    ''' Returns the summed segment results for one strip at point P in stage MyN, or 0 for a
    ''' zero-length strip, a strip on the wall, a strip excluded by IgnoreSide, a vertical surface
    ''' strip, or any exception.
    ''' </summary>
    Function SH_StripLoad(ByVal MyS As MOD_StripSurcharges.Surcharge,
                          ByVal MyN As Integer,
                          ByVal P As Dpoint,
                          ByVal v As Double,
                          ByVal IsSurface As Boolean,
                          ByRef MyST As Stage,
                          ByRef MyWinst As WallInstance,
                          ByRef DS As DesignSection,
                          ByRef UseRigidityEquations As Boolean,
                          ByRef CutOffAboveLoad As Double,
                          ByRef P3 As Project3D_Deep,
                          Optional IgnoreSide As Integer = 0) As Double
        ' Minimum number of segments; longer strips get more so each segment stays short.
        Dim H As Integer = 50
        Dim N As Dpoint, C As Dpoint, NP1 As Dpoint, P1 As Dpoint, I As Dpoint
        Dim sigma As Double, j As Integer, Ymax As Double, QF As Double, slope1 As Double
        Dim Hwall As Double, SL As Double, SR As Double
        Dim dy1 As Double, dy2 As Double, dy3 As Double, dy4 As Double
        Dim slope2 As Double

        QF = 0

        ' slope1 is the strip's horizontal extent and slope2 its vertical extent, not ratios.
        slope1 = (MyS.x(1) - MyS.x(0))
        slope2 = (MyS.z(1, MyN) - MyS.z(0, MyN))

        '------------------
        If Math.Abs(slope1) > 0 Then
            Dim MinSlopedX As Double = 0.5
            If DS.ProjectInfo.UnitSystem > 1 Then MinSlopedX = 0.25
            ' Segment width is capped at MinSlopedX, e.g. a 40-unit-wide strip with UnitSystem 1
            ' gives 40/0.5 = 80 segments, while a 10-unit strip keeps 50.
            H = Math.Max(CDbl(H), Math.Abs(slope1) / MinSlopedX)
        End If

        Try
            ' SL and SR are the heights of the outermost left and right surface points above the
            ' wall bottom (Top - L); a failed lookup leaves 0, which the next lines turn into 1.
            SL = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y - (MyWinst.Top - MyWinst.L)
        Catch ex As Exception
        End Try
        Try
            SR = MyST.SurfaceR(0).Y - (MyWinst.Top - MyWinst.L)
        Catch ex As Exception
        End Try
        If SL <= 0 Then SL = 1
        If SR <= 0 Then SR = 1


        Try
            If MyS.x(0) = MyS.x(1) And MyS.z(0, MyN) = MyS.z(1, MyN) Then GoTo 2001
            If Not MyS.IsOnWall Then
                Dim Hfinal As Double
                ' Hfinal takes the left height when the strip's second end is at or left of the
                ' wall line, otherwise the right height.
                If MyS.x(1) <= MyWinst.X Then Hfinal = SL Else Hfinal = SR

                ' A negative IgnoreSide drops strips lying wholly left of P, a positive one drops
                ' strips wholly right of P. Either way a strip spanning P strictly is also
                ' dropped.
                If IgnoreSide <> 0 Then
                    If IgnoreSide < 0 Then
                        If Math.Max(MyS.x(0), MyS.x(1)) < P.X Then Return 0
                    Else
                        If Math.Min(MyS.x(0), MyS.x(1)) > P.X Then Return 0
                    End If
                    If P.X > Math.Min(MyS.x(0), MyS.x(1)) And P.X < Math.Max(MyS.x(0), MyS.x(1)) Then Return 0
                End If

                If MyS.IsSurface Then

                    dy1 = slope1 / H
                    C.X = MyS.x(0)
                    C.Y = MyS.z(0, MyN)
                    P1.X = MyS.Qx(0, MyN)
                    P1.Y = MyS.Qz(0, MyN)
                    ' A surface strip with no horizontal extent contributes nothing.
                    If slope1 = 0 Then SH_StripLoad = 0 : Exit Function

                    Try
                        ' dy2 and dy4 are the change of horizontal and vertical intensity per unit
                        ' of x, used to interpolate linearly between the strip's end intensities.
                        dy2 = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / slope1
                    Catch ex As Exception
                        dy2 = 0
                    End Try

                    Try
                        dy4 = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / slope1
                    Catch ex As Exception
                        dy4 = 0
                    End Try

                    Hwall = 0
                    ' xdum is the right x of the current segment; the segment runs from xdum - dy1
                    ' to xdum.
                    Dim xdum As Double = MyS.x(0) + dy1

                    For j = 1 To H
                        N.X = xdum - dy1
                        ' Both segment ends take the ground elevation at their x, so the segment
                        ' follows the surface rather than the strip's z values.
                        N.Y = Y_Surface(MyN, xdum - dy1, MyST, MyWinst, P3, False)
                        NP1.X = xdum
                        NP1.Y = Y_Surface(MyN, xdum, MyST, MyWinst, P3, False)
                        I.X = MyS.Qx(0, MyN) + dy2 * (xdum - MyS.x(0))
                        I.Y = MyS.Qz(0, MyN) + dy4 * (xdum - MyS.x(0))
                        QF = QF + DH_StripLoad(P1, I, N, NP1, P, v, IsSurface, Hwall, UseRigidityEquations, Hfinal, 0, DS.ProjectInfo)
                        ' The end intensity becomes the next segment's start intensity, giving a
                        ' continuous trapezoidal distribution.
                        P1 = I
                        xdum += dy1
                    Next
                Else
                    If MyS.x(0) <> MyS.x(1) Then

                        dy1 = slope1 / H
                        C.X = MyS.x(0)
                        C.Y = MyS.z(0, MyN)
                        P1.X = MyS.Qx(0, MyN)
                        P1.Y = MyS.Qz(0, MyN)

                        Try
                            ' dy3 is the strip's elevation change per unit x, so buried segment
                            ' ends lie on the straight line between the strip's end points.
                            dy3 = (MyS.z(1, MyN) - MyS.z(0, MyN)) / slope1
                        Catch ex As Exception
                            dy3 = 0
                        End Try


                        Try
                            dy2 = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / slope1
                        Catch ex As Exception
                            dy2 = 0
                        End Try

                        Try
                            dy4 = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / slope1
                        Catch ex As Exception
                            dy4 = 0
                        End Try

                        Hwall = 0
                        Dim xdum As Double = MyS.x(0) + dy1
                        ' With CutOffAboveLoad = -1, a point at or above the lower end of a buried
                        ' strip gets nothing from it.
                        If Not (CutOffAboveLoad = -1 And P.Y >= Math.Min(MyS.z(0, MyN), MyS.z(1, MyN))) Then

                            For j = 1 To H

                                NP1.X = xdum
                                Ymax = Y_Surface(MyN, xdum, MyST, MyWinst, P3, False)
                                NP1.Y = MyS.z(0, MyN) + dy3 * (xdum - MyS.x(0))
                                ' A segment end above ground gets zero intensity, so only the
                                ' buried part of a segment carries load. An end exactly at ground
                                ' is treated as a surface load.
                                If NP1.Y > Ymax Then
                                    I.X = 0
                                    I.Y = 0
                                ElseIf NP1.Y = Ymax Then
                                    I.X = MyS.Qx(0, MyN) + dy2 * (xdum - MyS.x(0))
                                    I.Y = MyS.Qz(0, MyN) + dy4 * (xdum - MyS.x(0))
                                    IsSurface = True
                                Else
                                    I.X = MyS.Qx(0, MyN) + dy2 * (xdum - MyS.x(0))
                                    I.Y = MyS.Qz(0, MyN) + dy4 * (xdum - MyS.x(0))
                                    IsSurface = False
                                End If

                                If Not MyS.IsSurface Then
                                    ' Hwall is the Y_SurfaceGeneral value at the segment's start x
                                    ' minus the start's elevation, recomputed for each segment.
                                    Hwall = Y_SurfaceGeneral(MyN, C.X, DS, P3) - C.Y
                                End If


                                QF = QF + DH_StripLoad(P1, I, C, NP1, P, v, IsSurface, Hwall, False, 0, 0, DS.ProjectInfo)
                                ' The segment end becomes the next segment's start point.
                                C = NP1
                                P1 = I
                                xdum += dy1
                            Next
                        End If
                    Else 'vertical line
                        ' A vertical strip is cut along z instead, with intensities interpolated
                        ' per unit of elevation.
                        dy1 = slope2 / H
                        C.X = MyS.x(0)
                        C.Y = MyS.z(0, MyN)
                        P1.X = MyS.Qx(0, MyN)
                        P1.Y = MyS.Qz(0, MyN)

                        Try
                            dy3 = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / slope2
                        Catch ex As Exception
                            dy3 = 0
                        End Try

                        Try
                            dy4 = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / slope2
                        Catch ex As Exception
                            dy4 = 0
                        End Try
                        If Not MyS.IsSurface Then
                            Hwall = Y_SurfaceGeneral(MyN, C.X, DS, P3)
                        End If
                        ' The half-step margin on the end bound makes the last segment at z(1) run
                        ' despite rounding. A negative dy1 makes the loop count downward.
                        For ydum As Double = MyS.z(0, MyN) + dy1 To MyS.z(1, MyN) + dy1 / 2 Step dy1

                            NP1.X = C.X

                            NP1.Y = ydum
                            Ymax = Y_Surface(MyN, NP1.X, MyST, MyWinst, P3, False)
                            ' Only segments whose end is at or below the ground surface
                            ' contribute. Hwall - NP1.Y is the segment end's depth below the
                            ' Y_SurfaceGeneral value.
                            If Ymax >= NP1.Y Then
                                I.X = MyS.Qx(0, MyN) + dy3 * (ydum - MyS.z(0, MyN))
                                I.Y = MyS.Qz(0, MyN) + dy4 * (ydum - MyS.z(0, MyN))
                                QF = QF + DH_StripLoad(P1, I, C, NP1, P, v, IsSurface, Hwall - NP1.Y, False, Hfinal, 0, DS.ProjectInfo)
                            End If
                            C = NP1
                            P1 = I
                        Next
                    End If
                End If
            End If


        Catch ex As Exception
            ' Any failure inside the strip discards its whole sum.
            QF = 0
        End Try
2001:

        SH_StripLoad = QF
    End Function
    ''' <summary>
    ''' Same horizontal cutting as the surface branch of SH_StripLoad, but every segment end is
    ''' placed at the fixed elevation ELsurface and always treated as a surface load, with Hwall
    ''' passed through as the height. Vertical strips return 0.
    ''' </summary>
    Function SH_StripLoad_ForceTreatAsSurfaceLoad(ByVal MyS As MOD_StripSurcharges.Surcharge,
                      ByVal MyN As Integer,
                      ByVal P As Dpoint,
                      ByVal v As Double,
                      ByRef DS As DesignSection,
                      ByRef Hwall As Double,
                      ByRef ELsurface As Double) As Double
        Dim H As Integer = 50
        Dim N As Dpoint, C As Dpoint, NP1 As Dpoint, P1 As Dpoint, I As Dpoint
        Dim sigma As Double, j As Integer, Ymax As Double, QF As Double, slope1 As Double
        Dim SL As Double
        Dim dy1 As Double, dy2 As Double, dy3 As Double, dy4 As Double
        Dim slope2 As Double
        Dim ySUR As Double

        QF = 0

        slope1 = (MyS.x(1) - MyS.x(0))
        slope2 = (MyS.z(1, MyN) - MyS.z(0, MyN))

        '------------------
        If Math.Abs(slope1) > 0 Then
            Dim MinSlopedX As Double = 0.5
            If DS.ProjectInfo.UnitSystem > 1 Then MinSlopedX = 0.25
            H = Math.Max(CDbl(H), Math.Abs(slope1) / MinSlopedX)
        End If

        Try

            dy1 = slope1 / H
            C.X = MyS.x(0)
            C.Y = MyS.z(0, MyN)
            P1.X = MyS.Qx(0, MyN)
            P1.Y = MyS.Qz(0, MyN)

            If slope1 = 0 Then SH_StripLoad_ForceTreatAsSurfaceLoad = 0 : Exit Function

            Try
                dy2 = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / slope1
            Catch ex As Exception
                dy2 = 0
            End Try

            Try
                dy4 = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / slope1
            Catch ex As Exception
                dy4 = 0
            End Try

            ySUR = 0
            Dim xdum As Double = MyS.x(0) + dy1

            For j = 1 To H

                N.X = xdum - dy1
                N.Y = ELsurface
                NP1.X = xdum
                NP1.Y = ELsurface
                I.X = MyS.Qx(0, MyN) + dy2 * (xdum - MyS.x(0))
                I.Y = MyS.Qz(0, MyN) + dy4 * (xdum - MyS.x(0))
                ' ySUR stays 0 and rigidity equations are always off here.
                QF = QF + DH_StripLoad(P1, I, N, NP1, P, v, True, ySUR, False, Hwall, 0, DS.ProjectInfo)
                P1 = I
                xdum += dy1
            Next


        Catch ex As Exception
            QF = 0
        End Try

        SH_StripLoad_ForceTreatAsSurfaceLoad = QF
    End Function
    ''' <summary>
    ''' Reduces one segment from P1 to P2, with intensities q1 at P1 and q2 at P2, to a resultant
    ''' line load and returns SH_LineLoad's result, signed by which side of the load P lies on.
    ''' Intensities are (horizontal, vertical) in (X, Y).
    ''' </summary>
    Function DH_StripLoad(ByVal q1 As Dpoint,
                          ByVal q2 As Dpoint,
                          ByVal P1 As Dpoint,
                          ByVal P2 As Dpoint,
                          ByVal P As Dpoint,
                          ByVal v As Double,
                          ByVal IsSurface As Boolean,
                          ByRef ySUR As Double,
                          ByRef UseRigidityEquations As Boolean,
                          ByRef Hwall As Double,
                          ByRef OptEquationMethod As Integer,
                          ByRef MyI As MODprojectInfo.ProjectInformation) As Double
        Dim DH As Double = 0
        Dim Qx, Qz As Double, S As Double
        Dim PoG1 As Dpoint
        Try
            Dim x1, z1, h1, b1, theta As Double
            b1 = P2.X - P1.X
            h1 = P2.Y - P1.Y
            ' S is the segment length; resultants are average intensity times length.
            S = (b1 ^ 2 + h1 ^ 2) ^ 0.5

            Qx = (q1.X + q2.X) * S / 2
            Qz = (q1.Y + q2.Y) * S / 2

            If Qx = 0 Then
                x1 = (P1.X + P2.X) / 2
            Else
                ' Trapezoid centroid from the q1 end: x1 = P1.X + b1*(q1+2q2)/(3(q1+q2)). E.g. q1
                ' = 0 and q2 = 10 put it 2/3 along b1, while equal intensities put it at the
                ' midpoint. A zero resultant falls back to the midpoint.
                x1 = P1.X + q1.X * S / Qx * b1 / 2 + (q2.X - q1.X) * S / Qx * b1 / 3
            End If

            If Qz = 0 Then
                z1 = (P1.Y + P2.Y) / 2
            Else
                ' The vertical position uses the vertical intensities and rise h1 in the same way.
                z1 = P1.Y + q1.Y * S / Qz * h1 / 2 + (q2.Y - q1.Y) * S / Qz * h1 / 3
            End If
            Dim Brc, Rcr As Double

            Brc = Abs(z1 - P.Y)
            Rcr = Abs(P.X - x1)

            Dim sgnx As Double
            ' Result is positive when P is at or right of the load's x, negative when left.
            If P.X >= x1 Then sgnx = 1 Else sgnx = -1

            ' A zero horizontal distance is nudged to 0.0001 before SH_LineLoad is called.
            If Rcr = 0 Then Rcr = 0.0001
            DH = sgnx * SH_LineLoad(Qx, Qz, v, Brc, Rcr, IsSurface, ySUR, Hwall, UseRigidityEquations, OptEquationMethod, MyI)

        Catch ex As Exception
            DH = 0
        End Try
        DH_StripLoad = DH
    End Function

    ''' <summary>
    ''' Returns the factored sum over all strip surcharges active in stage MyN that are neither on
    ''' the wall nor field surcharges. An empty list returns 0.
    ''' </summary>
    Public Function Calculate_SH_StripLoads_AtPoint(ByRef MyN As Integer,
                                            ByRef S As List(Of MOD_StripSurcharges.Surcharge),
                                            ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                            ByRef v As Double, ByRef ST As Stage,
                                            ByRef MyW As WallInstance, ByRef DS As DesignSection,
                                            ByRef UseRigidityEquations As Boolean, ByRef SC As SoilCodeCase, ByRef P3 As Project3D_Deep, Optional IgnoreSide As Integer = 0) As Double
        If S.Count = 0 Then Exit Function
        Dim f As Integer
        Dim QXs, Appliedsurcharge, PoG As Double
        Dim P As Dpoint
        Dim PartsLoadF As Double, PartsLoadB As Double
        P.X = x
        ' The point is (x, z); y is not used.
        P.Y = z
        Try
            For f = 0 To S.Count - 1
                ' PartsLoadF is the load factor for this surcharge's type under soil case SC, and
                ' each strip's result is multiplied by it.
                SetSoilCaseLoadFactors(S(f).Type, SC, PartsLoadF, PartsLoadB, False, False)
                Dim S1 As Boolean = S(f).IsSurface
                If Not DS.UseRightWall Then
                    If S(f).IsActive(MyN) And Not (S(f).IsOnWall) AndAlso S(f).IsFieldSurcharge = False Then QXs = SH_StripLoad(S(f), MyN, P, v, S1, ST, MyW, DS, UseRigidityEquations, S(f).CutOffAboveElevation, P3, IgnoreSide) Else GoTo 1000
                    Appliedsurcharge = Appliedsurcharge + QXs * PartsLoadF
                Else
                    If S(f).IsActive(MyN) And Not (S(f).IsOnWall) AndAlso S(f).IsFieldSurcharge = False Then
                        ' With UseRightWall, a surcharge tied to another wall (WallIndex > 0) is
                        ' evaluated against that wall's stage and wall, and IgnoreSide is not
                        ' applied to it.
                        If S(f).WallIndex <= 0 Then
                            QXs = SH_StripLoad(S(f), MyN, P, v, S1, ST, MyW, DS, UseRigidityEquations, S(f).CutOffAboveElevation, P3, IgnoreSide)
                        Else
                            QXs = SH_StripLoad(S(f), MyN, P, v, S1, DS.Staging(S(f).WallIndex).S(MyN), DS.Staging(S(f).WallIndex).MyWall, DS, UseRigidityEquations, S(f).CutOffAboveElevation, P3)
                        End If
                    Else
                        GoTo 1000
                    End If
                    Appliedsurcharge = Appliedsurcharge + QXs * PartsLoadF
                End If
1000:
            Next
        Catch ex As Exception
        End Try
        ' An exception mid-loop keeps the sum of the surcharges already added.
        Calculate_SH_StripLoads_AtPoint = Appliedsurcharge
    End Function


#End Region


End Module
