' Draws a pile's stage results on a GDI+ Graphics surface: the shaded cylinder zone between the
' helix plates with load ticks, text notes for shaft and cylinder forces, and a red outline of the
' steel-loss length. The three ControlResultDrawings routines are the entry points. They draw
' nothing unless DS.IsCalculated is set, choose tension or compression from the stress checks when
' Show_ResultControling is set, and then call DrawCylinder, the plate DrawResult methods, the
' shaft notes or the side arrows. Every routine reads the shared MyPile and MyRes state and maps
' model coordinates to pixels with the GraphSetting scales and the Xo, Yo origin. DrawCorrosion is
' not called from these entry points. Option Strict Off allows implicit narrowing such as the
' Double-to-Integer assignment of NL in DrawCylinder.
Option Strict Off
Option Explicit On
Imports System.Drawing.Drawing2D

Partial Module MOD_PileClass
    Partial Public Class Pile


        ''' <summary>
        ''' Fills the polygon bounded by the plates' two draw edges, outlines it with a dashed pen
        ''' and adds evenly spaced half-leader ticks along both edges. The compression ticks go on
        ''' the EndPt1 side and the tension ticks on the EndPt2 side. It then writes the cylinder
        ''' force, taking the tension value when OptShowInTension is set.
        ''' </summary>
        Sub DrawCylinder(ByRef g As System.Drawing.Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef MyFont As Font, ByRef SCLdraw As Double, ByVal TranLevel As Integer, ByRef OptShowInTension As Boolean)

            Dim EndPt1() As PointF
            Dim EndPt2() As PointF

            ' With Resume Next, a failing call, such as a plate index that does not exist, skips
            ' that statement instead of stopping the drawing.
            On Error Resume Next
            'draw pile outline at this stage
            If MyPile.IsActive(MyStage) = False Then Exit Sub
            ' An upper bound of 0 means only one plate, which cannot bound a cylinder.
            If MyRes.MyPlates.GetUpperBound(0) = 0 Then Exit Sub  ' WE need at least 2
            Dim TCT As Integer = MyRes.MyPlates.GetUpperBound(0)
            Dim I As Integer

            Dim pth As New GraphicsPath()
            If TCT > 0 Then
                ' A last plate flagged DoNotConsiderInCylinder is left out of the outline. The
                ' annotation routines treat that plate separately.
                If MyRes.MyPlates(TCT).DoNotConsiderInCylinder Then TCT = TCT - 1
            End If

            ReDim EndPt1(TCT)
            ReDim EndPt2(TCT)

            ' Each plate returns the two screen points of its drawn edge for this stage, filling
            ' EndPt1(I) and EndPt2(I).
            For I = 0 To TCT
                MyRes.MyPlates(I).ReturnDrawCoordinates(MyStage, MyPile, Xo, Yo, MyG, MyI, Pens.Black, EndPt1(I), EndPt2(I))
            Next
            ' The outline runs down the EndPt1 side, crosses at the last plate, returns up the
            ' EndPt2 side in reverse order and is closed back to EndPt1(0).
            pth.AddLines(EndPt1)
            pth.AddLine(EndPt1(TCT), EndPt2(TCT))
            For I = TCT - 1 To 0 Step -1
                pth.AddLine(EndPt2(I + 1), EndPt2(I))
            Next
            pth.CloseFigure()
            Dim sb As SolidBrush = New SolidBrush(Color.Orange)
            sb.Color = Color.Orange
            ' TranLevel becomes the alpha channel, so 255 gives an opaque fill and 0 an invisible
            ' one.
            sb.Color = Color.FromArgb(TranLevel, sb.Color.R, sb.Color.G, sb.Color.B)
            g.FillPath(sb, pth)
            Dim myP As New Pen(Color.OrangeRed, 2)
            myP.DashStyle = Drawing2D.DashStyle.Dash
            g.DrawPath(myP, pth)

            ' Screen points at the ends of the free length and the fixed length give the pile axis
            ' direction used for the first tick angle. Here Y is measured down from Ymax, without
            ' the ReverseX and ReverseY handling used by the other routines.
            Dim x1 = Xo + (MyPile.X - (MyPile.Lfree + MyPile.Lfix) * Math.Cos(MyPile.Angle * Math.PI / 180) - MyG.Xmin) * MyG.ScaleX
            Dim x2 = Xo + (MyPile.X - MyPile.Lfree * Math.Cos(MyPile.Angle * Math.PI / 180) - MyG.Xmin) * MyG.ScaleX
            Dim y1 = Yo + (MyG.Ymax - (MyPile.Z - ((MyPile.Lfree + MyPile.Lfix) * Math.Sin(MyPile.Angle * Math.PI / 180)))) * MyG.ScaleY
            Dim y2 = Yo + (MyG.Ymax - (MyPile.Z - (MyPile.Lfree * Math.Sin(MyPile.Angle * Math.PI / 180)))) * MyG.ScaleY

            Dim fa = FindAnglefromX(x1, y1, x2, y2)
            fa = fa + Math.PI
            Dim leaderangle = fa
            If OptShowInTension Then leaderangle += Math.PI
            ' The tick count is about one per 20 px of cylinder length, at least 1, and the tick
            ' length is half the spacing but at least 5 px. For example, dx = 100 gives NL = 5 and
            ' ll = 10, while dx = 30 gives 1.5, which rounds to NL = 2 and ll = 7.5.
            Dim dx As Double = Math.Sqrt((EndPt1(TCT).X - EndPt1(0).X) ^ 2 + (EndPt1(TCT).Y - EndPt1(0).Y) ^ 2)
            Dim NL As Integer = dx / 20
            NL = Math.Max(NL, 1)
            Dim ll = 0.5 * dx / NL
            ll = Math.Max(ll, 5)
            x2 = EndPt1(TCT).X + ll * Math.Cos(fa)
            y2 = y2 + ll * Math.Sin(fa)
            Dim DL As Double = 5
            myP.DashStyle = Drawing2D.DashStyle.Solid
            Dim DrawCompressionLines As Boolean = True
            Dim DrawTensiontLines As Boolean = False
            If OptShowInTension Then
                DrawCompressionLines = False
                DrawTensiontLines = True
            End If
            ' Walks the segments from the last plate back to the first, recomputing the tick count
            ' from each segment's own length.
            For I = TCT To 1 Step -1
                dx = Math.Sqrt((EndPt1(I).X - EndPt1(I - 1).X) ^ 2 + (EndPt1(I).Y - EndPt1(I - 1).Y) ^ 2)
                NL = dx / 20
                NL = Math.Max(NL, 1)
                fa = FindAnglefromX(EndPt1(I - 1), EndPt1(I))
                fa = fa + Math.PI
                leaderangle = fa
                leaderangle += Math.PI
                If OptShowInTension Then
                    leaderangle += Math.PI
                End If
                Dim fat = FindAnglefromX(EndPt2(I - 1), EndPt2(I))
                fat = fat + Math.PI
                Dim leaderanglet = fat
                leaderanglet += Math.PI
                If OptShowInTension Then
                    leaderanglet += Math.PI
                End If

                ' Tick J sits at fraction J/NL along the segment from plate I, shifted DL = 5 px
                ' sideways. The EndPt1 side is shifted one way and the EndPt2 side the opposite
                ' way.
                For J As Integer = 0 To NL - 1
                    x2 = EndPt1(I).X + dx * Math.Cos(fa) * J / NL - DL * Math.Sin(fa)
                    y2 = EndPt1(I).Y + dx * Math.Sin(fa) * J / NL - DL * Math.Cos(fa)
                    ' The last argument is DrawCompressionLines here and DrawTensiontLines for the
                    ' other edge, and exactly one of the two is True.
                    DrawHalfLeader(g, x2, y2, ll, leaderangle, 5, 0, " ", myP, MyFont, DrawCompressionLines)
                    x2 = EndPt2(I).X + dx * Math.Cos(fat) * J / NL + DL * Math.Sin(fat)
                    y2 = EndPt2(I).Y + dx * Math.Sin(fat) * J / NL + DL * Math.Cos(fat)
                    DrawHalfLeader(g, x2, y2, ll, leaderanglet, 5, 0, " ", myP, MyFont, DrawTensiontLines)
                Next
            Next
            ' The compression force is rounded to 2 decimals and replaced by the tension value
            ' when OptShowInTension is set.
            Dim TT As String = "Fcylinder = " & System.Math.Round(MyRes.FXcylinderGEO(MyStage), 2) & " " & GeneralInfo().UnitF
            If OptShowInTension Then
                TT = "Fcylinder = " & System.Math.Round(MyRes.FXcylinderGEO_Tension(MyStage), 2) & " " & GeneralInfo().UnitF
            End If
            ' The label sits 10 px right of and 5 px above the midpoint of the EndPt2 edge.
            x2 = (EndPt2(TCT).X + EndPt2(0).X) / 2 + 10
            y2 = (EndPt2(TCT).Y + EndPt2(0).Y) / 2 - 5
            g.DrawString(TT, MyFont, Brushes.Black, x2, y2)
            sb.Dispose()
            myP.Dispose()
            pth.Dispose()


        End Sub

        ''' <summary>
        ''' Writes the shaft force note for a non-helical pile beside the midpoint of the
        ''' free-length segment, pushed clear of the widest shaft section. Nothing is drawn when the
        ''' force rounds to zero or less at 3 decimals.
        ''' </summary>
        Sub DrawShaftCapNoteGEOnh(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef MyFont As Font, ByRef SCLdraw As Double, ByVal TranLevel As Integer, ByRef OptShowInTension As Boolean,
                                ByRef MyTB As Helical_Anchor, ByVal OptShowCylinderB As Boolean)

            Dim EndPtS As Point
            Dim EndPtL As Point
            ' Both branches read FXshaftGEO, so the tension flag does not change the value shown.
            Dim Fshaft As Double = MyRes.FXshaftGEO(MyN)
            If OptShowInTension Then
                Fshaft = MyRes.FXshaftGEO(MyN)
            End If

            If Math.Round(Fshaft, 3) <= 0 Then Exit Sub
            Dim PenS As New System.Drawing.Pen(Color.DimGray)
            Dim DrawBrush As New Drawing.SolidBrush(Color.Black)

            Dim I As Integer

            Dim ScaleX As Double
            Dim ScaleY As Double
            Dim ofsetX As Double
            Dim ofsetY As Double
            Dim reverseconstant1 As Double
            Dim reverseconstant2 As Double
            ScaleX = MyG.ScaleX
            ScaleY = MyG.ScaleY

            ' A reversed axis measures from the maximum with a negated scale. For example, with
            ' Xmin = 0, Xmax = 10, X = 3 and ScaleX = 20, the normal case gives 60 px and the
            ' reversed case gives (3 - 10) * -1 * 20 = 140 px.
            If Not MyG.ReverseX Then
                reverseconstant1 = 1
                ofsetX = MyG.Xmin
            Else
                reverseconstant1 = -1
                ofsetX = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                reverseconstant2 = 1
                ofsetY = MyG.Ymin
            Else
                reverseconstant2 = -1
                ofsetY = MyG.Ymax
            End If


            ' EndPtL is the end of the free length along the pile angle, and EndPtS starts at the
            ' pile head.
            EndPtL.X = CInt(Xo + (MyPile.X - MyPile.Lfree * Math.Cos(MyPile.Angle * Math.PI / 180) - ofsetX) * reverseconstant1 * ScaleX)
            EndPtL.Y = CInt(Yo + (MyPile.Z - MyPile.Lfree * Math.Sin(MyPile.Angle * Math.PI / 180) - ofsetY) * reverseconstant2 * ScaleY)
            EndPtS.X = CInt(Xo + (MyPile.X - ofsetX) * reverseconstant1 * ScaleX)
            EndPtS.Y = CInt(Yo + (MyPile.Z - ofsetY) * reverseconstant2 * ScaleY)
            ' The note is anchored at the midpoint of the free length, 5 px above it.
            EndPtS.X = (EndPtS.X + EndPtL.X) / 2
            EndPtS.Y = (EndPtS.Y + EndPtL.Y) / 2 - 5

            Dim TT As String
            Dim Dmax As Double = 0
            ' Takes the largest getDside over the pile's sections. With no sections, Dmax stays 0
            ' and the width falls back to the 2 px minimum.
            For I = 1 To MyPile.Li.Count
                Dmax = Math.Max(Dmax, CDbl(NonHelicalSections(MyPile.Li(I - 1).NonHelicalIndex).getDside))
            Next
            ' Converts that width to pixels with ConvDX and ScaleX, then moves the text right by
            ' half the width plus 10 px.
            Dim lineHT As Integer = Math.Max(Dmax * MyI.ConvDX * ScaleX, 2)
            EndPtS.X = EndPtS.X + lineHT / 2 + 10

            TT = "Fshaft= " & System.Math.Round(Fshaft, Project3D.GeneralInfo.RoundF) & GeneralInfo().UnitF
            g.DrawString(TT, MyFont, Drawing.Brushes.Black, EndPtS.X, EndPtS.Y)
            PenS.Dispose()
            DrawBrush.Dispose()


        End Sub


        ''' <summary>
        ''' Writes the shaft force note for a helical pile. The note is centred between the end of
        ''' the free length and the deepest plate counted in the cylinder, and offset clear of the
        ''' wider of the plate and the grout shaft.
        ''' </summary>
        Sub DrawShaftCapNoteGEO(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef MyFont As Font, ByRef SCLdraw As Double, ByVal TranLevel As Integer, ByRef OptShowInTension As Boolean,
                                ByRef MyTB As Helical_Anchor, ByVal OptShowCylinderB As Boolean)

            Dim EndPtS As Point
            Dim EndPtL As Point
            Dim Fshaft As Double
            ' The cylinder-method shaft force is used when the cylinder is shown, with its tension
            ' variant when OptShowInTension is set. Otherwise FXshaftGEO is used for both
            ' directions.
            If OptShowCylinderB Then
                Fshaft = MyRes.FXshaftCylinderGEO(MyN)
                If OptShowInTension Then
                    Fshaft = MyRes.FXshaftCylinderGEOtension(MyN)
                End If
            Else
                Fshaft = MyRes.FXshaftGEO(MyN)
                If OptShowInTension Then
                    Fshaft = MyRes.FXshaftGEO(MyN)
                End If
            End If

            If Math.Round(Fshaft, 3) <= 0 Then Exit Sub
            Dim PenS As New System.Drawing.Pen(Color.DimGray)
            Dim DrawBrush As New Drawing.SolidBrush(Color.Black)

            Dim ScaleX As Double
            Dim ScaleY As Double
            Dim ofsetX As Double
            Dim ofsetY As Double
            Dim reverseconstant1 As Double
            Dim reverseconstant2 As Double
            ScaleX = MyG.ScaleX
            ScaleY = MyG.ScaleY

            If Not MyG.ReverseX Then
                reverseconstant1 = 1
                ofsetX = MyG.Xmin
            Else
                reverseconstant1 = -1
                ofsetX = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                reverseconstant2 = 1
                ofsetY = MyG.Ymin
            Else
                reverseconstant2 = -1
                ofsetY = MyG.Ymax
            End If


            EndPtL.X = CInt(Xo + (MyPile.X - MyPile.Lfree * Math.Cos(MyPile.Angle * Math.PI / 180) - ofsetX) * reverseconstant1 * ScaleX)
            EndPtL.Y = CInt(Yo + (MyPile.Z - MyPile.Lfree * Math.Sin(MyPile.Angle * Math.PI / 180) - ofsetY) * reverseconstant2 * ScaleY)

            ' Skips a last plate excluded from the cylinder, but only when another plate remains,
            ' so N never drops below 0.
            Dim N As Integer = MyRes.MyPlates.GetUpperBound(0)
            If MyRes.MyPlates(N).DoNotConsiderInCylinder AndAlso N > 0 Then
                N = N - 1
            End If
            EndPtS.X = CInt(Xo + (MyRes.MyPlates(N).X - ofsetX) * reverseconstant1 * ScaleX)
            EndPtS.Y = CInt(Yo + (MyRes.MyPlates(N).Z - ofsetY) * reverseconstant2 * ScaleY)

            EndPtS.X = (EndPtS.X + EndPtL.X) / 2
            EndPtS.Y = (EndPtS.Y + EndPtL.Y) / 2 - 5

            Dim TT As String
            ' The horizontal offset uses the larger pixel width of MyTB.Dp and the shaft grout
            ' diameter, with the first at least 2 px.
            Dim lineHT As Integer = Math.Max(MyTB.Dp * MyI.ConvDX * ScaleX, 2)
            Dim Hshaft = CInt(MyPile.ShaftGroutDiameter * MyI.ConvDX * ScaleX)
            EndPtS.X = EndPtS.X + Math.Max(lineHT, Hshaft) / 2 + 10

            TT = "Fshaft= " & System.Math.Round(Fshaft, Project3D.GeneralInfo.RoundF) & GeneralInfo().UnitF
            g.DrawString(TT, MyFont, Drawing.Brushes.Black, EndPtS.X, EndPtS.Y)
            PenS.Dispose()
            DrawBrush.Dispose()


        End Sub

        ''' <summary>
        ''' Outlines in red dash-dot the band of the pile from its head to the end of the fixed
        ''' length, at the pixel width of MyTB.Dp. It draws only when the pile is active, the stage
        ''' has results and TlossSteel for the stage is positive.
        ''' </summary>
        Sub DrawCorrosion(ByRef g As System.Drawing.Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting,
                        ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font)

            Dim EndPtS As Point
            Dim EndPtL As Point

            Dim EndPtCT As Point

            If MyPile.IsActive(MyStage) AndAlso MyRes.ResultsExist(MyStage) Then
                If MyRes.TlossSteel(MyStage) <= 0 Then Exit Sub
                Dim PenS As New System.Drawing.Pen(Color.DimGray)
                Dim DrawBrush As New Drawing.SolidBrush(Color.Black)

                Dim ScaleX As Double
                Dim ScaleY As Double
                Dim ofsetX As Double
                Dim ofsetY As Double
                Dim reverseconstant1 As Double
                Dim reverseconstant2 As Double
                ScaleX = MyG.ScaleX
                ScaleY = MyG.ScaleY

                If Not MyG.ReverseX Then
                    reverseconstant1 = 1
                    ofsetX = MyG.Xmin
                Else
                    reverseconstant1 = -1
                    ofsetX = MyG.Xmax
                End If
                If Not MyG.ReverseY Then
                    reverseconstant2 = 1
                    ofsetY = MyG.Ymin
                Else
                    reverseconstant2 = -1
                    ofsetY = MyG.Ymax
                End If

                EndPtS.X = CInt(Xo + (MyPile.X - ofsetX) * reverseconstant1 * ScaleX)
                EndPtS.Y = CInt(Yo + (MyPile.Z - ofsetY) * reverseconstant2 * ScaleY)
                EndPtL.X = CInt(Xo + (MyPile.X - MyPile.Lfree * Math.Cos(MyPile.Angle * Math.PI / 180) - ofsetX) * reverseconstant1 * ScaleX)
                EndPtL.Y = CInt(Yo + (MyPile.Z - MyPile.Lfree * Math.Sin(MyPile.Angle * Math.PI / 180) - ofsetY) * reverseconstant2 * ScaleY)
                ' EndPtCT is the end of the free plus fixed length, the far end of the outline.
                EndPtCT.X = CInt(Xo + (MyPile.X - (MyPile.Lfree + MyPile.Lfix) * Math.Cos(MyPile.Angle * Math.PI / 180) - ofsetX) * reverseconstant1 * ScaleX)
                EndPtCT.Y = CInt(Yo + (MyPile.Z - (MyPile.Lfree + MyPile.Lfix) * Math.Sin(MyPile.Angle * Math.PI / 180) - ofsetY) * reverseconstant2 * ScaleY)


                ' The width is at least 2 px so a thin pile still shows a visible band.
                Dim lineHT As Integer = Math.Max(MyTB.Dp * MyI.ConvDX * ScaleX, 2)
                Dim Hshaft = CInt(MyPile.ShaftGroutDiameter * MyI.ConvDX * ScaleX)

                Dim pth As New GraphicsPath()

                PenS.DashStyle = Drawing2D.DashStyle.DashDot
                PenS.Color = Color.Red
                PenS.Width = 1
                ' Transparency changes only the pen's alpha and keeps its red colour.
                If ShowTransparentB Then


                    PenS.Color = Color.FromArgb(TranLevel, PenS.Color.R, PenS.Color.G, PenS.Color.B)
                End If

                Dim pt0, pt1, pt2, pt3, pt4, pt5 As PointF

                ' Each corner is offset half the width across the pile axis using sin and cos of
                ' the pile angle. At 90 degrees the offset is purely horizontal, and at 0 degrees
                ' purely vertical.
                pt2.X = EndPtS.X - lineHT * Math.Sin(MyPile.Angle * Math.PI / 180) / 2
                pt2.Y = EndPtS.Y - lineHT * Math.Cos(MyPile.Angle * Math.PI / 180) / 2
                pt3.X = EndPtS.X + lineHT * Math.Sin(MyPile.Angle * Math.PI / 180) / 2
                pt3.Y = EndPtS.Y + lineHT * Math.Cos(MyPile.Angle * Math.PI / 180) / 2
                pt0.X = EndPtL.X - lineHT * Math.Sin(MyPile.Angle * Math.PI / 180) / 2
                pt0.Y = EndPtL.Y - lineHT * Math.Cos(MyPile.Angle * Math.PI / 180) / 2
                pt1.X = EndPtL.X + lineHT * Math.Sin(MyPile.Angle * Math.PI / 180) / 2
                pt1.Y = EndPtL.Y + lineHT * Math.Cos(MyPile.Angle * Math.PI / 180) / 2
                pt4.X = EndPtCT.X - lineHT * Math.Sin(MyPile.Angle * Math.PI / 180) / 2
                pt4.Y = EndPtCT.Y - lineHT * Math.Cos(MyPile.Angle * Math.PI / 180) / 2
                pt5.X = EndPtCT.X + lineHT * Math.Sin(MyPile.Angle * Math.PI / 180) / 2
                pt5.Y = EndPtCT.Y + lineHT * Math.Cos(MyPile.Angle * Math.PI / 180) / 2

                ' The path joins the head edge pt2-pt3 to the far edge pt5-pt4 and is closed,
                ' giving a four-sided outline.
                pth.AddLine(pt2, pt3)
                pth.AddLine(pt3, pt5)
                pth.AddLine(pt5, pt4)
                pth.CloseFigure()
                g.DrawPath(PenS, pth)
                PenS.Dispose()
                DrawBrush.Dispose()
                pth.Dispose()


            End If
        End Sub

        ''' <summary>
        ''' For non-helical piles, decides the load direction and writes only the shaft force note.
        ''' The cylinder flag passed on stays False, so the shaft note never uses the
        ''' cylinder-method force.
        ''' </summary>
        Sub ControlResultDrawingsCylinderNH(ByRef g As System.Drawing.Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation _
                                        , ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As Font, ByRef SCLdraw As Double, ByRef DS As DesignSection,
                                        ByRef Show_ResultTensionB As Boolean, ByRef Show_ResultCylinderB As Boolean, ByRef Show_ResultPlatesB As Boolean)

            ' ResultsExist is an array indexed by stage, so a Nothing array means no analysis has
            ' run.
            If MyRes.ResultsExist Is Nothing Then
                Exit Sub
            End If

            ' OptShowCylinder actually carries the tension choice: it starts from the user's
            ' tension option and is passed on as OptShowInTension.
            Dim OptShowCylinder As Boolean = Show_ResultTensionB
            Dim showx = True
            Dim OptShowCylinderB As Boolean
            If DS.IsCalculated Then
                If MyRes.ResultsExist.GetUpperBound(0) < MyStage Then
                    Exit Sub
                End If
                If MyRes.ResultsExist(MyStage) Then
                    OptShowCylinderB = False

                    If Show_ResultControling Then


                        ' In controlling mode the direction with the higher stress check governs,
                        ' and a tie goes to compression.
                        If MyRes.StressCheckGEOcomp(MyStage) >= MyRes.StressCheckGEOtension(MyStage) Then
                            OptShowCylinder = False
                        Else
                            OptShowCylinder = True
                        End If

                    End If

                End If


                If showx Then
                    If (DS.IsCalculated <> False) And (MyRes.ResultsExist(MyStage) <> False) Then
                        ' Helical piles get the plate-based shaft note and others the
                        ' section-based note.
                        If IsHelical() Then


                            DrawShaftCapNoteGEO(g, MyStage, Xo, Yo, MyG, MyI, MyFont, SCLdraw, TranLevel, OptShowCylinder, MyTB, OptShowCylinderB)
                        Else
                            DrawShaftCapNoteGEOnh(g, MyStage, Xo, Yo, MyG, MyI, MyFont, SCLdraw, TranLevel, OptShowCylinder, MyTB, OptShowCylinderB)

                        End If
                    End If

                End If
            End If


        End Sub

        ''' <summary>
        ''' Chooses the load direction and whether the cylinder or the individual plates govern,
        ''' then draws the chosen result, its plate labels and the shaft force note. Without results
        ''' for the stage, both display flags stay False and nothing is drawn.
        ''' </summary>
        Sub ControlResultDrawingsCylinder(ByRef g As System.Drawing.Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation _
                                         , ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As Font, ByRef SCLdraw As Double, ByRef DS As DesignSection,
                                           ByRef Show_ResultTensionB As Boolean, ByRef Show_ResultCylinderB As Boolean, ByRef Show_ResultPlatesB As Boolean)

            Dim ShowSignificantPremeterB As Boolean = True

            If MyRes.ResultsExist Is Nothing Then
                Exit Sub
            End If
            ' As with the other routines, OptShowCylinder is the tension flag, and optInTension is
            ' always True, so the check below only confirms tension.
            Dim OptShowCylinder As Boolean = Show_ResultTensionB
            Dim optInTension As Boolean = True

            Dim OptShowCylinderB As Boolean
            Dim OptShowindividualPs As Boolean
            If DS.IsCalculated Then
                ' Guards against a stage index beyond the results array before it is read.
                If MyRes.ResultsExist.GetUpperBound(0) < MyStage Then
                    Exit Sub
                End If
                If (DS.IsCalculated <> False) And (MyRes.ResultsExist(MyStage) <> False) Then

                    OptShowCylinderB = Show_ResultCylinderB
                    OptShowindividualPs = Show_ResultPlatesB
                    ' Without controlling mode the user's cylinder and plate options are used as
                    ' given. With it, both are overwritten so exactly one of them is True.
                    If Show_ResultControling Then


                        If MyRes.StressCheckGEOcomp(MyStage) >= MyRes.StressCheckGEOtension(MyStage) Then
                            OptShowCylinder = False
                        Else
                            OptShowCylinder = True
                        End If

                        If OptShowCylinder Then
                            If OptShowCylinder = optInTension Then
                                ' The method with the smaller capacity governs. For example, a
                                ' cylinder at 120 and individual plates at 150 shows the cylinder,
                                ' and equal values show the plates.
                                If MyRes.FXcylinderMethod_Tension(MyStage) < MyRes.FXindividualPlateTension(MyStage) Then
                                    OptShowCylinderB = True

                                    OptShowindividualPs = False
                                Else
                                    OptShowCylinderB = False
                                    OptShowindividualPs = True
                                End If

                            End If
                        Else
                            ' The same comparison uses the compression capacities when compression
                            ' governs.
                            If MyRes.FXcylinderMethod(MyStage) < MyRes.FXindividualPlate(MyStage) Then
                                OptShowCylinderB = True

                                OptShowindividualPs = False
                            Else
                                OptShowCylinderB = False
                                OptShowindividualPs = True
                            End If


                        End If
                    End If

                End If

                ' The shaded cylinder is drawn only for helical piles, though the plate labels
                ' below are still drawn for other piles.
                If OptShowCylinderB Then
                    If IsHelical() Then
                        DrawCylinder(g, MyStage, Xo, Yo, MyG, MyI, MyFont, SCLdraw, TranLevel, OptShowCylinder)
                    End If
                End If
                ' Individual plates take priority, and every plate draws its own result.
                If OptShowindividualPs Then
                    Dim N As Integer = 0
                    For N = 0 To MyRes.MyPlates.GetUpperBound(0)
                        With MyRes.MyPlates(N)
                            .DrawResult(MyStage, g, MyPile, Xo, Yo, MyG, MyI, Pens.Red, SCLdraw, 0, OptShowCylinder, False, MyFont)
                        End With
                    Next
                ElseIf OptShowCylinderB Then
                    ' In cylinder mode a single plate is labelled: the last plate counted in the
                    ' cylinder for tension, the first plate for compression. An excluded last
                    ' plate is labelled as well.
                    Dim n0 = MyRes.MyPlates.GetUpperBound(0)
                    Dim n00 As Integer = -1
                    If MyRes.MyPlates(n0).DoNotConsiderInCylinder Then
                        n00 = n0
                        n0 = n0 - 1
                    End If
                    Dim N As Integer
                    If OptShowCylinder Then
                        N = n0
                    Else
                        N = 0
                    End If


                    With MyRes.MyPlates(N)
                        .DrawResult(MyStage, g, MyPile, Xo, Yo, MyG, MyI, Pens.Red, SCLdraw, 0, OptShowCylinder, False, MyFont)
                    End With

                    If n00 >= 0 Then
                        With MyRes.MyPlates(n00)
                            .DrawResult(MyStage, g, MyPile, Xo, Yo, MyG, MyI, Pens.Red, SCLdraw, 0, OptShowCylinder, False, MyFont)
                        End With
                    End If
                End If

                If ShowSignificantPremeterB Then

                    ' The shaft note is added only when one of the two results was shown.
                    If (DS.IsCalculated <> False) And (MyRes.ResultsExist(MyStage) <> False) And (OptShowindividualPs Or OptShowCylinderB) Then
                        If IsHelical() Then
                            DrawShaftCapNoteGEO(g, MyStage, Xo, Yo, MyG, MyI, MyFont, SCLdraw, TranLevel, OptShowCylinder, MyTB, OptShowCylinderB)

                        Else
                            DrawShaftCapNoteGEOnh(g, MyStage, Xo, Yo, MyG, MyI, MyFont, SCLdraw, TranLevel, OptShowCylinder, MyTB, OptShowCylinderB)

                        End If
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' Draws the tip plate result and the side arrows for a non-helical pile. Unlike the other
        ''' entry points, the side arrows are drawn whenever the design is calculated, even if the
        ''' stage has no results.
        ''' </summary>
        Sub ControlResultDrawingsPlatesNH(ByRef g As System.Drawing.Graphics, ByVal MyTB As Helical_Anchor, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation _
                                          , ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As Font, ByRef SCLdraw As Double, ByRef DS As DesignSection,
                                           ByRef Show_ResultTensionB As Boolean, ByRef Show_ResultCylinderB As Boolean, ByRef Show_ResultPlatesB As Boolean)

            Dim ShowSignificantPremeterB As Boolean = True

            ' OptShowCylinder is the tension flag, as in the other routines.
            Dim OptShowCylinder As Boolean = Show_ResultTensionB

            ' The results array is indexed here without a Nothing check, so this routine assumes
            ' results have been allocated.
            If DS.IsCalculated Then
                If MyRes.ResultsExist.GetUpperBound(0) < MyStage Then
                    Exit Sub
                End If

                If (DS.IsCalculated <> False) And (MyRes.ResultsExist(MyStage) <> False) Then


                    If Show_ResultControling Then


                        ' In controlling mode the higher stress check picks the direction, and a
                        ' tie goes to compression.
                        If MyRes.StressCheckGEOcomp(MyStage) >= MyRes.StressCheckGEOtension(MyStage) Then
                            OptShowCylinder = False
                        Else
                            OptShowCylinder = True
                        End If

                    End If
                End If


                If (DS.IsCalculated <> False) And (MyRes.ResultsExist(MyStage) <> False) Then
                    ' The tip plate result is drawn only in compression and only when its capacity
                    ' for the stage is positive.
                    If MyRes.MyTipPlate.CAPGEO(MyStage) > 0 And (OptShowCylinder = False) Then
                        MyRes.MyTipPlate.DrawResult(MyStage, g, MyPile, Xo, Yo, MyG, MyI, Pens.OrangeRed, SCLdraw, 0, False, True, MyFont)
                    End If
                End If


                ' The cylinder flag is always False here, so the side arrows never use cylinder
                ' values.
                Dim OptShowCylinderB As Boolean
                OptShowCylinderB = False



                If ShowSignificantPremeterB Then

                    ' The arrow routine is picked by pile type, and the stage's
                    ' IncludeShaftFriction setting is passed through.
                    If IsHelical() Then
                        MyPile.DrawSideArrow(g, MyTB, MyStage, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, OptShowCylinderB, MyFont, DS.Stages(MyStage).HelicalSettings.IncludeShaftFriction, OptShowCylinder)
                    Else
                        MyPile.DrawSideArrowNH(g, MyTB, MyStage, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, OptShowCylinderB, MyFont, DS.Stages(MyStage).HelicalSettings.IncludeShaftFriction, OptShowCylinder)
                    End If
                End If

            End If
        End Sub
    End Class



End Module
