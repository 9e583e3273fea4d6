' Draws tieback and strut supports of a design section onto a GDI+ Graphics surface as a 2D view.
' DrawSupportElements walks the support list and hands each element to its own Draw method.
' DrawTieback, DrawSupportStressCheck and DrawStrut each convert model coordinates to pixels from
' the GraphSetting scale, a pixel origin and axis-reversal flags, then draw layered lines,
' dimensions and text labels (prestress per spacing, GEO/STR check values). Module-level flags
' such as OptionDrawPaperStyle, Show_MinMax, Show_Envelopes and Show_GlobalEnvelopes decide what
' appears. Each routine creates its own pen and brush and disposes them before returning.
Imports System.Drawing.Drawing2D

Imports Clipper2Lib
Imports System.Drawing.Text
Partial Module MOD_DrawDeepEX2D

    Partial Public Class DrawDeepEX2D


        Public Shared Sub DrawSupportElements(ByRef g As Graphics, ByRef MySP As List(Of SupportElement), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal SCLLOAD As Double, ByRef StageCur As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection, ByRef OptShowAtExactX As Boolean, ByRef OptShowTiebackDimB As Boolean, ByRef p3 As Project3D_Deep)

            ' An empty list returns before any drawing state is touched.
            If MySP.Count = 0 Then Exit Sub


            ' The alpha passed down is never below ShowTransparentMinSupports, so a very low
            ' transparency setting still leaves supports visible.
            Dim tLevel As Double = Math.Max(ShowTransparentMinSupports, CDbl(TranLevel1))

            Dim I As Integer
            For I = 0 To MySP.Count - 1
                ' Paper style fixes the alpha at 150 and skips supports not active in the current
                ' stage; otherwise inactive supports are still passed to Draw.
                If OptionDrawPaperStyle Then
                    tLevel = 150
                    If MySP(I).IsActive(StageCur) = False Then Continue For
                End If
                ' Each element decides its own look for the stage; MyXo and MyYo are the pixel
                ' origin that the drawing routines below add to every mapped coordinate.
                MySP(I).Draw(g, MyG, MyXo, MyYo, StageCur, MyI, ShowTransparentB, tLevel, ShowStressCheckB, ResultOptionB, MyFont, DS, OptShowTiebackDimB, p3, SCLLOAD)
            Next

        End Sub


        ''' <summary>
        ''' Draws one tieback as three segments: a bonded zone from the end of the free length to
        ''' the end of Lfree+Lfix, a strand line from that far end back to the head, and optional
        ''' dimensions and labels. The direction runs from the head toward decreasing X and Z by cos
        ''' and sin of Angle; for Angle 30 and Lfree 10 the free end lies 8.66 back in X and 5 lower
        ''' in Z.
        ''' </summary>
        Public Shared Sub DrawTieback(ByRef g As Graphics, ByVal MySP As Support, ByVal MyTB As Tieback, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef OptShowDimsB As Boolean, ByRef DS As DesignSection)


            Dim X1 As Integer
            Dim X2 As Integer
            Dim Y1 As Integer
            Dim Y2 As Integer
            Dim Y2I As Integer
            Dim X2I As Integer
            Dim sText As String
            Dim MyPen As New Pen(Color.DimGray)
            Dim LocX As Single
            Dim LocY As Single
            Dim MyB As New SolidBrush(Color.Black)


            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY

            Dim kAxX, kAxY As Integer

            Dim MinX As Double
            Dim MinY As Double

            ' With ReverseX the distance is measured from Xmax and negated, so larger X moves
            ' left. Example: Xo 10, ScaleX 5, Xmin 0, Xmax 100, X 20 gives 10+20*5=110 normally
            ' and 10+(20-100)*-1*5=410 reversed.
            If MyG.ReverseX = False Then
                kAxX = 1
                MinX = MyG.Xmin
            Else
                kAxX = -1
                MinX = MyG.Xmax
            End If

            ' Same mapping for Z; because screen Y grows downward, ReverseY places higher Z nearer
            ' the top of the image.
            If MyG.ReverseY = False Then
                kAxY = 1
                MinY = MyG.Ymin
            Else
                kAxY = -1
                MinY = MyG.Ymax
            End If

            ' Pixel position of the support head on the wall.
            X1 = CInt(Xo + (MySP.X - MinX) * kAxX * ScaleX)
            Y1 = CInt(Yo + (MySP.Z - MinY) * kAxY * ScaleY)

            ' End of the free length, where the bonded zone starts.
            X2 = CInt(Xo + (MySP.X - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) - MinX) * kAxX * ScaleX)
            Y2 = CInt(Yo + (MySP.Z - MySP.Lfree * Math.Sin(MySP.Angle * Math.PI / 180) - MinY) * kAxY * ScaleY)
            ' End of the bonded zone, Lfree+Lfix from the head along the same direction.
            X2I = CInt(Xo + (MySP.X - (MySP.Lfree + MySP.Lfix) * Math.Cos(MySP.Angle * Math.PI / 180) - MinX) * kAxX * ScaleX)
            Y2I = CInt(Yo + (MySP.Z - (MySP.Lfree + MySP.Lfix) * Math.Sin(MySP.Angle * Math.PI / 180) - MinY) * kAxY * ScaleY)
            MyPen.Color = Color.DimGray
            MyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
            MyPen.Width = 6
            ' For an active support a wide black line is drawn first, then the same segment is
            ' redrawn 2 px narrower in FixColor, leaving a 1 px black border on each side.
            If MySP.IsActive(MyStage) Then
                MyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                MyPen.Color = Color.Black
                MyPen.Width = 8
                If OptionDrawPaperStyle Then MyPen.Width = 4

                ' The bonded zone is at least as wide on screen as its scaled diameter
                ' Dfix*ConvDX*ScaleX.
                MyPen.Width = Math.Max(MyPen.Width, MyTB.Dfix * MyI.ConvDX * ScaleX)

                If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                g.DrawLine(MyPen, X2I, Y2I, X2, Y2)
                MyPen.Color = MyTB.FixColor
                MyPen.Width = MyPen.Width - 2
            End If

            ' Alpha is reapplied because FixColor replaced the colour set above; for inactive
            ' supports this makes the dashed line transparent too.
            If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)

            ' For an active support the stress colour (component 2) replaces FixColor; any
            ' exception from SupportStressColor is discarded and the previous colour is kept.
            Try
                If ShowStressCheckB And MySP.IsActive(MyStage) Then MyPen.Color = SupportStressColor(MySP, MyStage, 2, ResultOptionB)
            Catch ex As Exception

            End Try
            ' This draws the inner bonded zone when active, or the whole dashed zone when
            ' inactive.
            g.DrawLine(MyPen, X2I, Y2I, X2, Y2)


            ' The strand line is 2 px wide, or for Type 3 or 4 as wide as the scaled strand
            ' diameter if that is larger.
            MyPen.Width = 2

            If MyTB.Type = 3 Or MyTB.Type = 4 Then MyPen.Width = Math.Max(MyPen.Width, MyTB.Dstrand * MyI.ConvDX * ScaleX)

            MyPen.Color = Color.DimGray
            If MySP.IsActive(MyStage) Then MyPen.Color = MyTB.StrandColor

            If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
            If MySP.IsActive(MyStage) And ShowStressCheckB Then MyPen.Color = SupportStressColor(MySP, MyStage, 1, ResultOptionB)
            ' Drawn from the bonded end to the head, so it lies over the bonded zone and covers
            ' the free length as well.
            g.DrawLine(MyPen, X2I, Y2I, X1, Y1)


            Dim TLim As Integer


            ' Dimensions only appear for active supports with a negative WallIndexEnd. The offset
            ' is half the strand pen plus 6 px, negated to place it on the other side; a 2 px pen
            ' gives CInt(7) and then -7.
            If OptShowDimsB And MySP.IsActive(MyStage) And MySP.WallIndexEnd < 0 Then
                TLim = CInt(MyPen.Width / 2 + 6)
                ' The label is the length rounded to one decimal plus the length unit, for example
                ' Lfix 6.04 gives "6" followed by UnitL.
                Dim StL As String = CStr(Math.Round(MySP.Lfix, 1)) + MyI.UnitL

                TLim = CInt(TLim * -1)

                If MySP.Lfix > 0 Then
                    ' The endpoints are passed in order of increasing pixel X, whatever the angle
                    ' or axis reversal.
                    If X2I < X2 Then
                        DrawDimension(g, X2I, Y2I, X2, Y2, 3, TLim, StL, Color.Red, MyFontSmall, Pens.Red, True)
                    Else
                        DrawDimension(g, X2, Y2, X2I, Y2I, 3, TLim, StL, Color.Red, MyFontSmall, Pens.Red, True)
                    End If
                End If

                If MySP.Lfree > 0 Then
                    StL = CStr(Math.Round(MySP.Lfree, 1)) + MyI.UnitL

                    If X2 < X1 Then
                        DrawDimension(g, X2, Y2, X1, Y1, 3, TLim, StL, Color.Red, MyFontSmall, Pens.Red, True)
                    Else
                        DrawDimension(g, X1, Y1, X2, Y2, 3, TLim, StL, Color.Red, MyFontSmall, Pens.Red, True)
                    End If

                End If

            End If

            ' The prestress label is force per unit spacing S. For ShapeType 3, or when DS is
            ' Nothing, it is also multiplied by cos(AnglePlane): Prestress 300, S 2, AnglePlane 60
            ' gives 0.5*300/2=75. The value is rounded to a whole number.
            If MySP.IsPrestressed(MyStage) And MySP.IsActive(MyStage) Then


                If DS IsNot Nothing Then
                    If DS.ShapeType <> 3 Then
                        sText = "p " + CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) + " " + MyI.UnitF + "/" + MyI.UnitL
                    Else
                        sText = "p " + CStr(Math.Round(Math.Cos(MySP.AnglePlane * Math.PI / 180) * MySP.Prestress(MyStage) / MySP.S)) + " " + MyI.UnitF + "/" + MyI.UnitL
                    End If
                Else
                    sText = "p " + CStr(Math.Round(Math.Cos(MySP.AnglePlane * Math.PI / 180) * MySP.Prestress(MyStage) / MySP.S)) + " " + MyI.UnitF + "/" + MyI.UnitL
                End If

                ' The text is roughly centred on the bonded zone by shifting left 5 px per
                ' character (a 12-character label moves 60 px) and up 6 px.
                LocX = CSng((X2I + X2) / 2 - sText.Length * 5)
                LocY = CSng((Y2I + Y2) / 2 - 6)
                g.DrawString(sText, MyFont, MyB, LocX, LocY)
            End If

            ' Later assignments win: the global envelope overrides the envelope, which overrides
            ' the per-stage value.
            If MySP.IsActive(MyStage) And ShowStressCheckB And Show_MinMax Then

                Dim sText1 As String
                Dim sText2 As String
                sText1 = CStr(Math.Round(MySP.StressCheckGEO(MyStage), 3))
                If Show_Envelopes Then sText1 = CStr(Math.Round(MySP.StressCheckMaxGEO, 3))
                If Show_GlobalEnvelopes Then sText1 = CStr(Math.Round(MySP.StressCheckMaxGEOGlobal, 3))
                sText1 = "GEO= " + sText1


                sText2 = CStr(Math.Round(MySP.StressCheckSTR(MyStage), 3))
                If Show_Envelopes Then sText2 = CStr(Math.Round(MySP.StressCheckMaxSTR, 3))
                If Show_GlobalEnvelopes Then sText2 = CStr(Math.Round(MySP.StressCheckMaxSTRGlobal, 3))
                sText2 = "STR= " + sText2

                sText = sText1 + vbCrLf + sText2
                Dim K As Double
                ' K is the sign of cos(Angle) clamped to 0 or 1. When cos is positive the two-line
                ' label is moved left by its full width, ending at the bonded end; otherwise it
                ' starts there. Angle 15 gives K 1, Angle 165 gives -1 and then 0.
                K = Math.Cos(MySP.Angle * Math.PI / 180) / Math.Abs(Math.Cos(MySP.Angle * Math.PI / 180))
                If K < 0 Then K = 0

                ' The text is measured with a 200 px layout width, so longer lines wrap at that
                ' width, and it is centred vertically on the bonded end.
                LocX = CSng(X2I - g.MeasureString(sText, MyFont, 200).ToSize.Width * K)
                LocY = CSng(Y2I - 0.5 * g.MeasureString(sText, MyFont, 200).ToSize.Height)
                g.DrawString(sText, MyFont, MyB, LocX, LocY)

            End If

            ' The pen and brush were created here, so they are released here.
            MyPen.Dispose()
            MyB.Dispose()

        End Sub

        ''' <summary>
        ''' Uses the same tieback geometry as DrawTieback but draws only the prestress and GEO/STR
        ''' labels, with no lines. DS must not be Nothing for an active prestressed support, because
        ''' its ShapeType is read directly.
        ''' </summary>
        Public Shared Sub DrawSupportStressCheck(ByRef g As Graphics, ByRef MySP As Support, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef OptShowDimsB As Boolean, ByRef DS As DesignSection)


            Dim X1 As Integer
            Dim X2 As Integer
            Dim Y1 As Integer
            Dim Y2 As Integer

            Dim X2I As Integer
            Dim Y2I As Integer
            Dim MyPen As New Pen(Color.DimGray)
            Dim LocX As Single
            Dim LocY As Single
            Dim MyB As New SolidBrush(Color.Black)


            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY

            Dim kAxX, kAxY As Integer

            Dim MinX As Double
            Dim MinY As Double

            If MyG.ReverseX = False Then
                kAxX = 1
                MinX = MyG.Xmin
            Else
                kAxX = -1
                MinX = MyG.Xmax
            End If

            If MyG.ReverseY = False Then
                kAxY = 1
                MinY = MyG.Ymin
            Else
                kAxY = -1
                MinY = MyG.Ymax
            End If

            X1 = CInt(Xo + (MySP.X - MinX) * kAxX * ScaleX)
            Y1 = CInt(Yo + (MySP.Z - MinY) * kAxY * ScaleY)

            ' Only the free end and the bonded end are used below; both are mapped exactly as in
            ' DrawTieback, so the labels line up with a drawn tieback.
            X2 = CInt(Xo + (MySP.X - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) - MinX) * kAxX * ScaleX)
            Y2 = CInt(Yo + (MySP.Z - MySP.Lfree * Math.Sin(MySP.Angle * Math.PI / 180) - MinY) * kAxY * ScaleY)
            X2I = CInt(Xo + (MySP.X - (MySP.Lfree + MySP.Lfix) * Math.Cos(MySP.Angle * Math.PI / 180) - MinX) * kAxX * ScaleX)
            Y2I = CInt(Yo + (MySP.Z - (MySP.Lfree + MySP.Lfix) * Math.Sin(MySP.Angle * Math.PI / 180) - MinY) * kAxY * ScaleY)


            '---------------------------

            Dim sText As String

            ' Same force-per-spacing rule as in DrawTieback, rounded to a whole number.
            If MySP.IsPrestressed(MyStage) And MySP.IsActive(MyStage) Then


                If DS.ShapeType <> 3 Then
                    sText = "p " + CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) + " " + MyI.UnitF + "/" + MyI.UnitL
                Else
                    sText = "p " + CStr(Math.Round(Math.Cos(MySP.AnglePlane * Math.PI / 180) * MySP.Prestress(MyStage) / MySP.S)) + " " + MyI.UnitF + "/" + MyI.UnitL
                End If

                LocX = CSng((X2I + X2) / 2 - sText.Length * 5)
                LocY = CSng((Y2I + Y2) / 2 - 6)
                g.DrawString(sText, MyFont, MyB, LocX, LocY)
            End If

            ' The same envelope priority and K placement rule as in DrawTieback apply here.
            If MySP.IsActive(MyStage) And ShowStressCheckB And Show_MinMax Then

                Dim sText1 As String
                Dim sText2 As String
                sText1 = CStr(Math.Round(MySP.StressCheckGEO(MyStage), 3))
                If Show_Envelopes Then sText1 = CStr(Math.Round(MySP.StressCheckMaxGEO, 3))
                If Show_GlobalEnvelopes Then sText1 = CStr(Math.Round(MySP.StressCheckMaxGEOGlobal, 3))
                sText1 = "GEO= " + sText1


                sText2 = CStr(Math.Round(MySP.StressCheckSTR(MyStage), 3))
                If Show_Envelopes Then sText2 = CStr(Math.Round(MySP.StressCheckMaxSTR, 3))
                If Show_GlobalEnvelopes Then sText2 = CStr(Math.Round(MySP.StressCheckMaxSTRGlobal, 3))
                sText2 = "STR= " + sText2

                sText = sText1 + vbCrLf + sText2
                Dim K As Double
                K = Math.Cos(MySP.Angle * Math.PI / 180) / Math.Abs(Math.Cos(MySP.Angle * Math.PI / 180))
                If K < 0 Then K = 0

                LocX = CSng(X2I - g.MeasureString(sText, MyFont, 200).ToSize.Width * K)
                LocY = CSng(Y2I - 0.5 * g.MeasureString(sText, MyFont, 200).ToSize.Height)
                g.DrawString(sText, MyFont, MyB, LocX, LocY)

            End If

            MyPen.Dispose()
            MyB.Dispose()

        End Sub


        ''' <summary>
        ''' Draws a strut as a horizontal line at elevation Z. Nonzero Angle runs to the right of X;
        ''' Angle 0 runs to the left. Wale beam faces can move either end. Pen width follows the
        ''' beam section, with optional unbraced-length markers, prestress text and a STR label.
        ''' </summary>
        Public Shared Sub DrawStrut(ByRef g As Graphics, ByVal MySP As Support, ByVal MyStrut As Strut, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection)

            Dim X1Grider As Integer
            Dim X2Grider As Integer
            Dim Y1Grider As Integer
            Dim Y2Grider As Integer
            Dim ColorLine As Color
            Dim MyPen As New Pen(Color.DimGray)
            Dim LineWidth As Double
            Dim MyB As New SolidBrush(Color.Black)


            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY

            Dim kAxX, kAxY As Integer

            Dim MinX As Double
            Dim MinY As Double

            If MyG.ReverseX = False Then
                kAxX = 1
                MinX = MyG.Xmin
            Else
                kAxX = -1
                MinX = MyG.Xmax
            End If

            If MyG.ReverseY = False Then
                kAxY = 1
                MinY = MyG.Ymin
            Else
                kAxY = -1
                MinY = MyG.Ymax
            End If


            Dim xLeft As Double
            Dim xRight As Double


            ' A start wale moves the left end to the wale face and keeps the right end at X+Lfree.
            ' With X 10, Lfree 20 and face 10.5 the ends are 10.5 and 30. An end wale overrides
            ' the right end. An exception from either lookup, such as a bad index or no DS, keeps
            ' the earlier value.
            If MySP.Angle <> 0 Then
                xLeft = MySP.X
                xRight = MySP.X + MySP.Lfree
                Try
                    If MySP.WaleBeamIndex >= 0 Then

                        xLeft = DS.WaleBeams(MySP.WaleBeamIndex).tempXface
                        xRight = xLeft + MySP.Lfree - (DS.WaleBeams(MySP.WaleBeamIndex).tempXface - MySP.X)
                    End If
                Catch ex As Exception

                End Try

                Try
                    If MySP.WaleBeamIndexEnd >= 0 Then
                        xRight = DS.WaleBeams(MySP.WaleBeamIndexEnd).tempXface
                    End If
                Catch ex As Exception

                End Try

                X1Grider = CInt(Xo + (xLeft - MinX) * kAxX * ScaleX)
                X2Grider = CInt(Xo + (xRight - MinX) * kAxX * ScaleX)
            Else
                ' In this direction a start wale moves the whole strut so it ends at the face and
                ' keeps length Lfree: X 10, Lfree 20, face 9.5 gives 9.5-20=-10.5 and 9.5. An end
                ' wale then overrides the left end.
                xLeft = MySP.X - MySP.Lfree
                xRight = MySP.X
                Try
                    If MySP.WaleBeamIndex >= 0 Then
                        xRight = DS.WaleBeams(MySP.WaleBeamIndex).tempXface
                        xLeft = xLeft - (MySP.X - DS.WaleBeams(MySP.WaleBeamIndex).tempXface)
                    End If
                Catch ex As Exception

                End Try

                Try
                    If MySP.WaleBeamIndexEnd >= 0 Then
                        xLeft = DS.WaleBeams(MySP.WaleBeamIndexEnd).tempXface
                    End If
                Catch ex As Exception

                End Try

                X1Grider = CInt(Xo + (xLeft - MinX) * kAxX * ScaleX)
                X2Grider = CInt(Xo + (xRight - MinX) * kAxX * ScaleX)
            End If

            'Long. ejes


            'Elev corte
            Y1Grider = CInt(Yo + (MySP.Z - MinY) * kAxY * ScaleY)
            ' Both ends share one elevation, so the strut is always horizontal on screen.
            Y2Grider = Y1Grider

            'Dibujar Strut
            Dim MyPw As Double

            ' Active struts are at least 8 px wide, or as wide as the scaled section: flange width
            ' bf for flat non-Type-1 beams, depth D otherwise. Inactive struts use 7.
            If MySP.IsActive(MyStage) Then
                MyPw = 8
                If MyStrut.BM.Type = 1 Then
                    MyPw = Math.Max(MyPw, MyStrut.BM.D * ScaleY * MyI.ConvDX)
                Else
                    If MyStrut.BM.IsFlat Then
                        MyPw = Math.Max(MyPw, MyStrut.BM.bf * ScaleY * MyI.ConvDX)
                    Else
                        MyPw = Math.Max(MyPw, MyStrut.BM.D * ScaleY * MyI.ConvDX)
                    End If
                End If
            Else
                MyPw = 7
            End If

            MyPen.Color = Color.DimGray
            MyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
            MyPen.Width = 7

            ' The outline-then-inner layering matches the tieback, 2 px narrower. With stress
            ' check on, both layers take the component 0 stress colour, so no black border shows.
            If MySP.IsActive(MyStage) Then
                MyPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                MyPen.Color = Color.Black
                MyPen.Width = CSng(MyPw)

                If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                If ShowStressCheckB Then MyPen.Color = SupportStressColor(MySP, MyStage, 0, ResultOptionB)
                g.DrawLine(MyPen, X1Grider, Y1Grider, X2Grider, Y2Grider)

                MyPen.Color = MyStrut.MyColor
                If ShowStressCheckB Then MyPen.Color = SupportStressColor(MySP, MyStage, 0, ResultOptionB)

                MyPen.Width = CSng(MyPw - 2)
            End If

            ' Alpha is reapplied for the inner colour and for the inactive dashed line.
            If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
            g.DrawLine(MyPen, X1Grider, Y1Grider, X2Grider, Y2Grider)

            Dim sText As String

            ' A 1 px white line marks the strut axis on active struts.
            If MySP.IsActive(MyStage) Then
                MyPen.Width = 1
                MyPen.Color = Color.White
                g.DrawLine(MyPen, X1Grider, Y1Grider, X2Grider, Y2Grider)


                ' Markers repeat every LuV (below the strut) and LuH (on the axis) model units,
                ' each clamped to at least 1 unit. Signs follow the drawing direction so the For
                ' loops step from X1Grider toward X2Grider. Steps are kept at least 1 px in size,
                ' never zero. For example LuV 3 with ScaleX 10 puts markers 30 px apart.
                If MySP.UseCustomUnbraced Then
                    Dim LuHp, LuVp, LuHn, LuVn As Double

                    MyPen.Color = Color.Green
                    If ShowTransparentB Then MyPen.Color = Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                    MyPen.Width = 2
                    If X2Grider > X1Grider Then
                        LuVp = Math.Max(MySP.LuV, 1) * ScaleX
                        LuHp = Math.Max(MySP.LuH, 1) * ScaleX

                    Else
                        LuVp = -Math.Max(MySP.LuV, 1) * ScaleX
                        LuHp = -Math.Max(MySP.LuH, 1) * ScaleX
                    End If


                    Dim X2GriderP, X3GriderP, Y2GriderP, Y3GriderP As Integer
                    Dim X2GriderN, X3GriderN, Y2GriderN, Y3GriderN As Single

                    Y2GriderP = CInt(Y1Grider - 6)
                    Y3GriderP = CInt(Y1Grider - 2)
                    X2GriderP = CInt(Y1Grider + 2)
                    X3GriderP = CInt(Y1Grider + 6)


                    ' The lower markers start just below the strut's drawn edge, half the pen
                    ' width under the axis.
                    Y2GriderN = CSng(Y1Grider + MyPw / 2)
                    Y3GriderN = Y2GriderN + 6

                    '-------------------------------
                    'V2
                    '--------------------------------

                    For I As Integer = X1Grider To X2Grider Step CInt(If(LuVp > 0, Math.Max(LuVp, 1), Math.Min(LuVp, -1)))
                        g.DrawEllipse(MyPen, CSng(I - 3), Y2GriderN, 6, 6)
                        g.DrawLine(MyPen, CSng(I - 5), Y3GriderN, CSng(I + 5), Y3GriderN)
                    Next

                    '-------------------------------------

                    For I As Integer = X1Grider To X2Grider Step CInt(If(LuHp > 0, Math.Max(LuHp, 1), Math.Min(LuHp, -1)))
                        ' A 4 px circle centred on the axis at each LuH step.
                        g.DrawEllipse(MyPen, CInt(I - 2), Y1Grider - 2, 4, 4)
                    Next


                End If

            End If


            '----------------------------------------

            If MySP.IsPrestressed(MyStage) And MySP.IsActive(MyStage) Then


                ' Same force-per-spacing rule as tiebacks, but rounded to one decimal.
                If DS.ShapeType <> 3 Then
                    sText = "p " + CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S, 1)) + " " + MyI.UnitF + "/" + MyI.UnitL
                Else
                    sText = "p " + CStr(Math.Round(Math.Cos(MySP.AnglePlane * Math.PI / 180) * MySP.Prestress(MyStage) / MySP.S, 1)) + " " + MyI.UnitF + "/" + MyI.UnitL
                End If


                ' Roughly centred horizontally by 5 px per character and placed 12 px above the
                ' axis.
                Dim OffsetPrestress As Single = CSng((X2Grider + X1Grider) / 2 - sText.Length * 5)
                Dim TopofBeam As Single = CSng((Y2Grider + Y1Grider) / 2 - 12)
                g.DrawString(sText, MyFont, MyB, OffsetPrestress, TopofBeam)
            End If


            ' The STR value uses the same envelope priority. It is centred on its measured width
            ' and sits 2 px above the strut's top edge (half of MyPw above the axis).
            If ShowStressCheckB And MySP.IsActive(MyStage) Then
                sText = "STR= " + CStr(Math.Round(MySP.StressCheck(MyStage), 3))
                If Show_Envelopes Then sText = "STR= " + CStr(Math.Round(MySP.StressCheckMax, 3))
                If Show_GlobalEnvelopes Then sText = "STR= " + CStr(Math.Round(MySP.StressCheckMaxGlobal, 3))

                Dim OffsetPrestress As Single = CSng((X2Grider + X1Grider) / 2 - g.MeasureString(sText, MyFont, 150).ToSize.Width / 2)
                Dim TopofBeam As Single = CSng((Y2Grider + Y1Grider) / 2 - MyPw / 2 - 2 - g.MeasureString(sText, MyFont, 150).ToSize.Height)
                g.DrawString(sText, MyFont, MyB, OffsetPrestress, TopofBeam)
            End If

            ' Release the pen and brush created at the start.
            MyPen.Dispose()
            MyB.Dispose()

        End Sub


    End Class

End Module
