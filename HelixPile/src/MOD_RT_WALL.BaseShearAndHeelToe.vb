' Computes force and moment terms for a retaining wall check: sliding resistance along the base,
' seismic inertia force and its moment, the weight and centroid of soil resting on the footing,
' seismic pressure summed down the wall, and the bending moment and shear at the heel and toe
' design sections. Every calculation reads per-line arrays on the RT_Wall lines (RL), indexed by
' point and by stage MyN, so those arrays must already be filled for stage MyN. The heel and toe
' routines build a free body of the projecting slab. Downward soil, surcharge, uplift term and
' line loads, plus self weight and supports, are reduced by the base reaction, with moments about
' xA2 and shear summed only beyond a section that may shift by half the effective depth. Results
' come back through ByRef arguments, and most routines swallow exceptions, leaving partial or zero
' outputs.
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Returns base sliding resistance summed over every segment whose start point is flagged
    ''' IsAtBot. Each segment adds adhesion (length × average cohesion × adhesion fraction) plus
    ''' friction (length × average normal stress × tan of the scaled interface angle). With
    ''' R.useUserPTS the base may slope, so true length and normal stress st are used and the total
    ''' is projected to horizontal. Otherwise horizontal width and vertical stress sy are used. The
    ''' result is assigned only after the loops, so an exception returns 0.
    ''' </summary>
    Public Function Calc_RT_Wall_BaseShear(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, _
                                           FromNormalStress As Boolean, ByRef MyW As WallInstance) As Double


        Dim f As Double
        Dim fric As Double
        Dim q As Double
        Dim Avg As Double
        Dim AdhCorr As Double
        Dim i As Integer
        Dim j As Integer
        Dim SumQ As Double
        Dim Thing As Double
        Dim dx As Double

        ' Percent inputs become fractions, e.g. adhesionPer 50 gives adh 0.5.
        Dim adh As Double = MyW.adhesionPer / 100
        Dim BaseDeltaPercentCorr = MyW.BaseDeltaPercent / 100

        If R.GeneralType = enumWallType.Pier Then
            ST.MyXML.Add_FractionSimple("Pier wall defined adjustment factor m", "", "pier width", "", "pier spacing", "", Math.Round(R.WidthH / R.SpaceH, 3), "")
            ' For pier walls only the width/spacing share of the base bears on soil, so both
            ' fractions shrink by that ratio. Width 2 and spacing 8 give m = 0.25, so 50% adhesion
            ' becomes 12.5%.
            adh = adh * (R.WidthH / R.SpaceH)
            BaseDeltaPercentCorr = BaseDeltaPercentCorr * (R.WidthH / R.SpaceH)
            ST.MyXML.Add_TwoParameterMultiply("Base adhesion percent c", "per", "m", "", MyW.adhesionPer & "%", "", Math.Round(adh * 100, 2), "% (cohesion considered only where soil is in contact with wall)")
            ST.MyXML.Add_TwoParameterMultiply("Interface friction percent " & GREEK_DELTA, "per", "m", "", MyW.BaseDeltaPercent, "", Math.Round(BaseDeltaPercentCorr * 100, 3), "% (friction considered only where soil is in contact with wall)")
        Else

            ST.MyXML.Add_SimpleEqual("Base adhesion percent c", "per", MyW.adhesionPer, "% (cohesion considered only where soil is in contact with wall)")
            ST.MyXML.Add_SimpleEqual("Interface friction percent " & GREEK_DELTA, "per", MyW.BaseDeltaPercent, "% (friction considered only where soil is in contact with wall)")
        End If


        ' Sloped-base path; it ends with Exit Function, so the level-base loop below runs only
        ' when useUserPTS is False.
        If R.useUserPTS Then
            Try
                For i = 0 To R.RL.GetUpperBound(0)
                    If R.RL(i).xp Is Nothing = False And R.RL(i).IsAtBot Is Nothing = False Then

                        j = R.RL(i).xp.GetUpperBound(0)

                        ' The angle comes once per line from its two end points, so a line with
                        ' bends is treated as one straight slope.
                        q = FindAnglefromX(R.RL(i).xp(j), R.RL(i).yp(j), R.RL(i).xp(0), R.RL(i).yp(0))
                        ' q is the angle of the chord from the last point back to the
                        ' first; |cos q| projects the sloped resistance onto the horizontal and
                        ' equals 1 for a level line.
                        SumQ = Math.Abs(Math.Cos(q))


                        ' Segment j spans points j and j+1, so the loop stops one short of the
                        ' last point.
                        For j = 0 To R.RL(i).xp.GetUpperBound(0) - 1
                            If R.RL(i).IsAtBot(j) = True Then

                                'get c and phi from weighted average
                                Avg = 0.5 * (R.RL(i).ci(j) + R.RL(i).cj(j + 1))
                                fric = 0.5 * (R.RL(i).fri(j) + R.RL(i).frj(j + 1))

                                ' The percentage scales the angle itself before Math.Tan, which
                                ' works in radians, so fri and frj are read as radians.
                                fric = fric * BaseDeltaPercentCorr

                                ' True segment length, since st acts normal to the sloped segment.
                                dx = Math.Abs(Math.Sqrt((R.RL(i).xp(j) - R.RL(i).xp(j + 1)) ^ 2 + (R.RL(i).yp(j) - R.RL(i).yp(j + 1)) ^ 2))

                                'adh
                                AdhCorr = 0
                                ' With FromNormalStress, adhesion counts only when both end
                                ' stresses are positive, meaning the whole segment stays in
                                ' contact; otherwise adhesion is always added.
                                If FromNormalStress = True Then
                                    If R.RL(i).st(j, MyN) > 0 And R.RL(i).st(j + 1, MyN) > 0 Then
                                        AdhCorr = dx * Avg * adh
                                    End If
                                Else
                                    AdhCorr = dx * Avg * adh
                                End If

                                ' Example: dx 2, cohesion 100, adh 0.5 and average stress 1000
                                ' with tan 0.5 give adhesion 100 plus friction 1000, so 1100. A
                                ' negative average stress gives negative f and adds no friction.
                                f = 0.5 * (R.RL(i).st(j, MyN) + R.RL(i).st(j + 1, MyN)) * Math.Tan(fric)

                                If f > 0 Then
                                    AdhCorr = AdhCorr + dx * f
                                End If

                                ' The combined resistance is projected onto the horizontal by
                                ' SumQ.
                                Thing = Thing + AdhCorr * SumQ

                                ' On a sloped line the normal stress also has a horizontal part,
                                ' average stress × sin q × length. It is signed by ST.DR_Side and
                                ' added unprojected.
                                If SumQ <> 1 Then
                                    f = 0.5 * (R.RL(i).st(j, MyN) + R.RL(i).st(j + 1, MyN)) * Math.Sin(q)
                                    AdhCorr = dx * f * ST.DR_Side
                                    Thing = Thing + AdhCorr
                                End If

                            End If

                        Next
                    End If
                Next

                Calc_RT_Wall_BaseShear = Thing
            Catch ex As Exception

            End Try

            Exit Function

        End If
        ' Level-base path: same adhesion and friction rules, but on horizontal width and vertical
        ' stress sy, with no projection.
        Try
            For i = 0 To R.RL.GetUpperBound(0)
                If R.RL(i).xp Is Nothing = False And R.RL(i).IsAtBot Is Nothing = False Then

                    For j = 0 To R.RL(i).xp.GetUpperBound(0) - 1
                        If R.RL(i).IsAtBot(j) = True Then

                            'get c and phi from weighted average
                            Avg = 0.5 * (R.RL(i).ci(j) + R.RL(i).cj(j + 1))
                            fric = 0.5 * (R.RL(i).fri(j) + R.RL(i).frj(j + 1))

                            fric = fric * BaseDeltaPercentCorr

                            ' Only horizontal extent counts here, unlike the sloped path, which
                            ' uses true length.
                            dx = Math.Abs(R.RL(i).xp(j) - R.RL(i).xp(j + 1))

                            AdhCorr = 0
                            'adh
                            If FromNormalStress = True Then
                                ' Same contact rule as the sloped path, tested on sy at both
                                ' segment ends.
                                If R.RL(i).sy(j, MyN) > 0 And R.RL(i).sy(j + 1, MyN) > 0 Then
                                    AdhCorr = dx * Avg * adh
                                End If
                            Else
                                AdhCorr = dx * Avg * adh
                            End If
                            f = 0.5 * (R.RL(i).sy(j, MyN) + R.RL(i).sy(j + 1, MyN)) * Math.Tan(fric)

                            If f > 0 Then AdhCorr = AdhCorr + dx * f

                            Thing = Thing + AdhCorr

                        End If

                    Next
                End If
            Next

            Calc_RT_Wall_BaseShear = Thing
        Catch ex As Exception

        End Try


    End Function
    ''' <summary>
    ''' Seismic inertia of weight W. The horizontal force is W·Ax, signed opposite to DR_SIDE, and
    ''' the vertical force is W·Az. Both are taken as moments about (XcWall, YcWall) from the
    ''' centroid (Xc, Yc). Outputs are written only when ST.EQ_Use is True; otherwise the caller's
    ''' values stay as passed.
    ''' </summary>
    Public Sub Calc_RT_Wall_EQ( _
                               ByRef ST As Stage, _
                               ByRef Xc As Double, _
                               ByRef Yc As Double, _
                               ByRef W As Double, _
                               ByRef XcWall As Double, _
                               ByRef YcWall As Double, _
                               ByRef DR_SIDE As Integer, _
                               Ax As Double, _
                               Az As Double, _
                               ByRef FX_DReq As Double, _
                               ByRef FY_EQ As Double, _
                               ByRef MDR_EQ As Double)


        Dim EQ_FX_MT As Double
        If ST.EQ_Use = True Then
            EQ_FX_MT = Ax * (0 - DR_SIDE)
            FX_DReq = W * EQ_FX_MT
            FY_EQ = W * Az

            ' Example: W 100, Ax 0.2 and DR_SIDE 1 give FX -20, and with YcWall - Yc = -3 the
            ' moment is 60. Az 0.1 gives FY 10, and with Xc - XcWall = 2 that adds 20, so MDR_EQ =
            ' 80.
            MDR_EQ = FX_DReq * (YcWall - Yc)

            MDR_EQ = MDR_EQ + FY_EQ * (Xc - XcWall)
        End If
    End Sub
    ''' <summary>
    ''' Sums the load of soil resting on the footing from lines whose first point is not flagged at
    ''' the base, returning total M and its centroid (Xm, Ym). Each segment is a trapezoid of stress
    ''' sy + up over its horizontal width. The outputs are written only when the total is positive;
    ''' an exception before that leaves them as passed.
    ''' </summary>
    Public Sub Calc_RT_Wall_RETmass(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef ST As Stage, _
                                    ByRef M As Double, _
                                    ByRef Xm As Double, _
                                    ByRef Ym As Double, ByRef Zratio As Double, ByRef P3 As Project3D_Deep)

        Dim i As Integer
        Dim j As Integer
        Dim DX As Double
        Dim MassCalc As Object

        ' Nothing for a Double is 0, so all three sums start at zero.
        Dim SumM As Double = Nothing
        Dim Sumx As Double = Nothing
        Dim sumY As Double = Nothing

        Dim AvgW As Double
        Dim Xcent As Double

        Dim Y1 As Double
        Dim Y2 As Double

        Dim x1 As Double
        Dim x2 As Double

        Dim yT1 As Double
        Dim yT2 As Double

        Try

            For i = 0 To R.RL.GetUpperBound(0)
                If R.RL(i).IsAtBot(0) = False And R.RL(i).xp Is Nothing = False Then

                    For j = 0 To R.RL(i).xp.GetUpperBound(0) - 1

                        ' End stresses include the up term as well as soil stress sy.
                        Y1 = R.RL(i).sy(j, MyN) + R.RL(i).up(j, MyN)
                        Y2 = R.RL(i).sy(j + 1, MyN) + R.RL(i).up(j + 1, MyN)

                        x1 = R.RL(i).xp(j)
                        x2 = R.RL(i).xp(j + 1)



                        ' Skips segments with no positive end stress and vertical segments of zero
                        ' width.
                        If (Y1 <= 0 And Y2 <= 0) = False And x1 <> x2 Then
                            DX = x2 - x1
                            'moment at base of soil wedge
                            AvgW = TrapezoidRight_Center(DX, Y1, Y2)
                            Xcent = x1 + AvgW

                            'moments at top of soil wedge
                            yT1 = R.RL(i).yp(j)
                            yT2 = R.RL(i).yp(j + 1)

                            ' Vertical lever. At each end the height lies Zratio of the way from
                            ' the line point up to the ground surface from Y_Surface, and the two
                            ' ends are averaged with the end stresses as weights. Example: yT 10,
                            ' surface 20 and Zratio 0.5 give 15 at that end; equal stresses give
                            ' the plain average of both ends.
                            AvgW = (Y1 * (yT1 + Zratio * (Y_Surface(MyN, x1, ST, MyW, P3, False) - yT1)) + Y2 * (yT2 + Zratio * (Y_Surface(MyN, x2, ST, MyW, P3, False) - yT2))) / (Y1 + Y2)

                            ' Load area is width × average stress, e.g. width 2 with stresses 100
                            ' and 100 gives 200.
                            MassCalc = Math.Abs(x2 - x1) * (Y2 + Y1) * 0.5
                            SumM = SumM + MassCalc
                            Sumx = Sumx + MassCalc * Xcent
                            sumY = sumY + AvgW * MassCalc
                        End If


                    Next

                End If
            Next

            ' The centroid is the area-weighted average of each segment's lever.
            If SumM > 0 Then
                M = SumM
                Xm = Sumx / M
                Ym = sumY / M
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Integrates a wall result's seismic pressure over elevations RES.EL, from index 0 down to
    ''' iEND. It returns the total force and, through MdrEQ, that force's moment about elevation Yc.
    ''' Interval i to i+1 takes EQJ at node i and EQI at node i+1 as its two end pressures.
    ''' </summary>
    Public Function Calc_RT_wall_EQFX(ByRef MyN As Integer, ByRef MyW As WallResults, _
                                      ByRef Yc As Double, ByRef MdrEQ As Double, OptUseCustomBaseEL As Boolean, ByRef ELbase As Double) As Double

        Dim i As Integer
        Dim j As Integer

        Dim Calc_sumFX As Double
        Dim SumMomentDr As Double

        Dim DX As Double
        Dim EQ1 As Double
        Dim EQ2 As Double
        Dim AvgW As Double
        Dim sumX As Double

        Dim Ymders As Double
        Dim iEND As Integer
        ' With a custom base, integration stops at the node Find_iAtEL returns for ELbase.
        ' Otherwise it runs through the last interval of EQI.
        If OptUseCustomBaseEL = True Then
            iEND = Find_iAtEL(MyW.RES.EL, ELbase)
        Else
            iEND = MyW.EQI.GetUpperBound(0) - 1
        End If


        For i = 0 To iEND 'end at lowest dr
            j = i + 1
            ' DX is positive while elevations decrease down the list.
            DX = MyW.RES.EL(i) - MyW.RES.EL(j)
            EQ1 = MyW.EQJ(i, MyN)
            EQ2 = MyW.EQI(j, MyN)
            ' Elevation of the trapezoid centroid, measured down from EL(i).
            AvgW = MyW.RES.EL(i) - TrapezoidRight_Center(DX, EQ1, EQ2)
            ' Interval force, e.g. pressures 0 and 10 over DX 2 give 10.
            sumX = 0.5 * (EQ1 + EQ2) * DX
            Calc_sumFX = Calc_sumFX + sumX
            ' The lever is centroid elevation above Yc, so centroids below Yc give negative
            ' moment.
            Ymders = sumX * (AvgW - Yc)
            SumMomentDr = SumMomentDr + Ymders
        Next

        MdrEQ = SumMomentDr

        Calc_RT_wall_EQFX = Calc_sumFX
    End Function
    ''' <summary>
    ''' Moment M and shear V in the heel slab, from a free body of the heel. Stresses on line RL(1)
    ''' push down: sy, qy and up, less seismic EQy. Base-line reactions are subtracted, and line
    ''' loads, slab self weight, FZend and supports are added. Moments are about xA2, the last point
    ''' of RL(1). Returns False with M and V at 0 if RL(1) has no points, and False with partial
    ''' sums on an exception.
    ''' </summary>
    Public Function Calc_RT_HeelMV(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef gConc As Double, ByRef M As Double, ByRef V As Double, ByRef FZend As Double, _
                                   ByRef LookV_Dhalf As Boolean, ByRef MyU As Integer _
                                   , ByRef SP As List(Of Support), ByRef Windex As Integer, ByRef MyI As ProjectInformation, Optional IgnoreBaseReaction As Boolean = False) As Boolean

        Dim AreaI As Double
        Dim vI As Double
        Dim vM As Double
        Dim AreaM As Double

        Dim SumPosArea As Double
        Dim SumPosM As Double
        Dim DX As Double

        Dim i As Integer
        Dim j As Integer
        Dim q As Integer
        Dim ArmI As Double
        Dim xA1 As Double
        Dim xA2 As Double
        Dim Wt As Double
        Dim xCentroid As Double

        Dim CheckX As Double
        Dim ConvLD As Integer = 12
        M = 0
        V = 0
        Dim Success As Boolean = False
        ' ConvLD divides the rebar cover when finding effective depth; it stays 12 unless MyU is 2
        ' or more.
        If MyU >= 2 Then ConvLD = CInt(MyI.ConvLD)

        Try


            If R.UseHeel = True Then


                ' RL(1) is taken as the line carrying the heel's top loads.
                q = 1
                If R.RL(q).xp Is Nothing = True Then
                    Return Nothing
                End If
                i = R.RL(q).xp.GetUpperBound(0)
                xA2 = R.RL(q).xp(i)

                ' For shear at d/2 the section moves back from xA2 by half of Th less the last
                ' rebar set's cover over ConvLD. Example: Th 2, cover 3 and ConvLD 12 give d 1.75,
                ' so xA1 = xA2 - 0.875.
                If LookV_Dhalf = True Then
                    CheckX = (R.Th - R.REB_C(R.RebarSets.Count - 1) / ConvLD)
                    xA1 = xA2 - CheckX / 2
                Else
                    xA1 = xA2
                End If

                ' A section at or beyond R.x(0) is moved to R.x(2).
                If xA1 <= R.x(0) Then xA1 = R.x(2)
                ' The bound i - 1 is evaluated once, while i is still the last point index, so
                ' every segment is visited even though i is reused as the counter.
                For i = 0 To i - 1
                    j = i + 1
                    DX = Math.Abs(R.RL(q).xp(j) - R.RL(q).xp(i))
                    vI = R.RL(q).sy(i, MyN) + R.RL(q).qy(i, MyN) + R.RL(q).up(i, MyN) - R.RL(q).EQy(i, MyN)
                    vM = R.RL(q).sy(j, MyN) + R.RL(q).qy(j, MyN) + R.RL(q).up(j, MyN) - R.RL(q).EQy(j, MyN)
                    AreaM = 0.5 * DX * (vI + vM)
                    CheckX = TrapezoidRight_Center(DX, vI, vM) + R.RL(q).xp(i)
                    ' Every segment adds moment about xA2, but only segments starting at or left
                    ' of xA1 add to shear.
                    SumPosM = SumPosM + AreaM * Math.Abs(xA2 - CheckX)
                    If R.RL(q).xp(i) <= xA1 Then SumPosArea = SumPosArea + AreaM
                Next

                'get factor for applied basr reactions
                Dim BaseReactionFactor As Double = 1
                ' IgnoreBaseReaction drops soil reaction sy from the base lines but keeps the up
                ' term.
                If IgnoreBaseReaction = True Then BaseReactionFactor = 0
                Dim k As Integer
                For q = 0 To R.RL.GetUpperBound(0)
                    i = R.RL(q).xp.GetUpperBound(0)
                    If R.RL(q).IsAtBot Is Nothing = False Then
                        ' Only lines that start at the base and have horizontal extent give
                        ' reaction. Segments ending at or left of xA2 add reaction moment, and
                        ' those ending at or left of xA1 add reaction shear.
                        If R.RL(q).IsAtBot(0) = True And R.RL(q).xp(0) <> R.RL(q).xp(R.RL(q).xp.GetUpperBound(0)) Then

                            For k = 0 To i - 1
                                j = k + 1
                                DX = Math.Abs(R.RL(q).xp(j) - R.RL(q).xp(k))

                                If R.RL(q).xp(j) <= xA2 Then

                                    vI = (R.RL(q).sy(k, MyN)) * BaseReactionFactor + R.RL(q).up(k, MyN)
                                    vM = (R.RL(q).sy(j, MyN)) * BaseReactionFactor + R.RL(q).up(j, MyN)

                                    Wt = 0.5 * DX * (vI + vM)
                                    CheckX = TrapezoidRight_Center(DX, vI, vM) + R.RL(q).xp(k)
                                    ArmI = ArmI + Wt * Math.Abs(xA2 - CheckX)
                                End If

                                If R.RL(q).xp(j) <= xA1 Then AreaI = AreaI + Wt
                            Next
                        End If
                    End If
                Next


                ' Base reaction acts upward, so it is subtracted from the downward totals.
                SumPosArea = SumPosArea - AreaI
                SumPosM = SumPosM - ArmI

                q = 1
                i = R.RL(q).xp.GetUpperBound(0)

                ' QLy holds concentrated loads at each point of RL(1), added directly with their
                ' arm to xA2.
                For j = 0 To i
                    vI = R.RL(q).QLy(j, MyN)
                    AreaM = vI
                    CheckX = R.RL(q).xp(j)
                    SumPosM = SumPosM + AreaM * Math.Abs(xA2 - CheckX)
                    If R.RL(q).xp(j) <= xA1 Then SumPosArea = SumPosArea + AreaM
                Next

                'take stem Conc
                AreaM = R.Th * Math.Abs(xA2 - R.x(0)) * gConc
                ' Self weight of a slab of thickness Th from R.x(0) to xA2, acting at mid-length.
                ' Example: Th 1.5, length 6 and gConc 0.15 give 1.35 and a moment of 1.35 × 3 =
                ' 4.05.
                SumPosM = SumPosM + AreaM * 0.5 * Math.Abs(xA2 - R.x(0))

                'take calc section stem conc
                AreaM = R.Th * Math.Abs(xA1 - R.x(0)) * gConc
                ' Shear uses only the slab length up to section xA1.
                SumPosArea = SumPosArea + AreaM

                'FZsurcharge
                SumPosArea = SumPosArea + FZend
                ' FZend adds fully to shear, with arm |xA2 - xA1|, which is zero when the section
                ' is not shifted.
                SumPosM = SumPosM + FZend * Math.Abs(xA2 - xA1)


                'add supports

                Try
                    ' A support counts when it is active in stage MyN, on this wall, with Z inside
                    ' the slab thickness and X between R.x(0) and xA2. Its vertical part, Fx per
                    ' spacing S times sin of Angle in degrees, enters with reversed sign. xA1
                    ' holds that force, since the section is not read after this. Errors here
                    ' leave Success unaffected.
                    For i = 0 To SP.Count - 1
                        If SP(i).IsActive(MyN) = True And SP(i).WallIndex = Windex Then
                            If SP(i).Z <= R.y(0) + R.Th And SP(i).Z >= R.y(0) Then
                                If SP(i).X >= R.x(0) And SP(i).X <= xA2 Then
                                    xA1 = -(SP(i).Fx(MyN) / SP(i).S) * Math.Sin(SP(i).Angle * Math.PI / 180)
                                    SumPosArea = SumPosArea + xA1
                                    SumPosM = SumPosM + xA1 * (xA2 - SP(i).X)
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try


            End If
            ' Also reached when UseHeel is False, returning True with M and V at 0.
            Success = True
        Catch ex As Exception
            Success = False
        End Try
        M = SumPosM
        V = SumPosArea
        Return Success
    End Function
    ''' <summary>
    ''' Same heel free body as Calc_RT_HeelMV, but with load factors from the first entry of
    ''' tempUserCode.S. Soil stress sy on RL(1) takes the backfill factor and slab self weight takes
    ''' the gravity-wall factor. Base reaction, EQy, up, line loads and supports are unfactored. It
    ''' works on a copy R of R1 whose qy comes from a fresh Calc_RT_Wall_Sur call.
    ''' </summary>
    Public Function Calc_RT_HeelMV_GeneralSoilCodeFactored(ByVal MyN As Integer, ByRef R1 As RT_Wall, ByRef gConc As Double, ByRef M As Double, ByRef V As Double, ByRef FZend As Double, _
                                   ByRef LookV_Dhalf As Boolean, ByRef MyU As Integer, ByRef SP As List(Of Support), ByRef Windex As Integer, ByRef MyI As ProjectInformation _
                                                           , ByRef tempUserCode As General_SoilCode, ByRef W As WallInstance, ByRef MySoils As List(Of Soil), ByRef ST As Stage _
                                                           , ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef MyB As Boring, ByRef GWT As GroundWaterStageData _
                                                           , Optional IngoreBaseSoilReaction As Boolean = False) As Boolean

        Dim AreaI As Double
        Dim vI As Double
        Dim vM As Double
        Dim AreaM As Double

        Dim SumPosArea As Double
        Dim SumPosM As Double
        Dim DX As Double

        Dim i As Integer
        Dim j As Integer
        Dim q As Integer
        Dim ArmI As Double
        Dim xA1 As Double
        Dim xA2 As Double
        Dim Wt As Double
        Dim xCentroid As Double

        Dim CheckX As Double
        Dim ConvLD As Integer = 12
        M = 0
        V = 0
        If MyU >= 2 Then ConvLD = CInt(MyI.ConvLD)
        Dim Success As Boolean

        Try


            If R1.UseHeel = True Then

                Dim FacMult_Backfill As Double = 1
                FacMult_Backfill = tempUserCode.S(0).ReturnBackFillFactor
                Dim FacMult_GravityWall As Double = 1
                FacMult_GravityWall = tempUserCode.S(0).ReturnGravityWallFactor

                ' Work is done on copy R so qy can be cleared and recomputed for this case; R1 is
                ' only read as the source from here on.
                Dim R As New RT_Wall
                Copy_RT_Wall(R1, R)
                ReDim R.RL(R1.RL.GetUpperBound(0))
                For i = 0 To R1.RL.GetUpperBound(0)
                    R1.Copy_RT_LineBasic(R1.RL(i), R.RL(i))
                    R1.Copy_RT_LineResults(R1.RL(i), R.RL(i))
                    ' qy is zeroed so that surcharge comes only from the Calc_RT_Wall_Sur call
                    ' below, made with tempUserCode.
                    DoubleArraySetVal(R.RL(i).qy, 0)
                Next
                Calc_RT_Wall_Sur(MyN, R, W, W.X, W.Y, ST, GWT, MyB, MyU, MySoils, DS, tempUserCode, P3, True)

                q = 1
                If R.RL(q).xp Is Nothing = True Then
                    Return Nothing
                End If
                i = R.RL(q).xp.GetUpperBound(0)
                xA2 = R.RL(q).xp(i)

                If LookV_Dhalf = True Then
                    CheckX = (R.Th - R.REB_C(R.RebarSets.Count - 1) / ConvLD)
                    xA1 = xA2 - CheckX / 2
                Else
                    xA1 = xA2
                End If

                If xA1 <= R.x(0) Then xA1 = R.x(2)
                ' As in the unfactored routine, the bound is fixed before i is reused, so all
                ' segments of RL(1) are covered.
                For i = 0 To i - 1
                    j = i + 1
                    DX = Math.Abs(R.RL(q).xp(j) - R.RL(q).xp(i))
                    ' Only sy takes the backfill factor: sy 100 with factor 1.5, qy 20, up 0 and
                    ' EQy 10 give 160.
                    vI = R.RL(q).sy(i, MyN) * FacMult_Backfill + R.RL(q).qy(i, MyN) + R.RL(q).up(i, MyN) - R.RL(q).EQy(i, MyN)
                    vM = R.RL(q).sy(j, MyN) * FacMult_Backfill + R.RL(q).qy(j, MyN) + R.RL(q).up(j, MyN) - R.RL(q).EQy(j, MyN)
                    AreaM = 0.5 * DX * (vI + vM)
                    CheckX = TrapezoidRight_Center(DX, vI, vM) + R.RL(q).xp(i)
                    SumPosM = SumPosM + AreaM * Math.Abs(xA2 - CheckX)
                    If R.RL(q).xp(i) <= xA1 Then SumPosArea = SumPosArea + AreaM
                Next

                'get factor for applied basr reactions
                Dim BaseReactionFactor As Double = 1
                ' As before, only the soil part sy of the base reaction can be removed; up stays.
                If IngoreBaseSoilReaction = True Then BaseReactionFactor = 0
                Dim k As Integer
                For q = 0 To R.RL.GetUpperBound(0)
                    i = R.RL(q).xp.GetUpperBound(0)
                    If R.RL(q).IsAtBot Is Nothing = False Then
                        If R.RL(q).IsAtBot(0) = True And R.RL(q).xp(0) <> R.RL(q).xp(R.RL(q).xp.GetUpperBound(0)) Then

                            For k = 0 To i - 1
                                j = k + 1
                                DX = Math.Abs(R.RL(q).xp(j) - R.RL(q).xp(k))

                                If R.RL(q).xp(j) <= xA2 Then

                                    vI = (R.RL(q).sy(k, MyN)) * BaseReactionFactor + R.RL(q).up(k, MyN)
                                    vM = (R.RL(q).sy(j, MyN)) * BaseReactionFactor + R.RL(q).up(j, MyN)

                                    Wt = 0.5 * DX * (vI + vM)
                                    CheckX = TrapezoidRight_Center(DX, vI, vM) + R.RL(q).xp(k)
                                    ArmI = ArmI + Wt * Math.Abs(xA2 - CheckX)
                                End If

                                If R.RL(q).xp(j) <= xA1 Then AreaI = AreaI + Wt
                            Next
                        End If
                    End If
                Next


                SumPosArea = SumPosArea - AreaI
                SumPosM = SumPosM - ArmI

                q = 1
                i = R.RL(q).xp.GetUpperBound(0)

                For j = 0 To i
                    vI = R.RL(q).QLy(j, MyN)
                    AreaM = vI
                    CheckX = R.RL(q).xp(j)
                    SumPosM = SumPosM + AreaM * Math.Abs(xA2 - CheckX)
                    If R.RL(q).xp(j) <= xA1 Then SumPosArea = SumPosArea + AreaM
                Next

                'take stem Conc
                AreaM = R.Th * Math.Abs(xA2 - R.x(0)) * gConc * FacMult_GravityWall
                SumPosM = SumPosM + AreaM * 0.5 * Math.Abs(xA2 - R.x(0))

                'take calc section stem conc
                AreaM = R.Th * Math.Abs(xA1 - R.x(0)) * gConc * FacMult_GravityWall
                SumPosArea = SumPosArea + AreaM

                'FZsurcharge
                SumPosArea = SumPosArea + FZend
                SumPosM = SumPosM + FZend * Math.Abs(xA2 - xA1)


                'add supports

                Try
                    For i = 0 To SP.Count - 1
                        If SP(i).IsActive(MyN) = True And SP(i).WallIndex = Windex Then
                            If SP(i).Z <= R.y(0) + R.Th And SP(i).Z >= R.y(0) Then
                                If SP(i).X >= R.x(0) And SP(i).X <= xA2 Then
                                    ' Supports are handled as in Calc_RT_HeelMV, with no factor.
                                    xA1 = -(SP(i).Fx(MyN) / SP(i).S) * Math.Sin(SP(i).Angle * Math.PI / 180)
                                    SumPosArea = SumPosArea + xA1
                                    SumPosM = SumPosM + xA1 * (xA2 - SP(i).X)
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try


            End If
            Success = True
        Catch ex As Exception
            Success = False
        End Try
        M = SumPosM
        V = SumPosArea
        Return Success
    End Function
    ''' <summary>
    ''' Moment M and shear V in the toe slab, mirroring the heel on the other side. The section is
    ''' at xA2 = R.x(0) + R.B - R.Xt, and the toe extends right to R.x(0) + R.B. Loads on the
    ''' matched toe line push down, base reaction is subtracted, and line loads, toe self weight of
    ''' thickness Tt, FZend and supports are added. Returns False with M and V at 0 when the chosen
    ''' line lacks points or IsAtBot flags.
    ''' </summary>
    Public Function Calc_RT_ToeMV(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef gConc As Double, ByRef M As Double, ByRef V As Double, ByRef FZend As Double, _
                                  ByRef LookV_Dhalf As Boolean, ByRef MyU As Integer _
                                  , ByRef SP As List(Of Support), ByRef Windex As Integer, ByRef MyI As ProjectInformation) As Boolean

        Dim AreaI As Double
        Dim vI As Double
        Dim vM As Double
        Dim vS As Double
        Dim AreaM As Double

        Dim SumPosArea As Double
        Dim SumPosM As Double
        Dim DX As Double

        Dim i As Integer
        Dim j As Integer
        Dim q As Integer
        Dim ArmI As Double
        Dim xA1 As Double
        Dim xA2 As Double
        Dim Wt As Double
        Dim xCentroid As Double
        Dim m1 As Integer
        Dim m2 As Integer

        Dim CheckX As Double
        Dim ConvLD As Integer = 12
        Dim Success As Boolean = False
        ' Here ConvLD comes from MyI.ConvDX when MyU is 2 or more.
        If MyU >= 2 Then ConvLD = CInt(MyI.ConvDX)

        Try


            If R.UseToe = True Then

                xA2 = R.x(0) + R.B - R.Xt

                'pick out toe line points
                For i = 0 To R.RL.GetUpperBound(0)
                    If R.RL(i).yp Is Nothing = False Then

                        ' A line qualifies only if both ends sit at R.y(0) + R.Th and its x ends
                        ' match xA2 and the footing end to 3 decimals. If none matches, q and m1
                        ' stay 0 and RL(0) is used.
                        If R.RL(i).yp(0) = R.y(0) + R.Th And R.RL(i).yp(R.RL(i).yp.GetUpperBound(0)) = R.y(0) + R.Th Then
                            If Math.Round(R.RL(i).xp(0), 3) = Math.Round(xA2, 3) And Math.Round(R.RL(i).xp(R.RL(i).xp.GetUpperBound(0)), 3) = Math.Round(R.x(0) + R.B, 3) Then
                                m1 = i
                                q = m1
                                Exit For
                            End If
                        End If
                    End If
                Next


                If R.RL(q).xp Is Nothing = True Then
                    Exit Try

                ElseIf R.RL(q).IsAtBot Is Nothing = True Then
                    Exit Try
                End If

                j = R.RL(q).xp.GetUpperBound(0)

                ' The shear section moves toward the toe end by half of Tt less the scaled cover.
                If LookV_Dhalf = True Then
                    CheckX = (R.Tt - R.REB_C(R.RebarSets.Count - 1) / ConvLD)
                    xA1 = xA2 + CheckX / 2
                Else
                    xA1 = xA2
                End If


                ' If that reaches the footing end, the section falls back to xA2.
                If xA1 >= R.x(0) + R.B Then xA1 = xA2

                For i = 0 To j - 1
                    m2 = i + 1
                    DX = Math.Abs(R.RL(q).xp(m2) - R.RL(q).xp(i))
                    vS = R.RL(q).sy(i, MyN) + R.RL(q).qy(i, MyN) + R.RL(q).up(i, MyN) - R.RL(q).EQy(i, MyN)
                    vM = R.RL(q).sy(m2, MyN) + R.RL(q).qy(m2, MyN) + R.RL(q).up(m2, MyN) - R.RL(q).EQy(m2, MyN)
                    AreaM = 0.5 * DX * (vS + vM)
                    CheckX = TrapezoidRight_Center(DX, vS, vM) + R.RL(q).xp(i)
                    SumPosM = SumPosM + AreaM * Math.Abs(xA2 - CheckX)
                    ' Shear counts segments starting at or right of xA1.
                    If R.RL(q).xp(i) >= xA1 Then SumPosArea = SumPosArea + AreaM
                Next

                'take away base not linked to reference and start of to.
                For q = 0 To R.RL.GetUpperBound(0)
                    ' vI, otherwise unset here, accumulates reaction moment for segments ending at
                    ' or right of xA2. Unlike the heel, no option removes sy.
                    j = R.RL(q).xp.GetUpperBound(0)
                    If R.RL(q).IsAtBot(0) = True And R.RL(q).xp(0) <> R.RL(q).xp(R.RL(q).xp.GetUpperBound(0)) Then


                        For i = 0 To j - 1
                            m2 = i + 1
                            DX = Math.Abs(R.RL(q).xp(m2) - R.RL(q).xp(i))
                            If R.RL(q).xp(m2) >= xA2 Then
                                vS = R.RL(q).sy(i, MyN) + R.RL(q).up(i, MyN)
                                vM = R.RL(q).sy(m2, MyN) + R.RL(q).up(m2, MyN)
                                Wt = 0.5 * DX * (vS + vM)
                                CheckX = TrapezoidRight_Center(DX, vS, vM) + R.RL(q).xp(i)
                                vI = vI + Wt * Math.Abs(xA2 - CheckX)
                            End If

                            If R.RL(q).xp(m2) >= xA1 Then AreaI = AreaI + Wt
                        Next

                    End If


                Next



                ' Reaction area and moment are subtracted as upward loads.
                SumPosArea = SumPosArea - AreaI
                SumPosM = SumPosM - vI

                ' Concentrated loads QLy on the matched toe line, with arms measured from xA2.
                q = m1
                j = R.RL(q).xp.GetUpperBound(0)
                For i = 0 To j
                    AreaM = R.RL(q).QLy(i, MyN)
                    vM = AreaM
                    CheckX = R.RL(q).xp(i)
                    SumPosM = SumPosM + AreaM * Math.Abs(xA2 - CheckX)
                    If R.RL(q).xp(i) >= xA1 Then SumPosArea = SumPosArea + AreaM
                Next

                'take stem Conc
                AreaM = R.Tt * Math.Abs(R.x(0) + R.B - xA2) * gConc
                ' Toe self weight over length R.x(0) + R.B - xA2, acting at its midpoint.
                SumPosM = SumPosM + AreaM * 0.5 * Math.Abs(R.x(0) + R.B - xA2)

                'take calc section stem conc
                AreaM = R.Tt * Math.Abs(R.x(0) + R.B - xA1) * gConc
                ' Shear uses only the length beyond xA1.
                SumPosArea = SumPosArea + AreaM

                'FZsurcharge
                SumPosArea = SumPosArea + FZend
                SumPosM = SumPosM + FZend * Math.Abs(xA2 - xA1)

                'add supports

                Try
                    For i = 0 To SP.Count - 1
                        If SP(i).IsActive(MyN) = True And SP(i).WallIndex = Windex Then
                            If SP(i).Z <= R.y(0) + R.Tt And SP(i).Z >= R.y(0) Then
                                If SP(i).X >= xA2 And SP(i).X <= R.x(0) + R.B Then
                                    ' Unlike the heel, the support's vertical part keeps the sign
                                    ' of Fx·sin(Angle), and its arm is measured to the right of
                                    ' xA2.
                                    AreaM = (SP(i).Fx(MyN) / SP(i).S) * Math.Sin(SP(i).Angle * Math.PI / 180)
                                    SumPosArea = SumPosArea + AreaM
                                    SumPosM = SumPosM + AreaM * (SP(i).X - xA2)
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception

                End Try

            End If
            ' Also reached when UseToe is False, returning True with M and V at 0.
            Success = True
        Catch ex As Exception
            Success = False
        End Try

        M = SumPosM
        V = SumPosArea
        Return Success
    End Function
End Module
