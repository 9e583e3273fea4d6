' Recomputes the stage ground surfaces of a design section after its walls or stages change, then
' repositions everything that depends on those surfaces. Recheck_Stages runs the sequence: it
' clips each staging's left and right surface point arrays to the section limits and wall
' positions, and it keeps the boundary surfaces of neighbouring stagings in step. It then
' repositions supports, surcharges, line loads, footings, groundwater, prescribed loads and train
' embankment points, in that order. Recheck_StageCoord and Recheck_StageCoord_OneWall do the
' per-stage clipping, shrinking or trimming the SurfaceL and SurfaceR arrays in place through the
' ByRef stage lists.
Imports HelixPile.ModMain
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_TrainLoads

Partial Module MOD_Stages

    ''' <summary>
    ''' Order matters: surfaces are clipped first, then shared wall boundaries are reconciled, and
    ''' only then are loads, footings and water placed, because each of those reads the finished
    ''' surfaces.
    ''' </summary>
    Public Sub Recheck_Stages(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As Project3D_Deep)
        Dim z As Integer
        Dim S As Integer
        Dim cnt As Integer
        Dim NW As Integer = DS.GetNumberOfWalls
        DS.AdjustStagesForNoWalls()
        ModMain.Recheck_StageCoord(DS.Stages(), MyI, DS)

        ' When DontUseWalls is set, all wall-dependent surface work is skipped, but the load,
        ' footing and water steps below still run.
        If DS.DontUseWalls Then
        Else

            If NW > 0 Then

                'First Wall
                S = 0
                ' The first staging is clipped here using the module-level Project3D rather than
                ' the P3 argument.
                Recheck_StageCoord(S:=DS.Staging(0).S, ST:=DS.Staging, MyI:=MyI, DS:=DS, P3:=MOD_3D_Project.Project3D)

                'Last wall
                S = NW
                ' The last staging sees only its left neighbour's wall and no wall to its right.
                MOD_DesignSection.Recheck_StagePoints_OneWall(DS.Staging(S).S, DS.Staging(S).MyWall, DS.Staging(S - 1).MyWall, Nothing, P3.WallSections, DS.Staging(S).RT_Wal)
                Call CopyStageSurfaceLeftSideToRight(DS.Staging(S).S, DS.Staging(S - 1).S)
                ' The loop runs inclusively to GetNumberOfStages and pins the final right-surface
                ' point of the last staging to the project's right limit.
                For z = 0 To DS.GetNumberOfStages
                    DS.Staging(S).S(z).SurfaceR(DS.Staging(S).S(z).SurfaceR.GetUpperBound(0)).X = MyI.Right
                Next


                ' The middle stagings are walked from right to left. Each receives its left
                ' neighbour's wall and the next wall DS.MyWall(S + 1).
                For S = NW - 1 To 1 Step -1
                    MOD_DesignSection.Recheck_StagePoints_OneWall(DS.Staging(S).S, DS.Staging(S).MyWall, DS.Staging(S - 1).MyWall, DS.MyWall(S + 1), P3.WallSections, DS.Staging(S).RT_Wal)
                    Call CopyStageSurfaceLeftSideToRight(DS.Staging(S).S, DS.Staging(S - 1).S)

                Next S
                'First Wall
                S = 0
                ' The first staging is processed last, with no wall on its left. Its right side is
                ' then matched against staging 1.
                MOD_DesignSection.Recheck_StagePoints_OneWall(DS.Staging(S).S, DS.Staging(S).MyWall, Nothing, DS.MyWall(S + 1), P3.WallSections, DS.Staging(S).RT_Wal)
                Call CopyStageSurfaceRightSideToLeft(DS.Staging(S).S, DS.Staging(S + 1).S)


            Else
                ' With no walls, only staging 0 exists, so it is clipped and recomputed with no
                ' neighbouring walls.
                S = 0
                Recheck_StageCoord(S:=DS.Staging(S).S, ST:=DS.Staging, MyI:=MyI, DS:=DS, P3:=MOD_3D_Project.Project3D)
                MOD_DesignSection.Recheck_StagePoints_OneWall(DS.Staging(S).S, DS.Staging(S).MyWall, Nothing, Nothing, P3.WallSections, DS.Staging(S).RT_Wal)
            End If

            ' RT wall points are recomputed after the ordinary pass. Each recomputed surface is
            ' then passed to Copy_Surface together with the neighbour surface that faces it, so
            ' shared boundaries stay identical.
            If DS.Staging(0).MyWall.UseRT_Wall Then
                Call MOD_RT_WALL.Recheck_StagePoints_RT_Wall(DS.Staging(0).S, DS.Staging(0).RT_Wal, DS.Staging(0).MyWall)
                If DS.UseRightWall Then
                    For S = 0 To DS.GetNumberOfStages
                        Call Copy_Surface(DS.Staging(0).S(S).SurfaceR, DS.Staging(1).S(S).SurfaceL)
                    Next S
                End If
            End If

            If DS.GetNumberOfWalls > 0 Then
                For S = 1 To DS.GetNumberOfWalls
                    ' Each wall staging from 1 up pairs its left surface with the previous
                    ' staging's right surface. Only stagings short of the last also pair their
                    ' right surface with the next staging.
                    If DS.Staging(S).MyWall.UseRT_Wall Then
                        Call MOD_RT_WALL.Recheck_StagePoints_RT_Wall(DS.Staging(S).S, DS.Staging(S).RT_Wal, DS.Staging(S).MyWall)
                        For z = 0 To DS.GetNumberOfStages
                            Call Copy_Surface(DS.Staging(S).S(z).SurfaceL, DS.Staging(S - 1).S(z).SurfaceR)
                        Next
                        If S < DS.GetNumberOfWalls Then
                            For z = 0 To DS.GetNumberOfStages
                                Call Copy_Surface(DS.Staging(S).S(z).SurfaceR, DS.Staging(S + 1).S(z).SurfaceL)
                            Next
                        End If
                    End If
                Next
            End If
        End If

        ' Every repositioning step is wrapped in a Try that discards exceptions, so a failure
        ' leaves that group unchanged while the later steps still run.
        Try
            Recheck_SupportLengths(DS.Supports, DS.Staging(0).S, DS.ProjectInfo, DS, MOD_3D_Project.Project3D)
        Catch ex As Exception

        End Try

        Try
            Recheck_SurchargeXY(DS.Surcharges, MyI, DS.Staging(0).S(0), DS, MOD_3D_Project.Project3D)
        Catch ex As Exception

        End Try



        Try
            ' An empty list skips the loop. Only surcharges flagged IsSurface are refitted to the
            ' new surfaces.
            If DS.Surcharges.Count = 0 Then
            Else
                cnt = DS.Surcharges.Count - 1
                For S = 0 To cnt
                    If DS.Surcharges(S).IsSurface Then
                        Call MOD_DesignSection.AdjustSurfaceSurcharge(DS.Surcharges(S), DS.Staging, DS)
                    End If
                Next S
            End If
        Catch ex As Exception

        End Try

        Try
            Call MOD_DesignSection.Remove_BAD_SurfaceSurcharges(DS.Surcharges, DS)
        Catch ex As Exception

        End Try


        Try
            If DS.LineLoads.Count = 0 Then
            Else
                cnt = DS.LineLoads.Count - 1

                Call Recheck_LineLoadXY(DS.LineLoads, MyI, DS.Staging(0).S(0), DS)

            End If
        Catch ex As Exception

        End Try

        Try
            If DS.LineLoads.Count = 0 Then
            Else
                cnt = DS.LineLoads.Count - 1
                For S = 0 To cnt
                    If DS.LineLoads(S).IsSurface Then
                        Call MOD_DesignSection.AdjustSurfaceLineLoad(DS.LineLoads(S), DS, P3)
                    End If
                Next S
            End If
        Catch ex As Exception

        End Try

        ' A Nothing footing list is skipped. Otherwise each footing re-derives its level from the
        ' design section.
        If Not P3.Footings Is Nothing Then
            Try
                cnt = P3.Footings.Count - 1
                For S = 0 To cnt
                    P3.Footings(S).AdjustFootingLevel(DS)
                Next
            Catch ex As Exception

            End Try
        End If

        ' Groundwater is set for staging 0 across every stage first, because the loop below chains
        ' from it.
        Call MODwater.Set_GroundWaterEL(DS.Staging(0).Water, 0, DS.GetNumberOfStages, DS, 0)

        If DS.GetNumberOfWalls > 0 Then
            For z = 1 To DS.GetNumberOfWalls
                For S = 0 To DS.GetNumberOfStages

                    ' Unless a stage has its own centre water level, each wall staging takes the
                    ' previous staging's Zexc as its Z. The value therefore propagates left to
                    ' right through the walls.
                    If Not DS.Staging(z).S(S).UseDifferentCenterWaterEL Then
                        DS.Water(z, S).Z = DS.Water(z - 1, S).Zexc
                    End If

                Next S
            Next z
        End If

        Try
            If DS.PrescribedLoads.Count = 0 Then
            Else
                cnt = DS.PrescribedLoads.Count - 1

                For S = 0 To cnt
                    z = DS.PrescribedLoads(S).WallIndex
                    ' A prescribed load sits at the horizontal centre of its wall. For example, a
                    ' wall with X = 4 and W = 1 gives X = 4.5.
                    DS.PrescribedLoads(S).X = DS.Staging(z).MyWall.X + DS.Staging(z).MyWall.W / 2
                Next S
            End If
        Catch ex As Exception

        End Try

        Call MOD_TrainLoads.TrainTrackLoad.SetEmbankmentBasePTSallStagesAllTrains(DS, P3)

    End Sub
    ''' <summary>
    ''' Clips every stage of the first staging. Left surfaces start at the project's left limit.
    ''' Right surfaces end at the right limit, or at the second wall when a right wall exists.
    ''' </summary>
    Public Sub Recheck_StageCoord(ByRef S As List(Of MOD_StageClass.Stage), ByRef ST As List(Of MOD_StageHolders.StageHolder), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim X, Xw, YF As Double
        Dim NRL As Integer = S.Count - 1
        Dim j, jj, JX As Integer
        Dim LPI As Integer
        Dim i1 As Integer
        Dim ii As Integer
        Dim NW As Integer


        X = MyI.Left
        Xw = MyI.Right
        NW = DS.GetNumberOfWalls
        ' With a right wall, the right surfaces are cut at that wall's X instead of the project
        ' limit.
        If DS.UseRightWall And NW > 0 Then
            Xw = ST(1).MyWall.X
        End If

        For i1 = 0 To NRL
HERE:
            LPI = S(i1).SurfaceL.GetUpperBound(0)
            ' On an inclined wall, the last left-surface point slides along the wall face. For
            ' example, X = 10, Top = 5, Y = 2 and BetaWall = 10 degrees give 10 + 3 × 0.1763,
            ' about 10.53.
            If ST(0).MyWall.WallIsInclined Then
                S(i1).SurfaceL(LPI).X = ST(0).MyWall.X + (ST(0).MyWall.Top - S(i1).SurfaceL(LPI).Y) * Math.Tan(ST(0).MyWall.BetaWall * Math.PI / 180)
            End If


            For j = 0 To LPI
                ' An interior point left of the limit is removed by shifting the later points down
                ' one place and shrinking the array. The scan then restarts for the same stage, so
                ' the new upper bound and the inclined adjustment are recomputed. The first and
                ' last points are never removed.
                If S(i1).SurfaceL(j).X < X And j > 0 And j < LPI Then
                    For jj = j To LPI - 1
                        S(i1).SurfaceL(jj).X = S(i1).SurfaceL(jj + 1).X
                        S(i1).SurfaceL(jj).Y = S(i1).SurfaceL(jj + 1).Y
                    Next
                    ReDim Preserve S(i1).SurfaceL(LPI - 1)
                    GoTo HERE
                End If

                ' The first point always ends exactly at the left limit, whether it was left or
                ' right of it.
                If S(i1).SurfaceL(j).X < X And j = 0 Then
                    S(i1).SurfaceL(j).X = X
                End If
                If S(i1).SurfaceL(j).X > X And j = 0 Then
                    S(i1).SurfaceL(j).X = X
                End If

            Next j
        Next i1

        If ST(0).MyWall.WallIsInclined Then
            For ii = 0 To NRL
                ' On an inclined wall, only the first right-surface point moves, onto the wall's
                ' back face: wall X plus section width plus the incline offset.
                S(ii).SurfaceR(0).X = ST(0).MyWall.X + P3.WallSections(ST(0).MyWall.MyWallIndex).GetSectionWidth + (ST(0).MyWall.Top - S(ii).SurfaceR(0).Y) * Math.Tan(ST(0).MyWall.BetaWall * Math.PI / 180)
            Next
        Else
            For ii = 0 To NRL
                If DS.Staging(0).MyWall.UseRT_Wall = False Then
                    ' YF is the surface elevation at Xw. It uses the RT wall form of Y_Surface
                    ' when staging 0 has an RT wall.
                    YF = MOD_SVE.Y_Surface(ii, Xw, S(ii), ST(0).MyWall, P3, False)
                Else
                    YF = MOD_SVE.Y_Surface(ii, Xw, S(ii), ST(0).MyWall, DS.Staging(0).RT_Wal, P3)
                End If

                JX = S(ii).SurfaceR.GetUpperBound(0)
                ' A two-point surface simply has its end point moved to (Xw, YF).
                If JX = 1 Then
                    S(ii).SurfaceR(JX).X = Xw
                    S(ii).SurfaceR(JX).Y = YF
                    GoTo NextI
                End If

                ' A surface that stops short of Xw is extended by moving its end point there.
                If S(ii).SurfaceR(JX).X < Xw Then
                    S(ii).SurfaceR(JX).X = Xw
                    S(ii).SurfaceR(JX).Y = YF
                    GoTo NextI
                End If

                ' Otherwise the surface is cut at the first segment that crosses Xw. For example,
                ' X values 0, 5, 12, 20 with Xw = 8 give JX = 2, so the point at 20 is dropped and
                ' point 2 becomes (8, YF). If no point lies left of Xw, the surface is left
                ' unchanged.
                For JX = 1 To S(ii).SurfaceR.GetUpperBound(0)
                    If S(ii).SurfaceR(JX).X >= Xw And S(ii).SurfaceR(JX - 1).X < Xw Then
                        ReDim Preserve S(ii).SurfaceR(JX)
                        S(ii).SurfaceR(JX).X = Xw
                        S(ii).SurfaceR(JX).Y = YF
                        GoTo NextI
                    End If
                Next JX
NextI:
            Next ii
        End If

        If DS.UseRightWall Then

            ' With a right wall on an inclined section, each last right point is projected onto
            ' the second wall's face. That point then becomes the cut location for the trimming
            ' loop.
            If ST(0).MyWall.WallIsInclined Then
                For ii = 0 To NRL
                    JX = S(ii).SurfaceR.GetUpperBound(0)
                    S(ii).SurfaceR(JX).X = ST(1).MyWall.X + (ST(1).MyWall.Top - S(ii).SurfaceR(JX).Y) * Math.Tan(ST(1).MyWall.BetaWall * Math.PI / 180)
                    Xw = S(ii).SurfaceR(JX).X
                    YF = S(ii).SurfaceR(JX).Y
                    For JX = 1 To S(ii).SurfaceR.GetUpperBound(0)
                        If S(ii).SurfaceR(JX).X >= Xw And S(ii).SurfaceR(JX - 1).X < Xw Then
                            ReDim Preserve S(ii).SurfaceR(JX)
                            S(ii).SurfaceR(JX).X = Xw
                            S(ii).SurfaceR(JX).Y = YF
                            GoTo NextI1
                        End If
                    Next JX
NextI1:

                Next ii
                Exit Sub

            End If

        End If


    End Sub
    ''' <summary>
    ''' Clips the stages against their own extent instead of the project limits. The left bound is
    ''' stage 0's first left point and the right bound is stage 0's last right point.
    ''' </summary>
    Public Sub Recheck_StageCoord_OneWall(ByRef S As List(Of MOD_StageClass.Stage), ByRef MyW As MOD_WallResults.WallInstance, MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim X, Xw, YF As Double
        Dim NRL As Integer = S.Count - 1
        Dim j, jj, JX As Integer
        Dim LPI As Integer
        Dim i1 As Integer

        X = S(0).SurfaceL(0).X
        Xw = S(0).SurfaceR(S(0).SurfaceR.GetUpperBound(0)).X
        For i1 = 0 To NRL
HERE:
            LPI = S(i1).SurfaceL.GetUpperBound(0)
            For j = 0 To LPI
                ' Interior left points west of the bound are removed and the scan restarts, as in
                ' Recheck_StageCoord. The first point is always set to the bound.
                If S(i1).SurfaceL(j).X < X And j > 0 And j < LPI Then
                    For jj = j To LPI - 1
                        S(i1).SurfaceL(jj).X = S(i1).SurfaceL(jj + 1).X
                        S(i1).SurfaceL(jj).Y = S(i1).SurfaceL(jj + 1).Y
                    Next
                    ReDim Preserve S(i1).SurfaceL(LPI - 1)
                    GoTo HERE
                End If

                If S(i1).SurfaceL(j).X < X And j = 0 Then
                    S(i1).SurfaceL(j).X = X
                End If
                If S(i1).SurfaceL(j).X > X And j = 0 Then
                    S(i1).SurfaceL(j).X = X
                End If

            Next j

        Next i1

        For i1 = 0 To NRL
            ' Surface elevation at the right bound is taken against the single wall MyW.
            YF = MOD_SVE.Y_Surface(i1, Xw, S(i1), MyW, P3, False)

            LPI = S(i1).SurfaceR.GetUpperBound(0)
            If LPI = 1 Then
                S(i1).SurfaceR(LPI).X = Xw
                S(i1).SurfaceR(LPI).Y = YF

            Else


                If S(i1).SurfaceR(LPI).X < Xw Then
                    S(i1).SurfaceR(LPI).X = Xw
                    S(i1).SurfaceR(LPI).Y = YF
                Else

                    ' The right surface is truncated at the first point at or beyond Xw whose
                    ' predecessor lies left of it, and that point becomes (Xw, YF).
                    For JX = 1 To S(i1).SurfaceR.GetUpperBound(0)
                        If S(i1).SurfaceR(JX).X >= Xw And S(i1).SurfaceR(JX - 1).X < Xw Then
                            ReDim Preserve S(i1).SurfaceR(JX)
                            S(i1).SurfaceR(JX).X = Xw
                            S(i1).SurfaceR(JX).Y = YF
                            GoTo NextI
                        End If
                    Next
                End If
            End If
NextI:
        Next i1

    End Sub


End Module
