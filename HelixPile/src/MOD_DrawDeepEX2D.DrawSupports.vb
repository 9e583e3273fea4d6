' Draws excavation supports in a 2D side view onto a Graphics surface. Each Support is sent by its
' Type, and for struts and rakers also by StrutSectionType, to a drawing routine for that kind.
' Most routines also get the section object picked from a Project3D_Deep collection by
' Support.Index. DrawSupports walks the whole list and then, in a second pass, draws dashed links
' between supports that share reaction load, so those links sit on top. DrawSupport does the same
' dispatch for one support. Every routine maps model X/Z to pixels as offset plus (value minus
' axis start) times sign times scale, where a reversed axis starts at its max and flips the sign.
Imports System.Drawing.Drawing2D
Imports HelixPile.Mod_Math

Partial Module MOD_DrawDeepEX2D


    Partial Public Class DrawDeepEX2D
        ''' <summary>
        ''' Draws every support for stage StageCur and then the shared-load links. The transparency
        ''' level is worked out once here and passed to every per-type routine.
        ''' </summary>
        Public Shared Sub DrawSupports(ByRef g As Graphics, ByRef MySP As List(Of Support), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer,
                               ByVal SCLLOAD As Double,
                               ByRef StageCur As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection, ByRef OptShowAtExactX As Boolean, ByRef OptShowTiebackDimB As Boolean, ByRef P3 As Project3D_Deep)

            ' An empty list returns before either pass, so no shared-load links are drawn either.
            If MySP.Count = 0 Then Exit Sub

            ' The caller's level is raised to at least ShowTransparentMinSupports; for example, a
            ' minimum of 60 and TranLevel1 of 30 gives 60.
            Dim TranLevel As Double = Math.Max(ShowTransparentMinSupports, TranLevel1)

            For ISP As Integer = 0 To MySP.Count - 1

                ' In paper style the level becomes 150 and stays 150 for the rest of the loop.
                ' Supports that are inactive at this stage are skipped entirely. Outside paper
                ' style, inactive supports are still passed on, and each routine decides how to
                ' show them.
                If OptionDrawPaperStyle = True Then
                    TranLevel = 150
                    If MySP(ISP).IsActive(StageCur) = False Then Continue For
                End If

                Select Case MySP(ISP).Type


                    Case = eSupport.Tieback
                        ' When helical anchors are enabled, a helical tieback is not drawn in this
                        ' pass. When they are disabled, it is drawn as an ordinary tieback.
                        If MySP(ISP).IsHelicalAnchor And EnableHelicalAnchors = True Then
                        Else
                            ' Index selects the tieback section from P3.Tiebacks, so it must be a
                            ' valid position in that collection.
                            DrawTieback(g, MySP(ISP), P3.Tiebacks(MySP(ISP).Index), StageCur, MyXo, MyYo, MyG, MyI,
ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, OptShowTiebackDimB, DS)
                        End If

                    Case = eSupport.Strut
                        ' Section type 0 is concrete, 1 is hydraulic and 2 is timber; any other
                        ' value draws nothing for this strut.
                        Select Case MySP(ISP).StrutSectionType

                            Case = 0  'concrete
                                DrawStrut(g, MySP(ISP), P3.Struts(MySP(ISP).Index), StageCur, MyXo, MyYo, MyG, MyI,
                                            ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS)
                            Case = 1  'hydraulic

                                ' A hydraulic strut draws itself through its own object in
                                ' P3.HydraulicStruts, and also receives the support's
                                ' DetectPath.GRP.
                                P3.HydraulicStruts(MySP(ISP).Index).DrawStrutSupport(g, MySP(ISP), StageCur, MyXo, MyYo, MyG, MyI,
                                            ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS, MySP(ISP).DetectPath.GRP)

                            Case = 2 'timber
                                DrawStrut(g, MySP(ISP), P3.TimberStrutSections(MySP(ISP).Index), StageCur, MyXo, MyYo, MyG, MyI,
                                            ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS)
                        End Select

                    Case = eSupport.Raker
                        Select Case MySP(ISP).StrutSectionType
                            Case = 0  'concrete
                                DrawRaker(g, MySP(ISP), P3.Struts(MySP(ISP).Index), StageCur, MyXo, MyYo, MyG, MyI,
                                            ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS)
                            Case = 1 'hydraulic
                                P3.HydraulicStruts(MySP(ISP).Index).DrawStrutSupport(g, MySP(ISP), StageCur, MyXo, MyYo, MyG, MyI,
                                            ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS, MySP(ISP).DetectPath.GRP)
                            Case = 2 'timber
                                DrawRaker(g, MySP(ISP), P3.TimberStrutSections(MySP(ISP).Index), StageCur, MyXo, MyYo, MyG, MyI,
                                            ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS)
                        End Select

                    Case = eSupport.FloorSlab
                        ' The floor slab is the only support kind that receives the load scale
                        ' SCLLOAD.
                        DrawFloorSlab(g, MySP(ISP), P3.Slabs(MySP(ISP).Index), StageCur, MyXo, MyYo, MyG, MyI, SCLLOAD,
                                            ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont)

                    Case = eSupport.Fixed
                        DrawFixedSupport(g, MySP(ISP), StageCur, MyXo, MyYo, MyG, MyI,
                                            ShowTransparentB, TranLevel)

                    Case = eSupport.Spring
                        DrawSpringSupport(g, MySP(ISP), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel)

                    Case = eSupport.Waler
                        ' The waler also gets the module-level envelope flags and the exact-X
                        ' option, and it gets the whole project rather than a single section.
                        DrawWaleSupport(g, MySP(ISP), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel, DS, ShowStressCheckB, Show_Envelopes, Show_GlobalEnvelopes, OptShowAtExactX, P3)

                    Case = eSupport.AnchoredHeadPile
                        ' Copies the support's X and Z into the nested pile object so DrawSide
                        ' draws the pile at the support. These values stay written on the pile
                        ' after drawing.
                        MySP(ISP).MyPile.MyPile.MyPile.X = MySP(ISP).X
                        MySP(ISP).MyPile.MyPile.MyPile.Z = MySP(ISP).Z
                        ' The support's active state at this stage is passed to DrawSide as a flag
                        ' rather than used to skip the pile.
                        MySP(ISP).MyPile.DrawSide(g, MyG, StageCur, MyXo, MyYo, MyI, P3.NonHelicalSections, P3.HelicalAnchors,
                                                  ShowTransparentB, TranLevel, MyFont, ResultOptionB, MySP(ISP).IsActive(StageCur), False)
                        ' The stress-check overlay for the anchored head pile is drawn separately,
                        ' after the pile itself.
                        DrawSupportStressCheck(g, MySP(ISP), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, OptShowTiebackDimB, DS)

                    Case = eSupport.SoilNail, eSupport.GroundAnchor, eSupport.SoilReinforcement
                        ' These three kinds share one routine, which tells them apart by Type.
                        DrawSoilReinfSupport(g, MySP(ISP), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, P3)

                End Select

            Next


            'now draw link shared loads
            For ISP As Integer = 0 To MySP.Count - 1
                ' This runs after every support is drawn so the dashed links appear above them.
                ' The index overload checks the share before drawing anything.
                DrawSupportSharedLoadLink(g, ISP, MySP, MyG, MyI, MyXo, MyYo, StageCur)
            Next
        End Sub

        ''' <summary>
        ''' Single-support version of the dispatch in DrawSupports, and any change to one must be
        ''' mirrored in the other. It uses TranLevel exactly as given, with no minimum floor and no
        ''' paper-style skip of inactive supports. It draws no shared-load link.
        ''' </summary>
        Public Shared Sub DrawSupport(ByRef g As Graphics, ByVal MySP As Support, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer,
                               ByVal SCLLOAD As Double, ByRef StageCur As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection, ByRef OptShowAtExactX As Boolean, ByRef OptShowTiebackDimB As Boolean, ByRef P3 As Project3D_Deep)

            ' Each branch matches the corresponding branch in DrawSupports, including which P3
            ' collection Index refers to.
            Select Case MySP.Type
                Case = eSupport.Tieback
                    If MySP.IsHelicalAnchor And EnableHelicalAnchors = True Then
                    Else
                        DrawTieback(g, MySP, P3.Tiebacks(MySP.Index), StageCur, MyXo, MyYo, MyG, MyI,
ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, OptShowTiebackDimB, DS)
                    End If

                Case = eSupport.Strut
                    Select Case MySP.StrutSectionType
                        Case = 0  'concrete
                            DrawStrut(g, MySP, P3.Struts(MySP.Index), StageCur, MyXo, MyYo, MyG, MyI,
                                        ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS)
                        Case = 1  'hydraulic
                            P3.HydraulicStruts(MySP.Index).DrawStrutSupport(g, MySP, StageCur, MyXo, MyYo, MyG, MyI,
                                        ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS, MySP.DetectPath.GRP)
                        Case = 2  'timber
                            DrawStrut(g, MySP, P3.TimberStrutSections(MySP.Index), StageCur, MyXo, MyYo, MyG, MyI,
                                        ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS)
                    End Select

                Case = eSupport.Raker
                    Select Case MySP.StrutSectionType
                        Case = 0  'concrete
                            DrawRaker(g, MySP, P3.Struts(MySP.Index), StageCur, MyXo, MyYo, MyG, MyI,
                                        ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS)
                        Case = 1 'hydraulic
                            P3.HydraulicStruts(MySP.Index).DrawStrutSupport(g, MySP, StageCur, MyXo, MyYo, MyG, MyI,
                                        ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS, MySP.DetectPath.GRP)
                        Case = 2 'timber
                            DrawRaker(g, MySP, P3.TimberStrutSections(MySP.Index), StageCur, MyXo, MyYo, MyG, MyI,
                                        ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, DS)
                    End Select

                Case = eSupport.FloorSlab
                    DrawFloorSlab(g, MySP, P3.Slabs(MySP.Index), StageCur, MyXo, MyYo, MyG, MyI, SCLLOAD,
                                        ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont)

                Case = eSupport.Fixed
                    DrawFixedSupport(g, MySP, StageCur, MyXo, MyYo, MyG, MyI,
                                        ShowTransparentB, TranLevel)

                Case = eSupport.Spring
                    DrawSpringSupport(g, MySP, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel)

                Case = eSupport.Waler
                    DrawWaleSupport(g, MySP, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel, DS, ShowStressCheckB, Show_Envelopes, Show_GlobalEnvelopes, OptShowAtExactX, P3)

                Case = eSupport.AnchoredHeadPile
                    ' Like the list version, this writes the support position into the nested pile
                    ' object, and the values persist.
                    MySP.MyPile.MyPile.MyPile.X = MySP.X
                    MySP.MyPile.MyPile.MyPile.Z = MySP.Z
                    MySP.MyPile.DrawSide(g, MyG, StageCur, MyXo, MyYo, MyI, P3.NonHelicalSections, P3.HelicalAnchors, ShowTransparentB, TranLevel, MyFont, ResultOptionB, MySP.IsActive(StageCur), False)
                    DrawSupportStressCheck(g, MySP, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, OptShowTiebackDimB, DS)

                Case = eSupport.SoilNail, eSupport.GroundAnchor, eSupport.SoilReinforcement
                    DrawSoilReinfSupport(g, MySP, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, ResultOptionB, MyFont, P3)

            End Select

        End Sub
        ''' <summary>
        ''' Works out three pixel points along the support axis: the head at (X, Z), the end of the
        ''' free length Lfree, and the tip at Lfree + Lfix. While the support is active it draws the
        ''' fixed part, from tip to end of free length, in a style set by Type. It then draws the
        ''' whole tip-to-head line with whatever pen state is left, and finally writes the optional
        ''' GEO/STR check text.
        ''' </summary>
        Public Shared Sub DrawSoilReinfSupport(ByRef g As Graphics, ByRef SP As Support, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef P3 As Project3D_Deep)
            ' NS sizes the bar-point arrays to 11 entries (0 to 10), which matches the loops that
            ' use the literal 10.
            Const NS As Integer = 10
            ' A single pen is reused and changed throughout. The final tip-to-head line inherits
            ' the colour, width and dash left by whichever branch ran last.
            Dim LineColor As System.Drawing.Pen = New System.Drawing.Pen(Color.DimGray)

            ' Pixel coordinates are Integer, so each Double expression assigned to them is rounded
            ' to a whole pixel.
            Dim MyX, MyZx As Integer  'pile head
            Dim MyXo, MyZo As Integer 'pile tip
            Dim MyXo1, MyZo1 As Integer 'tie root pile

            Dim Sx As Single
            Dim Sy As Single
            Dim MyBrush As SolidBrush = New SolidBrush(Color.Black)

            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY

            Dim A As Double = SP.Angle * System.Math.PI / 180

            Dim SignX As Integer
            Dim Xmin As Double
            ' Axis mapping example: with Xo 50, ScaleX 20 and X 5, Xmin 0 gives 50+(5-0)*20 = 150.
            ' A reversed axis with Xmax 10 gives 50+(5-10)*(-1)*20 = 150 as well.
            If MyG.ReverseX = False Then
                SignX = 1
                Xmin = MyG.Xmin
            Else
                SignX = -1
                Xmin = MyG.Xmax
            End If

            Dim SignY As Integer
            Dim Zmin As Double
            If MyG.ReverseY = False Then
                SignY = 1
                Zmin = MyG.Ymin
            Else
                SignY = -1
                Zmin = MyG.Ymax
            End If

            'PILE
            MyX = Xo + (SP.X - Xmin) * SignX * ScaleX
            ' Z uses the same mapping, with ReverseY choosing Ymin or Ymax.
            MyZx = Yo + (SP.Z - Zmin) * SignY * ScaleY


            'TIEBACk root in pile - Calculate mapping coordinates

            MyXo1 = Xo + (SP.X - SP.Lfree * Math.Cos(SP.Angle * System.Math.PI / 180) - Xmin) * SignX * ScaleX
            ' End of the free length, found by stepping Lfree back from the head along the angle.
            ' For example, angle 0° and Lfree 3 give (X-3, Z), and angle 90° gives (X, Z-3).
            MyZo1 = Yo + (SP.Z - SP.Lfree * Math.Sin(SP.Angle * System.Math.PI / 180) - Zmin) * SignY * ScaleY

            ' The tip lies Lfree + Lfix back from the head along the same direction.
            MyXo = Xo + (SP.X - (SP.Lfree + SP.Lfix) * Math.Cos(SP.Angle * System.Math.PI / 180) - Xmin) * SignX * ScaleX
            MyZo = Yo + (SP.Z - (SP.Lfree + SP.Lfix) * Math.Sin(SP.Angle * System.Math.PI / 180) - Zmin) * SignY * ScaleY


            ' Default pen is dashed dim gray, width 3. It is what the tip-to-head line uses when
            ' the support is inactive or its type reaches Case Else.
            LineColor.Color = Color.DimGray
            LineColor.DashStyle = Drawing2D.DashStyle.Dash
            LineColor.Width = 3

            ' The fixed part is drawn in colour only at stages where the support is active.
            If SP.IsActive(MyStage) Then
                Select Case SP.Type

                    Case = eSupport.SoilNail

                        ' For soil nails, Index refers to P3.SteelStrips. A strip that is not a
                        ' steel grid is drawn as one plain solid crimson line.
                        If P3.SteelStrips(SP.Index).Is_SteelGrid = False Then

                            LineColor.DashStyle = Drawing2D.DashStyle.Solid
                            LineColor.Color = Color.Crimson
                            LineColor.Width = 3
                            ' Width is at least 3 px, or Ec converted to pixels if that is larger;
                            ' for example, Ec*ConvDX of 0.2 with ScaleX 20 gives 4 px.
                            LineColor.Width = Math.Max(LineColor.Width, P3.SteelStrips(SP.Index).Ec * MyI.ConvDX * ScaleX)

                            ' Transparency keeps the RGB values and replaces the alpha with
                            ' TranLevel.
                            If ShowTransparentB = True Then LineColor.Color = Drawing.Color.FromArgb(TranLevel, LineColor.Color.R, LineColor.Color.G, LineColor.Color.B)
                            g.DrawLine(LineColor, MyXo, MyZo, MyXo1, MyZo1)

                        Else


                            Dim dx As Double
                            Dim dy As Double

                            'Calculate & Draw Bars
                            dx = (MyXo1 - MyXo) / 10
                            dy = (MyZo1 - MyZo) / 10
                            Dim Xs(NS) As Single
                            Dim Ys(NS) As Single
                            Xs(0) = MyXo
                            Ys(0) = MyZo
                            For i As Integer = 1 To 10
                                Xs(i) = Xs(0) + dx * i
                                Ys(i) = Ys(0) + dy * i
                            Next i


                            LineColor.DashStyle = Drawing2D.DashStyle.Solid
                            LineColor.Color = Color.Crimson
                            LineColor.Width = 2
                            ' Width comes from the bar diameter R.D, scaled to pixels, with a
                            ' minimum of 2 px.
                            LineColor.Width = Math.Max(LineColor.Width, P3.SteelStrips(SP.Index).R.D * MyI.ConvDX * ScaleX)

                            If ShowTransparentB = True Then LineColor.Color = Drawing.Color.FromArgb(TranLevel, LineColor.Color.R, LineColor.Color.G, LineColor.Color.B)
                            g.DrawLine(LineColor, MyXo, MyZo, MyXo1, MyZo1)
                            ' Small 3x3 black circles mark the 11 points, each with its top-left
                            ' corner at the point. Afterwards the colour goes back to crimson, so
                            ' the tip-to-head line is drawn in crimson.
                            LineColor.Color = Color.Black
                            For i As Integer = 0 To 10
                                g.DrawEllipse(LineColor, Xs(i), Ys(i), 3, 3)
                            Next i
                            LineColor.Color = Color.Crimson

                        End If
                    ' Soil reinforcement uses the same 11-point bar layout as a steel-grid nail,
                    ' but in dark gray.
                    Case = eSupport.SoilReinforcement
                        'Calculate & Draw Bars
                        Dim dx As Double
                        Dim dy As Double
                        dx = (MyXo1 - MyXo) / 10
                        dy = (MyZo1 - MyZo) / 10
                        Dim Xs(NS) As Single
                        Dim Ys(NS) As Single
                        Xs(0) = MyXo
                        Ys(0) = MyZo
                        For i As Integer = 1 To 10
                            Xs(i) = Xs(0) + dx * i
                            Ys(i) = Ys(0) + dy * i
                        Next i

                        LineColor.DashStyle = Drawing2D.DashStyle.Solid
                        LineColor.Color = Color.DarkGray
                        LineColor.Width = 2
                        ' Width is taken from SteelStrips(SP.Index).R.D, so reinforcement also
                        ' indexes the SteelStrips collection.
                        LineColor.Width = Math.Max(LineColor.Width, P3.SteelStrips(SP.Index).R.D * MyI.ConvDX * ScaleX)

                        If ShowTransparentB = True Then LineColor.Color = Drawing.Color.FromArgb(TranLevel, LineColor.Color.R, LineColor.Color.G, LineColor.Color.B)
                        g.DrawLine(LineColor, MyXo, MyZo, MyXo1, MyZo1)
                        LineColor.Color = Color.Black
                        For i As Integer = 0 To 10
                            g.DrawEllipse(LineColor, Xs(i), Ys(i), 3, 3)
                        Next i
                        ' Restores dark gray after the black circles, so the tip-to-head line is
                        ' drawn in dark gray.
                        LineColor.Color = Color.DarkGray

                    ' A ground anchor is a solid dark green line of fixed width 2, with no
                    ' section-based width.
                    Case = eSupport.GroundAnchor
                        LineColor.DashStyle = Drawing2D.DashStyle.Solid
                        LineColor.Color = Color.DarkGreen
                        LineColor.Width = 2
                        If ShowTransparentB = True Then LineColor.Color = Drawing.Color.FromArgb(TranLevel, LineColor.Color.R, LineColor.Color.G, LineColor.Color.B)
                        g.DrawLine(LineColor, MyXo, MyZo, MyXo1, MyZo1)

                    ' Any other type leaves the pen as the default dashed gray.
                    Case Else

                End Select

            End If

            ' Reapplies the TranLevel alpha, because the branches above may have reset the colour
            ' to an opaque one.
            If ShowTransparentB = True Then LineColor.Color = Drawing.Color.FromArgb(TranLevel, LineColor.Color.R, LineColor.Color.G, LineColor.Color.B)
            If ShowTransparentB = True Then LineColor.Color = Drawing.Color.FromArgb(TranLevel, LineColor.Color.R, LineColor.Color.G, LineColor.Color.B)
            ' With stress checks shown, the stress colour replaces the pen colour, including any
            ' transparency, while the support is active.
            If SP.IsActive(MyStage) And ShowStressCheckB = True Then LineColor.Color = SupportStressColor(SP, MyStage, False, ResultOptionB)

            ' The full line from tip to head is drawn over the fixed part, using the width and
            ' dash already set on the pen.
            g.DrawLine(LineColor, MyXo, MyZo, MyX, MyZx)


            'write max-min values for stress check
            If SP.IsActive(MyStage) And ShowStressCheckB = True And Show_MinMax = True Then
                ' Shows the stage value by default. The envelope maximum replaces it, and the
                ' global envelope replaces that, so the global envelope wins when both flags are
                ' on. Values are rounded to 3 decimals.
                Dim checkTEXTGEO As String = CStr(Math.Round(SP.StressCheckGEO(MyStage), 3))
                If Show_Envelopes = True Then checkTEXTGEO = CStr(Math.Round(SP.StressCheckMaxGEO, 3))
                If Show_GlobalEnvelopes = True Then checkTEXTGEO = CStr(Math.Round(SP.StressCheckMaxGEOGlobal, 3))
                checkTEXTGEO = "GEO= " & checkTEXTGEO

                ' STR text follows the same precedence as GEO.
                Dim checkTEXTSTR As String = CStr(Math.Round(SP.StressCheckSTR(MyStage), 3))
                If Show_Envelopes = True Then checkTEXTSTR = CStr(Math.Round(SP.StressCheckMaxSTR, 3))
                If Show_GlobalEnvelopes = True Then checkTEXTSTR = CStr(Math.Round(SP.StressCheckMaxSTRGlobal, 3))
                checkTEXTSTR = "STR= " & checkTEXTSTR


                Dim FullCheckTEXT As String = checkTEXTGEO & vbCrLf & checkTEXTSTR
                ' SFac is the sign of the angle's cosine, with -1 turned into 0. At 30° it is 1
                ' and the text ends at the tip; at 150° it is 0 and the text starts at the tip.
                Dim SFac As Double = Math.Cos(SP.Angle * System.Math.PI / 180) / Math.Abs(Math.Cos(SP.Angle * System.Math.PI / 180))
                If SFac < 0 Then SFac = 0
                ' The text is measured with a 200 px layout width, so longer text wraps to that
                ' width.
                Sx = MyXo - g.MeasureString(FullCheckTEXT, MyFont, 200).ToSize.Width * SFac
                ' The text block is centred vertically on the tip.
                Sy = MyZo - 0.5 * g.MeasureString(FullCheckTEXT, MyFont, 200).ToSize.Height
                g.DrawString(FullCheckTEXT, MyFont, MyBrush, Sx, Sy)

            End If

            ' The pen and brush are created in this routine, so they are disposed here.
            LineColor.Dispose()
            MyBrush.Dispose()


        End Sub

        ''' <summary>
        ''' Index overload that checks a support's load share before drawing. The share flag must be
        ''' set, and the target index must be non-negative, not the support itself, and within the
        ''' list. Only then is the Support overload called with the source and target.
        ''' </summary>
        Public Shared Sub DrawSupportSharedLoadLink(ByRef g As Graphics, ByRef iSP As Integer, ByRef MySP As List(Of Support), ByRef MyG As GraphSetting, MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyN As Integer)

            'check that the support shares loads from another support
            If MySP(iSP).ShareReactionload = True AndAlso MySP(iSP).SharedSupportIndex >= 0 AndAlso MySP(iSP).SharedSupportIndex <> iSP Then
                ' Upper bound check, so a stale SharedSupportIndex past the end of the list draws
                ' nothing instead of throwing.
                Dim CheckIndex As Integer = MySP.Count - 1
                If MySP(iSP).SharedSupportIndex <= CheckIndex Then
                    DrawSupportSharedLoadLink(g, MySP(iSP), MySP(MySP(iSP).SharedSupportIndex), MyG, MyI, MyXo, MyYo, MyN)
                End If
            End If


        End Sub
        ''' <summary>
        ''' Draws a dashed bracket from MySP1 to MySP2, but only when both supports are active at
        ''' stage MyN.
        ''' </summary>
        Public Shared Sub DrawSupportSharedLoadLink(ByRef g As Graphics, ByRef MySP1 As Support, ByRef MySP2 As Support, ByRef MyG As GraphSetting, MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyN As Integer)


            If MySP1.IsActive(MyN) = True AndAlso MySP2.IsActive(MyN) = True Then
                ' Gives +1 or -1 depending on the sign of the cosine of MySP1's angle, which
                ' decides which side of MySP1 the bracket sticks out on.
                Dim DIRsupportX As Integer = Math.Cos(Mod_Math.RAD(MySP1.Angle)) / Math.Abs(Math.Cos(Mod_Math.RAD(MySP1.Angle)))


                Dim LineColor As System.Drawing.Pen = New System.Drawing.Pen(Color.DarkGreen)
                LineColor.DashStyle = Drawing2D.DashStyle.Dash
                ' The dash pattern is 5 units on and 5 off, in multiples of the default pen width,
                ' starting 3 units into the pattern.
                LineColor.DashOffset = 3
                Dim Intervals(1) As Single
                Intervals(0) = 5
                Intervals(1) = 5
                LineColor.DashPattern = Intervals

                Dim MyPoint(3) As Point
                Dim OFFSET As Integer = 20

                'Create points that define line.
                MyPoint(0).X = MyXo + (MySP1.X - If(MyG.ReverseX, MyG.Xmax, MyG.Xmin)) * If(MyG.ReverseX, -1, 1) * MyG.ScaleX
                ' This mapping follows ReverseX and ReverseY in the same way as the supports.
                MyPoint(0).Y = MyYo + (MySP1.Z - If(MyG.ReverseY, MyG.Ymax, MyG.Ymin)) * If(MyG.ReverseY, -1, 1) * MyG.ScaleY
                MyPoint(3).X = MyXo + (MySP2.X - If(MyG.ReverseX, MyG.Xmax, MyG.Xmin)) * If(MyG.ReverseX, -1, 1) * MyG.ScaleX
                MyPoint(3).Y = MyYo + (MySP2.Z - If(MyG.ReverseY, MyG.Ymax, MyG.Ymin)) * If(MyG.ReverseY, -1, 1) * MyG.ScaleY
                ' Example: MySP1 at (100,200), MySP2 at (100,260) and direction +1 give the points
                ' (100,200), (120,200), (120,260), (100,260). The result is a horizontal step out,
                ' a vertical run, and a step back in.
                MyPoint(1).X = MyPoint(0).X + DIRsupportX * OFFSET
                MyPoint(1).Y = MyPoint(0).Y
                MyPoint(2).X = MyPoint(1).X
                MyPoint(2).Y = MyPoint(3).Y

                'draw multiple line segments
                Dim myPath As GraphicsPath = New GraphicsPath()
                ' AddLines joins the four points into one open figure, so the bracket is drawn as
                ' a single dashed path.
                myPath.AddLines(MyPoint)
                g.DrawPath(LineColor, myPath)
                ' The path and pen are created in this routine, so they are disposed here once
                ' drawn.
                myPath.Dispose()
                LineColor.Dispose()

            End If


        End Sub

    End Class

End Module
