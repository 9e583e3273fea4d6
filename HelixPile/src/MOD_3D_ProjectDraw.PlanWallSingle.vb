' Draws one wall element in plan view onto a GDI+ surface, centred on the pixel point x1,y1 and
' turned by THETA degrees. A single Select on the wall's type code chooses the drawing. Round and
' secant piles become filled circles with a steel beam or a rebar layout inside. Sheet piles, box
' sheets, slabs and custom sections are handed to their own drawing routines. Rectangular panels
' are built as a corner path and filled. SCLP scales wall sizes such as W and S, while SCL goes to
' the section drawers. When OptConsiderBounds is set, elements whose centre lies outside the graph
' limits are skipped, and panels are clipped against the cutting paths.
Partial Module MOD_3D_ProjectDraw

    Partial Public Class ProjectPlanDraw


        ''' <summary>
        ''' Several branches return early after drawing their shape. Types 7 and 12 draw nothing,
        ''' and any type code not listed exits at once. Every shape is drawn around x1,y1, so the
        ''' caller must pass the element's centre already converted to pixels.
        ''' </summary>
        Public Shared Sub DrawPlan_WallSingle(ByRef g As Graphics, ByRef MyW As Wall, ByRef THETA As Double, ByRef x1 As Integer, ByRef y1 As Integer, ByRef UpperSection As Boolean, ByRef SCL As Double, ByRef SCLP As Double, ByRef FcolorIn As Color, ByRef OptDrawBlackWhite As Boolean, ByRef OptConsiderBounds As Boolean, ByRef CuttingPath As Drawing2D.GraphicsPath, ByRef InnerCuttingPath As Drawing2D.GraphicsPath, ByRef P3 As Project3D_Deep, ByRef MyG As GraphSetting)
            Dim Fc As Color
            Dim Fcs As Color
            Dim Fcc As Color
            Fc = Color.LightGray
            Fcs = Color.Khaki
            Fcc = Color.DarkGray
            ' Black-and-white mode turns all three fill colours white, so only outlines and
            ' section lines stay visible. The orange brush Fbd used for crossings, micropiles and
            ' type 10 is not affected.
            If OptDrawBlackWhite = True Then Fc = Color.White : Fcs = Color.White : Fcc = Color.White

            Dim Fb As New SolidBrush(Fc)
            Dim Fbd As New SolidBrush(Color.DarkOrange)
            Dim Edge As New Pen(Color.Black)

            Dim [DIM] As Integer
            Dim x As Integer, y As Integer
            Dim i As Integer

            Dim CX As Double()
            Dim CY As Double()
            Dim ix As Integer()
            Dim iy As Integer()
            ' The path stays empty unless a rectangular panel (type 5 or 10) adds its edges to it.
            Dim GP As New Drawing2D.GraphicsPath
            ' Factor applied to the beam depth and passed to the automatic rebar drawer, so both
            ' share the units of W. For unit systems 2 and above, the project's ConvDX replaces
            ' the default of 1/12.
            Dim RebarConvX As Double = 1 / 12

            If P3.GeneralInfo.UnitSystem >= 2 Then
                RebarConvX = P3.GeneralInfo.ConvDX
            End If

            Select Case MyW.WallType
                Case 0
                    Dim BoundCheck As Boolean = True
                    ' The limit test uses only the centre point. A pile whose centre is outside
                    ' the window is skipped entirely, and one whose centre is inside is drawn
                    ' whole even if it overhangs.
                    If OptConsiderBounds = True Then BoundCheck = IsWithinGraphLimits(MyG, x1, y1)
                    If BoundCheck = False Then Exit Sub


                    'Crossing
                    If MyW.WallTypeClassIndex = 33 Then
                        ' x,y is the top-left corner of the square that bounds the circle. For
                        ' example, W=2, SCLP=10 and x1=100 give x=90 and DIM=20. Assigning the
                        ' Double results to Integer rounds them to the nearest whole pixel.
                        x = x1 - MyW.W * 0.5 * SCLP
                        y = y1 - MyW.W * 0.5 * SCLP
                        [DIM] = MyW.W * SCLP
                        g.FillEllipse(Fbd, x, y, [DIM], [DIM])
                        g.DrawEllipse(Edge, x, y, [DIM], [DIM])
                        Exit Sub
                    End If

                    'Micropile
                    If MyW.WallTypeClassIndex = 42 Then
                        x = x1 - MyW.W * 0.5 * SCLP
                        y = y1 - MyW.W * 0.5 * SCLP
                        [DIM] = MyW.W * SCLP
                        g.FillRectangle(Fbd, x, y, [DIM], [DIM])
                        g.DrawRectangle(Edge, x, y, [DIM], [DIM])
                        Exit Sub
                    End If

                    If MyW.UseReinforcement = False Then
                        ' Both sides are rounded to 2 decimals before comparing. The concrete
                        ' circle appears only when W is larger than the converted beam depth. For
                        ' example, D=12 with the default 1/12 gives 1.00, so W=1.5 draws the
                        ' circle and W=1.0 shows only the steel.
                        If Math.Round(MyW.W, 2) > Math.Round(MyW.Beam.D * RebarConvX, 2) Then
                            x = x1 - MyW.W * 0.5 * SCLP
                            y = y1 - MyW.W * 0.5 * SCLP
                            [DIM] = MyW.W * SCLP
                            g.FillEllipse(Fb, x, y, [DIM], [DIM])
                            g.DrawEllipse(Edge, x, y, [DIM], [DIM])
                        End If
                        ' Without concrete fill the beam is shaded khaki; with concrete fill it
                        ' takes the same gray as the concrete.
                        If MyW.FillWConcrete = False Then

                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Fcs, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                        Else
                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Fc, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                        End If


                    End If


                    ' The circle must be filled before the rebars are drawn, or the fill would
                    ' cover them.
                    If MyW.UseReinforcement = True Then
                        x = x1 - MyW.W * 0.5 * SCLP
                        y = y1 - MyW.W * 0.5 * SCLP
                        [DIM] = MyW.W * SCLP
                        g.FillEllipse(Fb, x, y, [DIM], [DIM])
                        g.DrawEllipse(Edge, x, y, [DIM], [DIM])
                    End If

                    If MyW.UseReinforcement = True Then
                        ' Any exception while building or drawing the reinforcement is swallowed.
                        ' The pile then stays drawn as a plain circle and the rest of the plan
                        ' carries on.
                        Try

                            ' A plain-concrete pile shows only its circle, even though
                            ' UseReinforcement is set.
                            If MyW.UsePlainConcrete = False Then
                                ' Automatic rebars are laid out from the section data by
                                ' Draw_CIRCOLreinf. User-defined rebars are first expanded into a
                                ' ConcreteDetailedSection and drawn from its positioned bars.
                                If MyW.Diaphragm(0).UseUserRebars = False Then

                                    '#DRAW AUTOMATIC REBARS

                                    Draw_CIRCOLreinf(g, x1, y1, MyW.Diaphragm(0), RebarConvX, SCLP, SCL)
                                Else
                                    Dim DetailSection As New ConcreteDetailedSection


                                    DetailSection.SetFromConcreteSection(MyW.Diaphragm(0), 0.0, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

                                    ' ANG works out to 3π/2 minus THETA in radians. For example,
                                    ' THETA=0 gives 3π/2 and THETA=90 gives π. The steel-beam call
                                    ' below receives THETA in degrees instead.
                                    Dim ANG = -(THETA * Math.PI / 180 - Math.PI / 2) + Math.PI
                                    DetailSection.DrawPositionedRebarsRotated(g, DetailSection.MyRB, False, x1, y1, SCLP, SCL, ANG, Color.Black, P3.GeneralInfo)
                                    DetailSection.DrawPositionedSteelBeamsRotated(g, MyW.Diaphragm(0), MyW.Diaphragm(0).SteelBMS, False, x1, y1, SCLP, SCL, THETA, P3.GeneralInfo)


                                End If

                            End If

                        Catch ex As Exception

                        End Try


                    End If
                Case 1, 11
                    ' Sheet pile types 1 and 11 skip the bounds test. Their outline colour, fill
                    ' and upper/lower orientation are left to the sheet pile routine.
                    MOD_SheetPiles.Draw_SheetPileSection(g, MyW.Sheet, SCL, x1, y1, UpperSection, Fcc, FcolorIn, THETA)

                    Exit Sub

                Case 2

                    ' DCC is the pile diameter. The lower section uses the separate empty-pile
                    ' size when the wall marks it as different.
                    Dim DCC As Double = MyW.W

                    If UpperSection = False AndAlso MyW.Secant_EmptyPile_Different Then
                        DCC = MyW.Secant_EmptyPile_Size
                    End If


                    Dim BoundCheck As Boolean = True
                    If OptConsiderBounds = True Then BoundCheck = IsWithinGraphLimits(MyG, x1, y1)
                    If BoundCheck = False Then Exit Sub


                    x = x1 - DCC * 0.5 * SCLP
                    y = y1 - DCC * 0.5 * SCLP
                    [DIM] = DCC * SCLP
                    g.FillEllipse(Fb, x, y, [DIM], [DIM])
                    g.DrawEllipse(Edge, x, y, [DIM], [DIM])

                    ' Lower sections stop after the circle, so no beam or rebars are drawn in
                    ' them.
                    If UpperSection = False Then Exit Sub
                    If MyW.UseReinforcement = False Then

                        ' An unreinforced secant pile draws its steel beam in gray over the
                        ' circle, without the diameter test used for type 0.
                        Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Fc, MyW.UseDoubleChannel,
                                              MyW.ChannelOffset, False, Color.Black, Nothing)
                    Else
                        Try

                            If MyW.UsePlainConcrete = False Then
                                If MyW.Diaphragm(0).UseUserRebars = False Then

                                    Draw_CIRCOLreinf(g, x1, y1, MyW.Diaphragm(0), RebarConvX, SCLP, SCL)
                                Else
                                    Dim DetailSection As New ConcreteDetailedSection

                                    DetailSection.SetFromConcreteSection(MyW.Diaphragm(0), 0.0, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
                                    Dim ANG = -(THETA * Math.PI / 180 - Math.PI / 2) + Math.PI
                                    DetailSection.DrawPositionedRebarsRotated(g, DetailSection.MyRB, False, x1, y1, SCLP, SCL, ANG, Color.Black, P3.GeneralInfo)
                                    DetailSection.DrawPositionedSteelBeamsRotated(g, MyW.Diaphragm(0), MyW.Diaphragm(0).SteelBMS, False, x1, y1, SCLP, SCL, THETA, P3.GeneralInfo)


                                End If

                            End If

                        Catch ex As Exception

                        End Try


                    End If


                Case 3


                    Dim DCC As Double = MyW.W
                    ' Unlike type 2, the smaller diameter applies here only when the wall also has
                    ' a filler pile.
                    If MyW.HasFillerPile AndAlso UpperSection = False AndAlso MyW.Secant_EmptyPile_Different Then DCC = MyW.Secant_EmptyPile_Size

                    [DIM] = DCC * SCLP
                    x = x1 - DCC * 0.5 * SCLP
                    y = y1 - DCC * 0.5 * SCLP
                    [DIM] = DCC * SCLP

                    ' Coordinates are computed first, but nothing is drawn until the centre passes
                    ' the limit test.
                    Dim BoundCheck As Boolean = True
                    If OptConsiderBounds = True Then BoundCheck = IsWithinGraphLimits(MyG, x1, y1)
                    If BoundCheck = False Then Exit Sub

                    g.FillEllipse(Fb, x, y, [DIM], [DIM])
                    g.DrawEllipse(Edge, x, y, [DIM], [DIM])

                    ' A filler pile in the lower section is drawn as a bare circle. Without a
                    ' filler pile, both sections continue to the beam or rebars.
                    If MyW.HasFillerPile AndAlso UpperSection = False Then Exit Sub


                    If MyW.UseReinforcement = False Then

                        Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Fc, MyW.UseDoubleChannel,
                                              MyW.ChannelOffset, False, Color.Black, Nothing)
                    Else
                        Try

                            If MyW.UsePlainConcrete = False Then
                                If MyW.Diaphragm(0).UseUserRebars = False Then

                                    Draw_CIRCOLreinf(g, x1, y1, MyW.Diaphragm(0), RebarConvX, SCLP, SCL)
                                Else
                                    Dim DetailSection As New ConcreteDetailedSection

                                    DetailSection.SetFromConcreteSection(MyW.Diaphragm(0), 0.0, True, False, True, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
                                    Dim ANG = -(THETA * Math.PI / 180 - Math.PI / 2) + Math.PI

                                    DetailSection.DrawPositionedRebarsRotated(g, DetailSection.MyRB, False, x1, y1, SCLP, SCL, ANG, Color.Black, P3.GeneralInfo)
                                    DetailSection.DrawPositionedSteelBeamsRotated(g, MyW.Diaphragm(0), MyW.Diaphragm(0).SteelBMS, False, x1, y1, SCLP, SCL, THETA, P3.GeneralInfo)


                                End If

                            End If

                        Catch ex As Exception

                        End Try


                    End If

                Case 4
                    ' Only slab class indexes 20, 29 and 30 draw anything here. The angle is
                    ' negated, and the two T-slab forms add 180 degrees to it.
                    Select Case MyW.WallTypeClassIndex
                        Case 20
                            'Slab
                            Draw_SlabSection(g, MyW.Diaphragm(0), -THETA, x1, y1, SCL, Fc, P3.GeneralInfo)
                        Case 29
                            Draw_TSlabSection(g, MyW.Diaphragm(0), -THETA + 180, x1, y1, SCL, Fc, P3.GeneralInfo)
                        Case 30
                            Draw_TSlabSectionReversed(g, MyW.Diaphragm(0), -THETA + 180, x1, y1, SCL, Fc, P3.GeneralInfo)
                    End Select

                    Exit Sub

                Case 5

                    ' Four corners of a W by S rectangle, in wall units relative to the centre.
                    ReDim CX(3), CY(3)
                    ReDim ix(3), iy(3)

                    CX(0) = -MyW.W * 0.5
                    CX(1) = MyW.W * 0.5
                    CX(2) = CX(1)
                    CX(3) = CX(0)

                    CY(0) = -MyW.S * 0.5
                    CY(1) = CY(0)
                    CY(2) = MyW.S * 0.5
                    CY(3) = CY(2)

                    ' Every corner is shifted by -S/2, so the panel spans y from -S to 0 instead
                    ' of being centred. For example, S=4 turns CY -2,-2,2,2 into -4,-4,0,0. After
                    ' the screen flip below, the unrotated panel lies below the point.
                    For i = 0 To 3
                        CY(i) += -MyW.S * 0.5
                    Next

                    If THETA <> 0 Then
                        Dim AN = THETA * Math.PI / 180

                        ' The corners are rotated about the local origin before scaling, so the
                        ' panel turns about x1,y1.
                        Rotate_CoordinatesMult(CX, CY, 0, 0, AN)
                    End If

                    ' Screen y grows downward, which is why CY is subtracted from y1 while CX is
                    ' added to x1.
                    ix(0) = x1 + CX(0) * SCLP
                    iy(0) = y1 - CY(0) * SCLP
                    ' Only the edges 0-1, 1-2 and 2-3 are added. FillPath closes an open figure
                    ' when it fills, so the fill still covers the whole rectangle.
                    For i = 1 To 3
                        ix(i) = x1 + CX(i) * SCLP
                        iy(i) = y1 - CY(i) * SCLP
                        GP.AddLine(ix(i - 1), iy(i - 1), ix(i), iy(i))
                    Next


                    If OptConsiderBounds = True Then

                        ' GP is replaced by its intersection with the cutting paths, so panels
                        ' that cross the view edge are trimmed instead of skipped.
                        GP = ReturnIntersectedGraphicsPath(GP, CuttingPath, InnerCuttingPath)


                    End If
                    g.FillPath(Fb, GP)

                    ' The beam is drawn with an empty fill so the concrete stays visible. With
                    ' bounds on, the concrete is clipped, but the beam is drawn only when the
                    ' centre is inside the limits.
                    If OptConsiderBounds = False Then
                        Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                    Else

                        Dim BoundCheck As Boolean = IsWithinGraphLimits(MyG, x1, y1)
                        If BoundCheck = False Then Exit Sub
                        Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)

                    End If


                Case 6

                    ' Custom sections are drawn in light coral by their own routine, which
                    ' receives SCLP rather than SCL.
                    DrawTopViewDeepEX.Draw_CustomSection(g, MyW, THETA, x1, y1, SCLP, Color.LightCoral, P3.GeneralInfo)
                    Exit Sub

                Case 8

                    ' Case 8 places two sheet pieces beside a steel beam. XDIA,YDIA and
                    ' X_DIA,Y_DIA are their anchor points, and ANGE is the rotation shared with
                    ' the beam drawing below.
                    Dim XDIA As Double
                    Dim YDIA As Double
                    Dim X_DIA As Double
                    Dim Y_DIA As Double
                    Dim ANGE As Double

                    If MyW.Beam.Type = 0 Then


                        If MyW.UseDoubleChannel = False Then

                            ' DT is the clear gap left when two sheet widths and the flange are
                            ' taken from S, converted back to drawing units and never negative.
                            ' For example, ConvDX=1, S=10, b=2 and bf=3 give DT=3.
                            Dim DT = (MyW.S - (2 * MyW.Sheet.b + MyW.Beam.bf) * P3.GeneralInfo.ConvDX) / P3.GeneralInfo.ConvDX
                            DT = Math.Max(DT, 0.0)

                            ' The anchor is moved across by half the beam depth less half the
                            ' sheet height, and up by half the flange plus half the gap.
                            XDIA = x1 - (((MyW.Beam.D / 2) - MyW.Sheet.h / 2) * SCL)
                            YDIA = y1 - ((MyW.Beam.bf * SCL / 2) + (DT * SCL / 2))


                            ' The second piece sits one sheet width b further up, at the same x.
                            Y_DIA = YDIA - MyW.Sheet.b * SCL
                            X_DIA = XDIA

                            'Rotate
                            ANGE = -THETA * Math.PI / 180

                            ' Both anchors are turned about the centre by -THETA. This matches the
                            ' negated angle used when the panel and beam are drawn.
                            Rotate_Coordinates(XDIA, YDIA, x1, y1, ANGE)
                            Rotate_Coordinates(X_DIA, Y_DIA, x1, y1, ANGE)

                        Else

                            ' With a double channel, four sheet widths come out of S, and the
                            ' anchor is moved up by the full flange width.
                            Dim DT = (MyW.S - (2 * MyW.Sheet.b * 2 + MyW.Beam.bf) * P3.GeneralInfo.ConvDX) / P3.GeneralInfo.ConvDX
                            DT = Math.Max(DT, 0.0)

                            XDIA = x1 - (((MyW.Beam.D / 2) - MyW.Sheet.h / 2) * SCL)
                            YDIA = y1 - (((MyW.Beam.bf * SCL) + (DT * SCL / 2)))


                            Y_DIA = YDIA - MyW.Sheet.b * SCL
                            X_DIA = XDIA

                            'Rotate
                            ANGE = -THETA * Math.PI / 180

                            Rotate_Coordinates(XDIA, YDIA, x1, y1, ANGE)
                            Rotate_Coordinates(X_DIA, Y_DIA, x1, y1, ANGE)

                        End If

                        'ok DRAW!!
                        MOD_SheetPiles.Draw_SheetPileSection(g, MyW.Sheet, SCL, XDIA, YDIA, True, Fc, Color.Empty, THETA)
                        ' The two pieces are drawn with opposite upper flags. Beam type 1 swaps
                        ' the order of the flags.
                        MOD_SheetPiles.Draw_SheetPileSection(g, MyW.Sheet, SCL, X_DIA, Y_DIA, False, Fc, Color.Empty, THETA)

                    ElseIf MyW.Beam.Type = 1 Then

                        ' Beam type 1 uses its depth D wherever type 0 uses the flange width bf.
                        Dim DT = (MyW.S - (2 * MyW.Sheet.b + MyW.Beam.D) * P3.GeneralInfo.ConvDX) / P3.GeneralInfo.ConvDX
                        DT = Math.Max(DT, 0.0)

                        XDIA = x1 - (((MyW.Beam.D / 2) - MyW.Sheet.h / 2) * SCL)
                        YDIA = y1 - (((MyW.Beam.D * SCL / 2) + (DT * SCL / 2)))

                        Y_DIA = YDIA - MyW.Sheet.b * SCL
                        X_DIA = XDIA


                        'Rotate
                        ANGE = -THETA * Math.PI / 180

                        Rotate_Coordinates(XDIA, YDIA, x1, y1, ANGE)
                        Rotate_Coordinates(X_DIA, Y_DIA, x1, y1, ANGE)


                        'ok DRAW!!
                        MOD_SheetPiles.Draw_SheetPileSection(g, MyW.Sheet, SCL, XDIA, YDIA, False, Fc, Color.Empty, THETA)
                        MOD_SheetPiles.Draw_SheetPileSection(g, MyW.Sheet, SCL, X_DIA, Y_DIA, True, Fc, Color.Empty, THETA)
                    End If

                    If MyW.Beam.Type = 0 Then


                        If MyW.UseDoubleChannel = False Then
                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)


                        Else

                            ' Each channel is offset half a flange width above and below the
                            ' centre, then rotated by ANGE. ANGE was set in the type 0 branch
                            ' above, which is the only way into this block.
                            Dim XA1 As Double = x1
                            Dim YA1 As Double = y1 - MyW.Beam.bf / 2 * SCL
                            Dim XA1R As Double = x1
                            Dim YA1R As Double = y1 + MyW.Beam.bf / 2 * SCL
                            Dim DRAW_X As Integer
                            Dim DRAW_Y As Integer
                            Rotate_Coordinates(XA1, YA1, x1, y1, ANGE)
                            Rotate_Coordinates(XA1R, YA1R, x1, y1, ANGE)

                            ' The rotated Double coordinates are rounded to whole pixels before
                            ' being passed as the drawing origin.
                            DRAW_X = XA1
                            DRAW_Y = YA1

                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, DRAW_X, DRAW_Y, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                            YA1 = DRAW_Y
                            XA1 = DRAW_X

                            DRAW_X = XA1R
                            DRAW_Y = YA1R

                            Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, DRAW_X, DRAW_Y, Color.Black, Color.Empty, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                            YA1R = DRAW_Y
                            XA1R = DRAW_X
                        End If

                    ElseIf MyW.Beam.Type = 1 Then

                        ' Beam type 1 is filled white so it hides the sheet lines behind it.
                        Draw_SteelBeamSection(MyW.Beam, THETA, g, SCL, x1, y1, Color.Black, Color.White, MyW.UseDoubleChannel, MyW.ChannelOffset, False, Color.Black, Nothing)
                    End If


                Case 9

                    ' The box sheet object draws itself, using the outline and fill colours and
                    ' the same angle and scale.
                    MyW.MyBoxSheet.Draw(g, x1, y1, Fcc, FcolorIn, THETA, SCL)


                Case 10
                    ' Type 10 uses the same offset rectangle as type 5. It is filled orange and
                    ' outlined, with no clipping, bounds test or beam.
                    ReDim CX(3), CY(3)
                    ReDim ix(3), iy(3)
                    CX(0) = -MyW.W * 0.5
                    CX(1) = MyW.W * 0.5
                    CX(2) = CX(1)
                    CX(3) = CX(0)

                    CY(0) = -MyW.S * 0.5
                    CY(1) = CY(0)
                    CY(2) = MyW.S * 0.5
                    CY(3) = CY(2)

                    For i = 0 To 3
                        CY(i) += -MyW.S * 0.5
                    Next

                    If THETA <> 0 Then
                        Dim AN = THETA * Math.PI / 180
                        Rotate_CoordinatesMult(CX, CY, 0, 0, AN)
                    End If

                    ix(0) = x1 + CX(0) * SCLP
                    iy(0) = y1 - CY(0) * SCLP
                    For i = 1 To 3
                        ix(i) = x1 + CX(i) * SCLP
                        iy(i) = y1 - CY(i) * SCLP
                        GP.AddLine(ix(i - 1), iy(i - 1), ix(i), iy(i))
                    Next

                    g.FillPath(Fbd, GP)
                    g.DrawPath(Edge, GP)

                ' Types 7 and 12 leave the Select without drawing anything.
                Case 7, 12

                Case Else
                    ' Any other type code draws nothing.
                    Exit Sub
            End Select

        End Sub


    End Class
End Module
