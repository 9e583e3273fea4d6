' These routines fill per-point, per-stage arrays on each R.RL entry of an RT_Wall, where the
' second index is the stage MyN. Calc_RT_Wpres fills up. Calc_SV_RT_Wal then combines up with two
' SVE_RT results and a section weight to set svt, sve and sveb. Calc_RT_sy sets sy from svt minus
' up. The surcharge and line-load routines add into qy or assign QLy. Set_RT_pressX_FromWall
' separately reads a value at an elevation out of WallResults. Because sve, sveb and sy read up,
' Calc_RT_Wpres has to run first for the stage.
Imports HelixPile.Mod_Math

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Scans wall segments from the top down. Segment i matches when EL(i) &gt;= yt &gt;= EL(i+1),
    ''' so the elevations are expected to fall with the index. IsLeft picks the SpL* or SpR* arrays,
    ''' and nST picks the R entry. If no segment matches, or an exception is caught, the function
    ''' returns the default 0 or whatever it had already assigned.
    ''' </summary>
    Public Function Set_RT_pressX_FromWall(ByRef IsLeft As Boolean, ByRef yt As Double, ByRef W As WallResults, nST As Integer, FindInode As Boolean) As Double
        Dim i As Integer

        Try

            For i = 0 To W.Nd - 1
                If yt <= W.RES.EL(i) And yt >= W.RES.EL(i + 1) Then
                    If IsLeft Then
                        ' Between the nodes, Find_VALinBetweenX gets the J-end value of segment i
                        ' at the upper elevation and the I-end value of node i+1 at the lower one.
                        Set_RT_pressX_FromWall = Find_VALinBetweenX(yt, W.RES.EL(i), W.SpLJ(i).R(nST), W.RES.EL(i + 1), W.SpLI(i + 1).R(nST))
                        ' At an exact node elevation the in-between result is replaced. FindInode
                        ' chooses the I-side or J-side value, so a node with two different values
                        ' gives the side the caller asks for.
                        If yt = W.RES.EL(i) Then
                            If FindInode Then
                                Set_RT_pressX_FromWall = W.SpLI(i).R(nST)
                            Else
                                Set_RT_pressX_FromWall = W.SpLJ(i).R(nST)
                            End If
                        End If

                        If yt = W.RES.EL(i + 1) Then
                            If FindInode Then
                                Set_RT_pressX_FromWall = W.SpLI(i + 1).R(nST)
                            Else
                                Set_RT_pressX_FromWall = W.SpLJ(i + 1).R(nST)
                            End If
                        End If

                        ' Only the first matching segment is used.
                        Exit For

                    Else
                        Set_RT_pressX_FromWall = Find_VALinBetweenX(yt, W.RES.EL(i), W.SpRJ(i).R(nST), W.RES.EL(i + 1), W.SpRI(i + 1).R(nST))
                        If yt = W.RES.EL(i) Then
                            If FindInode Then
                                Set_RT_pressX_FromWall = W.SpRI(i).R(nST)
                            Else
                                Set_RT_pressX_FromWall = W.SpRJ(i).R(nST)
                            End If
                        End If

                        If yt = W.RES.EL(i + 1) Then
                            If FindInode Then
                                Set_RT_pressX_FromWall = W.SpRI(i + 1).R(nST)
                            Else
                                Set_RT_pressX_FromWall = W.SpRJ(i + 1).R(nST)
                            End If
                        End If


                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            i = i
        End Try

    End Function
    ''' <summary>
    ''' Sets sy(j, MyN) for every point on each R.RL entry that has both xp and IsAtBot. A point
    ''' whose IsAtBot is True keeps its previous sy.
    ''' </summary>
    Public Sub Calc_RT_sy(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef W As WallInstance, ByRef ST As Stage, ByRef MyB As Boring, ByRef GWT As GroundWaterStageData, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim i, j, nd As Integer
        Dim sf, QEL, dCrit As Double
        For i = 0 To R.RL.GetUpperBound(0)
            If R.RL(i).xp IsNot Nothing Then
                If R.RL(i).IsAtBot IsNot Nothing Then
                    ' Stores the last point index back on the entry as np, which later code can
                    ' reuse.
                    R.RL(i).np = R.RL(i).xp.GetUpperBound(0)
                    nd = R.RL(i).np
                    If i = 149 Then
                        i = i
                    End If
                    For j = 0 To nd
                        ' Only entries that start at or below W.Top, and whose lower end lies
                        ' strictly below W.Top, get a computed value. Every other entry has sy set
                        ' to 0 at all its points.
                        If R.RL(i).yp(0) <= W.Top And Math.Min(R.RL(i).yp(nd), R.RL(i).yp(0)) < W.Top Then

                            If R.RL(i).IsAtBot(j) = False Then
                                ' Only points with a negative yDir are computed; all others get 0.
                                If R.RL(i).yDir(j) < 0 Then
                                    ' sf first holds the water elevation at the point. The call to
                                    ' SVE follows, and svt is then read from the entry.
                                    sf = MODwater.Water_EL(MyN, GWT, R.RL(i).xp(j), W.X, DS.Staging(0).S(MyN))
                                    ' up(j, MyN) comes from Calc_RT_Wpres, so sy is the stored svt
                                    ' minus up.
                                    dCrit = R.RL(i).up(j, MyN)
                                    SVE(P3.Slabs, MyN, R.RL(i).xp(j), R.RL(i).yp(j), sf, 0, ST, MyB, W, True, MyU, MySoils, DS, R, DS.UseCustomLineMode, SoilCodes(0), False, P3)
                                    R.RL(i).sy(j, MyN) = R.RL(i).svt(j, MyN) - dCrit

                                    ' sf is reused for the ground surface elevation. Points at or
                                    ' above it get sy = 0 whatever the subtraction gave.
                                    sf = Y_Surface(MyN, R.RL(i).xp(j), ST, W, R, P3)
                                    If R.RL(i).yp(j) >= sf Then
                                        R.RL(i).sy(j, MyN) = 0
                                    End If

                                Else
                                    R.RL(i).sy(j, MyN) = 0
                                End If
                            End If
                        Else
                            R.RL(i).sy(j, MyN) = 0
                        End If

                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills up(j, MyN) at every point of every R.RL entry that has yp, but only in groundwater
    ''' modes 1 and 2. In any other mode up stays as it was.
    ''' </summary>
    Public Sub Calc_RT_Wpres(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef W As WallInstance, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef Wres As WallResults)
        Dim i, j, nd As Integer
        Dim GWmode As Integer = GWT.Mode
        Select Case GWmode
            Case 1, 2 ' hydrostatica and triangular water pressures (interpolated)
                For i = 0 To R.RL.GetUpperBound(0)
                    If R.RL(i).yp IsNot Nothing Then

                        nd = R.RL(i).yp.GetUpperBound(0)
                        For j = 0 To nd
                            ' An entry whose first and last points both lie at W.Top gets up = 0
                            ' at all its points. Only the end points are tested, not the points in
                            ' between.
                            If R.RL(i).yp(0) = W.Top And R.RL(i).yp(nd) = R.RL(i).yp(0) Then
                                R.RL(i).up(j, MyN) = 0

                            Else

                                R.RL(i).up(j, MyN) = Water_UatXYZ(MyN, GWT, W, ST, ST, R.RL(i).xp(j), R.RL(i).yp(j), 0, MyU, MyI, DS, Wres, R)

                            End If
                        Next
                    End If
                Next

            Case 3 ' extrapolation based on corrected gradient

        End Select

        ' Mode 1 also calls Calc_RT_wall_PlaceBasePressureHydrostatic once every point has been
        ' filled.
        If GWT.Mode = 1 Then
            Calc_RT_wall_PlaceBasePressureHydrostatic(MyN, R, ST, DS)

        End If


    End Sub
    ''' <summary>
    ''' Walks each R.RL entry point by point and stores svt, sve and sveb for stage MyN. sve and
    ''' sveb subtract up, so Calc_RT_Wpres has to have run for this stage.
    ''' </summary>
    Public Sub Calc_SV_RT_Wal(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim np, Nj, k As Integer

        Dim qs As Double
        Dim sf As Double
        Dim HQL As Double
        Dim WP As Double
        Dim X1 As Double
        Dim X2 As Double

        np = R.RL.GetUpperBound(0)
        Dim xtemp As Double
        For k = 0 To np 'through RT lines
            If R.RL(k).xp IsNot Nothing Then
                Nj = R.RL(k).xp.GetUpperBound(0)
                If k = 10 Then
                    k = k
                End If
                For j = 0 To Nj 'through points
                    If R.RL(k).IsAtBot IsNot Nothing Then

                        ' At the first point whose IsAtBot is True, the remaining points of the
                        ' entry are skipped and keep their old values. Entries that start above
                        ' Ywall are skipped entirely.
                        If R.RL(k).IsAtBot(j) = True Then

                            Exit For

                        ElseIf R.RL(k).yp(0) <= Ywall Then

                            If R.RL(k).xp(0) = Xwall And R.RL(k).xp(Nj) > Xwall And R.RL(k).yp(0) = Ywall Then


                                R.RL(k).svt(j, MyN) = 0
                                R.RL(k).sve(j, MyN) = 0

                            End If


                            'follow the same rules as list of SVE points
                            If R.RL(k).IsAtBot(j) = False Then


                                ' The water elevation passed on is GWT.Z for points at or left of
                                ' the wall and GWT.Zexc for points to its right. A custom surface
                                ' replaces both.
                                If R.RL(k).xp(j) <= Xwall Then
                                    sf = GWT.Z
                                Else
                                    sf = GWT.Zexc

                                End If

                                If GWT.UseCustomSurface Then
                                    sf = GWT.CustomSurface.Y_Surface(R.RL(k).xp(j))
                                End If

                                ' X1 and X2 are the R limits at the point's elevation. The point
                                ' is shifted 0.01 off these limits, so the stress query is made
                                ' just beside the boundary instead of on it.
                                Find_RT_Xlimits_AtEL(R, R.RL(k).yp(j), X1, X2)
                                xtemp = R.RL(k).xp(j)
                                ' For a horizontal entry below Ywall, the limits are taken 0.01
                                ' higher. A point at or beyond a limit is moved outward and its
                                ' xDir is set. Example: X1=2, X2=5, xp=2 gives xtemp=1.99 and
                                ' xDir=1.
                                If R.RL(k).yp(0) = R.RL(k).yp(Nj) Then

                                    If R.RL(k).yp(0) < Ywall Then
                                        Find_RT_Xlimits_AtEL(R, R.RL(k).yp(j) + 0.01, X1, X2)
                                        If xtemp <= X1 Then

                                            xtemp = xtemp - 0.01
                                            R.RL(k).xDir(j) = 1
                                        End If
                                        If xtemp >= X2 Then

                                            xtemp = xtemp + 0.01
                                            R.RL(k).xDir(j) = -1
                                        End If

                                    End If
                                Else
                                    ' For a dead-man type, the limits are taken again 0.001 above
                                    ' the point before the comparison below.
                                    If R.Type = HC.WT_RetainingTieBackAnchorDeadMan Then
                                        If R.RL(k).yp(0) < Ywall Then
                                            Find_RT_Xlimits_AtEL(R, R.RL(k).yp(j) + 0.001, X1, X2)

                                        End If

                                    End If
                                    ' The comparison is made at three decimals. A point on X1
                                    ' moves left by 0.01; every other point moves right by 0.01.
                                    If Math.Round(xtemp, 3) = Math.Round(X1, 3) Then

                                        xtemp = xtemp - 0.01

                                    Else


                                        xtemp = xtemp + 0.01
                                    End If
                                End If

                                ' Here "=" is a comparison, so the negation of
                                ' DS.UseCustomLineMode is passed. qs and HQL come from identical
                                ' calls except for the second-to-last flag (False, then True).
                                qs = SVE_RT(MyN, xtemp, R.RL(k).yp(j), sf, 0, ST, MyB, MyW, True, MyU, MySoils, DS, R, DS.UseCustomLineMode = False, SoilCodes(0), False, False, P3, R.RL(k).xDir(j))
                                HQL = SVE_RT(MyN, xtemp, R.RL(k).yp(j), sf, 0, ST, MyB, MyW, True, MyU, MySoils, DS, R, DS.UseCustomLineMode = False, SoilCodes(0), False, True, P3, R.RL(k).xDir(j))
                                WP = RT_WeightAtXY(xtemp, R.RL(k).yp(j), sf, ST, R, MyW, MyN, MyB, MySoils, DS, P3.Concrete, P3)
                                ' A positive weight from RT_WeightAtXY is taken off qs, floored at
                                ' 0. HQL is not reduced.
                                If WP > 0 Then
                                    qs = Math.Max(qs - WP, 0)

                                End If
                                If qs > 1.8 Then
                                    qs = qs
                                End If

                                ' svt holds the reduced value. sve and sveb are svt and HQL minus
                                ' up at the same point.
                                R.RL(k).svt(j, MyN) = qs
                                R.RL(k).sve(j, MyN) = R.RL(k).svt(j, MyN) - R.RL(k).up(j, MyN)
                                R.RL(k).sveb(j, MyN) = HQL - R.RL(k).up(j, MyN)


                            End If

                        End If

                    End If

                Next
            End If
        Next

        ' For a dead-man type, a final pass covers points at or right of
        ' Return_RightSideXminBlocks and at or above the first SurfaceR elevation. It sets svt
        ' equal to up and zeroes sve and sveb, overriding the loop above.
        If R.Type = HC.WT_RetainingTieBackAnchorDeadMan Then

            Dim LeftOrEqualX As Double = R.Return_RightSideXminBlocks
            Dim yEx As Double = ST.SurfaceR(0).Y
            For k = 0 To np
                If R.RL(k).xp IsNot Nothing Then
                    Nj = R.RL(k).xp.GetUpperBound(0)
                    For j = 0 To Nj
                        If R.RL(k).xp(j) >= LeftOrEqualX And R.RL(k).yp(j) >= yEx Then

                            R.RL(k).svt(j, MyN) = R.RL(k).up(j, MyN)
                            R.RL(k).sve(j, MyN) = 0
                            R.RL(k).sveb(j, MyN) = 0
                        End If
                    Next
                End If
            Next
        End If



    End Sub
    ''' <summary>
    ''' Returns RT_Wall_SectionW_NET, using the density g of the concrete chosen by R.ConcMatIndex.
    ''' It does so only when X lies between the smallest and largest R.x; otherwise it returns 0.
    ''' </summary>
    Function RT_WeightAtXY(ByRef X As Double, ByRef Y As Double, ByRef ELW As Double, ByRef MyST As Stage, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef MyN As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef Concrete() As StructuralMaterial, ByRef P3 As Project3D_Deep)

        Dim wq As Double
        Dim r2 As Double = Array_FindMax(R.x)

        Dim rbase As Double = Array_FindMin(R.x)


        If X >= rbase And X <= r2 Then

            wq = RT_Wall_SectionW_NET(R, Concrete(R.ConcMatIndex).g, X, True, MyN, Y, ELW, 0, MyST, MyB, MyW, True, DS.ProjectInfo.UnitSystem, MySoils, DS, P3)

        End If

        Return wq

    End Function
    ''' <summary>
    ''' Adds strip-surcharge results into qy(k, MyN) on each R.RL entry that qualifies. Because it
    ''' uses +=, callers must clear qy first, and a second call for the same stage doubles the
    ''' values.
    ''' </summary>
    Public Sub Calc_RT_Wall_Sur(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep, Optional ByVal OptFactorQZ As Boolean = False)
        If DS.Surcharges.Count = 0 Then Exit Sub
        Try
            Dim i, j, k, np, nd As Integer

            Dim x1 As Double
            Dim x2 As Double
            Dim y1 As Double
            Dim y2 As Double
            Dim newpoint As Boolean
            Dim qx, qy, F, FK, ypb, ypk As Double

            ' This LF is replaced for each active surcharge by LoadFactor_StripSurcharge before it
            ' is used.
            Dim LF As Double = tempUserCode.S(0).F_LV 'uses geotechnical uls load factor
            Dim up As Double = 1
            For j = 0 To DS.Surcharges.Count - 1
                If DS.Surcharges.Item(j).IsActive(MyN) Then
                    np = R.RL.GetUpperBound(0)


                    LF = LoadFactor_StripSurcharge(MyN, DS.Surcharges(j), j, DS, ST, tempUserCode, 0, "", ST.DR_Side, False, 1, vbTab, False, Nothing)
                    up = 1
                    ' LF always goes to Qy_StripLoad. With OptFactorQZ set, the outputs are
                    ' multiplied by LF once more.
                    If OptFactorQZ Then
                        up = LF
                    End If
                    ' An exception here drops the remaining entries for this surcharge only; the
                    ' outer loop goes on with the next surcharge.
                    Try

                        For i = 0 To np
                            If R.RL(i).xp IsNot Nothing Then
                                If R.RL(i).IsAtBot IsNot Nothing Then
                                    ' Entries whose point 1 is flagged IsAtBot or IsKey are
                                    ' skipped, and so are vertical entries (equal first and last
                                    ' x).
                                    If R.RL(i).IsAtBot(1) = False And R.RL(i).IsKey(1) = False Then
                                        nd = R.RL(i).xp.GetUpperBound(0)


                                        If R.RL(i).xp(0) <> R.RL(i).xp(nd) Then


                                            For k = 0 To nd - 1
                                                qx = 0
                                                qy = 0
                                                x1 = R.RL(i).xp(k)
                                                y1 = R.RL(i).yp(k)
                                                x2 = R.RL(i).xp(k + 1)
                                                y2 = R.RL(i).yp(k + 1)
                                                ' The ground surface elevations at both segment ends
                                                ' are passed along with the segment's own end
                                                ' points.
                                                ypb = Y_Surface(MyN, x1, ST, MyW, P3, False)
                                                ypk = Y_Surface(MyN, x2, ST, MyW, P3, False)

                                                Qy_StripLoad(MyN, DS.Surcharges(j), x1, y1, x2, y2,
                                                            ypb, ypk, ST, MyW, qx, qy, LF, P3)
                                                ' Negative results are clamped to 0 before they are
                                                ' added.
                                                qx = Math.Max(qx * up, 0)
                                                qy = Math.Max(qy * up, 0)

                                                ' The first output of each segment goes to its start
                                                ' point. The second goes to the last point only on
                                                ' the final segment, so each point gets exactly one
                                                ' contribution per surcharge.
                                                R.RL(i).qy(k, MyN) += qx
                                                If k + 1 = nd Then
                                                    R.RL(i).qy(k + 1, MyN) += qy
                                                End If


                                            Next


                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Catch ex As Exception
                    End Try
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Does the same per-segment accumulation for a single R.RL entry. The load factor here comes
    ''' from LoadFactor_StripSurchargeVerticalDirection, and results are not scaled a second time.
    ''' RL.xp must be non-null whenever SUR has items.
    ''' </summary>
    Public Sub RT_Line_PlaceQy_Surcharges(ByRef RL As RT_Line, ByRef SUR As List(Of Surcharge), ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef P3 As Project3D_Deep, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DS As DesignSection, ByRef UnfavorableIsDown As Boolean, UseStandardFactorB As Boolean, StandardFactor As Double, OptIncludeField As Boolean)
        If SUR.Count = 0 Then Exit Sub

        Dim nd As Integer = RL.xp.GetUpperBound(0)
        Dim LoadCase1 As String

        LoadCase1 = ""

        Dim x1, x2, qy1, qy2, yp1, yp2, yt1, yt2 As Double
        Dim j, k As Integer


        Dim LF, LCUFYD, LCUFShear As Double


        Dim qx, qy As Double

        'if the line is not vertical
        If RL.xp(0) <> RL.xp(nd) Then


            k = -1
            Dim xminRL, xmaxRL, xtmin, xtmax, Lx As Double
            xminRL = Math.Min(RL.xp(0), RL.xp(nd))
            xmaxRL = Math.Max(RL.xp(0), RL.xp(nd))
            Dim FacX, FacQ As Double
            ' k counts every surcharge, active or not, so it stays equal to the list index passed
            ' to the load factor routine.
            For Each QS In SUR
                k = k + 1
                If QS.IsActive(MyN) Then
                    ' A field surcharge that is not on the wall is skipped unless OptIncludeField
                    ' is True.
                    If OptIncludeField = True OrElse (QS.IsFieldSurcharge And QS.IsOnWall = False) = False Then
                        ' Overlap test: the width of the union of the two x ranges is compared
                        ' with the sum of their widths. Example: entry 0..4 and surcharge 3..6
                        ' give a union of 6 against a sum of 7, so they overlap. A surcharge at
                        ' 5..6 gives 6 against 5 and is skipped.
                        xtmin = Math.Max(xmaxRL, QS.x(1)) - Math.Min(xminRL, QS.x(0))
                        xtmax = QS.x(1) - QS.x(0) + (xmaxRL - xminRL)
                        If xtmin <= xtmax And xtmin > 0 Then


                            LF = LoadFactor_StripSurchargeVerticalDirection(MyN, QS, k, DS, ST, tempUserCode, SoilCase1, LoadCase1, UnfavorableIsDown, UseStandardFactorB, StandardFactor, vbTab, False, Nothing)


                            For j = 0 To nd - 1
                                qx = 0
                                qy = 0


                                x1 = RL.xp(j)
                                yp1 = RL.yp(j)
                                x2 = RL.xp(j + 1)
                                yp2 = RL.yp(j + 1)
                                yt1 = Y_Surface(MyN, x1, ST, MyW, P3, False)
                                yt2 = Y_Surface(MyN, x2, ST, MyW, P3, False)
                                Qy_StripLoad(MyN, QS, x1, yp1, x2, yp2,
                                        yt1, yt2, ST, MyW, qx, qy, LF, P3)
                                qx = Math.Max(qx, 0)
                                qy = Math.Max(qy, 0)


                                RL.qy(j, MyN) += qx
                                If j + 1 = nd Then
                                    RL.qy(j + 1, MyN) += qy
                                End If
                            Next
                        End If
                    End If

                End If
            Next

        End If

    End Sub
    ''' <summary>
    ''' Every active line load uses the same factor from tempUserCode.S(0).F_LV. Each load has its
    ''' own Try, so one failure does not stop the others.
    ''' </summary>
    Public Sub Calc_RT_Wall_QyLineLoads(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef L As List(Of LineLoad), ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)
        If Not L.Count = 0 Then
            Try
                Dim LF As Double = tempUserCode.S(0).F_LV 'uses geotechnical uls load factor
                Dim i As Integer

                For i = 0 To L.Count - 1
                    Try
                        If L(i).IsActive(MyN) Then
                            Calc_RT_Wall_QyLineLoad(MyN, R, ST, MyW, L(i), LF, P3)
                        End If
                    Catch ex As Exception

                    End Try
                Next

            Catch ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Assigns Pz times LF to the QLy of a single segment on a single R.RL entry, then leaves the
    ''' routine. It assigns rather than adds, so a second load in the same segment replaces the
    ''' first.
    ''' </summary>
    Public Sub Calc_RT_Wall_QyLineLoad(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef L As LineLoad, ByRef LF As Double, ByRef P3 As Project3D_Deep)
        Try

            Dim i, j, K As Integer

            Dim xmin As Double = R.x(0)
            Dim xmax As Double = R.x(0)
            Dim ymin As Double = R.y(0)
            Dim ymax As Double = R.y(1)

            Dim yt As Double

            Dim myPos As Integer
            Dim xp, yp() As Double
            Dim yp1, xp1 As Double
            If L.IsActive(MyN) Then
                If L.Pz(MyN) <> 0 Then

                    ' Bounding box of R. Loads outside its x range, or below its lowest y, are
                    ' ignored.
                    For i = 0 To R.x.GetUpperBound(0)
                        xmin = Math.Min(R.x(i), xmin)
                        xmax = Math.Max(R.x(i), xmax)
                        ymin = Math.Min(R.y(i), ymin)
                        ymax = Math.Max(R.y(i), ymax)
                    Next
                    If L.X >= xmin AndAlso L.X <= xmax Then
                        If L.Z(MyN) >= ymin Then
                            yt = Y_Surface(MyN, L.X, ST, MyW, R, P3)
                            ' A position of 0 goes to Shape1, a positive position matches L.Z
                            ' directly, and a negative one is treated as Shape1 only when the load
                            ' is at or below the ground surface.
                            myPos = Detect_RT_Wall_POS(R, L.X, L.Z(MyN))
                            If myPos = 0 Then
Shape1:
                                ' Shape1 takes the first crossing of R's outline at L.X that lies
                                ' at or below the load, in the order returned. If none does,
                                ' R.y(0) is used.
                                If Inter_ClosedPath_MultiYatX(R.x, R.y, yp, L.X, True) Then

                                    yp1 = R.y(0)

                                    For i = 0 To yp.GetUpperBound(0)
                                        If yp(i) <= L.Z(MyN) Then
                                            yp1 = yp(i)
                                            Exit For
                                        End If
                                    Next


                                    For i = 0 To R.RL.GetUpperBound(0)
                                        If R.RL(i).xp IsNot Nothing Then
                                            K = R.RL(i).xp.GetUpperBound(0)
                                            If R.RL(i).xp(0) <> R.RL(i).xp(K) Then

                                                xmax = Math.Max(R.RL(i).xp(0), R.RL(i).xp(K))
                                                xmin = Math.Min(R.RL(i).xp(0), R.RL(i).xp(K))
                                                If L.X >= xmin And L.X <= xmax Then
                                                    ' The elevation at L.X comes from the entry's first
                                                    ' and last points. Example: xp 0..4 and yp 10..8
                                                    ' give m = -0.5, so the elevation at L.X = 1 is 9.5.
                                                    ' For a bent entry this is the straight line between
                                                    ' the end points.
                                                    Dim m As Double = (R.RL(i).yp(K) - R.RL(i).yp(0)) / (R.RL(i).xp(K) - R.RL(i).xp(0))
                                                    ' Values are matched at three decimals. The first
                                                    ' entry that matches, and its first segment spanning
                                                    ' L.X, receives the load.
                                                    If Math.Round(R.RL(i).yp(0) + (L.X - R.RL(i).xp(0)) * m, 3) = Math.Round(yp1, 3) Then

                                                        For j = 0 To K - 1
                                                            If R.RL(i).xp(j) <= L.X And R.RL(i).xp(j + 1) >= L.X Then
                                                                R.RL(i).QLy(j, MyN) = L.Pz(MyN) * LF

                                                                Exit Sub
                                                            End If
                                                        Next
                                                    End If
                                                End If

                                            End If
                                        End If
                                    Next


                                End If
                            ElseIf myPos > 0 Then
Shape2:

                                For i = 0 To R.RL.GetUpperBound(0)
                                    If R.RL(i).xp IsNot Nothing Then
                                        K = R.RL(i).xp.GetUpperBound(0)
                                        If R.RL(i).xp(0) <> R.RL(i).xp(K) Then

                                            xmax = Math.Max(R.RL(i).xp(0), R.RL(i).xp(K))
                                            xmin = Math.Min(R.RL(i).xp(0), R.RL(i).xp(K))
                                            If L.X >= xmin And L.X <= xmax Then
                                                Dim m As Double = (R.RL(i).yp(K) - R.RL(i).yp(0)) / (R.RL(i).xp(K) - R.RL(i).xp(0))

                                                ' Same search, but the target elevation is the
                                                ' load's own Z.
                                                If Math.Round(R.RL(i).yp(0) + (L.X - R.RL(i).xp(0)) * m, 3) = Math.Round(L.Z(MyN), 3) Then

                                                    For j = 0 To K - 1
                                                        If R.RL(i).xp(j) <= L.X And R.RL(i).xp(j + 1) >= L.X Then
                                                            R.RL(i).QLy(j, MyN) = L.Pz(MyN) * LF

                                                            Exit Sub
                                                        End If
                                                    Next
                                                End If
                                            End If

                                        End If
                                    End If
                                Next
                            ElseIf myPos < 0 Then
                                If L.Z(MyN) <= yt Then
                                    GoTo Shape1
                                End If
                            End If
                        End If
                    End If


                End If
            End If



        Catch ex As Exception

        End Try


    End Sub


End Module
