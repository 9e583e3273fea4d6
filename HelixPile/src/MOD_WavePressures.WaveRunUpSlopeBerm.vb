' Computes wave-load inputs for a wall on a sloping or bermed ground surface, and writes wave
' pressures into a wall's result table. The ground is a polyline of Dpoint values. Crossing
' helpers find where it reaches a given elevation, searching from either end, and waveDirection
' (-1 or otherwise) picks which end is searched and which end point is the fallback. Slope and
' berm lengths come from those crossing X values. The berm factors kh and kb combine into the berm
' reduction factor gamma_b, which is read from a BermResult of the kind built by
' WaveRunUpSetBermDimensions. Each step also writes its intermediate values to the optional MyXML
' report when one is given.
Imports HelixPile.WaveAnalysisSettings
Imports HelixPile.MODgraphs

Partial Module MOD_WavePressures


    Partial Public Class WaveAnalysisSettings

        ' Apply as last step the max limit from the topload
        ' Added OCTOBER 2020
        Public Sub ApplyWavePressuresRight(ByRef MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef pMax As Double, ByRef pBase As Double)


            ' Walks every node index from 0 through GetNd inclusive and fills column MyN of uWaveR
            ' as a two-piece profile: pBase at ELBOT rising to pMax at EL_MAX, then falling to 0
            ' at EL_TOP. Nodes outside the band keep whatever value they already held.
            For i As Integer = 0 To MyW.GetNd

                ' The band is half-open, so a node exactly at EL_TOP is left unchanged, while a
                ' node exactly at ELBOT gets pBase.
                If MyW.RES.EL(i) < EL_TOP And MyW.RES.EL(i) >= ELBOT Then
                    If MyW.RES.EL(i) >= EL_MAX Then
                        ' Upper piece, between the points (EL_MAX, pMax) and (EL_TOP, 0).
                        MyW.uWaveR(i, MyN) = Find_VALinBetweenX(MyW.RES.EL(i), EL_MAX, pMax, EL_TOP, 0)
                    Else
                        ' Lower piece, between the points (ELBOT, pBase) and (EL_MAX, pMax).
                        MyW.uWaveR(i, MyN) = Find_VALinBetweenX(MyW.RES.EL(i), ELBOT, pBase, EL_MAX, pMax)
                    End If
                End If
            Next i

        End Sub


        ''' <summary>
        ''' Returns the horizontal distance over which the surface climbs from a lower elevation up
        ''' to ELW + RuTop, but never less than Beff. The lower elevation is 1.5 Hmo below ELW,
        ''' limited so that it is not below the surface point at the wave-side end.
        ''' </summary>
        Public Shared Function ComputeLslope_TAW(surf As Dpoint(), ELW As Double, Hmo As Double, RuTop As Double, Beff As Double, waveDirection As Integer, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Too few points or a non-positive wave height skip the geometry, and the result falls
            ' back to Beff, floored at 0.
            If surf Is Nothing OrElse surf.Length < 2 Then Return Math.Max(Beff, 0)
            If Hmo <= 0 Then Return Math.Max(Beff, 0)

            ' Surface elevation range
            Dim Zup As Double = ELW + RuTop
            Dim Zdown As Double

            Dim Xslope_start As Double
            Dim Xslope_end As Double

            If waveDirection = -1 Then
                ' Right side wave
                Dim Zrock As Double = ELW - surf(0).Y
                ' Example: ELW = 5 and Hmo = 2 with surf(0).Y = 0 give Zrock = 5, Hrock = 3 and
                ' Zdown = 2; with surf(0).Y = 3.5 instead, Hrock = 1.5 and Zdown = 3.5, the ground
                ' itself.
                Dim Hrock As Double = Math.Min(1.5 * Hmo, Zrock)
                Dim myStep As Double = ELW - Hrock
                Zdown = myStep

                ' When no segment crosses the target elevation, the crossing helpers return NaN,
                ' and each NaN is replaced by an end point of the polyline, so distance stays
                ' finite.
                Xslope_start = FindIntersectionFromLeft(surf, Zdown)
                If Double.IsNaN(Xslope_start) Then Xslope_start = surf(0).X

                Xslope_end = FindIntersectionFromLeft(surf, Zup)
                If Double.IsNaN(Xslope_end) Then Xslope_end = surf(surf.Length - 1).X
            Else
                ' Left side wave
                Dim Zrock As Double = ELW - surf(surf.Length - 1).Y
                Dim Hrock As Double = Math.Min(1.5 * Hmo, Zrock)
                Dim myStep As Double = ELW - Hrock
                Zdown = myStep

                Xslope_start = FindIntersectionFromRight(surf, Zdown)
                If Double.IsNaN(Xslope_start) Then Xslope_start = surf(surf.Length - 1).X
                Xslope_end = FindIntersectionFromRight(surf, Zup)
                If Double.IsNaN(Xslope_end) Then Xslope_end = surf(0).X
            End If
            ' Abs makes the result independent of which crossing lies further left, as the report
            ' text max - min also shows.
            Dim distance As Double = Math.Abs(Xslope_end - Xslope_start)

            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual("x", "slope.start", Math.Round(Xslope_start, 3), MyI.UnitL & " at water depth 1.5 Hmo, limited by ground surface= " & Math.Round(Zdown, 3))
                MyXML.Add_SimpleEqual("x", "slope.end", Math.Round(Xslope_end, 3), MyI.UnitL & " at wave height ELw + Ru = " & Math.Round(Zup, 3))
                MyXML.Add_TwoParameterSubtract("Total", "distance", "max(Xslope.start, Xslope.end)", "", "min(Xslope.start, Xslope.end)", "", Math.Round(distance, 3), MyI.UnitL & " Rock manual")
            End If

            ' distance is never negative, so L is at least 0 even when Beff is negative.
            Dim L = Math.Max(distance, Beff)

            If MyXML IsNot Nothing Then
                MyXML.Add_TwoParameterMaxComma("L", "slope", "Total", "distance", "B", "eff", Math.Round(L, 3), MyI.UnitL)
            End If

            Return L

        End Function
        ' Existing helper: Find X where a polyline crosses a given Y, starting from the left.
        Public Shared Function FindIntersectionFromLeft(surf As Dpoint(), targetY As Double) As Double
            ' Scans the segments in array order and returns the first crossing found, so on a
            ' surface that crosses targetY several times only the one nearest index 0 counts. An
            ' array with fewer than two points never enters the loop and gives NaN.
            For i As Integer = 0 To surf.Length - 2
                Dim p0 As Dpoint = surf(i)
                Dim p1 As Dpoint = surf(i + 1)
                ' Near-flat segments are skipped to avoid dividing by a tiny rise; a segment lying
                ' exactly on targetY therefore yields no crossing.
                If Math.Abs(p1.Y - p0.Y) < 0.000001 Then Continue For
                If (p0.Y <= targetY AndAlso p1.Y >= targetY) OrElse (p0.Y >= targetY AndAlso p1.Y <= targetY) Then
                    ' Linear interpolation along the segment: p0 = (0, 0), p1 = (4, 2) and targetY
                    ' = 1 give X = 0 + 1 * 4 / 2 = 2.
                    Return p0.X + (targetY - p0.Y) * (p1.X - p0.X) / (p1.Y - p0.Y)
                End If
            Next
            ' NaN signals no crossing; callers test for it with Double.IsNaN.
            Return Double.NaN
        End Function
        ' Existing helper: Find X where a polyline crosses a given Y, starting from the left.
        Public Shared Function FindIntersectionFromLeft(surf As List(Of Dpoint), targetY As Double) As Double
            ' Same search as the array overload above, for a List(Of Dpoint).
            For i As Integer = 0 To surf.Count - 2
                Dim p0 As Dpoint = surf(i)
                Dim p1 As Dpoint = surf(i + 1)
                If Math.Abs(p1.Y - p0.Y) < 0.000001 Then Continue For
                If (p0.Y <= targetY AndAlso p1.Y >= targetY) OrElse (p0.Y >= targetY AndAlso p1.Y <= targetY) Then
                    Return p0.X + (targetY - p0.Y) * (p1.X - p0.X) / (p1.Y - p0.Y)
                End If
            Next
            Return Double.NaN
        End Function
        ' Existing helper: Find X where a polyline crosses a given Y, starting from the right.
        Public Shared Function FindIntersectionFromRight(surf As Dpoint(), targetY As Double) As Double
            ' Walks the segments backward from the last point, with p0 as the later point. The
            ' first crossing returned is therefore the one nearest the end of the array.
            For i As Integer = surf.Length - 1 To 1 Step -1
                Dim p0 As Dpoint = surf(i)
                Dim p1 As Dpoint = surf(i - 1)
                If Math.Abs(p1.Y - p0.Y) < 0.000001 Then Continue For
                If (p0.Y <= targetY AndAlso p1.Y >= targetY) OrElse (p0.Y >= targetY AndAlso p1.Y <= targetY) Then
                    ' The interpolation is symmetric in p0 and p1, so reversing the walk changes
                    ' only which crossing is found first, not the X computed on a given segment.
                    Return p0.X + (targetY - p0.Y) * (p1.X - p0.X) / (p1.Y - p0.Y)
                End If
            Next
            Return Double.NaN
        End Function
        ' Existing helper: Find X where a polyline crosses a given Y, starting from the right.
        Public Shared Function FindIntersectionFromRight(surf As List(Of Dpoint), targetY As Double) As Double
            For i As Integer = surf.Count - 1 To 1 Step -1
                Dim p0 As Dpoint = surf(i)
                Dim p1 As Dpoint = surf(i - 1)
                If Math.Abs(p1.Y - p0.Y) < 0.000001 Then Continue For
                If (p0.Y <= targetY AndAlso p1.Y >= targetY) OrElse (p0.Y >= targetY AndAlso p1.Y <= targetY) Then
                    Return p0.X + (targetY - p0.Y) * (p1.X - p0.X) / (p1.Y - p0.Y)
                End If
            Next
            Return Double.NaN
        End Function

        ''' <summary>
        ''' Returns the angle in radians of the first segment, in array order, whose X range
        ''' contains targetX. It returns NaN if that segment is vertical or if no segment spans
        ''' targetX.
        ''' </summary>
        Private Shared Function FindSlopeAngleFromLeft(surf As Dpoint(), targetX As Double) As Double
            For i As Integer = 0 To surf.Length - 2
                Dim p0 As Dpoint = surf(i)
                Dim p1 As Dpoint = surf(i + 1)
                If (p0.X <= targetX AndAlso p1.X >= targetX) OrElse (p0.X >= targetX AndAlso p1.X <= targetX) Then
                    Dim dx As Double = p1.X - p0.X
                    Dim dy As Double = p1.Y - p0.Y
                    If Math.Abs(dx) < 0.000001 Then Return Double.NaN
                    ' Upward to the right gives a positive angle; Atan keeps the result within
                    ' plus or minus pi/2.
                    Return Math.Atan(dy / dx)
                End If
            Next
            Return Double.NaN
        End Function


        ''' <summary>
        ''' Walking backward negates both dx and dy, so dy/dx and the angle are the same as in the
        ''' forward scan. Only the segment picked at a shared vertex can differ.
        ''' </summary>
        Private Shared Function FindSlopeAngleFromRight(surf As Dpoint(), targetX As Double) As Double
            For i As Integer = surf.Length - 1 To 1 Step -1
                Dim p0 As Dpoint = surf(i)
                Dim p1 As Dpoint = surf(i - 1)
                If (p0.X <= targetX AndAlso p1.X >= targetX) OrElse (p0.X >= targetX AndAlso p1.X <= targetX) Then
                    Dim dx As Double = p1.X - p0.X
                    Dim dy As Double = p1.Y - p0.Y
                    If Math.Abs(dx) < 0.000001 Then Return Double.NaN
                    Return Math.Atan(dy / dx)
                End If
            Next
            Return Double.NaN
        End Function

        '--------------------------------------------------
        'TAW horizontal berm length Lberm
        '--------------------------------------------------
        Public Shared Function ComputeLberm_TAW(surf As Dpoint(), ELW As Double, Hmo As Double, waveDirection As Integer, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' With no usable surface or wave height, the berm length is 0 rather than a fallback
            ' width.
            If surf Is Nothing OrElse surf.Length < 2 Then Return 0
            If Hmo <= 0 Then Return 0

            ' NaN here means no segment is flat enough to count as a berm, which also gives a berm
            ' length of 0.
            Dim zCenter As Double = FindHorizontalBermCenter(surf, ELW, waveDirection)

            If Double.IsNaN(zCenter) Then Return 0

            ' The berm band spans one Hmo on each side of the berm elevation; for example, a
            ' centre of 4 and Hmo = 1 give 3 to 5.
            Dim zMin As Double = zCenter - Hmo
            Dim zMax As Double = zCenter + Hmo

            Dim bermX1 As Double
            Dim bermX2 As Double

            ' Same end-selection rule as ComputeLslope_TAW: -1 searches from the first point, and
            ' any other value searches from the last.
            If waveDirection = -1 Then
                bermX1 = FindIntersectionFromLeft(surf, zMin)
                bermX2 = FindIntersectionFromLeft(surf, zMax)
                If Double.IsNaN(bermX1) Then bermX1 = surf(0).X
                If Double.IsNaN(bermX2) Then bermX2 = surf(surf.Length - 1).X
            Else
                bermX1 = FindIntersectionFromRight(surf, zMin)
                bermX2 = FindIntersectionFromRight(surf, zMax)
                If Double.IsNaN(bermX1) Then bermX1 = surf(surf.Length - 1).X
                If Double.IsNaN(bermX2) Then bermX2 = surf(0).X
            End If

            ' Abs keeps Lberm non-negative, whatever order the two crossings come in.
            Dim Lberm As Double = Math.Abs(bermX2 - bermX1)

            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual("x", "berm.start", Math.Round(bermX1, 3), MyI.UnitL & " at berm center - Hmo= " & Math.Round(zMin, 3))
                MyXML.Add_SimpleEqual("x", "berm.end", Math.Round(bermX2, 3), MyI.UnitL & " at berm center + Hmo = " & Math.Round(zMax, 3))
                MyXML.Add_TwoParameterSubtract("L", "berm", "max(Xberm.start, Xberm.end)", "", "min(Xberm.start, Xberm.end)", "", Math.Round(Lberm, 3), MyI.UnitL & " Rock manual")
            End If

            Return Lberm
        End Function

        ''' <summary>
        ''' Scores every segment flatter than 1:horizontalSlopeLimit (run over rise) and returns the
        ''' mid-elevation of the best one, or NaN if none qualifies. The score rewards both flatness
        ''' and nearness to ELW.
        ''' </summary>
        Private Shared Function FindHorizontalBermCenter(surf As Dpoint(),
                                                     ELW As Double,
                                                     waveDirection As Integer,
                                                     Optional horizontalSlopeLimit As Double = 20) As Double

            Dim bestZ As Double = Double.NaN
            Dim bestScore As Double = Double.MinValue

            For i As Integer = 0 To surf.Length - 2

                Dim p0 As Dpoint = surf(i)
                Dim p1 As Dpoint = surf(i + 1)

                Dim dx As Double = p1.X - p0.X
                Dim dy As Double = p1.Y - p0.Y

                Dim slopeDeg As Double
                ' Despite its name, slopeDeg holds run over rise, not degrees. A vertical segment
                ' gets 0 and is always rejected below, and an exactly flat one gets infinity.
                If Math.Abs(dx) < 0.000001 Then
                    slopeDeg = 0
                Else
                    Dim ratio As Double = dy / dx
                    If Math.Abs(ratio) < 0.000001 Then
                        slopeDeg = Double.PositiveInfinity ' almost perfectly horizontal
                    Else
                        slopeDeg = 1 / Math.Abs(ratio)
                    End If
                End If

                ' With the default limit of 20, a 1:10 segment is skipped and a 1:25 segment is
                ' kept.
                If slopeDeg < horizontalSlopeLimit Then Continue For

                Dim zCenter As Double = (p0.Y + p1.Y) / 2

                ' prefer berms physically closest to water
                Dim verticalFactor As Double = 1 / (1 + Math.Abs(zCenter - ELW))
                ' Flatness is capped at 1 from 1:50 upward, and infinity for a flat segment also
                ' becomes 1.
                Dim horizontalFactor As Double = Math.Min(slopeDeg / 50, 1)

                Dim score As Double = verticalFactor * horizontalFactor

                ' Strict comparison keeps the earlier segment on a tie. For example, a 1:25
                ' segment 1 m from ELW scores 0.5 * 0.5 = 0.25, exactly matching a flat segment 3
                ' m away (0.25 * 1).
                If score > bestScore Then
                    bestScore = score
                    bestZ = zCenter
                End If

            Next

            ' Still NaN when every segment was rejected, because bestZ is only set inside the
            ' loop.
            Return bestZ

        End Function

        ''' <summary>
        ''' Sums the horizontal projection of every segment steeper than 1:15 that lies within the
        ''' band from ELW - 2 Hmo to ELW + max(RuTop, 0). The sum is then raised to at least Bb and
        ''' capped at a quarter of the deep-water wavelength.
        ''' </summary>
        Public Shared Function WaveRunUp_ComputeLslope_C683(
    surf As Dpoint(),
    ELW As Double,
    Hmo As Double,
    Tm1_0 As Double,
    RuTop As Double,
    Bb As Double) As Double

            If surf Is Nothing OrElse surf.Length < 2 Then
                Return Math.Max(Bb, 0)
            End If

            ' A non-positive period is rejected here as well, since the wavelength cap below
            ' depends on it.
            If Hmo <= 0 OrElse Tm1_0 <= 0 Then
                Return Math.Max(Bb, 0)
            End If

            ' Relevant wave-run-up band
            Dim zLow As Double = ELW - 2 * Hmo
            ' A negative RuTop is treated as 0, so the band always reaches at least the water
            ' level.
            Dim zHigh As Double = ELW + Math.Max(RuTop, 0)
            Dim Lslope_mod As Double = 0.0

            For i As Integer = 0 To surf.Length - 2

                Dim p0 As Dpoint = surf(i)
                Dim p1 As Dpoint = surf(i + 1)

                ' Vertical overlap with relevant band
                Dim yMin As Double = Math.Min(p0.Y, p1.Y)
                Dim yMax As Double = Math.Max(p0.Y, p1.Y)

                ' Segments lying wholly above or below the band add nothing; one touching its edge
                ' still passes.
                If yMax < zLow OrElse yMin > zHigh Then
                    Continue For
                End If

                Dim dx As Double = p1.X - p0.X
                Dim dy As Double = p1.Y - p0.Y

                ' Too-horizontal portions do not contribute
                Dim slopeDeg As Double
                If Math.Abs(dx) < 0.000000000001 Then
                    slopeDeg = 0
                Else
                    Dim ratio As Double = dy / dx
                    If Math.Abs(ratio) < 0.000000000001 Then
                        slopeDeg = Double.PositiveInfinity
                    Else
                        slopeDeg = 1 / Math.Abs(ratio)
                    End If
                End If

                ' Segments with a run over rise of 15 or more, 1:15 or flatter, are skipped, so only
                ' steeper segments add to the length; vertical segments get 0 above and add no
                ' horizontal length.
                If slopeDeg >= 15 Then
                    Continue For
                End If

                ' Clip segment to relevant horizontal band and sum horizontal projection
                Dim q0 As Dpoint = p0
                Dim q1 As Dpoint = p1

                If q0.Y < zLow OrElse q0.Y > zHigh Then
                    ' Each end point outside the band is moved along the segment to the band edge
                    ' it overshoots, through InterpY, so only the portion inside the band adds
                    ' length.
                    q0 = InterpY(p0, p1, Math.Max(zLow, Math.Min(zHigh, q0.Y)))
                End If
                If q1.Y < zLow OrElse q1.Y > zHigh Then
                    q1 = InterpY(p0, p1, Math.Max(zLow, Math.Min(zHigh, q1.Y)))
                End If

                Lslope_mod += Math.Abs(q1.X - q0.X)

            Next

            ' Minimum meaningful slope length
            Dim Lm10 As Double = 9.81 * Tm1_0 * Tm1_0 / (2 * Math.PI)
            ' Lm10 = 9.81 T² / (2 pi); for T = 8, Lm10 ≈ 99.92 and Ldeep ≈ 24.98.
            Dim Ldeep As Double = 0.25 * Lm10

            ' The cap is applied after the floor, so a Bb larger than Ldeep is still cut back to
            ' Ldeep. The early returns above bypass the cap.
            Lslope_mod = Math.Max(Lslope_mod, Bb)
            Lslope_mod = Math.Min(Lslope_mod, Ldeep)

            Return Lslope_mod

        End Function


        ''' <summary>
        ''' Combines the height factor kh and the width factor kb into gamma_b. With no berm, kb = 0
        ''' and the result is 1, meaning no reduction.
        ''' </summary>
        Public Shared Function WaveRunUp_gamma_Berm(
            ByRef berm As WaveAnalysisSettings.BermResult,
            ByRef Lberm As Double,
            ByRef Hmo As Double,
            ByRef Ru2percent As Double,
            ByRef MyXML As MOD_XmlResults.MyXML_Result,
            ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            ' CALCULATE BERM FACTORS
            Dim kh As Double = WaveRunUp_kHBerm_C683(berm, Hmo, Ru2percent, MyXML, MyI)
            Dim kb As Double = WaveRunUp_kBBerm(berm, Lberm, MyXML, MyI)

            ' Example: kb = 0.5 and kh = 0.2 give 1 - 0.5 * 0.8 = 0.6. Likewise, kh = 1 gives 1
            ' for any kb.
            Dim gamma_B As Double = 1 - kb * (1 - kh)

            gamma_B = Math.Min(gamma_B, 1)
            ' The result is kept within 0.6 to 1; for instance, kb = 1 and kh = 0 would give 0 but
            ' are raised to 0.6.
            gamma_B = Math.Max(gamma_B, 0.6)

            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual(GREEK_GAMMA, "b", "1 - kb  (1 - kh) = " & Math.Round(gamma_B, 3), " from 0.6 to 1.0")
            End If

            Return gamma_B


        End Function

        ''' <summary>
        ''' Returns B_eff / Lberm within 0 to 1, or 0 when there is no berm or no berm length.
        ''' </summary>
        Public Shared Function WaveRunUp_kBBerm(
        berm As WaveAnalysisSettings.BermResult,
        Lberm As Double,
        ByRef MyXML As MOD_XmlResults.MyXML_Result,
        ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            ' No berm
            If Not (berm.HasBerm) Then Return 0.0

            ' Zero berm length
            If Lberm <= 0 Then Return 0.0

            ' Use the traveled effective berm length B_eff
            ' Do NOT use B_eta here, because B_eta is superbermcrest diagnostic.
            Dim Beff As Double = berm.B_eff
            ' Clamping Beff to 0..Lberm already keeps the ratio within 0..1; the reported B_b is
            ' this clamped width.
            If Beff < 0 Then Beff = 0
            If Beff > Lberm Then Beff = Lberm

            ' Example: Beff = 6 and Lberm = 10 give 0.6; Beff = 12 is cut to 10 and gives 1.
            Dim ratio As Double = Beff / Lberm
            If ratio < 0.0 Then ratio = 0.0
            If ratio > 1.0 Then ratio = 1.0

            If MyXML IsNot Nothing Then
                MyXML.Add_TwoParameterMinComma("B", "b", "B", "eff.berm", "L", "berm", Math.Round(Beff, 3), MyI.UnitL)
                MyXML.Add_FractionSimple("k", "b", "B", "b", "L", "berm", Math.Round(ratio, 3), " berm factor Eq. 5.17, but limited to 1")
            End If

            Return ratio

        End Function


        ''' <summary>
        ''' Returns kh from the berm's relative height |z_rel|, scaled by Ru2PercentSmooth when
        ''' z_rel is 0 or above and by 2 Hmo when it is below.
        ''' </summary>
        Public Shared Function WaveRunUp_kHBerm_C683(
        berm As WaveAnalysisSettings.BermResult,
        Hmo As Double,
        Ru2PercentSmooth As Double, ' already scaled for berm height
        ByRef MyXML As MOD_XmlResults.MyXML_Result,
        ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            '  No berm
            If Not (berm.HasBerm) Then Return 0.0

            ' Protection against unreasonable inputs
            If Hmo <= 0.0 Then Return 0.0

            ' A non-positive run-up would make the superberm scale zero or negative, so it returns
            ' 0 before any division.
            If Ru2PercentSmooth <= 0.0 Then Return 0.0

            ' --- Relative berm height
            ' the sigle point at z_surf can cause uncorrect rel. height compared to manual
            Dim zrel_safe As Double = Math.Abs(berm.z_rel)
            Dim ratio As Double
            Dim kh As Double
            Dim MyDZ As Double
            ' Both branches cap the ratio at 1, so 0.5 - 0.5 cos(pi ratio) runs from 0 at the
            ' water level to 1 at the scale distance or beyond.
            If berm.z_rel >= 0 Then
                ' superberm
                MyDZ = Ru2PercentSmooth
                ratio = Math.Min(zrel_safe / MyDZ, 1.0)
                ' Example: z_rel = 0.5 and Ru2PercentSmooth = 2 give ratio 0.25 and kh = 0.5 - 0.5
                ' * 0.7071 ≈ 0.146.
                kh = 0.5 - 0.5 * Math.Cos(Math.PI * ratio)
                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleEqual("DZ", "rel.berm", Math.Round(zrel_safe, 3), MyI.UnitL)
                    MyXML.Add_FractionSimple("rat", "h", "DZ", "", "R", "u2%smooth", Math.Round(ratio, 3), " ")
                    MyXML.Add_SimpleEqual("K", "h", "0.5 - 0.5 cos(" & GREEK_PI & " rat1) = " & Math.Round(kh, 3), " Eq. 5.18 Rock manual")
                End If
            Else
                ' subberme properly usue the relative height depth of the berm bermcrest-ELW
                MyDZ = 2 * Hmo
                ' Example: z_rel = -1 and Hmo = 2 give a scale of 4, ratio 0.25 and, again, kh ≈
                ' 0.146.
                ratio = Math.Min(zrel_safe / MyDZ, 1.0)
                kh = 0.5 - 0.5 * Math.Cos(Math.PI * ratio)
                If MyXML IsNot Nothing Then
                    MyXML.Add_FractionSimple("rat", "h", "DZ", "", "2 H", "mo", Math.Round(ratio, 3), " ")
                    MyXML.Add_SimpleEqual("K", "h", "0.5 - 0.5 cos(" & GREEK_PI & " rat1) = " & Math.Round(kh, 3), " Eq. 5.18 Rock manual")
                End If
            End If

            ' Apply limits
            If kh < 0 Then
                kh = 0
                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleEqual("K", "h", "0", " liming value")
                End If
            End If
            If kh > 1 Then
                kh = 1
                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleEqual("K", "h", "1", " liming value")
                End If
            End If

            Return kh

        End Function

        ''' <summary>
        ''' Builds the BermResult for the wave side. If SingleStageSurfaceAlpha returns True, only
        ''' the main surface angle is stored and HasBerm is False. Otherwise the full berm geometry
        ''' comes from ComputeBermInputs, using the stage's left and right surfaces and water
        ''' levels.
        ''' </summary>
        Public Shared Function WaveRunUpSetBermDimensions(ByRef ST As MOD_StageClass.Stage, ByRef g As Double, ByRef MyWaveSide As Integer, ByRef Hmo As Double, ByRef Tm1_0 As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result) As BermResult

            'Set berm position and main sted slope wave side
            Dim MyAlpha As Double
            Dim mybol As Boolean = True
            Dim berm As New BermResult

            ' -1 reads the right-side surface and 1 the left. Any other value calls neither, so
            ' mybol stays True and the angle stays at 0 with no berm.
            Select Case MyWaveSide
                Case = -1 'use right because is on left
                    mybol = MOD_DeepCalculator.SingleStageSurfaceAlpha(MyAlpha, ST, True)
                Case = 1 'User left side because wall on the right side
                    mybol = MOD_DeepCalculator.SingleStageSurfaceAlpha(MyAlpha, ST, False)
            End Select
            ' the convention for surface aloha is angle over horizontal
            MyAlpha = MyAlpha * -1
            ' A True return from SingleStageSurfaceAlpha is the no-berm case here; the negated
            ' angle is kept as AlphaMain.
            If mybol Then
                berm.HasBerm = False
                berm.AlphaMain = MyAlpha
                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleEqual("Surface angle " & GREEK_ALPHA, "sur", Math.Round(Mod_Math.DEG(berm.AlphaMain), 3), " deg")
                End If
            Else
                Dim WL As Double = ST.Water.Z
                Dim WR As Double = ST.Water.Zexc

                ' WL and WR start from the stage's two water elevations and are passed on to
                ' GetLeftRightWaterElev before they are used.
                ST.GetLeftRightWaterElev(WL, WR, ST.GetSurfaceELleftX)
                berm = WaveAnalysisSettings.ComputeBermInputs(ST.SurfaceL, ST.SurfaceR, WL, WR, Hmo, Tm1_0, MyWaveSide, ST.WallBottomActive, g, MyXML, MyI)
                ' HasBerm is set after ComputeBermInputs returns, so it is True in this branch
                ' whatever that call filled in.
                berm.HasBerm = True
                If MyXML IsNot Nothing Then
                    MyXML.Add_SimpleEqual("Berm found on wave side main " & GREEK_ALPHA, "sur", Math.Round(Mod_Math.DEG(berm.AlphaMain), 3), " deg")
                    MyXML.Add_SimpleEqual("Berm B", "eff", Math.Round(berm.B_eff, 3), MyI.UnitL)
                    MyXML.Add_SimpleEqual("Mean berm elevation Z", "berm", Math.Round(berm.z_berm, 3), MyI.UnitL)
                    MyXML.Add_SimpleEqual("Foreslope percent p", "slope", Math.Round(berm.ForeshoreSlopePct, 3), "%")
                End If
            End If

            ' In the berm branch, the returned object is the one from ComputeBermInputs, not the
            ' empty one created at the start.
            Return berm

        End Function


    End Class

End Module
