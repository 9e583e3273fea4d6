' Computes shear capacity limits for plain-concrete pile and secant walls, works out the span
' between overlapping pile outlines for the secant lagging check, and runs wall redesign followed
' by a capacity refresh. The two plain-pile Vcapacity routines turn a unit shear stress from
' VFrFvc_ACI318 into a force over an effective section. That section is chosen by wall type and
' pile geometry, and the force caps the stored left and right ultimate shears in WallBeamResults.
' Vcapacity_SecantCheckLagging instead overwrites SecantVcap and SecantSpan using
' CalculateIntersectionSpanDistance. That function places secondary piles evenly between two main
' piles and collects circle crossings through CalculateIntersectionPoint.
' Redesign_Wall_WithSupports picks a redesign routine by wall type and then reruns
' Update_WallCapacity_M for every stage.
Partial Module MOD_Walls

#Region "Vcap"
    ''' <summary>
    ''' Lowers VultL and VultR for column MyN to the plain-concrete shear capacity and never raises
    ''' them, so values already below the capacity are kept; the effective section comes from the
    ''' first geometry branch below that matches.
    ''' </summary>
    Public Sub Vcapacity_PlainPileWall(ByRef MyN As Integer,
                                       ByRef MyW As Wall,
                                       ByRef MyU As Integer,
                                       ByRef MyI As ProjectInformation,
                                       OptionReplaceVcap As Boolean,
                                       FS_DIV As Double,
                                       ByRef Wres As WallBeamResults, IsPlainConcrete As Boolean)

        'Calculates the shear capacity of a plain pile wall
        Dim i As Integer
        Dim VcapSING As Double
        ' CF defaults to 12 to take feet to the working length unit; when MyU is 2 or more the
        ' project's ConvLD factor is used instead.
        Dim CF As Double = 12 'convert from FEET 
        If MyU >= 2 Then CF = MyI.ConvLD

        Dim S As Double = MyW.S * CF
        ' Reinforced walls take the section depth from the first diaphragm's H; otherwise the pile
        ' width W is scaled by CF.
        Dim WIDTH As Double = MyW.Diaphragm(0).H
        If MyW.UseReinforcement = False Then WIDTH = MyW.W * CF
        Dim R As Double = WIDTH / 2

        Dim BAREA As Double 'single size (+ or -) diaphragm area

        Dim gx As Double = Project3D.Concrete(MyW.ConcMatIndex).g
        Dim Rwater, FW, vM As Double
        Rwater = WaterSetDensity(0, MyI)
        FW = 1.0#

        ' Under mode 1 the stress is cut to 75 percent when the concrete's g is below 2.25 times
        ' the water density; mode 0 and any other mode keep FW at 1.
        Select Case MyW.PlainConcreteCodeMode
            Case 0
                'ACI code
            Case 1
                ' DM7 code
                If gx < (Rwater * 2.25) Then
                    'use lower capacity for plain concrete
                    FW = 0.75
                End If
        End Select
        ' vM is a unit shear stress from VFrFvc_ACI318 using Fc and the 0.6 factor, then scaled by
        ' FW; every branch below multiplies it by an area or a length product.
        vM = VFrFvc_ACI318(0, MyW.Fc, 0.6, MyU, MyI, True, IsPlainConcrete) * FW

        Dim MyXML As New MOD_XmlResults.MyXML_Result
        ' REMAINING is the clear gap between adjacent piles and goes negative when piles overlap,
        ' e.g. S of 2.5 ft with CF 12 and a 36 in pile gives 30 - 36 = -6.
        Dim REMAINING As Double = MyW.S * CF - WIDTH

        BAREA = MyW.Diaphragm(0).A
        ' Secant walls with several empty piles: if the empty piles cannot sit side by side in the
        ' gap, the overlap per pile sets a chord, e.g. tmpD 24, two piles, REMAINING 36 gives
        ' overlap 12 - 9 = 3, acos(9/24) about 1.186 rad, chord 24·sin about 22.25; otherwise half
        ' the diaphragm area is used.
        If (MyW.WallType = 2) And MyW.Secant_MultipleEmptyPiles = True Then
            Dim tmpD As Double = WIDTH
            If MyW.Secant_EmptyPile_Different Then tmpD = MyW.Secant_EmptyPile_Size * MyI.ConvLD
            If REMAINING < tmpD * MyW.Secant_NemptyPiles Then
                Dim MyOverlap As Double = tmpD / 2 - 0.5 * REMAINING / MyW.Secant_NemptyPiles
                Dim X1 As Double = Math.Acos(Math.Abs((0.5 * tmpD - MyOverlap) / tmpD))
                VcapSING = tmpD * Math.Sin(X1) * MyI.ConvLD * vM * 4 * 2
            Else
                VcapSING = BAREA * vM / 2
            End If
        ElseIf (MyW.WallType = 2) And MyW.Secant_EmptyPile_Different = True Then
            ' For a single empty pile of its own size, the flag is set when spacing minus pile
            ' width minus empty pile size, rounded to three places in the input length unit, is
            ' still positive; the empty pile's full circular area then governs.
            Dim MinReplaceSecantWithOnePile As Boolean = False
            If Math.Round(MyW.S - WIDTH / CF - MyW.Secant_EmptyPile_Size, 3) > 0 Then MinReplaceSecantWithOnePile = True
            If MinReplaceSecantWithOnePile Then
                BAREA = Math.PI / 4 * (MyW.Secant_EmptyPile_Size * CF) ^ 2
                VcapSING = BAREA * vM / 2
            Else

                ' Otherwise the law of cosines in the triangle with sides R, S/2 and R2 gives the
                ' angle at the main pile center, and 2R·sin of it is the chord where the two
                ' outlines cross; REMAINING is recomputed using the empty pile size.
                Dim R2 As Double = MyW.Secant_EmptyPile_Size * MyI.ConvLD * 0.5
                Dim x1 As Double = Math.Acos((R ^ 2 + (0.5 * S) ^ 2 - R2 ^ 2) / (R * S))
                Dim BAREA2 As Double = R * Math.Sin(x1) * 2
                REMAINING = MyW.S * CF - MyW.Secant_EmptyPile_Size * MyI.ConvLD
                VcapSING = BAREA2 * REMAINING * vM * 4 * 2
            End If
        ElseIf (WIDTH <= (0.5 * S)) Or (MyW.WallType = 0) Then
            VcapSING = BAREA * vM / 2
        ElseIf (WIDTH > (0.5 * S)) And (REMAINING >= 0) Then
            Dim X1 As Double = Math.Acos((0.5 * S) / WIDTH)
            VcapSING = R * Math.Sin(X1) * 2 * REMAINING * vM * 4 * 2
        End If
        ' The force is converted with ConvFY and divided by the factor of safety; the same value
        ' is then applied to every stage row.
        VcapSING = VcapSING * MyI.ConvFY / FS_DIV 'Convert to KN

        ' Rows flagged in DoNotUseBaseWall for this column are left untouched; for the others,
        ' both the left and right values take the smaller of themselves and the capacity.
        For i = 0 To Wres.VultL.GetUpperBound(0)
            If Wres.DoNotUseBaseWall(i, MyN) = False Then
                Wres.VultL(i, MyN) = Math.Min(VcapSING, Wres.VultL(i, MyN))
                Wres.VultR(i, MyN) = Math.Min(VcapSING, Wres.VultR(i, MyN))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Uses the same section selection as Vcapacity_PlainPileWall, but Fc comes from P3.Concrete at
    ''' a clamped index, and the reduction factor (0.85 under mode 0, 0.6 under mode 1) is passed to
    ''' VFrFvc_ACI318 instead of scaling its result.
    ''' </summary>
    Public Sub Vcapacity_PlainPileWall_DifferentUnreinforcedPile(ByRef MyN As Integer,
                                       ByRef MyW As Wall,
                                       ByRef MyU As Integer,
                                       ByRef MyI As ProjectInformation,
                                       OptionReplaceVcap As Boolean,
                                       FS_DIV As Double,
                                       ByRef MyConcIndex As Integer,
                                       ByRef Wres As WallBeamResults,
                                       ByRef P3 As Project3D_Deep)

        'Calculates the shear capacity of a plain pile wall
        Dim i As Integer
        Dim VcapSING As Double
        Dim CF As Double = 12 'convert from FEET 
        ' MyConcIndex is clamped into 0 through the upper bound of P3.Concrete, so a negative or
        ' too-large index still picks a material.
        Dim MyConc As Integer = Math.Max(MyConcIndex, 0)
        MyConc = Math.Min(MyConc, P3.Concrete.GetUpperBound(0))
        Dim tmp_Fc As Double = P3.Concrete(MyConc).Fc
        If MyU >= 2 Then CF = MyI.ConvLD

        Dim S As Double = MyW.S * CF
        Dim WIDTH As Double = MyW.Diaphragm(0).H
        If MyW.UseReinforcement = False Then WIDTH = MyW.W * CF
        Dim R As Double = WIDTH / 2

        Dim BAREA As Double 'single size (+ or -) diaphragm area

        Dim gx As Double = Project3D.Concrete(MyW.ConcMatIndex).g
        Dim Rwater, FW, vM As Double
        Rwater = WaterSetDensity(0, MyI)
        FW = 0.85

        Select Case MyW.PlainConcreteCodeMode
            Case 0
                'ACI code

            Case 1
                ' DM7 code
                FW = 0.6

        End Select
        vM = VFrFvc_ACI318(0, tmp_Fc, FW, MyU, MyI, True, True)

        Dim REMAINING As Double = MyW.S * CF - WIDTH


        BAREA = MyW.Diaphragm(0).A
        If (MyW.WallType = 2) And MyW.Secant_MultipleEmptyPiles = True Then
            Dim tmpD As Double = WIDTH
            If MyW.Secant_EmptyPile_Different Then tmpD = MyW.Secant_EmptyPile_Size * MyI.ConvLD
            If REMAINING < tmpD * MyW.Secant_NemptyPiles Then
                Dim MyOverlap As Double = tmpD / 2 - 0.5 * REMAINING / MyW.Secant_NemptyPiles
                Dim X1 As Double = Math.Acos(Math.Abs((0.5 * tmpD - MyOverlap) / tmpD))
                VcapSING = tmpD * Math.Sin(X1) * MyI.ConvLD * vM * 4 * 2
            Else
                VcapSING = BAREA * vM / 2
            End If
        ElseIf (MyW.WallType = 2) And MyW.Secant_EmptyPile_Different = True Then
            Dim MinReplaceSecantWithOnePile As Boolean = False
            If Math.Round(MyW.S - WIDTH / CF - MyW.Secant_EmptyPile_Size, 3) > 0 Then MinReplaceSecantWithOnePile = True
            If MinReplaceSecantWithOnePile Then
                BAREA = Math.PI / 4 * (MyW.Secant_EmptyPile_Size * CF) ^ 2
                VcapSING = BAREA * vM / 2
            Else
                ' Here the chord runs through the empty pile: A is half the clear gap between main
                ' piles, and 2·sqrt(R2² - A²) is the chord of a circle of radius R2 at distance A
                ' from its center, e.g. R2 12 and A 6 give 2·sqrt(108), about 20.8.
                Dim R2 As Double = MyW.Secant_EmptyPile_Size * MyI.ConvLD * 0.5
                Dim A, BAREA2 As Double
                A = (MyW.S * MyI.ConvLD - WIDTH) / 2
                BAREA2 = Math.Sqrt(R2 ^ 2 - A ^ 2) * 2
                REMAINING = MyW.S * CF - MyW.Secant_EmptyPile_Size * MyI.ConvLD
                VcapSING = BAREA2 * REMAINING * vM * 4 * 2
            End If
        ElseIf (WIDTH <= (0.5 * S)) Or (MyW.WallType = 0) Then
            VcapSING = BAREA * vM / 2
        Else
            ' Unlike Vcapacity_PlainPileWall, this fallback has no REMAINING >= 0 test, so every
            ' remaining case uses the chord formula with whatever REMAINING holds.
            Dim X1 As Double = Math.Acos((0.5 * S) / WIDTH)
            VcapSING = R * Math.Sin(X1) * 2 * REMAINING * vM * 4 * 2
        End If
        VcapSING = VcapSING * MyI.ConvFY / FS_DIV 'Convert to KN

        For i = 0 To Wres.VultL.GetUpperBound(0)
            If Wres.DoNotUseBaseWall(i, MyN) = False Then
                Wres.VultL(i, MyN) = Math.Min(VcapSING, Wres.VultL(i, MyN))
                Wres.VultR(i, MyN) = Math.Min(VcapSING, Wres.VultR(i, MyN))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Fills SecantVcap and SecantSpan for column MyN from the overlap between pile outlines;
    ''' unlike the Vult routines, it overwrites the stored values rather than taking a minimum.
    ''' </summary>
    Public Sub Vcapacity_SecantCheckLagging(ByRef MyN As Integer,
                                       ByRef MyW As Wall,
                                       ByRef MyU As Integer,
                                       ByRef MyI As ProjectInformation,
                                       FS_DIV As Double,
                                       ByRef MyConcIndex As Integer,
                                       ByRef Wres As WallBeamResults,
                                       ByRef P3 As Project3D_Deep)

        'Calculates the shear capacity of secant wall for lagging check.
        Dim i As Integer
        Dim CF As Double = 12 'convert from FEET
        Dim MyConc As Integer = Math.Max(MyConcIndex, 0)
        MyConc = Math.Min(MyConc, P3.Concrete.GetUpperBound(0))
        Dim tmp_Fc As Double = P3.Concrete(MyConc).Fc
        If MyU >= 2 Then CF = MyI.ConvLD

        'Calculate span distance between intersection points of front and rear slices of secant pile

        Dim WIDTH As Double = MyW.Diaphragm(0).H
        If MyW.UseReinforcement = False Then WIDTH = MyW.W * CF
        Dim Dspace As Double = WIDTH / 2
        Dim FrontPileSpace As Double

        Dim gx As Double = Project3D.Concrete(MyW.ConcMatIndex).g
        Dim Rwater, FW, ShearCapacity As Double
        Rwater = WaterSetDensity(0, MyI)
        FW = 0.85

        Select Case MyW.PlainConcreteCodeMode
            Case 0
                'ACI code

            Case 1
                ' DM7 code
                FW = 0.6

        End Select
        ' The factor of 0.85 or 0.6, chosen by code mode, is handed to VFrFvc_ACI318 to get the
        ' unit shear stress.
        ShearCapacity = VFrFvc_ACI318(0, tmp_Fc, FW, MyU, MyI, True, True)

        FrontPileSpace = MyW.S

        ' The empty pile diameter defaults to the main width unless a different size is set, in
        ' which case that size is scaled by ConvLD.
        Dim EmptyPileWidth As Double = WIDTH
        If MyW.Secant_EmptyPile_Different Then _
            EmptyPileWidth = MyW.Secant_EmptyPile_Size * MyI.ConvLD

        Dim nPiles As Integer = 1

        ' Counts of zero or below are treated as one, so the geometry routine always places at
        ' least one secondary pile.
        If MyW.Secant_NemptyPiles > 1 Then
            nPiles = MyW.Secant_NemptyPiles
        End If

        ' Spacing is passed in working length units as FrontPileSpace times CF.
        Dim IntersectionSpanResult As IntersectionSpanResult = CalculateIntersectionSpanDistance(FrontPileSpace * CF,
                 WIDTH, EmptyPileWidth, nPiles)


        ' HasIntersections needs at least two distinct crossings; the capacity then uses the
        ' common-chord length at the leftmost crossing, times ConvLD and 2, and the span is
        ' converted with ConvDX; with fewer crossings both capacity and span stay 0.
        If IntersectionSpanResult.HasIntersections Then
            ShearCapacity = IntersectionSpanResult.OverlapDepths(0) * MyI.ConvLD * 2 * ShearCapacity
            IntersectionSpanResult.DistanceBetweenFirstAndLast *= MyI.ConvDX
        Else
            ShearCapacity = 0
        End If

        ' Only FS_DIV divides this result; no ConvFY factor is applied here.
        ShearCapacity = ShearCapacity / FS_DIV

        For i = 0 To Wres.SecantVcap.GetUpperBound(0)
            If Wres.DoNotUseBaseWall(i, MyN) = False Then
                Wres.SecantVcap(i, MyN) = ShearCapacity
                Wres.SecantSpan(i, MyN) = IntersectionSpanResult.DistanceBetweenFirstAndLast
            End If
        Next

    End Sub


    ''' <summary>
    ''' Main piles sit at 0 and S with n2 secondary piles evenly spaced between them; each secondary
    ''' is tested against both main piles, and the crossings are sorted, deduplicated and
    ''' summarised. Example: S 36, D1 = D2 = 24, n2 1 puts the secondary at 18, with crossings at 9
    ''' and 27, a span of 18 and an overlap depth of about 15.87 for each.
    ''' </summary>
    Public Function CalculateIntersectionSpanDistance(S As Double, D1 As Double, D2 As Double, n2 As Integer) As IntersectionSpanResult
        Dim Result As New IntersectionSpanResult()

        Result.MainPileSpacing = S
        Result.NumberOfSecondaryPiles = n2

        ' Calculate secondary pile spacing
        Dim SecondaryPileSpacing As Double = S / (n2 + 1)

        ' Calculate radii
        Dim MainRadius As Double = D1 / 2
        Dim SecondaryRadius As Double = D2 / 2
        Dim TOL As Double

        ' Containers for intersection points and their overlap depths
        Dim intersectionPoints As New List(Of Double)()
        Dim overlapDepths As New List(Of Double)()


        Dim intersectionPoint As Double

        ' Check for intersections along the main pile line between main and all secondary piles
        For i As Integer = 1 To n2
            Dim secX As Double = i * SecondaryPileSpacing
            ' Only consider if piles could potentially intersect
            If secX < (MainRadius + SecondaryRadius) Then
                Dim overlapDepth As Double = 0.0
                intersectionPoint = CalculateIntersectionPoint(0, secX, MainRadius, SecondaryRadius, overlapDepth)
                If (intersectionPoint >= 0) Then
                    intersectionPoints.Add(intersectionPoint)
                    overlapDepths.Add(overlapDepth)
                End If
            End If
        Next


        ' Check for intersections along the secondary lines between main pile and two secondary pile lines
        For i As Integer = 1 To n2
            Dim secX As Double = i * SecondaryPileSpacing
            ' Only consider if piles could potentially intersect
            If Math.Abs(S - secX) < (MainRadius + SecondaryRadius) Then
                Dim overlapDepth As Double = 0.0
                Dim ipoint As Double = CalculateIntersectionPoint(S, secX, MainRadius, SecondaryRadius, overlapDepth)

                ' Crossings with the right-hand main pile are kept only when they fall within 0 to
                ' S.
                If (ipoint >= 0) And (ipoint <= S) Then
                    intersectionPoints.Add(ipoint)
                    overlapDepths.Add(overlapDepth)
                End If
            End If
        Next

        ' Sort intersection points by X coordinate and create pairs
        Dim validPairs As New List(Of Tuple(Of Double, Double))()
        ' Points and depths are paired so that sorting by X keeps each depth with its point.
        For i As Integer = 0 To intersectionPoints.Count - 1
            validPairs.Add(New Tuple(Of Double, Double)(intersectionPoints(i), overlapDepths(i)))
        Next

        ' Sort by X coordinate
        validPairs.Sort(Function(x, y) x.Item1.CompareTo(y.Item1))

        ' Filter out duplicate intersection points (within tolerance)
        TOL = 0.001  ' Tolerance for considering points as duplicates

        Dim uniqueIntersections As New List(Of Double)()
        Dim uniqueOverlaps As New List(Of Double)()

        For i As Integer = 0 To validPairs.Count - 1
            ' Each point is compared with its immediate predecessor in sorted order, not with the
            ' last kept one, so a run of points each within 0.001 of the next collapses to its
            ' first member, whose depth is kept.
            If i = 0 OrElse Math.Abs(validPairs(i).Item1 - validPairs(i - 1).Item1) > TOL Then
                uniqueIntersections.Add(validPairs(i).Item1)
                uniqueOverlaps.Add(validPairs(i).Item2)
            End If
        Next

        Result.IntersectionPoints = uniqueIntersections.ToArray()
        Result.OverlapDepths = uniqueOverlaps.ToArray()
        Result.NumberOfIntersections = uniqueIntersections.Count

        ' Store overlap depth statistics
        If uniqueOverlaps.Count >= 2 Then
            ' Two or more distinct crossings are needed for a span; with exactly one, the arrays
            ' still hold it, but HasIntersections is False and FirstIntersectionX and
            ' LastIntersectionX are not assigned.
            Result.FirstIntersectionX = uniqueIntersections(0)
            Result.LastIntersectionX = uniqueIntersections(uniqueIntersections.Count - 1)
            Result.DistanceBetweenFirstAndLast = uniqueIntersections(uniqueIntersections.Count - 1) - uniqueIntersections(0)
            Result.HasIntersections = True
            ' Depth statistics are delegated to List_FindAverage and List_FindMAX on the
            ' deduplicated depths.
            Result.AverageOverlapDepth = List_FindAverage(uniqueOverlaps)
            Result.MaxOverlapDepth = List_FindMAX(uniqueOverlaps)
        Else
            Result.HasIntersections = False
            Result.DistanceBetweenFirstAndLast = 0.0
            Result.AverageOverlapDepth = 0.0
            Result.MaxOverlapDepth = 0.0
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns the X coordinate of the common chord of two circles centered on one axis, or -1 when
    ''' they are apart or one lies inside the other; overlapDepth receives the chord's length.
    ''' </summary>
    Private Function CalculateIntersectionPoint(mainPileX As Double, secPileX As Double,
                                R1 As Double, R2 As Double, ByRef overlapDepth As Double) As Double
        ' Calculate intersection point between two circles using geometric constraints

        ' Distance between pile centers
        Dim d As Double = Math.Abs(secPileX - mainPileX)

        ' Initialize overlap depth
        overlapDepth = 0.0

        ' Check for no intersection or containment cases
        If d >= R1 + R2 Then Return -1  ' Circles too far apart - no intersection
        If d <= Math.Abs(R1 - R2) Then Return -1  ' One circle contains the other - no intersection

        ' Calculate intersection point using circle intersection formula

        Dim a As Double = (R1 * R1 - R2 * R2 + d * d) / (2 * d)
        ' a is the distance along the axis from the main center to the chord, and d is nonzero by
        ' now because d = 0 already returned; h is how far the secondary circle reaches past the
        ' chord. With R2 12, d 18 and a 9, h is 3 and the chord is 2·sqrt(63), about 15.87.
        Dim h As Double = R2 - (d - a)

        ' Calculate overlap depth at the intersection point
        If h > 0 Then
            ' acos((R2 - h)/R2) followed by 2R2·sin equals 2·sqrt(R2² - (d - a)²); when h is not
            ' positive the depth stays 0.
            Dim x2 As Double = Math.Acos(Math.Abs((R2 - h) / R2))
            overlapDepth = 2 * R2 * Math.Sin(x2)
        End If

        ' Calculate intersection X coordinate (orientation-agnostic)
        ' Direction from mainPileX to secPileX
        Dim Intersection As Double
        ' The chord lies on the side facing the secondary pile, so a is added or subtracted
        ' according to direction, e.g. a main pile at 36, a secondary at 18 and a of 9 give 27.
        If mainPileX < secPileX Then
            Intersection = mainPileX + a
        Else
            Intersection = mainPileX - a
        End If

        Return Intersection
    End Function

    ' Backward-compatible wrapper for existing code
    Public Function GetIntersectionSpanDistance(S As Double, D1 As Double, D2 As Double, n2 As Integer) As Double
        ' Returns 0 when fewer than two distinct crossings exist.
        Dim Result As IntersectionSpanResult = CalculateIntersectionSpanDistance(S, D1, D2, n2)
        Return Result.DistanceBetweenFirstAndLast
    End Function

#End Region

#Region "REDESIGN"
    ''' <summary>
    ''' Runs one redesign routine selected by wall type, then recomputes wall capacity for every
    ''' stage; it returns what the chosen routine reported, or False for the tiebacked path and for
    ''' types with no routine.
    ''' </summary>
    Public Function Redesign_Wall_WithSupports(ByRef MyW As WallInstance, ByRef ST As List(Of Stage), ByRef SP As List(Of Support), ByRef MyR As DEEP_Redesign, MyI As ProjectInformation, Windex As Integer,
                           ByRef DS As DesignSection, ByRef UserSoilCodeIndex1 As Integer, ByRef MyWres As WallResults, ByRef MyWsec As Wall, ByRef P3 As Project3D_Deep, Optional ByVal OverrideFileNumber As Integer = -1) As Boolean

        Dim REDESIGN As Boolean = False
        Dim DesignMinSpace, DesignMaxSpace As Double
        Dim MinIndexLeft, MinIndexRight, MaxIndexLeft, MaxIndexRight As Integer
        Dim Lu_Wall_Max_I, Lu_Wall_Min_I, EL_Wall_Max_I, EL_Wall_Min_I, ElementIndexMax As Double
        ' Redesign_Wall_DetCritical is handed the results and stages together with the locals that
        ' the rest of this function reads as critical indices and lengths.
        Redesign_Wall_DetCritical(MyWres, ST, DesignMinSpace, DesignMaxSpace, EL_Wall_Max_I, EL_Wall_Min_I, Lu_Wall_Max_I, Lu_Wall_Min_I, MinIndexLeft, MinIndexRight, MaxIndexLeft, MaxIndexRight)
        Dim EL() As Double
        Dim UseSoilFS As Boolean
        Dim i, k As Integer
        ' Unbraced lengths are recomputed at the two critical points, using the support-aware
        ' routine when SP is given; both calls share ElementIndexMax, and each uses the elevation
        ' at its matching Min index.
        If SP Is Nothing Then
            Lu_Wall_Max_I = Lu_Wall_At_I_noSupports(MaxIndexLeft, MyWres, ST, MyWres.RES.EL(MinIndexLeft), ElementIndexMax, True)
            Lu_Wall_Min_I = Lu_Wall_At_I_noSupports(MaxIndexRight, MyWres, ST, MyWres.RES.EL(MinIndexRight), ElementIndexMax, True)
        Else
            Lu_Wall_Max_I = Lu_Wall_At_I_wSupports(MaxIndexLeft, MyWres, SP, ST, MyWres.RES.EL(MinIndexLeft), ElementIndexMax, Windex, True)
            Lu_Wall_Min_I = Lu_Wall_At_I_wSupports(MaxIndexRight, MyWres, SP, ST, MyWres.RES.EL(MinIndexRight), ElementIndexMax, Windex, True)
        End If

        ' The tiebacked path optimizes reinforcement against the RT wall section and leaves
        ' REDESIGN False.
        If MyW.UseRT_Wall Then
            'Redesign as a tiebacked wall...
            OptimizeReinforcementBasedOnPoint(MyWres, DS, DS.Staging(Windex).RT_Wal, MyWsec, MinIndexLeft, MaxIndexLeft, MinIndexRight, MaxIndexRight, MyR, P3, P3.RT_WallSections(DS.Staging(Windex).MyWall.MyRT_WallIndex))

        Else
            ' Types 0, 2 and 3 branch further on UseReinforcement and UsePlainConcrete; types 2
            ' and 3 pass preferred size array 2 and type 5 passes array 4; types 6 to 9 and
            ' unlisted types run no redesign.
            Select Case MyWsec.WallType
                Case 0
                    If MyWsec.UseReinforcement = False Then
                        REDESIGN = Redesign_SoldierPileWall(MyWsec, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.MySteelCode, MyR, MyI.UnitSystem, MyI, DS.SizeStandard, MyWres, P3, DS.ModelOptOptions, DS, UserSoilCodeIndex1)
                    Else
                        If MyWsec.UsePlainConcrete = False Then
                            REDESIGN = Redesign_ReinforcedPileWall(MyWsec, ST, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.MySteelCode, MyR, MyI, MyWres, P3)
                        Else
                            REDESIGN = Redesign_PlainConcreteWall(MyWsec, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, ST, MyI.UnitSystem, MyI, MyWres)
                        End If
                    End If
                Case 1
                    REDESIGN = Redesign_Wall_SheetPile(MyWsec, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.MySteelCode, MyR, MyI.UnitSystem, DS, Windex, MyWres, UserSoilCodeIndex1, OverrideFileNumber)

                Case 2

                    If MyWsec.UseReinforcement = False Then
                        REDESIGN = Redesign_SecantPileWall(MyWsec, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.MySteelCode, MyR, MyI.UnitSystem, MyI, DS.SizeStandard, MyWres, P3, DS.ModelOptOptions.ReturnPrefferedWallSizeArray(2, False, MyI), DS, UserSoilCodeIndex1)
                    Else
                        If MyWsec.UsePlainConcrete = False Then
                            REDESIGN = Redesign_ReinforcedPileWall(MyWsec, ST, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.MySteelCode, MyR, MyI, MyWres, P3)
                        Else
                            REDESIGN = Redesign_PlainConcreteWall(MyWsec, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, ST, MyI.UnitSystem, MyI, MyWres)
                        End If
                    End If
                Case 3
                    If MyWsec.UseReinforcement = False Then
                        REDESIGN = Redesign_SecantPileWall(MyWsec, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.MySteelCode, MyR, MyI.UnitSystem, MyI, DS.SizeStandard, MyWres, P3, DS.ModelOptOptions.ReturnPrefferedWallSizeArray(2, False, MyI), DS, UserSoilCodeIndex1)

                    Else
                        If MyWsec.UsePlainConcrete = False Then
                            REDESIGN = Redesign_ReinforcedPileWall(MyWsec, ST, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.MySteelCode, MyR, MyI, MyWres, P3)
                        Else
                            REDESIGN = Redesign_PlainConcreteWall(MyWsec, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, ST, MyI.UnitSystem, MyI, MyWres)
                        End If
                    End If
                Case 4
                    REDESIGN = Redesign_DiaphragmWall(MyWsec, ST, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.MySteelCode, MyR, MyI, MyWres, P3)
                Case 5
                    REDESIGN = Redesign_SecantPileWall(MyWsec, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.MySteelCode, MyR, MyI.UnitSystem, MyI, DS.SizeStandard, MyWres, P3, DS.ModelOptOptions.ReturnPrefferedWallSizeArray(4, False, MyI), DS, UserSoilCodeIndex1)

                Case 6
                Case 7
                Case 8
                Case 9
                Case 10 'DESIGN_TIMBER
                    REDESIGN = Redesign_Wall_TimberSheetPile(MyWsec, MaxIndexLeft, MinIndexLeft, MaxIndexRight, MinIndexRight, Lu_Wall_Max_I, Lu_Wall_Min_I, DS.TimberCodeIndex, MyR, MyI.UnitSystem, DS, Windex, MyWres, True, P3)

            End Select
        End If 'End of RTwall

        'Update Capacity
        ReDim EL(MyW.Nd)
        ' TEMPsc is reused across stages and refilled on each pass by Return_TempUserCode.
        Dim TEMPsc As New General_SoilCode
        Dim Fwall As Double = 1.0#
        ' The wall factor of safety starts at 1 for each stage; a stage's FS_STR_Wall applies when
        ' its UseWallFS is set, and the soil code's F_Wall overrides it when that code's first
        ' entry also sets UseWallFS.
        For i = 0 To ST.Count - 1
            UseSoilFS = False
            Fwall = 1.0#
            If ST(i).UseWallFS Then
                UseSoilFS = True
                Fwall = ST(i).FS_STR_Wall
            End If
            DS.Return_TempUserCode(i, UserSoilCodeIndex1, TEMPsc)
            If TEMPsc.S(0).UseWallFS Then
                UseSoilFS = True
                Fwall = TEMPsc.S(0).F_Wall
            End If


            ' EL is sized Nd + 1 and refilled for each stage from column i of RES.P before being
            ' handed to Update_WallCapacity_M.
            For k = 0 To MyW.Nd
                EL(k) = MyWres.RES.P(k, i)
            Next
            ' The unbraced length helper is built per stage from the supports and the section, so
            ' capacity uses that stage's bracing.
            Dim MyTmpUnbraced As New WallUnbracedLengthTemporary
            MyTmpUnbraced.SetFromWallType(MyWres.RES, DS.Supports, Windex, i, ST(i), MyWsec)

            ' Capacity is refreshed with MyWsec as the redesign routine above left it.
            Update_WallCapacity_M(MyWres.RES, EL, i, MyI, DS.Staging(Windex).MyWall, ST(i), DS, P3.Concrete, P3.RebarSteel, UseSoilFS, Fwall, MyWsec, False, P3, MyTmpUnbraced, Windex)

        Next
        Return REDESIGN

    End Function

#End Region

End Module
