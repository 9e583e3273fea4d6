' Draws a helical pile's plan symbol and its side-view friction overlays, and handles its
' per-stage arrays and grout area. The two arrow routines mark the shaft span between the Lfree
' point and a start point (the Lfree+Lfix point, or the deepest plate). They draw paired violet
' arrows at evenly spaced stations on both sides of the shaft. DrawDistribution fills two offset
' polygons from StressPoint station arrays. DrawPlanHelicalPile stacks the plate outline, grout
' disc, optional casing or concrete jacket, and core steel section. The Redim and activation
' routines size and set the stage-indexed IsActive, IsPrestressed and Prestress arrays that the
' drawing routines read through IsActive(MyStage).
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Application
Imports HelixPile.Geometry2D
Imports HelixPile.Pile3DGeometry

Partial Module MOD_Helical

    Partial Public Class Helical_Pile

        ''' <summary>
        ''' Draws friction arrows along the span from the Lfree point to the Lfree+Lfix point, but
        ''' only when the stage is active and shaft friction is requested. The span's screen length
        ''' sets the station count, Lpunta/30, rounded by Integer conversion: 300 px gives 10
        ''' stations and 45 px gives 1.5, which rounds to 2. Each station gets two half-leaders, one
        ''' on each side of the shaft.
        ''' </summary>
        Sub DrawSideArrow(ByRef g As Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, _
                          ByVal Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, _
                          ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, _
                          ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByVal OptIncludeShaftFriction As Boolean, ByRef OptShowTension As Boolean)

            ' Any runtime error inside this routine is skipped and the remaining statements still
            ' run, so a failed step can leave a partial drawing rather than an exception.
            On Error Resume Next
            If IsActive(MyStage) = False Then Exit Sub
            If OptIncludeShaftFriction = False Then Exit Sub
            Dim Lpunta As Double
            ' Start and end are both measured back from the pile point (Me.X, Me.Z) along Angle,
            ' in degrees. Model Z is flipped through Ymax because screen Y grows downward.
            Dim Xstart As Double = Xo + (Me.X - (Lfree + Lfix) * Cos(Angle * PI / 180) - MyG.Xmin) * MyG.ScaleX
            Dim Xend As Double = Xo + (Me.X - (Lfree * Cos(Angle * PI / 180)) - MyG.Xmin) * MyG.ScaleX
            Dim Ystart As Double = Yo + (MyG.Ymax - (Me.Z - (Lfree + Lfix) * Sin(Angle * PI / 180))) * MyG.ScaleY
            Dim Yend As Double = Yo + (MyG.Ymax - (Me.Z - (Lfree * Sin(Angle * PI / 180)))) * MyG.ScaleY
            Lpunta = Math.Sqrt((Xend - Xstart) ^ 2 + (Yend - Ystart) ^ 2)
            Dim Angolo As Double = FindAnglefromX(Xstart, Ystart, Xend, Yend)
            ' Turning the direction by PI makes it point the opposite way along the span; the
            ' station positions and offsets below are all taken from this reversed angle.
            Angolo += PI
            Dim Nfrecce As Integer = Lpunta / 30
            Dim xP As Double
            Dim yP As Double
            Dim ShaftRay As Double = MyTB.Dp
            ' With grout, the half-width in pixels is the larger of steel and grout diameter,
            ' converted by ConvDX and ScaleX, plus 6 px, floored at 4, then halved. Example: 0.2 ×
            ' 1 × 100 = 20, plus 6 is 26, half is 13 px.
            If ShaftIsGrouted = True Then
                ShaftRay = Math.Max(MyTB.Dp, Me.ShaftGroutDiameter)
                ShaftRay *= MyI.ConvDX
                ShaftRay *= MyG.ScaleX
                ShaftRay += 6
                ShaftRay = Math.Max(ShaftRay, 4) / 2
            End If
            Dim pen As Pen = New Pen(Color.Violet, 2)
            ' Arrow length is half the station spacing with a 5 px minimum. For example, 300 px
            ' over 10 stations gives 15 px.
            Dim Linit As Double = 0.5 * Lpunta / Nfrecce
            Dim LdoublePunta As Double = Angolo
            ' In tension mode the arrow direction is turned by PI so the arrows point the other
            ' way along the shaft.
            If OptShowTension = True Then
                LdoublePunta = Angolo + PI
            End If

            Linit = Math.Max(Linit, 5)
            ' The end point is moved one arrow length along the reversed direction before the
            ' stations are laid out from it.
            Xend += Linit * Cos(Angolo)
            Yend += Linit * Sin(Angolo)
            Dim a1 As Boolean = True
            Dim a2 As Boolean
            ' In tension mode the flag passed to DrawHalfLeader swaps between the two sides of the
            ' shaft.
            If OptShowTension = True Then
                a1 = False
                a2 = True
            End If
            For i = 1 To Nfrecce
                ' The term ShaftRay·(sin, −cos) is perpendicular to the direction (cos, sin), so
                ' this call and the next place mirrored arrows at ±ShaftRay across the shaft axis.
                xP = Xend - (Lpunta * Cos(Angolo)) * i / Nfrecce + ShaftRay * Sin(Angolo)
                yP = Yend - (Lpunta * Sin(Angolo)) * i / Nfrecce - ShaftRay * Cos(Angolo)
                DrawHalfLeader(g, xP, yP, Linit, LdoublePunta, 5, 0, " ", pen, MyFont, a1)
                xP = Xend - (Lpunta * Cos(Angolo)) * i / Nfrecce - ShaftRay * Sin(Angolo)
                yP = Yend - (Lpunta * Sin(Angolo)) * i / Nfrecce + ShaftRay * Cos(Angolo)
                DrawHalfLeader(g, xP, yP, Linit, LdoublePunta, 5, 0, " ", pen, MyFont, a2)
            Next
            pen.Dispose()
        End Sub
        ''' <summary>
        ''' Same arrow layout as DrawSideArrow, but the span runs from the plate at MyPlates' upper
        ''' bound to the Lfree point, so it covers the shaft beyond the plates.
        ''' </summary>
        Sub DrawSideArrowBeyondPlates(ByRef g As Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, _
                            ByVal Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, _
                            ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, _
                            ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByVal OptIncludeShaftFriction As Boolean, ByRef OptShowTension As Boolean)

            On Error Resume Next
            If IsActive(MyStage) = False Then Exit Sub
            If OptIncludeShaftFriction = False Then Exit Sub
            Dim n As Integer
            Dim Lpunta As Double
            ' The plate at the upper bound of MyPlates supplies the start point. If the array is
            ' empty, the error handler skips the failing lines.
            n = MyPlates.GetUpperBound(0)
            Dim Xstart As Double = Xo + (MyPlates(n).X - MyG.Xmin) * MyG.ScaleX
            Dim Xend As Double = Xo + (Me.X - (Lfree * Cos(Angle * PI / 180)) - MyG.Xmin) * MyG.ScaleX
            Dim Ystart As Double = Yo + (MyG.Ymax - MyPlates(n).Z) * MyG.ScaleY
            Dim Yend As Double = Yo + (MyG.Ymax - (Me.Z - (Lfree * Sin(Angle * PI / 180)))) * MyG.ScaleY
            Lpunta = Math.Sqrt((Xend - Xstart) ^ 2 + (Yend - Ystart) ^ 2)
            Dim Angolo As Double = FindAnglefromX(Xstart, Ystart, Xend, Yend)
            Angolo += PI
            Dim Nfrecce As Integer = Lpunta / 30
            Dim xP As Double
            Dim yP As Double
            Dim ShaftRay As Double = MyTB.Dp
            If ShaftIsGrouted = True Then
                ShaftRay = Math.Max(MyTB.Dp, Me.ShaftGroutDiameter)
                ShaftRay *= MyI.ConvDX
                ShaftRay *= MyG.ScaleX
                ShaftRay += 6
                ShaftRay = Math.Max(ShaftRay, 4) / 2
            End If
            Dim pen As Pen = New Pen(Color.Violet, 2)
            ' With fewer than 15 px of span, Nfrecce is 0, the loop runs no times and nothing is
            ' drawn.
            Dim Linit As Double = 0.5 * Lpunta / Nfrecce
            Dim LdoublePunta As Double = Angolo
            If OptShowTension = True Then
                LdoublePunta = Angolo + PI
            End If

            Linit = Math.Max(Linit, 5)
            Xend += Linit * Cos(Angolo)
            Yend += Linit * Sin(Angolo)
            Dim a1 As Boolean = True
            Dim a2 As Boolean
            If OptShowTension = True Then
                a1 = False
                a2 = True
            End If
            For i = 1 To Nfrecce
                xP = Xend - (Lpunta * Cos(Angolo)) * i / Nfrecce + ShaftRay * Sin(Angolo)
                yP = Yend - (Lpunta * Sin(Angolo)) * i / Nfrecce - ShaftRay * Cos(Angolo)
                DrawHalfLeader(g, xP, yP, Linit, LdoublePunta, 5, 0, " ", pen, MyFont, a1)
                xP = Xend - (Lpunta * Cos(Angolo)) * i / Nfrecce - ShaftRay * Sin(Angolo)
                yP = Yend - (Lpunta * Sin(Angolo)) * i / Nfrecce + ShaftRay * Cos(Angolo)
                DrawHalfLeader(g, xP, yP, Linit, LdoublePunta, 5, 0, " ", pen, MyFont, a2)
            Next
            pen.Dispose()
        End Sub

        ''' <summary>
        ''' Fills two translucent polygons beside the shaft: orange from Tf_Cylinder and red from
        ''' Tf_shaft, both sampled at STRP's stations. The stations are assumed ordered, with index
        ''' 0 and the upper bound as the two ends of the diagram.
        ''' </summary>
        Sub DrawDistribution(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, Yo As Integer,
                                 ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation,
                                       ByRef MyFont As Font, ByRef SCLdraw As Double,
                             ByVal TranLevel As Integer, ByRef STRP As StressPoint)
            On Error Resume Next
            If IsActive(MyStage) = False Then Exit Sub
            ' When shaft friction is excluded, nothing is drawn, so the paths are not built.
            If Me.IncludeShaftFriction = False Then Exit Sub
            ' The incoming value is replaced, so both fills always use alpha 250.
            TranLevel = 250
            Dim i, x1, y1, x2, y2, ix2, iy2 As Integer
            Dim MyBrush As New SolidBrush(Color.Orange)
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim norx As Double
            Dim nory As Double
            Dim oGraphicsPathConcrete As New System.Drawing.Drawing2D.GraphicsPath
            Dim oGraphicsPathShaft As New System.Drawing.Drawing2D.GraphicsPath
            Dim Ntemp1 As Integer
            Dim MaxXext As Double
            Dim MaxZext As Double
            Dim MinXext As Double
            Dim MinZext As Double
            ' The first and last stations give the base points where each polygon starts and ends.
            Ntemp1 = STRP.X.GetUpperBound(0)
            MaxXext = STRP.X(Ntemp1)
            MaxZext = STRP.Z(Ntemp1)
            Ntemp1 = 0
            MinXext = STRP.X(Ntemp1)
            MinZext = STRP.Z(Ntemp1)
            Dim Theta As Double
            Theta = Angle * PI / 180
            ' When the pile leans backward (negative cosine), the angle is shifted by −PI so that
            ' Tan and Atan below yield a consistent screen angle.
            If Cos(Theta) < 0 Then
                Theta += -PI
            End If
            ' Rescaling the slope by ScaleY/ScaleX converts the model angle into its screen angle
            ' when the axes use different scales.
            Theta = Atan(Tan(Theta) * MyG.ScaleY / MyG.ScaleX)
            Dim Yplus As Double
            Dim Xplus As Double
            Dim LYPLUS As Double = 30
            ' The whole diagram is shifted by a 30 px baseline offset, split into components by
            ' the screen angle.
            Yplus = LYPLUS * Sin(Theta)
            Xplus = LYPLUS * Cos(Theta)
            x1 = Xo + (MinXext - MyG.Xmin) * ScaleX - Yplus
            y1 = Yo + (MyG.Ymax - MinZext) * ScaleY - Xplus
            ' Each station is pushed from the baseline by its value times SCLdraw, along the same
            ' (sin, cos) direction as the offset. The lines chain from the previous point, so the
            ' path runs base, all tips, base, and CloseFigure seals it.
            For i = 0 To STRP.X.GetUpperBound(0)
                norx = STRP.Tf_Cylinder(i) * SCLdraw
                ix2 = Xo + (STRP.X(i) - MyG.Xmin) * ScaleX - norx * Sin(Theta) - Yplus
                iy2 = Yo + (MyG.Ymax - STRP.Z(i)) * ScaleY - norx * Cos(Theta) - Xplus
                oGraphicsPathConcrete.AddLine(x1, y1, ix2, iy2)
                x1 = ix2
                y1 = iy2
            Next i
            x2 = Xo + (MaxXext - MyG.Xmin) * ScaleX - Yplus
            y2 = Yo + (MyG.Ymax - MaxZext) * ScaleY - Xplus
            oGraphicsPathConcrete.AddLine(x1, y1, x2, y2)
            oGraphicsPathConcrete.CloseFigure()

            MyBrush.Color = Color.Orange
            ' Only the alpha channel changes; the RGB of the chosen colour is kept.
            MyBrush.Color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
            g.FillPath(MyBrush, oGraphicsPathConcrete)
            x1 = Xo + (MinXext - MyG.Xmin) * ScaleX - Yplus
            y1 = Yo + (MyG.Ymax - MinZext) * ScaleY - Xplus

            ' The red polygon repeats the orange construction with Tf_shaft, and it is painted
            ' over the orange one.
            For i = 0 To STRP.X.GetUpperBound(0)
                norx = STRP.Tf_shaft(i) * SCLdraw
                ix2 = Xo + (STRP.X(i) - MyG.Xmin) * ScaleX - norx * Sin(Theta) - Yplus
                iy2 = Yo + (MyG.Ymax - STRP.Z(i)) * ScaleY - norx * Cos(Theta) - Xplus
                oGraphicsPathShaft.AddLine(x1, y1, ix2, iy2)
                x1 = ix2
                y1 = iy2

            Next i
            x2 = Xo + (MaxXext - MyG.Xmin) * ScaleX - Yplus
            y2 = Yo + (MyG.Ymax - MaxZext) * ScaleY - Xplus
            oGraphicsPathShaft.AddLine(x1, y1, x2, y2)
            oGraphicsPathShaft.CloseFigure()
            MyBrush.Color = Color.Red
            MyBrush.Color = Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
            g.FillPath(MyBrush, oGraphicsPathShaft)
            MyBrush.Dispose()
            oGraphicsPathConcrete.Dispose()
            oGraphicsPathShaft.Dispose()


        End Sub


        ''' <summary>
        ''' Returns the extra cross-section area that grout adds around the steel shaft at a plate,
        ''' in ConvDX² units. The result is zero when the shaft is not grouted, when the grout
        ''' diameter is not larger than Dp, or when the plate lies at or past the grouted length.
        ''' </summary>
        Function AreaLossDueToShaftGrout(ByRef H As Helical_Anchor, ByRef MyPL As HelicPlateResults, Optional ByVal AddLpos As Double = 0) As Double
            Dim area1, Area2 As Double
            If ShaftIsGrouted = False Then Exit Function
            ' Example: Dp 0.1 gives 0.007854 and grout 0.2 gives 0.031416. The loss is 0.023562
            ' before unit conversion.
            Area1 = (PI * H.Dp ^ 2) / 4
            Area2 = (PI * ShaftGroutDiameter ^ 2) / 4
            Dim LmaxGroutpos As Double
            Dim lpos As Double
            Dim Fverified As Boolean
            If Me.ShaftGroutLimitLength = False Then
                Fverified = True
            Else
                ' The plate's position is its 3D straight-line distance from the pile point, plus
                ' AddLpos.
                lpos = Math.Sqrt((Me.X - MyPL.X) ^ 2 + (Me.Y - MyPL.Y) ^ 2 + (Me.Z - MyPL.Z) ^ 2) + AddLpos
                ' The grouted length is the total Lfix+Lfree minus the grout offset, floored at
                ' zero. With offset 2 and length 10, plates closer than 8 count.
                LmaxGroutpos = Math.Max(Me.Lfix + Lfree - Me.ShaftGrout_Offset, 0)
                If lpos >= LmaxGroutpos Then
                    Fverified = False
                Else
                    Fverified = True
                End If
            End If
            If Fverified = True Then
                If Area2 > Area1 Then
                    AreaLossDueToShaftGrout = Area2 - Area1
                    AreaLossDueToShaftGrout *= GeneralInfo.ConvDX ^ 2
                End If
            End If
        End Function

        ''' <summary>
        ''' Plan view of a pile at (MyXpile, MyYpile), drawn only for GeneralType 1. Layers are
        ''' drawn in order: the widest-plate outline, the grout disc, an optional casing or concrete
        ''' jacket, and the core steel section. Outlines meant for hit detection are passed through
        ''' PlanDetect.GRP.
        ''' </summary>
        Sub DrawPlanHelicalPile(ByRef g As Graphics, ByRef MyN As Integer, _
                         ByVal Xo As Integer, ByVal Yo As Integer, _
                         ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, _
                         ByRef HA As Helical_Anchor, _
                         ByRef MyXpile As Double, ByRef MyYpile As Double, ByRef THETA As Double, _
                         Optional ByVal PlanDetect As DetectionPath = Nothing)

            Dim Colorino As New SolidBrush(Color.LightGray)
            Dim Ccolor As Color

            Dim Xcpile As Integer = Xo + (MyXpile - MyG.Xmin) * MyG.ScaleX
            ' The Y coordinate is scaled with ScaleX, like every size in this plan.
            Dim Ycpile As Integer = Yo + (MyG.Ymax - MyYpile) * MyG.ScaleX
            Dim DIAM As Double
            Dim BSPIR As Double
            Dim Diam_Pixel As Integer
            Dim ZC As Integer
            Dim zu As Integer
            Dim GPath As New GraphicsPath
            Dim CENTR As Integer
            Dim BA As Double
            Dim TP As Integer
            Dim D As Double

            ' PlanDetect always ends up non-null here, so its path is always replaced with a new
            ' empty GraphicsPath.
            If PlanDetect Is Nothing Then PlanDetect = New DetectionPath
            If Not PlanDetect Is Nothing _
            Then PlanDetect.GRP = New GraphicsPath

            If GeneralType = 1 Then
                Dim grPath As New GraphicsPath
                ' Plate outlines use the largest D (and B or Bext) over all plates. Shape 0 is a
                ' circle, 1 is a square, 2 is a D-by-B rectangle, and 3 is an outline built from B
                ' and Bext.
                Select Case HA.PlateShape
                    Case 0
                        For CENTR = 0 To Me.MyPlates.Count - 1
                            DIAM = Math.Max(DIAM, Me.MyPlates(CENTR).D)
                        Next
                        DIAM *= MyI.ConvDX
                        BSPIR = DIAM * MyG.ScaleX
                        Diam_Pixel = BSPIR
                        ZC = Xcpile - (Diam_Pixel / 2)
                        zu = Ycpile - (Diam_Pixel / 2)
                        grPath.AddEllipse(ZC, zu, Diam_Pixel, Diam_Pixel)
                        g.FillPath(Brushes.Crimson, grPath)
                        g.DrawPath(Pens.Black, grPath)

                    Case 1
                        For CENTR = 0 To Me.MyPlates.Count - 1
                            DIAM = Math.Max(DIAM, Me.MyPlates(CENTR).D)
                        Next
                        DIAM *= MyI.ConvDX
                        BSPIR = DIAM * MyG.ScaleX
                        Diam_Pixel = BSPIR
                        ZC = Xcpile - (Diam_Pixel / 2)
                        zu = Ycpile - (Diam_Pixel / 2)
                        Dim myRect As New Rectangle
                        myRect.X = ZC
                        myRect.Y = zu
                        myRect.Width = Diam_Pixel
                        myRect.Height = Diam_Pixel
                        grPath.AddRectangle(myRect)
                        g.FillPath(Brushes.Crimson, grPath)
                        g.DrawPath(Pens.Black, grPath)

                    Case 2
                        For CENTR = 0 To Me.MyPlates.Count - 1
                            DIAM = Math.Max(DIAM, Me.MyPlates(CENTR).D)
                            BA = Math.Max(BA, Me.MyPlates(CENTR).B)
                        Next
                        DIAM *= MyI.ConvDX
                        BA *= MyI.ConvDX
                        TP = BA * MyG.ScaleX
                        BSPIR = DIAM * MyG.ScaleX
                        Diam_Pixel = BSPIR
                        ZC = Xcpile - (Diam_Pixel / 2)
                        zu = Ycpile - (TP / 2)
                        Dim myRect As New Rectangle
                        myRect.X = ZC
                        myRect.Y = zu
                        myRect.Width = Diam_Pixel
                        myRect.Height = TP
                        grPath.AddRectangle(myRect)
                        g.FillPath(Brushes.Crimson, grPath)
                        g.DrawPath(Pens.Black, grPath)
                    Case 3
                        For CENTR = 0 To Me.MyPlates.Count - 1
                            BA = Math.Max(BA, Me.MyPlates(CENTR).B)
                            D = Math.Max(D, Me.MyPlates(CENTR).Bext)
                        Next
                        BA *= MyI.ConvDX
                        D *= MyI.ConvDX
                        Dim BEXT_pix As Integer = D * MyG.ScaleX
                        Dim B_pix As Integer = BA * MyG.ScaleX
                        ZC = Xcpile - (B_pix / 2)
                        zu = Ycpile - (BEXT_pix / 2)
                        ' Shape 3 is a Bext square whose left and right sides are pinched in to
                        ' half-width B at mid-height. The seventh point repeats the first to close
                        ' the outline.
                        Dim mypoints(6) As Point
                        With mypoints(0)
                            .X = Xcpile - BEXT_pix / 2
                            .Y = Ycpile - BEXT_pix / 2
                        End With
                        With mypoints(1)
                            .X = Xcpile + BEXT_pix / 2
                            .Y = Ycpile - BEXT_pix / 2
                        End With
                        With mypoints(2)
                            .X = Xcpile + B_pix / 2
                            .Y = Ycpile
                        End With
                        With mypoints(3)
                            .X = Xcpile + BEXT_pix / 2
                            .Y = Ycpile + BEXT_pix / 2
                        End With
                        With mypoints(4)
                            .X = Xcpile - BEXT_pix / 2
                            .Y = Ycpile + BEXT_pix / 2
                        End With
                        With mypoints(5)
                            .X = Xcpile - B_pix / 2
                            .Y = Ycpile
                        End With
                        With mypoints(6)
                            .X = mypoints(0).X
                            .Y = mypoints(0).Y
                        End With
                        grPath.AddLines(mypoints)
                        g.FillPath(Brushes.Crimson, grPath)
                        g.DrawPath(Pens.Black, grPath)
                End Select
                ' The grout disc is drawn over the plate outline, reusing the same path after
                ' Reset.
                If Me.ShaftIsGrouted = True Then
                    Diam_Pixel = Me.ShaftGroutDiameter * MyI.ConvDX * MyG.ScaleX
                    ZC = Xcpile - (Diam_Pixel / 2)
                    zu = Ycpile - (Diam_Pixel / 2)
                    grPath.Reset()
                    grPath.AddEllipse(ZC, zu, Diam_Pixel, Diam_Pixel)
                    g.FillPath(Brushes.DarkGray, grPath)
                End If
                Dim SCALE As Double = MyG.ScaleX * MyI.ConvDX
                Dim Udisplay As DetectionPath
                If PlanDetect Is Nothing Then PlanDetect = New DetectionPath
                ' When a casing is present its outline goes to PlanDetect.GRP, and the core
                ' section gets a separate DetectionPath so that it is not passed PlanDetect's
                ' path.
                If HA.HasExternalPipe = True Then
                    Dim SB As SteelBeam
                    SB.D = HA.ExternalPipe.Dp
                    SB.tP = HA.ExternalPipe.Tp
                    SB.Type = 1
                    Draw_SteelBeamSection(SB, 0, g, SCALE, Xcpile, Ycpile, Color.Red, Nothing, False, 0, False, Color.Black, PlanDetect.GRP)
                    Udisplay = New DetectionPath
                Else
                    Udisplay = PlanDetect
                End If
                If HA.HasExternalRC = True Then
                    Dim Sct As New ConcreteSection(1)
                    CopySections(HA.RC, Sct)
                    Dim D2 As New ConcreteDetailedSection
                    D2.GRP = New GraphicsPath
                    D2.SetFromConcreteSection(Sct, 0, True, False, True, 0, Sct.IsBeam, 1, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo, Project3D)
                    ' THETA is in degrees. The plan and rebar calls both use the angle 90−THETA in
                    ' radians, while the steel beams receive THETA unconverted.
                    D2.DrawRotatedPlan(g, Xo, Yo, MyG.ScaleX, MyI.ConvDX, RAD(90 - THETA), MyG, MyXpile, MyYpile, D2.GRP)
                    D2.DrawPositionedRebarsRotated(g, D2.MyRB, False, Xcpile, Ycpile, MyG.ScaleX, SCALE, -THETA * PI / 180 + (PI / 2), Color.Black)
                    D2.DrawPositionedSteelBeamsRotated(g, Sct.SteelBMS, False, Xcpile, Ycpile, MyG.ScaleX, SCALE, THETA, Project3D.GeneralInfo)
                End If
                ' Section 0 draws beam type 1 and section 2 draws beam type 6, each from Dp and
                ' Tp, then returns. Section 1 falls through to the section below, and any other
                ' value draws no core.
                Select Case HA.SectionType
                    Case 0
                        Dim SB As SteelBeam
                        SB.D = HA.Dp
                        SB.tP = HA.Tp
                        SB.Type = 1
                        Draw_SteelBeamSection(SB, 0, g, SCALE, Xcpile, Ycpile, Color.Red, Nothing, False, 0, False, Color.Black, Udisplay.GRP)
                        Exit Sub
                    Case 2
                        Dim SB As SteelBeam
                        SB.D = HA.Dp
                        SB.tP = HA.Tp
                        SB.Type = 6
                        Draw_SteelBeamSection(SB, 0, g, SCALE, Xcpile, Ycpile, Color.Red, Nothing, False, 0, False, Color.Black, Udisplay.GRP)
                        Exit Sub
                    Case 1
                    Case Else
                        Exit Sub
                End Select

                '2 (si tratta di un HEA/HEB)
                Dim HEB As SteelBeam
                ' The flange width equals Dp and every thickness equals Tp, so the section is
                ' square in outline.
                HEB.D = HA.Dp
                HEB.bf = HA.Dp
                HEB.tf = HA.Tp
                HEB.tw = HA.Tp
                HEB.tP = HA.Tp
                HEB.Type = 2
                Draw_SteelBeamSection(HEB, 0, g, SCALE, Xcpile, Ycpile, Color.Red, Nothing, False, 0, False, Color.Black, Udisplay.GRP)
            End If

        End Sub

        ''' <summary>
        ''' True only when GeneralType equals 1, the same test that gates the plan drawing.
        ''' </summary>
        Function IsHelical() As Boolean
            If GeneralType = 1 Then IsHelical = True Else IsHelical = False
        End Function

        ''' <summary>
        ''' Resizes all stage arrays to indices 0..nST and discards their contents, since
        ''' PreserveState is passed as False.
        ''' </summary>
        Sub Redim_Support_Nstages(ByVal nST As Integer)
            Redim_InputDataNstages(nST, False)
            Redim_InputNstages(nST)
        End Sub
        ''' <summary>
        ''' With PreserveState, existing stage activations are kept and new slots start False.
        ''' Otherwise every slot is reset.
        ''' </summary>
        Sub Redim_InputDataNstages(ByVal nST As Integer, ByRef PreserveState As Boolean)

            If PreserveState = True Then
                ReDim Preserve IsActive(nST)
            Else
                ReDim IsActive(nST)
            End If

        End Sub
        ''' <summary>
        ''' Always clears the prestress flags and values, so they must be re-entered after a resize.
        ''' </summary>
        Sub Redim_InputNstages(ByVal nST As Integer)

            ReDim IsPrestressed(nST)
            ReDim Prestress(nST)
        End Sub

        ''' <summary>
        ''' Clears PY, then sizes it to match the stage's LateralAssume.DX upper bound. If DX is
        ''' Nothing, PY is left as Nothing.
        ''' </summary>
        Sub Redim_LateralStageResults(ByRef LYres As LateralPileStagePYresults, ByRef ST As Stage)
            Dim N As Integer
            LYres.PY = Nothing
            If ST.HelicalSettings.LateralAssume.DX Is Nothing Then Exit Sub
            N = ST.HelicalSettings.LateralAssume.DX.GetUpperBound(0)
            ReDim LYres.PY(N)
        End Sub
        ''' <summary>
        ''' Sets IsActive from StartStage to EndStage inclusive, optionally after clearing every
        ''' stage. No error handler is present, so an index outside IsActive's bounds raises an
        ''' exception.
        ''' </summary>
        Sub ActivateSupportForStages(ByVal State As Boolean, ByVal ResetAll As Boolean,
                                        ByVal StartStage As Integer, ByVal EndStage As Integer, ByVal Nst As Integer)
            Dim i As Integer
            If ResetAll = True Then
                For i = 0 To IsActive.GetUpperBound(0)
                    IsActive(i) = False
                Next
            End If
            For i = StartStage To EndStage
                IsActive(i) = State
            Next

        End Sub
        ''' <summary>
        ''' Delegates to CopySupport, passing this pile first and SP2 second with the flags False
        ''' and True.
        ''' </summary>
        Sub Copy(ByRef SP2 As Helical_Pile)
            CopySupport(Me, SP2, False, True)
        End Sub
    End Class
End Module
