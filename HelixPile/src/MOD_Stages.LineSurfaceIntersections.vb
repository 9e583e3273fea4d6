' Holds per-stage setting structures, unit conversion for stage data, and searches for where a
' straight line meets a ground profile, plus a screen-outline builder and helpers that force stage
' and wall options to a basic set. Every intersection search takes a non-vertical line through
' (X0, Y0) with slope m and a polyline given either as parallel Xground/Zground arrays or as a
' Stage's SurfaceL/SurfaceR points. Each search handles m = 0 by direct interpolation and walks
' segments through LinesIntersect otherwise. Some variants treat the profile as continuing level
' past its first or last vertex. The xi/yi outputs, and iP1/iP2 where present, are written only
' when a result is found, so callers must test the Boolean before using them.
' ModifyUnits_Stage_OLD scales stage values in place, and SetUpBasicSPW overwrites analysis
' options on a whole design section.
Partial Module MOD_Stages

#Region "Classes and Structures"

    ''' <summary>
    ''' Plain value holder; WedgeAnalysisType is the only field this file writes, and the stage
    ''' overload of SetUpBasicSPW sets it to 0.
    ''' </summary>
    Public Structure WedgeAnalysisSettings
        Public WedgeAnalysisType As Integer '0=Log_Spiral  1=Coulmb
        Public Wedge_ForcePAS As Boolean
        Public Wedge_ForceACT As Boolean
        Public Wedge_ACTmin As Double
        Public Wedge_ACTmax As Double
        Public Wedge_PASmin As Double
        Public Wedge_PASmax As Double
        Public Wedge_PAS_DX As Double
        Public Wedge_ACT_DX As Double
        Public WEDGE_ADJUST_FOR_LIMITS As Boolean
        Public UseWedgeOptimization As Boolean
        Public UsePressureRatingMethod As Boolean
        Public THETA As Double
        '----Calculation Options
        Public UseDistributionAngleActive As Boolean
        Public UseActivePressureSmoothing As Boolean
        Public SmoothingErrorValue As Boolean '** Use override for smoothing error.
        Public SmoothingError As Double
        'Passive Pressure
        Public CulmansApproach As Integer '0=PHase1, 1=PHase2
        Public SmoothPassivePressures As Boolean
    End Structure
    Public Structure PassivePressureSlopeSettings
        Public DepthToStart As Double
        Public PressureStart As Double
        Public PassiveSlope As Double
        Public PassiveSlopeBelowGWT As Double
    End Structure
    Public Structure ActivePressureSlopeSettingsBelowSubgrade
        Public PressureStart As Double
        Public ActiveSlope As Double
        Public ActiveSlopeBelowGWT As Double
        Public UseH As Boolean
        Public mH As Double 'Active Wedge Slope = tan(mH=2:1)
    End Structure
    Public Structure CALTRANS_CT_Settings
        Public MultiplyTopStrutForce As Boolean
        Public mTopStrut As Double
        Public AssumeNegativeDisplacementAtBase As Boolean
        Public NegPercentDX As Double
        Public UseCantileverDeflectionMethod As Boolean
        Public DoFixDepthPercent As Double
        Public OptModifyWL2 As Boolean
        Public WLbyVAL As Double
    End Structure

#End Region

#Region "Conversion"


    ''' <summary>
    ''' Multiplies each stage's values in place, so calling it twice scales twice. Lengths use U.L;
    ''' for example, a surface X of 10 with U.L = 0.3048 becomes 3.048, and DoRound then keeps 3
    ''' decimals. SurfaceL is indexed without a Nothing check, so every stage must have it.
    ''' </summary>
    Public Sub ModifyUnits_Stage_OLD(ByRef ST As List(Of Stage), U As UnitConversion, DoRound As Boolean)
        Dim ii, i As Integer
        For ii = 0 To ST.Count - 1

            For i = 0 To ST(ii).SurfaceL.GetUpperBound(0)
                ST(ii).SurfaceL(i).X *= U.L
                ST(ii).SurfaceL(i).Y *= U.L
                If DoRound Then
                    ST(ii).SurfaceL(i).X = Math.Round(ST(ii).SurfaceL(i).X, 3)
                    ST(ii).SurfaceL(i).Y = Math.Round(ST(ii).SurfaceL(i).Y, 3)

                End If
            Next
            ' SurfaceR is optional, and its points are converted only when it exists.
            If ST(ii).SurfaceR IsNot Nothing Then
                For i = 0 To ST(ii).SurfaceR.GetUpperBound(0)
                    ST(ii).SurfaceR(i).X *= U.L
                    ST(ii).SurfaceR(i).Y *= U.L
                    If DoRound Then
                        ST(ii).SurfaceR(i).X = Math.Round(ST(ii).SurfaceR(i).X, 3)
                        ST(ii).SurfaceR(i).Y = Math.Round(ST(ii).SurfaceR(i).Y, 3)
                    End If
                Next
            End If
            ST(ii).Water.Z *= U.L
            ST(ii).Water.Zexc *= U.L
            ST(ii).ReqToe *= U.L
            ST(ii).Zcut *= U.L
            ' These four lengths are rounded to a fixed 3 decimals, while later fields use the
            ' digit counts carried by U.
            If DoRound Then
                ST(ii).ReqToe = Math.Round(ST(ii).ReqToe, 3)
                ST(ii).Zcut = Math.Round(ST(ii).Zcut, 3)
                ST(ii).Water.Z = Math.Round(ST(ii).Water.Z, 3)
                ST(ii).Water.Zexc = Math.Round(ST(ii).Water.Zexc, 3)
            End If

        Next

        For ii = 0 To ST.Count - 1
            ' The factor is the ratio U.S / U.L; for example, U.S = 2 and U.L = 0.5 multiply RM1
            ' by 4 before it is rounded to 4 decimals.
            ST(ii).Drive_TwoStep_RM1 *= U.S / U.L
            ST(ii).Drive_TwoStep_RM2 *= U.S / U.L
            If DoRound Then
                ST(ii).Drive_TwoStep_RM1 = Math.Round(ST(ii).Drive_TwoStep_RM1, 4)
                ST(ii).Drive_TwoStep_RM2 = Math.Round(ST(ii).Drive_TwoStep_RM2, 4)
            End If

            ' The two EQ_U values scale by U.S and the two EQ_Z values by U.L, and none of these
            ' four is rounded even when DoRound is True. Only EQ_DXallowDes, EQ_aMax and EQ_vMax
            ' below are rounded, to U.rDx and U.rL digits.
            ST(ii).EQ_Ubot *= U.S
            ST(ii).EQ_Utop *= U.S
            ST(ii).EQ_Zbot *= U.L
            ST(ii).EQ_Ztop *= U.L
            ST(ii).EQ_DXallowDes *= U.Dx
            ST(ii).EQ_aMax *= U.L
            ST(ii).EQ_vMax *= U.L
            If DoRound Then
                ST(ii).EQ_DXallowDes = Math.Round(ST(ii).EQ_DXallowDes, U.rDx)
                ST(ii).EQ_aMax = Math.Round(ST(ii).EQ_aMax, U.rL)
                ST(ii).EQ_vMax = Math.Round(ST(ii).EQ_vMax, U.rL)
            End If

            ' PassiveMaxPressure uses the same factor as the EQ_U values but is rounded to U.rS
            ' digits.
            ST(ii).PassiveMaxPressure *= U.S
            If DoRound Then ST(ii).PassiveMaxPressure = Math.Round(ST(ii).PassiveMaxPressure, U.rS)

        Next

        For ii = 0 To ST.Count - 1
            ' DX_Clough is scaled by U.Dx and is not rounded in any case.
            ST(ii).DX_Clough *= U.Dx

        Next

        For ii = 0 To ST.Count - 1
            ' Helical settings convert themselves with the same U and DoRound, after all other
            ' stage fields.
            ST(ii).HelicalSettings.ModifyUnits(U, DoRound)
        Next


    End Sub

    ''' <summary>
    ''' Unlike the first-hit searches below, this collects every candidate and keeps the one
    ''' horizontally nearest to X0. Candidates must lie at or above Y0 and on the chosen side: at or
    ''' left of X0 when LookFromleft, and at or right of it otherwise. Xground and Zground are read
    ''' with the same indexes, and at least one point is needed.
    ''' </summary>
    Public Function Find_Line_SurfaceIntersection_Closest(ByRef X0 As Double, ByRef Y0 As Double, ByRef m As Double, ByRef xi As Double, ByRef yi As Double, ByRef Xground() As Double, ByRef Zground() As Double, LookFromleft As Boolean) As Boolean

        'assume m is NOT infinity (vertical line)
        Dim intercept As Boolean = False
        Dim xInt As Double, yInt As Double
        Dim xBest As Double, yBest As Double
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
        Dim Z3, Z4 As Double
        Dim i As Integer, SearchPts As Integer

        Dim diff As Double
        ' Starting from Double.MaxValue lets the first candidate win. The strict "<" keeps the
        ' earlier segment when two candidates are equally near.
        Dim D_diff As Double = Double.MaxValue

        SearchPts = Xground.GetUpperBound(0)

        ' A horizontal line is solved directly per segment, without LinesIntersect.
        If m = 0 Then 'Y0 = yi
            For i = 0 To SearchPts - 1
                'index represents SP-1
                Z3 = Math.Max(Zground(i), Zground(i + 1))
                Z4 = Math.Min(Zground(i), Zground(i + 1))
                ' The range test is inclusive, so a vertex exactly at Y0 qualifies for both
                ' adjoining segments, and both give the same x.
                If Z4 <= Y0 And Y0 <= Z3 Then
                    If Xground(i) = Xground(i + 1) Then
                        x1 = Xground(i)
                        y1 = Y0
                    ElseIf Z3 <> Z4 Then
                        ' Z3 is reused as dx/dz. For example, segment (0,10)-(10,0) with Y0 = 5
                        ' gives Z3 = -1 and x1 = 0 + (-1)(5 - 10) = 5; with X0 = 8 looking left,
                        ' the diff is 3.
                        Z3 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))
                        x1 = Xground(i) + Z3 * (Y0 - Zground(i))
                        y1 = Y0
                    Else
                        ' A level segment lying exactly at Y0 is reported at its left vertex.
                        x1 = Xground(i)
                        y1 = Y0
                    End If
                    ' In the horizontal branch y1 equals Y0, so only the side test that follows
                    ' filters candidates.
                    If y1 >= Y0 Then
                        If (LookFromleft And x1 <= X0) Or (Not LookFromleft And x1 >= X0) Then
                            diff = Math.Abs(x1 - X0)
                            If diff < D_diff Then
                                D_diff = diff
                                xBest = x1
                                yBest = y1
                                intercept = True
                            End If

                        End If
                    End If
                End If
            Next
        Else
            'HANDLE FIRST POINT (Usually ABOVE GROUND)
            x1 = Xground(0)
            ' x1/y1 carry the previous vertex, so each pass tests the segment from vertex i-1 to
            ' vertex i.
            y1 = Zground(0)
            For i = 1 To SearchPts
                x2 = Xground(i)
                y2 = Zground(i)
                If LinesIntersect(X0, Y0, m, x1, y1, x2, y2, xInt, yInt) Then
                    ' Only crossings at or above the line's start elevation Y0 count.
                    If yInt >= Y0 Then
                        If (LookFromleft And xInt <= X0) Or (Not LookFromleft And xInt >= X0) Then
                            diff = Math.Abs(xInt - X0)
                            If diff < D_diff Then
                                D_diff = diff
                                xBest = xInt
                                yBest = yInt
                                intercept = True
                            End If

                        End If
                    End If
                End If
                x1 = x2
                y1 = y2
            Next

            If LookFromleft Then
                'Handle first edge case (X=-inf)
                Z3 = Y0 + m * (Xground(0) - X0)
                If Z3 >= Y0 And Zground(0) >= Z3 Then
                    If Xground(0) <= X0 Then
                        x2 = Xground(0)
                        y2 = Zground(0)
                        diff = Math.Abs(x2 - X0)
                        If diff < D_diff Then
                            D_diff = diff
                            xBest = x2
                            yBest = y2
                            intercept = True
                        End If

                    End If
                End If
            End If

            If Not LookFromleft Then
                'Handle last edge case (X=+inf)
                Z3 = Y0 + m * (Xground(SearchPts) - X0)
                If Z3 >= Y0 And Zground(SearchPts) >= Z3 Then
                    If Xground(SearchPts) >= X0 Then
                        x2 = Xground(SearchPts)
                        y2 = Zground(SearchPts)
                        diff = Math.Abs(x2 - X0)
                        If diff < D_diff Then
                            D_diff = diff
                            xBest = x2
                            yBest = y2
                            intercept = True
                        End If

                    End If
                End If
            End If


        End If

        ' On no intercept, xi and yi keep whatever the caller passed.
        If intercept = True Then
            xi = xBest
            yi = yBest
        End If
        Return intercept
    End Function
    ''' <summary>
    ''' Returns the first crossing found in surface order, not the nearest one. SurfaceL is searched
    ''' when LookLeft is True or SurfaceR is Nothing, so a right search on a stage without SurfaceR
    ''' falls back to SurfaceL.
    ''' </summary>
    Public Function Find_Line_StageIntersection(LookLeft As Boolean, ByRef X0 As Double, ByRef Y0 As Double, ByRef m As Double, ByRef ST As Stage, ByRef xi As Double, ByRef yi As Double) As Boolean
        Dim i, SP As Integer
        Dim inter As Boolean
        Dim x1, y1, x2, y2 As Double
        Dim intX, intY As Double
        'assume m is NOT infinity (vertical line)
        If LookLeft = True Or ST.SurfaceR Is Nothing Then
            SP = ST.SurfaceL.GetUpperBound(0)
            ' y1 is the line's elevation at the surface's first X, and it is compared with that
            ' point's elevation.
            y1 = Y0 + m * (ST.SurfaceL(0).X - X0)
            ' The surface starts above the ray. The ray can only reach that start from the left if
            ' it falls to the right (m < 0).
            If ST.SurfaceL(0).Y > y1 Then
                'Start POint is ABOVE the line of interest
                If m >= 0 Then
                    'Line Goes UP TO the right, cast a ray to left and see what happens...
                    inter = False
                Else
                    inter = True
                    'x = x1 + (y - y1) / m
                    intY = ST.SurfaceL(0).Y
                    ' This solves the line for the surface-start elevation, which places the point
                    ' left of the surface. For example, start (0,10), X0 = 5, Y0 = 0 and m = -1
                    ' give y1 = 5, so intX = (10 - 0)/(-1) + 5 = -5.
                    intX = (intY - Y0) / m + X0
                End If
            Else
                x1 = ST.SurfaceL(0).X
                y1 = ST.SurfaceL(0).Y
                ' Segments are walked left to right, and the first True from LinesIntersect ends
                ' the search with its xInt/yInt.
                For i = 1 To SP
                    x2 = ST.SurfaceL(i).X
                    y2 = ST.SurfaceL(i).Y
                    inter = LinesIntersect(X0, Y0, m, x1, y1, x2, y2, intX, intY)
                    If inter = True Then Exit For
                    x1 = x2
                    y1 = y2

                Next
            End If
        End If


        ' This condition is the exact complement of the first block's, so only one of the two
        ' searches runs.
        If LookLeft = False AndAlso ST.SurfaceR IsNot Nothing Then
            SP = ST.SurfaceR.GetUpperBound(0)
            y1 = Y0 + m * (ST.SurfaceR(SP).X - X0)
            ' The right surface ends above the ray. Only a ray rising to the right (m > 0) is
            ' taken to meet that end elevation.
            If ST.SurfaceR(SP).Y > y1 Then
                'Start POint is ABOVE the line of interest
                If m <= 0 Then
                    'Line Goes DOWN TO the right, cast a ray to the right and see what happens...
                    inter = False
                Else
                    inter = True
                    'x = x1 + (y - y1) / m
                    intY = ST.SurfaceR(SP).Y
                    ' For example, SurfaceR ending at (10,4) with X0 = 0, Y0 = 0 and m = 0.2 gives
                    ' y1 = 2, which is below 4. The result is intX = (4 - 0)/0.2 = 20, a point
                    ' right of the surface end.
                    intX = (intY - Y0) / m + X0
                End If
            Else
                ' Even for a right-side search, the SurfaceR walk starts at its first point and
                ' runs forward.
                x1 = ST.SurfaceR(0).X
                y1 = ST.SurfaceR(0).Y
                For i = 1 To SP
                    x2 = ST.SurfaceR(i).X
                    y2 = ST.SurfaceR(i).Y
                    inter = LinesIntersect(X0, Y0, m, x1, y1, x2, y2, intX, intY)
                    If inter = True Then Exit For
                    x1 = x2
                    y1 = y2
                Next
            End If
        End If

        ' When the surface has one point and its start is not above the line, no branch sets
        ' inter, so it stays False.
        If inter = True Then
            xi = intX
            yi = intY
        End If
        Return inter
    End Function
    ''' <summary>
    ''' Returns the first crossing met, not the nearest. LookFromleft matters only when m = 0;
    ''' sloped lines always walk the ground left to right, with level extensions checked before the
    ''' first vertex and after the last.
    ''' </summary>
    Public Function Find_Line_SurfaceIntersection(ByRef X0 As Double, ByRef Y0 As Double, ByRef m As Double, ByRef xi As Double, ByRef yi As Double, ByRef Xground() As Double, ByRef Zground() As Double, LookFromleft As Boolean) As Boolean


        Dim i, SP As Integer
        Dim inter As Boolean
        Dim x1, y1, x2, y2 As Double
        Dim xInt, yInt As Double

        'assume m is NOT infinity (vertical line)
        SP = Xground.GetUpperBound(0)
        Dim Z2, Z3 As Double
        If m = 0 Then 'Y0 = yi
            If LookFromleft Then

                ' The horizontal search scans segments in array order and stops at the first that
                ' qualifies.
                For i = 0 To SP - 1
                    ' A segment starting at or right of X0 qualifies on elevation alone, whatever
                    ' its distance from X0.
                    If Xground(i) >= X0 Then

                        Z2 = Math.Max(Zground(i), Zground(i + 1))
                        Z3 = Math.Min(Zground(i), Zground(i + 1))
                        If Z3 <= Y0 And Y0 <= Z2 Then
                            y2 = Y0

                            If Xground(i) = Xground(i + 1) Then
                                x2 = Xground(i)
                            ElseIf Z2 <> Z3 Then
                                Z2 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))

                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))

                            Else
                                ' Here the segment is level at Y0, so Y0 - Zground(i) is 0 and x2
                                ' is simply Xground(i).
                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                            End If


                            inter = True
                            Exit For
                        End If


                    Else

                        ' A segment starting left of X0 counts only if it strictly straddles X0
                        ' and is not level. Its crossing x can then lie on either side of X0.
                        If Xground(i) < X0 And X0 < Xground(i + 1) Then
                            If Zground(i + 1) = Zground(i) Then
                                ' Parallel
                            ElseIf Y0 <= Math.Max(Zground(i + 1), Zground(i)) And Y0 >= Math.Min(Zground(i + 1), Zground(i)) Then
                                Z2 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))
                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                                y2 = Y0

                                inter = True
                                Exit For
                            End If

                        End If
                    End If


                Next
            Else
                ' Looking right scans from the last segment back toward the start, taking segments
                ' whose left vertex is at or left of X0.
                For i = SP - 1 To 0 Step -1
                    If Xground(i) <= X0 Then
                        Z2 = Math.Max(Zground(i), Zground(i + 1))
                        Z3 = Math.Min(Zground(i), Zground(i + 1))
                        If (Z3 <= Y0 And Y0 <= Z2) Then
                            ' Level segments at Y0 are skipped in this direction, so the scan
                            ' keeps moving left past them.
                            If (Z2 = Z3 And m = 0) Then
                                'Do Nothing
                            Else
                                y2 = Y0
                                If Xground(i) = Xground(i + 1) Then
                                    x2 = Xground(i)
                                ElseIf Z2 <> Z3 Then
                                    Z2 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))
                                    x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                                Else
                                    x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                                End If

                                inter = True
                                Exit For
                            End If

                        End If
                    End If

                Next
            End If
        Else

            y1 = Y0 + m * (Xground(0) - X0)

            ' If the ground starts above the line and m > 0, inter is set False but the segment
            ' walk still runs. Otherwise m < 0, and the crossing is placed where the line reaches
            ' the first ground elevation. For example, first point (0,10), X0 = 10, Y0 = 0 and m =
            ' -0.5 give y1 = 5, so x2 = (10 - 0)/(-0.5) + 10 = -10.
            If Zground(0) > y1 Then
                'Start POint is ABOVE the line of interest
                If m > 0 Then
                    'Line Goes UP TO the right, cast a ray to left and see what happens...
                    inter = False
                Else
                    y2 = Zground(0)
                    x2 = (y2 - Y0) / m + X0
                    xi = x2
                    yi = y2
                    Return True
                End If
            End If
            x1 = Xground(0)
            y1 = Zground(0)
            ' The first segment for which LinesIntersect returns True is reported immediately, so
            ' later segments are never examined.
            For i = 1 To SP
                x2 = Xground(i)
                y2 = Zground(i)
                inter = LinesIntersect(X0, Y0, m, x1, y1, x2, y2, xInt, yInt)
                If inter = True Then
                    xi = xInt
                    yi = yInt
                    Return True
                End If
                x1 = x2
                y1 = y2
            Next
            y1 = Y0 + m * (Xground(SP) - X0)
            ' After no segment hit, a ground end above the line with m > 0 yields the point right
            ' of the end where the line reaches the end elevation; m < 0 yields no result.
            If Zground(SP) > y1 Then
                'End POint is ABOVE the line of interest
                If m < 0 Then
                    'Line Goes DOWN TO the right, cast a ray to the right and see what happens...
                    inter = False
                Else
                    inter = True
                    'x = x1 + (y - y1) / m
                    y2 = Zground(SP)
                    x2 = (y2 - Y0) / m + X0
                End If
            End If
        End If

        ' This is reached from the horizontal branch, the end-elevation case, or a miss, and x2/y2
        ' hold the answer only when inter is True.
        If inter = True Then
            xi = x2
            yi = y2
        End If
        Return inter
    End Function
    ''' <summary>
    ''' Has the same horizontal logic as the overload above, plus it reports the hit segment's
    ''' vertex indexes in iP1/iP2. Unlike that overload, the right-looking horizontal scan accepts
    ''' level segments at Y0, and sloped lines honour LookFromleft. On a miss, iP1/iP2 keep the
    ''' caller's values.
    ''' </summary>
    Public Function Find_Line_SurfaceIntersection(ByRef X0 As Double, ByRef Y0 As Double, ByRef m As Double, ByRef xi As Double, ByRef yi As Double, ByRef Xground() As Double, ByRef Zground() As Double, LookFromleft As Boolean, ByRef iP1 As Integer, ByRef iP2 As Integer) As Boolean


        Dim i, SP As Integer
        Dim inter As Boolean
        Dim x1, y1, x2, y2 As Double
        Dim xInt, yInt As Double

        'assume m is NOT infinity (vertical line)
        SP = Xground.GetUpperBound(0)
        Dim Z2, Z3 As Double
        If m = 0 Then 'Y0 = yi
            If LookFromleft Then

                For i = 0 To SP - 1
                    If Xground(i) >= X0 Then

                        Z2 = Math.Max(Zground(i), Zground(i + 1))
                        Z3 = Math.Min(Zground(i), Zground(i + 1))
                        If Z3 <= Y0 And Y0 <= Z2 Then
                            y2 = Y0

                            If Xground(i) = Xground(i + 1) Then
                                x2 = Xground(i)
                            ElseIf Z2 <> Z3 Then
                                Z2 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))

                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))

                            Else
                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                            End If


                            inter = True
                            ' Left-looking hits report the segment as (lower index, higher index).
                            iP1 = i
                            iP2 = i + 1
                            Exit For
                        End If


                    Else

                        If Xground(i) < X0 And X0 < Xground(i + 1) Then
                            If Zground(i + 1) = Zground(i) Then
                                ' Parallel
                            ElseIf Y0 <= Math.Max(Zground(i + 1), Zground(i)) And Y0 >= Math.Min(Zground(i + 1), Zground(i)) Then
                                Z2 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))
                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                                y2 = Y0

                                inter = True
                                iP1 = i
                                iP2 = i + 1
                                Exit For
                            End If

                        End If
                    End If


                Next
            Else
                For i = SP - 1 To 0 Step -1
                    If Xground(i) <= X0 Then
                        Z2 = Math.Max(Zground(i), Zground(i + 1))
                        Z3 = Math.Min(Zground(i), Zground(i + 1))
                        ' This direction has no level-segment skip, so a level segment at Y0 is
                        ' reported at its left vertex Xground(i).
                        If Z3 <= Y0 And Y0 <= Z2 Then
                            y2 = Y0

                            If Xground(i) = Xground(i + 1) Then
                                x2 = Xground(i)
                            ElseIf Z2 <> Z3 Then
                                Z2 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))

                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))

                            Else
                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                            End If
                            ' In the right-to-left scan, iP1 is the right-hand vertex and iP2 the
                            ' left one, the reverse of the left scan.
                            iP1 = i + 1
                            iP2 = i
                            inter = True
                            Exit For

                        End If
                    End If

                Next
            End If
        Else

            If LookFromleft Then
                y1 = Y0 + m * (Xground(0) - X0)

                If Zground(0) > y1 Then
                    'Start POint is ABOVE the line of interest
                    If m > 0 Then
                        'Line Goes UP TO the right, cast a ray to left and see what happens...
                        inter = False
                    Else
                        y2 = Zground(0)
                        x2 = (y2 - Y0) / m + X0
                        ' A hit on the level extension before the ground start is reported against
                        ' the first segment, indexes 0 and 1.
                        iP1 = 0
                        iP2 = 1
                        xi = x2
                        yi = y2
                        Return True
                    End If
                End If

                x1 = Xground(0)
                y1 = Zground(0)
                For i = 1 To SP
                    x2 = Xground(i)
                    y2 = Zground(i)
                    inter = LinesIntersect(X0, Y0, m, x1, y1, x2, y2, xInt, yInt)
                    If inter = True Then
                        ' The hit lies on the segment from vertex i-1 to vertex i.
                        iP1 = i - 1
                        iP2 = i
                        xi = xInt
                        yi = yInt
                        Return True
                    End If
                    x1 = x2
                    y1 = y2
                Next
                ' The end-elevation case below returns True without setting iP1/iP2, so they keep
                ' the values passed in.
                y1 = Y0 + m * (Xground(SP) - X0)
                If Zground(SP) > y1 Then
                    'End POint is ABOVE the line of interest
                    If m < 0 Then
                        'Line Goes DOWN TO the right, cast a ray to the right and see what happens...
                        inter = False
                    Else
                        inter = True
                        'x = x1 + (y - y1) / m
                        y2 = Zground(SP)
                        x2 = (y2 - Y0) / m + X0
                    End If
                End If

            Else
                ' Look from the right...
                Dim iLast = Xground.GetUpperBound(0)
                y1 = Y0 + m * (Xground(iLast) - X0)

                ' The test is mirrored here: it asks whether the line is above the last ground
                ' vertex. With m > 0 no search is made at all. With m < 0 the point lies right of
                ' the end; for example, end (10,0), X0 = 0, Y0 = 10 and m = -0.5 give y1 = 5 and
                ' x2 = (0 - 10)/(-0.5) = 20, with iP1 = iLast - 1.
                If y1 > Zground(iLast) Then
                    'Line of interest is ABOVE the end point
                    If m > 0 Then
                        inter = False
                    Else
                        inter = True
                        y2 = Zground(iLast)
                        x2 = (y2 - Y0) / m + X0
                        iP1 = iLast - 1
                        iP2 = iLast
                    End If

                Else

                    x1 = Xground(iLast)
                    y1 = Zground(iLast)
                    For i = iLast - 1 To 0 Step -1
                        x2 = Xground(i)
                        y2 = Zground(i)
                        ' Segments are visited from the right end, but the lower-index vertex is
                        ' passed first, so LinesIntersect sees each segment in the same order as
                        ' in the left walk.
                        inter = LinesIntersect(X0, Y0, m, x2, y2, x1, y1, xInt, yInt)
                        If inter = True Then
                            iP1 = i
                            iP2 = i + 1
                            xi = xInt
                            yi = yInt
                            Return True
                        End If
                        x1 = x2
                        y1 = y2
                    Next
                End If

            End If
        End If

        If inter = True Then
            xi = x2
            yi = y2
        End If
        Return inter
    End Function

    ''' <summary>
    ''' Matches the indexed overload for m = 0. For sloped lines, the level extension before the
    ''' first vertex and the one after the last are checked whichever way the search looks, so a
    ''' right-looking call can still return the point left of the ground start. iP1/iP2 are left
    ''' unchanged on a miss and in the end-elevation case.
    ''' </summary>
    Public Function Find_Line_SurfaceIntersectionFromPoint(ByRef X0 As Double, ByRef Y0 As Double, ByRef m As Double, ByRef xi As Double, ByRef yi As Double, ByRef Xground() As Double, ByRef Zground() As Double, LookFromleft As Boolean, ByRef iP1 As Integer, ByRef iP2 As Integer) As Boolean


        Dim i, SP As Integer
        Dim inter As Boolean
        Dim x1, y1, x2, y2 As Double
        Dim xInt, yInt As Double

        'assume m is NOT infinity (vertical line)
        SP = Xground.GetUpperBound(0)
        Dim Z2, Z3 As Double
        If m = 0 Then 'Y0 = yi
            If LookFromleft Then

                For i = 0 To SP - 1
                    If Xground(i) >= X0 Then

                        Z2 = Math.Max(Zground(i), Zground(i + 1))
                        Z3 = Math.Min(Zground(i), Zground(i + 1))
                        If Z3 <= Y0 And Y0 <= Z2 Then
                            y2 = Y0

                            If Xground(i) = Xground(i + 1) Then
                                x2 = Xground(i)
                            ElseIf Z2 <> Z3 Then
                                Z2 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))

                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))

                            Else
                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                            End If


                            inter = True
                            iP1 = i
                            iP2 = i + 1
                            Exit For
                        End If


                    Else

                        If Xground(i) < X0 And X0 < Xground(i + 1) Then
                            If Zground(i + 1) = Zground(i) Then
                                ' Parallel
                            ElseIf Y0 <= Math.Max(Zground(i + 1), Zground(i)) And Y0 >= Math.Min(Zground(i + 1), Zground(i)) Then
                                Z2 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))
                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                                y2 = Y0

                                inter = True
                                iP1 = i
                                iP2 = i + 1
                                Exit For
                            End If

                        End If
                    End If


                Next
            Else
                For i = SP - 1 To 0 Step -1
                    If Xground(i) <= X0 Then
                        Z2 = Math.Max(Zground(i), Zground(i + 1))
                        Z3 = Math.Min(Zground(i), Zground(i + 1))
                        If Z3 <= Y0 And Y0 <= Z2 Then
                            y2 = Y0

                            If Xground(i) = Xground(i + 1) Then
                                x2 = Xground(i)
                            ElseIf Z2 <> Z3 Then
                                Z2 = (Xground(i + 1) - Xground(i)) / (Zground(i + 1) - Zground(i))

                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))

                            Else
                                x2 = Xground(i) + Z2 * (Y0 - Zground(i))
                            End If
                            iP1 = i + 1
                            iP2 = i
                            inter = True
                            Exit For

                        End If
                    End If

                Next
            End If
        Else

            y1 = Y0 + m * (Xground(0) - X0)

            ' This start-vertex check runs before the direction is considered. As in the other
            ' overloads, m > 0 only clears inter and the walk still follows.
            If Zground(0) > y1 Then
                'Start POint is ABOVE the line of interest
                If m > 0 Then
                    'Line Goes UP TO the right, cast a ray to left and see what happens...
                    inter = False
                Else
                    y2 = Zground(0)
                    x2 = (y2 - Y0) / m + X0
                    iP1 = 0
                    iP2 = 1
                    xi = x2
                    yi = y2
                    Return True
                End If
            End If
            If LookFromleft Then
                x1 = Xground(0)
                y1 = Zground(0)
                For i = 1 To SP
                    x2 = Xground(i)
                    y2 = Zground(i)
                    inter = LinesIntersect(X0, Y0, m, x1, y1, x2, y2, xInt, yInt)
                    If inter = True Then
                        iP1 = i - 1
                        iP2 = i
                        xi = xInt
                        yi = yInt
                        Return True
                    End If
                    x1 = x2
                    y1 = y2
                Next
            Else
                ' The backward walk passes the right vertex first to LinesIntersect, whereas the
                ' indexed overload passes the left vertex first.
                x1 = Xground(SP)
                y1 = Zground(SP)
                For i = SP - 1 To 0 Step -1
                    x2 = Xground(i)
                    y2 = Zground(i)
                    inter = LinesIntersect(X0, Y0, m, x1, y1, x2, y2, xInt, yInt)
                    If inter = True Then
                        iP1 = i
                        iP2 = i + 1
                        xi = xInt
                        yi = yInt
                        Return True
                    End If
                    x1 = x2
                    y1 = y2
                Next
            End If
            y1 = Y0 + m * (Xground(SP) - X0)
            ' The end extension is tried after either walk misses, and on success it sets only
            ' xi/yi, not iP1/iP2.
            If Zground(SP) > y1 Then
                'End POint is ABOVE the line of interest
                If m < 0 Then
                    'Line Goes DOWN TO the right, cast a ray to the right and see what happens...
                    inter = False
                Else
                    inter = True
                    'x = x1 + (y - y1) / m
                    y2 = Zground(SP)
                    x2 = (y2 - Y0) / m + X0
                End If
            End If

        End If

        If inter = True Then
            xi = x2
            yi = y2
        End If
        Return inter
    End Function

    '-----------------V1.6
    Public Sub GenerateDetectionPathsSurfaceLine(ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef DP As DetectionPath, ByRef g As System.Drawing.Graphics, ByRef PT() As Dpoint)
        ' Builds a closed GraphicsPath in screen pixels around the polyline PT. The outline goes
        ' forward along a copy shifted one pixel down and returns along a copy shifted one pixel
        ' up, making a band about two pixels tall. DP.GRP is reused between calls, and DP.Handle
        ' is moved to the band's first corner.
        Dim ptend, i As Integer
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        ptend = PT.GetUpperBound(0)
        ' Each point appears twice, so the array has 2*(ptend+1) slots; for example, ptend = 2
        ' gives indexes 0 to 5, with 0 to 2 forward and 3 to 5 reversed.
        Dim Spts(ptend * 2 + 1) As System.Drawing.Point
        For i = 0 To ptend
            Spts(i).X = CInt(Xo + (PT(i).X - MyG.Xmin) * ScaleX)
            ' World Y is measured down from MyG.Ymax because screen Y grows downward, and +1
            ' places this edge one pixel below the line.
            Spts(i).Y = CInt(Yo + (MyG.Ymax - PT(i).Y) * ScaleY + 1)
        Next
        Dim k As Integer = ptend
        ' The reverse pass continues the index from ptend + 1 and uses -1, so the figure closes
        ' back to Spts(0) along the upper edge.
        For i = ptend To 0 Step -1
            k += 1
            Spts(k).X = CInt(Xo + (PT(i).X - MyG.Xmin) * ScaleX)
            Spts(k).Y = CInt(Yo + (MyG.Ymax - PT(i).Y) * ScaleY - 1)
        Next
        DP.Handle.X = Spts(0).X
        DP.Handle.Y = Spts(0).Y
        ' The path object is created once and reused, and Reset makes each call replace the
        ' previous outline rather than add to it.
        If DP.GRP Is Nothing Then DP.GRP = New System.Drawing.Drawing2D.GraphicsPath
        DP.GRP.Reset()

        DP.GRP.AddLines(Spts)
        DP.GRP.CloseFigure()
    End Sub

    ''' <summary>
    ''' Starts from the stage's own flag. Only when the stage uses a soil code or multiple codes and
    ''' the case sets DoNotUseNetWaterMethod is the result forced to False; it is never switched
    ''' from False to True.
    ''' </summary>
    Public Function UseNetWaterMethod(ByRef ST As Stage, ByRef tempCase As SoilCodeCase) As Boolean

        UseNetWaterMethod = ST.UseNetWaterForceMethod
        If (ST.SoilCode_Use = True Or ST.UseMultipleCodes) AndAlso tempCase.DoNotUseNetWaterMethod Then UseNetWaterMethod = False

    End Function

    ''' <summary>
    ''' Turns off the right wall and springs, selects the conventional option, applies the stage
    ''' overload to every staged stage, and then empties WallElements.
    ''' </summary>
    Public Sub SetUpBasicSPW(ByRef DS As DesignSection)
        Dim i, ii As Integer
        DS.UseRightWall = False
        DS.UseSprings = False
        DS.UseConventional = True
        ' Both loops run up to and including GetNumberOfWalls and GetNumberOfStages, so those
        ' values serve as last indexes into Staging and S.
        For i = 0 To DS.GetNumberOfWalls
            For ii = 0 To DS.GetNumberOfStages
                SetUpBasicSPW(DS.Staging(i).S(ii))
            Next
        Next

        If DS.WallElements.Count <> 0 Then DS.WallElements.Clear()
    End Sub

    ''' <summary>
    ''' Overwrites the listed analysis options on one stage, leaving all other stage settings
    ''' untouched.
    ''' </summary>
    Public Sub SetUpBasicSPW(ByRef S As Stage)
        S.FreeEarth = True
        S.FixedEarth = False
        S.WallBeamAnalysisType = 2 '2=Slope Defelction Method
        S.AnalyzeSlopeStability = False
        S.Clough_Calculate = False
        S.SETTL_Calc = False
        S.Calculate_BasalFS = False
        S.EQ_Method = 5
        S.EQ_WallIsRigid = False
        ' Only a Drive_PressureMethod of 7 is changed, to 6; every other value is kept.
        If S.Drive_PressureMethod = 7 Then S.Drive_PressureMethod = 6

        S.WedgeSettings.WedgeAnalysisType = 0
        S.Calculate_AxialGEO = False
        S.UseWallAxial = False

    End Sub

    ''' <summary>
    ''' WallType values above 1 become 1. In the single-line If, both statements after the colon
    ''' depend on WallType = 0, so types other than 0 keep their reinforcement and plain-concrete
    ''' flags.
    ''' </summary>
    Public Sub SetUpSPWwallsProp(ByRef W As Wall)

        If W.WallType > 1 Then W.WallType = 1
        If W.WallType = 0 Then W.UseReinforcement = False : W.UsePlainConcrete = False

    End Sub

    Public Function SPWcanPerform(ByRef DS As DesignSection) As Boolean
        ' The loop stops at the first support whose Type is neither BRACED_CUT_BOX nor RAKERS.
        For i = 0 To DS.Supports.Count - 1
            If DS.Supports(i).Type <> SupportProperties_TYPE.BRACED_CUT_BOX And
                Not (DS.Supports(i).Type = SupportProperties_TYPE.RAKERS) Then
                Exit For
            End If
        Next

    End Function


#End Region

End Module
