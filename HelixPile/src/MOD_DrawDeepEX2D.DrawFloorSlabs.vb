' Draws the elevation of struts and floor slabs onto a GDI+ Graphics for one construction stage,
' and also a slab's shear and moment diagrams. Each routine turns model coordinates into pixels as
' the Xo/Yo offset plus (value minus axis origin) times the GraphSetting scale. DrawStrut and
' DrawFloorSlab flip the sign and use the axis maximum as origin when an axis is reversed. Whether
' the support is active for the stage decides between a solid filled shape and a dashed grey
' placeholder; optional layers such as transparency, stress colours, unbraced-length markers,
' prestress and stress-ratio labels are then drawn on top. DrawFloorSlab passes a slab line load
' to DrawSurcharge through a temporary Surcharge, and each routine disposes the pens and brushes
' it creates before returning.
Imports System.Drawing.Drawing2D

Partial Module MOD_DrawDeepEX2D


    Partial Public Class DrawDeepEX2D

        ''' <summary>
        ''' Draws a support as a horizontal strut at depth Z. An active strut gets a thick outline,
        ''' a narrower infill and a 1 px centre line; an inactive one is a single dashed grey line.
        ''' The end points come from the wale-beam faces in DS where the support references them.
        ''' </summary>
        Public Shared Sub DrawStrut(ByRef g As Graphics, MySP As Support, ByRef MyStrut As TimberSection, MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, MyI As ProjectInformation,
                               ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection)

            Dim Xp1, Xp2, X1, X2, Y1, Y2 As Integer
            Dim Pn1 As Pen = New Pen(Color.DimGray)

            'GET THE SCALE IN XY SCREEN CO-ORDINATES
            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Dim Xl As Double
            Dim Yl As Double
            ' Xl is the screen direction of increasing model X. With ReverseX the origin moves to
            ' Xmax (set below), so Xmax maps to Xo and larger X values move left; Y works the same
            ' way.
            If MyG.ReverseX = False Then
                Xl = 1
            Else : Xl = -1
            End If
            If MyG.ReverseY = False Then
                Yl = 1
            Else : Yl = -1
            End If

            Dim Xmin As Double
            Dim Ymin As Double
            If MyG.ReverseX = False Then
                Xmin = MyG.Xmin
            Else : Xmin = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                Ymin = MyG.Ymin
            Else : Ymin = MyG.Ymax
            End If
            ''check the wall face
            Dim Xf1 As Double
            Dim Xf2 As Double
            ' With a non-zero Angle the strut runs toward +X from X over Lfree; with Angle 0 it
            ' runs toward -X and ends at X.
            If MySP.Angle <> 0 Then
                Xf1 = MySP.X
                Xf2 = MySP.X + MySP.Lfree
                ' Any exception from the wale lookup, such as an index outside DS.WaleBeams, is
                ' swallowed and the unadjusted ends are kept.
                Try
                    ' A start wale moves the near end to its face, and the far end stays at X +
                    ' Lfree: X=10, Lfree=5, tempXface=10.4 gives Xf1=10.4 and Xf2=10.4+5-0.4=15.
                    If MySP.WaleBeamIndex >= 0 Then
                        Xf1 = DS.WaleBeams(MySP.WaleBeamIndex).tempXface

                        Xf2 = Xf1 + MySP.Lfree - (DS.WaleBeams(MySP.WaleBeamIndex).tempXface - MySP.X)
                    End If
                Catch ex As Exception

                End Try
                Try
                    ' An end wale sets the far end directly to that wale's face, overriding the
                    ' value from the start wale.
                    If MySP.WaleBeamIndexEnd >= 0 Then
                        Xf2 = DS.WaleBeams(MySP.WaleBeamIndexEnd).tempXface
                    End If
                Catch ex As Exception

                End Try
                X1 = Xo + (Xf1 - Xmin) * Xl * SCLX
                X2 = Xo + (Xf2 - Xmin) * Xl * SCLX
            Else
                Xf1 = MySP.X - MySP.Lfree
                Xf2 = MySP.X
                Try
                    ' Here the start wale moves the end at X to the face and shifts the other end
                    ' by the same offset, so the length stays Lfree: X=10, Lfree=5, face 9.6 gives
                    ' Xf2=9.6 and Xf1=5-0.4=4.6.
                    If MySP.WaleBeamIndex >= 0 Then
                        Xf2 = DS.WaleBeams(MySP.WaleBeamIndex).tempXface
                        Xf1 = Xf1 - (MySP.X - DS.WaleBeams(MySP.WaleBeamIndex).tempXface)
                    End If
                Catch ex As Exception

                End Try
                Try
                    If MySP.WaleBeamIndexEnd >= 0 Then
                        ' An end wale overrides the far end Xf1 with its own face position.
                        Xf1 = DS.WaleBeams(MySP.WaleBeamIndexEnd).tempXface
                    End If
                Catch ex As Exception

                End Try
                X1 = Xo + (Xf1 - Xmin) * Xl * SCLX
                X2 = Xo + (Xf2 - Xmin) * Xl * SCLX
            End If
            ' The strut is drawn horizontal, so Y2 equals Y1; assigning the Double result to an
            ' Integer rounds to the nearest pixel.
            Y1 = Yo + (MySP.Z - Ymin) * Yl * SCLY
            Y2 = Y1

            Dim Hf As Double
            ' The active line width is the depth D converted with ConvDX and SCLY, but never below
            ' 8 px, so the infill 2 px narrower and the centre line stay visible.
            If MySP.IsActive(MyStage) = True Then
                Hf = 8
                Hf = Math.Max(Hf, MyStrut.D * SCLY * MyI.ConvDX)
            Else : Hf = 7
            End If
            Pn1.Color = Color.DimGray
            Pn1.DashStyle = Drawing2D.DashStyle.Dash
            Pn1.Width = 7
            ' Layers are a black line Hf wide, then the same line in BurlyWood Hf-2 wide (leaving
            ' a 1 px black border on each side), then a 1 px white centre line. With
            ' ShowStressCheckB, both outline and infill take the stress colour for index 0.
            If MySP.IsActive(MyStage) = True Then
                Pn1.DashStyle = Drawing2D.DashStyle.Solid
                Pn1.Color = Color.Black
                Pn1.Width = Hf
                ' Transparency goes on the outline here, and again at the next transparency step
                ' to whatever colour the pen holds by then (infill or dashed grey).
                If ShowTransparentB = True Then Pn1.Color = Color.FromArgb(TranLevel, Pn1.Color.R, Pn1.Color.G, Pn1.Color.B)
                If ShowStressCheckB = True Then Pn1.Color = SupportStressColor(MySP, MyStage, 0, ResultOptionB)
                G.DrawLine(Pn1, X1, Y1, X2, Y2)
                Pn1.Color = Color.BurlyWood
                If ShowStressCheckB = True Then Pn1.Color = SupportStressColor(MySP, MyStage, 0, ResultOptionB)
                Pn1.Width = Hf - 2
            End If
            If ShowTransparentB = True Then Pn1.Color = Color.FromArgb(TranLevel, Pn1.Color.R, Pn1.Color.G, Pn1.Color.B)
            G.DrawLine(Pn1, X1, Y1, X2, Y2)
            If MySP.IsActive(MyStage) = True Then
                Pn1.Width = 1
                Pn1.Color = Color.White
                G.DrawLine(Pn1, X1, Y1, X2, Y2)

                ' The green markers are a circle with a short bar under the strut every LuV model
                ' units, and small circles on the axis every LuH units. Spacings are never below 1
                ' model unit and are signed to follow X1→X2 so the loops advance.
                If MySP.UseCustomUnbraced = True Then
                    Pn1.Color = Color.Green
                    If ShowTransparentB = True Then Pn1.Color = Color.FromArgb(TranLevel, Pn1.Color.R, Pn1.Color.G, Pn1.Color.B)
                    Pn1.Width = 2
                    Dim XpU As Double
                    Dim XpB As Double
                    Dim Yp1 As Integer
                    If X2 > X1 Then
                        XpU = Math.Max(MySP.LuV, 1.0R) * SCLX
                        XpB = Math.Max(MySP.LuH, 1.0R) * SCLX
                    Else
                        XpU = -Math.Max(MySP.LuV, 1.0R) * SCLX
                        XpB = -Math.Max(MySP.LuH, 1.0R) * SCLX
                    End If
                    Yp1 = Y1 - 6
                    Dim Yp01 As Single, Yp11 As Single, Yp10 As Single
                    Yp01 = Y1 - 2
                    Yp10 = Y1 + 2
                    Yp11 = Y1 + 6
                    Dim Ypa As Single = Y1 + Hf / 2
                    Dim Ypa1 As Single = Ypa + 6
                    Dim Xpa As Integer
                    ' The loop variable is Integer, so the step is rounded; forcing its magnitude
                    ' to at least 1 prevents a zero step. With LuV=2 and SCLX=15 the step is 30
                    ' px.
                    For Xpa = X1 To X2 Step If(XpU > 0, Math.Max(XpU, 1), Math.Min(XpU, -1))
                        G.DrawEllipse(Pn1, Xpa - 3, Ypa, 6, 6)
                        G.DrawLine(Pn1, Xpa - 5, Ypa1, Xpa + 5, Ypa1)

                    Next

                    For Xpa = X1 To X2 Step If(XpB > 0, Math.Max(XpB, 1), Math.Min(XpB, -1))
                        G.DrawEllipse(Pn1, Xpa - 2, Y1 - 2, 4, 4)

                    Next

                End If

            End If
            ' Prestress is shown per unit spacing S. For ShapeType 3 it is multiplied by
            ' cos(AnglePlane) to give the in-plane part: Prestress 200, S 2, AnglePlane 60 gives
            ' "p 50". The text is roughly centred at about 5 px per character, 12 px above the
            ' axis.
            If MySP.IsPrestressed(MyStage) = True And MySP.IsActive(MyStage) = True Then

                Dim SL As String
                If DS.ShapeType <> 3 Then
                    SL = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S, 1) & " " & MyI.UnitF & "/" & MyI.UnitL
                Else
                    SL = "p " & Math.Round(Math.Cos(MySP.AnglePlane * Math.PI / 180) * MySP.Prestress(MyStage) / MySP.S, 1) & " " & MyI.UnitF & "/" & MyI.UnitL
                End If
                Dim Xp As Single = (X1 + X2) / 2 - SL.Length * 5
                Dim Yp As Single = (Y1 + Y2) / 2 - 12
                Dim SB As System.Drawing.SolidBrush = New SolidBrush(Color.Black)


                G.DrawString(SL, MyFont, SB, Xp, Yp)
                SB.Dispose()

            End If
            If ShowStressCheckB = True And MySP.IsActive(MyStage) = True Then

                Dim SL As String
                ' Show_GlobalEnvelopes is tested last, so it wins over Show_Envelopes when both
                ' are set.
                SL = "STR= " & Math.Round(MySP.StressCheck(MyStage), 3)
                If Show_Envelopes = True Then SL = "STR= " & Math.Round(MySP.StressCheckMax, 3)
                If Show_GlobalEnvelopes = True Then SL = "STR= " & Math.Round(MySP.StressCheckMaxGlobal, 3)

                ' The label is centred by its measured width (wrap width 150), and its bottom sits
                ' 2 px above the strut's top edge, Y1 - Hf/2.
                Dim Xp As Single = (X1 + X2) / 2 - G.MeasureString(SL, MyFont, 150).ToSize.Width / 2
                Dim Yp As Single = (Y1 + Y2) / 2 - Hf / 2 - 2 - G.MeasureString(SL, MyFont, 150).ToSize.Height
                Dim SB As System.Drawing.SolidBrush = New SolidBrush(Color.Black)


                G.DrawString(SL, MyFont, SB, Xp, Yp)
                SB.Dispose()

            End If
            Pn1.Dispose()

        End Sub

        ''' <summary>
        ''' Draws a support as a concrete slab rectangle of thickness H centred on depth Z, with an
        ''' optional line-load surcharge, hatching, unbraced markers and labels.
        ''' </summary>
        Public Shared Sub DrawFloorSlab(ByRef g As Graphics, ByRef MySP As Support, MySlab As ConcreteSection, ByVal MyStage As Integer, ByVal Xo As Integer, Yo As Integer, ByRef MyG As GraphSetting, MyI As ProjectInformation, SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font)

            Dim Xp1, Xp2, Yp1, Yp2, X1, X2, Y1, Y2 As Integer
            Dim Xp01 As Integer, Xp11, Xp10, Yp01, Yp10, Yp11 As Single
            Dim Pn1 As Pen = New Pen(Color.DimGray)
            Dim Br1 As SolidBrush = New SolidBrush(Color.DimGray)
            'GET THE SCALE IN XY SCREEN CO-ORDINATES
            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Dim Xl As Double
            Dim Yl As Double
            If MyG.ReverseX = False Then
                Xl = 1
            Else : Xl = -1
            End If
            If MyG.ReverseY = False Then
                Yl = 1
            Else : Yl = -1
            End If
            Dim Xmin As Double
            Dim Ymin As Double
            If MyG.ReverseX = False Then
                Xmin = MyG.Xmin
            Else : Xmin = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                Ymin = MyG.Ymin
            Else : Ymin = MyG.Ymax
            End If
            ''check the wall face
            Dim Xf1 As Integer
            Dim Xf2 As Double
            Dim Yf1 As Integer
            Dim Hf As Integer
            Dim SL As String
            Dim Xp As Single
            Dim Yp As Single


            'draw concrete slab

            Hf = CInt(MySlab.H / MyI.ConvLD * SCLY)
            ' Hf is the slab thickness H converted with ConvLD into pixels, clamped to at least 8
            ' px on screen or 3 px in paper style.
            If OptionDrawPaperStyle = False Then
                Hf = Math.Max(Hf, 8)
            Else : Hf = Math.Max(Hf, 3)
            End If

            ' The extents follow the same Angle rule as struts but with no wale adjustment; Y1 is
            ' the top edge, half the thickness above the axis.
            If MySP.Angle <> 0 Then
                X1 = Xo + (MySP.X - Xmin) * Xl * SCLX
                Y1 = Yo + (MySP.Z - Ymin) * Yl * SCLY - Hf / 2
                X2 = Xo + (MySP.X + MySP.Lfree - Xmin) * Xl * SCLX
            Else
                X1 = Xo + (MySP.X - MySP.Lfree - Xmin) * Xl * SCLX
                Y1 = Yo + (MySP.Z - Ymin) * Yl * SCLY - Hf / 2
                X2 = Xo + (MySP.X - Xmin) * Xl * SCLX
            End If

            Y2 = Y1 + Hf

            Pn1.Color = Color.DimGray
            Pn1.DashStyle = Drawing2D.DashStyle.Dash
            If ShowTransparentB = True Then
                Pn1.Color = Color.FromArgb(TranLevel, Pn1.Color.R, Pn1.Color.G, Pn1.Color.B)
                Br1.Color = Color.FromArgb(TranLevel, Br1.Color.R, Br1.Color.G, Br1.Color.B)
            End If
            ' An active slab is filled with its own colour and outlined in black. The stress
            ' colour (index 1) is set after the transparency step, so TranLevel is not applied to
            ' it here.
            If MySP.IsActive(MyStage) = True Then
                Pn1.DashStyle = Drawing2D.DashStyle.Solid
                Pn1.Color = Color.Black
                Pn1.Width = 1
                Br1.Color = MySlab.MyColor
                If ShowTransparentB = True Then
                    Pn1.Color = Color.FromArgb(TranLevel, Pn1.Color.R, Pn1.Color.G, Pn1.Color.B)
                    Br1.Color = Color.FromArgb(TranLevel, Br1.Color.R, Br1.Color.G, Br1.Color.B)
                End If
                If ShowStressCheckB = True Then Br1.Color = SupportStressColor(MySP, MyStage, 1, ResultOptionB)

                G.FillRectangle(Br1, X1, Y1, X2 - X1, Hf)
                G.DrawRectangle(Pn1, X1, Y1, X2 - X1, Hf)


            End If

            ' A positive line load wL is drawn as a uniform surcharge built on the fly. It spans X
            ' to X - cos(Angle)·Lfree (Angle 0 gives X - Lfree) and is offset from the axis by
            ' 5/SCLY model units, about 5 px. Its intensity is equal at both ends and it is drawn
            ' in DarkGreen through DrawSurcharge.
            If MySP.IsActive(MyStage) = True And MySP.wL(MyStage) > 0 Then
                Dim MyS As New Surcharge
                MyS.RedimStages(MyStage)
                MyS.IsSurface = False
                MyS.Q(MyStage).IsActive = True
                MyS.X1 = MySP.X
                MyS.X2 = MySP.X - Math.Cos(MySP.Angle * Math.PI / 180) * MySP.Lfree
                ' If setting Z2 this way throws, a fixed offset of 1 model unit is used instead.
                Try
                    MyS.Q(MyStage).Z2 = MySP.Z + (5) / SCLY
                Catch ex As Exception
                    MyS.Q(MyStage).Z2 = MySP.Z + 1
                End Try

                MyS.Q(MyStage).Z1 = MyS.Q(MyStage).Z2
                MyS.Q(MyStage).qZ1 = MySP.wL(MyStage)
                MyS.Q(MyStage).qZ2 = MySP.wL(MyStage)
                DrawSurcharge(g, MyS, MyStage, Xo, Yo, MyG, MyI, SCLLOAD, ShowTransparentB, TranLevel, MyFont, Color.DarkGreen)


            End If
            ' An inactive slab is a dashed line on the axis as thick as the slab, kept in the
            ' DimGray set earlier (translucent when ShowTransparentB).
            If MySP.IsActive(MyStage) = False Then
                Pn1.Width = Hf
                Pn1.DashStyle = Drawing2D.DashStyle.Dash
                Y1 = Yo + (MySP.Z - Ymin) * Yl * SCLY
                G.DrawLine(Pn1, X1, Y1, X2, Y1)
            End If

            Dim graphicsPath1 As GraphicsPath = New GraphicsPath()
            ' In paper style the hatching, markers and prestress label below are skipped; the
            ' stress label further down is drawn in both styles.
            If OptionDrawPaperStyle = False Then

                If MySP.IsActive(MyStage) = True Then
                    Pn1.Width = 1
                    Pn1.Color = Color.Black
                    Br1.Color = Color.LightGray
                    If ShowTransparentB = True Then
                        Pn1.Color = Color.FromArgb(TranLevel, Pn1.Color.R, Pn1.Color.G, Pn1.Color.B)
                        Br1.Color = Color.FromArgb(TranLevel, Br1.Color.R, Br1.Color.G, Br1.Color.B)
                    End If
                    Dim J As Integer
                    ' Xf1 flips between -1 and 1 on each pass, starting at -1, so triangles every
                    ' 20 px alternate between Y1+3 and Y1+5 and point opposite ways. The path is
                    ' reset after each so each triangle is filled on its own, and nothing is drawn
                    ' when X2-10 < X1+20.
                    Xf1 = 1

                    For J = X1 + 20 To X2 - 10 Step 20

                        Xf1 = ((Xf1) / -1)
                        Yf1 = Y1 + 4 + Xf1 * 1
                        graphicsPath1.AddLine(J, Yf1, J + 4, Yf1)

                        graphicsPath1.AddLine(J + 4, Yf1, J - 2, Yf1 + Xf1 * 3)

                        graphicsPath1.AddLine(J - 2, Yf1 + Xf1 * 3, J, Yf1)

                        G.FillPath(Br1, graphicsPath1)
                        G.DrawPath(Pn1, graphicsPath1)
                        graphicsPath1.Reset()
                    Next
                End If

                ' The markers match DrawStrut but use LuV only; Xp11 and Xp10 hold vertical
                ' positions, with the circle top at the slab bottom Y1+Hf and the bar 6 px lower.
                If MySP.UseCustomUnbraced = True And MySP.IsActive(MyStage) = True Then
                    Pn1.Color = Color.Green
                    Pn1.Width = 2
                    If ShowTransparentB = True Then Pn1.Color = Color.FromArgb(TranLevel, Pn1.Color.R, Pn1.Color.G, Pn1.Color.B)
                    Dim XpU As Double
                    If X2 > X1 Then
                        XpU = Math.Max(MySP.LuV, 1.0R) * SCLX
                    Else
                        XpU = -Math.Max(MySP.LuV, 1.0R) * SCLX
                    End If
                    Yp1 = Y1 - 6
                    Yp01 = Y1 - 2
                    Yp10 = Y1 + 2
                    Yp11 = Y1 + 6
                    Xp11 = Y1 + Hf
                    Xp10 = Xp11 + 6
                    For Xp01 = X1 To X2 Step If(XpU > 0, Math.Max(XpU, 1), Math.Min(XpU, -1))
                        G.DrawEllipse(Pn1, Xp01 - 3, Xp11, 6, 6)
                        G.DrawLine(Pn1, Xp01 - 5, Xp10, Xp01 + 5, Xp10)

                    Next

                End If
                ' Unlike DrawStrut, this prestress label applies no cos(AnglePlane) projection.
                If MySP.IsPrestressed(MyStage) = True And MySP.IsActive(MyStage) = True Then

                    SL = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S, 1) & " " & MyI.UnitF & "/" & MyI.UnitL
                    Xp = (X1 + X2) / 2 - SL.Length * 5
                    Yp = (Y1 + Y2) / 2 - 12
                    Br1.Color = Color.Black
                    G.DrawString(SL, MyFont, Br1, Xp, Yp)

                End If

            End If

            ' The stress label starts 15 px right of the slab centre, with its bottom 2 px above
            ' the slab's mid-line.
            If ShowStressCheckB = True And MySP.IsActive(MyStage) = True Then

                SL = "STR= " & Math.Round(MySP.StressCheck(MyStage), 3)
                If Show_Envelopes = True Then SL = "STR= " & Math.Round(MySP.StressCheckMax, 3)
                If Show_GlobalEnvelopes = True Then SL = "STR= " & Math.Round(MySP.StressCheckMaxGlobal, 3)
                Xp = (X1 + X2) / 2 + 15
                Yp = (Y1 + Y2) / 2 - G.MeasureString(SL, MyFont, 150).ToSize.Height - 2
                Br1.Color = Color.Black


                G.DrawString(SL, MyFont, Br1, Xp, Yp)

            End If
            graphicsPath1.Dispose()
            Br1.Dispose()
            Pn1.Dispose()
        End Sub

        ''' <summary>
        ''' Plots shear and moment for a slab span as 9-station polylines, from the end values VL,
        ''' VR, ML, MR and midspan M of stage MyN taken per unit spacing S. Nothing is drawn when
        ''' UseCustomUnbraced is True.
        ''' </summary>
        Public Shared Sub DrawFloorSlabMoments(ByRef g As Graphics, ByRef S As ConcreteSection, ByRef SP As Support, ByRef MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, MyI As ProjectInformation, SCLLOAD As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef OptionShowMoments As Boolean, ByRef OptionShowShears As Boolean, ByRef SCLshear As Double)

            Dim SB As System.Drawing.SolidBrush = New SolidBrush(Color.Black)
            Dim xl, Yl As Double
            Dim IN0, IN1, IN2, JN As Integer
            Dim Xp0, Xp1, Xp2 As Double

            Dim X(), M(), V() As Double
            Dim XN As Double
            Dim Zp As Double
            Dim Xi, Yi As Integer
            Dim Xip, Yip As Integer
            Dim SBr As SolidBrush = New SolidBrush(Color.Black)
            Dim MyPenM As New Pen(Color.DarkGreen)
            Dim MyPenV As New Pen(Color.DarkBlue)
            Dim SCLX As Double = MyG.ScaleX
            Dim SCLY As Double = MyG.ScaleY
            Dim Ucs As eUnitSystem = MyI.UnitSystem
            Dim VL, VR As Double
            Dim ML, MR As Double
            ' All end forces are divided by S to give values per unit width.
            VL = SP.VL(MyN) / SP.S
            VR = SP.VR(MyN) / SP.S
            ML = SP.ML(MyN) / SP.S
            MR = SP.MR(MyN) / SP.S
            Dim MC As Double = SP.M(MyN) / SP.S
            ' When MomentEffective is 0 the ends carry no moment, so ML and MR are zeroed.
            If SP.MomentEffective = 0 Then
                ML = 0
                MR = 0
            End If

            If SP.UseCustomUnbraced = False Then
                ' XN is the uniform load intensity found from the sum of end shears over the span.
                XN = (VL + VR) / SP.Lfree
                ' Without end moments, intensity comes from the midspan moment MC = XN·L²/8, and
                ' the shears are XN·L/2, negated for Angle 0. MC=10 and L=4 give XN=5 and
                ' VL=VR=10, or -10 for Angle 0.
                If SP.MomentEffective = 0 Then
                    XN = 8 * MC / SP.Lfree ^ 2
                    VL = XN * SP.Lfree / 2
                    VR = VL
                    If SP.Angle = 0 Then
                        XN = 8 * MC / SP.Lfree ^ 2
                        VL = -XN * SP.Lfree / 2
                        VR = VL
                    End If

                End If
                IN2 = 8
                Xp1 = SP.X
                ReDim X(IN2), M(IN2), V(IN2)
                ' Xp0 is the signed station spacing, -Lfree·cos(Angle)/8, so for Angle 0 the
                ' stations run from X toward X - Lfree.
                Xp0 = -SP.Lfree * Math.Cos(SP.Angle * Math.PI / 180) / IN2
                'arrange them from L->R
                For IN0 = 0 To IN2
                    ' With s = Xp0·IN0, V = VL - XN·s and M = ML + VL·s - XN·s²/2. In the example
                    ' above (Xp0 = -0.5), IN0=4 gives s=-2, V=0 and M=(-20+10)(-2)/2=10=MC; IN0=8
                    ' gives V=10.
                    X(IN0) = SP.X + Xp0 * IN0
                    V(IN0) = VL - XN * Xp0 * IN0
                    M(IN0) = ML + (2 * VL - XN * Xp0 * IN0) * Xp0 * IN0 / 2
                Next
                ' The last station's moment is forced to MR, whatever the formula gave.
                M(IN2) = MR
                If ML <> 0 Or MR <> 0 Then
                    If ML <> MR Then
                        ' Zero shear lies VL/(VL+VR) of Lfree from X, projected with cos(Angle);
                        ' Xp2 also places the Mc label.
                        Xp2 = VL / (VL + VR) * SP.Lfree
                        Xp2 = SP.X - Xp2 * Math.Cos(SP.Angle * Math.PI / 180)
                        'insert it
                        For IN0 = 0 To IN2 - 1
                            ' The peak replaces the following station instead of being
                            ' inserted, so the arrays keep IN2 + 1 entries and M there becomes
                            ' MC.
                            If (Xp2 - X(IN0)) * Math.Sign(Xp0) > 0 And (Xp2 - X(IN0 + 1)) * Math.Sign(Xp0) <= 0 Then
                                X(IN0 + 1) = Xp2
                                M(IN0 + 1) = MC
                                Exit For
                            End If
                        Next
                    Else

                        ' With equal end moments, or none, the Mc label sits midway between the
                        ' first and last stations.
                        Xp2 = (X(0) + X(IN2)) / 2

                    End If
                Else
                    Xp2 = (X(0) + X(IN2)) / 2


                End If
                Zp = SP.Z
                ' The shear baseline uses MyG.Ymax and MyG.Xmin directly, without the reverse
                ' handling above, and V is plotted upward by V·SCLshear. End verticals close the
                ' diagram to the baseline, and any exception silently drops the rest of it.
                If OptionShowShears = True Then
                    Try
                        Yip = Yo + (MyG.Ymax - Zp) * SCLY - V(0) * SCLshear
                        Xi = Xo + (X(0) - MyG.Xmin) * SCLX
                        Xip = Xi
                        Yi = Yo + (MyG.Ymax - Zp) * SCLY
                        G.DrawLine(MyPenV, Xi, Yip, Xip, Yi)
                        For IN0 = 1 To IN2
                            Yi = Yo + (MyG.Ymax - Zp) * SCLY - V(IN0) * SCLshear
                            Xip = Xo + (X(IN0) - MyG.Xmin) * SCLX
                            G.DrawLine(MyPenV, Xi, Yip, Xip, Yi)
                            Xi = Xip
                            Yip = Yi
                        Next
                        Xip = Xi
                        Yi = Yo + (MyG.Ymax - Zp) * SCLY
                        G.DrawLine(MyPenV, Xi, Yip, Xip, Yi)
                    Catch ex As Exception

                    End Try

                    If Show_MinMax = True Then
                        Try
                            Dim st1 = " " & MyI.UnitF & "/" & MyI.UnitL

                            Dim Xp As Integer
                            Dim Yp As Integer
                            Dim SL As String
                            ' These labels appear only when the raw SP.VL/SP.VR are non-zero, but
                            ' they print V(0)/V(IN2), which differ from the raw values after the
                            ' MomentEffective override. VL sits 20 px above its end; VR is
                            ' right-aligned 20 px below.
                            If SP.VL(MyN) <> 0 Then
                                Yp = CInt(Yo + (MyG.Ymax - Zp) * SCLY - V(0) * SCLshear - 20)
                                Xp = CInt(Xo + (X(0) - MyG.Xmin) * SCLX)
                                SL = "VL= " & Math.Round(V(0), MyI.RoundM) & st1
                                G.DrawString(SL, MyFont, SBr, Xp, Yp)
                            End If
                            If SP.VR(MyN) <> 0 Then
                                Yp = CInt(Yo + (MyG.Ymax - Zp) * SCLY - V(IN2) * SCLshear + 20)
                                Xp = CInt(Xo + (X(IN2) - MyG.Xmin) * SCLX)
                                SL = "VR= " & Math.Round(V(IN2), MyI.RoundM) & st1
                                Xp = Xp - G.MeasureString(SL, MyFont, 100).ToSize.Width
                                G.DrawString(SL, MyFont, SBr, Xp, Yp)
                            End If
                        Catch ex As Exception

                        End Try
                    End If


                End If
                ' Moments are added as M·SCLLOAD, so positive moments plot below the baseline,
                ' opposite to shear.
                If OptionShowMoments = True Then
                    Try
                        Yip = Yo + (MyG.Ymax - Zp) * SCLY + M(0) * SCLLOAD
                        Xi = Xo + (X(0) - MyG.Xmin) * SCLX
                        Xip = Xi
                        Yi = Yo + (MyG.Ymax - Zp) * SCLY
                        G.DrawLine(MyPenM, Xi, Yip, Xip, Yi)
                        For IN0 = 1 To IN2
                            Yi = Yo + (MyG.Ymax - Zp) * SCLY + M(IN0) * SCLLOAD
                            Xip = Xo + (X(IN0) - MyG.Xmin) * SCLX
                            G.DrawLine(MyPenM, Xi, Yip, Xip, Yi)
                            Xi = Xip
                            Yip = Yi
                        Next
                        Xip = Xi
                        Yi = Yo + (MyG.Ymax - Zp) * SCLY
                        G.DrawLine(MyPenM, Xi, Yip, Xip, Yi)
                    Catch ex As Exception

                    End Try

                    If Show_MinMax = True Then
                        Try
                            Dim st1 = " " & MyI.UnitM & "/" & MyI.UnitL

                            Dim Xp As Integer
                            Dim Yp As Integer
                            Dim SL As String
                            ' These are tested on ML/MR after the MomentEffective zeroing, so
                            ' pinned ends get no label; both sit 10 px above their end points,
                            ' with MR right-aligned.
                            If ML <> 0 Then
                                Yp = CInt(Yo + (MyG.Ymax - Zp) * SCLY + M(0) * SCLLOAD - 10)
                                Xp = CInt(Xo + (X(0) - MyG.Xmin) * SCLX)
                                SL = "ML= " & Math.Round(ML, MyI.RoundM) & st1
                                G.DrawString(SL, MyFont, SBr, Xp, Yp)
                            End If
                            If MR <> 0 Then
                                Yp = CInt(Yo + (MyG.Ymax - Zp) * SCLY + M(IN2) * SCLLOAD - 10)
                                Xp = CInt(Xo + (X(IN2) - MyG.Xmin) * SCLX)
                                SL = "MR= " & Math.Round(MR, MyI.RoundM) & st1
                                Xp = Xp - G.MeasureString(SL, MyFont, 100).ToSize.Width
                                G.DrawString(SL, MyFont, SBr, Xp, Yp)
                            End If

                            ' The Mc label is centred horizontally on Xp2, 10 px below the midspan
                            ' moment level.
                            If SP.M(MyN) <> 0 Then
                                MC = SP.M(MyN) / SP.S
                                Yp = CInt(Yo + (MyG.Ymax - Zp) * SCLY + MC * SCLLOAD + 10)
                                Xp = CInt(Xo + (Xp2 - MyG.Xmin) * SCLX)
                                SL = "Mc= " & Math.Round(MC, MyI.RoundM) & st1
                                Xp = Xp - G.MeasureString(SL, MyFont, 100).ToSize.Width / 2
                                G.DrawString(SL, MyFont, SBr, Xp, Yp)
                            End If


                        Catch ex As Exception

                        End Try
                    End If

                End If

            End If
            SB.Dispose()
            SBr.Dispose()
            MyPenM.Dispose()
            MyPenV.Dispose()
        End Sub

    End Class

End Module
