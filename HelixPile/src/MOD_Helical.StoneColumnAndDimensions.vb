' Draws a pile into a 2D side view with GDI+: stone-column sections are hatched in their soil
' colour, stress-check results are colour-filled, dimension lines mark the free length, fixed
' length, grout offset and plate spacings, and arrows show shaft friction. Most methods map model
' coordinates to pixels the same way: pixel = Xo + (value - origin) * sign * scale. The origin is
' Xmin or Ymin, or Xmax or Ymax when the axis is reversed. Axis points come from the head position
' (Me.X, Me.Z) moved back along the pile by Angle, with AnglePlan entering only as a cosine
' factor. The section list Li, the lengths Lfree and Lfix, and the grout settings are shared
' instance state that the section drawing, dimension and arrow methods all read.
Imports netDxf
Imports System.Math


Partial Module MOD_Helical

    Partial Public Class Helical_Pile
        '
        'this part contains subroutines related to 3D view and graphs
        '
        'top coordinates
        '
        'info on shaft length
        '
        'shaft grouting of concave pipe
        '
        'info on deployement for stage analysis
        '
        'INSTALLATION-------------------------------------------------------------------------
        'the pile will be adjusted with preventive injection to be perfectly vertical
        'the pile will be adjusted with preventive injection to be perfectly vertical

        Sub drawStoneColumn(ByRef g As System.Drawing.Graphics, ByRef NonHelicalSections As List(Of MOD_StoneColumn.StoneColumn), ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As System.Drawing.Font, Optional ByVal LoadFromWizard As Boolean = False, Optional ByRef HasPlate As Boolean = False, Optional ByRef EmbedDX As Double = 0, Optional ByRef Bplate As Double = 0, Optional ByRef Tplate As Double = 0)

            Dim MyColor As Color

            Dim i3 As Integer
            Dim i4 As Integer

            Dim P1 As PointF, P2 As PointF, P3 As PointF, P4 As PointF, P5 As PointF, P6 As PointF


            Dim G0 As Pen = New Pen(Color.DimGray)
            Dim G1 As SolidBrush = New SolidBrush(Color.Black)

            Dim x0 As Integer
            Dim y0 As Integer

            Dim Xi1 As Integer, Yi1 As Integer, Xf1 As Integer, Yf1 As Integer
            Dim Xi2 As Integer, Yi2 As Integer, Xf2 As Integer, Yf2 As Integer

            ' Pixels per model unit; diameters are first converted with MyI.ConvDX and then
            ' multiplied by sx as well.
            Dim sx = MyG.ScaleX
            Dim sy = MyG.ScaleY

            Dim i As Integer, j As Integer
            Dim zero_x As Double
            Dim zero_y As Double

            ' Picks the origin and sign for the pixel mapping. Example with Xmin=0 and sx=10:
            ' X=2.5 maps to Xo+25. Reversed with Xmax=10, it maps to Xo+(2.5-10)*-1*10 = Xo+75.
            If Not MyG.ReverseX Then
                i = 1
                zero_x = MyG.Xmin
            Else
                i = -1
                zero_x = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                j = 1
                zero_y = MyG.Ymin
            Else
                j = -1
                zero_y = MyG.Ymax
            End If

            ' Nothing is drawn for a stage where the pile is not active.
            If IsActive(MyStage) Then

                ' One path is reused for every section and reset before each quadrilateral is
                ' built.
                Dim gpath As New System.Drawing.Drawing2D.GraphicsPath
                ' Li is walked in order with zero-based access Li(iSect-1); an empty Li draws
                ' nothing.
                For iSect = 1 To Li.Count

                    Dim EmbedDY As Double = 0
                    ' Only the first section's start point is moved back by the plate embedment,
                    ' converted by ConvDX, so that section extends above the head; its end point
                    ' and all later sections are unaffected.
                    If iSect = 1 Then
                        If HasPlate Then EmbedDY = EmbedDX * MyI.ConvDX
                    End If ' because the first section extrudes a bit over the top


                    ' A distance L along the pile moves the point L*cos(Angle)*cos(AnglePlan)
                    ' horizontally and L*sin(Angle) vertically from the head. At Angle=90 the
                    ' cosine is 0, so the section is vertical and spans Z-Li to Z-Lf. Results are
                    ' truncated to Integer pixels.
                    Xi1 = Xo + (Me.X - (Li(iSect - 1).Li - EmbedDY) * Cos(Me.Angle * Math.PI / 180) * Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI) - zero_x) * i * sx 'It is considered the plan angle parallel to the X axis
                    Yi1 = Yo + (Me.Z - (Li(iSect - 1).Li - EmbedDY) * Math.Sin(Me.Angle * Math.PI / 180) - zero_y) * j * sy
                    Xf1 = Xo + (Me.X - Li(iSect - 1).Lf * Cos(Me.Angle * Math.PI / 180) * Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI) - zero_x) * i * sx 'it is considered that the plan angle is parallel to the X axis
                    Yf1 = Yo + (Me.Z - Li(iSect - 1).Lf * Math.Sin(Me.Angle * Math.PI / 180) - zero_y) * j * sy
                    Dim Dside1 As Single
                    Dim Dside2 As Single
                    ' Sections flagged IsTampered get separate start and end widths, so the
                    ' outline can taper; the wizard path calls getDsideWiz, which also receives
                    ' the full section list. Widths are floored at 2 px, so D=0.3, ConvDX=1 and
                    ' sx=5 give 1.5, which becomes 2.
                    If Li(iSect - 1).IsTampered Then
                        If LoadFromWizard Then
                            Dside1 = Math.Max((NonHelicalSections(Li(iSect - 1).NonHelicalIndex).getDsideWiz(NonHelicalSections, 0, Li(iSect - 1).PreviousSection, True)) * MyI.ConvDX * sx, 2)
                            Dside2 = Math.Max((NonHelicalSections(Li(iSect - 1).NonHelicalIndex).getDsideWiz(NonHelicalSections, 1, 0, False)) * MyI.ConvDX * sx, 2)
                        Else
                            Dside1 = Math.Max((NonHelicalSections(Li(iSect - 1).NonHelicalIndex).getDside(0, Li(iSect - 1).PreviousSection, True)) * MyI.ConvDX * sx, 2)
                            Dside2 = Math.Max((NonHelicalSections(Li(iSect - 1).NonHelicalIndex).getDside(1, 0, False)) * MyI.ConvDX * sx, 2)
                        End If

                    Else
                        ' Untapered sections use D for both ends, with the same 2 px floor.
                        Dside1 = Math.Max((NonHelicalSections(Li(iSect - 1).NonHelicalIndex).D) * MyI.ConvDX * sx, 2)
                        Dside2 = Dside1
                    End If

                    ' Corners sit half a width either side of the axis along (sin, cos) of Angle,
                    ' which is perpendicular to the axis direction (cos, sin). At Angle=90 the
                    ' offsets are purely horizontal, ±Dside1/2, and a non-zero AnglePlan shrinks
                    ' only the Y offset.
                    P1.X = Xi1 - Dside1 * Sin(Me.Angle * Math.PI / 180) / 2
                    P1.Y = Yi1 - Dside1 * Cos(Me.Angle * Math.PI / 180) / 2 * Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI) 'It is considered the plan angle parallel to the X axis
                    P2.X = Xi1 + Dside1 * Sin(Me.Angle * Math.PI / 180) / 2
                    P2.Y = Yi1 + Dside1 * Cos(Me.Angle * Math.PI / 180) / 2 * Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI) 'It is considered the plan angle parallel to the X axis


                    P3.X = Xf1 - Dside2 * Sin(Me.Angle * Math.PI / 180) / 2
                    P3.Y = Yf1 - Dside2 * Cos(Me.Angle * Math.PI / 180) / 2 * Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI) 'It is considered the plan angle parallel to the X axis
                    P4.X = Xf1 + Dside2 * Sin(Me.Angle * Math.PI / 180) / 2
                    P4.Y = Yf1 + Dside2 * Cos(Me.Angle * Math.PI / 180) / 2 * Math.Cos(Me.AnglePlan / 360 * 2 * Math.PI) 'It is considered the plan angle parallel to the X axis

                    ' Joining P1-P2-P4-P3 and closing gives a quadrilateral whose edges do not
                    ' cross; the order P1-P2-P3-P4 would give a bow-tie.
                    gpath.Reset()
                    gpath.AddLine(P1, P2)
                    gpath.AddLine(P2, P4)
                    gpath.AddLine(P4, P3)
                    gpath.CloseFigure()


                    P5.X = Math.Min(P1.X, P3.X)
                    If Me.AnglePlan <> 0 Then
                        P5.Y = Math.Min(P1.Y, P3.Y)
                    Else
                        P5.Y = P4.Y
                    End If

                    P6.X = Math.Max(P2.X, P4.X)
                    If Me.AnglePlan <> 0 Then
                        P6.Y = Math.Max(P2.Y, P4.Y)
                    Else
                        P6.Y = P4.Y
                    End If

                    Dim MinD = Math.Max(P3.X, P4.X)

                    ' The fill colour is the soil of the column's zone at this stage, looked up
                    ' through Project3D.StoneColumnSections with the same NonHelicalIndex. The
                    ' hatch brush is disposed each pass, and the outline is drawn after the fill
                    ' so it stays visible.
                    Dim MyColumn As MOD_StoneColumn.StoneColumn = Project3D.StoneColumnSections(Li(iSect - 1).NonHelicalIndex)
                    Dim MySoil As MODsoils.Soil = Project3D.Soils(MyColumn.MyZone.GetSoilIndexAtStage(MyStage, 1.0))
                    Dim hBrush = New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedDiamond, MySoil.Color)
                    g.FillPath(hBrush, gpath)
                    g.DrawPath(Pens.DarkGray, gpath)
                    hBrush.Dispose()
                Next
            End If

        End Sub

        ''' <summary>
        ''' Colours each shaft segment of result record MyN by its stress-check ratio and labels the
        ''' largest ratio. Points come straight from the result arrays, so no angle projection is
        ''' applied to the centreline.
        ''' </summary>
        Sub drawStoneColumnStressCheck(ByRef g As System.Drawing.Graphics, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef MyFont As System.Drawing.Font)

            Dim MyColor As Color

            Dim i3 As Integer
            Dim i4 As Integer

            Dim P1 As PointF, P2 As PointF, P3 As PointF, P4 As PointF, P5 As PointF, P6 As PointF


            Dim G0 As Pen = New Pen(Color.DimGray)
            Dim G1 As SolidBrush = New SolidBrush(Color.Black)

            Dim x0 As Integer
            Dim y0 As Integer

            Dim Xi1 As Integer, Yi1 As Integer, Xf1 As Integer, Yf1 As Integer
            Dim Xi2 As Integer, Yi2 As Integer, Xf2 As Integer, Yf2 As Integer

            Dim sx = MyG.ScaleX
            Dim sy = MyG.ScaleY

            Dim i As Integer
            Dim j As Integer
            Dim ydir As Integer
            Dim xdir As Integer

            Dim zero_x As Double
            Dim zero_y As Double

            ' X picks its origin and sign the same way as Y.
            If Not MyG.ReverseX Then
                xdir = 1
                zero_x = MyG.Xmin
            Else
                xdir = -1
                zero_x = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                ydir = 1
                zero_y = MyG.Ymin
            Else
                ydir = -1
                zero_y = MyG.Ymax
            End If


            ' MyN serves both as the stage passed to IsActive and as the index into
            ' RES.StressPoints.
            If IsActive(MyN) Then

                Dim gpath As New System.Drawing.Drawing2D.GraphicsPath

                With RES.StressPoints(MyN)
                    ' Nel is the upper bound of Z, so Nel+1 stored points give Nel segments, from
                    ' point iSect-1 to point iSect.
                    Dim Nel = .Z.GetUpperBound(0)
                    ' RATmax stays -1 unless some ratio exceeds 0, and in that case no label is
                    ' drawn.
                    Dim RATmax As Integer = -1
                    Dim ValRAT As Double = 0
                    For iSect = 1 To Nel

                        Dim Dside1 As Single
                        Dim Dside2 As Single

                        ' D_Shaft is scaled by sx alone, with no ConvDX, unlike the stone-column
                        ' drawing.
                        Dside1 = CSng((.D_Shaft(iSect - 1)) * sx)
                        Dside2 = CSng((.D_Shaft(iSect)) * sx)

                        Xi1 = Xo + (.X(iSect - 1) - zero_x) * xdir * sx
                        Yi1 = Yo + (.Z(iSect - 1) - zero_y) * ydir * sy
                        Xf1 = Xo + (.X(iSect) - zero_x) * xdir * sx
                        Yf1 = Yo + (.Z(iSect) - zero_y) * ydir * sy


                        P1.X = CSng(Xi1 - Dside1 * Sin(Me.Angle * PI / 180) / 2)
                        P1.Y = CSng(Yi1 - Dside1 * Cos(Me.Angle * PI / 180) / 2 * Cos(Me.AnglePlan / 360 * 2 * PI))
                        P2.X = CSng(Xi1 + Dside1 * Sin(Me.Angle * PI / 180) / 2)
                        P2.Y = CSng(Yi1 + Dside1 * Cos(Me.Angle * PI / 180) / 2 * Cos(Me.AnglePlan / 360 * 2 * PI)) 'It is considered the plan angle parallel to the X axis

                        P3.X = CSng(Xf1 - Dside2 * Sin(Me.Angle * PI / 180) / 2)
                        P3.Y = CSng(Yf1 - Dside2 * Cos(Me.Angle * PI / 180) / 2 * Cos(Me.AnglePlan / 360 * 2 * PI))
                        P4.X = CSng(Xf1 + Dside2 * Sin(Me.Angle * PI / 180) / 2)
                        P4.Y = CSng(Yf1 + Dside2 * Cos(Me.Angle * PI / 180) / 2 * Cos(Me.AnglePlan / 360 * 2 * PI)) 'It is considered the plan angle parallel to the X axis

                        gpath.Reset()
                        gpath.AddLine(P1, P2)
                        gpath.AddLine(P2, P4)
                        gpath.AddLine(P4, P3)
                        gpath.CloseFigure()


                        ' Each segment takes the ratio and colour stored at its end point,
                        ' PYpileRES(iSect), and the running maximum keeps the first segment
                        ' reaching the highest value.
                        Dim CheckColor = interpolatedColor(.PYpileRES(iSect).StressCheckP)
                        If .PYpileRES(iSect).StressCheckP > ValRAT Then
                            ValRAT = .PYpileRES(iSect).StressCheckP
                            RATmax = iSect
                        End If
                        Dim mybrush = New SolidBrush(CheckColor)
                        g.FillPath(mybrush, gpath)
                        mybrush.Dispose()

                    Next iSect

                    ' The label sits at the end point of the worst segment, shifted right by one
                    ' shaft diameter added in model units before scaling, and shows the ratio
                    ' rounded to 3 decimals; ModMain.Show_MinMax turns it on or off.
                    If RATmax >= 0 AndAlso ModMain.Show_MinMax Then
                        i = RATmax
                        Xf1 = Xo + ((.X(i) - zero_x) * xdir + .D_Shaft(i)) * sx
                        Yf1 = Yo + (.Z(i) - zero_y) * ydir * sy
                        Dim MyText = "RAT.max.rp=" & Math.Round(ValRAT, 3)
                        g.DrawString(MyText, MyFont, Brushes.Black, CSng(Xf1), CSng(Yf1))
                    End If

                End With

            End If

        End Sub

        '
        'anchor orientation
        Sub rotatePointPileAngles(ByRef xg As Double, ByRef yg As Double, ByRef zg As Double, ByRef xc As Double, ByRef yc As Double, ByRef zc As Double)
            ' Two rotations are applied in sequence to xg, yg and zg: first by -(Angle-90) degrees
            ' converted to radians, then by AnglePlan. At Angle=90 the first rotation is by zero.
            ' The order matters because 3D rotations do not commute; xc, yc and zc are not used.
            rotatePoint(xg, yg, zg, 0, 0, 0, 0, -(Me.Angle - 90) / 360 * 2 * PI, 0)
            rotatePoint(xg, yg, zg, 0, 0, 0, 0, 0, Me.AnglePlan / 360 * 2 * PI)
        End Sub

        ''' <summary>
        ''' Dimension lines for a non-helical pile: the free length, then the fixed length, which is
        ''' split at the grout limit when that applies.
        ''' </summary>
        Sub drawdimensionsNH(ByRef g As System.Drawing.Graphics, ByRef NonHelicalSections As List(Of Object), ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As System.Drawing.Font)

            Dim MyColor As Color

            Dim i1 As Integer
            Dim i2 As Integer
            Dim i3 As Integer
            Dim i4 As Integer


            Dim G0 As Pen = New Pen(Color.DimGray)
            Dim G1 As SolidBrush = New SolidBrush(Color.Black)

            Dim sx = MyG.ScaleX
            Dim sy = MyG.ScaleY

            Dim i As Integer
            Dim j As Integer

            Dim zero_x As Double
            Dim zero_y As Double

            If Not MyG.ReverseX Then
                i = 1
                zero_x = MyG.Xmin
            Else
                i = -1
                zero_x = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                j = 1
                zero_y = MyG.Ymin
            Else
                j = -1
                zero_y = MyG.Ymax
            End If

            Dim i5 As Integer
            Dim i6 As Integer


            '----------------------------------------------------------------------shaft free
            i1 = Xo + (Me.X - zero_x) * i * sx
            ' (i1,i3) is the head, (i2,i4) the end of the free length and (i5,i6) the end of the
            ' fixed length, all projected along Angle.
            i3 = Yo + (Me.Z - zero_y) * j * sy
            i2 = Xo + (Me.X - Me.Lfree * Cos(Me.Angle * PI / 180) - zero_x) * i * sx
            i4 = Yo + (Me.Z - Me.Lfree * Sin(Me.Angle * PI / 180) - zero_y) * j * sy
            i5 = Xo + (Me.X - (Me.Lfree + Me.Lfix) * Cos(Me.Angle * PI / 180) - zero_x) * i * sx
            i6 = Yo + (Me.Z - (Me.Lfree + Me.Lfix) * Sin(Me.Angle * PI / 180) - zero_y) * j * sy

            ' The widest section sets how far the dimension lines sit from the axis. Example: a
            ' width of 0.6 with ConvDX=1 and sx=20 gives 12 px, then 12+10=22, and the lines are
            ' drawn at 22+50=72.
            Dim Dmax As Double = 0.0#
            For iSect = 1 To Li.Count
                Dmax = Math.Max(Dmax, CDbl(NonHelicalSections(Li(iSect - 1).NonHelicalIndex).getDside))
            Next

            Dmax = Math.Max(2, Dmax * MyI.ConvDX * sx) + 10

            ' Only positive lengths get a dimension; labels are rounded to 2 decimals and followed
            ' by the length unit from GeneralInfo().
            If Me.Lfree > 0 Then DrawDimension(g, i1, i3, i2, i4, 10, CInt(Dmax + 50), "" & Math.Round(Me.Lfree, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)
            If Me.Lfix > 0 Then

                Dim MustMeasureTop As Boolean = False
                Dim i7 As Integer
                Dim i8 As Integer
                Dim Ltop As Double

                ' Ltop is the distance from the head to the top of the grout. With a limited grout
                ' length and Ltop>0, (i7,i8) marks that point and the fixed length is split in
                ' two. Example: Lfree=3, Lfix=10, offset 2 give Ltop=11, with labels 8 and 2.
                If Me.ShaftIsGrouted Then
                    i7 = i5
                    i8 = i6
                    Ltop = Me.Lfree + Me.Lfix - Me.ShaftGrout_Offset
                    If Me.ShaftGroutLimitLength And Ltop > 0 Then

                        i7 = Xo + (Me.X - Math.Max((Me.Lfree + Me.Lfix - Me.ShaftGrout_Offset), 0) * Cos(Me.Angle * PI / 180) - zero_x) * i * sx
                        i8 = Yo + (Me.Z - Math.Max((Me.Lfree + Me.Lfix - Me.ShaftGrout_Offset), 0) * Sin(Me.Angle * PI / 180) - zero_y) * j * sy
                        MustMeasureTop = True
                    End If

                End If

                If MustMeasureTop = False Then
                    DrawDimension(g, i2, i4, i5, i6, 10, CInt(Dmax + 50), "" & Math.Round(Me.Lfix, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)
                Else


                    ' Ltop is reused here as the grouted part of the fixed length, Lfix minus the
                    ' offset.
                    Ltop = Me.Lfix - Me.ShaftGrout_Offset
                    DrawDimension(g, i2, i4, i7, i8, 10, CInt(Dmax + 50), "" & Math.Round(Ltop, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)

                    Dim Loffset = Me.ShaftGrout_Offset
                    ' The offset dimension runs from the grout top to the fixed-length end and is
                    ' skipped when the offset is not positive.
                    If Loffset > 0 Then DrawDimension(g, i7, i8, i5, i6, 10, CInt(Dmax + 50), "" & Math.Round(Loffset, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)

                End If

            End If


        End Sub

        ''' <summary>
        ''' Helical-anchor version: the same free and fixed length dimensions, plus the spacing
        ''' between consecutive plates and from the last plate back to the head.
        ''' </summary>
        Sub DrawDimensions(ByRef g As System.Drawing.Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As System.Drawing.Font)

            Dim MyColor As Color

            Dim i1 As Integer
            Dim i2 As Integer
            Dim i3 As Integer
            Dim i4 As Integer


            Dim G0 As Pen = New Pen(Color.DimGray)
            Dim G1 As SolidBrush = New SolidBrush(Color.Black)

            Dim sx = MyG.ScaleX
            Dim sy = MyG.ScaleY

            Dim i As Integer
            Dim j As Integer
            Dim iPlate As Integer

            Dim zero_x As Double
            Dim zero_y As Double

            If Not MyG.ReverseX Then
                i = 1
                zero_x = MyG.Xmin
            Else
                i = -1
                zero_x = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                j = 1
                zero_y = MyG.Ymin
            Else
                j = -1
                zero_y = MyG.Ymax
            End If

            Dim i5 As Integer
            Dim i6 As Integer


            '----------------------------------------------------------------------shaft free
            i1 = Xo + (Me.X - zero_x) * i * sx
            i3 = Yo + (Me.Z - zero_y) * j * sy
            i2 = Xo + (Me.X - Me.Lfree * Cos(Me.Angle * PI / 180) - zero_x) * i * sx
            i4 = Yo + (Me.Z - Me.Lfree * Sin(Me.Angle * PI / 180) - zero_y) * j * sy
            i5 = Xo + (Me.X - (Me.Lfree + Me.Lfix) * Cos(Me.Angle * PI / 180) - zero_x) * i * sx
            i6 = Yo + (Me.Z - (Me.Lfree + Me.Lfix) * Sin(Me.Angle * PI / 180) - zero_y) * j * sy

            ' The clearance starts from MyTB.Dp, is replaced by the grout diameter when the shaft
            ' is grouted, and is then raised to the largest plate diameter.
            Dim Dmax As Double = MyTB.Dp
            If Me.ShaftIsGrouted Then
                Dmax = Me.ShaftGroutDiameter
            End If
            Dim Lspacing As Double
            For iPlate = 0 To Me.MyPlates.GetUpperBound(0)
                Dmax = Math.Max(Dmax, Me.MyPlates(iPlate).D)
            Next

            Dmax = Math.Max(2, Dmax * MyI.ConvDX * sx) + 10

            If Me.Lfree > 0 Then DrawDimension(g, i1, i3, i2, i4, 10, CInt(Dmax + 50), "" & Math.Round(Me.Lfree, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)
            If Me.Lfix > 0 Then

                Dim MustMeasureTop As Boolean = False
                Dim i7 As Integer
                Dim i8 As Integer
                Dim Ltop As Double

                If Me.ShaftIsGrouted Then
                    i7 = i5
                    i8 = i6
                    Ltop = Me.Lfree + Me.Lfix - Me.ShaftGrout_Offset
                    If Me.ShaftGroutLimitLength And Ltop > 0 Then

                        i7 = Xo + (Me.X - Math.Max((Me.Lfree + Me.Lfix - Me.ShaftGrout_Offset), 0) * Cos(Me.Angle * PI / 180) - zero_x) * i * sx
                        i8 = Yo + (Me.Z - Math.Max((Me.Lfree + Me.Lfix - Me.ShaftGrout_Offset), 0) * Sin(Me.Angle * PI / 180) - zero_y) * j * sy
                        MustMeasureTop = True
                    End If

                End If

                If MustMeasureTop = False Then
                    DrawDimension(g, i2, i4, i5, i6, 10, CInt(Dmax + 50), "" & Math.Round(Me.Lfix, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)
                Else


                    Ltop = Me.Lfix - Me.ShaftGrout_Offset
                    DrawDimension(g, i2, i4, i7, i8, 10, CInt(Dmax + 50), "" & Math.Round(Ltop, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)

                    Dim Loffset = Me.ShaftGrout_Offset
                    If Loffset > 0 Then DrawDimension(g, i7, i8, i5, i6, 10, CInt(Dmax + 50), "" & Math.Round(Loffset, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)

                End If

            End If

            ' Needs at least one plate, because MyPlates(0) and the upper bound are read without a
            ' check; with a single plate the spacing loop is skipped.
            iPlate = 0
            i2 = Xo + (Me.MyPlates(iPlate).X - zero_x) * i * sx
            i4 = Yo + (Me.MyPlates(iPlate).Z - zero_y) * j * sy

            ' Chains the plates: each dimension runs from plate iPlate back to the previous pixel
            ' point, and its label is the straight X-Z distance in model units. Example: plates at
            ' (0,-5) and (0,-8) give 3.
            For iPlate = 1 To Me.MyPlates.GetUpperBound(0)

                i5 = Xo + (Me.MyPlates(iPlate).X - zero_x) * i * sx
                i6 = Yo + (Me.MyPlates(iPlate).Z - zero_y) * j * sy

                Lspacing = Math.Sqrt((Me.MyPlates(iPlate).X - Me.MyPlates(iPlate - 1).X) ^ 2 + (Me.MyPlates(iPlate).Z - Me.MyPlates(iPlate - 1).Z) ^ 2)
                ' Plate dimensions use offset Dmax without the extra 50, so they sit closer to the
                ' pile than the length dimensions.
                DrawDimension(g, i5, i6, i2, i4, 10, CInt(Dmax), "" & Math.Round(Lspacing, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)

                i2 = i5
                i4 = i6

            Next

            iPlate = Me.MyPlates.GetUpperBound(0)
            i5 = Xo + (Me.MyPlates(iPlate).X - zero_x) * i * sx
            i6 = Yo + (Me.MyPlates(iPlate).Z - zero_y) * j * sy

            ' The last dimension spans from the head to the last plate, labelled with their
            ' straight-line distance.
            Lspacing = Math.Sqrt((Me.MyPlates(iPlate).X - Me.X) ^ 2 + (Me.MyPlates(iPlate).Z - Me.Z) ^ 2)

            DrawDimension(g, i1, i3, i5, i6, 10, CInt(Dmax), "" & Math.Round(Lspacing, 2) & " " & GeneralInfo().UnitL, Color.Black, MyFont)

        End Sub

        ''' <summary>
        ''' Draws pairs of violet half-arrows on both sides of the fixed length to show shaft
        ''' friction, pointing the opposite way when tension is shown.
        ''' </summary>
        Sub DrawSideArrowNH(ByRef g As System.Drawing.Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As System.Drawing.Font, OptIncludeShaftFriction As Boolean, ByRef OptShowTension As Boolean)

            ' Any runtime error skips the failing statement and drawing continues.
            On Error Resume Next

            If Me.IsActive(MyStage) = False Then Exit Sub

            If OptIncludeShaftFriction = False Then Exit Sub

            Dim ArrowLength As Double

            ' This mapping always starts X from Xmin and measures Y downward from Ymax, without
            ' the ReverseX or ReverseY signs. (Xi,Yi) is the bottom of the fixed length and
            ' (Xf,Yf) its top.
            Dim Xi As Double = Xo + (Me.X - (Me.Lfree + Me.Lfix) * Cos(Me.Angle * PI / 180) - MyG.Xmin) * MyG.ScaleX
            Dim Xf As Double = Xo + (Me.X - Me.Lfree * Cos(Me.Angle * PI / 180) - MyG.Xmin) * MyG.ScaleX

            Dim Yi As Double = Yo + (MyG.Ymax - (Me.Z - (Me.Lfree + Me.Lfix) * Sin(Me.Angle * PI / 180))) * MyG.ScaleY
            Dim Yf As Double = Yo + (MyG.Ymax - (Me.Z - Me.Lfree * Sin(Me.Angle * PI / 180))) * MyG.ScaleY

            ArrowLength = Math.Sqrt((Xf - Xi) ^ 2 + (Yf - Yi) ^ 2)

            Dim Teta As Double = FindAnglefromX(Xi, Yi, Xf, Yf)
            Teta += PI

            Const MaxSpacing = 30

            ' The Integer conversion rounds, so a 95 px length gives 3 arrows (95/30≈3.17). Below
            ' 15 px, NArr is 0 and the loop below draws nothing.
            Dim NArr As Integer = ArrowLength / MaxSpacing

            Dim x0 As Double
            Dim y0 As Double

            Dim MyDside As Single = 0!
            For i = 1 To Li.Count
                MyDside = Math.Max(MyDside, MOD_3D_Project.NonHelicalSections(Li(i - 1).NonHelicalIndex).getDside())
            Next

            ' Arrows sit rout pixels either side of the axis: the widest section in pixels plus 6,
            ' kept at least 4, then halved. Example: a width of 0.5 with ConvDX=1 and sx=20 gives
            ' 10+6=16, so 8.
            Dim rout = MyDside * MyI.ConvDX * MyG.ScaleX + 6
            rout = Math.Max(rout, 4) / 2

            Dim myPen = New Pen(Color.Violet, 2)

            ' Each arrow is half the spacing but at least 5 px; 95 px with 3 arrows gives about
            ' 15.8.
            Dim Larrow = ArrowLength * 0.5 / NArr

            Dim myTeta = Teta
            ' Tension turns every arrow by PI and swaps which side gets the doMinus flag and which
            ' gets doPlus.
            If OptShowTension Then myTeta += PI

            Larrow = Math.Max(Larrow, 5)
            ' The start point is pushed one arrow length along Teta before the arrows are stepped
            ' off from it.
            Xf += Larrow * Cos(Teta)
            Yf += Larrow * Sin(Teta)

            Dim doMinus As Boolean = True
            Dim doPlus As Boolean = False
            If OptShowTension = True Then
                doMinus = False
                doPlus = True
            End If

            ' Step i moves i/NArr of the length along Teta, then places one arrow at +rout and one
            ' at -rout along the perpendicular (sin, -cos).
            For i = 1 To NArr
                x0 = Xf - ArrowLength * Cos(Teta) * i / NArr + rout * Sin(Teta)
                y0 = Yf - ArrowLength * Sin(Teta) * i / NArr - rout * Cos(Teta)
                DrawHalfLeader(g, x0, y0, Larrow, myTeta, 5, 0, " ", myPen, MyFont, doMinus)
                x0 = Xf - ArrowLength * Cos(Teta) * i / NArr - rout * Sin(Teta)
                y0 = Yf - ArrowLength * Sin(Teta) * i / NArr + rout * Cos(Teta)
                DrawHalfLeader(g, x0, y0, Larrow, myTeta, 5, 0, " ", myPen, MyFont, doPlus)

            Next


        End Sub
    End Class

End Module
