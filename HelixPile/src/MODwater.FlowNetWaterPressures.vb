' Builds and refines a groundwater grid of GroundWaterPoint nodes, turns solved heads into pore
' pressures, and reads those pressures back at arbitrary points and along wall faces. The first
' array index is the column and the second is the row, with row 0 at the top and elevations
' falling as the row index grows. The insertion routines add columns at surface breakpoints and
' rows at soil layer boundaries, and they replace the caller's array through ByRef.
' Solve_FiniteDifferenceFlow_RT_Wal runs the sequence: grid set-up, boundaries, iterations, then
' PlaceU_FiniteDifferenceFlow. U_FlowNetXYZ and U_Wall_FlowNet interpolate the u values that step
' places, so it must run before either of them.
Option Strict Off
Option Explicit On
Imports HelixPile.MODprojectInfo
Imports System.Runtime.InteropServices
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_3D_Project
Partial Module MODwater


    ''' <summary>
    ''' Returns the head from the first active triangle, in list order, that contains (x, y). When
    ''' no triangle contains the point, y itself is returned, so the head equals the elevation and
    ''' (H - Y) gives zero pressure.
    ''' </summary>
    Public Function ImportHeadFromFEM(ByVal triList As List(Of ResultTriangle), ByRef x As Double, ByRef y As Double)

        For i = 0 To triList.Count - 1
            If triList(i).active = True Then
                If triList(i).PointInTriangle(x, y) Then
                    Return triList(i).GetHeadAtPoint(x, y)
                End If
            End If
        Next
        Return y
    End Function

    ''' <summary>
    ''' Converts each node's head to pore pressure in place: an active node gets (H - Y) * GW.g / FG
    ''' and an inactive node gets 0. For example, H = 12, Y = 10 and g = 9.81 with MyU = 1 give 2 *
    ''' 9.81 / 1000 = 0.01962.
    ''' </summary>
    Public Sub PlaceU_FiniteDifferenceFlow(ByRef Pw(,) As GroundWaterPoint, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef GW As GroundWater)

        Dim ix As Integer
        Dim iy As Integer

        ' FG is 1000 when MyU is 1 and 1 / ConvG when MyU is 2 or more; a MyU of 0 or less keeps
        ' the 1000 default.
        Dim FG As Double = 1000
        Select Case MyU
            Case 1
                FG = 1000
            Case Is >= 2 'FT / FS
                FG = 1 / MyI.ConvG
        End Select

        Dim NX As Integer = Pw.GetUpperBound(0)
        Dim NY As Integer = Pw.GetUpperBound(1)
        For ix = 0 To NX
            For iy = 0 To NY
                If Pw(ix, iy).IsActive = True Then
                    Pw(ix, iy).u = (Pw(ix, iy).H - Pw(ix, iy).Y) * GW.g / (FG)
                Else
                    Pw(ix, iy).u = 0
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns the pore pressure at (Xi, Yi). Inside the grid it interpolates placed u values;
    ''' above the grid it is hydrostatic below the surface level ZS; below the grid it extends the
    ''' bottom-row head. Points left or right of the grid use column 0 or column NX alone, and any
    ''' path that sets nothing returns the initial 0.
    ''' </summary>
    Public Function U_FlowNetXYZ(ByVal MyN As Integer, ByRef Pw(,) As GroundWaterPoint, ByRef MyW As WallInstance, ByRef GWT As GroundWaterStageData, ByRef Xi As Double, ByRef Yi As Double, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef GW As GroundWater) As Double

        Dim NX As Integer = Pw.GetUpperBound(0)
        Dim NY As Integer = Pw.GetUpperBound(1)
        Dim ix As Integer
        Dim iy As Integer
        Dim H1 As Double
        Dim u1 As Double
        Dim H2 As Double
        Dim u2 As Double
        Dim yX As Double
        Dim UFX As Double = 0
        Dim FG As Double = 1000

        Dim ZS As Double
        Select Case MyU
            Case 1
                FG = 1000
            Case Is >= 2 'FT / FS
                FG = 1 / MyI.ConvG
        End Select


        'Set Surface Level
        If Xi <= MyW.X Then
            ' The surface level is GWT.Z at or left of the wall X and GWT.Zexc right of it; a
            ' custom surface, when enabled, overrides both.
            ZS = GWT.Z
        Else
            ZS = GWT.Zexc
        End If




        If GWT.UseCustomSurface = True Then
            ZS = GWT.CustomSurface.Y_Surface(Xi)
        End If

        ' The comparisons are strict, so an Xi exactly on the first or last column goes to the
        ' edge-column branches.
        If Xi > Pw(0, 0).X And Xi < Pw(NX, 0).X Then

            For ix = 0 To NX - 1

                If Xi >= Pw(ix, 0).X And Xi <= Pw(ix + 1, 0).X Then  'Check if X is between columns i and I+1
                    yX = Find_VALinBetweenX(Xi, Pw(ix, 0).X, Pw(ix, 0).Y, Pw(ix + 1, 0).X, Pw(ix + 1, 0).Y)

                    If Yi <= yX And Yi >= Pw(ix, NY).Y Then
                        ' H1 and H2 are the elevations, not heads, of rows iy and iy + 1 at Xi,
                        ' and u1 and u2 are the matching pressures. Inactive nodes enter with the
                        ' zero u that PlaceU_FiniteDifferenceFlow gave them.
                        For iy = 0 To NY - 1
                            H1 = Find_VALinBetweenX(Xi, Pw(ix, iy).X, Pw(ix, iy).Y, Pw(ix + 1, iy).X, Pw(ix + 1, iy).Y)
                            H2 = Find_VALinBetweenX(Xi, Pw(ix, iy + 1).X, Pw(ix, iy + 1).Y, _
                                                               Pw(ix + 1, iy + 1).X, Pw(ix + 1, iy + 1).Y)

                            If Yi <= H1 And Yi >= H2 Then
                                u1 = Find_VALinBetweenX(Xi, Pw(ix, iy).X, Pw(ix, iy).u, Pw(ix + 1, iy).X, Pw(ix + 1, iy).u)
                                u2 = Find_VALinBetweenX(Xi, Pw(ix, iy + 1).X, Pw(ix, iy + 1).u, _
                                               Pw(ix + 1, iy + 1).X, Pw(ix + 1, iy + 1).u)
                                ' A point above the surface level leaves UFX at 0, and the jump to
                                ' TheNext ends the whole search either way.
                                If Yi > ZS Then
                                    GoTo TheNext
                                End If
                                Try
                                    UFX = Find_VALinBetweenX(Yi, H1, u1, H2, u2)
                                Catch ex As Exception
                                    UFX = 0
                                End Try

                                GoTo TheNext
                            End If
                        Next

                    Else
                        ' The pressure is hydrostatic from ZS: ZS = 10, Yi = 8, g = 9.81 and FG =
                        ' 1000 give 0.01962. There is no Exit For, so an Xi lying exactly on a
                        ' column also matches the next pair and recomputes the same value.
                        If Yi > yX Then 'Saturated Below Left Wall

                            If Yi < ZS Then
                                UFX = (ZS - Yi) * GW.g / FG
                            End If

                        ElseIf Yi < Pw(ix, NY).Y Then  'Did Not find boundary within the wall
                            H1 = Find_VALinBetweenX(Xi, Pw(ix, NY).X, Pw(ix, NY).H, Pw(ix + 1, NY).X, Pw(ix + 1, NY).H)
                            UFX = (H1 - Yi) * GW.g / FG
                            Exit For
                        End If
                    End If

                End If

            Next

        ElseIf Xi <= Pw(0, 0).X Then
            ' Only column 0 is used. A band needs Yi strictly above its lower row, so a Yi exactly
            ' at the bottom row matches no band and returns 0.
            If Yi <= Pw(0, 0).Y And Yi >= Pw(0, NY).Y Then

                For iy = 0 To NY - 1

                    If Yi <= Pw(0, iy).Y And Yi > Pw(0, iy + 1).Y Then
                        If Pw(0, iy).IsActive = True And Pw(0, iy + 1).IsActive = True Then
                            'u = (h - y ) * g/gamma
                            UFX = Find_VALinBetweenX(Yi, Pw(0, iy).Y, Pw(0, iy).u, Pw(0, iy + 1).Y, Pw(0, iy + 1).u)
                            Exit For
                        Else
                            UFX = 0
                            Exit For
                        End If

                    End If
                Next

            ElseIf Yi > Pw(0, 0).Y Then 'Saturated Below Left Wall
                If Yi < ZS Then
                    UFX = (ZS - Yi) * GW.g / FG
                Else
                    UFX = 0
                End If

            ElseIf Yi < Pw(0, NY).Y Then  'Did Not find boundary within the wall
                ' The bottom-left head is used directly, so the pressure grows by g / FG for each
                ' unit of depth below that node.
                H1 = Pw(0, NY).H
                UFX = (H1 - Yi) * GW.g / FG

            End If


        ElseIf Xi >= Pw(NX, 0).X Then

            ' Mirrors the left-edge case on the last column NX, with the same band and activity
            ' rules.
            If Yi <= Pw(NX, 0).Y And Yi >= Pw(NX, NY).Y Then

                For iy = 0 To NY - 1
                    If Yi <= Pw(NX, iy).Y And Yi > Pw(NX, iy + 1).Y Then
                        If Pw(NX, iy).IsActive = True And Pw(NX, iy + 1).IsActive = True Then
                            'u = (h - y ) * g/gamma
                            UFX = Find_VALinBetweenX(Yi, Pw(NX, iy).Y, Pw(NX, iy).u, Pw(NX, iy + 1).Y, Pw(NX, iy + 1).u)
                            Exit For
                        Else
                            UFX = 0
                            Exit For
                        End If

                    End If
                Next


            ElseIf Yi > Pw(NX, 0).Y Then 'Saturated Below Left Wall

                If Yi < ZS Then
                    UFX = (ZS - Yi) * GW.g / FG
                Else
                    UFX = 0

                End If
            ElseIf Yi < Pw(NX, NY).Y Then  'Did Not find boundary within the wall
                H1 = Pw(NX, NY).H
                UFX = (H1 - Yi) * GW.g / FG

            End If

        End If

TheNext:

        Return UFX

    End Function

    ''' <summary>
    ''' Writes stage MyN pressures onto the left (WpresL) and right (WpresR) wall faces at the
    ''' elevations MyW.RES.EL, which the loops treat as running downward from node 0 to node Nd.
    ''' Column ru at the wall X feeds the left face, and column rv at the wall X plus the section
    ''' width L feeds the right face. Above the ground surface, hydrostatic values then replace the
    ''' flow-net values, and a plugged lining zeroes pressures above the water level.
    ''' </summary>
    Public Sub U_Wall_FlowNet(ByVal MyN As Integer, ByRef Pw(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, _
                ByRef MyW As WallResults, ByRef MyU As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, _
                ByRef MyWInst As WallInstance, ByRef GW As GroundWater, ByRef P3 As Project3D_Deep)

        Dim rx As Integer
        Dim ir As Integer
        Dim ru As Integer
        Dim rv As Integer
        Dim rw As Integer
        Dim ix As Integer
        Dim iy As Integer
        Dim H1 As Double
        Dim h2 As Double
        Dim m As Double
        Dim b As Double
        Dim ZS As Double
        Dim ZSexc As Double
        Dim hInt As Double
        Dim Xw As Double
        Dim zc As Double
        Dim FG As Double = 1000
        Dim L As Double
        Dim UseTL As Double
        Dim UseBL As Double
        Dim turnRed As Double
        ZS = GWT.Z
        ZSexc = GWT.Zexc
        Xw = MyWInst.X
        ' zc is the X of the first right-hand surface point; with a custom surface, the
        ' excavation-side level is read there.
        zc = DS.Staging(Windex).S(MyN).SurfaceR(0).X

        If GWT.UseCustomSurface = True Then
            ZS = GWT.CustomSurface.Y_Surface(MyWInst.X)
            ZSexc = GWT.CustomSurface.Y_Surface(zc)
        End If
        L = P3.WallSections(MyWInst.MyWallIndex).GetSectionWidth


        ' turnRed is the active wall length. When the active top and bottom coincide, the
        ' instance's Top and its own L member define the wall bottom instead.
        UseTL = DS.Staging(Windex).S(MyN).WallTopActive
        UseBL = DS.Staging(Windex).S(MyN).WallBottomActive
        turnRed = UseTL - UseBL
        If turnRed = 0 Then
            UseTL = MyWInst.Top
            turnRed = MyWInst.L
            UseBL = MyWInst.Top - turnRed
        End If


        Select Case MyU
            Case 1
                FG = 1000
            Case Is >= 2 'FT / FS
                FG = 1 / DS.ProjectInfo.ConvG
        End Select
        Dim NX As Integer = Pw.GetUpperBound(0)
        Dim NY As Integer = Pw.GetUpperBound(1)
        For ix = 0 To NX
            ' Columns are matched exactly at 4 decimals, and the last match wins. A result of 0
            ' counts as not found and triggers the ±0.25 tolerance search, where the first column
            ' in range wins.
            If Math.Round(Pw(ix, 0).X, 4) = Math.Round(MyWInst.X, 4) Then
                ru = ix

            End If

            If Math.Round(Pw(ix, 0).X, 4) = Math.Round(MyWInst.X + L, 4) Then
                rv = ix

            End If
        Next

        If ru = 0 Then
            For ix = 0 To NX
                If Pw(ix, 0).X >= MyWInst.X - 0.25 And Pw(ix, 0).X <= MyWInst.X + 0.25 Then
                    ru = ix
                    Exit For
                End If
            Next
        End If

        If rv = 0 Then
            For ix = 0 To NX
                If Pw(ix, 0).X >= MyWInst.X + L - 0.25 And Pw(ix, 0).X <= MyWInst.X + L + 0.25 Then
                    rv = ix
                    Exit For
                End If
            Next
        End If


trywallAgainLeft:
        For iy = 0 To NY
            ' rw is the row at the wall bottom, matched at 2 decimals. If only the tolerance
            ' search finds it, the rerun of the exact match leaves rw at the tolerance row.
            If Math.Round(Pw(ru, iy).Y, 2) = Math.Round(UseTL - turnRed, 2) Then
                rw = iy
            End If
        Next

        If rw = 0 Then
            For iy = 0 To NY
                If Pw(ru, iy).Y >= UseTL - turnRed - 0.25 And Pw(ru, iy).Y <= UseTL - turnRed + 0.25 Then
                    rw = iy
                    GoTo trywallAgainLeft
                End If
            Next
        End If

        ' Each band above rw is spread linearly over the wall nodes inside it. With H1 = 10, h2 =
        ' 8, u = 0.02 at the top and u = 0.04 at the bottom, m = -0.01, so a node at EL = 9 gets
        ' 0.02 + (-0.01)(9 - 10) = 0.03.
        For iy = 0 To rw - 1
            H1 = Pw(ru, iy).Y
            h2 = Pw(ru, iy + 1).Y
            If Pw(ru, iy).IsActive = True And Pw(ru, iy + 1).IsActive = True Then


                m = (Pw(ru, iy + 1).u - Pw(ru, iy).u) / (h2 - H1)
                b = Pw(ru, iy).u

                For ir = rx To MyW.GetNd()
                    If MyW.RES.EL(ir) <= H1 And MyW.RES.EL(ir) >= h2 Then
                        MyW.WpresL(ir, MyN) = b + m * (MyW.RES.EL(ir) - H1)
                    End If
                    If MyW.RES.EL(ir) < h2 Then
                        ' The next band's scan starts one node back, so a node sitting on the
                        ' shared boundary is checked again.
                        rx = Math.Max(0, ir - 1)
                        Exit For
                    End If
                Next
                If iy + 1 = rw Then
                    MyW.WpresL(MyW.GetNd(), MyN) = Pw(ru, iy + 1).u
                End If


            Else
                For ir = rx To MyW.GetNd()
                    If MyW.RES.EL(ir) <= H1 And MyW.RES.EL(ir) >= h2 Then
                        MyW.WpresL(ir, MyN) = 0
                    End If
                    If MyW.RES.EL(ir) < h2 Then
                        Exit For
                    End If
                Next


            End If
        Next

        'Surtop
        UseBL = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y
        ' UseBL now holds the elevation of the last left surface point of staging 0. Nodes from
        ' the wall top down to that level get g(ZS - EL)/FG, clamped at 0.
        If ZS > UseBL Then
            hInt = ZS
            For ix = 0 To MyW.Nd
                If MyW.RES.EL(ix) < UseBL Then
                    Exit For
                Else
                    MyW.WpresL(ix, MyN) = Math.Max(GW.g * (hInt - MyW.RES.EL(ix)) / FG, 0)
                End If

            Next
        End If

        'SurTopEXC
        rx = 0
        ' The right face repeats the band interpolation on column rv and stops at the same row rw;
        ' rx restarts at the top node.
        For iy = 0 To rw - 1

            H1 = Pw(rv, iy).Y
            h2 = Pw(rv, iy + 1).Y
            If Pw(rv, iy).IsActive = True And Pw(rv, iy + 1).IsActive = True Then
                m = (Pw(rv, iy + 1).u - Pw(rv, iy).u) / (h2 - H1)
                b = Pw(rv, iy).u

                For ir = rx To MyW.Nd
                    If MyW.RES.EL(ir) <= H1 And MyW.RES.EL(ir) >= h2 Then
                        MyW.WpresR(ir, MyN) = b + m * (MyW.RES.EL(ir) - H1)
                    End If
                    If MyW.RES.EL(ir) < h2 Then
                        Exit For
                    End If
                Next
                If iy + 1 = rw Then
                    MyW.WpresR(MyW.Nd, MyN) = Pw(rv, iy + 1).u
                End If

            Else
                For ir = rx To MyW.Nd
                    If MyW.RES.EL(ir) <= H1 And MyW.RES.EL(ir) >= h2 Then
                        MyW.WpresR(ir, MyN) = 0
                    End If
                    If MyW.RES.EL(ir) < h2 Then
                        rx = Math.Max(0, ir - 1)
                        Exit For
                    End If
                Next

            End If

        Next

        If ZSexc > DS.Staging(0).S(MyN).SurfaceR(0).Y Then
            hInt = ZSexc
            For ix = 0 To MyW.Nd
                If MyW.RES.EL(ix) < DS.Staging(0).S(MyN).SurfaceR(0).Y Then
                    Exit For
                Else
                    MyW.WpresR(ix, MyN) = Math.Max(GW.g * (hInt - MyW.RES.EL(ix)) / FG, 0)
                End If
            Next
        End If

        ' A plugged side loses its pressure at nodes above that side's water level. Windex chooses
        ' which staging's plug flags apply, and values other than 0 or 1 change nothing.
        If GWT.UseLining = True Then

            Select Case Windex

                Case 0
                    If DS.Staging(0).S(MyN).WaterIsPluggedLeft = True Then

                        For ix = 0 To MyW.Nd
                            If MyW.RES.EL(ix) > ZS Then
                                MyW.WpresL(ix, MyN) = 0
                            End If
                        Next
                    End If

                    If DS.Staging(0).S(MyN).WaterIsPluggedRight = True Then

                        For ix = 0 To MyW.Nd
                            If MyW.RES.EL(ix) > ZSexc Then
                                MyW.WpresR(ix, MyN) = 0
                            End If
                        Next
                    End If

                Case 1
                    If DS.Staging(1).S(MyN).WaterIsPluggedLeft = True Then
                        For ix = 0 To MyW.Nd
                            If MyW.RES.EL(ix) > ZS Then
                                MyW.WpresL(ix, MyN) = 0
                            End If
                        Next
                    End If
                    If DS.Staging(1).S(MyN).WaterIsPluggedRight = True Then
                        For ix = 0 To MyW.Nd
                            If MyW.RES.EL(ix) > ZSexc Then
                                MyW.WpresR(ix, MyN) = 0
                            End If
                        Next
                    End If
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Adds a column at each custom surface point X, rounded to 3 decimals. A point is skipped if
    ''' it lies between a wall's X and that staging's first right surface point; the right wall is
    ''' checked only when UseRightWall is set.
    ''' </summary>
    Public Sub InsertPointsForCustomWaterSurface(ByRef PW(,) As GroundWaterPoint, ByRef GS As SurfaceLine, ByRef DS As DesignSection, ByRef MyN As Integer)
        Dim i As Integer
        Dim ix As Integer
        Dim NX As Integer
        Dim Xi As Double
        For IX = 0 To GS.PT.GetUpperBound(0)
checkX:
            NX = PW.GetUpperBound(0)
            Xi = Math.Round(GS.PT(IX).X, 3)
            If Xi >= DS.Staging(0).MyWall.X And Xi <= DS.Staging(0).S(MyN).SurfaceR(0).X Then GoTo nextX
            If DS.UseRightWall = True Then
                If Xi >= DS.Staging(1).MyWall.X And Xi <= DS.Staging(1).S(MyN).SurfaceR(0).X Then GoTo nextX
            End If


            ' Column pairs up to (NX - 2, NX - 1) are searched. After an insertion, the same point
            ' is rechecked, and the exact match on the new column moves the loop on.
            For i = 0 To NX - 2
                If Math.Round(PW(i, 0).X, 3) = Xi Then Exit For
                If PW(i, 0).X < Xi And Xi < PW(i + 1, 0).X Then GoTo insertpoint
            Next

            GoTo nextX
insertpoint:
            Insert_Column_InGWParray(PW, i + 1, Xi)
            GoTo checkX

nextX:


        Next


    End Sub

    ''' <summary>
    ''' Aligns columns with the interior points of D, skipping the first and last points. A point
    ''' within dx of a neighbouring column moves that whole column onto it; otherwise a new column
    ''' is inserted. After each change, the point is rescanned.
    ''' </summary>
    Public Sub InsertPointsForStageSurface(ByRef PW(,) As GroundWaterPoint, ByRef D() As Dpoint, ByRef MyU As Integer, Optional ByRef NxWall As Integer = -1)

        Dim i As Integer, n As Integer, ix As Integer
        Dim dx As Double = 1
        If MyU > 1 Then dx = 0.5

        If NxWall < 0 Then
            ' Any exception silently stops the remaining points and leaves the grid as modified so
            ' far.
            Try
                For i = 1 To D.GetUpperBound(0) - 1
checkPoint:
                    For ix = 1 To PW.GetUpperBound(0) - 1
                        If Math.Round(PW(ix, 0).X, 2) = Math.Round(D(i).X, 2) Then Exit For
                        ' The left column is tried first. For columns at 10 and 13 with dx = 1, a
                        ' point at 10.6 moves the left column, 12.5 moves the right column, and
                        ' 11.5 inserts a new column.
                        If D(i).X > PW(ix - 1, 0).X And D(i).X < PW(ix, 0).X Then

                            If D(i).X < PW(ix - 1, 0).X + dx Then
                                If ix < 1 Then GoTo checkPoint
                                n = ix - 1
                                For iy = 0 To PW.GetUpperBound(1)
                                    PW(n, iy).X = D(i).X
                                Next
                                GoTo checkPoint
                            ElseIf D(i).X > PW(ix, 0).X - dx Then
                                n = ix
                                For iy = 0 To PW.GetUpperBound(1)
                                    PW(n, iy).X = D(i).X
                                Next
                                GoTo checkPoint

                            Else
                                Insert_Column_InGWParray(PW, ix, D(i).X)
                                GoTo checkPoint
                            End If
                        End If

                    Next
                Next
            Catch ex As Exception

            End Try
        Else
            ' The wall column NxWall is never moved: a snap onto it becomes an insertion. NxWall
            ' grows whenever an insertion lands at or before it, so the ByRef index still points
            ' at the wall.
            Try
                For i = 1 To D.GetUpperBound(0) - 1
checkPointWall:
                    For ix = 1 To PW.GetUpperBound(0) - 1
                        If Math.Round(PW(ix, 0).X, 2) = Math.Round(D(i).X, 2) Then Exit For
                        If D(i).X > PW(ix - 1, 0).X And D(i).X < PW(ix, 0).X Then

                            If D(i).X < PW(ix - 1, 0).X + dx Then
                                If ix < 1 Then GoTo checkPointWall
                                n = ix - 1
                                If n = NxWall Then
                                    Insert_Column_InGWParray(PW, ix, D(i).X)
                                Else
                                    For iy = 0 To PW.GetUpperBound(1)
                                        PW(n, iy).X = D(i).X
                                    Next
                                End If

                                GoTo checkPointWall
                            ElseIf D(i).X > PW(ix, 0).X - dx Then
                                n = ix
                                If n <> NxWall Then
                                    For iy = 0 To PW.GetUpperBound(1)
                                        PW(n, iy).X = D(i).X
                                    Next
                                Else
                                    Insert_Column_InGWParray(PW, ix, D(i).X)
                                    NxWall = NxWall + 1
                                End If
                                GoTo checkPointWall

                            Else
                                Insert_Column_InGWParray(PW, ix, D(i).X)
                                If ix <= NxWall Then NxWall = NxWall + 1
                                GoTo checkPointWall
                            End If
                        End If

                    Next
                Next


            Catch ex As Exception
            End Try
        End If



    End Sub

    ''' <summary>
    ''' Puts grid rows 0.05 above and 0.05 below each layer boundary from layer index 2 onward; EL =
    ''' 5 adds rows at 5.05 and 4.95. Values not strictly inside the grid's top and bottom
    ''' elevations are skipped.
    ''' </summary>
    Public Sub WaterFlow_InsertBoundaryPointsAtLayers(ByRef B As Boring, ByRef PW(,) As GroundWaterPoint, ByRef MyI As ProjectInformation)

        Dim i As Integer
        Dim mYU As Double
        Dim miU As Double
        Dim yU As Double
        Dim tol As Double = 0.05
        Dim DEPTOP As Double = PW.GetUpperBound(1)
        mYU = PW(0, 0).Y
        miU = PW(0, CInt(DEPTOP)).Y
        If B.MyLayers.Count - 1 <= 1 Then GoTo finish
        For i = 2 To B.MyLayers.Count - 1

            If B.MyLayers(i).EL >= mYU Then GoTo nextI
            If B.MyLayers(i).EL <= miU Then GoTo nextI
            yU = B.MyLayers(i).EL + tol

            If yU >= mYU Then GoTo nextTol
            If yU <= miU Then GoTo nextTol

            Insert_GWProw(PW, yU)

nextTol:
            yU = B.MyLayers(i).EL - tol

            If yU >= mYU Then GoTo nextI
            If yU <= miU Then GoTo nextI

            Insert_GWProw(PW, yU)
nextI:
        Next

finish:
    End Sub


    ''' <summary>
    ''' Adds a row at each midpoint of consecutive layer elevations, rounded with Math.Round's
    ''' default to-even rule: 10 and 5 give 7.5, which rounds to 8.
    ''' </summary>
    Public Sub WaterFlow_InsertBoundaryPointsAtMidLayer(ByRef B As Boring, ByRef PW(,) As GroundWaterPoint, ByRef MyI As ProjectInformation)

        Dim i As Integer
        Dim y1 As Double
        Dim y2 As Double
        Dim yU As Double
        If B.MyLayers.Count = 1 Then Exit Sub
        Dim DEPTOP As Double = PW.GetUpperBound(1)
        y1 = PW(0, 0).Y
        y2 = PW(0, CInt(DEPTOP)).Y


        For i = 1 To B.MyLayers.Count - 2


            yU = Math.Round(0.5 * ((B.MyLayers(i).EL + B.MyLayers(i + 1).EL)))


            If yU >= y1 Then GoTo nextI
            If yU <= y2 Then GoTo nextI
            Insert_GWProw(PW, yU)
nextI:
        Next
    End Sub

    ''' <summary>
    ''' insCol is a row index: the row after the first pair in column 0 that strictly brackets yIns.
    ''' A yIns equal to an existing row, or outside the grid, leaves the grid unchanged. Later rows
    ''' shift down by one, and the new row gets only Y = yIns and X from row 0 of its column.
    ''' </summary>
    Public Sub Insert_GWProw(ByRef Pw(,) As GroundWaterPoint, ByRef yIns As Double)
        Dim i As Integer
        Dim insCol As Integer = -1
        For i = 0 To Pw.GetUpperBound(1) - 1
            If Pw(0, i).Y > yIns And Pw(0, i + 1).Y < yIns Then
                insCol = i + 1
                Exit For
            End If
        Next
        If insCol < 1 Then Exit Sub

        Dim NXN As Integer = Pw.GetUpperBound(0)
        Dim NYN As Integer = Pw.GetUpperBound(1)
        Dim iY As Integer
        Dim jY As Integer
        Dim NPW(NXN, NYN + 1) As GroundWaterPoint
        For jY = 0 To insCol - 1
            For iY = 0 To NXN
                NPW(iY, jY) = Pw(iY, jY)
            Next
        Next

        For jY = insCol + 1 To NYN + 1

            For iY = 0 To NXN
                NPW(iY, jY) = Pw(iY, jY - 1)
            Next

        Next
        jY = insCol
        For iY = 0 To NXN
            NPW(iY, jY).Y = yIns
            NPW(iY, jY).X = NPW(iY, 0).X
        Next
        ReDim Pw(NXN, NYN + 1)

        Pw = NPW


    End Sub


    ''' <summary>
    ''' Niter is overwritten with 100. Set_GroundWaterGrid_RT_Wal fills NxWall, ux, ut and ub, which
    ''' the following boundary, node and refinement calls depend on, so the call order matters.
    ''' </summary>
    Public Sub Solve_FiniteDifferenceFlow_RT_Wal(ByVal MyN As Integer, ByVal Niter As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, ByRef GRF As GraphSetting, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, MyB As Boring, ByRef UseCustomLineMode As Boolean, ByRef MyWinst As WallInstance, PlaceWaterPressuresFlowNet As Boolean, ByRef p3 As Project3D_Deep)

        Niter = 100
        Try

            Dim RDdepth As Double = MyW.RES.X
            If R.y(1) = R.y(2) Then RDdepth = Math.Max(RDdepth, R.x(2))


            Dim NxWall() As Integer
            Dim ux As Integer
            Dim ut As Integer
            Dim ub As Integer
            Set_GroundWaterGrid_RT_Wal(MyN, R, MyW, MyST, MyST.Pwp, GWT, GRF, NxWall, ux, ut, ub, MySoils, tempUserCode, MyB, DS, UseCustomLineMode, MyWinst, p3)
            Set_DefaultFlowBoundaries_RT_Wall(MyN, R, MyW, MyST, MyST.Pwp, GWT, ux, ut, ub)
            Set_FullFlowNodes_RT_Wal(MyN, MyW, MyST.Pwp, GWT, NxWall, ux, ut, ub, R)

            Second_Round_Refine_GW_RT_Wal(MyN, R, MyST.Pwp, NxWall, GWT)

            ' The node at (ut, NxWall(ut)) and the node at (NX, NxWall(NX)) are fixed as defined
            ' heads before iterating.
            MyST.Pwp(ut, NxWall(ut)).DefinedHead = True
            Dim NX As Integer = MyST.Pwp.GetUpperBound(0)
            MyST.Pwp(NX, NxWall(NX)).DefinedHead = True

            If R.DrainBackFace = True Then
                RT_Wall_DrainBackFace(MyN, MyST.Pwp, MyST.Water, RDdepth, R)
            End If

            If MyST.Water.Mode = PorePressureMode.FEM Then ' FEM SOLUTIONS
                Perform_FiniteDifferenceFlowIterationsFEM(DS, MyN, MyST.Pwp)
            Else
                Perform_FiniteDifferenceFlowIterations(MyST.Pwp, Niter, NxWall)
            End If

            MyST.FlowNetIsCalculated = True
            PlaceU_FiniteDifferenceFlow(MyST.Pwp, MyU, DS.ProjectInfo, DS.Staging(0).Water)

            If PlaceWaterPressuresFlowNet = True Then
                U_Wall_FlowNet_RT(MyN, R, MyW, MyST, GWT, MyU, DS.ProjectInfo, DS.Staging(0).Water, MyWinst, p3)
            End If

        Catch ex As Exception
            ' Any failure shows the exception text and clears FlowNetIsCalculated, so the flag
            ' ends up true only when every step completed.
            MsgBox(ex.ToString)
            MyST.FlowNetIsCalculated = False
            Exit Sub
        End Try


        MyST.FlowNetIsCalculated = True


    End Sub

End Module
