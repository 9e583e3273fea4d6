' Computes the horizontal pressure that strip surcharges cause at a point. Each strip is cut into
' short segments, the trapezoidal load on each segment is reduced to one resultant line load, and
' the line-load results are summed. Calculate_SH_StripLoads_AtPoint loops over the surcharge list,
' filters and factors each strip, and calls SH_StripLoad. SH_StripLoad chooses a surface, sloped
' buried or vertical discretisation and calls DH_StripLoad for each segment. DH_StripLoad places
' the resultant and hands it to SH_LineLoad, while SH_StripLoad_ForceTreatAsSurfaceLoad is a
' surface-only variant that lays every segment at one given elevation.
Imports TopoMarkMapProjections
Imports OpenTK.Graphics.OpenGL


Imports System.Math
Imports MathNet.Numerics

Imports MathNet.Numerics.LinearAlgebra
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_ClassData
Imports HelixPile.MOD_FundaMental
Imports HelixPile.MOD_LineSearch
Imports HelixPile.MOD_SVE
Imports HelixPile.MOD_ThreadSafety
Imports HelixPile.MODbinutils
Imports HelixPile.MODcrossSectionalShapes
Imports HelixPile.MODflags
Imports HelixPile.MODgeneralOperators
Imports HelixPile.MODgraphs
Imports HelixPile.MODscreen
Imports HelixPile.MODspecialfunctions

Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple

#Region "Strip Surcharge (SH)"

        ''' <summary>
        ''' Calculates the horizontal effect of a strip load at a specific point.
        ''' </summary>
        Public Shared Function SH_StripLoad(ByVal MyS As Surcharge, ByVal MyN As Integer, ByVal P As DPoint, ByVal v As Double, ByVal IsSurface As Boolean _
                                      , ByRef MyST As Stage, ByRef MyWinst As WallResults, ByRef DS As DesignSection, ByRef UseRigidityEquations As Boolean, ByRef CutOffAboveLoad As Double, ByRef P3 As Project3D_Deep, Optional IgnoreSide As Integer = 0) As Double
            Dim k As Integer
            Dim Q1, Q2, P1, P2 As DPoint
            Dim x, aSUR, bSUR As Double
            ' Fifty steps is the floor; wider strips get more steps so that no segment is wider
            ' than minstep. For example, a 40 wide strip with minstep 0.5 gives 80 steps, while a
            ' 10 wide strip keeps 50.
            Dim Nsteps As Integer = 50
            Dim dy, dx, DS1 As Double
            Dim SH As Double = 0
            Dim WIDTHsurcharge As Double = MyS.x(1) - MyS.x(0)
            Dim HEIGHTsurcharge As Double = MyS.z(1, MyN) - MyS.z(0, MyN)
            Dim ySUR1 As Double

            ' The Double result of Math.Max is rounded on assignment to the Integer Nsteps, and
            ' when UnitSystem is above 1 the step limit is halved to 0.25.
            If Abs(WIDTHsurcharge) > 0 Then
                Dim minstep As Double = 0.5 'set to 0.5 for now, so steps not larger than 0.5 m wide
                If DS.ProjectInfo.UnitSystem > 1 Then minstep = 0.25
                Nsteps = Math.Max(Nsteps, Abs(WIDTHsurcharge) / minstep)
            End If
            ' L2loadsurf is the height from the wall toe (Top - L) up to the ground on the wall's
            ' left side (at x), and L1loadsurf is the same on its right side (at x + RES.W); a
            ' failed lookup leaves the value at 0.
            Dim L2loadsurf, L1loadsurf As Double
            Try
                L2loadsurf = Y_SurfaceNoWalls(MyWinst.x(), MyST) - (MyWinst.Top - MyWinst.L)
            Catch ex As Exception
            End Try
            Try
                L1loadsurf = Y_SurfaceNoWalls(MyWinst.x() + MyWinst.RES.W, MyST) - (MyWinst.Top - MyWinst.L)
            Catch ex As Exception
            End Try

            ' Non-positive or failed depths fall back to 1, so DH_StripLoad always receives a
            ' positive depth as Hwall.
            If L2loadsurf <= 0 Then L2loadsurf = 1
            If L1loadsurf <= 0 Then L1loadsurf = 1

            Try
                ' A strip whose start and end coincide has no extent, so SH stays 0; strips
                ' flagged IsOnWall also skip everything below and return 0.
                If MyS.x(0) = MyS.x(1) And MyS.z(0, MyN) = MyS.z(1, MyN) Then
                    'ignore height
                    Exit Try
                End If
                If MyS.IsOnWall = False Then
                    ' DS1 takes the left-side depth when the strip ends at or left of the wall,
                    ' and the right-side depth otherwise.
                    If MyS.x(1) <= MyWinst.x Then DS1 = L2loadsurf Else DS1 = L1loadsurf

                    ' A negative IgnoreSide drops strips lying wholly left of P, and a positive
                    ' one drops strips lying wholly right of P; with either setting, a P strictly
                    ' between x(0) and x(1) also returns 0.
                    If IgnoreSide <> 0 Then
                        If IgnoreSide < 0 Then
                            'we IgnoreSide on the left side
                            If Math.Max(MyS.x(0), MyS.x(1)) < P.X Then Return 0
                        Else
                            'we IgnoreSide on the right side
                            If Math.Min(MyS.x(0), MyS.x(1)) > P.X Then Return 0
                        End If
                        If P.X > MyS.x(0) And P.X < MyS.x(1) Then Return 0
                    End If


                    ' Surface strip: the walk goes along x, each segment's end points sit on the
                    ' ground surface, and the load intensities are interpolated linearly between
                    ' the two ends.
                    If MyS.IsSurface Then
                        ' dy is a step in x here; a negative width makes it negative, so the walk
                        ' still runs from x(0) towards x(1).
                        dy = WIDTHsurcharge / Nsteps
                        Q1.X = MyS.x(0)
                        Q1.Y = MyS.z(0, MyN)
                        P1.X = MyS.Qx(0, MyN)
                        P1.Y = MyS.Qz(0, MyN)
                        If WIDTHsurcharge = 0 Then
                            SH = 0
                            Exit Try
                        End If
                        Try
                            ' aSUR and bSUR are the changes of horizontal and vertical intensity
                            ' per unit x. For example, Qx going from 0 to 10 over a width of 5
                            ' gives aSUR = 2, so P2.X is 4 at x(0)+2.
                            aSUR = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / WIDTHsurcharge
                        Catch ex As Exception
                            aSUR = 0
                        End Try
                        Try
                            bSUR = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / WIDTHsurcharge
                        Catch ex As Exception
                            bSUR = 0
                        End Try
                        ySUR1 = 0
                        x = MyS.x(0) + dy
                        For k = 1 To Nsteps
                            Q1.X = x - dy
                            Q1.Y = Y_SurfaceNoWalls(MyN, x - dy, MyST)
                            Q2.X = x
                            Q2.Y = Y_SurfaceNoWalls(MyN, x, MyST)
                            P2.X = MyS.Qx(0, MyN) + aSUR * (x - MyS.x(0))
                            P2.Y = MyS.Qz(0, MyN) + bSUR * (x - MyS.x(0))
                            ' P1 and P2 hold intensities and fill DH_StripLoad's q1/q2 slots,
                            ' while Q1 and Q2 hold the segment geometry; DS1 goes in as Hwall.
                            SH = SH + DH_StripLoad(P1, P2, Q1, Q2, P, v, IsSurface, ySUR1, UseRigidityEquations, DS1, 0, DS.ProjectInfo)
                            ' Each segment starts with the previous segment's end intensity, so
                            ' the load stays piecewise linear without gaps.
                            P1 = P2
                            x = x + dy
                        Next

                    Else
                        ' Buried sloped strip: the Q points lie on the strip line itself, not on
                        ' the ground surface, and each step compares that line with the ground.
                        If MyS.x(0) <> MyS.x(1) Then
                            'load along a sloped line
                            dx = WIDTHsurcharge / Nsteps
                            Q1.X = MyS.x(0)
                            Q1.Y = MyS.z(0, MyN)
                            P1.X = MyS.Qx(0, MyN)
                            P1.Y = MyS.Qz(0, MyN)

                            Dim ySUR, Qx1, Qz1, Zx1 As Double
                            'get interpolating variables Zx1, QX1 and QZ1 along x
                            Try
                                ' Zx1, Qx1 and Qz1 are rates per unit x for the strip elevation
                                ' and the two intensities, used to place each step's end point and
                                ' load.
                                Zx1 = (MyS.z(1, MyN) - MyS.z(0, MyN)) / WIDTHsurcharge
                            Catch ex As Exception
                                Zx1 = 0
                            End Try
                            Try
                                Qx1 = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / WIDTHsurcharge
                            Catch ex As Exception
                                Qx1 = 0
                            End Try
                            Try
                                Qz1 = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / WIDTHsurcharge
                            Catch ex As Exception
                                Qz1 = 0
                            End Try
                            ySUR1 = 0
                            ' With CutOffAboveLoad equal to -1, a point at or above the lower end
                            ' of the strip gets no contribution at all.
                            If Not (CutOffAboveLoad = -1 And P.Y >= Min(MyS.z(0, MyN), MyS.z(1, MyN))) Then
                                x = MyS.x(0) + dx
                                For k = 1 To Nsteps
                                    Q2.X = x
                                    ySUR = Y_SurfaceNoWalls(MyN, x, MyST)
                                    Q2.Y = MyS.z(0, MyN) + Zx1 * (x - MyS.x(0))
                                    ' Where the strip line is above ground, the end intensities
                                    ' are zeroed, so that part of the strip adds no load to the
                                    ' resultant.
                                    If Q2.Y > ySUR Then
                                        'the line is above the surface
                                        P2.X = 0
                                        P2.Y = 0
                                    ElseIf Q2.Y = ySUR Then
                                        'the line loads touches the surface in one point.
                                        P2.X = MyS.Qx(0, MyN) + Qx1 * (x - MyS.x(0))
                                        P2.Y = MyS.Qz(0, MyN) + Qz1 * (x - MyS.x(0))
                                        ' IsSurface is reset at each step and carried into the
                                        ' call, so a segment touching the ground is treated as a
                                        ' surface load and a segment below it as buried.
                                        IsSurface = True
                                    Else
                                        P2.X = MyS.Qx(0, MyN) + Qx1 * (x - MyS.x(0))
                                        P2.Y = MyS.Qz(0, MyN) + Qz1 * (x - MyS.x(0))
                                        IsSurface = False
                                    End If
                                    ' ySUR1 becomes the depth of the segment's start below the
                                    ' general ground surface.
                                    If MyS.IsSurface = False Then ySUR1 = Y_SurfaceGeneral(MyN, Q1.X, DS, Project3D) - Q1.Y
                                    ' Buried segments are evaluated without rigidity equations and
                                    ' with a wall height of 0.
                                    SH = SH + DH_StripLoad(P1, P2, Q1, Q2, P, v, IsSurface, ySUR1, False, 0, 0, DS.ProjectInfo)
                                    ' Shifting both end point and intensity makes the next segment
                                    ' continue from this one's end.
                                    Q1 = Q2
                                    P1 = P2
                                    x = x + dx
                                Next
                            End If
                        Else
                            'x is constant: the load runs vertically
                            dy = HEIGHTsurcharge / Nsteps
                            Q1.X = MyS.x(0)
                            Q1.Y = MyS.z(0, MyN)
                            P1.X = MyS.Qx(0, MyN)
                            P1.Y = MyS.Qz(0, MyN)

                            Dim ySUR, Qx1, Qz1 As Double
                            'get interpolating vertical variable QX1 and QZ1
                            Try
                                Qx1 = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / HEIGHTsurcharge
                            Catch ex As Exception
                                Qx1 = 0
                            End Try
                            Try
                                Qz1 = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / HEIGHTsurcharge
                            Catch ex As Exception
                                Qz1 = 0
                            End Try
                            ' Here ySUR1 holds the ground elevation at the strip's x, so the ySUR1
                            ' - Q2.Y passed later is the depth of each segment end below ground.
                            If MyS.IsSurface = False Then ySUR1 = Y_SurfaceNoWalls(MyN, Q1.X, MyST)
                            For k = 1 To Nsteps
                                Dim y As Double = MyS.z(0, MyN) + k * dy
                                Q2.X = Q1.X
                                Q2.Y = y
                                ySUR = Y_SurfaceNoWalls(MyN, Q2.X, MyST)
                                ' A segment end above ground skips the load call, but cont2 still
                                ' advances Q1 and P1 so the walk stays in step.
                                If ySUR < Q2.Y Then GoTo cont2
                                P2.X = MyS.Qx(0, MyN) + Qx1 * (y - MyS.z(0, MyN))
                                P2.Y = MyS.Qz(0, MyN) + Qz1 * (y - MyS.z(0, MyN))
                                ' Unlike the sloped case, the vertical case passes DS1 as the wall
                                ' height.
                                SH = SH + DH_StripLoad(P1, P2, Q1, Q2, P, v, IsSurface, ySUR1 - Q2.Y, False, DS1, 0, DS.ProjectInfo)

cont2:
                                Q1 = Q2
                                P1 = P2
                            Next
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any exception discards the partial sum and the strip contributes 0.
                SH = 0
            End Try

            Return SH
        End Function

        ''' <summary>
        ''' Legacy version: THE STRIPLOAD IS FORCED TO TREATED AS HAVING SURFACE ORIGIN, EVEN WHEN THE ORIGIN IS ON OR ABOVE THE WALL!!! 
        ''' </summary>
        Public Shared Function SH_StripLoad_ForceTreatAsSurfaceLoad(ByVal MyS As Surcharge, ByVal MyN As Integer, ByVal P As DPoint, ByVal v As Double, ByRef DS As DesignSection, ByRef Hwall As Double, ByRef ELsurface As Double) As Double
            Dim k As Integer
            Dim Q1, Q2, P1, P2 As DPoint
            Dim x, aSUR, bSUR As Double
            Dim Nsteps As Integer = 50
            Dim dy, ySUR1 As Double
            Dim SH As Double = 0

            ' The step count follows the same width rule as SH_StripLoad.
            Dim WIDTHsurcharge As Double = MyS.x(1) - MyS.x(0)
            Dim HEIGHTsurcharge As Double = MyS.z(1, MyN) - MyS.z(0, MyN)

            If Abs(WIDTHsurcharge) > 0 Then
                Dim minstep As Double = 0.5 'set to 0.5 for now, so steps not larger than 0.5 m wide
                If DS.ProjectInfo.UnitSystem > 1 Then minstep = 0.25
                Nsteps = Math.Max(Nsteps, Abs(WIDTHsurcharge) / minstep)
            End If


            ' There is no on-wall, side or zero-extent check here; only a zero width returns 0
            ' early.
            Try
                'Horizontal line load
                dy = WIDTHsurcharge / Nsteps
                Q1.X = MyS.x(0)
                Q1.Y = MyS.z(0, MyN)
                P1.X = MyS.Qx(0, MyN)
                P1.Y = MyS.Qz(0, MyN)
                If WIDTHsurcharge = 0 Then
                    SH = 0
                    Exit Try
                End If
                Try
                    aSUR = (MyS.Qx(1, MyN) - MyS.Qx(0, MyN)) / WIDTHsurcharge
                Catch ex As Exception
                    aSUR = 0
                End Try
                Try
                    bSUR = (MyS.Qz(1, MyN) - MyS.Qz(0, MyN)) / WIDTHsurcharge
                Catch ex As Exception
                    bSUR = 0
                End Try
                ySUR1 = 0
                x = MyS.x(0) + dy
                For k = 1 To Nsteps
                    Q1.X = x - dy
                    ' Both segment ends sit at ELsurface, IsSurface is forced True and Hwall is
                    ' passed through. As a result, every segment acts as a surface load at that
                    ' elevation, whatever the strip's own z values are.
                    Q1.Y = ELsurface
                    Q2.X = x
                    Q2.Y = ELsurface
                    P2.X = MyS.Qx(0, MyN) + aSUR * (x - MyS.x(0))
                    P2.Y = MyS.Qz(0, MyN) + bSUR * (x - MyS.x(0))
                    SH = SH + DH_StripLoad(P1, P2, Q1, Q2, P, v, True, ySUR1, False, Hwall, 0, DS.ProjectInfo)
                    P1 = P2
                    x = x + dy
                Next
            Catch ex As Exception
                ' Any exception makes the whole strip contribute 0.
                SH = 0
            End Try

            Return SH
        End Function

        ''' <summary>
        ''' calculates the horizontal deformation at a Point with a load line in arbetrary position
        ''' </summary>
        ''' <param name="q1">first load point</param>
        ''' <param name="q2">second load point</param>
        ''' <param name="P1">first point in the vertical normal plane through the line</param>
        ''' <param name="P2">second point in the vertical normal plane through the line</param>
        ''' <param name="P">The point to which the load relates</param>
        ''' <param name="v">Poison constant</param>
        ''' <param name="IsSurface">to use an isolated line (line not part of surface)</param>
        Public Shared Function DH_StripLoad(ByVal q1 As DPoint, ByVal q2 As DPoint, ByVal P1 As DPoint, ByVal P2 As DPoint _
                                     , ByVal P As DPoint, ByVal v As Double, ByVal IsSurface As Boolean, ByRef ySUR As Double, ByRef UseRigidityEquations As Boolean _
                                     , ByRef Hwall As Double, ByRef OptEquationMethod As Integer, ByRef MyI As ProjectInformation) As Double
            Dim xm, ym, ql, qr, q, h1, h2, DB As Double
            Dim dx, dy As Double
            Dim MmaxSUR As Double = 0
            Try
                dx = P2.X - P1.X
                dy = P2.Y - P1.Y
                ' DB is the length of the segment between P1 and P2.
                DB = Math.Pow(dx ^ 2 + dy ^ 2, 0.5)
                ' qr and ql are the resultants of the horizontal (X) and vertical (Y) intensities:
                ' the mean intensity times the segment length.
                qr = (q1.X + q2.X) * DB / 2
                ql = (q1.Y + q2.Y) * DB / 2
                ' A zero resultant uses the midpoint. Otherwise xm is the trapezoid's centroid
                ' projected on x, which equals P1.X + dx(q1+2q2)/(3(q1+q2)). For example, q1=0,
                ' q2=10 and dx=3 give P1.X+2.
                If qr = 0 Then
                    xm = (P1.X + P2.X) / 2
                Else
                    'replace the real load by a vertical line load
                    xm = P1.X + q1.X * dx / qr * DB / 2 + (q2.X - q1.X) * dx / qr * DB / 3
                End If
                ' ym is placed the same way from the vertical intensities and the vertical
                ' projection dy.
                If ql = 0 Then
                    ym = (P1.Y + P2.Y) / 2
                Else
                    ym = P1.Y + q1.Y * dy / ql * DB / 2 + (q2.Y - q1.Y) * dy / ql * DB / 3
                End If
                ' h1 is the vertical distance and h2 the horizontal offset from P to the resultant
                ' point; both are non-negative.
                h1 = Math.Abs(ym - P.Y)
                h2 = Math.Abs(P.X - xm)

                ' The sign is +1 when P is at or right of the resultant and -1 when it is left,
                ' because SH_LineLoad only receives unsigned distances.
                If P.X >= xm Then q = 1 Else q = -1
                ' A point directly below the resultant gets a tiny nonzero offset of 0.0001
                ' instead of zero.
                If h2 = 0 Then h2 = 0.0001
                MmaxSUR = q * SH_LineLoad(qr, ql, v, h1, h2, IsSurface, ySUR, Hwall, UseRigidityEquations, OptEquationMethod, MyI)
            Catch ex As Exception
                ' Any exception makes this segment contribute 0.
                MmaxSUR = 0
            End Try
            Return MmaxSUR
        End Function

        ''' <summary>
        ''' Gets the horizontal load at a point from all active strip loads, multiplied by their load factors
        ''' </summary>
        Public Shared Function Calculate_SH_StripLoads_AtPoint(ByRef MyN As Integer, ByRef S As List(Of Surcharge), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef UseRigidityEquations As Boolean, ByRef SC As SoilCodeCase, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional IgnoreSide As Integer = 0) As Double
            Dim i As Integer
            Dim sumPAH As Double
            Dim P1, P2 As DPoint : Dim lf, lpari, lwater As Double
            ' An empty list contributes nothing.
            If S.Count = 0 Then Return 0
            ' The point is built from x and z; y is not used.
            P1.X = x : P1.Y = z
            Try
                For i = 0 To S.Count - 1
                    ' lf is the load factor for this strip's type under the soil code case SC.
                    Call SetSoilCaseLoadFactors(S(i).Type, SC, lf, lpari, lwater, False)

                    Dim IsSurface = S(i).IsSurface
                    Dim nstripload As Double
                    If DS.UseRightWall = False Then
                        ' Only strips that are active in stage MyN, not on the wall and not field
                        ' surcharges contribute; IgnoreSide is forwarded only when there is a
                        ' single wall.
                        If S(i).IsActive(MyN) And (S(i).IsOnWall = False) And S(i).IsFieldSurcharge = False Then
                            nstripload = SH_StripLoad(S(i), MyN, P1, v, IsSurface, ST, MyW, DS, UseRigidityEquations, S(i).CutOffAboveElevation, P3, IgnoreSide)
                            sumPAH = sumPAH + nstripload * lf
                        End If

                    Else
                        ' With a right wall present, the same filter applies but IgnoreSide is
                        ' always passed as 0.
                        If S(i).IsActive(MyN) And (S(i).IsOnWall = False) And S(i).IsFieldSurcharge = False Then
                            ' Strips with WallIndex of 0 or below use the given stage ST, while
                            ' others use stage MyN from DS.Stages.
                            If S(i).WallIndex <= 0 Then
                                nstripload = SH_StripLoad(S(i), MyN, P1, v, IsSurface, ST, MyW, DS, UseRigidityEquations, S(i).CutOffAboveElevation, P3, 0)
                            Else 'there are two walls, take major stage one.
                                nstripload = SH_StripLoad(S(i), MyN, P1, v, IsSurface, DS.Stages(MyN), MyW, DS, UseRigidityEquations, S(i).CutOffAboveElevation, P3, 0)
                            End If
                            ' Each strip's result is scaled by its load factor before summing.
                            sumPAH = sumPAH + nstripload * lf
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
            ' An exception ends the loop, so the sum accumulated up to that strip is returned.
            Return sumPAH
        End Function


#End Region

    End Class

End Module
