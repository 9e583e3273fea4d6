' Draws reinforced-concrete slab and T-shaped cross sections on a GDI+ Graphics surface, or adds a
' rectangular slab outline to a caller's GraphicsPath. Each routine builds outline corners in
' local section coordinates centered on the middle of the depth H and width Bf, with X across the
' depth and Y across the width. It rotates them by THETA degrees about that origin when THETA is
' not 0, then maps them to pixels as Xo + x*scale, Yo + y*scale. Concrete is filled and outlined
' first, and bars are then painted over it as filled circles through Draw_Rebar. The T-section
' routines hand bar placement to the three spacing helpers, which repeat the same
' rotate-then-scale step for each bar.
Imports System.Drawing.Drawing2D

Partial Module MOD_Concrete

#Region "Concrete Geometry Functions"

    ''' <summary>
    ''' Draws a rectangular slab H deep and Bf wide with independent pixel scales SCLX and SCLY, so
    ''' the picture can be stretched along one axis. Bar diameters are scaled by SCLX only, so
    ''' circles stay round while bar positions follow both scales. UseDashB switches the outline to
    ''' a dashed pen.
    ''' </summary>
    Public Sub Draw_SlabSectionDistortedScale(ByRef g As Graphics, ByRef S As ConcreteSection, ByRef THETA As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLX As Double, ByRef SCLY As Double, ByRef Fcolor As Color, ByRef Lcolor As Color, ByRef UseDashB As Boolean, ByRef MyI As ProjectInformation)

        Dim XX(3) As Integer
        Dim YY(3) As Integer
        Dim N As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim K As Integer

        Dim J As Double
        Dim RSTEP As Double
        Dim REINF_DIAM As Double
        Dim CENTER As Double

        Dim zXc As Double
        Dim zYc As Double
        Dim zTHETA As Double
        Dim UMIS As Double

        Dim BRUSH1 As SolidBrush = New SolidBrush(Fcolor)
        Dim PEN1 As New System.Drawing.Pen(Lcolor)
        If UseDashB = True Then PEN1.DashStyle = DashStyle.Dash
        Dim myPath As New GraphicsPath

        UMIS = 12 '"IN" INGLES
        If MyI.UnitSystem >= UnitSystemEnumerator.SI_N_m_C Then UMIS = MyI.ConvLD '"CM" INGLES
        Dim SCLXR As Double
        SCLXR = SCLX / UMIS

        Dim U As Double

        Dim XP0(3) As Double, YP0(3) As Double
        ' Corner order is (-H/2,-Bf/2), (H/2,-Bf/2), (H/2,Bf/2), (-H/2,Bf/2), a closed loop around
        ' the origin. Unrotated, depth H lies along screen X and width Bf along screen Y.
        XP0(0) = -0.5 * S.H
        XP0(1) = 0.5 * S.H
        XP0(2) = XP0(1)
        XP0(3) = XP0(0)
        YP0(0) = -0.5 * S.Bf
        YP0(1) = YP0(0)
        YP0(2) = 0.5 * S.Bf
        YP0(3) = YP0(2)

        Dim RAD As Double
        ' RAD is assigned only here, so every later use of RAD sits inside a matching THETA <> 0
        ' test. For THETA = 90, RAD is about 1.5708. Rotation is about the local origin (0,0), the
        ' middle of the section, and happens before any scaling.
        If THETA <> 0 Then

            RAD = THETA * Math.PI / 180
            zXc = 0
            zYc = 0
            zTHETA = 0
            ' The corner arrays are passed ByRef and read back afterwards as the rotated corners.
            Call Rotate_CoordinatesMult(XP0, YP0, zXc, zYc, RAD)

        End If

        K = 0
        ' Pixel coordinates are Integer, so each scaled value is rounded to a whole pixel when
        ' assigned.
        XX(K) = Xo + XP0(K) * SCLX
        YY(K) = Yo + YP0(K) * SCLY
        Dim nX, nY As Integer
        nX = S.Bf * SCLX
        nY = S.H * SCLY
        X1 = XX(K)
        Y1 = YY(K)
        ' Each pass adds the edge from the previous corner to corner K. The line after the loop
        ' adds the fourth edge back to corner 0, closing the outline.
        For K = 1 To 3
            XX(K) = Xo + XP0(K) * SCLX
            YY(K) = Yo + YP0(K) * SCLY
            myPath.AddLine(X1, Y1, XX(K), YY(K))
            X1 = XX(K)
            Y1 = YY(K)
        Next K
        myPath.AddLine(X1, Y1, XX(0), YY(0))
        ' Fill comes before outline so the border stays visible on top. The brush, pen and path
        ' are created on every call and disposed right after use.
        g.FillPath(BRUSH1, myPath) ' Fcolor)
        g.DrawPath(PEN1, myPath)  'concrete outline with tick line
        BRUSH1.Dispose()
        PEN1.Dispose()
        myPath.Dispose()

        '------------------------------------------ Rebar -------------------------------------------------------

        Dim SX As Integer      ' Initial X center location
        Dim SY As Double       ' Initial Y center location

        Dim NB As Integer

        Dim B As Double
        Dim H As Double
        Dim TY As Double
        Dim TX As Double

        'Top Main Reinforcement

        N = S.RStop.GetUpperBound(0)
        ' Top bars sit at X = -(H/2 - C), with C measured from the negative-X face. Bars are
        ' spread in equal bays of Bf/N with half a bay at each end, regardless of cover across the
        ' width. For Bf = 100 and N = 4, RSTEP = 25 and centers fall at 37.5, 12.5, -12.5 and
        ' -37.5; the next value, -62.5, ends the loop. Sets with N = 0 or zero width draw nothing,
        ' which also avoids dividing by zero.
        For K = 0 To N
            If S.RStop(K).N > 0 And S.Bf > 0 Then
                RSTEP = S.Bf / S.RStop(K).N
                SY = 0.5 * S.Bf - 0.5 * RSTEP
                SX = Xo - (0.5 * S.H - S.RStop(K).C) * SCLX 'coordinate of the center of the first top rebar

                Do Until SY <= -(0.5 * S.Bf)
                    Y2 = Yo + SY * SCLY
                    TX = -(0.5 * S.H - S.RStop(K).C)
                    TY = SY
                    ' TX and TY start as unrotated local coordinates on every pass and are read
                    ' back after the call as rotated values, so the rotation never compounds
                    ' across bars. Without rotation, SX keeps the value set before the loop.
                    If THETA <> 0 Then
                        zTHETA = 0
                        zYc = 0
                        Call Rotate_Coordinates(TX, TY, zTHETA, zYc, RAD)
                        SX = Xo + TX * SCLX
                        Y2 = Yo + TY * SCLY
                    End If
                    ' Bars are drawn black over the concrete fill already painted.
                    Draw_Rebar(g, S.RStop(K).R, SX, Y2, SCLX, Color.Black)
                    SY = SY - RSTEP
                Loop


            End If
        Next K


        'Bottom Main Reinforcement
        N = S.RSbot.GetUpperBound(0)
        For K = 0 To N
            ' Bottom bars follow the same bay rule mirrored to X = +(H/2 - C), near the positive-X
            ' face.
            If S.RSbot(K).N > 0 And S.Bf > 0 Then

                RSTEP = S.Bf / S.RSbot(K).N
                SY = 0.5 * S.Bf - 0.5 * RSTEP
                SX = Xo + (0.5 * S.H - S.RSbot(K).C) * SCLX 'coordinate of the center of the first bottom rebar

                Do Until SY <= -(0.5 * S.Bf)
                    Y2 = Yo + SY * SCLY
                    TX = 0.5 * S.H - S.RSbot(K).C
                    TY = SY
                    If THETA <> 0 Then
                        zTHETA = 0
                        zYc = 0
                        Call Rotate_Coordinates(TX, TY, zTHETA, zYc, RAD)
                        SX = Xo + TX * SCLX
                        Y2 = Yo + TY * SCLY
                    End If
                    Draw_Rebar(g, S.RSbot(K).R, SX, Y2, SCLX, Color.Black)
                    SY = SY - RSTEP

                Loop
            End If
        Next K


    End Sub


    ''' <summary>
    ''' Draws a T-section at one uniform scale SCL with a solid black outline. The flange is Bf wide
    ''' and Tf thick on the negative-X side, and the web, Tw wide, runs to X = +H/2.
    ''' </summary>
    Public Sub Draw_TSlabSection(ByRef g As Graphics, ByRef S As ConcreteSection, ByRef THETA As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef Fcolor As Color, ByRef MyI As ProjectInformation)

        Dim XX(7) As Integer
        Dim YY(7) As Integer
        Dim N As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim K As Integer

        Dim J As Double
        Dim RSTEP As Double
        Dim REINF_DIAM As Double
        Dim CENTER As Double

        Dim zXc As Double
        Dim zYc As Double
        Dim zTHETA As Double
        Dim UMIS As Double

        Dim BRUSH1 As SolidBrush = New SolidBrush(Fcolor)
        Dim PEN1 As New System.Drawing.Pen(Color.Black)
        Dim myPath As New GraphicsPath
        UMIS = 12 '"IN" INGLES
        If MyI.UnitSystem >= UnitSystemEnumerator.SI_N_m_C Then UMIS = MyI.ConvLD '"CM" INGLES
        Dim SCLR As Double
        SCLR = SCL / UMIS

        Dim U As Double

        Dim XP0(7) As Double, YP0(7) As Double
        ' The outline walks the top face across the full flange at X = -H/2, down the flange edge
        ' to -H/2+Tf, in to the web face at Tw/2, down the web to +H/2 and across its end. It then
        ' goes back up the other web face and out along the flange underside to -Bf/2; the closing
        ' edge returns to the start.
        XP0(0) = -0.5 * S.H
        XP0(1) = XP0(0)
        XP0(2) = XP0(1) + S.Tf
        XP0(3) = XP0(2)
        XP0(4) = 0.5 * S.H
        XP0(5) = XP0(4)
        XP0(6) = XP0(3)
        XP0(7) = XP0(3)
        YP0(0) = -0.5 * S.Bf
        YP0(1) = 0.5 * S.Bf
        YP0(2) = YP0(1)
        YP0(3) = 0.5 * S.Tw
        YP0(4) = YP0(3)
        YP0(5) = -0.5 * S.Tw
        YP0(6) = YP0(5)
        YP0(7) = YP0(0)

        Dim RAD As Double
        If THETA <> 0 Then

            RAD = THETA * (Math.PI / 180)
            zXc = 0
            zYc = 0
            zTHETA = 0
            Call Rotate_CoordinatesMult(XP0, YP0, zXc, zYc, RAD)

        End If

        K = 0
        XX(K) = Xo + XP0(K) * SCL
        YY(K) = Yo + YP0(K) * SCL
        Dim nX, nY As Integer
        nX = S.Bf * SCL
        nY = S.H * SCL
        X1 = XX(K)
        Y1 = YY(K)
        For K = 1 To 7
            XX(K) = Xo + XP0(K) * SCL
            YY(K) = Yo + YP0(K) * SCL
            myPath.AddLine(X1, Y1, XX(K), YY(K))
            X1 = XX(K)
            Y1 = YY(K)
        Next K
        myPath.AddLine(X1, Y1, XX(0), YY(0))
        g.FillPath(BRUSH1, myPath) ' Fcolor)
        g.DrawPath(PEN1, myPath)  'concrete outline with tick line
        BRUSH1.Dispose()
        PEN1.Dispose()
        myPath.Dispose()


        '------------------------------------------ Rebar -------------------------------------------------------

        Dim SX As Double       ' Initial X center location
        Dim SY As Double       ' Initial Y center location

        Dim NB As Integer

        Dim B As Double
        Dim H As Double
        Dim TY As Double
        Dim TX As Double

        'Top Main Reinforcement
        N = S.RStop.GetUpperBound(0)
        ' Top sets span the full flange width Bf at cover C from the flange face. Bottom sets span
        ' only the web width Tw near the web end.
        For K = 0 To N
            DrawHorizontalReinforcementSet(g, S.RStop(K), -0.5 * S.H + S.RStop(K).C, S.Bf,
                                          Xo, Yo, THETA, RAD, SCL, 0, S.RStop(K).N)

        Next K


        'Bottom Main Reinforcement
        N = S.RSbot.GetUpperBound(0)
        For K = 0 To N
            DrawHorizontalReinforcementSet(g, S.RSbot(K), 0.5 * S.H - S.RSbot(K).C, S.Tw,
                                           Xo, Yo, THETA, RAD, SCL, 0, S.RSbot(K).N)

        Next K

        ' Inner flange bars sit under the flange, lifted by the first top set's cover from the
        ' flange underside. They are split between the two overhangs by passing nBars/2 to each
        ' call with a mirrored Yinit. The half count is converted to Integer on the way in, so an
        ' odd total is rounded rather than split exactly.
        If S.Tsection_HasInnerFlangeReinf = True Then
            ' Worked case: Bf = 100, Tw = 30, C = 5 and layer cover c = 5 give Twidth = 30 and
            ' Yinit = 30. The first bar is then at Y = -(15 - 5) + 30 = 20 over a span of 20. With
            ' nBars = 4 this call draws bars at 20 and 40, and the mirrored call draws them at -40
            ' and -20.
            DrawHorizontalReinforcementLayer(g, S.Tsection_InnerFlange, -0.5 * S.H + S.Tf - S.RStop(0).C, (S.Bf - S.Tw) / 2 - S.RStop(0).C,
                                          Xo, Yo, THETA, RAD, SCL, S.Bf / 2 - S.Tw / 2 - S.RStop(0).C, S.Tsection_InnerFlange.nBars / 2)
            DrawHorizontalReinforcementLayer(g, S.Tsection_InnerFlange, -0.5 * S.H + S.Tf - S.RStop(0).C, (S.Bf - S.Tw) / 2 - S.RStop(0).C,
                                         Xo, Yo, THETA, RAD, SCL, -S.Bf / 2 + S.Tw / 2 + S.RStop(0).C, S.Tsection_InnerFlange.nBars / 2)
        End If

        ' A second web layer is drawn only when there is exactly one bottom set. Its X steps
        ' inward from that set by the stirrup diameter Rv.D, the main bar diameter and its own bar
        ' diameter.
        If S.RSbot.GetUpperBound(0) = 0 Then
            If S.Tsection_UseWeb2ndLayer = True Then
                DrawHorizontalReinforcementLayer(g, S.Tsection_Web2ndLayer, 0.5 * S.H - S.RSbot(0).C - S.Rv.D - S.RSbot(0).R.D - S.Tsection_Web2ndLayer.R.D, S.Tw,
                                               Xo, Yo, THETA, RAD, SCL, 0, S.Tsection_Web2ndLayer.nBars)
            End If
        End If


        ' Side bars run along both web faces from the lowest horizontal layer toward the flange
        ' underside, and only with a positive spacing.
        If S.Tsection_DefineSideBars = True Then

            If S.Tsection_RBspace > 0 Then
                Dim DY0 As Double = S.H - S.Tf
                N = S.RSbot.GetUpperBound(0)
                ' YY0 starts at the last bottom set in the array, or at the second web layer when
                ' that layer was drawn above.
                Dim YY0 As Double = 0.5 * S.H - S.RSbot(N).C
                If N = 0 Then
                    If S.Tsection_UseWeb2ndLayer = True Then
                        YY0 = 0.5 * S.H - S.RSbot(0).C - S.Rv.D - S.RSbot(0).R.D - S.Tsection_Web2ndLayer.R.D
                    End If
                End If
                ' DY0 is reassigned here, discarding the earlier H - Tf value. It becomes the
                ' signed distance from YY0 to the flange underside, which is negative because the
                ' flange lies toward -X.
                DY0 = -0.5 * S.H + S.Tf
                DY0 = DY0 - YY0
                ' Int rounds toward negative infinity, so DY0 = -32 with RBspace = 10 gives
                ' Int(-3.2) = -4 and NY = 4. NY is the nY declared earlier, since VB names ignore
                ' case.
                NY = Math.Abs(Int(DY0 / S.Tsection_RBspace))


                ' YY0 is the starting X, DY0 the signed X span, and ±(Tw/2 - cover of the first
                ' bottom set) the fixed Y of each web face. With NY = 4 and DY0 = -32, bars fall
                ' at YY0, YY0 - 10.67, YY0 - 21.33 and YY0 - 32, the last one on the flange
                ' underside.
                DrawVerticalReinforcementAtSpace(g, S.Tsection_RBside, YY0, DY0, Xo, Yo, THETA, RAD, SCL, -S.Tw / 2 + S.RSbot(0).C, NY)
                DrawVerticalReinforcementAtSpace(g, S.Tsection_RBside, YY0, DY0, Xo, Yo, THETA, RAD, SCL, S.Tw / 2 - S.RSbot(0).C, NY)


            End If
        End If

    End Sub

    ''' <summary>
    ''' Places nBar bars in a line at X = xDraw across a width Twidth, with the first and last bars
    ''' at cover C from the edges, shifted sideways by Yinit. Nothing is drawn unless 0 &lt; nBar
    ''' &lt; 200 and the width exceeds twice the cover.
    ''' </summary>
    Public Sub DrawHorizontalReinforcementSet(ByRef g As Graphics, ByRef RS As ReinforcementSet, ByRef xDraw As Double, ByRef Twidth As Double,
                                             ByRef Xo As Integer, ByRef Yo As Integer, ByRef THETA As Double, ByRef THETArad As Double, ByRef SCL As Double,
                                             ByRef Yinit As Double, ByRef nBar As Integer)
        If nBar > 0 And Twidth - 2 * RS.C > 0 And nBar < 200 Then
            ' Spacing divides the covered width into nBar - 1 gaps. Twidth = 100, C = 5 and nBar =
            ' 4 give a step of 30 and bars at -45, -15, 15 and 45. A single bar gets step 0 and
            ' sits at the first cover position, not in the middle.
            Dim Ystep As Double = If(nBar > 1, (Twidth - 2 * RS.C) / (nBar - 1), 0)
            Dim YY0 As Double = -(0.5 * Twidth - RS.C) + Yinit
            Dim YY1, XX1 As Double
            Dim X2 As Integer = Xo + xDraw * SCL
            Dim Y2 As Integer
            For i As Integer = 1 To nBar
                Y2 = Yo + (YY0 * SCL) + (i - 1) * Ystep * SCL
                ' XX1 and YY1 are reset on every pass because Rotate_Coordinates writes the
                ' rotated values back into them.
                XX1 = xDraw
                YY1 = YY0 + (i - 1) * Ystep
                Dim zXc, zYc As Double
                If THETA <> 0 Then
                    zXc = 0
                    zYc = 0
                    Rotate_Coordinates(XX1, YY1, zXc, zYc, THETArad)
                    X2 = Xo + XX1 * SCL
                    Y2 = Yo + YY1 * SCL
                End If
                Draw_Rebar(g, RS.R, X2, Y2, SCL, Color.Black)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Uses the same placement rule as DrawHorizontalReinforcementSet for a ReinforcementLayer,
    ''' whose cover field is c and whose bar is R. It is used for the inner flange and second web
    ''' layers.
    ''' </summary>
    Public Sub DrawHorizontalReinforcementLayer(ByRef g As Graphics, ByRef RS As ReinforcementLayer, ByRef xDraw As Double, ByRef Twidth As Double,
                                             ByRef Xo As Integer, ByRef Yo As Integer, ByRef THETA As Double, ByRef THETArad As Double, ByRef SCL As Double,
                                             ByRef Yinit As Double, ByRef nBar As Integer)
        If nBar > 0 And Twidth - 2 * RS.c > 0 And nBar < 200 Then
            Dim Ystep As Double = If(nBar > 1, (Twidth - 2 * RS.c) / (nBar - 1), 0)
            Dim YY0 As Double = -(0.5 * Twidth - RS.c) + Yinit
            Dim YY1, XX1 As Double
            ' Without rotation, X2 stays fixed for every bar and only Y2 advances by the scaled
            ' step.
            Dim X2 As Integer = Xo + xDraw * SCL
            Dim Y2 As Integer
            For i As Integer = 1 To nBar
                Y2 = Yo + (YY0 * SCL) + (i - 1) * Ystep * SCL
                XX1 = xDraw
                YY1 = YY0 + (i - 1) * Ystep
                Dim zXc, zYc As Double
                If THETA <> 0 Then
                    zXc = 0
                    zYc = 0
                    Rotate_Coordinates(XX1, YY1, zXc, zYc, THETArad)
                    X2 = Xo + XX1 * SCL
                    Y2 = Yo + YY1 * SCL
                End If
                Draw_Rebar(g, RS.R, X2, Y2, SCL, Color.Black)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Places nBar bars of one Rebar along X instead of Y, with no cover applied. xDraw is the
    ''' starting X, Twidth a signed span that may be negative, and Yinit the fixed lateral Y. Bars
    ''' run from xDraw to xDraw + Twidth, ends included.
    ''' </summary>
    Public Sub DrawVerticalReinforcementAtSpace(ByRef g As Graphics, ByRef RS As Rebar, ByRef xDraw As Double, ByRef Twidth As Double,
                                             ByRef Xo As Integer, ByRef Yo As Integer, ByRef THETA As Double, ByRef THETArad As Double, ByRef SCL As Double,
                                             ByRef Yinit As Double, ByRef nBar As Integer)
        If nBar > 0 And Math.Abs(Twidth) > 0 And nBar < 200 Then
            ' A signed span keeps its direction: Twidth = -32 with nBar = 4 gives a step of
            ' -10.67. nBar = 1 gives step 0 and a single bar at xDraw.
            Dim Ystep As Double = If(nBar > 1, Twidth / (nBar - 1), 0)
            Dim YY0 As Double = Yinit
            Dim YY1, Xc As Double
            Dim X2 As Integer = Xo + xDraw * SCL
            Dim Y2 As Integer
            For i As Integer = 1 To nBar
                Y2 = YY0
                YY1 = YY0
                ' Xc is recomputed from xDraw on every pass, so rotating it in place does not
                ' carry over into the next bar.
                Xc = xDraw + (Ystep * (i - 1))
                X2 = Xo + Xc * SCL
                Y2 = Yo + YY0 * SCL
                Dim zXc, zYc As Double
                If THETA <> 0 Then
                    zXc = 0
                    zYc = 0
                    Rotate_Coordinates(Xc, YY1, zXc, zYc, THETArad)
                    X2 = Xo + Xc * SCL
                    Y2 = Yo + YY1 * SCL
                End If
                Draw_Rebar(g, RS, X2, Y2, SCL, Color.Black)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Mirrors Draw_TSlabSection with the flange on the positive-X side. The web, Tw wide, runs
    ''' from X = -H/2 to H/2 - Tf, and the flange, Bf wide, runs from there to +H/2.
    ''' </summary>
    Public Sub Draw_TSlabSectionReversed(ByRef g As Graphics, ByRef S As ConcreteSection, ByRef THETA As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef Fcolor As Color, ByRef MyI As ProjectInformation)

        Dim XX(7) As Integer
        Dim YY(7) As Integer
        Dim N As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim K As Integer

        Dim J As Double
        Dim RSTEP As Double
        Dim REINF_DIAM As Double
        Dim CENTER As Double

        Dim zXc As Double
        Dim zYc As Double
        Dim zTHETA As Double
        Dim UMIS As Double

        Dim BRUSH1 As SolidBrush = New SolidBrush(Fcolor)
        Dim PEN1 As New System.Drawing.Pen(Color.Black)
        Dim myPath As New GraphicsPath
        UMIS = 12 '"IN" INGLES
        If MyI.UnitSystem >= UnitSystemEnumerator.SI_N_m_C Then UMIS = MyI.ConvLD '"CM" INGLES
        Dim SCLR As Double
        SCLR = SCL / UMIS

        Dim U As Double

        Dim XP0(7) As Double, YP0(7) As Double
        ' The outline runs across the web end at X = -H/2 from -Tw/2 to +Tw/2, along the web to
        ' the flange top face at H/2 - Tf, and out to +Bf/2. It then goes down to +H/2, across the
        ' flange to -Bf/2, back to H/2 - Tf and in to -Tw/2 before closing.
        XP0(0) = -0.5 * S.H
        XP0(1) = XP0(0)
        XP0(2) = 0.5 * S.H - S.Tf
        XP0(3) = XP0(2)
        XP0(4) = 0.5 * S.H
        XP0(5) = XP0(4)
        XP0(6) = XP0(3)
        XP0(7) = XP0(3)
        YP0(0) = -0.5 * S.Tw
        YP0(1) = 0.5 * S.Tw
        YP0(2) = YP0(1)
        YP0(3) = 0.5 * S.Bf
        YP0(4) = YP0(3)
        YP0(5) = -0.5 * S.Bf
        YP0(6) = YP0(5)
        YP0(7) = YP0(0)

        Dim RAD As Double
        If THETA <> 0 Then

            RAD = THETA * (Math.PI / 180)
            zXc = 0
            zYc = 0
            zTHETA = 0
            Call Rotate_CoordinatesMult(XP0, YP0, zXc, zYc, RAD)

        End If

        K = 0
        XX(K) = Xo + XP0(K) * SCL
        YY(K) = Yo + YP0(K) * SCL
        Dim nX, nY As Integer
        nX = S.Bf * SCL
        nY = S.H * SCL
        X1 = XX(K)
        Y1 = YY(K)
        For K = 1 To 7
            XX(K) = Xo + XP0(K) * SCL
            YY(K) = Yo + YP0(K) * SCL
            myPath.AddLine(X1, Y1, XX(K), YY(K))
            X1 = XX(K)
            Y1 = YY(K)
        Next K
        myPath.AddLine(X1, Y1, XX(0), YY(0))
        g.FillPath(BRUSH1, myPath) ' Fcolor)
        g.DrawPath(PEN1, myPath)  'concrete outline with tick line
        BRUSH1.Dispose()
        PEN1.Dispose()
        myPath.Dispose()

        '------------------------------------------ Rebar -------------------------------------------------------

        Dim SX As Double       ' Initial X center location
        Dim SY As Double       ' Initial Y center location

        Dim NB As Integer

        Dim B As Double
        Dim H As Double
        Dim TY As Double
        Dim TX As Double

        'Top Main Reinforcement
        N = S.RStop.GetUpperBound(0)
        ' Here top sets span the web width Tw and bottom sets span the flange width Bf.
        For K = 0 To N
            DrawHorizontalReinforcementSet(g, S.RStop(K), -0.5 * S.H + S.RStop(K).C, S.Tw,
                                           Xo, Yo, THETA, RAD, SCL, 0, S.RStop(K).N)
        Next K

        'Bottom Main Reinforcement
        N = S.RSbot.GetUpperBound(0)
        For K = 0 To N
            DrawHorizontalReinforcementSet(g, S.RSbot(K), 0.5 * S.H - S.RSbot(K).C, S.Bf,
                                           Xo, Yo, THETA, RAD, SCL, 0, S.RSbot(K).N)
        Next K
        'flange web/inner 2nd layer
        If S.Tsection_HasInnerFlangeReinf = True Then
            ' Inner flange bars sit on the flange's top face at X = H/2 - Tf + C, using the first
            ' bottom set's cover. The two mirrored half-count calls work as in the normal T.
            DrawHorizontalReinforcementLayer(g, S.Tsection_InnerFlange, 0.5 * S.H - S.Tf + S.RSbot(0).C, (S.Bf - S.Tw) / 2 - S.RSbot(0).C,
                                               Xo, Yo, THETA, RAD, SCL, S.Bf / 2 - S.Tw / 2 - S.RSbot(0).C, S.Tsection_InnerFlange.nBars / 2)
            DrawHorizontalReinforcementLayer(g, S.Tsection_InnerFlange, 0.5 * S.H - S.Tf + S.RSbot(0).C, (S.Bf - S.Tw) / 2 - S.RSbot(0).C,
                                          Xo, Yo, THETA, RAD, SCL, -S.Bf / 2 + S.Tw / 2 + S.RSbot(0).C, S.Tsection_InnerFlange.nBars / 2)
        End If


        ' With a single top set, the second web layer is stacked below it, with X increased by the
        ' stirrup, main bar and own bar diameters.
        If S.RStop.GetUpperBound(0) = 0 Then
            If S.Tsection_UseWeb2ndLayer = True Then
                DrawHorizontalReinforcementLayer(g, S.Tsection_Web2ndLayer, -0.5 * S.H + S.RStop(0).C + S.Rv.D + S.RStop(0).R.D + S.Tsection_Web2ndLayer.R.D, S.Tw,
                                               Xo, Yo, THETA, RAD, SCL, 0, S.Tsection_Web2ndLayer.nBars)
            End If
        End If


        If S.Tsection_DefineSideBars = True Then

            If S.Tsection_RBspace > 0 Then
                Dim DY0 As Double = S.H - S.Tf
                N = S.RStop.GetUpperBound(0)
                ' Side bars start at the last top set or at the second web layer. DY0 then becomes
                ' the positive distance down to the flange top face at H/2 - Tf. For DY0 = 25 and
                ' RBspace = 10, Int(2.5) = 2, so two bars are drawn, one at each end of the span.
                Dim YY0 As Double = -0.5 * S.H + S.RStop(N).C
                If N = 0 Then
                    If S.Tsection_UseWeb2ndLayer = True Then
                        YY0 = -0.5 * S.H + S.RStop(0).C + S.Rv.D + S.RStop(0).R.D + S.Tsection_Web2ndLayer.R.D
                    End If
                End If
                DY0 = 0.5 * S.H - S.Tf
                DY0 = DY0 - YY0
                NY = Math.Abs(Int(DY0 / S.Tsection_RBspace))


                ' The two calls place the side bars at Y = ±(Tw/2 - cover of the first top set),
                ' one column per web face.
                DrawVerticalReinforcementAtSpace(g, S.Tsection_RBside, YY0, DY0, Xo, Yo, THETA, RAD, SCL, -S.Tw / 2 + S.RStop(0).C, NY)
                DrawVerticalReinforcementAtSpace(g, S.Tsection_RBside, YY0, DY0, Xo, Yo, THETA, RAD, SCL, S.Tw / 2 - S.RStop(0).C, NY)


            End If
        End If

    End Sub


    ''' <summary>
    ''' Adds the rectangular slab outline to the caller's GraphicsPath at one scale SCL instead of
    ''' drawing it. It neither starts nor closes a figure, so the caller decides how these four
    ''' edges join other figures in grp.
    ''' </summary>
    Public Sub GeneratePath_SlabSection(ByRef grp As GraphicsPath, ByRef S As ConcreteSection, ByRef THETA As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef MyI As ProjectInformation)

        Dim XX(3) As Integer
        Dim YY(3) As Integer
        Dim N As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim K As Integer

        Dim J As Double
        Dim RSTEP As Double
        Dim REINF_DIAM As Double
        Dim CENTER As Double

        Dim zXc As Double
        Dim zYc As Double
        Dim zTHETA As Double
        Dim UMIS As Double

        UMIS = 12 '"IN" INGLES
        If MyI.UnitSystem >= UnitSystemEnumerator.SI_N_m_C Then UMIS = MyI.ConvLD '"CM" INGLES
        Dim SCLR As Double
        SCLR = SCL / UMIS

        Dim U As Double

        Dim XP0(3) As Double, YP0(3) As Double
        XP0(0) = -0.5 * S.H
        XP0(1) = 0.5 * S.H
        XP0(2) = XP0(1)
        XP0(3) = XP0(0)
        YP0(0) = -0.5 * S.Bf
        YP0(1) = YP0(0)
        YP0(2) = 0.5 * S.Bf
        YP0(3) = YP0(2)

        Dim RAD As Double
        If THETA <> 0 Then

            RAD = THETA * Math.PI / 180
            zXc = 0
            zYc = 0
            zTHETA = 0
            Call Rotate_CoordinatesMult(XP0, YP0, zXc, zYc, RAD)

        End If


        K = 0
        XX(K) = Xo + XP0(K) * SCL
        YY(K) = Yo + YP0(K) * SCL


        Dim nX, nY As Integer
        nX = S.Bf * SCL
        nY = S.H * SCL

        X1 = XX(K)
        Y1 = YY(K)
        For K = 1 To 3
            XX(K) = Xo + XP0(K) * SCL
            YY(K) = Yo + YP0(K) * SCL
            grp.AddLine(X1, Y1, XX(K), YY(K))
            X1 = XX(K)
            Y1 = YY(K)
        Next K

        grp.AddLine(X1, Y1, XX(0), YY(0))
    End Sub

    ''' <summary>
    ''' Works like GeneratePath_SlabSection but with separate scales, SCLX along X and SCLY along Y,
    ''' matching the outline of Draw_SlabSectionDistortedScale.
    ''' </summary>
    Public Sub GeneratePath_SlabSectionDistortedSlace(ByRef grp As GraphicsPath, ByRef S As ConcreteSection, ByRef THETA As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLX As Double, ByRef SCLY As Double, ByRef MyI As ProjectInformation)

        Dim XX(3) As Integer
        Dim YY(3) As Integer
        Dim N As Integer
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim K As Integer

        Dim J As Double
        Dim RSTEP As Double
        Dim REINF_DIAM As Double
        Dim CENTER As Double

        Dim zXc As Double
        Dim zYc As Double
        Dim zTHETA As Double
        Dim UMIS As Double

        UMIS = 12 '"IN" INGLES
        If MyI.UnitSystem >= UnitSystemEnumerator.SI_N_m_C Then UMIS = MyI.ConvLD '"CM" INGLES
        Dim SCLXR As Double
        SCLXR = SCLX / UMIS

        Dim U As Double

        Dim XP0(3) As Double, YP0(3) As Double
        XP0(0) = -0.5 * S.H
        XP0(1) = 0.5 * S.H
        XP0(2) = XP0(1)
        XP0(3) = XP0(0)
        YP0(0) = -0.5 * S.Bf
        YP0(1) = YP0(0)
        YP0(2) = 0.5 * S.Bf
        YP0(3) = YP0(2)

        Dim RAD As Double
        If THETA <> 0 Then

            RAD = THETA * Math.PI / 180
            zXc = 0
            zYc = 0
            zTHETA = 0
            Call Rotate_CoordinatesMult(XP0, YP0, zXc, zYc, RAD)

        End If


        K = 0
        XX(K) = Xo + XP0(K) * SCLX
        YY(K) = Yo + YP0(K) * SCLY


        Dim nX, nY As Integer
        nX = S.Bf * SCLX
        nY = S.H * SCLY

        X1 = XX(K)
        Y1 = YY(K)
        For K = 1 To 3
            XX(K) = Xo + XP0(K) * SCLX
            YY(K) = Yo + YP0(K) * SCLY
            grp.AddLine(X1, Y1, XX(K), YY(K))
            X1 = XX(K)
            Y1 = YY(K)
        Next K

        grp.AddLine(X1, Y1, XX(0), YY(0))
    End Sub
    ''' <summary>
    ''' Paints one bar as a filled circle centered on (Xo, Yo) with diameter R.D times SCL.
    ''' </summary>
    Public Sub Draw_Rebar(ByRef g As Graphics, ByRef R As Rebar, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef Fcolor As Color)

        Dim RAD As Integer
        ' The radius is rounded to whole pixels, and bars whose radius comes out below 1 are
        ' skipped. For example, D = 0.5 at SCL = 1 gives 0 and draws nothing, while D = 1 at SCL =
        ' 4 gives radius 2 and a 4-pixel circle.
        RAD = R.D * SCL / 2.0

        Dim BRUSH1 As SolidBrush = New SolidBrush(Fcolor)

        If RAD >= 1 Then g.FillEllipse(BRUSH1, Xo - RAD, Yo - RAD, 2 * RAD, 2 * RAD)
        BRUSH1.Dispose()


    End Sub


#End Region


End Module
