' Renders one wall element on a GDI+ Graphics surface. World coordinates become pixels through
' MyG's scales, Xmin and Ymax and the Xo/Yo origin. Draw picks the element's wall definition from
' MyWW and, only when MyG.ReverseY is set, draws the wall body as a rectangle, or as a rotated
' polygon for inclined walls. For active elements it then overlays reinforcement bars, links or
' spirals, a beam section, or repeated corrugated sheet profiles, chosen by wall type. Pile walls
' with a pile offset get a second section in a second pass of the same loop. X1, SecW and the
' pen's width and colour carry over between steps, so the order in which they are reassigned
' matters.
Partial Module MOD_WallElements

    Partial Public Class WallElement

        ''' <summary>
        ''' MyN selects the entry of WallProperty and IsActive that is used. Body and overlays are
        ''' drawn only when MyG.ReverseY is True, and overlays only when the element is active at
        ''' MyN.
        ''' </summary>
        Sub Draw(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef MyWW() As Wall, ByRef MyG As GraphSetting, Xo As Double, Yo As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef MyFont As Font, ByRef DS As DesignSection)

            Dim i, j As Integer

            ' WallProperty(MyN) indexes MyWW and is clamped into 0 to its upper bound, so an
            ' out-of-range value draws the first or last wall definition. Example: 7 with MyWW(0
            ' To 3) gives p1 = 3.
            Dim p1 As Integer = WallProperty(MyN)
            p1 = Math.Min(p1, MyWW.GetUpperBound(0))
            p1 = Math.Max(p1, 0)

            Dim MyJ As Integer

            Dim MyPen As New System.Drawing.Pen(Drawing.Color.Black)

            ' Inactive elements get a thin dark gray dashed outline and, further down, no fill and
            ' no overlays.
            If IsActive(MyN) = False Then

                MyPen.Dispose()
                MyPen = New System.Drawing.Pen(Drawing.Color.DarkGray, 1)
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
            End If
            MyPen.Width = 1

            Dim y1, y2, y3, y4, X1, X2, X3 As Integer
            Dim MyBrush As New System.Drawing.SolidBrush(Drawing.Color.Black)
            Dim MyBrushLight As New System.Drawing.SolidBrush(Drawing.Color.Black)
            Dim Sx As Double = MyG.ScaleX
            Dim Sy As Double = MyG.ScaleY


            ' From here on, a statement that raises an error is skipped and execution resumes at
            ' the next one, so drawing continues with whatever values were already set.
            On Error Resume Next
            Dim SecW, SecL, MyL, MyJYtop As Integer
            Dim DrawVSection As Boolean
            Dim x0 As Double

            ' Alpha applied when ShowTransparentB is set; it never drops below
            ' ShowTransparentMinWalls. Example: TranLevel1 = 40 with a floor of 80 gives 80.
            Dim TransLevAct As Double = Math.Max(ShowTransparentMinWalls, TranLevel1)
            ' Everything except the slave-wall lines at the end is drawn only inside this branch.
            If MyG.ReverseY Then
                'Paintig TransparentWalls
                y1 = CInt(Yo + (MyG.Ymax - Me.Top) * Sy)
                y2 = CInt(Yo + (MyG.Ymax - (Me.Top - Me.L)) * Sy)

                X1 = CInt(Xo + (Me.X - MyG.Xmin) * Sx)

                ' Width comes from the wall definition and length from the element. The width is
                ' at least 5 pixels, so thin walls stay visible.
                SecW = CInt(MyWW(p1).W * Sx)
                SecL = CInt(Me.L * Sy)
                SecW = Math.Max(5, SecW)
                MyBrush.Color = Color.LightGray

                If ShowTransparentB Then
                    ' Transparency replaces only the alpha channel of the pen and brush colours.
                    MyPen.Color = Color.FromArgb(CInt(TransLevAct), MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                    MyBrush.Color = Color.FromArgb(CInt(TransLevAct), MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
                End If


                ' Pile and bored pile walls with UsePileOffset get a second section at X +
                ' PileOffset. It is drawn in the second pass (MyL = 1) of the loop below.
                If MyWW(p1).WallType = Wall.WallTypes.PileWall Or MyWW(p1).WallType = Wall.WallTypes.BoredPileWall Then

                    If MyWW(p1).UsePileOffset Then

                        DrawVSection = True
                        MyJ = 1
                        MyJYtop = CInt(Xo + (Me.X + MyWW(p1).PileOffset - MyG.Xmin) * Sx)

                    End If

                End If

                ' The corners of a W by (Top - Bottom) rectangle are listed top-left, top-right,
                ' bottom-right, bottom-left. They are rotated about the top-left corner by
                ' BetaWall, passed through RAD, and drawn as a closed polygon.
                If DS.Staging(WallIndex).MyWall.WallIsInclined Then

                    Dim DX(3) As Double
                    Dim DY(3) As Double
                    Dim PT(3) As PointF

                    DX(0) = Me.X
                    DX(1) = DX(0) + MyWW(p1).W
                    DX(2) = DX(1)
                    DX(3) = DX(0)

                    DY(0) = Me.Top
                    DY(1) = DY(0)
                    DY(2) = Me.Bottom
                    DY(3) = DY(2)

                    Call Rotate_CoordinatesMult(DX, DY, DX(0), DY(0), RAD(DS.Staging(WallIndex).MyWall.BetaWall))

                    For i = 0 To 3

                        PT(i).X = CSng(Xo + (DX(i) - MyG.Xmin) * Sx)
                        PT(i).Y = CSng(Yo + (MyG.Ymax - DY(i)) * Sy)

                    Next


                    Dim myPath As New System.Drawing.Drawing2D.GraphicsPath
                    myPath.AddPolygon(PT)
                    myPath.CloseFigure()


                    ' Only active elements are filled; inactive ones keep just the dashed outline.
                    If IsActive(MyN) Then

                        g.FillPath(MyBrush, myPath)
                        g.DrawPath(MyPen, myPath)

                    Else

                        g.DrawPath(MyPen, myPath)


                    End If

                    ' This branch leaves the method, so it disposes the pen and brushes itself.
                    ' Inclined walls therefore get no reinforcement, no offset section and no
                    ' slave-wall lines.
                    myPath.Dispose()
                    MyPen.Dispose()
                    MyBrush.Dispose()
                    MyBrushLight.Dispose()
                    Exit Sub

                End If


                ' An active corrugated sheet is not drawn as a rectangle, because the sheet
                ' profiles drawn later show it. An inactive sheet gets only the outline.
                If MyWW(p1).WallType <> Wall.WallTypes.CorrugatedSheet Then

                    If IsActive(MyN) Then
                        g.FillRectangle(MyBrush, X1, y1, SecW, SecL)
                    End If
                    g.DrawRectangle(MyPen, X1, y1, SecW, SecL)

                Else
                    If IsActive(MyN) = False Then g.DrawRectangle(MyPen, X1, y1, SecW, SecL)
                End If


                Dim ConTensor = False
                Dim Reinf As Boolean = False
                Dim ConCrude As Boolean = False
                Dim pl As Boolean

                ' The wall type decides the overlay. Pile, bored pile and soldier pile walls get a
                ' beam section (ConTensor), or circular reinforcement (ConCrude) when
                ' UseReinforcement is set. Diaphragm walls get rectangular reinforcement,
                ' retaining walls a beam section, and corrugated sheets their profiles (pl). Any
                ' other type gets only the body.
                Select Case MyWW(p1).WallType

                    Case Wall.WallTypes.PileWall

                        ConTensor = True

                        If MyWW(p1).UseReinforcement Then

                            ConTensor = False
                            Reinf = True
                            ConCrude = True

                        End If

                    Case Wall.WallTypes.BoredPileWall

                        ConTensor = True

                        If MyWW(p1).UseReinforcement Then

                            ConTensor = False
                            Reinf = True
                            ConCrude = True

                        End If

                    Case Wall.WallTypes.SoldierPile

                        ConTensor = True

                        If MyWW(p1).UseReinforcement Then

                            ConTensor = False
                            Reinf = True
                            ConCrude = True

                        End If

                    Case Wall.WallTypes.Diaphragm
                        Reinf = True
                        ConCrude = False

                    Case Wall.WallTypes.RetainingWall

                        ConTensor = True

                    Case Wall.WallTypes.CorrugatedSheet

                        pl = True

                End Select


                'Reinforcement
                Dim UMM As Double = 12
                ' Rebar cover C, diameter D and spacing Sv are divided by UMM to give drawing
                ' lengths. UMM is 12 unless UnitSystem is 2 or more, in which case it is 1 /
                ' ConvDX.
                If DS.ProjectInfo.UnitSystem >= 2 Then
                    UMM = 1 / DS.ProjectInfo.ConvDX
                End If
                Dim SecD, Rc, Xc, S2, S1 As Double

                ' Hh is the index of the last rebar group; TOPp and BOTp hold the top and bottom
                ' level of each group's slab section.
                Dim Hh As Integer = MyWW(p1).Diaphragm.GetUpperBound(0)
                Dim Gr As Integer

                Dim TOPp(Hh), BOTp(Hh) As Double

                ' MyJ is 0 unless a pile offset is used. So this loop runs once, or twice, with
                ' the second pass drawing the offset section and x0 shifting every world X
                ' position in that pass.
                For MyL = 0 To MyJ

                    If MyL = 1 And DrawVSection Then
                        ' Earlier steps can change X1, SecW, the brush colour and the pen width,
                        ' so all are reset before the offset section is drawn.
                        X1 = MyJYtop
                        x0 = MyWW(p1).PileOffset
                        SecW = Math.Max(5, CInt(MyWW(p1).W * Sx))
                        MyBrush.Color = Color.LightGray
                        If ShowTransparentB Then MyBrush.Color = Color.FromArgb(CInt(TransLevAct), MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
                        MyPen.Width = 1
                        If Not pl Then
                            If IsActive(MyN) Then g.FillRectangle(MyBrush, MyJYtop, y1, SecW, SecL)
                            g.DrawRectangle(MyPen, MyJYtop, y1, SecW, SecL)
                        Else
                            If IsActive(MyN) = False Then g.DrawRectangle(MyPen, MyJYtop, y1, SecW, SecL)
                        End If

                    End If

                    ' Inactive elements get no reinforcement, beam or sheet overlay.
                    If IsActive(MyN) = False Then Continue For

                    If Reinf Then

                        If ConCrude = False Then

                            ' Each group covers Lslabsection(i), starting where the previous group
                            ' ends and clamped at the wall foot; the last group is stretched down
                            ' to the foot. Example: Top 0, L 10 and lengths 4, 4, 4 give sections
                            ' 0 to -4, -4 to -8 and -8 to -10.
                            If MyWW(p1).UseMultipleSlabs And MyWW(p1).Diaphragm.GetUpperBound(0) > 0 Then

                                TOPp(0) = Me.Top
                                BOTp(0) = TOPp(0) - MyWW(p1).Lslabsection(0)
                                BOTp(0) = Math.Max(BOTp(0), Me.Top - Me.L)

                                For i = 1 To Hh
                                    TOPp(i) = BOTp(i - 1)
                                    BOTp(i) = TOPp(i) - MyWW(p1).Lslabsection(i)
                                    BOTp(i) = Math.Max(BOTp(i), Me.Top - Me.L)
                                    If i = Hh Then BOTp(i) = Me.Top - Me.L
                                Next


                                'Tips and Bottoms rebars
                                For i = 0 To Hh

                                    ' A section that the clamp has shrunk to zero length draws
                                    ' nothing.
                                    If BOTp(i) <> TOPp(i) Then

                                        For j = 0 To MyWW(p1).Diaphragm(i).RStop.GetUpperBound(0)

                                            ' RStop bars run along the left face and RSbot bars
                                            ' along the right face (X + W). The run direction and
                                            ' the sign of the last two cover arguments are
                                            ' mirrored between the two faces.
                                            Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(i).RStop(j).R, Me.X + x0, Me.X + x0, BOTp(i), TOPp(i), MyWW(p1).Diaphragm(i).RStop(j).C, -MyWW(p1).Diaphragm(i).RStop(0).C, MyWW(p1).Diaphragm(i).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)
                                        Next

                                        For j = 0 To MyWW(p1).Diaphragm(i).RSbot.GetUpperBound(0)

                                            Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(i).RSbot(j).R, Me.X + x0 + MyWW(p1).W, Me.X + x0 + MyWW(p1).W, TOPp(i), BOTp(i), MyWW(p1).Diaphragm(i).RSbot(j).C, MyWW(p1).Diaphragm(i).RStop(0).C, -MyWW(p1).Diaphragm(i).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)
                                        Next

                                        'Transversale Rebars
                                        If MyWW(p1).Diaphragm(i).Rv.Ast > 0 And MyWW(p1).Diaphragm(i).Sv > 0 And MyWW(p1).Diaphragm(i).Sh > 0 Then

                                            ' Links span from one bar layer to the other: each
                                            ' face is moved inward by cover minus bar diameter,
                                            ' converted with UMM. X3 is computed from S2 before S2
                                            ' is reused as the loop variable.
                                            S1 = Me.X + x0 + (MyWW(p1).Diaphragm(i).RStop(0).C - MyWW(p1).Diaphragm(i).RStop(0).R.D) / UMM
                                            S2 = Me.X + x0 + MyWW(p1).W - (MyWW(p1).Diaphragm(i).RSbot(0).C - MyWW(p1).Diaphragm(i).RSbot(0).R.D) / UMM

                                            X1 = CInt(Xo + (S1 - MyG.Xmin) * Sx)
                                            X3 = CInt(Xo + (S2 - MyG.Xmin) * Sx)

                                            ' Link thickness in pixels. Links thinner than half a
                                            ' pixel are skipped; the rest get a pen at least 1
                                            ' pixel wide.
                                            SecD = MyWW(p1).Diaphragm(i).Rv.D * Sy / UMM

                                            If SecD >= 0.5 Then

                                                MyPen.Width = Math.Max(SecD, 1)
                                                ' One horizontal link is drawn per spacing Sv/UMM,
                                                ' from the section top down to its bottom. Example:
                                                ' section 0 to -4 with Sv/UMM = 1 gives links at 0,
                                                ' -1, -2, -3 and -4.
                                                For S2 = TOPp(i) To BOTp(i) Step -MyWW(p1).Diaphragm(i).Sv / UMM
                                                    y2 = CInt(Yo + (MyG.Ymax - S2) * Sy)
                                                    g.DrawLine(MyPen, X1, y2, X3, y2)
                                                Next

                                            End If

                                        End If

                                    End If

                                    ' After each group the pen turns a lighter gray, (i + 1) * 25
                                    ' capped at 255, with alpha kept. The links of group 1 use 25,
                                    ' group 2 use 50, and so on.
                                    Gr = (i + 1) * 25
                                    Gr = Math.Min(Gr, 255)
                                    With MyPen
                                        .Color = Color.FromArgb(MyPen.Color.A, Gr, Gr, Gr)
                                    End With

                                Next 'Next rebar group

                            Else 'Only one rebar group

                                'Tips and Bottoms rebars
                                For j = 0 To MyWW(p1).Diaphragm(0).RStop.GetUpperBound(0)

                                    ' With a single group, the bars span the whole element from
                                    ' Top - L to Top.
                                    Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(0).RStop(j).R, Me.X + x0, Me.X + x0, Me.Top - Me.L, Me.Top, MyWW(p1).Diaphragm(0).RStop(j).C, -MyWW(p1).Diaphragm(0).RStop(j).C, MyWW(p1).Diaphragm(0).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)
                                Next

                                For j = 0 To MyWW(p1).Diaphragm(0).RSbot.GetUpperBound(0)

                                    Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(0).RSbot(j).R, Me.X + x0 + MyWW(p1).W, Me.X + x0 + MyWW(p1).W, Me.Top, Me.Top - Me.L, MyWW(p1).Diaphragm(0).RSbot(j).C, MyWW(p1).Diaphragm(0).RStop(0).C, -MyWW(p1).Diaphragm(0).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)
                                Next

                                'transversales Bewehrungen
                                If MyWW(p1).Diaphragm(0).Rv.Ast > 0 And MyWW(p1).Diaphragm(0).Sv > 0 And MyWW(p1).Diaphragm(0).Sh > 0 Then

                                    S1 = Me.X + x0 + (MyWW(p1).Diaphragm(0).RStop(0).C - MyWW(p1).Diaphragm(0).RStop(0).R.D) / UMM
                                    S2 = Me.X + x0 + MyWW(p1).W - (MyWW(p1).Diaphragm(0).RSbot(0).C - MyWW(p1).Diaphragm(0).RSbot(0).R.D) / UMM

                                    X1 = CInt(Xo + (S1 - MyG.Xmin) * Sx)
                                    X3 = CInt(Xo + (S2 - MyG.Xmin) * Sx)

                                    SecD = MyWW(p1).Diaphragm(0).Rv.D * Sy / UMM

                                    If SecD >= 0.5 Then

                                        MyPen.Width = Math.Max(SecD, 1)

                                        ' Here links start half a spacing below the top. Example:
                                        ' Top 0, L 3 and Sv/UMM 1 give links at -0.5, -1.5 and
                                        ' -2.5.
                                        For S2 = Me.Top - 0.5 * MyWW(p1).Diaphragm(0).Sv / UMM To Me.Top - Me.L Step -MyWW(p1).Diaphragm(0).Sv / UMM
                                            y2 = CInt(Yo + (MyG.Ymax - S2) * Sy)
                                            g.DrawLine(MyPen, X1, y2, X3, y2)
                                        Next

                                    End If

                                End If

                            End If

                        Else ' Reinforcement Concrete

                            ' Sections are built as in the rectangular branch, but the last one is
                            ' only clamped at the wall foot, not stretched down to it.
                            If MyWW(p1).UseMultipleSlabs And MyWW(p1).Diaphragm.GetUpperBound(0) > 0 Then

                                Hh = MyWW(p1).Diaphragm.GetUpperBound(0)

                                TOPp(0) = Me.Top
                                BOTp(0) = TOPp(0) - MyWW(p1).Lslabsection(0)
                                BOTp(0) = Math.Max(BOTp(0), Me.Top - Me.L)

                                For i = 1 To Hh

                                    TOPp(i) = BOTp(i - 1)
                                    BOTp(i) = TOPp(i) - MyWW(p1).Lslabsection(i)
                                    BOTp(i) = Math.Max(BOTp(i), Me.Top - Me.L)

                                Next

                                'Tips and Bottoms rebars
                                For i = 0 To Hh

                                    If BOTp(i) <> TOPp(i) Then

                                        ' The two outermost bars are drawn on the left and right
                                        ' faces, both using the RStop(0) bar.
                                        Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(i).RStop(0).R, Me.X + x0, Me.X + x0, BOTp(i), TOPp(i), MyWW(p1).Diaphragm(i).RStop(0).C, -MyWW(p1).Diaphragm(i).RStop(0).C, MyWW(p1).Diaphragm(i).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)

                                        Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(i).RStop(0).R, Me.X + x0 + MyWW(p1).W, Me.X + x0 + MyWW(p1).W, TOPp(i), BOTp(i), MyWW(p1).Diaphragm(i).RStop(0).C, MyWW(p1).Diaphragm(i).RStop(0).C, -MyWW(p1).Diaphragm(i).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)

                                        'Circular rebars
                                        SecD = 2 * Math.PI / MyWW(p1).Diaphragm(i).RStop(0).N

                                        ' SecD is the angle between the N bars of the ring. Bars
                                        ' at angles SecD to π - SecD are projected onto the
                                        ' elevation at Xc - Rc·cos(angle), where Rc is the ring
                                        ' radius inside the cover. Example: N = 8 gives bars at Xc
                                        ' - 0.71·Rc, Xc and Xc + 0.71·Rc.
                                        Xc = Me.X + x0 + MyWW(p1).W / 2
                                        Rc = MyWW(p1).W / 2 - MyWW(p1).Diaphragm(i).RStop(0).C / UMM

                                        For S2 = SecD To Math.PI - SecD Step SecD

                                            S1 = Xc - Rc * Math.Cos(S2)
                                            Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(i).RStop(0).R, S1, S1, BOTp(i), TOPp(i), MyWW(p1).Diaphragm(i).RStop(0).C, -MyWW(p1).Diaphragm(i).RStop(0).C, MyWW(p1).Diaphragm(i).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)
                                        Next

                                        ' Non-spiral groups get straight links as in the
                                        ' rectangular branch; they need only a spacing and a link
                                        ' diameter.
                                        If MyWW(p1).Diaphragm(i).IsSpiral = False Then

                                            'Transversales Bewehrungen
                                            If MyWW(p1).Diaphragm(i).Sv > 0 And MyWW(p1).Diaphragm(i).Rv.D > 0 Then

                                                S1 = Me.X + x0 + (MyWW(p1).Diaphragm(i).RStop(0).C - MyWW(p1).Diaphragm(i).RStop(0).R.D) / UMM
                                                S2 = Me.X + x0 + MyWW(p1).W - (MyWW(p1).Diaphragm(i).RSbot(0).C - MyWW(p1).Diaphragm(i).RSbot(0).R.D) / UMM

                                                X1 = CInt(Xo + (S1 - MyG.Xmin) * Sx)
                                                X3 = CInt(Xo + (S2 - MyG.Xmin) * Sx)

                                                SecD = MyWW(p1).Diaphragm(i).Rv.D * Sy / UMM

                                                If SecD >= 0.5 Then

                                                    MyPen.Width = Math.Max(SecD, 1)
                                                    For S2 = TOPp(i) To BOTp(i) Step -MyWW(p1).Diaphragm(i).Sv / UMM
                                                        y2 = CInt(Yo + (MyG.Ymax - S2) * Sy)
                                                        g.DrawLine(MyPen, X1, y2, X3, y2)
                                                    Next

                                                End If

                                            End If

                                        Else 'Spiral railbars

                                            ' Continue For moves on to the next rebar group, so a
                                            ' spiral group with no pitch or a sub-half-pixel bar
                                            ' draws no spiral of its own.
                                            If MyWW(p1).Diaphragm(i).Sv <= 0 Then Continue For
                                            SecD = MyWW(p1).Diaphragm(i).Rv.D * Sy / UMM
                                            If SecD < 0.5 Then Continue For

                                            S1 = Me.X + x0 + (MyWW(p1).Diaphragm(i).RStop(0).C - MyWW(p1).Diaphragm(i).RStop(0).R.D) / UMM
                                            S2 = Me.X + x0 + MyWW(p1).W - (MyWW(p1).Diaphragm(i).RSbot(0).C - MyWW(p1).Diaphragm(i).RSbot(0).R.D) / UMM

                                            X1 = CInt(Xo + (S1 - MyG.Xmin) * Sx)
                                            X3 = CInt(Xo + (S2 - MyG.Xmin) * Sx)

                                            ' Each pitch Sv/UMM is drawn as two strokes: left to
                                            ' right dropping half a pitch (D1), then right to left
                                            ' dropping the other half. Together they form a zigzag
                                            ' down the section.
                                            Dim D1 As Double = 0.5 * MyWW(p1).Diaphragm(i).Sv / UMM
                                            For S2 = TOPp(i) To BOTp(i) Step -MyWW(p1).Diaphragm(i).Sv / UMM

                                                y2 = CInt(Yo + (MyG.Ymax - S2) * Sy)
                                                y3 = CInt(Yo + (MyG.Ymax - S2 + D1) * Sy)
                                                y4 = CInt(Yo + (MyG.Ymax - S2 + 2 * D1) * Sy)
                                                g.DrawLine(MyPen, X1, y2, X3, y3)
                                                g.DrawLine(MyPen, X3, y3, X1, y4)

                                            Next

                                        End If

                                    End If

                                    With MyPen
                                        .Color = Color.FromArgb(MyPen.Color.A, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                                    End With

                                Next 'Next rebar group


                            Else 'Only one layer of rebars

                                'Tips and Bottoms rebars
                                Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(0).RStop(0).R, Me.X + x0, Me.X + x0, Me.Top - Me.L, Me.Top, MyWW(p1).Diaphragm(0).RStop(0).C, -MyWW(p1).Diaphragm(0).RStop(0).C, MyWW(p1).Diaphragm(0).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)

                                Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(0).RStop(0).R, Me.X + x0 + MyWW(p1).W, Me.X + x0 + MyWW(p1).W, Me.Top, Me.Top - Me.L, MyWW(p1).Diaphragm(0).RStop(0).C, MyWW(p1).Diaphragm(0).RStop(0).C, -MyWW(p1).Diaphragm(0).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)

                                'Circular rebars
                                SecD = 2 * Math.PI / MyWW(p1).Diaphragm(0).RStop(0).N

                                ' This is the same ring projection as in the multi-group case, but
                                ' over the full element length.
                                Xc = Me.X + x0 + MyWW(p1).W / 2
                                Rc = MyWW(p1).W / 2 - MyWW(p1).Diaphragm(0).RStop(0).C / UMM

                                For S2 = SecD To Math.PI - SecD Step SecD
                                    S1 = Xc - Rc * Math.Cos(S2)
                                    Draw_Reinforcement(g, MyG, MyWW(p1).Diaphragm(0).RStop(0).R, S1, S1, Me.Top - Me.L, Me.Top, MyWW(p1).Diaphragm(0).RStop(0).C, -MyWW(p1).Diaphragm(0).RStop(0).C, MyWW(p1).Diaphragm(0).RStop(0).C, Xo, Yo, DS.ProjectInfo.UnitSystem, DS.ProjectInfo)
                                Next

                                If MyWW(p1).Diaphragm(0).IsSpiral = False Then

                                    'Transversales Bewehrungen
                                    If MyWW(p1).Diaphragm(0).Sv > 0 And MyWW(p1).Diaphragm(0).Rv.D > 0 Then

                                        S1 = Me.X + x0 + (MyWW(p1).Diaphragm(0).RStop(0).C - MyWW(p1).Diaphragm(0).RStop(0).R.D) / UMM
                                        S2 = Me.X + x0 + MyWW(p1).W - (MyWW(p1).Diaphragm(0).RSbot(0).C - MyWW(p1).Diaphragm(0).RSbot(0).R.D) / UMM

                                        X1 = CInt(Xo + (S1 - MyG.Xmin) * Sx)
                                        X3 = CInt(Xo + (S2 - MyG.Xmin) * Sx)

                                        SecD = MyWW(p1).Diaphragm(0).Rv.D * Sy / UMM

                                        If SecD >= 0.5 Then

                                            MyPen.Width = Math.Max(SecD, 1)
                                            For S2 = Me.Top - 0.5 * MyWW(p1).Diaphragm(0).Sv / UMM To Me.Top - Me.L Step -MyWW(p1).Diaphragm(0).Sv / UMM
                                                y2 = CInt(Yo + (MyG.Ymax - S2) * Sy)
                                                g.DrawLine(MyPen, X1, y2, X3, y2)
                                            Next

                                        End If

                                    End If

                                Else
                                    'Rebars en spirale

                                    If MyWW(p1).Diaphragm(0).Sv > 0 Then
                                        ' As with the single-group links, spiral turns here start
                                        ' half a pitch below the top.
                                        SecD = MyWW(p1).Diaphragm(0).Rv.D * Sy / UMM
                                        If SecD >= 0.5 Then

                                            S1 = Me.X + x0 + (MyWW(p1).Diaphragm(0).RStop(0).C - MyWW(p1).Diaphragm(0).RStop(0).R.D) / UMM
                                            S2 = Me.X + x0 + MyWW(p1).W - (MyWW(p1).Diaphragm(0).RSbot(0).C - MyWW(p1).Diaphragm(0).RSbot(0).R.D) / UMM

                                            X1 = CInt(Xo + (S1 - MyG.Xmin) * Sx)
                                            X3 = CInt(Xo + (S2 - MyG.Xmin) * Sx)

                                            Dim D1 As Double = 0.5 * MyWW(p1).Diaphragm(0).Sv / UMM
                                            For S2 = Me.Top - 0.5 * MyWW(p1).Diaphragm(0).Sv / UMM To Me.Top - Me.L Step -MyWW(p1).Diaphragm(0).Sv / UMM
                                                y2 = CInt(Yo + (MyG.Ymax - S2) * Sy)
                                                y3 = CInt(Yo + (MyG.Ymax - S2 + D1) * Sy)
                                                y4 = CInt(Yo + (MyG.Ymax - S2 + 2 * D1) * Sy)
                                                g.DrawLine(MyPen, X1, y2, X3, y3)
                                                g.DrawLine(MyPen, X3, y3, X1, y4)

                                            Next

                                        End If
                                    End If

                                End If

                            End If

                        End If

                    End If ' Reinforcement

                    ' The beam section is centred on the wall. A Crimson strip Beam.D wide is
                    ' drawn first, then a Chocolate strip D - 2·tf wide from the inner flange
                    ' edge, leaving Crimson strips tf wide on each side. Example: D 300, tf 20 and
                    ' Sx/UMM 0.1 give 30 pixels of Crimson with 26 pixels of Chocolate in the
                    ' middle.
                    If ConTensor Then

                        'Tension concrete beams
                        Xc = Me.X + x0 + MyWW(p1).W / 2
                        S1 = Xc - MyWW(p1).Beam.D * 0.5 / UMM
                        S2 = Xc - (MyWW(p1).Beam.D * 0.5 - MyWW(p1).Beam.tf) / UMM
                        ' SecW is an Integer, so the pixel width is rounded, and strips of 2
                        ' pixels or less are skipped. This step overwrites X1 and SecW, which is
                        ' why the offset pass resets them.
                        SecW = MyWW(p1).Beam.D * Sx / UMM

                        X1 = CInt(Xo + (S1 - MyG.Xmin) * Sx)
                        MyBrush.Color = Color.Crimson
                        If ShowTransparentB Then MyBrush.Color = Color.FromArgb(CInt(TransLevAct), MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)

                        If SecW > 2 Then g.FillRectangle(MyBrush, X1, y1, SecW, SecL)

                        X2 = CInt(Xo + (S2 - MyG.Xmin) * Sx)
                        SecW = (MyWW(p1).Beam.D - 2 * MyWW(p1).Beam.tf) * Sx / UMM

                        If X2 > X1 And SecW > 2 Then
                            MyBrush.Color = Color.Chocolate
                            If ShowTransparentB Then MyBrush.Color = Color.FromArgb(CInt(TransLevAct), MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
                            g.FillRectangle(MyBrush, X2, y1, SecW, SecL)
                        End If

                    End If


                    'Corrugated Sheet
                    If pl Then

                        ' Profiles repeat every b·ConvDX from Top down to Bottom. Each is drawn at
                        ' X1, the wall's left pixel, with the rebar scale Sx/UMM and Sy/UMM.
                        ' PaintCS is set only when DS.ShapeType is 2.
                        Dim dX As Double = MyWW(p1).CorrugatedSheet.b * DS.ProjectInfo.ConvDX
                        Dim PaintCS As Boolean
                        Dim yS As Integer

                        If DS.ShapeType = 2 Then PaintCS = True
                        'Paint CorrugatedSheet

                        For MyY = Me.Top To Me.Bottom Step -dX

                            yS = CInt(Yo + (MyG.Ymax - MyY) * Sy)
                            Call DrawDeepEX2D.DrawCorrugatedSheetingSection(g, X1, yS, MyWW(p1).CorrugatedSheet, Sx / UMM, Sy / UMM, PaintCS, MyPen, MyBrush, 5, SecW)

                        Next

                    End If

                Next 'Next Pile


            End If



            '2. Paint Slave Walls if active
            '***************************************************************
            If DS.OptionNoTension = True Then
                ' This runs whether or not ReverseY is set. Color.LightGreen is opaque, so no
                ' transparency applies here, and the pen keeps whatever width was last set above.
                If Me.IsSlave = True And Me.IsActive(MyN) Then

                    MyPen.Color = Color.LightGreen
                    MyPen.DashStyle = Drawing2D.DashStyle.Dash

                    y1 = CInt(Yo + (MyG.Ymax - Me.Top) * Sy)
                    y2 = CInt(Yo + (MyG.Ymax - (Me.Top - Me.L)) * Sy)

                    X1 = CInt(Xo + (Me.X - MyG.Xmin) * Sx)

                    SecW = CInt(MyWW(p1).W * Sx)
                    SecL = CInt(Me.L * Sy)
                    SecW = Math.Max(5, SecW)

                    X2 = X1 + SecW
                    ' PositionOption -1 draws the right face, 1 the left face, and 0, 2 or 3 both
                    ' faces; any other value draws no line.
                    Select Case Me.PositionOption
                        Case -1

                            g.DrawLine(MyPen, X2, y1, X2, y2)

                        Case 1

                            g.DrawLine(MyPen, X1, y1, X1, y2)

                        Case 0, 2, 3

                            g.DrawLine(MyPen, X1, y1, X1, y2)
                            g.DrawLine(MyPen, X2, y1, X2, y2)

                    End Select

                End If

            End If

            ' Every path except the inclined-wall branch ends here; that branch disposes the pen
            ' and brushes itself before leaving.
            MyPen.Dispose()
            MyBrush.Dispose()
            MyBrushLight.Dispose()

        End Sub

    End Class

End Module
