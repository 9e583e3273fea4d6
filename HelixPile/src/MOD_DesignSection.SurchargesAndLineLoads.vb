' Sets up default slab sections and keeps surcharges, line loads and the ground-surface polylines
' of each stage consistent with wall positions across construction stages. Stage arrays on
' surcharges and line loads are looped from 0 to GetNumberOfStages, so they need one entry more
' than that count. The list overload of AdjustSurfaceSurcharge decides whether a surface surcharge
' lies left or right of a wall. It then hands the surcharge to the single-holder overload, which
' clips the X span and reads elevations for each stage, either from that stage's left or right
' polyline through SurfaceElevationAtX or from Y_SurfaceGeneral. The Recheck routines pin the end
' points of each stage's left and right polylines to wall positions, then erase interior points
' lying past those ends.
Imports System.Math
Imports HelixPile.Mod_Extensions
Imports HelixPile.MODsapInterface

Partial Module MOD_DesignSection
    Public Sub SetDefaultSlabs(ByRef MyI As MODprojectInfo.ProjectInformation,
                               ByRef Slabs() As MOD_ConcreteSections.ConcreteSection,
                               ByRef P3 As MOD_3D_Project.Project3D_Deep)
        ' Entries past index 2 are dropped, and the loop replaces all three kept entries with new
        ' sections, so none of their old contents survive.
        ReDim Preserve Slabs(2)
        Dim k As Integer
        For k = 0 To 2
            Slabs(k) = New MOD_ConcreteSections.ConcreteSection(0)
            Slabs(k).nLtop = 0
            Slabs(k).nLbot = 0
            Slabs(k).UseMultipleLayers = False
            MOD_Slabs.SlabResetReinforcementLayers(Slabs(k), 0, 0)
            Slabs(k).Name = "Slab " & k
            ' & binds looser than +, so 6 + k * 3 is added first: k = 1 gives "RE12X9", which
            ' matches H and Tf of 9.
            Slabs(k).Section = "RE12X" & 6 + k * 3
            Slabs(k).Type = MOD_ConcreteSections.ConcreteSectionType._RuptureBarrier
            Slabs(k).MyColor = Color.LightGray
            Slabs(k).Fc = P3.Concrete(0).Fc
            Slabs(k).Fy = P3.RebarSteel(0).Ft(0)
            Slabs(k).E = P3.Concrete(0).E
            Slabs(k).H = 6 + k * 3
            ' The width is ConvLD, so A, Ixx and Iyy scale with it; for k = 0, A = 6 * ConvLD and
            ' Ixx = ConvLD * 216 / 12 = 18 * ConvLD.
            Slabs(k).Bf = MyI.ConvLD
            Slabs(k).A = Slabs(k).Bf * Slabs(k).H 'cross section area
            Slabs(k).Tf = 6 + k * 3
            Slabs(k).Tw = MyI.ConvLD
            Slabs(k).Ixx = Slabs(k).Bf * Slabs(k).H ^ 3 / 12 'moment of inertia along the horizontal axis of the section
            Slabs(k).Iyy = Slabs(k).Bf ^ 3 * Slabs(k).H / 12 'moment of inertia along the vertical axis of the section
            ' Top and bottom each get one layer of two #6 bars with C = 2; each layer's steel area
            ' is set further down as bar count times single-bar area.
            Slabs(k).RStop(0).C = 2
            Slabs(k).RSbot(0).C = 2
            Slabs(k).RStop(0).N = 2
            Slabs(k).RSbot(0).N = 2
            Slabs(k).RStop(0).R = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars(), "#6")
            Slabs(k).RSbot(0).R = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars(), "#6")
            Slabs(k).W = Slabs(k).A * P3.Concrete(0).g * MyI.ConvDX ^ 2    'weight
            Slabs(k).RStop(0).Ast = Slabs(k).RStop(0).N * Slabs(k).RStop(0).R.Ast
            Slabs(k).RSbot(0).Ast = Slabs(k).RSbot(0).N * Slabs(k).RSbot(0).R.Ast
            ' Capacities come last, after geometry, materials and bar areas are assigned, since
            ' both calls receive the whole slab; the allowable load is Fmax / 1.7, each value
            ' rounded to one decimal.
            Slabs(k).Fmax = Round(MOD_Concrete.Pu_RectSlab(Slabs(k), 0, 0, 0, MyI.UnitSystem), 1)
            Slabs(k).Fall = Round(Slabs(k).Fmax / 1.7, 1)
            Slabs(k).Mmax = Round(MOD_Concrete.Mn_Conc_Rect(Slabs(k), False, MOD_Concrete.ConcreteCodes(0).Fb, MyI.UnitSystem), 1)
            Slabs(k).ConcMatIndex = 0
            Slabs(k).RebarMatIndex = 0
        Next
    End Sub
    Public Sub SetDefaultSurcharges(ByRef DS As DesignSection)
    End Sub
    ''' <summary>
    ''' Discards any existing surcharges and leaves one new surcharge, with stage data sized from
    ''' GetNumberOfStages and Name set to 0.
    ''' </summary>
    Public Sub RedimMySurcharges(ByRef SUR() As MOD_StripSurcharges.Surcharge, ByRef DS As DesignSection)
        ReDim SUR(0)
        SUR(0) = New MOD_StripSurcharges.Surcharge
        SUR(0).RedimPreserveStages(DS.GetNumberOfStages)
        SUR(0).Name = 0
    End Sub
    ''' <summary>
    ''' Creates the surcharge when the caller's variable is Nothing (written back through ByRef),
    ''' then resizes its stage data to Nstages.
    ''' </summary>
    Public Sub Redim_SurchargeNstages(ByRef SUR As MOD_StripSurcharges.Surcharge, ByVal Nstages As Integer)
        If SUR Is Nothing Then
            SUR = New MOD_StripSurcharges.Surcharge
        End If
        SUR.RedimPreserveStages(Nstages)
    End Sub
    ''' <summary>
    ''' Non-surface surcharges return untouched; surface ones are tested against every stage holder
    ''' in DS.Staging.
    ''' </summary>
    Public Sub AdjustSurfaceSurcharge(ByRef MyS As MOD_StripSurcharges.Surcharge, ByRef DS As DesignSection)
        If MyS.IsSurface = False Then Exit Sub
        AdjustSurfaceSurcharge(MyS, DS.Staging, DS)
    End Sub
    ''' <summary>
    ''' With several holders, the first matching holder wins. If the point three quarters along
    ''' x(0)..x(1) is at or left of that holder's wall X, the surcharge goes left: x = 10..30 gives
    ''' 25, so a wall at 28 puts it on the left. If x(1) is past the wall but within the right limit
    ''' of the holder's first stage, it goes right. If no holder matches, nothing changes.
    ''' </summary>
    Public Sub AdjustSurfaceSurcharge(ByRef MyS As MOD_StripSurcharges.Surcharge, ByRef MyST As List(Of MOD_StageHolders.StageHolder), ByRef DS As DesignSection)
        Dim i As Integer
        With MyST
            Dim NW As Integer = .Count - 1
            If NW > 0 Then
                For i = 0 To NW
                    If MyS.x(0) + 0.75 * (MyS.x(1) - MyS.x(0)) <= MyST(i).MyWall.X Then
                        AdjustSurfaceSurcharge(MyS, MyST(i), DS, True)
                        Exit Sub
                    ElseIf MyS.x(1) > MyST(i).MyWall.X And MyS.x(1) <= MyST(i).S(0).GetRightXLimit() Then
                        AdjustSurfaceSurcharge(MyS, MyST(i), DS, False)
                        Exit Sub
                    End If
                Next
            Else
                ' With a single holder, only the start x(0) decides the side.
                i = 0
                If MyS.x(0) < MyST(i).MyWall.X Then
                    AdjustSurfaceSurcharge(MyS, MyST(i), DS, True)
                Else
                    AdjustSurfaceSurcharge(MyS, MyST(i), DS, False)
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Loops over stages 0..n, so MyST.S and MyS.Q need n + 1 entries. X1 and X2 are single values,
    ''' so each stage overwrites them and the last stage to set them decides; Z1 and Z2 are kept for
    ''' each stage in Q(i).
    ''' </summary>
    Public Sub AdjustSurfaceSurcharge(ByRef MyS As MOD_StripSurcharges.Surcharge, ByRef MyST As MOD_StageHolders.StageHolder, ByRef DS As DesignSection, OptToTheLeft As Boolean)
        Dim n As Integer = DS.GetNumberOfStages()
        With MyST
            For i = 0 To n
                If OptToTheLeft Then
                    ' A field surcharge spans the whole left polyline, with end elevations
                    ' interpolated on it at x(0) and x(1).
                    If MyS.IsFieldSurcharge Then
                        MyS.X1 = .S(i).SurfaceL(0).X
                        MyS.X2 = .S(i).SurfaceL(.S(i).SurfaceL.GetUpperBound(0)).X
                        MyS.Q(i).Z1 = SurfaceElevationAtX(.S(i).SurfaceL, MyS.x(0))
                        MyS.Q(i).Z2 = SurfaceElevationAtX(.S(i).SurfaceL, MyS.x(1))
                    ElseIf MyS.x(1) > .S(i).SurfaceL(.S(i).SurfaceL.GetUpperBound(0)).X Then

                        ' Reached when the surcharge ends past the last left-surface point. X1
                        ' stays at least 0.5 left of x(1): x = 20..20.2 gives X1 = 19.7. X2 is
                        ' clipped to the last left point only in stages where the surcharge is
                        ' active.
                        If .S(i).BaseWallIsActive Then
                            MyS.X1 = Math.Min(MyS.x(0), MyS.x(1) - 0.5)
                            If MyS.IsActive(i) Then MyS.X2 = .S(i).SurfaceL(.S(i).SurfaceL.GetUpperBound(0)).X
                            MyS.Q(i).Z1 = SurfaceElevationAtX(.S(i).SurfaceL, MyS.x(0))
                            MyS.Q(i).Z2 = SurfaceElevationAtX(.S(i).SurfaceL, MyS.x(1))
                        Else
                            ' Without an active base wall, elevations come from Y_SurfaceGeneral
                            ' on the global Project3D, and X1 and X2 are not changed.
                            MyS.Q(i).Z1 = Y_SurfaceGeneral(i, MyS.x(0), DS, MOD_3D_Project.Project3D)
                            MyS.Q(i).Z2 = Y_SurfaceGeneral(i, MyS.x(1), DS, MOD_3D_Project.Project3D)
                        End If
                    Else
                        MyS.Q(i).Z1 = Y_SurfaceGeneral(i, MyS.x(0), DS, MOD_3D_Project.Project3D)
                        MyS.Q(i).Z2 = Y_SurfaceGeneral(i, MyS.x(1), DS, MOD_3D_Project.Project3D)
                    End If
                Else
                    ' On the right side, a field surcharge spans the whole right polyline.
                    If MyS.IsFieldSurcharge Then
                        MyS.X1 = .S(i).SurfaceR(0).X
                        MyS.X2 = .S(i).SurfaceR(.S(i).SurfaceR.GetUpperBound(0)).X
                        MyS.Q(i).Z1 = SurfaceElevationAtX(.S(i).SurfaceR, MyS.x(0))
                        MyS.Q(i).Z2 = SurfaceElevationAtX(.S(i).SurfaceR, MyS.x(1))
                    ' The start is pushed to the first right-surface point if it lies left of that
                    ' point, and the end is kept at least 0.5 past x(0): x = 10..10.2 gives X2 =
                    ' 10.5.
                    ElseIf .S(i).BaseWallIsActive Then
                        MyS.X1 = Math.Max(MyS.x(0), .S(i).SurfaceR(0).X)
                        MyS.X2 = Math.Max(MyS.x(1), MyS.x(0) + 0.5)
                        MyS.Q(i).Z1 = SurfaceElevationAtX(.S(i).SurfaceR, MyS.x(0))
                        MyS.Q(i).Z2 = SurfaceElevationAtX(.S(i).SurfaceR, MyS.x(1))
                    Else
                        MyS.Q(i).Z1 = Y_SurfaceGeneral(i, MyS.x(0), DS, MOD_3D_Project.Project3D)
                        MyS.Q(i).Z2 = Y_SurfaceGeneral(i, MyS.x(1), DS, MOD_3D_Project.Project3D)
                    End If
                End If

            Next
        End With
    End Sub
    ''' <summary>
    ''' Flags surface surcharges that are not on a wall and do not lie wholly left of Staging(0)'s
    ''' wall, between that wall and Staging(1)'s wall, or right of Staging(1)'s wall. With walls at
    ''' 20 and 50, a span of 15..25 is flagged and erased.
    ''' </summary>
    Public Sub Remove_BAD_SurfaceSurcharges(ByRef MyS As List(Of MOD_StripSurcharges.Surcharge), ByRef DS As DesignSection)
        If MyS.Count = 0 Then Exit Sub

        Dim n As Integer = DS.GetNumberOfStages()
        Dim NS As Integer = MyS.Count - 1
        Dim butt As Boolean() = New Boolean(NS) {}

        Dim i As Integer
        Dim j As Integer
        ' An Integer compared with Nothing is compared with 0, so nothing is removed when there
        ' are no walls.
        If DS.GetNumberOfWalls() <> Nothing Then
            For i = 0 To NS
                If MyS(i).IsSurface = True And MyS(i).IsOnWall = False Then
                    For j = 0 To n
                        If MyS(i).x(1) <= DS.Staging(0).MyWall.X Then
                        ElseIf MyS(i).x(0) > DS.Staging(0).MyWall.X And MyS(i).x(1) <= DS.Staging(1).MyWall.X Then
                        ElseIf MyS(i).x(0) > DS.Staging(1).MyWall.X And MyS(i).x(1) > DS.Staging(1).MyWall.X Then
                        Else
                            butt(i) = True
                        End If
                    Next
                End If
            Next
            ' Erasing from the highest index down keeps the lower indices still to be visited
            ' pointing at the same surcharges.
            For i = NS To 0 Step -1
                If butt(i) Then Erase_Surcharge(i, MyS)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Covers stages N1 through N2 inclusive. An index that throws, such as one past the end of Q,
    ''' is skipped and the loop goes on; when N1 &gt; N2, nothing changes.
    ''' </summary>
    Public Sub ActivateSurcharge(ByRef MyS As MOD_StripSurcharges.Surcharge, ByVal MyVal As Boolean, ByVal N1 As Integer, ByVal N2 As Integer)
        Dim i As Integer
        For i = N1 To N2
            Try
                MyS.Q(i).IsActive = MyVal
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Cuts the array to its first element and resizes that load's four stage arrays to upper bound
    ''' nSTages1, keeping existing stage values.
    ''' </summary>
    Public Sub RedimMyLineLoads(ByRef L() As MOD_LineLoads.LineLoad, ByRef nSTages1 As Integer)

        ReDim Preserve L(0)

        ReDim Preserve L(0).IsActive(nSTages1)
        ReDim Preserve L(0).Z(nSTages1)
        ReDim Preserve L(0).Px(nSTages1)
        ReDim Preserve L(0).Pz(nSTages1)
        L(0).IsElastic = True
        L(0).name = 0
    End Sub
    ''' <summary>
    ''' For each stage, Z is the elevation at the load's X from Y_SurfaceGeneral using the passed
    ''' project, whereas the surcharge code uses the global Project3D.
    ''' </summary>
    Public Sub AdjustSurfaceLineLoad(ByRef MyL As MOD_LineLoads.LineLoad, ByRef DS As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If MyL.IsSurface = False Then Exit Sub
        Dim n As Integer = DS.GetNumberOfStages()
        Dim i As Integer
        For i = 0 To n
            MyL.Z(i) = Y_SurfaceGeneral(i, MyL.X, DS, P3)
        Next
    End Sub
    ''' <summary>
    ''' Same pattern as ActivateSurcharge, applied to IsActive over stages N1..N2, with failing
    ''' indices skipped silently.
    ''' </summary>
    Public Sub ActivateLineLoad(ByRef MyL As MOD_LineLoads.LineLoad, ByVal MyVal As Boolean, ByVal N1 As Integer, ByVal N2 As Integer)
        Dim i As Integer
        For i = N1 To N2
            Try
                MyL.IsActive(i) = MyVal
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Interpolates linearly on the segment where X(i) &lt;= MyX &lt; X(i+1), taking the points in
    ''' increasing X: with points (0,10) and (10,20), MyX = 4 gives 14. An X before the first point
    ''' or after the last returns the first point's Y.
    ''' </summary>
    Public Function SurfaceElevationAtX(ByVal MySL() As MODgraphs.Dpoint, ByVal MyX As Double) As Double
        Dim DX As Double
        Dim i As Integer
        Dim n As Integer


        SurfaceElevationAtX = MySL(0).Y

        n = MySL.GetUpperBound(0)
        ' The half-open segment test would miss the last point, so an exact match there returns
        ' its Y directly.
        If MyX = MySL(n).X Then
            SurfaceElevationAtX = MySL(n).Y
        Else
            For i = 0 To n - 1
                If MyX >= MySL(i).X And MyX < MySL(i + 1).X Then
                    Try
                        DX = (MySL(i + 1).Y - MySL(i).Y) / (MySL(i + 1).X - MySL(i).X)
                    Catch ex As Exception
                        DX = 0
                    End Try

                    SurfaceElevationAtX = MySL(i).Y + DX * (MyX - MySL(i).X)
                    Exit Function
                End If
            Next
        End If

    End Function
    Public Sub RedimLineLoad(ByRef L As MOD_LineLoads.LineLoad, ByRef nSTages1 As Integer)
        ReDim Preserve L.IsActive(nSTages1)
        ReDim Preserve L.Z(nSTages1)
        ReDim Preserve L.Px(nSTages1)
        ReDim Preserve L.Pz(nSTages1)
    End Sub
    ''' <summary>
    ''' Moves each stage's last left-surface point to the wall X and its first right-surface point
    ''' to the wall X plus the section width.
    ''' </summary>
    Public Sub Recheck_StagePoints(ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyW As MOD_WallResults.WallInstance, ByRef WallSections() As MOD_Walls.Wall)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim Sx As Double
        Dim NS As Integer = MyST.Count - 1

        For i = 0 To NS
            k = MyST(i).SurfaceL.GetUpperBound(0)
            For j = 0 To NS
                MyST(i).SurfaceL(k).X = MyW.X
            Next
        Next

        Sx = WallSections(MyW.MyWallIndex).GetSectionWidth()
        k = 0
        For i = 0 To NS
            MyST(i).SurfaceR(k).X = MyW.X + Sx
        Next

        ' For an inclined wall, the right start point shifts by (Top - Y) * tan(BetaWall degrees):
        ' Top = 100, Y = 90 and Beta = 5 give about 0.875.
        If MyW.WallIsInclined Then
            For i = 0 To NS
                MyST(i).SurfaceR(k).X += (MyW.Top - MyST(i).SurfaceR(k).Y) * Tan(MyW.BetaWall * PI / 180)
            Next
            ' Interior points, never the first or last, that lie right of the left end point are
            ' erased one at a time. After each erase the stage's scan restarts, because indices
            ' shift; True is passed for the left polyline and False for the right.
            For i = 0 To NS
Inext:
                k = MyST(i).SurfaceL.GetUpperBound(0)
                For j = 1 To k - 1
                    k = MyST(i).SurfaceL.GetUpperBound(0)
                    If MyST(i).SurfaceL(j).X > MyST(i).SurfaceL(k).X Then
                        MOD_DesignSection.Erase_SurfacePoint(MyST(i), j, True)
                        GoTo Inext
                    End If
                Next
            Next
            For i = 0 To NS
iNext2:
                k = MyST(i).SurfaceR.GetUpperBound(0)
                For j = 1 To k - 1
                    If MyST(i).SurfaceR(j).X <= MyST(i).SurfaceR(0).X Then
                        MOD_DesignSection.Erase_SurfacePoint(MyST(i), j, False)
                        GoTo iNext2
                    End If
                Next
            Next
        Else
            ' For a vertical wall, the limits are the wall X on the left and the wall X plus width
            ' on the right.
            For i = 0 To NS
jNext:
                k = MyST(i).SurfaceL.GetUpperBound(0)
                For j = 1 To k - 1
                    If MyST(i).SurfaceL(j).X > MyW.X Then
                        MOD_DesignSection.Erase_SurfacePoint(MyST(i), j, True)
                        GoTo jNext
                    End If
                Next
            Next
            For i = 0 To NS
jNext2:
                k = MyST(i).SurfaceR.GetUpperBound(0)
                For j = 1 To k - 1
                    If MyST(i).SurfaceR(j).X <= MyW.X + Sx Then
                        MOD_DesignSection.Erase_SurfacePoint(MyST(i), j, False)
                        GoTo jNext2
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Works like Recheck_StagePoints, but the left polyline also starts at the face of WLEFT (its
    ''' X plus its width) and the right polyline ends at WRIGHT's X, each shifted for inclination. A
    ''' neighbour that is Nothing is skipped.
    ''' </summary>
    Public Sub Recheck_StagePoints_OneWall(ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyW As MOD_WallResults.WallInstance, ByRef WLEFT As MOD_WallResults.WallInstance, ByRef WRIGHT As MOD_WallResults.WallInstance, ByRef WallSections() As MOD_Walls.Wall, ByRef MyRT As MOD_RT_WALL.RT_Wall)

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim Sx As Double
        Dim NS As Integer = MyST.Count - 1

        Dim X_Left As Double
        Dim X_Right As Double

        Dim X_Left2 As Double
        Dim X_Right2 As Double

        If WLEFT IsNot Nothing Then
            Sx = WallSections(WLEFT.MyWallIndex).GetSectionWidth()
            For i = 0 To NS
                MyST(i).SurfaceL(0).X = WLEFT.X + Sx
            Next
            If WLEFT.WallIsInclined Then
                For i = 0 To NS
                    MyST(i).SurfaceL(0).X += (WLEFT.Top - MyST(i).SurfaceL(0).Y) * Tan(RAD(WLEFT.BetaWall))
                Next
            End If
        End If

        ' Without an RT wall, the left end is MyW.X, shifted for inclination. With one, and only
        ' in stages with an active base wall, the left end becomes the RT left limit at that
        ' point's elevation when one is found. With UseRT_Wall set and MyRT Nothing, it stays
        ' untouched.
        If MyW.UseRT_Wall = False Then
            For i = 0 To NS
                k = MyST(i).SurfaceL.GetUpperBound(0)
                For j = 0 To NS
                    MyST(i).SurfaceL(k).X = MyW.X
                Next

            Next

            If MyW.WallIsInclined Then
                For i = 0 To NS
                    k = MyST(i).SurfaceL.GetUpperBound(0)
                    MyST(i).SurfaceL(k).X += (MyW.Top - MyST(i).SurfaceL(k).Y) * Tan(RAD(MyW.BetaWall))
                Next
            End If
        ElseIf MyRT IsNot Nothing Then
            For i = 0 To NS
                k = MyST(i).SurfaceL.GetUpperBound(0)
                If MyST(i).BaseWallIsActive Then
                    If MOD_RT_WALL.Find_RT_Xlimits_AtEL(MyRT, MyST(i).SurfaceL(k).Y, X_Left, X_Right) Then
                        MyST(i).SurfaceL(k).X = X_Left
                    End If
                End If
            Next
        End If


        ' The right-side pass and the cleanup run only when stage 0 has a right polyline.
        If MyST(0).SurfaceR IsNot Nothing Then

            ' Sx now holds this wall's width instead of WLEFT's, and it sets both the right start
            ' point and the cleanup limit.
            Sx = WallSections(MyW.MyWallIndex).GetSectionWidth()
            k = 0
            For i = 0 To NS
                MyST(i).SurfaceR(k).X = MyW.X + Sx
            Next

            ' The inclination shift is added to the X set above. An RT limit found below replaces
            ' the shifted X, so the shift never adds to an RT limit.
            If MyW.WallIsInclined Then
                For i = 0 To NS
                    MyST(i).SurfaceR(k).X += (MyW.Top - MyST(i).SurfaceR(k).Y) * Tan(RAD(MyW.BetaWall))
                Next
            End If

            If MyW.UseRT_Wall AndAlso MyRT IsNot Nothing Then
                For i = 0 To NS

                    If MyST(i).BaseWallIsActive Then
                        If MOD_RT_WALL.Find_RT_Xlimits_AtEL(MyRT, MyST(i).SurfaceR(0).Y, X_Left2, X_Right2) Then
                            MyST(i).SurfaceR(0).X = X_Right2
                        End If
                    End If
                Next
            End If

            If WRIGHT IsNot Nothing Then
                For i = 0 To NS
                    k = MyST(i).SurfaceR.GetUpperBound(0)
                    MyST(i).SurfaceR(k).X = WRIGHT.X
                Next
                If WRIGHT.WallIsInclined Then
                    For i = 0 To NS
                        k = MyST(i).SurfaceR.GetUpperBound(0)
                        MyST(i).SurfaceR(k).X += (WRIGHT.Top - MyST(i).SurfaceR(k).Y) * Tan(RAD(WRIGHT.BetaWall))
                    Next
                End If
            End If

            ' The cleanup compares against the unshifted MyW.X and MyW.X + Sx, not the inclined or
            ' RT-adjusted end points.
            For i = 0 To NS
iNext:
                k = MyST(i).SurfaceL.GetUpperBound(0)
                For j = 1 To k - 1
                    If MyST(i).SurfaceL(j).X > MyW.X Then
                        MOD_DesignSection.Erase_SurfacePoint(MyST(i), j, True)
                        GoTo iNext
                    End If
                Next
            Next

            For i = 0 To NS
iNext2:
                k = MyST(i).SurfaceR.GetUpperBound(0)
                For j = 1 To k - 1
                    If MyST(i).SurfaceR(j).X <= MyW.X + Sx Then
                        MOD_DesignSection.Erase_SurfacePoint(MyST(i), j, False)
                        GoTo iNext2
                    End If
                Next
            Next
        End If

    End Sub

End Module
