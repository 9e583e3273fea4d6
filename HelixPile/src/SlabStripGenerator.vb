' Builds the design strips of a footing or pile cap slab, then carries them through moment
' analysis, capacity checks, rebar placement, rebar redesign and pile punching checks. Strips
' through pile positions are made first and sized by GetPileStripWidth; the gaps between them and
' out to the edges are then filled with equal strips, in X and in Y, and everything is merged into
' one list. Rectangular footings use Bx and By directly, while other shapes clip each strip
' against the outline from GeneratePathPTS. CalculateStripsForFooting fills segment results before
' Redesign_FootingReinforcement reads them, and CalculatePunchingZones fills the stage lists that
' CalculatePunchingCapacitiesAndChecks then rates.
Imports HelixPile.CalnotoCad

Module MOD_SlabStripGenerator

    ''' <summary>
    ''' Holds only shared functions and has no fields of its own. State lives in the Footing, strips
    ''' and design objects passed in, plus the project settings read through MOD_3D_Project and
    ''' Project3D.
    ''' </summary>
    Public Class SlabStripGenerator

        ''' <summary>
        ''' Lays strips over a rectangle centred on the local origin, from -Bx/2 to Bx/2 and from
        ''' -By/2 to By/2. The base width is the footing thickness T, raised to PrefWidth when that
        ''' is larger. Without piles, both directions are simply split into equal strips. With
        ''' piles, a strip is centred on each distinct pile X and each distinct pile Y. Filler
        ''' strips then go into gaps wider than a quarter of the base width, and into edge gaps
        ''' wider than CornerTol.
        ''' </summary>
        Public Shared Function GenerateSlabStripsRect(ByRef f As Footing, Optional ByVal PrefWidth As Double = -1) As List(Of SlabStrip)
            ' Strips are kept in creation order, and later steps read out(0) as the first pile
            ' strip, so the order in which strips are appended matters.
            Dim out As New List(Of SlabStrip)()
            'apply wall type footing
            Dim MyBaseWidth As Double = f.T
            ' The default PrefWidth of -1 cannot exceed a positive thickness, so it leaves T in
            ' place. For example, T = 1.5 and PrefWidth = 2 give a base width of 2.
            If PrefWidth > MyBaseWidth Then MyBaseWidth = PrefWidth
            If f.Piles.Count = 0 Then
                ' X-interval strips run along Y from By/2 down to -By/2, and Y-interval strips run
                ' along X, so the footing is covered twice, once per direction.
                out.AddRange(GenerateStripsAtXintervals(-f.Bx / 2, f.Bx / 2, f.By / 2, -f.By / 2, MyBaseWidth))
                out.AddRange(GenerateStripsAtYintervals(-f.By / 2, f.By / 2, -f.Bx / 2, f.Bx / 2, MyBaseWidth))
            Else
                Dim xp As New List(Of Double)
                ' xp holds the distinct pile X positions in ascending order; the strip loops below
                ' rely on that order to place strips from left to right.
                xp = GeneratePileXposList(f)
                Dim iPilesX As New List(Of Integer)
                Dim iPilesY As New List(Of Integer)
                If xp.Count > 0 Then
                    ' Pairs each distinct X with the first pile found at exactly that X, so
                    ' iPilesX(i) is the pile whose width and name describe strip i. The exact
                    ' comparison matches because both values were copied from the same localX
                    ' fields.
                    For i As Integer = 0 To xp.Count - 1
                        For ip As Integer = 0 To f.Piles.Count - 1
                            If f.Piles(ip).localX = xp(i) Then
                                iPilesX.Add(ip)
                                Exit For
                            End If 'test if it is a pile in the same Xpos
                        Next ip
                    Next i
                End If

                Dim yp As New List(Of Double)
                yp = GeneratePileYposList(f)
                If yp.Count > 0 Then
                    For i As Integer = 0 To yp.Count - 1
                        For ip As Integer = 0 To f.Piles.Count - 1
                            ' Same pairing for Y: iPilesY(i) is the first pile lying exactly at
                            ' yp(i).
                            If f.Piles(ip).localY = yp(i) Then
                                iPilesY.Add(ip)
                                Exit For
                            End If 'test if it is a pile in the same Ypos
                        Next ip
                    Next i
                End If

                ' iu is rewritten after each Add, so the pile reference fields below are set on
                ' the strip just appended.
                Dim iu As Integer = -1 'index of the upper strip
                Dim XMIN As Double
                Dim XMAX As Double
                If xp.Count > 0 Then
                    Dim myX As Double = xp(0) 'first element
                    ' The width comes from the representative pile through GetPileStripWidth, so
                    ' it can differ from pile to pile when the width depends on pile diameter.
                    Dim myW As Double = GetPileStripWidth(f, iPilesX(0), MyBaseWidth)
                    Dim myWidth As Double = myW
                    XMIN = (xp(0) - myWidth / 2)
                    ' Clamping keeps the strip inside the footing. With Bx = 6, a pile at -2.8 and
                    ' a width of 1, XMIN = -3.3 becomes -3 while XMAX = -2.3, giving a 0.7-wide
                    ' strip centred at -2.65, off the pile.
                    XMIN = Math.Max(XMIN, -f.Bx / 2)
                    XMAX = (xp(0) + myWidth / 2)
                    XMAX = Math.Min(XMAX, f.Bx / 2) 'stay within the footing
                    'first strip
                    out.Add(GenerateStripAtX(XMIN, XMAX, f.By / 2, -f.By / 2))
                    iu = out.Count - 1
                    out(iu).UsePileRef = True
                    ' Because clamping can move the strip centre off the pile, the pile position
                    ' is kept separately in RefPT, together with the pile index and name.
                    out(iu).RefPT = New Node3D With {.X = f.Piles(iPilesX(0)).localX, .Y = f.Piles(iPilesX(0)).localY}
                    out(iu).PileRefIndex = iPilesX(0)
                    out(iu).PileRefTag = f.Piles(iPilesX(0)).GetPileName()
                    ' Pile X values that do not pass the previous XMAX fall inside the strip
                    ' already made and get no strip of their own.
                    For xP_i As Integer = 1 To xp.Count - 1
                        If xp(xP_i) > XMAX Then
                            myW = GetPileStripWidth(f, iPilesX(xP_i), MyBaseWidth)
                            myWidth = myW
                            ' Example with width 1: a previous XMAX of -2.3 and a pile at -2.0
                            ' give XMIN = max(-2.3, -2.5) = -2.3 and XMAX = -1.5. The new strip
                            ' therefore starts where the last one ended.
                            XMIN = Math.Max(XMAX, xp(xP_i) - myWidth / 2) 'this will ensure that there are no overlapping strips
                            XMAX = xp(xP_i) + myWidth / 2
                            XMAX = Math.Min(XMAX, f.Bx / 2) 'stay within the footing
                            ' After clamping to Bx/2 the range can collapse; then no strip is
                            ' added, but XMAX keeps the clamped value for the next pile's test.
                            If (XMAX > XMIN) Then
                                out.Add(GenerateStripAtX(XMIN, XMAX, f.By / 2, -f.By / 2))
                                iu = out.Count - 1
                                out(iu).UsePileRef = True
                                out(iu).RefPT = New Node3D With {.X = f.Piles(iPilesX(xP_i)).localX, .Y = f.Piles(iPilesX(xP_i)).localY}
                                out(iu).PileRefIndex = iPilesX(xP_i)
                                out(iu).PileRefTag = f.Piles(iPilesX(xP_i)).GetPileName()
                            End If
                        End If
                    Next xP_i
                    ' Everything in out at this point came from the pile loop, so only those
                    ' strips are flagged; the fillers appended below are not passed through this
                    ' loop.
                    For Each s As SlabStrip In out
                        s.IsPileStrip = True
                    Next s
                End If

                'get tolerance for avoiding overlapping strips
                Dim TOLX As Double = (-f.Bx / 2)
                ' Interior gaps no wider than a quarter of the base width get no filler strips.
                ' With a base width of 2, a 0.5 gap is skipped and a 0.6 gap is filled.
                Dim TOLX2 As Double = MyBaseWidth / 4
                Dim CornerTol As Double = 0.25
                ' Edge gaps up to CornerTol get no filler strip. The tolerance is 0.25 by default
                ' and 0.1 when the project UnitSystem value is above 1.
                If MOD_3D_Project.GeneralInfo().UnitSystem > 1 Then CornerTol = 0.1

                'generation of strips in spaces between piles
                If out.Count > 1 Then
                    ' The loop end is evaluated once, so fillers appended inside the loop are not
                    ' scanned as pile strips. Each strip's edges are its centre N1.X plus or minus
                    ' half its width, and N1.X is the centre line for strips made by
                    ' GenerateStripAtX.
                    For iw As Integer = 0 To out.Count - 2
                        TOLX = out(iw).N1.X + out(iw).Width / 2
                        XMAX = out(iw + 1).N1.X - out(iw + 1).Width / 2
                        ' Example: pile strips spanning -3..-2.3 and -1.5..-0.5 leave a 0.8 gap.
                        ' With base width 2 that exceeds 0.5, and CInt(0.8 / 2) = 0 is raised to
                        ' one strip 0.8 wide.
                        If XMAX - TOLX > TOLX2 Then
                            out.AddRange(GenerateStripsAtXintervals(TOLX, XMAX, f.By / 2, -f.By / 2, MyBaseWidth))
                        End If
                    Next iw
                End If

                'generate the first strip from x to the first pile
                If out.Count > 0 Then
                    ' Left edge: when -Bx/2 already lies inside a strip, such as a pile strip
                    ' clamped to the edge, no filler is made.
                    TOLX = (-f.Bx / 2)
                    ' out(0) is still the first pile strip here, because fillers were appended
                    ' after it.
                    XMAX = out(0).N1.X - out(0).Width / 2
                    If Not (XCoordinateAlreadyInStrips(out, TOLX)) Then
                        If (XMAX - TOLX) > CornerTol Then
                            out.AddRange(GenerateStripsAtXintervals(TOLX, XMAX, f.By / 2, -f.By / 2, MyBaseWidth))
                        End If
                    End If

                    'generate last strip from the last pile to x=bx/2
                    TOLX = out(0).N1.X + out(0).Width / 2
                    ' The furthest right edge is searched over all strips, including the fillers,
                    ' so an edge strip starts after the furthest existing strip.
                    For iw As Integer = 0 To out.Count - 1
                        TOLX = System.Math.Max(TOLX, out(iw).N1.X + out(iw).Width / 2)
                    Next iw
                    XMAX = (f.Bx / 2)
                    If Not (XCoordinateAlreadyInStrips(out, XMAX)) Then
                        ' Example: Bx/2 = 3 and a furthest strip edge of 2.8 leave 0.2, which is
                        ' under the default CornerTol of 0.25, so no strip is added.
                        If (XMAX - TOLX) > CornerTol Then
                            out.AddRange(GenerateStripsAtXintervals(TOLX, XMAX, f.By / 2, -f.By / 2, MyBaseWidth))
                        End If
                    End If
                End If
                ' Y strips are collected in their own list so that the pile flagging and the edge
                ' scans below see only strips running along X.
                Dim outY As New List(Of SlabStrip)
                If yp.Count > 0 Then
                    Dim myY As Double = yp(0) 'first element
                    Dim myW As Double = GetPileStripWidth(f, iPilesY(0), MyBaseWidth)
                    Dim myWidth As Double = myW
                    Dim YMIN As Double
                    Dim yMAX As Double
                    YMIN = (yp(0) - myWidth / 2)
                    ' Y bands clamp to ±By/2 in the same way that X strips clamp to ±Bx/2.
                    YMIN = Math.Max(YMIN, -f.By / 2)
                    yMAX = (yp(0) + myWidth / 2)
                    yMAX = Math.Min(yMAX, f.By / 2) 'stay within the footing
                    'first strip
                    outY.Add(GenerateStripAtY(YMIN, yMAX, -f.Bx / 2, f.Bx / 2))
                    iu = outY.Count - 1
                    outY(iu).UsePileRef = True
                    outY(iu).RefPT = New Node3D With {.X = f.Piles(iPilesY(0)).localX, .Y = f.Piles(iPilesY(0)).localY}
                    outY(iu).PileRefIndex = iPilesY(0)
                    outY(iu).PileRefTag = f.Piles(iPilesY(0)).GetPileName()
                    For yP_i As Integer = 1 To yp.Count - 1
                        ' As for X, a pile row already inside the previous band gets no strip of
                        ' its own.
                        If yp(yP_i) > yMAX Then
                            myW = GetPileStripWidth(f, iPilesY(yP_i), MyBaseWidth)
                            myWidth = myW
                            ' Example with width 1: a previous yMAX of 0.5 and a pile row at 1.2
                            ' give YMIN = max(0.5, 0.7) = 0.7 and yMAX = 1.7. The 0.2 gap between
                            ' them stays unfilled when it is within a quarter of the base width.
                            YMIN = Math.Max(yMAX, yp(yP_i) - myWidth / 2) 'this will ensure that there are no overlapping strips
                            yMAX = yp(yP_i) + myWidth / 2
                            yMAX = Math.Min(yMAX, f.By / 2) 'stay within the footing
                            If yMAX > YMIN Then
                                outY.Add(GenerateStripAtY(YMIN, yMAX, -f.Bx / 2, f.Bx / 2))
                                iu = outY.Count - 1
                                outY(iu).UsePileRef = True
                                outY(iu).RefPT = New Node3D With {.X = f.Piles(iPilesY(yP_i)).localX, .Y = f.Piles(iPilesY(yP_i)).localY}
                                outY(iu).PileRefIndex = iPilesY(yP_i)
                                outY(iu).PileRefTag = f.Piles(iPilesY(yP_i)).GetPileName()
                            End If
                        End If
                    Next yP_i
                    ' Only the Y pile strips are in outY at this point, so only they are flagged
                    ' as pile strips.
                    For Each s As SlabStrip In outY
                        s.IsPileStrip = True
                    Next s
                End If

                'generation of strips in spaces between piles
                If outY.Count > 1 Then
                    ' TOLX and XMAX are reused here to hold Y edges. The strips made in these gaps
                    ' are added to out directly, while the edge checks below read outY.
                    For iw As Integer = 0 To outY.Count - 2
                        TOLX = outY(iw).N1.Y + outY(iw).Width / 2
                        XMAX = outY(iw + 1).N1.Y - outY(iw + 1).Width / 2
                        If XMAX - TOLX > TOLX2 Then
                            out.AddRange(GenerateStripsAtYintervals(TOLX, XMAX, -f.Bx / 2, f.Bx / 2, MyBaseWidth))
                        End If
                    Next iw
                End If

                'generate the first strip from y to the first pile
                If outY.Count > 0 Then
                    TOLX = (-f.By / 2)
                    XMAX = outY(0).N1.Y - outY(0).Width / 2
                    ' YCoordinateAlreadyInStrips reads N1.Y as the strip centre, which holds for
                    ' strips made by GenerateStripAtY.
                    If Not (YCoordinateAlreadyInStrips(outY, TOLX)) Then
                        If (XMAX - TOLX) > CornerTol Then
                            outY.AddRange(GenerateStripsAtYintervals(TOLX, XMAX, -f.Bx / 2, f.Bx / 2, MyBaseWidth))
                        End If
                    End If

                    'generate last strip from the last pile to y=by/2
                    TOLX = outY(0).N1.Y + outY(0).Width / 2
                    ' The top-edge search covers the Y pile strips and any bottom-edge fillers
                    ' just added to outY.
                    For iw As Integer = 0 To outY.Count - 1
                        TOLX = System.Math.Max(TOLX, outY(iw).N1.Y + outY(iw).Width / 2)
                    Next iw
                    XMAX = (f.By / 2)
                    If Not (YCoordinateAlreadyInStrips(outY, XMAX)) Then
                        If (XMAX - TOLX) > CornerTol Then
                            outY.AddRange(GenerateStripsAtYintervals(TOLX, XMAX, -f.Bx / 2, f.Bx / 2, MyBaseWidth))
                        End If
                    End If
                End If

                ' The returned list holds the X pile strips, then the X fillers, then the interior
                ' Y fillers, and finally the Y pile strips with their edge fillers from outY.
                out.AddRange(outY)

            End If

            Return out
        End Function

        ''' <summary>
        ''' Chooses a strip width for one pile from the footing's PileCapStripMode; a mode not
        ''' listed keeps MyBaseWidth. Example for PilePlusCap: T = 1.5 and a pile diameter of 0.35
        ''' give 1.85. Diameter-based widths are rounded to three decimals. UseCapSize returns T
        ''' even when PrefWidth raised the base width, and UsercustomValue returns PileCapWidthUser
        ''' unchanged.
        ''' </summary>
        Public Shared Function GetPileStripWidth(ByRef F As Footing, ByRef iPILE As Integer, ByVal MyBaseWidth As Double) As Double
            Dim out As Double = MyBaseWidth
            Select Case F.PreferredReinforcements.PileCapStripMode
                Case Is = PileCapStripCalcType.PilePlusCap 'pile size + base cap
                    Dim d As Double = F.Piles(iPILE).MyPile.MyPile.GetDiameterBasic(0, Project3D.GeneralInfo, Project3D.HelicalAnchors, Project3D.NonHelicalSections)
                    out = F.T + d
                    out = Math.Round(out, 3)
                Case Is = PileCapStripCalcType.pILESIZEonly
                    out = Math.Round(F.Piles(iPILE).MyPile.MyPile.GetDiameterBasic(0, Project3D.GeneralInfo, Project3D.HelicalAnchors, Project3D.NonHelicalSections), 3)
                Case Is = PileCapStripCalcType.UseCapSize
                    out = F.T
                Case Is = PileCapStripCalcType.UsercustomValue
                    out = F.PreferredReinforcements.PileCapWidthUser
            End Select
            Return out
        End Function

        ''' <summary>
        ''' Makes a strip running along Y. N1 is the top end at Ytop and N2 the bottom end at YBot,
        ''' both on the centre line midway between xmin and xMax; the width is the X range. Example:
        ''' xmin = -3 and xMax = -2 give a centre of -2.5 and a width of 1. The strip carries one
        ''' segment over its whole length and a reference point at the origin, which pile-strip
        ''' callers replace. The ByRef arguments are only read.
        ''' </summary>
        Public Shared Function GenerateStripAtX(ByRef xmin As Double, ByRef xMax As Double, ByRef Ytop As Double, ByRef YBot As Double) As SlabStrip
            Dim out As New SlabStrip
            out.RefPT.X = 0
            out.RefPT.Y = 0
            out.RefPT.Z = 0
            ' A direction of half pi marks a strip along Y; GenerateStripAtY uses 0 for strips
            ' along X.
            out.LocalRefDirectionRad = (0.5) * System.Math.PI
            out.N1.Y = Ytop
            out.N1.X = 0.5 * (xmin + xMax)
            out.N2.Y = YBot
            out.N2.X = out.N1.X
            out.Width = (xMax - xmin)
            Dim SS As New SlabStripSegment(out.N1, out.N2, out.Width)
            out.Strips.Add(SS)
            Return out
        End Function
        ''' <summary>
        ''' Splits xmin..xMax into equal strips, CInt(range / MyWidth) of them, with at least one.
        ''' CInt rounds halves to even, so a range of 5 with width 2 gives 2.5 -&gt; 2 strips of
        ''' 2.5, while a range of 0.4 still yields one strip 0.4 wide. Strips can therefore be up to
        ''' about 1.5 times MyWidth.
        ''' </summary>
        Public Shared Function GenerateStripsAtXintervals(ByRef xmin As Double, ByRef xMax As Double, ByRef Ytop As Double, ByRef YBot As Double, ByRef MyWidth As Double) As List(Of SlabStrip)
            Dim out As New List(Of SlabStrip)()
            'initial conditions
            Dim nsteps As Integer = CInt(((xMax - xmin)) / MyWidth)
            nsteps = Math.Max(nsteps, 1)
            Dim step_i As Double = ((xMax - xmin)) / nsteps
            Dim xSTART_i As Double = xmin
            Dim XEND_i As Double
            '--------------------------------
            For i As Integer = 1 To nsteps
                ' Each strip's bounds come from xmin and the index rather than from an accumulated
                ' sum, so the last strip ends at xMax apart from rounding.
                xSTART_i = xmin + (i - 1) * step_i
                XEND_i = xmin + i * step_i
                'initial point
                out.Add(GenerateStripAtX(xSTART_i, XEND_i, Ytop, YBot))
            Next i
            Return out
        End Function

        ''' <summary>
        ''' Y counterpart of GenerateStripsAtXintervals: ymin..ymax is split into equal bands by the
        ''' same rounding, and each strip spans xLeft to xRight.
        ''' </summary>
        Public Shared Function GenerateStripsAtYintervals(ByRef ymin As Double, ByRef ymax As Double, ByRef xLeft As Double, ByRef xRight As Double, ByRef MyWidth As Double)
            Dim out As New List(Of SlabStrip)()
            'initial conditions
            Dim nsteps As Integer = CInt(((ymax - ymin)) / MyWidth)
            nsteps = Math.Max(nsteps, 1)
            Dim step_i As Double = ((ymax - ymin)) / nsteps
            Dim ySTART_i As Double
            Dim YEND_i As Double
            '--------------------------------
            For i As Integer = 1 To nsteps
                ySTART_i = ymin + (i - 1) * step_i
                YEND_i = ymin + i * step_i
                'initial point
                out.Add(GenerateStripAtY(ySTART_i, YEND_i, xLeft, xRight))
            Next i
            Return out
        End Function

        ''' <summary>
        ''' Makes a strip running along X, with N1 at xLEFT and N2 at xRIGHT, both at the middle Y
        ''' of the band. The width is Ymax - Ymin, and the strip has one full-length segment.
        ''' </summary>
        Public Shared Function GenerateStripAtY(ByRef Ymin As Double, ByRef Ymax As Double, ByRef xLEFT As Double, ByRef xRIGHT As Double) As SlabStrip
            Dim out As New SlabStrip
            out.RefPT.X = 0
            out.RefPT.Y = 0
            out.RefPT.Z = 0

            out.LocalRefDirectionRad = 0

            out.N1.Y = 0.5 * (Ymin + Ymax)
            out.N1.X = xLEFT
            out.N2.Y = out.N1.Y
            out.N2.X = xRIGHT
            out.Width = (Ymax - Ymin)

            Dim SS As New SlabStripSegment(out.N1, out.N2, out.Width)
            out.Strips.Add(SS)
            Return out
        End Function

        ''' <summary>
        ''' Collects every pile's localX, removes duplicates through ListRemoveDuplicates and sorts
        ''' ascending. A footing without piles yields an empty list.
        ''' </summary>
        Public Shared Function GeneratePileXposList(ByRef F As Footing) As List(Of Double)
            Dim out As New List(Of Double)
            For Each p As FootingPile In F.Piles
                out.Add(p.localX)
            Next p
            ListRemoveDuplicates(out)
            out.Sort()
            Return out
        End Function
        ''' <summary>
        ''' Y counterpart of GeneratePileXposList, used for the row strips along X.
        ''' </summary>
        Public Shared Function GeneratePileYposList(ByRef F As Footing) As List(Of Double)
            Dim out As New List(Of Double)
            For Each p As FootingPile In F.Piles
                out.Add(p.localY)
            Next p
            ListRemoveDuplicates(out)
            out.Sort()
            Return out
        End Function

        ''' <summary>
        ''' Returns True when yLocal lies within a strip's band, taking N1.Y as the centre and
        ''' including both edges. A strip centred at 2 with width 1 covers 1.5 to 2.5, and 2.5
        ''' counts as inside. An empty list gives False.
        ''' </summary>
        Public Shared Function YCoordinateAlreadyInStrips(ByRef v As List(Of SlabStrip), ByRef yLocal As Double) As Boolean
            For Each s As SlabStrip In v
                If ((s.N1.Y - s.Width / 2) <= yLocal) And (yLocal <= (s.N1.Y + s.Width / 2)) Then Return True
            Next s
            Return False
        End Function

        ''' <summary>
        ''' X counterpart: N1.X is the centre for strips made by GenerateStripAtX, and both edges
        ''' count as inside.
        ''' </summary>
        Public Shared Function XCoordinateAlreadyInStrips(ByRef v As List(Of SlabStrip), ByRef xLocal As Double) As Boolean
            For Each s As SlabStrip In v
                If ((s.N1.X - s.Width / 2) <= xLocal) And (xLocal <= (s.N1.X + s.Width / 2)) Then Return True
            Next s
            Return False
        End Function


#Region "SLABS REGULAR SHAPED"
        ''' <summary>
        ''' Works like GenerateSlabStripsRect but for any outline. The bounds come from the bounding
        ''' box of the path points, and every strip is cut against the outline by the _withPath
        ''' generators, which return Nothing when a strip does not cross the shape twice. Strips
        ''' returned as Nothing are not added.
        ''' </summary>
        Public Shared Function GenerateSlabAnyShape(ByRef F As Footing, Optional ByVal PrefWidth As Double = -1) As List(Of SlabStrip)
            Dim out As New List(Of SlabStrip)()
            'apply wall type footing
            Dim MyBaseWidth As Double = F.T
            If PrefWidth > MyBaseWidth Then MyBaseWidth = PrefWidth
            Dim ybot As Double
            Dim ytop As Double
            Dim xMAX As Double
            Dim xMIN As Double
            Dim xp() As Double
            Dim yP() As Double
            ' Fills xp and yP with the outline vertices. Their extremes play the role that ±Bx/2
            ' and ±By/2 play in the rectangular routine.
            F.GeneratePathPTS(xp, yP, False, True)
            xMIN = Array_FindMin(xp)
            xMAX = Array_FindMax(xp)
            ytop = Array_FindMax(yP)
            ybot = Array_FindMin(yP)

            ' With no piles, both directions are split over the bounding box and trimmed to the
            ' outline, and the function returns at once.
            If F.Piles.Count = 0 Then
                'different approach with no piles
                out.AddRange(GenerateStripsAtXintervalsWithPath(xMIN, xMAX, ytop, ybot, MyBaseWidth, xp, yP))
                out.AddRange(GenerateStripsAtYintervalsWithPath(ybot, ytop, xMIN, xMAX, MyBaseWidth, xp, yP))
                Return out
            End If

            Dim xplist As New List(Of Double)
            xplist = GeneratePileXposList(F)
            Dim iPilesX As New List(Of Integer)
            Dim iPilesY As New List(Of Integer)
            ' The pairing of each distinct pile position with its first pile index is the same as
            ' in GenerateSlabStripsRect.
            If xplist.Count > 0 Then
                For i As Integer = 0 To xplist.Count - 1
                    For ip As Integer = 0 To F.Piles.Count - 1
                        If F.Piles(ip).localX = xplist(i) Then
                            iPilesX.Add(ip)
                            Exit For
                        End If
                    Next ip
                Next i
            End If

            Dim ypList As New List(Of Double)
            ypList = GeneratePileYposList(F)
            If ypList.Count > 0 Then
                For i As Integer = 0 To ypList.Count - 1
                    For ip As Integer = 0 To F.Piles.Count - 1
                        If F.Piles(ip).localY = ypList(i) Then
                            iPilesY.Add(ip)
                            Exit For
                        End If
                    Next ip
                Next i
            End If

            Dim iu As Integer = -1
            Dim stripXMIN As Double
            Dim stripXMAX As Double
            Dim YMIN As Double
            Dim yMAX As Double
            'first generate strips with piles on it
            If xplist.Count > 0 Then
                Dim myX As Double = xplist(0) 'first element
                Dim myW As Double = GetPileStripWidth(F, iPilesX(0), MyBaseWidth)
                Dim myWidth As Double = myW
                stripXMIN = (xplist(0) - myWidth / 2)
                ' Clamping here is to the bounding box; the outline itself trims the strip inside
                ' GenerateStripAtX_withPath.
                stripXMIN = Math.Max(stripXMIN, xMIN)
                stripXMAX = (xplist(0) + myWidth / 2)
                stripXMAX = Math.Min(stripXMAX, xMAX) 'stay within the footing
                'first strip
                Dim stpX As SlabStrip = GenerateStripAtX_withPath(stripXMIN, stripXMAX, ybot, ytop, xp, yP)
                ' GenerateStripAtX_withPath takes yMin before yMax, so ybot comes first in the
                ' call above. A strip that finds fewer than two outline crossings comes back as
                ' Nothing and is not added.
                If stpX IsNot Nothing Then out.Add(stpX)
                iu = out.Count - 1
                out(iu).UsePileRef = True
                out(iu).RefPT = New Node3D With {.X = F.Piles(iPilesX(0)).localX, .Y = F.Piles(iPilesX(0)).localY}
                out(iu).PileRefIndex = iPilesX(0)
                out(iu).PileRefTag = F.Piles(iPilesX(0)).GetPileName()
                For xP_i As Integer = 1 To xplist.Count - 1
                    If xplist(xP_i) > stripXMAX Then
                        myW = GetPileStripWidth(F, iPilesX(xP_i), MyBaseWidth)
                        myWidth = myW
                        ' Same no-overlap start as in the rectangular routine, with the outline's
                        ' xMAX as the cap instead of Bx/2.
                        stripXMIN = Math.Max(stripXMAX, xplist(xP_i) - myWidth / 2) 'this will ensure that there are no overlapping strips
                        stripXMAX = xplist(xP_i) + myWidth / 2
                        stripXMAX = Math.Min(stripXMAX, xMAX) 'stay within the footing
                        If (stripXMAX > stripXMIN) Then
                            stpX = GenerateStripAtX_withPath(stripXMIN, stripXMAX, ybot, ytop, xp, yP)
                            If stpX IsNot Nothing Then
                                out.Add(stpX)
                                iu = out.Count - 1
                                out(iu).UsePileRef = True
                                out(iu).RefPT = New Node3D With {.X = F.Piles(iPilesX(xP_i)).localX, .Y = F.Piles(iPilesX(xP_i)).localY}
                                out(iu).PileRefIndex = iPilesX(xP_i)
                                out(iu).PileRefTag = F.Piles(iPilesX(xP_i)).GetPileName()
                            End If
                        End If
                    End If
                Next xP_i
                For Each s As SlabStrip In out
                    s.IsPileStrip = True
                Next s
            End If

            'get tolerance for avoiding overlapping strips
            stripXMIN = xMIN
            ' TOLX here is the gap threshold, a quarter of the base width, not an X coordinate as
            ' it is in GenerateSlabStripsRect.
            Dim TOLX As Double = MyBaseWidth / 4
            Dim CornerTol As Double = 0.25
            If MOD_3D_Project.GeneralInfo().UnitSystem > 1 Then CornerTol = 0.1
            'generate remaining strips
            If out.Count > 1 Then
                For iw As Integer = 0 To out.Count - 2
                    stripXMIN = out(iw).N1.X + out(iw).Width / 2
                    stripXMAX = out(iw + 1).N1.X - out(iw + 1).Width / 2
                    ' The interval generator takes the top bound before the bottom one, so ytop
                    ' precedes ybot in this call.
                    If stripXMAX - stripXMIN > TOLX Then out.AddRange(GenerateStripsAtXintervalsWithPath(stripXMIN, stripXMAX, ytop, ybot, MyBaseWidth, xp, yP))
                Next iw
            End If
            If out.Count > 0 Then
                stripXMIN = xMIN 'default global 
                stripXMAX = out(0).N1.X - out(0).Width / 2
                ' The left edge is filled from the outline's xMIN up to the first pile strip,
                ' unless xMIN already lies in a strip or the gap is within CornerTol.
                If Not (XCoordinateAlreadyInStrips(out, stripXMIN)) Then
                    If (stripXMAX - stripXMIN) > CornerTol Then
                        out.AddRange(GenerateStripsAtXintervalsWithPath(stripXMIN, stripXMAX, ytop, ybot, MyBaseWidth, xp, yP))
                    End If
                End If

                ' Every strip, fillers included, is scanned for the furthest right edge before
                ' filling up to xMAX.
                stripXMIN = out(0).N1.X + out(0).Width / 2
                For iw As Integer = 0 To out.Count - 1
                    stripXMIN = System.Math.Max(stripXMIN, out(iw).N1.X + out(iw).Width / 2)
                Next iw
                stripXMAX = xMAX
                If Not (XCoordinateAlreadyInStrips(out, stripXMAX)) Then
                    If (stripXMAX - stripXMIN) > CornerTol Then out.AddRange(GenerateStripsAtXintervalsWithPath(stripXMIN, stripXMAX, ytop, ybot, MyBaseWidth, xp, yP))
                End If
            End If
            Dim outY As New List(Of SlabStrip)
            If ypList.Count > 0 Then
                Dim myY As Double = ypList(0)
                Dim myW As Double = GetPileStripWidth(F, iPilesY(0), MyBaseWidth)
                Dim myWidth As Double = myW
                YMIN = (ypList(0) - myWidth / 2)
                ' Y bands clamp to the outline's vertical extent, ybot..ytop.
                YMIN = Math.Max(YMIN, ybot)
                yMAX = (ypList(0) + myWidth / 2)
                yMAX = Math.Min(yMAX, ytop) 'stay within the footing
                'first strip
                Dim stp_y As SlabStrip = GenerateStripAtY_withPath(xMIN, xMAX, YMIN, yMAX, xp, yP)
                ' Y pile strips span the bounding-box width and are trimmed to the outline along
                ' their middle line; a Nothing result is not added.
                If stp_y IsNot Nothing Then outY.Add(stp_y)
                iu = outY.Count - 1
                outY(iu).UsePileRef = True
                outY(iu).RefPT = New Node3D With {.X = F.Piles(iPilesY(0)).localX, .Y = F.Piles(iPilesY(0)).localY}
                outY(iu).PileRefIndex = iPilesY(0)
                outY(iu).PileRefTag = F.Piles(iPilesY(0)).GetPileName()
                For yP_i As Integer = 1 To ypList.Count - 1
                    If ypList(yP_i) > yMAX Then
                        myW = GetPileStripWidth(F, iPilesY(yP_i), MyBaseWidth)
                        myWidth = myW
                        YMIN = Math.Max(yMAX, ypList(yP_i) - myWidth / 2)
                        yMAX = ypList(yP_i) + myWidth / 2
                        yMAX = Math.Min(yMAX, ytop) 'stay within the footing
                        If (yMAX > YMIN) Then
                            stp_y = GenerateStripAtY_withPath(xMIN, xMAX, YMIN, yMAX, xp, yP)
                            If stp_y IsNot Nothing Then
                                outY.Add(stp_y)
                                iu = outY.Count - 1
                                outY(iu).UsePileRef = True
                                outY(iu).RefPT = New Node3D With {.X = F.Piles(iPilesY(yP_i)).localX, .Y = F.Piles(iPilesY(yP_i)).localY}
                                outY(iu).PileRefIndex = iPilesY(yP_i)
                                outY(iu).PileRefTag = F.Piles(iPilesY(yP_i)).GetPileName()
                            End If
                        End If
                    End If
                Next yP_i
                For Each s As SlabStrip In outY
                    s.IsPileStrip = True
                Next s
            End If
            'generate remaining strips
            If outY.Count > 1 Then
                For iw As Integer = 0 To outY.Count - 2
                    YMIN = outY(iw).N1.Y + outY(iw).Width / 2
                    yMAX = outY(iw + 1).N1.Y - outY(iw + 1).Width / 2
                    ' The interior Y fillers go into out, as in the rectangular routine, while the
                    ' edge checks below read outY.
                    If yMAX - YMIN > TOLX Then out.AddRange(GenerateStripsAtYintervalsWithPath(YMIN, yMAX, xMIN, xMAX, MyBaseWidth, xp, yP))
                Next iw
            End If
            If outY.Count > 0 Then
                ' The bottom edge is filled from ybot unless ybot already lies in a Y strip or the
                ' gap is within CornerTol.
                YMIN = ybot 'generate initial strip
                yMAX = outY(0).N1.Y - outY(0).Width / 2
                If Not (YCoordinateAlreadyInStrips(outY, YMIN)) Then
                    If (yMAX - YMIN) > CornerTol Then
                        outY.AddRange(GenerateStripsAtYintervalsWithPath(YMIN, yMAX, xMIN, xMAX, MyBaseWidth, xp, yP))
                    End If
                End If
                'generate last strip
                YMIN = outY(0).N1.Y + outY(0).Width / 2
                For iw As Integer = 0 To outY.Count - 1
                    YMIN = System.Math.Max(YMIN, outY(iw).N1.Y + outY(iw).Width / 2)
                Next iw
                yMAX = ytop
                If Not (YCoordinateAlreadyInStrips(outY, yMAX)) Then
                    If (yMAX - YMIN) > CornerTol Then
                        outY.AddRange(GenerateStripsAtYintervalsWithPath(YMIN, yMAX, xMIN, xMAX, MyBaseWidth, xp, yP))
                    End If
                End If
            End If
            out.AddRange(outY)
            Return out
        End Function
        ''' <summary>
        ''' Splits xmin..xMax in the same way as GenerateStripsAtXintervals, but cuts each strip
        ''' against the outline x, y and drops those that come back as Nothing. The list can
        ''' therefore hold fewer strips than were computed.
        ''' </summary>
        Public Shared Function GenerateStripsAtXintervalsWithPath(ByRef xmin As Double, ByRef xMax As Double, ByRef Ymax As Double, ByRef Ymin As Double, ByRef MyWidth As Double, ByRef x() As Double, ByRef y() As Double) As List(Of SlabStrip)
            Dim out As New List(Of SlabStrip)()
            'initial conditions
            Dim nsteps As Integer = CInt(((xMax - xmin)) / MyWidth)
            nsteps = Math.Max(nsteps, 1)
            Dim step_i As Double = ((xMax - xmin)) / nsteps
            Dim xSTART_i As Double = xmin
            Dim XEND_i As Double
            '--------------------------------
            For i As Integer = 1 To nsteps
                xSTART_i = xmin + (i - 1) * step_i
                XEND_i = xmin + i * step_i
                'initial point
                Dim stpx As SlabStrip = GenerateStripAtX_withPath(xSTART_i, XEND_i, Ymin, Ymax, x, y)
                If stpx IsNot Nothing Then out.Add(stpx)
            Next i
            Return out
        End Function
        ''' <summary>
        ''' Cuts a vertical strip against the outline. A line along the strip centre, extended one
        ''' unit past yMin and yMax, is intersected with the outline, and at least two crossings are
        ''' needed. The extent is then widened by crossings along the side lines at xmin and xMax.
        ''' Each consecutive pair of centre-line crossings becomes one segment, so a notched outline
        ''' crossed four times gives two segments.
        ''' </summary>
        Public Shared Function GenerateStripAtX_withPath(ByRef xmin As Double, ByRef xMax As Double, ByRef yMin As Double, ByRef yMax As Double, ByRef x() As Double, ByRef y() As Double) As SlabStrip
            '1 - creation of strip
            Dim out As New SlabStrip
            '2 - intersection with the path 
            Dim xx() As Double
            Dim yy() As Double
            ' xp is the strip's centre X, where the crossing line is cast.
            Dim xp As Double = 0.5 * (xmin + xMax)
            Dim OK As Boolean = Path_Segment_Intersect_List(x, y, xp, yMin - 1, xp, yMax + 1, xx, yy)
            If Not OK Then Return Nothing
            ' An upper bound of 0 means a single crossing, which cannot bound a segment.
            If yy.GetUpperBound(0) = 0 Then Return Nothing 'cannot find a pair 2 points to generate a strip
            ' The highest and lowest centre-line crossings bound the strip before the side lines
            ' widen it.
            Dim ytop As Double = Array_FindMax(yy)
            Dim YBot As Double = Array_FindMin(yy)
            ' When the highest crossing equals yMin, the strip holds no part of the outline above
            ' the bottom of the box.
            If ytop = yMin Then Return Nothing ' the strip is too small to contain a path in there..
            'must intersect also the extention of xMin--xmax
            Dim LEFTxx() As Double
            Dim LEFTyy() As Double

            ' Crossings along the side lines catch a sloped outline edge that the centre line
            ' misses, so YBot and ytop cover the full strip width.
            If Path_Segment_Intersect_List(x, y, xmin, yMin - 1, xmin, yMax + 1, LEFTxx, LEFTyy) Then
                If LEFTxx IsNot Nothing Then
                    YBot = System.Math.Min(YBot, Array_FindMin(LEFTyy))
                    ytop = System.Math.Max(ytop, Array_FindMax(LEFTyy))
                End If
            End If
            LEFTxx = Nothing
            LEFTyy = Nothing
            If Path_Segment_Intersect_List(x, y, xMax, yMin - 1, xMax, yMax + 1, LEFTxx, LEFTyy) Then
                If LEFTxx IsNot Nothing Then
                    YBot = System.Math.Min(YBot, Array_FindMin(LEFTyy))
                    ytop = System.Math.Max(ytop, Array_FindMax(LEFTyy))
                End If
            End If
            out.RefPT.X = 0
            out.RefPT.Y = 0
            out.RefPT.Z = 0
            out.LocalRefDirectionRad = (0.5) * System.Math.PI
            out.N1.Y = ytop
            ' N1 and N2 start at the widened extent; the pair loop below replaces them.
            out.N1.X = xp
            out.N2.Y = YBot
            out.N2.X = out.N1.X
            out.Width = (xMax - xmin)
            ' The first and last crossings are stretched to the widened extent: yy(0) rises to at
            ' least ytop and yy(nizi) drops to at most YBot.
            Dim nizi As Integer = yy.GetUpperBound(0)
            yy(0) = System.Math.Max(yy(0), ytop)
            yy(nizi) = System.Math.Min(yy(nizi), YBot)
            For i As Integer = 0 To nizi Step 2
                'CHANGED ON 20140515 TRY TO FORCE EVERY TIME ONE STRIP SEGMENT
                If i + 1 > nizi Then Exit For
                Dim n1 As New Node3D With {.X = xp, .Y = yy(i)}
                Dim n2 As New Node3D With {.X = xp, .Y = yy(i + 1)}
                'ADD STRIP PER EVERY PAIR
                out.N1 = n1.Clone()
                ' N1 and N2 are overwritten for each pair, so after the loop they hold the last
                ' pair, while Strips holds a segment for every pair.
                out.N2 = n2.Clone()

                Dim SS As New SlabStripSegment(out.N1, out.N2, out.Width)
                out.Strips.Add(SS)
            Next i
            Return out
        End Function
        ''' <summary>
        ''' Y counterpart of GenerateStripsAtXintervalsWithPath. The X limits come before the band
        ''' limits in GenerateStripAtY_withPath's argument order.
        ''' </summary>
        Public Shared Function GenerateStripsAtYintervalsWithPath(ByRef ymin As Double, ByRef ymax As Double, ByRef xMIN As Double, ByRef xMAX As Double, ByRef MyWidth As Double, ByRef x() As Double, ByRef y() As Double) As List(Of SlabStrip)
            Dim out As New List(Of SlabStrip)()
            'initial conditions
            Dim nsteps As Integer = CInt(((ymax - ymin)) / MyWidth)
            nsteps = Math.Max(nsteps, 1)
            Dim step_i As Double = ((ymax - ymin)) / nsteps
            Dim ySTART_i As Double
            Dim YEND_i As Double
            '--------------------------------
            For i As Integer = 1 To nsteps
                ySTART_i = ymin + (i - 1) * step_i
                YEND_i = ymin + i * step_i
                'initial point
                Dim stpy As SlabStrip = GenerateStripAtY_withPath(xMIN, xMAX, ySTART_i, YEND_i, x, y)
                If stpy IsNot Nothing Then out.Add(stpy)
            Next i
            Return out
        End Function
        ''' <summary>
        ''' Cuts a horizontal strip against the outline. The middle line of the band, extended one
        ''' unit past xmin and xMax, must cross the outline at least twice. Crossings along the
        ''' band's lower and upper lines widen xLeft and xRight. Each consecutive pair of
        ''' middle-line crossings then becomes one segment.
        ''' </summary>
        Public Shared Function GenerateStripAtY_withPath(ByRef xmin As Double, ByRef xMax As Double, ByRef yMin As Double, ByRef yMax As Double, ByRef x() As Double, ByRef y() As Double) As SlabStrip
            Dim out As New SlabStrip
            '2 - intersection with the path 
            Dim xx() As Double
            Dim yy() As Double
            ' yp is the middle Y of the band, where the crossing line is cast.
            Dim yp As Double = 0.5 * (yMin + yMax)
            Dim OK As Boolean = Path_Segment_Intersect_List(x, y, xmin - 1, yp, xMax + 1, yp, xx, yy)
            If Not OK Then Return Nothing
            If yy.GetUpperBound(0) = 0 Then Return Nothing 'cannot find a pair 2 points to generate a strip
            Dim xRight As Double = Array_FindMax(xx)
            Dim xLeft As Double = Array_FindMin(xx)

            'must intersect also the extention of yMin--ymax
            Dim BOTxx() As Double
            Dim BOTyy() As Double

            ' Crossings along yMin and yMax widen the strip to the outline's reach at the lower
            ' and upper lines of the band.
            If Path_Segment_Intersect_List(x, y, xmin - 1, yMin, xMax + 1, yMin, BOTxx, BOTyy) Then
                If BOTxx IsNot Nothing Then
                    xLeft = System.Math.Min(xLeft, Array_FindMin(BOTxx))
                    xRight = System.Math.Max(xRight, Array_FindMax(BOTxx))
                End If
            End If
            BOTxx = Nothing
            BOTyy = Nothing
            If Path_Segment_Intersect_List(x, y, xmin - 1, yMax, xMax + 1, yMax, BOTxx, BOTyy) Then
                If BOTxx IsNot Nothing Then
                    xLeft = System.Math.Min(xLeft, Array_FindMin(BOTxx))
                    xRight = System.Math.Max(xRight, Array_FindMax(BOTxx))
                End If
            End If
            ' Equal left and right extremes would give a zero-length strip, so Nothing is
            ' returned.
            If (xLeft = xRight) Then Return Nothing
            '1 - creation of strip
            out.RefPT.X = 0
            out.RefPT.Y = 0
            out.RefPT.Z = 0
            out.LocalRefDirectionRad = 0 'strip at X direction--slope to X
            out.N1.Y = yp
            out.N1.X = xLeft
            out.N2.Y = out.N1.Y
            out.N2.X = out.N1.X
            out.Width = yMax - yMin
            Dim nizi As Integer = xx.GetUpperBound(0)
            ' As in GenerateStripAtX_withPath, the first and last crossings are stretched: xx(0)
            ' to at least xRight and xx(nizi) to at most xLeft.
            xx(0) = System.Math.Max(xx(0), xRight)
            xx(nizi) = System.Math.Min(xx(nizi), xLeft)
            ' Pairs (0,1), (2,3) and so on each become a segment along X at yp; an odd last
            ' crossing is dropped.
            For i As Integer = 0 To nizi Step 2
                'CHANGED ON 20140515 TRY TO FORCE EVERY TIME ONE STRIP SEGMENT
                If i + 1 > nizi Then Exit For
                Dim n1 As New Node3D With {.X = xx(i), .Y = yp}
                Dim n2 As New Node3D With {.X = xx(i + 1), .Y = yp}
                out.N1 = n1.Clone()
                out.N2 = n2.Clone()
                Dim SS As New SlabStripSegment(out.N1, out.N2, out.Width)
                out.Strips.Add(SS)
            Next i
            Return out

        End Function

#End Region


#Region "NEW CALCULATIONS FOR SLAB"
        ''' <summary>
        ''' Runs the strip analysis for one footing. For every segment, moments come from the slab
        ''' results (ModelType 0) or from the FEM model (ModelType 1), capacities are set, and
        ''' factored extremes and utilisation ratios follow. An exception in either step is caught,
        ''' so later segments are still processed. Each strip keeps its largest segment ratio, and
        ''' the footing keeps its largest strip ratio.
        ''' </summary>
        Public Shared Sub CalculateStripsForFooting(ByRef F As Footing, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByVal IndxFT As Integer, ByRef P3 As Project3D_Deep)
            Dim localerrors As New List(Of String)
            Dim rMcapU_STRIP_MAX As Double = 0
            Dim rVcapU_STRIP_MAX As Double = 0
            ' A footing of soil material has its strips cleared, and no ratios are updated.
            If F.MaterialType = FoundationMaterial.Soil Then
                F.SlabStrips.Clear()
                Exit Sub
            End If

            For Each s As SlabStrip In F.SlabStrips
                ' Ratios are zeroed first so that the maxima below start fresh on each run.
                s.RAT_STR_MCAP = 0 'nullify the computed ratios
                s.RAT_STR_VCAP = 0
                For Each g As SlabStripSegment In s.Strips
                    Try
                        'Calculate Moments
                        If DS.ModelType = 0 Then
                            CalculateMomentsForStripSegment(g, MyI, F)
                        ElseIf DS.ModelType = 1 Then
                            CalculateMomentsForStripSegmentFEM(g, F, DS.systematicFEMmodel, MyI)
                        End If
                        ' Capacities must follow the moment call, because that call clears and
                        ' rebuilds g.RES, and the capacity arrays live in the new items. This call
                        ' refreshes capacities on every segment of F, not just g.
                        SetStripSegmentUltimateMomentCapacitiesForFooting(F, DS, P3)

                    Catch ex As Exception
                        localerrors.Add(ex.ToString)
                    End Try
                    'calculate max and min of factored values for the slab strip
                    Try
                        'Calculate final moments (ultimate factored)
                        CalculateMaxMinFactoredForSlabStripSegment(g, DS)
                    Catch ex As Exception
                        localerrors.Add(ex.ToString)
                    End Try
                    ' Ratios are combined after the factored step, so they reflect this run's
                    ' results; a strip's moment ratio is the largest over its segments.
                    s.RAT_STR_MCAP = System.Math.Max(s.RAT_STR_MCAP, g.RSTR_MAX_M)
                    s.RAT_STR_VCAP = System.Math.Max(s.RAT_STR_VCAP, g.RSTR_MAX_V)
                    rMcapU_STRIP_MAX = System.Math.Max(rMcapU_STRIP_MAX, s.RAT_STR_MCAP)
                    rVcapU_STRIP_MAX = System.Math.Max(rVcapU_STRIP_MAX, s.RAT_STR_VCAP)
                Next g
            Next s
            F.RAT_MAX_STR_MOMENT = rMcapU_STRIP_MAX
            F.RAT_MAX_STR_SHEAR = rVcapU_STRIP_MAX
            ' The overall structural ratio is the larger of the moment ratio and the shear ratio.
            F.RAT_MAX_STR = System.Math.Max(F.RAT_MAX_STR_MOMENT, F.RAT_MAX_STR_SHEAR)
        End Sub


        ''' <summary>
        ''' Samples the segment every DX = 0.25 plan units with at least 4 divisions: L = 3 gives
        ''' 12, while L = 0.6 gives CInt(2.4) = 2, raised to 4. One result set is made per slab
        ''' result case, but only active cases are integrated; inactive ones keep their reset
        ''' values.
        ''' </summary>
        Public Shared Sub CalculateMomentsForStripSegment(ByRef o As SlabStripSegment, ByRef MyI As ProjectInformation, ByRef F As Footing)
            'subdivision neads
            Dim L As Double = Node_DistancePlan(o.N1, o.N2)
            Dim DX As Double = 0.25
            Dim nx As Integer = CInt(L / DX)
            nx = System.Math.Max(nx, 4)
            Dim MyND As Integer = F.SlabResults.Count - 1
            ' RES is rebuilt from scratch, so results from an earlier run do not mix with this
            ' one.
            o.RES.Clear()
            For i As Integer = 0 To MyND
                Dim item As New SlabStripResults
                item.Reset(nx)
                item.SetCoordinates(o.N1global, o.N2global, nx)
                o.RES.Add(item)
            Next i
            For i As Integer = 0 To MyND
                If F.IsActive(i) Then
                    Dim itr As Integer = System.Math.Min(i, F.SlabResults.Count - 1)
                    GetSlabStripSegmentTotalMoments(o.RES(i), o.Width, DX, F.SlabResults(itr))
                End If
            Next i

        End Sub

        ''' <summary>
        ''' FEM counterpart of CalculateMomentsForStripSegment. It uses the same sampling, with one
        ''' result set per analysis stage up to Nstages, and integrates from the FEM slab for the
        ''' stages the footing marks active.
        ''' </summary>
        Public Shared Sub CalculateMomentsForStripSegmentFEM(ByRef o As SlabStripSegment, ByRef F As Footing, ByRef Systematic As systematicFEMmodel3D, ByRef MyI As ProjectInformation)
            'subdivision neads
            Dim L As Double = Node_DistancePlan(o.N1, o.N2)
            Dim DX As Double = 0.25
            Dim nx As Integer = CInt(L / DX)
            nx = Math.Max(nx, 4)
            ' NSTG is the last stage index of the FEM model, so RES gets one entry per stage.
            Dim NSTG As Integer = Systematic.Nstages - 1
            o.RES.Clear()
            For i As Integer = 0 To NSTG
                Dim item As New SlabStripResults
                item.Reset(nx)
                item.SetCoordinates(o.N1global, o.N2global, nx)
                o.RES.Add(item)
            Next i
            For i As Integer = 0 To NSTG
                If F.IsActive(i) Then
                    Dim itr As Integer = System.Math.Min(i, F.SlabResults.Count - 1)
                    GetSlabStripSegmentTotalMoments(o.RES(i), o.Width, DX, Systematic.foundations(0).slab)
                End If
            Next i

        End Sub
        ''' <summary>
        ''' Integrates slab moments and shears across the strip width. Parallel copies of the
        ''' segment line are offset along MyAngle and along -MyAngle in steps of Width / (2
        ''' nxStrip); each line is sampled, and trapezoids between neighbouring lines are summed
        ''' into o.Mxx and o.Vxx point by point. Example: Width 1 and DX 0.25 give nxStrip 2,
        ''' offsets of 0.5 and 0.25 at MyAngle, then 0, 0.25 and 0.5 at -MyAngle: five lines in all.
        ''' </summary>
        Public Shared Sub GetSlabStripSegmentTotalMoments(ByRef o As SlabStripResults, ByRef Width As Double, ByRef DX As Double, ByRef R As FEslab3D)
            Dim NP As Integer = o.x.GetUpperBound(0)
            ' Sangle runs from the last point back to the first, and MyAngle turns it by a quarter
            ' turn so that the offsets are perpendicular to the segment.
            Dim Sangle As Double = FindAnglefromX(o.x(NP), o.y(NP), o.x(0), o.y(0))
            If Math.Round(Sangle, 0) = 0 Then
                Sangle = Sangle
            End If
            Dim MyAngle As Double = Sangle + (0.5) * System.Math.PI 'rotate 90 degrees
            ' Half the width over DX sets the number of lines on one side, at least one: width 0.3
            ' gives CInt(0.6) = 1.
            Dim nxStrip As Integer = CInt(0.5 * Width / DX)
            nxStrip = Math.Max(nxStrip, 1)

            Dim myCollection As New List(Of SlabStripResults)
            For i As Integer = 0 To nxStrip - 1
                Dim item As New SlabStripResults
                item.Reset(NP)
                Dim N1 As New Node3D
                Dim N2 As New Node3D
                N1 = o.N1global.Clone()
                N2 = o.N2global.Clone()
                ' Offsets run from half the width down to Width / (2 nxStrip) as i grows, so these
                ' lines are listed from the outside inward.
                Dim OFX As Double = ((nxStrip - i) * Width) / (2 * nxStrip)
                Dim sign As Double = 0
                N1 = OffSetNode3DRad(N1, OFX, MyAngle, sign)
                sign = 0
                N2 = OffSetNode3DRad(N2, OFX, MyAngle, sign)
                item.SetCoordinates(N1, N2, NP)
                myCollection.Add(item)
            Next i

            For i As Integer = 0 To nxStrip
                Dim item As New SlabStripResults
                item.Reset(NP)
                Dim N1 As New Node3D
                Dim N2 As New Node3D
                N1 = o.N1global.Clone()
                N2 = o.N2global.Clone()
                ' This set starts with the unshifted centre line at i = 0 and steps outward to
                ' half the width.
                Dim OFX As Double = (i * Width) / (2 * nxStrip)
                If i > 0 Then
                    Dim sign As Double = 0
                    N1 = OffSetNode3DRad(N1, OFX, -MyAngle, sign)
                    sign = 0
                    N2 = OffSetNode3DRad(N2, OFX, -MyAngle, sign)
                End If
                item.SetCoordinates(N1, N2, NP)
                myCollection.Add(item)
            Next i

            ' The FEslab3D overload of GetSlabStripSegmentMoment is the one chosen, because R is
            ' declared as FEslab3D.
            For Each item As SlabStripResults In myCollection
                GetSlabStripSegmentMoment(item, R)
            Next item

            'now the time of integration of the moments and shears at the middle strip to generate the resulting moments in the corresponding direction
            For i As Integer = 0 To myCollection.Count - 2
                ' The spacing between neighbouring lines is measured between their start nodes and
                ' used as the trapezoid width.
                Dim L As Double = Node_DistancePlan(myCollection(i).N1global, myCollection(i + 1).N1global)
                For ix As Integer = 0 To NP
                    ' Trapezoid example: Mxx values of 10 and 14 at a spacing of 0.25 add 0.25 *
                    ' 24 * 0.5 = 3. The results add onto whatever o.Mxx and o.Vxx held after
                    ' Reset.
                    Dim MxT As Double = L * (myCollection(i).Mxx(ix) + myCollection(i + 1).Mxx(ix)) * 0.5
                    Dim VxT As Double = L * (myCollection(i).Vxx(ix) + myCollection(i + 1).Vxx(ix)) * 0.5
                    o.Mxx(ix) += MxT
                    o.Vxx(ix) += VxT
                Next ix
            Next i

            'totals at the last
            o.Mmax = Array_FindMax(o.Mxx)
            ' The extremes over all sample points feed the factored envelope in
            ' CalculateMaxMinFactoredForSlabStripSegment.
            o.Mmin = Array_FindMin(o.Mxx)
            o.Vmax = Array_FindMax(o.Vxx)
            o.Vmin = Array_FindMin(o.Vxx)

        End Sub
        ''' <summary>
        ''' Samples a mesh result at each point and projects it onto the strip: Mxx = -Mx
        ''' cos(Sangle) + My sin(Sangle) and Vxx = Qx cos(Sangle) + Qy sin(Sangle), with Sangle the
        ''' direction from the first point to the last. Along X (Sangle 0) this gives -Mx and Qx;
        ''' along Y (half pi) it gives My and Qy.
        ''' </summary>
        Public Shared Sub GetSlabStripSegmentMoment(ByRef o As SlabStripResults, ByRef R As PileCapMeshResults)
            Dim NP As Integer = o.x.GetUpperBound(0)
            Dim Sangle As Double = FindAnglefromX(o.x(0), o.y(0), o.x(NP), o.y(NP))
            Dim Mx As Double
            Dim MY As Double
            Dim Qx As Double
            Dim QY As Double
            For i As Integer = 0 To NP
                Mx = R.getMxxslabValue(o.x(i), o.y(i)) 'transverse
                MY = R.getMyyslabValue(o.x(i), o.y(i)) 'longitudinal
                Qx = R.getqxslabValue(o.x(i), o.y(i)) 'transverse
                QY = R.getqyslabValue(o.x(i), o.y(i)) 'longitudinal
                o.Mxx(i) = -Mx * System.Math.Cos(Sangle) + MY * System.Math.Sin(Sangle)
                o.Vxx(i) = Qx * System.Math.Cos(Sangle) + QY * System.Math.Sin(Sangle)
            Next i
        End Sub

        ''' <summary>
        ''' Same projection as the mesh overload, reading M11, M22, Q1 and Q2 from the FE slab at
        ''' its plane zc.
        ''' </summary>
        Public Shared Sub GetSlabStripSegmentMoment(ByRef o As SlabStripResults, ByRef R As FEslab3D)
            Dim Mx As Double
            Dim MY As Double
            Dim Qx As Double
            Dim QY As Double
            Dim zc As Double = R.zc
            Dim NP As Integer = o.x.GetUpperBound(0)
            Dim Sangle As Double = FindAnglefromX(o.x(0), o.y(0), o.x(NP), o.y(NP))
            For i As Integer = 0 To NP
                'axes under local coordinartes
                Mx = R.getM11slabValue(o.x(i), o.y(i), zc)
                MY = R.getM22slabValue(o.x(i), o.y(i), zc)
                Qx = R.getQ1slabValue(o.x(i), o.y(i), zc)
                QY = R.getQ2slabValue(o.x(i), o.y(i), zc)
                o.Mxx(i) = -Mx * System.Math.Cos(Sangle) + MY * System.Math.Sin(Sangle)
                o.Vxx(i) = Qx * System.Math.Cos(Sangle) + QY * System.Math.Sin(Sangle)
            Next i
        End Sub

        ''' <summary>
        ''' Builds factored extremes over all result cases of a segment. Each case is scaled by MyB,
        ''' which is 1 unless the stage or the soil code sets a wall factor; the soil code wins when
        ''' both do. The envelopes are cumulative, so a case's ratio compares the extremes found so
        ''' far with that case's capacities. A zero or negative capacity sets the moment ratio to
        ''' 100.
        ''' </summary>
        Public Shared Sub CalculateMaxMinFactoredForSlabStripSegment(ByRef o As SlabStripSegment, ByRef DS As DesignSection)
            o.MmaxU = 0
            o.MminU = 0
            o.VmaxU = 0
            o.RSTR_MAX_M = 0
            o.RSTR_MAX_V = 0
            'global
            o.MmaxUglobal = 0
            o.MminUglobal = 0
            o.VmaxUglobal = 0


            Dim STGmax As Integer = DS.GetNumberOfStages()

            For ND As Integer = 0 To o.RES.Count - 1
                ' ND is capped at DS.GetNumberOfStages() for the stage-level wall flag lookup.
                Dim itr As Integer = Math.Min(ND, STGmax)
                'declare a general soilcode corresponding to the stage examined
                Dim G As General_SoilCode
                Reset_SoilCode(G)
                'get properties of the examined case
                DS.Return_TempUserCode(ND, DS.Return_UserCodeIndex(), G)
                Dim MyB As Double = 1 'gama=1 if we are within a wall
                If DS.Stages(itr).UseWallFS Then MyB = DS.Stages(ND).FS_STR_Wall
                If G.S(0).UseWallFS Then MyB = G.S(0).F_Wall
                o.MmaxU = Math.Max(o.MmaxU, MyB * o.RES(ND).Mmax)
                o.MminU = Math.Min(o.MminU, MyB * o.RES(ND).Mmin)
                o.VmaxU = Math.Max(o.VmaxU, MyB * o.RES(ND).Vmax)
                ' VmaxU holds the largest shear magnitude, whether it comes from the positive or
                ' the negative extreme.
                o.VmaxU = Math.Max(o.VmaxU, Math.Abs(MyB * o.RES(ND).Vmin))
                'get rstr max for moment
                If o.MmaxU > 0 Then
                    ' Example: MmaxU 50 against McapTop(0) 200 gives a ratio of 0.25. Only the
                    ' first capacity entry is read, and
                    ' SetStripSegmentUltimateMomentCapacitiesForFooting fills the whole array with
                    ' one value.
                    If o.RES(ND).McapTop(0) > 0 Then
                        o.RSTR_MAX_M = System.Math.Max(o.RSTR_MAX_M, o.MmaxU / o.RES(ND).McapTop(0))
                    Else
                        o.RSTR_MAX_M = 100
                    End If
                End If
                ' Negative moments are rated by their magnitude against the bottom capacity.
                If o.MminU < 0 Then
                    If o.RES(ND).McapBot(0) > 0 Then
                        o.RSTR_MAX_M = System.Math.Max(o.RSTR_MAX_M, Math.Abs(o.MminU) / o.RES(ND).McapBot(0))
                    Else
                        o.RSTR_MAX_M = 100
                    End If
                End If
                'get maximum rstr for shear
                If o.VmaxU <> 0 AndAlso o.RES(ND).Vcap(0) > 0 Then o.RSTR_MAX_V = System.Math.Max(o.RSTR_MAX_V, Math.Abs(o.VmaxU) / Math.Abs(o.RES(ND).Vcap(0)))
            Next ND
            ' The global fields copy the envelope; ReturnSlabStripMaxMomentPerWidthIndex,
            ' ReturnSlabStripMinMomentPerWidthIndex and Redesign_SlabStrip read them.
            o.MmaxUglobal = o.MmaxU
            o.MminUglobal = o.MminU
            o.VmaxUglobal = o.VmaxU

        End Sub

        ''' <summary>
        ''' Gives every segment one top set and one bottom set, taken from the footing's preferred
        ''' reinforcement. Segments within a few degrees of Y, where |cos| rounds to 0.0 at one
        ''' decimal (up to about 0.05), take the xx sets; all others take the yy sets. The bar count
        ''' is width times ConvLD over spacing: with ConvLD 1, width 1.5 and spacing 0.2 that is 7.5
        ''' bars, and Ast is that count times one bar's area.
        ''' </summary>
        Public Shared Sub PassStandardReinforcements(ByRef F As Footing)
            For Each s As SlabStrip In F.SlabStrips
                For Each g As SlabStripSegment In s.Strips
                    g.RBOT.Clear()
                    g.RTOP.Clear()
                    'transfer longitudinal reinforcements
                    Dim tt As Double = FindAnglefromX(g.N1, g.N2)
                    Dim RTOP As New ReinforcementSet()
                    Dim RBOT As New ReinforcementSet()
                    If Math.Round(Math.Abs(Math.Cos(tt)), 1) = 0 Then
                        RTOP = F.PreferredReinforcements.RTOPxx.clone()
                        RBOT = F.PreferredReinforcements.RBOTxx.clone()
                    Else
                        RTOP = F.PreferredReinforcements.RTOPyy.clone()
                        RBOT = F.PreferredReinforcements.RBOTyy.clone()
                    End If
                    RTOP.N = s.Width * MOD_3D_Project.GeneralInfo().ConvLD / RTOP.Space
                    RTOP.Ast = RTOP.N * RTOP.R.Ast
                    RBOT.N = s.Width * MOD_3D_Project.GeneralInfo().ConvLD / RBOT.Space
                    RBOT.Ast = RBOT.N * RBOT.R.Ast
                    g.RTOP.Add(RTOP)
                    g.RBOT.Add(RBOT)
                Next g
            Next s

        End Sub

        ''' <summary>
        ''' Turns a segment into a rectangular concrete section. The breadth is Bf = width * ConvLD,
        ''' the web equals the breadth, the depth is H as given, and area and inertia come from Bf
        ''' and H, with RectIxx arguments swapped for the other axis. Rebar sets are cloned with the
        ''' bar count rebuilt from spacing, at least one: Bf 18 with spacing 6 gives 3, and spacing
        ''' 24 gives 0.75, raised to 1.
        ''' </summary>
        Public Shared Function GenerateConcreteSectionFromStripSeg(ByRef o As SlabStripSegment, ByRef H As Double, ByRef MyI As ProjectInformation) As ConcreteSection
            Dim D0 As Integer = 0
            Dim out As New ConcreteSection(D0)
            out.H = H
            out.ConcMatIndex = o.ConcMatIndex
            out.RebarMatIndex = o.RebarMatIndex
            ' Bf and Tw are equal, describing a solid rectangle across the full strip width.
            out.Bf = o.Width * MyI.ConvLD
            out.Tw = out.Bf
            out.A = out.Bf * out.H
            out.Ixx = RectIxx(out.Bf, out.H)
            out.Iyy = RectIxx(out.H, out.Bf)
            out.Type = PR_type.rectangular
            Dim NR As Integer = o.RTOP.Count - 1

            If NR >= 0 Then
                ReDim out.RStop(NR)
                For R As Integer = 0 To NR
                    out.RStop(R) = New ReinforcementSet
                    Dim item As ReinforcementSet = o.RTOP(R).clone()
                    item.N = Math.Max(out.Bf / item.Space, 1)
                    out.RStop(R) = item.clone()
                Next R
            End If
            NR = o.RBOT.Count - 1

            If NR >= 0 Then
                ReDim out.RSbot(NR)
                For R As Integer = 0 To NR
                    out.RSbot(R) = New ReinforcementSet
                    Dim item As ReinforcementSet = o.RBOT(R).clone()
                    item.N = Math.Max(out.Bf / item.Space, 1)
                    out.RSbot(R) = item.clone()
                Next R
            End If
            Return out
        End Function
        ''' <summary>
        ''' Computes moment and shear capacities for every segment of F and writes them into every
        ''' result item of that segment, one value along the whole array. Hcap converts the footing
        ''' thickness with ConvLD, matching the width conversion in
        ''' GenerateConcreteSectionFromStripSeg.
        ''' </summary>
        Public Shared Sub SetStripSegmentUltimateMomentCapacitiesForFooting(ByRef F As Footing,
                                                                     ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            'design input
            Dim Hcap As Double = F.T * DS.ProjectInfo.ConvLD
            For Each s As SlabStrip In F.SlabStrips
                For Each g As SlabStripSegment In s.Strips
                    ' Material indexes are copied from the footing, so the capacity uses the
                    ' footing's concrete and steel.
                    g.ConcMatIndex = F.ConcMatIndex
                    g.RebarMatIndex = F.RebarMatIndex
                    Dim McapTOP As Double
                    Dim McapBOT As Double
                    Dim vCAPtop As Double
                    Dim vCAPbot As Double
                    StripSegmentCalculateMcapTopBotUltimate(g, ConcreteCodes(DS.ConcCodeIndex), Hcap, DS.ProjectInfo, McapTOP, McapBOT, vCAPtop, vCAPbot, P3)
                    'this vcap will be used for max and min V
                    Dim MyVcap As Double = System.Math.Min(vCAPtop, vCAPbot)
                    ' The smaller of the two shear capacities is used for both signs of shear.
                    For Each item As SlabStripResults In g.RES
                        ArraySetVal(item.McapBot, McapBOT)
                        ArraySetVal(item.McapTop, McapTOP)
                        ArraySetVal(item.Vcap, MyVcap)
                    Next item
                Next g
            Next s

        End Sub


        ''' <summary>
        ''' Builds the segment's concrete section and gives it concrete and steel strengths from the
        ''' project tables. It then builds the moment envelope and reads the allowable moments: MrR
        ''' becomes the bottom capacity and MrL the top capacity, both as magnitudes. Shear capacity
        ''' is found twice, with unit moments of +1 and -1 giving the bottom and top values.
        ''' </summary>
        Public Shared Sub StripSegmentCalculateMcapTopBotUltimate(ByRef o As SlabStripSegment, ByRef CC As ConcreteCode, ByRef Hcap As Double, ByRef MyI As ProjectInformation,
                                                           ByRef McapTOP As Double, ByRef McapBOT As Double, ByRef vCAPtop As Double, ByRef vCAPbot As Double, ByRef P3 As Project3D_Deep)
            Dim MyS As ConcreteSection = GenerateConcreteSectionFromStripSeg(o, Hcap, MyI)
            Dim rc As New RCsolver
            MyS.Fc = P3.Concrete(MyS.ConcMatIndex).Fc
            MyS.Fy = P3.RebarSteel(MyS.RebarMatIndex).Fb
            MyS.Pass_Fcd_Fyd(CC)
            MyS.E = P3.Concrete(MyS.ConcMatIndex).E
            Dim myC As New ConcreteDetailedSection
            Dim PHImat As Double
            PHImat = GFRP_DesignCode.Return_PHI_MAT(True, True)
            myC.SetFromConcreteSection(MyS, 0, True, True, False, 0, True, 0, P3.Concrete, P3.RebarSteel, MyI, P3)
            myC.GenerateEnvelope(P3.RebarSteel, P3.Concrete, MyS, CC, PHImat, MyI, False, False, 0)
            Dim MrR As Double
            Dim MrL As Double
            myC.DetermineAllowableMomentsFromEnvelope(MrR, MrL, 0, True)
            McapBOT = System.Math.Abs(MrR)
            McapTOP = System.Math.Abs(MrL)
            'NOW ASSIGN VcapBOT and vCAPtop
            Dim RCR As New RCsolver
            Dim RCcode As Integer = CC.Index
            Dim MyRcode As Integer
            ' ACI codes select solver code 2 and EC2 selects 0; any other code keeps the Integer
            ' default of 0.
            If CC.IsACI Then
                MyRcode = 2
            ElseIf CC.IsEC2 Then
                MyRcode = 0
            End If
            RCR.Code_Selected = MyRcode
            Dim X2 As New MyXML_Result 'dummy variable
            Dim ShearFlag As Boolean
            Dim Nload As Double
            Dim Dref As Double
            Dim ShearFlag2 As Boolean
            Dim Vres2 As Double
            Dim Vres1 As Double

            Dim Mx As New BeamLoad
            Mx.Mx = 1
            ' Both shear calls use the same solver, section and code; only the sign of the unit
            ' moment Mx differs between them.
            vCAPbot = RCR.ConcreteSection_ShearCapacity(MyS, CC, X2, Mx, False, ShearFlag, Nload, Dref <> 0, MyI, ShearFlag2, 0, Vres1, Vres2)
            Mx.Mx = -1
            vCAPtop = RCR.ConcreteSection_ShearCapacity(MyS, CC, X2, Mx, False, ShearFlag, Nload, Dref <> 0, MyI, ShearFlag2, 0, Vres1, Vres2)
        End Sub
#End Region

#Region "CALCULATION OF REBARS"
        ''' <summary>
        ''' Places bars on every segment, then, for shapes beyond the rectangular one, trims each
        ''' placed bar to the outline shifted by the bottom xx cover. Rectangular footings skip the
        ''' trimming.
        ''' </summary>
        Public Shared Sub GenerateFootingCapBars(ByRef FT As Footing, ByRef MyI As ProjectInformation)
            For Each s As SlabStrip In FT.SlabStrips
                For Each g As SlabStripSegment In s.Strips
                    GenerateBarsSlabStrip(g, FT.z, FT.T, s.IsPileStrip, MyI, s)
                Next g
            Next s
            'here the phase of redistribution of the bars in the pile area

            Dim Path_X() As Double
            Dim Path_Y() As Double
            'for rectangular, pops it from the reinforcement
            If FT.Shape > FooingMainSectionType.rect Then
                Dim px() As Double
                Dim py() As Double
                FT.GeneratePathPTS(px, py, True, True)
                Dim CoverBar As Double = -FT.PreferredReinforcements.RBOTxx.C * MOD_3D_Project.GeneralInfo().ConvDX
                ' Offset_Path writes the shifted outline into Path_X and Path_Y, which every
                ' placed top and bottom bar is then trimmed against.
                Offset_Path(px, py, Path_X, Path_Y, CoverBar, False)
                For Each s As SlabStrip In FT.SlabStrips
                    For Each g As SlabStripSegment In s.Strips
                        For Each b As Rebar3D In g.RPLACEDbot
                            TrimRebarBar3DInteresected(Path_X, Path_Y, b)
                        Next b
                        For Each b As Rebar3D In g.RPLACEDtop
                            TrimRebarBar3DInteresected(Path_X, Path_Y, b)
                        Next b
                    Next g
                Next s
            End If

        End Sub
        ''' <summary>
        ''' Places straight bars parallel to the segment, spread evenly across its width, for each
        ''' bottom and top set with a positive diameter. The count is the set's N, raised to width /
        ''' spacing when spacing governs, and at least one. Bars sit at the centres of N equal
        ''' slices, so width 1 with N 4 puts them at -0.375, -0.125, 0.125 and 0.375. Bottom bars
        ''' lie at ELref plus cover, top bars at ELref + T minus cover.
        ''' </summary>
        Public Shared Sub GenerateBarsSlabStrip(ByRef o As SlabStripSegment, ByRef ELref As Double, ByRef T As Double, ByRef isPileStrip As Boolean, ByRef MyI As ProjectInformation, ByRef st As SlabStrip)
            'preferential spacing
            o.RPLACEDbot.Clear()
            o.RPLACEDtop.Clear()
            Dim alfa As Double = FindAnglefromX(o.N1global, o.N2global)
            Dim betaLocal As Double = alfa + (0.5) * System.Math.PI 'perpendicular to alfa
            ' Pile-strip bars are laid out from the parent strip's global end nodes and follow
            ' PlacementType; bars on other strips use the segment's own nodes.
            If isPileStrip Then
                For Each item As ReinforcementSet In o.RBOT
                    Dim N As Integer = item.N
                    If item.R.D > 0 Then
                        If item.UseSpacing And item.Space > 0 Then
                            Dim S As Double = item.Space
                            ' CInt rounds halves to even. With ConvLD 1, width 1 and spacing 0.3,
                            ' the ratio 3.33 gives 3, while a set N of 5 stays 5.
                            N = CInt(System.Math.Max(N, ((o.Width * MyI.ConvLD) / item.Space)))
                        End If
                        N = System.Math.Max(N, 1)
                        ' The width is split into N equal slices, one bar per slice.
                        Dim step_i As Double = o.Width / N
                        Dim xsta As Double = (-0.5 * o.Width)
                        For i As Integer = 1 To N
                            xsta = (-0.5 * o.Width) + step_i * 0.5 + step_i * (i - 1)
                            Dim N1 As New Node3D()
                            Dim N2 As New Node3D()
                            Dim Off As Double
                            N1.Z = ELref + item.C * MyI.ConvDX
                            N2.Z = ELref + item.C * MyI.ConvDX
                            N1 = OffSetNode3DRad(st.N1global, xsta, betaLocal, 0)
                            N2 = OffSetNode3DRad(st.N2global, xsta, betaLocal, 0)
                            Off = item.C * MyI.ConvDX
                            Select Case o.PlacementType
                                Case 1 'NON PRESTRESSED 
                                    N2 = N1.Clone()
                                    ' For this placement, both ends are measured from the same
                                    ' start node, at distances L1 and L2 along the segment
                                    ' direction.
                                    N1 = OffSetNode3DRad(N1, o.L1, alfa, 0)
                                    N2 = OffSetNode3DRad(N2, o.L2, alfa, 0)
                                Case Else
                                    ' Otherwise the start moves forward and the end moves back by
                                    ' the cover, keeping the bar inside the strip ends.
                                    N1 = OffSetNode3DRad(N1, Off, alfa, 0)
                                    N2 = OffSetNode3DRad(N2, -Off, alfa, 0)
                            End Select

                            ' The elevation is written last, so the bar keeps this value whatever
                            ' the plan offsets returned.
                            N1.Z = ELref + item.C * MyI.ConvDX
                            N2.Z = N1.Z
                            Dim v As New Rebar3D
                            v.R = item.R
                            ' offset and c are stored so that RepositionSlabStripPlacedRebars can
                            ' rebuild the bar later.
                            v.offset = xsta
                            v.c = Off
                            v.N.Add(N1.Clone)
                            v.N.Add(N2.Clone)
                            o.RPLACEDbot.Add(v)
                        Next i
                    End If 'loop diameters
                Next item

                ' Top bars follow the same layout as the bottom bars, with the elevation measured
                ' down from ELref + T.
                For Each item As ReinforcementSet In o.RTOP
                    Dim N As Integer = item.N
                    If item.R.D > 0 Then
                        If item.UseSpacing And item.Space > 0 Then
                            Dim S As Double = item.Space
                            N = CInt(System.Math.Max(N, ((o.Width * MyI.ConvLD) / item.Space)))
                        End If
                        N = System.Math.Max(N, 1)
                        Dim step_i As Double = o.Width / N
                        Dim xsta As Double = (-0.5 * o.Width)
                        For i As Integer = 1 To N
                            xsta = (-0.5 * o.Width) + step_i * 0.5 + step_i * (i - 1)
                            Dim N1 As New Node3D()
                            Dim N2 As New Node3D()
                            Dim Off As Double
                            N1.Z = ELref + T - item.C * MyI.ConvDX
                            N2.Z = ELref + T - item.C * MyI.ConvDX
                            N1 = OffSetNode3DRad(st.N1global, xsta, betaLocal, 0)
                            N2 = OffSetNode3DRad(st.N2global, xsta, betaLocal, 0)
                            Off = item.C * MyI.ConvDX
                            Select Case o.PlacementType
                                Case 1 'NON PRESTRESSED
                                    N2 = N1.Clone()
                                    N1 = OffSetNode3DRad(N1, o.L1, alfa, 0)
                                    N2 = OffSetNode3DRad(N2, o.L2, alfa, 0)
                                Case Else
                                    N1 = OffSetNode3DRad(N1, Off, alfa, 0)
                                    N2 = OffSetNode3DRad(N2, -Off, alfa, 0)
                            End Select

                            N1.Z = ELref + T - item.C * MyI.ConvDX
                            N2.Z = N1.Z
                            Dim v As New Rebar3D
                            v.R = item.R
                            v.c = Off
                            v.N.Add(N1.Clone)
                            v.N.Add(N2.Clone)
                            v.offset = xsta
                            o.RPLACEDtop.Add(v)
                        Next i
                    End If 'loop diameters
                Next item
            Else
                For Each item As ReinforcementSet In o.RBOT
                    Dim N As Integer = item.N
                    If item.R.D > 0 Then
                        If item.UseSpacing And item.Space > 0 Then
                            Dim S As Double = item.Space
                            N = CInt(System.Math.Max(N, ((o.Width * MyI.ConvLD) / item.Space)))
                        End If
                        N = System.Math.Max(N, 1)
                        Dim step_i As Double = o.Width / N
                        Dim xsta As Double = (-0.5 * o.Width)
                        For i As Integer = 1 To N
                            xsta = (-0.5 * o.Width) + step_i * 0.5 + step_i * (i - 1)
                            Dim N1 As New Node3D()
                            Dim N2 As New Node3D()
                            Dim Off As Double
                            N1.Z = ELref + item.C * MyI.ConvDX
                            N2.Z = ELref + item.C * MyI.ConvDX
                            ' Non-pile strips lay bars from the segment's own global ends and pull
                            ' both ends in by the cover, with no PlacementType choice.
                            N1 = OffSetNode3DRad(o.N1global, xsta, betaLocal, 0)
                            N2 = OffSetNode3DRad(o.N2global, xsta, betaLocal, 0)
                            Off = item.C * MyI.ConvDX
                            N1 = OffSetNode3DRad(N1, Off, alfa, 0)
                            N2 = OffSetNode3DRad(N2, -Off, alfa, 0)
                            N1.Z = ELref + item.C * MyI.ConvDX
                            N2.Z = N1.Z
                            Dim v As New Rebar3D
                            v.R = item.R
                            v.c = Off
                            v.offset = xsta
                            v.N.Add(N1.Clone)
                            v.N.Add(N2.Clone)
                            o.RPLACEDbot.Add(v)
                        Next i
                    End If 'loop diameters
                Next item

                For Each item As ReinforcementSet In o.RTOP
                    Dim N As Integer = item.N
                    If item.R.D > 0 Then
                        If item.UseSpacing And item.Space > 0 Then
                            Dim S As Double = item.Space
                            N = CInt(System.Math.Max(N, ((o.Width * MyI.ConvLD) / item.Space)))
                        End If
                        N = System.Math.Max(N, 1)
                        Dim step_i As Double = o.Width / N
                        Dim xsta As Double = (-0.5 * o.Width)
                        For i As Integer = 1 To N
                            xsta = (-0.5 * o.Width) + step_i * 0.5 + step_i * (i - 1)
                            Dim N1 As New Node3D()
                            Dim N2 As New Node3D()
                            Dim Off As Double
                            N1.Z = ELref + T - item.C * MyI.ConvDX
                            N2.Z = ELref + T - item.C * MyI.ConvDX
                            N1 = OffSetNode3DRad(o.N1global, xsta, betaLocal, 0)
                            N2 = OffSetNode3DRad(o.N2global, xsta, betaLocal, 0)
                            Off = item.C * MyI.ConvDX
                            N1 = OffSetNode3DRad(N1, Off, alfa, 0)
                            N2 = OffSetNode3DRad(N2, -Off, alfa, 0)
                            N1.Z = ELref + T - item.C * MyI.ConvDX
                            N2.Z = N1.Z
                            Dim v As New Rebar3D
                            v.R = item.R
                            v.offset = xsta
                            v.c = Off
                            v.N.Add(N1.Clone)
                            v.N.Add(N2.Clone)
                            o.RPLACEDtop.Add(v)
                        Next i
                    End If 'loop diameters
                Next item
            End If


        End Sub

        ''' <summary>
        ''' general procedure for calculating placed bars
        ''' </summary>
        ''' <param name="F"></param>
        ''' <remarks></remarks>
        Public Shared Sub RepositionSlabStripPlacedRebars(ByRef F As Footing)
            ' Rebuilds the placed bars on every segment of F from the footing's elevation z and
            ' thickness T.
            For Each s As SlabStrip In F.SlabStrips
                For Each g As SlabStripSegment In s.Strips
                    RepositionSlabStripPlacedRebars(g, F.z, F.T)
                Next g
            Next s
        End Sub
        ''' <summary>
        ''' Recomputes each bar's two nodes from the offset and cover stored at placement, using the
        ''' segment's global ends. Each bar is offset across the width, its ends are pulled in by
        ''' the cover, bottom bars go to ELref + c and top bars to ELref + T - c. Bar diameters and
        ''' counts are left as they are.
        ''' </summary>
        Public Shared Sub RepositionSlabStripPlacedRebars(ByRef o As SlabStripSegment, ByRef ELref As Double, ByRef T As Double)
            Dim alfa As Double = FindAnglefromX(o.N1global, o.N2global)
            Dim betaLocal As Double = alfa + (0.5) * System.Math.PI 'perpendicular to alfa
            For Each g As Rebar3D In o.RPLACEDbot
                Dim Ofsx As Double = g.offset
                Dim N1 As New Node3D()
                Dim N2 As New Node3D()
                Dim Off As Double
                N1.Z = ELref + g.c
                N2.Z = ELref + g.c
                N1 = OffSetNode3DRad(o.N1global, Ofsx, betaLocal, 0)
                N2 = OffSetNode3DRad(o.N2global, Ofsx, betaLocal, 0)
                Off = g.c
                N1 = OffSetNode3DRad(N1, Off, alfa, 0)
                N2 = OffSetNode3DRad(N2, -Off, alfa, 0)
                N1.Z = ELref + g.c
                N2.Z = N1.Z
                g.N.Clear()
                g.N.Add(N1.Clone)
                g.N.Add(N2.Clone)
            Next g

            For Each g As Rebar3D In o.RPLACEDtop
                Dim Ofsx As Double = g.offset
                Dim N1 As New Node3D()
                Dim N2 As New Node3D()
                Dim Off As Double
                N1.Z = ELref + T - g.c
                N2.Z = ELref + T - g.c
                N1 = OffSetNode3DRad(o.N1global, Ofsx, betaLocal, 0)
                N2 = OffSetNode3DRad(o.N2global, Ofsx, betaLocal, 0)
                Off = g.c
                N1 = OffSetNode3DRad(N1, Off, alfa, 0)
                N2 = OffSetNode3DRad(N2, -Off, alfa, 0)
                N1.Z = ELref + T - g.c
                N2.Z = N1.Z
                g.N.Clear()
                g.N.Add(N1.Clone)
                g.N.Add(N2.Clone)
            Next g

        End Sub

        ''' <summary>
        ''' When a bar crosses the outline, each end lying outside the polygon moves to the nearest
        ''' crossing point. Example: a bar from (-1, 0) to (5, 0) over a square 0..4 crosses at (0,
        ''' 0) and (4, 0), so the start moves to (0, 0) and the end to (4, 0). Ends inside are
        ''' untouched, and bars with fewer than two nodes are skipped.
        ''' </summary>
        Public Shared Sub TrimRebarBar3DInteresected(ByRef xp() As Double, ByRef yp() As Double, ByRef R3 As Rebar3D)
            Dim xx() As Double
            Dim yy() As Double
            If R3.N.Count > 1 Then
                ' Path_Segment_Intersect_List returns, in xx and yy, the outline crossings of the
                ' bar's line from its first node to its second.
                If Path_Segment_Intersect_List(xp, yp, R3.N(0).X, R3.N(0).Y, R3.N(1).X, R3.N(1).Y, xx, yy) Then
                    Dim MyCover As Double = R3.c
                    Dim FakeCover As Double = 0.25
                    FakeCover = 12 * MOD_3D_Project.GeneralInfo().ConvDX
                    ' PointInPolygon decides whether an end is inside; an end that is inside stays
                    ' where it is.
                    If Not (PointInPolygon(xp, yp, R3.N(0).X, R3.N(0).Y)) Then
                        Dim mydist As Double = Math.Sqrt((R3.N(0).X - xx(0)) ^ 2 + (R3.N(0).Y - yy(0)) ^ 2)
                        Dim ip As Integer = 0
                        For i As Integer = 1 To xx.GetUpperBound(0)
                            Dim dist As Double = Math.Sqrt((R3.N(0).X - xx(i)) ^ 2 + (R3.N(0).Y - yy(i)) ^ 2)
                            If dist < mydist Then
                                ip = i
                                mydist = dist
                            End If
                        Next i
                        R3.N(0).X = xx(ip)
                        R3.N(0).Y = yy(ip)

                    End If

                    If Not (PointInPolygon(xp, yp, R3.N(1).X, R3.N(1).Y)) Then
                        Dim mydist As Double = Math.Sqrt((R3.N(1).X - xx(0)) ^ 2 + (R3.N(1).Y - yy(0)) ^ 2)
                        Dim ip As Integer = 0
                        For i As Integer = 1 To xx.GetUpperBound(0)
                            Dim dist As Double = Math.Sqrt((R3.N(1).X - xx(i)) ^ 2 + (R3.N(1).Y - yy(i)) ^ 2)
                            If dist < mydist Then
                                ip = i
                                mydist = dist
                            End If
                        Next i
                        R3.N(1).X = xx(ip)
                        R3.N(1).Y = yy(ip)
                    End If

                End If
            End If

        End Sub
#End Region

#Region "DESIGN OF SLAB STRIPS"
        ''' <summary>
        ''' Redesigns the pile strips and the other strips as two separate sets, so each set gets
        ''' its own governing strip. When either set changes, all bars are placed again. The return
        ''' value says whether anything changed.
        ''' </summary>
        Public Shared Function Redesign_FootingReinforcement(ByRef F As Footing, ByRef MyResult As String, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Boolean
            Dim out As Boolean
            Dim MyC As ConcreteCode = ConcreteCodes(DS.ConcCodeIndex)
            Dim Cind As Integer = DS.ConcCodeIndex
            'first pile strip--refining rebars for limiting spacing to x2 the slab thickness
            Dim vps As List(Of SlabStrip) = F.ReturnListOfPileStripMatch(True)
            Dim ldirList As New List(Of Double)
            ' TreatAsSlab is passed as True for both sets.
            Dim TreatAsSlab As Boolean = True
            F.ReturnListOfAngleDirectionsForSlabStrips(vps, 5)
            Dim outpile As Boolean
            If vps.Count > 0 Then
                outpile = Redesign_SlabStripSet(P3, vps, F, MyResult, MyC, Cind, DS, TreatAsSlab, " for pile strips ")
            End If
            Dim vsoil As List(Of SlabStrip) = F.ReturnListOfPileStripMatch(False)
            ldirList = New List(Of Double)
            F.ReturnListOfAngleDirectionsForSlabStrips(vsoil, 5)
            Dim outsoil As Boolean
            If vsoil.Count > 0 Then
                outsoil = Redesign_SlabStripSet(P3, vsoil, F, MyResult, MyC, Cind, DS, TreatAsSlab, " between piles ")
            End If
            ' GenerateFootingCapBars rebuilds the bars from the new sets only when something
            ' changed.
            If outpile Or outsoil Then
                GenerateFootingCapBars(F, DS.ProjectInfo)
            End If

            If outpile Or outsoil Then
                out = True
            Else
                out = False
            End If
            Return out
        End Function
        ''' <summary>
        ''' Finds the strip with the largest positive moment per width and the one with the largest
        ''' negative moment per width. It redesigns the first for top steel and the second for
        ''' bottom steel, then copies each optimized set from that strip's first segment to every
        ''' segment of the other strips. The minimum spacing is 3, or ConvLD * 0.1 when UnitSystem
        ''' is above 1; -1 is passed as the maximum.
        ''' </summary>
        Public Shared Function Redesign_SlabStripSet(ByRef P3 As Project3D_Deep, ByRef vps As List(Of SlabStrip), ByRef F As Footing, ByRef MyResult As String,
                                                     ByRef MyC As ConcreteCode, ByRef ConcreteCodeIndex As Integer,
                                                     ByRef DS As DesignSection, ByVal TreatAsSlab As Boolean,
                                                        Optional ByVal addDescribe As String = "") As Boolean
            'calculate most severe strip
            Dim OPTTOP As Boolean = False
            Dim OPTBOT As Boolean = False
            Dim UPDATE As Boolean = True
            Dim iMaxStripUP As Integer
            Dim iMinStripUP As Integer
            If vps.Count > 0 Then
                Dim MinSpacingSlabS As Double = 3
                If DS.ProjectInfo.UnitSystem > 1 Then MinSpacingSlabS = DS.ProjectInfo.ConvLD * 0.1
                Dim MaxSpacingSlabS As Double = -1
                ' UPDATE is True, so the strips are ranked on the global envelope fields.
                iMaxStripUP = ReturnSlabStripMaxMomentPerWidthIndex(vps, UPDATE)
                iMinStripUP = ReturnSlabStripMinMomentPerWidthIndex(vps, UPDATE)
                If iMaxStripUP >= 0 Then OPTTOP = Redesign_SlabStrip(P3, vps(iMaxStripUP), F, MyResult, MyC, ConcreteCodeIndex, DS, True, False, addDescribe & " max top moment ", TreatAsSlab, MinSpacingSlabS, MaxSpacingSlabS)
                If iMinStripUP >= 0 Then OPTBOT = Redesign_SlabStrip(P3, vps(iMinStripUP), F, MyResult, MyC, ConcreteCodeIndex, DS,
                                                                 False, True, addDescribe & " max bottom moment ", TreatAsSlab, MinSpacingSlabS, MaxSpacingSlabS)
                If OPTTOP Then
                    ' The message names the first top bar of the governing strip.
                    MyResult &= "Top reinforcement optimized " & addDescribe & vps(iMaxStripUP).Strips(0).RTOP(0).R.Name
                    For iB As Integer = 0 To vps.Count - 1
                        If iB <> iMaxStripUP Then
                            ' Every segment of the other strips takes the governing strip's
                            ' first-segment top set, replacing what it held.
                            For Each ss As SlabStripSegment In vps(iB).Strips
                                vps(iMaxStripUP).Strips(0).CloneTopReinforcementSetTo(ss)
                            Next
                        End If
                    Next iB
                End If

                If OPTBOT Then
                    ' Bottom steel is spread in the same way from the strip with the largest
                    ' negative moment per width.
                    MyResult &= "Bottom reinforcement optimized " & addDescribe & vps(iMinStripUP).Strips(0).RBOT(0).R.Name
                    For iB As Integer = 0 To vps.Count - 1
                        If iB <> iMinStripUP Then
                            For Each ss As SlabStripSegment In vps(iB).Strips
                                vps(iMinStripUP).Strips(0).CloneBotReinforcementSetTo(ss)
                            Next
                        End If
                    Next iB
                End If
            End If
            If OPTBOT Or OPTTOP Then Return True Else Return False
        End Function
        ''' <summary>
        ''' Builds design load cases from one strip's envelope and hands them to the RC optimizer.
        ''' Requesting both faces gives two cases; a single face gives one. Moments change sign
        ''' before use: top-only with MmaxUglobal 80 gives Mx(0) = -80, and bottom-only with MminU
        ''' -60 gives Mx(0) = 60. Shear is the largest |Vmax| over the segments. Axial force,
        ''' weak-axis moment, torsion and the second shear stay at zero.
        ''' </summary>
        Public Shared Function Redesign_SlabStrip(ByRef P3 As Project3D_Deep, ByRef MyS As SlabStrip, ByRef F As Footing, ByRef MyResult As String,
                                                   ByRef MyC As ConcreteCode, ByRef ConcreteCodeIndex As Integer,
                                                   ByRef DS As DesignSection, ByVal PassTopReinforcement As Boolean,
                                                    ByVal PassBotReinforcement As Boolean, ByVal AddBaseDescribe As String,
                                                   Optional ByVal TreatAsSlab As Boolean = False,
                                                   Optional ByVal MinSpacing As Double = -1, Optional ByVal MaxSpacing As Double = -1) As Boolean

            Dim OPT As Boolean = False
            Dim ND As Integer
            Dim m As Integer

            Dim ex() As BeamLoad 'only one case for external
            Dim Data As Integer
            Dim SoilG As New General_SoilCode
            SoilG.ResetCases(0)
            ND = -1
            Dim GammaR As Double = 0.7
            Dim PHIlimit As Double = 2.0
            Dim UseEQ As Boolean = False
            Dim Myp() As Double
            Dim VI() As Double
            Dim VII() As Double
            Dim Mx() As Double
            Dim Myy() As Double
            Dim Torsion() As Double
            ' Seismic detailing is requested when the design section asks for it and at least one
            ' stage uses EQ.
            If DS.ExamineHighSeismicReinfRequire Then
                For Each stg In DS.Stages
                    If stg.EQ_Use Then UseEQ = True
                Next stg
            End If
            If PassBotReinforcement And PassTopReinforcement Then
                ReDim Myp(1)
                ReDim VI(1)
                ReDim VII(1)
                ReDim Mx(1)
                ReDim Myy(1)
                ReDim Torsion(1)
                For Each s As SlabStripSegment In MyS.Strips
                    Mx(0) = Math.Max(Mx(0), -s.MmaxUglobal)
                    Mx(1) = Math.Min(Mx(1), -s.MminUglobal)
                    VI(0) = Math.Max(VI(0), Math.Abs(s.VmaxUglobal))
                    ' VI(1) mirrors VI(0), so both cases carry the same shear.
                    VI(1) = VI(0)
                    Dim ConcMatIndex As Integer = s.ConcMatIndex
                    Dim RebarMatIndex As Integer = s.RebarMatIndex
                Next s
            ElseIf PassTopReinforcement Then
                ReDim Myp(0)
                ReDim VI(0)
                ReDim VII(0)
                ReDim Mx(0)
                ReDim Myy(0)
                ReDim Torsion(0)
                For Each s As SlabStripSegment In MyS.Strips
                    Mx(0) = Math.Min(Mx(0), -s.MmaxUglobal)
                    VI(0) = Math.Max(VI(0), Math.Abs(s.VmaxUglobal))
                    Dim ConcMatIndex As Integer = s.ConcMatIndex
                    Dim RebarMatIndex As Integer = s.RebarMatIndex
                Next s
            ElseIf PassBotReinforcement Then
                ReDim Myp(0)
                ReDim VI(0)
                ReDim VII(0)
                ReDim Mx(0)
                ReDim Myy(0)
                ReDim Torsion(0)
                For Each s As SlabStripSegment In MyS.Strips
                    Mx(0) = Math.Max(Mx(0), -s.MminU)
                    VI(0) = Math.Max(VI(0), Math.Abs(s.VmaxU))
                    Dim ConcMatIndex As Integer = s.ConcMatIndex
                    Dim RebarMatIndex As Integer = s.RebarMatIndex
                Next s

            End If
            Data = 0
            Dim ConcSec As New ConcreteSection(Data)
            ' Hcap uses ConvLD, matching the breadth conversion inside
            ' GenerateConcreteSectionFromStripSeg.
            Dim Hcap As Double = F.T * DS.ProjectInfo.ConvLD
            ' The section is built from the first segment only, so its width and materials
            ' represent the whole strip.
            ConcSec = GenerateConcreteSectionFromStripSeg(MyS.Strips(0), Hcap, DS.ProjectInfo)
            Try
                Dim nold As Integer = Myp.GetUpperBound(0)
                ReDim ex(nold)
                ' j2 holds one factor of 1 for each load case.
                Dim j2(nold) As Double
                For m = 0 To nold
                    j2(m) = 1
                    ex(m).P = Myp(m)
                    ex(m).Mx = Mx(m)
                    ex(m).Myy = Myy(m)
                    ex(m).T = Torsion(m)
                    ex(m).Vx = VI(m)
                    ex(m).Vy = VII(m)
                Next m
                Dim rct As New RCsolver
                ' The solver is given the design code from DS before optimizing.
                rct.PassConcreteCodeSettings(ConcreteCodes(DS.ConcCodeIndex), DS.ConcCodeIndex)

                ' When the optimizer reports success, ConcSec's bar sets are read back below.
                OPT = rct.OptimizeConcreteSectionWithMinMaxSpacing(ConcSec, P3, False, MyC, ConcreteCodeIndex, UseEQ, DS.ProjectInfo, 0.0#, False, j2, ex, GammaR, PHIlimit, P3.RebarSteel, P3.Concrete, MyResult, DS.SizeStandard, False, False, 1, AddBaseDescribe, TreatAsSlab, MinSpacing, MaxSpacing)
                If OPT Then
                    For Each s As SlabStripSegment In MyS.Strips
                        ' Every segment of the strip receives the same optimized bars for the
                        ' requested faces.
                        PassConcreteSectionToSlabStrip(s, ConcSec, DS.ProjectInfo, PassTopReinforcement, PassBotReinforcement)
                    Next s
                End If
            Catch ex2 As Exception
                ' An exception is reported into MyResult instead of propagating; OPT keeps the
                ' value it had at that point.
                MyResult &= "Reinforcement optimization error" & AddBaseDescribe & ": " & ex2.Message
            End Try


            Return OPT
        End Function
        ''' <summary>
        ''' Copies the optimizer's bars onto a segment for the chosen faces and switches each set to
        ''' spacing mode. The spacing is width * ConvLD over the bar count: 4 bars over 12 give
        ''' spacing 3, and the count is then recomputed from that spacing, giving 4 again.
        ''' </summary>
        Public Shared Sub PassConcreteSectionToSlabStrip(ByRef o As SlabStripSegment, ByRef C As ConcreteSection, ByRef MyI As ProjectInformation, ByVal PassTopReinforcement As Boolean, ByVal PassBotReinforcement As Boolean)
            If PassBotReinforcement Then
                o.RBOT.Clear()
                Dim NC As Integer = C.RSbot.GetUpperBound(0)
                For i As Integer = 0 To NC
                    Dim item As New ReinforcementSet
                    item = C.RSbot(i).clone()
                    item.UseSpacing = True
                    item.Space = o.Width * MyI.ConvLD / item.N 'experimental
                    item.N = (o.Width * MyI.ConvLD / item.Space)
                    o.RBOT.Add(item)
                Next
            End If
            If PassTopReinforcement Then
                o.RTOP.Clear()
                Dim NC As Integer = C.RStop.GetUpperBound(0)
                For i As Integer = 0 To NC
                    Dim item As New ReinforcementSet
                    item = C.RStop(i).clone()
                    item.UseSpacing = True
                    item.Space = o.Width * MyI.ConvLD / item.N 'experimental
                    item.N = (o.Width * MyI.ConvLD / item.Space)
                    o.RTOP.Add(item)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Ranks strips by positive moment per unit width, taking the largest over each strip's
        ''' segments. rmax starts at 0, so only positive values can win, and -1 means none did.
        ''' Example: widths 1 and 2 with MmaxUglobal 40 and 60 give 40 and 30, so index 0 wins.
        ''' </summary>
        Public Shared Function ReturnSlabStripMaxMomentPerWidthIndex(ByRef L As List(Of SlabStrip), ByVal UseGlobal As Boolean) As Integer
            Dim out As Integer = -1
            If L.Count = 0 Then Return -1
            Dim rmax As Double = 0
            If UseGlobal Then
                For i As Integer = 0 To L.Count - 1
                    For Each s As SlabStripSegment In L(i).Strips
                        ' Dividing by width ranks strips by moment intensity rather than by total
                        ' moment.
                        If s.MmaxUglobal / s.Width > rmax Then
                            rmax = s.MmaxUglobal / s.Width
                            out = i
                        End If
                    Next
                Next i
            Else
                For i As Integer = 0 To L.Count - 1
                    For Each s As SlabStripSegment In L(i).Strips
                        If s.MmaxU / s.Width > rmax Then
                            rmax = s.MmaxU / s.Width
                            out = i
                        End If
                    Next
                Next i

            End If
            Return out
        End Function
        ''' <summary>
        ''' Ranks strips by the magnitude of the negative moment per width. Returns -1 when the list
        ''' is empty or every value is zero.
        ''' </summary>
        Public Shared Function ReturnSlabStripMinMomentPerWidthIndex(ByRef L As List(Of SlabStrip), ByVal UseGlobal As Boolean) As Integer
            Dim out As Integer = -1
            If L.Count = 0 Then Return -1
            Dim rmax As Double = 0 'examine least min moment
            If UseGlobal Then
                For i As Integer = 0 To L.Count - 1
                    For Each s As SlabStripSegment In L(i).Strips
                        If Math.Abs(s.MminUglobal / s.Width) > rmax Then
                            rmax = Math.Abs(s.MminUglobal / s.Width)
                            out = i
                        End If
                    Next
                Next i
            Else
                For i As Integer = 0 To L.Count - 1
                    For Each s As SlabStripSegment In L(i).Strips
                        If Math.Abs(s.MminU / s.Width) > rmax Then
                            rmax = Math.Abs(s.MminU / s.Width)
                            out = i
                        End If
                    Next
                Next i
            End If
            Return out
        End Function
#End Region

#Region "PUNCHING"
        ''' <summary>
        ''' Rebuilds the punching perimeters for every case index of F.IsActive. Each case gets one
        ''' compression entry and one tension entry, even when empty, so StageRes and
        ''' StageResTension stay aligned with the cases. A pile active in the case gets a
        ''' compression perimeter, and piles with a header plate also get a tension one. Soil
        ''' footings end with both lists empty.
        ''' </summary>
        Public Shared Sub CalculatePunchingZones(ByRef F As Footing, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            'first generate a zone for shear punching for every pile and for every stage
            F.PunchingResults.StageRes.Clear()
            F.PunchingResults.StageResTension.Clear()
            If F.MaterialType <> FoundationMaterial.Soil Then
                Dim xFoot() As Double
                Dim yFoot() As Double
                F.GeneratePathPTS(xFoot, yFoot, True, True)
                For i As Integer = 0 To F.IsActive.GetUpperBound(0) 'loop all cases (can be later limited)
                    Dim CaseRes As New PunchingShearStageResults
                    Dim CaseResTens As New PunchingShearStageResults
                    CaseRes.MyN = i
                    Dim iP As Integer = -1
                    For Each p As FootingPile In F.Piles
                        ' iP counts every pile, active or not, so it stays the pile's index in
                        ' F.Piles.
                        iP += 1
                        If p.MyPile.IsActive(i) Then
                            Dim casePiles As New PunchingShearPerimeter
                            ' The compression perimeter is built with LookAtTension set to False.
                            casePiles = GenerateInitialPunchingZone(p, F.T, xFoot, yFoot, DS.ProjectInfo, F, iP, i, False, P3)
                            CaseRes.Cases.Add(casePiles)
                            If p.UseHeaderPlate Then
                                Dim casePiles_2 As New PunchingShearPerimeter
                                ' The tension perimeter for a header plate goes into CaseResTens.
                                casePiles_2 = GenerateInitialPunchingZone(p, F.T, xFoot, yFoot, DS.ProjectInfo, F, iP, i, True, P3)
                                CaseResTens.Cases.Add(casePiles_2)
                            End If
                        End If
                    Next p
                    F.PunchingResults.StageRes.Add(CaseRes)
                    F.PunchingResults.StageResTension.Add(CaseResTens)
                Next i
            End If
        End Sub
        ''' <summary>
        ''' Generate an undeformed perimeter around pile –different generation for different pile types on any foundation with given size
        ''' </summary>
        ''' <param name="p"></param>
        ''' <param name="T"></param>
        ''' <remarks></remarks>
        Public Shared Function GenerateInitialPunchingZone(ByRef p As FootingPile, ByRef T As Double, ByRef xF() As Double, ByRef yF() As Double, ByRef MyI As ProjectInformation, ByRef F As Footing, ByRef iPILE As Integer, ByRef MyN As Integer, ByVal LookAtTension As Boolean, ByRef P3 As Project3D_Deep) As PunchingShearPerimeter
            ' Builds the punching perimeter of one pile. The pile's plan footprint is offset by a
            ' depth value and then cut against the footing outline. The depth value is half of T
            ' less embedment and plate thickness, or half the embedment for tension checks.
            Dim out As New PunchingShearPerimeter
            Dim OffSet As Double = 0
            If p.UseHeaderPlate Then
                ' Only a positive plate thickness adds to the offset.
                If p.PlateT > 0 Then OffSet = p.PlateT
            End If
            'find plane H of offset
            Dim hBackOffSet As Double = 0.5 * (T - Math.Max(p.EmbedmentIntoCap + OffSet, 0) * MyI.ConvDX)
            ' Example: T = 3, embedment 0.5, no plate and ConvDX 1 give 0.5 * (3 - 0.5) = 1.25;
            ' the tension case gives 0.25.
            If LookAtTension Then hBackOffSet = 0.5 * p.EmbedmentIntoCap * MyI.ConvDX

            ' The footprint turns by the footing angle less the pile's own rotation, converted
            ' with RAD.
            Dim ang As Double = F.THETA - p.localROT
            Dim ang_rad As Double = RAD(ang)
            'center line pile rotated
            Dim pCNT As New List(Of Node3D)
            Select Case p.MyPile.IsHelical()
                Case Is = True
                    ' A helical pile without a plate uses the anchor's coordinate path. With a
                    ' positive plate size, the footprint is a square of side PlateB, with the node
                    ' at index 4 removed.
                    If Not p.UseHeaderPlate Then

                        Dim AN As Helical_Anchor = P3.HelicalAnchors(p.MyPile.MyPile.Index)
                        pCNT = AN.ReturnCoordinatePath(p.MyPile.X, p.MyPile.Y, MyI.ConvDX, ang_rad)
                        'special code for penetrating plate
                        If P3.HelicalAnchors(p.MyPile.MyPile.Index).SectionType = HeliacalSectionType.CircularTube Or P3.HelicalAnchors(p.MyPile.MyPile.Index).HasExternalPipe Or P3.HelicalAnchors(p.MyPile.MyPile.Index).HasExternalRC Then
                        End If
                    Else 'there is a plate
                        If p.PlateB > 0 Then
                            Dim Bz As Double = p.PlateB * MyI.ConvDX
                            Dim Dz As Double = Bz
                            pCNT.Clear()
                            pCNT = SetPathRect(Dz, Bz, p.MyPile.X, p.MyPile.Y, ang_rad, True)
                            pCNT.RemoveAt(4)
                        End If
                    End If
                Case Else 'not helical
                    Dim I1 As New ConcreteSection(1)
                    Dim ncos As Integer = p.MyPile.MyPile.Li(0).NonHelicalIndex
                    CopySections(P3.NonHelicalSections(ncos).getConcreteSection(), I1)
                    Dim nonhel As New ConcreteDetailedSection
                    nonhel.SetFromConcreteSection(I1, 0, True, False, True, 0, I1.IsBeam, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo, P3)
                    Select Case I1.Type
                        Case Is = PR_type.substructure
                            'assuming circular cross section
                            Select Case I1.SteelBMS(0).BM.Type
                                ' Pipes and round bars give a circle with radius half the section
                                ' depth; other steel shapes give a rectangle of depth D and width
                                ' bf.
                                Case Is = STEEL_SHAPE.PIPE, STEEL_SHAPE.R
                                    'circle
                                    Dim Drad As Double = I1.SteelBMS(0).BM.D * 0.5 * MyI.ConvDX
                                    pCNT = Mod_Math.SetCircularNodePath(Drad, p.MyPile.X, p.MyPile.Y, True)
                                Case Else
                                    Dim w As Double = I1.SteelBMS(0).BM.bf * MyI.ConvDX
                                    Dim d As Double = I1.SteelBMS(0).BM.D * MyI.ConvDX
                                    pCNT = SetPathRect(d, w, p.MyPile.X, p.MyPile.Y, ang_rad, True)
                            End Select
                            ' A header plate with a positive size replaces the steel footprint
                            ' with a square of side PlateB.
                            If p.UseHeaderPlate Then 'rectangular section
                                If p.PlateB > 0 Then
                                    pCNT.Clear()
                                    Dim Bz As Double = p.PlateB * MyI.ConvDX
                                    Dim Dz As Double = Bz
                                    pCNT = SetPathRect(Dz, Bz, p.MyPile.X, p.MyPile.Y, ang_rad, True)
                                End If
                            End If


                        Case Else
                            ' Other section types take vertices from polygon 1 of the detailed
                            ' section, starting at index 1, then scale them by ConvDX and
                            ' translate them by the pile's local position plus the footing
                            ' position.
                            For i As Integer = 1 To nonhel.MyPoly.polygons(1).vertex.Count - 1
                                pCNT.Add(New Node3D With {.X = nonhel.MyPoly.polygons(1).vertex(i).x, .Y = nonhel.MyPoly.polygons(1).vertex(i).y})
                            Next i
                            Dim dx As Double = p.localX + F.x
                            Dim dy As Double = p.localY + F.y
                            'scale to units and translate to the pile position
                            For Each n As Node3D In pCNT
                                n.X *= MyI.ConvDX
                                n.Y *= MyI.ConvDX
                                n.Z *= MyI.ConvDX
                                n.X += dx
                                n.Y += dy
                            Next n
                    End Select
            End Select


            'initial path
            Dim pINTERN As New List(Of Node3D)
            ' The footprint is offset by the negative depth value, and that offset path is what
            ' gets clipped.
            pINTERN = Offset_NodePathXYplane(pCNT, -hBackOffSet, False)
            Dim poLY As New sPolylineType
            ' Every outline point becomes a vertex at zero elevation, and the polyline is then
            ' marked closed.
            For i As Integer = 0 To xF.Count - 1 'assume closed polygon 
                poLY.addVertex(New sPolylineVertexType(xF(i), yF(i), 0))
            Next i
            poLY.closed = True
            Dim PinternPoly As New sPolylineType
            For i As Integer = 0 To pINTERN.Count - 1
                PinternPoly.addVertex(New sPolylineVertexType(pINTERN(i).X, pINTERN(i).Y, pINTERN(i).Z))
            Next i

            PinternPoly.closed = True
            ' CalculateShortestPath returns pieces of the offset path plus connectors to the
            ' footing edge, and each becomes one LinePath.
            Dim myPaths As List(Of sPolylineType) = CalculateShortestPath(poLY, PinternPoly)
            If myPaths IsNot Nothing Then
                For Each pathPOLY As sPolylineType In myPaths
                    Dim mypaths1 As New List(Of Node3D)
                    For Each segm As sPolylineVertexType In pathPOLY.vertex
                        mypaths1.Add(New Node3D With {.X = segm.x, .Y = segm.y, .Z = segm.z})
                    Next segm
                    Dim myPath As New LinePath
                    myPath.PTS.AddRange(mypaths1)
                    out.PERS.Add(myPath)
                Next
                ' An empty result means no piece qualified, so the whole offset path is used,
                ' closed by repeating its first node unless the last node already matches it in
                ' plan.
                If myPaths.Count = 0 Then
                    'in case intern path is inside the centerline path then copy pInter and translate
                    Dim myPath As New LinePath
                    myPath.PTS.AddRange(pINTERN)
                    If pINTERN.Count > 0 Then
                        If pINTERN(0).NodeMatchesToPlan(pINTERN(pINTERN.Count - 1), 8) Then
                        Else
                            myPath.PTS.Add(pINTERN(0).Clone())
                        End If

                    End If
                    out.PERS.Add(myPath)
                End If
            Else
                Dim myPath As New LinePath
                myPath.PTS.AddRange(pINTERN)
                If pINTERN.Count > 0 Then
                    If pINTERN(0).NodeMatchesToPlan(pINTERN(pINTERN.Count - 1), 8) Then
                    Else
                        myPath.PTS.Add(pINTERN(0).Clone())
                    End If

                End If
                out.PERS.Add(myPath)
            End If

            ' iPILE ties the perimeter to its pile for the load and depth lookups in
            ' PunchingShearPerimeterCalcCapEtc.
            out.iPILE = iPILE
            out.PileName = p.MyPile.MyPile.Name

            Return out
        End Function
        ''' <summary>
        ''' Cuts a pile's punching path where it meets the footing edge and links it to that edge.
        ''' Inner edges inside the outline are kept, edges crossing it are replaced by their
        ''' crossing points, and edges fully outside are dropped. With more than two crossings, the
        ''' longest piece between crossings is used. Short results are returned directly. Otherwise
        ''' each vertex seeks a connector to the nearest outer segment, unsuitable connectors are
        ''' cancelled, and runs of free vertices between connectors are returned together with the
        ''' connectors.
        ''' </summary>
        Public Shared Function CalculateShortestPath(ByVal polyOuter As sPolylineType, ByVal polyInnerOriginal As sPolylineType) As List(Of sPolylineType)
            Dim out As New List(Of sPolylineType)
            Dim cases(polyInnerOriginal.maxVertex) As Boolean
            Dim anythingOutside As Boolean = False
            For i As Integer = 0 To polyInnerOriginal.vertex.Count - 1
                Dim ver As sVertexType = polyInnerOriginal.vertex(i)
                ' cases(i) is True for a vertex outside the outer polygon.
                If polyOuter.containsVertex(ver) Then
                    cases(i) = False
                Else
                    cases(i) = True
                    anythingOutside = True
                End If
            Next

            Dim polyInnerKeep As New sPolylineType
            Dim TempInterSecCount As Integer = 0
            Dim CornerPointsFound As Integer = 0
            Dim indexOfSecondaryCorner As New List(Of Integer)
            If anythingOutside Then
                For i As Integer = 0 To polyInnerOriginal.vertex.Count - 1
                    Dim ii As Integer = i Mod polyInnerOriginal.vertex.Count
                    Dim ii1 As Integer = ((i + 1) Mod (polyInnerOriginal.vertex.Count))
                    ' Both ends inside: the edge is kept. One end inside: the crossing with the
                    ' outline replaces the outside part. Both ends outside: nothing is kept.
                    If (Not cases(ii)) And (Not cases(ii1)) Then
                        polyInnerKeep.addVertex(polyInnerOriginal.vertex(ii))
                        polyInnerKeep.addVertex(polyInnerOriginal.vertex(ii1))
                    ElseIf Not (cases(ii) And cases(ii1)) Then
                        'it means it has to go through the secant polyon of the outer polyline
                        Dim segm As slineType = polyInnerOriginal.getSegmentFromIndex(ii)
                        ' calcIntersectPointsWithLine gives the outline crossings of this edge.
                        Dim PTINT As List(Of sVertexType) = polyOuter.calcIntersectPointsWithLine(segm)
                        ' With several crossings, only points on the segment count. For a segment
                        ' (0,0)-(4,0), the point (1,0) gives 1 + 3 - 4 = 0 and is kept, while
                        ' (5,0) gives 5 + 1 - 4 = 2 and is rejected.
                        If PTINT.Count = 1 Then
                            'found the only one point inters
                            polyInnerKeep.addVertex(PTINT(0))
                            CornerPointsFound += 1
                        Else
                            For Each ptcomp As sVertexType In PTINT
                                If segm.pointOnWhichSide(ptcomp, 0) <> sidePosition.onOtherSide Then
                                    If (segm.vertex(0).distanceToVertex(ptcomp) + segm.vertex(1).distanceToVertex(ptcomp) - segm.length()) < 0.001 Then
                                        polyInnerKeep.addVertex(ptcomp)
                                        CornerPointsFound += 1
                                    End If
                                End If
                            Next
                        End If
                        ' TempInterSecCount ends as the index of the last crossing added, and
                        ' indexOfSecondaryCorner lists each crossing index in order.
                        TempInterSecCount = polyInnerKeep.vertex.Count - 1
                        'add this to the list
                        indexOfSecondaryCorner.Add(TempInterSecCount)
                        ' The inside end of a crossing edge follows its crossing point.
                        If Not cases(ii1) Then polyInnerKeep.addVertex(polyInnerOriginal.vertex(ii1))
                    End If
                Next i
                If Not cases(0) Then
                    'In case that origin has changed , setverices from tempInerSecCount to end
                    Dim newpolyVertex As New List(Of sPolylineVertexType)
                    ' When vertex 0 is inside, the list is rotated to start at the last crossing:
                    ' with 6 vertices and the last crossing at 4, the order becomes 4, 5, 0, 1, 2,
                    ' 3.
                    For i As Integer = TempInterSecCount To TempInterSecCount + polyInnerKeep.vertex.Count - 1
                        newpolyVertex.Add(polyInnerKeep.vertex(i Mod (polyInnerKeep.vertex.Count)))
                    Next i
                    polyInnerKeep.vertex = newpolyVertex
                    'now subtract from the existing indexes the Tempinters

                    Dim newindexOfSecondaryCorner As New List(Of Integer)
                    If CornerPointsFound > 2 Then
                        For i As Integer = 0 To indexOfSecondaryCorner.Count - 1
                            ' Crossing indices are rotated by one and shifted to the new start, so
                            ' [1, 4] with 6 vertices and start 4 becomes [0, 3]. With two or fewer
                            ' crossings the index list ends up empty.
                            newindexOfSecondaryCorner.Add(indexOfSecondaryCorner((i + indexOfSecondaryCorner.Count - 1) Mod indexOfSecondaryCorner.Count))
                            newindexOfSecondaryCorner(i) = ((newindexOfSecondaryCorner(i) + polyInnerKeep.vertex.Count - TempInterSecCount) Mod polyInnerKeep.vertex.Count)
                        Next
                    End If
                    indexOfSecondaryCorner = newindexOfSecondaryCorner
                End If
            Else
                'in case polygon is inside polyouter line
                polyInnerKeep = polyInnerOriginal
            End If
            ' With no crossings, the polygon is closed by repeating its first vertex.
            If CornerPointsFound = 0 Then
                polyInnerKeep.vertex.Add(polyInnerKeep.vertex(0).clone)
            End If

            'in general searches for shortest path
            Dim poly As sPolylineType
            If CornerPointsFound > 2 Then
                'then it consists of many segments
                Dim polyList As New List(Of sPolylineType)
                ' Crossing indices pair up as the bounds of a piece, (0,1), (2,3) and so on, and
                ' the longest piece is kept.
                For i As Integer = 0 To indexOfSecondaryCorner.Count - 1 Step 2
                    Dim pcuts As New sPolylineType
                    For ii As Integer = indexOfSecondaryCorner(i) To indexOfSecondaryCorner(i + 1)
                        pcuts.vertex.Add(polyInnerKeep.vertex(ii))
                    Next
                    polyList.Add(pcuts)
                Next
                Dim maxL As Double = 0
                Dim maxindx As Integer = 0
                For i As Integer = 0 To polyList.Count - 1
                    Dim l As Double = polyList(i).length()
                    If l > maxL Then
                        maxL = l 'get maximum length
                        maxindx = i
                    End If
                Next
                poly = polyList(maxindx)
            Else
                poly = polyInnerKeep
            End If

            Dim myVerDist() As Double
            Dim myNodeType() As Integer
            Dim myProjPoints() As sVertexType

            ' A path with fewer than six vertices is returned unchanged, with no connectors.
            If poly.vertex.Count < 6 Then
                out.Add(poly)
                Return out
            End If
            poly.closed = True

            '1 - travel in every point on path and calculate closest distance from line 

            Dim t As Double = poly.length()
            ' Connectors are recorded only when shorter than half the path length.
            Dim tlimit As Double = t / 2 ' travelling lenght
            ReDim myVerDist(poly.maxVertex)
            ReDim myNodeType(poly.maxVertex)
            ReDim myProjPoints(poly.maxVertex)
            For i As Integer = 0 To poly.vertex.Count - 1
                Dim minim As Double = tlimit
                Dim SubVert As sVertexType = poly.vertex(i)
                Dim pproj As sVertexType
                Dim mindist As Double
                ' myNodeType(i) is -1 for no connector, otherwise the index of the nearest outer
                ' segment; -2 later marks a connector suppressed inside a run.
                myNodeType(i) = -1
                For j As Integer = 0 To polyOuter.vertex.Count - 1
                    pproj = SubVert.projectOnLine(polyOuter.getSegmentFromIndex(j))
                    mindist = SubVert.distanceToVertex(pproj)
                    If mindist < minim Then
                        minim = mindist
                        myVerDist(i) = mindist
                        myNodeType(i) = j
                        myProjPoints(i) = pproj
                    End If
                Next j
            Next i

            'break secondary connectors
            For i As Integer = 0 To poly.vertex.Count - 1
                If myNodeType(i) > -1 Then
                    ' Probes points 1% along the connector and along a copy whose far end is
                    ' nudged by 0.001 in x and y. If either point lies inside the path, the
                    ' connector heads into the path and is cancelled.
                    Dim Sgm_projX As New slineType(poly.vertex(i), myProjPoints(i), "0", "ByLayer")
                    Dim Sgm_projP As New slineType(poly.vertex(i), New sVertexType(myProjPoints(i).x + 0.001, myProjPoints(i).y + 0.001, 0), "0", "ByLayer")
                    Dim Mid As sVertexType = Sgm_projX.getPointAtDistanceFraction(0.01)
                    Dim MidPrev As sVertexType = Sgm_projP.getPointAtDistanceFraction(0.01)
                    If myNodeType(i) <> -1 Then
                        If poly.containsVertex(Mid) Or poly.containsVertex(MidPrev) Then
                            myVerDist(i) = tlimit
                            myNodeType(i) = -1
                        Else
                            ' A connector is also cancelled when any path vertex is reported on
                            ' the other side of its line.
                            For Each ver As sVertexType In poly.vertex
                                If Sgm_projX.pointOnWhichSide(ver, 0) = sidePosition.onOtherSide Then
                                    myVerDist(i) = tlimit
                                    myNodeType(i) = -1
                                End If
                            Next
                            If Sgm_projX.length() < tlimit And myNodeType(i) <> -1 Then
                            End If
                        End If
                    End If
                End If
            Next

            '2 - create sets of path from first to last for both sides
            'eliminate plans that do not bring to the solution
            Dim myBreakSeg(myNodeType.Count) As Boolean
            ' lastEscape trails one vertex behind, so a vertex is flagged when both its previous
            ' and its next vertex have connectors.
            Dim lastEscape As Integer = myNodeType(poly.vertex.Count - 1)
            For i As Integer = 0 To poly.vertex.Count
                Dim i0 As Integer = i Mod poly.vertex.Count
                Dim i1 As Integer = (i + 1) Mod poly.vertex.Count
                Dim CurrentEscape As Integer = myNodeType(i0)
                If myNodeType(i1) > -1 AndAlso (lastEscape > -1 Or lastEscape = -999) Then myBreakSeg(i0) = True
                lastEscape = CurrentEscape
            Next i
            'initial path list



            For i As Integer = 0 To poly.vertex.Count - 1
                ' A flagged vertex that has a connector gets -2, so connectors survive only at the
                ' ends of a run.
                If myBreakSeg(i) And myNodeType(i) > -1 Then myNodeType(i) = -2
            Next

            ' pieceCount counts the connector vertices that follow a vertex without one. That is
            ' the number of separate pieces the walk below must collect.
            Dim ULTIMATE_EXITS As Boolean = False
            ' The flag starts from the last vertex, so a connector at index 0 that follows a free
            ' last vertex is counted.
            If myNodeType(poly.vertex.Count - 1) = -1 Then ULTIMATE_EXITS = True
            Dim pieceCount As Integer = 0
            For i As Integer = 0 To poly.vertex.Count - 1
                If ULTIMATE_EXITS And (myNodeType(i) > -1) Then pieceCount += 1
                If (myNodeType(i) = -1) Then ULTIMATE_EXITS = True Else ULTIMATE_EXITS = False
            Next
            Dim lengthCharac As Double = 0
            Dim FoundProperPath As Boolean = False
            Dim DistOK As Boolean = False
            Dim polyShort As New sPolylineType
            Dim piecesFound As Integer = 0
            Dim PathList As New List(Of sPolylineType)
            ' The walk goes round the polygon twice so it can start anywhere. It begins at a
            ' connector followed by a free vertex. It then records projection, the vertices along
            ' the run, and projection again as one piece, and stops after pieceCount pieces.
            For j As Integer = 0 To poly.vertex.Count * 2
                Dim jj As Integer = j Mod poly.vertex.Count
                Dim jjp As Integer = (j + 1) Mod poly.vertex.Count
                If Not FoundProperPath Then
                    If myNodeType(jj) > -1 And (myNodeType(jjp) = -1) Then
                        lengthCharac += myProjPoints(jj).distanceToVertex(poly.vertex(jj))
                        polyShort.addVertex(myProjPoints(jj))
                        polyShort.addVertex(poly.vertex(jj))
                        lengthCharac += poly.vertex(jj).distanceToVertex(poly.vertex(jjp))
                        polyShort.addVertex(poly.vertex(jjp))
                        FoundProperPath = True
                    End If
                Else
                    ' A free vertex extends the current piece to the next vertex and adds that
                    ' edge to lengthCharac.
                    If myNodeType(jj) = -1 Then
                        lengthCharac += poly.vertex(jj).distanceToVertex(poly.vertex(jjp))
                        polyShort.addVertex(poly.vertex(jjp))
                    End If
                    ' A connector at the next vertex closes the piece with that vertex and its
                    ' projection, and the next piece starts empty.
                    If (myNodeType(jjp) > -1) Then
                        lengthCharac += myProjPoints(jjp).distanceToVertex(poly.vertex(jjp))
                        polyShort.addVertex(poly.vertex(jjp))
                        polyShort.addVertex(myProjPoints(jjp))
                        PathList.Add(polyShort)
                        piecesFound += 1
                        If piecesFound >= pieceCount Then
                            DistOK = True
                            Exit For
                        Else
                            polyShort = New sPolylineType
                        End If
                    End If
                End If
            Next

            ' The pieces are kept when the walk collected all of them and either their total
            ' length is below the full path length t or there is more than one piece.
            If DistOK AndAlso (lengthCharac < t Or PathList.Count > 1) Then
                For Each itpath As sPolylineType In PathList
                    out.Add(itpath)
                Next
            End If

            '3 add shortest paths as greet
            For ic As Integer = 0 To myNodeType.Count - 1
                ' Every surviving connector is also returned as a two-point path, whether or not
                ' the pieces were kept.
                If myNodeType(ic) > -1 Then
                    Dim segMent1 As New sPolylineType
                    segMent1.addVertex(poly.vertex(ic))
                    segMent1.addVertex(myProjPoints(ic))
                    out.Add(segMent1)
                End If
            Next

            Return out
        End Function
        ''' <summary>
        ''' Follows the same plan as CalculateShortestPath with different rules. Kept edges add only
        ''' their start vertex, and exactly four crossings return the clipped polygon at once.
        ''' Connectors are limited by the full path length, a connector crossing any non-adjacent
        ''' edge is cancelled, and a connector between two free vertices is dropped.
        ''' </summary>
        Public Shared Function CalculateShortestPath_old(ByVal polyOuter As sPolylineType, ByVal polyInnerOriginal As sPolylineType) As List(Of sPolylineType)
            Dim cases(polyInnerOriginal.maxVertex) As Boolean
            Dim anythingOutside As Boolean = False
            polyInnerOriginal.closed = True
            For i As Integer = 0 To polyInnerOriginal.vertex.Count - 1
                Dim ver As sVertexType = polyInnerOriginal.vertex(i)
                If polyOuter.containsVertex(ver) Then
                    cases(i) = False
                Else
                    cases(i) = True
                    anythingOutside = True
                End If
            Next

            Dim polyInnerKeep As New sPolylineType
            Dim CornerPointsFound As Integer = 0

            If anythingOutside Then
                ' The loop runs one step past the last vertex, so the closing edge is handled and
                ' vertex 0 is visited twice.
                For i As Integer = 0 To polyInnerOriginal.vertex.Count
                    Dim ii As Integer = i Mod polyInnerOriginal.vertex.Count
                    Dim ii1 As Integer = ((i + 1) Mod (polyInnerOriginal.vertex.Count))
                    ' A kept edge adds only its start vertex, since the loop also visits the
                    ' closing edge.
                    If (Not cases(ii)) And (Not cases(ii1)) Then
                        polyInnerKeep.addVertex(polyInnerOriginal.vertex(ii))
                    ElseIf Not (cases(ii) And cases(ii1)) Then
                        'it means it has to go through the secant polyon of the outer polyline
                        Dim segm As slineType = polyInnerOriginal.getSegmentFromIndex(ii)
                        Dim PTINT As List(Of sVertexType) = polyOuter.calcIntersectPointsWithLine(segm)
                        If PTINT.Count = 1 Then
                            'found the only one point inters
                            polyInnerKeep.addVertex(PTINT(0))
                            CornerPointsFound += 1
                        Else
                            For Each ptcomp As sVertexType In PTINT
                                If segm.pointOnWhichSide(ptcomp, 0) <> sidePosition.onOtherSide Then
                                    If (segm.vertex(0).distanceToVertex(ptcomp) + segm.vertex(1).distanceToVertex(ptcomp) - segm.length()) < 0.001 Then
                                        polyInnerKeep.addVertex(ptcomp)
                                        CornerPointsFound += 1
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next i
                polyInnerKeep.closed = True
            Else
                polyInnerKeep = polyInnerOriginal
            End If

            ' Four crossings return the clipped polygon alone, with no connectors.
            If CornerPointsFound = 4 Then
                Return New List(Of sPolylineType) From {polyInnerKeep}
            End If
            cases = Nothing

            'in general searches for shortest path
            Dim length As Double
            ' length is the sum of the segment lengths and also caps the connector length below.
            For i As Integer = 0 To polyInnerKeep.vertex.Count - 1
                length += polyInnerKeep.getSegmentFromIndex(i).length()
            Next
            Dim t As Double = length 'travelled length on the path
            Dim myVerDist() As Double
            Dim myNodeType() As Integer
            Dim myProjPoints() As sVertexType

            '1 - travel in every point on path and calculate closest distance from line 


            ReDim myVerDist(polyInnerKeep.maxVertex)
            ReDim myNodeType(polyInnerKeep.maxVertex)
            ReDim myProjPoints(polyInnerKeep.maxVertex)
            For i As Integer = 0 To polyInnerKeep.vertex.Count - 1
                ' minim starts at the full length t, so connectors up to the whole path length are
                ' accepted.
                Dim minim As Double = t
                Dim SubVert As sVertexType = polyInnerKeep.vertex(i)
                Dim pproj As sVertexType
                Dim mindist As Double
                myNodeType(i) = -1
                For j As Integer = 0 To polyOuter.vertex.Count - 1
                    pproj = SubVert.projectOnLine(polyOuter.getSegmentFromIndex(j))
                    mindist = SubVert.distanceToVertex(pproj)
                    If mindist < minim Then
                        minim = mindist
                        myVerDist(i) = mindist
                        myNodeType(i) = j
                        myProjPoints(i) = pproj
                    End If
                Next j
            Next i

            'break secondary connectors
            For i As Integer = 0 To polyInnerKeep.vertex.Count - 1
                If myNodeType(i) > -1 Then
                    Dim Sgm_projX As New slineType(polyInnerKeep.vertex(i), myProjPoints(i), "0", "ByLayer")
                    For k As Integer = 0 To polyInnerKeep.vertex.Count - 1
                        ' Adjacent edges are skipped: the edge starting at i, the edge ending at i
                        ' and, for i = 0, the closing edge.
                        If Not (i = k Or i = k + 1 Or i = 0 And k = polyInnerKeep.maxVertex) Then
                            If Sgm_projX.calcIntersectionWithLineContained(polyInnerKeep.getSegmentFromIndex(k), True, 0) IsNot Nothing Then
                                myVerDist(i) = t
                                myNodeType(i) = -1
                            End If
                        End If
                    Next k
                End If
            Next
            ' A connector with no connector on either neighbour is dropped; the first and last
            ' vertices are not tested.
            For i As Integer = 1 To polyInnerKeep.vertex.Count - 2
                If (myNodeType(i - 1) = -1 And myNodeType(i + 1) = -1) And myNodeType(i) > -1 Then myNodeType(i) = -1
            Next i

            '2 - create sets of path from first to last for both sides
            'eliminate plans that do not bring to the solution
            Dim myBreakSeg(myNodeType.Count) As Boolean
            ' As in CalculateShortestPath, a connector whose two neighbours both have connectors
            ' is demoted to -2.
            Dim lastEscape As Integer = myNodeType(polyInnerKeep.vertex.Count - 1)
            For i As Integer = 0 To polyInnerKeep.vertex.Count
                Dim i0 As Integer = i Mod polyInnerKeep.vertex.Count
                Dim i1 As Integer = (i + 1) Mod polyInnerKeep.vertex.Count
                Dim CurrentEscape As Integer = myNodeType(i0)
                If myNodeType(i1) > -1 AndAlso (lastEscape > -1 Or lastEscape = -999) Then myBreakSeg(i0) = True
                lastEscape = CurrentEscape
            Next i
            For i As Integer = 0 To polyInnerKeep.vertex.Count - 1
                If myBreakSeg(i) And myNodeType(i) > -1 Then myNodeType(i) = -2
            Next

            Dim ULTIMATE_EXITS As Boolean = False
            If myNodeType(polyInnerKeep.vertex.Count - 1) = -1 Then ULTIMATE_EXITS = True
            Dim pieceCount As Integer = 0
            For i As Integer = 0 To polyInnerKeep.vertex.Count - 1
                If ULTIMATE_EXITS And (myNodeType(i) > -1) Then pieceCount += 1
                If (myNodeType(i) = -1) Then ULTIMATE_EXITS = True Else ULTIMATE_EXITS = False
            Next
            Dim lengthCharac As Double = 0
            Dim FoundProperPath As Boolean = False
            Dim DistOK As Boolean = False
            'initial path list
            Dim polyShort As New sPolylineType
            Dim piecesFound As Integer = 0
            Dim PathList As New List(Of sPolylineType)
            ' The walk matches CalculateShortestPath's: it starts at a connector followed by a
            ' free vertex and goes round at most twice.
            For j As Integer = 0 To polyInnerKeep.vertex.Count * 2
                Dim jj As Integer = j Mod polyInnerKeep.vertex.Count
                Dim jjp As Integer = (j + 1) Mod polyInnerKeep.vertex.Count
                If Not FoundProperPath Then
                    If myNodeType(jj) > -1 And (myNodeType(jjp) = -1) Then
                        lengthCharac += myProjPoints(jj).distanceToVertex(polyInnerKeep.vertex(jj))
                        polyShort.addVertex(myProjPoints(jj))
                        polyShort.addVertex(polyInnerKeep.vertex(jj))
                        lengthCharac += polyInnerKeep.vertex(jj).distanceToVertex(polyInnerKeep.vertex(jjp))
                        polyShort.addVertex(polyInnerKeep.vertex(jjp))
                        FoundProperPath = True
                    End If
                Else
                    If myNodeType(jj) = -1 Then
                        lengthCharac += polyInnerKeep.vertex(jj).distanceToVertex(polyInnerKeep.vertex(jjp))
                        polyShort.addVertex(polyInnerKeep.vertex(jjp))
                    End If
                    If (myNodeType(jjp) > -1) Then
                        lengthCharac += myProjPoints(jjp).distanceToVertex(polyInnerKeep.vertex(jjp))
                        polyShort.addVertex(polyInnerKeep.vertex(jjp))
                        polyShort.addVertex(myProjPoints(jjp))
                        PathList.Add(polyShort)
                        piecesFound += 1
                        If piecesFound >= pieceCount Then
                            DistOK = True
                            Exit For
                        Else
                            polyShort = New sPolylineType
                        End If
                    End If
                End If
            Next

            Dim out As New List(Of sPolylineType)
            If DistOK AndAlso (lengthCharac < length Or PathList.Count > 1) Then
                For Each itpath As sPolylineType In PathList
                    out.Add(itpath)
                Next
            End If

            '3 add shortest paths as greet
            For ic As Integer = 0 To myNodeType.Count - 1
                If myNodeType(ic) > -1 Then
                    Dim segMent1 As New sPolylineType
                    segMent1.addVertex(polyInnerKeep.vertex(ic))
                    segMent1.addVertex(myProjPoints(ic))
                    out.Add(segMent1)
                End If
            Next

            Return out
        End Function
        ''' <summary>
        ''' Projects a vertex onto a segment's line and returns the projection only when it falls on
        ''' the segment, within 0.0001 on the sum of distances to both ends; otherwise it returns
        ''' Nothing.
        ''' </summary>
        Public Shared Function GetProjectionOnSegment(ByVal ver As sVertexType, ByVal lin As slineType) As sVertexType
            Dim vout As sVertexType = ver.projectOnLine(lin)
            Dim d0 As Double = vout.distanceToVertex(lin.vertex(0))
            Dim d1 As Double = vout.distanceToVertex(lin.vertex(1))
            If d0 + d1 - lin.length < 0.0001 Then Return vout Else Return Nothing

        End Function
        ''' <summary>
        ''' The main code is used from updated_UnloadRCsection_Punching_Analysis. However the capacities of each case has to be differentiated.
        ''' </summary>
        ''' <param name="F"></param>
        ''' <param name="DS"></param>
        ''' <remarks></remarks>
        Public Shared Sub CalculatePunchingCapacitiesAndChecks(ByRef F As Footing, ByRef DS As DesignSection)
            ' Rates every punching perimeter built by CalculatePunchingZones. A base stress
            ' capacity comes from ACI_318_2019_PunchingShearStressVc, scaled by ConvEA and ConvLD
            ' squared. For non-ACI codes it is recomputed per perimeter from the reinforcement
            ' ratios at the pile. Each stage keeps its largest ratio and the pile that gave it;
            ' tension checks feed both RAT_MAX and RAT_MAX_TENSION.
            F.PunchingResults.RAT_MAX = 0
            F.PunchingResults.RAT_MAX_TENSION = 0

            If F.MaterialType <> FoundationMaterial.Soil Then
                Dim rc As New RCsolver
                Dim fc As Double = MOD_3D_Project.Concrete(F.ConcMatIndex).Fc
                Dim myRes As New MyXML_Result
                Dim Vcap As Double = rc.ACI_318_2019_PunchingShearStressVc(fc, myRes, DS.ProjectInfo)
                Dim FY As Double = MOD_3D_Project.RebarSteel(F.RebarMatIndex).Fb
                Vcap *= DS.ProjectInfo.ConvEA * (DS.ProjectInfo.ConvLD ^ 2)
                Dim STGMAX As Integer = DS.GetNumberOfStages()
                Dim CC As ConcreteCode = ConcreteCodes(DS.ConcCodeIndex)
                Dim T As Double = F.T * DS.ProjectInfo.ConvDX
                Dim massRall As Double


                For Each s As PunchingShearStageResults In F.PunchingResults.StageRes
                    s.RAT_MAX = 0
                    For Each p As PunchingShearPerimeter In s.Cases
                        ' A missing reference point defaults to the pile position, which is where
                        ' the reinforcement ratios are then read.
                        If p.REFpt Is Nothing Then
                            p.REFpt = New Node3D With {.X = F.Piles(p.iPILE).MyPile.X, .Y = F.Piles(p.iPILE).MyPile.Y, .Z = F.Piles(p.iPILE).MyPile.MyPile.Z}
                        End If

                        'get reinforcements at the path just around from the centre
                        'FIND ITR
                        Dim itr As Integer = s.MyN
                        Dim ITP As Integer = Math.Min(itr, STGMAX)
                        'declare a general soilcode corresponding to the stage examined
                        Dim G As New General_SoilCode
                        Reset_SoilCode(G)
                        'get properties of the examined case
                        DS.Return_TempUserCode(itr, DS.Return_UserCodeIndex(), G)
                        Dim MyB As Double = 1 'gama=1 if we are within a wall
                        ' MyB follows the same wall-factor rule as the strip envelope: 1, or the
                        ' stage factor, or the soil code factor, which wins when both are set.
                        If DS.Stages(ITP).UseWallFS Then MyB = DS.Stages(itr).FS_STR_Wall
                        If G.S(0).UseWallFS Then MyB = G.S(0).F_Wall
                        ' Vcap is overwritten only for non-ACI codes, so with ACI codes every
                        ' perimeter uses the stress computed once above.
                        If Not CC.IsACI Then
                            Dim Umin As Double = 1.0
                            Dim RXX As Double
                            Dim RYY As Double
                            'DIRECTIONAL REINFORCEMENT RATIOS 
                            'RYY is the longitudinal reinforcement ratio (along the plane XZ in local coordinates)
                            'RXX is the transversal reinforcement ratio
                            SlabStrip.CalculateReinforcementRatiosXYatPoint(F.SlabStrips, p.REFpt.X, p.REFpt.Y, RXX, RYY, T)
                            'call the punching shear Vcap
                            Vcap = rc.PunchingShearStressStrength(fc, myRes, DS.ProjectInfo, FY, massRall, RXX, RYY, True, CC, 0, Umin)
                            Vcap *= DS.ProjectInfo.ConvEA * (DS.ProjectInfo.ConvLD ^ 2)
                        End If
                        'then calculate capacity
                        PunchingShearPerimeterCalcCapEtc(p, F, Vcap, DS.ProjectInfo, MyB, s.MyN, False)
                        ' iCRIT records the pile whose ratio last raised the stage maximum.
                        If p.RAT_STR > s.RAT_MAX Then
                            s.iCRIT = p.iPILE 'assign the most critical pile at this stage
                            s.RAT_MAX = System.Math.Max(s.RAT_MAX, p.RAT_STR)
                        End If
                    Next
                    F.PunchingResults.RAT_MAX = System.Math.Max(F.PunchingResults.RAT_MAX, s.RAT_MAX)
                Next s

                'also calculate for cases with tension header plate
                For Each s As PunchingShearStageResults In F.PunchingResults.StageResTension
                    s.RAT_MAX = 0
                    For Each p As PunchingShearPerimeter In s.Cases
                        If p.REFpt Is Nothing Then
                            p.REFpt = New Node3D With {.X = F.Piles(p.iPILE).MyPile.X, .Y = F.Piles(p.iPILE).MyPile.Y, .Z = F.Piles(p.iPILE).MyPile.MyPile.Z}
                        End If
                        'FIND ITR
                        Dim itr As Integer = s.MyN
                        Dim ITP As Integer = Math.Min(itr, STGMAX)
                        'declare a general soilcode corresponding to the stage examined
                        Dim G As New General_SoilCode
                        Reset_SoilCode(G)
                        'get properties of the examined case
                        DS.Return_TempUserCode(itr, DS.Return_UserCodeIndex(), G)
                        Dim MyB As Double = 1 'gama=1 if we are within a wall
                        If DS.Stages(ITP).UseWallFS Then MyB = DS.Stages(itr).FS_STR_Wall
                        If G.S(0).UseWallFS Then MyB = G.S(0).F_Wall

                        Dim massT As Double


                        If Not CC.IsACI Then
                            Dim Umin As Double = 1.0
                            Dim RXXt As Double
                            Dim RYYt As Double
                            SlabStrip.CalculateReinforcementRatiosXYatPoint(F.SlabStrips, p.REFpt.X, p.REFpt.Y, RXXt, RYYt, T)
                            'call the punching shear Vcap
                            Vcap = rc.PunchingShearStressStrength(fc, myRes, DS.ProjectInfo, FY, massT, RXXt, RYYt, True, CC, 0, Umin)
                            Vcap *= DS.ProjectInfo.ConvEA * (DS.ProjectInfo.ConvLD ^ 2)

                        End If
                        'then calculate capacity
                        PunchingShearPerimeterCalcCapEtc(p, F, Vcap, DS.ProjectInfo, MyB, s.MyN, True)
                        If p.RAT_STR > s.RAT_MAX Then
                            s.iCRIT = p.iPILE 'assign the most critical pile at this stage
                            s.RAT_MAX = System.Math.Max(s.RAT_MAX, p.RAT_STR)
                        End If
                    Next
                    F.PunchingResults.RAT_MAX = System.Math.Max(F.PunchingResults.RAT_MAX, s.RAT_MAX)
                    ' Tension ratios count toward the overall punching maximum as well as the
                    ' tension maximum.
                    F.PunchingResults.RAT_MAX_TENSION = System.Math.Max(F.PunchingResults.RAT_MAX_TENSION, s.RAT_MAX)
                Next s
            End If

        End Sub
        ''' <summary>
        ''' Capacity is perimeter length times stress times effective depth, and demand is the
        ''' factored pile force. The depth is T less embedment (at least 0) and plate thickness, or
        ''' the embedment alone for tension. Compression uses positive force only; tension uses
        ''' negative force only. Example: length 4, stress 0.2 and depth 2.5 give 2.0, and a force
        ''' of 1.5 at FS 1 gives a ratio of 0.75.
        ''' </summary>
        Public Shared Sub PunchingShearPerimeterCalcCapEtc(ByRef o As PunchingShearPerimeter, ByRef FT As Footing,
                                                           ByRef fvc As Double, ByRef MyI As ProjectInformation,
                                                           ByRef FS As Double, ByRef MyN As Integer, ByVal OptTensionOnly As Boolean)
            Dim TotalL As Double = 0
            For Each p As LinePath In o.PERS
                TotalL += p.GetLength()
            Next p
            Dim Offset As Double = FT.Piles(o.iPILE).EmbedmentIntoCap
            Offset = Math.Max(Offset, 0)
            If FT.Piles(o.iPILE).UseHeaderPlate Then
                Offset += FT.Piles(o.iPILE).PlateT
            End If
            Select Case MyI.UnitSystem
                Case ProjectInformation.UnitSystems.CGS
                Case ProjectInformation.UnitSystems.IMPERIAL
            End Select
            Dim H As Double = FT.T - Offset * MyI.ConvDX
            If OptTensionOnly Then H = FT.Piles(o.iPILE).EmbedmentIntoCap * MyI.ConvDX
            ' Abs keeps the capacity positive when the embedment exceeds the thickness and H turns
            ' negative.
            o.VCAP = TotalL * fvc * Math.Abs(H)
            If Not OptTensionOnly Then
                o.FxU = System.Math.Max(FT.Piles(o.iPILE).MyPile.MyRes.Fx(MyN) * FS, 0)
            Else
                'ONLY TENSTION CHECKS
                If FT.Piles(o.iPILE).MyPile.MyRes.Fx(MyN) < 0 Then
                    ' Only a negative Fx is checked in the tension case; a positive force gives
                    ' zero demand.
                    o.FxU = System.Math.Min(FT.Piles(o.iPILE).MyPile.MyRes.Fx(MyN) * FS, 0)
                Else
                    o.FxU = 0
                End If
            End If
            o.RAT_STR = Math.Abs(o.FxU) / o.VCAP
        End Sub
#End Region
    End Class

End Module
