' Draws one soil nail on the section view and prepares the node and stage arrays that hold its
' bond results. Draw renders the grout body, tendon, bearing plate and optional stress labels.
' DrawResult adds force arrows, and DrawDistribution fills the skin-friction profiles along the
' nail. All three map model coordinates to pixels through the GraphSetting scale, minimum/maximum
' and reverse flags. SetNailElements must run before SetNailSkinFrictionsAtEachNode: it places the
' nodes Xi/Zi and sizes the (node, stage) and per-stage arrays. The friction routine then fills
' those arrays and integrates bond resistance from the nail end back to the head.
Imports System.Math
Partial Module MOD_SlopeStabl

    Partial Public Class SoilNail



        ''' <summary>
        ''' Draws the nail for stage MyStage. A thick outline is drawn from (X2,Z2) to the start of
        ''' the bonded zone, then a narrower fill in the fixture colour over it. The tendon runs
        ''' from (X2,Z2) to the head, followed by the plate, its link to the head and, when
        ''' requested, stress labels. Inactive stages use dashed or grey styling.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByVal MyTB As MOD_Tiebacks.Tieback, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer,
                         ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation,
                         ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer,
                         ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font,
                         ByRef BearingPlates As List(Of BearingPlate))
            Dim DOT As Pen = New Pen(Color.DimGray)
            Dim px1, py1, px2, py2 As Integer
            Dim px3, py3, px4, py4 As Integer
            Dim px5, py5 As Integer
            Dim S As SolidBrush = New SolidBrush(Color.Black)
            Dim X_TEXT As Single
            Dim Y_TEXT As Single
            Dim TestString As String
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY
            Dim Xo_TB As Double
            Dim XX As Integer
            Dim LX As Double
            Dim Yo_TB As Double
            Dim YY As Integer
            Dim LY As Double
            If Not MyG.ReverseX Then
                XX = 1 : LX = MyG.Xmin
            Else
                XX = -1 : LX = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                YY = 1 : LY = MyG.Ymin
            Else
                YY = -1 : LY = MyG.Ymax
            End If
            ' Model-to-pixel mapping: for example, Xmin=0, ScaleX=10, X=5 and Xo=50 give 100; with
            ' ReverseX and Xmax=20 the same X gives 50+(5-20)*(-1)*10=200.
            px1 = CInt(Xo + (X - LX) * XX * ScaleX)
            py1 = CInt(Yo + (Z - LY) * YY * ScaleY)
            ' Point Lfree back from the head along the nail angle, i.e. where the bonded zone
            ' begins; px3/py3 below is the far end (X2,Z2).
            px2 = CInt(Xo + (X - Lfree * Cos(Angle * PI / 180.0) - LX) * XX * ScaleX)
            py2 = CInt(Yo + (Z - Lfree * Sin(Angle * PI / 180.0) - LY) * YY * ScaleY)
            px3 = CInt(Xo + (X2 - LX) * XX * ScaleX)
            py3 = CInt(Yo + (Z2 - LY) * YY * ScaleY)

            ' Default look for a stage where the nail is not active: dashed grey, 3 px.
            DOT.Color = Color.DimGray : DOT.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash : DOT.Width = 3
            If Me.IsActive(MyStage) Then
                DOT.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid : DOT.Color = Color.Black : DOT.Width = 3
                ' The outline is at least 3 px, or the grout diameter Dfix converted by ConvDX and
                ' scaled to pixels if that is wider.
                DOT.Width = Max(DOT.Width, MyTB.Dfix * MyI.ConvDX * ScaleX)
                If ShowTransparentB Then
                    DOT.Color = Color.FromArgb(TranLevel, CInt(DOT.Color.R), CInt(DOT.Color.G), CInt(DOT.Color.B))
                End If
                ' This wide black stroke is partly covered by the narrower fixture-colour stroke
                ' drawn next, so it shows as a border around the grout body.
                g.DrawLine(DOT, px3, py3, px2, py2)
                DOT.Color = MyTB.FixColor
                ' Two pixels narrower than the outline, but never below 1 px.
                DOT.Width = Max(DOT.Width - 2.0F, 1.0F)
            End If
            ' Applied again because the colour was replaced by FixColor, which dropped the alpha
            ' set above.
            If ShowTransparentB Then
                DOT.Color = Color.FromArgb(TranLevel, CInt(DOT.Color.R), CInt(DOT.Color.G), CInt(DOT.Color.B))
            End If

            ' Any exception while picking the GEO stress colour leaves the current pen colour in
            ' place.
            Try
                If ShowStressCheckB And Me.IsActive(MyStage) Then DOT.Color = Me.SupportStressColor(MyStage, 2, ResultOptionB)
            Catch ex As Exception
            End Try
            g.DrawLine(DOT, px3, py3, px2, py2)
            DOT.Width = 2 : DOT.Color = Color.DimGray
            If Me.IsActive(MyStage) Then DOT.Color = MyTB.StrandColor
            If ShowTransparentB Then
                DOT.Color = Color.FromArgb(TranLevel, CInt(DOT.Color.R), CInt(DOT.Color.G), CInt(DOT.Color.B))
            End If
            ' The tendon spans the full length, from the far end to the head, on top of the grout
            ' body.
            g.DrawLine(DOT, px3, py3, px1, py1)
            'DRAW BEARING PLATE
            Dim TT As Double = BearingPlates(Me.PlateIndex).B * MyI.ConvDX
            Dim HXp As Double = TT * Cos(Me.AnglePlate * PI / 180.0)
            Dim HYp As Double = TT * Sin(Me.AnglePlate * PI / 180.0)

            px4 = CInt(Xo + (PlateConnectPosition.X + HXp - LX) * XX * ScaleX)
            px5 = CInt(Xo + (PlateConnectPosition.X - HXp - LX) * XX * ScaleX)
            py4 = CInt(Yo + (PlateConnectPosition.Y + HYp - LY) * YY * ScaleY)
            py5 = CInt(Yo + (PlateConnectPosition.Y - HYp - LY) * YY * ScaleY)

            ' Plate stroke thickness follows t1 converted and scaled, with a minimum of 2 px.
            DOT.Width = Math.Max(2, (BearingPlates(Me.PlateIndex).t1 * MyI.ConvDX * ScaleX))
            DOT.Color = Color.DarkGreen
            If Me.IsActive(MyStage) = False Then DOT.Color = Color.LightGray
            ' The colour chosen here is replaced in the block below by the larger of the two plate
            ' ratios, for the stage, the envelope or the global envelope.
            If Me.IsActive(MyStage) And ShowStressCheckB Then DOT.Color = Me.SupportStressColor(MyStage, 1, ResultOptionB)
            If Me.IsActive(MyStage) And ShowStressCheckB Then
                DOT.Color = interpolatedColor(Max(PlateRATM(MyStage), PlateRATP(MyStage)))
                If Show_Envelopes Then DOT.Color = interpolatedColor(Max(PlateRATMmax, PlateRATPmax))
                If Show_GlobalEnvelopes Then DOT.Color = interpolatedColor(Max(PlateRATMmaxGlobal, PlateRATPmaxGlobal))
                'MIND YOU THAT SHOWGLOBALENVELOPE OVERRIDES SHOWENVELOPES IN CASE THE SHOWING ACTIVATED IS "SHOWMAX"
            End If

            g.DrawLine(DOT, px4, py4, px5, py5)
            px4 = CInt(Xo + (PlateConnectPosition.X - LX) * XX * ScaleX)
            py4 = CInt(Yo + (PlateConnectPosition.Y - LY) * YY * ScaleY)
            ' Joins the plate centre to the nail head with the same pen.
            g.DrawLine(DOT, px4, py4, px1, py1)

            If Me.IsActive(MyStage) And ShowStressCheckB And Show_MinMax Then
                ' Round returns a Double, which is converted implicitly to text; the envelope
                ' flags replace the stage value in turn.
                TestString = Round(Me.StressCheckGEO(MyStage), 3)
                If Show_Envelopes Then TestString = Round(StressCheckMaxGEO, 3)
                If Show_GlobalEnvelopes Then TestString = Round(StressCheckMaxGEOGlobal, 3)
                TestString = "GEO= " & TestString & vbCrLf
                Dim TestString2 As String = Round(Me.StressCheckSTR(MyStage), 3)
                If Show_Envelopes Then TestString2 = Round(StressCheckMaxSTR, 3)
                If Show_GlobalEnvelopes Then TestString2 = Round(StressCheckMaxSTRGlobal, 3)
                TestString2 = "STR= " & TestString2
                TestString = TestString & TestString2
                ' dir is the sign of cos(Angle), +1 or -1, and negatives are then set to 0. A nail
                ' whose cosine is positive gets its label shifted right by the label width from
                ' the far end.
                Dim dir As Double = Cos(Angle * PI / 180.0) / Abs(Cos(Angle * PI / 180.0))
                If dir < 0 Then dir = 0.0
                X_TEXT = px3 + (g.MeasureString(TestString, MyFont, 200).ToSize.Width * dir)
                ' Centres the two-line label vertically on the far end of the nail.
                Y_TEXT = py3 - (0.5 * g.MeasureString(TestString, MyFont, 200).ToSize.Height)
                g.DrawString(TestString, MyFont, S, X_TEXT, Y_TEXT)

                TestString = "RATP= " & Round(Me.PlateRATP(MyStage), 3) & vbCrLf
                TestString += "RATM= " & Round(Me.PlateRATM(MyStage), 3)
                If Show_Envelopes Then
                    TestString = "RATP= " & Round(Me.PlateRATPmax, 3) & vbCrLf
                    TestString += "RATM= " & Round(Me.PlateRATMmax, 3)
                End If
                If Show_GlobalEnvelopes Then
                    TestString = "RATP= " & Round(Me.PlateRATPmaxGlobal, 3) & vbCrLf
                    TestString += "RATM= " & Round(Me.PlateRATMmaxGlobal, 3)
                End If

                px3 = CInt(Xo + (PlateConnectPosition.X - LX) * XX * ScaleX)
                py3 = CInt(Yo + (PlateConnectPosition.Y - LY) * YY * ScaleY)
                ' dir is 0 or 1 at this point, so this sets it to 0 and the width term below drops
                ' out.
                If dir >= 0 Then dir = 0.0
                ' The plate label starts at the connection point, offset horizontally by
                ' 10·cos(Angle) pixels and centred vertically.
                X_TEXT = px3 - g.MeasureString(TestString, MyFont, 200).ToSize.Width * dir + 10.0 * Cos(Angle * PI / 180.0)
                Y_TEXT = py3 - (0.5 * g.MeasureString(TestString, MyFont, 200).ToSize.Height)
                g.DrawString(TestString, MyFont, S, X_TEXT, Y_TEXT)
            End If
            DOT.Dispose() : S.Dispose()

        End Sub
        ''' <summary>
        ''' For an active stage, draws the axial force arrow at the nail's shear-plane intersection,
        ''' the head reaction at the plate connection, and optionally the shear force arrow. Which
        ''' stage, envelope or global-envelope values are used follows the Show_Envelopes and
        ''' Show_GlobalEnvelopes flags.
        ''' </summary>
        Public Sub DrawResult(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer,
                         ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef MyFont As Font, ByRef SCLdraw As Double)
            If Me.IsActive(MyStage) Then
                Dim DOT As Pen = New Pen(Color.DarkGreen)
                Dim px1, py1, px2, py2 As Integer
                Dim TextBrush As SolidBrush = New SolidBrush(Color.Black)
                Dim ScaleX As Double = MyG.ScaleX
                Dim ScaleY As Double = MyG.ScaleY
                Dim Xo_TB As Double
                Dim XX As Integer
                Dim LX As Double
                Dim Yo_TB As Double
                Dim YY As Integer
                Dim LY As Double
                If Not MyG.ReverseX Then
                    XX = 1 : LX = MyG.Xmin
                Else
                    XX = -1 : LX = MyG.Xmax
                End If
                If Not MyG.ReverseY Then
                    YY = 1 : LY = MyG.Ymin
                Else
                    YY = -1 : LY = MyG.Ymax
                End If
                px1 = CInt(Xo + (X - LX) * XX * ScaleX)
                py1 = CInt(Yo + (Z - LY) * YY * ScaleY)

                px2 = CInt(Xo + (PlateConnectPosition.X - LX) * XX * ScaleX)
                py2 = CInt(Yo + (PlateConnectPosition.Y - LY) * YY * ScaleY)
                Dim TEXT As String
                Dim AngleShear As Double = Angle * PI / 180.0

                Try
                    ' Converts the nail angle from model space to screen space, where ScaleX and
                    ' ScaleY can differ. Atan returns only -π/2..π/2, so π is added back when the
                    ' original pointed to negative x. For example, 150° at equal scales gives
                    ' Atan(tan 150°) = -30°, which becomes 150°.
                    If Not AngleShear = 0 And Not Angle = 180.0 And Not Angle = -180.0 Then
                        Dim A_NEW As Double
                        A_NEW = AngleShear
                        AngleShear = Atan(ScaleY * Tan(AngleShear) / (ScaleX))
                        If Cos(A_NEW) < 0 And Cos(AngleShear) > 0 Then AngleShear = AngleShear + PI
                    End If
                Catch ex As Exception
                End Try
                Dim Load As Double
                Dim LoadHead As Double
                ' Each load is divided by S; the global-envelope flag is checked last, so it wins
                ' over the envelope flag.
                LoadHead = Me.Fhead(MyStage) / S
                If Show_Envelopes Then LoadHead = Me.FheadMax / S
                If Show_GlobalEnvelopes Then LoadHead = Me.FheadMaxGlobal / S
                ' Three cases: per-stage values, the envelope, or the global envelope (Rmax). A
                ' zero load skips both arrows and goes straight to the shear arrow at label 1245.
                If Not Show_GlobalEnvelopes And Not Show_Envelopes Then
                    Load = Me.Fx(MyStage) / S
                    If Load = 0 Then GoTo 1245
                    px1 = CInt(Xo + (Me.XintShear(MyStage) - LX) * XX * ScaleX)
                    py1 = CInt(Yo + (Me.ZintShear(MyStage) - LY) * YY * ScaleY)
                ElseIf Not Show_GlobalEnvelopes Then
                    Load = Me.FxMAX(MyStage) / S
                    If Load = 0 Then GoTo 1245
                    px1 = CInt(Xo + (Me.XintShearMAX(MyStage) - LX) * XX * ScaleX)
                    py1 = CInt(Yo + (Me.ZintShearMAX(MyStage) - LY) * YY * ScaleY)
                Else
                    Load = Me.Rmax / S
                    If Load = 0 Then GoTo 1245
                    px1 = CInt(Xo + (Me.XintShearMAX(MyStage) - LX) * XX * ScaleX)
                    py1 = CInt(Yo + (Me.ZintShearMAX(MyStage) - LY) * YY * ScaleY)
                End If

                ' DirLoad + π - AngleShear differs from π - AngleShear by one full turn, so the
                ' arrow direction is the same.
                Dim DirLoad As Double = (-2.0 * PI)
                TEXT = Round(System.Math.Abs(Load), 2) & " " & MyI.UnitWL
                ' Under global envelopes, the global value is added in brackets only when it
                ' differs from Rmax.
                If Show_GlobalEnvelopes Then If Not Me.Rmax = Me.RmaxGlobal Then TEXT = TEXT & " (" & Round(System.Math.Abs(Me.RmaxGlobal / S), 2) & " " & MyI.UnitWL & ")"
                MODgraphs.DrawLeader(g, px1, py1, Load * SCLdraw, DirLoad + PI - AngleShear, 10.0, 0, TEXT, DOT, MyFont, True)
                ' The head reaction arrow is drawn only for a positive head force.
                If LoadHead > 0 Then
                    TEXT = "Rhead= " & Round(System.Math.Abs(LoadHead), 2) & " " & MyI.UnitWL
                    MODgraphs.DrawLeader(g, px2, py2, LoadHead * SCLdraw, DirLoad + PI - AngleShear, 10.0, 0, TEXT, DOT, MyFont, True)
                End If
1245:
                Try
                    ' The shear arrow is drawn perpendicular to the nail: the screen angle is
                    ' rotated a quarter turn per unit of DRside. Any exception here is ignored, so
                    ' a missing value draws no arrow.
                    If IncludeShear And Me.Tshear(MyStage) > 0 Then
                        Load = Me.Tshear(MyStage) / S : px1 = CInt(Xo + (Me.XintShear(MyStage) - LX) * XX * ScaleX) : py1 = CInt(Yo + (Me.ZintShear(MyStage) - LY) * YY * ScaleY)
                        Dim UU As Double = (AngleShear + (Me.DRside(MyStage) * PI / 2.0))
                        MODgraphs.DrawLeader(g, px1, py1, Load * SCLdraw, DirLoad + PI - UU, 1.0, 0, Round(System.Math.Abs(Load), 2) & " " & MyI.UnitWL, Pens.DarkViolet, MyFont, True)
                    End If
                Catch ex As Exception
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Fills two profiles along the nail for an active stage: SFdistribute in orange, then
        ''' SFdistributeMOB in dark green on top. Each starts at the head, goes through every node
        ''' offset sideways by load*SCLdraw/S pixels, ends at (X2,Z2), and closes back along the
        ''' nail axis. Both use alpha TranLevel.
        ''' </summary>
        Public Sub DrawDistribution(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef MyFont As Font, ByRef SCLdraw As Double, ByRef TranLevel As Integer)
            If Me.IsActive(MyStage) Then
                Dim DOT As Pen = New Pen(Color.DarkGreen)
                Dim px1, py1, px2, py2 As Integer
                Dim X_TEXT As Single
                Dim Y_TEXT As Single
                Dim Brs As SolidBrush = New SolidBrush(Color.Orange)
                Dim ScaleX As Double = MyG.ScaleX
                Dim ScaleY As Double = MyG.ScaleY
                Dim load, DirLoad As Double
                Dim P1, P2, P3, P4 As Point
                Dim AngleShear As Double
                Dim Pth As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath
                Dim msh As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath

                AngleShear = Angle * PI / 180.0
                ' Flipping by π when the cosine is negative keeps positive loads on the same side
                ' of the nail for nails pointing either way.
                If Cos(AngleShear) < 0 Then AngleShear = AngleShear - PI
                ' This mapping follows ReverseX and ReverseY in the same way as Draw.
                Dim XX As Integer
                Dim LX As Double
                Dim YY As Integer
                Dim LY As Double
                If Not MyG.ReverseX Then
                    XX = 1 : LX = MyG.Xmin
                Else
                    XX = -1 : LX = MyG.Xmax
                End If
                If Not MyG.ReverseY Then
                    YY = 1 : LY = MyG.Ymin
                Else
                    YY = -1 : LY = MyG.Ymax
                End If
                px1 = CInt(Xo + (X - LX) * XX * ScaleX) : py1 = CInt(Yo + (Z - LY) * YY * ScaleY)
                For i = 0 To Me.Xi.GetUpperBound(0)
                    load = Me.SFdistribute(i, MyStage) * SCLdraw / S
                    ' (-sin, cos) is perpendicular to the axis (cos, sin). The offset is already
                    ' in pixels, so it is multiplied only by the reverse signs, not by
                    ' ScaleX/ScaleY.
                    px2 = CInt(Xo + (Me.Xi(i) - LX) * XX * ScaleX - load * Sin(AngleShear) * XX)
                    py2 = CInt(Yo + (Me.Zi(i) - LY) * YY * ScaleY + load * Cos(AngleShear) * YY)
                    Pth.AddLine(px1, py1, px2, py2)
                    px1 = px2 : py1 = py2
                Next i
                px2 = CInt(Xo + (X2 - LX) * XX * ScaleX) : py2 = CInt(Yo + (Z2 - LY) * YY * ScaleY)
                Pth.AddLine(px1, py1, px2, py2)
                ' Closing joins (X2,Z2) back to the head, so the filled area lies between the
                ' profile and the nail axis.
                Pth.CloseFigure()
                Brs.Color = Color.FromArgb(TranLevel, CInt(Brs.Color.R), CInt(Brs.Color.G), CInt(Brs.Color.B))
                g.FillPath(Brs, Pth)
                px1 = CInt(Xo + (X - LX) * XX * ScaleX) : py1 = CInt(Yo + (Z - LY) * YY * ScaleY)
                For i = 0 To Me.Xi.GetUpperBound(0)
                    load = Me.SFdistributeMOB(i, MyStage) * SCLdraw / S
                    px2 = CInt(Xo + (Me.Xi(i) - LX) * XX * ScaleX - load * Sin(AngleShear) * XX)
                    py2 = CInt(Yo + (Me.Zi(i) - LY) * YY * ScaleY + load * Cos(AngleShear) * YY)
                    msh.AddLine(px1, py1, px2, py2)
                    px1 = px2 : py1 = py2
                Next i
                px2 = CInt(Xo + (X2 - LX) * XX * ScaleX) : py2 = CInt(Yo + (Z2 - LY) * YY * ScaleY)
                msh.AddLine(px1, py1, px2, py2)
                msh.CloseFigure()
                ' Drawn after the orange fill, so where they overlap the mobilised profile shows
                ' on top.
                Brs.Color = Color.DarkGreen
                Brs.Color = Color.FromArgb(TranLevel, CInt(Brs.Color.R), CInt(Brs.Color.G), CInt(Brs.Color.B))
                g.FillPath(Brs, msh)
                DOT.Dispose() : Brs.Dispose() : Pth.Dispose() : msh.Dispose()
            End If
        End Sub
        ''' <summary>
        ''' Returns the interpolated colour for a stress-check ratio. Type selects the overall (0),
        ''' STR (1) or GEO (2) values; StressResultB selects stage MyN (0), envelope (1) or global
        ''' envelope (2). Any other code leaves the ratio at 0. An exception is swallowed, and the
        ''' function then returns the default Color value.
        ''' </summary>
        Public Function SupportStressColor(ByRef MyN As Integer, ByRef Type As Integer, ByRef StressResultB As Integer) As Color
            Try

                Dim StressCheckVALUE As Double
                Select Case Type
                    Case 0
                        Select Case StressResultB
                            Case 0
                                StressCheckVALUE = StressCheck(MyN)
                            Case 1
                                StressCheckVALUE = StressCheckMax
                            Case 2
                                StressCheckVALUE = StressCheckMaxGlobal
                        End Select
                    Case 1
                        Select Case StressResultB
                            Case 0
                                StressCheckVALUE = StressCheckSTR(MyN)
                            Case 1
                                StressCheckVALUE = StressCheckMaxSTR
                            Case 2
                                StressCheckVALUE = StressCheckMaxSTRGlobal
                        End Select
                    Case 2
                        Select Case StressResultB
                            Case 0
                                StressCheckVALUE = StressCheckGEO(MyN)
                            Case 1
                                StressCheckVALUE = StressCheckMaxGEO
                            Case 2
                                StressCheckVALUE = StressCheckMaxGEOGlobal
                        End Select
                End Select
                SupportStressColor = interpolatedColor(StressCheckVALUE)
            Catch ex As Exception
            End Try
        End Function

        '************************************************************************************************************************************************
        Public Sub SetNailElements(ByVal nST As Integer, ByRef iDIV As Integer, ByRef DX1 As Double)

            ' Node placement must come first, because the skin-element arrays are sized from the
            ' new Xi upper bound.
            ResetNailXZ(iDIV, DX1)
            ResetSkinElementResults(nST, Xi.GetUpperBound(0))
            ResetStageResults(nST)

        End Sub

        ''' <summary>
        ''' Places the nodes: 0 at the head; 1 and 2 both at the start of the bonded zone (X1,Z1);
        ''' 3..NP-1 at steps of Lfix/(NP-2) from X1; NP at (X2,Z2). The node count comes from
        ''' Lfree/DX1, while the interior nodes divide Lfix.
        ''' </summary>
        Public Sub ResetNailXZ(ByRef iDIV As Integer, ByRef DX1 As Double)
            Dim i As Integer
            Dim NP As Integer
            Dim X1_LOOP As Double
            Dim Z1_LOOP As Double

            ' Example: Lfree=10, DX1=1 and iDIV=5 give CInt 10, max 10, plus 1 = 11, kept since it
            ' is at least 4. Xi then has 12 entries, 0..11.
            NP = CInt(Lfree / DX1)
            NP = Max(NP, iDIV)
            NP = NP + 1
            NP = Max(NP, 4)

            ReDim Xi(NP) : ReDim Zi(NP)

            ' X1/Z1 are fields shared with the drawing code; this is the same point Draw computes
            ' as the start of the bonded zone.
            X1 = X - Lfree * Cos(Angle * PI / 180.0) : Z1 = Z - Lfree * Sin(Angle * PI / 180.0)

            Xi(0) = X : Zi(0) = Z
            Xi(1) = X1 : Zi(1) = Z1
            Xi(2) = X1 : Zi(2) = Z1 : 'TAKE NOTICE: THIS PASSAGE SUGGESTS THAT THE FIRST NODE AFTER TIEBACK HEAD IS AT LEAST 1 IN FROM THE START OF THE RESISTANT ZONE

            Xi(NP) = X2 : Zi(NP) = Z2
            ' Step vector along the nail; for NP=11 each step is Lfix/9, and nodes 3..10 sit 1 to
            ' 8 steps from X1.
            X1_LOOP = -Lfix / CDbl(NP - 2) * Cos(Angle * PI / 180.0) : Z1_LOOP = -Lfix / CDbl(NP - 2) * Sin(Angle * PI / 180.0)
            For i = 3 To NP - 1
                Xi(i) = X1 + X1_LOOP * (i - 2) : Zi(i) = Z1 + Z1_LOOP * (i - 2)
            Next

        End Sub
        ''' <summary>
        ''' Resizes the node-by-stage result arrays to indices 0..nDIV1 by 0..nST. ReDim without
        ''' Preserve discards old values and starts them at zero.
        ''' </summary>
        Public Sub ResetSkinElementResults(ByRef nST As Integer, ByRef nDIV1 As Integer)
            Dim nDIVT As Integer

            nDIVT = nST

            ReDim Fi(nDIV1, nDIVT)
            ReDim T(nDIV1, nDIVT)
            ReDim M(nDIV1, nDIVT)
            ReDim qU(nDIV1, nDIVT)
            ReDim kS(nDIV1, nDIVT)
            ReDim SFu(nDIV1, nDIVT)
            ReDim SFdistribute(nDIV1, nDIVT)
            ReDim SFdistributeMOB(nDIV1, nDIVT)
            ReDim MOB_Factor(nDIV1, nDIVT)
            ReDim FXmobilized(nDIV1, nDIVT)
            ReDim Lo(nDIV1, nDIVT)
            ReDim pu(nDIV1, nDIVT)
        End Sub
        ''' <summary>
        ''' Resizes every per-stage result array to 0..nST, clearing earlier values. Tc also gets a
        ''' first dimension of 0..4.
        ''' </summary>
        Public Sub ResetStageResults(ByRef nST As Integer)

            ReDim Fhead(nST)
            ReDim IxxCalc(nST)
            ReDim SxxCalc(nST)
            ReDim MultSRT(nST)

            ReDim XintShear(nST)
            ReDim ZintShear(nST)
            ReDim IintShear(nST)

            ReDim XintShearMAX(nST)
            ReDim ZintShearMAX(nST)
            ReDim IintShearMAX(nST)
            ReDim Tshear(nST)
            ReDim TshearMax(nST)
            ReDim DRside(nST)

            ReDim Pall(nST)
            ReDim PallGEO(nST)
            ReDim PallSTR(nST)
            ReDim Pult(nST)
            ReDim PultGEO(nST)
            ReDim PultSTR(nST)
            ReDim PultSTRV(nST)
            ReDim FS_GEO(nST)
            ReDim FS_STR(nST)
            ReDim Fx(nST)
            ReDim FxMAX(nST)
            ReDim StressCheck(nST)
            ReDim StressCheckGEO(nST)
            ReDim StressCheckSTRV(nST)
            ReDim StressCheckSTR(nST)
            ReDim Tc(4, nST)

            ReDim PlateBearingStrengthGEO(nST)
            ReDim PlateBearingStrengthSTR(nST)
            ReDim PlateBendingM(nST)
            ReDim PlateBendingStrength(nST)
            ReDim PlateRATM(nST)
            ReDim PlateRATP(nST)
            ReDim PlatePunchingArea(nST)
            ReDim PlatePunchingDistance(nST)
            ReDim PlatePunchingPerimeter(nST)
        End Sub
        '************************************************************************************************************************************************
        Public Sub SetNailSkinFrictionsAtEachNode(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef Tiebacks() As MOD_Tiebacks.Tieback, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim i As Integer
            Dim NP As Integer
            Dim S As MODsoils.Soil
            Dim TL As Double
            Dim DL As Double

            Dim DeltaL As Double
            Dim ConvStressSI As Double
            Dim ConvLoadSI As Double
            Dim FS_GEOmodifier As Double = 1.0

            ' Chooses the stress and load conversion factors for the project's unit system. System
            ' 1 uses a fixed stress factor; the others use ConvC, with an extra factor of 10000
            ' for system 5.
            If DS.ProjectInfo.UnitSystem = 1 Then
                ConvLoadSI = 1.0 / DS.ProjectInfo.ConvC
                ConvStressSI = 0.144
            Else
                ConvLoadSI = 1.0 / DS.ProjectInfo.ConvC
                ConvStressSI = DS.ProjectInfo.ConvC
                If DS.ProjectInfo.UnitSystem = 5 Then
                    ConvStressSI = ConvStressSI * 10000
                End If
            End If
            ' Nodes 0 and 1 carry no bond. The free segment 0-1 adds nothing, and segment 1-2 has
            ' zero length, so SFu(0) = SFu(1) = SFu(2).
            qU(0, MyN) = 0 : qU(1, MyN) = 0
            Emat = P3.RebarSteel(Tiebacks(Me.TiebackIndex).RebarMatIndex).E
            Dim Fb As Double = P3.RebarSteel(Tiebacks(Me.TiebackIndex).RebarMatIndex).Fb

            Dim Tloc As Double = ReturnTloss(MyN, Tiebacks(Me.TiebackIndex))
            ' The reduced value is stored in Tcorroded only when both the percentage-loss option
            ' and this stage's capacity-loss flag are set.
            If Me.UsePercentageLoss And Me.UseCapacityLoss(MyN) Then Me.Tcorroded(MyN) = Tloc
            Me.IxxCalc(MyN) = ReturnNailIxx(Tiebacks(Me.TiebackIndex), Tloc)
            Me.SxxCalc(MyN) = ReturnNailSxx(Tiebacks(Me.TiebackIndex), Tloc)
            Me.MultSRT(MyN) = ReturnMcap(Me.SxxCalc(MyN), Fb, DS.ProjectInfo)

            DeltaL = Tiebacks(Me.TiebackIndex).Dfix

            Dim E2 As Double = P3.RebarSteel(Tiebacks(Me.TiebackIndex).RebarMatIndex).E

            NP = Me.Xi.GetUpperBound(0)
            ' Bond stress is divided by this factor per node and the summed capacity is multiplied
            ' back below, so PultGEO is the unfactored resistance.
            FS_GEOmodifier = DS.ReturnFSgeoSoilNails(MyN, tempUserCode, UseSlopeCodeB)

            For i = 2 To NP
                S = SoilAt_XYZ_DS(MyN, Me.Xi(i), Me.Zi(i), DS, MyB, MySoils, tempUserCode, False, UseCustomLineMode, UseSlopeCodeB, True, P3.Slabs, P3, 0.0)
                qU(i, MyN) = S.BondNails / FS_GEOmodifier   'kPa^2
                kS(i, MyN) = S.Ks_Nails    'kg/cm3=kPa
                ' A negative limit pressure is clamped to zero on the returned soil object before
                ' conversion.
                If S.PL < 0 Then S.PL = 0
                pu(i, MyN) = S.PL * DS.ProjectInfo.ConvEL * DS.ProjectInfo.ConvE         'kN
                ' Transfer length is computed only for positive stiffness; otherwise it is
                ' recorded as zero.
                If kS(i, MyN) > 0 Then
                    Lo(i, MyN) = CalcTransferLength(Me.IxxCalc(MyN), kS(i, MyN), E2, DeltaL, DS.ProjectInfo)
                Else
                    Lo(i, MyN) = 0
                End If
            Next i

            'EVALUATE SKINFRICTION FROM BACK TO FRONT
            TL = 0.5 * Tiebacks(Me.TiebackIndex).Dfix * PI * ConvStressSI / DS.ProjectInfo.ConvLD
            ' SFu(NP) stays zero from the ReDim, and each step adds one segment toward the head.
            ' For example, nodes 1.0 apart with qU of 100 and 120 add 1.0·220·TL.
            For i = NP - 1 To 0 Step -1
                DL = System.Math.Sqrt((Xi(i) - Xi(i + 1)) ^ 2 + (Zi(i) - Zi(i + 1)) ^ 2)
                SFu(i, MyN) = SFu(i + 1, MyN) + DL * (qU(i + 1, MyN) + qU(i, MyN)) * TL
            Next i
            ' The running total at the head is the allowable geotechnical pull-out for the stage.
            PallGEO(MyN) = SFu(0, MyN)
            PultGEO(MyN) = PallGEO(MyN) * FS_GEOmodifier
            FS_GEO(MyN) = FS_GEOmodifier

        End Sub

    End Class


End Module
