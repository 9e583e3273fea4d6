' Derives equivalent berm and slope inputs for wave runup and impact calculations from a
' piecewise-linear ground profile on the wave-facing side. ComputeBermInputs picks the left or
' right profile and builds an elevation window around the water level from Hmo. It then runs the
' profile through the private helpers, which find the water-line crossing, extract and clip
' segments to the window, take slope ratios and interpolate. Flat-enough segments in the window
' are scored by closeness to the water level, and the best one becomes the berm, capped by a
' quarter of the deep-water wavelength. The foreshore slope and a length-weighted seaward slope
' angle are filled too, and intermediate values go to the XML report when one is supplied.
Imports System.Math
Imports HelixPile.Mod_Math
Partial Module MOD_WavePressures


    Partial Public Class WaveAnalysisSettings


        Public Shared Function ComputeBermInputs(
    SurfaceL() As Dpoint,
    SurfaceR() As Dpoint,
    ELW_Left As Double,
    ELW_Right As Double,
    Hmo As Double,
    Tm1_0 As Double,
    WaveDirection As Integer,
ByVal Stage_WallBottomActive As Double,
ByRef g As Double,
ByRef MyXML As MOD_XmlResults.MyXML_Result,
ByRef MyI As MODprojectInfo.ProjectInformation
) As BermResult

            ' ===== Selección lado activo =====
            Dim surf As Dpoint()
            Dim ELW As Double
            Dim elw_edge As Dpoint
            ' A direction of -1 uses the left profile; any other value, including 0, uses the
            ' right profile.
            If WaveDirection = -1 Then
                surf = SurfaceL : ELW = ELW_Left : elw_edge = SurfaceL(UBound(SurfaceL))
            Else
                surf = SurfaceR : ELW = ELW_Right : elw_edge = SurfaceR(0)
            End If

            ' ===== Ventana de búsqueda en elevación =====
            Dim y_low As Double = ELW - 1.5 * Hmo
            ' The lower bound is raised to the outer edge elevation, which is the first point for
            ' a negative direction and the last point otherwise. Example: ELW 2 and Hmo 2 give -1,
            ' and an edge at 0.5 lifts it to 0.5.
            y_low = Max(y_low, If(WaveDirection < 0, surf(0).Y, surf(surf.GetUpperBound(0)).Y))
            Dim y_high As Double = ELW + 1.6 * Hmo
            Dim x_swl = FindSWLCrossingX(surf, ELW)

            ' All report output is skipped when no XML result is passed, and MyI is read only
            ' inside these blocks.
            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleText("Calculate equivalent berm dimensions for wave runup and impact force calculations:")

                MyXML.Add_TwoParameterSubtract("y", "low", "EL", "water", "1.5 H", "mo", Math.Round(y_low, 3), MyI.UnitL & " but not below edge elevation")
                MyXML.Add_TwoParameterAdd("y", "high", "EL", "water", "1.6 H", "mo", Math.Round(y_high, 3), MyI.UnitL & " rough estimate")
                MyXML.Add_SimpleEqual("x", "swl", Math.Round(x_swl, 3), MyI.UnitL & " intersection x to surface for water elevation")
            End If

            ' ===== 1) Tramos relevantes (intersección con ventana) =====
            Dim segs = ExtractWindowSegments(surf, y_low, y_high) ' Lista de (p1,p2) que cortan
            ' ===== 2) Por tramo: pendiente S, proyección horizontal Lh, peso Wgt y yc =====
            Dim items As New List(Of Tuple(Of Double, Double, Double)) ' (Lh, yc, Wgt)
            For Each seg In segs
                Dim S As Double
                Dim Lh As Double
                ' Sloped segments get a run/rise ratio and a horizontal length clipped to the
                ' window. Level segments are given S = 1000 and keep their full width.
                If seg.Item1.Y <> seg.Item2.Y Then
                    S = SlopeRatio(seg.Item1, seg.Item2) ' S=1/|tanθ|
                    Lh = HorizontalLength(seg.Item1, seg.Item2, y_low, y_high)
                Else
                    S = 1000
                    Lh = Math.Abs(seg.Item2.X - seg.Item1.X)
                End If

                ' Zero length comes from a vertical segment or one that only touches the window at
                ' a point.
                If Lh <= 0 Then Continue For
                Dim yc = 0.5 * (seg.Item1.Y + seg.Item2.Y)

                Dim Lh_b As Double = 0
                ' Only slopes of 1:9 or flatter count as berm width: 1:15 or flatter counts fully,
                ' and between 1:9 and 1:15 a linear share counts. Example: S = 12 gives (12-9)/6 =
                ' 0.5, so a run of 4 contributes 2. Steeper segments are dropped, including
                ' vertical ones, whose S is 0.
                If S >= 15 Then
                    Lh_b = Lh : ' plano (1, 15)
                ElseIf S >= 9 Then
                    Lh_b = (S - 9) / 6 : ' rampa (0,1) para S∈[9,15]
                    Lh_b = Math.Max(0, Math.Min(1, Lh_b))
                    Lh_b *= Lh
                Else
                    Continue For
                End If
                ' A midpoint 0.5 from the water level scores 1/1.5 ≈ 0.67, and one exactly at it
                ' scores 1.
                Dim Wgt = 1 / (1 + Abs(yc - ELW)) '1/(1+|yc-ELW|)
                items.Add(Tuple.Create(Lh_b, yc, Wgt))
            Next

            ' ===== 3) Seleccionar la berma más cerca a elw =====
            Dim BR As New BermResult
            ' When no segment qualifies, HasBerm stays False and the berm fields keep their
            ' defaults. The slope fields below are filled in either case.
            BR.HasBerm = False
            If items.Count > 0 Then
                ' Sorting by descending weight puts the segment whose midpoint is nearest the
                ' water level first. Only that one segment's width and midpoint are used, and
                ' other widths are not added.
                items.Sort(Function(a, b) b.Item3.CompareTo(a.Item3))
                Dim best = items(0)
                Dim B_eff As Double = best.Item1
                Dim z_berm1 As Double = best.Item2


                'limite B_eff 0.25*L0
                Dim Lp = g * Tm1_0 * Tm1_0 / (2 * PI)
                Dim Bmax = 0.25 * Lp
                If B_eff > Bmax Then B_eff = Bmax

                If MyXML IsNot Nothing Then
                    MyXML.Add_FractionTwoByOne("L", "0", "g", "", "", "T", "m1_0", "2", "2" & Mod_Math.GREEK_PI, "", "", Math.Round(Lp, 3), MyI.UnitL)
                    MyXML.Add_TwoParameterMultiply("L", "cap", "0.25", "", "L", "0", Math.Round(Bmax, 3), MyI.unitL)
                End If

                BR.B_eff = B_eff
                ' Relative width falls back to 0 for a non-positive Hmo. z_rel is positive when
                ' the berm midpoint lies above the water level.
                BR.B_rel = If(Hmo > 0, B_eff / Hmo, 0.0)
                BR.z_berm = z_berm1
                BR.z_rel = z_berm1 - ELW
                BR.HasBerm = True
            End If

            ' ===== 4) Pendiente del foreshore y ángulo principal =====
            BR.ForeshoreSlopePct = 100.0 * Math.Abs(LocalSlopeAroundX(surf, x_swl, EstimateWindowX(Hmo, surf)))

            ' The angle is in radians, from the arctangent of a mean gradient taken from the outer
            ' edge up to the water level.
            BR.AlphaMain = EstimateMainSeawardSlopeAngle(surf, y_low, ELW, WaveDirection)


            Return BR
        End Function


        ' --- Cruce de la superficie con el nivel de agua (x en ELW) ---
        Private Shared Function FindSWLCrossingX(surf() As Dpoint, ELW As Double) As Double
            ' Scans from index 0 whatever the wave direction, so on a profile that crosses the
            ' level several times the crossing nearest the first point wins. Endpoints at 0 and 4
            ' with ELW 1 give f = 0.25.
            For i As Integer = 0 To UBound(surf) - 1
                Dim y1 = surf(i).Y, y2 = surf(i + 1).Y
                If (y1 - ELW) * (y2 - ELW) <= 0 Then
                    Dim f As Double = 0
                    Dim dy = (y2 - y1)
                    ' A segment lying exactly on ELW leaves f at 0 and returns its first x.
                    If Abs(dy) > 0 Then f = (ELW - y1) / dy
                    Return surf(i).X + f * (surf(i + 1).X - surf(i).X)
                End If
            Next
            ' Si no hay cruce exacto, usar el punto más cercano en Y
            Dim kMin As Integer = 0
            Dim dMin As Double = Double.MaxValue
            ' This fallback applies when the whole profile lies above or below ELW. The strict
            ' comparison keeps the first point on ties.
            For i As Integer = 0 To UBound(surf)
                Dim d = Math.Abs(surf(i).Y - ELW)
                If d < dMin Then : dMin = d : kMin = i : End If
            Next
            Return surf(kMin).X
        End Function
        Private Shared Function ExtractWindowSegments(surf As Dpoint(), y_low As Double, y_high As Double) As List(Of Tuple(Of Dpoint, Dpoint))
            Dim segs As New List(Of Tuple(Of Dpoint, Dpoint))
            For i As Integer = 0 To surf.Length - 2
                Dim p1 = surf(i), p2 = surf(i + 1)
                If SegmentIntersectsYBand(p1, p2, y_low, y_high) Then
                    segs.Add(Tuple.Create(p1, p2))
                End If
            Next
            Return segs
        End Function

        Private Shared Function SegmentIntersectsYBand(p1 As Dpoint, p2 As Dpoint, y1 As Double, y2 As Double) As Boolean
            Dim ymin = Math.Min(p1.Y, p2.Y)
            Dim ymax = Math.Max(p1.Y, p2.Y)
            ' Bounds are inclusive, so a segment that only touches y_low or y_high still counts.
            Return Not (ymax < y1 OrElse ymin > y2)
        End Function

        ' Longitud horizontal del tramo recortada a [y_low, y_high]
        Private Shared Function HorizontalLength(p1 As Dpoint, p2 As Dpoint, y_low As Double, y_high As Double) As Double
            Dim a = p1, b = p2
            ' Si ambos fuera por el mismo lado, 0
            If (a.Y < y_low AndAlso b.Y < y_low) OrElse (a.Y > y_high AndAlso b.Y > y_high) Then Return 0
            ' Recorte a las horizontales
            Dim qa = a, qb = b
            ' Each endpoint outside the window is moved along the segment to the edge it
            ' overshoots. Example: (0,-2) to (10,3) in [-1,2] clips to x = 2 and x = 8, giving 6.
            If qa.Y < y_low OrElse qa.Y > y_high Then qa = InterpY(a, b, ClampY(qa.Y, y_low, y_high))
            If qb.Y < y_low OrElse qb.Y > y_high Then qb = InterpY(a, b, ClampY(qb.Y, y_low, y_high))
            Return Math.Abs(qb.X - qa.X)
        End Function

        Private Shared Function ClampY(y As Double, y1 As Double, y2 As Double) As Double
            Return Math.Max(y1, Math.Min(y2, y))
        End Function

        Private Shared Function InterpY(a As Dpoint, b As Dpoint, yT As Double) As Dpoint
            ' A near-level segment has no unique crossing, so the first point's x is kept.
            If Math.Abs(b.Y - a.Y) < 1.0E-12 Then
                Return New Dpoint With {.X = a.X, .Y = yT}
            End If
            Dim t = (yT - a.Y) / (b.Y - a.Y)
            Return New Dpoint With {.X = a.X + t * (b.X - a.X), .Y = yT}
        End Function

        ' Devuelve S = 1/|tanθ| para un segmento


        Private Shared Function SlopeRatio(p1 As Dpoint, p2 As Dpoint) As Double
            Dim dx = p2.X - p1.X
            Dim dy = p2.Y - p1.Y
            ' The caller treats the 0 from a vertical segment as too steep and the infinity from a
            ' level one as fully flat.
            If Math.Abs(dx) < 1.0E-12 Then Return 0 ' muy empinado
            Dim m = dy / dx ' tanθ
            If Math.Abs(m) < 1.0E-12 Then Return Double.PositiveInfinity ' plano
            Return 1.0 / Math.Abs(m) ' S = 1/|tanθ|
        End Function
        Private Shared Function LocalSlopeAroundX(surf() As Dpoint, x0 As Double, Optional windowX As Double = 0.0) As Double
            ' A positive window gives the chord slope between surface heights half a window either
            ' side of x0. If either end falls off the profile, the slope of the segment containing
            ' x0 is used instead.
            If windowX > 0 Then
                Dim xa As Double = x0 - 0.5 * windowX
                Dim xb As Double = x0 + 0.5 * windowX
                Dim ya As Double, yb As Double
                If SurfaceYAtX(surf, xa, ya) AndAlso SurfaceYAtX(surf, xb, yb) Then Return (yb - ya) / (xb - xa)
            End If
            ' Pendiente (dY/dX) del segmento que contiene a x0
            For i As Integer = 0 To surf.Length - 2
                If (surf(i).X <= x0 AndAlso surf(i + 1).X >= x0) OrElse (surf(i).X >= x0 AndAlso surf(i + 1).X <= x0) Then
                    Dim dx = surf(i + 1).X - surf(i).X
                    Dim dy = surf(i + 1).Y - surf(i).Y
                    ' A vertical segment, or an x0 outside every segment, yields 0.
                    If Math.Abs(dx) < 1.0E-12 Then Return 0.0
                    Return dy / dx
                End If
            Next
            Return 0.0
        End Function


        Private Shared Function SurfaceYAtX(surf() As Dpoint, x As Double, ByRef y As Double) As Boolean
            For i As Integer = 0 To surf.Length - 2
                ' The first segment whose x range brackets x wins, in either x order. When x lies
                ' outside every segment, y is left unchanged and False is returned.
                If (surf(i).X <= x AndAlso surf(i + 1).X >= x) OrElse (surf(i).X >= x AndAlso surf(i + 1).X <= x) Then
                    Dim dx = surf(i + 1).X - surf(i).X
                    If Math.Abs(dx) < 1.0E-12 Then
                        y = surf(i).Y
                    Else
                        y = surf(i).Y + (x - surf(i).X) / dx * (surf(i + 1).Y - surf(i).Y)
                    End If
                    Return True
                End If
            Next
            Return False
        End Function

        ' --- 4) Ventana X para anchura horizontal total (fracción de L o 1·Hs) ---
        Private Shared Function EstimateWindowX(Hmo As Double, surf() As Dpoint) As Double
            ' Ventana horizontal alrededor de x_SWL para evaluar slope de rampa
            ' — 2% de la longitud horizontal de la superficie, mínimo 1·Hmo
            Dim xBase As Double = surf(0).X
            ' A profile 200 wide with Hmo 2 gives a window of max(4, 2) = 4.
            Dim Lref As Double = Math.Abs(surf(UBound(surf)).X - xBase) ' proxy de “longitud”
            Return Math.Max(0.02 * Lref, 1.0 * Hmo)
        End Function

        Private Shared Function EstimateMainSeawardSlopeAngle(surf() As Dpoint, yLow As Double, ELW As Double, waveDirection As Integer) As Double
            Dim weightedTan As Double = 0.0
            Dim weightedLen As Double = 0.0
            ' Walks from the outer edge inward, upward from index 0 for a negative direction and
            ' downward from the last index otherwise, so i + step stays in range.
            Dim startIdx As Integer = If(waveDirection < 0, 0, UBound(surf))
            Dim endIdx As Integer = If(waveDirection < 0, UBound(surf) - 1, 1)
            Dim [step] As Integer = If(waveDirection < 0, 1, -1)

            For i As Integer = startIdx To endIdx Step [step]
                Dim p1 As Dpoint = surf(i)
                Dim p2 As Dpoint = surf(i + [step])
                Dim dy As Double = p2.Y - p1.Y
                Dim dx As Double = p2.X - p1.X
                If Math.Abs(dx) < 0.000001 Then Continue For

                Dim yMinSeg As Double = Math.Min(p1.Y, p2.Y)
                Dim yMaxSeg As Double = Math.Max(p1.Y, p2.Y)
                If yMaxSeg < yLow OrElse yMinSeg > ELW Then Continue For

                Dim yIni As Double = Math.Max(yMinSeg, yLow)
                Dim yFin As Double = Math.Min(yMaxSeg, ELW)

                Dim slopeDyDx As Double = dy / dx
                Dim x1 As Double
                Dim x2 As Double
                ' The clipped part's horizontal extent comes from inverting the slope, and a
                ' nearly level segment uses its full width. Example: (0,-3) to (6,0) with yLow -2
                ' and ELW 0 has slope 0.5 and spans x 2 to 6, a length of 4.
                If Math.Abs(slopeDyDx) > 0.000001 Then
                    x1 = p1.X + (yIni - p1.Y) / slopeDyDx
                    x2 = p1.X + (yFin - p1.Y) / slopeDyDx
                Else
                    x1 = Math.Min(p1.X, p2.X)
                    x2 = Math.Max(p1.X, p2.X)
                End If

                Dim lenContrib As Double = Math.Abs(x2 - x1)
                If lenContrib > 0.000001 Then
                    Dim tanAbs As Double = Math.Abs(slopeDyDx)
                    ' Gradients are weighted by horizontal length, so long level stretches pull
                    ' the mean toward zero.
                    weightedTan += tanAbs * lenContrib
                    weightedLen += lenContrib
                End If

                ' The walk stops at the first segment that reaches ELW, on either side.
                If yMaxSeg >= ELW Then Exit For
            Next

            ' If no segment in the band had horizontal extent, the angle is 0.
            If weightedLen > 0.000001 Then
                Dim tanMean As Double = weightedTan / weightedLen
                Return Math.Atan(tanMean)
            End If

            Return 0.0
        End Function
    End Class

End Module
