' Draws a non-helical pile in elevation onto a GDI+ surface: each shaft segment becomes a filled
' quadrilateral, and any fins and a belled base are laid over it. World coordinates are mapped to
' pixels through the scale, origin and axis-reversal flags of the graph settings, the same way for
' every part. While the segments are drawn, a width-along-length profile (NodesStock) is built up,
' and the fin routines later take that profile as input. So the segment loop must run before the
' fin pass.
Imports System.Drawing.Drawing2D

Partial Module MOD_Helical
    Partial Public Class Helical_Pile

#Region "DRAWING"

        ''' <summary>
        ''' Many arguments are ByRef, but this routine only reads them. Nothing is drawn unless the
        ''' pile is active at MyStage.
        ''' </summary>
        Public Sub drawNH(ByRef g As Graphics, ByRef NonHelicalSections As List(Of Object), ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, Optional ByVal LoadFromWizard As Boolean = False, Optional ByRef HasPlate As Boolean = False, Optional ByRef EmbedDX As Double = 0, Optional ByRef Bplate As Double = 0, Optional ByRef Tplate As Double = 0)
            Dim Xc As Integer, Yc As Integer
            Dim Xp As Integer, Yp As Integer
            Dim Scax As Double, ScaY As Double
            Dim myXdir As Integer, myYdir As Integer
            Dim myXmin As Double, myYmin As Double
            Dim p1 As PointF, p2 As PointF, p3 As PointF, p4 As PointF
            Dim myPen As New Pen(Color.DimGray)
            Dim MyB As New SolidBrush(Color.Black)

            ' When an axis is reversed, the direction sign becomes -1 and the origin moves to that
            ' axis's max. Screen value = offset + (world - origin) * dir * scale.
            Scax = MyG.ScaleX
            ScaY = MyG.ScaleY
            If MyG.ReverseX = False Then
                myXdir = 1
                myXmin = MyG.Xmin
            Else
                myXdir = -1
                myXmin = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                myYdir = 1
                myYmin = MyG.Ymin
            Else
                myYdir = -1
                myYmin = MyG.Ymax
            End If
            Dim Sect As LinearGradientBrush
            ' For an inactive stage the whole method does nothing, so no segments, fins or bell
            ' are drawn.
            If Me.IsActive(MyStage) = True Then

                'create graphic path for the helical section
                Dim myGraph As New Drawing2D.GraphicsPath
                ' Width profile along the pile. X is the distance from the head and Y is the real
                ' (converted) width. The fin generators read it to follow the shaft outline.
                Dim NodesStock As New List(Of MOD_RC_Slab.Node3D)

                Dim NL As Integer = Me.Li.Count


                'DISEGNO ASTA
                For i As Integer = 1 To NL
                    ' Only for the first segment with a head plate, the start distance is cut by
                    ' the embedment (EmbedDX * ConvDX), which pulls the drawn start back toward
                    ' the head.
                    Dim DFIN As Double = 0.0
                    If i = 1 Then
                        If HasPlate = True Then
                            DFIN = EmbedDX * MyI.ConvDX
                        End If
                    End If
                    ' Points are laid out along the pile from the head (X, Z): horizontally by
                    ' cos(Angle)·cos(AnglePlan) and vertically by sin(Angle). The Integer targets
                    ' round the pixel values. Example: with Angle = 90 and AnglePlan = 0 the
                    ' cosine is about 0, so Xc ≈ Xo + (X - xmin)·dir·ScaX, and Yc = Yo + (Z - Li -
                    ' ymin)·dir·ScaY.
                    Xc = Xo + ((Me.X - (Me.Li(i - 1).Li - DFIN) * System.Math.Cos(Angle * Math.PI / 180) * System.Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI) - myXmin) * myXdir * Scax)
                    Yc = Yo + ((Me.Z - (Me.Li(i - 1).Li - DFIN) * System.Math.Sin(Angle * Math.PI / 180) - myYmin) * myYdir * ScaY)
                    Xp = Xo + ((Me.X - Me.Li(i - 1).Lf * System.Math.Cos(Angle * Math.PI / 180) * System.Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI) - myXmin) * myXdir * Scax)
                    Yp = Yo + ((Me.Z - Me.Li(i - 1).Lf * Math.Sin(Angle * Math.PI / 180) - myYmin) * myYdir * ScaY)
                    Dim myD As Single, ByteWidth As Single
                    Dim myWo As Double, myWf As Double
                    ' A tapered segment takes its start width from getDside / getDsideWiz called
                    ' with the previous section. Its end width comes from the plain call, so the
                    ' two ends can differ.
                    If Me.Li(i - 1).IsTampered = True Then
                        If LoadFromWizard = True Then
                            Dim OBJ As Object = NonHelicalSections(Me.Li(i - 1).NonHelicalIndex)
                            myWo = OBJ.getDsideWiz(NonHelicalSections, 0, Me.Li(i - 1).PreviousSection, True) * MyI.ConvDX
                            OBJ = NonHelicalSections(Me.Li(i - 1).NonHelicalIndex)
                            myWf = OBJ.getDsideWiz(NonHelicalSections) * MyI.ConvDX

                            ' Pixel widths are kept to at least 2 so that very thin sections stay
                            ' visible. myWo and myWf keep the unscaled real widths for the
                            ' profile.
                            myD = System.Math.Max(OBJ.getDsideWiz(NonHelicalSections, 0, Me.Li(i - 1).PreviousSection, True) * MyI.ConvDX * MyG.ScaleX, 2)
                            ByteWidth = System.Math.Max(OBJ.getDsideWiz(NonHelicalSections) * MyI.ConvDX * MyG.ScaleX, 2)
                        Else
                            Dim OBJ As Object = NonHelicalSections(Me.Li(i - 1).NonHelicalIndex)
                            myWo = OBJ.getDside(0, Me.Li(i - 1).PreviousSection, True) * MyI.ConvDX
                            myWf = NonHelicalSections(Me.Li(i - 1).NonHelicalIndex).getDside * MyI.ConvDX
                            myD = System.Math.Max(OBJ.getDside(0, Me.Li(i - 1).PreviousSection, True) * MyI.ConvDX * MyG.ScaleX, 2)
                            ByteWidth = System.Math.Max(NonHelicalSections(Me.Li(i - 1).NonHelicalIndex).getDside * MyI.ConvDX * MyG.ScaleX, 2)
                        End If

                    Else
                        ' A non-tapered segment has one width at both ends.
                        myD = Math.Max(NonHelicalSections(Me.Li(i - 1).NonHelicalIndex).getDside * MyI.ConvDX * MyG.ScaleX, 2)
                        ByteWidth = myD
                        myWo = NonHelicalSections(Me.Li(i - 1).NonHelicalIndex).getDside * MyI.ConvDX
                        myWf = myWo
                    End If

                    Dim NodeStock1, nodeStock2 As MOD_RC_Slab.Node3D

                    ' The first segment writes both ends of the profile: width Wo at distance 0
                    ' and Wf at its end Lf.
                    If i = 1 Then

                        NodeStock1 = New MOD_RC_Slab.Node3D
                        NodeStock1.X = 0
                        NodeStock1.Y = myWo
                        NodesStock.Add(NodeStock1)

                        nodeStock2 = New MOD_RC_Slab.Node3D
                        nodeStock2.X = Me.Li(i - 1).Lf
                        nodeStock2.Y = myWf
                        NodesStock.Add(nodeStock2)
                    Else
                        ' A later straight segment also gets a node 0.0001 past the previous end,
                        ' carrying its own width. This makes a near-vertical step in the profile.
                        ' A tapered segment skips this node, so its width ramps linearly from the
                        ' previous end.
                        If i > 1 AndAlso Me.Li(i - 1).IsTampered = False Then
                            nodeStock2 = New MOD_RC_Slab.Node3D
                            nodeStock2.X = Me.Li(i - 2).Lf + 0.0001
                            nodeStock2.Y = myWf
                            NodesStock.Add(nodeStock2)

                        End If

                        nodeStock2 = New MOD_RC_Slab.Node3D
                        nodeStock2.X = Me.Li(i - 1).Lf
                        nodeStock2.Y = myWf
                        NodesStock.Add(nodeStock2)
                    End If

                    'node stock will be applied when generating grsphicspath


                    p1.X = Xc - (myD * Math.Sin(Angle * Math.PI / 180) / 2)
                    ' The width is split half to each side, across the pile axis. The offsets use
                    ' sin(Angle) in X and cos(Angle)·cos(AnglePlan) in Y. p1/p2 are the start edge
                    ' (width myD) and p3/p4 are the end edge (width ByteWidth).
                    p1.Y = Yc - (myD * Math.Cos(Angle * Math.PI / 180) / 2 * System.Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI))
                    p2.X = Xc + (myD * Math.Sin(Angle * Math.PI / 180) / 2)
                    p2.Y = Yc + (myD * Math.Cos(Angle * Math.PI / 180) / 2 * System.Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI))
                    p3.X = Xp - (ByteWidth * Math.Sin(Angle * Math.PI / 180) / 2)
                    p3.Y = Yp - (ByteWidth * Math.Cos(Angle * Math.PI / 180) / 2 * System.Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI))
                    p4.X = Xp + (ByteWidth * Math.Sin(Angle * Math.PI / 180) / 2)
                    p4.Y = Yp + (ByteWidth * Math.Cos(Angle * Math.PI / 180) / 2 * System.Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI))

                    ' The path is reused for each segment, so it is reset first. The outline
                    ' p1→p2→p4→p3 closes into the trapezoid of the segment.
                    myGraph.Reset()
                    myGraph.AddLine(p1, p2)

                    myGraph.AddLine(p2, p4)
                    myGraph.AddLine(p4, p3)
                    myGraph.CloseFigure()

                    Dim p1Begin As New PointF
                    ' The gradient runs across the pile, from the smaller to the larger corner X.
                    ' With AnglePlan = 0, both endpoints take p4.Y, so the gradient is purely
                    ' horizontal.
                    p1Begin.X = Math.Min(p1.X, p3.X)
                    If Me.AnglePlan <> 0 Then
                        p1Begin.Y = Math.Min(p1.Y, p3.Y)

                    Else
                        p1Begin.Y = p4.Y
                    End If
                    Dim p2Begin As New PointF
                    p2Begin.X = Math.Max(p2.X, p4.X)
                    If Me.AnglePlan <> 0 Then
                        p2Begin.Y = Math.Max(p2.Y, p4.Y)
                    Else
                        p2Begin.Y = p4.Y
                    End If

                    Dim p1Final As Single = Math.Max(p3.X, p4.X)

                    ' The external material code picks the shading. Code 0 uses dim to dark gray,
                    ' code 1 uses dark gray to white, and code 2 uses browns.
                    If NonHelicalSections(Me.Li(i - 1).NonHelicalIndex).getExternalMaterial = 0 Then
                        Sect = New LinearGradientBrush(p1Begin, p2Begin, Color.DimGray, Color.DarkGray)

                    ElseIf NonHelicalSections(Me.Li(i - 1).NonHelicalIndex).getExternalMaterial = 1 Then
                        Sect = New LinearGradientBrush(p1Begin, p2Begin, Color.DarkGray, Color.White)
                    ElseIf NonHelicalSections(Me.Li(i - 1).NonHelicalIndex).getExternalMaterial = 2 Then
                        ' For code 2 the brown gradient spans whichever edge (start or end) has
                        ' the smaller left X.
                        If p1.X < p3.X Then
                            Sect = New LinearGradientBrush(p1, p2, Color.SaddleBrown, Color.SandyBrown)
                        Else
                            Sect = New LinearGradientBrush(p3, p4, Color.SaddleBrown, Color.SandyBrown)

                        End If

                    End If
                    ' The fill is drawn first and then a dark gray outline over it.
                    g.FillPath(Sect, myGraph)


                    g.DrawPath(System.Drawing.Pens.DarkGray, myGraph)

                Next
                'draw FINS
                If Me.MyFins.Count > 0 Then

                    ' Fin positions are measured against the full pile length, which is why it is
                    ' fetched once for all arrangements.
                    Dim L As Double = Me.GetLength
                    For Each F As MOD_PileFins.PileFinArrangement In Me.MyFins
                        ' Each arrangement is matched by tag to the project-wide fin
                        ' configurations. An unmatched tag (index below 0) is skipped.
                        Dim k As Integer = MOD_PileFins.PileFinConfiguration.ReturnIndexFromTag(MOD_3D_Project.Project3D.PileFinConfigs, F.CONFIG_TAG)
                        If k >= 0 Then
                            'calculate position vector
                            Dim LST As Double = F.GetLstart(L, 0)
                            ' A negative start distance means the arrangement is not drawn.
                            If LST >= 0 Then
                                Dim CF As MOD_PileFins.PileFinConfiguration = MOD_3D_Project.Project3D.PileFinConfigs(k)
                                Dim PEN As New Pen(myPen.Color)
                                PEN.Width = 1
                                ' Plates are spread evenly around the shaft, with AngCurr stepping
                                ' by 2π/NPLATES. Example: NPLATES = 4 and THETA = 0 give steps of
                                ' π/2, a start of 2.5π, and plates at 3π, 3.5π, 4π and 4.5π.
                                Dim AngPlate As Double = 2 * Math.PI / CF.NPLATES
                                Dim AngCurr As Double = 2 * Math.PI + AngPlate + RAD(F.THETA_DEG)
                                Dim B As New SolidBrush(Color.DarkSlateGray)
                                If ShowTransparentB = True Then
                                    B.Color = Color.FromArgb(TranLevel, Color.DarkSlateGray)
                                End If
                                For h As Integer = 1 To CF.NPLATES
                                    AngCurr += AngPlate
                                    ' Once a plate angle, rounded to 3 decimals, falls below π, no
                                    ' more plates of this arrangement are drawn.
                                    If Math.Round(AngCurr, 3) < Math.PI Then Exit For
                                    Dim AngL As Double = RAD(Angle)
                                    ' For an inclined pile that is also turned in plan, the
                                    ' inclination is replaced by its apparent angle in the drawing
                                    ' plane: atan(sin / (cos·cos(plan))).
                                    If Math.Round(System.Math.Cos(AngL), 4) <> 1 Then
                                        If Me.AnglePlan <> 0 Then
                                            Dim AngLn As Double = System.Math.Cos(AngL) * System.Math.Cos(RAD(Me.AnglePlan))
                                            AngL = System.Math.Atan(System.Math.Sin(AngL) / AngLn)
                                        End If
                                    End If
                                    ' The fin outline is built from the shaft profile, so it
                                    ' follows the shaft widths. At least two nodes are needed
                                    ' before a path is made from them.
                                    Dim LIS As List(Of MOD_RC_Slab.Node3D) = CF.GenerateDrawNodesPileNH(NodesStock, Me.X, Me.Z, AngL, AngCurr, LST, MyI, RAD(Me.AnglePlan))
                                    If LIS.Count > 1 Then
                                        Dim GP As Drawing2D.GraphicsPath = Pile.GenerateGraphicsPathFromNode3D(LIS, Xo, Yo, MyG)
                                        g.FillPath(B, GP)
                                        g.DrawPath(PEN, GP)

                                        'draw shaft
                                        If CF.SECTION_TYPE = 1 Then
                                            ' For section type 1 a flange outline is also built,
                                            ' turned a quarter turn from the plate. It is only
                                            ' drawn when it has more than three nodes.
                                            Dim LIS1 As List(Of MOD_RC_Slab.Node3D) = CF.GenerateDrawNodesPileTFlangeExact(NodesStock, Me.X, Me.Z, AngL, AngCurr + Math.PI / 2, LST, MyI, CF, RAD(Me.AnglePlan))
                                            If LIS1 IsNot Nothing Then
                                                If LIS1.Count > 3 Then
                                                    Dim GP1 As Drawing2D.GraphicsPath = Pile.GenerateGraphicsPathFromNode3D(LIS1, Xo, Yo, MyG)

                                                    ' Cross-hatch fill for the flange. In transparent
                                                    ' mode the background alpha is half of TranLevel,
                                                    ' using integer division.
                                                    Dim Bh As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.DarkSlateGray, Color.FromArgb(50, Color.DarkSlateGray))
                                                    If ShowTransparentB = True Then
                                                        Bh = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DiagonalCross, Color.FromArgb(TranLevel, Color.DarkSlateGray), Color.FromArgb(TranLevel \ 2, Color.DarkSlateGray))
                                                    End If
                                                    g.FillPath(Bh, GP1)
                                                    g.DrawPath(PEN, GP1)
                                                    ' Each hatch brush is created per plate, so it is
                                                    ' disposed right after use.
                                                    Bh.Dispose()

                                                End If
                                            End If

                                        End If
                                        'end of shaft draw

                                    End If
                                Next
                            End If
                        End If
                    Next
                End If
                'END DRAWING FINS


                'define belled caisson base (if any)
                If Me.UseBelledCaisson = True Then

                    ' The bell is drawn from the last segment. Its end Lf is taken as the tip.
                    NL = Me.Li.Count

                    ' There are three stations along the axis: the bell top (Lf - BelledHeight),
                    ' the start of full diameter (Lf - BelledTbase) and the tip (Lf). In these
                    ' positions the horizontal offset uses cos(Angle) alone.
                    Dim XKcorrug1 As Double = Xo + ((Me.X - (Me.Li(NL - 1).Lf - Me.BelledHeight) * System.Math.Cos(Angle * Math.PI / 180) - myXmin) * myXdir * Scax)
                    Dim YKcorrug1 As Double = Yo + ((Me.Z - (Me.Li(NL - 1).Lf - Me.BelledHeight) * Math.Sin(Angle * Math.PI / 180) - myYmin) * myYdir * ScaY)
                    Xc = Xo + ((Me.X - (Me.Li(NL - 1).Lf - Me.BelledTbase) * System.Math.Cos(Angle * Math.PI / 180) - myXmin) * myXdir * Scax)
                    Yc = Yo + ((Me.Z - (Me.Li(NL - 1).Lf - Me.BelledTbase) * Math.Sin(Angle * Math.PI / 180) - myYmin) * myYdir * ScaY)

                    Xp = Xo + ((Me.X - Me.Li(NL - 1).Lf * System.Math.Cos(Angle * Math.PI / 180) - myXmin) * myXdir * Scax)
                    Yp = Yo + ((Me.Z - Me.Li(NL - 1).Lf * Math.Sin(Angle * Math.PI / 180) - myYmin) * myYdir * ScaY)

                    ' The bell starts at the real width of the last section, in pixels, with at
                    ' least 2.
                    Dim ByteWidth As Single = Math.Max(NonHelicalSections(Me.Li(NL - 1).NonHelicalIndex).getDside * MyI.ConvDX * MyG.ScaleX, 2)

                    myGraph.Reset()


                    p1.X = XKcorrug1 - (ByteWidth * Math.Sin(Angle * Math.PI / 180) / 2)
                    p1.Y = YKcorrug1 - (ByteWidth * Math.Cos(Angle * Math.PI / 180) / 2)
                    p2.X = XKcorrug1 + (ByteWidth * Math.Sin(Angle * Math.PI / 180) / 2)
                    p2.Y = YKcorrug1 + (ByteWidth * Math.Cos(Angle * Math.PI / 180) / 2)


                    ' The bell diameter is multiplied by ScaleX only. Unlike the section widths,
                    ' it gets no ConvDX factor.
                    p3.X = Xc - (Me.BelledDiam * MyG.ScaleX * Math.Sin(Angle * Math.PI / 180) / 2)
                    p3.Y = Yc - (Me.BelledDiam * MyG.ScaleX * Math.Cos(Angle * Math.PI / 180) / 2)
                    p4.X = Xc + (Me.BelledDiam * MyG.ScaleX * Math.Sin(Angle * Math.PI / 180) / 2)
                    p4.Y = Yc + (Me.BelledDiam * MyG.ScaleX * Math.Cos(Angle * Math.PI / 180) / 2)
                    Dim p5 As New PointF
                    p5.X = Xp - (Me.BelledDiam * MyG.ScaleX * Math.Sin(Angle * Math.PI / 180) / 2)
                    p5.Y = Yp - (Me.BelledDiam * MyG.ScaleX * Math.Cos(Angle * Math.PI / 180) / 2)
                    Dim p6 As New PointF
                    p6.X = Xp + (Me.BelledDiam * MyG.ScaleX * Math.Sin(Angle * Math.PI / 180) / 2)
                    p6.Y = Yp + (Me.BelledDiam * MyG.ScaleX * Math.Cos(Angle * Math.PI / 180) / 2)

                    ' Outline order: across the shaft width at the top, out along the flare to
                    ' full diameter, straight down to the tip, across the tip, then back up the
                    ' other side. It closes into a six-sided shape.
                    myGraph.AddLine(p2, p1)
                    myGraph.AddLine(p1, p3)
                    myGraph.AddLine(p3, p5)
                    myGraph.AddLine(p5, p6)
                    myGraph.AddLine(p6, p4)
                    myGraph.CloseFigure()


                    ' The bell is shaded from dark gray to white across the tip edge, then
                    ' outlined like the shaft segments.
                    Sect = New LinearGradientBrush(p5, p6, Color.DarkGray, Color.White)
                    g.FillPath(Sect, myGraph)
                    g.DrawPath(System.Drawing.Pens.DarkGray, myGraph)

                End If


            End If


        End Sub

#End Region


    End Class

End Module
