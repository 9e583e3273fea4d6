' These routines keep a design section's loads and stage geometry consistent. Surcharges and line
' loads are clipped, moved up against a wall or deleted, based on each stage's ground-surface
' extents and the wall positions. Surface-following loads, footings and per-wall groundwater
' levels are then re-synced. Default stages are built from the first wall and the boring's top
' elevation, and stage quantities are rescaled by a unit-conversion record. Deleting an item
' inside a recheck loop jumps to a label above that loop, so the scan restarts from the first item
' and ends only after a full pass deletes nothing.
Imports GeometryLibNet
Imports MathNet.Numerics
Imports OpenTK.Graphics.ES11
Imports System.Windows.Forms.DataVisualization.Charting

Partial Module MOD_Stages

    ''' <summary>
    ''' Surcharges flagged IsOnWall are left untouched. Every other strip is tested against a left
    ''' limit L1 and a right limit L2. Strips lying wholly outside those limits are erased. The rest
    ''' have X1 and X2 clamped into the limits and then trimmed against the wall at WallIndex. The
    ''' tests read x(0) and x(1), while the assignments write X1 and X2. With L1 = 0 and L2 = 100, a
    ''' strip from 95 to 120 keeps X1 = 95 and gets X2 = 100.
    ''' </summary>
    Public Sub Recheck_SurchargeXY(ByRef S As List(Of MOD_StripSurcharges.Surcharge), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        If S.Count = 0 Then Exit Sub
        Dim N As Integer
        N = ST.SurfaceR.GetUpperBound(0)
        ' These defaults come from the stage itself: the first left-surface point and the last
        ' right-surface point. When walls exist, L1 and L2 are replaced for each strip further
        ' down.
        Dim Rx As Double = ST.SurfaceR(N).X, Lx As Double = ST.SurfaceL(0).X
        Dim dX As Double
        If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
            Dim nStage As Integer = DS.GetNumberOfWalls
            Rx = DS.Staging(nStage).S(0).SurfaceR(DS.Staging(nStage).S(0).SurfaceR.GetUpperBound(0)).X
        End If
' Erase_Surcharge shortens the list, so the jump back here restarts the For loop at jx = 0 against
' the new count.
checkSurchargeXag:

        Dim jx As Integer
        For jx = 0 To S.Count - 1
            Dim L1 As Double, L2 As Double: L1 = Lx : L2 = Rx
            Dim WallIndex As Integer = 0
            If S(jx).IsOnWall = True Then GoTo nextjxsur
            If S(jx).IsSurface = True Then
                'this is part of the embankment or the soil not defined as wall
            End If
            ' dX is read before X2 is reassigned. For a wall at X = 50 with XkeepBack = 5, X2
            ' becomes 45.
            If S(jx).KeepBehindWall = True And DS.UseRightWall = False Then
                dX = S(jx).x(1) - S(jx).x(0)
                S(jx).X2 = DS.Staging(0).MyWall.X - S(jx).XkeepBack
                S(jx).X1 = S(jx).x(1) - dX
            End If
            If DS.GetNumberOfWalls > 0 Then
                ' The wall lookup uses the strip midpoint, so a strip from 10 to 30 is located at
                ' 20. Only the first wall returned sets the limits and WallIndex.
                Dim WallList As List(Of Integer) = DS.ListOfWallsAtX(0.5 * (S(jx).x(1) + S(jx).x(0)), 0)
                L1 = DS.Staging(WallList(0)).S(0).SurfaceL(0).X : L2 = DS.Staging(WallList(0)).S(0).GetRightXLimit
                WallIndex = WallList(0)
            End If

            ' This skips to the next surcharge, so only this one is left unchecked on this
            ' pass.
            If S(jx).IsSurface AndAlso ST.BaseWallIsActive = False Then GoTo nextjxsur

            ' Both ends at or left of L1 means the strip lies wholly outside the section. With L1
            ' = 0, a strip from -8 to -2 is erased. Touching the limit exactly also counts as
            ' outside.
            If S(jx).x(0) <= L1 And S(jx).x(1) <= L1 Then
                Erase_Surcharge(jx, S)
                GoTo checkSurchargeXag
            End If

            If S(jx).x(0) >= L2 And S(jx).x(1) >= L2 Then
                Erase_Surcharge(jx, S)
                GoTo checkSurchargeXag
            End If

            ' Each bound is clamped separately. As a result, X1 and X2 can end up equal at a
            ' limit.
            If S(jx).X1 < L1 Then S(jx).X1 = L1
            If S(jx).X2 < L1 Then S(jx).X2 = L1
            If S(jx).X1 > L2 Then S(jx).X1 = L2
            If S(jx).X2 > L2 Then S(jx).X2 = L2

            ' A strip that starts left of the wall's X and ends past it is cut back to end at the
            ' wall's X.
            If S(jx).X1 < DS.Staging(WallIndex).MyWall.X And S(jx).x(1) > DS.Staging(WallIndex).MyWall.X Then
                S(jx).X2 = DS.Staging(WallIndex).MyWall.X
            End If
            ' A strip starting inside the wall and ending past its right face is moved so it starts at that face.
            If S(jx).X1 < DS.Staging(WallIndex).MyWall.X + DS.Staging(WallIndex).MyWall.W() And S(jx).x(1) > DS.Staging(WallIndex).MyWall.X + DS.Staging(WallIndex).MyWall.W() Then
                S(jx).X1 = DS.Staging(WallIndex).MyWall.X + DS.Staging(WallIndex).MyWall.W()
            End If

' Surcharges skipped by a jump to this label keep their coordinates unchanged.
nextjxsur:
        Next jx

    End Sub

    ''' <summary>
    ''' Line loads are placed or removed in one of two ways, depending on whether the section has
    ''' further walls. With GetNumberOfWalls = 0, only Staging(0)'s wall is used and the routine
    ''' exits early. Otherwise each load is resolved against the wall given by its WallIndex, and
    ''' user-placed loads are tested against every wall. CIP_Pier walls leave an on-wall load's X as
    ''' it is.
    ''' </summary>
    Public Sub Recheck_LineLoadXY(ByRef L As List(Of MOD_LineLoads.LineLoad), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSection.DesignSection)

        If L.Count = 0 Then Exit Sub
        Dim N As Integer
        N = ST.SurfaceR.GetUpperBound(0)
        Dim Rx As Double = ST.SurfaceR(N).X, Lx As Double = ST.SurfaceL(0).X
        Dim nstage As Integer, dX As Double

' The restart target after an erase. M is recomputed below it so the loop bound matches the
' shortened list.
checkLineLoadXag:
        Dim M As Integer
        Try
            M = L.Count - 1
        Catch ex As Exception
            Exit Sub
        End Try

        If DS.GetNumberOfWalls = 0 Then
            For Mt = 0 To M
                If L(Mt).KeepBehindWall = True And L(Mt).IsOnWall = False Then
                    ' A keep-behind load is positioned Xkeepback to the left of the wall's X. For
                    ' a wall at X = 20 with Xkeepback = 3, X = 17.
                    L(Mt).X = DS.Staging(0).MyWall.X - L(Mt).Xkeepback
                ElseIf L(Mt).IsOnWall = True Then
                    If DS.Staging(0).MyWall.WallType = MOD_IO.enumWallType.WallTypes.CIP_Pier Then

                    Else
                        L(Mt).X = DS.Staging(0).MyWall.X
                    End If
                Else
                    'do not change - location determined by user
                    If L(Mt).X < Lx Or L(Mt).X > Rx Then
                        Erase_LineLoad(Mt, L)
                        GoTo checkLineLoadXag
                    End If
                    ' The inequalities are strict, so a load exactly on a wall face is kept. For a
                    ' wall at X = 20 with W = 2, X = 21 is erased but X = 22 stays.
                    If L(Mt).X > DS.Staging(0).MyWall.X And L(Mt).X < DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W() Then
                        Erase_LineLoad(Mt, L)
                        GoTo checkLineLoadXag
                    End If
                End If
            Next Mt

            Exit Sub
        End If

        ' Only the right bound changes when walls exist. It is taken from the last right-surface
        ' point of Staging(1)'s first stage, while Lx still comes from this stage.
        Rx = DS.Staging(1).S(0).SurfaceR(DS.Staging(1).S(0).SurfaceR.GetUpperBound(0)).X

        For Mt = 0 To M
            nstage = 0
            ' A WallIndex of zero or below reads Staging(0). Only a WallIndex of zero or above
            ' qualifies for the keep-behind branch, so a keep-behind load with a negative index
            ' falls through to the on-wall and user-placed tests.
            If L(Mt).WallIndex > 0 Then nstage = L(Mt).WallIndex
            If L(Mt).KeepBehindWall = True And L(Mt).WallIndex >= 0 Then
                L(Mt).X = DS.Staging(nstage).MyWall.X - L(Mt).Xkeepback
            ElseIf L(Mt).IsOnWall = True Then
                If DS.Staging(L(Mt).WallIndex).MyWall.WallType = MOD_IO.enumWallType.WallTypes.CIP_Pier Then
                    'no action needed, this is the center of the wall
                Else
                    L(Mt).X = DS.Staging(L(Mt).WallIndex).MyWall.X
                End If
            Else
                If L(Mt).X < Lx Or L(Mt).X > Rx Then
                    Erase_LineLoad(Mt, L)
                    GoTo checkLineLoadXag
                End If
                ' The bound is inclusive, so Staging(0) and every further wall are all checked.
                For jk = 0 To DS.GetNumberOfWalls
                    If L(Mt).X > DS.Staging(jk).MyWall.X And L(Mt).X < DS.Staging(jk).MyWall.X + DS.Staging(jk).MyWall.W() Then
                        Erase_LineLoad(Mt, L)
                        GoTo checkLineLoadXag
                    End If
                Next jk

            End If

        Next Mt

    End Sub

    ''' <summary>
    ''' Each phase sits in its own Try with an empty Catch, so a failure in one phase does not stop
    ''' the later phases. Surface-following line loads, surcharges and footings are re-levelled
    ''' first. After that, groundwater is either copied across the walls or rebuilt per wall,
    ''' depending on DontUseWalls.
    ''' </summary>
    Public Sub Recheck_LoadsWaterAndOthers(ByRef DS As MOD_DesignSection.DesignSection, ByRef nW As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim jk As Integer, Mj As Integer

        Try
            ' An empty list jumps straight to the surcharge phase.
            If DS.LineLoads.Count = 0 Then GoTo contWay
            For Each LL In DS.LineLoads
                If LL.IsSurface = True Then
                    AdjustSurfaceLineLoad(LL, DS, P3)
                End If
            Next
        Catch ex As Exception

        End Try
contWay:

        Try
            If DS.Surcharges.Count = 0 Then GoTo contWay2
            Dim N = DS.Surcharges.Count - 1
            For Mt = 0 To N
                If DS.Surcharges(Mt).IsSurface = True Then AdjustSurfaceSurcharge(DS.Surcharges(Mt), DS)
            Next Mt
        Catch ex As Exception

        End Try
contWay2:
        Try
            '4-29-2014
            Dim N = P3.Footings.Count - 1
            For Mt = 0 To N
                ' Only footings flagged IsSurface are re-levelled against the section.
                If P3.Footings(Mt).IsSurface Then P3.Footings(Mt).AdjustFootingLevel(DS)
            Next
        Catch

        End Try

        ' With walls disabled, every wall copies wall 0's groundwater Z for each stage and sets
        ' its excavation level equal to that Z. If wall 0's stage 2 has Z = -5, every wall's stage
        ' 2 gets Z = Zexc = -5. The exit that follows skips the Set_GroundWaterEL steps.
        If DS.DontUseWalls = True Then
            Dim Num As Integer = DS.GetNumberOfStages
            For jk = 0 To Num
                For Mj = 0 To DS.GetNumberOfWalls()
                    If Mj = 0 Then
                        DS.Staging(Mj).S(jk).Water.Zexc = DS.Staging(Mj).S(jk).Water.Z
                    Else
                        DS.Staging(Mj).S(jk).Water.Z = DS.Staging(0).S(jk).Water.Z
                        DS.Staging(Mj).S(jk).Water.Zexc = DS.Staging(Mj).S(jk).Water.Z
                    End If
                Next Mj
            Next jk
            Exit Sub
        End If

        Try
            '3-28-2013
            If nW = 0 Then Set_GroundWaterEL(DS.Staging(0).Water, 0, DS.GetNumberOfStages(), DS, 0)
        Catch ex As Exception

        End Try

        '5-7-2013: adjust ground water
        Dim Num2 As Integer

        If DS.GetNumberOfWalls > 0 Then
            Num2 = DS.GetNumberOfWalls()

            ' Walls are processed in ascending order. This matters because each wall's Z is taken
            ' from the previous wall's Zexc.
            For Mj = 1 To Num2
                Try
                    '3-26-2013: this should only set ground water if using ground water, otherwise it should retain its EL
                    Dim wtEX(DS.GetNumberOfStages) As Double

                    For jk = 0 To DS.GetNumberOfStages

                        wtEX(jk) = DS.Water(Mj, jk).Zexc
                    Next jk
                    If nW > 0 Then
                        Set_GroundWaterEL(DS.Staging(Mj).Water, 0, DS.GetNumberOfStages, DS, nW)
                    End If
                    For jk = 0 To DS.GetNumberOfStages
                        ' Unless a stage asks for its own centre water level, wall Mj's Z is taken
                        ' from wall Mj-1's Zexc. If wall 1's stage 0 has Zexc = -8, wall 2's stage
                        ' 0 gets Z = -8.
                        If DS.Staging(Mj).S(jk).UseDifferentCenterWaterEL = False Then
                            DS.Water(Mj, jk).Z = DS.Water(Mj - 1, jk).Zexc
                        End If
                    Next jk
                    ' Restoring the saved Zexc discards any change that Set_GroundWaterEL made to
                    ' the excavation-side levels. Only Z keeps the recomputed values.
                    For jk = 0 To DS.GetNumberOfStages
                        DS.Water(Mj, jk).Zexc = wtEX(jk)
                    Next jk

                Catch ex As Exception

                End Try

            Next Mj
        End If
    End Sub

    ''' <summary>
    ''' Stages 0 through Nstages are rebuilt. Nstages is 0, or 3 when VersionDemo is set, and the
    ''' count is returned through Nstages1. Each left surface runs in four points from the project's
    ''' Left edge at the boring's EL(1) to the wall's X at wall top, with interior points at 1/3 and
    ''' 2/3 of that span. Each right surface runs from the wall's right face to the project's Right
    ''' edge and is lowered 10 units per stage index.
    ''' </summary>
    Public Sub SetUpDefaultStages_RenveVo(ByRef ST As List(Of MOD_StageClass.Stage), ByRef Nstages1 As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim I As Integer

        'FIX: 1-28-2014
        Dim Nstages As Integer = 0 : Nstages1 = 0
        '9/5/2023
        If VersionDemo Then Nstages = 3 : Nstages1 = Nstages

        For I = 0 To Nstages

            ST(I) = New MOD_StageClass.Stage
            ST(I).SurfaceL = New MODgraphs.Dpoint(3) {}
            ST(I).SurfaceR = New MODgraphs.Dpoint(3) {}

            ST(I).Name = "Stage " & I

            ST(I).SurfaceL(0).X = DS.ProjectInfo.Left
            ST(I).SurfaceL(0).Y = P3.Borings(DS.BoringIndex).EL(1)

            ' For Left = -60 and a wall at X = 0, the interior left points fall at -40 and -20.
            ST(I).SurfaceL(1).X = Math.Round((DS.Staging(0).MyWall.X - ST(I).SurfaceL(0).X) / 3 + ST(I).SurfaceL(0).X, 2)
            ST(I).SurfaceL(2).X = Math.Round((DS.Staging(0).MyWall.X - ST(I).SurfaceL(0).X) * 2 / 3 + ST(I).SurfaceL(0).X, 2)
            ST(I).SurfaceL(3).X = DS.Staging(0).MyWall.X

            ST(I).SurfaceL(1).Y = DS.Staging(0).MyWall.Top
            ST(I).SurfaceL(2).Y = DS.Staging(0).MyWall.Top
            ST(I).SurfaceL(3).Y = DS.Staging(0).MyWall.Top

            ' The right face is the wall's X plus the section width of its wall section. With X =
            ' 0, width 2 and Right = 62, the interior points land at 22 and 41.6.
            ST(I).SurfaceR(0).X = DS.Staging(0).MyWall.X + P3.WallSections(DS.Staging(0).MyWall.MyWallIndex).GetSectionWidth
            ST(I).SurfaceR(3).X = DS.ProjectInfo.Right
            ST(I).SurfaceR(1).X = ST(I).SurfaceR(0).X + Math.Round((ST(I).SurfaceR(3).X - ST(I).SurfaceR(0).X) / 3, 2)
            ST(I).SurfaceR(2).X = ST(I).SurfaceR(0).X + Math.Round((ST(I).SurfaceR(3).X - ST(I).SurfaceR(0).X) * 0.66, 2)

            ST(I).SurfaceR(0).Y = DS.Staging(0).MyWall.Top - 10 * I
            ST(I).SurfaceR(1).Y = DS.Staging(0).MyWall.Top - 10 * I
            ST(I).SurfaceR(2).Y = DS.Staging(0).MyWall.Top - 10 * I
            ST(I).SurfaceR(3).Y = DS.Staging(0).MyWall.Top - 10 * I

            ST(I).FlowNetIsCalculated = False

        Next I

        '9/5/2023
        If VersionDemo Then
            'FIX: 1-28-2014
            I = 2
            ' For demo stage 2, the third left point moves to X = -12. That point rises 10 units,
            ' and the first two left points are set to the same elevation, so the left ground is
            ' level up to that point.
            If I <= Nstages1 Then
                ST(I).SurfaceL(2).X = -12
                ST(I).SurfaceL(2).Y = ST(I).SurfaceL(2).Y + 10
                ST(I).SurfaceL(1).Y = ST(I).SurfaceL(2).Y
                ST(I).SurfaceL(0).Y = ST(I).SurfaceL(2).Y
                I = 3
                If I <= Nstages1 Then
                    ST(I).SurfaceL(0).Y = ST(I).SurfaceL(0).Y
                    ST(I).SurfaceL(1).Y = ST(I).SurfaceL(1).Y
                    ST(I).SurfaceR(2).Y = ST(I).SurfaceR(2).Y
                    ST(I).SurfaceR(3).Y = ST(I).SurfaceR(3).Y

                    I = 4
                    If I <= Nstages1 Then
                        ST(I).SurfaceL(0).Y = ST(I).SurfaceL(0).Y + 15
                        ST(I).SurfaceL(1).Y = ST(I).SurfaceL(1).Y + 15

                        ST(I).SurfaceR(2).Y = ST(I).SurfaceR(2).Y - 10
                        ST(I).SurfaceR(3).Y = ST(I).SurfaceR(3).Y - 10
                    End If
                End If

            End If
        End If

        ' Every stage starts with a single MultCode entry that uses the code, an empty custom
        ' slope surface, and default methods from SetDefaultStageMethods.
        For I = 0 To Nstages1
            ST(I).MultCode.Clear()
            ST(I).MultCode.Add(New MOD_StageClass.MultCodeUse With {.UseCode = True})
            ST(I).CustomSlopeSurface.Clear()
            ST(I).SetDefaultStageMethods(DS, I, 0)
        Next I

        ' The statistical options reset to off, with 400 iterations and 95 percent confidence.
        DS.STAT_Use = False
        DS.STAT_nITER = 400
        DS.STAT_Confidence = 95.0#

        DS.STAT_AutoSTRconfidence = False

        '9/5/2023
        If VersionDemo Then
            ' For demo stages, the project top is placed 20 above the start of stage 0's left
            ' surface. That value is copied to the general, section and project info records.
            P3.GeneralInfo.Top = ST(0).SurfaceL(0).Y + 20
            DS.MyInfo.Top = P3.GeneralInfo.Top
            DS.ProjectInfo.Top = P3.GeneralInfo.Top
        End If

    End Sub

    ''' <summary>
    ''' Quantities are multiplied by unit factors: U.L for lengths, U.S for stresses, U.F for forces
    ''' and U.Dx for displacements. Gradients use ratios such as U.S / U.L. With U.L = 0.3048, a
    ''' surface point at X = 10 becomes 3.048. When DoRound is set, values are rounded to fixed or
    ''' unit-specific decimals. Nested settings objects convert themselves through their own
    ''' ModifyUnits.
    ''' </summary>
    Public Sub ModifyUnits_Stage(ByRef ST As List(Of MOD_StageClass.Stage), ByVal U As ModMain.UnitConversion, ByVal DoRound As Boolean)

        Dim I As Integer, N As Integer, M As Integer

        For I = 0 To ST.Count - 1

            N = ST(I).SurfaceL.GetUpperBound(0)
            For M = 0 To N
                ST(I).SurfaceL(M).X *= U.L
                ST(I).SurfaceL(M).Y *= U.L
                If DoRound Then
                    ST(I).SurfaceL(M).X = Math.Round(ST(I).SurfaceL(M).X, 3)
                    ST(I).SurfaceL(M).Y = Math.Round(ST(I).SurfaceL(M).Y, 3)
                End If
            Next M

            ' The right surface may be Nothing and is skipped in that case. The left surface is
            ' used without a check.
            If ST(I).SurfaceR IsNot Nothing Then
                N = ST(I).SurfaceR.GetUpperBound(0)
                For M = 0 To N
                    ST(I).SurfaceR(M).X *= U.L
                    ST(I).SurfaceR(M).Y *= U.L
                    If DoRound Then
                        ST(I).SurfaceR(M).X = Math.Round(ST(I).SurfaceR(M).X, 3)
                        ST(I).SurfaceR(M).Y = Math.Round(ST(I).SurfaceR(M).Y, 3)
                    End If
                Next M
            End If

            ST(I).ReqToe *= U.L : ST(I).Zcut *= U.L
            ST(I).Water.Z *= U.L : ST(I).Water.Zexc *= U.L

            If ST(I).Water.CustomSurface IsNot Nothing Then ST(I).Water.CustomSurface.ModifyUnits(U, DoRound)

            If DoRound Then
                ST(I).ReqToe = Math.Round(ST(I).ReqToe, 3) : ST(I).Zcut = Math.Round(ST(I).Zcut, 3)
                ST(I).Water.Z = Math.Round(ST(I).Water.Z, 3)
            End If

        Next I

        For I = 0 To ST.Count - 1
            ST(I).HelicalSettings.ModifyUnits(U, DoRound)
        Next I

        For I = 0 To ST.Count - 1

            ST(I).DR_PRESS.ModifyUnits(U.L, U.S)

            ST(I).UPRESSL.ModifyUnits(U.L, U.S)
            ST(I).UPRESSR.ModifyUnits(U.L, U.S)

            ' These values are stresses per unit length, so they scale by U.S / U.L and are
            ' rounded to 4 decimals.
            ST(I).Drive_TwoStep_RM1 *= U.S / U.L
            ST(I).Drive_TwoStep_RM2 *= U.S / U.L
            If DoRound Then
                ST(I).Drive_TwoStep_RM1 = Math.Round(ST(I).Drive_TwoStep_RM1, 4)
                ST(I).Drive_TwoStep_RM2 = Math.Round(ST(I).Drive_TwoStep_RM2, 4)
            End If


            ST(I).EQ_Ubot *= U.S : ST(I).EQ_Utop *= U.S
            ST(I).EQ_Zbot *= U.L : ST(I).EQ_Ztop *= U.L
            ST(I).EQ_DXallowDes *= U.Dx : ST(I).EQ_aMax *= U.L
            ST(I).EQ_vMax *= U.L
            If DoRound Then
                ST(I).EQ_DXallowDes = Math.Round(ST(I).EQ_DXallowDes, U.rDx)
                ST(I).EQ_aMax = Math.Round(ST(I).EQ_aMax, U.rL) : ST(I).EQ_vMax = Math.Round(ST(I).EQ_vMax, U.rL)
            End If


            ST(I).PassiveMaxPressure *= U.S
            If DoRound Then ST(I).PassiveMaxPressure = Math.Round(ST(I).PassiveMaxPressure, U.rS)

            ST(I).Resist_IgnorePasssiveDepth *= U.L
            If DoRound Then ST(I).Resist_IgnorePasssiveDepth = Math.Round(ST(I).Resist_IgnorePasssiveDepth, 3)


            ' Slopes are pressures per unit depth, so they scale by U.S / U.L. When rounded, they
            ' keep two more decimals than the stresses.
            ST(I).RES_PassiveSlopeSettings.PressureStart *= U.S : ST(I).RES_PassiveSlopeSettings.DepthToStart *= U.L
            ST(I).RES_PassiveSlopeSettings.PassiveSlope *= U.S / U.L : ST(I).RES_PassiveSlopeSettings.PassiveSlopeBelowGWT *= U.S / U.L
            ST(I).Drive_ActiveSlopeSettingsBelowGrade.PressureStart *= U.S
            ST(I).Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope *= U.S / U.L : ST(I).Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT *= U.S / U.L
            ST(I).Drive_ActiveSlopeSettingsBelowGrade.mH *= U.S / U.L

            If DoRound Then
                ST(I).RES_PassiveSlopeSettings.PressureStart = Math.Round(ST(I).RES_PassiveSlopeSettings.PressureStart, U.rS)
                ST(I).RES_PassiveSlopeSettings.DepthToStart = Math.Round(ST(I).RES_PassiveSlopeSettings.DepthToStart, U.rL)
                ST(I).RES_PassiveSlopeSettings.PassiveSlope = Math.Round(ST(I).RES_PassiveSlopeSettings.PassiveSlope, U.rS + 2)
                ST(I).RES_PassiveSlopeSettings.PassiveSlopeBelowGWT = Math.Round(ST(I).RES_PassiveSlopeSettings.PassiveSlopeBelowGWT, U.rS + 2)

                ST(I).Drive_ActiveSlopeSettingsBelowGrade.PressureStart = Math.Round(ST(I).Drive_ActiveSlopeSettingsBelowGrade.PressureStart, U.rS)
                ST(I).Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope = Math.Round(ST(I).Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope, U.rS + 2)
                ST(I).Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT = Math.Round(ST(I).Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT, U.rS + 2)
                ST(I).Drive_ActiveSlopeSettingsBelowGrade.mH = Math.Round(ST(I).Drive_ActiveSlopeSettingsBelowGrade.mH, U.rS + 2)

            End If


            If ST(I).ActiveCFS IsNot Nothing Then ST(I).ActiveCFS.ModifyUnits(U, DoRound)

            If ST(I).PassiveCFS IsNot Nothing Then ST(I).PassiveCFS.ModifyUnits(U, DoRound)

            If ST(I).SheetPileCorrosionSettings IsNot Nothing Then ST(I).SheetPileCorrosionSettings.ModifyUnits(U, DoRound)

            ST(I).MinPressureOpts.ModifyUnits(U)

            ' Fluid-equivalent drive values are forces per unit length and scale by U.F / U.L.
            ST(I).mDriveFluid_AboveGWT *= U.F / U.L
            ST(I).mDriveFluid_GWT *= U.F / U.L

            ' Roller-compaction entries can be Nothing and are skipped individually.
            For Each RC In ST(I).RollerCompact
                If RC IsNot Nothing Then RC.ModifyUnits(U, DoRound)
            Next

            If ST(I).UnsatSettings IsNot Nothing Then ST(I).UnsatSettings.ModifyUnits(U, DoRound)
        Next I

        For I = 0 To ST.Count - 1

            ' DX_Clough is a displacement and scales by U.Dx rather than U.L.
            ST(I).DX_Clough *= U.Dx

            ST(I).WaveSettings.ModifyUnits(U, DoRound)
            ST(I).FloodSettings.ModifyUnits(U, DoRound)
            If ST(I).TunnelOpts IsNot Nothing Then ST(I).TunnelOpts.ModifyUnits(U, DoRound)

        Next

        For I = 0 To ST.Count - 1
            ' The three MSE envelopes are converted unconditionally, without a Nothing check.
            ST(I).MSEenvelope_Generic.ModifyUnits(U, DoRound)
            ST(I).MSEenvelope_Strips.ModifyUnits(U, DoRound)
            ST(I).MSEenvelope_WireGrids.ModifyUnits(U, DoRound)

        Next

    End Sub

End Module
